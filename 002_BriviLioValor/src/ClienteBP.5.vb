' Loads one client record for the business layer and returns it as a filled ClienteBO. _obter
' first checks that at least one search key was given and that the current user may query. It then
' asks the data layer built by FabricaDeDados for a reader and copies the first row into a new
' ClienteBO. Every column is read by name, and a database null is replaced by a default for its
' type (0, False, Decimal.Zero, String.Empty or Nothing), so no property is left holding DBNull.
' The reader is opened inside a Try and closed in its Finally, so it is released whether a client
' is found, none is found, or an exception propagates. The class's BDados value is passed both to
' the data layer call and to the ClienteBO constructor, so the object is built on the same value
' the query used.
Imports BriviLio.Valor.Comum
Imports System.Transactions

Partial Public Class ClienteBP
    Inherits ClasseBP

    ''' <summary>
    ''' Looks up a client by CdCliente, by CdPessoaUsuaria, or by both, and hands both values
    ''' unchanged to the data layer's _obter. Returns a new ClienteBO built from the first row of
    ''' the result. Returns Nothing when the reader has no row. Throws when neither key is given or
    ''' when the user lacks the "Consultar" permission.
    ''' </summary>
    Friend Function _obter(ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer) As ClienteBO

        ' At least one key must be non-zero. For example, CdCliente = 0 with CdPessoaUsuaria = 15
        ' passes this test, and only 0 and 0 is rejected. Both operands are plain comparisons, so
        ' evaluating both sides with And has no side effect.
        If CdCliente = 0 And CdPessoaUsuaria = 0 Then
            ' This is thrown before any service is created or any permission is checked, so an
            ' empty search never reaches the database.
            Throw New Exception("Erro na consulta da Cliente, não foi informado o código para pesquisa")
        Else
            'instanciando os serviços necessários
            Dim serviceDados As IClienteDAL = FabricaDeDados.FabricarClienteDAL()
            ' The reader is declared outside the Try and starts as Nothing so the Finally block
            ' can reach it and can tell whether a query actually produced a reader.
            Dim drdObter As Common.DbDataReader = Nothing
            'define o objeto de retorno com valor nothing
            Dim objClienteBO As ClienteBO = Nothing
            ' Everything that can touch the database runs inside this Try so the Finally below
            ' always runs, whichever way the method leaves.
            Try
                ' The permission check runs before the query. Only a True result for the
                ' "Consultar" action lets the data layer be called, and any other result ends in
                ' the exception in the Else branch.
                If _acessoPermitido("Consultar") Then

                    'solicita a persistencia a consulta dos dados do objeto
                    drdObter = serviceDados._obter(BDados, CdCliente, CdPessoaUsuaria)

                    'verifica se encontrou um cliente 
                    If drdObter.Read Then

                        'instancia a classe de objetos 
                        objClienteBO = New ClienteBO(BDados)
                        ' Only the first row is read; any further rows the query returns are
                        ' ignored. Each column is looked up by name twice, once for the DBNull
                        ' test and once for the value, so the data layer's query must return every
                        ' column named here or the lookup fails. The Object from the reader is
                        ' converted to the property's type when it is assigned, so a column whose
                        ' stored type does not convert to its property raises a cast error at run
                        ' time.
                        With objClienteBO
                            'preenche os dados pessoais do objeto
                            If drdObter.Item("Cd_CarCob") IsNot DBNull.Value Then .CdCarCob = drdObter.Item("Cd_CarCob") Else .CdCarCob = 0

                            ' The client code is taken from the row rather than from the
                            ' parameter. So a search by CdPessoaUsuaria alone, for example (0,
                            ' 15), still gives an object with the client's real CdCliente.
                            If drdObter.Item("Cd_Cliente") IsNot DBNull.Value Then .CdCliente = drdObter.Item("Cd_Cliente") Else .CdCliente = 0

                            If drdObter.Item("Cd_CondPagCartaFrete") IsNot DBNull.Value Then .CdCondPagCartaFrete = drdObter.Item("Cd_CondPagCartaFrete") Else .CdCondPagCartaFrete = 0

                            If drdObter.Item("Cd_GrupoCliente") IsNot DBNull.Value Then .CdGrupoCliente = drdObter.Item("Cd_GrupoCliente") Else .CdGrupoCliente = 0

                            If drdObter.Item("Cd_Pag") IsNot DBNull.Value Then .CdPag = drdObter.Item("Cd_Pag") Else .CdPag = 0

                            ' As with CdCliente, the value comes from the row, so a search by
                            ' CdCliente alone still fills the linked CdPessoaUsuaria, or 0 if the
                            ' row has none.
                            If drdObter.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = drdObter.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0

                            If drdObter.Item("Ds_EMail") IsNot DBNull.Value Then .DsEMail = drdObter.Item("Ds_EMail") Else .DsEMail = String.Empty

                            If drdObter.Item("Ds_ObservacaoNfFatura") IsNot DBNull.Value Then .DsObservacaoNfFatura = drdObter.Item("Ds_ObservacaoNfFatura") Else .DsObservacaoNfFatura = String.Empty

                            ' The Fl_ columns read here fall back to the number 0, while the Ic_
                            ' columns further down mostly fall back to False. Code that tests
                            ' these properties must use the matching type.
                            If drdObter.Item("Fl_BloqAutCredito") IsNot DBNull.Value Then .FlBloqAutCredito = drdObter.Item("Fl_BloqAutCredito") Else .FlBloqAutCredito = 0

                            If drdObter.Item("Fl_CanCredito") IsNot DBNull.Value Then .FlCanCredito = drdObter.Item("Fl_CanCredito") Else .FlCanCredito = 0

                            If drdObter.Item("Fl_CarCob1") IsNot DBNull.Value Then .FlCarCob1 = drdObter.Item("Fl_CarCob1") Else .FlCarCob1 = 0

                            If drdObter.Item("Fl_CarCob2") IsNot DBNull.Value Then .FlCarCob2 = drdObter.Item("Fl_CarCob2") Else .FlCarCob2 = 0

                            If drdObter.Item("Fl_CarCob3") IsNot DBNull.Value Then .FlCarCob3 = drdObter.Item("Fl_CarCob3") Else .FlCarCob3 = 0

                            If drdObter.Item("Fl_ChequeEmissao") IsNot DBNull.Value Then .FlChequeEmissao = drdObter.Item("Fl_ChequeEmissao") Else .FlChequeEmissao = 0

                            If drdObter.Item("Fl_ChequeEmissaoPreDatado") IsNot DBNull.Value Then .FlChequeEmissaoPreDatado = drdObter.Item("Fl_ChequeEmissaoPreDatado") Else .FlChequeEmissaoPreDatado = 0

                            If drdObter.Item("Fl_ChequeTerceiro") IsNot DBNull.Value Then .FlChequeTerceiro = drdObter.Item("Fl_ChequeTerceiro") Else .FlChequeTerceiro = 0

                            If drdObter.Item("Fl_CupomAssinado") IsNot DBNull.Value Then .FlCupomAssinado = drdObter.Item("Fl_CupomAssinado") Else .FlCupomAssinado = 0

                            If drdObter.Item("Fl_DigCampoExtraCF") IsNot DBNull.Value Then .FlDigCampoExtraCF = drdObter.Item("Fl_DigCampoExtraCF") Else .FlDigCampoExtraCF = 0

                            If drdObter.Item("Fl_ProAdmCobranca") IsNot DBNull.Value Then .FlProAdmCobranca = drdObter.Item("Fl_ProAdmCobranca") Else .FlProAdmCobranca = 0

                            If drdObter.Item("Fl_SempreConsultarCheque") IsNot DBNull.Value Then .FlSempreConsultarCheque = drdObter.Item("Fl_SempreConsultarCheque") Else .FlSempreConsultarCheque = 0

                            ' From here the Ic_ columns fall back to False when null.
                            ' Ic_MascaraCampoExtraCF and Ic_PermitidoCartaFrete below are
                            ' exceptions with other defaults.
                            If drdObter.Item("Ic_DestacarIcmsST") IsNot DBNull.Value Then .IcDestacarIcmsST = drdObter.Item("Ic_DestacarIcmsST") Else .IcDestacarIcmsST = False

                            If drdObter.Item("Ic_ExigirHodometroNaVenda") IsNot DBNull.Value Then .IcExigirHodometroNaVenda = drdObter.Item("Ic_ExigirHodometroNaVenda") Else .IcExigirHodometroNaVenda = False

                            If drdObter.Item("Ic_ExigirRequisicaoNaVenda") IsNot DBNull.Value Then .IcExigirRequisicaoNaVenda = drdObter.Item("Ic_ExigirRequisicaoNaVenda") Else .IcExigirRequisicaoNaVenda = False

                            ' Unlike the other Ic_ columns, this one falls back to an empty
                            ' string, so its property receives text rather than a Boolean.
                            If drdObter.Item("Ic_MascaraCampoExtraCF") IsNot DBNull.Value Then .IcMascaraCampoExtraCF = drdObter.Item("Ic_MascaraCampoExtraCF") Else .IcMascaraCampoExtraCF = String.Empty

                            ' This Ic_ column falls back to the number 0 instead of False, which
                            ' differs from its neighbours.
                            If drdObter.Item("Ic_PermitidoCartaFrete") IsNot DBNull.Value Then .IcPermitidoCartaFrete = drdObter.Item("Ic_PermitidoCartaFrete") Else .IcPermitidoCartaFrete = 0

                            If drdObter.Item("Ic_PermitidoNegociarPrecoCartaFrete") IsNot DBNull.Value Then .IcPermitidoNegociarPrecoCartaFrete = drdObter.Item("Ic_PermitidoNegociarPrecoCartaFrete") Else .IcPermitidoNegociarPrecoCartaFrete = False

                            If drdObter.Item("Ic_PermitidoNegociarPrecoVendaAcertada") IsNot DBNull.Value Then .IcPermitidoNegociarPrecoVendaAcertada = drdObter.Item("Ic_PermitidoNegociarPrecoVendaAcertada") Else .IcPermitidoNegociarPrecoVendaAcertada = False

                            If drdObter.Item("Ic_PermitidoVale") IsNot DBNull.Value Then .IcPermitidoVale = drdObter.Item("Ic_PermitidoVale") Else .IcPermitidoVale = False

                            If drdObter.Item("Ic_RestringirVeiculo") IsNot DBNull.Value Then .IcRestringirVeiculo = drdObter.Item("Ic_RestringirVeiculo") Else .IcRestringirVeiculo = False

                            If drdObter.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = drdObter.Item("Ic_Sincronizado") Else .IcSincronizado = False

                            If drdObter.Item("Nm_EMailAtualizacao") IsNot DBNull.Value Then .NmEMailAtualizacao = drdObter.Item("Nm_EMailAtualizacao") Else .NmEMailAtualizacao = String.Empty

                            If drdObter.Item("Nm_EMailContasPagar") IsNot DBNull.Value Then .NmEMailContasPagar = drdObter.Item("Nm_EMailContasPagar") Else .NmEMailContasPagar = String.Empty

                            If drdObter.Item("Nm_InfFreAba") IsNot DBNull.Value Then .NmInfFreAba = drdObter.Item("Nm_InfFreAba") Else .NmInfFreAba = String.Empty

                            If drdObter.Item("Nm_Observacao") IsNot DBNull.Value Then .NmObservacao = drdObter.Item("Nm_Observacao") Else .NmObservacao = String.Empty

                            If drdObter.Item("Nm_RefBan1") IsNot DBNull.Value Then .NmRefBan1 = drdObter.Item("Nm_RefBan1") Else .NmRefBan1 = String.Empty

                            If drdObter.Item("Nm_RefBan2") IsNot DBNull.Value Then .NmRefBan2 = drdObter.Item("Nm_RefBan2") Else .NmRefBan2 = String.Empty

                            If drdObter.Item("Nm_RefBan3") IsNot DBNull.Value Then .NmRefBan3 = drdObter.Item("Nm_RefBan3") Else .NmRefBan3 = String.Empty

                            If drdObter.Item("Nm_RefCom1") IsNot DBNull.Value Then .NmRefCom1 = drdObter.Item("Nm_RefCom1") Else .NmRefCom1 = String.Empty

                            If drdObter.Item("Nm_RefCom2") IsNot DBNull.Value Then .NmRefCom2 = drdObter.Item("Nm_RefCom2") Else .NmRefCom2 = String.Empty

                            If drdObter.Item("Nm_RefCom3") IsNot DBNull.Value Then .NmRefCom3 = drdObter.Item("Nm_RefCom3") Else .NmRefCom3 = String.Empty

                            If drdObter.Item("Nm_RefPes1") IsNot DBNull.Value Then .NmRefPes1 = drdObter.Item("Nm_RefPes1") Else .NmRefPes1 = String.Empty

                            If drdObter.Item("Nm_RefPes2") IsNot DBNull.Value Then .NmRefPes2 = drdObter.Item("Nm_RefPes2") Else .NmRefPes2 = String.Empty

                            If drdObter.Item("Nm_RefPes3") IsNot DBNull.Value Then .NmRefPes3 = drdObter.Item("Nm_RefPes3") Else .NmRefPes3 = String.Empty

                            ' The No_ columns in this run fall back to 0 when null, so a missing
                            ' setting reads the same as option 0.
                            If drdObter.Item("No_ConcederBrinde") IsNot DBNull.Value Then .NoConcederBrinde = drdObter.Item("No_ConcederBrinde") Else .NoConcederBrinde = 0

                            If drdObter.Item("No_LayOutArqImpCartoes") IsNot DBNull.Value Then .NoLayOutArqImpCartoes = drdObter.Item("No_LayOutArqImpCartoes") Else .NoLayOutArqImpCartoes = 0

                            If drdObter.Item("No_ModoRelacionarCupomNfe") IsNot DBNull.Value Then .NoModoRelacionarCupomNfe = drdObter.Item("No_ModoRelacionarCupomNfe") Else .NoModoRelacionarCupomNfe = 0

                            If drdObter.Item("No_QuandoConsiderarCondEspecialPreco") IsNot DBNull.Value Then .NoQuandoConsiderarCondEspecialPreco = drdObter.Item("No_QuandoConsiderarCondEspecialPreco") Else .NoQuandoConsiderarCondEspecialPreco = 0

                            If drdObter.Item("No_RestricaoDeVenda") IsNot DBNull.Value Then .NoRestricaoDeVenda = drdObter.Item("No_RestricaoDeVenda") Else .NoRestricaoDeVenda = 0

                            If drdObter.Item("No_SituacaoCredito") IsNot DBNull.Value Then .NoSituacaoCredito = drdObter.Item("No_SituacaoCredito") Else .NoSituacaoCredito = 0

                            If drdObter.Item("No_TipoEnvioNF") IsNot DBNull.Value Then .NoTipoEnvioNF = drdObter.Item("No_TipoEnvioNF") Else .NoTipoEnvioNF = 0

                            If drdObter.Item("No_TipoPagamento") IsNot DBNull.Value Then .NoTipoPagamento = drdObter.Item("No_TipoPagamento") Else .NoTipoPagamento = 0

                            If drdObter.Item("No_TipoPesoCalculoFrete") IsNot DBNull.Value Then .NoTipoPesoCalculoFrete = drdObter.Item("No_TipoPesoCalculoFrete") Else .NoTipoPesoCalculoFrete = 0

                            If drdObter.Item("Te_LblCampoExtraCF") IsNot DBNull.Value Then .TeLblCampoExtraCF = drdObter.Item("Te_LblCampoExtraCF") Else .TeLblCampoExtraCF = String.Empty

                            ' Column names are passed to the reader exactly as written, including
                            ' the capital L in "TL_RefBan1", which differs from the "Tl_" spelling
                            ' of its siblings.
                            If drdObter.Item("TL_RefBan1") IsNot DBNull.Value Then .TLRefBan1 = drdObter.Item("TL_RefBan1") Else .TLRefBan1 = String.Empty

                            If drdObter.Item("Tl_RefBan2") IsNot DBNull.Value Then .TlRefBan2 = drdObter.Item("Tl_RefBan2") Else .TlRefBan2 = String.Empty

                            If drdObter.Item("Tl_RefBan3") IsNot DBNull.Value Then .TlRefBan3 = drdObter.Item("Tl_RefBan3") Else .TlRefBan3 = String.Empty

                            If drdObter.Item("Tl_RefCom1") IsNot DBNull.Value Then .TlRefCom1 = drdObter.Item("Tl_RefCom1") Else .TlRefCom1 = String.Empty

                            If drdObter.Item("Tl_RefCom2") IsNot DBNull.Value Then .TlRefCom2 = drdObter.Item("Tl_RefCom2") Else .TlRefCom2 = String.Empty

                            If drdObter.Item("Tl_RefCom3") IsNot DBNull.Value Then .TlRefCom3 = drdObter.Item("Tl_RefCom3") Else .TlRefCom3 = String.Empty

                            If drdObter.Item("Tl_RefPes1") IsNot DBNull.Value Then .TlRefPes1 = drdObter.Item("Tl_RefPes1") Else .TlRefPes1 = String.Empty

                            If drdObter.Item("Tl_RefPes2") IsNot DBNull.Value Then .TlRefPes2 = drdObter.Item("Tl_RefPes2") Else .TlRefPes2 = String.Empty

                            If drdObter.Item("Tl_RefPes3") IsNot DBNull.Value Then .TlRefPes3 = drdObter.Item("Tl_RefPes3") Else .TlRefPes3 = String.Empty

                            ' Rate and amount columns fall back to Decimal.Zero, so a null limit
                            ' or rate reads as zero on the object.
                            If drdObter.Item("Tx_AcrPag") IsNot DBNull.Value Then .TxAcrPag = drdObter.Item("Tx_AcrPag") Else .TxAcrPag = Decimal.Zero

                            If drdObter.Item("Tx_DesPag") IsNot DBNull.Value Then .TxDesPag = drdObter.Item("Tx_DesPag") Else .TxDesPag = Decimal.Zero

                            If drdObter.Item("Vl_Limite") IsNot DBNull.Value Then .VlLimite = drdObter.Item("Vl_Limite") Else .VlLimite = Decimal.Zero

                            If drdObter.Item("Vl_Salario") IsNot DBNull.Value Then .VlSalario = drdObter.Item("Vl_Salario") Else .VlSalario = Decimal.Zero

                            ' These Ds_ columns carry the text that goes with the No_ codes read
                            ' above. A null text becomes an empty string even when the matching
                            ' code is non-zero.
                            If drdObter.Item("Ds_TipoEnvioNF") IsNot DBNull.Value Then .DsTipoEnvioNF = drdObter.Item("Ds_TipoEnvioNF") Else .DsTipoEnvioNF = String.Empty

                            If drdObter.Item("Ds_SituacaoCredito") IsNot DBNull.Value Then .DsSituacaoCredito = drdObter.Item("Ds_SituacaoCredito") Else .DsSituacaoCredito = String.Empty

                            If drdObter.Item("Ds_RestricaoDeVenda") IsNot DBNull.Value Then .DsRestricaoDeVenda = drdObter.Item("Ds_RestricaoDeVenda") Else .DsRestricaoDeVenda = String.Empty

                            If drdObter.Item("Ds_LayOutArqImpCartoes") IsNot DBNull.Value Then .DsLayOutArqImpCartoes = drdObter.Item("Ds_LayOutArqImpCartoes") Else .DsLayOutArqImpCartoes = String.Empty

                            If drdObter.Item("Ds_TipoPesoCalculoFrete") IsNot DBNull.Value Then .DsTipoPesoCalculoFrete = drdObter.Item("Ds_TipoPesoCalculoFrete") Else .DsTipoPesoCalculoFrete = String.Empty

                            ' From here the person and address columns all fall back to
                            ' String.Empty, whatever their prefix, including code, date and flag
                            ' columns such as Cd_Pessoa, Dt_FundNasc and Fl_IssRetido. The empty
                            ' string is converted to each property's type when it is assigned.
                            If drdObter.Item("Cd_Pessoa") IsNot DBNull.Value Then .CdPessoa = drdObter.Item("Cd_Pessoa") Else .CdPessoa = String.Empty

                            If drdObter.Item("Nm_Cliente") IsNot DBNull.Value Then .NmCliente = drdObter.Item("Nm_Cliente") Else .NmCliente = String.Empty

                            If drdObter.Item("Cd_CgcCpf") IsNot DBNull.Value Then .CdCgcCpf = drdObter.Item("Cd_CgcCpf") Else .CdCgcCpf = String.Empty

                            If drdObter.Item("Cd_EpCob") IsNot DBNull.Value Then .CdEpCob = drdObter.Item("Cd_EpCob") Else .CdEpCob = String.Empty

                            If drdObter.Item("Cd_Ep") IsNot DBNull.Value Then .CdEp = drdObter.Item("Cd_Ep") Else .CdEp = String.Empty

                            If drdObter.Item("Cd_IEstRg") IsNot DBNull.Value Then .CdIEstRg = drdObter.Item("Cd_IEstRg") Else .CdIEstRg = String.Empty

                            If drdObter.Item("Cd_Telefone") IsNot DBNull.Value Then .CdTelefone = drdObter.Item("Cd_Telefone") Else .CdTelefone = String.Empty

                            If drdObter.Item("No_TipoPessoa") IsNot DBNull.Value Then .NoTipoPessoa = drdObter.Item("No_TipoPessoa") Else .NoTipoPessoa = String.Empty

                            If drdObter.Item("Dt_FundNasc") IsNot DBNull.Value Then .DtFundNasc = drdObter.Item("Dt_FundNasc") Else .DtFundNasc = String.Empty

                            If drdObter.Item("Nm_Fantasia") IsNot DBNull.Value Then .NmFantasia = drdObter.Item("Nm_Fantasia") Else .NmFantasia = String.Empty

                            If drdObter.Item("Nm_Filiacao") IsNot DBNull.Value Then .NmFiliacao = drdObter.Item("Nm_Filiacao") Else .NmFiliacao = String.Empty

                            If drdObter.Item("Fl_IssRetido") IsNot DBNull.Value Then .FlIssRetido = drdObter.Item("Fl_IssRetido") Else .FlIssRetido = String.Empty

                            If drdObter.Item("No_Imovel") IsNot DBNull.Value Then .NoImovel = drdObter.Item("No_Imovel") Else .NoImovel = String.Empty

                            ' The columns ending in "Cob" form a second address set next to the
                            ' main one (Nm_Logradouro, Cd_Bairro, Cd_Cidade, Cd_UF). Each set is
                            ' read independently, so one can be filled while the other stays
                            ' empty.
                            If drdObter.Item("Ds_ComplementoCob") IsNot DBNull.Value Then .DsComplementoCob = drdObter.Item("Ds_ComplementoCob") Else .DsComplementoCob = String.Empty

                            If drdObter.Item("No_ImovelCob") IsNot DBNull.Value Then .NoImovelCob = drdObter.Item("No_ImovelCob") Else .NoImovelCob = String.Empty

                            If drdObter.Item("Cd_Bairro") IsNot DBNull.Value Then .CdBairro = drdObter.Item("Cd_Bairro") Else .CdBairro = String.Empty

                            If drdObter.Item("Nm_LogradouroCob") IsNot DBNull.Value Then .NmLogradouroCob = drdObter.Item("Nm_LogradouroCob") Else .NmLogradouroCob = String.Empty

                            If drdObter.Item("Nm_Logradouro") IsNot DBNull.Value Then .NmLogradouro = drdObter.Item("Nm_Logradouro") Else .NmLogradouro = String.Empty

                            If drdObter.Item("Cd_BairroCob") IsNot DBNull.Value Then .CdBairroCob = drdObter.Item("Cd_BairroCob") Else .CdBairroCob = String.Empty

                            If drdObter.Item("Cd_CidadeCob") IsNot DBNull.Value Then .CdCidadeCob = drdObter.Item("Cd_CidadeCob") Else .CdCidadeCob = String.Empty

                            If drdObter.Item("Cd_UfCob") IsNot DBNull.Value Then .CdUfCob = drdObter.Item("Cd_UfCob") Else .CdUfCob = String.Empty

                            If drdObter.Item("Cd_UF") IsNot DBNull.Value Then .CdUF = drdObter.Item("Cd_UF") Else .CdUF = String.Empty

                            If drdObter.Item("Cd_Cidade") IsNot DBNull.Value Then .CdCidade = drdObter.Item("Cd_Cidade") Else .CdCidade = String.Empty

                            If drdObter.Item("Dt_Inclusao") IsNot DBNull.Value Then .DtInclusao = drdObter.Item("Dt_Inclusao") Else .DtInclusao = String.Empty

                            If drdObter.Item("Cd_IMunicipal") IsNot DBNull.Value Then .CdIMunicipal = drdObter.Item("Cd_IMunicipal") Else .CdIMunicipal = String.Empty

                            If drdObter.Item("Ds_Complemento") IsNot DBNull.Value Then .DsComplemento = drdObter.Item("Ds_Complemento") Else .DsComplemento = String.Empty

                            ' No_ChecksumPAF is a separate column from No_CheckSum at the end of
                            ' the block, and it falls back to an empty string instead of 0.
                            If drdObter.Item("No_ChecksumPAF") IsNot DBNull.Value Then .NoChecksumPAF = drdObter.Item("No_ChecksumPAF") Else .NoChecksumPAF = String.Empty

                            If drdObter.Item("Nm_GrupoCliente") IsNot DBNull.Value Then .NmGrupoCliente = drdObter.Item("Nm_GrupoCliente") Else .NmGrupoCliente = String.Empty

                            If drdObter.Item("Ds_SiglaUF") IsNot DBNull.Value Then .DsSiglaUF = drdObter.Item("Ds_SiglaUF") Else .DsSiglaUF = String.Empty

                            If drdObter.Item("Ds_SiglaUFCob") IsNot DBNull.Value Then .DsSiglaUFCob = drdObter.Item("Ds_SiglaUFCob") Else .DsSiglaUFCob = String.Empty

                            If drdObter.Item("Nm_Cidade") IsNot DBNull.Value Then .NmCidade = drdObter.Item("Nm_Cidade") Else .NmCidade = String.Empty

                            If drdObter.Item("Nm_CidadeCob") IsNot DBNull.Value Then .NmCidadeCob = drdObter.Item("Nm_CidadeCob") Else .NmCidadeCob = String.Empty

                            If drdObter.Item("Nm_Bairro") IsNot DBNull.Value Then .NmBairro = drdObter.Item("Nm_Bairro") Else .NmBairro = String.Empty

                            If drdObter.Item("Cd_TipoLogradouroCob") IsNot DBNull.Value Then .CdTipoLogradouroCob = drdObter.Item("Cd_TipoLogradouroCob") Else .CdTipoLogradouroCob = String.Empty

                            If drdObter.Item("Cd_TipoLogradouro") IsNot DBNull.Value Then .CdTipoLogradouro = drdObter.Item("Cd_TipoLogradouro") Else .CdTipoLogradouro = String.Empty

                            ' The accumulated-amount columns fall back to Decimal.Zero, so a
                            ' client with no recorded totals reads as zero on each of them.
                            If drdObter.Item("Vl_AcumuloChequeEmitente") IsNot DBNull.Value Then .VlAcumuloChequeEmitente = drdObter.Item("Vl_AcumuloChequeEmitente") Else .VlAcumuloChequeEmitente = Decimal.Zero

                            If drdObter.Item("Ds_Observacao") IsNot DBNull.Value Then .DsObservacao = drdObter.Item("Ds_Observacao") Else .DsObservacao = String.Empty

                            If drdObter.Item("Vl_AcumulosChequeTerceiro") IsNot DBNull.Value Then .VlAcumulosChequeTerceiro = drdObter.Item("Vl_AcumulosChequeTerceiro") Else .VlAcumulosChequeTerceiro = Decimal.Zero

                            If drdObter.Item("Vl_AcumulosAFaturarCartaFrete") IsNot DBNull.Value Then .VlAcumulosAFaturarCartaFrete = drdObter.Item("Vl_AcumulosAFaturarCartaFrete") Else .VlAcumulosAFaturarCartaFrete = Decimal.Zero

                            If drdObter.Item("Vl_AcumulosFaturados") IsNot DBNull.Value Then .VlAcumulosFaturados = drdObter.Item("Vl_AcumulosFaturados") Else .VlAcumulosFaturados = Decimal.Zero

                            If drdObter.Item("Vl_AcumulosAFaturar") IsNot DBNull.Value Then .VlAcumulosAFaturar = drdObter.Item("Vl_AcumulosAFaturar") Else .VlAcumulosAFaturar = Decimal.Zero

                            If drdObter.Item("Vl_TotalAdiantamento") IsNot DBNull.Value Then .VlTotalAdiantamento = drdObter.Item("Vl_TotalAdiantamento") Else .VlTotalAdiantamento = Decimal.Zero

                            If drdObter.Item("Vl_AcumulosVales") IsNot DBNull.Value Then .VlAcumulosVales = drdObter.Item("Vl_AcumulosVales") Else .VlAcumulosVales = Decimal.Zero

                            If drdObter.Item("Ds_PontoDeReferencia") IsNot DBNull.Value Then .DsPontoDeReferencia = drdObter.Item("Ds_PontoDeReferencia") Else .DsPontoDeReferencia = String.Empty

                            If drdObter.Item("Nm_ApelidoPortalCliente") IsNot DBNull.Value Then .NmApelidoPortalCliente = drdObter.Item("Nm_ApelidoPortalCliente") Else .NmApelidoPortalCliente = String.Empty

                            If drdObter.Item("Ic_MostrarLimiteDisponivelNaNfce") IsNot DBNull.Value Then .IcMostrarLimiteDisponivelNaNfce = drdObter.Item("Ic_MostrarLimiteDisponivelNaNfce") Else .IcMostrarLimiteDisponivelNaNfce = False

                            If drdObter.Item("Ic_GerarBoletoNoFaturamento") IsNot DBNull.Value Then .IcGerarBoletoNoFaturamento = drdObter.Item("Ic_GerarBoletoNoFaturamento") Else .IcGerarBoletoNoFaturamento = False

                            ' This is the only column whose null becomes Nothing rather than a
                            ' value, so code that uses ImPessoa must test it for Nothing first.
                            If drdObter.Item("Im_Pessoa") IsNot DBNull.Value Then .ImPessoa = drdObter.Item("Im_Pessoa") Else .ImPessoa = Nothing

                            'recebe o checksum calculado no banco de dados
                            If drdObter.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = drdObter.Item("No_CheckSum") Else .NoCheckSum = 0
                        End With

                        ' Returning from inside the Try still runs the Finally, so the reader is
                        ' closed before the caller gets the object. When Read finds no row,
                        ' control falls out of the If and the Try to End Function, and the
                        ' function returns Nothing.
                        Return objClienteBO
                    End If
                Else
                    ' This is thrown inside the Try, so it passes through the Catch, which throws
                    ' it again, and then through the Finally. The reader is still Nothing at this
                    ' point, so nothing is closed.
                    Throw New ErroGenericoException("Usuário não tem permissão para consultar a Tabela de Cliente")
                End If
            Catch ex As Exception
                ' Every exception is thrown again rather than handled, so the caller sees
                ' permission, data layer and conversion failures alike. Only the Finally runs on
                ' the way out.
                Throw ex
            Finally
                ' The reader is closed in every path: found, not found, or failed during filling.
                ' The Nothing check covers an exception raised before the data layer returned a
                ' reader and the permission refusal above.
                If drdObter IsNot Nothing Then drdObter.Close()
            End Try
        End If
    End Function

End Class
