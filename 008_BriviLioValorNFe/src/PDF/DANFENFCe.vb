' Produces the DANFE NFC-e consumer receipt for an electronic invoice, either as a narrow PDF
' saved under the common files folder or as fixed-width text sent to a thermal receipt printer.
' GetDANFCe finds the invoice XML, trying the offline folder, the contingency folder, the central
' database and then the local database. It hands the parsed note and its optional authorization
' protocol to GerarDANFCe, which lays iTextSharp tables on a tall scratch page and then crops the
' result to the measured height. ImprimirDanfeNFCe picks a printer routine by model: the Bematech
' and Epson routines build lines in a StringBuilder, send them, print the QR code, send a footer
' and cut, while the Daruma routine passes the XML path to its library. The PDF and text routines
' use the same section order: issuer, title, items, totals and payments, fiscal notes, number and
' key, customer and sale details, QR code, then tax information.
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.IO
Imports System.Text
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.DarumaFramework_NFCe
Imports ContentAlignment = System.Drawing.ContentAlignment

Namespace PDF
''' <summary>
''' Builds on UtilPDF and wraps its Celula cell builder. It declares no fields, so every member
''' works from its arguments, the files under Constante.CAMIMHO_ARQUIVOS_COMUNS, the two database
''' connections and the printer libraries.
''' </summary>
Public Class DANFENFCe
    Inherits UtilPDF

#Region "Funçoes Publicas"

    ''' <summary>
    ''' Finds the invoice XML for ChaveAcesso and returns whatever GerarDANFCe returns. In offline
    ''' mode only the XmlOffLine folder is tried. Otherwise the order is the XmlDeContingencia
    ''' folder, then table Nfe on the central server, then table NotaSaida on DsConexaoLocal. The
    ''' first source that has the key wins, so a contingency file on disk takes precedence over a
    ''' newer copy in either database. The remaining arguments are passed through unchanged to be
    ''' printed on the receipt.
    ''' </summary>
    Public Function GetDANFCe(DsConexaoLocal As SqlClient.SqlConnection, ChaveAcesso As String, IcNotaDeEntrada As Boolean, IcNFCeOffLine As Boolean, NmCliente As String, NmClienteVeiculo As String, NmMotorista As String, NoRequisicao As Integer, CdTipoVenda As Integer, NmFuncionario As String, CdVeiculo As String, NoKM As Integer, DsObservacao As String) As Byte()
        Dim nfe As XML.TNFe
        ' The offline folder holds a bare TNFe with no authorization protocol, so Nothing goes in
        ' as the protocol and the PDF gets no authorization line.
        If IcNFCeOffLine Then
            If System.IO.File.Exists(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlOffLine\" & ChaveAcesso & ".xml") Then
                nfe = XML.TNFe.LerArqvuivo(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlOffLine\" & ChaveAcesso & ".xml")
                Return GerarDANFCe(nfe, Nothing, IcNotaDeEntrada, NmCliente, NmClienteVeiculo, NmMotorista, NoRequisicao, CdTipoVenda, NmFuncionario, CdVeiculo, NoKM, DsObservacao)
            Else
                ' In offline mode a missing file ends the search: neither the contingency folder
                ' nor the databases are consulted.
                Throw New Exception("Não foi encontrado nota " & Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlOffLine\" & ChaveAcesso & ".xml")
            End If
        Else
            ' The contingency folder holds a TNfeProc, which wraps the note together with its
            ' protNFe, so both parts can be passed on.
            If System.IO.File.Exists(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & ChaveAcesso & ".xml") Then
                Dim NfeProc As XML.TNfeProc = XML.TNfeProc.LerArqvuivo(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & ChaveAcesso & ".xml")
                Return GerarDANFCe(NfeProc.NFe, NfeProc.protNFe, IcNotaDeEntrada, NmCliente, NmClienteVeiculo, NmMotorista, NoRequisicao, CdTipoVenda, NmFuncionario, CdVeiculo, NoKM, DsObservacao)
            Else
                ' This central connection is created and opened inside this method and closed in
                ' the Finally block. DsConexaoLocal, by contrast, is never opened here, so the
                ' caller must pass it already open before the NotaSaida fallback can run.
                Dim DsConexao As SqlClient.SqlConnection = Util.ObterConxao
                Try
                    ' The key goes in as a parameter, so its characters never become part of the
                    ' SQL text.
                    Dim cmd As New SqlClient.SqlCommand("select DsXML from Nfe where DsChave = @ChaveAcesso", DsConexao)
                    cmd.Parameters.Add(New SqlClient.SqlParameter("@ChaveAcesso", ChaveAcesso))
                    DsConexao.Open()
                    ' ExecuteScalar returns the first column of the first row, or Nothing when no
                    ' row matches the key. Nothing is what sends the search on to the local
                    ' NotaSaida table.
                    Dim XML As Object = cmd.ExecuteScalar
                    If Not IsNothing(XML) Then
                        ' Util.Deserializar turns the stored XML text into a TNfeProc, and its NFe
                        ' and protNFe parts are then passed on to GerarDANFCe.
                        Dim nfeProc As XML.TNfeProc = Util.Deserializar(New XML.TNfeProc, XML)
                        Return GerarDANFCe(nfeProc.NFe, nfeProc.protNFe, IcNotaDeEntrada, NmCliente, NmClienteVeiculo, NmMotorista, NoRequisicao, CdTipoVenda, NmFuncionario, CdVeiculo, NoKM, DsObservacao)
                    Else
                        ' The local table uses different column names (Ds_XML, Ds_ChaveNfe) but
                        ' holds the same TNfeProc XML, so it is read the same way as the central
                        ' table.
                        Dim cmd1 As New SqlClient.SqlCommand("select Ds_XML from NotaSaida where Ds_ChaveNfe = @ChaveAcesso", DsConexaoLocal)
                        cmd1.Parameters.Add(New SqlClient.SqlParameter("@ChaveAcesso", ChaveAcesso))
                        Dim XML1 As Object = cmd1.ExecuteScalar
                        If Not IsNothing(XML1) Then
                            Dim nfeProc As XML.TNfeProc = Util.Deserializar(New XML.TNfeProc, XML1)
                            Return GerarDANFCe(nfeProc.NFe, nfeProc.protNFe, IcNotaDeEntrada, NmCliente, NmClienteVeiculo, NmMotorista, NoRequisicao, CdTipoVenda, NmFuncionario, CdVeiculo, NoKM, DsObservacao)
                        Else
                            ' This message is raised inside the Try, so it passes through the
                            ' Catch below and is rethrown there unchanged.
                            Throw New Exception(" Não foi possivel encontrar o XML no Servidor 'Central' e nem na pasta local 'XmlDeContingencia' da Nfe")
                        End If
                    End If
                Catch ex As Exception
                    ' The test is an exact comparison with the Portuguese text of the SqlClient
                    ' "server not found" error 26. Any other error, or the same error reported in
                    ' another language, is rethrown as it is. Exceptions from GerarDANFCe, which
                    ' is called inside this Try, also pass through this check.
                    If ex.Message = "Erro de rede ou específico à instância ao estabelecer conexão com o SQL Server. O servidor não foi encontrado ou não estava acessível. Verifique se o nome da instância está correto e se o SQL Server está configurado para permitir conexões remotas. (provider: SQL Network Interfaces, error: 26 - Erro ao Localizar Servidor/Instância Especificada)" Then
                        Throw New Exception("Este computador esta sem internet ou o Servidor com o Ip '203.0.113.10' não esta respondendo")
                    Else
                        Throw ex
                    End If
                Finally
                    ' Finally runs after the Return statements inside the Try as well, so the
                    ' central connection is closed on success as well as on failure. The State
                    ' check avoids closing a connection that never opened.
                    If DsConexao.State = ConnectionState.Open Then DsConexao.Close()
                End Try
            End If
        End If
    End Function


    ''' <summary>
    ''' Renders the note as a single-page PDF receipt and writes it to Danfe\&lt;key&gt;-Nfce.pdf
    ''' under the common files folder. The work happens in two passes. First every section is added
    ''' to a scratch page 1684 points tall, and each table's height is added to
    ''' tamanhoPixelUtilizado. Then that page is stamped onto a new page exactly that tall, so the
    ''' receipt carries no blank tail. Protocolo may be Nothing, which leaves out the authorization
    ''' line and names the file after the note Id instead. The return value is Nothing; the PDF
    ''' itself exists only as the file.
    ''' </summary>
    Public Function GerarDANFCe(nfe As XML.TNFe, Protocolo As XML.TProtNFe, IcNotaDeEntrada As Boolean, NmCliente As String, NmClienteVeiculo As String, NmMotorista As String, NoRequisicao As Integer, CdTipoVenda As Integer, NmFuncionario As String, CdVeiculo As String, NoKM As Integer, DsObservacao As String) As Byte()
        '----------------------------------------------------------------------------------
        If nfe.infNFe.versao = "3.10" Then
            Throw New Exception("O sistema foi atualizado para a versão 4.0 e você está querendo imprimir uma nota que esta na versão 3.10 está operação não é permitida")
        End If
        ' Setting pt-BR makes FormatNumber and FormatDateTime use comma decimals and dot
        ' thousands, e.g. 1234.5 formats as "1.234,50". The setting stays on the calling thread
        ' after this method returns, so later formatting on that thread uses it too.
        System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.CreateSpecificCulture("pt-BR")
        '----------------------------------------------------------------------------------
        Dim tamanhoLetra = Convert.ToSingle(0.25D)
        ' Every cell in the PDF uses this title size, including the item rows; only the dashed
        ' separators use size 10.
        Dim tamanhoLetraTitulo = 6
        ' Height of the scratch page in points. It only needs to be taller than any expected
        ' receipt. The width of 227 points is about 80 mm (227 / 72 × 25.4), which is roll-paper
        ' width.
        Dim tamanhoPixel = 1684

        ' Running total of rendered table heights. It later becomes both the height of the final
        ' page and the vertical offset used to stamp the scratch page onto it.
        Dim tamanhoPixelUtilizado = 0F
        '-----------------------------------------------------------------
        Dim documento As New Document(New Rectangle(227, tamanhoPixel), 1, 1, 1, 1)
        Dim ms As New MemoryStream()
        ' The writer has to be bound to the document before Open, so that everything added
        ' afterwards is written into the memory stream ms.
        Dim writer As PdfWriter = PdfWriter.GetInstance(documento, ms)
        documento.Open()
        Try
            ' The same dashed separator table is added after every section. Each document.Add
            ' renders it again, so its height must be counted once per Add, not once overall.
            Dim staticTable As PdfPTable = New PdfPTable(1)
            staticTable.WidthPercentage = 100
            ' A single relative width of 765 makes the one column span the full 100 percent. The
            ' multi-column tables below use widths that also sum to 765.
            staticTable.SetWidths(New Single() {765})
            staticTable.AddCell(Celula("- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -", 10))


            Dim tableEmitente As PdfPTable = New PdfPTable(1)
            tableEmitente.WidthPercentage = 100
            tableEmitente.SetWidths(New Single() {765})
            tableEmitente.AddCell(Celula(nfe.infNFe.emit.xNome, tamanhoLetraTitulo))
            ' The raw CNPJ digits are punctuated by successive inserts, each at an index that
            ' already counts the characters inserted before it. Example: 11222333000181 →
            ' 11.222333000181 → 11.222.333000181 → 11.222.333/000181 → 11.222.333/0001-81.
            tableEmitente.AddCell(Celula("CNPJ: " + nfe.infNFe.emit.Item.Insert(2, ".").Insert(6, ".").Insert(10, "/").Insert(15, "-"), tamanhoLetraTitulo))
            ' The address complement and its " - " separator are printed only when xCpl has text;
            ' otherwise the street, number and district are joined directly.
            If String.IsNullOrEmpty(nfe.infNFe.emit.enderEmit.xCpl) Then
                tableEmitente.AddCell(Celula(nfe.infNFe.emit.enderEmit.xLgr & " " & nfe.infNFe.emit.enderEmit.nro & ", " & nfe.infNFe.emit.enderEmit.xBairro, tamanhoLetraTitulo))
            Else
                tableEmitente.AddCell(Celula(nfe.infNFe.emit.enderEmit.xLgr & " " & nfe.infNFe.emit.enderEmit.nro & " - " & nfe.infNFe.emit.enderEmit.xCpl & ", " & nfe.infNFe.emit.enderEmit.xBairro, tamanhoLetraTitulo))
            End If
            tableEmitente.AddCell(Celula(nfe.infNFe.emit.enderEmit.xMun & " - " & nfe.infNFe.emit.enderEmit.UF, tamanhoLetraTitulo))

            ' Each section is added first and measured afterwards, so each height is read once the
            ' table has been laid out at the page width.
            documento.Add(tableEmitente)
            documento.Add(staticTable)
            tamanhoPixelUtilizado += tableEmitente.TotalHeight
            tamanhoPixelUtilizado += staticTable.TotalHeight


            Dim tableDANFE1 As PdfPTable = New PdfPTable(1)
            tableDANFE1.WidthPercentage = 100
            tableDANFE1.SetWidths(New Single() {765})
            ' These three heading cells pass 1 in the Style position of Celula; the other settings
            ' keep their defaults.
            tableDANFE1.AddCell(Celula("DANFE NFC-e Documento Auxiliar", tamanhoLetraTitulo, , , , 1))
            tableDANFE1.AddCell(Celula("da Nota Fiscal de Consumidor Eletrônica", tamanhoLetraTitulo, , , , 1))
            tableDANFE1.AddCell(Celula("Não permite aproveitamento de crédito de ICMS", tamanhoLetraTitulo, , , , 1))

            documento.Add(tableDANFE1)
            documento.Add(staticTable)
            tamanhoPixelUtilizado += tableDANFE1.TotalHeight
            tamanhoPixelUtilizado += staticTable.TotalHeight

            ' Six relative widths summing to 765, so the description takes 300/765, about 39
            ' percent of the row, and the code takes 120/765, about 16 percent.
            Dim tableItens As PdfPTable = New PdfPTable(6)
            tableItens.WidthPercentage = 100
            tableItens.SetWidths(New Single() {120, 300, 75, 70, 100, 100})
            tableItens.AddCell(Celula("Código", tamanhoLetraTitulo))
            tableItens.AddCell(Celula("Descrição", tamanhoLetraTitulo, , 0))
            tableItens.AddCell(Celula("Qtde", tamanhoLetraTitulo, , 1))
            tableItens.AddCell(Celula("Un", tamanhoLetraTitulo, , 1))
            tableItens.AddCell(Celula("Vl Unit", tamanhoLetraTitulo, , 1))
            tableItens.AddCell(Celula("Vl Total", tamanhoLetraTitulo, , 1))

            ' Each item adds exactly six cells, which fills one row of the six-column table. The
            ' header above also adds six, so rows stay aligned.
            For i = 0 To nfe.infNFe.det.Length - 1
                tableItens.AddCell(Celula(nfe.infNFe.det(i).prod.cProd, tamanhoLetraTitulo))
                tableItens.AddCell(Celula(nfe.infNFe.det(i).prod.xProd, tamanhoLetraTitulo, , 0))
                ' Quantity with two decimals under pt-BR, e.g. a qCom of "2.5000" becomes "2,50"
                ' once Conversor has turned the XML text into a decimal.
                tableItens.AddCell(Celula(FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.det(i).prod.qCom), 2), tamanhoLetraTitulo, , 1))
                tableItens.AddCell(Celula(nfe.infNFe.det(i).prod.uCom, tamanhoLetraTitulo, , 1))
                ' Unit price keeps three decimals (e.g. 4.999 shows as "4,999"), while quantity
                ' and line total show two.
                tableItens.AddCell(Celula(FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.det(i).prod.vUnCom), 3), tamanhoLetraTitulo, , 1))
                tableItens.AddCell(Celula(FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.det(i).prod.vProd), 2), tamanhoLetraTitulo, , 1))
            Next
            documento.Add(tableItens)
            documento.Add(staticTable)
            ' The separator is added twice here, so its height is counted twice below.
            documento.Add(staticTable)
            tamanhoPixelUtilizado += tableItens.TotalHeight
            tamanhoPixelUtilizado += staticTable.TotalHeight
            tamanhoPixelUtilizado += staticTable.TotalHeight

            'Parte 6 Valor Total Da Venda
            Dim tableTotal As PdfPTable = New PdfPTable(2)
            ' Two columns in the ratio 400:365 put each label on the left and its amount on the
            ' right.
            tableTotal.WidthPercentage = 100
            tableTotal.SetWidths(New Single() {400, 365})
            tableTotal.AddCell(Celula("Qtde. Total de Itens", tamanhoLetraTitulo, , 0))
            ' The item count is an Integer passed to a String parameter, so it is converted to
            ' text implicitly, e.g. 3 items prints "3".
            tableTotal.AddCell(Celula(nfe.infNFe.det.Length, tamanhoLetraTitulo, , 2))
            tableTotal.AddCell(Celula("Valor Total R$", tamanhoLetraTitulo, , 0))
            tableTotal.AddCell(Celula(FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.total.ICMSTot.vNF), 2), tamanhoLetraTitulo, , 2))
            ' The discount and amount-to-pay rows appear only when vDesc has text and its
            ' converted value compares unequal to the "0.00" literal. Both rows show a two-decimal
            ' amount.
            If Not String.IsNullOrEmpty(nfe.infNFe.total.ICMSTot.vDesc) AndAlso Not Convert.ToDouble(nfe.infNFe.total.ICMSTot.vDesc) = "0.00" Then
                tableTotal.AddCell(Celula("Valor Descontos R$", tamanhoLetraTitulo, , 0))
                tableTotal.AddCell(Celula(FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.total.ICMSTot.vDesc), 2), tamanhoLetraTitulo, , 2))
                tableTotal.AddCell(Celula("Valor a Pagar R$", tamanhoLetraTitulo, , 0))
                tableTotal.AddCell(Celula(FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.total.ICMSTot.vNF), 2), tamanhoLetraTitulo, , 2))
            End If
            ' The payment group is optional; when pag is Nothing, no payment rows are printed at
            ' all. For each detPag entry a label cell and an amount cell are added. Only the nine
            ' types tested here get a label cell, but the amount cell is added for every entry.
            If Not IsNothing(nfe.infNFe.pag) Then
                For i = 0 To nfe.infNFe.pag.detPag.Length - 1
                    If nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.CartaoCredito Then
                        tableTotal.AddCell(Celula("Cartão de Credito", tamanhoLetraTitulo, , 0))
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.CartaoDebito Then
                        tableTotal.AddCell(Celula("Cartão de Debito", tamanhoLetraTitulo, , 0))
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.Cheque Then
                        tableTotal.AddCell(Celula("Cheque", tamanhoLetraTitulo, , 0))
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.Dinheiro Then
                        tableTotal.AddCell(Celula("Dinheiro", tamanhoLetraTitulo, , 0))
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.CreditoLoja Then
                        tableTotal.AddCell(Celula("Credito Loja", tamanhoLetraTitulo, , 0))
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.ValeAlimentacao Then
                        tableTotal.AddCell(Celula("Vale Alimentação", tamanhoLetraTitulo, , 0))
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.ValeCombustivel Then
                        tableTotal.AddCell(Celula("Vale Combustivel", tamanhoLetraTitulo, , 0))
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.ValePresente Then
                        tableTotal.AddCell(Celula("Vale Presente", tamanhoLetraTitulo, , 0))
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.ValeRefeicao Then
                        tableTotal.AddCell(Celula("Vale Refeição", tamanhoLetraTitulo, , 0))
                    End If
                    tableTotal.AddCell(Celula(FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.pag.detPag(i).vPag), 2), tamanhoLetraTitulo, , 2))
                Next
            End If
            documento.Add(tableTotal)
            documento.Add(staticTable)
            tamanhoPixelUtilizado += tableTotal.TotalHeight
            tamanhoPixelUtilizado += staticTable.TotalHeight
            '------------------------
            If Not IsNothing(nfe.infNFe.infAdic) AndAlso Not IsNothing(nfe.infNFe.infAdic.infAdFisco) Then
                Dim tableDadosAdicionais1 As PdfPTable = New PdfPTable(1)
                tableDadosAdicionais1.WidthPercentage = 100
                tableDadosAdicionais1.SetWidths(New Single() {765})
                tableDadosAdicionais1.AddCell(Celula(nfe.infNFe.infAdic.infAdFisco, tamanhoLetraTitulo))
                documento.Add(tableDadosAdicionais1)
                documento.Add(staticTable)
                tamanhoPixelUtilizado += tableDadosAdicionais1.TotalHeight
                tamanhoPixelUtilizado += staticTable.TotalHeight
            End If
            '-----------------------
            If nfe.infNFe.ide.tpAmb = "2" Then
                Dim tableAviso As PdfPTable = New PdfPTable(1)
                tableAviso.WidthPercentage = 100
                tableAviso.SetWidths(New Single() {765})
                tableAviso.AddCell(Celula("EMITIDA EM AMBIENTE DE HOMOLOGAÇÃO – SEM VALOR FISCAL", tamanhoLetraTitulo, , , , 1))
                documento.Add(tableAviso)
                documento.Add(staticTable)
                tamanhoPixelUtilizado += tableAviso.TotalHeight
                tamanhoPixelUtilizado += staticTable.TotalHeight
            End If


            Dim tableNumero As PdfPTable = New PdfPTable(1)
            tableNumero.WidthPercentage = 100
            tableNumero.SetWidths(New Single() {765})
            ' nNF and serie are printed as stored. dhEmi is converted to a date implicitly and
            ' shown in the current (pt-BR) general date format.
            tableNumero.AddCell(Celula("Número " & nfe.infNFe.ide.nNF & " Série " & nfe.infNFe.ide.serie & "  Emissão " & FormatDateTime(nfe.infNFe.ide.dhEmi), tamanhoLetraTitulo))
            ' Util.GetConsultaNFCe receives the issuer's state and, in both later arguments,
            ' whether tpAmb is "2". Its result follows the fixed text "Consulte a chave de acesos
            ' em".
            tableNumero.AddCell(Celula("Consulte a chave de acesos em " + Util.GetConsultaNFCe(nfe.infNFe.emit.enderEmit.UF, nfe.infNFe.ide.tpAmb = "2", nfe.infNFe.ide.tpAmb = "2"), tamanhoLetraTitulo))
            ' After the "NFe" prefix is stripped, the 44-digit key is split into eleven groups of
            ' four. Each insert goes at 4 + 5k, because every earlier insert shifts the text by
            ' one. Example: the first insert at 4 gives "1234 5678…", and the next group ends at
            ' index 9.
            tableNumero.AddCell(Celula(nfe.infNFe.Id.Replace("NFe", "").Insert(4, " ").Insert(9, " ").Insert(14, " ").Insert(19, " ").Insert(24, " ").Insert(29, " ").Insert(34, " ").Insert(39, " ").Insert(44, " ").Insert(49, " "), tamanhoLetraTitulo))
            ' The authorization line needs the protocol, so it is missing for offline notes.
            ' GetDate turns dhRecbto into a DateTime, which is printed as dd/MM/yyyy HH:mm:ss.
            If Not IsNothing(Protocolo) Then
                tableNumero.AddCell(Celula("Protocolo de Autorização " & Protocolo.infProt.nProt & " " & GetDate(Protocolo.infProt.dhRecbto).ToString("dd/MM/yyyy HH:mm:ss"), tamanhoLetraTitulo))
            End If

            documento.Add(tableNumero)
            documento.Add(staticTable)
            tamanhoPixelUtilizado += tableNumero.TotalHeight
            tamanhoPixelUtilizado += staticTable.TotalHeight

            Dim tableclinte As PdfPTable = New PdfPTable(1)
            tableclinte.WidthPercentage = 100
            tableclinte.SetWidths(New Single() {765})
            ' A note without a dest block prints only the unidentified-consumer line; NmCliente is
            ' then not printed at all.
            If IsNothing(nfe.infNFe.dest) Then
                tableclinte.AddCell(Celula("CONSUMIDOR NÃO IDENTIFICADO", tamanhoLetraTitulo))
            Else
                ' Sale types below 21 add the debt-acknowledgement text and a dashed signature
                ' line above the customer identification. Types 21 and higher print only the
                ' identification and the name.
                If CdTipoVenda < 21 Then
                    tableclinte.AddCell(Celula("RECONHECO ESTA DIVIDA", tamanhoLetraTitulo))
                    tableclinte.AddCell(Celula("---------------------------", 10))
                    ' ItemElementName is the enum naming which identifier element dest carries,
                    ' and Item is that identifier's value, so the line reads "<element name>:
                    ' <value>".
                    tableclinte.AddCell(Celula(nfe.infNFe.dest.ItemElementName.ToString() & ": " & nfe.infNFe.dest.Item, tamanhoLetraTitulo))
                    tableclinte.AddCell(Celula(NmCliente, tamanhoLetraTitulo))
                Else
                    tableclinte.AddCell(Celula(nfe.infNFe.dest.ItemElementName.ToString() & ": " & nfe.infNFe.dest.Item, tamanhoLetraTitulo))
                    tableclinte.AddCell(Celula(NmCliente, tamanhoLetraTitulo))
                End If
            End If


            ' In VB a String compared with Nothing is treated as an empty string, so both Nothing
            ' and "" skip this block. The same holds for CdVeiculo and NmClienteVeiculo below.
            If NmMotorista <> Nothing Then
                tableclinte.AddCell(Celula("- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -", 10))
                tableclinte.AddCell(Celula("Motorista  :" & NmMotorista, tamanhoLetraTitulo, , 0))
            End If

            If CdVeiculo <> Nothing Then
                tableclinte.AddCell(Celula("- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -", 10))
                tableclinte.AddCell(Celula("Veiculo  :" & CdVeiculo, tamanhoLetraTitulo, , 0))
            End If

            If NmClienteVeiculo <> Nothing Then
                tableclinte.AddCell(Celula("- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -", 10))
                tableclinte.AddCell(Celula("Cliente Veiculo  :" & NmClienteVeiculo, tamanhoLetraTitulo, , 0))
            End If

            ' For an Integer, Nothing means 0, so a reading of 0 km is never printed. The same
            ' rule applies to NoRequisicao.
            If NoKM <> Nothing Then
                tableclinte.AddCell(Celula("- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -", 10))
                tableclinte.AddCell(Celula("KM  :" & NoKM.ToString, tamanhoLetraTitulo, , 0))
            End If

            If NoRequisicao <> Nothing Then
                tableclinte.AddCell(Celula("- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -", 10))
                tamanhoPixelUtilizado += staticTable.TotalHeight
                tableclinte.AddCell(Celula("Requisicao :" & NoRequisicao.ToString, tamanhoLetraTitulo, , 0))
            End If
            ' The employee line is always printed, even when NmFuncionario is empty.
            tableclinte.AddCell(Celula("- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -", 10))
            tableclinte.AddCell(Celula("FUNCIONARIO :" & NmFuncionario, tamanhoLetraTitulo, , 0))
            ' As with the other String tests, Nothing compares equal to String.Empty here, so a
            ' Nothing observation also prints nothing.
            If DsObservacao <> String.Empty Then
                tableclinte.AddCell(Celula("- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -", 10))
                tableclinte.AddCell(Celula(DsObservacao, tamanhoLetraTitulo, , 0))
            End If

            documento.Add(tableclinte)
            documento.Add(staticTable)
            tamanhoPixelUtilizado += tableclinte.TotalHeight
            tamanhoPixelUtilizado += staticTable.TotalHeight

            ' QR Code
            Dim tableCodigoBarras1 As PdfPTable = New PdfPTable(1)
            tableCodigoBarras1.WidthPercentage = 100
            tableCodigoBarras1.SetWidths(New Single() {765})
            ' The QR image is built from the text of infNFeSupl.qrCode. The cell has no border and
            ' is centered both ways in the single full-width column.
            Dim ImageCodigoDeBarras As PdfPCell = New PdfPCell(GeraCodigoBarras(nfe.infNFeSupl.qrCode.Data))
            ImageCodigoDeBarras.Border = 0
            ImageCodigoDeBarras.VerticalAlignment = PdfPCell.ALIGN_CENTER
            ImageCodigoDeBarras.HorizontalAlignment = PdfPCell.ALIGN_CENTER
            tableCodigoBarras1.AddCell(ImageCodigoDeBarras)
            documento.Add(tableCodigoBarras1)
            documento.Add(staticTable)
            tamanhoPixelUtilizado += tableCodigoBarras1.TotalHeight
            tamanhoPixelUtilizado += staticTable.TotalHeight

            'Informe Tributos 
            If Not String.IsNullOrEmpty(nfe.infNFe.infAdic.infCpl) Then
                Dim tableCodigoInformeTributos As PdfPTable = New PdfPTable(1)
                tableCodigoInformeTributos.WidthPercentage = 100
                tableCodigoInformeTributos.SetWidths(New Single() {765})
                tableCodigoInformeTributos.AddCell(Celula("Informações dos Tributos Totais Incidentes", tamanhoLetraTitulo, , 0))
                tableCodigoInformeTributos.AddCell(Celula("(Lei Federal 12.741/2012)", tamanhoLetraTitulo, , 0))
                tableCodigoInformeTributos.AddCell(Celula(nfe.infNFe.infAdic.infCpl, tamanhoLetraTitulo))
                documento.Add(tableCodigoInformeTributos)
                tamanhoPixelUtilizado += tableCodigoInformeTributos.TotalHeight
            End If


            ' The scratch document must be closed before ms.ToArray, because the PDF bytes are
            ' complete only after Close.
            documento.Close()

            ' The file is named after the protocol's chNFe when a protocol exists, and otherwise
            ' after the note Id with its "NFe" prefix removed. Either way an existing file with
            ' the same name is replaced.
            Dim Path As String
            If Protocolo IsNot Nothing Then
                Path = Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Danfe\" & Protocolo.infProt.chNFe & "-Nfce.pdf"
            Else
                Path = Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Danfe\" & nfe.infNFe.Id.Replace("NFe", "") & "-Nfce.pdf"
            End If
            ' The finished scratch PDF is read back from memory so that its first page can be
            ' imported as a template.
            Dim PdfReader As New PdfReader(ms.ToArray)
            ' The final page is as tall as the measured content and has zero margins, so the
            ' stamped template fills it exactly.
            Dim newdocumento As New Document(New Rectangle(227, tamanhoPixelUtilizado), 0, 0, 0, 0)
            ' FileMode.Create overwrites an existing file. The Danfe folder must already exist,
            ' because FileStream does not create folders.
            Dim novoWriter As PdfWriter = iTextSharp.text.pdf.PdfWriter.GetInstance(newdocumento, New FileStream(Path, FileMode.Create))
            newdocumento.Open()
            Dim cb1 As PdfContentByte = novoWriter.DirectContent
            '---------------
            Dim pagina As PdfImportedPage = novoWriter.GetImportedPage(PdfReader, 1)
            Dim x = 0.5F
            ' PDF coordinates start at the bottom-left, and the content sits at the top of the
            ' tall page. Shifting the template down by (used − 1684) puts that top strip on the
            ' new page. Example: 600 points used gives an offset of 600 − 1684 = −1084, so the top
            ' 600 points of the scratch page fill the 600-point page.
            cb1.AddTemplate(pagina, 0, tamanhoPixelUtilizado - tamanhoPixel)
            '---------------
            newdocumento.Close()

        Catch ex As Exception
            Throw ex
        Finally
            ' If an exception escapes before the explicit Close, the scratch document is still
            ' open, so it is closed here. The memory stream is released on every path.
            If documento.IsOpen Then
                documento.Close()
            End If
            ms.Close()
            ms.Dispose()
        End Try
        ' The PDF is returned only as the file written above; the function result is Nothing.
        Return Nothing
    End Function

    ''' <summary>
    ''' Prints the receipt on a thermal printer chosen by NoModeloImpressora. Offline notes are read
    ''' as a bare TNFe and printed without a protocol. Online notes are read as a TNfeProc, so its
    ''' protNFe reaches the printed authorization line. The Daruma model gets only the XML path. A
    ''' model with no branch throws, naming the model.
    ''' </summary>
    Public Sub ImprimirDanfeNFCe(DsConexaoLocal As SqlClient.SqlConnection, ChaveAcesso As String, IcNFCeOffLine As Boolean, NoModeloImpressora As Enumerador.ModeloImpressora, DsPortaOuIP As String, DsCaminhoXml As String, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NmCliente As String, CdIEstRg As String, NmClienteVeiculo As String, NmMotorista As String, NoRequisicao As Integer, CdTipoVenda As Integer, NmFuncionario As String, CdVeiculo As String, NoKM As Integer, VlLimiteDisponivel As Decimal, IcMostrarLimiteDisponivelNaNfce As Boolean, IcSemControleDeLimite As Boolean, NmObservacao As String)
        Try

            ' For the offline case, XML.TNFe.LerArqvuivo receives the local connection, user,
            ' invoice type, key and path, and returns the note to print.
            If IcNFCeOffLine Then
                If NoModeloImpressora = Enumerador.ModeloImpressora.DarumaDR800 Then
                    ImprimirDarumaDR800(DsCaminhoXml)
                ElseIf NoModeloImpressora = Enumerador.ModeloImpressora.Epson Then
                    Dim nfe As XML.TNFe
                    nfe = XML.TNFe.LerArqvuivo(DsConexaoLocal, CdPessoaUsuaria, CdTipoNF, ChaveAcesso, DsCaminhoXml)
                    ImprimirEpsonT20(nfe, Nothing, NoModeloImpressora, DsPortaOuIP, NmCliente, CdIEstRg, NmClienteVeiculo, NmMotorista, NoRequisicao, CdTipoVenda, NmFuncionario, CdVeiculo, NoKM, VlLimiteDisponivel, IcMostrarLimiteDisponivelNaNfce, IcSemControleDeLimite, NmObservacao)
                    ' The inner test repeats the outer condition, which is always true in this
                    ' branch. Each offline note is therefore printed twice on Epson, Bematech and
                    ' BematechFiscalModificado printers.
                    If IcNFCeOffLine Then
                        ImprimirEpsonT20(nfe, Nothing, NoModeloImpressora, DsPortaOuIP, NmCliente, CdIEstRg, NmClienteVeiculo, NmMotorista, NoRequisicao, CdTipoVenda, NmFuncionario, CdVeiculo, NoKM, VlLimiteDisponivel, IcMostrarLimiteDisponivelNaNfce, IcSemControleDeLimite, NmObservacao)
                    End If
                ElseIf NoModeloImpressora = Enumerador.ModeloImpressora.Bematech Then
                    Dim nfe As XML.TNFe
                    nfe = XML.TNFe.LerArqvuivo(DsConexaoLocal, CdPessoaUsuaria, CdTipoNF, ChaveAcesso, DsCaminhoXml)
                    ImprimirBematechMP4200(nfe, Nothing, NoModeloImpressora, DsPortaOuIP, NmCliente, CdIEstRg, NmClienteVeiculo, NmMotorista, NoRequisicao, CdTipoVenda, NmFuncionario, CdVeiculo, NoKM, VlLimiteDisponivel, IcMostrarLimiteDisponivelNaNfce, IcSemControleDeLimite, NmObservacao)
                    If IcNFCeOffLine Then
                        ImprimirBematechMP4200(nfe, Nothing, NoModeloImpressora, DsPortaOuIP, NmCliente, CdIEstRg, NmClienteVeiculo, NmMotorista, NoRequisicao, CdTipoVenda, NmFuncionario, CdVeiculo, NoKM, VlLimiteDisponivel, IcMostrarLimiteDisponivelNaNfce, IcSemControleDeLimite, NmObservacao)
                    End If
                ElseIf NoModeloImpressora = Enumerador.ModeloImpressora.BematechFiscalModificado Then
                    Dim nfe As XML.TNFe
                    nfe = XML.TNFe.LerArqvuivo(DsConexaoLocal, CdPessoaUsuaria, CdTipoNF, ChaveAcesso, DsCaminhoXml)
                    ImprimirBematechMP4000(nfe, Nothing, NoModeloImpressora, DsPortaOuIP, NmCliente, CdIEstRg, NmClienteVeiculo, NmMotorista, NoRequisicao, CdTipoVenda, NmFuncionario, CdVeiculo, NoKM, VlLimiteDisponivel, IcMostrarLimiteDisponivelNaNfce, IcSemControleDeLimite, NmObservacao)
                    If IcNFCeOffLine Then
                        ImprimirBematechMP4000(nfe, Nothing, NoModeloImpressora, DsPortaOuIP, NmCliente, CdIEstRg, NmClienteVeiculo, NmMotorista, NoRequisicao, CdTipoVenda, NmFuncionario, CdVeiculo, NoKM, VlLimiteDisponivel, IcMostrarLimiteDisponivelNaNfce, IcSemControleDeLimite, NmObservacao)
                    End If
                Else
                    ' Reached for any model value other than the four handled above; nothing has
                    ' been sent to a printer at that point.
                    Throw New Exception("Não foi implementado impressão para impressora NoModelo :" & NoModeloImpressora.ToString)
                End If
            Else
                ' Online Daruma printing uses the same path-only call as offline, so the Daruma
                ' library works from the XML file itself.
                If NoModeloImpressora = Enumerador.ModeloImpressora.DarumaDR800 Then
                    ImprimirDarumaDR800(DsCaminhoXml)
                ElseIf NoModeloImpressora = Enumerador.ModeloImpressora.Epson Then
                    Dim nfe As XML.TNfeProc
                    ' XML.TNfeProc.LerArqvuivo takes the same arguments as the offline TNFe
                    ' reader, but the result carries both the note and its protocol.
                    nfe = XML.TNfeProc.LerArqvuivo(DsConexaoLocal, CdPessoaUsuaria, CdTipoNF, ChaveAcesso, DsCaminhoXml)
                    ImprimirEpsonT20(nfe.NFe, nfe.protNFe, NoModeloImpressora, DsPortaOuIP, NmCliente, CdIEstRg, NmClienteVeiculo, NmMotorista, NoRequisicao, CdTipoVenda, NmFuncionario, CdVeiculo, NoKM, VlLimiteDisponivel, IcMostrarLimiteDisponivelNaNfce, IcSemControleDeLimite, NmObservacao)
                ElseIf NoModeloImpressora = Enumerador.ModeloImpressora.Bematech Then
                    Dim nfe As XML.TNfeProc
                    nfe = XML.TNfeProc.LerArqvuivo(DsConexaoLocal, CdPessoaUsuaria, CdTipoNF, ChaveAcesso, DsCaminhoXml)
                    ImprimirBematechMP4200(nfe.NFe, nfe.protNFe, NoModeloImpressora, DsPortaOuIP, NmCliente, CdIEstRg, NmClienteVeiculo, NmMotorista, NoRequisicao, CdTipoVenda, NmFuncionario, CdVeiculo, NoKM, VlLimiteDisponivel, IcMostrarLimiteDisponivelNaNfce, IcSemControleDeLimite, NmObservacao)
                ElseIf NoModeloImpressora = Enumerador.ModeloImpressora.BematechFiscalModificado Then
                    Dim nfe As XML.TNfeProc
                    nfe = XML.TNfeProc.LerArqvuivo(DsConexaoLocal, CdPessoaUsuaria, CdTipoNF, ChaveAcesso, DsCaminhoXml)
                    ImprimirBematechMP4000(nfe.NFe, nfe.protNFe, NoModeloImpressora, DsPortaOuIP, NmCliente, CdIEstRg, NmClienteVeiculo, NmMotorista, NoRequisicao, CdTipoVenda, NmFuncionario, CdVeiculo, NoKM, VlLimiteDisponivel, IcMostrarLimiteDisponivelNaNfce, IcSemControleDeLimite, NmObservacao)
                Else
                    Throw New Exception("Não foi implementado impressão para impressora Modelo :" & NoModeloImpressora.ToString)
                End If
            End If
        Catch ex As Exception
            ' The same exact-text match as in GetDANFCe turns the SqlClient error 26 message into
            ' a shorter connectivity message. Every other error is rethrown unchanged.
            If ex.Message = "Erro de rede ou específico à instância ao estabelecer conexão com o SQL Server. O servidor não foi encontrado ou não estava acessível. Verifique se o nome da instância está correto e se o SQL Server está configurado para permitir conexões remotas. (provider: SQL Network Interfaces, error: 26 - Erro ao Localizar Servidor/Instância Especificada)" Then
                Throw New Exception("Este computador esta sem internet ou o Servidor com o Ip '203.0.113.10' não esta respondendo")
            Else
                Throw ex
            End If
        End Try

    End Sub

