' Maps deactivated-tank rows between TanqueDesativadoBO objects and a SQL Server database,
' implementing ITanqueDesativadoDAL. Each method takes its SQL text from TanqueDesativadoDALSQL
' and builds a SqlCommand on the connection held by BancoDeDados. It binds parameters and runs the
' command as a reader, a scalar or a non-query. Rows are identified by CdPessoaUsuaria,
' DtDesativacao and NoTanque, which the lookup, delete and checksum methods take. Writes get a
' command from a private helper with every parameter declared, then fill the values from the
' business object. Every method turns a SqlException into an ExecuteSqlException built by
' Conversor.ParaString.MergeSqlEParametro from the command and the exception.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

''' <summary>
''' Holds no fields. All state lives in the BancoDeDados passed to each call, so its connection must
''' be open before any method executes a command.
''' </summary>
Public Class TanqueDesativadoDALSqlServer
  Implements ITanqueDesativadoDAL

#Region "_Consultar"

  ''' <summary>
  ''' Returns an open reader over the rows that match whichever key fields are given. An argument
  ''' left at its default (0 for the integers, Date.MinValue for the date, which is what Nothing
  ''' means for these types) counts as absent and gets no parameter. The caller owns the returned
  ''' reader and must close it.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal DtDesativacao As Date = Nothing, Optional ByVal NoTanque As Integer = Nothing) As DbDataReader Implements ITanqueDesativadoDAL._consultar

    Dim SQL As String
    Dim CMD As SqlCommand
    Dim DR As SqlDataReader
    ' The same three values go to the SQL builder, so the text it returns must reference exactly
    ' the parameters added below. For example, CdPessoaUsuaria = 5 with NoTanque = 0 and no date
    ' binds only @CdPessoaUsuaria.
    SQL = TanqueDesativadoDALSQL._consultarSQLSelect(CdPessoaUsuaria, DtDesativacao, NoTanque)
    CMD = New SqlCommand(SQL, BDados.Conexao)
    ' Comparing an Integer with Nothing compares it with 0, so a real key value of 0 looks the
    ' same as an omitted one and is never bound.
    If CdPessoaUsuaria <> Nothing Then
      With CMD
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If

    ' For a Date, Nothing is Date.MinValue, so only a date that was actually set is bound, typed
    ' as DateTime.
    If DtDesativacao <> Nothing Then
      With CMD
        .Parameters.Add("@DtDesativacao", SqlDbType.DateTime)
        .Parameters("@DtDesativacao").Value = DtDesativacao
      End With
    End If

    If NoTanque <> Nothing Then
      With CMD
        .Parameters.Add("@NoTanque", SqlDbType.Int)
        .Parameters("@NoTanque").Value = NoTanque
      End With
    End If

    Try
      DR = CMD.ExecuteReader
      Return DR
    Catch excecao As SqlException
      ' The wrapped exception keeps the SqlException as its inner exception. Any other exception
      ' is rethrown unchanged in type.
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CMD, excecao), excecao)
    Catch excecao As Exception
      Throw excecao
    End Try

  End Function

#End Region

#Region "_Obter"

  ''' <summary>
  ''' Follows the same binding rules as _consultar, but the text comes from _obterSQLSelect and all
  ''' three key values are required arguments. A value at its default is still left unbound.
  ''' </summary>
  Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtDesativacao As Date, ByRef NoTanque As Integer) As DbDataReader Implements ITanqueDesativadoDAL._obter

    Dim SQL As String
    Dim CMD As SqlCommand
    Dim DR As SqlDataReader
    SQL = TanqueDesativadoDALSQL._obterSQLSelect(CdPessoaUsuaria, DtDesativacao, NoTanque)
    CMD = New SqlCommand(SQL, BDados.Conexao)
    If CdPessoaUsuaria <> Nothing Then
      With CMD
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If

    If DtDesativacao <> Nothing Then
      With CMD
        .Parameters.Add("@DtDesativacao", SqlDbType.DateTime)
        .Parameters("@DtDesativacao").Value = DtDesativacao
      End With
    End If

    If NoTanque <> Nothing Then
      With CMD
        .Parameters.Add("@NoTanque", SqlDbType.Int)
        .Parameters("@NoTanque").Value = NoTanque
      End With
    End If

    Try
      DR = CMD.ExecuteReader
      Return DR
    Catch excecao As SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CMD, excecao), excecao)
    Catch excecao As Exception
      Throw excecao
    End Try

  End Function

#End Region

#Region "_Incluir"

  ''' <summary>
  ''' Inserts one row. The helper supplies a command with all seven parameters declared, and each
  ''' one is filled here from the business object.
  ''' </summary>
  Sub _incluir(ByRef BDados As BancoDeDados, ByRef TanqueDesativadoBO As TanqueDesativadoBO) Implements ITanqueDesativadoDAL._incluir

    Dim CMD As DbCommand
    CMD = _consultarComandoIncluir(BDados.Conexao)
    With CMD
      With TanqueDesativadoBO
        ' These fields use the Nothing test, so a field at its type's default (0 for a number,
        ' Date.MinValue for a date) is stored as NULL rather than as that value. For example,
        ' NoTanque = 0 inserts NULL into No_Tanque.
        If (.CdPessoaUsuaria <> Nothing) Then
          CMD.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
        Else
          CMD.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
        End If
        If (.CdProduto <> Nothing) Then
          CMD.Parameters("@Cd_Produto").Value = .CdProduto
        Else
          CMD.Parameters("@Cd_Produto").Value = Convert.DBNull
        End If
        If (.CdSisTubulacao <> Nothing) Then
          CMD.Parameters("@Cd_SisTubulacao").Value = .CdSisTubulacao
        Else
          CMD.Parameters("@Cd_SisTubulacao").Value = Convert.DBNull
        End If
        If (.DtDesativacao <> Nothing) Then
          CMD.Parameters("@Dt_Desativacao").Value = .DtDesativacao
        Else
          CMD.Parameters("@Dt_Desativacao").Value = Convert.DBNull
        End If
        ' IcSincronizado and QtCapacidade are tested with IsDBNull instead, so False or 0 is
        ' written as a real value. NULL is sent only when the property holds DBNull.
        If Not IsDBNull(.IcSincronizado) Then
          CMD.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
        Else
          CMD.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
        End If
        If (.NoTanque <> Nothing) Then
          CMD.Parameters("@No_Tanque").Value = .NoTanque
        Else
          CMD.Parameters("@No_Tanque").Value = Convert.DBNull
        End If
        If Not IsDBNull(.QtCapacidade) Then
          CMD.Parameters("@Qt_Capacidade").Value = .QtCapacidade
        Else
          CMD.Parameters("@Qt_Capacidade").Value = Convert.DBNull
        End If
      End With
      Try
        ' This runs inside the outer With block, so ExecuteNonQuery is called on CMD, not on the
        ' business object.
        .ExecuteNonQuery()
      Catch excecao As SqlException
        Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CMD, excecao), excecao)
      Catch excecao As Exception
        Throw excecao
      End Try
    End With

  End Sub

#End Region

#Region "_Atualizar"

  ''' <summary>
  ''' Update counterpart of _incluir with identical parameter filling, so the same default-to-NULL
  ''' rules apply. The rows changed depend on how the update text uses the three key parameters.
  ''' </summary>
  Sub _alterar(ByRef BDados As BancoDeDados, ByRef TanqueDesativadoBO As TanqueDesativadoBO) Implements ITanqueDesativadoDAL._alterar

    Dim CMD As DbCommand
    CMD = _consultarComandoAtualizar(BDados.Conexao)
    With CMD
      With TanqueDesativadoBO
        If (.CdPessoaUsuaria <> Nothing) Then
          CMD.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
        Else
          CMD.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
        End If
        If (.CdProduto <> Nothing) Then
          CMD.Parameters("@Cd_Produto").Value = .CdProduto
        Else
          CMD.Parameters("@Cd_Produto").Value = Convert.DBNull
        End If
        If (.CdSisTubulacao <> Nothing) Then
          CMD.Parameters("@Cd_SisTubulacao").Value = .CdSisTubulacao
        Else
          CMD.Parameters("@Cd_SisTubulacao").Value = Convert.DBNull
        End If
        If (.DtDesativacao <> Nothing) Then
          CMD.Parameters("@Dt_Desativacao").Value = .DtDesativacao
        Else
          CMD.Parameters("@Dt_Desativacao").Value = Convert.DBNull
        End If
        If Not IsDBNull(.IcSincronizado) Then
          CMD.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
        Else
          CMD.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
        End If
        If (.NoTanque <> Nothing) Then
          CMD.Parameters("@No_Tanque").Value = .NoTanque
        Else
          CMD.Parameters("@No_Tanque").Value = Convert.DBNull
        End If
        If Not IsDBNull(.QtCapacidade) Then
          CMD.Parameters("@Qt_Capacidade").Value = .QtCapacidade
        Else
          CMD.Parameters("@Qt_Capacidade").Value = Convert.DBNull
        End If
      End With
      Try
        ' The affected-row count is discarded, so an update that matches no row returns normally.
        .ExecuteNonQuery()
      Catch excecao As SqlException
        Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CMD, excecao), excecao)
      Catch excecao As Exception
        Throw excecao
      End Try
    End With

  End Sub

#End Region

#Region "_Excluir"

  ''' <summary>
  ''' Unlike the write methods, the key values are bound directly with no default check. A value of
  ''' 0 or Date.MinValue is sent as that value rather than as NULL.
  ''' </summary>
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtDesativacao As Date, ByRef NoTanque As Integer) Implements ITanqueDesativadoDAL._excluir

    Dim CMD As DbCommand
    CMD = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, DtDesativacao, NoTanque)
    With CMD
      .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
      .Parameters("@Dt_Desativacao").Value = DtDesativacao
      .Parameters("@No_Tanque").Value = NoTanque
      Try
        ' The number of deleted rows is not checked either, so deleting a key that is not present
        ' is silent.
        .ExecuteNonQuery()
      Catch excecao As SqlException
        Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CMD, excecao), excecao)
      Catch excecao As Exception
        Throw excecao
      End Try
    End With

  End Sub

#End Region

#Region "_Existe"

  ''' <summary>
  ''' Reports whether the existence query returns a non-empty first value for the given key, using
  ''' the same optional binding as _consultar.
  ''' </summary>
  Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtDesativacao As Date, ByRef NoTanque As Integer) As Boolean Implements ITanqueDesativadoDAL._existe

    Dim SQL As String
    Dim CMD As SqlCommand
    Dim Resultado As String
    SQL = TanqueDesativadoDALSQL._existeSQLSelect(CdPessoaUsuaria, DtDesativacao, NoTanque)
    CMD = New SqlCommand(SQL, BDados.Conexao)
    If CdPessoaUsuaria <> Nothing Then
      With CMD
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If

    If DtDesativacao <> Nothing Then
      With CMD
        .Parameters.Add("@DtDesativacao", SqlDbType.DateTime)
        .Parameters("@DtDesativacao").Value = DtDesativacao
      End With
    End If

    If NoTanque <> Nothing Then
      With CMD
        .Parameters.Add("@NoTanque", SqlDbType.Int)
        .Parameters("@NoTanque").Value = NoTanque
      End With
    End If

    Try
      ' ExecuteScalar yields Nothing when there is no row. Converting that gives a Nothing string,
      ' which VB compares as equal to String.Empty, so no row returns False, and so does an empty
      ' string in the first column.
      Resultado = CType(CMD.ExecuteScalar, String)
      If Resultado <> String.Empty Then
        Return True
      Else
        Return False
      End If
    Catch excecao As SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CMD, excecao), excecao)
    Catch excecao As Exception
      Throw excecao
    End Try

  End Function

#End Region

#Region "_ConsultarIdentificador"

  ''' <summary>
  ''' Returns the first column of the first row of the identifier query as an Integer. With no row,
  ''' ExecuteScalar gives Nothing, which converts to 0.
  ''' </summary>
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITanqueDesativadoDAL._consultarIdentificador

    Dim SQL As String
    Dim CMD As SqlCommand
    SQL = TanqueDesativadoDALSQL._consultarSQLSelectIdentificador()
    CMD = New SqlCommand(SQL, BDados.Conexao)
    Try
      Return CType(CMD.ExecuteScalar, Integer)
    Catch excecao As SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CMD, excecao), excecao)
    Catch excecao As Exception
      Throw excecao
    End Try

  End Function

#End Region

#Region "_ObterNoCheckSum"

  ''' <summary>
  ''' Returns the stored checksum for one key, or 0 when that value is NULL, with the same optional
  ''' binding as the query methods.
  ''' </summary>
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtDesativacao As Date, ByRef NoTanque As Integer) As Integer Implements ITanqueDesativadoDAL._obterNoCheckSum

    Dim SQL As String
    Dim CMD As SqlCommand
    SQL = TanqueDesativadoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, DtDesativacao, NoTanque)
    CMD = New SqlCommand(SQL, BDados.Conexao)
    If CdPessoaUsuaria <> Nothing Then
      With CMD
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If

    If DtDesativacao <> Nothing Then
      With CMD
        .Parameters.Add("@DtDesativacao", SqlDbType.DateTime)
        .Parameters("@DtDesativacao").Value = DtDesativacao
      End With
    End If

    If NoTanque <> Nothing Then
      With CMD
        .Parameters.Add("@NoTanque", SqlDbType.Int)
        .Parameters("@NoTanque").Value = NoTanque
      End With
    End If

    Try
      ' The query runs once to test for DBNull and, when the value is not null, a second time to
      ' read it. With no row the scalar is Nothing, which is not DBNull and converts to 0 on the
      ' second run.
      If IsDBNull(CMD.ExecuteScalar()) Then
        Return 0
      Else
        Return CType(CMD.ExecuteScalar, Integer)
      End If
    Catch excecao As SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CMD, excecao), excecao)
    Catch excecao As Exception
      Throw excecao
    End Try

  End Function

#End Region

#Region "_AtualizarCheckSumDeRegistroPAF"

  ''' <summary>
  ''' Updates the checksum of the record identified by the business object's three key fields. Keys
  ''' at their default are sent as NULL, as in the writes.
  ''' </summary>
  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TanqueDesativadoBO As TanqueDesativadoBO) Implements ITanqueDesativadoDAL._atualizarCheckSumDeRegistroPAF

    Dim CMD As DbCommand
    CMD = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
    With CMD
      With TanqueDesativadoBO
        If (.CdPessoaUsuaria <> Nothing) Then
          CMD.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
        Else
          CMD.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
        End If
        If (.DtDesativacao <> Nothing) Then
          CMD.Parameters("@Dt_Desativacao").Value = .DtDesativacao
        Else
          CMD.Parameters("@Dt_Desativacao").Value = Convert.DBNull
        End If
        If (.NoTanque <> Nothing) Then
          CMD.Parameters("@No_Tanque").Value = .NoTanque
        Else
          CMD.Parameters("@No_Tanque").Value = Convert.DBNull
        End If
      End With
      Try
        .ExecuteNonQuery()
      Catch excecao As SqlException
        Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CMD, excecao), excecao)
      Catch excecao As Exception
        Throw excecao
      End Try
    End With

  End Sub

#End Region

#Region "_atualizarCheckSumDeTabelaPAF"

  ''' <summary>
  ''' Runs the table-wide checksum update, which takes no parameters and depends only on the
  ''' connection.
  ''' </summary>
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ITanqueDesativadoDAL._atualizarCheckSumDeTabelaPAF

    Dim CMD As DbCommand
    CMD = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
    With CMD
      Try
        .ExecuteNonQuery()
      Catch excecao As SqlException
        Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CMD, excecao), excecao)
      Catch excecao As Exception
        Throw excecao
      End Try
    End With

  End Sub

#End Region

#Region "_validarCheckSumDeTabelaPAF"

  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ITanqueDesativadoDAL._validarCheckSumDeTabelaPAF

    Dim SQL As String
    Dim CMD As SqlCommand
    Dim Resultado As Boolean = False
    SQL = TanqueDesativadoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
    CMD = New SqlCommand(SQL, BDados.Conexao)
    Try
      ' The comparison is late-bound on the Object returned by ExecuteScalar, so True comes only
      ' from a scalar equal to 0 and False from any other value.
      If CMD.ExecuteScalar() = 0 Then
        Resultado = True
      End If
      Return Resultado
    Catch excecao As SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CMD, excecao), excecao)
    Catch excecao As Exception
      Throw excecao
    End Try

  End Function

#End Region

#Region "_validarCheckSumDeRegistroPAF"

  ''' <summary>
  ''' Per-record version of the table check. The parameters are declared here instead of in a helper
  ''' and filled from the business object's key, with defaults sent as NULL.
  ''' </summary>
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TanqueDesativadoBO As TanqueDesativadoBO) As Boolean Implements ITanqueDesativadoDAL._validarCheckSumDeRegistroPAF

    Dim SQL As String
    Dim CMD As SqlCommand
    ' Left unassigned, a Boolean starts as False, so any nonzero scalar returns False.
    Dim Resultado As Boolean
    SQL = TanqueDesativadoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
    CMD = New SqlCommand(SQL, BDados.Conexao)
    ' These names use the underscore form of the write commands, not the @CdPessoaUsuaria form of
    ' the query methods, so the validation text must use the underscore form too.
    CMD.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
    CMD.Parameters.Add("@Dt_Desativacao", SqlDbType.DateTime, 10, "Dt_Desativacao")
    CMD.Parameters.Add("@No_Tanque", SqlDbType.Int, 10, "No_Tanque")
    With TanqueDesativadoBO
      If (.CdPessoaUsuaria <> Nothing) Then
        CMD.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        CMD.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If
      If (.DtDesativacao <> Nothing) Then
        CMD.Parameters("@Dt_Desativacao").Value = .DtDesativacao
      Else
        CMD.Parameters("@Dt_Desativacao").Value = Convert.DBNull
      End If
      If (.NoTanque <> Nothing) Then
        CMD.Parameters("@No_Tanque").Value = .NoTanque
      Else
        CMD.Parameters("@No_Tanque").Value = Convert.DBNull
      End If
    End With

    Try
      If CMD.ExecuteScalar() = 0 Then
        Resultado = True
      End If
      Return Resultado
    Catch excecao As SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CMD, excecao), excecao)
    Catch excecao As Exception
      Throw excecao
    End Try

  End Function

#End Region

#Region "_consultarComandoIncluir"

  ''' <summary>
  ''' Builds the insert command with all seven parameters declared but no values, so the caller must
  ''' assign every one before executing. The last argument of each Add names the source column,
  ''' which is used only when a DataAdapter drives the command.
  ''' </summary>
  Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

    Dim SQL As String
    Dim CMD As SqlCommand
    SQL = TanqueDesativadoDALSQL._consultarSQLInsert()
    CMD = New SqlCommand(SQL, conexao)
    With CMD.Parameters
      .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
      .Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
      .Add("@Cd_SisTubulacao", SqlDbType.Int, 10, "Cd_SisTubulacao")
      .Add("@Dt_Desativacao", SqlDbType.DateTime, 10, "Dt_Desativacao")
      .Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
      .Add("@No_Tanque", SqlDbType.Int, 10, "No_Tanque")
      .Add("@Qt_Capacidade", SqlDbType.Decimal, 15, "Qt_Capacidade")
    End With
    Return CMD

  End Function

