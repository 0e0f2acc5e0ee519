' Reads and writes error-log rows on SQL Server for the ILogErrosDAL contract. Each method gets
' its statement text from LogErrosDALSQL, wraps it in a SqlCommand on BDados.Conexao, binds
' parameters by name and runs it. Insert, update and delete get pre-built commands from the three
' private factory functions at the end and then fill in the values. A SqlException is rethrown as
' ExecuteSqlException, so callers see one exception type for database failures.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor.ParaString

Public Class LogErrosDALSqlServer
    Implements ILogErrosDAL

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional IdLogErros As Integer = 0, Optional IdCliente As Integer = 0, Optional IdModuloSistema As Integer = 0, Optional NmCliente As String = "") As System.Data.Common.DbDataReader Implements ILogErrosDAL._consultar
        Dim SQLSelect As String
        Dim comandoSelect As SqlCommand

        SQLSelect = LogErrosDALSQL._consultarSQLSelect(IdLogErros, IdCliente, IdModuloSistema, NmCliente)
        comandoSelect = New SqlCommand(SQLSelect, BDados.Conexao)

        If Not (IdLogErros = 0) Then
            With comandoSelect
                .Parameters.Add("@IdLogErros", SqlDbType.Int)
                .Parameters("@IdLogErros").Value = IdLogErros
            End With
        End If

        If Not (IdCliente = 0) Then
            With comandoSelect
                .Parameters.Add("@IdCliente", SqlDbType.Int)
                .Parameters("@IdCliente").Value = IdCliente
            End With
        End If

        If Not (IdModuloSistema = 0) Then
            With comandoSelect
                .Parameters.Add("@IdModuloSistema", SqlDbType.Int)
                .Parameters("@IdModuloSistema").Value = IdModuloSistema
            End With
        End If

        ' In Visual Basic a Nothing string compares equal to String.Empty, so passing Nothing also
        ' skips the name filter.
        If Not (NmCliente = String.Empty) Then
            With comandoSelect
                .Parameters.Add("@NmCliente", SqlDbType.VarChar)
                .Parameters("@NmCliente").Value = NmCliente
            End With
        End If

        Try
            Dim dataReader As SqlDataReader
            ' The reader is returned open and is not closed here, so the caller owns it and must
            ' close it. ExecuteReader also needs BDados.Conexao to be open already.
            dataReader = comandoSelect.ExecuteReader
            Return dataReader
        Catch ex As SqlException
            ' The wrapped exception is built from the failing command and the SQL error, and the
            ' original SqlException is kept as the inner exception.
            Throw New ExecuteSqlException(MergeSqlEParametro(comandoSelect, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Fetches one log row by id and returns an open reader, like _consultar. An IdLogErros of 0
    ''' binds no parameter.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef IdLogErros As Integer) As System.Data.Common.DbDataReader Implements ILogErrosDAL._obter
        Dim SQLSelect As String
        Dim comandoSelect As SqlCommand

        SQLSelect = LogErrosDALSQL._obterSQLSelect(IdLogErros)
        comandoSelect = New SqlCommand(SQLSelect, BDados.Conexao)

        If Not (IdLogErros = 0) Then
            With comandoSelect
                .Parameters.Add("@IdLogErros", SqlDbType.Int)
                .Parameters("@IdLogErros").Value = IdLogErros
            End With
        End If


        Try
            Dim dataReader As SqlDataReader
            dataReader = comandoSelect.ExecuteReader
            Return dataReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comandoSelect, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Gets a command with all five parameters declared, fills each one from the business object,
    ''' then executes. Default values become database nulls, except DsErro.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef LogErrosBO As LogErrosBO) Implements ILogErrosDAL._incluir
        Dim comandoAdd As System.Data.Common.DbCommand

        comandoAdd = _consultarComandoIncluir(BDados.Conexao)

        With LogErrosBO
            ' A missing description is stored as an empty string, never as NULL.
            If Not .DsErro Is Nothing Then comandoAdd.Parameters("@DsErro").Value = .DsErro Else comandoAdd.Parameters("@DsErro").Value = String.Empty
            ' A HrLogErro equal to Nothing (its type's default value) is sent as DBNull rather
            ' than as that default.
            If Not .HrLogErro = Nothing Then comandoAdd.Parameters("@HrLogErro").Value = .HrLogErro Else comandoAdd.Parameters("@HrLogErro").Value = System.Convert.DBNull
            ' Zero ids mean unset, so a real id of 0 cannot be written through this path; it is
            ' sent as NULL.
            If Not .IdCliente = 0 Then comandoAdd.Parameters("@IdCliente").Value = .IdCliente Else comandoAdd.Parameters("@IdCliente").Value = System.Convert.DBNull
            If Not .IdLogErros = 0 Then comandoAdd.Parameters("@IdLogErros").Value = .IdLogErros Else comandoAdd.Parameters("@IdLogErros").Value = System.Convert.DBNull
            If Not .IdModuloSistema = 0 Then comandoAdd.Parameters("@IdModuloSistema").Value = .IdModuloSistema Else comandoAdd.Parameters("@IdModuloSistema").Value = System.Convert.DBNull

        End With
        Try
            comandoAdd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comandoAdd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same value mapping as _incluir: an empty string for a missing DsErro, and NULL for
    ''' zero ids and a default HrLogErro.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef LogErrosBO As LogErrosBO) Implements ILogErrosDAL._alterar
        Dim comandoUpd As System.Data.Common.DbCommand

        comandoUpd = _consultarComandoAtualizar(BDados.Conexao)

        With LogErrosBO
            If Not .DsErro Is Nothing Then comandoUpd.Parameters("@DsErro").Value = .DsErro Else comandoUpd.Parameters("@DsErro").Value = String.Empty
            If Not .HrLogErro = Nothing Then comandoUpd.Parameters("@HrLogErro").Value = .HrLogErro Else comandoUpd.Parameters("@HrLogErro").Value = System.Convert.DBNull
            If Not .IdCliente = 0 Then comandoUpd.Parameters("@IdCliente").Value = .IdCliente Else comandoUpd.Parameters("@IdCliente").Value = System.Convert.DBNull
            If Not .IdLogErros = 0 Then comandoUpd.Parameters("@IdLogErros").Value = .IdLogErros Else comandoUpd.Parameters("@IdLogErros").Value = System.Convert.DBNull
            If Not .IdModuloSistema = 0 Then comandoUpd.Parameters("@IdModuloSistema").Value = .IdModuloSistema Else comandoUpd.Parameters("@IdModuloSistema").Value = System.Convert.DBNull

        End With
        Try
            comandoUpd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comandoUpd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdLogErros As Integer) Implements ILogErrosDAL._excluir
        Dim comandoDel As System.Data.Common.DbCommand

        comandoDel = _consultarComandoExcluir(BDados.Conexao, IdLogErros)

        ' The value is set here, after the factory call, because the factory only declares the
        ' parameter.
        comandoDel.Parameters("@IdLogErros").Value = IdLogErros
        Try
            comandoDel.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comandoDel, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Function _existe(ByRef BDados As BancoDeDados, ByRef IdLogErros As Integer) As Boolean Implements ILogErrosDAL._existe
        Dim SQLSelect As String
        Dim comandoSelect As SqlCommand
        Dim valorScalar As String

        SQLSelect = LogErrosDALSQL._existeSQLSelect(IdLogErros)
        comandoSelect = New SqlCommand(SQLSelect, BDados.Conexao)

        If Not IdLogErros = 0 Then
            With comandoSelect
                .Parameters.Add("@IdLogErros", SqlDbType.Int)
                .Parameters("@IdLogErros").Value = IdLogErros
            End With
        End If

        Try
            ' With no rows, ExecuteScalar gives Nothing, which equals String.Empty as a String, so
            ' the result is False. A first value such as 12 becomes "12" and gives True.
            valorScalar = comandoSelect.ExecuteScalar
            If Not valorScalar = String.Empty Then Return True Else Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comandoSelect, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ILogErrosDAL._consultarIdentificador
        Dim SQLSelect As String
        Dim comandoSQL As SqlCommand

        SQLSelect = LogErrosDALSQL._consultarSQLSelectIdentificador
        comandoSQL = New SqlCommand(SQLSelect, BDados.Conexao)

        Try
            ' The scalar is converted implicitly to Integer on return, so a query with no rows
            ' gives Nothing, which converts to 0.
            Return comandoSQL.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comandoSQL, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdLogErros As Integer) As Integer Implements ILogErrosDAL._obterNoCheckSum
        Dim SQLSelect As String
        Dim comandoSQL As SqlCommand

        SQLSelect = LogErrosDALSQL._obterNoCheckSumSQLSelect(IdLogErros)
        comandoSQL = New SqlCommand(SQLSelect, BDados.Conexao)

        If Not (IdLogErros = 0) Then
            With comandoSQL
                .Parameters.Add("@IdLogErros", SqlDbType.Int)
                .Parameters("@IdLogErros").Value = IdLogErros
            End With
        End If

        Try
            ' The query runs twice: once to test for DBNull and again for the value returned. A
            ' NULL result gives 0. No row gives Nothing, which is not DBNull, so the second call's
            ' Nothing also converts to 0.
            If Not IsDBNull(comandoSQL.ExecuteScalar) Then Return comandoSQL.ExecuteScalar Else Return 0
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comandoSQL, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Declares the insert parameters with types, sizes and SourceColumn names equal to the
    ''' parameter names; the values are left unset. _incluir looks up these exact names, so renaming
    ''' one on only one side makes that lookup fail.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim SQLInsert As String
        SQLInsert = LogErrosDALSQL._consultarSQLInsert()
        Dim comandoAdd As SqlCommand

        comandoAdd = New SqlCommand(SQLInsert, conexao)
        comandoAdd.Parameters.Add("@DsErro", SqlDbType.VarChar, 8000, "DsErro")
        comandoAdd.Parameters.Add("@HrLogErro", SqlDbType.DateTime, 10, "HrLogErro")
        comandoAdd.Parameters.Add("@IdCliente", SqlDbType.Int, 10, "IdCliente")
        comandoAdd.Parameters.Add("@IdLogErros", SqlDbType.Int, 10, "IdLogErros")
        comandoAdd.Parameters.Add("@IdModuloSistema", SqlDbType.Int, 10, "IdModuloSistema")

        Return comandoAdd
    End Function

    ''' <summary>
    ''' Builds the same five parameters on the update text, and _alterar relies on every one of
    ''' those names existing.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim SQLUpdate As String
        SQLUpdate = LogErrosDALSQL._consultarSQLUpdate()
        Dim comandoUpd As SqlCommand

        comandoUpd = New SqlCommand(SQLUpdate, conexao)
        comandoUpd.Parameters.Add("@DsErro", SqlDbType.VarChar, 8000, "DsErro")
        comandoUpd.Parameters.Add("@HrLogErro", SqlDbType.DateTime, 10, "HrLogErro")
        comandoUpd.Parameters.Add("@IdCliente", SqlDbType.Int, 10, "IdCliente")
        comandoUpd.Parameters.Add("@IdLogErros", SqlDbType.Int, 10, "IdLogErros")
        comandoUpd.Parameters.Add("@IdModuloSistema", SqlDbType.Int, 10, "IdModuloSistema")

        Return comandoUpd
    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef IdLogErros As Integer) As System.Data.Common.DbCommand

        Dim SQLDelete As String
        SQLDelete = LogErrosDALSQL._consultarSQLDelete()
        Dim comandoDel As SqlCommand

        comandoDel = New SqlCommand(SQLDelete, conexao)
        comandoDel.Parameters.Add("@IdLogErros", SqlDbType.Int, 10, "IdLogErros")

        Return comandoDel
    End Function
End Class
