' Reads and writes cash-flow entry types in SQL Server. Each method gets its statement text from
' TipoLancamentoFluxoCaixaDALSQL, builds a SqlCommand on the open connection held by the caller's
' BancoDeDados, binds parameters and runs it. The read methods bind only the filters that are
' nonzero or non-blank. The insert, update and delete methods get a command whose parameters are
' all declared up front by a private builder, then fill in the values. A SqlException from any
' method surfaces as an ExecuteSqlException whose message merges the command and the error.
' Returned readers are not closed here, so the caller must close them.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Conversor

Public Class TipoLancamentoFluxoCaixaDALSqlServer
    Implements ITipoLancamentoFluxoCaixaDAL

    ''' <summary>
    ''' Zero or a blank description means "no filter". The SQL builder gets the same four arguments
    ''' so its placeholders match exactly the parameters bound below. A placeholder without a bound
    ''' value makes SQL Server reject the statement.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdContaGerencial As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoLancamentoFluxoCaixa As Integer = 0, Optional ByVal DsTipoLancamentoFluxoCaixa As String = "") As DbDataReader Implements ITipoLancamentoFluxoCaixaDAL._consultar
        Dim mysql As String
        Dim meucomando As SqlCommand

        mysql = TipoLancamentoFluxoCaixaDALSQL._consultarSQLSelect(CdContaGerencial, CdPessoaUsuaria, CdTipoLancamentoFluxoCaixa, DsTipoLancamentoFluxoCaixa)
        meucomando = New SqlCommand(mysql, CType(BDados.Conexao, SqlConnection))

        If CdContaGerencial <> 0 Then
            With meucomando
                .Parameters.Add("@CdContaGerencial", SqlDbType.Int)
                .Parameters("@CdContaGerencial").Value = CdContaGerencial
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With meucomando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoLancamentoFluxoCaixa <> 0 Then
            With meucomando
                .Parameters.Add("@CdTipoLancamentoFluxoCaixa", SqlDbType.Int)
                .Parameters("@CdTipoLancamentoFluxoCaixa").Value = CdTipoLancamentoFluxoCaixa
            End With
        End If
        ' The blank test trims the description, but the value bound is untrimmed. A search for "
        ' caixa " therefore keeps its spaces. VarChar with no size takes its length from the
        ' value.
        If DsTipoLancamentoFluxoCaixa.Trim() <> "" Then
            With meucomando
                .Parameters.Add("@DsTipoLancamentoFluxoCaixa", SqlDbType.VarChar)
                .Parameters("@DsTipoLancamentoFluxoCaixa").Value = DsTipoLancamentoFluxoCaixa
            End With
        End If

        ' Only SqlException is wrapped, with the command's text and parameters merged into the
        ' message. Any other exception is rethrown unchanged.
        Try
            Return meucomando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(meucomando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Uses the same optional-binding rule as _consultar, keyed by user and entry type. The builder
    ''' decides which conditions appear, from the same two values.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoLancamentoFluxoCaixa As Integer) As DbDataReader Implements ITipoLancamentoFluxoCaixaDAL._obter
        Dim mysql As String
        Dim meucomando As SqlCommand

        mysql = TipoLancamentoFluxoCaixaDALSQL._obterSQLSelect(CdPessoaUsuaria, CdTipoLancamentoFluxoCaixa)
        meucomando = New SqlCommand(mysql, CType(BDados.Conexao, SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With meucomando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoLancamentoFluxoCaixa <> 0 Then
            With meucomando
                .Parameters.Add("@CdTipoLancamentoFluxoCaixa", SqlDbType.Int)
                .Parameters("@CdTipoLancamentoFluxoCaixa").Value = CdTipoLancamentoFluxoCaixa
            End With
        End If

        Try
            Return meucomando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(meucomando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' _consultarComandoIncluir has already declared the four parameters with sizes and source
    ''' columns. This method fills them from the BO. A key of 0 or a Nothing description is sent as
    ''' NULL. For example, CdTipoLancamentoFluxoCaixa = 0 inserts NULL into that column rather than
    ''' 0.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoLancamentoFluxoCaixaBO As TipoLancamentoFluxoCaixaBO) Implements ITipoLancamentoFluxoCaixaDAL._incluir
        Dim meucomando As DbCommand

        meucomando = _consultarComandoIncluir(BDados.Conexao)

        With TipoLancamentoFluxoCaixaBO
            If .CdPessoaUsuaria <> 0 Then meucomando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else meucomando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            If .CdTipoLancamentoFluxoCaixa <> 0 Then meucomando.Parameters("@Cd_TipoLancamentoFluxoCaixa").Value = .CdTipoLancamentoFluxoCaixa Else meucomando.Parameters("@Cd_TipoLancamentoFluxoCaixa").Value = Convert.DBNull
            If .DsTipoLancamentoFluxoCaixa IsNot Nothing Then meucomando.Parameters("@Ds_TipoLancamentoFluxoCaixa").Value = .DsTipoLancamentoFluxoCaixa Else meucomando.Parameters("@Ds_TipoLancamentoFluxoCaixa").Value = Convert.DBNull
            ' IcSincronizado is sent as it is unless it holds DBNull, which is passed through as
            ' NULL.
            If Not IsDBNull(.IcSincronizado) Then meucomando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else meucomando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
        End With

        Try
            meucomando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(meucomando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same value mapping as _incluir, but on the update statement. Which of the four
    ''' parameters pick the row and which are written is set by the text from _consultarSQLUpdate.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoLancamentoFluxoCaixaBO As TipoLancamentoFluxoCaixaBO) Implements ITipoLancamentoFluxoCaixaDAL._alterar
        Dim meucomando As DbCommand

        meucomando = _consultarComandoAtualizar(BDados.Conexao)

        With TipoLancamentoFluxoCaixaBO
            If .CdPessoaUsuaria <> 0 Then meucomando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else meucomando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            If .CdTipoLancamentoFluxoCaixa <> 0 Then meucomando.Parameters("@Cd_TipoLancamentoFluxoCaixa").Value = .CdTipoLancamentoFluxoCaixa Else meucomando.Parameters("@Cd_TipoLancamentoFluxoCaixa").Value = Convert.DBNull
            If .DsTipoLancamentoFluxoCaixa IsNot Nothing Then meucomando.Parameters("@Ds_TipoLancamentoFluxoCaixa").Value = .DsTipoLancamentoFluxoCaixa Else meucomando.Parameters("@Ds_TipoLancamentoFluxoCaixa").Value = Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then meucomando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else meucomando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
        End With

        Try
            meucomando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(meucomando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the write methods above, both keys are bound exactly as given. A 0 is sent as 0, not
    ''' as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoLancamentoFluxoCaixa As Integer) Implements ITipoLancamentoFluxoCaixaDAL._excluir
        Dim meucomando As DbCommand

        meucomando = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdTipoLancamentoFluxoCaixa)

        meucomando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        meucomando.Parameters("@Cd_TipoLancamentoFluxoCaixa").Value = CdTipoLancamentoFluxoCaixa

        Try
            meucomando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(meucomando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Existence is judged by the first column of the first row returned. Filters follow the same
    ''' bind-if-nonzero rule as the read methods.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoLancamentoFluxoCaixa As Integer) As Boolean Implements ITipoLancamentoFluxoCaixaDAL._existe
        Dim mysql As String
        Dim meucomando As SqlCommand
        Dim resultado As String

        mysql = TipoLancamentoFluxoCaixaDALSQL._existeSQLSelect(CdPessoaUsuaria, CdTipoLancamentoFluxoCaixa)
        meucomando = New SqlCommand(mysql, CType(BDados.Conexao, SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With meucomando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoLancamentoFluxoCaixa <> 0 Then
            With meucomando
                .Parameters.Add("@CdTipoLancamentoFluxoCaixa", SqlDbType.Int)
                .Parameters("@CdTipoLancamentoFluxoCaixa").Value = CdTipoLancamentoFluxoCaixa
            End With
        End If

        Try
            ' With no rows, ExecuteScalar returns Nothing, and CStr gives Nothing. VB's string
            ' comparison treats Nothing as equal to String.Empty, so the method returns False. A
            ' row whose first column converts to a non-empty string returns True.
            resultado = CStr(meucomando.ExecuteScalar())
            If resultado <> String.Empty Then Return True
            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(meucomando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs a parameterless statement and converts its single scalar result to Integer with CInt.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITipoLancamentoFluxoCaixaDAL._consultarIdentificador
        Dim mysql As String
        Dim meucomando As SqlCommand

        mysql = TipoLancamentoFluxoCaixaDALSQL._consultarSQLSelectIdentificador()
        meucomando = New SqlCommand(mysql, CType(BDados.Conexao, SqlConnection))

        Try
            Return CInt(meucomando.ExecuteScalar())
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(meucomando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the scalar as an Integer, with NULL mapped to 0. The statement runs once for the
    ''' DBNull test and, if that passes, runs again for the value. With no rows, ExecuteScalar gives
    ''' Nothing. IsDBNull(Nothing) is False, and CInt(Nothing) is 0, so "no row" also yields 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoLancamentoFluxoCaixa As Integer) As Integer Implements ITipoLancamentoFluxoCaixaDAL._obterNoCheckSum
        Dim mysql As String
        Dim meucomando As SqlCommand

        mysql = TipoLancamentoFluxoCaixaDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdTipoLancamentoFluxoCaixa)
        meucomando = New SqlCommand(mysql, CType(BDados.Conexao, SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With meucomando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoLancamentoFluxoCaixa <> 0 Then
            With meucomando
                .Parameters.Add("@CdTipoLancamentoFluxoCaixa", SqlDbType.Int)
                .Parameters("@CdTipoLancamentoFluxoCaixa").Value = CdTipoLancamentoFluxoCaixa
            End With
        End If

        Try
            ' A NULL aggregate or column returns 0 here instead of failing in CInt.
            If IsDBNull(meucomando.ExecuteScalar()) Then Return 0
            Return CInt(meucomando.ExecuteScalar())
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(meucomando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim mysql As String
        Dim meucomando As SqlCommand

        mysql = TipoLancamentoFluxoCaixaDALSQL._consultarSQLInsert()
        meucomando = New SqlCommand(mysql, CType(conexao, SqlConnection))

        meucomando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        meucomando.Parameters.Add("@Cd_TipoLancamentoFluxoCaixa", SqlDbType.Int, 10, "Cd_TipoLancamentoFluxoCaixa")
        ' With Size 50, SqlParameter cuts a longer description to 50 characters when it is sent.
        meucomando.Parameters.Add("@Ds_TipoLancamentoFluxoCaixa", SqlDbType.VarChar, 50, "Ds_TipoLancamentoFluxoCaixa")
        meucomando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return meucomando
    End Function

    ''' <summary>
    ''' Declares the same four parameters as the insert builder, so _alterar can use the same fill
    ''' logic. The update text must use these underscore names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim mysql As String
        Dim meucomando As SqlCommand

        mysql = TipoLancamentoFluxoCaixaDALSQL._consultarSQLUpdate()
        meucomando = New SqlCommand(mysql, CType(conexao, SqlConnection))

        meucomando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        meucomando.Parameters.Add("@Cd_TipoLancamentoFluxoCaixa", SqlDbType.Int, 10, "Cd_TipoLancamentoFluxoCaixa")
        meucomando.Parameters.Add("@Ds_TipoLancamentoFluxoCaixa", SqlDbType.VarChar, 50, "Ds_TipoLancamentoFluxoCaixa")
        meucomando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return meucomando
    End Function

    ''' <summary>
    ''' Declares only the two key parameters. _excluir assigns their values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoLancamentoFluxoCaixa As Integer) As DbCommand
        Dim mysql As String
        Dim meucomando As SqlCommand

        mysql = TipoLancamentoFluxoCaixaDALSQL._consultarSQLDelete()
        meucomando = New SqlCommand(mysql, CType(conexao, SqlConnection))

        ' The source-column names given here map parameters to DataRow columns if the command is
        ' used with a data adapter. Direct ExecuteNonQuery calls ignore them.
        meucomando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        meucomando.Parameters.Add("@Cd_TipoLancamentoFluxoCaixa", SqlDbType.Int, 10, "Cd_TipoLancamentoFluxoCaixa")

        Return meucomando
    End Function

End Class
