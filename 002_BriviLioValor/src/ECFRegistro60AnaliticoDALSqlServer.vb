' Implements the SQL Server side of IECFRegistro60AnaliticoDAL for records keyed by
' CdPessoaUsuaria, DsTipoRegistro, DtMovimento and NoImpressora. It covers querying, fetching,
' insert, update, delete, existence checks and checksum upkeep. Each method gets its SQL text from
' ECFRegistro60AnaliticoDALSQL, binds parameters and runs the command on BDados.Conexao, which
' this class never opens, so the caller must supply an open connection. The read methods pass the
' same arguments to the SQL builder and to their parameter checks, so the placeholders in the text
' and the parameters added stay in step. The write methods take a fixed parameter set from the
' private command factories at the end, and SqlException failures come back as
' ExecuteSqlException.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

''' <summary>
''' Every member is Private, so other code can only reach these methods through an
''' IECFRegistro60AnaliticoDAL reference.
''' </summary>
Public Class ECFRegistro60AnaliticoDALSqlServer
    Implements IECFRegistro60AnaliticoDAL

#Region "Consultar"
    ''' <summary>
    ''' Each optional filter left at its default means "no filter on this column"; with no arguments
    ''' at all, only the SQL text built for zero filters is run.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DsTipoRegistro As String = "", Optional ByVal DtMovimento As DateTime = Nothing, Optional ByVal NoImpressora As Byte = Nothing) As System.Data.Common.DbDataReader Implements IECFRegistro60AnaliticoDAL._consultar

        ' The builder sees the same four values, so the placeholders it emits must match the
        ' parameters added below under the same default tests; a mismatch gives a SqlException
        ' about a missing or undeclared variable.
        Dim SQLCmdSelect As String = ECFRegistro60AnaliticoDALSQL._consultarSQLSelect(CdPessoaUsuaria, DsTipoRegistro, DtMovimento, NoImpressora)

        Dim Cmd As New SQLClient.SqlCommand(SQLCmdSelect, BDados.Conexao)

        ' For an Integer, Nothing is 0, so this test means "nonzero": a CdPessoaUsuaria of 0 adds
        ' no parameter and cannot be filtered on.
        If CdPessoaUsuaria <> Nothing Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' Trim makes a blank value such as "   " count as no filter; the argument must not be
        ' Nothing, because Trim is called on it directly.
        If DsTipoRegistro.Trim() <> "" Then
            With Cmd
                .Parameters.Add("@DsTipoRegistro", SqlDbType.VarChar)
                .Parameters("@DsTipoRegistro").Value = DsTipoRegistro
            End With
        End If

        ' For a DateTime, Nothing is DateTime.MinValue (1/1/0001 00:00), so only that exact value
        ' is treated as "no date filter".
        If DtMovimento <> Nothing Then
            With Cmd
                .Parameters.Add("@DtMovimento", SqlDbType.DateTime)
                .Parameters("@DtMovimento").Value = DtMovimento
            End With
        End If

        ' A Byte of 0 counts as no filter, so printer 0 cannot be selected here; a value of 1–255
        ' is bound to an Int parameter, which widens it.
        If NoImpressora <> Nothing Then
            With Cmd
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If

        Try
            ' The returned reader is open and owned by the caller, who must close it; until then
            ' the same connection cannot run another command unless it allows multiple active
            ' result sets.
            Return Cmd.ExecuteReader()
        Catch ex As SQLClient.SqlException
            ' Wraps the SqlException as the inner exception, with a message built by
            ' Conversor.ParaString.MergeSqlEParametro from the command and the error.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Binds parameters exactly as _consultar does, under the same default tests, but with SQL from
    ''' _obterSQLSelect and with every argument required; the ByRef arguments are only read, never
    ''' assigned.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsTipoRegistro As String, ByRef DtMovimento As DateTime, ByRef NoImpressora As Byte) As System.Data.Common.DbDataReader Implements IECFRegistro60AnaliticoDAL._obter

        Dim SQLCmdSelect As String = ECFRegistro60AnaliticoDALSQL._obterSQLSelect(CdPessoaUsuaria, DsTipoRegistro, DtMovimento, NoImpressora)

        Dim Cmd As New SQLClient.SqlCommand(SQLCmdSelect, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DsTipoRegistro.Trim() <> "" Then
            With Cmd
                .Parameters.Add("@DsTipoRegistro", SqlDbType.VarChar)
                .Parameters("@DsTipoRegistro").Value = DsTipoRegistro
            End With
        End If

        If DtMovimento <> Nothing Then
            With Cmd
                .Parameters.Add("@DtMovimento", SqlDbType.DateTime)
                .Parameters("@DtMovimento").Value = DtMovimento
            End With
        End If

        If NoImpressora <> Nothing Then
            With Cmd
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If

        ' As in _consultar, the caller takes ownership of the open reader.
        Try
            Return Cmd.ExecuteReader()
        Catch ex As SQLClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        Finally
        End Try

    End Function
#End Region

#Region "Incluir"
    ''' <summary>
    ''' Inserts one row, mapping each BO property that holds its type's default to DBNull so that
    ''' the column is stored as NULL.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ECFRegistro60AnaliticoBO As ECFRegistro60AnaliticoBO) Implements IECFRegistro60AnaliticoDAL._incluir

        With BDados
            ' A new command is built on each call, with all nine parameters declared but no values
            ' yet; every branch below must set a value, or the parameter goes to SQL Server
            ' without one.
            Dim Cmd As DbCommand = _consultarComandoIncluir(.Conexao)
            With Cmd
                With ECFRegistro60AnaliticoBO

                    ' A CdPessoaUsuaria of 0 becomes NULL rather than the number 0.
                    If .CdPessoaUsuaria <> Nothing Then
                        Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                    Else
                        Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                    End If
                    ' In VB a string compared with <> treats Nothing as equal to String.Empty, so
                    ' both Nothing and "" end up as NULL.
                    If .DsTipoRegistro <> String.Empty Then
                        Cmd.Parameters("@Ds_TipoRegistro").Value = .DsTipoRegistro
                    Else
                        Cmd.Parameters("@Ds_TipoRegistro").Value = Convert.DBNull
                    End If

                    ' Only an actual DBNull value is sent as NULL here; any other value, whatever
                    ' its type, is passed through to the VarChar(1) parameter unchanged.
                    If Not IsDBNull(.DsTransferiu) Then
                        Cmd.Parameters("@Ds_Transferiu").Value = .DsTransferiu
                    Else
                        Cmd.Parameters("@Ds_Transferiu").Value = Convert.DBNull
                    End If

                    ' Mapping DateTime.MinValue to NULL also keeps it away from the SQL Server
                    ' DateTime type, whose range starts in the year 1753.
                    If .DtMovimento <> Nothing Then
                        Cmd.Parameters("@Dt_Movimento").Value = .DtMovimento
                    Else
                        Cmd.Parameters("@Dt_Movimento").Value = Convert.DBNull
                    End If

                    ' Same DBNull-only rule as DsTransferiu: the value goes to the Bit parameter
                    ' as given unless it is DBNull itself.
                    If Not IsDBNull(.IcSincronizado) Then
                        Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                    Else
                        Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                    End If

                    ' A printer number of 0 is stored as NULL.
                    If .NoImpressora <> Nothing Then
                        Cmd.Parameters("@No_Impressora").Value = .NoImpressora
                    Else
                        Cmd.Parameters("@No_Impressora").Value = Convert.DBNull
                    End If

                    ' The three amount fields below follow the DBNull-only rule, so a zero amount
                    ' is stored as 0, not NULL, unlike the key fields above.
                    If Not IsDBNull(.VlCancelamentos) Then
                        Cmd.Parameters("@Vl_Cancelamentos").Value = .VlCancelamentos
                    Else
                        Cmd.Parameters("@Vl_Cancelamentos").Value = Convert.DBNull
                    End If

                    If Not IsDBNull(.VlDescontos) Then
                        Cmd.Parameters("@Vl_Descontos").Value = .VlDescontos
                    Else
                        Cmd.Parameters("@Vl_Descontos").Value = Convert.DBNull
                    End If

                    If Not IsDBNull(.VlPorAliquota) Then
                        Cmd.Parameters("@Vl_PorAliquota").Value = .VlPorAliquota
                    Else
                        Cmd.Parameters("@Vl_PorAliquota").Value = Convert.DBNull
                    End If

                End With
                Try
                    ' The number of affected rows is ignored, so a statement that inserts nothing
                    ' raises no error here.
                    .ExecuteNonQuery()
                Catch ex As SQLClient.SqlException
                    Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
                Catch ex As Exception
                    Throw ex
                Finally
                End Try
            End With
        End With


    End Sub
