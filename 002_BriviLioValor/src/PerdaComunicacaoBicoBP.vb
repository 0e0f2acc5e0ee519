' Business-layer entry point for bico communication-loss records. Each public method opens the
' connection held in BDados, runs a permission check, and then either reads rows through the DAL
' from FabricaDeDados and maps them to PerdaComunicacaoBicoBO objects, or hands the shared
' BancoDeDados to business objects that save, insert, update or delete themselves. Every public
' method closes the connection again in its Finally block, so no connection stays open between
' calls. The Friend variants _consultar and _obter skip opening and closing and expect the caller
' to manage the connection on the same BancoDeDados. Saves and deletes run inside a new
' TransactionScope, so a failure on any item rolls back that whole call.
Imports System.Transactions
Imports BriviLio.Valor.Comum

Public Class PerdaComunicacaoBicoBP

#Region "Construtor"
    ''' <summary>
    ''' Método construtor.
    ''' </summary>
    Public Sub New()
        ' Creating the class without a module always throws, so callers must either name a module
        ' or pass an existing BancoDeDados through the Friend constructor.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe PerdaComunicacaoBicoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Método construtor.
    ''' </summary>
    ''' <param name="NoModuloSistema">Módulo do Sistema Ativo</param>
    ''' <param name="UsuarioVO">VO de informações do usuário da pessoa logado</param>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema,
                   ByRef UsuarioVO As Comum.UsuarioVO)
        ' Each listed module gets a BancoDeDados built for that same module. A value that matches
        ' no case leaves _BDados as Nothing, and every later method that touches BDados then
        ' throws.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.AutoPosto
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.AutoPosto)
            Case Enumerador.ModuloSistema.Cup
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Cup)
            Case Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro)
            Case Enumerador.ModuloSistema.Frota
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Frota)
            Case Enumerador.ModuloSistema.Padrao
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Padrao)
            Case Enumerador.ModuloSistema.PosPago
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PosPago)
            Case Enumerador.ModuloSistema.Sped
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Sped)
            Case Enumerador.ModuloSistema.NFE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFE)
            Case Enumerador.ModuloSistema.Vendas
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Vendas)
            Case Enumerador.ModuloSistema.CTE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CTE)
            Case Enumerador.ModuloSistema.BI
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.BI)
        End Select
        ' The user is kept for the lookup that _acessoPermitido performs before each operation.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Assembly-internal constructor that reuses a BancoDeDados the caller already holds. This
    ''' object then opens and closes that same connection object, and the Friend methods can work on
    ''' a connection the caller has opened.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados,
                   ByRef UsuarioVO As Comum.UsuarioVO)

        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Propriedades"


    ''' <summary>
    ''' Shared by every method and handed to each business object through DefinirBDados or its
    ''' constructor, so all work of one instance goes through one connection object.
    ''' </summary>
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Banco de Dados que será utilizada na conexão com o banco de dados
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            ' Returns the instance set by the constructor, so code that reads it shares this
            ' object's connection state.
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' User identity that _acessoPermitido passes to Contexto to load the stored user.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

#Region "Eventos"

    Event AndamentoPerdaComunicacaoBico(DsAndamento As String)

#End Region

