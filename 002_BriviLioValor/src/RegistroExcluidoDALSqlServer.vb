' Gives SQL Server access to the excluded-record data behind IRegistroExcluidoDAL. Each interface
' method takes the open connection from BDados.Conexao, casts it to SqlConnection, builds a
' SqlCommand from SQL text held in RegistroExcluidoDALSQL and runs it as a reader, a scalar or a
' non-query. Insert, update, delete and the two checksum updates get their commands from private
' builders at the end of the class; incluir and alterar then fill the declared parameters from a
' RegistroExcluidoBO. A SqlException is always wrapped in ExecuteSqlException, and any other
' exception is rethrown. DBnull mapping is shared: Nothing strings and DateTime.MinValue are sent
' as DBNull.
Option Explicit On

Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient

Imports BriviLio.Valor.Comum.Conversor.ParaString

Public Class RegistroExcluidoDALSqlServer
    Implements IRegistroExcluidoDAL

#Region "Consultas Read"
    '****************************************************************************************
    Private Function IRegistroExcluidoDAL_consultar(ByRef BDados As BancoDeDados) As DbDataReader Implements IRegistroExcluidoDAL._consultar

        ' The reader is returned still open on the shared connection, so the caller owns it and
        ' must close it before that connection can run another command, unless the connection
        ' allows multiple active result sets.
        Dim _strSQL As String = _
            RegistroExcluidoDALSQL._consultarSQLSelect

        Dim _cmmComando As New SqlClient.SqlCommand(_strSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
        Try

            Return _cmmComando.ExecuteReader()

        Catch ex As SqlClient.SqlException
            ' The SqlException is wrapped with text built by MergeSqlEParametro from the command
            ' and the error, and the original is kept as the inner exception so the server error
            ' number stays reachable.
            Throw New ExecuteSqlException(MergeSqlEParametro(_cmmComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Private Function IRegistroExcluidoDAL_obter(ByRef BDados As BancoDeDados) As DbDataReader Implements IRegistroExcluidoDAL._obter

        ' Same steps as consultar but with the _obterSQLSelect text; the open reader again passes
        ' to the caller, who must close it.
        Dim _strSQL As String = _
            RegistroExcluidoDALSQL._obterSQLSelect

        Dim _cmmComando As New SqlClient.SqlCommand(_strSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        Try
            Return _cmmComando.ExecuteReader()

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_cmmComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region

#Region "Write"
    '****************************************************************************************
    Private Sub IRegistroExcluidoDAL_incluir(ByRef BDados As BancoDeDados, ByRef RegistroExcluidoBO As RegistroExcluidoBO) Implements IRegistroExcluidoDAL._incluir


        Dim _cmmComando As DbCommand

        ' The builder returns a command whose three parameters are declared but hold no value, so
        ' each one must be given a Value below before ExecuteNonQuery runs.
        _cmmComando = _consultarComandoIncluir(BDados.Conexao)

        With RegistroExcluidoBO
        '************Codigo
            If Not .DsCd Is Nothing Then
                ' A Nothing string is sent as DBNull, because a parameter left with no value makes
                ' SqlClient reject the command as missing that parameter.
                _cmmComando.Parameters("@Ds_Cd").Value = .DsCd
            Else
                _cmmComando.Parameters("@Ds_Cd").Value = System.Convert.DBNull
            End If
        '************DtExclusaoRegistro
            If .DtExclusaoRegistro <> DateTime.MinValue Then
                ' DateTime.MinValue is the mark for an unset date and is stored as NULL; a BO
                ' whose DtExclusaoRegistro was never assigned sends DBNull, while any other date
                ' is sent as it is.
                _cmmComando.Parameters("@Dt_ExclusaoRegistro").Value = .DtExclusaoRegistro
            Else
                _cmmComando.Parameters("@Dt_ExclusaoRegistro").Value = System.Convert.DBNull
            End If
        '************NmTabela
            If Not .NmTabela Is Nothing Then
                ' Same null rule as @Ds_Cd, applied to the table name.
                _cmmComando.Parameters("@Nm_Tabela").Value = .NmTabela
            Else
                _cmmComando.Parameters("@Nm_Tabela").Value = System.Convert.DBNull
            End If
        End With

        Try

            ' Runs on the connection as passed in.
            _cmmComando.ExecuteNonQuery()

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_cmmComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Private Sub IRegistroExcluidoDAL_alterar(ByRef BDados As BancoDeDados, ByRef RegistroExcluidoBO As RegistroExcluidoBO) Implements IRegistroExcluidoDAL._alterar

        Dim _cmmComando As DbCommand
        
        ' Mirrors incluir and binds the same three parameters under the same null rules; no
        ' separate key parameter is added, so the rows changed depend only on the
        ' _consultarSQLUpdate text.
        _cmmComando = _consultarComandoAtualizar(BDados.Conexao)

        With RegistroExcluidoBO

        '************Codigo
            If Not .DsCd Is Nothing Then
                _cmmComando.Parameters("@Ds_Cd").Value = .DsCd
            Else
                _cmmComando.Parameters("@Ds_Cd").Value = System.Convert.DBNull
            End If
        '************DtExclusaoRegistro
            If .DtExclusaoRegistro <> DateTime.MinValue Then
                _cmmComando.Parameters("@Dt_ExclusaoRegistro").Value = .DtExclusaoRegistro
            Else
                _cmmComando.Parameters("@Dt_ExclusaoRegistro").Value = System.Convert.DBNull
            End If
        '************NmTabela
            If Not .NmTabela Is Nothing Then
                _cmmComando.Parameters("@Nm_Tabela").Value = .NmTabela
            Else
                _cmmComando.Parameters("@Nm_Tabela").Value = System.Convert.DBNull
            End If
        End With

        Try

            _cmmComando.ExecuteNonQuery()

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_cmmComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Private Sub IRegistroExcluidoDAL_excluir(ByRef BDados As BancoDeDados) Implements IRegistroExcluidoDAL._excluir

        Dim _cmmComando As DbCommand
        ' The delete command gets no parameters, so the rows it removes depend only on the
        ' _consultarSQLDelete text.
        _cmmComando = _consultarComandoExcluir(BDados.Conexao)

        Try

            _cmmComando.ExecuteNonQuery()

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_cmmComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
#End Region


    '****************************************************************************************
    Private Function IRegistroExcluidoDAL_existe(ByRef BDados As BancoDeDados) As Boolean Implements IRegistroExcluidoDAL._existe

        Dim _strSQL As String = _
            RegistroExcluidoDALSQL._existeSQLSelect

        Dim _cmmComando As New SqlClient.SqlCommand(_strSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
        Try

            ' CStr turns a missing row (Nothing) into Nothing, which VB string comparison treats
            ' as equal to String.Empty, so no row gives False; any non-empty first-column text
            ' gives True.
            Dim _strRetorno As String = CStr(_cmmComando.ExecuteScalar())

            If _strRetorno <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_cmmComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    '****************************************************************************************
    Private Function IRegistroExcluidoDAL_consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IRegistroExcluidoDAL._consultarIdentificador

        Dim _strSQL As String = _
            RegistroExcluidoDALSQL._consultarSQLSelectIdentificador

        Dim _cmmComando As New SqlClient.SqlCommand(_strSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
        Try

            ' CInt of Nothing is 0, so a query that returns no row yields 0 rather than raising an
            ' error.
            Return CInt(_cmmComando.ExecuteScalar())

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_cmmComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Private Function IRegistroExcluidoDAL_obterNoCheckSum(ByRef BDados As BancoDeDados) As Integer Implements IRegistroExcluidoDAL._obterNoCheckSum

        Dim _strSQL As String = _
        RegistroExcluidoDALSQL._obterNoCheckSumSQLSelect
        Dim _cmmComando As New SqlClient.SqlCommand(_strSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
        Try
            ' A DBNull result gives 0; otherwise the scalar is converted to Integer with CInt, so
            ' a value of 42 returns 42.
            If IsDBNull(_cmmComando.ExecuteScalar()) Then Return 0
            Return CInt(_cmmComando.ExecuteScalar())
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_cmmComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub IRegistroExcluidoDAL_atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RegistroExcluidoBO As RegistroExcluidoBO) Implements IRegistroExcluidoDAL._atualizarCheckSumDeRegistroPAF

        Dim _cmmComando As DbCommand
        ' The builder adds no parameters and the BO is not read, so the update depends only on the
        ' _selectUpDateCheckSumDeRegistroPAFSQL text.
        _cmmComando = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With RegistroExcluidoBO
        End With
        Try
            _cmmComando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_cmmComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
    Private Sub IRegistroExcluidoDAL_atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IRegistroExcluidoDAL._atualizarCheckSumDeTabelaPAF
        Dim _cmmComando As DbCommand
        ' Runs the table-level checksum update, which takes no parameters.
        _cmmComando = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            _cmmComando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_cmmComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    '****************************************************************************************
    Private Function IRegistroExcluidoDAL_validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IRegistroExcluidoDAL._validarCheckSumDeTabelaPAF
        Dim _strSQL As String = _
                 RegistroExcluidoDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        Dim _cmmComando As New SqlClient.SqlCommand(_strSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
        Dim _fraRetorno As Boolean = False
        Try
            ' The result is True only when the scalar compares equal to zero; any other value
            ' leaves _fraRetorno at False.
            If _cmmComando.ExecuteScalar() = 0 Then _fraRetorno = True
            Return _fraRetorno
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_cmmComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    '****************************************************************************************
    Private Function IRegistroExcluidoDAL_validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RegistroExcluidoBO As RegistroExcluidoBO) As Boolean Implements IRegistroExcluidoDAL._validarCheckSumDeRegistroPAF
        Dim _strSQL As String = _
                 RegistroExcluidoDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        Dim _cmmComando As New SqlClient.SqlCommand(_strSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
        ' _fraRetorno starts at the Boolean default of False and becomes True only when the scalar
        ' below compares equal to zero.
        Dim _fraRetorno As Boolean
        With RegistroExcluidoBO
        End With
        Try
            ' No parameter is bound from the BO, so the check depends only on the
            ' _selectValidarCheckSumDeRegistroPAFSQL text.
            If _cmmComando.ExecuteScalar() = 0 Then _fraRetorno = True
            Return _fraRetorno
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_cmmComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#Region "Query Sql"
    '****************************************************************************************
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim _strSQL As String = _
            RegistroExcluidoDALSQL._consultarSQLInsert

        Dim _cmmComando As New SqlClient.SqlCommand(_strSQL, DirectCast(conexao, SqlClient.SqlConnection))

        ' The sizes limit string values to 50 characters for @Ds_Cd and 100 for @Nm_Tabela when
        ' they are sent; the fourth argument names a source column, which only a data adapter
        ' would use.
        _cmmComando.Parameters.Add("@Ds_Cd", SqlDbType.VarChar, 50, "Ds_Cd")
        _cmmComando.Parameters.Add("@Dt_ExclusaoRegistro", SqlDbType.DateTime, 10, "Dt_ExclusaoRegistro")
        _cmmComando.Parameters.Add("@Nm_Tabela", SqlDbType.VarChar, 100, "Nm_Tabela")

        Return _cmmComando

    End Function

    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim _strSQL As String = _
            RegistroExcluidoDALSQL._consultarSQLUpdate

        Dim _cmmComando As New SqlClient.SqlCommand(_strSQL, DirectCast(conexao, SqlClient.SqlConnection))


        ' These names must match the ones set in alterar, because a parameter is looked up by name
        ' and an unknown name throws.
        _cmmComando.Parameters.Add("@Ds_Cd", SqlDbType.VarChar, 50, "Ds_Cd")
        _cmmComando.Parameters.Add("@Dt_ExclusaoRegistro", SqlDbType.DateTime, 10, "Dt_ExclusaoRegistro")
        _cmmComando.Parameters.Add("@Nm_Tabela", SqlDbType.VarChar, 100, "Nm_Tabela")


        Return _cmmComando

    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection) As DbCommand

        Dim _strSQL As String = _
            RegistroExcluidoDALSQL._consultarSQLDelete

        ' The command is returned bare, so it gets no parameters before it runs.
        Dim _cmmComando As New SqlClient.SqlCommand(_strSQL, DirectCast(conexao, SqlClient.SqlConnection))


        Return _cmmComando

    End Function
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        ' The builder adds no parameters, so atualizarCheckSumDeRegistroPAF runs this text exactly
        ' as stored.
        Dim _strSQL As String = _
            RegistroExcluidoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim _cmmComando As New SqlClient.SqlCommand(_strSQL, DirectCast(conexao, SqlClient.SqlConnection))
        Return _cmmComando
    End Function
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        ' As with the row-level builder, the command has no parameters and runs the stored text as
        ' it is.
        Dim _strSQL As String = _
            RegistroExcluidoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Dim _cmmComando As New SqlClient.SqlCommand(_strSQL, DirectCast(conexao, SqlClient.SqlConnection))
        Return _cmmComando
    End Function

#End Region

End Class
