' Builds a signed NF-e version 4.00 document from a Model.NFCapa record and, for model 65, adds
' the supplementary block that holds the QR code. The constructor fills infNFe one section at a
' time: identification, referenced documents, issuer, recipient, authorized XML readers, items and
' totals, billing, payments, transport and additional info. It then calls Assinar and, for model
' 65, GeraQrCode. The order matters: AddicionaItens fills tmpTotal before that object becomes
' total, and GeraQrCode runs after Assinar because offline mode reads Me.Signature and
' ICMSTot.vNF. The thread culture is switched for the whole build and restored in Finally.
' GeraQrCode relies on StrToHex and getSHA1Hash to encode the digest and the hash.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports BriviLio.Valor.Comum
Imports System.Security.Cryptography.Xml
Imports System.Text

Namespace XML
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.portalfiscal.inf.br/nfe"), _
 System.Xml.Serialization.XmlRootAttribute("NFe", [Namespace]:="http://www.portalfiscal.inf.br/nfe", IsNullable:=False)> _
Partial Public Class TNFe

    ''' <summary>
    ''' Running decimal sums that start at zero on each new instance; XmlIgnore keeps this field and
    ''' the other Soma fields out of the serialized NFe element.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> Private SomaItens As Decimal = 0
    <System.Xml.Serialization.XmlIgnore()> Private SomaFrete As Decimal = 0
    <System.Xml.Serialization.XmlIgnore()> Private SomavBC As Decimal = 0
    <System.Xml.Serialization.XmlIgnore()> Private SomavICMS As Decimal = 0
    <System.Xml.Serialization.XmlIgnore()> Private SomavBCST As Decimal = 0
    <System.Xml.Serialization.XmlIgnore()> Private SomavICMSST As Decimal = 0
    <System.Xml.Serialization.XmlIgnore()> Private SomavSeg As Decimal = 0
    <System.Xml.Serialization.XmlIgnore()> Private SomavDesc As Decimal = 0
    <System.Xml.Serialization.XmlIgnore()> Private SomavIPI As Decimal = 0
    <System.Xml.Serialization.XmlIgnore()> Private SomavPIS As Decimal = 0
    <System.Xml.Serialization.XmlIgnore()> Private SomavCOFINS As Decimal = 0
    <System.Xml.Serialization.XmlIgnore()> Private SomavOutro As Decimal = 0
    <System.Xml.Serialization.XmlIgnore()> Private SomavFCPUFDest As Decimal = 0
    <System.Xml.Serialization.XmlIgnore()> Private SomavICMSUFDest As Decimal = 0
    <System.Xml.Serialization.XmlIgnore()> Private SomavICMSUFRemet As Decimal = 0

    ''' <summary>
    ''' XmlSerializer needs a public parameterless constructor to deserialize, and this one builds
    ''' nothing, so every section stays Nothing until it is set.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' SerialNumber goes only to Assinar, IcNaoGerarGrupoPartilhaICMSUFDestino only to
    ''' AddicionaItens, and cIdToken and Token only to GeraQrCode for model 65; NoTipoOperacao is
    ''' used only when the note has a recipient.
    ''' </summary>
    Sub New(ByRef NF As Model.NFCapa, ByRef SerialNumber As String, NoTipoOperacao As Integer, IcNaoGerarGrupoPartilhaICMSUFDestino As Boolean, Optional cIdToken As String = "", Optional Token As String = "")

        ' The culture is captured before Try so that Finally can restore it even if setting the
        ' regional culture fails.
        Dim CulturaDoChamador As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            ' The note is built under the NF-e's culture; the caller's comes back at the end. The
            ' ":" in the date formats below and the decimal separator in pesoL/pesoB both come
            ' from this culture.
            Threading.Thread.CurrentThread.CurrentCulture = Util.GetRegionalizacao

            Me.infNFe = New TNFeInfNFe
            ' GeraQrCode later gets the bare access key back by removing "NFe" from this Id.
            Me.infNFe.Id = "NFe" + Convert.ToString(NF.ChaveAcesso)
            Me.infNFe.versao = "4.00"

            Me.infNFe.ide = New TNFeInfNFeIde

            Me.infNFe.ide.cUF = NF.UF
            ' PadLeft only adds zeros and never truncates: 123 becomes "00000123", while a
            ' nine-digit sequence stays nine digits.
            Me.infNFe.ide.cNF = NF.Sequencial.ToString.PadLeft(8, "0")
            Me.infNFe.ide.natOp = NF.NaturezaOpercao
            Me.infNFe.ide.mod = NF.Modelo
            Me.infNFe.ide.serie = NF.Serie.ToString
            Me.infNFe.ide.nNF = NF.NumeroNF.ToString
            Me.infNFe.ide.cMunFG = NF.cMunFG
            ' The literal T is copied as text, and "zzz" writes the UTC offset with a colon, so an
            ' offset of minus three hours ends in "-03:00".
            Me.infNFe.ide.dhEmi = NF.DataEmissao.ToString("yyyy-MM-ddTHH:mm:sszzz")
            Me.infNFe.ide.tpNF = NF.TipoOperacao
            ' Only model 55 gets dhSaiEnt and the portrait print type; any other model, including
            ' 65, gets the NFC-e print type and no dhSaiEnt.
            If NF.Modelo = "55" Then
                If NF.DataSaidaEntrada.HasValue Then
                    Me.infNFe.ide.dhSaiEnt = NF.DataSaidaEntrada.Value.ToString("yyyy-MM-ddTHH:mm:sszzz")
                Else
                    ' Without a separate exit/entry date, the emission string is reused, so both
                    ' fields hold identical text.
                    Me.infNFe.ide.dhSaiEnt = Me.infNFe.ide.dhEmi
                End If
                Me.infNFe.ide.tpImp = TNFeInfNFeIdeTpImp.NormalRetrato
            Else
                Me.infNFe.ide.tpImp = TNFeInfNFeIdeTpImp.DanfeNFCe
            End If
            Me.infNFe.ide.tpEmis = NF.TipoEmissao
            ' On a 44-character key, Substring(43) returns only the last character, which is the
            ' check digit; a key shorter than 44 characters throws ArgumentOutOfRangeException.
            Me.infNFe.ide.cDV = NF.ChaveAcesso.Substring(43)
            Me.infNFe.ide.tpAmb = NF.Ambiente
            Me.infNFe.ide.finNFe = NF.finNFe
            Me.infNFe.ide.indPres = NF.indPres
            Me.infNFe.ide.procEmi = TProcEmi.Item0
            ' verProc is the running application's assembly version, written as four dot-separated
            ' numbers.
            Me.infNFe.ide.verProc = My.Application.Info.Version.ToString

            ' A non-empty justification requires DataContingencia to have a value, because .Value
            ' on an empty Nullable throws InvalidOperationException.
            If Not String.IsNullOrEmpty(NF.JustificativaContingencia) Then
                Me.infNFe.ide.xJust = NF.JustificativaContingencia
                Me.infNFe.ide.dhCont = NF.DataContingencia.Value.ToString("yyyy-MM-ddTHH:mm:sszzz")
            End If



            ' Declared here but created only just before AddicionaItens, which receives the same
            ' object to fill.
            Dim tmpTotal As TNFeInfNFeTotal

            If Not NF.NFRef Is Nothing Then
                If NF.NFRef.Length > 0 Then
                    ' The output array has the same length as the input. Null input entries leave
                    ' Nothing in their slot, and an entry whose TipoDocumento matches none of the
                    ' four branches gets an empty TNFeInfNFeIdeNFref.
                    ReDim Me.infNFe.ide.NFref(NF.NFRef.Length - 1)

                    For i = 0 To NF.NFRef.Length - 1
                        If NF.NFRef(i) IsNot Nothing Then
                            Me.infNFe.ide.NFref(i) = New TNFeInfNFeIdeNFref
                            ' Each reference is a choice element: Item holds the value and
                            ' ItemElementName tells the serializer which tag to write, so the two
                            ' must always be set together. A referenced NF-e is just its access
                            ' key string.
                            If NF.NFRef(i).TipoDocumento = Model.TipoDocumento.NFe Then
                                Me.infNFe.ide.NFref(i).Item = NF.NFRef(i).ChaveAcesso
                                Me.infNFe.ide.NFref(i).ItemElementName = ItemChoiceType2.refNFe
                            ElseIf NF.NFRef(i).TipoDocumento = Model.TipoDocumento.ECF Then
                                Me.infNFe.ide.NFref(i).Item = New TNFeInfNFeIdeNFrefRefECF
                                Me.infNFe.ide.NFref(i).ItemElementName = ItemChoiceType2.refECF

                                ' CType to the concrete type lets the With block fill the object
                                ' that was just stored in the Object-typed Item.
                                With CType(Me.infNFe.ide.NFref(i).Item, TNFeInfNFeIdeNFrefRefECF)
                                    .mod = NF.NFRef(i).ModECF
                                    .nCOO = NF.NFRef(i).nCOO
                                    .nECF = NF.NFRef(i).nECF
                                End With
                            ElseIf NF.NFRef(i).TipoDocumento = Model.TipoDocumento.NF Then
                                Me.infNFe.ide.NFref(i).Item = New TNFeInfNFeIdeNFrefRefNF
                                Me.infNFe.ide.NFref(i).ItemElementName = ItemChoiceType2.refNF

                                With CType(Me.infNFe.ide.NFref(i).Item, TNFeInfNFeIdeNFrefRefNF)
                                    .mod = NF.NFRef(i).modNF
                                    .AAMM = NF.NFRef(i).aAMM
                                    ' For this reference type the CPFCNPJ value always goes to the
                                    ' CNPJ field, whatever its length.
                                    .CNPJ = NF.NFRef(i).CPFCNPJ
                                    .cUF = NF.NFRef(i).cUF
                                    .nNF = NF.NFRef(i).nNF
                                    .serie = NF.NFRef(i).serie
                                End With

                            ElseIf NF.NFRef(i).TipoDocumento = Model.TipoDocumento.NFP Then
                                Me.infNFe.ide.NFref(i).Item = New TNFeInfNFeIdeNFrefRefNFP
                                Me.infNFe.ide.NFref(i).ItemElementName = ItemChoiceType2.refNFP

                                With CType(Me.infNFe.ide.NFref(i).Item, TNFeInfNFeIdeNFrefRefNFP)
                                    .mod = NF.NFRef(i).ModNFP
                                    .AAMM = NF.NFRef(i).aAMM
                                    .Item = NF.NFRef(i).CPFCNPJ
                                    ' The tag is chosen by length: more than 11 characters, such
                                    ' as a 14-digit CNPJ, selects CNPJ, and 11 or fewer selects
                                    ' CPF. A Nothing CPFCNPJ throws here.
                                    If NF.NFRef(i).CPFCNPJ.Length > 11 Then
                                        .ItemElementName = ItemChoiceType1.CNPJ
                                    Else
                                        .ItemElementName = ItemChoiceType1.CPF
                                    End If

                                    .cUF = NF.NFRef(i).cUF
                                    .nNF = NF.NFRef(i).nNF
                                    .serie = NF.NFRef(i).serie
                                    .IE = NF.NFRef(i).IE
                                End With

                            End If
                        End If
                    Next
                End If
            End If



            Me.infNFe.emit = New TNFeInfNFeEmit

            ' The tag is chosen by Util.ValidaCPF on the raw value: a value it accepts as a CPF is
            ' tagged CPF, and anything else is tagged CNPJ.
            Me.infNFe.emit.Item = NF.EmissorCNPJ
            If Util.ValidaCPF(Me.infNFe.emit.Item) Then
                Me.infNFe.emit.ItemElementName = ItemChoiceType3.CPF
            Else
                Me.infNFe.emit.ItemElementName = ItemChoiceType3.CNPJ
            End If

            Me.infNFe.emit.xNome = NF.EmissorRazaoSocial
            Me.infNFe.emit.xFant = Util.TrataCaracters(NF.EmissorNomeFantasia)
            Me.infNFe.emit.IE = Util.TrataCaracters(NF.EmissorInscricaoEstadual)
            Me.infNFe.emit.CRT = NF.EmissorRegimeTributario

            Me.infNFe.emit.enderEmit = New TEnderEmi

            Me.infNFe.emit.enderEmit.xLgr = Util.TrataCaracters(NF.EmissorLogradouro)
            Me.infNFe.emit.enderEmit.nro = Util.TrataCaracters(NF.EmissorNumLogradouro)
            Me.infNFe.emit.enderEmit.xBairro = Util.TrataCaracters(NF.EmissorBairro)
            Me.infNFe.emit.enderEmit.cMun = NF.EmissorCodigoCidade
            Me.infNFe.emit.enderEmit.xMun = Util.TrataCaracters(NF.EmissorCidade)
            Me.infNFe.emit.enderEmit.UF = NF.EmissorUF
            Me.infNFe.emit.enderEmit.CEP = Util.TrataCaracters(NF.EmissorCEP)
            ' The country is fixed to Brazil. Setting the Specified flags makes XmlSerializer emit
            ' cPais and xPais, which it would otherwise leave out.
            Me.infNFe.emit.enderEmit.cPais = TEnderEmiCPais.Item1058
            Me.infNFe.emit.enderEmit.xPais = "Brasil"
            Me.infNFe.emit.enderEmit.cPaisSpecified = True
            Me.infNFe.emit.enderEmit.xPaisSpecified = True
            If Not String.IsNullOrEmpty(NF.EmissorFone) Then Me.infNFe.emit.enderEmit.fone = Util.TrataCaracters(NF.EmissorFone)

            ' The dest element exists only when a recipient document number is given; otherwise
            ' the Else branch marks a final-consumer sale with idDest 1 and no dest.
            If Not String.IsNullOrEmpty(NF.DestCNPJ) Then

                Me.infNFe.dest = New TNFeInfNFeDest

                Me.infNFe.dest.Item = Util.TrataCaracters(NF.DestCNPJ)
                ' Exactly 11 characters means CPF, and any other length, including 14, falls to
                ' the CNPJ branch. The length is checked on the raw NF.DestCNPJ, while Item holds
                ' the TrataCaracters result.
                If NF.DestCNPJ.Length = 11 Then
                    Me.infNFe.dest.ItemElementName = ItemChoiceType4.CPF

                    ' Model 65 always gives indIEDest Item9 with ConsumidorFinal, for a CPF
                    ' recipient here and for a CNPJ recipient below, whether or not an IE is
                    ' present.
                    If NF.Modelo = "65" Then
                        Me.infNFe.dest.indIEDest = TNFeInfNFeDestIndIEDest.Item9
                        Me.infNFe.ide.indFinal = TNFeInfNFeIdeIndFinal.ConsumidorFinal
                    Else

                        ' The operation nature is compared as exact text, so any difference in
                        ' case or spacing sends a CPF recipient to the Item1/Normal branch with
                        ' its IE written.
                        If NF.NaturezaOpercao = "EMIS.DOC.FISCAL OPER.TAMBEM REGISTRADA EM ECF" Then
                            If String.IsNullOrEmpty(NF.DestInscricaoEstadual) Then 'Pessoa Física Destinatária
                                Me.infNFe.dest.indIEDest = TNFeInfNFeDestIndIEDest.Item9
                                Me.infNFe.ide.indFinal = TNFeInfNFeIdeIndFinal.ConsumidorFinal
                            Else
                                Me.infNFe.dest.indIEDest = TNFeInfNFeDestIndIEDest.Item9
                                Me.infNFe.dest.IE = Util.TrataCaracters(NF.DestInscricaoEstadual)
                                Me.infNFe.ide.indFinal = TNFeInfNFeIdeIndFinal.ConsumidorFinal
                            End If
                        Else
                            Me.infNFe.dest.indIEDest = TNFeInfNFeDestIndIEDest.Item1
                            Me.infNFe.dest.IE = Util.TrataCaracters(NF.DestInscricaoEstadual)
                            Me.infNFe.ide.indFinal = TNFeInfNFeIdeIndFinal.Normal
                        End If

                    End If
                Else
                    Me.infNFe.dest.ItemElementName = ItemChoiceType4.CNPJ

                    If NF.Modelo = "65" Then
                        Me.infNFe.dest.indIEDest = TNFeInfNFeDestIndIEDest.Item9
                        Me.infNFe.ide.indFinal = TNFeInfNFeIdeIndFinal.ConsumidorFinal
                    Else

                        'NF-e DF CNPJ sem IE tem valores diferentes
                        If String.IsNullOrEmpty(NF.DestInscricaoEstadual) AndAlso NF.DestUF = "DF" Then

                            ' For a DF CNPJ recipient without an IE, the ECF-registered nature
                            ' still gives Item9 with ConsumidorFinal, and any other nature gives
                            ' Item2 with Normal.
                            If NF.NaturezaOpercao = "EMIS.DOC.FISCAL OPER.TAMBEM REGISTRADA EM ECF" Then
                                Me.infNFe.dest.indIEDest = TNFeInfNFeDestIndIEDest.Item9
                                Me.infNFe.ide.indFinal = TNFeInfNFeIdeIndFinal.ConsumidorFinal
                            Else
                                Me.infNFe.dest.indIEDest = TNFeInfNFeDestIndIEDest.Item2
                                Me.infNFe.ide.indFinal = TNFeInfNFeIdeIndFinal.Normal
                            End If

                        ElseIf String.IsNullOrEmpty(NF.DestInscricaoEstadual) Then '(IE vazia no destinatário)
                            ' Outside DF, a CNPJ recipient with an empty IE is treated like a
                            ' final consumer: Item9, and no IE element is set.
                            Me.infNFe.dest.indIEDest = TNFeInfNFeDestIndIEDest.Item9
                            Me.infNFe.ide.indFinal = TNFeInfNFeIdeIndFinal.ConsumidorFinal
                        Else
                            ' A CNPJ recipient with an IE keeps the IE in both branches, but only
                            ' a nature other than the ECF text makes it Item1 with Normal.
                            If NF.NaturezaOpercao = "EMIS.DOC.FISCAL OPER.TAMBEM REGISTRADA EM ECF" Then
                                Me.infNFe.dest.IE = Util.TrataCaracters(NF.DestInscricaoEstadual)
                                Me.infNFe.dest.indIEDest = TNFeInfNFeDestIndIEDest.Item9
                                Me.infNFe.ide.indFinal = TNFeInfNFeIdeIndFinal.ConsumidorFinal
                            Else
                                Me.infNFe.dest.indIEDest = TNFeInfNFeDestIndIEDest.Item1
                                Me.infNFe.dest.IE = Util.TrataCaracters(NF.DestInscricaoEstadual)
                                Me.infNFe.ide.indFinal = TNFeInfNFeIdeIndFinal.Normal
                            End If
                        End If
                    End If
                End If

                ' Only tpAmb "1" writes the real recipient name; any other environment value
                ' replaces it with the fixed homologation text.
                If Me.infNFe.ide.tpAmb = "1" Then
                    Me.infNFe.dest.xNome = Util.TrataCaracters(NF.DestRazaoSocial)
                Else
                    Me.infNFe.dest.xNome = "NF-E EMITIDA EM AMBIENTE DE HOMOLOGACAO - SEM VALOR FISCAL"
                End If

                Me.infNFe.dest.email = Util.TrataCaracters(NF.DestEmail)

                Me.infNFe.dest.enderDest = New TEndereco

                Me.infNFe.dest.enderDest.xLgr = Util.TrataCaracters(NF.DestLogradouro)
                Me.infNFe.dest.enderDest.nro = Util.TrataCaracters(NF.DestNumLogradouro)
                Me.infNFe.dest.enderDest.xCpl = Util.TrataCaracters(NF.DestComplemento)
                Me.infNFe.dest.enderDest.xBairro = Util.TrataCaracters(NF.DestBairro)
                ' The municipality code is converted with ToString under the NF-e culture set at
                ' the start.
                Me.infNFe.dest.enderDest.cMun = NF.DestCodigoMunIBGE.ToString
                Me.infNFe.dest.enderDest.xMun = Util.TrataCaracters(NF.DestNomCid)
                Me.infNFe.dest.enderDest.UF = NF.DestUF
                Me.infNFe.dest.enderDest.CEP = Util.TrataCaracters(NF.DestCEP)
                Me.infNFe.dest.enderDest.cPais = Tpais.Item1058
                Me.infNFe.dest.enderDest.xPais = "Brasil"
                Me.infNFe.dest.enderDest.cPaisSpecified = True

                Me.infNFe.dest.enderDest.fone = Util.TrataCaracters(NF.DestFone)

                ' idDest comes from the caller only here; a note without a recipient gets 1 in the
                ' Else branch.
                Me.infNFe.ide.idDest = NoTipoOperacao

            Else
                Me.infNFe.ide.indFinal = TNFeInfNFeIdeIndFinal.ConsumidorFinal
                Me.infNFe.ide.idDest = 1
            End If

            If Not String.IsNullOrEmpty(NF.CnpjOuCpfAutXML) Then
                ' At most one authorized reader is written: exactly 14 characters is tagged CNPJ,
                ' and any other length is tagged CPF.
                ReDim Me.infNFe.autXML(0)
                Me.infNFe.autXML(0) = New TNFeInfNFeAutXML

                If NF.CnpjOuCpfAutXML.Length = 14 Then
                    Me.infNFe.autXML(0).Item = NF.CnpjOuCpfAutXML
                    Me.infNFe.autXML(0).ItemElementName = ItemChoiceType6.CNPJ
                Else
                    Me.infNFe.autXML(0).Item = NF.CnpjOuCpfAutXML
                    Me.infNFe.autXML(0).ItemElementName = ItemChoiceType6.CPF
                End If

            End If


            tmpTotal = New TNFeInfNFeTotal

            ' tmpTotal is passed as the same object that is later assigned to total, so whatever
            ' AddicionaItens puts into it is what the document carries.
            Me.infNFe.det = AddicionaItens(NF.NFIten.ToList, tmpTotal, NF.DestCNPJ, NF.Modelo, IcNaoGerarGrupoPartilhaICMSUFDestino, NF.NaturezaOpercao)

            ' cobr and pag are built only when the model supplies invoices or payments; otherwise
            ' they stay Nothing.
            If Not IsNothing(NF.Fatura) Then Me.infNFe.cobr = AddicionaFaturas(NF.Fatura)

            If Not IsNothing(NF.Pagamento) Then Me.infNFe.pag = AddicionaPagamentos(NF.Pagamento)

            ' Assigned after the items so that it already holds their totals; in offline mode
            ' GeraQrCode reads ICMSTot.vNF from here.
            Me.infNFe.total = tmpTotal


            Me.infNFe.transp = New TNFeInfNFeTransp

            ' transp and modFrete are always written, even when no carrier data exists.
            Me.infNFe.transp.modFrete = NF.modFrete


            ' The carrier group is created only when a carrier name, plate or volume field is
            ' present; a CNPJ, CPF, IE or address alone does not trigger it.
            If Not String.IsNullOrEmpty(NF.TranspxNome) OrElse _
                    Not String.IsNullOrEmpty(NF.TranspVeicplaca) OrElse _
                    NF.TranspVolqVol.HasValue OrElse _
                    Not String.IsNullOrEmpty(NF.TranspVolesp) OrElse _
                    Not String.IsNullOrEmpty(NF.TranspVolmarca) OrElse _
                    Not String.IsNullOrEmpty(NF.TranspVolnVol) OrElse _
                    NF.TranspVolpesoL.HasValue OrElse _
                    NF.TranspVolpesoB.HasValue Then


                Me.infNFe.transp.transporta = New TNFeInfNFeTranspTransporta

                If Not String.IsNullOrEmpty(NF.TranspCNPJ) Then
                    Me.infNFe.transp.transporta.Item = NF.TranspCNPJ
                    Me.infNFe.transp.transporta.ItemElementName = ItemChoiceType7.CNPJ
                End If

                ' When both CNPJ and CPF are filled, the CPF wins because it is assigned second
                ' into the same Item.
                If Not String.IsNullOrEmpty(NF.TranspCPF) Then
                    Me.infNFe.transp.transporta.Item = NF.TranspCPF
                    Me.infNFe.transp.transporta.ItemElementName = ItemChoiceType7.CPF
                End If

                Me.infNFe.transp.transporta.xNome = Util.TrataCaracters(NF.TranspxNome)
                Me.infNFe.transp.transporta.IE = Util.TrataCaracters(NF.TranspIE)
                Me.infNFe.transp.transporta.xEnder = Util.TrataCaracters(NF.TranspxEnder)
                Me.infNFe.transp.transporta.xMun = Util.TrataCaracters(NF.TranspxMun)
                Me.infNFe.transp.transporta.UF = Util.TrataCaracters(NF.TranspUF)

                If Not String.IsNullOrEmpty(NF.TranspVeicplaca) Then

                    Dim tmpTNFeInfNFeTranspVeicTransp As New TVeiculo

                    tmpTNFeInfNFeTranspVeicTransp.placa = NF.TranspVeicplaca
                    tmpTNFeInfNFeTranspVeicTransp.UF = NF.TranspVeicUF
                    tmpTNFeInfNFeTranspVeicTransp.RNTC = NF.TranspVeicRNTC

                    ' The vehicle is the only entry in the Items choice array, paired by index
                    ' with ItemsElementName(0), so both arrays must keep the same length.
                    ReDim Me.infNFe.transp.Items(0)
                    Me.infNFe.transp.Items(0) = tmpTNFeInfNFeTranspVeicTransp

                    ReDim Me.infNFe.transp.ItemsElementName(0)
                    Me.infNFe.transp.ItemsElementName(0) = ItemsChoiceType5.veicTransp

                End If

                ' A carrier name or plate alone leaves vol unset; at least one volume field is
                ' needed for the single vol entry.
                If NF.TranspVolqVol.HasValue OrElse _
                    Not String.IsNullOrEmpty(NF.TranspVolesp) OrElse _
                    Not String.IsNullOrEmpty(NF.TranspVolmarca) OrElse _
                    Not String.IsNullOrEmpty(NF.TranspVolnVol) OrElse _
                    NF.TranspVolpesoL.HasValue OrElse _
                    NF.TranspVolpesoB.HasValue Then

                    ReDim Me.infNFe.transp.vol(0)
                    Me.infNFe.transp.vol(0) = New TNFeInfNFeTranspVol

                    If NF.TranspVolqVol.HasValue Then Me.infNFe.transp.vol(0).qVol = NF.TranspVolqVol.Value.ToString
                    Me.infNFe.transp.vol(0).esp = NF.TranspVolesp
                    Me.infNFe.transp.vol(0).marca = NF.TranspVolmarca
                    Me.infNFe.transp.vol(0).nVol = NF.TranspVolnVol
                    ' The format gives three decimals and at least one integer digit, so 12.5
                    ' becomes "12.500" with the culture's separator, and -2 becomes "(2.000)".
                    If NF.TranspVolpesoL.HasValue Then Me.infNFe.transp.vol(0).pesoL = NF.TranspVolpesoL.Value.ToString("#0.000;(#0.000)")
                    If NF.TranspVolpesoB.HasValue Then Me.infNFe.transp.vol(0).pesoB = NF.TranspVolpesoB.Value.ToString("#0.000;(#0.000)")

                End If


            End If


            ' infAdic is always created, but infCpl is set only for a non-empty description, with
            ' surrounding whitespace removed.
            Me.infNFe.infAdic = New TNFeInfNFeInfAdic

            If Not String.IsNullOrEmpty(NF.DsInformacaoAdicional) Then Me.infNFe.infAdic.infCpl = NF.DsInformacaoAdicional.Trim

            ' Assinar runs only after all infNFe content is set and before the QR code, whose
            ' offline form reads Me.Signature.
            Me.Assinar(SerialNumber, "", "")

            ' Only model 65 gets infNFeSupl; for model 55 it stays Nothing.
            If NF.Modelo = "65" Then 'NFC-e
                GeraQrCode(NF.TipoEmissao, Me.infNFe.ide.tpAmb, cIdToken, Token)
            End If


        Catch ex As Exception
            Throw ex
        Finally
            ' Restores the caller's culture on both success and failure, so the regional culture
            ' never leaks out of the constructor.
            Threading.Thread.CurrentThread.CurrentCulture = CulturaDoChamador
        End Try

    End Sub


    ''' <summary>
    ''' Replaces infNFeSupl with a new object, then fills it for Normal or OFFLINE emission. The
    ''' ambiente argument goes into the payload, while the URL helper is told homologation only when
    ''' infNFe.ide.tpAmb is "2".
    ''' </summary>
    Sub GeraQrCode(TipoEmissao As TNFeInfNFeIdeTpEmis, ambiente As String, cIdToken As String, Token As String)

        Dim stringParaQrcode As String

        Me.infNFeSupl = New TNFeInfNFeSupl

        If TipoEmissao = TNFeInfNFeIdeTpEmis.Normal Then

            ' The online payload is key|2|tpAmb|cIdToken. The hash input is that payload followed
            ' directly by Token, with no separator. With key K, tpAmb 1, id 7 and token ABC,
            ' "K|2|1|7ABC" is hashed and the query becomes "?p=K|2|1|7|" plus 40 hex characters.
            stringParaQrcode = Me.infNFe.Id.Replace("NFe", "") & "|2|" & ambiente & "|" & cIdToken
            stringParaQrcode = "?p=" & stringParaQrcode & "|" & getSHA1Hash(stringParaQrcode & Token)
            ' The same helper is called with True for this prefix and with False for urlChave; the
            ' query string is appended to what it returns.
            stringParaQrcode = Util.GetConsultaNFCe(Me.infNFe.emit.enderEmit.UF, Me.infNFe.ide.tpAmb = "2", True) + stringParaQrcode

            ' The XmlDocument only serves to create a CDATA node, so the URL's characters are
            ' written into the XML without entity escaping.
            Dim xmlDoc As New XmlDocument


            infNFeSupl.qrCode = xmlDoc.CreateCDataSection(stringParaQrcode)
            infNFeSupl.urlChave = Util.GetConsultaNFCe(Me.infNFe.emit.enderEmit.UF, Me.infNFe.ide.tpAmb = "2", False)

        ElseIf TipoEmissao = TNFeInfNFeIdeTpEmis.OFFLINE Then

            'chave de acesso (44)
            'versão do QR Code (1)
            'tpAmb (1)
            'dia da emissão de uma NF-e a partir do dhEmi - AA (2) -  - exemplo dia 5 fica 05
            'valor total da NF-e  - vNF (em moeda nacional) – largura variável de 1 a 15 dígitos inteiros separados com ponto e mais dois
            'dígitos decimais e não pode ocorrer o padrão (X.00)
            'digest value da NF-e (em base64) transformado em caracteres hexadecimais
            'identificador do CSC
            'código hash do QR Code - em caracteres hexadecimais.  
            'O QR Code é calculado com base no conteúdo do campo chNFe, versão do QR Code, tpAmb, cDest/CPF do consumidor (a ser enviado apenas para NFC-e),
            'dEmi (a ser enviado apenas para NF-e em contingência offline), vNF (a ser enviado apenas para NF-e em contingência offline), digVal (a ser enviado apenas
            'para NF-e em contingência offline em hexadecimais).

            'chNFe|nVersão|tpAmb|dEmi|vNF|DigVal|cIdToken|hash SHA1

            'Os campos cDest, dEmi, vNF, digVal somente serão informados para reduzir o tamanho do QRCode caso a impressão da mensagem pela NFC-e
            'seja em papel de bobina.
            'Exemplo, informações a serem obtidas:
            'vNF: 249.99
            'digest value: 4zMD6LQ7Y/j1+l4YoFu6A00H9y0=
            'CSC: 000001
            'TokenCSC: EXEMPLODEIDENTIFICADORDOCSC
            'Tp Amb: 1
            'Dia da emissão: 10
            'código verificador da chave: 4
            'Concatenação de valores para Hash: 33101104647810000154650100000019514299393441|2|1|10|249.99|4zMD6LQ7Y/j1+l4YoFu6A00H9y0=|000001EXEMPLODEIDENTIFICADORDOCSC
            'Hash: d0e0d5848d814a9c665e3f17699bdb635e37d621
            'Parâmetro QR Code
            'p=33101104647810000154650100000019514299393441|2|1|10|249.99|4zMD6LQ7Y/j1+l4YoFu6A00H9y0=|000001|d0e0d5848d814a9c665e3f17699bdb635e37d621
            'parâmetro urlChaveconsulta =www.fazenda.mg.gov.br/nfce/consulta

            stringParaQrcode = Me.infNFe.Id.Replace("NFe", "") & "|2|" & ambiente & "|" & _
                               Me.infNFe.ide.dhEmi.Substring(8, 2) & "|" & _
                               Me.infNFe.total.ICMSTot.vNF & "|" & _
                               StrToHex(Convert.ToBase64String(Me.Signature.SignedInfo.Reference.DigestValue)) & "|" & _
                               cIdToken

            '2 - Numero da versão do QRCode
            '1 - tpAmb

            stringParaQrcode = "?p=" & stringParaQrcode & "|" & getSHA1Hash(stringParaQrcode & Token)
            ' By this point the offline payload also holds dhEmi.Substring(8, 2), which on the
            ' yyyy-MM-dd layout is the two-digit day, vNF exactly as stored, and the StrToHex form
            ' of the base64 digest. The URL prefix is then added just as in the online branch.
            stringParaQrcode = Util.GetConsultaNFCe(Me.infNFe.emit.enderEmit.UF, Me.infNFe.ide.tpAmb = "2", True) + stringParaQrcode

            Dim xmlDoc As New XmlDocument


            ' As in the online branch, the CDATA node keeps the full URL unescaped in the qrCode
            ' element.
            infNFeSupl.qrCode = xmlDoc.CreateCDataSection(stringParaQrcode)
            infNFeSupl.urlChave = Util.GetConsultaNFCe(Me.infNFe.emit.enderEmit.UF, Me.infNFe.ide.tpAmb = "2", False)


        Else
            ' Any other emission type throws, leaving infNFeSupl as the empty object created at
            ' the top of this method.
            Throw New Exception("O tipo de emissão : " & TipoEmissao & " não foi implementado")
        End If

    End Sub


    ''' <summary>
    ''' Writes each character's Asc code as lowercase hex without padding. Every base64 character
    ''' lies between "+" (43) and "z" (122), so each one gives exactly two digits: "A" gives "41",
    ''' "/" gives "2f" and "=" gives "3d". The output is twice the input length.
    ''' </summary>
    Function StrToHex(ByVal Text As String) As String
        Dim i As Integer

        StrToHex = String.Empty

        For i = 0 To Text.Length - 1
            StrToHex = StrToHex & Asc(Text.Substring(i, 1)).ToString("x")
        Next i
    End Function

    ''' <summary>
    ''' Encoding.ASCII replaces any non-ASCII character with "?" before hashing, so the token and
    ''' payload must be plain ASCII to match another system's hash.
    ''' </summary>
    Function getSHA1Hash(strToHash As String) As String
        Dim sha1ObjParaLeitorNotas As New System.Security.Cryptography.SHA1CryptoServiceProvider

        Dim bytesParaLeitorNotas As Byte() = System.Text.Encoding.ASCII.GetBytes(strToHash)
        bytesParaLeitorNotas = sha1ObjParaLeitorNotas.ComputeHash(bytesParaLeitorNotas)

        Dim hashStringParaLeitorNotas As String = ""

        For Each b As Byte In bytesParaLeitorNotas
            ' "x2" pads each of the 20 SHA-1 bytes to two lowercase digits, so byte 10 becomes
            ' "0a" and the result is always 40 characters.
            hashStringParaLeitorNotas += b.ToString("x2")
        Next
        Return hashStringParaLeitorNotas
    End Function

End Class

End Namespace