#Region "Métodos"

    ''' <summary>
    ''' Método de consulta de PerdaComunicacaoBico.
    ''' </summary>
    ''' <param name="CdBico">Código Primário Bico de Um Motorista</param>
    ''' <param name="CdPerdaComunicacaoBico">Código Primário Relógio de Uma PerdaComunicacaoBico</param>
    ''' <param name="CdPessoaUsuaria">Código do software Cadastro Cup</param>
    Public Function Consultar(Optional CdBico As Byte = Nothing,
                                 Optional CdPerdaComunicacaoBico As Integer = Nothing,
                                 Optional CdPessoaUsuaria As Integer = Nothing) As List(Of PerdaComunicacaoBicoBO)
        Dim DAO As IPerdaComunicacaoBicoDAL = FabricaDeDados.FabricarPerdaComunicacaoBicoDAL()
        Dim DtR As Common.DbDataReader = Nothing
        Dim Lista As New List(Of PerdaComunicacaoBicoBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido reads
            ' the user from the database through BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Omitted filters arrive as 0, since Nothing becomes 0 for Byte and Integer, and that
            ' 0 is passed to the DAL unchanged.
            DtR = DAO._consultar(BDados, CdBico, CdPerdaComunicacaoBico, CdPessoaUsuaria)
            Do While DtR.Read()
                ' Each row becomes a BO bound to BDados. A NULL column becomes its type's default:
                ' a NULL Dt_RetornoComunicacao gives 1/1/0001 00:00, a NULL No_EncerrantePerda
                ' gives 0.0 and a NULL Ic_Sincronizado gives False. After mapping, a stored zero
                ' and a NULL look the same. Non-null values are converted implicitly from the
                ' reader's Object.
                Dim _PerdaComunicacaoBico As New PerdaComunicacaoBicoBO(BDados) With
                    {
                    .CdBico = If(DtR("Cd_Bico") Is DBNull.Value, CByte(Nothing), DtR("Cd_Bico")),
                    .CdPerdaComunicacaoBico = If(DtR("Cd_PerdaComunicacaoBico") Is DBNull.Value, CInt(Nothing), DtR("Cd_PerdaComunicacaoBico")),
                    .CdPessoaUsuaria = If(DtR("Cd_PessoaUsuaria") Is DBNull.Value, CInt(Nothing), DtR("Cd_PessoaUsuaria")),
                    .DtInicioPerda = If(DtR("Dt_InicioPerda") Is DBNull.Value, CDate(Nothing), DtR("Dt_InicioPerda")),
                    .DtRetornoComunicacao = If(DtR("Dt_RetornoComunicacao") Is DBNull.Value, CDate(Nothing), DtR("Dt_RetornoComunicacao")),
                    .IcSincronizado = If(DtR("Ic_Sincronizado") Is DBNull.Value, CBool(Nothing), DtR("Ic_Sincronizado")),
                    .NoAndamentoImpressao = If(DtR("No_AndamentoImpressao") Is DBNull.Value, CInt(Nothing), DtR("No_AndamentoImpressao")),
                    .NoAndamentoRegistro = If(DtR("No_AndamentoRegistro") Is DBNull.Value, CInt(Nothing), DtR("No_AndamentoRegistro")),
                    .NoCooRelAlertaComunicacao = If(DtR("No_CooRelAlertaComunicacao") Is DBNull.Value, CInt(Nothing), DtR("No_CooRelAlertaComunicacao")),
                    .NoCooRelPerdaComunicacao = If(DtR("No_CooRelPerdaComunicacao") Is DBNull.Value, CInt(Nothing), DtR("No_CooRelPerdaComunicacao")),
                    .NoCooRelRetornoComunicacao = If(DtR("No_CooRelRetornoComunicacao") Is DBNull.Value, CInt(Nothing), DtR("No_CooRelRetornoComunicacao")),
                    .NoEncerrantePerda = If(DtR("No_EncerrantePerda") Is DBNull.Value, CDbl(Nothing), DtR("No_EncerrantePerda")),
                    .NoEncerranteRetono = If(DtR("No_EncerranteRetono") Is DBNull.Value, CDbl(Nothing), DtR("No_EncerranteRetono")),
                    .NoImpressoraRelAlertaComunicacao = If(DtR("No_ImpressoraRelAlertaComunicacao") Is DBNull.Value, CByte(Nothing), DtR("No_ImpressoraRelAlertaComunicacao")),
                    .NoImpressoraRelPerdaComunicacao = If(DtR("No_ImpressoraRelPerdaComunicacao") Is DBNull.Value, CByte(Nothing), DtR("No_ImpressoraRelPerdaComunicacao")),
                    .NoImpressoraRelRetornoComunicacao = If(DtR("No_ImpressoraRelRetornoComunicacao") Is DBNull.Value, CByte(Nothing), DtR("No_ImpressoraRelRetornoComunicacao")),
                    .NoCheckSum = If(DtR("No_CheckSum") Is DBNull.Value, CInt(Nothing), DtR("No_CheckSum"))
                    }

                Lista.Add(_PerdaComunicacaoBico)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure. DtR is still Nothing when the permission check or
            ' the DAL call threw, which is why it is tested before Close.
            BDados.FecharConexao()
            If DtR IsNot Nothing Then
                DtR.Close()
            End If
        End Try
        ' With no matching rows the list is empty, not Nothing.
        Return Lista

    End Function

    ''' <summary>
    ''' Método carrega uma PerdaComunicacaoBico.
    ''' </summary>
    ''' <param name="CdBico">Código Primário Bico de Um Motorista</param>
    ''' <param name="CdPerdaComunicacaoBico">Código Primário Relógio de Uma PerdaComunicacaoBico</param>
    ''' <param name="CdPessoaUsuaria">Código do Pessoa de Software terceiro</param>
    ''' <returns>PerdaComunicacaoBico </returns>
    Public Function Obter(ByRef CdBico As Byte,
                           ByRef CdPerdaComunicacaoBico As Integer,
                           ByRef CdPessoaUsuaria As Integer) As PerdaComunicacaoBicoBO

        ' Rejects a lookup with no key. Obter(0, 0, 0) throws here before any database work, while
        ' Obter(0, 5, 0) goes ahead because one key is non-zero.
        If CdBico = Nothing And CdPerdaComunicacaoBico = Nothing And CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da PerdaComunicacaoBico, não foi informado o código para pesquisa")
        End If
        Dim DAO As IPerdaComunicacaoBicoDAL = FabricaDeDados.FabricarPerdaComunicacaoBicoDAL()
        Dim DtR As Common.DbDataReader = Nothing
        Dim _PerdaComunicacaoBico As PerdaComunicacaoBicoBO = Nothing
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The DAL returns a reader on BDados, and the three keys go through as given,
            ' including any that are 0.
            DtR = DAO._obter(BDados, CdBico, CdPerdaComunicacaoBico, CdPessoaUsuaria)
            ' Only the first row is read. With no row the method returns Nothing, so callers must
            ' test the result before using it.
            If DtR.Read() Then
                _PerdaComunicacaoBico = New PerdaComunicacaoBicoBO(BDados) With
                    {
                    .CdBico = If(DtR("Cd_Bico") Is DBNull.Value, CByte(Nothing), DtR("Cd_Bico")),
                    .CdPerdaComunicacaoBico = If(DtR("Cd_PerdaComunicacaoBico") Is DBNull.Value, CInt(Nothing), DtR("Cd_PerdaComunicacaoBico")),
                    .CdPessoaUsuaria = If(DtR("Cd_PessoaUsuaria") Is DBNull.Value, CInt(Nothing), DtR("Cd_PessoaUsuaria")),
                    .DtInicioPerda = If(DtR("Dt_InicioPerda") Is DBNull.Value, CDate(Nothing), DtR("Dt_InicioPerda")),
                    .DtRetornoComunicacao = If(DtR("Dt_RetornoComunicacao") Is DBNull.Value, CDate(Nothing), DtR("Dt_RetornoComunicacao")),
                    .IcSincronizado = If(DtR("Ic_Sincronizado") Is DBNull.Value, CBool(Nothing), DtR("Ic_Sincronizado")),
                    .NoAndamentoImpressao = If(DtR("No_AndamentoImpressao") Is DBNull.Value, CInt(Nothing), DtR("No_AndamentoImpressao")),
                    .NoAndamentoRegistro = If(DtR("No_AndamentoRegistro") Is DBNull.Value, CInt(Nothing), DtR("No_AndamentoRegistro")),
                    .NoCooRelAlertaComunicacao = If(DtR("No_CooRelAlertaComunicacao") Is DBNull.Value, CInt(Nothing), DtR("No_CooRelAlertaComunicacao")),
                    .NoCooRelPerdaComunicacao = If(DtR("No_CooRelPerdaComunicacao") Is DBNull.Value, CInt(Nothing), DtR("No_CooRelPerdaComunicacao")),
                    .NoCooRelRetornoComunicacao = If(DtR("No_CooRelRetornoComunicacao") Is DBNull.Value, CInt(Nothing), DtR("No_CooRelRetornoComunicacao")),
                    .NoEncerrantePerda = If(DtR("No_EncerrantePerda") Is DBNull.Value, CDbl(Nothing), DtR("No_EncerrantePerda")),
                    .NoEncerranteRetono = If(DtR("No_EncerranteRetono") Is DBNull.Value, CDbl(Nothing), DtR("No_EncerranteRetono")),
                    .NoImpressoraRelAlertaComunicacao = If(DtR("No_ImpressoraRelAlertaComunicacao") Is DBNull.Value, CByte(Nothing), DtR("No_ImpressoraRelAlertaComunicacao")),
                    .NoImpressoraRelPerdaComunicacao = If(DtR("No_ImpressoraRelPerdaComunicacao") Is DBNull.Value, CByte(Nothing), DtR("No_ImpressoraRelPerdaComunicacao")),
                    .NoImpressoraRelRetornoComunicacao = If(DtR("No_ImpressoraRelRetornoComunicacao") Is DBNull.Value, CByte(Nothing), DtR("No_ImpressoraRelRetornoComunicacao")),
                    .NoCheckSum = If(DtR("No_CheckSum") Is DBNull.Value, CInt(Nothing), DtR("No_CheckSum"))
                    }
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If DtR IsNot Nothing Then
                DtR.Close()
            End If
        End Try

        Return _PerdaComunicacaoBico

    End Function

    ''' <summary>
    ''' Método de consulta de PerdaComunicacaoBico.
    ''' </summary>
    ''' <param name="CdBico">Código Primário Bico de Um Motorista</param>
    ''' <param name="CdPerdaComunicacaoBico">Código Primário Relógio de Uma PerdaComunicacaoBico</param>
    ''' <param name="CdPessoaUsuaria">Código do software Cadastro Cup</param>
    Friend Function _consultar(Optional CdBico As Byte = Nothing,
                                 Optional CdPerdaComunicacaoBico As Integer = Nothing,
                                 Optional CdPessoaUsuaria As Integer = Nothing) As List(Of PerdaComunicacaoBicoBO)
        ' Same mapping as Consultar, but the connection is never opened or closed here. The caller
        ' must already have BDados open, for example inside its own transaction scope, and it
        ' decides when the connection closes.
        Dim DAO As IPerdaComunicacaoBicoDAL = FabricaDeDados.FabricarPerdaComunicacaoBicoDAL()
        Dim DtR As Common.DbDataReader = Nothing
        Dim Lista As New List(Of PerdaComunicacaoBicoBO)
        Try

            ' The permission lookup also runs on the caller's connection, so it fails if BDados
            ' has not been opened.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DtR = DAO._consultar(BDados, CdBico, CdPerdaComunicacaoBico, CdPessoaUsuaria)
            Do While DtR.Read()
                Dim _PerdaComunicacaoBico As New PerdaComunicacaoBicoBO(BDados) With
                    {
                    .CdBico = If(DtR("Cd_Bico") Is DBNull.Value, CByte(Nothing), DtR("Cd_Bico")),
                    .CdPerdaComunicacaoBico = If(DtR("Cd_PerdaComunicacaoBico") Is DBNull.Value, CInt(Nothing), DtR("Cd_PerdaComunicacaoBico")),
                    .CdPessoaUsuaria = If(DtR("Cd_PessoaUsuaria") Is DBNull.Value, CInt(Nothing), DtR("Cd_PessoaUsuaria")),
                    .DtInicioPerda = If(DtR("Dt_InicioPerda") Is DBNull.Value, CDate(Nothing), DtR("Dt_InicioPerda")),
                    .DtRetornoComunicacao = If(DtR("Dt_RetornoComunicacao") Is DBNull.Value, CDate(Nothing), DtR("Dt_RetornoComunicacao")),
                    .IcSincronizado = If(DtR("Ic_Sincronizado") Is DBNull.Value, CBool(Nothing), DtR("Ic_Sincronizado")),
                    .NoAndamentoImpressao = If(DtR("No_AndamentoImpressao") Is DBNull.Value, CInt(Nothing), DtR("No_AndamentoImpressao")),
                    .NoAndamentoRegistro = If(DtR("No_AndamentoRegistro") Is DBNull.Value, CInt(Nothing), DtR("No_AndamentoRegistro")),
                    .NoCooRelAlertaComunicacao = If(DtR("No_CooRelAlertaComunicacao") Is DBNull.Value, CInt(Nothing), DtR("No_CooRelAlertaComunicacao")),
                    .NoCooRelPerdaComunicacao = If(DtR("No_CooRelPerdaComunicacao") Is DBNull.Value, CInt(Nothing), DtR("No_CooRelPerdaComunicacao")),
                    .NoCooRelRetornoComunicacao = If(DtR("No_CooRelRetornoComunicacao") Is DBNull.Value, CInt(Nothing), DtR("No_CooRelRetornoComunicacao")),
                    .NoEncerrantePerda = If(DtR("No_EncerrantePerda") Is DBNull.Value, CDbl(Nothing), DtR("No_EncerrantePerda")),
                    .NoEncerranteRetono = If(DtR("No_EncerranteRetono") Is DBNull.Value, CDbl(Nothing), DtR("No_EncerranteRetono")),
                    .NoImpressoraRelAlertaComunicacao = If(DtR("No_ImpressoraRelAlertaComunicacao") Is DBNull.Value, CByte(Nothing), DtR("No_ImpressoraRelAlertaComunicacao")),
                    .NoImpressoraRelPerdaComunicacao = If(DtR("No_ImpressoraRelPerdaComunicacao") Is DBNull.Value, CByte(Nothing), DtR("No_ImpressoraRelPerdaComunicacao")),
                    .NoImpressoraRelRetornoComunicacao = If(DtR("No_ImpressoraRelRetornoComunicacao") Is DBNull.Value, CByte(Nothing), DtR("No_ImpressoraRelRetornoComunicacao")),
                    .NoCheckSum = If(DtR("No_CheckSum") Is DBNull.Value, CInt(Nothing), DtR("No_CheckSum"))
                    }

                Lista.Add(_PerdaComunicacaoBico)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection stays as the caller left it.
            If DtR IsNot Nothing Then
                DtR.Close()
            End If
        End Try
        Return Lista

    End Function

    ''' <summary>
    ''' Método carrega uma PerdaComunicacaoBico.
    ''' </summary>
    ''' <param name="CdBico">Código Primário Bico de Um Motorista</param>
    ''' <param name="CdPerdaComunicacaoBico">Código Primário Relógio de Uma PerdaComunicacaoBico</param>
    ''' <param name="CdPessoaUsuaria">Código do Pessoa de Software terceiro</param>
    ''' <returns>PerdaComunicacaoBico </returns>
    Friend Function _obter(ByRef CdBico As Byte,
                           ByRef CdPerdaComunicacaoBico As Integer,
                           ByRef CdPessoaUsuaria As Integer) As PerdaComunicacaoBicoBO
        ' Same all-zero guard as Obter, checked before any database access.
        If CdBico = Nothing And CdPerdaComunicacaoBico = Nothing And CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da PerdaComunicacaoBico, não foi informado o código para pesquisa")
        End If
        Dim DAO As IPerdaComunicacaoBicoDAL = FabricaDeDados.FabricarPerdaComunicacaoBicoDAL()
        Dim DtR As Common.DbDataReader = Nothing
        Dim _PerdaComunicacaoBico As PerdaComunicacaoBicoBO = Nothing
        Try
            ' With no AbrirConexao here, both the permission lookup and the DAL call depend on the
            ' caller's open connection on BDados.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DtR = DAO._obter(BDados, CdBico, CdPerdaComunicacaoBico, CdPessoaUsuaria)
            ' As in Obter, extra rows are ignored and no row yields Nothing.
            If DtR.Read() Then
                _PerdaComunicacaoBico = New PerdaComunicacaoBicoBO(BDados) With
                    {
                    .CdBico = If(DtR("Cd_Bico") Is DBNull.Value, CByte(Nothing), DtR("Cd_Bico")),
                    .CdPerdaComunicacaoBico = If(DtR("Cd_PerdaComunicacaoBico") Is DBNull.Value, CInt(Nothing), DtR("Cd_PerdaComunicacaoBico")),
                    .CdPessoaUsuaria = If(DtR("Cd_PessoaUsuaria") Is DBNull.Value, CInt(Nothing), DtR("Cd_PessoaUsuaria")),
                    .DtInicioPerda = If(DtR("Dt_InicioPerda") Is DBNull.Value, CDate(Nothing), DtR("Dt_InicioPerda")),
                    .DtRetornoComunicacao = If(DtR("Dt_RetornoComunicacao") Is DBNull.Value, CDate(Nothing), DtR("Dt_RetornoComunicacao")),
                    .IcSincronizado = If(DtR("Ic_Sincronizado") Is DBNull.Value, CBool(Nothing), DtR("Ic_Sincronizado")),
                    .NoAndamentoImpressao = If(DtR("No_AndamentoImpressao") Is DBNull.Value, CInt(Nothing), DtR("No_AndamentoImpressao")),
                    .NoAndamentoRegistro = If(DtR("No_AndamentoRegistro") Is DBNull.Value, CInt(Nothing), DtR("No_AndamentoRegistro")),
                    .NoCooRelAlertaComunicacao = If(DtR("No_CooRelAlertaComunicacao") Is DBNull.Value, CInt(Nothing), DtR("No_CooRelAlertaComunicacao")),
                    .NoCooRelPerdaComunicacao = If(DtR("No_CooRelPerdaComunicacao") Is DBNull.Value, CInt(Nothing), DtR("No_CooRelPerdaComunicacao")),
                    .NoCooRelRetornoComunicacao = If(DtR("No_CooRelRetornoComunicacao") Is DBNull.Value, CInt(Nothing), DtR("No_CooRelRetornoComunicacao")),
                    .NoEncerrantePerda = If(DtR("No_EncerrantePerda") Is DBNull.Value, CDbl(Nothing), DtR("No_EncerrantePerda")),
                    .NoEncerranteRetono = If(DtR("No_EncerranteRetono") Is DBNull.Value, CDbl(Nothing), DtR("No_EncerranteRetono")),
                    .NoImpressoraRelAlertaComunicacao = If(DtR("No_ImpressoraRelAlertaComunicacao") Is DBNull.Value, CByte(Nothing), DtR("No_ImpressoraRelAlertaComunicacao")),
                    .NoImpressoraRelPerdaComunicacao = If(DtR("No_ImpressoraRelPerdaComunicacao") Is DBNull.Value, CByte(Nothing), DtR("No_ImpressoraRelPerdaComunicacao")),
                    .NoImpressoraRelRetornoComunicacao = If(DtR("No_ImpressoraRelRetornoComunicacao") Is DBNull.Value, CByte(Nothing), DtR("No_ImpressoraRelRetornoComunicacao")),
                    .NoCheckSum = If(DtR("No_CheckSum") Is DBNull.Value, CInt(Nothing), DtR("No_CheckSum"))
                    }
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If DtR IsNot Nothing Then
                DtR.Close()
            End If
        End Try

        Return _PerdaComunicacaoBico

    End Function

    ''' <summary>
    ''' Salva as alterações feitas nos itens da coleção.
    ''' </summary>
    ''' <param name="PerdaComunicacaoBicoBO">Lista de PerdaComunicacaoBico a serem salvos.</param>
    Public Sub Salvar(ByRef PerdaComunicacaoBicoBO As List(Of PerdaComunicacaoBicoBO))
        Try
            ' The connection is opened only for the permission check and is closed before the
            ' scope starts. The connection used for the saves is then opened inside the scope,
            ' under its transaction.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()
            ' RequiresNew starts a transaction of its own, apart from any transaction the caller
            ' already has, so these saves commit or roll back on their own.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                Try
                    Dim PerdaComunicacaoBico As PerdaComunicacaoBicoBO
                    For Each PerdaComunicacaoBico In PerdaComunicacaoBicoBO
                        ' Only objects flagged FoiAtualizado are written and unchanged items are
                        ' skipped. An empty list completes the scope with nothing written.
                        If PerdaComunicacaoBico.FoiAtualizado Then
                            ' The BO is pointed at this instance's BancoDeDados so that _salvar
                            ' uses the connection opened inside the scope.
                            PerdaComunicacaoBico.DefinirBDados(BDados)
                            PerdaComunicacaoBico._salvar()
                        End If
                    Next
                Finally
                End Try
                ' Reached only if every _salvar returned. An exception skips it, and disposing the
                ' scope at End Using then rolls back every save made in it.
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection opened inside the scope, or the first one if the permission
            ' check threw.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Salva as alterações feitas no objeto.
    ''' </summary>
    ''' <param name="PerdaComunicacaoBicoBO">PerdaComunicacaoBico a ser salvo.</param>
    Public Sub Salvar(ByRef PerdaComunicacaoBicoBO As PerdaComunicacaoBicoBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()
            ' Unlike the list overload, this saves the object whether or not FoiAtualizado is set.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                PerdaComunicacaoBicoBO.DefinirBDados(BDados)
                PerdaComunicacaoBicoBO._salvar()
                ' If _salvar throws, this line is skipped and the scope ends without committing.
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Cria um novo PerdaComunicacaoBico.
    ''' </summary>
    Public Function Novo() As PerdaComunicacaoBicoBO
        Try
            BDados.AbrirConexao()

            ' Creating a new object is gated by the Alterar permission name, not by Incluir.
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The new BO is bound to BDados, but Finally closes the connection before the caller
            ' receives it, so later work on the BO reopens it through the methods of this class.
            Return New PerdaComunicacaoBicoBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' Inclui uma PerdaComunicacaoBico no banco de dados.
    ''' </summary>
    ''' <param name="PerdaComunicacaoBico">PerdaComunicacaoBico a ser incluído.</param>
    ''' <returns>Chave Primária de PerdaComunicacaoBico.</returns>
    Public Function Incluir(ByRef PerdaComunicacaoBico As PerdaComunicacaoBicoBO) As Int32
        Try
            BDados.AbrirConexao()

            ' Unlike Salvar and Excluir, the insert has no TransactionScope of its own and runs on
            ' the connection opened before the permission check.
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If


            PerdaComunicacaoBico.DefinirBDados(BDados)
            ' Returns the Int32 produced by _incluir, which the summary documents as the primary
            ' key.
            Return PerdaComunicacaoBico._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try


    End Function

    ''' <summary>
    ''' Altera uma PerdaComunicacaoBico no banco de dados.
    ''' </summary>
    ''' <param name="PerdaComunicacaoBico">PerdaComunicacaoBico a ser alterado.</param>
    Public Sub Alterar(ByRef PerdaComunicacaoBico As PerdaComunicacaoBicoBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            PerdaComunicacaoBico.DefinirBDados(BDados)
            ' Same pattern as Incluir: a single update on the connection opened at the start, with
            ' no scope of its own.
            PerdaComunicacaoBico._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try


    End Sub

    ''' <summary>
    ''' Exclui todos as PerdaComunicacaoBicos contidos na coleção.
    ''' </summary>
    Public Sub Excluir(ByRef PerdaComunicacaoBicoBO As List(Of PerdaComunicacaoBicoBO),
                       Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()
            ' Every object in the list is deleted, with no FoiAtualizado filter, inside one new
            ' transaction. If the third of five deletes throws, the first two are rolled back when
            ' the scope is disposed without Complete.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Reopened inside the scope so that the deletes run on a connection opened under
                ' the new transaction.
                BDados.AbrirConexao()
                Try
                    For Each _PerdaComunicacaoBico In PerdaComunicacaoBicoBO
                        _PerdaComunicacaoBico.DefinirBDados(BDados)
                        _PerdaComunicacaoBico._excluir()
                    Next
                Finally
                End Try
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs whether or not the deletes succeeded, so the connection never stays open after
            ' the call.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclui um PerdaComunicacaoBico do banco de dados.
    ''' </summary>
    Public Sub Excluir(ByRef PerdaComunicacaoBicoBO As PerdaComunicacaoBicoBO,
                       Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()
            ' A single delete still gets its own RequiresNew scope, which keeps it separate from
            ' any transaction the caller holds.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                PerdaComunicacaoBicoBO.DefinirBDados(BDados)
                PerdaComunicacaoBicoBO._excluir()
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the stored user through Contexto on BDados, so the connection must be open when this
    ''' runs. The outcome itself depends only on dsMetodo.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim AcessoPermitido As Boolean = False

        'Buscar o usuário cadastrado no banco de dados
        Dim Usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        ' Each of the five listed names returns True, and any other name throws. For example,
        ' dsMetodo = "Imprimir" produces the message "O usuário não tem permissão para modulo  :
        ' Imprimir procure o suporte técnico". Names must match exactly, including the spelling
        ' "Impremir".
        Select Case dsMetodo
            Case "Consultar"
                AcessoPermitido = True
            Case "Incluir"
                AcessoPermitido = True
            Case "Alterar"
                AcessoPermitido = True
            Case "Excluir"
                AcessoPermitido = True
            Case "Impremir"
                AcessoPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return AcessoPermitido
    End Function

#End Region

End Class
