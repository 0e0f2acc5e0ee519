' Runs data access for group-of-receipt-type records against SQL Server: each method takes its SQL
' text from GrupoTipoRecebimentoDALSQL, builds a SqlCommand on the connection held by the
' BancoDeDados passed in, binds typed parameters, and runs it as a reader, a scalar or a
' non-query. The insert, update, delete and checksum-update paths first get a command from a
' private factory that declares the parameters, then fill their values by name. Reader-returning
' methods hand the still-open reader to the caller. Every SqlException is wrapped in
' ExecuteSqlException carrying the command text merged with its parameters; other exceptions are
' rethrown.
Imports BriviLio.Valor.Comum
Imports System.Data.SqlClient


''' <summary>
''' Holds no fields, so each call builds a new command and all connection state belongs to the
''' BancoDeDados the caller passes in.
''' </summary>
Public Class GrupoTipoRecebimentoDALSqlServer
    Implements IGrupoTipoRecebimentoDAL


    ''' <summary>
    ''' Returns the open reader without closing it, so the caller owns it and must close it before
    ''' running other work that needs the same connection.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdGrupoTipoRecebimento As Integer = 0) As System.Data.Common.DbDataReader Implements IGrupoTipoRecebimentoDAL._consultar
        Dim Sql As String = GrupoTipoRecebimentoDALSQL._consultarSQLSelect(CdGrupoTipoRecebimento)
        Dim com As New SqlCommand(Sql, DirectCast(BDados.Conexao, SqlConnection))

        ' The SQL text was built from the same code, so both sides must agree: with code 5,
        ' @CdGrupoTipoRecebimento is bound to 5, but with 0 no parameter is added and the
        ' generated SQL must not refer to it.
        If CdGrupoTipoRecebimento <> 0 Then


            With com
                .Parameters.Add("@CdGrupoTipoRecebimento", SqlDbType.Int)
                .Parameters("@CdGrupoTipoRecebimento").Value = CdGrupoTipoRecebimento


            End With


        End If

        Try

            Return com.ExecuteReader

        Catch ex As SqlException
            ' Merging the command text and parameter values into the message shows exactly which
            ' statement and values the server rejected.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(com, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Binds parameters the same way as _consultar but takes its SQL from _obterSQLSelect; the
    ''' ByRef code is only read, never written back.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdGrupoTipoRecebimento As Integer) As System.Data.Common.DbDataReader Implements IGrupoTipoRecebimentoDAL._obter
        Dim Sql As String = GrupoTipoRecebimentoDALSQL._obterSQLSelect(CdGrupoTipoRecebimento)
        Dim com As New SqlCommand(Sql, DirectCast(BDados.Conexao, SqlConnection))

        ' A zero code adds no parameter, so the SQL from _obterSQLSelect must not expect one in
        ' that case.
        If CdGrupoTipoRecebimento <> 0 Then


            With com
                .Parameters.Add("@CdGrupoTipoRecebimento", SqlDbType.Int)
                .Parameters("@CdGrupoTipoRecebimento").Value = CdGrupoTipoRecebimento


            End With

        End If

        Try
            Return com.ExecuteReader

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(com, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef GrupoTipoRecebimentoBO As GrupoTipoRecebimentoBO) Implements IGrupoTipoRecebimentoDAL._incluir
        Dim Com As System.Data.Common.DbCommand = Me._consultarComandoIncluir(BDados.Conexao)
        With GrupoTipoRecebimentoBO
            ' A code of 0 is sent as NULL rather than as 0, so the insert statement receives NULL
            ' for the key whenever the object has no code yet.
            If GrupoTipoRecebimentoBO.CdGrupoTipoRecebimento <> 0 Then
                Com.Parameters("@Cd_GrupoTipoRecebimento").Value = GrupoTipoRecebimentoBO.CdGrupoTipoRecebimento
            Else
                Com.Parameters("@Cd_GrupoTipoRecebimento").Value = Convert.DBNull
            End If
            ' A Nothing description becomes NULL; a non-empty string longer than 30 characters is
            ' cut to the parameter size declared in the factory.
            If GrupoTipoRecebimentoBO.DsGrupoTipoRecebimento IsNot Nothing Then
                Com.Parameters("@Ds_GrupoTipoRecebimento").Value = GrupoTipoRecebimentoBO.DsGrupoTipoRecebimento
            Else
                Com.Parameters("@Ds_GrupoTipoRecebimento").Value = Convert.DBNull
            End If
            ' NULL is sent only when the property actually holds DBNull.Value; any other value is
            ' passed through unchanged.
            If Not IsDBNull(GrupoTipoRecebimentoBO.IcSincronizado) Then
                Com.Parameters("@Ic_Sincronizado").Value = GrupoTipoRecebimentoBO.IcSincronizado
            Else
                Com.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

        End With
        Try
            Com.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Com, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Fills the update command with exactly the same rules as _incluir: code 0 and a Nothing
    ''' description become NULL.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef GrupoTipoRecebimentoBO As GrupoTipoRecebimentoBO) Implements IGrupoTipoRecebimentoDAL._alterar
        Dim Com As System.Data.Common.DbCommand = Me._consultarComandoAtualizar(BDados.Conexao)
        With GrupoTipoRecebimentoBO
            If GrupoTipoRecebimentoBO.CdGrupoTipoRecebimento <> 0 Then
                Com.Parameters("@Cd_GrupoTipoRecebimento").Value = GrupoTipoRecebimentoBO.CdGrupoTipoRecebimento
            Else
                Com.Parameters("@Cd_GrupoTipoRecebimento").Value = Convert.DBNull
            End If
            If GrupoTipoRecebimentoBO.DsGrupoTipoRecebimento IsNot Nothing Then
                Com.Parameters("@Ds_GrupoTipoRecebimento").Value = GrupoTipoRecebimentoBO.DsGrupoTipoRecebimento
            Else
                Com.Parameters("@Ds_GrupoTipoRecebimento").Value = Convert.DBNull
            End If
            If Not IsDBNull(GrupoTipoRecebimentoBO.IcSincronizado) Then
                Com.Parameters("@Ic_Sincronizado").Value = GrupoTipoRecebimentoBO.IcSincronizado
            Else
                Com.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

        End With
        Try
            Com.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Com, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Unlike the insert and update paths, the code is assigned even when it is 0, so a zero code
    ''' is sent as the value 0, not NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdGrupoTipoRecebimento As Integer) Implements IGrupoTipoRecebimentoDAL._excluir
        Dim Com As System.Data.Common.DbCommand = Me._consultarComandoExcluir(BDados.Conexao, CdGrupoTipoRecebimento)
        Com.Parameters("@Cd_GrupoTipoRecebimento").Value = CdGrupoTipoRecebimento
        Try
            Com.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Com, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Uses only whether the first column of the first row comes back non-empty as the answer.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdGrupoTipoRecebimento As Integer) As Boolean Implements IGrupoTipoRecebimentoDAL._existe
        Dim Sql As String = GrupoTipoRecebimentoDALSQL._existeSQLSelect(CdGrupoTipoRecebimento)
        Dim Com As New SqlCommand(Sql, DirectCast(BDados.Conexao, SqlConnection))

        If CdGrupoTipoRecebimento <> 0 Then
            With Com
                .Parameters.Add("@CdGrupoTipoRecebimento", SqlDbType.Int)
                .Parameters("@CdGrupoTipoRecebimento").Value = CdGrupoTipoRecebimento
            End With
        End If
        Try
            Dim Resultado As String
            Resultado = CStr(Com.ExecuteScalar)
            ' With no rows ExecuteScalar gives Nothing, CStr keeps it Nothing, and VB string
            ' comparison treats Nothing as equal to String.Empty, so the result is False; a
            ' returned value such as 7 becomes "7" and gives True.
            If Resultado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Com, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Takes no parameters; the scalar from _consultarSQLSelectIdentificador is converted with CInt
    ''' and returned as is.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IGrupoTipoRecebimentoDAL._consultarIdentificador
        Dim Sql As String = GrupoTipoRecebimentoDALSQL._consultarSQLSelectIdentificador
        Dim Com As New SqlCommand(Sql, DirectCast(BDados.Conexao, SqlConnection))
        Try
            Return CInt(Com.ExecuteScalar)
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Com, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored checksum for one record, with 0 standing in for a NULL result.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdGrupoTipoRecebimento As Integer) As Integer Implements IGrupoTipoRecebimentoDAL._obterNoCheckSum
        Dim Sql As String = GrupoTipoRecebimentoDALSQL._obterNoCheckSumSQLSelect(CdGrupoTipoRecebimento)
        Dim Com As New SqlCommand(Sql, DirectCast(BDados.Conexao, SqlConnection))

        If CdGrupoTipoRecebimento <> 0 Then
            With Com
                .Parameters.Add("@CdGrupoTipoRecebimento", SqlDbType.Int)
                .Parameters("@CdGrupoTipoRecebimento").Value = CdGrupoTipoRecebimento
            End With
        End If
        Try
            ' The first execution only tests for DBNull; when the value is not NULL the query runs
            ' a second time and that second result is converted to Integer.
            If IsDBNull(Com.ExecuteScalar) Then
                Return 0
            Else
                Return CType(Com.ExecuteScalar, Integer)
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Com, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Updates the checksum of one record; the command comes from
    ''' _obterComandoCheckSumDeRegistroPAF, and a code of 0 is sent as NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef GrupoTipoRecebimentoBO As GrupoTipoRecebimentoBO) Implements IGrupoTipoRecebimentoDAL._atualizarCheckSumDeRegistroPAF
        Dim Com As System.Data.Common.DbCommand = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With GrupoTipoRecebimentoBO
            If GrupoTipoRecebimentoBO.CdGrupoTipoRecebimento <> 0 Then
                Com.Parameters("@Cd_GrupoTipoRecebimento").Value = GrupoTipoRecebimentoBO.CdGrupoTipoRecebimento
            Else
                Com.Parameters("@Cd_GrupoTipoRecebimento").Value = Convert.DBNull
            End If
        End With
        Try
            Com.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Com, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates the table-level checksum; the command needs no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IGrupoTipoRecebimentoDAL._atualizarCheckSumDeTabelaPAF
        Dim Com As System.Data.Common.DbCommand = Me._obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            Com.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Com, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IGrupoTipoRecebimentoDAL._validarCheckSumDeTabelaPAF
        Dim Sql As String = GrupoTipoRecebimentoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim Com As New SqlCommand(Sql, DirectCast(BDados.Conexao, SqlConnection))
        Dim _retorno As Boolean = False
        Try
            ' The scalar is compared to 0 through late binding, so the table checks out (True)
            ' only when the query yields a value equal to 0; any other value leaves False.
            If Com.ExecuteScalar = 0 Then
                _retorno = True
            End If
            Return _retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Com, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef GrupoTipoRecebimentoBO As GrupoTipoRecebimentoBO) As Boolean Implements IGrupoTipoRecebimentoDAL._validarCheckSumDeRegistroPAF
        Dim Sql As String = GrupoTipoRecebimentoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim Com As New SqlCommand(Sql, DirectCast(BDados.Conexao, SqlConnection))
        ' Declares its own parameter inline instead of using a factory, with the same name, type
        ' and size the other checksum commands use.
        Com.Parameters.Add("@Cd_GrupoTipoRecebimento", SqlDbType.Int, 10, "Cd_GrupoTipoRecebimento")

        With GrupoTipoRecebimentoBO
            If GrupoTipoRecebimentoBO.CdGrupoTipoRecebimento <> 0 Then
                Com.Parameters("@Cd_GrupoTipoRecebimento").Value = GrupoTipoRecebimentoBO.CdGrupoTipoRecebimento
            Else
                Com.Parameters("@Cd_GrupoTipoRecebimento").Value = Convert.DBNull
            End If
        End With
        ' Starts as False by default, so only a scalar equal to 0 turns it True.
        Dim _retorno As Boolean

        Try
            If Com.ExecuteScalar = 0 Then
                _retorno = True
            End If
            Return _retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Com, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Declares all three parameters without values; _incluir must fill each one before execution.
    ''' The fourth argument, a source column name, only matters if the command is used by a data
    ''' adapter.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As System.Data.Common.DbCommand
        Dim SqlComandoString As String = GrupoTipoRecebimentoDALSQL._consultarSQLInsert()
        Dim Com As New SqlCommand(SqlComandoString, DirectCast(conexao, SqlConnection))
        Com.Parameters.Add("@Cd_GrupoTipoRecebimento", SqlDbType.Int, 10, "Cd_GrupoTipoRecebimento")

        ' Size 30 limits the description sent to the server; longer strings are truncated by the
        ' parameter.
        Com.Parameters.Add("@Ds_GrupoTipoRecebimento", SqlDbType.VarChar, 30, "Ds_GrupoTipoRecebimento")

        Com.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return Com
    End Function

    ''' <summary>
    ''' Declares the same three parameters as the insert factory, so _alterar can fill both commands
    ''' with identical code.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As System.Data.Common.DbCommand
        Dim SqlComandoString As String = GrupoTipoRecebimentoDALSQL._consultarSQLUpdate()
        Dim Com As New SqlCommand(SqlComandoString, DirectCast(conexao, SqlConnection))

        Com.Parameters.Add("@Cd_GrupoTipoRecebimento", SqlDbType.Int, 10, "Cd_GrupoTipoRecebimento")

        Com.Parameters.Add("@Ds_GrupoTipoRecebimento", SqlDbType.VarChar, 30, "Ds_GrupoTipoRecebimento")

        Com.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return Com
    End Function

    ''' <summary>
    ''' Declares only the key parameter; _excluir sets its value after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdGrupoTipoRecebimento As Integer) As System.Data.Common.DbCommand
        Dim SqlComandoString As String = GrupoTipoRecebimentoDALSQL._consultarSQLDelete()
        Dim Com As New SqlCommand(SqlComandoString, DirectCast(conexao, SqlConnection))

        Com.Parameters.Add("@Cd_GrupoTipoRecebimento", SqlDbType.Int, 10, "Cd_GrupoTipoRecebimento")

        Return Com
    End Function

    ''' <summary>
    ''' Builds the single-record checksum update command with just the key parameter, left for
    ''' _atualizarCheckSumDeRegistroPAF to fill.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As System.Data.Common.DbCommand
        Dim SqlComandoString As String = GrupoTipoRecebimentoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim Com As New SqlCommand(SqlComandoString, DirectCast(conexao, SqlConnection))
        Com.Parameters.Add("@Cd_GrupoTipoRecebimento", SqlDbType.Int, 10, "Cd_GrupoTipoRecebimento")
        Return Com
    End Function

    ''' <summary>
    ''' Builds the table-level checksum update command, which takes no parameters.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As System.Data.Common.DbCommand

        Dim SqlComandoString As String = GrupoTipoRecebimentoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim Com As New SqlCommand(SqlComandoString, DirectCast(conexao, SqlConnection))
        Return Com
    End Function

End Class
