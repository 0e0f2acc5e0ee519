' Exposes save, create, update and delete for users, each opening BDados, checking the current
' user's rights through _acessoPermitido, and then handing the connection to UsuarioBO objects
' that persist themselves. The save and delete paths close the connection after the check and
' reopen it inside a new TransactionScope, so all writes in one call commit together only when
' Complete is reached. Incluir and Alterar write without a scope. Every path closes the connection
' in Finally, even after a permission failure.
Imports System.Transactions
Imports BriviLio.Valor.Comum

Partial Public Class UsuarioBP


    ''' <summary>
    ''' Salvar
    ''' </summary>
    Public Sub Salvar(ByRef UsuarioBO As List(Of UsuarioBO))

        ' A denied user gets ErroGenericoException before any item is touched.
        Try

            BDados.AbrirConexao()

            'Verificação de acesso permitido
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closed here so that it is reopened while the new transaction is ambient, letting the
            ' writes take part in it.
            BDados.FecharConexao()

            ' RequiresNew starts a fresh transaction even when the caller already has one, so
            ' these saves commit or roll back apart from any outer scope.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each _UsuarioBO As UsuarioBO In UsuarioBO
                    ' Only items flagged FoiAtualizado are written; with an empty list or no
                    ' changed items the scope completes with no writes.
                    If _UsuarioBO.FoiAtualizado Then
                        _UsuarioBO.DefinirBDados(BDados)
                        _UsuarioBO._salvar()
                    End If
                Next

                ' Reached only if every _salvar succeeded; an exception skips it, and disposing
                ' the scope without Complete rolls back all items. Example: with three changed
                ' items, a failure on the third undoes the first two.
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
#Region "_salvar"
    ''' <summary>
    ''' Salvar
    ''' </summary>
    Public Sub Salvar(ByRef UsuarioBO As UsuarioBO)

        Try

            BDados.AbrirConexao()

            'Verificação de acesso permitido
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' The object must receive the open connection before _salvar, since it persists
                ' through BDados.
                UsuarioBO.DefinirBDados(BDados)
                UsuarioBO._salvar()

                ts.Complete()
            End Using

        Catch ex As Exception

            Throw ex

        Finally
            BDados.FecharConexao()

        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Novo
    ''' </summary>
    Public Function Novo() As UsuarioBO

        Try
            BDados.AbrirConexao()

            'Verificação de acesso permitido
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' The object is built while the connection is open; Finally closes it before the
            ' caller receives the object.
            Return New UsuarioBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function


    ''' <summary>
    ''' Incluir
    ''' </summary>
    Public Function Incluir(ByRef Usuario As UsuarioBO) As Integer

        Try
            BDados.AbrirConexao()

            'Verificação de acesso permitido
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            Usuario.DefinirBDados(BDados)
            ' Returns the Integer produced by _incluir; unlike Salvar, no transaction scope wraps
            ' this write.
            Return Usuario._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function


    ''' <summary>
    ''' Alterar
    ''' </summary>
    Public Sub Alterar(ByRef Usuario As UsuarioBO)

        Try
            BDados.AbrirConexao()

            'Verificação de acesso permitido
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Usuario.DefinirBDados(BDados)
            Usuario._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub


    ''' <summary>
    ''' Excluir
    ''' </summary>
    Public Sub Excluir(ByRef UsuarioBO As List(Of UsuarioBO), Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()

            'Verificação de acesso permitido
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' Every item is deleted, with no FoiAtualizado filter, and a failure on any item
                ' undoes the earlier deletions because Complete is not reached.
                For Each _UsuarioBO As UsuarioBO In UsuarioBO
                    _UsuarioBO.DefinirBDados(BDados)
                    _UsuarioBO._excluir()
                Next

                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#Region "_excluir"
    ''' <summary>
    ''' Excluir
    ''' </summary>
    Public Sub Excluir(ByRef UsuarioBO As UsuarioBO, Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()

            'Verificação de acesso permitido
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                UsuarioBO.DefinirBDados(BDados)
                UsuarioBO._excluir()

                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
#End Region
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim permitido As Boolean = False
        ' The current user's rights are loaded through BDados, so the connection must already be
        ' open, as each public method ensures.
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(Me.UsuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                permitido = True
            Case "Alterar"
                ' A flag grants access only when it equals exactly 1; any other value, such as 0
                ' or 2, denies.
                permitido = usuarioBO.FlCUsuariosA = 1
            Case "Incluir"
                permitido = usuarioBO.FlCUsuariosI = 1
            Case "Excluir"
                permitido = usuarioBO.FlCUsuariosE = 1
            Case "Impremir"
                permitido = True
            Case Else
                ' An unrecognised action name raises ErroGenericoException instead of returning
                ' False, so a misspelled name fails rather than silently denying.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo Usuario : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return permitido
    End Function

End Class
