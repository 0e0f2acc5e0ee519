' Reads and writes SQL Server records identified by four integer codes: administradora EDI,
' bandeira, bandeira EDI and pessoa usuária. Each method gets its SQL text from
' BandeiraCartaoContratoEDIDALSQL and builds a SqlCommand on the connection held by BancoDeDados.
' It binds the codes as Int parameters and executes the command. Any SqlException is rethrown as
' ExecuteSqlException, with the SQL and parameter values merged into its message by
' ParaString.MergeSqlEParametro. Read methods bind only the codes the caller actually supplied.
' Write methods first get a command with all four @Cd_ parameters declared, then set their values.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor

Public Class BandeiraCartaoContratoEDIDALSqlServer
    Implements IBandeiraCartaoContratoEDIDAL
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdAdministradoraCartaoEDI As Integer = 0, Optional CdBandeiraCartao As Integer = 0, Optional CdBandeiraCartaoEDI As Integer = -1, Optional CdPessoaUsuaria As Integer = 0) As System.Data.Common.DbDataReader Implements IBandeiraCartaoContratoEDIDAL._consultar
        ' The SQL builder gets the same four values, and the parameters added below follow the
        ' same absence rules. The placeholders in its text and the parameters bound here must stay
        ' in step: a placeholder with no bound parameter makes the query fail.
        Dim SQL As String = BandeiraCartaoContratoEDIDALSQL._consultarSQLSelect(CdAdministradoraCartaoEDI, CdBandeiraCartao, CdBandeiraCartaoEDI, CdPessoaUsuaria)

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        If CdAdministradoraCartaoEDI <> 0 Then
            With cmd
                .Parameters.Add("@CdAdministradoraCartaoEDI", SqlDbType.Int)
                .Parameters("@CdAdministradoraCartaoEDI").Value = CdAdministradoraCartaoEDI
            End With
        End If

        If CdBandeiraCartao <> 0 Then
            With cmd
                .Parameters.Add("@CdBandeiraCartao", SqlDbType.Int)
                .Parameters("@CdBandeiraCartao").Value = CdBandeiraCartao
            End With
        End If

        ' Here -1 means "not given", unlike the 0 used for the other three codes.
        If CdBandeiraCartaoEDI <> -1 Then
            With cmd
                .Parameters.Add("@CdBandeiraCartaoEDI", SqlDbType.Int)
                .Parameters("@CdBandeiraCartaoEDI").Value = CdBandeiraCartaoEDI
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Return cmd.executeReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Takes its arguments ByRef but never assigns them, so the caller's variables are left
    ''' unchanged. Binding and the returned open reader work exactly as in _consultar. Only the SQL
    ''' text differs, coming from _obterSQLSelect.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartaoEDI As Integer, ByRef CdBandeiraCartao As Integer, ByRef CdBandeiraCartaoEDI As Integer, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader Implements IBandeiraCartaoContratoEDIDAL._obter
        Dim SQL As String = BandeiraCartaoContratoEDIDALSQL._obterSQLSelect(CdAdministradoraCartaoEDI, CdBandeiraCartao, CdBandeiraCartaoEDI, CdPessoaUsuaria)

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        If CdAdministradoraCartaoEDI <> 0 Then
            With cmd
                .Parameters.Add("@CdAdministradoraCartaoEDI", SqlDbType.Int)
                .Parameters("@CdAdministradoraCartaoEDI").Value = CdAdministradoraCartaoEDI
            End With
        End If

        If CdBandeiraCartao <> 0 Then
            With cmd
                .Parameters.Add("@CdBandeiraCartao", SqlDbType.Int)
                .Parameters("@CdBandeiraCartao").Value = CdBandeiraCartao
            End With
        End If

        If CdBandeiraCartaoEDI <> -1 Then
            With cmd
                .Parameters.Add("@CdBandeiraCartaoEDI", SqlDbType.Int)
                .Parameters("@CdBandeiraCartaoEDI").Value = CdBandeiraCartaoEDI
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Return cmd.executeReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function


    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef BandeiraCartaoContratoEDIBO As BandeiraCartaoContratoEDIBO) Implements IBandeiraCartaoContratoEDIDAL._incluir
        Dim cmd As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With BandeiraCartaoContratoEDIBO
            ' A code of 0 is written as database NULL, not as 0, for the administradora, bandeira
            ' and pessoa codes.
            If .CdAdministradoraCartaoEDI <> 0 Then
                cmd.Parameters("@Cd_AdministradoraCartaoEDI").Value = .CdAdministradoraCartaoEDI
            Else
                cmd.Parameters("@Cd_AdministradoraCartaoEDI").Value = System.Convert.DBNull
            End If
            If .CdBandeiraCartao <> 0 Then
                cmd.Parameters("@Cd_BandeiraCartao").Value = .CdBandeiraCartao
            Else
                cmd.Parameters("@Cd_BandeiraCartao").Value = System.Convert.DBNull
            End If
            ' Unlike the other three codes, this one becomes NULL only when the property itself
            ' holds DBNull, so a value of 0 is stored as 0.
            If Not IsDBNull(.CdBandeiraCartaoEDI) Then
                cmd.Parameters("@Cd_BandeiraCartaoEDI").Value = .CdBandeiraCartaoEDI
            Else
                cmd.Parameters("@Cd_BandeiraCartaoEDI").Value = System.Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
        End With

        ' The command's parameter values are included in the ExecuteSqlException message, which
        ' helps when an insert is rejected by a constraint.
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Same value mapping as _incluir, but run against the UPDATE text from _consultarSQLUpdate.
    ''' Which columns act as the row key depends on that SQL text.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef BandeiraCartaoContratoEDIBO As BandeiraCartaoContratoEDIBO) Implements IBandeiraCartaoContratoEDIDAL._alterar
        Dim cmd As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With BandeiraCartaoContratoEDIBO
            If .CdAdministradoraCartaoEDI <> 0 Then
                cmd.Parameters("@Cd_AdministradoraCartaoEDI").Value = .CdAdministradoraCartaoEDI
            Else
                cmd.Parameters("@Cd_AdministradoraCartaoEDI").Value = System.Convert.DBNull
            End If
            If .CdBandeiraCartao <> 0 Then
                cmd.Parameters("@Cd_BandeiraCartao").Value = .CdBandeiraCartao
            Else
                cmd.Parameters("@Cd_BandeiraCartao").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.CdBandeiraCartaoEDI) Then
                cmd.Parameters("@Cd_BandeiraCartaoEDI").Value = .CdBandeiraCartaoEDI
            Else
                cmd.Parameters("@Cd_BandeiraCartaoEDI").Value = System.Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Deletes using all four codes exactly as given. There is no 0-to-NULL or -1 mapping here, so
    ''' a 0 is sent as the value 0.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartaoEDI As Integer, ByRef CdBandeiraCartao As Integer, ByRef CdBandeiraCartaoEDI As Integer, ByRef CdPessoaUsuaria As Integer) Implements IBandeiraCartaoContratoEDIDAL._excluir
        ' The codes passed to the builder are not used to set values there; they are assigned to
        ' the declared parameters just below.
        Dim cmd As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdAdministradoraCartaoEDI, CdBandeiraCartao, CdBandeiraCartaoEDI, CdPessoaUsuaria)


        cmd.Parameters("@Cd_AdministradoraCartaoEDI").Value = CdAdministradoraCartaoEDI
        cmd.Parameters("@Cd_BandeiraCartao").Value = CdBandeiraCartao
        cmd.Parameters("@Cd_BandeiraCartaoEDI").Value = CdBandeiraCartaoEDI
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Builds and binds the command with the same optional-filter rules as _consultar, then reports
    ''' whether the scalar query found anything.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartaoEDI As Integer, ByRef CdBandeiraCartao As Integer, ByRef CdBandeiraCartaoEDI As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IBandeiraCartaoContratoEDIDAL._existe
        Dim SQL As String = BandeiraCartaoContratoEDIDALSQL._existeSQLSelect(CdAdministradoraCartaoEDI, CdBandeiraCartao, CdBandeiraCartaoEDI, CdPessoaUsuaria)

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        If CdAdministradoraCartaoEDI <> 0 Then
            With cmd
                .Parameters.Add("@CdAdministradoraCartaoEDI", SqlDbType.Int)
                .Parameters("@CdAdministradoraCartaoEDI").Value = CdAdministradoraCartaoEDI
            End With
        End If

        If CdBandeiraCartao <> 0 Then
            With cmd
                .Parameters.Add("@CdBandeiraCartao", SqlDbType.Int)
                .Parameters("@CdBandeiraCartao").Value = CdBandeiraCartao
            End With
        End If

        If CdBandeiraCartaoEDI <> -1 Then
            With cmd
                .Parameters.Add("@CdBandeiraCartaoEDI", SqlDbType.Int)
                .Parameters("@CdBandeiraCartaoEDI").Value = CdBandeiraCartaoEDI
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' ExecuteScalar returns Nothing when no row comes back. CStr turns that into Nothing,
        ' which VB's <> treats as equal to String.Empty. So no rows gives False, an empty-string
        ' first column gives False, and a value such as 7 (text "7") gives True.
        Dim retorno As String
        Try
            retorno = CStr(cmd.ExecuteScalar)
            If retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Runs a parameterless scalar query and converts its first column to Integer. A non-numeric
    ''' value makes CInt throw, and that error is rethrown through the general Exception branch.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IBandeiraCartaoContratoEDIDAL._consultarIdentificador
        Dim SQL As String = BandeiraCartaoContratoEDIDALSQL._consultarSQLSelectIdentificador()

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        Try
            Return CInt(cmd.ExecuteScalar)
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Uses the same filter binding as _consultar and returns the scalar result as an Integer.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartaoEDI As Integer, ByRef CdBandeiraCartao As Integer, ByRef CdBandeiraCartaoEDI As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IBandeiraCartaoContratoEDIDAL._obterNoCheckSum
        Dim SQL As String = BandeiraCartaoContratoEDIDALSQL._obterNoCheckSumSQLSelect(CdAdministradoraCartaoEDI, CdBandeiraCartao, CdBandeiraCartaoEDI, CdPessoaUsuaria)

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        If CdAdministradoraCartaoEDI <> 0 Then
            With cmd
                .Parameters.Add("@CdAdministradoraCartaoEDI", SqlDbType.Int)
                .Parameters("@CdAdministradoraCartaoEDI").Value = CdAdministradoraCartaoEDI
            End With
        End If

        If CdBandeiraCartao <> 0 Then
            With cmd
                .Parameters.Add("@CdBandeiraCartao", SqlDbType.Int)
                .Parameters("@CdBandeiraCartao").Value = CdBandeiraCartao
            End With
        End If

        If CdBandeiraCartaoEDI <> -1 Then
            With cmd
                .Parameters.Add("@CdBandeiraCartaoEDI", SqlDbType.Int)
                .Parameters("@CdBandeiraCartaoEDI").Value = CdBandeiraCartaoEDI
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' A NULL result returns 0. Otherwise ExecuteScalar runs a second time and that second
            ' result is converted. When no rows come back, ExecuteScalar yields Nothing, which is
            ' not DBNull, and CInt(Nothing) also returns 0.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            Else
                Return CInt(cmd.ExecuteScalar)
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Builds the INSERT command with all four parameters declared but given no values. _incluir
    ''' must set each one before executing, or the statement fails for lack of a value.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim SQL As String = BandeiraCartaoContratoEDIDALSQL._consultarSQLInsert
        Dim cmd As New SqlCommand(SQL, conexao)

        ' The size of 10 has no effect on a fixed-size Int parameter. The last argument is the
        ' source column name used when the command is driven by a DataRow.
        cmd.Parameters.Add("@Cd_AdministradoraCartaoEDI", SqlDbType.Int, 10, "Cd_AdministradoraCartaoEDI")

        cmd.Parameters.Add("@Cd_BandeiraCartao", SqlDbType.Int, 10, "Cd_BandeiraCartao")

        cmd.Parameters.Add("@Cd_BandeiraCartaoEDI", SqlDbType.Int, 10, "Cd_BandeiraCartaoEDI")

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return cmd
    End Function


    ''' <summary>
    ''' Declares the same four parameters as the insert builder, on the UPDATE text. The parameter
    ''' names must match the placeholders written by _consultarSQLUpdate.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim SQL As String = BandeiraCartaoContratoEDIDALSQL._consultarSQLUpdate
        Dim cmd As New SqlCommand(SQL, conexao)

        cmd.Parameters.Add("@Cd_AdministradoraCartaoEDI", SqlDbType.Int, 10, "Cd_AdministradoraCartaoEDI")

        cmd.Parameters.Add("@Cd_BandeiraCartao", SqlDbType.Int, 10, "Cd_BandeiraCartao")

        cmd.Parameters.Add("@Cd_BandeiraCartaoEDI", SqlDbType.Int, 10, "Cd_BandeiraCartaoEDI")

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")


        Return cmd
    End Function


    ''' <summary>
    ''' The four code arguments are accepted but not read here. Only the parameter declarations are
    ''' made, and _excluir fills in the values afterwards.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdAdministradoraCartaoEDI As Integer, ByRef CdBandeiraCartao As Integer, ByRef CdBandeiraCartaoEDI As Integer, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbCommand
        Dim SQL As String = BandeiraCartaoContratoEDIDALSQL._consultarSQLDelete
        Dim cmd As New SqlCommand(SQL, conexao)

        cmd.Parameters.Add("@Cd_AdministradoraCartaoEDI", SqlDbType.Int, 10, "Cd_AdministradoraCartaoEDI")

        cmd.Parameters.Add("@Cd_BandeiraCartao", SqlDbType.Int, 10, "Cd_BandeiraCartao")

        cmd.Parameters.Add("@Cd_BandeiraCartaoEDI", SqlDbType.Int, 10, "Cd_BandeiraCartaoEDI")

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")


        Return cmd
    End Function

End Class
