' Builds the SQL text that a data layer runs against the Vale table and its joined Caixa and
' Pessoa rows, and returns every statement as a string without running it. Queries that take
' @-named parameters leave it to the caller to add a matching parameter for each placeholder
' present in the returned text. The methods that take integer arguments write those values
' straight into the text. The checksum statements keep one stored value per Vale row and one per
' table in CheckSumTabela, and later compare each one against a freshly computed value.
Imports System.Text

Friend Class ValeDALSQL

#Region "SQL SELECT"
    ''' <summary>
    ''' Reads the next identifier and then advances the counter, in one batch. The SELECT runs
    ''' before the UPDATE, so it returns the value from before the increment. The number is built by
    ''' joining the counter and Parametro.No_BD as text and converting the result back to an
    ''' integer. For example, a counter of 15 and No_BD of 3 give "153", which becomes 153.
    ''' Parametro has no join condition, so it is expected to hold a single row; with more rows the
    ''' SELECT returns one row per Parametro row.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sqlConsulta As New StringBuilder
        sqlConsulta.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        sqlConsulta.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        sqlConsulta.AppendLine("WHERE  Nm_Atributo = 'Cd_Vale'")
        sqlConsulta.AppendLine("UPDATE SequenciadorGeral ")
        sqlConsulta.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        sqlConsulta.AppendLine("WHERE  Nm_Atributo = 'Cd_Vale'")
        Return sqlConsulta.ToString
    End Function

    ''' <summary>
    ''' An Integer argument equal to Nothing is 0, and an empty NmCliente also means no filter, so
    ''' passing 0 or "" leaves that condition out. The result is that a zero code can never be
    ''' filtered on. Only the placeholders for the filters that are actually added appear in the
    ''' text, and the caller must supply exactly those.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Integer = Nothing,
                                                Optional CdVale As Integer = Nothing,
                                                Optional CdCaixa As Integer = Nothing,
                                                Optional NmCliente As String = "") As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       Vale.Cd_PessoaUsuaria,")
        sql.AppendLine("       Vale.Cd_Vale,")
        sql.AppendLine("       Vale.Cd_Caixa,")
        sql.AppendLine("       Vale.Cd_Cliente,")
        sql.AppendLine("       Vale.Cd_ContaAReceber,")
        sql.AppendLine("       Vale.Cd_Veiculo,")
        sql.AppendLine("       Vale.Ds_Cargo,")
        sql.AppendLine("       Vale.Ds_Vale,")
        sql.AppendLine("       Vale.Dt_Vale,")
        sql.AppendLine("       Vale.Ic_Sincronizado,")
        sql.AppendLine("       Vale.Nm_Motorista,")
        sql.AppendLine("       Vale.Nm_PessoaAutorizou,")
        sql.AppendLine("       Vale.No_RecebimentoContrapartida,")
        sql.AppendLine("       Vale.Vl_Vale,")
        sql.AppendLine("       Vale.Cd_CaixaOrigem,")
        ' Style 103 formats the date as dd/mm/yyyy and style 114 formats the time as hh:mi:ss:mmm.
        ' Together they give one readable opening stamp for the till.
        sql.AppendLine("       Convert(Varchar,Caixa.Dt_Abertura,103) + ' ' + Convert(Varchar,Caixa.Hr_Abertura,114) As Ds_Abertura,")
        sql.AppendLine("       Caixa.No_Sequencial,")
        sql.AppendLine("       PessoaCaixa.Nm_Pessoa as Nm_FuncionarioCaixa,")
        sql.AppendLine("       Pessoa.Nm_Pessoa as Nm_Cliente,")
        ' BINARY_CHECKSUM(*) covers the columns of the whole joined row and not just Vale. A
        ' change to the linked Caixa row or to either Pessoa row therefore also changes
        ' No_CheckSum.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   Vale")
        ' These are inner joins, so a Vale whose till, client or till employee row is missing is
        ' left out of the result.
        sql.AppendLine("       INNER JOIN Caixa On Caixa.Cd_PessoaUsuaria = Vale.Cd_PessoaUsuaria")
        sql.AppendLine("                        And Caixa.Cd_Caixa = Vale.Cd_Caixa")
        sql.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Vale.Cd_Cliente")
        sql.AppendLine("       INNER JOIN Pessoa As PessoaCaixa On PessoaCaixa.Cd_Pessoa = Caixa.Cd_Funcionario")

        ' Starts as False. The first condition added writes WHERE, and each later one writes And,
        ' so the filters can be combined in any mix.
        Dim possuiWhere As Boolean

        If CdPessoaUsuaria <> Nothing Then
            If Not possuiWhere Then
                sql.AppendLine("WHERE    ")
                possuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Vale.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdVale <> Nothing Then
            If Not possuiWhere Then
                sql.AppendLine("WHERE    ")
                possuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Vale.Cd_Vale=@CdVale")
        End If
        If CdCaixa <> Nothing Then
            If Not possuiWhere Then
                sql.AppendLine("WHERE    ")
                possuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Vale.Cd_Caixa=@CdCaixa")
        End If
        ' No wildcards are added here, so any % pattern has to be part of the @NmCliente value
        ' itself.
        If NmCliente <> String.Empty Then
            If Not possuiWhere Then
                sql.AppendLine("WHERE    ")
                possuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Pessoa.Nm_Pessoa Like @NmCliente")
        End If
        Return sql.ToString

    End Function

    ''' <summary>
    ''' Lists only vouchers not yet linked to a receivable, which are those with a NULL
    ''' Cd_ContaAReceber. Each nonzero argument adds an equality test with its number written
    ''' directly into the text. For example, CdCliente 42 adds "And Vale.Cd_Cliente = 42". An
    ''' argument of 0 adds no filter. The fixed WHERE means each optional line can always start with
    ''' And.
    ''' </summary>
    Friend Shared Function _consultarValeAFaturarSQL(ByRef CdPessoaUsuaria As Integer,
                                                  ByRef CdCliente As Integer,
                                                  ByRef CdCaixa As Integer,
                                                  ByRef CdVale As Integer) As String
        Dim sqlConsulta As New StringBuilder
        sqlConsulta.AppendLine("SELECT ")
        sqlConsulta.AppendLine("       Vale.Cd_PessoaUsuaria,")
        sqlConsulta.AppendLine("       Vale.Cd_Vale,")
        sqlConsulta.AppendLine("       Vale.Cd_Caixa,")
        sqlConsulta.AppendLine("       Vale.Cd_Cliente,")
        sqlConsulta.AppendLine("       Vale.Cd_ContaAReceber,")
        sqlConsulta.AppendLine("       Vale.Cd_Veiculo,")
        sqlConsulta.AppendLine("       Vale.Ds_Cargo,")
        sqlConsulta.AppendLine("       Vale.Ds_Vale,")
        sqlConsulta.AppendLine("       Vale.Dt_Vale,")
        sqlConsulta.AppendLine("       Vale.Ic_Sincronizado,")
        sqlConsulta.AppendLine("       Vale.Nm_Motorista,")
        sqlConsulta.AppendLine("       Vale.Nm_PessoaAutorizou,")
        sqlConsulta.AppendLine("       Vale.No_RecebimentoContrapartida,")
        sqlConsulta.AppendLine("       Vale.Vl_Vale,")
        sqlConsulta.AppendLine("       Vale.Cd_CaixaOrigem,")
        sqlConsulta.AppendLine("       Convert(Varchar,Caixa.Dt_Abertura,103) + ' ' + Convert(Varchar,Caixa.Hr_Abertura,114) As Ds_Abertura,")
        sqlConsulta.AppendLine("       Caixa.No_Sequencial,")
        sqlConsulta.AppendLine("       PessoaCaixa.Nm_Pessoa as Nm_FuncionarioCaixa,")
        sqlConsulta.AppendLine("       Pessoa.Nm_Pessoa as Nm_Cliente,")
        sqlConsulta.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sqlConsulta.AppendLine("FROM   Vale")
        sqlConsulta.AppendLine("       INNER JOIN Caixa On Caixa.Cd_PessoaUsuaria = Vale.Cd_PessoaUsuaria")
        sqlConsulta.AppendLine("                        And Caixa.Cd_Caixa = Vale.Cd_Caixa")
        sqlConsulta.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Vale.Cd_Cliente")
        sqlConsulta.AppendLine("       INNER JOIN Pessoa As PessoaCaixa On PessoaCaixa.Cd_Pessoa = Caixa.Cd_Funcionario")
        sqlConsulta.AppendLine("WHERE  Vale.Cd_ContaAReceber Is NULL")
        If CdPessoaUsuaria <> Nothing Then sqlConsulta.Append("         And Vale.Cd_PessoaUsuaria = ").AppendLine(CdPessoaUsuaria)
        If CdCliente <> Nothing Then sqlConsulta.Append("         And Vale.Cd_Cliente = ").AppendLine(CdCliente)
        If CdCaixa <> Nothing Then sqlConsulta.Append("         And Vale.Cd_Caixa = ").AppendLine(CdCaixa)
        If CdVale <> Nothing Then sqlConsulta.Append("         And Vale.Cd_Vale =").AppendLine(CdVale)
        Return sqlConsulta.ToString
    End Function

    ''' <summary>
    ''' Links the listed vouchers of one user to a receivable by writing CdContaReceber into their
    ''' Cd_ContaAReceber.
    ''' </summary>
    Friend Shared Function _alterarValeparaFaturado(ByRef CdPessoaUsuaria As Integer,
                                                    ByRef CdContaReceber As Integer,
                                                    ByRef DsListCdVales As String) As String
        Dim sqlConsulta As New StringBuilder
        Dim cdValesValidos As New List(Of String)
        If DsListCdVales IsNot Nothing Then
            ' Each comma-separated item is trimmed of spaces and single quotes and kept only if it
            ' parses as an integer. It is then written back out from the parsed number. For
            ' example, "'12', 7,abc" becomes "12,7", so only digits and commas ever reach the IN
            ' list.
            For Each item As String In DsListCdVales.Split(","c)
                Dim cdValeItem As Integer
                If Integer.TryParse(item.Trim().Trim("'"c), cdValeItem) Then cdValesValidos.Add(cdValeItem.ToString())
            Next
        End If
        sqlConsulta.AppendLine("UPDATE Vale")
        sqlConsulta.Append("SET Cd_ContaAReceber = ").AppendLine(CdContaReceber)
        sqlConsulta.Append("WHERE Cd_PessoaUsuaria = ").AppendLine(CdPessoaUsuaria)
        sqlConsulta.Append("      And Cd_Vale IN (").Append(String.Join(",", cdValesValidos)).AppendLine(")")
        Return sqlConsulta.ToString
    End Function

    ''' <summary>
    ''' Undoes the billing link for every voucher of the user that points at CdContaReceber, setting
    ''' it back to NULL. After this, the vouchers show up again in _consultarValeAFaturarSQL.
    ''' </summary>
    Friend Shared Function _alterarValeparaNAOFaturado(ByRef CdPessoaUsuaria As Integer,
                                                        ByRef CdContaReceber As Integer) As String
        Dim sqlConsulta As New StringBuilder
        sqlConsulta.AppendLine("UPDATE Vale")
        sqlConsulta.AppendLine("SET    Cd_ContaAReceber = NULL")
        sqlConsulta.Append("WHERE  Cd_PessoaUsuaria = ").AppendLine(CdPessoaUsuaria)
        sqlConsulta.Append("       And Cd_ContaAReceber =  ").AppendLine(CdContaReceber)
        Return sqlConsulta.ToString
    End Function

    ''' <summary>
    ''' Fetches one voucher with the same columns and joins as _consultarSQLSelect, filtered only by
    ''' user and voucher code. As there, a zero argument drops its condition and its placeholder.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdVale As Integer) As String
        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       Vale.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       Vale.Cd_Vale,")
        strSQL.AppendLine("       Vale.Cd_Caixa,")
        strSQL.AppendLine("       Vale.Cd_Cliente,")
        strSQL.AppendLine("       Vale.Cd_ContaAReceber,")
        strSQL.AppendLine("       Vale.Cd_Veiculo,")
        strSQL.AppendLine("       Vale.Ds_Cargo,")
        strSQL.AppendLine("       Vale.Ds_Vale,")
        strSQL.AppendLine("       Vale.Dt_Vale,")
        strSQL.AppendLine("       Vale.Ic_Sincronizado,")
        strSQL.AppendLine("       Vale.Nm_Motorista,")
        strSQL.AppendLine("       Vale.Nm_PessoaAutorizou,")
        strSQL.AppendLine("       Vale.No_RecebimentoContrapartida,")
        strSQL.AppendLine("       Vale.Vl_Vale,")
        strSQL.AppendLine("       Vale.Cd_CaixaOrigem,")
        strSQL.AppendLine("       Convert(Varchar,Caixa.Dt_Abertura,103) + ' ' + Convert(Varchar,Caixa.Hr_Abertura,114) As Ds_Abertura,")
        strSQL.AppendLine("       Caixa.No_Sequencial,")
        strSQL.AppendLine("       PessoaCaixa.Nm_Pessoa as Nm_FuncionarioCaixa,")
        strSQL.AppendLine("       Pessoa.Nm_Pessoa as Nm_Cliente,")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   Vale")
        strSQL.AppendLine("       INNER JOIN Caixa On Caixa.Cd_PessoaUsuaria = Vale.Cd_PessoaUsuaria")
        strSQL.AppendLine("                        And Caixa.Cd_Caixa = Vale.Cd_Caixa")
        strSQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Vale.Cd_Cliente")
        strSQL.AppendLine("       INNER JOIN Pessoa As PessoaCaixa On PessoaCaixa.Cd_Pessoa = Caixa.Cd_Funcionario")

        Dim possuiWhere As Boolean

        If CdPessoaUsuaria <> Nothing Then
            If Not possuiWhere Then
                strSQL.AppendLine("WHERE    ")
                possuiWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Vale.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdVale <> Nothing Then
            If Not possuiWhere Then
                strSQL.AppendLine("WHERE    ")
                possuiWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Vale.Cd_Vale=@CdVale")
        End If
        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' Reads Vale alone, with no joins, so a voucher is found even when its till or person rows are
    ''' missing. There is no No_CheckSum column in the result.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdVale As Integer) As String
        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       Vale.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       Vale.Cd_Caixa,")
        strSQL.AppendLine("       Vale.Cd_Cliente,")
        strSQL.AppendLine("       Vale.Cd_ContaAReceber,")
        strSQL.AppendLine("       Vale.Cd_Vale,")
        strSQL.AppendLine("       Vale.Cd_Veiculo,")
        strSQL.AppendLine("       Vale.Ds_Cargo,")
        strSQL.AppendLine("       Vale.Ds_Vale,")
        strSQL.AppendLine("       Vale.Dt_Vale,")
        strSQL.AppendLine("       Vale.Ic_Sincronizado,")
        strSQL.AppendLine("       Vale.Nm_Motorista,")
        strSQL.AppendLine("       Vale.Nm_PessoaAutorizou,")
        strSQL.AppendLine("       Vale.No_RecebimentoContrapartida,")
        strSQL.AppendLine("       Vale.Vl_Vale,")
        strSQL.AppendLine("       Vale.Cd_CaixaOrigem")
        strSQL.AppendLine("FROM   Vale")

        Dim possuiWhere As Boolean

        If CdPessoaUsuaria <> Nothing Then
            If Not possuiWhere Then
                strSQL.AppendLine("WHERE    ")
                possuiWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Vale.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdVale <> Nothing Then
            If Not possuiWhere Then
                strSQL.AppendLine("WHERE    ")
                possuiWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Vale.Cd_Vale=@CdVale")
        End If
        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' Uses the same joins as the full selects, so BINARY_CHECKSUM(*) covers the same columns and
    ''' can be compared with a No_CheckSum read earlier. A differing value means the voucher or one
    ''' of its joined rows has changed since that read.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdVale As Integer) As String
        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   Vale")
        strSQL.AppendLine("       INNER JOIN Caixa On Caixa.Cd_PessoaUsuaria = Vale.Cd_PessoaUsuaria")
        strSQL.AppendLine("                       And Caixa.Cd_Caixa = Vale.Cd_Caixa")
        strSQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Vale.Cd_Cliente")
        strSQL.AppendLine("       INNER JOIN Pessoa As PessoaCaixa On PessoaCaixa.Cd_Pessoa = Caixa.Cd_Funcionario")

        Dim possuiWhere As Boolean

        If CdPessoaUsuaria <> Nothing Then
            If Not possuiWhere Then
                strSQL.AppendLine("WHERE    ")
                possuiWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Vale.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdVale <> Nothing Then
            If Not possuiWhere Then
                strSQL.AppendLine("WHERE    ")
                possuiWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Vale.Cd_Vale=@CdVale")
        End If
        Return strSQL.ToString
    End Function
#End Region

#Region "SQL INSERT"
    Friend Shared Function _consultarSQLInsert() As String
        Dim strSQL As New StringBuilder

        strSQL.AppendLine("INSERT INTO Vale")
        strSQL.AppendLine("           (Cd_Caixa")
        strSQL.AppendLine("           ,Cd_Cliente")
        strSQL.AppendLine("           ,Cd_ContaAReceber")
        strSQL.AppendLine("           ,Cd_PessoaUsuaria")
        strSQL.AppendLine("           ,Cd_Vale")
        strSQL.AppendLine("           ,Cd_Veiculo")
        strSQL.AppendLine("           ,Ds_Cargo")
        strSQL.AppendLine("           ,Ds_Vale")
        strSQL.AppendLine("           ,Dt_Vale")
        strSQL.AppendLine("           ,Ic_Sincronizado")
        strSQL.AppendLine("           ,Nm_Motorista")
        strSQL.AppendLine("           ,Nm_PessoaAutorizou")
        strSQL.AppendLine("           ,No_RecebimentoContrapartida")
        strSQL.AppendLine("           ,Vl_Vale")
        strSQL.AppendLine("           ,Cd_CaixaOrigem)")
        strSQL.AppendLine("VALUES")
        strSQL.AppendLine("           (@Cd_Caixa")
        strSQL.AppendLine("           ,@Cd_Cliente")
        strSQL.AppendLine("           ,@Cd_ContaAReceber")
        strSQL.AppendLine("           ,@Cd_PessoaUsuaria")
        strSQL.AppendLine("           ,@Cd_Vale")
        strSQL.AppendLine("           ,@Cd_Veiculo")
        strSQL.AppendLine("           ,@Ds_Cargo")
        strSQL.AppendLine("           ,@Ds_Vale")
        strSQL.AppendLine("           ,@Dt_Vale")
        strSQL.AppendLine("           ,@Ic_Sincronizado")
        strSQL.AppendLine("           ,@Nm_Motorista")
        strSQL.AppendLine("           ,@Nm_PessoaAutorizou")
        strSQL.AppendLine("           ,@No_RecebimentoContrapartida")
        strSQL.AppendLine("           ,@Vl_Vale")
        strSQL.AppendLine("           ,@Cd_CaixaOrigem)")
        Return strSQL.ToString
    End Function
#End Region

#Region "SQL UPDATE"
    ''' <summary>
    ''' Rewrites every non-key column of one voucher. The keys appear only in the WHERE clause, so
    ''' this statement cannot change a voucher's identity.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim strSQL As New StringBuilder

        strSQL.AppendLine("Update Vale")
        strSQL.AppendLine("SET    Cd_Caixa = @Cd_Caixa")
        strSQL.AppendLine("      ,Cd_Cliente = @Cd_Cliente")
        strSQL.AppendLine("      ,Cd_ContaAReceber = @Cd_ContaAReceber")
        strSQL.AppendLine("      ,Cd_Veiculo = @Cd_Veiculo")
        strSQL.AppendLine("      ,Ds_Cargo = @Ds_Cargo")
        strSQL.AppendLine("      ,Ds_Vale = @Ds_Vale")
        strSQL.AppendLine("      ,Dt_Vale = @Dt_Vale")
        strSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        strSQL.AppendLine("      ,Nm_Motorista = @Nm_Motorista")
        strSQL.AppendLine("      ,Nm_PessoaAutorizou = @Nm_PessoaAutorizou")
        strSQL.AppendLine("      ,No_RecebimentoContrapartida = @No_RecebimentoContrapartida")
        strSQL.AppendLine("      ,Vl_Vale = @Vl_Vale")
        strSQL.AppendLine("      ,Cd_CaixaOrigem = @Cd_CaixaOrigem")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And Cd_Vale = @Cd_Vale")
        Return strSQL.ToString
    End Function