#End Region

#Region "Funçoes Privadas"

    ''' <summary>
    ''' The text helpers of Comum. UtilPDF's Texto function would otherwise hide that class here.
    ''' Without an alignment, text is centred in its columns.
    ''' </summary>
    Private Shadows Class Texto
        Inherits BriviLio.Valor.Comum.Texto

        ''' <summary>
        ''' Overloads adds this three-argument form next to the inherited four-argument one, so
        ''' calls that pass a ContentAlignment still reach the base method unchanged.
        ''' </summary>
        Public Overloads Shared Function FixaTamanhoVariavel(ByVal DsTexto As String, ByVal NoTamanho As Integer, ByVal DsPreenchimento As String) As String
            Return FixaTamanhoVariavel(DsTexto, NoTamanho, DsPreenchimento, ContentAlignment.MiddleCenter)
        End Function
    End Class

    ''' <summary>
    ''' Receipt cell: UtilPDF's cell with every setting after the size optional, so a call names only
    ''' what it changes (no border, left alignment, plain black Arial by default).
    ''' </summary>
    Private Overloads Function Celula(ByVal texto As String, ByVal tamanho As Integer, Optional ByVal border As Single = 0, Optional ByVal alinhamento As Integer = 0, Optional ByVal Fonte As String = "Arial", Optional ByVal Style As Integer = 0, Optional ByVal color As BaseColor = Nothing) As PdfPCell
        ' BaseColor is a class, so it cannot be the constant default of an Optional parameter.
        ' Nothing is accepted instead and replaced with black here.
        Return MyBase.Celula(texto, tamanho, border, alinhamento, Fonte, Style, If(color, BaseColor.BLACK))
    End Function

    ''' <summary>
    ''' Builds a 63-column text receipt for the Bematech model path. The port is opened and the
    ''' model set, and the logo bitmap is printed. Then the main text block is sent, followed by the
    ''' QR code, the tax footer, a cut and closing the port. The order matters, because each printer
    ''' call takes effect at the moment it is made.
    ''' </summary>
    Private Function ImprimirBematechMP4200(nfe As XML.TNFe, Protocolo As XML.TProtNFe, NoModeloImpressora As Enumerador.ModeloImpressora, DsPortaOuIP As String, NmCliente As String, CdIEstRg As String, NmClienteVeiculo As String, NmMotorista As String, NoRequisicao As Integer, CdTipoVenda As Integer, NmFuncionario As String, CdVeiculo As String, NoKM As Integer, VlLimiteDisponivel As Decimal, IcMostrarLimiteDisponivelNaNfce As Boolean, IcSemControleDeLimite As Boolean, NmObservacao As String) As String
        ' The port named by DsPortaOuIP must be opened before any other BematechMPDLL2032 call,
        ' and the model must be set before text is formatted for it.
        BematechMPDLL2032.IniciaPorta(DsPortaOuIP)
        BematechMPDLL2032.ConfiguraModeloImpressora(NoModeloImpressora)

        Dim Ds As New System.Text.StringBuilder
        Try
            ' Logo 
            Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
            Dim TextoEmitente As String
            Dim retorno As Integer
            ' The logo is printed only when Logo.bmp exists in the common files folder. Its return
            ' code is stored and not checked.
            If File.Exists(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Logo.bmp") Then
                retorno = BematechMPDLL2032.ImprimeBitmap(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Logo.bmp", 0)
            End If

            ' Name and CNPJ share one line when together they fit in 63 columns. Otherwise the
            ' name and the CNPJ each get their own centred line.
            TextoEmitente = nfe.infNFe.emit.xNome & " CNPJ: " + nfe.infNFe.emit.Item.Insert(2, ".").Insert(6, ".").Insert(10, "/").Insert(15, "-")
            If Not TextoEmitente.Length > 63 Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel(nfe.infNFe.emit.xNome & " CNPJ: " + nfe.infNFe.emit.Item.Insert(2, ".").Insert(6, ".").Insert(10, "/").Insert(15, "-"), 63, " "))
            Else
                Ds.AppendLine(Texto.FixaTamanhoVariavel(nfe.infNFe.emit.xNome, 63, " "))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("CNPJ: " + nfe.infNFe.emit.Item.Insert(2, ".").Insert(6, ".").Insert(10, "/").Insert(15, "-"), 63, " "))
            End If

            If String.IsNullOrEmpty(nfe.infNFe.emit.enderEmit.xCpl) Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel(nfe.infNFe.emit.enderEmit.xLgr & " " & nfe.infNFe.emit.enderEmit.nro & ", " & nfe.infNFe.emit.enderEmit.xBairro & " " & nfe.infNFe.emit.enderEmit.xMun & " - " & nfe.infNFe.emit.enderEmit.UF, 63, " "))
            Else
                Ds.AppendLine(Texto.FixaTamanhoVariavel(nfe.infNFe.emit.enderEmit.xLgr & " " & nfe.infNFe.emit.enderEmit.nro & " - " & nfe.infNFe.emit.enderEmit.xCpl & ", " & nfe.infNFe.emit.enderEmit.xBairro & " " & nfe.infNFe.emit.enderEmit.xMun & " - " & nfe.infNFe.emit.enderEmit.UF, 63, " "))
            End If

            Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
            Ds.AppendLine(Texto.FixaTamanhoVariavel("DANFE NFC-e Documento Auxiliar da Nota Fiscal de Consumidor ", 63, " "))
            Ds.AppendLine(Texto.FixaTamanhoVariavel("Eletronica Nao permite aproveitamento de credito", 63, " "))
            Ds.AppendLine(Texto.FixaTamanhoVariavel("Nao permite aproveitamento de credito de ICMS", 63, " "))
            ' After the "NFe" prefix is stripped, the character at index 34 of the key is compared
            ' with 9; a match adds the contingency and pending-authorization notice. This position
            ' is the emission-type digit in the access-key layout.
            If nfe.infNFe.Id.Replace("NFe", "").Substring(34, 1) = 9 Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("EMITIDA EM CONTINGENCIA", 63, " "))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("PENDENTE DE AUTORIZACAO", 63, " "))
            End If
            Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
            ' The column header is left-aligned through the four-argument overload, while plain
            ' lines use the centred three-argument form.
            Ds.AppendLine(Texto.FixaTamanhoVariavel("Codigo Descricao                    Qtde.  Un Vl.Unit Vl.Total", 63, " ", ContentAlignment.MiddleLeft))

            Dim TextoItem As String = String.Empty
            For i = 0 To nfe.infNFe.det.Length - 1
                TextoItem = String.Empty

                ' The product code column is six characters wide: longer codes keep their first
                ' six, shorter ones are zero-filled on the left, e.g. "123" becomes "000123".
                If nfe.infNFe.det(i).prod.cProd.Length > 6 Then
                    TextoItem &= nfe.infNFe.det(i).prod.cProd.Substring(0, 6) & " "
                Else
                    TextoItem &= nfe.infNFe.det(i).prod.cProd.PadLeft(6, "0") & " "
                End If

                ' The description is cut or space-padded to exactly 27 characters plus a
                ' separating space.
                If nfe.infNFe.det(i).prod.xProd.Length > 27 Then
                    TextoItem &= nfe.infNFe.det(i).prod.xProd.Substring(0, 27) & " "
                Else
                    TextoItem &= nfe.infNFe.det(i).prod.xProd.PadRight(27, " ") & " "
                End If

                If nfe.infNFe.det(i).prod.qCom.Length > 6 Then
                    ' Either way the quantity is formatted with three decimals and right-aligned
                    ' in seven characters, e.g. 2 becomes "2,000" and then "  2,000" under pt-BR.
                    TextoItem &= FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.det(i).prod.qCom), 3).PadLeft(7, " ") & " "
                Else
                    TextoItem &= FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.det(i).prod.qCom), 3).PadLeft(7, " ") & " "
                End If

                ' Units longer than two characters keep their first two plus a space. Shorter ones
                ' are padded to three plus a space, so this column is three or four characters
                ' wide.
                If nfe.infNFe.det(i).prod.uCom.Length > 2 Then
                    TextoItem &= nfe.infNFe.det(i).prod.uCom.Substring(0, 2) & " "
                Else
                    TextoItem &= nfe.infNFe.det(i).prod.uCom.PadRight(3, " ") & " "
                End If

                ' The unit price is formatted with three decimals. Results of six or more
                ' characters are cut to their first six, e.g. 123.45 → "123,450" → "123,45", while
                ' shorter ones are right-padded to six.
                If Not (FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.det(i).prod.vUnCom), 3).ToString.Length < 6) Then
                    TextoItem &= FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.det(i).prod.vUnCom), 3).Substring(0, 6) & " "
                Else
                    TextoItem &= FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.det(i).prod.vUnCom), 3).ToString.PadLeft(6, " ") & " "
                End If


                ' The line total is formatted with two decimals. Results of nine or more
                ' characters are cut to nine and followed by a space; shorter ones are left-padded
                ' to nine with no trailing space.
                If Not (FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.det(i).prod.vProd), 2).ToString.Length < 9) Then
                    TextoItem &= FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.det(i).prod.vProd), 2).Substring(0, 9) & " "
                Else
                    TextoItem &= FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.det(i).prod.vProd), 2).PadLeft(9, " ")
                End If

                ' The assembled item line is fixed at 63 columns, left-aligned.
                Ds.AppendLine(Texto.FixaTamanhoVariavel(TextoItem, 63, " ", ContentAlignment.MiddleLeft))
            Next
            Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
            ' The item count is right-aligned in two characters after a fixed run of spaces,
            ' placing it at the right edge of the 63-column line.
            Ds.AppendLine(Texto.FixaTamanhoVariavel("Qtde. Total de Itens                                        " & nfe.infNFe.det.Length.ToString.PadLeft(2, " "), 63, " ", ContentAlignment.MiddleLeft))
            Ds.AppendLine(Texto.FixaTamanhoVariavel("Valor Total R$                                       " & FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.total.ICMSTot.vNF), 2).PadLeft(9, " "), 63, " ", ContentAlignment.MiddleLeft))
            Ds.AppendLine(Texto.FixaTamanhoVariavel("---------------------------------------------------------------", 63, " "))
            If Not String.IsNullOrEmpty(nfe.infNFe.total.ICMSTot.vDesc) AndAlso Not Convert.ToDouble(nfe.infNFe.total.ICMSTot.vDesc) = "0.00" Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel("Valor Descontos R$                                   " & FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.total.ICMSTot.vDesc), 2).PadLeft(9, " "), 63, " ", ContentAlignment.MiddleLeft))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("Valor a Pagar R$                                     " & FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.total.ICMSTot.vNF), 2).PadLeft(9, " "), 63, " ", ContentAlignment.MiddleLeft))
            End If
            ' Each payment line is a label space-padded to a common width, then 20 spaces, then
            ' the amount right-aligned in nine characters. A tPag not listed here gets no label,
            ' only the spaces and the amount.
            If Not IsNothing(nfe.infNFe.pag) Then
                For i = 0 To nfe.infNFe.pag.detPag.Length - 1
                    TextoItem = String.Empty
                    If nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.Dinheiro Then
                        TextoItem &= "Dinheiro                         "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.Cheque Then
                        TextoItem &= "Cheque                           "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.CartaoCredito Then
                        TextoItem &= "Cartao de Credito                "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.CartaoDebito Then
                        TextoItem &= "Cartao de Debito                 "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.CreditoLoja Then
                        TextoItem &= "Credito Loja                     "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.ValeAlimentacao Then
                        TextoItem &= "Vale Alimentacao                 "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.ValeRefeicao Then
                        TextoItem &= "Vale Refeicao                    "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.ValePresente Then
                        TextoItem &= "Vale Presente                    "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.ValeCombustivel Then
                        TextoItem &= "Vale Combustivel                 "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.DuplicataMercantil Then
                        TextoItem &= "Duplicata Mercantil              "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.BoletoBancario Then
                        TextoItem &= "Boleto Bancario                  "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.SemPagamento Then
                        TextoItem &= "Sem Pagamento                    "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.Outros Then
                        TextoItem &= "Outros                           "
                    End If

                    TextoItem &= "                    " & FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.pag.detPag(i).vPag), 2).PadLeft(9, " ")
                    Ds.AppendLine(Texto.FixaTamanhoVariavel(TextoItem, 63, " ", ContentAlignment.MiddleLeft))
                Next
                ' The change line appears only when vlTroco converts to a value above zero.
                If CDbl(nfe.infNFe.pag.vlTroco) > 0 Then
                    Ds.AppendLine(Texto.FixaTamanhoVariavel("Troco                                    " & FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.pag.vlTroco), 2).PadLeft(9, " "), 63, " ", ContentAlignment.MiddleLeft))
                End If
            End If
            Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
            If Not IsNothing(nfe.infNFe.infAdic) AndAlso Not IsNothing(nfe.infNFe.infAdic.infAdFisco) Then
                ' Texto.QuebraDeLinha receives the fiscal note text with a width of 63.
                Ds.AppendLine(Texto.QuebraDeLinha(nfe.infNFe.infAdic.infAdFisco, 63))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
            End If
            If nfe.infNFe.ide.tpAmb = "2" Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel("EMITIDA EM AMBIENTE DE HOMOLOGACAO", 63, " "))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("SEM VALOR FISCAL", 63, " "))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
            End If
            TextoItem = String.Empty
            ' Number, series and emission time, the consultation text and the grouped key are
            ' joined into one line that is appended without FixaTamanhoVariavel. Its wrapping on
            ' paper is left to the printer. dhEmi goes through GetDate, so unparseable text prints
            ' as DateTime.MinValue.
            TextoItem = "Numero " & nfe.infNFe.ide.nNF & " Serie " & nfe.infNFe.ide.serie & " Emissao " & GetDate(nfe.infNFe.ide.dhEmi).ToString("dd/MM/yyyy HH:mm:ss")
            TextoItem &= "Consulte a chave de acesos em " + Util.GetConsultaNFCe(nfe.infNFe.emit.enderEmit.UF, nfe.infNFe.ide.tpAmb = "2", nfe.infNFe.ide.tpAmb = "2")
            TextoItem &= nfe.infNFe.Id.Replace("NFe", "").Insert(4, " ").Insert(9, " ").Insert(14, " ").Insert(19, " ").Insert(24, " ").Insert(29, " ").Insert(34, " ").Insert(39, " ").Insert(44, " ").Insert(49, " ")
            Ds.AppendLine(TextoItem)

            If Not IsNothing(Protocolo) Then
                ' The protocol is printed on two centred lines, a heading and then the number with
                ' its receipt time.
                Ds.AppendLine(Texto.FixaTamanhoVariavel("Protocolo de Autorizacao ", 63, " "))
                Ds.AppendLine(Texto.FixaTamanhoVariavel(Protocolo.infProt.nProt & " " & GetDate(Protocolo.infProt.dhRecbto).ToString("dd/MM/yyyy HH:mm:ss"), 63, " "))
            End If
            Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
            If IsNothing(nfe.infNFe.dest) Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel("CONSUMIDOR NAO IDENTIFICADO", 63, " "))
            Else
                ' Credit-type sales, those below 21, print the debt acknowledgement, a short
                ' signature line, the identification, an optional IE/RG and the customer name. The
                ' optional available-limit line follows. CdIEstRg is passed through
                ' ValidarCampo.RetirarMarcadores before printing.
                If CdTipoVenda < 21 Then
                    Ds.AppendLine(Texto.FixaTamanhoVariavel("RECONHECO ESTA DIVIDA", 63, " "))
                    Ds.AppendLine(Texto.FixaTamanhoVariavel(nfe.infNFe.dest.ItemElementName.ToString() & ": " & nfe.infNFe.dest.Item, 63, " "))
                    If CdIEstRg <> String.Empty Then Ds.AppendLine(Texto.FixaTamanhoVariavel("IE/RG : " & ValidarCampo.RetirarMarcadores(CdIEstRg), 63, " "))
                    Ds.AppendLine(Texto.FixaTamanhoVariavel("-------------------------", 63, " "))
                    Ds.AppendLine(Texto.FixaTamanhoVariavel(NmCliente, 63, " "))
                    ' The limit line appears only when the caller asks for it.
                    ' IcSemControleDeLimite then chooses between a fixed text and the amount.
                    If IcMostrarLimiteDisponivelNaNfce Then
                        If IcSemControleDeLimite Then
                            Ds.AppendLine(Texto.FixaTamanhoVariavel("SALDO DISPONIVEL: SEM CONTROLE DE LIMITE", 63, " "))
                        Else
                            ' Format with "###,##0.00" follows the thread culture, e.g. 1500
                            ' prints as "1.500,00" under pt-BR and "1,500.00" under en-US.
                            Ds.AppendLine(Texto.FixaTamanhoVariavel("SALDO DISPONIVEL: R$ " & Format(VlLimiteDisponivel, "###,##0.00"), 63, " "))
                        End If
                    End If
                Else
                    Ds.AppendLine(Texto.FixaTamanhoVariavel(nfe.infNFe.dest.ItemElementName.ToString() & ": " & nfe.infNFe.dest.Item, 63, " "))
                    If CdIEstRg <> String.Empty Then Ds.AppendLine(Texto.FixaTamanhoVariavel("IE/RG : " & ValidarCampo.RetirarMarcadores(CdIEstRg), 63, " "))
                    Ds.AppendLine(Texto.FixaTamanhoVariavel(NmCliente, 63, " "))
                End If
            End If
            If NmMotorista <> Nothing Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("Motorista  :" & NmMotorista, 63, " ", ContentAlignment.MiddleLeft))
            End If


            If CdVeiculo <> Nothing Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("Veiculo  :" & CdVeiculo, 63, " ", ContentAlignment.MiddleLeft))
            End If

            If NmClienteVeiculo <> Nothing Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("Cliente Veiculo  :" & NmClienteVeiculo, 63, " ", ContentAlignment.MiddleLeft))
            End If
            If NoKM <> Nothing Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("KM  :" & NoKM.ToString, 63, " ", ContentAlignment.MiddleLeft))
            End If


            If NoRequisicao <> Nothing Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("Requisicao :" & NoRequisicao.ToString, 63, " ", ContentAlignment.MiddleLeft))
            End If
            Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
            Ds.AppendLine(Texto.FixaTamanhoVariavel("FUNCIONARIO :" & NmFuncionario, 63, " ", ContentAlignment.MiddleLeft))
            Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
            If NmObservacao <> String.Empty Then Ds.AppendLine(Texto.FixaTamanhoVariavel(NmObservacao, 63, " ", ContentAlignment.MiddleLeft))

            Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
            ' Everything built so far goes to the printer in a single FormataTX call, which comes
            ' before the QR code, so the QR prints below this text.
            BematechMPDLL2032.FormataTX(Ds.ToString(), 1, 0, 0, 0, 0)

            '---------
            Ds = New System.Text.StringBuilder
            ' The barcode settings are applied before ImprimeCodigoQRCODE, which prints the QR
            ' code from the text of infNFeSupl.qrCode. Neither return code is checked.
            retorno = BematechMPDLL2032.ConfiguraCodigoBarras(162, 1, 2, 0, 167)
            retorno = BematechMPDLL2032.ImprimeCodigoQRCODE(1, 4, 0, 10, 1, nfe.infNFeSupl.qrCode.Value.ToString)
            Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
            ' Ds was replaced by a new buffer, so this footer holds only the dash line, the tax
            ' text and blank lines. When infCpl is empty, two blank lines are sent instead.
            If Not String.IsNullOrEmpty(nfe.infNFe.infAdic.infCpl) Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel("Informacoes dos Tributos Totais Incidentes ,Lei Federal 12.741/2012", 63, " ", ContentAlignment.MiddleLeft))
                Ds.AppendLine(nfe.infNFe.infAdic.infCpl)
                Ds.AppendLine("")
            Else
                Ds.AppendLine("")
                Ds.AppendLine("")
            End If

            ' Order is fixed: the footer is sent, then the guillotine cuts, then the port is
            ' closed.
            BematechMPDLL2032.FormataTX(Ds.ToString(), 1, 0, 0, 0, 0)
            BematechMPDLL2032.AcionaGuilhotina(0)
            BematechMPDLL2032.FechaPorta()
        Catch ex As Exception
            Throw ex
        End Try

        ' Returns only the footer buffer, because Ds was replaced after the main block was sent.
        Return Ds.ToString
    End Function

    ''' <summary>
    ''' The same receipt as the MP4200 routine, narrowed to 43 columns for the
    ''' BematechFiscalModificado model. The title is split over four lines, the name and CNPJ always
    ''' take separate lines, and the columns are narrower. FormataTX gets 2 as its second argument,
    ''' and the QR call passes 5 where the MP4200 routine passes 4. IcMostrarLimiteDisponivelNaNfce
    ''' is an Integer here. The caller's Boolean True arrives as −1, and any non-zero value shows
    ''' the limit line.
    ''' </summary>
    Private Function ImprimirBematechMP4000(nfe As XML.TNFe, Protocolo As XML.TProtNFe, NoModeloImpressora As Enumerador.ModeloImpressora, DsPortaOuIP As String, NmCliente As String, CdIEstRg As String, NmClienteVeiculo As String, NmMotorista As String, NoRequisicao As Integer, CdTipoVenda As Integer, NmFuncionario As String, CdVeiculo As String, NoKM As Integer, VlLimiteDisponivel As Decimal, IcMostrarLimiteDisponivelNaNfce As Integer, IcSemControleDeLimite As Boolean, NmObservacao As String) As String
        ' As in the MP4200 routine, the port opens first and the model is set before any text or
        ' bitmap call.
        BematechMPDLL2032.IniciaPorta(DsPortaOuIP)
        BematechMPDLL2032.ConfiguraModeloImpressora(NoModeloImpressora)

        Dim Ds As New System.Text.StringBuilder
        Try
            ' Logo 
            Ds.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " "))
            Dim retorno As Integer
            ' The logo is printed immediately, ahead of the buffered text, and only when Logo.BMP
            ' exists.
            If File.Exists(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Logo.BMP") Then
                retorno = BematechMPDLL2032.ImprimeBitmap(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Logo.BMP", 0)
            End If
            ' With only 43 columns, the name, CNPJ, street line and city line each get their own
            ' centred line.
            Ds.AppendLine(Texto.FixaTamanhoVariavel(nfe.infNFe.emit.xNome, 43, " "))
            Ds.AppendLine(Texto.FixaTamanhoVariavel("CNPJ: " + nfe.infNFe.emit.Item.Insert(2, ".").Insert(6, ".").Insert(10, "/").Insert(15, "-"), 43, " "))
            If String.IsNullOrEmpty(nfe.infNFe.emit.enderEmit.xCpl) Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel(nfe.infNFe.emit.enderEmit.xLgr & " " & nfe.infNFe.emit.enderEmit.nro & ", " & nfe.infNFe.emit.enderEmit.xBairro, 43, " "))
            Else
                Ds.AppendLine(Texto.FixaTamanhoVariavel(nfe.infNFe.emit.enderEmit.xLgr & " " & nfe.infNFe.emit.enderEmit.nro & " - " & nfe.infNFe.emit.enderEmit.xCpl & ", " & nfe.infNFe.emit.enderEmit.xBairro, 43, " "))
            End If
            Ds.AppendLine(Texto.FixaTamanhoVariavel(nfe.infNFe.emit.enderEmit.xMun & " - " & nfe.infNFe.emit.enderEmit.UF, 43, " "))
            Ds.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " "))
            ' The title text is split over four lines so that each fits within 43 columns.
            Ds.AppendLine(Texto.FixaTamanhoVariavel("DANFE NFC-e Documento Auxiliar", 43, " "))
            Ds.AppendLine(Texto.FixaTamanhoVariavel("da Nota Fiscal de Consumidor Eletronica", 43, " "))
            Ds.AppendLine(Texto.FixaTamanhoVariavel("Nao permite aproveitamento de credito", 43, " "))
            Ds.AppendLine(Texto.FixaTamanhoVariavel("de ICMS", 43, " "))
            If nfe.infNFe.Id.Replace("NFe", "").Substring(34, 1) = 9 Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " "))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("EMITIDA EM CONTINGÊNCIA", 43, " "))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("Pendente de autorização", 43, " "))
            End If
            Ds.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " "))
            ' The header is left-aligned; its labels are packed closer than in the 63-column
            ' layout.
            Ds.AppendLine(Texto.FixaTamanhoVariavel("Codigo Descricao Qtde.  Un Vl Unit Vl Total", 43, " ", ContentAlignment.MiddleLeft))
            Dim TextoItem As String = String.Empty
            For i = 0 To nfe.infNFe.det.Length - 1
                TextoItem = String.Empty

                ' Same six-character code rule as the wider layout: longer codes are cut, shorter
                ' ones are zero-filled on the left.
                If nfe.infNFe.det(i).prod.cProd.Length > 6 Then
                    TextoItem &= nfe.infNFe.det(i).prod.cProd.Substring(0, 6) & " "
                Else
                    TextoItem &= nfe.infNFe.det(i).prod.cProd.PadLeft(6, "0") & " "
                End If

                If nfe.infNFe.det(i).prod.xProd.Length > 9 Then
                    TextoItem &= nfe.infNFe.det(i).prod.xProd.Substring(0, 9) & " "
                Else
                    TextoItem &= nfe.infNFe.det(i).prod.xProd.PadRight(10 - nfe.infNFe.det(i).prod.xProd.Length, " ") & " "
                End If

                ' The quantity is formatted with three decimals and padded to six characters
                ' whichever branch runs, e.g. 1 becomes " 1,000".
                If nfe.infNFe.det(i).prod.qCom.Length > 6 Then
                    TextoItem &= FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.det(i).prod.qCom), 3).PadLeft(6, " ") & " "
                Else
                    TextoItem &= FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.det(i).prod.qCom), 3).PadLeft(6, " ") & " "
                End If

                If nfe.infNFe.det(i).prod.uCom.Length > 2 Then
                    TextoItem &= nfe.infNFe.det(i).prod.uCom.Substring(0, 2) & " "
                Else
                    TextoItem &= nfe.infNFe.det(i).prod.uCom.PadRight(3 - nfe.infNFe.det(i).prod.uCom.Length, " ") & " "
                End If

                If nfe.infNFe.det(i).prod.vUnCom.ToString.Length > 5 Then
                    TextoItem &= FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.det(i).prod.vUnCom), 3).PadLeft(7, " ") & " "
                Else
                    TextoItem &= FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.det(i).prod.vUnCom), 3).ToString.PadLeft(7, " ") & " "
                End If

                If nfe.infNFe.det(i).prod.vProd.ToString.Length > 7 Then
                    TextoItem &= FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.det(i).prod.vProd), 2).PadLeft(8, " ")
                Else
                    TextoItem &= FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.det(i).prod.vProd), 2).PadLeft(8, " ")
                End If

                Ds.AppendLine(Texto.FixaTamanhoVariavel(TextoItem, 43, " ", ContentAlignment.MiddleLeft))
            Next
            Ds.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " "))
            ' The label is followed by spaces and the count padded to two characters, so the count
            ' lands near column 43.
            Ds.AppendLine(Texto.FixaTamanhoVariavel("Qtde. Total de Itens                     " & nfe.infNFe.det.Length.ToString.PadLeft(2, " "), 43, " ", ContentAlignment.MiddleLeft))
            Ds.AppendLine(Texto.FixaTamanhoVariavel("Valor Total R$                    " & FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.total.ICMSTot.vNF), 2).PadLeft(9, " "), 43, " ", ContentAlignment.MiddleLeft))
            Ds.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " "))
            If Not String.IsNullOrEmpty(nfe.infNFe.total.ICMSTot.vDesc) AndAlso Not Convert.ToDouble(nfe.infNFe.total.ICMSTot.vDesc) = "0.00" Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel("Valor Descontos R$                " & FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.total.ICMSTot.vDesc), 2).PadLeft(9, " "), 43, " ", ContentAlignment.MiddleLeft))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("Valor a Pagar R$                  " & FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.total.ICMSTot.vNF), 2).PadLeft(9, " "), 43, " ", ContentAlignment.MiddleLeft))
            End If
            If Not IsNothing(nfe.infNFe.pag) Then
                For i = 0 To nfe.infNFe.pag.detPag.Length - 1
                    TextoItem = String.Empty
                    If nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.Dinheiro Then
                        TextoItem &= "Dinheiro           "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.Cheque Then
                        TextoItem &= "Cheque             "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.CartaoCredito Then
                        TextoItem &= "Cartao de Credito  "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.CartaoDebito Then
                        TextoItem &= "Cartao de Debito   "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.CreditoLoja Then
                        TextoItem &= "Credito Loja       "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.ValeAlimentacao Then
                        TextoItem &= "Vale Alimentacao   "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.ValeRefeicao Then
                        TextoItem &= "Vale Refeicao      "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.ValePresente Then
                        TextoItem &= "Vale Presente      "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.ValeCombustivel Then
                        TextoItem &= "Vale Combustivel   "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.DuplicataMercantil Then
                        TextoItem &= "Duplicata Mercantil"
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.BoletoBancario Then
                        TextoItem &= "Boleto Bancario    "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.SemPagamento Then
                        TextoItem &= "Sem Pagamento      "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.Outros Then
                        TextoItem &= "Outros             "
                    End If

                    TextoItem &= "               " & FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.pag.detPag(i).vPag), 2).PadLeft(9, " ")
                    Ds.AppendLine(Texto.FixaTamanhoVariavel(TextoItem, 43, " ", ContentAlignment.MiddleLeft))
                Next
                ' The change line uses the same positive-value test as the wider layouts, with the
                ' amount padded to nine characters.
                If CDbl(nfe.infNFe.pag.vlTroco) > 0 Then
                    Ds.AppendLine(Texto.FixaTamanhoVariavel("Troco                             " & FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.pag.vlTroco), 2).PadLeft(9, " "), 43, " ", ContentAlignment.MiddleLeft))
                End If
            End If
            Ds.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " "))
            If Not IsNothing(nfe.infNFe.infAdic) AndAlso Not IsNothing(nfe.infNFe.infAdic.infAdFisco) Then
                ' Texto.QuebraDeLinha receives the fiscal note with a width of 43, matching this
                ' layout.
                Ds.AppendLine(Texto.QuebraDeLinha(nfe.infNFe.infAdic.infAdFisco, 43))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " "))
            End If
            If nfe.infNFe.ide.tpAmb = "2" Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel("EMITIDA EM AMBIENTE DE HOMOLOGACAO", 43, " "))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("SEM VALOR FISCAL", 43, " "))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " "))
            End If
            TextoItem = String.Empty
            TextoItem = "Numero " & nfe.infNFe.ide.nNF & " Serie " & nfe.infNFe.ide.serie & " Emissao " & GetDate(nfe.infNFe.ide.dhEmi).ToString("dd/MM/yyyy HH:mm:ss")
            TextoItem &= "Consulte a chave de acesos em " + Util.GetConsultaNFCe(nfe.infNFe.emit.enderEmit.UF, nfe.infNFe.ide.tpAmb = "2", nfe.infNFe.ide.tpAmb = "2")
            TextoItem &= nfe.infNFe.Id.Replace("NFe", "").Insert(4, " ").Insert(9, " ").Insert(14, " ").Insert(19, " ").Insert(24, " ").Insert(29, " ").Insert(34, " ").Insert(39, " ").Insert(44, " ").Insert(49, " ")
            Ds.AppendLine(TextoItem)
            If Not IsNothing(Protocolo) Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel("Protocolo de Autorizacao ", 43, " "))
                Ds.AppendLine(Texto.FixaTamanhoVariavel(Protocolo.infProt.nProt & " " & GetDate(Protocolo.infProt.dhRecbto).ToString("dd/MM/yyyy HH:mm:ss"), 43, " "))
            End If
            Ds.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " "))
            If IsNothing(nfe.infNFe.dest) Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel("CONSUMIDOR NAO IDENTIFICADO", 43, " "))
            Else
                If CdTipoVenda < 21 Then
                    Ds.AppendLine(Texto.FixaTamanhoVariavel("RECONHECO ESTA DIVIDA", 43, " "))
                    Ds.AppendLine("")
                    Ds.AppendLine(Texto.FixaTamanhoVariavel(nfe.infNFe.dest.ItemElementName.ToString() & ": " & nfe.infNFe.dest.Item, 43, " "))
                    If CdIEstRg <> String.Empty Then Ds.AppendLine(Texto.FixaTamanhoVariavel("IE/RG : " & ValidarCampo.RetirarMarcadores(CdIEstRg), 43, " "))
                    Ds.AppendLine(Texto.FixaTamanhoVariavel("----------------------", 43, " "))
                    Ds.AppendLine(Texto.FixaTamanhoVariavel(NmCliente, 43, " "))
                    ' An Integer used as a condition is true when non-zero.
                    If IcMostrarLimiteDisponivelNaNfce Then
                        If IcSemControleDeLimite Then
                            Ds.AppendLine(Texto.FixaTamanhoVariavel("SALDO DISPONIVEL: SEM CONTROLE DE LIMITE", 43, " "))
                        Else
                            Ds.AppendLine(Texto.FixaTamanhoVariavel("SALDO DISPONIVEL: R$ " & Format(VlLimiteDisponivel, "###,##0.00"), 43, " "))
                        End If
                    End If
                Else
                    Ds.AppendLine(Texto.FixaTamanhoVariavel(nfe.infNFe.dest.ItemElementName.ToString() & ": " & nfe.infNFe.dest.Item, 43, " "))
                    If CdIEstRg <> String.Empty Then Ds.AppendLine(Texto.FixaTamanhoVariavel("IE/RG : " & ValidarCampo.RetirarMarcadores(CdIEstRg), 43, " "))
                    Ds.AppendLine(Texto.FixaTamanhoVariavel(NmCliente, 43, " "))
                End If
            End If
            If NmMotorista <> Nothing Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " "))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("Motorista  :" & NmMotorista, 43, " ", ContentAlignment.MiddleLeft))
            End If
            If CdVeiculo <> Nothing Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " "))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("Veiculo  :" & CdVeiculo, 43, " ", ContentAlignment.MiddleLeft))
            End If
            If NmClienteVeiculo <> Nothing Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " "))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("Cliente Veiculo  :" & NmClienteVeiculo, 43, " ", ContentAlignment.MiddleLeft))
            End If

            If NoKM <> Nothing Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " "))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("KM  :" & NoKM.ToString, 43, " ", ContentAlignment.MiddleLeft))
            End If

            If NoRequisicao <> Nothing Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " "))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("Requisicao :" & NoRequisicao.ToString, 43, " ", ContentAlignment.MiddleLeft))
            End If
            Ds.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " "))
            Ds.AppendLine(Texto.FixaTamanhoVariavel("FUNCIONARIO :" & NmFuncionario, 43, " ", ContentAlignment.MiddleLeft))
            Ds.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " "))
            If NmObservacao <> String.Empty Then Ds.AppendLine(Texto.FixaTamanhoVariavel(NmObservacao, 43, " ", ContentAlignment.MiddleLeft))

            ' The main block is sent with 2 as the second FormataTX argument, where the 63-column
            ' routines use 1.
            BematechMPDLL2032.FormataTX(Ds.ToString(), 2, 0, 0, 0, 0)

            '---------
            Ds = New System.Text.StringBuilder
            retorno = BematechMPDLL2032.ConfiguraCodigoBarras(162, 1, 2, 0, 167)
            ' QR printing follows the barcode configuration; this model passes 5 as the second
            ' argument.
            retorno = BematechMPDLL2032.ImprimeCodigoQRCODE(1, 5, 0, 10, 1, nfe.infNFeSupl.qrCode.Value.ToString)
            Ds.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " "))
            ' With tax text, the footer has two heading lines, the text and four blank lines;
            ' without it, two blank lines. The blank lines are sent before the cut command, so
            ' they end up above the cut.
            If Not String.IsNullOrEmpty(nfe.infNFe.infAdic.infCpl) Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel("Informacoes dos Tributos Totais Incidentes", 43, " ", ContentAlignment.MiddleLeft))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("(Lei Federal 12.741/2012)", 43, " ", ContentAlignment.MiddleLeft))
                Ds.AppendLine(nfe.infNFe.infAdic.infCpl)
                Ds.AppendLine("")
                Ds.AppendLine("")
                Ds.AppendLine("")
                Ds.AppendLine("")
            Else
                Ds.AppendLine("")
                Ds.AppendLine("")
            End If

            BematechMPDLL2032.FormataTX(Ds.ToString(), 2, 0, 0, 0, 0)
            BematechMPDLL2032.AcionaGuilhotina(0)
            BematechMPDLL2032.FechaPorta()
        Catch ex As Exception
            Throw ex
        End Try

        ' As in the MP4200 routine, the returned text is only the footer buffer.
        Return Ds.ToString
    End Function

    ''' <summary>
    ''' Sends the XML file at DsCaminhoXml to the Daruma printer through
    ''' DarumaDR800.iCFImprimir_NFCe_Daruma, which builds the receipt from the file itself. None of
    ''' the customer or sale arguments reach this printer.
    ''' </summary>
    Private Sub ImprimirDarumaDR800(DsCaminhoXml As String)
        ' An empty path is rejected before any printer call. Nothing also counts as empty in this
        ' VB string comparison.
        If DsCaminhoXml = String.Empty Then Throw New Exception("Não foi passado o Caminho do XML para imprimir na impressora 'DarumaDR800'")
        '  1 = nâo emite beep
        ' 48 = emite beep

        Dim bBeep As Integer = 48
        ' 1 = não guilhotina
        ' 0 = guilhotina
        Dim bCorta As Integer = 1
        ' The two empty strings fill the call's second and third parameters, and the beep and cut
        ' settings follow.
        Dim iRetornoDaruma As Integer = DarumaDR800.iCFImprimir_NFCe_Daruma(DsCaminhoXml, String.Empty, String.Empty, bBeep, bCorta)
        ' Only a return of 1 counts as success. Any other code is turned into an exception message
        ' by DarumaDR800.TrataRetorno.
        If Not iRetornoDaruma = 1 Then
            Throw New Exception(DarumaDR800.TrataRetorno(iRetornoDaruma))
        End If

    End Sub

    ''' <summary>
    ''' A 63-column receipt for the Epson model, built like the MP4200 routine but through
    ''' InterfaceEpsonNF. It sets no printer model and prints no logo. It also passes 5 as the QR
    ''' size argument and sends no trailing blank lines after the tax text.
    ''' </summary>
    Private Function ImprimirEpsonT20(nfe As XML.TNFe, Protocolo As XML.TProtNFe, NoModeloImpressora As Enumerador.ModeloImpressora, DsPortaOuIP As String, NmCliente As String, CdIEstRg As String, NmClienteVeiculo As String, NmMotorista As String, NoRequisicao As Integer, CdTipoVenda As Integer, NmFuncionario As String, CdVeiculo As String, NoKM As Integer, VlLimiteDisponivel As Decimal, IcMostrarLimiteDisponivelNaNfce As Boolean, IcSemControleDeLimite As Boolean, NmObservacao As String) As String
        Dim retorno As Integer = InterfaceEpsonNF.IniciaPorta(DsPortaOuIP)
        Dim Ds As New System.Text.StringBuilder
        Try
            Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
            Dim TextoEmitente As String

            TextoEmitente = nfe.infNFe.emit.xNome & " CNPJ: " + nfe.infNFe.emit.Item.Insert(2, ".").Insert(6, ".").Insert(10, "/").Insert(15, "-")
            ' Name and CNPJ share a line when they fit in 63 columns; otherwise each gets its own
            ' line.
            If Not TextoEmitente.Length > 63 Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel(TextoEmitente, 63, " "))
            Else
                Ds.AppendLine(Texto.FixaTamanhoVariavel(nfe.infNFe.emit.xNome, 63, " "))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("CNPJ: " + nfe.infNFe.emit.Item.Insert(2, ".").Insert(6, ".").Insert(10, "/").Insert(15, "-"), 63, " "))
            End If

            If String.IsNullOrEmpty(nfe.infNFe.emit.enderEmit.xCpl) Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel(nfe.infNFe.emit.enderEmit.xLgr & " " & nfe.infNFe.emit.enderEmit.nro & ", " & nfe.infNFe.emit.enderEmit.xBairro & " " & nfe.infNFe.emit.enderEmit.xMun & " - " & nfe.infNFe.emit.enderEmit.UF, 63, " "))
            Else
                Ds.AppendLine(Texto.FixaTamanhoVariavel(nfe.infNFe.emit.enderEmit.xLgr & " " & nfe.infNFe.emit.enderEmit.nro & " - " & nfe.infNFe.emit.enderEmit.xCpl & ", " & nfe.infNFe.emit.enderEmit.xBairro & " " & nfe.infNFe.emit.enderEmit.xMun & " - " & nfe.infNFe.emit.enderEmit.UF, 63, " "))
            End If


            Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
            Ds.AppendLine(Texto.FixaTamanhoVariavel("DANFE NFC-e Documento Auxiliar da Nota Fiscal de Consumidor ", 63, " "))
            Ds.AppendLine(Texto.FixaTamanhoVariavel("Eletronica Nao permite aproveitamento de credito", 63, " "))
            Ds.AppendLine(Texto.FixaTamanhoVariavel("Nao permite aproveitamento de credito de ICMS", 63, " "))
            ' The same emission-type test on index 34 of the key as in the Bematech routines adds
            ' the contingency notice.
            If nfe.infNFe.Id.Replace("NFe", "").Substring(34, 1) = 9 Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("EMITIDA EM CONTINGENCIA", 63, " "))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("PENDENTE DE AUTORIZACAO", 63, " "))
            End If
            Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
            Ds.AppendLine(Texto.FixaTamanhoVariavel("Codigo Descricao                    Qtde.  Un Vl.Unit Vl.Total", 63, " ", ContentAlignment.MiddleLeft))

            Dim TextoItem As String = String.Empty
            For i = 0 To nfe.infNFe.det.Length - 1
                TextoItem = String.Empty

                If nfe.infNFe.det(i).prod.cProd.Length > 6 Then
                    TextoItem &= nfe.infNFe.det(i).prod.cProd.Substring(0, 6) & " "
                Else
                    TextoItem &= nfe.infNFe.det(i).prod.cProd.PadLeft(6, "0") & " "
                End If

                If nfe.infNFe.det(i).prod.xProd.Length > 27 Then
                    TextoItem &= nfe.infNFe.det(i).prod.xProd.Substring(0, 27) & " "
                Else
                    TextoItem &= nfe.infNFe.det(i).prod.xProd.PadRight(27, " ") & " "
                End If

                If nfe.infNFe.det(i).prod.qCom.Length > 6 Then
                    TextoItem &= FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.det(i).prod.qCom), 3).PadLeft(7, " ") & " "
                Else
                    TextoItem &= FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.det(i).prod.qCom), 3).PadLeft(7, " ") & " "
                End If

                If nfe.infNFe.det(i).prod.uCom.Length > 2 Then
                    TextoItem &= nfe.infNFe.det(i).prod.uCom.Substring(0, 2) & " "
                Else
                    TextoItem &= nfe.infNFe.det(i).prod.uCom.PadRight(3, " ") & " "
                End If

                If nfe.infNFe.det(i).prod.vUnCom.ToString.Length > 5 Then
                    TextoItem &= FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.det(i).prod.vUnCom), 3).PadLeft(7, " ") & " "
                Else
                    TextoItem &= FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.det(i).prod.vUnCom), 3).ToString.PadLeft(7, " ") & " "
                End If

                ' The line total is right-aligned in seven characters, and a space is appended
                ' only when the raw vProd text is longer than seven characters.
                If nfe.infNFe.det(i).prod.vProd.ToString.Length > 7 Then
                    TextoItem &= FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.det(i).prod.vProd), 2).PadLeft(7, " ") & " "
                Else
                    TextoItem &= FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.det(i).prod.vProd), 2).PadLeft(7, " ")
                End If

                Ds.AppendLine(Texto.FixaTamanhoVariavel(TextoItem, 63, " ", ContentAlignment.MiddleLeft))
            Next
            Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
            Ds.AppendLine(Texto.FixaTamanhoVariavel("Qtde. Total de Itens                                        " & nfe.infNFe.det.Length.ToString.PadLeft(2, " "), 63, " ", ContentAlignment.MiddleLeft))
            Ds.AppendLine(Texto.FixaTamanhoVariavel("Valor Total R$                                       " & FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.total.ICMSTot.vNF), 2).PadLeft(9, " "), 63, " ", ContentAlignment.MiddleLeft))
            Ds.AppendLine(Texto.FixaTamanhoVariavel("---------------------------------------------------------------", 63, " "))
            If Not String.IsNullOrEmpty(nfe.infNFe.total.ICMSTot.vDesc) AndAlso Not Convert.ToDouble(nfe.infNFe.total.ICMSTot.vDesc) = "0.00" Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel("Valor Descontos R$                                   " & FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.total.ICMSTot.vDesc), 2).PadLeft(9, " "), 63, " ", ContentAlignment.MiddleLeft))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("Valor a Pagar R$                                     " & FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.total.ICMSTot.vNF), 2).PadLeft(9, " "), 63, " ", ContentAlignment.MiddleLeft))
            End If
            If Not IsNothing(nfe.infNFe.pag) Then
                For i = 0 To nfe.infNFe.pag.detPag.Length - 1
                    TextoItem = String.Empty
                    If nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.Dinheiro Then
                        TextoItem &= "Dinheiro                         "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.Cheque Then
                        TextoItem &= "Cheque                           "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.CartaoCredito Then
                        TextoItem &= "Cartao de Credito                "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.CartaoDebito Then
                        TextoItem &= "Cartao de Debito                 "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.CreditoLoja Then
                        TextoItem &= "Credito Loja                     "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.ValeAlimentacao Then
                        TextoItem &= "Vale Alimentacao                 "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.ValeRefeicao Then
                        TextoItem &= "Vale Refeicao                    "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.ValePresente Then
                        TextoItem &= "Vale Presente                    "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.ValeCombustivel Then
                        TextoItem &= "Vale Combustivel                 "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.DuplicataMercantil Then
                        TextoItem &= "Duplicata Mercantil              "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.BoletoBancario Then
                        TextoItem &= "Boleto Bancario                  "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.SemPagamento Then
                        TextoItem &= "Sem Pagamento                    "
                    ElseIf nfe.infNFe.pag.detPag(i).tPag = XML.TNFeInfNFePagTPag.Outros Then
                        TextoItem &= "Outros                           "
                    End If

                    TextoItem &= "                    " & FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.pag.detPag(i).vPag), 2).PadLeft(9, " ")
                    Ds.AppendLine(Texto.FixaTamanhoVariavel(TextoItem, 63, " ", ContentAlignment.MiddleLeft))
                Next
                ' The change line is printed only when vlTroco converts to more than zero.
                If CDbl(nfe.infNFe.pag.vlTroco) > 0 Then
                    Ds.AppendLine(Texto.FixaTamanhoVariavel("Troco                                    " & FormatNumber(Conversor.ConverterStringParaDecimal.Converter(nfe.infNFe.pag.vlTroco), 2).PadLeft(9, " "), 63, " ", ContentAlignment.MiddleLeft))
                End If
            End If
            Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
            If Not IsNothing(nfe.infNFe.infAdic) AndAlso Not IsNothing(nfe.infNFe.infAdic.infAdFisco) Then
                Ds.AppendLine(Texto.QuebraDeLinha(nfe.infNFe.infAdic.infAdFisco, 63))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
            End If
            If nfe.infNFe.ide.tpAmb = "2" Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel("EMITIDA EM AMBIENTE DE HOMOLOGACAO", 63, " "))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("SEM VALOR FISCAL", 63, " "))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
            End If
            TextoItem = String.Empty
            ' Number, emission time, consultation text and grouped key form one unpadded line, as
            ' in the Bematech routines.
            TextoItem = "Numero " & nfe.infNFe.ide.nNF & " Serie " & nfe.infNFe.ide.serie & " Emissao " & GetDate(nfe.infNFe.ide.dhEmi).ToString("dd/MM/yyyy HH:mm:ss")
            TextoItem &= "Consulte a chave de acesos em " + Util.GetConsultaNFCe(nfe.infNFe.emit.enderEmit.UF, nfe.infNFe.ide.tpAmb = "2", nfe.infNFe.ide.tpAmb = "2")
            TextoItem += nfe.infNFe.Id.Replace("NFe", "").Insert(4, " ").Insert(9, " ").Insert(14, " ").Insert(19, " ").Insert(24, " ").Insert(29, " ").Insert(34, " ").Insert(39, " ").Insert(44, " ").Insert(49, " ")
            Ds.AppendLine(TextoItem)

            If Not IsNothing(Protocolo) Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel("Protocolo de Autorizacao ", 63, " "))
                Ds.AppendLine(Texto.FixaTamanhoVariavel(Protocolo.infProt.nProt & " " & GetDate(Protocolo.infProt.dhRecbto).ToString("dd/MM/yyyy HH:mm:ss"), 63, " "))
            End If
            Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
            If IsNothing(nfe.infNFe.dest) Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel("CONSUMIDOR NAO IDENTIFICADO", 63, " "))
            Else
                If CdTipoVenda < 21 Then
                    Ds.AppendLine(Texto.FixaTamanhoVariavel("RECONHECO ESTA DIVIDA", 63, " "))
                    Ds.AppendLine(Texto.FixaTamanhoVariavel(nfe.infNFe.dest.ItemElementName.ToString() & ": " & nfe.infNFe.dest.Item, 63, " "))
                    If CdIEstRg <> String.Empty Then Ds.AppendLine(Texto.FixaTamanhoVariavel("IE/RG : " & ValidarCampo.RetirarMarcadores(CdIEstRg), 63, " "))
                    Ds.AppendLine(Texto.FixaTamanhoVariavel("-------------------------", 63, " "))
                    Ds.AppendLine(Texto.FixaTamanhoVariavel(NmCliente, 43, " "))
                    If IcMostrarLimiteDisponivelNaNfce Then
                        If IcSemControleDeLimite Then
                            Ds.AppendLine(Texto.FixaTamanhoVariavel("SALDO DISPONIVEL: SEM CONTROLE DE LIMITE", 63, " "))
                        Else
                            Ds.AppendLine(Texto.FixaTamanhoVariavel("SALDO DISPONIVEL: R$ " & Format(VlLimiteDisponivel, "###,##0.00"), 63, " "))
                        End If
                    End If
                Else
                    Ds.AppendLine(Texto.FixaTamanhoVariavel(nfe.infNFe.dest.ItemElementName.ToString() & ": " & nfe.infNFe.dest.Item, 63, " "))
                    If CdIEstRg <> String.Empty Then Ds.AppendLine(Texto.FixaTamanhoVariavel("IE/RG : " & ValidarCampo.RetirarMarcadores(CdIEstRg), 63, " "))
                    Ds.AppendLine(Texto.FixaTamanhoVariavel(NmCliente, 63, " "))
                End If

            End If
            If NmMotorista <> Nothing Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("Motorista  :" & NmMotorista, 63, " ", ContentAlignment.MiddleLeft))
            End If


            If CdVeiculo <> Nothing Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("Veiculo  :" & CdVeiculo, 63, " ", ContentAlignment.MiddleLeft))
            End If

            If NmClienteVeiculo <> Nothing Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("Cliente Veiculo  :" & NmClienteVeiculo, 63, " ", ContentAlignment.MiddleLeft))
            End If

            If NoKM <> Nothing Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("KM  :" & NoKM.ToString, 63, " ", ContentAlignment.MiddleLeft))
            End If

            If NoRequisicao <> Nothing Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
                Ds.AppendLine(Texto.FixaTamanhoVariavel("Requisicao :" & NoRequisicao.ToString, 63, " ", ContentAlignment.MiddleLeft))
            End If
            Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
            Ds.AppendLine(Texto.FixaTamanhoVariavel("FUNCIONARIO :" & NmFuncionario, 63, " ", ContentAlignment.MiddleLeft))
            Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
            If NmObservacao <> String.Empty Then Ds.AppendLine(Texto.FixaTamanhoVariavel(NmObservacao, 63, " ", ContentAlignment.MiddleLeft))


            ' The main text block is sent before the QR code, so the QR prints below it.
            InterfaceEpsonNF.FormataTX(Ds.ToString(), 1, 0, 0, 0, 0)
            '---------
            Ds = New System.Text.StringBuilder
            retorno = InterfaceEpsonNF.ConfiguraCodigoBarras(162, 1, 2, 0, 167)
            ' The QR code is printed from the text of infNFeSupl.qrCode after the barcode
            ' configuration call.
            retorno = InterfaceEpsonNF.ImprimeCodigoQRCODE(1, 5, 0, 10, 1, nfe.infNFeSupl.qrCode.Value.ToString)
            Ds.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------------------------------", 63, " "))
            ' With tax text, the footer ends right after infCpl; without it, two blank lines are
            ' sent.
            If Not String.IsNullOrEmpty(nfe.infNFe.infAdic.infCpl) Then
                Ds.AppendLine(Texto.FixaTamanhoVariavel("Informacoes dos Tributos Totais Incidentes ,Lei Federal 12.741/2012", 63, " ", ContentAlignment.MiddleLeft))
                Ds.AppendLine(nfe.infNFe.infAdic.infCpl)
            Else
                Ds.AppendLine("")
                Ds.AppendLine("")
            End If
            ' The footer is sent, then the paper is cut, then the port is closed, in that order.
            InterfaceEpsonNF.FormataTX(Ds.ToString(), 1, 0, 0, 0, 0)
            InterfaceEpsonNF.AcionaGuilhotina(0)
            InterfaceEpsonNF.FechaPorta()
        Catch ex As Exception
            Throw ex
        End Try

        ' The returned text is the footer buffer only.
        Return Ds.ToString
    End Function

    ''' <summary>
    ''' Returns an iTextSharp image of a QR code encoding Texto. The requested width and height are
    ''' both 25, and Nothing means no encoding hints are passed.
    ''' </summary>
    Private Function GeraCodigoBarras(Texto As String) As iTextSharp.text.Image
        Dim dimensionXY = 25
        Dim BarcodeQRCode = New BarcodeQRCode(Texto, dimensionXY, dimensionXY, Nothing)

        Return BarcodeQRCode.GetImage()

    End Function

    ''' <summary>
    ''' Converts XML date-time text to a DateTime using the current thread culture. Text with a UTC
    ''' offset is adjusted to the machine's local time. When parsing fails, TryParse leaves
    ''' DateTime.MinValue, so a bad value prints as 01/01/0001 00:00:00 instead of throwing.
    ''' </summary>
    Private Function GetDate(Data As String) As DateTime
        Dim dtAssinatura As DateTime
        DateTime.TryParse(Data, dtAssinatura)
        Return dtAssinatura
    End Function

    Private Function FormataDecimal(Valor As Decimal) As String
        Return Convert.ToDecimal(Valor, System.Globalization.CultureInfo.CreateSpecificCulture("en-US")).ToString("#,#0.00;(#,#.00)")
    End Function

    Private Function Formata2digitos(Valor As Decimal) As String
        Return Convert.ToDecimal(Valor, System.Globalization.CultureInfo.CreateSpecificCulture("en-US")).ToString("#,#0.00;(#,#0.00)")
    End Function

#End Region


End Class
End Namespace
