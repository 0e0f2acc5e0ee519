' Applies the SQL Server schema updates for versions 1534 through 1555 through the IParametroDAL
' interface. Most steps follow the same pattern: fetch a script from ParametroDALSQL, run it on
' BDados.Conexao with ExecuteNonQuery, and wrap any SqlException in an ExecuteSqlException that
' carries the command text. Version 1549 differs. It checks a fixed set of eight login names and
' creates any that are missing. It then lists every database on the instance and, in each one,
' creates any of the same eight users that are missing. Each part is a separate interface member,
' so the caller decides the order in which they run.
Option Explicit On
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.Valor.DFe.Gerador

Partial Public Class ParametroDALSqlServer : Implements IParametroDAL

#Region "Métodos da Interface"

#Region "34 - Atualizar estrutura - 1534"

    ''' <summary>
    ''' Runs part 2 of the 1534 update as a single non-query on the shared connection. No parameters
    ''' are added, so on failure the merged error text holds only the script.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1534Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1534Parte2

        Dim sSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1534Parte2SQL()
        Dim comando = New SqlCommand(sSQL, BDados.Conexao)
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            ' SqlException is sealed, so ExecuteSqlException is a separate type. The original
            ' server error is kept as the inner exception, and the message is built from both the
            ' command and the error.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            ' Any non-SQL failure, such as the connection not being open, leaves this method by
            ' this branch instead of being wrapped.
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs part 3 of the 1534 update with the same fetch, run and wrap steps as part 2. Whether
    ''' part 2 runs first depends on the caller, because the two parts are independent members.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1534Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1534Parte3

        Dim sSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1534Parte3SQL()
        Dim comando = New SqlCommand(sSQL, BDados.Conexao)
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

#Region "35 - Atualizar estrutura - 1535"

    ''' <summary>
    ''' Runs the only 1535 part as one non-query on BDados.Conexao. ByRef is kept for the interface
    ''' signature and the reference is never reassigned here.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1535Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1535Parte1

        Dim sSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1535Parte1SQL()
        Dim comando = New SqlCommand(sSQL, BDados.Conexao)
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

#Region "37 - Atualizar estrutura - 1537"

    ''' <summary>
    ''' Runs part 1 of the 1537 update using the default command timeout.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1537Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1537Parte1

        Dim sSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1537Parte1SQL()
        Dim comando = New SqlCommand(sSQL, BDados.Conexao)
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs part 2 of the 1537 update. The script text comes entirely from ParametroDALSQL and is
    ''' executed unchanged.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1537Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1537Parte2

        Dim sSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1537Parte2SQL()
        Dim comando = New SqlCommand(sSQL, BDados.Conexao)
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

