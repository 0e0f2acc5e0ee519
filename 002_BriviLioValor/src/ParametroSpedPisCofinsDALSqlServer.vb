' Provides SQL Server data access for a parameter record keyed by CdPessoaUsuaria, which holds a
' set of account identification strings and a sync flag. Read methods take SQL text from
' ParametroSpedPisCofinsDALSQL and run it on the caller's BancoDeDados connection. They return an
' open reader, a Boolean or an Integer. Write methods first get a pre-typed command from a private
' builder, then fill it from a ParametroSpedPisCofinsBO, turning zero codes and empty strings into
' DBNull. Every SqlException is rethrown as ExecuteSqlException, whose message merges the command
' text with its parameters.
Imports BriviLio.Valor.Comum
Imports System.Data.SqlClient

''' <summary>
''' Callers use this class only through IParametroSpedPisCofinsDAL, because every member is Private
''' and is exposed through its Implements clause. It keeps no state of its own: each call builds a
''' fresh command on the connection and transaction context held by BDados.
''' </summary>
Public Class ParametroSpedPisCofinsDALSqlServer
    Implements IParametroSpedPisCofinsDAL

    Private Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional ByVal CdPessoaUsuaria As Integer = 0) As System.Data.Common.DbDataReader Implements IParametroSpedPisCofinsDAL._consultar

        ' The user code goes to the SQL builder as well as to the parameter below. The text it
        ' returns must reference @CdPessoaUsuaria exactly when the code is nonzero, or the server
        ' reports an undeclared or unused parameter.
        Dim sql As String = ParametroSpedPisCofinsDALSQL._consultarSQLSelect(CdPessoaUsuaria)

        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        ' Zero is the "no filter" case. For example, a value of 5 adds @CdPessoaUsuaria = 5, while
        ' 0 leaves the parameter collection empty. The read methods use the unscored name
        ' @CdPessoaUsuaria, but the write commands use @Cd_PessoaUsuaria.
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            End With
        End If

        ' Only a SqlException is wrapped. Any other exception, such as an
        ' InvalidOperationException from a closed connection or an already open reader, leaves
        ' this block as the same exception object.
        Try
            Return cmd.ExecuteReader
        Catch ex As SqlClient.SqlException
            ' The wrapped exception carries a message built from the command and its current
            ' parameter values, and it keeps the original SqlException as its inner exception so
            ' the server error number stays reachable.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Works like _consultar, but the SQL comes from the _obter builder and the code is a required
    ''' argument. A caller that passes 0 still gets no parameter, so the SQL text must not need one
    ''' in that case.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, _
                    ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader Implements IParametroSpedPisCofinsDAL._obter

        Dim sql As String = ParametroSpedPisCofinsDALSQL._obterSQLSelect(CdPessoaUsuaria)

        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        ' Same zero rule as in _consultar. The parameter is typed as SQL int, so the value is sent
        ' without string conversion.
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            End With
        End If

        Try
            Return cmd.ExecuteReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Inserts one row. Nothing is returned, so a caller that needs a generated key must read it
    ''' afterwards, for instance through _consultarIdentificador.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroSpedPisCofinsBO As ParametroSpedPisCofinsBO) Implements IParametroSpedPisCofinsDAL._incluir

        Dim cmd As Data.Common.DbCommand
        ' The builder has already declared every parameter with its type and size. The code below
        ' only assigns values by name, so each name here must match the builder exactly, or the
        ' collection indexer throws IndexOutOfRangeException.
        cmd = Me._consultarComandoIncluir(BDados.Conexao)

        With ParametroSpedPisCofinsBO

            ' A code of 0 is stored as NULL instead of 0. For example, a CdPessoaUsuaria of 0
            ' writes NULL into Cd_PessoaUsuaria, while 12 writes 12.
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            ' In Visual Basic, comparing against String.Empty treats Nothing as empty, so both
            ' Nothing and "" write NULL. A non-empty value is sent as VarChar(30), and a
            ' 35-character value reaches the server as its first 30 characters. The same pattern
            ' repeats for every account field below.
            If .DsIdentificacaoContaContabilA170 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilA170").Value = .DsIdentificacaoContaContabilA170
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilA170").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilC381 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilC381").Value = .DsIdentificacaoContaContabilC381
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilC381").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilC385 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilC385").Value = .DsIdentificacaoContaContabilC385
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilC385").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilC481 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilC481").Value = .DsIdentificacaoContaContabilC481
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilC481").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilC485 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilC485").Value = .DsIdentificacaoContaContabilC485
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilC485").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilC501 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilC501").Value = .DsIdentificacaoContaContabilC501
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilC501").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilC505 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilC505").Value = .DsIdentificacaoContaContabilC505
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilC505").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilD501 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilD501").Value = .DsIdentificacaoContaContabilD501
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilD501").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilD505 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilD505").Value = .DsIdentificacaoContaContabilD505
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilD505").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilF550 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilF550").Value = .DsIdentificacaoContaContabilF550
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilF550").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilM400 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilM400").Value = .DsIdentificacaoContaContabilM400
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilM400").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilM410 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilM410").Value = .DsIdentificacaoContaContabilM410
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilM410").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilM800 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilM800").Value = .DsIdentificacaoContaContabilM800
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilM800").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilM810 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilM810").Value = .DsIdentificacaoContaContabilM810
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilM810").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilD101 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilD101").Value = .DsIdentificacaoContaContabilD101
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilD101").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilD105 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilD105").Value = .DsIdentificacaoContaContabilD105
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilD105").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilD100 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilD100").Value = .DsIdentificacaoContaContabilD100
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilD100").Value = DBNull.Value
            End If
            ' The flag is passed through unless it is already DBNull. The Else branch stores the
            ' same DBNull, so the value that reaches the parameter is the property itself.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If

        End With

        ' ExecuteNonQuery's affected-row count is discarded, so an insert that affects no rows
        ' completes without any signal to the caller.
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Updates a row using the same field-to-parameter mapping as _incluir. A change to the columns
    ''' must be made in both methods and in both command builders.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroSpedPisCofinsBO As ParametroSpedPisCofinsBO) Implements IParametroSpedPisCofinsDAL._alterar

        Dim cmd As Data.Common.DbCommand
        ' The update builder declares the same twenty parameters as the insert builder. The SQL
        ' text from _consultarSQLUpdate decides which of them select the row and which are
        ' assigned.
        cmd = Me._consultarComandoAtualizar(BDados.Conexao)

        With ParametroSpedPisCofinsBO

            ' As in _incluir, a zero code becomes NULL. If the update SQL uses @Cd_PessoaUsuaria
            ' to find the row, a zero code matches no row, since NULL never compares equal.
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilA170 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilA170").Value = .DsIdentificacaoContaContabilA170
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilA170").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilC381 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilC381").Value = .DsIdentificacaoContaContabilC381
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilC381").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilC385 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilC385").Value = .DsIdentificacaoContaContabilC385
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilC385").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilC481 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilC481").Value = .DsIdentificacaoContaContabilC481
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilC481").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilC485 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilC485").Value = .DsIdentificacaoContaContabilC485
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilC485").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilC501 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilC501").Value = .DsIdentificacaoContaContabilC501
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilC501").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilC505 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilC505").Value = .DsIdentificacaoContaContabilC505
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilC505").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilD501 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilD501").Value = .DsIdentificacaoContaContabilD501
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilD501").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilD505 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilD505").Value = .DsIdentificacaoContaContabilD505
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilD505").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilF550 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilF550").Value = .DsIdentificacaoContaContabilF550
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilF550").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilM400 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilM400").Value = .DsIdentificacaoContaContabilM400
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilM400").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilM410 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilM410").Value = .DsIdentificacaoContaContabilM410
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilM410").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilM800 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilM800").Value = .DsIdentificacaoContaContabilM800
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilM800").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilM810 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilM810").Value = .DsIdentificacaoContaContabilM810
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilM810").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilD101 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilD101").Value = .DsIdentificacaoContaContabilD101
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilD101").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilD105 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilD105").Value = .DsIdentificacaoContaContabilD105
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilD105").Value = DBNull.Value
            End If
            If .DsIdentificacaoContaContabilD100 <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoContaContabilD100").Value = .DsIdentificacaoContaContabilD100
            Else
                cmd.Parameters("@Ds_IdentificacaoContaContabilD100").Value = DBNull.Value
            End If
            ' The flag is handled as in _incluir: it is passed through unless it is DBNull.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If

        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Deletes by user code. Unlike _incluir and _alterar, the code is sent as given, so 0 is sent
    ''' as 0 rather than NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) Implements IParametroSpedPisCofinsDAL._excluir

        Dim cmd As Data.Common.DbCommand
        cmd = Me._consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria)

        ' The builder only declares @Cd_PessoaUsuaria. Its value is assigned here, right before
        ' execution.
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Answers whether the _existe query returns a non-empty first column. The zero rule from
    ''' _consultar applies to the parameter.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, _
                    ByRef CdPessoaUsuaria As Integer) As Boolean Implements IParametroSpedPisCofinsDAL._existe

        Dim sql As String = ParametroSpedPisCofinsDALSQL._existeSQLSelect(CdPessoaUsuaria)

        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            End With
        End If

        Try
            ' ExecuteScalar returns the first column of the first row, or Nothing when no row
            ' comes back. The result is converted to String by late binding.
            Dim valor As String = cmd.ExecuteScalar
            ' Because Nothing compares equal to String.Empty in Visual Basic, an empty result set
            ' gives False. Any non-empty text, such as "1", gives True.
            If valor <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the integer produced by _consultarSQLSelectIdentificador. No parameters are added,
    ''' so that SQL must need none. CInt turns a Nothing scalar, which means no rows, into 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IParametroSpedPisCofinsDAL._consultarIdentificador

        Dim sql As String = ParametroSpedPisCofinsDALSQL._consultarSQLSelectIdentificador

        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            ' CInt accepts any numeric or numeric-string scalar. A value outside the Int32 range
            ' raises OverflowException, which passes through the generic catch unwrapped.
            Return CInt(cmd.ExecuteScalar)
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the integer from the _obterNoCheckSum query, mapping a NULL result to 0. The
    ''' parameter follows the same zero rule as the other reads.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
             ByRef CdPessoaUsuaria As Integer) As Integer Implements IParametroSpedPisCofinsDAL._obterNoCheckSum

        Dim sql As String = ParametroSpedPisCofinsDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria)

        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try

            ' A NULL aggregate or column yields DBNull, which CInt cannot convert, so that case is
            ' turned into 0 first. For example, a result of DBNull returns 0, and 42 returns 42.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            Else
                Return CInt(cmd.ExecuteScalar)
            End If

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Builds the insert command with every write parameter declared but no values set. _incluir
    ''' fills the values. The fourth argument of each Add names the source column, which matters
    ''' only if the command is used with a DataAdapter.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

        Dim sqlInsert As String = ParametroSpedPisCofinsDALSQL._consultarSQLInsert

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlInsert, conexao)

        ' The user code is declared as SQL int. The size argument is passed along with it, and the
        ' value assigned later decides whether 0 or NULL is sent.
        cmd.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' Every account identification field is declared as VarChar with size 30. That size also
        ' caps how many characters of a longer value are sent.
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilA170", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilA170")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilC381", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilC381")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilC385", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilC385")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilC481", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilC481")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilC485", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilC485")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilC501", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilC501")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilC505", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilC505")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilD501", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilD501")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilD505", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilD505")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilF550", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilF550")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilM400", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilM400")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilM410", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilM410")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilM800", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilM800")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilM810", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilM810")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilD101", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilD101")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilD105", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilD105")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilD100", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilD100")
        ' The sync flag is declared as SQL bit, so the value assigned in _incluir or _alterar must
        ' convert to a bit, such as a Boolean or 0/1.
        cmd.Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return cmd

    End Function

    ''' <summary>
    ''' Builds the update command with the same twenty declarations as _consultarComandoIncluir, so
    ''' the two lists must stay in step with each other and with the field mapping in _alterar.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

        Dim sqlUpdate As String = ParametroSpedPisCofinsDALSQL._consultarSQLUpdate

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlUpdate, conexao)

        cmd.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilA170", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilA170")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilC381", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilC381")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilC385", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilC385")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilC481", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilC481")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilC485", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilC485")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilC501", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilC501")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilC505", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilC505")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilD501", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilD501")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilD505", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilD505")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilF550", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilF550")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilM400", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilM400")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilM410", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilM410")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilM800", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilM800")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilM810", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilM810")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilD101", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilD101")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilD105", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilD105")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabilD100", System.Data.SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabilD100")
        cmd.Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return cmd

    End Function

    ''' <summary>
    ''' Builds the delete command with a single typed parameter. _excluir assigns the value through
    ''' the parameter collection, not through the CdPessoaUsuaria argument.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer) As Data.Common.DbCommand

        Dim sqlDelete As String = ParametroSpedPisCofinsDALSQL._consultarSQLDelete

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlDelete, conexao)

        ' The parameter name carries the underscore, matching the write commands rather than the
        ' @CdPessoaUsuaria name used by the read queries.
        cmd.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return cmd

    End Function

End Class
