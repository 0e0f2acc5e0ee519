' Builds the DACTE PDF for one authorized CT-e and saves it to disk. GetDACTe finds the processed
' document, turns it into a cteProc and hands it to GetPDF, whose bytes it writes to the Dacte
' folder. GetPDF fills six iTextSharp tables in turn (header, service, parties, cargo, values,
' footer) from infCte and adds them to one document in that order. Campo, Parte, Endereco, Valor
' and DataHora turn fields into cell text and share the border width l. Party and address objects
' arrive as Object and are read by late binding, so each member read must exist on every type
' passed.
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.IO
Imports BriviLio.Valor.Comum

Namespace PDF
''' <summary>
''' DACTE: the printed aid of the authorized CT-e (model 57), laid out from the processed document
''' (cteProc) stored for the access key.
''' </summary>
Public Class DACTE
    Inherits UtilPDF

    ''' <summary>
    ''' Border width, in points, of every cell drawn here, both through Celula and through Campo;
    ''' 0.5 gives a hairline frame around each field.
    ''' </summary>
    Private Const l As Single = 0.5F

    ''' <summary>
    ''' Reads the cteProc of the key from CTe.Ds_XML through DsConexaoLocal (opened when closed and
    ''' left open); when it is not there or has no protocol, from the contingency file
    ''' XmlCteDeContigencia\&lt;key&gt;.xml. Writes the DACTE to Dacte\&lt;key&gt;-Cte.pdf under
    ''' CAMIMHO_ARQUIVOS_COMUNS.
    ''' </summary>
    Public Sub GetDACTe(DsConexaoLocal As SqlClient.SqlConnection, DsChaveCTe As String)

        If DsConexaoLocal.State = ConnectionState.Closed Then DsConexaoLocal.Open()

        ' The NULL test in the query means a key whose XML is empty returns no row, so
        ' ExecuteScalar gives Nothing rather than DBNull, and the single Nothing check below
        ' covers both a missing key and an empty column.
        Dim cmd As New SqlClient.SqlCommand("select Ds_XML from CTe where Ds_ChaveCTe = @Ds_ChaveCTe And Not Ds_XML Is NULL", DsConexaoLocal)
        cmd.Parameters.Add(New SqlClient.SqlParameter("@Ds_ChaveCTe", DsChaveCTe))
        Dim cteXml As Byte() = cmd.ExecuteScalar

        Dim proc As XML.cteProc
        ' The stored XML counts as processed only when its UTF-8 text contains the protCTe opening
        ' tag after its first character; a CT-e stored without its protocol falls through to the
        ' contingency file.
        If Not IsNothing(cteXml) AndAlso Text.Encoding.UTF8.GetString(cteXml).IndexOf("<protCTe versao") > 0 Then
            proc = Deserializar(New XML.cteProc, cteXml)
        ElseIf File.Exists(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlCteDeContigencia\" & DsChaveCTe & ".xml") Then
            ' Reached when the table has no XML, or XML without a protocol; the file is read by
            ' cteProc's own loader rather than by Deserializar.
            proc = XML.cteProc.LerArqvuivo(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlCteDeContigencia\" & DsChaveCTe & ".xml")
        Else
            ' Neither source holds the document, and the message carries the key so the failing
            ' CT-e can be identified.
            Throw New Exception("Não foi encontrado o Xml autorizado do Cte com a chave : " & DsChaveCTe)
        End If

        ' CreateDirectory does nothing when the folder already exists, so it can run on every
        ' call, and WriteAllBytes then replaces any earlier PDF for the same key.
        Directory.CreateDirectory(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Dacte")
        File.WriteAllBytes(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Dacte\" & DsChaveCTe & "-Cte.pdf", GetPDF(proc))

    End Sub

    ''' <summary>
    ''' One A4 page of boxed fields: issuer and identification, key with its bar code and the
    ''' authorization protocol, route, the parties and the taker, cargo, values, ICMS, documents.
    ''' </summary>
    Public Function GetPDF(proc As XML.cteProc) As Byte()

        Dim inf As XML.TCTeInfCte = proc.CTe.infCte
        ' Id is written as "CTe" followed by the access key, so removing "CTe" leaves the bare key
        ' used both for the bar code and for the key box.
        Dim chave As String = inf.Id.Replace("CTe", "")
        ' A4 with 28-point margins on all four sides, about one centimetre each.
        Dim doc As New Document(PageSize.A4, 28, 28, 28, 28)
        Dim ms As New MemoryStream
        ' The writer is kept for its DirectContent, which the bar code image is drawn with; the
        ' PDF bytes themselves go to ms.
        Dim pdfDoc As PdfWriter = PdfWriter.GetInstance(doc, ms)
        doc.Open()

        'Cabeçalho: emitente e identificação
        Dim Cab As New PdfPTable(2)
        ' Two columns and four cells give two full rows: issuer beside identification, then bar
        ' code beside key and protocol. PdfPTable does not render an incomplete row, so the cells
        ' must come in pairs.
        Cab.WidthPercentage = 100
        ' Endereco receives a TEndeEmi here and a TEndereco for the parties, so the late-bound
        ' members it reads must exist on both types.
        Cab.AddCell(Celula(inf.emit.xNome & vbLf & Endereco(inf.emit.enderEmit) & vbLf & "CNPJ: " & inf.emit.CNPJ & "   IE: " & inf.emit.IE, 9, l, Element.ALIGN_LEFT))
        Cab.AddCell(Celula("DACTE" & vbLf & "Documento Auxiliar do Conhecimento de Transporte Eletrônico" & vbLf &
                           "Modelo 57   Série " & inf.ide.serie & "   Número " & inf.ide.nCT & vbLf & "Emissão " & DataHora(inf.ide.dhEmi), 9, l, Element.ALIGN_CENTER))

        'Chave de acesso (código de barras CODE-128) e protocolo de autorização
        Dim Barras As New Barcode128
        Barras.Code = chave
        ' With no font set, Barcode128 draws only the bars, and the key's digits appear in the
        ' text cell beside them instead.
        Barras.Font = Nothing
        ' The True argument scales the image to fit the cell width; Nothing for both colours keeps
        ' the default black bars.
        Dim CelBarras As New PdfPCell(Barras.CreateImageWithBarcode(pdfDoc.DirectContent, Nothing, Nothing), True)
        CelBarras.Padding = 4
        Cab.AddCell(CelBarras)
        Dim Protocolo As String = ""
        ' The protocol stays empty for a cteProc without protCTe or infProt, and the box then
        ' shows its label with a blank line.
        If Not IsNothing(proc.protCTe) AndAlso Not IsNothing(proc.protCTe.infProt) Then Protocolo = proc.protCTe.infProt.nProt & " - " & DataHora(proc.protCTe.infProt.dhRecbto)
        Cab.AddCell(Celula("Chave de acesso" & vbLf & chave & vbLf & "Protocolo de autorização de uso" & vbLf & Protocolo, 9, l, Element.ALIGN_CENTER))

        'Prestação
        Dim Ide As New PdfPTable(4)
        Ide.WidthPercentage = 100
        Ide.AddCell(Campo("CFOP - Natureza da operação", inf.ide.CFOP & " - " & inf.ide.natOp))
        ' ToString writes the enum member names, not the XML codes; a tpServ of Subcontratacao
        ' prints "Subcontratacao", not "1".
        Ide.AddCell(Campo("Modal / Tipo do serviço", inf.ide.modal.ToString & " / " & inf.ide.tpServ.ToString))
        Ide.AddCell(Campo("Início da prestação", inf.ide.xMunIni & " - " & inf.ide.UFIni))
        Ide.AddCell(Campo("Término da prestação", inf.ide.xMunFim & " - " & inf.ide.UFFim))

        'Participantes: remetente, destinatário e, quando há, expedidor e recebedor
        Dim Partes As New PdfPTable(2)
        Partes.WidthPercentage = 100
        Partes.AddCell(Parte("Remetente", inf.[rem]))
        Partes.AddCell(Parte("Destinatário", inf.dest))
        ' Expedidor and Recebedor are added together so that the two-column row stays complete;
        ' when only one exists, the other prints as a blank labelled cell from Parte.
        If Not IsNothing(inf.exped) OrElse Not IsNothing(inf.receb) Then
            Partes.AddCell(Parte("Expedidor", inf.exped))
            Partes.AddCell(Parte("Recebedor", inf.receb))
        End If
        Dim Tomador As Object = Nothing
        ' Only toma3 is checked. When ide.Item holds anything else, or the party it names is
        ' absent, Tomador stays Nothing and the taker box prints blank.
        If TypeOf inf.ide.Item Is XML.TCTeInfCteIdeToma3 Then
            Select Case CType(inf.ide.Item, XML.TCTeInfCteIdeToma3).toma
                Case XML.TCTeInfCteIdeToma3Toma.Remetente : Tomador = inf.[rem]
                Case XML.TCTeInfCteIdeToma3Toma.Expedidor : Tomador = inf.exped
                Case XML.TCTeInfCteIdeToma3Toma.Recebedor : Tomador = inf.receb
                Case XML.TCTeInfCteIdeToma3Toma.Destinatario : Tomador = inf.dest
            End Select
        End If
        Dim CelTomador As PdfPCell = Parte("Tomador do serviço", Tomador)
        ' Spanning both columns makes the taker a full row of its own, which works because every
        ' party cell before it was added in pairs.
        CelTomador.Colspan = 2
        Partes.AddCell(CelTomador)

        'Carga
        Dim Carga As New PdfPTable(3)
        Carga.WidthPercentage = 100
        ' TryCast leaves Norm as Nothing when infCte.Item is not an infCTeNorm, and both the cargo
        ' section and the documents section then print empty.
        Dim Norm As XML.TCTeInfCteInfCTeNorm = TryCast(inf.Item, XML.TCTeInfCteInfCTeNorm)
        Dim Docs As String = ""
        If Not IsNothing(Norm) AndAlso Not IsNothing(Norm.infCarga) Then
            Dim Quantidades As String = ""
            If Not IsNothing(Norm.infCarga.infQ) Then
                For Each q In Norm.infCarga.infQ
                    ' Quantities are printed as written rather than through Valor, with the unit's
                    ' enum name: tpMed "PESO", qCarga "1200.0000" and cUnid KG give "PESO:
                    ' 1200.0000 KG".
                    Quantidades &= q.tpMed & ": " & q.qCarga & " " & q.cUnid.ToString & vbLf
                Next
            End If
            Carga.AddCell(Campo("Produto predominante", Norm.infCarga.proPred))
            Carga.AddCell(Campo("Valor total da carga", Valor(Norm.infCarga.vCarga)))
            Carga.AddCell(Campo("Quantidades", Quantidades.TrimEnd))
        Else
            Dim SemCarga As PdfPCell = Campo("Carga", "")
            ' The single cell spans all three columns so that the table still has one full row.
            SemCarga.Colspan = 3
            Carga.AddCell(SemCarga)
        End If
        If Not IsNothing(Norm) AndAlso Not IsNothing(Norm.infDoc) AndAlso Not IsNothing(Norm.infDoc.Items) Then
            ' Items holds plain objects. After the TypeOf test, chave, or descOutros and nDoc, are
            ' read by late binding, one line per document.
            For Each d In Norm.infDoc.Items
                If TypeOf d Is XML.TCTeInfCteInfCTeNormInfDocInfNFe Then
                    Docs &= "NF-e " & d.chave & vbLf
                Else
                    Docs &= d.descOutros & " " & d.nDoc & vbLf
                End If
            Next
        End If

        'Valores da prestação e imposto
        Dim Valores As New PdfPTable(4)
        Valores.WidthPercentage = 100
        Dim Componentes As String = ""
        If Not IsNothing(inf.vPrest.Comp) Then
            For Each c In inf.vPrest.Comp
                ' Each component becomes one line; for example, xNome "FRETE PESO" with vComp
                ' "250.5" gives "FRETE PESO: 250,50". The TrimEnd below drops the last line feed.
                Componentes &= c.xNome & ": " & Valor(c.vComp) & vbLf
            Next
        End If
        Valores.AddCell(Campo("Componentes do valor da prestação", Componentes.TrimEnd))
        Valores.AddCell(Campo("Valor total do serviço", Valor(inf.vPrest.vTPrest)))
        Valores.AddCell(Campo("Valor a receber", Valor(inf.vPrest.vRec)))
        Dim Icms As String = ""
        If Not IsNothing(inf.imp) AndAlso Not IsNothing(inf.imp.ICMS) AndAlso Not IsNothing(inf.imp.ICMS.Item) Then
            ' Only ICMS00 is shown in full. For any other group, the box shows the type name
            ' without "TImp", followed by its CST member as text.
            If TypeOf inf.imp.ICMS.Item Is XML.TImpICMS00 Then
                ' The assignment from Object narrows without a cast; the TypeOf test above
                ' guarantees the type.
                Dim i00 As XML.TImpICMS00 = inf.imp.ICMS.Item
                Icms = "Base de cálculo " & Valor(i00.vBC) & vbLf & "Alíquota " & i00.pICMS & "%" & vbLf & "Valor do ICMS " & Valor(i00.vICMS)
            Else
                Icms = inf.imp.ICMS.Item.GetType.Name.Replace("TImp", "") & " CST " & inf.imp.ICMS.Item.CST.ToString
            End If
        End If
        Valores.AddCell(Campo("ICMS", Icms))

        'Documentos originários e observações
        Dim Rodape As New PdfPTable(1)
        Rodape.WidthPercentage = 100
        Rodape.AddCell(Campo("Documentos originários", Docs.TrimEnd))
        Dim Obs As String = ""
        If Not IsNothing(inf.compl) Then Obs = inf.compl.xObs
        ' TAmb.Item2 is the homologation environment, so test documents carry the notice above any
        ' observations.
        If inf.ide.tpAmb = XML.TAmb.Item2 Then Obs = "CT-E EMITIDO EM AMBIENTE DE HOMOLOGACAO - SEM VALOR FISCAL" & vbLf & Obs
        Rodape.AddCell(Campo("Observações", Obs))

        ' The tables enter the document only here, after all of them are built, and this order is
        ' the order they flow down the page.
        doc.Add(Cab)
        doc.Add(Ide)
        doc.Add(Partes)
        doc.Add(Carga)
        doc.Add(Valores)
        doc.Add(Rodape)
        ' Close finishes the PDF into ms, and MemoryStream.ToArray still returns the bytes after
        ' the writer has closed the stream.
        doc.Close()

        Return ms.ToArray
    End Function

    Private Function Campo(Rotulo As String, Texto As String) As PdfPCell
        ' The label is set in 6-point type on a line of its own, with the value in 8-point below
        ' it, both inside one bordered cell.
        Dim frase As New Phrase(Rotulo & vbLf, FonteArial(6))
        frase.Add(New Chunk(Texto, FonteArial(8)))
        Dim cel As New PdfPCell(frase)
        cel.BorderWidth = l
        Return cel
    End Function

    ''' <summary>
    ''' A party (rem, dest, exped, receb): name, CNPJ/CPF, IE and address; blank when absent.
    ''' </summary>
    Private Function Parte(Rotulo As String, p As Object) As PdfPCell
        ' An absent party still yields a labelled cell, so the row counts of the parties table do
        ' not change.
        If IsNothing(p) Then Return Campo(Rotulo, "")
        Dim ender As Object = Nothing
        If TypeOf p Is XML.TCTeInfCteRem Then ender = p.enderReme
        If TypeOf p Is XML.TCTeInfCteDest Then ender = p.enderDest
        If TypeOf p Is XML.TCTeInfCteExped Then ender = p.enderExped
        If TypeOf p Is XML.TCTeInfCteReceb Then ender = p.enderReceb
        ' ItemElementName says which of CNPJ or CPF Item holds, so a person prints as "CPF: "
        ' followed by the number. Every member here is read by late binding on the concrete party
        ' type.
        Return Campo(Rotulo, p.xNome & vbLf & p.ItemElementName.ToString & ": " & p.Item & "   IE: " & p.IE & vbLf & Endereco(ender))
    End Function

    Private Function Endereco(e As Object) As String
        If IsNothing(e) Then Return ""
        ' The pieces are joined without checks, so an empty complement leaves a double space
        ' before the dash, while a missing address gives an empty line instead of an error.
        Return e.xLgr & ", " & e.nro & " " & e.xCpl & " - " & e.xBairro & " - " & e.xMun & "/" & e.UF & "   CEP " & e.CEP
    End Function

    ''' <summary>
    ''' "1500.00" as "1.500,00"; the document's values use a dot for decimals.
    ''' </summary>
    Private Function Valor(v As String) As String
        ' Empty or Nothing values print blank rather than "0,00".
        If String.IsNullOrEmpty(v) Then Return ""
        Return Decimal.Parse(v, Globalization.CultureInfo.InvariantCulture).ToString("N2", New Globalization.CultureInfo("pt-BR"))
    End Function

    ''' <summary>
    ''' The document's own date and time (UTC offset kept as written), or the text as it is.
    ''' </summary>
    Private Function DataHora(d As String) As String
        Dim dt As DateTimeOffset
        ' Text that does not parse, including Nothing or an empty string, comes back unchanged.
        If DateTimeOffset.TryParse(d, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dt) Then Return dt.ToString("dd/MM/yyyy HH:mm:ss")
        Return d
    End Function

End Class
End Namespace
