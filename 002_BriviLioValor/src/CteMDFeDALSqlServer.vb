' Carries out the SQL Server side of CteMDFe records: each operation takes SQL text from
' CteMDFeDALSQL, wraps it in a SqlCommand on the connection held by BancoDeDados, binds the key
' values as parameters and runs it. The five integer keys CdPessoaEmitente, CdPessoaUsuaria,
' CdTipoCTe, NoCTe and NoMDFe go both to the SQL builder and into the parameter list, so the text
' and the bound parameters are chosen from the same values. Reads hand back an open data reader, a
' Boolean or an Integer scalar. Insert, update and delete first get a command from one of three
' private factory methods, then fill its values from a CteMDFeBO or from the keys. Any
' SqlException raised while executing is rewrapped as ExecuteSqlException, and no state is kept
' between calls.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

''' <summary>
''' Its members are all Private and reachable only through ICteMDFeDAL, so callers must hold the
''' object as that interface. The connection comes from the BancoDeDados passed on each call and
''' must already be open for any Execute call to succeed.
''' </summary>
Public Class CteMDFeDALSqlServer
    Implements ICteMDFeDAL

#Region "Métodos implementados da interface"

    Private Function _consultar(ByRef BDados As BancoDeDados, _
                                Optional ByVal CdPessoaEmitente As Integer = Nothing, _
                                Optional ByVal CdPessoaUsuaria As Integer = Nothing, _
                                Optional ByVal CdTipoCTe As Integer = Nothing, _
                                Optional ByVal NoCTe As Integer = Nothing, _
                                Optional ByVal NoMDFe As Integer = Nothing) As System.Data.Common.DbDataReader Implements Valor.ICteMDFeDAL._consultar
        Dim cmdSQL As String = CteMDFeDALSQL._consultarSQLSelect(CdPessoaEmitente, _
            CdPessoaUsuaria, _
            CdTipoCTe, _
            NoCTe, _
            NoMDFe)
        Dim cmd As New SqlCommand(cmdSQL, BDados.Conexao)
        If Not CdPessoaEmitente = Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaEmitente", SqlDbType.Int)
                .Parameters("@CdPessoaEmitente").Value = CdPessoaEmitente
            End With
        End If
        If Not CdPessoaUsuaria = Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If Not CdTipoCTe = Nothing Then
            With cmd
                .Parameters.Add("@CdTipoCTe", SqlDbType.Int)
                .Parameters("@CdTipoCTe").Value = CdTipoCTe
            End With
        End If
        If Not NoCTe = Nothing Then
            With cmd
                .Parameters.Add("@NoCTe", SqlDbType.Int)
                .Parameters("@NoCTe").Value = NoCTe
            End With
        End If
        If Not NoMDFe = Nothing Then
            With cmd
                .Parameters.Add("@NoMDFe", SqlDbType.Int)
                .Parameters("@NoMDFe").Value = NoMDFe
            End With
        End If

        Try
            ' The reader is returned still open on BDados.Conexao and the caller owns it. With
            ' SqlClient, another command on the same connection generally cannot run until the
            ' caller closes it.
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            ' The SqlException is kept as the inner exception. The message is built from both the
            ' command and the exception, so the failing statement is reported along with the
            ' error.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Uses the same binding rule as _consultar, where 0 means not bound, but every key is required
    ''' by the signature and the text comes from _obterSQLSelect. The ByRef keys are only read,
    ''' never assigned, so the caller's variables come back unchanged.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, _
                            ByRef CdPessoaEmitente As Integer, _
                            ByRef CdPessoaUsuaria As Integer, _
                            ByRef CdTipoCTe As Integer, _
                            ByRef NoCTe As Integer, _
                            ByRef NoMDFe As Integer) As System.Data.Common.DbDataReader Implements Valor.ICteMDFeDAL._obter
        Dim cmdSQL As String = CteMDFeDALSQL._obterSQLSelect(CdPessoaEmitente, _
            CdPessoaUsuaria, _
            CdTipoCTe, _
            NoCTe, _
            NoMDFe)
        Dim cmd As New SqlCommand(cmdSQL, BDados.Conexao)
        If Not CdPessoaEmitente = Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaEmitente", SqlDbType.Int)
                .Parameters("@CdPessoaEmitente").Value = CdPessoaEmitente
            End With
        End If
        If Not CdPessoaUsuaria = Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If Not CdTipoCTe = Nothing Then
            With cmd
                .Parameters.Add("@CdTipoCTe", SqlDbType.Int)
                .Parameters("@CdTipoCTe").Value = CdTipoCTe
            End With
        End If
        If Not NoCTe = Nothing Then
            With cmd
                .Parameters.Add("@NoCTe", SqlDbType.Int)
                .Parameters("@NoCTe").Value = NoCTe
            End With
        End If
        If Not NoMDFe = Nothing Then
            With cmd
                .Parameters.Add("@NoMDFe", SqlDbType.Int)
                .Parameters("@NoMDFe").Value = NoMDFe
            End With
        End If

        Try
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub _incluir(ByRef BDados As BancoDeDados, _
                         ByRef CteMDFeBO As CteMDFeBO) Implements Valor.ICteMDFeDAL._incluir
        ' The command arrives with all six parameters already declared and is then filled from the
        ' business object. An integer field equal to 0 is written as DBNull, so 0 can never be
        ' stored in those columns through this method.
        Dim cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With CteMDFeBO
            If Not .CdPessoaEmitente = Nothing Then
                cmd.Parameters("@Cd_PessoaEmitente").Value = .CdPessoaEmitente
            Else
                cmd.Parameters("@Cd_PessoaEmitente").Value = Convert.DBNull
            End If
            If Not .CdPessoaUsuaria = Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not .CdTipoCTe = Nothing Then
                cmd.Parameters("@Cd_TipoCTe").Value = .CdTipoCTe
            Else
                cmd.Parameters("@Cd_TipoCTe").Value = Convert.DBNull
            End If
            ' IcSincronizado is tested with IsDBNull rather than against Nothing, so a False value
            ' is still sent as bit 0. Only a DBNull value stays NULL.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not .NoCTe = Nothing Then
                cmd.Parameters("@No_CTe").Value = .NoCTe
            Else
                cmd.Parameters("@No_CTe").Value = Convert.DBNull
            End If
            If Not .NoMDFe = Nothing Then
                cmd.Parameters("@No_MDFe").Value = .NoMDFe
            Else
                cmd.Parameters("@No_MDFe").Value = Convert.DBNull
            End If
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same value mapping as _incluir, including 0 becoming DBNull and the separate
    ''' IcSincronizado test, but with the command from _consultarComandoAtualizar. Which parameters
    ''' select the row is decided by the update text from CteMDFeDALSQL.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, _
                         ByRef CteMDFeBO As CteMDFeBO) Implements Valor.ICteMDFeDAL._alterar
        Dim cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With CteMDFeBO
            If Not .CdPessoaEmitente = Nothing Then
                cmd.Parameters("@Cd_PessoaEmitente").Value = .CdPessoaEmitente
            Else
                cmd.Parameters("@Cd_PessoaEmitente").Value = Convert.DBNull
            End If
            If Not .CdPessoaUsuaria = Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not .CdTipoCTe = Nothing Then
                cmd.Parameters("@Cd_TipoCTe").Value = .CdTipoCTe
            Else
                cmd.Parameters("@Cd_TipoCTe").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not .NoCTe = Nothing Then
                cmd.Parameters("@No_CTe").Value = .NoCTe
            Else
                cmd.Parameters("@No_CTe").Value = Convert.DBNull
            End If
            If Not .NoMDFe = Nothing Then
                cmd.Parameters("@No_MDFe").Value = .NoMDFe
            Else
                cmd.Parameters("@No_MDFe").Value = Convert.DBNull
            End If
        End With
        Try
            ' The affected-row count from ExecuteNonQuery is discarded, so an update whose keys
            ' match no row completes without raising anything.
            cmd.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Unlike _incluir and _alterar, the five keys are assigned unconditionally, so a key of 0 is
    ''' sent as the integer 0 rather than DBNull. The keys are also passed to
    ''' _consultarComandoExcluir, which does not read them when it builds the command.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, _
                         ByRef CdPessoaEmitente As Integer, _
                         ByRef CdPessoaUsuaria As Integer, _
                         ByRef CdTipoCTe As Integer, _
                         ByRef NoCTe As Integer, _
                         ByRef NoMDFe As Integer) Implements Valor.ICteMDFeDAL._excluir
        Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, _
            CdPessoaEmitente, _
            CdPessoaUsuaria, _
            CdTipoCTe, _
            NoCTe, _
            NoMDFe)

        cmd.Parameters("@Cd_PessoaEmitente").Value = CdPessoaEmitente
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmd.Parameters("@Cd_TipoCTe").Value = CdTipoCTe
        cmd.Parameters("@No_CTe").Value = NoCTe
        cmd.Parameters("@No_MDFe").Value = NoMDFe
        Try
            cmd.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Binds the optional keys the same way as _consultar, then reads only the first column of the
    ''' first row.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, _
                            ByRef CdPessoaEmitente As Integer, _
                            ByRef CdPessoaUsuaria As Integer, _
                            ByRef CdTipoCTe As Integer, _
                            ByRef NoCTe As Integer, _
                            ByRef NoMDFe As Integer) As Boolean Implements Valor.ICteMDFeDAL._existe
        Dim cmdSql As String = CteMDFeDALSQL._existeSQLSelect(CdPessoaEmitente, _
            CdPessoaUsuaria, _
            CdTipoCTe, _
            NoCTe, _
            NoMDFe)
        Dim cmd As SqlCommand = New SqlCommand(cmdSql, BDados.Conexao)

        If Not CdPessoaEmitente = Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaEmitente", SqlDbType.Int)
                .Parameters("@CdPessoaEmitente").Value = CdPessoaEmitente
            End With
        End If
        If Not CdPessoaUsuaria = Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If Not CdTipoCTe = Nothing Then
            With cmd
                .Parameters.Add("@CdTipoCTe", SqlDbType.Int)
                .Parameters("@CdTipoCTe").Value = CdTipoCTe
            End With
        End If
        If Not NoCTe = Nothing Then
            With cmd
                .Parameters.Add("@NoCTe", SqlDbType.Int)
                .Parameters("@NoCTe").Value = NoCTe
            End With
        End If
        If Not NoMDFe = Nothing Then
            With cmd
                .Parameters.Add("@NoMDFe", SqlDbType.Int)
                .Parameters("@NoMDFe").Value = NoMDFe
            End With
        End If

        Try
            ' With no matching row ExecuteScalar returns Nothing, which VB compares as equal to
            ' String.Empty, so the result is False. A non-empty value gives True; for example, an
            ' Integer 1 converts to the string "1".
            Dim existe As String = cmd.ExecuteScalar

            If Not existe = String.Empty Then
                Return True
            End If

            Return False
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the parameterless text from _consultarSQLSelectIdentificador and converts the scalar to
    ''' Integer by late binding. When no row comes back, the Nothing result converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements Valor.ICteMDFeDAL._consultarIdentificador
        Dim cmdSQL As String = CteMDFeDALSQL._consultarSQLSelectIdentificador()
        Dim cmd As New SqlCommand(cmdSQL, BDados.Conexao)

        Try
            Return cmd.ExecuteScalar
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Uses the same optional-key binding as _consultar, then returns the single scalar as an
    ''' Integer.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                                      ByRef CdPessoaEmitente As Integer, _
                                      ByRef CdPessoaUsuaria As Integer, _
                                      ByRef CdTipoCTe As Integer, _
                                      ByRef NoCTe As Integer, _
                                      ByRef NoMDFe As Integer) As Integer Implements Valor.ICteMDFeDAL._obterNoCheckSum
        Dim cmdSQL As String = CteMDFeDALSQL._obterNoCheckSumSQLSelect(CdPessoaEmitente, _
            CdPessoaUsuaria, _
            CdTipoCTe, _
            NoCTe, _
            NoMDFe)
        Dim cmd As New SqlCommand(cmdSQL, BDados.Conexao)
        If Not CdPessoaEmitente = Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaEmitente", SqlDbType.Int)
                .Parameters("@CdPessoaEmitente").Value = CdPessoaEmitente
            End With
        End If
        If Not CdPessoaUsuaria = Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If Not CdTipoCTe = Nothing Then
            With cmd
                .Parameters.Add("@CdTipoCTe", SqlDbType.Int)
                .Parameters("@CdTipoCTe").Value = CdTipoCTe
            End With
        End If
        If Not NoCTe = Nothing Then
            With cmd
                .Parameters.Add("@NoCTe", SqlDbType.Int)
                .Parameters("@NoCTe").Value = NoCTe
            End With
        End If
        If Not NoMDFe = Nothing Then
            With cmd
                .Parameters.Add("@NoMDFe", SqlDbType.Int)
                .Parameters("@NoMDFe").Value = NoMDFe
            End With
        End If

        Try
            ' The query executes once to test for DBNull, which maps to 0, and executes again to
            ' fetch the value it returns. If the first call yields no row, Nothing is not DBNull,
            ' so the second call's Nothing converts to 0 as well.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            Else
                Return cmd.ExecuteScalar
            End If
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim consulta As String = CteMDFeDALSQL._consultarSQLInsert()

        Dim cmd As New SqlCommand(consulta, conexao)
        cmd.Parameters.Add("@Cd_PessoaEmitente", SqlDbType.Int, 10, "Cd_PessoaEmitente")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_TipoCTe", SqlDbType.Int, 10, "Cd_TipoCTe")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@No_CTe", SqlDbType.Int, 10, "No_CTe")
        cmd.Parameters.Add("@No_MDFe", SqlDbType.Int, 10, "No_MDFe")
        Return cmd
    End Function

    ''' <summary>
    ''' Mirrors _consultarComandoIncluir for the update text. _alterar looks up these same six
    ''' names, and the collection indexer throws if any name is missing here.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim consulta As String = CteMDFeDALSQL._consultarSQLUpdate()

        Dim cmd As New SqlCommand(consulta, conexao)
        cmd.Parameters.Add("@Cd_PessoaEmitente", SqlDbType.Int, 10, "Cd_PessoaEmitente")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_TipoCTe", SqlDbType.Int, 10, "Cd_TipoCTe")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@No_CTe", SqlDbType.Int, 10, "No_CTe")
        cmd.Parameters.Add("@No_MDFe", SqlDbType.Int, 10, "No_MDFe")
        Return cmd
    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, _
                                              ByRef CdPessoaEmitente As Integer, _
                                              ByRef CdPessoaUsuaria As Integer, _
                                              ByRef CdTipoCTe As Integer, _
                                              ByRef NoCTe As Integer, _
                                              ByRef NoMDFe As Integer) As DbCommand
        Dim consulta As String = CteMDFeDALSQL._consultarSQLDelete()
        Dim cmd As New SqlCommand(consulta, conexao)
        cmd.Parameters.Add("@Cd_PessoaEmitente", SqlDbType.Int, 10, "Cd_PessoaEmitente")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_TipoCTe", SqlDbType.Int, 10, "Cd_TipoCTe")
        cmd.Parameters.Add("@No_CTe", SqlDbType.Int, 10, "No_CTe")
        cmd.Parameters.Add("@No_MDFe", SqlDbType.Int, 10, "No_MDFe")
        Return cmd
    End Function

#End Region

End Class
