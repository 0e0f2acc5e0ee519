' Reads and writes OFX bank statement entries (ExtratoOFX) in SQL Server through the
' IExtratoOFXDAL contract, running every command on the connection held by the BancoDeDados
' argument. Query methods take their SQL text from ExtratoOFXDALSQL, add a typed parameter for
' each argument that differs from its type's default (0, the default Date, or an empty string),
' and hand back an open reader or a scalar. Insert and update first ask a private builder for a
' command with all twelve column parameters declared, then fill each value from the ExtratoOFXBO,
' turning default values into NULL or an empty string. Every method wraps a SqlException in
' ExecuteSqlException, carrying the command and its parameters in the message and the original
' error as the inner exception.
Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.Valor.OFX
Imports System.Data.SqlClient
Public Class ExtratoOFXDALSqlServer
  Implements IExtratoOFXDAL

  ''' <summary>
  ''' Filtered search over statement entries: a zero code, an empty or blank type, or the default
  ''' Date means "no filter", so no parameter is added for it. The reader is returned still open, so
  ''' the caller must read and close it before running anything else on the same connection.
  ''' </summary>
  Private Overloads Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAgencia As Integer = Nothing, Optional ByVal CdBanco As Integer = Nothing, Optional ByVal CdConta As Integer = Nothing, Optional ByVal CdExtratoOFX As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal DsTipoTransacao As String = "", Optional ByVal DtTransacao As Date = Nothing, Optional ByVal NoDocumento As Long = Nothing) As Data.Common.DbDataReader Implements IExtratoOFXDAL._consultar
    ' The same arguments go to the SQL builder. Any parameter the built text refers to must be
    ' among those added below, or SQL Server rejects the command at execution.
    Dim sqlStr As String = ExtratoOFXDALSQL._consultarSQLSelect(CdAgencia, CdBanco, CdConta, CdExtratoOFX, CdPessoaUsuaria, DsTipoTransacao, DtTransacao, NoDocumento)
    Dim Comando As New SqlClient.SqlCommand(sqlStr, BDados.Conexao)
    If CdAgencia <> Nothing Then
      With Comando
        .Parameters.Add("@CdAgencia", SqlDbType.Int)
        .Parameters("@CdAgencia").Value = CdAgencia
      End With
    End If
    If CdBanco <> Nothing Then
      With Comando
        .Parameters.Add("@CdBanco", SqlDbType.Int)
        .Parameters("@CdBanco").Value = CdBanco
      End With
    End If
    If CdConta <> Nothing Then
      With Comando
        .Parameters.Add("@CdConta", SqlDbType.Int)
        .Parameters("@CdConta").Value = CdConta
      End With
    End If
    If CdExtratoOFX <> Nothing Then
      With Comando
        .Parameters.Add("@CdExtratoOFX", SqlDbType.Int)
        .Parameters("@CdExtratoOFX").Value = CdExtratoOFX
      End With
    End If
    If CdPessoaUsuaria <> Nothing Then
      With Comando
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If
    ' Trim makes a type made only of spaces count as empty, so "  " adds no filter.
    If DsTipoTransacao.Trim <> "" Then
      With Comando
        .Parameters.Add("@DsTipoTransacao", SqlDbType.VarChar)
        .Parameters("@DsTipoTransacao").Value = DsTipoTransacao
      End With
    End If
    ' For a Date, Nothing is the default DateTime value, so only a real date adds the filter; it
    ' is sent as DateTime, keeping the time of day.
    If DtTransacao <> Nothing Then
      With Comando
        .Parameters.Add("@DtTransacao", SqlDbType.DateTime)
        .Parameters("@DtTransacao").Value = DtTransacao
      End With
    End If
    If NoDocumento <> Nothing Then
      With Comando
        .Parameters.Add("@NoDocumento", SqlDbType.BigInt)
        .Parameters("@NoDocumento").Value = NoDocumento
      End With
    End If
    ' SqlException is wrapped so the failing SQL and its parameter values travel with the error;
    ' any other exception propagates to the caller.
    Try
      Return Comando.ExecuteReader
    Catch exSql As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, exSql), exSql)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Fetches one entry by its code and the owning user's code, under the same rule that a zero code
  ''' adds no parameter. The open reader belongs to the caller.
  ''' </summary>
  Private Overloads Function _obter(ByRef BDados As BancoDeDados, ByRef CdExtratoOFX As Integer, ByRef CdPessoaUsuaria As Integer) As Data.Common.DbDataReader Implements IExtratoOFXDAL._obter
    Dim sqlStr As String = ExtratoOFXDALSQL._obterSQLSelect(CdExtratoOFX, CdPessoaUsuaria)
    Dim Comando As New SqlClient.SqlCommand(sqlStr, BDados.Conexao)
    If CdExtratoOFX <> Nothing Then
      With Comando
        .Parameters.Add("@CdExtratoOFX", SqlDbType.Int)
        .Parameters("@CdExtratoOFX").Value = CdExtratoOFX
      End With
    End If
    If CdPessoaUsuaria <> Nothing Then
      With Comando
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If
    Try
      Return Comando.ExecuteReader
    Catch exSql As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, exSql), exSql)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Inserts one entry from the business object. The builder declares every parameter, so each must
  ''' get a value here; a missing value would make the insert fail.
  ''' </summary>
  Private Overloads Sub _incluir(ByRef BDados As BancoDeDados, ByRef ExtratoOFXBO As ExtratoOFXBO) Implements IExtratoOFXDAL._incluir
    ' The command comes back with its names, types and sizes already set; only the values are
    ' filled in below.
    Dim Comando As Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
    With ExtratoOFXBO
      ' Integer codes of 0 are written as NULL rather than 0, so a row stored with code 0 cannot
      ' be produced by this method.
      If .CdAgencia <> Nothing Then
        Comando.Parameters("@Cd_Agencia").Value = .CdAgencia
      Else
        Comando.Parameters("@Cd_Agencia").Value = Convert.DBNull
      End If
      If .CdBanco <> Nothing Then
        Comando.Parameters("@Cd_Banco").Value = .CdBanco
      Else
        Comando.Parameters("@Cd_Banco").Value = Convert.DBNull
      End If
      If .CdConta <> Nothing Then
        Comando.Parameters("@Cd_Conta").Value = .CdConta
      Else
        Comando.Parameters("@Cd_Conta").Value = Convert.DBNull
      End If
      If .CdExtratoOFX <> Nothing Then
        Comando.Parameters("@Cd_ExtratoOFX").Value = .CdExtratoOFX
      Else
        Comando.Parameters("@Cd_ExtratoOFX").Value = Convert.DBNull
      End If
      If .CdPessoaUsuaria <> Nothing Then
        Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If
      ' Text fields never become NULL: Nothing is stored as an empty string.
      If .DsHistorico IsNot Nothing Then
        Comando.Parameters("@Ds_Historico").Value = .DsHistorico
      Else
        Comando.Parameters("@Ds_Historico").Value = String.Empty
      End If
      If .DsIdentificacaoTransacao IsNot Nothing Then
        Comando.Parameters("@Ds_IdentificacaoTransacao").Value = .DsIdentificacaoTransacao
      Else
        Comando.Parameters("@Ds_IdentificacaoTransacao").Value = String.Empty
      End If
      If .DsTipoTransacao IsNot Nothing Then
        Comando.Parameters("@Ds_TipoTransacao").Value = .DsTipoTransacao
      Else
        Comando.Parameters("@Ds_TipoTransacao").Value = String.Empty
      End If
      If .DtTransacao <> Nothing Then
        Comando.Parameters("@Dt_Transacao").Value = .DtTransacao
      Else
        Comando.Parameters("@Dt_Transacao").Value = Convert.DBNull
      End If
      ' These two values are sent unless they hold DBNull, so a zero document number or amount is
      ' stored as 0, unlike the integer codes above.
      If Not IsDBNull(.NoDocumento) Then
        Comando.Parameters("@No_Documento").Value = .NoDocumento
      Else
        Comando.Parameters("@No_Documento").Value = Convert.DBNull
      End If
      If Not IsDBNull(.VlTransacao) Then
        Comando.Parameters("@Vl_Transacao").Value = .VlTransacao
      Else
        Comando.Parameters("@Vl_Transacao").Value = Convert.DBNull
      End If
      ' Same zero-to-NULL rule for the reconciliation link, which leaves unreconciled entries with
      ' NULL there.
      If .CdConciliacaoOFX <> Nothing Then
        Comando.Parameters("@Cd_ConciliacaoOFX").Value = .CdConciliacaoOFX
      Else
        Comando.Parameters("@Cd_ConciliacaoOFX").Value = Convert.DBNull
      End If
    End With
    ' ExecuteNonQuery's affected-row count is ignored, so the caller gets no signal when the
    ' statement touches no row.
    Try
      Comando.ExecuteNonQuery()
    Catch exSql As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, exSql), exSql)
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  ''' <summary>
  ''' Updates an entry using the same value rules as the insert: zero codes and the default date
  ''' become NULL, Nothing text becomes an empty string. Which row is changed depends on the WHERE
  ''' clause in the SQL built by ExtratoOFXDALSQL.
  ''' </summary>
  Private Overloads Sub _alterar(ByRef BDados As BancoDeDados, ByRef ExtratoOFXBO As ExtratoOFXBO) Implements IExtratoOFXDAL._alterar
    Dim Comando As Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
    With ExtratoOFXBO
      If .CdAgencia <> Nothing Then
        Comando.Parameters("@Cd_Agencia").Value = .CdAgencia
      Else
        Comando.Parameters("@Cd_Agencia").Value = Convert.DBNull
      End If
      If .CdBanco <> Nothing Then
        Comando.Parameters("@Cd_Banco").Value = .CdBanco
      Else
        Comando.Parameters("@Cd_Banco").Value = Convert.DBNull
      End If
      If .CdConta <> Nothing Then
        Comando.Parameters("@Cd_Conta").Value = .CdConta
      Else
        Comando.Parameters("@Cd_Conta").Value = Convert.DBNull
      End If
      If .CdExtratoOFX <> Nothing Then
        Comando.Parameters("@Cd_ExtratoOFX").Value = .CdExtratoOFX
      Else
        Comando.Parameters("@Cd_ExtratoOFX").Value = Convert.DBNull
      End If
      If .CdPessoaUsuaria <> Nothing Then
        Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If
      If .DsHistorico IsNot Nothing Then
        Comando.Parameters("@Ds_Historico").Value = .DsHistorico
      Else
        Comando.Parameters("@Ds_Historico").Value = String.Empty
      End If
      If .DsIdentificacaoTransacao IsNot Nothing Then
        Comando.Parameters("@Ds_IdentificacaoTransacao").Value = .DsIdentificacaoTransacao
      Else
        Comando.Parameters("@Ds_IdentificacaoTransacao").Value = String.Empty
      End If
      If .DsTipoTransacao IsNot Nothing Then
        Comando.Parameters("@Ds_TipoTransacao").Value = .DsTipoTransacao
      Else
        Comando.Parameters("@Ds_TipoTransacao").Value = String.Empty
      End If
      If .DtTransacao <> Nothing Then
        Comando.Parameters("@Dt_Transacao").Value = .DtTransacao
      Else
        Comando.Parameters("@Dt_Transacao").Value = Convert.DBNull
      End If
      If Not IsDBNull(.NoDocumento) Then
        Comando.Parameters("@No_Documento").Value = .NoDocumento
      Else
        Comando.Parameters("@No_Documento").Value = Convert.DBNull
      End If
      If Not IsDBNull(.VlTransacao) Then
        Comando.Parameters("@Vl_Transacao").Value = .VlTransacao
      Else
        Comando.Parameters("@Vl_Transacao").Value = Convert.DBNull
      End If
      If .CdConciliacaoOFX <> Nothing Then
        Comando.Parameters("@Cd_ConciliacaoOFX").Value = .CdConciliacaoOFX
      Else
        Comando.Parameters("@Cd_ConciliacaoOFX").Value = Convert.DBNull
      End If
    End With
    Try
      Comando.ExecuteNonQuery()
    Catch exSql As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, exSql), exSql)
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  ''' <summary>
  ''' Deletes one entry identified by its own code together with the user's code.
  ''' </summary>
  Private Overloads Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdExtratoOFX As Integer, ByRef CdPessoaUsuaria As Integer) Implements IExtratoOFXDAL._excluir
    ' The builder only declares the two parameters, so their values have to be assigned right
    ' after; reading Parameters(name) for a name that was never declared would throw.
    Dim Comando As Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdExtratoOFX, CdPessoaUsuaria)
    Comando.Parameters("@Cd_ExtratoOFX").Value = CdExtratoOFX
    Comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
    Try
      Comando.ExecuteNonQuery()
    Catch exSql As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, exSql), exSql)
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  ''' <summary>
  ''' Verifica se existe a entidade com base no seu (s) identificador (es) único (s)
  ''' </summary>
  ''' <returns>True - já existe , False - É novo</returns>
  Private Overloads Function _existe(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdBanco As Integer, ByVal CdAgencia As Integer, ByVal CdConta As Integer, ByVal VlTransacao As Decimal, ByVal DtTransacao As Date, ByVal NoDocumento As Long) As Boolean Implements IExtratoOFXDAL._existe
    ' The duplicate-check SQL takes no arguments, so its text is fixed while the parameters below
    ' vary with the inputs.
    Dim sqlStr As String = ExtratoOFXDALSQL._existeSQLSelect()
    Dim Comando As New SqlClient.SqlCommand(sqlStr, BDados.Conexao)
    ' Each key is added only when it is not its type's default; a VlTransacao of exactly 0 adds no
    ' amount parameter.
    If CdPessoaUsuaria <> Nothing Then
      With Comando
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If
    If CdBanco <> Nothing Then
      With Comando
        .Parameters.Add("@CdBanco", SqlDbType.Int)
        .Parameters("@CdBanco").Value = CdBanco
      End With
    End If
    If CdAgencia <> Nothing Then
      With Comando
        .Parameters.Add("@CdAgencia", SqlDbType.Int)
        .Parameters("@CdAgencia").Value = CdAgencia
      End With
    End If
    If CdConta <> Nothing Then
      With Comando
        .Parameters.Add("@CdConta", SqlDbType.Int)
        .Parameters("@CdConta").Value = CdConta
      End With
    End If
    If VlTransacao <> Nothing Then
      With Comando
        .Parameters.Add("@VlTransacao", SqlDbType.Decimal)
        .Parameters("@VlTransacao").Value = VlTransacao
      End With
    End If
    ' Sent as SqlDbType.Date, so only the calendar day of DtTransacao reaches the server; two
    ' entries on the same day but at different times are compared as equal dates.
    If DtTransacao <> Nothing Then
      With Comando
        .Parameters.Add("@DtTransacao", SqlDbType.Date)
        .Parameters("@DtTransacao").Value = DtTransacao
      End With
    End If
    ' The document number is always added, even when it is 0.
    With Comando
      .Parameters.Add("@NoDocumento", SqlDbType.BigInt)
      .Parameters("@NoDocumento").Value = NoDocumento
    End With
    Try
      ' The first column of the first row is converted to String; when no row matches,
      ' ExecuteScalar gives Nothing.
      Dim CdContaBancariaRet As String = Comando.ExecuteScalar
      ' In VB string comparison Nothing equals String.Empty, so "no row" and an empty first column
      ' both return False; any non-empty value returns True.
      If CdContaBancariaRet <> String.Empty Then
        Return True
      End If
      Return False
    Catch exSql As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, exSql), exSql)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Runs a fixed query and returns its single value converted implicitly to Integer.
  ''' </summary>
  Private Overloads Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IExtratoOFXDAL._consultarIdentificador
    Dim sqlStr As String = ExtratoOFXDALSQL._consultarSQLSelectIdentificador()
    Dim Comando As New SqlClient.SqlCommand(sqlStr, BDados.Conexao)
    Try
      Return Comando.ExecuteScalar
    Catch exSql As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, exSql), exSql)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Returns a stored checksum number for one entry and user, with the usual rule that zero codes
  ''' add no parameter.
  ''' </summary>
  Private Overloads Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdExtratoOFX As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IExtratoOFXDAL._obterNoCheckSum
    Dim sqlStr As String = ExtratoOFXDALSQL._obterNoCheckSumSQLSelect(CdExtratoOFX, CdPessoaUsuaria)
    Dim Comando As New SqlClient.SqlCommand(sqlStr, BDados.Conexao)
    If CdExtratoOFX <> Nothing Then
      With Comando
        .Parameters.Add("@CdExtratoOFX", SqlDbType.Int)
        .Parameters("@CdExtratoOFX").Value = CdExtratoOFX
      End With
    End If
    If CdPessoaUsuaria <> Nothing Then
      With Comando
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If
    Try
      ' A NULL result returns 0. Otherwise the query runs a second time to supply the return
      ' value; when no row exists, that value is Nothing and converts to 0, so "no row" and "NULL"
      ' both give 0.
      If (IsDBNull(Comando.ExecuteScalar)) Then
        Return 0
      End If
      Return Comando.ExecuteScalar
    Catch exSql As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, exSql), exSql)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Lists the user's statement entries for one account and period that the SQL treats as not yet
  ''' reconciled, returning an open reader that the caller must close.
  ''' </summary>
  Private Overloads Function _consultarExtratoOfxNaoConciliado(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdBanco As Integer, ByVal CdAgencia As Integer, ByVal CdConta As Integer, ByVal DtInicial As DateTime, ByVal DtFinal As DateTime) As Data.Common.DbDataReader Implements IExtratoOFXDAL._consultarExtratoOfxNaoConciliado
    ' The builder receives the dates, bank, agency and account but not the user code, whose
    ' parameter is added whenever it is not 0.
    Dim sqlStr As String = ExtratoOFXDALSQL._consultarExtratoOfxNaoConciliadoSQL(DtInicial, DtFinal, CdBanco, CdAgencia, CdConta)
    Dim Comando As New SqlClient.SqlCommand(sqlStr, BDados.Conexao)
    If CdPessoaUsuaria <> Nothing Then
      With Comando
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If
    If CdBanco <> Nothing Then
      With Comando
        .Parameters.Add("@CdBanco", SqlDbType.Int)
        .Parameters("@CdBanco").Value = CdBanco
      End With
    End If
    If CdAgencia <> Nothing Then
      With Comando
        .Parameters.Add("@CdAgencia", SqlDbType.Int)
        .Parameters("@CdAgencia").Value = CdAgencia
      End With
    End If
    If CdConta <> Nothing Then
      With Comando
        .Parameters.Add("@CdConta", SqlDbType.Int)
        .Parameters("@CdConta").Value = CdConta
      End With
    End If
    ' The period filter needs both ends: with DtInicial set and DtFinal left at the default,
    ' neither date parameter is added.
    If DtInicial <> Nothing AndAlso DtFinal <> Nothing Then
      With Comando
        .Parameters.Add("@DtInicial", SqlDbType.Date)
        .Parameters.Add("@DtFinal", SqlDbType.Date)
        .Parameters("@DtInicial").Value = DtInicial
        .Parameters("@DtFinal").Value = DtFinal
      End With
    End If
    Try
      Return Comando.ExecuteReader
    Catch exSql As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, exSql), exSql)
    Catch ex As Exception
      Throw ex
    End Try
  End Function
