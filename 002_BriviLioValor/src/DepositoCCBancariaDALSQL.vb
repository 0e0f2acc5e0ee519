' Builds the SQL text for the DepositoCCBancaria table: generating a new code, filtered and keyed
' selects, insert, update and delete, plus checksum statements that stamp and verify rows and the
' table. Every function is Shared and returns only a string; none opens a connection or binds
' values. The caller must attach parameters whose names match the @ placeholders in each string.
' The optional-filter builders share one pattern: a bAnd flag starts False, the first active
' filter writes WHERE and sets it, and each later filter writes And. Rows are addressed by
' Cd_DepositoCCBancaria together with Cd_PessoaUsuaria, and each checksum stamp function has a
' validation counterpart that recomputes the same expression and subtracts it.
Imports Firebirdsql.Data.FirebirdClient

Friend Class DepositoCCBancariaDALSQL

#Region "Select Identificador"

    ''' <summary>
    ''' Returns two statements in one string: a select that produces the new code, and an update
    ''' that advances the counter row for 'Cd_DepositoCCBancaria'. The select comes first, so it
    ''' reports the counter value from before the increment. If only the select were executed, the
    ''' next call would hand out the same code again.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SqlBuilder As New System.Text.StringBuilder

        ' The code is built by turning the counter and Parametro.No_BD into text, joining them and
        ' converting back to integer. For example, counter 41 and No_BD 3 give '41' + '3' = '413',
        ' so 413. The joined digits must fit an integer, so a long counter followed by a long
        ' No_BD overflows the conversion.
        SqlBuilder.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        ' No join condition links the two tables, so one row comes back for each pairing that
        ' passes the Nm_Atributo filter.
        SqlBuilder.AppendLine("From SequenciadorGeral, Parametro")
        SqlBuilder.AppendLine("Where Nm_Atributo = 'Cd_DepositoCCBancaria'")

        ' Only this blank line separates the select from the update in the returned text.
        SqlBuilder.AppendLine("")

        SqlBuilder.AppendLine("UPDATE SequenciadorGeral")
        SqlBuilder.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        SqlBuilder.AppendLine("WHERE  Nm_Atributo = 'Cd_DepositoCCBancaria'")

        Return SqlBuilder.ToString
    End Function

#End Region

#Region "Select"

    Friend Shared Function _consultarSQLSelect(
            Optional ByVal CdDepositoCCBancaria As Integer = 0,
            Optional ByVal CdPessoaUsuaria As Integer = 0,
            Optional ByVal DtLanPrevistoInicial As Date = #00:00:00#,
            Optional ByVal DtLanPrevistoFinal As Date = #00:00:00#,
            Optional ByVal NoLancamentoCaixaGeral As Integer = 0,
            Optional ByVal NoLanCcBancaria As Integer = 0,
            Optional ByVal CdConta As Integer = 0,
            Optional ByVal VlCheque As Decimal = 0,
            Optional ByVal VlDinheiro As Decimal = 0
        ) As String
        Dim SqlBuilder As New System.Text.StringBuilder
        ' Starts False; the first filter that applies writes WHERE and sets it, and every later
        ' one writes And, so the clause is valid for any subset of filters.
        Dim bAnd As Boolean

        SqlBuilder.AppendLine("SELECT ")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Cd_Agencia,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Cd_Banco,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Cd_Conta,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Cd_DepositoCCBancaria,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Cd_PessoaUsuaria,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Dt_LanPrevisto,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Ic_Sincronizado,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.No_LancamentoCaixaGeral,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.No_LanCcBancaria,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Vl_DepositoEmCheque,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Vl_DepositoEmDinheiro,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Id_Lancamento,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Dt_Movimento,")
        ' BINARY_CHECKSUM(*) is computed over every column of the row and returned as No_CheckSum.
        ' _obterNoCheckSumSQLSelect computes the same expression for a keyed row, so a value read
        ' here can be compared with a later one from there.
        SqlBuilder.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SqlBuilder.AppendLine("FROM   DepositoCCBancaria")

        '####################################################################################################
        ' Montando a clausula Where das Chaves Primárias
        '####################################################################################################'

        If CdDepositoCCBancaria <> 0 Then
            If bAnd = False Then
                ' AppendLine leaves WHERE and the condition on separate lines, which the database
                ' reads as ordinary whitespace.
                SqlBuilder.AppendLine("WHERE    ")
                bAnd = True
            Else
                SqlBuilder.AppendLine("         And ")
            End If
            SqlBuilder.AppendLine("DepositoCCBancaria.Cd_DepositoCCBancaria=@CdDepositoCCBancaria")
        End If

        If CdPessoaUsuaria <> 0 Then
            If bAnd = False Then
                SqlBuilder.AppendLine("WHERE    ")
                bAnd = True
            Else
                SqlBuilder.AppendLine("         And ")
            End If
            SqlBuilder.AppendLine("DepositoCCBancaria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' The range applies only when both dates are set; if only one is given, no date condition
        ' is written at all. Between includes both ends, but if the final date is bound at
        ' midnight, a Dt_LanPrevisto with a later time on that day falls outside the range.
        If DtLanPrevistoInicial <> #00:00:00# And DtLanPrevistoFinal <> #00:00:00# Then
            If bAnd = False Then
                SqlBuilder.AppendLine("WHERE    ")
                bAnd = True
            Else
                SqlBuilder.AppendLine("         And ")
            End If
            SqlBuilder.AppendLine("DepositoCCBancaria.Dt_LanPrevisto Between @DtLanPrevistoInicial AND @DtLanPrevistoFinal")
        End If

        If NoLancamentoCaixaGeral <> 0 Then
            If bAnd = False Then
                SqlBuilder.AppendLine("WHERE    ")
                bAnd = True
            Else
                SqlBuilder.AppendLine("         And ")
            End If
            SqlBuilder.AppendLine("DepositoCCBancaria.No_LancamentoCaixaGeral=@NoLancamentoCaixaGeral")
        End If

        If NoLanCcBancaria <> 0 Then
            If bAnd = False Then
                SqlBuilder.AppendLine("WHERE    ")
                bAnd = True
            Else
                SqlBuilder.AppendLine("         And ")
            End If
            SqlBuilder.AppendLine("DepositoCCBancaria.No_LanCcBancaria=@NoLanCcBancaria")
        End If

        If CdConta <> 0 Then
            If bAnd = False Then
                ' From this filter on, Append keeps WHERE or And on the same line as the
                ' condition, and the AppendLine after the value ends the line.
                SqlBuilder.Append("WHERE    ")
                bAnd = True
            Else
                SqlBuilder.Append("         And ")
            End If
            ' The account number goes into the text as its integer digits, so 1234 gives
            ' DepositoCCBancaria.Cd_Conta = 1234, and no parameter is bound for it.
            SqlBuilder.Append("DepositoCCBancaria.Cd_Conta = ").AppendLine(CdConta)
        End If

        If VlCheque <> 0 Then
            If bAnd = False Then
                SqlBuilder.Append("WHERE    ")
                bAnd = True
            Else
                SqlBuilder.Append("         And ")
            End If
            ' Replace first turns the Decimal into text using the current culture, then swaps any
            ' comma for a period. In a comma-decimal culture 150.5 prints as 150,5 and becomes
            ' 150.5; in a period-decimal culture the text is already 150.5 and passes unchanged.
            ' Decimal text carries no group separators, so only the decimal comma is affected.
            SqlBuilder.Append("DepositoCCBancaria.Vl_DepositoEmCheque = ").AppendLine(Replace(VlCheque, ",", "."))
        End If

        If VlDinheiro <> 0 Then
            If bAnd = False Then
                SqlBuilder.Append("WHERE    ")
                bAnd = True
            Else
                SqlBuilder.Append("         And ")
            End If
            ' Same culture-dependent conversion as the cheque amount, applied to the cash amount.
            SqlBuilder.Append("DepositoCCBancaria.Vl_DepositoEmDinheiro = ").AppendLine(Replace(VlDinheiro, ",", "."))
        End If

        ' With no filter set, the text ends at FROM and selects the whole table.
        Return SqlBuilder.ToString
    End Function

#End Region

#Region "Obter"

    ''' <summary>
    ''' Returns the same columns as _consultarSQLSelect but filters only by the two key parts. The
    ''' arguments are ByRef yet never assigned, so the caller's variables stay as passed. If both
    ''' are zero, the text has no WHERE and every row is returned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdDepositoCCBancaria As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim SqlBuilder As New System.Text.StringBuilder
        Dim bAnd As Boolean

        SqlBuilder.AppendLine("SELECT ")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Cd_Agencia,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Cd_Banco,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Cd_Conta,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Cd_DepositoCCBancaria,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Cd_PessoaUsuaria,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Dt_LanPrevisto,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Ic_Sincronizado,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.No_LancamentoCaixaGeral,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.No_LanCcBancaria,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Vl_DepositoEmCheque,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Vl_DepositoEmDinheiro,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Id_Lancamento,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Dt_Movimento,")
        SqlBuilder.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SqlBuilder.AppendLine("FROM   DepositoCCBancaria")

        '####################################################################################################
        ' Montando a clausula Where das Chaves Primárias
        '####################################################################################################'

        If CdDepositoCCBancaria <> 0 Then
            If bAnd = False Then
                SqlBuilder.AppendLine("WHERE    ")
                bAnd = True
            Else
                SqlBuilder.AppendLine("         And ")
            End If
            SqlBuilder.AppendLine("DepositoCCBancaria.Cd_DepositoCCBancaria=@CdDepositoCCBancaria")
        End If

        If CdPessoaUsuaria <> 0 Then
            If bAnd = False Then
                SqlBuilder.AppendLine("WHERE    ")
                bAnd = True
            Else
                SqlBuilder.AppendLine("         And ")
            End If
            SqlBuilder.AppendLine("DepositoCCBancaria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SqlBuilder.ToString
    End Function

#End Region

#Region "Existi"

    ''' <summary>
    ''' Lists the same columns as _obterSQLSelect, with Cd_PessoaUsuaria first and without the
    ''' checksum column, under the same optional key filters. It yields rows, not a count or flag.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdDepositoCCBancaria As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim SqlBuilder As New System.Text.StringBuilder
        Dim bAnd As Boolean

        SqlBuilder.AppendLine("SELECT ")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Cd_PessoaUsuaria,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Cd_Agencia,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Cd_Banco,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Cd_Conta,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Cd_DepositoCCBancaria,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Dt_LanPrevisto,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Ic_Sincronizado,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.No_LancamentoCaixaGeral,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.No_LanCcBancaria,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Vl_DepositoEmCheque,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Vl_DepositoEmDinheiro,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Id_Lancamento,")
        SqlBuilder.AppendLine("       DepositoCCBancaria.Dt_Movimento")
        SqlBuilder.AppendLine("FROM   DepositoCCBancaria")

        If CdDepositoCCBancaria <> 0 Then
            If bAnd = False Then
                SqlBuilder.AppendLine("WHERE    ")
                bAnd = True
            Else
                SqlBuilder.AppendLine("         And ")
            End If
            SqlBuilder.AppendLine("DepositoCCBancaria.Cd_DepositoCCBancaria=@CdDepositoCCBancaria")
        End If

        If CdPessoaUsuaria <> 0 Then
            If bAnd = False Then
                SqlBuilder.AppendLine("WHERE    ")
                bAnd = True
            Else
                SqlBuilder.AppendLine("         And ")
            End If
            SqlBuilder.AppendLine("DepositoCCBancaria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SqlBuilder.ToString
    End Function

#End Region

#Region "ObterNoCheckSum"

    ''' <summary>
    ''' Selects only the BINARY_CHECKSUM(*) of the rows matching the given keys, the same expression
    ''' the other selects return as No_CheckSum.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdDepositoCCBancaria As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim SqlBuilder As New System.Text.StringBuilder
        Dim bAnd As Boolean

        SqlBuilder.AppendLine("SELECT ")
        SqlBuilder.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SqlBuilder.AppendLine("FROM   DepositoCCBancaria")

        '####################################################################################################
        ' Montando a clausula Where das Chaves Primárias
        '####################################################################################################'

        If CdDepositoCCBancaria <> 0 Then
            If bAnd = False Then
                SqlBuilder.AppendLine("WHERE    ")
                bAnd = True
            Else
                SqlBuilder.AppendLine("         And ")
            End If
            SqlBuilder.AppendLine("DepositoCCBancaria.Cd_DepositoCCBancaria=@CdDepositoCCBancaria")
        End If

        If CdPessoaUsuaria <> 0 Then
            If bAnd = False Then
                SqlBuilder.AppendLine("WHERE    ")
                bAnd = True
            Else
                SqlBuilder.AppendLine("         And ")
            End If
            SqlBuilder.AppendLine("DepositoCCBancaria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SqlBuilder.ToString
    End Function

#End Region

#Region "Incluir"

    ''' <summary>
    ''' Parameter names here carry underscores and match the 13 column names one for one. This
    ''' statement does not generate Cd_DepositoCCBancaria; _consultarSQLSelectIdentificador is the
    ''' shown builder that produces new codes.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim SqlBuilder As New System.Text.StringBuilder

        SqlBuilder.AppendLine("INSERT INTO DepositoCCBancaria")
        SqlBuilder.AppendLine("           (Cd_Agencia")
        SqlBuilder.AppendLine("           ,Cd_Banco")
        SqlBuilder.AppendLine("           ,Cd_Conta")
        SqlBuilder.AppendLine("           ,Cd_DepositoCCBancaria")
        SqlBuilder.AppendLine("           ,Cd_PessoaUsuaria")
        SqlBuilder.AppendLine("           ,Dt_LanPrevisto")
        SqlBuilder.AppendLine("           ,Ic_Sincronizado")
        SqlBuilder.AppendLine("           ,No_LancamentoCaixaGeral")
        SqlBuilder.AppendLine("           ,No_LanCcBancaria")
        SqlBuilder.AppendLine("           ,Vl_DepositoEmCheque")
        SqlBuilder.AppendLine("           ,Vl_DepositoEmDinheiro")
        SqlBuilder.AppendLine("           ,Id_Lancamento")
        SqlBuilder.AppendLine("           ,Dt_Movimento)")
        SqlBuilder.AppendLine("VALUES")
        SqlBuilder.AppendLine("           (@Cd_Agencia")
        SqlBuilder.AppendLine("           ,@Cd_Banco")
        SqlBuilder.AppendLine("           ,@Cd_Conta")
        SqlBuilder.AppendLine("           ,@Cd_DepositoCCBancaria")
        SqlBuilder.AppendLine("           ,@Cd_PessoaUsuaria")
        SqlBuilder.AppendLine("           ,@Dt_LanPrevisto")
        SqlBuilder.AppendLine("           ,@Ic_Sincronizado")
        SqlBuilder.AppendLine("           ,@No_LancamentoCaixaGeral")
        SqlBuilder.AppendLine("           ,@No_LanCcBancaria")
        SqlBuilder.AppendLine("           ,@Vl_DepositoEmCheque")
        SqlBuilder.AppendLine("           ,@Vl_DepositoEmDinheiro")
        SqlBuilder.AppendLine("           ,@Id_Lancamento")
        SqlBuilder.AppendLine("           ,@Dt_Movimento)")

        Return SqlBuilder.ToString
    End Function

#End Region

#Region "Alterar"

    ''' <summary>
    ''' Sets every column except Cd_DepositoCCBancaria and Cd_PessoaUsuaria, which appear only in
    ''' the WHERE to pick the row, so this statement cannot change a row's key. All 13 parameters
    ''' must be bound.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SqlBuilder As New System.Text.StringBuilder

        SqlBuilder.AppendLine("Update DepositoCCBancaria")
        SqlBuilder.AppendLine("SET    Cd_Agencia = @Cd_Agencia")
        SqlBuilder.AppendLine("      ,Cd_Banco = @Cd_Banco")
        SqlBuilder.AppendLine("      ,Cd_Conta = @Cd_Conta")
        SqlBuilder.AppendLine("      ,Dt_LanPrevisto = @Dt_LanPrevisto")
        SqlBuilder.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SqlBuilder.AppendLine("      ,No_LancamentoCaixaGeral = @No_LancamentoCaixaGeral")
        SqlBuilder.AppendLine("      ,No_LanCcBancaria = @No_LanCcBancaria")
        SqlBuilder.AppendLine("      ,Vl_DepositoEmCheque = @Vl_DepositoEmCheque")
        SqlBuilder.AppendLine("      ,Vl_DepositoEmDinheiro = @Vl_DepositoEmDinheiro")
        SqlBuilder.AppendLine("      ,Id_Lancamento = @Id_Lancamento")
        SqlBuilder.AppendLine("      ,Dt_Movimento = @Dt_Movimento")
        SqlBuilder.AppendLine("WHERE  Cd_DepositoCCBancaria = @Cd_DepositoCCBancaria")
        SqlBuilder.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SqlBuilder.ToString
    End Function

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Removes the rows matching both key parts; there is no optional filter, so both parameters
    ''' must always be bound.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim SqlBuilder As New System.Text.StringBuilder

        SqlBuilder.AppendLine("DELETE ")
        SqlBuilder.AppendLine("FROM   DepositoCCBancaria")
        SqlBuilder.AppendLine("WHERE  Cd_DepositoCCBancaria = @Cd_DepositoCCBancaria")
        SqlBuilder.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SqlBuilder.ToString
    End Function

#End Region

#Region "PAF"

#Region "Atualizacao CheckSum"

    ''' <summary>
    ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM over a fixed string literal followed by eight
    ''' columns of the keyed row. Dt_LanPrevisto, Id_Lancamento, Dt_Movimento and the key columns
    ''' are not in the list, so changing only those leaves the stored value matching. The argument
    ''' list must stay identical to the one in _selectValidarCheckSumDeRegistroPAFSQL, or validation
    ''' reports a difference for untouched rows.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim SqlBuilder As New System.Text.StringBuilder

        SqlBuilder.AppendLine("Update DepositoCCBancaria")
        SqlBuilder.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_Agencia")
        SqlBuilder.AppendLine("      ,Cd_Banco")
        SqlBuilder.AppendLine("      ,Cd_Conta")
        SqlBuilder.AppendLine("      ,Ic_Sincronizado")
        SqlBuilder.AppendLine("      ,No_LancamentoCaixaGeral")
        SqlBuilder.AppendLine("      ,No_LanCcBancaria")
        SqlBuilder.AppendLine("      ,Vl_DepositoEmCheque")
        SqlBuilder.AppendLine("      ,Vl_DepositoEmDinheiro)")
        SqlBuilder.AppendLine("WHERE  Cd_DepositoCCBancaria = @Cd_DepositoCCBancaria")
        SqlBuilder.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")


        Return SqlBuilder.ToString
    End Function

    ''' <summary>
    ''' The value stored for 'DepositoCCBancaria' in CheckSumTabela is the table's row count, so 25
    ''' rows store 25. Any insert or delete not followed by this update makes
    ''' _selectValidarCheckSumDeTabelaPAFSQL return a nonzero difference.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim SqlBuilder As New System.Text.StringBuilder

        SqlBuilder.AppendLine("UPDATE CheckSumTabela")
        SqlBuilder.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM DepositoCCBancaria)")
        SqlBuilder.AppendLine("WHERE  Nm_Tabela = 'DepositoCCBancaria'")

        Return SqlBuilder.ToString
    End Function

#End Region

#Region "Validar CheckSum"

    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim SqlBuilder As New System.Text.StringBuilder

        ' Returns the current row count minus the stored count: 27 rows against a stored 25 gives
        ' 2, and a negative result means rows are fewer than stamped. If CheckSumTabela has no row
        ' for this table name, the subquery yields NULL and so does the difference. More than one
        ' such row makes the scalar subquery fail.
        SqlBuilder.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SqlBuilder.AppendLine("                             FROM   CheckSumTabela")
        SqlBuilder.AppendLine("                            WHERE  Nm_Tabela = 'DepositoCCBancaria') As Qt_DiferencaCheckSum")
        SqlBuilder.AppendLine("FROM   DepositoCCBancaria")

        Return SqlBuilder.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim SqlBuilder As New System.Text.StringBuilder

        ' Subtracts the recomputed checksum from the stored one. A nonzero result shows that a
        ' listed column changed since the stamp, while an untouched row gives zero. A row whose
        ' No_ChecksumPAF was never set yields NULL, and keys matching no row return no rows.
        SqlBuilder.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_Agencia")
        SqlBuilder.AppendLine("      ,Cd_Banco")
        SqlBuilder.AppendLine("      ,Cd_Conta")
        SqlBuilder.AppendLine("      ,Ic_Sincronizado")
        SqlBuilder.AppendLine("      ,No_LancamentoCaixaGeral")
        SqlBuilder.AppendLine("      ,No_LanCcBancaria")
        SqlBuilder.AppendLine("      ,Vl_DepositoEmCheque")
        SqlBuilder.AppendLine("      ,Vl_DepositoEmDinheiro)")
        SqlBuilder.AppendLine("FROM   DepositoCCBancaria")
        SqlBuilder.AppendLine("WHERE  Cd_DepositoCCBancaria = @Cd_DepositoCCBancaria")
        SqlBuilder.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SqlBuilder.ToString
    End Function

#End Region

#End Region

End Class
