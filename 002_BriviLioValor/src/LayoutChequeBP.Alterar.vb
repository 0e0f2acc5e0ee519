' Updates one layout: opens the connection, checks "Alterar" access, hands BDados to the object
' and calls its _alterar, then closes the connection in Finally whatever happens.
Partial Public Class LayoutChequeBP

    Public Sub Alterar(ByRef LayoutCheque As LayoutChequeBO)
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            LayoutCheque.DefinirBDados(BDados)
            LayoutCheque._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

End Class