#Region "Métodos Privados"
  ''' <summary>
  ''' Retorna um comando com instruções SQL para inclusão de um novo registro no banco de dados da classe ExtratoOFX.
  ''' </summary>
  ''' <returns>Data.Common.DbCommand.</returns>
  ''' <remarks>Para o correto funcionamento necessário configurar propriedades Connection e Transaction.</remarks>
  Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
    'Monta Comando de inclusão
    Dim sqlStr As String = ExtratoOFXDALSQL._consultarSQLInsert()
    ' Declaring the parameters here gives one fixed set of names, types and sizes that _incluir
    ' fills. The last argument of each Add names the source column, used when a command is bound
    ' to a DataRow.
    Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlStr, conexao)
    With cmd
      .Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
      .Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
      .Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")
      ' The entry and reconciliation codes and the document number are declared BigInt, while
      ' _consultar filters the entry code as Int.
      .Parameters.Add("@Cd_ExtratoOFX", SqlDbType.BigInt, 15, "Cd_ExtratoOFX")
      .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
      ' VarChar sizes are 200, 150 and 15 characters for history, transaction identifier and type;
      ' the declared size caps what is sent for each.
      .Parameters.Add("@Ds_Historico", SqlDbType.VarChar, 200, "Ds_Historico")
      .Parameters.Add("@Ds_IdentificacaoTransacao", SqlDbType.VarChar, 150, "Ds_IdentificacaoTransacao")
      .Parameters.Add("@Ds_TipoTransacao", SqlDbType.VarChar, 15, "Ds_TipoTransacao")
      .Parameters.Add("@Dt_Transacao", SqlDbType.DateTime, 10, "Dt_Transacao")
      .Parameters.Add("@No_Documento", SqlDbType.BigInt, 15, "No_Documento")
      ' Declared as Decimal with size 15 and no precision or scale set here, so the value's own
      ' scale decides how it is sent.
      .Parameters.Add("@Vl_Transacao", SqlDbType.Decimal, 15, "Vl_Transacao")
      .Parameters.Add("@Cd_ConciliacaoOFX", SqlDbType.BigInt, 15, "Cd_ConciliacaoOFX")
    End With
    Return cmd
  End Function
  ''' <summary>
  ''' Mirrors the insert builder, declaring the same twelve parameters for the update text so that
  ''' _alterar can fill them under the same names.
  ''' </summary>
  Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
    Dim sqlStr As String = ExtratoOFXDALSQL._consultarSQLUpdate()
    Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlStr, conexao)
    With cmd
      .Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
      .Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
      .Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")
      .Parameters.Add("@Cd_ExtratoOFX", SqlDbType.BigInt, 15, "Cd_ExtratoOFX")
      .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
      .Parameters.Add("@Ds_Historico", SqlDbType.VarChar, 200, "Ds_Historico")
      .Parameters.Add("@Ds_IdentificacaoTransacao", SqlDbType.VarChar, 150, "Ds_IdentificacaoTransacao")
      .Parameters.Add("@Ds_TipoTransacao", SqlDbType.VarChar, 15, "Ds_TipoTransacao")
      .Parameters.Add("@Dt_Transacao", SqlDbType.DateTime, 10, "Dt_Transacao")
      .Parameters.Add("@No_Documento", SqlDbType.BigInt, 15, "No_Documento")
      .Parameters.Add("@Vl_Transacao", SqlDbType.Decimal, 15, "Vl_Transacao")
      .Parameters.Add("@Cd_ConciliacaoOFX", SqlDbType.BigInt, 15, "Cd_ConciliacaoOFX")
    End With
    Return cmd
  End Function
  ''' <summary>
  ''' The two code arguments are accepted but not used here; only the parameter declarations are
  ''' made, and _excluir assigns the values.
  ''' </summary>
  Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection, ByRef CdExtratoOFX As Integer, ByRef CdPessoaUsuaria As Integer) As Data.Common.DbCommand
    Dim sqlStr As String = ExtratoOFXDALSQL._consultarSQLDelete()
    Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlStr, conexao)
    With cmd
      .Parameters.Add("@Cd_ExtratoOFX", SqlDbType.BigInt, 15, "Cd_ExtratoOFX")
      .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
    End With
    Return cmd
  End Function
#End Region
End Class
