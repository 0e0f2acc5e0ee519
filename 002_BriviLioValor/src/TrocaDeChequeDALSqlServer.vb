' Reads and writes cheque-exchange records on SQL Server for the ITrocaDeChequeDAL contract. Each
' entry point takes SQL text from TrocaDeChequeDALSQL, builds a SqlCommand on the connection held
' by BancoDeDados, binds Int parameters and runs it. Lookups pass the same key values both to the
' SQL builder and to the binding code, and a key of 0 adds no parameter, so the placeholders in
' the text and the bound parameters must stay in step. Insert, update and delete get their
' commands from the factory functions at the end, which declare every parameter before the caller
' fills in the values. SqlExceptions are rethrown as ExecuteSqlException, with the text built by
' MergeSqlEParametro from the command and the error.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor.ParaString
Imports System.Data.SqlClient
Imports System.Data.Common

Public Class TrocaDeChequeDALSqlServer
Implements ITrocaDeChequeDAL
#Region "Consultar"

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTrocaDeCheque As Integer = 0) As DbDataReader Implements ITrocaDeChequeDAL._consultar
        Dim sql As String = TrocaDeChequeDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdTrocaDeCheque)
        Dim comando As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        ' The names here are @CdPessoaUsuaria and @CdTrocaDeCheque, without underscores. They must
        ' match the placeholders that _consultarSQLSelect writes, not the @Cd_ names used by the
        ' write commands.
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTrocaDeCheque <> 0 Then
            With comando
                .Parameters.Add("@CdTrocaDeCheque", SqlDbType.Int)
                .Parameters("@CdTrocaDeCheque").Value = CdTrocaDeCheque
            End With
        End If

        Try
            Dim dr As SqlDataReader
            ' The command is not disposed here because the reader still depends on it. Closing the
            ' reader is what ends the query.
            dr = comando.ExecuteReader()
            Return dr
        Catch e As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region
#Region "Obter"

    ''' <summary>
    ''' Works like _consultar, but takes the text from _obterSQLSelect and has no optional
    ''' arguments. Zero keys still bind nothing, so the builder decides what the SQL means when a
    ''' key is missing.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTrocaDeCheque As Integer) As DbDataReader Implements ITrocaDeChequeDAL._obter
        Dim sql As String = TrocaDeChequeDALSQL._obterSQLSelect(CdPessoaUsuaria, CdTrocaDeCheque)
        Dim comando As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTrocaDeCheque <> 0 Then
            With comando
                .Parameters.Add("@CdTrocaDeCheque", SqlDbType.Int)
                .Parameters("@CdTrocaDeCheque").Value = CdTrocaDeCheque
            End With
        End If

        Try
            Dim dr As SqlDataReader
            dr = comando.ExecuteReader()
            Return dr
        Catch e As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region
