' Runs SQL Server reads and writes for rows identified by four integer keys (file, lot, user and
' record number). Each method takes its SQL text from RegistroLoteArquivoCNAB240DALSQL and runs it
' on the connection held by the BancoDeDados argument. The read methods pass the key values to
' that SQL builder and then bind an Int parameter only for each key that is nonzero, so the text
' and the bound parameters must agree. The write methods get a command with every parameter
' already declared from a _consultarComando helper, fill in the values, then call ExecuteNonQuery.
' A SqlException raised while running a command is rethrown as ExecuteSqlException, and no method
' here opens, closes or disposes the connection, so its lifetime stays with the caller.
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Conversor
''' <summary>
''' Implements IRegistroLoteArquivoCNAB240DAL through Private members, so callers reach these
''' methods only through that interface, never through this class's own type.
''' </summary>
Public Class RegistroLoteArquivoCNAB240DALSqlServer
    Implements IRegistroLoteArquivoCNAB240DAL

#Region "Funções"
    ''' <summary>
    ''' Returns an open SqlDataReader over the rows that match whichever keys are nonzero. A key
    ''' left at its default of 0 counts as absent. The caller owns the reader and must close it
    ''' before this connection can run another command, unless the connection allows multiple active
    ''' result sets.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdArquivoCNAB240 As Int32 = Nothing, Optional ByVal CdLoteArquivoCNAB240 As Int32 = Nothing, Optional ByVal CdPessoaUsuaria As Int32 = Nothing, Optional ByVal NoRegistroLoteArquivoCNAB240 As Int32 = Nothing) As System.Data.Common.DbDataReader Implements IRegistroLoteArquivoCNAB240DAL._consultar
        ' The same four values go to the SQL builder and to the parameter checks below, so the
        ' filters in the text and the parameters bound here stay in step.
        Dim SQL As String = RegistroLoteArquivoCNAB240DALSQL._consultarSQLSelect(CdArquivoCNAB240, CdLoteArquivoCNAB240, CdPessoaUsuaria, NoRegistroLoteArquivoCNAB240)
        Dim SQLCommand As New SqlCommand(SQL, BDados.Conexao)

        'Qualquer Chave
        If CdArquivoCNAB240 <> Nothing Then
            With SQLCommand
                .Parameters.Add("@CdArquivoCNAB240", SqlDbType.Int)
                .Parameters("@CdArquivoCNAB240").Value = CdArquivoCNAB240
            End With
        End If

        'Qualquer Chave
        If CdLoteArquivoCNAB240 <> Nothing Then
            With SQLCommand
                .Parameters.Add("@CdLoteArquivoCNAB240", SqlDbType.Int)
                .Parameters("@CdLoteArquivoCNAB240").Value = CdLoteArquivoCNAB240
            End With
        End If

        'Qualquer Chave
        If CdPessoaUsuaria <> Nothing Then
            With SQLCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        'Qualquer Chave
        If NoRegistroLoteArquivoCNAB240 <> Nothing Then
            With SQLCommand
                .Parameters.Add("@NoRegistroLoteArquivoCNAB240", SqlDbType.Int)
                .Parameters("@NoRegistroLoteArquivoCNAB240").Value = NoRegistroLoteArquivoCNAB240
            End With
        End If

        ' The reader is handed back unread, so any errors raised later while the caller reads rows
        ' happen outside this Try.
        Try
            Dim SQLDataReader As SqlDataReader
            SQLDataReader = SQLCommand.ExecuteReader()
            Return SQLDataReader
        Catch SQLException As SqlException
            ' Only SqlException is wrapped. The wrapper's message comes from MergeSqlEParametro,
            ' which receives both the command (with its bound parameters) and the error, and the
            ' original exception is kept as the inner exception.
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(SQLCommand, SQLException), SQLException)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Works like _consultar, with SQL from _obterSQLSelect, and returns an open reader that the
    ''' caller must close. The keys are ByRef but are never assigned here, so the caller's variables
    ''' are left unchanged.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdArquivoCNAB240 As Int32, ByRef CdLoteArquivoCNAB240 As Int32, ByRef CdPessoaUsuaria As Int32, ByRef NoRegistroLoteArquivoCNAB240 As Int32) As System.Data.Common.DbDataReader Implements IRegistroLoteArquivoCNAB240DAL._obter
        Dim SQL As String = RegistroLoteArquivoCNAB240DALSQL._obterSQLSelect(CdArquivoCNAB240, CdLoteArquivoCNAB240, CdPessoaUsuaria, NoRegistroLoteArquivoCNAB240)
        Dim SQLCommand As New SqlCommand(SQL, BDados.Conexao)

        'Qualquer Chave
        If CdArquivoCNAB240 <> Nothing Then
            With SQLCommand
                .Parameters.Add("@CdArquivoCNAB240", SqlDbType.Int)
                .Parameters("@CdArquivoCNAB240").Value = CdArquivoCNAB240
            End With
        End If

        'Qualquer Chave
        If CdLoteArquivoCNAB240 <> Nothing Then
            With SQLCommand
                .Parameters.Add("@CdLoteArquivoCNAB240", SqlDbType.Int)
                .Parameters("@CdLoteArquivoCNAB240").Value = CdLoteArquivoCNAB240
            End With
        End If

        'Qualquer Chave
        If CdPessoaUsuaria <> Nothing Then
            With SQLCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        'Qualquer Chave
        If NoRegistroLoteArquivoCNAB240 <> Nothing Then
            With SQLCommand
                .Parameters.Add("@NoRegistroLoteArquivoCNAB240", SqlDbType.Int)
                .Parameters("@NoRegistroLoteArquivoCNAB240").Value = NoRegistroLoteArquivoCNAB240
            End With
        End If

        Try
            Dim SQLDataReader As SqlDataReader
            SQLDataReader = SQLCommand.ExecuteReader()
            Return SQLDataReader
        Catch SQLException As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(SQLCommand, SQLException), SQLException)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Inserts one row built from the business object. Values are bound by parameter name, so every
    ''' name set here must have been declared by _consultarComandoIncluir; looking up an undeclared
    ''' name in Parameters throws IndexOutOfRangeException.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef RegistroLoteArquivoCNAB240BO As RegistroLoteArquivoCNAB240BO) Implements IRegistroLoteArquivoCNAB240DAL._incluir
        ' BDados.Conexao is passed on as a DbConnection and handed to the SqlCommand constructor,
        ' so it must really be a SqlConnection at run time or the conversion fails.
        Dim SQLCommand As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With SQLCommand
            ' Inside this inner With, a leading dot refers to the business object, which is why
            ' the command is named in full on each assignment. After End With, the dot refers to
            ' the command again.
            With RegistroLoteArquivoCNAB240BO
                ' Fields checked with IsDBNull are sent as NULL only when they hold DBNull.Value
                ' itself; any other value, including 0, is sent as it is.
                If Not IsDBNull(.CdAgencia) Then
                    SQLCommand.Parameters("@Cd_Agencia").Value = .CdAgencia
                Else
                    SQLCommand.Parameters("@Cd_Agencia").Value = Convert.DBNull
                End If
                ' Fields checked with <> Nothing are compared with their type's default value, so
                ' a default value is stored as NULL. For example, CdArquivoCNAB240 = 0 binds
                ' DBNull, while 12 binds 12.
                If .CdArquivoCNAB240 <> Nothing Then
                    SQLCommand.Parameters("@Cd_ArquivoCNAB240").Value = .CdArquivoCNAB240
                Else
                    SQLCommand.Parameters("@Cd_ArquivoCNAB240").Value = Convert.DBNull
                End If
                If .CdBanco <> Nothing Then
                    SQLCommand.Parameters("@Cd_Banco").Value = .CdBanco
                Else
                    SQLCommand.Parameters("@Cd_Banco").Value = Convert.DBNull
                End If
                If Not IsDBNull(.CdConta) Then
                    SQLCommand.Parameters("@Cd_Conta").Value = .CdConta
                Else
                    SQLCommand.Parameters("@Cd_Conta").Value = Convert.DBNull
                End If
                If .CdLoteArquivoCNAB240 <> Nothing Then
                    SQLCommand.Parameters("@Cd_LoteArquivoCNAB240").Value = .CdLoteArquivoCNAB240
                Else
                    SQLCommand.Parameters("@Cd_LoteArquivoCNAB240").Value = Convert.DBNull
                End If
                If .CdPessoa <> Nothing Then
                    SQLCommand.Parameters("@Cd_Pessoa").Value = .CdPessoa
                Else
                    SQLCommand.Parameters("@Cd_Pessoa").Value = Convert.DBNull
                End If
                If .CdPessoaUsuaria <> Nothing Then
                    SQLCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    SQLCommand.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
                ' For a date, Nothing is the DateTime default (midnight of 1 January of year 1),
                ' so an unset payment date is written as NULL instead of a value outside the range
                ' of SQL DateTime.
                If .DtPagamento <> Nothing Then
                    SQLCommand.Parameters("@Dt_Pagamento").Value = .DtPagamento
                Else
                    SQLCommand.Parameters("@Dt_Pagamento").Value = Convert.DBNull
                End If
                ' The check-digit fields are strings, and only a null reference becomes NULL. The
                ' declared size of 1 means SqlClient truncates a longer string to its first
                ' character.
                If .DvAgencia IsNot Nothing Then
                    SQLCommand.Parameters("@Dv_Agencia").Value = .DvAgencia
                Else
                    SQLCommand.Parameters("@Dv_Agencia").Value = Convert.DBNull
                End If
                If .DvAgenciaConta IsNot Nothing Then
                    SQLCommand.Parameters("@Dv_AgenciaConta").Value = .DvAgenciaConta
                Else
                    SQLCommand.Parameters("@Dv_AgenciaConta").Value = Convert.DBNull
                End If
                If .DvConta IsNot Nothing Then
                    SQLCommand.Parameters("@Dv_Conta").Value = .DvConta
                Else
                    SQLCommand.Parameters("@Dv_Conta").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcSincronizado) Then
                    SQLCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    SQLCommand.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoBDFezAtualizacao) Then
                    SQLCommand.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
                Else
                    SQLCommand.Parameters("@No_BDFezAtualizacao").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoCamaraCentralizadora) Then
                    SQLCommand.Parameters("@No_CamaraCentralizadora").Value = .NoCamaraCentralizadora
                Else
                    SQLCommand.Parameters("@No_CamaraCentralizadora").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoFinalidade) Then
                    SQLCommand.Parameters("@No_Finalidade").Value = .NoFinalidade
                Else
                    SQLCommand.Parameters("@No_Finalidade").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoModoAviso) Then
                    SQLCommand.Parameters("@No_ModoAviso").Value = .NoModoAviso
                Else
                    SQLCommand.Parameters("@No_ModoAviso").Value = Convert.DBNull
                End If
                If .NoRegistroLoteArquivoCNAB240 <> Nothing Then
                    SQLCommand.Parameters("@No_RegistroLoteArquivoCNAB240").Value = .NoRegistroLoteArquivoCNAB240
                Else
                    SQLCommand.Parameters("@No_RegistroLoteArquivoCNAB240").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlPagamento) Then
                    SQLCommand.Parameters("@Vl_Pagamento").Value = .VlPagamento
                Else
                    SQLCommand.Parameters("@Vl_Pagamento").Value = Convert.DBNull
                End If
            End With
            ' The value returned by ExecuteNonQuery is not read, so the row count is never
            ' checked. Any exception that is not a SqlException is rethrown as it is.
            Try
                .ExecuteNonQuery()
            Catch SQLException As SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(SQLCommand, SQLException), SQLException)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Updates a row using the same field-to-parameter rules as _incluir, including NULL for key
    ''' fields left at 0. Which columns the text uses to locate the row is decided by
    ''' _consultarSQLUpdate. No error is raised when no row matches, because the affected-row count
    ''' is not read.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef RegistroLoteArquivoCNAB240BO As RegistroLoteArquivoCNAB240BO) Implements IRegistroLoteArquivoCNAB240DAL._alterar
        ' Gets a new command with all 18 parameters declared. The names filled below must match
        ' _consultarComandoAtualizar exactly.
        Dim SQLCommand As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With SQLCommand
            With RegistroLoteArquivoCNAB240BO
                If Not IsDBNull(.CdAgencia) Then
                    SQLCommand.Parameters("@Cd_Agencia").Value = .CdAgencia
                Else
                    SQLCommand.Parameters("@Cd_Agencia").Value = Convert.DBNull
                End If
                ' The keys follow the same zero-means-NULL rule here as in _incluir, so a zero key
                ' binds DBNull.
                If .CdArquivoCNAB240 <> Nothing Then
                    SQLCommand.Parameters("@Cd_ArquivoCNAB240").Value = .CdArquivoCNAB240
                Else
                    SQLCommand.Parameters("@Cd_ArquivoCNAB240").Value = Convert.DBNull
                End If
                If .CdBanco <> Nothing Then
                    SQLCommand.Parameters("@Cd_Banco").Value = .CdBanco
                Else
                    SQLCommand.Parameters("@Cd_Banco").Value = Convert.DBNull
                End If
                If Not IsDBNull(.CdConta) Then
                    SQLCommand.Parameters("@Cd_Conta").Value = .CdConta
                Else
                    SQLCommand.Parameters("@Cd_Conta").Value = Convert.DBNull
                End If
                If .CdLoteArquivoCNAB240 <> Nothing Then
                    SQLCommand.Parameters("@Cd_LoteArquivoCNAB240").Value = .CdLoteArquivoCNAB240
                Else
                    SQLCommand.Parameters("@Cd_LoteArquivoCNAB240").Value = Convert.DBNull
                End If
                If .CdPessoa <> Nothing Then
                    SQLCommand.Parameters("@Cd_Pessoa").Value = .CdPessoa
                Else
                    SQLCommand.Parameters("@Cd_Pessoa").Value = Convert.DBNull
                End If
                If .CdPessoaUsuaria <> Nothing Then
                    SQLCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    SQLCommand.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
                If .DtPagamento <> Nothing Then
                    SQLCommand.Parameters("@Dt_Pagamento").Value = .DtPagamento
                Else
                    SQLCommand.Parameters("@Dt_Pagamento").Value = Convert.DBNull
                End If
                If .DvAgencia IsNot Nothing Then
                    SQLCommand.Parameters("@Dv_Agencia").Value = .DvAgencia
                Else
                    SQLCommand.Parameters("@Dv_Agencia").Value = Convert.DBNull
                End If
                If .DvAgenciaConta IsNot Nothing Then
                    SQLCommand.Parameters("@Dv_AgenciaConta").Value = .DvAgenciaConta
                Else
                    SQLCommand.Parameters("@Dv_AgenciaConta").Value = Convert.DBNull
                End If
                If .DvConta IsNot Nothing Then
                    SQLCommand.Parameters("@Dv_Conta").Value = .DvConta
                Else
                    SQLCommand.Parameters("@Dv_Conta").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcSincronizado) Then
                    SQLCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    SQLCommand.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoBDFezAtualizacao) Then
                    SQLCommand.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
                Else
                    SQLCommand.Parameters("@No_BDFezAtualizacao").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoCamaraCentralizadora) Then
                    SQLCommand.Parameters("@No_CamaraCentralizadora").Value = .NoCamaraCentralizadora
                Else
                    SQLCommand.Parameters("@No_CamaraCentralizadora").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoFinalidade) Then
                    SQLCommand.Parameters("@No_Finalidade").Value = .NoFinalidade
                Else
                    SQLCommand.Parameters("@No_Finalidade").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoModoAviso) Then
                    SQLCommand.Parameters("@No_ModoAviso").Value = .NoModoAviso
                Else
                    SQLCommand.Parameters("@No_ModoAviso").Value = Convert.DBNull
                End If
                If .NoRegistroLoteArquivoCNAB240 <> Nothing Then
                    SQLCommand.Parameters("@No_RegistroLoteArquivoCNAB240").Value = .NoRegistroLoteArquivoCNAB240
                Else
                    SQLCommand.Parameters("@No_RegistroLoteArquivoCNAB240").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlPagamento) Then
                    SQLCommand.Parameters("@Vl_Pagamento").Value = .VlPagamento
                Else
                    SQLCommand.Parameters("@Vl_Pagamento").Value = Convert.DBNull
                End If
            End With
            ' ExecuteNonQuery runs the UPDATE once. A constraint or conversion error arrives as
            ' SqlException and is wrapped together with the bound values.
            Try
                .ExecuteNonQuery()
            Catch SQLException As SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(SQLCommand, SQLException), SQLException)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Deletes by the four keys. Unlike the read methods, each key is bound even when it is 0, so a
    ''' zero key is sent as the value 0 instead of being dropped or turned into NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdArquivoCNAB240 As Int32, ByRef CdLoteArquivoCNAB240 As Int32, ByRef CdPessoaUsuaria As Int32, ByRef NoRegistroLoteArquivoCNAB240 As Int32) Implements IRegistroLoteArquivoCNAB240DAL._excluir
        ' The helper only declares the four parameters; their values are set by the assignments
        ' that follow.
        Dim SQLCommand As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdArquivoCNAB240, CdLoteArquivoCNAB240, CdPessoaUsuaria, NoRegistroLoteArquivoCNAB240)
        With SQLCommand
            ' The names here use underscores (@Cd_ArquivoCNAB240), which differs from the read
            ' methods (@CdArquivoCNAB240), so they must match the text that _consultarSQLDelete
            ' produces.
            .Parameters("@Cd_ArquivoCNAB240").Value = CdArquivoCNAB240
            .Parameters("@Cd_LoteArquivoCNAB240").Value = CdLoteArquivoCNAB240
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@No_RegistroLoteArquivoCNAB240").Value = NoRegistroLoteArquivoCNAB240

            ' Whether zero, one or many rows were removed is not reported to the caller.
            Try
                .ExecuteNonQuery()
            Catch SQLException As SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(SQLCommand, SQLException), SQLException)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Reports whether the existence query returns a non-empty first value, binding only the
    ''' nonzero keys in the same way as _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdArquivoCNAB240 As Int32, ByRef CdLoteArquivoCNAB240 As Int32, ByRef CdPessoaUsuaria As Int32, ByRef NoRegistroLoteArquivoCNAB240 As Int32) As Boolean Implements IRegistroLoteArquivoCNAB240DAL._existe
        Dim SQL As String = RegistroLoteArquivoCNAB240DALSQL._existeSQLSelect(CdArquivoCNAB240, CdLoteArquivoCNAB240, CdPessoaUsuaria, NoRegistroLoteArquivoCNAB240)
        Dim SQLCommand As New SqlCommand(SQL, BDados.Conexao)
        ' Declared as String, so the scalar result is converted to text before it is tested.
        Dim Existe As String

        'Qualquer Chave
        If CdArquivoCNAB240 <> Nothing Then
            With SQLCommand
                .Parameters.Add("@CdArquivoCNAB240", SqlDbType.Int)
                .Parameters("@CdArquivoCNAB240").Value = CdArquivoCNAB240
            End With
        End If

        'Qualquer Chave
        If CdLoteArquivoCNAB240 <> Nothing Then
            With SQLCommand
                .Parameters.Add("@CdLoteArquivoCNAB240", SqlDbType.Int)
                .Parameters("@CdLoteArquivoCNAB240").Value = CdLoteArquivoCNAB240
            End With
        End If

        'Qualquer Chave
        If CdPessoaUsuaria <> Nothing Then
            With SQLCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        'Qualquer Chave
        If NoRegistroLoteArquivoCNAB240 <> Nothing Then
            With SQLCommand
                .Parameters.Add("@NoRegistroLoteArquivoCNAB240", SqlDbType.Int)
                .Parameters("@NoRegistroLoteArquivoCNAB240").Value = NoRegistroLoteArquivoCNAB240
            End With
        End If

        Try
            ' ExecuteScalar reads only the first column of the first row. With no row it returns
            ' Nothing, and a Visual Basic string comparison treats Nothing like String.Empty, so
            ' the test below gives False.
            Existe = SQLCommand.ExecuteScalar()
            ' Any non-empty text counts as found, whatever the value. For example, a scalar of 1
            ' becomes "1" and returns True.
            If Existe <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch SQLException As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(SQLCommand, SQLException), SQLException)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs a parameterless query and returns its first column of the first row, converted to
    ''' Int32.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IRegistroLoteArquivoCNAB240DAL._consultarIdentificador
        Dim SQL As String = RegistroLoteArquivoCNAB240DALSQL._consultarSQLSelectIdentificador()
        Dim SQLCommand As New SqlCommand(SQL, BDados.Conexao)

        Try
            ' The Object from ExecuteScalar is converted to Int32 on return, so an empty result
            ' (Nothing) comes back as 0.
            Return SQLCommand.ExecuteScalar()
        Catch SQLException As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(SQLCommand, SQLException), SQLException)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an integer read by the query from _obterNoCheckSumSQLSelect for the given keys,
    ''' binding only the nonzero keys as the other read methods do.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdArquivoCNAB240 As Int32, ByRef CdLoteArquivoCNAB240 As Int32, ByRef CdPessoaUsuaria As Int32, ByRef NoRegistroLoteArquivoCNAB240 As Int32) As Int32 Implements IRegistroLoteArquivoCNAB240DAL._obterNoCheckSum
        Dim SQL As String = RegistroLoteArquivoCNAB240DALSQL._obterNoCheckSumSQLSelect(CdArquivoCNAB240, CdLoteArquivoCNAB240, CdPessoaUsuaria, NoRegistroLoteArquivoCNAB240)
        Dim SQLCommand As New SqlCommand(SQL, BDados.Conexao)

        'Qualquer Chave
        If CdArquivoCNAB240 <> Nothing Then
            With SQLCommand
                .Parameters.Add("@CdArquivoCNAB240", SqlDbType.Int)
                .Parameters("@CdArquivoCNAB240").Value = CdArquivoCNAB240
            End With
        End If

        'Qualquer Chave
        If CdLoteArquivoCNAB240 <> Nothing Then
            With SQLCommand
                .Parameters.Add("@CdLoteArquivoCNAB240", SqlDbType.Int)
                .Parameters("@CdLoteArquivoCNAB240").Value = CdLoteArquivoCNAB240
            End With
        End If

        'Qualquer Chave
        If CdPessoaUsuaria <> Nothing Then
            With SQLCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        'Qualquer Chave
        If NoRegistroLoteArquivoCNAB240 <> Nothing Then
            With SQLCommand
                .Parameters.Add("@NoRegistroLoteArquivoCNAB240", SqlDbType.Int)
                .Parameters("@NoRegistroLoteArquivoCNAB240").Value = NoRegistroLoteArquivoCNAB240
            End With
        End If

        Try
            ' The first execution only tests for a database NULL, which is then reported as
            ' Nothing, that is 0 for Int32.
            If IsDBNull(SQLCommand.ExecuteScalar()) Then
                Return Nothing
            Else
                ' The query runs a second time to get the value that is returned. With no row, the
                ' first call yields Nothing rather than DBNull, so this branch runs and Nothing
                ' converts to 0.
                Return SQLCommand.ExecuteScalar()
            End If
        Catch SQLException As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(SQLCommand, SQLException), SQLException)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds the INSERT command with one parameter per column. The column names are set as source
    ''' columns, and the values are left for _incluir to fill.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = RegistroLoteArquivoCNAB240DALSQL._consultarSQLInsert()
        ' Narrowing conversion: the DbConnection is used where a SqlConnection is expected.
        Dim SQLCommand As New SqlCommand(SQL, conexao)

        With SQLCommand
            ' For fixed-length types such as Int, DateTime and Bit, the size argument has no
            ' effect on the value sent, so 10 or 6 here limit nothing.
            .Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
            .Parameters.Add("@Cd_ArquivoCNAB240", SqlDbType.Int, 10, "Cd_ArquivoCNAB240")
            .Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
            .Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")
            .Parameters.Add("@Cd_LoteArquivoCNAB240", SqlDbType.Int, 10, "Cd_LoteArquivoCNAB240")
            .Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Dt_Pagamento", SqlDbType.DateTime, 10, "Dt_Pagamento")
            ' A size of 1 caps each check-digit parameter at one character. Widening the column
            ' would also need this size raised.
            .Parameters.Add("@Dv_Agencia", SqlDbType.VarChar, 1, "Dv_Agencia")
            .Parameters.Add("@Dv_AgenciaConta", SqlDbType.VarChar, 1, "Dv_AgenciaConta")
            .Parameters.Add("@Dv_Conta", SqlDbType.VarChar, 1, "Dv_Conta")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
            .Parameters.Add("@No_CamaraCentralizadora", SqlDbType.Int, 10, "No_CamaraCentralizadora")
            .Parameters.Add("@No_Finalidade", SqlDbType.Int, 10, "No_Finalidade")
            .Parameters.Add("@No_ModoAviso", SqlDbType.Int, 10, "No_ModoAviso")
            .Parameters.Add("@No_RegistroLoteArquivoCNAB240", SqlDbType.Int, 10, "No_RegistroLoteArquivoCNAB240")
            ' Size 15 is given, but precision and scale are not set, so SqlClient takes them from
            ' the decimal value itself.
            .Parameters.Add("@Vl_Pagamento", SqlDbType.Decimal, 15, "Vl_Pagamento")
        End With

        Return SQLCommand
    End Function

    ''' <summary>
    ''' Declares the same 18 parameters as _consultarComandoIncluir, with SQL from
    ''' _consultarSQLUpdate. A column added to one list must be added to both and to _incluir and
    ''' _alterar.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = RegistroLoteArquivoCNAB240DALSQL._consultarSQLUpdate()
        Dim SQLCommand As New SqlCommand(SQL, conexao)

        With SQLCommand
            .Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
            .Parameters.Add("@Cd_ArquivoCNAB240", SqlDbType.Int, 10, "Cd_ArquivoCNAB240")
            .Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
            .Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")
            .Parameters.Add("@Cd_LoteArquivoCNAB240", SqlDbType.Int, 10, "Cd_LoteArquivoCNAB240")
            .Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Dt_Pagamento", SqlDbType.DateTime, 10, "Dt_Pagamento")
            .Parameters.Add("@Dv_Agencia", SqlDbType.VarChar, 1, "Dv_Agencia")
            .Parameters.Add("@Dv_AgenciaConta", SqlDbType.VarChar, 1, "Dv_AgenciaConta")
            .Parameters.Add("@Dv_Conta", SqlDbType.VarChar, 1, "Dv_Conta")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
            .Parameters.Add("@No_CamaraCentralizadora", SqlDbType.Int, 10, "No_CamaraCentralizadora")
            .Parameters.Add("@No_Finalidade", SqlDbType.Int, 10, "No_Finalidade")
            .Parameters.Add("@No_ModoAviso", SqlDbType.Int, 10, "No_ModoAviso")
            .Parameters.Add("@No_RegistroLoteArquivoCNAB240", SqlDbType.Int, 10, "No_RegistroLoteArquivoCNAB240")
            .Parameters.Add("@Vl_Pagamento", SqlDbType.Decimal, 15, "Vl_Pagamento")
        End With

        Return SQLCommand
    End Function

    ''' <summary>
    ''' The four key arguments are accepted but not read; only the parameter declarations are built
    ''' here, and _excluir assigns the values.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdArquivoCNAB240 As Int32, ByRef CdLoteArquivoCNAB240 As Int32, ByRef CdPessoaUsuaria As Int32, ByRef NoRegistroLoteArquivoCNAB240 As Int32) As DbCommand
        Dim SQL As String = RegistroLoteArquivoCNAB240DALSQL._consultarSQLDelete()
        Dim SQLCommand As New SqlCommand(SQL, conexao)

        With SQLCommand
            ' These names and types must match both the DELETE text and the assignments in
            ' _excluir.
            .Parameters.Add("@Cd_ArquivoCNAB240", SqlDbType.Int, 10, "Cd_ArquivoCNAB240")
            .Parameters.Add("@Cd_LoteArquivoCNAB240", SqlDbType.Int, 10, "Cd_LoteArquivoCNAB240")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@No_RegistroLoteArquivoCNAB240", SqlDbType.Int, 10, "No_RegistroLoteArquivoCNAB240")
        End With

        Return SQLCommand
    End Function

#End Region

End Class
