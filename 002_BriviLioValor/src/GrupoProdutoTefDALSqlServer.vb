' Reads and writes, on SQL Server, records made of an integer code and a name, taking the
' connection from a BancoDeDados and the SQL text from GrupoProdutoTefDALSQL. Queries return an
' open DbDataReader or a scalar. Insert, update and delete first get a command from a private
' builder at the bottom, which declares the parameters, and then set the values from a
' GrupoProdutoTefBO or a code. Each SqlException raised while executing is rewrapped as
' ExecuteSqlException, carrying text from ParaString.MergeSqlEParametro. Queries bind
' @CdGrupoProdutoTef, while the write commands use @Cd_GrupoProdutoTef and @Nm_GrupoProdutoTef.
Imports System.Data.SqlClient

Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Classe GrupoProdutoTefDALSqlServer
''' </summary>
Public Class GrupoProdutoTefDALSqlServer
    Implements IGrupoProdutoTefDAL

    ''' <summary>
    ''' metodo interno para consultar o objeto GrupoProduto na base de dados
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdGrupoProdutoTef As Int32 = 0) As System.Data.Common.DbDataReader Implements IGrupoProdutoTefDAL._consultar
        ' The code goes to the SQL builder as well as being bound below, so the text built for 0
        ' and for a real code may differ; with 0 no parameter is added and the command runs with
        ' no parameters at all.
        Dim strSQL As String = GrupoProdutoTefDALSQL._consultarSQLSelect(CdGrupoProdutoTef)

        Dim cmmConsultas As SqlClient.SqlCommand
        cmmConsultas = New SqlClient.SqlCommand(strSQL, BDados.Conexao)
        If CdGrupoProdutoTef <> 0 Then
            With cmmConsultas
                .Parameters.Add("@CdGrupoProdutoTef", System.Data.SqlDbType.Int)
                .Parameters("@CdGrupoProdutoTef").Value = CdGrupoProdutoTef
            End With
        End If

        Try
            ' The reader stays open on the shared connection from BDados and is the caller's to
            ' read and close.
            Return cmmConsultas.ExecuteReader
        Catch err As SqlException
            ' Only SqlException is converted: the message merges the command with the server
            ' error, so the failing SQL and its parameters travel with the error, and the original
            ' exception is kept as the inner exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmmConsultas, err), err)
        Catch err As Exception
            Throw err
        End Try
    End Function

    ''' <summary>
    ''' metodo interno para consultar o objeto GrupoProduto na base de dados pelo ID
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdGrupoProdutoTef as Integer) As System.Data.Common.DbDataReader Implements IGrupoProdutoTefDAL._obter
        ' Same flow as _consultar but with the by-code SQL text; a code of 0 binds no parameter.
        Dim strSQL As String = GrupoProdutoTefDALSQL._obterSQLSelect(CdGrupoProdutoTef)

        Dim cmmConsultas As SqlClient.SqlCommand
        cmmConsultas = New SqlClient.SqlCommand(strSQL, BDados.Conexao)
        If CdGrupoProdutoTef <> 0 Then
            With cmmConsultas
                .Parameters.Add("@CdGrupoProdutoTef", System.Data.SqlDbType.Int)
                .Parameters("@CdGrupoProdutoTef").Value = CdGrupoProdutoTef
            End With
        End If

        Try
            Return cmmConsultas.ExecuteReader
        Catch err As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmmConsultas, err), err)
        Catch err As Exception
            Throw err
        End Try
    End Function

    ''' <summary>
    ''' metodo interno para incluir o objeto GrupoProduto na base de dados
    ''' </summary>
    Private Sub _incluir(ByRef bdados As BancoDeDados, ByRef GrupoProdutoTefBO As GrupoProdutoTefBO) Implements IGrupoProdutoTefDAL._incluir
        ' The builder only declares @Cd_GrupoProdutoTef and @Nm_GrupoProdutoTef, so their values
        ' must be set here by those exact names before execution.
        Dim cmd As System.Data.Common.DbCommand = _consultarComandoIncluir(bdados.Conexao)

        With GrupoProdutoTefBO
            ' A code of 0 is treated as no code and sent as NULL; for example CdGrupoProdutoTef =
            ' 0 with NmGrupoProdutoTef = Nothing sends @Cd_GrupoProdutoTef = NULL and
            ' @Nm_GrupoProdutoTef = ''.
            If Not .CdGrupoProdutoTef = 0 Then
                cmd.Parameters("@Cd_GrupoProdutoTef").Value = .CdGrupoProdutoTef
            Else
                cmd.Parameters("@Cd_GrupoProdutoTef").Value = DBNull.Value
            End If
            If Not .NmGrupoProdutoTef Is Nothing Then
                cmd.Parameters("@Nm_GrupoProdutoTef").Value = .NmGrupoProdutoTef
            Else
                cmd.Parameters("@Nm_GrupoProdutoTef").Value = String.Empty
            End If
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch err As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, err), err)
        Catch err As Exception
            Throw err
        End Try
    End Sub

    ''' <summary>
    ''' metodo interno para alterar o objeto GrupoProduto na base de dados
    ''' </summary>
    Private Sub _alterar(ByRef bdados As BancoDeDados, ByRef GrupoProdutoTefBO As GrupoProdutoTefBO) Implements IGrupoProdutoTefDAL._alterar
        Dim cmd As System.Data.Common.DbCommand = _consultarComandoAtualizar(bdados.Conexao)

        With GrupoProdutoTefBO
            ' Same mapping as _incluir: 0 becomes NULL and a missing name becomes an empty string,
            ' so the key parameter of the update is NULL whenever the object carries code 0.
            If Not .CdGrupoProdutoTef = 0 Then
                cmd.Parameters("@Cd_GrupoProdutoTef").Value = .CdGrupoProdutoTef
            Else
                cmd.Parameters("@Cd_GrupoProdutoTef").Value = DBNull.Value
            End If
            If Not .NmGrupoProdutoTef Is Nothing Then
                cmd.Parameters("@Nm_GrupoProdutoTef").Value = .NmGrupoProdutoTef
            Else
                cmd.Parameters("@Nm_GrupoProdutoTef").Value = String.Empty
            End If
        End With

        Try
            ' The affected-row count from ExecuteNonQuery is discarded, so an update that matches
            ' no row finishes without an error.
            cmd.ExecuteNonQuery()
        Catch err As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, err), err)
        Catch err As Exception
            Throw err
        End Try
    End Sub

    ''' <summary>
    ''' metodo interno para excluir o objeto GrupoProduto na base de dados
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdGrupoProdutoTef as Integer) Implements IGrupoProdutoTefDAL._excluir
        ' The code passed to the builder is not bound there; its value is assigned on the next
        ' line, once the parameter exists.
        Dim cmd As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdGrupoProdutoTef)

        cmd.Parameters("@Cd_GrupoProdutoTef").Value = CdGrupoProdutoTef

        Try
            cmd.ExecuteNonQuery()
        Catch err As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, err), err)
        Catch err As Exception
            Throw err
        End Try
    End Sub

    ''' <summary>
    ''' metodo interno para determinar a existencia do objeto GrupoProduto na base de dados
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdGrupoProdutoTef as Integer) As Boolean Implements IGrupoProdutoTefDAL._existe

        ' The existence check follows the query pattern, binding @CdGrupoProdutoTef only for a
        ' nonzero code.
        Dim strSQL As String = GrupoProdutoTefDALSQL._existeSQLSelect(CdGrupoProdutoTef)

        Dim cmmConsultas As SqlClient.SqlCommand
        cmmConsultas = New SqlClient.SqlCommand(strSQL, BDados.Conexao)
        If CdGrupoProdutoTef <> 0 Then
            With cmmConsultas
                .Parameters.Add("@CdGrupoProdutoTef", System.Data.SqlDbType.Int)
                .Parameters("@CdGrupoProdutoTef").Value = CdGrupoProdutoTef
            End With
        End If

        Dim resultado As String
        Try
            ' ExecuteScalar yields the first column of the first row; with no row it yields
            ' Nothing, which VB string comparison treats as equal to "", so a missing record
            ' returns False and any non-empty value returns True.
            resultado = cmmConsultas.ExecuteScalar
            If Not resultado = "" Then Return True

            Return False
        Catch err As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmmConsultas, err), err)
        Catch err As Exception
            Throw err
        End Try
    End Function

    ''' <summary>
    ''' metodo interno para consultar o identificador do objeto GrupoProduto na base de dados
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IGrupoProdutoTefDAL._consultarIdentificador
        Dim strSQL As String = GrupoProdutoTefDALSQL._consultarSQLSelectIdentificador()

        Dim cmmConsultas As SqlClient.SqlCommand
        cmmConsultas = New SqlClient.SqlCommand(strSQL, BDados.Conexao)

        Try
            ' The scalar is converted implicitly to Integer on return; when there is no row,
            ' Nothing converts to 0.
            Return cmmConsultas.ExecuteScalar
        Catch err As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmmConsultas, err), err)
        Catch err As Exception
            Throw err
        End Try

    End Function

    ''' <summary>
    ''' metodo interno para consultar o NMCHECKSUM do objeto GrupoProduto na base de dados
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdGrupoProdutoTef As Integer) As Integer Implements IGrupoProdutoTefDAL._obterNoCheckSum
        Dim strSQL As String = GrupoProdutoTefDALSQL._obterNoCheckSumSQLSelect(CdGrupoProdutoTef)

        Dim cmmConsultas As SqlClient.SqlCommand
        cmmConsultas = New SqlClient.SqlCommand(strSQL, BDados.Conexao)
        If Not CdGrupoProdutoTef = 0 Then
            With cmmConsultas
                .Parameters.Add("@CdGrupoProdutoTef", System.Data.SqlDbType.Int)
                .Parameters("@CdGrupoProdutoTef").Value = CdGrupoProdutoTef
            End With
        End If

        Try
            ' The query runs twice, once to test for NULL, which maps to 0, and again to fetch the
            ' value. For a stored checksum of 12345 the first call is not DBNull and the second
            ' returns 12345; with no row both calls give Nothing, which converts to 0.
            If IsDBNull(cmmConsultas.ExecuteScalar) Then
                Return 0
            Else
                Return cmmConsultas.ExecuteScalar
            End If
        Catch err As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmmConsultas, err), err)
        Catch err As Exception
            Throw err
        End Try

    End Function

    ''' <summary>
    ''' Builds the insert command with typed parameters (Int with size 10, VarChar with size 50),
    ''' each with a source column named like the parameter without the @; the values are left unset
    ''' for _incluir to fill.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim strSQL As String = GrupoProdutoTefDALSQL._consultarSQLInsert()
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, conexao)

        'Parâmetro oculto
   cmd.Parameters.Add("@Cd_GrupoProdutoTef", System.Data.SqlDbType.Int , 10, "Cd_GrupoProdutoTef")
cmd.Parameters.Add("@Nm_GrupoProdutoTef", System.Data.SqlDbType.VarChar , 50, "Nm_GrupoProdutoTef")


        Return cmd

    End Function

    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim strSQL As String = GrupoProdutoTefDALSQL._consultarSQLUpdate()
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, conexao)

        'Parâmetro oculto
   cmd.Parameters.Add("@Cd_GrupoProdutoTef", System.Data.SqlDbType.Int, 10, "Cd_GrupoProdutoTef")
' The names and sizes must stay in step with _consultarComandoIncluir and with the names _alterar
' assigns, since every value is set by parameter name.
cmd.Parameters.Add("@Nm_GrupoProdutoTef", System.Data.SqlDbType.VarChar, 50, "Nm_GrupoProdutoTef")


        Return cmd

    End Function

    ''' <summary>
    ''' Declares only the key parameter, whose value _excluir assigns after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdGrupoProdutoTef as Integer) As System.Data.Common.DbCommand
        Dim strSQL As String = GrupoProdutoTefDALSQL._consultarSQLDelete()
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, conexao)

cmd.Parameters.Add("@Cd_GrupoProdutoTef", System.Data.SqlDbType.Int, 10, "Cd_GrupoProdutoTef")

        Return cmd

    End Function
End Class
