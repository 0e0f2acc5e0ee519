' Implements ICTRCDAL for CTRC rows on SQL Server with ADO.NET SqlClient: the SQL text comes from
' CTRCDALSQL and every command runs on the connection held by BDados.Conexao, which this code
' never opens, closes or enlists in a transaction. Read methods add a parameter only for each
' filter the caller actually supplied. Write methods take a command whose full parameter set is
' already declared by one of the private builder functions, then fill each slot from a CTRCBO,
' turning zero or unset values into database NULL. The checksum methods update and validate the
' PAF checksum for one record or for the whole table. Every public method rethrows a SqlException
' as an ExecuteSqlException carrying the command and the original error.
Imports BriviLio.Valor.Comum
Public Class CTRCDALSqlServer
	Implements ICTRCDAL
	
''' <summary>
''' Runs a filtered search and hands back an open data reader, which the caller must read and close.
''' Zero, an empty string or an unset date means "no filter" for that argument. The connection must
''' already be open, because ExecuteReader fails on a closed one.
''' </summary>
Function _consultar(ByRef BDados As BancoDeDados,Optional CdFornecedor As Integer = 0,Optional CdFornecedorNF As Integer = 0,Optional NmFornecedor As String = "",Optional NmFornecedorNF As String ="",Optional CdPessoaUsuaria As Integer = 0,Optional CdTipoCtrc As Integer = Nothing,Optional DsChaveCte As String = "",Optional DtEmissaoCtrcInicial As Date = Nothing,Optional DtEmissaoCtrcFinal As Date = Nothing,Optional DtEmissaoNFInicial As Date = Nothing,Optional DtEmissaoNFFinal As Date = Nothing,Optional NoCtrc As Integer = 0,Optional NoNf As Integer = 0,Optional NoDespesa As Integer = 0) As System.Data.Common.DbDataReader Implements ICTRCDAL._consultar
   
   ' The SQL text is built from the same arguments, so it and the parameters below must follow the
   ' same zero/empty tests. If the text names a placeholder that no parameter supplies, SQL Server
   ' rejects the command at execution with a SqlException.
   Dim strSQL As String = CTRCDALSQL._consultarSQLSelect(CdFornecedor,CdFornecedorNF,NmFornecedor,NmFornecedorNF,CdPessoaUsuaria,CdTipoCtrc,DsChaveCte,DtEmissaoCtrcInicial,DtEmissaoCtrcFinal,DtEmissaoNFInicial,DtEmissaoNFFinal,NoCtrc,NoNf,NoDespesa)
   Dim comando As New SqlClient.SqlCommand(strSQL, BDados.Conexao)
   ' Each filter is added as a typed parameter rather than pasted into the SQL text, so values
   ' such as supplier names reach the server as data. Example: CdFornecedor = 25 adds
   ' @CdFornecedor = 25, while 0 adds nothing.
   If CdFornecedor <> 0 Then
   	With comando
           .Parameters.Add("@CdFornecedor",SqlDbType.Int)
           .Parameters("@CdFornecedor").Value =  CdFornecedor
       End With
   End If
   ' String.Empty is compared by value, so a Nothing name also equals it and adds no parameter. A
   ' name made only of spaces does add one here, unlike the DsChaveCte test below, which trims
   ' first.
   If Not NmFornecedorNF = String.empty Then
   	With comando
           .Parameters.Add("@NmFornecedorNF",SqlDbType.VarChar)
           .Parameters("@NmFornecedorNF").Value =  NmFornecedorNF
       End With
   End If
   If Not NmFornecedor = String.empty Then
   	With comando
           .Parameters.Add("@NmFornecedor",SqlDbType.VarChar)
           .Parameters("@NmFornecedor").Value =  NmFornecedor
       End With
   End If
   If CdFornecedorNF <> 0 Then
   	With comando
           .Parameters.Add("@CdFornecedorNF",SqlDbType.Int)
           .Parameters("@CdFornecedorNF").Value =  CdFornecedorNF
       End With
   End If
   If CdPessoaUsuaria <> 0 Then
   	With comando
           .Parameters.Add("@CdPessoaUsuaria",SqlDbType.Int)
           .Parameters("@CdPessoaUsuaria").Value =  CdPessoaUsuaria
       End With
   End If
   ' CdTipoCtrc defaults to Nothing, which for an Integer is 0, so omitting it and passing 0
   ' behave the same.
   If CdTipoCtrc <> 0 Then
   	With comando
           .Parameters.Add("@CdTipoCtrc",SqlDbType.Int)
           .Parameters("@CdTipoCtrc").Value =  CdTipoCtrc
       End With
   End If
   ' The key is trimmed only for this test; the untrimmed value is what gets sent. A key of "   "
   ' is therefore treated as absent.
   If DsChaveCte IsNot Nothing AndAlso DsChaveCte.Trim <> "" Then
   	With comando
           .Parameters.Add("@DsChaveCte",SqlDbType.VarChar)
           .Parameters("@DsChaveCte").Value =  DsChaveCte
       End With
   End If
   ' A date range filter needs both ends. An unset Date equals Nothing, which is
   ' DateTime.MinValue. If only the start date is given, neither parameter is added, and the range
   ' is not applied unless the SQL text adds it on its own.
   If DtEmissaoCtrcInicial <> Nothing And DtEmissaoCtrcFinal <> Nothing Then
   	With comando
           .Parameters.Add("@DtEmissaoCtrcInicial",SqlDbType.DateTime)
           .Parameters.Add("@DtEmissaoCtrcFinal",SqlDbType.DateTime)
           .Parameters("@DtEmissaoCtrcInicial").Value =  DtEmissaoCtrcInicial
           .Parameters("@DtEmissaoCtrcFinal").Value =  DtEmissaoCtrcFinal
       End With
       
   End If
   ' Same two-sided rule as the CTRC issue dates: both NF dates must be set for either parameter
   ' to be added.
   If DtEmissaoNFInicial <> Nothing And DtEmissaoNFFinal <> Nothing Then
   	With comando
           .Parameters.Add("@DtEmissaoNFInicial",SqlDbType.DateTime)
           .Parameters.Add("@DtEmissaoNFFinal",SqlDbType.DateTime)
           .Parameters("@DtEmissaoNFInicial").Value =  DtEmissaoNFInicial
           .Parameters("@DtEmissaoNFFinal").Value =  DtEmissaoNFFinal
       End With
       
   End If
   ' For an Integer, "<> Nothing" is the same test as "<> 0", so NoCtrc = 0 means no filter.
   If NoCtrc <> Nothing Then
   	With comando
           .Parameters.Add("@NoCtrc",SqlDbType.Int)
           .Parameters("@NoCtrc").Value =  NoCtrc
       End With
   End If
   If NoNf <> Nothing Then
   	With comando
           .Parameters.Add("@NoNf",SqlDbType.Int)
           .Parameters("@NoNf").Value =  NoNf
       End With
   End If
   If noDespesa <> 0 then
   	With comando
           .Parameters.Add("@NoDespesa",SqlDbType.Int)
           .Parameters("@NoDespesa").Value =  NoDespesa
       End With
   End If
   ' Any SqlException is wrapped so that the message built by
   ' Conversor.ParaString.MergeSqlEParametro from the command and the error reaches the caller,
   ' with the original kept as the inner exception. Other exceptions are rethrown unchanged in
   ' type.
   Try
       Return comando.ExecuteReader
   Catch ex As SqlClient.SqlException
       Throw  New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex) , ex)
   Catch ex As Exception
       Throw ex
   End Try
End Function

''' <summary>
''' Fetches the CTRC identified by the four key values, again returning an open reader the caller
''' must close. A key part passed as 0 gets no parameter, so the SQL text built from the same values
''' decides how that part is handled.
''' </summary>
Function _obter(ByRef BDados As BancoDeDados,ByRef CdFornecedor As Integer,ByRef CdPessoaUsuaria As Integer,ByRef CdTipoCtrc As Integer,ByRef NoCtrc As Integer) As System.Data.Common.DbDataReader Implements ICTRCDAL._obter
   
   ' The four key values go both into building the SQL text and into the parameter checks below;
   ' the two must stay in step, for the same reason as in _consultar.
   Dim strSQL As String = CTRCDALSQL._obterSQLSelect(CdFornecedor,CdPessoaUsuaria,CdTipoCtrc,NoCtrc)
   Dim comando As New SqlClient.SqlCommand(strSQL, BDados.Conexao)
   If CdFornecedor <> 0 Then
   	With comando
           .Parameters.Add("@CdFornecedor",SqlDbType.Int)
           .Parameters("@CdFornecedor").Value =  CdFornecedor
       End With
   End If
   If CdPessoaUsuaria <> 0 Then
   	With comando
           .Parameters.Add("@CdPessoaUsuaria",SqlDbType.Int)
           .Parameters("@CdPessoaUsuaria").Value =  CdPessoaUsuaria
       End With
   End If
   If CdTipoCtrc <> 0 Then
   	With comando
           .Parameters.Add("@CdTipoCtrc",SqlDbType.Int)
           .Parameters("@CdTipoCtrc").Value =  CdTipoCtrc
       End With
   End If
   If NoCtrc <> 0 Then
   	With comando
           .Parameters.Add("@NoCtrc",SqlDbType.Int)
           .Parameters("@NoCtrc").Value =  NoCtrc
       End With
   End If
   Try
       Return comando.ExecuteReader
   Catch ex As SqlClient.SqlException
       Throw  New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex) , ex)
   Catch ex As Exception
       Throw ex
   End Try
