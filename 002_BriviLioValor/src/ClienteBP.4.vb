' Loads customer records for ClienteBP and turns them into ClienteBO objects. _consultar first
' checks _acessoPermitido("Consultar"). It then gets an IClienteDAL from FabricaDeDados and passes
' it Me.BDados and the five filters. The data reader it gets back is walked row by row, and each
' row becomes a new ClienteBO built with the same BDados value. Every column is null-tested before
' assignment, and the fallback value depends on the column group. The reader is closed in Finally
' before the list is returned. The calls must happen in that order: permission, query, mapping,
' then close.
Partial Public Class ClienteBP

#Region "Metodos Privados"
#Region "Consultar"
    ''' <summary>
    ''' Builds one ClienteBO per row returned by the DAL, applying the same default to every null
    ''' column. The filters are optional and default to 0 or an empty string. This method does not
    ''' interpret them.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdCliente As Integer = 0, _
              Optional ByVal CdPessoaUsuaria As Integer = 0, _
              Optional ByVal NmCliente As String = "", _
              Optional ByVal CdCgcCpf As String = "", _
              Optional ByVal CdTelefone As String = "") As List(Of ClienteBO)

        ' The DAL object is made on every call and lives only inside this method. It is created
        ' before the Try, so an exception from the factory goes straight to the caller without
        ' passing through the Catch or the Finally below.
        Dim iDAO As IClienteDAL = FabricaDeDados.FabricarClienteDAL()
        ' Reader starts as Nothing so the Finally block can tell whether the DAL call was ever
        ' reached. When the permission check or the query throws, there is no reader to close.
        Dim Reader As System.Data.Common.DbDataReader = Nothing
        ' A new ClienteBO is assigned to this variable for every row, so each list entry is a
        ' separate object. If one instance were reused and re-added, every entry would show the
        ' values of the last row.
        Dim MinhaBO As ClienteBO
        ' Objects are added to this list only inside the read loop. Its final count equals the
        ' number of rows the reader delivered: three rows give three objects, and zero rows give a
        ' count of 0.
        Dim MinhasBOs As New List(Of ClienteBO)

        ' One Try covers the permission check, the query and every column read. The same Finally
        ' therefore runs after a denial, a query error or a bad value in any single column.
        Try
            ' Permission is checked before any database access. A denied user gets
            ' ErroGenericoException and no query runs, so no partial list is ever built.
            If Not Me._acessoPermitido("Consultar") Then
                ' The message text is fixed. It reaches the caller as the exception from this
                ' method, because the Catch below throws the same object again.
                Throw New ErroGenericoException("Usuário não tem permissão para consultar a Tabela de Cliente")
            End If
            ' The filters go to the DAL unchanged. What a 0 code or an empty name, document or
            ' phone number means as a filter is decided there, not here.
            Reader = iDAO._consultar(Me.BDados, CdCliente, CdPessoaUsuaria, NmCliente, CdCgcCpf, CdTelefone)

            ' Rows are turned into objects in the order the reader delivers them. No duplicates
            ' are removed, so a customer returned twice appears twice in the list.
            While Reader.Read

                'Passando informações do Reader para o BO
                MinhaBO = New ClienteBO(Me.BDados)
                ' Each column is looked up by name twice, once for the DBNull test and once for
                ' the value. Renaming a column in the query means changing both strings in its
                ' block. If a name is absent from the result set, the reader's indexer throws
                ' before any fallback is applied, so a missing column is never treated as a null
                ' one.
                With MinhaBO

                    'TB Cliente 
                    If Not Reader("Cd_CarCob") Is DBNull.Value Then
                        ' The reader returns Object and the value is converted implicitly to the
                        ' property's type. A column whose database type cannot convert raises an
                        ' exception at this line, not later in the caller.
                        .CdCarCob = Reader("Cd_CarCob")
                    Else : .CdCarCob = Nothing
                    End If
                    ' The customer code is taken from the row, not from the CdCliente argument.
                    ' The object holds the key the DAL returned even when the filter was 0.
                    If Not Reader("Cd_Cliente") Is DBNull.Value Then
                        .CdCliente = Reader("Cd_Cliente")
                    Else : .CdCliente = Nothing
                    End If
                    ' The customer-table Cd_ columns, from Cd_CarCob to Cd_PessoaUsuaria, all fall
                    ' back to Nothing. The Cd_ columns under the TB Pessoa marker further down
                    ' fall back to String.Empty instead.
                    If Not Reader("Cd_CondPagCartaFrete") Is DBNull.Value Then
                        .CdCondPagCartaFrete = Reader("Cd_CondPagCartaFrete")
                    Else : .CdCondPagCartaFrete = Nothing
                    End If
                    ' Only the group code is read here. The group name comes later from
                    ' Nm_GrupoCliente with its own null test. A row can therefore yield
                    ' CdGrupoCliente set and NmGrupoCliente empty, or the reverse.
                    If Not Reader("Cd_GrupoCliente") Is DBNull.Value Then
                        .CdGrupoCliente = Reader("Cd_GrupoCliente")
                    Else : .CdGrupoCliente = Nothing
                    End If
                    ' CdPag is read separately from the Tx_AcrPag and Tx_DesPag rates below. A row
                    ' with a CdPag value and null rates produces the code plus two rates of 0.
                    If Not Reader("Cd_Pag") Is DBNull.Value Then
                        .CdPag = Reader("Cd_Pag")
                    Else : .CdPag = Nothing
                    End If
                    ' This value comes from the row. The CdPessoaUsuaria argument only went to the
                    ' DAL as a filter and is not copied into the object.
                    If Not Reader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = Reader("Cd_PessoaUsuaria")
                    Else : .CdPessoaUsuaria = Nothing
                    End If
                    ' E-mail and free-text fields become String.Empty when null. Callers can then
                    ' use string methods on them without a null check.
                    If Not Reader("Ds_EMail") Is DBNull.Value Then
                        .DsEMail = Reader("Ds_EMail")
                    Else : .DsEMail = String.Empty
                    End If
                    If Not Reader("Ds_ObservacaoNfFatura") Is DBNull.Value Then
                        .DsObservacaoNfFatura = Reader("Ds_ObservacaoNfFatura")
                    Else : .DsObservacaoNfFatura = String.Empty
                    End If
                    ' Flag columns use Nothing when null. On a value-type property that becomes
                    ' the type's default value, so a null flag reads the same as an unset one.
                    If Not Reader("Fl_BloqAutCredito") Is DBNull.Value Then
                        .FlBloqAutCredito = Reader("Fl_BloqAutCredito")
                    Else : .FlBloqAutCredito = Nothing
                    End If
                    If Not Reader("Fl_CanCredito") Is DBNull.Value Then
                        .FlCanCredito = Reader("Fl_CanCredito")
                    Else : .FlCanCredito = Nothing
                    End If
                    ' The three Fl_CarCob columns go to three separate properties, each with its
                    ' own null test. For example, Fl_CarCob1 filled and Fl_CarCob2 null leaves
                    ' FlCarCob1 with the stored value and FlCarCob2 at its default.
                    If Not Reader("Fl_CarCob1") Is DBNull.Value Then
                        .FlCarCob1 = Reader("Fl_CarCob1")
                    Else : .FlCarCob1 = Nothing
                    End If
                    If Not Reader("Fl_CarCob2") Is DBNull.Value Then
                        .FlCarCob2 = Reader("Fl_CarCob2")
                    Else : .FlCarCob2 = Nothing
                    End If
                    If Not Reader("Fl_CarCob3") Is DBNull.Value Then
                        .FlCarCob3 = Reader("Fl_CarCob3")
                    Else : .FlCarCob3 = Nothing
                    End If
                    If Not Reader("Fl_ChequeEmissao") Is DBNull.Value Then
                        .FlChequeEmissao = Reader("Fl_ChequeEmissao")
                    Else : .FlChequeEmissao = Nothing
                    End If
                    If Not Reader("Fl_ChequeEmissaoPreDatado") Is DBNull.Value Then
                        .FlChequeEmissaoPreDatado = Reader("Fl_ChequeEmissaoPreDatado")
                    Else : .FlChequeEmissaoPreDatado = Nothing
                    End If
                    If Not Reader("Fl_ChequeTerceiro") Is DBNull.Value Then
                        .FlChequeTerceiro = Reader("Fl_ChequeTerceiro")
                    Else : .FlChequeTerceiro = Nothing
                    End If
                    If Not Reader("Fl_CupomAssinado") Is DBNull.Value Then
                        .FlCupomAssinado = Reader("Fl_CupomAssinado")
                    Else : .FlCupomAssinado = Nothing
                    End If
                    ' FlDigCampoExtraCF is a flag, but the mask and label that share its
                    ' CampoExtraCF suffix are text. A row with a null flag and a filled mask gives
                    ' the flag's Nothing default and the mask's stored text.
                    If Not Reader("Fl_DigCampoExtraCF") Is DBNull.Value Then
                        .FlDigCampoExtraCF = Reader("Fl_DigCampoExtraCF")
                    Else : .FlDigCampoExtraCF = Nothing
                    End If
                    If Not Reader("Fl_ProAdmCobranca") Is DBNull.Value Then
                        .FlProAdmCobranca = Reader("Fl_ProAdmCobranca")
                    Else : .FlProAdmCobranca = Nothing
                    End If
                    If Not Reader("Fl_SempreConsultarCheque") Is DBNull.Value Then
                        .FlSempreConsultarCheque = Reader("Fl_SempreConsultarCheque")
                    Else : .FlSempreConsultarCheque = Nothing
                    End If
                    ' The Ic_ columns use the same Nothing fallback as the Fl_ columns above,
                    ' except Ic_MascaraCampoExtraCF, which falls back to String.Empty, and the two
                    ' Ic_ columns near the end that fall back to False.
                    If Not Reader("Ic_DestacarIcmsST") Is DBNull.Value Then
                        .IcDestacarIcmsST = Reader("Ic_DestacarIcmsST")
                    Else : .IcDestacarIcmsST = Nothing
                    End If
                    If Not Reader("Ic_ExigirHodometroNaVenda") Is DBNull.Value Then
                        .IcExigirHodometroNaVenda = Reader("Ic_ExigirHodometroNaVenda")
                    Else : .IcExigirHodometroNaVenda = Nothing
                    End If
                    If Not Reader("Ic_ExigirRequisicaoNaVenda") Is DBNull.Value Then
                        .IcExigirRequisicaoNaVenda = Reader("Ic_ExigirRequisicaoNaVenda")
                    Else : .IcExigirRequisicaoNaVenda = Nothing
                    End If
                    ' The mask and the label for the extra field both default to empty text. A
                    ' null in either reads the same as a blank value.
                    If Not Reader("Ic_MascaraCampoExtraCF") Is DBNull.Value Then
                        .IcMascaraCampoExtraCF = Reader("Ic_MascaraCampoExtraCF")
                    Else : .IcMascaraCampoExtraCF = String.Empty
                    End If
                    If Not Reader("Ic_PermitidoCartaFrete") Is DBNull.Value Then
                        .IcPermitidoCartaFrete = Reader("Ic_PermitidoCartaFrete")
                    Else : .IcPermitidoCartaFrete = Nothing
                    End If
                    If Not Reader("Ic_PermitidoNegociarPrecoCartaFrete") Is DBNull.Value Then
                        .IcPermitidoNegociarPrecoCartaFrete = Reader("Ic_PermitidoNegociarPrecoCartaFrete")
                    Else : .IcPermitidoNegociarPrecoCartaFrete = Nothing
                    End If
                    If Not Reader("Ic_PermitidoNegociarPrecoVendaAcertada") Is DBNull.Value Then
                        .IcPermitidoNegociarPrecoVendaAcertada = Reader("Ic_PermitidoNegociarPrecoVendaAcertada")
                    Else : .IcPermitidoNegociarPrecoVendaAcertada = Nothing
                    End If
                    If Not Reader("Ic_PermitidoVale") Is DBNull.Value Then
                        .IcPermitidoVale = Reader("Ic_PermitidoVale")
                    Else : .IcPermitidoVale = Nothing
                    End If
                    If Not Reader("Ic_RestringirVeiculo") Is DBNull.Value Then
                        .IcRestringirVeiculo = Reader("Ic_RestringirVeiculo")
                    Else : .IcRestringirVeiculo = Nothing
                    End If
                    ' This method only reports the stored IcSincronizado value. Nothing here sets
                    ' or changes it, whatever the filters were.
                    If Not Reader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = Reader("Ic_Sincronizado")
                    Else : .IcSincronizado = Nothing
                    End If
                    ' The update and payables e-mail columns are separate from Ds_EMail read
                    ' earlier. Each has its own null test, so an empty one says nothing about the
                    ' other two.
                    If Not Reader("Nm_EMailAtualizacao") Is DBNull.Value Then
                        .NmEMailAtualizacao = Reader("Nm_EMailAtualizacao")
                    Else : .NmEMailAtualizacao = String.Empty
                    End If
                    If Not Reader("Nm_EMailContasPagar") Is DBNull.Value Then
                        .NmEMailContasPagar = Reader("Nm_EMailContasPagar")
                    Else : .NmEMailContasPagar = String.Empty
                    End If
                    If Not Reader("Nm_InfFreAba") Is DBNull.Value Then
                        .NmInfFreAba = Reader("Nm_InfFreAba")
                    Else : .NmInfFreAba = String.Empty
                    End If
                    If Not Reader("Nm_Observacao") Is DBNull.Value Then
                        .NmObservacao = Reader("Nm_Observacao")
                    Else : .NmObservacao = String.Empty
                    End If
                    ' The reference names come in three numbered sets, RefBan, RefCom and RefPes,
                    ' and each slot falls back to empty text. The matching Tl_ columns further
                    ' down are read in the same 1, 2, 3 order, and each is null-tested on its own.
                    If Not Reader("Nm_RefBan1") Is DBNull.Value Then
                        .NmRefBan1 = Reader("Nm_RefBan1")
                    Else : .NmRefBan1 = String.Empty
                    End If
                    If Not Reader("Nm_RefBan2") Is DBNull.Value Then
                        .NmRefBan2 = Reader("Nm_RefBan2")
                    Else : .NmRefBan2 = String.Empty
                    End If
                    If Not Reader("Nm_RefBan3") Is DBNull.Value Then
                        .NmRefBan3 = Reader("Nm_RefBan3")
                    Else : .NmRefBan3 = String.Empty
                    End If
                    If Not Reader("Nm_RefCom1") Is DBNull.Value Then
                        .NmRefCom1 = Reader("Nm_RefCom1")
                    Else : .NmRefCom1 = String.Empty
                    End If
                    If Not Reader("Nm_RefCom2") Is DBNull.Value Then
                        .NmRefCom2 = Reader("Nm_RefCom2")
                    Else : .NmRefCom2 = String.Empty
                    End If
                    If Not Reader("Nm_RefCom3") Is DBNull.Value Then
                        .NmRefCom3 = Reader("Nm_RefCom3")
                    Else : .NmRefCom3 = String.Empty
                    End If
                    If Not Reader("Nm_RefPes1") Is DBNull.Value Then
                        .NmRefPes1 = Reader("Nm_RefPes1")
                    Else : .NmRefPes1 = String.Empty
                    End If
                    If Not Reader("Nm_RefPes2") Is DBNull.Value Then
                        .NmRefPes2 = Reader("Nm_RefPes2")
                    Else : .NmRefPes2 = String.Empty
                    End If
                    If Not Reader("Nm_RefPes3") Is DBNull.Value Then
                        .NmRefPes3 = Reader("Nm_RefPes3")
                    Else : .NmRefPes3 = String.Empty
                    End If
                    ' The No_ code columns also fall back to Nothing when null. Their matching Ds_
                    ' descriptions further down fall back to an empty string instead.
                    If Not Reader("No_ConcederBrinde") Is DBNull.Value Then
                        .NoConcederBrinde = Reader("No_ConcederBrinde")
                    Else : .NoConcederBrinde = Nothing
                    End If
                    If Not Reader("No_LayOutArqImpCartoes") Is DBNull.Value Then
                        .NoLayOutArqImpCartoes = Reader("No_LayOutArqImpCartoes")
                    Else : .NoLayOutArqImpCartoes = Nothing
                    End If
                    If Not Reader("No_ModoRelacionarCupomNfe") Is DBNull.Value Then
                        .NoModoRelacionarCupomNfe = Reader("No_ModoRelacionarCupomNfe")
                    Else : .NoModoRelacionarCupomNfe = Nothing
                    End If
                    If Not Reader("No_QuandoConsiderarCondEspecialPreco") Is DBNull.Value Then
                        .NoQuandoConsiderarCondEspecialPreco = Reader("No_QuandoConsiderarCondEspecialPreco")
                    Else : .NoQuandoConsiderarCondEspecialPreco = Nothing
                    End If
                    If Not Reader("No_RestricaoDeVenda") Is DBNull.Value Then
                        .NoRestricaoDeVenda = Reader("No_RestricaoDeVenda")
                    Else : .NoRestricaoDeVenda = Nothing
                    End If
                    ' A code and its Ds_ partner are never checked together. For example, a row
                    ' with No_SituacaoCredito filled and Ds_SituacaoCredito null gives
                    ' NoSituacaoCredito the code and DsSituacaoCredito an empty string.
                    If Not Reader("No_SituacaoCredito") Is DBNull.Value Then
                        .NoSituacaoCredito = Reader("No_SituacaoCredito")
                    Else : .NoSituacaoCredito = Nothing
                    End If
                    If Not Reader("No_TipoEnvioNF") Is DBNull.Value Then
                        .NoTipoEnvioNF = Reader("No_TipoEnvioNF")
                    Else : .NoTipoEnvioNF = Nothing
                    End If
                    If Not Reader("No_TipoPagamento") Is DBNull.Value Then
                        .NoTipoPagamento = Reader("No_TipoPagamento")
                    Else : .NoTipoPagamento = Nothing
                    End If
                    If Not Reader("No_TipoPesoCalculoFrete") Is DBNull.Value Then
                        .NoTipoPesoCalculoFrete = Reader("No_TipoPesoCalculoFrete")
                    Else : .NoTipoPesoCalculoFrete = Nothing
                    End If
                    If Not Reader("Te_LblCampoExtraCF") Is DBNull.Value Then
                        .TeLblCampoExtraCF = Reader("Te_LblCampoExtraCF")
                    Else : .TeLblCampoExtraCF = String.Empty
                    End If
                    ' The first bank reference column is written TL_RefBan1 while the other eight
                    ' are Tl_. The string passed to the indexer has to keep matching the column
                    ' name the query returns.
                    If Not Reader("TL_RefBan1") Is DBNull.Value Then
                        .TLRefBan1 = Reader("TL_RefBan1")
                    Else : .TLRefBan1 = String.Empty
                    End If
                    If Not Reader("Tl_RefBan2") Is DBNull.Value Then
                        .TlRefBan2 = Reader("Tl_RefBan2")
                    Else : .TlRefBan2 = String.Empty
                    End If
                    If Not Reader("Tl_RefBan3") Is DBNull.Value Then
                        .TlRefBan3 = Reader("Tl_RefBan3")
                    Else : .TlRefBan3 = String.Empty
                    End If
                    If Not Reader("Tl_RefCom1") Is DBNull.Value Then
                        .TlRefCom1 = Reader("Tl_RefCom1")
                    Else : .TlRefCom1 = String.Empty
                    End If
                    If Not Reader("Tl_RefCom2") Is DBNull.Value Then
                        .TlRefCom2 = Reader("Tl_RefCom2")
                    Else : .TlRefCom2 = String.Empty
                    End If
                    If Not Reader("Tl_RefCom3") Is DBNull.Value Then
                        .TlRefCom3 = Reader("Tl_RefCom3")
                    Else : .TlRefCom3 = String.Empty
                    End If
                    If Not Reader("Tl_RefPes1") Is DBNull.Value Then
                        .TlRefPes1 = Reader("Tl_RefPes1")
                    Else : .TlRefPes1 = String.Empty
                    End If
                    If Not Reader("Tl_RefPes2") Is DBNull.Value Then
                        .TlRefPes2 = Reader("Tl_RefPes2")
                    Else : .TlRefPes2 = String.Empty
                    End If
                    If Not Reader("Tl_RefPes3") Is DBNull.Value Then
                        .TlRefPes3 = Reader("Tl_RefPes3")
                    Else : .TlRefPes3 = String.Empty
                    End If
                    ' A null surcharge or discount rate becomes 0. Later arithmetic on these rates
                    ' never sees a missing value.
                    If Not Reader("Tx_AcrPag") Is DBNull.Value Then
                        .TxAcrPag = Reader("Tx_AcrPag")
                    Else : .TxAcrPag = 0
                    End If
                    If Not Reader("Tx_DesPag") Is DBNull.Value Then
                        .TxDesPag = Reader("Tx_DesPag")
                    Else : .TxDesPag = 0
                    End If
                    ' A null credit limit is read as 0. Callers therefore cannot tell a customer
                    ' with no limit recorded from one whose limit is zero.
                    If Not Reader("Vl_Limite") Is DBNull.Value Then
                        .VlLimite = Reader("Vl_Limite")
                    Else : .VlLimite = 0
                    End If
                    If Not Reader("Vl_Salario") Is DBNull.Value Then
                        ' Salary uses the same 0 fallback as the limit. After loading, a null
                        ' Vl_Salario and a stored 0 give the same VlSalario.
                        .VlSalario = Reader("Vl_Salario")
                    Else : .VlSalario = 0
                    End If
                    ' These descriptions are read alongside the No_ codes above. Either one can be
                    ' null without the other, and each gets its own default.
                    If Not Reader("Ds_TipoEnvioNF") Is DBNull.Value Then
                        .DsTipoEnvioNF = Reader("Ds_TipoEnvioNF")
                    Else : .DsTipoEnvioNF = String.Empty
                    End If
                    If Not Reader("Ds_SituacaoCredito") Is DBNull.Value Then
                        .DsSituacaoCredito = Reader("Ds_SituacaoCredito")
                    Else : .DsSituacaoCredito = String.Empty
                    End If
                    If Not Reader("Ds_RestricaoDeVenda") Is DBNull.Value Then
                        .DsRestricaoDeVenda = Reader("Ds_RestricaoDeVenda")
                    Else : .DsRestricaoDeVenda = String.Empty
                    End If
                    If Not Reader("Ds_LayOutArqImpCartoes") Is DBNull.Value Then
                        .DsLayOutArqImpCartoes = Reader("Ds_LayOutArqImpCartoes")
                    Else : .DsLayOutArqImpCartoes = String.Empty
                    End If
                    If Not Reader("Ds_TipoPesoCalculoFrete") Is DBNull.Value Then
                        .DsTipoPesoCalculoFrete = Reader("Ds_TipoPesoCalculoFrete")
                    Else : .DsTipoPesoCalculoFrete = String.Empty
                    End If

                    'TB Pessoa
                    If Not Reader("Cd_Pessoa") Is DBNull.Value Then
                        ' From here on the Cd_ and No_ columns fall back to String.Empty, not to
                        ' Nothing as in the customer-table part above. Code that tests for an
                        ' unset value has to use the right default for each group.
                        .CdPessoa = Reader("Cd_Pessoa")
                    Else : .CdPessoa = String.Empty
                    End If
                    If Not Reader("Nm_Cliente") Is DBNull.Value Then
                        ' The name, document and phone number are taken from the row, not from the
                        ' NmCliente, CdCgcCpf and CdTelefone arguments. The object holds the
                        ' stored values whatever filter text was passed.
                        .NmCliente = Reader("Nm_Cliente")
                    Else : .NmCliente = String.Empty
                    End If
                    If Not Reader("Cd_CgcCpf") Is DBNull.Value Then
                        .CdCgcCpf = Reader("Cd_CgcCpf")
                    Else : .CdCgcCpf = String.Empty
                    End If
                    ' The address data comes in pairs: the plain columns and the Cob columns. Each
                    ' side is null-checked on its own, so one address can be filled while the
                    ' other is empty.
                    If Not Reader("Cd_EpCob") Is DBNull.Value Then
                        ' Each block finds its column by name, so the order of the blocks (here
                        ' Cob first, then the plain one) has no effect on the values assigned.
                        .CdEpCob = Reader("Cd_EpCob")
                    Else : .CdEpCob = String.Empty
                    End If
                    If Not Reader("Cd_Ep") Is DBNull.Value Then
                        .CdEp = Reader("Cd_Ep")
                    Else : .CdEp = String.Empty
                    End If
                    If Not Reader("Cd_IEstRg") Is DBNull.Value Then
                        .CdIEstRg = Reader("Cd_IEstRg")
                    Else : .CdIEstRg = String.Empty
                    End If
                    If Not Reader("Cd_Telefone") Is DBNull.Value Then
                        .CdTelefone = Reader("Cd_Telefone")
                    Else : .CdTelefone = String.Empty
                    End If

                    ' No_TipoPessoa, No_Imovel, No_ImovelCob and No_ChecksumPAF all fall back to
                    ' empty text. No_CheckSum at the end of the row falls back to 0.
                    If Not Reader("No_TipoPessoa") Is DBNull.Value Then
                        .NoTipoPessoa = Reader("No_TipoPessoa")
                    Else : .NoTipoPessoa = String.Empty
                    End If
                    ' Both date columns, this one and Dt_Inclusao, use the same String.Empty
                    ' fallback as the text fields around them.
                    If Not Reader("Dt_FundNasc") Is DBNull.Value Then
                        .DtFundNasc = Reader("Dt_FundNasc")
                    Else : .DtFundNasc = String.Empty
                    End If
                    If Not Reader("Nm_Fantasia") Is DBNull.Value Then
                        .NmFantasia = Reader("Nm_Fantasia")
                    Else : .NmFantasia = String.Empty
                    End If
                    If Not Reader("Nm_Filiacao") Is DBNull.Value Then
                        .NmFiliacao = Reader("Nm_Filiacao")
                    Else : .NmFiliacao = String.Empty
                    End If
                    ' This flag sits with the person columns and falls back to String.Empty, not
                    ' to Nothing like FlBloqAutCredito and the other customer-table flags. A check
                    ' for its unset value must use the empty-string form.
                    If Not Reader("Fl_IssRetido") Is DBNull.Value Then
                        .FlIssRetido = Reader("Fl_IssRetido")
                    Else : .FlIssRetido = String.Empty
                    End If
                    If Not Reader("No_Imovel") Is DBNull.Value Then
                        .NoImovel = Reader("No_Imovel")
                    Else : .NoImovel = String.Empty
                    End If
                    ' The billing complement is read here, and the plain Ds_Complemento much
                    ' further down. The two are related only by property name, and either can be
                    ' empty without the other.
                    If Not Reader("Ds_ComplementoCob") Is DBNull.Value Then
                        .DsComplementoCob = Reader("Ds_ComplementoCob")
                    Else : .DsComplementoCob = String.Empty
                    End If
                    If Not Reader("No_ImovelCob") Is DBNull.Value Then
                        .NoImovelCob = Reader("No_ImovelCob")
                    Else : .NoImovelCob = String.Empty
                    End If
                    If Not Reader("Cd_Bairro") Is DBNull.Value Then
                        .CdBairro = Reader("Cd_Bairro")
                    Else : .CdBairro = String.Empty
                    End If

                    If Not Reader("Nm_LogradouroCob") Is DBNull.Value Then
                        .NmLogradouroCob = Reader("Nm_LogradouroCob")
                    Else : .NmLogradouroCob = String.Empty
                    End If
                    If Not Reader("Nm_Logradouro") Is DBNull.Value Then
                        .NmLogradouro = Reader("Nm_Logradouro")
                    Else : .NmLogradouro = String.Empty
                    End If

                    If Not Reader("Cd_BairroCob") Is DBNull.Value Then
                        .CdBairroCob = Reader("Cd_BairroCob")
                    Else : .CdBairroCob = String.Empty
                    End If
                    If Not Reader("Cd_CidadeCob") Is DBNull.Value Then
                        .CdCidadeCob = Reader("Cd_CidadeCob")
                    Else : .CdCidadeCob = String.Empty
                    End If
                    ' The UF codes and the Ds_SiglaUF and Ds_SiglaUFCob columns read later are
                    ' separate, each with its own test. For example, Cd_UfCob filled with a null
                    ' Ds_SiglaUFCob gives CdUfCob the code and DsSiglaUFCob an empty string.
                    If Not Reader("Cd_UfCob") Is DBNull.Value Then
                        .CdUfCob = Reader("Cd_UfCob")
                    Else : .CdUfCob = String.Empty
                    End If
                    If Not Reader("Cd_UF") Is DBNull.Value Then
                        .CdUF = Reader("Cd_UF")
                    Else : .CdUF = String.Empty
                    End If
                    If Not Reader("Cd_Cidade") Is DBNull.Value Then
                        .CdCidade = Reader("Cd_Cidade")
                    Else : .CdCidade = String.Empty
                    End If

                    If Not Reader("Dt_Inclusao") Is DBNull.Value Then
                        .DtInclusao = Reader("Dt_Inclusao")
                    Else : .DtInclusao = String.Empty
                    End If

                    If Not Reader("Cd_IMunicipal") Is DBNull.Value Then
                        .CdIMunicipal = Reader("Cd_IMunicipal")
                    Else : .CdIMunicipal = String.Empty
                    End If

                    If Not Reader("Ds_Complemento") Is DBNull.Value Then
                        .DsComplemento = Reader("Ds_Complemento")
                    Else : .DsComplemento = String.Empty
                    End If

                    If Not Reader("No_ChecksumPAF") Is DBNull.Value Then
                        .NoChecksumPAF = Reader("No_ChecksumPAF")
                    Else : .NoChecksumPAF = String.Empty
                    End If

                    If Not Reader("Nm_GrupoCliente") Is DBNull.Value Then
                        .NmGrupoCliente = Reader("Nm_GrupoCliente")
                    Else : .NmGrupoCliente = String.Empty
                    End If
                    If Not Reader("Ds_SiglaUF") Is DBNull.Value Then
                        .DsSiglaUF = Reader("Ds_SiglaUF")
                    Else : .DsSiglaUF = String.Empty
                    End If
                    If Not Reader("Ds_SiglaUFCob") Is DBNull.Value Then
                        .DsSiglaUFCob = Reader("Ds_SiglaUFCob")
                    Else : .DsSiglaUFCob = String.Empty
                    End If
                    ' Nm_Cidade and Nm_Bairro are read alongside Cd_Cidade and Cd_Bairro. The
                    ' object carries both the code and the name from this single row, and each
                    ' half of a pair can be empty independently.
                    If Not Reader("Nm_Cidade") Is DBNull.Value Then
                        .NmCidade = Reader("Nm_Cidade")
                    Else : .NmCidade = String.Empty
                    End If
                    If Not Reader("Nm_CidadeCob") Is DBNull.Value Then
                        .NmCidadeCob = Reader("Nm_CidadeCob")
                    Else : .NmCidadeCob = String.Empty
                    End If
                    If Not Reader("Nm_Bairro") Is DBNull.Value Then
                        .NmBairro = Reader("Nm_Bairro")
                    Else : .NmBairro = String.Empty
                    End If
                    ' The Cob and plain Cd_TipoLogradouro columns complete the address pairs. Like
                    ' the other address codes in this part, they fall back to empty text.
                    If Not Reader("Cd_TipoLogradouroCob") Is DBNull.Value Then
                        .CdTipoLogradouroCob = Reader("Cd_TipoLogradouroCob")
                    Else : .CdTipoLogradouroCob = String.Empty
                    End If
                    If Not Reader("Cd_TipoLogradouro") Is DBNull.Value Then
                        .CdTipoLogradouro = Reader("Cd_TipoLogradouro")
                    Else : .CdTipoLogradouro = String.Empty
                    End If
                    ' The accumulated cheque, billing, advance and voucher totals all read as 0
                    ' when null. A customer with no movements shows a zero balance instead of an
                    ' empty one.
                    If Not Reader("Vl_AcumuloChequeEmitente") Is DBNull.Value Then
                        .VlAcumuloChequeEmitente = Reader("Vl_AcumuloChequeEmitente")
                    Else : .VlAcumuloChequeEmitente = 0
                    End If
                    ' Ds_Observacao is a different column from Nm_Observacao read in the customer
                    ' part. Each falls back to an empty string on its own, so one can hold text
                    ' while the other is blank.
                    If Not Reader("Ds_Observacao") Is DBNull.Value Then
                        .DsObservacao = Reader("Ds_Observacao")
                    Else : .DsObservacao = String.Empty
                    End If
                    If Not Reader("Vl_AcumulosChequeTerceiro") Is DBNull.Value Then
                        .VlAcumulosChequeTerceiro = Reader("Vl_AcumulosChequeTerceiro")
                    Else : .VlAcumulosChequeTerceiro = 0
                    End If

                    ' As an example, Vl_AcumulosFaturados of 150.00 with a null
                    ' Vl_AcumulosAFaturar gives the properties 150.00 and 0. A caller adding the
                    ' two gets 150.00 without any null handling.
                    If Not Reader("Vl_AcumulosAFaturarCartaFrete") Is DBNull.Value Then
                        .VlAcumulosAFaturarCartaFrete = Reader("Vl_AcumulosAFaturarCartaFrete")
                    Else : .VlAcumulosAFaturarCartaFrete = 0
                    End If
                    If Not Reader("Vl_AcumulosFaturados") Is DBNull.Value Then
                        .VlAcumulosFaturados = Reader("Vl_AcumulosFaturados")
                    Else : .VlAcumulosFaturados = 0
                    End If
                    If Not Reader("Vl_AcumulosAFaturar") Is DBNull.Value Then
                        .VlAcumulosAFaturar = Reader("Vl_AcumulosAFaturar")
                    Else : .VlAcumulosAFaturar = 0
                    End If
                    If Not Reader("Vl_TotalAdiantamento") Is DBNull.Value Then
                        .VlTotalAdiantamento = Reader("Vl_TotalAdiantamento")
                    Else : .VlTotalAdiantamento = 0
                    End If
                    If Not Reader("Vl_AcumulosVales") Is DBNull.Value Then
                        .VlAcumulosVales = Reader("Vl_AcumulosVales")
                    Else : .VlAcumulosVales = 0
                    End If
                    If Not Reader("Ds_PontoDeReferencia") Is DBNull.Value Then
                        .DsPontoDeReferencia = Reader("Ds_PontoDeReferencia")
                    Else : .DsPontoDeReferencia = String.Empty
                    End If
                    ' The portal nickname, like the other name columns, falls back to empty text
                    ' when null.
                    If Not Reader("Nm_ApelidoPortalCliente") Is DBNull.Value Then
                        .NmApelidoPortalCliente = Reader("Nm_ApelidoPortalCliente")
                    Else : .NmApelidoPortalCliente = String.Empty
                    End If
                    ' These two flags default explicitly to False. The other Fl_ and Ic_ columns
                    ' default to Nothing.
                    If Not Reader("Ic_MostrarLimiteDisponivelNaNfce") Is DBNull.Value Then
                        .IcMostrarLimiteDisponivelNaNfce = Reader("Ic_MostrarLimiteDisponivelNaNfce")
                    Else : .IcMostrarLimiteDisponivelNaNfce = False
                    End If
                    If Not Reader("Ic_GerarBoletoNoFaturamento") Is DBNull.Value Then
                        .IcGerarBoletoNoFaturamento = Reader("Ic_GerarBoletoNoFaturamento")
                    Else : .IcGerarBoletoNoFaturamento = False
                    End If

                    ' The picture is left as Nothing when the column is null. Unlike the text
                    ' fields, there is no empty default, so callers must test it before use.
                    If Not Reader("Im_Pessoa") Is DBNull.Value Then
                        .ImPessoa = Reader("Im_Pessoa")
                    Else : .ImPessoa = Nothing
                    End If

                    ' A null checksum reads as 0, not as an empty string like No_ChecksumPAF
                    ' above. Code comparing the two must allow for the different defaults.
                    If Not Reader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = Reader("No_CheckSum")
                    Else : .NoCheckSum = 0
                    End If

                End With
                ' The object is added only after every column has been read. A failure on any
                ' column leaves that row out and ends the whole query.
                MinhasBOs.Add(MinhaBO)
            End While

        Catch ex As Exception
            ' Any failure is passed on to the caller. The partly filled list is never returned.
            Throw ex

        Finally
            ' The reader is closed whether the loop finished or failed. The test skips the close
            ' when the query never ran.
            If Reader IsNot Nothing Then
                ' The reader is closed before Return runs, so the caller receives a finished list
                ' and is never handed an open reader. When an exception occurs mid-loop, the close
                ' still runs before the exception leaves the method.
                Reader.Close()
            End If
        End Try

        ' With no matching rows this is an empty list, never Nothing.
        Return MinhasBOs

    End Function
#End Region
#End Region

End Class