#End Region

#Region "SQL DELETE"
    ''' <summary>
    ''' Removes at most the single voucher matching both key parameters.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim strSQL As New StringBuilder

        strSQL.AppendLine("DELETE ")
        strSQL.AppendLine("FROM   Vale")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And Cd_Vale = @Cd_Vale")
        Return strSQL.ToString
    End Function
#End Region

#Region " Validações alteração ou exclusão "
    ''' <summary>
    ''' Returns one message row per voucher linked to the given receivable when that receivable has
    ''' nonzero Vl_Pagamentos. An empty result means no payment is recorded. Because the join goes
    ''' through Vale, a receivable with several vouchers yields the same message several times.
    ''' </summary>
    Friend Shared Function ValidarAlteracaoExclusaoDaContaAReceberSQL() As String
        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT 'Já houve pagamento para a conta a receber: ' + Convert(Varchar,ContaAReceber.Cd_ContaAReceber) As Ds_ValidacaoAlteração")
        strSQL.AppendLine("FROM   ContaAReceber")
        strSQL.AppendLine("       INNER JOIN Vale  On Vale.Cd_ContaAReceber = ContaAReceber.Cd_ContaAReceber")
        strSQL.AppendLine("WHERE  Vale.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        strSQL.AppendLine("       And Vale.Cd_ContaAReceber   = @CdContaAReceber")
        strSQL.AppendLine("       And ContaAReceber.Vl_Pagamentos <> 0")
        Return strSQL.ToString
    End Function
#End Region

#Region "SQL Checksum"
    ''' <summary>
    ''' Stores a per-row checksum in No_CheckSumPAF, made from the constant text plus the listed
    ''' columns. The keys and Cd_CaixaOrigem are not in the list, so changes to them leave the
    ''' stored value as it is. It must be rerun after each write to the row, or the matching
    ''' validation will report a difference.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim strSQL As New StringBuilder

        strSQL.AppendLine("Update Vale")
        strSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_Caixa")
        strSQL.AppendLine("      ,Cd_Cliente")
        strSQL.AppendLine("      ,Cd_ContaAReceber")
        strSQL.AppendLine("      ,Cd_Veiculo")
        strSQL.AppendLine("      ,Ds_Cargo")
        strSQL.AppendLine("      ,Ds_Vale")
        strSQL.AppendLine("      ,Dt_Vale")
        strSQL.AppendLine("      ,Ic_Sincronizado")
        strSQL.AppendLine("      ,Nm_Motorista")
        strSQL.AppendLine("      ,Nm_PessoaAutorizou")
        strSQL.AppendLine("      ,No_RecebimentoContrapartida")
        strSQL.AppendLine("      ,Vl_Vale)")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And Cd_Vale = @Cd_Vale")
        Return strSQL.ToString
    End Function
    ''' <summary>
    ''' The table-level value is only the row count of Vale, stored in the CheckSumTabela row named
    ''' 'Vale'. It detects added or deleted rows but not edits.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim strSQL As New StringBuilder

        strSQL.AppendLine("UPDATE CheckSumTabela")
        strSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM Vale)")
        strSQL.AppendLine("WHERE  Nm_Tabela = 'Vale'")
        Return strSQL.ToString
    End Function
    ''' <summary>
    ''' Returns the current row count minus the stored count, so 0 means they match. For example, 10
    ''' rows against a stored 9 gives 1. If no 'Vale' row exists in CheckSumTabela, the subquery is
    ''' NULL and so is the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        strSQL.AppendLine("                             FROM   CheckSumTabela")
        strSQL.AppendLine("                            WHERE  Nm_Tabela = 'Vale') As Qt_DiferencaCheckSum")
        strSQL.AppendLine("FROM   Vale")
        Return strSQL.ToString
    End Function
    ''' <summary>
    ''' Uses the same constant and column list as _selectUpDateCheckSumDeRegistroPAFSQL, so an
    ''' unchanged row gives 0. Any edit to a listed column after the last stored checksum gives a
    ''' nonzero value. The two column lists must be kept identical.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_Caixa")
        strSQL.AppendLine("      ,Cd_Cliente")
        strSQL.AppendLine("      ,Cd_ContaAReceber")
        strSQL.AppendLine("      ,Cd_Veiculo")
        strSQL.AppendLine("      ,Ds_Cargo")
        strSQL.AppendLine("      ,Ds_Vale")
        strSQL.AppendLine("      ,Dt_Vale")
        strSQL.AppendLine("      ,Ic_Sincronizado")
        strSQL.AppendLine("      ,Nm_Motorista")
        strSQL.AppendLine("      ,Nm_PessoaAutorizou")
        strSQL.AppendLine("      ,No_RecebimentoContrapartida")
        strSQL.AppendLine("      ,Vl_Vale)")
        strSQL.AppendLine("FROM   Vale")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And Cd_Vale = @Cd_Vale")
        Return strSQL.ToString
    End Function
#End Region

End Class
