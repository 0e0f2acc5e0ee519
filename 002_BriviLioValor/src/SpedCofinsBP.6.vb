' Builds pipe-delimited text lines for block A (service invoice headers A100, their items A170 and
' the A990 closing line) and for the start of block C (C001 and C010 with its nested records),
' appending each line to the StringBuilder the caller passes in. Each generator increments
' counters on Me: a per-record count plus the running block line count (QtLinhasBlocoA or
' QtLinhasBlocoC). A990 reads that block count, so it has to run after every other block A line.
' A100 and C010 both load their rows into a list and close the reader first, then write one line
' per row and call the nested generators, each of which opens its own reader. Failures are
' rethrown as new exceptions whose message names the record being built, followed by the inner
' message.
Imports BriviLio.Valor.Comum

Partial Public Class SpedCofinsBP

    ''' <summary>
    ''' Writes one A100 line per note returned for the user's company and the DtInicio–DtFinal
    ''' period. After each A100 line it writes that note's A170 item lines, unless the note's
    ''' situation is 2 or 8.
    ''' </summary>
    Private Sub _geraRegistroA100(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, CdPessoaUsuaria As Integer, NotipoSped As Integer, _
                                  DtInicio As Date, _
                                  DtFinal As Date)
        Dim LinhaSplit As String
        Dim objDataReader As Common.DbDataReader

        Dim SpedCOFINSDAL As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL()

        ' All rows are buffered here so the header reader can be closed before the A170 calls open
        ' their own readers inside the write loop.
        Dim EntradaColl As New List(Of RegistroA100CofinsVO)

        Try

            objDataReader = SpedCOFINSDAL._registroSpedA100(Me.BDados, CdPessoaUsuaria, DtInicio, DtFinal)

            While objDataReader.Read()
                Dim EntradaVO As New RegistroA100CofinsVO
                With EntradaVO
                    ' Every column is checked for DBNull and gets a default: 0 for numbers,
                    ' String.Empty for text, Date.MinValue for dates. The formatting loop below
                    ' therefore never sees DBNull.
                    If objDataReader("No_IndicadorOperacao") IsNot DBNull.Value Then
                        .NoIndicadorOperacao = objDataReader("No_IndicadorOperacao")
                    Else
                        .NoIndicadorOperacao = 0
                    End If
                    If objDataReader("No_IndicadorEmissao") IsNot DBNull.Value Then
                        .NoIndicadorEmissao = objDataReader("No_IndicadorEmissao")
                    Else
                        .NoIndicadorEmissao = 0
                    End If
                    If objDataReader("No_Situacao") IsNot DBNull.Value Then
                        .NoSituacao = objDataReader("No_Situacao")
                    Else
                        .NoSituacao = 0
                    End If
                    If objDataReader("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = objDataReader("Cd_Pessoa")
                    Else
                        .CdPessoa = 0
                    End If
                    If objDataReader("Ds_Serie") IsNot DBNull.Value Then
                        .DsSerie = objDataReader("Ds_Serie")
                    Else
                        .DsSerie = String.Empty
                    End If
                    If objDataReader("No_Nota") IsNot DBNull.Value Then
                        .NoNota = objDataReader("No_Nota")
                    Else
                        .NoNota = 0
                    End If
                    If objDataReader("Ds_ChaveNfe") IsNot DBNull.Value Then
                        .DsChaveNfe = objDataReader("Ds_ChaveNfe")
                    Else
                        .DsChaveNfe = String.Empty
                    End If
                    If objDataReader("Dt_Emissao") IsNot DBNull.Value Then
                        .DtEmissao = objDataReader("Dt_Emissao")
                    Else
                        .DtEmissao = Date.MinValue
                    End If
                    If objDataReader("Vl_TotalLiquido") IsNot DBNull.Value Then
                        .VlTotalLiquido = objDataReader("Vl_TotalLiquido")
                    Else
                        .VlTotalLiquido = 0D
                    End If
                    If objDataReader("No_IndicadorPagamento") IsNot DBNull.Value Then
                        .NoIndicadorPagamento = objDataReader("No_IndicadorPagamento")
                    Else
                        .NoIndicadorPagamento = 0
                    End If
                    If objDataReader("No_Operacao") IsNot DBNull.Value Then
                        .NoOperacao = objDataReader("No_Operacao")
                    Else
                        .NoOperacao = 0
                    End If
                    If objDataReader("Cd_SubSerie") IsNot DBNull.Value Then
                        .CdSubSerie = objDataReader("Cd_SubSerie")
                    Else
                        .CdSubSerie = String.Empty
                    End If
                    If objDataReader("Dt_ExecucaoServico") IsNot DBNull.Value Then
                        .DtExecucaoServico = objDataReader("Dt_ExecucaoServico")
                    Else
                        .DtExecucaoServico = Date.MinValue
                    End If
                    If objDataReader("Vl_Desconto") IsNot DBNull.Value Then
                        .VlDesconto = objDataReader("Vl_Desconto")
                    Else
                        .VlDesconto = 0D
                    End If
                    ' The tax and amount columns go through CDec explicitly; the other columns
                    ' rely on implicit conversion to the property's type.
                    If Not objDataReader("Vl_BCPis") Is DBNull.Value Then
                        .VlBCPis = CDec(objDataReader("Vl_BCPis"))
                    Else
                        .VlBCPis = 0D
                    End If
                    If Not objDataReader("Vl_Pis") Is DBNull.Value Then
                        .VlPis = CDec(objDataReader("Vl_Pis"))
                    Else
                        .VlPis = 0D
                    End If
                    If Not objDataReader("Vl_BCCofins") Is DBNull.Value Then
                        .VlBCCofins = CDec(objDataReader("Vl_BCCofins"))
                    Else
                        .VlBCCofins = 0D
                    End If
                    If Not objDataReader("Vl_Cofins") Is DBNull.Value Then
                        .VlCofins = CDec(objDataReader("Vl_Cofins"))
                    Else
                        .VlCofins = 0D
                    End If
                    If Not objDataReader("Vl_PisRetidoFonte") Is DBNull.Value Then
                        .VlPisRetidoFonte = CDec(objDataReader("Vl_PisRetidoFonte"))
                    Else
                        .VlPisRetidoFonte = 0D
                    End If
                    If Not objDataReader("Vl_CofinsRetidoFonte") Is DBNull.Value Then
                        .VlCofinsRetidoFonte = CDec(objDataReader("Vl_CofinsRetidoFonte"))
                    Else
                        .VlCofinsRetidoFonte = 0D
                    End If
                    If Not objDataReader("Vl_ISS") Is DBNull.Value Then
                        .VlISS = CDec(objDataReader("Vl_ISS"))
                    Else
                        .VlISS = 0D
                    End If
                    If objDataReader("Cd_SequencialNota") IsNot DBNull.Value Then
                        .CdSequencialNota = objDataReader("Cd_SequencialNota")
                    Else
                        .CdSequencialNota = 0
                    End If
                End With

                EntradaColl.Add(EntradaVO)
            End While

            ' The reader is closed before any A170 query runs; the Finally block calls Close again
            ' on this same reader.
            objDataReader.Close()

            For Each EntradaVO As RegistroA100CofinsVO In EntradaColl

                LinhaSplit = String.Empty
                ' The field order is fixed: record code, operation indicator, emission indicator,
                ' participant, situation, series, an empty field, note number, access key,
                ' emission date, an empty field, then the amount fields.
                LinhaSplit &= "|A100|"
                LinhaSplit &= EntradaVO.NoIndicadorOperacao & "|"
                LinhaSplit &= EntradaVO.NoIndicadorEmissao & "|"
                ' The participant code is written only when the situation is 0 or 8 and CdPessoa
                ' is positive. For example, situation 2 with CdPessoa 15 still produces an empty
                ' field.
                If EntradaVO.NoSituacao = 0 OrElse EntradaVO.NoSituacao = 8 Then
                    If EntradaVO.CdPessoa > 0 Then
                        LinhaSplit &= EntradaVO.CdPessoa & "|"
                    Else
                        LinhaSplit &= "|"
                    End If
                Else
                    LinhaSplit &= "|"
                End If

                ' The situation is padded to two digits, so 8 becomes "08" and 0 becomes "00".
                LinhaSplit &= EntradaVO.NoSituacao.ToString().PadLeft(2, "0"c) & "|"
                ' The series is trimmed and written only for situation 0 or 8; a series that is
                ' blank after trimming gives an empty field.
                If (EntradaVO.NoSituacao = 0 OrElse EntradaVO.NoSituacao = 8) AndAlso Trim(EntradaVO.DsSerie) <> String.Empty Then
                    LinhaSplit &= Trim(EntradaVO.DsSerie) & "|"
                Else
                    LinhaSplit &= "|"
                End If
                LinhaSplit &= "|"
                LinhaSplit &= EntradaVO.NoNota & "|"
                ' The access key is written trimmed whatever the situation; a missing key was
                ' defaulted to String.Empty, which gives an empty field.
                LinhaSplit &= Trim(EntradaVO.DsChaveNfe) & "|"
                If EntradaVO.NoSituacao = 0 OrElse EntradaVO.NoSituacao = 8 Then
                    ' The date is written as day, month and four-digit year with no separators. A
                    ' row with a NULL emission date in situation 0 or 8 would print Date.MinValue
                    ' formatted this way.
                    LinhaSplit &= Format(EntradaVO.DtEmissao, "ddMMyyyy") & "|"
                Else
                    LinhaSplit &= "|"
                End If
                LinhaSplit &= "|"
                If EntradaVO.NoSituacao = 0 Then
                    ' From here on, each amount and payment field is filled only when the
                    ' situation is exactly 0; situation 8 leaves all of them empty. The pattern
                    ' "########0.00" always gives at least one integer digit and two decimals with
                    ' no grouping, so 1234.5 becomes "1234.50" and 0.3 becomes "0.30". The decimal
                    ' mark comes from the current culture used by Format.
                    LinhaSplit &= Format(EntradaVO.VlTotalLiquido, "########0.00") & "|"
                Else
                    LinhaSplit &= "|"
                End If
                If EntradaVO.NoSituacao = 0 Then
                    LinhaSplit &= EntradaVO.NoIndicadorPagamento & "|"
                Else
                    LinhaSplit &= "|"
                End If
                If EntradaVO.NoSituacao = 0 Then
                    LinhaSplit &= Format(EntradaVO.VlDesconto, "########0.00") & "|"
                Else
                    LinhaSplit &= "|"
                End If
                If EntradaVO.NoSituacao = 0 Then
                    LinhaSplit &= Format(EntradaVO.VlBCPis, "########0.00") & "|"
                Else
                    LinhaSplit &= "|"
                End If
                If EntradaVO.NoSituacao = 0 Then
                    LinhaSplit &= Format(EntradaVO.VlPis, "########0.00") & "|"
                Else
                    LinhaSplit &= "|"
                End If
                If EntradaVO.NoSituacao = 0 Then
                    LinhaSplit &= Format(EntradaVO.VlBCCofins, "########0.00") & "|"
                Else
                    LinhaSplit &= "|"
                End If
                If EntradaVO.NoSituacao = 0 Then
                    LinhaSplit &= Format(EntradaVO.VlCofins, "########0.00") & "|"
                Else
                    LinhaSplit &= "|"
                End If
                If EntradaVO.NoSituacao = 0 Then
                    LinhaSplit &= Format(EntradaVO.VlPisRetidoFonte, "########0.00") & "|"
                Else
                    LinhaSplit &= "|"
                End If
                If EntradaVO.NoSituacao = 0 Then
                    LinhaSplit &= Format(EntradaVO.VlCofinsRetidoFonte, "########0.00") & "|"
                Else
                    LinhaSplit &= "|"
                End If
                If EntradaVO.NoSituacao = 0 Then
                    LinhaSplit &= Format(EntradaVO.VlISS, "########0.00") & "|"
                Else
                    LinhaSplit &= "|"
                End If

                ' The counters are incremented once per appended A100 line. The A170 lines written
                ' right after add to the same QtLinhasBlocoA total.
                Me.QtLinhasBlocoA += 1
                Me.QtRegistroA100 += 1
                ConteudoArquivoStringBuilder.AppendLine(LinhaSplit)

                ' Os itens da NF não são apresentados para as situações 02 e 08.
                If (EntradaVO.NoSituacao <> 8) And (EntradaVO.NoSituacao <> 2) Then
                    ' The items are tied to the header through NoOperacao and CdSequencialNota.
                    ' Both values defaulted to 0 when NULL, so such a note queries items with zero
                    ' keys.
                    _geraRegistroA170(ConteudoArquivoStringBuilder, CdPessoaUsuaria, EntradaVO.NoOperacao, EntradaVO.CdSequencialNota)
                End If

            Next

        Catch ex As Exception
            ' Any exception, including one raised inside A170, is replaced by a new one carrying
            ' only the combined message text. The original exception is not attached as the inner
            ' exception.
            Throw New Exception("Houve um erro quando estava sendo gerado os registros A100 (Nota Fiscal de Serviço); " & ex.Message)
        Finally
            If objDataReader IsNot Nothing Then objDataReader.Close()
        End Try
    End Sub

    Private Sub _geraRegistroA110(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder)

    End Sub

    Private Sub _geraRegistroA111(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder)

    End Sub

    Private Sub _geraRegistroA120(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder)

    End Sub

    ''' <summary>
    ''' Writes one A170 line per item row returned for the given operation and note sequence. The
    ''' lines are appended directly after the caller's A100 line, and the method adds to the block A
    ''' counters.
    ''' </summary>
    Private Sub _geraRegistroA170(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, CdPessoaUsuaria As Integer, NoOperacao As Integer, CdSequencialNota As Integer)

        Dim LinhaSplit As String
        Dim objDataReader As Common.DbDataReader

        Dim SpedCOFINSDAL As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL()

        Try
            ' Unlike A100, the columns are formatted straight from the reader with no DBNull
            ' checks, and each line is built and appended while the reader is still open.
            objDataReader = SpedCOFINSDAL._registroSpedA170(Me.BDados, CdPessoaUsuaria, NoOperacao, CdSequencialNota)

            While objDataReader.Read()
                ' Some fields are fixed: the item description, the credit base nature and the cost
                ' centre are always empty, and the discount is always the literal "0". The CST
                ' codes use format "00", so 1 becomes "01". The rates use "##0.00", so 3 becomes
                ' "3.00". The accounting account comes from the context parameter
                ' DsIdentificacaoContaContabilA170, not from the row.
                LinhaSplit = "|A170|"
                'No_Item
                LinhaSplit &= objDataReader("No_Item") & "|"
                ' Cd_Produto
                LinhaSplit &= objDataReader("Cd_Produto") & "|"
                ' Ds_CompItem
                LinhaSplit &= "|"
                ' Formated Vl_Total
                LinhaSplit &= Format(objDataReader("Vl_Total"), "########0.00") & "|"
                ' Nat_BC_CRED
                LinhaSplit &= "|"
                ' No_NaturezaReceita
                If objDataReader("No_NaturezaReceita") = 0 Then
                    ' A zero No_NaturezaReceita gives an empty field.
                    LinhaSplit &= "|"
                Else
                    ' Any nonzero No_NaturezaReceita writes the fixed code "03", not the column's
                    ' own value.
                    LinhaSplit &= "03|"
                End If
                ' Vl_Desc
                LinhaSplit &= "0|"
                ' No_CstPis
                LinhaSplit &= Format(objDataReader("No_CstPis"), "00") & "|"
                ' Vl_BCPis
                LinhaSplit &= Format(objDataReader("Vl_BCPis"), "########0.00") & "|"
                ' Tx_Pis
                LinhaSplit &= Format(objDataReader("Tx_Pis"), "##0.00") & "|"
                ' Vl_Pis
                LinhaSplit &= Format(objDataReader("Vl_Pis"), "########0.00") & "|"
                ' No_CstCofins
                LinhaSplit &= Format(objDataReader("No_CstCofins"), "00") & "|"
                ' Vl_BCCofins
                LinhaSplit &= Format(objDataReader("Vl_BCCofins"), "########0.00") & "|"
                ' Tx_Cofins
                LinhaSplit &= Format(objDataReader("Tx_Cofins"), "##0.00") & "|"
                ' Vl_Cofins
                LinhaSplit &= Format(objDataReader("Vl_Cofins"), "########0.00") & "|"
                ' Cd_ContaContabil
                LinhaSplit &= Contexto.ParametroSpedPisCofinsBO.DsIdentificacaoContaContabilA170 & "|"
                ' Cd_CentroCusto
                LinhaSplit &= "|"

                ' The item line is counted both in the block A line total and in QtRegistroA170
                ' before it is appended.
                Me.QtLinhasBlocoA += 1
                Me.QtRegistroA170 += 1
                ConteudoArquivoStringBuilder.AppendLine(LinhaSplit)
            End While

        Catch ex As Exception
            ' CdSequencialNota is included in the message to identify which note's items failed.
            ' When called from A100, this message is wrapped again inside the A100 error text.
            Throw New Exception("Houve um erro quando estava sendo gerado os registros A170 (Itens da NF Serviço); CdSequencialNota " & CdSequencialNota & " " & ex.Message)
        Finally
            If objDataReader IsNot Nothing Then objDataReader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Writes the block A closing line. QtLinhasBlocoA is incremented before it is written, so the
    ''' total includes the A990 line itself. For example, nine earlier block A lines produce
    ''' "|A990|10|".
    ''' </summary>
    Private Sub _geraRegistroA990(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder)
        Try
            Dim LinhaSplit As String
            Me.QtLinhasBlocoA += 1
            Me.QtRegistroA990 += 1
            LinhaSplit = String.Empty
            LinhaSplit &= "|A990|"
            LinhaSplit &= Me.QtLinhasBlocoA & "|"
            ConteudoArquivoStringBuilder.AppendLine(LinhaSplit)
        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado o registro A990 (Encerramento do Bloco A); " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' C001 writes "0" when the company's NoTipoSpedPisCofins equals the individualized code passed
    ''' in, and "1" for any other value. It counts one line toward block C.
    ''' </summary>
    Private Sub _geraRegistroC001(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, SpedPisCofinsIndividualizado As Integer)
        Try
            Dim LinhaSplit As String = String.Empty
            LinhaSplit &= "|C001|"
            If Contexto.EmpresaUsuariaBO.NoTipoSpedPisCofins = SpedPisCofinsIndividualizado Then
                LinhaSplit &= "0|"
            Else
                LinhaSplit &= "1|"
            End If
            Me.QtLinhasBlocoC += 1
            Me.QtRegistroC001 += 1
            ConteudoArquivoStringBuilder.AppendLine(LinhaSplit)
        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado o registro C001; " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one C010 line per row of the 0140 query for CdPessoaUsuaria. After each line it calls
    ''' the block C generators for the period, choosing some of them by the company's PIS/COFINS
    ''' type.
    ''' </summary>
    Private Sub _geraRegistroC010(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, CdPessoaUsuaria As Integer, DsCNPJ As String, SpedPisCofinsConsolidado As Integer, SpedPisCofinsIndividualizado As Integer, NoTipoSped As Integer, _
                                  DtInicio As Date, DtFinal As Date)

        Dim SpedCofinsDAL As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL()

        Dim objDataReader As Common.DbDataReader = Nothing

        Dim Coll0140 As New List(Of Registro0140CofinsVO)

        Dim LinhaSplit As String
        Dim _DsCNPJ As String

        ' Markers are stripped once from the CNPJ parameter. Every C010 line uses this value
        ' rather than the CdCgcCpf read from each row.
        _DsCNPJ = ValidarCampo.RetirarMarcadores(DsCNPJ)

        Try

            ' Each row read here only drives one iteration of the loop below. Among the loaded
            ' fields, only the count of rows affects the output shown.
            objDataReader = SpedCofinsDAL._registroSped0140(Me.BDados, CdPessoaUsuaria)

            While objDataReader.Read()
                Dim Registro0140Cofins As New Registro0140CofinsVO

                With Registro0140Cofins
                    If objDataReader("NmPessoa") IsNot DBNull.Value Then
                        .NmPessoa = objDataReader("NmPessoa")
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If objDataReader("CdCgcCpf") IsNot DBNull.Value Then
                        .CdCgcCpf = objDataReader("CdCgcCpf")
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If objDataReader("DsSiglaUF") IsNot DBNull.Value Then
                        .DsSiglaUF = objDataReader("DsSiglaUF")
                    Else
                        .DsSiglaUF = String.Empty
                    End If
                    If objDataReader("CdIEstRg") IsNot DBNull.Value Then
                        .CdIEstRg = objDataReader("CdIEstRg")
                    Else
                        .CdIEstRg = String.Empty
                    End If
                    If objDataReader("CdCidadeIBGE") IsNot DBNull.Value Then
                        .CdCidadeIBGE = objDataReader("CdCidadeIBGE")
                    Else
                        .CdCidadeIBGE = String.Empty
                    End If
                End With

                Coll0140.Add(Registro0140Cofins)
            End While

            ' The reader is closed and set to Nothing so the Finally block has nothing left to
            ' close. The nested generators then open their own readers.
            objDataReader.Close()
            objDataReader = Nothing

            For Each Registro As Registro0140CofinsVO In Coll0140
                LinhaSplit = String.Empty

                LinhaSplit &= "|C010|"
                LinhaSplit &= _DsCNPJ & "|"
                ' The individualized type writes "2" and the consolidated type writes "1". A
                ' company whose type matches neither gets a line with no indicator field after the
                ' CNPJ.
                If Contexto.EmpresaUsuariaBO.NoTipoSpedPisCofins = SpedPisCofinsIndividualizado Then
                    LinhaSplit &= "2|"
                ElseIf Contexto.EmpresaUsuariaBO.NoTipoSpedPisCofins = SpedPisCofinsConsolidado Then
                    LinhaSplit &= "1|"
                End If
                ' Only block C counters are touched here. The block C line total keeps growing
                ' across the nested generators called next.
                Me.QtLinhasBlocoC += 1
                Me.QtRegistroC010 += 1
                ConteudoArquivoStringBuilder.AppendLine(LinhaSplit)

                ' Individualized companies get detailed C100 records. Consolidated companies get
                ' C180 followed by C190. A type matching neither code calls neither branch.
                If Contexto.EmpresaUsuariaBO.NoTipoSpedPisCofins = SpedPisCofinsIndividualizado Then
                    _geraRegistroC100(ConteudoArquivoStringBuilder, CdPessoaUsuaria, NoTipoSped, DtInicio, DtFinal)
                ElseIf Contexto.EmpresaUsuariaBO.NoTipoSpedPisCofins = SpedPisCofinsConsolidado Then
                    _geraRegistroC180(ConteudoArquivoStringBuilder, CdPessoaUsuaria, DtInicio, DtFinal)
                    _geraRegistroC190(ConteudoArquivoStringBuilder, CdPessoaUsuaria, DtInicio, DtFinal)
                End If

                'Registro C380 – Resumo Diário de Notas Fiscais de Serviços de Telecomunicações, Energia Elétrica, Fornecimento de Água e Serviços de Gás canalizado (Códigos 09, 28 e 29), Notas Fiscais de Serviços de Transporte Ferroviário de Cargas (código 27 e Notas Fiscais de Serviços de Transporte Ferroviário de cargas (cód. 57) - Código 08
                _geraRegistroC380(ConteudoArquivoStringBuilder, CdPessoaUsuaria, DtInicio, DtFinal)

                'Registro C395 – Resumo de Notas Fiscais de Serviços de Telecomunicações, Energia Elétrica, Fornecimento de Água e Serviços de Gás canalizado (Códigos 09, 10, 11, 12, 28 e 29) e Notas Fiscais de Serviços de Transporte Ferroviário de Cargas (Código 27) - Identificação da Série, Subsérie e Classe de Consumo dos Serviços
                _geraRegistroC395(ConteudoArquivoStringBuilder, CdPessoaUsuaria)

                ' The same type check chooses between C400 for individualized companies and the
                ' sequence C490, C491, C495 for consolidated ones. C380 and C395 above run before
                ' this, whatever the type.
                If Contexto.EmpresaUsuariaBO.NoTipoSpedPisCofins = SpedPisCofinsIndividualizado Then
                    _geraRegistroC400(ConteudoArquivoStringBuilder, CdPessoaUsuaria, DtInicio, DtFinal)
                ElseIf Contexto.EmpresaUsuariaBO.NoTipoSpedPisCofins = SpedPisCofinsConsolidado Then
                    _geraRegistroC490(ConteudoArquivoStringBuilder, CdPessoaUsuaria, DtInicio, DtFinal)
                    _geraRegistroC491(ConteudoArquivoStringBuilder, CdPessoaUsuaria, DtInicio, DtFinal)
                    _geraRegistroC495(ConteudoArquivoStringBuilder, CdPessoaUsuaria, DtInicio, DtFinal)
                End If

                ' C500 and C600 are called on every iteration whatever the company type, after the
                ' type-dependent records, so their lines follow those in the output.
                _geraRegistroC500(ConteudoArquivoStringBuilder, CdPessoaUsuaria, DtInicio, DtFinal)

                _geraRegistroC600(ConteudoArquivoStringBuilder, CdPessoaUsuaria)

            Next

        Catch ex As Exception
            ' The message uses the CNPJ as received, with its markers, and includes the text of
            ' any failure from the nested generators.
            Throw New Exception("Houve um erro quando estava sendo gerado o registro C010 da empresa: " & DsCNPJ & " " & ex.Message)
        Finally
            If objDataReader IsNot Nothing Then objDataReader.Close()
        End Try

    End Sub

End Class
