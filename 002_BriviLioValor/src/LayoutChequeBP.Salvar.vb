' Saves layouts under a new transaction, using the same sequence as Excluir. It opens the
' connection for the "Alterar" access check, closes it, and reopens it inside a RequiresNew
' TransactionScope. Complete is called only after every save returns.
Partial Public Class LayoutChequeBP

    Public Sub Salvar(ByRef LayoutChequeBO As List(Of LayoutChequeBO))

        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using t As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each LayoutChequeBO_i As LayoutChequeBO In LayoutChequeBO
                    ' Only objects whose FoiAtualizado is True are saved; the rest are skipped
                    ' without receiving BDados. A list with nothing updated commits an empty
                    ' transaction.
                    If LayoutChequeBO_i.FoiAtualizado = True Then
                        LayoutChequeBO_i.DefinirBDados(BDados)
                        LayoutChequeBO_i._salvar()
                    End If
                Next

                t.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' This single-object overload calls _salvar without looking at FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef LayoutChequeBO As LayoutChequeBO)

        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using t As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                LayoutChequeBO.DefinirBDados(BDados)
                LayoutChequeBO._salvar()
                t.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub


End Class
