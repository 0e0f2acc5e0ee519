Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.Security.Cryptography.Xml
Imports System.Collections.Generic

Namespace XML

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.portalfiscal.inf.br/cte"),  _
     System.Xml.Serialization.XmlRootAttribute("CTe", [Namespace]:="http://www.portalfiscal.inf.br/cte", IsNullable:=false)>  _
     Public Class TCTe
        
        Private infCteField As TCTeInfCte
        
        Private infCTeSuplField As TCTeInfCTeSupl
        
        Private signatureField As SignatureType


        Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal UF As TipoUF, ByVal Dados As Model.DadosConhecimento, ByVal SerialNumber As String, ByVal FileNme As String, ByVal Password As String)
            MyBase.New()

            Dim dataemissao As Date = Dados.DataHoraEmissao

            System.Threading.Thread.CurrentThread.CurrentCulture = Util.GetRegionalizacao

            'Dados Conhecimentis
            Me.infCte = New TCTeInfCte
            Me.infCte.versao = "3.00"

            'Chave de Acesso da CTe e seu Dígito Verificador
            Me.infCte.Id = "CTe" & Util.GetChaveAcesso(UF, Dados.DataHoraEmissao, Dados.CNPJEmitente.Replace(".", "").Replace("/", "").Replace("-", "").Trim, Dados.Serie.Trim, Dados.NumeroCTe.ToString, Dados.TipoEmissao, Dados.cCT)

            'Dados da Identificação
            Me.infCte.ide = New TCTeInfCteIde()
            Me.infCte.ide.cUF = CInt(UF).ToString()

            Me.infCte.ide.cCT = Dados.cCT
            Me.infCte.ide.CFOP = Dados.CFOP.ToString()
            Me.infCte.ide.natOp = Util.TrataCaracters(Dados.NaturezaOperacao)
            Me.infCte.ide.[mod] = TModCT.Item57
            Me.infCte.ide.serie = Convert.ToInt32(Dados.Serie).ToString()
            Me.infCte.ide.nCT = Dados.NumeroCTe.ToString().Trim()
            Me.infCte.ide.dhEmi = dataemissao.ToString("yyyy-MM-ddTHH:mm:sszzz")

            Me.infCte.ide.tpImp = TCTeInfCteIdeTpImp.Retrato           'Retrato
            Me.infCte.ide.tpEmis = Dados.TipoEmissao
            Me.infCte.ide.cDV = Me.infCte.Id.Substring(46)
            Me.infCte.ide.tpAmb = Dados.TAmb
            Me.infCte.ide.tpCTe = TFinCTe.Normal
            Me.infCte.ide.procEmi = TProcEmi.Item0        'Aplicação do Contribuinte
            Me.infCte.ide.verProc = My.Application.Info.Version.ToString.Substring(6)

            Me.infCte.ide.cMunEnv = Dados.CodigoMunicipioEmissao.Trim()
            Me.infCte.ide.xMunEnv = Util.TrataCaracters(Dados.DescricaoMunicipioEmissao)
            Me.infCte.ide.UFEnv = UF.ToString()
            Me.infCte.ide.modal = TModTransp.Rodoviario
            Me.infCte.ide.tpServ = TCTeInfCteIdeTpServ.Normal

            Me.infCte.ide.cMunIni = Dados.CodigoMunicipioInicio
            Me.infCte.ide.xMunIni = Util.TrataCaracters(Dados.DescricaoMunicioInicio)
            Me.infCte.ide.UFIni = Dados.UFInicio.ToString()

            Me.infCte.ide.cMunFim = Dados.CodigoMunicipioFim
            Me.infCte.ide.xMunFim = Util.TrataCaracters(Dados.DescricaoMunicioFim)
            Me.infCte.ide.UFFim = Dados.UFFim.ToString()

            Me.infCte.ide.retira = Dados.Retirar
            Me.infCte.ide.xDetRetira = Util.TrataCaracters(Dados.DetalhesRetirada)

            Me.infCte.ide.Item = New TCTeInfCteIdeToma3
            CType(Me.infCte.ide.Item, TCTeInfCteIdeToma3).toma = Dados.Tomador

            'Dados do Emitente
            Me.infCte.emit = New TCTeInfCteEmit()
            Me.infCte.emit.CNPJ = Dados.CNPJEmitente.Trim.Replace(".", "").Replace("/", "").Replace("-", "")
            Me.infCte.emit.IE = Dados.IEEmitente.Trim
            If (Me.infCte.ide.tpAmb = TAmb.Item2) Then
                Me.infCte.emit.xNome = "CT-E EMITIDO EM AMBIENTE DE HOMOLOGACAO - SEM VALOR FISCAL"
            Else
                Me.infCte.emit.xNome = Util.TrataCaracters(Dados.RazaoSocialEmitente)
            End If
            Me.infCte.emit.enderEmit = New TEndeEmi
            Me.infCte.emit.enderEmit.xLgr = Util.TrataCaracters(Dados.LogradouroEmitente)
            Me.infCte.emit.enderEmit.nro = Util.TrataCaracters(Dados.LogradouroNumeroEmitente)
            If Not String.IsNullOrEmpty(Dados.LogradouroComplementoEmitente) Then
                Me.infCte.emit.enderEmit.xCpl = Util.TrataCaracters(Dados.LogradouroComplementoEmitente)
            End If
            Me.infCte.emit.enderEmit.xBairro = Util.TrataCaracters(Dados.BairroEmitente)
            Me.infCte.emit.enderEmit.cMun = Util.TrataCaracters(Dados.CodigoMunicipioEmitente)
            Me.infCte.emit.enderEmit.xMun = Util.TrataCaracters(Dados.DescricaoMunicioEmitente)
            If Not String.IsNullOrEmpty(Dados.CEPEmitente) Then
                Me.infCte.emit.enderEmit.CEP = Util.TrataCaracters(Dados.CEPEmitente)
            End If
            Me.infCte.emit.enderEmit.UF = Dados.UFEmitente.ToString()
            If Not String.IsNullOrEmpty(Dados.FoneEmitente) Then
                Me.infCte.emit.enderEmit.fone = Util.TrataCaracters(Dados.FoneEmitente)
            End If

            'Dados do Remetente de Mercadoria
            Me.infCte.[rem] = New TCTeInfCteRem()

            Me.infCte.[rem].Item = Dados.CNPJCPFRemetente.Trim.Replace(".", "").Replace("/", "").Replace("-", "")

            If (Me.infCte.[rem].Item.Length = 11) Then
                Dados.IsCPFRemetente = "1"
                Me.infCte.[rem].ItemElementName = ItemChoiceType7.CPF
            Else
                Me.infCte.[rem].ItemElementName = ItemChoiceType7.CNPJ
            End If

            If Not String.IsNullOrEmpty(Dados.IERemetente) Then
                Me.infCte.[rem].IE = Dados.IERemetente.Trim
            Else
                Me.infCte.[rem].IE = ""
            End If
            If (Me.infCte.ide.tpAmb = TAmb.Item2) Then
                Me.infCte.[rem].xNome = "CT-E EMITIDO EM AMBIENTE DE HOMOLOGACAO - SEM VALOR FISCAL"
            Else
                Me.infCte.[rem].xNome = Util.TrataCaracters(Dados.RazaoSocialRemetente)
            End If
            Me.infCte.[rem].enderReme = New TEndereco()
            Me.infCte.[rem].enderReme.xLgr = Util.TrataCaracters(Dados.LogradouroRemetente)
            Me.infCte.[rem].enderReme.nro = Util.TrataCaracters(Dados.LogradouroNumeroRemetente)
            If Not String.IsNullOrEmpty(Dados.LogradouroComplementoRemetente) Then
                Me.infCte.[rem].enderReme.xCpl = Util.TrataCaracters(Dados.LogradouroComplementoRemetente)
            End If
            Me.infCte.[rem].enderReme.xBairro = Util.TrataCaracters(Dados.BairroRemetente)
            Me.infCte.[rem].enderReme.cMun = Dados.CodigoMunicipioRemetente.Trim
            Me.infCte.[rem].enderReme.xMun = Util.TrataCaracters(Dados.DescricaoMunicioRemetente)
            If Not String.IsNullOrEmpty(Dados.CEPRemetente) Then
                Me.infCte.[rem].enderReme.CEP = Util.TrataCaracters(Dados.CEPRemetente)
            End If
            Me.infCte.[rem].enderReme.UF = Dados.UFRemetente.ToString()
            Me.infCte.[rem].fone = Util.TrataCaracters(Dados.FoneRemetente)

            'Preenchimento do expedidor
            If Not String.IsNullOrEmpty(Dados.RazaoSocialExpedidor) AndAlso Not String.IsNullOrWhiteSpace(Dados.RazaoSocialExpedidor) Then
                Me.infCte.exped = New TCTeInfCteExped()
                Me.infCte.exped.Item = Dados.CNPJCPFExpedidor.Trim.Replace(".", "").Replace("/", "").Replace("-", "")

                If (Me.infCte.exped.Item.Length = 11) Then
                    Dados.IsCPFExpedidor = "1"
                    Me.infCte.exped.ItemElementName = ItemChoiceType8.CPF
                Else
                    Me.infCte.exped.ItemElementName = ItemChoiceType8.CNPJ
                End If

                If Not String.IsNullOrEmpty(Dados.IEExpedidor) Then
                    Me.infCte.exped.IE = Dados.IEExpedidor.Trim
                Else
                    Me.infCte.exped.IE = ""
                End If
                If (Me.infCte.ide.tpAmb = TAmb.Item2) Then
                    Me.infCte.exped.xNome = "CT-E EMITIDO EM AMBIENTE DE HOMOLOGACAO - SEM VALOR FISCAL"
                Else
                    Me.infCte.exped.xNome = Util.TrataCaracters(Dados.RazaoSocialExpedidor)
                End If
                Me.infCte.exped.enderExped = New TEndereco()
                Me.infCte.exped.enderExped.xLgr = Util.TrataCaracters(Dados.LogradouroExpedidor)
                Me.infCte.exped.enderExped.nro = Util.TrataCaracters(Dados.LogradouroNumeroExpedidor)

                If Not String.IsNullOrEmpty(Dados.LogradouroComplementoExpedidor) Then
                    Me.infCte.exped.enderExped.xCpl = Util.TrataCaracters(Dados.LogradouroComplementoExpedidor)
                End If
                Me.infCte.exped.enderExped.xBairro = Util.TrataCaracters(Dados.BairroExpedidor)
                Me.infCte.exped.enderExped.cMun = Dados.CodigoMunicipioExpedidor.Trim
                Me.infCte.exped.enderExped.xMun = Util.TrataCaracters(Dados.DescricaoMunicioExpedidor)
                If Not String.IsNullOrEmpty(Dados.CEPExpedidor) Then
                    Me.infCte.exped.enderExped.CEP = Util.TrataCaracters(Dados.CEPExpedidor)
                End If
                Me.infCte.exped.enderExped.UF = Dados.UFExpedidor.ToString()
                Me.infCte.exped.fone = Util.TrataCaracters(Dados.FoneExpedidor)
            End If

            'Rederecebedor
            If Not String.IsNullOrEmpty(Dados.RazaoSocialRecebedor) AndAlso Not String.IsNullOrWhiteSpace(Dados.RazaoSocialRecebedor) Then
                Me.infCte.receb = New TCTeInfCteReceb()

                Me.infCte.receb.Item = Dados.CNPJCPFRecebedor.Trim.Replace(".", "").Replace("/", "").Replace("-", "")


                If (Me.infCte.receb.Item.Length = 11) Then
                    Dados.IsCPFRecebedor = "1"
                    Me.infCte.receb.ItemElementName = ItemChoiceType9.CPF
                Else
                    Me.infCte.receb.ItemElementName = ItemChoiceType9.CNPJ
                End If

                If Not String.IsNullOrEmpty(Dados.IERecebedor) Then
                    Me.infCte.receb.IE = Dados.IERecebedor.Trim
                Else
                    Me.infCte.receb.IE = ""
                End If

                If (Me.infCte.ide.tpAmb = TAmb.Item2) Then
                    Me.infCte.receb.xNome = "CT-E EMITIDO EM AMBIENTE DE HOMOLOGACAO - SEM VALOR FISCAL"
                Else
                    Me.infCte.receb.xNome = Util.TrataCaracters(Dados.RazaoSocialRecebedor)
                End If

                Me.infCte.receb.enderReceb = New TEndereco()
                Me.infCte.receb.enderReceb.xLgr = Util.TrataCaracters(Dados.LogradouroRecebedor)
                Me.infCte.receb.enderReceb.nro = Util.TrataCaracters(Dados.LogradouroNumeroRecebedor)
                If Not String.IsNullOrEmpty(Dados.LogradouroComplementoRecebedor) Then
                    Me.infCte.receb.enderReceb.xCpl = Util.TrataCaracters(Dados.LogradouroComplementoRecebedor)
                End If
                Me.infCte.receb.enderReceb.xBairro = Util.TrataCaracters(Dados.BairroRecebedor)
                Me.infCte.receb.enderReceb.cMun = Dados.CodigoMunicipioRecebedor.Trim
                Me.infCte.receb.enderReceb.xMun = Util.TrataCaracters(Dados.DescricaoMunicioRecebedor)
                If Not String.IsNullOrEmpty(Dados.CEPRecebedor) Then
                    Me.infCte.receb.enderReceb.CEP = Util.TrataCaracters(Dados.CEPRecebedor)
                End If
                Me.infCte.receb.enderReceb.UF = Dados.UFRecebedor.ToString()
                Me.infCte.receb.fone = Util.TrataCaracters(Dados.FoneRecebedor)
            End If

            'Dados do Destinatário de Mercadoria
            Me.infCte.dest = New TCTeInfCteDest()

            Me.infCte.dest.Item = Dados.CNPJCPFDestinatario.Trim.Replace(".", "").Replace("/", "").Replace("-", "")

            If (Me.infCte.dest.Item.Length = 11) Then
                Dados.IsCPFDestinatario = "1"
                Me.infCte.dest.ItemElementName = ItemChoiceType10.CPF
            Else
                Me.infCte.dest.ItemElementName = ItemChoiceType10.CNPJ
            End If

            If Not String.IsNullOrEmpty(Dados.IEDestinatario) Then
                Me.infCte.dest.IE = Dados.IEDestinatario.Trim
            Else
                Me.infCte.dest.IE = ""
            End If
            If (Me.infCte.ide.tpAmb = TAmb.Item2) Then
                Me.infCte.dest.xNome = "CT-E EMITIDO EM AMBIENTE DE HOMOLOGACAO - SEM VALOR FISCAL"
            Else
                Me.infCte.dest.xNome = Util.TrataCaracters(Dados.RazaoSocialDestinatario)
            End If
            Me.infCte.dest.enderDest = New TEndereco()
            Me.infCte.dest.enderDest.xLgr = Util.TrataCaracters(Dados.LogradouroDestinatario)
            Me.infCte.dest.enderDest.nro = Util.TrataCaracters(Dados.LogradouroNumeroDestinatario)
            If Not String.IsNullOrEmpty(Dados.LogradouroComplementoDestinatario) Then
                Me.infCte.dest.enderDest.xCpl = Util.TrataCaracters(Dados.LogradouroComplementoDestinatario)
            End If
            Me.infCte.dest.enderDest.xBairro = Util.TrataCaracters(Dados.BairroDestinatario)
            Me.infCte.dest.enderDest.cMun = Util.TrataCaracters(Dados.CodigoMunicipioDestinatario)
            Me.infCte.dest.enderDest.xMun = Util.TrataCaracters(Dados.DescricaoMunicioDestinatario)
            If Not String.IsNullOrEmpty(Dados.CEPDestinatario) Then
                Me.infCte.dest.enderDest.CEP = Util.TrataCaracters(Dados.CEPDestinatario)
            End If

            Me.infCte.dest.enderDest.UF = Dados.UFDestinatario.ToString()

            'Dados da Prestação do Serviço de Transporte
            Me.infCte.vPrest = New TCTeInfCteVPrest()
            Me.infCte.vPrest.vTPrest = Dados.ValorTotal.ToString("#0.00;(#0.00)")
            Me.infCte.vPrest.vRec = Dados.ValorRecebido.ToString("#0.00;(#0.00)")

            Dim tComps As New List(Of TCTeInfCteVPrestComp)

            If (Not Dados.DescricaoServicos Is Nothing AndAlso Dados.DescricaoServicos.Length > 0) Then
                tComps.Add(New TCTeInfCteVPrestComp() With {
                            .xNome = Util.TrataCaracters(Dados.DescricaoServicos),
                            .vComp = Dados.ValorServico.ToString("#0.00;(#0.00)")
                           })
                Me.infCte.vPrest.Comp = tComps.ToArray
            End If

            If (Not Dados.DescricaoServicos2 Is Nothing AndAlso Dados.DescricaoServicos2.Length > 0) Then
                tComps.Add(New TCTeInfCteVPrestComp() With {
                            .xNome = Util.TrataCaracters(Dados.DescricaoServicos2),
                            .vComp = Dados.ValorServico2.ToString("#0.00;(#0.00)")
                           })

                Me.infCte.vPrest.Comp = tComps.ToArray
            End If

            If (Not Dados.DescricaoServicos3 Is Nothing AndAlso Dados.DescricaoServicos3.Length > 0) Then
                tComps.Add(New TCTeInfCteVPrestComp() With {
                            .xNome = Util.TrataCaracters(Dados.DescricaoServicos3),
                            .vComp = Dados.ValorServico3.ToString("#0.00;(#0.00)")
                           })

                Me.infCte.vPrest.Comp = tComps.ToArray
            End If

            If (Not Dados.DescricaoServicos4 Is Nothing AndAlso Dados.DescricaoServicos4.Length > 0) Then
                tComps.Add(New TCTeInfCteVPrestComp() With {
                            .xNome = Util.TrataCaracters(Dados.DescricaoServicos4),
                            .vComp = Dados.ValorServico4.ToString("#0.00;(#0.00)")
                           })

                Me.infCte.vPrest.Comp = tComps.ToArray
            End If

            If (Not Dados.DescricaoServicos5 Is Nothing AndAlso Dados.DescricaoServicos5.Length > 0) Then
                tComps.Add(New TCTeInfCteVPrestComp() With {
                            .xNome = Util.TrataCaracters(Dados.DescricaoServicos5),
                            .vComp = Dados.ValorServico5.ToString("#0.00;(#0.00)")
                           })

                Me.infCte.vPrest.Comp = tComps.ToArray
            End If

            If (Not Dados.DescricaoServicos6 Is Nothing AndAlso Dados.DescricaoServicos6.Length > 0) Then
                tComps.Add(New TCTeInfCteVPrestComp() With {
                            .xNome = Util.TrataCaracters(Dados.DescricaoServicos6),
                            .vComp = Dados.ValorServico6.ToString("#0.00;(#0.00)")
                           })

                Me.infCte.vPrest.Comp = tComps.ToArray
            End If

            'Dados do ICMS
            Me.infCte.imp = New TCTeInfCteImp()
            Me.infCte.imp.ICMS = New TImp

            Select Case Dados.Situacao_Tributaria
                Case "00"
                    Me.infCte.imp.ICMS.Item = New TImpICMS00
                    CType(Me.infCte.imp.ICMS.Item, TImpICMS00).CST = TImpICMS00CST.Item00
                    CType(Me.infCte.imp.ICMS.Item, TImpICMS00).pICMS = Dados.PercentualDaAliquota.ToString("#0.00;(#0.00)")
                    CType(Me.infCte.imp.ICMS.Item, TImpICMS00).vBC = Dados.BaseCalcIcms.ToString("#0.00;(#0.00)")
                    CType(Me.infCte.imp.ICMS.Item, TImpICMS00).vICMS = Dados.ValorICMS.ToString("#0.00;(#0.00)")
                Case "40"
                    Me.infCte.imp.ICMS.Item = New TImpICMS45
                    CType(Me.infCte.imp.ICMS.Item, TImpICMS45).CST = TImpICMS45CST.Item40
                Case "SN"
                    Me.infCte.imp.ICMS.Item = New TImpICMSSN
                    CType(Me.infCte.imp.ICMS.Item, TImpICMSSN).indSN = TImpICMSSNIndSN.Item1
                    If (Dados.ValorICMS > 0) Then
                        Me.infCte.imp.vTotTrib = Dados.ValorICMS.ToString("#0.00;(#0.00)")
                    End If
            End Select

            Me.infCte.Item = New TCTeInfCteInfCTeNorm()
            'Detalhamento da carga
            CType(Me.infCte.Item, TCTeInfCteInfCTeNorm).infCarga = New TCTeInfCteInfCTeNormInfCarga()
            CType(Me.infCte.Item, TCTeInfCteInfCTeNorm).infCarga.vCarga = Dados.ValorCarga.ToString("#0.00;(#0.00)")
            CType(Me.infCte.Item, TCTeInfCteInfCTeNorm).infCarga.proPred = Dados.ProdutoPredominante

            'Informações da Quantidade
            CType(Me.infCte.Item, TCTeInfCteInfCTeNorm).infCarga.infQ = {New TCTeInfCteInfCTeNormInfCargaInfQ(), New TCTeInfCteInfCTeNormInfCargaInfQ()}
            CType(Me.infCte.Item, TCTeInfCteInfCTeNorm).infCarga.infQ(0).cUnid = TCTeInfCteInfCTeNormInfCargaInfQCUnid.KG
            CType(Me.infCte.Item, TCTeInfCteInfCTeNorm).infCarga.infQ(0).tpMed = Util.TrataCaracters(Dados.TipoMedida)
            CType(Me.infCte.Item, TCTeInfCteInfCTeNorm).infCarga.infQ(0).qCarga = Dados.PesoCarga.ToString("#0.0000;(#0.0000)")

            CType(Me.infCte.Item, TCTeInfCteInfCTeNorm).infCarga.infQ(1).cUnid = Dados.UnidadeMedida
            CType(Me.infCte.Item, TCTeInfCteInfCTeNorm).infCarga.infQ(1).tpMed = Util.TrataCaracters(Dados.TipoMedida2)
            CType(Me.infCte.Item, TCTeInfCteInfCTeNorm).infCarga.infQ(1).qCarga = Dados.QuantidadeCarga.ToString("#0.0000;(#0.0000)")


            'Documentação do Transporte
            CType(Me.infCte.Item, TCTeInfCteInfCTeNorm).infDoc = New TCTeInfCteInfCTeNormInfDoc()
            If Not (Dados.ChavesAcessoNFe.Contains("MINUTA")) Then

                Dim tNotas As New List(Of String)
                tNotas = Dados.ChavesAcessoNFe

                CType(Me.infCte.Item, TCTeInfCteInfCTeNorm).infDoc.Items = New TCTeInfCteInfCTeNormInfDocInfNFe(tNotas.Count - 1) {}
                For i As Integer = 0 To tNotas.Count - 1
                    CType(Me.infCte.Item, TCTeInfCteInfCTeNorm).infDoc.Items(i) = New TCTeInfCteInfCTeNormInfDocInfNFe()
                    CType(CType(Me.infCte.Item, TCTeInfCteInfCTeNorm).infDoc.Items(i), TCTeInfCteInfCTeNormInfDocInfNFe).chave = tNotas(i)

                Next

            Else
                CType(Me.infCte.Item, TCTeInfCteInfCTeNorm).infDoc.Items = New TCTeInfCteInfCTeNormInfDocInfOutros(0) {}
                CType(Me.infCte.Item, TCTeInfCteInfCTeNorm).infDoc.Items(0) = New TCTeInfCteInfCTeNormInfDocInfOutros() With {
                    .tpDoc = TCTeInfCteInfCTeNormInfDocInfOutrosTpDoc.Item99,
                    .nDoc = Dados.ChavesAcessoNFe(2),
                    .descOutros = Dados.ChavesAcessoNFe(1)
                }

            End If

            CType(Me.infCte.Item, TCTeInfCteInfCTeNorm).infModal = New TCTeInfCteInfCTeNormInfModal()
            CType(Me.infCte.Item, TCTeInfCteInfCTeNorm).infModal.versaoModal = "3.00"

            Dim dataentrega As Date
            Date.TryParse(Dados.DataPrevisaoEntrega.Trim.Replace("- ", ""), New Globalization.CultureInfo("pt-BR"), Globalization.DateTimeStyles.AssumeLocal, dataentrega)

            Dim rodoinfo As New rodo(If(String.IsNullOrEmpty(Dados.RNTC), "ISENTO", Dados.RNTC), dataentrega)

            CType(Me.infCte.Item, TCTeInfCteInfCTeNorm).infModal.Any = rodoinfo.GetXML.DocumentElement
            If Not (Dados.OBSCONHECIMENTO = "") Then
                Me.infCte.compl = New TCTeInfCteCompl()
                Me.infCte.compl.xObs = Util.TrataCaracters(Dados.OBSCONHECIMENTO)
            End If

            'Informações adicionais do CT-e
            Me.infCTeSupl = New TCTeInfCTeSupl()
            Me.infCTeSupl.qrCodCTe = "https://cte.fazenda.mg.gov.br/portalcte/sistema/qrcode.xhtml?chCTe="
            Me.infCTeSupl.qrCodCTe += Me.infCte.Id.Replace("CTe", "") & "&tpAmb=" & If(Me.infCte.ide.tpAmb = TAmb.Item1, "1", "2")

            Assinar(SerialNumber, FileNme, Password)

        End Sub
        Private Function Assinar(ByVal SerialNumber As String, ByVal FileNme As String, ByVal Password As String) As String
            Dim xmlns As New System.Xml.Serialization.XmlSerializerNamespaces()

            xmlns.Add("", "http://www.portalfiscal.inf.br/cte")

            Dim XML As System.Xml.XmlDocument = Util.Serializar(Me, xmlns)

            certificado.Assinar(XML, "infCte", certificado.GetCertificado(SerialNumber, FileNme, Password), "")

            If Validar(XML.OuterXml) Then
                Signature = CType(Util.Deserializar(New TCTe, XML.OuterXml), TCTe).Signature
                Return XML.OuterXml
            End If

            Throw New Exception("Erro ao gera a NFe.")

        End Function
        Private Function Validar(ByVal XML As String) As Boolean
            Dim xsd As New ValidaXML()
            Return xsd.Validar(XML, "cte_v3.00.xsd")
        End Function
        Public Function GetXML() As System.Xml.XmlDocument

            Dim xmlns As New System.Xml.Serialization.XmlSerializerNamespaces()

            xmlns.Add("", "http://www.portalfiscal.inf.br/cte")

            Return Util.Serializar(Me, xmlns)

        End Function
        Public Sub Salvar(ByVal path As String, ByRef DsConexao As System.Data.SqlClient.SqlConnection, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoCTe As Integer, ByVal CdPessoaEmitente As Integer, ByVal NoCTe As Integer, ByVal DsChaveCTe As String)

            'Salva XML igual a nota assinada
            System.IO.File.WriteAllText(path, Me.GetXML.OuterXml)

            Try
                Dim cn As System.Data.SqlClient.SqlConnection = DsConexao

                Dim sql As New System.Text.StringBuilder
                sql.AppendLine("UPDATE CTe")
                sql.AppendLine("SET    Ds_XML = @DsXML")
                sql.AppendLine("      ,Ds_ChaveCTe = @DsChaveCTe")
                sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
                sql.AppendLine("       And Cd_TipoCTe = @CdTipoCTe")
                sql.AppendLine("       And Cd_PessoaEmitente = @CdPessoaEmitente")
                sql.AppendLine("       And No_CTe = @NoCTe")

                Dim cm As New System.Data.SqlClient.SqlCommand(sql.ToString, cn)
                cm.Parameters.Add(New System.Data.SqlClient.SqlParameter("@CdPessoaUsuaria", CdPessoaUsuaria))
                cm.Parameters.Add(New System.Data.SqlClient.SqlParameter("@CdTipoCTe", CdTipoCTe))
                cm.Parameters.Add(New System.Data.SqlClient.SqlParameter("@CdPessoaEmitente", CdPessoaEmitente))
                cm.Parameters.Add(New System.Data.SqlClient.SqlParameter("@NoCTe", NoCTe))
                cm.Parameters.Add(New System.Data.SqlClient.SqlParameter("@DsChaveCTe", DsChaveCTe))
                cm.Parameters.Add(New System.Data.SqlClient.SqlParameter("@DsXML", System.Text.Encoding.UTF8.GetBytes(Me.GetXML.OuterXml)))
                cm.ExecuteNonQuery()
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        Public Shared Function LerArqvuivo(ByVal path As String) As TCTe

            Dim xml As String = System.IO.File.ReadAllText(path)

            Return CType(Util.Deserializar(New TCTe, xml), TCTe)

        End Function

        Private Shared Function CreateSignaturePkcs1(ByVal certificadoDigital As System.Security.Cryptography.X509Certificates.X509Certificate2, ByVal Value As Byte()) As Byte()

            Dim rsaKey As System.Security.Cryptography.RSACryptoServiceProvider = certificadoDigital.PrivateKey
            Dim formatter As New System.Security.Cryptography.RSAPKCS1SignatureFormatter(rsaKey)
            Dim hasher As New System.Security.Cryptography.SHA1CryptoServiceProvider()

            Dim CodeHash As Byte() = Nothing

            CodeHash = hasher.ComputeHash(Value)

            formatter.SetHashAlgorithm("SHA1")

            Return formatter.CreateSignature(CodeHash)

        End Function

        Public Property infCte() As TCTeInfCte
            Get
                Return Me.infCteField
            End Get
            Set(ByVal value As TCTeInfCte)
                Me.infCteField = value
            End Set
        End Property

        Public Property infCTeSupl() As TCTeInfCTeSupl
            Get
                Return Me.infCTeSuplField
            End Get
            Set(ByVal value As TCTeInfCTeSupl)
                Me.infCTeSuplField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://www.w3.org/2000/09/xmldsig#")>
        Public Property Signature() As SignatureType
            Get
                Return Me.signatureField
            End Get
            Set(ByVal value As SignatureType)
                Me.signatureField = value
            End Set
        End Property
    End Class

End Namespace
