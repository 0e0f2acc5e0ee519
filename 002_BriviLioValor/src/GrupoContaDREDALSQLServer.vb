' Implements the grupo-conta DRE data access contract against SQL Server. Each method builds a
' SqlCommand on the connection held by BancoDeDados, binds values as parameters, runs it, and
' returns a reader, a scalar result or nothing. The SQL text always comes from
' GrupoContaDREDALSQL, while the private command-builder helpers at the end pre-declare the
' parameters that the insert, update, delete and checksum commands fill in. A key value of zero
' means absent: filters leave it out, and the insert, update and record-checksum commands send
' DBNull in its place. A SqlException is rethrown as ExecuteSqlException, with a message that
' ParaString.MergeSqlEParametro builds from the command and the error, and the original exception
' kept as the inner exception.
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.Common
Imports System.Data.SqlClient
Public Class GrupoContaDREDALSqlServer
    Implements IGrupoContaDREDAL

    ''' <summary>
    ''' Runs the filtered listing query and returns the reader still open on BDados.Conexao, so
    ''' closing it is left to the caller. The same three values go to _consultarSQLSelect, so each
    ''' parameter below is added under a condition that must stay in step with the placeholders that
    ''' text contains.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdGrupoContaDRE As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NmGrupoContaDRE As String = "") As DbDataReader Implements IGrupoContaDREDAL._consultar
        Dim rst As DbDataReader

        Dim SQL As String = GrupoContaDREDALSQL._consultarSQLSelect(CdGrupoContaDRE, CdPessoaUsuaria, NmGrupoContaDRE)

        Dim cmd As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        ' A zero code means no filter. For example, CdGrupoContaDRE = 5 with CdPessoaUsuaria = 0
        ' and an empty name binds only @CdGrupoContaDRE.
        If CdGrupoContaDRE <> 0 Then
            With cmd
                .Parameters.Add("@CdGrupoContaDRE", SqlDbType.Int)
                .Parameters("@CdGrupoContaDRE").Value = CdGrupoContaDRE
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' Trim only decides whether the filter applies, so a name made of spaces counts as no
        ' filter. A non-blank name is bound exactly as given, with any surrounding spaces kept.
        If NmGrupoContaDRE.Trim <> "" Then
            With cmd
                .Parameters.Add("@NmGrupoContaDRE", SqlDbType.VarChar)
                .Parameters("@NmGrupoContaDRE").Value = NmGrupoContaDRE
            End With
        End If

        Try
            rst = cmd.ExecuteReader
        Catch Excpt As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, Excpt), Excpt)
        Catch Excpt As Exception
            Throw Excpt
        End Try

        Return rst
    End Function

    ''' <summary>
    ''' Follows the same pattern as _consultar but is keyed by the two codes only. A zero in either
    ''' code leaves that parameter unbound, and the open reader is again handed to the caller.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdGrupoContaDRE As Integer, ByRef CdPessoaUsuaria As Integer) As DbDataReader Implements IGrupoContaDREDAL._obter
        Dim rst As DbDataReader

        Dim SQL As String = GrupoContaDREDALSQL._obterSQLSelect(CdGrupoContaDRE, CdPessoaUsuaria)

        Dim cmd As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        If CdGrupoContaDRE <> 0 Then
            With cmd
                .Parameters.Add("@CdGrupoContaDRE", SqlDbType.Int)
                .Parameters("@CdGrupoContaDRE").Value = CdGrupoContaDRE
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            rst = cmd.ExecuteReader
        Catch Excpt As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, Excpt), Excpt)
        Catch Excpt As Exception
            Throw Excpt
        End Try

        Return rst
    End Function

    ''' <summary>
    ''' Inserts one row from the business object. The command comes from _consultarComandoIncluir
    ''' with all four parameters already declared, so only their values are set here, looked up by
    ''' the same underscore names.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef GrupoContaDREBO As GrupoContaDREBO) Implements IGrupoContaDREDAL._incluir

        Dim cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With GrupoContaDREBO

            ' A zero code is sent as DBNull, not as 0.
            If (.CdGrupoContaDRE) <> 0 Then
                cmd.Parameters("@Cd_GrupoContaDRE").Value = (.CdGrupoContaDRE)
            Else
                cmd.Parameters("@Cd_GrupoContaDRE").Value = Convert.DBNull
            End If

            If (.CdPessoaUsuaria) <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = (.CdPessoaUsuaria)
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            ' IsDBNull is true only for a DBNull value, so DBNull passes through as DBNull and any
            ' other IcSincronizado value goes to the Bit parameter unchanged.
            If IsDBNull(.IcSincronizado) = False Then
                cmd.Parameters("@Ic_Sincronizado").Value = (.IcSincronizado)
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            ' Only Nothing becomes DBNull, and an empty string is sent as an empty string. The
            ' VarChar parameter was declared with size 100, so a longer name is cut to its first
            ' 100 characters when sent.
            If Not ((.NmGrupoContaDRE) Is Nothing) Then
                cmd.Parameters("@Nm_GrupoContaDRE").Value = (.NmGrupoContaDRE)
            Else
                cmd.Parameters("@Nm_GrupoContaDRE").Value = Convert.DBNull
            End If

        End With

        Try
            cmd.ExecuteNonQuery()
        Catch Excpt As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, Excpt), Excpt)
        Catch Excpt As Exception
            Throw Excpt
        End Try
    End Sub

    ''' <summary>
    ''' Update counterpart of _incluir, with the same value mapping. Which row changes is decided by
    ''' the update SQL text, which receives both codes among its four parameters.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef GrupoContaDREBO As GrupoContaDREBO) Implements IGrupoContaDREDAL._alterar

        Dim cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With GrupoContaDREBO

            If (.CdGrupoContaDRE) <> 0 Then
                cmd.Parameters("@Cd_GrupoContaDRE").Value = (.CdGrupoContaDRE)
            Else
                cmd.Parameters("@Cd_GrupoContaDRE").Value = Convert.DBNull
            End If

            If (.CdPessoaUsuaria) <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = (.CdPessoaUsuaria)
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If IsDBNull(.IcSincronizado) = False Then
                cmd.Parameters("@Ic_Sincronizado").Value = (.IcSincronizado)
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If Not ((.NmGrupoContaDRE) Is Nothing) Then
                cmd.Parameters("@Nm_GrupoContaDRE").Value = (.NmGrupoContaDRE)
            Else
                cmd.Parameters("@Nm_GrupoContaDRE").Value = Convert.DBNull
            End If

        End With

        Try
            cmd.ExecuteNonQuery()
        Catch Excpt As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, Excpt), Excpt)
        Catch Excpt As Exception
            Throw Excpt
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the two codes. Unlike insert and update, the values are bound as given, so a zero
    ''' code is sent as 0 rather than DBNull.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdGrupoContaDRE As Integer, ByRef CdPessoaUsuaria As Integer) Implements IGrupoContaDREDAL._excluir

        Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdGrupoContaDRE, CdPessoaUsuaria)
        cmd.Parameters("@Cd_GrupoContaDRE").Value = CdGrupoContaDRE
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            cmd.ExecuteNonQuery()
        Catch Excpt As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, Excpt), Excpt)
        Catch Excpt As Exception
            Throw Excpt
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the existence query yields a non-empty first value for the given codes. As
    ''' in the other query methods, a zero code leaves its parameter unbound.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdGrupoContaDRE As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IGrupoContaDREDAL._existe
        Dim Resultado As String
        Dim SQL As String = GrupoContaDREDALSQL._existeSQLSelect(CdGrupoContaDRE, CdPessoaUsuaria)
        Dim cmd As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        If CdGrupoContaDRE <> 0 Then
            With cmd
                .Parameters.Add("@CdGrupoContaDRE", SqlDbType.Int)
                .Parameters("@CdGrupoContaDRE").Value = CdGrupoContaDRE
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            ' The scalar is converted to String. When no row comes back, ExecuteScalar returns
            ' Nothing, and VB string comparison treats Nothing as equal to String.Empty, so the
            ' method returns False. Any non-empty value, such as "1", yields True.
            Resultado = cmd.ExecuteScalar
            If Resultado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch Excpt As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, Excpt), Excpt)
        Catch Excpt As Exception
            Throw Excpt
        End Try
    End Function

    ''' <summary>
    ''' Returns the first column of the first row of the identifier query, converted implicitly to
    ''' Integer by the Return. No parameters are bound, and an empty result converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IGrupoContaDREDAL._consultarIdentificador

        Dim SQL As String = GrupoContaDREDALSQL._consultarSQLSelectIdentificador
        Dim cmd As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        Try
            Return cmd.ExecuteScalar
        Catch Excpt As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, Excpt), Excpt)
        Catch Excpt As Exception
            Throw Excpt
        End Try

    End Function

    ''' <summary>
    ''' Reads the stored checksum number for one record. A DBNull result gives 0 through the
    ''' explicit branch, and an empty result also ends as 0, because Nothing converts to 0 when
    ''' assigned to an Integer.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdGrupoContaDRE As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IGrupoContaDREDAL._obterNoCheckSum
        Dim NoCheckSum As Integer

        Dim SQL As String = GrupoContaDREDALSQL._obterNoCheckSumSQLSelect(CdGrupoContaDRE, CdPessoaUsuaria)

        Dim cmd As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        If CdGrupoContaDRE <> 0 Then
            With cmd
                .Parameters.Add("@CdGrupoContaDRE", SqlDbType.Int)
                .Parameters("@CdGrupoContaDRE").Value = CdGrupoContaDRE
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' ExecuteScalar runs here once for the DBNull test and again in the Else branch to
            ' read the value, so a non-null result executes the query twice per call.
            If IsDBNull(cmd.ExecuteScalar) Then
                NoCheckSum = 0
            Else
                NoCheckSum = cmd.ExecuteScalar
            End If
        Catch Excpt As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, Excpt), Excpt)
        Catch Excpt As Exception
            Throw Excpt
        End Try

        Return NoCheckSum
    End Function

    ''' <summary>
    ''' Runs the record-checksum update command for the object's two codes, sending DBNull for a
    ''' zero code in the same way as _incluir.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef GrupoContaDREBO As GrupoContaDREBO) Implements IGrupoContaDREDAL._atualizarCheckSumDeRegistroPAF

        Dim cmd As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With GrupoContaDREBO
            If (.CdGrupoContaDRE) <> 0 Then
                cmd.Parameters("@Cd_GrupoContaDRE").Value = (.CdGrupoContaDRE)
            Else
                cmd.Parameters("@Cd_GrupoContaDRE").Value = Convert.DBNull
            End If
            If (.CdPessoaUsuaria) <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = (.CdPessoaUsuaria)
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch Excpt As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, Excpt), Excpt)
        Catch Excpt As Exception
            Throw Excpt
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-level checksum update command, which takes no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IGrupoContaDREDAL._atualizarCheckSumDeTabelaPAF

        Dim cmd As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch Excpt As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, Excpt), Excpt)
        Catch Excpt As Exception
            Throw Excpt
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when the validation query's scalar equals 0. When it is any other value,
    ''' the method ends without a Return and gives the False assigned just below.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IGrupoContaDREDAL._validarCheckSumDeTabelaPAF

        Dim SQL As String = GrupoContaDREDALSQL._selectValidarCheckSumDeTabelaPAFSQL

        Dim cmd As SqlCommand = New SqlCommand(SQL, BDados.Conexao)
        _validarCheckSumDeTabelaPAF = False

        Try
            ' Late-bound comparison of the Object scalar with 0: a result of 0 returns True, while
            ' a result of 3 skips the Return and yields False.
            If cmd.ExecuteScalar = 0 Then
                Return True
            End If
        Catch Excpt As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, Excpt), Excpt)
        Catch Excpt As Exception
            Throw Excpt
        End Try
    End Function
    ''' <summary>
    ''' Record-level version of the table check. Parameters are added only for non-zero codes
    ''' instead of being sent as DBNull, and a scalar other than 0 ends the function without a
    ''' Return, so it yields the Boolean default False.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef GrupoContaDREBO As GrupoContaDREBO) As Boolean Implements IGrupoContaDREDAL._validarCheckSumDeRegistroPAF

        Dim SQL As String = GrupoContaDREDALSQL._selectValidarCheckSumDeRegistroPAFSQL

        Dim cmd As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        With GrupoContaDREBO
            If (.CdGrupoContaDRE) <> 0 Then
                cmd.Parameters.Add("@Cd_GrupoContaDRE", SqlDbType.Int).Value = (.CdGrupoContaDRE)
            End If
            If (.CdPessoaUsuaria) <> 0 Then
                cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int).Value = (.CdPessoaUsuaria)
            End If
        End With

        Try
            If cmd.ExecuteScalar = 0 Then
                Return True
            End If
        Catch Excpt As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, Excpt), Excpt)
        Catch Excpt As Exception
            Throw Excpt
        End Try
    End Function
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim SQL As String = GrupoContaDREDALSQL._consultarSQLInsert()
        Dim cmd As SqlCommand = New SqlCommand(SQL, conexao)

        ' Each Add takes a name, a type, a size and a source column. SqlClient ignores the size
        ' for fixed-length types such as Int and Bit, and the source column matters only for
        ' DataAdapter mapping.
        cmd.Parameters.Add("@Cd_GrupoContaDRE", SqlDbType.Int, 10, "Cd_GrupoContaDRE")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Nm_GrupoContaDRE", SqlDbType.VarChar, 100, "Nm_GrupoContaDRE")

        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same four parameters as the insert builder, paired with _consultarSQLUpdate, so
    ''' _alterar can fill them with the same mapping.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim SQL As String = GrupoContaDREDALSQL._consultarSQLUpdate()
        Dim cmd As SqlCommand = New SqlCommand(SQL, conexao)

        cmd.Parameters.Add("@Cd_GrupoContaDRE", SqlDbType.Int, 10, "Cd_GrupoContaDRE")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Nm_GrupoContaDRE", SqlDbType.VarChar, 100, "Nm_GrupoContaDRE")

        Return cmd
    End Function

    ''' <summary>
    ''' Declares only the two key parameters, whose values _excluir assigns after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, _
                                              ByRef CdGrupoContaDRE As Integer, _
                                              ByRef CdPessoaUsuaria As Integer) As DbCommand

        Dim SQL As String = GrupoContaDREDALSQL._consultarSQLDelete()
        Dim cmd As SqlCommand = New SqlCommand(SQL, conexao)

        cmd.Parameters.Add("@Cd_GrupoContaDRE", SqlDbType.Int, 10, "Cd_GrupoContaDRE")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return cmd
    End Function

    ''' <summary>
    ''' Builds the per-record checksum update command, with the two key parameters that
    ''' _atualizarCheckSumDeRegistroPAF fills.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand

        Dim SQL As String = GrupoContaDREDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim cmd As SqlCommand = New SqlCommand(SQL, conexao)

        cmd.Parameters.Add("@Cd_GrupoContaDRE", SqlDbType.Int, 10, "Cd_GrupoContaDRE")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return cmd
    End Function

    ''' <summary>
    ''' The table-level checksum command needs no parameters, so it is returned straight from the
    ''' SQL text.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand

        Dim SQL As String = GrupoContaDREDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Return New SqlCommand(SQL, conexao)
    End Function

End Class
