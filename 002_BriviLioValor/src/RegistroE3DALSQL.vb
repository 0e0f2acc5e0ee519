' Builds SQL Server command text for the RegistroE3 table; each Shared function fills a new
' StringBuilder and returns the text, running nothing and keeping no state. Reads filter on a
' nonzero Cd_PessoaUsuaria and on a LIKE match of the upper-cased No_Serie, binding
' @CdPessoaUsuaria and @NoSerie. Update and delete instead match an exact No_Serie and bind
' @Cd_PessoaUsuaria and @No_Serie. The checksum statements store a keyed BINARY_CHECKSUM for each
' row and the row count in CheckSumTabela, then compare the live count with that stored count.
Imports System.Text

'Class<RegistroE3DALSQL>
Friend Class RegistroE3DALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim _sql As New StringBuilder
        Return _sql.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal NoSerie As String = "") As String

        Dim _sql As New StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       RegistroE3.Cd_PessoaUsuaria,")
        _sql.AppendLine("       RegistroE3.Ds_MarcaECF,")
        _sql.AppendLine("       RegistroE3.Ds_MFAdicional,")
        _sql.AppendLine("       RegistroE3.Ds_ModeloECF,")
        _sql.AppendLine("       RegistroE3.Ds_TipoECF,")
        _sql.AppendLine("       RegistroE3.Dt_AtualizacaoEstoque,")
        _sql.AppendLine("       RegistroE3.No_ChecksumPAF,")
        _sql.AppendLine("       RegistroE3.No_Serie,")
        _sql.AppendLine("       RegistroE3.Ic_Sincronizado,")
        ' BINARY_CHECKSUM(*) covers all columns, the sync flag included, so any stored change
        ' usually changes this value.
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   RegistroE3")

        'Objetivo<Montar os Wheres> RotinaTitulo<Consulta> DataInclusao<29/01/2013 08:14:55>
        Dim wh As Boolean
        If CdPessoaUsuaria <> Nothing Then

            If wh = False Then
                _sql.AppendLine("WHERE    ")
                wh = True
            Else
                _sql.AppendLine("         And ")
            End If

            _sql.AppendLine("RegistroE3.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If
        ' A blank serial such as "   " takes the empty branch and adds no condition, the same as
        ' omitting the argument.
        If NoSerie.Trim = "" Then



        Else

            If wh = False Then
                _sql.AppendLine("WHERE    ")
                wh = True
            Else
                _sql.AppendLine("         And ")
            End If

            ' Only the stored serial is upper-cased, so the match ignores case only if the caller
            ' upper-cases the bound value. The code adds no wildcards, so without % or _ in the
            ' value, LIKE acts much like equality.
            _sql.AppendLine("Upper(RegistroE3.No_Serie) Like @NoSerie")

        End If

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Funcao interna que gera o script SQL do Select que tera a consulta em cima do objeto RegistroE3
    ''' </summary>
    ''' <returns>Retorna o String do SQL para consulta</returns>
    ''' <remarks></remarks>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoSerie As String) As String

        ' Builds the same text as _consultarSQLSelect with both arguments required ByRef. They are
        ' only read, and a 0 code or blank serial still drops its condition, so more than one row
        ' can come back.
        Dim _sql As New StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       RegistroE3.Cd_PessoaUsuaria,")
        _sql.AppendLine("       RegistroE3.Ds_MarcaECF,")
        _sql.AppendLine("       RegistroE3.Ds_MFAdicional,")
        _sql.AppendLine("       RegistroE3.Ds_ModeloECF,")
        _sql.AppendLine("       RegistroE3.Ds_TipoECF,")
        _sql.AppendLine("       RegistroE3.Dt_AtualizacaoEstoque,")
        _sql.AppendLine("       RegistroE3.No_ChecksumPAF,")
        _sql.AppendLine("       RegistroE3.No_Serie,")
        _sql.AppendLine("       RegistroE3.Ic_Sincronizado,")
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   RegistroE3")

        'Objetivo<Montar os Wheres> RotinaTitulo<Obter Busca de RegistroE3 por Identificador> DataInclusao<23/01/2013 09:38:01>
        Dim wh As Boolean
        If CdPessoaUsuaria <> Nothing Then

            If wh = False Then
                _sql.AppendLine("WHERE    ")
                wh = True
            Else
                _sql.AppendLine("         And ")
            End If

            _sql.AppendLine("RegistroE3.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If
        If NoSerie.Trim = "" Then



        Else

            If wh = False Then
                _sql.AppendLine("WHERE    ")
                wh = True
            Else
                _sql.AppendLine("         And ")
            End If

            _sql.AppendLine("Upper(RegistroE3.No_Serie) Like @NoSerie")

        End If

        Return _sql.ToString

    End Function

    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoSerie As String) As String

        ' Selects the stored columns without Ic_Sincronizado and without the checksum column. The
        ' filters are built as in the other reads.
        Dim _sql As New StringBuilder
        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       RegistroE3.Cd_PessoaUsuaria,")
        _sql.AppendLine("       RegistroE3.Ds_MarcaECF,")
        _sql.AppendLine("       RegistroE3.Ds_MFAdicional,")
        _sql.AppendLine("       RegistroE3.Ds_ModeloECF,")
        _sql.AppendLine("       RegistroE3.Ds_TipoECF,")
        _sql.AppendLine("       RegistroE3.Dt_AtualizacaoEstoque,")
        _sql.AppendLine("       RegistroE3.No_ChecksumPAF,")
        _sql.AppendLine("       RegistroE3.No_Serie")
        _sql.AppendLine("FROM   RegistroE3")
        'Objetivo<Montar os Wheres> RotinaTitulo<Obter Busca de RegistroE3 por Identificador> DataInclusao<23/01/2013 09:38:01>
        Dim wh As Boolean
        If CdPessoaUsuaria <> Nothing Then

            If wh = False Then
                _sql.AppendLine("WHERE    ")
                wh = True
            Else
                _sql.AppendLine("         And ")
            End If

            _sql.AppendLine("RegistroE3.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If
        ' This serial test is a LIKE, not the exact No_Serie = used by update and delete. A
        ' wildcard in the bound value can therefore find rows those statements would not touch.
        If NoSerie.Trim = "" Then



        Else

            If wh = False Then
                _sql.AppendLine("WHERE    ")
                wh = True
            Else
                _sql.AppendLine("         And ")
            End If

            _sql.AppendLine("Upper(RegistroE3.No_Serie) Like @NoSerie")

        End If

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Funcao interna que gera o script SQL do Select que tera a consulta em cima do objeto RegistroE3
    ''' </summary>
    ''' <returns>Retorna o String do SQL para consulta</returns>
    ''' <remarks></remarks>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoSerie As String) As String

        ' BINARY_CHECKSUM(*) uses the full column list whatever is selected, so it matches the
        ' No_CheckSum of a full read of the same unchanged row.
        Dim _sql As New StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   RegistroE3")

        'Objetivo<Montar os Wheres> RotinaTitulo<Obter Busca de RegistroE3 por Identificador> DataInclusao<23/01/2013 09:38:01>
        Dim wh As Boolean
        If CdPessoaUsuaria <> Nothing Then

            If wh = False Then
                _sql.AppendLine("WHERE    ")
                wh = True
            Else
                _sql.AppendLine("         And ")
            End If

            _sql.AppendLine("RegistroE3.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If
        If NoSerie.Trim = "" Then



        Else

            If wh = False Then
                _sql.AppendLine("WHERE    ")
                wh = True
            Else
                _sql.AppendLine("         And ")
            End If

            _sql.AppendLine("Upper(RegistroE3.No_Serie) Like @NoSerie")

        End If

        Return _sql.ToString

    End Function

    Friend Shared Function _consultarSQLInsert() As String

        ' The insert lists nine columns, and the column list and the VALUES list pair by position.
        ' A new column must be added at the same place in both, and each @ name bound by the
        ' caller.
        Dim _sql As New StringBuilder

        _sql.AppendLine("INSERT INTO RegistroE3")
        _sql.AppendLine("           (Cd_PessoaUsuaria")
        _sql.AppendLine("           ,Ds_MarcaECF")
        _sql.AppendLine("           ,Ds_MFAdicional")
        _sql.AppendLine("           ,Ds_ModeloECF")
        _sql.AppendLine("           ,Ds_TipoECF")
        _sql.AppendLine("           ,Dt_AtualizacaoEstoque")
        _sql.AppendLine("           ,No_ChecksumPAF")
        _sql.AppendLine("           ,Ic_Sincronizado")
        _sql.AppendLine("           ,No_Serie)")
        _sql.AppendLine("VALUES")
        _sql.AppendLine("           (@Cd_PessoaUsuaria")
        _sql.AppendLine("           ,@Ds_MarcaECF")
        _sql.AppendLine("           ,@Ds_MFAdicional")
        _sql.AppendLine("           ,@Ds_ModeloECF")
        _sql.AppendLine("           ,@Ds_TipoECF")
        _sql.AppendLine("           ,@Dt_AtualizacaoEstoque")
        _sql.AppendLine("           ,@No_ChecksumPAF")
        _sql.AppendLine("           ,@Ic_Sincronizado")
        _sql.AppendLine("           ,@No_Serie)")

        Return _sql.ToString

    End Function

    Friend Shared Function _consultarSQLUpdate() As String

        ' The key pair stays only in the WHERE, so this statement cannot change it. A pair that
        ' matches no row updates nothing and raises no error.
        Dim _sql As New StringBuilder
        _sql.AppendLine("Update RegistroE3")
        _sql.AppendLine("SET    Ds_MarcaECF = @Ds_MarcaECF")
        _sql.AppendLine("      ,Ds_MFAdicional = @Ds_MFAdicional")
        _sql.AppendLine("      ,Ds_ModeloECF = @Ds_ModeloECF")
        _sql.AppendLine("      ,Ds_TipoECF = @Ds_TipoECF")
        _sql.AppendLine("      ,Dt_AtualizacaoEstoque = @Dt_AtualizacaoEstoque")
        _sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        _sql.AppendLine("      ,No_ChecksumPAF = @No_ChecksumPAF")
        _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And No_Serie = @No_Serie")

        Return _sql.ToString

    End Function

    Friend Shared Function _consultarSQLDelete() As String

        ' Deletes by the same exact key pair, using the underscore parameter names of insert and
        ' update.
        Dim _sql As New StringBuilder
        _sql.AppendLine("DELETE ")
        _sql.AppendLine("FROM   RegistroE3")
        _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And No_Serie = @No_Serie")

        Return _sql.ToString

    End Function

#Region " CheckSum "

#Region " UpDate On "

    ''' <summary>
    ''' Recomputes No_CheckSumPAF for all rows of one Cd_PessoaUsuaria, whatever their No_Serie. A
    ''' fixed literal leads the BINARY_CHECKSUM arguments, followed by seven columns in a set order,
    ''' Dt_AtualizacaoEstoque among them. Ic_Sincronizado is excluded, so the sync flag does not
    ''' affect the value. Changing the literal or the column order changes every stored value.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim _sql As New StringBuilder

        _sql.AppendLine("Update RegistroE3")
        _sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_PessoaUsuaria,No_Serie,Ds_MFAdicional,Ds_TipoECF,Ds_MarcaECF,Ds_ModeloECF,Dt_AtualizacaoEstoque)")
        _sql.AppendLine("WHERE Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Writes the RegistroE3 row count into the CheckSumTabela row named 'RegistroE3'. Without that
    ''' row nothing is updated, and the comparison below then yields NULL.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim _sql As New StringBuilder

        _sql.AppendLine("Update CheckSumTabela")
        _sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM RegistroE3)")
        _sql.AppendLine("WHERE  Nm_Tabela = 'RegistroE3'")

        Return _sql.ToString

    End Function

