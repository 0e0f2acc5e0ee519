' Reads and writes TipoRecebimentoECF records on SQL Server over the connection held by a
' BancoDeDados object, using SQL text supplied by TipoRecebimentoECFDALSQL. Each data-access
' method implements a member of ITipoRecebimentoECFDAL. The write methods take a prepared command
' from a private builder in the Comando region, fill its parameter values from the business
' object, then execute it. Reads return an open data reader or a scalar. Each data-access method
' wraps a SqlException in an ExecuteSqlException that carries the command text merged with its
' parameters, and rethrows any other exception.
Imports BriviLio.Valor.Comum
Imports System.Data.Common

Public Class TipoRecebimentoECFDALSqlServer
    Implements ITipoRecebimentoECFDAL

#Region "Métodos"

#Region "Leitura"

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdTipoRecebimentoECF As Integer = 0) As System.Data.Common.DbDataReader Implements ITipoRecebimentoECFDAL._consultar

        Dim SQL As String = TipoRecebimentoECFDALSQL._consultarSQLSelect(CdTipoRecebimentoECF)
        Dim Cmd As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdTipoRecebimentoECF <> 0 Then
            With Cmd
                .Parameters.Add("@CdTipoRecebimentoECF", SqlDbType.Int)
                .Parameters("@CdTipoRecebimentoECF").Value = CdTipoRecebimentoECF
            End With
        End If

        Try
            Return Cmd.ExecuteReader

        Catch ex As SqlClient.SqlException
            ' MergeSqlEParametro receives the command, so the raised error shows both the SQL text
            ' and the parameter values that were bound.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Works like _consultar but takes its text from _obterSQLSelect. The open reader is handed to
    ''' the caller, and a code of 0 leaves the command without parameters.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoRecebimentoECF As Integer) As System.Data.Common.DbDataReader Implements ITipoRecebimentoECFDAL._obter

        Dim SQL As String = TipoRecebimentoECFDALSQL._obterSQLSelect(CdTipoRecebimentoECF)
        Dim Cmd As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdTipoRecebimentoECF <> 0 Then
            With Cmd
                .Parameters.Add("@CdTipoRecebimentoECF", SqlDbType.Int)
                .Parameters("@CdTipoRecebimentoECF").Value = CdTipoRecebimentoECF
            End With
        End If

        Try
            Return Cmd.ExecuteReader

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Persistencia"

    ''' <summary>
    ''' The command comes from _consultarComandoIncluir with all four parameters declared but
    ''' without values. Every parameter must get a value here or DBNull before execution.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoRecebimentoECFBO As TipoRecebimentoECFBO) Implements ITipoRecebimentoECFDAL._incluir

        Dim Cmd As DbCommand = Me._consultarComandoIncluir(BDados.Conexao)
        With TipoRecebimentoECFBO
            ';;;;;;;;;;;;;;;;;;;;;;
            If .CdTipoRecebimentoECF <> Nothing Then
                Cmd.Parameters("@Cd_TipoRecebimentoECF").Value = .CdTipoRecebimentoECF
            Else
                Cmd.Parameters("@Cd_TipoRecebimentoECF").Value = Convert.DBNull
            End If
            ';;;;;;;;;;;;;;;;;;;;;;
            If Not IsDBNull(.IcSincronizado) Then
                Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            ';;;;;;;;;;;;;;;;;;;;;;
            If .NmTipoRecebimentoECF IsNot Nothing Then
                Cmd.Parameters("@Nm_TipoRecebimentoECF").Value = .NmTipoRecebimentoECF
            Else
                Cmd.Parameters("@Nm_TipoRecebimentoECF").Value = Convert.DBNull
            End If
            ';;;;;;;;;;;;;;;;;;;;;;
            If Not IsDBNull(.NoChecksumPAF) Then
                Cmd.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
            Else
                Cmd.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
            End If
        End With

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Fills the same four parameters as _incluir, but on the update command. The code parameter
    ''' presumably selects the row, so a code of 0 is sent as NULL.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoRecebimentoECFBO As TipoRecebimentoECFBO) Implements ITipoRecebimentoECFDAL._alterar

        Dim Cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With TipoRecebimentoECFBO
            ';;;;;;;;;;;;;;;;;;;;;;
            If .CdTipoRecebimentoECF <> Nothing Then
                Cmd.Parameters("@Cd_TipoRecebimentoECF").Value = .CdTipoRecebimentoECF
            Else
                Cmd.Parameters("@Cd_TipoRecebimentoECF").Value = Convert.DBNull
            End If
            ';;;;;;;;;;;;;;;;;;;;;;
            If Not IsDBNull(.IcSincronizado) Then
                Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            ';;;;;;;;;;;;;;;;;;;;;;
            If .NmTipoRecebimentoECF IsNot Nothing Then
                Cmd.Parameters("@Nm_TipoRecebimentoECF").Value = .NmTipoRecebimentoECF
            Else
                Cmd.Parameters("@Nm_TipoRecebimentoECF").Value = Convert.DBNull
            End If
            ';;;;;;;;;;;;;;;;;;;;;;
            If Not IsDBNull(.NoChecksumPAF) Then
                Cmd.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
            Else
                Cmd.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
            End If
        End With

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    ''' <summary>
    ''' The builder ignores the code it receives and only declares the parameter. The value is
    ''' assigned on the next line.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoRecebimentoECF As Integer) Implements ITipoRecebimentoECFDAL._excluir

        Dim Cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdTipoRecebimentoECF)
        Cmd.Parameters("@Cd_TipoRecebimentoECF").Value = CdTipoRecebimentoECF
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' The scalar is converted to String before the test. No row gives Nothing, which VB compares
    ''' equal to String.Empty, so the method returns False. A value such as 5 becomes "5" and
    ''' returns True.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoRecebimentoECF As Integer) As Boolean Implements ITipoRecebimentoECFDAL._existe

        Dim SQL As String = TipoRecebimentoECFDALSQL._existeSQLSelect(CdTipoRecebimentoECF)
        Dim Cmd As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdTipoRecebimentoECF <> 0 Then
            With Cmd
                .Parameters.Add("@CdTipoRecebimentoECF", SqlDbType.Int)
                .Parameters("@CdTipoRecebimentoECF").Value = CdTipoRecebimentoECF
            End With
        End If

        Dim st As String

        Try

            st = Cmd.ExecuteScalar

            If st <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the single value from the identifier query, implicitly converted to Integer. The
    ''' method adds no parameters, so that SQL text must need none.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITipoRecebimentoECFDAL._consultarIdentificador

        Dim SQL As String = TipoRecebimentoECFDALSQL._consultarSQLSelectIdentificador()
        Dim Cmd As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        Try

            Return Cmd.ExecuteScalar

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' A zero code adds no parameter, as in _consultar. A DBNull result maps to 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoRecebimentoECF As Integer) As Integer Implements ITipoRecebimentoECFDAL._obterNoCheckSum

        Dim SQL As String = TipoRecebimentoECFDALSQL._obterNoCheckSumSQLSelect(CdTipoRecebimentoECF)
        Dim Cmd As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdTipoRecebimentoECF <> 0 Then
            With Cmd
                .Parameters.Add("@CdTipoRecebimentoECF", SqlDbType.Int)
                .Parameters("@CdTipoRecebimentoECF").Value = CdTipoRecebimentoECF
            End With
        End If

        Try

            ' The query runs once for this null test and again to produce the returned value. Both
            ' results come from separate executions.
            If IsDBNull(Cmd.ExecuteScalar) Then
                Return 0
            Else
                Return Cmd.ExecuteScalar
            End If

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Binds only the record code on the command from _obterComandoCheckSumDeRegistroPAF. The
    ''' checksum itself is whatever that SQL computes on the server.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoRecebimentoECFBO As TipoRecebimentoECFBO) Implements ITipoRecebimentoECFDAL._atualizarCheckSumDeRegistroPAF

        Dim Cmd As DbCommand = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With TipoRecebimentoECFBO
            ';;;;;;;;;;;;;;;;;;;;;;
            If .CdTipoRecebimentoECF <> Nothing Then
                Cmd.Parameters("@Cd_TipoRecebimentoECF").Value = .CdTipoRecebimentoECF
            Else
                Cmd.Parameters("@Cd_TipoRecebimentoECF").Value = Convert.DBNull
            End If
        End With
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-level checksum update with no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ITipoRecebimentoECFDAL._atualizarCheckSumDeTabelaPAF
        Dim Cmd As DbCommand = Me._obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Ret starts as False and becomes True only when the scalar equals 0. Any other number returns
    ''' False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ITipoRecebimentoECFDAL._validarCheckSumDeTabelaPAF

        Dim SQL As String = TipoRecebimentoECFDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim Cmd As New SqlClient.SqlCommand(SQL, BDados.Conexao)
        Dim Ret As Boolean = False

        Try
            If Cmd.ExecuteScalar = 0 Then
                Ret = True
            End If

            Return Ret

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' The parameter is declared here, not by a builder, and a code of 0 is bound as NULL. Ret is
    ''' left at its default False unless the scalar equals 0.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoRecebimentoECFBO As TipoRecebimentoECFBO) As Boolean Implements ITipoRecebimentoECFDAL._validarCheckSumDeRegistroPAF

        Dim SQL As String = TipoRecebimentoECFDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim Cmd As New SqlClient.SqlCommand(SQL, BDados.Conexao)
        Dim Ret As Boolean

        Cmd.Parameters.Add("@Cd_TipoRecebimentoECF", SqlDbType.Int)

        With TipoRecebimentoECFBO
            ';;;;;;;;;;;;;;;;;;;;;;
            If .CdTipoRecebimentoECF <> Nothing Then
                Cmd.Parameters("@Cd_TipoRecebimentoECF").Value = .CdTipoRecebimentoECF
            Else
                Cmd.Parameters("@Cd_TipoRecebimentoECF").Value = Convert.DBNull
            End If
        End With


        Try
            If Cmd.ExecuteScalar = 0 Then
                Ret = True
            End If

            Return Ret

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#End Region

