' Deletes layouts inside a new transaction. The connection is opened just long enough for the
' "Excluir" access check, then closed. It is reopened inside a TransactionScope with RequiresNew,
' so the deletes run in a fresh transaction apart from any ambient one. Complete is reached only
' after every _excluir returns; an exception skips it, and disposing the scope rolls the work
' back.
Imports BriviLio.Valor.Comum

Partial Public Class LayoutChequeBP
    Public Sub Excluir(ByRef LayoutChequeBO As List(Of LayoutChequeBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Closing before the scope is created means the connection is opened again inside the
            ' scope, where providers that support System.Transactions enlist it.
            BDados.FecharConexao()

            Using t As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' A failing item stops the loop, and the rows already deleted in this call are
                ' rolled back with it.
                For Each LayoutChequeBO_i As LayoutChequeBO In LayoutChequeBO
                    LayoutChequeBO_i.DefinirBDados(BDados)
                    LayoutChequeBO_i._excluir()
                Next
                t.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    Public Sub Excluir(ByRef LayoutChequeBO As LayoutChequeBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using t As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                LayoutChequeBO.DefinirBDados(BDados)
                LayoutChequeBO._excluir()

                t.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
End Class
