' Loads one NotaSaida record from the data layer into this object's own properties. _consultar
' checks the three lookup keys already set on the instance and gets the data-access object from
' FabricaDeDados. It asks that object for a DbDataReader filtered by those keys, then copies each
' column of the first returned row to the matching property. A database null is replaced by a
' fixed default for the property's kind: 0, False, String.Empty, the minimum date or Nothing.
' BDados, CdPessoaUsuaria, CdTipoNF and NoNota must be set before the call, and once a reader
' exists it is closed on every exit path.
Imports System.Data.Common
Imports BriviLio.Valor.DAL

Partial Public Class NotaSaidaBO

#Region " Métodos de Consulta "

    ''' <summary>
    ''' The result is the changed state of Me, not a return value. A key that finds no row is not
    ''' reported as an error: the properties simply keep whatever values they held before the call.
    ''' Being Friend, this routine is reachable only from inside the same assembly.
    ''' </summary>
    Friend Sub _consultar()
        'Analisar pq deu erro na pesquisa de cliente um dia, se o TipoNF e CDPessoaUsuaria forem zerados
        If (Me.CdPessoaUsuaria = 0 OrElse Me.CdTipoNF = 0) OrElse Me.NoNota = 0 Then
            ' This is raised outside the Try block, so no reader has been opened yet and the
            ' Finally cleanup does not take part.
            Throw New Exception("Erro na consulta da NotaSaida, não foi informado o código para pesquisa")
        End If

        ' A fresh data-access object is requested on each call. The concrete class behind
        ' INotaSaidaDAL is chosen by the factory, not here.
        Dim _notaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL()
        ' The reader starts as Nothing so the Finally block can tell whether the DAL call returned
        ' a reader at all.
        Dim _drNotaSaida As DbDataReader = Nothing

        Try
            ' Only the connection and the three keys come from the instance. Every other parameter
            ' of the DAL query gets a fixed literal: empty strings, the minimum date, -1, False or
            ' 0. The arguments are positional, so adding, removing or reordering a parameter of
            ' INotaSaidaDAL._consultar means recounting this list.
            _drNotaSaida = _notaSaidaDAL._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.CdTipoNF, Me.NoNota, "", "", #12:00:00 AM#, #12:00:00 AM#, -1, "", "", False, False, False, -1, "", "", 0, 0, 0)

            ' Read is called once. If the query yields several rows, only the first is used; if it
            ' yields none, every assignment below is skipped and the properties keep their old
            ' values. In that empty case the update flag is still cleared after the End If.
            If _drNotaSaida.Read() Then
                ' The same pattern repeats for every column. IsNot works as a null test because
                ' DBNull.Value is a single shared instance. Each column name read below must
                ' appear in the query's result set, or the lookup by name throws and control goes
                ' to the Catch.
                If _drNotaSaida("Cd_Caixa") IsNot System.DBNull.Value Then
                    Me.CdCaixa = _drNotaSaida("Cd_Caixa")
                Else
                    ' A null caixa code becomes 0, the same default the numeric codes below use.
                    Me.CdCaixa = 0
                End If

                ' Unlike the numeric Cd_ columns, Cd_Cfop is held as text, so its null default is
                ' String.Empty rather than 0.
                If _drNotaSaida("Cd_Cfop") IsNot System.DBNull.Value Then
                    Me.CdCfop = _drNotaSaida("Cd_Cfop")
                Else
                    Me.CdCfop = String.Empty
                End If

                If _drNotaSaida("Cd_ContaAReceber") IsNot System.DBNull.Value Then
                    Me.CdContaAReceber = _drNotaSaida("Cd_ContaAReceber")
                Else
                    Me.CdContaAReceber = 0
                End If

                If _drNotaSaida("Cd_Operacao") IsNot System.DBNull.Value Then
                    Me.CdOperacao = _drNotaSaida("Cd_Operacao")
                Else
                    Me.CdOperacao = 0
                End If

                If _drNotaSaida("Cd_Pessoa") IsNot System.DBNull.Value Then
                    Me.CdPessoa = _drNotaSaida("Cd_Pessoa")
                Else
                    Me.CdPessoa = 0
                End If

                ' This overwrites the lookup key with the stored value. If the column is null the
                ' key becomes 0, and a later call to _consultar on the same instance would then
                ' fail the guard at the top.
                If _drNotaSaida("Cd_PessoaUsuaria") IsNot System.DBNull.Value Then
                    Me.CdPessoaUsuaria = _drNotaSaida("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = 0
                End If

                If _drNotaSaida("Cd_SequencialNota") IsNot System.DBNull.Value Then
                    Me.CdSequencialNota = _drNotaSaida("Cd_SequencialNota")
                Else
                    Me.CdSequencialNota = 0
                End If

                ' The tipo NF key is likewise replaced from the row. A null here also leaves a
                ' zero key behind.
                If _drNotaSaida("Cd_TipoNF") IsNot System.DBNull.Value Then
                    Me.CdTipoNF = _drNotaSaida("Cd_TipoNF")
                Else
                    Me.CdTipoNF = 0
                End If

                If _drNotaSaida("Cd_Transportador") IsNot System.DBNull.Value Then
                    Me.CdTransportador = _drNotaSaida("Cd_Transportador")
                Else
                    Me.CdTransportador = 0
                End If

                If _drNotaSaida("Cd_CartaoFidelidade") IsNot System.DBNull.Value Then
                    Me.CdCartaoFidelidade = _drNotaSaida("Cd_CartaoFidelidade")
                Else
                    Me.CdCartaoFidelidade = 0
                End If

                If _drNotaSaida("Cd_TipoVenda") IsNot System.DBNull.Value Then
                    Me.CdTipoVenda = _drNotaSaida("Cd_TipoVenda")
                Else
                    Me.CdTipoVenda = 0
                End If

                If _drNotaSaida("Cd_Vendedor") IsNot System.DBNull.Value Then
                    Me.CdVendedor = _drNotaSaida("Cd_Vendedor")
                Else
                    Me.CdVendedor = 0
                End If

                ' Id_Empenho is held as text, so a null becomes String.Empty.
                If _drNotaSaida("Id_Empenho") IsNot System.DBNull.Value Then
                    Me.IdEmpenho = _drNotaSaida("Id_Empenho")
                Else
                    Me.IdEmpenho = String.Empty
                End If

                ' Cd_Veiculo is treated as text despite the Cd_ prefix that elsewhere marks
                ' numeric codes.
                If _drNotaSaida("Cd_Veiculo") IsNot System.DBNull.Value Then
                    Me.CdVeiculo = _drNotaSaida("Cd_Veiculo")
                Else
                    Me.CdVeiculo = String.Empty
                End If

                If _drNotaSaida("Ds_ChaveNfe") IsNot System.DBNull.Value Then
                    Me.DsChaveNfe = _drNotaSaida("Ds_ChaveNfe")
                Else
                    Me.DsChaveNfe = String.Empty
                End If

                If _drNotaSaida("Ds_ChaveNfeOrigem") IsNot System.DBNull.Value Then
                    Me.DsChaveNfeOrigem = _drNotaSaida("Ds_ChaveNfeOrigem")
                Else
                    Me.DsChaveNfeOrigem = String.Empty
                End If

                If _drNotaSaida("Ds_ImpostoIBPT") IsNot System.DBNull.Value Then
                    Me.DsImpostoIBPT = _drNotaSaida("Ds_ImpostoIBPT")
                Else
                    Me.DsImpostoIBPT = String.Empty
                End If

                If _drNotaSaida("Ds_LoteSefaz") IsNot System.DBNull.Value Then
                    Me.DsLoteSefaz = _drNotaSaida("Ds_LoteSefaz")
                Else
                    Me.DsLoteSefaz = String.Empty
                End If

                If _drNotaSaida("Ds_MotivoRejeicao") IsNot System.DBNull.Value Then
                    Me.DsMotivoRejeicao = _drNotaSaida("Ds_MotivoRejeicao")
                Else
                    Me.DsMotivoRejeicao = String.Empty
                End If

                If _drNotaSaida("Ds_ProtocoloCancelamento") IsNot System.DBNull.Value Then
                    Me.DsProtocoloCancelamento = _drNotaSaida("Ds_ProtocoloCancelamento")
                Else
                    Me.DsProtocoloCancelamento = String.Empty
                End If

                If _drNotaSaida("Ds_ProtocoloNfe") IsNot System.DBNull.Value Then
                    Me.DsProtocoloNfe = _drNotaSaida("Ds_ProtocoloNfe")
                Else
                    Me.DsProtocoloNfe = String.Empty
                End If

                ' #12:00:00 AM# is a time-only Date literal. Its date part is 1 January of year 1,
                ' so it equals Date.MinValue, and it serves as the no-date value for every date
                ' column in this routine.
                If _drNotaSaida("Dt_Emissao") IsNot System.DBNull.Value Then
                    Me.dtEmissao = _drNotaSaida("Dt_Emissao")
                Else
                    Me.dtEmissao = #12:00:00 AM#
                End If

                If _drNotaSaida("Dt_Saida") IsNot System.DBNull.Value Then
                    Me.DtSaida = _drNotaSaida("Dt_Saida")
                Else
                    Me.DtSaida = #12:00:00 AM#
                End If

                If _drNotaSaida("Dt_Vencimento") IsNot System.DBNull.Value Then
                    Me.DtVencimento = _drNotaSaida("Dt_Vencimento")
                Else
                    Me.DtVencimento = #12:00:00 AM#
                End If

                ' Boolean indicator columns fall back to False when null.
                If _drNotaSaida("Fl_FatUnicoCupom") IsNot System.DBNull.Value Then
                    Me.FlFatUnicoCupom = _drNotaSaida("Fl_FatUnicoCupom")
                Else
                    Me.FlFatUnicoCupom = False
                End If

                If _drNotaSaida("Fl_FatVariosCupons") IsNot System.DBNull.Value Then
                    Me.FlFatVariosCupons = _drNotaSaida("Fl_FatVariosCupons")
                Else
                    Me.FlFatVariosCupons = False
                End If

                If _drNotaSaida("Fl_NfServicosDeCupom") IsNot System.DBNull.Value Then
                    Me.FlNfServicosDeCupom = _drNotaSaida("Fl_NfServicosDeCupom")
                Else
                    Me.FlNfServicosDeCupom = False
                End If

                ' The emission hour is kept as a string separate from dtEmissao, so a null becomes
                ' String.Empty rather than a time value.
                If _drNotaSaida("Hr_Emissao") IsNot System.DBNull.Value Then
                    Me.HrEmissao = _drNotaSaida("Hr_Emissao")
                Else
                    Me.HrEmissao = String.Empty
                End If

                If _drNotaSaida("Ic_Cancelada") IsNot System.DBNull.Value Then
                    Me.IcCancelada = _drNotaSaida("Ic_Cancelada")
                Else
                    Me.IcCancelada = False
                End If

                If _drNotaSaida("Ic_Concluido") IsNot System.DBNull.Value Then
                    Me.IcConcluido = _drNotaSaida("Ic_Concluido")
                Else
                    Me.IcConcluido = False
                End If

                ' This indicator defaults to 0 rather than False, unlike the other Ic_ columns.
                ' Its text counterpart Ds_DestacadoIcmsST is loaded separately further down.
                If _drNotaSaida("Ic_DestacadoIcmsST") IsNot System.DBNull.Value Then
                    Me.IcDestacadoIcmsST = _drNotaSaida("Ic_DestacadoIcmsST")
                Else
                    Me.IcDestacadoIcmsST = 0
                End If

                If _drNotaSaida("Ic_Sincronizado") IsNot System.DBNull.Value Then
                    Me.IcSincronizado = _drNotaSaida("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = False
                End If

                If _drNotaSaida("Nm_IdCliente") IsNot System.DBNull.Value Then
                    Me.NmIdCliente = _drNotaSaida("Nm_IdCliente")
                Else
                    Me.NmIdCliente = String.Empty
                End If

                If _drNotaSaida("Nm_Observacao") IsNot System.DBNull.Value Then
                    Me.NmObservacao = _drNotaSaida("Nm_Observacao")
                Else
                    Me.NmObservacao = String.Empty
                End If

                ' Checksum values are copied as stored. Nothing in this routine recomputes or
                ' checks them against the other loaded fields.
                If _drNotaSaida("No_ChecksumPAF") IsNot System.DBNull.Value Then
                    Me.NoChecksumPAF = _drNotaSaida("No_ChecksumPAF")
                Else
                    Me.NoChecksumPAF = 0
                End If

                If _drNotaSaida("No_CupomFinal") IsNot System.DBNull.Value Then
                    Me.NoCupomFinal = _drNotaSaida("No_CupomFinal")
                Else
                    Me.NoCupomFinal = 0
                End If

                If _drNotaSaida("No_Km") IsNot System.DBNull.Value Then
                    Me.NoKm = _drNotaSaida("No_Km")
                Else
                    Me.NoKm = 0
                End If

                If _drNotaSaida("No_Nota") IsNot System.DBNull.Value Then
                    Me.NoNota = _drNotaSaida("No_Nota")
                Else
                    Me.NoNota = 0
                End If

                If _drNotaSaida("No_StatusNFe") IsNot System.DBNull.Value Then
                    Me.NoStatusNFe = _drNotaSaida("No_StatusNFe")
                Else
                    Me.NoStatusNFe = 0
                End If

                ' The tax rate and all the monetary columns that follow are taken as stored. For
                ' example, VlTotal and VlTotalLiquido are not rebuilt here from VlTotProd,
                ' VlDesconto, VlFrete or the tax values, so they hold whatever the row contains.
                If _drNotaSaida("Tx_Iss") IsNot System.DBNull.Value Then
                    Me.TxIss = _drNotaSaida("Tx_Iss")
                Else
                    Me.TxIss = 0
                End If

                If _drNotaSaida("Vl_Acrescimo") IsNot System.DBNull.Value Then
                    Me.VlAcrescimo = _drNotaSaida("Vl_Acrescimo")
                Else
                    Me.VlAcrescimo = 0
                End If

                If _drNotaSaida("Vl_BasCalIcms") IsNot System.DBNull.Value Then
                    Me.VlBasCalIcms = _drNotaSaida("Vl_BasCalIcms")
                Else
                    Me.VlBasCalIcms = 0
                End If

                If _drNotaSaida("Vl_BasCalIcmsST") IsNot System.DBNull.Value Then
                    Me.VlBasCalIcmsST = _drNotaSaida("Vl_BasCalIcmsST")
                Else
                    Me.VlBasCalIcmsST = 0
                End If

                If _drNotaSaida("Vl_BasCalIss") IsNot System.DBNull.Value Then
                    Me.VlBasCalIss = _drNotaSaida("Vl_BasCalIss")
                Else
                    Me.VlBasCalIss = 0
                End If

                If _drNotaSaida("Vl_BaseCalculoIcmsStAnterior") IsNot System.DBNull.Value Then
                    Me.VlBaseCalculoIcmsStAnterior = _drNotaSaida("Vl_BaseCalculoIcmsStAnterior")
                Else
                    Me.VlBaseCalculoIcmsStAnterior = 0
                End If

                If _drNotaSaida("Vl_Desconto") IsNot System.DBNull.Value Then
                    Me.VlDesconto = _drNotaSaida("Vl_Desconto")
                Else
                    Me.VlDesconto = 0
                End If

                If _drNotaSaida("Vl_Frete") IsNot System.DBNull.Value Then
                    Me.VlFrete = _drNotaSaida("Vl_Frete")
                Else
                    Me.VlFrete = 0
                End If

                If _drNotaSaida("Vl_Icms") IsNot System.DBNull.Value Then
                    Me.VlIcms = _drNotaSaida("Vl_Icms")
                Else
                    Me.VlIcms = 0
                End If

                If _drNotaSaida("Vl_IcmsST") IsNot System.DBNull.Value Then
                    Me.VlIcmsST = _drNotaSaida("Vl_IcmsST")
                Else
                    Me.VlIcmsST = 0
                End If

                If _drNotaSaida("Vl_IcmsStAnterior") IsNot System.DBNull.Value Then
                    Me.VlIcmsStAnterior = _drNotaSaida("Vl_IcmsStAnterior")
                Else
                    Me.VlIcmsStAnterior = 0
                End If

                If _drNotaSaida("Vl_IPI") IsNot System.DBNull.Value Then
                    Me.VlIPI = _drNotaSaida("Vl_IPI")
                Else
                    Me.VlIPI = 0
                End If

                If _drNotaSaida("Vl_Isentas") IsNot System.DBNull.Value Then
                    Me.VlIsentas = _drNotaSaida("Vl_Isentas")
                Else
                    Me.VlIsentas = 0
                End If

                If _drNotaSaida("Vl_Iss") IsNot System.DBNull.Value Then
                    Me.VlIss = _drNotaSaida("Vl_Iss")
                Else
                    Me.VlIss = 0
                End If

                If _drNotaSaida("Vl_IssRetido") IsNot System.DBNull.Value Then
                    Me.VlIssRetido = _drNotaSaida("Vl_IssRetido")
                Else
                    Me.VlIssRetido = 0
                End If

                If _drNotaSaida("Vl_OutrasDespesas") IsNot System.DBNull.Value Then
                    Me.VlOutrasDespesas = _drNotaSaida("Vl_OutrasDespesas")
                Else
                    Me.VlOutrasDespesas = 0
                End If

                If _drNotaSaida("Vl_Seguro") IsNot System.DBNull.Value Then
                    Me.VlSeguro = _drNotaSaida("Vl_Seguro")
                Else
                    Me.VlSeguro = 0
                End If

                If _drNotaSaida("Vl_SubTrib") IsNot System.DBNull.Value Then
                    Me.VlSubTrib = _drNotaSaida("Vl_SubTrib")
                Else
                    Me.VlSubTrib = 0
                End If

                If _drNotaSaida("Vl_Total") IsNot System.DBNull.Value Then
                    Me.VlTotal = _drNotaSaida("Vl_Total")
                Else
                    Me.VlTotal = 0
                End If

                If _drNotaSaida("Vl_TotalLiquido") IsNot System.DBNull.Value Then
                    Me.VlTotalLiquido = _drNotaSaida("Vl_TotalLiquido")
                Else
                    Me.VlTotalLiquido = 0
                End If

                If _drNotaSaida("Vl_TotProd") IsNot System.DBNull.Value Then
                    Me.VlTotProd = _drNotaSaida("Vl_TotProd")
                Else
                    Me.VlTotProd = 0
                End If

                If _drNotaSaida("Vl_TotSer") IsNot System.DBNull.Value Then
                    Me.VlTotSer = _drNotaSaida("Vl_TotSer")
                Else
                    Me.VlTotSer = 0
                End If

                ' Descriptive texts such as the operation, status and tipo NF descriptions arrive
                ' in the same row as their codes. The query must return them alongside the stored
                ' columns, and each one defaults to String.Empty.
                If _drNotaSaida("Ds_Operacao") IsNot System.DBNull.Value Then
                    Me.DsOperacao = _drNotaSaida("Ds_Operacao")
                Else
                    Me.DsOperacao = String.Empty
                End If

                If _drNotaSaida("Ds_DestacadoIcmsST") IsNot System.DBNull.Value Then
                    Me.DsDestacadoIcmsST = _drNotaSaida("Ds_DestacadoIcmsST")
                Else
                    Me.DsDestacadoIcmsST = String.Empty
                End If

                If _drNotaSaida("Ds_StatusNFe") IsNot System.DBNull.Value Then
                    Me.DsStatusNFe = _drNotaSaida("Ds_StatusNFe")
                Else
                    Me.DsStatusNFe = String.Empty
                End If

                If _drNotaSaida("Ds_Abertura") IsNot System.DBNull.Value Then
                    Me.DsAbertura = _drNotaSaida("Ds_Abertura")
                Else
                    Me.DsAbertura = String.Empty
                End If

                ' No_Sequencial is loaded as text, while Cd_SequencialNota above is numeric. The
                ' two are independent properties.
                If _drNotaSaida("No_Sequencial") IsNot System.DBNull.Value Then
                    Me.NoSequencial = _drNotaSaida("No_Sequencial")
                Else
                    Me.NoSequencial = String.Empty
                End If

                If _drNotaSaida("Nm_Pessoa") IsNot System.DBNull.Value Then
                    Me.NmPessoa = _drNotaSaida("Nm_Pessoa")
                Else
                    Me.NmPessoa = String.Empty
                End If

                If _drNotaSaida("Dt_LimiteTransmissaoNf") IsNot System.DBNull.Value Then
                    Me.DtLimiteTransmissaoNf = _drNotaSaida("Dt_LimiteTransmissaoNf")
                Else
                    Me.DtLimiteTransmissaoNf = #12:00:00 AM#
                End If

                If _drNotaSaida("Dt_Faturamento") IsNot System.DBNull.Value Then
                    Me.DtFaturamento = _drNotaSaida("Dt_Faturamento")
                Else
                    Me.DtFaturamento = #12:00:00 AM#
                End If

                If _drNotaSaida("Ds_SerieComputador") IsNot System.DBNull.Value Then
                    Me.DsSerieComputador = _drNotaSaida("Ds_SerieComputador")
                Else
                    Me.DsSerieComputador = String.Empty
                End If

                ' The origin caixa is stored in its own property, apart from CdCaixa, and a null
                ' becomes 0.
                If _drNotaSaida("Cd_CaixaOrigem") IsNot System.DBNull.Value Then
                    Me.CdCaixaOrigem = _drNotaSaida("Cd_CaixaOrigem")
                Else
                    Me.CdCaixaOrigem = 0
                End If


                If _drNotaSaida("Ic_FazerEntrega") IsNot System.DBNull.Value Then
                    Me.IcFazerEntrega = _drNotaSaida("Ic_FazerEntrega")
                Else
                    Me.IcFazerEntrega = False
                End If

                If _drNotaSaida("No_AndamentoEntrega") IsNot System.DBNull.Value Then
                    Me.NoAndamentoEntrega = _drNotaSaida("No_AndamentoEntrega")
                Else
                    Me.NoAndamentoEntrega = 0
                End If

                If _drNotaSaida("Nm_Transportador") IsNot System.DBNull.Value Then
                    Me.NmTransportador = _drNotaSaida("Nm_Transportador")
                Else
                    Me.NmTransportador = String.Empty
                End If

                If _drNotaSaida("Nm_Bairro") IsNot System.DBNull.Value Then
                    Me.NmBairro = _drNotaSaida("Nm_Bairro")
                Else
                    Me.NmBairro = String.Empty
                End If

                If _drNotaSaida("Nm_Bairro") IsNot System.DBNull.Value Then
                    Me.NmBairro = _drNotaSaida("Nm_Bairro")
                Else
                    Me.NmBairro = String.Empty
                End If

                ' A null client call number becomes 0.
                If _drNotaSaida("No_SenhaChamadaCliente") IsNot System.DBNull.Value Then
                    Me.NoSenhaChamadaCliente = _drNotaSaida("No_SenhaChamadaCliente")
                Else
                    Me.NoSenhaChamadaCliente = 0
                End If

                If _drNotaSaida("Vl_Entrega") IsNot System.DBNull.Value Then
                    Me.VlEntrega = _drNotaSaida("Vl_Entrega")
                Else
                    Me.VlEntrega = 0
                End If

                If _drNotaSaida("Ic_ParaViagem") IsNot System.DBNull.Value Then
                    Me.IcParaViagem = _drNotaSaida("Ic_ParaViagem")
                Else
                    Me.IcParaViagem = False
                End If

                If _drNotaSaida("No_TipoPessoa") IsNot System.DBNull.Value Then
                    Me.NoTipoPessoa = _drNotaSaida("No_TipoPessoa")
                Else
                    Me.NoTipoPessoa = 0
                End If

                ' A null XML leaves Nothing rather than String.Empty. For a string property this
                ' is a null reference, so code that reads DsXML must handle Nothing.
                If _drNotaSaida("Ds_XML") IsNot System.DBNull.Value Then
                    Me.DsXML = _drNotaSaida("Ds_XML")
                Else
                    Me.DsXML = Nothing
                End If

                If _drNotaSaida("Ic_Faturado") IsNot System.DBNull.Value Then
                    Me.IcFaturado = _drNotaSaida("Ic_Faturado")
                Else
                    Me.IcFaturado = False
                End If

                If _drNotaSaida("Ds_MesAnoReferencia") IsNot System.DBNull.Value Then
                    Me.DsMesAnoReferencia = _drNotaSaida("Ds_MesAnoReferencia")
                Else
                    Me.DsMesAnoReferencia = String.Empty
                End If

                If _drNotaSaida("Dt_EfetuadoFaturamento") IsNot System.DBNull.Value Then
                    Me.DtEfetuadoFaturamento = _drNotaSaida("Dt_EfetuadoFaturamento")
                Else
                    Me.DtEfetuadoFaturamento = #12:00:00 AM#
                End If

                ' Odometer and consumption figures are copied independently. QtKmRodado is not
                ' derived here from NoKm minus NoKmAnterior; for example, NoKm = 1500 and
                ' NoKmAnterior = 1200 still load whatever QtKmRodado the row stores.
                If _drNotaSaida("No_KmAnterior") IsNot System.DBNull.Value Then
                    Me.NoKmAnterior = _drNotaSaida("No_KmAnterior")
                Else
                    Me.NoKmAnterior = 0
                End If

                If _drNotaSaida("Qt_MediaKmPorLitro") IsNot System.DBNull.Value Then
                    Me.QtMediaKmPorLitro = _drNotaSaida("Qt_MediaKmPorLitro")
                Else
                    Me.QtMediaKmPorLitro = 0
                End If

                If _drNotaSaida("Qt_KmRodado") IsNot System.DBNull.Value Then
                    Me.QtKmRodado = _drNotaSaida("Qt_KmRodado")
                Else
                    Me.QtKmRodado = 0
                End If

                If _drNotaSaida("No_Requisicao") IsNot System.DBNull.Value Then
                    Me.NoRequisicao = _drNotaSaida("No_Requisicao")
                Else
                    Me.NoRequisicao = 0
                End If

                If _drNotaSaida("Nm_Motorista") IsNot System.DBNull.Value Then
                    Me.NmMotorista = _drNotaSaida("Nm_Motorista")
                Else
                    Me.NmMotorista = String.Empty
                End If

                If _drNotaSaida("Ds_Pedido") IsNot System.DBNull.Value Then
                    Me.DsPedido = _drNotaSaida("Ds_Pedido")
                Else
                    Me.DsPedido = String.Empty
                End If

                If _drNotaSaida("Nm_Computador") IsNot System.DBNull.Value Then
                    Me.NmComputador = _drNotaSaida("Nm_Computador")
                Else
                    Me.NmComputador = String.Empty
                End If

                If _drNotaSaida("Nm_PessoaCaixa") IsNot System.DBNull.Value Then
                    Me.NmPessoaCaixa = _drNotaSaida("Nm_PessoaCaixa")
                Else
                    Me.NmPessoaCaixa = String.Empty
                End If


                If _drNotaSaida("Nm_ClienteVeiculo") IsNot System.DBNull.Value Then
                    Me.NmClienteVeiculo = _drNotaSaida("Nm_ClienteVeiculo")
                Else
                    Me.NmClienteVeiculo = String.Empty
                End If


                If _drNotaSaida("Ds_TipoNF") IsNot System.DBNull.Value Then
                    Me.DsTipoNF = _drNotaSaida("Ds_TipoNF")
                Else
                    Me.DsTipoNF = String.Empty
                End If

                ' The receivable's due date is a separate column from Dt_Vencimento and is loaded
                ' into its own property.
                If _drNotaSaida("Dt_VencimentoContaAReceber") IsNot System.DBNull.Value Then
                    Me.DtVencimentoContaAReceber = _drNotaSaida("Dt_VencimentoContaAReceber")
                Else
                    Me.DtVencimentoContaAReceber = #12:00:00 AM#
                End If

                If _drNotaSaida("Nm_PessoaVendedor") IsNot System.DBNull.Value Then
                    Me.NmPessoaVendedor = _drNotaSaida("Nm_PessoaVendedor")
                Else
                    Me.NmPessoaVendedor = String.Empty
                End If

                If _drNotaSaida("Dt_Abertura") IsNot System.DBNull.Value Then
                    Me.DtAbertura = _drNotaSaida("Dt_Abertura")
                Else
                    Me.DtAbertura = #12:00:00 AM#
                End If

                If _drNotaSaida("No_ModalidadeDoFrete") IsNot System.DBNull.Value Then
                    Me.NoModalidadeDoFrete = _drNotaSaida("No_ModalidadeDoFrete")
                Else
                    Me.NoModalidadeDoFrete = 0
                End If

                If _drNotaSaida("Ds_EspecieDoVolumeTransportado") IsNot System.DBNull.Value Then
                    Me.DsEspecieDoVolumeTransportado = _drNotaSaida("Ds_EspecieDoVolumeTransportado")
                Else
                    Me.DsEspecieDoVolumeTransportado = String.Empty
                End If

                ' The null default is Nothing. For a numeric property this yields 0, and for a
                ' reference or nullable type it leaves no value at all.
                If _drNotaSaida("Qt_VolumeTransportado") IsNot System.DBNull.Value Then
                    Me.QtVolumeTransportado = _drNotaSaida("Qt_VolumeTransportado")
                Else
                    Me.QtVolumeTransportado = Nothing
                End If

                If _drNotaSaida("Qt_PesoLiquido") IsNot System.DBNull.Value Then
                    Me.QtPesoLiquido = _drNotaSaida("Qt_PesoLiquido")
                Else
                    Me.QtPesoLiquido = 0
                End If

                If _drNotaSaida("Qt_PesoBruto") IsNot System.DBNull.Value Then
                    Me.QtPesoBruto = _drNotaSaida("Qt_PesoBruto")
                Else
                    Me.QtPesoBruto = 0
                End If

                If _drNotaSaida("Ds_ChaveDaNotaSubstituta") IsNot System.DBNull.Value Then
                    Me.DsChaveDaNotaSubstituta = _drNotaSaida("Ds_ChaveDaNotaSubstituta")
                Else
                    Me.DsChaveDaNotaSubstituta = String.Empty
                End If

                ' The recipient code also falls back to Nothing instead of the literal 0 used for
                ' the other codes.
                If _drNotaSaida("Cd_Destinatario") IsNot System.DBNull.Value Then
                    Me.CdDestinatario = _drNotaSaida("Cd_Destinatario")
                Else
                    Me.CdDestinatario = Nothing
                End If


                If _drNotaSaida("Cd_CgcCpf") IsNot System.DBNull.Value Then
                    Me.CdCgcCpf = _drNotaSaida("Cd_CgcCpf")
                Else
                    Me.CdCgcCpf = String.Empty
                End If


                If _drNotaSaida("Cd_IEstRg") IsNot System.DBNull.Value Then
                    Me.CdIEstRg = _drNotaSaida("Cd_IEstRg")
                Else
                    Me.CdIEstRg = String.Empty
                End If

                ' The item count is read from the row, not counted from the note's items in this
                ' routine.
                If _drNotaSaida("Qt_ItensNota") IsNot System.DBNull.Value Then
                    Me.QtItensNota = _drNotaSaida("Qt_ItensNota")
                Else
                    Me.QtItensNota = 0
                End If

                If _drNotaSaida("No_AndamentoVenda") IsNot System.DBNull.Value Then
                    Me.NoAndamentoVenda = _drNotaSaida("No_AndamentoVenda")
                Else
                    Me.NoAndamentoVenda = 0
                End If

                ' No_CheckSum is stored apart from No_ChecksumPAF. Each has its own property and
                ' its own zero default.
                If _drNotaSaida("No_CheckSum") IsNot System.DBNull.Value Then
                    Me.NoCheckSum = _drNotaSaida("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If
            End If
            'Não verificar o AtualizadoPorOutraMaquina, pois ao entrar não possuiamos 
            'Não verificar o Registrov
            Me._icFoiAtualizado = False

        Catch ex As Exception
            ' Any failure in the DAL call, a missing column or a value the property cannot take
            ' ends up here and is passed to the caller once the Finally has run. Properties
            ' assigned before the failing column keep their new values, and the update flag is not
            ' cleared on this path.
            Throw ex
        Finally
            ' The reader is Nothing only when the DAL call itself failed, so there is nothing to
            ' close in that case.
            If _drNotaSaida IsNot Nothing Then
                ' The reader has to stay open until every column above has been read, which is why
                ' it is closed here, after the Catch, and not right after Read.
                _drNotaSaida.Close()
            End If
        End Try
    End Sub

#End Region
End Class
