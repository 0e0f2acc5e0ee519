' Inserts one layout: after the "Incluir" access check under an open connection, the object gets
' BDados, and the Integer result of _incluir is returned. The connection closes in Finally.
Partial Public Class LayoutChequeBP

    Public Function Incluir(ByRef LayoutCheque As LayoutChequeBO) As Integer
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            LayoutCheque.DefinirBDados(BDados)
            Return LayoutCheque._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

End Class
