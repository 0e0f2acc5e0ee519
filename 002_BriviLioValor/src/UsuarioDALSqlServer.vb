' Reads user rows from SQL Server for the IUsuarioDAL contract through three lookups that share
' one pattern. Each method gets its SQL text from UsuarioDALSQL by passing it the same arguments
' it receives. It then creates a SqlCommand on the connection held by BancoDeDados and binds a
' typed parameter only for each argument that carries a value. The open SqlDataReader goes back to
' the caller, and the connection must already be open because ExecuteReader requires it.
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

Partial Public Class UsuarioDALSqlServer
    Implements IUsuarioDAL

    Private Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional ByVal CdPessoaUsuaria As Integer = 0, _
                        Optional ByVal CdUsuario As Integer = 0, _
                        Optional ByVal NmUsuario As String = "", _
                        Optional ByVal CdFuncionario As Integer = 0) As DbDataReader Implements IUsuarioDAL._consultar

        Dim comandoSql As String = UsuarioDALSQL._consultarSQLSelect(CdPessoaUsuaria, _
                                                                     CdUsuario, _
                                                                     NmUsuario, _
                                                                     CdFuncionario)

        ' The builder gets the same arguments, so the placeholders in its text have to match the
        ' parameters added below. A placeholder with no parameter makes ExecuteReader raise a
        ' SqlException.
        Dim comando As New SqlCommand(comandoSql, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdUsuario <> 0 Then
            With comando
                .Parameters.Add("@CdUsuario", SqlDbType.Int)
                .Parameters("@CdUsuario").Value = CdUsuario
            End With
        End If

        ' Trim makes a name of only spaces count as absent, so no @NmUsuario is bound for it.
        If NmUsuario.Trim <> "" Then
            With comando
                .Parameters.Add("@NmUsuario", SqlDbType.VarChar)
                .Parameters("@NmUsuario").Value = NmUsuario
            End With
        End If

        If CdFuncionario <> 0 Then
            With comando
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If

        Try
            Dim leitor As SqlClient.SqlDataReader
            ' The reader is returned without being closed. While it stays open, the connection
            ' cannot run another command unless multiple active result sets are enabled.
            leitor = comando.ExecuteReader
            _consultar = leitor
        Catch ex As SqlException
            ' The SqlException becomes the inner exception of an ExecuteSqlException, whose
            ' message MergeSqlEParametro builds from the command and the error.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CType(comando, Data.IDbCommand), ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Looks up by person code and user code, and a key left at 0 is not bound.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, _
                    ByRef CdPessoaUsuaria As Integer, _
                    ByRef CdUsuario As Integer) As Data.Common.DbDataReader Implements IUsuarioDAL._obter

        Dim comandoSql As String = UsuarioDALSQL._obterSQLSelect(CdPessoaUsuaria, CdUsuario)
        Dim comando As New SqlCommand(comandoSql, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdUsuario <> 0 Then
            With comando
                .Parameters.Add("@CdUsuario", SqlDbType.Int)
                .Parameters("@CdUsuario").Value = CdUsuario
            End With
        End If
        Try
            Dim leitor As SqlClient.SqlDataReader
            leitor = comando.ExecuteReader
            _obter = leitor
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CType(comando, IDbCommand), ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _obterUsuario(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NmUsuario As String, ByRef CdFuncionario As Integer) As Common.DbDataReader Implements IUsuarioDAL._obterUsuario
        Dim comandoSql As String = UsuarioDALSQL._obterUsuarioSQLSelect(CdPessoaUsuaria, NmUsuario, CdFuncionario)
        Dim comando As New SqlCommand(comandoSql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' Unlike _consultar, this check does not trim the name, so a name of only spaces is still
        ' bound as @NmUsuario.
        If NmUsuario <> String.Empty Then
            With comando
                .Parameters.Add("@NmUsuario", SqlDbType.VarChar)
                .Parameters("@NmUsuario").Value = NmUsuario
            End With
        End If

        If CdFuncionario <> 0 Then
            With comando
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If

        Try
            Dim leitor As SqlClient.SqlDataReader
            leitor = comando.ExecuteReader
            ' As in the other methods, the caller owns the returned reader and must close it.
            _obterUsuario = leitor
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CType(comando, IDbCommand), ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

End Class
