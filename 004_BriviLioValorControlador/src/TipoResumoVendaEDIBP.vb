' Exposes query and persistence operations for TipoResumoVendaEDIBO records on behalf of one user,
' between callers and the data-access object built by FabricaDeDados. Each public method opens the
' shared BancoDeDados connection and checks an operation name through _acessoPermitido. Reads then
' go to the DAL, and writes go to the business object's own _salvar, _incluir, _alterar or
' _excluir; the connection is closed in Finally. Reads map every reader row into a new business
' object, turning DBNull into an empty string or zero. The Friend _consultar and _obter variants
' never open or close the connection and leave that to their caller.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Transactions
Imports BriviLio.Valor.Comum

Public Class TipoResumoVendaEDIBP
    ''' <summary>
    ''' Obtained from FabricaDeDados.BancoDeDadosBriviLio when the instance is created; every method
    ''' of this class opens, uses and closes this same object, and it is also handed to each
    ''' business object it builds or saves.
    ''' </summary>
    Private _BDados As BancoDeDados = FabricaDeDados.BancoDeDadosBriviLio()
    ''' <summary>
    ''' Objeto Banco de Dados utilizado pelo programa
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Set only by the constructor and passed to Contexto._obterUsuario on every permission check,
    ''' so each call made through this instance acts as that user.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
    ''' <summary>
    ''' Indica o Usuário que está executando a ação
    ''' </summary>
    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Construtor da classe
    ''' </summary>
    ''' <param name="UsuarioVO">Informar o usuário autenticado para ter permissão de acesso da classe</param>
    ''' <remarks>Utilizar o Comum.Contexto para obter o usuário autenticado</remarks>
    Public Sub New(ByVal UsuarioVO As UsuarioVO)
        ' Stores the user as given; nothing is looked up here, so an invalid user only surfaces at
        ' the first call that checks permission.
        _usuarioVO = UsuarioVO
    End Sub

    Public Event AndamentoTipoResumoVendaEDI(ByVal DsAndamento As String)

    ''' <summary>
    ''' Consultar dados do TipoResumoVendaEDI
    ''' </summary>
    Public Function Consultar(Optional ByVal DsTipoNaAdministradoraEDI As String = "", Optional ByVal IdAdministradoraCartao As Integer = 0) As List(Of TipoResumoVendaEDIBO)
        ' Returns every row the DAL yields for the two filters, with one new business object per
        ' row; an empty list means no rows matched.
        Dim DALTipoResumoVendaEDI As ITipoResumoVendaEDIDAL = FabricaDeDados.FabricarTipoResumoVendaEDIDAL
        Dim DR As DbDataReader = Nothing
        Dim lst As New List(Of TipoResumoVendaEDIBO)
        Try

            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user and group through BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The empty string and zero defaults are passed through unchanged; how they restrict
            ' the query is decided inside the DAL.
            DR = DALTipoResumoVendaEDI._consultar(BDados, DsTipoNaAdministradoraEDI, IdAdministradoraCartao)
            Do While DR.Read()
                ' Each object keeps a reference to BDados, the same connection object this class
                ' keeps opening and closing.
                Dim TipoResumoVendaEDIBO As New TipoResumoVendaEDIBO(BDados)
                With TipoResumoVendaEDIBO

                    ' Each column is tested for DBNull before assignment, because a DBNull value
                    ' cannot be converted to the property types. For example, a row with NULL
                    ' No_CheckSum and NULL IdAdministradoraCartao yields NoCheckSum = "" and
                    ' IdAdministradoraCartao = 0.
                    If DR.Item("DsTipoNaAdministradoraEDI") IsNot DBNull.Value Then
                        .DsTipoNaAdministradoraEDI = DR.Item("DsTipoNaAdministradoraEDI")
                    Else
                        .DsTipoNaAdministradoraEDI =
                        String.Empty
                    End If

                    If DR.Item("DsTipoResumoVendaEDI") IsNot DBNull.Value Then
                        .DsTipoResumoVendaEDI = DR.Item("DsTipoResumoVendaEDI")
                    Else
                        .DsTipoResumoVendaEDI =
                        String.Empty
                    End If

                    If DR.Item("IdAdministradoraCartao") IsNot DBNull.Value Then
                        .IdAdministradoraCartao = DR.Item("IdAdministradoraCartao")
                    Else
                        .IdAdministradoraCartao =
                        0
                    End If

                    If DR.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DR.Item("No_CheckSum")
                    Else
                        .NoCheckSum =
                        String.Empty
                    End If
                End With
                lst.Add(TipoResumoVendaEDIBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure alike; the connection is closed first and the reader
            ' afterwards, if one was created.
            BDados.FecharConexao()
            If DR IsNot Nothing Then
                DR.Close()
            End If
        End Try
        Return lst
    End Function


    ''' <summary>
    ''' Obter dados do TipoResumoVendaEDI
    ''' </summary>
    Public Function Obter(ByRef DsTipoNaAdministradoraEDI As String, ByRef IdAdministradoraCartao As Integer) As TipoResumoVendaEDIBO

        ' Valida parametros
        If DsTipoNaAdministradoraEDI = String.Empty And _
        IdAdministradoraCartao = 0 Then
            ' Both conditions are always evaluated and both must hold to throw. For example, ("",
            ' 5) and ("X", 0) pass, while ("", 0) throws before any connection is opened.
            Throw New Exception("Erro na consulta da TipoResumoVendaEDI, não foi informado o código para pesquisa")
        End If

        Dim DALTipoResumoVendaEDI As ITipoResumoVendaEDIDAL = FabricaDeDados.FabricarTipoResumoVendaEDIDAL
        Dim DR As DbDataReader = Nothing
        Dim TipoResumoVendaEDI As TipoResumoVendaEDIBO = Nothing
        Try

            ' Opened after validation, so a rejected call never touches the database.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DR = DALTipoResumoVendaEDI._obter(BDados, DsTipoNaAdministradoraEDI, IdAdministradoraCartao)
            ' Only the first row is read; any further rows from the DAL are ignored.
            If DR.Read Then
                TipoResumoVendaEDI = New TipoResumoVendaEDIBO(BDados)
                With TipoResumoVendaEDI

                    If DR.Item("DsTipoNaAdministradoraEDI") IsNot DBNull.Value Then
                        .DsTipoNaAdministradoraEDI = DR.Item("DsTipoNaAdministradoraEDI")
                    Else
                        .DsTipoNaAdministradoraEDI =
                        String.Empty
                    End If

                    If DR.Item("DsTipoResumoVendaEDI") IsNot DBNull.Value Then
                        .DsTipoResumoVendaEDI = DR.Item("DsTipoResumoVendaEDI")
                    Else
                        .DsTipoResumoVendaEDI =
                        String.Empty
                    End If

                    If DR.Item("IdAdministradoraCartao") IsNot DBNull.Value Then
                        .IdAdministradoraCartao = DR.Item("IdAdministradoraCartao")
                    Else
                        .IdAdministradoraCartao =
                        0
                    End If

                    If DR.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DR.Item("No_CheckSum")
                    Else
                        .NoCheckSum =
                        String.Empty
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If DR IsNot Nothing Then
                DR.Close()
            End If
        End Try

        ' Returns Nothing when the DAL yields no row, so callers must test for Nothing before
        ' using the result.
        Return TipoResumoVendaEDI
    End Function

    ''' <summary>
    ''' Consultar dados do TipoResumoVendaEDI
    ''' </summary>
    Friend Function _consultar(Optional ByVal DsTipoNaAdministradoraEDI As String = "", Optional ByVal IdAdministradoraCartao As Integer = 0) As List(Of TipoResumoVendaEDIBO)
        ' Same mapping and permission check as Consultar, but without AbrirConexao or
        ' FecharConexao. This lets it run on a connection the caller has already opened, for
        ' example inside another operation's transaction, without closing it underneath that
        ' caller.
        Dim DALTipoResumoVendaEDI As ITipoResumoVendaEDIDAL = FabricaDeDados.FabricarTipoResumoVendaEDIDAL
        Dim DR As DbDataReader = Nothing
        Dim lst As New List(Of TipoResumoVendaEDIBO)
        Try


            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DR = DALTipoResumoVendaEDI._consultar(BDados, DsTipoNaAdministradoraEDI, IdAdministradoraCartao)
            Do While DR.Read()
                Dim TipoResumoVendaEDIBO As New TipoResumoVendaEDIBO(BDados)
                With TipoResumoVendaEDIBO

                    If DR.Item("DsTipoNaAdministradoraEDI") IsNot DBNull.Value Then
                        .DsTipoNaAdministradoraEDI = DR.Item("DsTipoNaAdministradoraEDI")
                    Else
                        .DsTipoNaAdministradoraEDI =
                        String.Empty
                    End If

                    If DR.Item("DsTipoResumoVendaEDI") IsNot DBNull.Value Then
                        .DsTipoResumoVendaEDI = DR.Item("DsTipoResumoVendaEDI")
                    Else
                        .DsTipoResumoVendaEDI =
                        String.Empty
                    End If

                    If DR.Item("IdAdministradoraCartao") IsNot DBNull.Value Then
                        .IdAdministradoraCartao = DR.Item("IdAdministradoraCartao")
                    Else
                        .IdAdministradoraCartao =
                        0
                    End If

                    If DR.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DR.Item("No_CheckSum")
                    Else
                        .NoCheckSum =
                        String.Empty
                    End If
                End With
                lst.Add(TipoResumoVendaEDIBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is released here; the connection is left in whatever state the
            ' caller had it.
            If DR IsNot Nothing Then
                DR.Close()
            End If
        End Try
        Return lst
    End Function
    ''' <summary>
    ''' Obter dados do TipoResumoVendaEDI
    ''' </summary>
    Friend Function _obter(ByRef DsTipoNaAdministradoraEDI As String, ByRef IdAdministradoraCartao As Integer) As TipoResumoVendaEDIBO

        ' Valida parametros
        If DsTipoNaAdministradoraEDI = String.Empty And _
        IdAdministradoraCartao = 0 Then
            ' Same rule as Obter: it throws only when the description is empty and the card
            ' administrator id is zero.
            Throw New Exception("Erro na consulta da TipoResumoVendaEDI, não foi informado o código para pesquisa")
        End If

        Dim DALTipoResumoVendaEDI As ITipoResumoVendaEDIDAL = FabricaDeDados.FabricarTipoResumoVendaEDIDAL
        Dim DR As DbDataReader = Nothing
        Dim TipoResumoVendaEDI As TipoResumoVendaEDIBO = Nothing
        Try


            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DR = DALTipoResumoVendaEDI._obter(BDados, DsTipoNaAdministradoraEDI, IdAdministradoraCartao)
            ' As in Obter, a missing row leaves the result as Nothing.
            If DR.Read Then
                TipoResumoVendaEDI = New TipoResumoVendaEDIBO(BDados)
                With TipoResumoVendaEDI

                    If DR.Item("DsTipoNaAdministradoraEDI") IsNot DBNull.Value Then
                        .DsTipoNaAdministradoraEDI = DR.Item("DsTipoNaAdministradoraEDI")
                    Else
                        .DsTipoNaAdministradoraEDI =
                        String.Empty
                    End If

                    If DR.Item("DsTipoResumoVendaEDI") IsNot DBNull.Value Then
                        .DsTipoResumoVendaEDI = DR.Item("DsTipoResumoVendaEDI")
                    Else
                        .DsTipoResumoVendaEDI =
                        String.Empty
                    End If

                    If DR.Item("IdAdministradoraCartao") IsNot DBNull.Value Then
                        .IdAdministradoraCartao = DR.Item("IdAdministradoraCartao")
                    Else
                        .IdAdministradoraCartao =
                        0
                    End If

                    If DR.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DR.Item("No_CheckSum")
                    Else
                        .NoCheckSum =
                        String.Empty
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If DR IsNot Nothing Then
                DR.Close()
            End If
        End Try

        Return TipoResumoVendaEDI
    End Function

    ''' <summary>
    ''' Salva lista de TipoResumoVendaEDIBO no banco de dados
    ''' </summary>
    Public Sub Salvar(ByRef TipoResumoVendaEDIBO As List(Of TipoResumoVendaEDIBO))
        Try
            ' The permission check runs on its own short-lived connection, which is closed before
            ' the scope starts. The connection reopened below is therefore opened within the
            ' TransactionScope.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            ' RequiresNew always starts a fresh transaction, independent of any ambient
            ' transaction the caller may have.
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each TipoResumoVendaEDI As TipoResumoVendaEDIBO In TipoResumoVendaEDIBO
                    ' Only objects flagged FoiAtualizado are written; unchanged items in the list
                    ' are skipped without touching the database.
                    If TipoResumoVendaEDI.FoiAtualizado Then
                        ' Rebinds each object to this class's connection, so _salvar runs on the
                        ' connection opened inside the scope.
                        TipoResumoVendaEDI.DefinirBDados(BDados)
                        TipoResumoVendaEDI._salvar()
                    End If
                Next
                ' Reached only if every _salvar succeeds; if any throws, the scope is disposed
                ' without Complete and all writes in the list are rolled back together.
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope has been disposed, whether it was committed or rolled back.
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Salva o TipoResumoVendaEDIBO no banco de dados
    ''' </summary>
    Public Sub Salvar(ByRef TipoResumoVendaEDIBO As TipoResumoVendaEDIBO)
        Try
            ' Single-object form of the list overload: same permission step, close and reopen
            ' inside a new transaction, but no FoiAtualizado test, so _salvar is always called.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                TipoResumoVendaEDIBO.DefinirBDados(BDados)
                TipoResumoVendaEDIBO._salvar()
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Cria uma nova instancia de TipoResumoVendaEDI
    ''' </summary>
    Public Function Novo() As TipoResumoVendaEDIBO
        Try
            ' Creating an object requires the "Alterar" permission rather than "Incluir". The
            ' returned object is bound to BDados, but the connection is closed in Finally before
            ' the caller receives it.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New TipoResumoVendaEDIBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' Inclui uma ou mais TipoResumoVendaEDI
    ''' </summary>
    ''' <param name="TipoResumoVendaEDI">O parametro TipoResumoVendaEDI é por referencia e retornara com  Acessores ID preenchidos </param>
    Public Function Incluir(ByRef TipoResumoVendaEDI As TipoResumoVendaEDIBO) As Integer
        Try
            ' Unlike Salvar and Excluir, the insert runs on the plain connection without a
            ' TransactionScope. The returned integer is whatever _incluir produces, and the object
            ' passed ByRef is the one _incluir works on.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            TipoResumoVendaEDI.DefinirBDados(BDados)
            Return TipoResumoVendaEDI._incluir
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' Altera um TipoResumoVendaEDI na base de dados
    ''' </summary>
    Public Sub Alterar(ByRef TipoResumoVendaEDI As TipoResumoVendaEDIBO)
        Try

            ' Updates directly on the open connection without a TransactionScope, so any
            ' transaction is only the one the caller already has.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            TipoResumoVendaEDI.DefinirBDados(BDados)
            TipoResumoVendaEDI._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Excluir um ou mais TipoResumoVendaEDI
    ''' </summary>
    ''' <param name="IcSincronizando">Não informar, deixar como padrão "False"</param>
    Public Sub Excluir(ByRef TipoResumoVendaEDIBO As List(Of TipoResumoVendaEDIBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            ' The permission check uses its own connection, which is closed so that the delete
            ' connection is opened within the new scope.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Every item is deleted with no filter. All deletions share one transaction, so
                ' one failing _excluir rolls back the whole list.
                For Each TipoResumoVendaEDI In TipoResumoVendaEDIBO
                    TipoResumoVendaEDI.DefinirBDados(BDados)
                    TipoResumoVendaEDI._excluir()
                Next
                ' Complete is skipped when an exception escapes the loop, which makes disposing
                ' the scope a rollback.
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Excluir um TipoResumoVendaEDI
    ''' </summary>
    ''' <param name="IcSincronizando">Não informar, deixar como padrão "False"</param>
    Public Sub Excluir(ByRef TipoResumoVendaEDIBO As TipoResumoVendaEDIBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            ' Single-object form of the list overload, with the same permission step, reopen
            ' inside a new RequiresNew scope, and Complete only after _excluir returns.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                TipoResumoVendaEDIBO.DefinirBDados(BDados)
                TipoResumoVendaEDIBO._excluir()
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        ' Loads the user and then the user's group through BDados; both lookups need the
        ' connection, which is why every caller opens it first.
        Dim resultado As Boolean = False
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(BDados, _usuarioVO)
        Dim GrupoUsuarioBO As GrupoUsuarioBO = Contexto._obterGrupoUsuario(BDados, UsuarioBO.IdGrupoUsuario)

        ' The result depends only on the operation name. "Consultar", "Incluir", "Alterar",
        ' "Excluir" and "Imprimir" each return True, so the callers' "no permission" branches are
        ' reached only if this returns False.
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
                ' Any other name throws instead of returning False. For example, "Listar" produces
                ' an ErroGenericoException whose message includes "Listar" followed by the support
                ' notice.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return resultado
    End Function


End Class
