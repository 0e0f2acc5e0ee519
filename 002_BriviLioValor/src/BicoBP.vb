' Business layer for Bico records. It checks access, calls an IBicoDAL obtained from
' FabricaDeDados, and turns each DbDataReader row into a BicoBO. A null column becomes 0,
' String.Empty, False, Byte.MinValue or Date.MinValue instead of throwing. Public methods open the
' shared BancoDeDados and close it in Finally. The Friend and underscore helpers leave the
' connection alone, so they can run in the middle of a larger operation such as the responsibility
' handover. Multi-record writes and the handover run inside a RequiresNew TransactionScope, so an
' exception before Complete leaves that scope uncommitted. Every BicoBO, RespBicoBO and sibling BP
' created here receives the same BancoDeDados object.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

''' <summary>
''' One instance holds a BancoDeDados and a UsuarioVO for its whole life, and every method reuses
''' them, so the instance stays tied to the module chosen at construction. Public methods open the
''' connection at their start and call FecharConexao in Finally. The connection is therefore closed
''' again when the call returns, whether it succeeded or threw. Keep this in mind when one public
''' method calls another, because the inner call closes the connection too.
''' </summary>
Public Class BicoBP

    ''' <summary>
    ''' Objeto de acesso ao banco de dados
    ''' </summary>
    ''' <remarks></remarks>
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Objeto de sessão do usuário
    ''' </summary>
    ''' <remarks></remarks>
    Private _usuarioVO As UsuarioVO

    Public Event AndamentoBico(ByVal DsAndamento As String)

    ''' <summary>
    ''' Construtor padrão
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Construction without a ModuloSistema is refused outright. With no module there is no way
        ' to choose which BancoDeDados to build, so every usable instance comes from one of the
        ' other two constructors.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe BicoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Construtor para a classe de negócios
    ''' </summary>
    ''' <param name="NoModuloSistema">Codigo do modulo do sistema</param>
    ''' <param name="UsuarioVO">Objeto de sessão do usuário</param>
    ''' <remarks></remarks>
    Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As UsuarioVO)

        ' Each listed module builds a BancoDeDados for that same module, with an empty string as
        ' the second argument. There is no Case Else, so a module value not listed here leaves
        ' _BDados as Nothing. Every later call that goes through BDados then fails with a null
        ' reference, so only the listed modules yield a working instance.
        Select Case NoModuloSistema
            Case ModuloSistema.ValorPosSitef
                _BDados = New BancoDeDados(ModuloSistema.ValorPosSitef, "")
            Case ModuloSistema.ClienteVendas
                _BDados = New BancoDeDados(ModuloSistema.ClienteVendas, "")
            Case ModuloSistema.CCBrasil
                _BDados = New BancoDeDados(ModuloSistema.CCBrasil, "")
            Case ModuloSistema.CCLegal
                _BDados = New BancoDeDados(ModuloSistema.CCLegal, "")
            Case ModuloSistema.Automacao
                _BDados = New BancoDeDados(ModuloSistema.Automacao, "")
            Case ModuloSistema.ValorBackup
                _BDados = New BancoDeDados(ModuloSistema.ValorBackup, "")
            Case ModuloSistema.Posto
                _BDados = New BancoDeDados(ModuloSistema.Posto, "")
            Case ModuloSistema.Portaria
                _BDados = New BancoDeDados(ModuloSistema.Portaria, "")
            Case ModuloSistema.ValorMobile
                _BDados = New BancoDeDados(ModuloSistema.ValorMobile, "")
            Case ModuloSistema.Fidelidade
                _BDados = New BancoDeDados(ModuloSistema.Fidelidade, "")
            Case ModuloSistema.Provento
                _BDados = New BancoDeDados(ModuloSistema.Provento, "")
            Case ModuloSistema.AtualizacaoPAF
                _BDados = New BancoDeDados(ModuloSistema.AtualizacaoPAF, "")
        End Select

        ' Kept for the access checks and for the child BPs; it is not read anywhere else in this
        ' class.
        _usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Friend constructor for code in the same assembly that already owns a BancoDeDados. The new
    ''' BicoBP reuses that object instead of building one for a module, so its queries run on the
    ''' caller's connection. Its public methods still call FecharConexao in Finally, which closes
    ''' that shared connection too. Code that must keep the connection open should call the Friend,
    ''' connection-neutral helpers instead.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Read-only access to the shared BancoDeDados. All methods go through this property, so the
    ''' object they use is always the one fixed at construction.
    ''' </summary>
    ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Private _idConexaoCarregada As Integer

    ''' <summary>
    ''' [BO][Bico] Consultar os dados com os vários parâmetros
    ''' </summary>
    ''' <param name="CdBico"></param>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="CdBomba">Código da Bomba</param>
    ''' <param name="NmProduto">Nome do Produto</param>
    ''' <param name="NoTipoControleResponsabilidade">Tipo de Controle de Responsabilidade</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
#Region "Public Function Consultar(ByVal CdPessoaUsuaria As Integer ) as List(Of BicoBO) "
    ''' <summary>
    ''' Returns every Bico row that IBicoDAL._consultar matches for the given filters. The defaults
    ''' (0, empty string, and -1 for IcBicoAtivo) go to the DAL unchanged, and the DAL decides how
    ''' each one filters; this method adds no filtering of its own. No match gives an empty list,
    ''' never Nothing. Because the connection is closed in Finally, callers that need it to stay
    ''' open should use the Friend _consultar instead.
    ''' </summary>
    Public Function Consultar(
        Optional ByVal CdBico As Byte = 0,
        Optional ByVal CdPessoaUsuaria As Integer = 0,
        Optional ByVal CdBomba As Integer = 0,
        Optional ByVal NmProduto As String = "",
        Optional ByVal NoTipoControleResponsabilidade As Integer = 0,
        Optional ByVal IcBicoAtivo As Integer = -1
        ) As List(Of BicoBO)

        ' A new DAL is requested from the factory on every call; no DAL instance is cached on the
        ' class, so each method works with a fresh one.
        Dim BicoDAL As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim ListBico As New List(Of BicoBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through Contexto._obterUsuario, passing BDados. Moving the check above this
            ' line would run that lookup on a connection that has not been opened yet.
            BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The reader is consumed while the connection opened above is still open. The Finally
            ' block later closes both the connection and the reader.
            dr = BicoDAL._consultar(BDados, CdBico, CdPessoaUsuaria, CdBomba, NmProduto, NoTipoControleResponsabilidade, IcBicoAtivo)
            ' One BicoBO per row, added to the list in the order the DAL returns them; no sorting
            ' or deduplication happens here.
            While dr.Read()
                ' Each BicoBO is built with the shared BDados. Its own persistence methods can
                ' then work on the same object, although Salvar, Alterar and Excluir rebind it
                ' again before writing.
                Dim BicoBO As New BicoBO(BDados)
                With BicoBO
                    ' Every column is tested against DBNull before CType, so a null falls back to
                    ' a neutral default instead of throwing. A non-null value that does not fit
                    ' the target still throws. For example, a Cd_AltPreco of 300 fails the Byte
                    ' conversion with an OverflowException. Each column named here must exist in
                    ' the DAL's result set, otherwise dr.Item throws for the missing name.
                    If dr.Item("Cd_Agencia") IsNot DBNull.Value Then .CdAgencia = CType(dr.Item("Cd_Agencia"), Integer) Else .CdAgencia = 0
                    If dr.Item("Cd_AltPreco") IsNot DBNull.Value Then .CdAltPreco = CType(dr.Item("Cd_AltPreco"), Byte) Else .CdAltPreco = Byte.MinValue
                    If dr.Item("Cd_AutomacaoBomba") IsNot DBNull.Value Then .CdAutomacaoBomba = CType(dr.Item("Cd_AutomacaoBomba"), Integer) Else .CdAutomacaoBomba = 0
                    If dr.Item("Cd_Banco") IsNot DBNull.Value Then .CdBanco = CType(dr.Item("Cd_Banco"), Integer) Else .CdBanco = 0
                    If dr.Item("Cd_Bico") IsNot DBNull.Value Then .CdBico = CType(dr.Item("Cd_Bico"), Byte) Else .CdBico = Byte.MinValue
                    If dr.Item("Cd_Bomba") IsNot DBNull.Value Then .CdBomba = CType(dr.Item("Cd_Bomba"), Integer) Else .CdBomba = 0
                    If dr.Item("Cd_Caixa") IsNot DBNull.Value Then .CdCaixa = CType(dr.Item("Cd_Caixa"), Integer) Else .CdCaixa = 0
                    If dr.Item("Cd_Conta") IsNot DBNull.Value Then .CdConta = CType(dr.Item("Cd_Conta"), String) Else .CdConta = String.Empty
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CType(dr.Item("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0
                    If dr.Item("Cd_Produto") IsNot DBNull.Value Then .CdProduto = CType(dr.Item("Cd_Produto"), Integer) Else .CdProduto = 0
                    If dr.Item("Cd_SisTubulacao") IsNot DBNull.Value Then .CdSisTubulacao = CType(dr.Item("Cd_SisTubulacao"), Byte) Else .CdSisTubulacao = Byte.MinValue
                    If dr.Item("Cd_Veiculo") IsNot DBNull.Value Then .CdVeiculo = CType(dr.Item("Cd_Veiculo"), String) Else .CdVeiculo = String.Empty
                    If dr.Item("De_EnderecoLogicoBico") IsNot DBNull.Value Then .DeEnderecoLogicoBico = CType(dr.Item("De_EnderecoLogicoBico"), String) Else .DeEnderecoLogicoBico = String.Empty
                    If dr.Item("De_Status") IsNot DBNull.Value Then .DeStatus = CType(dr.Item("De_Status"), String) Else .DeStatus = String.Empty
                    If dr.Item("Ds_Bico") IsNot DBNull.Value Then .DsBico = CType(dr.Item("Ds_Bico"), String) Else .DsBico = String.Empty
                    If dr.Item("Ds_SequenciaLeituraEncerrante") IsNot DBNull.Value Then .DsSequenciaLeituraEncerrante = CType(dr.Item("Ds_SequenciaLeituraEncerrante"), String) Else .DsSequenciaLeituraEncerrante = String.Empty
                    If dr.Item("Fl_AlterarPrecoAutomacao") IsNot DBNull.Value Then .FlAlterarPrecoAutomacao = CType(dr.Item("Fl_AlterarPrecoAutomacao"), Boolean) Else .FlAlterarPrecoAutomacao = False
                    If dr.Item("Fl_AutorizarAbastecimento") IsNot DBNull.Value Then .FlAutorizarAbastecimento = CType(dr.Item("Fl_AutorizarAbastecimento"), Boolean) Else .FlAutorizarAbastecimento = False
                    If dr.Item("Fl_BloquearBico") IsNot DBNull.Value Then .FlBloquearBico = CType(dr.Item("Fl_BloquearBico"), Boolean) Else .FlBloquearBico = False
                    ' A null timestamp becomes Date.MinValue rather than Nothing. Code that needs
                    ' to know whether a last check ever happened should compare against
                    ' Date.MinValue.
                    If dr.Item("Hr_UltimaConferenciaEncerrante") IsNot DBNull.Value Then .HrUltimaConferenciaEncerrante = CType(dr.Item("Hr_UltimaConferenciaEncerrante"), Date) Else .HrUltimaConferenciaEncerrante = Date.MinValue
                    If dr.Item("Ic_BaixaAutomatica") IsNot DBNull.Value Then .IcBaixaAutomatica = CType(dr.Item("Ic_BaixaAutomatica"), Boolean) Else .IcBaixaAutomatica = False
                    If dr.Item("Ic_BloqueadoPorFaltaDeCaixa") IsNot DBNull.Value Then .IcBloqueadoPorFaltaDeCaixa = CType(dr.Item("Ic_BloqueadoPorFaltaDeCaixa"), Boolean) Else .IcBloqueadoPorFaltaDeCaixa = False
                    If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(dr.Item("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
                    If dr.Item("Nm_ComputadorBaixaAutomatica") IsNot DBNull.Value Then .NmComputadorBaixaAutomatica = CType(dr.Item("Nm_ComputadorBaixaAutomatica"), String) Else .NmComputadorBaixaAutomatica = String.Empty
                    If dr.Item("Nm_IdDocumento") IsNot DBNull.Value Then .NmIdDocumento = CType(dr.Item("Nm_IdDocumento"), String) Else .NmIdDocumento = String.Empty
                    If dr.Item("No_Bomba") IsNot DBNull.Value Then .NoBomba = CType(dr.Item("No_Bomba"), Integer) Else .NoBomba = 0
                    If dr.Item("No_ChecksumPAF") IsNot DBNull.Value Then .NoChecksumPAF = CType(dr.Item("No_ChecksumPAF"), Integer) Else .NoChecksumPAF = 0
                    ' Encerrante and quantity columns are read as Double, while the Tx_ and Vl_
                    ' columns further down are read as Decimal. CType converts whatever numeric
                    ' type the column actually has; for example, a stored decimal 1234.5 becomes
                    ' the Double 1234.5.
                    If dr.Item("No_EncerranteInicial") IsNot DBNull.Value Then .NoEncerranteInicial = CType(dr.Item("No_EncerranteInicial"), Double) Else .NoEncerranteInicial = 0
                    If dr.Item("No_Hodometro") IsNot DBNull.Value Then .NoHodometro = CType(dr.Item("No_Hodometro"), Integer) Else .NoHodometro = 0
                    If dr.Item("No_Mangueira") IsNot DBNull.Value Then .NoMangueira = CType(dr.Item("No_Mangueira"), Integer) Else .NoMangueira = 0
                    If dr.Item("No_SequenciaDeEncerrante") IsNot DBNull.Value Then .NoSequenciaDeEncerrante = CType(dr.Item("No_SequenciaDeEncerrante"), Integer) Else .NoSequenciaDeEncerrante = 0
                    If dr.Item("No_TipoControleResponsabilidade") IsNot DBNull.Value Then .NoTipoControleResponsabilidade = CType(dr.Item("No_TipoControleResponsabilidade"), Byte) Else .NoTipoControleResponsabilidade = Byte.MinValue
                    If dr.Item("No_TipoPagamento") IsNot DBNull.Value Then .NoTipoPagamento = CType(dr.Item("No_TipoPagamento"), Byte) Else .NoTipoPagamento = Byte.MinValue
                    If dr.Item("No_TipoVencimento") IsNot DBNull.Value Then .NoTipoVencimento = CType(dr.Item("No_TipoVencimento"), Byte) Else .NoTipoVencimento = Byte.MinValue
                    If dr.Item("No_UltEncerrante") IsNot DBNull.Value Then .NoUltEncerrante = CType(dr.Item("No_UltEncerrante"), Double) Else .NoUltEncerrante = 0
                    If dr.Item("No_UltEncerranteAutomacao") IsNot DBNull.Value Then .NoUltEncerranteAutomacao = CType(dr.Item("No_UltEncerranteAutomacao"), Double) Else .NoUltEncerranteAutomacao = 0
                    If dr.Item("No_UltimoSequencialAutomacaoConferido") IsNot DBNull.Value Then .NoUltimoSequencialAutomacaoConferido = CType(dr.Item("No_UltimoSequencialAutomacaoConferido"), Integer) Else .NoUltimoSequencialAutomacaoConferido = 0
                    If dr.Item("Qt_AbaMed") IsNot DBNull.Value Then .QtAbaMed = CType(dr.Item("Qt_AbaMed"), Double) Else .QtAbaMed = 0
                    If dr.Item("Qt_Diferenca") IsNot DBNull.Value Then .QtDiferenca = CType(dr.Item("Qt_Diferenca"), Integer) Else .QtDiferenca = 0
                    If dr.Item("Qt_DiferencaEncerranteMecanico") IsNot DBNull.Value Then .QtDiferencaEncerranteMecanico = CType(dr.Item("Qt_DiferencaEncerranteMecanico"), Double) Else .QtDiferencaEncerranteMecanico = 0
                    If dr.Item("Qt_Emitir") IsNot DBNull.Value Then .QtEmitir = CType(dr.Item("Qt_Emitir"), Double) Else .QtEmitir = 0
                    If dr.Item("Qt_LitrosReinicioAutomacao") IsNot DBNull.Value Then .QtLitrosReinicioAutomacao = CType(dr.Item("Qt_LitrosReinicioAutomacao"), Integer) Else .QtLitrosReinicioAutomacao = 0
                    If dr.Item("Qt_ReinicioAutomacao") IsNot DBNull.Value Then .QtReinicioAutomacao = CType(dr.Item("Qt_ReinicioAutomacao"), Integer) Else .QtReinicioAutomacao = 0
                    If dr.Item("Tx_Acrescimo") IsNot DBNull.Value Then .TxAcrescimo = CType(dr.Item("Tx_Acrescimo"), Decimal) Else .TxAcrescimo = 0
                    If dr.Item("Tx_Desconto") IsNot DBNull.Value Then .TxDesconto = CType(dr.Item("Tx_Desconto"), Decimal) Else .TxDesconto = 0
                    If dr.Item("Tx_DescontoAbastecimento") IsNot DBNull.Value Then .TxDescontoAbastecimento = CType(dr.Item("Tx_DescontoAbastecimento"), Decimal) Else .TxDescontoAbastecimento = 0
                    If dr.Item("Vl_Abastecimento") IsNot DBNull.Value Then .VlAbastecimento = CType(dr.Item("Vl_Abastecimento"), Decimal) Else .VlAbastecimento = 0
                    If dr.Item("Vl_Acrescimo") IsNot DBNull.Value Then .VlAcrescimo = CType(dr.Item("Vl_Acrescimo"), Decimal) Else .VlAcrescimo = 0
                    If dr.Item("Vl_Desconto") IsNot DBNull.Value Then .VlDesconto = CType(dr.Item("Vl_Desconto"), Decimal) Else .VlDesconto = 0
                    If dr.Item("Nm_Produto") IsNot DBNull.Value Then .NmProduto = CType(dr.Item("Nm_Produto"), String) Else .NmProduto = String.Empty
                    If dr.Item("Ic_Ativo") IsNot DBNull.Value Then .IcAtivo = CType(dr.Item("Ic_Ativo"), Boolean) Else .IcAtivo = False
                    ' Nm_Produto and No_CheckSum are mapped by Consultar, Obter, _consultar and
                    ' _obter. The _bicosComRemanescente and
                    ' _consultarBicosSemCaixaQueNaoEstaoBloqueado mappings do not set them, so
                    ' objects from those two methods keep these properties at their initial
                    ' values.
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(dr.Item("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
                ListBico.Add(BicoBO)
            End While
        Catch ex As Exception
            ' The catch only rethrows. The Finally block still runs before the exception reaches
            ' the caller, so the connection is closed either way.
            Throw ex
        Finally
            ' The connection is closed first, then the reader. dr starts as Nothing, so the null
            ' test also covers a failure before _consultar returned a reader.
            BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try
        ' An empty list, not Nothing, when no row matched; callers can iterate the result without
        ' a null check.
        Return ListBico
    End Function
#End Region

    ''' <summary>
    ''' [BO][Bico] Efetua carga completa do objeto de negocios
    ''' </summary>
    ''' <param name="CdBico"></param>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
#Region "Function Obter(ByVal CdPessoaUsuaria As Integer ) as BicoBO"
    ''' <summary>
    ''' Loads one Bico identified by CdBico and CdPessoaUsuaria with the full column mapping,
    ''' opening and closing the connection itself. If the DAL finds no row, the result is Nothing,
    ''' so callers must test it before use. Both parameters are ByRef but are only read here, never
    ''' assigned.
    ''' </summary>
    Public Function Obter(
          ByRef CdBico As Byte,
          ByRef CdPessoaUsuaria As Integer
          ) As BicoBO

        ' The guard throws only when both keys are zero. One zero key alone passes. For example,
        ' CdBico 3 with CdPessoaUsuaria 0 reaches the DAL, while 0 and 0 stop here before any
        ' connection is opened or permission checked.
        If CdBico = 0 And CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da Bico, não foi informado o código para pesquisa")

        Dim BicoDAL As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        Dim dr As Common.DbDataReader
        Dim BicoBO As BicoBO = Nothing
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The DAL returns a reader for the key pair, and only its first row is used below.
            dr = BicoDAL._obter(BDados, CdBico, CdPessoaUsuaria)
            ' This uses If rather than While, so only the first row is mapped. Any further rows
            ' returned for the same keys are ignored.
            If dr.Read() Then
                BicoBO = New BicoBO(BDados)
                With BicoBO
                    If dr.Item("Cd_Agencia") IsNot DBNull.Value Then .CdAgencia = CType(dr.Item("Cd_Agencia"), Integer) Else .CdAgencia = 0
                    If dr.Item("Cd_AltPreco") IsNot DBNull.Value Then .CdAltPreco = CType(dr.Item("Cd_AltPreco"), Byte) Else .CdAltPreco = Byte.MinValue
                    If dr.Item("Cd_AutomacaoBomba") IsNot DBNull.Value Then .CdAutomacaoBomba = CType(dr.Item("Cd_AutomacaoBomba"), Integer) Else .CdAutomacaoBomba = 0
                    If dr.Item("Cd_Banco") IsNot DBNull.Value Then .CdBanco = CType(dr.Item("Cd_Banco"), Integer) Else .CdBanco = 0
                    If dr.Item("Cd_Bico") IsNot DBNull.Value Then .CdBico = CType(dr.Item("Cd_Bico"), Byte) Else .CdBico = Byte.MinValue
                    If dr.Item("Cd_Bomba") IsNot DBNull.Value Then .CdBomba = CType(dr.Item("Cd_Bomba"), Integer) Else .CdBomba = 0
                    If dr.Item("Cd_Caixa") IsNot DBNull.Value Then .CdCaixa = CType(dr.Item("Cd_Caixa"), Integer) Else .CdCaixa = 0
                    If dr.Item("Cd_Conta") IsNot DBNull.Value Then .CdConta = CType(dr.Item("Cd_Conta"), String) Else .CdConta = String.Empty
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CType(dr.Item("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0
                    If dr.Item("Cd_Produto") IsNot DBNull.Value Then .CdProduto = CType(dr.Item("Cd_Produto"), Integer) Else .CdProduto = 0
                    If dr.Item("Cd_SisTubulacao") IsNot DBNull.Value Then .CdSisTubulacao = CType(dr.Item("Cd_SisTubulacao"), Byte) Else .CdSisTubulacao = Byte.MinValue
                    If dr.Item("Cd_Veiculo") IsNot DBNull.Value Then .CdVeiculo = CType(dr.Item("Cd_Veiculo"), String) Else .CdVeiculo = String.Empty
                    If dr.Item("De_EnderecoLogicoBico") IsNot DBNull.Value Then .DeEnderecoLogicoBico = CType(dr.Item("De_EnderecoLogicoBico"), String) Else .DeEnderecoLogicoBico = String.Empty
                    If dr.Item("De_Status") IsNot DBNull.Value Then .DeStatus = CType(dr.Item("De_Status"), String) Else .DeStatus = String.Empty
                    If dr.Item("Ds_Bico") IsNot DBNull.Value Then .DsBico = CType(dr.Item("Ds_Bico"), String) Else .DsBico = String.Empty
                    If dr.Item("Ds_SequenciaLeituraEncerrante") IsNot DBNull.Value Then .DsSequenciaLeituraEncerrante = CType(dr.Item("Ds_SequenciaLeituraEncerrante"), String) Else .DsSequenciaLeituraEncerrante = String.Empty
                    If dr.Item("Fl_AlterarPrecoAutomacao") IsNot DBNull.Value Then .FlAlterarPrecoAutomacao = CType(dr.Item("Fl_AlterarPrecoAutomacao"), Boolean) Else .FlAlterarPrecoAutomacao = False
                    If dr.Item("Fl_AutorizarAbastecimento") IsNot DBNull.Value Then .FlAutorizarAbastecimento = CType(dr.Item("Fl_AutorizarAbastecimento"), Boolean) Else .FlAutorizarAbastecimento = False
                    If dr.Item("Fl_BloquearBico") IsNot DBNull.Value Then .FlBloquearBico = CType(dr.Item("Fl_BloquearBico"), Boolean) Else .FlBloquearBico = False
                    If dr.Item("Hr_UltimaConferenciaEncerrante") IsNot DBNull.Value Then .HrUltimaConferenciaEncerrante = CType(dr.Item("Hr_UltimaConferenciaEncerrante"), Date) Else .HrUltimaConferenciaEncerrante = Date.MinValue
                    If dr.Item("Ic_BaixaAutomatica") IsNot DBNull.Value Then .IcBaixaAutomatica = CType(dr.Item("Ic_BaixaAutomatica"), Boolean) Else .IcBaixaAutomatica = False
                    If dr.Item("Ic_BloqueadoPorFaltaDeCaixa") IsNot DBNull.Value Then .IcBloqueadoPorFaltaDeCaixa = CType(dr.Item("Ic_BloqueadoPorFaltaDeCaixa"), Boolean) Else .IcBloqueadoPorFaltaDeCaixa = False
                    If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(dr.Item("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
                    If dr.Item("Nm_ComputadorBaixaAutomatica") IsNot DBNull.Value Then .NmComputadorBaixaAutomatica = CType(dr.Item("Nm_ComputadorBaixaAutomatica"), String) Else .NmComputadorBaixaAutomatica = String.Empty
                    If dr.Item("Nm_IdDocumento") IsNot DBNull.Value Then .NmIdDocumento = CType(dr.Item("Nm_IdDocumento"), String) Else .NmIdDocumento = String.Empty
                    If dr.Item("No_Bomba") IsNot DBNull.Value Then .NoBomba = CType(dr.Item("No_Bomba"), Integer) Else .NoBomba = 0
                    If dr.Item("No_ChecksumPAF") IsNot DBNull.Value Then .NoChecksumPAF = CType(dr.Item("No_ChecksumPAF"), Integer) Else .NoChecksumPAF = 0
                    If dr.Item("No_EncerranteInicial") IsNot DBNull.Value Then .NoEncerranteInicial = CType(dr.Item("No_EncerranteInicial"), Double) Else .NoEncerranteInicial = 0
                    If dr.Item("No_Hodometro") IsNot DBNull.Value Then .NoHodometro = CType(dr.Item("No_Hodometro"), Integer) Else .NoHodometro = 0
                    If dr.Item("No_Mangueira") IsNot DBNull.Value Then .NoMangueira = CType(dr.Item("No_Mangueira"), Integer) Else .NoMangueira = 0
                    If dr.Item("No_SequenciaDeEncerrante") IsNot DBNull.Value Then .NoSequenciaDeEncerrante = CType(dr.Item("No_SequenciaDeEncerrante"), Integer) Else .NoSequenciaDeEncerrante = 0
                    If dr.Item("No_TipoControleResponsabilidade") IsNot DBNull.Value Then .NoTipoControleResponsabilidade = CType(dr.Item("No_TipoControleResponsabilidade"), Byte) Else .NoTipoControleResponsabilidade = Byte.MinValue
                    If dr.Item("No_TipoPagamento") IsNot DBNull.Value Then .NoTipoPagamento = CType(dr.Item("No_TipoPagamento"), Byte) Else .NoTipoPagamento = Byte.MinValue
                    If dr.Item("No_TipoVencimento") IsNot DBNull.Value Then .NoTipoVencimento = CType(dr.Item("No_TipoVencimento"), Byte) Else .NoTipoVencimento = Byte.MinValue
                    If dr.Item("No_UltEncerrante") IsNot DBNull.Value Then .NoUltEncerrante = CType(dr.Item("No_UltEncerrante"), Double) Else .NoUltEncerrante = 0
                    If dr.Item("No_UltEncerranteAutomacao") IsNot DBNull.Value Then .NoUltEncerranteAutomacao = CType(dr.Item("No_UltEncerranteAutomacao"), Double) Else .NoUltEncerranteAutomacao = 0
                    If dr.Item("No_UltimoSequencialAutomacaoConferido") IsNot DBNull.Value Then .NoUltimoSequencialAutomacaoConferido = CType(dr.Item("No_UltimoSequencialAutomacaoConferido"), Integer) Else .NoUltimoSequencialAutomacaoConferido = 0
                    If dr.Item("Qt_AbaMed") IsNot DBNull.Value Then .QtAbaMed = CType(dr.Item("Qt_AbaMed"), Double) Else .QtAbaMed = 0
                    If dr.Item("Qt_Diferenca") IsNot DBNull.Value Then .QtDiferenca = CType(dr.Item("Qt_Diferenca"), Integer) Else .QtDiferenca = 0
                    If dr.Item("Qt_DiferencaEncerranteMecanico") IsNot DBNull.Value Then .QtDiferencaEncerranteMecanico = CType(dr.Item("Qt_DiferencaEncerranteMecanico"), Double) Else .QtDiferencaEncerranteMecanico = 0
                    If dr.Item("Qt_Emitir") IsNot DBNull.Value Then .QtEmitir = CType(dr.Item("Qt_Emitir"), Double) Else .QtEmitir = 0
                    If dr.Item("Qt_LitrosReinicioAutomacao") IsNot DBNull.Value Then .QtLitrosReinicioAutomacao = CType(dr.Item("Qt_LitrosReinicioAutomacao"), Integer) Else .QtLitrosReinicioAutomacao = 0
                    If dr.Item("Qt_ReinicioAutomacao") IsNot DBNull.Value Then .QtReinicioAutomacao = CType(dr.Item("Qt_ReinicioAutomacao"), Integer) Else .QtReinicioAutomacao = 0
                    If dr.Item("Tx_Acrescimo") IsNot DBNull.Value Then .TxAcrescimo = CType(dr.Item("Tx_Acrescimo"), Decimal) Else .TxAcrescimo = 0
                    If dr.Item("Tx_Desconto") IsNot DBNull.Value Then .TxDesconto = CType(dr.Item("Tx_Desconto"), Decimal) Else .TxDesconto = 0
                    If dr.Item("Tx_DescontoAbastecimento") IsNot DBNull.Value Then .TxDescontoAbastecimento = CType(dr.Item("Tx_DescontoAbastecimento"), Decimal) Else .TxDescontoAbastecimento = 0
                    If dr.Item("Vl_Abastecimento") IsNot DBNull.Value Then .VlAbastecimento = CType(dr.Item("Vl_Abastecimento"), Decimal) Else .VlAbastecimento = 0
                    If dr.Item("Vl_Acrescimo") IsNot DBNull.Value Then .VlAcrescimo = CType(dr.Item("Vl_Acrescimo"), Decimal) Else .VlAcrescimo = 0
                    If dr.Item("Vl_Desconto") IsNot DBNull.Value Then .VlDesconto = CType(dr.Item("Vl_Desconto"), Decimal) Else .VlDesconto = 0
                    If dr.Item("Nm_Produto") IsNot DBNull.Value Then .NmProduto = CType(dr.Item("Nm_Produto"), String) Else .NmProduto = String.Empty
                    If dr.Item("Ic_Ativo") IsNot DBNull.Value Then .IcAtivo = CType(dr.Item("Ic_Ativo"), Boolean) Else .IcAtivo = False
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(dr.Item("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try
        ' Nothing when Read found no row, otherwise the mapped BicoBO; there is no exception for a
        ' missing record.
        Return BicoBO
    End Function
#End Region

    ''' <summary>
    ''' [BO][Bico] Implementação dos métodos de consulta tradicional que não são tratados pelo Framework .NET 2.0
    ''' </summary>
    ''' <param name="CdBico"></param>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="CdBomba">Código da Bomba</param>
    ''' <param name="NmProduto">Nome do Produto</param>
    ''' <param name="NoTipoControleResponsabilidade">Tipo de Controle de Responsabilidade</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
#Region "Public Function Consultar(ByVal CdPessoaUsuaria As Integer ) as List(Of BicoBO) "
    ''' <summary>
    ''' Same query and mapping as Consultar, but it never opens or closes the connection. The caller
    ''' must already have BDados open and remains responsible for closing it. This lets it run
    ''' inside a longer operation or transaction, where a FecharConexao here would cut the caller's
    ''' work short.
    ''' </summary>
    Friend Function _consultar(
    Optional ByVal CdBico As Byte = 0,
    Optional ByVal CdPessoaUsuaria As Integer = 0,
    Optional ByVal CdBomba As Integer = 0,
    Optional ByVal NmProduto As String = "",
    Optional ByVal NoTipoControleResponsabilidade As Integer = 0,
    Optional ByVal IcBicoAtivo As Integer = -1
    ) As List(Of BicoBO)

        Dim BicoDAL As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim ListBico As New List(Of BicoBO)
        Try
            ' The access check still runs, and its user lookup receives BDados. So BDados must
            ' already be open when this method is entered, even though nothing here opens it.
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = BicoDAL._consultar(BDados, CdBico, CdPessoaUsuaria, CdBomba, NmProduto, NoTipoControleResponsabilidade, IcBicoAtivo)
            While dr.Read()
                Dim BicoBO As New BicoBO(BDados)
                With BicoBO
                    If dr.Item("Cd_Agencia") IsNot DBNull.Value Then .CdAgencia = CType(dr.Item("Cd_Agencia"), Integer) Else .CdAgencia = 0
                    If dr.Item("Cd_AltPreco") IsNot DBNull.Value Then .CdAltPreco = CType(dr.Item("Cd_AltPreco"), Byte) Else .CdAltPreco = Byte.MinValue
                    If dr.Item("Cd_AutomacaoBomba") IsNot DBNull.Value Then .CdAutomacaoBomba = CType(dr.Item("Cd_AutomacaoBomba"), Integer) Else .CdAutomacaoBomba = 0
                    If dr.Item("Cd_Banco") IsNot DBNull.Value Then .CdBanco = CType(dr.Item("Cd_Banco"), Integer) Else .CdBanco = 0
                    If dr.Item("Cd_Bico") IsNot DBNull.Value Then .CdBico = CType(dr.Item("Cd_Bico"), Byte) Else .CdBico = Byte.MinValue
                    If dr.Item("Cd_Bomba") IsNot DBNull.Value Then .CdBomba = CType(dr.Item("Cd_Bomba"), Integer) Else .CdBomba = 0
                    If dr.Item("Cd_Caixa") IsNot DBNull.Value Then .CdCaixa = CType(dr.Item("Cd_Caixa"), Integer) Else .CdCaixa = 0
                    If dr.Item("Cd_Conta") IsNot DBNull.Value Then .CdConta = CType(dr.Item("Cd_Conta"), String) Else .CdConta = String.Empty
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CType(dr.Item("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0
                    If dr.Item("Cd_Produto") IsNot DBNull.Value Then .CdProduto = CType(dr.Item("Cd_Produto"), Integer) Else .CdProduto = 0
                    If dr.Item("Cd_SisTubulacao") IsNot DBNull.Value Then .CdSisTubulacao = CType(dr.Item("Cd_SisTubulacao"), Byte) Else .CdSisTubulacao = Byte.MinValue
                    If dr.Item("Cd_Veiculo") IsNot DBNull.Value Then .CdVeiculo = CType(dr.Item("Cd_Veiculo"), String) Else .CdVeiculo = String.Empty
                    If dr.Item("De_EnderecoLogicoBico") IsNot DBNull.Value Then .DeEnderecoLogicoBico = CType(dr.Item("De_EnderecoLogicoBico"), String) Else .DeEnderecoLogicoBico = String.Empty
                    If dr.Item("De_Status") IsNot DBNull.Value Then .DeStatus = CType(dr.Item("De_Status"), String) Else .DeStatus = String.Empty
                    If dr.Item("Ds_Bico") IsNot DBNull.Value Then .DsBico = CType(dr.Item("Ds_Bico"), String) Else .DsBico = String.Empty
                    If dr.Item("Ds_SequenciaLeituraEncerrante") IsNot DBNull.Value Then .DsSequenciaLeituraEncerrante = CType(dr.Item("Ds_SequenciaLeituraEncerrante"), String) Else .DsSequenciaLeituraEncerrante = String.Empty
                    If dr.Item("Fl_AlterarPrecoAutomacao") IsNot DBNull.Value Then .FlAlterarPrecoAutomacao = CType(dr.Item("Fl_AlterarPrecoAutomacao"), Boolean) Else .FlAlterarPrecoAutomacao = False
                    If dr.Item("Fl_AutorizarAbastecimento") IsNot DBNull.Value Then .FlAutorizarAbastecimento = CType(dr.Item("Fl_AutorizarAbastecimento"), Boolean) Else .FlAutorizarAbastecimento = False
                    If dr.Item("Fl_BloquearBico") IsNot DBNull.Value Then .FlBloquearBico = CType(dr.Item("Fl_BloquearBico"), Boolean) Else .FlBloquearBico = False
                    If dr.Item("Hr_UltimaConferenciaEncerrante") IsNot DBNull.Value Then .HrUltimaConferenciaEncerrante = CType(dr.Item("Hr_UltimaConferenciaEncerrante"), Date) Else .HrUltimaConferenciaEncerrante = Date.MinValue
                    If dr.Item("Ic_BaixaAutomatica") IsNot DBNull.Value Then .IcBaixaAutomatica = CType(dr.Item("Ic_BaixaAutomatica"), Boolean) Else .IcBaixaAutomatica = False
                    If dr.Item("Ic_BloqueadoPorFaltaDeCaixa") IsNot DBNull.Value Then .IcBloqueadoPorFaltaDeCaixa = CType(dr.Item("Ic_BloqueadoPorFaltaDeCaixa"), Boolean) Else .IcBloqueadoPorFaltaDeCaixa = False
                    If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(dr.Item("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
                    If dr.Item("Nm_ComputadorBaixaAutomatica") IsNot DBNull.Value Then .NmComputadorBaixaAutomatica = CType(dr.Item("Nm_ComputadorBaixaAutomatica"), String) Else .NmComputadorBaixaAutomatica = String.Empty
                    If dr.Item("Nm_IdDocumento") IsNot DBNull.Value Then .NmIdDocumento = CType(dr.Item("Nm_IdDocumento"), String) Else .NmIdDocumento = String.Empty
                    If dr.Item("No_Bomba") IsNot DBNull.Value Then .NoBomba = CType(dr.Item("No_Bomba"), Integer) Else .NoBomba = 0
                    If dr.Item("No_ChecksumPAF") IsNot DBNull.Value Then .NoChecksumPAF = CType(dr.Item("No_ChecksumPAF"), Integer) Else .NoChecksumPAF = 0
                    If dr.Item("No_EncerranteInicial") IsNot DBNull.Value Then .NoEncerranteInicial = CType(dr.Item("No_EncerranteInicial"), Double) Else .NoEncerranteInicial = 0
                    If dr.Item("No_Hodometro") IsNot DBNull.Value Then .NoHodometro = CType(dr.Item("No_Hodometro"), Integer) Else .NoHodometro = 0
                    If dr.Item("No_Mangueira") IsNot DBNull.Value Then .NoMangueira = CType(dr.Item("No_Mangueira"), Integer) Else .NoMangueira = 0
                    If dr.Item("No_SequenciaDeEncerrante") IsNot DBNull.Value Then .NoSequenciaDeEncerrante = CType(dr.Item("No_SequenciaDeEncerrante"), Integer) Else .NoSequenciaDeEncerrante = 0
                    If dr.Item("No_TipoControleResponsabilidade") IsNot DBNull.Value Then .NoTipoControleResponsabilidade = CType(dr.Item("No_TipoControleResponsabilidade"), Byte) Else .NoTipoControleResponsabilidade = Byte.MinValue
                    If dr.Item("No_TipoPagamento") IsNot DBNull.Value Then .NoTipoPagamento = CType(dr.Item("No_TipoPagamento"), Byte) Else .NoTipoPagamento = Byte.MinValue
                    If dr.Item("No_TipoVencimento") IsNot DBNull.Value Then .NoTipoVencimento = CType(dr.Item("No_TipoVencimento"), Byte) Else .NoTipoVencimento = Byte.MinValue
                    If dr.Item("No_UltEncerrante") IsNot DBNull.Value Then .NoUltEncerrante = CType(dr.Item("No_UltEncerrante"), Double) Else .NoUltEncerrante = 0
                    If dr.Item("No_UltEncerranteAutomacao") IsNot DBNull.Value Then .NoUltEncerranteAutomacao = CType(dr.Item("No_UltEncerranteAutomacao"), Double) Else .NoUltEncerranteAutomacao = 0
                    If dr.Item("No_UltimoSequencialAutomacaoConferido") IsNot DBNull.Value Then .NoUltimoSequencialAutomacaoConferido = CType(dr.Item("No_UltimoSequencialAutomacaoConferido"), Integer) Else .NoUltimoSequencialAutomacaoConferido = 0
                    If dr.Item("Qt_AbaMed") IsNot DBNull.Value Then .QtAbaMed = CType(dr.Item("Qt_AbaMed"), Double) Else .QtAbaMed = 0
                    If dr.Item("Qt_Diferenca") IsNot DBNull.Value Then .QtDiferenca = CType(dr.Item("Qt_Diferenca"), Integer) Else .QtDiferenca = 0
                    If dr.Item("Qt_DiferencaEncerranteMecanico") IsNot DBNull.Value Then .QtDiferencaEncerranteMecanico = CType(dr.Item("Qt_DiferencaEncerranteMecanico"), Double) Else .QtDiferencaEncerranteMecanico = 0
                    If dr.Item("Qt_Emitir") IsNot DBNull.Value Then .QtEmitir = CType(dr.Item("Qt_Emitir"), Double) Else .QtEmitir = 0
                    If dr.Item("Qt_LitrosReinicioAutomacao") IsNot DBNull.Value Then .QtLitrosReinicioAutomacao = CType(dr.Item("Qt_LitrosReinicioAutomacao"), Integer) Else .QtLitrosReinicioAutomacao = 0
                    If dr.Item("Qt_ReinicioAutomacao") IsNot DBNull.Value Then .QtReinicioAutomacao = CType(dr.Item("Qt_ReinicioAutomacao"), Integer) Else .QtReinicioAutomacao = 0
                    If dr.Item("Tx_Acrescimo") IsNot DBNull.Value Then .TxAcrescimo = CType(dr.Item("Tx_Acrescimo"), Decimal) Else .TxAcrescimo = 0
                    If dr.Item("Tx_Desconto") IsNot DBNull.Value Then .TxDesconto = CType(dr.Item("Tx_Desconto"), Decimal) Else .TxDesconto = 0
                    If dr.Item("Tx_DescontoAbastecimento") IsNot DBNull.Value Then .TxDescontoAbastecimento = CType(dr.Item("Tx_DescontoAbastecimento"), Decimal) Else .TxDescontoAbastecimento = 0
                    If dr.Item("Vl_Abastecimento") IsNot DBNull.Value Then .VlAbastecimento = CType(dr.Item("Vl_Abastecimento"), Decimal) Else .VlAbastecimento = 0
                    If dr.Item("Vl_Acrescimo") IsNot DBNull.Value Then .VlAcrescimo = CType(dr.Item("Vl_Acrescimo"), Decimal) Else .VlAcrescimo = 0
                    If dr.Item("Vl_Desconto") IsNot DBNull.Value Then .VlDesconto = CType(dr.Item("Vl_Desconto"), Decimal) Else .VlDesconto = 0
                    If dr.Item("Nm_Produto") IsNot DBNull.Value Then .NmProduto = CType(dr.Item("Nm_Produto"), String) Else .NmProduto = String.Empty
                    If dr.Item("Ic_Ativo") IsNot DBNull.Value Then .IcAtivo = CType(dr.Item("Ic_Ativo"), Boolean) Else .IcAtivo = False
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(dr.Item("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
                ListBico.Add(BicoBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection stays in whatever state the caller left
            ' it.
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return ListBico
    End Function
#End Region

    ''' <summary>
    ''' [BO][Bico] Implementação dos métodos de carga completa que não são tratados pelo Framework .NET 2.0
    ''' </summary>
    ''' <param name="CdBico"></param>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
#Region "Function Obter(ByVal CdPessoaUsuaria As Integer ) as BicoBO"
    ''' <summary>
    ''' Connection-neutral counterpart of Obter. It applies the same rule that both keys cannot be
    ''' zero, maps only the first row, and returns Nothing on no match. The caller opens and closes
    ''' BDados.
    ''' </summary>
    Friend Function _obter(
      ByRef CdBico As Byte,
      ByRef CdPessoaUsuaria As Integer
      ) As BicoBO

        If CdBico = 0 And CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da Bico, não foi informado o código para pesquisa")

        Dim BicoDAL As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        Dim dr As Common.DbDataReader
        Dim BicoBO As BicoBO = Nothing
        Try
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = BicoDAL._obter(BDados, CdBico, CdPessoaUsuaria)
            ' Read without parentheses is the same call as Read(); as in Obter, only the first row
            ' is mapped.
            If dr.Read Then
                BicoBO = New BicoBO(BDados)
                With BicoBO
                    If dr.Item("Cd_Agencia") IsNot DBNull.Value Then .CdAgencia = CType(dr.Item("Cd_Agencia"), Integer) Else .CdAgencia = 0
                    If dr.Item("Cd_AltPreco") IsNot DBNull.Value Then .CdAltPreco = CType(dr.Item("Cd_AltPreco"), Byte) Else .CdAltPreco = Byte.MinValue
                    If dr.Item("Cd_AutomacaoBomba") IsNot DBNull.Value Then .CdAutomacaoBomba = CType(dr.Item("Cd_AutomacaoBomba"), Integer) Else .CdAutomacaoBomba = 0
                    If dr.Item("Cd_Banco") IsNot DBNull.Value Then .CdBanco = CType(dr.Item("Cd_Banco"), Integer) Else .CdBanco = 0
                    If dr.Item("Cd_Bico") IsNot DBNull.Value Then .CdBico = CType(dr.Item("Cd_Bico"), Byte) Else .CdBico = Byte.MinValue
                    If dr.Item("Cd_Bomba") IsNot DBNull.Value Then .CdBomba = CType(dr.Item("Cd_Bomba"), Integer) Else .CdBomba = 0
                    If dr.Item("Cd_Caixa") IsNot DBNull.Value Then .CdCaixa = CType(dr.Item("Cd_Caixa"), Integer) Else .CdCaixa = 0
                    If dr.Item("Cd_Conta") IsNot DBNull.Value Then .CdConta = CType(dr.Item("Cd_Conta"), String) Else .CdConta = String.Empty
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CType(dr.Item("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0
                    If dr.Item("Cd_Produto") IsNot DBNull.Value Then .CdProduto = CType(dr.Item("Cd_Produto"), Integer) Else .CdProduto = 0
                    If dr.Item("Cd_SisTubulacao") IsNot DBNull.Value Then .CdSisTubulacao = CType(dr.Item("Cd_SisTubulacao"), Byte) Else .CdSisTubulacao = Byte.MinValue
                    If dr.Item("Cd_Veiculo") IsNot DBNull.Value Then .CdVeiculo = CType(dr.Item("Cd_Veiculo"), String) Else .CdVeiculo = String.Empty
                    If dr.Item("De_EnderecoLogicoBico") IsNot DBNull.Value Then .DeEnderecoLogicoBico = CType(dr.Item("De_EnderecoLogicoBico"), String) Else .DeEnderecoLogicoBico = String.Empty
                    If dr.Item("De_Status") IsNot DBNull.Value Then .DeStatus = CType(dr.Item("De_Status"), String) Else .DeStatus = String.Empty
                    If dr.Item("Ds_Bico") IsNot DBNull.Value Then .DsBico = CType(dr.Item("Ds_Bico"), String) Else .DsBico = String.Empty
                    If dr.Item("Ds_SequenciaLeituraEncerrante") IsNot DBNull.Value Then .DsSequenciaLeituraEncerrante = CType(dr.Item("Ds_SequenciaLeituraEncerrante"), String) Else .DsSequenciaLeituraEncerrante = String.Empty
                    If dr.Item("Fl_AlterarPrecoAutomacao") IsNot DBNull.Value Then .FlAlterarPrecoAutomacao = CType(dr.Item("Fl_AlterarPrecoAutomacao"), Boolean) Else .FlAlterarPrecoAutomacao = False
                    If dr.Item("Fl_AutorizarAbastecimento") IsNot DBNull.Value Then .FlAutorizarAbastecimento = CType(dr.Item("Fl_AutorizarAbastecimento"), Boolean) Else .FlAutorizarAbastecimento = False
                    If dr.Item("Fl_BloquearBico") IsNot DBNull.Value Then .FlBloquearBico = CType(dr.Item("Fl_BloquearBico"), Boolean) Else .FlBloquearBico = False
                    If dr.Item("Hr_UltimaConferenciaEncerrante") IsNot DBNull.Value Then .HrUltimaConferenciaEncerrante = CType(dr.Item("Hr_UltimaConferenciaEncerrante"), Date) Else .HrUltimaConferenciaEncerrante = Date.MinValue
                    If dr.Item("Ic_BaixaAutomatica") IsNot DBNull.Value Then .IcBaixaAutomatica = CType(dr.Item("Ic_BaixaAutomatica"), Boolean) Else .IcBaixaAutomatica = False
                    If dr.Item("Ic_BloqueadoPorFaltaDeCaixa") IsNot DBNull.Value Then .IcBloqueadoPorFaltaDeCaixa = CType(dr.Item("Ic_BloqueadoPorFaltaDeCaixa"), Boolean) Else .IcBloqueadoPorFaltaDeCaixa = False
                    If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(dr.Item("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
                    If dr.Item("Nm_ComputadorBaixaAutomatica") IsNot DBNull.Value Then .NmComputadorBaixaAutomatica = CType(dr.Item("Nm_ComputadorBaixaAutomatica"), String) Else .NmComputadorBaixaAutomatica = String.Empty
                    If dr.Item("Nm_IdDocumento") IsNot DBNull.Value Then .NmIdDocumento = CType(dr.Item("Nm_IdDocumento"), String) Else .NmIdDocumento = String.Empty
                    If dr.Item("No_Bomba") IsNot DBNull.Value Then .NoBomba = CType(dr.Item("No_Bomba"), Integer) Else .NoBomba = 0
                    If dr.Item("No_ChecksumPAF") IsNot DBNull.Value Then .NoChecksumPAF = CType(dr.Item("No_ChecksumPAF"), Integer) Else .NoChecksumPAF = 0
                    If dr.Item("No_EncerranteInicial") IsNot DBNull.Value Then .NoEncerranteInicial = CType(dr.Item("No_EncerranteInicial"), Double) Else .NoEncerranteInicial = 0
                    If dr.Item("No_Hodometro") IsNot DBNull.Value Then .NoHodometro = CType(dr.Item("No_Hodometro"), Integer) Else .NoHodometro = 0
                    If dr.Item("No_Mangueira") IsNot DBNull.Value Then .NoMangueira = CType(dr.Item("No_Mangueira"), Integer) Else .NoMangueira = 0
                    If dr.Item("No_SequenciaDeEncerrante") IsNot DBNull.Value Then .NoSequenciaDeEncerrante = CType(dr.Item("No_SequenciaDeEncerrante"), Integer) Else .NoSequenciaDeEncerrante = 0
                    If dr.Item("No_TipoControleResponsabilidade") IsNot DBNull.Value Then .NoTipoControleResponsabilidade = CType(dr.Item("No_TipoControleResponsabilidade"), Byte) Else .NoTipoControleResponsabilidade = Byte.MinValue
                    If dr.Item("No_TipoPagamento") IsNot DBNull.Value Then .NoTipoPagamento = CType(dr.Item("No_TipoPagamento"), Byte) Else .NoTipoPagamento = Byte.MinValue
                    If dr.Item("No_TipoVencimento") IsNot DBNull.Value Then .NoTipoVencimento = CType(dr.Item("No_TipoVencimento"), Byte) Else .NoTipoVencimento = Byte.MinValue
                    If dr.Item("No_UltEncerrante") IsNot DBNull.Value Then .NoUltEncerrante = CType(dr.Item("No_UltEncerrante"), Double) Else .NoUltEncerrante = 0
                    If dr.Item("No_UltEncerranteAutomacao") IsNot DBNull.Value Then .NoUltEncerranteAutomacao = CType(dr.Item("No_UltEncerranteAutomacao"), Double) Else .NoUltEncerranteAutomacao = 0
                    If dr.Item("No_UltimoSequencialAutomacaoConferido") IsNot DBNull.Value Then .NoUltimoSequencialAutomacaoConferido = CType(dr.Item("No_UltimoSequencialAutomacaoConferido"), Integer) Else .NoUltimoSequencialAutomacaoConferido = 0
                    If dr.Item("Qt_AbaMed") IsNot DBNull.Value Then .QtAbaMed = CType(dr.Item("Qt_AbaMed"), Double) Else .QtAbaMed = 0
                    If dr.Item("Qt_Diferenca") IsNot DBNull.Value Then .QtDiferenca = CType(dr.Item("Qt_Diferenca"), Integer) Else .QtDiferenca = 0
                    If dr.Item("Qt_DiferencaEncerranteMecanico") IsNot DBNull.Value Then .QtDiferencaEncerranteMecanico = CType(dr.Item("Qt_DiferencaEncerranteMecanico"), Double) Else .QtDiferencaEncerranteMecanico = 0
                    If dr.Item("Qt_Emitir") IsNot DBNull.Value Then .QtEmitir = CType(dr.Item("Qt_Emitir"), Double) Else .QtEmitir = 0
                    If dr.Item("Qt_LitrosReinicioAutomacao") IsNot DBNull.Value Then .QtLitrosReinicioAutomacao = CType(dr.Item("Qt_LitrosReinicioAutomacao"), Integer) Else .QtLitrosReinicioAutomacao = 0
                    If dr.Item("Qt_ReinicioAutomacao") IsNot DBNull.Value Then .QtReinicioAutomacao = CType(dr.Item("Qt_ReinicioAutomacao"), Integer) Else .QtReinicioAutomacao = 0
                    If dr.Item("Tx_Acrescimo") IsNot DBNull.Value Then .TxAcrescimo = CType(dr.Item("Tx_Acrescimo"), Decimal) Else .TxAcrescimo = 0
                    If dr.Item("Tx_Desconto") IsNot DBNull.Value Then .TxDesconto = CType(dr.Item("Tx_Desconto"), Decimal) Else .TxDesconto = 0
                    If dr.Item("Tx_DescontoAbastecimento") IsNot DBNull.Value Then .TxDescontoAbastecimento = CType(dr.Item("Tx_DescontoAbastecimento"), Decimal) Else .TxDescontoAbastecimento = 0
                    If dr.Item("Vl_Abastecimento") IsNot DBNull.Value Then .VlAbastecimento = CType(dr.Item("Vl_Abastecimento"), Decimal) Else .VlAbastecimento = 0
                    If dr.Item("Vl_Acrescimo") IsNot DBNull.Value Then .VlAcrescimo = CType(dr.Item("Vl_Acrescimo"), Decimal) Else .VlAcrescimo = 0
                    If dr.Item("Vl_Desconto") IsNot DBNull.Value Then .VlDesconto = CType(dr.Item("Vl_Desconto"), Decimal) Else .VlDesconto = 0
                    If dr.Item("Nm_Produto") IsNot DBNull.Value Then .NmProduto = CType(dr.Item("Nm_Produto"), String) Else .NmProduto = String.Empty
                    If dr.Item("Ic_Ativo") IsNot DBNull.Value Then .IcAtivo = CType(dr.Item("Ic_Ativo"), Boolean) Else .IcAtivo = False
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(dr.Item("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return BicoBO
    End Function
#End Region


#Region "Function Alterar(ByVal CdPessoaUsuaria As Integer ) as BicoBO"

    ''' <summary>
    ''' [BO][Transaction][Bico] Alterar vários objetos de posse de Bico
    ''' </summary>
    ''' <param name="BicoBO"></param>
    ''' <remarks></remarks>
    Public Sub Salvar(
          ByRef BicoBO As List(Of BicoBO)
          )

        ' Saves a list of BicoBO in one new transaction scope. The permission check runs on its
        ' own short connection, which is closed before the scope starts. Inside the scope, only
        ' items whose FoiAtualizado is True are written; unchanged items cause no database call. A
        ' list where nothing changed still creates and completes an empty scope.
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            ' RequiresNew starts a transaction independent of any ambient one, so this batch
            ' commits or rolls back on its own even when the caller is already inside a
            ' TransactionScope. If any _salvar throws, Complete is never reached and the scope is
            ' disposed without committing.
            Using Scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                For Each BicoUnico As BicoBO In BicoBO
                    If BicoUnico.FoiAtualizado Then
                        ' Rebinding before the save means a BicoBO loaded through another BicoBP
                        ' instance is written through this instance's BDados.
                        BicoUnico.DefinirBDados(BDados)
                        BicoUnico._salvar()
                    End If
                Next
                ' Reached only after every changed item saved without an exception; it marks the
                ' scope to commit when the Using block ends.
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, after the scope has already been disposed.
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

#Region "Function Alterar(ByVal CdPessoaUsuaria As Integer ) as BicoBO"

    ''' <summary>
    ''' [BO][Transaction][Bico] Alterar um objeto de posse de Bico
    ''' </summary>
    ''' <param name="BicoBO"></param>
    ''' <remarks></remarks>
    Public Sub Salvar(
          ByRef BicoBO As BicoBO
          )

        ' Single-item save using the same check-then-transaction sequence as the list overload.
        ' The item is always saved, because there is no FoiAtualizado test on this path.
        Try

            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection used for the permission check is closed here and reopened inside the
            ' scope. The save therefore runs on a connection opened after the new transaction
            ' began, not on the one used for the check.
            BDados.FecharConexao()

            Using Scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                BicoBO.DefinirBDados(BDados)
                BicoBO._salvar()
                ' Commits only if _salvar returned normally; an exception skips this line and the
                ' scope is disposed uncommitted.
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

#Region "Function Incluir(ByVal Bico As BicoBO) as BicoBO"

    ''' <summary>
    ''' [BO][Bico] Método utilizado para criação de um novo objeto de Bico
    ''' </summary>
    ''' <param name="BicoBO">Retorna um objeto de Bico preenchido com dados para inclusão</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Novo() As BicoBO
        ' Returns a fresh BicoBO bound to this BDados after the Incluir permission check. Nothing
        ' is written to the database: the object becomes a row only when it is later passed to
        ' Incluir.
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' Returning from inside Try still runs Finally, so the connection opened for the check
            ' is closed before the caller receives the new object.
            Return New BicoBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

#End Region

#Region "Function Incluir(ByVal Bico As BicoBO) as BicoBO"

    ''' <summary>
    ''' [BO][Bico] Incluir os dados de um objeto de Bico já carregado
    ''' </summary>
    ''' <param name="Bico">Objeto criado pelo método Novo() ja preenchido com os dados a serem incluídos</param>
    ''' <returns></returns>
    ''' <remarks>Ao finalizar a inclusão o atributo _tipoOperacao da classe Bico será definido novamente como "Alterar"</remarks>
    Public Function Incluir(ByRef Bico As BicoBO) As Integer
        ' Inserts one BicoBO, normally one created by Novo and then filled in, and returns the
        ' Integer that BicoBO._incluir produces. Unlike Salvar and Excluir, no TransactionScope is
        ' created here; the insert runs directly on the connection opened here.
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' Rebinding before the insert makes the write go through this instance's BDados,
            ' whichever BicoBP originally created the object.
            Bico.DefinirBDados(BDados)
            ' The value from _incluir is returned after Finally closes the connection, so the
            ' caller gets the result with the connection already closed.
            Return Bico._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

#End Region

#Region "Sub Alterar(Byval Bico as BicoBO) "

    ''' <summary>
    ''' [BO][Bico] Alterar um objeto do tipo Bico
    ''' </summary>
    ''' <param name="Bico">Objeto de Bico a ser alterardo, deverá conter todos os dados a serem alterados</param>
    ''' <remarks></remarks>
    Public Sub Alterar(ByRef Bico As BicoBO)
        ' Updates one BicoBO through _alterar on the connection opened here. There is no
        ' TransactionScope and no FoiAtualizado test, so the update is attempted even when nothing
        ' changed.
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Bico.DefinirBDados(BDados)
            ' The object was rebound just above, so the update goes through this instance's BDados
            ' even if the object came from elsewhere.
            Bico._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Sub Excluir(ByVal CdPessoaUsuaria As Integer ) as BicoBO"

    ''' <summary>
    ''' [BO][Transaction][Bico] Exclui múltiplos objetos de Bico
    ''' </summary>
    ''' <param name="BicoBO">Coleção de objetos BicoBO a serem excluídos</param>
    ''' <remarks></remarks>
    Public Sub Excluir(
          ByRef BicoBO As List(Of BicoBO),
          Optional ByVal IcSincronizando As Boolean = False
          )

        ' Deletes every BicoBO in the list inside one new transaction scope. There is no change
        ' flag here, so each item is deleted. If any _excluir throws, Complete is skipped and the
        ' scope is disposed without committing, so deletions enlisted in it are rolled back.
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            ' RequiresNew keeps this batch independent of any transaction the caller may already
            ' have open.
            Using Scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.FecharConexao()
                For Each BicoUnico As BicoBO In BicoBO
                    BicoUnico.DefinirBDados(BDados)
                    ' Items are rebound to this BDados and deleted in list order. An empty list
                    ' deletes nothing and still completes the scope.
                    BicoUnico._excluir()
                Next
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

#Region "Sub Excluir(ByVal CdPessoaUsuaria As Integer ) as BicoBO"

    ''' <summary>
    ''' [BO][Transaction][Bico] Exclui um objeto deBico
    ''' </summary>
    ''' <param name="BicoBO"></param>
    ''' <remarks></remarks>
    Public Sub Excluir(
          ByRef BicoBO As BicoBO,
          Optional ByVal IcSincronizando As Boolean = False
          )

        ' Deletes one BicoBO. The permission check runs on its own connection, which is then
        ' closed. A RequiresNew scope is opened, and the connection is reopened inside it before
        ' _excluir runs.
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using Scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                BicoBO.DefinirBDados(BDados)
                BicoBO._excluir()
                ' The commit marker, reached only when _excluir returned normally.
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#End Region


#Region "Function _AbastecimentoBP() as AbastecimentoBP"

    ''' <summary>
    ''' Retorna o objeto AbastecimentoBP com vínculo ao Banco de Dados ativo dessa instância de BicoBP
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function _AbastecimentoBP() As AbastecimentoBP
        ' Builds a new AbastecimentoBP on every call, sharing this BDados and usuarioVO. Its
        ' queries therefore run on whatever connection state this instance has at that moment,
        ' instead of on a separate module connection.
        Return New AbastecimentoBP(BDados, usuarioVO)
    End Function

#End Region

#Region "Function _BicosComQuebraContinuidadeEncerrantesBP() as BicosComQuebraContinuidadeEncerrantesBP"

    ''' <summary>
    ''' Retorna o objeto BicosComQuebraContinuidadeEncerrantesBP com vínculo ao Banco de Dados ativo dessa instância de BicoBP
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function _BicosComQuebraContinuidadeEncerrantesBP() As BicosComQuebraContinuidadeEncerrantesBP
        ' Same sharing rule as _AbastecimentoBP. VerificarSequenciaDeAbastecimentos calls it while
        ' the connection opened there is still in use.
        Return New BicosComQuebraContinuidadeEncerrantesBP(BDados, usuarioVO)
    End Function

#End Region

#Region "Function _acessoPermitido() as Boolean "

    ''' <summary>
    ''' Verificar se o acesso ao BO é possível com o modulo
    ''' </summary>
    ''' <param name="dsMetodo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function _acessoPermitido(
                 ByVal dsMetodo As String
                 ) As Boolean
        ' The result starts as False. Each recognised method name sets it to True, and an
        ' unrecognised name throws instead of returning False, so a bad name surfaces as an error
        ' rather than as a silent denial.
        _acessoPermitido = False

        ' The session user is loaded on every check, using BDados. That is why each caller either
        ' opens the connection first or requires that its caller did. An exception from this
        ' lookup reaches the caller before any Case is evaluated.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' The match is against the literal method names passed by the callers in this class:
        ' Consultar, Incluir, Alterar, Excluir, and the extra Impressao.
        Select Case dsMetodo
            Case "Consultar"
                'Como o Valor Móbile que utiliza webservice permite acesso irrestrito á pessoas que tenham como usuário e senha ao próprio webservice, então não há validações 
                _acessoPermitido = True
            Case "Incluir"
                'Como o Valor Móbile que utiliza webservice permite acesso irrestrito á pessoas que tenham como usuário e senha ao próprio webservice, então não há validações 
                _acessoPermitido = True
            Case "Alterar"
                'Como o Valor Móbile que utiliza webservice permite acesso irrestrito á pessoas que tenham como usuário e senha ao próprio webservice, então não há validações 
                _acessoPermitido = True
            Case "Excluir"
                'Como o Valor Móbile que utiliza webservice permite acesso irrestrito á pessoas que tenham como usuário e senha ao próprio webservice, então não há validações 
                _acessoPermitido = True
            Case "Impressao"
                'Como o Valor Móbile que utiliza webservice permite acesso irrestrito á pessoas que tenham como usuário e senha ao próprio webservice, então não há validações 
                _acessoPermitido = True
            Case Else
                ' A name outside the list, for example a misspelled "Consulta", throws
                ' ErroGenericoException, with the name embedded in the message.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

    End Function

#End Region

#Region "Function ObterBicosQueDeveraoSerBloqueados(ByVal CdPessoaUsuaria As Integer ) as List(Of BicoBO) "

    ''' <summary>
    ''' Buscar bicos que devem sem bloqueados pois estão com a risco de vender mais combustíveis do que tem em algum tanque
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da pessoa usuária responsável pela base de dados</param>
    ''' <param name="CdAutomacaoBomba">Código da automação cadastrada no BackOffice</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ObterBicosQueDeveraoSerBloqueados(ByRef CdPessoaUsuaria As Integer, ByRef CdAutomacaoBomba As Integer) As List(Of BicoBO)

        ' Lists the Bicos the DAL selects for blocking, for one CdPessoaUsuaria and
        ' CdAutomacaoBomba. No access check runs here. Only six identifying columns are mapped:
        ' automation, Bico code, user, logical address, pump number and hose number. Every other
        ' BicoBO property keeps its initial value.
        Dim BicoDAL As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim ListBico As New List(Of BicoBO)
        Try
            BDados.AbrirConexao()
            ' The rule for which Bicos qualify lives entirely in the DAL; this method only maps
            ' the rows it returns.
            dr = BicoDAL._obterBicosQueDeveraoSerBloqueados(BDados, CdPessoaUsuaria, CdAutomacaoBomba)
            While dr.Read()
                Dim obj As New BicoBO(BDados)
                With obj
                    If dr.Item("Cd_AutomacaoBomba") IsNot DBNull.Value Then .CdAutomacaoBomba = CType(dr.Item("Cd_AutomacaoBomba"), Integer) Else .CdAutomacaoBomba = 0
                    If dr.Item("Cd_Bico") IsNot DBNull.Value Then .CdBico = CType(dr.Item("Cd_Bico"), Byte) Else .CdBico = Byte.MinValue
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CType(dr.Item("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0
                    If dr.Item("De_EnderecoLogicoBico") IsNot DBNull.Value Then .DeEnderecoLogicoBico = CType(dr.Item("De_EnderecoLogicoBico"), String) Else .DeEnderecoLogicoBico = String.Empty
                    If dr.Item("No_Bomba") IsNot DBNull.Value Then .NoBomba = CType(dr.Item("No_Bomba"), Integer) Else .NoBomba = 0
                    If dr.Item("No_Mangueira") IsNot DBNull.Value Then .NoMangueira = CType(dr.Item("No_Mangueira"), Integer) Else .NoMangueira = 0
                End With
                ListBico.Add(obj)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return ListBico

    End Function

#End Region

#Region "Function ObterBicosQueDeveraoSerLiberados(ByVal CdPessoaUsuaria As Integer ) as List(Of BicoBO) "

    ''' <summary>
    ''' Buscar bicos que estão bloqueados e devem ser desbloqueados pois estão não há risco de vender mais combustíveis do que tem em algum tanque
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da pessoa usuária responsável pela base de dados</param>
    ''' <param name="CdAutomacaoBomba">Código da automação cadastrada no BackOffice</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ObterBicosQueDeveraoSerLiberados(ByRef CdPessoaUsuaria As Integer, ByRef CdAutomacaoBomba As Integer) As List(Of BicoBO)

        ' Mirror of ObterBicosQueDeveraoSerBloqueados for the opposite DAL query. It uses the same
        ' six-column mapping and likewise runs no access check, opening and closing the connection
        ' itself.
        Dim BicoDAL As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        Dim dr As Common.DbDataReader
        Dim ListBico As New List(Of BicoBO)
        Try
            BDados.AbrirConexao()
            ' The DAL decides which Bicos qualify for release; the rows are mapped in the order it
            ' returns them.
            dr = BicoDAL._obterBicosQueDeveraoSerLiberados(BDados, CdPessoaUsuaria, CdAutomacaoBomba)
            While dr.Read()
                Dim obj As New BicoBO(BDados)
                With obj
                    If dr.Item("Cd_AutomacaoBomba") IsNot DBNull.Value Then .CdAutomacaoBomba = CType(dr.Item("Cd_AutomacaoBomba"), Integer) Else .CdAutomacaoBomba = 0
                    If dr.Item("Cd_Bico") IsNot DBNull.Value Then .CdBico = CType(dr.Item("Cd_Bico"), Byte) Else .CdBico = Byte.MinValue
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CType(dr.Item("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0
                    If dr.Item("De_EnderecoLogicoBico") IsNot DBNull.Value Then .DeEnderecoLogicoBico = CType(dr.Item("De_EnderecoLogicoBico"), String) Else .DeEnderecoLogicoBico = String.Empty
                    If dr.Item("No_Bomba") IsNot DBNull.Value Then .NoBomba = CType(dr.Item("No_Bomba"), Integer) Else .NoBomba = 0
                    If dr.Item("No_Mangueira") IsNot DBNull.Value Then .NoMangueira = CType(dr.Item("No_Mangueira"), Integer) Else .NoMangueira = 0
                End With
                ListBico.Add(obj)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return ListBico

    End Function

#End Region

#Region "Sub AtualizarIcBloqueadoPorFaltaDeCaixa( ByRef CdPessoaUsuaria As Integer, ByRef CdBico As Integer, ByRef IcBloqueadoPorFaltaDeCaixa as Boolean )"

    ''' <summary>
    ''' Atualiza o status do bico relacionado a falta de caixa aberto para fazer a ligação de um local de venda
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da pessoa usuária responsável pela base de dados</param>
    ''' <param name="CdBico">Código do bico</param>
    ''' <param name="IcBloqueadoPorFaltaDeCaixa">Indicador de bico bloqueado por falta de caixa</param>
    ''' <remarks></remarks>
    Public Sub AtualizarIcBloqueadoPorFaltaDeCaixa(ByRef CdPessoaUsuaria As Integer, ByRef CdBico As Integer, ByRef IcBloqueadoPorFaltaDeCaixa As Boolean)

        ' Writes the blocked-for-lack-of-caixa flag for one Bico directly through the DAL. It
        ' opens and closes the connection itself, with no access check and no TransactionScope.
        ' BicoBO objects already loaded in memory are not refreshed by this call.
        Dim BicoDAL As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        Try
            BDados.AbrirConexao()
            BicoDAL._atualizarIcBloqueadoPorFaltaDeCaixa(BDados, CdPessoaUsuaria, CdBico, IcBloqueadoPorFaltaDeCaixa)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

#Region "Sub ReenviarPrecoParaBicos(ByRef CdPessoaUsuaria As Integer ) "

    ''' <summary>
    ''' Reenviar o preço para os bico que já foi enviado ao menos uma vez
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da pessoa usuária responsável pela base de dados</param>
    ''' <remarks></remarks>
    Public Sub ReenviarPrecoParaBicos(ByRef CdPessoaUsuaria As Integer)

        ' Hands the whole resend for one CdPessoaUsuaria to the DAL, which decides which Bicos are
        ' included. This method only opens and closes the connection around that single call.
        Dim BicoDAL As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        Try
            BDados.AbrirConexao()
            BicoDAL._reenviarPrecoParaBicos(BDados, CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

#Region "Sub EnviarPrecoParaBicos(ByRef CdPessoaUsuaria As Integer, ByVal CdProduto As Integer)"

    ''' <summary>
    ''' Enviar preço apenas para o CdProduto informado
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da pessoa usuária responsável pela base de dados</param>
    ''' <param name="CdProduto">Código do Produto</param>
    ''' <remarks></remarks>
    Public Sub EnviarPrecoParaBicos(ByRef CdPessoaUsuaria As Integer, CdProduto As Integer)

        ' Opens the connection, delegates to the Friend _enviarPrecoParaBicos, and closes the
        ' connection in Finally. Code that already holds an open connection calls the Friend
        ' version directly, so its connection is not closed under it.
        Try
            BDados.AbrirConexao()
            _enviarPrecoParaBicos(CdPessoaUsuaria, CdProduto)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

#Region "Sub ResponsabilidadesCaixaNaTrocaDeTurno(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal ListBico As System.Collections.ArrayList)"

    ''' <summary>
    ''' Troca de reponsabilidade de caixa nos bicos informados, o processo de transação impede que hajam alterações parciais em caso de erro
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da pessoa usuária responsável pela base de dados</param>
    ''' <param name="CdCaixa">Código do caixa que ficará responsável pelos bicos na troca de turno</param>
    ''' <param name="ListBico">Lista de códigos de bicos que ficarão sob responsabilidade do referido caixa</param>
    ''' <remarks></remarks>
    Public Sub ResponsabilidadesCaixaNaTrocaDeTurno(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal ListBico As System.Collections.ArrayList)

        ' Moves each listed Bico to CdCaixa in one transaction. For each Bico held by a different
        ' caixa, it closes the previous responsibility record at the latest electronic reading and
        ' switches the Bico to the new caixa. It then rereads the Bico to confirm the switch and
        ' opens a new responsibility record from that same reading. No access check runs here.
        Dim BicoDAL As IBicoDAL = FabricaDeDados.FabricarBicoDAL

        ' A single BicoBO and a single RespBicoBO are reused across all iterations. That is why
        ' RespBico is cleared with Limpar and BicoBO is reloaded with _consultar before each use.
        Dim BicoBO As New BicoBO(BDados)
        Dim RespBico As New RespBicoBO(BDados)
        Try
            ' RequiresNew makes the whole handover one unit of work, independent of any
            ' transaction the caller already has. Any exception thrown inside skips Complete.
            Using Scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                ' The connection is opened only after the scope is created, and it stays open for
                ' every DAL call in the loop and the cleanup after it.
                BDados.AbrirConexao()

                ' Each element is converted to Byte for the Bico key, so an element outside 0 to
                ' 255, or one that is not numeric, throws and aborts the whole handover. An empty
                ' list skips the loop but still runs the cleanup.
                For seq As Integer = 0 To ListBico.Count - 1 'Atualiza responsabilidades em todos os bicos informados

                    With BicoBO
                        .CdPessoaUsuaria = CdPessoaUsuaria
                        .CdBico = CType(ListBico.Item(seq), Byte)
                        ' Loads the Bico's current CdCaixa, DeEnderecoLogicoBico and
                        ' QtDiferencaEncerranteMecanico, which the closing and opening steps below
                        ' rely on.
                        ._consultar()

                        ' For example, a Bico whose CdCaixa is already 7, handed over to caixa 7,
                        ' produces no change to any responsibility record.
                        If CdCaixa <> .CdCaixa Then  ' se o ultimo caixa for o que estiver vindo não atualizar as responsabilidades

                            With RespBico
                                ' Clears values left over from the previous Bico, so no earlier
                                ' key or reading leaks into this record.
                                .Limpar()

                                .CdPessoaUsuaria = BicoBO.CdPessoaUsuaria
                                .CdBico = BicoBO.CdBico
                                ' Asks the DAL which caixa holds this Bico's latest
                                ' responsibility, given the incoming CdCaixa. The DAL's answer
                                ' becomes the key of the record to close.
                                .CdCaixa = _obterUltimoCaixaQueAssumiuResponsabilidade(BicoBO.CdPessoaUsuaria, BicoBO.CdBico, CdCaixa)

                                'Caso o retorno seja 0 o bico não tem nenhuma responsabilidade a ser fechada, apenas a recem aberta
                                If .CdCaixa <> 0 Then
                                    ' Loads the responsibility record being closed, so that its
                                    ' opening reading is available for the sale calculation below.
                                    ._consultar()

                                    'Atualiza o encerrante de fechamento da responsabilidade que estará sendo fechada
                                    .NoEncerranteEletronicoFechamento = _obterUltimoEncerranteEletronico(BicoBO.CdPessoaUsuaria, BicoBO.DeEnderecoLogicoBico)
                                    ' The mechanical reading is derived rather than read: the
                                    ' electronic closing reading plus the Bico's fixed offset. For
                                    ' example, an electronic reading of 12345.6 with
                                    ' QtDiferencaEncerranteMecanico 2.0 gives a mechanical closing
                                    ' of 12347.6.
                                    .NoEncerranteMecanicoFechamento = .NoEncerranteEletronicoFechamento + BicoBO.QtDiferencaEncerranteMecanico

                                    ' The volume sold under the closing responsibility is the
                                    ' electronic difference. For example, an opening of 12000.0
                                    ' and a closing of 12345.6 give a QtVenda of 345.6. The
                                    ' mechanical offset cancels out, so it plays no part here.
                                    .QtVenda = .NoEncerranteEletronicoFechamento - .NoEncerranteEletronicoAbertura

                                    'Atualiza a responsabilidade a qual estara sendo fechada
                                    ._alterarRespBico()
                                End If

                            End With

                            ' The switch of the Bico to the new caixa is done by the DAL. The same
                            ' list element is converted to Integer for this call, where the BicoBO
                            ' key used Byte.
                            _atualizarResponsabilidades(CdPessoaUsuaria, CType(ListBico.Item(seq), Integer), CdCaixa)

                            ' Rereads the Bico so the caixa actually stored by the DAL can be
                            ' compared with the requested one.
                            BicoBO._consultar()

                            ' If the stored caixa still differs, this exception skips Complete,
                            ' and the handover's work is not committed.
                            If BicoBO.CdCaixa <> CdCaixa Then
                                Throw New Exception("Nao foi possivel gravar a responsabilidade no Bico")
                            End If

                            'Cria um registro de responsabilidades para fazer o registro do novo responsavel
                            With New RespBicoBO(BDados)
                                .CdPessoaUsuaria = CdPessoaUsuaria
                                .CdCaixa = CdCaixa
                                .CdBico = CType(ListBico.Item(seq), Byte)
                                ' Stamped with the local clock of the machine running this code,
                                ' not a database time.
                                .DtRespBico = Now
                                ' The new responsibility opens from the same latest electronic
                                ' reading used to close the previous one, so consecutive records
                                ' meet at one reading. For example, a previous closing of 12345.6
                                ' becomes the new opening 12345.6, with a mechanical opening of
                                ' 12347.6 for an offset of 2.0.
                                .NoEncerranteEletronicoAbertura = _obterUltimoEncerranteEletronico(BicoBO.CdPessoaUsuaria, BicoBO.DeEnderecoLogicoBico)
                                .NoEncerranteMecanicoAbertura = .NoEncerranteEletronicoAbertura + BicoBO.QtDiferencaEncerranteMecanico

                                'Grava o registro de responsabilidades para fazer o registro do novo responsavel
                                ._incluir()
                            End With

                        End If

                    End With

                Next

                'sempre deve ser executado esse comando para garantir
                _excluirResponsabilidadeDeCaixaFechado(CdPessoaUsuaria)

                ' Reached only after every listed Bico and the cleanup finished without an
                ' exception; it marks the scope to commit.
                Scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope has been disposed, whether or not it committed.
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

#Region "Function ObterTipoControleResponsabilidadeDoBico(ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer) As Integer"

    ''' <summary>
    ''' Retorna o tipo de controle de responsabilidade do bico
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da pessoa usuária responsável pela base de dados</param>
    ''' <param name="CdBico">Código do bico</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ObterTipoControleResponsabilidadeDoBico(ByRef CdPessoaUsuaria As Integer, CdBico As Integer) As Integer

        Dim BicoDAL As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        Dim NoTipoControleResponsabilidade As Integer
        Try
            BDados.AbrirConexao()
            ' The DAL's value is returned unchanged, with no interpretation here; the connection
            ' is opened and closed around that one call.
            NoTipoControleResponsabilidade = BicoDAL._obterTipoControleResponsabilidadeDoBico(BDados, CdPessoaUsuaria, CdBico)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return NoTipoControleResponsabilidade

    End Function

#End Region

#Region "Function VerificaSeHouveTrocaDeTurno(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Boolean"

    ''' <summary>
    ''' Verifica se no litoral houve mudança de responsabilidade nos bicos
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da pessoa usuaria</param>
    ''' <param name="CdCaixa">Código do caixa atual</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function VerificaSeHouveTrocaDeTurno(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Boolean

        Dim BicoDAL As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        Try
            BDados.AbrirConexao()
            ' Returning from inside Try still runs Finally, so the connection is closed before the
            ' Boolean reaches the caller.
            Return BicoDAL._verificaSeHouveTrocaDeTurno(BDados, CdPessoaUsuaria, CdCaixa)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

#End Region

#Region "Function ObterControleDeEncerrante(ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date, ByVal DtFinal As Date) As Integer"

    ''' <summary>
    ''' Retorna um arraylist com as linha do txt a seres gravadas
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da pessoa Usuaria</param>
    ''' <param name="DtInicial">Data Inicial</param>
    ''' <param name="DtFinal">Data Final</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ObterControleDeEncerrante(ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date, ByVal DtFinal As Date) As List(Of RelatorioVO)

        ' Reads the report lines for CdPessoaUsuaria between DtInicial and DtFinal. Each line is
        ' wrapped in a RelatorioVO holding its text and report number, in the order the DAL
        ' returns them.
        Dim POSDAL As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        Dim dr As Common.DbDataReader
        Dim ListLinha As New List(Of RelatorioVO)
        Try
            BDados.AbrirConexao()
            dr = POSDAL._obterControleDeEncerrante(BDados, CdPessoaUsuaria, DtInicial, DtFinal)
            While dr.Read()
                Dim obj As New RelatorioVO
                With obj
                    ' A null Ds_Linha becomes the string "0" (CStr(0)), not an empty string, so a
                    ' consumer that writes the lines out gets a 0 for each null line.
                    If dr.Item("Ds_Linha") IsNot DBNull.Value Then .DsLinha = CType(dr.Item("Ds_Linha"), String) Else .DsLinha = CStr(0)
                    If dr.Item("No_Relatorio") IsNot DBNull.Value Then .NoRelatorio = CType(dr.Item("No_Relatorio"), Integer) Else .NoRelatorio = 0
                End With
                ListLinha.Add(obj)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return ListLinha

    End Function

#End Region

#Region "Function ObterQuantidadeDeBico(ByVal CdPessoaUsuaria As Integer, ByVal IcBicoAtivo As Integer) As Integer"

    ''' <summary>
    ''' Retorna um arraylist com as linha do txt a seres gravadas
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da pessoa Usuaria</param>
    ''' <param name="IcBicoAtivo">Indicador de bico ativo</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ObterQuantidadeDeBico(ByVal CdPessoaUsuaria As Integer, ByVal IcBicoAtivo As Integer) As Integer

        Dim POSDAL As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        Dim CdBico As Integer
        Try
            BDados.AbrirConexao()
            ' A single scalar from the DAL for the given CdPessoaUsuaria and IcBicoAtivo filter,
            ' returned as is after the connection closes.
            CdBico = POSDAL._obterQuantidadeDeBico(BDados, CdPessoaUsuaria, IcBicoAtivo)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return CdBico

    End Function

#End Region

#Region "Function BicosComRemanescente(ByVal CdPessoaUsuaria As Integer) As List(Of BicoBO)"

    ''' <summary>
    ''' Retorna Bico que possuem remanscente de abastecimento não efetivado
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da pessoa Usuaria</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function BicosComRemanescente(ByVal CdPessoaUsuaria As Integer) As List(Of BicoBO)

        ' Public, connection-managing variant that maps only six identifying columns.
        ' VerificarSequenciaDeAbastecimentos uses the Friend _bicosComRemanescente instead,
        ' because it needs Ic_ExisteQuebraContinuidadeEncerrante, which this mapping never reads.
        ' Unlike the Friend version, it does not reject a CdPessoaUsuaria of zero.
        Dim BicoDAL As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim ListBico As New List(Of BicoBO)
        Try
            BDados.AbrirConexao()
            dr = BicoDAL._bicosComRemanescente(BDados, CdPessoaUsuaria)
            While dr.Read()
                Dim obj As New BicoBO(BDados)
                With obj
                    If dr.Item("Cd_AutomacaoBomba") IsNot DBNull.Value Then .CdAutomacaoBomba = CType(dr.Item("Cd_AutomacaoBomba"), Integer) Else .CdAutomacaoBomba = 0
                    If dr.Item("Cd_Bico") IsNot DBNull.Value Then .CdBico = CType(dr.Item("Cd_Bico"), Byte) Else .CdBico = Byte.MinValue
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CType(dr.Item("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0
                    If dr.Item("De_EnderecoLogicoBico") IsNot DBNull.Value Then .DeEnderecoLogicoBico = CType(dr.Item("De_EnderecoLogicoBico"), String) Else .DeEnderecoLogicoBico = String.Empty
                    If dr.Item("No_Bomba") IsNot DBNull.Value Then .NoBomba = CType(dr.Item("No_Bomba"), Integer) Else .NoBomba = 0
                    If dr.Item("No_Mangueira") IsNot DBNull.Value Then .NoMangueira = CType(dr.Item("No_Mangueira"), Integer) Else .NoMangueira = 0
                End With
                ListBico.Add(obj)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return ListBico

    End Function

#End Region

#Region "Function EncerranteInicialFinalEVenda(ByVal CdPessoaUsuaria As Integer, ByVal DtVerificacao As Date) As List(Of BicoBO)"

    ''' <summary>
    ''' Retorna Bico que possuem remanscente de abastecimento não efetivado
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da pessoa Usuaria</param>
    ''' <param name="DtVerificacao">Data de verificação</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function EncerranteInicialFinalEVenda(ByVal CdPessoaUsuaria As Integer, ByVal DtVerificacao As Date) As List(Of BicoBO)

        ' Returns, for each Bico on DtVerificacao, the DAL's initial encerrante, final encerrante
        ' and sold quantity. These are the three inputs that
        ' VerificarDivergenciaVendasEncerrantesECF compares. It opens and closes the connection
        ' itself.
        Dim BicoDAL As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim ListBico As New List(Of BicoBO)
        Try
            BDados.AbrirConexao()
            dr = BicoDAL._encerranteInicialFinalEVenda(BDados, CdPessoaUsuaria, DtVerificacao)
            While dr.Read()
                Dim obj As New BicoBO(BDados)
                With obj
                    If dr.Item("Cd_Bico") IsNot DBNull.Value Then .CdBico = CType(dr.Item("Cd_Bico"), Byte) Else .CdBico = Byte.MinValue
                    If dr.Item("No_SequenciaDeEncerrante") IsNot DBNull.Value Then .NoSequenciaDeEncerrante = CType(dr.Item("No_SequenciaDeEncerrante"), Integer) Else .NoSequenciaDeEncerrante = 0
                    If dr.Item("No_EncerranteInicial") IsNot DBNull.Value Then .NoEncerranteInicial = CType(dr.Item("No_EncerranteInicial"), Double) Else .NoEncerranteInicial = 0
                    ' NoEncerranteFinal and QtVenda are filled only by this mapping among the
                    ' methods in this class.
                    If dr.Item("No_EncerranteFinal") IsNot DBNull.Value Then .NoEncerranteFinal = CType(dr.Item("No_EncerranteFinal"), Double) Else .NoEncerranteFinal = 0
                    ' Qt_Venda is read as Decimal while both encerrantes are Double, so the
                    ' divergence calculation that uses them mixes the two types.
                    If dr.Item("Qt_Venda") IsNot DBNull.Value Then .QtVenda = CType(dr.Item("Qt_Venda"), Decimal) Else .QtVenda = 0
                End With
                ListBico.Add(obj)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return ListBico

    End Function

#End Region

#Region "Function VerificarSequenciaDeAbastecimentos( ByVal CdPessoaUsuaria As Integer, ByVal DtVerificacao As Date, ByRef DsResultado As String ) As Boolean"

    ''' <summary>
    ''' Verificar sequencias de abastecimentos para emissão de cupons não quebrados
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da pessoa Usuaria</param>
    ''' <param name="DtVerificacao">Data de verificação</param>
    ''' <param name="DsResultado">Resultado da verificação passada  como referencia</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function VerificarSequenciaDeAbastecimentos(ByVal CdPessoaUsuaria As Integer, ByVal DtVerificacao As Date, ByRef DsResultado As String) As Boolean

        ' Opens the connection and loads the Bicos with pending remnants through the
        ' connection-neutral _bicosComRemanescente. For each Bico flagged with a continuity break,
        ' it has AbastecimentoBP check that Bico's reading sequence for DtVerificacao, passing
        ' DsResultado by reference so that class can append to it. The Boolean returned is decided
        ' by the final query below.
        Dim ListBico As New List(Of BicoBO)
        Dim BicoUnicoBO As New BicoBO(BDados)
        Try
            Dim Concluido As Boolean
            Dim ConcluidoNoBico As Boolean

            ' Opened here because both the Friend query and the child BPs below use this BDados
            ' without opening it themselves.
            BDados.AbrirConexao()

            'Obtem bicos com remanescente de encerrantes abertos
            ListBico = _bicosComRemanescente(CdPessoaUsuaria)
            Concluido = True
            ' Bicos without the continuity flag are skipped. For the others, an AbastecimentoBP
            ' built on this same BDados does the per-Bico work.
            For Each itemBico As BicoBO In ListBico
                'Somente se houver quebra de encerrante no bico
                If itemBico.IcExisteQuebraContinuidadeEncerrante Then
                    'Verifica as sequencias de leitura de encerrante nao quebrada no bico atual do laço
                    ConcluidoNoBico = _AbastecimentoBP.VerificarSequenciaDeAbastecimentos(CdPessoaUsuaria, itemBico.CdBico, itemBico.DeEnderecoLogicoBico, DtVerificacao, DsResultado)
                    If ConcluidoNoBico = False Then
                        Concluido = False
                    End If
                End If
            Next

            'caso haja algum pendente emitir rotina para resolve-lo
            Concluido = _BicosComQuebraContinuidadeEncerrantesBP.VicoComQuebraContinuidadeEncerrantes(CdPessoaUsuaria).Count <= 0

            ' The value comes from the assignment just above: True when
            ' VicoComQuebraContinuidadeEncerrantes returns an empty list for CdPessoaUsuaria,
            ' False while it still lists any Bico. For example, two remaining entries give Count
            ' 2, so the method returns False.
            Return Concluido

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

#End Region

#Region "Function VerificarDivergenciaVendasEncerrantesECF( ByVal CdPessoaUsuaria As Integer, ByVal DtVerificacao As Date, ByRef DsResultado As String ) As Boolean"

    ''' <summary>
    ''' Verificar sequencias de divergencias entre encerrantes e vendas em cupom fiscal para emissão de cupons não quebrados
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da pessoa Usuaria</param>
    ''' <param name="DtVerificacao">Data de verificação</param>
    ''' <param name="DsResultado">Resultado da verificação passada  como referencia</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function VerificarDivergenciaVendasEncerrantesECF(ByVal CdPessoaUsuaria As Integer, ByVal DtVerificacao As Date, ByRef DsResultado As String) As Boolean

        ' Compares, for each Bico on DtVerificacao, the volume implied by the encerrantes with the
        ' quantity sold, and appends a message to DsResultado for each divergence. It returns
        ' False when any divergence was found and True otherwise. DsResultado is only appended to,
        ' never reset, so any text the caller put in it is kept.
        Dim ListBico As New List(Of BicoBO)
        ' Concluido records that a divergence was found. Concluidoo starts as True and is the
        ' value actually returned.
        Dim Concluido As Boolean = False
        Dim VendaBico As Decimal
        Dim Concluidoo As Boolean = True

        Try

            BDados.AbrirConexao()

            'Obtem bicos com remanescente de encerrantes abertos
            ListBico = EncerranteInicialFinalEVenda(CdPessoaUsuaria, DtVerificacao)
            For Each itemBico As BicoBO In ListBico
                ' Unexplained volume = final - initial - sold. For example, a final reading of
                ' 1500.5, an initial of 1000.0 and a sale of 499.0 give 1.5.
                VendaBico = itemBico.NoEncerranteFinal - itemBico.NoEncerranteInicial - itemBico.QtVenda
                ' Only a gap of at least one unit counts: 1.5 is reported, while 0.8 is tolerated.
                ' A negative gap, where more was sold than the encerrantes show, is never
                ' reported.
                If VendaBico >= 1 Then
                    ' Messages are concatenated with no separator between Bicos. The ###,###,##0.0
                    ' format shows one decimal with the current culture's group separator, so
                    ' 1500.5 prints as 1,500.5 under an English culture.
                    DsResultado = DsResultado & "Diverengia entre a venda por encerrante e por cupom fiscal no bico:" & itemBico.CdBico & ", [EF=" & Format(itemBico.NoEncerranteFinal, "###,###,##0.0") & "], [EI=" & Format(itemBico.NoEncerranteInicial, "###,###,##0.0") & "] e [Venda=" & Format(itemBico.QtVenda, "###,###,##0.0") & "]"
                    Concluido = True
                End If
            Next

            ' For example, one divergent Bico sets Concluido to True, so the method returns False.
            ' With no divergence, Concluidoo stays True.
            If Concluido = True Then
                Concluidoo = False
            End If

            Return Concluidoo

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

#End Region

#Region "Function TanquesLigadosAoBico(ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer) As List(Of BicoBO)"

    ''' <summary>
    ''' Retorna o nome dos tanques ligados ao bico informado
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da pessoa Usuaria</param>
    ''' <param name="CdBico">Código do bico</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function TanquesLigadosAoBico(ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer) As List(Of BicoBO)

        Try
            BDados.AbrirConexao()
            ' Wraps the connection-neutral _tanquesLigadosAoBico with an open and a close; callers
            ' already holding an open connection call that method directly.
            Return _tanquesLigadosAoBico(CdPessoaUsuaria, CdBico)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

#End Region

#Region "Sub _atulizarLiberacaoBico( ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer, ByVal CdCaixa As Integer, ByVal CdVeiculo As String, ByVal NoTipoPagamento As Integer, ByVal NoTipoVencimento As Integer, ByVal IcBaixaAutomatica As Boolean, ByVal VlAbastecimento As Decimal, ByVal TxDescontoAbastecimento As Decimal, ByVal AutorizarAbastecimento As Boolean, ByVal NoHodometro As Integer )"

    ''' <summary>
    ''' Atualiza a liberação do bico para abastecimento
    ''' </summary>
    ''' <param name="BDados">Objeto de acesso ao banco</param>
    ''' <param name="CdPessoaUsuaria">Código da pessoa</param>
    ''' <param name="CdBico">Código do bico</param>
    ''' <param name="CdCaixa">Código do caixa</param>
    ''' <param name="CdVeiculo">Código do veículo</param>
    ''' <param name="NoTipoPagamento">Tipo de pagamento</param>
    ''' <param name="NoTipoVencimento">Tipo de vencimento</param>
    ''' <param name="IcBaixaAutomatica">Indicador de baixa automática</param>
    ''' <param name="VlAbastecimento">Valor do Abastecimento</param>
    ''' <param name="TxDescontoAbastecimento">Taxa de desconto do abastecimento</param>
    ''' <param name="AutorizarAbastecimento">Indicador para autorizar abastecimento</param>
    ''' <param name="NoHodometro">Número do hodometro</param>
    ''' <remarks></remarks>
    Friend Sub _atulizarLiberacaoBico(
     ByRef BDados As BancoDeDados,
     ByRef CdPessoaUsuaria As Integer,
     ByRef CdBico As Integer,
     ByRef CdCaixa As Integer,
     ByRef CdVeiculo As String,
     ByRef NoTipoPagamento As Integer,
     ByRef NoTipoVencimento As Integer,
     ByRef IcBaixaAutomatica As Boolean,
     ByRef VlAbastecimento As Decimal,
     ByRef TxDescontoAbastecimento As Decimal,
     ByRef AutorizarAbastecimento As Boolean,
     ByRef NoHodometro As Integer
     )

        ' Passes every value straight to the DAL using the BancoDeDados given as a parameter,
        ' which shadows the BDados property. No connection is opened or closed and no access check
        ' runs, so the caller supplies an open connection.
        Dim BicoDAL As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        BicoDAL._atulizarLiberacaoBico(BDados, CdPessoaUsuaria, CdBico, CdCaixa, CdVeiculo, NoTipoPagamento, NoTipoVencimento, IcBaixaAutomatica, VlAbastecimento, TxDescontoAbastecimento, AutorizarAbastecimento, NoHodometro)

    End Sub

#End Region

#Region "Function ExisteQuebraContinuidadeEncerrante( ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer, ByVal NoSequenciaDeEncerrante As Integer ) As Boolean"

    ''' <summary>
    ''' Verifica se existe quebra de continudiade de encerrante no bico informado
    ''' </summary>
    ''' <param name="BDados">Objeto de acesso ao banco</param>
    ''' <param name="CdPessoaUsuaria">Código da pessoa</param>
    ''' <param name="CdBico">Código do bico</param>
    ''' <param name="NoSequenciaDeEncerrante">Número Sequencial de Encerrante</param>
    ''' <returns>Verdadeiro se existe quebra no bico informado</returns>
    ''' <remarks></remarks>
    Friend Function ExisteQuebraContinuidadeEncerrante(
    ByRef BDados As BancoDeDados,
    ByRef CdPessoaUsuaria As Integer,
    ByRef CdBico As Integer,
    ByRef NoSequenciaDeEncerrante As Integer
    ) As Boolean

        ' Also uses the BancoDeDados parameter rather than this instance's. It returns True when
        ' the DAL's count is above zero; otherwise it ends with the False assigned to the function
        ' name. For example, a count of 0 gives False, and a count of 1 or more gives True.
        Dim BicoDAL As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        ExisteQuebraContinuidadeEncerrante = False
        If BicoDAL._existeQuebraContinuidadeEncerrante(BDados, CdPessoaUsuaria, CdBico, NoSequenciaDeEncerrante) > 0 Then
            Return True
        End If

    End Function

#End Region

#Region "Function _obterUltimoCaixaQueAssumiuResponsabilidade(ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer) As Integer"

    ''' <summary>
    ''' Retorna o caixa que está abrindo a última responsabilidade no bico informado
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da pessoa Usuaria</param>
    ''' <param name="CdBico">Código do bico</param>
    ''' <param name="CdCaixaAtual">Código do caixa Atual</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function _obterUltimoCaixaQueAssumiuResponsabilidade(ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer, ByVal CdCaixaAtual As Integer) As Integer

        Dim DAL As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        ' Connection-neutral DAL call, run during the handover on the connection opened there. The
        ' handover treats a result of 0 as having no previous responsibility to close.
        Return DAL._obterUltimoCaixaQueAssumiuResponsabilidade(BDados, CdPessoaUsuaria, CdBico, CdCaixaAtual)

    End Function

#End Region

#Region "Function _obterUltimoEncerranteEletronico(ByVal CdPessoaUsuaria As Integer, ByVal DeEnderecoLogicoBico As String) As Decimal"

    ''' <summary>
    ''' Traz o último encerrante eletrônico no bico informado
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da pessoa Usuaria</param>
    ''' <param name="DeEnderecoLogicoBico">Endereço lógico do bico</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function _obterUltimoEncerranteEletronico(ByVal CdPessoaUsuaria As Integer, ByVal DeEnderecoLogicoBico As String) As Decimal

        Dim DAL As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        ' Connection-neutral. During a handover, the returned value serves both as the closing
        ' reading of the old responsibility and as the opening reading of the new one.
        Return DAL._obterUltimoEncerranteEletronico(BDados, CdPessoaUsuaria, DeEnderecoLogicoBico)

    End Function

#End Region

#Region "Sub _atualizarResponsabilidades(ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer, ByVal CdCaixa As Integer)"

    ''' <summary>
    ''' Atualiza as responsabilidades do bico para o caixa passado
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da pessoa Usuaria</param>
    ''' <param name="CdBico">Código do bico</param>
    ''' <param name="CdCaixa">Código do caixa</param>
    ''' <remarks></remarks>
    Friend Sub _atualizarResponsabilidades(ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer, ByVal CdCaixa As Integer)

        Dim DAL As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        ' The DAL update that switches the Bico's caixa; the handover rereads the Bico afterwards
        ' to confirm it took effect.
        DAL._atualizarResponsabilidades(BDados, CdPessoaUsuaria, CdBico, CdCaixa)

    End Sub

#End Region

#Region "Sub _excluirResponsabilidadeDeCaixaFechado(ByVal CdPessoaUsuaria As Integer)"

    ''' <summary>
    ''' Exclui os registros do historico de responsabilidades que estivam com seus caixas fechados
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da pessoa Usuaria</param>
    ''' <remarks></remarks>
    Friend Sub _excluirResponsabilidadeDeCaixaFechado(ByVal CdPessoaUsuaria As Integer)

        Dim DAL As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        ' Cleanup that the handover calls once, after its loop and inside its transaction, even
        ' when no Bico changed caixa.
        DAL._excluirResponsabilidadeDeCaixaFechado(BDados, CdPessoaUsuaria)

    End Sub

#End Region

#Region "Sub _enviarPrecoParaBicos(ByRef CdPessoaUsuaria As Integer, ByVal CdProduto As Integer)"

    ''' <summary>
    ''' Enviar preço apenas para o CdProduto informado, sem usar o BDados
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da pessoa usuária responsável pela base de dados</param>
    ''' <param name="CdProduto">Código do Produto</param>
    ''' <remarks></remarks>
    Friend Sub _enviarPrecoParaBicos(ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer)

        Dim DAL As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        ' Uses this instance's BDados, which must already be open; EnviarPrecoParaBicos opens it
        ' before calling here.
        DAL._enviarPrecoParaBicos(BDados, CdPessoaUsuaria, CdProduto)

    End Sub

#End Region

#Region "Function _bicosComRemanescente(ByVal CdPessoaUsuaria As Integer) As List(Of BicoBO)"

    ''' <summary>
    ''' Retorna Bico que possuem remanscente de abastecimento não efetivado
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da pessoa Usuaria</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function _bicosComRemanescente(ByVal CdPessoaUsuaria As Integer) As List(Of BicoBO)

        ' Rejects a CdPessoaUsuaria of zero before touching the DAL. Unlike Consultar, no access
        ' check runs and no connection is opened, so the caller must already have BDados open.
        If CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da bicos com remanescente, não foi informado o código CdPessoaUsuaria para pesquisa")

        Dim BicoDAL As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim ListBico As New List(Of BicoBO)
        Try
            ' The reader is read on the caller's open connection; only the reader is closed in
            ' Finally.
            dr = BicoDAL._bicosComRemanescente(BDados, CdPessoaUsuaria)
            While dr.Read()
                Dim BicoBO As New BicoBO(BDados)
                With BicoBO
                    If dr.Item("Cd_Agencia") IsNot DBNull.Value Then .CdAgencia = CType(dr.Item("Cd_Agencia"), Integer) Else .CdAgencia = 0
                    If dr.Item("Cd_AltPreco") IsNot DBNull.Value Then .CdAltPreco = CType(dr.Item("Cd_AltPreco"), Byte) Else .CdAltPreco = Byte.MinValue
                    If dr.Item("Cd_AutomacaoBomba") IsNot DBNull.Value Then .CdAutomacaoBomba = CType(dr.Item("Cd_AutomacaoBomba"), Integer) Else .CdAutomacaoBomba = 0
                    If dr.Item("Cd_Banco") IsNot DBNull.Value Then .CdBanco = CType(dr.Item("Cd_Banco"), Integer) Else .CdBanco = 0
                    If dr.Item("Cd_Bico") IsNot DBNull.Value Then .CdBico = CType(dr.Item("Cd_Bico"), Byte) Else .CdBico = Byte.MinValue
                    If dr.Item("Cd_Bomba") IsNot DBNull.Value Then .CdBomba = CType(dr.Item("Cd_Bomba"), Integer) Else .CdBomba = 0
                    If dr.Item("Cd_Caixa") IsNot DBNull.Value Then .CdCaixa = CType(dr.Item("Cd_Caixa"), Integer) Else .CdCaixa = 0
                    If dr.Item("Cd_Conta") IsNot DBNull.Value Then .CdConta = CType(dr.Item("Cd_Conta"), String) Else .CdConta = String.Empty
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CType(dr.Item("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0
                    If dr.Item("Cd_Produto") IsNot DBNull.Value Then .CdProduto = CType(dr.Item("Cd_Produto"), Integer) Else .CdProduto = 0
                    If dr.Item("Cd_SisTubulacao") IsNot DBNull.Value Then .CdSisTubulacao = CType(dr.Item("Cd_SisTubulacao"), Byte) Else .CdSisTubulacao = Byte.MinValue
                    If dr.Item("Cd_Veiculo") IsNot DBNull.Value Then .CdVeiculo = CType(dr.Item("Cd_Veiculo"), String) Else .CdVeiculo = String.Empty
                    If dr.Item("De_EnderecoLogicoBico") IsNot DBNull.Value Then .DeEnderecoLogicoBico = CType(dr.Item("De_EnderecoLogicoBico"), String) Else .DeEnderecoLogicoBico = String.Empty
                    If dr.Item("De_Status") IsNot DBNull.Value Then .DeStatus = CType(dr.Item("De_Status"), String) Else .DeStatus = String.Empty
                    If dr.Item("Ds_Bico") IsNot DBNull.Value Then .DsBico = CType(dr.Item("Ds_Bico"), String) Else .DsBico = String.Empty
                    If dr.Item("Ds_SequenciaLeituraEncerrante") IsNot DBNull.Value Then .DsSequenciaLeituraEncerrante = CType(dr.Item("Ds_SequenciaLeituraEncerrante"), String) Else .DsSequenciaLeituraEncerrante = String.Empty
                    If dr.Item("Fl_AlterarPrecoAutomacao") IsNot DBNull.Value Then .FlAlterarPrecoAutomacao = CType(dr.Item("Fl_AlterarPrecoAutomacao"), Boolean) Else .FlAlterarPrecoAutomacao = False
                    If dr.Item("Fl_AutorizarAbastecimento") IsNot DBNull.Value Then .FlAutorizarAbastecimento = CType(dr.Item("Fl_AutorizarAbastecimento"), Boolean) Else .FlAutorizarAbastecimento = False
                    If dr.Item("Fl_BloquearBico") IsNot DBNull.Value Then .FlBloquearBico = CType(dr.Item("Fl_BloquearBico"), Boolean) Else .FlBloquearBico = False
                    If dr.Item("Hr_UltimaConferenciaEncerrante") IsNot DBNull.Value Then .HrUltimaConferenciaEncerrante = CType(dr.Item("Hr_UltimaConferenciaEncerrante"), Date) Else .HrUltimaConferenciaEncerrante = Date.MinValue
                    If dr.Item("Ic_BaixaAutomatica") IsNot DBNull.Value Then .IcBaixaAutomatica = CType(dr.Item("Ic_BaixaAutomatica"), Boolean) Else .IcBaixaAutomatica = False
                    If dr.Item("Ic_BloqueadoPorFaltaDeCaixa") IsNot DBNull.Value Then .IcBloqueadoPorFaltaDeCaixa = CType(dr.Item("Ic_BloqueadoPorFaltaDeCaixa"), Boolean) Else .IcBloqueadoPorFaltaDeCaixa = False
                    If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(dr.Item("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
                    If dr.Item("Nm_ComputadorBaixaAutomatica") IsNot DBNull.Value Then .NmComputadorBaixaAutomatica = CType(dr.Item("Nm_ComputadorBaixaAutomatica"), String) Else .NmComputadorBaixaAutomatica = String.Empty
                    If dr.Item("Nm_IdDocumento") IsNot DBNull.Value Then .NmIdDocumento = CType(dr.Item("Nm_IdDocumento"), String) Else .NmIdDocumento = String.Empty
                    If dr.Item("No_Bomba") IsNot DBNull.Value Then .NoBomba = CType(dr.Item("No_Bomba"), Integer) Else .NoBomba = 0
                    If dr.Item("No_ChecksumPAF") IsNot DBNull.Value Then .NoChecksumPAF = CType(dr.Item("No_ChecksumPAF"), Integer) Else .NoChecksumPAF = 0
                    If dr.Item("No_EncerranteInicial") IsNot DBNull.Value Then .NoEncerranteInicial = CType(dr.Item("No_EncerranteInicial"), Double) Else .NoEncerranteInicial = 0
                    If dr.Item("No_Hodometro") IsNot DBNull.Value Then .NoHodometro = CType(dr.Item("No_Hodometro"), Integer) Else .NoHodometro = 0
                    If dr.Item("No_Mangueira") IsNot DBNull.Value Then .NoMangueira = CType(dr.Item("No_Mangueira"), Integer) Else .NoMangueira = 0
                    If dr.Item("No_SequenciaDeEncerrante") IsNot DBNull.Value Then .NoSequenciaDeEncerrante = CType(dr.Item("No_SequenciaDeEncerrante"), Integer) Else .NoSequenciaDeEncerrante = 0
                    If dr.Item("No_TipoControleResponsabilidade") IsNot DBNull.Value Then .NoTipoControleResponsabilidade = CType(dr.Item("No_TipoControleResponsabilidade"), Byte) Else .NoTipoControleResponsabilidade = Byte.MinValue
                    If dr.Item("No_TipoPagamento") IsNot DBNull.Value Then .NoTipoPagamento = CType(dr.Item("No_TipoPagamento"), Byte) Else .NoTipoPagamento = Byte.MinValue
                    If dr.Item("No_TipoVencimento") IsNot DBNull.Value Then .NoTipoVencimento = CType(dr.Item("No_TipoVencimento"), Byte) Else .NoTipoVencimento = Byte.MinValue
                    If dr.Item("No_UltEncerrante") IsNot DBNull.Value Then .NoUltEncerrante = CType(dr.Item("No_UltEncerrante"), Double) Else .NoUltEncerrante = 0
                    If dr.Item("No_UltEncerranteAutomacao") IsNot DBNull.Value Then .NoUltEncerranteAutomacao = CType(dr.Item("No_UltEncerranteAutomacao"), Double) Else .NoUltEncerranteAutomacao = 0
                    If dr.Item("No_UltimoSequencialAutomacaoConferido") IsNot DBNull.Value Then .NoUltimoSequencialAutomacaoConferido = CType(dr.Item("No_UltimoSequencialAutomacaoConferido"), Integer) Else .NoUltimoSequencialAutomacaoConferido = 0
                    If dr.Item("Qt_AbaMed") IsNot DBNull.Value Then .QtAbaMed = CType(dr.Item("Qt_AbaMed"), Double) Else .QtAbaMed = 0
                    If dr.Item("Qt_Diferenca") IsNot DBNull.Value Then .QtDiferenca = CType(dr.Item("Qt_Diferenca"), Integer) Else .QtDiferenca = 0
                    If dr.Item("Qt_DiferencaEncerranteMecanico") IsNot DBNull.Value Then .QtDiferencaEncerranteMecanico = CType(dr.Item("Qt_DiferencaEncerranteMecanico"), Double) Else .QtDiferencaEncerranteMecanico = 0
                    If dr.Item("Qt_Emitir") IsNot DBNull.Value Then .QtEmitir = CType(dr.Item("Qt_Emitir"), Double) Else .QtEmitir = 0
                    If dr.Item("Qt_LitrosReinicioAutomacao") IsNot DBNull.Value Then .QtLitrosReinicioAutomacao = CType(dr.Item("Qt_LitrosReinicioAutomacao"), Integer) Else .QtLitrosReinicioAutomacao = 0
                    If dr.Item("Qt_ReinicioAutomacao") IsNot DBNull.Value Then .QtReinicioAutomacao = CType(dr.Item("Qt_ReinicioAutomacao"), Integer) Else .QtReinicioAutomacao = 0
                    If dr.Item("Tx_Acrescimo") IsNot DBNull.Value Then .TxAcrescimo = CType(dr.Item("Tx_Acrescimo"), Decimal) Else .TxAcrescimo = 0
                    If dr.Item("Tx_Desconto") IsNot DBNull.Value Then .TxDesconto = CType(dr.Item("Tx_Desconto"), Decimal) Else .TxDesconto = 0
                    If dr.Item("Tx_DescontoAbastecimento") IsNot DBNull.Value Then .TxDescontoAbastecimento = CType(dr.Item("Tx_DescontoAbastecimento"), Decimal) Else .TxDescontoAbastecimento = 0
                    If dr.Item("Vl_Abastecimento") IsNot DBNull.Value Then .VlAbastecimento = CType(dr.Item("Vl_Abastecimento"), Decimal) Else .VlAbastecimento = 0
                    If dr.Item("Vl_Acrescimo") IsNot DBNull.Value Then .VlAcrescimo = CType(dr.Item("Vl_Acrescimo"), Decimal) Else .VlAcrescimo = 0
                    If dr.Item("Vl_Desconto") IsNot DBNull.Value Then .VlDesconto = CType(dr.Item("Vl_Desconto"), Decimal) Else .VlDesconto = 0
                    If dr.Item("Ic_Ativo") IsNot DBNull.Value Then .IcAtivo = CType(dr.Item("Ic_Ativo"), Boolean) Else .IcAtivo = False
                    ' This mapping adds Ic_ExisteQuebraContinuidadeEncerrante, the flag
                    ' VerificarSequenciaDeAbastecimentos tests, and Qt_DescontinuidadeAtual. Both
                    ' columns must be present in this DAL result.
                    If dr.Item("Ic_ExisteQuebraContinuidadeEncerrante") IsNot DBNull.Value Then .IcExisteQuebraContinuidadeEncerrante = CType(dr.Item("Ic_ExisteQuebraContinuidadeEncerrante"), Boolean) Else .IcExisteQuebraContinuidadeEncerrante = False
                    If dr.Item("Qt_DescontinuidadeAtual") IsNot DBNull.Value Then .QtDescontinuidadeAtual = CType(dr.Item("Qt_DescontinuidadeAtual"), Integer) Else .QtDescontinuidadeAtual = 0
                End With
                ListBico.Add(BicoBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return ListBico
    End Function

#End Region

#Region "Function _consultarBicosSemCaixaQueNaoEstaoBloqueado(ByVal CdPessoaUsuaria As Integer) As List(Of BicoBO)"

    ''' <summary>
    ''' Retorna Bico que possuem remanscente de abastecimento não efetivado
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da pessoa Usuaria</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function _consultarBicosSemCaixaQueNaoEstaoBloqueado(ByVal CdPessoaUsuaria As Integer) As List(Of BicoBO)

        ' Rejects a CdPessoaUsuaria of zero before the access check. After that it behaves like
        ' _consultar: the access check needs BDados already open, and the connection is left as
        ' the caller had it.
        If CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da Bico, não foi informado o código CdPessoaUsuaria para pesquisa")

        Dim BicoDAL As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim ListBico As New List(Of BicoBO)
        Try
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The DAL decides which Bicos qualify; this method adds no filtering and maps every
            ' returned row.
            dr = BicoDAL._consultarBicosSemCaixaQueNaoEstaoBloqueado(BDados, CdPessoaUsuaria)
            While dr.Read()
                Dim BicoBO As New BicoBO(BDados)
                With BicoBO
                    If dr.Item("Cd_Agencia") IsNot DBNull.Value Then .CdAgencia = CType(dr.Item("Cd_Agencia"), Integer) Else .CdAgencia = 0
                    If dr.Item("Cd_AltPreco") IsNot DBNull.Value Then .CdAltPreco = CType(dr.Item("Cd_AltPreco"), Byte) Else .CdAltPreco = Byte.MinValue
                    If dr.Item("Cd_AutomacaoBomba") IsNot DBNull.Value Then .CdAutomacaoBomba = CType(dr.Item("Cd_AutomacaoBomba"), Integer) Else .CdAutomacaoBomba = 0
                    If dr.Item("Cd_Banco") IsNot DBNull.Value Then .CdBanco = CType(dr.Item("Cd_Banco"), Integer) Else .CdBanco = 0
                    If dr.Item("Cd_Bico") IsNot DBNull.Value Then .CdBico = CType(dr.Item("Cd_Bico"), Byte) Else .CdBico = Byte.MinValue
                    If dr.Item("Cd_Bomba") IsNot DBNull.Value Then .CdBomba = CType(dr.Item("Cd_Bomba"), Integer) Else .CdBomba = 0
                    If dr.Item("Cd_Caixa") IsNot DBNull.Value Then .CdCaixa = CType(dr.Item("Cd_Caixa"), Integer) Else .CdCaixa = 0
                    If dr.Item("Cd_Conta") IsNot DBNull.Value Then .CdConta = CType(dr.Item("Cd_Conta"), String) Else .CdConta = String.Empty
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CType(dr.Item("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0
                    If dr.Item("Cd_Produto") IsNot DBNull.Value Then .CdProduto = CType(dr.Item("Cd_Produto"), Integer) Else .CdProduto = 0
                    If dr.Item("Cd_SisTubulacao") IsNot DBNull.Value Then .CdSisTubulacao = CType(dr.Item("Cd_SisTubulacao"), Byte) Else .CdSisTubulacao = Byte.MinValue
                    If dr.Item("Cd_Veiculo") IsNot DBNull.Value Then .CdVeiculo = CType(dr.Item("Cd_Veiculo"), String) Else .CdVeiculo = String.Empty
                    If dr.Item("De_EnderecoLogicoBico") IsNot DBNull.Value Then .DeEnderecoLogicoBico = CType(dr.Item("De_EnderecoLogicoBico"), String) Else .DeEnderecoLogicoBico = String.Empty
                    If dr.Item("De_Status") IsNot DBNull.Value Then .DeStatus = CType(dr.Item("De_Status"), String) Else .DeStatus = String.Empty
                    If dr.Item("Ds_Bico") IsNot DBNull.Value Then .DsBico = CType(dr.Item("Ds_Bico"), String) Else .DsBico = String.Empty
                    If dr.Item("Ds_SequenciaLeituraEncerrante") IsNot DBNull.Value Then .DsSequenciaLeituraEncerrante = CType(dr.Item("Ds_SequenciaLeituraEncerrante"), String) Else .DsSequenciaLeituraEncerrante = String.Empty
                    If dr.Item("Fl_AlterarPrecoAutomacao") IsNot DBNull.Value Then .FlAlterarPrecoAutomacao = CType(dr.Item("Fl_AlterarPrecoAutomacao"), Boolean) Else .FlAlterarPrecoAutomacao = False
                    If dr.Item("Fl_AutorizarAbastecimento") IsNot DBNull.Value Then .FlAutorizarAbastecimento = CType(dr.Item("Fl_AutorizarAbastecimento"), Boolean) Else .FlAutorizarAbastecimento = False
                    If dr.Item("Fl_BloquearBico") IsNot DBNull.Value Then .FlBloquearBico = CType(dr.Item("Fl_BloquearBico"), Boolean) Else .FlBloquearBico = False
                    If dr.Item("Hr_UltimaConferenciaEncerrante") IsNot DBNull.Value Then .HrUltimaConferenciaEncerrante = CType(dr.Item("Hr_UltimaConferenciaEncerrante"), Date) Else .HrUltimaConferenciaEncerrante = Date.MinValue
                    If dr.Item("Ic_BaixaAutomatica") IsNot DBNull.Value Then .IcBaixaAutomatica = CType(dr.Item("Ic_BaixaAutomatica"), Boolean) Else .IcBaixaAutomatica = False
                    If dr.Item("Ic_BloqueadoPorFaltaDeCaixa") IsNot DBNull.Value Then .IcBloqueadoPorFaltaDeCaixa = CType(dr.Item("Ic_BloqueadoPorFaltaDeCaixa"), Boolean) Else .IcBloqueadoPorFaltaDeCaixa = False
                    If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(dr.Item("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
                    If dr.Item("Nm_ComputadorBaixaAutomatica") IsNot DBNull.Value Then .NmComputadorBaixaAutomatica = CType(dr.Item("Nm_ComputadorBaixaAutomatica"), String) Else .NmComputadorBaixaAutomatica = String.Empty
                    If dr.Item("Nm_IdDocumento") IsNot DBNull.Value Then .NmIdDocumento = CType(dr.Item("Nm_IdDocumento"), String) Else .NmIdDocumento = String.Empty
                    If dr.Item("No_Bomba") IsNot DBNull.Value Then .NoBomba = CType(dr.Item("No_Bomba"), Integer) Else .NoBomba = 0
                    If dr.Item("No_ChecksumPAF") IsNot DBNull.Value Then .NoChecksumPAF = CType(dr.Item("No_ChecksumPAF"), Integer) Else .NoChecksumPAF = 0
                    If dr.Item("No_EncerranteInicial") IsNot DBNull.Value Then .NoEncerranteInicial = CType(dr.Item("No_EncerranteInicial"), Double) Else .NoEncerranteInicial = 0
                    If dr.Item("No_Hodometro") IsNot DBNull.Value Then .NoHodometro = CType(dr.Item("No_Hodometro"), Integer) Else .NoHodometro = 0
                    If dr.Item("No_Mangueira") IsNot DBNull.Value Then .NoMangueira = CType(dr.Item("No_Mangueira"), Integer) Else .NoMangueira = 0
                    If dr.Item("No_SequenciaDeEncerrante") IsNot DBNull.Value Then .NoSequenciaDeEncerrante = CType(dr.Item("No_SequenciaDeEncerrante"), Integer) Else .NoSequenciaDeEncerrante = 0
                    If dr.Item("No_TipoControleResponsabilidade") IsNot DBNull.Value Then .NoTipoControleResponsabilidade = CType(dr.Item("No_TipoControleResponsabilidade"), Byte) Else .NoTipoControleResponsabilidade = Byte.MinValue
                    If dr.Item("No_TipoPagamento") IsNot DBNull.Value Then .NoTipoPagamento = CType(dr.Item("No_TipoPagamento"), Byte) Else .NoTipoPagamento = Byte.MinValue
                    If dr.Item("No_TipoVencimento") IsNot DBNull.Value Then .NoTipoVencimento = CType(dr.Item("No_TipoVencimento"), Byte) Else .NoTipoVencimento = Byte.MinValue
                    If dr.Item("No_UltEncerrante") IsNot DBNull.Value Then .NoUltEncerrante = CType(dr.Item("No_UltEncerrante"), Double) Else .NoUltEncerrante = 0
                    If dr.Item("No_UltEncerranteAutomacao") IsNot DBNull.Value Then .NoUltEncerranteAutomacao = CType(dr.Item("No_UltEncerranteAutomacao"), Double) Else .NoUltEncerranteAutomacao = 0
                    If dr.Item("No_UltimoSequencialAutomacaoConferido") IsNot DBNull.Value Then .NoUltimoSequencialAutomacaoConferido = CType(dr.Item("No_UltimoSequencialAutomacaoConferido"), Integer) Else .NoUltimoSequencialAutomacaoConferido = 0
                    If dr.Item("Qt_AbaMed") IsNot DBNull.Value Then .QtAbaMed = CType(dr.Item("Qt_AbaMed"), Double) Else .QtAbaMed = 0
                    If dr.Item("Qt_Diferenca") IsNot DBNull.Value Then .QtDiferenca = CType(dr.Item("Qt_Diferenca"), Integer) Else .QtDiferenca = 0
                    If dr.Item("Qt_DiferencaEncerranteMecanico") IsNot DBNull.Value Then .QtDiferencaEncerranteMecanico = CType(dr.Item("Qt_DiferencaEncerranteMecanico"), Double) Else .QtDiferencaEncerranteMecanico = 0
                    If dr.Item("Qt_Emitir") IsNot DBNull.Value Then .QtEmitir = CType(dr.Item("Qt_Emitir"), Double) Else .QtEmitir = 0
                    If dr.Item("Qt_LitrosReinicioAutomacao") IsNot DBNull.Value Then .QtLitrosReinicioAutomacao = CType(dr.Item("Qt_LitrosReinicioAutomacao"), Integer) Else .QtLitrosReinicioAutomacao = 0
                    If dr.Item("Qt_ReinicioAutomacao") IsNot DBNull.Value Then .QtReinicioAutomacao = CType(dr.Item("Qt_ReinicioAutomacao"), Integer) Else .QtReinicioAutomacao = 0
                    If dr.Item("Tx_Acrescimo") IsNot DBNull.Value Then .TxAcrescimo = CType(dr.Item("Tx_Acrescimo"), Decimal) Else .TxAcrescimo = 0
                    If dr.Item("Tx_Desconto") IsNot DBNull.Value Then .TxDesconto = CType(dr.Item("Tx_Desconto"), Decimal) Else .TxDesconto = 0
                    If dr.Item("Tx_DescontoAbastecimento") IsNot DBNull.Value Then .TxDescontoAbastecimento = CType(dr.Item("Tx_DescontoAbastecimento"), Decimal) Else .TxDescontoAbastecimento = 0
                    If dr.Item("Vl_Abastecimento") IsNot DBNull.Value Then .VlAbastecimento = CType(dr.Item("Vl_Abastecimento"), Decimal) Else .VlAbastecimento = 0
                    If dr.Item("Vl_Acrescimo") IsNot DBNull.Value Then .VlAcrescimo = CType(dr.Item("Vl_Acrescimo"), Decimal) Else .VlAcrescimo = 0
                    If dr.Item("Vl_Desconto") IsNot DBNull.Value Then .VlDesconto = CType(dr.Item("Vl_Desconto"), Decimal) Else .VlDesconto = 0
                    If dr.Item("Ic_Ativo") IsNot DBNull.Value Then .IcAtivo = CType(dr.Item("Ic_Ativo"), Boolean) Else .IcAtivo = False
                End With
                ListBico.Add(BicoBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try
        ' An empty list when the DAL returns no rows; the full mapping above omits Nm_Produto and
        ' No_CheckSum.
        Return ListBico
    End Function

#End Region

#Region "Function _tanquesLigadosAoBico(ByVal BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer) As List(Of BicoBO)"

    ''' <summary>
    ''' Retorna os nomes dos tanques ligados ao bico informado
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da pessoa Usuaria</param>
    ''' <param name="CdBico">Código do bico</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function _tanquesLigadosAoBico(ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer) As List(Of BicoBO)

        ' Each row becomes a BicoBO carrying only NoTanque, one object per tank row, with every
        ' other property left at its initial value. The method is Public but connection-neutral,
        ' so BDados must already be open, as TanquesLigadosAoBico arranges.
        Dim BicoDAL As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim ListBico As New List(Of BicoBO)
        Try
            dr = BicoDAL._tanquesLigadosAoBico(BDados, CdPessoaUsuaria, CdBico)
            While dr.Read()
                Dim obj As New BicoBO(BDados)
                With obj
                    ' A null tank number becomes 0, so a 0 in the result may stand for a tank row
                    ' whose number was null.
                    If dr.Item("No_Tanque") IsNot DBNull.Value Then .NoTanque = CType(dr.Item("No_Tanque"), Integer) Else .NoTanque = 0
                End With
                ListBico.Add(obj)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return ListBico
    End Function

#End Region

End Class