End Function

''' <summary>
''' Inserts one CTRC from the business object. The command comes from _consultarComandoIncluir with
''' all its parameters declared, and each one is looked up by name here. Renaming a parameter in
''' only one place makes the name lookup throw IndexOutOfRangeException before anything runs.
''' </summary>
Sub _incluir(ByRef BDados As BancoDeDados,ByRef CTRCBO As CTRCBO) Implements ICTRCDAL._incluir
   Dim comando As System.Data.Common.DbCommand 
	comando = _consultarComandoIncluir(BDados.Conexao)
   With CTRCBO
   ' Integer codes use 0 as "not set" and are sent as NULL. Example: CdCfop = 0 stores NULL, while
   ' CdCfop = 5102 stores 5102.
   If .CdCfop <> 0 Then
       comando.Parameters("@Cd_Cfop").Value =  .CdCfop
   Else
       comando.Parameters("@Cd_Cfop").Value = Convert.DBNull
   End If
   If .CdFornecedor <> 0 Then
       comando.Parameters("@Cd_Fornecedor").Value =  .CdFornecedor
   Else
       comando.Parameters("@Cd_Fornecedor").Value = Convert.DBNull
   End If
   ' Fields checked with IsDbNull are sent as NULL only when they hold DBNull itself. A value of 0
   ' is sent as 0: NoNf = 0 stores 0, whereas CdFornecedor = 0 above stores NULL.
   If Not IsDbNull(.CdFornecedorNF) Then
       comando.Parameters("@Cd_FornecedorNF").Value =  .CdFornecedorNF
   Else
       comando.Parameters("@Cd_FornecedorNF").Value = Convert.DBNull
   End If
   If .CdPessoaUsuaria <> 0 Then
       comando.Parameters("@Cd_PessoaUsuaria").Value =  .CdPessoaUsuaria
   Else
       comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
   End If
   If .CdTipoCtrc <> 0 Then
       comando.Parameters("@Cd_TipoCtrc").Value =  .CdTipoCtrc
   Else
       comando.Parameters("@Cd_TipoCtrc").Value = Convert.DBNull
   End If
   If .CdTipoNF <> 0 Then
       comando.Parameters("@Cd_TipoNF").Value =  .CdTipoNF
   Else
       comando.Parameters("@Cd_TipoNF").Value = Convert.DBNull
   End If
   ' Only Nothing becomes NULL here; an empty string is stored as an empty string.
   If .DsChaveCte IsNot Nothing Then
       comando.Parameters("@Ds_ChaveCte").Value =  .DsChaveCte
   Else
       comando.Parameters("@Ds_ChaveCte").Value = Convert.DBNull
   End If
   ' An unset Date is DateTime.MinValue (year 1), which SQL Server's datetime type cannot hold
   ' because its range starts in 1753. Sending NULL instead avoids an out-of-range error on
   ' insert.
   If .DtEmissaoCtrc <> Nothing Then
       comando.Parameters("@Dt_EmissaoCtrc").Value =  .DtEmissaoCtrc
   Else
       comando.Parameters("@Dt_EmissaoCtrc").Value = Convert.DBNull
   End If
   If .DtEmissaoNF <> Nothing Then
       comando.Parameters("@Dt_EmissaoNF").Value =  .DtEmissaoNF
   Else
       comando.Parameters("@Dt_EmissaoNF").Value = Convert.DBNull
   End If
   If Not IsDbNull(.IcSincronizado) Then
       comando.Parameters("@Ic_Sincronizado").Value =  .IcSincronizado
   Else
       comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
   End If
   If .NoCtrc <> Nothing Then
       comando.Parameters("@No_Ctrc").Value =  .NoCtrc
   Else
       comando.Parameters("@No_Ctrc").Value = Convert.DBNull
   End If
   If Not IsDbNull(.NoModalidadeFrete) Then
       comando.Parameters("@No_ModalidadeFrete").Value =  .NoModalidadeFrete
   Else
       comando.Parameters("@No_ModalidadeFrete").Value = Convert.DBNull
   End If
   If Not IsDbNull(.NoNf) Then
       comando.Parameters("@No_Nf").Value =  .NoNf
   Else
       comando.Parameters("@No_Nf").Value = Convert.DBNull
   End If
   If Not IsDbNull(.VlBaseCalculoIcms) Then
       comando.Parameters("@Vl_BaseCalculoIcms").Value =  .VlBaseCalculoIcms
   Else
       comando.Parameters("@Vl_BaseCalculoIcms").Value = Convert.DBNull
   End If
   If Not IsDbNull(.VlFrete) Then
       comando.Parameters("@Vl_Frete").Value =  .VlFrete
   Else
       comando.Parameters("@Vl_Frete").Value = Convert.DBNull
   End If
   If Not IsDbNull(.VlIcms) Then
       comando.Parameters("@Vl_Icms").Value =  .VlIcms
   Else
       comando.Parameters("@Vl_Icms").Value = Convert.DBNull
   End If
   If Not IsDbNull(.VlIsenta) Then
       comando.Parameters("@Vl_Isenta").Value =  .VlIsenta
   Else
       comando.Parameters("@Vl_Isenta").Value = Convert.DBNull
   End If
   If Not IsDbNull(.vlNf) Then
       comando.Parameters("@Vl_Nf").Value =  .vlNf
   Else
       comando.Parameters("@Vl_Nf").Value = Convert.DBNull
   End If
   If Not IsDbNull(.VlOutras) Then
       comando.Parameters("@Vl_Outras").Value =  .VlOutras
   Else
       comando.Parameters("@Vl_Outras").Value = Convert.DBNull
   End If
   If .DsChaveNfe IsNot Nothing Then 
       comando.Parameters("@Ds_ChaveNfe").Value =  .DsChaveNfe
   Else
       comando.Parameters("@Ds_ChaveNfe").Value = Convert.DBNull
   End If
   ' The expense number follows the same zero-means-NULL rule as the other integer codes.
   If .noDespesa <> 0 Then
       comando.Parameters("@No_Despesa").Value=  .noDespesa
   Else
       comando.Parameters("@No_Despesa").Value = Convert.DBNull
   End If
   End With
   ' ExecuteNonQuery's affected-row count is ignored, so the only failure signal is an exception.
   Try
      comando.ExecuteNonQuery()
   Catch ex As SqlClient.SqlException
       Throw  New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando , ex), ex)
   Catch exErro As Exception
       Throw exErro
   End Try
End Sub
''' <summary>
''' Updates one CTRC using the same field-to-parameter mapping as _incluir, including the
''' zero/Nothing-to-NULL rules. The command text comes from _consultarComandoAtualizar. Any change
''' to the mapping in _incluir should be mirrored here.
''' </summary>
Sub _alterar(ByRef BDados As BancoDeDados,ByRef CTRCBO As CTRCBO) Implements ICTRCDAL._alterar
   Dim comando As System.Data.Common.DbCommand
   comando = _consultarComandoAtualizar(BDados.Conexao)
   With CTRCBO
   If .CdCfop <> 0 Then
       comando.Parameters("@Cd_Cfop").Value =  .CdCfop
   Else
       comando.Parameters("@Cd_Cfop").Value = Convert.DBNull
   End If
   If .CdFornecedor <> 0 Then
       comando.Parameters("@Cd_Fornecedor").Value =  .CdFornecedor
   Else
       comando.Parameters("@Cd_Fornecedor").Value = Convert.DBNull
   End If
   If Not IsDbNull(.CdFornecedorNF) Then
       comando.Parameters("@Cd_FornecedorNF").Value =  .CdFornecedorNF
   Else
       comando.Parameters("@Cd_FornecedorNF").Value = Convert.DBNull
   End If
   If .CdPessoaUsuaria <> 0 Then
       comando.Parameters("@Cd_PessoaUsuaria").Value =  .CdPessoaUsuaria
   Else
       comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
   End If
   If .CdTipoCtrc <> 0 Then
       comando.Parameters("@Cd_TipoCtrc").Value =  .CdTipoCtrc
   Else
       comando.Parameters("@Cd_TipoCtrc").Value = Convert.DBNull
   End If
   If .CdTipoNF <> 0 Then
       comando.Parameters("@Cd_TipoNF").Value =  .CdTipoNF
   Else
       comando.Parameters("@Cd_TipoNF").Value = Convert.DBNull
   End If
   If .DsChaveCte IsNot Nothing Then
       comando.Parameters("@Ds_ChaveCte").Value =  .DsChaveCte
   Else
       comando.Parameters("@Ds_ChaveCte").Value = Convert.DBNull
   End If
   If .DtEmissaoCtrc <> Nothing Then
       comando.Parameters("@Dt_EmissaoCtrc").Value =  .DtEmissaoCtrc
   Else
       comando.Parameters("@Dt_EmissaoCtrc").Value = Convert.DBNull
   End If
   If .DtEmissaoNF <> Nothing Then
       comando.Parameters("@Dt_EmissaoNF").Value =  .DtEmissaoNF
   Else
       comando.Parameters("@Dt_EmissaoNF").Value = Convert.DBNull
   End If
   If Not IsDbNull(.IcSincronizado) Then
       comando.Parameters("@Ic_Sincronizado").Value =  .IcSincronizado
   Else
       comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
   End If
   If .NoCtrc <> Nothing Then
       comando.Parameters("@No_Ctrc").Value =  .NoCtrc
   Else
       comando.Parameters("@No_Ctrc").Value = Convert.DBNull
   End If
   If Not IsDbNull(.NoModalidadeFrete) Then
       comando.Parameters("@No_ModalidadeFrete").Value =  .NoModalidadeFrete
   Else
       comando.Parameters("@No_ModalidadeFrete").Value = Convert.DBNull
   End If
   If Not IsDbNull(.NoNf) Then
       comando.Parameters("@No_Nf").Value =  .NoNf
   Else
       comando.Parameters("@No_Nf").Value = Convert.DBNull
   End If
   If Not IsDbNull(.VlBaseCalculoIcms) Then
       comando.Parameters("@Vl_BaseCalculoIcms").Value =  .VlBaseCalculoIcms
   Else
       comando.Parameters("@Vl_BaseCalculoIcms").Value = Convert.DBNull
   End If
   If Not IsDbNull(.VlFrete) Then
       comando.Parameters("@Vl_Frete").Value =  .VlFrete
   Else
       comando.Parameters("@Vl_Frete").Value = Convert.DBNull
   End If
   If Not IsDbNull(.VlIcms) Then
       comando.Parameters("@Vl_Icms").Value =  .VlIcms
   Else
       comando.Parameters("@Vl_Icms").Value = Convert.DBNull
   End If
   If Not IsDbNull(.VlIsenta) Then
       comando.Parameters("@Vl_Isenta").Value =  .VlIsenta
   Else
       comando.Parameters("@Vl_Isenta").Value = Convert.DBNull
   End If
   If Not IsDbNull(.vlNf) Then
       comando.Parameters("@Vl_Nf").Value =  .vlNf
   Else
       comando.Parameters("@Vl_Nf").Value = Convert.DBNull
   End If
   If Not IsDbNull(.VlOutras) Then
       comando.Parameters("@Vl_Outras").Value =  .VlOutras
   Else
       comando.Parameters("@Vl_Outras").Value = Convert.DBNull
   End If
   If .DsChaveNfe IsNot Nothing Then 
       comando.Parameters("@Ds_ChaveNfe").Value =  .DsChaveNfe
   Else
       comando.Parameters("@Ds_ChaveNfe").Value = Convert.DBNull
   End If
   If .noDespesa <> 0 Then
       comando.Parameters("@No_Despesa").Value=  .noDespesa
   Else
       comando.Parameters("@No_Despesa").Value = Convert.DBNull
   End If
   End With
   Try
   	' The affected-row count is discarded, so an update whose key matches no row ends without an
   	' error.
   	comando.ExecuteNonQuery()
  	Catch ex As SqlClient.SqlException
       Throw  New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando , ex), ex)	
   Catch exErro As Exception
   	Throw exErro
   End Try
   
