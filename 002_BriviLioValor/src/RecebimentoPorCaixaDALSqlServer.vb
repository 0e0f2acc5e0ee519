' Reads, writes and checks rows on SQL Server that are identified by three integer keys:
' CdPessoaUsuaria, NoLancamentoCaixaGeral and NoRecebimento. Every SQL text comes from
' RecebimentoPorCaixaDALSQL, and every command is bound to the connection held by the BancoDeDados
' that is passed in, which must already be open. The query methods add parameters named without
' underscores, and only for keys that are not zero. The write and checksum methods fill parameters
' named with underscores, which the builders in the last region declare in advance. Every
' execution wraps a SqlException in ExecuteSqlException and rethrows any other exception; because
' the members are Private but implement IRecebimentoPorCaixaDAL, callers reach them only through
' that interface.
Imports BriviLio.Valor.Comum
Imports System.Data.Common

''' <summary>
''' Every key is an Int32, so "absent" is always written as zero. The query methods leave the
''' parameter off for a zero key, and most write paths send DBNull for it.
''' </summary>
Public Class RecebimentoPorCaixaDALSqlServer
    Implements IRecebimentoPorCaixaDAL

#Region "Métodos de consulta"
    Private Overloads Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal NoLancamentoCaixaGeral As Int32 = 0, Optional ByVal NoRecebimento As Int32 = 0) As DbDataReader Implements IRecebimentoPorCaixaDAL._consultar

        Dim SQL As String = RecebimentoPorCaixaDALSQL._consultarSQLSelect(CdPessoaUsuaria, NoLancamentoCaixaGeral, NoRecebimento)
        Dim Comando As New Data.SqlClient.SqlCommand(SQL, BDados.Conexao)

        ' On an Int32, "<> Nothing" compares with 0, so a real key value of zero can never be used
        ' as a filter.
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoLancamentoCaixaGeral <> Nothing Then
            With Comando
                .Parameters.Add("@NoLancamentoCaixaGeral", SqlDbType.Int)
                .Parameters("@NoLancamentoCaixaGeral").Value = NoLancamentoCaixaGeral
            End With
        End If
        If NoRecebimento <> Nothing Then
            With Comando
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If

        ' The reader is returned still open, and the caller owns it. The caller must close it
        ' before the connection runs another command, unless multiple active result sets are
        ' enabled. No CommandBehavior is given, so closing the reader leaves the connection open.
        Try
            Dim Leitor As Data.SqlClient.SqlDataReader
            Leitor = Comando.ExecuteReader
            Return Leitor
        Catch ex As Data.SqlClient.SqlException
            ' The new exception keeps the SqlException as its inner exception. Its message is
            ' built by MergeSqlEParametro from the command, so the failing text and its parameter
            ' values travel with the error.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Follows the same zero-means-absent parameter rule as _consultar, but takes its SQL from
    ''' _obterSQLSelect. The ByRef keys are only read and never reassigned, so the caller's
    ''' variables are unchanged.
    ''' </summary>
    Private Overloads Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoLancamentoCaixaGeral As Int32, ByRef NoRecebimento As Int32) As DbDataReader Implements IRecebimentoPorCaixaDAL._obter
        Dim SQL As String = RecebimentoPorCaixaDALSQL._obterSQLSelect(CdPessoaUsuaria, NoLancamentoCaixaGeral, NoRecebimento)
        Dim Comando As New Data.SqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoLancamentoCaixaGeral <> Nothing Then
            With Comando
                .Parameters.Add("@NoLancamentoCaixaGeral", SqlDbType.Int)
                .Parameters("@NoLancamentoCaixaGeral").Value = NoLancamentoCaixaGeral
            End With
        End If
        If NoRecebimento <> Nothing Then
            With Comando
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If

        ' As in _consultar, the caller receives an open reader and is responsible for closing it.
        Try
            Dim Leitor As Data.SqlClient.SqlDataReader
            Leitor = Comando.ExecuteReader
            Return Leitor
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region
#Region "Métodos de escrita"
    ''' <summary>
    ''' The command arrives from _consultarComandoIncluir with its four parameters already declared,
    ''' so this method only sets their values. A key of zero is stored as DBNull; for example,
    ''' NoRecebimento = 0 inserts NULL in that column.
    ''' </summary>
    Private Overloads Sub _incluir(ByRef BDados As BancoDeDados, ByRef RecebimentoPorCaixaBO As RecebimentoPorCaixaBO) Implements IRecebimentoPorCaixaDAL._incluir

        Dim Comando As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With RecebimentoPorCaixaBO
            If .CdPessoaUsuaria <> Nothing Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' IcSincronizado is tested with IsDBNull instead of against Nothing. A False flag is
            ' therefore written as False, and only a DBNull value becomes NULL.
            If Not IsDBNull(.IcSincronizado) Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NoLancamentoCaixaGeral <> Nothing Then
                Comando.Parameters("@No_LancamentoCaixaGeral").Value = .NoLancamentoCaixaGeral
            Else
                Comando.Parameters("@No_LancamentoCaixaGeral").Value = Convert.DBNull
            End If
            If .NoRecebimento <> Nothing Then
                Comando.Parameters("@No_Recebimento").Value = .NoRecebimento
            Else
                Comando.Parameters("@No_Recebimento").Value = Convert.DBNull
            End If
        End With

        Try
            Comando.ExecuteNonQuery()
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Fills the update command exactly as _incluir fills the insert, including turning zero keys
    ''' into DBNull. Which row is changed depends only on how the SQL from _consultarSQLUpdate uses
    ''' these same four parameters.
    ''' </summary>
    Private Overloads Sub _alterar(ByRef BDados As BancoDeDados, ByRef RecebimentoPorCaixaBO As RecebimentoPorCaixaBO) Implements IRecebimentoPorCaixaDAL._alterar

        Dim Comando As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With RecebimentoPorCaixaBO
            If .CdPessoaUsuaria <> Nothing Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NoLancamentoCaixaGeral <> Nothing Then
                Comando.Parameters("@No_LancamentoCaixaGeral").Value = .NoLancamentoCaixaGeral
            Else
                Comando.Parameters("@No_LancamentoCaixaGeral").Value = Convert.DBNull
            End If
            If .NoRecebimento <> Nothing Then
                Comando.Parameters("@No_Recebimento").Value = .NoRecebimento
            Else
                Comando.Parameters("@No_Recebimento").Value = Convert.DBNull
            End If
        End With

        Try
            Comando.ExecuteNonQuery()
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The keys are assigned directly, with no zero check. A zero key is sent as 0 rather than
    ''' DBNull, unlike the insert, update and checksum paths.
    ''' </summary>
    Private Overloads Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoLancamentoCaixaGeral As Int32, ByRef NoRecebimento As Int32) Implements IRecebimentoPorCaixaDAL._excluir

        ' The builder receives the keys as well, but the parameter values are set only in the
        ' lines that follow.
        Dim Comando As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoLancamentoCaixaGeral, NoRecebimento)

        Comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        Comando.Parameters("@No_LancamentoCaixaGeral").Value = NoLancamentoCaixaGeral
        Comando.Parameters("@No_Recebimento").Value = NoRecebimento

        Try
            Comando.ExecuteNonQuery()
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region
#Region "Métodos de verificação"
    ''' <summary>
    ''' Builds its parameters with the same zero-means-absent rule as the query methods, then checks
    ''' whether the scalar result reads as a non-empty string.
    ''' </summary>
    Private Overloads Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoLancamentoCaixaGeral As Int32, ByRef NoRecebimento As Int32) As Boolean Implements IRecebimentoPorCaixaDAL._existe
        Dim SQL As String = RecebimentoPorCaixaDALSQL._existeSQLSelect(CdPessoaUsuaria, NoLancamentoCaixaGeral, NoRecebimento)
        Dim Comando As New Data.SqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoLancamentoCaixaGeral <> Nothing Then
            With Comando
                .Parameters.Add("@NoLancamentoCaixaGeral", SqlDbType.Int)
                .Parameters("@NoLancamentoCaixaGeral").Value = NoLancamentoCaixaGeral
            End With
        End If
        If NoRecebimento <> Nothing Then
            With Comando
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If

        Try
            Dim Resultado As String

            ' The Object returned by ExecuteScalar is converted implicitly to String. A first
            ' column of 12 becomes "12" and yields True. A query with no rows yields Nothing,
            ' which VB string comparison treats as empty, so the method returns False.
            Resultado = Comando.ExecuteScalar()
            If Resultado <> String.Empty Then
                Return True
            End If
            Return False
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Métodos auxiliares"
    ''' <summary>
    ''' The Object from ExecuteScalar is converted implicitly to Int32 on return, so a query with no
    ''' rows gives Nothing, which becomes 0.
    ''' </summary>
    Private Overloads Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IRecebimentoPorCaixaDAL._consultarIdentificador
        Dim SQL As String = RecebimentoPorCaixaDALSQL._consultarSQLSelectIdentificador
        Dim Comando As New Data.SqlClient.SqlCommand(SQL, BDados.Conexao)
        Try
            Return Comando.ExecuteScalar
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Adds parameters with the same zero-means-absent rule as the query methods and returns the
    ''' scalar as an Integer.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLancamentoCaixaGeral As Integer, ByRef NoRecebimento As Integer) As Integer Implements IRecebimentoPorCaixaDAL._obterNoCheckSum
        Dim SQL As String
        SQL = RecebimentoPorCaixaDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoLancamentoCaixaGeral, NoRecebimento)
        Dim Comando As New Data.SqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoLancamentoCaixaGeral <> Nothing Then
            With Comando
                .Parameters.Add("@NoLancamentoCaixaGeral", SqlDbType.Int)
                .Parameters("@NoLancamentoCaixaGeral").Value = NoLancamentoCaixaGeral
            End With
        End If
        If NoRecebimento <> Nothing Then
            With Comando
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If

        Try
            ' The query runs once to test for DBNull and again to produce the value, so it costs
            ' two round trips. A NULL result returns Nothing, which is 0 as an Integer. A query
            ' with no rows also ends as 0, because the second call returns Nothing. A stored value
            ' of 45321 comes back as 45321.
            If IsDBNull(Comando.ExecuteScalar) Then
                Return Nothing
            Else
                Return Comando.ExecuteScalar
            End If
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Sends only the three keys, again turning zero into DBNull. What gets written to the row is
    ''' decided entirely by the SQL from _selectUpDateCheckSumDeRegistroPAFSQL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RecebimentoPorCaixaBO As RecebimentoPorCaixaBO) Implements IRecebimentoPorCaixaDAL._atualizarCheckSumDeRegistroPAF
        Dim Comando As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With RecebimentoPorCaixaBO
            If .CdPessoaUsuaria <> Nothing Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .NoLancamentoCaixaGeral <> Nothing Then
                Comando.Parameters("@No_LancamentoCaixaGeral").Value = .NoLancamentoCaixaGeral
            Else
                Comando.Parameters("@No_LancamentoCaixaGeral").Value = Convert.DBNull
            End If
            If .NoRecebimento <> Nothing Then
                Comando.Parameters("@No_Recebimento").Value = .NoRecebimento
            Else
                Comando.Parameters("@No_Recebimento").Value = Convert.DBNull
            End If
        End With

        Try
            Comando.ExecuteNonQuery()
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs a command that has no parameters, so no row is picked by key here.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IRecebimentoPorCaixaDAL._atualizarCheckSumDeTabelaPAF
        Dim Comando As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            Comando.ExecuteNonQuery()
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the scalar equals 0.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IRecebimentoPorCaixaDAL._validarCheckSumDeTabelaPAF
        Dim SQL As String = RecebimentoPorCaixaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim Comando As New Data.SqlClient.SqlCommand(SQL, BDados.Conexao)
        Dim Resultado As Boolean = False
        Try
            ' Under late binding, the Object result is compared with the number 0. A scalar of 3
            ' leaves Resultado False; a scalar of 0 sets it to True.
            If Comando.ExecuteScalar = 0 Then
                Resultado = True
            End If
            Return Resultado
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Declares its three key parameters inline, with the same underscore names as the builders,
    ''' and sends zero keys as DBNull before running the scalar check.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RecebimentoPorCaixaBO As RecebimentoPorCaixaBO) As Boolean Implements IRecebimentoPorCaixaDAL._validarCheckSumDeRegistroPAF
        Dim SQL As String = RecebimentoPorCaixaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim Comando As New Data.SqlClient.SqlCommand(SQL, BDados.Conexao)

        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@No_LancamentoCaixaGeral", SqlDbType.Int, 10, "No_LancamentoCaixaGeral")
        Comando.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")

        With RecebimentoPorCaixaBO
            If .CdPessoaUsuaria <> Nothing Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .NoLancamentoCaixaGeral <> Nothing Then
                Comando.Parameters("@No_LancamentoCaixaGeral").Value = .NoLancamentoCaixaGeral
            Else
                Comando.Parameters("@No_LancamentoCaixaGeral").Value = Convert.DBNull
            End If
            If .NoRecebimento <> Nothing Then
                Comando.Parameters("@No_Recebimento").Value = .NoRecebimento
            Else
                Comando.Parameters("@No_Recebimento").Value = Convert.DBNull
            End If
        End With

        Try

            ' Resultado defaults to False, so only a scalar equal to 0 changes it. For example, 0
            ' gives True and 1 gives False.
            Dim Resultado As Boolean
            If Comando.ExecuteScalar = 0 Then
                Resultado = True
            End If
            Return Resultado
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region
#Region "Proprieades de comando"
    Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim SQL As String = RecebimentoPorCaixaDALSQL._consultarSQLInsert
        Dim Comando As New Data.SqlClient.SqlCommand(SQL, conexao)

        ' Each parameter records its column name as the source column. Ic_Sincronizado is declared
        ' as Bit to match the Boolean flag assigned in _incluir.
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Comando.Parameters.Add("@No_LancamentoCaixaGeral", SqlDbType.Int, 10, "No_LancamentoCaixaGeral")
        Comando.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")

        Return Comando
    End Function
    ''' <summary>
    ''' Declares the same four parameters as the insert builder, which lets _alterar fill them the
    ''' same way. The update SQL has to reference these exact names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim SQL As String = RecebimentoPorCaixaDALSQL._consultarSQLUpdate
        Dim Comando As New Data.SqlClient.SqlCommand(SQL, conexao)

        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Comando.Parameters.Add("@No_LancamentoCaixaGeral", SqlDbType.Int, 10, "No_LancamentoCaixaGeral")
        Comando.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")

        Return Comando
    End Function
    ''' <summary>
    ''' Declares the three key parameters without values. The key arguments are accepted, but
    ''' _excluir assigns the values after this method returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection, ByRef CdPessoaUsuaria As Int32, ByRef NoLancamentoCaixaGeral As Int32, ByRef NoRecebimento As Int32) As Data.Common.DbCommand
        Dim SQL As String = RecebimentoPorCaixaDALSQL._consultarSQLDelete
        Dim Comando As New Data.SqlClient.SqlCommand(SQL, conexao)

        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@No_LancamentoCaixaGeral", SqlDbType.Int, 10, "No_LancamentoCaixaGeral")
        Comando.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")

        Return Comando
    End Function
    ''' <summary>
    ''' Declares the three key parameters for the per-row checksum command.
    ''' _atualizarCheckSumDeRegistroPAF fills them, sending DBNull for a zero key.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim SQL As String = RecebimentoPorCaixaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim Comando As New Data.SqlClient.SqlCommand(SQL, conexao)

        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@No_LancamentoCaixaGeral", SqlDbType.Int, 10, "No_LancamentoCaixaGeral")
        Comando.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")

        Return Comando
    End Function
    ''' <summary>
    ''' Declares no parameters, so the SQL from _selectUpDateCheckSumDeTabelaPAFSQL must not
    ''' reference any.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim SQL As String = RecebimentoPorCaixaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim Comando As New Data.SqlClient.SqlCommand(SQL, conexao)

        Return Comando
    End Function
#End Region
End Class
