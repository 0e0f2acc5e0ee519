' Builds the SQL text for the DesbloqueioBico table: next-code lookup, filtered and keyed selects,
' an existence select, insert, update and delete. Functions only return strings, and the caller
' binds parameters whose names match the @ placeholders. Those names differ between the select
' builders (CdDesbloqueioBico) and the write statements (Cd_DesbloqueioBico). Optional-filter
' builders use a bAnd flag that turns the first active filter into WHERE and each later one into
' And, so passing no filter selects the whole table. Rows are keyed by Cd_DesbloqueioBico together
' with Cd_PessoaUsuaria.
Imports Firebirdsql.Data.FirebirdClient

Friend Class DesbloqueioBicoDALSQL

#Region "Select Identificador"

    ''' <summary>
    ''' The next code is the highest existing Cd_DesbloqueioBico plus one, taken across all
    ''' Cd_PessoaUsuaria values. IsNull turns the NULL of an empty table into 0, so the first code
    ''' is 1, and a highest code of 57 yields 58. Unlike a counter table, no row is updated here, so
    ''' the value is only read.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SqlBuilder As New System.Text.StringBuilder

        SqlBuilder.AppendLine("Select IsNull(Max(Cd_DesbloqueioBico), 0) + 1 As Cd_DesbloqueioBico")
        SqlBuilder.AppendLine("From   DesbloqueioBico")

        SqlBuilder.AppendLine("")

        Return SqlBuilder.ToString
    End Function

#End Region

#Region "Select"

    Friend Shared Function _consultarSQLSelect(
            Optional ByVal CdBico As Byte = 0,
            Optional ByVal CdDesbloqueioBico As Integer = 0,
            Optional ByVal CdPessoaUsuaria As Integer = 0,
            Optional ByVal DsIdentificacaoCartaoCliente As String = "",
            Optional ByVal DsIdentificacaoCartaoFrentista As String = ""
        ) As String

        Dim SqlBuilder As New System.Text.StringBuilder
        ' Starts False; the first applied filter writes WHERE and sets it, and later ones write
        ' And.
        Dim bAnd As Boolean

        SqlBuilder.AppendLine("SELECT ")
        SqlBuilder.AppendLine("       DesbloqueioBico.Cd_Bico,")
        SqlBuilder.AppendLine("       DesbloqueioBico.Cd_DesbloqueioBico,")
        SqlBuilder.AppendLine("       DesbloqueioBico.Cd_PessoaUsuaria,")
        SqlBuilder.AppendLine("       DesbloqueioBico.Ds_IdentificacaoCartaoCliente,")
        SqlBuilder.AppendLine("       DesbloqueioBico.Ds_IdentificacaoCartaoFrentista,")
        SqlBuilder.AppendLine("       DesbloqueioBico.Qt_Litros,")
        SqlBuilder.AppendLine("       DesbloqueioBico.Vl_Total,")
        SqlBuilder.AppendLine("       DesbloqueioBico.No_SituacaoDesbloqueioDoBico,")
        ' The checksum over every column is returned as No_CheckSum, the same expression
        ' _obterNoCheckSumSQLSelect computes for a keyed row.
        SqlBuilder.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SqlBuilder.AppendLine("FROM   DesbloqueioBico")

        '####################################################################################################
        ' Montando a clausula Where das Chaves Primárias
        '####################################################################################################'
        If CdBico <> 0 Then
            If bAnd = False Then
                SqlBuilder.AppendLine("WHERE    ")
                bAnd = True
            Else
                SqlBuilder.AppendLine("         And ")
            End If
            SqlBuilder.AppendLine("DesbloqueioBico.Cd_Bico=@CdBico")
        End If

        If CdDesbloqueioBico <> 0 Then
            If bAnd = False Then
                SqlBuilder.AppendLine("WHERE    ")
                bAnd = True
            Else
                SqlBuilder.AppendLine("         And ")
            End If
            SqlBuilder.AppendLine("DesbloqueioBico.Cd_DesbloqueioBico=@CdDesbloqueioBico")
        End If

        If CdPessoaUsuaria <> 0 Then
            If bAnd = False Then
                SqlBuilder.AppendLine("WHERE    ")
                bAnd = True
            Else
                SqlBuilder.AppendLine("         And ")
            End If
            SqlBuilder.AppendLine("DesbloqueioBico.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' The column is upper-cased but the text holds no wildcard, so the bound value alone sets
        ' the pattern. Binding '%ABC%' matches any identifier containing ABC once upper-cased,
        ' while a value without % is matched against the whole upper-cased identifier.
        If DsIdentificacaoCartaoCliente.Trim() <> "" Then
            If bAnd = False Then
                SqlBuilder.AppendLine("WHERE    ")
                bAnd = True
            Else
                SqlBuilder.AppendLine("         And ")
            End If
            SqlBuilder.AppendLine("Upper(DesbloqueioBico.Ds_IdentificacaoCartaoCliente) Like @DsIdentificacaoCartaoCliente")
        End If

        ' Same Like matching, applied to the attendant card identifier.
        If DsIdentificacaoCartaoFrentista.Trim() <> "" Then
            If bAnd = False Then
                SqlBuilder.AppendLine("WHERE    ")
                bAnd = True
            Else
                SqlBuilder.AppendLine("         And ")
            End If
            SqlBuilder.AppendLine("Upper(DesbloqueioBico.Ds_IdentificacaoCartaoFrentista) Like @DsIdentificacaoCartaoFrentista")
        End If

        Return SqlBuilder.ToString
    End Function

#End Region

#Region "Obter"

    ''' <summary>
    ''' Filters by the two key parts only, skipping any part passed as zero; with both zero, the
    ''' whole table is returned. The ByRef arguments are never assigned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdDesbloqueioBico As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim SqlBuilder As New System.Text.StringBuilder
        Dim bAnd As Boolean

        SqlBuilder.AppendLine("SELECT ")
        SqlBuilder.AppendLine("       DesbloqueioBico.Cd_Bico,")
        SqlBuilder.AppendLine("       DesbloqueioBico.Cd_DesbloqueioBico,")
        SqlBuilder.AppendLine("       DesbloqueioBico.Cd_PessoaUsuaria,")
        SqlBuilder.AppendLine("       DesbloqueioBico.Ds_IdentificacaoCartaoCliente,")
        SqlBuilder.AppendLine("       DesbloqueioBico.Ds_IdentificacaoCartaoFrentista,")
        SqlBuilder.AppendLine("       DesbloqueioBico.Qt_Litros,")
        SqlBuilder.AppendLine("       DesbloqueioBico.Vl_Total,")
        SqlBuilder.AppendLine("       DesbloqueioBico.No_SituacaoDesbloqueioDoBico,")
        SqlBuilder.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SqlBuilder.AppendLine("FROM   DesbloqueioBico")

        '####################################################################################################
        ' Montando a clausula Where das Chaves Primárias
        '####################################################################################################'

        If CdDesbloqueioBico <> 0 Then
            If bAnd = False Then
                SqlBuilder.AppendLine("WHERE    ")
                bAnd = True
            Else
                SqlBuilder.AppendLine("         And ")
            End If
            SqlBuilder.AppendLine("DesbloqueioBico.Cd_DesbloqueioBico=@CdDesbloqueioBico")
        End If

        If CdPessoaUsuaria <> 0 Then
            If bAnd = False Then
                SqlBuilder.AppendLine("WHERE    ")
                bAnd = True
            Else
                SqlBuilder.AppendLine("         And ")
            End If
            SqlBuilder.AppendLine("DesbloqueioBico.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SqlBuilder.ToString
    End Function

#End Region

#Region "Existi"

    Friend Shared Function _existeSQLSelect() As String
        Dim SqlBuilder As New System.Text.StringBuilder

        SqlBuilder.AppendLine("SELECT ")
        SqlBuilder.AppendLine("       DesbloqueioBico.Cd_Bico,")
        SqlBuilder.AppendLine("       DesbloqueioBico.Cd_DesbloqueioBico,")
        SqlBuilder.AppendLine("       DesbloqueioBico.Cd_PessoaUsuaria,")
        SqlBuilder.AppendLine("       DesbloqueioBico.Ds_IdentificacaoCartaoCliente,")
        SqlBuilder.AppendLine("       DesbloqueioBico.Ds_IdentificacaoCartaoFrentista,")
        SqlBuilder.AppendLine("       DesbloqueioBico.Qt_Litros,")
        SqlBuilder.AppendLine("       DesbloqueioBico.Vl_Total,")
        SqlBuilder.AppendLine("       DesbloqueioBico.No_SituacaoDesbloqueioDoBico")
        SqlBuilder.AppendLine("FROM   DesbloqueioBico")

        SqlBuilder.AppendLine("WHERE  DesbloqueioBico.Cd_DesbloqueioBico=@CdDesbloqueioBico")
        SqlBuilder.AppendLine("       And DesbloqueioBico.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        Return SqlBuilder.ToString
    End Function

#End Region

#Region "ObterNoCheckSum"

    ''' <summary>
    ''' Selects only BINARY_CHECKSUM(*) for the rows matching whichever key parts are nonzero.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdDesbloqueioBico As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim SqlBuilder As New System.Text.StringBuilder
        Dim bAnd As Boolean

        SqlBuilder.AppendLine("SELECT ")
        SqlBuilder.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SqlBuilder.AppendLine("FROM   DesbloqueioBico")

        '####################################################################################################
        ' Montando a clausula Where das Chaves Primárias
        '####################################################################################################'

        If CdDesbloqueioBico <> 0 Then
            If bAnd = False Then
                SqlBuilder.AppendLine("WHERE    ")
                bAnd = True
            Else
                SqlBuilder.AppendLine("         And ")
            End If
            SqlBuilder.AppendLine("DesbloqueioBico.Cd_DesbloqueioBico=@CdDesbloqueioBico")
        End If

        If CdPessoaUsuaria <> 0 Then
            If bAnd = False Then
                SqlBuilder.AppendLine("WHERE    ")
                bAnd = True
            Else
                SqlBuilder.AppendLine("         And ")
            End If
            SqlBuilder.AppendLine("DesbloqueioBico.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SqlBuilder.ToString
    End Function

#End Region

#Region "Incluir"

    ''' <summary>
    ''' Binds eight parameters named like their columns, with underscores. Cd_DesbloqueioBico comes
    ''' from the caller, and _consultarSQLSelectIdentificador gives the highest existing code plus
    ''' one.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim SqlBuilder As New System.Text.StringBuilder

        SqlBuilder.AppendLine("INSERT INTO DesbloqueioBico")
        SqlBuilder.AppendLine("           (Cd_Bico")
        SqlBuilder.AppendLine("           ,Cd_DesbloqueioBico")
        SqlBuilder.AppendLine("           ,Cd_PessoaUsuaria")
        SqlBuilder.AppendLine("           ,Ds_IdentificacaoCartaoCliente")
        SqlBuilder.AppendLine("           ,Ds_IdentificacaoCartaoFrentista")
        SqlBuilder.AppendLine("           ,Qt_Litros")
        SqlBuilder.AppendLine("           ,Vl_Total")
        SqlBuilder.AppendLine("           ,No_SituacaoDesbloqueioDoBico)")
        SqlBuilder.AppendLine("VALUES")
        SqlBuilder.AppendLine("           (@Cd_Bico")
        SqlBuilder.AppendLine("           ,@Cd_DesbloqueioBico")
        SqlBuilder.AppendLine("           ,@Cd_PessoaUsuaria")
        SqlBuilder.AppendLine("           ,@Ds_IdentificacaoCartaoCliente")
        SqlBuilder.AppendLine("           ,@Ds_IdentificacaoCartaoFrentista")
        SqlBuilder.AppendLine("           ,@Qt_Litros")
        SqlBuilder.AppendLine("           ,@Vl_Total")
        SqlBuilder.AppendLine("           ,@No_SituacaoDesbloqueioDoBico)")

        Return SqlBuilder.ToString
    End Function

#End Region

#Region "Alterar"

    ''' <summary>
    ''' SET covers every column except the two key parts, which only select the row, so a row's key
    ''' cannot change through this statement.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SqlBuilder As New System.Text.StringBuilder

        SqlBuilder.AppendLine("Update DesbloqueioBico")
        SqlBuilder.AppendLine("SET    Cd_Bico = @Cd_Bico")
        SqlBuilder.AppendLine("      ,Ds_IdentificacaoCartaoCliente = @Ds_IdentificacaoCartaoCliente")
        SqlBuilder.AppendLine("      ,Ds_IdentificacaoCartaoFrentista = @Ds_IdentificacaoCartaoFrentista")
        SqlBuilder.AppendLine("      ,Qt_Litros = @Qt_Litros")
        SqlBuilder.AppendLine("      ,Vl_Total = @Vl_Total")
        SqlBuilder.AppendLine("      ,No_SituacaoDesbloqueioDoBico = @No_SituacaoDesbloqueioDoBico")
        SqlBuilder.AppendLine("WHERE  Cd_DesbloqueioBico = @Cd_DesbloqueioBico")
        SqlBuilder.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SqlBuilder.ToString
    End Function

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Removes the rows matching both key parts; both parameters must always be bound.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim SqlBuilder As New System.Text.StringBuilder

        SqlBuilder.AppendLine("DELETE ")
        SqlBuilder.AppendLine("FROM   DesbloqueioBico")
        SqlBuilder.AppendLine("WHERE  Cd_DesbloqueioBico = @Cd_DesbloqueioBico")
        SqlBuilder.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SqlBuilder.ToString
    End Function

#End Region

End Class
