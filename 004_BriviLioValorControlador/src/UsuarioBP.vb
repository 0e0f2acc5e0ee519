Imports System.Transactions

Imports System.Data.Common
Imports System.Security.Cryptography

Imports BriviLio.Valor.Comum

''' <summary>
''' Esta é a classe BP da tabela  Usuario
''' </summary>
''' <remarks></remarks>
Public Class UsuarioBP
#Region "Propriedades e Campos"
    ''' <summary>
    ''' Each UsuarioBP owns one BancoDeDados. Every BO created or saved here is pointed at this same
    ''' instance through DefinirBDados or the constructor.
    ''' </summary>
    Private _BDados As BancoDeDados = FabricaDeDados.BancoDeDadosBriviLio("")

    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' Representa a conexão com o banco de dados
    ''' </summary>
    ''' <value>implementa  <see cref="BancoDeDados"></see> </value>
    ''' <returns>Retorna o objeto <see cref="BancoDeDados"></see></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property UsuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

#Region "Eventos"
    ''' <summary>
    ''' Evento responsável por indicar o progresso da operação
    ''' </summary>
    ''' <param name="DsAndamento"></param>
    ''' <remarks></remarks>
    Public Event AndamentoUsuario(ByVal DsAndamento As String)
#End Region

#Region "Construtores"

    ''' <summary>
    ''' UsuarioVO identifies the logged-in user whose group flags gate every public and Friend
    ''' operation of this class.
    ''' </summary>
    Public Sub New(ByVal UsuarioVO As UsuarioVO)
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Métodos Públicos"

