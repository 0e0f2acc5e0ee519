' Reads and writes parameter records keyed by a client id and a TefHouse id, each carrying a store
' description and a checksum, for the user given at construction. Every public method opens the
' shared BancoDeDados and runs the permission check. It then calls either the data-access object
' built by FabricaDeDados or the record's own _salvar/_incluir/_alterar/_excluir, and closes the
' connection in Finally. The Friend _consultar and _obter do the same reads without opening or
' closing the connection, so the caller must hold it open. Multi-record writes run inside a new
' TransactionScope. ObterParametroTEF copies records from the Controlador.ParametroTEFBP into this
' database.
Imports System.Transactions
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador
Imports BriviLio.Valor.IBDAL
Public Class ParametroTEFBP

    ''' <summary>
    ''' Single connection object shared by every method and handed to every ParametroTEFBO built
    ''' here, so records save through the same connection and transaction as the component that
    ''' loaded them.
    ''' </summary>
    Private _BDados As BancoDeDados

    Private _usuarioVO As UsuarioVO

#Region "Construtores"

    ''' <summary>
    ''' Always throws, so an instance can only exist with a module and a user supplied.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ParametroTEFBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module builds a BancoDeDados for that same module with an empty second argument.
    ''' A module value not listed leaves _BDados as Nothing, and the first AbrirConexao call would
    ''' then fail.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Web
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Web, "")
            Case Enumerador.ModuloSistema.Windows
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Windows, "")
            Case Enumerador.ModuloSistema.App
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.App, "")
            Case Enumerador.ModuloSistema.Desenv
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Desenv, "")
            Case Enumerador.ModuloSistema.UnitTest
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.UnitTest, "")
            Case Enumerador.ModuloSistema.Executor
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Executor, "")
            Case Enumerador.ModuloSistema.AppValorHunter
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.AppValorHunter, "")
            Case Enumerador.ModuloSistema.ServicoValorEstoque
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ServicoValorEstoque, "")
            Case Enumerador.ModuloSistema.AppIntegracao
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.AppIntegracao, "")
            Case Enumerador.ModuloSistema.Entidades
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Entidades, "")
        End Select

        ' Kept for the permission check, which looks the user up through Contexto with this value.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados owned by another component, so that component controls when the
    ''' connection opens and closes; this pairs with _consultar and _obter, which expect an already
    ''' open connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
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
    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

#Region "Evento"

    Public Delegate Sub AndamentoParametroTEFEventHandler(ByVal DsAndamento As String)
    Public Event AndamentoParametroTEF As AndamentoParametroTEFEventHandler

#End Region

#Region "Métodos Públicos"
    ''' <summary>
    ''' An Integer optional set to Nothing is 0, so calling with no arguments passes (0, 0, "") to
    ''' the data layer, which decides how those act as filters. Every returned row becomes one
    ''' ParametroTEFBO; a NULL column becomes an empty string or 0. For example, a row with DsLoja
    ''' NULL and IdCliente 7 yields DsLoja "" and IdCliente 7. An empty result gives an empty list,
    ''' never Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal IdCliente As Integer = Nothing, Optional ByVal IdTefHouse As Integer = Nothing, Optional ByVal DsLoja As String = "") As List(Of ParametroTEFBO)
        Dim ParametroTEFDAL As IParametroTEFDAL = FabricaDeDados.FabricarParametroTEFDAL
        Dim drParametroTEF As Data.Common.DbDataReader = Nothing
        Dim ListaParametroTEF As New List(Of ParametroTEFBO)
        Try
            BDados.AbrirConexao()

            ' The check runs after AbrirConexao because it looks the user up using BDados.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            drParametroTEF = ParametroTEFDAL._consultar(BDados, IdCliente, IdTefHouse, DsLoja)

            While drParametroTEF.Read
                Dim PBO As New ParametroTEFBO(BDados)
                With PBO
                    If Not drParametroTEF("DsLoja") Is DBNull.Value Then .DsLoja = drParametroTEF("DsLoja") Else .DsLoja = String.Empty
                    If Not drParametroTEF("IdCliente") Is DBNull.Value Then .IdCliente = drParametroTEF("IdCliente") Else .IdCliente = 0
                    If Not drParametroTEF("IdTefHouse") Is DBNull.Value Then .IdTefHouse = drParametroTEF("IdTefHouse") Else .IdTefHouse = 0
                    ' The database column is No_CheckSum, with an underscore, while the property
                    ' is NoCheckSum.
                    If Not drParametroTEF("No_CheckSum") Is DBNull.Value Then .NoCheckSum = drParametroTEF("No_CheckSum") Else .NoCheckSum = 0
                End With
                ListaParametroTEF.Add(PBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()

            ' The reader is still Nothing when the permission check or the DAL call threw, so
            ' Close is only attempted when a reader was actually returned.
            If Not drParametroTEF Is Nothing Then drParametroTEF.Close()
        End Try

        Return ListaParametroTEF
    End Function
    ''' <summary>
    ''' At least one key must be non-zero: (0, 0) throws before any connection is opened, while (5,
    ''' 0) is accepted and passed as is. Only the first row read is used. When no row matches, the
    ''' result is Nothing, so callers must test for it.
    ''' </summary>
    Public Function Obter(ByRef IdCliente As Integer, ByRef IdTefHouse As Integer) As ParametroTEFBO

        If IdCliente = 0 And IdTefHouse = 0 Then Throw New Exception("Erro na consulta da ParametroTEF, não foi informado o código para pesquisa")

        Dim ParametroTEFDAL As IParametroTEFDAL = FabricaDeDados.FabricarParametroTEFDAL
        ' Not initialised explicitly, but a reference local starts as Nothing. The Finally test
        ' therefore skips Close when the permission check throws before the DAL call.
        Dim drParametroTEF As Data.Common.DbDataReader
        Dim PBO As ParametroTEFBO = Nothing
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            drParametroTEF = ParametroTEFDAL._obter(BDados, IdCliente, IdTefHouse)

            If drParametroTEF.Read Then
                PBO = New ParametroTEFBO(BDados)
                With PBO
                    If Not drParametroTEF("DsLoja") Is DBNull.Value Then .DsLoja = drParametroTEF("DsLoja") Else .DsLoja = String.Empty
                    If Not drParametroTEF("IdCliente") Is DBNull.Value Then .IdCliente = drParametroTEF("IdCliente") Else .IdCliente = 0
                    If Not drParametroTEF("IdTefHouse") Is DBNull.Value Then .IdTefHouse = drParametroTEF("IdTefHouse") Else .IdTefHouse = 0
                    If Not drParametroTEF("No_CheckSum") Is DBNull.Value Then .NoCheckSum = drParametroTEF("No_CheckSum") Else .NoCheckSum = 0
                End With

            End If

        Catch ex As Exception

            Throw ex
        Finally
            BDados.FecharConexao()

            If Not drParametroTEF Is Nothing Then drParametroTEF.Close()

        End Try

        Return PBO

    End Function


    ''' <summary>
    ''' Same mapping as Consultar, but it never opens or closes BDados. The caller must already have
    ''' the connection open, for example when it shares its BancoDeDados through the Friend
    ''' constructor or is inside its own transaction. Only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal IdCliente As Integer = Nothing, Optional ByVal IdTefHouse As Integer = Nothing, Optional ByVal DsLoja As String = "") As List(Of ParametroTEFBO)
        Dim ParametroTEFDAL As IParametroTEFDAL = FabricaDeDados.FabricarParametroTEFDAL
        Dim drParametroTEF As Data.Common.DbDataReader = Nothing
        Dim ListaParametroTEF As New List(Of ParametroTEFBO)
        Try

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            drParametroTEF = ParametroTEFDAL._consultar(BDados, IdCliente, IdTefHouse, DsLoja)

            While drParametroTEF.Read
                Dim PBO As New ParametroTEFBO(BDados)
                With PBO
                    If Not drParametroTEF("DsLoja") Is DBNull.Value Then .DsLoja = drParametroTEF("DsLoja") Else .DsLoja = String.Empty
                    If Not drParametroTEF("IdCliente") Is DBNull.Value Then .IdCliente = drParametroTEF("IdCliente") Else .IdCliente = 0
                    If Not drParametroTEF("IdTefHouse") Is DBNull.Value Then .IdTefHouse = drParametroTEF("IdTefHouse") Else .IdTefHouse = 0
                    If Not drParametroTEF("No_CheckSum") Is DBNull.Value Then .NoCheckSum = drParametroTEF("No_CheckSum") Else .NoCheckSum = 0
                End With
                ListaParametroTEF.Add(PBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            If Not drParametroTEF Is Nothing Then drParametroTEF.Close()
        End Try

        Return ListaParametroTEF
    End Function
    ''' <summary>
    ''' Same guard and mapping as Obter, without touching the connection state; the caller owns the
    ''' open connection.
    ''' </summary>
    Friend Function _obter(ByRef IdCliente As Integer, ByRef IdTefHouse As Integer) As ParametroTEFBO

        If IdCliente = 0 And IdTefHouse = 0 Then Throw New Exception("Erro na consulta da ParametroTEF, não foi informado o código para pesquisa")

        Dim ParametroTEFDAL As IParametroTEFDAL = FabricaDeDados.FabricarParametroTEFDAL
        Dim drParametroTEF As Data.Common.DbDataReader
        Dim PBO As ParametroTEFBO = Nothing
        Try

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            drParametroTEF = ParametroTEFDAL._obter(BDados, IdCliente, IdTefHouse)

            If drParametroTEF.Read Then
                PBO = New ParametroTEFBO(BDados)
                With PBO
                    If Not drParametroTEF("DsLoja") Is DBNull.Value Then .DsLoja = drParametroTEF("DsLoja") Else .DsLoja = String.Empty
                    If Not drParametroTEF("IdCliente") Is DBNull.Value Then .IdCliente = drParametroTEF("IdCliente") Else .IdCliente = 0
                    If Not drParametroTEF("IdTefHouse") Is DBNull.Value Then .IdTefHouse = drParametroTEF("IdTefHouse") Else .IdTefHouse = 0
                    If Not drParametroTEF("No_CheckSum") Is DBNull.Value Then .NoCheckSum = drParametroTEF("No_CheckSum") Else .NoCheckSum = 0
                End With

            End If

        Catch ex As Exception

            Throw ex
        Finally
            If Not drParametroTEF Is Nothing Then drParametroTEF.Close()

        End Try

        Return PBO

    End Function

    ''' <summary>
    ''' The permission check uses a short-lived connection that is closed before the scope starts.
    ''' AbrirConexao is then called again inside the RequiresNew scope so the connection joins that
    ''' new transaction rather than any ambient one. Only records with FoiAtualizado set are saved,
    ''' each switched to this BDados first. If any _salvar throws, Complete is skipped and the whole
    ''' batch is rolled back. An empty list commits nothing.
    ''' </summary>
    Public Sub Salvar(ByRef ParametroTEFBO As List(Of ParametroTEFBO))

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            '''' Fecha a conexao aberta, pois o TransactScope Abre o seu próprio
            BDados.FecharConexao()

            Using escopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each item As ParametroTEFBO In ParametroTEFBO

                    If item.FoiAtualizado Then
                        item.DefinirBDados(BDados)
                        item._salvar()
                    End If
                Next

                ' Marks the transaction to commit when the Using block disposes the scope; reached
                ' only after every item saved without error.
                escopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Also runs after a failure inside the scope, so the connection is closed whether the
            ' batch committed or rolled back.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the list overload, this saves the record without checking FoiAtualizado, inside its
    ''' own RequiresNew transaction.
    ''' </summary>
    Public Sub Salvar(ByRef ParametroTEFBO As ParametroTEFBO)

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            '''' Fecha a conexao aberta, pois o TransactScope Abre o seu próprio
            BDados.FecharConexao()

            Using escopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                With ParametroTEFBO
                    .DefinirBDados(BDados)
                    ._salvar()
                End With

                escopo.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Needs the "Alterar" permission, not "Incluir". The returned record is bound to this BDados
    ''' so a later Salvar or Incluir uses the same connection; the Finally closes the connection
    ''' after the return value is built.
    ''' </summary>
    Public Function Novo() As ParametroTEFBO

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            Return New ParametroTEFBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Returns whatever the record's _incluir returns. The insert runs on the open connection
    ''' without a TransactionScope, so it is not grouped with other writes.
    ''' </summary>
    Public Function Incluir(ByRef ParametroTEF As ParametroTEFBO) As Integer
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            With ParametroTEF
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
    ''' Updates through the record's _alterar on the plain open connection, with no TransactionScope
    ''' around it.
    ''' </summary>
    Public Sub Alterar(ByRef ParametroTEF As ParametroTEFBO)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            With ParametroTEF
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
    ''' Deletes every record in the list, regardless of FoiAtualizado, inside one RequiresNew
    ''' transaction. The connection is reopened inside the scope so each _excluir joins it. A
    ''' failure on any item skips Complete and rolls back the deletes already made.
    ''' </summary>
    Public Sub Excluir(ByRef ParametroTEFBO As List(Of ParametroTEFBO), Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            '''' Fecha a conexao aberta, pois o TransactScope Abre o seu próprio
            BDados.FecharConexao()

            Using escopo As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                For Each ParametroTEF As ParametroTEFBO In ParametroTEFBO
                    With ParametroTEF
                        .DefinirBDados(BDados)
                        ._excluir()
                    End With
                Next

                escopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-record delete with the same close, scope and reopen sequence as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef ParametroTEFBO As ParametroTEFBO, Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            '''' Fecha a conexao aberta, pois o TransactScope Abre o seu próprio
            BDados.FecharConexao()

            Using escopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                With ParametroTEFBO
                    .DefinirBDados(BDados)
                    ._excluir()
                End With

                escopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    Public Event AndamentoDaImportacao(ByVal QtRegistroFeito As Integer, ByVal QtRegistroTotal As Integer)

#End Region

#Region "Métodos Privados"
    ''' <summary>
    ''' Lazily built system user, cached for the lifetime of this instance.
    ''' </summary>
    Private _usuarioControladorVO As UsuarioVO

    ''' <summary>
    ''' Built from the Constante system user name and password, not from the caller's usuarioVO, so
    ''' controller calls run under that system identity.
    ''' </summary>
    Function UsuarioControladorVO() As UsuarioVO
        If _usuarioControladorVO Is Nothing Then
            _usuarioControladorVO = New UsuarioVO()
            _usuarioControladorVO.NmUsuario = Constante.USUARIOSISTEMA
            _usuarioControladorVO.DsSenha = Constante.SENHAUSUARIOSISTEMA
        End If

        Return _usuarioControladorVO
    End Function


    ''' <summary>
    ''' Lazily created controller-side business object, reused across calls on this instance.
    ''' </summary>
    Private _ParametroTEFBPNoControlador As Controlador.ParametroTEFBP

    ''' <summary>
    ''' Created with the system user from UsuarioControladorVO, so its permission context is
    ''' independent of the user of this instance.
    ''' </summary>
    Function ParametroTEFBPNoControlador() As Controlador.ParametroTEFBP
        If _ParametroTEFBPNoControlador Is Nothing Then
            _ParametroTEFBPNoControlador = New Controlador.ParametroTEFBP(UsuarioControladorVO)
        End If

        Return _ParametroTEFBPNoControlador
    End Function

    ''' <summary>
    ''' Looks the user up through Contexto using BDados; every caller opens the connection before
    ''' calling this. The five names Consultar, Incluir, Alterar, Excluir and Imprimir all return
    ''' True. Any other name throws ErroGenericoException instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim acessoPermitido As Boolean = False

        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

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
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select

        Return acessoPermitido
    End Function

    ''' <summary>
    ''' Copies every record returned by the controller into this database, one _salvar per record.
    ''' There is no permission check and no TransactionScope, so a failure partway leaves the
    ''' earlier records saved.
    ''' </summary>
    Public Sub ObterParametroTEF()

        Dim ListaParametroTEF As New List(Of Controlador.ParametroTEFBO)

        Try

            BDados.AbrirConexao()

            ' (0, 0, "") are the same values Consultar uses as its defaults.
            ListaParametroTEF = ParametroTEFBPNoControlador().Consultar(0, 0, "")

            For Each ctrlParametroTEF As Controlador.ParametroTEFBO In ListaParametroTEF
                Dim PaBO As New ParametroTEFBO(BDados)
                With PaBO

                    ' Only IdTefHouse, IdCliente and DsLoja are copied; NoCheckSum keeps whatever
                    ' the new ParametroTEFBO starts with.
                    .IdTefHouse = ctrlParametroTEF.IdTefHouse
                    .IdCliente = ctrlParametroTEF.IdCliente
                    .DsLoja = ctrlParametroTEF.DsLoja
                    'Salva o registro 
                    ._salvar()

                End With
            Next
        Catch ex As Exception

            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
#End Region


End Class
