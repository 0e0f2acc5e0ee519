' Reads and writes OFX reconciliation rows on SQL Server through ADO.NET, and implements the
' data-access contract IConciliacaoOFXDAL. The SQL text comes from ConciliacaoOFXDALSQL, and each
' method adds parameters to a SqlCommand bound to BDados.Conexao, so that connection must already
' be open. Query methods give the caller a live DbDataReader or a scalar. Insert and update map
' zero keys and Date.MinValue to NULL. Every SqlException is rethrown as ExecuteSqlException,
' carrying the command text and parameters merged into one message.
Imports BriviLio.Valor.Comum
Imports System.Data.SqlClient
Imports System.Data.Common
Imports BriviLio.Valor.OFX

Public Class ConciliacaoOFXDALSqlServer
    Implements IConciliacaoOFXDAL


#Region "Métodos de Consulta"

    ''' <summary>
    ''' Returns an open reader, so the caller must close it before the connection runs another
    ''' command. A filter of 0 means "not given": the same three values go to the SQL builder, and a
    ''' parameter is added only when its value is nonzero, so the built text and the parameters must
    ''' agree.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdConciliacaoOFX As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional CdUsuario As Integer = 0) As DbDataReader Implements IConciliacaoOFXDAL._consultar
        Dim _sql As String = ConciliacaoOFXDALSQL._consultarSQLSelect(CdConciliacaoOFX, CdPessoaUsuaria, CdUsuario)
        Dim _command As New SqlCommand(_sql, BDados.Conexao)

        ' For example, CdConciliacaoOFX=5 with the other filters at 0 adds only @CdConciliacaoOFX.
        If CdConciliacaoOFX <> 0 Then
            With _command
                .Parameters.Add("@CdConciliacaoOFX", SqlDbType.Int)
                .Parameters("@CdConciliacaoOFX").Value = CdConciliacaoOFX
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With _command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdUsuario <> 0 Then
            With _command
                .Parameters.Add("@CdUsuario", SqlDbType.Int)
                .Parameters("@CdUsuario").Value = CdUsuario
            End With
        End If


        Try
            Return _command.ExecuteReader
        Catch ex As SqlException
            ' MergeSqlEParametro puts the failing SQL and its parameter values into the message,
            ' and the original exception is kept as the inner exception.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Works like _consultar with two keys and no user filter. Its SQL comes from _obterSQLSelect,
    ''' and the caller also owns and closes the returned reader.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdConciliacaoOFX As Integer, ByRef CdPessoaUsuaria As Integer) As DbDataReader Implements IConciliacaoOFXDAL._obter
        Dim _sql As String = ConciliacaoOFXDALSQL._obterSQLSelect(CdConciliacaoOFX, CdPessoaUsuaria)
        Dim _command As New SqlCommand(_sql, BDados.Conexao)

        If CdConciliacaoOFX <> 0 Then
            With _command
                .Parameters.Add("@CdConciliacaoOFX", SqlDbType.Int)
                .Parameters("@CdConciliacaoOFX").Value = CdConciliacaoOFX
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With _command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Return _command.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Métodos Manutencao"

    ''' <summary>
    ''' Inserts one row from the BO. The command comes ready with its parameters declared, and here
    ''' only their values are set.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ConciliacaoOFXBO As ConciliacaoOFXBO) Implements IConciliacaoOFXDAL._incluir
        Dim _command As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With ConciliacaoOFXBO
            ' A value of 0 is treated as "no value" and stored as NULL. So a BO with CdUsuario=0
            ' writes NULL to that column, never 0.
            If .CdConciliacaoOFX <> 0 Then
                ' These names have underscores (@Cd_ConciliacaoOFX) and must match
                ' _consultarComandoIncluir exactly, or the indexer throws. The query methods use
                ' names without underscores.
                _command.Parameters("@Cd_ConciliacaoOFX").Value = .CdConciliacaoOFX
            Else
                _command.Parameters("@Cd_ConciliacaoOFX").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                _command.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                _command.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdUsuario <> 0 Then
                _command.Parameters("@Cd_Usuario").Value = .CdUsuario
            Else
                _command.Parameters("@Cd_Usuario").Value = Convert.DBNull
            End If
            ' An unset Date (Date.MinValue) becomes NULL. SQL DateTime could not hold year 1 in
            ' any case.
            If .DtAtualizacao <> Date.MinValue Then
                _command.Parameters("@Dt_Atualizacao").Value = .DtAtualizacao
            Else
                _command.Parameters("@Dt_Atualizacao").Value = Convert.DBNull
            End If
        End With

        Try
            _command.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Same mapping as _incluir, with zero keys and an unset date sent as NULL. Only the SQL
    ''' differs, coming from _consultarSQLUpdate.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ConciliacaoOFXBO As ConciliacaoOFXBO) Implements IConciliacaoOFXDAL._alterar
        Dim _command As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With ConciliacaoOFXBO
            If .CdConciliacaoOFX <> 0 Then
                _command.Parameters("@Cd_ConciliacaoOFX").Value = .CdConciliacaoOFX
            Else
                _command.Parameters("@Cd_ConciliacaoOFX").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                _command.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                _command.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdUsuario <> 0 Then
                _command.Parameters("@Cd_Usuario").Value = .CdUsuario
            Else
                _command.Parameters("@Cd_Usuario").Value = Convert.DBNull
            End If
            If .DtAtualizacao <> Date.MinValue Then
                _command.Parameters("@Dt_Atualizacao").Value = .DtAtualizacao
            Else
                _command.Parameters("@Dt_Atualizacao").Value = Convert.DBNull
            End If
        End With

        Try
            _command.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Unlike insert and update, both keys are assigned as they are, so a 0 key is sent as 0 and
    ''' not as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdConciliacaoOFX As Integer, ByRef CdPessoaUsuaria As Integer) Implements IConciliacaoOFXDAL._excluir
        Dim _command As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdConciliacaoOFX, CdPessoaUsuaria)
        _command.Parameters("@Cd_ConciliacaoOFX").Value = CdConciliacaoOFX
        _command.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            _command.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "Metodos Diversos"

    ''' <summary>
    ''' Builds the same optional key filter as the query methods and decides on the first column of
    ''' the first row.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdConciliacaoOFX As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IConciliacaoOFXDAL._existe
        Dim _sql As String = ConciliacaoOFXDALSQL._existeSQLSelect(CdConciliacaoOFX, CdPessoaUsuaria)
        Dim _command As New SqlCommand(_sql, BDados.Conexao)

        If CdConciliacaoOFX <> 0 Then
            With _command
                .Parameters.Add("@CdConciliacaoOFX", SqlDbType.Int)
                .Parameters("@CdConciliacaoOFX").Value = CdConciliacaoOFX
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With _command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            ' The scalar is converted to String. When no row matches, ExecuteScalar returns
            ' Nothing, and in VB Nothing compares equal to String.Empty, so the method returns
            ' False.
            Dim _resultado As String = _command.ExecuteScalar
            If _resultado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Runs a query with no parameters and returns its single value, converted implicitly to
    ''' Integer.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IConciliacaoOFXDAL._consultarIdentificador
        Dim _sql As String = ConciliacaoOFXDALSQL._consultarSQLSelectIdentificador()
        Dim _command As New SqlCommand(_sql, BDados.Conexao)

        Try
            Return _command.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Returns an integer value for the given keys, adding only the keys that are nonzero.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdConciliacaoOFX As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IConciliacaoOFXDAL._obterNoCheckSum
        Dim _sql As String = ConciliacaoOFXDALSQL._obterNoCheckSumSQLSelect(CdConciliacaoOFX, CdPessoaUsuaria)
        Dim _command As New SqlCommand(_sql, BDados.Conexao)


        If CdConciliacaoOFX <> 0 Then
            With _command
                .Parameters.Add("@CdConciliacaoOFX", SqlDbType.Int)
                .Parameters("@CdConciliacaoOFX").Value = CdConciliacaoOFX
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With _command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' A DBNull result gives 0. Otherwise the query runs a second time and its scalar is
            ' converted to Integer.
            If IsDBNull(_command.ExecuteScalar) Then Return 0
            Return _command.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Comandos"
    ''' <summary>
    ''' Declares the four insert parameters without values, and _incluir fills them afterwards. The
    ''' source-column names match the parameter names without the @.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim _sql As String = ConciliacaoOFXDALSQL._consultarSQLInsert
        Dim _command As New SqlCommand(_sql, conexao)

        ' The key is declared as BigInt, but the BO value assigned to it is an Integer.
        _command.Parameters.Add("@Cd_ConciliacaoOFX", SqlDbType.BigInt, 15, "Cd_ConciliacaoOFX")
        _command.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        _command.Parameters.Add("@Cd_Usuario", SqlDbType.Int, 10, "Cd_Usuario")
        _command.Parameters.Add("@Dt_Atualizacao", SqlDbType.DateTime, 10, "Dt_Atualizacao")
        Return _command
    End Function
    ''' <summary>
    ''' Same parameter set as the insert command. The parameter names here must stay equal to those
    ''' in _incluir and _alterar.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim _sql As String = ConciliacaoOFXDALSQL._consultarSQLUpdate
        Dim _command As New SqlCommand(_sql, conexao)

        _command.Parameters.Add("@Cd_ConciliacaoOFX", SqlDbType.BigInt, 15, "Cd_ConciliacaoOFX")
        _command.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        _command.Parameters.Add("@Cd_Usuario", SqlDbType.Int, 10, "Cd_Usuario")
        _command.Parameters.Add("@Dt_Atualizacao", SqlDbType.DateTime, 10, "Dt_Atualizacao")
        Return _command
    End Function

    ''' <summary>
    ''' Declares only the two key parameters, and _excluir sets their values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdConciliacaoOFX As Integer, ByRef CdPessoaUsuaria As Integer) As DbCommand


        Dim _sql As String = ConciliacaoOFXDALSQL._consultarSQLDelete
        Dim _command As New SqlCommand(_sql, conexao)

        _command.Parameters.Add("@Cd_ConciliacaoOFX", SqlDbType.BigInt, 15, "Cd_ConciliacaoOFX")
        _command.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return _command
    End Function

#End Region

End Class
