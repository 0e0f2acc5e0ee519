' Builds SQL Server command text for the RegistroE2 table; each Shared function fills a new
' StringBuilder and returns the text, running nothing and keeping no state. Reads add optional
' WHERE filters on Cd_PessoaUsuaria and Cd_Produto and bind @CdPessoaUsuaria and @CdProduto, while
' insert, update and delete bind @Cd_PessoaUsuaria, @Cd_Produto and other column-named parameters.
' One checksum statement stores a keyed BINARY_CHECKSUM for each row of a user. Another stores the
' table's row count in CheckSumTabela, and a third compares the live count with that stored count.
Imports System.Text

'Class<RegistroE2DALSQL>
Friend Class RegistroE2DALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim _sql As New StringBuilder
        Return _sql.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal CdProduto As Integer = Nothing) As String

        Dim _sql As New StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       RegistroE2.Cd_PessoaUsuaria,")
        _sql.AppendLine("       RegistroE2.Cd_Produto,")
        _sql.AppendLine("       RegistroE2.Ds_Unidade,")
        _sql.AppendLine("       RegistroE2.Nm_Produto,")
        _sql.AppendLine("       RegistroE2.No_ChecksumPAF,")
        _sql.AppendLine("       RegistroE2.Qt_Estoque,")
        _sql.AppendLine("       RegistroE2.Ic_Sincronizado,")
        _sql.AppendLine("       RegistroE2.Vl_CustoMedio,")
        ' BINARY_CHECKSUM(*) covers every column of the row, including No_ChecksumPAF and
        ' Ic_Sincronizado, so a change to any stored value usually changes it; different rows can
        ' still share a value.
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   RegistroE2")

        'Objetivo<Montar os Wheres> RotinaTitulo<Consulta> DataInclusao<29/01/2013 08:14:55>
        Dim wh As Boolean
        ' wh records whether WHERE has been written, so the first condition gets WHERE and each
        ' later one gets And. A new filter needs this same block.
        If CdPessoaUsuaria <> Nothing Then

            If wh = False Then
                _sql.AppendLine("WHERE    ")
                wh = True
            Else
                _sql.AppendLine("         And ")
            End If

            ' This parameter has no underscore, unlike the write statements, so the caller must
            ' bind @CdPessoaUsuaria by that exact name whenever this condition is present.
            _sql.AppendLine("RegistroE2.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If
        If CdProduto <> Nothing Then

            If wh = False Then
                _sql.AppendLine("WHERE    ")
                wh = True
            Else
                _sql.AppendLine("         And ")
            End If

            _sql.AppendLine("RegistroE2.Cd_Produto=@CdProduto")

        End If

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Funcao interna que gera o script SQL do Select que tera a consulta em cima do objeto RegistroE2
    ''' </summary>
    ''' <returns>Retorna o String do SQL para consulta</returns>
    ''' <remarks></remarks>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As String

        ' Builds the same text as _consultarSQLSelect, but both codes are required ByRef. They are
        ' only read, so the caller's variables are unchanged, and a 0 still drops that condition.
        Dim _sql As New StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       RegistroE2.Cd_PessoaUsuaria,")
        _sql.AppendLine("       RegistroE2.Cd_Produto,")
        _sql.AppendLine("       RegistroE2.Ds_Unidade,")
        _sql.AppendLine("       RegistroE2.Nm_Produto,")
        _sql.AppendLine("       RegistroE2.No_ChecksumPAF,")
        _sql.AppendLine("       RegistroE2.Qt_Estoque,")
        _sql.AppendLine("       RegistroE2.Ic_Sincronizado,")
        _sql.AppendLine("       RegistroE2.Vl_CustoMedio,")
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   RegistroE2")

        'Objetivo<Montar os Wheres> RotinaTitulo<Obter Busca de RegistroE2 por Identificador> DataInclusao<07/06/2012 11:10:40>
        Dim wh As Boolean
        If CdPessoaUsuaria <> Nothing Then

            If wh = False Then
                _sql.AppendLine("WHERE    ")
                wh = True
            Else
                _sql.AppendLine("         And ")
            End If

            _sql.AppendLine("RegistroE2.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If
        If CdProduto <> Nothing Then

            If wh = False Then
                _sql.AppendLine("WHERE    ")
                wh = True
            Else
                _sql.AppendLine("         And ")
            End If

            _sql.AppendLine("RegistroE2.Cd_Produto=@CdProduto")

        End If

        Return _sql.ToString

    End Function

    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As String

        ' Selects the stored columns without Ic_Sincronizado and without the checksum column. The
        ' WHERE clause follows the same zero rule.
        Dim _sql As New StringBuilder
        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       RegistroE2.Cd_PessoaUsuaria,")
        _sql.AppendLine("       RegistroE2.Cd_Produto,")
        _sql.AppendLine("       RegistroE2.Ds_Unidade,")
        _sql.AppendLine("       RegistroE2.Nm_Produto,")
        _sql.AppendLine("       RegistroE2.No_ChecksumPAF,")
        _sql.AppendLine("       RegistroE2.Qt_Estoque,")
        _sql.AppendLine("       RegistroE2.Ic_Sincronizado,")
        _sql.AppendLine("       RegistroE2.Vl_CustoMedio")
        _sql.AppendLine("FROM   RegistroE2")
        'Objetivo<Montar os Wheres> RotinaTitulo<Obter Busca de RegistroE2 por Identificador> DataInclusao<07/06/2012 11:10:40>
        Dim wh As Boolean
        If CdPessoaUsuaria <> Nothing Then

            If wh = False Then
                _sql.AppendLine("WHERE    ")
                wh = True
            Else
                _sql.AppendLine("         And ")
            End If

            _sql.AppendLine("RegistroE2.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If
        If CdProduto <> Nothing Then

            If wh = False Then
                _sql.AppendLine("WHERE    ")
                wh = True
            Else
                _sql.AppendLine("         And ")
            End If

            _sql.AppendLine("RegistroE2.Cd_Produto=@CdProduto")

        End If

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Funcao interna que gera o script SQL do Select que tera a consulta em cima do objeto RegistroE2
    ''' </summary>
    ''' <returns>Retorna o String do SQL para consulta</returns>
    ''' <remarks></remarks>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As String

        ' BINARY_CHECKSUM(*) is taken over the table's full column list whatever the select list
        ' holds, so this equals the No_CheckSum of a full read of the same unchanged row.
        Dim _sql As New StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   RegistroE2")

        'Objetivo<Montar os Wheres> RotinaTitulo<Obter Busca de RegistroE2 por Identificador> DataInclusao<07/06/2012 11:10:40>
        Dim wh As Boolean
        If CdPessoaUsuaria <> Nothing Then

            If wh = False Then
                _sql.AppendLine("WHERE    ")
                wh = True
            Else
                _sql.AppendLine("         And ")
            End If

            _sql.AppendLine("RegistroE2.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If
        If CdProduto <> Nothing Then

            If wh = False Then
                _sql.AppendLine("WHERE    ")
                wh = True
            Else
                _sql.AppendLine("         And ")
            End If

            _sql.AppendLine("RegistroE2.Cd_Produto=@CdProduto")

        End If

        Return _sql.ToString

    End Function

    Friend Shared Function _consultarSQLInsert() As String

        ' The column list and the VALUES list pair by position, so a column added to one must go
        ' in the same place in the other.
        Dim _sql As New StringBuilder

        _sql.AppendLine("INSERT INTO RegistroE2")
        _sql.AppendLine("           (Cd_PessoaUsuaria")
        _sql.AppendLine("           ,Cd_Produto")
        _sql.AppendLine("           ,Ds_Unidade")
        _sql.AppendLine("           ,Nm_Produto")
        _sql.AppendLine("           ,No_ChecksumPAF")
        _sql.AppendLine("           ,Qt_Estoque")
        _sql.AppendLine("           ,Ic_Sincronizado")
        _sql.AppendLine("           ,Vl_CustoMedio)")
        _sql.AppendLine("VALUES")
        _sql.AppendLine("           (@Cd_PessoaUsuaria")
        _sql.AppendLine("           ,@Cd_Produto")
        _sql.AppendLine("           ,@Ds_Unidade")
        _sql.AppendLine("           ,@Nm_Produto")
        _sql.AppendLine("           ,@No_ChecksumPAF")
        _sql.AppendLine("           ,@Qt_Estoque")
        _sql.AppendLine("           ,@Ic_Sincronizado")
        _sql.AppendLine("           ,@Vl_CustoMedio)")

        Return _sql.ToString

    End Function

    Friend Shared Function _consultarSQLUpdate() As String

        ' The two key columns appear only in the WHERE, so this statement cannot change a row's
        ' key. A key pair that matches no row updates nothing and raises no error.
        Dim _sql As New StringBuilder
        _sql.AppendLine("Update RegistroE2")
        _sql.AppendLine("SET    Ds_Unidade = @Ds_Unidade")
        _sql.AppendLine("      ,Nm_Produto = @Nm_Produto")
        _sql.AppendLine("      ,No_ChecksumPAF = @No_ChecksumPAF")
        _sql.AppendLine("      ,Qt_Estoque = @Qt_Estoque")
        _sql.AppendLine("      ,Vl_CustoMedio = @Vl_CustoMedio")
        _sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And Cd_Produto = @Cd_Produto")

        Return _sql.ToString

    End Function

    Friend Shared Function _consultarSQLDelete() As String

        Dim _sql As New StringBuilder
        _sql.AppendLine("DELETE ")
        _sql.AppendLine("FROM   RegistroE2")
        _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And Cd_Produto = @Cd_Produto")

        Return _sql.ToString

    End Function

#Region " CheckSum "

#Region " UpDate On "

    ''' <summary>
    ''' Recomputes No_CheckSumPAF for every row of one Cd_PessoaUsuaria, with no Cd_Produto filter.
    ''' A fixed literal leads the BINARY_CHECKSUM arguments, followed by six columns in a set order;
    ''' changing either changes every stored value. Ic_Sincronizado is left out, so flipping the
    ''' sync flag leaves the value as it is.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim _sql As New StringBuilder

        _sql.AppendLine("Update RegistroE2")
        _sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_PessoaUsuaria,Cd_Produto,Nm_Produto,Ds_Unidade,Qt_Estoque,Vl_CustoMedio)")
        _sql.AppendLine("WHERE Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Stores the row count, not a checksum, in the CheckSumTabela row named 'RegistroE2'. If that
    ''' row is absent, nothing is updated.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim _sql As New StringBuilder

        _sql.AppendLine("Update CheckSumTabela")
        _sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM RegistroE2)")
        _sql.AppendLine("WHERE  Nm_Tabela = 'RegistroE2'")

        Return _sql.ToString

    End Function

#End Region

    ''' <summary>
    ''' Montar e Retornar o comando SQL que trara a Diferença do Valor de CheckSum gravado para validar com o que esta gravado hoje 
    ''' </summary>
    ''' <returns>Retorna o String do SQL</returns>
    ''' <remarks></remarks>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        ' Takes the live row count minus the stored count, each as an absolute value. Example: 12
        ' rows now and 10 stored gives Qt_DiferencaCheckSum = 2, and 0 means the counts agree.
        ' Without a CheckSumTabela row the result is NULL. A second 'RegistroE2' row makes the
        ' subquery raise an error.
        Dim _sql As New StringBuilder

        _sql.AppendLine("SELECT ABS(IsNull(Count(*),0)) - ABS((SELECT CheckSumTabela.No_CheckSum")
        _sql.AppendLine("                                      FROM   CheckSumTabela")
        _sql.AppendLine("                                      WHERE  CheckSumTabela.Nm_Tabela = 'RegistroE2')) As Qt_DiferencaCheckSum")
        _sql.AppendLine("FROM RegistroE2")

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
