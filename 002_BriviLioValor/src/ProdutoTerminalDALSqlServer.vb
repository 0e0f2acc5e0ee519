' Provides SQL Server data access for product-terminal records keyed by a pair of integer codes:
' query, single fetch, insert, update, delete, existence test, identifier lookup, and checksum
' upkeep and validation. Each interface method takes SQL text from ProdutoTerminalDALSQL, builds a
' SqlCommand on the connection held by BancoDeDados, binds parameters and runs it. The Comandos
' region supplies pre-parameterised commands for the write and checksum-update paths. Throughout,
' a code of 0 (the Int32 value of Nothing) counts as absent: queries leave its parameter unbound
' and most writes send NULL. A SqlException is rethrown as ExecuteSqlException carrying text built
' from the failing command and the error, with the original as inner exception.
Imports BriviLio.Valor.Comum
Imports System.Data.Common
Imports System.Data.SqlClient

''' <summary>
''' Implements IProdutoTerminalDAL through Private members, so callers reach these methods only
''' through the interface type.
''' </summary>
Public Class ProdutoTerminalDALSqlServer
    Implements IProdutoTerminalDAL

#Region " ProdutoTerminal "
    ''' <summary>
    ''' Returns a reader over the rows matching whichever code filters are nonzero. The connection
    ''' must already be open, and the caller owns the reader and must close it before running
    ''' another command on that connection.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Int32 = Nothing, Optional CdProdutoTerminal As Int32 = Nothing) As DbDataReader Implements IProdutoTerminalDAL._consultar
        ' The same two values that decide which parameters are added below are passed to the SQL
        ' builder, so the SQL text and the parameter set must agree; a placeholder with no bound
        ' parameter fails at execution.
        Dim sql As String = ProdutoTerminalDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdProdutoTerminal)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        ' Comparing an Int32 with Nothing compares it with 0, so a code of 0 adds no parameter.
        ' For example, CdPessoaUsuaria=5 with CdProdutoTerminal=0 binds only @CdPessoaUsuaria.
        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProdutoTerminal <> Nothing Then
            With cmd
                .Parameters.Add("@CdProdutoTerminal", SqlDbType.Int)
                .Parameters("@CdProdutoTerminal").Value = CdProdutoTerminal
            End With
        End If

        ' Execution happens inside this method rather than in the caller, so SQL errors can be
        ' wrapped together with the command's details.
        Try
            Return cmd.ExecuteReader
        Catch ex As SqlException
            ' The wrapper's message is built from the command and the exception, and the original
            ' SqlException is kept as the inner exception.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Follows the same binding rules as _consultar, but takes its SQL from the single-record
    ''' builder. Both codes are required by the signature, yet a 0 code is still left unbound.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdProdutoTerminal As Int32) As DbDataReader Implements IProdutoTerminalDAL._obter
        Dim sql As String = ProdutoTerminalDALSQL._obterSQLSelect(CdPessoaUsuaria, CdProdutoTerminal)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProdutoTerminal <> Nothing Then
            With cmd
                .Parameters.Add("@CdProdutoTerminal", SqlDbType.Int)
                .Parameters("@CdProdutoTerminal").Value = CdProdutoTerminal
            End With
        End If

        Try
            Return cmd.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Binds every column of the insert command prepared by _consultarComandoIncluir and executes
    ''' it. The underscore parameter names used here must match those added there, since looking up
    ''' an unknown name in the collection throws.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ProdutoTerminalBO As ProdutoTerminalBO) Implements IProdutoTerminalDAL._incluir
        With BDados

            Dim cmd As DbCommand = _consultarComandoIncluir(.Conexao)

            With ProdutoTerminalBO
                ' A 0 code is stored as NULL rather than 0, so a record inserted with
                ' CdPessoaUsuaria=0 ends up with a NULL column.
                If .CdPessoaUsuaria <> Nothing Then
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If

                If .CdProdutoTerminal <> Nothing Then
                    cmd.Parameters("@Cd_ProdutoTerminal").Value = .CdProdutoTerminal
                Else
                    cmd.Parameters("@Cd_ProdutoTerminal").Value = Convert.DBNull
                End If

                ' Unlike the codes, IcSincronizado is tested with IsDBNull, so only a DBNull value
                ' becomes NULL; any other value, including False, is sent as is.
                If Not IsDBNull(.IcSincronizado) Then
                    cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If

                ' A Nothing name becomes NULL, while an empty string is sent as an empty string.
                If Not .NmProdutoTerminal Is Nothing Then
                    cmd.Parameters("@Nm_ProdutoTerminal").Value = .NmProdutoTerminal
                Else
                    cmd.Parameters("@Nm_ProdutoTerminal").Value = Convert.DBNull
                End If

            End With
            ' The affected-row count from ExecuteNonQuery is not checked, so only a database error
            ' signals failure.
            Try
                cmd.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Binds fields exactly as _incluir does but on the update command, so the key codes follow the
    ''' same 0-to-NULL rule. Which rows change is decided by the SQL from _consultarSQLUpdate.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ProdutoTerminalBO As ProdutoTerminalBO) Implements IProdutoTerminalDAL._alterar
        With BDados
            Dim cmd As DbCommand = _consultarComandoAtualizar(.Conexao)

            With ProdutoTerminalBO
                If .CdPessoaUsuaria <> Nothing Then
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If

                If .CdProdutoTerminal <> Nothing Then
                    cmd.Parameters("@Cd_ProdutoTerminal").Value = .CdProdutoTerminal
                Else
                    cmd.Parameters("@Cd_ProdutoTerminal").Value = Convert.DBNull
                End If

                If Not IsDBNull(.IcSincronizado) Then
                    cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If

                If Not .NmProdutoTerminal Is Nothing Then
                    cmd.Parameters("@Nm_ProdutoTerminal").Value = .NmProdutoTerminal
                Else
                    cmd.Parameters("@Nm_ProdutoTerminal").Value = Convert.DBNull
                End If

            End With
            Try
                cmd.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdProdutoTerminal As Int32) Implements IProdutoTerminalDAL._excluir
        With BDados

            ' The two codes passed to _consultarComandoExcluir are not read there; the values are
            ' assigned on the following lines instead.
            Dim cmd As DbCommand = _consultarComandoExcluir(.Conexao, CdPessoaUsuaria, CdProdutoTerminal)
            ' Unlike insert and update, the codes are bound directly, so a 0 code is sent as 0
            ' rather than NULL.
            cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            cmd.Parameters("@Cd_ProdutoTerminal").Value = CdProdutoTerminal
            Try
                cmd.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Reports whether the lookup query returns a non-empty first value for the given codes. Zero
    ''' codes are left unbound, as in _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdProdutoTerminal As Int32) As Boolean Implements IProdutoTerminalDAL._existe

        Dim sql As String = ProdutoTerminalDALSQL._existeSQLSelect(CdPessoaUsuaria, CdProdutoTerminal)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        Dim tpClasse As String

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProdutoTerminal <> Nothing Then
            With cmd
                .Parameters.Add("@CdProdutoTerminal", SqlDbType.Int)
                .Parameters("@CdProdutoTerminal").Value = CdProdutoTerminal
            End With
        End If

        Try

            ' ExecuteScalar gives the first column of the first row, or Nothing when there are no
            ' rows. The result is converted to String by late binding.
            tpClasse = cmd.ExecuteScalar

            ' VB compares a Nothing string as equal to String.Empty, so both no row and an empty
            ' value fall through to False. A first column holding "X" returns True.
            If tpClasse <> String.Empty Then
                Return True
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Runs the identifier query with no parameters and converts its scalar to Integer on return.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IProdutoTerminalDAL._consultarIdentificador
        Dim sql As String = ProdutoTerminalDALSQL._consultarSQLSelectIdentificador
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        Try
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the checksum number stored for one record, or 0 when the query yields NULL or no
    ''' row.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoTerminal As Integer) As Integer Implements IProdutoTerminalDAL._obterNoCheckSum
        Dim sql As String = ProdutoTerminalDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdProdutoTerminal)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProdutoTerminal <> Nothing Then
            With cmd
                .Parameters.Add("@CdProdutoTerminal", SqlDbType.Int)
                .Parameters("@CdProdutoTerminal").Value = CdProdutoTerminal
            End With
        End If

        Try

            ' The query is executed twice: this first run only tests for a NULL result, and the
            ' value returned comes from the second run below.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            End If
            ' With no matching row, ExecuteScalar returns Nothing, which IsDBNull does not catch
            ' but which converts to 0 here. So both a missing row and a NULL value give 0.
            Return cmd.ExecuteScalar

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the per-record checksum update for the codes in ProdutoTerminalBO. Only the two key
    ''' fields are read from it, and a 0 code is sent as NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ProdutoTerminalBO As ProdutoTerminalBO) Implements IProdutoTerminalDAL._atualizarCheckSumDeRegistroPAF
        With BDados
            Dim cmd As DbCommand = _obterComandoCheckSumDeRegistroPAF(.Conexao)

            With ProdutoTerminalBO
                If .CdPessoaUsuaria <> Nothing Then
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If

                If .CdProdutoTerminal <> Nothing Then
                    cmd.Parameters("@Cd_ProdutoTerminal").Value = .CdProdutoTerminal
                Else
                    cmd.Parameters("@Cd_ProdutoTerminal").Value = Convert.DBNull
                End If

            End With
            Try
                cmd.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Runs the table-level checksum update with no parameters, covering whatever rows the SQL from
    ''' _selectUpDateCheckSumDeTabelaPAFSQL touches.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IProdutoTerminalDAL._atualizarCheckSumDeTabelaPAF
        With BDados
            Dim cmd As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)

            Try
                cmd.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IProdutoTerminalDAL._validarCheckSumDeTabelaPAF

        Dim sql As String = ProdutoTerminalDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        Dim retorno As Boolean = False

        Try

            ' Returns True only when the scalar equals 0. A result of 0 gives True, and a result
            ' of 2 gives False.
            If cmd.ExecuteScalar = 0 Then
                retorno = True
            End If

            Return retorno

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Performs the same zero test as _validarCheckSumDeTabelaPAF, restricted to one record.
    ''' Because retorno starts as the Boolean default False, any nonzero scalar returns False.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ProdutoTerminalBO As ProdutoTerminalBO) As Boolean Implements IProdutoTerminalDAL._validarCheckSumDeRegistroPAF
        Dim sql As String = ProdutoTerminalDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        Dim retorno As Boolean

        ' Parameters are added inline here rather than through a Comandos factory. Their size and
        ' source column only matter for DataAdapter use; the values are set directly below.
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_ProdutoTerminal", SqlDbType.Int, 10, "Cd_ProdutoTerminal")

        With ProdutoTerminalBO
            If .CdPessoaUsuaria <> Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .CdProdutoTerminal <> Nothing Then
                cmd.Parameters("@Cd_ProdutoTerminal").Value = .CdProdutoTerminal
            Else
                cmd.Parameters("@Cd_ProdutoTerminal").Value = Convert.DBNull
            End If

        End With

        Try
            If cmd.ExecuteScalar = 0 Then
                retorno = True
            End If

            Return retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region " Comandos "

    ''' <summary>
    ''' Declares the four insert parameters without values; _incluir must set each of them before
    ''' executing.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = ProdutoTerminalDALSQL._consultarSQLInsert
        Dim cmd As New SqlCommand(sql, conexao)

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_ProdutoTerminal", SqlDbType.Int, 10, "Cd_ProdutoTerminal")
        ' Size is ignored for fixed-length types such as Bit and Int; it is supplied here only so
        ' the source-column name can be passed.
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        ' With Size 50, a longer name is truncated to 50 characters before sending, so the insert
        ' does not fail on length but the stored name is cut.
        cmd.Parameters.Add("@Nm_ProdutoTerminal", SqlDbType.VarChar, 50, "Nm_ProdutoTerminal")

        Return cmd
    End Function

    ''' <summary>
    ''' Uses the same parameter layout as the insert command, shared with _alterar, so both
    ''' factories must change together if a column is added.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = ProdutoTerminalDALSQL._consultarSQLUpdate
        Dim cmd As New SqlCommand(sql, conexao)

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_ProdutoTerminal", SqlDbType.Int, 10, "Cd_ProdutoTerminal")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Nm_ProdutoTerminal", SqlDbType.VarChar, 50, "Nm_ProdutoTerminal")

        Return cmd
    End Function

    ''' <summary>
    ''' The two code arguments are accepted but not read; the caller sets the parameter values after
    ''' this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoTerminal As Integer) As DbCommand
        Dim sql As String = ProdutoTerminalDALSQL._consultarSQLDelete
        Dim cmd As New SqlCommand(sql, conexao)

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_ProdutoTerminal", SqlDbType.Int, 10, "Cd_ProdutoTerminal")

        Return cmd
    End Function

    ''' <summary>
    ''' Declares only the two key parameters, matching what _atualizarCheckSumDeRegistroPAF assigns.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = ProdutoTerminalDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim cmd As New SqlCommand(sql, conexao)

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_ProdutoTerminal", SqlDbType.Int, 10, "Cd_ProdutoTerminal")

        Return cmd
    End Function

    ''' <summary>
    ''' Returns a command with no parameters, so the SQL it wraps cannot contain placeholders.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = ProdutoTerminalDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Dim cmd As New SqlCommand(sql, conexao)
        Return cmd
    End Function
#End Region
End Class