End Sub
''' <summary>
''' Deletes the CTRC identified by the four key values. Unlike the insert and update methods, the
''' values are assigned as given, so a 0 is sent as 0 and never as NULL.
''' </summary>
Sub _excluir(ByRef BDados As BancoDeDados,ByRef CdFornecedor As Integer,ByRef CdPessoaUsuaria As Integer,ByRef CdTipoCtrc As Integer,ByRef NoCtrc As Integer) Implements ICTRCDAL._excluir
   Dim comando As System.Data.Common.DbCommand
   ' The key values are passed to the builder, but it only declares the four parameters; the
   ' values themselves are set on the next lines.
   comando = _consultarComandoExcluir(BDados.Conexao,CdFornecedor,CdPessoaUsuaria,CdTipoCtrc,NoCtrc)
   
   comando.Parameters("@Cd_Fornecedor").Value = CdFornecedor
   comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
   comando.Parameters("@Cd_TipoCtrc").Value = CdTipoCtrc
   comando.Parameters("@No_Ctrc").Value = NoCtrc
   Try
       comando.ExecuteNonQuery()
  	Catch ex As SqlClient.SqlException
   	Throw  New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando , ex), ex)	
   Catch exErro As Exception
   	Throw exErro
   End Try
End Sub
''' <summary>
''' Reports whether a CTRC with the given key exists. It adds a parameter only for each non-zero key
''' part, just as _obter does.
''' </summary>
Function _existe(ByRef BDados As BancoDeDados,ByRef CdFornecedor As Integer,ByRef CdPessoaUsuaria As Integer,ByRef CdTipoCtrc As Integer,ByRef NoCtrc As Integer) As Boolean Implements ICTRCDAL._existe
   
   Dim strSQL As String = CTRCDALSQL._existeSQLSelect(CdFornecedor,CdPessoaUsuaria,CdTipoCtrc,NoCtrc)
   Dim comando As New SqlClient.SqlCommand(strSQL, BDados.Conexao)
   Dim val As String
   If CdFornecedor <> 0 Then
   	With comando
           .Parameters.Add("@CdFornecedor",SqlDbType.Int)
           .Parameters("@CdFornecedor").Value =  CdFornecedor
       End With
   End If
   If CdPessoaUsuaria <> 0 Then
   	With comando
           .Parameters.Add("@CdPessoaUsuaria",SqlDbType.Int)
           .Parameters("@CdPessoaUsuaria").Value =  CdPessoaUsuaria
       End With
   End If
   If CdTipoCtrc <> 0 Then
   	With comando
           .Parameters.Add("@CdTipoCtrc",SqlDbType.Int)
           .Parameters("@CdTipoCtrc").Value =  CdTipoCtrc
       End With
   End If
   If NoCtrc <> 0 Then
   	With comando
           .Parameters.Add("@NoCtrc",SqlDbType.Int)
           .Parameters("@NoCtrc").Value =  NoCtrc
       End With
   End If
   Try
       ' The scalar is converted to a String. When the query returns no row, ExecuteScalar gives
       ' Nothing, which compares equal to String.Empty in VB, so the method returns False. Any
       ' non-empty first-column value returns True.
       val = comando.ExecuteScalar
       If Not val = String.Empty Then
       	Return True
       End If
       Return False
   Catch ex As SqlClient.SqlException
       Throw  New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando , ex), ex)
   Catch exErro As Exception
       Throw exErro
   End Try
