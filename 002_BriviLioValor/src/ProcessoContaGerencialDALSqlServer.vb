' Runs the SQL Server side of data access for ProcessoContaGerencial records: listing, reading one
' record, inserting, updating, deleting, checking existence, fetching an identifier, and
' maintaining and validating PAF checksums per record and per table. Each operation casts the
' connection held by BancoDeDados to a SqlConnection, takes its SQL text from
' ProcessoContaGerencialDALSQL, binds parameters and executes it. The write operations get their
' commands from the private builder functions at the end, which declare parameter names, types and
' sizes; the callers then fill in the values from the business object. A SqlException from any
' execution is rethrown as ExecuteSqlException, whose message merges the SQL with its parameters
' so the caller sees the statement that failed.
Imports System.Data.Common

Public Class ProcessoContaGerencialDALSqlServer

    Implements IProcessoContaGerencialDAL

#Region "Metodos Sql"

    ''' <summary>
    ''' Lists records, or restricts them to one code when a nonzero code is given. The code goes
    ''' both to the SQL builder and, when nonzero, into an Int parameter. The open SqlDataReader is
    ''' handed to the caller, who owns it and must close it, and the shared connection must already
    ''' be open.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdProcessoContaGerencial As Integer = 0) As System.Data.Common.DbDataReader Implements IProcessoContaGerencialDAL._consultar
        Dim sqlConsultar As String = ProcessoContaGerencialDALSQL._consultarSQLSelect(CdProcessoContaGerencial)
        ' The cast requires BDados.Conexao to be a SqlConnection. Any other DbConnection fails
        ' here with an InvalidCastException, which is outside the Try and is therefore not
        ' wrapped.
        Dim cmmConsultar As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(sqlConsultar, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))
        ' Zero stands for no code, so no parameter is added. The SQL text built for zero has to
        ' run without @CdProcessoContaGerencial.
        If CdProcessoContaGerencial <> 0 Then
            With cmmConsultar
                .Parameters.Add("@CdProcessoContaGerencial", System.Data.SqlDbType.Int)
                .Parameters("@CdProcessoContaGerencial").Value = CdProcessoContaGerencial
            End With
        End If
        Try
            Dim datReader As System.Data.SqlClient.SqlDataReader
            datReader = cmmConsultar.ExecuteReader()
            Return datReader
        Catch ex As System.Data.SqlClient.SqlException
            ' Wraps the SQL error in a message that merges the command text and parameter values,
            ' and keeps the original exception as the inner exception.
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmmConsultar, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Follows the same flow as _consultar, but uses the SQL from _obterSQLSelect. The code is
    ''' passed ByRef yet is only read.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdProcessoContaGerencial As Integer) As System.Data.Common.DbDataReader Implements IProcessoContaGerencialDAL._obter
        Dim sqlObter As String = ProcessoContaGerencialDALSQL._obterSQLSelect(CdProcessoContaGerencial)
        Dim cmmObter As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(sqlObter, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))
        If CdProcessoContaGerencial <> 0 Then
            With cmmObter
                .Parameters.Add("@CdProcessoContaGerencial", System.Data.SqlDbType.Int)
                .Parameters("@CdProcessoContaGerencial").Value = CdProcessoContaGerencial
            End With
        End If
        Try
            Dim datReader As System.Data.SqlClient.SqlDataReader
            datReader = cmmObter.ExecuteReader()
            Return datReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmmObter, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Inserts the business object's fields through the command prepared by
    ''' _consultarComandoIncluir, whose parameter names must match the ones assigned here.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ProcessoContaGerencialBO As ProcessoContaGerencialBO) Implements IProcessoContaGerencialDAL._incluir
        Dim cmmIncluir As DbCommand
        cmmIncluir = _consultarComandoIncluir(BDados.Conexao)
        With ProcessoContaGerencialBO
            ' A code of zero is sent as DBNull rather than 0. For example, an object with code 0
            ' and no description inserts NULL for both values.
            If .CdProcessoContaGerencial <> 0 Then
                cmmIncluir.Parameters("@Cd_ProcessoContaGerencial").Value = .CdProcessoContaGerencial
            Else
                cmmIncluir.Parameters("@Cd_ProcessoContaGerencial").Value = System.Convert.DBNull
            End If
            If .DsProcessoContaGerencial IsNot Nothing Then
                cmmIncluir.Parameters("@Ds_ProcessoContaGerencial").Value = .DsProcessoContaGerencial
            Else
                cmmIncluir.Parameters("@Ds_ProcessoContaGerencial").Value = System.Convert.DBNull
            End If
            ' IcSincronizado is passed through as is unless it holds DBNull, in which case DBNull
            ' is sent.
            If Not IsDBNull(.IcSincronizado) Then
                cmmIncluir.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmmIncluir.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
        End With
        Try
            cmmIncluir.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmmIncluir, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Uses the same three parameters and the same null mapping as _incluir. Which row is changed
    ''' depends on the UPDATE text that _consultarSQLUpdate returns.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ProcessoContaGerencialBO As ProcessoContaGerencialBO) Implements IProcessoContaGerencialDAL._alterar
        Dim cmmAtualizar As DbCommand
        cmmAtualizar = _consultarComandoAtualizar(BDados.Conexao)
        With ProcessoContaGerencialBO
            If .CdProcessoContaGerencial <> 0 Then
                cmmAtualizar.Parameters("@Cd_ProcessoContaGerencial").Value = .CdProcessoContaGerencial
            Else
                cmmAtualizar.Parameters("@Cd_ProcessoContaGerencial").Value = System.Convert.DBNull
            End If
            If .DsProcessoContaGerencial IsNot Nothing Then
                cmmAtualizar.Parameters("@Ds_ProcessoContaGerencial").Value = .DsProcessoContaGerencial
            Else
                cmmAtualizar.Parameters("@Ds_ProcessoContaGerencial").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmmAtualizar.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmmAtualizar.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
        End With
        Try
            cmmAtualizar.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmmAtualizar, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Deletes by code. Unlike the other writers, it binds the code even when it is zero, so zero
    ''' is sent as 0 and not as DBNull.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdProcessoContaGerencial As Integer) Implements IProcessoContaGerencialDAL._excluir
        Dim cmmExcluir As DbCommand
        cmmExcluir = _consultarComandoExcluir(BDados.Conexao, CdProcessoContaGerencial)
        With cmmExcluir
            .Parameters("@Cd_ProcessoContaGerencial").Value = CdProcessoContaGerencial
        End With
        Try
            cmmExcluir.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmmExcluir, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Reports whether a record exists by converting the first column of the first result row to a
    ''' string.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdProcessoContaGerencial As Integer) As Boolean Implements IProcessoContaGerencialDAL._existe
        Dim sqlExiste As String = ProcessoContaGerencialDALSQL._existeSQLSelect(CdProcessoContaGerencial)
        Dim cmmExiste As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(sqlExiste, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))
        Dim retExiste As String
        If CdProcessoContaGerencial <> 0 Then
            With cmmExiste
                .Parameters.Add("@CdProcessoContaGerencial", System.Data.SqlDbType.Int)
                .Parameters("@CdProcessoContaGerencial").Value = CdProcessoContaGerencial
            End With
        End If
        Try
            retExiste = cmmExiste.ExecuteScalar
            ' VB treats a Nothing string as equal to String.Empty. When the query returns no row,
            ' ExecuteScalar gives Nothing and the result is False; any non-empty value, such as
            ' "5", gives True.
            If retExiste <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmmExiste, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Fetches an identifier through the parameterless SQL from _consultarSQLSelectIdentificador.
    ''' The scalar result is converted implicitly to the Integer return type.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IProcessoContaGerencialDAL._consultarIdentificador
        Dim sqlConsultarIdentificador As String
        Dim cmmConsultarIdentificador As System.Data.SqlClient.SqlCommand
        sqlConsultarIdentificador = ProcessoContaGerencialDALSQL._consultarSQLSelectIdentificador()
        cmmConsultarIdentificador = New System.Data.SqlClient.SqlCommand(sqlConsultarIdentificador, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))
        Try
            Return cmmConsultarIdentificador.ExecuteScalar()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmmConsultarIdentificador, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the stored checksum for one record as an Integer, binding the code only when it is
    ''' nonzero.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdProcessoContaGerencial As Integer) As Integer Implements IProcessoContaGerencialDAL._obterNoCheckSum
        Dim sqlObter As String = ProcessoContaGerencialDALSQL._obterNoCheckSumSQLSelect(CdProcessoContaGerencial)
        Dim cmmObter As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(sqlObter, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))
        If CdProcessoContaGerencial <> 0 Then
            With cmmObter
                .Parameters.Add("@CdProcessoContaGerencial", System.Data.SqlDbType.Int)
                .Parameters("@CdProcessoContaGerencial").Value = CdProcessoContaGerencial
            End With
        End If
        Try
            ' The scalar query runs once to test for DBNull and, when the value is not null, runs
            ' again to return it. A null checksum comes back as 0, so the caller cannot tell a
            ' stored zero from a missing value.
            If IsDBNull(cmmObter.ExecuteScalar) Then
                Return 0
            Else
                Return cmmObter.ExecuteScalar
            End If
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmmObter, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Recomputes the PAF checksum of a single record by running the statement from
    ''' _selectUpDateCheckSumDeRegistroPAFSQL with only the record's code bound. A zero code is sent
    ''' as DBNull.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ProcessoContaGerencialBO As ProcessoContaGerencialBO) Implements IProcessoContaGerencialDAL._atualizarCheckSumDeRegistroPAF
        Dim cmmAtualizar As DbCommand
        cmmAtualizar = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With ProcessoContaGerencialBO
            If .CdProcessoContaGerencial <> 0 Then
                cmmAtualizar.Parameters("@Cd_ProcessoContaGerencial").Value = .CdProcessoContaGerencial
            Else
                cmmAtualizar.Parameters("@Cd_ProcessoContaGerencial").Value = System.Convert.DBNull
            End If
        End With
        Try
            cmmAtualizar.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmmAtualizar, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the table-level PAF checksum. The command has no parameters, so its scope is
    ''' whatever its SQL defines.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IProcessoContaGerencialDAL._atualizarCheckSumDeTabelaPAF
        Dim cmmAtualizar As DbCommand
        cmmAtualizar = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            cmmAtualizar.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmmAtualizar, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Validation passes only when the scalar result equals 0. For example, a result of 0 gives
    ''' True and a result of 3 gives False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IProcessoContaGerencialDAL._validarCheckSumDeTabelaPAF
        Dim sqlValidar As String
        Dim cmmValidar As System.Data.SqlClient.SqlCommand
        sqlValidar = ProcessoContaGerencialDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        cmmValidar = New System.Data.SqlClient.SqlCommand(sqlValidar, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))
        Dim ok As Boolean = False
        Try
            If cmmValidar.ExecuteScalar() = 0 Then
                ok = True
            End If
            Return ok
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmmValidar, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ProcessoContaGerencialBO As ProcessoContaGerencialBO) As Boolean Implements IProcessoContaGerencialDAL._validarCheckSumDeRegistroPAF
        Dim sqlValidar As String
        Dim cmmValidar As System.Data.SqlClient.SqlCommand
        sqlValidar = ProcessoContaGerencialDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        cmmValidar = New System.Data.SqlClient.SqlCommand(sqlValidar, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))
        With ProcessoContaGerencialBO
            If .CdProcessoContaGerencial <> 0 Then
                cmmValidar.Parameters.Add("@Cd_ProcessoContaGerencial", System.Data.SqlDbType.Int, 10, "Cd_ProcessoContaGerencial")
                cmmValidar.Parameters("@Cd_ProcessoContaGerencial").Value = .CdProcessoContaGerencial
            End If
        End With
        Try
            ' The function name serves as the return value. It is set to True only on a zero
            ' result and otherwise keeps its default of False.
            If cmmValidar.ExecuteScalar() = 0 Then
                _validarCheckSumDeRegistroPAF = True
            End If
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmmValidar, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    'Cria um objeto Command (Comando SQL) pelo método de Incluir
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        ' Only declares the parameters with their type, size and source column, leaving the values
        ' for _incluir to fill. A fresh command is built on each call.
        Dim strSql As String
        Dim cmmIncluir As System.Data.SqlClient.SqlCommand
        strSql = ProcessoContaGerencialDALSQL._consultarSQLInsert()
        cmmIncluir = New System.Data.SqlClient.SqlCommand(strSql, CType(conexao, System.Data.SqlClient.SqlConnection))
        With cmmIncluir
            ' The parameter names here must match the ones _incluir assigns; otherwise the
            ' parameter lookup by name fails at run time.
            .Parameters.Add("@Cd_ProcessoContaGerencial", System.Data.SqlDbType.Int, 10, "Cd_ProcessoContaGerencial")
            .Parameters.Add("@Ds_ProcessoContaGerencial", System.Data.SqlDbType.VarChar, 100, "Ds_ProcessoContaGerencial")
            .Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
        End With
        Return cmmIncluir
    End Function


    'Cria um objeto Command (Comando SQL) pelo método de Atualizar
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        ' Declares the same three parameters as the insert builder, and _alterar relies on these
        ' exact names.
        Dim strSql As String
        Dim cmmAtualizar As System.Data.SqlClient.SqlCommand
        strSql = ProcessoContaGerencialDALSQL._consultarSQLUpdate()
        cmmAtualizar = New System.Data.SqlClient.SqlCommand(strSql, CType(conexao, System.Data.SqlClient.SqlConnection))
        With cmmAtualizar
            .Parameters.Add("@Cd_ProcessoContaGerencial", System.Data.SqlDbType.Int, 10, "Cd_ProcessoContaGerencial")
            .Parameters.Add("@Ds_ProcessoContaGerencial", System.Data.SqlDbType.VarChar, 100, "Ds_ProcessoContaGerencial")
            .Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
        End With
        Return cmmAtualizar
    End Function


    'Cria um objeto Command (Comando SQL) pelo método de Excluir
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdProcessoContaGerencial As Integer) As DbCommand
        ' Declares only the code parameter. _excluir assigns its value after the command is
        ' returned.
        Dim strSql As String
        Dim cmmExcluir As System.Data.SqlClient.SqlCommand
        strSql = ProcessoContaGerencialDALSQL._consultarSQLDelete()
        cmmExcluir = New System.Data.SqlClient.SqlCommand(strSql, CType(conexao, System.Data.SqlClient.SqlConnection))
        With cmmExcluir
            .Parameters.Add("@Cd_ProcessoContaGerencial", System.Data.SqlDbType.Int, 10, "Cd_ProcessoContaGerencial")
        End With
        Return cmmExcluir
    End Function

    ''' <summary>
    ''' Builds the per-record checksum update with just the code parameter, whose value
    ''' _atualizarCheckSumDeRegistroPAF fills in.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sqlAtualizar As String
        Dim cmmAtualizar As System.Data.SqlClient.SqlCommand
        sqlAtualizar = ProcessoContaGerencialDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        cmmAtualizar = New System.Data.SqlClient.SqlCommand(sqlAtualizar, CType(conexao, System.Data.SqlClient.SqlConnection))
        With cmmAtualizar
            .Parameters.Add("@Cd_ProcessoContaGerencial", System.Data.SqlDbType.Int, 10, "Cd_ProcessoContaGerencial")
        End With
        Return cmmAtualizar
    End Function

    ''' <summary>
    ''' Builds the table-wide checksum update over the same connection, with no parameters to bind.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sqlAtualizar As String
        Dim cmmAtualizar As System.Data.SqlClient.SqlCommand
        sqlAtualizar = ProcessoContaGerencialDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        cmmAtualizar = New System.Data.SqlClient.SqlCommand(sqlAtualizar, CType(conexao, System.Data.SqlClient.SqlConnection))
        Return cmmAtualizar
    End Function
#End Region 'Metodos Sql


End Class