#End Region

#Region "Alterar"
    ''' <summary>
    ''' Uses the same property-to-parameter mapping as _incluir, differing only in the SQL from
    ''' _consultarSQLUpdate; a change to one mapping should be made in both methods.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ECFRegistro60AnaliticoBO As ECFRegistro60AnaliticoBO) Implements IECFRegistro60AnaliticoDAL._alterar

        With BDados
            ' Declares the same nine parameters as the insert factory, so both methods can fill
            ' them in the same way.
            Dim Cmd As DbCommand = _consultarComandoAtualizar(.Conexao)
            With Cmd
                With ECFRegistro60AnaliticoBO


                    If .CdPessoaUsuaria <> Nothing Then
                        Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                    Else
                        Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                    End If
                    If .DsTipoRegistro <> String.Empty Then
                        Cmd.Parameters("@Ds_TipoRegistro").Value = .DsTipoRegistro
                    Else
                        Cmd.Parameters("@Ds_TipoRegistro").Value = Convert.DBNull
                    End If

                    If Not IsDBNull(.DsTransferiu) Then
                        Cmd.Parameters("@Ds_Transferiu").Value = .DsTransferiu
                    Else
                        Cmd.Parameters("@Ds_Transferiu").Value = Convert.DBNull
                    End If

                    If .DtMovimento <> Nothing Then
                        Cmd.Parameters("@Dt_Movimento").Value = .DtMovimento
                    Else
                        Cmd.Parameters("@Dt_Movimento").Value = Convert.DBNull
                    End If

                    If Not IsDBNull(.IcSincronizado) Then
                        Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                    Else
                        Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                    End If

                    If .NoImpressora <> Nothing Then
                        Cmd.Parameters("@No_Impressora").Value = .NoImpressora
                    Else
                        Cmd.Parameters("@No_Impressora").Value = Convert.DBNull
                    End If

                    If Not IsDBNull(.VlCancelamentos) Then
                        Cmd.Parameters("@Vl_Cancelamentos").Value = .VlCancelamentos
                    Else
                        Cmd.Parameters("@Vl_Cancelamentos").Value = Convert.DBNull
                    End If

                    If Not IsDBNull(.VlDescontos) Then
                        Cmd.Parameters("@Vl_Descontos").Value = .VlDescontos
                    Else
                        Cmd.Parameters("@Vl_Descontos").Value = Convert.DBNull
                    End If

                    If Not IsDBNull(.VlPorAliquota) Then
                        Cmd.Parameters("@Vl_PorAliquota").Value = .VlPorAliquota
                    Else
                        Cmd.Parameters("@Vl_PorAliquota").Value = Convert.DBNull
                    End If

                End With
                Try
                    ' A zero affected-row count, such as when no row matches the key, passes
                    ' silently.
                    .ExecuteNonQuery()
                Catch ex As SQLClient.SqlException
                    Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
                Catch ex As Exception
                    Throw ex
                Finally
                End Try
            End With
        End With


    End Sub
#End Region

#Region "Excluir"
    ''' <summary>
    ''' Deletes by the four key values passed in and returns nothing about how many rows were
    ''' removed.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsTipoRegistro As String, ByRef DtMovimento As DateTime, ByRef NoImpressora As Byte) Implements IECFRegistro60AnaliticoDAL._excluir

        With BDados
            ' The key values are handed to the factory, but it only declares the four parameters;
            ' the values are set just below.
            Dim Cmd As DbCommand = _consultarComandoExcluir(.Conexao, CdPessoaUsuaria, DsTipoRegistro, DtMovimento, NoImpressora)
            With Cmd

                ' Unlike the insert and update methods, there is no DBNull mapping: 0, "" and
                ' DateTime.MinValue are sent as real values. DtMovimento must therefore fall
                ' inside the SQL Server DateTime range, or the command fails.
                .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
                .Parameters("@Ds_TipoRegistro").Value = DsTipoRegistro
                .Parameters("@Dt_Movimento").Value = DtMovimento
                .Parameters("@No_Impressora").Value = NoImpressora


                Try
                    .ExecuteNonQuery()
                Catch ex As SQLClient.SqlException
                    Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
                Catch ex As Exception
                    Throw ex
                Finally
                End Try
            End With
        End With


    End Sub
