' Reads and writes SQL Server rows identified by a CEST code and five NCM integer parts, and keeps
' checksums on those rows. The SQL text comes from NCMSubItemCESTDALSQL. This class binds values
' to a SqlCommand on the connection held by BancoDeDados and runs it. Lookups bind only the
' filters that were supplied, treating a blank CEST and -1 numbers as absent. Insert, update and
' row-checksum writes send those same sentinels to the database as NULL. Every SqlException is
' rethrown as ExecuteSqlException built by MergeSqlEParametro, with the original kept as the inner
' exception.
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient

''' <summary>
''' All members are Private and bound with Implements, so callers can reach them only through an
''' INCMSubItemCESTDAL reference, never through a variable typed as this class.
''' </summary>
Public Class NCMSubItemCESTDALSqlServer
    Implements INCMSubItemCESTDAL

#Region "Partial Consultas"

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCEST As String = "",
                                     Optional ByVal CdNCMCapitulo As Int32 = -1,
                                     Optional ByVal CdNCMItem As Int32 = -1,
                                     Optional ByVal CdNCMPosicao As Int32 = -1,
                                     Optional ByVal CdNCMSubItem As Int32 = -1,
                                     Optional ByVal CdNCMSubPosicao As Int32 = -1) As System.Data.Common.DbDataReader Implements INCMSubItemCESTDAL._consultar

        ' The SQL builder gets the same arguments. The blank and -1 checks below decide which
        ' parameters are bound, so they must match the placeholders that builder emits for the
        ' same values.
        Dim sql As String = NCMSubItemCESTDALSQL._consultarSQLSelect(CdCEST, CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubItem, CdNCMSubPosicao)
        Dim sqlCommand As New SqlCommand(sql, BDados.Conexao)

        ' Trim means a CEST made only of spaces counts as absent. The bound value is the untrimmed
        ' string.
        If CdCEST.Trim <> "" Then
            With sqlCommand
                .Parameters.Add("@CdCEST", System.Data.SqlDbType.VarChar)
                .Parameters("@CdCEST").Value = CdCEST
            End With
        End If
        ' The value -1 is the "not given" sentinel for every numeric part, so -1 itself can never
        ' be searched for.
        If CdNCMCapitulo <> -1 Then
            With sqlCommand
                .Parameters.Add("@CdNCMCapitulo", System.Data.SqlDbType.Int)
                .Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
            End With
        End If
        If CdNCMItem <> -1 Then
            With sqlCommand
                .Parameters.Add("@CdNCMItem", System.Data.SqlDbType.Int)
                .Parameters("@CdNCMItem").Value = CdNCMItem
            End With
        End If
        If CdNCMPosicao <> -1 Then
            With sqlCommand
                .Parameters.Add("@CdNCMPosicao", System.Data.SqlDbType.Int)
                .Parameters("@CdNCMPosicao").Value = CdNCMPosicao
            End With
        End If
        If CdNCMSubItem <> -1 Then
            With sqlCommand
                .Parameters.Add("@CdNCMSubItem", System.Data.SqlDbType.Int)
                .Parameters("@CdNCMSubItem").Value = CdNCMSubItem
            End With
        End If
        If CdNCMSubPosicao <> -1 Then
            With sqlCommand
                .Parameters.Add("@CdNCMSubPosicao", System.Data.SqlDbType.Int)
                .Parameters("@CdNCMSubPosicao").Value = CdNCMSubPosicao
            End With
        End If

        ' ExecuteReader runs on BDados.Conexao, which must already be open. Opening and closing it
        ' belongs to BancoDeDados.
        Try
            Return sqlCommand.ExecuteReader()
        Catch ex As System.Data.SqlClient.SqlException
            ' Wraps the database error with text that MergeSqlEParametro builds from the command
            ' and the exception. This keeps the original SqlException as the inner exception.
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Binds exactly the same way as _consultar, but the SQL comes from _obterSQLSelect and all six
    ''' arguments are required. Blank or -1 values are still left unbound rather than sent.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Int32, ByRef CdNCMItem As Int32, ByRef CdNCMPosicao As Int32, ByRef CdNCMSubItem As Int32, ByRef CdNCMSubPosicao As Int32) As System.Data.Common.DbDataReader Implements INCMSubItemCESTDAL._obter
        Dim sql As String = NCMSubItemCESTDALSQL._obterSQLSelect(CdCEST, CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubItem, CdNCMSubPosicao)
        Dim sqlCommand As New SqlCommand(sql, BDados.Conexao)

        If CdCEST.Trim <> "" Then
            With sqlCommand
                .Parameters.Add("@CdCEST", System.Data.SqlDbType.VarChar)
                .Parameters("@CdCEST").Value = CdCEST
            End With
        End If
        If CdNCMCapitulo <> -1 Then
            With sqlCommand
                .Parameters.Add("@CdNCMCapitulo", System.Data.SqlDbType.Int)
                .Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
            End With
        End If
        If CdNCMItem <> -1 Then
            With sqlCommand
                .Parameters.Add("@CdNCMItem", System.Data.SqlDbType.Int)
                .Parameters("@CdNCMItem").Value = CdNCMItem
            End With
        End If
        If CdNCMPosicao <> -1 Then
            With sqlCommand
                .Parameters.Add("@CdNCMPosicao", System.Data.SqlDbType.Int)
                .Parameters("@CdNCMPosicao").Value = CdNCMPosicao
            End With
        End If
        If CdNCMSubItem <> -1 Then
            With sqlCommand
                .Parameters.Add("@CdNCMSubItem", System.Data.SqlDbType.Int)
                .Parameters("@CdNCMSubItem").Value = CdNCMSubItem
            End With
        End If
        If CdNCMSubPosicao <> -1 Then
            With sqlCommand
                .Parameters.Add("@CdNCMSubPosicao", System.Data.SqlDbType.Int)
                .Parameters("@CdNCMSubPosicao").Value = CdNCMSubPosicao
            End With
        End If

        Try
            Return sqlCommand.ExecuteReader()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row from the business object. Its six key parts and the sync flag are written,
    ''' and each sentinel value becomes NULL in the row.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef NCMSubItemCESTBO As NCMSubItemCESTBO) Implements INCMSubItemCESTDAL._incluir
        ' The command arrives with all seven parameters already declared, so this method only
        ' assigns values. The names use the underscore form (@Cd_CEST), not the @CdCEST form used
        ' by the lookups.
        Dim sqlCommand As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With NCMSubItemCESTBO
            ' In Visual Basic, Nothing equals String.Empty, so a CEST of Nothing is also stored as
            ' NULL here.
            If (.CdCEST <> String.Empty) Then
                sqlCommand.Parameters("@Cd_CEST").Value = .CdCEST
            Else
                sqlCommand.Parameters("@Cd_CEST").Value = Convert.DBNull
            End If

            ' Example: CdNCMCapitulo = -1 sends NULL for @Cd_NCMCapitulo, while 0 is sent as 0.
            If (.CdNCMCapitulo <> -1) Then
                sqlCommand.Parameters("@Cd_NCMCapitulo").Value = .CdNCMCapitulo
            Else
                sqlCommand.Parameters("@Cd_NCMCapitulo").Value = Convert.DBNull
            End If

            If (.CdNCMItem <> -1) Then
                sqlCommand.Parameters("@Cd_NCMItem").Value = .CdNCMItem
            Else
                sqlCommand.Parameters("@Cd_NCMItem").Value = Convert.DBNull
            End If

            If (.CdNCMPosicao <> -1) Then
                sqlCommand.Parameters("@Cd_NCMPosicao").Value = .CdNCMPosicao
            Else
                sqlCommand.Parameters("@Cd_NCMPosicao").Value = Convert.DBNull
            End If

            If (.CdNCMSubItem <> -1) Then
                sqlCommand.Parameters("@Cd_NCMSubItem").Value = .CdNCMSubItem
            Else
                sqlCommand.Parameters("@Cd_NCMSubItem").Value = Convert.DBNull
            End If

            If (.CdNCMSubPosicao <> -1) Then
                sqlCommand.Parameters("@Cd_NCMSubPosicao").Value = .CdNCMSubPosicao
            Else
                sqlCommand.Parameters("@Cd_NCMSubPosicao").Value = Convert.DBNull
            End If

            ' Only DBNull counts as missing for the sync flag. Any other value, including Nothing,
            ' is assigned as it is.
            If (Not IsDBNull(.IcSincronizado)) Then
                sqlCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                sqlCommand.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

        End With

        ' ExecuteNonQuery's affected-row count is discarded, so an insert or update that touches
        ' no row raises no error here.
        Try

            sqlCommand.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same value mapping as _incluir, including the sync flag, but the command comes from
    ''' _consultarComandoAtualizar. The update SQL decides which of these parameters identify the
    ''' row and which are written.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef NCMSubItemCESTBO As NCMSubItemCESTBO) Implements INCMSubItemCESTDAL._alterar
        Dim sqlCommand As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With NCMSubItemCESTBO
            If (.CdCEST <> String.Empty) Then
                sqlCommand.Parameters("@Cd_CEST").Value = .CdCEST
            Else
                sqlCommand.Parameters("@Cd_CEST").Value = Convert.DBNull
            End If

            If (.CdNCMCapitulo <> -1) Then
                sqlCommand.Parameters("@Cd_NCMCapitulo").Value = .CdNCMCapitulo
            Else
                sqlCommand.Parameters("@Cd_NCMCapitulo").Value = Convert.DBNull
            End If

            If (.CdNCMItem <> -1) Then
                sqlCommand.Parameters("@Cd_NCMItem").Value = .CdNCMItem
            Else
                sqlCommand.Parameters("@Cd_NCMItem").Value = Convert.DBNull
            End If

            If (.CdNCMPosicao <> -1) Then
                sqlCommand.Parameters("@Cd_NCMPosicao").Value = .CdNCMPosicao
            Else
                sqlCommand.Parameters("@Cd_NCMPosicao").Value = Convert.DBNull
            End If

            If (.CdNCMSubItem <> -1) Then
                sqlCommand.Parameters("@Cd_NCMSubItem").Value = .CdNCMSubItem
            Else
                sqlCommand.Parameters("@Cd_NCMSubItem").Value = Convert.DBNull
            End If

            If (.CdNCMSubPosicao <> -1) Then
                sqlCommand.Parameters("@Cd_NCMSubPosicao").Value = .CdNCMSubPosicao
            Else
                sqlCommand.Parameters("@Cd_NCMSubPosicao").Value = Convert.DBNull
            End If

            If (Not IsDBNull(.IcSincronizado)) Then
                sqlCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                sqlCommand.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

        End With

        Try

            sqlCommand.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the six key parts. The values are assigned straight to the parameters, with no
    ''' blank or -1 check.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Int32, ByRef CdNCMItem As Int32, ByRef CdNCMPosicao As Int32, ByRef CdNCMSubItem As Int32, ByRef CdNCMSubPosicao As Int32) Implements INCMSubItemCESTDAL._excluir
        Dim sqlCommand As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdCEST, CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubItem, CdNCMSubPosicao)

        ' Unlike insert and update, a -1 here is sent as the number -1 and an empty CEST as an
        ' empty string, not as NULL.
        With sqlCommand
            .Parameters("@Cd_CEST").Value = CdCEST
            .Parameters("@Cd_NCMCapitulo").Value = CdNCMCapitulo
            .Parameters("@Cd_NCMItem").Value = CdNCMItem
            .Parameters("@Cd_NCMPosicao").Value = CdNCMPosicao
            .Parameters("@Cd_NCMSubItem").Value = CdNCMSubItem
            .Parameters("@Cd_NCMSubPosicao").Value = CdNCMSubPosicao
        End With

        Try
            sqlCommand.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether a matching row exists by reading the first column of the first row returned
    ''' by _existeSQLSelect. Blank and -1 filters are left unbound, as in _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Int32, ByRef CdNCMItem As Int32, ByRef CdNCMPosicao As Int32, ByRef CdNCMSubItem As Int32, ByRef CdNCMSubPosicao As Int32) As Boolean Implements INCMSubItemCESTDAL._existe
        Dim sql As String = NCMSubItemCESTDALSQL._existeSQLSelect(CdCEST, CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubItem, CdNCMSubPosicao)
        Dim sqlCommand As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)

        ' A String is used so that ExecuteScalar's Object result is converted implicitly. A
        ' missing row becomes Nothing.
        Dim retorno As String

        If CdCEST.Trim <> "" Then
            With sqlCommand
                .Parameters.Add("@CdCEST", System.Data.SqlDbType.VarChar)
                .Parameters("@CdCEST").Value = CdCEST
            End With
        End If
        If CdNCMCapitulo <> -1 Then
            With sqlCommand
                .Parameters.Add("@CdNCMCapitulo", System.Data.SqlDbType.Int)
                .Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
            End With
        End If
        If CdNCMItem <> -1 Then
            With sqlCommand
                .Parameters.Add("@CdNCMItem", System.Data.SqlDbType.Int)
                .Parameters("@CdNCMItem").Value = CdNCMItem
            End With
        End If
        If CdNCMPosicao <> -1 Then
            With sqlCommand
                .Parameters.Add("@CdNCMPosicao", System.Data.SqlDbType.Int)
                .Parameters("@CdNCMPosicao").Value = CdNCMPosicao
            End With
        End If
        If CdNCMSubItem <> -1 Then
            With sqlCommand
                .Parameters.Add("@CdNCMSubItem", System.Data.SqlDbType.Int)
                .Parameters("@CdNCMSubItem").Value = CdNCMSubItem
            End With
        End If
        If CdNCMSubPosicao <> -1 Then
            With sqlCommand
                .Parameters.Add("@CdNCMSubPosicao", System.Data.SqlDbType.Int)
                .Parameters("@CdNCMSubPosicao").Value = CdNCMSubPosicao
            End With
        End If

        Try
            retorno = sqlCommand.ExecuteScalar()

            ' Nothing equals String.Empty in Visual Basic, so both "no row" and an empty-string
            ' value give False. Example: a scalar of 5 becomes "5", which gives True.
            If retorno <> String.Empty Then
                Return True
            End If

            Return False

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlCommand, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs a parameterless query and converts its single value to Int32. If no row comes back,
    ''' CInt of Nothing yields 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements INCMSubItemCESTDAL._consultarIdentificador
        Dim sql As String = NCMSubItemCESTDALSQL._consultarSQLSelectIdentificador()
        Dim sqlCommand As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)
        Try
            Return CInt(sqlCommand.ExecuteScalar())
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored checksum number for the given key as an Int32. A NULL value gives 0, and
    ''' so does no row, because CInt(Nothing) is 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Int32, ByRef CdNCMItem As Int32, ByRef CdNCMPosicao As Int32, ByRef CdNCMSubItem As Int32, ByRef CdNCMSubPosicao As Int32) As Int32 Implements INCMSubItemCESTDAL._obterNoCheckSum
        Dim sql As String = NCMSubItemCESTDALSQL._obterNoCheckSumSQLSelect(CdCEST, CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubItem, CdNCMSubPosicao)
        Dim sqlCommand As New SqlCommand(sql, BDados.Conexao)

        If CdCEST.Trim <> "" Then
            With sqlCommand
                .Parameters.Add("@CdCEST", System.Data.SqlDbType.VarChar)
                .Parameters("@CdCEST").Value = CdCEST
            End With
        End If
        If CdNCMCapitulo <> -1 Then
            With sqlCommand
                .Parameters.Add("@CdNCMCapitulo", System.Data.SqlDbType.Int)
                .Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
            End With
        End If
        If CdNCMItem <> -1 Then
            With sqlCommand
                .Parameters.Add("@CdNCMItem", System.Data.SqlDbType.Int)
                .Parameters("@CdNCMItem").Value = CdNCMItem
            End With
        End If
        If CdNCMPosicao <> -1 Then
            With sqlCommand
                .Parameters.Add("@CdNCMPosicao", System.Data.SqlDbType.Int)
                .Parameters("@CdNCMPosicao").Value = CdNCMPosicao
            End With
        End If
        If CdNCMSubItem <> -1 Then
            With sqlCommand
                .Parameters.Add("@CdNCMSubItem", System.Data.SqlDbType.Int)
                .Parameters("@CdNCMSubItem").Value = CdNCMSubItem
            End With
        End If
        If CdNCMSubPosicao <> -1 Then
            With sqlCommand
                .Parameters.Add("@CdNCMSubPosicao", System.Data.SqlDbType.Int)
                .Parameters("@CdNCMSubPosicao").Value = CdNCMSubPosicao
            End With
        End If

        Try

            ' ExecuteScalar is called here only to test for NULL, so on the non-NULL path the
            ' query runs a second time on the next line to read the value.
            If IsDBNull(sqlCommand.ExecuteScalar()) Then
                Return 0
            Else
                Return CInt(sqlCommand.ExecuteScalar())
            End If

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Partial Checksum"

    ''' <summary>
    ''' Recomputes the checksum of a single row. It binds the six key parts with the same
    ''' sentinel-to-NULL mapping as _incluir, but it has no sync flag.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMSubItemCESTBO As NCMSubItemCESTBO) Implements INCMSubItemCESTDAL._atualizarCheckSumDeRegistroPAF
        ' The command comes with its six key parameters declared and typed, so the values must be
        ' assigned before execution.
        Dim sqlCommand As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With NCMSubItemCESTBO
            If (.CdCEST <> String.Empty) Then
                sqlCommand.Parameters("@Cd_CEST").Value = .CdCEST
            Else
                sqlCommand.Parameters("@Cd_CEST").Value = Convert.DBNull
            End If

            If (.CdNCMCapitulo <> -1) Then
                sqlCommand.Parameters("@Cd_NCMCapitulo").Value = .CdNCMCapitulo
            Else
                sqlCommand.Parameters("@Cd_NCMCapitulo").Value = Convert.DBNull
            End If

            If (.CdNCMItem <> -1) Then
                sqlCommand.Parameters("@Cd_NCMItem").Value = .CdNCMItem
            Else
                sqlCommand.Parameters("@Cd_NCMItem").Value = Convert.DBNull
            End If

            If (.CdNCMPosicao <> -1) Then
                sqlCommand.Parameters("@Cd_NCMPosicao").Value = .CdNCMPosicao
            Else
                sqlCommand.Parameters("@Cd_NCMPosicao").Value = Convert.DBNull
            End If

            If (.CdNCMSubItem <> -1) Then
                sqlCommand.Parameters("@Cd_NCMSubItem").Value = .CdNCMSubItem
            Else
                sqlCommand.Parameters("@Cd_NCMSubItem").Value = Convert.DBNull
            End If

            If (.CdNCMSubPosicao <> -1) Then
                sqlCommand.Parameters("@Cd_NCMSubPosicao").Value = .CdNCMSubPosicao
            Else
                sqlCommand.Parameters("@Cd_NCMSubPosicao").Value = Convert.DBNull
            End If

        End With

        Try

            sqlCommand.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the table-wide checksum. The statement takes no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements INCMSubItemCESTDAL._atualizarCheckSumDeTabelaPAF
        Dim sqlCommand As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            sqlCommand.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The table checksum is treated as valid when the validation query returns 0. Any other value
    ''' leaves the result False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements INCMSubItemCESTDAL._validarCheckSumDeTabelaPAF
        Dim sql As String = NCMSubItemCESTDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim sqlCommand As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)
        Dim retorno As Boolean = False
        Try
            ' With implicit conversion, the Object returned by ExecuteScalar is compared
            ' numerically with 0. A non-numeric result would raise a conversion error, not a
            ' SqlException.
            If sqlCommand.ExecuteScalar() = 0 Then retorno = True
            Return retorno
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Checks one row's checksum. Validity means the query returns 0, the same rule as the table
    ''' check.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMSubItemCESTBO As NCMSubItemCESTBO) As Boolean Implements INCMSubItemCESTDAL._validarCheckSumDeRegistroPAF
        Dim sql As String = NCMSubItemCESTDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim sqlCommand As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)
        Dim retorno As Boolean
        With NCMSubItemCESTBO
            ' Parameters are added here only for values that are present. An absent key part is
            ' therefore left unbound, whereas _atualizarCheckSumDeRegistroPAF sends it as NULL.
            If (.CdCEST <> String.Empty) Then
                sqlCommand.Parameters.Add("@Cd_CEST", System.Data.SqlDbType.VarChar, 7, "Cd_CEST").Value = .CdCEST
            End If
            If (.CdNCMCapitulo <> -1) Then
                sqlCommand.Parameters.Add("@Cd_NCMCapitulo", System.Data.SqlDbType.Int, 10, "Cd_NCMCapitulo").Value = .CdNCMCapitulo
            End If
            If (.CdNCMItem <> -1) Then
                sqlCommand.Parameters.Add("@Cd_NCMItem", System.Data.SqlDbType.Int, 10, "Cd_NCMItem").Value = .CdNCMItem
            End If
            If (.CdNCMPosicao <> -1) Then
                sqlCommand.Parameters.Add("@Cd_NCMPosicao", System.Data.SqlDbType.Int, 10, "Cd_NCMPosicao").Value = .CdNCMPosicao
            End If
            If (.CdNCMSubItem <> -1) Then
                sqlCommand.Parameters.Add("@Cd_NCMSubItem", System.Data.SqlDbType.Int, 10, "Cd_NCMSubItem").Value = .CdNCMSubItem
            End If
            If (.CdNCMSubPosicao <> -1) Then
                sqlCommand.Parameters.Add("@Cd_NCMSubPosicao", System.Data.SqlDbType.Int, 10, "Cd_NCMSubPosicao").Value = .CdNCMSubPosicao
            End If
        End With

        Try
            ' retorno starts as False, so any result other than 0 reports an invalid row.
            If sqlCommand.ExecuteScalar() = 0 Then retorno = True
            Return retorno
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Métodos Privados"
    ''' <summary>
    ''' Builds the insert command with all seven parameters declared but no values. Both _incluir
    ''' and this method must keep the same parameter names.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String = NCMSubItemCESTDALSQL._consultarSQLInsert()
        Dim sqlCommand As New SqlCommand(sql, conexao)

        ' The CEST parameter is sized at 7 characters. The Int sizes are 10, and the source-column
        ' names match the parameter names without the @.
        sqlCommand.Parameters.Add("@Cd_CEST", System.Data.SqlDbType.VarChar, 7, "Cd_CEST")
        sqlCommand.Parameters.Add("@Cd_NCMCapitulo", System.Data.SqlDbType.Int, 10, "Cd_NCMCapitulo")
        sqlCommand.Parameters.Add("@Cd_NCMItem", System.Data.SqlDbType.Int, 10, "Cd_NCMItem")
        sqlCommand.Parameters.Add("@Cd_NCMPosicao", System.Data.SqlDbType.Int, 10, "Cd_NCMPosicao")
        sqlCommand.Parameters.Add("@Cd_NCMSubItem", System.Data.SqlDbType.Int, 10, "Cd_NCMSubItem")
        sqlCommand.Parameters.Add("@Cd_NCMSubPosicao", System.Data.SqlDbType.Int, 10, "Cd_NCMSubPosicao")
        ' The sync flag is a Bit, so the value assigned to it in _incluir or _alterar must be
        ' convertible to a boolean.
        sqlCommand.Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return sqlCommand
    End Function

    ''' <summary>
    ''' Same parameter set as _consultarComandoIncluir, but for the update SQL. Renaming a parameter
    ''' here requires the same change in _alterar.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String = NCMSubItemCESTDALSQL._consultarSQLUpdate()
        Dim sqlCommand As New SqlCommand(sql, conexao)

        sqlCommand.Parameters.Add("@Cd_CEST", System.Data.SqlDbType.VarChar, 7, "Cd_CEST")
        sqlCommand.Parameters.Add("@Cd_NCMCapitulo", System.Data.SqlDbType.Int, 10, "Cd_NCMCapitulo")
        sqlCommand.Parameters.Add("@Cd_NCMItem", System.Data.SqlDbType.Int, 10, "Cd_NCMItem")
        sqlCommand.Parameters.Add("@Cd_NCMPosicao", System.Data.SqlDbType.Int, 10, "Cd_NCMPosicao")
        sqlCommand.Parameters.Add("@Cd_NCMSubItem", System.Data.SqlDbType.Int, 10, "Cd_NCMSubItem")
        sqlCommand.Parameters.Add("@Cd_NCMSubPosicao", System.Data.SqlDbType.Int, 10, "Cd_NCMSubPosicao")
        sqlCommand.Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return sqlCommand
    End Function

    ''' <summary>
    ''' Declares the six key parameters for the delete SQL. _excluir fills their values afterwards.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdCEST As String, ByRef CdNCMCapitulo As Int32, ByRef CdNCMItem As Int32, ByRef CdNCMPosicao As Int32, ByRef CdNCMSubItem As Int32, ByRef CdNCMSubPosicao As Int32) As System.Data.Common.DbCommand
        Dim sql As String = NCMSubItemCESTDALSQL._consultarSQLDelete()
        Dim sqlCommand As New SqlCommand(sql, conexao)

        sqlCommand.Parameters.Add("@Cd_CEST", System.Data.SqlDbType.VarChar, 7, "Cd_CEST")
        sqlCommand.Parameters.Add("@Cd_NCMCapitulo", System.Data.SqlDbType.Int, 10, "Cd_NCMCapitulo")
        sqlCommand.Parameters.Add("@Cd_NCMItem", System.Data.SqlDbType.Int, 10, "Cd_NCMItem")
        sqlCommand.Parameters.Add("@Cd_NCMPosicao", System.Data.SqlDbType.Int, 10, "Cd_NCMPosicao")
        sqlCommand.Parameters.Add("@Cd_NCMSubItem", System.Data.SqlDbType.Int, 10, "Cd_NCMSubItem")
        sqlCommand.Parameters.Add("@Cd_NCMSubPosicao", System.Data.SqlDbType.Int, 10, "Cd_NCMSubPosicao")
        Return sqlCommand
    End Function
#End Region

#Region "Metodos Privados Checksum"

    ''' <summary>
    ''' Declares the six key parameters for the row checksum update. It has no sync flag, so
    ''' _atualizarCheckSumDeRegistroPAF assigns only those six.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String = NCMSubItemCESTDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim sqlCommand As New SqlCommand(sql, conexao)

        sqlCommand.Parameters.Add("@Cd_CEST", SqlDbType.VarChar, 7, "Cd_CEST")
        sqlCommand.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
        sqlCommand.Parameters.Add("@Cd_NCMItem", SqlDbType.Int, 10, "Cd_NCMItem")
        sqlCommand.Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")
        sqlCommand.Parameters.Add("@Cd_NCMSubItem", SqlDbType.Int, 10, "Cd_NCMSubItem")
        sqlCommand.Parameters.Add("@Cd_NCMSubPosicao", SqlDbType.Int, 10, "Cd_NCMSubPosicao")

        Return sqlCommand
    End Function

    ''' <summary>
    ''' Wraps the table checksum update SQL in a command with no parameters.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String = NCMSubItemCESTDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim sqlCommand As New SqlCommand(sql, conexao)

        Return sqlCommand
    End Function
#End Region

End Class
