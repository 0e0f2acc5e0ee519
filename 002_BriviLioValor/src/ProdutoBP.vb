' Handles products: reading them, saving and deleting them, and related work on them. Each public
' method opens the shared BancoDeDados connection, checks the current user's product permission
' through _acessoPermitido, calls a DAL obtained from FabricaDeDados, copies reader columns into
' ProdutoBO or VO objects with NULL turned into a default, and closes the connection in Finally.
' Most underscore-prefixed Friend methods do the same work without opening or closing the
' connection, so another business class built on the same BancoDeDados can call them inside its
' own connection or transaction. Salvar and Excluir write inside a TransactionScope started after
' the permission check. Incluir and Alterar run the product write and then its integration code,
' the _enviarPrecoParaBicos call and the price row as separate steps on one open connection. The
' class also writes a '#'-separated text export of products and checks per-client sale
' restrictions, totalling dispensed litres per product first.
Imports BriviLio.Valor.Comum
Imports FirebirdSql.Data.FirebirdClient
Imports System.Transactions
Imports System.IO
Public Class ProdutoBP

	''' <summary>
	''' The single connection holder for this instance. Every ProdutoBO, EAN13BO, InsumoProducaoBO,
	''' PrecoProdutoBO and helper BP created here receives this same object, so their reads and
	''' writes go through whatever connection and transaction this ProdutoBP currently has open.
	''' </summary>
	Private _BDados As BancoDeDados
	''' <summary>
	''' The user whose permission flags _acessoPermitido looks up on every check; it is also handed
	''' unchanged to each helper BP this class creates.
	''' </summary>
	Private _usuarioVO As UsuarioVO
	''' <summary>
	''' A new BicoBP is built on every call, sharing this object's BancoDeDados and user, so
	''' _enviarPrecoParaBicos runs on the connection that Incluir or Alterar has already opened
	''' rather than on one of its own.
	''' </summary>
	Private Function _BicoBP() As BicoBP
		Return New BicoBP(BDados, usuarioVO)
	End Function

	''' <summary>
	''' Always throws ContrutorBPSemModuloException: without a ModuloSistema there is no way to
	''' build the BancoDeDados, so callers must use the module constructor or the Friend constructor
	''' that takes an existing BancoDeDados.
	''' </summary>
	Public Sub New()
		Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ProdutoBP sem informar o módulo do Sistema")
	End Sub
	'' CONTRUTOR COMUM.
	Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
		' Each listed module builds a BancoDeDados for that same module with an empty second
		' argument. An enum value that is not listed leaves _BDados as Nothing, and the first
		' method that then touches BDados (every public method calls AbrirConexao first) fails
		' with a NullReferenceException.
		Select Case NoModuloSistema
			Case Enumerador.ModuloSistema.ValorPosSitef : _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorPosSitef, "")
			Case Enumerador.ModuloSistema.Administracao : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Administracao, "")
			Case Enumerador.ModuloSistema.RestauranteCliente : _BDados = New BancoDeDados(Enumerador.ModuloSistema.RestauranteCliente, "")
			Case Enumerador.ModuloSistema.PontoVenda : _BDados = New BancoDeDados(Enumerador.ModuloSistema.PontoVenda, "")
			Case Enumerador.ModuloSistema.CondutorCliente : _BDados = New BancoDeDados(Enumerador.ModuloSistema.CondutorCliente, "")
			Case Enumerador.ModuloSistema.Abastecimento : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Abastecimento, "")
			Case Enumerador.ModuloSistema.Controlador : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Controlador, "")
			Case Enumerador.ModuloSistema.BancoSqLite : _BDados = New BancoDeDados(Enumerador.ModuloSistema.BancoSqLite, "")
			Case Enumerador.ModuloSistema.SistemaWeb : _BDados = New BancoDeDados(Enumerador.ModuloSistema.SistemaWeb, "")
			Case Enumerador.ModuloSistema.Loja : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Loja, "")
			Case Enumerador.ModuloSistema.ECF : _BDados = New BancoDeDados(Enumerador.ModuloSistema.ECF, "")
			Case Enumerador.ModuloSistema.Compras : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Compras, "")
			Case Enumerador.ModuloSistema.Comercio : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Comercio, "")
		End Select
		' The user is stored as given and not validated here; the first check of it happens when a
		' method calls _acessoPermitido.
		_usuarioVO = UsuarioVO
	End Sub
	''' <summary>
	''' Reuses a caller's BancoDeDados instead of creating one, so a ProdutoBP built by another
	''' business class works on that class's open connection and inside its TransactionScope. The
	''' _BicoBP and _LogPrecoProdutoBP helpers here are built the same way on this class's own
	''' BancoDeDados.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
		_BDados = BDados
		_usuarioVO = UsuarioVO
	End Sub

	''' <summary>
	''' Read-only access to the shared connection holder. Methods pass it to each BO they create and
	''' to every DAL call, which is what keeps all work of one call on one connection.
	''' </summary>
	Public ReadOnly Property BDados() As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property

	Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
		Get
			Return _usuarioVO
		End Get
	End Property

	Public Event AndamentoProduto(ByVal DsAndamento As String)

	''' <summary>
	''' Returns one ProdutoBO per row of the DAL's _consultar, in reader order, and an empty list
	''' rather than Nothing when no row matches. The filters go to the DAL unchanged, so what the -1
	''' defaults of FlVendBomba and IcAtivo, an empty NmCampoParaOrdernar or IcProdutoParaRevenda
	''' mean is decided there. A row that fails a cast aborts the whole call, so callers get either
	''' every row or an exception.
	''' </summary>
	Public Function Consultar(Optional CdPessoaUsuaria As Int32 = 0,
							Optional CdProduto As Int32 = 0,
							Optional CdGrupoProduto As Int32 = 0,
							Optional CdCodBarras As String = "",
							Optional NmProduto As String = "",
							Optional NoTipo As Int32 = 0,
							Optional FlVendBomba As Int32 = -1,
							Optional IcAtivo As Int32 = -1,
							Optional DsGTIN As String = "",
							Optional IcProdutoParaRevenda As Boolean = False,
							Optional NmCampoParaOrdernar As String = "") As List(Of ProdutoBO)


		Dim pProdutoDAL As IProdutoDAL = FabricaDeDados.FabricarProdutoDAL()
		Dim rDados As Common.DbDataReader = Nothing
		Dim _lista As New List(Of ProdutoBO)
		Try
			' The connection is opened before the permission check because _acessoPermitido loads
			' the user through Contexto._obterUsuario with this same BDados, and the query below
			' reuses the connection.
			BDados.AbrirConexao()
			If _acessoPermitido("Consultar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar a Tabela Produto")
			End If

			' The DAL hands back an open DbDataReader. It stays open while every row is copied and
			' is closed only in Finally, after the connection.
			rDados = pProdutoDAL._consultar(BDados,
						                    CdPessoaUsuaria,
						                    CdProduto,
						                    CdGrupoProduto,
						                    CdCodBarras,
						                    NmProduto,
											NoTipo,
											FlVendBomba,
						                    IcAtivo,
						                    DsGTIN,
											IcProdutoParaRevenda,
											NmCampoParaOrdernar)

			While rDados.Read

				Dim _ProdutoBO As ProdutoBO
				' Each ProdutoBO is bound to this BDados when it is created. Salvar, Excluir,
				' Incluir and Alterar rebind it with DefinirBDados before writing, so a product
				' read here can be saved later through another connection.
				_ProdutoBO = New ProdutoBO(BDados)
				With _ProdutoBO
					' Every column below follows the same rule: DBNull becomes 0, False,
					' String.Empty or Nothing, and otherwise CType converts the value, which
					' throws InvalidCastException if the provider's type cannot be turned into the
					' property's type. The DAL's result set must contain every column name read
					' here, since the reader's name indexer throws for an unknown column.
					If rDados("Cd_CEST") IsNot DBNull.Value Then
						.CdCEST = CType(rDados("Cd_CEST"), String)
					Else
						.CdCEST = String.Empty
					End If
					If rDados("Cd_ContaMargemContribuicao") IsNot DBNull.Value Then
						.CdContaMargemContribuicao = CType(rDados("Cd_ContaMargemContribuicao"), Int32)
					Else
						.CdContaMargemContribuicao = 0
					End If
					If rDados("Cd_GrupoNBM") IsNot DBNull.Value Then
						.CdGrupoNBM = CType(rDados("Cd_GrupoNBM"), Int32)
					Else
						.CdGrupoNBM = 0
					End If
					If rDados("Cd_GrupoProduto") IsNot DBNull.Value Then
						.CdGrupoProduto = CType(rDados("Cd_GrupoProduto"), Int32)
					Else
						.CdGrupoProduto = 0
					End If
					If rDados("Cd_GrupoTributacaoPIS") IsNot DBNull.Value Then
						.CdGrupoTributacaoPIS = CType(rDados("Cd_GrupoTributacaoPIS"), Int32)
					Else
						.CdGrupoTributacaoPIS = 0
					End If
					If rDados("Cd_Natureza") IsNot DBNull.Value Then
						.CdNatureza = CType(rDados("Cd_Natureza"), Int32)
					Else
						.CdNatureza = 0
					End If
					If rDados("Cd_Origem") IsNot DBNull.Value Then
						.CdOrigem = CType(rDados("Cd_Origem"), String)
					Else
						.CdOrigem = String.Empty
					End If
					If rDados("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						.CdPessoaUsuaria = CType(rDados("Cd_PessoaUsuaria"), Int32)
					Else
						.CdPessoaUsuaria = 0
					End If
					If rDados("Cd_Produto") IsNot DBNull.Value Then
						.CdProduto = CType(rDados("Cd_Produto"), Int32)
					Else
						.CdProduto = 0
					End If
					If rDados("Cd_ProdutoANP") IsNot DBNull.Value Then
						.CdProdutoANP = CType(rDados("Cd_ProdutoANP"), Int32)
					Else
						.CdProdutoANP = 0
					End If
					If rDados("Cd_ProdutoSEF") IsNot DBNull.Value Then
						.CdProdutoSEF = CType(rDados("Cd_ProdutoSEF"), Int32)
					Else
						.CdProdutoSEF = 0
					End If
					If rDados("Cd_Unidade") IsNot DBNull.Value Then
						.CdUnidade = CType(rDados("Cd_Unidade"), String)
					Else
						.CdUnidade = String.Empty
					End If
					If rDados("Ds_CalculoValorTotal") IsNot DBNull.Value Then
						.DsCalculoValorTotal = CType(rDados("Ds_CalculoValorTotal"), String)
					Else
						.DsCalculoValorTotal = String.Empty
					End If
					If rDados("Ds_ClassificacaoFiscal") IsNot DBNull.Value Then
						.DsClassificacaoFiscal = CType(rDados("Ds_ClassificacaoFiscal"), String)
					Else
						.DsClassificacaoFiscal = String.Empty
					End If
					If rDados("Ds_SiglaProduto") IsNot DBNull.Value Then
						.DsSiglaProduto = CType(rDados("Ds_SiglaProduto"), String)
					Else
						.DsSiglaProduto = String.Empty
					End If
					If rDados("Fl_Complemento") IsNot DBNull.Value Then
						.FlComplemento = CType(rDados("Fl_Complemento"), Int32)
					Else
						.FlComplemento = 0
					End If
					' Fl_VendBomba is converted to Boolean here, while the Consultar filter of the
					' same name is an Int32 defaulting to -1; a nonzero numeric column value
					' converts to True and 0 to False.
					If rDados("Fl_VendBomba") IsNot DBNull.Value Then
						.FlVendBomba = CType(rDados("Fl_VendBomba"), Boolean)
					Else
						.FlVendBomba = False
					End If
					If rDados("Ic_Ativo") IsNot DBNull.Value Then
						.IcAtivo = CType(rDados("Ic_Ativo"), Boolean)
					Else
						.IcAtivo = False
					End If
					If rDados("Ic_PermitidoVenderFracaoDeUnidade") IsNot DBNull.Value Then
						.IcPermitidoVenderFracaoDeUnidade = CType(rDados("Ic_PermitidoVenderFracaoDeUnidade"), Boolean)
					Else
						.IcPermitidoVenderFracaoDeUnidade = False
					End If

					If rDados("Ic_Sincronizado") IsNot DBNull.Value Then
						.IcSincronizado = CType(rDados("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = False
					End If

					If rDados("Nm_Produto") IsNot DBNull.Value Then
						.NmProduto = CType(rDados("Nm_Produto"), String)
					Else
						.NmProduto = String.Empty
					End If
					If rDados("No_CalculoValorTotal") IsNot DBNull.Value Then
						.NoCalculoValorTotal = CType(rDados("No_CalculoValorTotal"), Int32)
					Else
						.NoCalculoValorTotal = 0
					End If
					If rDados("No_ChecksumPAF") IsNot DBNull.Value Then
						.NoChecksumPAF = CType(rDados("No_ChecksumPAF"), Int32)
					Else
						.NoChecksumPAF = 0
					End If
					If rDados("No_PresIcms") IsNot DBNull.Value Then
						.NoPresIcms = CType(rDados("No_PresIcms"), String)
					Else
						.NoPresIcms = String.Empty
					End If
					If rDados("No_SitTributaria") IsNot DBNull.Value Then
						.NoSitTributaria = CType(rDados("No_SitTributaria"), String)
					Else
						.NoSitTributaria = String.Empty
					End If
					If rDados("No_Tipo") IsNot DBNull.Value Then
						.NoTipo = CType(rDados("No_Tipo"), Int32)
					Else
						.NoTipo = 0
					End If
					If rDados("No_TipoProducao") IsNot DBNull.Value Then
						.NoTipoProducao = CType(rDados("No_TipoProducao"), Int32)
					Else
						.NoTipoProducao = 0
					End If
					If rDados("No_TribIcms") IsNot DBNull.Value Then
						.NoTribIcms = CType(rDados("No_TribIcms"), String)
					Else
						.NoTribIcms = String.Empty
					End If
					If rDados("Qt_DiferencaInventarioEstoque") IsNot DBNull.Value Then
						' The numeric columns use mixed types: Qt_DiferencaInventarioEstoque,
						' Qt_Emitir, Qt_Estoque, Qt_SugestaoDeCompra, Tx_BaseCalculo,
						' Vl_CredIcmsMedioInicial and Vl_Preco are read as Double, while
						' Qt_EstoqueMinimo, Qt_Venda, the ICMS rates and most cost values are read
						' as Decimal. Code that combines them goes through a conversion between
						' the two.
						.QtDiferencaInventarioEstoque = CType(rDados("Qt_DiferencaInventarioEstoque"), Double)
					Else
						.QtDiferencaInventarioEstoque = 0
					End If
					If rDados("Qt_Emitir") IsNot DBNull.Value Then
						.QtEmitir = CType(rDados("Qt_Emitir"), Double)
					Else
						.QtEmitir = 0
					End If
					If rDados("Qt_Estoque") IsNot DBNull.Value Then
						.QtEstoque = CType(rDados("Qt_Estoque"), Double)
					Else
						.QtEstoque = 0
					End If
					If rDados("Qt_EstoqueMinimo") IsNot DBNull.Value Then
						.QtEstoqueMinimo = CType(rDados("Qt_EstoqueMinimo"), Decimal)
					Else
						.QtEstoqueMinimo = 0
					End If
					If rDados("Qt_SugestaoDeCompra") IsNot DBNull.Value Then
						.QtSugestaoDeCompra = CType(rDados("Qt_SugestaoDeCompra"), Double)
					Else
						.QtSugestaoDeCompra = 0
					End If
					If rDados("Qt_Venda") IsNot DBNull.Value Then
						.QtVenda = CType(rDados("Qt_Venda"), Decimal)
					Else
						.QtVenda = 0
					End If
					If rDados("Tx_BaseCalculo") IsNot DBNull.Value Then
						.TxBaseCalculo = CType(rDados("Tx_BaseCalculo"), Double)
					Else
						.TxBaseCalculo = 0
					End If
					If rDados("Tx_Icms") IsNot DBNull.Value Then
						' Tx_Icms is converted to Int32, and Visual Basic rounds such a conversion
						' to the nearest whole number with halves going to even: a stored 17.5
						' becomes 18, 12.5 becomes 12, and 7.2 becomes 7.
						.TxIcms = CType(rDados("Tx_Icms"), Int32)
					Else
						.TxIcms = 0
					End If
					If rDados("Tx_IcmsStAnterior") IsNot DBNull.Value Then
						.TxIcmsStAnterior = CType(rDados("Tx_IcmsStAnterior"), Decimal)
					Else
						.TxIcmsStAnterior = 0
					End If
					If rDados("Tx_IcmsSub") IsNot DBNull.Value Then
						.TxIcmsSub = CType(rDados("Tx_IcmsSub"), Decimal)
					Else
						.TxIcmsSub = 0
					End If
					If rDados("Vl_BaseCalculoIcmsStAnterior") IsNot DBNull.Value Then
						.VlBaseCalculoIcmsStAnterior = CType(rDados("Vl_BaseCalculoIcmsStAnterior"), Decimal)
					Else
						.VlBaseCalculoIcmsStAnterior = 0
					End If
					If rDados("Vl_CredIcmsMedio") IsNot DBNull.Value Then
						.VlCredIcmsMedio = CType(rDados("Vl_CredIcmsMedio"), Decimal)
					Else
						.VlCredIcmsMedio = 0
					End If
					If rDados("Vl_CredIcmsMedioInicial") IsNot DBNull.Value Then
						.VlCredIcmsMedioInicial = CType(rDados("Vl_CredIcmsMedioInicial"), Double)
					Else
						.VlCredIcmsMedioInicial = 0
					End If
					If rDados("Vl_CustoMedio") IsNot DBNull.Value Then
						.VlCustoMedio = CType(rDados("Vl_CustoMedio"), Decimal)
					Else
						.VlCustoMedio = 0
					End If
					If rDados("Vl_Preco") IsNot DBNull.Value Then
						.VlPreco = CType(rDados("Vl_Preco"), Double)
					Else
						.VlPreco = 0
					End If
					If rDados("Vl_PresIcms") IsNot DBNull.Value Then
						.VlPresIcms = CType(rDados("Vl_PresIcms"), Decimal)
					Else
						.VlPresIcms = 0
					End If
					If rDados("Ds_CalculoValorTotal") IsNot DBNull.Value Then
						.DsCalculoValorTotal = CType(rDados("Ds_CalculoValorTotal"), String)
					Else
						.DsCalculoValorTotal = String.Empty
					End If
					If rDados("Ds_Tipo") IsNot DBNull.Value Then
						.DsTipo = CType(rDados("Ds_Tipo"), String)
					Else
						.DsTipo = String.Empty
					End If
					If rDados("Ds_TipoProducao") IsNot DBNull.Value Then
						.DsTipoProducao = CType(rDados("Ds_TipoProducao"), String)
					Else
						.DsTipoProducao = String.Empty
					End If
					If rDados("Ds_UnidadeMedida") IsNot DBNull.Value Then
						.DsUnidadeMedida = CType(rDados("Ds_UnidadeMedida"), String)
					Else
						.DsUnidadeMedida = String.Empty
					End If
					If rDados("Nm_GrupoProduto") IsNot DBNull.Value Then
						.NmGrupoProduto = CType(rDados("Nm_GrupoProduto"), String)
					Else
						.NmGrupoProduto = String.Empty
					End If
					If rDados("Nm_GrupoTributacaoPIS") IsNot DBNull.Value Then
						.NmGrupoTributacaoPIS = CType(rDados("Nm_GrupoTributacaoPIS"), String)
					Else
						.NmGrupoTributacaoPIS = String.Empty
					End If
					If rDados("Nm_ProdutoANP") IsNot DBNull.Value Then
						.NmProdutoANP = CType(rDados("Nm_ProdutoANP"), String)
					Else
						.NmProdutoANP = String.Empty
					End If

					If rDados("Ic_SemGTIN") IsNot DBNull.Value Then
						.IcSemGTIN = CType(rDados("Ic_SemGTIN"), Boolean)
					Else
						.IcSemGTIN = False
					End If

					' The image is copied as the Byte array the provider returns. A NULL leaves
					' ImProduto as Nothing, not an empty array, so code that displays or saves it
					' has to test for Nothing.
					If rDados("Im_Produto") IsNot DBNull.Value Then
						.ImProduto = CType(rDados("Im_Produto"), Byte())
					Else
						.ImProduto = Nothing
					End If

					If rDados("Vl_UltimoCusto") IsNot DBNull.Value Then
						.VlUltimoCusto = CType(rDados("Vl_UltimoCusto"), Decimal)
					Else
						.VlUltimoCusto = 0
					End If

					If rDados("Qt_EstoqueInicial") IsNot DBNull.Value Then
						.QtEstoqueInicial = CType(rDados("Qt_EstoqueInicial"), Decimal)
					Else
						.QtEstoqueInicial = 0
					End If


					If rDados("Vl_CustoMedioInicial") IsNot DBNull.Value Then
						.VlCustoMedioInicial = CType(rDados("Vl_CustoMedioInicial"), String)
					Else
						.VlCustoMedioInicial = 0
					End If

					If rDados("Cd_GrupoProdutoTef") IsNot DBNull.Value Then
						.CdGrupoProdutoTef = CType(rDados("Cd_GrupoProdutoTef"), Int32)
					Else
						.CdGrupoProdutoTef = 0
					End If

					If rDados("Cd_CodBarras") IsNot DBNull.Value Then
						.CdCodBarras = CType(rDados("Cd_CodBarras"), String)
					Else
						.CdCodBarras = String.Empty
					End If

					If rDados("Ds_ModalidadeProduto") IsNot DBNull.Value Then
						.DsModalidadeProduto = CType(rDados("Ds_ModalidadeProduto"), String)
					Else
						.DsModalidadeProduto = String.Empty
					End If

					If rDados("Ic_DestacarIcmsST") IsNot DBNull.Value Then
						.IcDestacarIcmsST = CType(rDados("Ic_DestacarIcmsST"), Boolean)
					Else
						.IcDestacarIcmsST = False
					End If


					If rDados("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = CType(rDados("No_CheckSum"), Int32)
					Else
						.NoCheckSum = 0
					End If

				End With
				' The product joins the list only after all of its columns are copied, so a cast
				' failure part-way through a row never leaves a half-filled ProdutoBO in the
				' result.
				_lista.Add(_ProdutoBO)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			' Cleanup runs on success and on failure: the connection is closed first and the
			' reader second. The reader is only closed if the DAL call got far enough to return
			' one.
			BDados.FecharConexao()
			If rDados IsNot Nothing Then
				rDados.Close()
			End If
		End Try
		Return _lista
	End Function
	''' <summary>
	''' Loads one product by its two keys and copies only the first row the DAL's _obter returns.
	''' When no row matches it returns Nothing, so callers must test the result. The guard rejects
	''' only the case where both codes are zero: (0, 0) throws, while (3, 0) or (0, 17) reaches the
	''' DAL.
	''' </summary>
	Public Function Obter(ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32) As ProdutoBO

		If (CdPessoaUsuaria = 0 And CdProduto = 0) Then
			Throw New Exception("Erro na consulta da Produto, não foi informado o código para pesquisa")
		End If

		Dim pProdutoDAL As IProdutoDAL = FabricaDeDados.FabricarProdutoDAL()
		Dim rDados As Common.DbDataReader = Nothing
		' Starts as Nothing and is only assigned once a row is read, which is what makes a miss
		' return Nothing instead of an empty ProdutoBO.
		Dim _ProdutoBO As ProdutoBO = Nothing
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Consultar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar a Tabela Produto")
			End If


			rDados = pProdutoDAL._obter(BDados,
																	CdPessoaUsuaria,
																	CdProduto)

			' If, not While, so if the DAL returns more than one row for these keys, only the
			' first is copied and the rest are never read.
			If rDados.Read Then

				_ProdutoBO = New ProdutoBO(BDados)
				With _ProdutoBO
					' The column mapping and NULL defaults are the same as in Consultar, so a
					' product read by either method carries the same field values.
					If rDados("Cd_CEST") IsNot DBNull.Value Then
						.CdCEST = CType(rDados("Cd_CEST"), String)
					Else
						.CdCEST = String.Empty
					End If
					If rDados("Cd_ContaMargemContribuicao") IsNot DBNull.Value Then
						.CdContaMargemContribuicao = CType(rDados("Cd_ContaMargemContribuicao"), Int32)
					Else
						.CdContaMargemContribuicao = 0
					End If
					If rDados("Cd_GrupoNBM") IsNot DBNull.Value Then
						.CdGrupoNBM = CType(rDados("Cd_GrupoNBM"), Int32)
					Else
						.CdGrupoNBM = 0
					End If
					If rDados("Cd_GrupoProduto") IsNot DBNull.Value Then
						.CdGrupoProduto = CType(rDados("Cd_GrupoProduto"), Int32)
					Else
						.CdGrupoProduto = 0
					End If
					If rDados("Cd_GrupoTributacaoPIS") IsNot DBNull.Value Then
						.CdGrupoTributacaoPIS = CType(rDados("Cd_GrupoTributacaoPIS"), Int32)
					Else
						.CdGrupoTributacaoPIS = 0
					End If
					If rDados("Cd_Natureza") IsNot DBNull.Value Then
						.CdNatureza = CType(rDados("Cd_Natureza"), Int32)
					Else
						.CdNatureza = 0
					End If
					If rDados("Cd_Origem") IsNot DBNull.Value Then
						.CdOrigem = CType(rDados("Cd_Origem"), String)
					Else
						.CdOrigem = String.Empty
					End If
					If rDados("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						.CdPessoaUsuaria = CType(rDados("Cd_PessoaUsuaria"), Int32)
					Else
						.CdPessoaUsuaria = 0
					End If
					If rDados("Cd_Produto") IsNot DBNull.Value Then
						.CdProduto = CType(rDados("Cd_Produto"), Int32)
					Else
						.CdProduto = 0
					End If
					If rDados("Cd_ProdutoANP") IsNot DBNull.Value Then
						.CdProdutoANP = CType(rDados("Cd_ProdutoANP"), Int32)
					Else
						.CdProdutoANP = 0
					End If
					If rDados("Cd_ProdutoSEF") IsNot DBNull.Value Then
						.CdProdutoSEF = CType(rDados("Cd_ProdutoSEF"), Int32)
					Else
						.CdProdutoSEF = 0
					End If
					If rDados("Cd_Unidade") IsNot DBNull.Value Then
						.CdUnidade = CType(rDados("Cd_Unidade"), String)
					Else
						.CdUnidade = String.Empty
					End If
					If rDados("Ds_CalculoValorTotal") IsNot DBNull.Value Then
						.DsCalculoValorTotal = CType(rDados("Ds_CalculoValorTotal"), String)
					Else
						.DsCalculoValorTotal = String.Empty
					End If
					If rDados("Ds_ClassificacaoFiscal") IsNot DBNull.Value Then
						.DsClassificacaoFiscal = CType(rDados("Ds_ClassificacaoFiscal"), String)
					Else
						.DsClassificacaoFiscal = String.Empty
					End If
					If rDados("Ds_SiglaProduto") IsNot DBNull.Value Then
						.DsSiglaProduto = CType(rDados("Ds_SiglaProduto"), String)
					Else
						.DsSiglaProduto = String.Empty
					End If
					If rDados("Fl_Complemento") IsNot DBNull.Value Then
						.FlComplemento = CType(rDados("Fl_Complemento"), Int32)
					Else
						.FlComplemento = 0
					End If
					If rDados("Fl_VendBomba") IsNot DBNull.Value Then
						.FlVendBomba = CType(rDados("Fl_VendBomba"), Boolean)
					Else
						.FlVendBomba = False
					End If
					If rDados("Ic_Ativo") IsNot DBNull.Value Then
						.IcAtivo = CType(rDados("Ic_Ativo"), Boolean)
					Else
						.IcAtivo = False
					End If
					If rDados("Ic_PermitidoVenderFracaoDeUnidade") IsNot DBNull.Value Then
						.IcPermitidoVenderFracaoDeUnidade = CType(rDados("Ic_PermitidoVenderFracaoDeUnidade"), Boolean)
					Else
						.IcPermitidoVenderFracaoDeUnidade = False
					End If

					If rDados("Ic_Sincronizado") IsNot DBNull.Value Then
						.IcSincronizado = CType(rDados("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = False
					End If

					If rDados("Nm_Produto") IsNot DBNull.Value Then
						.NmProduto = CType(rDados("Nm_Produto"), String)
					Else
						.NmProduto = String.Empty
					End If
					If rDados("No_CalculoValorTotal") IsNot DBNull.Value Then
						.NoCalculoValorTotal = CType(rDados("No_CalculoValorTotal"), Int32)
					Else
						.NoCalculoValorTotal = 0
					End If
					If rDados("No_ChecksumPAF") IsNot DBNull.Value Then
						.NoChecksumPAF = CType(rDados("No_ChecksumPAF"), Int32)
					Else
						.NoChecksumPAF = 0
					End If
					If rDados("No_PresIcms") IsNot DBNull.Value Then
						.NoPresIcms = CType(rDados("No_PresIcms"), String)
					Else
						.NoPresIcms = String.Empty
					End If
					If rDados("No_SitTributaria") IsNot DBNull.Value Then
						.NoSitTributaria = CType(rDados("No_SitTributaria"), String)
					Else
						.NoSitTributaria = String.Empty
					End If
					If rDados("No_Tipo") IsNot DBNull.Value Then
						.NoTipo = CType(rDados("No_Tipo"), Int32)
					Else
						.NoTipo = 0
					End If
					If rDados("No_TipoProducao") IsNot DBNull.Value Then
						.NoTipoProducao = CType(rDados("No_TipoProducao"), Int32)
					Else
						.NoTipoProducao = 0
					End If
					If rDados("No_TribIcms") IsNot DBNull.Value Then
						.NoTribIcms = CType(rDados("No_TribIcms"), String)
					Else
						.NoTribIcms = String.Empty
					End If
					If rDados("Qt_DiferencaInventarioEstoque") IsNot DBNull.Value Then
						.QtDiferencaInventarioEstoque = CType(rDados("Qt_DiferencaInventarioEstoque"), Double)
					Else
						.QtDiferencaInventarioEstoque = 0
					End If
					If rDados("Qt_Emitir") IsNot DBNull.Value Then
						.QtEmitir = CType(rDados("Qt_Emitir"), Double)
					Else
						.QtEmitir = 0
					End If
					If rDados("Qt_Estoque") IsNot DBNull.Value Then
						.QtEstoque = CType(rDados("Qt_Estoque"), Double)
					Else
						.QtEstoque = 0
					End If
					If rDados("Qt_EstoqueMinimo") IsNot DBNull.Value Then
						.QtEstoqueMinimo = CType(rDados("Qt_EstoqueMinimo"), Decimal)
					Else
						.QtEstoqueMinimo = 0
					End If
					If rDados("Qt_SugestaoDeCompra") IsNot DBNull.Value Then
						.QtSugestaoDeCompra = CType(rDados("Qt_SugestaoDeCompra"), Double)
					Else
						.QtSugestaoDeCompra = 0
					End If
					If rDados("Qt_Venda") IsNot DBNull.Value Then
						.QtVenda = CType(rDados("Qt_Venda"), Decimal)
					Else
						.QtVenda = 0
					End If
					If rDados("Tx_BaseCalculo") IsNot DBNull.Value Then
						.TxBaseCalculo = CType(rDados("Tx_BaseCalculo"), Double)
					Else
						.TxBaseCalculo = 0
					End If
					If rDados("Tx_Icms") IsNot DBNull.Value Then
						.TxIcms = CType(rDados("Tx_Icms"), Int32)
					Else
						.TxIcms = 0
					End If
					If rDados("Tx_IcmsStAnterior") IsNot DBNull.Value Then
						.TxIcmsStAnterior = CType(rDados("Tx_IcmsStAnterior"), Decimal)
					Else
						.TxIcmsStAnterior = 0
					End If
					If rDados("Tx_IcmsSub") IsNot DBNull.Value Then
						.TxIcmsSub = CType(rDados("Tx_IcmsSub"), Decimal)
					Else
						.TxIcmsSub = 0
					End If
					If rDados("Vl_BaseCalculoIcmsStAnterior") IsNot DBNull.Value Then
						.VlBaseCalculoIcmsStAnterior = CType(rDados("Vl_BaseCalculoIcmsStAnterior"), Decimal)
					Else
						.VlBaseCalculoIcmsStAnterior = 0
					End If
					If rDados("Vl_CredIcmsMedio") IsNot DBNull.Value Then
						.VlCredIcmsMedio = CType(rDados("Vl_CredIcmsMedio"), Decimal)
					Else
						.VlCredIcmsMedio = 0
					End If
					If rDados("Vl_CredIcmsMedioInicial") IsNot DBNull.Value Then
						.VlCredIcmsMedioInicial = CType(rDados("Vl_CredIcmsMedioInicial"), Double)
					Else
						.VlCredIcmsMedioInicial = 0
					End If
					If rDados("Vl_CustoMedio") IsNot DBNull.Value Then
						.VlCustoMedio = CType(rDados("Vl_CustoMedio"), Decimal)
					Else
						.VlCustoMedio = 0
					End If
					If rDados("Vl_Preco") IsNot DBNull.Value Then
						.VlPreco = CType(rDados("Vl_Preco"), Double)
					Else
						.VlPreco = 0
					End If
					If rDados("Vl_PresIcms") IsNot DBNull.Value Then
						.VlPresIcms = CType(rDados("Vl_PresIcms"), Decimal)
					Else
						.VlPresIcms = 0
					End If
					If rDados("Ds_CalculoValorTotal") IsNot DBNull.Value Then
						.DsCalculoValorTotal = CType(rDados("Ds_CalculoValorTotal"), String)
					Else
						.DsCalculoValorTotal = String.Empty
					End If
					If rDados("Ds_Tipo") IsNot DBNull.Value Then
						.DsTipo = CType(rDados("Ds_Tipo"), String)
					Else
						.DsTipo = String.Empty
					End If
					If rDados("Ds_TipoProducao") IsNot DBNull.Value Then
						.DsTipoProducao = CType(rDados("Ds_TipoProducao"), String)
					Else
						.DsTipoProducao = String.Empty
					End If
					If rDados("Ds_UnidadeMedida") IsNot DBNull.Value Then
						.DsUnidadeMedida = CType(rDados("Ds_UnidadeMedida"), String)
					Else
						.DsUnidadeMedida = String.Empty
					End If
					If rDados("Nm_GrupoProduto") IsNot DBNull.Value Then
						.NmGrupoProduto = CType(rDados("Nm_GrupoProduto"), String)
					Else
						.NmGrupoProduto = String.Empty
					End If
					If rDados("Nm_GrupoTributacaoPIS") IsNot DBNull.Value Then
						.NmGrupoTributacaoPIS = CType(rDados("Nm_GrupoTributacaoPIS"), String)
					Else
						.NmGrupoTributacaoPIS = String.Empty
					End If
					If rDados("Nm_ProdutoANP") IsNot DBNull.Value Then
						.NmProdutoANP = CType(rDados("Nm_ProdutoANP"), String)
					Else
						.NmProdutoANP = String.Empty
					End If

					If rDados("Ic_SemGTIN") IsNot DBNull.Value Then
						.IcSemGTIN = CType(rDados("Ic_SemGTIN"), Boolean)
					Else
						.IcSemGTIN = False
					End If

					If rDados("Im_Produto") IsNot DBNull.Value Then
						.ImProduto = CType(rDados("Im_Produto"), Byte())
					Else
						.ImProduto = Nothing
					End If

					If rDados("Vl_UltimoCusto") IsNot DBNull.Value Then
						.VlUltimoCusto = CType(rDados("Vl_UltimoCusto"), Decimal)
					Else
						.VlUltimoCusto = 0
					End If

					If rDados("Qt_EstoqueInicial") IsNot DBNull.Value Then
						.QtEstoqueInicial = CType(rDados("Qt_EstoqueInicial"), Decimal)
					Else
						.QtEstoqueInicial = 0
					End If


					If rDados("Vl_CustoMedioInicial") IsNot DBNull.Value Then
						.VlCustoMedioInicial = CType(rDados("Vl_CustoMedioInicial"), String)
					Else
						.VlCustoMedioInicial = 0
					End If

					If rDados("Cd_GrupoProdutoTef") IsNot DBNull.Value Then
						.CdGrupoProdutoTef = CType(rDados("Cd_GrupoProdutoTef"), Int32)
					Else
						.CdGrupoProdutoTef = 0
					End If

					If rDados("Cd_CodBarras") IsNot DBNull.Value Then
						.CdCodBarras = CType(rDados("Cd_CodBarras"), String)
					Else
						.CdCodBarras = String.Empty
					End If

					If rDados("Ic_DestacarIcmsST") IsNot DBNull.Value Then
						.IcDestacarIcmsST = CType(rDados("Ic_DestacarIcmsST"), Boolean)
					Else
						.IcDestacarIcmsST = False
					End If

					If rDados("Ds_ModalidadeProduto") IsNot DBNull.Value Then
						.DsModalidadeProduto = CType(rDados("Ds_ModalidadeProduto"), String)
					Else
						.DsModalidadeProduto = String.Empty
					End If
					If rDados("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = CType(rDados("No_CheckSum"), Int32)
					Else
						.NoCheckSum = 0
					End If

				End With

			End If
		Catch ex As Exception
			Throw ex
		Finally
			' The connection this method opened is closed even when Read or a cast throws; the
			' reader is closed after it.
			BDados.FecharConexao()
			If rDados IsNot Nothing Then
				rDados.Close()
			End If
		End Try
		Return _ProdutoBO
	End Function

	''' <summary>
	''' Friend counterpart of Consultar for callers that already hold an open connection. It neither
	''' opens nor closes BDados, but it still checks the Consultar permission. It always passes
	''' False for IcProdutoParaRevenda and an empty ordering field to the DAL. The caller must open
	''' BDados before calling it and close it afterwards.
	''' </summary>
	Friend Function _consultar(Optional CdPessoaUsuaria As Int32 = 0,
					Optional CdProduto As Int32 = 0,
					Optional CdGrupoProduto As Int32 = 0,
					Optional CdCodBarras As String = "",
					Optional NmProduto As String = "",
					Optional NoTipo As Int32 = 0,
					Optional FlVendBomba As Int32 = -1,
					Optional IcAtivo As Int32 = -1,
					Optional DsGTIN As String = "",
					Optional NmCampoParaOrdernar As String = "") As List(Of ProdutoBO)


		Dim pProdutoDAL As IProdutoDAL = FabricaDeDados.FabricarProdutoDAL()
		Dim rDados As Common.DbDataReader = Nothing
		Dim _lista As New List(Of ProdutoBO)
		Try

			' The permission lookup runs on the caller's connection. In Consultar the connection
			' is opened before this same check, so the caller needs it open already.
			If _acessoPermitido("Consultar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar a Tabela Produto")
			End If

			rDados = pProdutoDAL._consultar(BDados,
											CdPessoaUsuaria,
											CdProduto,
											CdGrupoProduto,
											CdCodBarras,
											NmProduto,
											NoTipo,
											FlVendBomba,
											IcAtivo,
											DsGTIN,
											False,
											"")

			While rDados.Read

				Dim _ProdutoBO As ProdutoBO
				_ProdutoBO = New ProdutoBO(BDados)
				With _ProdutoBO
					' Same column-to-property mapping as Consultar. Four methods build a ProdutoBO
					' from a reader: Consultar, Obter, _consultar and _obter. A column added or
					' retyped in one of them has to be changed in all four.
					If rDados("Cd_CEST") IsNot DBNull.Value Then
						.CdCEST = CType(rDados("Cd_CEST"), String)
					Else
						.CdCEST = String.Empty
					End If
					If rDados("Cd_ContaMargemContribuicao") IsNot DBNull.Value Then
						.CdContaMargemContribuicao = CType(rDados("Cd_ContaMargemContribuicao"), Int32)
					Else
						.CdContaMargemContribuicao = 0
					End If
					If rDados("Cd_GrupoNBM") IsNot DBNull.Value Then
						.CdGrupoNBM = CType(rDados("Cd_GrupoNBM"), Int32)
					Else
						.CdGrupoNBM = 0
					End If
					If rDados("Cd_GrupoProduto") IsNot DBNull.Value Then
						.CdGrupoProduto = CType(rDados("Cd_GrupoProduto"), Int32)
					Else
						.CdGrupoProduto = 0
					End If
					If rDados("Cd_GrupoTributacaoPIS") IsNot DBNull.Value Then
						.CdGrupoTributacaoPIS = CType(rDados("Cd_GrupoTributacaoPIS"), Int32)
					Else
						.CdGrupoTributacaoPIS = 0
					End If
					If rDados("Cd_Natureza") IsNot DBNull.Value Then
						.CdNatureza = CType(rDados("Cd_Natureza"), Int32)
					Else
						.CdNatureza = 0
					End If
					If rDados("Cd_Origem") IsNot DBNull.Value Then
						.CdOrigem = CType(rDados("Cd_Origem"), String)
					Else
						.CdOrigem = String.Empty
					End If
					If rDados("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						.CdPessoaUsuaria = CType(rDados("Cd_PessoaUsuaria"), Int32)
					Else
						.CdPessoaUsuaria = 0
					End If
					If rDados("Cd_Produto") IsNot DBNull.Value Then
						.CdProduto = CType(rDados("Cd_Produto"), Int32)
					Else
						.CdProduto = 0
					End If
					If rDados("Cd_ProdutoANP") IsNot DBNull.Value Then
						.CdProdutoANP = CType(rDados("Cd_ProdutoANP"), Int32)
					Else
						.CdProdutoANP = 0
					End If
					If rDados("Cd_ProdutoSEF") IsNot DBNull.Value Then
						.CdProdutoSEF = CType(rDados("Cd_ProdutoSEF"), Int32)
					Else
						.CdProdutoSEF = 0
					End If
					If rDados("Cd_Unidade") IsNot DBNull.Value Then
						.CdUnidade = CType(rDados("Cd_Unidade"), String)
					Else
						.CdUnidade = String.Empty
					End If
					If rDados("Ds_CalculoValorTotal") IsNot DBNull.Value Then
						.DsCalculoValorTotal = CType(rDados("Ds_CalculoValorTotal"), String)
					Else
						.DsCalculoValorTotal = String.Empty
					End If
					If rDados("Ds_ClassificacaoFiscal") IsNot DBNull.Value Then
						.DsClassificacaoFiscal = CType(rDados("Ds_ClassificacaoFiscal"), String)
					Else
						.DsClassificacaoFiscal = String.Empty
					End If
					If rDados("Ds_SiglaProduto") IsNot DBNull.Value Then
						.DsSiglaProduto = CType(rDados("Ds_SiglaProduto"), String)
					Else
						.DsSiglaProduto = String.Empty
					End If
					If rDados("Fl_Complemento") IsNot DBNull.Value Then
						.FlComplemento = CType(rDados("Fl_Complemento"), Int32)
					Else
						.FlComplemento = 0
					End If
					If rDados("Fl_VendBomba") IsNot DBNull.Value Then
						.FlVendBomba = CType(rDados("Fl_VendBomba"), Boolean)
					Else
						.FlVendBomba = False
					End If
					If rDados("Ic_Ativo") IsNot DBNull.Value Then
						.IcAtivo = CType(rDados("Ic_Ativo"), Boolean)
					Else
						.IcAtivo = False
					End If
					If rDados("Ic_PermitidoVenderFracaoDeUnidade") IsNot DBNull.Value Then
						.IcPermitidoVenderFracaoDeUnidade = CType(rDados("Ic_PermitidoVenderFracaoDeUnidade"), Boolean)
					Else
						.IcPermitidoVenderFracaoDeUnidade = False
					End If

					If rDados("Ic_Sincronizado") IsNot DBNull.Value Then
						.IcSincronizado = CType(rDados("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = False
					End If

					If rDados("Nm_Produto") IsNot DBNull.Value Then
						.NmProduto = CType(rDados("Nm_Produto"), String)
					Else
						.NmProduto = String.Empty
					End If
					If rDados("No_CalculoValorTotal") IsNot DBNull.Value Then
						.NoCalculoValorTotal = CType(rDados("No_CalculoValorTotal"), Int32)
					Else
						.NoCalculoValorTotal = 0
					End If
					If rDados("No_ChecksumPAF") IsNot DBNull.Value Then
						.NoChecksumPAF = CType(rDados("No_ChecksumPAF"), Int32)
					Else
						.NoChecksumPAF = 0
					End If
					If rDados("No_PresIcms") IsNot DBNull.Value Then
						.NoPresIcms = CType(rDados("No_PresIcms"), String)
					Else
						.NoPresIcms = String.Empty
					End If
					If rDados("No_SitTributaria") IsNot DBNull.Value Then
						.NoSitTributaria = CType(rDados("No_SitTributaria"), String)
					Else
						.NoSitTributaria = String.Empty
					End If
					If rDados("No_Tipo") IsNot DBNull.Value Then
						.NoTipo = CType(rDados("No_Tipo"), Int32)
					Else
						.NoTipo = 0
					End If
					If rDados("No_TipoProducao") IsNot DBNull.Value Then
						.NoTipoProducao = CType(rDados("No_TipoProducao"), Int32)
					Else
						.NoTipoProducao = 0
					End If
					If rDados("No_TribIcms") IsNot DBNull.Value Then
						.NoTribIcms = CType(rDados("No_TribIcms"), String)
					Else
						.NoTribIcms = String.Empty
					End If
					If rDados("Qt_DiferencaInventarioEstoque") IsNot DBNull.Value Then
						.QtDiferencaInventarioEstoque = CType(rDados("Qt_DiferencaInventarioEstoque"), Double)
					Else
						.QtDiferencaInventarioEstoque = 0
					End If
					If rDados("Qt_Emitir") IsNot DBNull.Value Then
						.QtEmitir = CType(rDados("Qt_Emitir"), Double)
					Else
						.QtEmitir = 0
					End If
					If rDados("Qt_Estoque") IsNot DBNull.Value Then
						.QtEstoque = CType(rDados("Qt_Estoque"), Double)
					Else
						.QtEstoque = 0
					End If
					If rDados("Qt_EstoqueMinimo") IsNot DBNull.Value Then
						.QtEstoqueMinimo = CType(rDados("Qt_EstoqueMinimo"), Decimal)
					Else
						.QtEstoqueMinimo = 0
					End If
					If rDados("Qt_SugestaoDeCompra") IsNot DBNull.Value Then
						.QtSugestaoDeCompra = CType(rDados("Qt_SugestaoDeCompra"), Double)
					Else
						.QtSugestaoDeCompra = 0
					End If
					If rDados("Qt_Venda") IsNot DBNull.Value Then
						.QtVenda = CType(rDados("Qt_Venda"), Decimal)
					Else
						.QtVenda = 0
					End If
					If rDados("Tx_BaseCalculo") IsNot DBNull.Value Then
						.TxBaseCalculo = CType(rDados("Tx_BaseCalculo"), Double)
					Else
						.TxBaseCalculo = 0
					End If
					If rDados("Tx_Icms") IsNot DBNull.Value Then
						.TxIcms = CType(rDados("Tx_Icms"), Int32)
					Else
						.TxIcms = 0
					End If
					If rDados("Tx_IcmsStAnterior") IsNot DBNull.Value Then
						.TxIcmsStAnterior = CType(rDados("Tx_IcmsStAnterior"), Decimal)
					Else
						.TxIcmsStAnterior = 0
					End If
					If rDados("Tx_IcmsSub") IsNot DBNull.Value Then
						.TxIcmsSub = CType(rDados("Tx_IcmsSub"), Decimal)
					Else
						.TxIcmsSub = 0
					End If
					If rDados("Vl_BaseCalculoIcmsStAnterior") IsNot DBNull.Value Then
						.VlBaseCalculoIcmsStAnterior = CType(rDados("Vl_BaseCalculoIcmsStAnterior"), Decimal)
					Else
						.VlBaseCalculoIcmsStAnterior = 0
					End If
					If rDados("Vl_CredIcmsMedio") IsNot DBNull.Value Then
						.VlCredIcmsMedio = CType(rDados("Vl_CredIcmsMedio"), Decimal)
					Else
						.VlCredIcmsMedio = 0
					End If
					If rDados("Vl_CredIcmsMedioInicial") IsNot DBNull.Value Then
						.VlCredIcmsMedioInicial = CType(rDados("Vl_CredIcmsMedioInicial"), Double)
					Else
						.VlCredIcmsMedioInicial = 0
					End If
					If rDados("Vl_CustoMedio") IsNot DBNull.Value Then
						.VlCustoMedio = CType(rDados("Vl_CustoMedio"), Decimal)
					Else
						.VlCustoMedio = 0
					End If
					If rDados("Vl_Preco") IsNot DBNull.Value Then
						.VlPreco = CType(rDados("Vl_Preco"), Double)
					Else
						.VlPreco = 0
					End If
					If rDados("Vl_PresIcms") IsNot DBNull.Value Then
						.VlPresIcms = CType(rDados("Vl_PresIcms"), Decimal)
					Else
						.VlPresIcms = 0
					End If
					If rDados("Ds_CalculoValorTotal") IsNot DBNull.Value Then
						.DsCalculoValorTotal = CType(rDados("Ds_CalculoValorTotal"), String)
					Else
						.DsCalculoValorTotal = String.Empty
					End If
					If rDados("Ds_Tipo") IsNot DBNull.Value Then
						.DsTipo = CType(rDados("Ds_Tipo"), String)
					Else
						.DsTipo = String.Empty
					End If
					If rDados("Ds_TipoProducao") IsNot DBNull.Value Then
						.DsTipoProducao = CType(rDados("Ds_TipoProducao"), String)
					Else
						.DsTipoProducao = String.Empty
					End If
					If rDados("Ds_UnidadeMedida") IsNot DBNull.Value Then
						.DsUnidadeMedida = CType(rDados("Ds_UnidadeMedida"), String)
					Else
						.DsUnidadeMedida = String.Empty
					End If
					If rDados("Nm_GrupoProduto") IsNot DBNull.Value Then
						.NmGrupoProduto = CType(rDados("Nm_GrupoProduto"), String)
					Else
						.NmGrupoProduto = String.Empty
					End If
					If rDados("Nm_GrupoTributacaoPIS") IsNot DBNull.Value Then
						.NmGrupoTributacaoPIS = CType(rDados("Nm_GrupoTributacaoPIS"), String)
					Else
						.NmGrupoTributacaoPIS = String.Empty
					End If
					If rDados("Nm_ProdutoANP") IsNot DBNull.Value Then
						.NmProdutoANP = CType(rDados("Nm_ProdutoANP"), String)
					Else
						.NmProdutoANP = String.Empty
					End If

					If rDados("Ic_SemGTIN") IsNot DBNull.Value Then
						.IcSemGTIN = CType(rDados("Ic_SemGTIN"), Boolean)
					Else
						.IcSemGTIN = False
					End If

					If rDados("Im_Produto") IsNot DBNull.Value Then
						.ImProduto = CType(rDados("Im_Produto"), Byte())
					Else
						.ImProduto = Nothing
					End If

					If rDados("Vl_UltimoCusto") IsNot DBNull.Value Then
						.VlUltimoCusto = CType(rDados("Vl_UltimoCusto"), Decimal)
					Else
						.VlUltimoCusto = 0
					End If

					If rDados("Qt_EstoqueInicial") IsNot DBNull.Value Then
						.QtEstoqueInicial = CType(rDados("Qt_EstoqueInicial"), Decimal)
					Else
						.QtEstoqueInicial = 0
					End If


					If rDados("Vl_CustoMedioInicial") IsNot DBNull.Value Then
						.VlCustoMedioInicial = CType(rDados("Vl_CustoMedioInicial"), String)
					Else
						.VlCustoMedioInicial = 0
					End If

					If rDados("Cd_GrupoProdutoTef") IsNot DBNull.Value Then
						.CdGrupoProdutoTef = CType(rDados("Cd_GrupoProdutoTef"), Int32)
					Else
						.CdGrupoProdutoTef = 0
					End If

					If rDados("Cd_CodBarras") IsNot DBNull.Value Then
						.CdCodBarras = CType(rDados("Cd_CodBarras"), String)
					Else
						.CdCodBarras = String.Empty
					End If

					If rDados("Ic_DestacarIcmsST") IsNot DBNull.Value Then
						.IcDestacarIcmsST = CType(rDados("Ic_DestacarIcmsST"), Boolean)
					Else
						.IcDestacarIcmsST = False
					End If

					If rDados("Ds_ModalidadeProduto") IsNot DBNull.Value Then
						.DsModalidadeProduto = CType(rDados("Ds_ModalidadeProduto"), String)
					Else
						.DsModalidadeProduto = String.Empty
					End If
					If rDados("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = CType(rDados("No_CheckSum"), Int32)
					Else
						.NoCheckSum = 0
					End If

				End With
				_lista.Add(_ProdutoBO)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			' Only the reader is closed here; the connection belongs to the caller and is left as
			' it was.
			If rDados IsNot Nothing Then
				rDados.Close()
			End If
		End Try
		Return _lista
	End Function
	''' <summary>
	''' Friend counterpart of Obter: the same both-zero guard, permission check and first-row
	''' mapping, returning Nothing when nothing matches. Connection handling is left to the caller.
	''' </summary>
	Friend Function _obter(ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32) As ProdutoBO

		If (CdPessoaUsuaria = 0 And CdProduto = 0) Then
			Throw New Exception("Erro na consulta da Produto, não foi informado o código para pesquisa")
		End If

		Dim pProdutoDAL As IProdutoDAL = FabricaDeDados.FabricarProdutoDAL()
		Dim rDados As Common.DbDataReader = Nothing
		Dim _ProdutoBO As ProdutoBO = Nothing
		Try
			If _acessoPermitido("Consultar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar a Tabela Produto")
			End If


			rDados = pProdutoDAL._obter(BDados,
																	CdPessoaUsuaria,
																	CdProduto)

			If rDados.Read Then

				_ProdutoBO = New ProdutoBO(BDados)
				With _ProdutoBO
					' Identical mapping to Obter, including the NULL defaults, so both return the
					' same ProdutoBO for the same row.
					If rDados("Cd_CEST") IsNot DBNull.Value Then
						.CdCEST = CType(rDados("Cd_CEST"), String)
					Else
						.CdCEST = String.Empty
					End If
					If rDados("Cd_ContaMargemContribuicao") IsNot DBNull.Value Then
						.CdContaMargemContribuicao = CType(rDados("Cd_ContaMargemContribuicao"), Int32)
					Else
						.CdContaMargemContribuicao = 0
					End If
					If rDados("Cd_GrupoNBM") IsNot DBNull.Value Then
						.CdGrupoNBM = CType(rDados("Cd_GrupoNBM"), Int32)
					Else
						.CdGrupoNBM = 0
					End If
					If rDados("Cd_GrupoProduto") IsNot DBNull.Value Then
						.CdGrupoProduto = CType(rDados("Cd_GrupoProduto"), Int32)
					Else
						.CdGrupoProduto = 0
					End If
					If rDados("Cd_GrupoTributacaoPIS") IsNot DBNull.Value Then
						.CdGrupoTributacaoPIS = CType(rDados("Cd_GrupoTributacaoPIS"), Int32)
					Else
						.CdGrupoTributacaoPIS = 0
					End If
					If rDados("Cd_Natureza") IsNot DBNull.Value Then
						.CdNatureza = CType(rDados("Cd_Natureza"), Int32)
					Else
						.CdNatureza = 0
					End If
					If rDados("Cd_Origem") IsNot DBNull.Value Then
						.CdOrigem = CType(rDados("Cd_Origem"), String)
					Else
						.CdOrigem = String.Empty
					End If
					If rDados("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						.CdPessoaUsuaria = CType(rDados("Cd_PessoaUsuaria"), Int32)
					Else
						.CdPessoaUsuaria = 0
					End If
					If rDados("Cd_Produto") IsNot DBNull.Value Then
						.CdProduto = CType(rDados("Cd_Produto"), Int32)
					Else
						.CdProduto = 0
					End If
					If rDados("Cd_ProdutoANP") IsNot DBNull.Value Then
						.CdProdutoANP = CType(rDados("Cd_ProdutoANP"), Int32)
					Else
						.CdProdutoANP = 0
					End If
					If rDados("Cd_ProdutoSEF") IsNot DBNull.Value Then
						.CdProdutoSEF = CType(rDados("Cd_ProdutoSEF"), Int32)
					Else
						.CdProdutoSEF = 0
					End If
					If rDados("Cd_Unidade") IsNot DBNull.Value Then
						.CdUnidade = CType(rDados("Cd_Unidade"), String)
					Else
						.CdUnidade = String.Empty
					End If
					If rDados("Ds_CalculoValorTotal") IsNot DBNull.Value Then
						.DsCalculoValorTotal = CType(rDados("Ds_CalculoValorTotal"), String)
					Else
						.DsCalculoValorTotal = String.Empty
					End If
					If rDados("Ds_ClassificacaoFiscal") IsNot DBNull.Value Then
						.DsClassificacaoFiscal = CType(rDados("Ds_ClassificacaoFiscal"), String)
					Else
						.DsClassificacaoFiscal = String.Empty
					End If
					If rDados("Ds_SiglaProduto") IsNot DBNull.Value Then
						.DsSiglaProduto = CType(rDados("Ds_SiglaProduto"), String)
					Else
						.DsSiglaProduto = String.Empty
					End If
					If rDados("Fl_Complemento") IsNot DBNull.Value Then
						.FlComplemento = CType(rDados("Fl_Complemento"), Int32)
					Else
						.FlComplemento = 0
					End If
					If rDados("Fl_VendBomba") IsNot DBNull.Value Then
						.FlVendBomba = CType(rDados("Fl_VendBomba"), Boolean)
					Else
						.FlVendBomba = False
					End If
					If rDados("Ic_Ativo") IsNot DBNull.Value Then
						.IcAtivo = CType(rDados("Ic_Ativo"), Boolean)
					Else
						.IcAtivo = False
					End If
					If rDados("Ic_PermitidoVenderFracaoDeUnidade") IsNot DBNull.Value Then
						.IcPermitidoVenderFracaoDeUnidade = CType(rDados("Ic_PermitidoVenderFracaoDeUnidade"), Boolean)
					Else
						.IcPermitidoVenderFracaoDeUnidade = False
					End If

					If rDados("Ic_Sincronizado") IsNot DBNull.Value Then
						.IcSincronizado = CType(rDados("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = False
					End If

					If rDados("Nm_Produto") IsNot DBNull.Value Then
						.NmProduto = CType(rDados("Nm_Produto"), String)
					Else
						.NmProduto = String.Empty
					End If
					If rDados("No_CalculoValorTotal") IsNot DBNull.Value Then
						.NoCalculoValorTotal = CType(rDados("No_CalculoValorTotal"), Int32)
					Else
						.NoCalculoValorTotal = 0
					End If
					If rDados("No_ChecksumPAF") IsNot DBNull.Value Then
						.NoChecksumPAF = CType(rDados("No_ChecksumPAF"), Int32)
					Else
						.NoChecksumPAF = 0
					End If
					If rDados("No_PresIcms") IsNot DBNull.Value Then
						.NoPresIcms = CType(rDados("No_PresIcms"), String)
					Else
						.NoPresIcms = String.Empty
					End If
					If rDados("No_SitTributaria") IsNot DBNull.Value Then
						.NoSitTributaria = CType(rDados("No_SitTributaria"), String)
					Else
						.NoSitTributaria = String.Empty
					End If
					If rDados("No_Tipo") IsNot DBNull.Value Then
						.NoTipo = CType(rDados("No_Tipo"), Int32)
					Else
						.NoTipo = 0
					End If
					If rDados("No_TipoProducao") IsNot DBNull.Value Then
						.NoTipoProducao = CType(rDados("No_TipoProducao"), Int32)
					Else
						.NoTipoProducao = 0
					End If
					If rDados("No_TribIcms") IsNot DBNull.Value Then
						.NoTribIcms = CType(rDados("No_TribIcms"), String)
					Else
						.NoTribIcms = String.Empty
					End If
					If rDados("Qt_DiferencaInventarioEstoque") IsNot DBNull.Value Then
						.QtDiferencaInventarioEstoque = CType(rDados("Qt_DiferencaInventarioEstoque"), Double)
					Else
						.QtDiferencaInventarioEstoque = 0
					End If
					If rDados("Qt_Emitir") IsNot DBNull.Value Then
						.QtEmitir = CType(rDados("Qt_Emitir"), Double)
					Else
						.QtEmitir = 0
					End If
					If rDados("Qt_Estoque") IsNot DBNull.Value Then
						.QtEstoque = CType(rDados("Qt_Estoque"), Double)
					Else
						.QtEstoque = 0
					End If
					If rDados("Qt_EstoqueMinimo") IsNot DBNull.Value Then
						.QtEstoqueMinimo = CType(rDados("Qt_EstoqueMinimo"), Decimal)
					Else
						.QtEstoqueMinimo = 0
					End If
					If rDados("Qt_SugestaoDeCompra") IsNot DBNull.Value Then
						.QtSugestaoDeCompra = CType(rDados("Qt_SugestaoDeCompra"), Double)
					Else
						.QtSugestaoDeCompra = 0
					End If
					If rDados("Qt_Venda") IsNot DBNull.Value Then
						.QtVenda = CType(rDados("Qt_Venda"), Decimal)
					Else
						.QtVenda = 0
					End If
					If rDados("Tx_BaseCalculo") IsNot DBNull.Value Then
						.TxBaseCalculo = CType(rDados("Tx_BaseCalculo"), Double)
					Else
						.TxBaseCalculo = 0
					End If
					If rDados("Tx_Icms") IsNot DBNull.Value Then
						.TxIcms = CType(rDados("Tx_Icms"), Int32)
					Else
						.TxIcms = 0
					End If
					If rDados("Tx_IcmsStAnterior") IsNot DBNull.Value Then
						.TxIcmsStAnterior = CType(rDados("Tx_IcmsStAnterior"), Decimal)
					Else
						.TxIcmsStAnterior = 0
					End If
					If rDados("Tx_IcmsSub") IsNot DBNull.Value Then
						.TxIcmsSub = CType(rDados("Tx_IcmsSub"), Decimal)
					Else
						.TxIcmsSub = 0
					End If
					If rDados("Vl_BaseCalculoIcmsStAnterior") IsNot DBNull.Value Then
						.VlBaseCalculoIcmsStAnterior = CType(rDados("Vl_BaseCalculoIcmsStAnterior"), Decimal)
					Else
						.VlBaseCalculoIcmsStAnterior = 0
					End If
					If rDados("Vl_CredIcmsMedio") IsNot DBNull.Value Then
						.VlCredIcmsMedio = CType(rDados("Vl_CredIcmsMedio"), Decimal)
					Else
						.VlCredIcmsMedio = 0
					End If
					If rDados("Vl_CredIcmsMedioInicial") IsNot DBNull.Value Then
						.VlCredIcmsMedioInicial = CType(rDados("Vl_CredIcmsMedioInicial"), Double)
					Else
						.VlCredIcmsMedioInicial = 0
					End If
					If rDados("Vl_CustoMedio") IsNot DBNull.Value Then
						.VlCustoMedio = CType(rDados("Vl_CustoMedio"), Decimal)
					Else
						.VlCustoMedio = 0
					End If
					If rDados("Vl_Preco") IsNot DBNull.Value Then
						.VlPreco = CType(rDados("Vl_Preco"), Double)
					Else
						.VlPreco = 0
					End If
					If rDados("Vl_PresIcms") IsNot DBNull.Value Then
						.VlPresIcms = CType(rDados("Vl_PresIcms"), Decimal)
					Else
						.VlPresIcms = 0
					End If
					If rDados("Ds_CalculoValorTotal") IsNot DBNull.Value Then
						.DsCalculoValorTotal = CType(rDados("Ds_CalculoValorTotal"), String)
					Else
						.DsCalculoValorTotal = String.Empty
					End If
					If rDados("Ds_Tipo") IsNot DBNull.Value Then
						.DsTipo = CType(rDados("Ds_Tipo"), String)
					Else
						.DsTipo = String.Empty
					End If
					If rDados("Ds_TipoProducao") IsNot DBNull.Value Then
						.DsTipoProducao = CType(rDados("Ds_TipoProducao"), String)
					Else
						.DsTipoProducao = String.Empty
					End If
					If rDados("Ds_UnidadeMedida") IsNot DBNull.Value Then
						.DsUnidadeMedida = CType(rDados("Ds_UnidadeMedida"), String)
					Else
						.DsUnidadeMedida = String.Empty
					End If
					If rDados("Nm_GrupoProduto") IsNot DBNull.Value Then
						.NmGrupoProduto = CType(rDados("Nm_GrupoProduto"), String)
					Else
						.NmGrupoProduto = String.Empty
					End If
					If rDados("Nm_GrupoTributacaoPIS") IsNot DBNull.Value Then
						.NmGrupoTributacaoPIS = CType(rDados("Nm_GrupoTributacaoPIS"), String)
					Else
						.NmGrupoTributacaoPIS = String.Empty
					End If
					If rDados("Nm_ProdutoANP") IsNot DBNull.Value Then
						.NmProdutoANP = CType(rDados("Nm_ProdutoANP"), String)
					Else
						.NmProdutoANP = String.Empty
					End If

					If rDados("Ic_SemGTIN") IsNot DBNull.Value Then
						.IcSemGTIN = CType(rDados("Ic_SemGTIN"), Boolean)
					Else
						.IcSemGTIN = False
					End If

					If rDados("Im_Produto") IsNot DBNull.Value Then
						.ImProduto = CType(rDados("Im_Produto"), Byte())
					Else
						.ImProduto = Nothing
					End If

					If rDados("Vl_UltimoCusto") IsNot DBNull.Value Then
						.VlUltimoCusto = CType(rDados("Vl_UltimoCusto"), Decimal)
					Else
						.VlUltimoCusto = 0
					End If

					If rDados("Qt_EstoqueInicial") IsNot DBNull.Value Then
						.QtEstoqueInicial = CType(rDados("Qt_EstoqueInicial"), Decimal)
					Else
						.QtEstoqueInicial = 0
					End If


					If rDados("Vl_CustoMedioInicial") IsNot DBNull.Value Then
						.VlCustoMedioInicial = CType(rDados("Vl_CustoMedioInicial"), String)
					Else
						.VlCustoMedioInicial = 0
					End If

					If rDados("Cd_GrupoProdutoTef") IsNot DBNull.Value Then
						.CdGrupoProdutoTef = CType(rDados("Cd_GrupoProdutoTef"), Int32)
					Else
						.CdGrupoProdutoTef = 0
					End If

					If rDados("Cd_CodBarras") IsNot DBNull.Value Then
						.CdCodBarras = CType(rDados("Cd_CodBarras"), String)
					Else
						.CdCodBarras = String.Empty
					End If

					If rDados("Ic_DestacarIcmsST") IsNot DBNull.Value Then
						.IcDestacarIcmsST = CType(rDados("Ic_DestacarIcmsST"), Boolean)
					Else
						.IcDestacarIcmsST = False
					End If

					If rDados("Ds_ModalidadeProduto") IsNot DBNull.Value Then
						.DsModalidadeProduto = CType(rDados("Ds_ModalidadeProduto"), String)
					Else
						.DsModalidadeProduto = String.Empty
					End If

					If rDados("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = CType(rDados("No_CheckSum"), Int32)
					Else
						.NoCheckSum = 0
					End If

				End With

			End If
		Catch ex As Exception
			Throw ex
		Finally
			' The reader is closed on every path; the caller's connection is not touched.
			If rDados IsNot Nothing Then
				rDados.Close()
			End If
		End Try
		Return _ProdutoBO
	End Function
#Region "Métodos Salvar Alterar"

	''' <summary>
	''' Writes back only the products whose FoiAtualizado returns True, all inside one new
	''' TransactionScope. If any _salvar throws, Complete is skipped and disposing the scope rolls
	''' back every product already written in the loop. An empty list, or one in which nothing
	''' changed, still opens and completes an empty scope.
	''' </summary>
	Public Sub Salvar(ByRef ProdutoBO As List(Of ProdutoBO))
		Try
			' The permission check uses its own short-lived connection, which is opened here and
			' closed again before the scope starts.
			BDados.AbrirConexao()
			If _acessoPermitido("Alterar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar na Tabela Produto")
			End If

			BDados.FecharConexao()
			'Para executar as Transações com SqLce tem que fechar a conexao, obrigatoriamente.
			Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
				' The connection is opened only after the scope exists, which lets it enlist in
				' the ambient transaction. RequiresNew makes this a separate transaction even when
				' the caller is already inside one, so the caller's rollback does not undo these
				' saves.
				BDados.AbrirConexao()
				For Each objProdutoBO As ProdutoBO In ProdutoBO
					If objProdutoBO.FoiAtualizado() Then
						' Each BO is rebound to this BDados before saving. It may have been
						' created on another connection, for example by a different ProdutoBP, and
						' must write through the one enlisted in this scope.
						objProdutoBO.DefinirBDados(BDados)
						objProdutoBO._salvar()
					End If
				Next
				' Complete only marks the transaction for commit; the commit itself happens when
				' the Using block disposes the scope. Any exception before this point skips it,
				' and the dispose then rolls everything back.
				ts.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			' Runs after the scope has been disposed, so the connection is closed once the
			' transaction has already committed or rolled back.
			BDados.FecharConexao()
		End Try
	End Sub
	''' <summary>
	''' Single-product version: it saves without the FoiAtualizado test the list version applies, in
	''' its own RequiresNew transaction, with the same close-then-reopen step around the permission
	''' check.
	''' </summary>
	Public Sub Salvar(ByRef ProdutoBO As ProdutoBO)
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Alterar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar na Tabela Produto")
			End If

			BDados.FecharConexao()
			'Para executar as Transações com SqLce tem que fechar a conexao, obrigatoriamente.
			Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				ProdutoBO.DefinirBDados(BDados)
				ProdutoBO._salvar()
				ts.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Returns a new ProdutoBO already bound to this BDados for the caller to fill in and pass to
	''' Incluir. It requires the Incluir permission, and the method itself runs no insert.
	''' </summary>
	Public Function Novo() As ProdutoBO
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Incluir") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar na Tabela Produto")
			End If
			Dim ProdutoBO As New ProdutoBO(BDados)
			Return ProdutoBO
		Catch ex As Exception
			Throw ex
		Finally
			' The connection is closed before the caller receives the BO; Incluir opens it again
			' and rebinds the BO with DefinirBDados.
			BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' Inserts the product and then, on the same open connection and with no TransactionScope
	''' around them, saves its integration code, calls _enviarPrecoParaBicos and writes the price
	''' row. It returns whatever _incluir returned. The later steps read Produto.CdProduto as it
	''' stands after _incluir.
	''' </summary>
	Public Function Incluir(ByRef Produto As ProdutoBO) As Int32
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Incluir") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para Incluir na Tabela Produto")
			End If

			Produto.DefinirBDados(BDados)
			Dim codigo As Int32
			codigo = Produto._incluir()

			' Values of 0 or less skip the integration row; for example, CdProdutoIntegracao 42
			' saves a link to 42, while 0 saves none.
			If Produto.CdProdutoIntegracao > 0 Then
				_salvarProdutoIntegracao(Produto.CdPessoaUsuaria, Produto.CdProduto, Produto.CdProdutoIntegracao)
			End If
			' Called for every inserted product whatever its VlPreco, and before
			' _salvarPrecoProduto writes the price row below.
			_BicoBP()._enviarPrecoParaBicos(Produto.CdPessoaUsuaria, Produto.CdProduto)

			' A price of 0 skips _salvarPrecoProduto, so no price row or price-log row is created.
			' A price of 5.79 on first insert creates both. The Double VlPreco is converted to the
			' Decimal parameter on the way.
			If Produto.VlPreco > 0 Then
				' The editing user recorded in the price row and the price log comes from
				' Contexto.CdUsuario, not from the usuarioVO held by this object.
				_salvarPrecoProduto(Produto.CdPessoaUsuaria, Produto.CdProduto, Produto.VlPreco, Contexto.CdUsuario)
			End If

			Return codigo
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function
	''' <summary>
	''' Same chain as Incluir, but it calls _alterar. Because _salvarPrecoProduto writes only when
	''' the stored price differs, an update that keeps the same price adds no price-log row.
	''' </summary>
	Public Sub Alterar(ByRef Produto As ProdutoBO)
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Alterar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar na Tabela Produto")
			End If
			Produto.DefinirBDados(BDados)
			Produto._alterar()
			' With CdProdutoIntegracao 0, an existing integration link is neither changed nor
			' removed here; only the delete paths remove it.
			If Produto.CdProdutoIntegracao > 0 Then
				_salvarProdutoIntegracao(Produto.CdPessoaUsuaria, Produto.CdProduto, Produto.CdProdutoIntegracao)
			End If
			_BicoBP()._enviarPrecoParaBicos(Produto.CdPessoaUsuaria, Produto.CdProduto)

			If Produto.VlPreco > 0 Then
				_salvarPrecoProduto(Produto.CdPessoaUsuaria, Produto.CdProduto, Produto.VlPreco, Contexto.CdUsuario)
			End If
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub
#End Region
#Region "Métodos Excluir"

	'Para que os registros possam ser Desativados.
	' Teoricamente não deve existir a função excluir, apenas desativar
	' entretanto esta opção será disponibilizada pelo Helper para ser utilizada
	' com muita parcimônia.

	Public Sub Excluir(ByRef ProdutoBO As List(Of ProdutoBO),
										Optional ByVal IcSincronizando As Boolean = False)
		' Deletes each product inside one new TransactionScope, removing its integration link
		' before the product row. Unlike the single-product overload, this loop leaves the
		' product's bar codes, InsumoProducao rows, price and price log in place.
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Excluir") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir na Tabela Produto")
			End If

			BDados.FecharConexao()
			'Para executar as Transações com SqLce tem que fechar a conexao, obrigatoriamente.
			Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				For Each objProdutoBO As ProdutoBO In ProdutoBO
					objProdutoBO.DefinirBDados(BDados)
					_excluirProdutoIntegracao(objProdutoBO.CdPessoaUsuaria, objProdutoBO.CdProduto)
					' A failure on any product skips Complete, so the whole batch, including links
					' already removed for earlier products, is rolled back.
					objProdutoBO._excluir()
				Next
				ts.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub
	Public Sub Excluir(ByRef ProdutoBO As ProdutoBO,
										Optional ByVal IcSincronizando As Boolean = False)
		' Removes the product's dependent rows before the product itself, in this order: bar
		' codes, InsumoProducao rows, integration link, price log, current price. All of it runs
		' in one RequiresNew scope, so a failure at any step undoes the earlier ones.
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Excluir") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir na Tabela Produto")
			End If

			BDados.FecharConexao()
			'Para executar as Transações com SqLce tem que fechar a conexao, obrigatoriamente.
			Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				ProdutoBO.DefinirBDados(BDados)
				_excluirEAN13(ProdutoBO.CdPessoaUsuaria, ProdutoBO.CdProduto)
				_excluirInsumoProducao(ProdutoBO.CdPessoaUsuaria, ProdutoBO.CdProduto)
				_excluirProdutoIntegracao(ProdutoBO.CdPessoaUsuaria, ProdutoBO.CdProduto)
				_excluirLogPrecoProduto(ProdutoBO.CdPessoaUsuaria, ProdutoBO.CdProduto)
				_excluirPrecoProduto(ProdutoBO.CdPessoaUsuaria, ProdutoBO.CdProduto)
				' The product row is deleted last, once every row removed above under the same
				' CdPessoaUsuaria and CdProduto is gone.
				ProdutoBO._excluir()
				ts.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub
