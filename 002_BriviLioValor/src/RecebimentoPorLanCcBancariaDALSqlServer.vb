' Implements SQL Server data access for records keyed by the three integers CdPessoaUsuaria,
' NoLanCcBancaria and NoRecebimento: querying, reading, inserting, updating, deleting, existence
' checks, and setting and checking PAF checksums per record and per table. Each method takes its
' SQL text from RecebimentoPorLanCcBancariaDALSQL, builds a SqlCommand on the connection held by
' BancoDeDados, binds parameters and runs it, with nothing kept between calls. Read methods bind
' only the keys that are non-zero, while write methods take ready-shaped commands from the helpers
' at the end and fill them from a RecebimentoPorLanCcBancariaBO. The connection must already be
' open, and every SqlException comes back as ExecuteSqlException carrying text built from the
' command and the error.
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Excecao
Imports BriviLio.Valor.Comum.DAL
Imports BriviLio.Valor.Comum.BO

''' <summary>
''' The members tied to IRecebimentoPorLanCcBancariaDAL are Private, so callers reach them only
''' through a reference typed as that interface, never through this class directly.
''' </summary>
Public Class RecebimentoPorLanCcBancariaDALSqlServer
    Implements IRecebimentoPorLanCcBancariaDAL

#Region "[ Consultar ]"
    ''' <summary>
    ''' Lists rows matching any mix of the three keys; an omitted Optional Integer defaults to
    ''' Nothing, which is 0, so leaving out a key and passing 0 mean the same thing.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados _
                                    , Optional ByVal CdPessoaUsuaria As Integer = Nothing _
                                    , Optional ByVal NoLanCcBancaria As Integer = Nothing _
                                    , Optional ByVal NoRecebimento As Integer = Nothing _
                                    ) As DbDataReader Implements IRecebimentoPorLanCcBancariaDAL._consultar
        Dim sSQL As String

        ' The same three values go to the SQL builder, so every placeholder its text contains must
        ' get a matching parameter below, or SQL Server rejects the command with a SqlException.
        sSQL = RecebimentoPorLanCcBancariaDALSQL._consultarSQLSelect(CdPessoaUsuaria _
                                                 , NoLanCcBancaria _
                                                 , NoRecebimento _
                                                 )


        Dim cmd As New SqlCommand(sSQL, DirectCast(BDados.Conexao, SqlConnection))

        ' A key is bound only when it differs from 0; for example, CdPessoaUsuaria = 5 with the
        ' others 0 adds @CdPessoaUsuaria alone, so a real key of 0 can never be filtered on.
        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoLanCcBancaria <> Nothing Then
            With cmd
                .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
                .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
            End With
        End If
        If NoRecebimento <> Nothing Then
            With cmd
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If


        Try

            ' The returned reader stays open on BDados.Conexao; the caller must close it before
            ' running another command on that connection, unless the connection allows multiple
            ' active result sets.
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            ' Wrapping keeps the original SqlException as the inner exception and adds text built
            ' from the command and the error, so the failing statement can be seen in the message.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "[ Obter ]"
    ''' <summary>
    ''' Reads rows for a given key set through _obterSQLSelect; the ByRef arguments are never
    ''' assigned here, so the caller's variables are not changed.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados _
                                , ByRef CdPessoaUsuaria As Integer _
                                , ByRef NoLanCcBancaria As Integer _
                                , ByRef NoRecebimento As Integer _
                                ) As DbDataReader Implements IRecebimentoPorLanCcBancariaDAL._obter
        Dim sSQL As String

        sSQL = RecebimentoPorLanCcBancariaDALSQL._obterSQLSelect(CdPessoaUsuaria _
                                            , NoLanCcBancaria _
                                            , NoRecebimento _
                                            )


        Dim cmd As New SqlCommand(sSQL, DirectCast(BDados.Conexao, SqlConnection))

        ' As in _consultar, a key equal to 0 is not bound, so the text from _obterSQLSelect must
        ' leave such a key out for the command to run.
        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoLanCcBancaria <> Nothing Then
            With cmd
                .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
                .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
            End With
        End If
        If NoRecebimento <> Nothing Then
            With cmd
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If


        Try

            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "[ Incluir ]"
    ''' <summary>
    ''' Inserts one row from the BO; the command and its four typed parameters come from
    ''' _consultarComandoIncluir, and this method only assigns their values and runs it.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados _
                   , ByRef RecebimentoPorLanCcBancariaBO As RecebimentoPorLanCcBancariaBO _
                   ) Implements IRecebimentoPorLanCcBancariaDAL._incluir

        Dim cmd As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With RecebimentoPorLanCcBancariaBO
            ' Integer fields use 0 as empty: a CdPessoaUsuaria of 0 is written as DBNull, so a
            ' genuine zero key cannot be stored through this method.
            If .CdPessoaUsuaria <> Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            ' IcSincronizado is not tested against 0 like the integers; it is sent as held and
            ' becomes DBNull only when the field itself holds DBNull, so False is stored as a real
            ' value.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
            If .NoLanCcBancaria <> Nothing Then
                cmd.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
            Else
                cmd.Parameters("@No_LanCcBancaria").Value = System.Convert.DBNull
            End If
            If .NoRecebimento <> Nothing Then
                cmd.Parameters("@No_Recebimento").Value = .NoRecebimento
            Else
                cmd.Parameters("@No_Recebimento").Value = System.Convert.DBNull
            End If
        End With

        Try
            ' ExecuteNonQuery's affected-row count is discarded, so an insert that changes no rows
            ' still returns normally; only a SQL error reaches the caller.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "[ Alterar ]"
    ''' <summary>
    ''' Binds the same four parameters as _incluir, with the same zero-to-DBNull rule; which of them
    ''' locate the row and which are written is decided by the text from _consultarSQLUpdate.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados _
                   , ByRef RecebimentoPorLanCcBancariaBO As RecebimentoPorLanCcBancariaBO _
                   ) Implements IRecebimentoPorLanCcBancariaDAL._alterar

        Dim cmd As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With RecebimentoPorLanCcBancariaBO
            If .CdPessoaUsuaria <> Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
            If .NoLanCcBancaria <> Nothing Then
                cmd.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
            Else
                cmd.Parameters("@No_LanCcBancaria").Value = System.Convert.DBNull
            End If
            If .NoRecebimento <> Nothing Then
                cmd.Parameters("@No_Recebimento").Value = .NoRecebimento
            Else
                cmd.Parameters("@No_Recebimento").Value = System.Convert.DBNull
            End If
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "[ Excluir ]"
    ''' <summary>
    ''' Deletes by the three keys; the command comes from _consultarComandoExcluir, which declares
    ''' the parameters but leaves their values unset.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados _
                        , ByRef CdPessoaUsuaria As Integer _
                        , ByRef NoLanCcBancaria As Integer _
                        , ByRef NoRecebimento As Integer _
                        ) Implements IRecebimentoPorLanCcBancariaDAL._excluir

        Dim cmd As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoLanCcBancaria, NoRecebimento)

        ' Values are assigned directly with no zero check, so here a key of 0 is sent as the
        ' number 0, not as DBNull as in _incluir and _alterar.
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmd.Parameters("@No_LanCcBancaria").Value = NoLanCcBancaria
        cmd.Parameters("@No_Recebimento").Value = NoRecebimento
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "[ Existe ]"
    ''' <summary>
    ''' Reports whether any row matches the non-zero keys, binding them the same way as _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados _
                             , ByRef CdPessoaUsuaria As Integer _
                             , ByRef NoLanCcBancaria As Integer _
                             , ByRef NoRecebimento As Integer _
                             ) As Boolean Implements IRecebimentoPorLanCcBancariaDAL._existe
        Dim sSQL As String

        sSQL = RecebimentoPorLanCcBancariaDALSQL._existeSQLSelect(CdPessoaUsuaria _
                                        , NoLanCcBancaria _
                                        , NoRecebimento _
                                         )


        Dim cmd As New SqlCommand(sSQL, DirectCast(BDados.Conexao, SqlConnection))


        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoLanCcBancaria <> Nothing Then
            With cmd
                .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
                .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
            End With
        End If
        If NoRecebimento <> Nothing Then
            With cmd
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If


        Try
            ' ExecuteScalar returns Nothing when the query yields no rows, and CStr(Nothing) is an
            ' empty string, so no rows gives False; any first value that converts to non-empty
            ' text, such as 1, gives True.
            Dim Valor As String = CStr(cmd.ExecuteScalar())
            If Valor <> String.Empty Then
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
#End Region

#Region "[ ConsultarIdentificador ]"
    ''' <summary>
    ''' Runs a parameterless query and returns its first value as Integer; CInt turns a Nothing
    ''' result (no rows) into 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IRecebimentoPorLanCcBancariaDAL._consultarIdentificador
        Dim sSQL As String

        sSQL = RecebimentoPorLanCcBancariaDALSQL._consultarSQLSelectIdentificador()

        Dim cmd As New SqlCommand(sSQL, DirectCast(BDados.Conexao, SqlConnection))

        Try
            Return CInt(cmd.ExecuteScalar())
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "[ ObterCheckSum ]"
    ''' <summary>
    ''' Returns the stored checksum for a key set, binding only non-zero keys as the read methods
    ''' do.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados _
                                , ByRef CdPessoaUsuaria As Integer _
                                , ByRef NoLanCcBancaria As Integer _
                                , ByRef NoRecebimento As Integer _
                                ) As Integer Implements IRecebimentoPorLanCcBancariaDAL._obterNoCheckSum
        Dim sSQL As String

        sSQL = RecebimentoPorLanCcBancariaDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria _
                                                                , NoLanCcBancaria _
                                                                , NoRecebimento _
                                                                )

        Dim cmd As New SqlCommand(sSQL, DirectCast(BDados.Conexao, SqlConnection))

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoLanCcBancaria <> Nothing Then
            With cmd
                .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
                .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
            End With
        End If
        If NoRecebimento <> Nothing Then
            With cmd
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If
        Try
            ' The first execution only tests for DBNull, which becomes 0; otherwise the value
            ' returned comes from a second execution of the same command.
            If IsDBNull(cmd.ExecuteScalar()) Then
                Return 0
            End If
            Return CInt(cmd.ExecuteScalar())
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "[ AtualizarCheckSumDeRegistroPAF ]"
    ''' <summary>
    ''' Runs the record-level checksum update for the BO's keys; only the three keys are bound, so
    ''' anything else the statement needs is computed inside the SQL text.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados _
                    , ByRef RecebimentoPorLanCcBancariaBO As RecebimentoPorLanCcBancariaBO _
                    ) Implements IRecebimentoPorLanCcBancariaDAL._atualizarCheckSumDeRegistroPAF
        ' Keys equal to 0 are sent as DBNull below, so a BO with an unset key targets rows through
        ' a NULL comparison rather than a key of 0.
        Dim cmd As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With RecebimentoPorLanCcBancariaBO
            If .CdPessoaUsuaria <> Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If .NoLanCcBancaria <> Nothing Then
                cmd.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
            Else
                cmd.Parameters("@No_LanCcBancaria").Value = System.Convert.DBNull
            End If
            If .NoRecebimento <> Nothing Then
                cmd.Parameters("@No_Recebimento").Value = .NoRecebimento
            Else
                cmd.Parameters("@No_Recebimento").Value = System.Convert.DBNull
            End If
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "[ AtualizarCheckSumDeTabelaPAF ]"
    ''' <summary>
    ''' Runs the table-wide checksum update with no parameters, so it acts on whatever rows the SQL
    ''' text selects.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IRecebimentoPorLanCcBancariaDAL._atualizarCheckSumDeTabelaPAF
        Dim cmd As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "[ ValidarCheckSumDeTabelaPAF ]"
    ''' <summary>
    ''' True only when the validation query's first value equals 0; for example, a result of 3 gives
    ''' False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IRecebimentoPorLanCcBancariaDAL._validarCheckSumDeTabelaPAF
        Dim sSQL As String

        sSQL = RecebimentoPorLanCcBancariaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cmd As New SqlCommand(sSQL, DirectCast(BDados.Conexao, SqlConnection))
        Dim blnOK As Boolean = False
        Try
            ' The Object returned by ExecuteScalar is compared with 0 late-bound, so the numeric
            ' value decides the result whatever integer type the query returns.
            If cmd.ExecuteScalar() = 0 Then
                blnOK = True
            End If
            Return blnOK
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "[ ValidarCheckSumDeRegistroPAF ]"
    ''' <summary>
    ''' Checks the checksum of one record; unlike the other key-based reads it binds all three
    ''' parameters every time, using DBNull for a zero key.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados _
                , ByRef RecebimentoPorLanCcBancariaBO As RecebimentoPorLanCcBancariaBO _
                ) As Boolean Implements IRecebimentoPorLanCcBancariaDAL._validarCheckSumDeRegistroPAF
        Dim sSQL As String

        sSQL = RecebimentoPorLanCcBancariaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cmd As New SqlCommand(sSQL, DirectCast(BDados.Conexao, SqlConnection))
        ' Each key is declared as Int with size 10 and its source column name; the values assigned
        ' below replace anything a data adapter would supply.
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")
        cmd.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")

        With RecebimentoPorLanCcBancariaBO
            If .CdPessoaUsuaria <> Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If .NoLanCcBancaria <> Nothing Then
                cmd.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
            Else
                cmd.Parameters("@No_LanCcBancaria").Value = System.Convert.DBNull
            End If
            If .NoRecebimento <> Nothing Then
                cmd.Parameters("@No_Recebimento").Value = .NoRecebimento
            Else
                cmd.Parameters("@No_Recebimento").Value = System.Convert.DBNull
            End If

        End With
        ' blnOK starts as False, so any scalar other than 0 leaves the result False.
        Dim blnOK As Boolean
        Try
            If cmd.ExecuteScalar() = 0 Then
                blnOK = True
            End If
            Return blnOK
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "[ Comandos auxiliares ]"
    ''' <summary>
    ''' Builds the insert command with all four parameters declared but no values; _incluir assigns
    ''' them, so both must use the same parameter names.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sSQL As String = RecebimentoPorLanCcBancariaDALSQL._consultarSQLInsert()
        Dim cmd As New SqlCommand(sSQL, DirectCast(conexao, SqlConnection))
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")
        cmd.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")


        Return cmd
    End Function
    ''' <summary>
    ''' Same parameter set as the insert helper, over _consultarSQLUpdate; a parameter added here
    ''' must also be filled in _alterar or it is sent with no value.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sSQL As String = RecebimentoPorLanCcBancariaDALSQL._consultarSQLUpdate()
        Dim cmd As New SqlCommand(sSQL, DirectCast(conexao, SqlConnection))
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")
        cmd.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")


        Return cmd
    End Function
    ''' <summary>
    ''' The three key arguments are accepted but not used; this helper only declares the parameters,
    ''' and _excluir sets their values.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection _
                                              , ByRef CdPessoaUsuaria As Integer _
                                              , ByRef NoLanCcBancaria As Integer _
                                              , ByRef NoRecebimento As Integer _
                                              ) As DbCommand


        Dim sSQL As String = RecebimentoPorLanCcBancariaDALSQL._consultarSQLDelete()
        Dim cmd As New SqlCommand(sSQL, DirectCast(conexao, SqlConnection))

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")
        cmd.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")

        Return cmd
    End Function
    ''' <summary>
    ''' Prepares the record-level checksum update with the three key parameters that
    ''' _atualizarCheckSumDeRegistroPAF fills from the BO.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sSQL As String = RecebimentoPorLanCcBancariaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim cmd As New SqlCommand(sSQL, DirectCast(conexao, SqlConnection))
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")
        cmd.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")

        Return cmd
    End Function
    ''' <summary>
    ''' The table-level checksum update needs no parameters, so the command is returned exactly as
    ''' built from its SQL text.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sSQL As String = RecebimentoPorLanCcBancariaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim cmd As New SqlCommand(sSQL, DirectCast(conexao, SqlConnection))

        Return cmd
    End Function
#End Region

End Class
