' Builds the pipe-delimited lines of the C113, C114, C140/C141, C170, C171 and C180 records of
' block C of the SPED Fiscal file, one invoice at a time. Each method gets a fresh DAL from
' FabricaDeDados and queries through BDados, filtered by Contexto.CdPessoaUsuaria. It turns the
' rows into text, appends the lines to the caller's StringBuilder, and raises the shared counters
' QtLinhasBlocoC and the matching QtRegistro field once per line. _geraRegistroC170 calls
' _geraRegistroC171 and _geraRegistroC180 right after each item line, so child lines follow their
' parent in the file. Any failure is rethrown as a new Exception whose message names the record
' and, in most methods, the invoice.
Imports System.Data.Common
Imports System.Text
Imports System.Runtime.CompilerServices
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.OFX
Imports BriviLio.Valor.DFe
Imports System.Windows

Partial Public Class SpedFiscalBP


#Region "Declaração de Variáveis"

#End Region

#Region "Métodos flegados para rotina de nota esgotado"
    ''' <summary>
    ''' Gera registro C113 - Documentos fiscais referenciados.
    ''' </summary>
    ''' <param name="ConteudoArquivoStringBuilder">Objeto StringBuilder que armazena arquivo SPEDFiscal Digital.</param>
    ''' <param name="NoNota">Identificação sequencial da nota fiscal de entrada.</param>
    Private Sub _geraRegistroC113(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal NoNota As Integer, CdPessoaNFe As Integer)
        ' Writes one C113 line for each referenced-document row of NoNota whose COD_PART is 0 or
        ' equals CdPessoaNFe. Rows with any other participant are read and skipped without output.
        ' Each written line adds one to QtLinhasBlocoC and to QtRegistroC113.
        Dim acessadorSpedFiscal As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()
        Dim _registro As DbDataReader = Nothing
        Dim Descricao As String

        Try
            With acessadorSpedFiscal
                _registro = ._registroSpedC113(BDados, Contexto.CdPessoaUsuaria, NoNota)

                While _registro.Read
                    ' CInt on a DBNull COD_PART throws. That error is caught below and rethrown
                    ' with NoNota in its message.
                    Dim CodParticipante As Integer = CInt(_registro("COD_PART"))
                    If CodParticipante = 0 OrElse
                       CodParticipante = CdPessoaNFe Then
                        ' The line is rebuilt from an empty string for each row, so no text from a
                        ' previous row carries over.
                        Descricao = String.Empty
                        Descricao = Descricao & "|C113|"
                        Descricao = Descricao & "1|"
                        Descricao = Descricao & "0|"
                        ' A matching participant writes its own code, and a row with COD_PART 0
                        ' leaves the field empty. If CdPessoaNFe is itself 0, a 0 row passes this
                        ' test and writes 0 rather than an empty field.
                        If (CodParticipante = CdPessoaNFe) Then
                            Descricao = Descricao & CStr(CodParticipante) & "|"
                        Else
                            Descricao = Descricao & "|"
                        End If
                        ' Column values are concatenated as returned. Visual Basic's & treats
                        ' DBNull as an empty string, so a null column gives an empty field instead
                        ' of an error.
                        Descricao = Descricao & _registro("COD_MOD") & "|"
                        Descricao = Descricao & _registro("SER") & "|"
                        Descricao = Descricao & _registro("SUB") & "|"
                        Descricao = Descricao & _registro("NUM_DOC") & "|"
                        ' ddMMyyyy writes the date as eight digits with no separators: day, month,
                        ' then the four-digit year.
                        Descricao = Descricao & Format(_registro("DT_DOC"), "ddMMyyyy") & "|"
                        Descricao = Descricao & _registro("CHV_DOCe") & "|"
                        ' Both counters rise only when a line is actually written, never for
                        ' skipped rows.
                        QtLinhasBlocoC += 1
                        QtRegistroC113 += 1

                        ConteudoArquivoStringBuilder.AppendLine(Descricao)
                    End If
                End While
            End With
        Catch ex As Exception
            ' The original message is kept at the end, and NoNota is added so the failing invoice
            ' can be found.
            Throw New Exception("Houve erro ao gerar os registros C113 (NFCe referenciada na NFe); " & _
                                "NoNota " & NoNota & ". " & ex.Message)

        Finally
            ' Closing in Finally releases the reader whether the loop ends normally or throws
            ' partway.
            If _registro IsNot Nothing Then
                _registro.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Gera registro C114 - Documentos Fiscais (Modelo 2D ou 2E)
    ''' Referenciados (SP ).
    ''' </summary>
    ''' <param name="ConteudoArquivoStringBuilder">Arquivo que vai receber as informações do SPED.</param>
    ''' <param name="DtInicio">Data inicial para criar o registro.</param>
    ''' <param name="DtFinal">Data final para criar o registro.</param>
    ''' <param name="CdSequencialNota">Identificação sequencial da nota fiscal de entrada.</param>
    Private Sub _geraRegistroC114(ByRef ConteudoArquivoStringBuilder As StringBuilder,
                                  ByVal DtInicio As DateTime,
                                  ByVal DtFinal As DateTime,
                                  ByVal CdSequencialNota As Integer)
        ' Reads every C114 row of the invoice within DtInicio–DtFinal into RegistroC114VO objects,
        ' closes the reader, and only then writes one line per object.
        Dim acessadorSpedFiscal As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()
        Dim _registro As DbDataReader = Nothing
        Dim Descricao As String
        ' Holds the buffered rows, so the writing loop no longer depends on the reader.
        Dim ListaRegC114 As New List(Of RegistroC114VO)()

        Try
            With acessadorSpedFiscal
                _registro = ._registroSpedC114(BDados, Contexto.CdPessoaUsuaria, DtInicio, DtFinal, CdSequencialNota)

                While _registro.Read

                    Dim RegC114 As New RegistroC114VO()
                    With RegC114
                        ' Nulls are replaced by defaults: series "0", printer and coupon number 0,
                        ' and emission date Date.MinValue. A row with missing columns therefore
                        ' still produces a line instead of a cast error.
                        If Not _registro("NoSerie") Is DBNull.Value Then
                            .NoSerie = CStr(_registro("NoSerie"))
                        Else
                            .NoSerie = "0"
                        End If
                        If Not _registro("NoImpressora") Is DBNull.Value Then
                            .NoImpressora = CInt(_registro("NoImpressora"))
                        Else
                            .NoImpressora = 0
                        End If
                        If Not _registro("NoCupomFiscal") Is DBNull.Value Then
                            .NoCupomFiscal = CInt(_registro("NoCupomFiscal"))
                        Else
                            .NoCupomFiscal = 0
                        End If
                        If Not _registro("DtEmissao") Is DBNull.Value Then
                            .DtEmissao = CDate(_registro("DtEmissao"))
                        Else
                            .DtEmissao = Date.MinValue
                        End If
                    End With

                    ListaRegC114.Add(RegC114)
                End While

                ' The reader is closed as soon as all rows are buffered. Nothing below reads from
                ' it.
                If _registro IsNot Nothing Then
                    _registro.Close()
                End If

                For Each RegistroC114 As RegistroC114VO In ListaRegC114
                    Descricao = String.Empty
                    Descricao = Descricao & "|"
                    Descricao = Descricao & "C114|"
                    ' The model field is always 2D. Series, printer number and coupon number
                    ' follow as plain text, with 0 where the column was null.
                    Descricao = Descricao & "2D|"

                    Descricao = Descricao & RegistroC114.NoSerie.ToString & "|"
                    Descricao = Descricao & RegistroC114.NoImpressora.ToString & "|"
                    Descricao = Descricao & RegistroC114.NoCupomFiscal.ToString & "|"
                    ' CStr turns the date into text in the current culture's date format before
                    ' ValidarCampo.RetirarMarcadores processes it. A null emission date therefore
                    ' writes whatever that processing makes of Date.MinValue.
                    Descricao = Descricao & ValidarCampo.RetirarMarcadores(CStr(RegistroC114.DtEmissao)) & "|"

                    QtLinhasBlocoC += 1
                    QtRegistroC114 += 1

                    ConteudoArquivoStringBuilder.AppendLine(Descricao)
                Next
            End With
        Catch ex As Exception
            ' This message carries only the inner error text and no invoice identifier.
            Throw New Exception("Houve erro ao gerar os registros C114 (Cupom fiscal referenciado na NF); " & ex.Message)
        Finally
            If _registro IsNot Nothing Then
                _registro.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Gera registro C140 - Fatura (Código 01).
    ''' </summary>
    ''' <param name="ConteudoArquivoStringBuilder">Objeto StringBuilder que armazena arquivo SPEDFiscal Digital.</param>
    ''' <param name="CdSequencialNota">Identificação sequencial da nota fiscal de entrada.</param>
    Private Sub _geraRegistroC140(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal CdSequencialNota As Integer)
        ' Writes one C140 invoice header, then one C141 line for every row returned for
        ' CdSequencialNota. The header values come from the first row only. For example, three
        ' installment rows give a C140 with QtParcelas and VL_TIT from row 1, followed by C141
        ' lines numbered 1, 2 and 3.
        Dim acessadorSpedFiscal As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()
        Dim _registro As DbDataReader = Nothing
        Dim Descricao As String
        ' Holds the running installment number, starting at 1. Its value of 1 also marks the first
        ' row, the only one that writes the C140 header.
        Dim contRegF141 As Integer = 1

        Try
            With acessadorSpedFiscal
                _registro = ._registroSpedC140(BDados, Contexto.CdPessoaUsuaria, CdSequencialNota)

                While _registro.Read

                    ' True only on the first pass, because the counter is raised after every C141.
                    ' An empty result writes neither C140 nor C141.
                    If contRegF141 = 1 Then

                        Descricao = String.Empty
                        Descricao = Descricao & "|C140|"
                        Descricao = Descricao & _registro("IND_EMIT") & "|"
                        Descricao = Descricao & _registro("IND_TIT") & "|"
                        Descricao = Descricao & _registro("DESC_TIT") & "|"
                        Descricao = Descricao & _registro("NUM_TIT") & "|"
                        Descricao = Descricao & _registro("QtParcelas") & "|"
                        ' The pattern ########0.00 always gives at least one integer digit and
                        ' exactly two decimals, e.g. 1234.5 becomes 1234.50. Format uses the
                        ' current culture's decimal separator.
                        Descricao = Descricao & Format(_registro("VL_TIT"), "########0.00") & "|"
                        QtLinhasBlocoC += 1
                        QtRegistroC140 += 1

                        ConteudoArquivoStringBuilder.AppendLine(Descricao)

                    End If

                    Descricao = String.Empty
                    Descricao = Descricao & "|C141|"
                    ' The installment number comes from the loop counter, not from a column, so
                    ' numbering follows the order in which rows are returned.
                    Descricao = Descricao & CStr(contRegF141) & "|"
                    Descricao = Descricao & Format(_registro("DT_VCTO"), "ddMMyyyy") & "|"
                    Descricao = Descricao & Format(_registro("VL_PARC"), "########0.00") & "|"
                    QtLinhasBlocoC += 1
                    QtRegistroC141 += 1
                    contRegF141 += 1

                    ConteudoArquivoStringBuilder.AppendLine(Descricao)

                End While
            End With

            ' The reader is closed here once the loop has finished.
            If _registro IsNot Nothing Then
                _registro.Close()
            End If
        Catch ex As Exception
            ' CdSequencialNota is added to the message so the failing invoice can be found.
            Throw New Exception("Houve erro ao gerar os registros C140 (Fatura NF) CdSequencialNota: " & CdSequencialNota & " - " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Gera registro C170 - Nfe.
    ''' </summary>
    ''' <param name="ConteudoArquivoStringBuilder">Arquivo que vai receber as informações do SPED.</param>
    ''' <param name="CdSequencialNota">Identificação sequencial da nota fiscal.</param>
    Private Sub _geraRegistroC170(ByRef ConteudoArquivoStringBuilder As StringBuilder,
                                  ByRef NoLeiaute As Integer,
                                  ByRef DtInventarioApuracaoST As Nullable(Of DateTime),
                                  ByVal NoSituacao As Integer,
                                  ByVal NoOperacao As Integer,
                                  ByVal CdSequencialNota As Integer,
                                  ByRef NoTipoSped As Integer)
        ' Loads all items of the invoice into RegistroC170VO objects, closes the reader, then
        ' writes one C170 line per item. NoOperacao 0 and any other value follow different rules
        ' for the item value, the CST and the ICMS fields. Only NoOperacao 0 emits C171 and C180
        ' child lines after each item. NoSituacao and the company flag decide which fiscal fields
        ' are filled. NoLeiaute decides whether one trailing field is added.
        Dim acessadorSpedFiscal As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()
        Dim _registro As DbDataReader = Nothing
        Dim Descricao As String
        Dim ListaRegC170 As New List(Of RegistroC170VO)()

        Try
            With acessadorSpedFiscal
                ' NoTipoSped and NoOperacao go only to the query here. NoOperacao is also tested
                ' again below when each field is formatted.
                _registro = ._registroSpedC170(BDados, Contexto.CdPessoaUsuaria, NoOperacao, CdSequencialNota, NoTipoSped)

                While _registro.Read

                    Dim RegC170 As New RegistroC170VO()
                    With RegC170
                        ' Every null column becomes 0, or the text "0" for the unit and PIS/COFINS
                        ' CST. Later formatting therefore never meets DBNull.
                        If Not _registro("NoItem") Is DBNull.Value Then
                            .NoItem = CInt(_registro("NoItem"))
                        Else
                            .NoItem = 0
                        End If
                        If Not _registro("CdProduto") Is DBNull.Value Then
                            .CdProduto = CInt(_registro("CdProduto"))
                        Else
                            .CdProduto = 0
                        End If
                        If Not _registro("QtUnidade") Is DBNull.Value Then
                            .QtUnidade = CDec(_registro("QtUnidade"))
                        Else
                            .QtUnidade = 0
                        End If
                        If Not _registro("CdUnidade") Is DBNull.Value Then
                            .CdUnidade = CStr(_registro("CdUnidade"))
                        Else
                            .CdUnidade = CStr(0)
                        End If
                        If Not _registro("VlTotalProduto") Is DBNull.Value Then
                            .VlTotalProduto = CDec(_registro("VlTotalProduto"))
                        Else
                            .VlTotalProduto = 0
                        End If
                        If Not _registro("VlDescontoItem") Is DBNull.Value Then
                            .VlDescontoItem = CDec(_registro("VlDescontoItem"))
                        Else
                            .VlDescontoItem = 0
                        End If
                        If Not _registro("NoLancadoNoEstoque") Is DBNull.Value Then
                            .NoLancadoNoEstoque = CInt(_registro("NoLancadoNoEstoque"))
                        Else
                            .NoLancadoNoEstoque = 0
                        End If
                        If Not _registro("NoSitTributaria") Is DBNull.Value Then
                            .NoSitTributaria = CInt(_registro("NoSitTributaria"))
                        Else
                            .NoSitTributaria = 0
                        End If
                        If Not _registro("NoTipoEntrada") Is DBNull.Value Then
                            .NoTipoEntrada = CInt(_registro("NoTipoEntrada"))
                        Else
                            .NoTipoEntrada = 0
                        End If
                        If Not _registro("CdCfopItem") Is DBNull.Value Then
                            .CdCfopItem = CInt(_registro("CdCfopItem"))
                        Else
                            .CdCfopItem = 0
                        End If
                        If Not _registro("VlBaseCalculoIcms") Is DBNull.Value Then
                            .VlBaseCalculoIcms = CDec(_registro("VlBaseCalculoIcms"))
                        Else
                            .VlBaseCalculoIcms = 0
                        End If
                        If Not _registro("TxIcms") Is DBNull.Value Then
                            .TxIcms = CDec(_registro("TxIcms"))
                        Else
                            .TxIcms = 0
                        End If
                        If Not _registro("VlIcms") Is DBNull.Value Then
                            .VlIcms = CDec(_registro("VlIcms"))
                        Else
                            .VlIcms = 0
                        End If
                        If Not _registro("NoCstPisCofins") Is DBNull.Value Then
                            .NoCstPisCofins = CStr(_registro("NoCstPisCofins"))
                        Else
                            .NoCstPisCofins = CStr(0)
                        End If
                        If Not _registro("VlBCPis") Is DBNull.Value Then
                            .VlBCPis = CDec(_registro("VlBCPis"))
                        Else
                            .VlBCPis = 0
                        End If
                        If Not _registro("VlPis") Is DBNull.Value Then
                            .VlPis = CDec(_registro("VlPis"))
                        Else
                            .VlPis = 0
                        End If
                        If Not _registro("VlBCCofins") Is DBNull.Value Then
                            .VlBCCofins = CDec(_registro("VlBCCofins"))
                        Else
                            .VlBCCofins = 0
                        End If
                        If Not _registro("VlCofins") Is DBNull.Value Then
                            .VlCofins = CDec(_registro("VlCofins"))
                        Else
                            .VlCofins = 0
                        End If
                        If Not _registro("CdProduto") Is DBNull.Value Then
                            .CdProduto = CInt(_registro("CdProduto"))
                        Else
                            .CdProduto = 0
                        End If

                    End With

                    ' Every row is buffered before anything is written, because the child records
                    ' below run their own queries.
                    ListaRegC170.Add(RegC170)
                End While

                ' The item reader is closed before the writing loop. The C171 and C180 queries
                ' made inside the loop then run with no reader from this method still open.
                If _registro IsNot Nothing Then
                    _registro.Close()
                End If

                For Each RegistroC170 As RegistroC170VO In ListaRegC170
                    Descricao = String.Empty
                    Descricao = Descricao & "|"
                    Descricao = Descricao & "C170|"

                    '   Nº do item (C170).
                    Descricao = Descricao & RegistroC170.NoItem.ToString & "|"

                    '   Código do item (campo 02 do Registro 0200).
                    Descricao = Descricao & RegistroC170.CdProduto.ToString & "|"

                    'DESCR_COMPL  *
                    Descricao = Descricao & "|"

                    '   Quantidade do item. Informar a quantidade de mercadorias ou de serviços, de acordo com a unidade de medida registrada no inventário (campo 07 do Registro 0200).
                    Descricao = Descricao & Format(RegistroC170.QtUnidade, "####0.00000") & "|"

                    '   Unidade do item (Campo 02 do registro 0190)
                    Descricao = Descricao & RegistroC170.CdUnidade.ToString & "|"

                    '   Valor total do item (mercadorias ou serviços), sem considerar redução do ICMS e acréscimo do IPI, bem como valores de descontos/condicionais.
                    If NoOperacao = 0 Then
                        ' For NoOperacao 0 the item value is the gross total. For other operations
                        ' the item discount is subtracted first, e.g. total 100.00 with discount
                        ' 7.50 writes 92.50.
                        Descricao = Descricao & Format(RegistroC170.VlTotalProduto, "########0.00") & "|"
                    Else
                        Descricao = Descricao & Format(RegistroC170.VlTotalProduto - RegistroC170.VlDescontoItem, "########0.00") & "|"
                    End If

                    '   ValorDesconto Valor do desconto comercial, refletindo no valor total do documento fiscal.
                    Descricao = Descricao & Format(0, "########0.00") & "|"

                    '   Movimentação física do ITEM/PRODUTO 0 - SIM; 1 - NÃO
                    Descricao = Descricao & RegistroC170.NoLancadoNoEstoque.ToString & "|"

                    '   Para o CST, informar a Origem da Mercadoria (Primeiro Dígito) e a Tribut
                    '   ação do Produto ou Serviço, de acordo com a Tabela "B" do Anexo 1 – Tabe
                    '   las do Guia Prático da EFD, Vers
                    '   ão 2.1.9.

                    '   Nota 1: CST – campo 02 do Registro C170 (Nível 1).
                    '   Informação Complementar: O Ato Cotepe ICMS nº 10/11 efetuou mudanças no csosn

                    Dim TxVal As String = CStr(RegistroC170.NoSitTributaria)
                    ' Normalizes the tax situation code to three characters. Short codes are
                    ' left-padded with zeros, e.g. 5 becomes 005 and 60 becomes 060. Longer codes
                    ' drop their first digit and keep the next three, e.g. 1060 becomes 060.
                    If TxVal.Length > 3 Then
                        TxVal = TxVal.Substring(1, 3)
                    Else
                        TxVal = TxVal.PadLeft(3, "0"c)
                    End If

                    '   Código da Situação Tributária (Regime Tributação Normal - ICMS/IPI ou CSOSN (Simples Nacional),

                    If NoOperacao = 0 Then
                        ' For NoOperacao 0, 000 is kept only when NoTipoEntrada is 10, and
                        ' otherwise becomes 060. The codes 010, 020, 030 and 070 also become 060,
                        ' e.g. 020 writes 060. Every other code is written unchanged.
                        If TxVal = "000" Then
                            If (RegistroC170.NoTipoEntrada = 10) Then  'ST
                                Descricao = Descricao & TxVal & "|"
                            Else
                                Descricao = Descricao & "060|"
                            End If
                        ElseIf TxVal = "010" Or
                               TxVal = "020" Or
                               TxVal = "030" Or
                               TxVal = "070" Then
                            Descricao = Descricao & "060|"
                        Else
                            Descricao = Descricao & TxVal & "|"
                        End If
                    Else
                        ' And binds tighter than Or, so this test passes when NoSituacao is 0, or
                        ' when NoSituacao is 8 and IcExportarItemNfeModelo55DeFaturamentoParaSped
                        ' is set. If it fails, the CST field is left empty.
                        If (NoSituacao = 0) Or (NoSituacao = 8) And
                                                Contexto.EmpresaUsuariaBO.IcExportarItemNfeModelo55DeFaturamentoParaSped Then
                            Descricao = Descricao & TxVal & "|"
                        Else
                            Descricao = Descricao & "|"
                        End If
                    End If

                    '   Código fiscal de operação e prestação, conforme tabela indicada no item 4.1.3.
                    If (NoSituacao = 0) Or (NoSituacao = 8) And
                            Contexto.EmpresaUsuariaBO.IcExportarItemNfeModelo55DeFaturamentoParaSped Then
                        ' The same situation test gates the CFOP for every operation, including
                        ' NoOperacao 0.
                        Descricao = Descricao & RegistroC170.CdCfopItem.ToString & "|"
                    Else
                        Descricao = Descricao & "|"
                    End If

                    '   Código da Natureza da Base de Cálculo do Crédito (Tabela 4.3.7)
                    Descricao = Descricao & "|"

                    '   ICMS OPERAÇÃO
                    If NoOperacao = 0 Then
                        '   Valor da base de cálculo do ICMS.
                        Descricao = Descricao & Format(RegistroC170.VlBaseCalculoIcms, "########0.00") & "|"
                        '   Alíquota do ICMS.
                        Descricao = Descricao & Format(RegistroC170.TxIcms, "##0.00") & "|"
                        '   Valor do ICMS creditado/debitado
                        Descricao = Descricao & Format(RegistroC170.VlIcms, "########0.00") & "|"
                    Else
                        ' For operations other than 0, each ICMS field is decided by the same
                        ' test. All three are filled or all three are empty, while NoOperacao 0
                        ' always writes all three.
                        If (NoSituacao = 0) Or (NoSituacao = 8) And
                                                Contexto.EmpresaUsuariaBO.IcExportarItemNfeModelo55DeFaturamentoParaSped Then
                            '   Valor da base de cálculo do ICMS.
                            Descricao = Descricao & Format(RegistroC170.VlBaseCalculoIcms, "########0.00") & "|"
                        Else
                            Descricao = Descricao & "|"
                        End If

                        If (NoSituacao = 0) Or (NoSituacao = 8) And
                                                Contexto.EmpresaUsuariaBO.IcExportarItemNfeModelo55DeFaturamentoParaSped Then
                            '   Alíquota do ICMS.
                            Descricao = Descricao & Format(RegistroC170.TxIcms, "##0.00") & "|"
                        Else
                            Descricao = Descricao & "|"
                        End If

                        If (NoSituacao = 0) Or (NoSituacao = 8) And
                                                Contexto.EmpresaUsuariaBO.IcExportarItemNfeModelo55DeFaturamentoParaSped Then
                            '   Valor do ICMS creditado/debitado
                            Descricao = Descricao & Format(RegistroC170.VlIcms, "########0.00") & "|"
                        Else
                            Descricao = Descricao & "|"
                        End If
                    End If

                    'V_BC_ICMS_ST	9(13)V99	Valor da base de cálculo referente à retenção do ICMS-ST
                    Descricao = Descricao & "|"
                    'ALIQ_ST	N(06)V02	Alíquota do ICMS-ST
                    Descricao = Descricao & "0|"
                    'V_ICMS_ST	9(13)V02	Valor do ICMS-ST retido na nota de entrada
                    Descricao = Descricao & "|"

                    ' IND_APUR Indicador de período de apuração de IPI: Apuração de IPI por Opção de Contribuinte 0 = Mensal 1 = Decendial
                    Descricao = Descricao & "|"
                    ' CST_IPI _n(02) Código da Situação Tributária do IPI, de acordo com a tabela a ser
                    Descricao = Descricao & "|"
                    ' Código de enquadramento legal do IPI, conforme tabela indicada no item 4.5.3
                    Descricao = Descricao & "|"
                    ' VL_BC_IPI Valor da base de cálculo do IPI
                    Descricao = Descricao & "0|"
                    '  ALIQ_IPI  Alíquota do IPI
                    Descricao = Descricao & "0|"
                    ' VL_IPI Valor do IPI
                    Descricao = Descricao & "|"

                    '   Código de Situação Tributária referente ao PIS.
                    Descricao = Descricao & Format(Val(RegistroC170.NoCstPisCofins), "00").PadRight(2, "0"c) & "|"

                    '   Valor da base de cálculo do PIS.
                    Descricao = Descricao & Format(RegistroC170.VlBCPis, "########0.00") & "|"
                    '   Alíquota do PIS (em percentual).
                    Descricao = Descricao & Format(Contexto.EmpresaUsuariaBO.TxPis, "########0.00") & "|"
                    '   Quantidade - base de cálculo do PIS
                    Descricao = Descricao & "|"
                    '   Alíquota do PIS (em reais) 
                    Descricao = Descricao & "|"
                    '   Valor do PIS
                    Descricao = Descricao & Format(RegistroC170.VlPis, "########0.00") & "|"

                    '   Código de Situação Tributária referente ao COFINS.
                    Descricao = Descricao & Format(Val(RegistroC170.NoCstPisCofins), "00").PadRight(2, "0"c) & "|"

                    '   Valor da base de cálculo da COFINS.
                    Descricao = Descricao & Format(RegistroC170.VlBCCofins, "########0.00") & "|"
                    '   Alíquota do COFINS (em percentual).
                    Descricao = Descricao & Format(Contexto.EmpresaUsuariaBO.TxCofins, "########0.00") & "|"
                    '   Quantidade - base de cálculo da COFINS
                    Descricao = Descricao & "|"
                    '   Alíquota de COFINS em reais
                    Descricao = Descricao & "|"
                    '   Valor da COFINS
                    Descricao = Descricao & Format(RegistroC170.VlCofins, "########0.00") & "|"

                    ' The ST and IPI fields above are fixed empties or zeros. The PIS and COFINS
                    ' CST is Val of NoCstPisCofins formatted to two digits, e.g. "1" writes 01 and
                    ' text without a leading number writes 00. Both rates come from the company
                    ' settings, not from the item. This adds one further empty field.
                    Descricao = Descricao & "|"

                    ' Layout 13 or later adds a final field with 0. Earlier layouts end the line
                    ' after the preceding empty field, one field shorter.
                    If NoLeiaute >= 13 Then
                        Descricao = Descricao & "0|"
                    End If

                    ' The item line is appended before its children are generated, so any C171 and
                    ' C180 lines land directly beneath their own C170.
                    ConteudoArquivoStringBuilder.AppendLine(Descricao)
                    QtLinhasBlocoC += 1
                    QtRegistroC170 += 1

                    ' Child records are produced only for NoOperacao 0. C171 receives the product
                    ' code and the invoice id as its entry number. C180 runs per item number only
                    ' when DtInventarioApuracaoST has a value.
                    If NoOperacao = 0 Then
                        '   Gera registros de armazenamento de combustível.
                        _geraRegistroC171(ConteudoArquivoStringBuilder, RegistroC170.CdProduto, CdSequencialNota)

                        If DtInventarioApuracaoST IsNot Nothing Then
                            _geraRegistroC180(ConteudoArquivoStringBuilder, CdSequencialNota, RegistroC170.NoItem)

                        End If
                    End If

                Next


            End With
        Catch ex As Exception
            ' CdSequencialNota is added to the message. An exception from a child method arrives
            ' here already wrapped, so its text is nested inside this one.
            Throw New Exception("Houve erro ao gerar os registros C170 (Itens da nota fiscal); " & _
                                "CdSequencialNota: " & CdSequencialNota & ". " & ex.Message)
        Finally
            ' Releases the reader if an exception struck before it was closed above.
            If _registro IsNot Nothing Then
                _registro.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Writes the C171 tank lines for one product on one entry invoice. It reads all rows, closes
    ''' the reader, then writes, and is called once per C170 item line. The C171 lines therefore sit
    ''' between that item and the next one.
    ''' </summary>
    Private Sub _geraRegistroC171(ByRef ConteudoArquivoStringBuilder As StringBuilder,
                                  ByVal CdProduto As Integer,
                                  ByVal NoEntrada As Integer)

        Dim acessadorSpedFiscal As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()
        Dim _registro As DbDataReader = Nothing

        Dim Descricao As String
        Dim ListaRegC171 As New List(Of RegistroC171VO)()

        Try
            With acessadorSpedFiscal
                _registro = ._registroSpedC171(BDados,
                                               Contexto.CdPessoaUsuaria,
                                               CdProduto,
                                               NoEntrada)

                While _registro.Read()
                    Dim RegC171 As New RegistroC171VO()
                    With RegC171
                        ' A null tank number or unloaded quantity becomes 0, which is still
                        ' written as a line.
                        If Not _registro("NoTanque") Is DBNull.Value Then
                            .NoTanque = CInt(_registro("NoTanque"))
                        Else
                            .NoTanque = 0
                        End If
                        If Not _registro("QtUnidadeDescarga") Is DBNull.Value Then
                            .QtUnidadeDescarga = CDec(_registro("QtUnidadeDescarga"))
                        Else
                            .QtUnidadeDescarga = 0
                        End If
                    End With

                    ListaRegC171.Add(RegC171)
                End While

                ' The reader is closed before writing, the same way as in the item method.
                If _registro IsNot Nothing Then
                    _registro.Close()
                End If

                For Each RegistroC171 As RegistroC171VO In ListaRegC171
                    Descricao = String.Empty
                    Descricao = Descricao & "|"
                    Descricao = Descricao & "C171|"
                    Descricao = Descricao & RegistroC171.NoTanque.ToString & "|"
                    ' Quantities get three decimals, e.g. 1500.25 becomes 1500.250.
                    Descricao = Descricao & Format(RegistroC171.QtUnidadeDescarga, "######0.000") & "|"

                    ConteudoArquivoStringBuilder.AppendLine(Descricao)
                    ' Each tank line raises the block line counter and the C171 counter.
                    QtLinhasBlocoC += 1
                    QtRegistroC171 += 1
                Next

            End With
        Catch ex As Exception
            ' NoEntrada here is the invoice id passed by the item method.
            Throw New Exception("Houve erro ao gerar os registros C171 (Armazenamento de combustivel); " &
                                "NoEntrada: " & NoEntrada & ". " & ex.Message)
        Finally
            If _registro IsNot Nothing Then
                _registro.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes C180 lines for one item of an invoice directly while reading, with no buffering,
    ''' since it makes no nested query. The ByRef parameters are only read, never assigned.
    ''' </summary>
    Private Sub _geraRegistroC180(ByRef ConteudoArquivoStringBuilder As StringBuilder,
                                  ByRef CdSequencialNota As Integer,
                                  ByRef NoItem As Integer)
        Dim acessadorSpedFiscal As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()
        Dim _registro As DbDataReader = Nothing

        Try
            With acessadorSpedFiscal
                _registro = ._registroSpedC180(BDados,
                                              Contexto.CdPessoaUsuaria,
                                              CdSequencialNota,
                                              NoItem)

                ' Reused for each row and reset at the start of every pass.
                Dim Registro As String
                While _registro.Read

                    ' Converted quantities and unit values use ######0.000000, six decimals, e.g.
                    ' 12.5 becomes 12.500000. Text columns are concatenated as returned, with
                    ' DBNull giving an empty field.
                    Registro = String.Empty
                    Registro = Registro & "|C180|"

                    '   COD_RESP_RET .01 * Código de identificação fiscal do declarante no caso deste ser responsável pela
                    '   retenção do ICMS-ST
                    Registro = Registro & _registro("COD_RESP_RET") & "|"

                    '   QUANT_CONV 06 * Quantidade de combustíveis ou derivados de petróleo convertida para hectolitro, a
                    '   20 graus célsius. (informar a quantidade com seis casas decimais)
                    Registro = Registro & Format(_registro("QUANT_CONV"), "######0.000000") & "|"

                    '   UNID - UNID 06
                    Registro = Registro & _registro("UNID") & "|"

                    '   VL_UNIT_CONV - Valor unitário do item convertido para hectolitro (06).
                    Registro = Registro & Format(_registro("VL_UNIT_CONV"), "######0.000000") & "|"

                    '   VL_UNIT_ICMS_OP_CONV- Valor unitário do ICMS da operação convertido para hectolitro (06).
                    Registro = Registro & Format(_registro("VL_UNIT_ICMS_OP_CONV"), "######0.000000") & "|"

                    '   VL_UNIT_BC_ICMS_ST_CONV - Valor unitário da base de cálculo do ICMS retido por ST
                    '   convertido para hectrolitro (06).
                    Registro = Registro & Format(_registro("VL_UNIT_BC_ICMS_ST_CONV"), "######0.000000") & "|"

                    '   VL_UNIT_ICMS_ST_CONV - Valor unitário do ICMS retido por ST convertido para hectrolitro (06).
                    Registro = Registro & Format(_registro("VL_UNIT_ICMS_ST_CONV"), "######0.000000") & "|"

                    '   VL_UNIT_FCP_ST_CONV - Valor unitário do FCP retido por ST convertido para hectrolitro (06).
                    Registro = Registro & Format(_registro("VL_UNIT_FCP_ST_CONV"), "######0.000000") & "|"

                    ' Two empty fields follow the FCP value and end the line.
                    Registro = Registro & "|"

                    Registro = Registro & "|"

                    '   Armazena informações.
                    ConteudoArquivoStringBuilder.AppendLine(Registro)
                    '   Contadores.
                    QtLinhasBlocoC += 1
                    ' Counters rise only after the line is appended, one per row read.
                    QtRegistroC180 += 1

                End While
            End With
        Catch ex As Exception
            ' CdSequencialNota is added to the message. NoItem is not included, so the message
            ' identifies the invoice but not the item.
            Throw New Exception("Houve erro ao gerar os registros C180 (Informações complementares das " &
                                "operações de entrada de mercadorias sujeitas " &
                                "à substituição tributária); " &
                                "CdSequencialNota: " & CdSequencialNota & ". " & ex.Message)
        Finally
            ' Releases the reader on both the normal and the failing path.
            If _registro IsNot Nothing Then
                _registro.Close()
            End If
        End Try
    End Sub
#End Region

End Class