End Function

''' <summary>
''' Returns the single value produced by the identifier query, converted to Integer. It takes no
''' parameters, so the result depends only on the table's current contents.
''' </summary>
Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ICTRCDAL._consultarIdentificador
   Dim strSQL As String = CTRCDALSQL._consultarSQLSelectIdentificador()
   Dim comando As New SqlClient.SqlCommand(strSQL, BDados.Conexao)
   Try 
       ' The Object result is converted to Integer on return; a Nothing result, meaning no row,
       ' becomes 0.
       return comando.ExecuteScalar
   Catch ex As SqlClient.SqlException
       Throw  New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando , ex), ex)
   Catch exErro As Exception
       Throw exErro
   End Try
   
End Function


''' <summary>
''' Reads the stored checksum number for one CTRC key, with the same optional-parameter rule as
''' _obter. A database NULL result is reported as 0 rather than passed on.
''' </summary>
Function _obterNoCheckSum(ByRef BDados As BancoDeDados,ByRef CdFornecedor As Integer,ByRef CdPessoaUsuaria As Integer,ByRef CdTipoCtrc As Integer,ByRef NoCtrc As Integer) As Integer Implements ICTRCDAL._obterNoCheckSum
   
   Dim strSQL As String = CTRCDALSQL._obterNoCheckSumSQLSelect(CdFornecedor,CdPessoaUsuaria,CdTipoCtrc,NoCtrc)
   Dim comando As New SqlClient.SqlCommand(strSQL, BDados.Conexao)
   If CdFornecedor <> 0 Then
   	With comando
           .Parameters.Add("@CdFornecedor",SqlDbType.Int)
           .Parameters("@CdFornecedor").Value =  CdFornecedor
       End With
   End If
   If CdPessoaUsuaria <> 0 Then
   	With comando
           .Parameters.Add("@CdPessoaUsuaria",SqlDbType.Int)
           .Parameters("@CdPessoaUsuaria").Value =  CdPessoaUsuaria
       End With
   End If
   If CdTipoCtrc <> 0 Then
   	With comando
           .Parameters.Add("@CdTipoCtrc",SqlDbType.Int)
           .Parameters("@CdTipoCtrc").Value =  CdTipoCtrc
       End With
   End If
   If NoCtrc <> 0 Then
   	With comando
           .Parameters.Add("@NoCtrc",SqlDbType.Int)
           .Parameters("@NoCtrc").Value =  NoCtrc
       End With
   End If
   Try
    ' Checks for DBNull first because converting DBNull straight to Integer would throw. When the
    ' value is not NULL, the scalar is fetched again and returned as an Integer.
    If IsDBNull( comando.ExecuteScalar) Then
        Return 0
    End If
    Return comando.ExecuteScalar
  	Catch ex As SqlClient.SqlException
   	Throw  New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando , ex), ex)	
   Catch exErro As Exception
   	Throw exErro
   End Try
