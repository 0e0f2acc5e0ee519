' Reads and writes TipoCTe rows on SQL Server for the ITipoCTeDAL contract, each method working on
' the open connection in BDados and running a SqlCommand whose SQL text comes from TipoCTeDALSQL.
' The query methods add a parameter only for filter values that are non-zero or non-blank. The
' write methods take a prepared command from the _consultarComando helpers and fill in every
' declared parameter, turning zero or missing values into DBNull. Each SqlException is rewrapped
' as ExecuteSqlException, with a message merged from the command and the error. Readers are
' returned open on the shared connection, and the caller must close them.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient
Public Class TipoCTeDALSqlServer
    Implements ITipoCTeDAL

    ''' <summary>
    ''' Returns an open reader over the rows that match whichever filters are set, where zero
    ''' integers and a blank description mean no filter. Unless the connection allows multiple
    ''' active result sets, the caller must close this reader before running another command on the
    ''' same connection.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados _
                        , Optional CdPessoaUsuaria As Integer = 0 _
                        , Optional CdTipoCTe As Integer = 0 _
                        , Optional DsTipoCte As String = "" _
                        , Optional NoModelo As Integer = 0 _
                        , Optional NoSerie As Integer = 0 _
                        ) As Common.DbDataReader Implements ITipoCTeDAL._consultar
        Dim strSQL As String
        strSQL = TipoCTeDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdTipoCTe, DsTipoCte, NoModelo, NoSerie)
        Dim cmd As New SqlCommand(strSQL, BDados.Conexao)
        ' For an Integer, comparing with Nothing means comparing with 0, so a zero value adds no
        ' parameter. The generated SQL must then not reference @CdPessoaUsuaria, or SqlClient
        ' fails at execution asking for it.
        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoCTe <> Nothing Then
            With cmd
                .Parameters.Add("@CdTipoCTe", SqlDbType.Int)
                .Parameters("@CdTipoCTe").Value = CdTipoCTe
            End With
        End If
        ' DsTipoCte must not be Nothing, because Trim is called on it. A whitespace-only value
        ' counts as absent, but a non-blank value is sent untrimmed, so " ab " keeps its spaces.
        If DsTipoCte.Trim <> "" Then
            With cmd
                ' No size is given here, so SqlClient sizes the parameter from the value itself.
                .Parameters.Add("@DsTipoCte", SqlDbType.VarChar)
                .Parameters("@DsTipoCte").Value = DsTipoCte
            End With
        End If
        If NoModelo <> Nothing Then
            With cmd
                .Parameters.Add("@NoModelo", SqlDbType.Int)
                .Parameters("@NoModelo").Value = NoModelo
            End With
        End If
        If NoSerie <> Nothing Then
            With cmd
                .Parameters.Add("@NoSerie", SqlDbType.Int)
                .Parameters("@NoSerie").Value = NoSerie
            End With
        End If
        Try
            Return cmd.ExecuteReader
        Catch ex As SqlException
            ' The SQL and its parameter values are merged into the message so the failing
            ' statement can be seen, and the original SqlException is kept as the inner exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Uses the same parameter rules as _consultar, but for the two key fields only. The ByRef
    ''' arguments are read and never changed.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados _
                    , ByRef CdPessoaUsuaria As Integer _
                    , ByRef CdTipoCTe As Integer _
                    ) As Common.DbDataReader Implements ITipoCTeDAL._obter
        Dim strSQL As String
        strSQL = TipoCTeDALSQL._obterSQLSelect(CdPessoaUsuaria, CdTipoCTe)
        Dim cmd As New SqlCommand(strSQL, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoCTe <> Nothing Then
            With cmd
                .Parameters.Add("@CdTipoCTe", SqlDbType.Int)
                .Parameters("@CdTipoCTe").Value = CdTipoCTe
            End With
        End If
        Try
            Return cmd.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub _incluir(ByRef BDados As BancoDeDados _
                 , ByRef TipoCTeBO As TipoCTeBO _
                 ) Implements ITipoCTeDAL._incluir

        ' The command arrives with all six parameters declared but no values, so each one must be
        ' set before execution.
        Dim cmd As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With TipoCTeBO
            ' Zero key values are written as NULL rather than 0; for example, CdTipoCTe = 0
            ' inserts NULL into that column.
            If .CdPessoaUsuaria <> Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdTipoCTe <> Nothing Then
                cmd.Parameters("@Cd_TipoCTe").Value = .CdTipoCTe
            Else
                cmd.Parameters("@Cd_TipoCTe").Value = Convert.DBNull
            End If
            ' Only Nothing becomes NULL, and an empty string is stored as an empty string.
            If .DsTipoCte IsNot Nothing Then
                cmd.Parameters("@Ds_TipoCte").Value = .DsTipoCte
            Else
                cmd.Parameters("@Ds_TipoCte").Value = Convert.DBNull
            End If
            ' These three fields are checked with IsDBNull, so only a DBNull value in the property
            ' is sent as NULL. A value of 0 is sent as 0, unlike the key fields above.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoModelo) Then
                cmd.Parameters("@No_Modelo").Value = .NoModelo
            Else
                cmd.Parameters("@No_Modelo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoSerie) Then
                cmd.Parameters("@No_Serie").Value = .NoSerie
            Else
                cmd.Parameters("@No_Serie").Value = Convert.DBNull
            End If
        End With
        Try
            ' The affected-row count is discarded, so a statement that touches no row raises no
            ' error here.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _alterar(ByRef BDados As BancoDeDados _
                 , ByRef TipoCTeBO As TipoCTeBO _
                 ) Implements ITipoCTeDAL._alterar

        ' Fills the update command with the same null rules as _incluir, so a zero key or a
        ' Nothing description reaches the statement as NULL.
        Dim cmd As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With TipoCTeBO
            If .CdPessoaUsuaria <> Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdTipoCTe <> Nothing Then
                cmd.Parameters("@Cd_TipoCTe").Value = .CdTipoCTe
            Else
                cmd.Parameters("@Cd_TipoCTe").Value = Convert.DBNull
            End If
            If .DsTipoCte IsNot Nothing Then
                cmd.Parameters("@Ds_TipoCte").Value = .DsTipoCte
            Else
                cmd.Parameters("@Ds_TipoCte").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoModelo) Then
                cmd.Parameters("@No_Modelo").Value = .NoModelo
            Else
                cmd.Parameters("@No_Modelo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoSerie) Then
                cmd.Parameters("@No_Serie").Value = .NoSerie
            Else
                cmd.Parameters("@No_Serie").Value = Convert.DBNull
            End If
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _excluir(ByRef BDados As BancoDeDados _
                 , ByRef CdPessoaUsuaria As Integer _
                 , ByRef CdTipoCTe As Integer _
                 ) Implements ITipoCTeDAL._excluir

        Dim cmd As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria _
                                                                         , CdTipoCTe _
                                                                         )
        With cmd
            ' The keys are assigned without any zero check, so here a zero is sent as 0, rather
            ' than becoming NULL or being omitted as in the other methods.
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@Cd_TipoCTe").Value = CdTipoCTe
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the key query returns a non-empty first value. Parameters follow the same
    ''' rule as _consultar, where a zero key adds no parameter.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados _
                     , ByRef CdPessoaUsuaria As Integer _
                     , ByRef CdTipoCTe As Integer _
                     ) As Boolean Implements ITipoCTeDAL._existe
        Dim strSQL As String
        strSQL = TipoCTeDALSQL._existeSQLSelect(CdPessoaUsuaria, CdTipoCTe)
        Dim cmd As New SqlCommand(strSQL, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoCTe <> Nothing Then
            With cmd
                .Parameters.Add("@CdTipoCTe", SqlDbType.Int)
                .Parameters("@CdTipoCTe").Value = CdTipoCTe
            End With
        End If
        Dim ret As String
        Try
            ' ExecuteScalar reads the first column of the first row, or returns Nothing when no
            ' row comes back. Assigning the result to a String converts it.
            ret = cmd.ExecuteScalar
            ' In VB string comparison, Nothing equals String.Empty, so no row gives False. A
            ' returned 1 becomes "1" and gives True.
            If ret <> [String].Empty Then Return True
            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Returns the single integer produced by the identifier query. CInt of Nothing is 0, so an
    ''' empty result yields 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITipoCTeDAL._consultarIdentificador
        Dim strSQL As String
        strSQL = TipoCTeDALSQL._consultarSQLSelectIdentificador()
        Dim cmd As New SqlCommand(strSQL, BDados.Conexao)
        Try
            Return CInt(cmd.ExecuteScalar)
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the checksum value selected for the given keys, or 0 when the query yields NULL.
    ''' Parameters follow the zero-means-absent rule.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados _
                              , ByRef CdPessoaUsuaria As Integer _
                              , ByRef CdTipoCTe As Integer _
                              ) As Integer Implements ITipoCTeDAL._obterNoCheckSum
        Dim strSQL As String
        strSQL = TipoCTeDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdTipoCTe)
        Dim cmd As New SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoCTe <> Nothing Then
            With cmd
                .Parameters.Add("@CdTipoCTe", SqlDbType.Int)
                .Parameters("@CdTipoCTe").Value = CdTipoCTe
            End With
        End If

        Try
            ' The statement runs once for the DBNull test and again for the value, which means two
            ' round trips. NULL gives 0 here. No row gives Nothing, which passes the test and
            ' which CInt also turns into 0.
            If IsDBNull(cmd.ExecuteScalar) Then Return 0
            Return CInt(cmd.ExecuteScalar)
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Declares the six insert parameters with their type, size and source column, and leaves the
    ''' values for _incluir to set. The size matters only for Ds_TipoCte, where SqlClient truncates
    ''' strings longer than 30 characters; it has no effect on the fixed-size Int and Bit types.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim strSQL As String
        strSQL = TipoCTeDALSQL._consultarSQLInsert
        Dim cmd As New SqlCommand(strSQL, conexao)
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_TipoCTe", SqlDbType.Int, 10, "Cd_TipoCTe")
        cmd.Parameters.Add("@Ds_TipoCte", SqlDbType.VarChar, 30, "Ds_TipoCte")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@No_Modelo", SqlDbType.Int, 10, "No_Modelo")
        cmd.Parameters.Add("@No_Serie", SqlDbType.Int, 10, "No_Serie")
        Return cmd
    End Function


    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim strSQL As String
        strSQL = TipoCTeDALSQL._consultarSQLUpdate
        Dim cmd As New SqlCommand(strSQL, conexao)
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_TipoCTe", SqlDbType.Int, 10, "Cd_TipoCTe")
        cmd.Parameters.Add("@Ds_TipoCte", SqlDbType.VarChar, 30, "Ds_TipoCte")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@No_Modelo", SqlDbType.Int, 10, "No_Modelo")
        cmd.Parameters.Add("@No_Serie", SqlDbType.Int, 10, "No_Serie")
        Return cmd
    End Function

    ''' <summary>
    ''' Declares only the two key parameters for the delete text, and _excluir sets their values.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCTe As Integer) As Common.DbCommand
        Dim strSQL As String
        strSQL = TipoCTeDALSQL._consultarSQLDelete
        Dim cmd As New SqlCommand(strSQL, conexao)
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_TipoCTe", SqlDbType.Int, 10, "Cd_TipoCTe")
        Return cmd
    End Function

End Class
