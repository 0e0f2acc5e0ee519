' Drives the three calls a point-of-sale terminal makes to the Beblue loyalty API: start a sale,
' have Beblue text the customer a code, then pay the fueling total as cashback with that code.
' Each method loads the single BEBLUE administrator row, the terminal's TransacaoPosSitef row and
' its TerminalTEF registration. It then sends JSON through EnviarJson and records the reply with
' ResgateFidelidadeAdministradoraBP.SalvarResgateBeBlue. The steps share state only through those
' stored rows: payment reads the sale id from the redemption named by
' TransacaoPosSitef.CdResgateFidelidadeAdministradora. On listed host machines every call goes to
' Beblue's stage API instead of the configured URL.
Imports System.Web.Mvc
Imports BriviLio.Valor
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.VO


Partial Public Class HomeController
    Inherits System.Web.Mvc.Controller

#Region "EasyPag"

    ''' <summary>
    ''' Opens a Beblue sale for the fueling pending on TERMINAL and returns Beblue's reply after
    ''' saving its saleId and nsu. It throws when a required record is missing and returns Nothing
    ''' when no URL is configured.
    ''' </summary>
    Private Function IniciarVendaComResgateBeblue(TERMINAL As String) As BeblueRetorno
        Dim Msg As New System.Text.StringBuilder

        ' The "BEBLUE" filter selects the administrator row. Exactly one must exist, because index
        ' 0 is read throughout and both zero rows and duplicates throw.
        Dim ProgramaFidelidadeAdministradoraBO = ProgramaFidelidadeAdministradoraBP.Consultar(0, 0, Contexto.CdPessoaUsuaria, 0, 0, "", "BEBLUE", 0)
        If ProgramaFidelidadeAdministradoraBO.Count = 0 Then
            Throw New Exception("Venda com resgate BeBlue nao foi possivel encontrar os dados na tabela 'ProgramaFidelidadeAdministradora'")
        ElseIf ProgramaFidelidadeAdministradoraBO.Count > 1 Then
            Throw New Exception("Venda com resgate  BeBlue existe mais de um registro na tabela 'ProgramaFidelidadeAdministradora' para o BEBLUE")
        Else
            ' An empty URL ends the method with Nothing instead of an exception, so callers must
            ' test for Nothing. The text put in Msg is not passed out.
            If ProgramaFidelidadeAdministradoraBO(0).DsUrl = "" Then
                Msg.Append("Entre em contato com o suporte, informe que Nao foi configurado URL em 'ProgramaFidelidadeAdministradora' para o beblue")
                Return Nothing
            End If
        End If

        ' The pending transaction for this user and terminal supplies CdAbastecimento for the sale
        ' reference and the owner code used for the terminal lookup and the save.
        Dim TransacaoPosSitef = LogSitefPosBP.ObterTransacaoPosSitef(Contexto.CdPessoaUsuaria, TERMINAL)
        If TransacaoPosSitef Is Nothing Then
            Throw New Exception("Venda com resgate BeBlue nao foi possivel encontrar os dados na tabela TransacaoPosSitef")
        End If

        Dim TerminalTEFBO = New List(Of TerminalTEFBO)
        ' Only the first matching terminal row is read, and its CdTerminalTEF becomes the Beblue
        ' terminal id.
        TerminalTEFBO = TerminalTEFBP.Consultar(TransacaoPosSitef.CdPessoaUsuaria, 0, TERMINAL, "", "", "")
        If TerminalTEFBO.Count = 0 Then
            Throw New Exception("Venda com resgate BeBlue nao foi possivel encontrar o cadastrado do terminal : " & TERMINAL & " na tabela TerminalTEF")
        End If

        Dim Forma_de_utilizacao = New Beblue

        ' The AndAlso guard keeps Substring(0, 8) from running on names of eight characters or
        ' fewer, so those names always take the configured branch. Longer names take the stage
        ' branch when they start with one of the two listed prefixes or equal one of the listed
        ' hosts.
        If My.Computer.Name.Length > 8 AndAlso
            (Not (My.Computer.Name.Substring(0, 8) <> "NBHOSTAA" AndAlso
            My.Computer.Name <> "WS-HOST-0001" AndAlso
            My.Computer.Name.Substring(0, 8) <> "NBHOSTBB" AndAlso
            My.Computer.Name <> "WS-HOST-0002" AndAlso
            My.Computer.Name <> "NBHOSTBB-0003" AndAlso
            My.Computer.Name <> "NBHOSTBB6") OrElse
            My.Computer.Name = "WS-HOST-0004") Then

            ' Stage hosts send a fixed store key instead of the one configured for the store.
            Forma_de_utilizacao.storeKey = "<STAGE_STORE_KEY>"

        Else
            ' Outside stage hosts the store key comes from the administrator row's DsChaveLoja.
            Forma_de_utilizacao.storeKey = ProgramaFidelidadeAdministradoraBO(0).DsChaveLoja

        End If

        ' Pads the terminal code to three digits, so code 5 gives "005".
        Forma_de_utilizacao.terminalId = Format(TerminalTEFBO(0).CdTerminalTEF, "000") 'StrZero => ponto de venda
        ' For terminal 5 and fueling 1234 this gives "NFCe005-NFCe0000001234", with the fueling
        ' padded to ten digits. Starting twice for the same fueling on the same terminal therefore
        ' produces the same reference.
        Forma_de_utilizacao.saleReference = "NFCe" & Format(TerminalTEFBO(0).CdTerminalTEF, "000") & "-" & "NFCe" & Format(TransacaoPosSitef.CdAbastecimento, "0000000000") 'Identificador de cobrança da venda, esse identificador só pode ser usado uma vez para gerar uma venda

        ' The metadata is the sale reference's ASCII bytes in Base64, so it carries nothing beyond
        ' saleReference.
        Forma_de_utilizacao.metadata = Convert.ToBase64String(System.Text.Encoding.ASCII.GetBytes(Forma_de_utilizacao.saleReference))

        ' The sale is sent as not completed. The payment step later posts against this sale's id.
        Forma_de_utilizacao.completed = False

        'Realizar pagamento
        If My.Computer.Name.Length > 8 AndAlso
            (Not (My.Computer.Name.Substring(0, 8) <> "NBHOSTAA" AndAlso
            My.Computer.Name <> "WS-HOST-0001" AndAlso
            My.Computer.Name.Substring(0, 8) <> "NBHOSTBB" AndAlso
            My.Computer.Name <> "WS-HOST-0002" AndAlso
            My.Computer.Name <> "NBHOSTBB-0003" AndAlso
            My.Computer.Name <> "NBHOSTBB6") OrElse
            My.Computer.Name = "WS-HOST-0004") Then

            ' Repeats the host check so stage hosts post to Beblue's stage API. This only changes
            ' DsUrl on the loaded object, after the store key has already been chosen.
            ProgramaFidelidadeAdministradoraBO(0).DsUrl = "https://pdv-api-stage.beblue.com.br"

        End If

        'Enviar JSON
        Dim EnviaJson = New BriviLio.Valor.Comum.EnviarJson
        'Log do envio
        SalvarArquivoDeAcumoloBeBlue(TERMINAL, Forma_de_utilizacao, Nothing, Nothing, Nothing, "IniciarVenda")

        ' Posts the sale to the URL plus "/sales" with the shared system key, passing Enviar an
        ' error folder under the common files path. The reply's saleId and nsu are read right
        ' after, with no check for Nothing.
        Dim RetornoBeblue = EnviaJson.Enviar(Of BeblueRetorno)(Forma_de_utilizacao, "POST", BriviLio.Valor.Comum.BeBlue.DsChaveSistemaNaBeblue, ProgramaFidelidadeAdministradoraBO(0).DsUrl + "/sales", Constante.CAMIMHO_ARQUIVOS_COMUNS & "\POS\BeBlueErro", Contexto.IdClienteBD, "BEBLUE", False)
        'Log do retorno
        SalvarArquivoDeAcumoloBeBlue(TERMINAL, Nothing, Nothing, Nothing, RetornoBeblue, "IniciarVenda")


        'guardar Informação no banco de dados e log
        Dim ResultadoSalvarBd = ResgateFidelidadeAdministradoraBP.SalvarResgateBeBlue(TransacaoPosSitef.CdPessoaUsuaria,
                                                                                      0,
                                                                                      0,
                                                                                      String.Empty,
                                                                                      0,
                                                                                      0,
                                                                                      RetornoBeblue.saleId,
                                                                                      RetornoBeblue.nsu,
                                                                                      String.Empty,
                                                                                      ProgramaFidelidadeAdministradoraBO(0).CdProgramaFidelidadeAdministradora,
                                                                                      0,
                                                                                      0,
                                                                                      1,
                                                                                      False)

        ' The save above passed 0 as the redemption code and stored saleId and nsu against the
        ' BEBLUE program. Its result is handed here to IncluirOuAlterarTransacaoPosSitef for this
        ' terminal, and the SMS and payment steps later read
        ' TransacaoPosSitef.CdResgateFidelidadeAdministradora.
        IncluirOuAlterarTransacaoPosSitef(Contexto.CdPessoaUsuaria, TERMINAL, 1, "", "", "", 0, 0, 0, _
                          0, "", 0, ResultadoSalvarBd)

        Return RetornoBeblue

    End Function

    ''' <summary>
    ''' Asks Beblue to send a confirmation code to the customer identified by CPFCliente and returns
    ''' the reply. It runs the same lookups as the sale start, plus a check that the fueling exists.
    ''' </summary>
    Private Function SolicitarEnvioDoTokenViaSMSBeblue(TERMINAL As String, CPFCliente As String) As BeblueRetorno
        Dim Msg As New System.Text.StringBuilder

        Dim ProgramaFidelidadeAdministradoraBO = ProgramaFidelidadeAdministradoraBP.Consultar(0, 0, Contexto.CdPessoaUsuaria, 0, 0, "", "BEBLUE", 0)
        If ProgramaFidelidadeAdministradoraBO.Count = 0 Then
            Throw New Exception("Resgate BeBlue nao foi possivel encontrar os dados na tabela 'ProgramaFidelidadeAdministradora'")
        ElseIf ProgramaFidelidadeAdministradoraBO.Count > 1 Then
            Throw New Exception("Resgate BeBlue existe mais de um registro na tabela 'ProgramaFidelidadeAdministradora' para o BEBLUE")
        Else
            If ProgramaFidelidadeAdministradoraBO(0).DsUrl = "" Then
                Msg.Append("Resgate BeBlue contato com o suporte, informe que Nao foi configurado URL em 'ProgramaFidelidadeAdministradora'")
                Return Nothing
            End If
        End If

        Dim TransacaoPosSitef = LogSitefPosBP.ObterTransacaoPosSitef(Contexto.CdPessoaUsuaria, TERMINAL)
        If TransacaoPosSitef Is Nothing Then
            Throw New Exception("Resgate BeBlue nao foi possivel encontrar os dados na tabela TransacaoPosSitef")
        End If

        ' The fueling must still exist, even though none of its values are sent in this step.
        Dim AbastecimentoBO = AbastecimentoBP.Obter(TransacaoPosSitef.CdAbastecimento, TransacaoPosSitef.CdPessoaUsuaria)

        If AbastecimentoBO Is Nothing Then
            Throw New Exception("Resgate BeBlue nao foi possivel encontrar de Codigo : " & TransacaoPosSitef.CdAbastecimento.ToString & " que esta na tabela TransacaoPosSitef")
        End If

        Dim TerminalTEFBO = New List(Of TerminalTEFBO)
        TerminalTEFBO = TerminalTEFBP.Consultar(TransacaoPosSitef.CdPessoaUsuaria, 0, TERMINAL, "", "", "")
        If TerminalTEFBO.Count = 0 Then
            Throw New Exception("Resgate BeBlue nao foi possivel encontrar o cadastrado do terminal : " & TERMINAL & " na tabela TerminalTEF")
        End If

        ' Only storeKey is set on this object, and it goes as the body of the GET below.
        Dim Forma_de_utilizacao = New Beblue

        If My.Computer.Name.Length > 8 AndAlso
            (Not (My.Computer.Name.Substring(0, 8) <> "NBHOSTAA" AndAlso
            My.Computer.Name <> "WS-HOST-0001" AndAlso
            My.Computer.Name.Substring(0, 8) <> "NBHOSTBB" AndAlso
            My.Computer.Name <> "WS-HOST-0002" AndAlso
            My.Computer.Name <> "NBHOSTBB-0003" AndAlso
            My.Computer.Name <> "NBHOSTBB6") OrElse
            My.Computer.Name = "WS-HOST-0004") Then

            Forma_de_utilizacao.storeKey = "<STAGE_STORE_KEY>"
        Else
            Forma_de_utilizacao.storeKey = ProgramaFidelidadeAdministradoraBO(0).DsChaveLoja

        End If

        ' Stage hosts are sent to the stage API, the same way as in the sale start.
        If My.Computer.Name.Length > 8 AndAlso
            (Not (My.Computer.Name.Substring(0, 8) <> "NBHOSTAA" AndAlso
            My.Computer.Name <> "WS-HOST-0001" AndAlso
            My.Computer.Name.Substring(0, 8) <> "NBHOSTBB" AndAlso
            My.Computer.Name <> "WS-HOST-0002" AndAlso
            My.Computer.Name <> "NBHOSTBB-0003" AndAlso
            My.Computer.Name <> "NBHOSTBB6") OrElse
            My.Computer.Name = "WS-HOST-0004") Then

            ProgramaFidelidadeAdministradoraBO(0).DsUrl = "https://pdv-api-stage.beblue.com.br"

        End If

        'Enviar JSON
        Dim EnviaJson = New BriviLio.Valor.Comum.EnviarJson
        'Log do envio
        SalvarArquivoDeAcumoloBeBlue(TERMINAL, Forma_de_utilizacao, Nothing, Nothing, Nothing, "EnvioDoTokenViaSMS")

        ' The CPF passes through ValidarCampo.RetirarMarcadores and becomes the last path segment.
        ' Unlike the other two steps, the reply is not written to the log file.
        Dim RetornoBeblue = EnviaJson.Enviar(Of BeblueRetorno)(Forma_de_utilizacao, "GET", BriviLio.Valor.Comum.BeBlue.DsChaveSistemaNaBeblue, ProgramaFidelidadeAdministradoraBO(0).DsUrl + "/sales/payments/sendSmsCode/" + ValidarCampo.RetirarMarcadores(CPFCliente), Constante.CAMIMHO_ARQUIVOS_COMUNS & "\POS\BeBlueErro", Contexto.IdClienteBD, "BEBLUE", False)

        ' Saves the CPF as received, with empty sale id and nsu, under the terminal's current
        ' CdResgateFidelidadeAdministradora, where the sale start passed 0.
        Dim ResultadoSalvarBd = ResgateFidelidadeAdministradoraBP.SalvarResgateBeBlue(TransacaoPosSitef.CdPessoaUsuaria,
                                                                                      0,
                                                                                      0,
                                                                                      CPFCliente,
                                                                                      0,
                                                                                      0,
                                                                                      String.Empty,
                                                                                      String.Empty,
                                                                                      String.Empty,
                                                                                      ProgramaFidelidadeAdministradoraBO(0).CdProgramaFidelidadeAdministradora,
                                                                                      TransacaoPosSitef.CdResgateFidelidadeAdministradora,
                                                                                      0,
                                                                                      1,
                                                                                      False)

        ' The reply is returned without any of its fields being checked.
        Return RetornoBeblue

    End Function

    ''' <summary>
    ''' Pays the fueling total as cashback on the Beblue sale, using the code the customer received.
    ''' It throws when a lookup fails or the code is not numeric, and returns Nothing when no URL is
    ''' configured.
    ''' </summary>
    Private Function realizarpagamentocomcashBackBeblue(TERMINAL As String, CPFCliente As String, CodeBeBlue As String) As BeblueRetorno
        Dim Msg As New System.Text.StringBuilder

        ' The same single-row rule applies to the BEBLUE administrator row as in the other two
        ' steps.
        Dim ProgramaFidelidadeAdministradoraBO = ProgramaFidelidadeAdministradoraBP.Consultar(0, 0, Contexto.CdPessoaUsuaria, 0, 0, "", "BEBLUE", 0)
        If ProgramaFidelidadeAdministradoraBO.Count = 0 Then
            Throw New Exception("No pagamento com CashBack BeBlue nao foi possivel encontrar os dados na tabela 'ProgramaFidelidadeAdministradora'")
        ElseIf ProgramaFidelidadeAdministradoraBO.Count > 1 Then
            Throw New Exception("No pagamento com CashBack BeBlue existe mais de um registro na tabela 'ProgramaFidelidadeAdministradora' para o BEBLUE")
        Else
            If ProgramaFidelidadeAdministradoraBO(0).DsUrl = "" Then
                Msg.Append("Entre em contato com o suporte, informe que Nao foi configurado URL em 'ProgramaFidelidadeAdministradora' para o Beblue")
                Return Nothing
            End If
        End If


        Dim TransacaoPosSitef = LogSitefPosBP.ObterTransacaoPosSitef(Contexto.CdPessoaUsuaria, TERMINAL)
        If TransacaoPosSitef Is Nothing Then
            Throw New Exception("No pagamento com CashBack BeBlue nao foi possivel encontrar os dados na tabela TransacaoPosSitef")
        End If

        ' The fueling supplies both the payment reference and the amount charged.
        Dim AbastecimentoBO = AbastecimentoBP.Obter(TransacaoPosSitef.CdAbastecimento, TransacaoPosSitef.CdPessoaUsuaria)

        If AbastecimentoBO Is Nothing Then
            Throw New Exception("No pagamento com CashBack BeBlue nao foi possivel encontrar de Codigo : " & TransacaoPosSitef.CdAbastecimento.ToString & " que esta na tabela TransacaoPosSitef")
        End If

        Dim TerminalTEFBO = New List(Of TerminalTEFBO)
        TerminalTEFBO = TerminalTEFBP.Consultar(TransacaoPosSitef.CdPessoaUsuaria, 0, TERMINAL, "", "", "")
        If TerminalTEFBO.Count = 0 Then
            Throw New Exception("No pagamento com CashBack BeBlue nao foi possivel encontrar o cadastrado do terminal : " & TERMINAL & " na tabela TerminalTEF")
        End If

        'Realizar pagamento
        Dim ForPagamento As New Payment
        ' The fueling code becomes the reference unpadded: fueling 1234 gives "1234", not the
        ' ten-digit form used in the sale reference.
        ForPagamento.paymentReference = CStr(AbastecimentoBO.CdAbastecimento)
        ' The text "null" is sent, not an absent value.
        ForPagamento.metadata = "null"
        ForPagamento.type = "cashback"
        ' Rounds the total to two decimals through a formatted string, so 45.678 becomes "45.68"
        ' and then 45.68. FormatNumber and CDec both use the current culture, which lets the
        ' string parse back.
        ForPagamento.amount = CDec(FormatNumber(AbastecimentoBO.VlTotal, 2))
        Dim credentials = New credentials
        credentials.user = CPFCliente
        ' CInt throws on a non-numeric code, so a bad entry fails before any request is sent.
        ' Leading zeros are lost, so "0123" is sent as 123.
        credentials.code = CInt(CodeBeBlue)
        ForPagamento.credentials = credentials

        ' For stage hosts only the URL changes here, because the payment object has no store key.
        If My.Computer.Name.Length > 8 AndAlso
            (Not (My.Computer.Name.Substring(0, 8) <> "NBHOSTAA" AndAlso
            My.Computer.Name <> "WS-HOST-0001" AndAlso
            My.Computer.Name.Substring(0, 8) <> "NBHOSTBB" AndAlso
            My.Computer.Name <> "WS-HOST-0002" AndAlso
            My.Computer.Name <> "NBHOSTBB-0003" AndAlso
            My.Computer.Name <> "NBHOSTBB6") OrElse
            My.Computer.Name = "WS-HOST-0004") Then

            ProgramaFidelidadeAdministradoraBO(0).DsUrl = "https://pdv-api-stage.beblue.com.br"

        End If

        'Enviar JSON
        Dim EnviaJson = New BriviLio.Valor.Comum.EnviarJson
        'Log do envio
        SalvarArquivoDeAcumoloBeBlue(TERMINAL, Nothing, ForPagamento, Nothing, Nothing, "RealizarPagamento")

        ' The redemption row named by the terminal's transaction must exist, because its
        ' DsIdentificacaoVenda supplies the sale id in the payment path. Without it the method
        ' throws after logging the request but before contacting Beblue.
        Dim ResgateFidelidadeAdministradoraBO = ResgateFidelidadeAdministradoraBP.Obter(TransacaoPosSitef.CdPessoaUsuaria, TransacaoPosSitef.CdResgateFidelidadeAdministradora)
        If ResgateFidelidadeAdministradoraBO Is Nothing Then
            Throw New Exception("Ao fazer a consultar na tabela ResgateFidelidadeAdministradora não foi possivel encontrar registro")
        Else

            ' Posts to the URL plus "/sales/{DsIdentificacaoVenda}/payments", so sale id abc gives
            ' "/sales/abc/payments". The save that follows records the processed CPF, the exact
            ' amount sent, and the reply's saleId and nsu under the same redemption code.
            Dim RetornoBeblue = EnviaJson.Enviar(Of BeblueRetorno)(ForPagamento, "POST", BriviLio.Valor.Comum.BeBlue.DsChaveSistemaNaBeblue, ProgramaFidelidadeAdministradoraBO(0).DsUrl + "/sales/" + ResgateFidelidadeAdministradoraBO.DsIdentificacaoVenda + "/payments", Constante.CAMIMHO_ARQUIVOS_COMUNS & "\POS\BeBlueErro", Contexto.IdClienteBD, "BEBLUE", False)
            'Log do retorno
            SalvarArquivoDeAcumoloBeBlue(TERMINAL, Nothing, Nothing, Nothing, RetornoBeblue, "RealizarPagamento")

            'guardar Informação no banco de dados e log
            Dim ResultadoSalvarBd = ResgateFidelidadeAdministradoraBP.SalvarResgateBeBlue(TransacaoPosSitef.CdPessoaUsuaria,
                                                                              0,
                                                                              0,
                                                                              ValidarCampo.RetirarMarcadores(CPFCliente),
                                                                              0,
                                                                              ForPagamento.amount,
                                                                              RetornoBeblue.saleId,
                                                                              RetornoBeblue.nsu,
                                                                              String.Empty,
                                                                              ProgramaFidelidadeAdministradoraBO(0).CdProgramaFidelidadeAdministradora,
                                                                              TransacaoPosSitef.CdResgateFidelidadeAdministradora,
                                                                              0,
                                                                              1,
                                                                              False)

            ' Returns the reply only after it has been logged and saved.
            Return RetornoBeblue
        End If

    End Function


#End Region

End Class
