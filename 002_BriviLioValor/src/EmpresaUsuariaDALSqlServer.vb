Imports System.Data.SqlClient

Partial Public Class EmpresaUsuariaDALSqlServer
	Implements IEmpresaUsuariaDAL

#Region "Métodos Públicos"

    Private Function _consultar(ByRef BDados As [BancoDeDados], Optional ByVal CdPessoaUsuaria As Integer = 0) As System.Data.Common.DbDataReader Implements IEmpresaUsuariaDAL._consultar

        Dim sql As String
        sql = EmpresaUsuariaDALSQL._consultarSQLSelect(CdPessoaUsuaria)

        Dim comando As SqlCommand
        comando = New SqlCommand(sql, BDados.Conexao)

        ' For an Integer, Nothing equals 0, so this is the same test as in _obter. With 0, no
        ' parameter is added and the command runs without @CdPessoaUsuaria.
        If (CdPessoaUsuaria <> Nothing) Then
            With comando

                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            End With
        End If

        'Classe adicionada para montar a mensagem de erro SQL
        'Permitindo saber qual foi o comando executado e quais parametros foram utilizados
        Try
            ' The open reader goes to the caller, who must close it. The connection in BDados must
            ' already be open.
            Return comando.ExecuteReader()
        Catch ex As SqlException
            ' Adds the command text and its parameters to the message, and keeps the SqlException
            ' as the inner exception.
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, CType(ex, Exception)), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Private Function _obter(ByRef BDados As [BancoDeDados], ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader Implements IEmpresaUsuariaDAL._obter

        Dim sql As String
        sql = EmpresaUsuariaDALSQL._obterSQLSelect(CdPessoaUsuaria)

        Dim comando As SqlCommand
        comando = New SqlCommand(sql, BDados.Conexao)

        If (CdPessoaUsuaria <> 0) Then
            With comando

                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            End With
        End If

        'Classe adicionada para montar a mensagem de erro SQL
        'Permitindo saber qual foi o comando executado e quais parametros foram utilizados
        Try
            Return comando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, CType(ex, Exception)), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

End Class
