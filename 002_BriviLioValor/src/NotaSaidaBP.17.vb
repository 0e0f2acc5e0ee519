' Fetches one outgoing invoice item by a four-part key and copies every column of the matching row
' onto a new ItemNotaSaidaBO. The method first checks the key, then gets a data-access object from
' FabricaDeDados and opens the shared BDados connection. It then checks the "Consultar"
' permission, asks the DAL's _obter for a data reader, and maps the first row field by field,
' turning each DBNull into a type-specific default. The same BDados object serves the DAL call and
' is handed to the new business object. A Finally block closes the connection and reader on every
' path, and the method returns Nothing when no row matches.
Imports System.Data.Common
Imports System.Xml.Serialization

Imports BriviLio.Valor.NFe
Imports NFe.Classes

Partial Public Class NotaSaidaBP

#Region " Propriedades "
#End Region

    '#### TRECHO PROTEGIDO DO CÓDIGO - EFETUE AS ALTERAÇÕES FORA DAS TAGS ABAIXO - ABP;R;I;SEL;84 ####
    '#### INICIO [Criação das Regras de negócio (Procedures)] -  ####

    Friend Function _obterItemNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal NoItem As Integer) As ItemNotaSaidaBO
        ' Because the four tests are joined with And, this throws only when every key is zero,
        ' since an Integer compared with Nothing compares with 0. For example, (0, 0, 0, 5) passes
        ' and reaches the query, while (0, 0, 0, 0) is rejected before any connection is opened.
        If CdPessoaUsuaria =  Nothing And CdTipoNF =  Nothing And NoItem =  Nothing And NoNota =  Nothing Then Throw New Exception("Erro na consulta da ItemNotaSaida, não foi informado o código para pesquisa")
        ' The DAL comes from the factory instead of being created here, so this method depends
        ' only on the IItemNotaSaidaDAL interface.
        Dim ItemNotaSaidaFab As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL()
        ' Declared outside the Try so the Finally block can see it. It stays Nothing if anything
        ' fails before _obter returns, which the null check below allows for.
        Dim DRItemNotaSaida As DbDataReader = Nothing
        ' Holds the result. It stays Nothing unless a row is found and fully mapped, so a missing
        ' row gives Nothing rather than an empty object.
        Dim ItemNotaSaidaBk As ItemNotaSaidaBO = Nothing

        Try
            ' The connection is opened inside the Try and before the permission check, so the
            ' Finally block closes it even when permission is refused.
            BDados.AbrirConexao()

            ' A refused permission raises ErroGenericoException. The Catch below rethrows it
            ' unchanged, so callers can tell it apart from a lookup that simply finds nothing.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' The DAL receives the keys in the order CdPessoaUsuaria, CdTipoNF, NoItem, NoNota,
            ' which is not this method's parameter order. Any change to either signature must keep
            ' these positions matched to the DAL's parameters.
            DRItemNotaSaida = ItemNotaSaidaFab._obter(BDados, CdPessoaUsuaria, CdTipoNF, NoItem, NoNota)

            ' Only the first row is read, so if the query returned more than one row, the rest are
            ' ignored.
            If DRItemNotaSaida.Read() Then

                ' The business object is built with the same BDados instance, so it shares the
                ' connection context this method manages.
                Dim ItemNotaSaida As New ItemNotaSaidaBO(BDados)
                With ItemNotaSaida
                    ' Each column follows the same pattern: read with an explicit conversion when
                    ' present, otherwise the default for its kind. Numeric and date fields get
                    ' Nothing, which is the property type's default value, strings get
                    ' String.Empty and flags get False. A missing column name throws from the
                    ' reader instead of defaulting.
                    If DRItemNotaSaida("Cd_Abastecimento") IsNot DBNull.Value Then .CdAbastecimento = CInt(DRItemNotaSaida("Cd_Abastecimento")) Else .CdAbastecimento = Nothing
                    If DRItemNotaSaida("Cd_CfopItem") IsNot DBNull.Value Then .CdCfopItem = CStr(DRItemNotaSaida("Cd_CfopItem")) Else .CdCfopItem = String.Empty
                    If DRItemNotaSaida("Cd_CompCFOP") IsNot DBNull.Value Then .CdCompCFOP = CStr(DRItemNotaSaida("Cd_CompCFOP")) Else .CdCompCFOP = String.Empty
                    If DRItemNotaSaida("Cd_Kardex") IsNot DBNull.Value Then .CdKardex = CInt(DRItemNotaSaida("Cd_Kardex")) Else .CdKardex = Nothing
                    If DRItemNotaSaida("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(DRItemNotaSaida("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If DRItemNotaSaida("Cd_Produto") IsNot DBNull.Value Then .CdProduto = CInt(DRItemNotaSaida("Cd_Produto")) Else .CdProduto = Nothing
                    If DRItemNotaSaida("Cd_GrupoProdutoTef") IsNot DBNull.Value Then .CdGrupoProdutoTef = CInt(DRItemNotaSaida("Cd_GrupoProdutoTef")) Else .CdGrupoProdutoTef = Nothing
                    If DRItemNotaSaida("Cd_TipoNF") IsNot DBNull.Value Then .CdTipoNF = CInt(DRItemNotaSaida("Cd_TipoNF")) Else .CdTipoNF = Nothing
                    ' Flag columns default to False on DBNull, so a null flag cannot be told apart
                    ' from a stored false.
                    If DRItemNotaSaida("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(DRItemNotaSaida("Ic_Sincronizado")) Else .IcSincronizado = False
                    If DRItemNotaSaida("No_ChecksumPAF") IsNot DBNull.Value Then .NoChecksumPAF = CInt(DRItemNotaSaida("No_ChecksumPAF")) Else .NoChecksumPAF = Nothing
                    If DRItemNotaSaida("No_CstPisCofins") IsNot DBNull.Value Then .NoCstPisCofins = CInt(DRItemNotaSaida("No_CstPisCofins")) Else .NoCstPisCofins = Nothing
                    If DRItemNotaSaida("No_Item") IsNot DBNull.Value Then .NoItem = CInt(DRItemNotaSaida("No_Item")) Else .NoItem = Nothing
                    If DRItemNotaSaida("No_NaturezaReceita") IsNot DBNull.Value Then .NoNaturezaReceita = CInt(DRItemNotaSaida("No_NaturezaReceita")) Else .NoNaturezaReceita = Nothing
                    If DRItemNotaSaida("No_Nota") IsNot DBNull.Value Then .NoNota = CInt(DRItemNotaSaida("No_Nota")) Else .NoNota = Nothing
                    ' These tax situation codes are kept as text, so any leading zeros stored in
                    ' the column survive, which CInt would drop.
                    If DRItemNotaSaida("No_SitTributaria") IsNot DBNull.Value Then .NoSitTributaria = CStr(DRItemNotaSaida("No_SitTributaria")) Else .NoSitTributaria = String.Empty
                    If DRItemNotaSaida("No_TribIcms") IsNot DBNull.Value Then .NoTribIcms = CStr(DRItemNotaSaida("No_TribIcms")) Else .NoTribIcms = String.Empty
                    ' Quantity, rates and monetary values are converted with CDec, so fractional
                    ' amounts keep decimal precision instead of being rounded as they would be by
                    ' CInt.
                    If DRItemNotaSaida("Qt_Unidade") IsNot DBNull.Value Then .QtUnidade = CDec(DRItemNotaSaida("Qt_Unidade")) Else .QtUnidade = Nothing
                    If DRItemNotaSaida("Tx_AliquotaEstadual") IsNot DBNull.Value Then .TxAliquotaEstadual = CDec(DRItemNotaSaida("Tx_AliquotaEstadual")) Else .TxAliquotaEstadual = Nothing
                    If DRItemNotaSaida("Tx_AliquotaFederal") IsNot DBNull.Value Then .TxAliquotaFederal = CDec(DRItemNotaSaida("Tx_AliquotaFederal")) Else .TxAliquotaFederal = Nothing
                    If DRItemNotaSaida("Tx_AliquotaMunicipal") IsNot DBNull.Value Then .TxAliquotaMunicipal = CDec(DRItemNotaSaida("Tx_AliquotaMunicipal")) Else .TxAliquotaMunicipal = Nothing
                    If DRItemNotaSaida("Tx_BaseCalculo") IsNot DBNull.Value Then .TxBaseCalculo = CDec(DRItemNotaSaida("Tx_BaseCalculo")) Else .TxBaseCalculo = Nothing
                    If DRItemNotaSaida("Tx_Icms") IsNot DBNull.Value Then .TxIcms = CDec(DRItemNotaSaida("Tx_Icms")) Else .TxIcms = Nothing
                    If DRItemNotaSaida("Tx_IPIItem") IsNot DBNull.Value Then .TxIPIItem = CDec(DRItemNotaSaida("Tx_IPIItem")) Else .TxIPIItem = Nothing
                    If DRItemNotaSaida("Vl_AcrescimoItem") IsNot DBNull.Value Then .VlAcrescimoItem = CDec(DRItemNotaSaida("Vl_AcrescimoItem")) Else .VlAcrescimoItem = Nothing
                    If DRItemNotaSaida("Vl_BaseCalculoIcmsStAnterior") IsNot DBNull.Value Then .VlBaseCalculoIcmsStAnterior = CDec(DRItemNotaSaida("Vl_BaseCalculoIcmsStAnterior")) Else .VlBaseCalculoIcmsStAnterior = Nothing
                    If DRItemNotaSaida("Vl_BCCofins") IsNot DBNull.Value Then .VlBCCofins = CDec(DRItemNotaSaida("Vl_BCCofins")) Else .VlBCCofins = Nothing
                    If DRItemNotaSaida("Vl_BCIcmsItem") IsNot DBNull.Value Then .VlBCIcmsItem = CDec(DRItemNotaSaida("Vl_BCIcmsItem")) Else .VlBCIcmsItem = Nothing
                    If DRItemNotaSaida("Vl_BCIcmsSTItem") IsNot DBNull.Value Then .VlBCIcmsSTItem = CDec(DRItemNotaSaida("Vl_BCIcmsSTItem")) Else .VlBCIcmsSTItem = Nothing
                    If DRItemNotaSaida("Vl_BCPis") IsNot DBNull.Value Then .VlBCPis = CDec(DRItemNotaSaida("Vl_BCPis")) Else .VlBCPis = Nothing
                    If DRItemNotaSaida("Vl_DescontoItem") IsNot DBNull.Value Then .VlDescontoItem = CDec(DRItemNotaSaida("Vl_DescontoItem")) Else .VlDescontoItem = Nothing
                    If DRItemNotaSaida("Vl_IcmsItem") IsNot DBNull.Value Then .VlIcmsItem = CDec(DRItemNotaSaida("Vl_IcmsItem")) Else .VlIcmsItem = Nothing
                    If DRItemNotaSaida("Vl_IcmsStAnterior") IsNot DBNull.Value Then .VlIcmsStAnterior = CDec(DRItemNotaSaida("Vl_IcmsStAnterior")) Else .VlIcmsStAnterior = Nothing
                    If DRItemNotaSaida("Vl_IcmsSTItem") IsNot DBNull.Value Then .VlIcmsSTItem = CDec(DRItemNotaSaida("Vl_IcmsSTItem")) Else .VlIcmsSTItem = Nothing
                    If DRItemNotaSaida("Vl_IPIItem") IsNot DBNull.Value Then .VlIPIItem = CDec(DRItemNotaSaida("Vl_IPIItem")) Else .VlIPIItem = Nothing
                    If DRItemNotaSaida("Vl_OutrasDespesasItem") IsNot DBNull.Value Then .VlOutrasDespesasItem = CDec(DRItemNotaSaida("Vl_OutrasDespesasItem")) Else .VlOutrasDespesasItem = Nothing
                    If DRItemNotaSaida("Vl_UnitTabela") IsNot DBNull.Value Then .VlUnitTabela = CDec(DRItemNotaSaida("Vl_UnitTabela")) Else .VlUnitTabela = Nothing
                    If DRItemNotaSaida("Vl_UnitVenda") IsNot DBNull.Value Then .VlUnitVenda = CDec(DRItemNotaSaida("Vl_UnitVenda")) Else .VlUnitVenda = Nothing
                    If DRItemNotaSaida("Nm_Produto") IsNot DBNull.Value Then .NmProduto = CStr(DRItemNotaSaida("Nm_Produto")) Else .NmProduto = String.Empty
                    If DRItemNotaSaida("Cd_Unidade") IsNot DBNull.Value Then .CdUnidade = CStr(DRItemNotaSaida("Cd_Unidade")) Else .CdUnidade = String.Empty
                    If DRItemNotaSaida("Ds_ClassificacaoFiscal") IsNot DBNull.Value Then .DsClassificacaoFiscal = CStr(DRItemNotaSaida("Ds_ClassificacaoFiscal")) Else .DsClassificacaoFiscal = String.Empty
                    If DRItemNotaSaida("No_CstSaida") IsNot DBNull.Value Then .NoCstSaida = CStr(DRItemNotaSaida("No_CstSaida")) Else .NoCstSaida = String.Empty
                    ' From here to Vl_Cofins, the PIS and COFINS bases, rates and values are
                    ' turned into strings with CStr, unlike the Decimal Vl_BCPis and Vl_BCCofins
                    ' above. A numeric column is therefore formatted with the current culture, and
                    ' a null becomes String.Empty rather than zero.
                    If DRItemNotaSaida("Vl_BaseCalculoPIS") IsNot DBNull.Value Then .VlBaseCalculoPIS = CStr(DRItemNotaSaida("Vl_BaseCalculoPIS")) Else .VlBaseCalculoPIS = String.Empty
                    If DRItemNotaSaida("Tx_AliquotaPIS") IsNot DBNull.Value Then .TxAliquotaPIS = CStr(DRItemNotaSaida("Tx_AliquotaPIS")) Else .TxAliquotaPIS = String.Empty
                    If DRItemNotaSaida("Vl_PIS") IsNot DBNull.Value Then .VlPIS = CStr(DRItemNotaSaida("Vl_PIS")) Else .VlPIS = String.Empty
                    If DRItemNotaSaida("Vl_BaseCalculoCofins") IsNot DBNull.Value Then .VlBaseCalculoCofins = CStr(DRItemNotaSaida("Vl_BaseCalculoCofins")) Else .VlBaseCalculoCofins = String.Empty
                    If DRItemNotaSaida("Tx_AliquotaCofins") IsNot DBNull.Value Then .TxAliquotaCofins = CStr(DRItemNotaSaida("Tx_AliquotaCofins")) Else .TxAliquotaCofins = String.Empty
                    If DRItemNotaSaida("Vl_Cofins") IsNot DBNull.Value Then .VlCofins = CStr(DRItemNotaSaida("Vl_Cofins")) Else .VlCofins = String.Empty
                    If DRItemNotaSaida("Ic_DestacarIcmsST") IsNot DBNull.Value Then .IcDestacarIcmsST = CBool(DRItemNotaSaida("Ic_DestacarIcmsST")) Else .IcDestacarIcmsST = False
                    If DRItemNotaSaida("No_Tipo") IsNot DBNull.Value Then .NoTipo = CInt(DRItemNotaSaida("No_Tipo")) Else .NoTipo = Nothing
                    If DRItemNotaSaida("Ds_Observacao") IsNot DBNull.Value Then .DsObservacao = CStr(DRItemNotaSaida("Ds_Observacao")) Else .DsObservacao = String.Empty
                    If DRItemNotaSaida("Ic_FazerEntrega") IsNot DBNull.Value Then .IcFazerEntrega = CBool(DRItemNotaSaida("Ic_FazerEntrega")) Else .IcFazerEntrega = False
                    If DRItemNotaSaida("Ic_ParaViagem") IsNot DBNull.Value Then .IcParaViagem = CBool(DRItemNotaSaida("Ic_ParaViagem")) Else .IcParaViagem = False
                    ' Dates use CDate, and a null gives Nothing, which for a Date property is the
                    ' type's minimum value rather than an empty marker.
                    If DRItemNotaSaida("Dt_Emissao") IsNot DBNull.Value Then .DtEmissao = CDate(DRItemNotaSaida("Dt_Emissao")) Else .DtEmissao = Nothing
                    If DRItemNotaSaida("Dt_Vencimento") IsNot DBNull.Value Then .DtVencimento = CDate(DRItemNotaSaida("Dt_Vencimento")) Else .DtVencimento = Nothing
                    ' The emission hour is kept as text, separate from the Dt_Emissao date, and is
                    ' not combined with it here.
                    If DRItemNotaSaida("Hr_Emissao") IsNot DBNull.Value Then .HrEmissao = CStr(DRItemNotaSaida("Hr_Emissao")) Else .HrEmissao = String.Empty
                    ' Unlike the other text fields, a null delivery progress defaults to the
                    ' string "0", not String.Empty, so callers always get a numeric-looking value.
                    If DRItemNotaSaida("No_AndamentoEntrega") IsNot DBNull.Value Then .NoAndamentoEntrega = CStr(DRItemNotaSaida("No_AndamentoEntrega")) Else .NoAndamentoEntrega = CStr(0)
                    If DRItemNotaSaida("Vl_Frete") IsNot DBNull.Value Then .VlFrete = CDec(DRItemNotaSaida("Vl_Frete")) Else .VlFrete = Nothing
                    If DRItemNotaSaida("Vl_Entrega") IsNot DBNull.Value Then .VlEntrega = CDec(DRItemNotaSaida("Vl_Entrega")) Else .VlEntrega = Nothing
                    If DRItemNotaSaida("Vl_TotalItem") IsNot DBNull.Value Then .VlTotalItem = CDec(DRItemNotaSaida("Vl_TotalItem")) Else .VlTotalItem = Nothing

                    ' The customer call number is read as an Integer and defaults to Nothing when
                    ' absent.
                    If DRItemNotaSaida("No_SenhaChamadaCliente") IsNot DBNull.Value Then .NoSenhaChamadaCliente = CInt(DRItemNotaSaida("No_SenhaChamadaCliente")) Else .NoSenhaChamadaCliente = Nothing

                    If DRItemNotaSaida("Vl_Comissao") IsNot DBNull.Value Then .VlComissao = CDec(DRItemNotaSaida("Vl_Comissao")) Else .VlComissao = Nothing

                    ' The billing invoice type and number are mapped independently, so a row may
                    ' carry one without the other.
                    If DRItemNotaSaida("Cd_TipoNFFaturamento") IsNot DBNull.Value Then .CdTipoNFFaturamento = CInt(DRItemNotaSaida("Cd_TipoNFFaturamento")) Else .CdTipoNFFaturamento = Nothing
                    If DRItemNotaSaida("No_NotaFaturamento") IsNot DBNull.Value Then .NoNotaFaturamento = CInt(DRItemNotaSaida("No_NotaFaturamento")) Else .NoNotaFaturamento = Nothing

                End With
                ' The result is set only after every column has been mapped. If any conversion
                ' throws, the partly filled object is discarded and the exception propagates.
                ItemNotaSaidaBk = ItemNotaSaida
            End If
        Catch ex As Exception
            ' Every failure is passed back to the caller, including the permission error and
            ' conversion errors, after the Finally block has run.
            Throw ex
        Finally
            ' Runs on success, on a missing row and on failure alike, so each call leaves the
            ' shared connection closed.
            BDados.FecharConexao()
            ' The reader is Nothing when the failure happened before _obter returned, for example
            ' on a refused permission, so it is closed only if it exists.
            If (DRItemNotaSaida IsNot Nothing) Then
                DRItemNotaSaida.Close()
            End If
        End Try

        ' Returns the mapped item, or Nothing when the key matched no row.
        Return ItemNotaSaidaBk
    End Function


    '#### FINAL [Criação das Regras de negócio (Procedures)] -  ####

End Class
