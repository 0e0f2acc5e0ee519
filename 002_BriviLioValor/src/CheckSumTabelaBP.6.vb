' Writes changed CheckSumTabelaBO objects back to the database. Both Salvar overloads check the
' "Alterar" permission on a short connection, close it, then reopen BDados inside a RequiresNew
' TransactionScope so all _salvar calls commit or roll back together. Alterar instead calls
' _alterar directly on the connection opened for the check, without a transaction scope.
Imports BriviLio.Valor.Comum
Imports System.Data.SqlClient
Imports System.Transactions
Imports BriviLio.Valor.DAL

Partial Public Class CheckSumTabelaBP

#Region "CRUD"
    Public Sub Salvar(ByRef CheckSumTabelaBO As List(Of CheckSumTabelaBO))

        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closing first lets the connection reopened inside the scope enlist in its
            ' transaction.
            BDados.FecharConexao()

            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each CheckSumTabela As CheckSumTabelaBO In CheckSumTabelaBO
                    ' Only objects with FoiAtualizado set are written; for a list of three with
                    ' one changed, a single _salvar runs. An empty list commits an empty
                    ' transaction.
                    If CheckSumTabela.FoiAtualizado Then
                        CheckSumTabela.DefinirBDados(BDados)
                        CheckSumTabela._salvar()
                    End If
                Next
                ' Reached only if every _salvar succeeded; an exception skips it and disposing the
                ' scope undoes the saves already done.
                tx.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    Public Sub Salvar(ByRef CheckSumTabelaBO As CheckSumTabelaBO)

        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                CheckSumTabelaBO.DefinirBDados(BDados)
                CheckSumTabelaBO._salvar()

                tx.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Unlike Salvar, a failure inside _alterar is not rolled back by a scope here.
    ''' </summary>
    Public Sub Alterar(ByRef CheckSumTabela As CheckSumTabelaBO)

        Try

            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            CheckSumTabela.DefinirBDados(BDados)
            CheckSumTabela._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
#End Region
End Class
