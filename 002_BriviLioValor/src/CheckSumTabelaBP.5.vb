' Creates new CheckSumTabelaBO objects and inserts them, each call opening BDados for the
' permission check and closing it in Finally.
Imports BriviLio.Valor.Comum
Imports System.Data.SqlClient
Imports System.Transactions
Imports BriviLio.Valor.DAL

Partial Public Class CheckSumTabelaBP

#Region "CRUD"
    ''' <summary>
    ''' Checks the "Incluir" permission and returns an empty object bound to BDados; the connection
    ''' is closed on return, so later operations on the object reopen it.
    ''' </summary>
    Public Function Novo() As CheckSumTabelaBO

        Try

            BDados.AbrirConexao()

            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New CheckSumTabelaBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Returns whatever _incluir returns; unlike Salvar and Excluir it runs without a
    ''' TransactionScope, on the connection opened here.
    ''' </summary>
    Public Function Incluir(ByRef CheckSumTabela As CheckSumTabelaBO) As Integer

        Try

            BDados.AbrirConexao()

            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            CheckSumTabela.DefinirBDados(BDados)
            Return CheckSumTabela._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function
#End Region
End Class