End Function

''' <summary>
''' Recomputes the PAF checksum of one record, identified by the key fields of the business object.
''' Key parts equal to 0 are sent as NULL, not 0.
''' </summary>
Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,ByRef CTRCBO As CTRCBO) Implements ICTRCDAL._atualizarCheckSumDeRegistroPAF
   Dim comando As System.Data.Common.DbCommand
   comando = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
   With CTRCBO
   	' The command from _obterComandoCheckSumDeRegistroPAF already declares these four parameters;
   	' only their values are set here.
   	If .CdFornecedor <> 0 Then
   		comando.Parameters("@Cd_Fornecedor").Value =  .CdFornecedor
	Else
   		comando.Parameters("@Cd_Fornecedor").Value = Convert.DBNull
	End If
   	If .CdPessoaUsuaria <> 0 Then
   		comando.Parameters("@Cd_PessoaUsuaria").Value =  .CdPessoaUsuaria
	Else
   		comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
	End If
   	If .CdTipoCtrc <> 0 Then
   		comando.Parameters("@Cd_TipoCtrc").Value =  .CdTipoCtrc
	Else
   		comando.Parameters("@Cd_TipoCtrc").Value = Convert.DBNull
	End If
   	If .NoCtrc <> 0 Then
   		comando.Parameters("@No_Ctrc").Value =  .NoCtrc
	Else
   		comando.Parameters("@No_Ctrc").Value = Convert.DBNull
	End If
   End With
   Try
       comando.ExecuteNonQuery()
  	Catch ex As SqlClient.SqlException 
   	Throw  New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando , ex), ex)	
  	Catch exErro As Exception
	Throw exErro
