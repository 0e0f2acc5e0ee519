' Reads and writes fiscal-receipt item rows in SQL Server through SqlCommand objects. The SQL text
' comes from ItemCupomFiscalDALSQL and the connection from the BancoDeDados passed to each call.
' Rows are addressed by five keys: CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora and
' NoItem. Filtered reads bind only the keys that are non-zero or not DateTime.MinValue, while
' inserts and updates fill prebuilt commands from an ItemCupomFiscalBO and turn zero, Nothing or
' MinValue into database NULL. Further methods update and validate PAF checksums per row and per
' table, and every SqlException is rethrown as ExecuteSqlException, with text built from the
' command and the error.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' All members are Private and bound with Implements, so callers reach them only through an
''' IItemCupomFiscalDAL reference. The class holds no fields, and each call builds its own command
''' on the caller's connection.
''' </summary>
Public Class ItemCupomFiscalDALSqlServer
	Implements IItemCupomFiscalDAL

	''' <summary>
	''' Returns an open reader over the rows that match whichever keys are non-zero; if every
	''' argument keeps its default, no parameter is bound at all. The caller owns the reader and
	''' must close it, and while it is open the connection cannot run another command unless
	''' multiple active result sets are enabled on it.
	''' </summary>
	Private Function _consultar(ByRef BDados As BancoDeDados, _
		Optional ByVal CdPessoaUsuaria As Integer = 0, _
		Optional ByVal DtEmissao As DateTime = Nothing, _
		Optional ByVal NoCupomFiscal As Integer = 0, _
		Optional ByVal NoImpressora As Byte = 0, _
		Optional ByVal NoItem As Byte = 0) As DbDataReader Implements IItemCupomFiscalDAL._consultar
		' The SQL text is built from the same five values, so it must reference exactly the
		' parameters added below. A placeholder in the text with no bound parameter makes SQL
		' Server reject the statement, and that surfaces as ExecuteSqlException.
		Dim sql As String = ItemCupomFiscalDALSQL._consultarSQLSelect(CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora, NoItem)
		Dim comando As New SqlCommand(sql, BDados.Conexao)

		' Parameters are matched by name, not by the order of these blocks, so each name added
		' here must appear spelled the same way in the text.
		If CdPessoaUsuaria <> 0 Then
			With comando
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		' An omitted Optional DateTime that defaults to Nothing is DateTime.MinValue in VB, so
		' this test treats the default as "no date filter".
		If DtEmissao <> DateTime.MinValue Then
			With comando
				.Parameters.Add("@DtEmissao", SqlDbType.DateTime)
				.Parameters("@DtEmissao").Value = DtEmissao
			End With
		End If
		If NoCupomFiscal <> 0 Then
			With comando
				.Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
				.Parameters("@NoCupomFiscal").Value = NoCupomFiscal
			End With
		End If
		' NoImpressora and NoItem are Byte, so only 1 to 255 can ever be bound; they are widened
		' and sent as Int, so printer 3 goes as Int 3.
		If NoImpressora <> 0 Then
			With comando
				.Parameters.Add("@NoImpressora", SqlDbType.Int)
				.Parameters("@NoImpressora").Value = NoImpressora
			End With
		End If
		If NoItem <> 0 Then
			With comando
				.Parameters.Add("@NoItem", SqlDbType.Int)
				.Parameters("@NoItem").Value = NoItem
			End With
		End If

		' Only errors raised while the command starts are wrapped here; errors raised later, while
		' the caller reads rows from the returned reader, happen outside this Try.
		Try
			Return comando.ExecuteReader()
		Catch ex As SqlException
			' The new exception keeps the SqlException as its inner exception, so callers can
			' still reach the server error numbers.
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Binds and runs its query in the same way as _consultar, but all five keys are required. A
	''' zero key is still left unbound rather than sent as 0. The arguments are ByRef but never
	''' assigned here, so the caller's variables come back unchanged.
	''' </summary>
	Private Function _obter(ByRef BDados As BancoDeDados, _
		ByRef CdPessoaUsuaria As Integer, _
		ByRef DtEmissao As DateTime, _
		ByRef NoCupomFiscal As Integer, _
		ByRef NoImpressora As Byte, _
		ByRef NoItem As Byte) As DbDataReader Implements IItemCupomFiscalDAL._obter
		Dim sql As String = ItemCupomFiscalDALSQL._obterSQLSelect(CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora, NoItem)
		Dim comando As New SqlCommand(sql, BDados.Conexao)

		If CdPessoaUsuaria <> 0 Then
			With comando
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If DtEmissao <> DateTime.MinValue Then
			With comando
				.Parameters.Add("@DtEmissao", SqlDbType.DateTime)
				.Parameters("@DtEmissao").Value = DtEmissao
			End With
		End If
		If NoCupomFiscal <> 0 Then
			With comando
				.Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
				.Parameters("@NoCupomFiscal").Value = NoCupomFiscal
			End With
		End If
		If NoImpressora <> 0 Then
			With comando
				.Parameters.Add("@NoImpressora", SqlDbType.Int)
				.Parameters("@NoImpressora").Value = NoImpressora
			End With
		End If
		If NoItem <> 0 Then
			With comando
				.Parameters.Add("@NoItem", SqlDbType.Int)
				.Parameters("@NoItem").Value = NoItem
			End With
		End If

		Try
			Return comando.ExecuteReader()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Inserts one row. It takes a command whose 38 parameters are already declared, then gives
	''' every one of them a value before execution, so no declared parameter goes out unset.
	''' </summary>
	Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ItemCupomFiscalBO As ItemCupomFiscalBO) Implements IItemCupomFiscalDAL._incluir
		Dim comando As DbCommand = _consultarComandoIncluir(BDados.Conexao)

		' Key and code properties use a sentinel: 0 for numbers, Nothing for strings and
		' DateTime.MinValue for the date, each sent as DBNull. For example, CdProduto = 0 stores
		' NULL in Cd_Produto rather than 0. Properties tested with IsDBNull pass through as they
		' are unless they hold DBNull.Value, so a 0 in them, such as QtUnidade = 0, is stored as
		' 0.
		With ItemCupomFiscalBO
			If .CdAbastecimento <> 0 Then comando.Parameters("@Cd_Abastecimento").Value = .CdAbastecimento Else comando.Parameters("@Cd_Abastecimento").Value = Convert.DBNull
			If Not IsDBNull(.CdBico) Then comando.Parameters("@Cd_Bico").Value = .CdBico Else comando.Parameters("@Cd_Bico").Value = Convert.DBNull
			If .CdCFOP IsNot Nothing Then comando.Parameters("@Cd_CFOP").Value = .CdCFOP Else comando.Parameters("@Cd_CFOP").Value = Convert.DBNull
			If .CdCompCFOP IsNot Nothing Then comando.Parameters("@Cd_CompCFOP").Value = .CdCompCFOP Else comando.Parameters("@Cd_CompCFOP").Value = Convert.DBNull
			If .CdKardex <> 0 Then comando.Parameters("@Cd_Kardex").Value = .CdKardex Else comando.Parameters("@Cd_Kardex").Value = Convert.DBNull
			If .CdPessoaUsuaria <> 0 Then comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			If Not IsDBNull(.CdPonVen) Then comando.Parameters("@Cd_PonVen").Value = .CdPonVen Else comando.Parameters("@Cd_PonVen").Value = Convert.DBNull
			If .CdProduto <> 0 Then comando.Parameters("@Cd_Produto").Value = .CdProduto Else comando.Parameters("@Cd_Produto").Value = Convert.DBNull
			If .CdSisTubulacao <> 0 Then comando.Parameters("@Cd_SisTubulacao").Value = .CdSisTubulacao Else comando.Parameters("@Cd_SisTubulacao").Value = Convert.DBNull
			If .CdUnidade IsNot Nothing Then comando.Parameters("@Cd_Unidade").Value = .CdUnidade Else comando.Parameters("@Cd_Unidade").Value = Convert.DBNull
			' Any date other than DateTime.MinValue is bound as SqlDbType.DateTime, so a date
			' outside the SQL Server datetime range fails when the command runs, not here.
			If .DtEmissao <> DateTime.MinValue Then comando.Parameters("@Dt_Emissao").Value = .DtEmissao Else comando.Parameters("@Dt_Emissao").Value = Convert.DBNull
			If Not IsDBNull(.IcExcluido) Then comando.Parameters("@Ic_Excluido").Value = .IcExcluido Else comando.Parameters("@Ic_Excluido").Value = Convert.DBNull
			If Not IsDBNull(.IcSincronizado) Then comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			If Not IsDBNull(.NoChecksumPAF) Then comando.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF Else comando.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
			If Not IsDBNull(.NoCstPisCofins) Then comando.Parameters("@No_CstPisCofins").Value = .NoCstPisCofins Else comando.Parameters("@No_CstPisCofins").Value = Convert.DBNull
			If .NoCupomFiscal <> 0 Then comando.Parameters("@No_CupomFiscal").Value = .NoCupomFiscal Else comando.Parameters("@No_CupomFiscal").Value = Convert.DBNull
			If .NoImpressora <> 0 Then comando.Parameters("@No_Impressora").Value = .NoImpressora Else comando.Parameters("@No_Impressora").Value = Convert.DBNull
			If .NoItem <> 0 Then comando.Parameters("@No_Item").Value = .NoItem Else comando.Parameters("@No_Item").Value = Convert.DBNull
			If Not IsDBNull(.NoNaturezaReceita) Then comando.Parameters("@No_NaturezaReceita").Value = .NoNaturezaReceita Else comando.Parameters("@No_NaturezaReceita").Value = Convert.DBNull
			If .NoSitTributaria IsNot Nothing Then comando.Parameters("@No_SitTributaria").Value = .NoSitTributaria Else comando.Parameters("@No_SitTributaria").Value = Convert.DBNull
			If .NoTribIcms IsNot Nothing Then comando.Parameters("@No_TribIcms").Value = .NoTribIcms Else comando.Parameters("@No_TribIcms").Value = Convert.DBNull
			If Not IsDBNull(.QtKmPorLitro) Then comando.Parameters("@Qt_KmPorLitro").Value = .QtKmPorLitro Else comando.Parameters("@Qt_KmPorLitro").Value = Convert.DBNull
			If Not IsDBNull(.QtUnidade) Then comando.Parameters("@Qt_Unidade").Value = .QtUnidade Else comando.Parameters("@Qt_Unidade").Value = Convert.DBNull
			If Not IsDBNull(.QtUnidadeECF) Then comando.Parameters("@Qt_UnidadeECF").Value = .QtUnidadeECF Else comando.Parameters("@Qt_UnidadeECF").Value = Convert.DBNull
			If Not IsDBNull(.TxAliquotaEstadual) Then comando.Parameters("@Tx_AliquotaEstadual").Value = .TxAliquotaEstadual Else comando.Parameters("@Tx_AliquotaEstadual").Value = Convert.DBNull
			If Not IsDBNull(.TxAliquotaFederal) Then comando.Parameters("@Tx_AliquotaFederal").Value = .TxAliquotaFederal Else comando.Parameters("@Tx_AliquotaFederal").Value = Convert.DBNull
			If Not IsDBNull(.TxAliquotaMunicipal) Then comando.Parameters("@Tx_AliquotaMunicipal").Value = .TxAliquotaMunicipal Else comando.Parameters("@Tx_AliquotaMunicipal").Value = Convert.DBNull
			If Not IsDBNull(.TxBaseCalculo) Then comando.Parameters("@Tx_BaseCalculo").Value = .TxBaseCalculo Else comando.Parameters("@Tx_BaseCalculo").Value = Convert.DBNull
			If Not IsDBNull(.TxIcms) Then comando.Parameters("@Tx_Icms").Value = .TxIcms Else comando.Parameters("@Tx_Icms").Value = Convert.DBNull
			If Not IsDBNull(.TxIss) Then comando.Parameters("@Tx_Iss").Value = .TxIss Else comando.Parameters("@Tx_Iss").Value = Convert.DBNull
			If Not IsDBNull(.VlAltAut) Then comando.Parameters("@Vl_AltAut").Value = .VlAltAut Else comando.Parameters("@Vl_AltAut").Value = Convert.DBNull
			If Not IsDBNull(.VlAltDig) Then comando.Parameters("@Vl_AltDig").Value = .VlAltDig Else comando.Parameters("@Vl_AltDig").Value = Convert.DBNull
			If Not IsDBNull(.VlAltFinalCupom) Then comando.Parameters("@Vl_AltFinalCupom").Value = .VlAltFinalCupom Else comando.Parameters("@Vl_AltFinalCupom").Value = Convert.DBNull
			If Not IsDBNull(.VlBCCofins) Then comando.Parameters("@Vl_BCCofins").Value = .VlBCCofins Else comando.Parameters("@Vl_BCCofins").Value = Convert.DBNull
			If Not IsDBNull(.VlBCPis) Then comando.Parameters("@Vl_BCPis").Value = .VlBCPis Else comando.Parameters("@Vl_BCPis").Value = Convert.DBNull
			If Not IsDBNull(.VlComissaoVendedor) Then comando.Parameters("@Vl_ComissaoVendedor").Value = .VlComissaoVendedor Else comando.Parameters("@Vl_ComissaoVendedor").Value = Convert.DBNull
			If Not IsDBNull(.VlUnitTabela) Then comando.Parameters("@Vl_UnitTabela").Value = .VlUnitTabela Else comando.Parameters("@Vl_UnitTabela").Value = Convert.DBNull
			If Not IsDBNull(.VlUnitVenda) Then comando.Parameters("@Vl_UnitVenda").Value = .VlUnitVenda Else comando.Parameters("@Vl_UnitVenda").Value = Convert.DBNull
		End With

		' The affected-row count from ExecuteNonQuery is discarded, so only errors reach the
		' caller; a statement that changes no row returns normally.
		Try
			comando.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Updates a row using the same value mapping as _incluir and a command that declares the same
	''' 38 parameters. Key properties are filled by the same sentinel rules, so a zero key is sent
	''' as DBNull. Which row the update text selects therefore depends on those NULL-or-value
	''' bindings.
	''' </summary>
	Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ItemCupomFiscalBO As ItemCupomFiscalBO) Implements IItemCupomFiscalDAL._alterar
		' A new command is built on every call, so nothing bound in one update carries over to the
		' next.
		Dim comando As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

		With ItemCupomFiscalBO
			If .CdAbastecimento <> 0 Then comando.Parameters("@Cd_Abastecimento").Value = .CdAbastecimento Else comando.Parameters("@Cd_Abastecimento").Value = Convert.DBNull
			If Not IsDBNull(.CdBico) Then comando.Parameters("@Cd_Bico").Value = .CdBico Else comando.Parameters("@Cd_Bico").Value = Convert.DBNull
			If .CdCFOP IsNot Nothing Then comando.Parameters("@Cd_CFOP").Value = .CdCFOP Else comando.Parameters("@Cd_CFOP").Value = Convert.DBNull
			If .CdCompCFOP IsNot Nothing Then comando.Parameters("@Cd_CompCFOP").Value = .CdCompCFOP Else comando.Parameters("@Cd_CompCFOP").Value = Convert.DBNull
			If .CdKardex <> 0 Then comando.Parameters("@Cd_Kardex").Value = .CdKardex Else comando.Parameters("@Cd_Kardex").Value = Convert.DBNull
			If .CdPessoaUsuaria <> 0 Then comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			If Not IsDBNull(.CdPonVen) Then comando.Parameters("@Cd_PonVen").Value = .CdPonVen Else comando.Parameters("@Cd_PonVen").Value = Convert.DBNull
			If .CdProduto <> 0 Then comando.Parameters("@Cd_Produto").Value = .CdProduto Else comando.Parameters("@Cd_Produto").Value = Convert.DBNull
			If .CdSisTubulacao <> 0 Then comando.Parameters("@Cd_SisTubulacao").Value = .CdSisTubulacao Else comando.Parameters("@Cd_SisTubulacao").Value = Convert.DBNull
			If .CdUnidade IsNot Nothing Then comando.Parameters("@Cd_Unidade").Value = .CdUnidade Else comando.Parameters("@Cd_Unidade").Value = Convert.DBNull
			If .DtEmissao <> DateTime.MinValue Then comando.Parameters("@Dt_Emissao").Value = .DtEmissao Else comando.Parameters("@Dt_Emissao").Value = Convert.DBNull
			If Not IsDBNull(.IcExcluido) Then comando.Parameters("@Ic_Excluido").Value = .IcExcluido Else comando.Parameters("@Ic_Excluido").Value = Convert.DBNull
			If Not IsDBNull(.IcSincronizado) Then comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			If Not IsDBNull(.NoChecksumPAF) Then comando.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF Else comando.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
			If Not IsDBNull(.NoCstPisCofins) Then comando.Parameters("@No_CstPisCofins").Value = .NoCstPisCofins Else comando.Parameters("@No_CstPisCofins").Value = Convert.DBNull
			If .NoCupomFiscal <> 0 Then comando.Parameters("@No_CupomFiscal").Value = .NoCupomFiscal Else comando.Parameters("@No_CupomFiscal").Value = Convert.DBNull
			If .NoImpressora <> 0 Then comando.Parameters("@No_Impressora").Value = .NoImpressora Else comando.Parameters("@No_Impressora").Value = Convert.DBNull
			If .NoItem <> 0 Then comando.Parameters("@No_Item").Value = .NoItem Else comando.Parameters("@No_Item").Value = Convert.DBNull
			If Not IsDBNull(.NoNaturezaReceita) Then comando.Parameters("@No_NaturezaReceita").Value = .NoNaturezaReceita Else comando.Parameters("@No_NaturezaReceita").Value = Convert.DBNull
			If .NoSitTributaria IsNot Nothing Then comando.Parameters("@No_SitTributaria").Value = .NoSitTributaria Else comando.Parameters("@No_SitTributaria").Value = Convert.DBNull
			If .NoTribIcms IsNot Nothing Then comando.Parameters("@No_TribIcms").Value = .NoTribIcms Else comando.Parameters("@No_TribIcms").Value = Convert.DBNull
			If Not IsDBNull(.QtKmPorLitro) Then comando.Parameters("@Qt_KmPorLitro").Value = .QtKmPorLitro Else comando.Parameters("@Qt_KmPorLitro").Value = Convert.DBNull
			If Not IsDBNull(.QtUnidade) Then comando.Parameters("@Qt_Unidade").Value = .QtUnidade Else comando.Parameters("@Qt_Unidade").Value = Convert.DBNull
			If Not IsDBNull(.QtUnidadeECF) Then comando.Parameters("@Qt_UnidadeECF").Value = .QtUnidadeECF Else comando.Parameters("@Qt_UnidadeECF").Value = Convert.DBNull
			If Not IsDBNull(.TxAliquotaEstadual) Then comando.Parameters("@Tx_AliquotaEstadual").Value = .TxAliquotaEstadual Else comando.Parameters("@Tx_AliquotaEstadual").Value = Convert.DBNull
			If Not IsDBNull(.TxAliquotaFederal) Then comando.Parameters("@Tx_AliquotaFederal").Value = .TxAliquotaFederal Else comando.Parameters("@Tx_AliquotaFederal").Value = Convert.DBNull
			If Not IsDBNull(.TxAliquotaMunicipal) Then comando.Parameters("@Tx_AliquotaMunicipal").Value = .TxAliquotaMunicipal Else comando.Parameters("@Tx_AliquotaMunicipal").Value = Convert.DBNull
			If Not IsDBNull(.TxBaseCalculo) Then comando.Parameters("@Tx_BaseCalculo").Value = .TxBaseCalculo Else comando.Parameters("@Tx_BaseCalculo").Value = Convert.DBNull
			If Not IsDBNull(.TxIcms) Then comando.Parameters("@Tx_Icms").Value = .TxIcms Else comando.Parameters("@Tx_Icms").Value = Convert.DBNull
			If Not IsDBNull(.TxIss) Then comando.Parameters("@Tx_Iss").Value = .TxIss Else comando.Parameters("@Tx_Iss").Value = Convert.DBNull
			If Not IsDBNull(.VlAltAut) Then comando.Parameters("@Vl_AltAut").Value = .VlAltAut Else comando.Parameters("@Vl_AltAut").Value = Convert.DBNull
			If Not IsDBNull(.VlAltDig) Then comando.Parameters("@Vl_AltDig").Value = .VlAltDig Else comando.Parameters("@Vl_AltDig").Value = Convert.DBNull
			If Not IsDBNull(.VlAltFinalCupom) Then comando.Parameters("@Vl_AltFinalCupom").Value = .VlAltFinalCupom Else comando.Parameters("@Vl_AltFinalCupom").Value = Convert.DBNull
			If Not IsDBNull(.VlBCCofins) Then comando.Parameters("@Vl_BCCofins").Value = .VlBCCofins Else comando.Parameters("@Vl_BCCofins").Value = Convert.DBNull
			If Not IsDBNull(.VlBCPis) Then comando.Parameters("@Vl_BCPis").Value = .VlBCPis Else comando.Parameters("@Vl_BCPis").Value = Convert.DBNull
			If Not IsDBNull(.VlComissaoVendedor) Then comando.Parameters("@Vl_ComissaoVendedor").Value = .VlComissaoVendedor Else comando.Parameters("@Vl_ComissaoVendedor").Value = Convert.DBNull
			If Not IsDBNull(.VlUnitTabela) Then comando.Parameters("@Vl_UnitTabela").Value = .VlUnitTabela Else comando.Parameters("@Vl_UnitTabela").Value = Convert.DBNull
			If Not IsDBNull(.VlUnitVenda) Then comando.Parameters("@Vl_UnitVenda").Value = .VlUnitVenda Else comando.Parameters("@Vl_UnitVenda").Value = Convert.DBNull
		End With

		Try
			' As with the insert, the row count is not checked, so an update that matches no row
			' completes without error.
			comando.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Deletes the row identified by the five keys. Unlike the read methods, every key is bound
	''' here even when it is zero, so 0 goes out as the value 0 and is neither dropped nor sent as
	''' NULL.
	''' </summary>
	Private Sub _excluir(ByRef BDados As BancoDeDados, _
		ByRef CdPessoaUsuaria As Integer, _
		ByRef DtEmissao As DateTime, _
		ByRef NoCupomFiscal As Integer, _
		ByRef NoImpressora As Byte, _
		ByRef NoItem As Byte) Implements IItemCupomFiscalDAL._excluir
		' The builder only declares the five parameters; their values are assigned on the
		' following lines.
		Dim comando As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora, NoItem)

		' No sentinel check is made here. A DtEmissao of DateTime.MinValue lies outside the SQL
		' Server datetime range, so execution raises an overflow error that is not a SqlException
		' and therefore reaches the caller unwrapped.
		comando.Parameters("@Cd_PessoaUsuaria").Value	= CdPessoaUsuaria
		comando.Parameters("@Dt_Emissao").Value		= DtEmissao
		comando.Parameters("@No_CupomFiscal").Value	= NoCupomFiscal
		comando.Parameters("@No_Impressora").Value		= NoImpressora
		comando.Parameters("@No_Item").Value		= NoItem

		Try
			comando.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Reports whether any row matches the non-zero keys. It binds them as _consultar does and
	''' looks only at the first column of the first row.
	''' </summary>
	Private Function _existe(ByRef BDados As BancoDeDados, _
		ByRef CdPessoaUsuaria As Integer, _
		ByRef DtEmissao As DateTime, _
		ByRef NoCupomFiscal As Integer, _
		ByRef NoImpressora As Byte, _
		ByRef NoItem As Byte) As Boolean Implements IItemCupomFiscalDAL._existe
		Dim sql As String = ItemCupomFiscalDALSQL._existeSQLSelect(CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora, NoItem)
		Dim comando As New SqlCommand(sql, BDados.Conexao)
		Dim resultado As String

		If CdPessoaUsuaria <> 0 Then
			With comando
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If DtEmissao <> DateTime.MinValue Then
			With comando
				.Parameters.Add("@DtEmissao", SqlDbType.DateTime)
				.Parameters("@DtEmissao").Value = DtEmissao
			End With
		End If
		If NoCupomFiscal <> 0 Then
			With comando
				.Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
				.Parameters("@NoCupomFiscal").Value = NoCupomFiscal
			End With
		End If
		If NoImpressora <> 0 Then
			With comando
				.Parameters.Add("@NoImpressora", SqlDbType.Int)
				.Parameters("@NoImpressora").Value = NoImpressora
			End With
		End If
		If NoItem <> 0 Then
			With comando
				.Parameters.Add("@NoItem", SqlDbType.Int)
				.Parameters("@NoItem").Value = NoItem
			End With
		End If

		Try
			' When no row matches, ExecuteScalar returns Nothing and CStr keeps it as Nothing. VB
			' string comparison treats Nothing as equal to String.Empty, so the result is False.
			' Any first column whose text is non-empty gives True.
			resultado = CStr(comando.ExecuteScalar())
			If resultado <> String.Empty Then Return True
			Return False
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Runs a query that has no parameters and converts its single value with CInt. If no row comes
	''' back, CInt(Nothing) gives 0, and a fractional numeric result is rounded to the nearest
	''' integer, with halves going to the even neighbour.
	''' </summary>
	Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IItemCupomFiscalDAL._consultarIdentificador
		Dim sql As String = ItemCupomFiscalDALSQL._consultarSQLSelectIdentificador()
		Dim comando As New SqlCommand(sql, BDados.Conexao)

		Try
			Return CInt(comando.ExecuteScalar())
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Returns the stored PAF checksum for the non-zero keys, which are bound as in _consultar, and
	''' returns 0 when the column holds NULL.
	''' </summary>
	Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
		ByRef CdPessoaUsuaria As Integer, _
		ByRef DtEmissao As DateTime, _
		ByRef NoCupomFiscal As Integer, _
		ByRef NoImpressora As Byte, _
		ByRef NoItem As Byte) As Integer Implements IItemCupomFiscalDAL._obterNoCheckSum
		Dim sql As String = ItemCupomFiscalDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora, NoItem)
		Dim comando As New SqlCommand(sql, BDados.Conexao)

		If CdPessoaUsuaria <> 0 Then
			With comando
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If DtEmissao <> DateTime.MinValue Then
			With comando
				.Parameters.Add("@DtEmissao", SqlDbType.DateTime)
				.Parameters("@DtEmissao").Value = DtEmissao
			End With
		End If
		If NoCupomFiscal <> 0 Then
			With comando
				.Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
				.Parameters("@NoCupomFiscal").Value = NoCupomFiscal
			End With
		End If
		If NoImpressora <> 0 Then
			With comando
				.Parameters.Add("@NoImpressora", SqlDbType.Int)
				.Parameters("@NoImpressora").Value = NoImpressora
			End With
		End If
		If NoItem <> 0 Then
			With comando
				.Parameters.Add("@NoItem", SqlDbType.Int)
				.Parameters("@NoItem").Value = NoItem
			End With
		End If

		Try
			' The query runs twice: the first result is only tested for DBNull and the second is
			' converted. A NULL column returns 0 here. No matching row gives Nothing, which is not
			' DBNull, and CInt(Nothing) also yields 0. Because the two runs are separate, a row
			' changed between them is read as the second run sees it.
			If IsDBNull(comando.ExecuteScalar()) Then Return 0
			Return CInt(comando.ExecuteScalar())
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Refreshes one row's checksum by running the checksum-update text with the item's five keys.
	''' Unlike in _excluir, zero keys are sent as DBNull here.
	''' </summary>
	Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ItemCupomFiscalBO As ItemCupomFiscalBO) Implements IItemCupomFiscalDAL._atualizarCheckSumDeRegistroPAF
		Dim comando As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

		With ItemCupomFiscalBO
			' The five keys use the same sentinels as _incluir, so a row inserted with a zero key
			' gets the same NULL here.
			If .CdPessoaUsuaria <> 0 Then comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			If .DtEmissao <> DateTime.MinValue Then comando.Parameters("@Dt_Emissao").Value = .DtEmissao Else comando.Parameters("@Dt_Emissao").Value = Convert.DBNull
			If .NoCupomFiscal <> 0 Then comando.Parameters("@No_CupomFiscal").Value = .NoCupomFiscal Else comando.Parameters("@No_CupomFiscal").Value = Convert.DBNull
			If .NoImpressora <> 0 Then comando.Parameters("@No_Impressora").Value = .NoImpressora Else comando.Parameters("@No_Impressora").Value = Convert.DBNull
			If .NoItem <> 0 Then comando.Parameters("@No_Item").Value = .NoItem Else comando.Parameters("@No_Item").Value = Convert.DBNull
		End With

		Try
			comando.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Refreshes the table-level checksum. The command has no parameters, so the update text must
	''' be complete on its own.
	''' </summary>
	Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IItemCupomFiscalDAL._atualizarCheckSumDeTabelaPAF
		Dim comando As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

		Try
			comando.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Table checksum check: the first column of the first row alone decides the result.
	''' </summary>
	Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IItemCupomFiscalDAL._validarCheckSumDeTabelaPAF
		Dim sql As String = ItemCupomFiscalDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
		Dim comando As New SqlCommand(sql, BDados.Conexao)
		Dim valido As Boolean = False

		Try
			' The Object from ExecuteScalar is compared with 0 through late binding. A result
			' equal to zero sets True, and any other value leaves the initial False; for example,
			' 0 gives True and 3 gives False.
			If comando.ExecuteScalar() = 0 Then valido = True
			Return valido
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ItemCupomFiscalBO As ItemCupomFiscalBO) As Boolean Implements IItemCupomFiscalDAL._validarCheckSumDeRegistroPAF
		Dim sql As String = ItemCupomFiscalDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
		Dim comando As New SqlCommand(sql, BDados.Conexao)
		Dim valido As Boolean

		With ItemCupomFiscalBO
			' Keys are bound only when they are non-zero or not MinValue, following the same
			' sentinel rule as the reads.
			If .CdPessoaUsuaria <> 0 Then
				comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
				comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			End If
			If .DtEmissao <> DateTime.MinValue Then
				comando.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime)
				comando.Parameters("@Dt_Emissao").Value = .DtEmissao
			End If
			If .NoCupomFiscal <> 0 Then
				' The numeric keys are bound as BigInt here while other commands in this class use
				' Int; Integer and Byte values fit either type.
				comando.Parameters.Add("@No_CupomFiscal", SqlDbType.BigInt)
				comando.Parameters("@No_CupomFiscal").Value = .NoCupomFiscal
			End If
			If .NoImpressora <> 0 Then
				comando.Parameters.Add("@No_Impressora", SqlDbType.BigInt)
				comando.Parameters("@No_Impressora").Value = .NoImpressora
			End If
			If .NoItem <> 0 Then
				comando.Parameters.Add("@No_Item", SqlDbType.BigInt)
				comando.Parameters("@No_Item").Value = .NoItem
			End If
		End With

		Try
			' Integer.Parse(0) turns 0 into the string "0" and parses it back to 0, so this test
			' compares the scalar with zero. valido starts as False, so any non-zero result
			' returns False.
			If comando.ExecuteScalar() = Integer.Parse(0) Then valido = True
			Return valido
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Builds the insert command with all 38 column parameters declared and no values set. _incluir
	''' fills them by name, so each name here must match both the SQL text and the names used there.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
		Dim sql As String = ItemCupomFiscalDALSQL._consultarSQLInsert()
		Dim comando As New SqlCommand(sql, conexao)

		' Each Add passes a size and a source column. The source column matters only when a
		' DataAdapter drives the command, and for fixed-size types such as Int, Bit and DateTime
		' the size does not change the value that is sent.
		comando.Parameters.Add("@Cd_Abastecimento"	, SqlDbType.Int		, 10	, "Cd_Abastecimento"	)
		comando.Parameters.Add("@Cd_Bico"		, SqlDbType.Int		, 10	, "Cd_Bico"		)
		' For VarChar the size caps the text sent: with size 4, a five-character Cd_CFOP goes out
		' as only its first four characters. Cd_CompCFOP and Cd_Unidade are capped at 2,
		' No_SitTributaria at 3 and No_TribIcms at 1.
		comando.Parameters.Add("@Cd_CFOP"		, SqlDbType.VarChar	, 4	, "Cd_CFOP"		)
		comando.Parameters.Add("@Cd_CompCFOP"		, SqlDbType.VarChar	, 2	, "Cd_CompCFOP"		)
		comando.Parameters.Add("@Cd_Kardex"		, SqlDbType.Int		, 10	, "Cd_Kardex"		)
		comando.Parameters.Add("@Cd_PessoaUsuaria"	, SqlDbType.Int		, 10	, "Cd_PessoaUsuaria"	)
		comando.Parameters.Add("@Cd_PonVen"		, SqlDbType.Int		, 10	, "Cd_PonVen"		)
		comando.Parameters.Add("@Cd_Produto"		, SqlDbType.Int		, 10	, "Cd_Produto"		)
		comando.Parameters.Add("@Cd_SisTubulacao"	, SqlDbType.Int		, 10	, "Cd_SisTubulacao"	)
		comando.Parameters.Add("@Cd_Unidade"		, SqlDbType.VarChar	, 2	, "Cd_Unidade"		)
		comando.Parameters.Add("@Dt_Emissao"		, SqlDbType.DateTime	, 10	, "Dt_Emissao"		)
		comando.Parameters.Add("@Ic_Excluido"		, SqlDbType.Bit		, 6	, "Ic_Excluido"		)
		comando.Parameters.Add("@Ic_Sincronizado"	, SqlDbType.Bit		, 6	, "Ic_Sincronizado"	)
		comando.Parameters.Add("@No_ChecksumPAF"	, SqlDbType.Int		, 10	, "No_ChecksumPAF"	)
		comando.Parameters.Add("@No_CstPisCofins"	, SqlDbType.Int		, 10	, "No_CstPisCofins"	)
		comando.Parameters.Add("@No_CupomFiscal"	, SqlDbType.Int		, 10	, "No_CupomFiscal"	)
		comando.Parameters.Add("@No_Impressora"		, SqlDbType.Int		, 10	, "No_Impressora"	)
		comando.Parameters.Add("@No_Item"		, SqlDbType.Int		, 10	, "No_Item"		)
		comando.Parameters.Add("@No_NaturezaReceita"	, SqlDbType.Int		, 10	, "No_NaturezaReceita"	)
		comando.Parameters.Add("@No_SitTributaria"	, SqlDbType.VarChar	, 3	, "No_SitTributaria"	)
		comando.Parameters.Add("@No_TribIcms"		, SqlDbType.VarChar	, 1	, "No_TribIcms"		)
		' Decimal parameters get no precision or scale here, so both are taken from each assigned
		' value. Qt_Unidade is Float, and Tx_BaseCalculo and Tx_Icms are Real, which is single
		' precision.
		comando.Parameters.Add("@Qt_KmPorLitro"		, SqlDbType.Decimal	, 15	, "Qt_KmPorLitro"	)
		comando.Parameters.Add("@Qt_Unidade"		, SqlDbType.Float	, 15	, "Qt_Unidade"		)
		comando.Parameters.Add("@Qt_UnidadeECF"		, SqlDbType.Decimal	, 15	, "Qt_UnidadeECF"	)
		comando.Parameters.Add("@Tx_AliquotaEstadual"	, SqlDbType.Decimal	, 15	, "Tx_AliquotaEstadual"	)
		comando.Parameters.Add("@Tx_AliquotaFederal"	, SqlDbType.Decimal	, 15	, "Tx_AliquotaFederal"	)
		comando.Parameters.Add("@Tx_AliquotaMunicipal"	, SqlDbType.Decimal	, 15	, "Tx_AliquotaMunicipal")
		comando.Parameters.Add("@Tx_BaseCalculo"	, SqlDbType.Real	, 10	, "Tx_BaseCalculo"	)
		comando.Parameters.Add("@Tx_Icms"		, SqlDbType.Real	, 10	, "Tx_Icms"		)
		comando.Parameters.Add("@Tx_Iss"		, SqlDbType.Decimal	, 15	, "Tx_Iss"		)
		comando.Parameters.Add("@Vl_AltAut"		, SqlDbType.Decimal	, 15	, "Vl_AltAut"		)
		comando.Parameters.Add("@Vl_AltDig"		, SqlDbType.Decimal	, 15	, "Vl_AltDig"		)
		comando.Parameters.Add("@Vl_AltFinalCupom"	, SqlDbType.Decimal	, 15	, "Vl_AltFinalCupom"	)
		comando.Parameters.Add("@Vl_BCCofins"		, SqlDbType.Decimal	, 15	, "Vl_BCCofins"		)
		comando.Parameters.Add("@Vl_BCPis"		, SqlDbType.Decimal	, 15	, "Vl_BCPis"		)
		comando.Parameters.Add("@Vl_ComissaoVendedor"	, SqlDbType.Decimal	, 15	, "Vl_ComissaoVendedor"	)
		comando.Parameters.Add("@Vl_UnitTabela"		, SqlDbType.Decimal	, 15	, "Vl_UnitTabela"	)
		comando.Parameters.Add("@Vl_UnitVenda"		, SqlDbType.Decimal	, 15	, "Vl_UnitVenda"	)
		Return comando
	End Function

	''' <summary>
	''' Builds the update command with the same 38 parameters, types and sizes as
	''' _consultarComandoIncluir. A column change must be made in both lists and in the matching
	''' assignments in _incluir and _alterar to keep insert and update binding the same set.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
		Dim sql As String = ItemCupomFiscalDALSQL._consultarSQLUpdate()
		Dim comando As New SqlCommand(sql, conexao)

		comando.Parameters.Add("@Cd_Abastecimento"	, SqlDbType.Int		, 10	, "Cd_Abastecimento"	)
		comando.Parameters.Add("@Cd_Bico"		, SqlDbType.Int		, 10	, "Cd_Bico"		)
		comando.Parameters.Add("@Cd_CFOP"		, SqlDbType.VarChar	, 4	, "Cd_CFOP"		)
		comando.Parameters.Add("@Cd_CompCFOP"		, SqlDbType.VarChar	, 2	, "Cd_CompCFOP"		)
		comando.Parameters.Add("@Cd_Kardex"		, SqlDbType.Int		, 10	, "Cd_Kardex"		)
		comando.Parameters.Add("@Cd_PessoaUsuaria"	, SqlDbType.Int		, 10	, "Cd_PessoaUsuaria"	)
		comando.Parameters.Add("@Cd_PonVen"		, SqlDbType.Int		, 10	, "Cd_PonVen"		)
		comando.Parameters.Add("@Cd_Produto"		, SqlDbType.Int		, 10	, "Cd_Produto"		)
		comando.Parameters.Add("@Cd_SisTubulacao"	, SqlDbType.Int		, 10	, "Cd_SisTubulacao"	)
		comando.Parameters.Add("@Cd_Unidade"		, SqlDbType.VarChar	, 2	, "Cd_Unidade"		)
		comando.Parameters.Add("@Dt_Emissao"		, SqlDbType.DateTime	, 10	, "Dt_Emissao"		)
		comando.Parameters.Add("@Ic_Excluido"		, SqlDbType.Bit		, 6	, "Ic_Excluido"		)
		comando.Parameters.Add("@Ic_Sincronizado"	, SqlDbType.Bit		, 6	, "Ic_Sincronizado"	)
		comando.Parameters.Add("@No_ChecksumPAF"	, SqlDbType.Int		, 10	, "No_ChecksumPAF"	)
		comando.Parameters.Add("@No_CstPisCofins"	, SqlDbType.Int		, 10	, "No_CstPisCofins"	)
		comando.Parameters.Add("@No_CupomFiscal"	, SqlDbType.Int		, 10	, "No_CupomFiscal"	)
		comando.Parameters.Add("@No_Impressora"		, SqlDbType.Int		, 10	, "No_Impressora"	)
		comando.Parameters.Add("@No_Item"		, SqlDbType.Int		, 10	, "No_Item"		)
		comando.Parameters.Add("@No_NaturezaReceita"	, SqlDbType.Int		, 10	, "No_NaturezaReceita"	)
		comando.Parameters.Add("@No_SitTributaria"	, SqlDbType.VarChar	, 3	, "No_SitTributaria"	)
		comando.Parameters.Add("@No_TribIcms"		, SqlDbType.VarChar	, 1	, "No_TribIcms"		)
		comando.Parameters.Add("@Qt_KmPorLitro"		, SqlDbType.Decimal	, 15	, "Qt_KmPorLitro"	)
		comando.Parameters.Add("@Qt_Unidade"		, SqlDbType.Float	, 15	, "Qt_Unidade"		)
		comando.Parameters.Add("@Qt_UnidadeECF"		, SqlDbType.Decimal	, 15	, "Qt_UnidadeECF"	)
		comando.Parameters.Add("@Tx_AliquotaEstadual"	, SqlDbType.Decimal	, 15	, "Tx_AliquotaEstadual"	)
		comando.Parameters.Add("@Tx_AliquotaFederal"	, SqlDbType.Decimal	, 15	, "Tx_AliquotaFederal"	)
		comando.Parameters.Add("@Tx_AliquotaMunicipal"	, SqlDbType.Decimal	, 15	, "Tx_AliquotaMunicipal")
		comando.Parameters.Add("@Tx_BaseCalculo"	, SqlDbType.Real	, 10	, "Tx_BaseCalculo"	)
		comando.Parameters.Add("@Tx_Icms"		, SqlDbType.Real	, 10	, "Tx_Icms"		)
		comando.Parameters.Add("@Tx_Iss"		, SqlDbType.Decimal	, 15	, "Tx_Iss"		)
		comando.Parameters.Add("@Vl_AltAut"		, SqlDbType.Decimal	, 15	, "Vl_AltAut"		)
		comando.Parameters.Add("@Vl_AltDig"		, SqlDbType.Decimal	, 15	, "Vl_AltDig"		)
		comando.Parameters.Add("@Vl_AltFinalCupom"	, SqlDbType.Decimal	, 15	, "Vl_AltFinalCupom"	)
		comando.Parameters.Add("@Vl_BCCofins"		, SqlDbType.Decimal	, 15	, "Vl_BCCofins"		)
		comando.Parameters.Add("@Vl_BCPis"		, SqlDbType.Decimal	, 15	, "Vl_BCPis"		)
		comando.Parameters.Add("@Vl_ComissaoVendedor"	, SqlDbType.Decimal	, 15	, "Vl_ComissaoVendedor"	)
		comando.Parameters.Add("@Vl_UnitTabela"		, SqlDbType.Decimal	, 15	, "Vl_UnitTabela"	)
		comando.Parameters.Add("@Vl_UnitVenda"		, SqlDbType.Decimal	, 15	, "Vl_UnitVenda"	)
		Return comando
	End Function

	''' <summary>
	''' Declares the five key parameters for the delete text, without values; _excluir assigns them
	''' after this returns.
	''' </summary>
	Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, _
		ByRef CdPessoaUsuaria As Integer, _
		ByRef DtEmissao As DateTime, _
		ByRef NoCupomFiscal As Integer, _
		ByRef NoImpressora As Byte, _
		ByRef NoItem As Byte) As DbCommand
		Dim sql As String = ItemCupomFiscalDALSQL._consultarSQLDelete
		Dim comando As New SqlCommand(sql, conexao)

		comando.Parameters.Add("@Cd_PessoaUsuaria"	, SqlDbType.Int		, 10	, "Cd_PessoaUsuaria"	)
		comando.Parameters.Add("@Dt_Emissao"		, SqlDbType.DateTime	, 10	, "Dt_Emissao"		)
		comando.Parameters.Add("@No_CupomFiscal"	, SqlDbType.Int		, 10	, "No_CupomFiscal"	)
		comando.Parameters.Add("@No_Impressora"		, SqlDbType.Int		, 10	, "No_Impressora"	)
		comando.Parameters.Add("@No_Item"		, SqlDbType.Int		, 10	, "No_Item"		)
		Return comando
	End Function

	''' <summary>
	''' Declares the five key parameters for the per-row checksum-update text, as Int and DateTime.
	''' _atualizarCheckSumDeRegistroPAF assigns them, using DBNull for zero keys.
	''' </summary>
	Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
		Dim sql As String = ItemCupomFiscalDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
		Dim comando As New SqlCommand(sql, conexao)

		comando.Parameters.Add("@Cd_PessoaUsuaria"	, SqlDbType.Int , 10, "Cd_PessoaUsuaria")
		comando.Parameters.Add("@Dt_Emissao"		, SqlDbType.DateTime , 10, "Dt_Emissao")
		comando.Parameters.Add("@No_CupomFiscal"	, SqlDbType.Int , 10, "No_CupomFiscal")
		comando.Parameters.Add("@No_Impressora"		, SqlDbType.Int , 10, "No_Impressora")
		comando.Parameters.Add("@No_Item"		, SqlDbType.Int , 10, "No_Item")

		Return comando
	End Function

	''' <summary>
	''' Wraps the table-level checksum-update text in a command on the given connection, with no
	''' parameters declared; _atualizarCheckSumDeTabelaPAF runs it directly.
	''' </summary>
	Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
		Dim sql As String = ItemCupomFiscalDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
		Dim comando As New SqlCommand(sql, conexao)

		Return comando
	End Function
End Class