#Region "Incluir"

    ''' <summary>
    ''' Fills the prepared insert command from the business object and runs it. Each value that
    ''' counts as unset becomes a database NULL rather than a literal value.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef TrocaDeChequeBO As TrocaDeChequeBO) Implements ITrocaDeChequeDAL._incluir
        Dim comando As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With TrocaDeChequeBO

            ' The value 0 is the "not set" marker for integer fields. For example, CdTrocaDeCheque
            ' = 0 inserts NULL, and 17 inserts 17. A real value of 0 therefore can never be stored
            ' through this path.
            If (.CdPessoaUsuaria <> 0) Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If (.CdTrocaDeCheque <> 0) Then
                comando.Parameters("@Cd_TrocaDeCheque").Value = .CdTrocaDeCheque
            Else
                comando.Parameters("@Cd_TrocaDeCheque").Value = Convert.DBNull
            End If

            ' Date.MinValue is the "not set" marker for the date, and it is written as NULL.
            If (.DtTrocaDeCheque <> Date.MinValue) Then
                comando.Parameters("@Dt_TrocaDeCheque").Value = .DtTrocaDeCheque
            Else
                comando.Parameters("@Dt_TrocaDeCheque").Value = Convert.DBNull
            End If

            ' IcSincronizado carries DBNull itself when unset, so it is checked with IsDBNull
            ' instead of a sentinel value.
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If (.NoLancamentoCaixaGeral <> 0) Then
                comando.Parameters("@No_LancamentoCaixaGeral").Value = .NoLancamentoCaixaGeral
            Else
                comando.Parameters("@No_LancamentoCaixaGeral").Value = Convert.DBNull
            End If

            If (.NoRecebimentoCheque <> 0) Then
                comando.Parameters("@No_RecebimentoCheque").Value = .NoRecebimentoCheque
            Else
                comando.Parameters("@No_RecebimentoCheque").Value = Convert.DBNull
            End If

        End With

        ' Runs on BDados.Conexao as it is. Any opening of the connection or use of a transaction
        ' has to happen before this call.
        Try
            comando.ExecuteNonQuery()
        Catch e As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region
#Region "Alterar"

    ''' <summary>
    ''' Uses the same mapping from the business object as _incluir, including the 0, Date.MinValue
    ''' and DBNull rules, but against the update command. The key fields are bound the same way, so
    ''' the update SQL must locate the row through them.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef TrocaDeChequeBO As TrocaDeChequeBO) Implements ITrocaDeChequeDAL._alterar
        Dim comando As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With TrocaDeChequeBO

            If (.CdPessoaUsuaria <> 0) Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If (.CdTrocaDeCheque <> 0) Then
                comando.Parameters("@Cd_TrocaDeCheque").Value = .CdTrocaDeCheque
            Else
                comando.Parameters("@Cd_TrocaDeCheque").Value = Convert.DBNull
            End If

            If (.DtTrocaDeCheque <> Date.MinValue) Then
                comando.Parameters("@Dt_TrocaDeCheque").Value = .DtTrocaDeCheque
            Else
                comando.Parameters("@Dt_TrocaDeCheque").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If (.NoLancamentoCaixaGeral <> 0) Then
                comando.Parameters("@No_LancamentoCaixaGeral").Value = .NoLancamentoCaixaGeral
            Else
                comando.Parameters("@No_LancamentoCaixaGeral").Value = Convert.DBNull
            End If

            If (.NoRecebimentoCheque <> 0) Then
                comando.Parameters("@No_RecebimentoCheque").Value = .NoRecebimentoCheque
            Else
                comando.Parameters("@No_RecebimentoCheque").Value = Convert.DBNull
            End If

        End With

        Try
            comando.ExecuteNonQuery()
        Catch e As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region
#Region "Excluir"

    ''' <summary>
    ''' The factory declares both key parameters, and their values are assigned here.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTrocaDeCheque As Integer) Implements ITrocaDeChequeDAL._excluir
        Dim comando As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdTrocaDeCheque)

        ' Unlike the lookups, the keys are bound without checking for 0, so a zero key is sent as
        ' the number 0 and not as NULL.
        comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        comando.Parameters("@Cd_TrocaDeCheque").Value = CdTrocaDeCheque

        Try
            comando.ExecuteNonQuery()
        Catch e As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region
#Region "Existe"

    ''' <summary>
    ''' Reports whether the existence query returns a value for the given keys, using the same
    ''' conditional binding as the lookups.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTrocaDeCheque As Integer) As Boolean Implements ITrocaDeChequeDAL._existe
        Dim sql As String = TrocaDeChequeDALSQL._existeSQLSelect(CdPessoaUsuaria, CdTrocaDeCheque)
        Dim comando As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTrocaDeCheque <> 0 Then
            With comando
                .Parameters.Add("@CdTrocaDeCheque", SqlDbType.Int)
                .Parameters("@CdTrocaDeCheque").Value = CdTrocaDeCheque
            End With
        End If

        Try
            ' When no row comes back, ExecuteScalar returns Nothing. The VB = operator treats a
            ' Nothing string as equal to String.Empty, so the result is False. Any non-empty first
            ' column gives True.
            Dim resultado As String = CType(comando.ExecuteScalar(), String)
            If resultado = String.Empty Then
                Return False
            Else
                Return True
            End If
        Catch e As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the text from _consultarSQLSelectIdentificador with no parameters and returns its
    ''' scalar as an Integer.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITrocaDeChequeDAL._consultarIdentificador
        Dim sql As String = TrocaDeChequeDALSQL._consultarSQLSelectIdentificador()
        Dim comando As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        Try
            ' CType turns a Nothing result into 0, so an empty result set returns 0 here.
            Return CType(comando.ExecuteScalar(), Integer)
        Catch e As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region
#Region "ObterNoCheckSum"
    ''' <summary>
    ''' Returns the checksum scalar for the given keys, with the same conditional binding as the
    ''' other lookups.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTrocaDeCheque As Integer) As Integer Implements ITrocaDeChequeDAL._obterNoCheckSum
        Dim sql As String = TrocaDeChequeDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdTrocaDeCheque)
        Dim comando As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTrocaDeCheque <> 0 Then
            With comando
                .Parameters.Add("@CdTrocaDeCheque", SqlDbType.Int)
                .Parameters("@CdTrocaDeCheque").Value = CdTrocaDeCheque
            End With
        End If

        Try
            ' A NULL checksum returns Nothing. For an Integer function that is 0, so callers
            ' cannot tell NULL apart from a real checksum of 0.
            If IsDBNull(comando.ExecuteScalar()) Then
                Return Nothing
            Else
                Return CType(comando.ExecuteScalar(), Integer)
            End If
        Catch e As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region
