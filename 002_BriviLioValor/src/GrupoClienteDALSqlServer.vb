' Runs the GrupoCliente queries and writes on SQL Server behind the IGrupoClienteDAL contract,
' taking SQL text from GrupoClienteDALSQL and executing it on the connection held by the
' BancoDeDados passed in. The select-style methods build a SqlCommand and bind parameters only for
' a nonzero key or a non-blank name. The write methods take a command with predeclared parameters
' from the Comando region and fill its values from a GrupoClienteBO. The checksum methods update
' and validate a per-row or per-table value. Every method rewraps a SqlException as
' ExecuteSqlException, keeping the original as the inner exception.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum


Public Class GrupoClienteDALSqlServer
    Implements IGrupoClienteDAL

#Region "Select"


    ''' <summary>
    ''' Both filters are optional. A zero key or a blank name leaves its parameter off the command,
    ''' so the text from _consultarSQLSelect has to match which parameters get bound. NmGrupoCliente
    ''' defaults to "" and is trimmed before the test, so it must not be Nothing.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdGrupoCliente As Integer = 0, Optional ByVal NmGrupoCliente As String = "") As System.Data.Common.DbDataReader Implements IGrupoClienteDAL._consultar

        Dim Sql As String = GrupoClienteDALSQL._consultarSQLSelect(CdGrupoCliente, NmGrupoCliente)
        Dim Cmd As New SqlCommand(Sql, (CType(BDados.Conexao, SqlConnection)))

        ' For an Integer, Nothing means 0. A key of 0 therefore adds no @CdGrupoCliente, and a key
        ' of 5 binds 5.
        If CdGrupoCliente <> Nothing Then
            With Cmd
                .Parameters.Add("@CdGrupoCliente", SqlDbType.Int)
                .Parameters("@CdGrupoCliente").Value = CdGrupoCliente
            End With
        End If

        ' A whitespace-only name such as "  " counts as absent. A real name is bound untrimmed, so
        ' any surrounding spaces reach the query.
        If NmGrupoCliente.Trim <> "" Then
            With Cmd
                .Parameters.Add("@NmGrupoCliente", SqlDbType.VarChar)
                .Parameters("@NmGrupoCliente").Value = NmGrupoCliente
            End With
        End If

        Try
            Dim DtReader As SqlDataReader
            ' The open reader is handed to the caller, who must close it. While it stays open, the
            ' connection cannot run another command unless the server and connection string allow
            ' multiple active result sets.
            DtReader = Cmd.ExecuteReader()
            _consultar = DtReader
        Catch ex As SqlException
            ' The new message is built from the failing command and the SqlException, and the
            ' SqlException itself goes along as the inner exception.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Single-row lookup by key. It also returns an open reader that the caller must close. A key
    ''' of 0 binds no parameter.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdGrupoCliente As Integer) As System.Data.Common.DbDataReader Implements IGrupoClienteDAL._obter

        Dim Sql As String = GrupoClienteDALSQL._obterSQLSelect(CdGrupoCliente)
        Dim Cmd As New SqlCommand(Sql, (CType(BDados.Conexao, SqlConnection)))

        If CdGrupoCliente <> Nothing Then
            With Cmd
                .Parameters.Add("@CdGrupoCliente", SqlDbType.Int)
                .Parameters("@CdGrupoCliente").Value = CdGrupoCliente
            End With

        End If

        Try
            Dim DtReader As SqlDataReader
            DtReader = Cmd.ExecuteReader()
            _obter = DtReader
        Catch ExecuteSql As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ExecuteSql), ExecuteSql)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


#End Region

#Region "Insert - Update - Delete"


    ''' <summary>
    ''' Every column value comes from the BO. A key of 0 is written as DBNull rather than 0, so the
    ''' INSERT text decides what a null key becomes.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef GrupoClienteBO As GrupoClienteBO) Implements IGrupoClienteDAL._incluir

        Dim CmdInsert As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With GrupoClienteBO
            If .CdGrupoCliente <> Nothing Then
                CmdInsert.Parameters("@Cd_GrupoCliente").Value = .CdGrupoCliente
            Else
                CmdInsert.Parameters("@Cd_GrupoCliente").Value = Convert.DBNull
            End If

            ' IsDBNull is true only when the property holds a DBNull value, so an ordinary value
            ' is passed through unchanged.
            If Not IsDBNull(.IcSincronizado) Then
                CmdInsert.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                CmdInsert.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NmGrupoCliente) Then
                CmdInsert.Parameters("@Nm_GrupoCliente").Value = .NmGrupoCliente
            Else
                CmdInsert.Parameters("@Nm_GrupoCliente").Value = Convert.DBNull
            End If

        End With

        Try
            CmdInsert.ExecuteNonQuery()
        Catch ExecuteSql As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CmdInsert, ExecuteSql), ExecuteSql)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef GrupoClienteBO As GrupoClienteBO) Implements IGrupoClienteDAL._alterar

        Dim CmdUpdate As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With GrupoClienteBO
            If .CdGrupoCliente <> Nothing Then
                CmdUpdate.Parameters("@Cd_GrupoCliente").Value = .CdGrupoCliente
            Else
                CmdUpdate.Parameters("@Cd_GrupoCliente").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                CmdUpdate.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                CmdUpdate.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NmGrupoCliente) Then
                CmdUpdate.Parameters("@Nm_GrupoCliente").Value = .NmGrupoCliente
            Else
                CmdUpdate.Parameters("@Nm_GrupoCliente").Value = Convert.DBNull
            End If

        End With

        Try
            CmdUpdate.ExecuteNonQuery()
        Catch ExecuteSql As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CmdUpdate, ExecuteSql), ExecuteSql)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdGrupoCliente As Integer) Implements IGrupoClienteDAL._excluir

        ' The command is built with @Cd_GrupoCliente declared but empty, and its value is set
        ' here. A key of 0 is bound as 0, not DBNull, unlike the insert and update paths.
        Dim CmdDelete As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdGrupoCliente)
        CmdDelete.Parameters("@Cd_GrupoCliente").Value = CdGrupoCliente

        Try
            CmdDelete.ExecuteNonQuery()
        Catch ExecuteSql As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CmdDelete, ExecuteSql), ExecuteSql)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    ''' <summary>
    ''' Returns True when the scalar result converts to a non-empty string. With no rows,
    ''' ExecuteScalar gives Nothing, and VB compares Nothing as equal to "", so the method returns
    ''' False. A returned 1 becomes "1" and yields True.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdGrupoCliente As Integer) As Boolean Implements IGrupoClienteDAL._existe

        Dim Sql As String = GrupoClienteDALSQL._existeSQLSelect(CdGrupoCliente)
        Dim Cmd As New SqlCommand(Sql, (CType(BDados.Conexao, SqlConnection)))
        Dim Retorno As String

        If CdGrupoCliente <> Nothing Then
            With Cmd
                .Parameters.Add("@CdGrupoCliente", SqlDbType.Int)
                .Parameters("@CdGrupoCliente").Value = CdGrupoCliente
            End With
        End If

        Try
            ' The Object result is converted to String implicitly, so the file depends on Option
            ' Strict being off.
            Retorno = Cmd.ExecuteScalar()
            If Retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ExecuteSql As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ExecuteSql), ExecuteSql)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the single value of the identifier query, converted implicitly to Integer. It takes
    ''' no parameters and depends only on the current table contents.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IGrupoClienteDAL._consultarIdentificador

        Dim Sql As String = GrupoClienteDALSQL._consultarSQLSelectIdentificador()
        Dim Cmd As New SqlCommand(Sql, (CType(BDados.Conexao, SqlConnection)))

        Try
            _consultarIdentificador = Cmd.ExecuteScalar()
        Catch ExecuteSql As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ExecuteSql), ExecuteSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Returns 0 when the stored value is DBNull. A missing row also gives 0, because ExecuteScalar
    ''' returns Nothing, which converts to 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdGrupoCliente As Integer) As Integer Implements IGrupoClienteDAL._obterNoCheckSum
        Dim Sql As String = GrupoClienteDALSQL._obterNoCheckSumSQLSelect(CdGrupoCliente)
        Dim Cmd As New SqlCommand(Sql, (CType(BDados.Conexao, SqlConnection)))

        If CdGrupoCliente <> Nothing Then
            With Cmd
                .Parameters.Add("@CdGrupoCliente", SqlDbType.Int)
                .Parameters("@CdGrupoCliente").Value = CdGrupoCliente
            End With
        End If

        Try
            ' The query runs twice, once for the DBNull test and again for the returned value. A
            ' change to the row between the two runs would be reflected only in the second.
            If IsDBNull(Cmd.ExecuteScalar) Then Return 0
            Return Cmd.ExecuteScalar
        Catch ExecuteSql As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ExecuteSql), ExecuteSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Binds only the key. The statement from _selectUpDateCheckSumDeRegistroPAFSQL works out the
    ''' new checksum for that row itself, and a zero key is sent as DBNull.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef GrupoClienteBO As GrupoClienteBO) Implements IGrupoClienteDAL._atualizarCheckSumDeRegistroPAF
        Dim CmdUpdate As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With GrupoClienteBO
            If .CdGrupoCliente <> Nothing Then
                CmdUpdate.Parameters("@Cd_GrupoCliente").Value = .CdGrupoCliente
            Else
                CmdUpdate.Parameters("@Cd_GrupoCliente").Value = Convert.DBNull
            End If
        End With
        Try
            CmdUpdate.ExecuteNonQuery()
        Catch ExecuteSql As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CmdUpdate, ExecuteSql), ExecuteSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Takes no parameters. It recomputes the table-level checksum in one ExecuteNonQuery.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IGrupoClienteDAL._atualizarCheckSumDeTabelaPAF
        Dim CmdUpdate As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            CmdUpdate.ExecuteNonQuery()
        Catch ExecuteSql As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CmdUpdate, ExecuteSql), ExecuteSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The table counts as valid only when the scalar result equals 0. A result of 3, for example,
    ''' leaves bValid False and returns False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IGrupoClienteDAL._validarCheckSumDeTabelaPAF
        Dim Sql As String = GrupoClienteDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim Cmd As New SqlCommand(Sql, (CType(BDados.Conexao, SqlConnection)))
        Dim bValid As Boolean = False
        Try
            If Cmd.ExecuteScalar = 0 Then
                bValid = True
            End If

            Return bValid

        Catch ExecuteSql As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ExecuteSql), ExecuteSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef GrupoClienteBO As GrupoClienteBO) As Boolean Implements IGrupoClienteDAL._validarCheckSumDeRegistroPAF
        Dim Sql As String = GrupoClienteDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim Cmd As New SqlCommand(Sql, CType(BDados.Conexao, SqlConnection))
        Dim bValid As Boolean

        Cmd.Parameters.Add("@Cd_GrupoCliente", SqlDbType.Int, 10, "Cd_GrupoCliente")

        With GrupoClienteBO
            If .CdGrupoCliente <> Nothing Then
                Cmd.Parameters("@Cd_GrupoCliente").Value = .CdGrupoCliente
            Else
                Cmd.Parameters("@Cd_GrupoCliente").Value = Convert.DBNull
            End If
        End With
        Try
            ' Same rule as the table check. Only a scalar equal to 0 marks the row valid, and any
            ' other number returns False.
            If Cmd.ExecuteScalar = 0 Then
                bValid = True
            End If

            Return bValid

        Catch ExecuteSql As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ExecuteSql), ExecuteSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


