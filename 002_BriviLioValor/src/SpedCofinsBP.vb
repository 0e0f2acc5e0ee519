' Holds the shared state for building a tax file whose records are grouped into blocks 0, A, C, D,
' F, M, 1 and 9. That state is a database object, the current user, one integer counter per record
' code and a line total per block. A constructor sets the database object and user once. The
' private factory functions then pass them unchanged to every helper business object they create,
' so the stock, kardex, entry-note, person, PIS and Cofins calculation and daily-closing helpers
' all work against the same BancoDeDados. Progress is exposed through three events, and
' acessoPermitido gates operations by method name, throwing for any name it does not list.
Imports BriviLio.Valor.Comum

Partial Public Class SpedCofinsBP

    ''' <summary>
    ''' Set only by the constructors, then read through BDados and handed to every helper the
    ''' factory functions build.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As UsuarioVO

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
    
    ''' <summary>
    ''' Blocks parameterless construction, so callers must use a constructor that supplies the
    ''' module and user, and an instance never exists without them.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe EmpresaUsuariaBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Builds a new BancoDeDados for the given module and passes an empty second argument in every
    ''' case. Only the eleven listed modules are handled. Any other module value matches no Case and
    ''' leaves _BDados as Nothing, while _usuarioVO is still stored. The ByRef parameters are only
    ''' read, so the caller's variables keep their values.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Contabil
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Contabil, "")
            Case Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")
            Case Enumerador.ModuloSistema.GestaoDocumental
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.GestaoDocumental, "")
            Case Enumerador.ModuloSistema.ServicoFiscal
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ServicoFiscal, "")
            Case Enumerador.ModuloSistema.Folha
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Folha, "")
            Case Enumerador.ModuloSistema.Comercial
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Comercial, "")
            Case Enumerador.ModuloSistema.Estoque
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Estoque, "")

            Case Enumerador.ModuloSistema.NotaFiscalEletronica
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NotaFiscalEletronica, "")
            Case Enumerador.ModuloSistema.CTeEletronico
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CTeEletronico, "")
            Case Enumerador.ModuloSistema.Patrimonio
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Patrimonio, "")
            Case Enumerador.ModuloSistema.Manutencao
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Manutencao, "")
        End Select

        ' Stored whatever module was given, including one that matched no Case above.
        _usuarioVO = UsuarioVO

    End Sub
    ''' <summary>
    ''' Lets code inside the assembly reuse a BancoDeDados object it already holds instead of
    ''' building one per module, so this instance, its helpers and the caller all share that same
    ''' object.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Raised for overall progress; subscribers receive the arguments fixed by the
    ''' AndamentoSpedFiscalEventHandler delegate type.
    ''' </summary>
    Public Event AndamentoSpedFiscal As AndamentoSpedFiscalEventHandler

    ''' <summary>
    ''' Each factory call returns a fresh helper rather than a cached one, built from the same
    ''' BDados and usuarioVO. Calling one twice therefore gives two separate objects that share a
    ''' single database object and user.
    ''' </summary>
    Private Function _estoqueBP() As EstoqueBP
        Return New EstoqueBP(BDados, usuarioVO)
    End Function
    Private Function _kardexBP() As KardexBP
        Return New KardexBP(BDados, usuarioVO)
    End Function
    Private Function _notaEntradaBP() As NotaEntradaBP
        Return New NotaEntradaBP(BDados, usuarioVO)
    End Function
    Private Function _PessoaBP() As PessoaBP
        Return New PessoaBP(BDados, usuarioVO)
    End Function

    ''' <summary>
    ''' The PIS and Cofins calculation helpers follow the same pattern, each built per call from
    ''' this instance's database object and user.
    ''' </summary>
    Private Function _ApuracaoPISBP() As ApuracaoPISBP
        Return New ApuracaoPISBP(BDados, usuarioVO)
    End Function

    Private Function _ApuracaoCofinsBP() As ApuracaoCofinsBP
        Return New ApuracaoCofinsBP(BDados, usuarioVO)
    End Function
    Private Function _fechamentoDiarioBP() As FechamentoDiarioBP
        Return New FechamentoDiarioBP(BDados, usuarioVO)
    End Function

    Private NoLeiaute As Integer

    ' Variaveis para Bloco 0   
    Private CanceladoExportacao As Boolean
    ''' <summary>
    ''' Starts as Nothing because no New is given, so a list must be assigned before any item is
    ''' added.
    ''' </summary>
    Private ListConexaoEmpresasBO As List(Of Controlador.ConexaoBO)
    Private DsConexaoMatriz As String = ""


    ''' <summary>
    ''' One counter per record code, each starting at zero as Integer fields do. The QtLinhasBloco
    ''' field that closes each group holds the line total for that block.
    ''' </summary>
    Private QtRegistro0000 As Integer
    Private QtRegistro0001 As Integer
    Private QtRegistro0100 As Integer
    Private QtRegistro0110 As Integer
    Private QtRegistro0111 As Integer
    Private QtRegistro0140 As Integer
    Private QtRegistro0150 As Integer
    Private QtRegistro0190 As Integer
    Private QtRegistro0200 As Integer
    Private QtRegistro0205 As Integer
    Private QtRegistro0206 As Integer
    Private QtRegistro0208 As Integer
    Private QtRegistro0400 As Integer
    Private QtRegistro0450 As Integer
    Private QtRegistro0500 As Integer
    Private QtRegistro0600 As Integer
    Private QtRegistro0990 As Integer
    Private QtLinhasBloco0 As Integer

    ' Variaveis para Bloco A
    Private QtRegistroA001 As Integer
    ''' <summary>
    ''' The same counter pattern repeats for blocks A, C, D, F and M, with each group's
    ''' QtLinhasBloco field holding that block's total.
    ''' </summary>
    Private QtRegistroA010 As Integer
    Private QtRegistroA100 As Integer
    Private QtRegistroA110 As Integer
    Private QtRegistroA111 As Integer
    Private QtRegistroA120 As Integer
    Private QtRegistroA170 As Integer
    Private QtRegistroA990 As Integer
    Private QtLinhasBlocoA As Integer

    ' Variaveis para Bloco C
    Private QtRegistroC001 As Integer
    Private QtRegistroC010 As Integer
    Private QtRegistroC100 As Integer
    Private QtRegistroC110 As Integer
    Private QtRegistroC111 As Integer
    Private QtRegistroC120 As Integer
    Private QtRegistroC170 As Integer
    Private QtRegistroC175 As Integer
    Private QtRegistroC180 As Integer
    Private QtRegistroC181 As Integer
    Private QtRegistroC185 As Integer
    Private QtRegistroC188 As Integer
    Private QtRegistroC190 As Integer
    Private QtRegistroC191 As Integer
    Private QtRegistroC195 As Integer
    Private QtRegistroC198 As Integer
    Private QtRegistroC199 As Integer
    Private QtRegistroC380 As Integer
    Private QtRegistroC381 As Integer
    Private QtRegistroC385 As Integer
    Private QtRegistroC395 As Integer
    Private QtRegistroC396 As Integer
    Private QtRegistroC400 As Integer
    Private QtRegistroC405 As Integer
    Private QtRegistroC481 As Integer
    Private QtRegistroC485 As Integer
    Private QtRegistroC489 As Integer
    Private QtRegistroC490 As Integer
    Private QtRegistroC491 As Integer
    Private QtRegistroC495 As Integer
    Private QtRegistroC499 As Integer
    Private QtRegistroC500 As Integer
    Private QtRegistroC501 As Integer
    Private QtRegistroC505 As Integer
    Private QtRegistroC509 As Integer
    Private QtRegistroC600 As Integer
    Private QtRegistroC601 As Integer
    Private QtRegistroC605 As Integer
    Private QtRegistroC609 As Integer
    Private QtRegistroC990 As Integer
    Private QtLinhasBlocoC As Integer

    ' Variaveis para Bloco D
    Private QtRegistroD001 As Integer
    Private QtRegistroD010 As Integer
    Private QtRegistroD100 As Integer
    Private QtRegistroD101 As Integer
    Private QtRegistroD105 As Integer
    Private QtRegistroD111 As Integer
    Private QtRegistroD190 As Integer
    Private QtRegistroD200 As Integer
    Private QtRegistroD201 As Integer
    Private QtRegistroD205 As Integer
    Private QtRegistroD209 As Integer
    Private QtRegistroD300 As Integer
    Private QtRegistroD309 As Integer
    Private QtRegistroD350 As Integer
    Private QtRegistroD359 As Integer
    Private QtRegistroD500 As Integer
    Private QtRegistroD501 As Integer
    Private QtRegistroD505 As Integer
    Private QtRegistroD509 As Integer
    Private QtRegistroD600 As Integer
    Private QtRegistroD601 As Integer
    Private QtRegistroD605 As Integer
    Private QtRegistroD609 As Integer
    Private QtRegistroD990 As Integer
    Private QtLinhasBlocoD As Integer

    ' Variaveis para Bloco F
    Private QtRegistroF001 As Integer
    Private QtRegistroF010 As Integer
    Private QtRegistroF100 As Integer
    Private QtRegistroF111 As Integer
    Private QtRegistroF120 As Integer
    Private QtRegistroF129 As Integer
    Private QtRegistroF130 As Integer
    Private QtRegistroF139 As Integer
    Private QtRegistroF150 As Integer
    Private QtRegistroF200 As Integer
    Private QtRegistroF205 As Integer
    Private QtRegistroF210 As Integer
    Private QtRegistroF211 As Integer
    Private QtRegistroF500 As Integer
    Private QtRegistroF509 As Integer
    Private QtRegistroF510 As Integer
    Private QtRegistroF519 As Integer
    Private QtRegistroF525 As Integer
    Private QtRegistroF550 As Integer
    Private QtRegistroF559 As Integer
    Private QtRegistroF560 As Integer
    Private QtRegistroF569 As Integer
    Private QtRegistroF600 As Integer
    Private QtRegistroF700 As Integer
    Private QtRegistroF800 As Integer
    Private QtRegistroF990 As Integer
    Private QtLinhasBlocoF As Integer

    ' Variaveis para Bloco M  
    Private QtRegistroM001 As Integer
    Private QtRegistroM100 As Integer
    Private QtRegistroM105 As Integer
    Private QtRegistroM110 As Integer
    Private QtRegistroM200 As Integer
    Private QtRegistroM205 As Integer
    Private QtRegistroM210 As Integer
    Private QtRegistroM211 As Integer
    Private QtRegistroM220 As Integer
    Private QtRegistroM230 As Integer
    Private QtRegistroM300 As Integer
    Private QtRegistroM350 As Integer
    Private QtRegistroM400 As Integer
    Private QtRegistroM410 As Integer
    Private QtRegistroM500 As Integer
    Private QtRegistroM505 As Integer
    Private QtRegistroM510 As Integer
    Private QtRegistroM600 As Integer
    Private QtRegistroM605 As Integer
    Private QtRegistroM610 As Integer
    Private QtRegistroM611 As Integer
    Private QtRegistroM620 As Integer
    Private QtRegistroM630 As Integer
    Private QtRegistroM700 As Integer
    Private QtRegistroM800 As Integer
    Private QtRegistroM810 As Integer
    Private QtRegistroM990 As Integer
    Private QtLinhasBlocoM As Integer

    ' Variaveis para Bloco 1  
    Private QtRegistro1001 As Integer
    Private QtRegistro1100 As Integer
    Private QtRegistro1500 As Integer
    ''' <summary>
    ''' Declaring 1300 after 1500 has no effect on behaviour, since each counter is an independent
    ''' field.
    ''' </summary>
    Private QtRegistro1300 As Integer
    Private QtRegistro1310 As Integer
    Private QtRegistro1320 As Integer
    Private QtRegistro1350 As Integer
    Private QtRegistro1360 As Integer
    Private QtRegistro1370 As Integer
    Private QtRegistro1900 As Integer
    Private QtRegistro1990 As Integer

    ' Variaveis para Bloco 9  
    Private QtRegistro9001 As Integer
    Private QtRegistro9900 As Integer
    Private QtRegistro9990 As Integer
    Private QtRegistro9999 As Integer

    ''' <summary>
    ''' The line totals for blocks 1 and 9 are declared after the block 9 counters rather than at
    ''' the end of their own groups.
    ''' </summary>
    Private QtLinhasBloco1 As Integer
    Private QtLinhasBloco9 As Integer

    ''' <summary>
    ''' Finer-grained progress events, one per record and one per record detail, with arguments
    ''' fixed by their handler delegate types.
    ''' </summary>
    Public Event AndamentoRegistro As AndamentoRegistroEventHandler
    Public Event AndamentoDetalheRegistro As AndamentoDetalheRegistroEventHandler

    ''' <summary>
    ''' With no As clause the function returns Object, which compiles only with Option Strict Off,
    ''' and the value it holds is a boxed Boolean.
    ''' </summary>
    Private Function acessoPermitido(ByVal dsMetodo As String)
        Dim PermitidoAcesso As Boolean = False

        ' The user lookup runs before the method name is checked, so any exception it raises
        ' surfaces even when the name is valid.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        ' String matching follows Option Compare. Under the default Binary setting it is
        ' case-sensitive, so "consultar" would fall through to Case Else.
        Select Case dsMetodo
            Case "Consultar"
                PermitidoAcesso = True

            Case "Incluir"
                PermitidoAcesso = True

            Case "Alterar"
                PermitidoAcesso = True

            Case "Excluir"
                PermitidoAcesso = True

            Case "Imprimir"
                PermitidoAcesso = True

            Case Else
                ' Example: dsMetodo "Exportar" throws with the message "O usuário não tem
                ' permissão para modulo: Exportar procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo: {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        ' Every path that reaches this line has set True, so callers see either True or an
        ' exception, never False.
        Return PermitidoAcesso

    End Function


End Class
