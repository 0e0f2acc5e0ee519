' Holds the program's session state in Shared fields: company, cash register, user, database and
' connection identifiers, plus business objects loaded for the current user. Each Obter* sub
' builds a business-process object from the module and the user, then stores what it returns in
' the matching field, where the property exposes it. Limpar puts most of this state back to
' defaults. _obterUsuario checks credentials against the database and caches the user, reading it
' again after 30 minutes or when the company, user or NmEmpresa no longer match.
' ObterConfiguracaoDeConexaoComOBancoDeDados picks a database by module and pulls the server and
' catalog out of its connection string.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

''' <summary>
''' Every member is Shared, so all callers in the process read and overwrite the same single set of
''' values. An instance of Contexto holds no data of its own.
''' </summary>
Public Class Contexto
    ''' <summary>
    ''' Starts as Nothing. It is filled by ObterEmpresaUsuariaBO or by the property setter, and
    ''' Limpar clears it.
    ''' </summary>
    Private Shared _EmpresaUsuariaBO As EmpresaUsuariaBO = Nothing
    Private Shared _ParametroBO As ParametroBO = Nothing
    Private Shared _cdEmpresa As Integer
    Private Shared _nmEmpresa As String
    Private Shared _cdPessoaUsuaria As Integer
    Private Shared _cdCaixa As Integer
    Private Shared _noSequencial As Integer
    Private Shared _dtCaixa As Date
    Private Shared _nota As Integer
    Private Shared _cdFuncionario As Integer
    Private Shared _cdSituacao As Integer
    Private Shared _noCNPJ As String
    Private Shared _nmFantasiaCliente As String
    Private Shared _IdConexao As Integer
    Private Shared _noTipoBD As Integer
    Private Shared _dsSerie As String
    Private Shared _dsCPF As String
    Private Shared _IdClienteBD As Integer
    Private Shared _IdServicoWeb As Integer
    Private Shared _cdAutomacaoBomba As Integer
    Private Shared _cdUsuario As Integer
    Private Shared _nmUsuario As String
    Private Shared _nmFuncionario As String
    Private Shared _dsInstanciaBancoDeDados As String
    Private Shared _dsInstanciaSevidorBancoDeDados As String
    ''' <summary>
    ''' Time of the last successful credential check in _obterUsuario, which compares against it for
    ''' the 30-minute refresh. The cache-hit branch never updates it, so the window counts from the
    ''' last real database check and not from the last use.
    ''' </summary>
    Private Shared _hrDaUltimaConsulta As DateTime
    Private Shared _DsCriptoSenha As String
    Private Shared _noInterface As Integer
    Private Shared _noModuloSistema As String
    Private Shared _idBD As Integer
    Private Shared _ParametroProgramaFidelidadeBO As ParametroProgramaFidelidadeBO
    Private Shared _ParametroTerminalTEFBO As ParametroTerminalTEFBO
    ''' <summary>
    ''' Cached user for _obterUsuario, where Nothing means the next call does a full lookup.
    ''' ObterUsuarioBO also overwrites it directly with the result of UsuarioBP.Obter.
    ''' </summary>
    Private Shared _UsuarioBO As UsuarioBO
    Private Shared _CertificadoBO As CertificadoBO
    Private Shared _ListComputadorBO As List(Of ComputadorBO)
    Private Shared _AutomacaoBombaBO As AutomacaoBombaBO
    Private Shared _ParametroBoletoBO As ParametroBoletoBO
    Private Shared _ParametroPortalClienteBO As ParametroPortalClienteBO
    Private Shared _ParametroSpedPisCofinsBO As ParametroSpedPisCofinsBO
    Private Shared _listMenuTWCBO As List(Of MenuTWCBO)
    Private Shared _IcNaoGerarGrupoPartilhaICMSUFDestino As Boolean
    Private Shared _qtMinutoSincronizacao As Integer

    Public Shared Property CdEmpresa() As Integer
        Get
            Return _cdEmpresa
        End Get
        Set(ByVal v As Integer)
            _cdEmpresa = v
        End Set
    End Property

    Public Shared Property NmEmpresa() As String
        Get
            Return _nmEmpresa
        End Get
        Set(ByVal v As String)
            _nmEmpresa = v
        End Set
    End Property

    Public Shared Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal v As Integer)
            _cdPessoaUsuaria = v
        End Set
    End Property

    Public Shared Property CdCaixa() As Integer
        Get
            Return _cdCaixa
        End Get
        Set(ByVal v As Integer)
            _cdCaixa = v
        End Set
    End Property

    Public Shared Property NoSequencial() As Integer
        Get
            Return _noSequencial
        End Get
        Set(ByVal v As Integer)
            _noSequencial = v
        End Set
    End Property

    Public Shared Property DtCaixa() As Date
        Get
            Return _dtCaixa
        End Get
        Set(ByVal v As Date)
            _dtCaixa = v
        End Set
    End Property

    ''' <summary>
    ''' NoNota is backed by _nota, not by a field named after the property.
    ''' </summary>
    Public Shared Property NoNota() As Integer
        Get
            Return _nota
        End Get
        Set(ByVal v As Integer)
            _nota = v
        End Set
    End Property

    Public Shared Property CdFuncionario() As Integer
        Get
            Return _cdFuncionario
        End Get
        Set(ByVal v As Integer)
            _cdFuncionario = v
        End Set
    End Property

    Public Shared Property CdSituacao() As Integer
        Get
            Return _cdSituacao
        End Get
        Set(ByVal v As Integer)
            _cdSituacao = v
        End Set
    End Property

    Public Shared Property NoCNPJ() As String
        Get
            Return _noCNPJ
        End Get
        Set(ByVal v As String)
            _noCNPJ = v
        End Set
    End Property

    Public Shared Property NmFantasiaCliente() As String
        Get
            Return _nmFantasiaCliente
        End Get
        Set(ByVal v As String)
            _nmFantasiaCliente = v
        End Set
    End Property

    Public Shared Property IdConexao() As Integer
        Get
            Return _IdConexao
        End Get
        Set(ByVal value As Integer)
            _IdConexao = value
        End Set
    End Property

    Public Shared Property NoTipoBD() As Integer
        Get
            Return _noTipoBD
        End Get
        Set(ByVal value As Integer)
            _noTipoBD = value
        End Set
    End Property

    Public Shared Property DsSerie() As String
        Get
            Return _dsSerie
        End Get
        Set(ByVal value As String)
            _dsSerie = value
        End Set
    End Property

    Public Shared Property DsCPF() As String
        Get
            Return _dsCPF
        End Get
        Set(ByVal value As String)
            _dsCPF = value
        End Set
    End Property

    Public Shared Property IdClienteBD() As Integer
        Get
            Return _IdClienteBD
        End Get
        Set(ByVal value As Integer)
            _IdClienteBD = value
        End Set
    End Property

    Public Shared Property IdServicoWeb() As Integer
        Get
            Return _IdServicoWeb
        End Get
        Set(ByVal value As Integer)
            _IdServicoWeb = value
        End Set
    End Property

    Public Shared Property cdAutomacaoBomba As Integer
        Get
            Return _cdAutomacaoBomba
        End Get
        Set(ByVal value As Integer)
            _cdAutomacaoBomba = value
        End Set
    End Property

    Public Shared Property CdUsuario() As Integer
        Get
            Return _cdUsuario
        End Get
        Set(ByVal value As Integer)
            _cdUsuario = value
        End Set
    End Property

    Public Shared Property NmUsuario() As String
        Get
            Return _nmUsuario
        End Get
        Set(ByVal value As String)
            _nmUsuario = value
        End Set
    End Property
    Public Shared Property NmFuncionario() As String
        Get
            Return _nmFuncionario
        End Get
        Set(ByVal value As String)
            _nmFuncionario = value
        End Set
    End Property
    Public Shared Property DsInstanciaBancoDeDados() As String
        Get
            Return _dsInstanciaBancoDeDados
        End Get
        Set(ByVal value As String)
            _dsInstanciaBancoDeDados = value
        End Set
    End Property
    ''' <summary>
    ''' The backing field is spelled _dsInstanciaSevidorBancoDeDados, so a search for the property's
    ''' spelling will not find it.
    ''' </summary>
    Public Shared Property DsInstanciaServidorBancoDeDados() As String
        Get
            Return _dsInstanciaSevidorBancoDeDados
        End Get
        Set(ByVal value As String)
            _dsInstanciaSevidorBancoDeDados = value
        End Set
    End Property
    Public Shared Property HrDaUltimaConsulta() As DateTime
        Get
            Return _hrDaUltimaConsulta
        End Get
        Set(ByVal value As DateTime)
            _hrDaUltimaConsulta = value
        End Set
    End Property

    Public Shared Property DsCriptoSenha() As String
        Get
            Return _DsCriptoSenha
        End Get
        Set(ByVal value As String)
            _DsCriptoSenha = value
        End Set
    End Property

    Public Shared Property NoInterface() As Integer
        Get
            Return _noInterface
        End Get
        Set(ByVal value As Integer)
            _noInterface = value
        End Set
    End Property

    Public Shared Property NoModuloSistema() As String
        Get
            Return _noModuloSistema
        End Get
        Set(ByVal value As String)
            _noModuloSistema = value
        End Set
    End Property

    Public Shared Property IdBD() As Integer
        Get
            Return _idBD
        End Get
        Set(ByVal value As Integer)
            _idBD = value
        End Set
    End Property

    Public Shared Property EmpresaUsuariaBO() As EmpresaUsuariaBO
        Get
            Return _EmpresaUsuariaBO
        End Get
        Set(ByVal value As EmpresaUsuariaBO)
            _EmpresaUsuariaBO = value
        End Set
    End Property

    Public Shared Property ParametroBO() As ParametroBO
        Get
            Return _ParametroBO
        End Get
        Set(ByVal value As ParametroBO)
            _ParametroBO = value
        End Set
    End Property

    Public Shared Property ParametroProgramaFidelidadeBO() As ParametroProgramaFidelidadeBO
        Get
            Return _ParametroProgramaFidelidadeBO
        End Get
        Set(ByVal value As ParametroProgramaFidelidadeBO)
            _ParametroProgramaFidelidadeBO = value
        End Set
    End Property

    Public Shared Property ParametroTerminalTEFBO() As ParametroTerminalTEFBO
        Get
            Return _ParametroTerminalTEFBO
        End Get
        Set(ByVal value As ParametroTerminalTEFBO)
            _ParametroTerminalTEFBO = value
        End Set
    End Property

    Public Shared Property UsuarioBO() As UsuarioBO
        Get
            Return _UsuarioBO
        End Get
        Set(ByVal value As UsuarioBO)
            _UsuarioBO = value
        End Set
    End Property

    Public Shared Property CertificadoBO() As CertificadoBO
        Get
            Return _CertificadoBO
        End Get
        Set(ByVal value As CertificadoBO)
            _CertificadoBO = value
        End Set
    End Property

    Public Shared Property ListComputadorBO() As List(Of ComputadorBO)
        Get
            Return _ListComputadorBO
        End Get
        Set(ByVal value As List(Of ComputadorBO))
            _ListComputadorBO = value
        End Set
    End Property

    Public Shared Property AutomacaoBombaBO() As AutomacaoBombaBO
        Get
            Return _AutomacaoBombaBO
        End Get
        Set(ByVal value As AutomacaoBombaBO)
            _AutomacaoBombaBO = value
        End Set
    End Property

    Public Shared Property ParametroBoletoBO() As ParametroBoletoBO
        Get
            Return _ParametroBoletoBO
        End Get
        Set(ByVal value As ParametroBoletoBO)
            _ParametroBoletoBO = value
        End Set
    End Property

    Public Shared Property ParametroPortalClienteBO() As ParametroPortalClienteBO
        Get
            Return _ParametroPortalClienteBO
        End Get
        Set(ByVal value As ParametroPortalClienteBO)
            _ParametroPortalClienteBO = value
        End Set
    End Property

    Public Shared Property ParametroSpedPisCofinsBO() As ParametroSpedPisCofinsBO
        Get
            Return _ParametroSpedPisCofinsBO
        End Get
        Set(ByVal value As ParametroSpedPisCofinsBO)
            _ParametroSpedPisCofinsBO = value
        End Set
    End Property

    Public Shared Property ListMenuTWCBO() As List(Of MenuTWCBO)
        Get
            Return _listMenuTWCBO
        End Get
        Set(ByVal value As List(Of MenuTWCBO))
            _listMenuTWCBO = value
        End Set
    End Property

    Public Shared Property IcNaoGerarGrupoPartilhaICMSUFDestino As Boolean
        Get
            Return _IcNaoGerarGrupoPartilhaICMSUFDestino
        End Get
        Set(value As Boolean)
            _IcNaoGerarGrupoPartilhaICMSUFDestino = value
        End Set
    End Property

    Public Shared Property QtMinutoSincronizacao As Integer
        Get
            Return _qtMinutoSincronizacao
        End Get
        Set(value As Integer)
            _qtMinutoSincronizacao = value
        End Set
    End Property

    ''' <summary>
    ''' Resets the session after use. _ParametroBO, _ParametroTerminalTEFBO,
    ''' _ParametroSpedPisCofinsBO, _listMenuTWCBO and _qtMinutoSincronizacao are not listed here, so
    ''' they keep their values across a Limpar.
    ''' </summary>
    Public Shared Sub Limpar()
        ' Nothing assigned to a value type gives its default: 0 for Integer, Date.MinValue for
        ' Date, False for Boolean. String fields are set to String.Empty instead of Nothing, so
        ' readers get "" after a reset.
        _cdEmpresa = Nothing
        _nmEmpresa = String.Empty
        _cdPessoaUsuaria = Nothing
        _cdCaixa = Nothing
        _noSequencial = Nothing
        _idBD = Nothing
        _dtCaixa = Nothing
        _nota = Nothing
        _cdFuncionario = Nothing
        _cdSituacao = Nothing
        _noCNPJ = String.Empty
        _nmFantasiaCliente = String.Empty
        _IdConexao = Nothing
        _noTipoBD = Nothing
        _dsSerie = String.Empty
        _dsCPF = String.Empty
        _IdClienteBD = Nothing
        _IdServicoWeb = Nothing
        _cdAutomacaoBomba = Nothing
        _cdUsuario = Nothing
        _nmUsuario = String.Empty
        _nmFuncionario = String.Empty
        _dsInstanciaBancoDeDados = String.Empty
        _dsInstanciaSevidorBancoDeDados = String.Empty
        _hrDaUltimaConsulta = Nothing
        _DsCriptoSenha = String.Empty
        _noInterface = Nothing
        _noModuloSistema = String.Empty
        ' Clearing _UsuarioBO sends the next _obterUsuario call through its first branch, which is
        ' a full lookup and password check.
        _EmpresaUsuariaBO = Nothing
        _ParametroProgramaFidelidadeBO = Nothing
        _UsuarioBO = Nothing
        _CertificadoBO = Nothing
        _ListComputadorBO = Nothing
        _AutomacaoBombaBO = Nothing
        _ParametroBoletoBO = Nothing
        _ParametroPortalClienteBO = Nothing
        _IcNaoGerarGrupoPartilhaICMSUFDestino = Nothing
    End Sub

    ''' <summary>
    ''' Returns the authenticated user and picks one of four branches. With nothing cached it does a
    ''' lookup. It looks the user up again if more than 30 minutes have passed, or if the cached
    ''' user's company or code, or NmEmpresa, no longer matches the shared values. Otherwise it
    ''' returns the cache. Every lookup branch throws LoginException on an unknown user or a wrong
    ''' password. It also records the check time and sets CdUsuario, NmUsuario and NmEmpresa.
    ''' </summary>
    Friend Shared Function _obterUsuario(UsuarioVO As UsuarioVO, BDados As BancoDeDados) As UsuarioBO

        ' First branch: no user is cached yet, for example after startup or after Limpar.
        If _UsuarioBO Is Nothing Then

            Dim UsuarioBP As New UsuarioBO(BDados)

            ' A name that is all digits is sent as the user code with an empty name. Example:
            ' "123" calls _obter(BDados, CdPessoaUsuaria, "", 123), and "ana" calls _obter(BDados,
            ' CdPessoaUsuaria, "ana", 0).
            If IsNumeric(UsuarioVO.NmUsuario) Then
                _UsuarioBO = UsuarioBP._obter(BDados, CdPessoaUsuaria, "", CInt(UsuarioVO.NmUsuario))
            Else
                _UsuarioBO = UsuarioBP._obter(BDados, CdPessoaUsuaria, UsuarioVO.NmUsuario, 0)
            End If

            If _UsuarioBO Is Nothing Then
                ' An unknown user and a wrong password raise the same message, so the caller
                ' cannot tell which one failed.
                Throw New LoginException("Usuário ou Senha Inválida")
            ElseIf Not _UsuarioBO.DsCriptoSenha.ToUpper = UsuarioVO.DsSenha.ToUpper Then
                ' Both stored and given passwords are upper-cased before the comparison, so case
                ' is ignored. The cache is cleared before throwing, so a failed check leaves no
                ' user behind and the next call starts at the first branch again.
                _UsuarioBO = Nothing
                Throw New LoginException("Usuário ou Senha Inválida")
            Else
                ' The timestamp is set only here, after a successful match, so a failed attempt
                ' never extends the 30-minute window.
                HrDaUltimaConsulta = DateTime.Now
            End If

            ' NmEmpresa is copied from NmFantasiaCliente. The third branch then sees a match until
            ' NmFantasiaCliente is changed, and that change forces a new lookup.
            CdUsuario = UsuarioBP.CdUsuario
            NmUsuario = UsuarioVO.NmUsuario
            NmEmpresa = NmFantasiaCliente

            Return _UsuarioBO

        ElseIf Math.Abs(DateDiff(DateInterval.Minute, HrDaUltimaConsulta, DateTime.Now)) > 30 Then

            ' Second branch: a user is cached and more than 30 whole minutes have passed since
            ' HrDaUltimaConsulta. Example: a last check at 10:00 refreshes at 10:31 (31 > 30) but
            ' not at 10:30. Math.Abs makes a last-check time in the future count as well.
            Dim UsuarioBP As New UsuarioBO(BDados)

            If IsNumeric(UsuarioVO.NmUsuario) Then
                _UsuarioBO = UsuarioBP._obter(BDados, CdPessoaUsuaria, "", CInt(UsuarioVO.NmUsuario))
            Else
                _UsuarioBO = UsuarioBP._obter(BDados, CdPessoaUsuaria, UsuarioVO.NmUsuario, 0)
            End If

            If _UsuarioBO Is Nothing Then
                Throw New LoginException("Usuário ou Senha Inválida")
            ElseIf Not _UsuarioBO.DsCriptoSenha.ToUpper = UsuarioVO.DsSenha.ToUpper Then
                _UsuarioBO = Nothing
                Throw New LoginException("Usuário ou Senha Inválida")
            Else
                HrDaUltimaConsulta = DateTime.Now
            End If

            ' Here CdUsuario and NmUsuario are taken from the user just loaded from the database.
            CdUsuario = _UsuarioBO.CdUsuario
            NmUsuario = _UsuarioBO.NmUsuario
            NmEmpresa = NmFantasiaCliente

            Return _UsuarioBO

        ElseIf Not _UsuarioBO.CdPessoaUsuaria = CdPessoaUsuaria Or
               Not _UsuarioBO.CdUsuario = CdUsuario Or
               Not NmEmpresa = NmFantasiaCliente Then

            ' Third branch: still inside 30 minutes, but the cached user's CdPessoaUsuaria or
            ' CdUsuario differs from the shared value, or NmEmpresa differs from
            ' NmFantasiaCliente. Or evaluates all three comparisons without short-circuit, and any
            ' one mismatch forces a lookup.
            Dim UsuarioBP As New UsuarioBO(BDados)

            If IsNumeric(UsuarioVO.NmUsuario) Then
                _UsuarioBO = UsuarioBP._obter(BDados, CdPessoaUsuaria, "", CInt(UsuarioVO.NmUsuario))
            Else
                _UsuarioBO = UsuarioBP._obter(BDados, CdPessoaUsuaria, UsuarioVO.NmUsuario, 0)
            End If

            If _UsuarioBO Is Nothing Then
                Throw New LoginException("Usuário ou Senha Inválida")
            ElseIf Not _UsuarioBO.DsCriptoSenha.ToUpper = UsuarioVO.DsSenha.ToUpper Then
                _UsuarioBO = Nothing
                Throw New LoginException("Usuário ou Senha Inválida")
            Else
                HrDaUltimaConsulta = DateTime.Now
            End If

            ' In this branch CdUsuario and NmUsuario come from the UsuarioVO argument, not from
            ' the loaded user.
            CdUsuario = UsuarioVO.CdUsuario
            NmUsuario = UsuarioVO.NmUsuario
            NmEmpresa = NmFantasiaCliente

            Return _UsuarioBO

        Else

            ' Cache hit: no database access and no password comparison. The UsuarioVO argument is
            ' not consulted at all.
            Return _UsuarioBO

        End If


    End Function

    ''' <summary>
    ''' Unlike the other loaders it passes no CdPessoaUsuaria, and ParametroBP.Obter is called
    ''' without arguments.
    ''' </summary>
    Public Shared Sub ObterParametroBO(ByRef ModuloSistema As ModuloSistema,
                                       ByRef UsuarioVO As UsuarioVO)

        Dim ParametroBP As ParametroBP = New ParametroBP(ModuloSistema, UsuarioVO)
        _ParametroBO = ParametroBP.Obter()

    End Sub

    ''' <summary>
    ''' Each loader below follows the same pattern. It builds a business-process object from
    ''' ModuloSistema and UsuarioVO and replaces the Shared field with whatever Obter or Consultar
    ''' returns, Nothing included. The ByRef arguments are only read, never assigned.
    ''' </summary>
    Public Shared Sub ObterParametroProgramaFidelidadeBO(ByRef ModuloSistema As ModuloSistema,
                                       ByRef UsuarioVO As UsuarioVO,
                                       ByRef CdPessoaUsuaria As Integer)

        Dim ParametroProgramaFidelidadeBP As ParametroProgramaFidelidadeBP = New ParametroProgramaFidelidadeBP(ModuloSistema, UsuarioVO)
        _ParametroProgramaFidelidadeBO = ParametroProgramaFidelidadeBP.Obter(CdPessoaUsuaria)

    End Sub

    Public Shared Sub ObterEmpresaUsuariaBO(ByRef ModuloSistema As ModuloSistema,
                                       ByRef UsuarioVO As UsuarioVO,
                                       ByRef CdPessoaUsuaria As Integer)

        Dim EmpresaUsuariaBP As EmpresaUsuariaBP = New EmpresaUsuariaBP(ModuloSistema, UsuarioVO)
        _EmpresaUsuariaBO = EmpresaUsuariaBP.Obter(CdPessoaUsuaria)

    End Sub

    Public Shared Sub ObterUsuarioBO(ByRef ModuloSistema As ModuloSistema,
                                       ByRef UsuarioVO As UsuarioVO,
                                       ByRef CdPessoaUsuaria As Integer)

        Dim UsuarioBP As New UsuarioBP(ModuloSistema, UsuarioVO)
        ' Looks up by the user code carried in UsuarioVO. It replaces the user cached by
        ' _obterUsuario but leaves HrDaUltimaConsulta alone, so the 30-minute window keeps its
        ' previous start.
        _UsuarioBO = UsuarioBP.Obter(CdPessoaUsuaria, UsuarioVO.CdUsuario)

    End Sub

    Public Shared Sub ObterComputadorBO(ByRef ModuloSistema As ModuloSistema,
                                         ByRef UsuarioVO As UsuarioVO,
                                         ByRef CdPessoaUsuaria As Integer,
                                         ByRef NmComputador As String,
                                         ByRef DsSerie As String)
        Dim ComputadorBP As ComputadorBP = New ComputadorBP(ModuloSistema, UsuarioVO)
        ' Stores a list, not a single object. The last two arguments are always passed as 0.
        _ListComputadorBO = ComputadorBP.Consultar(CdPessoaUsuaria, NmComputador, DsSerie, 0, 0)
    End Sub
    Public Shared Sub ObterCertificadoBO(ByRef ModuloSistema As ModuloSistema,
                                         ByRef UsuarioVO As UsuarioVO,
                                         ByRef CdPessoaUsuaria As Integer,
                                         ByRef NmComputador As String,
                                         ByRef DsSerie As String)
        Dim CertificadoBP As CertificadoBP = New CertificadoBP(ModuloSistema, UsuarioVO)
        ' The certificate is chosen by company, computer name and serie together.
        _CertificadoBO = CertificadoBP.ObterCertificado(CdPessoaUsuaria, NmComputador, DsSerie)
    End Sub

    Public Shared Sub ObterAutomacaoBombaBO(ByRef ModuloSistema As ModuloSistema,
                                         ByRef UsuarioVO As UsuarioVO,
                                         ByRef CdPessoaUsuaria As Integer)

        Dim AutomacaoBombaBP As AutomacaoBombaBP = New AutomacaoBombaBP(ModuloSistema, UsuarioVO)
        ' The first argument is always passed as 0, with the company code second.
        _AutomacaoBombaBO = AutomacaoBombaBP.Obter(0, CdPessoaUsuaria)
    End Sub

    Public Shared Sub ObterParametroBoletoBO(ByRef ModuloSistema As ModuloSistema,
                                             ByRef UsuarioVO As UsuarioVO,
                                             ByRef CdPessoaUsuaria As Integer)

        Dim ParametroBoletoBP As ParametroBoletoBP = New ParametroBoletoBP(ModuloSistema, UsuarioVO)
        _ParametroBoletoBO = ParametroBoletoBP.Obter(CdPessoaUsuaria)

    End Sub

    Public Shared Sub ObterParametroPortalClienteBO(ByRef ModuloSistema As ModuloSistema,
                                             ByRef UsuarioVO As UsuarioVO,
                                             ByRef CdPessoaUsuaria As Integer)

        Dim ParametroPortalClienteBP As ParametroPortalClienteBP = New ParametroPortalClienteBP(ModuloSistema, UsuarioVO)
        _ParametroPortalClienteBO = ParametroPortalClienteBP.Obter(CdPessoaUsuaria)

    End Sub

    Public Shared Sub ObterParametroSpedPisCofinsBO(ByRef ModuloSistema As ModuloSistema,
                                             ByRef UsuarioVO As UsuarioVO,
                                             ByRef CdPessoaUsuaria As Integer)

        Dim ParametroSpedPisCofinsBP As ParametroSpedPisCofinsBP = New ParametroSpedPisCofinsBP(ModuloSistema, UsuarioVO)
        _ParametroSpedPisCofinsBO = ParametroSpedPisCofinsBP.Obter(CdPessoaUsuaria)

    End Sub

    Public Shared Sub ObterParametroTerminalTEFBO(ByRef ModuloSistema As ModuloSistema,
                                                  ByRef UsuarioVO As UsuarioVO,
                                                  ByRef CdPessoaUsuaria As Integer)

        Dim ParametroTerminalTEFBP As ParametroTerminalTEFBP = New ParametroTerminalTEFBP(ModuloSistema, UsuarioVO)
        _ParametroTerminalTEFBO = ParametroTerminalTEFBP.Obter(CdPessoaUsuaria)

    End Sub

    Public Shared Sub ObterMenuTWCBO(ByRef ModuloSistema As ModuloSistema,
                                         ByRef UsuarioVO As UsuarioVO,
                                         ByRef CdPessoaUsuaria As Integer)
        Dim MenuTWCBP As MenuTWCBP = New MenuTWCBP(ModuloSistema, UsuarioVO)
        ' Called with fixed values 0 and 1 around the company code. The result list replaces any
        ' menu previously loaded.
        _listMenuTWCBO = MenuTWCBP.Consultar(0, CdPessoaUsuaria, 1)
    End Sub

    ''' <summary>
    ''' Each of the five recognised modules builds a BancoDeDados for that same module with an empty
    ''' second argument.
    ''' </summary>
    Public Shared Function ObterConfiguracaoDeConexaoComOBancoDeDados(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO) As VO.ConexaoBancoDeDadosVO
        Dim BDados As BancoDeDados = Nothing
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.ValorLo
                BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorLo, "")
            Case Enumerador.ModuloSistema.ValorTr
                BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorTr, "")
            Case Enumerador.ModuloSistema.ValorREST
                BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorREST, "")
            Case Enumerador.ModuloSistema.ValorSBO
                BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorSBO, "")
            Case Enumerador.ModuloSistema.Valor5
                BDados = New BancoDeDados(Enumerador.ModuloSistema.Valor5, "")
        End Select

        ' A module outside the five cases leaves BDados as Nothing. _ObterConexão then throws a
        ' NullReferenceException when it reads _BDados.Conexao.
        Return _ObterConexão(BDados)
    End Function
    ''' <summary>
    ''' Fills a ConexaoBancoDeDadosVO from the server and catalog found in the connection string of
    ''' the given database object. The user name and password are then set apart from that string.
    ''' </summary>
    Public Shared Function _ObterConexão(ByVal _BDados As BancoDeDados) As Comum.VO.ConexaoBancoDeDadosVO
        Dim ConexaoBancoDeDadosVO As New Comum.VO.ConexaoBancoDeDadosVO
        Dim _string As String = _BDados.Conexao.ConnectionString
        ' The whole string is upper-cased before splitting, so keys match regardless of case, but
        ' the values come out upper-cased too. Example: "Data Source=srv\inst;Initial
        ' Catalog=loja" gives Nm_Servidor "SRV\INST" and Nm_BancoDeDados "LOJA".
        Dim aConfigAtual As String() = _string.ToUpper.Split(";")
        For i As Integer = 0 To aConfigAtual.Length - 1
            ' Only dado(1) is used, so a value that itself contains "=" is cut at that sign.
            Dim dado As String() = aConfigAtual(i).Split("=")
            ' Parts are not trimmed before StartsWith, so a part with a leading space, such as ";
            ' Initial Catalog=x", is not recognised. Other spellings such as "Server=" are not
            ' recognised either, and those VO fields then keep their defaults.
            If aConfigAtual(i).StartsWith("DATA SOURCE") Then
                ConexaoBancoDeDadosVO.Nm_Servidor = dado(1).Trim()
            ElseIf aConfigAtual(i).StartsWith("INITIAL CATALOG") Then
                ConexaoBancoDeDadosVO.Nm_BancoDeDados = dado(1).Trim()
            End If
        Next

        ' The user name and password are fixed assignments here and are not read from the
        ' connection string.
        ConexaoBancoDeDadosVO.Nm_Usuario = "sValor5"
        ConexaoBancoDeDadosVO.Ds_Senha = "SENHA_DO_BANCO"

        Return ConexaoBancoDeDadosVO
    End Function

End Class
