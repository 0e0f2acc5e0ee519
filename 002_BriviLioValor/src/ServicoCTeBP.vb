' Serves as the business-layer entry point for ServicoCTe records. It turns database rows into
' ServicoCTeBO objects and routes saves, inserts, updates and deletes back through those objects.
' Each public operation opens the shared BancoDeDados connection, calls _acessoPermitido with an
' operation name, does its work and closes the connection in a Finally block. Reads go through an
' IServicoCTeDAL made by FabricaDeDados, and its data reader is mapped column by column into new
' ServicoCTeBO instances bound to the same BancoDeDados. Writes hand that BancoDeDados to each
' object with DefinirBDados and then call the object's own _salvar, _incluir, _alterar or
' _excluir; both Salvar overloads and both Excluir overloads do this inside a new
' TransactionScope. The Friend _consultar and _obter variants never open or close the connection,
' so they can run on one a caller already holds.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Controlador

Public Class ServicoCTeBP
    ''' <summary>
    ''' Database access object shared by every operation of this instance and passed to every
    ''' ServicoCTeBO it creates or writes. It stays Nothing if the module constructor receives a
    ''' ModuloSistema value not listed in its Select Case.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User identity handed to Contexto._obterUsuario on each permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Always throws, so an instance can only be built from a module and user, or from an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ServicoCTeBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Each listed case passes its own module value through with the same second argument. The
    ''' Select Case therefore only decides whether _BDados gets set at all.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case ModuloSistema.Site
                _BDados = New BancoDeDados(ModuloSistema.Site, "")
            Case ModuloSistema.Desktop
                _BDados = New BancoDeDados(ModuloSistema.Desktop, "")
            Case ModuloSistema.Mobile
                _BDados = New BancoDeDados(ModuloSistema.Mobile, "")
            Case ModuloSistema.Atendimento
                _BDados = New BancoDeDados(ModuloSistema.Atendimento, "")
            Case ModuloSistema.Executavel
                _BDados = New BancoDeDados(ModuloSistema.Executavel, "")
            Case ModuloSistema.WebService
                _BDados = New BancoDeDados(ModuloSistema.WebService, "")
            Case ModuloSistema.VisualizadorPublico
                _BDados = New BancoDeDados(ModuloSistema.VisualizadorPublico, "")
            Case ModuloSistema.Manutencao
                _BDados = New BancoDeDados(ModuloSistema.Manutencao, "")
            Case ModuloSistema.Sincronizador
                _BDados = New BancoDeDados(ModuloSistema.Sincronizador, "")
            Case ModuloSistema.Agendador
                _BDados = New BancoDeDados(ModuloSistema.Agendador, "")

        End Select
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados the caller already has instead of creating one. This lets code in the
    ''' same assembly run _consultar or _obter on a connection it has already opened.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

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

    ''' <summary>
    ''' Lets subscribers receive a single text description.
    ''' </summary>
    Public Event AndamentoServicoCTe(ByVal DsAndamento As String)

    ''' <summary>
    ''' Returns one new ServicoCTeBO for each row the DAL query yields for the given filters. The
    ''' optional filters default to 0 and are passed to IServicoCTeDAL._consultar unchanged, so how
    ''' a 0 filter is treated is decided there. A query with no rows gives an empty list, not
    ''' Nothing.
    ''' </summary>
    Public Function Consultar(Optional CdPessoaEmitente As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional CdServicoTransporte As Integer = 0, Optional CdTipoCTe As Integer = 0, Optional NoCTe As Integer = 0, Optional VlServico As Decimal = 0) As List(Of ServicoCTeBO)
        Dim _ServicoCTeDAL As IServicoCTeDAL = FabricaDeDados.FabricarServicoCTeDAL()
        Dim _dbDataReader As DbDataReader = Nothing
        Dim _ListadbDataReader As New List(Of ServicoCTeBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            _dbDataReader = _ServicoCTeDAL._consultar(BDados, CdPessoaEmitente, CdPessoaUsuaria, CdServicoTransporte, CdTipoCTe, NoCTe, VlServico)
            Do While _dbDataReader.Read()
                Dim _ServicoCTeBO As New ServicoCTeBO(BDados)
                With _ServicoCTeBO
                    ' Each column is copied only when it is not DBNull. A NULL becomes 0, False or
                    ' String.Empty, so a stored zero and a missing value look the same on the
                    ' object.
                    If (Not _dbDataReader.Item("Cd_PessoaEmitente") Is DBNull.Value) Then .CdPessoaEmitente = CType(_dbDataReader.Item("Cd_PessoaEmitente"), Int32) Else .CdPessoaEmitente = 0
                    If (Not _dbDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value) Then .CdPessoaUsuaria = CType(_dbDataReader.Item("Cd_PessoaUsuaria"), Int32) Else .CdPessoaUsuaria = 0
                    If (Not _dbDataReader.Item("Cd_ServicoTransporte") Is DBNull.Value) Then .CdServicoTransporte = CType(_dbDataReader.Item("Cd_ServicoTransporte"), Int32) Else .CdServicoTransporte = 0
                    If (Not _dbDataReader.Item("Cd_TipoCTe") Is DBNull.Value) Then .CdTipoCTe = CType(_dbDataReader.Item("Cd_TipoCTe"), Int32) Else .CdTipoCTe = 0
                    If (Not _dbDataReader.Item("Ic_Sincronizado") Is DBNull.Value) Then .IcSincronizado = CType(_dbDataReader.Item("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
                    If (Not _dbDataReader.Item("No_CTe") Is DBNull.Value) Then .NoCTe = CType(_dbDataReader.Item("No_CTe"), Int32) Else .NoCTe = 0
                    If (Not _dbDataReader.Item("Vl_Servico") Is DBNull.Value) Then .VlServico = CType(_dbDataReader.Item("Vl_Servico"), Decimal) Else .VlServico = 0
                    If (Not _dbDataReader.Item("Ds_ServicoTransporte") Is DBNull.Value) Then .DsServicoTransporte = CType(_dbDataReader.Item("Ds_ServicoTransporte"), String) Else .DsServicoTransporte = String.Empty
                    If (Not _dbDataReader.Item("No_CheckSum") Is DBNull.Value) Then .NoCheckSum = CType(_dbDataReader.Item("No_CheckSum"), Int32) Else .NoCheckSum = 0
                End With
                _ListadbDataReader.Add(_ServicoCTeBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed first and the reader after it. The Nothing check is needed
            ' because the permission check or the DAL call can throw before _dbDataReader is
            ' assigned.
            BDados.FecharConexao()
            If _dbDataReader IsNot Nothing Then _dbDataReader.Close()
        End Try
        Return _ListadbDataReader
    End Function

    ''' <summary>
    ''' Loads at most one ServicoCTeBO by its five key parts and returns Nothing when the reader has
    ''' no row.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdServicoTransporte As Integer, ByRef CdTipoCTe As Integer, ByRef NoCTe As Integer) As ServicoCTeBO
        ' At least one key part must be non-zero. For example, (0,0,0,0,0) throws before any
        ' connection is opened, while (12,0,0,0,0) reaches the DAL. The non-short-circuit And
        ' evaluates all five comparisons, which has no side effects here.
        If CdPessoaEmitente = 0 And CdPessoaUsuaria = 0 And CdServicoTransporte = 0 And CdTipoCTe = 0 And NoCTe = 0 Then
            Throw New Exception("Erro na consulta da ServicoCTe, não foi informado o código para pesquisa")
        End If
        Dim _ServicoCTeDAL As IServicoCTeDAL = FabricaDeDados.FabricarServicoCTeDAL()
        Dim _dbDataReader As DbDataReader
        Dim _ServicoCTeBO As ServicoCTeBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            _dbDataReader = _ServicoCTeDAL._obter(BDados, CdPessoaEmitente, CdPessoaUsuaria, CdServicoTransporte, CdTipoCTe, NoCTe)
            ' If is used rather than a loop, so only the first row is mapped and any further rows
            ' are ignored.
            If _dbDataReader.Read() Then
                _ServicoCTeBO = New ServicoCTeBO(BDados)
                With _ServicoCTeBO
                    If (Not _dbDataReader.Item("Cd_PessoaEmitente") Is DBNull.Value) Then .CdPessoaEmitente = CType(_dbDataReader.Item("Cd_PessoaEmitente"), Int32) Else .CdPessoaEmitente = 0
                    If (Not _dbDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value) Then .CdPessoaUsuaria = CType(_dbDataReader.Item("Cd_PessoaUsuaria"), Int32) Else .CdPessoaUsuaria = 0
                    If (Not _dbDataReader.Item("Cd_ServicoTransporte") Is DBNull.Value) Then .CdServicoTransporte = CType(_dbDataReader.Item("Cd_ServicoTransporte"), Int32) Else .CdServicoTransporte = 0
                    If (Not _dbDataReader.Item("Cd_TipoCTe") Is DBNull.Value) Then .CdTipoCTe = CType(_dbDataReader.Item("Cd_TipoCTe"), Int32) Else .CdTipoCTe = 0
                    If (Not _dbDataReader.Item("Ic_Sincronizado") Is DBNull.Value) Then .IcSincronizado = CType(_dbDataReader.Item("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
                    If (Not _dbDataReader.Item("No_CTe") Is DBNull.Value) Then .NoCTe = CType(_dbDataReader.Item("No_CTe"), Int32) Else .NoCTe = 0
                    If (Not _dbDataReader.Item("Vl_Servico") Is DBNull.Value) Then .VlServico = CType(_dbDataReader.Item("Vl_Servico"), Decimal) Else .VlServico = 0
                    If (Not _dbDataReader.Item("Ds_ServicoTransporte") Is DBNull.Value) Then .DsServicoTransporte = CType(_dbDataReader.Item("Ds_ServicoTransporte"), String) Else .DsServicoTransporte = String.Empty
                    If (Not _dbDataReader.Item("No_CheckSum") Is DBNull.Value) Then .NoCheckSum = CType(_dbDataReader.Item("No_CheckSum"), Int32) Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If (_dbDataReader IsNot Nothing) Then _dbDataReader.Close()
        End Try
        Return _ServicoCTeBO
    End Function

    ''' <summary>
    ''' Runs the same query and row mapping as Consultar but never opens or closes the connection,
    ''' so BDados must already be open. That is the case when this instance was built through the
    ''' Friend constructor from a caller's open BancoDeDados.
    ''' </summary>
    Friend Function _consultar(Optional CdPessoaEmitente As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional CdServicoTransporte As Integer = 0, Optional CdTipoCTe As Integer = 0, Optional NoCTe As Integer = 0, Optional VlServico As Decimal = 0) As List(Of ServicoCTeBO)
        Dim _ServicoCTeDAL As IServicoCTeDAL = FabricaDeDados.FabricarServicoCTeDAL()
        Dim _dbDataReader As DbDataReader = Nothing
        Dim _ListadbDataReader As New List(Of ServicoCTeBO)
        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            _dbDataReader = _ServicoCTeDAL._consultar(BDados, CdPessoaEmitente, CdPessoaUsuaria, CdServicoTransporte, CdTipoCTe, NoCTe, VlServico)
            Do While _dbDataReader.Read()
                Dim _ServicoCTeBO As New ServicoCTeBO(BDados)
                With _ServicoCTeBO
                    If (Not _dbDataReader.Item("Cd_PessoaEmitente") Is DBNull.Value) Then .CdPessoaEmitente = CType(_dbDataReader.Item("Cd_PessoaEmitente"), Int32) Else .CdPessoaEmitente = 0
                    If (Not _dbDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value) Then .CdPessoaUsuaria = CType(_dbDataReader.Item("Cd_PessoaUsuaria"), Int32) Else .CdPessoaUsuaria = 0
                    If (Not _dbDataReader.Item("Cd_ServicoTransporte") Is DBNull.Value) Then .CdServicoTransporte = CType(_dbDataReader.Item("Cd_ServicoTransporte"), Int32) Else .CdServicoTransporte = 0
                    If (Not _dbDataReader.Item("Cd_TipoCTe") Is DBNull.Value) Then .CdTipoCTe = CType(_dbDataReader.Item("Cd_TipoCTe"), Int32) Else .CdTipoCTe = 0
                    If (Not _dbDataReader.Item("Ic_Sincronizado") Is DBNull.Value) Then .IcSincronizado = CType(_dbDataReader.Item("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
                    If (Not _dbDataReader.Item("No_CTe") Is DBNull.Value) Then .NoCTe = CType(_dbDataReader.Item("No_CTe"), Int32) Else .NoCTe = 0
                    If (Not _dbDataReader.Item("Vl_Servico") Is DBNull.Value) Then .VlServico = CType(_dbDataReader.Item("Vl_Servico"), Decimal) Else .VlServico = 0
                    If (Not _dbDataReader.Item("Ds_ServicoTransporte") Is DBNull.Value) Then .DsServicoTransporte = CType(_dbDataReader.Item("Ds_ServicoTransporte"), String) Else .DsServicoTransporte = String.Empty
                    If (Not _dbDataReader.Item("No_CheckSum") Is DBNull.Value) Then .NoCheckSum = CType(_dbDataReader.Item("No_CheckSum"), Int32) Else .NoCheckSum = 0
                End With
                _ListadbDataReader.Add(_ServicoCTeBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection stays open for the caller that owns
            ' it.
            If (_dbDataReader IsNot Nothing) Then _dbDataReader.Close()
        End Try
        Return _ListadbDataReader
    End Function

    ''' <summary>
    ''' Applies the same all-zero key guard and the same mapping as Obter without touching the
    ''' connection state, so the caller must have opened BDados first.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdServicoTransporte As Integer, ByRef CdTipoCTe As Integer, ByRef NoCTe As Integer) As ServicoCTeBO
        If CdPessoaEmitente = 0 And CdPessoaUsuaria = 0 And CdServicoTransporte = 0 And CdTipoCTe = 0 And NoCTe = 0 Then
            Throw New Exception("Erro na consulta da ServicoCTe, não foi informado o código para pesquisa")
        End If
        Dim _ServicoCTeDAL As IServicoCTeDAL = FabricaDeDados.FabricarServicoCTeDAL()
        Dim _dbDataReader As DbDataReader
        Dim _ServicoCTeBO As ServicoCTeBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            _dbDataReader = _ServicoCTeDAL._obter(BDados, CdPessoaEmitente, CdPessoaUsuaria, CdServicoTransporte, CdTipoCTe, NoCTe)
            If _dbDataReader.Read() Then
                _ServicoCTeBO = New ServicoCTeBO(BDados)
                With _ServicoCTeBO
                    If (Not _dbDataReader.Item("Cd_PessoaEmitente") Is DBNull.Value) Then .CdPessoaEmitente = CType(_dbDataReader.Item("Cd_PessoaEmitente"), Int32) Else .CdPessoaEmitente = 0
                    If (Not _dbDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value) Then .CdPessoaUsuaria = CType(_dbDataReader.Item("Cd_PessoaUsuaria"), Int32) Else .CdPessoaUsuaria = 0
                    If (Not _dbDataReader.Item("Cd_ServicoTransporte") Is DBNull.Value) Then .CdServicoTransporte = CType(_dbDataReader.Item("Cd_ServicoTransporte"), Int32) Else .CdServicoTransporte = 0
                    If (Not _dbDataReader.Item("Cd_TipoCTe") Is DBNull.Value) Then .CdTipoCTe = CType(_dbDataReader.Item("Cd_TipoCTe"), Int32) Else .CdTipoCTe = 0
                    If (Not _dbDataReader.Item("Ic_Sincronizado") Is DBNull.Value) Then .IcSincronizado = CType(_dbDataReader.Item("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
                    If (Not _dbDataReader.Item("No_CTe") Is DBNull.Value) Then .NoCTe = CType(_dbDataReader.Item("No_CTe"), Int32) Else .NoCTe = 0
                    If (Not _dbDataReader.Item("Vl_Servico") Is DBNull.Value) Then .VlServico = CType(_dbDataReader.Item("Vl_Servico"), Decimal) Else .VlServico = 0
                    If (Not _dbDataReader.Item("Ds_ServicoTransporte") Is DBNull.Value) Then .DsServicoTransporte = CType(_dbDataReader.Item("Ds_ServicoTransporte"), String) Else .DsServicoTransporte = String.Empty
                    If (Not _dbDataReader.Item("No_CheckSum") Is DBNull.Value) Then .NoCheckSum = CType(_dbDataReader.Item("No_CheckSum"), Int32) Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If (_dbDataReader IsNot Nothing) Then _dbDataReader.Close()
        End Try
        Return _ServicoCTeBO
    End Function

    ''' <summary>
    ''' Saves, in one new transaction, only the items whose FoiAtualizado is True. For example, a
    ''' list of three items where one was changed runs _salvar once. An empty list, or one with no
    ''' changed items, completes the scope without writing anything.
    ''' </summary>
    Public Sub Salvar(ByRef ServicoCTeBO As List(Of ServicoCTeBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            ' The connection used for the permission check is closed and then reopened inside the
            ' scope. This way the writes happen while the new ambient transaction is current, not
            ' on a connection opened before it existed.
            BDados.FecharConexao()
            ' RequiresNew starts a transaction independent of any ambient one the caller has, so
            ' this save commits or rolls back on its own.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each linha As ServicoCTeBO In ServicoCTeBO
                    If linha.FoiAtualizado Then
                        ' Each changed object is bound to this service's BancoDeDados, so its save
                        ' runs on the connection opened inside the scope.
                        linha.DefinirBDados(BDados)
                        linha._salvar()
                    End If
                Next
                ' Complete marks the transaction to commit when the Using block ends. If any
                ' _salvar throws, Complete is skipped, and disposing the scope rolls back the
                ' writes already done in the loop.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object save using the same close, new scope and reopen sequence. Unlike the list
    ''' overload it does not check FoiAtualizado, so _salvar always runs.
    ''' </summary>
    Public Sub Salvar(ByRef ServicoCTeBO As ServicoCTeBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ServicoCTeBO.DefinirBDados(BDados)
                ServicoCTeBO._salvar()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Checks the Alterar permission and returns an empty ServicoCTeBO bound to BDados. The Finally
    ''' block closes the connection after the return value is built, so the caller receives the
    ''' object with the connection already closed.
    ''' </summary>
    Public Function Novo() As ServicoCTeBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Return New ServicoCTeBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts through the object's own _incluir and returns its Int32 result. Unlike Salvar and
    ''' Excluir, it creates no TransactionScope of its own.
    ''' </summary>
    Public Function Incluir(ByRef ServicoCTe As ServicoCTeBO) As Int32
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            ServicoCTe.DefinirBDados(BDados)
            Return ServicoCTe._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps as Incluir, but for an update: permission check, bind to BDados, then
    ''' call _alterar. It also creates no TransactionScope of its own.
    ''' </summary>
    Public Sub Alterar(ByRef ServicoCTe As ServicoCTeBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            ServicoCTe.DefinirBDados(BDados)
            ServicoCTe._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list inside one new transaction, with no FoiAtualizado filter. If
    ''' any _excluir throws, the scope is disposed without Complete, and the deletes already done
    ''' are rolled back.
    ''' </summary>
    Public Sub Excluir(ByRef ServicoCTeBO As List(Of ServicoCTeBO), Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each linha As ServicoCTeBO In ServicoCTeBO
                    linha.DefinirBDados(BDados)
                    linha._excluir()
                Next
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object delete using the same close, new scope and reopen sequence as the list
    ''' overload.
    ''' </summary>
    Public Sub Excluir(ByRef ServicoCTeBO As ServicoCTeBO, Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ServicoCTeBO.DefinirBDados(BDados)
                ServicoCTeBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Maps an operation name to a permission. Each of the five names Consultar, Incluir, Alterar,
    ''' Excluir and Imprimir yields True, and any other name throws ErroGenericoException with the
    ''' name in its message.
    ''' </summary>
    Private Function _acessoPermitido(dsMetodo As String) As Boolean
        Dim _permitido As Boolean = False
        ' The user is loaded through BDados before the name is checked. The connection must
        ' therefore be open, and a failure while loading the user surfaces before any result is
        ' returned.
        Dim _usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                _permitido = True
            Case "Incluir"
                _permitido = True
            Case "Alterar"
                _permitido = True
            Case "Excluir"
                _permitido = True
            Case "Imprimir"
                _permitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select
        Return _permitido
    End Function
End Class
