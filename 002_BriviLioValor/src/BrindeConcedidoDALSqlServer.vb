''' <summary>
''' Reads, inserts, updates, deletes and checks records keyed by CdBrindeConcedido together with
''' CdPessoaUsuaria, and maintains and validates PAF checksums for single records and for the whole
''' table, all against SQL Server. Each interface method gets its SQL text from
''' BrindeConcedidoDALSQL, builds a SqlCommand on BDados.Conexao, binds typed parameters and
''' executes it. Inserts, updates, deletes and the record checksum update take prebuilt commands
''' from the helpers in the Metodos region and then fill in the values. The class keeps no state of
''' its own; every call works only through the BancoDeDados it receives. Any SqlException is
''' rethrown as ExecuteSqlException.
''' </summary>
Public Class BrindeConcedidoDALSqlServer
  Implements IBrindeConcedidoDAL
  ''' <summary>
  ''' Returns an open reader filtered by whichever of the five arguments are non-zero. A zero
  ''' argument means no parameter is bound for that column.
  ''' </summary>
  Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdBrindeConcedido As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional CdPromocao As Integer = 0, Optional CdTipoNF As Integer = 0, Optional NoNota As Integer = 0) As System.Data.Common.DbDataReader Implements IBrindeConcedidoDAL._consultar

    Dim sql As String
    ' The SQL builder receives the same five arguments, so the placeholders in its text have to
    ' line up with the parameters added below for each combination of zero and non-zero values.
    sql = BrindeConcedidoDALSQL._consultarSQLSelect(CdBrindeConcedido, CdPessoaUsuaria, CdPromocao, CdTipoNF, NoNota)

    ' BDados.Conexao must hold a SqlConnection; any other DbConnection makes DirectCast throw
    ' InvalidCastException before the query runs.
    Dim comm As New SqlClient.SqlCommand(sql, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
    ' For example, with CdPromocao = 7 and every other argument 0, only @CdPromocao is added to
    ' the command.
    If CdBrindeConcedido <> 0 Then
      With comm
        .Parameters.Add("@CdBrindeConcedido", SqlDbType.Int)
        .Parameters("@CdBrindeConcedido").Value = CdBrindeConcedido
      End With 'comm
    End If
    If CdPessoaUsuaria <> 0 Then
      With comm
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With 'comm
    End If
    If CdPromocao <> 0 Then
      With comm
        .Parameters.Add("@CdPromocao", SqlDbType.Int)
        .Parameters("@CdPromocao").Value = CdPromocao
      End With 'comm
    End If
    If CdTipoNF <> 0 Then
      With comm
        .Parameters.Add("@CdTipoNF", SqlDbType.Int)
        .Parameters("@CdTipoNF").Value = CdTipoNF
      End With 'comm
    End If
    If NoNota <> 0 Then
      With comm
        .Parameters.Add("@NoNota", SqlDbType.Int)
        .Parameters("@NoNota").Value = NoNota
      End With 'comm
    End If

    Try
      Dim dr As SqlClient.SqlDataReader
      ' The reader is returned still open on BDados.Conexao, so the caller owns it and must close
      ' it. Unless the connection allows multiple active result sets, the caller cannot run
      ' another command on that connection until the reader is closed.
      dr = comm.ExecuteReader()
      Return dr
    Catch ex As SqlClient.SqlException
      ' The new ExecuteSqlException carries a message built by MergeSqlEParametro from the command
      ' and the error. The original SqlException is kept as its inner exception.
      Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
    Catch ex As Exception
      ' Errors other than SqlException are rethrown as they are, so callers only see
      ' ExecuteSqlException for database errors.
      Throw ex
    End Try
  End Function
  ''' <summary>
  ''' Reads one record by its two key parts. The same zero-means-unbound rule as _consultar applies
  ''' to each key part.
  ''' </summary>
  Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdBrindeConcedido As Integer, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader Implements IBrindeConcedidoDAL._obter
    Dim sql As String

    ' The builder sees both key values, so its text must use exactly the placeholders added for
    ' the non-zero keys.
    sql = BrindeConcedidoDALSQL._obterSQLSelect(CdBrindeConcedido, CdPessoaUsuaria)

    Dim comm As New SqlClient.SqlCommand(sql, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
    If CdBrindeConcedido <> 0 Then
      With comm
        .Parameters.Add("@CdBrindeConcedido", SqlDbType.Int)
        .Parameters("@CdBrindeConcedido").Value = CdBrindeConcedido
      End With 'comm
    End If
    If CdPessoaUsuaria <> 0 Then
      With comm
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With 'comm
    End If
    Try
      Dim dr As SqlClient.SqlDataReader
      dr = comm.ExecuteReader()
      Return dr
    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function
  ''' <summary>
  ''' Returns an open reader filtered by person, note type and note number. The caller must close
  ''' it, as with _consultar.
  ''' </summary>
  Private Function _consultarBrindeConcedido(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As System.Data.Common.DbDataReader Implements IBrindeConcedidoDAL._consultarBrindeConcedido
    Dim sql As String

    ' The SQL is fetched without arguments, so its text stays the same whatever the filters are.
    ' Only the set of bound parameters changes with which arguments are non-zero.
    sql = BrindeConcedidoDALSQL._consultarBrindeConcedidoSQL()

    Dim comm As New SqlClient.SqlCommand(sql, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

    If CdPessoaUsuaria <> 0 Then
      With comm
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With 'comm
    End If
    If CdTipoNF <> 0 Then
      With comm
        .Parameters.Add("@CdTipoNF", SqlDbType.Int)
        .Parameters("@CdTipoNF").Value = CdTipoNF
      End With 'comm
    End If
    If NoNota <> 0 Then
      With comm
        .Parameters.Add("@NoNota", SqlDbType.Int)
        .Parameters("@NoNota").Value = NoNota
      End With 'comm
    End If

    Try
      Dim dr As SqlClient.SqlDataReader
      dr = comm.ExecuteReader
      Return dr
    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function
  ''' <summary>
  ''' Inserts one record. The prebuilt insert command already declares all thirteen parameters, and
  ''' this method only assigns their values from the BO.
  ''' </summary>
  Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef BrindeConcedidoBO As BrindeConcedidoBO) Implements IBrindeConcedidoDAL._incluir
    With BDados
      ' The helper must run first because the value assignments below look parameters up by name.
      ' A name missing from the helper would fail at lookup.
      Dim comm As System.Data.Common.DbCommand = _consultarComandoIncluir(.Conexao)
      With BrindeConcedidoBO
      ' Any property equal to Nothing, the default of its type, is sent as DBNull. For example,
      ' CdBrinde = 0 inserts NULL into Cd_Brinde rather than 0, and a DtEmissao left at its
      ' default also becomes NULL.
      If .CdBrinde <> Nothing Then
        comm.Parameters("@Cd_Brinde").Value = .CdBrinde
      Else
        comm.Parameters("@Cd_Brinde").Value = Convert.DBNull
      End If
      If .CdBrindeConcedido <> Nothing Then
        comm.Parameters("@Cd_BrindeConcedido").Value = .CdBrindeConcedido
      Else
        comm.Parameters("@Cd_BrindeConcedido").Value = Convert.DBNull
      End If
      If .CdPessoaUsuaria <> Nothing Then
        comm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        comm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If
      If .CdProduto <> Nothing Then
        comm.Parameters("@Cd_Produto").Value = .CdProduto
      Else
        comm.Parameters("@Cd_Produto").Value = Convert.DBNull
      End If
      If .CdPromocao <> Nothing Then
        comm.Parameters("@Cd_Promocao").Value = .CdPromocao
      Else
        comm.Parameters("@Cd_Promocao").Value = Convert.DBNull
      End If
      If .DtEmissao <> Nothing Then
        comm.Parameters("@Dt_Emissao").Value = .DtEmissao
      Else
        comm.Parameters("@Dt_Emissao").Value = Convert.DBNull
      End If
      ' IcSincronizado, QtBrinde and QtProduto are tested with IsDBNull instead of against
      ' Nothing. A False flag or a zero quantity is therefore stored as itself, and only an actual
      ' DBNull value becomes NULL.
      If Not IsDBNull(.IcSincronizado) Then
        comm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
      Else
        comm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
      End If
      If .NoCupomFiscal <> Nothing Then
        comm.Parameters("@No_CupomFiscal").Value = .NoCupomFiscal
      Else
        comm.Parameters("@No_CupomFiscal").Value = Convert.DBNull
      End If
      If .NoImpressora <> Nothing Then
        comm.Parameters("@No_Impressora").Value = .NoImpressora
      Else
        comm.Parameters("@No_Impressora").Value = Convert.DBNull
      End If
      If Not IsDBNull(.QtBrinde) Then
        comm.Parameters("@Qt_Brinde").Value = .QtBrinde
      Else
        comm.Parameters("@Qt_Brinde").Value = Convert.DBNull
      End If
      If Not IsDBNull(.QtProduto) Then
        comm.Parameters("@Qt_Produto").Value = .QtProduto
      Else
        comm.Parameters("@Qt_Produto").Value = Convert.DBNull
      End If
      If .CdTipoNF <> Nothing Then
        comm.Parameters("@Cd_TipoNF").Value = .CdTipoNF
      Else
        comm.Parameters("@Cd_TipoNF").Value = Convert.DBNull
      End If
      If .NoNota <> Nothing Then
        comm.Parameters("@No_Nota").Value = .NoNota
      Else
        comm.Parameters("@No_Nota").Value = Convert.DBNull
      End If

      End With 'BrindeConcedidoBO
      ' The number of affected rows is not checked, so an insert that changes nothing is not
      ' reported to the caller.
      Try
        comm.ExecuteNonQuery()
      Catch ex As SqlClient.SqlException
        Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
      Catch ex As Exception
        Throw ex
      End Try
    End With 'BDados
  End Sub
  ''' <summary>
  ''' Updates one record. It uses the same value mapping as _incluir but with the update command
  ''' from _consultarComandoAtualizar, which declares the same thirteen parameters.
  ''' </summary>
  Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef BrindeConcedidoBO As BrindeConcedidoBO) Implements IBrindeConcedidoDAL._alterar
    With BDados
      Dim comm As System.Data.Common.DbCommand = _consultarComandoAtualizar(.Conexao)
      With BrindeConcedidoBO
      If .CdBrinde <> Nothing Then
        comm.Parameters("@Cd_Brinde").Value = .CdBrinde
      Else
        comm.Parameters("@Cd_Brinde").Value = Convert.DBNull
      End If
      ' The key parts go through the same Nothing test, so a zero CdBrindeConcedido or
      ' CdPessoaUsuaria is bound as NULL. Whatever the update SQL does with a NULL key decides
      ' which rows change.
      If .CdBrindeConcedido <> Nothing Then
        comm.Parameters("@Cd_BrindeConcedido").Value = .CdBrindeConcedido
      Else
        comm.Parameters("@Cd_BrindeConcedido").Value = Convert.DBNull
      End If
      If .CdPessoaUsuaria <> Nothing Then
        comm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        comm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If
      If .CdProduto <> Nothing Then
        comm.Parameters("@Cd_Produto").Value = .CdProduto
      Else
        comm.Parameters("@Cd_Produto").Value = Convert.DBNull
      End If
      If .CdPromocao <> Nothing Then
        comm.Parameters("@Cd_Promocao").Value = .CdPromocao
      Else
        comm.Parameters("@Cd_Promocao").Value = Convert.DBNull
      End If
      If .DtEmissao <> Nothing Then
        comm.Parameters("@Dt_Emissao").Value = .DtEmissao
      Else
        comm.Parameters("@Dt_Emissao").Value = Convert.DBNull
      End If
      ' As in _incluir, these three fields become NULL only when they actually hold DBNull.
      If Not IsDBNull(.IcSincronizado) Then
        comm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
      Else
        comm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
      End If
      If .NoCupomFiscal <> Nothing Then
        comm.Parameters("@No_CupomFiscal").Value = .NoCupomFiscal
      Else
        comm.Parameters("@No_CupomFiscal").Value = Convert.DBNull
      End If
      If .NoImpressora <> Nothing Then
        comm.Parameters("@No_Impressora").Value = .NoImpressora
      Else
        comm.Parameters("@No_Impressora").Value = Convert.DBNull
      End If
      If Not IsDBNull(.QtBrinde) Then
        comm.Parameters("@Qt_Brinde").Value = .QtBrinde
      Else
        comm.Parameters("@Qt_Brinde").Value = Convert.DBNull
      End If
      If Not IsDBNull(.QtProduto) Then
        comm.Parameters("@Qt_Produto").Value = .QtProduto
      Else
        comm.Parameters("@Qt_Produto").Value = Convert.DBNull
      End If
      If .CdTipoNF <> Nothing Then
        comm.Parameters("@Cd_TipoNF").Value = .CdTipoNF
      Else
        comm.Parameters("@Cd_TipoNF").Value = Convert.DBNull
      End If
      If .NoNota <> Nothing Then
        comm.Parameters("@No_Nota").Value = .NoNota
      Else
        comm.Parameters("@No_Nota").Value = Convert.DBNull
      End If

      End With 'BrindeConcedidoBO
      ' No row count is returned, so an update whose key matches no record ends without an error.
      Try
        comm.ExecuteNonQuery()
      Catch ex As SqlClient.SqlException
        Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
      Catch ex As Exception
        Throw ex
      End Try
    End With 'BDados
  End Sub
  ''' <summary>
  ''' Deletes the record identified by the two key parts. The values are bound as given, including
  ''' zero, with no Nothing-to-NULL mapping.
  ''' </summary>
  Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdBrindeConcedido As Integer, ByRef CdPessoaUsuaria As Integer) Implements IBrindeConcedidoDAL._excluir
    With BDados
      ' The helper declares @Cd_BrindeConcedido and @Cd_PessoaUsuaria, and the next two lines
      ' assign their values by those names.
      Dim comm As System.Data.Common.DbCommand = _consultarComandoExcluir(.Conexao, CdBrindeConcedido, CdPessoaUsuaria)
      comm.Parameters("@Cd_BrindeConcedido").Value = CdBrindeConcedido
      comm.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
      Try
        comm.ExecuteNonQuery()
      Catch ex As SqlClient.SqlException
        Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
      Catch ex As Exception
        Throw ex
      End Try
    End With 'BDados
  End Sub
  ''' <summary>
  ''' Reports whether the existence query returns a non-empty first column for the given key parts.
  ''' </summary>
  Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdBrindeConcedido As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IBrindeConcedidoDAL._existe
    Dim sql As String
    sql = BrindeConcedidoDALSQL._existeSQLSelect(CdBrindeConcedido, CdPessoaUsuaria)

    Dim comm As New SqlClient.SqlCommand(sql, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
    Dim resultado As String
    If CdBrindeConcedido <> 0 Then
      With comm
        .Parameters.Add("@CdBrindeConcedido", SqlDbType.Int)
        .Parameters("@CdBrindeConcedido").Value = CdBrindeConcedido
      End With 'comm
    End If
    ' A zero key part leaves its parameter unbound, just as in the read methods.
    If CdPessoaUsuaria <> 0 Then
      With comm
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With 'comm
    End If
    Try
      ' When the query returns no row, ExecuteScalar gives Nothing. CStr keeps it as Nothing, and
      ' VB compares Nothing as equal to String.Empty, so the method returns False. A first-column
      ' value such as 5 becomes "5" and gives True.
      resultado = CStr(comm.ExecuteScalar())
      If resultado <> String.Empty Then
        Return True
      End If
      Return False
    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function
  ''' <summary>
  ''' Runs the identifier query and returns its scalar result as an Integer.
  ''' </summary>
  Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IBrindeConcedidoDAL._consultarIdentificador
    Dim sql As String
    sql = BrindeConcedidoDALSQL._consultarSQLSelectIdentificador()
    Dim comm As New SqlClient.SqlCommand(sql, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
    Try
      ' If the query returns no row, ExecuteScalar gives Nothing and CInt turns that into 0.
      Return CInt(comm.ExecuteScalar())
    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function
  ''' <summary>
  ''' Returns the stored checksum for one record, with the same zero-means-unbound rule for each key
  ''' part.
  ''' </summary>
  Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdBrindeConcedido As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IBrindeConcedidoDAL._obterNoCheckSum
    Dim sql As String
    sql = BrindeConcedidoDALSQL._obterNoCheckSumSQLSelect(CdBrindeConcedido, CdPessoaUsuaria)
    Dim comm As New SqlClient.SqlCommand(sql, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
    If CdBrindeConcedido <> 0 Then
      With comm
        .Parameters.Add("@CdBrindeConcedido", SqlDbType.Int)
        .Parameters("@CdBrindeConcedido").Value = CdBrindeConcedido
      End With 'comm
    End If
    If CdPessoaUsuaria <> 0 Then
      With comm
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With 'comm
    End If
    Try
      ' Returning Nothing from an Integer function yields 0, so a NULL checksum reaches the caller
      ' as 0.
      If IsDBNull(comm.ExecuteScalar()) Then
        Return Nothing
      Else
        ' ExecuteScalar runs again here, so the value returned comes from a second execution of
        ' the query.
        Return CInt(comm.ExecuteScalar())
      End If
    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function
  ''' <summary>
  ''' Recomputes the stored checksum of one record. Only the two key parts are bound, and each
  ''' becomes DBNull when it equals Nothing.
  ''' </summary>
  Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef BrindeConcedidoBO As BrindeConcedidoBO) Implements IBrindeConcedidoDAL._atualizarCheckSumDeRegistroPAF
    With BDados
      Dim comm As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(.Conexao)
      With BrindeConcedidoBO
      If .CdBrindeConcedido <> Nothing Then
        comm.Parameters("@Cd_BrindeConcedido").Value = .CdBrindeConcedido
      Else
        comm.Parameters("@Cd_BrindeConcedido").Value = Convert.DBNull
      End If
      If .CdPessoaUsuaria <> Nothing Then
        comm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        comm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If
      End With 'BrindeConcedidoBO
      Try
        comm.ExecuteNonQuery()
      Catch ex As SqlClient.SqlException
        Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
      Catch ex As Exception
        Throw ex
      End Try
    End With 'BDados
  End Sub
  ''' <summary>
  ''' Recomputes the table-level checksum using a command without parameters.
  ''' </summary>
  Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IBrindeConcedidoDAL._atualizarCheckSumDeTabelaPAF
    With BDados
      Dim comm As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)

      Try
        comm.ExecuteNonQuery()
      Catch ex As SqlClient.SqlException
        Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
      Catch ex As Exception
        Throw ex
      End Try

    End With 'BDados
  End Sub
  ''' <summary>
  ''' Runs the table checksum validation query and returns True when its scalar result equals 0, and
  ''' False otherwise.
  ''' </summary>
  Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IBrindeConcedidoDAL._validarCheckSumDeTabelaPAF
    Dim sql As String
    sql = BrindeConcedidoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
    Dim comm As New SqlClient.SqlCommand(sql, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
    Dim naoEValido As Boolean = False
    Try
      ' The comparison of an Object with 0 is resolved at run time, so the result must be a value
      ' that compares with an integer.
      If (comm.ExecuteScalar() = 0) Then naoEValido = True
      Return naoEValido
    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function
  ''' <summary>
  ''' Validates one record's checksum and returns True when the query's scalar result equals 0.
  ''' </summary>
  Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef BrindeConcedidoBO As BrindeConcedidoBO) As Boolean Implements IBrindeConcedidoDAL._validarCheckSumDeRegistroPAF
    Dim sql As String
    sql = BrindeConcedidoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
    Dim comm As New SqlClient.SqlCommand(sql, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
    Dim naoEValido As Boolean
    With BrindeConcedidoBO
      ' These parameter names use underscores (@Cd_BrindeConcedido), unlike the read queries
      ' (@CdBrindeConcedido), so they must match the placeholders in the validation SQL. A key
      ' part equal to Nothing is not bound at all.
      If .CdBrindeConcedido <> Nothing Then
        comm.Parameters.Add("@Cd_BrindeConcedido", SqlDbType.Int)
        comm.Parameters("@Cd_BrindeConcedido").Value = .CdBrindeConcedido
      End If
      If .CdPessoaUsuaria <> Nothing Then
        comm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
        comm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      End If

    End With
    Try
      If (comm.ExecuteScalar() = 0) Then naoEValido = True
      Return naoEValido
    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

#Region "Metodos"

  ''' <summary>
  ''' Builds the insert command with all thirteen typed parameters and no values. _incluir fills in
  ''' the values before executing it.
  ''' </summary>
  Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
    Dim sql As String
    sql = BrindeConcedidoDALSQL._consultarSQLInsert()

    Dim comm As New SqlClient.SqlCommand(sql, DirectCast(conexao, SqlClient.SqlConnection))
    With comm
      ' Each parameter records a size and a source column name. The source column only matters if
      ' the command is used with a data adapter, and these methods set .Value directly.
      .Parameters.Add("@Cd_Brinde", SqlDbType.Int, 10, "Cd_Brinde")
      .Parameters.Add("@Cd_BrindeConcedido", SqlDbType.Int, 10, "Cd_BrindeConcedido")
      .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
      .Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
      .Parameters.Add("@Cd_Promocao", SqlDbType.Int, 10, "Cd_Promocao")
      .Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
      .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
      .Parameters.Add("@No_CupomFiscal", SqlDbType.Int, 10, "No_CupomFiscal")
      .Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
      .Parameters.Add("@Qt_Brinde", SqlDbType.Decimal, 15, "Qt_Brinde")
      .Parameters.Add("@Qt_Produto", SqlDbType.Decimal, 15, "Qt_Produto")
      .Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
      .Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
    End With 'comm
    Return comm
  End Function
  ''' <summary>
  ''' Builds the update command with the same thirteen typed parameters as the insert command, so
  ''' _alterar can bind values with identical names.
  ''' </summary>
  Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
    Dim sql As String
    sql = BrindeConcedidoDALSQL._consultarSQLUpdate()

    Dim comm As New SqlClient.SqlCommand(sql, DirectCast(conexao, SqlClient.SqlConnection))
    With comm
      .Parameters.Add("@Cd_Brinde", SqlDbType.Int, 10, "Cd_Brinde")
      .Parameters.Add("@Cd_BrindeConcedido", SqlDbType.Int, 10, "Cd_BrindeConcedido")
      .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
      .Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
      .Parameters.Add("@Cd_Promocao", SqlDbType.Int, 10, "Cd_Promocao")
      .Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
      .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
      .Parameters.Add("@No_CupomFiscal", SqlDbType.Int, 10, "No_CupomFiscal")
      .Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
      .Parameters.Add("@Qt_Brinde", SqlDbType.Decimal, 15, "Qt_Brinde")
      .Parameters.Add("@Qt_Produto", SqlDbType.Decimal, 15, "Qt_Produto")
      .Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
      .Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
    End With 'comm
    Return comm
  End Function
  ''' <summary>
  ''' Builds the delete command with the two key parameters. The key arguments are not used here;
  ''' _excluir assigns the values after this returns.
  ''' </summary>
  Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdBrindeConcedido As Integer, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbCommand
    Dim sql As String
    sql = BrindeConcedidoDALSQL._consultarSQLDelete()
    Dim comm As New SqlClient.SqlCommand(sql, DirectCast(conexao, SqlClient.SqlConnection))
    With comm
      .Parameters.Add("@Cd_BrindeConcedido", SqlDbType.Int, 10, "Cd_BrindeConcedido")
      .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
    End With 'comm
    Return comm
  End Function
  ''' <summary>
  ''' Builds the command that updates a record checksum, declaring only the two key parameters that
  ''' _atualizarCheckSumDeRegistroPAF fills in.
  ''' </summary>
  Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
    Dim sql As String
    sql = BrindeConcedidoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
    Dim comm As New SqlClient.SqlCommand(sql, DirectCast(conexao, SqlClient.SqlConnection))
    With comm
      .Parameters.Add("@Cd_BrindeConcedido", SqlDbType.Int, 10, "Cd_BrindeConcedido")
      .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
    End With 'comm
    Return comm
  End Function
  ''' <summary>
  ''' Returns the table checksum update command with no parameters, ready to execute.
  ''' </summary>
  Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
    Dim sql As String
    sql = BrindeConcedidoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
    Dim comm As New SqlClient.SqlCommand(sql, DirectCast(conexao, SqlClient.SqlConnection))
    Return comm
  End Function


#End Region
End Class
