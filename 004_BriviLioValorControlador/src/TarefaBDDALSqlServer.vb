' Runs the task-table queries and commands against SQL Server through the connection held by a
' BancoDeDados object, with the SQL text coming from TarefaBDDALSql. Each method follows the same
' pattern: get the SQL, build a SqlCommand on BDados.Conexao, bind parameters, execute it, and
' turn any SqlException into an ExecuteSqlException whose message is built from the command and
' the error. Query methods return an open DbDataReader that the caller must read and close.
' Insert, update and delete take their commands from the private builders at the end of the class,
' which declare every parameter before values are bound.
Imports System.Data.Common

Public Class TarefaBDDALSqlServer
  Implements ITarefaBDDAL

#Region "Implementação ITarefaBDDAL"

  Private Sub _colocarClienteParaEmitirNFCeOffLine(ByRef BDados As BancoDeDados, ByVal NoInterface As Integer, ByVal QtMinutoOffLine As Integer) Implements ITarefaBDDAL._colocarClienteParaEmitirNFCeOffLine

    ' QtMinutoOffLine is not bound as a parameter; it goes to the SQL builder and so shapes the
    ' statement text itself. NoInterface is bound only when non-zero, because an Integer compared
    ' with Nothing is compared with 0.
    Dim sql As String = TarefaBDDALSql._colocarClienteParaEmitirNFCeOffLineSQL(QtMinutoOffLine)
    Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

    If NoInterface <> Nothing Then
      With cmd
        .Parameters.Add("@NoInterface", SqlDbType.Int)
        .Parameters("@NoInterface").Value = NoInterface
      End With
    End If

    Try
      cmd.ExecuteNonQuery()

    Catch ex As SqlClient.SqlException
      ' The SqlException stays as the inner exception, so the original error number and message
      ' are still available to callers.
      Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try

  End Sub

  Private Sub _colocarClienteParaEmitirNFCeOnLine(ByRef BDados As BancoDeDados, ByVal NoInterface As Integer) Implements ITarefaBDDAL._colocarClienteParaEmitirNFCeOnLine

    ' Same flow as the offline variant, but with no minute count, so the SQL text does not depend
    ' on the arguments.
    Dim sql As String = TarefaBDDALSql._colocarClienteParaEmitirNFCeOnLineSQL()
    Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

    If NoInterface <> Nothing Then
      With cmd
        .Parameters.Add("@NoInterface", SqlDbType.Int)
        .Parameters("@NoInterface").Value = NoInterface
      End With
    End If

    Try
      cmd.ExecuteNonQuery()

    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try

  End Sub

  Private Sub _atualizaTarefaBDComoConcluido(ByRef BDados As BancoDeDados, ByVal IdBD As Integer) Implements ITarefaBDDAL._atualizaTarefaBDComoConcluido

    Dim sql As String = TarefaBDDALSql._atualizaTarefaBDComoConcluidoSQL()
    Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

    ' An IdBD of 0 adds no @IdBD parameter, so if the statement refers to @IdBD, SQL Server
    ' reports an undeclared variable and the catch below wraps that error.
    If IdBD <> Nothing Then
      With cmd
        .Parameters.Add("@IdBD", SqlDbType.Int)
        .Parameters("@IdBD").Value = IdBD
      End With
    End If

    Try
      cmd.ExecuteNonQuery()

    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try

  End Sub

  ''' <summary>
  ''' Each optional argument is both passed to the SQL builder and bound as a parameter only when it
  ''' differs from its "absent" value, so the two must agree on those values. Zero means absent for
  ''' the ids, the default DateTime means absent for DtConclusao, and -1 means absent for
  ''' IcConcluido.
  ''' </summary>
  Friend Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal IdTarefaBD As Integer = Nothing, _
                                                     Optional ByVal DtConclusao As DateTime = Nothing, _
                                                     Optional ByVal IcConcluido As Integer = -1, _
                                                     Optional ByVal IdBD As Integer = Nothing, _
                                                     Optional ByVal IdCliente As Integer = Nothing) As DbDataReader Implements ITarefaBDDAL._consultar


		Dim sql As String = TarefaBDDAlSql._consultarSQLSelect(IdTarefaBD, DtConclusao, IcConcluido, IdBD, IdCliente)
		Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

		If IdTarefaBD <> Nothing Then
			With cmd
				.Parameters.Add("@IdTarefaBD", SqlDbType.Int)
				.Parameters("@IdTarefaBD").Value = IdTarefaBD
			End With
		End If

		If DtConclusao <> Nothing Then
			With cmd
				.Parameters.Add("@DtConclusao", SqlDbType.DateTime)
				.Parameters("@DtConclusao").Value = DtConclusao
			End With
		End If

		' -1 is used as the "no filter" marker because 0 is a real value here: IcConcluido = 0
		' binds a Bit false and filters on unfinished tasks, and 1 filters on finished ones.
		If IcConcluido <> -1 Then
			With cmd
				.Parameters.Add("@IcConcluido", SqlDbType.Bit)
				.Parameters("@IcConcluido").Value = IcConcluido
			End With
		End If

		If IdBD <> Nothing Then
			With cmd
				.Parameters.Add("@IdBD", SqlDbType.Int)
				.Parameters("@IdBD").Value = IdBD
			End With
		End If

		If IdCliente <> Nothing Then
			With cmd
				.Parameters.Add("@IdCliente", SqlDbType.Int)
				.Parameters("@IdCliente").Value = IdCliente
			End With
		End If


		Try
			' The reader is returned open on the shared connection, so it must be closed before
			' another command runs on that connection unless multiple active result sets are
			' enabled.
			Return cmd.ExecuteReader()

		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

  Friend Function _obter(ByRef BDados As BancoDeDados, ByRef IdTarefaBD As Integer) As DbDataReader Implements ITarefaBDDAL._obter

    Dim sql As String = TarefaBDDAlSql._obterSQLSelect(IdTarefaBD)
    Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

    If IdTarefaBD <> Nothing Then
      With cmd
        .Parameters.Add("@IdTarefaBD", SqlDbType.Int)
        .Parameters("@IdTarefaBD").Value = IdTarefaBD
      End With
    End If

    Try
      Return cmd.ExecuteReader()

    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try

  End Function

  ''' <summary>
  ''' Values are copied from the business object onto the prebuilt insert command. Zero ids and a
  ''' default DtConclusao are sent as NULL, but Nothing strings are sent as empty strings, so the
  ''' text columns get "" rather than NULL.
  ''' </summary>
  Friend Sub _incluir(ByRef BDados As BancoDeDados, ByRef TarefaBDBO As TarefaBDBO) Implements ITarefaBDDAL._incluir

    Dim cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)

    With TarefaBDBO

      If TarefaBDBO.IdTarefaBD <> Nothing Then
        cmd.Parameters("@IdTarefaBD").Value = TarefaBDBO.IdTarefaBD
      Else
        cmd.Parameters("@IdTarefaBD").Value = Convert.DBNull
      End If

      If TarefaBDBO.DsTarefaBD IsNot Nothing Then
        cmd.Parameters("@DsTarefaBD").Value = TarefaBDBO.DsTarefaBD
      Else
        cmd.Parameters("@DsTarefaBD").Value = String.Empty
      End If

      If TarefaBDBO.DsTituloTarefaBD IsNot Nothing Then
        cmd.Parameters("@DsTituloTarefaBD").Value = TarefaBDBO.DsTituloTarefaBD
      Else
        cmd.Parameters("@DsTituloTarefaBD").Value = String.Empty
      End If

      If TarefaBDBO.DtConclusao <> Nothing Then
        cmd.Parameters("@DtConclusao").Value = TarefaBDBO.DtConclusao
      Else
        cmd.Parameters("@DtConclusao").Value = Convert.DBNull
      End If

      ' Only a DBNull value is sent as NULL here; any other value, including 0, is bound to the
      ' Bit parameter as is.
      If Not IsDBNull(TarefaBDBO.IcConcluido) Then
        cmd.Parameters("@IcConcluido").Value = TarefaBDBO.IcConcluido
      Else
        cmd.Parameters("@IcConcluido").Value = Convert.DBNull
      End If

      If TarefaBDBO.IdBD <> Nothing Then
        cmd.Parameters("@IdBD").Value = TarefaBDBO.IdBD
      Else
        cmd.Parameters("@IdBD").Value = Convert.DBNull
      End If

      ' As with IcConcluido, NoTipoTarefa becomes NULL only when it holds DBNull, not when it is
      ' zero.
      If Not IsDBNull(TarefaBDBO.NoTipoTarefa) Then
        cmd.Parameters("@NoTipoTarefa").Value = TarefaBDBO.NoTipoTarefa
      Else
        cmd.Parameters("@NoTipoTarefa").Value = Convert.DBNull
      End If


    End With

    Try
      cmd.ExecuteNonQuery()

    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try

  End Sub

  ''' <summary>
  ''' Binding rules match _incluir field by field, so a change to how one field maps to NULL or ""
  ''' should be made in both methods.
  ''' </summary>
  Friend Sub _alterar(ByRef BDados As BancoDeDados, ByRef TarefaBDBO As TarefaBDBO) Implements ITarefaBDDAL._alterar

    Dim cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

    With TarefaBDBO

      If TarefaBDBO.IdTarefaBD <> Nothing Then
        cmd.Parameters("@IdTarefaBD").Value = TarefaBDBO.IdTarefaBD
      Else
        cmd.Parameters("@IdTarefaBD").Value = Convert.DBNull
      End If

      If TarefaBDBO.DsTarefaBD IsNot Nothing Then
        cmd.Parameters("@DsTarefaBD").Value = TarefaBDBO.DsTarefaBD
      Else
        cmd.Parameters("@DsTarefaBD").Value = String.Empty
      End If

      If TarefaBDBO.DsTituloTarefaBD IsNot Nothing Then
        cmd.Parameters("@DsTituloTarefaBD").Value = TarefaBDBO.DsTituloTarefaBD
      Else
        cmd.Parameters("@DsTituloTarefaBD").Value = String.Empty
      End If

      If TarefaBDBO.DtConclusao <> Nothing Then
        cmd.Parameters("@DtConclusao").Value = TarefaBDBO.DtConclusao
      Else
        cmd.Parameters("@DtConclusao").Value = Convert.DBNull
      End If

      If Not IsDBNull(TarefaBDBO.IcConcluido) Then
        cmd.Parameters("@IcConcluido").Value = TarefaBDBO.IcConcluido
      Else
        cmd.Parameters("@IcConcluido").Value = Convert.DBNull
      End If

      If TarefaBDBO.IdBD <> Nothing Then
        cmd.Parameters("@IdBD").Value = TarefaBDBO.IdBD
      Else
        cmd.Parameters("@IdBD").Value = Convert.DBNull
      End If

      If Not IsDBNull(TarefaBDBO.NoTipoTarefa) Then
        cmd.Parameters("@NoTipoTarefa").Value = TarefaBDBO.NoTipoTarefa
      Else
        cmd.Parameters("@NoTipoTarefa").Value = Convert.DBNull
      End If

    End With

    Try
      cmd.ExecuteNonQuery()

    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try

  End Sub

  Friend Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdTarefaBD As Integer) Implements ITarefaBDDAL._excluir

    ' The command comes back with @IdTarefaBD declared but no value, so it is assigned here.
    ' Unlike the other methods, a value of 0 is still bound.
    Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, IdTarefaBD)

    cmd.Parameters("@IdTarefaBD").Value = IdTarefaBD

    Try
      cmd.ExecuteNonQuery()

    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try

  End Sub

  ''' <summary>
  ''' The result is taken as text: a NULL result (no row) read as Nothing compares equal to
  ''' String.Empty in Visual Basic, so it gives False. Any non-empty scalar, for example "1", gives
  ''' True.
  ''' </summary>
  Friend Function _existe(ByRef BDados As BancoDeDados, ByRef IdTarefaBD As Integer) As Boolean Implements ITarefaBDDAL._existe

    Dim sql As String = TarefaBDDAlSql._existeSQLSelect(IdTarefaBD)
    Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

    If IdTarefaBD <> Nothing Then
      With cmd
        .Parameters.Add("@IdTarefaBD", SqlDbType.Int)
        .Parameters("@IdTarefaBD").Value = IdTarefaBD
      End With
    End If

    Try
      ' The Object returned by ExecuteScalar is converted implicitly to String, which relies on
      ' late binding being allowed.
      Dim _ret As String = cmd.ExecuteScalar()

      If _ret <> String.Empty Then

        Return True

      End If

      Return False

    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try

  End Function

  ''' <summary>
  ''' The statement takes no parameters; the scalar it returns is converted implicitly to Integer on
  ''' return.
  ''' </summary>
  Friend Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITarefaBDDAL._consultarIdentificador

    Dim sql As String = TarefaBDDAlSql._consultarSQLSelectIdentificador()
    Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)


    Try

      Return cmd.ExecuteScalar()

    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try

  End Function

  Friend Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdTarefaBD As Integer) As Integer Implements ITarefaBDDAL._obterNoCheckSum

    Dim sql As String = TarefaBDDAlSql._obterNoCheckSumSQLSelect(IdTarefaBD)
    Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

    If IdTarefaBD <> Nothing Then
      With cmd
        .Parameters.Add("@IdTarefaBD", SqlDbType.Int)
        .Parameters("@IdTarefaBD").Value = IdTarefaBD
      End With
    End If

    Try

      ' ExecuteScalar runs once to test for DBNull and again to fetch the value, so the query
      ' reaches the server twice when a value exists. A NULL result becomes Nothing, which the
      ' Integer return type turns into 0.
      If IsDBNull(cmd.ExecuteScalar()) Then
        Return Nothing
      Else
        Return cmd.ExecuteScalar()
      End If

    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try

  End Function