#Region "40 - Atualizar estrutura - 1540"

    ''' <summary>
    ''' Runs part 1 of the 1540 update as a plain non-query.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1540Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1540Parte1

        Dim sSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1540Parte1SQL()
        Dim comando = New SqlCommand(sSQL, BDados.Conexao)
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs part 2 of the 1540 update using the same error wrapping as every other single-script
    ''' step.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1540Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1540Parte2

        Dim sSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1540Parte2SQL()
        Dim comando = New SqlCommand(sSQL, BDados.Conexao)
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

#Region "41 - Atualizar estrutura - 1541"

    ''' <summary>
    ''' Runs part 1 of the seven-part 1541 update. Parts 1 through 7 each execute exactly one script
    ''' and share no state beyond the connection.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte1

        Dim sSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte1SQL()
        Dim comando = New SqlCommand(sSQL, BDados.Conexao)
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs part 2 of the 1541 update.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte2

        Dim sSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte2SQL()
        Dim comando = New SqlCommand(sSQL, BDados.Conexao)
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs part 3 of the 1541 update.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte3

        Dim sSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte3SQL()
        Dim comando = New SqlCommand(sSQL, BDados.Conexao)
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs part 4 of the 1541 update.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte4(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte4

        Dim sSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte4SQL()
        Dim comando = New SqlCommand(sSQL, BDados.Conexao)
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs part 5 of the 1541 update.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte5(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte5

        Dim sSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte5SQL()
        Dim comando = New SqlCommand(sSQL, BDados.Conexao)
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs part 6 of the 1541 update.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte6(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte6

        Dim sSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte6SQL()
        Dim comando = New SqlCommand(sSQL, BDados.Conexao)
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs part 7, the last of the 1541 update.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte7(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte7

        Dim sSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte7SQL()
        Dim comando = New SqlCommand(sSQL, BDados.Conexao)
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

#Region "48 - Atualizar estrutura - 1548"

    ''' <summary>
    ''' Runs the only 1548 part as one non-query on the shared connection.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1548Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1548Parte1

        Dim sSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1548Parte1SQL()
        Dim comando = New SqlCommand(sSQL, BDados.Conexao)
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

#Region "49 - Atualizar estrutura - 1549"

    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1549Parte1(BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1549Parte1

        ' The same eight names appear again in the per-database user check below. A name added to
        ' one list but not the other ends up as a login with no users, or users with no login.
        Dim LstLoginUsuario As New List(Of String) From {"sValorGerencial5", "sValorPDV5", "sValorGAB5",
                                                         "sValorDispMovel", "sValorFidelidade",
                                                         "sSatServico", "sSatDispositivoMovel", "sValorPosSitef"}
        For Each loginUsuario In LstLoginUsuario
            ' The command is rebuilt for each name so that each check carries its own @NomeLogin
            ' parameter.
            Dim sSQL As String = ParametroDALSQL._verificarSeExsisteLoginSQL()
            Dim comando = New SqlCommand(sSQL, BDados.Conexao)
            With comando
                ' The parameter is typed VarChar with no explicit size, and the login name is
                ' assigned as its value.
                .Parameters.Add("@NomeLogin", SqlDbType.VarChar)
                .Parameters.Item("@NomeLogin").Value = loginUsuario
            End With
            Try
                ' ExecuteScalar returns an Object, so the comparison with 0 is done through late
                ' binding.
                If comando.ExecuteScalar() = 0 Then
                    _obterComandoAtualizarEstruturaDoBancoParaVersao1549Parte2(BDados, loginUsuario)
                End If
            Catch ex As SqlException
                ' Errors from the creation helper arrive already wrapped as ExecuteSqlException,
                ' so they go to the general branch. Only raw errors from the existence query are
                ' wrapped here.
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Creates one login. The name is handed to the SQL builder rather than bound as a parameter,
    ''' so the command runs with no parameters.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1549Parte2(BDados As BancoDeDados, NomeLogin As String)

        Dim sSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1549Parte2SQL(NomeLogin)
        Dim comando = New SqlCommand(sSQL, BDados.Conexao)
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Lists the databases on the instance and runs the user check in each one. Non-null "name"
    ''' values are collected first, and only after the reader is closed are the per-database
    ''' commands run. NmDataBase is passed through unchanged to every call.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1549Parte3(BDados As BancoDeDados, NmDataBase As String) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1549Parte3

        Dim sSQL As String = ParametroDALSQL._obterOsBancoDeUmaIntanciaSQL()
        Dim comando = New SqlCommand(sSQL, BDados.Conexao)
        ' ArrayList stores plain Objects, which is why each entry is converted with CType before
        ' being passed on.
        Dim listaBancos = New ArrayList
        Dim reader As SqlDataReader = Nothing
        Try
            reader = comando.ExecuteReader()
            Do While (reader.Read())
                ' Rows whose name is DBNull are skipped, so they never reach the per-database
                ' step.
                If reader.Item("name") IsNot DBNull.Value Then
                    listaBancos.Add(reader.Item("name"))
                End If
            Loop
            ' The reader must be closed before the loop, because the per-database commands reuse
            ' the same connection, and SqlConnection cannot run another command while a reader is
            ' open unless MARS is enabled.
            reader.Close()

            For Each Banco In listaBancos
                _obterComandoAtualizarEstruturaDoBancoParaVersao1549Parte4(BDados, CType(Banco, String), NmDataBase)
                ' Pauses 300 ms after each database, so an instance with 20 databases adds about 6
                ' seconds to this step.
                System.Threading.Thread.Sleep(300)
            Next
        Catch ex As SqlException
            ' The error is merged with the listing command even if it came from a later stage.
            ' Nested helpers, however, already throw ExecuteSqlException and reach the general
            ' branch instead.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader only when an exception interrupted the read loop. On the normal
            ' path it was already closed before the loop.
            If reader IsNot Nothing AndAlso Not reader.IsClosed Then
                reader.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' For one database, checks each of the eight names as a user and creates the ones the check
    ''' reports as absent. The flow is the same as the login check: a count of 0 calls the creation
    ''' helper for that name.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1549Parte4(BDados As BancoDeDados, NmBanco As String, NmDataBase As String)

        Dim LstLoginUsuario As New List(Of String) From {"sValorGerencial5", "sValorPDV5", "sValorGAB5",
                                                         "sValorDispMovel", "sValorFidelidade",
                                                         "sSatServico", "sSatDispositivoMovel", "sValorPosSitef"}
        For Each loginUsuario In LstLoginUsuario
            ' The query text depends on both NmBanco and NmDataBase, so it is fetched again for
            ' every name instead of being reused.
            Dim sSQL As String = ParametroDALSQL._verificarSeExsisteUsuarioSQL(NmBanco, NmDataBase)
            Dim comando = New SqlCommand(sSQL, BDados.Conexao)
            With comando
                ' The user name is bound as @NmUsuario, while the database names are already part
                ' of the SQL text.
                .Parameters.Add("@NmUsuario", SqlDbType.VarChar)
                .Parameters.Item("@NmUsuario").Value = loginUsuario
            End With
            Try
                ' Only a result equal to 0 leads to creation. Any other value leaves the user
                ' untouched.
                If comando.ExecuteScalar() = 0 Then
                    _obterComandoAtualizarEstruturaDoBancoParaVersao1549Parte5(BDados, NmBanco, NmDataBase, loginUsuario)
                End If
            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Creates one user in one database. This helper is numbered Parte5, but it takes its script
    ''' from the builder named Parte4SQL, with the database, the NmDataBase value and the user name
    ''' all part of the text.
    ''' </summary>
    Private Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1549Parte5(BDados As BancoDeDados, NmBanco As String, NmDataBase As String, NmUsurio As String)

        Dim sSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1549Parte4SQL(NmBanco, NmDataBase, NmUsurio)
        Dim comando = New SqlCommand(sSQL, BDados.Conexao)
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

#Region "50 - Atualizar estrutura - 1550"

    ''' <summary>
    ''' Runs part 1 of the 1550 update using the default timeout.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1550Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1550Parte1

        Dim sSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1550Parte1SQL()
        Dim comando = New SqlCommand(sSQL, BDados.Conexao)
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs part 2 of the 1550 update, which gets a longer timeout than most steps.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1550Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1550Parte2

        Dim sSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1550Parte2SQL()
        Dim comando = New SqlCommand(sSQL, BDados.Conexao)
        Try
            ' The timeout is raised to 180 seconds from SqlCommand's default of 30. It is set
            ' before ExecuteNonQuery, because the value is read when execution starts.
            comando.CommandTimeout = 180
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

#Region "51 - Atualizar estrutura - 1551"

    ''' <summary>
    ''' Runs part 1 of the 1551 update, also with a 180-second timeout.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1551Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1551Parte1

        Dim sSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1551Parte1SQL()
        Dim comando = New SqlCommand(sSQL, BDados.Conexao)
        Try
            ' Without this setting the script would be cancelled after the default 30 seconds.
            comando.CommandTimeout = 180
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs part 2 of the 1551 update with the same 180-second limit as part 1.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1551Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1551Parte2

        Dim sSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1551Parte2SQL()
        Dim comando = New SqlCommand(sSQL, BDados.Conexao)
        Try
            comando.CommandTimeout = 180
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

#Region "52 - Atualizar estrutura - 1552"

    ''' <summary>
    ''' Runs the only 1552 part as one non-query with the default timeout.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1552Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1552Parte1

        Dim sSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1552Parte1SQL()
        Dim comando = New SqlCommand(sSQL, BDados.Conexao)
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

#Region "55 - Atualizar estrutura - 1555"

    ''' <summary>
    ''' Runs the only 1555 part, the last step in this group, using the same wrap-on-SqlException
    ''' pattern.
    ''' </summary>
    Private Sub IParametroDAL__obterComandoAtualizarEstruturaDoBancoParaVersao1555Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1555Parte1

        Dim sSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1555Parte1SQL()
        Dim comando = New SqlCommand(sSQL, BDados.Conexao)
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

#End Region

End Class
