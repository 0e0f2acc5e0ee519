' Creates an empty LayoutChequeBO bound to BDados, gated by the "Alterar" access check; the
' connection is opened only for that check and closed again.
Partial Public Class LayoutChequeBP

    Public Function Novo() As LayoutChequeBO
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New LayoutChequeBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

End Class
