' Supplies the shared state for SpedFiscalBP. This includes a BancoDeDados chosen from the system
' module, the current user, per-record counters grouped by block (0, B, C, D, E, G, H, K, 1 and
' 9), a cancellation flag and progress events. A constructor must receive either a module or an
' existing BancoDeDados, because the parameterless one always throws. The private factory
' functions build a new collaborating BP object on each call, passing this instance's database and
' user. _acessoPermitido checks a method name against a fixed list before work proceeds.
Imports BriviLio.Valor.Comum

Partial Public Class SpedFiscalBP

#Region "Atributos"

    ''' <summary>
    ''' Set only by the constructors. With the module constructor, it stays Nothing when the module
    ''' matches none of the listed cases.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As UsuarioVO

    Public Event AndamentoSpedFiscal As AndamentoSpedFiscalEventHandler
    Private _idConexaoCarregada As Integer

    'Declaração da Exportação dos Comandos na Tabela 0001 - Bloco 0
    Private QtRegistro0000 As Integer
    ''' <summary>
    ''' Counters for each block 0 record type. As Integer fields, they start at zero in every new
    ''' instance until assigned.
    ''' </summary>
    Private QtRegistro0001 As Integer
    Private QtRegistro0005 As Integer
    Private QtRegistro0100 As Integer
    Private QtRegistro0140 As Integer
    Private QtRegistro0150 As Integer
    Private QtRegistro0175 As Integer
    Private QtRegistro0190 As Integer
    Private QtRegistro0200 As Integer
    Private QtRegistro0205 As Integer
    Private QtRegistro0206 As Integer
    Private QtRegistro0450 As Integer
    Private QtRegistro0460 As Integer
    Private QtRegistro0990 As Integer
    Private QtLinhasBloco0 As Integer

    ''' <summary>
    ''' Block B counters; block B has only an opening and a closing counter here.
    ''' </summary>
    Private QtRegistroB001 As Integer
    Private QtRegistroB990 As Integer

    Private QtRegistroC001 As Integer
    Private QtRegistroC100 As Integer
    Private QtRegistroC110 As Integer
    Private QtRegistroC113 As Integer
    Private QtRegistroC114 As Integer
    Private QtRegistroC140 As Integer
    Private QtRegistroC141 As Integer
    Private QtRegistroC170 As Integer
    Private QtRegistroC171 As Integer
    Private QtRegistroC176 As Integer
    Private QtRegistroC180 As Integer
    Private QtRegistroC185 As Integer
    Private QtRegistroC190 As Integer
    Private QtRegistroC195 As Integer
    Private QtRegistroC197 As Integer
    Private QtRegistroC300 As Integer
    Private QtRegistroC310 As Integer
    Private QtRegistroC320 As Integer
    Private QtRegistroC321 As Integer
    Private QtRegistroC400 As Integer
    Private QtRegistroC405 As Integer
    Private QtRegistroC410 As Integer
    Private QtRegistroC420 As Integer
    Private QtRegistroC425 As Integer
    Private QtRegistroC460 As Integer
    Private QtRegistroC470 As Integer
    Private QtRegistroC490 As Integer
    Private QtRegistroC495 As Integer
    Private QtRegistroC500 As Integer
    Private QtRegistroC590 As Integer

    Private QtRegistroC990 As Integer
    Private QtLinhasBlocoC As Integer

    Private QtRegistroD001 As Integer
    Private QtRegistroD100 As Integer
    Private QtRegistroD190 As Integer
    Private QtRegistroD500 As Integer
    Private QtRegistroD590 As Integer
    Private QtRegistroD990 As Integer
    Private QtLinhasBlocoD As Integer

    ''' <summary>
    ''' Block E counters; E100, E110 and E116 sit apart from the E200 and E210 group.
    ''' </summary>
    Private QtRegistroE001 As Integer
    Private QtRegistroE100 As Integer
    Private QtRegistroE110 As Integer
    Private QtRegistroE116 As Integer

    Private QtRegistroE200 As Integer
    Private QtRegistroE210 As Integer
    Private QtRegistroE990 As Integer
    Private QtLinhasBlocoE As Integer


    Private QtRegistroG001 As Integer
    Private QtRegistroG990 As Integer
    Private QtLinhasBlocoG As Integer

    Private QtRegistroH001 As Integer
    Private QtRegistroH005 As Integer
    Private QtRegistroH010 As Integer
    Private QtRegistroH030 As Integer
    Private QtRegistroH990 As Integer
    Private QtLinhasBlocoH As Integer

    Private QtRegistroK001 As Integer
    Private QtRegistroK990 As Integer
    Private QtLinhasBlocoK As Integer

    'Declaração de Variaveis Registros Bloco 1 
    Private QtRegistro1001 As Integer 'Abertura do Bloco 1
    ''' <summary>
    ''' Bloco 1 counters, kept in three groups: 1010 to 1255, 1300 to 1370, and 1600 with the 1990
    ''' closing.
    ''' </summary>
    Private QtRegistro1010 As Integer
    Private QtRegistro1250 As Integer
    Private QtRegistro1255 As Integer

    Private QtRegistro1300 As Integer
    Private QtRegistro1310 As Integer
    Private QtRegistro1320 As Integer
    Private QtRegistro1350 As Integer
    Private QtRegistro1360 As Integer
    Private QtRegistro1370 As Integer

    Private QtRegistro1600 As Integer
    Private QtRegistro1990 As Integer
    Private QtLinhasBloco1 As Integer

    Private QtRegistro9001 As Integer 'Abertura do Bloco 9
    Private QtRegistro9900 As Integer 'Registros do Arquivo
    Private QtRegistro9990 As Integer
    Private QtRegistro9999 As Integer
    Private QtLinhasBloco9 As Integer

    ' Variaveis de Controle de CANCELAMENTO
    Private Cancelamento As Boolean
    ''' <summary>
    ''' Raised for overall record progress; AndamentoDetalheRegistro on the next line carries
    ''' finer-grained detail.
    ''' </summary>
    Public Event AndamentoRegistro As AndamentoRegistroEventHandler
    Public Event AndamentoDetalheRegistro As AndamentoDetalheRegistroEventHandler


#End Region

#Region "Construtor"

    ''' <summary>
    ''' Always throws ContrutorBPSemModuloException, so no instance can exist without a database
    ''' connection and a user.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe EmpresaUsuariaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Maps the module to a new BancoDeDados, passing the same enum value and an empty second
    ''' argument. For example, ModuloSistema.ESTOQUE yields New BancoDeDados(ESTOQUE, ""). A module
    ''' outside the listed cases leaves _BDados as Nothing but still stores the user.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.RH
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.RH, "")
            Case Enumerador.ModuloSistema.ETA
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ETA, "")
            Case Enumerador.ModuloSistema.EMAIL
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.EMAIL, "")
            Case Enumerador.ModuloSistema.INADIMPLENCIA
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.INADIMPLENCIA, "")
            Case Enumerador.ModuloSistema.ESTOQUE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ESTOQUE, "")
            Case Enumerador.ModuloSistema.FINANCEIRO
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.FINANCEIRO, "")
            Case Enumerador.ModuloSistema.CDF
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CDF, "")
            Case Enumerador.ModuloSistema.BDEPS
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.BDEPS, "")
            Case Enumerador.ModuloSistema.WS_DISTRIBUIDOR
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.WS_DISTRIBUIDOR, "")
            Case Enumerador.ModuloSistema.WS_FORNECEDOR
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.WS_FORNECEDOR, "")
            Case Enumerador.ModuloSistema.WS_CLIENTE_EMP
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.WS_CLIENTE_EMP, "")
        End Select

        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already holds, so this object and the caller share one
    ''' database object. Friend limits it to code in the same assembly.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)

        _BDados = BDados
        _usuarioVO = UsuarioVO

    End Sub


#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Exposes the stored database object itself, which the factory functions below pass on to each
    ''' BP they create.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Builds a new EstoqueBP on every call, with no caching. Two calls give two instances that
    ''' share the same BancoDeDados and user.
    ''' </summary>
    Private Function _estoqueBP() As EstoqueBP
        Return (New EstoqueBP(BDados, usuarioVO))
    End Function


    ''' <summary>
    ''' Follows the same pattern as _estoqueBP, producing a fresh KardexBP tied to this object's
    ''' database and user.
    ''' </summary>
    Private Function _kardexBP() As KardexBP
        Return (New KardexBP(BDados, usuarioVO))

    End Function

    Private Function _notaEntradaBP() As NotaEntradaBP
        Return (New NotaEntradaBP(BDados, usuarioVO))

    End Function

    Private Function _PessoaBP() As PessoaBP
        Return (New PessoaBP(BDados, usuarioVO))

    End Function

    ''' <summary>
    ''' Returns a new FechamentoDiarioBP on each call, sharing BDados and usuarioVO like the other
    ''' factories.
    ''' </summary>
    Private Function _fechamentoDiarioBP() As FechamentoDiarioBP
        Return (New FechamentoDiarioBP(BDados, usuarioVO))

    End Function

#Region "Métodos"

    ''' <summary>
    ''' Returns True only for "Consultar", "Incluir", "Alterar", "Excluir" and "Imprimir"; any other
    ''' name throws instead of returning False. For example, "Imprimir" gives True, while
    ''' "Relatorio" raises ErroGenericoException.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim resultado As Boolean = False

        ' Runs before the name is checked, so an exception from Contexto._obterUsuario surfaces
        ' even for an allowed method name.
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' Conferindo Acesso para Leitura de Produto
        Select Case dsMetodo
            Case "Consultar"
                resultado = True

            Case "Incluir"
                resultado = True
            Case "Alterar"
                resultado = True
            Case "Excluir"
                resultado = True
            Case "Imprimir"
                resultado = True
            Case Else
                ' The name is joined to the support text first, and then the whole string fills
                ' placeholder {0}.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select

        ' Reached only through one of the five allowed cases, so the value returned here is True.
        Return (resultado)
    End Function



#End Region


End Class
