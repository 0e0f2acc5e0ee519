' Reads and writes accounting-account records (ContaContabilBO) through a BancoDeDados handle
' chosen by system module. Each public method opens the connection, runs _acessoPermitido, calls
' either the data layer from FabricaDeDados or the BO's own persistence methods, and closes the
' connection in a Finally block. Reads turn each DbDataReader row into a ContaContabilBO and
' replace database nulls with fixed defaults. The Salvar and Excluir overloads close the
' connection after the permission check and reopen it inside a new TransactionScope, so a batch
' commits only if every item finishes. The Friend _consultar and _obter do the same reads without
' opening or closing the connection, so a caller that already holds an open BancoDeDados can reuse
' it.
Option Explicit On

Imports System.Transactions
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador
Imports BriviLio.Valor.Comum.Enumerador

Public Class ContaContabilBP

#Region "Propriedades"

    ''' <summary>
    ''' Connection handle shared by this instance and by every ContaContabilBO it builds or binds
    ''' through DefinirBDados, so opening or closing it here changes the state those objects see.
    ''' </summary>
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' User identity handed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

#Region "Getters e Setters"

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

#End Region

#End Region

#Region "Construtores"
    ''' <summary>
    ''' Throws ContrutorBPSemModuloException at once, so no instance can exist without a module and
    ''' therefore without a BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ContaContabilBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a new BancoDeDados for the given module with an empty second argument. Each Case
    ''' passes its own enum value, so for the listed modules the result is the same as passing
    ''' NoModuloSistema directly. A module value matched by no Case leaves _BDados as Nothing,
    ''' though the user is still stored.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case ModuloSistema.financeiro
                Me._BDados = New BancoDeDados(ModuloSistema.financeiro, "")
            Case ModuloSistema.PDV
                Me._BDados = New BancoDeDados(ModuloSistema.PDV, "")
            Case ModuloSistema.estoque
                Me._BDados = New BancoDeDados(ModuloSistema.estoque, "")
            Case ModuloSistema.ECF
                Me._BDados = New BancoDeDados(ModuloSistema.ECF, "")
            Case ModuloSistema.classificador
                Me._BDados = New BancoDeDados(ModuloSistema.classificador, "")
            Case ModuloSistema.nfe
                Me._BDados = New BancoDeDados(ModuloSistema.nfe, "")
            Case ModuloSistema.sincronizador
                Me._BDados = New BancoDeDados(ModuloSistema.sincronizador, "")
            Case ModuloSistema.DFe
                Me._BDados = New BancoDeDados(ModuloSistema.DFe, "")
            Case ModuloSistema.nfce
                Me._BDados = New BancoDeDados(ModuloSistema.nfce, "")
            Case ModuloSistema.mdfe
                Me._BDados = New BancoDeDados(ModuloSistema.mdfe, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub


    ''' <summary>
    ''' Reuses a BancoDeDados the caller already owns, so this instance shares that connection and
    ''' its open or closed state. This is the construction that fits _consultar and _obter, which
    ''' expect the connection to be open already.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Eventos"

    Public Delegate Sub AndamentoContaContabilEventHandler(ByVal DsAndamento As String)
    Public Event AndamentoContaContabil As AndamentoContaContabilEventHandler

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Efetua uma consulta com base nos parametros passados
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da Pessoa Usuária</param>
    ''' <param name="DsContaReferenciadoRFB">Código da conta referenciada pela Receita Federal</param>
    ''' <param name="DsIdentificacaoContaContabil">Código de identificação da conta contábil para a pessoa usuária</param>
    ''' <param name="DsIdentificacaoContaContabil2">Outro código de identificação da conta contábil para a pessoa usuária</param>
    ''' <param name="DsIndicadorConta">Indicador conta</param>
    ''' <param name="DtInclusaoOuAlteracao">Data da inclusão ou alteração do registro de conta contábil</param>
    ''' <returns>Lista de Conta Contábil</returns>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal DsContaReferenciadoRFB As String = "", Optional ByVal DsIdentificacaoContaContabil As String = "", Optional ByVal DsIdentificacaoContaContabil2 As String = "", Optional ByVal DsIndicadorConta As String = "", Optional ByVal DtInclusaoOuAlteracao As Date = Nothing, Optional ByVal NmContaContabil As String = "", Optional ByVal NoNatureza As Integer = Nothing, Optional ByVal NoNivelConta As Integer = Nothing) As List(Of ContaContabilBO)
        ' A new data-access object is taken from the factory on each call, so no DAL state carries
        ' over between queries.
        Dim IContaContabilDAL As IContaContabilDAL = FabricaDeDados.FabricarContaContabilDAL
        ' Starts as Nothing so the Finally block can tell whether a reader was ever obtained
        ' before closing it.
        Dim dataReader As Common.DbDataReader = Nothing
        Dim ListaContaContabilBO As New List(Of ContaContabilBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido passes
            ' BDados to Contexto._obterUsuario.
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Every filter goes straight to the data layer. In VB, Nothing for an Integer
            ' parameter is 0 and for a Date is Date.MinValue, so parameters left at their defaults
            ' arrive as 0, empty strings or Date.MinValue.
            dataReader = IContaContabilDAL._consultar(Me.BDados, CdPessoaUsuaria, DsContaReferenciadoRFB, DsIdentificacaoContaContabil, DsIdentificacaoContaContabil2, DsIndicadorConta, DtInclusaoOuAlteracao, NmContaContabil, NoNatureza, NoNivelConta)
            ' All rows are read, and each one becomes a new BO bound to the same BDados. An empty
            ' result gives an empty list, never Nothing.
            Do While dataReader.Read
                Dim ContaContabilBO As New ContaContabilBO(Me.BDados)
                With ContaContabilBO
                    ' Each column is checked against DBNull before conversion, and a null becomes
                    ' 0, String.Empty, Nothing or False. For example, a row whose No_NivelConta is
                    ' null yields NoNivelConta = 0, the same as a stored zero, so the BO cannot
                    ' tell those two cases apart.
                    If dataReader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(dataReader.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    If dataReader.Item("Ds_ContaReferenciadoRFB") IsNot DBNull.Value Then .DsContaReferenciadoRFB = CStr(dataReader.Item("Ds_ContaReferenciadoRFB")) Else .DsContaReferenciadoRFB = String.Empty
                    If dataReader.Item("Ds_IdentificacaoContaContabil") IsNot DBNull.Value Then .DsIdentificacaoContaContabil = CStr(dataReader.Item("Ds_IdentificacaoContaContabil")) Else .DsIdentificacaoContaContabil = String.Empty
                    If dataReader.Item("Ds_IdentificacaoContaContabil2") IsNot DBNull.Value Then .DsIdentificacaoContaContabil2 = CStr(dataReader.Item("Ds_IdentificacaoContaContabil2")) Else .DsIdentificacaoContaContabil2 = String.Empty
                    If dataReader.Item("Ds_IndicadorConta") IsNot DBNull.Value Then .DsIndicadorConta = CStr(dataReader.Item("Ds_IndicadorConta")) Else .DsIndicadorConta = String.Empty
                    ' Assigning Nothing to a Date gives Date.MinValue, so a null inclusion date
                    ' reads back as 01/01/0001 rather than as an empty value.
                    If dataReader.Item("Dt_InclusaoOuAlteracao") IsNot DBNull.Value Then .DtInclusaoOuAlteracao = CDate(dataReader.Item("Dt_InclusaoOuAlteracao")) Else .DtInclusaoOuAlteracao = Nothing
                    If dataReader.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(dataReader.Item("Ic_Sincronizado")) Else .IcSincronizado = False
                    If dataReader.Item("Nm_ContaContabil") IsNot DBNull.Value Then .NmContaContabil = CStr(dataReader.Item("Nm_ContaContabil")) Else .NmContaContabil = String.Empty
                    If dataReader.Item("No_Natureza") IsNot DBNull.Value Then .NoNatureza = CInt(dataReader.Item("No_Natureza")) Else .NoNatureza = 0
                    If dataReader.Item("No_NivelConta") IsNot DBNull.Value Then .NoNivelConta = CInt(dataReader.Item("No_NivelConta")) Else .NoNivelConta = 0
                    ' Ds_Natureza and No_CheckSum are not filters, but they are read by name here.
                    ' The query behind _consultar must return them, because DbDataReader.Item
                    ' throws when a named column is absent.
                    If dataReader.Item("Ds_Natureza") IsNot DBNull.Value Then .DsNatureza = CStr(dataReader.Item("Ds_Natureza")) Else .DsNatureza = String.Empty
                    If dataReader.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(dataReader.Item("No_CheckSum")) Else .NoCheckSum = 0
                End With
                ListaContaContabilBO.Add(ContaContabilBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed before the reader. Both steps run whether the loop finished
            ' or threw.
            Me.BDados.FecharConexao()
            If Not dataReader Is Nothing Then
                dataReader.Close()
            End If
        End Try
        Return ListaContaContabilBO
    End Function

    ''' <summary>
    ''' Retorna um único objeto ContaContabilBO através da chave primária
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da Pessoa Usuária</param>
    ''' <param name="DsIdentificacaoContaContabil">Código de identificação da conta contábil para a pessoa usuária</param>
    ''' <returns>Objeto ContaContabilBO</returns>
    Public Function Obter(ByRef CdPessoaUsuaria As Int32, ByRef DsIdentificacaoContaContabil As String) As ContaContabilBO
        ' Rejects the call only when both key parts are empty. For example, (0, "") throws, while
        ' (7, "") or (0, "1.1") go on to the data layer. With VB string comparison, an identifier
        ' of Nothing also equals String.Empty here.
        If CdPessoaUsuaria = 0 And DsIdentificacaoContaContabil = String.Empty Then
            Throw New Exception("Erro na consulta da ContaContabil, não foi informado o código para pesquisa")
        End If
        Dim IContaContabilDAL As IContaContabilDAL = FabricaDeDados.FabricarContaContabilDAL
        Dim dataReader As Common.DbDataReader
        Dim ContaContabilBO As ContaContabilBO = Nothing

        Try
            ' Opened first for the same reason as in Consultar: the permission check needs BDados.
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dataReader = IContaContabilDAL._obter(Me.BDados, CdPessoaUsuaria, DsIdentificacaoContaContabil)
            ' Only the first row is read. If the key matches nothing, the method returns Nothing
            ' instead of throwing, so callers must test the result before using it.
            If dataReader.Read Then
                ContaContabilBO = New ContaContabilBO(Me.BDados)
                With ContaContabilBO
                    If dataReader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(dataReader.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    If dataReader.Item("Ds_ContaReferenciadoRFB") IsNot DBNull.Value Then .DsContaReferenciadoRFB = CStr(dataReader.Item("Ds_ContaReferenciadoRFB")) Else .DsContaReferenciadoRFB = String.Empty
                    If dataReader.Item("Ds_IdentificacaoContaContabil") IsNot DBNull.Value Then .DsIdentificacaoContaContabil = CStr(dataReader.Item("Ds_IdentificacaoContaContabil")) Else .DsIdentificacaoContaContabil = String.Empty
                    If dataReader.Item("Ds_IdentificacaoContaContabil2") IsNot DBNull.Value Then .DsIdentificacaoContaContabil2 = CStr(dataReader.Item("Ds_IdentificacaoContaContabil2")) Else .DsIdentificacaoContaContabil2 = String.Empty
                    If dataReader.Item("Ds_IndicadorConta") IsNot DBNull.Value Then .DsIndicadorConta = CStr(dataReader.Item("Ds_IndicadorConta")) Else .DsIndicadorConta = String.Empty
                    If dataReader.Item("Dt_InclusaoOuAlteracao") IsNot DBNull.Value Then .DtInclusaoOuAlteracao = CDate(dataReader.Item("Dt_InclusaoOuAlteracao")) Else .DtInclusaoOuAlteracao = Nothing
                    If dataReader.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(dataReader.Item("Ic_Sincronizado")) Else .IcSincronizado = False
                    If dataReader.Item("Nm_ContaContabil") IsNot DBNull.Value Then .NmContaContabil = CStr(dataReader.Item("Nm_ContaContabil")) Else .NmContaContabil = String.Empty
                    If dataReader.Item("No_Natureza") IsNot DBNull.Value Then .NoNatureza = CInt(dataReader.Item("No_Natureza")) Else .NoNatureza = 0
                    If dataReader.Item("No_NivelConta") IsNot DBNull.Value Then .NoNivelConta = CInt(dataReader.Item("No_NivelConta")) Else .NoNivelConta = 0
                    If dataReader.Item("Ds_Natureza") IsNot DBNull.Value Then .DsNatureza = CStr(dataReader.Item("Ds_Natureza")) Else .DsNatureza = String.Empty
                    If dataReader.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(dataReader.Item("No_CheckSum")) Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection even when the key check passed but the read failed. The reader
            ' is closed afterwards if it was obtained.
            Me.BDados.FecharConexao()
            If Not dataReader Is Nothing Then
                dataReader.Close()
            End If
        End Try
        Return ContaContabilBO
    End Function


    ''' <summary>
    ''' Uses the same filters and the same column mapping as Consultar but never opens or closes
    ''' BDados. The caller must supply an already open connection, usually through the Friend
    ''' constructor, and stays responsible for closing it.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal DsContaReferenciadoRFB As String = "", Optional ByVal DsIdentificacaoContaContabil As String = "", Optional ByVal DsIdentificacaoContaContabil2 As String = "", Optional ByVal DsIndicadorConta As String = "", Optional ByVal DtInclusaoOuAlteracao As Date = Nothing, Optional ByVal NmContaContabil As String = "", Optional ByVal NoNatureza As Integer = Nothing, Optional ByVal NoNivelConta As Integer = Nothing) As List(Of ContaContabilBO)
        Dim IContaContabilDAL As IContaContabilDAL = FabricaDeDados.FabricarContaContabilDAL
        Dim dataReader As Common.DbDataReader = Nothing
        Dim ListaContaContabilBO As New List(Of ContaContabilBO)

        Try
            ' The permission check still runs and still uses BDados, which is why the connection
            ' must already be open on entry.
            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dataReader = IContaContabilDAL._consultar(Me.BDados, CdPessoaUsuaria, DsContaReferenciadoRFB, DsIdentificacaoContaContabil, DsIdentificacaoContaContabil2, DsIndicadorConta, DtInclusaoOuAlteracao, NmContaContabil, NoNatureza, NoNivelConta)
            Do While dataReader.Read
                Dim ContaContabilBO As New ContaContabilBO(Me.BDados)
                With ContaContabilBO
                    If dataReader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(dataReader.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    If dataReader.Item("Ds_ContaReferenciadoRFB") IsNot DBNull.Value Then .DsContaReferenciadoRFB = CStr(dataReader.Item("Ds_ContaReferenciadoRFB")) Else .DsContaReferenciadoRFB = String.Empty
                    If dataReader.Item("Ds_IdentificacaoContaContabil") IsNot DBNull.Value Then .DsIdentificacaoContaContabil = CStr(dataReader.Item("Ds_IdentificacaoContaContabil")) Else .DsIdentificacaoContaContabil = String.Empty
                    If dataReader.Item("Ds_IdentificacaoContaContabil2") IsNot DBNull.Value Then .DsIdentificacaoContaContabil2 = CStr(dataReader.Item("Ds_IdentificacaoContaContabil2")) Else .DsIdentificacaoContaContabil2 = String.Empty
                    If dataReader.Item("Ds_IndicadorConta") IsNot DBNull.Value Then .DsIndicadorConta = CStr(dataReader.Item("Ds_IndicadorConta")) Else .DsIndicadorConta = String.Empty
                    If dataReader.Item("Dt_InclusaoOuAlteracao") IsNot DBNull.Value Then .DtInclusaoOuAlteracao = CDate(dataReader.Item("Dt_InclusaoOuAlteracao")) Else .DtInclusaoOuAlteracao = Nothing
                    If dataReader.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(dataReader.Item("Ic_Sincronizado")) Else .IcSincronizado = False
                    If dataReader.Item("Nm_ContaContabil") IsNot DBNull.Value Then .NmContaContabil = CStr(dataReader.Item("Nm_ContaContabil")) Else .NmContaContabil = String.Empty
                    If dataReader.Item("No_Natureza") IsNot DBNull.Value Then .NoNatureza = CInt(dataReader.Item("No_Natureza")) Else .NoNatureza = 0
                    If dataReader.Item("No_NivelConta") IsNot DBNull.Value Then .NoNivelConta = CInt(dataReader.Item("No_NivelConta")) Else .NoNivelConta = 0
                    If dataReader.Item("Ds_Natureza") IsNot DBNull.Value Then .DsNatureza = CStr(dataReader.Item("Ds_Natureza")) Else .DsNatureza = String.Empty
                    If dataReader.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(dataReader.Item("No_CheckSum")) Else .NoCheckSum = 0
                End With
                ListaContaContabilBO.Add(ContaContabilBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here. The connection stays as the caller left it, so
            ' several Friend reads can share one open connection.
            If Not dataReader Is Nothing Then
                dataReader.Close()
            End If
        End Try
        Return ListaContaContabilBO
    End Function

    ''' <summary>
    ''' Friend counterpart of Obter. It applies the same rule on empty keys and returns Nothing when
    ''' no row matches, but leaves the connection's open or closed state to the caller.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Int32, ByRef DsIdentificacaoContaContabil As String) As ContaContabilBO
        If CdPessoaUsuaria = 0 And DsIdentificacaoContaContabil = String.Empty Then
            Throw New Exception("Erro na consulta da ContaContabil, não foi informado o código para pesquisa")
        End If
        Dim IContaContabilDAL As IContaContabilDAL = FabricaDeDados.FabricarContaContabilDAL
        Dim dataReader As Common.DbDataReader
        Dim ContaContabilBO As ContaContabilBO = Nothing

        Try
            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dataReader = IContaContabilDAL._obter(Me.BDados, CdPessoaUsuaria, DsIdentificacaoContaContabil)
            If dataReader.Read Then
                ContaContabilBO = New ContaContabilBO(Me.BDados)
                With ContaContabilBO
                    If dataReader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(dataReader.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    If dataReader.Item("Ds_ContaReferenciadoRFB") IsNot DBNull.Value Then .DsContaReferenciadoRFB = CStr(dataReader.Item("Ds_ContaReferenciadoRFB")) Else .DsContaReferenciadoRFB = String.Empty
                    If dataReader.Item("Ds_IdentificacaoContaContabil") IsNot DBNull.Value Then .DsIdentificacaoContaContabil = CStr(dataReader.Item("Ds_IdentificacaoContaContabil")) Else .DsIdentificacaoContaContabil = String.Empty
                    If dataReader.Item("Ds_IdentificacaoContaContabil2") IsNot DBNull.Value Then .DsIdentificacaoContaContabil2 = CStr(dataReader.Item("Ds_IdentificacaoContaContabil2")) Else .DsIdentificacaoContaContabil2 = String.Empty
                    If dataReader.Item("Ds_IndicadorConta") IsNot DBNull.Value Then .DsIndicadorConta = CStr(dataReader.Item("Ds_IndicadorConta")) Else .DsIndicadorConta = String.Empty
                    If dataReader.Item("Dt_InclusaoOuAlteracao") IsNot DBNull.Value Then .DtInclusaoOuAlteracao = CDate(dataReader.Item("Dt_InclusaoOuAlteracao")) Else .DtInclusaoOuAlteracao = Nothing
                    If dataReader.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(dataReader.Item("Ic_Sincronizado")) Else .IcSincronizado = False
                    If dataReader.Item("Nm_ContaContabil") IsNot DBNull.Value Then .NmContaContabil = CStr(dataReader.Item("Nm_ContaContabil")) Else .NmContaContabil = String.Empty
                    If dataReader.Item("No_Natureza") IsNot DBNull.Value Then .NoNatureza = CInt(dataReader.Item("No_Natureza")) Else .NoNatureza = 0
                    If dataReader.Item("No_NivelConta") IsNot DBNull.Value Then .NoNivelConta = CInt(dataReader.Item("No_NivelConta")) Else .NoNivelConta = 0
                    If dataReader.Item("Ds_Natureza") IsNot DBNull.Value Then .DsNatureza = CStr(dataReader.Item("Ds_Natureza")) Else .DsNatureza = String.Empty
                    If dataReader.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(dataReader.Item("No_CheckSum")) Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not dataReader Is Nothing Then
                dataReader.Close()
            End If
        End Try
        Return ContaContabilBO
    End Function

    ''' <summary>
    ''' Persiste o objeto ContaContabilBO no banco de dados. Todos os objetos na lista serão salvos dentro de uma transação.
    ''' </summary>
    ''' <param name="ContaContabilBO">Lista de objetos ContaContabilBO que será persistido</param>
    Public Sub Salvar(ByRef ContaContabilBO As List(Of ContaContabilBO))
        Try
            ' A connection is opened just for the permission check and closed again before the
            ' transaction starts.
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closing here means the reopen below happens while the new transaction is ambient.
            Me.BDados.FecharConexao()
            ' RequiresNew starts a transaction independent of any the caller holds. If any _salvar
            ' throws, Complete is skipped, and disposing the scope rolls back every write from
            ' this call.
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each item As ContaContabilBO In ContaContabilBO
                    ' Only items whose FoiAtualizado is True are written, and unchanged items are
                    ' skipped. An empty list, or one with no changes, completes a transaction that
                    ' wrote nothing.
                    If item.FoiAtualizado Then
                        ' Binds each item to this BDados, so its _salvar runs on the connection
                        ' opened inside the scope.
                        item.DefinirBDados(Me.BDados)
                        item._salvar()
                    End If
                Next
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope has been disposed, whether or not it completed, so the
            ' connection is closed on both success and failure.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Persiste um único objeto ContaContabilBO no banco de dados.
    ''' </summary>
    ''' <param name="ContaContabilBO">Objeto ContaContabil que será persistido</param>
    Public Sub Salvar(ByRef ContaContabilBO As ContaContabilBO)
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            ' Same pattern as the list overload, but the single object is saved without consulting
            ' FoiAtualizado.
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ContaContabilBO.DefinirBDados(Me.BDados)
                ContaContabilBO._salvar()
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Cria uma nova instância de ContaContabilBO.
    ''' </summary>
    ''' <returns>ContaContabilBO</returns>
    Public Function Novo() As ContaContabilBO
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The object is bound to BDados. Finally still runs after Return, so the connection is
            ' already closed when the caller receives the new BO.
            Return New ContaContabilBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Método utilizado para inclusão de um registro na base de dados onde ContaContabil é incluído.
    ''' </summary>
    ''' <param name="ContaContabil">Objeto que será incluído na base de dados.</param>
    ''' <returns>Retorna o código que foi incluído para ser utilizado em processo futuros.</returns>
    Public Function Incluir(ByRef ContaContabil As ContaContabilBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' Unlike Salvar and Excluir, there is no TransactionScope here. The insert runs on the
            ' plain connection, and the returned integer is whatever _incluir yields.
            ContaContabil.DefinirBDados(Me.BDados)
            Return ContaContabil._incluir
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Método utilizado para alterar um registro na base de dados onde ContaContabil é a chave para atualização.
    ''' </summary>
    ''' <param name="ContaContabil">Objeto que será alterado na base de dados.</param>
    Public Sub Alterar(ByRef ContaContabil As ContaContabilBO)
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The update also runs outside any transaction, on the connection opened just above,
            ' and depends on _alterar locating the row from the object's own key fields.
            ContaContabil.DefinirBDados(Me.BDados)
            ContaContabil._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deleta o registro da base de dados Exclui todos os objetos da lista. Caso algum objeto seja excluído, todos os outros foram excluídos.
    ''' </summary>
    ''' <param name="ContaContabilBO">Lista de objetos que serão excluídos da base de dados.</param>
    Public Sub Excluir(ByRef ContaContabilBO As List(Of ContaContabilBO), Optional ByVal IcSincronizando As Boolean = False)
        ' Deletes every item in the list, with no FoiAtualizado filter. A failure on any item
        ' skips Complete, so none of this call's deletions persist.
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each item As ContaContabilBO In ContaContabilBO
                    ' Each item is rebound to this BDados before deletion, so it uses the
                    ' connection opened inside the scope, whatever BancoDeDados it was bound to
                    ' before.
                    item.DefinirBDados(Me.BDados)
                    item._excluir()
                Next
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deleta o registro da base de dados
    ''' </summary>
    ''' <param name="ContaContabilBO">Objeto que será excluído da base de dados.</param>
    Public Sub Excluir(ByRef ContaContabilBO As ContaContabilBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            ' A single deletion also gets its own RequiresNew transaction and commits only if
            ' _excluir returns normally.
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ContaContabilBO.DefinirBDados(Me.BDados)
                ContaContabilBO._excluir()
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub


#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Valida se o Usuário possui permissão para acessar o Módulo por completo
    ''' </summary>
    ''' <param name="dsMetodo">Consultar, Incluir, Alterar, Excluir, Imprimir</param>
    ''' <returns>True se o usuário possui acesso e False caso não possua</returns>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        ' Starts as False and becomes True only in a matching Case.
        Dim BlRetorno As Boolean = False
        ' Loads the user through Contexto._obterUsuario with this instance's user and BDados. This
        ' is why every caller opens the connection, or expects it open, before checking.
        Dim UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        ' Each of the five names "Consultar", "Incluir", "Alterar", "Excluir" and "Imprimir" sets
        ' True. Any other string, such as "Salvar", throws ErroGenericoException instead of
        ' returning False, so a wrong method name shows up as an exception rather than as a
        ' denial.
        Select Case dsMetodo
            Case "Consultar"
                BlRetorno = True
            Case "Incluir"
                BlRetorno = True
            Case "Alterar"
                BlRetorno = True
            Case "Excluir"
                BlRetorno = True
            Case "Imprimir"
                BlRetorno = True
            Case Else

                ' The message joins the unknown method name with a request to contact technical
                ' support.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return BlRetorno
    End Function

#End Region

End Class
