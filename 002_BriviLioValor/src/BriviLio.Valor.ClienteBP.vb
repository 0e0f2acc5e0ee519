' Looks up one client by its CgcCpf code and turns the matching database row into a ClienteBO
' object. _obterClientePeloCgcCpf gets a client DAL from FabricaDeDados and runs that DAL's query
' of the same name against BDados. It then copies the first row it reads into a new ClienteBO that
' is bound to the same BDados. Each column is checked for DBNull and replaced by a typed default,
' so the returned object never holds DBNull. The reader is closed in the Finally block whether
' mapping succeeds or fails, and the function returns Nothing when no row is found.
#Region " Imports "

Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador.ConfigurarSistema
Imports System.Data.Common
Imports System.Transactions

Imports BriviLio.Valor.Log
Imports BriviLio.Valor.Negocios

Imports BriviLio.ValorCTe


#End Region

Partial Public Class ClienteBP

#Region " Atributos "

#End Region

#Region " Construtores "

#End Region

#Region " Properties "

#End Region

#Region "Métodos Internos "

    ''' <summary>
    ''' Returns Nothing when the query yields no row, so callers must test the result before using
    ''' it. Only the first row is read, so if several rows share the same CdCgcCpf, the rest are
    ''' ignored. CdCgcCpf is passed to the DAL unchanged, with no trimming or format check. Any
    ''' difference in punctuation or padding therefore depends on how the DAL query matches the
    ''' value.
    ''' </summary>
    Friend Function _obterClientePeloCgcCpf(ByVal CdCgcCpf As String) As ClienteBO

        ' A new DAL comes from the factory on each call, and no DAL state is kept between lookups.
        Dim clienteDal = FabricaDeDados.FabricarClienteDAL
        ' Declared without an initial value, so VB sets it to Nothing. The Finally block depends
        ' on this when the DAL call throws before dr is assigned.
        Dim dr As DbDataReader
        ' Starts as Nothing and stays Nothing unless a row is read. That Nothing is what the
        ' caller receives for "not found".
        Dim oClienteBO As ClienteBO = Nothing

        Try

            ' The reader is tied to BDados, which is the same connection object later passed to
            ' the new ClienteBO. The reader must stay open for the whole mapping block below and
            ' is released only in Finally.
            dr = clienteDal._obterClientePeloCgcCpf(BDados, CdCgcCpf)

            ' Read advances to the first row and returns False on an empty result. That False
            ' skips the whole mapping block and leaves oClienteBO as Nothing.
            If dr.Read Then

                ' The object is created only after a row exists, so an empty result never produces
                ' an empty ClienteBO.
                oClienteBO = New ClienteBO(BDados)
                'Preenche as propriedades com os valores lidos do banco
                With oClienteBO

                    ' Each line follows the same pattern: read the column by name, and if it is
                    ' DBNull, assign a fixed default. For example, a row whose Cd_Cliente is NULL
                    ' gives CdCliente = 0. A row with Cd_Cliente = 57 assigns 57 through implicit
                    ' conversion from Object. This means a stored 0 and a NULL look the same on
                    ' the result. Reading a column name the query does not return throws
                    ' IndexOutOfRangeException. A value that cannot convert to the property type
                    ' throws InvalidCastException.
                    If dr.Item("Cd_Cliente") IsNot DBNull.Value Then .CdCliente = dr.Item("Cd_Cliente") Else .CdCliente = 0
                    If dr.Item("Cd_Pessoa") IsNot DBNull.Value Then .CdPessoa = dr.Item("Cd_Pessoa") Else .CdPessoa = 0
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If dr.Item("Cd_CarCob") IsNot DBNull.Value Then .CdCarCob = dr.Item("Cd_CarCob") Else .CdCarCob = 0
                    If dr.Item("Cd_CondPagCartaFrete") IsNot DBNull.Value Then .CdCondPagCartaFrete = dr.Item("Cd_CondPagCartaFrete") Else .CdCondPagCartaFrete = 0
                    If dr.Item("Cd_GrupoCliente") IsNot DBNull.Value Then .CdGrupoCliente = dr.Item("Cd_GrupoCliente") Else .CdGrupoCliente = 0
                    If dr.Item("Cd_Pag") IsNot DBNull.Value Then .CdPag = dr.Item("Cd_Pag") Else .CdPag = 0
                    ' Text columns default to String.Empty rather than Nothing. Callers can
                    ' therefore call string members on these properties without checking for
                    ' Nothing first.
                    If dr.Item("Ds_EMail") IsNot DBNull.Value Then .DsEMail = dr.Item("Ds_EMail") Else .DsEMail = String.Empty
                    If dr.Item("Ds_ObservacaoNfFatura") IsNot DBNull.Value Then .DsObservacaoNfFatura = dr.Item("Ds_ObservacaoNfFatura") Else .DsObservacaoNfFatura = String.Empty
                    ' Columns prefixed Fl_ default to the number 0 on NULL, not to False. The same
                    ' applies to the No_ codes that follow.
                    If dr.Item("Fl_BloqAutCredito") IsNot DBNull.Value Then .FlBloqAutCredito = dr.Item("Fl_BloqAutCredito") Else .FlBloqAutCredito = 0
                    If dr.Item("Fl_CanCredito") IsNot DBNull.Value Then .FlCanCredito = dr.Item("Fl_CanCredito") Else .FlCanCredito = 0
                    If dr.Item("Fl_CarCob1") IsNot DBNull.Value Then .FlCarCob1 = dr.Item("Fl_CarCob1") Else .FlCarCob1 = 0
                    If dr.Item("Fl_CarCob2") IsNot DBNull.Value Then .FlCarCob2 = dr.Item("Fl_CarCob2") Else .FlCarCob2 = 0
                    If dr.Item("Fl_CarCob3") IsNot DBNull.Value Then .FlCarCob3 = dr.Item("Fl_CarCob3") Else .FlCarCob3 = 0
                    If dr.Item("Fl_ChequeEmissao") IsNot DBNull.Value Then .FlChequeEmissao = dr.Item("Fl_ChequeEmissao") Else .FlChequeEmissao = 0
                    If dr.Item("Fl_ChequeEmissaoPreDatado") IsNot DBNull.Value Then .FlChequeEmissaoPreDatado = dr.Item("Fl_ChequeEmissaoPreDatado") Else .FlChequeEmissaoPreDatado = 0
                    If dr.Item("Fl_ChequeTerceiro") IsNot DBNull.Value Then .FlChequeTerceiro = dr.Item("Fl_ChequeTerceiro") Else .FlChequeTerceiro = 0
                    If dr.Item("Fl_CupomAssinado") IsNot DBNull.Value Then .FlCupomAssinado = dr.Item("Fl_CupomAssinado") Else .FlCupomAssinado = 0
                    If dr.Item("Fl_DigCampoExtraCF") IsNot DBNull.Value Then .FlDigCampoExtraCF = dr.Item("Fl_DigCampoExtraCF") Else .FlDigCampoExtraCF = 0
                    If dr.Item("Fl_ProAdmCobranca") IsNot DBNull.Value Then .FlProAdmCobranca = dr.Item("Fl_ProAdmCobranca") Else .FlProAdmCobranca = 0
                    If dr.Item("Fl_SempreConsultarCheque") IsNot DBNull.Value Then .FlSempreConsultarCheque = dr.Item("Fl_SempreConsultarCheque") Else .FlSempreConsultarCheque = 0
                    If dr.Item("No_ConcederBrinde") IsNot DBNull.Value Then .NoConcederBrinde = dr.Item("No_ConcederBrinde") Else .NoConcederBrinde = 0
                    ' Most Ic_ columns default to False on NULL. The exceptions are
                    ' Ic_PermitidoCartaFrete, which defaults to 0, and Ic_MascaraCampoExtraCF,
                    ' which defaults to String.Empty. So the prefix alone does not tell you the
                    ' default; check the individual line.
                    If dr.Item("Ic_DestacarIcmsST") IsNot DBNull.Value Then .IcDestacarIcmsST = dr.Item("Ic_DestacarIcmsST") Else .IcDestacarIcmsST = False
                    If dr.Item("Ic_ExigirHodometroNaVenda") IsNot DBNull.Value Then .IcExigirHodometroNaVenda = dr.Item("Ic_ExigirHodometroNaVenda") Else .IcExigirHodometroNaVenda = False
                    If dr.Item("Ic_ExigirRequisicaoNaVenda") IsNot DBNull.Value Then .IcExigirRequisicaoNaVenda = dr.Item("Ic_ExigirRequisicaoNaVenda") Else .IcExigirRequisicaoNaVenda = False
                    ' Unlike the Ic_ columns around it, this one defaults to String.Empty, which
                    ' matches its text-mask use.
                    If dr.Item("Ic_MascaraCampoExtraCF") IsNot DBNull.Value Then .IcMascaraCampoExtraCF = dr.Item("Ic_MascaraCampoExtraCF") Else .IcMascaraCampoExtraCF = String.Empty
                    ' Defaults to 0 instead of False, unlike the neighboring
                    ' Ic_PermitidoNegociar... columns.
                    If dr.Item("Ic_PermitidoCartaFrete") IsNot DBNull.Value Then .IcPermitidoCartaFrete = dr.Item("Ic_PermitidoCartaFrete") Else .IcPermitidoCartaFrete = 0
                    If dr.Item("Ic_PermitidoNegociarPrecoCartaFrete") IsNot DBNull.Value Then .IcPermitidoNegociarPrecoCartaFrete = dr.Item("Ic_PermitidoNegociarPrecoCartaFrete") Else .IcPermitidoNegociarPrecoCartaFrete = False
                    If dr.Item("Ic_PermitidoNegociarPrecoVendaAcertada") IsNot DBNull.Value Then .IcPermitidoNegociarPrecoVendaAcertada = dr.Item("Ic_PermitidoNegociarPrecoVendaAcertada") Else .IcPermitidoNegociarPrecoVendaAcertada = False
                    If dr.Item("Ic_PermitidoVale") IsNot DBNull.Value Then .IcPermitidoVale = dr.Item("Ic_PermitidoVale") Else .IcPermitidoVale = False
                    If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = dr.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If dr.Item("Nm_EMailAtualizacao") IsNot DBNull.Value Then .NmEMailAtualizacao = dr.Item("Nm_EMailAtualizacao") Else .NmEMailAtualizacao = String.Empty
                    If dr.Item("Nm_EMailContasPagar") IsNot DBNull.Value Then .NmEMailContasPagar = dr.Item("Nm_EMailContasPagar") Else .NmEMailContasPagar = String.Empty
                    If dr.Item("Nm_InfFreAba") IsNot DBNull.Value Then .NmInfFreAba = dr.Item("Nm_InfFreAba") Else .NmInfFreAba = String.Empty
                    If dr.Item("Nm_Observacao") IsNot DBNull.Value Then .NmObservacao = dr.Item("Nm_Observacao") Else .NmObservacao = String.Empty
                    If dr.Item("Nm_RefBan1") IsNot DBNull.Value Then .NmRefBan1 = dr.Item("Nm_RefBan1") Else .NmRefBan1 = String.Empty
                    If dr.Item("Nm_RefBan2") IsNot DBNull.Value Then .NmRefBan2 = dr.Item("Nm_RefBan2") Else .NmRefBan2 = String.Empty
                    If dr.Item("Nm_RefBan3") IsNot DBNull.Value Then .NmRefBan3 = dr.Item("Nm_RefBan3") Else .NmRefBan3 = String.Empty
                    If dr.Item("Nm_RefCom1") IsNot DBNull.Value Then .NmRefCom1 = dr.Item("Nm_RefCom1") Else .NmRefCom1 = String.Empty
                    If dr.Item("Nm_RefCom2") IsNot DBNull.Value Then .NmRefCom2 = dr.Item("Nm_RefCom2") Else .NmRefCom2 = String.Empty
                    If dr.Item("Nm_RefCom3") IsNot DBNull.Value Then .NmRefCom3 = dr.Item("Nm_RefCom3") Else .NmRefCom3 = String.Empty
                    If dr.Item("Nm_RefPes1") IsNot DBNull.Value Then .NmRefPes1 = dr.Item("Nm_RefPes1") Else .NmRefPes1 = String.Empty
                    If dr.Item("Nm_RefPes2") IsNot DBNull.Value Then .NmRefPes2 = dr.Item("Nm_RefPes2") Else .NmRefPes2 = String.Empty
                    If dr.Item("Nm_RefPes3") IsNot DBNull.Value Then .NmRefPes3 = dr.Item("Nm_RefPes3") Else .NmRefPes3 = String.Empty
                    ' No_ codes are paired with Ds_ text columns further down, such as
                    ' No_TipoEnvioNF with Ds_TipoEnvioNF. Each half is null-guarded on its own, so
                    ' a code can be present while its description is empty, or the reverse.
                    If dr.Item("No_LayOutArqImpCartoes") IsNot DBNull.Value Then .NoLayOutArqImpCartoes = dr.Item("No_LayOutArqImpCartoes") Else .NoLayOutArqImpCartoes = 0
                    If dr.Item("No_QuandoConsiderarCondEspecialPreco") IsNot DBNull.Value Then .NoQuandoConsiderarCondEspecialPreco = dr.Item("No_QuandoConsiderarCondEspecialPreco") Else .NoQuandoConsiderarCondEspecialPreco = 0
                    If dr.Item("No_RestricaoDeVenda") IsNot DBNull.Value Then .NoRestricaoDeVenda = dr.Item("No_RestricaoDeVenda") Else .NoRestricaoDeVenda = 0
                    If dr.Item("No_SituacaoCredito") IsNot DBNull.Value Then .NoSituacaoCredito = dr.Item("No_SituacaoCredito") Else .NoSituacaoCredito = 0
                    If dr.Item("No_TipoEnvioNF") IsNot DBNull.Value Then .NoTipoEnvioNF = dr.Item("No_TipoEnvioNF") Else .NoTipoEnvioNF = 0
                    If dr.Item("No_TipoPagamento") IsNot DBNull.Value Then .NoTipoPagamento = dr.Item("No_TipoPagamento") Else .NoTipoPagamento = 0
                    If dr.Item("No_TipoPesoCalculoFrete") IsNot DBNull.Value Then .NoTipoPesoCalculoFrete = dr.Item("No_TipoPesoCalculoFrete") Else .NoTipoPesoCalculoFrete = 0
                    If dr.Item("Te_LblCampoExtraCF") IsNot DBNull.Value Then .TeLblCampoExtraCF = dr.Item("Te_LblCampoExtraCF") Else .TeLblCampoExtraCF = String.Empty
                    If dr.Item("TL_RefBan1") IsNot DBNull.Value Then .TLRefBan1 = dr.Item("TL_RefBan1") Else .TLRefBan1 = String.Empty
                    If dr.Item("Tl_RefBan2") IsNot DBNull.Value Then .TlRefBan2 = dr.Item("Tl_RefBan2") Else .TlRefBan2 = String.Empty
                    If dr.Item("Tl_RefBan3") IsNot DBNull.Value Then .TlRefBan3 = dr.Item("Tl_RefBan3") Else .TlRefBan3 = String.Empty
                    If dr.Item("Tl_RefCom1") IsNot DBNull.Value Then .TlRefCom1 = dr.Item("Tl_RefCom1") Else .TlRefCom1 = String.Empty
                    If dr.Item("Tl_RefCom2") IsNot DBNull.Value Then .TlRefCom2 = dr.Item("Tl_RefCom2") Else .TlRefCom2 = String.Empty
                    If dr.Item("Tl_RefCom3") IsNot DBNull.Value Then .TlRefCom3 = dr.Item("Tl_RefCom3") Else .TlRefCom3 = String.Empty
                    If dr.Item("Tl_RefPes1") IsNot DBNull.Value Then .TlRefPes1 = dr.Item("Tl_RefPes1") Else .TlRefPes1 = String.Empty
                    If dr.Item("Tl_RefPes2") IsNot DBNull.Value Then .TlRefPes2 = dr.Item("Tl_RefPes2") Else .TlRefPes2 = String.Empty
                    If dr.Item("Tl_RefPes3") IsNot DBNull.Value Then .TlRefPes3 = dr.Item("Tl_RefPes3") Else .TlRefPes3 = String.Empty
                    ' Rate and amount columns default to the Double literal 0.0. The value
                    ' actually stored is converted to whatever numeric type each property
                    ' declares.
                    If dr.Item("Tx_AcrPag") IsNot DBNull.Value Then .TxAcrPag = dr.Item("Tx_AcrPag") Else .TxAcrPag = 0.0
                    If dr.Item("Tx_DesPag") IsNot DBNull.Value Then .TxDesPag = dr.Item("Tx_DesPag") Else .TxDesPag = 0.0
                    If dr.Item("Vl_Limite") IsNot DBNull.Value Then .VlLimite = dr.Item("Vl_Limite") Else .VlLimite = 0.0
                    If dr.Item("Vl_Salario") IsNot DBNull.Value Then .VlSalario = dr.Item("Vl_Salario") Else .VlSalario = 0.0
                    ' These description and name columns are read from the same row as the
                    ' client's own columns. The DAL query must therefore return them together in
                    ' one result set.
                    If dr.Item("Ds_TipoEnvioNF") IsNot DBNull.Value Then .DsTipoEnvioNF = dr.Item("Ds_TipoEnvioNF") Else .DsTipoEnvioNF = String.Empty
                    If dr.Item("Ds_SituacaoCredito") IsNot DBNull.Value Then .DsSituacaoCredito = dr.Item("Ds_SituacaoCredito") Else .DsSituacaoCredito = String.Empty
                    If dr.Item("Ds_RestricaoDeVenda") IsNot DBNull.Value Then .DsRestricaoDeVenda = dr.Item("Ds_RestricaoDeVenda") Else .DsRestricaoDeVenda = String.Empty
                    If dr.Item("Ds_LayOutArqImpCartoes") IsNot DBNull.Value Then .DsLayOutArqImpCartoes = dr.Item("Ds_LayOutArqImpCartoes") Else .DsLayOutArqImpCartoes = String.Empty
                    If dr.Item("Ds_TipoPesoCalculoFrete") IsNot DBNull.Value Then .DsTipoPesoCalculoFrete = dr.Item("Ds_TipoPesoCalculoFrete") Else .DsTipoPesoCalculoFrete = String.Empty
                    If dr.Item("Nm_Cliente") IsNot DBNull.Value Then .NmCliente = dr.Item("Nm_Cliente") Else .NmCliente = String.Empty
                    If dr.Item("Nm_GrupoCliente") IsNot DBNull.Value Then .NmGrupoCliente = dr.Item("Nm_GrupoCliente") Else .NmGrupoCliente = String.Empty


                    ' From here on, the address and identity columns mostly come in pairs: a plain
                    ' column and a Cob-suffixed one, such as Cd_Bairro and Cd_BairroCob. Each pair
                    ' is mapped independently, so one address can be filled while the other is all
                    ' defaults.
                    If dr.Item("Cd_Bairro") IsNot DBNull.Value Then .CdBairro = dr.Item("Cd_Bairro") Else .CdBairro = 0
                    If dr.Item("Cd_BairroCob") IsNot DBNull.Value Then .CdBairroCob = dr.Item("Cd_BairroCob") Else .CdBairroCob = 0
                    ' Copies back the CgcCpf stored in the row, not the CdCgcCpf argument. The
                    ' stored value can therefore differ in formatting from what the caller passed.
                    If dr.Item("Cd_CgcCpf") IsNot DBNull.Value Then .CdCgcCpf = dr.Item("Cd_CgcCpf") Else .CdCgcCpf = String.Empty
                    If dr.Item("Cd_Cidade") IsNot DBNull.Value Then .CdCidade = dr.Item("Cd_Cidade") Else .CdCidade = 0
                    If dr.Item("Cd_CidadeCob") IsNot DBNull.Value Then .CdCidadeCob = dr.Item("Cd_CidadeCob") Else .CdCidadeCob = 0
                    ' Cd_Ep and Cd_EpCob default to String.Empty, not 0, unlike the other Cd_
                    ' codes. The properties are treated as text.
                    If dr.Item("Cd_Ep") IsNot DBNull.Value Then .CdEp = dr.Item("Cd_Ep") Else .CdEp = String.Empty
                    If dr.Item("Cd_EpCob") IsNot DBNull.Value Then .CdEpCob = dr.Item("Cd_EpCob") Else .CdEpCob = String.Empty
                    If dr.Item("Cd_IEstRg") IsNot DBNull.Value Then .CdIEstRg = dr.Item("Cd_IEstRg") Else .CdIEstRg = String.Empty
                    If dr.Item("Cd_IMunicipal") IsNot DBNull.Value Then .CdIMunicipal = dr.Item("Cd_IMunicipal") Else .CdIMunicipal = String.Empty
                    If dr.Item("Cd_TipoLogradouro") IsNot DBNull.Value Then .CdTipoLogradouro = dr.Item("Cd_TipoLogradouro") Else .CdTipoLogradouro = 0
                    If dr.Item("Cd_TipoLogradouroCob") IsNot DBNull.Value Then .CdTipoLogradouroCob = dr.Item("Cd_TipoLogradouroCob") Else .CdTipoLogradouroCob = 0
                    If dr.Item("Cd_Telefone") IsNot DBNull.Value Then .CdTelefone = dr.Item("Cd_Telefone") Else .CdTelefone = String.Empty
                    If dr.Item("Cd_UF") IsNot DBNull.Value Then .CdUF = dr.Item("Cd_UF") Else .CdUF = 0
                    If dr.Item("Cd_UfCob") IsNot DBNull.Value Then .CdUfCob = dr.Item("Cd_UfCob") Else .CdUfCob = 0
                    If dr.Item("Ds_Complemento") IsNot DBNull.Value Then .DsComplemento = dr.Item("Ds_Complemento") Else .DsComplemento = String.Empty
                    If dr.Item("Ds_ComplementoCob") IsNot DBNull.Value Then .DsComplementoCob = dr.Item("Ds_ComplementoCob") Else .DsComplementoCob = String.Empty
                    ' Assigning Nothing gives the property's default value. If the property is a
                    ' Date, that is Date.MinValue, not an empty date. Callers must compare against
                    ' that default to detect a missing date.
                    If dr.Item("Dt_FundNasc") IsNot DBNull.Value Then .DtFundNasc = dr.Item("Dt_FundNasc") Else .DtFundNasc = Nothing
                    If dr.Item("Dt_Inclusao") IsNot DBNull.Value Then .DtInclusao = dr.Item("Dt_Inclusao") Else .DtInclusao = Nothing
                    If dr.Item("Fl_IssRetido") IsNot DBNull.Value Then .FlIssRetido = dr.Item("Fl_IssRetido") Else .FlIssRetido = 0
                    If dr.Item("Nm_Fantasia") IsNot DBNull.Value Then .NmFantasia = dr.Item("Nm_Fantasia") Else .NmFantasia = String.Empty
                    If dr.Item("Nm_Filiacao") IsNot DBNull.Value Then .NmFiliacao = dr.Item("Nm_Filiacao") Else .NmFiliacao = String.Empty
                    ' Numeric columns in this block, such as No_ChecksumPAF and No_Imovel, default
                    ' to 0 on NULL, the same as the earlier No_ codes.
                    If dr.Item("No_ChecksumPAF") IsNot DBNull.Value Then .NoChecksumPAF = dr.Item("No_ChecksumPAF") Else .NoChecksumPAF = 0
                    If dr.Item("No_Imovel") IsNot DBNull.Value Then .NoImovel = dr.Item("No_Imovel") Else .NoImovel = 0
                    If dr.Item("No_ImovelCob") IsNot DBNull.Value Then .NoImovelCob = dr.Item("No_ImovelCob") Else .NoImovelCob = 0
                    If dr.Item("No_TipoPessoa") IsNot DBNull.Value Then .NoTipoPessoa = dr.Item("No_TipoPessoa") Else .NoTipoPessoa = 0
                    If dr.Item("Ds_TipoPessoa") IsNot DBNull.Value Then .DsTipoPessoa = dr.Item("Ds_TipoPessoa") Else .DsTipoPessoa = String.Empty
                    If dr.Item("Ds_SiglaUF") IsNot DBNull.Value Then .DsSiglaUF = dr.Item("Ds_SiglaUF") Else .DsSiglaUF = String.Empty
                    If dr.Item("Ds_SiglaUFCob") IsNot DBNull.Value Then .DsSiglaUFCob = dr.Item("Ds_SiglaUFCob") Else .DsSiglaUFCob = String.Empty
                    If dr.Item("Nm_CidadeCob") IsNot DBNull.Value Then .NmCidadeCob = dr.Item("Nm_CidadeCob") Else .NmCidadeCob = String.Empty
                    If dr.Item("Nm_Cidade") IsNot DBNull.Value Then .NmCidade = dr.Item("Nm_Cidade") Else .NmCidade = String.Empty
                    If dr.Item("Nm_Bairro") IsNot DBNull.Value Then .NmBairro = dr.Item("Nm_Bairro") Else .NmBairro = String.Empty
                    If dr.Item("Nm_BairroCob") IsNot DBNull.Value Then .NmBairroCob = dr.Item("Nm_BairroCob") Else .NmBairroCob = String.Empty
                    If dr.Item("Nm_Logradouro") IsNot DBNull.Value Then .NmLogradouro = dr.Item("Nm_Logradouro") Else .NmLogradouro = String.Empty
                    If dr.Item("Nm_LogradouroCob") IsNot DBNull.Value Then .NmLogradouroCob = dr.Item("Nm_LogradouroCob") Else .NmLogradouroCob = String.Empty

                End With

            End If

        Catch ex As Exception

            ' Any failure, whether from the DAL call, Read, or a column lookup or conversion, goes
            ' to the caller after Finally has closed the reader. No partially filled ClienteBO is
            ' returned in that case.
            Throw ex

        Finally

            ' The Nothing check covers a DAL call that threw before dr was assigned; without it,
            ' Finally would throw a NullReferenceException and hide the original error. Closing
            ' the reader here releases it on both the success and failure paths.
            If Not dr Is Nothing Then dr.Close()

        End Try


        ' Returns either a fully mapped ClienteBO built from the first row, or Nothing when no row
        ' was read.
        Return oClienteBO

    End Function

#End Region

End Class
