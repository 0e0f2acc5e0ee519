' Implements the daily-closing progress data access against SQL Server. Each operation takes its
' SQL text from AndamentoFechamentoDiarioDALSQL, runs it on the caller's BancoDeDados connection,
' and binds values as typed parameters. Reads return a live DbDataReader, and writes use commands
' built in the DBCommand region. Every SqlException is rethrown as ExecuteSqlException, whose
' message comes from MergeSqlEParametro, so callers see the failing statement together with its
' parameters. BDados.Conexao must be a SqlConnection, or the CType casts throw, and it must
' already be open before any command runs.
Imports System.Data.Common
Imports System.Runtime.CompilerServices
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient

Public Class AndamentoFechamentoDiarioDALSqlServer
   Implements IAndamentoFechamentoDiarioDAL

#Region " Constructor "

   ''' <summary>
   ''' The class keeps no fields, so each call builds its own command and instances can be shared
   ''' freely.
   ''' </summary>
   Public Sub New()
   End Sub

#End Region

   ''' <summary>
   ''' Passes the same two filter values to the SQL builder and to the parameter binding, so the
   ''' statement text and the parameter set must agree. The reader is returned open and is never
   ''' closed here, so the caller must dispose it before reusing the connection.
   ''' </summary>
   Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal NoSequencia As Integer = Nothing) As DbDataReader Implements IAndamentoFechamentoDiarioDAL._consultar

      Dim SQL As String = AndamentoFechamentoDiarioDALSQL._consultarSQLSelect(CdPessoaUsuaria, NoSequencia)

      Dim DBCmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlClient.SqlConnection))

      ' An Integer cannot be null, so Nothing means 0 here: a key of 0 is treated as absent and
      ' gets no parameter. For example, CdPessoaUsuaria=5 with NoSequencia=0 binds only
      ' @CdPessoaUsuaria.
      If CdPessoaUsuaria <> Nothing Then
         With DBCmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
         End With
      End If
      If NoSequencia <> Nothing Then
         With DBCmd
            .Parameters.Add("@NoSequencia", SqlDbType.Int)
            .Parameters("@NoSequencia").Value = NoSequencia
         End With
      End If

      Try
         Return DBCmd.ExecuteReader()
      Catch ex As SqlException
         ' The original SqlException is kept as the inner exception, so its error number and
         ' server details are not lost.
         Throw New ExecuteSqlException(MergeSqlEParametro(DBCmd, ex), ex)
      Catch ex As Exception
         Throw ex
      End Try

   End Function

   ''' <summary>
   ''' Works the same way as _consultar but takes both keys as required, and 0 still skips binding.
   ''' The caller owns the returned reader.
   ''' </summary>
   Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoSequencia As Integer) As DbDataReader Implements IAndamentoFechamentoDiarioDAL._obter

      Dim SQL As String = AndamentoFechamentoDiarioDALSQL._obterSQLSelect(CdPessoaUsuaria, NoSequencia)

      Dim DBCmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlClient.SqlConnection))

      If CdPessoaUsuaria <> Nothing Then
         With DBCmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
         End With
      End If
      If NoSequencia <> Nothing Then
         With DBCmd
            .Parameters.Add("@NoSequencia", SqlDbType.Int)
            .Parameters("@NoSequencia").Value = NoSequencia
         End With
      End If

      Try
         Return DBCmd.ExecuteReader()
      Catch ex As SqlException
         Throw New ExecuteSqlException(MergeSqlEParametro(DBCmd, ex), ex)
      Catch ex As Exception
         Throw ex
      End Try
   End Function

   Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef AndamentoFechamentoDiarioBO As AndamentoFechamentoDiarioBO) Implements IAndamentoFechamentoDiarioDAL._incluir

      Dim DBCmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)

      With AndamentoFechamentoDiarioBO

         ' A key of 0 is written as SQL NULL rather than as 0.
         If .CdPessoaUsuaria <> Nothing Then
            DBCmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
         Else
            DBCmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
         End If

         ' A missing event text becomes an empty string, not NULL, so the stored column never gets
         ' NULL from this path.
         If .DsEvento IsNot Nothing Then
            DBCmd.Parameters("@Ds_Evento").Value = .DsEvento
         Else
            DBCmd.Parameters("@Ds_Evento").Value = String.Empty
         End If

         If .NoSequencia <> Nothing Then
            DBCmd.Parameters("@No_Sequencia").Value = .NoSequencia
         Else
            DBCmd.Parameters("@No_Sequencia").Value = DBNull.Value
         End If

      End With

      Try
         DBCmd.ExecuteNonQuery()
      Catch ex As SqlException
         Throw New ExecuteSqlException(MergeSqlEParametro(DBCmd, ex), ex)
      Catch ex As Exception
         Throw ex
      End Try

   End Sub

   ''' <summary>
   ''' Uses the same mapping as _incluir (0 becomes NULL, Nothing text becomes empty) but on the
   ''' update command, so both keys identify the row to change.
   ''' </summary>
   Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef AndamentoFechamentoDiarioBO As AndamentoFechamentoDiarioBO) Implements IAndamentoFechamentoDiarioDAL._alterar

      Dim DBCmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

      With AndamentoFechamentoDiarioBO

         If .CdPessoaUsuaria <> Nothing Then
            DBCmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
         Else
            DBCmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
         End If

         If .DsEvento IsNot Nothing Then
            DBCmd.Parameters("@Ds_Evento").Value = .DsEvento
         Else
            DBCmd.Parameters("@Ds_Evento").Value = String.Empty
         End If

         If .NoSequencia <> Nothing Then
            DBCmd.Parameters("@No_Sequencia").Value = .NoSequencia
         Else
            DBCmd.Parameters("@No_Sequencia").Value = DBNull.Value
         End If

      End With

      Try
         DBCmd.ExecuteNonQuery()
      Catch ex As SqlException
         Throw New ExecuteSqlException(MergeSqlEParametro(DBCmd, ex), ex)
      Catch ex As Exception
         Throw ex
      End Try

   End Sub

   ''' <summary>
   ''' The keys passed to _consultarComandoExcluir only create the parameters, and their values are
   ''' assigned afterwards.
   ''' </summary>
   Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoSequencia As Integer) Implements IAndamentoFechamentoDiarioDAL._excluir

      Dim DBCmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoSequencia)

      ' Unlike the insert and update paths, 0 is bound literally here and not mapped to NULL.
      DBCmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
      DBCmd.Parameters("@No_Sequencia").Value = NoSequencia

      Try
         DBCmd.ExecuteNonQuery()
      Catch ex As SqlException
         Throw New ExecuteSqlException(MergeSqlEParametro(DBCmd, ex), ex)
      Catch ex As Exception
         Throw ex
      End Try

   End Sub

   ''' <summary>
   ''' Reports a match when the first column of the first row converts to a non-empty string.
   ''' </summary>
   Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoSequencia As Integer) As Boolean Implements IAndamentoFechamentoDiarioDAL._existe

      Dim SQL As String = AndamentoFechamentoDiarioDALSQL._existeSQLSelect(CdPessoaUsuaria, NoSequencia)

      Dim DBCmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlClient.SqlConnection))

      If CdPessoaUsuaria <> Nothing Then
         With DBCmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
         End With
      End If
      If NoSequencia <> Nothing Then
         With DBCmd
            .Parameters.Add("@NoSequencia", SqlDbType.Int)
            .Parameters("@NoSequencia").Value = NoSequencia
         End With
      End If

      Try
         ' With no row, ExecuteScalar returns Nothing, and VB string comparison treats Nothing as
         ' equal to String.Empty, so the result is False. A row whose value is an empty string
         ' also counts as not found.
         Dim vChamada As String = CStr(DBCmd.ExecuteScalar)
         If vChamada <> String.Empty Then
            ' Registro Encontrado
            Return True
         Else
            ' Registro não encontrado
            Return False
         End If
      Catch ex As SqlException
         Throw New ExecuteSqlException(MergeSqlEParametro(DBCmd, ex), ex)
      Catch ex As Exception
         Throw ex
      End Try

   End Function

   ''' <summary>
   ''' Returns the single value of the identifier query. If no row comes back, CInt(Nothing) gives
   ''' 0.
   ''' </summary>
   Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IAndamentoFechamentoDiarioDAL._consultarIdentificador

      Dim SQL As String = AndamentoFechamentoDiarioDALSQL._consultarSQLSelectIdentificador()

      Dim DBCmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))

      Try
         Return CInt(DBCmd.ExecuteScalar)
      Catch ex As SqlException
         Throw New ExecuteSqlException(MergeSqlEParametro(DBCmd, ex), ex)
      Catch ex As Exception
         Throw ex
      End Try

   End Function

   ''' <summary>
   ''' Returns the stored checksum for the key pair, with 0 standing for both a NULL checksum and a
   ''' checksum of 0.
   ''' </summary>
   Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoSequencia As Integer) As Integer Implements IAndamentoFechamentoDiarioDAL._obterNoCheckSum

      Dim SQL As String = AndamentoFechamentoDiarioDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoSequencia)

      Dim DBCmd As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))

      If CdPessoaUsuaria <> Nothing Then
         With DBCmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
         End With
      End If
      If NoSequencia <> Nothing Then
         With DBCmd
            .Parameters.Add("@NoSequencia", SqlDbType.Int)
            .Parameters("@NoSequencia").Value = NoSequencia
         End With
      End If

      Dim NoCheckSum As Integer

      Try
         ' The query runs once for the DBNull test and again to read the value, so each non-null
         ' lookup makes two database round-trips.
         If IsDBNull(DBCmd.ExecuteScalar) Then
            NoCheckSum = Nothing
         Else
            NoCheckSum = CInt(DBCmd.ExecuteScalar())
         End If

         Return NoCheckSum
      Catch ex As SqlException
         Throw New ExecuteSqlException(MergeSqlEParametro(DBCmd, ex), ex)
      Catch ex As Exception
         Throw ex
      End Try

   End Function

