' Implements the SQL Server data access for ECF identification records, keyed by the triple of
' brand, model and version codes. Every method takes the open connection from the BancoDeDados it
' is given, builds a SqlCommand over SQL text from IdentificacaoECFDALSQL, binds values as
' parameters and runs it. No method opens, closes or commits anything itself. Lookups add a filter
' parameter only for a nonzero code. Writes send every column, and a zero code or a Nothing string
' becomes NULL. Each SqlException is rewrapped in ExecuteSqlException with text built from the
' command and the error, and other exceptions are rethrown.
Option Explicit On
Option Infer On
Imports BriviLio.Valor.Comum.Conversor
Imports System.Transactions
Imports System.Data.SqlClient

''' <summary>
''' All members are Private and can be reached only through IIdentificacaoECFDAL. The class keeps no
''' fields, so each call depends only on its arguments and on the state of the shared connection.
''' </summary>
Public Class IdentificacaoECFDALSqlServer : Implements BriviLio.Valor.IIdentificacaoECFDAL

    ''' <summary>
    ''' Runs the filtered listing and returns the live reader. A code of 0 means no filter, so
    ''' calling with all defaults binds no parameters. The caller owns the reader and must close it.
    ''' While the reader is open, the shared connection is busy with it unless the connection allows
    ''' multiple active result sets.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdMarcaECF As Integer = 0, Optional ByVal CdModelo As Integer = 0, Optional ByVal CdVersao As Integer = 0) As System.Data.Common.DbDataReader Implements IIdentificacaoECFDAL._consultar
        ' The SQL text is built from the same three codes that decide below which parameters get
        ' bound, so the two must agree. A placeholder left in the text for a zero code would have
        ' no value and the query would fail. For example, (5, 0, 0) binds only @CdMarcaECF.
        Dim sql As String = IdentificacaoECFDALSQL._consultarSQLSelect(CdMarcaECF, CdModelo, CdVersao)
        Dim comando As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))
        ' Filter parameter names have no underscore (@CdMarcaECF), unlike the write commands
        ' (@Cd_MarcaECF). Each name must match the text that its SQL method produces.
        If CdMarcaECF <> 0 Then
            With comando
                .Parameters.Add("@CdMarcaECF", SqlDbType.Int)
                .Parameters("@CdMarcaECF").Value = CdMarcaECF
            End With
        End If
        If CdModelo <> 0 Then
            With comando
                .Parameters.Add("@CdModelo", SqlDbType.Int)
                .Parameters("@CdModelo").Value = CdModelo
            End With
        End If
        If CdVersao <> 0 Then
            With comando
                .Parameters.Add("@CdVersao", SqlDbType.Int)
                .Parameters("@CdVersao").Value = CdVersao
            End With
        End If
        Try
            Dim _SqlDataReader As SqlDataReader
            _SqlDataReader = comando.ExecuteReader()

            Return _SqlDataReader
        Catch ex As SqlException
            ' The original SqlException is kept as the inner exception, and the new message is
            ' built from the command and the error, so callers can see what was sent.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Uses the same filtering and reader ownership as _consultar, but over the single-record
    ''' select. The ByRef codes are only read, never assigned, so callers see them unchanged.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdMarcaECF As Integer, ByRef CdModelo As Integer, ByRef CdVersao As Integer) As System.Data.Common.DbDataReader Implements IIdentificacaoECFDAL._obter
        Dim sql As String = IdentificacaoECFDALSQL._obterSQLSelect(CdMarcaECF, CdModelo, CdVersao)
        Dim comando As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))
        If CdMarcaECF <> 0 Then
            With comando
                .Parameters.Add("@CdMarcaECF", SqlDbType.Int)
                .Parameters("@CdMarcaECF").Value = CdMarcaECF
            End With
        End If
        If CdModelo <> 0 Then
            With comando
                .Parameters.Add("@CdModelo", SqlDbType.Int)
                .Parameters("@CdModelo").Value = CdModelo
            End With
        End If
        If CdVersao <> 0 Then
            With comando
                .Parameters.Add("@CdVersao", SqlDbType.Int)
                .Parameters("@CdVersao").Value = CdVersao
            End With
        End If
        Try
            Dim _SqlDataReader As SqlDataReader
            _SqlDataReader = comando.ExecuteReader()

            Return _SqlDataReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef IdentificacaoECFBO As IdentificacaoECFBO) Implements IIdentificacaoECFDAL._incluir
        Dim comando As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With IdentificacaoECFBO
            If .CdMarcaECF <> Nothing Then
                comando.Parameters("@Cd_MarcaECF").Value = .CdMarcaECF
            Else
                comando.Parameters("@Cd_MarcaECF").Value = Convert.DBNull
            End If

            If .CdModelo <> Nothing Then
                comando.Parameters("@Cd_Modelo").Value = .CdModelo
            Else
                comando.Parameters("@Cd_Modelo").Value = Convert.DBNull
            End If

            If .CdVersao <> Nothing Then
                comando.Parameters("@Cd_Versao").Value = .CdVersao
            Else
                comando.Parameters("@Cd_Versao").Value = Convert.DBNull
            End If

            If .DsMarcaECF IsNot Nothing Then
                comando.Parameters("@Ds_MarcaECF").Value = .DsMarcaECF
            Else
                comando.Parameters("@Ds_MarcaECF").Value = Convert.DBNull
            End If

            If .DsModeloECF IsNot Nothing Then
                comando.Parameters("@Ds_ModeloECF").Value = .DsModeloECF
            Else
                comando.Parameters("@Ds_ModeloECF").Value = Convert.DBNull
            End If

            If .DsTipoECF IsNot Nothing Then
                comando.Parameters("@Ds_TipoECF").Value = .DsTipoECF
            Else
                comando.Parameters("@Ds_TipoECF").Value = Convert.DBNull
            End If

            If .DsVersaoSoftwareBasicoECF IsNot Nothing Then
                comando.Parameters("@Ds_VersaoSoftwareBasicoECF").Value = .DsVersaoSoftwareBasicoECF
            Else
                comando.Parameters("@Ds_VersaoSoftwareBasicoECF").Value = Convert.DBNull
            End If

            ' The flag becomes NULL only when it holds DBNull itself. Any other value, False
            ' included, is sent as is.
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

        End With

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates a record with the same value mapping as _incluir: every column is sent, with zero
    ''' codes and Nothing strings as NULL. The update command carries the same eight parameters, so
    ''' the codes and the new data travel together. Which columns act as the key is decided by the
    ''' SQL text from IdentificacaoECFDALSQL.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef IdentificacaoECFBO As IdentificacaoECFBO) Implements IIdentificacaoECFDAL._alterar
        Dim comando As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With IdentificacaoECFBO
            If .CdMarcaECF <> Nothing Then
                comando.Parameters("@Cd_MarcaECF").Value = .CdMarcaECF
            Else
                comando.Parameters("@Cd_MarcaECF").Value = Convert.DBNull
            End If

            If .CdModelo <> Nothing Then
                comando.Parameters("@Cd_Modelo").Value = .CdModelo
            Else
                comando.Parameters("@Cd_Modelo").Value = Convert.DBNull
            End If

            If .CdVersao <> Nothing Then
                comando.Parameters("@Cd_Versao").Value = .CdVersao
            Else
                comando.Parameters("@Cd_Versao").Value = Convert.DBNull
            End If

            If .DsMarcaECF IsNot Nothing Then
                comando.Parameters("@Ds_MarcaECF").Value = .DsMarcaECF
            Else
                comando.Parameters("@Ds_MarcaECF").Value = Convert.DBNull
            End If

            If .DsModeloECF IsNot Nothing Then
                comando.Parameters("@Ds_ModeloECF").Value = .DsModeloECF
            Else
                comando.Parameters("@Ds_ModeloECF").Value = Convert.DBNull
            End If

            If .DsTipoECF IsNot Nothing Then
                comando.Parameters("@Ds_TipoECF").Value = .DsTipoECF
            Else
                comando.Parameters("@Ds_TipoECF").Value = Convert.DBNull
            End If

            If .DsVersaoSoftwareBasicoECF IsNot Nothing Then
                comando.Parameters("@Ds_VersaoSoftwareBasicoECF").Value = .DsVersaoSoftwareBasicoECF
            Else
                comando.Parameters("@Ds_VersaoSoftwareBasicoECF").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

        End With

        ' The affected-row count is discarded, so updating codes that match no row returns without
        ' error.
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the three codes. Unlike the other write methods, the codes are bound as given
    ''' here, so 0 is sent as 0 and not as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdMarcaECF As Integer, ByRef CdModelo As Integer, ByRef CdVersao As Integer) Implements IIdentificacaoECFDAL._excluir
        ' The command comes back with typed parameters that have no values yet; the values are
        ' assigned in the block below.
        Dim comando As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdMarcaECF, CdModelo, CdVersao)

        With comando
            .Parameters("@Cd_MarcaECF").Value = CdMarcaECF
            .Parameters("@Cd_Modelo").Value = CdModelo
            .Parameters("@Cd_Versao").Value = CdVersao
        End With

        Try
            ' The row count is ignored here as well, so deleting a missing record returns
            ' silently.
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the existence query yields a non-empty first value. It uses the same
    ''' zero-means-no-filter binding as _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdMarcaECF As Integer, ByRef CdModelo As Integer, ByRef CdVersao As Integer) As Boolean Implements IIdentificacaoECFDAL._existe
        Dim sql As String = IdentificacaoECFDALSQL._existeSQLSelect(CdMarcaECF, CdModelo, CdVersao)
        Dim comando As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))
        If CdMarcaECF <> 0 Then
            With comando
                .Parameters.Add("@CdMarcaECF", SqlDbType.Int)
                .Parameters("@CdMarcaECF").Value = CdMarcaECF
            End With
        End If
        If CdModelo <> 0 Then
            With comando
                .Parameters.Add("@CdModelo", SqlDbType.Int)
                .Parameters("@CdModelo").Value = CdModelo
            End With
        End If
        If CdVersao <> 0 Then
            With comando
                .Parameters.Add("@CdVersao", SqlDbType.Int)
                .Parameters("@CdVersao").Value = CdVersao
            End With
        End If
        Try
            ' When no row comes back, ExecuteScalar gives Nothing, which converts to a Nothing
            ' string. VB compares a Nothing string as equal to String.Empty, so the result is
            ' False. A found row gives True as long as its first column converts to a non-empty
            ' string.
            Dim Retorno As String = CType(comando.ExecuteScalar(), String)
            If Retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Reads one integer from a query that takes no parameters. If the query returns no row,
    ''' ExecuteScalar gives Nothing and the conversion yields 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IIdentificacaoECFDAL._consultarIdentificador
        Dim sql As String = IdentificacaoECFDALSQL._consultarSQLSelectIdentificador()
        Dim comando As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        Try
            Return CType(comando.ExecuteScalar(), Integer)

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the checksum number for one record, with zero-means-no-filter binding. Both NULL and
    ''' no row end as 0: the test below catches DBNull, and Nothing converts to 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdMarcaECF As Integer, ByRef CdModelo As Integer, ByRef CdVersao As Integer) As Integer Implements IIdentificacaoECFDAL._obterNoCheckSum
        Dim sql As String = IdentificacaoECFDALSQL._obterNoCheckSumSQLSelect(CdMarcaECF, CdModelo, CdVersao)
        Dim comando As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))



        If CdMarcaECF <> 0 Then
            With comando
                .Parameters.Add("@CdMarcaECF", SqlDbType.Int)
                .Parameters("@CdMarcaECF").Value = CdMarcaECF
            End With
        End If
        If CdModelo <> 0 Then
            With comando
                .Parameters.Add("@CdModelo", SqlDbType.Int)
                .Parameters("@CdModelo").Value = CdModelo
            End With
        End If
        If CdVersao <> 0 Then
            With comando
                .Parameters.Add("@CdVersao", SqlDbType.Int)
                .Parameters("@CdVersao").Value = CdVersao
            End With
        End If
        Try
            ' The query runs twice through the same command and parameters: once for this DBNull
            ' test and once more to read the value that is returned.
            If IsDBNull(comando.ExecuteScalar()) Then
                Return 0
            End If
            Return CType(comando.ExecuteScalar(), Integer)
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the per-record checksum update for the object's three codes. Only those codes are
    ''' bound, with 0 sent as NULL as in _incluir, and no other property of the object is read.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef IdentificacaoECFBO As IdentificacaoECFBO) Implements IIdentificacaoECFDAL._atualizarCheckSumDeRegistroPAF
        Dim comando As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With IdentificacaoECFBO
            If .CdMarcaECF <> Nothing Then
                comando.Parameters("@Cd_MarcaECF").Value = .CdMarcaECF
            Else
                comando.Parameters("@Cd_MarcaECF").Value = Convert.DBNull
            End If

            If .CdModelo <> Nothing Then
                comando.Parameters("@Cd_Modelo").Value = .CdModelo
            Else
                comando.Parameters("@Cd_Modelo").Value = Convert.DBNull
            End If

            If .CdVersao <> Nothing Then
                comando.Parameters("@Cd_Versao").Value = .CdVersao
            Else
                comando.Parameters("@Cd_Versao").Value = Convert.DBNull
            End If

        End With

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update with no parameters. Like the other writes, it ignores
    ''' the row count.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IIdentificacaoECFDAL._atualizarCheckSumDeTabelaPAF
        Dim comando As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the first value of the validation query equals 0.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IIdentificacaoECFDAL._validarCheckSumDeTabelaPAF
        Dim sql As String = IdentificacaoECFDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim comando As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))
        Dim result As Boolean = False
        Try
            ' This is a late-bound comparison of the Object result with 0. No row gives Nothing,
            ' which VB treats as 0 here, so an empty result also counts as valid.
            If comando.ExecuteScalar() = 0 Then
                result = True
            End If
            Return result

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Checks one record's checksum. It returns True only when the query's first value equals 0,
    ''' using the same late-bound comparison as the table check.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef IdentificacaoECFBO As IdentificacaoECFBO) As Boolean Implements IIdentificacaoECFDAL._validarCheckSumDeRegistroPAF
        Dim sql As String = IdentificacaoECFDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim comando As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))
        ' Starts as False by default, so any nonzero result leaves it False.
        Dim result As Boolean
        ' These parameters are created here without sizes. The codes map as in _incluir, so a code
        ' of 0 is sent as NULL.
        comando.Parameters.Add("@Cd_MarcaECF", SqlDbType.Int)
        comando.Parameters.Add("@Cd_Modelo", SqlDbType.Int)
        comando.Parameters.Add("@Cd_Versao", SqlDbType.Int)
        With IdentificacaoECFBO
            If .CdMarcaECF <> Nothing Then
                comando.Parameters("@Cd_MarcaECF").Value = .CdMarcaECF
            Else
                comando.Parameters("@Cd_MarcaECF").Value = Convert.DBNull
            End If

            If .CdModelo <> Nothing Then
                comando.Parameters("@Cd_Modelo").Value = .CdModelo
            Else
                comando.Parameters("@Cd_Modelo").Value = Convert.DBNull
            End If

            If .CdVersao <> Nothing Then
                comando.Parameters("@Cd_Versao").Value = .CdVersao
            Else
                comando.Parameters("@Cd_Versao").Value = Convert.DBNull
            End If
        End With

        Try
            If comando.ExecuteScalar() = 0 Then
                result = True
            End If
            Return result

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Creates the insert command with all eight parameters typed but empty; _incluir fills in the
    ''' values. Parameter names here must match the placeholders in the SQL text.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim sql As String = IdentificacaoECFDALSQL._consultarSQLInsert()
        Dim comando As New SqlCommand(sql, CType(conexao, SqlConnection))
        With comando
            ' The fourth argument names a source column, which is used only when a data adapter
            ' fills values from a DataRow. Here the values are assigned directly by the calling
            ' method.
            .Parameters.Add("@Cd_MarcaECF", SqlDbType.Int, 10, "Cd_MarcaECF")
            .Parameters.Add("@Cd_Modelo", SqlDbType.Int, 10, "Cd_Modelo")
            .Parameters.Add("@Cd_Versao", SqlDbType.Int, 10, "Cd_Versao")
            ' The VarChar sizes cap each text parameter, and SqlClient cuts a longer string to
            ' that size when sending it. For example, a 45-character model description reaches the
            ' server as its first 40 characters.
            .Parameters.Add("@Ds_MarcaECF", SqlDbType.VarChar, 30, "Ds_MarcaECF")
            .Parameters.Add("@Ds_ModeloECF", SqlDbType.VarChar, 40, "Ds_ModeloECF")
            .Parameters.Add("@Ds_TipoECF", SqlDbType.VarChar, 20, "Ds_TipoECF")
            .Parameters.Add("@Ds_VersaoSoftwareBasicoECF", SqlDbType.VarChar, 20, "Ds_VersaoSoftwareBasicoECF")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        End With
        Return comando
    End Function

    ''' <summary>
    ''' Builds the update command with the same eight parameters and sizes as the insert command. A
    ''' change to a column's type or length must be made in both.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim sql As String = IdentificacaoECFDALSQL._consultarSQLUpdate()
        Dim comando As New SqlCommand(sql, CType(conexao, SqlConnection))
        With comando
            .Parameters.Add("@Cd_MarcaECF", SqlDbType.Int, 10, "Cd_MarcaECF")
            .Parameters.Add("@Cd_Modelo", SqlDbType.Int, 10, "Cd_Modelo")
            .Parameters.Add("@Cd_Versao", SqlDbType.Int, 10, "Cd_Versao")
            .Parameters.Add("@Ds_MarcaECF", SqlDbType.VarChar, 30, "Ds_MarcaECF")
            .Parameters.Add("@Ds_ModeloECF", SqlDbType.VarChar, 40, "Ds_ModeloECF")
            .Parameters.Add("@Ds_TipoECF", SqlDbType.VarChar, 20, "Ds_TipoECF")
            .Parameters.Add("@Ds_VersaoSoftwareBasicoECF", SqlDbType.VarChar, 20, "Ds_VersaoSoftwareBasicoECF")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        End With
        Return comando
    End Function

    ''' <summary>
    ''' Builds the delete command with only the three code parameters; _excluir sets their values.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdMarcaECF As Integer, ByRef CdModelo As Integer, ByRef CdVersao As Integer) As System.Data.Common.DbCommand
        Dim sql As String = IdentificacaoECFDALSQL._consultarSQLDelete()
        Dim comando As New SqlCommand(sql, CType(conexao, SqlConnection))
        With comando
            .Parameters.Add("@Cd_MarcaECF", SqlDbType.Int, 10, "Cd_MarcaECF")
            .Parameters.Add("@Cd_Modelo", SqlDbType.Int, 10, "Cd_Modelo")
            .Parameters.Add("@Cd_Versao", SqlDbType.Int, 10, "Cd_Versao")
        End With
        Return comando
    End Function

    ''' <summary>
    ''' Builds the per-record checksum update with the three code parameters. They are named with
    ''' underscores like the write commands, not with the filter names that the lookups use.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String = IdentificacaoECFDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim comando As New SqlCommand(sql, CType(conexao, SqlConnection))
        With comando
            .Parameters.Add("@Cd_MarcaECF", SqlDbType.Int, 10, "Cd_MarcaECF")
            .Parameters.Add("@Cd_Modelo", SqlDbType.Int, 10, "Cd_Modelo")
            .Parameters.Add("@Cd_Versao", SqlDbType.Int, 10, "Cd_Versao")
        End With
        Return comando
    End Function

    ''' <summary>
    ''' Builds the table-wide checksum update. Its SQL takes no parameters, so the command is
    ''' returned as created.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String = IdentificacaoECFDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim comando As New SqlCommand(sql, CType(conexao, SqlConnection))

        Return comando
    End Function
End Class
