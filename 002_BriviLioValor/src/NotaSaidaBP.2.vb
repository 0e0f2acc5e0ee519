' Consultar runs a filtered query and returns the matching rows as a list of NotaSaidaBO objects.
' Control starts at the class's BDados connection object, which is opened first. It then passes
' through the _acessoPermitido check and on to the INotaSaidaDAL built by FabricaDeDados, whose
' _consultar returns a DbDataReader. Each row is copied column by column into a new NotaSaidaBO
' that receives the same BDados, and every database NULL is replaced by a default for its type.
' The Finally block closes the connection and the reader whether the query succeeds, the
' permission is refused or a column conversion fails.
Partial Public Class NotaSaidaBP

#Region " Métodos Públicos"

    ''' <summary>
    ''' Every filter is optional and is passed unchanged, in this order, to DAL._consultar; the DAL
    ''' decides how each default is read as "no filter". NoStatusNFe and IcFazerEntrega default to
    ''' -1 rather than 0, so a caller can pass 0 as a real value for them. IcFazerEntrega is an
    ''' Int32 here, although the matching NotaSaidaBO property is filled with CBool. Date filters
    ''' default to Nothing, which is the Date type's minimum value, not a null.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Int32 = 0, _
                           Optional ByVal CdTipoNF As Integer = 0, _
                           Optional ByVal NoNota As Integer = 0, _
                           Optional ByVal DsChaveNfe As String = "", _
                           Optional ByVal DsChaveNfeOrigem As String = "", _
                           Optional ByVal DtEmissaoInicial As Date = Nothing, _
                           Optional ByVal DtEmissaoFinal As Date = Nothing, _
                           Optional ByVal NoStatusNFe As Integer = -1, _
                           Optional ByVal NmPessoaDestinatario As String = "", _
                           Optional ByVal CdCgcCpf As String = "", _
                           Optional ByVal IcNotaFiscalPendenteDeEnvioParaSefaz As Boolean = False, _
                           Optional ByVal IcNotaComXML As Boolean = False, _
                           Optional ByVal IcNotaEnviadaValidadaNoSefaz As Boolean = False, _
                           Optional ByVal IcFazerEntrega As Int32 = -1, _
                           Optional ByVal DsListNotaSaida As String = "", _
                           Optional ByVal DsStatusNFe As String = "", _
                           Optional ByVal CdOperacao As Integer = 0, _
                           Optional ByVal CdCaixa As Integer = 0, _
                           Optional ByVal NoTop As Integer = 0) As List(Of NotaSaidaBO)

        ' The DAL is held through its interface, so the factory decides which concrete
        ' implementation runs the query.
        Dim DAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL()
        ' Starting at Nothing lets the Finally block tell whether a reader was ever obtained. It
        ' stays Nothing when opening the connection, the permission check or _consultar throws.
        Dim Dr As Common.DbDataReader = Nothing
        ' The list is created before the query, so a query with no matching rows returns an empty
        ' list rather than Nothing.
        Dim Ret As New List(Of NotaSaidaBO)

        Try
            ' The connection is opened inside the Try and before the permission check. A refused
            ' permission still reaches the Finally block, which closes the connection.
            BDados.AbrirConexao()

            ' The permission is looked up by the literal key "Consultar". A refusal ends the
            ' method through the exception below, before any query runs.
            If Not _acessoPermitido("Consultar") Then
                ' This exception passes through the Catch block and is rethrown to the caller. The
                ' Finally block still runs first.
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The nineteen arguments are matched by position, not by name. Adding or reordering a
            ' filter means changing the signature above and this call in the same position, or
            ' values will reach the wrong parameter. The returned reader stays open while rows are
            ' read and is closed only in Finally.
            Dr = DAL._consultar(BDados, CdPessoaUsuaria, CdTipoNF, _
                                NoNota, DsChaveNfe, DsChaveNfeOrigem, _
                                DtEmissaoInicial, DtEmissaoFinal, NoStatusNFe, _
                                NmPessoaDestinatario, CdCgcCpf, IcNotaFiscalPendenteDeEnvioParaSefaz, _
                                IcNotaComXML, IcNotaEnviadaValidadaNoSefaz, IcFazerEntrega, DsListNotaSaida, _
                                DsStatusNFe, CdOperacao, CdCaixa, NoTop)

            ' Each Read advances one row and returns False after the last one, which ends the
            ' loop. When no rows are returned, the loop body never runs.
            While Dr.Read

                ' Each object gets the same BDados instance that runs this query, so it shares
                ' this method's connection object rather than receiving its own.
                Dim myItem As New NotaSaidaBO(BDados)

                ' Every column below follows one pattern: a DBNull becomes the property type's
                ' default (0, String.Empty, False, Decimal.Zero or Nothing), otherwise the value
                ' is converted. A stored zero and a NULL therefore look the same on the object.
                ' Columns are looked up by name, so the DAL's result set must contain every name
                ' used here. A name missing from it makes the reader throw, which aborts the whole
                ' call.
                With myItem

                    If Dr("Cd_Caixa") IsNot DBNull.Value Then
                        ' CInt throws an OverflowException for values outside the Int32 range.
                        ' Fractional values are rounded to the nearest even integer, for example
                        ' 2.5 becomes 2 and 3.5 becomes 4.
                        .CdCaixa = CInt(Dr("Cd_Caixa"))
                    Else
                        .CdCaixa = 0
                    End If

                    If Dr("Cd_Cfop") IsNot DBNull.Value Then
                        .CdCfop = CStr(Dr("Cd_Cfop"))
                    Else
                        .CdCfop = String.Empty
                    End If

                    If Dr("Cd_ContaAReceber") IsNot DBNull.Value Then
                        .CdContaAReceber = CInt(Dr("Cd_ContaAReceber"))
                    Else
                        .CdContaAReceber = 0
                    End If

                    If Dr("Cd_Operacao") IsNot DBNull.Value Then
                        ' Unlike the other codes, this one is narrowed with CByte, so only 0 to
                        ' 255 fits. A stored 300 or a negative value throws an OverflowException
                        ' and fails the whole query, even though the CdOperacao filter parameter
                        ' is an Integer.
                        .CdOperacao = CByte(Dr("Cd_Operacao"))
                    Else
                        .CdOperacao = 0
                    End If

                    If Dr("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = CInt(Dr("Cd_Pessoa"))
                    Else
                        .CdPessoa = 0
                    End If

                    If Dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(Dr("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Dr("Cd_SequencialNota") IsNot DBNull.Value Then
                        .CdSequencialNota = CInt(Dr("Cd_SequencialNota"))
                    Else
                        .CdSequencialNota = 0
                    End If

                    If Dr("Cd_TipoNF") IsNot DBNull.Value Then
                        .CdTipoNF = CInt(Dr("Cd_TipoNF"))
                    Else
                        .CdTipoNF = 0
                    End If

                    If Dr("Cd_Transportador") IsNot DBNull.Value Then
                        .CdTransportador = CInt(Dr("Cd_Transportador"))
                    Else
                        .CdTransportador = 0
                    End If

                    If Dr("Cd_CartaoFidelidade") IsNot DBNull.Value Then
                        .CdCartaoFidelidade = CInt(Dr("Cd_CartaoFidelidade"))
                    Else
                        .CdCartaoFidelidade = 0
                    End If

                    If Dr("Cd_TipoVenda") IsNot DBNull.Value Then
                        .CdTipoVenda = CInt(Dr("Cd_TipoVenda"))
                    Else
                        .CdTipoVenda = 0
                    End If

                    If Dr("Cd_Vendedor") IsNot DBNull.Value Then
                        .CdVendedor = CInt(Dr("Cd_Vendedor"))
                    Else
                        .CdVendedor = 0
                    End If

                    If Dr("Id_Empenho") IsNot DBNull.Value Then
                        ' This identifier is kept as text, so no numeric conversion is applied to
                        ' it.
                        .IdEmpenho = CStr(Dr("Id_Empenho"))
                    Else
                        .IdEmpenho = String.Empty
                    End If

                    If Dr("Cd_Veiculo") IsNot DBNull.Value Then
                        ' Although prefixed like the integer codes, this column is read as a
                        ' String with CStr.
                        .CdVeiculo = CStr(Dr("Cd_Veiculo"))
                    Else
                        .CdVeiculo = String.Empty
                    End If

                    If Dr("Ds_ChaveNfe") IsNot DBNull.Value Then
                        .DsChaveNfe = CStr(Dr("Ds_ChaveNfe"))
                    Else
                        .DsChaveNfe = String.Empty
                    End If

                    If Dr("Ds_ChaveNfeOrigem") IsNot DBNull.Value Then
                        .DsChaveNfeOrigem = CStr(Dr("Ds_ChaveNfeOrigem"))
                    Else
                        .DsChaveNfeOrigem = String.Empty
                    End If

                    If Dr("Ds_ImpostoIBPT") IsNot DBNull.Value Then
                        .DsImpostoIBPT = CStr(Dr("Ds_ImpostoIBPT"))
                    Else
                        .DsImpostoIBPT = String.Empty
                    End If

                    If Dr("Ds_LoteSefaz") IsNot DBNull.Value Then
                        .DsLoteSefaz = CStr(Dr("Ds_LoteSefaz"))
                    Else
                        .DsLoteSefaz = String.Empty
                    End If

                    If Dr("Ds_MotivoRejeicao") IsNot DBNull.Value Then
                        .DsMotivoRejeicao = CStr(Dr("Ds_MotivoRejeicao"))
                    Else
                        .DsMotivoRejeicao = String.Empty
                    End If

                    If Dr("Ds_ProtocoloCancelamento") IsNot DBNull.Value Then
                        .DsProtocoloCancelamento = CStr(Dr("Ds_ProtocoloCancelamento"))
                    Else
                        .DsProtocoloCancelamento = String.Empty
                    End If

                    If Dr("Ds_ProtocoloNfe") IsNot DBNull.Value Then
                        .DsProtocoloNfe = CStr(Dr("Ds_ProtocoloNfe"))
                    Else
                        .DsProtocoloNfe = String.Empty
                    End If

                    If Dr("Dt_Emissao") IsNot DBNull.Value Then
                        ' A NULL emission date becomes Nothing, which for a Date is its minimum
                        ' value. Callers have to compare against that value rather than test for a
                        ' null.
                        .dtEmissao = CDate(Dr("Dt_Emissao"))
                    Else
                        .dtEmissao = Nothing
                    End If

                    If Dr("Dt_Saida") IsNot DBNull.Value Then
                        .DtSaida = CDate(Dr("Dt_Saida"))
                    Else
                        .DtSaida = Nothing
                    End If

                    If Dr("Dt_Vencimento") IsNot DBNull.Value Then
                        .DtVencimento = CDate(Dr("Dt_Vencimento"))
                    Else
                        .DtVencimento = Nothing
                    End If

                    If Dr("Fl_FatUnicoCupom") IsNot DBNull.Value Then
                        ' CBool maps any nonzero numeric value to True and zero to False. A NULL
                        ' is treated the same as False.
                        .FlFatUnicoCupom = CBool(Dr("Fl_FatUnicoCupom"))
                    Else
                        .FlFatUnicoCupom = False
                    End If

                    If Dr("Fl_FatVariosCupons") IsNot DBNull.Value Then
                        .FlFatVariosCupons = CBool(Dr("Fl_FatVariosCupons"))
                    Else
                        .FlFatVariosCupons = False
                    End If

                    If Dr("Fl_NfServicosDeCupom") IsNot DBNull.Value Then
                        .FlNfServicosDeCupom = CBool(Dr("Fl_NfServicosDeCupom"))
                    Else
                        .FlNfServicosDeCupom = False
                    End If

                    If Dr("Hr_Emissao") IsNot DBNull.Value Then
                        ' The emission time is kept as the raw string from the column, separate
                        ' from the Dt_Emissao date, and is not parsed.
                        .HrEmissao = CStr(Dr("Hr_Emissao"))
                    Else
                        .HrEmissao = String.Empty
                    End If

                    If Dr("Ic_Cancelada") IsNot DBNull.Value Then
                        .IcCancelada = CBool(Dr("Ic_Cancelada"))
                    Else
                        .IcCancelada = False
                    End If

                    If Dr("Ic_Concluido") IsNot DBNull.Value Then
                        .IcConcluido = CBool(Dr("Ic_Concluido"))
                    Else
                        .IcConcluido = False
                    End If

                    If Dr("Ic_DestacadoIcmsST") IsNot DBNull.Value Then
                        ' This flag-named column is read as an integer, not a Boolean, so values
                        ' other than 0 and 1 are preserved. Its text form arrives separately in
                        ' Ds_DestacadoIcmsST further down.
                        .IcDestacadoIcmsST = CInt(Dr("Ic_DestacadoIcmsST"))
                    Else
                        .IcDestacadoIcmsST = 0
                    End If

                    If Dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(Dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If Dr("Nm_IdCliente") IsNot DBNull.Value Then
                        .NmIdCliente = CStr(Dr("Nm_IdCliente"))
                    Else
                        .NmIdCliente = String.Empty
                    End If

                    If Dr("Nm_Observacao") IsNot DBNull.Value Then
                        .NmObservacao = CStr(Dr("Nm_Observacao"))
                    Else
                        .NmObservacao = String.Empty
                    End If

                    If Dr("No_ChecksumPAF") IsNot DBNull.Value Then
                        ' A NULL here becomes 0, which cannot be told apart from a stored 0.
                        .NoChecksumPAF = CInt(Dr("No_ChecksumPAF"))
                    Else
                        .NoChecksumPAF = 0
                    End If

                    If Dr("No_CupomFinal") IsNot DBNull.Value Then
                        .NoCupomFinal = CInt(Dr("No_CupomFinal"))
                    Else
                        .NoCupomFinal = 0
                    End If

                    If Dr("No_Km") IsNot DBNull.Value Then
                        .NoKm = CInt(Dr("No_Km"))
                    Else
                        .NoKm = 0
                    End If

                    If Dr("No_Nota") IsNot DBNull.Value Then
                        .NoNota = CInt(Dr("No_Nota"))
                    Else
                        .NoNota = 0
                    End If

                    If Dr("No_StatusNFe") IsNot DBNull.Value Then
                        ' A NULL status becomes 0 on the object, while the NoStatusNFe filter uses
                        ' -1 as its default. A 0 read back here may therefore mean either a stored
                        ' 0 or no status at all.
                        .NoStatusNFe = CInt(Dr("No_StatusNFe"))
                    Else
                        .NoStatusNFe = 0
                    End If

                    If Dr("Tx_Iss") IsNot DBNull.Value Then
                        ' CDec keeps the column's decimal precision, and a NULL rate becomes
                        ' Decimal.Zero.
                        .TxIss = CDec(Dr("Tx_Iss"))
                    Else
                        .TxIss = Decimal.Zero
                    End If

                    If Dr("Vl_Acrescimo") IsNot DBNull.Value Then
                        .VlAcrescimo = CDec(Dr("Vl_Acrescimo"))
                    Else
                        .VlAcrescimo = Decimal.Zero
                    End If

                    If Dr("Vl_BasCalIcms") IsNot DBNull.Value Then
                        .VlBasCalIcms = CDec(Dr("Vl_BasCalIcms"))
                    Else
                        .VlBasCalIcms = Decimal.Zero
                    End If

                    If Dr("Vl_BasCalIcmsST") IsNot DBNull.Value Then
                        .VlBasCalIcmsST = CDec(Dr("Vl_BasCalIcmsST"))
                    Else
                        .VlBasCalIcmsST = Decimal.Zero
                    End If

                    If Dr("Vl_BasCalIss") IsNot DBNull.Value Then
                        .VlBasCalIss = CDec(Dr("Vl_BasCalIss"))
                    Else
                        .VlBasCalIss = Decimal.Zero
                    End If

                    ' Both the previous ICMS ST base and its value at Vl_IcmsStAnterior are read
                    ' independently. Either one can be zero through a NULL while the other is set.
                    If Dr("Vl_BaseCalculoIcmsStAnterior") IsNot DBNull.Value Then
                        .VlBaseCalculoIcmsStAnterior = CDec(Dr("Vl_BaseCalculoIcmsStAnterior"))
                    Else
                        .VlBaseCalculoIcmsStAnterior = Decimal.Zero
                    End If

                    If Dr("Vl_Desconto") IsNot DBNull.Value Then
                        .VlDesconto = CDec(Dr("Vl_Desconto"))
                    Else
                        .VlDesconto = Decimal.Zero
                    End If

                    If Dr("Vl_Frete") IsNot DBNull.Value Then
                        .VlFrete = CDec(Dr("Vl_Frete"))
                    Else
                        .VlFrete = Decimal.Zero
                    End If

                    If Dr("Vl_Icms") IsNot DBNull.Value Then
                        .VlIcms = CDec(Dr("Vl_Icms"))
                    Else
                        .VlIcms = Decimal.Zero
                    End If

                    If Dr("Vl_IcmsST") IsNot DBNull.Value Then
                        .VlIcmsST = CDec(Dr("Vl_IcmsST"))
                    Else
                        .VlIcmsST = Decimal.Zero
                    End If

                    If Dr("Vl_IcmsStAnterior") IsNot DBNull.Value Then
                        .VlIcmsStAnterior = CDec(Dr("Vl_IcmsStAnterior"))
                    Else
                        .VlIcmsStAnterior = Decimal.Zero
                    End If

                    If Dr("Vl_IPI") IsNot DBNull.Value Then
                        .VlIPI = CDec(Dr("Vl_IPI"))
                    Else
                        .VlIPI = Decimal.Zero
                    End If

                    If Dr("Vl_Isentas") IsNot DBNull.Value Then
                        .VlIsentas = CDec(Dr("Vl_Isentas"))
                    Else
                        .VlIsentas = Decimal.Zero
                    End If

                    If Dr("Vl_Iss") IsNot DBNull.Value Then
                        .VlIss = CDec(Dr("Vl_Iss"))
                    Else
                        .VlIss = Decimal.Zero
                    End If

                    If Dr("Vl_IssRetido") IsNot DBNull.Value Then
                        .VlIssRetido = CDec(Dr("Vl_IssRetido"))
                    Else
                        .VlIssRetido = Decimal.Zero
                    End If

                    If Dr("Vl_OutrasDespesas") IsNot DBNull.Value Then
                        .VlOutrasDespesas = CDec(Dr("Vl_OutrasDespesas"))
                    Else
                        .VlOutrasDespesas = Decimal.Zero
                    End If

                    If Dr("Vl_Seguro") IsNot DBNull.Value Then
                        .VlSeguro = CDec(Dr("Vl_Seguro"))
                    Else
                        .VlSeguro = Decimal.Zero
                    End If

                    If Dr("Vl_SubTrib") IsNot DBNull.Value Then
                        .VlSubTrib = CDec(Dr("Vl_SubTrib"))
                    Else
                        .VlSubTrib = Decimal.Zero
                    End If

                    ' Vl_Total and Vl_TotalLiquido are copied as stored, and no total is
                    ' recomputed here from the other value columns.
                    If Dr("Vl_Total") IsNot DBNull.Value Then
                        .VlTotal = CDec(Dr("Vl_Total"))
                    Else
                        .VlTotal = Decimal.Zero
                    End If

                    If Dr("Vl_TotalLiquido") IsNot DBNull.Value Then
                        .VlTotalLiquido = CDec(Dr("Vl_TotalLiquido"))
                    Else
                        .VlTotalLiquido = Decimal.Zero
                    End If

                    If Dr("Vl_TotProd") IsNot DBNull.Value Then
                        .VlTotProd = CDec(Dr("Vl_TotProd"))
                    Else
                        .VlTotProd = Decimal.Zero
                    End If

                    If Dr("Vl_TotSer") IsNot DBNull.Value Then
                        .VlTotSer = CDec(Dr("Vl_TotSer"))
                    Else
                        .VlTotSer = Decimal.Zero
                    End If

                    ' From this column on, several fields carry descriptive text such as
                    ' Ds_Operacao, Ds_StatusNFe and Ds_TipoNF. They appear alongside the numeric
                    ' codes read earlier, and each is simply copied as stored.
                    If Dr("Ds_Operacao") IsNot DBNull.Value Then
                        .DsOperacao = CStr(Dr("Ds_Operacao"))
                    Else
                        .DsOperacao = String.Empty
                    End If
                    If Dr("Ds_DestacadoIcmsST") IsNot DBNull.Value Then
                        .DsDestacadoIcmsST = CStr(Dr("Ds_DestacadoIcmsST"))
                    Else
                        .DsDestacadoIcmsST = String.Empty
                    End If
                    If Dr("Ds_StatusNFe") IsNot DBNull.Value Then
                        .DsStatusNFe = CStr(Dr("Ds_StatusNFe"))
                    Else
                        .DsStatusNFe = String.Empty
                    End If
                    If Dr("Ds_Abertura") IsNot DBNull.Value Then
                        .DsAbertura = CStr(Dr("Ds_Abertura"))
                    Else
                        .DsAbertura = String.Empty
                    End If
                    If Dr("No_Sequencial") IsNot DBNull.Value Then
                        ' Although prefixed like the numeric fields, No_Sequencial is read as a
                        ' String.
                        .NoSequencial = CStr(Dr("No_Sequencial"))
                    Else
                        .NoSequencial = String.Empty
                    End If
                    If Dr("Nm_Pessoa") IsNot DBNull.Value Then
                        .NmPessoa = CStr(Dr("Nm_Pessoa"))
                    Else
                        .NmPessoa = String.Empty
                    End If
                    ' The CGC/CPF value is read as text with CStr. If the column is textual, no
                    ' numeric conversion strips leading zeros.
                    If Dr("Cd_CgcCpf") IsNot DBNull.Value Then
                        .CdCgcCpf = CStr(Dr("Cd_CgcCpf"))
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If Dr("Cd_IEstRg") IsNot DBNull.Value Then
                        .CdIEstRg = CStr(Dr("Cd_IEstRg"))
                    Else
                        .CdIEstRg = String.Empty
                    End If
                    ' Like the other dates, a NULL transmission limit becomes the Date minimum
                    ' value rather than a null.
                    If Dr("Dt_LimiteTransmissaoNf") IsNot DBNull.Value Then
                        .DtLimiteTransmissaoNf = CDate(Dr("Dt_LimiteTransmissaoNf"))
                    Else
                        .DtLimiteTransmissaoNf = Nothing
                    End If
                    If Dr("Dt_Faturamento") IsNot DBNull.Value Then
                        .DtFaturamento = CDate(Dr("Dt_Faturamento"))
                    Else
                        .DtFaturamento = Nothing
                    End If
                    If Dr("Ds_SerieComputador") IsNot DBNull.Value Then
                        .DsSerieComputador = CStr(Dr("Ds_SerieComputador"))
                    Else
                        .DsSerieComputador = String.Empty
                    End If
                    If Dr("Cd_CaixaOrigem") IsNot DBNull.Value Then
                        .CdCaixaOrigem = CInt(Dr("Cd_CaixaOrigem"))
                    Else
                        .CdCaixaOrigem = 0
                    End If
                    If Dr("Ic_FazerEntrega") IsNot DBNull.Value Then
                        ' This column is read as a Boolean with CBool, while the filter with the
                        ' same name is an Int32 whose default is -1.
                        .IcFazerEntrega = CBool(Dr("Ic_FazerEntrega"))
                    Else
                        .IcFazerEntrega = False
                    End If
                    If Dr("No_AndamentoEntrega") IsNot DBNull.Value Then
                        .NoAndamentoEntrega = CInt(Dr("No_AndamentoEntrega"))
                    Else
                        .NoAndamentoEntrega = 0
                    End If
                    If Dr("Nm_Transportador") IsNot DBNull.Value Then
                        .NmTransportador = CStr(Dr("Nm_Transportador"))
                    Else
                        .NmTransportador = String.Empty
                    End If
                    If Dr("Nm_Bairro") IsNot DBNull.Value Then
                        .NmBairro = CStr(Dr("Nm_Bairro"))
                    Else
                        .NmBairro = String.Empty
                    End If
                    If Dr("No_SenhaChamadaCliente") IsNot DBNull.Value Then
                        ' A NULL caller ticket number becomes 0.
                        .NoSenhaChamadaCliente = CInt(Dr("No_SenhaChamadaCliente"))
                    Else
                        .NoSenhaChamadaCliente = 0
                    End If
                    If Dr("Vl_Entrega") IsNot DBNull.Value Then
                        .VlEntrega = CDec(Dr("Vl_Entrega"))
                    Else
                        .VlEntrega = Decimal.Zero
                    End If
                    If Dr("Tx_Desconto") IsNot DBNull.Value Then
                        .TxDesconto = CDec(Dr("Tx_Desconto"))
                    Else
                        .TxDesconto = Decimal.Zero
                    End If
                    If Dr("Ic_ParaViagem") IsNot DBNull.Value Then
                        .IcParaViagem = CBool(Dr("Ic_ParaViagem"))
                    Else
                        .IcParaViagem = False
                    End If
                    If Dr("No_TipoPessoa") IsNot DBNull.Value Then
                        .NoTipoPessoa = CInt(Dr("No_TipoPessoa"))
                    Else
                        .NoTipoPessoa = 0
                    End If
                    If Dr("Ds_XML") IsNot DBNull.Value Then
                        ' DirectCast requires the column to arrive as a Byte array, and a text or
                        ' other non-binary value throws an InvalidCastException. A NULL leaves
                        ' DsXML as Nothing rather than an empty array, so callers must check for
                        ' Nothing before using it.
                        .DsXML = DirectCast(Dr("Ds_XML"), Byte())
                    Else
                        .DsXML = Nothing
                    End If
                    If Dr("Ic_Faturado") IsNot DBNull.Value Then
                        .IcFaturado = CBool(Dr("Ic_Faturado"))
                    Else
                        .IcFaturado = False
                    End If
                    If Dr("Ds_MesAnoReferencia") IsNot DBNull.Value Then
                        .DsMesAnoReferencia = CStr(Dr("Ds_MesAnoReferencia"))
                    Else
                        .DsMesAnoReferencia = String.Empty
                    End If
                    If Dr("Dt_EfetuadoFaturamento") IsNot DBNull.Value Then
                        ' Dt_EfetuadoFaturamento and Dt_Faturamento are separate columns, and each
                        ' falls back to the Date minimum value independently.
                        .DtEfetuadoFaturamento = CDate(Dr("Dt_EfetuadoFaturamento"))
                    Else
                        .DtEfetuadoFaturamento = Nothing
                    End If
                    If Dr("No_KmAnterior") IsNot DBNull.Value Then
                        .NoKmAnterior = CInt(Dr("No_KmAnterior"))
                    Else
                        .NoKmAnterior = 0
                    End If
                    ' The kilometre-per-litre average and the kilometres driven are read as stored
                    ' and are not derived here from No_Km and No_KmAnterior.
                    If Dr("Qt_MediaKmPorLitro") IsNot DBNull.Value Then
                        .QtMediaKmPorLitro = CDec(Dr("Qt_MediaKmPorLitro"))
                    Else
                        .QtMediaKmPorLitro = Decimal.Zero
                    End If
                    If Dr("Qt_KmRodado") IsNot DBNull.Value Then
                        .QtKmRodado = CDec(Dr("Qt_KmRodado"))
                    Else
                        .QtKmRodado = Decimal.Zero
                    End If
                    If Dr("No_Requisicao") IsNot DBNull.Value Then
                        .NoRequisicao = CInt(Dr("No_Requisicao"))
                    Else
                        .NoRequisicao = 0
                    End If
                    If Dr("Nm_Motorista") IsNot DBNull.Value Then
                        .NmMotorista = CStr(Dr("Nm_Motorista"))
                    Else
                        .NmMotorista = String.Empty
                    End If
                    If Dr("Ds_Pedido") IsNot DBNull.Value Then
                        .DsPedido = CStr(Dr("Ds_Pedido"))
                    Else
                        .DsPedido = String.Empty
                    End If
                    If Dr("Nm_Computador") IsNot DBNull.Value Then
                        .NmComputador = CStr(Dr("Nm_Computador"))
                    Else
                        .NmComputador = String.Empty
                    End If
                    If Dr("Nm_PessoaCaixa") IsNot DBNull.Value Then
                        .NmPessoaCaixa = CStr(Dr("Nm_PessoaCaixa"))
                    Else
                        .NmPessoaCaixa = String.Empty
                    End If
                    If Dr("Nm_ClienteVeiculo") IsNot DBNull.Value Then
                        .NmClienteVeiculo = CStr(Dr("Nm_ClienteVeiculo"))
                    Else
                        .NmClienteVeiculo = String.Empty
                    End If
                    If Dr("Ds_TipoNF") IsNot DBNull.Value Then
                        .DsTipoNF = CStr(Dr("Ds_TipoNF"))
                    Else
                        .DsTipoNF = String.Empty
                    End If
                    If Dr("Dt_VencimentoContaAReceber") IsNot DBNull.Value Then
                        .DtVencimentoContaAReceber = CDate(Dr("Dt_VencimentoContaAReceber"))
                    Else
                        .DtVencimentoContaAReceber = Nothing
                    End If
                    If Dr("Nm_PessoaVendedor") IsNot DBNull.Value Then
                        .NmPessoaVendedor = CStr(Dr("Nm_PessoaVendedor"))
                    Else
                        .NmPessoaVendedor = String.Empty
                    End If
                    If Dr("Dt_Abertura") IsNot DBNull.Value Then
                        .DtAbertura = CDate(Dr("Dt_Abertura"))
                    Else
                        .DtAbertura = Nothing
                    End If
                    If Dr("No_ModalidadeDoFrete") IsNot DBNull.Value Then
                        .NoModalidadeDoFrete = CInt(Dr("No_ModalidadeDoFrete"))
                    Else
                        .NoModalidadeDoFrete = 0
                    End If
                    If Dr("Ds_EspecieDoVolumeTransportado") IsNot DBNull.Value Then
                        .DsEspecieDoVolumeTransportado = CStr(Dr("Ds_EspecieDoVolumeTransportado"))
                    Else
                        .DsEspecieDoVolumeTransportado = String.Empty
                    End If
                    If Dr("Qt_VolumeTransportado") IsNot DBNull.Value Then
                        ' This is the only column widened with CLng, so values beyond the Int32
                        ' range that CInt would reject are accepted.
                        .QtVolumeTransportado = CLng(Dr("Qt_VolumeTransportado"))
                    Else
                        .QtVolumeTransportado = 0
                    End If
                    If Dr("Qt_PesoLiquido") IsNot DBNull.Value Then
                        .QtPesoLiquido = CDec(Dr("Qt_PesoLiquido"))
                    Else
                        .QtPesoLiquido = Decimal.Zero
                    End If
                    If Dr("Qt_PesoBruto") IsNot DBNull.Value Then
                        .QtPesoBruto = CDec(Dr("Qt_PesoBruto"))
                    Else
                        .QtPesoBruto = Decimal.Zero
                    End If
                    If Dr("Ds_ChaveDaNotaSubstituta") IsNot DBNull.Value Then
                        .DsChaveDaNotaSubstituta = CStr(Dr("Ds_ChaveDaNotaSubstituta"))
                    Else
                        .DsChaveDaNotaSubstituta = String.Empty
                    End If
                    If Dr("Cd_Destinatario") IsNot DBNull.Value Then
                        ' The recipient code is read independently of Cd_Pessoa above, so the two
                        ' can differ for the same row.
                        .CdDestinatario = CInt(Dr("Cd_Destinatario"))
                    Else
                        .CdDestinatario = 0
                    End If
                    If Dr("Qt_ItensNota") IsNot DBNull.Value Then
                        ' The item count is taken from the result set as given, and no items are
                        ' loaded or counted here.
                        .QtItensNota = CInt(Dr("Qt_ItensNota"))
                    Else
                        .QtItensNota = 0
                    End If
                    If Dr("No_AndamentoVenda") IsNot DBNull.Value Then
                        .NoAndamentoVenda = CInt(Dr("No_AndamentoVenda"))
                    Else
                        .NoAndamentoVenda = 0
                    End If
                    If Dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(Dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' An item is added only after every column has been mapped. If any conversion
                ' throws on a row, that row is not added, the exception leaves the loop and the
                ' rows already built are discarded with it.
                Ret.Add(myItem)
            End While

        Catch ex As Exception
            ' The exception is rethrown unchanged in type, so callers see the original failure,
            ' whether it is a permission refusal, a DAL error or a conversion error.
            Throw ex
        Finally
            ' Finally runs on success and on every exception path, closing the connection and,
            ' when one was obtained, the reader.
            BDados.FecharConexao()
            If Dr IsNot Nothing Then Dr.Close()
        End Try
        ' The list is reached only when no exception escaped. It holds one NotaSaidaBO per row
        ' read, in the order the reader returned them.
        Return Ret
    End Function

#End Region

End Class