End Try
End Sub

''' <summary>
''' Runs the table-wide PAF checksum update, which needs no parameters, and returns nothing. Any
''' failure surfaces only as an exception.
''' </summary>
Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ICTRCDAL._atualizarCheckSumDeTabelaPAF
   Dim comando As System.Data.Common.DbCommand
   comando = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
   Try
    comando.ExecuteNonQuery()
Catch ex As SqlClient.SqlException
   	Throw  New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando , ex), ex)	
Catch exErro As Exception
	Throw exErro
   End Try
End Sub

''' <summary>
''' Validates the table-wide PAF checksum. The method returns True only when the query's single
''' value equals zero, and False for any other value.
''' </summary>
Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ICTRCDAL._validarCheckSumDeTabelaPAF
   Dim strSQL As String = CTRCDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
   Dim comando As New SqlClient.SqlCommand(strSQL, BDados.Conexao)
   Dim retorno As Boolean = false
   Try
    ' The Object returned by ExecuteScalar is compared late-bound with 0. Example: a result of 0
    ' gives True, a result of 3 gives False.
    If  comando.ExecuteScalar = 0 Then
        retorno = True
    End If
       return retorno
  	Catch ex As SqlClient.SqlException
   	Throw  New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando , ex), ex)	
  	Catch exErro As Exception
	Throw exErro
End Try
End Function

''' <summary>
''' Validates the PAF checksum of one record. Its parameters are declared inline instead of through
''' a builder function, and key parts equal to 0 are sent as NULL.
''' </summary>
Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,ByRef  CTRCBO As CTRCBO) As Boolean Implements ICTRCDAL._validarCheckSumDeRegistroPAF
   Dim strSQL As String = CTRCDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
   Dim comando As New SqlClient.SqlCommand(strSQL, BDados.Conexao)
   ' Each parameter also gets a source column name. That mapping matters only to data adapters and
   ' is unused by the ExecuteScalar call below.
   comando.Parameters.Add("@Cd_Fornecedor",SqlDbType.Int,10,"Cd_Fornecedor")
   comando.Parameters.Add("@Cd_PessoaUsuaria",SqlDbType.Int,10,"Cd_PessoaUsuaria")
   comando.Parameters.Add("@Cd_TipoCtrc",SqlDbType.Int,10,"Cd_TipoCtrc")
   comando.Parameters.Add("@No_Ctrc",SqlDbType.Int,10,"No_Ctrc")
   ' retorno starts as False, the Boolean default, so any non-zero scalar leaves the method
   ' returning False.
   Dim retorno As Boolean 
   With CTRCBO
   	If .CdFornecedor <> 0 Then
   		comando.Parameters("@Cd_Fornecedor").Value =  .CdFornecedor
	Else
   		comando.Parameters("@Cd_Fornecedor").Value = Convert.DBNull
	End If
   	If .CdPessoaUsuaria <> 0 Then
   		comando.Parameters("@Cd_PessoaUsuaria").Value =  .CdPessoaUsuaria
	Else
   		comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
	End If
   	If .CdTipoCtrc <> 0 Then
   		comando.Parameters("@Cd_TipoCtrc").Value =  .CdTipoCtrc
	Else
   		comando.Parameters("@Cd_TipoCtrc").Value = Convert.DBNull
	End If
   	If .NoCtrc <> 0 Then
   		comando.Parameters("@No_Ctrc").Value =  .NoCtrc
	Else
   		comando.Parameters("@No_Ctrc").Value = Convert.DBNull
	End If
   End With
   Try
    ' Same rule as the table check: only a scalar equal to 0 gives True.
    If  comando.ExecuteScalar = 0 Then
        retorno = True
    End If
       return retorno
  	Catch ex As SqlClient.SqlException
   	Throw  New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando , ex), ex)	
  	Catch exErro As Exception
	Throw exErro
