' Builds a PDF of a CT-e correction letter and returns it as bytes. GetDacte finds the correction
' event XML, first as a file in the common-files folder and otherwise in the EventoNfe table. It
' then passes the sent event, the SEFAZ return and the series cut from the access key to GetCCe.
' GetCCe stacks iTextSharp tables of Celula cells into an A4 document written to a memory stream,
' and returns that stream's bytes once the document is closed.
Imports iTextSharp
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.IO
Imports BriviLio.Valor.Comum

Namespace PDF
Public Class CartaDeCorrecao
    Inherits UtilPDF
    ''' <summary>
    ''' Whichever source supplies the XML, both paths end in the same GetCCe call, so the PDF looks
    ''' the same either way. Only the file name and the database key are taken from ChaveAcesso.
    ''' </summary>
    Public Function GetDacte(ChaveAcesso As String, CNPJOuCFP As String, NmPessoa As String, NoCTe As Integer, DtEmisao As DateTime) As Byte()
        ' The file looked for is the access key followed by "CCe-ret.xml" inside the
        ' XmlCteDeContigencia subfolder of Constante.CAMIMHO_ARQUIVOS_COMUNS.
        If System.IO.File.Exists(Constante.CAMIMHO_ARQUIVOS_COMUNS + "\XmlCteDeContigencia\" + ChaveAcesso + "CCe-ret.xml") Then

            Dim xml As New XML.TProcEvento
            xml = xml.LerArqvuivo(Constante.CAMIMHO_ARQUIVOS_COMUNS + "\XmlCteDeContigencia\" + ChaveAcesso + "CCe-ret.xml")
            ' Serie is read from the access key (three digits after the model).
            Return GetCCe(xml.eventoCTe, xml.retEventoCTe, NmPessoa, NoCTe, CInt(ChaveAcesso.Substring(22, 3)), DtEmisao)
        Else
            'não está no disco então vai buscar no banco
            Dim Sql As String
            ' The connection is created before the Try so that the Finally block can check and
            ' close it on every path out.
            Dim cnn As SqlClient.SqlConnection = ObterConxao()
            Try

                ' NoTipo = 2 narrows the EventoNfe rows for this key. ExecuteScalar returns only
                ' the DsXML column of the first matching row.
                Sql = "(SELECT DsXML FROM EventoNfe WHERE DsChave =  @DsChave and NoTipo = 2)"
                Dim cmd As New SqlClient.SqlCommand(Sql, cnn)
                cmd.Parameters.Add(New SqlClient.SqlParameter("@DsChave", ChaveAcesso))
                cnn.Open()
                Dim dsXml As Object
                ' ExecuteScalar gives Nothing when no row matches, which sends control to the "not
                ' found" exception below.
                dsXml = cmd.ExecuteScalar



                If Not IsNothing(dsXml) Then
                    Dim XmlCce As XML.TProcEvento = Deserializar(New XML.TProcEvento, dsXml)

                    Return GetCCe(XmlCce.eventoCTe, XmlCce.retEventoCTe, NmPessoa, NoCTe, CInt(ChaveAcesso.Substring(22, 3)), DtEmisao)
                Else

                    ' This exception is caught by the Catch below. Its message does not match the
                    ' network text there, so it is rethrown unchanged.
                    Throw New Exception("XML da CCe não encontrada")
                End If
            Catch ex As Exception
                ' The match is on the exact, localized text of the SQL Server "instance not found"
                ' message. Only that error is replaced by a shorter message; every other exception
                ' is rethrown.
                If ex.Message = "Erro de rede ou específico à instância ao estabelecer conexão com o SQL Server. O servidor não foi encontrado ou não estava acessível. Verifique se o nome da instância está correto e se o SQL Server está configurado para permitir conexões remotas. (provider: SQL Network Interfaces, error: 26 - Erro ao Localizar Servidor/Instância Especificada)" Then
                    Throw New Exception("Este computador esta sem internet ou o Servidor com o Ip '203.0.113.10' não esta respondendo")
                End If
                Throw ex

            Finally
                ' Runs after a Return as well as after a Throw, so the connection opened at
                ' cnn.Open is closed on every exit.
                If cnn.State = ConnectionState.Open Then cnn.Close()
            End Try

        End If
    End Function

    ''' <summary>
    ''' Each call builds a fresh Document and MemoryStream, so calls share no state. The layout is
    ''' header, salutation, the list of corrections, closing text and the signature block, in that
    ''' order.
    ''' </summary>
    Public Function GetCCe(Envio As XML.TEvento, Retorno As XML.TRetEvento, NomedoCliente As String, NumeroNota As Integer, Serie As Integer, DataNota As DateTime) As Byte()

        ' A4 page with 38-point margins on all four sides.
        Dim doc As New Document(PageSize.A4, 38, 38, 38, 38)
        Dim ms As New MemoryStream
        Dim pdfDoc As PdfWriter = PdfWriter.GetInstance(doc, ms)
        ' Line width of 0.5, used as the border width wherever a cell or frame needs to be drawn.
        Dim l As Single = Convert.ToSingle(0.5D)


        'Cabeçalho
        Dim Cab As New PdfPTable(4)
        Cab.WidthPercentage = 100
        ' The widths are relative. The two 19-wide columns flank the 308-wide text column and
        ' carry the left and right edges of the header frame.
        Dim CabWidths() As Single = New Single() {391, 19, 308, 19}
        Cab.SetWidths(CabWidths)
        Dim dtRegEvento As DateTime

        ' If dhRegEvento cannot be parsed, dtRegEvento keeps DateTime.MinValue and the protocol
        ' line shows "01/01/0001 00:00".
        Date.TryParse(Retorno.infEvento.dhRegEvento, dtRegEvento)
        Dim ArrCab() As String = {"Documento Auxiliar da Carta de", "Correção Eletrônica",
                                  "DaCce", "Cnpj : " & Envio.infEvento.CNPJ, _
                                  "Protocolo da SEFAZ/Chave CTE" _
                                  , Retorno.infEvento.nProt + ", " + dtRegEvento.ToString("dd/MM/yyyy HH:mm") _
                                  , Retorno.infEvento.chCTe}


        ' Each of the seven strings fills exactly one row of four cells: two blanks, the text,
        ' then one blank. This gives rows 0 to 6.
        For I = 0 To ArrCab.Count - 1

            Cab.AddCell(Celula("", 8, 0, 1))
            Cab.AddCell(Celula("", 8, 0, 1))

            If I < 2 Then
                Cab.AddCell(Celula(ArrCab(I), 10, 0, 1))
            ElseIf I = 2 Then
                Cab.AddCell(Celula(ArrCab(I), 10, 0, 1, "Arial", 1, iTextSharp.text.BaseColor.BLACK))
            Else
                Cab.AddCell(Celula(ArrCab(I), 8, 0, 1))
            End If
            Cab.AddCell(Celula("", 8, 0, 1))

        Next

        ' Top corners of the frame go on the narrow columns of the first row.
        Cab.Rows(0).GetCells(1).BorderWidthTop = l
        Cab.Rows(0).GetCells(1).BorderWidthLeft = l
        Cab.Rows(0).GetCells(3).BorderWidthTop = l
        Cab.Rows(0).GetCells(3).BorderWidthRight = l

        ' Rows(6) exists only because ArrCab has exactly seven entries. Adding or removing an
        ' entry means changing this index too.
        Cab.Rows(6).GetCells(1).BorderWidthBottom = l
        Cab.Rows(6).GetCells(1).BorderWidthLeft = l
        Cab.Rows(6).GetCells(3).BorderWidthBottom = l
        Cab.Rows(6).GetCells(3).BorderWidthRight = l


        Dim Corpo1 As New PdfPTable(1)
        Corpo1.WidthPercentage = 100

        Corpo1.AddCell(Celula(Environment.NewLine & "À " & NomedoCliente, 10, 0, 0, "Times New Roman", 1, iTextSharp.text.BaseColor.BLACK))
        Corpo1.AddCell(Celula(Environment.NewLine & "Prezados(s) Senhores(s)", 10, 0, 0, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))


        Corpo1.AddCell(Celula(Environment.NewLine & "REF.: CONFERÊNCIA DE DOCUMENTO FISCAL E COMUNICAÇÃO DE INCORREÇÕES", 10, 0, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
        Corpo1.AddCell(Celula(Environment.NewLine & "N/ CTE Nº " & NumeroNota.ToString & " SERIE " & Serie.ToString & " DE " & DataNota.ToString("dd/MM/yyyy HH:mm"), 10, 0, 1, "Times New Roman", 1, iTextSharp.text.BaseColor.BLACK))
        Corpo1.AddCell(Celula(Environment.NewLine & Environment.NewLine & "Em face do que determina a legislação fiscal vigente, vimos pela presente comunicar-lhe(s) que a Nota Fiscal em referência contém a(as) irregularidade(s) que abaixo apontamos, cuja correção solicitamos seja providenciada imediatamente.", 10, 0, 0, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))


        Dim Corpo2 As New PdfPTable(1)
        Corpo2.WidthPercentage = 100
        ' Padding is set on DefaultCell, which governs only cells created from it.
        Corpo2.DefaultCell.Padding = 100
        Dim Corpo2Widths() As Single = New Single() {791}
        Corpo2.SetWidths(Corpo2Widths)
        Corpo2.AddCell(Celula("RETIFICAÇÕES A SEREM CONSIDERADAS", 9, l, 1, "Times New Roman", 1, iTextSharp.text.BaseColor.BLACK))

        ' The correction details sit as raw XML in detEvento.Any, so they are serialized back to
        ' text and deserialized into evCCeCTe to reach infCorrecao.
        Dim c As XML.evCCeCTe = Deserializar(New XML.evCCeCTe, Envio.infEvento.detEvento.Any.OuterXml)

        Corpo2.AddCell(Celula("Grupo Alterado - Campo Alterado - Item Alterado - Valor Alterado", 9, l, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))

        ' One bordered row per correction, with the fields in the same order as the header row
        ' above.
        For Each it In c.infCorrecao
            Corpo2.AddCell(Celula(it.grupoAlterado & " - " & it.campoAlterado & " - " & it.nroItemAlterado & " - " & it.valorAlterado, 9, l, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
        Next


        Dim Rodape1 As New PdfPTable(1)
        Rodape1.WidthPercentage = 100
        Rodape1.AddCell(Celula("Para evitar qualquer sanção fiscal, solicitamos acusar o recebimento desta na cópia que a acompanha, devendo a via de V. S.(as) ficar arquivada juntamente com a Nota Fiscal em questão.", 10, 0, 3, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
        Rodape1.AddCell(Celula(Environment.NewLine & "Sem outro motivo para o momento, subscrevemo-nos.", 10, 0, 3, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))

        'Rodape
        Dim Rodape2 As New PdfPTable(2)
        Rodape2.WidthPercentage = 100
        Rodape2.DefaultCell.Padding = 100
        ' Two equal columns: the left holds the receipt box and the right holds the sender's
        ' closing and signature line.
        Dim Rodape2Widths() As Single = New Single() {396, 396}
        Rodape2.SetWidths(Rodape2Widths)
        Rodape2.AddCell(Celula("", 10, 0, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
        Rodape2.AddCell(Celula("Atenciosamente,", 10, 0, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
        Rodape2.AddCell(Celula("", 10, 0, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
        Rodape2.AddCell(Celula("", 10, 0, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
        Rodape2.AddCell(Celula("Acusamos recebimento da 1º via" & Environment.NewLine & Environment.NewLine & Environment.NewLine, 10, l, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
        Rodape2.AddCell(Celula("", 10, 0, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
        ' A row is reachable through Rows only after both of its cells have been added. That is
        ' why each border change follows the second AddCell of its row.
        Rodape2.Rows(2).GetCells(0).BorderWidthBottom = 0
        Rodape2.AddCell(Celula("", 10, l, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
        Rodape2.AddCell(Celula("", 10, 0, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
        ' Rows 3 to 7 lose their top and bottom borders on the left cell. Only the side borders
        ' remain, so rows 2 to 8 read as a single box.
        Rodape2.Rows(3).GetCells(0).BorderWidthTop = 0
        Rodape2.Rows(3).GetCells(0).BorderWidthBottom = 0
        Rodape2.AddCell(Celula("_________________________________________", 10, l, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
        Rodape2.AddCell(Celula("", 10, 0, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
        Rodape2.Rows(4).GetCells(0).BorderWidthTop = 0
        Rodape2.Rows(4).GetCells(0).BorderWidthBottom = 0
        Rodape2.AddCell(Celula("(Local e data)" & Environment.NewLine & Environment.NewLine & Environment.NewLine, 10, l, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
        Rodape2.AddCell(Celula("_________________________________________", 10, 0, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
        Rodape2.Rows(5).GetCells(0).BorderWidthTop = 0
        Rodape2.Rows(5).GetCells(0).BorderWidthBottom = 0
        Rodape2.AddCell(Celula("", 10, l, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
        Rodape2.AddCell(Celula("", 10, 0, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
        Rodape2.Rows(6).GetCells(0).BorderWidthTop = 0
        Rodape2.Rows(6).GetCells(0).BorderWidthBottom = 0
        Rodape2.AddCell(Celula("_________________________________________", 10, l, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
        Rodape2.AddCell(Celula("", 10, 0, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
        Rodape2.Rows(7).GetCells(0).BorderWidthTop = 0
        Rodape2.Rows(7).GetCells(0).BorderWidthBottom = 0
        Rodape2.AddCell(Celula("(Carimbo e assinatura)" & Environment.NewLine & Environment.NewLine, 10, l, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
        Rodape2.AddCell(Celula("", 10, 0, 1, "Times New Roman", 0, iTextSharp.text.BaseColor.BLACK))
        ' The last row keeps its bottom border, which closes the box opened at row 2.
        Rodape2.Rows(8).GetCells(0).BorderWidthTop = 0

        ' Tables are added only after Open. QuebraLinha is placed between sections to separate
        ' them.
        doc.Open()
        doc.Add(Cab)
        doc.Add(Corpo1)
        doc.Add(QuebraLinha)
        doc.Add(Corpo2)
        doc.Add(QuebraLinha)
        doc.Add(Rodape1)
        doc.Add(QuebraLinha)
        doc.Add(Rodape2)
        ' Close finishes writing the PDF into ms. ToArray is read only after that, so the returned
        ' bytes hold the complete document.
        doc.Close()

        Return ms.ToArray
    End Function

End Class
End Namespace