#Region "Comandos"

    ''' <summary>
    ''' Builds the insert command with all six parameters declared but no values. _incluir must
    ''' assign every one before the command runs.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = TrocaDeChequeDALSQL._consultarSQLInsert()

        Dim comando As New SqlCommand(sql, CType(conexao, SqlConnection))

        With comando
            ' The fourth argument sets SourceColumn, which only matters to a data adapter. Here
            ' every value is assigned directly by the caller.
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_TrocaDeCheque", SqlDbType.Int, 10, "Cd_TrocaDeCheque")
            .Parameters.Add("@Dt_TrocaDeCheque", SqlDbType.DateTime, 10, "Dt_TrocaDeCheque")
            ' Ic_Sincronizado is the only text parameter, declared as VarChar with size 18.
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.VarChar, 18, "Ic_Sincronizado")
            .Parameters.Add("@No_LancamentoCaixaGeral", SqlDbType.Int, 10, "No_LancamentoCaixaGeral")
            .Parameters.Add("@No_RecebimentoCheque", SqlDbType.Int, 10, "No_RecebimentoCheque")
        End With

        Return comando
    End Function
    ''' <summary>
    ''' Declares the same six parameters as the insert command, so _alterar can use the same
    ''' assignment code.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = TrocaDeChequeDALSQL._consultarSQLUpdate()

        Dim comando As New SqlCommand(sql, CType(conexao, SqlConnection))

        With comando
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_TrocaDeCheque", SqlDbType.Int, 10, "Cd_TrocaDeCheque")
            .Parameters.Add("@Dt_TrocaDeCheque", SqlDbType.DateTime, 10, "Dt_TrocaDeCheque")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.VarChar, 18, "Ic_Sincronizado")
            .Parameters.Add("@No_LancamentoCaixaGeral", SqlDbType.Int, 10, "No_LancamentoCaixaGeral")
            .Parameters.Add("@No_RecebimentoCheque", SqlDbType.Int, 10, "No_RecebimentoCheque")
        End With

        Return comando
    End Function
    ''' <summary>
    ''' Declares only the two key parameters. The key arguments are not read here, because _excluir
    ''' assigns the values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdTrocaDeCheque As Integer) As DbCommand
        Dim sql As String = TrocaDeChequeDALSQL._consultarSQLDelete()

        Dim comando As New SqlCommand(sql, CType(conexao, SqlConnection))

        With comando
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_TrocaDeCheque", SqlDbType.Int, 10, "Cd_TrocaDeCheque")
        End With

        Return comando
    End Function

#End Region

End Class