#End Region

  ''' <summary>
  ''' Builds the insert command with all seven parameters declared but unset; _incluir then fills
  ''' each value by name, so the names here must match the ones used there and in the SQL text.
  ''' </summary>
  Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

    ' For the Int, DateTime and Bit parameters these sizes are passed along but have no effect,
    ' since those SQL Server types have fixed sizes. Only the two VarChar sizes, 8000 and 150, set
    ' a declared length.
    Const IDTAREFABD_NUMRICOS As Integer = 10
    Const DSTAREFABD_NUMRICOS As Integer = 8000
    Const DSTITULOTAREFABD_NUMRICOS As Integer = 150
    Const DTCONCLUSAO_NUMRICOS As Integer = 10
    Const ICCONCLUIDO_NUMRICOS As Integer = 6
    Const IDBD_NUMRICOS As Integer = 10
    Const NOTIPOTAREFA_NUMRICOS As Integer = 10

    Dim sql As String = TarefaBDDAlSql._consultarSQLInsert()
    Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)

    ' The fourth argument is the source column name, used when the command is driven by a
    ' DataAdapter mapping rather than by the explicit value assignment done in _incluir.
    cmd.Parameters.Add("@IdTarefaBD", SqlDbType.Int, IDTAREFABD_NUMRICOS, "IdTarefaBD")
    cmd.Parameters.Add("@DsTarefaBD", SqlDbType.VarChar, DSTAREFABD_NUMRICOS, "DsTarefaBD")
    cmd.Parameters.Add("@DsTituloTarefaBD", SqlDbType.VarChar, DSTITULOTAREFABD_NUMRICOS, "DsTituloTarefaBD")
    cmd.Parameters.Add("@DtConclusao", SqlDbType.DateTime, DTCONCLUSAO_NUMRICOS, "DtConclusao")
    cmd.Parameters.Add("@IcConcluido", SqlDbType.Bit, ICCONCLUIDO_NUMRICOS, "IcConcluido")
    cmd.Parameters.Add("@IdBD", SqlDbType.Int, IDBD_NUMRICOS, "IdBD")
    cmd.Parameters.Add("@NoTipoTarefa", SqlDbType.Int, NOTIPOTAREFA_NUMRICOS, "NoTipoTarefa")

    Return cmd

  End Function

  ''' <summary>
  ''' Declares the same seven parameters as the insert builder, so _alterar can bind them with
  ''' identical code; the update SQL decides which one identifies the row.
  ''' </summary>
  Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

    Const IDTAREFABD_NUMRICOS As Integer = 10
    Const DSTAREFABD_NUMRICOS As Integer = 8000
    Const DSTITULOTAREFABD_NUMRICOS As Integer = 150
    Const DTCONCLUSAO_NUMRICOS As Integer = 10
    Const ICCONCLUIDO_NUMRICOS As Integer = 6
    Const IDBD_NUMRICOS As Integer = 10
    Const NOTIPOTAREFA_NUMRICOS As Integer = 10

    Dim sql As String = TarefaBDDAlSql._consultarSQLUpdate()
    Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)

    cmd.Parameters.Add("@IdTarefaBD", SqlDbType.Int, IDTAREFABD_NUMRICOS, "IdTarefaBD")
    cmd.Parameters.Add("@DsTarefaBD", SqlDbType.VarChar, DSTAREFABD_NUMRICOS, "DsTarefaBD")
    cmd.Parameters.Add("@DsTituloTarefaBD", SqlDbType.VarChar, DSTITULOTAREFABD_NUMRICOS, "DsTituloTarefaBD")
    cmd.Parameters.Add("@DtConclusao", SqlDbType.DateTime, DTCONCLUSAO_NUMRICOS, "DtConclusao")
    cmd.Parameters.Add("@IcConcluido", SqlDbType.Bit, ICCONCLUIDO_NUMRICOS, "IcConcluido")
    cmd.Parameters.Add("@IdBD", SqlDbType.Int, IDBD_NUMRICOS, "IdBD")
    cmd.Parameters.Add("@NoTipoTarefa", SqlDbType.Int, NOTIPOTAREFA_NUMRICOS, "NoTipoTarefa")

    Return cmd

  End Function

  ''' <summary>
  ''' The IdTarefaBD argument is not read here; the value is bound afterwards by _excluir.
  ''' </summary>
  Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef IdTarefaBD As Integer) As DbCommand

    Const IDTAREFABD_NUMRICOS As Integer = 10

    Dim sql As String = TarefaBDDAlSql._consultarSQLDelete()
    Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)

    cmd.Parameters.Add("@IdTarefaBD", SqlDbType.Int, IDTAREFABD_NUMRICOS, "IdTarefaBD")

    Return cmd

  End Function

End Class
