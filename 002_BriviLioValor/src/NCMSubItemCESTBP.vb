' Business-layer access to NCM sub-item/CEST records. Each call checks access, opens and closes
' the shared BancoDeDados connection, and passes the work to a DAL built by FabricaDeDados or to
' the NCMSubItemCESTBO objects themselves. Reads turn each DbDataReader row into a BO bound to
' BDados and map database nulls to fixed defaults. Both Salvar overloads and both Excluir
' overloads check permission on a short-lived connection, close it, then reopen it inside a new
' TransactionScope. The Friend constructor, _consultar and _obter work on a BancoDeDados that the
' caller already holds open, because those two methods neither open nor close it.
Imports System.Transactions
Imports System.Data.Common

Public Class NCMSubItemCESTBP

#Region "Construtores"

    ''' <summary>
    ''' Always throws, so every instance must be built either with a module and user or with an
    ''' existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe NCMSubItemCESTBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the given module with an empty second argument, and each case
    ''' passes its own module value through unchanged. A module value outside the listed cases
    ''' leaves _BDados as Nothing, while _usuarioVO is still stored.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Fiscal
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fiscal, "")
            Case Comum.Enumerador.ModuloSistema.Retaguarda
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Retaguarda, "")
            Case Comum.Enumerador.ModuloSistema.Frente
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Frente, "")
            Case Comum.Enumerador.ModuloSistema.Suporte
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Suporte, "")
            Case Comum.Enumerador.ModuloSistema.Comercial
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Comercial, "")
            Case Comum.Enumerador.ModuloSistema.Email
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Email, "")
            Case Comum.Enumerador.ModuloSistema.Servidor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Servidor, "")
            Case Comum.Enumerador.ModuloSistema.WebService
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.WebService, "")
            Case Comum.Enumerador.ModuloSistema.Ecommerce
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Ecommerce, "")
            Case Comum.Enumerador.ModuloSistema.PDV
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PDV, "")
            Case Comum.Enumerador.ModuloSistema.App
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.App, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Shares a BancoDeDados owned by the caller instead of creating one. This pairs with
    ''' _consultar and _obter, which leave the connection state to the caller.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Atributos"

    ''' <summary>
    ''' Connection wrapper that every method opens and closes through AbrirConexao/FecharConexao. It
    ''' is also handed to each BO through its constructor or DefinirBDados, so the BOs work on this
    ''' same instance.
    ''' </summary>
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' User passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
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

#Region "Callbacks"

    ''' <summary>
    ''' Handlers receive a single text argument.
    ''' </summary>
    Public Delegate Sub AndamentoNCMSubItemCESTEventHandler(ByVal DsAndamento As String)
    Public Event AndamentoNCMSubItemCEST As AndamentoNCMSubItemCESTEventHandler

#End Region

