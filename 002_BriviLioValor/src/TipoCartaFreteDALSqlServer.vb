' Implements the SQL Server data access for freight letter types (TipoCartaFrete) through
' ITipoCartaFreteDAL, covering queries, insert, update, delete, existence checks, identifier
' lookup and PAF checksum maintenance and validation. Every method takes its SQL text from
' TipoCartaFreteDALSQL and runs it on the connection held by BancoDeDados; write operations first
' get a command with typed but empty parameters from a private factory, then fill in values from
' the TipoCartaFreteBO. Each SqlException is rethrown as ExecuteSqlException, with a message built
' from the command and the error.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

Public Class TipoCartaFreteDALSqlServer
    Implements ITipoCartaFreteDAL

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdTipoCartaFrete As Int32 = 0) As DbDataReader Implements ITipoCartaFreteDAL._consultar
        Dim SQL As String = TipoCartaFreteDALSQL._consultarSQLSelect(CdTipoCartaFrete)
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        ' The parameter is named @CdTipoCartaFrete without the underscore used by the insert and
        ' update commands, so it has to match the name written by the select builders.
        If CdTipoCartaFrete <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoCartaFrete", SqlDbType.Int)
                .Parameters("@CdTipoCartaFrete").Value = CdTipoCartaFrete
            End With
        End If
        Try
            Return cmd.ExecuteReader
        Catch ex As SqlException
            ' MergeSqlEParametro gets the command so the error text can carry the statement and
            ' its parameter values.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Follows the same binding rule as _consultar: a code of 0 adds no parameter, and the reader
    ''' stays open for the caller to close.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoCartaFrete As Int32) As DbDataReader Implements ITipoCartaFreteDAL._obter
        Dim SQL As String = TipoCartaFreteDALSQL._obterSQLSelect(CdTipoCartaFrete)
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        If CdTipoCartaFrete <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoCartaFrete", SqlDbType.Int)
                .Parameters("@CdTipoCartaFrete").Value = CdTipoCartaFrete
            End With
        End If
        Try
            Return cmd.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' The command is built with every parameter already declared, so each assignment below must
    ''' use exactly the names that _consultarComandoIncluir added, or the indexer lookup fails.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoCartaFreteBO As TipoCartaFreteBO) Implements ITipoCartaFreteDAL._incluir
        Dim Comando As DbCommand
        With BDados
            Comando = _consultarComandoIncluir(.Conexao)
        End With

        With TipoCartaFreteBO
            ' A code of 0 is sent as NULL, not 0, so the insert statement decides how a missing
            ' key is handled.
            If .CdTipoCartaFrete <> 0 Then
                Comando.Parameters("@Cd_TipoCartaFrete").Value = .CdTipoCartaFrete
            Else
                Comando.Parameters("@Cd_TipoCartaFrete").Value = Convert.DBNull
            End If

            ' A flag goes as NULL only when the property holds DBNull.Value; any other value is
            ' passed through as-is to the Bit parameter.
            If Not IsDBNull(.IcDigitarAdiantamento) Then
                Comando.Parameters("@Ic_DigitarAdiantamento").Value = .IcDigitarAdiantamento
            Else
                Comando.Parameters("@Ic_DigitarAdiantamento").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcDigitarCustoMercadoria) Then
                Comando.Parameters("@Ic_DigitarCustoMercadoria").Value = .IcDigitarCustoMercadoria
            Else
                Comando.Parameters("@Ic_DigitarCustoMercadoria").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcDigitarDescontoQuebra) Then
                Comando.Parameters("@Ic_DigitarDescontoQuebra").Value = .IcDigitarDescontoQuebra
            Else
                Comando.Parameters("@Ic_DigitarDescontoQuebra").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcDigitarDescontos) Then
                Comando.Parameters("@Ic_DigitarDescontos").Value = .IcDigitarDescontos
            Else
                Comando.Parameters("@Ic_DigitarDescontos").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcDigitarPeso) Then
                Comando.Parameters("@Ic_DigitarPeso").Value = .IcDigitarPeso
            Else
                Comando.Parameters("@Ic_DigitarPeso").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcDigitarValorMercadoria) Then
                Comando.Parameters("@Ic_DigitarValorMercadoria").Value = .IcDigitarValorMercadoria
            Else
                Comando.Parameters("@Ic_DigitarValorMercadoria").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            ' A name of Nothing becomes NULL. The parameter is declared as VarChar of size 40.
            If .NmTipoCartaFrete IsNot Nothing Then
                Comando.Parameters("@Nm_TipoCartaFrete").Value = .NmTipoCartaFrete
            Else
                Comando.Parameters("@Nm_TipoCartaFrete").Value = Convert.DBNull
            End If
        End With

        Try
            ' The command returns no rows; the affected row count is ignored.
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors _incluir value for value but uses the update statement, so a key of 0 becomes NULL
    ''' here as well.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoCartaFreteBO As TipoCartaFreteBO) Implements ITipoCartaFreteDAL._alterar
        Dim Comando As DbCommand
        With BDados
            Comando = _consultarComandoAtualizar(.Conexao)
        End With

        With TipoCartaFreteBO
            ' The key is bound like any other column, so the update statement uses it to find the
            ' row being changed.
            If .CdTipoCartaFrete <> 0 Then
                Comando.Parameters("@Cd_TipoCartaFrete").Value = .CdTipoCartaFrete
            Else
                Comando.Parameters("@Cd_TipoCartaFrete").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcDigitarAdiantamento) Then
                Comando.Parameters("@Ic_DigitarAdiantamento").Value = .IcDigitarAdiantamento
            Else
                Comando.Parameters("@Ic_DigitarAdiantamento").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcDigitarCustoMercadoria) Then
                Comando.Parameters("@Ic_DigitarCustoMercadoria").Value = .IcDigitarCustoMercadoria
            Else
                Comando.Parameters("@Ic_DigitarCustoMercadoria").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcDigitarDescontoQuebra) Then
                Comando.Parameters("@Ic_DigitarDescontoQuebra").Value = .IcDigitarDescontoQuebra
            Else
                Comando.Parameters("@Ic_DigitarDescontoQuebra").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcDigitarDescontos) Then
                Comando.Parameters("@Ic_DigitarDescontos").Value = .IcDigitarDescontos
            Else
                Comando.Parameters("@Ic_DigitarDescontos").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcDigitarPeso) Then
                Comando.Parameters("@Ic_DigitarPeso").Value = .IcDigitarPeso
            Else
                Comando.Parameters("@Ic_DigitarPeso").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcDigitarValorMercadoria) Then
                Comando.Parameters("@Ic_DigitarValorMercadoria").Value = .IcDigitarValorMercadoria
            Else
                Comando.Parameters("@Ic_DigitarValorMercadoria").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If .NmTipoCartaFrete IsNot Nothing Then
                Comando.Parameters("@Nm_TipoCartaFrete").Value = .NmTipoCartaFrete
            Else
                Comando.Parameters("@Nm_TipoCartaFrete").Value = Convert.DBNull
            End If
        End With

        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other writes, a code of 0 is bound as 0 and not converted to NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoCartaFrete As Int32) Implements ITipoCartaFreteDAL._excluir
        Dim Comando As DbCommand
        With BDados
            ' The factory receives the code but only declares the parameter; the value is set on
            ' the next line.
            Comando = _consultarComandoExcluir(.Conexao, CdTipoCartaFrete)
        End With
        Comando.Parameters("@Cd_TipoCartaFrete").Value = CdTipoCartaFrete
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the first column of the first row converts to a non-empty string. For
    ''' example, a scalar of 7 gives "7" and True.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoCartaFrete As Int32) As Boolean Implements ITipoCartaFreteDAL._existe
        Dim SQL As String = TipoCartaFreteDALSQL._existeSQLSelect(CdTipoCartaFrete)
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        If CdTipoCartaFrete <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoCartaFrete", SqlDbType.Int)
                .Parameters("@CdTipoCartaFrete").Value = CdTipoCartaFrete
            End With
        End If
        Try
            ' When no row comes back, ExecuteScalar returns Nothing, which VB compares as equal to
            ' String.Empty, so the method returns False.
            Dim ResultadoPesquisa As String = cmd.ExecuteScalar
            If ResultadoPesquisa <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' The scalar result is converted to Integer on return. An empty result gives Nothing, which
    ''' converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITipoCartaFreteDAL._consultarIdentificador
        Dim SQL As String = TipoCartaFreteDALSQL._consultarSQLSelectIdentificador()
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        Try
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the stored checksum number for one record, or 0 when the query yields NULL.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoCartaFrete As Int32) As Integer Implements ITipoCartaFreteDAL._obterNoCheckSum
        Dim SQL As String = TipoCartaFreteDALSQL._obterNoCheckSumSQLSelect(CdTipoCartaFrete)
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        If CdTipoCartaFrete <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoCartaFrete", SqlDbType.Int)
                .Parameters("@CdTipoCartaFrete").Value = CdTipoCartaFrete
            End With
        End If
        Try
            ' The query runs once to test for DBNull and a second time to get the value returned,
            ' so it costs two round trips to the database. For example, NULL gives 0 and 123 gives
            ' 123.
            If Not IsDBNull(cmd.ExecuteScalar) Then
                Return cmd.ExecuteScalar
            Else
                Return 0
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Binds only the record key, with 0 sent as NULL, and runs the checksum update statement for
    ''' that single row.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoCartaFreteBO As TipoCartaFreteBO) Implements ITipoCartaFreteDAL._atualizarCheckSumDeRegistroPAF
        Dim Comando As DbCommand
        With BDados
            Comando = _obterComandoCheckSumDeRegistroPAF(.Conexao)
        End With
        With TipoCartaFreteBO
            If .CdTipoCartaFrete <> 0 Then
                Comando.Parameters("@Cd_TipoCartaFrete").Value = .CdTipoCartaFrete
            Else
                Comando.Parameters("@Cd_TipoCartaFrete").Value = Convert.DBNull
            End If
        End With

        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The command has no parameters, so the statement applies to the table as a whole.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ITipoCartaFreteDAL._atualizarCheckSumDeTabelaPAF
        Dim Comando As DbCommand
        With BDados
            Comando = _obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)
        End With
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Valid means the scalar equals 0. For example, a count of 0 returns True and 3 returns False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ITipoCartaFreteDAL._validarCheckSumDeTabelaPAF
        Dim SQL As String
        SQL = TipoCartaFreteDALSQL._selectValidarCheckSumDeTabelaPAFSQL

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        ' Starts at False, so only a scalar result of exactly 0 changes the outcome.
        Dim Retorno As Boolean = False
        Try
            If cmd.ExecuteScalar = 0 Then
                Retorno = True
            End If
            Return Retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoCartaFreteBO As TipoCartaFreteBO) As Boolean Implements ITipoCartaFreteDAL._validarCheckSumDeRegistroPAF
        Dim SQL As String
        SQL = TipoCartaFreteDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        cmd.Parameters.Add("@Cd_TipoCartaFrete", SqlDbType.Int, 10, "Cd_TipoCartaFrete")
        ' A Boolean defaults to False, so any nonzero scalar leaves the result False.
        Dim Retorno As Boolean
        With TipoCartaFreteBO
            If .CdTipoCartaFrete <> 0 Then
                cmd.Parameters("@Cd_TipoCartaFrete").Value = .CdTipoCartaFrete
            Else
                cmd.Parameters("@Cd_TipoCartaFrete").Value = Convert.DBNull
            End If
        End With
        Try
            If cmd.ExecuteScalar = 0 Then
                Retorno = True
            End If
            Return Retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Declares the insert parameters with types and sizes but no values; _incluir must assign
    ''' every one before it runs the command.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = TipoCartaFreteDALSQL._consultarSQLInsert
        Dim cmd As New SqlCommand(SQL, conexao)
        ' The fourth argument maps each parameter to a source column name. The Bit size of 6 does
        ' not affect fixed-length bit values.
        cmd.Parameters.Add("@Cd_TipoCartaFrete", SqlDbType.Int, 10, "Cd_TipoCartaFrete")
        cmd.Parameters.Add("@Ic_DigitarAdiantamento", SqlDbType.Bit, 6, "Ic_DigitarAdiantamento")
        cmd.Parameters.Add("@Ic_DigitarCustoMercadoria", SqlDbType.Bit, 6, "Ic_DigitarCustoMercadoria")
        cmd.Parameters.Add("@Ic_DigitarDescontoQuebra", SqlDbType.Bit, 6, "Ic_DigitarDescontoQuebra")
        cmd.Parameters.Add("@Ic_DigitarDescontos", SqlDbType.Bit, 6, "Ic_DigitarDescontos")
        cmd.Parameters.Add("@Ic_DigitarPeso", SqlDbType.Bit, 6, "Ic_DigitarPeso")
        cmd.Parameters.Add("@Ic_DigitarValorMercadoria", SqlDbType.Bit, 6, "Ic_DigitarValorMercadoria")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Nm_TipoCartaFrete", SqlDbType.VarChar, 40, "Nm_TipoCartaFrete")
        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same parameter set as the insert factory, so a new column has to be added in
    ''' both factories and in both _incluir and _alterar.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = TipoCartaFreteDALSQL._consultarSQLUpdate
        Dim cmd As New SqlCommand(SQL, conexao)
        cmd.Parameters.Add("@Cd_TipoCartaFrete", SqlDbType.Int, 10, "Cd_TipoCartaFrete")
        cmd.Parameters.Add("@Ic_DigitarAdiantamento", SqlDbType.Bit, 6, "Ic_DigitarAdiantamento")
        cmd.Parameters.Add("@Ic_DigitarCustoMercadoria", SqlDbType.Bit, 6, "Ic_DigitarCustoMercadoria")
        cmd.Parameters.Add("@Ic_DigitarDescontoQuebra", SqlDbType.Bit, 6, "Ic_DigitarDescontoQuebra")
        cmd.Parameters.Add("@Ic_DigitarDescontos", SqlDbType.Bit, 6, "Ic_DigitarDescontos")
        cmd.Parameters.Add("@Ic_DigitarPeso", SqlDbType.Bit, 6, "Ic_DigitarPeso")
        cmd.Parameters.Add("@Ic_DigitarValorMercadoria", SqlDbType.Bit, 6, "Ic_DigitarValorMercadoria")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Nm_TipoCartaFrete", SqlDbType.VarChar, 40, "Nm_TipoCartaFrete")
        Return cmd
    End Function

    ''' <summary>
    ''' The code argument is not read here; _excluir sets the value after the command is built.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdTipoCartaFrete As Int32) As DbCommand
        Dim SQL As String = TipoCartaFreteDALSQL._consultarSQLDelete
        Dim cmd As New SqlCommand(SQL, conexao)
        cmd.Parameters.Add("@Cd_TipoCartaFrete", SqlDbType.Int, 10, "Cd_TipoCartaFrete")
        Return cmd
    End Function

    ''' <summary>
    ''' Builds the single-parameter command that _atualizarCheckSumDeRegistroPAF fills with the
    ''' record key.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = TipoCartaFreteDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim cmd As New SqlCommand(SQL, conexao)
        cmd.Parameters.Add("@Cd_TipoCartaFrete", SqlDbType.Int, 10, "Cd_TipoCartaFrete")
        Return cmd
    End Function


    ''' <summary>
    ''' Returns a command with no parameters, which _atualizarCheckSumDeTabelaPAF runs unchanged.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = TipoCartaFreteDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim cmd As New SqlCommand(SQL, conexao)
        Return cmd
    End Function

End Class
