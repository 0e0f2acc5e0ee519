' Builds the PDF letter that goes with an NF-e correction event (CC-e) and saves it to disk. The
' first GetDANFe overload loads the event-return XML for an access key. It reads the contingency
' file first and falls back to the EventoNfe table only when that file is absent. From the first
' retEvento it takes the protocol number and registration time, fills a Dados object and hands it
' to the second overload. The second overload builds five iTextSharp tables and writes them, with
' line breaks between, to a PDF named after the key in the Danfe folder.
Imports System.IO
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Rest.Helps
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports BriviLio.ValorNFe.XML
Imports System.Xml.XPath
Imports System.Xml
Imports System.Xml.Serialization


Namespace PDF

    Public Class CartaDeCorrecao

        Inherits UtilPDF

        ''' <summary>
        ''' Holds the values printed on the letter. Cnpj_Do_Emitente receives whatever CNPJ or CPF
        ''' text the caller passes, unchanged.
        ''' </summary>
        Public Class Dados
            Public Property Cnpj_Do_Emitente As String
            Public Property Protocolo As String
            Public Property Hora_do_Protocolo As Date
            Public Property ChaveNfe As String
            Public Property NomedoCliente As String
            Public Property NumeroNota As String
            Public Property DataNota As Date
            Public Property Evento As TEvento
        End Class

        Public Class Retificacao
            Public Property Codigo As String
            Public Property Descricao As String
        End Class

        ''' <summary>
        ''' Either source is turned into a TRetEnvEvento, and both branches fill Dados the same way.
        ''' Only retEvento.First is read, so the protocol and time come from the first event in the
        ''' return.
        ''' </summary>
        Public Function GetDANFe(ByVal ChaveAcesso As String, ByVal CNPJOuCFP As String, ByVal NmPessoa As String, NoNota As Integer, DsCorrecao As String) As Byte()

            ' The key is joined straight to the suffix with no separator, so key "K" gives
            ' "...\XmlDeContingencia\KCCe-ret.xml". When this file exists, the database is never
            ' queried.
            If File.Exists(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & ChaveAcesso & "CCe-ret.xml") Then

                Dim TCCe As TRetEnvEvento = TRetEnvEvento.LerArqvuivo(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & ChaveAcesso & "CCe-ret.xml")
                Dim Dados As New Dados
                Dados.ChaveNfe = ChaveAcesso
                Dados.Cnpj_Do_Emitente = CNPJOuCFP
                ' The date printed after the note number in the letter body is the moment the
                ' letter is generated.
                Dados.DataNota = Date.Now
                Dados.NomedoCliente = NmPessoa
                ' The Integer note number becomes text through implicit conversion, so 123 prints
                ' as "123".
                Dados.NumeroNota = NoNota
                Dim Data As Date
                ' TryParse uses the current culture. On failure it leaves Data at Date.MinValue,
                ' and the header then shows "01/01/0001 00:00" instead of stopping.
                Date.TryParse(TCCe.retEvento.First.infEvento.dhRegEvento, Data)
                Dados.Hora_do_Protocolo = Data
                Dados.Protocolo = TCCe.retEvento.First.infEvento.nProt
                Return GetDANFe(Dados, DsCorrecao)

            Else
                ' The connection is opened only inside the Try, so the Finally block below can
                ' close it on every path.
                Dim Conexao As SqlClient.SqlConnection = Util.ObterConxao

                Try
                    ' ExecuteScalar returns the first column of the first row. With several
                    ' matching rows and no ORDER BY, which XML is used is not fixed. With no row
                    ' it returns Nothing, which leads to the "not found" exception.
                    Dim Command As New SqlClient.SqlCommand("(SELECT DsXML FROM EventoNfe WHERE DsChave =  @DsChave and NoTipo = 2)", Conexao)
                    Command.Parameters.Add(New SqlParameter("@DsChave", ChaveAcesso))
                    Conexao.Open()
                    Dim Resultado = Command.ExecuteScalar
                    If Not IsNothing(Resultado) Then
                        Dim TCCe As TRetEnvEvento = Util.Deserializar(New TRetEnvEvento, Resultado)
                        Dim Dados As New Dados
                        Dados.ChaveNfe = ChaveAcesso
                        Dados.Cnpj_Do_Emitente = CNPJOuCFP
                        Dados.DataNota = Date.Now
                        Dados.NomedoCliente = NmPessoa
                        Dados.NumeroNota = NoNota
                        Dim Data As Date
                        Date.TryParse(TCCe.retEvento.First.infEvento.dhRegEvento, Data)
                        Dados.Hora_do_Protocolo = Data
                        Dados.Protocolo = TCCe.retEvento.First.infEvento.nProt
                        Return GetDANFe(Dados, DsCorrecao)
                    Else
                        ' This exception is caught by the Catch below and rethrown, because its
                        ' message does not match the network-error text.
                        Throw New Exception("XML da CCe não encontrada")
                    End If
                Catch ex As Exception
                    ' The match is on the exact localized message of SqlClient error 26. Only that
                    ' text is replaced by the connectivity message. Any other error, including the
                    ' same error reported in another UI language, is rethrown as it is.
                    If ex.Message = "Erro de rede ou específico à instância ao estabelecer conexão com o SQL Server. O servidor não foi encontrado ou não estava acessível. Verifique se o nome da instância está correto e se o SQL Server está configurado para permitir conexões remotas. (provider: SQL Network Interfaces, error: 26 - Erro ao Localizar Servidor/Instância Especificada)" Then
                        Throw New Exception("Este computador esta sem internet ou o Servidor com o Ip '203.0.113.10' não esta respondendo")
                    Else
                        Throw ex
                    End If
                Finally
                    ' If Open failed, the state is still Closed and nothing is done.
                    If Conexao.State = ConnectionState.Open Then Conexao.Close()
                End Try
            End If
        End Function

        ''' <summary>
        ''' The page is A4 with margins of 14 left, right and top and 20 bottom. FileMode.Create
        ''' overwrites an earlier PDF for the same key, so regenerating a letter replaces the file.
        ''' </summary>
        Public Function GetDANFe(ByVal _Dados As Dados, ByVal DsCorrecao As String) As Byte()

            Dim Doc As New iTextSharp.text.Document(iTextSharp.text.PageSize.A4, 14, 14, 14, 20)
            Dim _Path = Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Danfe\" & _Dados.ChaveNfe & "-CCe.pdf"
            Dim fs = New FileStream(_Path, FileMode.Create)
            ' GetInstance ties the writer to both Doc and fs. Content reaches the file only
            ' through Doc.Add calls made between Doc.Open and Doc.Close.
            Dim pdfWriter As PdfWriter = PdfWriter.GetInstance(Doc, fs)

            Try

                ' This is the line thickness written to the border properties below and passed as
                ' Celula's third argument in the framed cells.
                Dim Grosso As Single = 0.5D

                ' The header has four relative columns (391, 19, 308, 19). Each loop pass adds
                ' exactly four cells: blank, blank, text, blank. Every list entry therefore
                ' becomes one row, with its text in the third column.
                Dim Cab As New iTextSharp.text.pdf.PdfPTable(4)
                With Cab
                    .WidthPercentage = 100
                    Dim Widths() = New Single(3) {391, 19, 308, 19}
                    .SetWidths(Widths)

                    Dim _Lista = New String() _
                             {"Documento Auxiliar da Carta de" _
                              , "Correção Eletrônica" _
                              , "DaCce" _
                              , "Cnpj : " & _Dados.Cnpj_Do_Emitente _
                              , "Protocolo da SEFAZ/Chave da NFE" _
                              , _Dados.Protocolo & ", " & _Dados.Hora_do_Protocolo.ToString("dd/MM/yyyy HH:mm") _
                              , _Dados.ChaveNfe _
                              }

                    ' The first two entries form the title at size 10. Entry 2 gets the longer
                    ' Celula call with font "Arial". The CNPJ, protocol and key lines use size 8.
                    For I As Integer = 0 To _Lista.Count - 1
                        .AddCell(Celula("", 8, 0, 1))
                        .AddCell(Celula("", 8, 0, 1))
                        If I < 2 Then
                            .AddCell(Celula(_Lista(I), 10, 0, 1))
                        ElseIf I = 2 Then
                            .AddCell(Celula(_Lista(I), 10, 0, 1, "Arial", 1, iTextSharp.text.BaseColor.BLACK))
                        Else
                            .AddCell(Celula(_Lista(I), 8, 0, 1))
                        End If
                        .AddCell(Celula("", 8, 0, 1))
                    Next

                    ' These lines draw corner brackets around columns 1–3 by bordering only the
                    ' outer sides of the first and last rows. Row 6 is the last row only because
                    ' the list has seven entries. Adding or removing an entry requires changing
                    ' these indices.
                    CType(.Rows(0).GetCells()(1), iTextSharp.text.Rectangle).BorderWidthTop = Grosso : CType(.Rows(0).GetCells()(1), iTextSharp.text.Rectangle).BorderWidthLeft = Grosso
                    CType(.Rows(0).GetCells()(3), iTextSharp.text.Rectangle).BorderWidthTop = Grosso : CType(.Rows(0).GetCells()(3), iTextSharp.text.Rectangle).BorderWidthRight = Grosso
                    CType(.Rows(6).GetCells()(1), iTextSharp.text.Rectangle).BorderWidthBottom = Grosso : CType(.Rows(6).GetCells()(1), iTextSharp.text.Rectangle).BorderWidthLeft = Grosso
                    CType(.Rows(6).GetCells()(3), iTextSharp.text.Rectangle).BorderWidthBottom = Grosso : CType(.Rows(6).GetCells()(3), iTextSharp.text.Rectangle).BorderWidthRight = Grosso

                End With

                ' Each text starts with a NewLine, which adds a blank line inside its cell and
                ' spaces out the letter's opening paragraphs.
                Dim Corpo1 As New iTextSharp.text.pdf.PdfPTable(1)
                With Corpo1
                    .WidthPercentage = 100
                    .AddCell(Celula(Environment.NewLine & "À " & _Dados.NomedoCliente, 10, 0, 0, "Times New Roman", 1, iTextSharp.text.BaseColor.BLACK))
                    .AddCell(Celula(Environment.NewLine & "Prezados(s) Senhores(s)", 10, 0, 0, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
                    .AddCell(Celula(Environment.NewLine & "REF.: CONFERÊNCIA DE DOCUMENTO FISCAL E COMUNICAÇÃO DE INCORREÇÕES", 10, 0, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
                    .AddCell(Celula(Environment.NewLine & "N/ NOTA FISCAL Nº " & _Dados.NumeroNota & " DE " & _Dados.DataNota.ToString("dd/MM/yyyy HH:mm"), 10, 0, 1, "Times New Roman", 1, iTextSharp.text.BaseColor.BLACK))
                    .AddCell(Celula(Environment.NewLine & Environment.NewLine & "Em face do que determina a legislação fiscal vigente, vimos pela presente comunicar-lhe(s) que a Nota Fiscal em referência contém a(as) irregularidade(s) que abaixo apontamos, cuja correção solicitamos seja providenciada imediatamente.", 10, 0, 0, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
                End With

                Dim Corpo2 As New iTextSharp.text.pdf.PdfPTable(1)
                With Corpo2
                    .WidthPercentage = 100
                    .DefaultCell.Padding = 100
                    Dim Widths() = New Single(0) {791}
                    .SetWidths(Widths)
                    .AddCell(Celula("RETIFICAÇÕES A SEREM CONSIDERADAS", 9, Grosso, 1, "Times New Roman", 1, iTextSharp.text.BaseColor.BLACK))
                    ' The caller's correction text is printed verbatim after "EVENTO: ". No length
                    ' or content check is made.
                    .AddCell(Celula("EVENTO: " & DsCorrecao, 9, Grosso, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
                End With

                Dim Rodape1 As New iTextSharp.text.pdf.PdfPTable(1)
                With Rodape1
                    .WidthPercentage = 100
                    .AddCell(Celula("Para evitar qualquer sanção fiscal, solicitamos acusar o recebimento desta na cópia que a acompanha, devendo a via de V. S.(as) ficar arquivada juntamente com a Nota Fiscal em questão.", 10, 0, 3, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
                    .AddCell(Celula(Environment.NewLine & "Sem outro motivo para o momento, subscrevemo-nos.", 10, 0, 3, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
                End With

                ' The table has two equal columns. The right column holds the closing and the
                ' sender's signature line. The left column stacks rows 2–8 into one framed receipt
                ' box by zeroing the inner top and bottom borders of its cells.
                Dim Rodape2 As New iTextSharp.text.pdf.PdfPTable(2)
                With Rodape2
                    .WidthPercentage = 100
                    .DefaultCell.Padding = 100
                    Dim Widths() = New Single(1) {396, 396}
                    .SetWidths(Widths)

                    .AddCell(Celula("", 10, 0, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
                    .AddCell(Celula("Atenciosamente,", 10, 0, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))

                    .AddCell(Celula("", 10, 0, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
                    .AddCell(Celula("", 10, 0, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))

                    .AddCell(Celula("Acusamos recebimento da 1º via" & Environment.NewLine & Environment.NewLine & Environment.NewLine, 10, Grosso, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
                    .AddCell(Celula("", 10, 0, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
                    ' PdfPTable.Rows lists only completed rows. Each border change therefore has
                    ' to come after the second AddCell of its row, and the row index counts from
                    ' the "Atenciosamente," row as 0.
                    CType(.Rows(2).GetCells()(0), iTextSharp.text.Rectangle).BorderWidthBottom = 0
                    .AddCell(Celula("", 10, Grosso, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
                    .AddCell(Celula("", 10, 0, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
                    CType(.Rows(3).GetCells()(0), iTextSharp.text.Rectangle).BorderWidthTop = 0
                    CType(.Rows(3).GetCells()(0), iTextSharp.text.Rectangle).BorderWidthBottom = 0

                    .AddCell(Celula("_________________________________________", 10, Grosso, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
                    .AddCell(Celula("", 10, 0, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
                    CType(.Rows(4).GetCells()(0), iTextSharp.text.Rectangle).BorderWidthTop = 0
                    CType(.Rows(4).GetCells()(0), iTextSharp.text.Rectangle).BorderWidthBottom = 0
                    .AddCell(Celula("(Local e data)" & Environment.NewLine & Environment.NewLine & Environment.NewLine, 10, Grosso, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
                    .AddCell(Celula("_________________________________________", 10, 0, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
                    CType(.Rows(5).GetCells()(0), iTextSharp.text.Rectangle).BorderWidthTop = 0
                    CType(.Rows(5).GetCells()(0), iTextSharp.text.Rectangle).BorderWidthBottom = 0
                    .AddCell(Celula("", 10, Grosso, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
                    .AddCell(Celula("", 10, 0, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
                    CType(.Rows(6).GetCells()(0), iTextSharp.text.Rectangle).BorderWidthTop = 0
                    CType(.Rows(6).GetCells()(0), iTextSharp.text.Rectangle).BorderWidthBottom = 0
                    .AddCell(Celula("_________________________________________", 10, Grosso, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
                    .AddCell(Celula("", 10, 0, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
                    CType(.Rows(7).GetCells()(0), iTextSharp.text.Rectangle).BorderWidthTop = 0
                    CType(.Rows(7).GetCells()(0), iTextSharp.text.Rectangle).BorderWidthBottom = 0
                    .AddCell(Celula("(Carimbo e assinatura)" & Environment.NewLine & Environment.NewLine, 10, Grosso, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
                    .AddCell(Celula("", 10, 0, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
                    ' Row 8 keeps its bottom border, which closes the receipt box that row 2
                    ' opened with its top border.
                    CType(.Rows(8).GetCells()(0), iTextSharp.text.Rectangle).BorderWidthTop = 0
                End With

                ' The tables are fully built before the document opens. Adding them in this order
                ' sets the page order, and the QuebraLinha calls insert the vertical gaps between
                ' blocks.
                Doc.Open()
                Doc.Add(Cab)
                Doc.Add(Corpo1)
                Doc.Add(QuebraLinha())
                Doc.Add(QuebraLinha())
                Doc.Add(Corpo2)
                Doc.Add(QuebraLinha())
                Doc.Add(Rodape1)
                Doc.Add(QuebraLinha())
                Doc.Add(Rodape2)

            Catch ex As Exception
                Throw ex
            Finally
                ' Closing Doc first writes out the PDF structure, then the stream is released.
                ' This runs on errors too, so a failed build can leave a partial file at _Path.
                Doc.Close()
                fs.Close()
            End Try

            Return Nothing

        End Function
    End Class

End Namespace
