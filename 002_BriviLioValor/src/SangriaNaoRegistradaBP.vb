' Serves as the business-layer entry point for SangriaNaoRegistradaBO records, holding one
' BancoDeDados chosen by system module plus the caller's UsuarioVO. Public methods follow a fixed
' order: open the connection, run _acessoPermitido, call the DAL from FabricaDeDados or the BO's
' own _salvar/_incluir/_alterar/_excluir, then close the connection in Finally. Reads turn each
' reader row into a BO, replacing DBNull with defaults. Batch saves and deletes reopen the
' connection inside a new TransactionScope so the writes commit or roll back together. Friend
' methods never open or close the connection, so their caller must keep the shared BancoDeDados
' open.
Imports System.Data.Common
Imports System.Transactions

Public Class SangriaNaoRegistradaBP
#Region "Construtor"
    ''' <summary>
    ''' Always throws, so an instance can only be built with a module and a user, or through the
    ''' Friend constructor that receives an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe SangriaNaoRegistradaBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' The ByRef arguments are only read, never reassigned. Each listed module creates its own
    ''' BancoDeDados with an empty second argument; a ModuloSistema value missing from this Select
    ''' leaves _BDados as Nothing, and any later call to BDados.AbrirConexao then throws
    ''' NullReferenceException.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.ControleDeTurno
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ControleDeTurno, "")
            Case Comum.Enumerador.ModuloSistema.Estoque
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Estoque, "")
            Case Comum.Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case Comum.Enumerador.ModuloSistema.FinanceiroLite
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FinanceiroLite, "")
            Case Comum.Enumerador.ModuloSistema.ReservaDeVaga
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ReservaDeVaga, "")
            Case Comum.Enumerador.ModuloSistema.TabelaPreco
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.TabelaPreco, "")
            Case Comum.Enumerador.ModuloSistema.ValorE_Commerce
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorE_Commerce, "")
            Case Comum.Enumerador.ModuloSistema.BackOffice
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BackOffice, "")
            Case Comum.Enumerador.ModuloSistema.ControleDeAcesso
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ControleDeAcesso, "")
            Case Comum.Enumerador.ModuloSistema.RecepcaoEntrada
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.RecepcaoEntrada, "")
            Case Comum.Enumerador.ModuloSistema.RecepcaoSaida
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.RecepcaoSaida, "")
        End Select

        ' Kept for _acessoPermitido, which loads the matching UsuarioBO through Contexto on every
        ' call.
        _usuarioVO = UsuarioVO
    End Sub
#End Region
#Region "Construtor Interno"
    ''' <summary>
    ''' Shares a BancoDeDados that another object already owns, so this instance runs on the same
    ''' connection and transaction; this is the route for callers of the Friend methods, which
    ''' assume the connection is already open.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
