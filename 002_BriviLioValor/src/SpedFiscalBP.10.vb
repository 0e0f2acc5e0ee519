' Builds SPED fiscal Block C lines for ECF sales: C425 item summaries, C460 coupons each followed
' by their C470 items, and C490 analytical summaries. Each method gets a DAL from FabricaDeDados,
' reads rows from a DbDataReader and appends one pipe-delimited line per row to the shared
' StringBuilder. Every line appended also increments the class-level QtLinhasBlocoC and that
' register's own counter. C460 loads all rows into a list and closes its reader before writing
' lines and calling C470 for each coupon. C490 takes the day's total from the ECF summary map and
' puts the remainder on its last line; any failure is rethrown with a register-specific message.
Imports BriviLio.Valor.Comum
Imports System.Text
Imports Microsoft.VisualBasic
Imports BriviLio.Valor.Controlador
Imports FusionClass
Imports System.Data.Common
Imports System.Xml.XPath

Partial Public Class SpedFiscalBP


#Region "Eventos"

    '   Eventos

#End Region

#Region "Declarações"


#End Region

#Region "Metodos"

    ''' <summary>
    ''' Writes one C425 line per row returned for the given printer, day, reduction count, tax
    ''' situation and ICMS rate. PIS and COFINS are not read from the query; they are computed from
    ''' the taxable bases and the company's rates.
    ''' </summary>
    Private Sub _geraRegistroC425(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal NoImpressora As Integer, ByVal DtMovimento As Date, ByVal QtContReducoes As Integer, ByVal NoSitTributaria As String, ByVal TxIcms As Decimal)
        '     Resumo de itens do movimento
        Dim ISpedFiscalDAL As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()
        Dim drRegistroSpedC425 As System.Data.Common.DbDataReader = Nothing
        Try
            ' The query is also scoped to the user company in Contexto.CdPessoaUsuaria, and BDados
            ' is passed as the database handle.
            drRegistroSpedC425 = ISpedFiscalDAL._registroSpedC425(BDados, Contexto.CdPessoaUsuaria, QtContReducoes, DtMovimento, NoSitTributaria, NoImpressora, TxIcms)
            Dim LinhaArquivo As String
            While drRegistroSpedC425.Read()
                LinhaArquivo = String.Empty
                LinhaArquivo &= "|"
                LinhaArquivo &= "C425|"
                LinhaArquivo &= drRegistroSpedC425("CdProduto").ToString() & "|"
                ' Quantities use three decimals and amounts use two; the "#" positions add no
                ' padding, so 0.5 becomes "0.500".
                LinhaArquivo &= Format(drRegistroSpedC425("SomaDeQtUnidade"), "########0.000") & "|"
                LinhaArquivo &= drRegistroSpedC425("CdUnidade").ToString() & "|"
                LinhaArquivo &= Format(drRegistroSpedC425("VlVenda"), "########0.00") & "|"
                ' PIS is the taxable base times the company rate divided by 100, rounded to two
                ' places. For example, 1000.00 at a rate of 1.65 gives 16.50. COFINS on the next
                ' line follows the same rule with TxCofins.
                LinhaArquivo &= Format(Math.Round((drRegistroSpedC425("VlVendaTributadaPorPis") * Contexto.EmpresaUsuariaBO.TxPis) / 100, 2), "########0.00") & "|" ' VALOR COM BASE NA PORCENTAGEM DO IMPOSTO (PIS)
                LinhaArquivo &= Format(Math.Round((drRegistroSpedC425("VlVendaTributadaPorCofins") * Contexto.EmpresaUsuariaBO.TxCofins) / 100, 2), "########0.00") & "|" ' VALOR COM BASE NA PORCENTAGEM DO IMPOSTO (COFINS)

                ' Both counters go up only after a line has been fully built, so they stay equal
                ' to the number of C425 lines actually appended.
                QtLinhasBlocoC += 1
                QtRegistroC425 += 1
                ConteudoArquivoStringBuilder.AppendLine(LinhaArquivo)
            End While
        Catch Exception As System.Exception
            ' The movement date is inserted with no separator before the inner message.
            Throw New System.Exception("Houve erro ao gerar os registros C425 (Resumo de intens do movimento diário); " & DtMovimento & Exception.Message)
        Finally
            ' The Finally block closes the reader whether the loop ends normally or throws.
            If Not drRegistroSpedC425 Is Nothing Then
                drRegistroSpedC425.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Writes one C460 line per coupon for the printer, day and reduction count, and follows each
    ''' one immediately with that coupon's C470 item lines.
    ''' </summary>
    Private Sub _geraRegistroC460(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal QtContReducoes As Integer, ByVal DtMovimento As Date, ByVal NoImpressora As Integer)
        '     Cupons fiscais
        Dim ISpedFiscalDAL As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()
        Dim drRegistroSpedC460 As System.Data.Common.DbDataReader = Nothing
        ' Rows are copied into this list so the reader can be closed before any C470 query is
        ' opened for a coupon.
        Dim RegistroSpedC460List As New List(Of RegistroC460VO)
        Try
            '     Carrega os regiistros
            drRegistroSpedC460 = ISpedFiscalDAL._registroSpedC460(BDados, Contexto.CdPessoaUsuaria, QtContReducoes, DtMovimento, NoImpressora)
            While drRegistroSpedC460.Read()
                Dim RegistroSpedC460VO As New RegistroC460VO
                With RegistroSpedC460VO
                    ' DBNull columns become defaults: not excluded, coupon number 0, zero amounts
                    ' and empty document and name. The emission date gets Nothing.
                    If Not drRegistroSpedC460("IcExcluido") Is DBNull.Value Then
                        .IcExcluido = drRegistroSpedC460("IcExcluido")
                    Else
                        .IcExcluido = False
                    End If
                    If Not drRegistroSpedC460("NoCupomFiscal") Is DBNull.Value Then
                        .NoCupomFiscal = drRegistroSpedC460("NoCupomFiscal")
                    Else
                        .NoCupomFiscal = CInt(0)
                    End If
                    If Not drRegistroSpedC460("DtEmissao") Is DBNull.Value Then
                        .DtEmissao = drRegistroSpedC460("DtEmissao")
                    Else
                        .DtEmissao = Nothing
                    End If
                    If Not drRegistroSpedC460("VlVenda") Is DBNull.Value Then
                        .VlVenda = drRegistroSpedC460("VlVenda")
                    Else
                        .VlVenda = CDec(0)
                    End If
                    If Not drRegistroSpedC460("VlVendaTributadaPorPis") Is DBNull.Value Then
                        .VlVendaTributadaPorPis = drRegistroSpedC460("VlVendaTributadaPorPis")
                    Else
                        .VlVendaTributadaPorPis = CDec(0)
                    End If
                    If Not drRegistroSpedC460("VlVendaTributadaPorCofins") Is DBNull.Value Then
                        .VlVendaTributadaPorCofins = drRegistroSpedC460("VlVendaTributadaPorCofins")
                    Else
                        .VlVendaTributadaPorCofins = CDec(0)
                    End If
                    If Not drRegistroSpedC460("CdCgcCpf") Is DBNull.Value Then
                        .CdCgcCpf = drRegistroSpedC460("CdCgcCpf")
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If Not drRegistroSpedC460("NmPessoa") Is DBNull.Value Then
                        .NmPessoa = drRegistroSpedC460("NmPessoa")
                    Else
                        .NmPessoa = String.Empty
                    End If
                End With
                RegistroSpedC460List.Add(RegistroSpedC460VO)
            End While
            ' Closing here, before the loop that calls C470, means the per-coupon item readers
            ' never run while this reader is still open.
            If Not drRegistroSpedC460 Is Nothing Then
                drRegistroSpedC460.Close()
            End If

            '     Gera conteúdo do arquivo
            Dim LinhaArquivo As String
            For Each RegistroSpedC460VO In RegistroSpedC460List
                ' Reports progress to listeners once for each coupon, before its line is written.
                RaiseEvent AndamentoDetalheRegistro("Incluindo registro C460 - Nº: " & RegistroSpedC460VO.NoCupomFiscal.ToString())
                LinhaArquivo = String.Empty
                LinhaArquivo &= "|"
                LinhaArquivo &= "C460|"
                ' The model field is always "2D". The status field is "02" for an excluded coupon
                ' and "00" for any other.
                LinhaArquivo &= "2D|"
                If RegistroSpedC460VO.IcExcluido Then
                    LinhaArquivo &= "02|"
                Else
                    LinhaArquivo &= "00|"
                End If
                LinhaArquivo &= RegistroSpedC460VO.NoCupomFiscal.ToString() & "|"
                ' The emission date is written as day, month and four-digit year with no
                ' separators.
                LinhaArquivo &= Format(RegistroSpedC460VO.DtEmissao, "ddMMyyyy") & "|"
                LinhaArquivo &= Format(RegistroSpedC460VO.VlVenda, "########0.00") & "|"
                ' PIS and COFINS use the same base-times-rate-over-100 calculation as C425,
                ' rounded to two places.
                LinhaArquivo &= Format(Math.Round((RegistroSpedC460VO.VlVendaTributadaPorPis * Contexto.EmpresaUsuariaBO.TxPis) / 100, 2), "########0.00") & "|" ' VALOR COM BASE NA PORCENTAGEM DO IMPOSTO (PIS)
                LinhaArquivo &= Format(Math.Round((RegistroSpedC460VO.VlVendaTributadaPorCofins * Contexto.EmpresaUsuariaBO.TxCofins) / 100, 2), "########0.00") & "|" ' VALOR COM BASE NA PORCENTAGEM DO IMPOSTO (COFINS)
                LinhaArquivo &= ValidarCampo.RetirarMarcadores(RegistroSpedC460VO.CdCgcCpf).ToString() & "|"
                ' The customer name is cut to its first 60 characters and then trimmed, so
                ' trailing spaces at the cut are dropped.
                LinhaArquivo &= Trim(Mid(RegistroSpedC460VO.NmPessoa, 1, 60)) & "|"

                QtLinhasBlocoC += 1
                QtRegistroC460 += 1
                ' The C470 call comes right after this append, so each coupon's item lines follow
                ' its C460 line in the file.
                ConteudoArquivoStringBuilder.AppendLine(LinhaArquivo)

                '     Registro Filho - Itens do Cupom Fiscal
                _geraRegistroC470(ConteudoArquivoStringBuilder, RegistroSpedC460VO.NoCupomFiscal, RegistroSpedC460VO.DtEmissao, NoImpressora)

            Next

        Catch Exception As System.Exception
            Throw New System.Exception("Houve erro ao gerar os registros C460 (Cupons fiscais); " & Exception.Message)
        Finally
            If Not drRegistroSpedC460 Is Nothing Then
                drRegistroSpedC460.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Writes one C470 line per item of a single coupon, found by coupon number, emission date and
    ''' printer.
    ''' </summary>
    Private Sub _geraRegistroC470(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal NoCupomFiscal As Integer, ByVal DtEmissao As Date, ByVal NoImpressora As Integer)
        '     Itens de Cupom Fiscal
        Dim ISpedFiscalDAL As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()
        Dim drRegistroSpedC470 As System.Data.Common.DbDataReader = Nothing
        Try
            drRegistroSpedC470 = ISpedFiscalDAL._registroSpedC470(BDados, Contexto.CdPessoaUsuaria, NoCupomFiscal, DtEmissao, NoImpressora)
            Dim LinhaArquivo As String
            While drRegistroSpedC470.Read()
                ' Progress messages here show the product code, not the coupon number.
                RaiseEvent AndamentoDetalheRegistro("Incluindo registro C470 - Nº: " & drRegistroSpedC470("CdProduto").ToString())
                LinhaArquivo = String.Empty
                LinhaArquivo &= "|"
                LinhaArquivo &= "C470|"
                LinhaArquivo &= drRegistroSpedC470("CdProduto").ToString() & "|"
                LinhaArquivo &= Format(drRegistroSpedC470("QtUnidadeECF"), "########0.000") & "|" ' Qtde total dos produtos
                ' This adds an empty field between the quantity and the unit.
                LinhaArquivo &= "|"
                LinhaArquivo &= drRegistroSpedC470("CdUnidade").ToString() & "|"
                LinhaArquivo &= Format(drRegistroSpedC470("VlTotal"), "########0.00") & "|" ' Valor total dos produtos
                LinhaArquivo &= drRegistroSpedC470("NoSitTributaria").ToString() & "|"
                LinhaArquivo &= drRegistroSpedC470("CdCfop").ToString() & "|"
                ' The ICMS rate is formatted with at most three integer digits and two decimals,
                ' for example 18 becomes "18.00".
                LinhaArquivo &= Format(drRegistroSpedC470("TxIcms"), "##0.00") & "|" ' seria para trazer a última aliquota so produto
                ' Unlike C425 and C460, PIS and COFINS here are printed as read from the query,
                ' not computed from company rates.
                LinhaArquivo &= Format(drRegistroSpedC470("VlPis"), "########0.00") & "|"
                LinhaArquivo &= Format(drRegistroSpedC470("VlCofins"), "########0.00") & "|"

                QtLinhasBlocoC += 1
                QtRegistroC470 += 1
                ConteudoArquivoStringBuilder.AppendLine(LinhaArquivo)
            End While
        Catch Exception As System.Exception
            Throw New System.Exception("Houve erro ao gerar os registros C470 (Itens de cupom); " & Exception.Message)
        Finally
            If Not drRegistroSpedC470 Is Nothing Then
                drRegistroSpedC470.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Writes one C490 line per grouping of ICMS rate, tax situation and CFOP. The values are
    ''' scaled so that the sale-value column adds up to the day's net total from the ECF summary
    ''' map.
    ''' </summary>
    Private Sub _geraRegistroC490(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal QtContReducoes As Integer, ByVal DtMovimento As Date, ByVal NoImpressora As Integer)
        '     Resumo planos de contas
        Dim ISpedFiscalDAL As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()
        Dim drRegistroSpedC490 As System.Data.Common.DbDataReader = Nothing
        Dim RegistroSpedC490List As New List(Of RegistroC490VO)
        Try
            '     Carrega os regiistros
            drRegistroSpedC490 = ISpedFiscalDAL._registroSpedC490(BDados, Contexto.CdPessoaUsuaria, QtContReducoes, DtMovimento, NoImpressora)
            While drRegistroSpedC490.Read()
                Dim RegistroSpedC490VO As New RegistroC490VO
                With RegistroSpedC490VO

                    ' DBNull columns become zero.
                    If Not drRegistroSpedC490("TxIcms") Is DBNull.Value Then
                        .TxIcms = drRegistroSpedC490("TxIcms")
                    Else
                        .TxIcms = CDec(0)
                    End If
                    If Not drRegistroSpedC490("NoSitTributaria") Is DBNull.Value Then
                        .NoSitTributaria = drRegistroSpedC490("NoSitTributaria")
                    Else
                        .NoSitTributaria = CInt(0)
                    End If
                    If Not drRegistroSpedC490("CdCfop") Is DBNull.Value Then
                        .CdCfop = drRegistroSpedC490("CdCfop")
                    Else
                        .CdCfop = CInt(0)
                    End If
                    If Not drRegistroSpedC490("VlVenda") Is DBNull.Value Then
                        .VlVenda = drRegistroSpedC490("VlVenda")
                    Else
                        .VlVenda = CDec(0)
                    End If
                    If Not drRegistroSpedC490("VlBaseCalculoIcms") Is DBNull.Value Then
                        .VlBaseCalculoIcms = drRegistroSpedC490("VlBaseCalculoIcms")
                    Else
                        .VlBaseCalculoIcms = CDec(0)
                    End If
                    If Not drRegistroSpedC490("VlIcms") Is DBNull.Value Then
                        .VlIcms = drRegistroSpedC490("VlIcms")
                    Else
                        .VlIcms = CDec(0)
                    End If

                End With

                RegistroSpedC490List.Add(RegistroSpedC490VO)
            End While
            If Not drRegistroSpedC490 Is Nothing Then
                drRegistroSpedC490.Close()
            End If

            '   Obtém os Cancelamentos, Descontos e o Total final da venda a partir do mapa resumo do ECF,
            Dim MapaResumoECFBP As New MapaResumoECFBP(BDados, usuarioVO)
            ' The same date is passed as start and end, so the query covers the single movement
            ' day; only the first returned entry is used.
            Dim MapaResumoECFList As List(Of MapaResumoECFBO) = MapaResumoECFBP._consultar(Contexto.CdPessoaUsuaria, DtMovimento, DtMovimento, NoImpressora, QtContReducoes)
            Dim VlTotalVenda As Decimal = 0
            If Not MapaResumoECFList Is Nothing AndAlso MapaResumoECFList.Count > 0 Then
                With MapaResumoECFList.Item(0)
                    ' Net sale is the final grand total minus the initial grand total,
                    ' cancellations and discounts. For example, 15000.00 − 12000.00 − 50.00 −
                    ' 30.00 gives 2920.00. With no map entry, it stays 0.
                    VlTotalVenda = .VlGTotalFinal - .VlGTotalInicial - .VlCancelamentos - .VlDescontos
                End With
            End If

            '     Gera conteúdo do arquivo
            Dim VlTotalDestinadoARodape As Decimal = VlTotalVenda
            Dim LinhaArquivo As String
            Dim VlTxIcms As Decimal
            Dim VlVendaPorItem As Decimal
            Dim VlVendaPorReducaoZ As Decimal
            Dim QtItensPorZeroITemM As Integer
            ' The row whose position equals this count is the last one, and it receives whatever
            ' remains of the net total.
            Dim QtdRodape As Integer = RegistroSpedC490List.Count
            Dim nroItem As Integer = 1
            For Each RegistroSpedC490VO In RegistroSpedC490List
                VlTxIcms = RegistroSpedC490VO.TxIcms
                ' Only positive rates query the item and reduction-Z sales. QtItensPorZeroITemM is
                ' the Z value divided by the item value, converted with Convert.ToInt32, which
                ' rounds to the nearest whole number with ties going to even. For example, 300.00
                ' / 120.00 = 2.5 gives 2. A zero item value raises a division error, which the
                ' Catch block rethrows.
                If VlTxIcms > 0 Then
                    '   Carrega a soma da venda de itens ICMS em um valor inteiro (5, 7, 12, ...)
                    VlVendaPorItem = _ObterValorVendaNoItem(QtContReducoes, DtMovimento, NoImpressora, VlTxIcms)

                    '   "C490.Valorvenda" não pode ultrapassar o total da venda do dia - conforme ArquivoECF4.1_03set2007.pdf (página 12/14)
                    '   Porém, quando o cálculo da venda do movimento diário foi considerado calculando os 2 valores do VlVendaPorReducaoZ (zero e respectivo ICMS)
                    '   ela estoura o total da venda diária. Sendo assim, deve-se ver o total na tabela do ICMS a ser utilizado na sincronização.

                    VlVendaPorReducaoZ = _ObterValorVendaNaReducaoZ(QtContReducoes, DtMovimento, NoImpressora, VlTxIcms)

                    '   Quantidade dos itens
                    QtItensPorZeroITemM = Convert.ToInt32(VlVendaPorReducaoZ / VlVendaPorItem)
                End If

                '     Registro Pai - Resumo planos de contas
                LinhaArquivo = String.Empty
                LinhaArquivo &= "|"
                LinhaArquivo &= "C490|"
                ' The tax situation is left-padded to three digits, so 60 becomes "060".
                LinhaArquivo &= RegistroSpedC490VO.NoSitTributaria.ToString.PadLeft(3, "0"c) & "|"
                LinhaArquivo &= RegistroSpedC490VO.CdCfop.ToString() & "|"
                If VlTxIcms > 0 Then
                    LinhaArquivo &= Format(VlTxIcms, "##0.00") & "|"
                    ' The last row prints the remainder, not its own value. For example, with a
                    ' net total of 2920.00 and two rows where the first prints 100.00 × 2 =
                    ' 200.00, the last row prints 2720.00.
                    If nroItem = QtdRodape Then
                        LinhaArquivo &= Format(Math.Round(VlTotalDestinadoARodape, 2), "########0.00") & "|" ' soma total dos itens de agrupamento por C490.VlIcms
                    Else
                        LinhaArquivo &= Format(Math.Round(RegistroSpedC490VO.VlVenda * QtItensPorZeroITemM, 2), "########0.00") & "|" ' soma base de cálculo do item
                        ' The rounded amount is subtracted, which is the same figure just printed,
                        ' so the remainder matches the printed lines.
                        VlTotalDestinadoARodape -= Math.Round(RegistroSpedC490VO.VlVenda * QtItensPorZeroITemM, 2)
                    End If
                    ' The ICMS base is scaled by the same quantity, but the ICMS value on the next
                    ' line is printed unscaled.
                    LinhaArquivo &= Format(Math.Round(RegistroSpedC490VO.VlBaseCalculoIcms * QtItensPorZeroITemM, 2), "########0.00") & "|"
                    LinhaArquivo &= Format(RegistroSpedC490VO.VlIcms, "########0.00") & "|" '  soma total do valor de ICMS
                Else
                    ' For a zero rate, the rate field is "0" and the values are not scaled.
                    ' QtItensPorZeroITemM is not used in this branch, even if it still holds a
                    ' value from an earlier row.
                    LinhaArquivo &= "0|"
                    If nroItem = QtdRodape Then
                        LinhaArquivo &= Format(Math.Round(VlTotalDestinadoARodape, 2), "########0.00") & "|" ' soma total dos itens de agrupamento por C490.VlIcms
                    Else
                        LinhaArquivo &= Format(Math.Round(RegistroSpedC490VO.VlVenda, 2), "########0.00") & "|" ' Basendo diretamente pois não entendi como poderia dividir o VlTotalVenda
                        ' The unrounded value is subtracted, so any rounding difference ends up on
                        ' the last row.
                        VlTotalDestinadoARodape -= RegistroSpedC490VO.VlVenda
                    End If
                    LinhaArquivo &= Format(RegistroSpedC490VO.VlBaseCalculoIcms, "########0.00") & "|" '   conforme códico exemplo, enviado por email
                    LinhaArquivo &= Format(RegistroSpedC490VO.VlIcms, "########0.00") & "|" '   conforme códico exemplo, enviado por email
                End If
                ' This adds an empty trailing field after the ICMS value.
                LinhaArquivo &= "|"

                ' The counter starts at 1, so it equals QtdRodape exactly on the final row.
                nroItem += 1

                QtLinhasBlocoC += 1
                QtRegistroC490 += 1
                ConteudoArquivoStringBuilder.AppendLine(LinhaArquivo)
            Next

        Catch Exception As System.Exception
            ' Any error, including one from the map query or the helper calls, is rethrown with
            ' this message prefix.
            Throw New System.Exception("Houve erro ao gerar os registros C490 (Registro analítico do movimento diário); " & Exception.Message)
        Finally
            If Not drRegistroSpedC490 Is Nothing Then
                drRegistroSpedC490.Close()
            End If
        End Try
    End Sub

#End Region

End Class
