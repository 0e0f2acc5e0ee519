' Reads and writes neighbourhood (Bairro) rows in SQL Server through the IBairroDAL contract, and
' also keeps and checks per-row and per-table checksums. Every method takes its SQL text from
' BairroDALSQL and runs it on the open connection held by the BancoDeDados argument, cast to
' SqlConnection. Reads hand back a live DbDataReader or a scalar. Writes first get a command with
' its parameters already declared from a private builder, then fill the values from a BairroBO. A
' SqlException is wrapped in ExecuteSqlException, whose message is built from the command and the
' error; other exceptions are thrown again.
Option Explicit On
Imports System.Data.SqlClient
Imports System.Data.Common
Imports BriviLio.Valor.Comum


''' <summary>
''' Implements the interface members as Private, so callers reach them only through an IBairroDAL
''' reference. The ByRef arguments are never reassigned here.
''' </summary>
Public Class BairroDALSqlServer
    Implements IBairroDAL


    ''' <summary>
    ''' Returns an open reader for the rows matching any mix of the four filters. A zero code or a
    ''' blank name means that filter is left out. The caller owns the reader and must close it
    ''' before the same connection runs another command.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdBairro As Integer = 0, Optional ByVal NmBairro As String = "", Optional ByVal CdCidade As Integer = 0, Optional ByVal NmCidade As String = "") As DbDataReader Implements IBairroDAL._consultar
        
            ' The same four arguments drive both the SQL builder and the parameter checks below. A
            ' placeholder the SQL uses must get a parameter under the same condition, or execution
            ' fails.
            Dim sql As String = BairroDALSQL._consultarSQLSelect(CdBairro, NmBairro, CdCidade, NmCidade)
            Dim cmd As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))


            ' Each filter gets a parameter only when it is set. For example, CdCidade = 7 with
            ' every other argument at its default adds only @CdCidade.
            If CdBairro <> 0 Then
                With cmd
                    .Parameters.Add("@CdBairro", SqlDbType.Int)
                    .Parameters("@CdBairro").Value = CdBairro
                End With
            End If

            ' A name of only spaces, such as "  ", counts as empty and adds no parameter. The
            ' untrimmed value is what gets sent. Passing Nothing explicitly instead of the default
            ' "" makes Trim throw NullReferenceException.
            If NmBairro.Trim() <> "" Then
                With cmd
                    .Parameters.Add("@NmBairro", SqlDbType.VarChar)
                    .Parameters("@NmBairro").Value = NmBairro
                End With
            End If

            If CdCidade <> 0 Then
                With cmd
                    .Parameters.Add("@CdCidade", SqlDbType.Int)
                    .Parameters("@CdCidade").Value = CdCidade
                End With
            End If

            If NmCidade.Trim() <> "" Then
                With cmd
                    .Parameters.Add("@NmCidade", SqlDbType.VarChar)
                    .Parameters("@NmCidade").Value = NmCidade
                End With
            End If

            Try
                ' The reader is returned while the command is still attached. Errors raised at
                ' execution surface here and are wrapped below.
                Return cmd.ExecuteReader()
            Catch ex As SqlException
                ' The new exception keeps the SqlException as its inner exception. The message
                ' merges the command with the error.
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        
    End Function

    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdBairro As Integer) As DbDataReader Implements IBairroDAL._obter
        
            Dim sql As String = BairroDALSQL._obterSQLSelect(CdBairro)
            Dim cmd As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))

            If CdBairro <> 0 Then
                With cmd
                    .Parameters.Add("@CdBairro", SqlDbType.Int)
                    .Parameters("@CdBairro").Value = CdBairro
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

    ''' <summary>
    ''' Inserts one row from the business object. Values are bound by name onto the parameters that
    ''' _consultarComandoIncluir declares.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef BairroBO As BairroBO) Implements IBairroDAL._incluir
        
            Dim cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)

            With BairroBO
                ' A zero code is stored as NULL rather than 0.
                If .CdBairro <> 0 Then
                    cmd.Parameters("@Cd_Bairro").Value = .CdBairro
                Else
                    cmd.Parameters("@Cd_Bairro").Value = DBNull.Value
                End If

                ' Only a DBNull value turns into NULL here. Any other value, zero included, is
                ' sent unchanged.
                If Not IsDBNull(.CdCidade) Then
                    cmd.Parameters("@Cd_Cidade").Value = .CdCidade
                Else
                    cmd.Parameters("@Cd_Cidade").Value = DBNull.Value
                End If

                If Not IsDBNull(.IcSincronizado) Then
                    cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    cmd.Parameters("@Ic_Sincronizado").Value = DBNull.Value
                End If

                ' A name of Nothing becomes NULL, while an empty string is sent as an empty
                ' string.
                If Not (.NmBairro Is Nothing) Then
                    cmd.Parameters("@Nm_Bairro").Value = .NmBairro
                Else
                    cmd.Parameters("@Nm_Bairro").Value = DBNull.Value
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
    ''' Updates a row using the same value mapping as _incluir. The parameters come from
    ''' _consultarComandoAtualizar, so both builders must keep the same four names.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef BairroBO As BairroBO) Implements IBairroDAL._alterar
        
            Dim cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

            With BairroBO
                If .CdBairro <> 0 Then
                    cmd.Parameters("@Cd_Bairro").Value = .CdBairro
                Else
                    cmd.Parameters("@Cd_Bairro").Value = DBNull.Value
                End If

                If Not IsDBNull(.CdCidade) Then
                    cmd.Parameters("@Cd_Cidade").Value = .CdCidade
                Else
                    cmd.Parameters("@Cd_Cidade").Value = DBNull.Value
                End If

                If Not IsDBNull(.IcSincronizado) Then
                    cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    cmd.Parameters("@Ic_Sincronizado").Value = DBNull.Value
                End If

                If Not (.NmBairro Is Nothing) Then
                    cmd.Parameters("@Nm_Bairro").Value = .NmBairro
                Else
                    cmd.Parameters("@Nm_Bairro").Value = DBNull.Value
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
    ''' Deletes by code. Unlike insert and update, a zero code is sent as 0, not NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdBairro As Integer) Implements IBairroDAL._excluir
        
            Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdBairro)

            ' The builder only declares @Cd_Bairro, so the value is assigned here.
            cmd.Parameters("@Cd_Bairro").Value = CdBairro

            Try
                cmd.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        
    End Sub

    ''' <summary>
    ''' Reports whether the lookup for the code returns a non-empty value.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdBairro As Integer) As Boolean Implements IBairroDAL._existe
        
            Dim sql As String = BairroDALSQL._existeSQLSelect(CdBairro)
            Dim cmd As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))

            If CdBairro <> 0 Then
                With cmd
                    .Parameters.Add("@CdBairro", SqlDbType.Int)
                    .Parameters("@CdBairro").Value = CdBairro
                End With
            End If

            Dim registroEncontrado As String

            Try
                ' With no row, ExecuteScalar returns Nothing and the cast yields Nothing. A
                ' numeric result such as 1 becomes the string "1".
                registroEncontrado = CType(cmd.ExecuteScalar(), String)

                ' In Visual Basic, Nothing compares equal to String.Empty, so both no row and an
                ' empty string give False, while "1" gives True.
                If registroEncontrado <> String.Empty Then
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
    ''' Returns the integer the identifier query yields. When no row comes back, CInt(Nothing) gives
    ''' 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IBairroDAL._consultarIdentificador
        
            Dim sql As String = BairroDALSQL._consultarSQLSelectIdentificador()
            Dim cmd As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))

            Try
                Return CInt(cmd.ExecuteScalar)
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        
    End Function

    ''' <summary>
    ''' Returns the stored checksum for a code, or 0 when there is none.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdBairro As Integer) As Integer Implements IBairroDAL._obterNoCheckSum
        
            Dim sql As String = BairroDALSQL._obterNoCheckSumSQLSelect(CdBairro)
            Dim cmd As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))

            If CdBairro <> 0 Then
                With cmd
                    .Parameters.Add("@CdBairro", SqlDbType.Int)
                    .Parameters("@CdBairro").Value = CdBairro
                End With
            End If

            Try
                ' The query runs twice, once for the DBNull test and once for the value. A NULL
                ' result returns 0, and no row also gives 0 because CInt(Nothing) is 0.
                If IsDBNull(cmd.ExecuteScalar) Then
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

    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef BairroBO As BairroBO) Implements IBairroDAL._atualizarCheckSumDeRegistroPAF
        
            Dim cmd As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

            With BairroBO
                ' A zero code is sent as NULL, matching the mapping used by _incluir and _alterar.
                If .CdBairro <> 0 Then
                    cmd.Parameters("@Cd_Bairro").Value = .CdBairro
                Else
                    cmd.Parameters("@Cd_Bairro").Value = DBNull.Value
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
    ''' Runs the table-level checksum update. It takes no parameters and returns nothing.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IBairroDAL._atualizarCheckSumDeTabelaPAF
        
            Dim cmd As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

            Try
                cmd.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        
    End Sub

    ''' <summary>
    ''' Returns True only when the validation query's scalar equals zero.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IBairroDAL._validarCheckSumDeTabelaPAF
        
            Dim sql As String = BairroDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
            Dim cmd As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))

            Dim validou As Boolean = False

            Try

                ' The comparison is late-bound on Object. A result of 0 sets True and a result
                ' such as 3 leaves False. Nothing also compares equal to 0 and so gives True.
                If cmd.ExecuteScalar = 0 Then
                    validou = True
                End If
                Return validou
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        
    End Function

    ''' <summary>
    ''' Row-level counterpart of the table check. It declares its own parameter instead of using a
    ''' builder, and it gives True only for a zero scalar.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef BairroBO As BairroBO) As Boolean Implements IBairroDAL._validarCheckSumDeRegistroPAF
        
            Dim sql As String = BairroDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
            Dim cmd As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))
            ' A zero code in the business object is sent as NULL, the same as in the update and
            ' checksum commands.
            cmd.Parameters.Add("@Cd_Bairro", SqlDbType.Int, 10, "Cd_Bairro")

            Dim validou As Boolean

            With BairroBO
                If .CdBairro <> 0 Then
                    cmd.Parameters("@Cd_Bairro").Value = .CdBairro
                Else
                    cmd.Parameters("@Cd_Bairro").Value = DBNull.Value
                End If
            End With

            Try

                If cmd.ExecuteScalar = 0 Then
                    validou = True
                End If
                Return validou
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        
    End Function

    ''' <summary>
    ''' Builds the insert command with all four parameters declared and no values set. _incluir
    ''' fills them by these exact names.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = BairroDALSQL._consultarSQLInsert()

        Dim cmd As New SqlCommand(sql, DirectCast(conexao, SqlConnection))

        ' Each parameter carries a type, size and source column name. The name is sized at 25
        ' characters.
        cmd.Parameters.Add("@Cd_Bairro", SqlDbType.Int, 10, "Cd_Bairro")
        cmd.Parameters.Add("@Cd_Cidade", SqlDbType.Int, 10, "Cd_Cidade")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Nm_Bairro", SqlDbType.VarChar, 25, "Nm_Bairro")

        Return cmd
    End Function


    ''' <summary>
    ''' Same parameter set as the insert builder, but on the update SQL. Renaming a parameter here
    ''' also requires changing _alterar.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = BairroDALSQL._consultarSQLUpdate()

        Dim cmd As New SqlCommand(sql, DirectCast(conexao, SqlConnection))

        cmd.Parameters.Add("@Cd_Bairro", SqlDbType.Int, 10, "Cd_Bairro")
        cmd.Parameters.Add("@Cd_Cidade", SqlDbType.Int, 10, "Cd_Cidade")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Nm_Bairro", SqlDbType.VarChar, 25, "Nm_Bairro")

        Return cmd
    End Function


    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdBairro As Integer) As DbCommand
        Dim sql As String = BairroDALSQL._consultarSQLDelete()

        Dim cmd As New SqlCommand(sql, DirectCast(conexao, SqlConnection))

        cmd.Parameters.Add("@Cd_Bairro", SqlDbType.Int, 10, "Cd_Bairro")

        Return cmd
    End Function


    ''' <summary>
    ''' Builds the per-row checksum update with only the code parameter declared.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = BairroDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim cmd As New SqlCommand(sql, DirectCast(conexao, SqlConnection))

        cmd.Parameters.Add("@Cd_Bairro", SqlDbType.Int, 10, "Cd_Bairro")

        Return cmd
    End Function

    ''' <summary>
    ''' Builds the table-wide checksum update, which has no parameters to declare.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = BairroDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Dim cmd As New SqlCommand(sql, DirectCast(conexao, SqlConnection))

        Return cmd
    End Function
End Class
