' Sales-note (NotaSaida) operations: sending an NFC-e to the tax authority after consistency
' checks, moving a note to another cash register, updating delivery, customer and seller fields,
' and reading payment forms and lists of notes for billing. Each public method opens the shared
' BDados connection, delegates to an INotaSaidaDAL obtained from FabricaDeDados, and closes the
' connection in Finally, rethrowing any exception. Readers are mapped column by column, with NULL
' columns replaced by 0, String.Empty, Nothing or Date.MinValue. EnviarVendaNFCeParaSefaz is the
' one multi-step flow. It loads and stamps the note, saves it, runs the checks, sends it, then
' reloads it and may pass it to IncluirNfeDeNfce.
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports System.Transactions

Partial Public Class NotaSaidaBP

  ''' <summary>
  ''' Returns the sales note reloaded after a successful send. Any failed check throws, and the
  ''' caller receives no partial result. The first lookup uses NFCeEmissaoPropria as the note type
  ''' no matter what CdTipoNF holds; the parameter is used from the receipt checks onward.
  ''' </summary>
  Public Function EnviarVendaNFCeParaSefaz(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As NotaSaidaBO
    Dim lNotaSaida As New NotaSaidaBO(BDados)
    Dim lNotasDeSaidaEnviarSefaz As New ArrayList
    Try
      BDados.AbrirConexao()
      With lNotaSaida
        .NoNota = NoNota
        .CdPessoaUsuaria = CdPessoaUsuaria
        .CdTipoNF = Enumerador.TipoNF.NFCeEmissaoPropria
        ._consultar()

        ' The open-register check applies only when the loaded note's type is NFCeEmissaoPropria.
        ' A register in any other state aborts the method before the note is stamped or saved.
        If .CdTipoNF = Enumerador.TipoNF.NFCeEmissaoPropria Then
          If Not _ObterSituacaoDoCaixaDaNotaSaida(.CdPessoaUsuaria, .CdTipoNF, .NoNota) = Enumerador.TipoCaixa.Aberto Then
            Throw New Exception("Não é permitido enviar a nota com a situação do caixa diferente de aberto código caixa : " & .CdCaixa.ToString)
          End If
        End If

        ' The emission date is set one minute past the current time, and the time of day is stored
        ' separately as a culture-formatted long time string.
        .dtEmissao = Now.AddMinutes(1)
        .HrEmissao = Now.ToLongTimeString
        ' The "C" drive serial and machine name recorded here are read again for _validacaoCaixa
        ' below.
        .DsSerieComputador = Computador.ObterNumeroDoSerieHd("C")
        .NmComputador = My.Computer.Name
        ' The note is saved in the awaiting-emission state before the validations that follow. If
        ' one of those checks throws, these stamped values remain saved.
        .NoAndamentoVenda = Enumerador.NoAndamentoVenda.AguardandoEmissaoDeNFE
        .NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando
        ._alterar()
      End With


      ' Receipt types are corrected before the receipt and note totals are compared below.
      _RecebimentoBP()._corrigirTipoRecebimento(CdPessoaUsuaria)

      ' The fixed value 104 fills the note-type position instead of CdTipoNF. A non-Nothing result
      ' is the first item found without CdAbastecimento, and it stops the send.
      Dim lItensSemCdAbastecimento As NotaSaidaProdutoVO = _VerificaSeExisteVendaDeAbastecimentoSemCdAbastecimentoNoItemNotaSaida(CdPessoaUsuaria, 104, NoNota)
      If Not lItensSemCdAbastecimento Is Nothing Then
        Throw New Exception(" O item : " & lItensSemCdAbastecimento.NoItem & " da nota :" & lItensSemCdAbastecimento.NoNota & " está com o produto de código : " & lItensSemCdAbastecimento.CdProduto & " e o mesmo é usado no abastecimento é o campo CdAbastecimento está NULL")
      End If
      ' A non-Nothing result means the totals differ. For example, a note with a net total of
      ' 100.00 and receipts totalling 90.00 throws with both values in the message.
      Dim lValorRecebimentoComValorNota As NotaSaidaRecebimentoVO = _verificaSeValorDoRecebimentoComValorDaNotaFiscal(CdPessoaUsuaria, CdTipoNF, NoNota)
      If Not lValorRecebimentoComValorNota Is Nothing Then
        Throw New Exception("A Nota : " & NoNota & " esta com valor total de : " & lValorRecebimentoComValorNota.VlTotalLiquidoDaNota & " e valor total do recebimento é : " & lValorRecebimentoComValorNota.VlTotalDoRecebimento & " os mesmo estão diferentes.")
      End If
      ' A non-Nothing result carries the note's register and the receipt's register, which differ.
      Dim lCaixaDoRecebimentoema As NotaSaidaRecebimentoVO = _VerificaSeCaixaDoRecebimentoEDiferenteDoCaixaDaNotaDeSaida(CdPessoaUsuaria, CdTipoNF, NoNota)
      If Not lCaixaDoRecebimentoema Is Nothing Then
        Throw New Exception("O caixa da  nota : " & NoNota & " , caixa : " & lCaixaDoRecebimentoema.CdCaixaNotaSaida & " e o caixa do recebimento é : " & lCaixaDoRecebimentoema.CdCaixaRecebimento & " os mesmo estão diferentes.")
      End If

      ' _validacaoCaixa returns an error message. In VB an empty string compares equal to Nothing,
      ' so an empty result passes as well as Nothing.
      Dim lRet As String = _validacaoCaixa(CdPessoaUsuaria, lNotaSaida.CdCaixa, Computador.ObterNumeroDoSerieHd("C"), My.Computer.Name)
      If Not lRet = Nothing Then
        Throw New Exception(lRet)
      End If

      ' The single note is wrapped in a list for _enviarParaSefaz. lNoSessao starts at 0, and the
      ' steps after the send branch on whether it is still 0.
      Dim lNotaFiscal As New NotaFiscalVO(NoNota, CdTipoNF)
      lNotasDeSaidaEnviarSefaz.Add(lNotaFiscal)

      Dim lNoSessao As Integer
      ' A False return is turned into a generic exception, so the Gatecash step and the reload run
      ' only after a successful send.
      If Not _enviarParaSefaz(lNotasDeSaidaEnviarSefaz, lNoSessao) Then
        Throw New Exception("Ocorreu um erro não previsto ao enviar a NFC-e para o sefaz")
      End If

      ''FIM ENVIO SEFAZ
      If Contexto.ParametroBO.IcUtilizaGatecash Then
        InterfaceGunnebo.GATECASH_FechaDocumento()
      End If

      ' The connection is opened again before the follow-up update and reload.
      Me.BDados.AbrirConexao()
      ' The note moves to awaiting customer printing only when lNoSessao is still 0. With a
      ' nonzero session the progress value saved before sending is left as it is.
      If lNoSessao = 0 Then
        _atualizarAndamentoVenda(CdPessoaUsuaria, CdTipoNF, NoNota, Enumerador.NoAndamentoVenda.AguardandoImpressaoDaNFEDoCliente)
      End If

      ' The reload key depends on the session. For example, with NoNota 500 and lNoSessao 0 the
      ' method reloads note 500; with lNoSessao 37 it reloads record 37, and that record is what
      ' gets returned.
      If lNoSessao = 0 Then
        lNotaSaida.NoNota = NoNota
      Else
        lNotaSaida.NoNota = lNoSessao
      End If
      lNotaSaida.CdPessoaUsuaria = CdPessoaUsuaria
      lNotaSaida.CdTipoNF = CdTipoNF
      lNotaSaida._consultar()

      ' When database synchronisation is enabled on a database other than local SQLite, no
      ' customer follow-up happens. Otherwise, the follow-up runs only for notes linked to a
      ' customer (CdPessoa > 0).
      If Contexto.ParametroBO.IcUtilizaSinconizacaoDoBancoDeDados AndAlso Not Contexto.ParametroBO.NoBD = Enumerador.TipoBD.LocalSqlLite Then
        'Não faz nada por enquanto
      ElseIf lNotaSaida.CdPessoa > 0 Then
        Dim lCliente As New ClienteBO(BDados)
        With lCliente
          .CdPessoaUsuaria = CdPessoaUsuaria
          .CdCliente = lNotaSaida.CdPessoa
          ._consultar()

          If .NoTipoEnvioNF = 11 Then 'E-mail
            Dim lListanota As New List(Of NotaSaidaBO)
            lListanota.Add(lNotaSaida)
            ' The reloaded note goes in alone, with its own register and the computer serial
            ' stamped earlier, and an empty final argument.
            IncluirNfeDeNfce(CdPessoaUsuaria, lCliente, lListanota, lNotaSaida.CdCaixa, lNotaSaida.DsSerieComputador, "")
          End If
        End With
      End If
    Catch Exc As Exception
      Throw Exc
    Finally
      ' The connection is closed on both success and failure. lNotaSaida is returned only when no
      ' exception was raised.
      Me.BDados.FecharConexao()
    End Try
    Return lNotaSaida
  End Function

  ''' <summary>
  ''' Every identifier must be nonzero. Each one is checked in turn and gets its own message, so
  ''' only the first zero found is reported.
  ''' </summary>
  Public Sub ExcluirItemNotaSaidaETrocarCaixaDaNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal CdCaixa As Integer)
    If CdPessoaUsuaria = 0 Then
      Throw New Exception("Erro ao excluir os items da nota de saida  e trocar o caixa da Nota de saida anterior para o caixa atual,'não foi informado CdPessoaUsuaria'")
    End If

    If CdTipoNF = 0 Then
      Throw New Exception("Erro ao excluir os items da nota de saida  e trocar o caixa da Nota de saida anterior para o caixa atual,'não foi informado CdTipoNF'")
    End If

    If NoNota = 0 Then
      Throw New Exception("Erro ao excluir os items da nota de saida  e trocar o caixa da Nota de saida anterior para o caixa atual,'não foi informado NoNota'")
    End If

    If CdCaixa = 0 Then
      Throw New Exception("Erro ao excluir os items da nota de saida  e trocar o caixa da Nota de saida anterior para o caixa atual,'não foi informado CdCaixa'")
    End If

    Dim Dal As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL

    Try
      ' RequiresNew gives this work its own transaction, separate from any ambient one. The
      ' connection is opened inside the scope so that a provider supporting System.Transactions
      ' can enlist in it. If the DAL call throws, Complete is skipped and disposing the scope
      ' rolls back.
      Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
        Me.BDados.AbrirConexao()
        Dal._excluirItemNotaSaidaETrocarCaixaDaNotaSaida(Me.BDados, CdPessoaUsuaria, CdTipoNF, NoNota, CdCaixa)
        ts.Complete()
      End Using
    Catch Exc As Exception
      Throw Exc
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Uses the same zero checks and separate-transaction pattern as
  ''' ExcluirItemNotaSaidaETrocarCaixaDaNotaSaida. Here the register change is paired with removal
  ''' of the earlier NFC-e receipts.
  ''' </summary>
  Public Sub TrocarCaixaDaNotaSaidaAnteriorParaCaixaAtual(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal CdCaixa As Integer)
    If CdPessoaUsuaria = 0 Then
      Throw New Exception("Erro ao trocar o caixa da Nota de Saida anterior para caixa atual ,'não foi informado CdPessoaUsuaria'")
    End If

    If CdTipoNF = 0 Then
      Throw New Exception("Erro ao trocar o caixa da Nota de Saida anterior para caixa atual ,'não foi informado CdTipoNF'")
    End If

    If NoNota = 0 Then
      Throw New Exception("Erro ao trocar o caixa da Nota de Saida anterior para caixa atual ,'não foi informado NoNota'")
    End If

    If CdCaixa = 0 Then
      Throw New Exception("Erro ao trocar o caixa da Nota de Saida anterior para caixa atual ,'não foi informado CdCaixa'")
    End If

    Dim Dal As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL

    Try
      Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
        Me.BDados.AbrirConexao()
        Dal._trocarCaixaDaNotaSaidaAnteriorParaCaixaAtual(Me.BDados, CdPessoaUsuaria, CdTipoNF, NoNota, CdCaixa)

        'excluir o recebimento das nfce anteriores , deve ser excluido os recebimentos somente das nfce
        Me._excluirRecebimentoDeNFCeAlteradaOuExcluida(CdPessoaUsuaria, CdTipoNF, NoNota)

        ts.Complete()
      End Using
    Catch Exc As Exception
      Throw Exc
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Returns one FormaDePagamentoVO per reader row. When there are no rows the list is empty, not
  ''' Nothing.
  ''' </summary>
  Public Function ObterFormaDePagamento(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As List(Of FormaDePagamentoVO)
    Dim Dal As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL()
    Dim lDataReader As DbDataReader = Nothing
    Dim lFormasDePagamento As New List(Of FormaDePagamentoVO)
    Try
      Me.BDados.AbrirConexao()
      lDataReader = Dal._ObterFormaDePagamento(Me.BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
      Do While lDataReader.Read
        Dim lForma As New FormaDePagamentoVO
        With lForma
          ' Each NULL column gets a neutral default: 0 for numbers and String.Empty for text.
          ' Callers therefore never see DBNull.
          If Not lDataReader("Vl_Recebimento") Is DBNull.Value Then .VlPagamento = CDec(lDataReader("Vl_Recebimento")) Else .VlPagamento = 0
          If Not lDataReader("Ds_Autorizacao") Is DBNull.Value Then .DsAutorizacao = CStr(lDataReader("Ds_Autorizacao")) Else .DsAutorizacao = String.Empty
          If Not lDataReader("No_TipoBandeiraNfe") Is DBNull.Value Then .NoTipoBandeiraNfe = CInt(lDataReader("No_TipoBandeiraNfe")) Else .NoTipoBandeiraNfe = 0
          If Not lDataReader("Cd_AdministradoraCartao") Is DBNull.Value Then .CdAdministradoraCartao = CInt(lDataReader("Cd_AdministradoraCartao")) Else .CdAdministradoraCartao = 0
          If Not lDataReader("No_FormaPagamentoNfe") Is DBNull.Value Then .NoFormaPagamentoNfe = CInt(lDataReader("No_FormaPagamentoNfe")) Else .NoFormaPagamentoNfe = 0
          If Not lDataReader("No_TipoIntegracaoRecebimento") Is DBNull.Value Then .NoTipoIntegracaoRecebimento = CInt(lDataReader("No_TipoIntegracaoRecebimento")) Else .NoTipoIntegracaoRecebimento = 0
          If Not lDataReader("Cd_CgcCpf") Is DBNull.Value Then .CdCgcCpf = CStr(lDataReader("Cd_CgcCpf")) Else .CdCgcCpf = String.Empty
          If Not lDataReader("Nm_TipoRecebimento") Is DBNull.Value Then .NmTipoRecebimento = CStr(lDataReader("Nm_TipoRecebimento")) Else .NmTipoRecebimento = String.Empty
        End With
        lFormasDePagamento.Add(lForma)
      Loop
    Catch Exc As Exception
      Throw Exc
    Finally
      Me.BDados.FecharConexao()
      ' The reader is closed only if the DAL call got far enough to assign it.
      If Not lDataReader Is Nothing Then lDataReader.Close()
    End Try
    Return lFormasDePagamento
  End Function

  ''' <summary>
  ''' Passes the customer, delivery, take-away and person-type values straight to the DAL, with no
  ''' validation or permission check in this method.
  ''' </summary>
  Public Sub AtualizaClienteNaNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal CdPessoa As Integer, ByVal IcFazerEntrega As Boolean, ByVal IcParaViagem As Boolean, ByVal NoTipoPessoa As Integer)
    Dim Dal As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL()
    Try
      Me.BDados.AbrirConexao()
      Dal._atualizaClienteNaNotaSaida(Me.BDados, CdPessoaUsuaria, CdTipoNF, NoNota, CdPessoa, IcFazerEntrega, IcParaViagem, NoTipoPessoa)
    Catch Exc As Exception
      Throw Exc
    Finally
      Me.BDados.FecharConexao()
    End Try

  End Sub

  ''' <summary>
  ''' Vehicle and customer codes are passed as strings while the seller code is an integer. All
  ''' values go to the DAL unchanged.
  ''' </summary>
  Public Sub AtualizarVendedorNaNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal CdVeiculo As String, ByVal CdCliente As String, ByVal CdVendedor As Integer, ByVal NoKm As Integer, ByVal NmObservacao As String)
    Dim Dal As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL()
    Try
      Me.BDados.AbrirConexao()
      Dal._atualizarVendedorNaNotaSaida(Me.BDados, CdPessoaUsuaria, CdTipoNF, NoNota, CdVeiculo, CdCliente, CdVendedor, NoKm, NmObservacao)
    Catch Exc As Exception
      Throw Exc
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' When the carrier is omitted, -1 is passed through to the DAL unchanged.
  ''' </summary>
  Public Sub AtualizaIcIntregarNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal IcFazerEntrega As Boolean, Optional ByVal CdTransportador As Integer = -1)
    Dim Dal As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL()
    Try
      Me.BDados.AbrirConexao()
      Dal._atualizaIcIntregarNotaSaida(Me.BDados, CdPessoaUsuaria, CdTipoNF, NoNota, IcFazerEntrega, CdTransportador)
    Catch Exc As Exception
      Throw Exc
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Works on the BancoDeDados supplied by the caller instead of Me.BDados, and closes that
  ''' connection in Finally. The caller's connection is therefore closed when this method returns.
  ''' </summary>
  Public Sub AtualizaAndamentoEntregaNotaSaida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal NoAndamentoEntrega As Enumerador.NoAndamentoEntrega)
    Dim Dal As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL()
    Try
      BDados.AbrirConexao()
      Dal._atualizaAndamentoEntregaNotaSaida(BDados, CdPessoaUsuaria, CdTipoNF, NoNota, NoAndamentoEntrega)
    Catch Exc As Exception
      Throw Exc
    Finally
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' The Return inside Try still runs Finally, so the connection is closed before the name reaches
  ''' the caller.
  ''' </summary>
  Public Function ObterNomeDoEntregador(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As String
    Dim Dal As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL()
    Try
      Me.BDados.AbrirConexao()
      Return Dal._obterNomeDoEntragadorNoPedido(Me.BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
    Catch Exc As Exception
      Throw Exc
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Function

  ''' <summary>
  ''' The "Consultar" permission is checked after the connection opens. A refusal throws
  ''' ErroGenericoException, and Finally still closes the connection. Each row becomes a NotaSaidaBO
  ''' bound to the same BDados, holding only type, number, date, total and item count.
  ''' </summary>
  Public Function ConsultarNfceSemEmissaoDeNfe(ByVal CdPessoaUsuaria As Integer,
                                               ByVal CdProduto As Integer,
                                               ByVal DtEmissaoInicial As Date,
                                               ByVal DtEmissaoFinal As Date,
                                               ByVal CdCliente As Integer,
                                               ByVal NoNota As Integer,
                                               ByVal IcVendaAcredito As Boolean,
                                               ByVal DsListNotaSaida As String) As List(Of NotaSaidaBO)
    Dim lNotaSaidas As New List(Of NotaSaidaBO)
    Dim lDataReader As DbDataReader = Nothing
    Dim Dal As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
    Try
      Me.BDados.AbrirConexao()
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      lDataReader = Dal._consultarNfceSemEmissaoDeNfe(Me.BDados, CdPessoaUsuaria, CdProduto, DtEmissaoInicial, DtEmissaoFinal, CdCliente, NoNota, IcVendaAcredito, DsListNotaSaida)
      Do While lDataReader.Read
        Dim lNota As New NotaSaidaBO(BDados)
        With lNota
          If Not lDataReader("Cd_TipoNF") Is DBNull.Value Then .CdTipoNF = CInt(lDataReader("Cd_TipoNF")) Else .CdTipoNF = 0
          If Not lDataReader("No_Nota") Is DBNull.Value Then .NoNota = CInt(lDataReader("No_Nota")) Else .NoNota = 0
          ' A NULL emission date becomes Date.MinValue, so callers can test for that value rather
          ' than for DBNull.
          If Not lDataReader("Dt_Emissao") Is DBNull.Value Then .dtEmissao = CDate(lDataReader("Dt_Emissao")) Else .dtEmissao = Date.MinValue
          If Not lDataReader("Vl_Total") Is DBNull.Value Then .VlTotal = CDec(lDataReader("Vl_Total")) Else .VlTotal = 0
          If Not lDataReader("Qt_Itens") Is DBNull.Value Then .QtItens = CInt(lDataReader("Qt_Itens")) Else .QtItens = 0
        End With
        lNotaSaidas.Add(lNota)
      Loop
    Catch Exc As Exception
      Throw Exc
    Finally
      Me.BDados.FecharConexao()
      If Not lDataReader Is Nothing Then lDataReader.Close()
    End Try
    Return lNotaSaidas
  End Function

  ''' <summary>
  ''' Applies the same permission check as the other queries. Each returned note holds only its type
  ''' and number, read from the notes linked to the given receivable.
  ''' </summary>
  Public Function ConsultarNotaDeContaAReceber(CdPessoaUsuaria As Integer, ByRef CdTipoNF As Integer, CdContaAReceber As Integer) As List(Of NotaSaidaBO)
    Dim lNotaSaidas As New List(Of NotaSaidaBO)
    Dim lDataReader As DbDataReader = Nothing
    Dim Dal As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
    Try
      Me.BDados.AbrirConexao()
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      lDataReader = Dal._consultarNotaDeContaAReceber(Me.BDados, CdPessoaUsuaria, CdTipoNF, CdContaAReceber)
      Do While lDataReader.Read
        Dim lNota As New NotaSaidaBO(BDados)
        With lNota
          If Not lDataReader("Cd_TipoNF") Is DBNull.Value Then .CdTipoNF = CInt(lDataReader("Cd_TipoNF")) Else .CdTipoNF = 0
          If Not lDataReader("No_Nota") Is DBNull.Value Then .NoNota = CInt(lDataReader("No_Nota")) Else .NoNota = 0
        End With
        lNotaSaidas.Add(lNota)
      Loop
    Catch Exc As Exception
      Throw Exc
    Finally
      Me.BDados.FecharConexao()
      If Not lDataReader Is Nothing Then lDataReader.Close()
    End Try
    Return lNotaSaidas
  End Function

  ''' <summary>
  ''' Applies the same permission check. Dates default to Date.MinValue and optional text fields
  ''' default to Nothing.
  ''' </summary>
  Public Function ConsultarNFCeAFaturar(CdPessoaUsuaria As Integer, DtEmissaoInicial As Date, DtEmissaoFinal As Date, DtFaturamento As Date, CdCliente As Integer, NoNota As Integer) As List(Of NotaSaidaBO)
    Dim lNotaSaidas As New List(Of NotaSaidaBO)
    Dim lDataReader As DbDataReader = Nothing
    Dim Dal As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
    Try
      Me.BDados.AbrirConexao()
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      lDataReader = Dal._consultarNfceAFaturar(Me.BDados, CdPessoaUsuaria, DtEmissaoInicial, DtEmissaoFinal, DtFaturamento, CdCliente, NoNota)
      Do While lDataReader.Read
        Dim lNota As New NotaSaidaBO(BDados)
        With lNota
          If Not lDataReader("Cd_TipoNF") Is DBNull.Value Then .CdTipoNF = CInt(lDataReader("Cd_TipoNF")) Else .CdTipoNF = 0
          If Not lDataReader("No_Nota") Is DBNull.Value Then .NoNota = CInt(lDataReader("No_Nota")) Else .NoNota = 0
          If Not lDataReader("Dt_Emissao") Is DBNull.Value Then .dtEmissao = CDate(lDataReader("Dt_Emissao")) Else .dtEmissao = Date.MinValue
          If Not lDataReader("Dt_Vencimento") Is DBNull.Value Then .DtVencimento = CDate(lDataReader("Dt_Vencimento")) Else .DtVencimento = Date.MinValue
          If Not lDataReader("Vl_Total") Is DBNull.Value Then .VlTotal = CDec(lDataReader("Vl_Total")) Else .VlTotal = 0
          ' The net total falls back to the gross total mapped on the previous line. For example,
          ' Vl_Total 150.00 with Vl_TotalLiquido NULL gives VlTotalLiquido 150.00, so this line
          ' must stay after the VlTotal mapping.
          If Not lDataReader("Vl_TotalLiquido") Is DBNull.Value Then .VlTotalLiquido = CDec(lDataReader("Vl_TotalLiquido")) Else .VlTotalLiquido = .VlTotal
          If Not lDataReader("Cd_Veiculo") Is DBNull.Value Then .CdVeiculo = CStr(lDataReader("Cd_Veiculo")) Else .CdVeiculo = Nothing
          If Not lDataReader("Nm_Observacao") Is DBNull.Value Then .NmObservacao = CStr(lDataReader("Nm_Observacao")) Else .NmObservacao = Nothing
          If Not lDataReader("No_Requisicao") Is DBNull.Value Then .NoRequisicao = CInt(lDataReader("No_Requisicao")) Else .NoRequisicao = 0
          If Not lDataReader("Nm_Motorista") Is DBNull.Value Then .NmMotorista = CStr(lDataReader("Nm_Motorista")) Else .NmMotorista = Nothing
          If Not lDataReader("Ds_Pedido") Is DBNull.Value Then .DsPedido = CStr(lDataReader("Ds_Pedido")) Else .DsPedido = Nothing
        End With
        lNotaSaidas.Add(lNota)
      Loop
    Catch Exc As Exception
      Throw Exc
    Finally
      Me.BDados.FecharConexao()
      If Not lDataReader Is Nothing Then lDataReader.Close()
    End Try
    Return lNotaSaidas
  End Function

  ''' <summary>
  ''' Each row becomes one ContaAReceberBO, carrying the person, total, billing and due dates and
  ''' collection portfolio for automatic billing.
  ''' </summary>
  Public Function ConsultarNFCeParaFaturamentoAutomatico(CdPessoaUsuaria As Integer, DtFaturamento As Date, CdGrupoCliente As Integer) As List(Of ContaAReceberBO)
    Dim lContaAReceber As New List(Of ContaAReceberBO)
    Dim lDataReader As DbDataReader = Nothing
    Dim Dal As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
    Try
      Me.BDados.AbrirConexao()
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      lDataReader = Dal._consultarNFCeParaFaturamentoAutomatico(Me.BDados, CdPessoaUsuaria, DtFaturamento, CdGrupoCliente)
      Do While lDataReader.Read
        Dim lConta As New ContaAReceberBO(BDados)
        With lConta
          If Not lDataReader("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(lDataReader("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
          If Not lDataReader("Cd_Pessoa") Is DBNull.Value Then .CdPessoa = CInt(lDataReader("Cd_Pessoa")) Else .CdPessoa = 0
          If Not lDataReader("Nm_Pessoa") Is DBNull.Value Then .NmPessoa = CStr(lDataReader("Nm_Pessoa")) Else .NmPessoa = Nothing
          ' The note count is stored as text in DsObservacao, and 0 is assigned when the count is
          ' NULL.
          If Not lDataReader("Qt_Notas") Is DBNull.Value Then .DsObservacao = CStr(lDataReader("Qt_Notas")) Else .DsObservacao = 0
          ' The reader's total, Vl_Total, becomes the debit value, and on the next line the
          ' billing date becomes the emission date.
          If Not lDataReader("Vl_Total") Is DBNull.Value Then .VlDebito = CDec(lDataReader("Vl_Total")) Else .VlDebito = 0
          If Not lDataReader("Dt_Faturamento") Is DBNull.Value Then .DtEmissao = CDate(lDataReader("Dt_Faturamento")) Else .DtEmissao = Date.MinValue
          If Not lDataReader("Dt_Vencimento") Is DBNull.Value Then .DtVencimento = CDate(lDataReader("Dt_Vencimento")) Else .DtVencimento = Date.MinValue
          If Not lDataReader("Cd_CarCob") Is DBNull.Value Then .CdCarCob = CInt(lDataReader("Cd_CarCob")) Else .CdCarCob = 0
          If Not lDataReader("Nm_CarCob") Is DBNull.Value Then .NmCarCob = CStr(lDataReader("Nm_CarCob")) Else .NmCarCob = Nothing
        End With
        lContaAReceber.Add(lConta)
      Loop
    Catch Exc As Exception
      Throw Exc
    Finally
      Me.BDados.FecharConexao()
      If Not lDataReader Is Nothing Then lDataReader.Close()
    End Try
    Return lContaAReceber
  End Function

End Class