End Try
End Function

''' <summary>
''' Builds a fresh insert command with one typed parameter for each CTRCBO column that _incluir
''' fills in. Values are left unset here, so the caller must assign every parameter before running
''' the command.
''' </summary>
Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
   
   Dim strSQL As String = CTRCDALSQL._consultarSQLInsert()
   Dim comando As New SqlClient.SqlCommand(strSQL, conexao)
   comando.Parameters.Add("@Cd_Cfop",SqlDbType.Int,10,"Cd_Cfop")
   comando.Parameters.Add("@Cd_Fornecedor",SqlDbType.Int,10,"Cd_Fornecedor")
   comando.Parameters.Add("@Cd_FornecedorNF",SqlDbType.Int,10,"Cd_FornecedorNF")
   comando.Parameters.Add("@Cd_PessoaUsuaria",SqlDbType.Int,10,"Cd_PessoaUsuaria")
   comando.Parameters.Add("@Cd_TipoCtrc",SqlDbType.Int,10,"Cd_TipoCtrc")
   comando.Parameters.Add("@Cd_TipoNF",SqlDbType.Int,10,"Cd_TipoNF")
   ' Both access keys are declared as VarChar with size 44. For a variable-length type that size
   ' caps the value sent, so a longer key would be cut to 44 characters rather than sent in full.
   comando.Parameters.Add("@Ds_ChaveCte",SqlDbType.VarChar,44,"Ds_ChaveCte")
   comando.Parameters.Add("@Dt_EmissaoCtrc",SqlDbType.DateTime,10,"Dt_EmissaoCtrc")
   comando.Parameters.Add("@Dt_EmissaoNF",SqlDbType.DateTime,10,"Dt_EmissaoNF")
   comando.Parameters.Add("@Ic_Sincronizado",SqlDbType.Bit,6,"Ic_Sincronizado")
   comando.Parameters.Add("@No_Ctrc",SqlDbType.Int,10,"No_Ctrc")
   comando.Parameters.Add("@No_ModalidadeFrete",SqlDbType.Int,10,"No_ModalidadeFrete")
   comando.Parameters.Add("@No_Nf",SqlDbType.Int,10,"No_Nf")
   comando.Parameters.Add("@Vl_BaseCalculoIcms",SqlDbType.Decimal,15,"Vl_BaseCalculoIcms")
   comando.Parameters.Add("@Vl_Frete",SqlDbType.Decimal,15,"Vl_Frete")
   comando.Parameters.Add("@Vl_Icms",SqlDbType.Decimal,15,"Vl_Icms")
   comando.Parameters.Add("@Vl_Isenta",SqlDbType.Decimal,15,"Vl_Isenta")
   comando.Parameters.Add("@Vl_Nf",SqlDbType.Decimal,15,"Vl_Nf")
   comando.Parameters.Add("@Vl_Outras",SqlDbType.Decimal,15,"Vl_Outras")
   comando.Parameters.Add("@Ds_ChaveNfe",SqlDbType.VarChar,44,"Ds_ChaveNfe")
   comando.Parameters.Add("@No_Despesa",SqlDbType.int,10,"No_Despesa")
   return comando
End Function
''' <summary>
''' Builds the update command with exactly the same parameter list as the insert builder. _alterar
''' relies on both lists matching, because it fills the same names.
''' </summary>
Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
   
   Dim strSQL As String = CTRCDALSQL._consultarSQLUpdate()
   Dim comando As New SqlClient.SqlCommand(strSQL, conexao)
   comando.Parameters.Add("@Cd_Cfop",SqlDbType.Int,10,"Cd_Cfop")
   comando.Parameters.Add("@Cd_Fornecedor",SqlDbType.Int,10,"Cd_Fornecedor")
   comando.Parameters.Add("@Cd_FornecedorNF",SqlDbType.Int,10,"Cd_FornecedorNF")
   comando.Parameters.Add("@Cd_PessoaUsuaria",SqlDbType.Int,10,"Cd_PessoaUsuaria")
   comando.Parameters.Add("@Cd_TipoCtrc",SqlDbType.Int,10,"Cd_TipoCtrc")
   comando.Parameters.Add("@Cd_TipoNF",SqlDbType.Int,10,"Cd_TipoNF")
   comando.Parameters.Add("@Ds_ChaveCte",SqlDbType.VarChar,44,"Ds_ChaveCte")
   comando.Parameters.Add("@Dt_EmissaoCtrc",SqlDbType.DateTime,10,"Dt_EmissaoCtrc")
   comando.Parameters.Add("@Dt_EmissaoNF",SqlDbType.DateTime,10,"Dt_EmissaoNF")
   comando.Parameters.Add("@Ic_Sincronizado",SqlDbType.Bit,6,"Ic_Sincronizado")
   comando.Parameters.Add("@No_Ctrc",SqlDbType.Int,10,"No_Ctrc")
   comando.Parameters.Add("@No_ModalidadeFrete",SqlDbType.Int,10,"No_ModalidadeFrete")
   comando.Parameters.Add("@No_Nf",SqlDbType.Int,10,"No_Nf")
   comando.Parameters.Add("@Vl_BaseCalculoIcms",SqlDbType.Decimal,15,"Vl_BaseCalculoIcms")
   comando.Parameters.Add("@Vl_Frete",SqlDbType.Decimal,15,"Vl_Frete")
   comando.Parameters.Add("@Vl_Icms",SqlDbType.Decimal,15,"Vl_Icms")
   comando.Parameters.Add("@Vl_Isenta",SqlDbType.Decimal,15,"Vl_Isenta")
   comando.Parameters.Add("@Vl_Nf",SqlDbType.Decimal,15,"Vl_Nf")
   comando.Parameters.Add("@Vl_Outras",SqlDbType.Decimal,15,"Vl_Outras")
   comando.Parameters.Add("@Ds_ChaveNfe",SqlDbType.VarChar,44,"Ds_ChaveNfe")
   comando.Parameters.Add("@No_Despesa",SqlDbType.int,10,"No_Despesa")
   return comando
End Function
''' <summary>
''' Builds the delete command with only the four key parameters. The key arguments it receives are
''' not read here.
''' </summary>
Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection,ByRef CdFornecedor As Integer,ByRef CdPessoaUsuaria As Integer,ByRef CdTipoCtrc As Integer,ByRef NoCtrc As Integer) As System.Data.Common.DbCommand
   
   Dim strSQL As String = CTRCDALSQL._consultarSQLDelete()
   Dim comando As New SqlClient.SqlCommand(strSQL, conexao)
   comando.Parameters.Add("@Cd_Fornecedor",SqlDbType.Int,10,"Cd_Fornecedor")
   comando.Parameters.Add("@Cd_PessoaUsuaria",SqlDbType.Int,10,"Cd_PessoaUsuaria")
   comando.Parameters.Add("@Cd_TipoCtrc",SqlDbType.Int,10,"Cd_TipoCtrc")
   comando.Parameters.Add("@No_Ctrc",SqlDbType.Int,10,"No_Ctrc")
   return comando
End Function
''' <summary>
''' Builds the per-record checksum update command with the four key parameters that
''' _atualizarCheckSumDeRegistroPAF fills in.
''' </summary>
Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
   Dim strSQL As String = CTRCDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
   Dim comando As New SqlClient.SqlCommand(strSQL, conexao)
comando.Parameters.Add("@Cd_Fornecedor",SqlDbType.Int,10,"Cd_Fornecedor")
comando.Parameters.Add("@Cd_PessoaUsuaria",SqlDbType.Int,10,"Cd_PessoaUsuaria")
comando.Parameters.Add("@Cd_TipoCtrc",SqlDbType.Int,10,"Cd_TipoCtrc")
comando.Parameters.Add("@No_Ctrc",SqlDbType.Int,10,"No_Ctrc")
Return comando
End Function
''' <summary>
''' Builds the table-wide checksum update command; its SQL text takes no parameters.
''' </summary>
Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As  System.Data.Common.DbCommand
   Dim strSQL As String = CTRCDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
   Dim comando As New SqlClient.SqlCommand(strSQL, conexao)
