' Builds and closes the daily LMC record for a fuel product. The public methods open the BDados
' connection, hand off to an underscored worker and close the connection in Finally, so it is
' released on success and on error. The Friend workers never open a connection themselves; they
' rely on the caller's open BDados, which is shared with every BO and DAL they create. Opening
' values come from the previous day's record, then purchases and per-nozzle sales are filled in.
' Totals must be derived in order: received and available volume, day sales, then book stock.
Imports System.Transactions
Imports BriviLio.Valor.Controlador.ControladorDeAbastecimento
Imports BriviLio.Valor.Comum.ValidadorException


Partial Public Class LmcBP

    ''' <summary>
    ''' Returns the stock of one piping system for a user and date as computed by
    ''' _buscarEstoqueParaSistemaDeTubulacao. The connection is opened only for this call and closed
    ''' in Finally even when the worker throws.
    ''' </summary>
    Public Function BuscarEstoqueParaSistemaDeTubulacao(ByVal CdPessoaUsuaria As Integer, ByVal CdSisTubulacao As Integer, ByVal DtLmc As Date) As Decimal
        Try
            BDados.AbrirConexao()
            Return _buscarEstoqueParaSistemaDeTubulacao(CdPessoaUsuaria, CdSisTubulacao, DtLmc)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Same open, delegate and close pattern, around _buscarEstoque with a maximum and a minimum
    ''' quantity. Use _buscarEstoque directly from code that already holds an open connection.
    ''' </summary>
    Public Function BuscarEstoque(ByVal QtEstoqueMaximo As Double, ByVal QtEstoqueMinimo As Double) As Double
        Try
            BDados.AbrirConexao()
            Return _buscarEstoque(QtEstoqueMaximo, QtEstoqueMinimo)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Counts the records for a user and date through _obterQuantidadeDeRegistro, keeping the
    ''' connection open only for the duration of the query.
    ''' </summary>
    Public Function ObterQuantidadeDeRegistro(ByVal CdPessoaUsuaria As Integer, ByVal DtLmc As Date) As Integer
        Try
            Me.BDados.AbrirConexao()
            Return _obterQuantidadeDeRegistro(CdPessoaUsuaria, DtLmc)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Computes closing tank stock for an LMC in progress, one pass per piping system of its
    ''' product. In each pass it posts a Kardex loss or surplus, updates the system's stored
    ''' difference and saves the LMC. It opens no connection, so BDados must already be open.
    ''' DsTanques must trim to a single integer for Integer.Parse; a text like "1-2" raises a
    ''' FormatException before any write. It returns True both on normal completion and on the early
    ''' exit.
    ''' </summary>
    Friend Function _calcularEstoqueDeFechamentoLmcEmAndamento(ByRef LmcEmAndamentoBO As LmcEmAndamentoBO) As Boolean
        Dim NoTanque As Long
        Dim QtEstoqueTanque As Double
        Dim QtEstoqueDiferenca As Double
        Dim QtEstoqueDiferencaAjustada As Boolean
        Dim Kardex As New KardexBO(BDados)
        Dim ListaSisTubulacaoBO As New List(Of SisTubulacaoBO)
        Dim SisTubulacaoBO As New SisTubulacaoBO(BDados)
        Dim QtDiferencaMaximaPermitida As Double
        Dim DsMensagem As String

        ' Supplies the piping systems of this user, product and date, narrowed by the LMC's
        ' CdSisTubulacao. Every database write below happens once per entry in this list.
        ListaSisTubulacaoBO = SisTubulacaoBP._sistemasDeTubulacaoDoProduto(LmcEmAndamentoBO.CdPessoaUsuaria, LmcEmAndamentoBO.CdProduto, LmcEmAndamentoBO.DtLmc, LmcEmAndamentoBO.CdSisTubulacao)

        NoTanque = Integer.Parse(LmcEmAndamentoBO.DsTanques.Trim())

        For Each SisTubulacao In ListaSisTubulacaoBO
            QtEstoqueTanque = 0
            ' Writes the system's tank names into the late-bound property NmEstFecTanqN; for
            ' NoTanque 3 this is NmEstFecTanq3. All passes use the same slot, so each system
            ' overwrites the previous one's value.
            CallByName(LmcEmAndamentoBO, "NmEstFecTanq" & Format(NoTanque, "##"), CallType.Let, _tanquesLigadosAoSistemaDeTubulacao(SisTubulacao.CdPessoaUsuaria, SisTubulacao.CdSisTubulacao))

            'Validar maior volatilidade em estoque percentual registrado na empresa usuária de TxMaxPerdaSobra 
            '- Margem de tolerância em percentual,  para suportar evaporações e deslocamentos de líquidos entre tanques
            QtDiferencaMaximaPermitida = LmcEmAndamentoBO.QtEstoqueSisTubulacaoAntesAlteracao * Decimal.Divide(Contexto.EmpresaUsuariaBO.TxMaxPerdaSobra, 100D) - 1

            ' The tolerance is the stock before the change times TxMaxPerdaSobra percent, minus 1.
            ' With 10000 litres at 0.5% it is 49. A system difference of +20 is inside the
            ' tolerance and is used as is, so 10020 goes to _buscarEstoque as the maximum. A
            ' difference of +80 is capped, giving 10049. The negative branch mirrors this: -20
            ' sends 9980 as the minimum.
            If SisTubulacao.QtDiferenca >= 0 Then '** Valida se diferença do Sistema de Tubulação é negativa e ajusta para exibir na tela
                If Math.Abs(SisTubulacao.QtDiferenca) < QtDiferencaMaximaPermitida Then
                    QtDiferencaMaximaPermitida = SisTubulacao.QtDiferenca
                    QtEstoqueDiferencaAjustada = True
                Else
                    QtEstoqueDiferencaAjustada = False
                End If
                QtEstoqueDiferenca = LmcEmAndamentoBO.QtEstoqueSisTubulacaoAntesAlteracao + QtDiferencaMaximaPermitida
                QtEstoqueTanque = _buscarEstoque(QtEstoqueDiferenca, 0)
            Else
                If Math.Abs(SisTubulacao.QtDiferenca) < QtDiferencaMaximaPermitida Then
                    QtDiferencaMaximaPermitida = Math.Abs(SisTubulacao.QtDiferenca)
                    QtEstoqueDiferencaAjustada = True
                Else
                    QtEstoqueDiferencaAjustada = False
                End If

                QtEstoqueDiferenca = LmcEmAndamentoBO.QtEstoqueSisTubulacaoAntesAlteracao - QtDiferencaMaximaPermitida
                QtEstoqueTanque = _buscarEstoque(0, QtEstoqueDiferenca)
            End If

            ' Verfica a quantidade de emabquecimento
            If SisTubulacao.SomaDeQtCapacidade > 0 Then
                ' The capacity check runs only when the summed tank capacity is positive; a system
                ' with zero capacity accepts any stock. Exceeding capacity aborts before any
                ' Kardex or system write in this pass.
                If QtEstoqueTanque > SisTubulacao.SomaDeQtCapacidade Then
                    Throw New Exception("A quantidade de combustível em estoque ultrapassou a capacidade do :" & _tanquesLigadosAoSistemaDeTubulacao(SisTubulacao.CdPessoaUsuaria, SisTubulacao.CdSisTubulacao) & ". Estoque:" & Format(QtEstoqueTanque, "###,###,##0") & ", capacidade:" & Format(SisTubulacao.SomaDeQtCapacidade, "###,###,##0") & ".")
                End If
            End If

            'Validação para não permitir enviar divergência diferente da conciliação ex: Conciliação positiva e LMC negativo
            If (SisTubulacao.QtDiferenca > 0) Then
                ' Warns only on a real sign clash. The system difference must be positive, the LMC
                ' difference more negative than -30, and their magnitudes more than 30 apart.
                ' System +100 against LMC -50 prompts, since 50 > 30. System +60 against LMC -40
                ' does not, since 60 - 40 = 20.
                If (LmcEmAndamentoBO.QtDiferenca < 0 And Math.Abs(LmcEmAndamentoBO.QtDiferenca) > 30 AndAlso (Math.Abs(Math.Abs(SisTubulacao.QtDiferenca) - Math.Abs(LmcEmAndamentoBO.QtDiferenca)) > 30)) Then
                    ' MsgBox shows a modal dialog from this class, with No as the default button.
                    ' Answering No throws and aborts the whole closing, so the Kardex and system
                    ' writes of this pass are skipped.
                    If MsgBox("Na conciliação foi identificado diferença positiva, o LMC está sendo fechado com uma diferença negativa, deseja continuar?", MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.YesNo, "Continuar?") = MsgBoxResult.No Then
                        Throw New Exception("Na conciliação foi identificado diferença positiva, o LMC está sendo fechado com uma diferença negativa, tente novamente, se o problema persistir solicite orientação ao suporte técnico")
                    End If
                End If
            ElseIf (SisTubulacao.QtDiferenca < 0) Then
                ' Mirror of the check above for a negative system difference and a positive LMC
                ' difference beyond 30 litres, using the same 30-litre gap rule.
                If (LmcEmAndamentoBO.QtDiferenca > 0 And Math.Abs(LmcEmAndamentoBO.QtDiferenca) > 30 AndAlso (Math.Abs(Math.Abs(SisTubulacao.QtDiferenca) - Math.Abs(LmcEmAndamentoBO.QtDiferenca)) > 30)) Then
                    If MsgBox("Na conciliação foi identificado diferença negativa, o LMC está sendo fechado com uma diferença positiva, deseja continuar?", MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.YesNo, "Continuar?") = MsgBoxResult.No Then
                        Throw New Exception("Na conciliação foi identificado diferença negativa, o LMC está sendo fechado com uma diferença positiva, tente novamente, se o problema persistir solicite orientação ao suporte técnico")
                    End If
                End If
            End If

            'Calcula o KARDEX de ajuste positivo ou negativo
            If LmcEmAndamentoBO.QtDiferenca > 0 Then
                ' A positive LMC difference is posted as a Sobra movement for the quantity as it
                ' stands. Limpar resets the reused Kardex object first, so values from an earlier
                ' pass are not carried into this insert.
                With Kardex
                    .Limpar()
                    .CdPessoaUsuaria = SisTubulacao.CdPessoaUsuaria
                    .CdProduto = SisTubulacao.CdProduto
                    .CdAlmoxarifado = 1 'ALMOXARIFADO PDV
                    .CdSisTubulacao = SisTubulacao.CdSisTubulacao
                    .DtMovimento = LmcEmAndamentoBO.DtLmc
                    .CdTipoMovimentoKardex = Enumerador.TipoMovimentoKardex.Sobra 'SOBRA
                    .QtUnidade = LmcEmAndamentoBO.QtDiferenca
                    .VlUnitario = 0
                    .CdTipoKardex = Enumerador.TipoKardex.ProdutoPVenda 'PRODUTOS/SERVICOS
                    .[_incluir]()
                End With
            ElseIf (LmcEmAndamentoBO.QtDiferenca < 0) Then
                ' A negative difference is posted as a Perda movement with the sign flipped, so
                ' -35 is written as 35. A zero difference writes no movement in this pass.
                With Kardex
                    .Limpar()
                    .CdPessoaUsuaria = SisTubulacao.CdPessoaUsuaria
                    .CdProduto = SisTubulacao.CdProduto
                    .CdAlmoxarifado = 1 'ALMOXARIFADO PDV
                    .CdSisTubulacao = SisTubulacao.CdSisTubulacao
                    .DtMovimento = LmcEmAndamentoBO.DtLmc
                    .CdTipoMovimentoKardex = Enumerador.TipoMovimentoKardex.Perda 'PERDA
                    .QtUnidade = LmcEmAndamentoBO.QtDiferenca * -1
                    .VlUnitario = 0
                    .CdTipoKardex = Enumerador.TipoKardex.ProdutoPVenda 'PRODUTOS/SERVICOS
                    .[_incluir]()
                End With
            End If

            'Atualiza a diferença do sistema de tubulação
            With SisTubulacaoBO
                ' Reloads the system by key so the subtraction works on the stored difference. A
                ' stored +20 minus an LMC difference of +15 saves +5.
                .CdPessoaUsuaria = SisTubulacao.CdPessoaUsuaria
                .CdSisTubulacao = SisTubulacao.CdSisTubulacao
                ._consultar()
                .QtDiferenca = .QtDiferenca - LmcEmAndamentoBO.QtDiferenca
                ._alterar()
            End With

            'Atualiza a LMC com o CdKardex
            With LmcEmAndamentoBO
                ' Links the LMC to the Kardex movement. When no movement was inserted in this
                ' pass, the value copied is whatever the Kardex object still holds.
                .CdKardex = Kardex.CdKardex
                ._alterar()
            End With

            ' Stores the computed stock in QtEstFecTanqN, the same slot whose name was set at the
            ' top of the pass.
            CallByName(LmcEmAndamentoBO, "QtEstFecTanq" & Format(NoTanque, "##"), CallType.Let, QtEstoqueTanque)
            ' With IcNaoConcluir set, the method returns after the first system. The remaining
            ' systems and the totals below are then not processed.
            If LmcEmAndamentoBO.IcNaoConcluir Then
                Return True
            End If
        Next

        ' Totals the six tank slots and derives losses or surpluses against book stock. A closing
        ' of 10020 against a book stock of 10000 gives 20. QtEstoqueEscritural must already have
        ' been computed by _calculaEstoqueEscritural.
        LmcEmAndamentoBO.QtTotEstFechamento = LmcEmAndamentoBO.QtEstFecTanq1 + LmcEmAndamentoBO.QtEstFecTanq2 + LmcEmAndamentoBO.QtEstFecTanq3 + LmcEmAndamentoBO.QtEstFecTanq4 + LmcEmAndamentoBO.QtEstFecTanq5 + LmcEmAndamentoBO.QtEstFecTanq6
        LmcEmAndamentoBO.QtEstoqueFechamento = LmcEmAndamentoBO.QtTotEstFechamento
        LmcEmAndamentoBO.QtPerdasSobras = LmcEmAndamentoBO.QtEstoqueFechamento - LmcEmAndamentoBO.QtEstoqueEscritural

        Return True
    End Function


    ''' <summary>
    ''' Fails every product whose LMC closing differs from the tank stock by 10 litres or more. A
    ''' gap of exactly 10 fails, and 9.9 passes. Messages are appended to DsMensagem, so text
    ''' already passed in is kept. An empty list returns True.
    ''' </summary>
    Friend Function _validarEstoqueSisTubulacaoELmc(ByVal CdPessoaUsuaria As Integer, ByVal DtLmc As Date, ByRef DsMensagem As String) As Boolean
        Dim Lista As New List(Of LmcBO)
        Dim Flag As Boolean = True

        Lista = _estoqueLmcXSisTubulacao(CdPessoaUsuaria, DtLmc)

        Flag = True

        For Each LmcBO As LmcBO In Lista
            If Math.Abs(LmcBO.QtEstoqueFechamento - LmcBO.QtEstoqueSisTubulacao) >= 10 Then
                DsMensagem = DsMensagem & "Erro na validação do estoque do LMC, o combustível " & Trim(LmcBO.NmProduto) & " Fechou o LMC com " & Format(LmcBO.QtEstoqueFechamento, "###,###,##0.0") & " litros, o estoque do(s) tanque(s) fechou com " & Format(LmcBO.QtEstoqueSisTubulacao, "###,###,##0.0") & ", diferença de " & Format(Math.Abs(LmcBO.QtEstoqueFechamento - LmcBO.QtEstoqueSisTubulacao), "###,###,##0.0") & " litros. Será necessário pedir ajuda ao suporte técnico."
                Flag = False
            End If
        Next

        Return Flag
    End Function

    ''' <summary>
    ''' Loads one LmcBO per row of the LMC-versus-tank comparison query. A DBNull maps to 0, an
    ''' empty string or Nothing, so a missing tank stock reads as 0 and then fails validation when
    ''' the LMC closed above 10 litres.
    ''' </summary>
    Friend Function _estoqueLmcXSisTubulacao(ByVal CdPessoaUsuaria As Integer, ByVal DtLmc As Date) As List(Of LmcBO)
        Dim Dao As ILmcDAL = FabricaDeDados.FabricarLmcDAL()
        Dim DbDataReader As Common.DbDataReader = Nothing
        Dim Lista As New List(Of LmcBO)

        Try
            DbDataReader = Dao._estoqueLmcXSisTubulacao(BDados, CdPessoaUsuaria, DtLmc)

            While DbDataReader.Read()
                Dim Bo As New LmcBO(BDados)

                With Bo
                    If Not DbDataReader("Cd_Produto") Is DBNull.Value Then .CdProduto = CInt(DbDataReader("Cd_Produto")) Else : .CdProduto = 0
                    If Not DbDataReader("Nm_Produto") Is DBNull.Value Then .NmProduto = CStr(DbDataReader("Nm_Produto")) Else : .NmProduto = String.Empty
                    If Not DbDataReader("Qt_EstoqueFechamento") Is DBNull.Value Then .QtEstoqueFechamento = CDbl(DbDataReader("Qt_EstoqueFechamento")) Else : .QtEstoqueFechamento = 0
                    If Not DbDataReader("Dt_Lmc") Is DBNull.Value Then .DtLmc = CDate(DbDataReader("Dt_Lmc")) Else : .DtLmc = Nothing
                    If Not DbDataReader("Qt_EstoqueSisTubulacao") Is DBNull.Value Then .QtEstoqueSisTubulacao = CDec(DbDataReader("Qt_EstoqueSisTubulacao")) Else : .QtEstoqueSisTubulacao = 0
                End With

                Lista.Add(Bo)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is still Nothing if the DAL call itself threw, hence the guard before
            ' closing it in Finally.
            If DbDataReader IsNot Nothing Then
                DbDataReader.Close()
            End If
        End Try

        Return Lista
    End Function


    ''' <summary>
    ''' Seeds today's record from the record of the day before, fetched by the same user and product
    ''' with DtLmc minus one day. Opening tank names, quantities and meter readings come from the
    ''' previous closing. Nozzle and tank numbers are carried over unchanged.
    ''' _buscaVendaDoDiaPorBico depends on these opening meters, so this must run first.
    ''' </summary>
    Friend Function _buscaValoresIniciaisDoLmcAnterior(ByRef LmcBOAtual As LmcBO) As Boolean
        Dim LmcBOAnterior As New LmcBO(BDados)

        With LmcBOAnterior
            .CdPessoaUsuaria = LmcBOAtual.CdPessoaUsuaria
            .CdProduto = LmcBOAtual.CdProduto
            .DtLmc = LmcBOAtual.DtLmc.AddDays(-1)
            ._consultar()
        End With

        ' On the first day of a month the page number restarts at 2. Otherwise it follows the
        ' previous day's page, so page 7 on the 14th becomes 8 on the 15th.
        If Microsoft.VisualBasic.Day(LmcBOAtual.DtLmc) = 1 Then
            LmcBOAtual.NoPagina = 2
        Else
            LmcBOAtual.NoPagina = LmcBOAnterior.NoPagina + 1
        End If

        'retorna os inicializadores do LMC atual
        LmcBOAtual.NmEstAbeTanq1 = LmcBOAnterior.NmEstFecTanq1
        LmcBOAtual.NmEstAbeTanq2 = LmcBOAnterior.NmEstFecTanq2
        LmcBOAtual.NmEstAbeTanq3 = LmcBOAnterior.NmEstFecTanq3
        LmcBOAtual.NmEstAbeTanq4 = LmcBOAnterior.NmEstFecTanq4
        LmcBOAtual.NmEstAbeTanq5 = LmcBOAnterior.NmEstFecTanq5
        LmcBOAtual.NmEstAbeTanq6 = LmcBOAnterior.NmEstFecTanq6
        LmcBOAtual.QtEstAbeTanq1 = LmcBOAnterior.QtEstFecTanq1
        LmcBOAtual.QtEstAbeTanq2 = LmcBOAnterior.QtEstFecTanq2
        LmcBOAtual.QtEstAbeTanq3 = LmcBOAnterior.QtEstFecTanq3
        LmcBOAtual.QtEstAbeTanq4 = LmcBOAnterior.QtEstFecTanq4
        LmcBOAtual.QtEstAbeTanq5 = LmcBOAnterior.QtEstFecTanq5
        LmcBOAtual.QtEstAbeTanq6 = LmcBOAnterior.QtEstFecTanq6
        ' The opening total is the previous closing total, which feeds QtVolumeDisp in
        ' _calculaVolumeRecebidoEDisponivel.
        LmcBOAtual.QtTotEstAbertura = LmcBOAnterior.QtTotEstFechamento
        LmcBOAtual.NoEncAbe1 = LmcBOAnterior.NoEncFec1
        LmcBOAtual.NoEncAbe2 = LmcBOAnterior.NoEncFec2
        LmcBOAtual.NoEncAbe3 = LmcBOAnterior.NoEncFec3
        LmcBOAtual.NoEncAbe4 = LmcBOAnterior.NoEncFec4
        LmcBOAtual.NoEncAbe5 = LmcBOAnterior.NoEncFec5
        LmcBOAtual.NoEncAbe6 = LmcBOAnterior.NoEncFec6
        LmcBOAtual.NoEncAbe7 = LmcBOAnterior.NoEncFec7
        LmcBOAtual.NoEncAbe8 = LmcBOAnterior.NoEncFec8
        LmcBOAtual.NoEncAbe9 = LmcBOAnterior.NoEncFec9
        LmcBOAtual.NoEncAbe10 = LmcBOAnterior.NoEncFec10
        LmcBOAtual.NoEncAbe11 = LmcBOAnterior.NoEncFec11
        LmcBOAtual.NoEncAbe12 = LmcBOAnterior.NoEncFec12
        LmcBOAtual.NoEncAbe13 = LmcBOAnterior.NoEncFec13
        LmcBOAtual.NoEncAbe14 = LmcBOAnterior.NoEncFec14
        LmcBOAtual.NoEncAbe15 = LmcBOAnterior.NoEncFec15
        LmcBOAtual.NoEncAbe16 = LmcBOAnterior.NoEncFec16
        LmcBOAtual.NoEncAbe17 = LmcBOAnterior.NoEncFec17
        LmcBOAtual.NoEncAbe18 = LmcBOAnterior.NoEncFec18
        LmcBOAtual.NoEncAbe19 = LmcBOAnterior.NoEncFec19
        LmcBOAtual.NoEncAbe20 = LmcBOAnterior.NoEncFec20
        ' The nozzle slots are copied so that _buscaVendaDoDiaPorBico knows which of the 20 slots
        ' to query; a zero slot stays unused.
        LmcBOAtual.NoBico1 = LmcBOAnterior.NoBico1
        LmcBOAtual.NoBico2 = LmcBOAnterior.NoBico2
        LmcBOAtual.NoBico3 = LmcBOAnterior.NoBico3
        LmcBOAtual.NoBico4 = LmcBOAnterior.NoBico4
        LmcBOAtual.NoBico5 = LmcBOAnterior.NoBico5
        LmcBOAtual.NoBico6 = LmcBOAnterior.NoBico6
        LmcBOAtual.NoBico7 = LmcBOAnterior.NoBico7
        LmcBOAtual.NoBico8 = LmcBOAnterior.NoBico8
        LmcBOAtual.NoBico9 = LmcBOAnterior.NoBico9
        LmcBOAtual.NoBico10 = LmcBOAnterior.NoBico10
        LmcBOAtual.NoBico11 = LmcBOAnterior.NoBico11
        LmcBOAtual.NoBico12 = LmcBOAnterior.NoBico12
        LmcBOAtual.NoBico13 = LmcBOAnterior.NoBico13
        LmcBOAtual.NoBico14 = LmcBOAnterior.NoBico14
        LmcBOAtual.NoBico15 = LmcBOAnterior.NoBico15
        LmcBOAtual.NoBico16 = LmcBOAnterior.NoBico16
        LmcBOAtual.NoBico17 = LmcBOAnterior.NoBico17
        LmcBOAtual.NoBico18 = LmcBOAnterior.NoBico18
        LmcBOAtual.NoBico19 = LmcBOAnterior.NoBico19
        LmcBOAtual.NoBico20 = LmcBOAnterior.NoBico20

        'Estoque físico final do produto do dia (entrada na próxima LMC)
        ' Nome dos Tanques no final do dia (sempre 6 tanques)
        LmcBOAtual.NmEstFecTanq1 = LmcBOAnterior.NmEstFecTanq1
        LmcBOAtual.NmEstFecTanq2 = LmcBOAnterior.NmEstFecTanq2
        LmcBOAtual.NmEstFecTanq3 = LmcBOAnterior.NmEstFecTanq3
        LmcBOAtual.NmEstFecTanq4 = LmcBOAnterior.NmEstFecTanq4
        LmcBOAtual.NmEstFecTanq5 = LmcBOAnterior.NmEstFecTanq5
        LmcBOAtual.NmEstFecTanq6 = LmcBOAnterior.NmEstFecTanq6

        ' Today's closing meters start equal to yesterday's closing, which is also today's
        ' opening. A nozzle with no sales therefore shows zero movement, and active nozzles are
        ' overwritten later from the fuelling data.
        LmcBOAtual.NoEncFec1 = LmcBOAnterior.NoEncFec1
        LmcBOAtual.NoEncFec2 = LmcBOAnterior.NoEncFec2
        LmcBOAtual.NoEncFec3 = LmcBOAnterior.NoEncFec3
        LmcBOAtual.NoEncFec4 = LmcBOAnterior.NoEncFec4
        LmcBOAtual.NoEncFec5 = LmcBOAnterior.NoEncFec5
        LmcBOAtual.NoEncFec6 = LmcBOAnterior.NoEncFec6
        LmcBOAtual.NoEncFec7 = LmcBOAnterior.NoEncFec7
        LmcBOAtual.NoEncFec8 = LmcBOAnterior.NoEncFec8
        LmcBOAtual.NoEncFec9 = LmcBOAnterior.NoEncFec9
        LmcBOAtual.NoEncFec10 = LmcBOAnterior.NoEncFec10
        LmcBOAtual.NoEncFec11 = LmcBOAnterior.NoEncFec11
        LmcBOAtual.NoEncFec12 = LmcBOAnterior.NoEncFec12
        LmcBOAtual.NoEncFec13 = LmcBOAnterior.NoEncFec13
        LmcBOAtual.NoEncFec14 = LmcBOAnterior.NoEncFec14
        LmcBOAtual.NoEncFec15 = LmcBOAnterior.NoEncFec15
        LmcBOAtual.NoEncFec16 = LmcBOAnterior.NoEncFec16
        LmcBOAtual.NoEncFec17 = LmcBOAnterior.NoEncFec17
        LmcBOAtual.NoEncFec18 = LmcBOAnterior.NoEncFec18
        LmcBOAtual.NoEncFec19 = LmcBOAnterior.NoEncFec19
        LmcBOAtual.NoEncFec20 = LmcBOAnterior.NoEncFec20

        ' The tank numbers per nozzle slot are carried over and replaced only for nozzles that had
        ' sales today.
        LmcBOAtual.NoTanque1 = LmcBOAnterior.NoTanque1
        LmcBOAtual.NoTanque2 = LmcBOAnterior.NoTanque2
        LmcBOAtual.NoTanque3 = LmcBOAnterior.NoTanque3
        LmcBOAtual.NoTanque4 = LmcBOAnterior.NoTanque4
        LmcBOAtual.NoTanque5 = LmcBOAnterior.NoTanque5
        LmcBOAtual.NoTanque6 = LmcBOAnterior.NoTanque6
        LmcBOAtual.NoTanque7 = LmcBOAnterior.NoTanque7
        LmcBOAtual.NoTanque8 = LmcBOAnterior.NoTanque8
        LmcBOAtual.NoTanque9 = LmcBOAnterior.NoTanque9
        LmcBOAtual.NoTanque10 = LmcBOAnterior.NoTanque10
        LmcBOAtual.NoTanque11 = LmcBOAnterior.NoTanque11
        LmcBOAtual.NoTanque12 = LmcBOAnterior.NoTanque12
        LmcBOAtual.NoTanque13 = LmcBOAnterior.NoTanque13
        LmcBOAtual.NoTanque14 = LmcBOAnterior.NoTanque14
        LmcBOAtual.NoTanque15 = LmcBOAnterior.NoTanque15
        LmcBOAtual.NoTanque16 = LmcBOAnterior.NoTanque16
        LmcBOAtual.NoTanque17 = LmcBOAnterior.NoTanque17
        LmcBOAtual.NoTanque18 = LmcBOAnterior.NoTanque18
        LmcBOAtual.NoTanque19 = LmcBOAnterior.NoTanque19
        LmcBOAtual.NoTanque20 = LmcBOAnterior.NoTanque20

        Return True
    End Function


    ''' <summary>
    ''' Fills the six receipt slots from the day's unloads in the order returned. An empty list
    ''' leaves the slots untouched. A seventh unload throws, but slots 1 to 6 are already written on
    ''' the record by then.
    ''' </summary>
    Friend Function _buscaCompras(ByRef LMCBO As LmcBO) As Boolean
        Dim lstesp As New List(Of DescargaBO)
        Dim contador As Integer = 0

        lstesp = Me.DescargaBP._compras(LMCBO.CdPessoaUsuaria, LMCBO.CdProduto, LMCBO.DtLmc)

        For Each espBO In lstesp
            contador = contador + 1
            If contador = 1 Then
                LMCBO.NoNF1 = espBO.NoNota
                LMCBO.DtNF1 = espBO.DtEmissao
                LMCBO.NoTanqDes1 = espBO.NoTanque
                LMCBO.QtVolumeRec1 = CDbl(espBO.QtUnidadeDescarga)
            End If
            If contador = 2 Then
                LMCBO.NoNF2 = espBO.NoNota
                LMCBO.DtNF2 = espBO.DtEmissao
                LMCBO.NoTanqDes2 = espBO.NoTanque
                LMCBO.QtVolumeRec2 = CDbl(espBO.QtUnidadeDescarga)
            End If
            If contador = 3 Then
                LMCBO.NoNF3 = espBO.NoNota
                LMCBO.DtNF3 = espBO.DtEmissao
                LMCBO.NoTanqDes3 = espBO.NoTanque
                LMCBO.QtVolumeRec3 = CDbl(espBO.QtUnidadeDescarga)
            End If
            If contador = 4 Then
                LMCBO.NoNF4 = espBO.NoNota
                LMCBO.DtNF4 = espBO.DtEmissao
                LMCBO.NoTanqDes4 = espBO.NoTanque
                LMCBO.QtVolumeRec4 = CDbl(espBO.QtUnidadeDescarga)
            End If
            If contador = 5 Then
                LMCBO.NoNF5 = espBO.NoNota
                LMCBO.DtNF5 = espBO.DtEmissao
                LMCBO.NoTanqDes5 = espBO.NoTanque
                LMCBO.QtVolumeRec5 = CDbl(espBO.QtUnidadeDescarga)
            End If
            If contador = 6 Then
                LMCBO.NoNF6 = espBO.NoNota
                LMCBO.DtNF6 = espBO.DtEmissao
                LMCBO.NoTanqDes6 = espBO.NoTanque
                LMCBO.QtVolumeRec6 = CDbl(espBO.QtUnidadeDescarga)
            End If
            If contador = 7 Then
                Throw New Exception("É permitido no máximo 6 descargas no LMC, tente resolver problema reduzindo os lançamentos.")
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' For each non-zero nozzle slot with sales today, it sets the closing meter, tanks,
    ''' calibrations and sales. It then checks that (closing - opening) - sales - calibrations stays
    ''' within 1 litre. With opening 1000, closing 1500, sales 495 and calibrations 4 the gap is 1
    ''' and passes; sales of 490 give 6 and throw.
    ''' </summary>
    Friend Function _buscaVendaDoDiaPorBico(ByRef LMCBO As LmcBO) As Boolean

        Dim noBico As Integer
        Dim abstBO As AbastecimentoBO

        For i As Long = 1 To 20
            noBico = CInt(CallByName(LMCBO, "NoBico" & Format(i, "##"), CallType.Get))

            If noBico = 0 Then
            Else
                ' A Nothing result means the nozzle had no fuelling that day. Its slot keeps the
                ' meters copied from the previous record and is not checked.
                abstBO = Me.AbastecimentoBP._VendaDoBicoNoDia(LMCBO.CdPessoaUsuaria, noBico, LMCBO.CdProduto, LMCBO.DtLmc)
                If abstBO Is Nothing Then
                Else
                    CallByName(LMCBO, "NoEncFec" & Format(i, "##"), CallType.Let, abstBO.NoEncerranteFechamento)
                    CallByName(LMCBO, "NoTanque" & Format(i, "##"), CallType.Let, _tanquesLigadosAoBico(LMCBO.CdPessoaUsuaria, noBico))
                    CallByName(LMCBO, "QtAfericoes" & Format(i, "##"), CallType.Let, Me.AbastecimentoBP._somaDasAfericoesDoBicoNoDia(LMCBO.CdPessoaUsuaria, noBico, LMCBO.DtLmc))
                    CallByName(LMCBO, "QtVenda" & Format(i, "##"), CallType.Let, Me.AbastecimentoBP._somaDasVendasDoBicoNoDia(LMCBO.CdPessoaUsuaria, noBico, LMCBO.CdProduto, LMCBO.DtLmc))

                    If Math.Abs((CallByName(LMCBO, "NoEncFec" & Format(i, "##"), CallType.Get) - CallByName(LMCBO, "NoEncAbe" & Format(i, "##"), CallType.Get)) - CallByName(LMCBO, "QtVenda" & Format(i, "##"), CallType.Get) - CallByName(LMCBO, "QtAfericoes" & Format(i, "##"), CallType.Get)) > 1 Then
                        ' Throws only for records dated after the cut-off parsed with CDate, which
                        ' reads the text using the current culture. Older records accept
                        ' mismatched meters. The difference in the message is built from the
                        ' fuelling's closing meter minus its litres minus the opening meter, not
                        ' from the tested expression.
                        If LMCBO.DtLmc > CDate("01/02/2005") Then
                            'não permitir iniciar LMC na data informada, pois os encerrantes não batem
                            Throw New Exception("Encerrante final no LMC do dia anterior não confere com o encerrante inicial consultado nos abastecimentos, bico:" & noBico.ToString() & ", diferença:" & System.Math.Round(abstBO.NoEncerranteFechamento - abstBO.QtLitros - CallByName(LMCBO, "NoEncAbe" & Format(i, "##"), CallType.Get), 2).ToString())
                        End If
                    End If
                End If
            End If
        Next

        Return True
    End Function


    ''' <summary>
    ''' Joins the tank numbers of a nozzle with hyphens, so tanks 2 and 3 give "2-3". A nozzle with
    ''' no tanks gives an empty string.
    ''' </summary>
    Friend Function _tanquesLigadosAoBico(ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer) As String
        Dim dstBO As String = String.Empty
        Dim lista As New List(Of BicoBO)
        lista = Me.BicoBP._tanquesLigadosAoBico(CdPessoaUsuaria, CdBico)

        For Each bico As BicoBO In lista
            If dstBO <> "" Then
                dstBO = dstBO & "-"
            End If

            dstBO = dstBO & CStr(bico.NoTanque)
        Next

        Return dstBO
    End Function


    ''' <summary>
    ''' Receipts add the six slots filled by _buscaCompras, and available volume adds the opening
    ''' total. An opening of 8000 plus 5000 received gives 13000.
    ''' </summary>
    Friend Function _calculaVolumeRecebidoEDisponivel(ByRef LmcBO As LmcBO) As Boolean

        LmcBO.QtTotVolumeRec = LmcBO.QtVolumeRec1 + LmcBO.QtVolumeRec2 + LmcBO.QtVolumeRec3 + LmcBO.QtVolumeRec4 + LmcBO.QtVolumeRec5 + LmcBO.QtVolumeRec6
        LmcBO.QtVolumeDisp = LmcBO.QtTotEstAbertura + LmcBO.QtTotVolumeRec

        Return True
    End Function

    ''' <summary>
    ''' Sums all 20 per-nozzle sales slots, so unused slots must hold zero.
    ''' </summary>
    Private Function _calculaVendaDoDia(ByRef LmcBO As LmcBO) As Boolean

        LmcBO.QtVendaDia = LmcBO.QtVenda1 + LmcBO.QtVenda2 + LmcBO.QtVenda3 + LmcBO.QtVenda4 + LmcBO.QtVenda5 + LmcBO.QtVenda6 + LmcBO.QtVenda7 + LmcBO.QtVenda8 + LmcBO.QtVenda9 + LmcBO.QtVenda10 + LmcBO.QtVenda11 + LmcBO.QtVenda12 + LmcBO.QtVenda13 + LmcBO.QtVenda14 + LmcBO.QtVenda15 + LmcBO.QtVenda16 + LmcBO.QtVenda17 + LmcBO.QtVenda18 + LmcBO.QtVenda19 + LmcBO.QtVenda20

        Return True
    End Function

    ''' <summary>
    ''' Book stock is available volume minus day sales, for example 13000 - 3000 = 10000. It uses
    ''' QtVolumeDisp and QtVendaDia, so _calculaVolumeRecebidoEDisponivel and _calculaVendaDoDia
    ''' must run first.
    ''' </summary>
    Friend Function _calculaEstoqueEscritural(ByRef LmcBO As LmcBO) As Boolean

        LmcBO.QtEstoqueEscritural = LmcBO.QtVolumeDisp - LmcBO.QtVendaDia

        Return True
    End Function

End Class
