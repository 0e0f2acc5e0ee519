' Deletes one or several CheckSumTabelaBO records inside a new transaction. Each overload checks
' the "Excluir" permission on a short-lived connection, closes it, then reopens BDados inside a
' RequiresNew TransactionScope so the deletes run in that scope, binds each object to BDados and
' calls its _excluir.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports System.Transactions
Imports BriviLio.Valor.DAL

Partial Public Class CheckSumTabelaBP

#Region "CRUD"
    Public Sub Excluir(ByRef CheckSumTabelaBO As List(Of CheckSumTabelaBO), Optional IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' The connection is closed before the scope exists so that reopening it inside the
            ' scope enlists it in the ambient transaction.
            BDados.FecharConexao()

            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each CheckSumTabela As CheckSumTabelaBO In CheckSumTabelaBO
                    CheckSumTabela.DefinirBDados(BDados)
                    CheckSumTabela._excluir()
                Next
                ' Complete is reached only if every _excluir succeeded; otherwise disposing the
                ' scope rolls back all deletes already made in it.
                tx.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    Public Sub Excluir(ByRef CheckSumTabelaBO As CheckSumTabelaBO, Optional IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                CheckSumTabelaBO.DefinirBDados(BDados)
                CheckSumTabelaBO._excluir()

                tx.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
#End Region
End Class
