' Reads and writes terminal TEF records in SQL Server. SQL text comes from TerminalTEFDALSQL, and
' each command runs on the SqlConnection held by BancoDeDados. Queries bind a parameter only for
' each filter that is supplied, and they receive the same values so that the SQL text and the
' parameter set stay in step. Lookups return an open SqlDataReader or a scalar. Inserts and
' updates first get a command with every parameter declared by a factory method, then fill in the
' values and map absent values to NULL. Every SqlException is rethrown as an ExecuteSqlException
' that also carries the command's parameters.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports System.Data.Common

''' <summary>
''' The members are private but bound with Implements, so callers reach them only through an
''' ITerminalTEFDAL reference.
''' </summary>
Public Class TerminalTEFDALSqlServer
    Implements ITerminalTEFDAL

    ''' <summary>
    ''' Obtém lista de Terminais TEF filtrando por parâmetros
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTerminalTEF As Integer = 0,
                                Optional ByVal DsIdentificadorTerminalTEF As String = "", Optional ByVal DsMACTerminalTEF As String = "",
                                Optional ByVal DsModeloTerminal As String = "",
                                Optional ByVal DsSerialTerminalTEF As String = "") As System.Data.Common.DbDataReader Implements ITerminalTEFDAL._consultar
        Dim sSQL As String
        ' The SQL builder receives the same filter values as the parameter block below, so its
        ' text must refer to each named parameter exactly when that parameter is added here.
        sSQL = TerminalTEFDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdTerminalTEF, DsIdentificadorTerminalTEF, DsMACTerminalTEF, DsModeloTerminal, DsSerialTerminalTEF)

        Dim cmm As SqlClient.SqlCommand
        ' DirectCast throws InvalidCastException if the connection held by BDados is not a
        ' SqlConnection.
        cmm = New SqlClient.SqlCommand(sSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        ' Zero means no filter, so a record whose code really is 0 cannot be selected by that
        ' code.
        If CdPessoaUsuaria <> 0 Then
            With cmm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        If CdTerminalTEF <> 0 Then
            With cmm
                .Parameters.Add("@CdTerminalTEF", SqlDbType.Int)
                .Parameters.Item("@CdTerminalTEF").Value = CdTerminalTEF
            End With
        End If

        ' This filter is not trimmed, so "  " still becomes a parameter. The three filters below
        ' treat whitespace-only text as absent.
        If DsIdentificadorTerminalTEF <> String.Empty Then
            With cmm
                ' No size is given, so the parameter size comes from the value's length.
                .Parameters.Add("@DsIdentificadorTerminalTEF", SqlDbType.VarChar)
                .Parameters.Item("@DsIdentificadorTerminalTEF").Value = DsIdentificadorTerminalTEF
            End With
        End If

        ' Trim is called on the argument, so callers must pass a string here and not Nothing.
        If DsMACTerminalTEF.Trim() <> "" Then
            With cmm
                .Parameters.Add("@DsMACTerminalTEF", SqlDbType.VarChar)
                .Parameters.Item("@DsMACTerminalTEF").Value = DsMACTerminalTEF
            End With
        End If

        If DsModeloTerminal.Trim() <> "" Then
            With cmm
                .Parameters.Add("@DsModeloTerminal", SqlDbType.VarChar)
                .Parameters.Item("@DsModeloTerminal").Value = DsModeloTerminal
            End With
        End If

        If DsSerialTerminalTEF.Trim() <> "" Then
            With cmm
                .Parameters.Add("@DsSerialTerminalTEF", SqlDbType.VarChar)
                .Parameters.Item("@DsSerialTerminalTEF").Value = DsSerialTerminalTEF
            End With
        End If

        Try
            Dim dr As SqlClient.SqlDataReader
            ' The reader is returned still open. The caller owns it and must close it before
            ' running another command on the same connection, unless that connection allows
            ' multiple active result sets.
            dr = cmm.ExecuteReader()
            Return dr
        Catch SqlException As System.Data.SqlClient.SqlException
            ' The original SqlException stays as the inner exception. The message merges the
            ' command text and parameters with the error for diagnosis.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmm, SqlException), SqlException)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Obter o Terminal TEF
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="CdTerminalTEF"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTerminalTEF As Integer
        ) As System.Data.Common.DbDataReader Implements ITerminalTEFDAL._obter
        ' Follows the same pattern as _consultar, keyed only by the user and terminal codes. A
        ' code of zero is left out of both the SQL and the parameters.
        Dim sSQL As String
        sSQL = TerminalTEFDALSQL._obterSQLSelect(CdPessoaUsuaria, CdTerminalTEF)

        Dim cmm As SqlClient.SqlCommand
        cmm = New SqlClient.SqlCommand(sSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With cmm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTerminalTEF <> 0 Then
            With cmm
                .Parameters.Add("@CdTerminalTEF", SqlDbType.Int)
                .Parameters.Item("@CdTerminalTEF").Value = CdTerminalTEF
            End With
        End If

        Try
            Dim dr As SqlClient.SqlDataReader
            dr = cmm.ExecuteReader()
            ' As in _consultar, the caller must close the returned reader.
            Return dr
        Catch SqlException As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmm, SqlException), SqlException)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Incluir Terminal TEF
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef TerminalTEFBO As TerminalTEFBO) Implements ITerminalTEFDAL._incluir

        Dim dbcmInsert As DbCommand
        ' The factory declares all eight parameters by name, so each Item lookup below fails if a
        ' name here drifts from the one in _consultarComandoIncluir.
        dbcmInsert = _consultarComandoIncluir(BDados.Conexao)

        With TerminalTEFBO

            ' A zero code is written as NULL. For example, CdTerminalTEF = 0 stores NULL in
            ' Cd_TerminalTEF, not 0.
            If .CdPessoaUsuaria <> 0 Then
                dbcmInsert.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                dbcmInsert.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .CdTerminalTEF <> 0 Then
                dbcmInsert.Parameters.Item("@Cd_TerminalTEF").Value = .CdTerminalTEF
            Else
                dbcmInsert.Parameters.Item("@Cd_TerminalTEF").Value = Convert.DBNull
            End If

            ' Only Nothing becomes NULL. An empty string is stored as an empty string, unlike the
            ' query filters, where empty text means no filter.
            If .DsIdentificadorTerminalTEF IsNot Nothing Then
                dbcmInsert.Parameters.Item("@Ds_IdentificadorTerminalTEF").Value = .DsIdentificadorTerminalTEF
            Else
                dbcmInsert.Parameters.Item("@Ds_IdentificadorTerminalTEF").Value = Convert.DBNull
            End If

            If .DsMACTerminalTEF IsNot Nothing Then
                dbcmInsert.Parameters.Item("@Ds_MACTerminalTEF").Value = .DsMACTerminalTEF
            Else
                dbcmInsert.Parameters.Item("@Ds_MACTerminalTEF").Value = Convert.DBNull
            End If

            If .DsModeloTerminal IsNot Nothing Then
                dbcmInsert.Parameters.Item("@Ds_ModeloTerminal").Value = .DsModeloTerminal
            Else
                dbcmInsert.Parameters.Item("@Ds_ModeloTerminal").Value = Convert.DBNull
            End If

            If .DsSerialTerminalTEF IsNot Nothing Then
                dbcmInsert.Parameters.Item("@Ds_SerialTerminalTEF").Value = .DsSerialTerminalTEF
            Else
                dbcmInsert.Parameters.Item("@Ds_SerialTerminalTEF").Value = Convert.DBNull
            End If

            ' Any text longer than the declared size of 50 is cut to that length when sent,
            ' because the parameter was created with a fixed size.
            If .DsOTP IsNot Nothing Then
                dbcmInsert.Parameters.Item("@Ds_OTP").Value = .DsOTP
            Else
                dbcmInsert.Parameters.Item("@Ds_OTP").Value = Convert.DBNull
            End If

            ' Unlike the codes above, zero is not turned into NULL here. Only a DBNull value is,
            ' so a value of 0 is written as 0.
            If Not IsDBNull(.NoTipoApiTEF) Then
                dbcmInsert.Parameters.Item("@No_TipoApiTEF").Value = .NoTipoApiTEF
            Else
                dbcmInsert.Parameters.Item("@No_TipoApiTEF").Value = Convert.DBNull
            End If

        End With


        Try
            ' The affected-row count is discarded.
            dbcmInsert.ExecuteNonQuery()
        Catch SqlException As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(dbcmInsert, SqlException), SqlException)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub


    ''' <summary>
    ''' Alterar Terminal TEF
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef TerminalTEFBO As TerminalTEFBO) Implements ITerminalTEFDAL._alterar


        Dim dbcmUpdate As DbCommand
        ' Values are mapped exactly as in _incluir: a zero code or a Nothing string becomes NULL.
        ' A change to one mapping usually needs the same change in the other.
        dbcmUpdate = _consultarComandoAtualizar(BDados.Conexao)

        With TerminalTEFBO

            ' The key codes are bound like the other columns, so a zero key becomes NULL.
            If .CdPessoaUsuaria <> 0 Then
                dbcmUpdate.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                dbcmUpdate.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .CdTerminalTEF <> 0 Then
                dbcmUpdate.Parameters.Item("@Cd_TerminalTEF").Value = .CdTerminalTEF
            Else
                dbcmUpdate.Parameters.Item("@Cd_TerminalTEF").Value = Convert.DBNull
            End If

            If .DsIdentificadorTerminalTEF IsNot Nothing Then
                dbcmUpdate.Parameters.Item("@Ds_IdentificadorTerminalTEF").Value = .DsIdentificadorTerminalTEF
            Else
                dbcmUpdate.Parameters.Item("@Ds_IdentificadorTerminalTEF").Value = Convert.DBNull
            End If

            If .DsMACTerminalTEF IsNot Nothing Then
                dbcmUpdate.Parameters.Item("@Ds_MACTerminalTEF").Value = .DsMACTerminalTEF
            Else
                dbcmUpdate.Parameters.Item("@Ds_MACTerminalTEF").Value = Convert.DBNull
            End If

            If .DsModeloTerminal IsNot Nothing Then
                dbcmUpdate.Parameters.Item("@Ds_ModeloTerminal").Value = .DsModeloTerminal
            Else
                dbcmUpdate.Parameters.Item("@Ds_ModeloTerminal").Value = Convert.DBNull
            End If

            If .DsSerialTerminalTEF IsNot Nothing Then
                dbcmUpdate.Parameters.Item("@Ds_SerialTerminalTEF").Value = .DsSerialTerminalTEF
            Else
                dbcmUpdate.Parameters.Item("@Ds_SerialTerminalTEF").Value = Convert.DBNull
            End If

            If .DsOTP IsNot Nothing Then
                dbcmUpdate.Parameters.Item("@Ds_OTP").Value = .DsOTP
            Else
                dbcmUpdate.Parameters.Item("@Ds_OTP").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoTipoApiTEF) Then
                dbcmUpdate.Parameters.Item("@No_TipoApiTEF").Value = .NoTipoApiTEF
            Else
                dbcmUpdate.Parameters.Item("@No_TipoApiTEF").Value = Convert.DBNull
            End If

        End With


        Try
            ' An update that matches no row raises no error, because the row count is not checked.
            dbcmUpdate.ExecuteNonQuery()
        Catch SqlException As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(dbcmUpdate, SqlException), SqlException)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub


    ''' <summary>
    ''' Excluir Terminal TEF
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTerminalTEF As Integer) Implements ITerminalTEFDAL._excluir
        Dim dbcmDelete As DbCommand
        ' The factory only declares the two parameters, and their values are set on the next two
        ' lines.
        dbcmDelete = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdTerminalTEF)

        ' Both codes are bound as given, and zero is sent as 0. This differs from the other
        ' methods, where zero is left out or becomes NULL.
        dbcmDelete.Parameters.Item("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        dbcmDelete.Parameters.Item("@Cd_TerminalTEF").Value = CdTerminalTEF


        Try
            ' Deleting a record that does not exist is not reported, because the affected-row
            ' count is ignored.
            dbcmDelete.ExecuteNonQuery()
        Catch SqlException As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(dbcmDelete, SqlException), SqlException)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Verifica se Terminal TEF existe
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="CdTerminalTEF"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTerminalTEF As Integer) As Boolean Implements ITerminalTEFDAL._existe

        Dim sSQL As String
        ' The existence query gets the same conditional parameters as _obter, so a zero code
        ' widens the check to every value of that column.
        sSQL = TerminalTEFDALSQL._existeSQLSelect(CdPessoaUsuaria, CdTerminalTEF)

        Dim cmm As SqlClient.SqlCommand
        cmm = New SqlClient.SqlCommand(sSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With cmm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTerminalTEF <> 0 Then
            With cmm
                .Parameters.Add("@CdTerminalTEF", SqlDbType.Int)
                .Parameters.Item("@CdTerminalTEF").Value = CdTerminalTEF
            End With
        End If

        Dim sResultado As String

        Try
            ' ExecuteScalar returns the first column of the first row, or Nothing when there are
            ' no rows. CStr(Nothing) gives an empty string, so no rows yields False. A first value
            ' of 5 becomes "5" and yields True.
            sResultado = CStr(cmm.ExecuteScalar())

            ' Any non-empty text counts as existing, including "0".
            If sResultado <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch SqlException As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmm, SqlException), SqlException)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Consultar último identificador
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITerminalTEFDAL._consultarIdentificador

        Dim sSQL As String
        ' Takes no filter, so the result depends only on the SQL that TerminalTEFDALSQL supplies.
        sSQL = TerminalTEFDALSQL._consultarSQLSelectIdentificador()

        Dim cmm As SqlClient.SqlCommand
        cmm = New SqlClient.SqlCommand(sSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        Try
            ' With no rows, ExecuteScalar returns Nothing, and CInt(Nothing) gives 0.
            Return CInt(cmm.ExecuteScalar())
        Catch SqlException As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmm, SqlException), SqlException)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Obter o CheckSum do Terminal TEF
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="CdTerminalTEF"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer,
                                      ByRef CdTerminalTEF As Integer) As Integer Implements ITerminalTEFDAL._obterNoCheckSum
        Dim sSQL As String
        ' Uses the same conditional binding as _obter, keyed by the user and terminal codes.
        sSQL = TerminalTEFDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdTerminalTEF)

        Dim cmm As SqlClient.SqlCommand
        cmm = New SqlClient.SqlCommand(sSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With cmm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTerminalTEF <> 0 Then
            With cmm
                .Parameters.Add("@CdTerminalTEF", SqlDbType.Int)
                .Parameters.Item("@CdTerminalTEF").Value = CdTerminalTEF
            End With
        End If

        Try
            ' The scalar query runs once to test for NULL and again to read the value, so the
            ' database is queried twice. A NULL result gives 0. With no rows, the first call
            ' returns Nothing, which is not DBNull, and CInt(Nothing) also gives 0.
            If IsDBNull(cmm.ExecuteScalar()) Then
                Return 0
            Else
                Return CInt(cmm.ExecuteScalar())
            End If
        Catch SqlException As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmm, SqlException), SqlException)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Builds the insert command with all eight parameters declared by type, size and source
    ''' column, but with no values. _incluir assigns every value by parameter name. The source
    ''' column names only matter when the command is used by a data adapter.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim strBuilder As String
        strBuilder = TerminalTEFDALSQL._consultarSQLInsert()

        Dim oCmm As SqlClient.SqlCommand

        oCmm = New SqlClient.SqlCommand(strBuilder, DirectCast(conexao, SqlClient.SqlConnection))

        oCmm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        oCmm.Parameters.Add("@Cd_TerminalTEF", SqlDbType.Int, 10, "Cd_TerminalTEF")
        oCmm.Parameters.Add("@Ds_IdentificadorTerminalTEF", SqlDbType.VarChar, 20, "Ds_IdentificadorTerminalTEF")
        ' VarChar sizes cap what is sent. For example, a 25-character MAC value is sent as its
        ' first 20 characters.
        oCmm.Parameters.Add("@Ds_MACTerminalTEF", SqlDbType.VarChar, 20, "Ds_MACTerminalTEF")
        oCmm.Parameters.Add("@Ds_ModeloTerminal", SqlDbType.VarChar, 20, "Ds_ModeloTerminal")
        oCmm.Parameters.Add("@Ds_SerialTerminalTEF", SqlDbType.VarChar, 40, "Ds_SerialTerminalTEF")
        oCmm.Parameters.Add("@Ds_OTP", SqlDbType.VarChar, 50, "Ds_OTP")
        oCmm.Parameters.Add("@No_TipoApiTEF", SqlDbType.Int, 10, "No_TipoApiTEF")

        Return oCmm
    End Function

    ''' <summary>
    ''' Declares the same parameter list as the insert factory, so _alterar can fill it with the
    ''' same name-based assignments as _incluir.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim strBuilder As String
        strBuilder = TerminalTEFDALSQL._consultarSQLUpdate()

        Dim oCmm As SqlClient.SqlCommand

        oCmm = New SqlClient.SqlCommand(strBuilder, DirectCast(conexao, SqlClient.SqlConnection))

        oCmm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        oCmm.Parameters.Add("@Cd_TerminalTEF", SqlDbType.Int, 10, "Cd_TerminalTEF")
        oCmm.Parameters.Add("@Ds_IdentificadorTerminalTEF", SqlDbType.VarChar, 20, "Ds_IdentificadorTerminalTEF")
        oCmm.Parameters.Add("@Ds_MACTerminalTEF", SqlDbType.VarChar, 20, "Ds_MACTerminalTEF")
        oCmm.Parameters.Add("@Ds_ModeloTerminal", SqlDbType.VarChar, 20, "Ds_ModeloTerminal")
        oCmm.Parameters.Add("@Ds_SerialTerminalTEF", SqlDbType.VarChar, 40, "Ds_SerialTerminalTEF")
        oCmm.Parameters.Add("@Ds_OTP", SqlDbType.VarChar, 50, "Ds_OTP")
        oCmm.Parameters.Add("@No_TipoApiTEF", SqlDbType.Int, 10, "No_TipoApiTEF")

        Return oCmm
    End Function

    ''' <summary>
    ''' Declares only the two integer key parameters. _excluir sets their values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection,
                                              ByRef CdPessoaUsuaria As Integer, ByRef CdTerminalTEF As Integer) As DbCommand
        Dim strBuilder As String
        strBuilder = TerminalTEFDALSQL._consultarSQLDelete()

        Dim oCmm As SqlClient.SqlCommand

        oCmm = New SqlClient.SqlCommand(strBuilder, DirectCast(conexao, SqlClient.SqlConnection))

        oCmm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        oCmm.Parameters.Add("@Cd_TerminalTEF", SqlDbType.Int, 10, "Cd_TerminalTEF")

        Return oCmm
    End Function


End Class