#End Region

    ''' <summary>
    ''' Montar e Retornar o comando SQL que trara a Diferença do Valor de CheckSum gravado para validar com o que esta gravado hoje 
    ''' </summary>
    ''' <returns>Retorna o String do SQL</returns>
    ''' <remarks></remarks>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        ' Takes the live row count minus the stored count, each as an absolute value. Example: 7
        ' rows and a stored 9 gives -2, while 9 and 9 gives 0. The subquery must return a single
        ' row, and a second 'RegistroE3' row makes it raise an error.
        Dim _sql As New StringBuilder

        _sql.AppendLine("SELECT ABS(IsNull(Count(*),0)) - ABS((SELECT CheckSumTabela.No_CheckSum")
        _sql.AppendLine("                                      FROM   CheckSumTabela")
        _sql.AppendLine("                                      WHERE  CheckSumTabela.Nm_Tabela = 'RegistroE3')) As Qt_DiferencaCheckSum")
        _sql.AppendLine("FROM RegistroE3")

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Montar e Retornar o comando SQL que trara a Diferença do Valor de CheckSum gravado para validar com o que esta gravado hoje 
    ''' </summary>
    ''' <returns>Retorna o String do SQL</returns>
    ''' <remarks></remarks>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim _sql As New StringBuilder

        Return _sql.ToString

    End Function

#End Region

End Class
