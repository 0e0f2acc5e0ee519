' Loads one outgoing-note record into a NotaSaidaBO by its three-part key, as a Friend helper of
' the partial NotaSaidaBP class. The steps run in a fixed order: reject an all-zero key, check the
' "Consultar" permission, get a reader from the DAL built by FabricaDeDados, then copy the first
' row column by column into a new business object. Each column is null-checked, and a database
' NULL becomes String.Empty or Nothing depending on the column. The reader is closed in a Finally
' block on every path. The object returned carries no open reader.
Imports BriviLio.Valor.Comum
Imports BriviLio.ValorNFe
Imports DFe.Classes.Entidades
Imports System.Data.Common
Imports DFe.Classes
Imports Newtonsoft.Json
Partial Public Class NotaSaidaBP

#Region "[+] Metodos privados"

#Region "[+] Metodo Select"
  ''' <summary>
  ''' Returns Nothing when the DAL yields no rows; callers must test the result before using it.
  ''' When a row exists, the object is filled from that first row only. The instance's BDados is
  ''' handed both to the DAL and to the new NotaSaidaBO, so both work against the same database
  ''' context.
  ''' </summary>
  Friend Function _obter(ByRef CdPessoaUsuaria As Int32, ByRef CdTipoNF As Byte, ByRef NoNota As Int32) As NotaSaidaBO
    ' And is not short-circuiting here, but it is still a logical AND of three comparisons, so the
    ' call is rejected only when every key part is zero. For example, (0, 0, 5) passes this check,
    ' and any partial key goes on to the DAL. This check runs before the permission check, so an
    ' empty key fails with a plain Exception rather than ErroGenericoException.
    If CdPessoaUsuaria = 0 And CdTipoNF = 0 And NoNota = 0 Then
      Throw New Exception("Erro na consulta da NotaSaida, não foi informado o código para pesquisa")
    End If

    ' Gets the data access layer from the factory through the INotaSaidaDAL interface, so this
    ' method depends only on that interface's _obter signature.
    Dim dao As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
    ' These are declared outside the Try so the Finally block can see the reader, and so the
    ' method can return Nothing when no row is found.
    Dim drNotaSaida As DbDataReader = Nothing
    Dim boNotaSaida As NotaSaidaBO = Nothing

    Try
      ' The permission is checked inside the Try, before any query runs. A refused user gets
      ' ErroGenericoException; in that case the reader is still Nothing, and the Finally block
      ' skips Close.
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      ' The DAL receives the same three key values passed in, so the filter applied (including how
      ' zero parts are treated) is decided there.
      drNotaSaida = dao._obter(Me.BDados, CdPessoaUsuaria, CdTipoNF, NoNota)

      ' Read is called once, so only the first row is used. If the key matches several rows, the
      ' others are ignored. If it matches none, the With block is skipped and boNotaSaida stays
      ' Nothing.
      If drNotaSaida.Read Then
        boNotaSaida = New NotaSaidaBO(Me.BDados)

        With boNotaSaida
          ' Every assignment follows the same pattern: a NULL column is replaced by a default, and
          ' anything else is assigned from Object through implicit conversion. If a stored value
          ' cannot convert to the property's type, an InvalidCastException is thrown. If a column
          ' name is missing from the reader's result set, the name lookup throws. Either exception
          ' goes through the Catch and Finally.
          If (drNotaSaida("Cd_Caixa") IsNot DBNull.Value) Then .CdCaixa = drNotaSaida("Cd_Caixa") Else .CdCaixa = Nothing
          ' Text columns such as this one get String.Empty on NULL, so callers can use string
          ' methods on them without a null check.
          If (drNotaSaida("Cd_Cfop") IsNot DBNull.Value) Then .CdCfop = drNotaSaida("Cd_Cfop") Else .CdCfop = String.Empty
          ' Nothing assigned to a value-type property sets its default, such as 0 for a number.
          ' Only if the property is nullable or a reference type does NULL stay distinguishable
          ' from a real zero.
          If (drNotaSaida("Cd_ContaAReceber") IsNot DBNull.Value) Then .CdContaAReceber = drNotaSaida("Cd_ContaAReceber") Else .CdContaAReceber = Nothing
          If (drNotaSaida("Cd_Operacao") IsNot DBNull.Value) Then .CdOperacao = drNotaSaida("Cd_Operacao") Else .CdOperacao = Nothing
          If (drNotaSaida("Cd_Pessoa") IsNot DBNull.Value) Then .CdPessoa = drNotaSaida("Cd_Pessoa") Else .CdPessoa = Nothing
          If (drNotaSaida("Cd_PessoaUsuaria") IsNot DBNull.Value) Then .CdPessoaUsuaria = drNotaSaida("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
          If (drNotaSaida("Cd_SequencialNota") IsNot DBNull.Value) Then .CdSequencialNota = drNotaSaida("Cd_SequencialNota") Else .CdSequencialNota = Nothing
          If (drNotaSaida("Cd_TipoNF") IsNot DBNull.Value) Then .CdTipoNF = drNotaSaida("Cd_TipoNF") Else .CdTipoNF = Nothing
          If (drNotaSaida("Cd_Transportador") IsNot DBNull.Value) Then .CdTransportador = drNotaSaida("Cd_Transportador") Else .CdTransportador = Nothing
          If (drNotaSaida("Cd_CartaoFidelidade") IsNot DBNull.Value) Then .CdCartaoFidelidade = drNotaSaida("Cd_CartaoFidelidade") Else .CdCartaoFidelidade = Nothing
          If (drNotaSaida("Cd_TipoVenda") IsNot DBNull.Value) Then .CdTipoVenda = drNotaSaida("Cd_TipoVenda") Else .CdTipoVenda = Nothing
          If (drNotaSaida("Cd_Vendedor") IsNot DBNull.Value) Then .CdVendedor = drNotaSaida("Cd_Vendedor") Else .CdVendedor = Nothing
          ' Id_Empenho and Cd_Veiculo get String.Empty on NULL, so their properties are treated as
          ' text even though the column names look like identifiers.
          If (drNotaSaida("Id_Empenho") IsNot DBNull.Value) Then .IdEmpenho = drNotaSaida("Id_Empenho") Else .IdEmpenho = String.Empty
          If (drNotaSaida("Cd_Veiculo") IsNot DBNull.Value) Then .CdVeiculo = drNotaSaida("Cd_Veiculo") Else .CdVeiculo = String.Empty
          If (drNotaSaida("Ds_ChaveNfe") IsNot DBNull.Value) Then .DsChaveNfe = drNotaSaida("Ds_ChaveNfe") Else .DsChaveNfe = String.Empty
          If (drNotaSaida("Ds_ChaveNfeOrigem") IsNot DBNull.Value) Then .DsChaveNfeOrigem = drNotaSaida("Ds_ChaveNfeOrigem") Else .DsChaveNfeOrigem = String.Empty
          If (drNotaSaida("Ds_ImpostoIBPT") IsNot DBNull.Value) Then .DsImpostoIBPT = drNotaSaida("Ds_ImpostoIBPT") Else .DsImpostoIBPT = String.Empty
          If (drNotaSaida("Ds_LoteSefaz") IsNot DBNull.Value) Then .DsLoteSefaz = drNotaSaida("Ds_LoteSefaz") Else .DsLoteSefaz = String.Empty
          If (drNotaSaida("Ds_MotivoRejeicao") IsNot DBNull.Value) Then .DsMotivoRejeicao = drNotaSaida("Ds_MotivoRejeicao") Else .DsMotivoRejeicao = String.Empty
          If (drNotaSaida("Ds_ProtocoloCancelamento") IsNot DBNull.Value) Then .DsProtocoloCancelamento = drNotaSaida("Ds_ProtocoloCancelamento") Else .DsProtocoloCancelamento = String.Empty
          If (drNotaSaida("Ds_ProtocoloNfe") IsNot DBNull.Value) Then .DsProtocoloNfe = drNotaSaida("Ds_ProtocoloNfe") Else .DsProtocoloNfe = String.Empty
          ' For a date property that is not nullable, NULL becomes the DateTime default, not an
          ' empty value. Checks such as "not yet sent" must compare against that default.
          If (drNotaSaida("Dt_Emissao") IsNot DBNull.Value) Then .DtEmissao = drNotaSaida("Dt_Emissao") Else .DtEmissao = Nothing
          If (drNotaSaida("Dt_Saida") IsNot DBNull.Value) Then .DtSaida = drNotaSaida("Dt_Saida") Else .DtSaida = Nothing
          If (drNotaSaida("Dt_Vencimento") IsNot DBNull.Value) Then .DtVencimento = drNotaSaida("Dt_Vencimento") Else .DtVencimento = Nothing
          ' Flag and indicator columns get Nothing on NULL. For a Boolean property that reads as
          ' False, so a NULL and an explicit false look the same after loading.
          If (drNotaSaida("Fl_FatUnicoCupom") IsNot DBNull.Value) Then .FlFatUnicoCupom = drNotaSaida("Fl_FatUnicoCupom") Else .FlFatUnicoCupom = Nothing
          If (drNotaSaida("Fl_FatVariosCupons") IsNot DBNull.Value) Then .FlFatVariosCupons = drNotaSaida("Fl_FatVariosCupons") Else .FlFatVariosCupons = Nothing
          If (drNotaSaida("Fl_NfServicosDeCupom") IsNot DBNull.Value) Then .FlNfServicosDeCupom = drNotaSaida("Fl_NfServicosDeCupom") Else .FlNfServicosDeCupom = Nothing
          ' Hr_Emissao is kept as text (String.Empty on NULL), apart from the Dt_ date columns.
          If (drNotaSaida("Hr_Emissao") IsNot DBNull.Value) Then .HrEmissao = drNotaSaida("Hr_Emissao") Else .HrEmissao = String.Empty
          If (drNotaSaida("Ic_Cancelada") IsNot DBNull.Value) Then .IcCancelada = drNotaSaida("Ic_Cancelada") Else .IcCancelada = Nothing
          If (drNotaSaida("Ic_Concluido") IsNot DBNull.Value) Then .IcConcluido = drNotaSaida("Ic_Concluido") Else .IcConcluido = Nothing
          If (drNotaSaida("Ic_DestacadoIcmsST") IsNot DBNull.Value) Then .IcDestacadoIcmsST = drNotaSaida("Ic_DestacadoIcmsST") Else .IcDestacadoIcmsST = Nothing
          If (drNotaSaida("Ic_Sincronizado") IsNot DBNull.Value) Then .IcSincronizado = drNotaSaida("Ic_Sincronizado") Else .IcSincronizado = Nothing
          If (drNotaSaida("Nm_IdCliente") IsNot DBNull.Value) Then .NmIdCliente = drNotaSaida("Nm_IdCliente") Else .NmIdCliente = String.Empty
          If (drNotaSaida("Nm_Observacao") IsNot DBNull.Value) Then .NmObservacao = drNotaSaida("Nm_Observacao") Else .NmObservacao = String.Empty
          If (drNotaSaida("No_ChecksumPAF") IsNot DBNull.Value) Then .NoChecksumPAF = drNotaSaida("No_ChecksumPAF") Else .NoChecksumPAF = Nothing
          If (drNotaSaida("No_CupomFinal") IsNot DBNull.Value) Then .NoCupomFinal = drNotaSaida("No_CupomFinal") Else .NoCupomFinal = Nothing
          If (drNotaSaida("No_Km") IsNot DBNull.Value) Then .NoKm = drNotaSaida("No_Km") Else .NoKm = Nothing
          If (drNotaSaida("No_Nota") IsNot DBNull.Value) Then .NoNota = drNotaSaida("No_Nota") Else .NoNota = Nothing
          If (drNotaSaida("No_StatusNFe") IsNot DBNull.Value) Then .NoStatusNFe = drNotaSaida("No_StatusNFe") Else .NoStatusNFe = Nothing
          If (drNotaSaida("Tx_Iss") IsNot DBNull.Value) Then .TxIss = drNotaSaida("Tx_Iss") Else .TxIss = Nothing
          ' Monetary and tax columns get Nothing on NULL, which for a numeric property means zero.
          ' Sums over these properties therefore treat missing values as 0.
          If (drNotaSaida("Vl_Acrescimo") IsNot DBNull.Value) Then .VlAcrescimo = drNotaSaida("Vl_Acrescimo") Else .VlAcrescimo = Nothing
          If (drNotaSaida("Vl_BasCalIcms") IsNot DBNull.Value) Then .VlBasCalIcms = drNotaSaida("Vl_BasCalIcms") Else .VlBasCalIcms = Nothing
          If (drNotaSaida("Vl_BasCalIcmsST") IsNot DBNull.Value) Then .VlBasCalIcmsST = drNotaSaida("Vl_BasCalIcmsST") Else .VlBasCalIcmsST = Nothing
          If (drNotaSaida("Vl_BasCalIss") IsNot DBNull.Value) Then .VlBasCalIss = drNotaSaida("Vl_BasCalIss") Else .VlBasCalIss = Nothing
          If (drNotaSaida("Vl_BaseCalculoIcmsStAnterior") IsNot DBNull.Value) Then .VlBaseCalculoIcmsStAnterior = drNotaSaida("Vl_BaseCalculoIcmsStAnterior") Else .VlBaseCalculoIcmsStAnterior = Nothing
          If (drNotaSaida("Vl_Desconto") IsNot DBNull.Value) Then .VlDesconto = drNotaSaida("Vl_Desconto") Else .VlDesconto = Nothing
          If (drNotaSaida("Vl_Frete") IsNot DBNull.Value) Then .VlFrete = drNotaSaida("Vl_Frete") Else .VlFrete = Nothing
          If (drNotaSaida("Vl_Icms") IsNot DBNull.Value) Then .VlIcms = drNotaSaida("Vl_Icms") Else .VlIcms = Nothing
          If (drNotaSaida("Vl_IcmsST") IsNot DBNull.Value) Then .VlIcmsST = drNotaSaida("Vl_IcmsST") Else .VlIcmsST = Nothing
          If (drNotaSaida("Vl_IcmsStAnterior") IsNot DBNull.Value) Then .VlIcmsStAnterior = drNotaSaida("Vl_IcmsStAnterior") Else .VlIcmsStAnterior = Nothing
          If (drNotaSaida("Vl_IPI") IsNot DBNull.Value) Then .VlIPI = drNotaSaida("Vl_IPI") Else .VlIPI = Nothing
          If (drNotaSaida("Vl_Isentas") IsNot DBNull.Value) Then .VlIsentas = drNotaSaida("Vl_Isentas") Else .VlIsentas = Nothing
          If (drNotaSaida("Vl_Iss") IsNot DBNull.Value) Then .VlIss = drNotaSaida("Vl_Iss") Else .VlIss = Nothing
          If (drNotaSaida("Vl_IssRetido") IsNot DBNull.Value) Then .VlIssRetido = drNotaSaida("Vl_IssRetido") Else .VlIssRetido = Nothing
          If (drNotaSaida("Vl_OutrasDespesas") IsNot DBNull.Value) Then .VlOutrasDespesas = drNotaSaida("Vl_OutrasDespesas") Else .VlOutrasDespesas = Nothing
          If (drNotaSaida("Vl_Seguro") IsNot DBNull.Value) Then .VlSeguro = drNotaSaida("Vl_Seguro") Else .VlSeguro = Nothing
          If (drNotaSaida("Vl_SubTrib") IsNot DBNull.Value) Then .VlSubTrib = drNotaSaida("Vl_SubTrib") Else .VlSubTrib = Nothing
          If (drNotaSaida("Vl_Total") IsNot DBNull.Value) Then .VlTotal = drNotaSaida("Vl_Total") Else .VlTotal = Nothing
          If (drNotaSaida("Vl_TotalLiquido") IsNot DBNull.Value) Then .VlTotalLiquido = drNotaSaida("Vl_TotalLiquido") Else .VlTotalLiquido = Nothing
          If (drNotaSaida("Vl_TotProd") IsNot DBNull.Value) Then .VlTotProd = drNotaSaida("Vl_TotProd") Else .VlTotProd = Nothing
          If (drNotaSaida("Vl_TotSer") IsNot DBNull.Value) Then .VlTotSer = drNotaSaida("Vl_TotSer") Else .VlTotSer = Nothing
          ' From here on the row also carries descriptive text and names beside the note's own
          ' codes, for example Ds_Operacao next to Cd_Operacao. The DAL's query must supply every
          ' one of these columns, or the name lookup throws.
          If (drNotaSaida("Ds_Operacao") IsNot DBNull.Value) Then .DsOperacao = drNotaSaida("Ds_Operacao") Else .DsOperacao = String.Empty
          If (drNotaSaida("Ds_DestacadoIcmsST") IsNot DBNull.Value) Then .DsDestacadoIcmsST = drNotaSaida("Ds_DestacadoIcmsST") Else .DsDestacadoIcmsST = String.Empty
          If (drNotaSaida("Ds_StatusNFe") IsNot DBNull.Value) Then .DsStatusNFe = drNotaSaida("Ds_StatusNFe") Else .DsStatusNFe = String.Empty
          If (drNotaSaida("Ds_Abertura") IsNot DBNull.Value) Then .DsAbertura = drNotaSaida("Ds_Abertura") Else .DsAbertura = String.Empty
          ' No_Sequencial gets String.Empty on NULL while the other No_ columns get Nothing, so
          ' its property holds text.
          If (drNotaSaida("No_Sequencial") IsNot DBNull.Value) Then .NoSequencial = drNotaSaida("No_Sequencial") Else .NoSequencial = String.Empty
          If (drNotaSaida("Nm_Pessoa") IsNot DBNull.Value) Then .NmPessoa = drNotaSaida("Nm_Pessoa") Else .NmPessoa = String.Empty
          If (drNotaSaida("Cd_CgcCpf") IsNot DBNull.Value) Then .CdCgcCpf = drNotaSaida("Cd_CgcCpf") Else .CdCgcCpf = String.Empty
          If (drNotaSaida("Cd_IEstRg") IsNot DBNull.Value) Then .CdIEstRg = drNotaSaida("Cd_IEstRg") Else .CdIEstRg = String.Empty
          ' Dt_LimiteTransmissaoNf, Dt_Faturamento and the other date columns below follow the
          ' same rule as the dates above: NULL becomes Nothing.
          If (drNotaSaida("Dt_LimiteTransmissaoNf") IsNot DBNull.Value) Then .DtLimiteTransmissaoNf = drNotaSaida("Dt_LimiteTransmissaoNf") Else .DtLimiteTransmissaoNf = Nothing
          If (drNotaSaida("Dt_Faturamento") IsNot DBNull.Value) Then .DtFaturamento = drNotaSaida("Dt_Faturamento") Else .DtFaturamento = Nothing
          If (drNotaSaida("Ds_SerieComputador") IsNot DBNull.Value) Then .DsSerieComputador = drNotaSaida("Ds_SerieComputador") Else .DsSerieComputador = String.Empty
          If (drNotaSaida("Cd_CaixaOrigem") IsNot DBNull.Value) Then .CdCaixaOrigem = drNotaSaida("Cd_CaixaOrigem") Else .CdCaixaOrigem = Nothing
          If (drNotaSaida("Ic_FazerEntrega") IsNot DBNull.Value) Then .IcFazerEntrega = drNotaSaida("Ic_FazerEntrega") Else .IcFazerEntrega = Nothing
          If (drNotaSaida("No_AndamentoEntrega") IsNot DBNull.Value) Then .NoAndamentoEntrega = drNotaSaida("No_AndamentoEntrega") Else .NoAndamentoEntrega = Nothing
          If (drNotaSaida("Nm_Transportador") IsNot DBNull.Value) Then .NmTransportador = drNotaSaida("Nm_Transportador") Else .NmTransportador = String.Empty
          If (drNotaSaida("Nm_Bairro") IsNot DBNull.Value) Then .NmBairro = drNotaSaida("Nm_Bairro") Else .NmBairro = String.Empty
          ' The delivery and order-related columns from here on keep the same split: names and
          ' descriptions get String.Empty, and codes, values and flags get Nothing.
          If (drNotaSaida("No_SenhaChamadaCliente") IsNot DBNull.Value) Then .NoSenhaChamadaCliente = drNotaSaida("No_SenhaChamadaCliente") Else .NoSenhaChamadaCliente = Nothing
          If (drNotaSaida("Vl_Entrega") IsNot DBNull.Value) Then .VlEntrega = drNotaSaida("Vl_Entrega") Else .VlEntrega = Nothing
          If (drNotaSaida("Tx_Desconto") IsNot DBNull.Value) Then .TxDesconto = drNotaSaida("Tx_Desconto") Else .TxDesconto = Nothing
          If (drNotaSaida("Ic_ParaViagem") IsNot DBNull.Value) Then .IcParaViagem = drNotaSaida("Ic_ParaViagem") Else .IcParaViagem = Nothing
          If (drNotaSaida("No_TipoPessoa") IsNot DBNull.Value) Then .NoTipoPessoa = drNotaSaida("No_TipoPessoa") Else .NoTipoPessoa = Nothing
          ' Unlike the other Ds_ columns, Ds_XML gets Nothing on NULL, not String.Empty. Code that
          ' reads DsXML must check for Nothing before using string methods on it.
          If (drNotaSaida("Ds_XML") IsNot DBNull.Value) Then .DsXML = drNotaSaida("Ds_XML") Else .DsXML = Nothing
          If (drNotaSaida("Ic_Faturado") IsNot DBNull.Value) Then .IcFaturado = drNotaSaida("Ic_Faturado") Else .IcFaturado = Nothing
          If (drNotaSaida("Ds_MesAnoReferencia") IsNot DBNull.Value) Then .DsMesAnoReferencia = drNotaSaida("Ds_MesAnoReferencia") Else .DsMesAnoReferencia = String.Empty
          If (drNotaSaida("Dt_EfetuadoFaturamento") IsNot DBNull.Value) Then .DtEfetuadoFaturamento = drNotaSaida("Dt_EfetuadoFaturamento") Else .DtEfetuadoFaturamento = Nothing
          If (drNotaSaida("No_KmAnterior") IsNot DBNull.Value) Then .NoKmAnterior = drNotaSaida("No_KmAnterior") Else .NoKmAnterior = Nothing
          If (drNotaSaida("Qt_MediaKmPorLitro") IsNot DBNull.Value) Then .QtMediaKmPorLitro = drNotaSaida("Qt_MediaKmPorLitro") Else .QtMediaKmPorLitro = Nothing
          If (drNotaSaida("Qt_KmRodado") IsNot DBNull.Value) Then .QtKmRodado = drNotaSaida("Qt_KmRodado") Else .QtKmRodado = Nothing
          If (drNotaSaida("No_Requisicao") IsNot DBNull.Value) Then .NoRequisicao = drNotaSaida("No_Requisicao") Else .NoRequisicao = Nothing
          If (drNotaSaida("Nm_Motorista") IsNot DBNull.Value) Then .NmMotorista = drNotaSaida("Nm_Motorista") Else .NmMotorista = String.Empty
          If (drNotaSaida("Ds_Pedido") IsNot DBNull.Value) Then .DsPedido = drNotaSaida("Ds_Pedido") Else .DsPedido = String.Empty
          If (drNotaSaida("Nm_Computador") IsNot DBNull.Value) Then .NmComputador = drNotaSaida("Nm_Computador") Else .NmComputador = String.Empty
          If (drNotaSaida("Nm_PessoaCaixa") IsNot DBNull.Value) Then .NmPessoaCaixa = drNotaSaida("Nm_PessoaCaixa") Else .NmPessoaCaixa = String.Empty
          If (drNotaSaida("Nm_ClienteVeiculo") IsNot DBNull.Value) Then .NmClienteVeiculo = drNotaSaida("Nm_ClienteVeiculo") Else .NmClienteVeiculo = String.Empty
          If (drNotaSaida("Ds_TipoNF") IsNot DBNull.Value) Then .DsTipoNF = drNotaSaida("Ds_TipoNF") Else .DsTipoNF = String.Empty
          ' Dt_VencimentoContaAReceber is a separate column from Dt_Vencimento above, and each is
          ' loaded on its own.
          If (drNotaSaida("Dt_VencimentoContaAReceber") IsNot DBNull.Value) Then .DtVencimentoContaAReceber = drNotaSaida("Dt_VencimentoContaAReceber") Else .DtVencimentoContaAReceber = Nothing
          If (drNotaSaida("Nm_PessoaVendedor") IsNot DBNull.Value) Then .NmPessoaVendedor = drNotaSaida("Nm_PessoaVendedor") Else .NmPessoaVendedor = String.Empty
          If (drNotaSaida("Dt_Abertura") IsNot DBNull.Value) Then .DtAbertura = drNotaSaida("Dt_Abertura") Else .DtAbertura = Nothing
          ' Transport columns: the freight mode and volume and weight quantities default to
          ' Nothing, while the volume species text defaults to String.Empty.
          If (drNotaSaida("No_ModalidadeDoFrete") IsNot DBNull.Value) Then .NoModalidadeDoFrete = drNotaSaida("No_ModalidadeDoFrete") Else .NoModalidadeDoFrete = Nothing
          If (drNotaSaida("Ds_EspecieDoVolumeTransportado") IsNot DBNull.Value) Then .DsEspecieDoVolumeTransportado = drNotaSaida("Ds_EspecieDoVolumeTransportado") Else .DsEspecieDoVolumeTransportado = String.Empty
          If (drNotaSaida("Qt_VolumeTransportado") IsNot DBNull.Value) Then .QtVolumeTransportado = drNotaSaida("Qt_VolumeTransportado") Else .QtVolumeTransportado = Nothing
          If (drNotaSaida("Qt_PesoLiquido") IsNot DBNull.Value) Then .QtPesoLiquido = drNotaSaida("Qt_PesoLiquido") Else .QtPesoLiquido = Nothing
          If (drNotaSaida("Qt_PesoBruto") IsNot DBNull.Value) Then .QtPesoBruto = drNotaSaida("Qt_PesoBruto") Else .QtPesoBruto = Nothing
          If (drNotaSaida("Ds_ChaveDaNotaSubstituta") IsNot DBNull.Value) Then .DsChaveDaNotaSubstituta = drNotaSaida("Ds_ChaveDaNotaSubstituta") Else .DsChaveDaNotaSubstituta = String.Empty
          If (drNotaSaida("Cd_Destinatario") IsNot DBNull.Value) Then .CdDestinatario = drNotaSaida("Cd_Destinatario") Else .CdDestinatario = Nothing
          If (drNotaSaida("Qt_ItensNota") IsNot DBNull.Value) Then .QtItensNota = drNotaSaida("Qt_ItensNota") Else .QtItensNota = Nothing
          If (drNotaSaida("No_AndamentoVenda") IsNot DBNull.Value) Then .NoAndamentoVenda = drNotaSaida("No_AndamentoVenda") Else .NoAndamentoVenda = Nothing
          ' Qt_ItensNota, No_AndamentoVenda and No_CheckSum are read as stored. No_CheckSum is
          ' separate from No_ChecksumPAF above, and neither is recomputed here.
          If (drNotaSaida("No_CheckSum") IsNot DBNull.Value) Then .NoCheckSum = drNotaSaida("No_CheckSum") Else .NoCheckSum = Nothing
        End With

      End If
    Catch ex As Exception
      ' Any failure, including the permission error, is rethrown to the caller. No partially
      ' filled object is returned when an exception occurs.
      Throw ex
    Finally
      ' The reader is closed on success, on failure and when no row was found. The null test
      ' covers a permission failure or a DAL exception that left the reader unassigned.
      If drNotaSaida IsNot Nothing Then
        drNotaSaida.Close()
      End If
    End Try
    ' At this point the reader is already closed. The result is either a fully copied NotaSaidaBO
    ' or Nothing when no row matched.
    Return boNotaSaida
  End Function

#End Region

#End Region

End Class
