' Builds the item detail elements of an NF-e or NFC-e XML object model from a list of item models,
' and fills the invoice-wide ICMS totals group in the same pass. AddicionaItens reads header data
' that must already be set on the class member infNFe: the environment, the model, the state code,
' and the destination and issuer addresses. For each item it copies the product data and optional
' fuel data. It then picks one ICMS variant from the item's ICMS code, adds an IPI group for model
' 55, and picks PIS and COFINS variants from their CST strings. Item values go into running sums
' kept outside the method, and after the loop those sums become the two-decimal totals in
' Totais.ICMSTot, from which the invoice total is derived.
Namespace XML
    Partial Public Class TNFe


        ''' <summary>
        ''' Returns one detail element per entry of Item, in the same order, and replaces
        ''' Totais.ICMSTot as a side effect. Modelo and IcNaoGerarGrupoPartilhaICMSUFDestino only
        ''' affect ICMS code 60, and DsNaturaOparacao only affects ICMS code 90. The IPI decision
        ''' and fuel meter data take the model from infNFe.ide.mod and from each item's DsModeloNF,
        ''' not from Modelo. The method throws on an unknown ICMS CST for the 40-family codes, an
        ''' invalid IPI CST or values, and PIS or COFINS CSTs 1 to 3 whose values are missing.
        ''' </summary>
        Private Function AddicionaItens(ByRef Item As List(Of Model.NFIten), ByRef Totais As TNFeInfNFeTotal, ByVal DsCNPJOuCPFDestinario As String, ByVal Modelo As String, ByVal IcNaoGerarGrupoPartilhaICMSUFDestino As Boolean, ByVal DsNaturaOparacao As String) As TNFeInfNFeDet()
            ' A fresh ICMSTot drops any totals set earlier. Every field starts as "0.00". Most are
            ' overwritten after the loop, while vICMSDeson, vFCP, vFCPST, vFCPSTRet, vII,
            ' vIPIDevol and vTotTrib are set to "0.00" again at the end and never take item
            ' values.
            Totais.ICMSTot = New TNFeInfNFeTotalICMSTot
            Totais.ICMSTot.vBC = "0.00"
            Totais.ICMSTot.vICMS = "0.00"
            Totais.ICMSTot.vICMSDeson = "0.00"
            Totais.ICMSTot.vFCP = "0.00"
            Totais.ICMSTot.vBCST = "0.00"
            Totais.ICMSTot.vST = "0.00"
            Totais.ICMSTot.vFCPST = "0.00"
            Totais.ICMSTot.vFCPSTRet = "0.00"
            Totais.ICMSTot.vProd = "0.00"
            Totais.ICMSTot.vFrete = "0.00"
            Totais.ICMSTot.vSeg = "0.00"
            Totais.ICMSTot.vDesc = "0.00"
            Totais.ICMSTot.vII = "0.00"
            Totais.ICMSTot.vIPI = "0.00"
            Totais.ICMSTot.vIPIDevol = "0.00"
            Totais.ICMSTot.vPIS = "0.00"
            Totais.ICMSTot.vCOFINS = "0.00"
            Totais.ICMSTot.vOutro = "0.00"
            Totais.ICMSTot.vNF = "0.00"
            Totais.ICMSTot.vTotTrib = "0.00"


            ' VB array bounds are upper indexes, so Item.Count - 1 gives exactly Count slots. An
            ' empty list yields a zero-length array, the loop is skipped, and the totals are just
            ' the running sums as they stood on entry.
            Dim Det(Item.Count - 1) As TNFeInfNFeDet
            For i As Integer = 0 To Item.Count - 1
                Det(i) = New TNFeInfNFeDet
                ' The item number comes from the model's OrdemItem, not from the loop index, so
                ' numbering and uniqueness depend on the caller's values.
                Det(i).nItem = Item(i).OrdemItem.ToString
                Det(i).prod = New TNFeInfNFeDetProd
                Det(i).prod.cProd = Item(i).cProd


                ' If the cleaned EAN comes back as Nothing, it is replaced with an empty string so
                ' the element is still written, empty.
                Det(i).prod.cEAN = Util.TrataCaracters(Item(i).cEAN)
                If Det(i).prod.cEAN Is Nothing Then
                    Det(i).prod.cEAN = ""
                End If

                ' In environment "2", only the first item's description is replaced by the fixed
                ' homologation text. Every later item keeps its own cleaned description.
                If i = 0 Then
                    If infNFe.ide.tpAmb = "2" Then
                        Det(i).prod.xProd = "NOTA FISCAL EMITIDA EM AMBIENTE DE HOMOLOGACAO - SEM VALOR FISCAL"
                    Else
                        Det(i).prod.xProd = Util.TrataCaracters(Item(i).xProd)
                    End If
                Else
                    Det(i).prod.xProd = Util.TrataCaracters(Item(i).xProd)
                End If


                ' NCM and CEST pass through the same cleanup as the description, but unlike cEAN
                ' they get no Nothing fallback.
                Det(i).prod.NCM = Util.TrataCaracters(Item(i).NCM)
                Det(i).prod.CEST = Util.TrataCaracters(Item(i).CEST)

                ' Scale indicator and CFOP are copied as given, with no cleanup or check.
                Det(i).prod.indEscala = Item(i).indEscala
                Det(i).prod.CFOP = Item(i).CFOP
                Det(i).prod.uCom = Util.TrataCaracters(Item(i).uCom)

                ' Quantity uses the parameterless ToString, so it follows the current culture and
                ' keeps whatever decimals the value has, unlike the fixed formats used for money
                ' fields.
                Det(i).prod.qCom = Item(i).qCom.ToString()
                ' The unit price is rounded to ten decimals by formatting it and converting back.
                ' For example, 1.23456789012 becomes 1.2345678901.
                Det(i).prod.vUnCom = CDec(Item(i).vUnCom.ToString("#0.0000000000;(#0.0000000000)"))

                ' The product value is rounded to cents, so 19.987 becomes 19.99. The running
                ' total below uses this rounded value.
                Det(i).prod.vProd = CDec(Item(i).vProd.ToString("#0.00;(#0.00)"))

                ' The taxable unit block mirrors the commercial unit: EAN, unit, quantity and unit
                ' price are all copies, so a different taxable unit is never emitted here.
                Det(i).prod.cEANTrib = Det(i).prod.cEAN
                If Det(i).prod.cEANTrib Is Nothing Then
                    Det(i).prod.cEANTrib = ""
                End If
                Det(i).prod.uTrib = Det(i).prod.uCom
                Det(i).prod.qTrib = Det(i).prod.qCom
                Det(i).prod.vUnTrib = Det(i).prod.vUnCom

                ' A Nothing nullable compared with 0 is not True in VB, so a missing discount
                ' skips the If. A zero discount is also left off the line.
                If Not Item(i).xPed Is Nothing Then Det(i).prod.xPed = Util.TrataCaracters(Item(i).xPed)
                If Item(i).vDesc > 0 Then Det(i).prod.vDesc = Item(i).vDesc.Value.ToString("#0.00;(#0.00)")

                ' The total indicator is copied as given.
                Det(i).prod.indTot = Item(i).indTot

                ' Freight is written only when positive. Other charges are written whenever
                ' present, including zero.
                If Item(i).vFrete > 0 Then Det(i).prod.vFrete = Item(i).vFrete.ToString("#0.00;(#0.00)")
                If Item(i).vOutro IsNot Nothing Then Det(i).prod.vOutro = Item(i).vOutro.Value.ToString("#0.00;(#0.00)")

                ' When cProdANP has text, the product's choice items hold a single fuel element.
                ' It is fetched back by DirectCast so its fields can be filled.
                If Not String.IsNullOrEmpty(Item(i).cProdANP) OrElse Not String.IsNullOrWhiteSpace(Item(i).cProdANP) Then
                    Det(i).prod.Items = New Object() {New TNFeInfNFeDetProdComb()}
                    Dim Combustivel As TNFeInfNFeDetProdComb = DirectCast(Det(i).prod.Items(0), TNFeInfNFeDetProdComb)
                    Combustivel.cProdANP = Item(i).cProdANP
                    Combustivel.descANP = Item(i).descANP
                    ' In VB, Nothing compares equal to String.Empty, so both a Nothing and an
                    ' empty destination document take the issuer's state. Any other value reads
                    ' infNFe.dest.enderDest, which must then be set.
                    If DsCNPJOuCPFDestinario <> String.Empty Then
                        Combustivel.UFCons = infNFe.dest.enderDest.UF
                    Else
                        Combustivel.UFCons = infNFe.emit.enderEmit.UF
                    End If
                    ' The CIDE group is always present with zero quantity, rate and value.
                    Combustivel.CIDE = New TNFeInfNFeDetProdCombCIDE()
                    Combustivel.CIDE.qBCProd = "0.0000"
                    Combustivel.CIDE.vAliqProd = "0.0000"
                    Combustivel.CIDE.vCIDE = "0.00"

                    ' Meter readings are added only for an item whose own model field is "65" and
                    ' whose CdAbastecimento is positive. vEncIni and vEncFin are read with .Value,
                    ' so they must both be set in that case. They are written with three decimals,
                    ' so 12345.6789 becomes "12345.679".
                    If Item(i).CdAbastecimento > 0 AndAlso Item(i).DsModeloNF = "65" Then
                        Combustivel.encerrante = New TNFeInfNFeDetProdCombencerrante()
                        Combustivel.encerrante.nBico = CStr(Item(i).nBico)
                        Combustivel.encerrante.nBomba = CStr(Item(i).nBomba)
                        Combustivel.encerrante.nTanque = CStr(Item(i).nTanque)
                        Combustivel.encerrante.vEncIni = Item(i).vEncIni.Value.ToString("#0.000;(#0.000)")
                        Combustivel.encerrante.vEncFin = Item(i).vEncFin.Value.ToString("#0.000;(#0.000)")
                    End If
                End If

                ' Totals are accumulated from the raw item values, not from the rounded strings
                ' written to the line, and are rounded only once, after the loop. The product
                ' total is the exception and adds the rounded line value.
                SomaItens += CDec(Det(i).prod.vProd)
                ' Freight is summed for every item, including the zero values that were left off
                ' the line.
                SomaFrete += Item(i).vFrete
                ' The ICMS total adds vICMS for every item, whatever its ICMS code. When the item
                ' also has a positive Simples credit rate, the credit is taken off. The credit is
                ' vProd / 100 × rate, rounded to cents through formatting before it is subtracted.
                ' For example, vProd 150 at 1.25 gives 1.875, which subtracts 1.88.
                If Item(i).ICMSvICMS IsNot Nothing Then
                    SomavICMS += CDec(Item(i).ICMSvICMS)
                    If Not Item(i).AliquotaCreditoICMSSN Is Nothing AndAlso Item(i).AliquotaCreditoICMSSN > 0 Then
                        SomavICMS -= ((Item(i).vProd / 100) * Item(i).AliquotaCreditoICMSSN.Value).ToString("#0.00;(#0.00)")
                    End If
                End If
                ' These sums run for all ICMS codes alike. By contrast, vBC is only summed inside
                ' the Select for codes 0, 10, 20, 51, 70, 90 and 900 when a value is present.
                If Item(i).ICMSvBCST IsNot Nothing Then SomavBCST += CDec(Item(i).ICMSvBCST)
                If Item(i).ICMSvICMSST IsNot Nothing Then SomavICMSST += CDec(Item(i).ICMSvICMSST)
                If Not Item(i).vSeg Is Nothing Then SomavSeg += CDec(Item(i).vSeg)
                If Item(i).vDesc IsNot Nothing Then SomavDesc += CDec(Item(i).vDesc)
                If Item(i).IPIvIPI IsNot Nothing Then SomavIPI += CDec(Item(i).IPIvIPI)
                If Item(i).PISvPIS IsNot Nothing Then SomavPIS += CDec(Item(i).PISvPIS)
                If Item(i).COFINSvCOFINS IsNot Nothing Then SomavCOFINS += CDec(Item(i).COFINSvCOFINS)
                If Item(i).vOutro IsNot Nothing Then SomavOutro += CDec(Item(i).vOutro)

                ' The three interstate-sharing sums are kept even when the sharing group is not
                ' written to the line below, because that group depends only on
                ' ICMSUFDestvBCUFDest.
                If Item(i).ICMSUFDestvFCPUFDest IsNot Nothing Then SomavFCPUFDest += CDec(Item(i).ICMSUFDestvFCPUFDest)
                If Item(i).ICMSUFDestvICMSUFDest IsNot Nothing Then SomavICMSUFDest += CDec(Item(i).ICMSUFDestvICMSUFDest)
                If Item(i).ICMSUFDestvICMSUFRemet IsNot Nothing Then SomavICMSUFRemet += CDec(Item(i).ICMSUFDestvICMSUFRemet)

                ' IcmsItem has two slots. Slot 0 takes the ICMS group chosen below, and slot 1
                ' takes the IPI group for model 55. A code with no matching Case leaves slot 0 as
                ' Nothing, and any other model leaves slot 1 as Nothing.
                Det(i).imposto = New TNFeInfNFeDetImposto
                Dim IcmsItem(1) As Object
                ' The variant is chosen by ICMSCodigo, while some cases also read ICMSCST to set
                ' the CST. Cases 101 to 900, except 141 and 241, build Simples Nacional CSOSN
                ' groups.
                Select Case Item(i).ICMSCodigo
                    Case 0
                        ' Code 0: base, rate and value are each optional and fall back to "0.00".
                        ' Only a present base is added to SomavBC.
                        Dim Icms As New TNFeInfNFeDetImpostoICMSICMS00
                        Icms.CST = TNFeInfNFeDetImpostoICMSICMS00CST.Item00
                        Icms.modBC = TNFeInfNFeDetImpostoICMSICMS00ModBC.Item3
                        Icms.orig = CType(Item(i).ICMSorig, Torig)
                        Dim Lic As New TNFeInfNFeDetImpostoICMS()
                        Lic.Item = Icms
                        IcmsItem(0) = Lic
                        If Item(i).ICMSvBC IsNot Nothing Then
                            SomavBC += CDec(Item(i).ICMSvBC)
                            Icms.vBC = Item(i).ICMSvBC.Value.ToString("#0.00;(#0.00)")
                        Else
                            Icms.vBC = "0.00"
                        End If
                        If Item(i).ICMSpICMS IsNot Nothing Then
                            Icms.pICMS = Item(i).ICMSpICMS.Value.ToString("#0.00;(#0.00)")
                        Else
                            Icms.pICMS = "0.00"
                        End If
                        If Item(i).ICMSvICMS IsNot Nothing Then
                            Icms.vICMS = Item(i).ICMSvICMS.Value.ToString("#0.00;(#0.00)")
                        Else
                            Icms.vICMS = "0.00"
                        End If
                    Case 10 '10       ICMS 10
                        ' Code 10: own-ICMS and ST values are each optional with "0.00" fallbacks.
                        ' The base mode is fixed to value and the ST base mode to the listed-price
                        ' member.
                        Dim Icms As New TNFeInfNFeDetImpostoICMSICMS10
                        Icms.CST = TNFeInfNFeDetImpostoICMSICMS10CST.Item10
                        Icms.modBC = TNFeInfNFeDetImpostoICMSICMS10ModBC.Valor
                        If Item(i).ICMSvBC IsNot Nothing Then
                            SomavBC += CDec(Item(i).ICMSvBC)
                            Icms.vBC = Item(i).ICMSvBC.Value.ToString("#0.00;(#0.00)")
                        Else
                            Icms.vBC = "0.00"
                        End If
                        If Item(i).ICMSpICMS IsNot Nothing Then
                            Icms.pICMS = Item(i).ICMSpICMS.Value.ToString("#0.00;(#0.00)")
                        Else
                            Icms.pICMS = "0.00"
                        End If
                        If Item(i).ICMSvBCST IsNot Nothing Then
                            Icms.vBCST = Item(i).ICMSvBCST.Value.ToString("#0.00;(#0.00)")
                        Else
                            Icms.vBCST = "0.00"
                        End If

                        If Item(i).ICMSpICMSST IsNot Nothing Then
                            Icms.pICMSST = Item(i).ICMSpICMSST.Value.ToString("#0.00;(#0.00)")
                        Else
                            Icms.pICMSST = "0.00"
                        End If

                        If Item(i).ICMSvICMSST IsNot Nothing Then
                            Icms.vICMSST = Item(i).ICMSvICMSST.Value.ToString("#0.00;(#0.00)")
                        Else
                            Icms.vICMSST = "0.00"
                        End If

                        If Item(i).ICMSvICMS IsNot Nothing Then
                            Icms.vICMS = Item(i).ICMSvICMS.Value.ToString("#0.00;(#0.00)")
                        Else
                            Icms.vICMS = "0.00"
                        End If
                        Icms.modBCST = TNFeInfNFeDetImpostoICMSICMS10ModBCST.PrecoTabelado
                        If Icms.modBCST = "0" Then
                            Icms.modBCST = "0.00"
                        End If
                        Icms.orig = CType(Item(i).ICMSorig, Torig)
                        Dim Lic As New TNFeInfNFeDetImpostoICMS()
                        Lic.Item = Icms
                        IcmsItem(0) = Lic
                    Case 20 '20       ICMS 20
                        ' Code 20: pRedBC, vBC, pICMS and vICMS are read with .Value and must be
                        ' present, or InvalidOperationException is thrown. Only the relief value
                        ' is optional.
                        Dim Icms As New TNFeInfNFeDetImpostoICMSICMS20
                        Icms.orig = CType(Item(i).ICMSorig, Torig)
                        Icms.CST = TNFeInfNFeDetImpostoICMSICMS20CST.Item20
                        Icms.modBC = TNFeInfNFeDetImpostoICMSICMS20ModBC.Item3
                        Icms.pRedBC = Item(i).ICMSpRedBC.Value.ToString("#0.00;(#0.00)")
                        Icms.vBC = Item(i).ICMSvBC.Value.ToString("#0.00;(#0.00)")
                        If Not Item(i).ICMSvBC Is Nothing Then SomavBC += CDec(Item(i).ICMSvBC)
                        Icms.pICMS = Item(i).ICMSpICMS.Value.ToString("#0.00;(#0.00)")
                        Icms.vICMS = Item(i).ICMSvICMS.Value.ToString("#0.00;(#0.00)")
                        If Item(i).ICMSvICMSDeson IsNot Nothing Then Icms.vICMSDeson = Item(i).ICMSvICMSDeson.Value.ToString("#0.00;(#0.00)")
                        Dim Lic As New TNFeInfNFeDetImpostoICMS()
                        Lic.Item = Icms
                        IcmsItem(0) = Lic
                    Case 30 '30 ICMS 30
                        ' Code 30: the three ST values must be present. When a relief reason is
                        ' given, vICMSDeson must be present too, and it is written with four
                        ' decimals.
                        Dim Icms As New TNFeInfNFeDetImpostoICMSICMS30
                        Icms.orig = CType(Item(i).ICMSorig, Torig)
                        Icms.CST = TNFeInfNFeDetImpostoICMSICMS30CST.Item30
                        Icms.modBCST = TNFeInfNFeDetImpostoICMSICMS30ModBCST.PrecoTabelado
                        Icms.vBCST = Item(i).ICMSvBCST.Value.ToString("#0.00;(#0.00)")
                        Icms.pICMSST = Item(i).ICMSpICMSST.Value.ToString("#0.00;(#0.00)")
                        Icms.vICMSST = Item(i).ICMSvICMSST.Value.ToString("#0.00;(#0.00)")
                        If Item(i).ICMSmotDesICMS IsNot Nothing Then
                            Icms.motDesICMS = CStr(Item(i).ICMSmotDesICMS)
                            Icms.vICMSDeson = Item(i).ICMSvICMSDeson.Value.ToString("#0.0000;(#0.0000)")
                        End If
                        Dim Lic As New TNFeInfNFeDetImpostoICMS()
                        Lic.Item = Icms
                        IcmsItem(0) = Lic
                    Case 40 '40       ICMS 40
                        ' Codes 40, 41 and 50 share one element type. The CST is taken from
                        ' ICMSCST, which must be 40, 41 or 50. Any other value throws, so
                        ' ICMSCodigo and ICMSCST have to agree.
                        Dim Icms As New TNFeInfNFeDetImpostoICMSICMS40
                        If Item(i).ICMSCST = 40 Then
                            Icms.CST = TNFeInfNFeDetImpostoICMSICMS40CST.Item40
                        ElseIf Item(i).ICMSCST = 41 Then
                            Icms.CST = TNFeInfNFeDetImpostoICMSICMS40CST.Item41
                        ElseIf Item(i).ICMSCST = 50 Then
                            Icms.CST = TNFeInfNFeDetImpostoICMSICMS40CST.Item50
                        Else
                            Throw New Exception("CST desconhecido para o enquadramento do ICMS.")
                        End If
                        Icms.orig = CType(Item(i).ICMSorig, Torig)
                        Dim Lic As New TNFeInfNFeDetImpostoICMS()
                        If Item(i).ICMSmotDesICMS IsNot Nothing Then
                            Lic.Item = Icms.motDesICMS
                            Icms.motDesICMS = CStr(Item(i).ICMSmotDesICMS)
                            Icms.vICMSDeson = Item(i).ICMSvICMSDeson.Value.ToString("#0.0000;(#0.0000)")
                        End If
                        Lic.Item = Icms
                        IcmsItem(0) = Lic
                    Case 41 '41       ICMS 41
                        ' Same mapping as code 40. No relief reason or value is written for this
                        ' code.
                        Dim Icms As New TNFeInfNFeDetImpostoICMSICMS40
                        If Item(i).ICMSCST = 40 Then
                            Icms.CST = TNFeInfNFeDetImpostoICMSICMS40CST.Item40
                        ElseIf Item(i).ICMSCST = 41 Then
                            Icms.CST = TNFeInfNFeDetImpostoICMSICMS40CST.Item41
                        ElseIf Item(i).ICMSCST = 50 Then
                            Icms.CST = TNFeInfNFeDetImpostoICMSICMS40CST.Item50
                        Else
                            Throw New Exception("CST desconhecido para o enquadramento do ICMS.")
                        End If
                        Icms.orig = CType(Item(i).ICMSorig, Torig)
                        Dim Lic As New TNFeInfNFeDetImpostoICMS()
                        Lic.Item = Icms
                        IcmsItem(0) = Lic
                    Case 141
                        ' Code 141 accepts ICMSCST 141 and writes it as CST 41. ICMSCST 40 or 50
                        ' still map to their own CSTs.
                        Dim Icms As New TNFeInfNFeDetImpostoICMSICMS40
                        If Item(i).ICMSCST = 40 Then
                            Icms.CST = TNFeInfNFeDetImpostoICMSICMS40CST.Item40
                        ElseIf Item(i).ICMSCST = 141 Then
                            Icms.CST = TNFeInfNFeDetImpostoICMSICMS40CST.Item41
                        ElseIf Item(i).ICMSCST = 50 Then
                            Icms.CST = TNFeInfNFeDetImpostoICMSICMS40CST.Item50
                        Else
                            Throw New Exception("CST desconhecido para o enquadramento do ICMS.")
                        End If
                        Icms.orig = CType(Item(i).ICMSorig, Torig)
                        Dim Lic As New TNFeInfNFeDetImpostoICMS()
                        Lic.Item = Icms
                        IcmsItem(0) = Lic
                    Case 241
                        ' Code 241 mirrors code 141: ICMSCST 241 is written as CST 41.
                        Dim Icms As New TNFeInfNFeDetImpostoICMSICMS40
                        If Item(i).ICMSCST = 40 Then
                            Icms.CST = TNFeInfNFeDetImpostoICMSICMS40CST.Item40
                        ElseIf Item(i).ICMSCST = 241 Then
                            Icms.CST = TNFeInfNFeDetImpostoICMSICMS40CST.Item41
                        ElseIf Item(i).ICMSCST = 50 Then
                            Icms.CST = TNFeInfNFeDetImpostoICMSICMS40CST.Item50
                        Else
                            Throw New Exception("CST desconhecido para o enquadramento do ICMS.")
                        End If
                        Icms.orig = CType(Item(i).ICMSorig, Torig)
                        Dim Lic As New TNFeInfNFeDetImpostoICMS()
                        Lic.Item = Icms
                        IcmsItem(0) = Lic
                    Case 50 '50       ICMS 40
                        ' Code 50 uses the same element and CST mapping as code 40, without relief
                        ' fields.
                        Dim Icms As New TNFeInfNFeDetImpostoICMSICMS40
                        If Item(i).ICMSCST = 40 Then
                            Icms.CST = TNFeInfNFeDetImpostoICMSICMS40CST.Item40
                        ElseIf Item(i).ICMSCST = 41 Then
                            Icms.CST = TNFeInfNFeDetImpostoICMSICMS40CST.Item41
                        ElseIf Item(i).ICMSCST = 50 Then
                            Icms.CST = TNFeInfNFeDetImpostoICMSICMS40CST.Item50
                        Else
                            Throw New Exception("CST desconhecido para o enquadramento do ICMS.")
                        End If
                        Icms.orig = CType(Item(i).ICMSorig, Torig)
                        Dim Lic As New TNFeInfNFeDetImpostoICMS()
                        Lic.Item = Icms
                        IcmsItem(0) = Lic
                    Case 51 '51       ICMS 51
                        ' Code 51: pRedBC, vBC, pICMS and vICMS are required through .Value. A
                        ' present base is summed.
                        Dim Icms As New TNFeInfNFeDetImpostoICMSICMS51
                        Icms.orig = CType(Item(i).ICMSorig, Torig)
                        Icms.CST = TNFeInfNFeDetImpostoICMSICMS51CST.Item51
                        Icms.modBC = TNFeInfNFeDetImpostoICMSICMS51ModBC.Item3
                        Icms.pRedBC = Item(i).ICMSpRedBC.Value.ToString("#0.00;(#0.00)")
                        Icms.vBC = Item(i).ICMSvBC.Value.ToString("#0.00;(#0.00)")
                        If Item(i).ICMSvBC IsNot Nothing Then
                            SomavBC += CDec(Item(i).ICMSvBC)
                        End If
                        Icms.pICMS = Item(i).ICMSpICMS.Value.ToString("#0.00;(#0.00)")
                        Icms.vICMS = Item(i).ICMSvICMS.Value.ToString("#0.00;(#0.00)")
                        Dim Lic As New TNFeInfNFeDetImpostoICMS()
                        Lic.Item = Icms
                        IcmsItem(0) = Lic
                    Case 60 '60
                        ' Code 60 has two forms. The ST-transfer element is used only when the
                        ' flag is set and the model is "55". All its retained and destination
                        ' values are zero, and the FCP-ST retained fields are left out when the
                        ' state code is 53.
                        If IcNaoGerarGrupoPartilhaICMSUFDestino AndAlso Modelo = "55" Then
                            Dim Icms As New TNFeInfNFeDetImpostoICMSICMSST
                            Icms.orig = CType(Item(i).ICMSorig, Torig)
                            Icms.CST = TNFeInfNFeDetImpostoICMSICMSSTCST.Item60
                            Icms.vBCSTRet = "0.00"
                            Icms.pST = "0.00"
                            Icms.vICMSSubstituto = "0.00"
                            Icms.vICMSSTRet = "0.00"
                            If Not infNFe.ide.cUF = 53 Then
                                Icms.vBCFCPSTRet = "0.00"
                                Icms.pFCPSTRet = "0.00"
                                Icms.vFCPSTRet = "0.00"
                            End If

                            Icms.vBCSTDest = "0.00"
                            Icms.vICMSSTDest = "0.00"
                            Dim Lic As New TNFeInfNFeDetImpostoICMS()
                            Lic.Item = Icms
                            IcmsItem(0) = Lic
                            If Modelo = "65" Then
                                Throw New Exception("Erro ao enviar a nota ")
                            End If
                        Else
                            ' The plain code 60 element: model "65" writes only the retained ST
                            ' value, model "55" adds the substitute and FCP-ST fields, and any
                            ' other model writes just vBCSTRet and pST as zero.
                            Dim Icms As New TNFeInfNFeDetImpostoICMSICMS60
                            Icms.orig = CType(Item(i).ICMSorig, Torig)
                            Icms.CST = TNFeInfNFeDetImpostoICMSICMS60CST.Item60
                            Icms.vBCSTRet = "0.00"
                            Icms.pST = "0.00"
                            If Modelo = "65" Then
                                Icms.vICMSSTRet = "0.00"
                            ElseIf Modelo = "55" Then
                                Icms.vICMSSubstituto = "0.00"
                                Icms.vICMSSTRet = "0.00"
                                Icms.vBCFCPSTRet = "0.00"
                                Icms.pFCPSTRet = "0.00"
                                Icms.vFCPSTRet = "0.00"
                            End If
                            Dim Lic As New TNFeInfNFeDetImpostoICMS()
                            Lic.Item = Icms
                            IcmsItem(0) = Lic
                        End If
                    Case 70 '70       ICMS 70
                        ' Code 70: vBC, pICMS, vICMS, vBCST, pICMSST and vICMSST are required
                        ' through .Value. The base reduction is always "0.00", while the ST margin
                        ' and ST reduction are optional.
                        Dim Icms As New TNFeInfNFeDetImpostoICMSICMS70
                        Icms.orig = CType(Item(i).ICMSorig, Torig)
                        Icms.CST = TNFeInfNFeDetImpostoICMSICMS70CST.Item70
                        Icms.modBC = TNFeInfNFeDetImpostoICMSICMS70ModBC.Item3
                        Icms.vBC = Item(i).ICMSvBC.Value.ToString("#0.00;(#0.00)")
                        If Item(i).ICMSvBC IsNot Nothing Then SomavBC += CDec(Item(i).ICMSvBC)
                        Icms.pRedBC = "0.00"
                        Icms.pICMS = Item(i).ICMSpICMS.Value.ToString("#0.00;(#0.00)")
                        Icms.vICMS = Item(i).ICMSvICMS.Value.ToString("#0.00;(#0.00)")
                        Icms.modBCST = TNFeInfNFeDetImpostoICMSICMS70ModBCST.Item4

                        If Item(i).ICMSpMVAST IsNot Nothing Then
                            Icms.pMVAST = Item(i).ICMSpMVAST.Value.ToString("#0.00;(#0.00)")
                        End If
                        If Item(i).ICMSpRedBCST IsNot Nothing Then
                            Icms.pRedBCST = Item(i).ICMSpRedBCST.Value.ToString("#0.00;(#0.00)")
                        End If
                        Icms.vBCST = Item(i).ICMSvBCST.Value.ToString("#0.00;(#0.00)")

                        Icms.pICMSST = Item(i).ICMSpICMSST.Value.ToString("#0.00;(#0.00)")
                        Icms.vICMSST = Item(i).ICMSvICMSST.Value.ToString("#0.00;(#0.00)")
                        Dim Lic As New TNFeInfNFeDetImpostoICMS()
                        Lic.Item = Icms
                        IcmsItem(0) = Lic
                    Case 90 '90       ICMS 90
                        ' Code 90: rates and reductions use four decimals and values use two. A
                        ' missing base leaves vBC unset. Other missing values become "0.00".
                        Dim Icms As New TNFeInfNFeDetImpostoICMSICMS90
                        Icms.orig = CType(Item(i).ICMSorig, Torig)
                        Icms.CST = TNFeInfNFeDetImpostoICMSICMS90CST.Item90
                        Icms.modBC = TNFeInfNFeDetImpostoICMSICMS90ModBC.Item3
                        If Item(i).ICMSvBC IsNot Nothing Then
                            Icms.vBC = Item(i).ICMSvBC.Value.ToString("#0.00;(#0.00)")
                            SomavBC += CDec(Item(i).ICMSvBC)
                        Else
                            If Item(i).ICMSvBC IsNot Nothing Then Icms.vBC = "0.00"
                        End If
                        If Item(i).ICMSpRedBC IsNot Nothing Then
                            Icms.pRedBC = Item(i).ICMSpRedBC.Value.ToString("#0.0000;(#0.0000)")
                        Else
                            Icms.pRedBC = "0.00"
                        End If

                        If Item(i).ICMSpICMS IsNot Nothing Then
                            Icms.pICMS = Item(i).ICMSpICMS.Value.ToString("#0.0000;(#0.0000)")
                        Else
                            Icms.pICMS = "0.00"
                        End If
                        If Item(i).ICMSvICMS IsNot Nothing Then
                            Icms.vICMS = Item(i).ICMSvICMS.Value.ToString("#0.00;(#0.00)")
                        Else
                            Icms.vICMS = "0.00"
                        End If
                        Icms.modBCST = TNFeInfNFeDetImpostoICMSICMS90ModBCST.Item5
                        ' For the two named quantitative ST restitution or complement natures,
                        ' pMVAST is left unset. Every other nature writes it, as "0.00" when
                        ' missing.
                        If DsNaturaOparacao = "RESTITUICAO DE ICMS ST ASPECTO QUANTITATIVO" OrElse DsNaturaOparacao = "COMPLEMENTO DE ICMS ST ASPECTO QUANTITATIVO" Then

                        Else
                            If Item(i).ICMSpMVAST IsNot Nothing Then
                                Icms.pMVAST = Item(i).ICMSpMVAST.Value.ToString("#0.0000;(#0.0000)")
                            Else
                                Icms.pMVAST = "0.00"
                            End If
                        End If

                        If Item(i).ICMSpRedBCST IsNot Nothing Then
                            Icms.pRedBCST = Item(i).ICMSpRedBCST.Value.ToString("#0.0000;(#0.0000)")
                        Else
                            Icms.pRedBCST = "0.00"
                        End If
                        If Item(i).ICMSvBCST IsNot Nothing Then
                            Icms.vBCST = Item(i).ICMSvBCST.Value.ToString("#0.00;(#0.00)")
                        Else
                            Icms.vBCST = "0.00"
                        End If
                        If Item(i).ICMSpICMSST IsNot Nothing Then
                            Icms.pICMSST = Item(i).ICMSpICMSST.Value.ToString("#0.0000;(#0.0000)")
                        Else
                            Icms.pICMSST = "0.00"
                        End If
                        If Item(i).ICMSvICMSST IsNot Nothing Then
                            Icms.vICMSST = Item(i).ICMSvICMSST.Value.ToString("#0.00;(#0.00)")
                        Else
                            Icms.vICMSST = "0.00"
                        End If

                        ' A relief reason requires vICMSDeson, which is written with four
                        ' decimals.
                        If Item(i).ICMSmotDesICMS IsNot Nothing Then
                            Icms.motDesICMS = CStr(Item(i).ICMSmotDesICMS)
                            Icms.vICMSDeson = Item(i).ICMSvICMSDeson.Value.ToString("#0.0000;(#0.0000)")
                        End If

                        Dim Lic As New TNFeInfNFeDetImpostoICMS()
                        Lic.Item = Icms
                        IcmsItem(0) = Lic
                    Case 101 'Tributado pelo simples nacional
                        If Item(i).AliquotaCreditoICMSSN Is Nothing Then Throw New Exception("Aliquota de credito de ICMS obrigatoria para ICMSSN101")
                        ' Code 101 requires the credit rate. The credit is the raw vProd / 100 ×
                        ' rate: vProd 200 at 2.5 gives "5.00". This matches the amount subtracted
                        ' from the ICMS sum only when vICMS is present.
                        Dim Icms101 As New TNFeInfNFeDetImpostoICMSICMSSN101()
                        Icms101.CSOSN = TNFeInfNFeDetImpostoICMSICMSSN101CSOSN.Item101
                        Icms101.orig = CType(Item(i).ICMSorig, Torig)
                        Icms101.pCredSN = Item(i).AliquotaCreditoICMSSN.Value.ToString("#0.00;(#0.00)")
                        Icms101.vCredICMSSN = ((Item(i).vProd / 100) * Item(i).AliquotaCreditoICMSSN.Value).ToString("#0.00;(#0.00)")
                        Dim Lic As New TNFeInfNFeDetImpostoICMS()
                        Lic.Item = Icms101
                        IcmsItem(0) = Lic
                    Case 102 'Tributado pelo simples nacional
                        ' Codes 102, 103, 300 and 400 all use the 102 element. The CSOSN is
                        ' ICMSCST as text, so ICMSCST must hold the code itself.
                        Dim Icms102 As New TNFeInfNFeDetImpostoICMSICMSSN102()
                        Icms102.CSOSN = CStr(Item(i).ICMSCST)
                        Icms102.orig = CType(Item(i).ICMSorig, Torig)
                        Dim Lic As New TNFeInfNFeDetImpostoICMS()
                        Lic.Item = Icms102
                        IcmsItem(0) = Lic
                    Case 103 'Tributado pelo simples nacional
                        Dim Icms102 As New TNFeInfNFeDetImpostoICMSICMSSN102()
                        Icms102.CSOSN = CStr(Item(i).ICMSCST)
                        Icms102.orig = CType(Item(i).ICMSorig, Torig)
                        Dim Lic As New TNFeInfNFeDetImpostoICMS()
                        Lic.Item = Icms102
                        IcmsItem(0) = Lic
                    Case 202 'Tributado pelo simples nacional
                        ' Code 202 takes its ST rate and value from the ordinary ICMS fields, not
                        ' the ST fields, and always writes a zero ST base.
                        Dim Icms As New TNFeInfNFeDetImpostoICMSICMSSN202
                        Icms.orig = CType(Item(i).ICMSorig, Torig)
                        Icms.CSOSN = TNFeInfNFeDetImpostoICMSICMSSN202CSOSN.Item202
                        Icms.modBCST = TNFeInfNFeDetImpostoICMSICMSSN202ModBCST.Item0
                        Icms.vBCST = "0.00"
                        If Not Item(i).ICMSpICMS Is Nothing Then
                            Icms.pICMSST = Item(i).ICMSpICMS.Value.ToString("#0.0000;(#0.0000)")
                        Else
                            Icms.pICMSST = "0.00"
                        End If

                        If Not Item(i).ICMSvICMS Is Nothing Then
                            Icms.vICMSST = Item(i).ICMSvICMS.Value.ToString("#0.00;(#0.00)")
                        Else
                            Icms.vICMSST = "0.00"
                        End If

                        Dim Lic As New TNFeInfNFeDetImpostoICMS()
                        Lic.Item = Icms
                        IcmsItem(0) = Lic
                    Case 300 'Tributado pelo simples nacional
                        Dim Icms102 As New TNFeInfNFeDetImpostoICMSICMSSN102()
                        Icms102.CSOSN = CStr(Item(i).ICMSCST)
                        Icms102.orig = CType(Item(i).ICMSorig, Torig)
                        Dim Lic As New TNFeInfNFeDetImpostoICMS()
                        Lic.Item = Icms102
                        IcmsItem(0) = Lic
                    Case 400 'Tributado pelo simples nacional
                        Dim Icms102 As New TNFeInfNFeDetImpostoICMSICMSSN102()
                        Icms102.CSOSN = CStr(Item(i).ICMSCST)
                        Icms102.orig = CType(Item(i).ICMSorig, Torig)
                        Dim Lic As New TNFeInfNFeDetImpostoICMS()
                        Lic.Item = Icms102
                        IcmsItem(0) = Lic
                    Case 500 'Tributado pelo simples nacional
                        ' Code 500: pST and the substitute value come from the ordinary ICMS rate
                        ' and value. The retained base and retained ST are always zero.
                        Dim Icms500 As New TNFeInfNFeDetImpostoICMSICMSSN500
                        Icms500.CSOSN = TNFeInfNFeDetImpostoICMSICMSSN500CSOSN.Item500
                        Icms500.orig = CType(Item(i).ICMSorig, Torig)
                        Icms500.vBCSTRet = "0.00"

                        If Item(i).ICMSpICMS IsNot Nothing Then
                            Icms500.pST = Item(i).ICMSpICMS.Value.ToString("#0.0000;(#0.0000)")
                        Else
                            Icms500.pST = "0.00"
                        End If

                        If Not Item(i).ICMSvICMS Is Nothing Then
                            Icms500.vICMSSubstituto = Item(i).ICMSvICMS.Value.ToString("#0.00;(#0.00)")
                        Else
                            Icms500.vICMSSubstituto = "0.00"
                        End If

                        Icms500.vICMSSTRet = "0.00"

                        Dim Lic As New TNFeInfNFeDetImpostoICMS()
                        Lic.Item = Icms500
                        IcmsItem(0) = Lic
                    Case 900 'Tributado pelo simples nacional
                        ' Code 900: every value is optional and left unset when missing. Only a
                        ' present base is added to SomavBC.
                        Dim Icms900 As New TNFeInfNFeDetImpostoICMSICMSSN900
                        Icms900.CSOSN = TNFeInfNFeDetImpostoICMSICMSSN900CSOSN.Item900
                        Icms900.orig = CType(Item(i).ICMSorig, Torig)
                        Icms900.modBC = TNFeInfNFeDetImpostoICMSICMSSN900ModBC.Item3
                        If Item(i).ICMSvBC IsNot Nothing Then
                            Icms900.vBC = Item(i).ICMSvBC.Value.ToString("#0.00;(#0.00)")
                            SomavBC += CDec(Item(i).ICMSvBC)
                        End If
                        If Item(i).ICMSpICMS IsNot Nothing Then
                            Icms900.pICMS = Item(i).ICMSpICMS.Value.ToString("#0.00;(#0.00)")
                        End If
                        If Item(i).ICMSvICMS IsNot Nothing Then
                            Icms900.vICMS = Item(i).ICMSvICMS.Value.ToString("#0.00;(#0.00)")
                        End If

                        Icms900.modBCST = TNFeInfNFeDetImpostoICMSICMSSN900ModBCST.Item5
                        If Item(i).ICMSpMVAST IsNot Nothing Then
                            Icms900.pMVAST = Item(i).ICMSpMVAST.Value.ToString("#0.00;(#0.00)")
                        End If

                        If Item(i).ICMSpRedBCST IsNot Nothing Then
                            Icms900.pRedBCST = Item(i).ICMSpRedBCST.Value.ToString("#0.00;(#0.00)")
                        End If

                        If Item(i).ICMSvBCST IsNot Nothing Then
                            Icms900.vBCST = Item(i).ICMSvBCST.Value.ToString("#0.00;(#0.00)")
                        End If

                        If Item(i).ICMSpICMSST IsNot Nothing Then
                            Icms900.pICMSST = Item(i).ICMSpICMSST.Value.ToString("#0.00;(#0.00)")
                        End If

                        If Item(i).ICMSvICMSST IsNot Nothing Then
                            Icms900.vICMSST = Item(i).ICMSvICMSST.Value.ToString("#0.00;(#0.00)")
                        End If

                        Dim Lic As New TNFeInfNFeDetImpostoICMS()
                        Lic.Item = Icms900
                        IcmsItem(0) = Lic

                End Select

                ' IPI is built from the model in infNFe.ide, not from the Modelo parameter. The
                ' optional IPI identifiers are set only when non-empty, and the seal quantity only
                ' when positive.
                If infNFe.ide.mod = "55" Then
                    Dim Ipi As New TIpi()
                    If Not String.IsNullOrEmpty(Item(i).IPIclEnq) Then
                        Ipi.clEnq = Item(i).IPIclEnq
                    End If
                    If Not String.IsNullOrEmpty(Item(i).IPICNPJProd) Then
                        Ipi.CNPJProd = Item(i).IPICNPJProd
                    End If
                    If Not String.IsNullOrEmpty(Item(i).IPIcSelo) Then
                        Ipi.cSelo = Item(i).IPIcSelo
                    End If
                    If Item(i).IPIqSelo > 0 Then
                        Ipi.qSelo = Item(i).IPIqSelo.ToString()
                    End If
                    ' The framing code is always written, converted with CStr.
                    Ipi.cEnq = CStr(Item(i).IPIcEnq)

                    ' The IPI CST is matched as a two-digit string, so "0" instead of "00" falls
                    ' to Case Else and throws.
                    Select Case Item(i).IPICST
                        Case "00", "10", "49", "50", "99"
                            'IPI Trib
                            Dim IpiTrib As New TIpiIPITrib
                            IpiTrib.CST = Item(i).IPICST
                            If Item(i).IPIvIPI IsNot Nothing Then
                                IpiTrib.vIPI = Item(i).IPIvIPI.Value.ToString("#0.00;(#0.00)")
                            End If
                            ' Both choice arrays have two slots that are filled in parallel, with
                            ' element names matching the values. The percentage form needs vBC and
                            ' pIPI with no positive unit quantity or unit value. Otherwise both
                            ' unit fields must be present, for example qUnid 10 and vUnid 0.5 give
                            ' "10.0000" and "0.5000". If neither form fits, it throws.
                            IpiTrib.ItemsElementName = New ItemsChoiceType(1) {}
                            IpiTrib.Items = New String(1) {}
                            If Item(i).IPIvBC IsNot Nothing AndAlso _
                               Item(i).IPIpIPI IsNot Nothing AndAlso _
                             (Item(i).IPIqUnid Is Nothing OrElse Item(i).IPIqUnid <= 0) AndAlso _
                             (Item(i).IPIvUnid Is Nothing OrElse Item(i).IPIvUnid <= 0) Then
                                IpiTrib.ItemsElementName(0) = ItemsChoiceType.vBC
                                IpiTrib.Items(0) = Item(i).IPIvBC.Value.ToString("#0.00;(#0.00)")
                                IpiTrib.ItemsElementName(1) = ItemsChoiceType.pIPI
                                IpiTrib.Items(1) = Item(i).IPIpIPI.Value.ToString("#0.00;(#0.00)")
                            ElseIf Item(i).IPIqUnid IsNot Nothing AndAlso Item(i).IPIvUnid IsNot Nothing Then
                                IpiTrib.ItemsElementName(0) = ItemsChoiceType.qUnid
                                IpiTrib.Items(0) = Item(i).IPIqUnid.Value.ToString("#0.0000;(#0.0000)")
                                IpiTrib.ItemsElementName(1) = ItemsChoiceType.vUnid
                                IpiTrib.Items(1) = Item(i).IPIvUnid.Value.ToString("#0.0000;(#0.0000)")
                            Else
                                Throw New Exception("IPI Inválido")
                            End If

                            Ipi.Item = IpiTrib
                        Case "01", "02", "03", "04", "51", "52", "53", "54", "55"
                            'IPI NT
                            Dim IpiNT As New TIpiIPINT()
                            IpiNT.CST = Item(i).IPICST
                            Ipi.Item = IpiNT
                        Case Else
                            Throw New Exception("CST do IPI inválido")
                    End Select

                    IcmsItem(1) = Ipi
                End If

                ' Slot order matters: the ICMS group goes first, then IPI.
                Det(i).imposto.Items = IcmsItem

                Det(i).imposto.PIS = New TNFeInfNFeDetImpostoPIS()
                ' PIS CSTs are compared as one-digit strings for 1 to 9. A value such as "01"
                ' matches none of these branches and reaches the other-operations branch, where it
                ' becomes CST 99.
                If (Item(i).PISCST = "1") OrElse (Item(i).PISCST = "2") Then
                    ' CSTs 1 and 2 need rate, base and value, or they throw. CST 1 maps to 01 and
                    ' CST 2 to 02.
                    If (Not Item(i).PISpPIS Is Nothing) And (Not Item(i).PISvBC Is Nothing) And (Not Item(i).PISvPIS Is Nothing) Then
                        Dim Pis As New TNFeInfNFeDetImpostoPISPISAliq()
                        If Item(i).PISCST = "1" Then
                            Pis.CST = TNFeInfNFeDetImpostoPISPISAliqCST.Item01
                        ElseIf Item(i).PISCST = "2" Then
                            Pis.CST = TNFeInfNFeDetImpostoPISPISAliqCST.Item02
                        End If
                        Pis.pPIS = Item(i).PISpPIS.Value.ToString("#0.00;(#0.00)")
                        Pis.vBC = Item(i).PISvBC.Value.ToString("#0.00;(#0.00)")
                        Pis.vPIS = Item(i).PISvPIS.Value.ToString("#0.00;(#0.00)")
                        Det(i).imposto.PIS.Item = Pis
                    Else
                        Throw New Exception("PIS inválido (sem preenchimento de valores)")
                    End If
                ElseIf (Item(i).PISCST = "3") Then
                    ' CST 3 is the quantity form. The base quantity and the rate per unit use four
                    ' decimals, and all three values are required.
                    If (Not Item(i).PISqBCProd Is Nothing) And (Not Item(i).PISvAliqProd Is Nothing) And (Not Item(i).PISvPIS Is Nothing) Then
                        Dim Pis3 As New TNFeInfNFeDetImpostoPISPISQtde()
                        Pis3.CST = TNFeInfNFeDetImpostoPISPISQtdeCST.Item03
                        Pis3.qBCProd = Item(i).PISqBCProd.Value.ToString("#0.0000;(#0.0000)")
                        Pis3.vAliqProd = Item(i).PISvAliqProd.Value.ToString("#0.0000;(#0.0000)")
                        Pis3.vPIS = Item(i).PISvPIS.Value.ToString("#0.00;(#0.00)")

                        Det(i).imposto.PIS.Item = Pis3
                    Else
                        Throw New Exception("PIS inválido (sem preenchimento de valores)")
                    End If
                ElseIf (Item(i).PISCST = "4") OrElse (Item(i).PISCST = "5") OrElse (Item(i).PISCST = "6") OrElse (Item(i).PISCST = "7") OrElse (Item(i).PISCST = "8") OrElse (Item(i).PISCST = "9") Then
                    ' CSTs 4 to 9 are non-taxed and carry only the CST.
                    Dim Pis5 As New TNFeInfNFeDetImpostoPISPISNT()
                    If Item(i).PISCST = "4" Then
                        Pis5.CST = TNFeInfNFeDetImpostoPISPISNTCST.Item04
                    ElseIf Item(i).PISCST = "5" Then
                        Pis5.CST = TNFeInfNFeDetImpostoPISPISNTCST.Item05
                    ElseIf Item(i).PISCST = "6" Then
                        Pis5.CST = TNFeInfNFeDetImpostoPISPISNTCST.Item06
                    ElseIf Item(i).PISCST = "7" Then
                        Pis5.CST = TNFeInfNFeDetImpostoPISPISNTCST.Item07
                    ElseIf Item(i).PISCST = "8" Then
                        Pis5.CST = TNFeInfNFeDetImpostoPISPISNTCST.Item08
                    ElseIf Item(i).PISCST = "9" Then
                        Pis5.CST = TNFeInfNFeDetImpostoPISPISNTCST.Item09
                    End If

                    Det(i).imposto.PIS.Item = Pis5
                Else

                    ' Every other CST, including empty or unknown strings, gets the
                    ' other-operations element. A code that is not listed becomes 99.
                    Dim Pis99 As New TNFeInfNFeDetImpostoPISPISOutr()
                    If Item(i).PISCST = "49" Then
                        Pis99.CST = TNFeInfNFeDetImpostoPISPISOutrCST.Item49
                    ElseIf Item(i).PISCST = "50" Then
                        Pis99.CST = TNFeInfNFeDetImpostoPISPISOutrCST.Item50
                    ElseIf Item(i).PISCST = "51" Then
                        Pis99.CST = TNFeInfNFeDetImpostoPISPISOutrCST.Item51
                    ElseIf Item(i).PISCST = "52" Then
                        Pis99.CST = TNFeInfNFeDetImpostoPISPISOutrCST.Item52
                    ElseIf Item(i).PISCST = "53" Then
                        Pis99.CST = TNFeInfNFeDetImpostoPISPISOutrCST.Item53
                    ElseIf Item(i).PISCST = "54" Then
                        Pis99.CST = TNFeInfNFeDetImpostoPISPISOutrCST.Item54
                    ElseIf Item(i).PISCST = "55" Then
                        Pis99.CST = TNFeInfNFeDetImpostoPISPISOutrCST.Item55
                    ElseIf Item(i).PISCST = "56" Then
                        Pis99.CST = TNFeInfNFeDetImpostoPISPISOutrCST.Item56
                    ElseIf Item(i).PISCST = "60" Then
                        Pis99.CST = TNFeInfNFeDetImpostoPISPISOutrCST.Item60
                    ElseIf Item(i).PISCST = "61" Then
                        Pis99.CST = TNFeInfNFeDetImpostoPISPISOutrCST.Item61
                    ElseIf Item(i).PISCST = "62" Then
                        Pis99.CST = TNFeInfNFeDetImpostoPISPISOutrCST.Item62
                    ElseIf Item(i).PISCST = "63" Then
                        Pis99.CST = TNFeInfNFeDetImpostoPISPISOutrCST.Item63
                    ElseIf Item(i).PISCST = "64" Then
                        Pis99.CST = TNFeInfNFeDetImpostoPISPISOutrCST.Item64
                    ElseIf Item(i).PISCST = "65" Then
                        Pis99.CST = TNFeInfNFeDetImpostoPISPISOutrCST.Item65
                    ElseIf Item(i).PISCST = "66" Then
                        Pis99.CST = TNFeInfNFeDetImpostoPISPISOutrCST.Item66
                    ElseIf Item(i).PISCST = "67" Then
                        Pis99.CST = TNFeInfNFeDetImpostoPISPISOutrCST.Item67
                    ElseIf Item(i).PISCST = "70" Then
                        Pis99.CST = TNFeInfNFeDetImpostoPISPISOutrCST.Item70
                    ElseIf Item(i).PISCST = "71" Then
                        Pis99.CST = TNFeInfNFeDetImpostoPISPISOutrCST.Item71
                    ElseIf Item(i).PISCST = "72" Then
                        Pis99.CST = TNFeInfNFeDetImpostoPISPISOutrCST.Item72
                    ElseIf Item(i).PISCST = "73" Then
                        Pis99.CST = TNFeInfNFeDetImpostoPISPISOutrCST.Item73
                    ElseIf Item(i).PISCST = "74" Then
                        Pis99.CST = TNFeInfNFeDetImpostoPISPISOutrCST.Item74
                    ElseIf Item(i).PISCST = "75" Then
                        Pis99.CST = TNFeInfNFeDetImpostoPISPISOutrCST.Item75
                    ElseIf Item(i).PISCST = "98" Then
                        Pis99.CST = TNFeInfNFeDetImpostoPISPISOutrCST.Item98
                    ElseIf Item(i).PISCST = "99" Then
                        Pis99.CST = TNFeInfNFeDetImpostoPISPISOutrCST.Item99
                    Else
                        Pis99.CST = TNFeInfNFeDetImpostoPISPISOutrCST.Item99
                    End If

                    ' The other-operations element always uses the percentage pair, vBC then pPIS.
                    ' Any missing value is written as "0.00".
                    Dim ItemsPis(1) As String
                    Dim ItemsElementNamePis(1) As ItemsChoiceType1
                    ItemsElementNamePis(0) = ItemsChoiceType1.vBC
                    If Not Item(i).PISvBC Is Nothing Then
                        ItemsPis(0) = Item(i).PISvBC.Value.ToString("#0.00;(#0.00)")
                    Else
                        ItemsPis(0) = "0.00"
                    End If

                    ItemsElementNamePis(1) = ItemsChoiceType1.pPIS
                    If Not Item(i).PISpPIS Is Nothing Then
                        ItemsPis(1) = Item(i).PISpPIS.Value.ToString("#0.00;(#0.00)")
                    Else
                        ItemsPis(1) = "0.00"
                    End If

                    Pis99.Items = ItemsPis
                    Pis99.ItemsElementName = ItemsElementNamePis
                    If Not Item(i).PISvPIS Is Nothing Then
                        Pis99.vPIS = Item(i).PISvPIS.Value.ToString("#0.00;(#0.00)")
                    Else
                        Pis99.vPIS = "0.00"
                    End If
                    Det(i).imposto.PIS.Item = Pis99
                End If
                ' COFINS follows the PIS layout. For CST 1, 2 or 3 with missing values, it
                ' throws.
                Det(i).imposto.COFINS = New TNFeInfNFeDetImpostoCOFINS()
                If Item(i).COFINSCST = "1" OrElse Item(i).COFINSCST = "2" Then
                    If (Not Item(i).COFINSpCOFINS Is Nothing) And (Not Item(i).COFINSvBC Is Nothing) And (Not Item(i).COFINSvCOFINS Is Nothing) Then
                        Dim Cofins As New TNFeInfNFeDetImpostoCOFINSCOFINSAliq()
                        If Item(i).COFINSCST = "1" Then
                            Cofins.CST = TNFeInfNFeDetImpostoCOFINSCOFINSAliqCST.Item01
                        ElseIf Item(i).COFINSCST = "2" Then
                            Cofins.CST = TNFeInfNFeDetImpostoCOFINSCOFINSAliqCST.Item02
                        End If
                        Cofins.pCOFINS = Item(i).COFINSpCOFINS.Value.ToString("#0.00;(#0.00)")
                        Cofins.vBC = Item(i).COFINSvBC.Value.ToString("#0.00;(#0.00)")
                        Cofins.vCOFINS = Item(i).COFINSvCOFINS.Value.ToString("#0.00;(#0.00)")
                        Det(i).imposto.COFINS.Item = Cofins
                    Else
                        Throw New Exception("COFINS inválido (sem preenchimento de valores)")
                    End If
                ElseIf Item(i).COFINSCST = "3" Then
                    ' The quantity form writes vAliqProd with two decimals, unlike PIS, which uses
                    ' four.
                    If Item(i).COFINSqBCProd IsNot Nothing And Item(i).COFINSvAliqProd IsNot Nothing And Item(i).COFINSvCOFINS IsNot Nothing Then
                        Dim Cofins3 As New TNFeInfNFeDetImpostoCOFINSCOFINSQtde()
                        Cofins3.CST = TNFeInfNFeDetImpostoCOFINSCOFINSQtdeCST.Item03
                        Cofins3.qBCProd = Item(i).COFINSqBCProd.Value.ToString("#0.0000;(#0.0000)")
                        Cofins3.vAliqProd = Item(i).COFINSvAliqProd.Value.ToString("#0.00;(#0.00)")
                        Cofins3.vCOFINS = Item(i).COFINSvCOFINS.Value.ToString("#0.00;(#0.00)")
                        Det(i).imposto.COFINS.Item = Cofins3
                    Else
                        Throw New Exception("COFINS inválido (sem preenchimento de valores)")
                    End If

                ElseIf (Item(i).COFINSCST = "4") OrElse (Item(i).COFINSCST = "5") OrElse (Item(i).COFINSCST = "6") OrElse (Item(i).COFINSCST = "7") OrElse (Item(i).COFINSCST = "8") OrElse (Item(i).COFINSCST = "9") Then
                    Dim Cofins5 As New TNFeInfNFeDetImpostoCOFINSCOFINSNT()
                    If Item(i).COFINSCST = "4" Then
                        Cofins5.CST = TNFeInfNFeDetImpostoCOFINSCOFINSNTCST.Item04
                    ElseIf Item(i).COFINSCST = "5" Then
                        Cofins5.CST = TNFeInfNFeDetImpostoCOFINSCOFINSNTCST.Item05
                    ElseIf Item(i).COFINSCST = "6" Then
                        Cofins5.CST = TNFeInfNFeDetImpostoCOFINSCOFINSNTCST.Item06
                    ElseIf Item(i).COFINSCST = "7" Then
                        Cofins5.CST = TNFeInfNFeDetImpostoCOFINSCOFINSNTCST.Item07
                    ElseIf Item(i).COFINSCST = "8" Then
                        Cofins5.CST = TNFeInfNFeDetImpostoCOFINSCOFINSNTCST.Item08
                    ElseIf Item(i).COFINSCST = "9" Then
                        Cofins5.CST = TNFeInfNFeDetImpostoCOFINSCOFINSNTCST.Item09
                    End If

                    Det(i).imposto.COFINS.Item = Cofins5
                Else
                    ' As with PIS, any unlisted COFINS CST, including "01" or an empty string, is
                    ' written as 99.
                    Dim Cofins99 As New TNFeInfNFeDetImpostoCOFINSCOFINSOutr()
                    If Item(i).COFINSCST = "49" Then
                        Cofins99.CST = TNFeInfNFeDetImpostoCOFINSCOFINSOutrCST.Item49
                    ElseIf Item(i).COFINSCST = "50" Then
                        Cofins99.CST = TNFeInfNFeDetImpostoCOFINSCOFINSOutrCST.Item50
                    ElseIf Item(i).COFINSCST = "51" Then
                        Cofins99.CST = TNFeInfNFeDetImpostoCOFINSCOFINSOutrCST.Item51
                    ElseIf Item(i).COFINSCST = "52" Then
                        Cofins99.CST = TNFeInfNFeDetImpostoCOFINSCOFINSOutrCST.Item52
                    ElseIf Item(i).COFINSCST = "53" Then
                        Cofins99.CST = TNFeInfNFeDetImpostoCOFINSCOFINSOutrCST.Item53
                    ElseIf Item(i).COFINSCST = "54" Then
                        Cofins99.CST = TNFeInfNFeDetImpostoCOFINSCOFINSOutrCST.Item54
                    ElseIf Item(i).COFINSCST = "55" Then
                        Cofins99.CST = TNFeInfNFeDetImpostoCOFINSCOFINSOutrCST.Item55
                    ElseIf Item(i).COFINSCST = "56" Then
                        Cofins99.CST = TNFeInfNFeDetImpostoCOFINSCOFINSOutrCST.Item56
                    ElseIf Item(i).COFINSCST = "60" Then
                        Cofins99.CST = TNFeInfNFeDetImpostoCOFINSCOFINSOutrCST.Item60
                    ElseIf Item(i).COFINSCST = "61" Then
                        Cofins99.CST = TNFeInfNFeDetImpostoCOFINSCOFINSOutrCST.Item61
                    ElseIf Item(i).COFINSCST = "62" Then
                        Cofins99.CST = TNFeInfNFeDetImpostoCOFINSCOFINSOutrCST.Item62
                    ElseIf Item(i).COFINSCST = "63" Then
                        Cofins99.CST = TNFeInfNFeDetImpostoCOFINSCOFINSOutrCST.Item63
                    ElseIf Item(i).COFINSCST = "64" Then
                        Cofins99.CST = TNFeInfNFeDetImpostoCOFINSCOFINSOutrCST.Item64
                    ElseIf Item(i).COFINSCST = "65" Then
                        Cofins99.CST = TNFeInfNFeDetImpostoCOFINSCOFINSOutrCST.Item65
                    ElseIf Item(i).COFINSCST = "66" Then
                        Cofins99.CST = TNFeInfNFeDetImpostoCOFINSCOFINSOutrCST.Item66
                    ElseIf Item(i).COFINSCST = "67" Then
                        Cofins99.CST = TNFeInfNFeDetImpostoCOFINSCOFINSOutrCST.Item67
                    ElseIf Item(i).COFINSCST = "70" Then
                        Cofins99.CST = TNFeInfNFeDetImpostoCOFINSCOFINSOutrCST.Item70
                    ElseIf Item(i).COFINSCST = "71" Then
                        Cofins99.CST = TNFeInfNFeDetImpostoCOFINSCOFINSOutrCST.Item71
                    ElseIf Item(i).COFINSCST = "72" Then
                        Cofins99.CST = TNFeInfNFeDetImpostoCOFINSCOFINSOutrCST.Item72
                    ElseIf Item(i).COFINSCST = "73" Then
                        Cofins99.CST = TNFeInfNFeDetImpostoCOFINSCOFINSOutrCST.Item73
                    ElseIf Item(i).COFINSCST = "74" Then
                        Cofins99.CST = TNFeInfNFeDetImpostoCOFINSCOFINSOutrCST.Item74
                    ElseIf Item(i).COFINSCST = "75" Then
                        Cofins99.CST = TNFeInfNFeDetImpostoCOFINSCOFINSOutrCST.Item75
                    ElseIf Item(i).COFINSCST = "98" Then
                        Cofins99.CST = TNFeInfNFeDetImpostoCOFINSCOFINSOutrCST.Item98
                    ElseIf Item(i).COFINSCST = "99" Then
                        Cofins99.CST = TNFeInfNFeDetImpostoCOFINSCOFINSOutrCST.Item99
                    Else
                        Cofins99.CST = TNFeInfNFeDetImpostoCOFINSCOFINSOutrCST.Item99
                    End If

                    ' The percentage pair follows the same vBC then pCOFINS order, with "0.00" for
                    ' missing values.
                    Dim ItemsCofins(1) As String
                    Dim ItemsElementNameCofins(1) As ItemsChoiceType3
                    ItemsElementNameCofins(0) = ItemsChoiceType3.vBC
                    If Not Item(i).COFINSvBC Is Nothing Then
                        ItemsCofins(0) = Item(i).COFINSvBC.Value.ToString("#0.00;(#0.00)")
                    Else
                        ItemsCofins(0) = "0.00"
                    End If

                    ItemsElementNameCofins(1) = ItemsChoiceType3.pCOFINS
                    If Not Item(i).COFINSpCOFINS Is Nothing Then
                        ItemsCofins(1) = Item(i).COFINSpCOFINS.Value.ToString("#0.00;(#0.00)")
                    Else
                        ItemsCofins(1) = "0.00"
                    End If

                    Cofins99.Items = ItemsCofins
                    Cofins99.ItemsElementName = ItemsElementNameCofins
                    If Not Item(i).COFINSvCOFINS Is Nothing Then
                        Cofins99.vCOFINS = Item(i).COFINSvCOFINS.Value.ToString("#0.00;(#0.00)")
                    Else
                        Cofins99.vCOFINS = "0.00"
                    End If
                    Det(i).imposto.COFINS.Item = Cofins99
                End If
                ' The interstate sharing group is written whenever its base has a value. The flag
                ' parameter has no effect here. The other seven values are then required through
                ' .Value. The percentages for FCP, destination and shared portion use four
                ' decimals, and the interstate rate uses two.
                If Item(i).ICMSUFDestvBCUFDest IsNot Nothing Then
                    Det(i).imposto.ICMSUFDest = New TNFeInfNFeDetImpostoICMSUFDest()
                    Det(i).imposto.ICMSUFDest.vBCUFDest = Item(i).ICMSUFDestvBCUFDest.Value.ToString("#0.00;(#0.00)")
                    Det(i).imposto.ICMSUFDest.pFCPUFDest = Item(i).ICMSUFDestpFCPUFDest.Value.ToString("#0.0000;(#0.0000)")
                    Det(i).imposto.ICMSUFDest.pICMSUFDest = Item(i).ICMSUFDestpICMSUFDest.Value.ToString("#0.0000;(#0.0000)")
                    Det(i).imposto.ICMSUFDest.pICMSInter = Item(i).ICMSUFDestpICMSInter.Value.ToString("#0.00;(#0.00)")
                    Det(i).imposto.ICMSUFDest.pICMSInterPart = Item(i).ICMSUFDestpICMSInterPart.Value.ToString("#0.0000;(#0.0000)")
                    Det(i).imposto.ICMSUFDest.vFCPUFDest = Item(i).ICMSUFDestvFCPUFDest.Value.ToString("#0.00;(#0.00)")
                    Det(i).imposto.ICMSUFDest.vICMSUFDest = Item(i).ICMSUFDestvICMSUFDest.Value.ToString("#0.00;(#0.00)")
                    Det(i).imposto.ICMSUFDest.vICMSUFRemet = Item(i).ICMSUFDestvICMSUFRemet.Value.ToString("#0.00;(#0.00)")
                End If
            Next i

            ' Each total but vProd is rounded once here, while each line was rounded on its own, so
            ' such a total can differ from the sum of the lines. For example, two lines of 0.005
            ' each show 0.01 apiece, but their total is 0.01.
            Totais.ICMSTot.vBC = SomavBC.ToString("#0.00;(#0.00)")
            ' The ICMS total is the summed item vICMS, reduced by any Simples credits taken in the
            ' loop.
            Totais.ICMSTot.vICMS = SomavICMS.ToString("#0.00;(#0.00)")
            Totais.ICMSTot.vICMSDeson = "0.00"

            Totais.ICMSTot.vFCP = "0.00"

            Totais.ICMSTot.vBCST = SomavBCST.ToString("#0.00;(#0.00)")
            Totais.ICMSTot.vST = SomavICMSST.ToString("#0.00;(#0.00)")
            Totais.ICMSTot.vFCPST = "0.00"
            Totais.ICMSTot.vFCPSTRet = "0.00"
            ' vProd is the sum of the already-rounded line values, so it always matches the lines.
            Totais.ICMSTot.vProd = SomaItens.ToString("#0.00;(#0.00)")
            Totais.ICMSTot.vFrete = SomaFrete.ToString("#0.00;(#0.00)")
            Totais.ICMSTot.vSeg = SomavSeg.ToString("#0.00;(#0.00)")
            Totais.ICMSTot.vDesc = SomavDesc.ToString("#0.00;(#0.00)")
            Totais.ICMSTot.vII = "0.00"
            Totais.ICMSTot.vIPI = SomavIPI.ToString("#0.00;(#0.00)")
            Totais.ICMSTot.vIPIDevol = "0.00"
            Totais.ICMSTot.vPIS = SomavPIS.ToString("#0.00;(#0.00)")
            Totais.ICMSTot.vCOFINS = SomavCOFINS.ToString("#0.00;(#0.00)")
            Totais.ICMSTot.vOutro = SomavOutro.ToString("#0.00;(#0.00)")
            Totais.ICMSTot.vTotTrib = "0.00"
            Totais.ICMSTot.vFCPUFDest = SomavFCPUFDest.ToString("#0.00;(#0.00)")
            Totais.ICMSTot.vICMSUFDest = SomavICMSUFDest.ToString("#0.00;(#0.00)")
            Totais.ICMSTot.vICMSUFRemet = SomavICMSUFRemet.ToString("#0.00;(#0.00)")

            ' The invoice total is worked from the formatted totals just written, so it uses the
            ' rounded figures. It is vProd − vDesc + vST + vFrete + vSeg + vOutro + vII + vIPI.
            ' For example, 100.00 − 5.00 + 10.00 freight + 2.50 IPI gives 107.50. vII is always
            ' zero here.
            Totais.ICMSTot.vNF = Convert.ToDecimal(Totais.ICMSTot.vProd) - Convert.ToDecimal(Totais.ICMSTot.vDesc) + Convert.ToDecimal(Totais.ICMSTot.vST) + _
                                Convert.ToDecimal(Totais.ICMSTot.vFrete) + Convert.ToDecimal(Totais.ICMSTot.vSeg) + Convert.ToDecimal(Totais.ICMSTot.vOutro) + _
                                Convert.ToDecimal(Totais.ICMSTot.vII) + Convert.ToDecimal(Totais.ICMSTot.vIPI)

            ' The caller gets the detail array. The totals reach it through the Totais object,
            ' whose ICMSTot was replaced.
            Return Det
        End Function

    End Class
End Namespace
