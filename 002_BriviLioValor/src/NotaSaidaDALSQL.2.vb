' Builds SQL Server query text for invoice lookups and returns it as a string without running it.
' Each function writes a fixed SELECT and then appends WHERE conditions only for the arguments
' that differ from their "no filter" value: zero for codes, -1 for status, empty text for strings,
' Nothing for dates. Each condition refers to a named @ parameter, so the caller must bind a value
' for every placeholder that ended up in the text. One function returns a summary of outgoing and
' incoming invoices merged into one result. The other returns the full detail row of outgoing
' invoices with joined lookup names and decoded descriptions.
Imports System.Text

Partial Friend Class NotaSaidaDALSQL

    Friend Shared Function _consultarNfeSQLSelect(Optional ByVal CdPessoaUsuaria As Int32 = 0,
                                                  Optional ByVal CdTipoNF As Int32 = 0,
                                                  Optional ByVal NoNota As Int32 = 0,
                                                  Optional ByVal DsChaveNfe As [String] = "",
                                                  Optional ByVal DtEmissaoInicial As DateTime = Nothing,
                                                  Optional ByVal DtEmissaoFinal As DateTime = Nothing,
                                                  Optional NoStatusNFe As Integer = -1,
                                                  Optional NmPessoa As String = "",
                                                  Optional CdCaixa As Integer = 0, Optional IcNotaFiscalFeitaOffLine As Boolean = False, Optional DsSerieHD As String = "", Optional NmComputador As String = "") As String

        ' AppendLine puts each fragment on its own line, so the WHERE and And keywords stay
        ' separate from the condition text that follows them.
        Dim sql As New StringBuilder

        ' The literal tag is what lets the caller tell, after the UNION, which table a row came
        ' from.
        sql.AppendLine("Select  'NotaDeSaida' As Ds_TipoOperacao")
        sql.AppendLine("        ,NotaSaida.No_Nota")
        sql.AppendLine("        ,NotaSaida.Cd_TipoNF")
        sql.AppendLine("        ,Pessoa.Nm_Pessoa")
        ' In a UNION, result column names come from the first SELECT, so this alias names the
        ' merged column Cd_Fornecedor for rows from both tables.
        sql.AppendLine("        ,NotaSaida.Cd_Pessoa As Cd_Fornecedor")
        sql.AppendLine("        ,Pessoa.Cd_CgcCpf")
        sql.AppendLine("        ,NotaSaida.Dt_Emissao")
        sql.AppendLine("        ,NotaSaida.Cd_ContaAReceber")
        sql.AppendLine("        ,NotaSaida.Vl_Total")
        sql.AppendLine("        ,NotaSaida.Ds_ChaveNfe")
        sql.AppendLine("        ,NotaSaida.Ds_MotivoRejeicao")
        sql.AppendLine("        ,NotaSaida.Ds_ChaveNfeOrigem")
        sql.AppendLine("        ,NotaSaida.No_StatusNFe")
        sql.AppendLine("        ,NotaSaida.Ds_SerieComputador")
        sql.AppendLine("        ,NotaSaida.Nm_Computador")
        sql.AppendLine("From     NotaSaida")
        ' LEFT JOIN keeps invoices with no matching Pessoa, and Nm_Pessoa is then NULL. A NmPessoa
        ' filter, if one is set, drops those rows because NULL never matches LIKE.
        sql.AppendLine("         LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = NotaSaida.Cd_Pessoa")

        ' Starts False and becomes True once the WHERE keyword has been written, so later
        ' conditions are prefixed with And. For example, CdTipoNF=5 and NoNota=123 produce "WHERE
        ' / NotaSaida.Cd_TipoNF=@CdTipoNF / And / NotaSaida.No_Nota=@NoNota".
        Dim bPrimeiroWhere As Boolean

        If Not CdPessoaUsuaria = 0 Then
            If Not bPrimeiroWhere Then
                sql.AppendLine("WHERE    ")
                bPrimeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If Not CdTipoNF = 0 Then
            If Not bPrimeiroWhere Then
                sql.AppendLine("WHERE    ")
                bPrimeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NotaSaida.Cd_TipoNF=@CdTipoNF")
        End If

        If Not NoNota = 0 Then
            If Not bPrimeiroWhere Then
                sql.AppendLine("WHERE    ")
                bPrimeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NotaSaida.No_Nota=@NoNota")
        End If

        ' Trim runs on the argument itself, so passing Nothing explicitly, instead of relying on
        ' the default, raises NullReferenceException. The column is upper-cased before LIKE, and
        ' no wildcards are added here, so any % must already be in the bound value.
        If Not DsChaveNfe.Trim = "" Then
            If Not bPrimeiroWhere Then
                sql.AppendLine("WHERE    ")
                bPrimeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(NotaSaida.Ds_ChaveNfe) Like @DsChaveNfe")
        End If

        ' The date filter is added only when both bounds are given; if either one is left out, no
        ' date condition appears at all. Nothing for a DateTime is DateTime.MinValue, so passing
        ' MinValue has the same effect as omitting the bound.
        If Not DtEmissaoInicial = Nothing And Not DtEmissaoFinal = Nothing Then
            If Not bPrimeiroWhere Then
                sql.AppendLine("WHERE    ")
                bPrimeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            ' Converting to Date drops the time part, so an invoice emitted late on the final day
            ' still falls inside BETWEEN. A bound passed with a time component is still compared
            ' against dates only.
            sql.AppendLine("Convert(Date,NotaSaida.Dt_Emissao) Between @DtEmissaoInicial AND @DtEmissaoFinal")
        End If

        ' Status values are compared exactly, and any value other than -1, including 0, adds the
        ' filter.
        If Not NoStatusNFe = -1 Then
            If Not bPrimeiroWhere Then
                sql.AppendLine("WHERE    ")
                bPrimeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NotaSaida.No_StatusNFe=@NoStatusNFe")
        End If

        ' The VB <> operator treats Nothing as an empty string, so Nothing here simply means "no
        ' name filter" rather than throwing as the Trim check above does.
        If NmPessoa <> String.Empty Then
            If Not bPrimeiroWhere Then
                sql.AppendLine("WHERE    ")
                bPrimeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            ' As with the key, the wildcard pattern must be supplied in the bound value.
            sql.AppendLine("Pessoa.Nm_Pessoa Like @NmPessoa")
        End If

        If CdCaixa <> 0 Then
            If Not bPrimeiroWhere Then
                sql.AppendLine("WHERE    ")
                bPrimeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NotaSaida.Cd_Caixa=@CdCaixa")
        End If

        If DsSerieHD <> [String].Empty Then
            If Not bPrimeiroWhere Then
                sql.AppendLine("WHERE    ")
                bPrimeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NotaSaida.Ds_SerieComputador=@DsSerieHD")
        End If

        If NmComputador <> [String].Empty Then
            If Not bPrimeiroWhere Then
                sql.AppendLine("WHERE    ")
                bPrimeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NotaSaida.Nm_Computador=@NmComputador")
        End If

        ' Only True adds a condition, which keeps invoices that have a transmission deadline set.
        ' False does not restrict the result to the other invoices; it just leaves this filter
        ' out.
        If IcNotaFiscalFeitaOffLine Then
            If Not bPrimeiroWhere Then
                sql.AppendLine("WHERE    ")
                bPrimeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Not NotaSaida.Dt_LimiteTransmissaoNf is Null")
        End If

        ' UNION rather than UNION ALL removes rows that are identical across the whole column
        ' list. Both SELECTs must list the same number of columns in compatible types and in the
        ' same order, so any column added to one branch needs a counterpart at the same position
        ' in the other.
        sql.AppendLine("UNION")
        sql.AppendLine("Select  'NotaDeEntrada' As Ds_TipoOperacao")
        sql.AppendLine("        ,NotaEntrada.No_Nota")
        sql.AppendLine("        ,NotaEntrada.Cd_TipoNF")
        sql.AppendLine("        ,Pessoa.Nm_Pessoa")
        sql.AppendLine("        ,NotaEntrada.Cd_Fornecedor")
        sql.AppendLine("        ,Pessoa.Cd_CgcCpf")
        sql.AppendLine("        ,NotaEntrada.Dt_Emissao")
        ' These literals fill the positions of columns this branch does not read from NotaEntrada,
        ' which keeps the column count equal to that of the first SELECT.
        sql.AppendLine("        ,0 As Cd_ContaAReceber")
        sql.AppendLine("        ,NotaEntrada.Vl_Total")
        sql.AppendLine("        ,NotaEntrada.Ds_ChaveNfe")
        sql.AppendLine("        ,NotaEntrada.Ds_MotivoRejeicao")
        sql.AppendLine("        ,NotaEntrada.Ds_ChaveNfeOrigem")
        sql.AppendLine("        ,NotaEntrada.No_StatusNFe")
        sql.AppendLine("        ,'' As Ds_SerieComputador")
        sql.AppendLine("        ,'' As Nm_Computador")
        sql.AppendLine("From     NotaEntrada")
        ' Incoming invoices reach Pessoa through Cd_Fornecedor instead of Cd_Pessoa.
        sql.AppendLine("         LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = NotaEntrada.Cd_Fornecedor")

        ' A separate flag is needed here; reusing the first one would emit an "And" with no WHERE
        ' before it whenever the first branch had already written its WHERE.
        Dim bPrimeiroWhereNotaEntrada As Boolean

        If Not CdPessoaUsuaria = 0 Then
            If Not bPrimeiroWhereNotaEntrada Then
                sql.AppendLine("WHERE    ")
                bPrimeiroWhereNotaEntrada = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NotaEntrada.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If Not CdTipoNF = 0 Then
            If Not bPrimeiroWhereNotaEntrada Then
                sql.AppendLine("WHERE    ")
                bPrimeiroWhereNotaEntrada = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NotaEntrada.Cd_TipoNF=@CdTipoNF")
        End If

        If Not NoNota = 0 Then
            If Not bPrimeiroWhereNotaEntrada Then
                sql.AppendLine("WHERE    ")
                bPrimeiroWhereNotaEntrada = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NotaEntrada.No_Nota=@NoNota")
        End If

        If Not DsChaveNfe.Trim = "" Then
            If Not bPrimeiroWhereNotaEntrada Then
                sql.AppendLine("WHERE    ")
                bPrimeiroWhereNotaEntrada = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(NotaEntrada.Ds_ChaveNfe) Like @DsChaveNfe")
        End If

        If Not DtEmissaoInicial = Nothing And Not DtEmissaoFinal = Nothing Then
            If Not bPrimeiroWhereNotaEntrada Then
                sql.AppendLine("WHERE    ")
                bPrimeiroWhereNotaEntrada = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Convert(Date,NotaEntrada.Dt_Emissao) Between @DtEmissaoInicial AND @DtEmissaoFinal")
        End If

        If Not NoStatusNFe = -1 Then
            If Not bPrimeiroWhereNotaEntrada Then
                sql.AppendLine("WHERE    ")
                bPrimeiroWhereNotaEntrada = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NotaEntrada.No_StatusNFe=@NoStatusNFe")
        End If

        ' These filters mirror those of the first branch condition by condition, so any change to
        ' one branch's filtering has to be repeated here to keep the two halves consistent.
        If Not NmPessoa = String.Empty Then
            If Not bPrimeiroWhereNotaEntrada Then
                sql.AppendLine("WHERE    ")
                bPrimeiroWhereNotaEntrada = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Pessoa.Nm_Pessoa Like @NmPessoa")
        End If

        ' Incoming invoices carry no till, workstation or transmission deadline here, so none of
        ' them can match these filters.
        If CdCaixa <> 0 OrElse IcNotaFiscalFeitaOffLine OrElse DsSerieHD <> [String].Empty OrElse NmComputador <> [String].Empty Then
            If Not bPrimeiroWhereNotaEntrada Then
                sql.AppendLine("WHERE    ")
                bPrimeiroWhereNotaEntrada = True
            Else
                sql.AppendLine("         And ")
            End If
            ' 1=0 is never true. For example, CdCaixa=7 leaves only NotaSaida rows in the result,
            ' while the other filters still shape the outgoing half.
            sql.AppendLine("1=0")
        End If

        ' The text holds placeholders only; no values are embedded, so binding happens entirely on
        ' the caller's side.
        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns the detail query for outgoing invoices, with names from Pessoa, Caixa, Veiculo,
    ''' TipoNF and ContaAReceber, decoded descriptions, an item count and a row checksum. Only the
    ''' three key-like arguments can filter, and 0 omits each one. The ByRef arguments are only read
    ''' here, never assigned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdTipoNF As [Byte], ByRef NoNota As Int32) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       NotaSaida.Cd_PessoaUsuaria,")
        sql.AppendLine("       NotaSaida.Cd_PessoaUsuaria,")
        sql.AppendLine("       NotaSaida.Cd_TipoNF,")
        sql.AppendLine("       NotaSaida.No_Nota,")
        sql.AppendLine("       NotaSaida.Cd_Caixa,")
        sql.AppendLine("       NotaSaida.Cd_Cfop,")
        sql.AppendLine("       NotaSaida.Cd_ContaAReceber,")
        sql.AppendLine("       NotaSaida.Cd_Operacao,")
        sql.AppendLine("       NotaSaida.Cd_Pessoa,")
        sql.AppendLine("       NotaSaida.Cd_SequencialNota,")
        sql.AppendLine("       NotaSaida.Cd_Transportador,")
        sql.AppendLine("       NotaSaida.Cd_Veiculo,")
        sql.AppendLine("       NotaSaida.Ds_ChaveNfe,")
        sql.AppendLine("       NotaSaida.Ds_ChaveNfeOrigem,")
        sql.AppendLine("       NotaSaida.Ds_ImpostoIBPT,")
        sql.AppendLine("       NotaSaida.Ds_LoteSefaz,")
        sql.AppendLine("       NotaSaida.Ds_MotivoRejeicao,")
        sql.AppendLine("       NotaSaida.Ds_ProtocoloCancelamento,")
        sql.AppendLine("       NotaSaida.Ds_ProtocoloNfe,")
        sql.AppendLine("       NotaSaida.Dt_Emissao,")
        ' Falls back to the emission date when no exit date was stored, so Dt_Saida is NULL only
        ' when Dt_Emissao is also NULL.
        sql.AppendLine("       IsNull(NotaSaida.Dt_Saida,NotaSaida.Dt_Emissao) As Dt_Saida,")
        sql.AppendLine("       NotaSaida.Dt_Vencimento,")
        sql.AppendLine("       NotaSaida.Fl_FatUnicoCupom,")
        sql.AppendLine("       NotaSaida.Fl_FatVariosCupons,")
        sql.AppendLine("       NotaSaida.Fl_NfServicosDeCupom,")
        sql.AppendLine("       NotaSaida.Hr_Emissao,")
        sql.AppendLine("       NotaSaida.Ic_Cancelada,")
        sql.AppendLine("       NotaSaida.Ic_Concluido,")
        sql.AppendLine("       NotaSaida.Ic_DestacadoIcmsST,")
        sql.AppendLine("       NotaSaida.Ic_Sincronizado,")
        sql.AppendLine("       NotaSaida.Nm_IdCliente,")
        sql.AppendLine("       NotaSaida.Nm_Observacao,")
        sql.AppendLine("       NotaSaida.No_ChecksumPAF,")
        sql.AppendLine("       NotaSaida.No_CupomFinal,")
        sql.AppendLine("       NotaSaida.No_Km,")
        sql.AppendLine("       NotaSaida.No_StatusNFe,")
        sql.AppendLine("       NotaSaida.Tx_Iss,")
        sql.AppendLine("       NotaSaida.Vl_Acrescimo,")
        sql.AppendLine("       NotaSaida.Vl_BasCalIcms,")
        sql.AppendLine("       NotaSaida.Vl_BasCalIcmsST,")
        sql.AppendLine("       NotaSaida.Vl_BasCalIss,")
        sql.AppendLine("       NotaSaida.Vl_BaseCalculoIcmsStAnterior,")
        sql.AppendLine("       NotaSaida.Vl_Desconto,")
        sql.AppendLine("       NotaSaida.Vl_Frete,")
        sql.AppendLine("       NotaSaida.Vl_Icms,")
        sql.AppendLine("       NotaSaida.Vl_IcmsST,")
        sql.AppendLine("       NotaSaida.Vl_IcmsStAnterior,")
        sql.AppendLine("       NotaSaida.Vl_IPI,")
        sql.AppendLine("       NotaSaida.Vl_Isentas,")
        sql.AppendLine("       NotaSaida.Vl_Iss,")
        sql.AppendLine("       NotaSaida.Vl_IssRetido,")
        sql.AppendLine("       NotaSaida.Vl_OutrasDespesas,")
        sql.AppendLine("       NotaSaida.Vl_Seguro,")
        sql.AppendLine("       NotaSaida.Vl_SubTrib,")
        sql.AppendLine("       NotaSaida.Vl_Total,")
        sql.AppendLine("       NotaSaida.Vl_TotalLiquido,")
        sql.AppendLine("       NotaSaida.Vl_TotProd,")
        sql.AppendLine("       NotaSaida.Vl_TotSer,")
        sql.AppendLine("       NotaSaida.Cd_CartaoFidelidade,")
        sql.AppendLine("       NotaSaida.Cd_TipoVenda,")
        sql.AppendLine("       NotaSaida.Cd_Vendedor,")
        sql.AppendLine("       NotaSaida.Id_Empenho,")
        sql.AppendLine("       NotaSaida.Dt_LimiteTransmissaoNf,")
        sql.AppendLine("       NotaSaida.Dt_Faturamento,")
        sql.AppendLine("       NotaSaida.Ds_SerieComputador,")
        sql.AppendLine("       NotaSaida.No_AndamentoVenda,")
        sql.AppendLine("       NotaSaida.Cd_CaixaOrigem,")
        sql.AppendLine("       NotaSaida.Ic_FazerEntrega,")
        sql.AppendLine("       NotaSaida.No_AndamentoEntrega,")
        sql.AppendLine("       NotaSaida.No_SenhaChamadaCliente,")
        sql.AppendLine("       NotaSaida.Vl_Entrega,")
        sql.AppendLine("       NotaSaida.Tx_Desconto,")
        sql.AppendLine("       NotaSaida.Ic_ParaViagem,")
        sql.AppendLine("       NotaSaida.No_TipoPessoa,")
        sql.AppendLine("       NotaSaida.Ds_XML,")
        sql.AppendLine("       NotaSaida.Ic_Faturado,")
        sql.AppendLine("       NotaSaida.Ds_MesAnoReferencia,")
        sql.AppendLine("       NotaSaida.Dt_EfetuadoFaturamento,")
        sql.AppendLine("       NotaSaida.No_KmAnterior,")
        sql.AppendLine("       NotaSaida.Qt_MediaKmPorLitro,")
        sql.AppendLine("       NotaSaida.Qt_KmRodado,")
        sql.AppendLine("       NotaSaida.No_Requisicao,")
        sql.AppendLine("       NotaSaida.Nm_Motorista,")
        sql.AppendLine("       NotaSaida.Ds_Pedido,")
        sql.AppendLine("       NotaSaida.Nm_Computador,")
        sql.AppendLine("       NotaSaida.No_ModalidadeDoFrete,")
        sql.AppendLine("       NotaSaida.Ds_EspecieDoVolumeTransportado,")
        sql.AppendLine("       NotaSaida.Qt_VolumeTransportado,")
        sql.AppendLine("       NotaSaida.Qt_PesoLiquido,")
        sql.AppendLine("       NotaSaida.Qt_PesoBruto,")
        sql.AppendLine("       NotaSaida.Ds_ChaveDaNotaSubstituta,")
        sql.AppendLine("       NotaSaida.Cd_Destinatario,")
        sql.AppendLine("       Transportador.Nm_Pessoa As Nm_Transportador,")
        sql.AppendLine("       Bairro.Nm_Bairro,")
        ' Codes missing from this list fall to the Else branch and read 'VENDA', the same label as
        ' code 10. The raw Cd_Operacao column selected above is the way to tell them apart.
        sql.AppendLine("       Case NotaSaida.Cd_Operacao When 0 Then 'OPERACAO INDEFINIDA'")
        sql.AppendLine("                                  When 10 Then 'VENDA'")
        sql.AppendLine("                                  When 11 Then 'VENDA IMOBILIZADO'")
        sql.AppendLine("                                  When 12 Then 'TRANSFERENCIA FILIAL'")
        sql.AppendLine("                                  When 30 Then 'DEVOLUCAO COMPRA'")
        sql.AppendLine("                                  When 31 Then 'DEVOLUCAO COMODATO'")
        sql.AppendLine("                                  When 32 Then 'DEV.MERC.REC.P/DEMON.'")
        sql.AppendLine("                                  When 33 Then 'DEV.REMESSA GARANTIA'")
        sql.AppendLine("                                  When 34 Then 'DEV.MERC.RECEBIDA EM CONSIGNACAO'")
        sql.AppendLine("                                  When 35 Then 'NOTA COMPLEMENTAR'")
        sql.AppendLine("                                  When 81 Then 'BONIF.DOACAO OU BRINDE'")
        sql.AppendLine("                                  When 90 Then 'OUTRAS SAIDAS'")
        sql.AppendLine("                                  When 91 Then 'EMIS.DOC.FISCAL OPER.TAMBEM REGISTRADA EM ECF'")
        sql.AppendLine("                                  When 92 Then 'REMESSA P/CONSERTO'")
        sql.AppendLine("                                  When 93 Then 'RECLAMACAO GARANTIA'")
        sql.AppendLine("                                  When 94 Then 'FATUR.DECORRENTE DE VENDA PARA ENTREGA FUTURA'")
        sql.AppendLine("                                  When 95 Then 'REMESSA MERC.EM CONSIGNACAO'")
        sql.AppendLine("                                  When 96 Then 'RESTITUICAO DE ICMS ST ASPECTO QUANTITATIVO'")
        sql.AppendLine("                                  When 97 Then 'COMPLEMENTO DE ICMS ST ASPECTO QUANTITATIVO'")
        sql.AppendLine("                                  When 98 Then 'RETORNO DE MERCADORIA'")
        sql.AppendLine("                                  When 99 Then 'SUBSTITUIÇÃO EM GARANTIA'")
        sql.AppendLine("                                  When 100 Then 'COMODATO'")
        sql.AppendLine("                                  Else 'VENDA' End As Ds_Operacao,")
        ' A value outside 0 to 2, or NULL, yields an empty description.
        sql.AppendLine("       Case NotaSaida.Ic_DestacadoIcmsST When 0 Then 'EMITIDA ANTES IMPLEMENTACAO' When 1 Then 'NAO FOI DESTACADO ICM SST' When 2 Then 'FOI DESTACADO ICM SST' Else '' End As Ds_DestacadoIcmsST,")
        ' Codes not listed, such as 3 or NULL, yield an empty description, while the raw
        ' No_StatusNFe is still returned.
        sql.AppendLine("       Case NotaSaida.No_StatusNFe When 0 Then 'STATUS NFE A ENVIAR' When 1 Then 'STATUS NFE VALIDADA A IMPRIMIR' When 2 Then 'STATUS NFE CANCELADA' When 4 Then 'STATUS NFE VALIDADA IMPRESSA' When 5 Then 'STATUS NFE INUTILIZADA' Else '' End As Ds_StatusNFe,")
        ' Style 103 gives the date as dd/mm/yyyy and style 114 gives the time as hh:mi:ss:mmm.
        ' When there is no matching Caixa, both parts are NULL and, under default settings, the
        ' concatenation is NULL too.
        sql.AppendLine("       Convert(Varchar,Caixa.Dt_Abertura,103) + ' ' + Convert(Varchar,Caixa.Hr_Abertura,114) As Ds_Abertura,")
        sql.AppendLine("       Caixa.No_Sequencial,")
        sql.AppendLine("       Caixa.Dt_Abertura,")
        sql.AppendLine("       Pessoa.Nm_Pessoa,")
        sql.AppendLine("       Pessoa.Cd_CgcCpf,")
        sql.AppendLine("       Pessoa.Cd_IEstRg,")
        sql.AppendLine("       PessoaCaixa.Nm_Pessoa As Nm_PessoaCaixa,")
        sql.AppendLine("       Veiculo.Nm_IdCliente As Nm_ClienteVeiculo,")
        sql.AppendLine("       TipoNF.Ds_TipoNF,")
        sql.AppendLine("       ContaAReceber.Dt_Vencimento As Dt_VencimentoContaAReceber,")
        sql.AppendLine("       PessoaVendedor.Nm_Pessoa As Nm_PessoaVendedor,")
        ' A correlated subquery counts the item rows that match the invoice on all three columns;
        ' an invoice with no items gets 0 rather than NULL, because Count returns 0 on an empty
        ' set.
        sql.AppendLine("       (Select Count(No_Nota)")
        sql.AppendLine("        From   ItemNotaSaida")
        sql.AppendLine("               Where ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                     And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                     And ItemNotaSaida.No_Nota = NotaSaida.No_Nota) As Qt_ItensNota,")
        ' BINARY_CHECKSUM(*) hashes the columns available to * in this row. A caller can compare
        ' two reads to detect a change, but different contents can produce the same value.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   NotaSaida")
        ' This is the only INNER JOIN, so an invoice whose type has no TipoNF row for the same
        ' Cd_PessoaUsuaria is left out of the result entirely.
        sql.AppendLine("       INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("       LEFT JOIN Caixa On Caixa.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                 And Caixa.Cd_Caixa = NotaSaida.Cd_Caixa")
        sql.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = NotaSaida.Cd_Pessoa")
        sql.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        ' The cashier's name is reached through Caixa, so it is NULL whenever the invoice has no
        ' matching Caixa row.
        sql.AppendLine("       LEFT JOIN Pessoa As PessoaCaixa On PessoaCaixa.Cd_Pessoa = Caixa.Cd_Funcionario")
        ' Pessoa is joined several times under different aliases, so each role (customer, cashier,
        ' carrier, seller) reads its own row without clashing column names.
        sql.AppendLine("       LEFT JOIN Pessoa As Transportador On Transportador.Cd_Pessoa = NotaSaida.Cd_Transportador")
        sql.AppendLine("       LEFT JOIN Veiculo On Veiculo.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                 And Veiculo.Cd_Veiculo = NotaSaida.Cd_Veiculo")
        sql.AppendLine("       LEFT JOIN ContaAReceber On ContaAReceber.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("       	                      And ContaAReceber.Cd_ContaAReceber = NotaSaida.Cd_ContaAReceber")
        sql.AppendLine("       LEFT JOIN Pessoa As PessoaVendedor  On PessoaVendedor.Cd_Pessoa = NotaSaida.Cd_Vendedor")

        ' Same pattern as in the first function: False until the WHERE keyword is written, after
        ' which conditions are joined with And.
        Dim bPrimeiroWhere As Boolean

        If Not CdPessoaUsuaria = 0 Then
            If Not bPrimeiroWhere Then
                sql.AppendLine("WHERE    ")
                bPrimeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' CdTipoNF is a Byte here, so 0 omits the filter and only values 1 to 255 can be searched.
        If Not CdTipoNF = 0 Then
            If Not bPrimeiroWhere Then
                sql.AppendLine("WHERE    ")
                bPrimeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NotaSaida.Cd_TipoNF=@CdTipoNF")
        End If

        If Not NoNota = 0 Then
            If Not bPrimeiroWhere Then
                sql.AppendLine("WHERE    ")
                bPrimeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NotaSaida.No_Nota=@NoNota")
        End If

        ' With all three arguments left at 0, the text has no WHERE clause and returns every
        ' outgoing invoice.
        Return sql.ToString

    End Function

End Class
