' Loads one customer record from the database into a ClienteBO and returns it, or Nothing when no
' row matches. Obter first requires at least one of its two keys to be non-zero. It then opens the
' BDados connection, checks the "Consultar" permission through _acessoPermitido, and gets a reader
' from the IClienteDAL built by FabricaDeDados. It copies the first row's columns into a new
' ClienteBO, replacing each DBNull with a default that suits the property. On every path after the
' Try begins, Finally closes the connection and then closes the reader if one was obtained, so the
' returned object is read entirely before the method exits.
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador

Partial Public Class ClienteBP

#Region "Funções"

	''' <summary>
	''' Obtém os dados de um(a) Cliente
	''' </summary>
	''' <param name="CdCliente"></param>
	''' <returns></returns>
	Public Function Obter(ByRef CdCliente As Int32, ByRef CdPessoaUsuaria As Int32) As ClienteBO
		' Only the case where both keys are zero is rejected. With CdCliente = 0 and
		' CdPessoaUsuaria = 15 the check passes, and the lookup goes ahead with just the second
		' key; how each key filters is decided inside _obter. And evaluates both comparisons,
		' which costs nothing here. Neither ByRef parameter is reassigned in this method, so the
		' caller's variables come back unchanged.
		If (CdCliente = 0 And CdPessoaUsuaria = 0) Then
			' This is thrown before the Try, so no connection has been opened yet and Finally does
			' not run. It is a plain Exception, not the ErroGenericoException used for the
			' permission failure, so callers that catch only the latter will not catch this one.
			Throw New Exception("Erro na consulta da Cliente, não foi informado o código para pesquisa")
		End If

		' The DAL is obtained through the factory as the IClienteDAL interface. The query that
		' decides which columns come back, and in what form, lives behind _obter and not in this
		' class.
		Dim ClienteDAL As IClienteDAL = FabricaDeDados.FabricarClienteDAL()
		' Starts as Nothing so that Finally can tell whether a reader was ever returned. It stays
		' Nothing if the permission check or _obter throws.
		Dim DbDados As System.Data.Common.DbDataReader = Nothing
		' Stays Nothing when the reader has no row, and that Nothing is what the method returns
		' for "not found".
		Dim ClienteBO As ClienteBO = Nothing

		Try
			' Opening happens inside the Try so that the Finally block, and its FecharConexao
			' call, is reached even if a later step throws. The same BDados object is then handed
			' to the DAL and to the new ClienteBO.
			BDados.AbrirConexao()

			' The permission check runs only after the connection is open. A denial throws
			' ErroGenericoException, which passes through the Catch below, and the connection is
			' still closed in Finally.
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar a Tabela de Cliente")
			End If

			' The reader runs over the BDados connection that is open at this point. Every column
			' must be read before Finally closes that connection.
			DbDados = ClienteDAL._obter(BDados, CdCliente, CdPessoaUsuaria)

			' Only the first row is read; any further rows the query returns are ignored. If Read
			' returns False, no ClienteBO is created.
			If DbDados.Read() Then
				' The business object gets the same BDados instance that this method opened and is
				' about to close.
				ClienteBO = New ClienteBO(BDados)
				With ClienteBO
					' Every line in this block follows the same pattern: test the column for
					' DBNull, assign the value if present, otherwise assign a fixed default. Each
					' named column must exist in the DAL's result set, because Item throws for an
					' unknown name. A value is assigned from Object without an explicit cast, so a
					' value that cannot convert to the property's type throws at run time and
					' leaves the object half filled.
					If Not DbDados.Item("Cd_CarCob") Is System.DBNull.Value Then .CdCarCob = DbDados.Item("Cd_CarCob") Else .CdCarCob = 0
					If Not DbDados.Item("Cd_Cliente") Is System.DBNull.Value Then .CdCliente = DbDados.Item("Cd_Cliente") Else .CdCliente = 0
					If Not DbDados.Item("Cd_CondPagCartaFrete") Is System.DBNull.Value Then .CdCondPagCartaFrete = DbDados.Item("Cd_CondPagCartaFrete") Else .CdCondPagCartaFrete = 0
					If Not DbDados.Item("Cd_GrupoCliente") Is System.DBNull.Value Then .CdGrupoCliente = DbDados.Item("Cd_GrupoCliente") Else .CdGrupoCliente = 0
					If Not DbDados.Item("Cd_Pag") Is System.DBNull.Value Then .CdPag = DbDados.Item("Cd_Pag") Else .CdPag = 0
					If Not DbDados.Item("Cd_PessoaUsuaria") Is System.DBNull.Value Then .CdPessoaUsuaria = DbDados.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
					If Not DbDados.Item("Ds_EMail") Is System.DBNull.Value Then .DsEMail = DbDados.Item("Ds_EMail") Else .DsEMail = String.Empty
					If Not DbDados.Item("Ds_ObservacaoNfFatura") Is System.DBNull.Value Then .DsObservacaoNfFatura = DbDados.Item("Ds_ObservacaoNfFatura") Else .DsObservacaoNfFatura = String.Empty
					' Fl_ flags default to 0, not False. A NULL Fl_BloqAutCredito therefore reads
					' the same as a stored 0.
					If Not DbDados.Item("Fl_BloqAutCredito") Is System.DBNull.Value Then .FlBloqAutCredito = DbDados.Item("Fl_BloqAutCredito") Else .FlBloqAutCredito = 0
					If Not DbDados.Item("Fl_CanCredito") Is System.DBNull.Value Then .FlCanCredito = DbDados.Item("Fl_CanCredito") Else .FlCanCredito = 0
					If Not DbDados.Item("Fl_CarCob1") Is System.DBNull.Value Then .FlCarCob1 = DbDados.Item("Fl_CarCob1") Else .FlCarCob1 = 0
					If Not DbDados.Item("Fl_CarCob2") Is System.DBNull.Value Then .FlCarCob2 = DbDados.Item("Fl_CarCob2") Else .FlCarCob2 = 0
					If Not DbDados.Item("Fl_CarCob3") Is System.DBNull.Value Then .FlCarCob3 = DbDados.Item("Fl_CarCob3") Else .FlCarCob3 = 0
					If Not DbDados.Item("Fl_ChequeEmissao") Is System.DBNull.Value Then .FlChequeEmissao = DbDados.Item("Fl_ChequeEmissao") Else .FlChequeEmissao = 0
					If Not DbDados.Item("Fl_ChequeEmissaoPreDatado") Is System.DBNull.Value Then .FlChequeEmissaoPreDatado = DbDados.Item("Fl_ChequeEmissaoPreDatado") Else .FlChequeEmissaoPreDatado = 0
					If Not DbDados.Item("Fl_ChequeTerceiro") Is System.DBNull.Value Then .FlChequeTerceiro = DbDados.Item("Fl_ChequeTerceiro") Else .FlChequeTerceiro = 0
					If Not DbDados.Item("Fl_CupomAssinado") Is System.DBNull.Value Then .FlCupomAssinado = DbDados.Item("Fl_CupomAssinado") Else .FlCupomAssinado = 0
					If Not DbDados.Item("Fl_DigCampoExtraCF") Is System.DBNull.Value Then .FlDigCampoExtraCF = DbDados.Item("Fl_DigCampoExtraCF") Else .FlDigCampoExtraCF = 0
					If Not DbDados.Item("Fl_ProAdmCobranca") Is System.DBNull.Value Then .FlProAdmCobranca = DbDados.Item("Fl_ProAdmCobranca") Else .FlProAdmCobranca = 0
					If Not DbDados.Item("Fl_SempreConsultarCheque") Is System.DBNull.Value Then .FlSempreConsultarCheque = DbDados.Item("Fl_SempreConsultarCheque") Else .FlSempreConsultarCheque = 0
					' Most Ic_ indicators default to False. The exceptions are
					' IcMascaraCampoExtraCF, which defaults to String.Empty, and
					' IcPermitidoCartaFrete, which defaults to 0, so a change to those properties'
					' types must keep their defaults compatible.
					If Not DbDados.Item("Ic_DestacarIcmsST") Is System.DBNull.Value Then .IcDestacarIcmsST = DbDados.Item("Ic_DestacarIcmsST") Else .IcDestacarIcmsST = False
					If Not DbDados.Item("Ic_ExigirHodometroNaVenda") Is System.DBNull.Value Then .IcExigirHodometroNaVenda = DbDados.Item("Ic_ExigirHodometroNaVenda") Else .IcExigirHodometroNaVenda = False
					If Not DbDados.Item("Ic_ExigirRequisicaoNaVenda") Is System.DBNull.Value Then .IcExigirRequisicaoNaVenda = DbDados.Item("Ic_ExigirRequisicaoNaVenda") Else .IcExigirRequisicaoNaVenda = False
					' IcMascaraCampoExtraCF is paired with TeLblCampoExtraCF and FlDigCampoExtraCF
					' elsewhere in this block. All three come from the same row, and each falls
					' back to its own default on its own.
					If Not DbDados.Item("Ic_MascaraCampoExtraCF") Is System.DBNull.Value Then .IcMascaraCampoExtraCF = DbDados.Item("Ic_MascaraCampoExtraCF") Else .IcMascaraCampoExtraCF = String.Empty
					' IcPermitidoCartaFrete is the one Ic_ column here that defaults to 0 rather
					' than False.
					If Not DbDados.Item("Ic_PermitidoCartaFrete") Is System.DBNull.Value Then .IcPermitidoCartaFrete = DbDados.Item("Ic_PermitidoCartaFrete") Else .IcPermitidoCartaFrete = 0
					If Not DbDados.Item("Ic_PermitidoNegociarPrecoCartaFrete") Is System.DBNull.Value Then .IcPermitidoNegociarPrecoCartaFrete = DbDados.Item("Ic_PermitidoNegociarPrecoCartaFrete") Else .IcPermitidoNegociarPrecoCartaFrete = False
					If Not DbDados.Item("Ic_PermitidoNegociarPrecoVendaAcertada") Is System.DBNull.Value Then .IcPermitidoNegociarPrecoVendaAcertada = DbDados.Item("Ic_PermitidoNegociarPrecoVendaAcertada") Else .IcPermitidoNegociarPrecoVendaAcertada = False
					If Not DbDados.Item("Ic_PermitidoVale") Is System.DBNull.Value Then .IcPermitidoVale = DbDados.Item("Ic_PermitidoVale") Else .IcPermitidoVale = False
					If Not DbDados.Item("Ic_RestringirVeiculo") Is System.DBNull.Value Then .IcRestringirVeiculo = DbDados.Item("Ic_RestringirVeiculo") Else .IcRestringirVeiculo = False
					If Not DbDados.Item("Ic_Sincronizado") Is System.DBNull.Value Then .IcSincronizado = DbDados.Item("Ic_Sincronizado") Else .IcSincronizado = False
					' Nm_ text columns default to String.Empty, so callers see "" and never
					' Nothing for a NULL name, e-mail or reference.
					If Not DbDados.Item("Nm_EMailAtualizacao") Is System.DBNull.Value Then .NmEMailAtualizacao = DbDados.Item("Nm_EMailAtualizacao") Else .NmEMailAtualizacao = String.Empty
					If Not DbDados.Item("Nm_EMailContasPagar") Is System.DBNull.Value Then .NmEMailContasPagar = DbDados.Item("Nm_EMailContasPagar") Else .NmEMailContasPagar = String.Empty
					If Not DbDados.Item("Nm_InfFreAba") Is System.DBNull.Value Then .NmInfFreAba = DbDados.Item("Nm_InfFreAba") Else .NmInfFreAba = String.Empty
					If Not DbDados.Item("Nm_Observacao") Is System.DBNull.Value Then .NmObservacao = DbDados.Item("Nm_Observacao") Else .NmObservacao = String.Empty
					If Not DbDados.Item("Nm_RefBan1") Is System.DBNull.Value Then .NmRefBan1 = DbDados.Item("Nm_RefBan1") Else .NmRefBan1 = String.Empty
					If Not DbDados.Item("Nm_RefBan2") Is System.DBNull.Value Then .NmRefBan2 = DbDados.Item("Nm_RefBan2") Else .NmRefBan2 = String.Empty
					If Not DbDados.Item("Nm_RefBan3") Is System.DBNull.Value Then .NmRefBan3 = DbDados.Item("Nm_RefBan3") Else .NmRefBan3 = String.Empty
					If Not DbDados.Item("Nm_RefCom1") Is System.DBNull.Value Then .NmRefCom1 = DbDados.Item("Nm_RefCom1") Else .NmRefCom1 = String.Empty
					If Not DbDados.Item("Nm_RefCom2") Is System.DBNull.Value Then .NmRefCom2 = DbDados.Item("Nm_RefCom2") Else .NmRefCom2 = String.Empty
					If Not DbDados.Item("Nm_RefCom3") Is System.DBNull.Value Then .NmRefCom3 = DbDados.Item("Nm_RefCom3") Else .NmRefCom3 = String.Empty
					If Not DbDados.Item("Nm_RefPes1") Is System.DBNull.Value Then .NmRefPes1 = DbDados.Item("Nm_RefPes1") Else .NmRefPes1 = String.Empty
					If Not DbDados.Item("Nm_RefPes2") Is System.DBNull.Value Then .NmRefPes2 = DbDados.Item("Nm_RefPes2") Else .NmRefPes2 = String.Empty
					If Not DbDados.Item("Nm_RefPes3") Is System.DBNull.Value Then .NmRefPes3 = DbDados.Item("Nm_RefPes3") Else .NmRefPes3 = String.Empty
					' No_ columns in this group default to 0. Several of them have a matching Ds_
					' column read further down: TipoEnvioNF, SituacaoCredito, RestricaoDeVenda,
					' LayOutArqImpCartoes and TipoPesoCalculoFrete. The two are nulled
					' independently, so a number can be present while its description is "".
					If Not DbDados.Item("No_ConcederBrinde") Is System.DBNull.Value Then .NoConcederBrinde = DbDados.Item("No_ConcederBrinde") Else .NoConcederBrinde = 0
					If Not DbDados.Item("No_LayOutArqImpCartoes") Is System.DBNull.Value Then .NoLayOutArqImpCartoes = DbDados.Item("No_LayOutArqImpCartoes") Else .NoLayOutArqImpCartoes = 0
					If Not DbDados.Item("No_ModoRelacionarCupomNfe") Is System.DBNull.Value Then .NoModoRelacionarCupomNfe = DbDados.Item("No_ModoRelacionarCupomNfe") Else .NoModoRelacionarCupomNfe = 0
					If Not DbDados.Item("No_QuandoConsiderarCondEspecialPreco") Is System.DBNull.Value Then .NoQuandoConsiderarCondEspecialPreco = DbDados.Item("No_QuandoConsiderarCondEspecialPreco") Else .NoQuandoConsiderarCondEspecialPreco = 0
					If Not DbDados.Item("No_RestricaoDeVenda") Is System.DBNull.Value Then .NoRestricaoDeVenda = DbDados.Item("No_RestricaoDeVenda") Else .NoRestricaoDeVenda = 0
					If Not DbDados.Item("No_SituacaoCredito") Is System.DBNull.Value Then .NoSituacaoCredito = DbDados.Item("No_SituacaoCredito") Else .NoSituacaoCredito = 0
					If Not DbDados.Item("No_TipoEnvioNF") Is System.DBNull.Value Then .NoTipoEnvioNF = DbDados.Item("No_TipoEnvioNF") Else .NoTipoEnvioNF = 0
					If Not DbDados.Item("No_TipoPagamento") Is System.DBNull.Value Then .NoTipoPagamento = DbDados.Item("No_TipoPagamento") Else .NoTipoPagamento = 0
					If Not DbDados.Item("No_TipoPesoCalculoFrete") Is System.DBNull.Value Then .NoTipoPesoCalculoFrete = DbDados.Item("No_TipoPesoCalculoFrete") Else .NoTipoPesoCalculoFrete = 0
					If Not DbDados.Item("Te_LblCampoExtraCF") Is System.DBNull.Value Then .TeLblCampoExtraCF = DbDados.Item("Te_LblCampoExtraCF") Else .TeLblCampoExtraCF = String.Empty
					If Not DbDados.Item("TL_RefBan1") Is System.DBNull.Value Then .TLRefBan1 = DbDados.Item("TL_RefBan1") Else .TLRefBan1 = String.Empty
					If Not DbDados.Item("Tl_RefBan2") Is System.DBNull.Value Then .TlRefBan2 = DbDados.Item("Tl_RefBan2") Else .TlRefBan2 = String.Empty
					If Not DbDados.Item("Tl_RefBan3") Is System.DBNull.Value Then .TlRefBan3 = DbDados.Item("Tl_RefBan3") Else .TlRefBan3 = String.Empty
					If Not DbDados.Item("Tl_RefCom1") Is System.DBNull.Value Then .TlRefCom1 = DbDados.Item("Tl_RefCom1") Else .TlRefCom1 = String.Empty
					If Not DbDados.Item("Tl_RefCom2") Is System.DBNull.Value Then .TlRefCom2 = DbDados.Item("Tl_RefCom2") Else .TlRefCom2 = String.Empty
					If Not DbDados.Item("Tl_RefCom3") Is System.DBNull.Value Then .TlRefCom3 = DbDados.Item("Tl_RefCom3") Else .TlRefCom3 = String.Empty
					If Not DbDados.Item("Tl_RefPes1") Is System.DBNull.Value Then .TlRefPes1 = DbDados.Item("Tl_RefPes1") Else .TlRefPes1 = String.Empty
					If Not DbDados.Item("Tl_RefPes2") Is System.DBNull.Value Then .TlRefPes2 = DbDados.Item("Tl_RefPes2") Else .TlRefPes2 = String.Empty
					If Not DbDados.Item("Tl_RefPes3") Is System.DBNull.Value Then .TlRefPes3 = DbDados.Item("Tl_RefPes3") Else .TlRefPes3 = String.Empty
					' Rates (Tx_) and amounts (Vl_) default to 0. A NULL Vl_Limite is therefore
					' indistinguishable from a stored limit of zero.
					If Not DbDados.Item("Tx_AcrPag") Is System.DBNull.Value Then .TxAcrPag = DbDados.Item("Tx_AcrPag") Else .TxAcrPag = 0
					If Not DbDados.Item("Tx_DesPag") Is System.DBNull.Value Then .TxDesPag = DbDados.Item("Tx_DesPag") Else .TxDesPag = 0
					If Not DbDados.Item("Vl_Limite") Is System.DBNull.Value Then .VlLimite = DbDados.Item("Vl_Limite") Else .VlLimite = 0
					If Not DbDados.Item("Vl_Salario") Is System.DBNull.Value Then .VlSalario = DbDados.Item("Vl_Salario") Else .VlSalario = 0
					' These Ds_ descriptions sit beside the No_ codes read above. They default to
					' String.Empty, not to the description of code 0.
					If Not DbDados.Item("Ds_TipoEnvioNF") Is System.DBNull.Value Then .DsTipoEnvioNF = DbDados.Item("Ds_TipoEnvioNF") Else .DsTipoEnvioNF = String.Empty
					If Not DbDados.Item("Ds_SituacaoCredito") Is System.DBNull.Value Then .DsSituacaoCredito = DbDados.Item("Ds_SituacaoCredito") Else .DsSituacaoCredito = String.Empty
					If Not DbDados.Item("Ds_RestricaoDeVenda") Is System.DBNull.Value Then .DsRestricaoDeVenda = DbDados.Item("Ds_RestricaoDeVenda") Else .DsRestricaoDeVenda = String.Empty
					If Not DbDados.Item("Ds_LayOutArqImpCartoes") Is System.DBNull.Value Then .DsLayOutArqImpCartoes = DbDados.Item("Ds_LayOutArqImpCartoes") Else .DsLayOutArqImpCartoes = String.Empty
					If Not DbDados.Item("Ds_TipoPesoCalculoFrete") Is System.DBNull.Value Then .DsTipoPesoCalculoFrete = DbDados.Item("Ds_TipoPesoCalculoFrete") Else .DsTipoPesoCalculoFrete = String.Empty
					' From here the defaults follow the property and not the column prefix. Cd_
					' codes such as Cd_Pessoa, Cd_Bairro, Cd_UF and Cd_Cidade fall back to
					' String.Empty rather than 0, as do the Dt_ dates at Dt_FundNasc and
					' Dt_Inclusao.
					If Not DbDados.Item("Cd_Pessoa") Is System.DBNull.Value Then .CdPessoa = DbDados.Item("Cd_Pessoa") Else .CdPessoa = String.Empty
					If Not DbDados.Item("Nm_Cliente") Is System.DBNull.Value Then .NmCliente = DbDados.Item("Nm_Cliente") Else .NmCliente = String.Empty
					If Not DbDados.Item("Cd_CgcCpf") Is System.DBNull.Value Then .CdCgcCpf = DbDados.Item("Cd_CgcCpf") Else .CdCgcCpf = String.Empty
					If Not DbDados.Item("Cd_EpCob") Is System.DBNull.Value Then .CdEpCob = DbDados.Item("Cd_EpCob") Else .CdEpCob = String.Empty
					If Not DbDados.Item("Cd_Ep") Is System.DBNull.Value Then .CdEp = DbDados.Item("Cd_Ep") Else .CdEp = String.Empty
					If Not DbDados.Item("Cd_IEstRg") Is System.DBNull.Value Then .CdIEstRg = DbDados.Item("Cd_IEstRg") Else .CdIEstRg = String.Empty
					If Not DbDados.Item("Cd_Telefone") Is System.DBNull.Value Then .CdTelefone = DbDados.Item("Cd_Telefone") Else .CdTelefone = String.Empty
					If Not DbDados.Item("No_TipoPessoa") Is System.DBNull.Value Then .NoTipoPessoa = DbDados.Item("No_TipoPessoa") Else .NoTipoPessoa = String.Empty
					' Dt_FundNasc falls back to String.Empty like the text fields around it. The
					' assignment converts to whatever type DtFundNasc declares.
					If Not DbDados.Item("Dt_FundNasc") Is System.DBNull.Value Then .DtFundNasc = DbDados.Item("Dt_FundNasc") Else .DtFundNasc = String.Empty
					If Not DbDados.Item("Nm_Fantasia") Is System.DBNull.Value Then .NmFantasia = DbDados.Item("Nm_Fantasia") Else .NmFantasia = String.Empty
					If Not DbDados.Item("Nm_Filiacao") Is System.DBNull.Value Then .NmFiliacao = DbDados.Item("Nm_Filiacao") Else .NmFiliacao = String.Empty
					' Fl_IssRetido falls back to String.Empty, unlike the Fl_ flags near the top
					' of the block, which fall back to 0.
					If Not DbDados.Item("Fl_IssRetido") Is System.DBNull.Value Then .FlIssRetido = DbDados.Item("Fl_IssRetido") Else .FlIssRetido = String.Empty
					If Not DbDados.Item("No_Imovel") Is System.DBNull.Value Then .NoImovel = DbDados.Item("No_Imovel") Else .NoImovel = String.Empty
					' Each address field is read twice, once for the main address and once for the
					' Cob-suffixed copy. The two sets are independent, so one can be filled while
					' the other is all defaults.
					If Not DbDados.Item("Ds_ComplementoCob") Is System.DBNull.Value Then .DsComplementoCob = DbDados.Item("Ds_ComplementoCob") Else .DsComplementoCob = String.Empty
					If Not DbDados.Item("No_ImovelCob") Is System.DBNull.Value Then .NoImovelCob = DbDados.Item("No_ImovelCob") Else .NoImovelCob = String.Empty
					If Not DbDados.Item("Cd_Bairro") Is System.DBNull.Value Then .CdBairro = DbDados.Item("Cd_Bairro") Else .CdBairro = String.Empty
					If Not DbDados.Item("Nm_LogradouroCob") Is System.DBNull.Value Then .NmLogradouroCob = DbDados.Item("Nm_LogradouroCob") Else .NmLogradouroCob = String.Empty
					If Not DbDados.Item("Nm_Logradouro") Is System.DBNull.Value Then .NmLogradouro = DbDados.Item("Nm_Logradouro") Else .NmLogradouro = String.Empty
					If Not DbDados.Item("Cd_BairroCob") Is System.DBNull.Value Then .CdBairroCob = DbDados.Item("Cd_BairroCob") Else .CdBairroCob = String.Empty
					If Not DbDados.Item("Cd_CidadeCob") Is System.DBNull.Value Then .CdCidadeCob = DbDados.Item("Cd_CidadeCob") Else .CdCidadeCob = String.Empty
					If Not DbDados.Item("Cd_UfCob") Is System.DBNull.Value Then .CdUfCob = DbDados.Item("Cd_UfCob") Else .CdUfCob = String.Empty
					If Not DbDados.Item("Cd_UF") Is System.DBNull.Value Then .CdUF = DbDados.Item("Cd_UF") Else .CdUF = String.Empty
					If Not DbDados.Item("Cd_Cidade") Is System.DBNull.Value Then .CdCidade = DbDados.Item("Cd_Cidade") Else .CdCidade = String.Empty
					If Not DbDados.Item("Dt_Inclusao") Is System.DBNull.Value Then .DtInclusao = DbDados.Item("Dt_Inclusao") Else .DtInclusao = String.Empty
					If Not DbDados.Item("Cd_IMunicipal") Is System.DBNull.Value Then .CdIMunicipal = DbDados.Item("Cd_IMunicipal") Else .CdIMunicipal = String.Empty
					If Not DbDados.Item("Ds_Complemento") Is System.DBNull.Value Then .DsComplemento = DbDados.Item("Ds_Complemento") Else .DsComplemento = String.Empty
					' NoChecksumPAF falls back to String.Empty, while NoCheckSum at the end of the
					' block falls back to 0. The two are separate columns with separate defaults.
					If Not DbDados.Item("No_ChecksumPAF") Is System.DBNull.Value Then .NoChecksumPAF = DbDados.Item("No_ChecksumPAF") Else .NoChecksumPAF = String.Empty
					If Not DbDados.Item("Nm_GrupoCliente") Is System.DBNull.Value Then .NmGrupoCliente = DbDados.Item("Nm_GrupoCliente") Else .NmGrupoCliente = String.Empty
					' Sigla and name columns for UF and city are read here next to the codes read
					' above. Each one is defaulted separately, so a code can be present while its
					' name is "".
					If Not DbDados.Item("Ds_SiglaUF") Is System.DBNull.Value Then .DsSiglaUF = DbDados.Item("Ds_SiglaUF") Else .DsSiglaUF = String.Empty
					If Not DbDados.Item("Ds_SiglaUFCob") Is System.DBNull.Value Then .DsSiglaUFCob = DbDados.Item("Ds_SiglaUFCob") Else .DsSiglaUFCob = String.Empty
					If Not DbDados.Item("Nm_Cidade") Is System.DBNull.Value Then .NmCidade = DbDados.Item("Nm_Cidade") Else .NmCidade = String.Empty
					If Not DbDados.Item("Nm_CidadeCob") Is System.DBNull.Value Then .NmCidadeCob = DbDados.Item("Nm_CidadeCob") Else .NmCidadeCob = String.Empty
					If Not DbDados.Item("Nm_Bairro") Is System.DBNull.Value Then .NmBairro = DbDados.Item("Nm_Bairro") Else .NmBairro = String.Empty
					If Not DbDados.Item("Cd_TipoLogradouroCob") Is System.DBNull.Value Then .CdTipoLogradouroCob = DbDados.Item("Cd_TipoLogradouroCob") Else .CdTipoLogradouroCob = String.Empty
					If Not DbDados.Item("Cd_TipoLogradouro") Is System.DBNull.Value Then .CdTipoLogradouro = DbDados.Item("Cd_TipoLogradouro") Else .CdTipoLogradouro = String.Empty
					' The accumulated amount columns (Vl_Acumulo…, Vl_TotalAdiantamento) default
					' to 0 like the other Vl_ values.
					If Not DbDados.Item("Vl_AcumuloChequeEmitente") Is System.DBNull.Value Then .VlAcumuloChequeEmitente = DbDados.Item("Vl_AcumuloChequeEmitente") Else .VlAcumuloChequeEmitente = 0
					If Not DbDados.Item("Ds_Observacao") Is System.DBNull.Value Then .DsObservacao = DbDados.Item("Ds_Observacao") Else .DsObservacao = String.Empty
					If Not DbDados.Item("Vl_AcumulosChequeTerceiro") Is System.DBNull.Value Then .VlAcumulosChequeTerceiro = DbDados.Item("Vl_AcumulosChequeTerceiro") Else .VlAcumulosChequeTerceiro = 0
					If Not DbDados.Item("Vl_AcumulosAFaturar") Is System.DBNull.Value Then .VlAcumulosAFaturar = DbDados.Item("Vl_AcumulosAFaturar") Else .VlAcumulosAFaturar = 0
					If Not DbDados.Item("Vl_AcumulosAFaturarCartaFrete") Is System.DBNull.Value Then .VlAcumulosAFaturarCartaFrete = DbDados.Item("Vl_AcumulosAFaturarCartaFrete") Else .VlAcumulosAFaturarCartaFrete = 0
					If Not DbDados.Item("Vl_AcumulosFaturados") Is System.DBNull.Value Then .VlAcumulosFaturados = DbDados.Item("Vl_AcumulosFaturados") Else .VlAcumulosFaturados = 0
					If Not DbDados.Item("Vl_TotalAdiantamento") Is System.DBNull.Value Then .VlTotalAdiantamento = DbDados.Item("Vl_TotalAdiantamento") Else .VlTotalAdiantamento = 0
					If Not DbDados.Item("Vl_AcumulosVales") Is System.DBNull.Value Then .VlAcumulosVales = DbDados.Item("Vl_AcumulosVales") Else .VlAcumulosVales = 0
					' Ds_PontoDeReferencia and Nm_ApelidoPortalCliente default to String.Empty
					' like the other text fields.
					If Not DbDados.Item("Ds_PontoDeReferencia") Is System.DBNull.Value Then .DsPontoDeReferencia = DbDados.Item("Ds_PontoDeReferencia") Else .DsPontoDeReferencia = String.Empty
					If Not DbDados.Item("Nm_ApelidoPortalCliente") Is System.DBNull.Value Then .NmApelidoPortalCliente = DbDados.Item("Nm_ApelidoPortalCliente") Else .NmApelidoPortalCliente = String.Empty
					' These two indicators default to False when the column is NULL.
					If Not DbDados.Item("Ic_MostrarLimiteDisponivelNaNfce") Is System.DBNull.Value Then .IcMostrarLimiteDisponivelNaNfce = DbDados.Item("Ic_MostrarLimiteDisponivelNaNfce") Else .IcMostrarLimiteDisponivelNaNfce = False
					If Not DbDados.Item("Ic_GerarBoletoNoFaturamento") Is System.DBNull.Value Then .IcGerarBoletoNoFaturamento = DbDados.Item("Ic_GerarBoletoNoFaturamento") Else .IcGerarBoletoNoFaturamento = False
					' ImPessoa is the only property in the block whose default is Nothing. Code
					' that uses it must test for Nothing, not for an empty value.
					If Not DbDados.Item("Im_Pessoa") Is System.DBNull.Value Then .ImPessoa = DbDados.Item("Im_Pessoa") Else .ImPessoa = Nothing
					' NoCheckSum defaults to 0. It is the last column read before the reader is
					' closed in Finally.
					If Not DbDados.Item("No_CheckSum") Is System.DBNull.Value Then .NoCheckSum = DbDados.Item("No_CheckSum") Else .NoCheckSum = 0
				End With
			End If
		Catch ex As Exception
			' Every failure inside the Try is rethrown as the same exception object, such as the
			' ErroGenericoException from the permission check, after Finally has run. The method
			' therefore reports no error of its own beyond those two explicit throws.
			Throw ex
		Finally
			' Runs on every path after the Try is entered: success, no row, denied permission, or
			' a DAL or conversion failure. The connection is closed first and the reader second.
			BDados.FecharConexao()

			' The guard is needed because DbDados is still Nothing when the permission check or
			' _obter threw before a reader came back.
			If Not DbDados Is Nothing Then
				DbDados.Close()
			End If

		End Try

		' Reached only when nothing threw. It returns the filled object, or Nothing when the query
		' returned no row, so callers must check for Nothing.
		Return ClienteBO

	End Function

#End Region

End Class
