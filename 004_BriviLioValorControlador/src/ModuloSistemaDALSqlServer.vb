' Reads and writes system-module rows on SQL Server for the IModuloSistemaDAL contract. Statement
' text comes from ModuloSistemaDALSQL and runs as a SqlCommand on BDados.Conexao, with parameters
' bound by name. Any SqlException is wrapped in ExecuteSqlException together with the failing
' command. The record has two fields, an integer id and a name declared as VarChar of size 40. The
' three factory functions at the end declare those parameters for insert, update and delete, and
' the calling methods fill the values.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor.ParaString

Public Class ModuloSistemaDALSqlServer
    Implements IModuloSistemaDAL

    ''' <summary>
    ''' An id of 0 and a blank name mean no filter. Both values go unchanged to the SQL builder, and
    ''' the checks below decide which parameters are bound.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional IdModuloSistema As Integer = 0, Optional NmModuloSistema As String = "") As System.Data.Common.DbDataReader Implements IModuloSistemaDAL._consultar
        Dim SQLSelect As String
        Dim comandoSelect As SqlCommand

        SQLSelect = ModuloSistemaDALSQL._consultarSQLSelect(IdModuloSistema, NmModuloSistema)
        comandoSelect = New SqlCommand(SQLSelect, BDados.Conexao)

        If Not (IdModuloSistema = 0) Then
            With comandoSelect
                .Parameters.Add("@IdModuloSistema", SqlDbType.Int)
                .Parameters("@IdModuloSistema").Value = IdModuloSistema
            End With
        End If

        ' The name is trimmed only for this test, so "  " counts as blank and binds nothing, while
        ' " Vendas " binds the untrimmed value. Trim is called on the argument, so it must not be
        ' Nothing; the default is "".
        If Not NmModuloSistema.Trim = "" Then
            With comandoSelect
                .Parameters.Add("@NmModuloSistema", SqlDbType.VarChar)
                .Parameters("@NmModuloSistema").Value = NmModuloSistema
            End With
        End If

        Try
            Dim dataReader As SqlDataReader
            ' The open reader goes back to the caller, which must close it.
            dataReader = comandoSelect.ExecuteReader
            Return dataReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comandoSelect, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Private Function _obter(ByRef BDados As BancoDeDados, ByRef IdModuloSistema As Integer) As System.Data.Common.DbDataReader Implements IModuloSistemaDAL._obter
        Dim SQLSelect As String
        Dim comandoSelect As SqlCommand

        SQLSelect = ModuloSistemaDALSQL._obterSQLSelect(IdModuloSistema)
        comandoSelect = New SqlCommand(SQLSelect, BDados.Conexao)

        If Not IdModuloSistema = 0 Then
            With comandoSelect
                .Parameters.Add("@IdModuloSistema", SqlDbType.Int)
                .Parameters("@IdModuloSistema").Value = IdModuloSistema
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
    ''' A zero id becomes NULL and a missing name becomes an empty string, so NmModuloSistema is
    ''' never sent as NULL.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ModuloSistemaBO As ModuloSistemaBO) Implements IModuloSistemaDAL._incluir
        Dim comandoAdd As System.Data.Common.DbCommand

        comandoAdd = _consultarComandoIncluir(BDados.Conexao)

        With ModuloSistemaBO
            If Not .IdModuloSistema = 0 Then comandoAdd.Parameters("@IdModuloSistema").Value = .IdModuloSistema Else comandoAdd.Parameters("@IdModuloSistema").Value = System.Convert.DBNull
            If Not .NmModuloSistema Is Nothing Then comandoAdd.Parameters("@NmModuloSistema").Value = .NmModuloSistema Else comandoAdd.Parameters("@NmModuloSistema").Value = String.Empty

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
    ''' Applies the same mapping as _incluir, so a module cannot be given a NULL name through this
    ''' path.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ModuloSistemaBO As ModuloSistemaBO) Implements IModuloSistemaDAL._alterar
        Dim comandoUpd As System.Data.Common.DbCommand

        comandoUpd = _consultarComandoAtualizar(BDados.Conexao)

        With ModuloSistemaBO
            If Not .IdModuloSistema = 0 Then comandoUpd.Parameters("@IdModuloSistema").Value = .IdModuloSistema Else comandoUpd.Parameters("@IdModuloSistema").Value = System.Convert.DBNull
            If Not .NmModuloSistema Is Nothing Then comandoUpd.Parameters("@NmModuloSistema").Value = .NmModuloSistema Else comandoUpd.Parameters("@NmModuloSistema").Value = String.Empty

        End With
        Try
            comandoUpd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comandoUpd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdModuloSistema As Integer) Implements IModuloSistemaDAL._excluir
        Dim comandoDel As System.Data.Common.DbCommand

        comandoDel = _consultarComandoExcluir(BDados.Conexao, IdModuloSistema)

        ' Set after the factory call, because the factory only declares the parameter.
        comandoDel.Parameters("@IdModuloSistema").Value = IdModuloSistema
        Try
            comandoDel.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comandoDel, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Function _existe(ByRef BDados As BancoDeDados, ByRef IdModuloSistema As Integer) As Boolean Implements IModuloSistemaDAL._existe
        Dim SQLSelect As String
        Dim comandoSelect As SqlCommand
        Dim valorScalar As String

        SQLSelect = ModuloSistemaDALSQL._existeSQLSelect(IdModuloSistema)
        comandoSelect = New SqlCommand(SQLSelect, BDados.Conexao)

        If Not IdModuloSistema = 0 Then
            With comandoSelect
                .Parameters.Add("@IdModuloSistema", SqlDbType.Int)
                .Parameters("@IdModuloSistema").Value = IdModuloSistema
            End With
        End If

        Try
            ' No row makes ExecuteScalar return Nothing, which equals String.Empty in Visual Basic
            ' and yields False. A first value such as 3 becomes "3" and yields True.
            valorScalar = comandoSelect.ExecuteScalar
            If Not valorScalar = String.Empty Then Return True Else Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comandoSelect, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IModuloSistemaDAL._consultarIdentificador
        Dim SQLSelect As String
        Dim comandoSQL As SqlCommand

        SQLSelect = ModuloSistemaDALSQL._consultarSQLSelectIdentificador
        comandoSQL = New SqlCommand(SQLSelect, BDados.Conexao)

        Try
            ' The result is converted implicitly to Integer, so Nothing from an empty result
            ' becomes 0.
            Return comandoSQL.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comandoSQL, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdModuloSistema As Integer) As Integer Implements IModuloSistemaDAL._obterNoCheckSum
        Dim SQLSelect As String
        Dim comandoSQL As SqlCommand

        SQLSelect = ModuloSistemaDALSQL._obterNoCheckSumSQLSelect(IdModuloSistema)
        comandoSQL = New SqlCommand(SQLSelect, BDados.Conexao)

        If Not (IdModuloSistema = 0) Then
            With comandoSQL
                .Parameters.Add("@IdModuloSistema", SqlDbType.Int)
                .Parameters("@IdModuloSistema").Value = IdModuloSistema
            End With
        End If

        Try
            ' Runs the query twice: the first execution only checks for DBNull, and the second
            ' supplies the result. NULL maps to 0 explicitly, and an empty result also ends as 0
            ' through the conversion of Nothing to Integer.
            If Not IsDBNull(comandoSQL.ExecuteScalar) Then Return comandoSQL.ExecuteScalar Else Return 0
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comandoSQL, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim SQLInsert As String
        SQLInsert = ModuloSistemaDALSQL._consultarSQLInsert()
        Dim comandoAdd As SqlCommand

        comandoAdd = New SqlCommand(SQLInsert, conexao)
        comandoAdd.Parameters.Add("@IdModuloSistema", SqlDbType.Int, 10, "IdModuloSistema")
        comandoAdd.Parameters.Add("@NmModuloSistema", SqlDbType.VarChar, 40, "NmModuloSistema")

        Return comandoAdd
    End Function

    ''' <summary>
    ''' Builds the same two parameters on the update text, and _alterar looks them up by name.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim SQLUpdate As String
        SQLUpdate = ModuloSistemaDALSQL._consultarSQLUpdate()
        Dim comandoUpd As SqlCommand

        comandoUpd = New SqlCommand(SQLUpdate, conexao)
        comandoUpd.Parameters.Add("@IdModuloSistema", SqlDbType.Int, 10, "IdModuloSistema")
        comandoUpd.Parameters.Add("@NmModuloSistema", SqlDbType.VarChar, 40, "NmModuloSistema")

        Return comandoUpd
    End Function

    ''' <summary>
    ''' Declares only the id parameter, and _excluir assigns its value.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef IdModuloSistema As Integer) As System.Data.Common.DbCommand

        Dim SQLDelete As String
        SQLDelete = ModuloSistemaDALSQL._consultarSQLDelete()
        Dim comandoDel As SqlCommand

        comandoDel = New SqlCommand(SQLDelete, conexao)
        comandoDel.Parameters.Add("@IdModuloSistema", SqlDbType.Int, 10, "IdModuloSistema")

        Return comandoDel
    End Function
End Class
