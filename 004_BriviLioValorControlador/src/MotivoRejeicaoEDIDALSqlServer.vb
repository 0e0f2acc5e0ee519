' Runs the SQL Server reads and writes for rejection-reason records. Each method takes its SQL
' text from MotivoRejeicaoEDIDALSQL and binds it to the connection held by the BancoDeDados
' argument. It then adds parameters and executes the command. Reads hand back a live data reader,
' while writes fill a freshly built parameterised command from MotivoRejeicaoEDIBO and run it with
' ExecuteNonQuery. Every method turns a SqlException into an ExecuteSqlException carrying the
' command text merged with its parameters, and passes any other exception on. The connection must
' already be open, because nothing here opens or closes it.
Imports System.Data.SqlClient

Public Class MotivoRejeicaoEDIDALSqlServer
    Implements IMotivoRejeicaoEDIDAL

#Region "+ Membros de IMotivoRejeicaoEDIDAL"

    Private Function _consultar(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, Optional ByVal DsMotivoRejeicao As String = "", Optional ByVal IdMotivoRejeicao As Integer = 0) As Common.DbDataReader Implements IMotivoRejeicaoEDIDAL._consultar
        Dim SQLSelect As String = MotivoRejeicaoEDIDALSQL._consultarSQLSelect(DsMotivoRejeicao, IdMotivoRejeicao)

        ' The cast needs BDados.Conexao to be a SqlConnection; any other DbConnection fails here
        ' with an InvalidCastException.
        Dim comando As New SqlCommand(SQLSelect, CType(BDados.Conexao, SqlConnection))

        ' + SQL de FILTROS MotivoRejeicao
        If DsMotivoRejeicao.Trim() <> "" Then

            With comando

                .Parameters.Add("@DsMotivoRejeicao", SqlDbType.VarChar)
                .Parameters("@DsMotivoRejeicao").Value = DsMotivoRejeicao

            End With

        End If

        If IdMotivoRejeicao <> 0 Then

            With comando

                .Parameters.Add("@IdMotivoRejeicao", SqlDbType.Int)
                .Parameters("@IdMotivoRejeicao").Value = IdMotivoRejeicao

            End With

        End If

        Try

            Dim reader As SqlDataReader
            ' The reader is returned open and still tied to the connection. The caller must read
            ' and close it before the same connection can run another command, unless the
            ' connection allows multiple active result sets.
            reader = comando.ExecuteReader

            Return reader

        Catch oExcecao As Data.SqlClient.SqlException
            ' The wrapper message holds the SQL text merged with the parameter values, and the
            ' original SqlException stays as the inner exception.
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, oExcecao), oExcecao)
        Catch oExcecao As Exception
            Throw oExcecao
        End Try

    End Function

    ''' <summary>
    ''' Reads with a fixed query and no parameters; the caller owns the returned open reader, as in
    ''' _consultar.
    ''' </summary>
    Private Function _obter(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados) As Common.DbDataReader Implements IMotivoRejeicaoEDIDAL._obter

        Dim SQLSelect As String = MotivoRejeicaoEDIDALSQL._obterSQLSelect()

        Dim comando As New SqlCommand(SQLSelect, CType(BDados.Conexao, SqlConnection))

        Try

            Dim reader As SqlDataReader
            reader = comando.ExecuteReader

            Return reader

        Catch oExcecao As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, oExcecao), oExcecao)
        Catch oExcecao As Exception
            Throw oExcecao
        End Try

    End Function

    ''' <summary>
    ''' Fills the insert command from the business object and runs it. A Nothing description is
    ''' stored as an empty string, not as NULL.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef MotivoRejeicaoEDIBO As BriviLio.Valor.Controlador.MotivoRejeicaoEDIBO) Implements IMotivoRejeicaoEDIDAL._incluir

        ' The command is built fresh on each call with both parameters already declared, so only
        ' their values are set here.
        Dim comando As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With MotivoRejeicaoEDIBO

            If Not .DsMotivoRejeicao Is Nothing Then
                comando.Parameters("@DsMotivoRejeicao").Value = .DsMotivoRejeicao
            Else
                comando.Parameters("@DsMotivoRejeicao").Value = String.Empty
            End If
            If Not IsDBNull(.IdMotivoRejeicao) Then
                comando.Parameters("@IdMotivoRejeicao").Value = .IdMotivoRejeicao
            Else
                comando.Parameters("@IdMotivoRejeicao").Value = DBNull.Value
            End If

        End With

        Try
            ' The row count from ExecuteNonQuery is not checked, so a statement that touches no
            ' row raises no error here.
            comando.ExecuteNonQuery()
        Catch oExcecao As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, oExcecao), oExcecao)
        Catch oExcecao As Exception
            Throw oExcecao
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same value mapping as _incluir, but runs the update text. The two parameter values
    ''' set here are the only input that text receives from this code.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef MotivoRejeicaoEDIBO As BriviLio.Valor.Controlador.MotivoRejeicaoEDIBO) Implements IMotivoRejeicaoEDIDAL._alterar

        Dim comando As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With MotivoRejeicaoEDIBO

            If Not .DsMotivoRejeicao Is Nothing Then
                comando.Parameters("@DsMotivoRejeicao").Value = .DsMotivoRejeicao
            Else
                comando.Parameters("@DsMotivoRejeicao").Value = String.Empty
            End If
            If Not IsDBNull(.IdMotivoRejeicao) Then
                comando.Parameters("@IdMotivoRejeicao").Value = .IdMotivoRejeicao
            Else
                comando.Parameters("@IdMotivoRejeicao").Value = DBNull.Value
            End If

        End With

        Try
            comando.ExecuteNonQuery()
        Catch oExcecao As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, oExcecao), oExcecao)
        Catch oExcecao As Exception
            Throw oExcecao
        End Try

    End Sub

    ''' <summary>
    ''' Runs the delete text with no parameters, so the rows it removes depend only on that SQL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados) Implements IMotivoRejeicaoEDIDAL._excluir

        Dim comando As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao)

        Try
            comando.ExecuteNonQuery()
        Catch oExcecao As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, oExcecao), oExcecao)
        Catch oExcecao As Exception
            Throw oExcecao
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when the query yields a non-empty scalar. When no row comes back, ExecuteScalar
    ''' gives Nothing, which Visual Basic compares as equal to String.Empty, so the result is False.
    ''' </summary>
    Private Function _existe(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados) As Boolean Implements IMotivoRejeicaoEDIDAL._existe
        Dim SQLSelect As String = MotivoRejeicaoEDIDALSQL._existeSQLSelect()

        Dim comando As New SqlCommand(SQLSelect, CType(BDados.Conexao, SqlConnection))

        Try
            ' The Object from ExecuteScalar is converted to String implicitly before the
            ' comparison.
            Dim resultado As String = comando.ExecuteScalar()

            If resultado <> String.Empty Then Return True

            Return False

        Catch oExcecao As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, oExcecao), oExcecao)
        Catch oExcecao As Exception
            Throw oExcecao
        End Try
    End Function

    ''' <summary>
    ''' The scalar from the identifier query is converted implicitly to Integer on return.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados) As Integer Implements IMotivoRejeicaoEDIDAL._consultarIdentificador

        Dim SQLSelect As String = MotivoRejeicaoEDIDALSQL._consultarSQLSelectIdentificador()

        Dim comando As New SqlCommand(SQLSelect, CType(BDados.Conexao, SqlConnection))

        Try

            Return comando.ExecuteScalar()

        Catch oExcecao As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, oExcecao), oExcecao)
        Catch oExcecao As Exception
            Throw oExcecao
        End Try

    End Function

    ''' <summary>
    ''' Returns 0 when the checksum query yields DBNull, and otherwise returns the scalar converted
    ''' to Integer.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados) As Integer Implements IMotivoRejeicaoEDIDAL._obterNoCheckSum
        Dim SQLSelect As String = MotivoRejeicaoEDIDALSQL._obterNoCheckSumSQLSelect()
        Dim comando As New SqlCommand(SQLSelect, CType(BDados.Conexao, SqlConnection))

        Try

            ' ExecuteScalar runs here and again on the return line. When the first result is not
            ' DBNull, the query is therefore sent to the server twice.
            If IsDBNull(comando.ExecuteScalar()) Then
                Return 0
            End If

            Return comando.ExecuteScalar()
        Catch oExcecao As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, oExcecao), oExcecao)
        Catch oExcecao As Exception
            Throw oExcecao
        End Try
    End Function

#End Region

#Region "+ Membros de Acesso a Dados"

    ''' <summary>
    ''' Prepares the insert command with both parameters declared, each mapped to its source column
    ''' name; _incluir then sets their values by name.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim SQLInsert As String = _
                        MotivoRejeicaoEDIDALSQL._consultarSQLInsert()

        Dim comando As New SqlCommand(SQLInsert, conexao)

        ' With a size of 30, descriptions longer than 30 characters are cut to 30 when sent. For
        ' an Int parameter the size has no effect.
        comando.Parameters.Add("@DsMotivoRejeicao", SqlDbType.VarChar, 30, "DsMotivoRejeicao")
        comando.Parameters.Add("@IdMotivoRejeicao", SqlDbType.Int, 10, "IdMotivoRejeicao")

        Return comando

    End Function

    ''' <summary>
    ''' Declares the same two parameters as the insert command. _alterar indexes both by name, so a
    ''' name missing here makes _alterar fail when it sets that value.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim SQLUpdate As String = _
                        MotivoRejeicaoEDIDALSQL._consultarSQLUpdate()

        Dim comando As New SqlCommand(SQLUpdate, conexao)

        comando.Parameters.Add("@DsMotivoRejeicao", SqlDbType.VarChar, 30, "DsMotivoRejeicao")
        comando.Parameters.Add("@IdMotivoRejeicao", SqlDbType.Int, 10, "IdMotivoRejeicao")

        Return comando

    End Function

    ''' <summary>
    ''' The delete command is built with no parameters.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim SQLDelete As String = _
                        MotivoRejeicaoEDIDALSQL._consultarSQLDelete()

        Dim comando As New SqlCommand(SQLDelete, conexao)

        Return comando

    End Function

#End Region

End Class
