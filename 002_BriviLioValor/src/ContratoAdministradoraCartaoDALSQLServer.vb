' Reads and writes card-administrator contract rows in SQL Server for the
' IContratoAdministradoraCartaoDAL interface. Each method takes its SQL text from
' ContratoAdministradoraCartaoDALSQL, builds a SqlCommand on the connection held by the
' BancoDeDados passed in, binds parameters, and runs it as a reader, scalar or non-query. The
' private _consultarComando* and _obterComando* helpers create the insert, update, delete and PAF
' checksum commands with their parameter slots, and _incluir, _alterar, _excluir and the PAF
' update methods fill and run them. Every SqlException is rethrown as an ExecuteSqlException whose
' message comes from MergeSqlEParametro over the failing command, with the original kept as the
' inner exception.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Public Class ContratoAdministradoraCartaoDALSqlServer
    Implements IContratoAdministradoraCartaoDAL

    ''' <summary>
    ''' Returns an open reader over the rows chosen by the two optional keys, where 0 means the key
    ''' is not given. The same two values go to _consultarSQLSelect, so the SQL text and the
    ''' parameters added below must agree. With both keys 0, no parameter is added at all. The
    ''' caller must read and close the reader.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAdministradoraCartao As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As System.Data.Common.DbDataReader Implements IContratoAdministradoraCartaoDAL._consultar
        Dim sSQL As String = ContratoAdministradoraCartaoDALSQL._consultarSQLSelect(CdAdministradoraCartao, CdPessoaUsuaria)
        Dim objCommand As New SqlCommand(sSQL, BDados.Conexao)

        ' A key of 0 adds no @CdAdministradoraCartao parameter, so the SQL built from that same 0
        ' must not refer to it.
        If CdAdministradoraCartao <> 0 Then

            With objCommand
                .Parameters.Add("@CdAdministradoraCartao", SqlDbType.Int)
                .Parameters("@CdAdministradoraCartao").Value = CdAdministradoraCartao
            End With
        End If

        If CdPessoaUsuaria <> 0 Then

            With objCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The reader is handed back open; closing it and the connection is left to the caller
            ' through BDados.
            Dim dataReader As SqlDataReader = objCommand.ExecuteReader()
            _consultar = dataReader
        Catch excecao As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(objCommand, excecao), excecao)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Works like _consultar, but takes the SQL text from _obterSQLSelect and takes both keys as
    ''' required arguments. A 0 key still adds no parameter, so a call with (0, 0) runs the text
    ''' with no parameters.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartao As Integer, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader Implements IContratoAdministradoraCartaoDAL._obter
        Dim sSQL As String = ContratoAdministradoraCartaoDALSQL._obterSQLSelect(CdAdministradoraCartao, CdPessoaUsuaria)
        Dim objCommand As New SqlCommand(sSQL, BDados.Conexao)

        If CdAdministradoraCartao <> 0 Then

            With objCommand
                .Parameters.Add("@CdAdministradoraCartao", SqlDbType.Int)
                .Parameters("@CdAdministradoraCartao").Value = CdAdministradoraCartao
            End With
        End If

        If CdPessoaUsuaria <> 0 Then

            With objCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Dim dataReader As SqlDataReader = objCommand.ExecuteReader()
            _obter = dataReader
        Catch excecao As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(objCommand, excecao), excecao)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ContratoAdministradoraCartaoBO As ContratoAdministradoraCartaoBO) Implements IContratoAdministradoraCartaoDAL._incluir
        With BDados

            Dim objCommand As Common.DbCommand = _consultarComandoIncluir(.Conexao)

            With objCommand

                With ContratoAdministradoraCartaoBO

                    ' The parameter names here use the underscore form (@Cd_...), while the select
                    ' methods use @CdAdministradoraCartao; each set must match the SQL text it is
                    ' run with.
                    If .CdAdministradoraCartao <> 0 Then
                        objCommand.Parameters("@Cd_AdministradoraCartao").Value = .CdAdministradoraCartao
                    Else
                        objCommand.Parameters("@Cd_AdministradoraCartao").Value = Convert.DBNull
                    End If

                    If .CdAgencia <> 0 Then
                        objCommand.Parameters("@Cd_Agencia").Value = .CdAgencia
                    Else
                        objCommand.Parameters("@Cd_Agencia").Value = Convert.DBNull
                    End If

                    If .CdBanco <> 0 Then
                        objCommand.Parameters("@Cd_Banco").Value = .CdBanco
                    Else
                        objCommand.Parameters("@Cd_Banco").Value = Convert.DBNull
                    End If

                    If .CdConta <> 0 Then
                        objCommand.Parameters("@Cd_Conta").Value = .CdConta
                    Else
                        objCommand.Parameters("@Cd_Conta").Value = Convert.DBNull
                    End If

                    If .CdPessoaUsuaria <> 0 Then
                        objCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                    Else
                        objCommand.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                    End If

                    ' IcSincronizado is not zero-tested like the codes: it becomes NULL only when
                    ' it already holds DBNull, and any other value, False included, is sent as
                    ' given.
                    If Not IsDBNull(.IcSincronizado) Then
                        objCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                    Else
                        objCommand.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                    End If

                End With

                Try
                    .ExecuteNonQuery()
                Catch excecao As SqlException
                    Throw New ExecuteSqlException(MergeSqlEParametro(objCommand, excecao), excecao)
                Catch ex As Exception
                    Throw ex
                End Try

            End With
        End With
    End Sub

    ''' <summary>
    ''' Updates one contract row. It fills the six slots from _consultarComandoAtualizar with the
    ''' same mapping as _incluir, where a 0 code becomes NULL, so the keys the update matches on are
    ''' expected to be nonzero.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ContratoAdministradoraCartaoBO As ContratoAdministradoraCartaoBO) Implements IContratoAdministradoraCartaoDAL._alterar
        With BDados

            Dim objCommand As Common.DbCommand = _consultarComandoAtualizar(.Conexao)

            With objCommand

                With ContratoAdministradoraCartaoBO

                    If .CdAdministradoraCartao <> 0 Then
                        objCommand.Parameters("@Cd_AdministradoraCartao").Value = .CdAdministradoraCartao
                    Else
                        objCommand.Parameters("@Cd_AdministradoraCartao").Value = Convert.DBNull
                    End If

                    If .CdAgencia <> 0 Then
                        objCommand.Parameters("@Cd_Agencia").Value = .CdAgencia
                    Else
                        objCommand.Parameters("@Cd_Agencia").Value = Convert.DBNull
                    End If

                    If .CdBanco <> 0 Then
                        objCommand.Parameters("@Cd_Banco").Value = .CdBanco
                    Else
                        objCommand.Parameters("@Cd_Banco").Value = Convert.DBNull
                    End If

                    If .CdConta <> 0 Then
                        objCommand.Parameters("@Cd_Conta").Value = .CdConta
                    Else
                        objCommand.Parameters("@Cd_Conta").Value = Convert.DBNull
                    End If

                    If .CdPessoaUsuaria <> 0 Then
                        objCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                    Else
                        objCommand.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                    End If

                    If Not IsDBNull(.IcSincronizado) Then
                        objCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                    Else
                        objCommand.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                    End If

                End With

                Try
                    .ExecuteNonQuery()
                Catch excecao As SqlException
                    Throw New ExecuteSqlException(MergeSqlEParametro(objCommand, excecao), excecao)
                Catch ex As Exception
                    Throw ex
                End Try

            End With
        End With
    End Sub

    ''' <summary>
    ''' Deletes the row with the given key pair. Unlike the insert and update, the keys are bound as
    ''' they are, so a 0 is sent as 0 and not as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartao As Integer, ByRef CdPessoaUsuaria As Integer) Implements IContratoAdministradoraCartaoDAL._excluir
        With BDados

            ' The two keys passed to _consultarComandoExcluir are not read by it; the values are
            ' bound on the next lines.
            Dim objCommand As Common.DbCommand = _consultarComandoExcluir(.Conexao, CdAdministradoraCartao, CdPessoaUsuaria)

            With objCommand

                .Parameters("@Cd_AdministradoraCartao").Value = CdAdministradoraCartao
                .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
                Try
                    .ExecuteNonQuery()
                Catch excecao As SqlException
                    Throw New ExecuteSqlException(MergeSqlEParametro(objCommand, excecao), excecao)
                Catch ex As Exception
                    Throw ex
                End Try

            End With
        End With
    End Sub

    ''' <summary>
    ''' Returns True when the _existeSQLSelect query yields a non-empty scalar for the given keys.
    ''' As in _consultar, a 0 key adds no parameter.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartao As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IContratoAdministradoraCartaoDAL._existe
        Dim sSQL As String = ContratoAdministradoraCartaoDALSQL._existeSQLSelect(CdAdministradoraCartao, CdPessoaUsuaria)
        Dim objCommand As New SqlCommand(sSQL, BDados.Conexao)

        If CdAdministradoraCartao <> 0 Then

            With objCommand
                .Parameters.Add("@CdAdministradoraCartao", SqlDbType.Int)
                .Parameters("@CdAdministradoraCartao").Value = CdAdministradoraCartao
            End With
        End If

        If CdPessoaUsuaria <> 0 Then

            With objCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Dim ValorRetornado As String

        Try
            ' ExecuteScalar gives Nothing when the query returns no rows. Assigning it to a String
            ' keeps Nothing, which Visual Basic compares as equal to String.Empty, so no rows
            ' gives False.
            ValorRetornado = objCommand.ExecuteScalar()

            If ValorRetornado <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch excecao As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(objCommand, excecao), excecao)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the _consultarSQLSelectIdentificador query with no parameters and returns its single
    ''' scalar, converted implicitly to Integer.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IContratoAdministradoraCartaoDAL._consultarIdentificador
        Dim sSQL As String = ContratoAdministradoraCartaoDALSQL._consultarSQLSelectIdentificador()
        Dim objCommand As New SqlCommand(sSQL, BDados.Conexao)

        Try
            _consultarIdentificador = objCommand.ExecuteScalar()
        Catch excecao As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(objCommand, excecao), excecao)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the integer scalar of the checksum query for the given keys, or 0 when the database
    ''' returns NULL. As elsewhere, a 0 key adds no parameter.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartao As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IContratoAdministradoraCartaoDAL._obterNoCheckSum
        Dim sSQL As String = ContratoAdministradoraCartaoDALSQL._obterNoCheckSumSQLSelect(CdAdministradoraCartao, CdPessoaUsuaria)
        Dim objCommand As New SqlCommand(sSQL, BDados.Conexao)

        If CdAdministradoraCartao <> 0 Then

            With objCommand
                .Parameters.Add("@CdAdministradoraCartao", SqlDbType.Int)
                .Parameters("@CdAdministradoraCartao").Value = CdAdministradoraCartao
            End With
        End If

        If CdPessoaUsuaria <> 0 Then

            With objCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The query runs once to test for DBNull and runs again on the next branch to get the
            ' value, so it executes twice whenever the result is not NULL.
            If IsDBNull(objCommand.ExecuteScalar()) Then
                Return 0
            Else
                Return objCommand.ExecuteScalar()
            End If
        Catch excecao As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(objCommand, excecao), excecao)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the command from _obterComandoCheckSumDeRegistroPAF as a non-query. The business object
    ''' is taken as an argument, but no field of it is bound to the command.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ContratoAdministradoraCartaoBO As ContratoAdministradoraCartaoBO) Implements IContratoAdministradoraCartaoDAL._atualizarCheckSumDeRegistroPAF
        With BDados

            Dim objCommand As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(.Conexao)

            With objCommand

                With ContratoAdministradoraCartaoBO

                End With

                Try
                    .ExecuteNonQuery()
                Catch excecao As SqlException
                    Throw New ExecuteSqlException(MergeSqlEParametro(objCommand, excecao), excecao)
                Catch ex As Exception
                    Throw ex
                End Try

            End With

        End With
    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update from _obterComandoAtualizarCheckSumDeTabelaPAF as a
    ''' non-query, with no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IContratoAdministradoraCartaoDAL._atualizarCheckSumDeTabelaPAF
        With BDados

            Dim objCommand As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)

            With objCommand

                Try
                    .ExecuteNonQuery()
                Catch excecao As SqlException
                    Throw New ExecuteSqlException(MergeSqlEParametro(objCommand, excecao), excecao)
                Catch ex As Exception
                    Throw ex
                End Try

            End With

        End With
    End Sub

    ''' <summary>
    ''' Returns True only when the validation query's scalar equals 0. Any other value gives the
    ''' initial False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IContratoAdministradoraCartaoDAL._validarCheckSumDeTabelaPAF
        Dim sSQL As String = ContratoAdministradoraCartaoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim objCommand As New SqlCommand(sSQL, BDados.Conexao)
        Dim ValorRetornado As Boolean = False

        Try
            ' The scalar is compared with 0 through implicit conversion, so the query is expected
            ' to return a number.
            If objCommand.ExecuteScalar() = 0 Then
                ValorRetornado = True
            End If
            Return ValorRetornado
        Catch excecao As SqlException

            Throw New ExecuteSqlException(MergeSqlEParametro(objCommand, excecao), excecao)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the record-level validation query without binding any field of the business object. It
    ''' returns True when the scalar is 0. Any other value reaches the end of the function, which in
    ''' Visual Basic returns the Boolean default, False.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ContratoAdministradoraCartaoBO As ContratoAdministradoraCartaoBO) As Boolean Implements IContratoAdministradoraCartaoDAL._validarCheckSumDeRegistroPAF
        Dim sSQL As String = ContratoAdministradoraCartaoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim objCommand As New SqlCommand(sSQL, BDados.Conexao)
        With ContratoAdministradoraCartaoBO
        End With

        Try
            If objCommand.ExecuteScalar() = 0 Then
                Return True
            End If
        Catch excecao As SqlException

            Throw New ExecuteSqlException(MergeSqlEParametro(objCommand, excecao), excecao)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds the insert command with one slot per column written by _incluir, but sets no values.
    ''' The fourth argument of each Add maps the slot to its source column name. _incluir looks
    ''' these slots up by name, so renaming one here means changing it there too.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sSQL As String = ContratoAdministradoraCartaoDALSQL._consultarSQLInsert()
        Dim objCommand As New SqlCommand(sSQL, conexao)

        With objCommand
            .Parameters.Add("@Cd_AdministradoraCartao", SqlDbType.Int, 10, "Cd_AdministradoraCartao")
            .Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
            .Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
            .Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            ' @Ic_Sincronizado is the only slot typed as Bit; all the others are Int.
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        End With

        _consultarComandoIncluir = objCommand
    End Function

    ''' <summary>
    ''' Builds the update command with the same six slots as the insert, for _alterar to fill. The
    ''' names must match both _alterar and the text from _consultarSQLUpdate.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sSQL As String = ContratoAdministradoraCartaoDALSQL._consultarSQLUpdate()
        Dim objCommand As New SqlCommand(sSQL, conexao)

        With objCommand
            .Parameters.Add("@Cd_AdministradoraCartao", SqlDbType.Int, 10, "Cd_AdministradoraCartao")
            .Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
            .Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
            .Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        End With

        _consultarComandoAtualizar = objCommand
    End Function

    ''' <summary>
    ''' Builds the delete command with only the two key slots, which _excluir then fills.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdAdministradoraCartao As Integer, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbCommand
        Dim sSQL As String = ContratoAdministradoraCartaoDALSQL._consultarSQLDelete()
        Dim objCommand As New SqlCommand(sSQL, conexao)

        With objCommand
            .Parameters.Add("@Cd_AdministradoraCartao", SqlDbType.Int, 10, "Cd_AdministradoraCartao")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        End With

        _consultarComandoExcluir = objCommand
    End Function

    ''' <summary>
    ''' Wraps the _selectUpDateCheckSumDeRegistroPAFSQL text in a command with no parameters, for
    ''' _atualizarCheckSumDeRegistroPAF to run.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sSQL As String = ContratoAdministradoraCartaoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim objCommand As New SqlCommand(sSQL, conexao)

        _obterComandoCheckSumDeRegistroPAF = objCommand
    End Function

    ''' <summary>
    ''' Wraps the _selectUpDateCheckSumDeTabelaPAFSQL text in a command with no parameters, for
    ''' _atualizarCheckSumDeTabelaPAF to run.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sSQL As String = ContratoAdministradoraCartaoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim objCommand As New SqlCommand(sSQL, conexao)

        _obterComandoAtualizarCheckSumDeTabelaPAF = objCommand
    End Function

End Class
