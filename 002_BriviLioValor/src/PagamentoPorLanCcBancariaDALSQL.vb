' Builds, as plain strings, the SQL that reads and writes the PagamentoPorLanCcBancaria table,
' which links a payment (Cd_Pagamento) to a bank-account entry (No_LanCcBancaria) for one user
' (Cd_PessoaUsuaria). Every method is Shared, keeps no state and only returns text. The caller
' executes it and binds the @ parameters, so the caller must use the parameter names written here.
' The select builders add a WHERE test only for key values that are not zero, while insert, update
' and delete always match the full three-column key. Other builders keep a row count in
' CheckSumTabela in step with the table, and post, remove and total the LanContaGerencial entries
' produced by a payment made through the bank.
Imports System.Text

''' <summary>
''' All members are Shared, so callers use them through the type name without creating an instance.
''' </summary>
Friend Class PagamentoPorLanCcBancariaDALSQL

#Region "Constantes"

#End Region

#Region "Enumeradores"

#End Region

#Region "Construtor"

#End Region

#Region "Métodos Protegidos"

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim instrucaoSQL As New StringBuilder

        Return instrucaoSQL.ToString

    End Function

    ''' <summary>
    ''' Returns every column plus a per-row checksum. Comparing an Integer with Nothing compares it
    ''' with 0, so an argument left out or passed as 0 adds no filter. With all three at 0 the text
    ''' has no WHERE and selects every row. Example: CdPagamento=5, CdPessoaUsuaria=0,
    ''' NoLanCcBancaria=7 gives WHERE, the Cd_Pagamento test, an And line, then the No_LanCcBancaria
    ''' test.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPagamento As Integer = Nothing, _
                                               Optional ByVal CdPessoaUsuaria As Integer = Nothing, _
                                               Optional ByVal NoLanCcBancaria As Integer = Nothing) As String

        Dim instrucaoSQL As New StringBuilder

        instrucaoSQL.AppendLine("SELECT ")
        instrucaoSQL.AppendLine("       PagamentoPorLanCcBancaria.Cd_Pagamento,")
        instrucaoSQL.AppendLine("       PagamentoPorLanCcBancaria.Cd_PessoaUsuaria,")
        instrucaoSQL.AppendLine("       PagamentoPorLanCcBancaria.Ic_Sincronizado,")
        instrucaoSQL.AppendLine("       PagamentoPorLanCcBancaria.No_LanCcBancaria,")
        ' SQL Server computes BINARY_CHECKSUM(*) from every column of the row, so comparing it
        ' with a value read earlier shows whether the row's contents differ.
        instrucaoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        instrucaoSQL.AppendLine("FROM   PagamentoPorLanCcBancaria")

        ' Starts False, so the first active filter writes WHERE and sets it; each later filter
        ' writes And instead. The three blocks below must keep this shape for the clause to stay
        ' valid.
        Dim where As Boolean

        If CdPagamento <> Nothing Then
            If Not where Then
                instrucaoSQL.AppendLine("WHERE    ")
                where = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If

            ' Filter parameters here have no underscores (@CdPagamento), unlike those in the
            ' insert, update and delete scripts, so the caller must bind these exact names.
            instrucaoSQL.AppendLine("PagamentoPorLanCcBancaria.Cd_Pagamento=@CdPagamento")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If Not where Then
                instrucaoSQL.AppendLine("WHERE    ")
                where = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If

            instrucaoSQL.AppendLine("PagamentoPorLanCcBancaria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoLanCcBancaria <> Nothing Then
            If Not where Then
                instrucaoSQL.AppendLine("WHERE    ")
                where = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If

            instrucaoSQL.AppendLine("PagamentoPorLanCcBancaria.No_LanCcBancaria=@NoLanCcBancaria")
        End If

        Return instrucaoSQL.ToString

    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, but all three keys are required arguments; a
    ''' 0 still drops that filter. The ByRef arguments are only read here, never assigned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer) As String

        Dim instrucaoSQL As New StringBuilder

        instrucaoSQL.AppendLine("SELECT ")
        instrucaoSQL.AppendLine("       PagamentoPorLanCcBancaria.Cd_Pagamento,")
        instrucaoSQL.AppendLine("       PagamentoPorLanCcBancaria.Cd_PessoaUsuaria,")
        instrucaoSQL.AppendLine("       PagamentoPorLanCcBancaria.Ic_Sincronizado,")
        instrucaoSQL.AppendLine("       PagamentoPorLanCcBancaria.No_LanCcBancaria,")
        instrucaoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        instrucaoSQL.AppendLine("FROM   PagamentoPorLanCcBancaria")

        Dim where As Boolean

        If CdPagamento <> Nothing Then
            If Not where Then
                instrucaoSQL.AppendLine("WHERE    ")
                where = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If

            instrucaoSQL.AppendLine("PagamentoPorLanCcBancaria.Cd_Pagamento=@CdPagamento")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If Not where Then
                instrucaoSQL.AppendLine("WHERE    ")
                where = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If

            instrucaoSQL.AppendLine("PagamentoPorLanCcBancaria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoLanCcBancaria <> Nothing Then
            If Not where Then
                instrucaoSQL.AppendLine("WHERE    ")
                where = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If

            instrucaoSQL.AppendLine("PagamentoPorLanCcBancaria.No_LanCcBancaria=@NoLanCcBancaria")
        End If

        Return instrucaoSQL.ToString

    End Function

    ''' <summary>
    ''' Applies the same key filters as the select builders but returns no checksum, and
    ''' Cd_PessoaUsuaria comes first. A caller reading by column position must use this order, not
    ''' the order from _consultarSQLSelect.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer) As String

        Dim instrucaoSQL As New StringBuilder

        instrucaoSQL.AppendLine("SELECT ")
        instrucaoSQL.AppendLine("       PagamentoPorLanCcBancaria.Cd_PessoaUsuaria,")
        instrucaoSQL.AppendLine("       PagamentoPorLanCcBancaria.Cd_Pagamento,")
        instrucaoSQL.AppendLine("       PagamentoPorLanCcBancaria.Ic_Sincronizado,")
        instrucaoSQL.AppendLine("       PagamentoPorLanCcBancaria.No_LanCcBancaria")
        instrucaoSQL.AppendLine("FROM   PagamentoPorLanCcBancaria")

        Dim where As Boolean

        If CdPagamento <> Nothing Then
            If Not where Then
                instrucaoSQL.AppendLine("WHERE    ")
                where = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If

            instrucaoSQL.AppendLine("PagamentoPorLanCcBancaria.Cd_Pagamento=@CdPagamento")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If Not where Then
                instrucaoSQL.AppendLine("WHERE    ")
                where = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If

            instrucaoSQL.AppendLine("PagamentoPorLanCcBancaria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoLanCcBancaria <> Nothing Then
            If Not where Then
                instrucaoSQL.AppendLine("WHERE    ")
                where = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If

            instrucaoSQL.AppendLine("PagamentoPorLanCcBancaria.No_LanCcBancaria=@NoLanCcBancaria")
        End If

        Return instrucaoSQL.ToString

    End Function

    ''' <summary>
    ''' Selects only the per-row checksum, with the same rule that a zero key adds no filter. A
    ''' caller can fetch the current checksum of the matched rows without reading their columns.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer) As String

        Dim instrucaoSQL As New StringBuilder

        instrucaoSQL.AppendLine("SELECT ")
        instrucaoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        instrucaoSQL.AppendLine("FROM   PagamentoPorLanCcBancaria")

        Dim where As Boolean

        If CdPagamento <> Nothing Then
            If Not where Then
                instrucaoSQL.AppendLine("WHERE    ")
                where = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If

            instrucaoSQL.AppendLine("PagamentoPorLanCcBancaria.Cd_Pagamento=@CdPagamento")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If Not where Then
                instrucaoSQL.AppendLine("WHERE    ")
                where = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If

            instrucaoSQL.AppendLine("PagamentoPorLanCcBancaria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoLanCcBancaria <> Nothing Then
            If Not where Then
                instrucaoSQL.AppendLine("WHERE    ")
                where = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If

            instrucaoSQL.AppendLine("PagamentoPorLanCcBancaria.No_LanCcBancaria=@NoLanCcBancaria")
        End If

        Return instrucaoSQL.ToString

    End Function

    Friend Shared Function _consultarSQLInsert() As String

        Dim instrucaoSQL As New StringBuilder

        instrucaoSQL.AppendLine("INSERT INTO PagamentoPorLanCcBancaria")
        instrucaoSQL.AppendLine("           (Cd_Pagamento")
        instrucaoSQL.AppendLine("           ,Cd_PessoaUsuaria")
        instrucaoSQL.AppendLine("           ,Ic_Sincronizado")
        instrucaoSQL.AppendLine("           ,No_LanCcBancaria)")
        instrucaoSQL.AppendLine("VALUES")
        instrucaoSQL.AppendLine("           (@Cd_Pagamento")
        instrucaoSQL.AppendLine("           ,@Cd_PessoaUsuaria")
        instrucaoSQL.AppendLine("           ,@Ic_Sincronizado")
        instrucaoSQL.AppendLine("           ,@No_LanCcBancaria)")

        Return instrucaoSQL.ToString

    End Function

    ''' <summary>
    ''' Changes only Ic_Sincronizado. All three key columns are required in the WHERE, so a key that
    ''' matches nothing updates zero rows without an error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim instrucaoSQL As New StringBuilder
        instrucaoSQL.AppendLine("Update PagamentoPorLanCcBancaria")
        instrucaoSQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        instrucaoSQL.AppendLine("WHERE  Cd_Pagamento = @Cd_Pagamento")
        instrucaoSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        instrucaoSQL.AppendLine("       And No_LanCcBancaria = @No_LanCcBancaria")

        Return instrucaoSQL.ToString
    End Function

    ''' <summary>
    ''' Deletes by the same full three-column key as the update, using the same underscore parameter
    ''' names.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim instrucaoSQL As New StringBuilder
        instrucaoSQL.AppendLine("DELETE ")
        instrucaoSQL.AppendLine("FROM   PagamentoPorLanCcBancaria")
        instrucaoSQL.AppendLine("WHERE  Cd_Pagamento = @Cd_Pagamento")
        instrucaoSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        instrucaoSQL.AppendLine("       And No_LanCcBancaria = @No_LanCcBancaria")

        Return instrucaoSQL.ToString
    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim sql As New StringBuilder

        sql.AppendLine("Update PagamentoPorLanCcBancaria")
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'" & "Ic_Sincronizado")
        sql.AppendLine("WHERE  Cd_Pagamento = @Cd_Pagamento")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And No_LanCcBancaria = @No_LanCcBancaria")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Stores this table's current row count in the CheckSumTabela row whose Nm_Tabela names it; if
    ''' that row does not exist, nothing is updated.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM PagamentoPorLanCcBancaria)")
        sql.AppendLine("WHERE  Nm_Tabela = 'PagamentoPorLanCcBancaria'")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns, as Qt_DiferencaCheckSum, the live row count minus the count stored by
    ''' _selectUpDateCheckSumDeTabelaPAFSQL. Example: stored 40 and the table now holds 42 gives 2;
    ''' a result of 0 means the count matches the last update. If CheckSumTabela has no row for this
    ''' table, the subquery yields NULL and so does the difference.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'PagamentoPorLanCcBancaria') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   PagamentoPorLanCcBancaria")

        Return sql.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'" & "Ic_Sincronizado")
        sql.AppendLine("WHERE  Cd_Pagamento = @Cd_Pagamento")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And No_LanCcBancaria = @No_LanCcBancaria")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Removes every process-26 LanContaGerencial entry for the user and payment, which are the
    ''' entries the include script below writes. Running it first stops a later include from leaving
    ''' a second set for the same payment.
    ''' </summary>
    Friend Shared Function _excluirLancamentoContaGerencialSQL() As String

        Dim sql As New StringBuilder

        sql.AppendLine("DELETE")
        sql.AppendLine("FROM   LanContaGerencial")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Cd_ProcessoContaGerencial = 26")
        sql.AppendLine("       And Cd_Pagamento = @CdPagamento")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns a multi-statement batch that posts the ledger entries for one payment made through
    ''' the bank. It stages rows in a session temporary table, copies them into LanContaGerencial
    ''' with new entry numbers, advances two counters in SequenciadorGeral, then drops the temporary
    ''' table. The whole text must therefore run as one batch on one connection. If the batch stops
    ''' before the DROP, the temporary table stays in that session and a rerun there fails at CREATE
    ''' TABLE.
    ''' </summary>
    Friend Shared Function _incluirLancamentoContaGerencialSQL() As String

        Dim sql As New StringBuilder

        sql.AppendLine("CREATE TABLE #tempLanContaGerencial(")
        sql.AppendLine("    Cd_PessoaUsuaria int NOT NULL,")
        sql.AppendLine("    No_Lancamento int NOT NULL,")
        sql.AppendLine("    Cd_ContaGerencial int NOT NULL,")
        sql.AppendLine("    Dt_Lancamento datetime NOT NULL,")
        sql.AppendLine("    Nm_Historico varchar(80) NULL,")
        sql.AppendLine("    Vl_Lancamento money NULL,")
        sql.AppendLine("    Fl_IncluidoPorFecDiario bit NULL,")
        sql.AppendLine("    No_OrdemLancFecDiario tinyint NULL,")
        sql.AppendLine("    Cd_CentroDeResultado int NOT NULL,")
        sql.AppendLine("    Cd_Pessoa int NULL,")
        sql.AppendLine("    Cd_Caixa int NULL,")
        sql.AppendLine("    Cd_Produto int NULL,")
        sql.AppendLine("    Cd_ConBan int NULL,")
        sql.AppendLine("    Cd_Pagamento int NULL,")
        sql.AppendLine("    No_ContasAPagar int NULL,")
        sql.AppendLine("    Cd_ProcessoContaGerencial int NULL)")
        ' First staged row for each linked bank entry: the bank account's asset ledger account
        ' (ConBan.Cd_ContaGerencialAtivo), the bank entry's value unchanged, and the payable's
        ' Cd_Pessoa. Because the joins are inner joins, a link with no matching
        ' ParametroContaGerencial, bank entry, payment, payable or bank account stages nothing.
        sql.AppendLine("INSERT INTO #tempLanContaGerencial")
        sql.AppendLine("SELECT      PagamentoPorLanCcBancaria.Cd_PessoaUsuaria,")
        sql.AppendLine("            0 As No_Lancamento,")
        sql.AppendLine("            ConBan.Cd_ContaGerencialAtivo As Cd_ContaGerencial,")
        sql.AppendLine("            LanCcBancaria.Dt_LanPrevisto As Dt_Lancamento,")
        sql.AppendLine("            '' As Nm_Historico,")
        sql.AppendLine("            LanCcBancaria.Vl_Lancamento As Vl_Lancamento,")
        sql.AppendLine("            0 As Fl_IncluidoPorFecDiario,")
        sql.AppendLine("            0 As No_OrdemLancFecDiario,")
        sql.AppendLine("            1 As Cd_CentroDeResultado,")
        sql.AppendLine("            ContaAPagar.Cd_Pessoa As Cd_Pessoa,")
        sql.AppendLine("            NULL As Cd_Caixa,")
        sql.AppendLine("            NULL As Cd_Produto,")
        sql.AppendLine("            ConBan.Cd_ConBan As Cd_ConBan,")
        sql.AppendLine("            PagamentoDeConta.Cd_Pagamento As Cd_Pagamento,")
        sql.AppendLine("            ContaAPagar.No_ContasAPagar,")
        sql.AppendLine("            26 As Cd_ProcessoContaGerencial --PAGAMENTO DE CONTA PELO BANCO")
        sql.AppendLine("FROM        PagamentoPorLanCcBancaria")
        sql.AppendLine("            INNER JOIN ParametroContaGerencial ON ParametroContaGerencial.Cd_PessoaUsuaria = PagamentoPorLanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("            INNER JOIN LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = PagamentoPorLanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                       And LanCcBancaria.No_LanCcBancaria = PagamentoPorLanCcBancaria.No_LanCcBancaria")
        sql.AppendLine("            INNER JOIN PagamentoDeConta ON PagamentoDeConta.Cd_PessoaUsuaria = PagamentoPorLanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                       And PagamentoDeConta.Cd_Pagamento = PagamentoPorLanCcBancaria.Cd_Pagamento")
        sql.AppendLine("            INNER JOIN ContaAPagar ON ContaAPagar.Cd_PessoaUsuaria = PagamentoDeConta.Cd_PessoaUsuaria")
        sql.AppendLine("                       And ContaAPagar.No_ContasAPagar = PagamentoDeConta.No_ContasAPagar")
        ' The bank entry's bank, agency and account numbers select the ConBan row, which supplies
        ' both the asset account and Cd_ConBan.
        sql.AppendLine("            INNER JOIN ConBan ON ConBan.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                       And ConBan.Cd_Banco = LanCcBancaria.Cd_Banco")
        sql.AppendLine("                       And ConBan.Cd_Agencia = LanCcBancaria.Cd_Agencia")
        sql.AppendLine("                       And ConBan.Cd_Conta = LanCcBancaria.Cd_Conta")
        ' Filters only by user and payment, so a payment linked to several bank entries stages one
        ' row here for each entry.
        sql.AppendLine("WHERE       PagamentoPorLanCcBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("            And PagamentoPorLanCcBancaria.Cd_Pagamento = @CdPagamento")
        ' Counterpart row for each of the same matches: the user's Cd_ContaAReceber account, the
        ' value negated and no Cd_Pessoa. Example: a bank entry of 250.00 stages +250.00 on the
        ' asset account and -250.00 here, so each pair sums to zero.
        sql.AppendLine("INSERT INTO #tempLanContaGerencial")
        sql.AppendLine("SELECT      PagamentoPorLanCcBancaria.Cd_PessoaUsuaria,")
        sql.AppendLine("            0 As No_Lancamento,")
        sql.AppendLine("            ParametroContaGerencial.Cd_ContaAReceber As Cd_ContaGerencial,")
        sql.AppendLine("            LanCcBancaria.Dt_LanPrevisto As Dt_Lancamento,")
        sql.AppendLine("            '' As Nm_Historico,")
        sql.AppendLine("            LanCcBancaria.Vl_Lancamento * -1 As Vl_Lancamento,")
        sql.AppendLine("            0 As Fl_IncluidoPorFecDiario,")
        sql.AppendLine("            0 As No_OrdemLancFecDiario,")
        sql.AppendLine("            1 As Cd_CentroDeResultado,")
        sql.AppendLine("            NULL As Cd_Pessoa,")
        sql.AppendLine("            NULL As Cd_Caixa,")
        sql.AppendLine("            NULL As Cd_Produto,")
        sql.AppendLine("            ConBan.Cd_ConBan As Cd_ConBan,")
        sql.AppendLine("            PagamentoDeConta.Cd_Pagamento As Cd_Pagamento,")
        sql.AppendLine("            ContaAPagar.No_ContasAPagar,")
        sql.AppendLine("            26 As Cd_ProcessoContaGerencial --PAGAMENTO DE CONTA PELO BANCO")
        sql.AppendLine("FROM        PagamentoPorLanCcBancaria")
        sql.AppendLine("            INNER JOIN ParametroContaGerencial ON ParametroContaGerencial.Cd_PessoaUsuaria = PagamentoPorLanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("            INNER JOIN LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = PagamentoPorLanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                       And LanCcBancaria.No_LanCcBancaria = PagamentoPorLanCcBancaria.No_LanCcBancaria")
        sql.AppendLine("            INNER JOIN PagamentoDeConta ON PagamentoDeConta.Cd_PessoaUsuaria = PagamentoPorLanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                       And PagamentoDeConta.Cd_Pagamento = PagamentoPorLanCcBancaria.Cd_Pagamento")
        sql.AppendLine("            INNER JOIN ContaAPagar ON ContaAPagar.Cd_PessoaUsuaria = PagamentoDeConta.Cd_PessoaUsuaria")
        sql.AppendLine("                       And ContaAPagar.No_ContasAPagar = PagamentoDeConta.No_ContasAPagar")
        sql.AppendLine("            INNER JOIN ConBan ON ConBan.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                       And ConBan.Cd_Banco = LanCcBancaria.Cd_Banco")
        sql.AppendLine("                       And ConBan.Cd_Agencia = LanCcBancaria.Cd_Agencia")
        sql.AppendLine("                       And ConBan.Cd_Conta = LanCcBancaria.Cd_Conta")
        sql.AppendLine("WHERE       PagamentoPorLanCcBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("            And PagamentoPorLanCcBancaria.Cd_Pagamento = @CdPagamento")
        sql.AppendLine("INSERT INTO LanContaGerencial(")
        sql.AppendLine("            Cd_PessoaUsuaria,")
        sql.AppendLine("            No_Lancamento,")
        sql.AppendLine("            Cd_ContaGerencial,")
        sql.AppendLine("            No_LoteLanContaGerencial,")
        sql.AppendLine("            Dt_Lancamento,")
        sql.AppendLine("            Nm_Historico,")
        sql.AppendLine("            Vl_Lancamento,")
        sql.AppendLine("            Fl_IncluidoPorFecDiario,")
        sql.AppendLine("            No_OrdemLancFecDiario,")
        sql.AppendLine("            Cd_CentroDeResultado,")
        sql.AppendLine("            Cd_Pessoa,")
        sql.AppendLine("            Cd_Caixa,")
        sql.AppendLine("            Cd_Produto,")
        sql.AppendLine("            Cd_ConBan,")
        sql.AppendLine("            Cd_Pagamento,")
        sql.AppendLine("            No_ContasAPagar,")
        sql.AppendLine("            Cd_ProcessoContaGerencial)")
        sql.AppendLine("SELECT      Cd_PessoaUsuaria,")
        ' Entry numbers continue the No_Lancamento counter: with the counter at 100 and four
        ' staged rows, they become 101 to 104. Every staged row has process 26, so ROW_NUMBER
        ' gives them no fixed order among themselves.
        sql.AppendLine("            SequenciadorGeral.No_Sequencial + ROW_NUMBER() OVER(ORDER BY Cd_ProcessoContaGerencial) As No_Lancamento,")
        sql.AppendLine("            Cd_ContaGerencial,")
        ' Every row in this insert gets the same lot number, the current value of the
        ' No_LoteLanContaGerencial counter.
        sql.AppendLine("            (SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'No_LoteLanContaGerencial') As No_LoteLanContaGerencial,")
        sql.AppendLine("            Dt_Lancamento,")
        sql.AppendLine("            Nm_Historico,")
        sql.AppendLine("            Vl_Lancamento,")
        sql.AppendLine("            Fl_IncluidoPorFecDiario,")
        sql.AppendLine("            No_OrdemLancFecDiario,")
        sql.AppendLine("            Cd_CentroDeResultado,")
        sql.AppendLine("            Cd_Pessoa,")
        sql.AppendLine("            Cd_Caixa,")
        sql.AppendLine("            Cd_Produto,")
        sql.AppendLine("            Cd_ConBan,")
        sql.AppendLine("            Cd_Pagamento,")
        sql.AppendLine("            No_ContasAPagar,")
        sql.AppendLine("            Cd_ProcessoContaGerencial")
        ' Cross join with SequenciadorGeral, narrowed by the WHERE to the No_Lancamento counter
        ' row. If that row is missing, the join yields nothing and no entry is inserted.
        sql.AppendLine("FROM        #tempLanContaGerencial,SequenciadorGeral")
        sql.AppendLine("WHERE       SequenciadorGeral.Nm_Atributo = 'No_Lancamento'")
        ' Rows with a zero value are dropped, so a zero bank entry inserts neither side of its
        ' pair.
        sql.AppendLine("            And Vl_Lancamento <> 0")
        ' Sets the counter to the highest entry number in the whole table rather than adding the
        ' count of inserted rows, and this runs even when nothing was inserted. The lot counter
        ' below is raised by one whether or not any entry was written.
        sql.AppendLine("Update      SequenciadorGeral")
        sql.AppendLine("SET         No_Sequencial = (SELECT MAX(No_Lancamento) FROM LanContaGerencial)")
        sql.AppendLine("WHERE       Nm_Atributo = 'No_Lancamento'")
        sql.AppendLine("Update      SequenciadorGeral")
        sql.AppendLine("SET         No_Sequencial = No_Sequencial + 1")
        sql.AppendLine("WHERE       Nm_Atributo = 'No_LoteLanContaGerencial'")
        sql.AppendLine("DROP TABLE #tempLanContaGerencial")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Totals every LanContaGerencial value for the user and payment, whatever the process code;
    ''' IsNull turns the NULL of an empty set into 0. Each pair written by the include script adds
    ''' +x and -x, so those entries alone total 0.
    ''' </summary>
    Friend Shared Function _SomarLancamentoContaGerencialSQL() As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT  IsNull(Sum(Vl_Lancamento),0) As Vl_Lancamento")
        sql.AppendLine("FROM    LanContaGerencial")
        sql.AppendLine("WHERE   Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("        And Cd_Pagamento = @CdPagamento")
        sql.AppendLine("")

        Return sql.ToString

    End Function

#End Region

#Region "Métodos públicos"

#End Region

End Class