#End Region

#Region "Comando"

    ''' <summary>
    ''' Declares the insert parameters with type, size and source column name but no values, which
    ''' _incluir fills afterward. Parameter names here must match the ones used in
    ''' _consultarSQLInsert and the keys used when setting values.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim sql As String = GrupoClienteDALSQL._consultarSQLInsert()
        Dim cmdInsert As New SqlCommand(sql, CType(conexao, SqlConnection))

        With cmdInsert
            .Parameters.Add("@Cd_GrupoCliente", SqlDbType.Int, 10, "Cd_GrupoCliente")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            ' The declared size of 30 limits the VarChar parameter, so a longer name is cut to 30
            ' characters when sent.
            .Parameters.Add("@Nm_GrupoCliente", SqlDbType.VarChar, 30, "Nm_GrupoCliente")
        End With
        Return cmdInsert


    End Function

    ''' <summary>
    ''' Same parameter layout as the insert command. The three names here have to stay in step with
    ''' _alterar and _consultarSQLUpdate.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = GrupoClienteDALSQL._consultarSQLUpdate()
        Dim cmdUpdate As New SqlCommand(sql, CType(conexao, SqlConnection))

        With cmdUpdate
            .Parameters.Add("@Cd_GrupoCliente", SqlDbType.Int, 10, "Cd_GrupoCliente")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_GrupoCliente", SqlDbType.VarChar, 30, "Nm_GrupoCliente")
        End With
        Return cmdUpdate

    End Function

    ''' <summary>
    ''' Declares only the key parameter. The CdGrupoCliente argument is not read here, because
    ''' _excluir assigns the value.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdGrupoCliente As Integer) As Common.DbCommand

        Dim sql As String = GrupoClienteDALSQL._consultarSQLDelete()
        Dim cmdDelete As New SqlCommand(sql, CType(conexao, SqlConnection))
        With cmdDelete
            .Parameters.Add("@Cd_GrupoCliente", SqlDbType.Int, 10, "Cd_GrupoCliente")
        End With
        Return cmdDelete

    End Function

    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim sql As String = GrupoClienteDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim cmdSelectUpDate As New SqlCommand(sql, CType(conexao, SqlConnection))

        With cmdSelectUpDate
            .Parameters.Add("@Cd_GrupoCliente", SqlDbType.Int, 10, "Cd_GrupoCliente")
        End With
        Return cmdSelectUpDate

    End Function

    ''' <summary>
    ''' The table checksum update has no parameters, so the command is returned as built from
    ''' _selectUpDateCheckSumDeTabelaPAFSQL.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim sql As String = GrupoClienteDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim cmdSelectUpDate As New SqlCommand(sql, CType(conexao, SqlConnection))

        Return cmdSelectUpDate

    End Function




#End Region

End Class
