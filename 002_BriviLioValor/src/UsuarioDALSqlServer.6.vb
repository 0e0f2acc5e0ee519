' Builds SQL Server commands for the user data-access class by pairing SQL text from UsuarioDALSQL
' with parameter definitions; nothing here runs a command or assigns parameter values.
Imports BriviLio.Valor.Comum
Imports System.Data.Common

Partial Public Class UsuarioDALSqlServer
    Implements IUsuarioDAL


#Region "Métodos privados"

    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Int32, ByRef CdUsuario As Int32) As DbCommand

        Dim SQL As String = UsuarioDALSQL._consultarSQLDelete
        ' The connection goes to the SqlClient constructor, so it must really be a SqlConnection
        ' at run time.
        Dim comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(SQL, conexao)

        ' Each parameter gets only a name, integer type, size and source column; the source column
        ' lets a data adapter copy the value from the matching DataRow column.
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_Usuario", SqlDbType.Int, 10, "Cd_Usuario")
        Return comando

    End Function

    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = UsuarioDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(SQL, conexao)

        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_Usuario", SqlDbType.Int, 10, "Cd_Usuario")
        Return comando
    End Function

    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = UsuarioDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        ' This command gets no parameters, so its SQL text must need none.
        Dim comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(SQL, conexao)

        Return comando
    End Function


#End Region

End Class
