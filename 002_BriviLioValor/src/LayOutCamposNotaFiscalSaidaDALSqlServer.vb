' SQL Server data access for layout field rows identified by the pair CdPessoaUsuaria / NmCampo,
' each carrying a synchronised flag, a character count and left and top distances in millimetres.
' The SQL text comes from LayOutCamposNotaFiscalSaidaDALSQL; this class only builds SqlCommand
' objects on the connection held by BancoDeDados, binds parameters and executes them. Reads add
' filter parameters only for supplied values, while writes use private factory methods that
' declare the full parameter set before values are assigned. A second group updates and validates
' per-row and per-table checksums. Every SqlException is rethrown as ExecuteSqlException carrying
' the command text merged with its parameters; connections are neither opened nor closed here.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador
Imports BriviLio.Valor.Controlador.Exception


Public Class LayOutCamposNotaFiscalSaidaDALSqlServer
    Implements ILayOutCamposNotaFiscalSaidaDAL

#Region "CRUD"
    Private Overloads Function _consultar(ByRef BDados As BancoDeDados, _
                            Optional ByVal CdPessoaUsuaria As Integer = 0, _
                            Optional ByVal NmCampo As String = "") As Common.DbDataReader Implements ILayOutCamposNotaFiscalSaidaDAL._consultar

        Dim sql As String
        sql = LayOutCamposNotaFiscalSaidaDALSQL._consultarSQLSelect(CdPessoaUsuaria, NmCampo)

        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' NmCampo must not be Nothing, since Trim is called on it; a whitespace-only name counts
        ' as absent, while a non-blank one is bound untrimmed.
        If NmCampo.Trim <> "" Then
            With cmd
                ' No size is given, so SqlClient infers the VarChar length from the value
                ' assigned.
                .Parameters.Add("@NmCampo", SqlDbType.VarChar)
                .Parameters("@NmCampo").Value = NmCampo
            End With
        End If

        Try
            Dim rs As SqlDataReader
            rs = cmd.ExecuteReader()
            Return rs
        Catch ex As SqlException
            ' The original SqlException is kept as the inner exception, and the message adds the
            ' command text and parameter values, which makes the failing statement visible to the
            ' caller.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Works like _consultar, with the same rule that a zero code or blank name binds no parameter,
    ''' but both key values are required arguments and the SQL comes from _obterSQLSelect. The
    ''' returned reader must be closed by the caller.
    ''' </summary>
    Private Overloads Function _obter(ByRef BDados As BancoDeDados, _
                             ByRef CdPessoaUsuaria As Integer, _
                             ByRef NmCampo As String) As Common.DbDataReader Implements ILayOutCamposNotaFiscalSaidaDAL._obter

        Dim sql As String
        sql = LayOutCamposNotaFiscalSaidaDALSQL._obterSQLSelect(CdPessoaUsuaria, NmCampo)

        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NmCampo.Trim <> "" Then
            With cmd
                .Parameters.Add("@NmCampo", SqlDbType.VarChar)
                .Parameters("@NmCampo").Value = NmCampo
            End With
        End If

        Try
            Dim rs As SqlDataReader
            rs = cmd.ExecuteReader()
            Return rs
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Fills the six parameters pre-declared by _consultarComandoIncluir from the business object
    ''' and runs the insert. A zero code or an empty name is stored as NULL.
    ''' </summary>
    Private Overloads Sub _incluir(ByRef BDados As BancoDeDados, _
                         ByRef LayOutCamposNotaFiscalSaidaBO As LayOutCamposNotaFiscalSaidaBO) Implements ILayOutCamposNotaFiscalSaidaDAL._incluir

            Dim cmd As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
            With LayOutCamposNotaFiscalSaidaBO
                If .CdPessoaUsuaria <> 0 Then
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
                ' IsDBNull is True only when the property holds DBNull.Value; any other value,
                ' including 0 or False, is bound as it is.
                If Not IsDBNull(.IcSincronizado) Then
                    cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If
                ' In Visual Basic, a Nothing string compares equal to String.Empty, so both
                ' Nothing and "" become NULL here.
                If .NmCampo <> String.Empty Then
                    cmd.Parameters("@Nm_Campo").Value = .NmCampo
                Else
                    cmd.Parameters("@Nm_Campo").Value = Convert.DBNull
                End If
                If Not IsDBNull(.QtCaracter) Then
                    cmd.Parameters("@Qt_Caracter").Value = .QtCaracter
                Else
                    cmd.Parameters("@Qt_Caracter").Value = Convert.DBNull
                End If
                If Not IsDBNull(.QtDistanciaEsquerdaEmMilimetro) Then
                    cmd.Parameters("@Qt_DistanciaEsquerdaEmMilimetro").Value = .QtDistanciaEsquerdaEmMilimetro
                Else
                    cmd.Parameters("@Qt_DistanciaEsquerdaEmMilimetro").Value = Convert.DBNull
                End If
                If Not IsDBNull(.QtDistanciaTopoEmMilimetro) Then
                    cmd.Parameters("@Qt_DistanciaTopoEmMilimetro").Value = .QtDistanciaTopoEmMilimetro
                Else
                    cmd.Parameters("@Qt_DistanciaTopoEmMilimetro").Value = Convert.DBNull
                End If
            End With
            Try
                ' The affected-row count is discarded; only a SqlException signals failure.
                cmd.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try

    End Sub

    ''' <summary>
    ''' Same value binding as _incluir, but on the update command. Key and data values share one
    ''' parameter set, and an update that matches no row raises nothing because the row count is
    ''' ignored.
    ''' </summary>
    Private Overloads Sub _alterar(ByRef BDados As BancoDeDados, _
                         ByRef LayOutCamposNotaFiscalSaidaBO As LayOutCamposNotaFiscalSaidaBO) Implements ILayOutCamposNotaFiscalSaidaDAL._alterar


        Dim cmd As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With LayOutCamposNotaFiscalSaidaBO
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NmCampo <> String.Empty Then
                cmd.Parameters("@Nm_Campo").Value = .NmCampo
            Else
                cmd.Parameters("@Nm_Campo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtCaracter) Then
                cmd.Parameters("@Qt_Caracter").Value = .QtCaracter
            Else
                cmd.Parameters("@Qt_Caracter").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtDistanciaEsquerdaEmMilimetro) Then
                cmd.Parameters("@Qt_DistanciaEsquerdaEmMilimetro").Value = .QtDistanciaEsquerdaEmMilimetro
            Else
                cmd.Parameters("@Qt_DistanciaEsquerdaEmMilimetro").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtDistanciaTopoEmMilimetro) Then
                cmd.Parameters("@Qt_DistanciaTopoEmMilimetro").Value = .QtDistanciaTopoEmMilimetro
            Else
                cmd.Parameters("@Qt_DistanciaTopoEmMilimetro").Value = Convert.DBNull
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

    ''' <summary>
    ''' Deletes by key. Unlike the insert and update paths, a zero code or an empty name is bound as
    ''' is and not replaced with NULL.
    ''' </summary>
    Private Overloads Sub _excluir(ByRef BDados As BancoDeDados, _
                                   ByRef CdPessoaUsuaria As Integer, _
                                   ByRef NmCampo As String) Implements ILayOutCamposNotaFiscalSaidaDAL._excluir

        ' The factory only declares the two key parameters; their values are assigned in the block
        ' below.
        Dim cmd As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NmCampo)

        With cmd
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@Nm_Campo").Value = NmCampo
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
        
    End Sub

    ''' <summary>
    ''' Reports whether the existence query produced a non-empty scalar. Parameters follow the same
    ''' zero-or-blank omission rule as _consultar.
    ''' </summary>
    Private Overloads Function _existe(ByRef BDados As BancoDeDados, _
                             ByRef CdPessoaUsuaria As Integer, _
                             ByRef NmCampo As String) As Boolean Implements ILayOutCamposNotaFiscalSaidaDAL._existe

        Dim sql As String
        Dim existe As String
        sql = LayOutCamposNotaFiscalSaidaDALSQL._existeSQLSelect(CdPessoaUsuaria, NmCampo)

        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NmCampo.Trim <> "" Then
            With cmd
                .Parameters.Add("@NmCampo", SqlDbType.VarChar)
                .Parameters("@NmCampo").Value = NmCampo
            End With
        End If

        Try
            ' With no rows, ExecuteScalar returns Nothing and CStr gives "", which yields False. A
            ' result of 5 becomes "5" and yields True.
            existe = CStr(cmd.ExecuteScalar)
            If (existe <> String.Empty) Then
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
    ''' Runs the parameterless identifier query and converts its scalar with CInt. If there are no
    ''' rows, the Nothing result converts to 0.
    ''' </summary>
    Private Overloads Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ILayOutCamposNotaFiscalSaidaDAL._consultarIdentificador

        Dim vCdPessoaUsuaria As Integer
        Dim sql As String
        sql = LayOutCamposNotaFiscalSaidaDALSQL._consultarSQLSelectIdentificador()

        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        Try
            vCdPessoaUsuaria = CInt(cmd.ExecuteScalar)
            Return vCdPessoaUsuaria
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "CHECKSUM"

    ''' <summary>
    ''' Reads the stored checksum for one key, with the same optional-parameter rule as the other
    ''' reads. A NULL checksum is returned as 0.
    ''' </summary>
    Private Overloads Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                             ByRef CdPessoaUsuaria As Integer, _
                             ByRef NmCampo As String) As Integer Implements ILayOutCamposNotaFiscalSaidaDAL._obterNoCheckSum

        Dim sql As String

        sql = LayOutCamposNotaFiscalSaidaDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NmCampo)

        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NmCampo.Trim <> "" Then
            With cmd
                .Parameters.Add("@NmCampo", SqlDbType.VarChar)
                .Parameters("@NmCampo").Value = NmCampo
            End With
        End If

        Try
            ' The query is executed twice, once for the NULL test and again for the value. If
            ' there are no rows, the result is Nothing, which is not DBNull, so CInt(Nothing)
            ' still returns 0.
            If (IsDBNull(cmd.ExecuteScalar)) Then
                Return 0
            Else
                Return CInt(cmd.ExecuteScalar())
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Recomputes the checksum of one row identified by the business object's key. Only the two key
    ''' parameters are used.
    ''' </summary>
    Private Overloads Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                         ByRef LayOutCamposNotaFiscalSaidaBO As LayOutCamposNotaFiscalSaidaBO) Implements ILayOutCamposNotaFiscalSaidaDAL._atualizarCheckSumDeRegistroPAF

        Dim cmd As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With LayOutCamposNotaFiscalSaidaBO
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' This test checks for Nothing only, so an empty name is sent as "" rather than NULL,
            ' unlike in _incluir and _alterar.
            If .NmCampo IsNot Nothing Then
                cmd.Parameters("@Nm_Campo").Value = .NmCampo
            Else
                cmd.Parameters("@Nm_Campo").Value = Convert.DBNull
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

    ''' <summary>
    ''' Runs the table-wide checksum update with no parameters. It affects whatever rows the SQL
    ''' text covers.
    ''' </summary>
    Private Overloads Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ILayOutCamposNotaFiscalSaidaDAL._atualizarCheckSumDeTabelaPAF

        Dim cmd As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the validation scalar equals 0; for example, 0 gives True and 3 gives
    ''' False. The comparison is late-bound on an Object.
    ''' </summary>
    Private Overloads Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ILayOutCamposNotaFiscalSaidaDAL._validarCheckSumDeTabelaPAF
        Dim sql As String
        Dim vValidarCheckSumDeTabelaPAF As Object
        Dim vRetorno As Boolean = False
        sql = LayOutCamposNotaFiscalSaidaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        Try
            vValidarCheckSumDeTabelaPAF = cmd.ExecuteScalar()
            ' vRetorno starts as False, so any non-zero result leaves it unchanged.
            If (vValidarCheckSumDeTabelaPAF = 0) Then
                vRetorno = True
            End If
            Return vRetorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Validates one row's checksum. The parameters are declared inline instead of through a
    ''' factory, and the value rules match _atualizarCheckSumDeRegistroPAF: a zero code becomes NULL
    ''' and an empty name stays "".
    ''' </summary>
    Private Overloads Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                                             ByRef LayOutCamposNotaFiscalSaidaBO As LayOutCamposNotaFiscalSaidaBO) As Boolean Implements ILayOutCamposNotaFiscalSaidaDAL._validarCheckSumDeRegistroPAF

        Dim sql As String
        Dim vValidarCheckSumDeRegistroPAF As Object
        Dim vRetorno As Boolean
        sql = LayOutCamposNotaFiscalSaidaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim cmd As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))
        ' For a fixed-size type such as Int, the size argument has no effect. The source column
        ' name is used only when the command runs through a data adapter.
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Nm_Campo", SqlDbType.VarChar, 30, "Nm_Campo")
        With LayOutCamposNotaFiscalSaidaBO
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .NmCampo IsNot Nothing Then
                cmd.Parameters("@Nm_Campo").Value = .NmCampo
            Else
                cmd.Parameters("@Nm_Campo").Value = Convert.DBNull
            End If
        End With
        Try
            vValidarCheckSumDeRegistroPAF = cmd.ExecuteScalar()
            ' vRetorno is uninitialised, so it defaults to False and becomes True only when the
            ' scalar equals 0.
            If (vValidarCheckSumDeRegistroPAF = 0) Then
                vRetorno = True
            End If
            Return vRetorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Metodos Privados"

    ''' <summary>
    ''' Builds the insert command with all six parameters declared and no values. Each one must
    ''' receive a value before execution, which _incluir does for every parameter, NULL included.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim sql As String
        sql = LayOutCamposNotaFiscalSaidaDALSQL._consultarSQLInsert()

        Dim cmd As New SqlCommand(sql, CType(conexao, SqlConnection))

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        ' With an explicit size of 30, SqlClient truncates a longer name to its first 30
        ' characters instead of raising an error.
        cmd.Parameters.Add("@Nm_Campo", SqlDbType.VarChar, 30, "Nm_Campo")
        cmd.Parameters.Add("@Qt_Caracter", SqlDbType.Int, 10, "Qt_Caracter")
        cmd.Parameters.Add("@Qt_DistanciaEsquerdaEmMilimetro", SqlDbType.Int, 10, "Qt_DistanciaEsquerdaEmMilimetro")
        cmd.Parameters.Add("@Qt_DistanciaTopoEmMilimetro", SqlDbType.Int, 10, "Qt_DistanciaTopoEmMilimetro")

        Return cmd

    End Function

    ''' <summary>
    ''' Declares the same six parameters as the insert factory, so _alterar can fill them with
    ''' identical code.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim sql As String
        sql = LayOutCamposNotaFiscalSaidaDALSQL._consultarSQLUpdate()

        Dim cmd As New SqlCommand(sql, CType(conexao, SqlConnection))

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Nm_Campo", SqlDbType.VarChar, 30, "Nm_Campo")
        cmd.Parameters.Add("@Qt_Caracter", SqlDbType.Int, 10, "Qt_Caracter")
        cmd.Parameters.Add("@Qt_DistanciaEsquerdaEmMilimetro", SqlDbType.Int, 10, "Qt_DistanciaEsquerdaEmMilimetro")
        cmd.Parameters.Add("@Qt_DistanciaTopoEmMilimetro", SqlDbType.Int, 10, "Qt_DistanciaTopoEmMilimetro")

        Return cmd

    End Function

    ''' <summary>
    ''' Returns the delete command with the two key parameters declared and no values assigned;
    ''' _excluir sets the values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, _
                                              ByRef CdPessoaUsuaria As Integer, _
                                              ByRef NmCampo As String) As Common.DbCommand

        Dim sql As String
        sql = LayOutCamposNotaFiscalSaidaDALSQL._consultarSQLDelete()

        Dim cmd As New SqlCommand(sql, CType(conexao, SqlConnection))

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Nm_Campo", SqlDbType.VarChar, 30, "Nm_Campo")

        Return cmd

    End Function

    ''' <summary>
    ''' Builds the per-row checksum update on the key parameters. Values are set by
    ''' _atualizarCheckSumDeRegistroPAF.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim sql As String
        sql = LayOutCamposNotaFiscalSaidaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL

        Dim cmd As New SqlCommand(sql, CType(conexao, SqlConnection))
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Nm_Campo", SqlDbType.VarChar, 30, "Nm_Campo")

        Return cmd

    End Function

    ''' <summary>
    ''' Builds the table-wide checksum update, which needs no parameters.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim sql As String
        sql = LayOutCamposNotaFiscalSaidaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Dim cmd As New SqlCommand(sql, CType(conexao, SqlConnection))

        Return cmd

    End Function

#End Region

End Class