#Region "Comando"

    ''' <summary>
    ''' Declares the four insert parameters with types and sizes but no values. The Int size of 10
    ''' and the Bit size of 6 have no effect on fixed-length types, while VarChar 25 limits the name
    ''' text sent. The source-column names matter only to a data adapter, because values are
    ''' assigned directly by the callers.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim SQL As String = TipoRecebimentoECFDALSQL._consultarSQLInsert
        Dim command As New SqlClient.SqlCommand(SQL, conexao)

        With command
            .Parameters.Add("@Cd_TipoRecebimentoECF", SqlDbType.Int, 10, "Cd_TipoRecebimentoECF")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_TipoRecebimentoECF", SqlDbType.VarChar, 25, "Nm_TipoRecebimentoECF")
            .Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
        End With

        Return command
    End Function

    ''' <summary>
    ''' Builds the same parameter set as the insert command, so _alterar can fill both the same way.
    ''' A column added to either SQL text needs a matching parameter in both builders.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim SQL As String = TipoRecebimentoECFDALSQL._consultarSQLUpdate
        Dim command As New SqlClient.SqlCommand(SQL, conexao)

        With command
            .Parameters.Add("@Cd_TipoRecebimentoECF", SqlDbType.Int, 10, "Cd_TipoRecebimentoECF")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_TipoRecebimentoECF", SqlDbType.VarChar, 25, "Nm_TipoRecebimentoECF")
            .Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
        End With

        Return command
    End Function

    ''' <summary>
    ''' CdTipoRecebimentoECF is accepted but not used. _excluir sets the value after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdTipoRecebimentoECF As Integer) As System.Data.Common.DbCommand

        Dim SQL As String = TipoRecebimentoECFDALSQL._consultarSQLDelete
        Dim command As New SqlClient.SqlCommand(SQL, conexao)

        With command
            .Parameters.Add("@Cd_TipoRecebimentoECF", SqlDbType.Int, 10, "Cd_TipoRecebimentoECF")
        End With

        Return command

    End Function

    ''' <summary>
    ''' Declares only the code parameter for the per-record checksum update. Its caller,
    ''' _atualizarCheckSumDeRegistroPAF, assigns the value.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand

        Dim SQL As String = TipoRecebimentoECFDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim command As New SqlClient.SqlCommand(SQL, conexao)

        With command
            .Parameters.Add("@Cd_TipoRecebimentoECF", SqlDbType.Int, 10, "Cd_TipoRecebimentoECF")
        End With

        Return command
    End Function

    ''' <summary>
    ''' Returns a command with no parameters, because the table-wide checksum update needs no input.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand

        Dim SQL As String = TipoRecebimentoECFDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Dim command As New SqlClient.SqlCommand(SQL, conexao)

        Return command
    End Function

#End Region

End Class
