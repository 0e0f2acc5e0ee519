' Drives a point-of-sale terminal's exchanges with the BeBlue loyalty API for one store. It can
' open a sale, ask for an SMS code, pay with cashback by code or password, close the cashback
' sale, post an accumulation sale, cancel sales or single payments, and replay accumulation
' responses left on disk. Most public methods load the single BEBLUE row of
' ProgramaFidelidadeAdministradora for Contexto.CdPessoaUsuaria, pick a store key and base address
' from the machine name, build a request object and send it through EnviarJson. The sale id that
' IniciarVendaComResgateBeblue saves on a ResgateFidelidadeAdministradora row is read back by the
' cashback payment methods and FinalizarVendaBeblueCashBack for the same note. Around each request
' a private logger writes the request and the response as JSON text files under
' CAMIMHO_ARQUIVOS_COMUNS\PDV, named after a row id. The BP objects come from private factory
' methods that share this instance's database handle and user.
Imports BriviLio.Valor.Comum
Imports Newtonsoft.Json

''' <summary>
''' The methods read no instance state other than the database handle and user given at
''' construction, so one instance can serve several notes; every method re-reads its configuration
''' and rows from the database.
''' </summary>
Public Class ArquivoBeBlue
    ''' <summary>
    ''' Database handle passed to every BP the factory methods create; it stays Nothing when the
    ''' module given to the public constructor is not one of the cases listed there.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed along with the handle to each BP; it is Nothing when the Friend constructor is
    ''' used.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
    Private _idConexaoCarregada As Integer

#Region "Inicializacao"

    ''' <summary>
    ''' Always throws, so an instance can only come from a constructor that supplies a database
    ''' context.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ArquivoBeBlue sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Each listed module gets a BancoDeDados for that same module with an empty second argument; a
    ''' module outside the list leaves _BDados as Nothing. The ByRef parameters are only read, never
    ''' assigned.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)

        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Financeiro
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")
            Case Enumerador.ModuloSistema.MedicaoOrcamento
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.MedicaoOrcamento, "")
            Case Enumerador.ModuloSistema.Ponto
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Ponto, "")
            Case Enumerador.ModuloSistema.Contabil
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Contabil, "")
            Case Enumerador.ModuloSistema.BDSistemaMaster
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.BDSistemaMaster, "")
            Case Enumerador.ModuloSistema.PDV
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.PDV, "")
            Case Enumerador.ModuloSistema.ModuloPesagemRod
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ModuloPesagemRod, "")
            Case Enumerador.ModuloSistema.TEF
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.TEF, "")
            Case Enumerador.ModuloSistema.EventoSistema
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.EventoSistema, "")
            Case Enumerador.ModuloSistema.OFX
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.OFX, "")
        End Select

        Me._usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Reuses a caller's database handle; no user is stored, so the BPs built afterwards receive
    ''' Nothing as their user.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region

#Region "Propriedades"

    ''' <summary>
    ''' The factory methods read this property, so every BP works on the handle chosen at
    ''' construction.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

#End Region