#Region "Consulta"
    ''' <summary>
    ''' Consulta a Usuario
    ''' </summary>
    ''' <param name="IdUsuario">Código do usuário</param>
    ''' <param name="IdGrupoUsuario">Código do grupo de usuário</param>
    ''' <param name="NmUsuario">Nome do usuário</param>
    ''' <returns>List(Of UsuarioBO)</returns>
    ''' <remarks> </remarks>
    Public Function Consultar(Optional ByVal IdUsuario As Integer = 0, Optional ByVal IdGrupoUsuario As Integer = 0, Optional ByVal NmUsuario As String = "") As List(Of UsuarioBO)
        'Cria a classe de acesso a dados
        Dim usuarioDAL As IUsuarioDAL = FabricaDeDados.FabricarUsuarioDAL
        'declara o datareader 
        Dim drUsuario As DbDataReader = Nothing
        'Instancia a collection de retorno
        Dim usuarios As New List(Of UsuarioBO)

        Try
            'Abre a conexão com o BD
            Me.BDados.AbrirConexao()

            ' The connection is opened before this check because _acessoPermitido reads the user
            ' and the group through it. A denied user gets an ErroGenericoException, not an empty
            ' list.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'chama a funcao na Classe DAL responsável por processar a consulta 
            drUsuario = usuarioDAL._consultar(Me.BDados, IdUsuario, IdGrupoUsuario, NmUsuario)

            'Varre o datareader
            While drUsuario.Read
                'se tiver dador cria uma classe 
                'se nao cria uma classe de retorno nula
                Dim UsuarioBO As New UsuarioBO(Me.BDados)
                'guarda o dado do datareader
                With UsuarioBO
                    ' Null columns become default values: 0 for the integer ids and the checksum,
                    ' String.Empty for the texts. After loading, a null IdUsuario or
                    ' IdGrupoUsuario cannot be told apart from a stored 0.
                    If Not TypeOf drUsuario("IdUsuario") Is DBNull Then
                        .IdUsuario = CType(drUsuario("IdUsuario"), Integer)
                    Else
                        ' CType(Nothing, Integer) is 0 in Visual Basic.
                        .IdUsuario = CType(Nothing, Integer)
                    End If

                    ' A null hash is loaded as String.Empty, not Nothing, so code reading
                    ' DsHashSenha never receives Nothing from this path.
                    If Not TypeOf drUsuario("DsHashSenha") Is DBNull Then
                        .DsHashSenha = CType(drUsuario("DsHashSenha"), String)
                    Else
                        .DsHashSenha = String.Empty
                    End If

                    If Not TypeOf drUsuario("IdGrupoUsuario") Is DBNull Then
                        .IdGrupoUsuario = CType(drUsuario("IdGrupoUsuario"), Integer)
                    Else
                        .IdGrupoUsuario = CType(Nothing, Integer)
                    End If

                    If Not TypeOf drUsuario("NmUsuario") Is DBNull Then
                        .NmUsuario = CType(drUsuario("NmUsuario"), String)
                    Else
                        .NmUsuario = String.Empty
                    End If

                    If Not TypeOf drUsuario("NmGrupoUsuario") Is DBNull Then
                        .NmGrupoUsuario = CType(drUsuario("NmGrupoUsuario"), String)
                    Else
                        .NmGrupoUsuario = String.Empty
                    End If

                    ' NoCheckSum is copied as read and passed to the BO together with the other
                    ' fields. A null value is loaded as 0.
                    If Not TypeOf drUsuario("No_CheckSum") Is DBNull Then
                        .NoCheckSum = CType(drUsuario("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                'adiciona o objeto de retorno a lista
                usuarios.Add(UsuarioBO)
            End While

        Catch ex As Exception
            'Caso ocorra uma excecao lanca a mesma para a camada superior
            Throw ex
        Finally
            'Fecha a conexao  
            Me.BDados.FecharConexao()
            'Fecha o datareader 
            If Not drUsuario Is Nothing Then drUsuario.Close()
        End Try
        'retorna a lista
        Return usuarios
    End Function

    Public Function Obter(ByRef IdUsuario As Integer, ByVal NmUsuario As String) As UsuarioBO
        ' At least one key is required. An IdUsuario of 0 together with an empty name throws
        ' before any connection is opened.
        If IdUsuario = 0 AndAlso NmUsuario = String.Empty Then
            Throw New Exception("Erro na consulta da Usuario, não foi informado o código para pesquisa")
        End If

        'Cria a classe de acesso a dados
        Dim usuarioDAL As IUsuarioDAL = FabricaDeDados.FabricarUsuarioDAL
        'declara o datareader 
        Dim drUsuario As DbDataReader = Nothing
        'Instancia a Usuario de retorno
        Dim usuario As UsuarioBO = Nothing

        Try
            'Abre a conexão com o BD
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'chama a funcao na Classe DAL responsável por processar a consulta 
            drUsuario = usuarioDAL._obter(Me.BDados, IdUsuario, NmUsuario)

            'Varre o datareader
            If drUsuario.Read Then
                'se tiver dados cria uma classe
                'se não cria uma classe de retorno nula
                Dim UsuarioBO As New UsuarioBO(Me.BDados)
                'guarda o dado do datareader

                With UsuarioBO
                    If Not TypeOf drUsuario("IdUsuario") Is DBNull Then
                        .IdUsuario = CType(drUsuario("IdUsuario"), Integer)
                    Else
                        .IdUsuario = CType(Nothing, Integer)
                    End If

                    If Not TypeOf drUsuario("DsHashSenha") Is DBNull Then
                        .DsHashSenha = CType(drUsuario("DsHashSenha"), String)
                    Else
                        .DsHashSenha = String.Empty
                    End If

                    If Not TypeOf drUsuario("IdGrupoUsuario") Is DBNull Then
                        .IdGrupoUsuario = CType(drUsuario("IdGrupoUsuario"), Integer)
                    Else
                        .IdGrupoUsuario = CType(Nothing, Integer)
                    End If

                    If Not TypeOf drUsuario("NmUsuario") Is DBNull Then
                        .NmUsuario = CType(drUsuario("NmUsuario"), String)
                    Else
                        .NmUsuario = String.Empty
                    End If

                    If Not TypeOf drUsuario("NmGrupoUsuario") Is DBNull Then
                        .NmGrupoUsuario = CType(drUsuario("NmGrupoUsuario"), String)
                    Else
                        .NmGrupoUsuario = String.Empty
                    End If

                    If Not TypeOf drUsuario("No_CheckSum") Is DBNull Then
                        .NoCheckSum = CType(drUsuario("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ' Only the first row read is used. If no row matches, the function returns Nothing
                ' rather than an empty object, so callers must test for Nothing.
                usuario = UsuarioBO
            End If

        Catch ex As Exception
            'Caso ocorra uma excecao lanca a mesma para a camada superior
            Throw ex
        Finally
            'Fecha a conexao  
            Me.BDados.FecharConexao()
            'Fecha o datareader 
            If Not drUsuario Is Nothing Then drUsuario.Close()
        End Try
        'retorna o usuario
        Return usuario
    End Function


    ''' <summary>
    ''' This variant neither opens nor closes the connection. The caller must have Me.BDados open,
    ''' for example inside a running transaction, and the connection stays open afterwards. The
    ''' permission check still applies.
    ''' </summary>
    Friend Function _consultar(Optional ByVal IdUsuario As Integer = 0, Optional ByVal IdGrupoUsuario As Integer = 0, Optional ByVal NmUsuario As String = "") As List(Of UsuarioBO)
        'Cria a classe de acesso a dados
        Dim usuarioDAL As IUsuarioDAL = FabricaDeDados.FabricarUsuarioDAL
        'declara o datareader 
        Dim drUsuario As DbDataReader = Nothing
        'Instancia a collection de retorno
        Dim usuarios As New List(Of UsuarioBO)

        Try
            ' The permission check needs the open connection supplied by the caller; with a closed
            ' connection the Contexto lookups run without one.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            'chama a funcao na Classe DAL responsável por processar a consulta 
            drUsuario = usuarioDAL._consultar(Me.BDados, IdUsuario, IdGrupoUsuario, NmUsuario)

            'Varre o datareader
            While drUsuario.Read
                'se tiver dador cria uma classe 
                'se nao cria uma classe de retorno nula
                Dim UsuarioBO As New UsuarioBO(Me.BDados)
                'guarda o dado do datareader
                With UsuarioBO
                    If Not TypeOf drUsuario("IdUsuario") Is DBNull Then
                        .IdUsuario = CType(drUsuario("IdUsuario"), Integer)
                    Else
                        .IdUsuario = CType(Nothing, Integer)
                    End If

                    If Not TypeOf drUsuario("DsHashSenha") Is DBNull Then
                        .DsHashSenha = CType(drUsuario("DsHashSenha"), String)
                    Else
                        .DsHashSenha = String.Empty
                    End If

                    If Not TypeOf drUsuario("IdGrupoUsuario") Is DBNull Then
                        .IdGrupoUsuario = CType(drUsuario("IdGrupoUsuario"), Integer)
                    Else
                        .IdGrupoUsuario = CType(Nothing, Integer)
                    End If

                    If Not TypeOf drUsuario("NmUsuario") Is DBNull Then
                        .NmUsuario = CType(drUsuario("NmUsuario"), String)
                    Else
                        .NmUsuario = String.Empty
                    End If

                    If Not TypeOf drUsuario("NmGrupoUsuario") Is DBNull Then
                        .NmGrupoUsuario = CType(drUsuario("NmGrupoUsuario"), String)
                    Else
                        .NmGrupoUsuario = String.Empty
                    End If

                    If Not TypeOf drUsuario("No_CheckSum") Is DBNull Then
                        .NoCheckSum = CType(drUsuario("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                'adiciona o objeto de retorno a lista
                usuarios.Add(UsuarioBO)
            End While

        Catch ex As Exception
            'Caso ocorra uma excecao lanca a mesma para a camada superior
            Throw ex
        Finally
            'Fecha o datareader 
            If Not drUsuario Is Nothing Then drUsuario.Close()
        End Try
        'retorna a lista
        Return usuarios
    End Function

    ''' <summary>
    ''' Same contract as _obter's public counterpart, but it relies on the caller's open connection
    ''' and leaves it open.
    ''' </summary>
    Friend Function _obter(ByRef IdUsuario As Integer, ByVal NmUsuario As String) As UsuarioBO
        If IdUsuario = 0 AndAlso NmUsuario = String.Empty Then
            Throw New Exception("Erro na consulta da Usuario, não foi informado o código para pesquisa")
        End If

        'Cria a classe de acesso a dados
        Dim usuarioDAL As IUsuarioDAL = FabricaDeDados.FabricarUsuarioDAL
        'declara o datareader 
        Dim drUsuario As DbDataReader = Nothing
        'Instancia a Usuario de retorno
        Dim usuario As UsuarioBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            'chama a funcao na Classe DAL responsável por processar a consulta 
            drUsuario = usuarioDAL._obter(Me.BDados, IdUsuario, NmUsuario)

            'Varre o datareader
            If drUsuario.Read Then
                'se tiver dados cria uma classe
                'se não cria uma classe de retorno nula
                Dim UsuarioBO As New UsuarioBO(Me.BDados)
                'guarda o dado do datareader

                With UsuarioBO
                    If Not TypeOf drUsuario("IdUsuario") Is DBNull Then
                        .IdUsuario = CType(drUsuario("IdUsuario"), Integer)
                    Else
                        .IdUsuario = CType(Nothing, Integer)
                    End If

                    If Not TypeOf drUsuario("DsHashSenha") Is DBNull Then
                        .DsHashSenha = CType(drUsuario("DsHashSenha"), String)
                    Else
                        .DsHashSenha = String.Empty
                    End If

                    If Not TypeOf drUsuario("IdGrupoUsuario") Is DBNull Then
                        .IdGrupoUsuario = CType(drUsuario("IdGrupoUsuario"), Integer)
                    Else
                        .IdGrupoUsuario = CType(Nothing, Integer)
                    End If

                    If Not TypeOf drUsuario("NmUsuario") Is DBNull Then
                        .NmUsuario = CType(drUsuario("NmUsuario"), String)
                    Else
                        .NmUsuario = String.Empty
                    End If

                    If Not TypeOf drUsuario("NmGrupoUsuario") Is DBNull Then
                        .NmGrupoUsuario = CType(drUsuario("NmGrupoUsuario"), String)
                    Else
                        .NmGrupoUsuario = String.Empty
                    End If

                    If Not TypeOf drUsuario("No_CheckSum") Is DBNull Then
                        .NoCheckSum = CType(drUsuario("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                usuario = UsuarioBO
            End If

        Catch ex As Exception
            'Caso ocorra uma excecao lanca a mesma para a camada superior
            Throw ex
        Finally
            'Fecha o datareader 
            If Not drUsuario Is Nothing Then drUsuario.Close()
        End Try
        'retorna o usuario
        Return usuario
    End Function

#End Region

#Region "Métodos Persistencia"

    ''' <summary>
    ''' Chama os métodos específicos para inserir ou atualizar a Usuario
    ''' </summary>
    ''' <param name="UsuarioBO">Lista de classes de negocio a serem persistidas</param>
    ''' <remarks>
    ''' Documentação    : Analista
    ''' </remarks>
    Public Sub Salvar(ByRef UsuarioBO As List(Of UsuarioBO))

        ' The permission check runs on its own connection, which is closed before the
        ' TransactionScope starts. The connection is then reopened inside the scope so the writes
        ' run under the new transaction. Transacao.Complete is reached only if every _salvar
        ' succeeds; any exception leaves the scope uncompleted and rolls back all items together.
        ' Items whose FoiAtualizado is False are skipped, and an empty list commits nothing.
        Try

            'Abre a conexão com o BD
            Me.BDados.AbrirConexao()

            ' Saving checks the Alterar flag, for both new and changed items.
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            'Fecha a conexao
            Me.BDados.FecharConexao()
            'Cria um novo escopo de transacao
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                'Abre a transacao
                Me.BDados.AbrirConexao()
                'Varre as classes de negocio a serem persistidas
                For Each _UsuarioBO As UsuarioBO In UsuarioBO

                    'Verifica se a classe sofre alteração
                    If _UsuarioBO.FoiAtualizado Then
                        'Define qual o BDados que a classe devera usar
                        _UsuarioBO.DefinirBDados(Me.BDados)
                        'chama o metodo de persistencia
                        _UsuarioBO._salvar()
                    End If
                Next
                'Efetiva a transacao 
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conexao
            Me.BDados.FecharConexao()
        End Try


    End Sub


    Public Sub Salvar(ByRef UsuarioBO As UsuarioBO)

        ' Unlike the list overload, this one does not test FoiAtualizado and always calls _salvar.
        ' RequiresNew gives it its own transaction even when the caller already has one, so a
        ' rollback by the caller does not undo this save.
        Try


            'Abre a conexão com o BD
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            'Fecha a conexao
            Me.BDados.FecharConexao()

            'Cria um novo escopo de transacao
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                'Abre a transacao
                Me.BDados.AbrirConexao()

                With UsuarioBO
                    .DefinirBDados(Me.BDados)
                    ._salvar()
                End With
                'Efetiva a transacao 
                Transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conexao 
            Me.BDados.FecharConexao()
        End Try


    End Sub

#End Region

#Region "Métodos Transação"

    ''' <summary>
    ''' Cria uma nova classe de negocio já com o BDados definido 
    ''' </summary>
    ''' <returns>retorna um objeto do tipo  <see cref="UsuarioBO" >  UsuarioBO  </see>  </returns>
    Public Function Novo() As UsuarioBO
        Try
            'Abre a conexão com o BD
            Me.BDados.AbrirConexao()

            ' Creating a blank object is gated by the Alterar flag; Incluir checks its own flag
            ' when the object is saved.
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The Finally block still runs after this Return, so the new object comes back holding
            ' BDados with the connection closed. It must be persisted through Incluir, Alterar or
            ' Salvar, which reopen the connection.
            Return New UsuarioBO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conexao
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inclui uma classe de negocio
    ''' </summary>
    ''' <param name="Usuario">Objeto do tipo  <see cref="UsuarioBO" >  UsuarioBO  </see></param>
    ''' <returns> Retorna o código da classe de negocio incluída</returns>
    Public Function Incluir(ByRef Usuario As UsuarioBO) As Int32
        ' Inclusion runs in a TransactionScope, so the locked next IdUsuario stays locked until
        ' the insert commits.
        Try
            'Abre a conexão com o BD
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            Me.BDados.FecharConexao()
            Using escopo As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                Usuario.DefinirBDados(Me.BDados)
                ' Returns the value produced by _incluir, as documented above.
                Incluir = Usuario._incluir()
                escopo.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conexao
            Me.BDados.FecharConexao()
        End Try
    End Function


    Public Sub Alterar(ByRef Usuario As UsuarioBO)
        ' Unlike Incluir, this runs without a TransactionScope, so _alterar is not wrapped in a
        ' transaction here.
        Try
            'Abre a conexão com o BD
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Usuario.DefinirBDados(Me.BDados)
            Usuario._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conexao
            Me.BDados.FecharConexao()
        End Try
    End Sub


    Public Sub Excluir(ByRef UsuarioBO As List(Of UsuarioBO), Optional ByVal IcSincronizando As Boolean = False)
        ' Every item in the list is deleted, with no FoiAtualizado filter. All deletions share one
        ' RequiresNew transaction, so one failure rolls back the whole batch.
        Try

            'Abre a conexão com o BD
            Me.BDados.AbrirConexao()
            ' Deletion is gated by the Excluir flag alone.
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            'Fecha a conexao
            Me.BDados.FecharConexao()
            'Cria um novo escopo de transacao
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                'Abre a transacao
                Me.BDados.AbrirConexao()
                'Varre as classes de negocio a serem persistidas
                For Each _UsuarioBO As UsuarioBO In UsuarioBO
                    'Define qual o BDados que a classe devera usar
                    _UsuarioBO.DefinirBDados(Me.BDados)
                    'chama o metodo de persistencia
                    _UsuarioBO._excluir()
                Next
                'Efetiva a transacao 
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conexao
            Me.BDados.FecharConexao()
        End Try
    End Sub

    Public Sub Excluir(ByRef UsuarioBO As UsuarioBO, Optional ByVal IcSincronizando As Boolean = False)
        ' The single delete also runs in its own RequiresNew transaction, apart from any
        ' transaction the caller holds.
        Try

            'Abre a conexão com o BD
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            'Fecha a conexao
            Me.BDados.FecharConexao()
            'Cria um novo escopo de transacao
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                'Abre a transacao
                Me.BDados.AbrirConexao()
                'Define qual o BDados que a classe devera usar
                UsuarioBO.DefinirBDados(Me.BDados)
                'chama o metodo de persistencia
                UsuarioBO._excluir()
                'Efetiva a transacao 
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conexao
            Me.BDados.FecharConexao()
        End Try
    End Sub
#End Region

#End Region


#Region "Métodos Privados"

    ''' <summary>
    ''' Maps an action name to the matching permission flag of the logged-in user's group. It reads
    ''' both the user and the group through Me.BDados, so the connection must already be open; every
    ''' caller opens it before calling this.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        _acessoPermitido = False
        Dim usuarioBO As UsuarioBO = Nothing
        ' The user is looked up again on every call, so a change to the user's group or its flags
        ' takes effect on the next operation without building a new UsuarioBP.
        usuarioBO = Contexto._obterUsuario(Me.BDados, _usuarioVO)
        Dim grupoUsuarioBO As GrupoUsuarioBO = Contexto._obterGrupoUsuario(Me.BDados, usuarioBO.IdGrupoUsuario)

        Select Case dsMetodo
            Case "Consultar"
                _acessoPermitido = grupoUsuarioBO.IcUsuarioConsultar
            Case "Incluir"
                _acessoPermitido = grupoUsuarioBO.IcUsuarioIncluir
            Case "Alterar"
                _acessoPermitido = grupoUsuarioBO.IcUsuarioAlterar
            Case "Excluir"
                _acessoPermitido = grupoUsuarioBO.IcUsuarioExcluir
            Case "Imprimir"
                ' Printing is never restricted by group; any logged-in user gets True.
                _acessoPermitido = True
            Case Else
                ' An unknown action name throws instead of returning False, so a misspelt name in
                ' a caller fails loudly. Callers must pass exactly one of the names listed above.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return _acessoPermitido
    End Function

#End Region

End Class