#End Region
#Region "Declarações"
    ''' <summary>
    ''' Single connection holder for every method here; DefinirBDados hands it to each BO before
    ''' that BO writes, so reads, permission checks and writes all run against this one object.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As Comum.UsuarioVO
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region
#Region "Andamento"
    Public Event AndamentoSangriaNaoRegistrada(ByVal DsAndamento As String)

#End Region
#Region "Métodos Públicos"
    ''' <summary>
    ''' Every filter is passed unchanged to the DAL's _consultar; the defaults are 0 for the codes
    ''' and the #12:00:00 AM# DateTime for both emission bounds. Returns an empty list, never
    ''' Nothing, when no row matches.
    ''' </summary>
    Public Function Consultar _
                                ( _
                                    Optional ByVal CdCaixa As Integer = 0, _
                                    Optional ByVal CdPessoaUsuaria As Integer = 0, _
                                    Optional ByVal CdTipoRecebimento As Byte = 0, _
                                    Optional ByVal CdTipoSangria As Integer = 0, _
                                    Optional ByVal DtEmissaoInicial As DateTime = #12:00:00 AM#, _
                                    Optional ByVal DtEmissaoFinal As DateTime = #12:00:00 AM#, _
                                    Optional ByVal NoColetaDeSangria As Integer = 0, _
                                    Optional ByVal NoIdentificacao As Integer = 0, _
                                    Optional ByVal NoLancamentoCaixaGeral As Integer = 0, _
                                    Optional ByVal NoSangriaNaoRegistrada As Integer = 0 _
                                ) As List(Of SangriaNaoRegistradaBO)
        ' A fresh DAL instance is obtained from the factory on each call; nothing is cached
        ' between calls.
        Dim SangriaNaoRegistradaDAL As ISangriaNaoRegistradaDAL = FabricaDeDados.FabricarSangriaNaoRegistradaDAL
        Dim RsDados As DbDataReader = Nothing
        Dim SangriaNaoRegistradaBO As SangriaNaoRegistradaBO
        Dim SangriaNaoRegistradas As New List(Of SangriaNaoRegistradaBO)
        Try
            ' The connection must be open before the permission check, because _acessoPermitido
            ' loads the user through this same BancoDeDados.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            RsDados = SangriaNaoRegistradaDAL._consultar(BDados, CdCaixa, CdPessoaUsuaria, CdTipoRecebimento, CdTipoSangria, DtEmissaoInicial, DtEmissaoFinal, NoColetaDeSangria, NoIdentificacao, NoLancamentoCaixaGeral, NoSangriaNaoRegistrada)
            ' Each row yields a new BO bound to BDados, so the returned objects can later be saved
            ' with the same connection holder.
            While RsDados.Read
                SangriaNaoRegistradaBO = New SangriaNaoRegistradaBO(Me.BDados)
                With SangriaNaoRegistradaBO
                    ' Each column is tested for DBNull before conversion; a NULL becomes 0, False
                    ' or the Date default, so a NULL Vl_Sangria and a stored 0 both read back as
                    ' 0D.
                    If Not RsDados.Item("Cd_Caixa") Is System.DBNull.Value Then
                        .CdCaixa = CType(RsDados.Item("Cd_Caixa"), Integer)
                    Else
                        .CdCaixa = 0
                    End If
                    If Not RsDados.Item("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        .CdPessoaUsuaria = CType(RsDados.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not RsDados.Item("Cd_TipoRecebimento") Is System.DBNull.Value Then
                        ' The Byte conversion throws OverflowException when the stored code is
                        ' above 255, which aborts the whole query; the Finally still closes the
                        ' connection and reader.
                        .CdTipoRecebimento = CType(RsDados.Item("Cd_TipoRecebimento"), Byte)
                    Else
                        .CdTipoRecebimento = 0
                    End If
                    If Not RsDados.Item("Cd_TipoSangria") Is System.DBNull.Value Then
                        .CdTipoSangria = CType(RsDados.Item("Cd_TipoSangria"), Integer)
                    Else
                        .CdTipoSangria = 0
                    End If
                    If Not RsDados.Item("Dt_Emissao") Is System.DBNull.Value Then
                        .DtEmissao = CType(RsDados.Item("Dt_Emissao"), Date)
                    Else
                        ' Nothing assigned to a Date gives DateTime.MinValue, so a missing
                        ' emission date is seen as that minimum value, not as an empty value.
                        .DtEmissao = Nothing
                    End If
                    If Not RsDados.Item("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = CType(RsDados.Item("Ic_Sincronizado"), Boolean)
                    Else
                        ' A NULL sync flag is read as False, so such rows look unsynchronized to
                        ' any code that filters on IcSincronizado.
                        .IcSincronizado = False
                    End If
                    If Not RsDados.Item("No_ColetaDeSangria") Is System.DBNull.Value Then
                        .NoColetaDeSangria = CType(RsDados.Item("No_ColetaDeSangria"), Integer)
                    Else
                        .NoColetaDeSangria = 0
                    End If
                    If Not RsDados.Item("No_Identificacao") Is System.DBNull.Value Then
                        .NoIdentificacao = CType(RsDados.Item("No_Identificacao"), Integer)
                    Else
                        .NoIdentificacao = 0
                    End If
                    If Not RsDados.Item("No_LancamentoCaixaGeral") Is System.DBNull.Value Then
                        .NoLancamentoCaixaGeral = CType(RsDados.Item("No_LancamentoCaixaGeral"), Integer)
                    Else
                        .NoLancamentoCaixaGeral = 0
                    End If
                    If Not RsDados.Item("No_SangriaNaoRegistrada") Is System.DBNull.Value Then
                        .NoSangriaNaoRegistrada = CType(RsDados.Item("No_SangriaNaoRegistrada"), Integer)
                    Else
                        .NoSangriaNaoRegistrada = 0
                    End If
                    If Not RsDados.Item("Vl_Sangria") Is System.DBNull.Value Then
                        .VlSangria = CType(RsDados.Item("Vl_Sangria"), Decimal)
                    Else
                        .VlSangria = 0D
                    End If
                    If Not RsDados.Item("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = CInt(RsDados.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                SangriaNaoRegistradas.Add(SangriaNaoRegistradaBO)
            End While
        Catch ex As Exception
            Throw (ex)
        Finally
            ' Runs on success and on failure, so the connection is closed even when the permission
            ' check, the DAL call or a column conversion throws; the reader is closed only if the
            ' DAL call returned one.
            Me.BDados.FecharConexao()
            If RsDados IsNot Nothing Then
                RsDados.Close()
            End If
        End Try
        Return SangriaNaoRegistradas
    End Function
    ''' <summary>
    ''' Both keys are ByRef but only read. The guard throws only when both are 0, since Nothing for
    ''' Integer is 0; with CdPessoaUsuaria 0 and NoSangriaNaoRegistrada 15 the lookup proceeds and
    ''' the DAL decides how the zero key is used.
    ''' </summary>
    Public Function Obter _
                            ( _
                                ByRef CdPessoaUsuaria As Integer, _
                                ByRef NoSangriaNaoRegistrada As Integer _
                            ) As SangriaNaoRegistradaBO
        If CdPessoaUsuaria = Nothing And NoSangriaNaoRegistrada = Nothing Then
            Throw New Exception("Erro na consulta da SangriaNaoRegistrada, não foi informado o código para pesquisa")
        End If
        Dim SangriaNaoRegistradaDAL As ISangriaNaoRegistradaDAL = FabricaDeDados.FabricarSangriaNaoRegistradaDAL
        Dim RsDados As DbDataReader = Nothing
        Dim SangriaNaoRegistradaBO As SangriaNaoRegistradaBO = Nothing
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            RsDados = SangriaNaoRegistradaDAL._obter(BDados, CdPessoaUsuaria, NoSangriaNaoRegistrada)
            ' Only the first row is mapped; any further rows returned by the DAL are ignored.
            If RsDados.Read() Then
                SangriaNaoRegistradaBO = New SangriaNaoRegistradaBO(Me.BDados)
                With SangriaNaoRegistradaBO
                    If Not RsDados.Item("Cd_Caixa") Is System.DBNull.Value Then
                        .CdCaixa = CType(RsDados.Item("Cd_Caixa"), Integer)
                    Else
                        .CdCaixa = 0
                    End If
                    If Not RsDados.Item("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        .CdPessoaUsuaria = CType(RsDados.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not RsDados.Item("Cd_TipoRecebimento") Is System.DBNull.Value Then
                        .CdTipoRecebimento = CType(RsDados.Item("Cd_TipoRecebimento"), Byte)
                    Else
                        .CdTipoRecebimento = 0
                    End If
                    If Not RsDados.Item("Cd_TipoSangria") Is System.DBNull.Value Then
                        .CdTipoSangria = CType(RsDados.Item("Cd_TipoSangria"), Integer)
                    Else
                        .CdTipoSangria = 0
                    End If
                    If Not RsDados.Item("Dt_Emissao") Is System.DBNull.Value Then
                        .DtEmissao = CType(RsDados.Item("Dt_Emissao"), Date)
                    Else
                        .DtEmissao = Nothing
                    End If
                    If Not RsDados.Item("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = CType(RsDados.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not RsDados.Item("No_ColetaDeSangria") Is System.DBNull.Value Then
                        .NoColetaDeSangria = CType(RsDados.Item("No_ColetaDeSangria"), Integer)
                    Else
                        .NoColetaDeSangria = 0
                    End If
                    If Not RsDados.Item("No_Identificacao") Is System.DBNull.Value Then
                        .NoIdentificacao = CType(RsDados.Item("No_Identificacao"), Integer)
                    Else
                        .NoIdentificacao = 0
                    End If
                    If Not RsDados.Item("No_LancamentoCaixaGeral") Is System.DBNull.Value Then
                        .NoLancamentoCaixaGeral = CType(RsDados.Item("No_LancamentoCaixaGeral"), Integer)
                    Else
                        .NoLancamentoCaixaGeral = 0
                    End If
                    If Not RsDados.Item("No_SangriaNaoRegistrada") Is System.DBNull.Value Then
                        .NoSangriaNaoRegistrada = CType(RsDados.Item("No_SangriaNaoRegistrada"), Integer)
                    Else
                        .NoSangriaNaoRegistrada = 0
                    End If
                    If Not RsDados.Item("Vl_Sangria") Is System.DBNull.Value Then
                        .VlSangria = CType(RsDados.Item("Vl_Sangria"), Decimal)
                    Else
                        .VlSangria = 0D
                    End If
                    If Not RsDados.Item("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = CInt(RsDados.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw (ex)
        Finally
            Me.BDados.FecharConexao()
            If RsDados IsNot Nothing Then
                RsDados.Close()
            End If
        End Try
        ' Returns Nothing when the DAL finds no row, so callers must test the result before using
        ' it.
        Return SangriaNaoRegistradaBO
    End Function
    ''' <summary>
    ''' The permission check runs on a short-lived connection that is closed before the
    ''' TransactionScope starts, so the connection reopened on the next line is opened inside the
    ''' scope. RequiresNew gives this batch its own transaction even when the caller already has
    ''' one.
    ''' </summary>
    Public Sub Salvar(ByRef SangriaNaoRegistradaBO As List(Of SangriaNaoRegistradaBO))
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            Using Trans As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' Only objects whose FoiAtualizado is True are written; an empty list or a list
                ' with no changed objects still completes the scope without any write.
                For Each obj As SangriaNaoRegistradaBO In SangriaNaoRegistradaBO
                    If obj.FoiAtualizado Then
                        ' Rebinding each BO to this BancoDeDados makes _salvar use the connection
                        ' opened inside the scope, whatever BancoDeDados the BO was created with.
                        obj.DefinirBDados(Me.BDados)
                        obj._salvar()
                    End If
                Next
                ' Reached only when every _salvar succeeded; if one throws, the scope is disposed
                ' without Complete and the writes already made in it are rolled back.
                Trans.Complete()
            End Using
        Catch ex As Exception
            Throw (ex)
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the list overload, this one does not check FoiAtualizado and always calls _salvar,
    ''' inside its own RequiresNew transaction.
    ''' </summary>
    Public Sub Salvar(ByRef SangriaNaoRegistradaBO As SangriaNaoRegistradaBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            Using Trans As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                SangriaNaoRegistradaBO.DefinirBDados(Me.BDados)
                SangriaNaoRegistradaBO._salvar()
                Trans.Complete()
            End Using
        Catch ex As Exception
            Throw (ex)
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Needs the Alterar permission. The Finally closes the connection after the new BO is built,
    ''' so the returned object holds BDados with its connection closed until a later call opens it.
    ''' </summary>
    Public Function Novo() As SangriaNaoRegistradaBO
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New SangriaNaoRegistradaBO(Me.BDados)
        Catch ex As Exception
            Throw (ex)
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Runs without a TransactionScope, so the insert is part of whatever transaction is ambient
    ''' when the call is made. The returned Integer is the value produced by the BO's _incluir.
    ''' </summary>
    Public Function Incluir(ByRef SangriaNaoRegistrada As SangriaNaoRegistradaBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            SangriaNaoRegistrada.DefinirBDados(Me.BDados)
            Return SangriaNaoRegistrada._incluir()
        Catch ex As Exception
            Throw (ex)
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Like Incluir, this update runs without its own TransactionScope, on the connection opened
    ''' for the permission check.
    ''' </summary>
    Public Sub Alterar(ByRef SangriaNaoRegistrada As SangriaNaoRegistradaBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            SangriaNaoRegistrada.DefinirBDados(Me.BDados)
            SangriaNaoRegistrada._alterar()
        Catch ex As Exception
            Throw (ex)
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every object in the list, with no FoiAtualizado filter, in one RequiresNew
    ''' transaction; if any _excluir throws, Complete is skipped and the earlier deletes in the
    ''' batch roll back.
    ''' </summary>
    Public Sub Excluir(ByRef SangriaNaoRegistradaBO As List(Of SangriaNaoRegistradaBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using Trans As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each obj As SangriaNaoRegistradaBO In SangriaNaoRegistradaBO
                    obj.DefinirBDados(Me.BDados)
                    obj._excluir()
                Next
                Trans.Complete()
            End Using
        Catch ex As Exception
            Throw (ex)
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Same sequence as the list overload for a single object: permission check on its own
    ''' connection, then delete inside a new transaction opened on a fresh connection.
    ''' </summary>
    Public Sub Excluir(ByRef SangriaNaoRegistradaBO As SangriaNaoRegistradaBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()

            Using Trans As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                SangriaNaoRegistradaBO.DefinirBDados(Me.BDados)
                SangriaNaoRegistradaBO._excluir()
                Trans.Complete()
            End Using
        Catch ex As Exception
            Throw (ex)
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
#End Region
#Region "Métodos Privados"
    ''' <summary>
    ''' The outcome depends only on dsMetodo: the five listed names return True and any other name
    ''' throws ErroGenericoException, so "Imprimir" passes while an unknown name such as "Exportar"
    ''' throws.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim AcessoPermitido As Boolean = False

        ' The user is loaded first through Contexto with the shared BancoDeDados, which is why
        ' every caller opens the connection before this check; an error from that lookup surfaces
        ' before the method name is tested.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        Select Case dsMetodo
            Case "Consultar"
                AcessoPermitido = True
            Case "Incluir"
                AcessoPermitido = True
            Case "Alterar"
                AcessoPermitido = True
            Case "Excluir"
                AcessoPermitido = True
            Case "Imprimir"
                AcessoPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return AcessoPermitido
    End Function
#End Region
#Region "Métodos Internos"
    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes the connection, so the caller
    ''' that shares BDados must already have it open and stays responsible for closing it; only the
    ''' reader is closed here.
    ''' </summary>
    Friend Function _consultar _
                                ( _
                                    Optional ByVal CdCaixa As Integer = 0, _
                                    Optional ByVal CdPessoaUsuaria As Integer = 0, _
                                    Optional ByVal CdTipoRecebimento As Byte = 0, _
                                    Optional ByVal CdTipoSangria As Integer = 0, _
                                    Optional ByVal DtEmissaoInicial As DateTime = #12:00:00 AM#, _
                                    Optional ByVal DtEmissaoFinal As DateTime = #12:00:00 AM#, _
                                    Optional ByVal NoColetaDeSangria As Integer = 0, _
                                    Optional ByVal NoIdentificacao As Integer = 0, _
                                    Optional ByVal NoLancamentoCaixaGeral As Integer = 0, _
                                    Optional ByVal NoSangriaNaoRegistrada As Integer = 0 _
                                ) As List(Of SangriaNaoRegistradaBO)
        Dim SangriaNaoRegistradaDAL As ISangriaNaoRegistradaDAL = FabricaDeDados.FabricarSangriaNaoRegistradaDAL
        Dim RsDados As DbDataReader = Nothing
        Dim SangriaNaoRegistradaBO As SangriaNaoRegistradaBO
        Dim SangriaNaoRegistradas As New List(Of SangriaNaoRegistradaBO)
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            RsDados = SangriaNaoRegistradaDAL._consultar(BDados, CdCaixa, CdPessoaUsuaria, CdTipoRecebimento, CdTipoSangria, DtEmissaoInicial, DtEmissaoFinal, NoColetaDeSangria, NoIdentificacao, NoLancamentoCaixaGeral, NoSangriaNaoRegistrada)
            While RsDados.Read
                SangriaNaoRegistradaBO = New SangriaNaoRegistradaBO(Me.BDados)
                With SangriaNaoRegistradaBO
                    If Not RsDados.Item("Cd_Caixa") Is System.DBNull.Value Then
                        .CdCaixa = CType(RsDados.Item("Cd_Caixa"), Integer)
                    Else
                        .CdCaixa = 0
                    End If
                    If Not RsDados.Item("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        .CdPessoaUsuaria = CType(RsDados.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not RsDados.Item("Cd_TipoRecebimento") Is System.DBNull.Value Then
                        .CdTipoRecebimento = CType(RsDados.Item("Cd_TipoRecebimento"), Byte)
                    Else
                        .CdTipoRecebimento = 0
                    End If
                    If Not RsDados.Item("Cd_TipoSangria") Is System.DBNull.Value Then
                        .CdTipoSangria = CType(RsDados.Item("Cd_TipoSangria"), Integer)
                    Else
                        .CdTipoSangria = 0
                    End If
                    If Not RsDados.Item("Dt_Emissao") Is System.DBNull.Value Then
                        .DtEmissao = CType(RsDados.Item("Dt_Emissao"), Date)
                    Else
                        .DtEmissao = Nothing
                    End If
                    If Not RsDados.Item("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = CType(RsDados.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not RsDados.Item("No_ColetaDeSangria") Is System.DBNull.Value Then
                        .NoColetaDeSangria = CType(RsDados.Item("No_ColetaDeSangria"), Integer)
                    Else
                        .NoColetaDeSangria = 0
                    End If
                    If Not RsDados.Item("No_Identificacao") Is System.DBNull.Value Then
                        .NoIdentificacao = CType(RsDados.Item("No_Identificacao"), Integer)
                    Else
                        .NoIdentificacao = 0
                    End If
                    If Not RsDados.Item("No_LancamentoCaixaGeral") Is System.DBNull.Value Then
                        .NoLancamentoCaixaGeral = CType(RsDados.Item("No_LancamentoCaixaGeral"), Integer)
                    Else
                        .NoLancamentoCaixaGeral = 0
                    End If
                    If Not RsDados.Item("No_SangriaNaoRegistrada") Is System.DBNull.Value Then
                        .NoSangriaNaoRegistrada = CType(RsDados.Item("No_SangriaNaoRegistrada"), Integer)
                    Else
                        .NoSangriaNaoRegistrada = 0
                    End If
                    If Not RsDados.Item("Vl_Sangria") Is System.DBNull.Value Then
                        .VlSangria = CType(RsDados.Item("Vl_Sangria"), Decimal)
                    Else
                        .VlSangria = 0D
                    End If
                    If Not RsDados.Item("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = CInt(RsDados.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                SangriaNaoRegistradas.Add(SangriaNaoRegistradaBO)
            End While
        Catch ex As Exception
            Throw (ex)
        Finally
            If RsDados IsNot Nothing Then
                RsDados.Close()
            End If
        End Try
        Return SangriaNaoRegistradas
    End Function
    ''' <summary>
    ''' Same guard and single-row mapping as Obter, without touching the connection state, for use
    ''' by code that already holds BDados open.
    ''' </summary>
    Friend Function _obter _
                            ( _
                                ByRef CdPessoaUsuaria As Integer, _
                                ByRef NoSangriaNaoRegistrada As Integer _
                            ) As SangriaNaoRegistradaBO
        If CdPessoaUsuaria = Nothing And NoSangriaNaoRegistrada = Nothing Then
            Throw New Exception("Erro na consulta da SangriaNaoRegistrada, não foi informado o código para pesquisa")
        End If
        Dim SangriaNaoRegistradaDAL As ISangriaNaoRegistradaDAL = FabricaDeDados.FabricarSangriaNaoRegistradaDAL
        Dim RsDados As DbDataReader = Nothing
        Dim SangriaNaoRegistradaBO As SangriaNaoRegistradaBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            RsDados = SangriaNaoRegistradaDAL._obter(BDados, CdPessoaUsuaria, NoSangriaNaoRegistrada)
            If RsDados.Read() Then
                SangriaNaoRegistradaBO = New SangriaNaoRegistradaBO(Me.BDados)
                With SangriaNaoRegistradaBO
                    If Not RsDados.Item("Cd_Caixa") Is System.DBNull.Value Then
                        .CdCaixa = CType(RsDados.Item("Cd_Caixa"), Integer)
                    Else
                        .CdCaixa = 0
                    End If
                    If Not RsDados.Item("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        .CdPessoaUsuaria = CType(RsDados.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not RsDados.Item("Cd_TipoRecebimento") Is System.DBNull.Value Then
                        .CdTipoRecebimento = CType(RsDados.Item("Cd_TipoRecebimento"), Byte)
                    Else
                        .CdTipoRecebimento = 0
                    End If
                    If Not RsDados.Item("Cd_TipoSangria") Is System.DBNull.Value Then
                        .CdTipoSangria = CType(RsDados.Item("Cd_TipoSangria"), Integer)
                    Else
                        .CdTipoSangria = 0
                    End If
                    If Not RsDados.Item("Dt_Emissao") Is System.DBNull.Value Then
                        .DtEmissao = CType(RsDados.Item("Dt_Emissao"), Date)
                    Else
                        .DtEmissao = Nothing
                    End If
                    If Not RsDados.Item("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = CType(RsDados.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not RsDados.Item("No_ColetaDeSangria") Is System.DBNull.Value Then
                        .NoColetaDeSangria = CType(RsDados.Item("No_ColetaDeSangria"), Integer)
                    Else
                        .NoColetaDeSangria = 0
                    End If
                    If Not RsDados.Item("No_Identificacao") Is System.DBNull.Value Then
                        .NoIdentificacao = CType(RsDados.Item("No_Identificacao"), Integer)
                    Else
                        .NoIdentificacao = 0
                    End If
                    If Not RsDados.Item("No_LancamentoCaixaGeral") Is System.DBNull.Value Then
                        .NoLancamentoCaixaGeral = CType(RsDados.Item("No_LancamentoCaixaGeral"), Integer)
                    Else
                        .NoLancamentoCaixaGeral = 0
                    End If
                    If Not RsDados.Item("No_SangriaNaoRegistrada") Is System.DBNull.Value Then
                        .NoSangriaNaoRegistrada = CType(RsDados.Item("No_SangriaNaoRegistrada"), Integer)
                    Else
                        .NoSangriaNaoRegistrada = 0
                    End If
                    If Not RsDados.Item("Vl_Sangria") Is System.DBNull.Value Then
                        .VlSangria = CType(RsDados.Item("Vl_Sangria"), Decimal)
                    Else
                        .VlSangria = 0D
                    End If
                    If Not RsDados.Item("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = CInt(RsDados.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw (ex)
        Finally
            If RsDados IsNot Nothing Then
                RsDados.Close()
            End If
        End Try
        Return SangriaNaoRegistradaBO
    End Function
    ''' <summary>
    ''' Forwards the values straight to the DAL in the same order, with no permission check,
    ''' connection handling or transaction of its own; CdTipoRecebimento is an Integer here, while
    ''' the read methods map that column to Byte.
    ''' </summary>
    Friend Sub _incluirSangriaNaoRegistrada _
                                            ( _
                                                ByVal CdPessoaUsuaria As Integer, _
                                                ByVal NoColetaDeSangria As Integer, _
                                                ByVal DtEmissao As Date, _
                                                ByVal CdTipoSangria As Integer, _
                                                ByVal CdTipoRecebimento As Integer, _
                                                ByVal CdCaixa As Integer, _
                                                ByVal VlSangria As Decimal, _
                                                ByVal NoIdentificacao As Integer _
                                            )

        Dim SangriaNaoRegistradaDAL As ISangriaNaoRegistradaDAL = FabricaDeDados.FabricarSangriaNaoRegistradaDAL
        SangriaNaoRegistradaDAL._incluirSangriaNaoRegistrada(BDados, CdPessoaUsuaria, NoColetaDeSangria, DtEmissao, CdTipoSangria, CdTipoRecebimento, CdCaixa, VlSangria, NoIdentificacao)

    End Sub
    ''' <summary>
    ''' The record is identified by CdPessoaUsuaria and NoSangriaNaoRegistrada; CdTipoSangria and
    ''' NoColetaDeSangria are not parameters, so this update passes no values for those columns.
    ''' Like the insert, it relies on the caller's open connection and transaction.
    ''' </summary>
    Friend Sub _alterarSangriaNaoRegistrada _
                                            ( _
                                                ByVal CdPessoaUsuaria As Integer, _
                                                ByVal NoSangriaNaoRegistrada As Integer, _
                                                ByVal DtEmissao As Date, _
                                                ByVal CdTipoRecebimento As Integer, _
                                                ByVal CdCaixa As Integer, _
                                                ByVal VlSangria As Decimal, _
                                                ByVal NoIdentificacao As Integer _
                                            )

        Dim SangriaNaoRegistradaDAL As ISangriaNaoRegistradaDAL = FabricaDeDados.FabricarSangriaNaoRegistradaDAL
        SangriaNaoRegistradaDAL._alterarSangriaNaoRegistrada(BDados, CdPessoaUsuaria, NoSangriaNaoRegistrada, DtEmissao, CdTipoRecebimento, CdCaixa, VlSangria, NoIdentificacao)

    End Sub
#End Region
End Class
