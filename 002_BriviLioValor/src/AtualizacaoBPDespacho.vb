Imports System.Reflection

Partial Public Class AtualizacaoBP

#Region "Despacho da fila de sincronização"

    ''' <summary>
    ''' Works through the server's Sincronizacao queue in Id order. An "E" entry (row deleted on the
    ''' server) goes to _excluir[Tabela]Local, any other event to _receber[Tabela]; each of those
    ''' copies or deletes the row locally and removes the entry from the server queue. An entry
    ''' for a table with no handler is removed without being applied. Returns False when any
    ''' handler reported a failure; the loop still goes on to the remaining entries.
    ''' </summary>
    Private Function _receberOuExcluir() As Boolean
        Dim SincronizacaoBP As New SincronizacaoBP(Me.ServidorBDados, usuarioVO)
        Dim Fila As List(Of SincronizacaoBO) = SincronizacaoBP._consultar().OrderBy(Function(S) S.IdSincronizacao).ToList()
        Dim Retorno As Boolean = True
        Dim QtProcessado As Integer = 0

        If Fila.Count = 0 Then
            RaiseEvent AndamentoRegistroReceber("Nao Existe Registro Para Receber " & Now)
            Return True
        End If

        For Each SincronizacaoBO As SincronizacaoBO In Fila
            QtProcessado += 1
            Dim NmMetodo As String = If(SincronizacaoBO.DsEvento.Trim() = "E",
                                        "_excluir" & SincronizacaoBO.NmTabela.Trim() & "Local",
                                        "_receber" & SincronizacaoBO.NmTabela.Trim())
            If Not _despacharSincronizacao(NmMetodo, SincronizacaoBO, Fila.Count, QtProcessado) Then
                If Not _tratadorExiste(NmMetodo) Then
                    _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
                Else
                    Retorno = False
                End If
            End If
            RaiseEvent AndamentoRegistroReceber("Recebendo registro do servidor " & QtProcessado.ToString)
        Next

        Return Retorno
    End Function

    ''' <summary>
    ''' Same as _receberOuExcluir for the local queue: "E" goes to _excluir[Tabela]Servidor, any
    ''' other event to _enviar[Tabela]; each handler removes the entry from the local queue.
    ''' </summary>
    Private Function _enviarOuExcluir() As Boolean
        Dim SincronizacaoBP As New SincronizacaoBP(Me.LocalBDados, usuarioVO)
        Dim Fila As List(Of SincronizacaoBO) = SincronizacaoBP._consultar().OrderBy(Function(S) S.IdSincronizacao).ToList()
        Dim Retorno As Boolean = True
        Dim QtProcessado As Integer = 0

        If Fila.Count = 0 Then
            RaiseEvent AndamentoRegistroEnviar("Nao Existe Registro Para Enviar " & Now)
            Return True
        End If

        For Each SincronizacaoBO As SincronizacaoBO In Fila
            QtProcessado += 1
            Dim NmMetodo As String = If(SincronizacaoBO.DsEvento.Trim() = "E",
                                        "_excluir" & SincronizacaoBO.NmTabela.Trim() & "Servidor",
                                        "_enviar" & SincronizacaoBO.NmTabela.Trim())
            If Not _despacharSincronizacao(NmMetodo, SincronizacaoBO, Fila.Count, QtProcessado) Then
                If Not _tratadorExiste(NmMetodo) Then
                    _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
                Else
                    Retorno = False
                End If
            End If
            RaiseEvent AndamentoRegistroEnviar("Enviando registro para o servidor " & QtProcessado.ToString)
        Next

        Return Retorno
    End Function

    Private Function _tratadorExiste(ByVal NmMetodo As String) As Boolean
        Return _obterTratador(NmMetodo) IsNot Nothing
    End Function

    ''' <summary>
    ''' The per-table handlers of this class all take (SincronizacaoBO, QtTotalDeRegistro,
    ''' QtRegistroProcessado) and return Boolean; the name is matched without regard to case.
    ''' </summary>
    Private Function _obterTratador(ByVal NmMetodo As String) As MethodInfo
        Dim Metodo As MethodInfo = Me.GetType().GetMethod(NmMetodo, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.IgnoreCase)
        If Metodo Is Nothing OrElse Metodo.GetParameters().Length <> 3 OrElse Metodo.ReturnType IsNot GetType(Boolean) Then Return Nothing
        If Not Metodo.GetParameters()(0).ParameterType.IsAssignableFrom(GetType(SincronizacaoBO)) Then Return Nothing
        Return Metodo
    End Function

    ''' <summary>
    ''' Runs the handler; False when there is none or it reported a failure. An exception the
    ''' handler lets out (a lost connection) is rethrown as it was raised.
    ''' </summary>
    Private Function _despacharSincronizacao(ByVal NmMetodo As String, ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim Metodo As MethodInfo = _obterTratador(NmMetodo)
        If Metodo Is Nothing Then Return False
        Try
            Return CBool(Metodo.Invoke(Me, New Object() {SincronizacaoBO, QtTotalDeRegistro, QtRegistroProcessado}))
        Catch ex As TargetInvocationException When ex.InnerException IsNot Nothing
            Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
            Throw
        End Try
    End Function

#End Region

End Class
