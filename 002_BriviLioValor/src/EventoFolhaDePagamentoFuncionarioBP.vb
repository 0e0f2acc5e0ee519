' Reads and writes payroll-event-per-employee records, with one BancoDeDados connection wrapper
' shared by every method and handed to each record object and related BP. Each public method opens
' that connection, runs _acessoPermitido, then either queries a data-access object built by
' FabricaDeDados or calls the record object's own _salvar, _incluir, _alterar or _excluir, and
' closes the connection in Finally. Query results are read row by row into
' EventoFolhaDePagamentoFuncionarioBO objects, with database nulls turned into 0, False or
' String.Empty. Save and delete run inside a new TransactionScope: the connection is closed after
' the permission check and reopened inside the scope. The Friend _consultar and _obter run the
' same queries but never open or close the connection, so callers that already hold it open can
' use them.
Imports BriviLio.ValorCTe.FabricaDeDados
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Controlador
Imports System.Transactions
Public Class EventoFolhaDePagamentoFuncionarioBP
#Region "Atributos"
    ''' <summary>
    ''' Every query, record object and related BP created here receives this same instance, so they
    ''' all work through one connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO
    Public Event AndamentoEventoFolhaDePagamentoFuncionario(ByVal DsAndamento As String)
    Private _idConexaoCarregada As Integer
    ''' <summary>
    ''' Left empty until EventoFolhaDePagamentoFuncionarioDAL() is first called, then reused on
    ''' later calls.
    ''' </summary>
    Private _EventoFolhaDePagamentoFuncionarioDAL As EventoFolhaDePagamentoFuncionarioDALSqlServer
#End Region

#Region "Construtores"
    ''' <summary>
    ''' Always throws, so an instance can only be built with a module (which picks the database) or
    ''' with an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe EventoFolhaDePagamentoFuncionarioBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Each listed module gets its own BancoDeDados built from that module and an empty second
    ''' argument. Although both parameters are ByRef, neither is reassigned, so the caller's
    ''' variables are left unchanged.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case ModuloSistema.PainelControle
                _BDados = New BancoDeDados(ModuloSistema.PainelControle, "")
            Case ModuloSistema.NFe
                _BDados = New BancoDeDados(ModuloSistema.NFe, "")
            Case ModuloSistema.PAF_ECF
                _BDados = New BancoDeDados(ModuloSistema.PAF_ECF, "")
            Case ModuloSistema.GestorAcesso
                _BDados = New BancoDeDados(ModuloSistema.GestorAcesso, "")
            Case ModuloSistema.GestorFrota
                _BDados = New BancoDeDados(ModuloSistema.GestorFrota, "")
            Case ModuloSistema.GestorMDFe
                _BDados = New BancoDeDados(ModuloSistema.GestorMDFe, "")
            Case ModuloSistema.GestorCheckOutPDV
                _BDados = New BancoDeDados(ModuloSistema.GestorCheckOutPDV, "")
            Case ModuloSistema.Email
                _BDados = New BancoDeDados(ModuloSistema.Email, "")
            Case ModuloSistema.WhatsApp
                _BDados = New BancoDeDados(ModuloSistema.WhatsApp, "")
            Case ModuloSistema.GestorTarefas
                _BDados = New BancoDeDados(ModuloSistema.GestorTarefas, "")
            Case ModuloSistema.GestorNotificacoes
                _BDados = New BancoDeDados(ModuloSistema.GestorNotificacoes, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Used by other BPs, in the same way that _ClienteBP and _RecebimentoBP below use it. The new
    ''' object shares the caller's open connection and user, so its work runs on the same
    ''' connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Propriedades"
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region

#Region "BP Métodos"
    ''' <summary>
    ''' Every filter defaults to 0, and all nine are passed to the data-access query as given. If no
    ''' row matches, an empty list is returned, not Nothing. The steps run in order: open the
    ''' connection, check permission, query, map every row, then close the connection.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdContaAReceber As Integer = 0, Optional ByVal CdContaGerencial As Integer = 0, Optional ByVal CdEventoFolhaDePagamento As Integer = 0, Optional ByVal CdFolhaDePagamento As Integer = 0, Optional ByVal CdFuncionario As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdSeqDespesa As Integer = 0, Optional ByVal NoItemDespesa As Integer = 0, Optional ByVal NoRecebimento As Integer = 0) As List(Of EventoFolhaDePagamentoFuncionarioBO)
        Dim oEventoFolhaDePagamentoFuncionarioDAL As IEventoFolhaDePagamentoFuncionarioDAL = FabricaDeDados.FabricarEventoFolhaDePagamentoFuncionarioDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim EventoFolhaDePagamentoFuncionario As New List(Of EventoFolhaDePagamentoFuncionarioBO)
        Try
            BDados.AbrirConexao()
            ' The permission check comes after AbrirConexao because _acessoPermitido loads the
            ' user through BDados.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dr = oEventoFolhaDePagamentoFuncionarioDAL._consultar(BDados, CdContaAReceber, CdContaGerencial, CdEventoFolhaDePagamento, CdFolhaDePagamento, CdFuncionario, CdPessoaUsuaria, CdSeqDespesa, NoItemDespesa, NoRecebimento)
            ' Each row becomes a separate record object bound to BDados, so a later save or delete
            ' on it can use this connection.
            While dr.Read()
                Dim oEventoFolhaDePagamentoFuncionarioBO As New EventoFolhaDePagamentoFuncionarioBO(BDados)
                With oEventoFolhaDePagamentoFuncionarioBO
                    ' Null rule for the mapping below: integer and value columns become 0,
                    ' Ic_Sincronizado becomes False, and name columns become String.Empty. For
                    ' example, a row whose Cd_ContaAReceber is null gives CdContaAReceber = 0, the
                    ' same value as a stored 0.
                    If dr("Cd_ContaAReceber") IsNot DBNull.Value Then .CdContaAReceber = dr("Cd_ContaAReceber") Else .CdContaAReceber = 0
                    If dr("Cd_ContaGerencial") IsNot DBNull.Value Then .CdContaGerencial = dr("Cd_ContaGerencial") Else .CdContaGerencial = 0
                    If dr("Cd_EventoFolhaDePagamento") IsNot DBNull.Value Then .CdEventoFolhaDePagamento = dr("Cd_EventoFolhaDePagamento") Else .CdEventoFolhaDePagamento = 0
                    If dr("Cd_FolhaDePagamento") IsNot DBNull.Value Then .CdFolhaDePagamento = dr("Cd_FolhaDePagamento") Else .CdFolhaDePagamento = 0
                    If dr("Cd_Funcionario") IsNot DBNull.Value Then .CdFuncionario = dr("Cd_Funcionario") Else .CdFuncionario = 0
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If dr("Cd_SeqDespesa") IsNot DBNull.Value Then .CdSeqDespesa = dr("Cd_SeqDespesa") Else .CdSeqDespesa = 0
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If dr("No_ItemDespesa") IsNot DBNull.Value Then .NoItemDespesa = dr("No_ItemDespesa") Else .NoItemDespesa = 0
                    If dr("No_Recebimento") IsNot DBNull.Value Then .NoRecebimento = dr("No_Recebimento") Else .NoRecebimento = 0
                    If dr("Vl_Evento") IsNot DBNull.Value Then .VlEvento = dr("Vl_Evento") Else .VlEvento = 0
                    ' These columns come from other tables in the query: the person's name, the
                    ' account name and the event name and type. They are read-only context on the
                    ' record object.
                    If dr("Nm_Pessoa") IsNot DBNull.Value Then .NmPessoa = dr("Nm_Pessoa") Else .NmPessoa = String.Empty
                    If dr("Nm_ContaGerencial") IsNot DBNull.Value Then .NmContaGerencial = dr("Nm_ContaGerencial") Else .NmContaGerencial = String.Empty
                    If dr("Nm_EventoFolhaDePagamento") IsNot DBNull.Value Then .NmEventoFolhaDePagamento = dr("Nm_EventoFolhaDePagamento") Else .NmEventoFolhaDePagamento = String.Empty
                    If dr("No_TipoEventoFolhaDePagamento") IsNot DBNull.Value Then .NoTipoEventoFolhaDePagamento = dr("No_TipoEventoFolhaDePagamento") Else .NoTipoEventoFolhaDePagamento = String.Empty
                    If dr("Vl_Sistema") IsNot DBNull.Value Then .VlSistema = dr("Vl_Sistema") Else .VlSistema = 0
                    If dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0
                End With
                EventoFolhaDePagamentoFuncionario.Add(oEventoFolhaDePagamentoFuncionarioBO)
            End While
        Catch ex As Exception
            ' Any error, including the permission exception, is passed to the caller. The Finally
            ' block still runs first.
            Throw ex
        Finally
            ' Runs on success and on failure alike. dr stays Nothing if the failure came before
            ' the query, which is why it is checked before Close.
            BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return EventoFolhaDePagamentoFuncionario
    End Function

    ''' <summary>
    ''' Looks up one record by four keys. Returns Nothing when no row matches, and throws only when
    ''' all four keys are 0.
    ''' </summary>
    Public Function Obter(ByRef CdEventoFolhaDePagamento As Integer, ByRef CdFolhaDePagamento As Integer, ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer) As EventoFolhaDePagamentoFuncionarioBO
        ' And evaluates all four comparisons. The lookup is allowed if any one key is non-zero:
        ' (0, 5, 0, 0) passes, (0, 0, 0, 0) throws before any connection is opened.
        If CdEventoFolhaDePagamento = 0 And
            CdFolhaDePagamento = 0 And
            CdFuncionario = 0 And
            CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da EventoFolhaDePagamentoFuncionario, não foi informado o código para pesquisa")
        Dim oEventoFolhaDePagamentoFuncionarioDAL As IEventoFolhaDePagamentoFuncionarioDAL = FabricaDeDados.FabricarEventoFolhaDePagamentoFuncionarioDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim EventoFolhaDePagamentoFuncionario As EventoFolhaDePagamentoFuncionarioBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dr = oEventoFolhaDePagamentoFuncionarioDAL._obter(BDados, CdEventoFolhaDePagamento, CdFolhaDePagamento, CdFuncionario, CdPessoaUsuaria)
            ' Only the first row is read. Any further rows the query returns are ignored.
            If dr.Read() Then
                Dim oEventoFolhaDePagamentoFuncionarioBO As New EventoFolhaDePagamentoFuncionarioBO(BDados)
                With oEventoFolhaDePagamentoFuncionarioBO
                    If dr("Cd_ContaAReceber") IsNot DBNull.Value Then .CdContaAReceber = dr("Cd_ContaAReceber") Else .CdContaAReceber = 0
                    If dr("Cd_ContaGerencial") IsNot DBNull.Value Then .CdContaGerencial = dr("Cd_ContaGerencial") Else .CdContaGerencial = 0
                    If dr("Cd_EventoFolhaDePagamento") IsNot DBNull.Value Then .CdEventoFolhaDePagamento = dr("Cd_EventoFolhaDePagamento") Else .CdEventoFolhaDePagamento = 0
                    If dr("Cd_FolhaDePagamento") IsNot DBNull.Value Then .CdFolhaDePagamento = dr("Cd_FolhaDePagamento") Else .CdFolhaDePagamento = 0
                    If dr("Cd_Funcionario") IsNot DBNull.Value Then .CdFuncionario = dr("Cd_Funcionario") Else .CdFuncionario = 0
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If dr("Cd_SeqDespesa") IsNot DBNull.Value Then .CdSeqDespesa = dr("Cd_SeqDespesa") Else .CdSeqDespesa = 0
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If dr("No_ItemDespesa") IsNot DBNull.Value Then .NoItemDespesa = dr("No_ItemDespesa") Else .NoItemDespesa = 0
                    If dr("No_Recebimento") IsNot DBNull.Value Then .NoRecebimento = dr("No_Recebimento") Else .NoRecebimento = 0
                    If dr("Vl_Evento") IsNot DBNull.Value Then .VlEvento = dr("Vl_Evento") Else .VlEvento = 0
                    If dr("Nm_Pessoa") IsNot DBNull.Value Then .NmPessoa = dr("Nm_Pessoa") Else .NmPessoa = String.Empty
                    If dr("Nm_ContaGerencial") IsNot DBNull.Value Then .NmContaGerencial = dr("Nm_ContaGerencial") Else .NmContaGerencial = String.Empty
                    If dr("Nm_EventoFolhaDePagamento") IsNot DBNull.Value Then .NmEventoFolhaDePagamento = dr("Nm_EventoFolhaDePagamento") Else .NmEventoFolhaDePagamento = String.Empty
                    If dr("No_TipoEventoFolhaDePagamento") IsNot DBNull.Value Then .NoTipoEventoFolhaDePagamento = dr("No_TipoEventoFolhaDePagamento") Else .NoTipoEventoFolhaDePagamento = String.Empty
                    If dr("Vl_Sistema") IsNot DBNull.Value Then .VlSistema = dr("Vl_Sistema") Else .VlSistema = 0
                    If dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0
                End With
                EventoFolhaDePagamentoFuncionario = (oEventoFolhaDePagamentoFuncionarioBO)
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return EventoFolhaDePagamentoFuncionario
    End Function

    ''' <summary>
    ''' Same query and row mapping as Consultar, but it neither opens nor closes the connection, so
    ''' the caller must already hold BDados open (for example inside another BP's transaction). Only
    ''' the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdContaAReceber As Integer = 0, Optional ByVal CdContaGerencial As Integer = 0, Optional ByVal CdEventoFolhaDePagamento As Integer = 0, Optional ByVal CdFolhaDePagamento As Integer = 0, Optional ByVal CdFuncionario As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdSeqDespesa As Integer = 0, Optional ByVal NoItemDespesa As Integer = 0, Optional ByVal NoRecebimento As Integer = 0) As List(Of EventoFolhaDePagamentoFuncionarioBO)
        Dim oEventoFolhaDePagamentoFuncionarioDAL As IEventoFolhaDePagamentoFuncionarioDAL = FabricaDeDados.FabricarEventoFolhaDePagamentoFuncionarioDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim EventoFolhaDePagamentoFuncionario As New List(Of EventoFolhaDePagamentoFuncionarioBO)
        Try
            ' Still checked on every call, even when the caller already passed a check on the same
            ' connection.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dr = oEventoFolhaDePagamentoFuncionarioDAL._consultar(BDados, CdContaAReceber, CdContaGerencial, CdEventoFolhaDePagamento, CdFolhaDePagamento, CdFuncionario, CdPessoaUsuaria, CdSeqDespesa, NoItemDespesa, NoRecebimento)
            While dr.Read()
                Dim oEventoFolhaDePagamentoFuncionarioBO As New EventoFolhaDePagamentoFuncionarioBO(BDados)
                With oEventoFolhaDePagamentoFuncionarioBO
                    If dr("Cd_ContaAReceber") IsNot DBNull.Value Then .CdContaAReceber = dr("Cd_ContaAReceber") Else .CdContaAReceber = 0
                    If dr("Cd_ContaGerencial") IsNot DBNull.Value Then .CdContaGerencial = dr("Cd_ContaGerencial") Else .CdContaGerencial = 0
                    If dr("Cd_EventoFolhaDePagamento") IsNot DBNull.Value Then .CdEventoFolhaDePagamento = dr("Cd_EventoFolhaDePagamento") Else .CdEventoFolhaDePagamento = 0
                    If dr("Cd_FolhaDePagamento") IsNot DBNull.Value Then .CdFolhaDePagamento = dr("Cd_FolhaDePagamento") Else .CdFolhaDePagamento = 0
                    If dr("Cd_Funcionario") IsNot DBNull.Value Then .CdFuncionario = dr("Cd_Funcionario") Else .CdFuncionario = 0
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If dr("Cd_SeqDespesa") IsNot DBNull.Value Then .CdSeqDespesa = dr("Cd_SeqDespesa") Else .CdSeqDespesa = 0
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If dr("No_ItemDespesa") IsNot DBNull.Value Then .NoItemDespesa = dr("No_ItemDespesa") Else .NoItemDespesa = 0
                    If dr("No_Recebimento") IsNot DBNull.Value Then .NoRecebimento = dr("No_Recebimento") Else .NoRecebimento = 0
                    If dr("Vl_Evento") IsNot DBNull.Value Then .VlEvento = dr("Vl_Evento") Else .VlEvento = 0
                    If dr("Nm_Pessoa") IsNot DBNull.Value Then .NmPessoa = dr("Nm_Pessoa") Else .NmPessoa = String.Empty
                    If dr("Nm_ContaGerencial") IsNot DBNull.Value Then .NmContaGerencial = dr("Nm_ContaGerencial") Else .NmContaGerencial = String.Empty
                    If dr("Nm_EventoFolhaDePagamento") IsNot DBNull.Value Then .NmEventoFolhaDePagamento = dr("Nm_EventoFolhaDePagamento") Else .NmEventoFolhaDePagamento = String.Empty
                    If dr("No_TipoEventoFolhaDePagamento") IsNot DBNull.Value Then .NoTipoEventoFolhaDePagamento = dr("No_TipoEventoFolhaDePagamento") Else .NoTipoEventoFolhaDePagamento = String.Empty
                    If dr("Vl_Sistema") IsNot DBNull.Value Then .VlSistema = dr("Vl_Sistema") Else .VlSistema = 0
                    If dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0
                End With
                EventoFolhaDePagamentoFuncionario.Add(oEventoFolhaDePagamentoFuncionarioBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return EventoFolhaDePagamentoFuncionario
    End Function
    ''' <summary>
    ''' Same key guard and mapping as Obter, without touching the connection state. It returns
    ''' Nothing when no row matches.
    ''' </summary>
    Friend Function _obter(ByRef CdEventoFolhaDePagamento As Integer, ByRef CdFolhaDePagamento As Integer, ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer) As EventoFolhaDePagamentoFuncionarioBO
        If CdEventoFolhaDePagamento = 0 And
            CdFolhaDePagamento = 0 And
            CdFuncionario = 0 And
            CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da EventoFolhaDePagamentoFuncionario, não foi informado o código para pesquisa")
        Dim oEventoFolhaDePagamentoFuncionarioDAL As IEventoFolhaDePagamentoFuncionarioDAL = FabricaDeDados.FabricarEventoFolhaDePagamentoFuncionarioDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim EventoFolhaDePagamentoFuncionario As EventoFolhaDePagamentoFuncionarioBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dr = oEventoFolhaDePagamentoFuncionarioDAL._obter(BDados, CdEventoFolhaDePagamento, CdFolhaDePagamento, CdFuncionario, CdPessoaUsuaria)
            If dr.Read() Then
                Dim oEventoFolhaDePagamentoFuncionarioBO As New EventoFolhaDePagamentoFuncionarioBO(BDados)
                With oEventoFolhaDePagamentoFuncionarioBO
                    If dr("Cd_ContaAReceber") IsNot DBNull.Value Then .CdContaAReceber = dr("Cd_ContaAReceber") Else .CdContaAReceber = 0
                    If dr("Cd_ContaGerencial") IsNot DBNull.Value Then .CdContaGerencial = dr("Cd_ContaGerencial") Else .CdContaGerencial = 0
                    If dr("Cd_EventoFolhaDePagamento") IsNot DBNull.Value Then .CdEventoFolhaDePagamento = dr("Cd_EventoFolhaDePagamento") Else .CdEventoFolhaDePagamento = 0
                    If dr("Cd_FolhaDePagamento") IsNot DBNull.Value Then .CdFolhaDePagamento = dr("Cd_FolhaDePagamento") Else .CdFolhaDePagamento = 0
                    If dr("Cd_Funcionario") IsNot DBNull.Value Then .CdFuncionario = dr("Cd_Funcionario") Else .CdFuncionario = 0
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If dr("Cd_SeqDespesa") IsNot DBNull.Value Then .CdSeqDespesa = dr("Cd_SeqDespesa") Else .CdSeqDespesa = 0
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If dr("No_ItemDespesa") IsNot DBNull.Value Then .NoItemDespesa = dr("No_ItemDespesa") Else .NoItemDespesa = 0
                    If dr("No_Recebimento") IsNot DBNull.Value Then .NoRecebimento = dr("No_Recebimento") Else .NoRecebimento = 0
                    If dr("Vl_Evento") IsNot DBNull.Value Then .VlEvento = dr("Vl_Evento") Else .VlEvento = 0
                    If dr("Nm_Pessoa") IsNot DBNull.Value Then .NmPessoa = dr("Nm_Pessoa") Else .NmPessoa = String.Empty
                    If dr("Nm_ContaGerencial") IsNot DBNull.Value Then .NmContaGerencial = dr("Nm_ContaGerencial") Else .NmContaGerencial = String.Empty
                    If dr("Nm_EventoFolhaDePagamento") IsNot DBNull.Value Then .NmEventoFolhaDePagamento = dr("Nm_EventoFolhaDePagamento") Else .NmEventoFolhaDePagamento = String.Empty
                    If dr("No_TipoEventoFolhaDePagamento") IsNot DBNull.Value Then .NoTipoEventoFolhaDePagamento = dr("No_TipoEventoFolhaDePagamento") Else .NoTipoEventoFolhaDePagamento = String.Empty
                    If dr("Vl_Sistema") IsNot DBNull.Value Then .VlSistema = dr("Vl_Sistema") Else .VlSistema = 0
                    If dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0
                End With
                EventoFolhaDePagamentoFuncionario = (oEventoFolhaDePagamentoFuncionarioBO)
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return EventoFolhaDePagamentoFuncionario
    End Function

    ''' <summary>
    ''' Saves only the records whose FoiAtualizado is True; the others are skipped without being
    ''' bound to BDados. All the saves share one transaction: if any _salvar throws, Complete is
    ''' never reached and disposing the scope rolls back the saves made before it. An empty list
    ''' commits nothing.
    ''' </summary>
    Public Sub Salvar(ByRef EventoFolhaDePagamentoFuncionarioBO As List(Of EventoFolhaDePagamentoFuncionarioBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            ' Closed here so that the connection is opened again inside the TransactionScope
            ' below, rather than being already open before the scope starts.
            BDados.FecharConexao()
            ' RequiresNew starts its own transaction even if the caller is already inside one. A
            ' commit here therefore stands even if the caller's outer transaction later rolls
            ' back.
            Using sc As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each oEventoFolhaDePagamentoFuncionarioBO As EventoFolhaDePagamentoFuncionarioBO In EventoFolhaDePagamentoFuncionarioBO
                    If oEventoFolhaDePagamentoFuncionarioBO.FoiAtualizado Then
                        ' Rebinds the record to this BP's connection. A record loaded elsewhere
                        ' may still hold a different BancoDeDados.
                        oEventoFolhaDePagamentoFuncionarioBO.DefinirBDados(BDados)
                        oEventoFolhaDePagamentoFuncionarioBO._salvar()
                    End If
                Next
                ' Only marks the scope to commit. The commit itself happens when End Using
                ' disposes the scope, and the Finally block closes the connection afterwards.
                sc.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list overload, this one does not look at FoiAtualizado: the object is always
    ''' rebound and _salvar is always called.
    ''' </summary>
    Public Sub Salvar(ByRef EventoFolhaDePagamentoFuncionarioBO As EventoFolhaDePagamentoFuncionarioBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()
            Using sc As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                With EventoFolhaDePagamentoFuncionarioBO
                    .DefinirBDados(BDados)
                    ._salvar()
                End With
                sc.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Requires the "Alterar" permission, not "Incluir". The new record is bound to BDados, and the
    ''' Finally block closes the connection after the return value is built.
    ''' </summary>
    Public Function Novo() As EventoFolhaDePagamentoFuncionarioBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Return New EventoFolhaDePagamentoFuncionarioBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Runs without a TransactionScope, so _incluir uses the plain open connection. Its integer
    ''' result is passed straight back to the caller, and Finally still closes the connection after
    ''' the Return.
    ''' </summary>
    Public Function Incluir(ByRef EventoFolhaDePagamentoFuncionario As EventoFolhaDePagamentoFuncionarioBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            With EventoFolhaDePagamentoFuncionario
                .DefinirBDados(BDados)
                Return ._incluir
            End With
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Runs without a TransactionScope: the record is rebound to BDados and _alterar runs on the
    ''' open connection, which is then closed in Finally.
    ''' </summary>
    Public Sub Alterar(ByRef EventoFolhaDePagamentoFuncionario As EventoFolhaDePagamentoFuncionarioBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            With EventoFolhaDePagamentoFuncionario
                .DefinirBDados(BDados)
                ._alterar()
            End With
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike Salvar, every item in the list is deleted, with no FoiAtualizado filter. The deletes
    ''' are all-or-nothing within one RequiresNew transaction: an exception from any _excluir rolls
    ''' back the earlier ones.
    ''' </summary>
    Public Sub Excluir(ByRef EventoFolhaDePagamentoFuncionarioBO As List(Of EventoFolhaDePagamentoFuncionarioBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using sc As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Each item is rebound to the connection opened inside the scope before it is
                ' deleted.
                For Each oEventoFolhaDePagamentoFuncionarioBO As EventoFolhaDePagamentoFuncionarioBO In EventoFolhaDePagamentoFuncionarioBO
                    With oEventoFolhaDePagamentoFuncionarioBO
                        .DefinirBDados(BDados)
                        ._excluir()
                    End With
                Next
                sc.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the list overload, for a single record: permission check, close, reopen inside
    ''' a new transaction scope, rebind, delete, Complete.
    ''' </summary>
    Public Sub Excluir(ByRef EventoFolhaDePagamentoFuncionarioBO As EventoFolhaDePagamentoFuncionarioBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using sc As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                With EventoFolhaDePagamentoFuncionarioBO
                    .DefinirBDados(BDados)
                    ._excluir()
                End With
                sc.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Lazily creates the SQL Server data-access object and caches it in
    ''' _EventoFolhaDePagamentoFuncionarioDAL. The first call builds it, and later calls return that
    ''' same instance. The query methods above do not use this cache; they build a fresh object
    ''' through FabricaDeDados each time.
    ''' </summary>
    Public Function EventoFolhaDePagamentoFuncionarioDAL() As EventoFolhaDePagamentoFuncionarioDALSqlServer
        If (_EventoFolhaDePagamentoFuncionarioDAL Is Nothing) Then
            _EventoFolhaDePagamentoFuncionarioDAL = New EventoFolhaDePagamentoFuncionarioDALSqlServer
        End If
        Return _EventoFolhaDePagamentoFuncionarioDAL
    End Function
#End Region

#Region "BP Relacionamento"
    ''' <summary>
    ''' Builds a new ClienteBP on every call, through the constructor that takes an existing
    ''' BancoDeDados, so it shares this object's connection and user.
    ''' </summary>
    Public Function _ClienteBP() As ClienteBP
        With Me
            Return New ClienteBP(BDados, .usuarioVO)
        End With
    End Function
    ''' <summary>
    ''' Same pattern as _ClienteBP: a new RecebimentoBP on every call, sharing BDados and usuarioVO.
    ''' </summary>
    Public Function _RecebimentoBP() As RecebimentoBP
        With Me
            Return New RecebimentoBP(BDados, .usuarioVO)
        End With
    End Function
#End Region

#Region "Metodos Privados"
    ''' <summary>
    ''' Returns True for each of the five operation names "Consultar", "Incluir", "Alterar",
    ''' "Excluir" and "Imprimir". Any other name throws instead of returning False, so a misspelled
    ''' name passed by a caller fails with that exception. Every caller here opens the connection
    ''' before calling it.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim acessoPermitido As Boolean = False
        ' Loads the user through the shared BDados, which is why each public caller opens the
        ' connection before checking permission.
        Dim oUsuarioBO As BriviLio.Valor.UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                acessoPermitido = True
            Case "Incluir"
                acessoPermitido = True
            Case "Alterar"
                acessoPermitido = True
            Case "Excluir"
                acessoPermitido = True
            Case "Imprimir"
                acessoPermitido = True
            Case Else
                ' The message includes the rejected operation name, followed by a request to
                ' contact technical support.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return acessoPermitido
    End Function
#End Region

End Class