#End Region

#Region "Existe"
    ''' <summary>
    ''' Applies the same optional-filter binding as _consultar, but the result is reduced to a
    ''' Boolean taken from the first column of the first row.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsTipoRegistro As String, ByRef DtMovimento As DateTime, ByRef NoImpressora As Byte) As Boolean Implements IECFRegistro60AnaliticoDAL._existe
        Dim SQLCmdSelect As String = ECFRegistro60AnaliticoDALSQL._existeSQLSelect(CdPessoaUsuaria, DsTipoRegistro, DtMovimento, NoImpressora)

        Dim Cmd As New SQLClient.SqlCommand(SQLCmdSelect, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DsTipoRegistro.Trim() <> "" Then
            With Cmd
                .Parameters.Add("@DsTipoRegistro", SqlDbType.VarChar)
                .Parameters("@DsTipoRegistro").Value = DsTipoRegistro
            End With
        End If

        If DtMovimento <> Nothing Then
            With Cmd
                .Parameters.Add("@DtMovimento", SqlDbType.DateTime)
                .Parameters("@DtMovimento").Value = DtMovimento
            End With
        End If

        If NoImpressora <> Nothing Then
            With Cmd
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If

        Try
            ' When there are no rows, ExecuteScalar returns Nothing and CStr gives "", so the
            ' result is False; any non-empty text, for example "1", gives True.
            Dim retorno As String = CStr(Cmd.ExecuteScalar())
            If retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SQLClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        Finally
        End Try
    End Function
#End Region

#Region "Auxiliares"
    ''' <summary>
    ''' Runs a parameterless query and returns its scalar as an Integer; with no rows, CInt(Nothing)
    ''' yields 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IECFRegistro60AnaliticoDAL._consultarIdentificador

        Dim SQL As String = ECFRegistro60AnaliticoDALSQL._consultarSQLSelectIdentificador()

        Dim Cmd As New SQLClient.SqlCommand(SQL, BDados.Conexao)
        Try
            Return CInt(Cmd.ExecuteScalar())
        Catch ex As SQLClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        Finally
        End Try

    End Function

