' Handles LmcEmAndamentoBO records: each public method opens the shared BDados connection, checks
' permission through _acessoPermitido, passes that connection to the business objects with
' DefinirBDados, and lets them run their own persistence. Batch and single-object saves and
' deletes run inside a new TransactionScope, so either all of the work commits or none of it does.
' The permission check runs on a connection that is closed before the scope starts and reopened
' inside it, so the database work can take part in the new transaction. Every path closes the
' connection in a Finally block.
Imports System.Transactions

Imports BriviLio.Valor.Comum

Partial Public Class LmcEmAndamentoBP

#Region " Eventos "

    ''' <summary>
    ''' Handler signature that receives a progress description as a string.
    ''' </summary>
    Public Delegate Sub AndamentoLmcEmAndamentoEventHandler(ByVal DsAndamento As String)

#End Region

#Region " Salvar "

    ''' <summary>
    ''' Saves only the objects whose FoiAtualizado reports a change and skips the rest. An empty
    ''' list still opens and completes an empty transaction.
    ''' </summary>
    Public Sub Salvar(ByRef LmcEmAndamentoBO As List(Of LmcEmAndamentoBO))
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closed here so that the reopen inside the scope can join the new transaction instead
            ' of running outside it.
            Me.BDados.FecharConexao()
            ' RequiresNew starts an independent transaction even when the caller already has one,
            ' so a rollback by the caller does not undo this save.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each obj As LmcEmAndamentoBO In LmcEmAndamentoBO
                    If obj.FoiAtualizado() Then
                        obj.DefinirBDados(Me.BDados)
                        ' If any _salvar throws, Complete is never reached, and disposing the
                        ' scope rolls back the saves already made earlier in the loop.
                        obj._salvar()
                    End If
                Next
                scope.Complete() 'Confirma transação
            End Using
        Catch e As Exception
            Throw e
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list overload, this saves the object without checking FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef LmcEmAndamentoBO As LmcEmAndamentoBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                LmcEmAndamentoBO.DefinirBDados(Me.BDados)
                LmcEmAndamentoBO._salvar()
                scope.Complete() 'Confirma transação
            End Using
        Catch e As Exception
            Throw e
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region " Novo "

    ''' <summary>
    ''' Needs "Alterar" permission. The returned object is bound to this BDados, but the Finally
    ''' closes the connection after it is built, so later work must reopen it, as Salvar does.
    ''' </summary>
    Public Function Novo() As LmcEmAndamentoBO
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New LmcEmAndamentoBO(Me.BDados)
        Catch e As Exception
            Throw e
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
#End Region

#Region " Incluir "

    ''' <summary>
    ''' Returns whatever _incluir returns. The work runs on the open connection without a
    ''' TransactionScope.
    ''' </summary>
    Public Function Incluir(ByRef LmcEmAndamento As LmcEmAndamentoBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            LmcEmAndamento.DefinirBDados(Me.BDados)
            Return LmcEmAndamento._incluir()
        Catch e As Exception
            Throw e
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
#End Region

#Region " Alterar "

    ''' <summary>
    ''' Runs without a TransactionScope, unlike Salvar, so the changes made by _alterar are not
    ''' grouped with any other work.
    ''' </summary>
    Public Sub Alterar(ByRef LmcEmAndamento As LmcEmAndamentoBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            LmcEmAndamento.DefinirBDados(Me.BDados)
            LmcEmAndamento._alterar()
        Catch e As Exception
            Throw e
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region " Excluir "

    ''' <summary>
    ''' Deletes every object in the list inside one transaction, with no change check. A failure on
    ''' any item rolls back the deletions made before it.
    ''' </summary>
    Public Sub Excluir(ByRef LmcEmAndamentoBO As List(Of LmcEmAndamentoBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each obj As LmcEmAndamentoBO In LmcEmAndamentoBO
                    obj.DefinirBDados(Me.BDados)
                    obj._excluir()
                Next
                scope.Complete()
            End Using
        Catch e As Exception
            Throw e
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    Public Sub Excluir(ByRef LmcEmAndamentoBO As LmcEmAndamentoBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                LmcEmAndamentoBO.DefinirBDados(Me.BDados)
                LmcEmAndamentoBO._excluir()
                scope.Complete()
            End Using
        Catch e As Exception
            Throw e
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region " Métodos Privados "

    ''' <summary>
    ''' Permission gate keyed by operation name. Each of the five listed names returns True, and any
    ''' other name throws instead of returning False. It loads the user through
    ''' Contexto._obterUsuario with BDados, so callers open the connection before calling it.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        _acessoPermitido = False

        Dim usuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                _acessoPermitido = True
            Case "Incluir"
                _acessoPermitido = True
            Case "Alterar"
                _acessoPermitido = True
            Case "Excluir"
                _acessoPermitido = True
            Case "Imprimir"
                _acessoPermitido = True
            Case Else
                ' For example, passing "Salvar" ends here, and the message contains the name
                ' followed by the support hint.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
    End Function
#End Region

End Class