#End Region
	Private Function _ClienteBP() As ClienteBP
		Return New ClienteBP(BDados, usuarioVO)
	End Function
	''' <summary>
	''' Builds a LogPrecoProdutoBP on this connection and user. _excluirLogPrecoProduto uses it to
	''' list the price-log rows to delete.
	''' </summary>
	Private Function _LogPrecoProdutoBP() As LogPrecoProdutoBP
		Return New LogPrecoProdutoBP(BDados, usuarioVO)
	End Function

	''' <summary>
	''' Raised once per exported product by ExportacaoDoProdutoParaSistemaInforLub with the total
	''' count and the number written so far, for example (250, 1) up to (250, 250).
	''' </summary>
	Public Event DsAndamentoExportacao(ByVal QtRegistroTotal As Int32,
																		 ByVal QtRegistroFeito As Int32)

	''' <summary>
	''' Reloads the user through Contexto._obterUsuario on every call and maps the action name to
	''' one permission flag, which grants access only when it equals exactly 1 (a flag of 2 denies).
	''' 'Impremir' always grants. Any name not listed, including a misspelling of a listed one,
	''' throws rather than returning False.
	''' </summary>
	Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

		_acessoPermitido = False
		Dim UsuarioBO As UsuarioBO = BriviLio.Valor.Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
		Select Case dsMetodo
			Case "Consultar"
				_acessoPermitido = UsuarioBO.FlCProdutosC = 1
			Case "Incluir"
				_acessoPermitido = UsuarioBO.FlCProdutosI = 1
			Case "Alterar"
				_acessoPermitido = UsuarioBO.FlCProdutosA = 1
			Case "Excluir"
				_acessoPermitido = UsuarioBO.FlCProdutosE = 1
			Case "Impremir"
				_acessoPermitido = True
			Case Else
				Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
		End Select
		Return _acessoPermitido
	End Function

	''' <summary>
	''' Opens the connection around _obterPrecoDoProduto. Unlike the query methods, it makes no
	''' _acessoPermitido check.
	''' </summary>
	Public Function ObterPrecoDoProduto(ByVal CdPessoaUsuaria As Int32, ByVal CdProduto As Int32) As Decimal

		Try
			BDados.AbrirConexao()

			Return _obterPrecoDoProduto(CdPessoaUsuaria, CdProduto)

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function
	''' <summary>
	''' Same wrapper pattern for the price looked up by CdBico, again with no permission check.
	''' </summary>
	Public Function ObterPrecoDoProdutoDoBico(ByVal CdPessoaUsuaria As Int32,
																						ByVal CdBico As Int32) As Decimal

		Try
			BDados.AbrirConexao()

			Return _obterPrecoDoProdutoDoBico(CdPessoaUsuaria,
																			 CdBico)

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' A lighter listing that returns ProdutoVO objects with only four fields, under the same
	''' Consultar permission.
	''' </summary>
	Public Function ConsultarProduto(ByVal CdPessoaUsuaria As Int32,
												 ByVal CdProduto As Int32,
												 ByVal CdGrupoProduto As Int32,
												 ByVal IcAtivo As Int32) As List(Of ProdutoVO)

		Dim pProdutoDAL As IProdutoDAL = FabricaDeDados.FabricarProdutoDAL()
		Dim rDados As Common.DbDataReader = Nothing
		Dim _lista As New List(Of ProdutoVO)
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Consultar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar a Tabela Produto")
			End If
			rDados = pProdutoDAL._consultarProduto(BDados,
																								 CdPessoaUsuaria,
																								 CdProduto,
																								 CdGrupoProduto,
																								 IcAtivo)

			While rDados.Read

				Dim _ProdutoVO As New ProdutoVO
				With _ProdutoVO

					If rDados("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						.CdPessoaUsuaria = CType(rDados("Cd_PessoaUsuaria"), Int32)
					Else
						.CdPessoaUsuaria = 0
					End If
					If rDados("Cd_Produto") IsNot DBNull.Value Then
						.CdProduto = CType(rDados("Cd_Produto"), Int32)
					Else
						.CdProduto = 0
					End If
					If rDados("Nm_Produto") IsNot DBNull.Value Then
						.NmProduto = CType(rDados("Nm_Produto"), String)
					Else
						.NmProduto = String.Empty
					End If
					' The price is converted to a String here; a NULL price becomes String.Empty
					' rather than 0, so callers that need a number must parse it and handle the
					' empty case.
					If rDados("Vl_Preco") IsNot DBNull.Value Then
						.VlPreco = CType(rDados("Vl_Preco"), String)
					Else
						.VlPreco = String.Empty
					End If
				End With
				_lista.Add(_ProdutoVO)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
			If rDados IsNot Nothing Then
				rDados.Close()
			End If
		End Try
		Return _lista
	End Function

	''' <summary>
	''' Saves the new price through _salvarPrecoProduto, which writes and logs only if the price
	''' differs from the stored one, and then calls IBicoDAL's _alterarPrecoBico for the product.
	''' There is no permission check and no TransactionScope around the two steps.
	''' </summary>
	Public Sub AtualizarPrecoDoProduto(ByVal CdPessoaUsuaria As Int32,
																		 ByVal CdProduto As Int32,
																		 ByVal VlPreco As Decimal,
																		 ByVal CdUsuario As Int32)
		Dim pBicoDAL As IBicoDAL = FabricaDeDados.FabricarBicoDAL()
		Try
			BDados.AbrirConexao()

			_salvarPrecoProduto(CdPessoaUsuaria,
												 CdProduto,
												 VlPreco,
												 CdUsuario)

			' Runs whether or not the price actually changed, so the DAL is asked to update the
			' bico price on every call.
			pBicoDAL._alterarPrecoBico(BDados,
																 CdPessoaUsuaria,
																 CdProduto)
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try

	End Sub

	''' <summary>
	''' The whole calculation is left to the DAL; this layer adds only connection handling, with no
	''' permission check and no return value.
	''' </summary>
	Public Sub CalcularVendaMediaDeProdutosNoPeriodo(ByVal CdPessoaUsuaria As Int32,
																				 ByVal DtInicial As DateTime,
																				 ByVal DtFinal As DateTime)

		Dim pProdutoDAL As IProdutoDAL = FabricaDeDados.FabricarProdutoDAL()
		Try
			BDados.AbrirConexao()

			pProdutoDAL._calcularVendaMediaDeProdutosNoPeriodo(BDados,
																											CdPessoaUsuaria,
																											DtInicial,
																											DtFinal)
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Returns the prices the DAL's _precoNegociadoProduto computes for this product, sale type,
	''' client group, client and CdAbastecimento. The VO is created before the query, so when no row
	''' comes back the caller gets it with its constructor's values rather than Nothing.
	''' </summary>
	Public Function PrecoNegociadoProduto(ByVal CdPessoaUsuaria As Int32,
												 ByVal CdProduto As Int32,
												 ByVal CdTipoVenda As Int32,
												 ByVal CdGrupoCliente As Int32,
												 ByVal CdCliente As Int32,
												 ByVal CdAbastecimento As Int32,
												 ByVal IcExigirIdentificacaoDoClienteNoAbastecimento As Boolean) As PrecoNegociadoVO

		Dim pProdutoDAL As IProdutoDAL = FabricaDeDados.FabricarProdutoDAL()
		Dim rDados As Common.DbDataReader = Nothing
		Dim _PrecoNegociadoVO As New PrecoNegociadoVO
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Consultar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar a Tabela Produto")
			End If
			rDados = pProdutoDAL._precoNegociadoProduto(BDados,
																								 CdPessoaUsuaria,
																								 CdProduto,
																								 CdTipoVenda,
																								 CdGrupoCliente,
																								 CdCliente,
																								 CdAbastecimento,
																								 IcExigirIdentificacaoDoClienteNoAbastecimento)

			' Only the first row is used, and each NULL price among the seven columns becomes 0.
			If rDados.Read Then

				With _PrecoNegociadoVO

					If rDados("Vl_Preco") IsNot DBNull.Value Then
						.VlPreco = CType(rDados("Vl_Preco"), Decimal)
					Else
						.VlPreco = 0
					End If
					If rDados("Vl_PrecoBico") IsNot DBNull.Value Then
						.VlPrecoBico = CType(rDados("Vl_PrecoBico"), Decimal)
					Else
						.VlPrecoBico = 0
					End If
					If rDados("Vl_PrecoTipoVenda1") IsNot DBNull.Value Then
						.VlPrecoTipoVenda1 = CType(rDados("Vl_PrecoTipoVenda1"), Decimal)
					Else
						.VlPrecoTipoVenda1 = 0
					End If
					If rDados("Vl_PrecoTipoVenda2") IsNot DBNull.Value Then
						.VlPrecoTipoVenda2 = CType(rDados("Vl_PrecoTipoVenda2"), Decimal)
					Else
						.VlPrecoTipoVenda2 = 0
					End If
					If rDados("Vl_PrecoTipoVenda3") IsNot DBNull.Value Then
						.VlPrecoTipoVenda3 = CType(rDados("Vl_PrecoTipoVenda3"), Decimal)
					Else
						.VlPrecoTipoVenda3 = 0
					End If
					If rDados("Vl_PrecoTipoVenda4") IsNot DBNull.Value Then
						.VlPrecoTipoVenda4 = CType(rDados("Vl_PrecoTipoVenda4"), Decimal)
					Else
						.VlPrecoTipoVenda4 = 0
					End If
					If rDados("Vl_PrecoTipoVenda5") IsNot DBNull.Value Then
						.VlPrecoTipoVenda5 = CType(rDados("Vl_PrecoTipoVenda5"), Decimal)
					Else
						.VlPrecoTipoVenda5 = 0
					End If
				End With

			End If
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
			If rDados IsNot Nothing Then
				rDados.Close()
			End If
		End Try
		Return _PrecoNegociadoVO
	End Function

	''' <summary>
	''' Maps each row of the DAL's _consultarGestaoEstoque into a GestaoEstoqueVO under the
	''' Consultar permission. The date range, supplier and suggestion-day count are only passed
	''' through to the DAL.
	''' </summary>
	Public Function ConsultarGestaoEstoque(ByVal CdPessoaUsuaria As Int32,
												 ByVal CdGrupoProduto As Int32,
												 ByVal CdFornecedor As Int32,
												 ByVal DtInicial As DateTime,
												 ByVal DtFinal As DateTime,
												 ByVal QtDiasSugestaoDeCompra As Int32,
												 ByVal IcAtivo As Int32) As List(Of Comum.VO.GestaoEstoqueVO)

		Dim pProdutoDAL As IProdutoDAL = FabricaDeDados.FabricarProdutoDAL()
		Dim rDados As Common.DbDataReader = Nothing
		Dim _lista As New List(Of Comum.VO.GestaoEstoqueVO)
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Consultar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar a Tabela Produto")
			End If
			rDados = pProdutoDAL._consultarGestaoEstoque(BDados,
																								 CdPessoaUsuaria,
																								 CdGrupoProduto,
																								 CdFornecedor,
																								 DtInicial,
																								 DtFinal,
																								 QtDiasSugestaoDeCompra,
																								 IcAtivo)

			While rDados.Read

				Dim _GestaoEstoqueVO As New Comum.VO.GestaoEstoqueVO
				With _GestaoEstoqueVO

					' Every quantity and cost below is read as Decimal with NULL as 0, and the
					' text columns with NULL as String.Empty.
					If rDados("Ds_Comprar") IsNot DBNull.Value Then
						.DsComprar = CType(rDados("Ds_Comprar"), String)
					Else
						.DsComprar = String.Empty
					End If
					If rDados("Nm_GrupoProduto") IsNot DBNull.Value Then
						.NmGrupoProduto = CType(rDados("Nm_GrupoProduto"), String)
					Else
						.NmGrupoProduto = String.Empty
					End If
					If rDados("Cd_Produto") IsNot DBNull.Value Then
						.CdProduto = CType(rDados("Cd_Produto"), Int32)
					Else
						.CdProduto = 0
					End If
					If rDados("Nm_Produto") IsNot DBNull.Value Then
						.NmProduto = CType(rDados("Nm_Produto"), String)
					Else
						.NmProduto = String.Empty
					End If

					If rDados("Qt_VendaDia") IsNot DBNull.Value Then
						.QtVendaDia = CType(rDados("Qt_VendaDia"), Decimal)
					Else
						.QtVendaDia = 0
					End If
					If rDados("Qt_VendaPeriodo") IsNot DBNull.Value Then
						.QtVendaPeriodo = CType(rDados("Qt_VendaPeriodo"), Decimal)
					Else
						.QtVendaPeriodo = 0
					End If
					If rDados("Qt_Estoque") IsNot DBNull.Value Then
						.QtEstoque = CType(rDados("Qt_Estoque"), Decimal)
					Else
						.QtEstoque = 0
					End If

					If rDados("Qt_SugestaoDeCompra") IsNot DBNull.Value Then
						.QtSugestaoDeCompra = CType(rDados("Qt_SugestaoDeCompra"), Decimal)
					Else
						.QtSugestaoDeCompra = 0
					End If

					If rDados("Qt_EstoqueDiasVenda") IsNot DBNull.Value Then
						.QtEstoqueDiasVenda = CType(rDados("Qt_EstoqueDiasVenda"), Decimal)
					Else
						.QtEstoqueDiasVenda = 0
					End If

					If rDados("Qt_EstoqueAMais") IsNot DBNull.Value Then
						.QtEstoqueAMais = CType(rDados("Qt_EstoqueAMais"), Decimal)
					Else
						.QtEstoqueAMais = 0
					End If

					If rDados("Vl_CustoMedio") IsNot DBNull.Value Then
						.VlCustoMedio = CType(rDados("Vl_CustoMedio"), Decimal)
					Else
						.VlCustoMedio = 0
					End If

					If rDados("Vl_UltimoCusto") IsNot DBNull.Value Then
						.VlUltimoCusto = CType(rDados("Vl_UltimoCusto"), Decimal)
					Else
						.VlUltimoCusto = 0
					End If

				End With
				_lista.Add(_GestaoEstoqueVO)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
			If rDados IsNot Nothing Then
				rDados.Close()
			End If
		End Try
		Return _lista
	End Function

	''' <summary>
	''' Builds one text line per product returned by Consultar, with fields joined by '#', and
	''' writes all lines to a new timestamped file under DsCaminho. A typical line is 'P#15' padded
	''' to 22 characters, then '#' with the name padded to 50, '#' with the unit padded to 20,
	''' '#000000580' for a price of 5.799 and, when IcIcluirEstoque is True, '#000012' for a stock
	''' of 12. It returns True boxed as Object, since no return type is declared. Any failure is
	''' rethrown, so False never reaches the caller.
	''' </summary>
	Public Function ExportacaoDoProdutoParaSistemaInforLub(ByVal DsCaminho As String, IcIcluirEstoque As Boolean)
		Dim _ProdutosExportacao As List(Of ProdutoBO)

		Dim _MensagemRetaguarda As New System.Text.StringBuilder
		Dim IcSucesso As Boolean = False
		Dim _qtdLinha As Int32
		Dim _qtdLinhaGravada As Int32
		Try
			' Consultar opens and closes its own connection and checks the permission, so this
			' method needs no connection of its own. The four empty positions leave CdProduto,
			' CdGrupoProduto, CdCodBarras and NmProduto at their defaults, and the numbers set
			' NoTipo 1, FlVendBomba 0 and IcAtivo 1.
			_ProdutosExportacao = Me.Consultar(Contexto.CdPessoaUsuaria, , , , , 1, 0, 1)
			_qtdLinha = _ProdutosExportacao.Count
			For Each objProduto In _ProdutosExportacao
				_qtdLinhaGravada = _qtdLinhaGravada + 1

				'CdProduto 20
				If objProduto.CdProduto <> 0 Then
					' A nonzero code gets the 'P#' marker. A zero code gets 20 blanks with no
					' marker and no '#', so that line's first field is 20 characters long instead
					' of 22.
					_MensagemRetaguarda.Append("P#").Append(objProduto.CdProduto.ToString.PadRight(20, " "))
				Else
					_MensagemRetaguarda.Append(String.Empty.PadRight(20))
				End If

				'NmProduto 50
				If objProduto.NmProduto IsNot Nothing Then
					' PadRight only pads: a name longer than 50 characters is written whole, which
					' shifts every later field on that line.
					_MensagemRetaguarda.Append("#").Append(objProduto.NmProduto.PadRight(50))
				Else
					_MensagemRetaguarda.Append(String.Empty.PadRight(50, " "))
				End If

				'CdUnidade 20
				If objProduto.CdUnidade IsNot Nothing Then
					_MensagemRetaguarda.Append("#").Append(objProduto.CdUnidade.PadRight(20))
				Else
					_MensagemRetaguarda.Append(String.Empty.PadRight(20))
				End If

				'VlPreco 9
				Dim VlPreco As Int32
				If objProduto.VlPreco <> 0 Then
					' The Double price times 100 goes into an Int32, and Visual Basic rounds that
					' conversion to the nearest integer with halves going to even: 5.799 gives
					' 579.9 and then 580, written as '000000580'.
					VlPreco = objProduto.VlPreco * 100
					_MensagemRetaguarda.Append("#").Append(VlPreco.ToString.PadLeft(9, "0"))
				Else
					' A zero price still writes the '#' and nine zeros, so the price field is
					' present on every line.
					_MensagemRetaguarda.Append("#").Append(String.Empty.PadLeft(9, "0"))
				End If

				'Estoque 6
				Dim Estoque As Int32
				' The stock field is written only when IcIcluirEstoque is True; otherwise lines
				' end after the price, and the file name gets the P suffix instead of T.
				If IcIcluirEstoque = True Then
					If objProduto.QtEstoque <> 0 Then
						' Stock is rounded like the price but without scaling: 12.4 and 12.5 both
						' give 12 and 13.5 gives 14. A negative stock puts the minus sign inside
						' the zero padding, so -3 becomes '0000-3'.
						Estoque = objProduto.QtEstoque
						_MensagemRetaguarda.Append("#").Append(Estoque.ToString.PadLeft(6, "0"))
					Else
						_MensagemRetaguarda.Append("#").Append(String.Empty.PadLeft(6, "0"))
					End If
				End If

				' No line break after the last product; the WriteLine in _gravaArquivoTexto adds
				' the one trailing newline.
				If _qtdLinhaGravada < _qtdLinha Then
					_MensagemRetaguarda.AppendLine()
				End If
				' Raised after each line is appended to the builder; the file itself is written
				' only after the loop ends.
				RaiseEvent DsAndamentoExportacao(_qtdLinha, _qtdLinhaGravada)
			Next
			If IcIcluirEstoque = True Then
				_gravaArquivoTexto(DsCaminho, _MensagemRetaguarda.ToString, True)
			Else
				_gravaArquivoTexto(DsCaminho, _MensagemRetaguarda.ToString, False)
			End If
			IcSucesso = True
		Catch ex As Exception
			Throw ex
		End Try
		Return IcSucesso
	End Function

	''' <summary>
	''' Returns an empty string when the sale is allowed, otherwise one or more Portuguese messages
	''' joined by vbNewLine. A product is refused when the DAL's NoPermitido is 0, or when it is 2
	''' with quantity control and a balance of 0. It is reported short of balance when it is 2 with
	''' control and the quantity strictly exceeds the balance. Any other NoPermitido value adds no
	''' message.
	''' </summary>
	Public Function VereficarSeEPermitidoVendaDoItem(ByVal CdPessoaUsuaria As Int32,
																									 ByVal CdCliente As Int32,
																									 ByVal IdEmpenho As String,
																									 ByVal CdVeiculo As String,
																									 ByVal CdCentroDeCustoCliente As Int32,
																									 ByVal CdProduto As Int32,
																									 ByVal QtUnidade As Decimal,
																									 ByVal ListAbastecimentoVenderBO As List(Of AbastecimentoBO)) As String
		Dim ItemVendaTemRestricaoVO As ItemVendaTemRestricaoVO
		Dim RestricoesEncontradas As String = String.Empty

		Dim QtTotalCombustivel As Decimal = 0
		Dim counter As Decimal = 0
		Dim QtTotalRegistro As Decimal = 0
		Dim CdProdCorrente As Int32 = 0

		Dim ProdutoAbastecimentoVO As ProdutoAbastecimentoVO
		Dim RestricoesProdutosEncontradas As String = String.Empty

		Try
			BDados.AbrirConexao()
			' With a non-empty dispense list, the checks use the litres totalled per product from
			' that list; the CdProduto and QtUnidade arguments are only used by the Else branch,
			' when the list is Nothing or empty.
			If ListAbastecimentoVenderBO IsNot Nothing AndAlso ListAbastecimentoVenderBO.Count > 0 Then


				' This is the caller's list itself, not a copy, so the Sort below reorders the
				' caller's AbastecimentoBO list in place.
				Dim ListAbastecimentoVenderBO_Agrupado = ListAbastecimentoVenderBO
				Dim List_Produto_Agrupado As New ArrayList

				' Sorting by CdProduto in descending order puts dispenses of the same product next
				' to each other, which the single pass below relies on to total each product
				' exactly once.
				ListAbastecimentoVenderBO_Agrupado.Sort(Function(Abast1, Abast2) Abast2.CdProduto.CompareTo(Abast1.CdProduto))

				' counter and QtTotalRegistro only count items; comparing them is how the loop
				' knows it has reached the last element, which must flush the open group.
				QtTotalRegistro = ListAbastecimentoVenderBO_Agrupado.Count

				For Each Abast As AbastecimentoBO In ListAbastecimentoVenderBO_Agrupado
					counter += 1

					' Last element, same product as the open group: add its litres and emit the
					' group. Trace for products 7, 7 and 3 with 10, 5 and 8 litres after sorting:
					' item 1 opens group 7 with 10, item 2 brings it to 15, and item 3 is last
					' with a different product, so the ElseIf emits (7, 15) and then (3, 8).
					If counter = QtTotalRegistro AndAlso CdProdCorrente = Abast.CdProduto Then
						CdProdCorrente = Abast.CdProduto
						' Each dispense is rounded to three decimal places with Math.Round's
						' default rule, which sends exact halves to the even digit, before it is
						' added to the running total.
						QtTotalCombustivel += Math.Round(Abast.QtLitros, 3)
						List_Produto_Agrupado.Add(New ProdutoAbastecimentoVO(CdProdCorrente, QtTotalCombustivel))

					ElseIf counter = QtTotalRegistro Then

						' CdProdCorrente 0 means no group is open yet, which is the case for a
						' one-item list: nothing is flushed, and that single item becomes its own
						' group with its own litres.
						If CdProdCorrente <> 0 Then
							List_Produto_Agrupado.Add(New ProdutoAbastecimentoVO(CdProdCorrente, QtTotalCombustivel))
							QtTotalCombustivel = 0
						End If
						CdProdCorrente = Abast.CdProduto
						QtTotalCombustivel += Math.Round(Abast.QtLitros, 3)
						List_Produto_Agrupado.Add(New ProdutoAbastecimentoVO(CdProdCorrente, QtTotalCombustivel))

					Else
						' Not the last element: keep adding while the product matches the open
						' group, or open the first group when none is open yet.
						If CdProdCorrente = 0 OrElse CdProdCorrente = Abast.CdProduto Then
							CdProdCorrente = Abast.CdProduto
							QtTotalCombustivel += Math.Round(Abast.QtLitros, 3)
						Else
							' A different product: emit the finished group, then restart the total
							' with this item's litres under the new product code.
							List_Produto_Agrupado.Add(New ProdutoAbastecimentoVO(CdProdCorrente, QtTotalCombustivel))
							QtTotalCombustivel = 0
							CdProdCorrente = Abast.CdProduto
							QtTotalCombustivel += Math.Round(Abast.QtLitros, 3)
						End If
					End If
				Next

				' Each product total is checked separately through
				' _vereficarSeEPermitidoVendaDoItem, so the result holds one line per product that
				' fails; two failing products give two lines separated by vbNewLine.
				For Each item In List_Produto_Agrupado
					ItemVendaTemRestricaoVO = _vereficarSeEPermitidoVendaDoItem(BDados,
																																				 CdPessoaUsuaria,
																																				 CdCliente,
																																				 DirectCast(item, ProdutoAbastecimentoVO).CdProduto,
																																				 IdEmpenho,
																																				 CdVeiculo,
																																				 CdCentroDeCustoCliente)
					If ItemVendaTemRestricaoVO IsNot Nothing Then
						' NoPermitido 0 is a refusal outright, whatever the quantity control and
						' balance say.
						If (ItemVendaTemRestricaoVO.NoPermitido = 0) Then
							If RestricoesProdutosEncontradas = String.Empty Then
								RestricoesProdutosEncontradas = RestricoesProdutosEncontradas + ("O cliente de código : " & CdCliente.ToString & " não tem permissão de venda para o produto de código : " & DirectCast(item, ProdutoAbastecimentoVO).CdProduto.ToString)
							Else
								RestricoesProdutosEncontradas = RestricoesProdutosEncontradas + (vbNewLine + "O cliente de código : " & CdCliente.ToString & " não tem permissão de venda para o produto de código : " & DirectCast(item, ProdutoAbastecimentoVO).CdProduto.ToString)
							End If
						Else
							' NoPermitido 2 with IcControlarQuantidade True and a balance of
							' exactly 0 is also a refusal, with the same wording as NoPermitido 0.
							If (ItemVendaTemRestricaoVO.NoPermitido = 2) AndAlso (ItemVendaTemRestricaoVO.IcControlarQuantidade = True) AndAlso (ItemVendaTemRestricaoVO.QtUnidadeDisponivel = 0) Then
								If RestricoesProdutosEncontradas = String.Empty Then
									RestricoesProdutosEncontradas = RestricoesProdutosEncontradas + ("O cliente de código : " & CdCliente.ToString & " não tem permissão de venda para o produto de código : " & DirectCast(item, ProdutoAbastecimentoVO).CdProduto.ToString)
								Else
									RestricoesProdutosEncontradas = RestricoesProdutosEncontradas + (vbNewLine + "O cliente de código : " & CdCliente.ToString & " não tem permissão de venda para o produto de código : " & DirectCast(item, ProdutoAbastecimentoVO).CdProduto.ToString)
								End If
							Else
								' Otherwise, under quantity control, the grouped litres are
								' compared with the balance: 15 litres against a balance of 12
								' reports a shortfall quoting 12 Litros, while 12 against 12
								' passes because the test is strictly greater than.
								If (ItemVendaTemRestricaoVO.NoPermitido = 2) AndAlso (ItemVendaTemRestricaoVO.IcControlarQuantidade = True) AndAlso (DirectCast(item, ProdutoAbastecimentoVO).QtLitros > ItemVendaTemRestricaoVO.QtUnidadeDisponivel) Then
									If RestricoesProdutosEncontradas = String.Empty Then
										RestricoesProdutosEncontradas = RestricoesProdutosEncontradas + ("O cliente de código : " & CdCliente.ToString & " não tem saldo para o produto de código : " & DirectCast(item, ProdutoAbastecimentoVO).CdProduto.ToString & ", o saldo dele é de : " & ItemVendaTemRestricaoVO.QtUnidadeDisponivel & " Litros")
									Else
										RestricoesProdutosEncontradas = RestricoesProdutosEncontradas + (vbNewLine + "O cliente de código : " & CdCliente.ToString & " não tem saldo para o produto de código : " & DirectCast(item, ProdutoAbastecimentoVO).CdProduto.ToString & ", o saldo dele é de : " & ItemVendaTemRestricaoVO.QtUnidadeDisponivel & " Litros")
									End If
								End If
							End If
						End If
					End If
				Next

				' The return happens inside Try, so Finally still closes the connection before the
				' caller receives the string.
				Return RestricoesProdutosEncontradas

			Else
				' No dispenses to group: the single CdProduto and QtUnidade are checked with the
				' same three rules.
				ItemVendaTemRestricaoVO = _vereficarSeEPermitidoVendaDoItem(BDados,
																																				 CdPessoaUsuaria,
																																				 CdCliente,
																																				 CdProduto,
																																				 IdEmpenho,
																																				 CdVeiculo,
																																				 CdCentroDeCustoCliente)
				If ItemVendaTemRestricaoVO IsNot Nothing Then
					If (ItemVendaTemRestricaoVO.NoPermitido = 0) Then
						If RestricoesEncontradas = String.Empty Then
							RestricoesEncontradas = RestricoesEncontradas + ("O cliente de código : " & CdCliente.ToString & " não tem permissão de venda para o produto de código : " & CdProduto.ToString)
						Else
							RestricoesEncontradas = RestricoesEncontradas + (vbNewLine + "O cliente de código : " & CdCliente.ToString & " não tem permissão de venda para o produto de código : " & CdProduto.ToString)
						End If
					Else
						If (ItemVendaTemRestricaoVO.NoPermitido = 2) AndAlso (ItemVendaTemRestricaoVO.IcControlarQuantidade = True) AndAlso (ItemVendaTemRestricaoVO.QtUnidadeDisponivel = 0) Then
							If RestricoesEncontradas = String.Empty Then
								RestricoesEncontradas = RestricoesEncontradas + ("O cliente de código : " & CdCliente.ToString & " não tem permissão de venda para o produto de código : " & CdProduto.ToString)
							Else
								RestricoesEncontradas = RestricoesEncontradas + (vbNewLine + "O cliente de código : " & CdCliente.ToString & " não tem permissão de venda para o produto de código : " & CdProduto.ToString)
							End If
						Else
							' QtUnidade must strictly exceed the balance to be reported: 3 against
							' a balance of 3 passes, while 3.5 against 3 is reported with the
							' balance in the message.
							If (ItemVendaTemRestricaoVO.NoPermitido = 2) AndAlso (ItemVendaTemRestricaoVO.IcControlarQuantidade = True) AndAlso (QtUnidade > ItemVendaTemRestricaoVO.QtUnidadeDisponivel) Then
								If RestricoesEncontradas = String.Empty Then
									RestricoesEncontradas = RestricoesEncontradas + ("O cliente de código : " & CdCliente.ToString & " não tem saldo para comprar o produto de código :" & CdProduto.ToString & " ,o saldo dele é de : " & ItemVendaTemRestricaoVO.QtUnidadeDisponivel.ToString)
								Else
									RestricoesEncontradas = RestricoesEncontradas + ("O cliente de código : " & CdCliente.ToString & " não tem saldo para comprar o produto de código :" & CdProduto.ToString & " ,o saldo dele é de : " & ItemVendaTemRestricaoVO.QtUnidadeDisponivel.ToString)
								End If
							End If
						End If
					End If
				End If
				' Empty unless one of the three rules matched, which includes every NoPermitido
				' value other than 0 and 2.
				Return RestricoesEncontradas
			End If

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try

	End Function

	''' <summary>
	''' Calls _salvar again on every bar code already stored for the product, inside an opened
	''' connection. It adds no new code, and like the other EAN13, InsumoProducao and integration
	''' wrappers here it makes no _acessoPermitido call of its own.
	''' </summary>
	Public Sub SalvarEAN13(ByVal CdPessoaUsuaria As Int32,
												 ByVal CdProduto As Int32)

		Dim EAN13BOLista As New List(Of EAN13BO)

		Try
			BDados.AbrirConexao()

			_salvarEAN13(CdPessoaUsuaria,
									 CdProduto)

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub
	''' <summary>
	''' Saves one bar code for the product and returns the EAN13BO that was saved; whether _salvar
	''' inserts or updates is decided inside EAN13BO.
	''' </summary>
	Public Function SalvarEAN13(ByVal CdPessoaUsuaria As Int32,
													 ByVal CdProduto As Int32,
													 ByVal CdCodBarras As String) As EAN13BO

		Try
			BDados.AbrirConexao()

			Return _salvarEAN13(CdPessoaUsuaria,
												 CdProduto,
												 CdCodBarras)

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function
	''' <summary>
	''' Wrapper that opens the connection around deleting a single bar code through _excluirEAN13.
	''' </summary>
	Public Sub ExcluirEAN13(ByVal CdPessoaUsuaria As Int32,
													 ByVal CdProduto As Int32,
													 ByVal CdCodBarras As String)
		Try
			BDados.AbrirConexao()

			_excluirEAN13(CdPessoaUsuaria,
													 CdProduto,
													 CdCodBarras)

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub
	''' <summary>
	''' Deletes every bar code of the product one row at a time, with no transaction around the
	''' loop, so a failure part-way leaves the earlier rows deleted.
	''' </summary>
	Public Sub ExcluirEAN13(ByVal CdPessoaUsuaria As Int32,
													 ByVal CdProduto As Int32)
		Try
			BDados.AbrirConexao()

			_excluirEAN13(CdPessoaUsuaria,
													 CdProduto)

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub
	''' <summary>
	''' Returns an EAN13BO even when the code is not found; _obterEAN13 holds the guard and the
	''' not-found behaviour.
	''' </summary>
	Public Function ObterEAN13(ByVal CdPessoaUsuaria As Int32,
												ByVal CdProduto As Int32,ByVal CdCodBarras As String) As EAN13BO

		Try
			BDados.AbrirConexao()

			Return _obterEAN13(CdPessoaUsuaria,
													 CdProduto,
													 CdCodBarras)


		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function
	''' <summary>
	''' Lists the product's bar codes; both codes must be nonzero or _consultarEAN13 throws before
	''' any query runs.
	''' </summary>
	Public Function ConsultarEAN13(ByVal CdPessoaUsuaria As Int32,
												ByVal CdProduto As Int32) As List(Of EAN13BO)

		Try
			BDados.AbrirConexao()

			Return _consultarEAN13(CdPessoaUsuaria,
													 CdProduto)

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function
	''' <summary>
	''' Calls _salvar again on each InsumoProducao row already stored for the product; like the
	''' EAN13 version, it creates no row.
	''' </summary>
	Public Sub SalvarInsumoProducao(ByVal CdPessoaUsuaria As Int32,
												 ByVal CdProduto As Int32)
		Dim InsumoProducaoBOLista As List(Of InsumoProducaoBO)
		Try
			BDados.AbrirConexao()

			_salvarInsumoProducao(CdPessoaUsuaria,
													 CdProduto)

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub
	''' <summary>
	''' Saves one InsumoProducao row linking the product to CdProdutoInsumo with QtUnidade, and
	''' returns the BO that was saved.
	''' </summary>
	Public Function SalvarInsumoProducao(ByVal CdPessoaUsuaria As Int32,
													 ByVal CdProduto As Int32,
													 ByVal CdProdutoInsumo As Int32,
													 ByVal QtUnidade As Decimal) As InsumoProducaoBO

		Try
			BDados.AbrirConexao()

			Return _salvarInsumoProducao(CdPessoaUsuaria,
												 CdProduto,
												 CdProdutoInsumo,
												 QtUnidade)

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function
	''' <summary>
	''' Wrapper that opens the connection around deleting one InsumoProducao row, which is loaded
	''' before being deleted.
	''' </summary>
	Public Sub ExcluirInsumoProducao(ByVal CdPessoaUsuaria As Int32,
													 ByVal CdProduto As Int32,
													 ByVal CdProdutoInsumo As Int32)
		Try
			BDados.AbrirConexao()

			_excluirInsumoProducao(CdPessoaUsuaria,
													 CdProduto,
													 CdProdutoInsumo)

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub
	''' <summary>
	''' Deletes every InsumoProducao row of the product one at a time, with no transaction around
	''' the loop.
	''' </summary>
	Public Sub ExcluirInsumoProducao(ByVal CdPessoaUsuaria As Int32,
													 ByVal CdProduto As Int32)
		Try
			BDados.AbrirConexao()

			_excluirInsumoProducao(CdPessoaUsuaria,
													 CdProduto)

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub
	''' <summary>
	''' Opens the connection, although _obterInsumoProducao also calls AbrirConexao and
	''' FecharConexao itself.
	''' </summary>
	Public Function ObterInsumoProducao(ByVal CdPessoaUsuaria As Int32,
												ByVal CdProduto As Int32,ByVal CdProdutoInsumo As Int32) As InsumoProducaoBO

		Try
			BDados.AbrirConexao()

			Return _obterInsumoProducao(CdPessoaUsuaria,
													 CdProduto,
													 CdProdutoInsumo)


		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function
	''' <summary>
	''' Lists the product's InsumoProducao rows on an open connection; the list is empty when none
	''' exist.
	''' </summary>
	Public Function ConsultarInsumoProducao(ByVal CdPessoaUsuaria As Int32,
												ByVal CdProduto As Int32) As List(Of InsumoProducaoBO)

		Try
			BDados.AbrirConexao()

			Return _consultarInsumoProducao(CdPessoaUsuaria,
													 CdProduto)

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function
	''' <summary>
	''' Saves the link between the product and CdProdutoIntegracao without any range test, unlike
	''' Incluir and Alterar, which skip values of 0 or less.
	''' </summary>
	Public Sub SalvarProdutoIntegracao(ByVal CdPessoaUsuaria As Int32,
														 ByVal CdProduto As Int32,
														 ByVal CdProdutoIntegracao As Int32)
		Try
			BDados.AbrirConexao()

			_salvarProdutoIntegracao(CdPessoaUsuaria,
												 CdProduto,
												 CdProdutoIntegracao)

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub
	''' <summary>
	''' Removes the product's integration link by loading it and deleting it through
	''' _excluirProdutoIntegracao.
	''' </summary>
	Public Sub ExcluirProducaoIntegracao(ByVal CdPessoaUsuaria As Int32,
														 ByVal CdProduto As Int32)
		Try
			BDados.AbrirConexao()

			_excluirProdutoIntegracao(CdPessoaUsuaria,
												 CdProduto)

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub
	''' <summary>
	''' Returns Nothing when the product has no integration link; the permission check happens
	''' inside _obterProdutoIntegracao.
	''' </summary>
	Public Function ObterProdutoIntegracao(ByVal CdPessoaUsuaria As Int32,
												ByVal CdProduto As Int32) As ProdutoIntegracaoBO

		Try
			BDados.AbrirConexao()

			Return _obterProdutoIntegracao(CdPessoaUsuaria,
													 CdProduto)


		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function
	''' <summary>
	''' Uses the caller's connection as it is; ObterPrecoDoProduto is the wrapper that opens and
	''' closes it.
	''' </summary>
	Friend Function _obterPrecoDoProduto(ByVal CdPessoaUsuaria As Int32,
																	 ByVal CdProduto As Int32) As Decimal

		Dim pProdutoDAL As IProdutoDAL = FabricaDeDados.FabricarProdutoDAL()

		Return pProdutoDAL._obterPrecoDoProduto(BDados,
																			 CdPessoaUsuaria,
																			 CdProduto)
	End Function
	''' <summary>
	''' Same as _obterPrecoDoProduto but with CdBico as the key; ObterPrecoDoProdutoDoBico is the
	''' wrapper that manages the connection.
	''' </summary>
	Friend Function _obterPrecoDoProdutoDoBico(ByVal CdPessoaUsuaria As Int32,
																						ByVal CdBico As Int32) As Decimal

		Dim pProdutoDAL As IProdutoDAL = FabricaDeDados.FabricarProdutoDAL()

		Return pProdutoDAL._obterPrecoDoProdutoDoBico(BDados,
																			 CdPessoaUsuaria,
																			 CdBico)
	End Function
	''' <summary>
	''' Loads the product's bar codes and calls _salvar on each after rebinding it to this BDados.
	''' An empty list does nothing, and a zero key throws inside _consultarEAN13.
	''' </summary>
	Friend Sub _salvarEAN13(ByVal CdPessoaUsuaria As Int32,
												 ByVal CdProduto As Int32)

		Dim EAN13BOLista As List(Of EAN13BO)
		EAN13BOLista = _consultarEAN13(CdPessoaUsuaria,
																		CdProduto)
		For Each objEAN13BO As EAN13BO In EAN13BOLista
			With objEAN13BO
				.DefinirBDados(BDados)
				._salvar()
			End With
		Next

	End Sub
	''' <summary>
	''' Builds a new EAN13BO from the three keys and saves it; the fields not set here keep the
	''' values the EAN13BO constructor gives them.
	''' </summary>
	Friend Function _salvarEAN13(ByVal CdPessoaUsuaria As Int32,
													 ByVal CdProduto As Int32,
													 ByVal CdCodBarras As String) As EAN13BO

		Dim EAN13BO As New EAN13BO(BDados)

		With EAN13BO
			.CdPessoaUsuaria = CdPessoaUsuaria
			.CdProduto = CdProduto
			.CdCodBarras = CdCodBarras
			._salvar()
		End With
		Return EAN13BO
	End Function
	''' <summary>
	''' _consultar loads the stored row into the BO before _excluir, so the delete runs on the BO as
	''' read from the table rather than on one holding only the three keys.
	''' </summary>
	Friend Sub _excluirEAN13(ByVal CdPessoaUsuaria As Int32,
													 ByVal CdProduto As Int32,
													 ByVal CdCodBarras As String)


		Dim EAN13BO As New EAN13BO(BDados)

		With EAN13BO
			.CdPessoaUsuaria = CdPessoaUsuaria
			.CdProduto = CdProduto
			.CdCodBarras = CdCodBarras
			._consultar()
			._excluir()
		End With
	End Sub
	''' <summary>
	''' Each listed EAN13BO is rebound, reloaded with _consultar and then deleted, the same per-row
	''' sequence as the three-key overload.
	''' </summary>
	Friend Sub _excluirEAN13(ByVal CdPessoaUsuaria As Int32,
													 ByVal CdProduto As Int32)

		Dim EAN13BOLista As List(Of EAN13BO)
		EAN13BOLista = _consultarEAN13(CdPessoaUsuaria,
																		CdProduto)
		For Each objEAN13BO As EAN13BO In EAN13BOLista
			With objEAN13BO
				.DefinirBDados(BDados)
				._consultar()
				._excluir()
			End With
		Next

	End Sub
	''' <summary>
	''' Uses Or, so any single zero or empty key throws; for example, a CdProduto of 0 throws even
	''' when the other two keys are filled. When no row matches, it still returns the EAN13BO
	''' created at the start, carrying its constructor's values, not Nothing.
	''' </summary>
	Friend Function _obterEAN13(ByVal CdPessoaUsuaria As Int32,
												ByVal CdProduto As Int32,ByVal CdCodBarras As String) As EAN13BO

		Dim EAN13DAL As IEAN13DAL = FabricaDeDados.FabricarEAN13DAL()
		Dim rDados As Common.DbDataReader = Nothing
		Dim _EAN13BO As New EAN13BO(BDados)

		If (CdPessoaUsuaria = 0 Or CdProduto = 0 Or CdCodBarras = String.Empty) Then
			Throw New Exception("Erro na consulta da EAN13, não foi informado o código para pesquisa")
		End If
		Try
			rDados = EAN13DAL._consultar(BDados,
																	CdCodBarras,
																	CdPessoaUsuaria,
																	CdProduto)

			If rDados.Read Then
				With _EAN13BO
					If rDados("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						.CdPessoaUsuaria = CType(rDados("Cd_PessoaUsuaria"), Int32)
					Else
						.CdPessoaUsuaria = 0
					End If
					If rDados("Cd_Produto") IsNot DBNull.Value Then
						.CdProduto = CType(rDados("Cd_Produto"), Int32)
					Else
						.CdProduto = 0
					End If
					If rDados("Cd_CodBarras") IsNot DBNull.Value Then
						.CdCodBarras = CType(rDados("Cd_CodBarras"), String)
					Else
						.CdCodBarras = String.Empty
					End If
					If rDados("Ic_Sincronizado") IsNot DBNull.Value Then
						.IcSincronizado = CType(rDados("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = False
					End If
					If rDados("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = CType(rDados("No_CheckSum"), Int32)
					Else
						.NoCheckSum = 0
					End If

				End With

			End If
		Catch ex As Exception
			Throw ex
		Finally
			If rDados IsNot Nothing Then
				rDados.Close()
			End If
		End Try
		Return _EAN13BO
	End Function

	''' <summary>
	''' Reads every row the EAN13 DAL's _consultar returns for the two keys, called with an empty
	''' bar-code argument. Either key being 0 throws before the DAL is reached, and the caller's
	''' connection is used as it is.
	''' </summary>
	Friend Function _consultarEAN13(ByVal CdPessoaUsuaria As Int32,
												ByVal CdProduto As Int32) As List(Of EAN13BO)


		Dim EAN13DAL As IEAN13DAL = FabricaDeDados.FabricarEAN13DAL()
		Dim rDados As Common.DbDataReader = Nothing
		Dim _consultarEAN13BO As New List(Of EAN13BO)

		If (CdPessoaUsuaria = 0 Or CdProduto = 0) Then
			Throw New Exception("Erro na consulta da EAN13, não foi informado o código para pesquisa")
		End If
		Try
			rDados = EAN13DAL._consultar(BDados,
																	"",
																	CdPessoaUsuaria,
																	CdProduto)

			While rDados.Read
				Dim _item As New EAN13BO(BDados)
				With _item
					If rDados("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						.CdPessoaUsuaria = CType(rDados("Cd_PessoaUsuaria"), Int32)
					Else
						.CdPessoaUsuaria = 0
					End If
					If rDados("Cd_Produto") IsNot DBNull.Value Then
						.CdProduto = CType(rDados("Cd_Produto"), Int32)
					Else
						.CdProduto = 0
					End If
					If rDados("Cd_CodBarras") IsNot DBNull.Value Then
						.CdCodBarras = CType(rDados("Cd_CodBarras"), String)
					Else
						.CdCodBarras = String.Empty
					End If
					If rDados("Ic_Sincronizado") IsNot DBNull.Value Then
						.IcSincronizado = CType(rDados("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = False
					End If
					If rDados("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = CType(rDados("No_CheckSum"), Int32)
					Else
						.NoCheckSum = 0
					End If

				End With
				_consultarEAN13BO.Add(_item)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			If rDados IsNot Nothing Then
				rDados.Close()
			End If
		End Try
		Return _consultarEAN13BO
	End Function
	''' <summary>
	''' Loads the product's InsumoProducao rows and calls _salvar on each after rebinding it to this
	''' BDados; an empty list does nothing.
	''' </summary>
	Friend Sub _salvarInsumoProducao(ByVal CdPessoaUsuaria As Int32,
												 ByVal CdProduto As Int32)

		Dim InsumoProducaoBOLista As List(Of InsumoProducaoBO)
		InsumoProducaoBOLista = _consultarInsumoProducao(CdPessoaUsuaria,
																		CdProduto)
		For Each objInsumoProducaoBO As InsumoProducaoBO In InsumoProducaoBOLista
			With objInsumoProducaoBO
				.DefinirBDados(BDados)
				._salvar()
			End With
		Next

	End Sub
	''' <summary>
	''' Builds a new InsumoProducaoBO from the keys and QtUnidade and saves it; the other fields
	''' keep the constructor's values.
	''' </summary>
	Friend Function _salvarInsumoProducao(ByVal CdPessoaUsuaria As Int32,
													 ByVal CdProduto As Int32,
													 ByVal CdProdutoInsumo As Int32,
													 ByVal QtUnidade As Decimal) As InsumoProducaoBO

		Dim InsumoProducaoBO As New InsumoProducaoBO(BDados)

		With InsumoProducaoBO
			.CdPessoaUsuaria = CdPessoaUsuaria
			.CdProduto = CdProduto
			.CdProdutoInsumo = CdProdutoInsumo
			.QtUnidade = QtUnidade
			._salvar()
		End With
		Return InsumoProducaoBO
	End Function
	''' <summary>
	''' Same load-then-delete sequence as the EAN13 helper: _consultar fills the BO from the table
	''' before _excluir runs.
	''' </summary>
	Friend Sub _excluirInsumoProducao(ByVal CdPessoaUsuaria As Int32,
													 ByVal CdProduto As Int32,
													 ByVal CdProdutoInsumo As Int32)


		Dim InsumoProducaoBO As New InsumoProducaoBO(BDados)

		With InsumoProducaoBO
			.CdPessoaUsuaria = CdPessoaUsuaria
			.CdProduto = CdProduto
			.CdProdutoInsumo = CdProdutoInsumo
			._consultar()
			._excluir()
		End With
	End Sub
	''' <summary>
	''' Lists the product's InsumoProducao rows, then rebinds, reloads and deletes each one in turn
	''' on the caller's connection.
	''' </summary>
	Friend Sub _excluirInsumoProducao(ByVal CdPessoaUsuaria As Int32,
													 ByVal CdProduto As Int32)

		Dim InsumoProducaoBOLista As List(Of InsumoProducaoBO)
		InsumoProducaoBOLista = _consultarInsumoProducao(CdPessoaUsuaria,
																		CdProduto)
		For Each objInsumoProducaoBO As InsumoProducaoBO In InsumoProducaoBOLista
			With objInsumoProducaoBO
				.DefinirBDados(BDados)
				._consultar()
				._excluir()
			End With
		Next

	End Sub
	''' <summary>
	''' Unlike the EAN13 lookup, this guard uses And, so it throws only when all three codes are 0.
	''' This Friend helper opens and closes the connection itself and returns Nothing when no row is
	''' found.
	''' </summary>
	Friend Function _obterInsumoProducao(ByVal CdPessoaUsuaria As Int32,
												ByVal CdProduto As Int32,ByVal CdProdutoInsumo As Int32) As InsumoProducaoBO

		If (CdPessoaUsuaria = 0 And CdProduto = 0 And CdProdutoInsumo = 0) Then
			Throw New Exception("Erro na consulta da InsumoProducao, não foi informado o código para pesquisa")
		End If

		Dim InsumoProducaoDAL As IInsumoProducaoDAL = FabricaDeDados.FabricarInsumoProducaoDAL()
		Dim rDados As Common.DbDataReader = Nothing
		Dim _InsumoProducaoBO As InsumoProducaoBO = Nothing
		Try
			BDados.AbrirConexao()
			rDados = InsumoProducaoDAL._obter(BDados,
																	CdPessoaUsuaria,
																	CdProduto,
																	CdProdutoInsumo)
			If rDados.Read Then

				_InsumoProducaoBO = New InsumoProducaoBO(BDados)
				With _InsumoProducaoBO
					If rDados("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						.CdPessoaUsuaria = CType(rDados("Cd_PessoaUsuaria"), Int32)
					Else
						.CdPessoaUsuaria = 0
					End If
					If rDados("Cd_Produto") IsNot DBNull.Value Then
						.CdProduto = CType(rDados("Cd_Produto"), Int32)
					Else
						.CdProduto = 0
					End If
					If rDados("Cd_ProdutoInsumo") IsNot DBNull.Value Then
						.CdProdutoInsumo = CType(rDados("Cd_ProdutoInsumo"), Int32)
					Else
						.CdProdutoInsumo = 0
					End If
					If rDados("Ic_Sincronizado") IsNot DBNull.Value Then
						.IcSincronizado = CType(rDados("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = False
					End If
					If rDados("Qt_Unidade") IsNot DBNull.Value Then
						.QtUnidade = CType(rDados("Qt_Unidade"), Decimal)
					Else
						.QtUnidade = 0
					End If
					If rDados("Nm_Produto") IsNot DBNull.Value Then
						.NmProduto = CType(rDados("Nm_Produto"), String)
					Else
						.NmProduto = String.Empty
					End If
					If rDados("Nm_ProdutoInsumo") IsNot DBNull.Value Then
						.NmProdutoInsumo = CType(rDados("Nm_ProdutoInsumo"), String)
					Else
						.NmProdutoInsumo = String.Empty
					End If
					If rDados("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = CType(rDados("No_CheckSum"), Int32)
					Else
						.NoCheckSum = 0
					End If

				End With

			End If
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
			If rDados IsNot Nothing Then
				rDados.Close()
			End If
		End Try
		Return _InsumoProducaoBO
	End Function

	''' <summary>
	''' Reads every row the DAL returns for the product with 0 as the CdProdutoInsumo argument,
	''' leaving connection handling to the caller.
	''' </summary>
	Friend Function _consultarInsumoProducao(ByVal CdPessoaUsuaria As Int32,
												ByVal CdProduto As Int32) As List(Of InsumoProducaoBO)

		Dim InsumoProducaoDAL As IInsumoProducaoDAL = FabricaDeDados.FabricarInsumoProducaoDAL()
		Dim rDados As Common.DbDataReader = Nothing
		Dim _consultarInsumoProducaoBO As New List(Of InsumoProducaoBO)
		Try
			rDados = InsumoProducaoDAL._consultar(BDados,
																	CdPessoaUsuaria,
																	CdProduto,
																	0)

			While rDados.Read
				Dim _item As New InsumoProducaoBO(BDados)
				With _item
					If rDados("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						.CdPessoaUsuaria = CType(rDados("Cd_PessoaUsuaria"), Int32)
					Else
						.CdPessoaUsuaria = 0
					End If
					If rDados("Cd_Produto") IsNot DBNull.Value Then
						.CdProduto = CType(rDados("Cd_Produto"), Int32)
					Else
						.CdProduto = 0
					End If
					If rDados("Cd_ProdutoInsumo") IsNot DBNull.Value Then
						.CdProdutoInsumo = CType(rDados("Cd_ProdutoInsumo"), Int32)
					Else
						.CdProdutoInsumo = 0
					End If
					If rDados("Ic_Sincronizado") IsNot DBNull.Value Then
						.IcSincronizado = CType(rDados("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = False
					End If
					If rDados("Qt_Unidade") IsNot DBNull.Value Then
						.QtUnidade = CType(rDados("Qt_Unidade"), Decimal)
					Else
						.QtUnidade = 0
					End If
					If rDados("Nm_Produto") IsNot DBNull.Value Then
						.NmProduto = CType(rDados("Nm_Produto"), String)
					Else
						.NmProduto = String.Empty
					End If
					If rDados("Nm_ProdutoInsumo") IsNot DBNull.Value Then
						.NmProdutoInsumo = CType(rDados("Nm_ProdutoInsumo"), String)
					Else
						.NmProdutoInsumo = String.Empty
					End If
					If rDados("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = CType(rDados("No_CheckSum"), Int32)
					Else
						.NoCheckSum = 0
					End If

				End With

				_consultarInsumoProducaoBO.Add(_item)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			If rDados IsNot Nothing Then
				rDados.Close()
			End If
		End Try
		Return _consultarInsumoProducaoBO
	End Function
	''' <summary>
	''' Builds a ProdutoIntegracaoBO from the three values and saves it; whether that inserts or
	''' updates is up to ProdutoIntegracaoBO._salvar.
	''' </summary>
	Friend Function _salvarProdutoIntegracao(ByVal CdPessoaUsuaria As Int32,
														 ByVal CdProduto As Int32,
														 ByVal CdProdutoIntegracao As Int32) As ProdutoIntegracaoBO

		Dim ProdutoIntegracaoBO As New ProdutoIntegracaoBO(BDados)

		With ProdutoIntegracaoBO
			.CdPessoaUsuaria = CdPessoaUsuaria
			.CdProduto = CdProduto
			.CdProdutoIntegracao = CdProdutoIntegracao
			._salvar()
		End With
		Return ProdutoIntegracaoBO
	End Function
	''' <summary>
	''' Loads the product's link into the BO and deletes it. Both Excluir overloads call this for
	''' every product, whether or not a link was ever saved.
	''' </summary>
	Friend Sub _excluirProdutoIntegracao(ByVal CdPessoaUsuaria As Int32,
																		 ByVal CdProduto As Int32)


		Dim ProdutoIntegracaoBO As New ProdutoIntegracaoBO(BDados)

		With ProdutoIntegracaoBO
			.CdPessoaUsuaria = CdPessoaUsuaria
			.CdProduto = CdProduto
			._consultar()
			._excluir()
		End With
	End Sub
	''' <summary>
	''' And guard: throws only when both keys are 0. Unlike most Friend helpers, it opens the
	''' connection and checks the Consultar permission itself. It returns Nothing when no row is
	''' found.
	''' </summary>
	Friend Function _obterProdutoIntegracao(ByVal CdPessoaUsuaria As Int32,
												ByVal CdProduto As Int32) As ProdutoIntegracaoBO

		If (CdPessoaUsuaria = 0 And CdProduto = 0) Then
			Throw New Exception("Erro na consulta da ProdutoIntegracao, não foi informado o código para pesquisa")
		End If

		Dim ProdutoIntegracaoDAL As IProdutoIntegracaoDAL = FabricaDeDados.FabricarProdutoIntegracaoDAL()
		Dim rDados As Common.DbDataReader = Nothing
		Dim _ProdutoIntegracaoBO As ProdutoIntegracaoBO = Nothing
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Consultar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar a Tabela Produto")
			End If


			rDados = ProdutoIntegracaoDAL._obter(BDados,
																	CdPessoaUsuaria,
																	CdProduto)
			If rDados.Read Then

				_ProdutoIntegracaoBO = New ProdutoIntegracaoBO(BDados)
				With _ProdutoIntegracaoBO
					If rDados("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						.CdPessoaUsuaria = CType(rDados("Cd_PessoaUsuaria"), Int32)
					Else
						.CdPessoaUsuaria = 0
					End If
					If rDados("Cd_Produto") IsNot DBNull.Value Then
						.CdProduto = CType(rDados("Cd_Produto"), Int32)
					Else
						.CdProduto = 0
					End If
					If rDados("Cd_ProdutoIntegracao") IsNot DBNull.Value Then
						.CdProdutoIntegracao = CType(rDados("Cd_ProdutoIntegracao"), Int32)
					Else
						.CdProdutoIntegracao = 0
					End If
					If rDados("Ic_Sincronizado") IsNot DBNull.Value Then
						.IcSincronizado = CType(rDados("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = False
					End If

					If rDados("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = CType(rDados("No_CheckSum"), Int32)
					Else
						.NoCheckSum = 0
					End If
				End With

			End If
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
			If rDados IsNot Nothing Then
				rDados.Close()
			End If
		End Try
		Return _ProdutoIntegracaoBO
	End Function
	''' <summary>
	''' Keeps one current price per product plus a history. An existing row is reloaded and changed
	''' only when the price differs, and every real change or first insert appends a log row.
	''' Example: stored 5.79 and new 5.79 writes nothing; new 5.89 updates the row with the current
	''' time and user and logs 5.89; with no stored row, 5.89 is inserted and logged.
	''' </summary>
	Friend Function _salvarPrecoProduto(ByVal CdPessoaUsuaria As Int32,
																					ByVal CdProduto As Int32,
																					ByVal VlPreco As Decimal,
																					ByVal CdUsuario As Int32) As PrecoProdutoBO

		Dim PrecoProdutoBO As New PrecoProdutoBO(BDados)

		With PrecoProdutoBO
			.CdPessoaUsuaria = CdPessoaUsuaria
			.CdProduto = CdProduto
			If ._existe = True Then
				._consultar()
				' Exact Decimal comparison: 5.790 equals 5.79, so a change in scale alone is not
				' treated as a new price.
				If (.VlPreco <> VlPreco) Then
					.DtUltimaEdicao = Now
					.VlPreco = VlPreco
					.CdUsuarioUltimaEdicao = CdUsuario
					._alterar()
					_salvarLogPrecoProduto(CdPessoaUsuaria,
																			 CdProduto,
																			 VlPreco,
																			 CdUsuario)
				End If
			Else
				' DateTime.Parse(Now) turns the current time into text and back, which keeps whole
				' seconds only, whereas the update branch stores Now directly.
				.DtUltimaEdicao = DateTime.Parse(Now)
				.VlPreco = VlPreco
				.CdUsuarioUltimaEdicao = CdUsuario
				._incluir()
				_salvarLogPrecoProduto(CdPessoaUsuaria,
																			 CdProduto,
																			 VlPreco,
																			 CdUsuario)
			End If
		End With
		Return PrecoProdutoBO
	End Function
	''' <summary>
	''' Loads the current price row and deletes it. The single-product Excluir removes the price log
	''' through _excluirLogPrecoProduto just before calling this.
	''' </summary>
	Friend Sub _excluirPrecoProduto(ByVal CdPessoaUsuaria As Int32,
																		 ByVal CdProduto As Int32)


		Dim PrecoProdutoBO As New PrecoProdutoBO(BDados)

		With PrecoProdutoBO
			.CdPessoaUsuaria = CdPessoaUsuaria
			.CdProduto = CdProduto
			._consultar()
			._excluir()
		End With
	End Sub

	''' <summary>
	''' Asks LogPrecoProdutoBP._consultar for the product's log rows, passing 0 and
	''' DateTime.MinValue as the remaining filters, and deletes each returned row one by one on the
	''' current connection.
	''' </summary>
	Friend Sub _excluirLogPrecoProduto(ByVal CdPessoaUsuaria As Int32,
																		 ByVal CdProduto As Int32)
		Dim _lista As New List(Of LogPrecoProdutoBO)
		_lista = _LogPrecoProdutoBP()._consultar(CdPessoaUsuaria, CdProduto, 0, DateTime.MinValue)

		For Each objLogPrecoProdutoBO In _lista
			With objLogPrecoProdutoBO
				._excluir()
			End With
		Next

	End Sub
	''' <summary>
	''' Appends one history row with the new price, the current time and the editing user;
	''' _salvarPrecoProduto calls it only after a price is inserted or actually changed.
	''' </summary>
	Friend Function _salvarLogPrecoProduto(ByVal CdPessoaUsuaria As Int32,
																					ByVal CdProduto As Int32,
																					ByVal VlPreco As Decimal,
																					ByVal CdUsuario As Int32) As LogPrecoProdutoBO

		Dim LogPrecoProdutoBO As New LogPrecoProdutoBO(BDados)

		With LogPrecoProdutoBO
			.CdPessoaUsuaria = CdPessoaUsuaria
			.CdProduto = CdProduto
			.VlPreco = VlPreco
			.DtEdicao = Now
			.CdUsuarioEdicao = CdUsuario
			._incluir()
		End With
		Return LogPrecoProdutoBO
	End Function
	''' <summary>
	''' Reads the restriction row for one client, product, IdEmpenho, vehicle and cost centre on the
	''' caller's connection. The result is always a new ItemVendaTemRestricaoVO, and when no row
	''' exists it carries whatever that VO's constructor sets.
	''' </summary>
	Private Function _vereficarSeEPermitidoVendaDoItem(ByRef BDados As BancoDeDados,
																		 ByVal CdPessoaUsuaria As Int32,
																		 ByVal CdCliente As Int32,
																		 ByVal CdProduto As Int32,
																									 ByVal IdEmpenho As String,
																									 ByVal CdVeiculo As String,
																									 ByVal CdCentroDeCustoCliente As Int32) As ItemVendaTemRestricaoVO
		Dim ProdutoDAL As IProdutoDAL = FabricaDeDados.FabricarProdutoDAL()
		Dim rDados As Common.DbDataReader = Nothing

		Dim _ItemVendaTemRestricaoVO As New ItemVendaTemRestricaoVO
		Try
			rDados = ProdutoDAL._vereficarSeEPermitidoVendaDoItem(BDados,
																														CdPessoaUsuaria,
																														CdCliente,
																														CdProduto,
																														IdEmpenho,
																														CdVeiculo,
																														CdCentroDeCustoCliente)

			If rDados.Read Then
				With _ItemVendaTemRestricaoVO
					If rDados("No_Permitido") IsNot DBNull.Value Then
						.NoPermitido = CType(rDados("No_Permitido"), Int32)
					Else
						.NoPermitido = 0
					End If
					If rDados("Ic_ControlarQuantidade") IsNot DBNull.Value Then
						.IcControlarQuantidade = CType(rDados("Ic_ControlarQuantidade"), Boolean)
					Else
						' Assigning Nothing to a Boolean gives False, so a NULL here means no
						' quantity control.
						.IcControlarQuantidade = Nothing
					End If

					If rDados("Qt_UnidadeDisponivel") IsNot DBNull.Value Then
						.QtUnidadeDisponivel = CType(rDados("Qt_UnidadeDisponivel"), Decimal)
					Else
						' A NULL balance becomes 0, which under quantity control counts as a
						' refusal in VereficarSeEPermitidoVendaDoItem.
						.QtUnidadeDisponivel = 0
					End If

				End With
			End If
		Catch ex As Exception
			Throw ex
		Finally
			If rDados IsNot Nothing Then
				rDados.Close()
			End If
		End Try
		Return _ItemVendaTemRestricaoVO
	End Function
	''' <summary>
	''' Creates the directory when it is missing, then writes the whole export with one WriteLine.
	''' StreamWriter's path constructor overwrites an existing file of the same name, so two exports
	''' of the same kind within one second leave only the later one.
	''' </summary>
	Private Sub _gravaArquivoTexto(ByVal NmDirectorio As String, ByVal Mensagem As String, IcIcluirEstoque As Boolean)
		Dim _nomeArquivo As String
		If My.Computer.FileSystem.DirectoryExists(NmDirectorio) = False Then
			My.Computer.FileSystem.CreateDirectory(NmDirectorio)
		End If
		If IcIcluirEstoque = True Then
			' The file name is the current time as yyyyMMddHHmmss, plus T when stock is
			' included or P otherwise. In this format HH is the 24-hour hour.
			_nomeArquivo = Format(Now(), "yyyyMMddHHmmss") & "T.txt"
		Else
			_nomeArquivo = Format(Now(), "yyyyMMddHHmmss") & "P.txt"
		End If
		Dim StreamWriter As StreamWriter
		' The path is built by joining the directory and the file name with a backslash;
		' StreamWriter writes UTF-8 without a byte-order mark by default.
		StreamWriter = New StreamWriter(NmDirectorio & "\" & _nomeArquivo)

		StreamWriter.WriteLine(Mensagem)
		StreamWriter.Flush()
		StreamWriter.Dispose()

	End Sub
End Class