Return comando
End Function

''' <summary>
''' Runs the insert-validation query and returns its raw first value as an Object, or Nothing when
''' no row comes back. Reading that value is left to the caller.
''' </summary>
Function _validarInclusao(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdFornecedor As Integer, CdTipoCtrc As Integer, NoCtrc As Integer) As Object Implements ICTRCDAL._validarInclusao
   Dim strSQL As String = CTRCDALSQL.ValidarInclusao()
   Dim comando As New SqlClient.SqlCommand(strSQL, BDados.Conexao)
   
   ' Unlike _existe and _obter, all four key parameters are always added, so a 0 is sent as the
   ' value 0 instead of being left out.
   With comando
   	.Parameters.Add("@CdPessoaUsuaria",SqlDbType.Int)
   	.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
   End With
   
   With comando
   	.Parameters.Add("@CdFornecedor",SqlDbType.Int)
   	.Parameters("@CdFornecedor").Value = CdFornecedor
   End With
   
   With comando
   	.Parameters.Add("@CdTipoCtrc",SqlDbType.Int)
   	.Parameters("@CdTipoCtrc").Value = CdTipoCtrc
   End With
   
   With comando
   	.Parameters.Add("@NoCtrc",SqlDbType.Int)
   	.Parameters("@NoCtrc").Value = NoCtrc
   End With
   
   Try
       Return comando.ExecuteScalar
   Catch ex As SqlClient.SqlException
       Throw  New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando , ex), ex)
   Catch exErro As Exception
       Throw exErro
   End Try
End Function

End Class
