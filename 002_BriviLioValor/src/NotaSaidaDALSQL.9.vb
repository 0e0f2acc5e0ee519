' Builds the T-SQL text used for sale-note (NotaSaida) operations. Each shared function starts its
' own StringBuilder and returns only the statement text, so the functions share no state. The
' caller binds the named parameters and runs the text. Most statements find a note by the trio
' @CdPessoaUsuaria, @CdTipoNF and @NoNota. The statements cover loyalty points by vehicle,
' switching notes between billed and unbilled, checks on the cash register, fuel items, gifts and
' earlier point credits, open credit (Haver) rows, the payment value that counts for a loyalty
' program, cashback credit, and lookups of a note's sequence and register. Only the fidelity-check
' and unbilling builders change their text based on their arguments.
Imports System.Text
Imports BriviLio.Valor.Controlador
Imports BriviLio.Valor.Comum
Imports System.Security.Cryptography
Imports System.Transactions

Partial Friend Class NotaSaidaDALSQL

#Region "SQL's"

    Friend Shared Function _incluirPontoProgramaFidelidadePorPlacaSQL() As String
        Dim SB As New StringBuilder

        ' This IF has no BEGIN/END, so it governs only the INSERT that follows. The UPDATE of the
        ' account counter below runs on every execution, whether or not a new account was created.
        SB.AppendLine("IF NOT Exists(SELECT * FROM ContaFidelidade WHERE No_TipoContaFidelidade = 2 And Cd_Veiculo = @CdVeiculo)")
        SB.AppendLine("INSERT INTO ContaFidelidade")
        SB.AppendLine("           (Cd_ContaFidelidade")
        SB.AppendLine("           ,No_TipoContaFidelidade")
        SB.AppendLine("           ,Cd_Veiculo")
        SB.AppendLine("           ,Cd_ClienteFidelidade)")
        SB.AppendLine("VALUES")
        ' The new code joins two strings: the counter plus one, followed by Parametro.No_BD. For
        ' example, counter 41 and No_BD 3 give "42" + "3" = "423". The subquery can return a
        ' single value only when Parametro holds one row.
        SB.AppendLine("           ((SELECT Convert(Varchar,(SequenciadorGeral.No_Sequencial + 1)) + Convert(Varchar,Parametro.No_BD) FROM SequenciadorGeral,Parametro WHERE Nm_Atributo = 'Cd_ContaFidelidade')")
        SB.AppendLine("           ,2 -- Tipo Conta por veículo")
        SB.AppendLine("           ,@CdVeiculo")
        SB.AppendLine("           ,NULL)")
        ' This runs after the INSERT. The INSERT reads No_Sequencial + 1 before the counter moves,
        ' so the code it used and the stored counter match once this step finishes.
        SB.AppendLine("Update     SequenciadorGeral")
        SB.AppendLine("Set        No_Sequencial = No_Sequencial + 1")
        SB.AppendLine("WHERE      Nm_Atributo = 'Cd_ContaFidelidade'")
        SB.AppendLine("")
        ' The entry is built with INSERT...SELECT from NotaSaida. If no note matches the trio, no
        ' entry is written, but the entry counter below still advances.
        SB.AppendLine("INSERT INTO LancamentoPontoProgramaFidelidade (")
        SB.AppendLine("       No_LancamentoPontoProgramaFidelidade")
        SB.AppendLine("      ,Hr_Lancamento")
        SB.AppendLine("      ,No_ModoIdentificacao")
        SB.AppendLine("      ,No_Operacao")
        SB.AppendLine("      ,Ds_LancamentoPontoProgramaFidelidade")
        SB.AppendLine("      ,No_ResgateProgramaFidelidade")
        SB.AppendLine("      ,Vl_Compra")
        SB.AppendLine("      ,Qt_Ponto")
        SB.AppendLine("      ,Qt_Saldo")
        SB.AppendLine("      ,Cd_PessoaUsuaria")
        SB.AppendLine("      ,No_Impressora")
        SB.AppendLine("      ,No_CupomFiscal")
        SB.AppendLine("      ,Dt_Emissao")
        SB.AppendLine("      ,Cd_TipoNF")
        SB.AppendLine("      ,No_Nota")
        SB.AppendLine("      ,Cd_Abastecimento")
        SB.AppendLine("      ,Cd_Funcionario")
        SB.AppendLine("      ,Cd_ContaFidelidade)")
        ' The entry number follows the same counter-plus-No_BD pattern as the account code, read
        ' from its own SequenciadorGeral row.
        SB.AppendLine("SELECT (SELECT Convert(Varchar,(SequenciadorGeral.No_Sequencial + 1)) + Convert(Varchar,Parametro.No_BD) FROM SequenciadorGeral,Parametro WHERE Nm_Atributo = 'No_LancamentoPontoProgramaFidelidade') As No_LancamentoPontoProgramaFidelidade")
        SB.AppendLine("      ,Getdate() As Hr_Lancamento")
        SB.AppendLine("      ,4 As No_ModoIdentificacao -- Placa do veículo")
        SB.AppendLine("      ,1 As No_Operacao -- Acumulo por compra com Nfce")
        ' The description is the fixed prefix followed by the note number. The value, issue date,
        ' type and number are copied from the note. Qt_Saldo is written as 0.
        SB.AppendLine("      ,'COMPRA NFCe ' + Convert(Varchar,No_Nota) As Ds_LancamentoPontoProgramaFidelidade")
        SB.AppendLine("      ,NULL As No_ResgateProgramaFidelidade")
        SB.AppendLine("      ,Vl_Total As Vl_Compra")
        SB.AppendLine("      ,@QtPontos As Qt_Ponto")
        SB.AppendLine("      ,0 As Qt_Saldo")
        SB.AppendLine("      ,Cd_PessoaUsuaria")
        SB.AppendLine("      ,NULL")
        SB.AppendLine("      ,NULL")
        SB.AppendLine("      ,Dt_Emissao")
        SB.AppendLine("      ,Cd_TipoNF")
        SB.AppendLine("      ,No_Nota")
        SB.AppendLine("      ,NULL As Cd_Abastecimento")
        SB.AppendLine("      ,@CdFuncionario As Cd_Funcionario")
        ' TOP 1 picks up the account that already existed, or the one the INSERT above just
        ' created. That INSERT only adds an account when none exists, so there is normally just
        ' one.
        SB.AppendLine("      ,(SELECT TOP 1 Cd_ContaFidelidade FROM ContaFidelidade WHERE No_TipoContaFidelidade = 2 And Cd_Veiculo = @CdVeiculo) As Cd_ContaFidelidade")
        SB.AppendLine("FROM   NotaSaida")
        SB.AppendLine("WHERE   Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SB.AppendLine("        And Cd_TipoNF = @CdTipoNF")
        SB.AppendLine("        And No_Nota = @NoNota")
        SB.AppendLine("")
        SB.AppendLine("Update SequenciadorGeral")
        SB.AppendLine("Set    No_Sequencial = No_Sequencial + 1")
        SB.AppendLine("WHERE  Nm_Atributo = 'No_LancamentoPontoProgramaFidelidade'")
        SB.AppendLine("")
        ' The batch ends by returning the vehicle's account code to the caller.
        SB.AppendLine("Select  Cd_ContaFidelidade")
        SB.AppendLine("FROM    ContaFidelidade")
        SB.AppendLine("WHERE  No_TipoContaFidelidade = 2")
        SB.AppendLine("       And Cd_Veiculo = @CdVeiculo")

        Return SB.ToString
    End Function

    'Possibilitar mudar a nota faturada para não faturada
    Friend Shared Function _desvincularNotaFaturadasSQL()
        Dim SB As New StringBuilder

        ' Matches items by the billing link columns (Cd_TipoNFFaturamento/No_NotaFaturamento), not
        ' by the items' own note. Every item that points at the given billing note is released.
        ' The filter does not include Cd_PessoaUsuaria.
        SB.AppendLine("UpDate ItemNotaSaida")
        SB.AppendLine("Set    Cd_TipoNFFaturamento = NULL")
        SB.AppendLine("      ,No_NotaFaturamento = NULL")
        SB.AppendLine("From   ItemNotaSaida")
        SB.AppendLine("Where  ItemNotaSaida.Cd_TipoNFFaturamento =@CdTipoNF")
        SB.AppendLine("       And ItemNotaSaida.No_NotaFaturamento = @NoNota")

        Return SB.ToString
    End Function

    Friend Shared Function _alterarNotaParaFaturadaSQL()
        Dim SB As New StringBuilder

        ' Marks a single note as billed. It links the receivable account, sets Ic_Faturado to 1
        ' and stamps the server's current time. _alterarNFCeParaNaoFaturadaSQL reverses these
        ' three columns.
        SB.AppendLine("UPDATE NotaSaida")
        SB.AppendLine("SET    Cd_ContaAReceber = @CdContaAReceber")
        SB.AppendLine("      ,Ic_Faturado = 1")
        SB.AppendLine("	  ,Dt_EfetuadoFaturamento = GETDATE()")
        SB.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SB.AppendLine("       And Cd_TipoNF = @CdTipoNF")
        SB.AppendLine("	   And No_Nota = @NoNota")

        Return SB.ToString
    End Function

    'Permitir CaixaOperador poder mudar status da NFC-e de faturada para não faturada
    Friend Shared Function _alterarNFCeParaNaoFaturadaSQL(DsListNoNotas As String) As String
        Dim SB As New StringBuilder
        ' Keeps only digits, commas, spaces and apostrophes from the caller's list, which is then
        ' pasted directly into both IN clauses. For example, "101, 102;x" becomes "101, 102".
        ' Nothing, or input with no kept characters, leaves an empty IN (), which SQL Server
        ' rejects. The list must hold at least one note number.
        Dim NoNotasSeguras As String = If(DsListNoNotas Is Nothing, Nothing, New String(DsListNoNotas.Where(Function(C) (C >= "0"c AndAlso C <= "9"c) OrElse C = ","c OrElse C = " "c OrElse C = "'"c).ToArray()))

        'Validações de NotaSaida e ItemNotaSaida pela lista de notas a serem atualizadas
        SB.AppendLine("UPDATE NotaSaida")
        ' Clears the receivable link, the billed flag and the billing date, the same three columns
        ' that _alterarNotaParaFaturadaSQL sets.
        SB.AppendLine("SET    Cd_ContaAReceber = NULL")
        SB.AppendLine("      ,Ic_Faturado = 0")
        SB.AppendLine("	  ,Dt_EfetuadoFaturamento = NULL")
        SB.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SB.AppendLine("       And Cd_TipoNF = @CdTipoNF")
        'Compatibilidade com uma ou mais notas
        SB.Append("	   And No_Nota IN (").Append(NoNotasSeguras).AppendLine(")")
        ' Separates the header update from the item update so both run in the same batch.
        SB.AppendLine("")
        ' Unlike _desvincularNotaFaturadasSQL, this statement picks items by their own note number
        ' and clears their billing link. It uses the same filtered list, so the notes and their
        ' items are changed together.
        SB.AppendLine("UPDATE ItemNotaSaida")
        SB.AppendLine("SET    Cd_TipoNFFaturamento = NULL")
        SB.AppendLine("      ,No_NotaFaturamento = NULL")
        SB.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SB.AppendLine("       And Cd_TipoNF = @CdTipoNF")
        'Compatibilidade com uma ou mais notas
        SB.Append("	   And No_Nota IN (").Append(NoNotasSeguras).AppendLine(")")


        Return SB.ToString
    End Function

    'Verificar se o caixa da nota esta aberto
    Friend Shared Function _obterSituacaoDoCaixaDaNotaSaidaSQL() As String
        Dim SB As New StringBuilder

        ' Returns the register's Cd_Situacao through an inner join. A note with no Cd_Caixa, or
        ' with no matching Caixa row, returns no row, so the caller has to handle an empty result.
        SB.AppendLine("Select Cd_Situacao")
        SB.AppendLine("From   NotaSaida")
        SB.AppendLine("       INNER Join Caixa On Caixa.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SB.AppendLine("                        And Caixa.Cd_Caixa = NotaSaida.Cd_Caixa")
        SB.AppendLine("Where  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SB.AppendLine("       And NotaSaida.Cd_TipoNF = @CdTipoNF")
        SB.AppendLine("       And NotaSaida.No_Nota = @NoNota")

        Return SB.ToString
    End Function

    Friend Shared Function _verificaSeExisteCombustivelNaNotaSaidaSQL() As String
        Dim SB As New StringBuilder

        ' Returns one product code for each item of the note whose product has Fl_VendBomba equal
        ' to @FlVendBomba. Any returned row means a match. The same product can appear more than
        ' once.
        SB.AppendLine("Select ItemNotaSaida.Cd_Produto")
        SB.AppendLine("From   NotaSaida")
        SB.AppendLine("       INNER JOIN ItemNotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SB.AppendLine("                                And ItemNotaSaida.Cd_TipoNF  = NotaSaida.Cd_TipoNF")
        SB.AppendLine("                                And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        SB.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        SB.AppendLine("                          And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        SB.AppendLine("Where  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SB.AppendLine("       And Produto.Fl_VendBomba = @FlVendBomba")
        SB.AppendLine("       And NotaSaida.Cd_TipoNF = @CdTipoNF")
        SB.AppendLine("       And NotaSaida.No_Nota = @NoNota")

        Return SB.ToString

    End Function

    Friend Shared Function _atualizarVendedorNaNotaSaidaSQL() As String

        Dim SB As New StringBuilder

        ' Overwrites vehicle, km, customer (@CdCliente goes into Cd_Pessoa), seller and note text
        ' in a single statement. The caller must pass the current values for any field that should
        ' stay as it is.
        SB.AppendLine("UpDate NotaSaida")
        SB.AppendLine("Set    Cd_Veiculo =@CdVeiculo")
        SB.AppendLine("      , No_Km =@NoKm")
        SB.AppendLine("      , Cd_Pessoa =@CdCliente")
        SB.AppendLine("      , Cd_Vendedor =@CdVendedor")
        SB.AppendLine("      , Nm_Observacao =@NmObservacao")
        SB.AppendLine("WHERE  Cd_PessoaUsuaria =@CdPessoaUsuaria")
        SB.AppendLine("       And Cd_TipoNF =@CdTipoNF")
        SB.AppendLine("       And No_Nota =@NoNota")

        Return SB.ToString
    End Function

    Friend Shared Function _existeAcumuloDePontaoParaEsseVeiculoOuClienteNessaDataSQL(CdCliente As Integer, CdVeiculo As String) As String
        Dim SB As New StringBuilder

        SB.AppendLine("Select Count(*) As QtAcumuloPonto")
        SB.AppendLine("From   LancamentoPontoProgramaFidelidade")
        SB.AppendLine("       INNER Join ContaFidelidade On ContaFidelidade.Cd_ContaFidelidade = LancamentoPontoProgramaFidelidade.Cd_ContaFidelidade")
        SB.AppendLine("WHERE  LancamentoPontoProgramaFidelidade.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        SB.AppendLine("       And Convert(Date, LancamentoPontoProgramaFidelidade.Hr_Lancamento) =@DtEmissao")
        SB.AppendLine("       And LancamentoPontoProgramaFidelidade.No_Operacao = 1 -- Acumulo por compra com Nfce")
        ' When this filter is added, the caller must also bind @CdVeiculo. The same applies to
        ' @CdCliente below.
        If CdVeiculo <> String.Empty Then
            SB.AppendLine("       And ContaFidelidade.Cd_Veiculo = @CdVeiculo")
        End If
        If CdCliente <> 0 Then
            SB.AppendLine("       And Cd_ClienteFidelidade = @CdCliente")
        End If

        Return SB.ToString
    End Function

    Friend Shared Function _existeBrindeParaEsseVeiculoNessaDataSQL() As String
        Dim SB As New StringBuilder

        ' Counts gift rows on @DtEmissao for the vehicle, leaving out the current note. The
        ' exclusion uses the note number only, not the type. The join to items multiplies the
        ' count by the number of matching items, so a caller can only rely on whether the result
        ' is zero.
        SB.AppendLine("Select COUNT(*) As Qt_BrindeConcedido")
        SB.AppendLine("FROM  BrindeConcedido")
        SB.AppendLine("      INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = BrindeConcedido.Cd_PessoaUsuaria")
        SB.AppendLine("                          AND NotaSaida.Cd_TipoNF = BrindeConcedido.Cd_TipoNF")
        SB.AppendLine("                          AND NotaSaida.No_Nota = BrindeConcedido.No_Nota")
        SB.AppendLine("      INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SB.AppendLine("                              AND ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        SB.AppendLine("                              AND ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        SB.AppendLine("WHERE BrindeConcedido.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SB.AppendLine("      And Convert(Date,BrindeConcedido.Dt_Emissao) = @DtEmissao")
        SB.AppendLine("      And NotaSaida.Cd_Veiculo = @CdVeiculo")
        SB.AppendLine("      And NotaSaida.No_Nota <> @NoNota -- Nota em questão")
        ' Only items sold at their table price, with unit sale price equal to table price, count
        ' toward the result.
        SB.AppendLine("      And ItemNotaSaida.Vl_UnitVenda = ItemNotaSaida.Vl_UnitTabela")

        Return SB.ToString
    End Function

    Friend Shared Function _obterHaverEmitidoParaImpressaoQL() As String

        Dim SB As New StringBuilder

        ' Lists the open credit (Haver) rows created by the receipts tied to this note, for
        ' printing. The path goes from note to receipt link, to receipt, to Haver rows issued by
        ' that receipt. Only rows not yet settled are returned.
        SB.AppendLine("Select NotaSaida.No_Nota,")
        SB.AppendLine("       NotaSaida.Dt_Emissao,")
        SB.AppendLine("       Haver.Cd_Haver,")
        SB.AppendLine("       Haver.Vl_Haver,")
        SB.AppendLine("       Haver.Dt_Haver,")
        SB.AppendLine("       Haver.No_RecebimentoEmitido,")
        SB.AppendLine("       IsNull(Pessoa.Nm_Pessoa,'') As  Nm_Cliente")
        SB.AppendLine("From   NotaSaida")
        SB.AppendLine("       INNER Join RecebimentoNotaSaida On RecebimentoNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SB.AppendLine("                  And RecebimentoNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        SB.AppendLine("                  And RecebimentoNotaSaida.No_Nota = NotaSaida.No_Nota")
        SB.AppendLine("       INNER Join Recebimento On Recebimento.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        SB.AppendLine("                  And Recebimento.No_Recebimento = RecebimentoNotaSaida.No_Recebimento")
        SB.AppendLine("       INNER Join Haver On Haver.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SB.AppendLine("                  And Haver.No_RecebimentoEmitido = Recebimento.No_Recebimento")
        ' A left join, so a note without a customer still returns its rows, and IsNull turns the
        ' missing name into an empty string.
        SB.AppendLine("       Left Join Pessoa On Pessoa.Cd_Pessoa = NotaSaida.Cd_Pessoa")
        SB.AppendLine("WHERE  Haver.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        SB.AppendLine("       And Haver.Ic_HaverLiquidado = 0")
        SB.AppendLine("       And NotaSaida.Cd_TipoNF  =@CdTipoNF")
        SB.AppendLine("       And NotaSaida.No_Nota =@NoNota")

        Return SB.ToString
    End Function

    Friend Shared Function _obterVlPermitidoPorNotaSQL() As String
        Dim SB As New StringBuilder

        ' Dropping the temp table first clears any copy left by an earlier run in the same
        ' session. Without this, the CREATE below would fail.
        SB.AppendLine("if object_id('tempdb..#ValorPermitido') is not null")
        SB.AppendLine("   drop table #ValorPermitido")
        SB.AppendLine("")
        ' Four INSERTs collect the receipt values that qualify for the parameter row with
        ' Cd_ProgramaFidelidadeAdministradora = 2. Each INSERT keys off one kind of receipt and
        ' one acceptance flag. The final SELECT sums whatever was collected.
        SB.AppendLine("Create Table #ValorPermitido (Vl_Recebimento Money NOT NULL)")
        SB.AppendLine("")
        SB.AppendLine("-- Verificar se existe recebimento em DINHEIRO, caso DINHEIRO seja não permitido")
        SB.AppendLine("INSERT INTO #ValorPermitido")
        SB.AppendLine("SELECT Recebimento.Vl_Recebimento")
        SB.AppendLine("FROM   NotaSaida")
        SB.AppendLine("       INNER JOIN ParametroProgramaFidelidadeAdministradora ON ParametroProgramaFidelidadeAdministradora.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SB.AppendLine("                  And ParametroProgramaFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora = 2")
        SB.AppendLine("       INNER JOIN RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SB.AppendLine("                  And RecebimentoNotaSaida.Cd_TipoNF  = NotaSaida.Cd_TipoNF ")
        SB.AppendLine("                  And RecebimentoNotaSaida.No_Nota = NotaSaida.No_Nota")
        SB.AppendLine("       INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        SB.AppendLine("                  And Recebimento.No_Recebimento = RecebimentoNotaSaida.No_Recebimento")
        SB.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SB.AppendLine("       And NotaSaida.Cd_TipoNF = @CdTipoNF")
        SB.AppendLine("       And NotaSaida.No_Nota = @NoNota")
        ' The first block takes receipts of type 5 when Ic_AceitoEmRecebimentoDinheiro is
        ' non-zero. The other three blocks all exclude type 5, so a receipt is never counted by
        ' this block and another one.
        SB.AppendLine("       And Recebimento.Cd_TipoRecebimento = 5")
        SB.AppendLine("       And ParametroProgramaFidelidadeAdministradora.Ic_AceitoEmRecebimentoDinheiro <> 0")
        SB.AppendLine("")
        SB.AppendLine("-- Verificar se existe recebimento em CARTAO POS, caso CARTAO POS seja permitido")
        SB.AppendLine("INSERT INTO #ValorPermitido")
        SB.AppendLine("SELECT Recebimento.Vl_Recebimento")
        SB.AppendLine("FROM   NotaSaida")
        SB.AppendLine("       INNER JOIN ParametroProgramaFidelidadeAdministradora ON ParametroProgramaFidelidadeAdministradora.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SB.AppendLine("                  And ParametroProgramaFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora = 2")
        SB.AppendLine("       INNER JOIN RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SB.AppendLine("                  And RecebimentoNotaSaida.Cd_TipoNF  = NotaSaida.Cd_TipoNF ")
        SB.AppendLine("                  And RecebimentoNotaSaida.No_Nota = NotaSaida.No_Nota")
        SB.AppendLine("       INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        SB.AppendLine("                  And Recebimento.No_Recebimento = RecebimentoNotaSaida.No_Recebimento")
        SB.AppendLine("       INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SB.AppendLine("                                 AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        ' The left join plus the IS NULL test below keeps only receipts with no TEF transaction.
        ' Cheque types and redemption types are filtered out as well, so POS receipts do not
        ' overlap with the TEF or cheque blocks.
        SB.AppendLine("       LEFT JOIN  TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SB.AppendLine("                  And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")
        SB.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SB.AppendLine("       And NotaSaida.Cd_TipoNF = @CdTipoNF")
        SB.AppendLine("       And NotaSaida.No_Nota = @NoNota")
        SB.AppendLine("       And Recebimento.Cd_TipoRecebimento <> 5")
        SB.AppendLine("       And TransacaoTEF.No_Recebimento IS NULL")
        SB.AppendLine("       And IsNull(TipoRecebimento.Fl_eCheque,0) = 0")
        SB.AppendLine("       And IsNull(TipoRecebimento.Ic_EResgateFidelidade,0) = 0")
        SB.AppendLine("       And ParametroProgramaFidelidadeAdministradora.Ic_AceitoEmRecebimentoCartaoPOS <> 0")
        SB.AppendLine("")
        SB.AppendLine("-- Verificar se existe recebimento em CARTAO TEF, caso CARTAO TEF seja permitido")
        SB.AppendLine("INSERT INTO #ValorPermitido")
        SB.AppendLine("SELECT Recebimento.Vl_Recebimento")
        SB.AppendLine("FROM   NotaSaida")
        SB.AppendLine("       INNER JOIN ParametroProgramaFidelidadeAdministradora ON ParametroProgramaFidelidadeAdministradora.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SB.AppendLine("                  And ParametroProgramaFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora = 2")
        SB.AppendLine("       INNER JOIN RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SB.AppendLine("                  And RecebimentoNotaSaida.Cd_TipoNF  = NotaSaida.Cd_TipoNF ")
        SB.AppendLine("                  And RecebimentoNotaSaida.No_Nota = NotaSaida.No_Nota")
        SB.AppendLine("       INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        SB.AppendLine("                  And Recebimento.No_Recebimento = RecebimentoNotaSaida.No_Recebimento")
        SB.AppendLine("       INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SB.AppendLine("                                 AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        ' The inner join keeps only receipts that have a TEF transaction with a positive value,
        ' and excludes cheque types. A receipt with several qualifying transactions is inserted
        ' once for each transaction.
        SB.AppendLine("       INNER JOIN TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SB.AppendLine("                  And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")
        SB.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SB.AppendLine("       And NotaSaida.Cd_TipoNF = @CdTipoNF")
        SB.AppendLine("       And NotaSaida.No_Nota = @NoNota")
        SB.AppendLine("       And Recebimento.Cd_TipoRecebimento <> 5")
        SB.AppendLine("       And IsNull(TipoRecebimento.Fl_eCheque,0) = 0")
        SB.AppendLine("       And TransacaoTEF.Vl_Transacao > 0")
        SB.AppendLine("       And ParametroProgramaFidelidadeAdministradora.Ic_AceitoEmRecebimentoCartaoTEF <> 0")
        SB.AppendLine("")
        SB.AppendLine("-- Verificar se existe recebimento em CHEQUE, caso CHEQUE seja não permitido")
        SB.AppendLine("INSERT INTO #ValorPermitido")
        SB.AppendLine("SELECT Recebimento.Vl_Recebimento")
        SB.AppendLine("FROM   NotaSaida")
        SB.AppendLine("       INNER JOIN ParametroProgramaFidelidadeAdministradora ON ParametroProgramaFidelidadeAdministradora.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SB.AppendLine("                  And ParametroProgramaFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora = 2")
        SB.AppendLine("       INNER JOIN RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SB.AppendLine("                  And RecebimentoNotaSaida.Cd_TipoNF  = NotaSaida.Cd_TipoNF ")
        SB.AppendLine("                  And RecebimentoNotaSaida.No_Nota = NotaSaida.No_Nota")
        SB.AppendLine("       INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        SB.AppendLine("                  And Recebimento.No_Recebimento = RecebimentoNotaSaida.No_Recebimento")
        SB.AppendLine("       INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SB.AppendLine("                                 AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        SB.AppendLine("       LEFT JOIN  TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SB.AppendLine("                  And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")
        SB.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SB.AppendLine("       And NotaSaida.Cd_TipoNF = @CdTipoNF")
        SB.AppendLine("       And NotaSaida.No_Nota = @NoNota")
        SB.AppendLine("       And Recebimento.Cd_TipoRecebimento <> 5")
        SB.AppendLine("       And TransacaoTEF.No_Recebimento IS NULL")
        ' Takes non-TEF receipts whose type is flagged as cheque. The block is enabled by the POS
        ' acceptance flag, the same flag the second block uses.
        SB.AppendLine("       And IsNull(TipoRecebimento.Fl_eCheque,0) <> 0")
        SB.AppendLine("       And ParametroProgramaFidelidadeAdministradora.Ic_AceitoEmRecebimentoCartaoPOS <> 0")
        SB.AppendLine("")
        ' IsNull returns 0 when no block inserted anything, so the caller always gets exactly one
        ' numeric row.
        SB.AppendLine("SELECT IsNull(Sum(Vl_Recebimento),0) As Vl_Recebimento")
        SB.AppendLine("FROM   #ValorPermitido")
        SB.AppendLine("")
        SB.AppendLine("if object_id('tempdb..#ValorPermitido') is not null")
        SB.AppendLine("   drop table #ValorPermitido")

        Return SB.ToString
    End Function

    Friend Shared Function _houveAcumuloCashbackBeblueSQL() As String
        Dim SB As New StringBuilder

        ' Returns the note number when the note has a cashback credit of its own. Otherwise it
        ' returns the code of the fuelling linked to an item. ELSE 0 is the fallback. The WHERE
        ' below requires No_Andamento = 2 on at least one of the two credits, so a note with no
        ' such credit returns no rows rather than 0.
        SB.AppendLine("SELECT CASE WHEN IsNUll(AcumuloFidelidadeAdministradoraNotaSaida.No_Nota,0) > 0  THEN  AcumuloFidelidadeAdministradoraNotaSaida.No_Nota")
        SB.AppendLine("            WHEN IsNULL(AcumuloFidelidadeAdministradoraAbastecimento.Cd_Abastecimento,0) > 0 THEN AcumuloFidelidadeAdministradoraAbastecimento.Cd_Abastecimento")
        SB.AppendLine("			ELSE 0 ")
        SB.AppendLine("       END As NoEncontrouAcumulo")
        SB.AppendLine("FROM   NotaSaida")
        ' Joining items gives one row for each item, so a note can return several rows. This also
        ' lets credits recorded on an item's fuelling (Cd_Abastecimento) be found as well as those
        ' on the note.
        SB.AppendLine("       INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SB.AppendLine("                               AND ItemNotaSaida.Cd_TipoNF  = NotaSaida.Cd_TipoNF")
        SB.AppendLine("                               AND ItemNotaSaida.No_Nota  = NotaSaida.No_Nota")
        SB.AppendLine("       LEFT JOIN AcumuloFidelidadeAdministradoraNotaSaida ON AcumuloFidelidadeAdministradoraNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SB.AppendLine("                                                         AND AcumuloFidelidadeAdministradoraNotaSaida.Cd_TipoNF  = NotaSaida.Cd_TipoNF")
        SB.AppendLine("                                                         AND AcumuloFidelidadeAdministradoraNotaSaida.No_Nota  = NotaSaida.No_Nota")
        SB.AppendLine("       LEFT JOIN AcumuloFidelidadeAdministradora As AcumuloFidelidadeAdministradoraNota ON AcumuloFidelidadeAdministradoraNota.Cd_PessoaUsuaria = AcumuloFidelidadeAdministradoraNotaSaida.Cd_PessoaUsuaria")
        SB.AppendLine("                                                                                            AND AcumuloFidelidadeAdministradoraNota.Cd_AcumuloFidelidadeAdministradora   = AcumuloFidelidadeAdministradoraNotaSaida.Cd_AcumuloFidelidadeAdministradora")
        SB.AppendLine("       LEFT JOIN AcumuloFidelidadeAdministradoraAbastecimento ON AcumuloFidelidadeAdministradoraAbastecimento.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        SB.AppendLine("                                                             AND AcumuloFidelidadeAdministradoraAbastecimento.Cd_Abastecimento   = ItemNotaSaida.Cd_Abastecimento")
        SB.AppendLine("       LEFT JOIN AcumuloFidelidadeAdministradora ON AcumuloFidelidadeAdministradora.Cd_PessoaUsuaria = AcumuloFidelidadeAdministradoraAbastecimento.Cd_PessoaUsuaria")
        SB.AppendLine("                                                AND AcumuloFidelidadeAdministradora.Cd_AcumuloFidelidadeAdministradora   = AcumuloFidelidadeAdministradoraAbastecimento.Cd_AcumuloFidelidadeAdministradora")
        ' The note is matched by user and number only. @CdTipoNF is not used here.
        SB.AppendLine("Where  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SB.AppendLine("       And  NotaSaida.No_Nota = @NoNota")
        SB.AppendLine("       And (AcumuloFidelidadeAdministradora.No_Andamento = 2")
        SB.AppendLine("	        Or AcumuloFidelidadeAdministradoraNota.No_Andamento = 2)")
        SB.AppendLine("")

        Return SB.ToString
    End Function

    Friend Shared Function _obterCdSequencialNotaSQL() As String
        Dim SB As New StringBuilder

        ' Reads the stored Cd_SequencialNota of one note. The result is empty when the trio
        ' matches no note.
        SB.AppendLine("Select NotaSaida.Cd_SequencialNota")
        SB.AppendLine("From   NotaSaida")
        SB.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SB.AppendLine("       And NotaSaida.Cd_TipoNF = @CdTipoNF")
        SB.AppendLine("       And NotaSaida.No_Nota = @NoNota")

        Return SB.ToString
    End Function

    Friend Shared Function _obterCaixaDaNotaSQL() As String
        Dim SB As New StringBuilder

        ' IsNull turns a note with no register into 0, while a note that does not exist returns no
        ' row at all. The caller has to handle both of these cases.
        SB.AppendLine("Select IsNull(NotaSaida.Cd_Caixa,0) As Cd_Caixa")
        SB.AppendLine("From   NotaSaida")
        SB.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SB.AppendLine("       And NotaSaida.Cd_TipoNF = @CdTipoNF")
        SB.AppendLine("       And NotaSaida.No_Nota = @NoNota")

        Return SB.ToString
    End Function

#End Region

End Class
