' Renders an NF-e as an A4 DANFE PDF with iTextSharp. The first GetDANFe finds the authorized XML
' by key and deserializes it into a TNfeProc. It then hands the NFe and protNFe inside it to the
' second overload. That overload lays the page out as a run of full-width tables built by Grade
' and filled with Campo boxes and Celula cells, with Texto captions between them. Amounts pass
' through Valor with the shared pt-BR culture. The drawing overload writes the PDF to disk before
' returning the same bytes, so either entry point leaves that file behind.
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.IO
Imports BriviLio.Valor.Comum

Namespace PDF
''' <summary>
''' Builds the A4 DANFE of an NF-e (model 55): access key with its CODE-128 bar code (set C for the digits), issuer,
''' recipient, tax totals, carrier, items and additional data. The PDF is saved in the Danfe folder
''' as key + "-Nfe.pdf", the name the callers attach to e-mails.
''' </summary>
Public Class DANFe
    Inherits UtilPDF

    ''' <summary>
    ''' pt-BR puts '.' between thousands and ',' before decimals. It is created once and shared by
    ''' every call to Valor.
    ''' </summary>
    Private Shared ReadOnly Cultura As Globalization.CultureInfo = Globalization.CultureInfo.CreateSpecificCulture("pt-BR")

    ''' <summary>
    ''' Looks the note up in the same order as DANFENFCe.GetDANFCe: the backup file first (the
    ''' manifest folder for an incoming note, the contingency folder otherwise, where
    ''' TNfeProc.SalvarBancoHospedadoBriviLio writes it), then the Nfe table on the hosted
    ''' connection, then, for an outgoing note, NotaSaida on DsConexaoLocal. Throws when none has it.
    ''' </summary>
    Public Function GetDANFe(DsConexaoLocal As SqlClient.SqlConnection, ChaveAcesso As String, IcNotaDeEntrada As Boolean) As Byte()
        ' IcNotaDeEntrada picks the folder; for key K an outgoing note looks for
        ' ...\XmlDeContingencia\K.xml. The same path is quoted in the exception below, even though
        ' that branch is only reached when the file is absent.
        Dim CaminhoXml As String = Constante.CAMIMHO_ARQUIVOS_COMUNS & If(IcNotaDeEntrada, "\XmlDeManifestacaoNFe\", "\XmlDeContingencia\") & ChaveAcesso & ".xml"
        If File.Exists(CaminhoXml) Then
            Dim NfeProc As XML.TNfeProc = XML.TNfeProc.LerArqvuivo(CaminhoXml)
            ' A file hit returns here without opening any database connection.
            Return GetDANFe(NfeProc.NFe, NfeProc.protNFe, IcNotaDeEntrada)
        End If

        ' The connection is opened inside the Try, so the Finally closes it whether the lookup
        ' succeeds or throws. DsConexaoLocal belongs to the caller and is not closed by this
        ' method.
        Dim DsConexao As SqlClient.SqlConnection = Util.ObterConxao
        Try
            Dim cmd As New SqlClient.SqlCommand("select DsXML from Nfe where DsChave = @ChaveAcesso", DsConexao)
            cmd.Parameters.Add(New SqlClient.SqlParameter("@ChaveAcesso", ChaveAcesso))
            DsConexao.Open()
            Dim Xml As Object = cmd.ExecuteScalar
            ' ExecuteScalar gives Nothing when no row matches and DBNull when DsXML is null.
            ' Either result sends an outgoing note on to the local NotaSaida table, while an
            ' incoming note falls straight through to the exception.
            If (Xml Is Nothing OrElse IsDBNull(Xml)) AndAlso Not IcNotaDeEntrada Then
                ' The caller may pass the local connection open or closed; it is opened only when
                ' its state is Closed.
                If DsConexaoLocal.State = ConnectionState.Closed Then DsConexaoLocal.Open()
                Dim cmd1 As New SqlClient.SqlCommand("select Ds_XML from NotaSaida where Ds_ChaveNfe = @ChaveAcesso", DsConexaoLocal)
                cmd1.Parameters.Add(New SqlClient.SqlParameter("@ChaveAcesso", ChaveAcesso))
                Xml = cmd1.ExecuteScalar
            End If
            If Xml Is Nothing OrElse IsDBNull(Xml) Then
                Throw New Exception("Não foi possivel encontrar o XML da Nfe " & ChaveAcesso & " no Servidor 'Central', na base local e nem em " & CaminhoXml)
            End If
            ' The value is cast to Byte(), so DsXML and Ds_XML must come back as binary data. The
            ' deserialized protNFe supplies the protocol printed on the page.
            Dim NfeProc As XML.TNfeProc = Util.Deserializar(New XML.TNfeProc, CType(Xml, Byte()))
            Return GetDANFe(NfeProc.NFe, NfeProc.protNFe, IcNotaDeEntrada)
        Finally
            If DsConexao.State = ConnectionState.Open Then DsConexao.Close()
        End Try
    End Function

    ''' <summary>
    ''' Draws the DANFE of the note on A4 pages, saves it and returns its bytes. Without a protocol
    ''' the key comes from infNFe Id and the protocol field stays empty.
    ''' </summary>
    Public Function GetDANFe(nfe As XML.TNFe, Protocolo As XML.TProtNFe, IcNotaDeEntrada As Boolean) As Byte()
        Dim inf As XML.TNFeInfNFe = nfe.infNFe
        ' With a protocol its chNFe is used; otherwise an Id such as "NFe" followed by 44 digits
        ' loses the prefix and leaves the 44 digits.
        Dim Chave As String = If(Protocolo IsNot Nothing, Protocolo.infProt.chNFe, inf.Id.Replace("NFe", ""))
        ' A4 with 20-point margins on each side; the MemoryStream collects the whole PDF.
        Dim documento As New Document(PageSize.A4, 20, 20, 20, 20)
        Dim ms As New MemoryStream()
        Dim writer As PdfWriter = PdfWriter.GetInstance(documento, ms)
        ' The document must be open before any Add, and the bar code image below draws through
        ' writer.DirectContent of this same writer.
        documento.Open()

        ' Cabeçalho: emitente | DANFE, tipo, número e série | código de barras e chave de acesso
        Dim tbCabecalho As PdfPTable = Grade(New Single() {38, 22, 40})
        ' The three header cells fill the three columns in order: emitter, identification, then
        ' bar code.
        Dim Emitente As New PdfPCell()
        Emitente.AddElement(Texto(inf.emit.xNome, 9))
        With inf.emit.enderEmit
            ' The complement and its dash appear only when xCpl has text, e.g. "Rua A, 10 - Loja 2
            ' - Centro" versus "Rua A, 10 - Centro".
            Emitente.AddElement(Texto(.xLgr & ", " & .nro & If(String.IsNullOrEmpty(.xCpl), "", " - " & .xCpl) & " - " & .xBairro, 7))
            Emitente.AddElement(Texto(.xMun & " - " & .UF & "  CEP: " & .CEP & "  Fone: " & .fone, 7))
        End With
        tbCabecalho.AddCell(Emitente)
        Dim Identificacao As New PdfPCell()
        Identificacao.AddElement(Texto("DANFE", 12, 1))
        Identificacao.AddElement(Texto("Documento Auxiliar da Nota Fiscal Eletrônica", 7, 1))
        ' CInt gives the enum value, which equals the tpNF code, so the box shows 0 or 1.
        Identificacao.AddElement(Texto("0 - ENTRADA  1 - SAÍDA:  " & CInt(inf.ide.tpNF).ToString(), 7, 1))
        Identificacao.AddElement(Texto("Nº " & inf.ide.nNF & "  SÉRIE " & inf.ide.serie, 8, 1))
        tbCabecalho.AddCell(Identificacao)
        ' Font = Nothing stops iTextSharp from printing digits under the bars; the key is printed
        ' once, grouped, by FormataChave.
        Dim CodigoBarras As New Barcode128() With {.Code = Chave, .Font = Nothing, .BarHeight = 30}
        Dim Barras As New PdfPCell()
        Barras.AddElement(CodigoBarras.CreateImageWithBarcode(writer.DirectContent, Nothing, Nothing))
        Barras.AddElement(Texto("CHAVE DE ACESSO", 6))
        Barras.AddElement(Texto(FormataChave(Chave), 8, 1))
        tbCabecalho.AddCell(Barras)
        documento.Add(tbCabecalho)

        Dim tbNatureza As PdfPTable = Grade(New Single() {60, 40})
        ' The four cells fill two rows of the two-column table; without a protocol the
        ' authorization box stays blank.
        tbNatureza.AddCell(Campo("NATUREZA DA OPERAÇÃO", inf.ide.natOp))
        tbNatureza.AddCell(Campo("PROTOCOLO DE AUTORIZAÇÃO DE USO", If(Protocolo Is Nothing, "", Protocolo.infProt.nProt & " " & Protocolo.infProt.dhRecbto)))
        tbNatureza.AddCell(Campo("INSCRIÇÃO ESTADUAL", inf.emit.IE))
        ' ItemElementName names the element Item was written as, so the caption reads CNPJ or CPF
        ' to match the number shown.
        tbNatureza.AddCell(Campo(inf.emit.ItemElementName.ToString(), inf.emit.Item))
        documento.Add(tbNatureza)

        ' Destinatário
        documento.Add(Texto("DESTINATÁRIO / REMETENTE", 7))
        Dim tbDestinatario As PdfPTable = Grade(New Single() {50, 25, 25})
        ' With a recipient, six cells fill two rows of three columns. Without one, three
        ' placeholders fill a single row, so no row is left partly filled.
        If inf.dest IsNot Nothing Then
            tbDestinatario.AddCell(Campo("NOME / RAZÃO SOCIAL", inf.dest.xNome))
            tbDestinatario.AddCell(Campo(inf.dest.ItemElementName.ToString(), inf.dest.Item))
            tbDestinatario.AddCell(Campo("DATA DA EMISSÃO", inf.ide.dhEmi))
            If inf.dest.enderDest IsNot Nothing Then
                With inf.dest.enderDest
                    tbDestinatario.AddCell(Campo("ENDEREÇO", .xLgr & ", " & .nro & " - " & .xBairro))
                    tbDestinatario.AddCell(Campo("MUNICÍPIO / UF", .xMun & " - " & .UF))
                End With
            Else
                tbDestinatario.AddCell(Campo("ENDEREÇO", ""))
                tbDestinatario.AddCell(Campo("MUNICÍPIO / UF", ""))
            End If
            tbDestinatario.AddCell(Campo("INSCRIÇÃO ESTADUAL", inf.dest.IE))
        Else
            tbDestinatario.AddCell(Campo("NOME / RAZÃO SOCIAL", ""))
            tbDestinatario.AddCell(Campo("CNPJ / CPF", ""))
            tbDestinatario.AddCell(Campo("DATA DA EMISSÃO", inf.ide.dhEmi))
        End If
        documento.Add(tbDestinatario)

        ' Cálculo do imposto
        documento.Add(Texto("CÁLCULO DO IMPOSTO", 7))
        ' Six equal columns; the twelve totals below fill exactly two rows.
        Dim tbImposto As PdfPTable = Grade(New Single() {1, 1, 1, 1, 1, 1})
        With inf.total.ICMSTot
            tbImposto.AddCell(Campo("BASE DE CÁLC. DO ICMS", Valor(.vBC)))
            tbImposto.AddCell(Campo("VALOR DO ICMS", Valor(.vICMS)))
            tbImposto.AddCell(Campo("BASE DE CÁLC. ICMS ST", Valor(.vBCST)))
            tbImposto.AddCell(Campo("VALOR DO ICMS ST", Valor(.vST)))
            tbImposto.AddCell(Campo("VALOR TOTAL DOS PRODUTOS", Valor(.vProd)))
            tbImposto.AddCell(Campo("VALOR DO FRETE", Valor(.vFrete)))
            tbImposto.AddCell(Campo("VALOR DO SEGURO", Valor(.vSeg)))
            tbImposto.AddCell(Campo("DESCONTO", Valor(.vDesc)))
            tbImposto.AddCell(Campo("OUTRAS DESPESAS", Valor(.vOutro)))
            tbImposto.AddCell(Campo("VALOR DO IPI", Valor(.vIPI)))
            tbImposto.AddCell(Campo("VALOR APROX. TRIBUTOS", Valor(.vTotTrib)))
            tbImposto.AddCell(Campo("VALOR TOTAL DA NOTA", Valor(.vNF)))
        End With
        documento.Add(tbImposto)

        ' Transportador
        If inf.transp IsNot Nothing Then
            ' The whole carrier section, caption included, is skipped when transp is absent.
            documento.Add(Texto("TRANSPORTADOR / VOLUMES TRANSPORTADOS", 7))
            Dim tbTransporte As PdfPTable = Grade(New Single() {60, 40})
            tbTransporte.AddCell(Campo("RAZÃO SOCIAL", If(inf.transp.transporta Is Nothing, "", inf.transp.transporta.xNome)))
            ' Prints the enum's numeric value: Item0 to Item4 give 0 to 4, and
            ' _5__Transporte_próprio_por_conta_de_terceiros gives 9.
            tbTransporte.AddCell(Campo("FRETE POR CONTA", CInt(inf.transp.modFrete).ToString()))
            documento.Add(tbTransporte)
        End If

        ' Dados dos produtos
        documento.Add(Texto("DADOS DOS PRODUTOS / SERVIÇOS", 7))
        Dim tbItens As PdfPTable = Grade(New Single() {10, 34, 10, 7, 6, 11, 11, 11})
        ' The title row repeats at the top of every page the item table spans.
        tbItens.HeaderRows = 1
        For Each Titulo As String In {"CÓDIGO", "DESCRIÇÃO", "NCM", "CFOP", "UN", "QUANT.", "VALOR UNIT.", "VALOR TOTAL"}
            tbItens.AddCell(Celula(Titulo, 6, 0.5F, Element.ALIGN_CENTER))
        Next
        ' Each det adds eight cells, one complete row matching the eight widths above.
        For Each Item As XML.TNFeInfNFeDet In inf.det
            With Item.prod
                tbItens.AddCell(Celula(.cProd, 7, 0.5F))
                tbItens.AddCell(Celula(.xProd, 7, 0.5F))
                tbItens.AddCell(Celula(.NCM, 7, 0.5F, Element.ALIGN_CENTER))
                tbItens.AddCell(Celula(.CFOP, 7, 0.5F, Element.ALIGN_CENTER))
                tbItens.AddCell(Celula(.uCom, 7, 0.5F, Element.ALIGN_CENTER))
                ' Quantity and unit price keep four decimals, e.g. "2.5" becomes "2,5000"; the
                ' line total uses the default two.
                tbItens.AddCell(Celula(Valor(.qCom, 4), 7, 0.5F, Element.ALIGN_RIGHT))
                tbItens.AddCell(Celula(Valor(.vUnCom, 4), 7, 0.5F, Element.ALIGN_RIGHT))
                tbItens.AddCell(Celula(Valor(.vProd), 7, 0.5F, Element.ALIGN_RIGHT))
            End With
        Next
        documento.Add(tbItens)

        ' Dados adicionais
        documento.Add(Texto("DADOS ADICIONAIS", 7))
        Dim tbAdicionais As PdfPTable = Grade(New Single() {1})
        ' infCpl and infAdFisco are joined by a space and trimmed, so a missing part leaves no
        ' stray space.
        tbAdicionais.AddCell(Campo("INFORMAÇÕES COMPLEMENTARES", If(inf.infAdic Is Nothing, "", Trim(inf.infAdic.infCpl & " " & inf.infAdic.infAdFisco))))
        documento.Add(tbAdicionais)
        ' tpAmb "2" is homologation, the TipoAmbiente.Homologacao code.
        If inf.ide.tpAmb = "2" Then
            documento.Add(Texto("EMITIDA EM AMBIENTE DE HOMOLOGAÇÃO - SEM VALOR FISCAL", 10, 1))
        End If
        ' Close finishes writing the PDF into ms. MemoryStream.ToArray still returns the bytes
        ' after iTextSharp has closed the stream.
        documento.Close()

        Dim Pdf As Byte() = ms.ToArray()
        ' The Danfe folder must already exist, and an earlier PDF for the same key is overwritten.
        File.WriteAllBytes(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Danfe\" & Chave & "-Nfe.pdf", Pdf)
        Return Pdf
    End Function

    Private Function Grade(Larguras As Single()) As PdfPTable
        ' Widths are relative: {38, 22, 40} splits the width 38:22:40, and WidthPercentage 100
        ' stretches the table across the area inside the margins.
        Dim Tabela As New PdfPTable(Larguras.Length) With {.WidthPercentage = 100}
        Tabela.SetWidths(Larguras)
        Return Tabela
    End Function

    ''' <summary>
    ''' A bordered box with its small caption above the value, as the DANFE fields are drawn.
    ''' </summary>
    Private Function Campo(Titulo As String, Conteudo As String) As PdfPCell
        Dim Caixa As New PdfPCell()
        ' The caption is drawn at 5 points above the value at 8.
        Caixa.AddElement(Texto(Titulo, 5))
        Caixa.AddElement(Texto(Conteudo, 8))
        Return Caixa
    End Function

    ''' <summary>
    ''' An XML amount ("1234.5") in Brazilian form ("1.234,50"); an empty field reads as zero.
    ''' </summary>
    Private Function Valor(DsValor As String, Optional Casas As Integer = 2) As String
        ' Casas sets the digits after the comma, so Valor("3", 4) gives "3,0000".
        Return Conversor.ConverterStringParaDecimal.Converter(DsValor).ToString("N" & Casas, Cultura)
    End Function

    ''' <summary>
    ''' The 44 digits in eleven groups of four.
    ''' </summary>
    Private Function FormataChave(Chave As String) As String
        ' (Length + 3) \ 4 counts groups rounding up, and Math.Min shortens the last one. For
        ' example, 44 digits give 11 groups of four, "1234567890" gives "1234 5678 90", and an
        ' empty key gives "".
        Return String.Join(" ", Enumerable.Range(0, (Chave.Length + 3) \ 4).Select(Function(i) Chave.Substring(i * 4, Math.Min(4, Chave.Length - i * 4))))
    End Function

End Class
End Namespace