#End Region

#Region "_consultarComandoAtualizar"

  ''' <summary>
  ''' Uses the same parameter set as the insert command, over the update text. _alterar sets values
  ''' by these exact names, so a rename here must be matched there.
  ''' </summary>
  Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

    Dim SQL As String
    Dim CMD As SqlCommand
    SQL = TanqueDesativadoDALSQL._consultarSQLUpdate()
    CMD = New SqlCommand(SQL, conexao)
    With CMD.Parameters
      .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
      .Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
      .Add("@Cd_SisTubulacao", SqlDbType.Int, 10, "Cd_SisTubulacao")
      .Add("@Dt_Desativacao", SqlDbType.DateTime, 10, "Dt_Desativacao")
      .Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
      .Add("@No_Tanque", SqlDbType.Int, 10, "No_Tanque")
      .Add("@Qt_Capacidade", SqlDbType.Decimal, 15, "Qt_Capacidade")
    End With
    Return CMD

  End Function

#End Region

#Region "_consultarComandoExcluir"

  ''' <summary>
  ''' Declares only the three key parameters. _excluir assigns their values after this returns.
  ''' </summary>
  Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef DtDesativacao As Date, ByRef NoTanque As Integer) As DbCommand

    Dim SQL As String
    Dim CMD As SqlCommand
    SQL = TanqueDesativadoDALSQL._consultarSQLDelete()
    CMD = New SqlCommand(SQL, conexao)
    With CMD.Parameters
      .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
      .Add("@Dt_Desativacao", SqlDbType.DateTime, 10, "Dt_Desativacao")
      .Add("@No_Tanque", SqlDbType.Int, 10, "No_Tanque")
    End With
    Return CMD

  End Function

#End Region

#Region "_obterComandoCheckSumDeRegistroPAF"

  ''' <summary>
  ''' Declares the three key parameters for the per-record checksum update.
  ''' _atualizarCheckSumDeRegistroPAF fills them before executing.
  ''' </summary>
  Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand

    Dim SQL As String
    Dim CMD As SqlCommand
    SQL = TanqueDesativadoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
    CMD = New SqlCommand(SQL, conexao)
    With CMD.Parameters
      .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
      .Add("@Dt_Desativacao", SqlDbType.DateTime, 10, "Dt_Desativacao")
      .Add("@No_Tanque", SqlDbType.Int, 10, "No_Tanque")
    End With
    Return CMD

  End Function

#End Region


#Region "_obterComandoAtualizarCheckSumDeTabelaPAF"

  ''' <summary>
  ''' Returns the table-wide checksum command, which needs no parameters.
  ''' </summary>
  Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand

    Dim SQL As String
    Dim CMD As SqlCommand
    SQL = TanqueDesativadoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
    CMD = New SqlCommand(SQL, conexao)
    Return CMD

  End Function

#End Region

End Class
