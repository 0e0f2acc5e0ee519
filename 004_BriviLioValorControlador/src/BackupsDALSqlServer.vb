' Implements the SQL Server side of the IBackupsDAL contract for backup configuration records:
' reading them through data readers or scalars, and inserting, updating and deleting them. Each
' method takes SQL text from BackupsDALSQL and binds it to the connection held by the BancoDeDados
' object. It then adds SqlClient parameters and runs the command; the connection is always cast to
' SqlConnection, so BDados must carry a SQL Server connection. Lookups add a parameter only for a
' filter that is nonzero or nonempty, and pass the same values to the SQL builder, whose text must
' reference exactly those placeholders. Writes fill a prebuilt command from a BackupsBO or from
' loose arguments, mapping absent values to DBNull or an empty string, and each SqlException from
' running a command is rethrown wrapped in ExecuteSqlException.
#Region "Option/Imports"
Option Explicit On
Option Strict On

Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.Common
Imports System.Data.SqlClient

#End Region

''' <summary>
''' Every member except _obterConfiguracaoBackup is Private, so callers reach them only through an
''' IBackupsDAL reference; _obterConfiguracaoBackup is Public and can also be called on the class
''' directly.
''' </summary>
Public Class BackupsDALSqlServer
    Implements IBackupsDAL

#Region "Comum"

    ''' <summary>
    ''' Builds the insert command with all ten parameters declared but without values; _incluir
    ''' assigns every value before executing. The fourth Add argument is only a source column name,
    ''' used if the command is given to a data adapter. DirectCast throws InvalidCastException if
    ''' the connection is not a SqlConnection.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim SQL As String = BackupsDALSQL._consultarSQLInsert
        Dim cmd As New SqlCommand(SQL, DirectCast(conexao, SqlConnection))

        cmd.Parameters.Add("@DsCaminhoBackupEspelho1", SqlDbType.VarChar, 250, "DsCaminhoBackupEspelho1")
        cmd.Parameters.Add("@DsCaminhoBackupEspelho2", SqlDbType.VarChar, 250, "DsCaminhoBackupEspelho2")
        cmd.Parameters.Add("@DsCaminhoBackupLocal", SqlDbType.VarChar, 250, "DsCaminhoBackupLocal")
        cmd.Parameters.Add("@DsCaminhoBackupNuvem", SqlDbType.VarChar, 250, "DsCaminhoBackupNuvem")
        cmd.Parameters.Add("@IdBackup", SqlDbType.Int, 10, "IdBackup")
        cmd.Parameters.Add("@IdCliente", SqlDbType.Int, 10, "IdCliente")
        cmd.Parameters.Add("@IdDispositivo", SqlDbType.Int, 10, "IdDispositivo")
        cmd.Parameters.Add("@NmBD", SqlDbType.VarChar, 50, "NmBD")
        cmd.Parameters.Add("@NmEstanciaBD", SqlDbType.VarChar, 50, "NmEstanciaBD")
        cmd.Parameters.Add("@NoPlanoDeBackup", SqlDbType.Int, 10, "NoPlanoDeBackup")

        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same ten parameters as the insert command, so _alterar can fill them with the
    ''' same mapping _incluir uses; only the SQL text differs.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim SQL As String = BackupsDALSQL._consultarSQLUpdate
        Dim cmd As New SqlCommand(SQL, DirectCast(conexao, SqlConnection))

        cmd.Parameters.Add("@DsCaminhoBackupEspelho1", SqlDbType.VarChar, 250, "DsCaminhoBackupEspelho1")
        cmd.Parameters.Add("@DsCaminhoBackupEspelho2", SqlDbType.VarChar, 250, "DsCaminhoBackupEspelho2")
        cmd.Parameters.Add("@DsCaminhoBackupLocal", SqlDbType.VarChar, 250, "DsCaminhoBackupLocal")
        cmd.Parameters.Add("@DsCaminhoBackupNuvem", SqlDbType.VarChar, 250, "DsCaminhoBackupNuvem")
        cmd.Parameters.Add("@IdBackup", SqlDbType.Int, 10, "IdBackup")
        cmd.Parameters.Add("@IdCliente", SqlDbType.Int, 10, "IdCliente")
        cmd.Parameters.Add("@IdDispositivo", SqlDbType.Int, 10, "IdDispositivo")
        cmd.Parameters.Add("@NmBD", SqlDbType.VarChar, 50, "NmBD")
        cmd.Parameters.Add("@NmEstanciaBD", SqlDbType.VarChar, 50, "NmEstanciaBD")
        cmd.Parameters.Add("@NoPlanoDeBackup", SqlDbType.Int, 10, "NoPlanoDeBackup")

        Return cmd
    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef IdBackup As Int32) As DbCommand

        Dim SQL As String = BackupsDALSQL._consultarSQLDelete
        Dim cmd As New SqlCommand(SQL, DirectCast(conexao, SqlConnection))

        cmd.Parameters.Add("@IdBackup", SqlDbType.Int, 10, "IdBackup")

        Return cmd
    End Function

    Private Function ConsultarComandoIncluirDadosNaTabelaBackupComBaseNoArquivoLocal(ByRef conexao As DbConnection) As DbCommand

        Dim SQL As String = BackupsDALSQL._consultarBackupSQL
        Dim cmd As New SqlCommand(SQL, DirectCast(conexao, SqlConnection))

        cmd.Parameters.Add("@IdBackup", SqlDbType.Int, 10, "IdBackup")
        cmd.Parameters.Add("@IdCliente", SqlDbType.Int, 10, "IdCliente")
        cmd.Parameters.Add("@IdDispositivo", SqlDbType.Int, 10, "IdDispositivo")
        cmd.Parameters.Add("@NoPlanoDeBackup", SqlDbType.Int, 10, "NoPlanoDeBackup")
        cmd.Parameters.Add("@DsCaminhoBackupLocal", SqlDbType.VarChar, 250, "DsCaminhoBackupLocal")
        cmd.Parameters.Add("@DsCaminhoBackupEspelho1", SqlDbType.VarChar, 250, "DsCaminhoBackupEspelho1")
        cmd.Parameters.Add("@DsCaminhoBackupEspelho2", SqlDbType.VarChar, 250, "DsCaminhoBackupEspelho2")
        cmd.Parameters.Add("@NmEstanciaBD", SqlDbType.VarChar, 50, "NmEstanciaBD")
        cmd.Parameters.Add("@NmBD", SqlDbType.VarChar, 50, "NmBD")

        Return cmd
    End Function

#End Region

#Region "Membros de IBackupsDAL"

    ''' <summary>
    ''' Returns an open data reader over backups filtered by any combination of IdBackup, IdCliente
    ''' and IdDispositivo, where 0 means no filter for that column. The caller must read and close
    ''' the reader; closing it leaves BDados.Conexao open, because ExecuteReader is called without
    ''' CommandBehavior.CloseConnection, and while it is open the connection cannot run another
    ''' command unless multiple active result sets are enabled.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, _
                      Optional ByVal IdBackup As Int32 = 0, _
                      Optional ByVal IdCliente As Int32 = 0, _
                      Optional ByVal IdDispositivo As Int32 = 0) As System.Data.Common.DbDataReader _
        Implements IBackupsDAL._consultar

        ' The builder receives the same three values as the parameter checks below. For example, a
        ' call with (0, 7, 0) adds only @IdCliente = 7, so text that still referenced @IdBackup
        ' would be rejected as an undeclared variable.
        Dim SQL As String = BackupsDALSQL._consultarSQLSelect(IdBackup, _
                                                              IdCliente, _
                                                              IdDispositivo)
        Dim cmd As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))

        ' Zero is the no-filter value, so a real IdBackup of 0 can never be searched for.
        If IdBackup <> 0 Then
            With cmd
                .Parameters.Add("@IdBackup", SqlDbType.Int)
                .Parameters("@IdBackup").Value = IdBackup
            End With
        End If

        If IdCliente <> 0 Then
            With cmd
                .Parameters.Add("@IdCliente", SqlDbType.Int)
                .Parameters("@IdCliente").Value = IdCliente
            End With
        End If

        If IdDispositivo <> 0 Then
            With cmd
                .Parameters.Add("@IdDispositivo", SqlDbType.Int)
                .Parameters("@IdDispositivo").Value = IdDispositivo
            End With
        End If

        ' Runs inside the Try so that a SqlException is wrapped with a message built by
        ' ParaString.MergeSqlEParametro from the command and the exception, keeping the original
        ' as the inner exception; any other exception object is thrown again.
        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Private Function _obter(ByRef BDados As BancoDeDados, _
                     ByRef IdBackup As Int32) As System.Data.Common.DbDataReader _
        Implements IBackupsDAL._obter

        Dim SQL As String = BackupsDALSQL._obterSQLSelect(IdBackup)
        Dim cmd As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))

        If IdBackup <> 0 Then
            With cmd
                .Parameters.Add("@IdBackup", SqlDbType.Int)
                .Parameters("@IdBackup").Value = IdBackup
            End With
        End If

        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Private Sub _incluir(ByRef BDados As BancoDeDados, _
                  ByRef BackupsBO As BackupsBO) Implements IBackupsDAL._incluir
        Dim cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With BackupsBO

            If Not .DsCaminhoBackupEspelho1 Is Nothing Then
                cmd.Parameters("@DsCaminhoBackupEspelho1").Value = .DsCaminhoBackupEspelho1
            Else
                cmd.Parameters("@DsCaminhoBackupEspelho1").Value = String.Empty
            End If

            If Not .DsCaminhoBackupEspelho2 Is Nothing Then
                cmd.Parameters("@DsCaminhoBackupEspelho2").Value = .DsCaminhoBackupEspelho2
            Else
                cmd.Parameters("@DsCaminhoBackupEspelho2").Value = String.Empty
            End If

            If Not .DsCaminhoBackupLocal Is Nothing Then
                cmd.Parameters("@DsCaminhoBackupLocal").Value = .DsCaminhoBackupLocal
            Else
                cmd.Parameters("@DsCaminhoBackupLocal").Value = String.Empty
            End If

            If Not .DsCaminhoBackupNuvem Is Nothing Then
                cmd.Parameters("@DsCaminhoBackupNuvem").Value = .DsCaminhoBackupNuvem
            Else
                cmd.Parameters("@DsCaminhoBackupNuvem").Value = String.Empty
            End If

            ' A zero id is sent as NULL, so the literal value 0 never reaches the database for the
            ' three id columns.
            If Not .IdBackup = 0 Then
                cmd.Parameters("@IdBackup").Value = .IdBackup
            Else
                cmd.Parameters("@IdBackup").Value = Convert.DBNull
            End If

            If Not .IdCliente = 0 Then
                cmd.Parameters("@IdCliente").Value = .IdCliente
            Else
                cmd.Parameters("@IdCliente").Value = Convert.DBNull
            End If

            If Not .IdDispositivo = 0 Then
                cmd.Parameters("@IdDispositivo").Value = .IdDispositivo
            Else
                cmd.Parameters("@IdDispositivo").Value = Convert.DBNull
            End If

            If Not .NmBD Is Nothing Then
                cmd.Parameters("@NmBD").Value = .NmBD
            Else
                cmd.Parameters("@NmBD").Value = String.Empty
            End If

            If Not .NmEstanciaBD Is Nothing Then
                cmd.Parameters("@NmEstanciaBD").Value = .NmEstanciaBD
            Else
                cmd.Parameters("@NmEstanciaBD").Value = String.Empty
            End If

            ' NoPlanoDeBackup is tested with IsDBNull rather than compared with zero, so a plan
            ' number of 0 is sent as 0, not NULL.
            If Not IsDBNull(.NoPlanoDeBackup) Then
                cmd.Parameters("@NoPlanoDeBackup").Value = .NoPlanoDeBackup
            Else
                cmd.Parameters("@NoPlanoDeBackup").Value = Convert.DBNull
            End If

        End With
        ' The affected-row count from ExecuteNonQuery is discarded, so a statement that affects no
        ' rows returns normally.
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Updates a row using the same value mapping as _incluir: Nothing becomes an empty string, and
    ''' a zero id becomes DBNull. The row count is discarded, so a statement that affects no rows
    ''' still returns normally.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, _
                  ByRef BackupsBO As BackupsBO) Implements IBackupsDAL._alterar

        Dim cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With BackupsBO

            If Not .DsCaminhoBackupEspelho1 Is Nothing Then
                cmd.Parameters("@DsCaminhoBackupEspelho1").Value = .DsCaminhoBackupEspelho1
            Else
                cmd.Parameters("@DsCaminhoBackupEspelho1").Value = String.Empty
            End If

            If Not .DsCaminhoBackupEspelho2 Is Nothing Then
                cmd.Parameters("@DsCaminhoBackupEspelho2").Value = .DsCaminhoBackupEspelho2
            Else
                cmd.Parameters("@DsCaminhoBackupEspelho2").Value = String.Empty
            End If

            If Not .DsCaminhoBackupLocal Is Nothing Then
                cmd.Parameters("@DsCaminhoBackupLocal").Value = .DsCaminhoBackupLocal
            Else
                cmd.Parameters("@DsCaminhoBackupLocal").Value = String.Empty
            End If

            If Not .DsCaminhoBackupNuvem Is Nothing Then
                cmd.Parameters("@DsCaminhoBackupNuvem").Value = .DsCaminhoBackupNuvem
            Else
                cmd.Parameters("@DsCaminhoBackupNuvem").Value = String.Empty
            End If

            If Not .IdBackup = 0 Then
                cmd.Parameters("@IdBackup").Value = .IdBackup
            Else
                cmd.Parameters("@IdBackup").Value = Convert.DBNull
            End If

            If Not .IdCliente = 0 Then
                cmd.Parameters("@IdCliente").Value = .IdCliente
            Else
                cmd.Parameters("@IdCliente").Value = Convert.DBNull
            End If

            If Not .IdDispositivo = 0 Then
                cmd.Parameters("@IdDispositivo").Value = .IdDispositivo
            Else
                cmd.Parameters("@IdDispositivo").Value = Convert.DBNull
            End If

            If Not .NmBD Is Nothing Then
                cmd.Parameters("@NmBD").Value = .NmBD
            Else
                cmd.Parameters("@NmBD").Value = String.Empty
            End If

            If Not .NmEstanciaBD Is Nothing Then
                cmd.Parameters("@NmEstanciaBD").Value = .NmEstanciaBD
            Else
                cmd.Parameters("@NmEstanciaBD").Value = String.Empty
            End If

            If Not IsDBNull(.NoPlanoDeBackup) Then
                cmd.Parameters("@NoPlanoDeBackup").Value = .NoPlanoDeBackup
            Else
                cmd.Parameters("@NoPlanoDeBackup").Value = Convert.DBNull
            End If

        End With
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Deletes by IdBackup. A zero id is sent as 0, not NULL as the writes above would send it, and
    ''' a statement that affects no rows raises no error because the row count is discarded.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, _
                  ByRef IdBackup As Int32) Implements IBackupsDAL._excluir
        Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, IdBackup)

        cmd.Parameters("@IdBackup").Value = IdBackup

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Reports whether the existence query returns a value. With IdBackup 0 no parameter is added,
    ''' which the text from _existeSQLSelect(0) must match.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, _
                      ByRef IdBackup As Int32) As Boolean Implements IBackupsDAL._existe

        Dim SQL As String = BackupsDALSQL._existeSQLSelect(IdBackup)
        Dim cmd As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))
        Dim DsSelect As String

        If IdBackup <> 0 Then
            With cmd
                .Parameters.Add("@IdBackup", SqlDbType.Int)
                .Parameters("@IdBackup").Value = IdBackup
            End With
        End If

        Try
            ' When no row comes back, ExecuteScalar gives Nothing and CStr leaves it Nothing; VB
            ' string comparison treats Nothing as equal to String.Empty, so that case yields
            ' False. A nonempty first column yields True, and an empty string in that column
            ' yields False.
            DsSelect = CStr(cmd.ExecuteScalar())
            If Not DsSelect = String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the first column of the first row from _consultarSQLSelectIdentificador as an Int32;
    ''' _inserirDadosNaTabelaBackupComBaseNoArquivoLocal uses it as the IdBackup of the row it
    ''' inserts.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IBackupsDAL._consultarIdentificador

        Dim SQL As String = BackupsDALSQL._consultarSQLSelectIdentificador
        Dim cmd As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))

        Try
            ' CInt(Nothing) is 0, so an empty result gives 0, which that insert then sends as
            ' NULL. A DBNull result makes CInt throw InvalidCastException, which passes through
            ' the generic catch.
            Return CInt(cmd.ExecuteScalar())
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the scalar from _obterNoCheckSumSQLSelect as an Int32, or 0 when the database
    ''' returns NULL.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                       ByRef IdBackup As Int32) As Int32 Implements IBackupsDAL._obterNoCheckSum

        Dim SQL As String = BackupsDALSQL._obterNoCheckSumSQLSelect(IdBackup)
        Dim cmd As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))

        If IdBackup <> 0 Then
            With cmd
                .Parameters.Add("@IdBackup", SqlDbType.Int)
                .Parameters("@IdBackup").Value = IdBackup
            End With
        End If

        Try
            ' The query runs once for the DBNull test and again to read the value. If no row comes
            ' back, ExecuteScalar gives Nothing, IsDBNull is False, and CInt(Nothing) returns 0.
            If IsDBNull(cmd.ExecuteScalar()) Then
                Return (0)
            Else
                Return CInt(cmd.ExecuteScalar())
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Filters by client and device name instead of by ids; an empty string means no filter for
    ''' that name. The VarChar parameters have no explicit size, so SqlClient sizes them from the
    ''' assigned value.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal NmCliente As String = "", Optional ByVal NmDispositivo As String = "") As System.Data.Common.DbDataReader Implements IBackupsDAL._consultar
        Dim SQL As String = BackupsDALSQL._consultarSQLSelect(NmCliente, NmDispositivo)
        Dim cmd As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))

        ' Nothing also compares equal to String.Empty in VB, so a Nothing name is skipped the same
        ' way as an empty one.
        If NmCliente <> String.Empty Then
            With cmd
                .Parameters.Add("@NmCliente", SqlDbType.VarChar)
                .Parameters("@NmCliente").Value = NmCliente
            End With
        End If
        If NmDispositivo <> String.Empty Then
            With cmd
                .Parameters.Add("@NmDispositivo", SqlDbType.VarChar)
                .Parameters("@NmDispositivo").Value = NmDispositivo
            End With
        End If

        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Public Function _obterConfiguracaoBackup(ByRef BDados As BancoDeDados, _
                                             Optional ByVal IdBackup As Int32 = 0, _
                                             Optional ByVal IdCliente As Int32 = 0, _
                                             Optional ByVal IdDispositivo As Int32 = 0, _
                                             Optional ByVal NmDispositivo As String = "", _
                                             Optional ByVal DsSerie As String = "") As System.Data.Common.DbDataReader Implements IBackupsDAL._obterConfiguracaoBackup

        Dim SQL As String = BackupsDALSQL._obterConfiguracaoBackupSQLSelect(IdBackup, _
                                                                            IdCliente, _
                                                                            IdDispositivo, _
                                                                            NmDispositivo, _
                                                                            DsSerie)
        Dim cmd As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))

        If IdBackup <> 0 Then
            With cmd
                .Parameters.Add("@IdBackup", SqlDbType.Int)
                .Parameters("@IdBackup").Value = IdBackup
            End With
        End If

        If IdCliente <> 0 Then
            With cmd
                .Parameters.Add("@IdCliente", SqlDbType.Int)
                .Parameters("@IdCliente").Value = IdCliente
            End With
        End If

        If IdDispositivo <> 0 Then
            With cmd
                .Parameters.Add("@IdDispositivo", SqlDbType.Int)
                .Parameters("@IdDispositivo").Value = IdDispositivo
            End With
        End If

        If NmDispositivo <> String.Empty Then
            With cmd
                .Parameters.Add("@NmDispositivo", SqlDbType.VarChar)
                .Parameters("@NmDispositivo").Value = NmDispositivo
            End With
        End If

        If DsSerie <> String.Empty Then
            With cmd
                .Parameters.Add("@DsSerie", SqlDbType.VarChar)
                .Parameters("@DsSerie").Value = DsSerie
            End With
        End If

        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Inserts a backup row from loose values after deriving two of them from the database.
    ''' IdBackup is replaced by _consultarIdentificador and IdDispositivo by the device lookup, so
    ''' the values passed for those two are ignored. Both are ByVal, so the caller never sees the
    ''' derived ids, and DsSerieHD and NmDispositivo serve only the lookup and are not written.
    ''' </summary>
    Private Sub _inserirDadosNaTabelaBackupComBaseNoArquivoLocal(ByRef BDados As BancoDeDados, _
                                                         ByVal IdBackup As Int32, _
                                                         ByVal IdCliente As Int32, _
                                                         ByVal IdDispositivo As Int32, _
                                                         ByVal NoPlanoDeBackup As Integer, _
                                                         ByVal DsCaminhoBackupLocal As String, _
                                                         ByVal DsCaminhoBackupEspelho1 As String, _
                                                         ByVal DsCaminhoBackupEspelho2 As String, _
                                                         ByVal NmEstanciaBD As String, _
                                                         ByVal NmBD As String, _
                                                         ByVal DsSerieHD As String, _
                                                         ByVal NmDispositivo As String) Implements IBackupsDAL._inserirDadosNaTabelaBackupComBaseNoArquivoLocal

        ' Both lookups run on BDados before the insert and outside this method's Try; their
        ' SqlExceptions arrive already wrapped by their own catches.
        IdBackup = _consultarIdentificador(BDados)
        ' A lookup that finds no device gives 0, and the insert then sends @IdDispositivo as NULL.
        IdDispositivo = _obterIdDispositivo(BDados, _
                                            IdCliente, _
                                            DsSerieHD, _
                                            NmDispositivo)

        Dim oCommand As DbCommand = ConsultarComandoIncluirDadosNaTabelaBackupComBaseNoArquivoLocal(BDados.Conexao)

        If IdBackup <> 0 Then
            oCommand.Parameters("@IdBackup").Value = IdBackup
        Else
            oCommand.Parameters("@IdBackup").Value = Convert.DBNull
        End If

        If IdCliente <> 0 Then
            oCommand.Parameters("@IdCliente").Value = IdCliente
        Else
            oCommand.Parameters("@IdCliente").Value = Convert.DBNull
        End If

        If IdDispositivo <> 0 Then
            oCommand.Parameters("@IdDispositivo").Value = IdDispositivo
        Else
            oCommand.Parameters("@IdDispositivo").Value = Convert.DBNull
        End If

        ' Here a plan number of 0 becomes NULL, whereas _incluir and _alterar send 0.
        If NoPlanoDeBackup <> 0 Then
            oCommand.Parameters("@NoPlanoDeBackup").Value = NoPlanoDeBackup
        Else
            oCommand.Parameters("@NoPlanoDeBackup").Value = Convert.DBNull
        End If

        ' Missing paths become NULL here, whereas _incluir and _alterar send an empty string; the
        ' instance and database names below still fall back to an empty string.
        If Not DsCaminhoBackupLocal Is Nothing Then
            oCommand.Parameters("@DsCaminhoBackupLocal").Value = DsCaminhoBackupLocal
        Else
            oCommand.Parameters("@DsCaminhoBackupLocal").Value = Convert.DBNull
        End If

        If Not DsCaminhoBackupEspelho1 Is Nothing Then
            oCommand.Parameters("@DsCaminhoBackupEspelho1").Value = DsCaminhoBackupEspelho1
        Else
            oCommand.Parameters("@DsCaminhoBackupEspelho1").Value = Convert.DBNull
        End If

        If Not DsCaminhoBackupEspelho2 Is Nothing Then
            oCommand.Parameters("@DsCaminhoBackupEspelho2").Value = DsCaminhoBackupEspelho2
        Else
            oCommand.Parameters("@DsCaminhoBackupEspelho2").Value = Convert.DBNull
        End If

        If Not NmEstanciaBD Is Nothing Then
            oCommand.Parameters("@NmEstanciaBD").Value = NmEstanciaBD
        Else
            oCommand.Parameters("@NmEstanciaBD").Value = String.Empty
        End If

        If Not NmBD Is Nothing Then
            oCommand.Parameters("@NmBD").Value = NmBD
        Else
            oCommand.Parameters("@NmBD").Value = String.Empty
        End If

        Try
            oCommand.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(oCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

#Region "Funções Adicionais"

    ''' <summary>
    ''' Looks up a device id by client, disk serial and device name, adding each parameter only when
    ''' it is nonzero or nonempty. The SQL text is built without arguments, so it cannot drop
    ''' placeholders for missing filters. Any placeholder it names must be supplied, which means
    ''' callers must pass nonzero and nonempty values for those.
    ''' </summary>
    Private Function _obterIdDispositivo(ByRef BDados As BancoDeDados, _
                                ByVal IdCliente As Int32, _
                                ByVal DsSerieHD As String, _
                                ByVal NmDispositivo As String) As Int32 Implements IBackupsDAL._obterIdDispositivo

        Dim SQL As String = CType(BackupsDALSQL._consultarIdDispositivoSQL(), String)
        Dim cmd As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))
        If IdCliente <> 0 Then
            With cmd
                .Parameters.Add("@IdCliente", SqlDbType.Int)
                .Parameters("@IdCliente").Value = IdCliente
            End With
        End If

        If DsSerieHD <> String.Empty Then
            With cmd
                .Parameters.Add("@DsSerieHD", SqlDbType.VarChar)
                .Parameters("@DsSerieHD").Value = DsSerieHD
            End With
        End If

        If NmDispositivo <> String.Empty Then
            With cmd
                .Parameters.Add("@NmDispositivo", SqlDbType.VarChar)
                .Parameters("@NmDispositivo").Value = NmDispositivo
            End With
        End If

        Try
            ' An empty result gives 0 through CInt(Nothing); a NULL column value makes CInt throw
            ' InvalidCastException, which passes through the generic catch unwrapped.
            Return CInt(cmd.ExecuteScalar())
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

End Class
