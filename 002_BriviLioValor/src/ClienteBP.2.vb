' Loads client rows from the database into a list of ClienteBO objects. Consultar gets an
' IClienteDAL from FabricaDeDados and opens the shared BDados connection. It then checks the
' caller's right to run "Consultar" and only after that asks the data-access object for a
' DbDataReader built from the five optional arguments. Each row is copied column by column into a
' new ClienteBO that receives the same BDados, and every database NULL is replaced by 0, False or
' String.Empty depending on the column. The connection and reader are released in a Finally block,
' so cleanup happens whether the query succeeds, the permission check fails or a column conversion
' throws.
Imports System.Data.Common

Partial Public Class ClienteBP

    ''' <summary>
    ''' Returns one ClienteBO per row that dal._consultar yields for the given arguments. The
    ''' defaults 0 and "" are passed on unchanged, and _consultar decides how they narrow the query.
    ''' Rows come back in the order the reader delivers them, and no rows gives an empty list rather
    ''' than Nothing. For example, Consultar(CdCliente:=15) forwards 15 together with the four
    ''' defaults and returns whatever rows that call yields.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdCliente As Integer = 0, _
                              Optional ByVal CdPessoaUsuaria As Integer = 0, _
                              Optional ByVal NmCliente As String = "", _
                              Optional ByVal CdCgcCpf As String = "", _
                              Optional ByVal CdTelefone As String = "") As List(Of ClienteBO)
        '
        Dim dal As IClienteDAL
        ' The data-access object comes from the factory on every call, so the factory decides
        ' which IClienteDAL implementation runs, not this class.
        dal = FabricaDeDados.FabricarClienteDAL
        '
        Dim conrs As DbDataReader = Nothing
        ' Created before the Try so it exists even when the loop never runs; a query that returns
        ' zero rows gives back this empty list.
        Dim oL As New List(Of ClienteBO)
        '
        Try
            ' Opened first because the permission check, the query and each new ClienteBO below
            ' all use this same BDados. The connection stays open until the Finally block.
            BDados.AbrirConexao()
            ' _acessoPermitido is asked about the operation name "Consultar". A False result stops
            ' the method before any query is sent.
            If Not _acessoPermitido("Consultar") Then
                ' Thrown inside the Try, so it passes through the Catch and the Finally still
                ' closes the connection. conrs is still Nothing at this point.
                Throw New ErroGenericoException("Usuário não tem permissão para consultar a Tabela de Cliente")
            End If
            ' The open BDados and the five arguments go to the data-access object in the same
            ' order as the method's parameters. The reader it returns is read forward, once, in
            ' the loop below.
            conrs = dal._consultar(BDados, CdCliente, CdPessoaUsuaria, NmCliente, CdCgcCpf, CdTelefone)
            ' Read moves to the next row and returns False after the last one, so the loop body
            ' runs once per row. A DbDataReader needs its connection open while it is read, which
            ' is why the close waits until Finally.
            While conrs.Read()
                ' Every entity receives the same BDados instance used for the query, so all
                ' objects in the returned list share this connection object.
                Dim enti As New ClienteBO(BDados)
                With enti
                    ' Every column follows the same pattern: look it up by name, test it against
                    ' DBNull.Value, then either assign the value or substitute a default. If the
                    ' query does not return a column with this name, the indexer throws. The
                    ' Object value is assigned directly to a typed property, so a value that type
                    ' cannot hold raises InvalidCastException at run time and ends the whole call.
                    If Not (conrs("Cd_CarCob") Is DBNull.Value) Then
                        .CdCarCob = conrs("Cd_CarCob")
                    Else
                        ' A NULL becomes 0, so after loading a stored 0 and a NULL cannot be told
                        ' apart. For example, a row with Cd_CarCob NULL and Cd_Cliente 42 gives
                        ' CdCarCob = 0 and CdCliente = 42.
                        .CdCarCob = 0
                    End If
                    If Not (conrs("Cd_Cliente") Is DBNull.Value) Then
                        .CdCliente = conrs("Cd_Cliente")
                    Else
                        .CdCliente = 0
                    End If
                    ' Each code column is checked on its own, so one NULL code does not affect the
                    ' others in the same row.
                    If Not (conrs("Cd_CondPagCartaFrete") Is DBNull.Value) Then
                        .CdCondPagCartaFrete = conrs("Cd_CondPagCartaFrete")
                    Else
                        .CdCondPagCartaFrete = 0
                    End If
                    If Not (conrs("Cd_GrupoCliente") Is DBNull.Value) Then
                        .CdGrupoCliente = conrs("Cd_GrupoCliente")
                    Else
                        .CdGrupoCliente = 0
                    End If
                    If Not (conrs("Cd_Pag") Is DBNull.Value) Then
                        .CdPag = conrs("Cd_Pag")
                    Else
                        .CdPag = 0
                    End If
                    ' The value assigned comes from the row's column, not from the CdPessoaUsuaria
                    ' argument of the same name that was passed to the query.
                    If Not (conrs("Cd_PessoaUsuaria") Is DBNull.Value) Then
                        .CdPessoaUsuaria = conrs("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    ' Text columns fall back to String.Empty instead of Nothing, so a stored empty
                    ' text and a NULL both read as String.Empty.
                    If Not (conrs("Ds_EMail") Is DBNull.Value) Then
                        .DsEMail = conrs("Ds_EMail")
                    Else
                        .DsEMail = String.Empty
                    End If
                    If Not (conrs("Ds_ObservacaoNfFatura") Is DBNull.Value) Then
                        .DsObservacaoNfFatura = conrs("Ds_ObservacaoNfFatura")
                    Else
                        .DsObservacaoNfFatura = String.Empty
                    End If
                    ' The Fl_ columns from here through Fl_SempreConsultarCheque fall back to the
                    ' number 0, not False, when NULL.
                    If Not (conrs("Fl_BloqAutCredito") Is DBNull.Value) Then
                        .FlBloqAutCredito = conrs("Fl_BloqAutCredito")
                    Else
                        .FlBloqAutCredito = 0
                    End If
                    If Not (conrs("Fl_CanCredito") Is DBNull.Value) Then
                        .FlCanCredito = conrs("Fl_CanCredito")
                    Else
                        .FlCanCredito = 0
                    End If
                    ' Fl_CarCob1 to Fl_CarCob3 are three separate columns, and each falls back to
                    ' 0 on its own.
                    If Not (conrs("Fl_CarCob1") Is DBNull.Value) Then
                        .FlCarCob1 = conrs("Fl_CarCob1")
                    Else
                        .FlCarCob1 = 0
                    End If
                    If Not (conrs("Fl_CarCob2") Is DBNull.Value) Then
                        .FlCarCob2 = conrs("Fl_CarCob2")
                    Else
                        .FlCarCob2 = 0
                    End If
                    If Not (conrs("Fl_CarCob3") Is DBNull.Value) Then
                        .FlCarCob3 = conrs("Fl_CarCob3")
                    Else
                        .FlCarCob3 = 0
                    End If
                    If Not (conrs("Fl_ChequeEmissao") Is DBNull.Value) Then
                        .FlChequeEmissao = conrs("Fl_ChequeEmissao")
                    Else
                        .FlChequeEmissao = 0
                    End If
                    If Not (conrs("Fl_ChequeEmissaoPreDatado") Is DBNull.Value) Then
                        .FlChequeEmissaoPreDatado = conrs("Fl_ChequeEmissaoPreDatado")
                    Else
                        .FlChequeEmissaoPreDatado = 0
                    End If
                    If Not (conrs("Fl_ChequeTerceiro") Is DBNull.Value) Then
                        .FlChequeTerceiro = conrs("Fl_ChequeTerceiro")
                    Else
                        .FlChequeTerceiro = 0
                    End If
                    If Not (conrs("Fl_CupomAssinado") Is DBNull.Value) Then
                        .FlCupomAssinado = conrs("Fl_CupomAssinado")
                    Else
                        .FlCupomAssinado = 0
                    End If
                    If Not (conrs("Fl_DigCampoExtraCF") Is DBNull.Value) Then
                        .FlDigCampoExtraCF = conrs("Fl_DigCampoExtraCF")
                    Else
                        .FlDigCampoExtraCF = 0
                    End If
                    If Not (conrs("Fl_ProAdmCobranca") Is DBNull.Value) Then
                        .FlProAdmCobranca = conrs("Fl_ProAdmCobranca")
                    Else
                        .FlProAdmCobranca = 0
                    End If
                    If Not (conrs("Fl_SempreConsultarCheque") Is DBNull.Value) Then
                        .FlSempreConsultarCheque = conrs("Fl_SempreConsultarCheque")
                    Else
                        .FlSempreConsultarCheque = 0
                    End If
                    ' The Ic_ columns mostly fall back to False, but the fallback is chosen per
                    ' column: Ic_MascaraCampoExtraCF uses String.Empty and Ic_PermitidoCartaFrete
                    ' uses 0.
                    If Not (conrs("Ic_DestacarIcmsST") Is DBNull.Value) Then
                        .IcDestacarIcmsST = conrs("Ic_DestacarIcmsST")
                    Else
                        .IcDestacarIcmsST = False
                    End If
                    If Not (conrs("Ic_ExigirHodometroNaVenda") Is DBNull.Value) Then
                        .IcExigirHodometroNaVenda = conrs("Ic_ExigirHodometroNaVenda")
                    Else
                        .IcExigirHodometroNaVenda = False
                    End If
                    If Not (conrs("Ic_ExigirRequisicaoNaVenda") Is DBNull.Value) Then
                        .IcExigirRequisicaoNaVenda = conrs("Ic_ExigirRequisicaoNaVenda")
                    Else
                        .IcExigirRequisicaoNaVenda = False
                    End If
                    ' Unlike the Ic_ columns around it, a NULL here becomes String.Empty.
                    If Not (conrs("Ic_MascaraCampoExtraCF") Is DBNull.Value) Then
                        .IcMascaraCampoExtraCF = conrs("Ic_MascaraCampoExtraCF")
                    Else
                        .IcMascaraCampoExtraCF = String.Empty
                    End If
                    ' A NULL here becomes 0, not False like the neighbouring Ic_ columns.
                    If Not (conrs("Ic_PermitidoCartaFrete") Is DBNull.Value) Then
                        .IcPermitidoCartaFrete = conrs("Ic_PermitidoCartaFrete")
                    Else
                        .IcPermitidoCartaFrete = 0
                    End If
                    If Not (conrs("Ic_PermitidoNegociarPrecoCartaFrete") Is DBNull.Value) Then
                        .IcPermitidoNegociarPrecoCartaFrete = conrs("Ic_PermitidoNegociarPrecoCartaFrete")
                    Else
                        .IcPermitidoNegociarPrecoCartaFrete = False
                    End If
                    If Not (conrs("Ic_PermitidoNegociarPrecoVendaAcertada") Is DBNull.Value) Then
                        .IcPermitidoNegociarPrecoVendaAcertada = conrs("Ic_PermitidoNegociarPrecoVendaAcertada")
                    Else
                        .IcPermitidoNegociarPrecoVendaAcertada = False
                    End If
                    If Not (conrs("Ic_PermitidoVale") Is DBNull.Value) Then
                        .IcPermitidoVale = conrs("Ic_PermitidoVale")
                    Else
                        .IcPermitidoVale = False
                    End If
                    If Not (conrs("Ic_RestringirVeiculo") Is DBNull.Value) Then
                        .IcRestringirVeiculo = conrs("Ic_RestringirVeiculo")
                    Else
                        .IcRestringirVeiculo = False
                    End If
                    If Not (conrs("Ic_Sincronizado") Is DBNull.Value) Then
                        .IcSincronizado = conrs("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    ' Each e-mail and name column gets its own String.Empty fallback, independent
                    ' of the others.
                    If Not (conrs("Nm_EMailAtualizacao") Is DBNull.Value) Then
                        .NmEMailAtualizacao = conrs("Nm_EMailAtualizacao")
                    Else
                        .NmEMailAtualizacao = String.Empty
                    End If
                    If Not (conrs("Nm_EMailContasPagar") Is DBNull.Value) Then
                        .NmEMailContasPagar = conrs("Nm_EMailContasPagar")
                    Else
                        .NmEMailContasPagar = String.Empty
                    End If
                    If Not (conrs("Nm_InfFreAba") Is DBNull.Value) Then
                        .NmInfFreAba = conrs("Nm_InfFreAba")
                    Else
                        .NmInfFreAba = String.Empty
                    End If
                    If Not (conrs("Nm_Observacao") Is DBNull.Value) Then
                        .NmObservacao = conrs("Nm_Observacao")
                    Else
                        .NmObservacao = String.Empty
                    End If
                    ' The three bank, three commercial and three personal references each have an
                    ' Nm_Ref column here and a matching Tl_Ref column loaded further down. The two
                    ' columns are read separately, so either one can be empty while the other has
                    ' a value.
                    If Not (conrs("Nm_RefBan1") Is DBNull.Value) Then
                        .NmRefBan1 = conrs("Nm_RefBan1")
                    Else
                        .NmRefBan1 = String.Empty
                    End If
                    If Not (conrs("Nm_RefBan2") Is DBNull.Value) Then
                        .NmRefBan2 = conrs("Nm_RefBan2")
                    Else
                        .NmRefBan2 = String.Empty
                    End If
                    If Not (conrs("Nm_RefBan3") Is DBNull.Value) Then
                        .NmRefBan3 = conrs("Nm_RefBan3")
                    Else
                        .NmRefBan3 = String.Empty
                    End If
                    If Not (conrs("Nm_RefCom1") Is DBNull.Value) Then
                        .NmRefCom1 = conrs("Nm_RefCom1")
                    Else
                        .NmRefCom1 = String.Empty
                    End If
                    If Not (conrs("Nm_RefCom2") Is DBNull.Value) Then
                        .NmRefCom2 = conrs("Nm_RefCom2")
                    Else
                        .NmRefCom2 = String.Empty
                    End If
                    If Not (conrs("Nm_RefCom3") Is DBNull.Value) Then
                        .NmRefCom3 = conrs("Nm_RefCom3")
                    Else
                        .NmRefCom3 = String.Empty
                    End If
                    If Not (conrs("Nm_RefPes1") Is DBNull.Value) Then
                        .NmRefPes1 = conrs("Nm_RefPes1")
                    Else
                        .NmRefPes1 = String.Empty
                    End If
                    If Not (conrs("Nm_RefPes2") Is DBNull.Value) Then
                        .NmRefPes2 = conrs("Nm_RefPes2")
                    Else
                        .NmRefPes2 = String.Empty
                    End If
                    If Not (conrs("Nm_RefPes3") Is DBNull.Value) Then
                        .NmRefPes3 = conrs("Nm_RefPes3")
                    Else
                        .NmRefPes3 = String.Empty
                    End If
                    ' The No_ columns from here through No_TipoPesoCalculoFrete fall back to 0
                    ' when NULL.
                    If Not (conrs("No_ConcederBrinde") Is DBNull.Value) Then
                        .NoConcederBrinde = conrs("No_ConcederBrinde")
                    Else
                        .NoConcederBrinde = 0
                    End If
                    If Not (conrs("No_LayOutArqImpCartoes") Is DBNull.Value) Then
                        .NoLayOutArqImpCartoes = conrs("No_LayOutArqImpCartoes")
                    Else
                        .NoLayOutArqImpCartoes = 0
                    End If
                    If Not (conrs("No_ModoRelacionarCupomNfe") Is DBNull.Value) Then
                        .NoModoRelacionarCupomNfe = conrs("No_ModoRelacionarCupomNfe")
                    Else
                        .NoModoRelacionarCupomNfe = 0
                    End If
                    If Not (conrs("No_QuandoConsiderarCondEspecialPreco") Is DBNull.Value) Then
                        .NoQuandoConsiderarCondEspecialPreco = conrs("No_QuandoConsiderarCondEspecialPreco")
                    Else
                        .NoQuandoConsiderarCondEspecialPreco = 0
                    End If
                    If Not (conrs("No_RestricaoDeVenda") Is DBNull.Value) Then
                        .NoRestricaoDeVenda = conrs("No_RestricaoDeVenda")
                    Else
                        .NoRestricaoDeVenda = 0
                    End If
                    If Not (conrs("No_SituacaoCredito") Is DBNull.Value) Then
                        .NoSituacaoCredito = conrs("No_SituacaoCredito")
                    Else
                        .NoSituacaoCredito = 0
                    End If
                    If Not (conrs("No_TipoEnvioNF") Is DBNull.Value) Then
                        .NoTipoEnvioNF = conrs("No_TipoEnvioNF")
                    Else
                        .NoTipoEnvioNF = 0
                    End If
                    If Not (conrs("No_TipoPagamento") Is DBNull.Value) Then
                        .NoTipoPagamento = conrs("No_TipoPagamento")
                    Else
                        .NoTipoPagamento = 0
                    End If
                    If Not (conrs("No_TipoPesoCalculoFrete") Is DBNull.Value) Then
                        .NoTipoPesoCalculoFrete = conrs("No_TipoPesoCalculoFrete")
                    Else
                        .NoTipoPesoCalculoFrete = 0
                    End If
                    ' The Te_ and Tl_ columns fall back to String.Empty.
                    If Not (conrs("Te_LblCampoExtraCF") Is DBNull.Value) Then
                        .TeLblCampoExtraCF = conrs("Te_LblCampoExtraCF")
                    Else
                        .TeLblCampoExtraCF = String.Empty
                    End If
                    ' This column is spelled TL_ and its property TLRefBan1, while the two that
                    ' follow use Tl_. Any rename must keep each string matching the column name
                    ' the query returns.
                    If Not (conrs("TL_RefBan1") Is DBNull.Value) Then
                        .TLRefBan1 = conrs("TL_RefBan1")
                    Else
                        .TLRefBan1 = String.Empty
                    End If
                    If Not (conrs("Tl_RefBan2") Is DBNull.Value) Then
                        .TlRefBan2 = conrs("Tl_RefBan2")
                    Else
                        .TlRefBan2 = String.Empty
                    End If
                    If Not (conrs("Tl_RefBan3") Is DBNull.Value) Then
                        .TlRefBan3 = conrs("Tl_RefBan3")
                    Else
                        .TlRefBan3 = String.Empty
                    End If
                    If Not (conrs("Tl_RefCom1") Is DBNull.Value) Then
                        .TlRefCom1 = conrs("Tl_RefCom1")
                    Else
                        .TlRefCom1 = String.Empty
                    End If
                    If Not (conrs("Tl_RefCom2") Is DBNull.Value) Then
                        .TlRefCom2 = conrs("Tl_RefCom2")
                    Else
                        .TlRefCom2 = String.Empty
                    End If
                    If Not (conrs("Tl_RefCom3") Is DBNull.Value) Then
                        .TlRefCom3 = conrs("Tl_RefCom3")
                    Else
                        .TlRefCom3 = String.Empty
                    End If
                    If Not (conrs("Tl_RefPes1") Is DBNull.Value) Then
                        .TlRefPes1 = conrs("Tl_RefPes1")
                    Else
                        .TlRefPes1 = String.Empty
                    End If
                    If Not (conrs("Tl_RefPes2") Is DBNull.Value) Then
                        .TlRefPes2 = conrs("Tl_RefPes2")
                    Else
                        .TlRefPes2 = String.Empty
                    End If
                    If Not (conrs("Tl_RefPes3") Is DBNull.Value) Then
                        .TlRefPes3 = conrs("Tl_RefPes3")
                    Else
                        .TlRefPes3 = String.Empty
                    End If
                    ' The Tx_ and Vl_ columns fall back to 0 when NULL.
                    If Not (conrs("Tx_AcrPag") Is DBNull.Value) Then
                        .TxAcrPag = conrs("Tx_AcrPag")
                    Else
                        .TxAcrPag = 0
                    End If
                    If Not (conrs("Tx_DesPag") Is DBNull.Value) Then
                        .TxDesPag = conrs("Tx_DesPag")
                    Else
                        .TxDesPag = 0
                    End If
                    If Not (conrs("Vl_Limite") Is DBNull.Value) Then
                        .VlLimite = conrs("Vl_Limite")
                    Else
                        .VlLimite = 0
                    End If
                    If Not (conrs("Vl_Salario") Is DBNull.Value) Then
                        .VlSalario = conrs("Vl_Salario")
                    Else
                        .VlSalario = 0
                    End If
                    ' These Ds_ columns sit beside No_ codes loaded above, such as Ds_TipoEnvioNF
                    ' next to No_TipoEnvioNF. Each is read independently, so a row can end up with
                    ' a code of 0 and a filled description, or a code with an empty description.
                    If Not (conrs("Ds_TipoEnvioNF") Is DBNull.Value) Then
                        .DsTipoEnvioNF = conrs("Ds_TipoEnvioNF")
                    Else
                        .DsTipoEnvioNF = String.Empty
                    End If
                    If Not (conrs("Ds_SituacaoCredito") Is DBNull.Value) Then
                        .DsSituacaoCredito = conrs("Ds_SituacaoCredito")
                    Else
                        .DsSituacaoCredito = String.Empty
                    End If
                    If Not (conrs("Ds_RestricaoDeVenda") Is DBNull.Value) Then
                        .DsRestricaoDeVenda = conrs("Ds_RestricaoDeVenda")
                    Else
                        .DsRestricaoDeVenda = String.Empty
                    End If
                    If Not (conrs("Ds_LayOutArqImpCartoes") Is DBNull.Value) Then
                        .DsLayOutArqImpCartoes = conrs("Ds_LayOutArqImpCartoes")
                    Else
                        .DsLayOutArqImpCartoes = String.Empty
                    End If
                    If Not (conrs("Ds_TipoPesoCalculoFrete") Is DBNull.Value) Then
                        .DsTipoPesoCalculoFrete = conrs("Ds_TipoPesoCalculoFrete")
                    Else
                        .DsTipoPesoCalculoFrete = String.Empty
                    End If
                    ' From Cd_Pessoa down to Cd_TipoLogradouro, every fallback is String.Empty,
                    ' including code, date and flag columns such as Cd_Bairro, Dt_FundNasc and
                    ' Fl_IssRetido. That empty string goes through the same conversion to the
                    ' property's type that a real value would.
                    If Not (conrs("Cd_Pessoa") Is DBNull.Value) Then
                        .CdPessoa = conrs("Cd_Pessoa")
                    Else
                        .CdPessoa = String.Empty
                    End If
                    If Not (conrs("Nm_Cliente") Is DBNull.Value) Then
                        .NmCliente = conrs("Nm_Cliente")
                    Else
                        .NmCliente = String.Empty
                    End If
                    If Not (conrs("Cd_CgcCpf") Is DBNull.Value) Then
                        .CdCgcCpf = conrs("Cd_CgcCpf")
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If Not (conrs("Cd_EpCob") Is DBNull.Value) Then
                        .CdEpCob = conrs("Cd_EpCob")
                    Else
                        .CdEpCob = String.Empty
                    End If
                    If Not (conrs("Cd_Ep") Is DBNull.Value) Then
                        .CdEp = conrs("Cd_Ep")
                    Else
                        .CdEp = String.Empty
                    End If
                    If Not (conrs("Cd_IEstRg") Is DBNull.Value) Then
                        .CdIEstRg = conrs("Cd_IEstRg")
                    Else
                        .CdIEstRg = String.Empty
                    End If
                    If Not (conrs("Cd_Telefone") Is DBNull.Value) Then
                        .CdTelefone = conrs("Cd_Telefone")
                    Else
                        .CdTelefone = String.Empty
                    End If
                    If Not (conrs("No_TipoPessoa") Is DBNull.Value) Then
                        .NoTipoPessoa = conrs("No_TipoPessoa")
                    Else
                        .NoTipoPessoa = String.Empty
                    End If
                    ' Dt_FundNasc, and Dt_Inclusao further down, are assigned exactly as the
                    ' reader returns them, with no formatting in this method.
                    If Not (conrs("Dt_FundNasc") Is DBNull.Value) Then
                        .DtFundNasc = conrs("Dt_FundNasc")
                    Else
                        .DtFundNasc = String.Empty
                    End If
                    If Not (conrs("Nm_Fantasia") Is DBNull.Value) Then
                        .NmFantasia = conrs("Nm_Fantasia")
                    Else
                        .NmFantasia = String.Empty
                    End If
                    If Not (conrs("Nm_Filiacao") Is DBNull.Value) Then
                        .NmFiliacao = conrs("Nm_Filiacao")
                    Else
                        .NmFiliacao = String.Empty
                    End If
                    ' Fl_IssRetido falls back to String.Empty, unlike the Fl_ columns above that
                    ' fall back to 0.
                    If Not (conrs("Fl_IssRetido") Is DBNull.Value) Then
                        .FlIssRetido = conrs("Fl_IssRetido")
                    Else
                        .FlIssRetido = String.Empty
                    End If
                    If Not (conrs("No_Imovel") Is DBNull.Value) Then
                        .NoImovel = conrs("No_Imovel")
                    Else
                        .NoImovel = String.Empty
                    End If
                    ' Columns ending in Cob are read separately from their counterparts without
                    ' the suffix, for example Nm_LogradouroCob and Nm_Logradouro, or Cd_CidadeCob
                    ' and Cd_Cidade. Each pair stays two independent values, and nothing is copied
                    ' from one to the other.
                    If Not (conrs("Ds_ComplementoCob") Is DBNull.Value) Then
                        .DsComplementoCob = conrs("Ds_ComplementoCob")
                    Else
                        .DsComplementoCob = String.Empty
                    End If
                    If Not (conrs("No_ImovelCob") Is DBNull.Value) Then
                        .NoImovelCob = conrs("No_ImovelCob")
                    Else
                        .NoImovelCob = String.Empty
                    End If
                    If Not (conrs("Cd_Bairro") Is DBNull.Value) Then
                        .CdBairro = conrs("Cd_Bairro")
                    Else
                        .CdBairro = String.Empty
                    End If
                    If Not (conrs("Nm_LogradouroCob") Is DBNull.Value) Then
                        .NmLogradouroCob = conrs("Nm_LogradouroCob")
                    Else
                        .NmLogradouroCob = String.Empty
                    End If
                    If Not (conrs("Nm_Logradouro") Is DBNull.Value) Then
                        .NmLogradouro = conrs("Nm_Logradouro")
                    Else
                        .NmLogradouro = String.Empty
                    End If
                    If Not (conrs("Cd_BairroCob") Is DBNull.Value) Then
                        .CdBairroCob = conrs("Cd_BairroCob")
                    Else
                        .CdBairroCob = String.Empty
                    End If
                    If Not (conrs("Cd_CidadeCob") Is DBNull.Value) Then
                        .CdCidadeCob = conrs("Cd_CidadeCob")
                    Else
                        .CdCidadeCob = String.Empty
                    End If
                    If Not (conrs("Cd_UfCob") Is DBNull.Value) Then
                        .CdUfCob = conrs("Cd_UfCob")
                    Else
                        .CdUfCob = String.Empty
                    End If
                    If Not (conrs("Cd_UF") Is DBNull.Value) Then
                        .CdUF = conrs("Cd_UF")
                    Else
                        .CdUF = String.Empty
                    End If
                    If Not (conrs("Cd_Cidade") Is DBNull.Value) Then
                        .CdCidade = conrs("Cd_Cidade")
                    Else
                        .CdCidade = String.Empty
                    End If
                    If Not (conrs("Dt_Inclusao") Is DBNull.Value) Then
                        .DtInclusao = conrs("Dt_Inclusao")
                    Else
                        .DtInclusao = String.Empty
                    End If
                    If Not (conrs("Cd_IMunicipal") Is DBNull.Value) Then
                        .CdIMunicipal = conrs("Cd_IMunicipal")
                    Else
                        .CdIMunicipal = String.Empty
                    End If
                    If Not (conrs("Ds_Complemento") Is DBNull.Value) Then
                        .DsComplemento = conrs("Ds_Complemento")
                    Else
                        .DsComplemento = String.Empty
                    End If
                    ' No_ChecksumPAF falls back to String.Empty, while No_CheckSum at the end of
                    ' the row falls back to 0.
                    If Not (conrs("No_ChecksumPAF") Is DBNull.Value) Then
                        .NoChecksumPAF = conrs("No_ChecksumPAF")
                    Else
                        .NoChecksumPAF = String.Empty
                    End If
                    ' Name and abbreviation columns such as Nm_GrupoCliente, Ds_SiglaUF and
                    ' Nm_Cidade are read alongside the matching Cd_ codes loaded above, each with
                    ' its own String.Empty fallback.
                    If Not (conrs("Nm_GrupoCliente") Is DBNull.Value) Then
                        .NmGrupoCliente = conrs("Nm_GrupoCliente")
                    Else
                        .NmGrupoCliente = String.Empty
                    End If
                    If Not (conrs("Ds_SiglaUF") Is DBNull.Value) Then
                        .DsSiglaUF = conrs("Ds_SiglaUF")
                    Else
                        .DsSiglaUF = String.Empty
                    End If
                    If Not (conrs("Ds_SiglaUFCob") Is DBNull.Value) Then
                        .DsSiglaUFCob = conrs("Ds_SiglaUFCob")
                    Else
                        .DsSiglaUFCob = String.Empty
                    End If
                    If Not (conrs("Nm_Cidade") Is DBNull.Value) Then
                        .NmCidade = conrs("Nm_Cidade")
                    Else
                        .NmCidade = String.Empty
                    End If
                    If Not (conrs("Nm_CidadeCob") Is DBNull.Value) Then
                        .NmCidadeCob = conrs("Nm_CidadeCob")
                    Else
                        .NmCidadeCob = String.Empty
                    End If
                    If Not (conrs("Nm_Bairro") Is DBNull.Value) Then
                        .NmBairro = conrs("Nm_Bairro")
                    Else
                        .NmBairro = String.Empty
                    End If
                    If Not (conrs("Cd_TipoLogradouroCob") Is DBNull.Value) Then
                        .CdTipoLogradouroCob = conrs("Cd_TipoLogradouroCob")
                    Else
                        .CdTipoLogradouroCob = String.Empty
                    End If
                    If Not (conrs("Cd_TipoLogradouro") Is DBNull.Value) Then
                        .CdTipoLogradouro = conrs("Cd_TipoLogradouro")
                    Else
                        .CdTipoLogradouro = String.Empty
                    End If
                    ' Accumulated amounts from here on fall back to 0 when NULL. For example,
                    ' Vl_AcumulosFaturados NULL and Vl_AcumulosAFaturar 150.5 load as 0 and 150.5.
                    If Not (conrs("Vl_AcumuloChequeEmitente") Is DBNull.Value) Then
                        .VlAcumuloChequeEmitente = conrs("Vl_AcumuloChequeEmitente")
                    Else
                        .VlAcumuloChequeEmitente = 0
                    End If
                    If Not (conrs("Ds_Observacao") Is DBNull.Value) Then
                        .DsObservacao = conrs("Ds_Observacao")
                    Else
                        .DsObservacao = String.Empty
                    End If
                    If Not (conrs("Vl_AcumulosChequeTerceiro") Is DBNull.Value) Then
                        .VlAcumulosChequeTerceiro = conrs("Vl_AcumulosChequeTerceiro")
                    Else
                        .VlAcumulosChequeTerceiro = 0
                    End If
                    If Not (conrs("Vl_AcumulosAFaturarCartaFrete") Is DBNull.Value) Then
                        .VlAcumulosAFaturarCartaFrete = conrs("Vl_AcumulosAFaturarCartaFrete")
                    Else
                        .VlAcumulosAFaturarCartaFrete = 0
                    End If
                    If Not (conrs("Vl_AcumulosFaturados") Is DBNull.Value) Then
                        .VlAcumulosFaturados = conrs("Vl_AcumulosFaturados")
                    Else
                        .VlAcumulosFaturados = 0
                    End If
                    If Not (conrs("Vl_AcumulosAFaturar") Is DBNull.Value) Then
                        .VlAcumulosAFaturar = conrs("Vl_AcumulosAFaturar")
                    Else
                        .VlAcumulosAFaturar = 0
                    End If
                    If Not (conrs("Vl_TotalAdiantamento") Is DBNull.Value) Then
                        .VlTotalAdiantamento = conrs("Vl_TotalAdiantamento")
                    Else
                        .VlTotalAdiantamento = 0
                    End If
                    If Not (conrs("Vl_AcumulosVales") Is DBNull.Value) Then
                        .VlAcumulosVales = conrs("Vl_AcumulosVales")
                    Else
                        .VlAcumulosVales = 0
                    End If

                    ' The last columns follow the same rule. A new column is added by reading it
                    ' here, by the exact name the query returns, with a fallback its property's
                    ' type can take.
                    If Not (conrs("Ds_PontoDeReferencia") Is DBNull.Value) Then
                        .DsPontoDeReferencia = conrs("Ds_PontoDeReferencia")
                    Else
                        .DsPontoDeReferencia = String.Empty
                    End If

                    If Not (conrs("Nm_ApelidoPortalCliente") Is DBNull.Value) Then
                        .NmApelidoPortalCliente = conrs("Nm_ApelidoPortalCliente")
                    Else
                        .NmApelidoPortalCliente = String.Empty
                    End If

                    ' These two Ic_ columns fall back to False, like most Ic_ columns above.
                    If Not (conrs("Ic_MostrarLimiteDisponivelNaNfce") Is DBNull.Value) Then
                        .IcMostrarLimiteDisponivelNaNfce = conrs("Ic_MostrarLimiteDisponivelNaNfce")
                    Else
                        .IcMostrarLimiteDisponivelNaNfce = False
                    End If

                    If Not (conrs("Ic_GerarBoletoNoFaturamento") Is DBNull.Value) Then
                        .IcGerarBoletoNoFaturamento = conrs("Ic_GerarBoletoNoFaturamento")
                    Else
                        .IcGerarBoletoNoFaturamento = False
                    End If

                    ' No_CheckSum falls back to 0; it is the last column read before the entity is
                    ' stored.
                    If Not (conrs("No_CheckSum") Is DBNull.Value) Then
                        .NoCheckSum = conrs("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' The entity is added only after every column is assigned. If any conversion above
                ' throws, this row is never added, and the list built so far is lost along with
                ' the exception.
                oL.Add(enti)
            End While
        Catch ex As Exception
            ' Every exception, including ErroGenericoException from the permission check, leaves
            ' the method here, so the caller receives no list.
            Throw ex
        Finally
            ' Runs on success and on every exception path. The BDados connection is closed first,
            ' then the reader if one was returned.
            BDados.FecharConexao()
            ' conrs is Nothing when the failure happened before _consultar returned, for example
            ' when permission was denied.
            If Not conrs Is Nothing Then
                conrs.Close()
            End If
        End Try
        ' Reached only when no exception occurred; the list holds one entry per row read, in
        ' reader order.
        Return oL
    End Function

End Class