#Region "Metodos Publicos"

    ''' <summary>
    ''' Passes all six filters unchanged to the DAL's _consultar, with "" and -1 as the defaults
    ''' when an argument is omitted. How those defaults narrow the query is decided in the DAL. This
    ''' method opens the connection itself and always closes it in Finally, even when the
    ''' BancoDeDados came from the Friend constructor.
    ''' </summary>
    Public Function Consultar(Optional CdCEST As String = "",
                              Optional CdNCMCapitulo As Integer = -1,
                              Optional CdNCMItem As Integer = -1,
                              Optional CdNCMPosicao As Integer = -1,
                              Optional CdNCMSubItem As Integer = -1,
                              Optional CdNCMSubPosicao As Integer = -1) As List(Of NCMSubItemCESTBO)

        Dim m_dao As INCMSubItemCESTDAL = FabricaDeDados.FabricarNCMSubItemCESTDAL
        Dim m_dr As DbDataReader = Nothing
        Dim m_list As New List(Of NCMSubItemCESTBO)
        Try
            BDados.AbrirConexao()
            ' Runs after AbrirConexao because _acessoPermitido looks up the user through BDados.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            m_dr = m_dao._consultar(BDados, CdCEST, CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubItem, CdNCMSubPosicao)
            ' Each row becomes a new BO bound to BDados. When no rows come back, the result is an
            ' empty list, not Nothing.
            While m_dr.Read
                Dim m_item As New NCMSubItemCESTBO(BDados)
                With m_item
                    ' Null mapping: Cd_CEST becomes String.Empty, the five NCM code columns become
                    ' Nothing (the default of the property's type), Ic_Sincronizado becomes False
                    ' and No_CheckSum becomes 0. Non-null values are assigned from Object by
                    ' implicit conversion, so a value that cannot convert to the property's type
                    ' throws here.
                    If m_dr("Cd_CEST") IsNot DBNull.Value Then .CdCEST = m_dr("Cd_CEST") Else .CdCEST = String.Empty
                    If m_dr("Cd_NCMCapitulo") IsNot DBNull.Value Then .CdNCMCapitulo = m_dr("Cd_NCMCapitulo") Else .CdNCMCapitulo = Nothing
                    If m_dr("Cd_NCMItem") IsNot DBNull.Value Then .CdNCMItem = m_dr("Cd_NCMItem") Else .CdNCMItem = Nothing
                    If m_dr("Cd_NCMPosicao") IsNot DBNull.Value Then .CdNCMPosicao = m_dr("Cd_NCMPosicao") Else .CdNCMPosicao = Nothing
                    If m_dr("Cd_NCMSubItem") IsNot DBNull.Value Then .CdNCMSubItem = m_dr("Cd_NCMSubItem") Else .CdNCMSubItem = Nothing
                    If m_dr("Cd_NCMSubPosicao") IsNot DBNull.Value Then .CdNCMSubPosicao = m_dr("Cd_NCMSubPosicao") Else .CdNCMSubPosicao = Nothing
                    If m_dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = m_dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If m_dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = m_dr("No_CheckSum") Else .NoCheckSum = 0
                End With
                m_list.Add(m_item)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on any exception, so a failing permission check or DAL call
            ' still closes the connection. The reader is closed only if the DAL returned one.
            BDados.FecharConexao()
            If m_dr IsNot Nothing Then m_dr.Close()
        End Try
        Return m_list
    End Function

    ''' <summary>
    ''' Although the keys are declared ByRef, none is reassigned here. The method returns Nothing
    ''' when no row matches, and reads only the first row even if the DAL returns more than one.
    ''' </summary>
    Public Function Obter(ByRef CdCEST As String,
                          ByRef CdNCMCapitulo As Integer,
                          ByRef CdNCMItem As Integer,
                          ByRef CdNCMPosicao As Integer,
                          ByRef CdNCMSubItem As Integer,
                          ByRef CdNCMSubPosicao As Integer) As NCMSubItemCESTBO

        ' Rejects the call only when every key is at its unset marker. For example, ("", -1, -1,
        ' -1, -1, -1) throws, but CdNCMCapitulo = 5 with the rest unset passes. A CdCEST of
        ' Nothing equals String.Empty under VB string comparison, so it counts as unset, while 0
        ' in an integer key counts as a value.
        If CdCEST = String.Empty And CdNCMCapitulo = -1 And CdNCMItem = -1 And CdNCMPosicao = -1 And CdNCMSubItem = -1 And CdNCMSubPosicao = -1 Then Throw New Exception("Erro na consulta da NCMSubItemCEST, não foi informado o código para pesquisa")

        Dim m_dao As INCMSubItemCESTDAL = FabricaDeDados.FabricarNCMSubItemCESTDAL
        Dim m_dr As DbDataReader = Nothing
        Dim m_NCMSubItemCEST As NCMSubItemCESTBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            m_dr = m_dao._obter(BDados, CdCEST, CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubItem, CdNCMSubPosicao)
            ' A single Read takes only the first row, and any further rows are ignored.
            If m_dr.Read Then
                Dim m_item As New NCMSubItemCESTBO(BDados)
                With m_item
                    If m_dr("Cd_CEST") IsNot DBNull.Value Then .CdCEST = m_dr("Cd_CEST") Else .CdCEST = String.Empty
                    If m_dr("Cd_NCMCapitulo") IsNot DBNull.Value Then .CdNCMCapitulo = m_dr("Cd_NCMCapitulo") Else .CdNCMCapitulo = Nothing
                    If m_dr("Cd_NCMItem") IsNot DBNull.Value Then .CdNCMItem = m_dr("Cd_NCMItem") Else .CdNCMItem = Nothing
                    If m_dr("Cd_NCMPosicao") IsNot DBNull.Value Then .CdNCMPosicao = m_dr("Cd_NCMPosicao") Else .CdNCMPosicao = Nothing
                    If m_dr("Cd_NCMSubItem") IsNot DBNull.Value Then .CdNCMSubItem = m_dr("Cd_NCMSubItem") Else .CdNCMSubItem = Nothing
                    If m_dr("Cd_NCMSubPosicao") IsNot DBNull.Value Then .CdNCMSubPosicao = m_dr("Cd_NCMSubPosicao") Else .CdNCMSubPosicao = Nothing
                    If m_dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = m_dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If m_dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = m_dr("No_CheckSum") Else .NoCheckSum = 0
                End With
                m_NCMSubItemCEST = m_item
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If m_dr IsNot Nothing Then m_dr.Close()
        End Try
        Return m_NCMSubItemCEST
    End Function

    ''' <summary>
    ''' Same filters and row mapping as Consultar, but it never opens or closes BDados. The caller
    ''' must already have the connection open, and it stays open afterwards, so this can run inside
    ''' work the caller is holding in a transaction.
    ''' </summary>
    Friend Function _consultar(Optional CdCEST As String = "",
                               Optional CdNCMCapitulo As Integer = -1,
                               Optional CdNCMItem As Integer = -1,
                               Optional CdNCMPosicao As Integer = -1,
                               Optional CdNCMSubItem As Integer = -1,
                               Optional CdNCMSubPosicao As Integer = -1) As List(Of NCMSubItemCESTBO)

        Dim m_dao As INCMSubItemCESTDAL = FabricaDeDados.FabricarNCMSubItemCESTDAL
        Dim m_dr As DbDataReader = Nothing
        Dim m_list As New List(Of NCMSubItemCESTBO)
        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            m_dr = m_dao._consultar(BDados, CdCEST, CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubItem, CdNCMSubPosicao)
            While m_dr.Read
                Dim m_item As New NCMSubItemCESTBO(BDados)
                With m_item
                    If m_dr("Cd_CEST") IsNot DBNull.Value Then .CdCEST = m_dr("Cd_CEST") Else .CdCEST = String.Empty
                    If m_dr("Cd_NCMCapitulo") IsNot DBNull.Value Then .CdNCMCapitulo = m_dr("Cd_NCMCapitulo") Else .CdNCMCapitulo = Nothing
                    If m_dr("Cd_NCMItem") IsNot DBNull.Value Then .CdNCMItem = m_dr("Cd_NCMItem") Else .CdNCMItem = Nothing
                    If m_dr("Cd_NCMPosicao") IsNot DBNull.Value Then .CdNCMPosicao = m_dr("Cd_NCMPosicao") Else .CdNCMPosicao = Nothing
                    If m_dr("Cd_NCMSubItem") IsNot DBNull.Value Then .CdNCMSubItem = m_dr("Cd_NCMSubItem") Else .CdNCMSubItem = Nothing
                    If m_dr("Cd_NCMSubPosicao") IsNot DBNull.Value Then .CdNCMSubPosicao = m_dr("Cd_NCMSubPosicao") Else .CdNCMSubPosicao = Nothing
                    If m_dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = m_dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If m_dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = m_dr("No_CheckSum") Else .NoCheckSum = 0
                End With
                m_list.Add(m_item)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection belongs to the caller.
            If m_dr IsNot Nothing Then m_dr.Close()
        End Try
        Return m_list
    End Function

    ''' <summary>
    ''' Same key guard and single-row mapping as Obter, without touching the connection state, so
    ''' BDados must already be open.
    ''' </summary>
    Friend Function _obter(ByRef CdCEST As String,
                           ByRef CdNCMCapitulo As Integer,
                           ByRef CdNCMItem As Integer,
                           ByRef CdNCMPosicao As Integer,
                           ByRef CdNCMSubItem As Integer,
                           ByRef CdNCMSubPosicao As Integer) As NCMSubItemCESTBO

        ' Same all-unset rule as Obter: every key at "" or -1 throws before the DAL is reached.
        If CdCEST = String.Empty And CdNCMCapitulo = -1 And CdNCMItem = -1 And CdNCMPosicao = -1 And CdNCMSubItem = -1 And CdNCMSubPosicao = -1 Then Throw New Exception("Erro na consulta da NCMSubItemCEST, não foi informado o código para pesquisa")

        Dim m_dao As INCMSubItemCESTDAL = FabricaDeDados.FabricarNCMSubItemCESTDAL
        Dim m_dr As DbDataReader = Nothing
        Dim m_NCMSubItemCEST As NCMSubItemCESTBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            m_dr = m_dao._obter(BDados, CdCEST, CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubItem, CdNCMSubPosicao)
            If m_dr.Read Then
                Dim m_item As New NCMSubItemCESTBO(BDados)
                With m_item
                    If m_dr("Cd_CEST") IsNot DBNull.Value Then .CdCEST = m_dr("Cd_CEST") Else .CdCEST = String.Empty
                    If m_dr("Cd_NCMCapitulo") IsNot DBNull.Value Then .CdNCMCapitulo = m_dr("Cd_NCMCapitulo") Else .CdNCMCapitulo = Nothing
                    If m_dr("Cd_NCMItem") IsNot DBNull.Value Then .CdNCMItem = m_dr("Cd_NCMItem") Else .CdNCMItem = Nothing
                    If m_dr("Cd_NCMPosicao") IsNot DBNull.Value Then .CdNCMPosicao = m_dr("Cd_NCMPosicao") Else .CdNCMPosicao = Nothing
                    If m_dr("Cd_NCMSubItem") IsNot DBNull.Value Then .CdNCMSubItem = m_dr("Cd_NCMSubItem") Else .CdNCMSubItem = Nothing
                    If m_dr("Cd_NCMSubPosicao") IsNot DBNull.Value Then .CdNCMSubPosicao = m_dr("Cd_NCMSubPosicao") Else .CdNCMSubPosicao = Nothing
                    If m_dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = m_dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If m_dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = m_dr("No_CheckSum") Else .NoCheckSum = 0
                End With
                m_NCMSubItemCEST = m_item
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If m_dr IsNot Nothing Then m_dr.Close()
        End Try
        Return m_NCMSubItemCEST
    End Function

    ''' <summary>
    ''' Checks permission on a short-lived connection and closes it before the scope starts. It then
    ''' reopens the connection inside the RequiresNew scope, because ADO.NET connections enlist in
    ''' the ambient transaction when they are opened. The saves therefore belong to a fresh
    ''' transaction that is independent of any outer one.
    ''' </summary>
    Public Sub Salvar(ByRef NCMSubItemCESTBO As List(Of NCMSubItemCESTBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()
            Using Tran As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each m_NCMSubItemCEST As NCMSubItemCESTBO In NCMSubItemCESTBO
                    ' Items not flagged as changed are skipped entirely, so an unchanged list does
                    ' no writes but still completes the scope.
                    If m_NCMSubItemCEST.FoiAtualizado = True Then
                        ' Binding before _salvar makes each item write through this connection,
                        ' even if another BancoDeDados loaded it.
                        m_NCMSubItemCEST.DefinirBDados(BDados)
                        m_NCMSubItemCEST._salvar()
                    End If
                Next
                ' Reached only if every _salvar succeeded. Any exception leaves the scope
                ' uncompleted, so disposing it rolls back all saves made in the loop. Finally then
                ' closes the connection.
                Tran.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list overload, this does not check FoiAtualizado, so the BO is saved
    ''' unconditionally inside its own RequiresNew transaction.
    ''' </summary>
    Public Sub Salvar(ByRef NCMSubItemCESTBO As NCMSubItemCESTBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()
            Using Tran As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                With NCMSubItemCESTBO
                    .DefinirBDados(BDados)
                    ._salvar()
                End With
                Tran.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the connection only for the permission check. Finally closes it after the new BO is
    ''' built, so the returned object holds BDados with its connection closed until a later call
    ''' reopens it.
    ''' </summary>
    Public Function Novo() As NCMSubItemCESTBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Return New NCMSubItemCESTBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever the BO's _incluir returns. Unlike Salvar and Excluir, it creates no
    ''' TransactionScope of its own, so it runs within whatever ambient transaction exists when the
    ''' connection opens.
    ''' </summary>
    Public Function Incluir(ByRef NCMSubItemCEST As NCMSubItemCESTBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            With NCMSubItemCEST
                .DefinirBDados(BDados)
                Return ._incluir()
            End With
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Like Incluir, this binds the BO to BDados and calls _alterar without a TransactionScope of
    ''' its own.
    ''' </summary>
    Public Sub Alterar(ByRef NCMSubItemCEST As NCMSubItemCESTBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            With NCMSubItemCEST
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
    ''' Deletes every item in the list, with no FoiAtualizado filter. All deletes share one
    ''' RequiresNew scope, so the first failure rolls back the deletes that came before it.
    ''' </summary>
    Public Sub Excluir(ByRef NCMSubItemCESTBO As List(Of NCMSubItemCESTBO), Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using Tran As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Each item is rebound to this BancoDeDados before deleting, so it runs on the
                ' connection opened inside the scope.
                For Each item In NCMSubItemCESTBO
                    item.DefinirBDados(BDados)
                    item._excluir()
                Next
                Tran.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item version of the list overload: permission check, then one _excluir inside its own
    ''' RequiresNew transaction.
    ''' </summary>
    Public Sub Excluir(ByRef NCMSubItemCESTBO As NCMSubItemCESTBO, Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using Tran As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                With NCMSubItemCESTBO
                    .DefinirBDados(BDados)
                    ._excluir()
                End With
                Tran.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Funções Privadas"
    ''' <summary>
    ''' Calls Contexto._obterUsuario before the Select on every check, so BDados must be usable when
    ''' it is called, and anything that call throws reaches the public method unchanged. Each of the
    ''' five listed names yields True, and any other name throws instead of returning False. As a
    ''' result, the callers' "no permission" branches never run for the names they pass.
    ''' </summary>
    Private Function _acessoPermitido(dsMetodo As String) As Boolean
        Dim m_liberado As Boolean = False
        Dim m_usuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)      'Novo usuário usado para poder fazer a validação do usuário principal
        Select Case dsMetodo
            Case "Consultar"
                'Liberação automática, até que seja criado o perfil de acesso ao Modulo
                m_liberado = True
            Case "Incluir"
                'Liberação automática, até que seja criado o perfil de acesso ao Modulo
                m_liberado = True
            Case "Alterar"
                'Liberação automática, até que seja criado o perfil de acesso ao Modulo
                m_liberado = True
            Case "Excluir"
                'Liberação automática, até que seja criado o perfil de acesso ao Modulo
                m_liberado = True
            Case "Imprimir"
                'Liberação automática, até que seja criado o perfil de acesso ao Modulo
                m_liberado = True
            ' A misspelled method name reaches here and raises this exception, whose message
            ' includes the name it was given.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return m_liberado
    End Function

#End Region

End Class