#Region "Metodos BPs"

    ''' <summary>
    ''' Each factory call builds a fresh BP over the shared handle and user and nothing is cached,
    ''' so repeated calls within one method give separate objects working on the same database
    ''' context.
    ''' </summary>
    Private Function _ProgramaFidelidadeAdministradoraBP() As ProgramaFidelidadeAdministradoraBP
        Return New ProgramaFidelidadeAdministradoraBP(Me.BDados, Me.usuarioVO)
    End Function

    Private Function _AcumuloFidelidadeAdministradoraBP() As AcumuloFidelidadeAdministradoraBP
        Return New AcumuloFidelidadeAdministradoraBP(Me.BDados, Me.usuarioVO)
    End Function

    Private Function _ResgateFidelidadeAdministradoraBP() As ResgateFidelidadeAdministradoraBP
        Return New ResgateFidelidadeAdministradoraBP(Me.BDados, Me.usuarioVO)
    End Function

    Private Function _RecebimentoBP() As RecebimentoBP
        Return New RecebimentoBP(Me.BDados, Me.usuarioVO)
    End Function

    Private Function _TipoRecebimentoBP() As TipoRecebimentoBP
        Return New TipoRecebimentoBP(Me.BDados, Me.usuarioVO)
    End Function

    Private Function _ItemNotaSaidaBP() As ItemNotaSaidaBP
        Return New ItemNotaSaidaBP(Me.BDados, Me.usuarioVO)
    End Function

    Private Function _PessoaBP() As PessoaBP
        Return New PessoaBP(Me.BDados, Me.usuarioVO)
    End Function

    Private Function _ParametroProgramaFidelidadeAdministradoraBP() As ParametroProgramaFidelidadeAdministradoraBP
        Return New ParametroProgramaFidelidadeAdministradoraBP(Me.BDados, Me.usuarioVO)
    End Function

    Private Function _NotaSaidaBP() As NotaSaidaBP
        Return New NotaSaidaBP(Me.BDados, Me.usuarioVO)
    End Function

#End Region

    ''' <summary>
    ''' Opens the BeBlue sale for a note before a cashback payment, or reuses one already opened. It
    ''' returns the API response or an object rebuilt from the saved row. It returns Nothing when no
    ''' URL is configured and throws when the BEBLUE configuration row is absent or duplicated.
    ''' DsSaleId is set only when a new sale is posted.
    ''' </summary>
    Public Function IniciarVendaComResgateBeblue(ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal DsCPFCliente As String,
                                ByVal VlTotal As Decimal, ByVal DtEmissao As Date, ByRef DsSaleId As String) As BeblueRetorno
        Dim Erros As New Text.StringBuilder

        ' The query is filtered to the current store and the literal "BEBLUE"; exactly one row is
        ' required, both for its URL and store key here and for its id in the rows saved below.
        Dim oProgramaFidelidadeAdministradoraBO As List(Of ProgramaFidelidadeAdministradoraBO) = Me._ProgramaFidelidadeAdministradoraBP().Consultar(0, 0, Contexto.CdPessoaUsuaria, 0, 0, "", "BEBLUE", 0)
        If oProgramaFidelidadeAdministradoraBO.Count = 0 Then
            Throw New Exception("Venda com resgate BeBlue nao foi possivel encontrar os dados na tabela 'ProgramaFidelidadeAdministradora'")
        ElseIf oProgramaFidelidadeAdministradoraBO.Count > 1 Then
            Throw New Exception("Venda com resgate  BeBlue existe mais de um registro na tabela 'ProgramaFidelidadeAdministradora' para o BEBLUE")
        End If

        ' An empty URL ends the call with a message box and Nothing rather than an exception, so
        ' callers must test the result for Nothing.
        If oProgramaFidelidadeAdministradoraBO(0).DsUrl = "" Then
            MsgBox("Entre em contato com o suporte, informe que Nao foi configurado URL em 'ProgramaFidelidadeAdministradora' para o beblue")
            Return Nothing
        End If

        Dim oBeBlue As New Beblue
        ' True when the machine name equals any of the five names tested with <>, or the name
        ' after OrElse. Those machines send a fixed literal store key; every other machine sends
        ' DsChaveLoja from the configuration row.
        If Not (My.Computer.Name <> "NBDEVLABPC01" AndAlso My.Computer.Name <> "DESKTOP-DEV0001" AndAlso My.Computer.Name <> "NBDEVPC3" AndAlso
            My.Computer.Name <> "DESKTOP-DEV0002" AndAlso My.Computer.Name <> "QA-HOMOLOG") OrElse My.Computer.Name = "NBDEVPC4" Then
            oBeBlue.storeKey = "STORE_KEY_PLACEHOLDER"
        Else
            oBeBlue.storeKey = oProgramaFidelidadeAdministradoraBO(0).DsChaveLoja
        End If
        ' Terminal and series are always "001". With NoNota 123 the reference is
        ' "001-NFCe0000000123", and metadata carries the Base64 of that reference's ASCII bytes.
        oBeBlue.terminalId = Format(1, "000")
        oBeBlue.saleReference = Format(1, "000") & "-NFCe" & Format(NoNota, "0000000000")
        oBeBlue.metadata = Convert.ToBase64String(System.Text.Encoding.ASCII.GetBytes(oBeBlue.saleReference))
        ' False opens the sale without closing it; FinalizarVendaBeblueCashBack later sends the
        ' closing PUT to the sale id saved from this response.
        oBeBlue.completed = False

        ' Only names longer than eight characters can match. The test is true when the first eight
        ' characters equal one of the two prefixes, the full name equals one of the listed names,
        ' or it equals the name after OrElse. A matching machine gets the fixed staging address
        ' instead of the configured one. Only the in-memory row changes, and because this runs
        ' after the empty-URL check, an empty configured URL still stops the call.
        If My.Computer.Name.Length > 8 AndAlso (Not (My.Computer.Name.Substring(0, 8) <> "NBDEVPC3" AndAlso My.Computer.Name <> "DESKTOP-DEV0001" AndAlso My.Computer.Name.Substring(0, 8) <> "NBDEVLAB" AndAlso My.Computer.Name <> "DESKTOP-DEV0003" AndAlso My.Computer.Name <> "NBDEVLAB6" AndAlso My.Computer.Name <> "DESKTOP-DEV0004" AndAlso My.Computer.Name <> "NBDEVPC4") OrElse My.Computer.Name = "QA-HOMOLOG") Then
            oProgramaFidelidadeAdministradoraBO(0).DsUrl = "https://pdv-api-stage.beblue.com.br"
        End If

        ' An existing row for this note with a sale id makes the method reuse that sale id instead
        ' of posting a new sale, so a second call for the same note starts no second sale.
        Dim Reu As List(Of ResgateFidelidadeAdministradoraBO) = Me._ResgateFidelidadeAdministradoraBP().Consultar(0, Contexto.CdPessoaUsuaria, 0, 0, "", CdTipoNF, NoNota, 0, 0, "", "", #12:00:00 AM#, #12:00:00 AM#)

        Dim oBeblueRetorno As BeblueRetorno = Nothing
        ' A new sale is posted when the note has no row or the first row has an empty sale id;
        ' only the first row returned is checked.
        If Reu Is Nothing OrElse Reu.Count = 0 OrElse Reu(0).DsIdentificacaoVenda = String.Empty Then
            Dim DsNomeDoTerminal As String = Me.ObterNomeDoPDV()
            Dim oEnviarJson As New EnviarJson
            ' Takes the id SalvarResgateBeBlue returns for the new row; that id names both log
            ' files for this sale.
            Dim CdResgateFidelidadeAdministradora As Integer = 0

            ' The row is saved at step 1 with an empty sale id before the request, so a failed
            ' call still leaves a row for the note. On a later call a row with an empty sale id
            ' comes back to this branch and the sale is posted again.
            CdResgateFidelidadeAdministradora = Me._ResgateFidelidadeAdministradoraBP().SalvarResgateBeBlue(Contexto.CdPessoaUsuaria, CdTipoNF, NoNota, DsCPFCliente, VlTotal, 0, "", "", "", oProgramaFidelidadeAdministradoraBO(0).CdProgramaFidelidadeAdministradora, 0, 0, 1, False)

            ' The request is logged before sending and the response after, both under the row id
            ' just saved; SalvarArquivoDeInicioVendaBeBlue chooses the folder from which argument
            ' is filled.
            Me.SalvarArquivoDeInicioVendaBeBlue(DsNomeDoTerminal, oBeBlue, Nothing, Nothing, Nothing, CdResgateFidelidadeAdministradora)
            ' POSTs the sale header to DsUrl plus "/sales"; an exception from Enviar leaves the
            ' row saved at step 1 with its empty sale id.
            oBeblueRetorno = oEnviarJson.Enviar(Of BeblueRetorno)(oBeBlue, "POST", Comum.BeBlue.DsChaveSistemaNaBeblue, oProgramaFidelidadeAdministradoraBO(0).DsUrl & "/sales", Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueErroInicioVenda", Contexto.IdClienteBD, "BEBLUE", False)
            ' The caller learns the new sale id through this ByRef parameter.
            DsSaleId = oBeblueRetorno.saleId
            Me.SalvarArquivoDeInicioVendaBeBlue(DsNomeDoTerminal, Nothing, Nothing, Nothing, oBeblueRetorno, CdResgateFidelidadeAdministradora)

            ' Saves the sale id and nsu from the response for the note; the payment methods later
            ' read DsIdentificacaoVenda back to build their URLs.
            Me._ResgateFidelidadeAdministradoraBP().SalvarResgateBeBlue(Contexto.CdPessoaUsuaria, CdTipoNF, NoNota, DsCPFCliente, VlTotal, 0, oBeblueRetorno.saleId, oBeblueRetorno.nsu, String.Empty, oProgramaFidelidadeAdministradoraBO(0).CdProgramaFidelidadeAdministradora, 0, 0, 1, False)

        Else
            ' A stored sale id is reused. The returned object carries that id and nsu with status
            ' PENDING, no request is sent, and DsSaleId keeps the caller's value.
            If Reu(0).DsIdentificacaoVenda <> String.Empty Then
                If Reu IsNot Nothing Then
                    oBeblueRetorno = New BeblueRetorno
                    With oBeblueRetorno
                        .saleId = Reu(0).DsIdentificacaoVenda
                        .nsu = Reu(0).DsNSU
                        .status = "PENDING"
                    End With
                Else
                    Throw New Exception("Erro ao consultar a tabela ResgateFidelidadeAdministradora com o SaleId : " & DsSaleId & " ,para a Nota : " & NoNota.ToString)
                End If
            End If

        End If

        Return oBeblueRetorno
    End Function

    ''' <summary>
    ''' Asks the API to send the customer the SMS code that
    ''' realizarpagamentocomcashBackBeblueComCodeBeBlue later sends as credentials. Only the store
    ''' key is set on the body; the CPF travels in the URL path after
    ''' ValidarCampo.RetirarMarcadores.
    ''' </summary>
    Public Function SolicitarEnvioDoTokenViaSMSBeblue(ByVal CPFCliente As String) As BeblueRetorno
        Dim Erros As New Text.StringBuilder

        Dim oProgramaFidelidadeAdministradoraBO As List(Of ProgramaFidelidadeAdministradoraBO) = Me._ProgramaFidelidadeAdministradoraBP().Consultar(0, 0, Contexto.CdPessoaUsuaria, 0, 0, "", "BEBLUE", 0)
        If oProgramaFidelidadeAdministradoraBO.Count = 0 Then
            Throw New Exception("Resgate BeBlue nao foi possivel encontrar os dados na tabela 'ProgramaFidelidadeAdministradora'")
        ElseIf oProgramaFidelidadeAdministradoraBO.Count > 1 Then
            Throw New Exception("Resgate BeBlue existe mais de um registro na tabela 'ProgramaFidelidadeAdministradora' para o BEBLUE")
        End If

        If oProgramaFidelidadeAdministradoraBO(0).DsUrl = "" Then
            MsgBox("Resgate BeBlue contato com o suporte, informe que Nao foi configurado URL em 'ProgramaFidelidadeAdministradora'")
            Return Nothing
        End If

        ' Same store-key rule as in IniciarVendaComResgateBeblue.
        Dim oBeBlue As New Beblue
        If Not (My.Computer.Name <> "NBDEVLABPC01" AndAlso My.Computer.Name <> "DESKTOP-DEV0001" AndAlso My.Computer.Name <> "NBDEVPC3" AndAlso
            My.Computer.Name <> "DESKTOP-DEV0002" AndAlso My.Computer.Name <> "QA-HOMOLOG") OrElse My.Computer.Name = "NBDEVPC4" Then
            oBeBlue.storeKey = "STORE_KEY_PLACEHOLDER"
        Else
            oBeBlue.storeKey = oProgramaFidelidadeAdministradoraBO(0).DsChaveLoja
        End If

        ' Same staging test as in the other methods, with one more exact machine name in the list.
        If My.Computer.Name.Length > 8 AndAlso (Not (My.Computer.Name.Substring(0, 8) <> "NBDEVPC3" AndAlso My.Computer.Name <> "DESKTOP-DEV0001" AndAlso My.Computer.Name.Substring(0, 8) <> "NBDEVLAB" AndAlso My.Computer.Name <> "DESKTOP-DEV0003" AndAlso My.Computer.Name <> "NBDEVLAB-PC02" AndAlso My.Computer.Name <> "NBDEVLAB6" AndAlso My.Computer.Name <> "DESKTOP-DEV0004" AndAlso My.Computer.Name <> "NBDEVPC4") OrElse My.Computer.Name = "QA-HOMOLOG") Then
            oProgramaFidelidadeAdministradoraBO(0).DsUrl = "https://pdv-api-stage.beblue.com.br"
        End If

        Dim DsNomeDoTerminal As String = Me.ObterNomeDoPDV()
        Dim oEnviarJson As New EnviarJson

        ' The stripped CPF names both the request log file and the error path, so the files for
        ' one customer share that text.
        Dim DsCPFCliente As String = ValidarCampo.RetirarMarcadores(CPFCliente)

        ' Only the request is logged here; the response is returned without being written to a
        ' file.
        Me.SalvarArquivoDeSolicitacaoBeBlueSMS(DsNomeDoTerminal, oBeBlue, Nothing, Nothing, Nothing, DsCPFCliente)
        ' GET with the stripped CPF as the last path segment, under /sales/payments/sendSmsCode/.
        Dim oBeblueRetorno As BeblueRetorno = oEnviarJson.Enviar(Of BeblueRetorno)(oBeBlue, "GET", Comum.BeBlue.DsChaveSistemaNaBeblue, oProgramaFidelidadeAdministradoraBO(0).DsUrl & "/sales/payments/sendSmsCode/" & ValidarCampo.RetirarMarcadores(CPFCliente), Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueErroSMS" & DsCPFCliente, Contexto.IdClienteBD, "BEBLUE", False)
        Return oBeblueRetorno


    End Function

    ''' <summary>
    ''' Pays part of an opened sale with cashback confirmed by the SMS code. It requires a
    ''' ResgateFidelidadeAdministradora row for the note and saves a new row for this payment. The
    ''' new row's id comes back through the ByRef CdResgateFidelidadeAdministradora, and the
    ''' response ids are then saved on that row.
    ''' </summary>
    Public Function realizarpagamentocomcashBackBeblueComCodeBeBlue(ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal VlResgateFidelidadeAdministradora As Decimal, ByRef CdResgateFidelidadeAdministradora As Integer,
                                                                    ByVal CPFCliente As String, ByVal CodeBeBlue As String) As BeblueRetorno
        Dim Erros As New Text.StringBuilder

        ' Same single-row configuration rule as the other methods; an empty URL returns Nothing
        ' before any row is saved.
        Dim oProgramaFidelidadeAdministradoraBO As List(Of ProgramaFidelidadeAdministradoraBO) = Me._ProgramaFidelidadeAdministradoraBP().Consultar(0, 0, Contexto.CdPessoaUsuaria, 0, 0, "", "BEBLUE", 0)
        If oProgramaFidelidadeAdministradoraBO.Count = 0 Then
            Throw New Exception("No pagamento com CashBack BeBlue nao foi possivel encontrar os dados na tabela 'ProgramaFidelidadeAdministradora'")
        ElseIf oProgramaFidelidadeAdministradoraBO.Count > 1 Then
            Throw New Exception("No pagamento com CashBack BeBlue existe mais de um registro na tabela 'ProgramaFidelidadeAdministradora' para o BEBLUE")
        End If

        If oProgramaFidelidadeAdministradoraBO(0).DsUrl = "" Then
            MsgBox("Entre em contato com o suporte, informe que Nao foi configurado URL em 'ProgramaFidelidadeAdministradora' para o Beblue")
            Return Nothing
        End If

        ' Only existence is checked; the URL uses whatever sale id the first returned row holds.
        Dim ReuLO As List(Of ResgateFidelidadeAdministradoraBO) = Me._ResgateFidelidadeAdministradoraBP().Consultar(0, Contexto.CdPessoaUsuaria, 0, 0, "", CdTipoNF, NoNota, 0, 0, "", "", #12:00:00 AM#, #12:00:00 AM#)
        If ReuLO Is Nothing OrElse ReuLO.Count = 0 Then
            Throw New Exception("Ao fazer a consultar na tabela ResgateFidelidadeAdministradora não foi possivel encontrar registro")
        End If

        ' The incoming CdResgateFidelidadeAdministradora is passed in and replaced by the value
        ' SalvarResgateBeBlue returns; that id becomes the paymentReference below and names this
        ' payment's log files.
        CdResgateFidelidadeAdministradora = Me._ResgateFidelidadeAdministradoraBP().SalvarResgateBeBlue(Contexto.CdPessoaUsuaria, CdTipoNF, NoNota, Comum.ValidarCampo.RetirarMarcadores(CPFCliente), 0, VlResgateFidelidadeAdministradora, String.Empty, String.Empty, String.Empty, oProgramaFidelidadeAdministradoraBO(0).CdProgramaFidelidadeAdministradora, CdResgateFidelidadeAdministradora, 0, 1, True)
        Dim oBeBlue As New Beblue
        If Not (My.Computer.Name <> "NBDEVLABPC01" AndAlso My.Computer.Name <> "DESKTOP-DEV0001" AndAlso My.Computer.Name <> "NBDEVPC3" AndAlso
            My.Computer.Name <> "DESKTOP-DEV0002" AndAlso My.Computer.Name <> "QA-HOMOLOG") OrElse My.Computer.Name = "NBDEVPC4" Then
            oBeBlue.storeKey = "STORE_KEY_PLACEHOLDER"
        Else
            oBeBlue.storeKey = oProgramaFidelidadeAdministradoraBO(0).DsChaveLoja
        End If
        oBeBlue.terminalId = Format(1, "000")
        oBeBlue.saleReference = "NFCe" & Format(1, "000") & "-NFCe" & Format(NoNota, "0000000000")
        oBeBlue.metadata = "null"
        oBeBlue.completed = True
        ' Payment body: the reference is the saved row id and the type is cashback. The
        ' credentials carry the raw CPFCliente, unlike the stripped CPF saved on the row, plus the
        ' SMS code.
        Dim oPayment1 As New Payment1
        oPayment1.paymentReference = CdResgateFidelidadeAdministradora
        oPayment1.metadata = "null"
        oPayment1.type = "cashback"
        ' FormatNumber follows the current regional settings: 12.5 becomes "12.50" under a
        ' dot-decimal culture and "12,50" under a comma-decimal one, and larger amounts may gain
        ' group separators.
        oPayment1.amount = FormatNumber(VlResgateFidelidadeAdministradora, 2)
        oPayment1.credentials = New credentials()
        oPayment1.credentials.user = CPFCliente
        oPayment1.credentials.code = CodeBeBlue

        If My.Computer.Name.Length > 8 AndAlso (Not (My.Computer.Name.Substring(0, 8) <> "NBDEVPC3" AndAlso My.Computer.Name <> "DESKTOP-DEV0001" AndAlso My.Computer.Name.Substring(0, 8) <> "NBDEVLAB" AndAlso My.Computer.Name <> "DESKTOP-DEV0003" AndAlso My.Computer.Name <> "NBDEVLAB6" AndAlso My.Computer.Name <> "DESKTOP-DEV0004" AndAlso My.Computer.Name <> "NBDEVPC4") OrElse My.Computer.Name = "QA-HOMOLOG") Then
            oProgramaFidelidadeAdministradoraBO(0).DsUrl = "https://pdv-api-stage.beblue.com.br"
        End If

        Dim DsNomeDoTerminal As String = Me.ObterNomeDoPDV()
        Dim oEnviarJson As New EnviarJson
        ' The request is logged before the POST; SalvarArquivoDeInicioPagamentoBeBlue blanks only
        ' the password while serializing, so the SMS code is written as it is.
        Me.SalvarArquivoDeInicioPagamentoBeBlue(DsNomeDoTerminal, Nothing, oPayment1, Nothing, Nothing, CdResgateFidelidadeAdministradora)
        ' POST to /sales/<sale id>/payments/smsCode.
        Dim oBeblueRetorno As BeblueRetorno = oEnviarJson.Enviar(Of BeblueRetorno)(oPayment1, "POST", Comum.BeBlue.DsChaveSistemaNaBeblue, oProgramaFidelidadeAdministradoraBO(0).DsUrl & "/sales/" & ReuLO(0).DsIdentificacaoVenda & "/payments/smsCode", Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueErro", Contexto.IdClienteBD, "BEBLUE", False)
        Me.SalvarArquivoDeInicioPagamentoBeBlue(DsNomeDoTerminal, Nothing, Nothing, Nothing, oBeblueRetorno, CdResgateFidelidadeAdministradora)

        ' Records saleId, nsu and paymentId from the response under the same row id. The earlier
        ' save on this row passed 1 where this one passes 3, and FinalizarVendaBeblueCashBack's
        ' lookup passes 3 where the other lookups pass 0.
        Me._ResgateFidelidadeAdministradoraBP().SalvarResgateBeBlue(Contexto.CdPessoaUsuaria, CdTipoNF, NoNota, Comum.ValidarCampo.RetirarMarcadores(CPFCliente), 0, VlResgateFidelidadeAdministradora, oBeblueRetorno.saleId, oBeblueRetorno.nsu, oBeblueRetorno.paymentId, oProgramaFidelidadeAdministradoraBO(0).CdProgramaFidelidadeAdministradora, CdResgateFidelidadeAdministradora, 0, 3, False)
        Return oBeblueRetorno
    End Function

    ''' <summary>
    ''' Same flow as the SMS-code payment, but the customer's password goes in the credentials and
    ''' the POST goes to /sales/&lt;sale id&gt;/payments. CdResgateFidelidadeAdministradora is the
    ''' last parameter here, not the fourth.
    ''' </summary>
    Public Function realizarpagamentocomcashBackBeblueComSenhaBeBlue(ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal VlResgateFidelidadeAdministradora As Decimal, ByVal CPFCliente As String, ByVal Senha As String, ByRef CdResgateFidelidadeAdministradora As Integer) As BeblueRetorno
        Dim Erros As New Text.StringBuilder

        Dim oProgramaFidelidadeAdministradoraBO As List(Of ProgramaFidelidadeAdministradoraBO) = Me._ProgramaFidelidadeAdministradoraBP().Consultar(0, 0, Contexto.CdPessoaUsuaria, 0, 0, "", "BEBLUE", 0)
        If oProgramaFidelidadeAdministradoraBO.Count = 0 Then
            Throw New Exception("No pagamento com CashBack BeBlue nao foi possivel encontrar os dados na tabela 'ProgramaFidelidadeAdministradora'")
        ElseIf oProgramaFidelidadeAdministradoraBO.Count > 1 Then
            Throw New Exception("No pagamento com CashBack BeBlue existe mais de um registro na tabela 'ProgramaFidelidadeAdministradora' para o BEBLUE")
        End If

        If oProgramaFidelidadeAdministradoraBO(0).DsUrl = "" Then
            MsgBox("Entre em contato com o suporte, informe que Nao foi configurado URL em 'ProgramaFidelidadeAdministradora' para o Beblue")
            Return Nothing
        End If

        ' The note must already have a row, such as the one IniciarVendaComResgateBeblue saves;
        ' the first row's sale id goes into the URL.
        Dim ReuLO As List(Of ResgateFidelidadeAdministradoraBO) = Me._ResgateFidelidadeAdministradoraBP().Consultar(0, Contexto.CdPessoaUsuaria, 0, 0, "", CdTipoNF, NoNota, 0, 0, "", "", #12:00:00 AM#, #12:00:00 AM#)
        If ReuLO Is Nothing OrElse ReuLO.Count = 0 Then
            Throw New Exception("Ao fazer a consultar na tabela ResgateFidelidadeAdministradora não foi possivel encontrar registro")
        End If
        CdResgateFidelidadeAdministradora = Me._ResgateFidelidadeAdministradoraBP().SalvarResgateBeBlue(Contexto.CdPessoaUsuaria, CdTipoNF, NoNota, Comum.ValidarCampo.RetirarMarcadores(CPFCliente), 0, VlResgateFidelidadeAdministradora, String.Empty, String.Empty, String.Empty, oProgramaFidelidadeAdministradoraBO(0).CdProgramaFidelidadeAdministradora, CdResgateFidelidadeAdministradora, 0, 1, True)
        Dim oBeBlue As New Beblue
        If Not (My.Computer.Name <> "NBDEVLABPC01" AndAlso My.Computer.Name <> "DESKTOP-DEV0001" AndAlso My.Computer.Name <> "NBDEVPC3" AndAlso
            My.Computer.Name <> "DESKTOP-DEV0002" AndAlso My.Computer.Name <> "QA-HOMOLOG") OrElse My.Computer.Name = "NBDEVPC4" Then
            oBeBlue.storeKey = "STORE_KEY_PLACEHOLDER"
        Else
            oBeBlue.storeKey = oProgramaFidelidadeAdministradoraBO(0).DsChaveLoja
        End If
        oBeBlue.terminalId = Format(1, "000")
        oBeBlue.saleReference = "NFCe" & Format(1, "000") & "-NFCe" & Format(NoNota, "0000000000")
        oBeBlue.metadata = "null"
        oBeBlue.completed = True
        Dim oPayment1 As New Payment1
        ' paymentReference is the row id returned just above, as in the SMS-code variant.
        oPayment1.paymentReference = CdResgateFidelidadeAdministradora
        oPayment1.metadata = "null"
        oPayment1.type = "cashback"
        oPayment1.amount = FormatNumber(VlResgateFidelidadeAdministradora, 2)
        oPayment1.credentials = New credentials()
        oPayment1.credentials.user = CPFCliente
        ' The password goes in the body. The request log clears it before writing and restores it
        ' afterwards, so the object sent next still carries it.
        oPayment1.credentials.password = Senha

        If My.Computer.Name.Length > 8 AndAlso (Not (My.Computer.Name.Substring(0, 8) <> "NBDEVPC3" AndAlso My.Computer.Name <> "DESKTOP-DEV0001" AndAlso My.Computer.Name.Substring(0, 8) <> "NBDEVLAB" AndAlso My.Computer.Name <> "DESKTOP-DEV0003" AndAlso My.Computer.Name <> "NBDEVLAB6" AndAlso My.Computer.Name <> "DESKTOP-DEV0004" AndAlso My.Computer.Name <> "NBDEVPC4") OrElse My.Computer.Name = "QA-HOMOLOG") Then
            oProgramaFidelidadeAdministradoraBO(0).DsUrl = "https://pdv-api-stage.beblue.com.br"
        End If

        Dim DsNomeDoTerminal As String = Me.ObterNomeDoPDV()
        Dim oEnviarJson As New EnviarJson
        Me.SalvarArquivoDeInicioPagamentoBeBlue(DsNomeDoTerminal, Nothing, oPayment1, Nothing, Nothing, CdResgateFidelidadeAdministradora)
        ' Errors go to BeBlueErroInicioPagamento here, while the SMS-code variant uses BeBlueErro.
        Dim oBeblueRetorno As BeblueRetorno = oEnviarJson.Enviar(Of BeblueRetorno)(oPayment1, "POST", Comum.BeBlue.DsChaveSistemaNaBeblue, oProgramaFidelidadeAdministradoraBO(0).DsUrl & "/sales/" & ReuLO(0).DsIdentificacaoVenda & "/payments", Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueErroInicioPagamento", Contexto.IdClienteBD, "BEBLUE", False)
        Me.SalvarArquivoDeInicioPagamentoBeBlue(DsNomeDoTerminal, Nothing, Nothing, Nothing, oBeblueRetorno, CdResgateFidelidadeAdministradora)

        Me._ResgateFidelidadeAdministradoraBP().SalvarResgateBeBlue(Contexto.CdPessoaUsuaria, CdTipoNF, NoNota, Comum.ValidarCampo.RetirarMarcadores(CPFCliente), 0, VlResgateFidelidadeAdministradora, oBeblueRetorno.saleId, oBeblueRetorno.nsu, oBeblueRetorno.paymentId, oProgramaFidelidadeAdministradoraBO(0).CdProgramaFidelidadeAdministradora, CdResgateFidelidadeAdministradora, 0, 3, False)
        Return oBeblueRetorno
    End Function

    ''' <summary>
    ''' Closes the cashback sale of a note with a PUT of the full document. The body has one payment
    ''' entry per saved cashback row, one product per note item, the emission time, the purchase
    ''' total and both tax ids. FinalizarResgateCashBack then marks the rows by sale id.
    ''' </summary>
    Public Function FinalizarVendaBeblueCashBack(ByVal CdTipoNF As Integer, ByVal NoNota As Integer, Optional ByVal RecebimentoListVO As List(Of RecebimentoVO) = Nothing) As BeblueRetorno

        Dim oProgramaFidelidadeAdministradoraBO As List(Of ProgramaFidelidadeAdministradoraBO) = Me._ProgramaFidelidadeAdministradoraBP().Consultar(0, 0, Contexto.CdPessoaUsuaria, 0, 0, "", "BEBLUE", 0)
        If oProgramaFidelidadeAdministradoraBO.Count = 0 Then
            Throw New Exception("Resgate BeBlue nao foi possivel encontrar os dados na tabela 'ProgramaFidelidadeAdministradora'")
        ElseIf oProgramaFidelidadeAdministradoraBO.Count > 1 Then
            Throw New Exception("Resgate BeBlue existe mais de um registro na tabela 'ProgramaFidelidadeAdministradora' para o BEBLUE")
        End If
        ' An empty URL returns Nothing before any lookup, so the cashback rows stay untouched.
        If oProgramaFidelidadeAdministradoraBO(0).DsUrl = "" Then
            MsgBox("Resgate BeBlue contato com o suporte, informe que Nao foi configurado URL em 'ProgramaFidelidadeAdministradora'")
            Return Nothing
        End If

        ' The 3 in the ninth argument narrows this lookup compared with the other calls, which
        ' pass 0; at least one row is required.
        Dim ReuLO As List(Of ResgateFidelidadeAdministradoraBO) = Me._ResgateFidelidadeAdministradoraBP().Consultar(0, Contexto.CdPessoaUsuaria, 0, 0, "", CdTipoNF, NoNota, 0, 3, "", "", #12:00:00 AM#, #12:00:00 AM#)
        If ReuLO Is Nothing OrElse ReuLO.Count = 0 Then
            Throw New Exception("Ao fazer a consultar na tabela ResgateFidelidadeAdministradora não foi possivel encontrar registro")
        End If

        Dim oBeBlue As New Beblue
        If Not (My.Computer.Name <> "NBDEVLABPC01" AndAlso My.Computer.Name <> "DESKTOP-DEV0001" AndAlso My.Computer.Name <> "NBDEVPC3" AndAlso
            My.Computer.Name <> "DESKTOP-DEV0002" AndAlso My.Computer.Name <> "QA-HOMOLOG") OrElse My.Computer.Name = "NBDEVPC4" Then
            oBeBlue.storeKey = "STORE_KEY_PLACEHOLDER"
        Else
            oBeBlue.storeKey = oProgramaFidelidadeAdministradoraBO(0).DsChaveLoja
        End If

        oBeBlue.terminalId = Format(1, "000")
        ' Here the reference starts with "NFCe": note 123 gives "NFCe001-NFCe0000000123", unlike
        ' the "001-NFCe0000000123" sent when the sale was opened. This header is only logged; the
        ' PUT body is oInfo.
        oBeBlue.saleReference = "NFCe" & Format(1, "000") & "-NFCe" & Format(NoNota, "0000000000")
        oBeBlue.metadata = "null"
        oBeBlue.completed = True
        ' The document fields repeat the note in fixed forms: for note 123, documentNumber is
        ' "0000000123", documentSeries is "001" and documentKey equals the sale reference.
        Dim oInfo As New Info()
        oInfo.documentType = "NFCe"
        oInfo.documentKey = "NFCe" & Format(1, "000") & "-NFCe" & Format(NoNota, "0000000000")
        oInfo.documentNumber = Format(NoNota, "0000000000")
        oInfo.documentSeries = Format(1, "000")
        oBeBlue.info = oInfo
        Dim ooPaymentLO As New List(Of Payment)
        Dim NuNumberCashback As Integer
        ' Payments are numbered 1, 2, 3 in row order. Rows worth 10 and 5.5 give amounts "10.00"
        ' and "5.50", subject to the regional settings, and each row's DsIdentificacaoRecebimento
        ' becomes its paymentId.
        For Each ReuBO As ResgateFidelidadeAdministradoraBO In ReuLO
            Dim ooPayment As New Payment

            NuNumberCashback += 1
            ooPayment.number = NuNumberCashback
            ooPayment.type = "cashback"
            ooPayment.brand = "beblue"
            ooPayment.amount = (FormatNumber(ReuBO.VlResgateFidelidadeAdministradora, 2))
            ' Every payment gets the same reference, "NFCe" plus the zero-padded note, e.g.
            ' "NFCe0000000123".
            ooPayment.paymentReference = "NFCe" & Format(NoNota, "0000000000")
            ooPayment.metadata = "null"
            ooPayment.paymentId = ReuBO.DsIdentificacaoRecebimento
            ooPayment.status = "FINALIZED"
            ooPaymentLO.Add(ooPayment)
        Next
        oInfo.payments = ooPaymentLO

        ' Items are read with the fixed 104 instead of CdTipoNF; with no items,
        ' ooItemNotaSaidaLO(0) below raises an out-of-range exception before anything is sent.
        Dim ooItemNotaSaidaLO As List(Of ItemNotaSaidaBO) = Me._ItemNotaSaidaBP().Consultar(Contexto.CdPessoaUsuaria, 104, 0, NoNota, 0, 0)
        Dim oProductLO As New List(Of Product)
        For Each ooItemNotaSaidaBO As ItemNotaSaidaBO In ooItemNotaSaidaLO
            Dim ooProduct As New Product
            ooProduct.productReference = ooItemNotaSaidaBO.CdProduto
            ooProduct.status = "included"
            ooProduct.barcode = ooItemNotaSaidaBO.CdProduto
            ooProduct.description = ooItemNotaSaidaBO.NmProduto
            ooProduct.quantity = (FormatNumber(ooItemNotaSaidaBO.QtUnidade, 3))
            ooProduct.price = (FormatNumber(ooItemNotaSaidaBO.VlUnitVenda, 3))
            ooProduct.discount = 0
            ooProduct.addition = 0
            ' netPrice is quantity times unit price rounded to two places, while price keeps
            ' three: 3 × 2.499 = 7.497 gives price "2.499" and netPrice "7.50".
            ooProduct.netPrice = FormatNumber(ooItemNotaSaidaBO.QtUnidade * ooItemNotaSaidaBO.VlUnitVenda, 2)
            oProductLO.Add(ooProduct)
        Next
        oInfo.products = oProductLO
        ' Format turns "/" into the current culture's date separator and Replace then changes any
        ' "/" to "-". The time is TimeSpan text such as "14:05:09", with fractional digits
        ' appended when the time has sub-second ticks.
        Dim DtEmissao As String = Format(ooItemNotaSaidaLO(0).DtEmissao, "yyyy/MM/dd") &
            "T" & ooItemNotaSaidaLO(0).DtEmissao.TimeOfDay.ToString
        oInfo.data = DtEmissao.Replace("/", "-")
        ' Amount and customer tax id come from the first row only; the seller tax id is what
        ' PessoaBP.ObterCnpjOuCPF returns for Contexto.CdFuncionario, stripped the same way.
        oInfo.netAmount = (FormatNumber(ReuLO(0).VlCompra, 2))
        oInfo.taxId = ValidarCampo.RetirarMarcadores(ReuLO(0).DsCPFCliente)
        oInfo.sellerTaxId = ValidarCampo.RetirarMarcadores(Me._PessoaBP().ObterCnpjOuCPF(Contexto.CdFuncionario))

        If My.Computer.Name.Length > 8 AndAlso (Not (My.Computer.Name.Substring(0, 8) <> "NBDEVPC3" AndAlso My.Computer.Name <> "DESKTOP-DEV0001" AndAlso My.Computer.Name.Substring(0, 8) <> "NBDEVLAB" AndAlso My.Computer.Name <> "DESKTOP-DEV0003" AndAlso My.Computer.Name <> "NBDEVLAB6" AndAlso My.Computer.Name <> "DESKTOP-DEV0004" AndAlso My.Computer.Name <> "NBDEVPC4") OrElse My.Computer.Name = "QA-HOMOLOG") Then
            oProgramaFidelidadeAdministradoraBO(0).DsUrl = "https://pdv-api-stage.beblue.com.br"
        End If

        Dim DsNomeDoTerminal As String = Me.ObterNomeDoPDV()
        Dim oEnviarJson As New EnviarJson
        ' The log receives the header, which holds oInfo, while the PUT body is oInfo alone; both
        ' log files are named after the first row's id.
        Me.SalvarArquivoDeFinalizaPagamentoBeBlue(DsNomeDoTerminal, oBeBlue, Nothing, Nothing, Nothing, ReuLO(0).CdResgateFidelidadeAdministradora)
        ' PUT to /sales/<sale id of the first row>.
        Dim oBeblueRetorno As BeblueRetorno = oEnviarJson.Enviar(Of BeblueRetorno)(oInfo, "PUT", Comum.BeBlue.DsChaveSistemaNaBeblue, oProgramaFidelidadeAdministradoraBO(0).DsUrl & "/sales/" & ReuLO(0).DsIdentificacaoVenda, Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueErro", Contexto.IdClienteBD, "BEBLUE", False)
        Me.SalvarArquivoDeFinalizaPagamentoBeBlue(DsNomeDoTerminal, Nothing, Nothing, Nothing, oBeblueRetorno, ReuLO(0).CdResgateFidelidadeAdministradora)
        ' Runs only after the PUT returns; an exception from Enviar leaves the cashback rows
        ' unchanged.
        Me._ResgateFidelidadeAdministradoraBP().FinalizarResgateCashBack(Contexto.CdPessoaUsuaria, CdTipoNF, NoNota, ReuLO(0).DsIdentificacaoVenda)
        Return oBeblueRetorno
    End Function

    ''' <summary>
    ''' Posts a completed sale for points accumulation on a note after the store rules pass. It
    ''' saves an accumulation row first, returned through the ByRef id, then sends receipts as
    ''' payments and note items as products, and saves the response sale id. A rule or data failure
    ''' throws, except that an exception whose message holds "Status do retorno:" is turned into a
    ''' return object.
    ''' </summary>
    Public Function MontaSolicitacaoAcumulo(ByVal NoNota As Integer, ByVal CPFCliente As String, ByVal VlTotal As Decimal, ByRef CdAcumuloFidelidadeAdministradora As Integer, ByVal DtEmissao As Date) As BeblueRetorno
        Try
            Dim Erros As New Text.StringBuilder

            ' _verificarRegraParaAcumulo returns True or throws, so this If either passes or exits
            ' through the Catch below. The rule check reads the configuration before the count
            ' checks here, so an empty configuration fails inside it first.
            If Me._verificarRegraParaAcumulo(VlTotal, NoNota, CPFCliente, DtEmissao) Then
                Dim oProgramaFidelidadeAdministradoraBO As List(Of ProgramaFidelidadeAdministradoraBO) = Me._ProgramaFidelidadeAdministradoraBP().Consultar(0, 0, Contexto.CdPessoaUsuaria, 0, 0, "", "BEBLUE", 0)
                If oProgramaFidelidadeAdministradoraBO.Count = 0 Then
                    Throw New Exception("Resgate BeBlue nao foi possivel encontrar os dados na tabela 'ProgramaFidelidadeAdministradora'")
                ElseIf oProgramaFidelidadeAdministradoraBO.Count > 1 Then
                    Throw New Exception("Resgate BeBlue existe mais de um registro na tabela 'ProgramaFidelidadeAdministradora' para o BEBLUE")
                End If

                If oProgramaFidelidadeAdministradoraBO(0).DsUrl = "" Then
                    MsgBox("Resgate BeBlue contato com o suporte, informe que Nao foi configurado URL em 'ProgramaFidelidadeAdministradora'")
                    Return Nothing
                End If

                ' The row is saved with an empty sale id and 1 before anything is sent, and again
                ' with 2 after the response; ReprocessarAcumuloQueEstaoNaPastaRetornoBeblue passes
                ' the same 2 when it replays a response.
                CdAcumuloFidelidadeAdministradora = Me._AcumuloFidelidadeAdministradoraBP().SalvarAcumoloBeBlueNotaSaida(Contexto.CdPessoaUsuaria, Comum.ValidarCampo.RetirarMarcadores(CPFCliente), 104, NoNota, VlTotal, String.Empty, 1)
                Dim oBeBlue As New Beblue
                ' Here the store key uses the length-and-prefix machine test and the address
                ' further down uses the exact-name list, the reverse of the other methods.
                If My.Computer.Name.Length > 8 AndAlso (Not (My.Computer.Name.Substring(0, 8) <> "NBDEVPC3" AndAlso My.Computer.Name <> "DESKTOP-DEV0001" AndAlso My.Computer.Name.Substring(0, 8) <> "NBDEVLAB" AndAlso My.Computer.Name <> "DESKTOP-DEV0003" AndAlso My.Computer.Name <> "NBDEVLAB6" AndAlso My.Computer.Name <> "DESKTOP-DEV0004" AndAlso My.Computer.Name <> "NBDEVPC4") OrElse My.Computer.Name = "QA-HOMOLOG") Then
                    oBeBlue.storeKey = "STORE_KEY_PLACEHOLDER"
                Else
                    oBeBlue.storeKey = oProgramaFidelidadeAdministradoraBO(0).DsChaveLoja
                End If
                Dim DsNomeDoTerminal As String = Me.ObterNomeDoPDV()

                oBeBlue.terminalId = Format(1, "000")
                ' Same reference format as FinalizarVendaBeblueCashBack, e.g.
                ' "NFCe001-NFCe0000000123" for note 123.
                oBeBlue.saleReference = "NFCe" & Format(1, "000") & "-NFCe" & Format(NoNota, "0000000000")
                oBeBlue.metadata = "null"
                oBeBlue.completed = True
                Dim oInfo As New Info()
                oInfo.documentType = "NFCe"
                oInfo.documentKey = "NFCe" & Format(1, "000") & "-NFCe" & Format(NoNota, "0000000000")
                oInfo.documentNumber = Format(NoNota, "0000000000")
                oInfo.documentSeries = Format(1, "000")
                oBeBlue.info = oInfo

                ' Receipts come from the note with the fixed type 104; an empty list throws before
                ' any payment entry is built.
                Dim RecebimentoLO As List(Of RecebimentoBO) = Me._RecebimentoBP().ObterRecebimentoDaNotaSaida(Contexto.CdPessoaUsuaria, 104, NoNota)
                Dim ooPaymentLO As New List(Of Payment)
                Dim Ordem As Integer = 0
                If RecebimentoLO.Count = 0 Then
                    Throw New Exception("Não foi possivel encontrar recebimento para Nota : " & NoNota.ToString & " para fazer o acumulo")
                End If
                Dim oTipoRecebimentoBO As New TipoRecebimentoBO(Me.BDados)

                For Each oRecebimentoBO As RecebimentoBO In RecebimentoLO
                    Dim ooPayment As New Payment
                    Ordem += 1
                    ooPayment.number = Ordem
                    ' Type mapping: TipoInterno.Dinheiro gives "money", receipt type 198 gives
                    ' "cashback" with brand "beblue", group 3 gives "debit", and every other
                    ' receipt is sent as "credit".
                    If oRecebimentoBO.CdTipoRecebimento = Enumerador.TipoInterno.Dinheiro Then
                        ooPayment.type = "money"
                    ElseIf oRecebimentoBO.CdTipoRecebimento = 198 Then
                        ooPayment.type = "cashback"
                    Else
                        If oRecebimentoBO.CdGrupoTipoRecebimento = 3 Then
                            ooPayment.type = "debit"
                        ElseIf oRecebimentoBO.CdGrupoTipoRecebimento = 3 Then
                            ooPayment.type = "credit"
                        Else
                            ooPayment.type = "credit"
                        End If
                    End If
                    If oRecebimentoBO.CdTipoRecebimento = 198 Then
                        ooPayment.brand = "beblue"
                    Else
                        ' Card brand names longer than eight characters are cut to their first
                        ' eight, so a ten-letter name loses its last two letters.
                        If oRecebimentoBO.NmBandeiraCartao.Length > 8 Then
                            ooPayment.brand = oRecebimentoBO.NmBandeiraCartao.Substring(0, 8)
                        Else
                            ooPayment.brand = oRecebimentoBO.NmBandeiraCartao
                        End If
                    End If
                    ooPayment.amount = FormatNumber(oRecebimentoBO.VlRecebimento, 2)
                    ' The receipt number is the payment reference here, whereas
                    ' FinalizarVendaBeblueCashBack uses the note reference for every payment.
                    ooPayment.paymentReference = oRecebimentoBO.NoRecebimento
                    ooPayment.metadata = "null"
                    ooPayment.status = "FINALIZED"
                    ooPaymentLO.Add(ooPayment)
                Next


                oInfo.payments = ooPaymentLO

                Dim ooItemNotaSaidaLO As List(Of ItemNotaSaidaBO) = Me._ItemNotaSaidaBP().Consultar(Contexto.CdPessoaUsuaria, 104, 0, NoNota, 0, 0)
                Dim oProductLO As New List(Of Product)
                ' An empty item list throws before ooItemNotaSaidaLO(0) is read for the emission
                ' time.
                If ooItemNotaSaidaLO.Count = 0 Then
                    Throw New Exception("Não foi possivel encontrar item da nota : " & NoNota.ToString & " para fazer o acumulo")
                End If

                For Each ooItemNotaSaidaBO As ItemNotaSaidaBO In ooItemNotaSaidaLO
                    Dim ooProduct As New Product
                    ooProduct.productReference = ooItemNotaSaidaBO.CdProduto
                    ooProduct.status = "included"
                    ooProduct.barcode = ooItemNotaSaidaBO.CdProduto
                    ooProduct.description = ooItemNotaSaidaBO.NmProduto
                    ooProduct.quantity = (FormatNumber(ooItemNotaSaidaBO.QtUnidade, 3))
                    ooProduct.price = (FormatNumber(ooItemNotaSaidaBO.VlUnitVenda, 3))
                    ooProduct.discount = 0
                    ooProduct.addition = 0
                    ooProduct.netPrice = FormatNumber(ooItemNotaSaidaBO.QtUnidade * ooItemNotaSaidaBO.VlUnitVenda, 2)
                    oProductLO.Add(ooProduct)
                Next
                oInfo.products = oProductLO
                ' The emission time comes from the first item, built the same way as in
                ' FinalizarVendaBeblueCashBack.
                Dim DsDtEmissao As String = Format(ooItemNotaSaidaLO(0).DtEmissao, "yyyy/MM/dd") &
                    "T" & ooItemNotaSaidaLO(0).DtEmissao.TimeOfDay.ToString
                oInfo.data = DsDtEmissao.Replace("/", "-")
                ' netAmount is the caller's VlTotal, not a sum of the items or receipts.
                oInfo.netAmount = (FormatNumber(VlTotal, 2))
                oInfo.taxId = ValidarCampo.RetirarMarcadores(CPFCliente)
                oInfo.sellerTaxId = ValidarCampo.RetirarMarcadores(Me._PessoaBP().ObterCnpjOuCPF(Contexto.CdFuncionario))
                ' Machines in the exact-name list get the staging address; the store key above
                ' used the other test.
                If Not (My.Computer.Name <> "NBDEVLABPC01" AndAlso My.Computer.Name <> "DESKTOP-DEV0001" AndAlso My.Computer.Name <> "NBDEVPC3" AndAlso
              My.Computer.Name <> "DESKTOP-DEV0002" AndAlso My.Computer.Name <> "QA-HOMOLOG") OrElse My.Computer.Name = "NBDEVPC4" Then
                    oProgramaFidelidadeAdministradoraBO(0).DsUrl = "https://pdv-api-stage.beblue.com.br"
                End If

                Dim oEnviarJson As New EnviarJson
                ' Both log files are named after the accumulation row id saved above.
                Me.SalvarArquivoDeAcumoloBeBlue(DsNomeDoTerminal, oBeBlue, Nothing, Nothing, Nothing, CdAcumuloFidelidadeAdministradora)
                ' One POST creates the sale already marked completed and carrying its document
                ' info; there is no separate opening step as in the cashback flow.
                Dim oBeblueRetorno As BeblueRetorno = oEnviarJson.Enviar(Of BeblueRetorno)(oBeBlue, "POST", Comum.BeBlue.DsChaveSistemaNaBeblue, oProgramaFidelidadeAdministradoraBO(0).DsUrl & "/sales", Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueErro", Contexto.IdClienteBD, "BEBLUE", False)
                Me.SalvarArquivoDeAcumoloBeBlue(DsNomeDoTerminal, Nothing, Nothing, Nothing, oBeblueRetorno, CdAcumuloFidelidadeAdministradora)


                ' The formatted netAmount string is passed where the first save passed VlTotal,
                ' together with the response sale id.
                Me._AcumuloFidelidadeAdministradoraBP().SalvarAcumoloBeBlueNotaSaida(Contexto.CdPessoaUsuaria, Comum.ValidarCampo.RetirarMarcadores(CPFCliente), 104, NoNota, oInfo.netAmount, oBeblueRetorno.saleId, 2)
                Return oBeblueRetorno
            End If
        Catch ex As Exception
            ' IndexOf > 0 requires the text to appear after the first character. A message that
            ' starts with "Status do retorno:" is rethrown, while one with text before it returns
            ' a BeblueRetorno whose status is the whole message.
            If ex.Message.IndexOf("Status do retorno:") > 0 Then
                Dim oBeBlueRetorn As New BeblueRetorno
                oBeBlueRetorn.status = ex.Message
                Return oBeBlueRetorn
            End If
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Replays accumulation responses still in BeBlueRetornoAcumulo. Each file's name is parsed as
    ''' a note number and its sale id is cut from the text. The accumulation is then updated through
    ''' ReprocessarAcumoloBeBlueNotaSaida and the file is moved out. Nothing is thrown; failures go
    ''' to the LogErroDoBeBlueAcumulo text log.
    ''' </summary>
    Public Sub ReprocessarAcumuloQueEstaoNaPastaRetornoBeblue()
        Dim sstreObj As System.IO.StreamReader
        Dim st As String = String.Empty
        Dim DsSaleId As String
        Dim NoNota As Integer = 0
        Try
            ' SalvarArquivoDeAcumoloBeBlue appends responses to this folder and then moves them to
            ' ProcessamentoConcluidoAcumulo, so the files found here are the ones that were not
            ' moved.
            Dim caminho As String = Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueRetornoAcumulo"
            Dim di As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(caminho)
            ' A folder that does not exist makes GetFiles throw, which the outer Catch logs.
            Dim fi As System.IO.FileInfo() = di.GetFiles()
            For Each file As System.IO.FileInfo In fi
                sstreObj = New System.IO.StreamReader(file.FullName)
                st = sstreObj.ReadToEnd()
                sstreObj.Close()
                ' Only the first comma-separated piece is read. With a first piece of
                ' {"saleId":"abc", IndexOf finds "saleId" at 2, and adding 9 skips the key, its
                ' closing quote, the colon and the opening quote. That leaves abc", whose quote is
                ' removed at the call below. An empty file or a piece too short for that offset
                ' throws into the outer Catch.
                Dim StVetor As String() = st.Split(",")
                Dim li As Integer = StVetor.Length - 1
                Dim i As Integer = 0
                While i <= li
                    DsSaleId = StVetor(i).Substring(StVetor(i).IndexOf("saleId") + 9)
                    ' Parsed outside the inner Try, so a file name that is not an integer reaches
                    ' the outer Catch and ends the scan for the remaining files.
                    NoNota = Integer.Parse(file.Name.Replace(".txt", ""))
                    sstreObj.Dispose()
                    sstreObj.Close()
                    Exit While
                End While
                Try
                    ' Uses the same 2 that MontaSolicitacaoAcumulo passes on its second save; on
                    ' failure the file stays for the next run and the loop moves on.
                    Me._AcumuloFidelidadeAdministradoraBP().ReprocessarAcumoloBeBlueNotaSaida(Contexto.CdPessoaUsuaria, DsSaleId.Replace("""", ""), 2, NoNota)
                    ' Passes the parsed number, which RemoverArquivoDeTransacaoConfirmada matches
                    ' against file names, so the file moved is the one this iteration read.
                    Me.RemoverArquivoDeTransacaoConfirmada(NoNota)
                Catch ex As Exception
                    ' The message and exception go to the LogErroDoBeBlueAcumulo text log, then
                    ' the next file is processed.
                    LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroDoBeBlueAcumulo", ex.Message, ex, Contexto.IdClienteBD)
                End Try
            Next

        Catch ex As Exception
            LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroDoBeBlueAcumulo", ex.Message, ex, Contexto.IdClienteBD)
        End Try
    End Sub

    ''' <summary>
    ''' Moves &lt;id&gt;.txt from BeBlueRetornoAcumulo into ProcessamentoConcluido. Errors are logged and
    ''' not rethrown.
    ''' </summary>
    Private Sub RemoverArquivoDeTransacaoConfirmada(ByVal CdAcumuloFidelidadeAdministradora As Integer)
        Try
            ' ProcessamentoConcluido is a separate folder from ProcessamentoConcluidoAcumulo, the
            ' one SalvarArquivoDeAcumoloBeBlue moves responses into.
            If Not System.IO.Directory.Exists(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\ProcessamentoConcluido") Then
                System.IO.Directory.CreateDirectory(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\ProcessamentoConcluido")
            End If
            Dim di As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueRetornoAcumulo")
            ' Scans for the exact name <id>.txt and stops at the first match; when nothing
            ' matches, nothing happens.
            Dim fi As System.IO.FileInfo() = di.GetFiles()
            For Each file As System.IO.FileInfo In fi
                If file.Name = CdAcumuloFidelidadeAdministradora.ToString & ".txt" Then
                    ' If the destination already has that name, the source is deleted and the
                    ' earlier copy kept, so a replayed file never overwrites one finished before.
                    If My.Computer.FileSystem.FileExists(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\ProcessamentoConcluido\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt") Then
                        My.Computer.FileSystem.DeleteFile(file.FullName)
                    Else
                        My.Computer.FileSystem.MoveFile(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueRetornoAcumulo\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt", Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\ProcessamentoConcluido\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt")
                    End If
                    Exit For
                End If
            Next

        Catch ex As Exception
            ' Errors here go to the application log through LogErros, not to the text log the
            ' replay method uses.
            BriviLio.Valor.Comum.Log.LogErros.Escrever(My.Application.Log, ex, TraceEventType.Error, Contexto.IdClienteBD)
        End Try

    End Sub

    ''' <summary>
    ''' Cancels a note's loyalty sales. It sends DELETE /sales/&lt;id&gt; for each distinct sale id
    ''' among the matching cashback rows, then once per matching accumulation row, and marks every
    ''' row with NoAndamento 4. IcChamamadaDaUI chooses the public Consultar/Alterar calls when True
    ''' and the underscore-prefixed variants when False, for every database step. It returns the
    ''' last accumulation response, or Nothing when no accumulation row matched, even if cashback
    ''' sales were cancelled.
    ''' </summary>
    Public Function CancelamentoBeblue(ByVal IcChamamadaDaUI As Boolean,
                            ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal DsIdentificacaoVenda As String, ByVal CdResgateFidelidadeAdministradora As Integer,
                             ByVal CdAcumuloFidelidadeAdministradora As Integer
                            ) As BeblueRetorno
        Dim Erros As New Text.StringBuilder

        Dim oProgramaFidelidadeAdministradoraBOLO As New List(Of ProgramaFidelidadeAdministradoraBO)
        If IcChamamadaDaUI Then
            oProgramaFidelidadeAdministradoraBOLO = Me._ProgramaFidelidadeAdministradoraBP().Consultar(0, 0, Contexto.CdPessoaUsuaria, 0, 0, "", "BEBLUE", 0)
        Else
            oProgramaFidelidadeAdministradoraBOLO = Me._ProgramaFidelidadeAdministradoraBP()._consultar(0, 0, Contexto.CdPessoaUsuaria, 0, 0, "", "BEBLUE", 0)
        End If

        If oProgramaFidelidadeAdministradoraBOLO.Count = 0 Then
            Throw New Exception("Resgate BeBlue nao foi possivel encontrar os dados na tabela 'ProgramaFidelidadeAdministradora'")
        ElseIf oProgramaFidelidadeAdministradoraBOLO.Count > 1 Then
            Throw New Exception("Resgate BeBlue existe mais de um registro na tabela 'ProgramaFidelidadeAdministradora' para o BEBLUE")
        End If

        ' Checked before any row is read, so an empty URL cancels nothing.
        If oProgramaFidelidadeAdministradoraBOLO(0).DsUrl = "" Then
            MsgBox("Resgate BeBlue contato com o suporte, informe que Nao foi configurado URL em 'ProgramaFidelidadeAdministradora'")
            Return Nothing
        End If

        Dim oBeBlue As New Beblue
        ' Both the store key and the address use the length-and-prefix machine test in this
        ' method.
        If My.Computer.Name.Length > 8 AndAlso (Not (My.Computer.Name.Substring(0, 8) <> "NBDEVPC3" AndAlso My.Computer.Name <> "DESKTOP-DEV0001" AndAlso My.Computer.Name.Substring(0, 8) <> "NBDEVLAB" AndAlso My.Computer.Name <> "DESKTOP-DEV0003" AndAlso My.Computer.Name <> "NBDEVLAB6" AndAlso My.Computer.Name <> "DESKTOP-DEV0004" AndAlso My.Computer.Name <> "NBDEVPC4") OrElse My.Computer.Name = "QA-HOMOLOG") Then
            oBeBlue.storeKey = "STORE_KEY_PLACEHOLDER"
        Else
            oBeBlue.storeKey = oProgramaFidelidadeAdministradoraBOLO(0).DsChaveLoja
        End If
        If My.Computer.Name.Length > 8 AndAlso (Not (My.Computer.Name.Substring(0, 8) <> "NBDEVPC3" AndAlso My.Computer.Name <> "DESKTOP-DEV0001" AndAlso My.Computer.Name.Substring(0, 8) <> "NBDEVLAB" AndAlso My.Computer.Name <> "DESKTOP-DEV0003" AndAlso My.Computer.Name <> "NBDEVLAB6" AndAlso My.Computer.Name <> "DESKTOP-DEV0004" AndAlso My.Computer.Name <> "NBDEVPC4") OrElse My.Computer.Name = "QA-HOMOLOG") Then
            oProgramaFidelidadeAdministradoraBOLO(0).DsUrl = "https://pdv-api-stage.beblue.com.br"
        End If

        Dim ReuLO As New List(Of ResgateFidelidadeAdministradoraBO)
        If IcChamamadaDaUI Then
            ' The caller's row id and sale id are added to the note filter used elsewhere.
            ReuLO = Me._ResgateFidelidadeAdministradoraBP().Consultar(0, Contexto.CdPessoaUsuaria, 0, CdResgateFidelidadeAdministradora, "", CdTipoNF, NoNota, 0, 0, DsIdentificacaoVenda, "", #12:00:00 AM#, #12:00:00 AM#)
        Else
            ReuLO = Me._ResgateFidelidadeAdministradoraBP()._consultar(0, Contexto.CdPessoaUsuaria, 0, CdResgateFidelidadeAdministradora, "", CdTipoNF, NoNota, 0, 0, DsIdentificacaoVenda, "", #12:00:00 AM#, #12:00:00 AM#)
        End If
        If ReuLO Is Nothing Then
            Throw New Exception("Ao fazer a consultar na tabela ResgateFidelidadeAdministradora não foi possivel encontrar registro")
        End If
        Dim oAcumuloFidelidadeAdministradoraBOLO As New List(Of AcumuloFidelidadeAdministradoraBO)
        If IcChamamadaDaUI Then
            ' Accumulation rows are looked up by the given accumulation id and note.
            oAcumuloFidelidadeAdministradoraBOLO = Me._AcumuloFidelidadeAdministradoraBP().Consultar(Contexto.CdPessoaUsuaria, 0, CdAcumuloFidelidadeAdministradora, "", CdTipoNF, NoNota, 0, "", #12:00:00 AM#, #12:00:00 AM#)
        Else
            oAcumuloFidelidadeAdministradoraBOLO = Me._AcumuloFidelidadeAdministradoraBP()._consultar(Contexto.CdPessoaUsuaria, 0, CdAcumuloFidelidadeAdministradora, "", CdTipoNF, NoNota, 0, "", #12:00:00 AM#, #12:00:00 AM#)
        End If
        If ReuLO Is Nothing Then
            Throw New Exception("Ao fazer a consultar na tabela ResgateFidelidadeAdministradora não foi possivel encontrar registro")
        End If

        Dim DsNomeDoTerminal As String = Me.ObterNomeDoPDV()
        Dim oEnviarJson As New EnviarJson
        Dim oBeblueRetorno As BeblueRetorno = Nothing

        Dim IdTransacao As String = String.Empty

        ' IdTransacao only remembers the previous row's sale id. Rows A, A, B send two DELETEs (A
        ' then B), but A, B, A send three, and rows that skip the call still take the last
        ' response's saleId.
        For Each ReuBO As ResgateFidelidadeAdministradoraBO In ReuLO
            If IdTransacao = String.Empty OrElse IdTransacao <> ReuBO.DsIdentificacaoVenda Then
                Me.SalvarArquivoDeAcumoloBeBlue(DsNomeDoTerminal, oBeBlue, Nothing, Nothing, Nothing, ReuBO.CdResgateFidelidadeAdministradora)
                ' An exception from Enviar stops the method here. Rows already handled keep their
                ' new state, and later rows and all accumulation rows stay as they were.
                oBeblueRetorno = oEnviarJson.Enviar(Of BeblueRetorno)(oBeBlue, "DELETE", Comum.BeBlue.DsChaveSistemaNaBeblue, oProgramaFidelidadeAdministradoraBOLO(0).DsUrl & "/sales/" & ReuBO.DsIdentificacaoVenda, Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueErro", Contexto.IdClienteBD, "BEBLUE", False)
                Me.SalvarArquivoDeAcumoloBeBlue(DsNomeDoTerminal, Nothing, Nothing, Nothing, oBeblueRetorno, ReuBO.CdResgateFidelidadeAdministradora)
                IdTransacao = ReuBO.DsIdentificacaoVenda
            End If
            ' On the UI path the row is updated through AtualizarResgateFidelidadeAdministradora
            ' by note and sale id; otherwise ReuBO._alterar saves the object changed here. In both
            ' cases a linked receipt (NoRecebimento > 0) gets type 5.
            ReuBO.NoAndamento = 4
            ReuBO.DsMensagemRetorno = oBeblueRetorno.saleId
            If IcChamamadaDaUI Then
                ' Passes 4 and the response saleId, the same values set on ReuBO just above.
                Me._ResgateFidelidadeAdministradoraBP().AtualizarResgateFidelidadeAdministradora(Contexto.CdPessoaUsuaria, CdTipoNF, NoNota, ReuBO.DsIdentificacaoVenda, 4, 0, oBeblueRetorno.saleId)
                If ReuBO.NoRecebimento > 0 Then
                    Me._RecebimentoBP().MudarTipoRecebimento(Contexto.CdPessoaUsuaria, 5, ReuBO.NoRecebimento)
                End If
            Else
                ReuBO._alterar()
                If ReuBO.NoRecebimento > 0 Then
                    Me._RecebimentoBP()._mudarTipoRecebimento(Contexto.CdPessoaUsuaria, 5, ReuBO.NoRecebimento)
                End If
            End If
        Next
        ' Reset so the return value reflects only the accumulation deletes.
        oBeblueRetorno = Nothing
        For Each oAcumuloFidelidadeAdministradoraBO As AcumuloFidelidadeAdministradoraBO In oAcumuloFidelidadeAdministradoraBOLO
            Me.SalvarArquivoDeAcumoloBeBlue(DsNomeDoTerminal, oBeBlue, Nothing, Nothing, Nothing, oAcumuloFidelidadeAdministradoraBO.CdAcumuloFidelidadeAdministradora)
            ' Every accumulation row gets its own DELETE, without the de-duplication used for
            ' cashback rows.
            oBeblueRetorno = oEnviarJson.Enviar(Of BeblueRetorno)(oBeBlue, "DELETE", Comum.BeBlue.DsChaveSistemaNaBeblue, oProgramaFidelidadeAdministradoraBOLO(0).DsUrl & "/sales/" & oAcumuloFidelidadeAdministradoraBO.DsIdentificacaoVenda, Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueErro", Contexto.IdClienteBD, "BEBLUE", False)
            Me.SalvarArquivoDeAcumoloBeBlue(DsNomeDoTerminal, Nothing, Nothing, Nothing, oBeblueRetorno, oAcumuloFidelidadeAdministradoraBO.CdAcumuloFidelidadeAdministradora)

            oAcumuloFidelidadeAdministradoraBO.NoAndamento = 4
            ' The stored sale id is replaced by the saleId in the DELETE response.
            oAcumuloFidelidadeAdministradoraBO.DsIdentificacaoVenda = oBeblueRetorno.saleId
            If IcChamamadaDaUI Then
                Me._AcumuloFidelidadeAdministradoraBP().Alterar(oAcumuloFidelidadeAdministradoraBO)
            Else
                oAcumuloFidelidadeAdministradoraBO._alterar()
            End If
        Next
        Return oBeblueRetorno
    End Function

    ''' <summary>
    ''' Cancels individual cashback payments of a note with one DELETE /sales/&lt;sale
    ''' id&gt;/payments/&lt;payment id&gt; per matching row, without the de-duplication
    ''' CancelamentoBeblue applies. Each row is marked NoAndamento 4 with DsIdentificacaoVenda set
    ''' to the response saleId. Returns the last response, or Nothing when no row matched.
    ''' </summary>
    Public Function CancelamentoDoPamentoBeblue(ByVal IcChamamadaDaUI As Boolean,
                            ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal CdResgateFidelidadeAdministradora As Integer
                            ) As BeblueRetorno
        Dim Erros As New Text.StringBuilder

        Dim oProgramaFidelidadeAdministradoraBOLO As New List(Of ProgramaFidelidadeAdministradoraBO)
        If IcChamamadaDaUI Then
            oProgramaFidelidadeAdministradoraBOLO = Me._ProgramaFidelidadeAdministradoraBP().Consultar(0, 0, Contexto.CdPessoaUsuaria, 0, 0, "", "BEBLUE", 0)
        Else
            oProgramaFidelidadeAdministradoraBOLO = Me._ProgramaFidelidadeAdministradoraBP()._consultar(0, 0, Contexto.CdPessoaUsuaria, 0, 0, "", "BEBLUE", 0)
        End If
        If oProgramaFidelidadeAdministradoraBOLO.Count = 0 Then
            Throw New Exception("Resgate BeBlue nao foi possivel encontrar os dados na tabela 'ProgramaFidelidadeAdministradora'")
        ElseIf oProgramaFidelidadeAdministradoraBOLO.Count > 1 Then
            Throw New Exception("Resgate BeBlue existe mais de um registro na tabela 'ProgramaFidelidadeAdministradora' para o BEBLUE")
        End If

        If oProgramaFidelidadeAdministradoraBOLO(0).DsUrl = "" Then
            MsgBox("Resgate BeBlue contato com o suporte, informe que Nao foi configurado URL em 'ProgramaFidelidadeAdministradora'")
            Return Nothing
        End If

        Dim oBeBlue As New Beblue
        If My.Computer.Name.Length > 8 AndAlso (Not (My.Computer.Name.Substring(0, 8) <> "NBDEVPC3" AndAlso My.Computer.Name <> "DESKTOP-DEV0001" AndAlso My.Computer.Name.Substring(0, 8) <> "NBDEVLAB" AndAlso My.Computer.Name <> "DESKTOP-DEV0003" AndAlso My.Computer.Name <> "NBDEVLAB6" AndAlso My.Computer.Name <> "DESKTOP-DEV0004" AndAlso My.Computer.Name <> "NBDEVPC4") OrElse My.Computer.Name = "QA-HOMOLOG") Then
            oBeBlue.storeKey = "STORE_KEY_PLACEHOLDER"
        Else
            oBeBlue.storeKey = oProgramaFidelidadeAdministradoraBOLO(0).DsChaveLoja
        End If
        If My.Computer.Name.Length > 8 AndAlso (Not (My.Computer.Name.Substring(0, 8) <> "NBDEVPC3" AndAlso My.Computer.Name <> "DESKTOP-DEV0001" AndAlso My.Computer.Name.Substring(0, 8) <> "NBDEVLAB" AndAlso My.Computer.Name <> "DESKTOP-DEV0003" AndAlso My.Computer.Name <> "NBDEVLAB6" AndAlso My.Computer.Name <> "DESKTOP-DEV0004" AndAlso My.Computer.Name <> "NBDEVPC4") OrElse My.Computer.Name = "QA-HOMOLOG") Then
            oProgramaFidelidadeAdministradoraBOLO(0).DsUrl = "https://pdv-api-stage.beblue.com.br"
        End If

        Dim ReuLO As New List(Of ResgateFidelidadeAdministradoraBO)
        If IcChamamadaDaUI Then
            ' No sale-id filter here; the rows are selected by the given row id and the note.
            ReuLO = Me._ResgateFidelidadeAdministradoraBP().Consultar(0, Contexto.CdPessoaUsuaria, 0, CdResgateFidelidadeAdministradora, "", CdTipoNF, NoNota, 0, 0, "", "", #12:00:00 AM#, #12:00:00 AM#)
        Else
            ReuLO = Me._ResgateFidelidadeAdministradoraBP()._consultar(0, Contexto.CdPessoaUsuaria, 0, CdResgateFidelidadeAdministradora, "", CdTipoNF, NoNota, 0, 0, "", "", #12:00:00 AM#, #12:00:00 AM#)
        End If
        If ReuLO Is Nothing Then
            Throw New Exception("Ao fazer a consultar na tabela ResgateFidelidadeAdministradora não foi possivel encontrar registro")
        End If
        If ReuLO Is Nothing Then
            Throw New Exception("Ao fazer a consultar na tabela ResgateFidelidadeAdministradora não foi possivel encontrar registro")
        End If

        Dim DsNomeDoTerminal As String = Me.ObterNomeDoPDV()
        Dim oEnviarJson As New EnviarJson
        Dim oBeblueRetorno As BeblueRetorno = Nothing

        For Each ReuBO As ResgateFidelidadeAdministradoraBO In ReuLO
            ' Logging goes through the accumulation logger, so these files share BeBlueAcumulo and
            ' BeBlueRetornoAcumulo with accumulation files and are named after the cashback row
            ' id.
            Me.SalvarArquivoDeAcumoloBeBlue(DsNomeDoTerminal, oBeBlue, Nothing, Nothing, Nothing, ReuBO.CdResgateFidelidadeAdministradora)
            ' An exception here stops the loop and leaves the remaining rows unchanged.
            oBeblueRetorno = oEnviarJson.Enviar(Of BeblueRetorno)(oBeBlue, "DELETE", Comum.BeBlue.DsChaveSistemaNaBeblue, oProgramaFidelidadeAdministradoraBOLO(0).DsUrl & "/sales/" & ReuBO.DsIdentificacaoVenda & "/payments/" & ReuBO.DsIdentificacaoRecebimento, Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueErro", Contexto.IdClienteBD, "BEBLUE", False)
            Me.SalvarArquivoDeAcumoloBeBlue(DsNomeDoTerminal, Nothing, Nothing, Nothing, oBeblueRetorno, ReuBO.CdResgateFidelidadeAdministradora)
            ReuBO.NoAndamento = 4
            ReuBO.DsIdentificacaoVenda = oBeblueRetorno.saleId
            ' On the UI path the connection is opened around ReuBO._alterar and closed in Finally
            ' even on failure; the other path calls _alterar without opening a connection itself.
            If IcChamamadaDaUI Then
                Try
                    Me.BDados.AbrirConexao()
                    ReuBO._alterar()

                Catch ex As Exception
                    Throw ex
                Finally
                    Me.BDados.FecharConexao()
                End Try
            Else
                ReuBO._alterar()
            End If
        Next
        Return oBeblueRetorno
    End Function

#Region "VERIFICACAO DE REGRAS"

    ''' <summary>
    ''' Returns True when every store rule passes and otherwise throws with a message naming the
    ''' rule, so the caller never sees False. The configuration list is indexed at 0 without a count
    ''' check.
    ''' </summary>
    Private Function _verificarRegraParaAcumulo(ByVal VlCompra As Decimal, ByVal NoNota As Integer, ByVal CPF As String, ByVal DtEmissao As Date) As Boolean
        Dim oProgramaFidelidadeAdministradoraBO As List(Of ProgramaFidelidadeAdministradoraBO) = Me._ProgramaFidelidadeAdministradoraBP().Consultar(0, 0, Contexto.CdPessoaUsuaria, 0, 0, "", "BEBLUE", 0)
        ' ConsultarRegraAcumulo selects how the note's allowed value is checked. With 2 it must
        ' equal the purchase exactly, so a purchase of 50.00 against an allowed 45.00 throws. With
        ' 1 it only has to be non-zero, and any other value skips the check.
        Dim QtNumeroDeAcumulosPermitidoNaLoja As Integer = Me._ParametroProgramaFidelidadeAdministradoraBP().ConsultarRegraAcumulo(Contexto.CdPessoaUsuaria, oProgramaFidelidadeAdministradoraBO(0).CdProgramaFidelidadeAdministradora)
        Dim VlPermitidoNaNotaSaida As Decimal = Me._NotaSaidaBP.ObterVlPermitidoPorNota(Contexto.CdPessoaUsuaria, 104, NoNota)
        If QtNumeroDeAcumulosPermitidoNaLoja = 2 Then
            ' Decimal.Parse(CStr(...)) round-trips VlCompra through current-culture text and gives
            ' back the same value.
            If VlPermitidoNaNotaSaida <> Decimal.Parse(CStr(VlCompra)) Then
                Throw New Exception("O valor da compra é : " & VlCompra & " e o valor permitido para acumulo é : " & VlPermitidoNaNotaSaida.ToString & " os mesmos estão diferente 'Acumulo não Permitido'")
            End If
        ElseIf QtNumeroDeAcumulosPermitidoNaLoja = 1 Then
            If VlPermitidoNaNotaSaida = 0 Then
                Throw New Exception("Não existe valor para acumular para a nota : " & NoNota)
            End If
        End If

        ' The True call counts the CPF's accumulations for the day and the False call for the
        ' month, both compared with >=. With a limit of 3 per day and 3 already counted, the
        ' fourth is refused.
        If Me._AcumuloFidelidadeAdministradoraBP().ObterAcumuloPorMesOuDiaPorCPF(ValidarCampo.RetirarMarcadores(CPF), DtEmissao, True) >= oProgramaFidelidadeAdministradoraBO(0).QtAcumuloPermitidoPorDia Then
            Throw New Exception("Não e permitido acumular por CPF mais que  : " & oProgramaFidelidadeAdministradoraBO(0).QtAcumuloPermitidoPorDia.ToString & " por dia")
        End If
        If Me._AcumuloFidelidadeAdministradoraBP().ObterAcumuloPorMesOuDiaPorCPF(ValidarCampo.RetirarMarcadores(CPF), DtEmissao, False) >= oProgramaFidelidadeAdministradoraBO(0).QtAcumuloPermitidoPorMes Then
            Throw New Exception("Não e permitido acumular por CPF mais que  : " & oProgramaFidelidadeAdministradoraBO(0).QtAcumuloPermitidoPorMes.ToString & " por mês")
        End If

        Dim oNotaSaidaBO As NotaSaidaBO = Me._NotaSaidaBP.Obter(Contexto.CdPessoaUsuaria, 104, NoNota)

        ' A note that cannot be found skips the item limit; with a maximum of 20, a note of 21
        ' items throws.
        If (Not oNotaSaidaBO Is Nothing) AndAlso oNotaSaidaBO.QtItensNota > oProgramaFidelidadeAdministradoraBO(0).QtMaximaDeItemPermitido Then
            Throw New Exception("não é permitir acumular nota que tenha mais que " & oProgramaFidelidadeAdministradoraBO(0).QtMaximaDeItemPermitido.ToString & " itens")
        End If

        Return True
    End Function

    ''' <summary>
    ''' Applies the same per-day and per-month limits from the configuration as the accumulation
    ''' rule. Here they apply to the count ObterRecebimentoBeBluePorMesOuDiaPorCPF returns for
    ''' cashback receipts. Returns True or throws.
    ''' </summary>
    Private Function _verificarRegraParaRecebimentoCashBack(ByVal NoNota As Integer, ByVal CPF As String, ByVal DtEmissao As Date) As Boolean
        Dim oProgramaFidelidadeAdministradoraBO As List(Of ProgramaFidelidadeAdministradoraBO) = Me._ProgramaFidelidadeAdministradoraBP().Consultar(0, 0, Contexto.CdPessoaUsuaria, 0, 0, "", "BEBLUE", 0)

        If Me._AcumuloFidelidadeAdministradoraBP().ObterRecebimentoBeBluePorMesOuDiaPorCPF(ValidarCampo.RetirarMarcadores(CPF), DtEmissao, True) >= oProgramaFidelidadeAdministradoraBO(0).QtAcumuloPermitidoPorDia Then
            Throw New Exception("Não e permitido recebimento cashback por CPF mais que : " & oProgramaFidelidadeAdministradoraBO(0).QtAcumuloPermitidoPorDia.ToString & " por dia")
        End If
        If Me._AcumuloFidelidadeAdministradoraBP().ObterRecebimentoBeBluePorMesOuDiaPorCPF(ValidarCampo.RetirarMarcadores(CPF), DtEmissao, False) >= oProgramaFidelidadeAdministradoraBO(0).QtAcumuloPermitidoPorMes Then
            Throw New Exception("Não e permitido recebimento cashback por CPF mais que  : " & oProgramaFidelidadeAdministradoraBO(0).QtAcumuloPermitidoPorMes.ToString & " por mês")
        End If

        Return True
    End Function

#End Region

#Region "Logs"

    ''' <summary>
    ''' Logs the sale-opening exchange under CAMIMHO_ARQUIVOS_COMUNS\PDV. A call with a request
    ''' object writes BeBlueInicioVenda\&lt;id&gt;.txt, first deleting any earlier file of that
    ''' name. A call with only the response appends to BeBlueRetornoInicioVenda\&lt;id&gt;.txt and
    ''' then moves it to ProcessamentoConcluidoInicioVenda. Every exception is logged through
    ''' LogErros and swallowed, so logging never stops a sale.
    ''' </summary>
    Private Sub SalvarArquivoDeInicioVendaBeBlue(ByVal DsIdentificadorTerminalTEF As String, ByVal BeBlue As Beblue, ByVal Payment As Payment, ByVal Info As Info, ByVal BeBlueRetorno As BeblueRetorno, ByVal CdAcumuloFidelidadeAdministradora As Integer)
        Dim Erros As New Text.StringBuilder
        Dim Caminho As String = String.Empty
        Try
            ' The request folder wins whenever any request object is given. With all four
            ' arguments Nothing, Caminho stays empty, CreateDirectory fails and the call only logs
            ' that error.
            If BeBlue IsNot Nothing OrElse Payment IsNot Nothing OrElse Info IsNot Nothing Then
                Caminho = Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueInicioVenda"
            ElseIf BeBlueRetorno IsNot Nothing Then
                Caminho = Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueRetornoInicioVenda"
            End If
            ' When the folder has just been created, the delete step is skipped because it holds
            ' nothing yet.
            If (Not My.Computer.FileSystem.DirectoryExists(Caminho)) Then
                My.Computer.FileSystem.CreateDirectory(Caminho)
            Else
                ' The loop runs only when the folder holds at least one file and then deletes the
                ' file for this id if present, so each request file holds only the latest request.
                If BeBlueRetorno Is Nothing Then

                    Dim dr As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueInicioVenda")
                    Dim fil As System.IO.FileInfo() = dr.GetFiles()
                    For Each file As System.IO.FileInfo In fil

                        If My.Computer.FileSystem.FileExists(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueInicioVenda\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt") Then
                            My.Computer.FileSystem.DeleteFile(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueInicioVenda\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt")
                            Exit For
                        End If
                    Next
                End If
            End If
            Dim Conteudo As String = String.Empty
            ' Only the first non-Nothing argument is serialized, in the order header, payment,
            ' info, response.
            If BeBlue IsNot Nothing Then
                Conteudo = JsonConvert.SerializeObject(BeBlue)
            ElseIf Payment IsNot Nothing Then
                Conteudo = JsonConvert.SerializeObject(Payment)
            ElseIf Info IsNot Nothing Then
                Conteudo = JsonConvert.SerializeObject(Info)
            ElseIf BeBlueRetorno IsNot Nothing Then
                Conteudo = JsonConvert.SerializeObject(BeBlueRetorno)
            End If

            ' Opens in append mode; request files were emptied by the delete above, so only
            ' response files can collect several lines.
            Dim Arquivo As New IO.StreamWriter(Caminho & "\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt", True)
            Arquivo.WriteLine(Conteudo)
            Arquivo.Flush()
            Arquivo.Dispose()

            ' Only response calls move their file out; request files stay in BeBlueInicioVenda.
            If BeBlueRetorno IsNot Nothing Then
                If Not My.Computer.FileSystem.DirectoryExists(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\ProcessamentoConcluidoInicioVenda") Then
                    My.Computer.FileSystem.CreateDirectory(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\ProcessamentoConcluidoInicioVenda")
                End If
                Dim di As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueRetornoInicioVenda")
                Dim fi As System.IO.FileInfo() = di.GetFiles()
                ' This body runs at most once and only checks that the folder is not empty. An
                ' existing done file is deleted and the move is skipped.
                For Each file As System.IO.FileInfo In fi

                    If My.Computer.FileSystem.FileExists(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\ProcessamentoConcluidoInicioVenda\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt") Then
                        My.Computer.FileSystem.DeleteFile(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\ProcessamentoConcluidoInicioVenda\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt")
                        Exit For
                    End If
                    My.Computer.FileSystem.MoveFile(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueRetornoInicioVenda\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt", Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\ProcessamentoConcluidoInicioVenda\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt")
                    Exit For
                Next

            End If

        Catch ex As Exception
            BriviLio.Valor.Comum.Log.LogErros.Escrever(My.Application.Log, ex, TraceEventType.Error, Contexto.IdClienteBD)
        End Try

    End Sub
    ''' <summary>
    ''' Writes the SMS request log with nothing deleted or moved. The file name is the event text,
    ''' which is the stripped CPF from SolicitarEnvioDoTokenViaSMSBeblue, plus a timestamp.
    ''' Exceptions are logged and swallowed.
    ''' </summary>
    Private Sub SalvarArquivoDeSolicitacaoBeBlueSMS(ByVal DsIdentificadorTerminalTEF As String, ByVal BeBlue As Beblue, ByVal Payment As Payment1, ByVal Info As Info, ByVal BeBlueRetorno As BeblueRetorno, ByVal DsTipoEventoBeblue As String)
        Dim Erros As New Text.StringBuilder
        Dim Caminho As String = String.Empty
        Try
            If BeBlue IsNot Nothing OrElse Payment IsNot Nothing OrElse Info IsNot Nothing Then
                Caminho = Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueEnvioDoTokenViaSMS"
            ElseIf BeBlueRetorno IsNot Nothing Then
                Caminho = Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueRetornoEnvioDoTokenViaSMS"
            End If
            If (Not My.Computer.FileSystem.DirectoryExists(Caminho)) Then
                My.Computer.FileSystem.CreateDirectory(Caminho)
            End If
            Dim Conteudo As String = String.Empty
            If BeBlue IsNot Nothing Then
                Conteudo = JsonConvert.SerializeObject(BeBlue)
            ElseIf Payment IsNot Nothing Then
                Conteudo = JsonConvert.SerializeObject(Payment)
            ElseIf Info IsNot Nothing Then
                Conteudo = JsonConvert.SerializeObject(Info)
            ElseIf BeBlueRetorno IsNot Nothing Then
                Conteudo = JsonConvert.SerializeObject(BeBlueRetorno)
            End If
            ' hh is the 12-hour clock, so calls at 02:05:09 and 14:05:09 on the same day get the
            ' same name and append to one file. Colons are replaced because Windows file names
            ' cannot hold them.
            Dim Arquivo As New IO.StreamWriter(Caminho & "\" & DsTipoEventoBeblue & " " & Format(Now, "dd-MM-yyyy hh:mm:ss").Replace(":", "-") & ".txt", True)
            Arquivo.WriteLine(Conteudo)
            Arquivo.Flush()
            Arquivo.Dispose()

        Catch ex As Exception
            BriviLio.Valor.Comum.Log.LogErros.Escrever(My.Application.Log, ex, TraceEventType.Error, Contexto.IdClienteBD)
        End Try

    End Sub
    ''' <summary>
    ''' Like the SMS request logger and using the same folders, but the terminal name also goes into
    ''' the file name, as "&lt;event&gt; &lt;terminal&gt; &lt;timestamp&gt;.txt".
    ''' </summary>
    Private Sub SalvarArquivoDePagamentoBeBlueSMS(ByVal DsIdentificadorTerminalTEF As String, ByVal BeBlue As Beblue, ByVal Payment As Payment1, ByVal Info As Info, ByVal BeBlueRetorno As BeblueRetorno, ByVal DsTipoEventoBeblue As String)
        Dim Erros As New Text.StringBuilder
        Dim Caminho As String = String.Empty
        Try
            If BeBlue IsNot Nothing OrElse Payment IsNot Nothing OrElse Info IsNot Nothing Then
                Caminho = Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueEnvioDoTokenViaSMS"
            ElseIf BeBlueRetorno IsNot Nothing Then
                Caminho = Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueRetornoEnvioDoTokenViaSMS"
            End If
            If (Not My.Computer.FileSystem.DirectoryExists(Caminho)) Then
                My.Computer.FileSystem.CreateDirectory(Caminho)
            End If
            Dim Conteudo As String = String.Empty
            If BeBlue IsNot Nothing Then
                Conteudo = JsonConvert.SerializeObject(BeBlue)
            ElseIf Payment IsNot Nothing Then
                Conteudo = JsonConvert.SerializeObject(Payment)
            ElseIf Info IsNot Nothing Then
                Conteudo = JsonConvert.SerializeObject(Info)
            ElseIf BeBlueRetorno IsNot Nothing Then
                Conteudo = JsonConvert.SerializeObject(BeBlueRetorno)
            End If
            Dim Arquivo As New IO.StreamWriter(Caminho & "\" & DsTipoEventoBeblue & " " & DsIdentificadorTerminalTEF & " " & Format(Now, "dd-MM-yyyy hh:mm:ss").Replace(":", "-") & ".txt", True)
            Arquivo.WriteLine(Conteudo)
            Arquivo.Flush()
            Arquivo.Dispose()

        Catch ex As Exception
            BriviLio.Valor.Comum.Log.LogErros.Escrever(My.Application.Log, ex, TraceEventType.Error, Contexto.IdClienteBD)
        End Try

    End Sub
    ''' <summary>
    ''' Logs a cashback payment exchange the same way as SalvarArquivoDeInicioVendaBeBlue, using
    ''' BeBlueInicioPagamento, BeBlueRetornoInicioPagamento and
    ''' ProcessamentoConcluidoInicioPagamento. The password is blanked while a payment is
    ''' serialized.
    ''' </summary>
    Private Sub SalvarArquivoDeInicioPagamentoBeBlue(ByVal DsIdentificadorTerminalTEF As String, ByVal BeBlue As Beblue, ByVal Payment As Payment1, ByVal Info As Info, ByVal BeBlueRetorno As BeblueRetorno, ByVal CdAcumuloFidelidadeAdministradora As Integer)
        Dim Erros As New Text.StringBuilder
        Dim Caminho As String = String.Empty
        Try
            If BeBlue IsNot Nothing OrElse Payment IsNot Nothing OrElse Info IsNot Nothing Then
                Caminho = Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueInicioPagamento"
            ElseIf BeBlueRetorno IsNot Nothing Then
                Caminho = Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueRetornoInicioPagamento"
            End If
            If (Not My.Computer.FileSystem.DirectoryExists(Caminho)) Then
                My.Computer.FileSystem.CreateDirectory(Caminho)
            Else
                If BeBlueRetorno Is Nothing Then

                    Dim dr As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueInicioPagamento")
                    Dim fil As System.IO.FileInfo() = dr.GetFiles()
                    For Each file As System.IO.FileInfo In fil

                        If My.Computer.FileSystem.FileExists(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueInicioPagamento\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt") Then
                            My.Computer.FileSystem.DeleteFile(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueInicioPagamento\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt")
                            Exit For
                        End If
                    Next
                End If
            End If
            Dim Conteudo As String = String.Empty
            If BeBlue IsNot Nothing Then
                Conteudo = JsonConvert.SerializeObject(BeBlue)
            ElseIf Payment IsNot Nothing Then
                ' The password is saved, cleared for serialization and put back in Finally. The
                ' payment object is sent after this call, so without the restore the request would
                ' go out with no password.
                Dim DsSenha As String = Nothing
                If Payment.credentials IsNot Nothing Then
                    DsSenha = Payment.credentials.password
                    Payment.credentials.password = Nothing
                End If
                Try
                    Conteudo = JsonConvert.SerializeObject(Payment)
                Finally
                    If Payment.credentials IsNot Nothing Then
                        Payment.credentials.password = DsSenha
                    End If
                End Try
            ElseIf Info IsNot Nothing Then
                Conteudo = JsonConvert.SerializeObject(Info)
            ElseIf BeBlueRetorno IsNot Nothing Then
                Conteudo = JsonConvert.SerializeObject(BeBlueRetorno)
            End If
            ' The file name is the row id passed in, which for the cashback methods is the new
            ' ResgateFidelidadeAdministradora id.
            Dim Arquivo As New IO.StreamWriter(Caminho & "\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt", True)
            Arquivo.WriteLine(Conteudo)
            Arquivo.Flush()
            Arquivo.Dispose()

            If BeBlueRetorno IsNot Nothing Then
                If Not My.Computer.FileSystem.DirectoryExists(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\ProcessamentoConcluidoInicioPagamento") Then
                    My.Computer.FileSystem.CreateDirectory(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\ProcessamentoConcluidoInicioPagamento")
                End If
                Dim di As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueRetornoInicioPagamento")
                Dim fi As System.IO.FileInfo() = di.GetFiles()
                ' When the done folder already has this id, that file is deleted and the move
                ' skipped, leaving the response in the Retorno folder. Trace: the first response
                ' is moved; the second deletes the done copy and stays; a third appends to that
                ' leftover file, now holding two responses, and is moved because the done file is
                ' gone.
                For Each file As System.IO.FileInfo In fi

                    If My.Computer.FileSystem.FileExists(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\ProcessamentoConcluidoInicioPagamento\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt") Then
                        My.Computer.FileSystem.DeleteFile(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\ProcessamentoConcluidoInicioPagamento\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt")
                        Exit For
                    End If
                    My.Computer.FileSystem.MoveFile(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueRetornoInicioPagamento\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt", Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\ProcessamentoConcluidoInicioPagamento\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt")
                    Exit For
                Next

            End If

        Catch ex As Exception
            BriviLio.Valor.Comum.Log.LogErros.Escrever(My.Application.Log, ex, TraceEventType.Error, Contexto.IdClienteBD)
        End Try

    End Sub
    ''' <summary>
    ''' Logs the closing PUT the same way, using BeBlueFinalizaPagamento,
    ''' BeBlueRetornoFinalizaPagamento and ProcessamentoConcluidoFinalizaPagamento; the request
    ''' object written is the sale header, which carries the info that is sent.
    ''' </summary>
    Private Sub SalvarArquivoDeFinalizaPagamentoBeBlue(ByVal DsIdentificadorTerminalTEF As String, ByVal BeBlue As Beblue, ByVal Payment As Payment1, ByVal Info As Info, ByVal BeBlueRetorno As BeblueRetorno, ByVal CdAcumuloFidelidadeAdministradora As Integer)
        Dim Erros As New Text.StringBuilder
        Dim Caminho As String = String.Empty
        Try
            If BeBlue IsNot Nothing OrElse Payment IsNot Nothing OrElse Info IsNot Nothing Then
                Caminho = Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueFinalizaPagamento"
            ElseIf BeBlueRetorno IsNot Nothing Then
                Caminho = Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueRetornoFinalizaPagamento"
            End If
            If (Not My.Computer.FileSystem.DirectoryExists(Caminho)) Then
                My.Computer.FileSystem.CreateDirectory(Caminho)
            Else
                If BeBlueRetorno Is Nothing Then

                    Dim dr As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueFinalizaPagamento")
                    Dim fil As System.IO.FileInfo() = dr.GetFiles()
                    For Each file As System.IO.FileInfo In fil
                        If My.Computer.FileSystem.FileExists(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueFinalizaPagamento\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt") Then
                            My.Computer.FileSystem.DeleteFile(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueFinalizaPagamento\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt")
                            Exit For
                        End If
                    Next
                End If
            End If
            Dim Conteudo As String = String.Empty
            If BeBlue IsNot Nothing Then
                Conteudo = JsonConvert.SerializeObject(BeBlue)
            ElseIf Payment IsNot Nothing Then
                Conteudo = JsonConvert.SerializeObject(Payment)
            ElseIf Info IsNot Nothing Then
                Conteudo = JsonConvert.SerializeObject(Info)
            ElseIf BeBlueRetorno IsNot Nothing Then
                Conteudo = JsonConvert.SerializeObject(BeBlueRetorno)
            End If
            Dim Arquivo As New IO.StreamWriter(Caminho & "\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt", True)
            Arquivo.WriteLine(Conteudo)
            Arquivo.Flush()
            Arquivo.Dispose()

            If BeBlueRetorno IsNot Nothing Then
                If Not My.Computer.FileSystem.DirectoryExists(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\ProcessamentoConcluidoFinalizaPagamento") Then
                    My.Computer.FileSystem.CreateDirectory(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\ProcessamentoConcluidoFinalizaPagamento")
                End If
                Dim di As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueRetornoFinalizaPagamento")
                Dim fi As System.IO.FileInfo() = di.GetFiles()
                For Each file As System.IO.FileInfo In fi

                    ' Same delete-and-skip behaviour as the payment logger when a done file
                    ' already exists for this id.
                    If My.Computer.FileSystem.FileExists(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\ProcessamentoConcluidoFinalizaPagamento\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt") Then
                        My.Computer.FileSystem.DeleteFile(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\ProcessamentoConcluidoFinalizaPagamento\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt")
                        Exit For
                    End If
                    My.Computer.FileSystem.MoveFile(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueRetornoFinalizaPagamento\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt", Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\ProcessamentoConcluidoFinalizaPagamento\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt")
                    Exit For
                Next

            End If

        Catch ex As Exception
            BriviLio.Valor.Comum.Log.LogErros.Escrever(My.Application.Log, ex, TraceEventType.Error, Contexto.IdClienteBD)
        End Try

    End Sub
    ''' <summary>
    ''' Logs accumulation and cancellation exchanges. Requests go to BeBlueAcumulo\&lt;id&gt;.txt,
    ''' and responses are appended to BeBlueRetornoAcumulo\&lt;id&gt;.txt and moved to
    ''' ProcessamentoConcluidoAcumulo. Any response file that stays in BeBlueRetornoAcumulo is
    ''' picked up by ReprocessarAcumuloQueEstaoNaPastaRetornoBeblue.
    ''' </summary>
    Private Sub SalvarArquivoDeAcumoloBeBlue(ByVal DsIdentificadorTerminalTEF As String, ByVal BeBlue As Beblue, ByVal Payment As Payment, ByVal Info As Info, ByVal BeBlueRetorno As BeblueRetorno, ByVal CdAcumuloFidelidadeAdministradora As Integer)
        Dim Erros As New Text.StringBuilder
        Dim Caminho As String = String.Empty
        Try
            If BeBlue IsNot Nothing OrElse Payment IsNot Nothing OrElse Info IsNot Nothing Then
                Caminho = Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueAcumulo"
            ElseIf BeBlueRetorno IsNot Nothing Then
                Caminho = Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueRetornoAcumulo"
            End If
            If (Not My.Computer.FileSystem.DirectoryExists(Caminho)) Then
                My.Computer.FileSystem.CreateDirectory(Caminho)
            Else
                ' Deletes the previous request file for this id, so repeated sends for the same
                ' row keep only the latest body.
                If BeBlueRetorno Is Nothing Then

                    Dim dr As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueAcumulo")
                    Dim fil As System.IO.FileInfo() = dr.GetFiles()
                    For Each file As System.IO.FileInfo In fil

                        If My.Computer.FileSystem.FileExists(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueAcumulo\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt") Then
                            My.Computer.FileSystem.DeleteFile(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueAcumulo\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt")
                            Exit For
                        End If
                    Next
                End If
            End If
            Dim Conteudo As String = String.Empty
            If BeBlue IsNot Nothing Then
                Conteudo = JsonConvert.SerializeObject(BeBlue)
            ElseIf Payment IsNot Nothing Then
                Conteudo = JsonConvert.SerializeObject(Payment)
            ElseIf Info IsNot Nothing Then
                Conteudo = JsonConvert.SerializeObject(Info)
            ElseIf BeBlueRetorno IsNot Nothing Then
                Conteudo = JsonConvert.SerializeObject(BeBlueRetorno)
            End If
            Dim Arquivo As New IO.StreamWriter(Caminho & "\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt", True)
            Arquivo.WriteLine(Conteudo)
            Arquivo.Flush()
            Arquivo.Dispose()

            If BeBlueRetorno IsNot Nothing Then
                If Not My.Computer.FileSystem.DirectoryExists(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\ProcessamentoConcluidoAcumulo") Then
                    My.Computer.FileSystem.CreateDirectory(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\ProcessamentoConcluidoAcumulo")
                End If
                Dim di As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueRetornoAcumulo")
                Dim fi As System.IO.FileInfo() = di.GetFiles()
                ' This loop body runs at most once and only checks that the folder holds a file;
                ' it always acts on the file named after this id. If ProcessamentoConcluidoAcumulo
                ' already has a file of that name, that file is deleted and the new response is
                ' moved in its place.
                For Each file As System.IO.FileInfo In fi

                    If My.Computer.FileSystem.FileExists(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\ProcessamentoConcluidoAcumulo\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt") Then
                        My.Computer.FileSystem.DeleteFile(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\ProcessamentoConcluidoAcumulo\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt")
                        My.Computer.FileSystem.MoveFile(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueRetornoAcumulo\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt", Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\ProcessamentoConcluidoAcumulo\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt")
                        Exit For
                    End If
                    My.Computer.FileSystem.MoveFile(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\BeBlueRetornoAcumulo\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt", Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\PDV\ProcessamentoConcluidoAcumulo\" & CdAcumuloFidelidadeAdministradora.ToString & ".txt")
                    Exit For
                Next

            End If

        Catch ex As Exception
            BriviLio.Valor.Comum.Log.LogErros.Escrever(My.Application.Log, ex, TraceEventType.Error, Contexto.IdClienteBD)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Terminal label made of the upper-cased machine name, a dash and the drive C serial, e.g.
    ''' "CAIXA01-12345", or "CAIXA01--1" when the drive is not ready.
    ''' </summary>
    Private Function ObterNomeDoPDV() As String
        Return My.Computer.Name.ToUpper & "-" & Me.ObterNumeroDoSerieHd("C")
    End Function

    ''' <summary>
    ''' Reads the volume serial through the Scripting.FileSystemObject COM object. A negative serial
    ''' is made positive with Math.Abs, so -12345 becomes "12345", and a drive that is not ready
    ''' gives "-1". The number is converted to text on return.
    ''' </summary>
    Private Function ObterNumeroDoSerieHd(ByVal Drive As String) As String
        Dim SerialNumber_Out As String

        Dim MProps As Object = Nothing
        Dim Obj As Object = Nothing

        ' CreateObject binds at run time, so GetDrive, IsReady and SerialNumber are resolved only
        ' when they are called.
        MProps = CreateObject("Scripting.FileSystemObject")

        ' An empty drive letter falls back to the drive name GetDriveName reports; this class only
        ' passes "C".
        If Drive <> "" Then
            Obj = MProps.GetDrive(Drive)
        Else
            Obj = MProps.GetDrive(MProps.GetDriveName())
        End If

        With Obj
            If .IsReady Then
                SerialNumber_Out = Math.Abs(.SerialNumber)
            Else
                SerialNumber_Out = -1
            End If
        End With

        Return SerialNumber_Out

    End Function

End Class