#End Region

#Region "FiscaleSinc"

    ''' <summary>
    ''' Returns the checksum found under the given filters, using the same default-means-no-filter
    ''' binding as _consultar, with 0 when none exists.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsTipoRegistro As String, ByRef DtMovimento As DateTime, ByRef NoImpressora As Byte) As Integer Implements IECFRegistro60AnaliticoDAL._obterNoCheckSum

        Dim SQLCmdSelect As String = ECFRegistro60AnaliticoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, DsTipoRegistro, DtMovimento, NoImpressora)

        Dim Cmd As New SQLClient.SqlCommand(SQLCmdSelect, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DsTipoRegistro.Trim() <> "" Then
            With Cmd
                .Parameters.Add("@DsTipoRegistro", SqlDbType.VarChar)
                .Parameters("@DsTipoRegistro").Value = DsTipoRegistro
            End With
        End If

        If DtMovimento <> Nothing Then
            With Cmd
                .Parameters.Add("@DtMovimento", SqlDbType.DateTime)
                .Parameters("@DtMovimento").Value = DtMovimento
            End With
        End If

        If NoImpressora <> Nothing Then
            With Cmd
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If

        Try

            ' The query runs twice: the first call is only used to test for DBNull, and the second
            ' supplies the value. A NULL result returns 0 directly; no row returns Nothing, which
            ' is not DBNull, and CInt(Nothing) is also 0.
            If IsDBNull(Cmd.ExecuteScalar) Then
                Return 0
            Else
                Return CInt(Cmd.ExecuteScalar)
            End If

        Catch ex As SQLClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Runs the per-record checksum update, binding only the four key fields of the BO; the other
    ''' BO properties are not sent.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ECFRegistro60AnaliticoBO As ECFRegistro60AnaliticoBO) Implements IECFRegistro60AnaliticoDAL._atualizarCheckSumDeRegistroPAF

        With BDados
            Dim Cmd As DbCommand = _obterComandoCheckSumDeRegistroPAF(.Conexao)
            With Cmd
                With ECFRegistro60AnaliticoBO

                    If .CdPessoaUsuaria <> Nothing Then
                        Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                    Else
                        Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                    End If

                    ' Here only Nothing becomes NULL, so an empty DsTipoRegistro is sent as "",
                    ' whereas _incluir and _alterar store it as NULL.
                    If .DsTipoRegistro IsNot Nothing Then
                        Cmd.Parameters("@Ds_TipoRegistro").Value = .DsTipoRegistro
                    Else
                        Cmd.Parameters("@Ds_TipoRegistro").Value = Convert.DBNull
                    End If

                    If .DtMovimento <> Nothing Then
                        Cmd.Parameters("@Dt_Movimento").Value = .DtMovimento
                    Else
                        Cmd.Parameters("@Dt_Movimento").Value = Convert.DBNull
                    End If

                    If .NoImpressora <> Nothing Then
                        Cmd.Parameters("@No_Impressora").Value = .NoImpressora
                    Else
                        Cmd.Parameters("@No_Impressora").Value = Convert.DBNull
                    End If

                End With
                Try
                    .ExecuteNonQuery()
                Catch ex As SQLClient.SqlException
                    Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
                Catch ex As Exception
                    Throw ex
                Finally
                End Try
            End With
        End With

    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum statement with no parameters; the rows it touches depend
    ''' entirely on the SQL text.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IECFRegistro60AnaliticoDAL._atualizarCheckSumDeTabelaPAF
        With BDados
            Dim Cmd As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)
            With Cmd
                Try
                    .ExecuteNonQuery()
                Catch ex As SQLClient.SqlException
                    Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
                Catch ex As Exception
                    Throw ex
                Finally
                End Try
            End With
        End With

    End Sub

    ''' <summary>
    ''' Returns True only when the scalar of the validation query equals 0, and False for any other
    ''' value.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IECFRegistro60AnaliticoDAL._validarCheckSumDeTabelaPAF

        Dim SQLSelect As String = ECFRegistro60AnaliticoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        Dim Cmd As New SQLClient.SqlCommand(SQLSelect, BDados.Conexao)

        Dim retorno As Boolean = False
        Try

            ' ExecuteScalar returns Object, so this comparison with 0 is late-bound; for example,
            ' a scalar of 0 gives True and a scalar of 2 leaves retorno False.
            If Cmd.ExecuteScalar = 0 Then
                retorno = True
            End If

            Return retorno
        Catch ex As SQLClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Validates one record's checksum by its four key fields, using the same rule as the table
    ''' check: a scalar of 0 means valid.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ECFRegistro60AnaliticoBO As ECFRegistro60AnaliticoBO) As Boolean Implements IECFRegistro60AnaliticoDAL._validarCheckSumDeRegistroPAF

        Dim SQLSelect As String = ECFRegistro60AnaliticoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim Cmd As New SQLClient.SqlCommand(SQLSelect, BDados.Conexao)
        ' These names carry underscores, such as @Cd_PessoaUsuaria, matching the write commands
        ' rather than the @CdPessoaUsuaria filters used by the read methods; the SQL text must use
        ' the same spelling.
        Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Cmd.Parameters.Add("@Ds_TipoRegistro", SqlDbType.VarChar, 4, "Ds_TipoRegistro")
        Cmd.Parameters.Add("@Dt_Movimento", SqlDbType.DateTime, 10, "Dt_Movimento")
        Cmd.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
        ' Starts as False, the default Boolean, and becomes True only when the scalar equals 0.
        Dim retorno As Boolean
        With ECFRegistro60AnaliticoBO

            If .CdPessoaUsuaria <> Nothing Then
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            ' As in _atualizarCheckSumDeRegistroPAF, only Nothing becomes NULL, so validation sees
            ' "" exactly as the checksum update stored it.
            If .DsTipoRegistro IsNot Nothing Then
                Cmd.Parameters("@Ds_TipoRegistro").Value = .DsTipoRegistro
            Else
                Cmd.Parameters("@Ds_TipoRegistro").Value = Convert.DBNull
            End If

            If .DtMovimento <> Nothing Then
                Cmd.Parameters("@Dt_Movimento").Value = .DtMovimento
            Else
                Cmd.Parameters("@Dt_Movimento").Value = Convert.DBNull
            End If

            If .NoImpressora <> Nothing Then
                Cmd.Parameters("@No_Impressora").Value = .NoImpressora
            Else
                Cmd.Parameters("@No_Impressora").Value = Convert.DBNull
            End If

        End With

        Try

            If Cmd.ExecuteScalar = 0 Then
                retorno = True
            End If

            Return retorno

        Catch ex As SQLClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Builds the insert command with typed, sized parameters; the fourth argument only names a
    ''' source column for data-adapter use, so the callers here set each Value themselves.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sqlCmdInsert As String = ECFRegistro60AnaliticoDALSQL._consultarSQLInsert()

        Dim cmd As New SQLClient.SqlCommand(sqlCmdInsert, conexao)

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Ds_TipoRegistro", SqlDbType.VarChar, 4, "Ds_TipoRegistro")
        cmd.Parameters.Add("@Ds_Transferiu", SqlDbType.VarChar, 1, "Ds_Transferiu")
        cmd.Parameters.Add("@Dt_Movimento", SqlDbType.DateTime, 10, "Dt_Movimento")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
        cmd.Parameters.Add("@Vl_Cancelamentos", SqlDbType.Decimal, 15, "Vl_Cancelamentos")
        cmd.Parameters.Add("@Vl_Descontos", SqlDbType.Decimal, 15, "Vl_Descontos")
        cmd.Parameters.Add("@Vl_PorAliquota", SqlDbType.Decimal, 15, "Vl_PorAliquota")

        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same parameter list as _consultarComandoIncluir so that _alterar can reuse the
    ''' insert mapping unchanged.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sqlCmdUpdate As String = ECFRegistro60AnaliticoDALSQL._consultarSQLUpdate()

        Dim cmd As New SQLClient.SqlCommand(sqlCmdUpdate, conexao)

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Ds_TipoRegistro", SqlDbType.VarChar, 4, "Ds_TipoRegistro")
        cmd.Parameters.Add("@Ds_Transferiu", SqlDbType.VarChar, 1, "Ds_Transferiu")
        cmd.Parameters.Add("@Dt_Movimento", SqlDbType.DateTime, 10, "Dt_Movimento")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
        cmd.Parameters.Add("@Vl_Cancelamentos", SqlDbType.Decimal, 15, "Vl_Cancelamentos")
        cmd.Parameters.Add("@Vl_Descontos", SqlDbType.Decimal, 15, "Vl_Descontos")
        cmd.Parameters.Add("@Vl_PorAliquota", SqlDbType.Decimal, 15, "Vl_PorAliquota")

        Return cmd
    End Function

    ''' <summary>
    ''' Declares only the four key parameters; the key arguments are accepted but play no part in
    ''' building the command.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef DsTipoRegistro As String, ByRef DtMovimento As DateTime, ByRef NoImpressora As Byte) As DbCommand
        Dim sqlCmdDelete As String = ECFRegistro60AnaliticoDALSQL._consultarSQLDelete()

        Dim cmd As New SQLClient.SqlCommand(sqlCmdDelete, conexao)

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Ds_TipoRegistro", SqlDbType.VarChar, 4, "Ds_TipoRegistro")
        cmd.Parameters.Add("@Dt_Movimento", SqlDbType.DateTime, 10, "Dt_Movimento")
        cmd.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")


        Return cmd
    End Function

    ''' <summary>
    ''' Declares the four key parameters for the per-record checksum statement;
    ''' _atualizarCheckSumDeRegistroPAF fills them in.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sqlCmdSelectUpdateCheckSumDeRegistro As String = ECFRegistro60AnaliticoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim cmd As New SQLClient.SqlCommand(sqlCmdSelectUpdateCheckSumDeRegistro, conexao)

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Ds_TipoRegistro", SqlDbType.VarChar, 4, "Ds_TipoRegistro")
        cmd.Parameters.Add("@Dt_Movimento", SqlDbType.DateTime, 10, "Dt_Movimento")
        cmd.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")

        Return cmd
    End Function

    ''' <summary>
    ''' Returns a command without parameters, so the SQL from _selectUpDateCheckSumDeTabelaPAFSQL
    ''' must not reference any.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sqlCmdSelectUpdateCheckSumDeTabela As String = ECFRegistro60AnaliticoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Dim cmd As New SQLClient.SqlCommand(sqlCmdSelectUpdateCheckSumDeTabela, conexao)

        Return cmd
    End Function

#End Region

End Class
