' Builds SQL Server statement texts for the TipoLanCCBancaria table and returns each as a string;
' no function opens a connection, so the caller binds the @ parameters and runs the text. The read
' texts filter by the Cd_TipoLanCCBancaria key, where 0 means no filter, and the insert, update
' and delete texts address one row by that key. The PAF texts come in pairs: one stamps a per-row
' checksum in No_CheckSumPAF or a row count in CheckSumTabela, and the other recomputes it and
' returns the difference. Each stamping text has to run after the writes it covers, or its
' validating partner returns a nonzero difference.
Option Explicit On
Option Strict On
Friend Class TipoLanCCBancariaDALSQL
#Region "Variavel"
#End Region

#Region "Construtor"
#End Region

#Region "Metodos"

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim CSQL As New System.Text.StringBuilder
        Return CSQL.ToString
    End Function
    ''' <summary>
    ''' Leaving the code at its default selects every row, because Nothing for a Byte is 0; a real
    ''' code of 0 therefore cannot be used as a filter here.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdTipoLanCCBancaria As Byte = Nothing) As String
        Dim CSQL As New System.Text.StringBuilder
        Dim ClausulaWhere As Boolean

        CSQL.AppendLine("SELECT ")
        CSQL.AppendLine("       TipoLanCCBancaria.Cd_ContaDespesa,")
        CSQL.AppendLine("       TipoLanCCBancaria.Cd_TipoLanCCBancaria,")
        CSQL.AppendLine("       TipoLanCCBancaria.Fl_DigitarNumero,")
        CSQL.AppendLine("       TipoLanCCBancaria.Fl_PermitirDuplicidadeNumero,")
        CSQL.AppendLine("       TipoLanCCBancaria.Fl_PermitirFavorecido,")
        CSQL.AppendLine("       TipoLanCCBancaria.Fl_PermitirNaoDigDt_LanConta,")
        CSQL.AppendLine("       TipoLanCCBancaria.Fl_PermitirValorNegativo,")
        CSQL.AppendLine("       TipoLanCCBancaria.Fl_PermitirValorPositivo,")
        CSQL.AppendLine("       TipoLanCCBancaria.Ic_Sincronizado,")
        CSQL.AppendLine("       TipoLanCCBancaria.Nm_TipoLanCCBancaria,")
        ' BINARY_CHECKSUM(*) covers every column of the table, not just the ones listed, so
        ' No_CheckSum also changes whenever No_CheckSumPAF is restamped; it equals the value
        ' _obterNoCheckSumSQLSelect returns for the same unchanged row.
        CSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        CSQL.AppendLine("FROM   TipoLanCCBancaria")


        'Verifica se está pesquisando por Cd_TipoLanCCBancaria, somente captura os selecionados.
        If CdTipoLanCCBancaria <> Nothing Then
            ' ClausulaWhere starts False on every call, so this single filter always opens the
            ' clause; for example, code 4 produces "FROM TipoLanCCBancaria WHERE
            ' TipoLanCCBancaria.Cd_TipoLanCCBancaria=@CdTipoLanCCBancaria".
            If Not ClausulaWhere Then
                CSQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                CSQL.AppendLine("         And ")
            End If
            ' The placeholder is @CdTipoLanCCBancaria, without the underscore that the insert,
            ' update and delete texts use, so the caller must add the parameter under this exact
            ' name.
            CSQL.AppendLine("TipoLanCCBancaria.Cd_TipoLanCCBancaria=@CdTipoLanCCBancaria")
        End If

        Return CSQL.ToString
    End Function
    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect but takes the code as a required argument; a
    ''' value of 0 still drops the WHERE and returns the whole table. The argument is only read,
    ''' never assigned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdTipoLanCCBancaria As Byte) As String
        Dim CSQL As New System.Text.StringBuilder
        Dim ClausulaWhere As Boolean

        CSQL.AppendLine("SELECT ")
        CSQL.AppendLine("       TipoLanCCBancaria.Cd_ContaDespesa,")
        CSQL.AppendLine("       TipoLanCCBancaria.Cd_TipoLanCCBancaria,")
        CSQL.AppendLine("       TipoLanCCBancaria.Fl_DigitarNumero,")
        CSQL.AppendLine("       TipoLanCCBancaria.Fl_PermitirDuplicidadeNumero,")
        CSQL.AppendLine("       TipoLanCCBancaria.Fl_PermitirFavorecido,")
        CSQL.AppendLine("       TipoLanCCBancaria.Fl_PermitirNaoDigDt_LanConta,")
        CSQL.AppendLine("       TipoLanCCBancaria.Fl_PermitirValorNegativo,")
        CSQL.AppendLine("       TipoLanCCBancaria.Fl_PermitirValorPositivo,")
        CSQL.AppendLine("       TipoLanCCBancaria.Ic_Sincronizado,")
        CSQL.AppendLine("       TipoLanCCBancaria.Nm_TipoLanCCBancaria,")
        CSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        CSQL.AppendLine("FROM   TipoLanCCBancaria")


        'Verifica se está pesquisando por Cd_TipoLanCCBancaria, somente captura os selecionados.
        If CdTipoLanCCBancaria <> Nothing Then
            If Not ClausulaWhere Then
                CSQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                CSQL.AppendLine("         And ")
            End If
            CSQL.AppendLine("TipoLanCCBancaria.Cd_TipoLanCCBancaria=@CdTipoLanCCBancaria")
        End If

        Return CSQL.ToString
    End Function
    ''' <summary>
    ''' Omits the checksum column, so the result only shows whether a row with the key exists; a
    ''' code of 0 again queries all rows.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdTipoLanCCBancaria As Byte) As String
        Dim CSQL As New System.Text.StringBuilder
        Dim ClausulaWhere As Boolean

        CSQL.AppendLine("SELECT ")
        CSQL.AppendLine("       TipoLanCCBancaria.Cd_TipoLanCCBancaria,")
        CSQL.AppendLine("       TipoLanCCBancaria.Cd_ContaDespesa,")
        CSQL.AppendLine("       TipoLanCCBancaria.Fl_DigitarNumero,")
        CSQL.AppendLine("       TipoLanCCBancaria.Fl_PermitirDuplicidadeNumero,")
        CSQL.AppendLine("       TipoLanCCBancaria.Fl_PermitirFavorecido,")
        CSQL.AppendLine("       TipoLanCCBancaria.Fl_PermitirNaoDigDt_LanConta,")
        CSQL.AppendLine("       TipoLanCCBancaria.Fl_PermitirValorNegativo,")
        CSQL.AppendLine("       TipoLanCCBancaria.Fl_PermitirValorPositivo,")
        CSQL.AppendLine("       TipoLanCCBancaria.Ic_Sincronizado,")
        CSQL.AppendLine("       TipoLanCCBancaria.Nm_TipoLanCCBancaria")
        CSQL.AppendLine("FROM   TipoLanCCBancaria")


        'Verifica se está pesquisando por Cd_TipoLanCCBancaria, somente captura os selecionados.
        If CdTipoLanCCBancaria <> Nothing Then
            If Not ClausulaWhere Then
                CSQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                CSQL.AppendLine("         And ")
            End If
            CSQL.AppendLine("TipoLanCCBancaria.Cd_TipoLanCCBancaria=@CdTipoLanCCBancaria")
        End If

        Return CSQL.ToString
    End Function
    ''' <summary>
    ''' Returns only BINARY_CHECKSUM(*) for the keyed row, the same figure the select texts expose
    ''' as No_CheckSum, without carrying the other columns.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdTipoLanCCBancaria As Byte) As String
        Dim CSQL As New System.Text.StringBuilder
        Dim ClausulaWhere As Boolean

        CSQL.AppendLine("SELECT ")
        CSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        CSQL.AppendLine("FROM   TipoLanCCBancaria")

        'Verifica se está pesquisando por Cd_TipoLanCCBancaria, somente captura os selecionados.
        If CdTipoLanCCBancaria <> Nothing Then
            If Not ClausulaWhere Then
                CSQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                CSQL.AppendLine("         And ")
            End If
            CSQL.AppendLine("TipoLanCCBancaria.Cd_TipoLanCCBancaria=@CdTipoLanCCBancaria")
        End If

        Return CSQL.ToString
    End Function
    ''' <summary>
    ''' All ten columns, the key included, come from parameters named like the columns with an @
    ''' prefix, so the caller supplies the code itself.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim CSQL As New System.Text.StringBuilder

        CSQL.AppendLine("INSERT INTO TipoLanCCBancaria")
        CSQL.AppendLine("           (Cd_ContaDespesa")
        CSQL.AppendLine("           ,Cd_TipoLanCCBancaria")
        CSQL.AppendLine("           ,Fl_DigitarNumero")
        CSQL.AppendLine("           ,Fl_PermitirDuplicidadeNumero")
        CSQL.AppendLine("           ,Fl_PermitirFavorecido")
        CSQL.AppendLine("           ,Fl_PermitirNaoDigDt_LanConta")
        CSQL.AppendLine("           ,Fl_PermitirValorNegativo")
        CSQL.AppendLine("           ,Fl_PermitirValorPositivo")
        CSQL.AppendLine("           ,Ic_Sincronizado")
        CSQL.AppendLine("           ,Nm_TipoLanCCBancaria)")
        CSQL.AppendLine("VALUES")
        CSQL.AppendLine("           (@Cd_ContaDespesa")
        CSQL.AppendLine("           ,@Cd_TipoLanCCBancaria")
        CSQL.AppendLine("           ,@Fl_DigitarNumero")
        CSQL.AppendLine("           ,@Fl_PermitirDuplicidadeNumero")
        CSQL.AppendLine("           ,@Fl_PermitirFavorecido")
        CSQL.AppendLine("           ,@Fl_PermitirNaoDigDt_LanConta")
        CSQL.AppendLine("           ,@Fl_PermitirValorNegativo")
        CSQL.AppendLine("           ,@Fl_PermitirValorPositivo")
        CSQL.AppendLine("           ,@Ic_Sincronizado")
        CSQL.AppendLine("           ,@Nm_TipoLanCCBancaria)")
        Return CSQL.ToString

    End Function
    ''' <summary>
    ''' The key appears only in WHERE, so an update can never change a type's code; a code with no
    ''' matching row updates nothing and raises no error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim CSQL As New System.Text.StringBuilder
        CSQL.AppendLine("Update TipoLanCCBancaria")
        CSQL.AppendLine("SET    Cd_ContaDespesa = @Cd_ContaDespesa")
        CSQL.AppendLine("      ,Fl_DigitarNumero = @Fl_DigitarNumero")
        CSQL.AppendLine("      ,Fl_PermitirDuplicidadeNumero = @Fl_PermitirDuplicidadeNumero")
        CSQL.AppendLine("      ,Fl_PermitirFavorecido = @Fl_PermitirFavorecido")
        CSQL.AppendLine("      ,Fl_PermitirNaoDigDt_LanConta = @Fl_PermitirNaoDigDt_LanConta")
        CSQL.AppendLine("      ,Fl_PermitirValorNegativo = @Fl_PermitirValorNegativo")
        CSQL.AppendLine("      ,Fl_PermitirValorPositivo = @Fl_PermitirValorPositivo")
        CSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        CSQL.AppendLine("      ,Nm_TipoLanCCBancaria = @Nm_TipoLanCCBancaria")
        CSQL.AppendLine("WHERE  Cd_TipoLanCCBancaria = @Cd_TipoLanCCBancaria")

        Return CSQL.ToString
    End Function
    Friend Shared Function _consultarSQLDelete() As String
        Dim CSQL As New System.Text.StringBuilder
        CSQL.AppendLine("DELETE ")
        CSQL.AppendLine("FROM   TipoLanCCBancaria")
        CSQL.AppendLine("WHERE  Cd_TipoLanCCBancaria = @Cd_TipoLanCCBancaria")
        Return CSQL.ToString
    End Function
    ''' <summary>
    ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM of a fixed string literal followed by nine data
    ''' columns; the key itself is left out of the sum. This must run after each insert or update of
    ''' the row, or _selectValidarCheckSumDeRegistroPAFSQL returns a nonzero difference.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim CSQL As New System.Text.StringBuilder
        CSQL.AppendLine("Update TipoLanCCBancaria")
        CSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_ContaDespesa")
        CSQL.AppendLine("      ,Fl_DigitarNumero")
        CSQL.AppendLine("      ,Fl_PermitirDuplicidadeNumero")
        CSQL.AppendLine("      ,Fl_PermitirFavorecido")
        CSQL.AppendLine("      ,Fl_PermitirNaoDigDt_LanConta")
        CSQL.AppendLine("      ,Fl_PermitirValorNegativo")
        CSQL.AppendLine("      ,Fl_PermitirValorPositivo")
        CSQL.AppendLine("      ,Ic_Sincronizado")
        CSQL.AppendLine("      ,Nm_TipoLanCCBancaria)")
        CSQL.AppendLine("WHERE  Cd_TipoLanCCBancaria = @Cd_TipoLanCCBancaria")
        Return CSQL.ToString
    End Function
    ''' <summary>
    ''' Despite the column's name, No_CheckSum receives the table's row count, for example 12 after
    ''' twelve inserts; if CheckSumTabela has no row for TipoLanCCBancaria, the update changes
    ''' nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim CSQL As New System.Text.StringBuilder()
        CSQL.AppendLine("UPDATE CheckSumTabela")
        CSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM TipoLanCCBancaria)")
        CSQL.AppendLine("WHERE  Nm_Tabela = 'TipoLanCCBancaria'")
        Return CSQL.ToString
    End Function
    ''' <summary>
    ''' Returns the live row count minus the stored count: 12 rows against a stored 10 gives 2, one
    ''' deletion after stamping gives -1, and 0 means the counts match. With no CheckSumTabela row,
    ''' the subquery is NULL and so is the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim CSQL As New System.Text.StringBuilder()
        CSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        CSQL.AppendLine("                             FROM   CheckSumTabela")
        CSQL.AppendLine("                            WHERE  Nm_Tabela = 'TipoLanCCBancaria') As Qt_DiferencaCheckSum")
        CSQL.AppendLine("FROM   TipoLanCCBancaria")
        Return CSQL.ToString
    End Function
    ''' <summary>
    ''' Recomputes the checksum over the same literal and columns, in the same order as
    ''' _selectUpDateCheckSumDeRegistroPAFSQL, and subtracts it from the stored value, so 0 means
    ''' the row is unchanged since stamping. The two column lists must stay identical, or every row
    ''' reports a difference. An unknown key yields no row at all.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim CSQL As New System.Text.StringBuilder
        CSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_ContaDespesa")
        CSQL.AppendLine("      ,Fl_DigitarNumero")
        CSQL.AppendLine("      ,Fl_PermitirDuplicidadeNumero")
        CSQL.AppendLine("      ,Fl_PermitirFavorecido")
        CSQL.AppendLine("      ,Fl_PermitirNaoDigDt_LanConta")
        CSQL.AppendLine("      ,Fl_PermitirValorNegativo")
        CSQL.AppendLine("      ,Fl_PermitirValorPositivo")
        CSQL.AppendLine("      ,Ic_Sincronizado")
        CSQL.AppendLine("      ,Nm_TipoLanCCBancaria)")
        CSQL.AppendLine("FROM   TipoLanCCBancaria")
        CSQL.AppendLine("WHERE  Cd_TipoLanCCBancaria = @Cd_TipoLanCCBancaria")
        Return CSQL.ToString
    End Function
#End Region
End Class
