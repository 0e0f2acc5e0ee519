' Implements ITipoResumoVendaEDIDAL on SQL Server. Each public method gets its SQL text from
' TipoResumoVendaEDIDALSQL, builds a SqlCommand on the SqlConnection held in BDados.Conexao, binds
' values and runs it. The lookup methods add a parameter only for the filters that are set.
' Insert, update and delete use commands from the private _consultarComandoIncluir,
' _consultarComandoAtualizar and _consultarComandoExcluir helpers, which declare every parameter
' up front. No method opens, closes or attaches a transaction to the connection, so the caller
' must supply an open one. A SqlException is rethrown as ExecuteSqlException, and other exceptions
' propagate.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Public Class TipoResumoVendaEDIDALSqlServer
    Implements ITipoResumoVendaEDIDAL

#Region "Métodos Gerados"
    ''' <summary>
    ''' Returns an open reader over the rows that match the optional filters. The same two values
    ''' are passed to _consultarSQLSelect, so the placeholders that builder emits and the parameters
    ''' added below must stay in step. The caller owns the returned SqlDataReader and must close it,
    ''' because while it is open the connection cannot run another command unless multiple active
    ''' result sets are enabled.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal DsTipoNaAdministradoraEDI As String = "", Optional ByVal IdAdministradoraCartao As Int32 = 0) As System.Data.Common.DbDataReader Implements ITipoResumoVendaEDIDAL._consultar
        'Obtém a instrução SQL
        Dim sql As String = TipoResumoVendaEDIDALSQL._consultarSQLSelect(DsTipoNaAdministradoraEDI, IdAdministradoraCartao)

        'Define o objeto command
        Dim command As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))

        'Define os parametros
        If DsTipoNaAdministradoraEDI.Trim <> "" Then
            ' A blank or whitespace-only description counts as no filter. For example, "  " trims
            ' to "" and adds no parameter. A Nothing argument throws at Trim before any SQL runs.
            With command
                .Parameters.Add("@DsTipoNaAdministradoraEDI", System.Data.SqlDbType.VarChar)
                .Parameters("@DsTipoNaAdministradoraEDI").Value = DsTipoNaAdministradoraEDI
            End With
        End If
        ' For Int32, Nothing is 0, so this test means the id is non-zero. An id of 0 leaves the id
        ' filter out rather than searching for id 0.
        If IdAdministradoraCartao <> Nothing Then
            With command
                .Parameters.Add("@IdAdministradoraCartao", System.Data.SqlDbType.Int)
                .Parameters("@IdAdministradoraCartao").Value = IdAdministradoraCartao
            End With
        End If


        Try
            'Executa comando SQL
            Dim dr As System.Data.SqlClient.SqlDataReader
            ' ExecuteReader needs the connection to be open already. The reader is returned
            ' without being closed, so the connection stays busy until the caller closes it.
            dr = command.ExecuteReader

            Return dr

        Catch ex As System.Data.SqlClient.SqlException
            ' MergeSqlEParametro receives the command so the wrapped message can carry the SQL
            ' text with its parameter values, and the original SqlException is kept as the inner
            ' exception.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Follows the same flow as _consultar, but both key values are required. The ByRef arguments
    ''' are only read. A key value that is blank or 0 still drops its parameter, so the call relies
    ''' on _obterSQLSelect emitting a matching WHERE clause for that case.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef DsTipoNaAdministradoraEDI As String, ByRef IdAdministradoraCartao As Int32) As System.Data.Common.DbDataReader Implements ITipoResumoVendaEDIDAL._obter
        'Obtém a instrução SQL
        Dim sql As String = TipoResumoVendaEDIDALSQL._obterSQLSelect(DsTipoNaAdministradoraEDI, IdAdministradoraCartao)

        'Define o objeto command
        Dim command As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))

        'Define os parametros
        If DsTipoNaAdministradoraEDI.Trim <> "" Then
            With command
                .Parameters.Add("@DsTipoNaAdministradoraEDI", System.Data.SqlDbType.VarChar)
                .Parameters("@DsTipoNaAdministradoraEDI").Value = DsTipoNaAdministradoraEDI
            End With
        End If
        If IdAdministradoraCartao <> Nothing Then
            With command
                .Parameters.Add("@IdAdministradoraCartao", System.Data.SqlDbType.Int)
                .Parameters("@IdAdministradoraCartao").Value = IdAdministradoraCartao
            End With
        End If


        Try
            'Executa comando SQL
            Dim dr As System.Data.SqlClient.SqlDataReader
            dr = command.ExecuteReader

            Return dr

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Inserts one row from the BO using the fully parameterized command from
    ''' _consultarComandoIncluir. Nulls are mapped per column: the administrator code becomes DBNull
    ''' when it is Nothing or empty, the description becomes an empty string when it is Nothing, and
    ''' an id of 0 becomes DBNull.
    ''' </summary>
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoResumoVendaEDIBO As TipoResumoVendaEDIBO) Implements ITipoResumoVendaEDIDAL._incluir
        'Cria comando a ser executado
        Dim command As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        'Para cada atributo associa o valor do BO com o parâmetro
        With TipoResumoVendaEDIBO
            ' VB string comparison treats "" as equal to Nothing, so an empty code is stored as
            ' NULL, not as an empty string.
            If .DsTipoNaAdministradoraEDI <> Nothing Then
                command.Parameters("@DsTipoNaAdministradoraEDI").Value = .DsTipoNaAdministradoraEDI
            Else
                command.Parameters("@DsTipoNaAdministradoraEDI").Value = DBNull.Value
            End If
            ' IsNot Nothing is a reference test, so an empty description is kept as "" and only a
            ' missing one is replaced. This keeps the column non-null.
            If .DsTipoResumoVendaEDI IsNot Nothing Then
                command.Parameters("@DsTipoResumoVendaEDI").Value = .DsTipoResumoVendaEDI
            Else
                command.Parameters("@DsTipoResumoVendaEDI").Value = String.Empty
            End If
            ' An id of 0 cannot be told apart from an unset id here, so it is written as NULL.
            If .IdAdministradoraCartao <> Nothing Then
                command.Parameters("@IdAdministradoraCartao").Value = .IdAdministradoraCartao
            Else
                command.Parameters("@IdAdministradoraCartao").Value = DBNull.Value
            End If
        End With

        Try
            'Executa comando SQL
            Dim resultado As Int32
            ' The affected-row count is not checked, so the method returns normally whenever the
            ' statement runs without a SQL error.
            resultado = command.ExecuteNonQuery


        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same three parameters and the same null mapping as _incluir. The key columns are
    ''' bound from the BO just like the description, so the BO must carry the key of the row to
    ''' change. An update that matches no row raises no error.
    ''' </summary>
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoResumoVendaEDIBO As TipoResumoVendaEDIBO) Implements ITipoResumoVendaEDIDAL._alterar
        'Cria comando a ser executado
        Dim command As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        'Para cada atributo associa o valor do BO com o parâmetro
        With TipoResumoVendaEDIBO
            If .DsTipoNaAdministradoraEDI <> Nothing Then
                command.Parameters("@DsTipoNaAdministradoraEDI").Value = .DsTipoNaAdministradoraEDI
            Else
                command.Parameters("@DsTipoNaAdministradoraEDI").Value = DBNull.Value
            End If
            If .DsTipoResumoVendaEDI IsNot Nothing Then
                command.Parameters("@DsTipoResumoVendaEDI").Value = .DsTipoResumoVendaEDI
            Else
                command.Parameters("@DsTipoResumoVendaEDI").Value = String.Empty
            End If
            If .IdAdministradoraCartao <> Nothing Then
                command.Parameters("@IdAdministradoraCartao").Value = .IdAdministradoraCartao
            Else
                command.Parameters("@IdAdministradoraCartao").Value = DBNull.Value
            End If
        End With

        Try
            'Executa comando SQL
            Dim resultado As Int32
            resultado = command.ExecuteNonQuery


        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the composite key of administrator code and card-administrator id. Unlike the
    ''' other methods, the values are bound exactly as given: an id of 0 is sent as 0, and the code
    ''' gets no blank check.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef DsTipoNaAdministradoraEDI As String, ByRef IdAdministradoraCartao As Int32) Implements ITipoResumoVendaEDIDAL._excluir
        'Cria comando a ser executado
        Dim command As DbCommand = _consultarComandoExcluir(BDados.Conexao, DsTipoNaAdministradoraEDI, IdAdministradoraCartao)

        'Associa valores com parâmetros do comando
        command.Parameters("@DsTipoNaAdministradoraEDI").Value = DsTipoNaAdministradoraEDI
        command.Parameters("@IdAdministradoraCartao").Value = IdAdministradoraCartao

        Try
            'Executa comando SQL
            Dim resultado As Int32
            resultado = command.ExecuteNonQuery
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the key lookup returns a value. When no row comes back, ExecuteScalar yields
    ''' Nothing, CStr turns it into "", and the result is False. Any non-empty first column gives
    ''' True.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados, ByRef DsTipoNaAdministradoraEDI As String, ByRef IdAdministradoraCartao As Int32) As Boolean Implements ITipoResumoVendaEDIDAL._existe
        'Obtém a instrução SQL
        Dim sql As String = TipoResumoVendaEDIDALSQL._existeSQLSelect(DsTipoNaAdministradoraEDI, IdAdministradoraCartao)

        'Define o objeto command
        Dim command As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))

        'Define os parametros
        If DsTipoNaAdministradoraEDI.Trim <> "" Then
            With command
                .Parameters.Add("@DsTipoNaAdministradoraEDI", System.Data.SqlDbType.VarChar)
                .Parameters("@DsTipoNaAdministradoraEDI").Value = DsTipoNaAdministradoraEDI
            End With
        End If
        If IdAdministradoraCartao <> Nothing Then
            With command
                .Parameters.Add("@IdAdministradoraCartao", System.Data.SqlDbType.Int)
                .Parameters("@IdAdministradoraCartao").Value = IdAdministradoraCartao
            End With
        End If


        Dim resultado As String
        Try
            'Executa comando SQL
            resultado = CStr(command.ExecuteScalar)

            ' For example, a row whose first column holds "X" returns True. A first column that
            ' holds an empty string returns False, even though the row exists.
            If resultado <> String.Empty Then
                Return True
            Else
                Return False
            End If


        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(command, ex), ex)

        Catch ex As Exception

            Throw ex

        End Try
    End Function

    ''' <summary>
    ''' Runs the parameterless identifier query and returns its first column as an Integer. A query
    ''' that returns no rows gives Nothing, which CInt converts to 0.
    ''' </summary>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITipoResumoVendaEDIDAL._consultarIdentificador
        'Obtém a instrução SQL
        Dim sql As String = TipoResumoVendaEDIDALSQL._consultarSQLSelectIdentificador()

        'Define o objeto command
        Dim command As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))

        Try
            'Executa comando SQL
            Return CInt(command.ExecuteScalar)

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the scalar read for the given key. It returns 0 when the value is DBNull, and also
    ''' when no row is found, because CInt of Nothing is 0. The filters follow the same blank and 0
    ''' rules as _consultar.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef DsTipoNaAdministradoraEDI As String, ByRef IdAdministradoraCartao As Int32) As System.Int32 Implements ITipoResumoVendaEDIDAL._obterNoCheckSum
        'Obtém a instrução SQL
        Dim sql As String = TipoResumoVendaEDIDALSQL._obterNoCheckSumSQLSelect(DsTipoNaAdministradoraEDI, IdAdministradoraCartao)

        'Define o objeto command
        Dim command As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))

        'Define os parametros
        If DsTipoNaAdministradoraEDI.Trim <> "" Then
            With command
                .Parameters.Add("@DsTipoNaAdministradoraEDI", System.Data.SqlDbType.VarChar)
                .Parameters("@DsTipoNaAdministradoraEDI").Value = DsTipoNaAdministradoraEDI
            End With
        End If
        If IdAdministradoraCartao <> Nothing Then
            With command
                .Parameters.Add("@IdAdministradoraCartao", System.Data.SqlDbType.Int)
                .Parameters("@IdAdministradoraCartao").Value = IdAdministradoraCartao
            End With
        End If


        ' ExecuteScalar runs twice, once for the DBNull test and once for the value. The query
        ' therefore reaches the server two times, and the returned number comes from the second
        ' run.
        Try
            'Executa comando SQL
            If IsDBNull(command.ExecuteScalar) Then
                Return 0
            Else
                Return CInt(command.ExecuteScalar)
            End If


        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Declares all three parameters with their SQL types and lengths, 4 and 50 characters for the
    ''' text columns, but sets no values, so _incluir must set every value before executing. The
    ''' size 10 on the Int parameter has no effect on a fixed-length type, and the source column
    ''' names matter only when the command is used with a data adapter.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        'Obtém a instrução SQL
        Dim sql As String = TipoResumoVendaEDIDALSQL._consultarSQLInsert()

        'Define o objeto command
        Dim command As New SqlCommand(sql, DirectCast(conexao, SqlConnection))

        'Define os parametros
        command.Parameters.Add("@DsTipoNaAdministradoraEDI", System.Data.SqlDbType.VarChar, 4, "DsTipoNaAdministradoraEDI")
        command.Parameters.Add("@DsTipoResumoVendaEDI", System.Data.SqlDbType.VarChar, 50, "DsTipoResumoVendaEDI")
        command.Parameters.Add("@IdAdministradoraCartao", System.Data.SqlDbType.Int, 10, "IdAdministradoraCartao")

        Return command
    End Function

    ''' <summary>
    ''' Has the same parameter set as the insert command, paired with the SQL from
    ''' _consultarSQLUpdate. The parameter names must match the placeholders in that SQL.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        'Obtém a instrução SQL
        Dim sql As String = TipoResumoVendaEDIDALSQL._consultarSQLUpdate()

        'Define o objeto command
        Dim command As New SqlCommand(sql, DirectCast(conexao, SqlConnection))

        'Define os parametros
        command.Parameters.Add("@DsTipoNaAdministradoraEDI", System.Data.SqlDbType.VarChar, 4, "DsTipoNaAdministradoraEDI")
        command.Parameters.Add("@DsTipoResumoVendaEDI", System.Data.SqlDbType.VarChar, 50, "DsTipoResumoVendaEDI")
        command.Parameters.Add("@IdAdministradoraCartao", System.Data.SqlDbType.Int, 10, "IdAdministradoraCartao")

        Return command
    End Function

    ''' <summary>
    ''' Declares only the two key parameters. The key arguments are not read here, and _excluir
    ''' assigns their values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef DsTipoNaAdministradoraEDI As String, ByRef IdAdministradoraCartao As Int32) As DbCommand
        'Obtém a instrução SQL
        Dim sql As String = TipoResumoVendaEDIDALSQL._consultarSQLDelete()

        'Define o objeto command
        Dim command As New SqlCommand(sql, DirectCast(conexao, SqlConnection))

        'Define os parametros
        command.Parameters.Add("@DsTipoNaAdministradoraEDI", System.Data.SqlDbType.VarChar, 4, "DsTipoNaAdministradoraEDI")
        command.Parameters.Add("@IdAdministradoraCartao", System.Data.SqlDbType.Int, 10, "IdAdministradoraCartao")
        Return command
    End Function
End Class