#Region " DBCommand "

   ''' <summary>
   ''' Builds the insert command with all three parameters declared but no values set. Callers must
   ''' fill every parameter before executing it.
   ''' </summary>
   Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

      Dim SQL As String = AndamentoFechamentoDiarioDALSQL._consultarSQLInsert()

      Dim DBCmd As New SqlCommand(SQL, CType(conexao, SqlConnection))

      With DBCmd
         ' The fourth argument names the source column, which only matters if the command is used
         ' with a data adapter. 200 is the declared size of the varchar event text.
         .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
         .Parameters.Add("@Ds_Evento", SqlDbType.VarChar, 200, "Ds_Evento")
         .Parameters.Add("@No_Sequencia", SqlDbType.Int, 10, "No_Sequencia")
      End With

      Return DBCmd

   End Function

   Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

      Dim SQL As String = AndamentoFechamentoDiarioDALSQL._consultarSQLUpdate()

      Dim DBCmd As New SqlCommand(SQL, CType(conexao, SqlConnection))

      With DBCmd
         .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
         .Parameters.Add("@Ds_Evento", SqlDbType.VarChar, 200, "Ds_Evento")
         .Parameters.Add("@No_Sequencia", SqlDbType.Int, 10, "No_Sequencia")
      End With

      Return DBCmd

   End Function

   ''' <summary>
   ''' Declares only the two key parameters, matching the delete statement's need for the key pair
   ''' alone. The key arguments are not read here.
   ''' </summary>
   Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef NoSequencia As Integer) As DbCommand

      Dim SQL As String = AndamentoFechamentoDiarioDALSQL._consultarSQLDelete()

      Dim DBCmd As New SqlCommand(SQL, CType(conexao, SqlConnection))

      With DBCmd
         .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
         .Parameters.Add("@No_Sequencia", SqlDbType.Int, 10, "No_Sequencia")
      End With

      Return DBCmd

   End Function

#End Region

End Class
