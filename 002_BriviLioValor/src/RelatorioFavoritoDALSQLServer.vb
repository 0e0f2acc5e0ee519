' Implements IRelatorioFavoritoDAL for SQL Server. Each method gets its SQL text from
' RelatorioFavoritoDALSQL, builds a SqlCommand on BDados.Conexao, binds integer key parameters and
' runs it. The read methods bind a parameter only for each key that is non-zero. The write methods
' take ready-made commands from the private _consultarComando helpers and fill every parameter. A
' SqlException raised while running a command is rethrown as ExecuteSqlException with the original
' as its inner exception, and no command or reader is closed here.
Imports BriviLio.Valor.Comum

Public Class RelatorioFavoritoDALSqlServer
  Implements IRelatorioFavoritoDAL

  ''' <summary>
  ''' Returns an open reader over the rows the select produces; the caller must read and close it,
  ''' since nothing here disposes the reader or the command.
  ''' </summary>
  Private Function IRelatorioFavoritoDAL_consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdRelatorio As Integer = 0, Optional ByVal CdUsuario As Integer = 0) As Data.Common.DbDataReader Implements IRelatorioFavoritoDAL._consultar
    Dim SQL As String
    Dim SQLComando As SqlClient.SqlCommand

    ' The same three keys go to the SQL builder, so the placeholders it emits must match the
    ' parameters bound below, which use the names without underscores (@CdPessoaUsuaria), unlike
    ' the insert, update and delete commands.
    SQL = RelatorioFavoritoDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdRelatorio, CdUsuario)
    SQLComando = New SqlClient.SqlCommand(SQL, BDados.Conexao)
    ' A key of zero binds no parameter. For example, CdRelatorio = 7 with the other two keys left
    ' at 0 binds only @CdRelatorio.
    If CdPessoaUsuaria <> 0 Then
      With SQLComando
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If
    If CdRelatorio <> 0 Then
      With SQLComando
        .Parameters.Add("@CdRelatorio", SqlDbType.Int)
        .Parameters("@CdRelatorio").Value = CdRelatorio
      End With
    End If
    If CdUsuario <> 0 Then
      With SQLComando
        .Parameters.Add("@CdUsuario", SqlDbType.Int)
        .Parameters("@CdUsuario").Value = CdUsuario
      End With
    End If

    Try
      ' With this overload, the reader keeps using BDados.Conexao until the caller closes it.
      Return SQLComando.ExecuteReader()
    Catch ex As SqlClient.SqlException
      ' The message is built from the failing command together with the exception, and the
      ' SqlException is kept as the inner exception.
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(SQLComando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Works like _consultar but uses the _obter select, and all three keys are required.
  ''' </summary>
  Private Function IRelatorioFavoritoDAL_obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRelatorio As Integer, ByRef CdUsuario As Integer) As Data.Common.DbDataReader Implements IRelatorioFavoritoDAL._obter
    Dim SQL As String
    Dim SQLComando As SqlClient.SqlCommand

    SQL = RelatorioFavoritoDALSQL._obterSQLSelect(CdPessoaUsuaria, CdRelatorio, CdUsuario)
    SQLComando = New SqlClient.SqlCommand(SQL, BDados.Conexao)
    ' Zero keys are skipped here too, so the _obter select text must not need a parameter for a
    ' key passed as zero.
    If CdPessoaUsuaria <> 0 Then
      With SQLComando
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If
    If CdRelatorio <> 0 Then
      With SQLComando
        .Parameters.Add("@CdRelatorio", SqlDbType.Int)
        .Parameters("@CdRelatorio").Value = CdRelatorio
      End With
    End If
    If CdUsuario <> 0 Then
      With SQLComando
        .Parameters.Add("@CdUsuario", SqlDbType.Int)
        .Parameters("@CdUsuario").Value = CdUsuario
      End With
    End If

    Try
      Return SQLComando.ExecuteReader()
    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(SQLComando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Inserts one row from the BO's key fields and the IcSincronizado flag.
  ''' </summary>
  Private Sub IRelatorioFavoritoDAL_incluir(ByRef BDados As BancoDeDados, ByRef RelatorioFavoritoBO As RelatorioFavoritoBO) Implements IRelatorioFavoritoDAL._incluir
    Dim SQLComando As Data.Common.DbCommand

    SQLComando = _consultarComandoIncluir(BDados.Conexao)
    With RelatorioFavoritoBO

      ' A key of zero is stored as database NULL rather than 0. For example, CdUsuario = 0 writes
      ' NULL into Cd_Usuario.
      If .CdPessoaUsuaria <> 0 Then
        SQLComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        SQLComando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If
      If .CdRelatorio <> 0 Then
        SQLComando.Parameters("@Cd_Relatorio").Value = .CdRelatorio
      Else
        SQLComando.Parameters("@Cd_Relatorio").Value = Convert.DBNull
      End If
      If .CdUsuario <> 0 Then
        SQLComando.Parameters("@Cd_Usuario").Value = .CdUsuario
      Else
        SQLComando.Parameters("@Cd_Usuario").Value = Convert.DBNull
      End If
      ' The flag is compared to DBNull rather than zero, so a False value is written as 0 and only
      ' DBNull becomes NULL.
      If Not IsDBNull(.IcSincronizado) Then
        SQLComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
      Else
        SQLComando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
      End If

    End With

    Try
      ' The number of affected rows is ignored, so no error is raised when nothing is written.
      SQLComando.ExecuteNonQuery()
    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(SQLComando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try

  End Sub

  ''' <summary>
  ''' Uses the same parameter rules as _incluir, including zero keys becoming NULL; which row is
  ''' changed depends on the update text from RelatorioFavoritoDALSQL.
  ''' </summary>
  Private Sub IRelatorioFavoritoDAL_alterar(ByRef BDados As BancoDeDados, ByRef RelatorioFavoritoBO As RelatorioFavoritoBO) Implements IRelatorioFavoritoDAL._alterar
    Dim SQLComando As Data.Common.DbCommand

    ' The update command declares the same four parameters as the insert, so the values below fill
    ' them in the same way.
    SQLComando = _consultarComandoAtualizar(BDados.Conexao)
    With RelatorioFavoritoBO

      If .CdPessoaUsuaria <> 0 Then
        SQLComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        SQLComando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If
      If .CdRelatorio <> 0 Then
        SQLComando.Parameters("@Cd_Relatorio").Value = .CdRelatorio
      Else
        SQLComando.Parameters("@Cd_Relatorio").Value = Convert.DBNull
      End If
      If .CdUsuario <> 0 Then
        SQLComando.Parameters("@Cd_Usuario").Value = .CdUsuario
      Else
        SQLComando.Parameters("@Cd_Usuario").Value = Convert.DBNull
      End If
      If Not IsDBNull(.IcSincronizado) Then
        SQLComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
      Else
        SQLComando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
      End If

    End With

    Try
      SQLComando.ExecuteNonQuery()
    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(SQLComando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try

  End Sub

  Private Sub IRelatorioFavoritoDAL_excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRelatorio As Integer, ByRef CdUsuario As Integer) Implements IRelatorioFavoritoDAL._excluir
    Dim SQLComando As Data.Common.DbCommand

    SQLComando = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdRelatorio, CdUsuario)
    ' Unlike insert and update, zero keys are bound as 0 and not as NULL.
    SQLComando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
    SQLComando.Parameters("@Cd_Relatorio").Value = CdRelatorio
    SQLComando.Parameters("@Cd_Usuario").Value = CdUsuario

    Try
      ' Deleting a key that matches no row completes without error, because the affected-row count
      ' is not checked.
      SQLComando.ExecuteNonQuery()
    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(SQLComando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  ''' <summary>
  ''' Answers whether the _existe select returns a non-empty first value for the given keys.
  ''' </summary>
  Private Function IRelatorioFavoritoDAL_existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRelatorio As Integer, ByRef CdUsuario As Integer) As Boolean Implements IRelatorioFavoritoDAL._existe
    Dim SQL As String
    Dim SQLComando As SqlClient.SqlCommand

    SQL = RelatorioFavoritoDALSQL._existeSQLSelect(CdPessoaUsuaria, CdRelatorio, CdUsuario)
    SQLComando = New SqlClient.SqlCommand(SQL, BDados.Conexao)
    If CdPessoaUsuaria <> 0 Then
      With SQLComando
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If
    If CdRelatorio <> 0 Then
      With SQLComando
        .Parameters.Add("@CdRelatorio", SqlDbType.Int)
        .Parameters("@CdRelatorio").Value = CdRelatorio
      End With
    End If
    If CdUsuario <> 0 Then
      With SQLComando
        .Parameters.Add("@CdUsuario", SqlDbType.Int)
        .Parameters("@CdUsuario").Value = CdUsuario
      End With
    End If

    Try
      Dim Retorno As String
      ' The scalar is converted to String. A result of Nothing (no rows) compares equal to
      ' String.Empty in Visual Basic, so it gives False, while a value such as 5 becomes "5" and
      ' gives True.
      Retorno = SQLComando.ExecuteScalar()
      If Retorno <> String.Empty Then
        Return True
      End If
      Return False
    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(SQLComando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Runs the identifier select with no parameters and converts its scalar result to Integer
  ''' implicitly.
  ''' </summary>
  Private Function IRelatorioFavoritoDAL_consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IRelatorioFavoritoDAL._consultarIdentificador
    Dim SQL As String
    Dim SQLComando As SqlClient.SqlCommand

    SQL = RelatorioFavoritoDALSQL._consultarSQLSelectIdentificador()
    SQLComando = New SqlClient.SqlCommand(SQL, BDados.Conexao)
    Try
      Return SQLComando.ExecuteScalar()
    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(SQLComando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Returns the integer value of the _obterNoCheckSum select for the given keys, with zero keys
  ''' binding no parameter as in the other reads.
  ''' </summary>
  Private Function IRelatorioFavoritoDAL_obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRelatorio As Integer, ByRef CdUsuario As Integer) As Integer Implements IRelatorioFavoritoDAL._obterNoCheckSum
    Dim SQL As String
    Dim SQLComando As SqlClient.SqlCommand

    SQL = RelatorioFavoritoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdRelatorio, CdUsuario)
    SQLComando = New SqlClient.SqlCommand(SQL, BDados.Conexao)
    If CdPessoaUsuaria <> 0 Then
      With SQLComando
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If
    If CdRelatorio <> 0 Then
      With SQLComando
        .Parameters.Add("@CdRelatorio", SqlDbType.Int)
        .Parameters("@CdRelatorio").Value = CdRelatorio
      End With
    End If
    If CdUsuario <> 0 Then
      With SQLComando
        .Parameters.Add("@CdUsuario", SqlDbType.Int)
        .Parameters("@CdUsuario").Value = CdUsuario
      End With
    End If

    Try
      ' A DBNull scalar, such as an aggregate over no matching rows, is reported as 0 instead of
      ' failing the conversion to Integer.
      If IsDBNull(SQLComando.ExecuteScalar()) Then
        Return 0
      Else
        Return SQLComando.ExecuteScalar()
      End If
    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(SQLComando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ' VERSÕES COM CONEXÃO NO COMANDO. A CONEXÃO NÃO FICARÁ MAIS NO BANCO DE DADOS

  Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
    Dim SQL As String
    Dim SQLComando As SqlClient.SqlCommand

    SQL = RelatorioFavoritoDALSQL._consultarSQLInsert()
    ' The command is bound to the given connection but not executed; the caller sets the parameter
    ' values and runs it.
    SQLComando = New SqlClient.SqlCommand(SQL, conexao)

    ' Each parameter also names its source column. Callers look parameters up by these exact
    ' names, so renaming one here breaks them.
    SQLComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
    SQLComando.Parameters.Add("@Cd_Relatorio", SqlDbType.Int, 10, "Cd_Relatorio")
    SQLComando.Parameters.Add("@Cd_Usuario", SqlDbType.Int, 10, "Cd_Usuario")
    ' Ic_Sincronizado is a Bit parameter, so the value assigned must convert to a boolean or be
    ' DBNull.
    SQLComando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

    Return SQLComando
  End Function

  Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
    Dim SQL As String
    Dim SQLComando As SqlClient.SqlCommand

    ' The update text must use the same four placeholders that are declared below.
    SQL = RelatorioFavoritoDALSQL._consultarSQLUpdate()
    SQLComando = New SqlClient.SqlCommand(SQL, conexao)

    SQLComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
    SQLComando.Parameters.Add("@Cd_Relatorio", SqlDbType.Int, 10, "Cd_Relatorio")
    SQLComando.Parameters.Add("@Cd_Usuario", SqlDbType.Int, 10, "Cd_Usuario")
    SQLComando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

    Return SQLComando
  End Function

  Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdRelatorio As Integer, ByRef CdUsuario As Integer) As Data.Common.DbCommand
    Dim SQL As String
    Dim SQLComando As SqlClient.SqlCommand

    SQL = RelatorioFavoritoDALSQL._consultarSQLDelete()
    ' Only the three key parameters are declared, with no flag. The key arguments are not read
    ' here, because _excluir assigns the values after this returns.
    SQLComando = New SqlClient.SqlCommand(SQL, conexao)

    SQLComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
    SQLComando.Parameters.Add("@Cd_Relatorio", SqlDbType.Int, 10, "Cd_Relatorio")
    SQLComando.Parameters.Add("@Cd_Usuario", SqlDbType.Int, 10, "Cd_Usuario")

    Return SQLComando
  End Function

End Class
