' Builds the plain-text bodies of the slips printed at the cash point: voucher, cash withdrawal,
' cash top-up, change-cheque top-up and transfer, encerrante discontinuity, points redemption and
' accrual, cashback accrual and redemption, credit note, encerrante control, receipt, gift and the
' grouped cash summary. Each Shared function receives values the caller has already loaded,
' switches the culture to pt-BR so dates and numbers print with Brazilian separators, and appends
' lines to a local StringBuilder whose text it returns. In most functions printer model 5 selects
' a layout built on width 43 and any other model a layout built on width 48, and in several of
' them models 1 and 7 only change the trailing lines. No state is kept between calls. Field widths
' are handed to Texto.FixaTamanhoVariavel or to the local StringTamanhoFixo, and some slips append
' raw text with no width control.
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Text

Namespace Impressora
    ''' <summary>
    ''' Holds only Shared functions and no fields, so callers use it without an instance. Every slip
    ''' is built from the arguments of its own call, and the only side effect outside the returned
    ''' string is the change of culture each function makes before formatting.
    ''' </summary>
    Public Class Mensagem


        ''' <summary>
        ''' FUNCAO GERAL PARA FORMATACAO DE MENSAGEM PARA IMPRESSAO 
        ''' POSSUI COLUNAS PARTICULARES PASSADAS POR PARAMETRO PARA RECEBER 
        ''' DADOS DOS BANCOS ESPECIFICOS 
        ''' DO MODELO DE CUPOM PODE SER 43 OU 48 COLUNAS DIRETO DA TABELA 
        ''' APLICACAO...   RDO-AGIL E RDO-WEB
        ''' </summary>
        Public Shared Function MensagemDoVale(NoModeloImpressora As Integer,
                                        CdVale As Integer,
                                        NmCliente As String,
                                        NmClienteAutorizou As String,
                                        CdVeiculo As String,
                                        NmMotorista As String,
                                        DtData As DateTime,
                                        DtVencimento As DateTime,
                                        VlValor As Decimal,
                                        DsObservacao As String,
                                        NmPessoa As String,
                                        CdCgcCpf As String,
                                        CdIEstRg As String,
                                        DsTelefone As String,
                                        NmEmail As String,
                                        NmLogradouro As String,
                                        NmCidade As String) As String


            ' Builds the voucher slip. It has a centred company header, a spaced title with an
            ' underline, nine labelled fields (number, debtor, authoriser, vehicle, driver, date,
            ' due date, amount, description) and a signature rule with its caption, then blank
            ' feed lines. The company header block at the top is repeated almost identically in
            ' every slip of this class, so a change to it usually has to be made in all of them.
            Dim sb As New StringBuilder

            'Força o CultureInfo para pt-BR
            Dim Cultura = Globalization.CultureInfo.GetCultureInfo("pt-BR")
            ' Setting the two Default properties affects every thread of the application that
            ' starts later or has never had its culture set, not only the current call. The
            ' instance taken from GetCultureInfo is the cached read-only one that the framework
            ' shares.
            System.Globalization.CultureInfo.DefaultThreadCurrentCulture = Cultura
            System.Globalization.CultureInfo.DefaultThreadCurrentUICulture = Cultura
            ' The current thread gets its own pt-BR instance built with useUserOverride set to
            ' False, so any regional overrides the logged-on Windows user has set are ignored.
            ' Every ToString, Format and date concatenation below relies on this. For example,
            ' 1234.5 prints as 1.234,50 and not as 1,234.50.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("pt-BR", False)

            ' Only model 5 takes this branch. Every other value, including 1 and 7, goes to the
            ' Else branch, and there those two values only decide which extra lines are added
            ' after the signature.
            If NoModeloImpressora = 5 Then
                ' Each header line asks Texto.FixaTamanhoVariavel for a field of width 43, filled
                ' with spaces and centred. The dash rule above and below the company data frames
                ' the header block.
                sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmPessoa, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdCgcCpf, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdIEstRg, 43, " ", ContentAlignment.MiddleCenter))
                ' Phone and e-mail are optional. A line is skipped only when the argument is
                ' Nothing. An empty string is not Nothing, so it still adds a padded blank line to
                ' the header.
                If DsTelefone IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(DsTelefone, 43, " ", ContentAlignment.MiddleCenter))
                If NmEmail IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(NmEmail, 43, " ", ContentAlignment.MiddleCenter))
                ' Address and city have no Nothing check, unlike phone and e-mail. Each is always
                ' handed to the width call and always produces its own line.
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmLogradouro, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmCidade, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                ' The spaced title text carries its own leading and trailing spaces, and those
                ' spaces are part of what goes through the centring call.
                sb.AppendLine(Texto.FixaTamanhoVariavel("                   V A L E                  ", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("                   =======                  ", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                ' From here each field is written with Append and then closed with an empty
                ' AppendLine, which together produce one line. CdVale is an Integer, and the &
                ' operator turns it into plain decimal text, so 125 prints as NUMERO..........:
                ' 125.
                sb.Append(Texto.FixaTamanhoVariavel("NUMERO..........: " & CdVale, 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                ' The debtor, authoriser, vehicle and driver values are joined as given. A Nothing
                ' string joined with & contributes nothing, which leaves only the label on the
                ' line.
                sb.Append(Texto.FixaTamanhoVariavel("CLIENTE(DEVEDOR): " & NmCliente, 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                sb.Append(Texto.FixaTamanhoVariavel("AUTORIZADO POR..: " & NmClienteAutorizou, 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                sb.Append(Texto.FixaTamanhoVariavel("VEICULO.........: " & CdVeiculo, 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                sb.Append(Texto.FixaTamanhoVariavel("MOTORISTA.......: " & NmMotorista, 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                ' Joining a DateTime with & uses the Visual Basic date conversion under the pt-BR
                ' culture set above. That conversion leaves out the time part when it is exactly
                ' midnight, so the length of this field can differ from slip to slip.
                sb.Append(Texto.FixaTamanhoVariavel("DATA............: " & DtData, 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                sb.Append(Texto.FixaTamanhoVariavel("VENCIMENTO......: " & DtVencimento, 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                ' The custom format has no 0 before the decimal point, so amounts below one print
                ' without a leading zero. A value of 0.5 gives R$ ,50, and 1234.5 gives R$
                ' 1.234,50, with the pt-BR thousand dot and decimal comma.
                sb.Append(Texto.FixaTamanhoVariavel("VALOR...........: " & VlValor.ToString("R$ #,###.00"), 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                ' The description is the last field. However long it is, it goes through the same
                ' width-43 call as the other fields, so how it fits is decided by
                ' Texto.FixaTamanhoVariavel.
                sb.Append(Texto.FixaTamanhoVariavel("DESCRICAO.......: " & DsObservacao, 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                ' Three more empty lines follow the description, giving room to sign above the
                ' rule.
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                ' The signature rule and its caption are centred like the header. Four empty lines
                ' after them leave blank paper at the end of the slip.
                sb.AppendLine(Texto.FixaTamanhoVariavel(" ---------------------------------------- ", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("           assinatura                     ", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")

            Else
                ' The Else branch has the same content as the model-5 branch but asks for width
                ' 48. Its rule strings have a space on each side.
                sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmPessoa, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdCgcCpf, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdIEstRg, 48, " ", ContentAlignment.MiddleCenter))
                ' The optional-line rule is the same as in the 43 branch. Only Nothing removes the
                ' phone or e-mail line.
                If DsTelefone IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(DsTelefone, 48, " ", ContentAlignment.MiddleCenter))
                If NmEmail IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(NmEmail, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmLogradouro, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmCidade, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                ' The wider title strings carry more surrounding spaces than in the 43 branch, and
                ' they are still passed through centring.
                sb.AppendLine(Texto.FixaTamanhoVariavel("                     V A L E                     ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("                     =======                     ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                ' The labels keep the same dotted prefixes as the 43 branch, so a value starts in
                ' the same column in both layouts. Only the width passed to the helper changes.
                sb.Append(Texto.FixaTamanhoVariavel("NUMERO..........: " & CdVale, 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                sb.Append(Texto.FixaTamanhoVariavel("CLIENTE(DEVEDOR): " & NmCliente, 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                sb.Append(Texto.FixaTamanhoVariavel("AUTORIZADO POR..: " & NmClienteAutorizou, 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                sb.Append(Texto.FixaTamanhoVariavel("VEICULO.........: " & CdVeiculo, 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                sb.Append(Texto.FixaTamanhoVariavel("MOTORISTA.......: " & NmMotorista, 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                sb.Append(Texto.FixaTamanhoVariavel("DATA............: " & DtData, 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                sb.Append(Texto.FixaTamanhoVariavel("VENCIMENTO......: " & DtVencimento, 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                ' The amount format is the same as in the 43 branch. An amount of 0.25 prints as
                ' R$ ,25 and 10 as R$ 10,00.
                sb.Append(Texto.FixaTamanhoVariavel("VALOR...........: " & VlValor.ToString("R$ #,###.00"), 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                sb.Append(Texto.FixaTamanhoVariavel("DESCRICAO.......: " & DsObservacao, 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                ' Only one extra empty line comes before the signature rule here, against four in
                ' the 43 branch, so this layout is shorter above the signature.
                sb.AppendLine("")
                sb.AppendLine(Texto.FixaTamanhoVariavel("  --------------------------------------------  ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("                 assinatura                     ", 48, " ", ContentAlignment.MiddleCenter))
                ' Model 1 receives two tag strings appended verbatim, and model 7 receives two
                ' empty lines. Any other model other than 5 ends right after the signature
                ' caption. The tags are not interpreted here; they are passed through to whatever
                ' consumes the returned string.
                If NoModeloImpressora = 1 Then
                    sb.AppendLine("<sl>3</sl> ")
                    sb.AppendLine("<gui></gui>")
                ElseIf NoModeloImpressora = 7 Then
                    sb.AppendLine("")
                    sb.AppendLine("")
                End If
            End If

            ' The slip is returned as one string whose lines are separated by the
            ' Environment.NewLine that each AppendLine adds. Nothing is sent to a printer in this
            ' method.
            Return sb.ToString()

        End Function

        '----------------------------------------------------------------------------------------
        ''' <summary>
        ''' FUNCAO GERAL PARA FORMATACAO DE MENSAGEM PARA IMPRESSAO 
        ''' POSSUI COLUNAS PARTICULARES PASSADAS POR PARAMETRO PARA RECEBER 
        ''' DADOS DOS BANCOS ESPECIFICOS 
        ''' DO MODELO DE CUPOM PODE SER 43 OU 48 COLUNAS DIRETO DA TABELA 
        ''' APLICACAO...   RDO-AGIL E RDO-WEB
        ''' </summary>
        Public Shared Function MensagemDoSangria(NoModeloImpressora As Integer,
                                         CdSangria As Integer,
                                         VlValor As Decimal,
                                         NmFuncionario As String,
                                         DtAbertura As DateTime,
                                         NoSequencial As Integer,
                                         NoCapsula As Integer,
                                         NmPessoa As String,
                                         CdCgcCpf As String,
                                         CdIEstRg As String,
                                         DsTelefone As String,
                                         NmEmail As String,
                                         NmLogradouro As String,
                                         NmCidade As String) As String

            ' Builds the cash-withdrawal slip. It has the company header, a title, and six
            ' labelled values: withdrawal code, amount, employee, opening date, sequence and
            ' capsule. It follows the same two-width pattern as the voucher slip, and only the
            ' Else branch adds the model 1 and model 7 trailers.
            Dim sb As New StringBuilder

            'Força o CultureInfo para pt-BR
            Dim Cultura = Globalization.CultureInfo.GetCultureInfo("pt-BR")
            System.Globalization.CultureInfo.DefaultThreadCurrentCulture = Cultura
            System.Globalization.CultureInfo.DefaultThreadCurrentUICulture = Cultura
            ' The pt-BR thread culture decides both the date text of DtAbertura and the separators
            ' of the amount below.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("pt-BR", False)

            ' Model 5 selects the width-43 field calls. Every other model uses width 48.
            If NoModeloImpressora = 5 Then
                sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmPessoa, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdCgcCpf, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdIEstRg, 43, " ", ContentAlignment.MiddleCenter))
                ' As in every slip here, phone and e-mail are dropped only for Nothing. An empty
                ' value still prints a blank centred line.
                If DsTelefone IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(DsTelefone, 43, " ", ContentAlignment.MiddleCenter))
                If NmEmail IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(NmEmail, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmLogradouro, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmCidade, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                ' The title and its underline carry uneven leading and trailing spaces. Those
                ' spaces are part of the text handed to the centring call.
                sb.AppendLine(Texto.FixaTamanhoVariavel("                    SANGRIA           ", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("                   =========          ", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")

                ' These labels end in a colon with no following space, so the value is joined
                ' directly. Code 42 prints as SANGRIA..........:42.
                sb.Append(Texto.FixaTamanhoVariavel("SANGRIA..........:" & CdSangria, 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                ' This format is #,##0.00, unlike the voucher's #,###.00, so a leading zero is
                ' always kept. Zero prints as R$ 0,00, 0.5 as R$ 0,50, and 1500 as R$ 1.500,00.
                sb.Append(Texto.FixaTamanhoVariavel("VALOR............:" & VlValor.ToString("R$ #,##0.00"), 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                ' A Nothing employee name joined with & adds nothing and leaves the label alone on
                ' the line.
                sb.Append(Texto.FixaTamanhoVariavel("FUNCIONARIO......:" & NmFuncionario, 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                ' DtAbertura is converted by the & operator under pt-BR. The time is shown unless
                ' it is exactly midnight.
                sb.Append(Texto.FixaTamanhoVariavel("DATA ABERTURA....:" & DtAbertura, 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                ' The sequential and capsule numbers are Integers printed as plain digits, with no
                ' grouping separator.
                sb.Append(Texto.FixaTamanhoVariavel("SEQUENCIAL.......:" & NoSequencial, 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                sb.Append(Texto.FixaTamanhoVariavel("CAPSULA..........:" & NoCapsula, 43, " ", ContentAlignment.MiddleLeft))
                ' Four empty lines end the 43-wide body. This branch has no trailer for models 1
                ' or 7.
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")

            Else
                ' The 48-wide branch repeats the 43 content with the wider rule strings.
                sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmPessoa, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdCgcCpf, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdIEstRg, 48, " ", ContentAlignment.MiddleCenter))
                If DsTelefone IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(DsTelefone, 48, " ", ContentAlignment.MiddleCenter))
                If NmEmail IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(NmEmail, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmLogradouro, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmCidade, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                ' The title strings in this branch differ from the 43 ones only in their padding
                ' spaces.
                sb.AppendLine(Texto.FixaTamanhoVariavel("                      SANGRIA              ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("                     =========             ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                sb.Append(Texto.FixaTamanhoVariavel("SANGRIA..........:" & CdSangria, 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                ' The same #,##0.00 format as the 43 branch. The width of the returned field
                ' depends on the width passed, not on the format.
                sb.Append(Texto.FixaTamanhoVariavel("VALOR............:" & VlValor.ToString("R$ #,##0.00"), 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                sb.Append(Texto.FixaTamanhoVariavel("FUNCIONARIO......:" & NmFuncionario, 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                sb.Append(Texto.FixaTamanhoVariavel("DATA ABERTURA....:" & DtAbertura, 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                sb.Append(Texto.FixaTamanhoVariavel("SEQUENCIAL.......:" & NoSequencial, 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                sb.Append(Texto.FixaTamanhoVariavel("CAPSULA..........:" & NoCapsula, 48, " ", ContentAlignment.MiddleLeft))
                ' This closes the capsule line. It is the last line of the body before the trailer
                ' that depends on the model.
                sb.AppendLine("")
                ' Model 1 adds the two tag lines, and model 7 adds two empty lines. Other models
                ' other than 5 end here with no extra feed.
                If NoModeloImpressora = 1 Then
                    sb.AppendLine("<sl>3</sl> ")
                    sb.AppendLine("<gui></gui>")
                ElseIf NoModeloImpressora = 7 Then
                    sb.AppendLine("")
                    sb.AppendLine("")
                End If
            End If

            ' Returns the assembled slip text, and nothing else is changed apart from the culture
            ' settings made at the start.
            Return sb.ToString()

        End Function

        '----------------------------------------------------------------------------------------
        ''' <summary>
        ''' FUNCAO GERAL PARA FORMATACAO DE MENSAGEM PARA IMPRESSAO 
        ''' POSSUI COLUNAS PARTICULARES PASSADAS POR PARAMETRO PARA RECEBER 
        ''' DADOS DOS BANCOS ESPECIFICOS 
        ''' DO MODELO DE CUPOM PODE SER 43 OU 48 COLUNAS DIRETO DA TABELA 
        ''' APLICACAO...   RDO-AGIL E RDO-WEB
        ''' </summary>
        Public Shared Function MensagemDoSuprimentoDinheiro(NoModeloImpressora As Integer,
                                                    VlValor As Decimal,
                                                    NmFuncionario As String,
                                                    DtData As DateTime,
                                                    NmPessoa As String,
                                                    CdCgcCpf As String,
                                                    CdIEstRg As String,
                                                    DsTelefone As String,
                                                    NmEmail As String,
                                                    NmLogradouro As String,
                                                    NmCidade As String) As String


            ' Builds the cash top-up slip, with three fields: amount, employee and date. In both
            ' widths these fields are centred rather than left-aligned, unlike the voucher and
            ' withdrawal slips.
            Dim sb As New StringBuilder

            'Força o CultureInfo para pt-BR
            Dim Cultura = Globalization.CultureInfo.GetCultureInfo("pt-BR")
            System.Globalization.CultureInfo.DefaultThreadCurrentCulture = Cultura
            System.Globalization.CultureInfo.DefaultThreadCurrentUICulture = Cultura
            ' The culture must be switched before any formatting, because VlValor and DtData both
            ' depend on the current culture.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("pt-BR", False)


            ' Model 5 takes the 43-wide calls, and all other models take the 48-wide calls.
            If NoModeloImpressora = 5 Then
                sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmPessoa, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdCgcCpf, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdIEstRg, 43, " ", ContentAlignment.MiddleCenter))
                If DsTelefone IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(DsTelefone, 43, " ", ContentAlignment.MiddleCenter))
                If NmEmail IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(NmEmail, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmLogradouro, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmCidade, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                ' The title and underline are literals with their own spaces, centred to width 43.
                sb.AppendLine(Texto.FixaTamanhoVariavel("          SUPRIMENTO EM DINHEIRO           ", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("          ======================           ", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")

                ' The label text VALOR:..........: is printed as written, with a colon both after
                ' the word and before the value. With #,###.00, 250 prints as R$ 250,00 and 0.75
                ' as R$ ,75.
                sb.Append(Texto.FixaTamanhoVariavel("VALOR:..........:" & VlValor.ToString("R$ #,###.00"), 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                ' The employee name joins right after the colon with no space. Nothing gives a
                ' label with no value.
                sb.Append(Texto.FixaTamanhoVariavel("FUNCIONARIO:....:" & NmFuncionario, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                ' This label ends with a space before the value, unlike the two lines above it.
                ' The DateTime is converted by & under pt-BR, and the time is left out at
                ' midnight.
                sb.Append(Texto.FixaTamanhoVariavel("DATA............: " & DtData, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                ' Three empty lines end the 43 body. There is no model trailer in this branch.
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
            Else
                ' The 48-wide branch uses the same field calls at width 48.
                sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmPessoa, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdCgcCpf, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdIEstRg, 48, " ", ContentAlignment.MiddleCenter))
                If DsTelefone IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(DsTelefone, 48, " ", ContentAlignment.MiddleCenter))
                If NmEmail IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(NmEmail, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmLogradouro, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmCidade, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                ' The title strings here are padded for the wider layout, and they still go
                ' through centring.
                sb.AppendLine(Texto.FixaTamanhoVariavel("            SUPRIMENTO EM DINHEIRO              ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("            ======================              ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                ' The amount line is centred at width 48 with the same #,###.00 format as the 43
                ' branch.
                sb.Append(Texto.FixaTamanhoVariavel("VALOR:..........:" & VlValor.ToString("R$ #,###.00"), 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                sb.Append(Texto.FixaTamanhoVariavel("FUNCIONARIO:....:" & NmFuncionario, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                sb.Append(Texto.FixaTamanhoVariavel("DATA............: " & DtData, 48, " ", ContentAlignment.MiddleCenter))
                ' This closes the date line. The trailer below is the only other output of this
                ' branch.
                sb.AppendLine("")
                ' Model 1 adds the two tag lines and model 7 adds two empty lines. Other models
                ' end directly after the date.
                If NoModeloImpressora = 1 Then
                    sb.AppendLine("<sl>3</sl> ")
                    sb.AppendLine("<gui></gui>")
                ElseIf NoModeloImpressora = 7 Then
                    sb.AppendLine("")
                    sb.AppendLine("")
                End If
            End If

            ' The caller receives the full slip as a single string.
            Return sb.ToString()

        End Function

        '----------------------------------------------------------------------------------------
        ''' <summary>
        ''' FUNCAO GERAL PARA FORMATACAO DE MENSAGEM PARA IMPRESSAO 
        ''' POSSUI COLUNAS PARTICULARES PASSADAS POR PARAMETRO PARA RECEBER 
        ''' DADOS DOS BANCOS ESPECIFICOS 
        ''' DO MODELO DE CUPOM PODE SER 43 OU 48 COLUNAS DIRETO DA TABELA 
        ''' APLICACAO...   RDO-AGIL E RDO-WEB
        ''' </summary>
        Public Shared Function MensagemDoSuprimentoChequeTroco(NoModeloImpressora As Integer,
                                                       NmFuncionario As String,
                                                       DtData As DateTime,
                                                       NoSequencial As Integer,
                                                       CdBanco As Integer,
                                                       NoChequeInicial As Integer,
                                                       NoChequeFinal As Integer,
                                                       VlSuprimento As Decimal,
                                                       QtCheque As Integer,
                                                       NmPessoa As String,
                                                       CdCgcCpf As String,
                                                       CdIEstRg As String,
                                                       DsTelefone As String,
                                                       NmEmail As String,
                                                       NmLogradouro As String,
                                                       NmCidade As String) As String

            ' Builds the change-cheque top-up slip. After the company header it writes employee,
            ' date and sequence, then a one-row table with bank, first cheque, last cheque, count,
            ' unit value and total. Apart from the header, lines here are appended raw and are not
            ' passed to the width helper. The table cells are sized by StringTamanhoFixo.
            Dim sb As New StringBuilder

            'Força o CultureInfo para pt-BR
            Dim Cultura = Globalization.CultureInfo.GetCultureInfo("pt-BR")
            System.Globalization.CultureInfo.DefaultThreadCurrentCulture = Cultura
            System.Globalization.CultureInfo.DefaultThreadCurrentUICulture = Cultura
            ' The date appended below and the Format calls in the table row both read this pt-BR
            ' culture.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("pt-BR", False)


            ' Model 5 takes the layout whose header is built at width 43. The table row has the
            ' same shape in both branches.
            If NoModeloImpressora = 5 Then
                sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmPessoa, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdCgcCpf, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdIEstRg, 43, " ", ContentAlignment.MiddleCenter))
                If DsTelefone IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(DsTelefone, 43, " ", ContentAlignment.MiddleCenter))
                If NmEmail IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(NmEmail, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmLogradouro, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmCidade, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                ' The title and underline are literals appended as they are, not centred by the
                ' helper, so the spacing on paper is exactly the spacing in the string.
                sb.AppendLine("          SUPRIMENTO EM CHEQUE TROCO       ")
                sb.AppendLine("          ==========================       ")
                sb.AppendLine("")

                ' Chained Append writes the label and the value with nothing between them.
                ' StringBuilder.Append ignores a Nothing string, so only FUNCIONARIO: would
                ' remain.
                sb.Append("FUNCIONARIO:").Append(NmFuncionario)
                sb.AppendLine("")
                ' No Append overload takes a DateTime, so the value is boxed and its ToString runs
                ' under pt-BR. Unlike the & conversion used in other slips, this always includes
                ' the time.
                sb.Append("DATA:").Append(DtData)
                sb.AppendLine("")
                ' The sequence Integer is boxed the same way and printed as plain digits.
                sb.Append("SEQUENCIA:").Append(NoSequencial)
                sb.AppendLine("")
                ' Between the pipes, the header's column widths are 3, 6, 6, 5, 9 and 12. These
                ' are the sizes handed to StringTamanhoFixo for the data row, which keeps each
                ' value under its header.
                sb.AppendLine("|---|------|------|-----|---------|------------|")
                sb.AppendLine("|BCO|CH INI|CH FIM|QUANT| VALOR CH| VALOR TOTAL|")
                sb.AppendLine("|---|------|------|-----|---------|------------|")
                ' Each cell is left-aligned and cut from the right by StringTamanhoFixo. The total
                ' is computed here as VlSuprimento times QtCheque. Bank 1, cheques 100 to 109, 10
                ' cheques of 50 give |1  |100   |109   |10   |50,00    |500,00      |. The
                ' ###,#00.00 format keeps two integer digits, so 5 prints as 05,00.
                sb.Append("|" & StringTamanhoFixo(CdBanco.ToString, 3) & "|").
                    Append(StringTamanhoFixo(NoChequeInicial.ToString, 6) & "|").
                    Append(StringTamanhoFixo(NoChequeFinal.ToString, 6) & "|").
                    Append(StringTamanhoFixo(QtCheque.ToString, 5) & "|").
                    Append(StringTamanhoFixo(Format(VlSuprimento, "###,#00.00"), 9) & "|").
                    Append(StringTamanhoFixo(Format(VlSuprimento * QtCheque, "###,#00.00"), 12) & "|")
                ' The data row is built with Append only, so this empty AppendLine ends it. The
                ' next three add blank feed lines.
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")

            Else
                ' The 48 branch keeps the same raw body and the same table. Only the header calls
                ' and the title padding change.
                sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmPessoa, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdCgcCpf, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdIEstRg, 48, " ", ContentAlignment.MiddleCenter))
                If DsTelefone IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(DsTelefone, 48, " ", ContentAlignment.MiddleCenter))
                If NmEmail IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(NmEmail, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmLogradouro, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmCidade, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                ' The title is a literal padded for the wider slip, and it is not passed to the
                ' width helper.
                sb.AppendLine("            SUPRIMENTO EM CHEQUE TROCO          ")
                sb.AppendLine("            ==========================          ")
                sb.AppendLine("")

                sb.Append("FUNCIONARIO:").Append(NmFuncionario)
                sb.AppendLine("")
                ' As in the 43 branch, the date goes through DateTime.ToString under pt-BR and
                ' includes the time.
                sb.Append("DATA:").Append(DtData)
                sb.AppendLine("")
                sb.Append("SEQUENCIA:").Append(NoSequencial)
                sb.AppendLine("")
                ' The table is identical in both widths, so its column sizes do not follow the
                ' chosen printer width.
                sb.AppendLine("|---|------|------|-----|---------|------------|")
                sb.AppendLine("|BCO|CH INI|CH FIM|QUANT| VALOR CH| VALOR TOTAL|")
                sb.AppendLine("|---|------|------|-----|---------|------------|")
                ' Same cell rules as the 43 branch. A value longer than its column is cut on the
                ' right, so 1234567.8 formatted as 1.234.567,80 keeps only its first nine
                ' characters in the unit-value cell.
                sb.Append("|" & StringTamanhoFixo(CdBanco.ToString, 3) & "|").
                    Append(StringTamanhoFixo(NoChequeInicial.ToString, 6) & "|").
                    Append(StringTamanhoFixo(NoChequeFinal.ToString, 6) & "|").
                    Append(StringTamanhoFixo(QtCheque.ToString, 5) & "|").
                    Append(StringTamanhoFixo(Format(VlSuprimento, "###,#00.00"), 9) & "|").
                    Append(StringTamanhoFixo(Format(VlSuprimento * QtCheque, "###,#00.00"), 12) & "|")
                ' This ends the data row before the trailer that depends on the model.
                sb.AppendLine("")
                ' Model 1 adds the two tag lines and model 7 adds two empty lines. Other models
                ' end right after the row.
                If NoModeloImpressora = 1 Then
                    sb.AppendLine("<sl>3</sl> ")
                    sb.AppendLine("<gui></gui>")
                ElseIf NoModeloImpressora = 7 Then
                    sb.AppendLine("")
                    sb.AppendLine("")
                End If
            End If

            ' Returns the slip. The table values are not validated, so a zero count simply prints
            ' a zero total.
            Return sb.ToString()

        End Function


        '----------------------------------------------------------------------------------------
        ''' <summary>
        ''' FUNCAO PARA RETORNA STRING COM ESPACOS BRANCOS A PARTIR DO TAMANHO INFORMADO, 
        ''' DE FORMA FIXA, CASO O VALOR INFORMADO NAO POSSUA A MESMA QUANTIDADE DE POSICOES 
        ''' O VALOR INFORMADO SERA RETORNADO NO MESMO TAMANHO INFORMADO... 
        ''' </summary>
        Public Shared Function StringTamanhoFixo(Value As String, intTamanho As Integer) As String

            ' Returns Value left-aligned in a field of exactly intTamanho characters. With size 6,
            ' ABC becomes ABC followed by three spaces, and ABCDEFGH becomes ABCDEF.
            Dim strString As String = ""

            ' Nothing and the empty string are treated alike, and both give a field made entirely
            ' of spaces.
            If String.IsNullOrEmpty(Value) Then
                strString = Space(intTamanho)
            Else
                ' Only a value strictly longer than the size is cut. A value whose length equals
                ' the size falls to the Else branch, where Space(0) adds nothing.
                If Len(Value) > intTamanho Then
                    strString = Left(Value, intTamanho)
                Else
                    ' In this branch Left never cuts, because Len(Value) is at most intTamanho, so
                    ' the right-hand spaces make up the difference. A negative intTamanho would
                    ' make Space or Left raise an ArgumentException.
                    strString = Left(Value, intTamanho) & Space(intTamanho - Len(Value))
                End If
            End If

            ' The result's length equals intTamanho for any size zero or above, which is what
            ' keeps the cheque-table columns under their headers.
            Return strString

        End Function

        ''' <summary>
        ''' FUNCAO GERAL PARA FORMATACAO DE MENSAGEM PARA IMPRESSAO 
        ''' POSSUI COLUNAS PARTICULARES PASSADAS POR PARAMETRO PARA RECEBER 
        ''' DADOS DOS BANCOS ESPECIFICOS 
        ''' DO MODELO DE CUPOM PODE SER 43 OU 48 COLUNAS DIRETO DA TABELA 
        ''' APLICACAO...   RDO-AGIL E RDO-WEB
        ''' </summary>
        Public Shared Function MensagemDescontinuidadeEncerranteBico(NoModeloImpressora As Integer,
                                                                     CdBomba As Integer,
                                                                     CdBico As String,
                                                                     DtDescontinuidadeEncerranteBico As DateTime,
                                                                     DsMotivo As String,
                                                                     DsJustificativa As String,
                                                                     DsMedidaAdotadaParaCorrecao As String,
                                                                     NoEncerranteAntesDescontinuidade As Decimal,
                                                                     NoEncerranteAposDescontinuidade As Decimal,
                                                                     NmPessoa As String,
                                                                     CdCgcCpf As String,
                                                                     CdIEstRg As String,
                                                                     DsTelefone As String,
                                                                     NmEmail As String,
                                                                     NmLogradouro As String,
                                                                     NmCidade As String) As String
            ' Builds the encerrante discontinuity slip. It writes pump and nozzle numbers, the
            ' date and time of the occurrence, its reason, justification and corrective measure,
            ' and then a coded line with the nozzle and the readings before and after. After the
            ' header, the lines are appended raw with no width control, so long texts stay on one
            ' line of the returned string.
            Dim sb As New StringBuilder

            'Força o CultureInfo para pt-BR
            Dim Cultura = Globalization.CultureInfo.GetCultureInfo("pt-BR")
            System.Globalization.CultureInfo.DefaultThreadCurrentCulture = Cultura
            System.Globalization.CultureInfo.DefaultThreadCurrentUICulture = Cultura
            ' The decimal comma in the readings and the date separator come from this pt-BR
            ' culture.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("pt-BR", False)

            ' Model 5 selects the 43-wide header. The body is the same in both branches apart from
            ' how the last line is closed.
            If NoModeloImpressora = 5 Then
                sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmPessoa, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdCgcCpf, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdIEstRg, 43, " ", ContentAlignment.MiddleCenter))
                If DsTelefone IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(DsTelefone, 43, " ", ContentAlignment.MiddleCenter))
                If NmEmail IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(NmEmail, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmLogradouro, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmCidade, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                ' The title and underline are literals, so their spacing is exactly what is
                ' written.
                sb.AppendLine("          DESCONTINUIDADE DE ENCERRANTES           ")
                sb.AppendLine("         ================================          ")
                ' CdBomba is boxed by Append and printed as plain digits.
                sb.Append("Numero da Bomba:").Append(CdBomba)
                sb.AppendLine("")
                ' CdBico is a String and is appended as given. A Nothing value appends nothing
                ' here.
                sb.Append("Numero do Bico:").Append(CdBico)
                sb.AppendLine("")
                ' The dd/MM/yyyy pattern fixes the day-month-year order, and the slash takes the
                ' culture's date separator, which is / under pt-BR.
                sb.Append("Data da ocorrencia:").Append(Format(DtDescontinuidadeEncerranteBico, "dd/MM/yyyy"))
                sb.AppendLine("")

                ' HH gives a 24-hour clock, so an occurrence at half past two in the afternoon
                ' prints as 14:30:00.
                sb.Append("Hora da ocorrencia:").Append(Format(DtDescontinuidadeEncerranteBico, "HH:mm:ss"))
                sb.AppendLine("")
                ' The reason, justification and measure texts follow their labels directly, with
                ' no space and no wrapping.
                sb.Append("Motivo da Ocorrencia:").Append(DsMotivo)
                sb.AppendLine("")

                sb.Append("Justificativa da Ocorrencia:").Append(DsJustificativa)
                sb.AppendLine("")
                sb.Append("Medida Adotada para correcao da Ocorrencia:").Append(DsMedidaAdotadaParaCorrecao)
                sb.AppendLine("")
                ' The coded line starts with #DE: B: and the nozzle code. ToArray turns CdBico
                ' into a Char array, and Visual Basic widens that array back to the same text when
                ' it is joined with & to the trailing space. Because ToArray is called on CdBico,
                ' a Nothing value raises an exception at this point.
                sb.Append("#DE: B: ").Append(CdBico.ToArray & " ")
                ' The format 0000000.000 zero-pads to at least seven integer digits and three
                ' decimals, with the pt-BR decimal comma. A reading of 1234.5 prints as EI:
                ' 0001234,500 followed by a space.
                sb.Append("EI: " & Format(NoEncerranteAntesDescontinuidade, "0000000.000").ToArray & " ")
                ' The after-reading uses the same pattern, so EI and EF line up when both have no
                ' more than seven integer digits.
                sb.Append("EF: " & Format(NoEncerranteAposDescontinuidade, "0000000.000").ToArray & " ")
                ' In this branch the coded line is closed with a line break, and four feed lines
                ' follow it.
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")

            Else
                ' The 48 branch differs only in the header width and in how the final line is
                ' ended.
                sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmPessoa, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdCgcCpf, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdIEstRg, 48, " ", ContentAlignment.MiddleCenter))
                If DsTelefone IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(DsTelefone, 48, " ", ContentAlignment.MiddleCenter))
                If NmEmail IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(NmEmail, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmLogradouro, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmCidade, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                ' The title literal is padded for the wider slip.
                sb.AppendLine("            DESCONTINUIDADE DE ENCERRANTES              ")
                sb.AppendLine("           ================================             ")
                sb.Append("Numero da Bomba:").Append(CdBomba)
                sb.AppendLine("")
                sb.Append("Numero do Bico:").Append(CdBico)
                sb.AppendLine("")
                sb.Append("Data da ocorrencia:").Append(Format(DtDescontinuidadeEncerranteBico, "dd/MM/yyyy"))
                sb.AppendLine("")

                sb.Append("Hora da ocorrencia:").Append(Format(DtDescontinuidadeEncerranteBico, "HH:mm:ss"))
                sb.AppendLine("")
                sb.Append("Motivo da Ocorrencia:").Append(DsMotivo)
                sb.AppendLine("")

                sb.Append("Justificativa da Ocorrencia:").Append(DsJustificativa)
                sb.AppendLine("")
                sb.Append("Medida Adotada para correcao da Ocorrencia:").Append(DsMedidaAdotadaParaCorrecao)
                sb.AppendLine("")
                ' The coded line is built the same way as in the 43 branch, including the Char
                ' array round trip on CdBico.
                sb.Append("#DE: B: ").Append(CdBico.ToArray & " ")
                sb.Append("EI: " & Format(NoEncerranteAntesDescontinuidade, "0000000.000").ToArray & " ")
                ' No line break follows EF here. For model 1 the first tag therefore lands on the
                ' same line as the readings, and for other models the returned string ends without
                ' a final line break.
                sb.Append("EF: " & Format(NoEncerranteAposDescontinuidade, "0000000.000").ToArray & " ")
                ' Model 1 adds the two tag lines and model 7 adds two empty lines. Other models
                ' add nothing.
                If NoModeloImpressora = 1 Then
                    sb.AppendLine("<sl>3</sl> ")
                    sb.AppendLine("<gui></gui>")
                ElseIf NoModeloImpressora = 7 Then
                    sb.AppendLine("")
                    sb.AppendLine("")
                End If
            End If

            ' Returns the slip text.
            Return sb.ToString()

        End Function
        ''' <summary>
        ''' 2013-05-17
        ''' FUNCAO GERAL PARA FORMATACAO DE MENSAGEM PARA IMPRESSAO 
        ''' POSSUI COLUNAS PARTICULARES PASSADAS POR PARAMETRO PARA RECEBER 
        ''' DADOS DOS BANCOS ESPECIFICOS 
        ''' DO MODELO DE CUPOM PODE SER 43 OU 48 COLUNAS DIRETO DA TABELA 
        ''' APLICACAO...   RDO-AGIL E RDO-WEB
        ''' </summary>
        Public Shared Function MensagemTransferirChequeTroco(NoModeloImpressora As Integer,
                                                      NmPessoaAnterior As String,
                                                      NmPessoaAtual As String,
                                                      CdBanco As Integer,
                                                      NoChequeInicial As Integer,
                                                      NoChequeFinal As Integer,
                                                      QtCheque As Integer,
                                                      VlCheque As Decimal,
                                                      QtTotalCheques As Integer,
                                                      VlTotalCheques As Decimal,
                                                      NmPessoa As String,
                                                      CdCgcCpf As String,
                                                      CdIEstRg As String,
                                                      DsTelefone As String,
                                                      NmEmail As String,
                                                      NmLogradouro As String,
                                                      NmCidade As String) As String

            ' Builds the change-cheque transfer slip. It writes the previous and current holder
            ' names, then one table row for the batch moved and a TOTAL row with the overall count
            ' and amount. The data cells use PadLeft instead of StringTamanhoFixo, so they are
            ' right-aligned and never cut.
            Dim sb As New StringBuilder

            'Força o CultureInfo para pt-BR
            Dim Cultura = Globalization.CultureInfo.GetCultureInfo("pt-BR")
            System.Globalization.CultureInfo.DefaultThreadCurrentCulture = Cultura
            System.Globalization.CultureInfo.DefaultThreadCurrentUICulture = Cultura
            ' The amounts formatted below take their dot and comma separators from this pt-BR
            ' culture.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("pt-BR", False)
            ' Declared outside the branches and assigned in each of them. They hold the unit value
            ' and the batch total as text that is already formatted.
            Dim VlTransfCH As String
            Dim VlTransfTotal As String
            ' Model 5 selects the 43-wide header. The table text is the same in both branches.
            If NoModeloImpressora = 5 Then
                sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmPessoa, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdCgcCpf, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdIEstRg, 43, " ", ContentAlignment.MiddleCenter))
                If DsTelefone IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(DsTelefone, 43, " ", ContentAlignment.MiddleCenter))
                If NmEmail IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(NmEmail, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmLogradouro, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmCidade, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")

                ' The format ###,##0.00 keeps at least one integer digit, so 50 becomes 50,00 and
                ' 1234.5 becomes 1.234,50.
                VlTransfCH = Format(VlCheque, "###,##0.00")
                ' The batch total is QtCheque times VlCheque. An Integer times a Decimal gives a
                ' Decimal, so 10 cheques of 50 give 500,00.
                VlTransfTotal = Format(QtCheque * VlCheque, "#,###,##0.00")

                ' The title and the dash line under it are literals, not passed to the width
                ' helper.
                sb.AppendLine("          TRANSFERENCIA DE CHEQUE TROCO         ")
                sb.AppendLine("          -----------------------------         ")
                ' DE..: and PARA: are followed directly by the previous and current holder names.
                ' A Nothing name appends nothing.
                sb.Append("DE..:").Append(NmPessoaAnterior)
                sb.AppendLine("")
                sb.Append("PARA:").Append(NmPessoaAtual)
                sb.AppendLine("")
                ' The header's column widths 3, 6, 6, 5, 9 and 12 are matched by the PadLeft sizes
                ' on the data row.
                sb.AppendLine("|---|------|------|-----|---------|------------|")
                sb.AppendLine("|BCO|CH INI|CH FIM|QUANT| VALOR CH| VALOR TOTAL|")
                sb.AppendLine("|---|------|------|-----|---------|------------|")
                ' PadLeft with the fill character 0 right-aligns the integer cells and fills them
                ' with zeros. Bank 1 gives 001, cheque 123 gives 000123, and a count of 7 gives
                ' 00007. PadLeft never shortens text, so a number wider than its cell pushes the
                ' rest of the row to the right.
                sb.Append("|" & CdBanco.ToString.PadLeft(3, "0")).
                    Append("|" & NoChequeInicial.ToString.PadLeft(6, "0")).
                    Append("|" & NoChequeFinal.ToString.PadLeft(6, "0")).
                    Append("|" & QtCheque.ToString.PadLeft(5, "0")).
                    Append("|" & VlTransfCH.PadLeft(CInt("9"), CType(" ", Char))).
                    Append("|" & VlTransfTotal.PadLeft(12, CType(" ", Char))).
                    Append("|")
                ' The amount cells above are padded with spaces on the left to 9 and 12, and CInt
                ' of the string 9 yields 9. So 50 and 500 show as four spaces plus 50,00 and six
                ' spaces plus 500,00. The closing pipe ends the row, and this AppendLine breaks
                ' the line.
                sb.AppendLine("")
                ' A separator line sits between the batch row and the overall TOTAL row.
                sb.AppendLine("|---|------|------|-----|---------|------------|")
                ' "|TOTAL     |" spans the BCO and CH INI columns (3 + 1 + 6 = 10 characters),
                ' which keeps the quantity and amount under their headers. The quantity comes from
                ' QtTotalCheques. The amount is the overall total from VlTotalCheques.
                sb.Append("|TOTAL     |      |" & QtTotalCheques.ToString.PadLeft(5, "0") & "|         |" & Format(VlTotalCheques, "#,###,##0.00").PadLeft(12, CType(" ", Char)) & "|")
                ' The AppendLine calls from here end the TOTAL row and add three empty feed lines.
                ' The 43 branch has no model trailer.
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")

            Else
                ' The 48 branch repeats the same calculations and table with a wider header.
                sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmPessoa, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdCgcCpf, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdIEstRg, 48, " ", ContentAlignment.MiddleCenter))
                If DsTelefone IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(DsTelefone, 48, " ", ContentAlignment.MiddleCenter))
                If NmEmail IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(NmEmail, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmLogradouro, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmCidade, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")

                ' These are computed exactly as in the 43 branch: the unit value alone, and the
                ' count times the unit value.
                VlTransfCH = Format(VlCheque, "###,##0.00")
                VlTransfTotal = Format(QtCheque * VlCheque, "#,###,##0.00")

                ' The title literal here has more padding for the wider slip.
                sb.AppendLine("            TRANSFERENCIA DE CHEQUE TROCO            ")
                sb.AppendLine("            -----------------------------            ")
                sb.Append("DE..:").Append(NmPessoaAnterior)
                sb.AppendLine("")
                sb.Append("PARA:").Append(NmPessoaAtual)
                sb.AppendLine("")
                sb.AppendLine("|---|------|------|-----|---------|------------|")
                sb.AppendLine("|BCO|CH INI|CH FIM|QUANT| VALOR CH| VALOR TOTAL|")
                sb.AppendLine("|---|------|------|-----|---------|------------|")
                ' The zero-padded integer cells work as in the 43 branch. A cheque number of
                ' 1234567 exceeds six digits and widens the row.
                sb.Append("|" & CdBanco.ToString.PadLeft(3, "0")).
                    Append("|" & NoChequeInicial.ToString.PadLeft(6, "0")).
                    Append("|" & NoChequeFinal.ToString.PadLeft(6, "0")).
                    Append("|" & QtCheque.ToString.PadLeft(5, "0")).
                    Append("|" & VlTransfCH.PadLeft(CInt("9"), CType(" ", Char))).
                    Append("|" & VlTransfTotal.PadLeft(12, CType(" ", Char))).
                    Append("|")
                ' This ends the batch row before the separator and the TOTAL row.
                sb.AppendLine("")
                sb.AppendLine("|---|------|------|-----|---------|------------|")
                ' This is the same TOTAL row as in the 43 branch, but no line break follows it
                ' before the trailer. For model 1 the first tag is appended on the TOTAL line, and
                ' for other models the string ends without a final break.
                sb.Append("|TOTAL     |      |" & QtTotalCheques.ToString.PadLeft(5, "0") & "|         |" & Format(VlTotalCheques, "#,###,##0.00").PadLeft(12, CType(" ", Char)) & "|")
                ' Model 1 adds the two tag lines and model 7 adds two empty lines. Other models
                ' add nothing after the TOTAL row.
                If NoModeloImpressora = 1 Then
                    sb.AppendLine("<sl>3</sl> ")
                    sb.AppendLine("<gui></gui>")
                ElseIf NoModeloImpressora = 7 Then
                    sb.AppendLine("")
                    sb.AppendLine("")
                End If
            End If
            ' Returns the slip. The TOTAL figures come straight from the arguments and are not
            ' recomputed from the batch row.
            Return sb.ToString()

        End Function


        ''' <summary>
        ''' FUNCAO GERAL PARA FORMATACAO DE MENSAGEM PARA IMPRESSAO 
        ''' POSSUI COLUNAS PARTICULARES PASSADAS POR PARAMETRO PARA RECEBER 
        ''' DADOS DOS BANCOS ESPECIFICOS 
        ''' DO MODELO DE CUPOM PODE SER 43 OU 48 COLUNAS DIRETO DA TABELA 
        ''' APLICACAO...   RDO-AGIL E RDO-WEB
        ''' </summary>
        Public Shared Function MensagemResgateDePontoPorPlaca(NoModeloImpressora As Integer,
                                                      CdVeiculo As String,
                                                      NmBrinde As String,
                                                      QtBrindeFidelidade As Integer,
                                                      QtPonto As Integer,
                                                      QtSaldo As Integer,
                                                      NmPessoa As String,
                                                      DtAbertura As DateTime,
                                                      NoSequencial As Integer,
                                                      NmPessoaEmpresa As String,
                                                      CdCgcCpf As String,
                                                      CdIEstRg As String,
                                                      DsTelefone As String,
                                                      NmEmail As String,
                                                      NmLogradouro As String,
                                                      NmCidade As String) As String

            ' Builds a prize redemption slip for a plate. It writes the plate, prize, quantity,
            ' points used and balance, then the operator, cash date and sequence, and ends with a
            ' rule and the operator's name right-aligned under it. In this function
            ' NmPessoaEmpresa fills the company header and NmPessoa is the operator, whereas the
            ' other functions use NmPessoa for the header.
            Dim sb As New StringBuilder

            'Força o CultureInfo para pt-BR
            Dim Cultura = Globalization.CultureInfo.GetCultureInfo("pt-BR")
            System.Globalization.CultureInfo.DefaultThreadCurrentCulture = Cultura
            System.Globalization.CultureInfo.DefaultThreadCurrentUICulture = Cultura
            ' The two-decimal formatting of the point counts below depends on this culture.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("pt-BR", False)

            ' Model 5 takes the 43-wide header. The body lines are raw Append calls in both
            ' branches.
            If NoModeloImpressora = 5 Then
                sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                ' The header uses NmPessoaEmpresa, and NmPessoa is kept for the GERADO CAIXA line
                ' and the signature.
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmPessoaEmpresa, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdCgcCpf, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdIEstRg, 43, " ", ContentAlignment.MiddleCenter))
                If DsTelefone IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(DsTelefone, 43, " ", ContentAlignment.MiddleCenter))
                If NmEmail IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(NmEmail, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmLogradouro, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmCidade, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                ' The title literal is appended as written, with its surrounding spaces.
                sb.AppendLine("                   RESGATE DE PREMIO                 ")
                sb.AppendLine("                   =================                 ")
                ' Plate and prize names follow their labels as given, untrimmed.
                sb.Append("PLACA........: ").Append(CdVeiculo)
                sb.AppendLine("")
                sb.Append("PREMIO.......: ").Append(NmBrinde)
                sb.AppendLine("")
                ' Integer quantities still go through ###,###,##0.00, so they print with two
                ' decimals. A quantity of 3 gives 3,00, and 1500 points give 1.500,00.
                sb.Append("QUANTIDADE...: ").Append(Format(QtBrindeFidelidade, "###,###,##0.00"))
                sb.AppendLine("")
                sb.Append("PONTOS UTILIZ: ").Append(Format(QtPonto, "###,###,##0.00"))
                sb.AppendLine("")
                ' The balance is formatted the same way. A negative balance would print with a
                ' leading minus sign.
                sb.Append("SALDO........: ").Append(Format(QtSaldo, "###,###,##0.00"))
                sb.AppendLine("")
                sb.Append("GERADO CAIXA.: ").Append(NmPessoa)
                sb.AppendLine("")
                ' Only the day, month and year of the cash opening are printed, with the pt-BR
                ' slash separator.
                sb.Append("DATA CAIXA...: ").Append(Format(DtAbertura, "dd/MM/yyyy"))
                sb.AppendLine("")
                sb.Append("SEQ. CAIXA...: ").Append(NoSequencial)
                sb.AppendLine("")
                ' This rule is a literal of dashes that the signature name sits under.
                sb.AppendLine("-------------------------------------------")
                ' PadLeft(40) right-aligns the operator name so it ends at column 40. A longer
                ' name is left as it is. NmPessoa must not be Nothing, because PadLeft is called
                ' on it.
                sb.Append(NmPessoa.PadLeft(40, " "))
                ' Four AppendLine calls end the name line and leave three blank lines for feed.
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                If NoModeloImpressora = 1 Then
                    sb.AppendLine("<sl>4</sl> ")
                    sb.AppendLine("<gui></gui>")
                ElseIf NoModeloImpressora = 7 Then
                    sb.AppendLine("")
                    sb.AppendLine("")
                End If
            Else
                ' The 48 branch uses NmPessoaEmpresa for the header as well.
                sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmPessoaEmpresa, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdCgcCpf, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdIEstRg, 48, " ", ContentAlignment.MiddleCenter))
                If DsTelefone IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(DsTelefone, 48, " ", ContentAlignment.MiddleCenter))
                If NmEmail IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(NmEmail, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmLogradouro, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmCidade, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                ' The title and underline literals are the same as in the 43 branch.
                sb.AppendLine("                   RESGATE DE PREMIO                 ")
                sb.AppendLine("                   =================                 ")
                sb.Append("PLACA........: ").Append(CdVeiculo)
                sb.AppendLine("")
                sb.Append("PREMIO.......: ").Append(NmBrinde)
                sb.AppendLine("")
                ' The same two-decimal format as the 43 branch: 1 gives 1,00.
                sb.Append("QUANTIDADE...: ").Append(Format(QtBrindeFidelidade, "###,###,##0.00"))
                sb.AppendLine("")
                sb.Append("PONTOS UTILIZ: ").Append(Format(QtPonto, "###,###,##0.00"))
                sb.AppendLine("")
                sb.Append("SALDO........: ").Append(Format(QtSaldo, "###,###,##0.00"))
                sb.AppendLine("")
                sb.Append("GERADO CAIXA.: ").Append(NmPessoa)
                sb.AppendLine("")
                sb.Append("DATA CAIXA...: ").Append(Format(DtAbertura, "dd/MM/yyyy"))
                sb.AppendLine("")
                ' The sequence number is boxed and appended as plain digits.
                sb.Append("SEQ. CAIXA...: ").Append(NoSequencial)
                ' Here the sequence line is closed by AppendLine of a tag string, so <sl>1</sl>
                ' ends up at the end of the SEQ. CAIXA line for every model in this branch.
                sb.AppendLine("<sl>1</sl> ")
                ' This rule literal has three spaces on each side, unlike the 43 branch.
                sb.AppendLine("   ---------------------------------------------   ")
                ' The name is appended with no line break. For model 1 the next tag follows it on
                ' the same line, and for other models the string ends on this name.
                sb.Append(NmPessoa.PadLeft(40, " "))
                ' Model 1 adds a tag line carrying 4, where most other slips use 3, plus the
                ' second tag line. Model 7 adds two empty lines.
                If NoModeloImpressora = 1 Then
                    sb.AppendLine("<sl>4</sl> ")
                    sb.AppendLine("<gui></gui>")
                ElseIf NoModeloImpressora = 7 Then
                    sb.AppendLine("")
                    sb.AppendLine("")
                End If
            End If

            ' Returns the slip text.
            Return sb.ToString()

        End Function

        '----------------------------------------------------------------------------------------
        ''' <summary>
        ''' IMPRESSÃO RESUMO CAIXA 
        ''' </summary>
        Public Shared Function ImprimirResumoCaixaDarumaDR800(NmFantasia As String,
                                                      NmPessoa As String,
                                                      DtAbertura As DateTime,
                                                      NoSequencial As Integer,
                                                      ResumoDeCaixaTipoVOList As List(Of ResumoDeCaixaTipoVO),
                                                      IcFechamentoDeCaixa As Boolean,
                                                      IcDetalharSuprimentos As Boolean)
            ' Builds the cash summary at a fixed width of 49, with no printer-model argument. It
            ' writes a title, then company, employee, date and sequence, then the VO list broken
            ' into groups by CdGrupo and NmGrupo. Each group has a header, a row of column labels,
            ' its item rows and a subtotal of Valor3, and the last group's subtotal is printed
            ' after the loop. Rows of one group must be adjacent to be totalled together: a group
            ' that reappears later gets a second header and a second subtotal.
            Dim sb As New StringBuilder

            'Força o CultureInfo para pt-BR
            Dim Cultura = Globalization.CultureInfo.GetCultureInfo("pt-BR")
            System.Globalization.CultureInfo.DefaultThreadCurrentCulture = Cultura
            System.Globalization.CultureInfo.DefaultThreadCurrentUICulture = Cultura
            ' Dates, the decimal comma and the group separators in every amount of the report come
            ' from this culture.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("pt-BR", False)

            ' IcFechamentoDeCaixa only chooses the title. The rest of the report is identical for
            ' a closing report and a partial one.
            If IcFechamentoDeCaixa Then
                sb.AppendLine(Texto.FixaTamanhoVariavel("FECHAMENTO DE CAIXA", 49, " ", ContentAlignment.MiddleCenter))
            Else
                sb.AppendLine(Texto.FixaTamanhoVariavel("RELATORIO PARCIAL DE CAIXA", 49, " ", ContentAlignment.MiddleCenter))
            End If
            ' Mid(Trim(...),1,36) keeps at most 36 characters of the trimmed name before the label
            ' is prefixed. These four lines use Append, so no line break separates them in the
            ' returned string.
            sb.Append(Texto.FixaTamanhoVariavel("Empresa:" & Mid(Trim(NmFantasia), 1, 36), 49, " ", ContentAlignment.MiddleCenter))
            sb.Append(Texto.FixaTamanhoVariavel("FUNCIONARIO:" & Mid(Trim(NmPessoa), 1, 36), 49, " ", ContentAlignment.MiddleCenter))
            ' The opening date is printed as dd/MM/yyyy with the pt-BR separator.
            sb.Append(Texto.FixaTamanhoVariavel("DATA:" & Format(DtAbertura, "dd/MM/yyyy"), 49, " ", ContentAlignment.MiddleCenter))
            sb.Append(Texto.FixaTamanhoVariavel("SEQUENCIA:" & CStr(NoSequencial), 49, " ", ContentAlignment.MiddleCenter))

            ' linha stays empty throughout. PadLeft on it simply yields n copies of the fill
            ' character, and this is used for the rules and spacer lines.
            Dim linha As String = ""
            ' This is the control-break state: the code and name of the current group, and, in
            ' CdGrupoAux, the code of the group just closed. CdGrupoAux decides whether a subtotal
            ' is printed.
            Dim CdGrupoAnterior As String = ""
            Dim NmGrupoAnterior As String = ""
            Dim CdGrupoAux As String = ""

            ' Holds the running sum of Valor3 for the current group. It starts at the Decimal
            ' default of 0 and is reset each time a new group header is written.
            Dim VlSubTotal As Decimal
            For Each ResumoDeCaixaTipoVO As ResumoDeCaixaTipoVO In ResumoDeCaixaTipoVOList
                ' A new group starts when either the code or the name differs from the previous
                ' row. The first row always starts one unless its code and name both convert to
                ' empty text.
                If CdGrupoAnterior <> ResumoDeCaixaTipoVO.CdGrupo.ToString OrElse NmGrupoAnterior <> ResumoDeCaixaTipoVO.NmGrupo.ToString Then
                    CdGrupoAux = CdGrupoAnterior
                    CdGrupoAnterior = ResumoDeCaixaTipoVO.CdGrupo
                    NmGrupoAnterior = ResumoDeCaixaTipoVO.NmGrupo
                    ' CdGrupoAux is empty only for the first group, so no subtotal is printed
                    ' before the first header. For rows A 10, A 5 and B 7, the report prints A's
                    ' header and rows, then TOTAL 15,00 before B's header, and TOTAL 7,00 after
                    ' the loop.
                    If CdGrupoAux <> "" Then
                        sb.Append(linha.PadLeft(48, CType("-", Char)))
                        ' TOTAL is followed by the subtotal right-aligned in a field of width 43,
                        ' formatted as ###,###,###,##0.00. Under pt-BR that gives 15,00 or
                        ' 1.234.567,89.
                        sb.Append("TOTAL" & Texto.FixaTamanhoVariavel(Format(VlSubTotal, "###,###,###,##0.00"), 43, " ", ContentAlignment.MiddleRight))
                        sb.Append(linha.PadLeft(48, CType("-", Char)))
                    End If

                    ' A line of 49 spaces and a line break separate the previous block from the
                    ' next group's name.
                    sb.AppendLine(linha.PadLeft(49, CType(" ", Char)))
                    ' The group name is centred at width 49.
                    sb.Append(Texto.FixaTamanhoVariavel(ResumoDeCaixaTipoVO.NmGrupo, 49, " ", ContentAlignment.MiddleCenter))

                    sb.Append(linha.PadLeft(47, CType("-", Char)))
                    ' The four column labels take 18, 9, 9 and 9 characters with a single space
                    ' between them, 48 in all, matching the item rows below.
                    sb.Append(Texto.FixaTamanhoVariavel(ResumoDeCaixaTipoVO.Label1, 18, " ", ContentAlignment.MiddleLeft) & " " &
                              Texto.FixaTamanhoVariavel(ResumoDeCaixaTipoVO.Label2, 9, " ", ContentAlignment.MiddleCenter) & " " &
                              Texto.FixaTamanhoVariavel(ResumoDeCaixaTipoVO.Label3, 9, " ", ContentAlignment.MiddleCenter) & " " &
                              Texto.FixaTamanhoVariavel(ResumoDeCaixaTipoVO.Label4, 9, " ", ContentAlignment.MiddleRight))
                    sb.AppendLine(linha.PadLeft(47, CType("-", Char)))
                    ' The subtotal is reset only after the previous group's total has been
                    ' printed, so the new group's rows start from zero.
                    VlSubTotal = 0
                End If

                ' Only a nonzero Valor3 is added, which gives the same sum as adding every value.
                If ResumoDeCaixaTipoVO.Valor3 <> 0 Then
                    VlSubTotal += ResumoDeCaixaTipoVO.Valor3
                End If

                ' Rows of the group whose code text is 8.2 use another layout: the name, the last
                ' nine characters of the name, Valor1 as a whole number, and Valor3. For a
                ' 19-character name the tail starts at character 11. For names of nine characters
                ' or fewer, Math.Max keeps the start at 1 and the whole name is used.
                If CdGrupoAnterior = "8.2" Then
                    sb.Append(Texto.FixaTamanhoVariavel(ResumoDeCaixaTipoVO.NmItem, 18, " ", ContentAlignment.MiddleLeft) & " " &
                                Texto.FixaTamanhoVariavel(Mid(ResumoDeCaixaTipoVO.NmItem, Math.Max(1, Len(ResumoDeCaixaTipoVO.NmItem) - 8), 9), 9, " ", ContentAlignment.MiddleLeft) & " " &
                                Texto.FixaTamanhoVariavel(Format(ResumoDeCaixaTipoVO.Valor1, "########0"), 9, " ", ContentAlignment.MiddleRight) & " " &
                                Texto.FixaTamanhoVariavel(Format(ResumoDeCaixaTipoVO.Valor3, "###,##0.00"), 9, " ", ContentAlignment.MiddleRight))
                Else
                    ' Other groups show Valor1 and Valor2 with three decimals and blank them when
                    ' they are zero. A zero formats as 0,000, which the Replace removes, while
                    ' 12.5 shows as 12,500. Valor3 uses ###,##0.00 at width 9 and is
                    ' right-aligned.
                    sb.Append(Texto.FixaTamanhoVariavel(ResumoDeCaixaTipoVO.NmItem, 18, " ", ContentAlignment.MiddleLeft) & " " &
                                Texto.FixaTamanhoVariavel(Format(ResumoDeCaixaTipoVO.Valor1, "####0.000").Replace("0,000", ""), 9, " ", ContentAlignment.MiddleCenter) & " " &
                                Texto.FixaTamanhoVariavel(Format(ResumoDeCaixaTipoVO.Valor2, "####0.000").Replace("0,000", ""), 9, " ", ContentAlignment.MiddleCenter) & " " &
                                Texto.FixaTamanhoVariavel(Format(ResumoDeCaixaTipoVO.Valor3, "###,##0.00"), 9, " ", ContentAlignment.MiddleRight))
                End If
            Next
            ' After the loop the last group's subtotal is printed. With an empty list no header
            ' was written, and this prints a rule and TOTAL 0,00.
            sb.AppendLine(linha.PadLeft(47, CType("-", Char)))
            sb.Append("TOTAL" & Texto.FixaTamanhoVariavel(Format(VlSubTotal, "###,###,###,##0.00"), 43, " ", ContentAlignment.MiddleRight))
            sb.Append(linha.PadLeft(47, CType("-", Char)))

            ' The two tag strings are added unconditionally, because this function does not take a
            ' printer model.
            sb.AppendLine("<sl>4</sl> ")
            sb.AppendLine("<gui></gui>")

            ' Returns the report. IcFechamentoDeCaixa is the only flag that affects the output.
            Return sb.ToString()
        End Function

        '----------------------------------------------------------------------------------------
        ''' <summary>
        ''' IMPRESSÃO RESUMO CAIXA 
        ''' </summary>
        Public Shared Function ImprimirResumoCaixaImprimirBematechMP4200(NoModeloImpressora As Integer,
                                                                 NmFantasia As String,
                                                                 NmPessoa As String,
                                                                 DtAbertura As DateTime,
                                                                 NoSequencial As Integer,
                                                                 ResumoDeCaixaTipoVOList As List(Of ResumoDeCaixaTipoVO),
                                                                 IcFechamentoDeCaixa As Boolean,
                                                                 IcDetalharSuprimentos As Boolean)
            ' Builds the same grouped cash summary as the function above, but switched by printer
            ' model. For model 5 the title block is width 43; for any other model it is width 49.
            ' In both cases the group rows use 18, 10, 10 and 9 columns. A fixed list of group
            ' names gets a 17-wide first label column, one fuel group name gets a longer rule, and
            ' no trailing tags are added.
            Dim sb As New StringBuilder

            'Força o CultureInfo para pt-BR
            Dim Cultura = Globalization.CultureInfo.GetCultureInfo("pt-BR")
            System.Globalization.CultureInfo.DefaultThreadCurrentCulture = Cultura
            System.Globalization.CultureInfo.DefaultThreadCurrentUICulture = Cultura
            ' Every Format call in both branches depends on this pt-BR culture.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("pt-BR", False)

            ' Only model 5 takes the 43-wide title block. The grouped body below has almost the
            ' same widths in both branches.
            If NoModeloImpressora = 5 Then
                If IcFechamentoDeCaixa Then
                    sb.AppendLine(Texto.FixaTamanhoVariavel("FECHAMENTO DE CAIXA", 43, " ", ContentAlignment.MiddleCenter))
                Else
                    sb.AppendLine(Texto.FixaTamanhoVariavel("RELATORIO PARCIAL DE CAIXA", 43, " ", ContentAlignment.MiddleCenter))
                End If
                ' The names are trimmed and cut to 36 characters. These header pieces use Append,
                ' with no line breaks between them.
                sb.Append(Texto.FixaTamanhoVariavel("Empresa:" & Mid(Trim(NmFantasia), 1, 36), 43, " ", ContentAlignment.MiddleCenter))
                sb.Append(Texto.FixaTamanhoVariavel("FUNCIONARIO:" & Mid(Trim(NmPessoa), 1, 36), 43, " ", ContentAlignment.MiddleCenter))
                sb.Append(Texto.FixaTamanhoVariavel("DATA:" & Format(DtAbertura, "dd/MM/yyyy"), 43, " ", ContentAlignment.MiddleCenter))
                sb.Append(Texto.FixaTamanhoVariavel("SEQUENCIA:" & CStr(NoSequencial), 43, " ", ContentAlignment.MiddleCenter))

                ' linha is only a source for runs of dashes or spaces made by PadLeft.
                Dim linha As String = ""
                Dim CdGrupoAnterior As String = ""
                Dim NmGrupoAnterior As String = ""
                Dim CdGrupoAux As String = ""

                Dim VlSubTotal As Decimal
                For Each ResumoDeCaixaTipoVO As ResumoDeCaixaTipoVO In ResumoDeCaixaTipoVOList
                    ' The break test is the same as in the fixed-width summary: a change of code
                    ' or of name starts a new group.
                    If CdGrupoAnterior <> ResumoDeCaixaTipoVO.CdGrupo.ToString OrElse NmGrupoAnterior <> ResumoDeCaixaTipoVO.NmGrupo.ToString Then
                        CdGrupoAux = CdGrupoAnterior
                        CdGrupoAnterior = ResumoDeCaixaTipoVO.CdGrupo
                        NmGrupoAnterior = ResumoDeCaixaTipoVO.NmGrupo
                        ' No subtotal is printed before the first group, because CdGrupoAux is
                        ' still empty then.
                        If CdGrupoAux <> "" Then
                            sb.Append(linha.PadLeft(50, CType("-", Char)))
                            ' In this report the subtotal amount is right-aligned at width 45
                            ' after the word TOTAL.
                            sb.Append("TOTAL" & Texto.FixaTamanhoVariavel(Format(VlSubTotal, "###,###,###,##0.00"), 45, " ", ContentAlignment.MiddleRight))
                            sb.Append(linha.PadLeft(50, CType("-", Char)))
                        End If

                        ' A spacer of 50 spaces ends with a line break before the group name.
                        sb.AppendLine(linha.PadLeft(50, CType(" ", Char)))
                        ' The group name is centred at width 51, wider than the rest of the block.
                        sb.Append(Texto.FixaTamanhoVariavel(ResumoDeCaixaTipoVO.NmGrupo, 51, " ", ContentAlignment.MiddleCenter))
                        ' This is an exact string match, accent included. Only a group named
                        ' D01-VENDAS DE COMBUSTÍVEIS gets 50 dashes under its name, and any other
                        ' group gets 43 in this branch.
                        If ResumoDeCaixaTipoVO.NmGrupo = "D01-VENDAS DE COMBUSTÍVEIS" Then
                            sb.Append(linha.PadLeft(50, CType("-", Char)))
                        Else
                            sb.Append(linha.PadLeft(43, CType("-", Char)))
                        End If
                        ' Nine exact group names get a first label column of 17 instead of 18.
                        ' Their label row is therefore 17+1+10+1+10+1+10 = 50 characters, against
                        ' 51 for the other groups.
                        If ResumoDeCaixaTipoVO.NmGrupo = "C01-RECEBIMENTOS" OrElse ResumoDeCaixaTipoVO.NmGrupo = "D03-VENDAS DE SERVIÇOS" OrElse
                            ResumoDeCaixaTipoVO.NmGrupo = "MASTER CREDITO" OrElse ResumoDeCaixaTipoVO.NmGrupo = "AMEX" OrElse ResumoDeCaixaTipoVO.NmGrupo = "D02-VENDAS DE PRODUTOS" OrElse
                           ResumoDeCaixaTipoVO.NmGrupo = "GOOD CARD" OrElse ResumoDeCaixaTipoVO.NmGrupo = "MASTER DEBITO" OrElse ResumoDeCaixaTipoVO.NmGrupo = "VISA CREDITO" OrElse
                           ResumoDeCaixaTipoVO.NmGrupo = "VISA ELECTRON" Then
                            sb.Append(Texto.FixaTamanhoVariavel(ResumoDeCaixaTipoVO.Label1, 17, " ", ContentAlignment.MiddleLeft) & " " &
                                      Texto.FixaTamanhoVariavel(ResumoDeCaixaTipoVO.Label2, 10, " ", ContentAlignment.MiddleCenter) & " " &
                                      Texto.FixaTamanhoVariavel(ResumoDeCaixaTipoVO.Label3, 10, " ", ContentAlignment.MiddleCenter) & " " &
                                      Texto.FixaTamanhoVariavel(ResumoDeCaixaTipoVO.Label4, 10, " ", ContentAlignment.MiddleRight))
                        Else
                            sb.Append(Texto.FixaTamanhoVariavel(ResumoDeCaixaTipoVO.Label1, 18, " ", ContentAlignment.MiddleLeft) & " " &
                                     Texto.FixaTamanhoVariavel(ResumoDeCaixaTipoVO.Label2, 10, " ", ContentAlignment.MiddleCenter) & " " &
                                     Texto.FixaTamanhoVariavel(ResumoDeCaixaTipoVO.Label3, 10, " ", ContentAlignment.MiddleCenter) & " " &
                                     Texto.FixaTamanhoVariavel(ResumoDeCaixaTipoVO.Label4, 10, " ", ContentAlignment.MiddleRight))
                        End If

                        ' The rule under the column labels is 50 dashes followed by a line break,
                        ' and then the subtotal is cleared.
                        sb.AppendLine(linha.PadLeft(50, CType("-", Char)))
                        VlSubTotal = 0
                    End If

                    ' Valor3 feeds the subtotal no matter which layout the row takes.
                    If ResumoDeCaixaTipoVO.Valor3 <> 0 Then
                        VlSubTotal += ResumoDeCaixaTipoVO.Valor3
                    End If

                    ' In the 8.2 layout here the tail of the name and Valor1 each get 10 columns
                    ' and Valor3 gets 9: 18+1+10+1+10+1+9 = 50 characters.
                    If CdGrupoAnterior = "8.2" Then
                        sb.Append(Texto.FixaTamanhoVariavel(ResumoDeCaixaTipoVO.NmItem, 18, " ", ContentAlignment.MiddleLeft) & " " &
                                    Texto.FixaTamanhoVariavel(Mid(ResumoDeCaixaTipoVO.NmItem, Math.Max(1, Len(ResumoDeCaixaTipoVO.NmItem) - 8), 9), 10, " ", ContentAlignment.MiddleLeft) & " " &
                                    Texto.FixaTamanhoVariavel(Format(ResumoDeCaixaTipoVO.Valor1, "########0"), 10, " ", ContentAlignment.MiddleRight) & " " &
                                    Texto.FixaTamanhoVariavel(Format(ResumoDeCaixaTipoVO.Valor3, "###,##0.00"), 9, " ", ContentAlignment.MiddleRight))
                    Else
                        ' Zero values of Valor1 and Valor2 are blanked by the Replace, as in the
                        ' other summary. The widths add up to the same 50 as the 8.2 layout.
                        sb.Append(Texto.FixaTamanhoVariavel(ResumoDeCaixaTipoVO.NmItem, 18, " ", ContentAlignment.MiddleLeft) & " " &
                                    Texto.FixaTamanhoVariavel(Format(ResumoDeCaixaTipoVO.Valor1, "####0.000").Replace("0,000", ""), 10, " ", ContentAlignment.MiddleCenter) & " " &
                                    Texto.FixaTamanhoVariavel(Format(ResumoDeCaixaTipoVO.Valor2, "####0.000").Replace("0,000", ""), 10, " ", ContentAlignment.MiddleCenter) & " " &
                                    Texto.FixaTamanhoVariavel(Format(ResumoDeCaixaTipoVO.Valor3, "###,##0.00"), 9, " ", ContentAlignment.MiddleRight))
                    End If
                Next
                ' The final subtotal closes the last group. An empty list prints only this rule
                ' and TOTAL 0,00.
                sb.AppendLine(linha.PadLeft(50, CType("-", Char)))
                sb.Append("TOTAL" & Texto.FixaTamanhoVariavel(Format(VlSubTotal, "###,###,###,##0.00"), 45, " ", ContentAlignment.MiddleRight))
                ' The closing rule has 51 dashes and no line break, and it is the last text of
                ' this branch.
                sb.Append(linha.PadLeft(51, CType("-", Char)))
            Else
                ' The Else branch covers every model other than 5, with a 49-wide title block.
                If IcFechamentoDeCaixa Then
                    sb.AppendLine(Texto.FixaTamanhoVariavel("FECHAMENTO DE CAIXA", 49, " ", ContentAlignment.MiddleCenter))
                Else
                    sb.AppendLine(Texto.FixaTamanhoVariavel("RELATORIO PARCIAL DE CAIXA", 49, " ", ContentAlignment.MiddleCenter))
                End If
                ' The header pieces are built the same way as in the 43 branch, only at width 49.
                sb.Append(Texto.FixaTamanhoVariavel("Empresa:" & Mid(Trim(NmFantasia), 1, 36), 49, " ", ContentAlignment.MiddleCenter))
                sb.Append(Texto.FixaTamanhoVariavel("FUNCIONARIO:" & Mid(Trim(NmPessoa), 1, 36), 49, " ", ContentAlignment.MiddleCenter))
                sb.Append(Texto.FixaTamanhoVariavel("DATA:" & Format(DtAbertura, "dd/MM/yyyy"), 49, " ", ContentAlignment.MiddleCenter))
                sb.Append(Texto.FixaTamanhoVariavel("SEQUENCIA:" & CStr(NoSequencial), 49, " ", ContentAlignment.MiddleCenter))

                Dim linha As String = ""
                Dim CdGrupoAnterior As String = ""
                Dim NmGrupoAnterior As String = ""
                Dim CdGrupoAux As String = ""

                Dim VlSubTotal As Decimal
                For Each ResumoDeCaixaTipoVO As ResumoDeCaixaTipoVO In ResumoDeCaixaTipoVOList
                    ' The group break logic and subtotal handling are the same as in the model-5
                    ' branch.
                    If CdGrupoAnterior <> ResumoDeCaixaTipoVO.CdGrupo.ToString OrElse NmGrupoAnterior <> ResumoDeCaixaTipoVO.NmGrupo.ToString Then
                        CdGrupoAux = CdGrupoAnterior
                        CdGrupoAnterior = ResumoDeCaixaTipoVO.CdGrupo
                        NmGrupoAnterior = ResumoDeCaixaTipoVO.NmGrupo
                        If CdGrupoAux <> "" Then
                            sb.Append(linha.PadLeft(50, CType("-", Char)))
                            sb.Append("TOTAL" & Texto.FixaTamanhoVariavel(Format(VlSubTotal, "###,###,###,##0.00"), 45, " ", ContentAlignment.MiddleRight))
                            sb.Append(linha.PadLeft(50, CType("-", Char)))
                        End If

                        sb.AppendLine(linha.PadLeft(50, CType(" ", Char)))
                        ' The group name is centred at width 51, as in the model-5 branch.
                        sb.Append(Texto.FixaTamanhoVariavel(ResumoDeCaixaTipoVO.NmGrupo, 51, " ", ContentAlignment.MiddleCenter))
                        ' The same exact-name test: the fuel group gets 50 dashes, and any other
                        ' group gets 49 here instead of 43.
                        If ResumoDeCaixaTipoVO.NmGrupo = "D01-VENDAS DE COMBUSTÍVEIS" Then
                            sb.Append(linha.PadLeft(50, CType("-", Char)))
                        Else
                            sb.Append(linha.PadLeft(49, CType("-", Char)))
                        End If
                        ' The same nine names get the 17-wide first label column here as well.
                        If ResumoDeCaixaTipoVO.NmGrupo = "C01-RECEBIMENTOS" OrElse ResumoDeCaixaTipoVO.NmGrupo = "D03-VENDAS DE SERVIÇOS" OrElse
                            ResumoDeCaixaTipoVO.NmGrupo = "MASTER CREDITO" OrElse ResumoDeCaixaTipoVO.NmGrupo = "AMEX" OrElse ResumoDeCaixaTipoVO.NmGrupo = "D02-VENDAS DE PRODUTOS" OrElse
                           ResumoDeCaixaTipoVO.NmGrupo = "GOOD CARD" OrElse ResumoDeCaixaTipoVO.NmGrupo = "MASTER DEBITO" OrElse ResumoDeCaixaTipoVO.NmGrupo = "VISA CREDITO" OrElse
                           ResumoDeCaixaTipoVO.NmGrupo = "VISA ELECTRON" Then
                            sb.Append(Texto.FixaTamanhoVariavel(ResumoDeCaixaTipoVO.Label1, 17, " ", ContentAlignment.MiddleLeft) & " " &
                                      Texto.FixaTamanhoVariavel(ResumoDeCaixaTipoVO.Label2, 10, " ", ContentAlignment.MiddleCenter) & " " &
                                      Texto.FixaTamanhoVariavel(ResumoDeCaixaTipoVO.Label3, 10, " ", ContentAlignment.MiddleCenter) & " " &
                                      Texto.FixaTamanhoVariavel(ResumoDeCaixaTipoVO.Label4, 10, " ", ContentAlignment.MiddleRight))
                        Else
                            sb.Append(Texto.FixaTamanhoVariavel(ResumoDeCaixaTipoVO.Label1, 18, " ", ContentAlignment.MiddleLeft) & " " &
                                     Texto.FixaTamanhoVariavel(ResumoDeCaixaTipoVO.Label2, 10, " ", ContentAlignment.MiddleCenter) & " " &
                                     Texto.FixaTamanhoVariavel(ResumoDeCaixaTipoVO.Label3, 10, " ", ContentAlignment.MiddleCenter) & " " &
                                     Texto.FixaTamanhoVariavel(ResumoDeCaixaTipoVO.Label4, 10, " ", ContentAlignment.MiddleRight))
                        End If

                        sb.AppendLine(linha.PadLeft(50, CType("-", Char)))
                        VlSubTotal = 0
                    End If

                    ' Only a nonzero Valor3 changes the subtotal, which gives the same sum as
                    ' adding every value.
                    If ResumoDeCaixaTipoVO.Valor3 <> 0 Then
                        VlSubTotal += ResumoDeCaixaTipoVO.Valor3
                    End If

                    ' The 8.2 layout and its widths are identical to the model-5 branch.
                    If CdGrupoAnterior = "8.2" Then
                        sb.Append(Texto.FixaTamanhoVariavel(ResumoDeCaixaTipoVO.NmItem, 18, " ", ContentAlignment.MiddleLeft) & " " &
                                    Texto.FixaTamanhoVariavel(Mid(ResumoDeCaixaTipoVO.NmItem, Math.Max(1, Len(ResumoDeCaixaTipoVO.NmItem) - 8), 9), 10, " ", ContentAlignment.MiddleLeft) & " " &
                                    Texto.FixaTamanhoVariavel(Format(ResumoDeCaixaTipoVO.Valor1, "########0"), 10, " ", ContentAlignment.MiddleRight) & " " &
                                    Texto.FixaTamanhoVariavel(Format(ResumoDeCaixaTipoVO.Valor3, "###,##0.00"), 9, " ", ContentAlignment.MiddleRight))
                    Else
                        sb.Append(Texto.FixaTamanhoVariavel(ResumoDeCaixaTipoVO.NmItem, 18, " ", ContentAlignment.MiddleLeft) & " " &
                                    Texto.FixaTamanhoVariavel(Format(ResumoDeCaixaTipoVO.Valor1, "####0.000").Replace("0,000", ""), 10, " ", ContentAlignment.MiddleCenter) & " " &
                                    Texto.FixaTamanhoVariavel(Format(ResumoDeCaixaTipoVO.Valor2, "####0.000").Replace("0,000", ""), 10, " ", ContentAlignment.MiddleCenter) & " " &
                                    Texto.FixaTamanhoVariavel(Format(ResumoDeCaixaTipoVO.Valor3, "###,##0.00"), 9, " ", ContentAlignment.MiddleRight))
                    End If
                Next
                ' The last group's subtotal is printed after the loop, as in the other branch.
                sb.AppendLine(linha.PadLeft(50, CType("-", Char)))
                sb.Append("TOTAL" & Texto.FixaTamanhoVariavel(Format(VlSubTotal, "###,###,###,##0.00"), 45, " ", ContentAlignment.MiddleRight))
                sb.Append(linha.PadLeft(51, CType("-", Char)))
            End If
            ' Returns the report with no trailing tags, unlike the fixed-width summary.
            Return sb.ToString()
        End Function


        ''' <summary>
        ''' FUNCAO GERAL PARA FORMATACAO DE MENSAGEM PARA IMPRESSAO 
        ''' POSSUI COLUNAS PARTICULARES PASSADAS POR PARAMETRO PARA RECEBER 
        ''' DADOS DOS BANCOS ESPECIFICOS 
        ''' DO MODELO DE CUPOM PODE SER 43 OU 48 COLUNAS DIRETO DA TABELA 
        ''' APLICACAO...   RDO-AGIL E RDO-WEB
        ''' </summary>
        Public Shared Function ImprimirAcumuloPontoFidelidadePorPlaca(NoModeloImpressora As Integer,
                                                                      CdTipoNF As Integer,
                                                                      NoNota As Integer,
                                                                      DtEmissao As DateTime,
                                                                      CdVeiculo As String,
                                                                      QtPonto As Decimal,
                                                                      QtSaldo As Decimal,
                                                                      NmCliente As String,
                                                                      NmFuncionario As String,
                                                                      NmPessoa As String,
                                                                      CdCgcCpf As String,
                                                                      CdIEstRg As String,
                                                                      DsTelefone As String,
                                                                      NmEmail As String,
                                                                      NmLogradouro As String,
                                                                      NmCidade As String) As String

            ' Builds the loyalty points accrual slip for a vehicle. It writes the plate, points
            ' earned, balance, invoice number, issue date and the operator, then a rule with the
            ' customer's name centred under it. QtPonto and QtSaldo are Decimal here, so
            ' fractional points keep their two decimals.
            Dim sb As New StringBuilder
            Dim fmt As New Drawing.StringFormat
            'Força o CultureInfo para pt-BR
            Dim Cultura = Globalization.CultureInfo.GetCultureInfo("pt-BR")
            System.Globalization.CultureInfo.DefaultThreadCurrentCulture = Cultura
            System.Globalization.CultureInfo.DefaultThreadCurrentUICulture = Cultura
            ' The pt-BR culture sets the comma used in the point values and the slash in the issue
            ' date.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("pt-BR", False)

            ' Model 5 takes the width-43 calls, and all other models use 48.
            If NoModeloImpressora = 5 Then
                sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmPessoa, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdCgcCpf, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdIEstRg, 43, " ", ContentAlignment.MiddleCenter))
                If DsTelefone IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(DsTelefone, 43, " ", ContentAlignment.MiddleCenter))
                If NmEmail IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(NmEmail, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmLogradouro, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmCidade, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                ' The title and underline go through the centring helper, unlike some slips that
                ' append them raw.
                sb.AppendLine(Texto.FixaTamanhoVariavel("PONTOS FIDELIDADE", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("=================", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                ' Trim removes the plate's leading and trailing spaces before joining. Each field
                ' here is a single AppendLine of the helper's result.
                sb.AppendLine(Texto.FixaTamanhoVariavel("VEICULO.......: " & Trim(CdVeiculo), 43, " ", ContentAlignment.MiddleLeft))
                ' Decimal points print with grouping and two decimals: 12.5 gives 12,50 and
                ' 1234567 gives 1.234.567,00.
                sb.AppendLine(Texto.FixaTamanhoVariavel("PONTOS........: " & Format(QtPonto, "###,###,##0.00"), 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("SALDO.........: " & Format(QtSaldo, "###,###,##0.00"), 43, " ", ContentAlignment.MiddleLeft))
                ' The label literal contains inner spaces before its dots, and it is printed as
                ' written.
                sb.AppendLine(Texto.FixaTamanhoVariavel("NOTA     .....: " & CStr(NoNota), 43, " ", ContentAlignment.MiddleLeft))
                ' Only the date part of DtEmissao is printed, as dd/MM/yyyy.
                sb.AppendLine(Texto.FixaTamanhoVariavel("EMISSAO.......: " & Format(DtEmissao, "dd/MM/yyyy"), 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("GERADO POR....: " & Trim(NmFuncionario), 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                ' A rule shorter than the slip width is centred above the customer name for
                ' signing.
                sb.AppendLine(Texto.FixaTamanhoVariavel("------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                ' Trim of Nothing gives an empty string, so a missing customer name yields a
                ' centred blank line.
                sb.AppendLine(Texto.FixaTamanhoVariavel(Trim(NmCliente), 43, " ", ContentAlignment.MiddleCenter))
                ' Six empty lines follow the customer name to feed paper.
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                If NoModeloImpressora = 1 Then
                    sb.AppendLine("<gui></gui>")
                End If
            Else
                ' The 48 branch uses the same fields with wider field calls.
                sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmPessoa, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdCgcCpf, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdIEstRg, 48, " ", ContentAlignment.MiddleCenter))
                If DsTelefone IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(DsTelefone, 48, " ", ContentAlignment.MiddleCenter))
                If NmEmail IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(NmEmail, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmLogradouro, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmCidade, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                sb.AppendLine(Texto.FixaTamanhoVariavel("PONTOS FIDELIDADE", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("=================", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                ' The plate is trimmed here too, and the label keeps its fixed dotted width.
                sb.AppendLine(Texto.FixaTamanhoVariavel("VEICULO.......: " & Trim(CdVeiculo), 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("PONTOS........: " & Format(QtPonto, "###,###,##0.00"), 48, " ", ContentAlignment.MiddleLeft))
                ' The balance uses the same two-decimal, grouped format as the points.
                sb.AppendLine(Texto.FixaTamanhoVariavel("SALDO.........: " & Format(QtSaldo, "###,###,##0.00"), 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("NOTA     .....: " & CStr(NoNota), 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("EMISSAO.......: " & Format(DtEmissao, "dd/MM/yyyy"), 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("GERADO POR....: " & Trim(NmFuncionario), 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                ' This rule literal is slightly longer than the 43 one, and it is centred at 48.
                sb.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(Trim(NmCliente), 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                ' Only model 1 gets the closing tag. This slip adds no tag line carrying a number
                ' and has no model-7 extra.
                If NoModeloImpressora = 1 Then
                    sb.AppendLine("<gui></gui>")
                End If
            End If

            ' Returns the accrual slip.
            Return sb.ToString()

        End Function

        '----------------------------------------------------------------------------------------
        ''' <summary>
        ''' FUNCAO GERAL PARA FORMATACAO DE MENSAGEM PARA IMPRESSAO 
        ''' POSSUI COLUNAS PARTICULARES PASSADAS POR PARAMETRO PARA RECEBER 
        ''' DADOS DOS BANCOS ESPECIFICOS 
        ''' DO MODELO DE CUPOM PODE SER 43 OU 48 COLUNAS DIRETO DA TABELA 
        ''' APLICACAO...   RDO-AGIL E RDO-WEB
        ''' </summary>
        Public Shared Function ImprimirAcumuloCashbackBeblue(NoModeloImpressora As Integer,
                                                             CdAcumuloFidelidadeAdministradora As Integer,
                                                             DsCPFCliente As String,
                                                             DtEmissao As DateTime,
                                                             NmFuncionario As String,
                                                             VlCompra As Decimal,
                                                             DtAbertura As DateTime,
                                                             NoSequencial As Integer,
                                                             NmPessoa As String,
                                                             CdCgcCpf As String,
                                                             CdIEstRg As String,
                                                             DsTelefone As String,
                                                             NmEmail As String,
                                                             NmLogradouro As String,
                                                             NmCidade As String) As String
            ' Builds a cashback accrual slip. It writes the accrual number, purchase amount, issue
            ' date, customer CPF, operator, cash date and sequence, then the operator's name
            ' centred at the foot. Every field line goes through the width helper.
            Dim sb As New StringBuilder

            'Força o CultureInfo para pt-BR
            Dim Cultura = Globalization.CultureInfo.GetCultureInfo("pt-BR")
            System.Globalization.CultureInfo.DefaultThreadCurrentCulture = Cultura
            System.Globalization.CultureInfo.DefaultThreadCurrentUICulture = Cultura
            ' The amount and the dates below are formatted under this pt-BR culture.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("pt-BR", False)

            ' Model 5 selects width 43, and any other model width 48.
            If NoModeloImpressora = 5 Then
                sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmPessoa, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdCgcCpf, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdIEstRg, 43, " ", ContentAlignment.MiddleCenter))
                If DsTelefone IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(DsTelefone, 43, " ", ContentAlignment.MiddleCenter))
                If NmEmail IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(NmEmail, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmLogradouro, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmCidade, 43, " ", ContentAlignment.MiddleCenter))
                ' This closing rule has a space at each end, unlike the opening rule of this
                ' branch.
                sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------- ", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                ' The title and its underline are centred by the helper.
                sb.AppendLine(Texto.FixaTamanhoVariavel("ACUMULO CASHBACK BEBLUE", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("=======================", 43, " ", ContentAlignment.MiddleCenter))
                ' CStr of the Integer gives plain digits with no grouping, so 12345 prints as
                ' 12345.
                sb.AppendLine(Texto.FixaTamanhoVariavel("NUMERO.......: " & CStr(CdAcumuloFidelidadeAdministradora), 43, " ", ContentAlignment.MiddleLeft))
                ' The amount has no currency symbol on this slip: 89.9 prints as 89,90 and 1500 as
                ' 1.500,00.
                sb.AppendLine(Texto.FixaTamanhoVariavel("VALOR COMPRA.: " & Format(VlCompra, "###,###,##0.00"), 43, " ", ContentAlignment.MiddleLeft))
                ' The issue date prints as dd/MM/yyyy. The label keeps its accented Ã as written.
                sb.AppendLine(Texto.FixaTamanhoVariavel("EMISSÃO......: " & Format(DtEmissao, "dd/MM/yyyy"), 43, " ", ContentAlignment.MiddleLeft))
                ' DsCPFCliente is printed exactly as passed, with no mask or formatting applied
                ' here.
                sb.AppendLine(Texto.FixaTamanhoVariavel("CPF..........: " & DsCPFCliente, 43, " ", ContentAlignment.MiddleLeft))
                ' The operator name is trimmed before joining, and the same trimmed name is
                ' centred at the foot.
                sb.AppendLine(Texto.FixaTamanhoVariavel("CAIXA........: " & Trim(NmFuncionario), 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("DATA CAIXA...: " & Format(DtAbertura, "dd/MM/yyyy"), 43, " ", ContentAlignment.MiddleLeft))
                ' The sequence is converted with CStr, so it prints as plain digits.
                sb.AppendLine(Texto.FixaTamanhoVariavel("SEQ. CAIXA...: " & CStr(NoSequencial), 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                ' The operator name at the foot has no rule above it on this slip.
                sb.AppendLine(Texto.FixaTamanhoVariavel(Trim(NmFuncionario), 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                If NoModeloImpressora = 1 Then
                    sb.AppendLine("<gui></gui>")
                End If
            Else
                ' The 48 branch repeats the fields at width 48.
                sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmPessoa, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdCgcCpf, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdIEstRg, 48, " ", ContentAlignment.MiddleCenter))
                If DsTelefone IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(DsTelefone, 48, " ", ContentAlignment.MiddleCenter))
                If NmEmail IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(NmEmail, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmLogradouro, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmCidade, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                sb.AppendLine(Texto.FixaTamanhoVariavel("ACUMULO CASHBACK BEBLUE", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("=======================", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("NUMERO.......: " & CStr(CdAcumuloFidelidadeAdministradora), 48, " ", ContentAlignment.MiddleLeft))
                ' The same unsigned two-decimal amount format as the 43 branch.
                sb.AppendLine(Texto.FixaTamanhoVariavel("VALOR COMPRA.: " & Format(VlCompra, "###,###,##0.00"), 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("EMISSÃO......: " & Format(DtEmissao, "dd/MM/yyyy"), 48, " ", ContentAlignment.MiddleLeft))
                ' The CPF is again printed as received.
                sb.AppendLine(Texto.FixaTamanhoVariavel("CPF..........: " & DsCPFCliente, 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("CAIXA........: " & Trim(NmFuncionario), 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("DATA CAIXA...: " & Format(DtAbertura, "dd/MM/yyyy"), 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("SEQ. CAIXA...: " & CStr(NoSequencial), 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                ' The operator name is centred at width 48, followed by six feed lines.
                sb.AppendLine(Texto.FixaTamanhoVariavel(Trim(NmFuncionario), 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                ' Only model 1 adds the closing tag line.
                If NoModeloImpressora = 1 Then
                    sb.AppendLine("<gui></gui>")
                End If
            End If

            ' Returns the accrual slip.
            Return sb.ToString()

        End Function

        ''' <summary>
        ''' FUNCAO GERAL PARA FORMATACAO DE MENSAGEM PARA IMPRESSAO 
        ''' POSSUI COLUNAS PARTICULARES PASSADAS POR PARAMETRO PARA RECEBER 
        ''' DADOS DOS BANCOS ESPECIFICOS 
        ''' DO MODELO DE CUPOM PODE SER 43 OU 48 COLUNAS DIRETO DA TABELA 
        ''' APLICACAO...   RDO-AGIL E RDO-WEB
        ''' </summary>
        Public Shared Function ImprimirResgateCashbackBeblue(NoModeloImpressora As Integer,
                                                             CdResgateFidelidadeAdministradora As Integer,
                                                             NoNota As Integer,
                                                             DsCPFCliente As String,
                                                             DtEmissao As DateTime,
                                                             NmFuncionario As String,
                                                             VlResgateFidelidadeAdministradora As Decimal,
                                                             DtAbertura As DateTime,
                                                             NoSequencial As Integer,
                                                             NmPessoa As String,
                                                             CdCgcCpf As String,
                                                             CdIEstRg As String,
                                                             DsTelefone As String,
                                                             NmEmail As String,
                                                             NmLogradouro As String,
                                                             NmCidade As String) As String
            ' Builds a cashback redemption slip. It writes the redemption number, invoice number,
            ' redeemed amount, issue date, customer CPF, operator, cash date and sequence, then
            ' the operator's name centred at the foot. Its layout matches the accrual slip, with
            ' the invoice line added.
            Dim sb As New StringBuilder

            'Força o CultureInfo para pt-BR
            Dim Cultura = Globalization.CultureInfo.GetCultureInfo("pt-BR")
            System.Globalization.CultureInfo.DefaultThreadCurrentCulture = Cultura
            System.Globalization.CultureInfo.DefaultThreadCurrentUICulture = Cultura
            ' The amount and dates depend on this pt-BR culture.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("pt-BR", False)
            ' Model 5 uses width 43, and any other model 48.
            If NoModeloImpressora = 5 Then
                sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmPessoa, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdCgcCpf, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdIEstRg, 43, " ", ContentAlignment.MiddleCenter))
                If DsTelefone IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(DsTelefone, 43, " ", ContentAlignment.MiddleCenter))
                If NmEmail IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(NmEmail, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmLogradouro, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmCidade, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------- ", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                sb.AppendLine(Texto.FixaTamanhoVariavel("RESGATE CASHBACK BEBLUE", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("=======================", 43, " ", ContentAlignment.MiddleCenter))
                ' Both identifiers are Integers converted with CStr, so they show plain digits.
                sb.AppendLine(Texto.FixaTamanhoVariavel("NUMERO.......: " & CStr(CdResgateFidelidadeAdministradora), 43, " ", ContentAlignment.MiddleLeft))
                ' The invoice number has its own line here, between the redemption number and the
                ' amount.
                sb.AppendLine(Texto.FixaTamanhoVariavel("NOTA.........: " & CStr(NoNota), 43, " ", ContentAlignment.MiddleLeft))
                ' The redeemed amount prints with grouping and two decimals, and without a
                ' currency sign: 25 gives 25,00.
                sb.AppendLine(Texto.FixaTamanhoVariavel("VALOR........: " & Format(VlResgateFidelidadeAdministradora, "###,###,##0.00"), 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("EMISSÃO......: " & Format(DtEmissao, "dd/MM/yyyy"), 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("CPF..........: " & DsCPFCliente, 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("CAIXA........: " & Trim(NmFuncionario), 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("DATA CAIXA...: " & Format(DtAbertura, "dd/MM/yyyy"), 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("SEQ. CAIXA...: " & CStr(NoSequencial), 43, " ", ContentAlignment.MiddleLeft))
                ' Two empty lines come before the operator's name here, one more than on the
                ' accrual slip.
                sb.AppendLine("")
                sb.AppendLine("")
                ' The trimmed operator name is centred, with no rule above it.
                sb.AppendLine(Texto.FixaTamanhoVariavel(Trim(NmFuncionario), 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                If NoModeloImpressora = 1 Then
                    sb.AppendLine("<gui></gui>")
                End If
            Else
                ' The 48 branch repeats the 43 body with wider field calls.
                sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmPessoa, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdCgcCpf, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdIEstRg, 48, " ", ContentAlignment.MiddleCenter))
                If DsTelefone IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(DsTelefone, 48, " ", ContentAlignment.MiddleCenter))
                If NmEmail IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(NmEmail, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmLogradouro, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmCidade, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                sb.AppendLine(Texto.FixaTamanhoVariavel("RESGATE CASHBACK BEBLUE", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("=======================", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("NUMERO.......: " & CStr(CdResgateFidelidadeAdministradora), 48, " ", ContentAlignment.MiddleLeft))
                ' The invoice line is present in this branch as well.
                sb.AppendLine(Texto.FixaTamanhoVariavel("NOTA.........: " & CStr(NoNota), 48, " ", ContentAlignment.MiddleLeft))
                ' The same format gives 0.5 as 0,50, since the pattern keeps a leading zero.
                sb.AppendLine(Texto.FixaTamanhoVariavel("VALOR........: " & Format(VlResgateFidelidadeAdministradora, "###,###,##0.00"), 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("EMISSÃO......: " & Format(DtEmissao, "dd/MM/yyyy"), 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("CPF..........: " & DsCPFCliente, 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("CAIXA........: " & Trim(NmFuncionario), 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("DATA CAIXA...: " & Format(DtAbertura, "dd/MM/yyyy"), 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("SEQ. CAIXA...: " & CStr(NoSequencial), 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                sb.AppendLine("")
                ' Six feed lines follow the name in this branch, one more than in the 43 branch.
                sb.AppendLine(Texto.FixaTamanhoVariavel(Trim(NmFuncionario), 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                ' Only model 1 receives the closing tag line.
                If NoModeloImpressora = 1 Then
                    sb.AppendLine("<gui></gui>")
                End If
            End If

            ' Returns the redemption slip.
            Return sb.ToString()

        End Function

        ''' <summary>
        ''' FUNCAO GERAL PARA FORMATACAO DE MENSAGEM PARA IMPRESSAO 
        ''' POSSUI COLUNAS PARTICULARES PASSADAS POR PARAMETRO PARA RECEBER 
        ''' DADOS DOS BANCOS ESPECIFICOS 
        ''' DO MODELO DE CUPOM PODE SER 43 OU 48 COLUNAS DIRETO DA TABELA 
        ''' APLICACAO...   RDO-AGIL E RDO-WEB
        ''' </summary>
        Public Shared Function ImprimirResgateDePontoPorPlaca(NoModeloImpressora As Integer,
                                                              CdVeiculo As String,
                                                              NmBrinde As String,
                                                              QtBrindeFidelidade As Decimal,
                                                              QtPonto As Decimal,
                                                              QtSaldo As Decimal,
                                                              NmFuncionario As String,
                                                              DtAbertura As DateTime,
                                                              NoSequencial As Integer,
                                                              NmPessoa As String,
                                                              CdCgcCpf As String,
                                                              CdIEstRg As String,
                                                              DsTelefone As String,
                                                              NmEmail As String,
                                                              NmLogradouro As String,
                                                              NmCidade As String) As String

            ' Builds the prize redemption slip for a plate using the width helper. It writes the
            ' plate, prize, quantity, points used, balance, operator, cash date and sequence, then
            ' a rule with the operator's name. Here the quantities are Decimal, and every field
            ' goes through Texto.FixaTamanhoVariavel, unlike the raw-Append version earlier in
            ' this class.
            Dim sb As New StringBuilder
            Dim fmt As New Drawing.StringFormat
            'Força o CultureInfo para pt-BR
            Dim Cultura = Globalization.CultureInfo.GetCultureInfo("pt-BR")
            System.Globalization.CultureInfo.DefaultThreadCurrentCulture = Cultura
            System.Globalization.CultureInfo.DefaultThreadCurrentUICulture = Cultura
            ' The two-decimal quantities and the dd/MM/yyyy dates depend on this culture.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("pt-BR", False)

            ' Model 5 takes width 43, and other models 48.
            If NoModeloImpressora = 5 Then
                sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmPessoa, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdCgcCpf, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdIEstRg, 43, " ", ContentAlignment.MiddleCenter))
                If DsTelefone IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(DsTelefone, 43, " ", ContentAlignment.MiddleCenter))
                If NmEmail IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(NmEmail, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmLogradouro, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmCidade, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                sb.AppendLine(Texto.FixaTamanhoVariavel("RESGATE DE PREMIO", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("=================", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                ' Plate and prize name are trimmed before joining, which the raw version earlier
                ' does not do.
                sb.AppendLine(Texto.FixaTamanhoVariavel("PLACA........: " & Trim(CdVeiculo), 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("PREMIO.......: " & Trim(NmBrinde), 43, " ", ContentAlignment.MiddleLeft))
                ' A Decimal quantity of 2.5 prints as 2,50, and 1 prints as 1,00.
                sb.AppendLine(Texto.FixaTamanhoVariavel("QUANTIDADE...: " & Format(QtBrindeFidelidade, "###,###,##0.00"), 43, " ", ContentAlignment.MiddleLeft))
                ' Points used and the balance share the grouped two-decimal pattern, so 1200
                ' prints as 1.200,00.
                sb.AppendLine(Texto.FixaTamanhoVariavel("PONTOS UTILIZ: " & Format(QtPonto, "###,###,##0.00"), 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("SALDO........: " & Format(QtSaldo, "###,###,##0.00"), 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("GERADO CAIXA.: " & Trim(NmFuncionario), 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("DATA CAIXA...: " & Format(DtAbertura, "dd/MM/yyyy"), 43, " ", ContentAlignment.MiddleLeft))
                ' CStr converts the sequence Integer to plain digits.
                sb.AppendLine(Texto.FixaTamanhoVariavel("SEQ. CAIXA...: " & CStr(NoSequencial), 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                ' The rule and the trimmed operator name below it form the signature block.
                sb.AppendLine(Texto.FixaTamanhoVariavel("------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(Trim(NmFuncionario), 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                sb.AppendLine("")
                ' Only model 1 adds the closing tag line.
                If NoModeloImpressora = 1 Then
                    sb.AppendLine("<gui></gui>")
                End If
            Else
                ' The 48 branch has the same fields at the wider width.
                sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmPessoa, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdCgcCpf, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdIEstRg, 48, " ", ContentAlignment.MiddleCenter))
                If DsTelefone IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(DsTelefone, 48, " ", ContentAlignment.MiddleCenter))
                If NmEmail IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(NmEmail, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmLogradouro, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmCidade, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                sb.AppendLine(Texto.FixaTamanhoVariavel("RESGATE DE PREMIO", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("=================", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                ' The trimming of plate and prize is the same as in the 43 branch.
                sb.AppendLine(Texto.FixaTamanhoVariavel("PLACA........: " & Trim(CdVeiculo), 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("PREMIO.......: " & Trim(NmBrinde), 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("QUANTIDADE...: " & Format(QtBrindeFidelidade, "###,###,##0.00"), 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("PONTOS UTILIZ: " & Format(QtPonto, "###,###,##0.00"), 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("SALDO........: " & Format(QtSaldo, "###,###,##0.00"), 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("GERADO CAIXA.: " & Trim(NmFuncionario), 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("DATA CAIXA...: " & Format(DtAbertura, "dd/MM/yyyy"), 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("SEQ. CAIXA...: " & CStr(NoSequencial), 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                ' The rule literal is a little longer than the 43 one, and it is centred at 48.
                sb.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(Trim(NmFuncionario), 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                sb.AppendLine("")
                ' Only model 1 adds the closing tag line.
                If NoModeloImpressora = 1 Then
                    sb.AppendLine("<gui></gui>")
                End If
            End If

            ' Returns the redemption slip.
            Return sb.ToString()

        End Function


        ''' <summary>
        ''' FUNCAO GERAL PARA FORMATACAO DE MENSAGEM PARA IMPRESSAO 
        ''' POSSUI COLUNAS PARTICULARES PASSADAS POR PARAMETRO PARA RECEBER 
        ''' DADOS DOS BANCOS ESPECIFICOS 
        ''' DO MODELO DE CUPOM PODE SER 43 OU 48 COLUNAS DIRETO DA TABELA 
        ''' APLICACAO...   RDO-AGIL E RDO-WEB
        ''' </summary>
        Public Shared Function ImprimirHaverEmitido(NoModeloImpressora As Integer,
                                                    CdHaver As Integer,
                                                    NoRecebimentoEmitido As String,
                                                    VlHaver As Decimal,
                                                    NmCliente As String,
                                                    DtHaver As DateTime,
                                                    NmFuncionario As String,
                                                    DtAbertura As DateTime,
                                                    NoSequencial As Integer,
                                                    IcSegundaVia As Boolean,
                                                    NmPessoa As String,
                                                    CdCgcCpf As String,
                                                    CdIEstRg As String,
                                                    DsTelefone As String,
                                                    NmEmail As String,
                                                    NmLogradouro As String,
                                                    NmCidade As String) As String
            ' Builds a credit-note slip. IcSegundaVia picks one of two bodies. True prints the H A
            ' V E R layout with an R$ amount and a signature rule over the operator. False prints
            ' CONTROLE DE HAVER with the line NÃO DÁ DIREITO A CRÉDITO, a plain amount and no
            ' signature rule. NoRecebimentoEmitido is a String and is printed as given.
            Dim sb As New StringBuilder
            Dim fmt As New Drawing.StringFormat
            'Força o CultureInfo para pt-BR
            Dim Cultura = Globalization.CultureInfo.GetCultureInfo("pt-BR")
            System.Globalization.CultureInfo.DefaultThreadCurrentCulture = Cultura
            System.Globalization.CultureInfo.DefaultThreadCurrentUICulture = Cultura
            ' Both amount formats below use the pt-BR separators set here.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("pt-BR", False)

            ' Model 5 takes width 43, and any other model width 48. Inside each width,
            ' IcSegundaVia picks the body.
            If NoModeloImpressora = 5 Then
                sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmPessoa, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdCgcCpf, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdIEstRg, 43, " ", ContentAlignment.MiddleCenter))
                If DsTelefone IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(DsTelefone, 43, " ", ContentAlignment.MiddleCenter))
                If NmEmail IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(NmEmail, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmLogradouro, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmCidade, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                ' True selects the body with the currency amount and the signature block. False
                ' selects the control body.
                If IcSegundaVia Then
                    sb.AppendLine(Texto.FixaTamanhoVariavel("H A V E R", 43, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("=========", 43, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine("")
                    ' CdHaver is converted with CStr, giving plain digits.
                    sb.AppendLine(Texto.FixaTamanhoVariavel("NUMERO HAVER.: " & CStr(CdHaver), 43, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("NUMERO RECEB.: " & NoRecebimentoEmitido, 43, " ", ContentAlignment.MiddleLeft))
                    ' R$ #,###.00 has no zero before the decimal point: 0.5 prints as R$ ,50 and
                    ' 120 as R$ 120,00.
                    sb.AppendLine(Texto.FixaTamanhoVariavel("VALOR........: " & Format(VlHaver, "R$ #,###.00"), 43, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("CLIENTE......: " & Trim(NmCliente), 43, " ", ContentAlignment.MiddleLeft))
                    ' The credit date prints as dd/MM/yyyy.
                    sb.AppendLine(Texto.FixaTamanhoVariavel("DATA.........: " & Format(DtHaver, "dd/MM/yyyy"), 43, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine("")
                    sb.AppendLine(Texto.FixaTamanhoVariavel("GERADO CAIXA.: " & Trim(NmFuncionario), 43, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("DATA CAIXA...: " & Format(DtAbertura, "dd/MM/yyyy"), 43, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("SEQ. CAIXA...: " & CStr(NoSequencial), 43, " ", ContentAlignment.MiddleLeft))
                    ' These two lines hold a single space rather than being empty.
                    sb.AppendLine(" ")
                    sb.AppendLine(" ")
                    ' The signature rule and the trimmed operator name appear only in this body.
                    sb.AppendLine(Texto.FixaTamanhoVariavel("------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel(Trim(NmFuncionario), 43, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine("")
                    sb.AppendLine("")
                    sb.AppendLine("")
                    sb.AppendLine("")
                    sb.AppendLine("")
                    If NoModeloImpressora = 1 Then
                        sb.AppendLine("<gui></gui>")
                    End If
                Else
                    ' This body has an extra notice line under the title, centred like the title.
                    sb.AppendLine(Texto.FixaTamanhoVariavel("CONTROLE DE HAVER", 43, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("=================", 43, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("NÃO DÁ DIREITO A CRÉDITO", 43, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine("")
                    sb.AppendLine(Texto.FixaTamanhoVariavel("NUMERO HAVER.: " & CStr(CdHaver), 43, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("NUMERO RECEB.: " & NoRecebimentoEmitido, 43, " ", ContentAlignment.MiddleLeft))
                    ' This body uses ###,###,##0.00 with no currency symbol: 120 prints as 120,00
                    ' and 0.5 as 0,50.
                    sb.AppendLine(Texto.FixaTamanhoVariavel("VALOR........: " & Format(VlHaver, "###,###,##0.00"), 43, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("CLIENTE......: " & Trim(NmCliente), 43, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("DATA.........: " & Format(DtHaver, "dd/MM/yyyy"), 43, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine("")
                    sb.AppendLine(Texto.FixaTamanhoVariavel("GERADO CAIXA.: " & Trim(NmFuncionario), 43, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("DATA CAIXA...: " & Format(DtAbertura, "dd/MM/yyyy"), 43, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("SEQ. CAIXA...: " & CStr(NoSequencial), 43, " ", ContentAlignment.MiddleLeft))
                    ' Five empty lines end the control body, and there is no signature block.
                    sb.AppendLine("")
                    sb.AppendLine("")
                    sb.AppendLine("")
                    sb.AppendLine("")
                    sb.AppendLine("")
                    If NoModeloImpressora = 1 Then
                        sb.AppendLine("<gui></gui>")
                    End If
                End If
            Else
                ' This opening rule is the plain dash literal, centred at 48. The closing rule
                ' below is the one with a space on each side.
                sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmPessoa, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdCgcCpf, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdIEstRg, 48, " ", ContentAlignment.MiddleCenter))
                If DsTelefone IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(DsTelefone, 48, " ", ContentAlignment.MiddleCenter))
                If NmEmail IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(NmEmail, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmLogradouro, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmCidade, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                ' The same choice between bodies as in the 43 branch, now at width 48.
                If IcSegundaVia Then
                    sb.AppendLine(Texto.FixaTamanhoVariavel("H A V E R", 48, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("=========", 48, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine("")
                    sb.AppendLine(Texto.FixaTamanhoVariavel("NUMERO HAVER.: " & CStr(CdHaver), 48, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("NUMERO RECEB.: " & NoRecebimentoEmitido, 48, " ", ContentAlignment.MiddleLeft))
                    ' The same currency pattern as the 43 branch: 1234.5 gives R$ 1.234,50.
                    sb.AppendLine(Texto.FixaTamanhoVariavel("VALOR........: " & Format(VlHaver, "R$ #,###.00"), 48, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("CLIENTE......: " & Trim(NmCliente), 48, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("DATA.........: " & Format(DtHaver, "dd/MM/yyyy"), 48, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine("")
                    sb.AppendLine(Texto.FixaTamanhoVariavel("GERADO CAIXA.: " & Trim(NmFuncionario), 48, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("DATA CAIXA...: " & Format(DtAbertura, "dd/MM/yyyy"), 48, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("SEQ. CAIXA...: " & CStr(NoSequencial), 48, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(" ")
                    sb.AppendLine(" ")
                    ' The rule literal is a little longer than the 43 one, and it sits above the
                    ' operator's name.
                    sb.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------", 48, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel(Trim(NmFuncionario), 48, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine("")
                    sb.AppendLine("")
                    sb.AppendLine("")
                    sb.AppendLine("")
                    sb.AppendLine("")
                    If NoModeloImpressora = 1 Then
                        sb.AppendLine("<gui></gui>")
                    End If
                Else
                    ' The control body is repeated at width 48, with the same notice line.
                    sb.AppendLine(Texto.FixaTamanhoVariavel("CONTROLE DE HAVER", 48, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("=================", 48, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("NÃO DÁ DIREITO A CRÉDITO", 48, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine("")
                    sb.AppendLine(Texto.FixaTamanhoVariavel("NUMERO HAVER.: " & CStr(CdHaver), 48, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("NUMERO RECEB.: " & NoRecebimentoEmitido, 48, " ", ContentAlignment.MiddleLeft))
                    ' This is the plain two-decimal amount, as in the 43 control body.
                    sb.AppendLine(Texto.FixaTamanhoVariavel("VALOR........: " & Format(VlHaver, "###,###,##0.00"), 48, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("CLIENTE......: " & Trim(NmCliente), 48, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("DATA.........: " & Format(DtHaver, "dd/MM/yyyy"), 48, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine("")
                    sb.AppendLine(Texto.FixaTamanhoVariavel("GERADO CAIXA.: " & Trim(NmFuncionario), 48, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("DATA CAIXA...: " & Format(DtAbertura, "dd/MM/yyyy"), 48, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("SEQ. CAIXA...: " & CStr(NoSequencial), 48, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine("")
                    sb.AppendLine("")
                    sb.AppendLine("")
                    sb.AppendLine("")
                    sb.AppendLine("")
                    ' Only model 1 adds the closing tag line.
                    If NoModeloImpressora = 1 Then
                        sb.AppendLine("<gui></gui>")
                    End If
                End If
            End If

            ' Returns the credit-note slip.
            Return sb.ToString()

        End Function

        ''' <summary>
        ''' FUNCAO GERAL PARA FORMATACAO DE MENSAGEM PARA IMPRESSAO 
        ''' POSSUI COLUNAS PARTICULARES PASSADAS POR PARAMETRO PARA RECEBER 
        ''' DADOS DOS BANCOS ESPECIFICOS 
        ''' DO MODELO DE CUPOM PODE SER 43 OU 48 COLUNAS DIRETO DA TABELA 
        ''' APLICACAO...   RDO-AGIL E RDO-WEB
        ''' </summary>
        Public Shared Function ImprimirControleDeEncerrante(NoModeloImpressora As Integer,
                                                            NmPessoa As String,
                                                            CdCgcCpf As String,
                                                            CdIEstRg As String,
                                                            NmEMail As String,
                                                            NmLogradouro As String,
                                                            NmCidade As String,
                                                            DsTelefone As String,
                                                            DsPeriodo As String,
                                                            ListRelatorioVO As List(Of RelatorioVO))

            ' Builds the encerrante control report. It writes the company header, a title block
            ' with the period text and the current date and time, then one line per RelatorioVO,
            ' chosen by NoRelatorio. Values 2 and 4 open a VENDA or AFERICAO section the first
            ' time they occur. Values 1, 3 and 5 print their line directly, and any other value is
            ' skipped. Lines appear in list order, so the caller's ordering decides where the
            ' sections start.
            Dim sb As New StringBuilder

            'Força o CultureInfo para pt-BR
            Dim Cultura = Globalization.CultureInfo.GetCultureInfo("pt-BR")
            System.Globalization.CultureInfo.DefaultThreadCurrentCulture = Cultura
            System.Globalization.CultureInfo.DefaultThreadCurrentUICulture = Cultura
            ' The emission time below is converted under this pt-BR culture.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("pt-BR", False)

            ' Model 5 uses width 43, and any other model width 48.
            If NoModeloImpressora = 5 Then
                sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmPessoa, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdCgcCpf, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdIEstRg, 43, " ", ContentAlignment.MiddleCenter))
                If DsTelefone IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(DsTelefone, 43, " ", ContentAlignment.MiddleCenter))
                If NmEMail IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(NmEMail, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmLogradouro, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmCidade, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("CONTROLE DE ENCERRANTES", 43, " ", ContentAlignment.MiddleCenter))
                ' The period text is joined as given, with no formatting applied.
                sb.AppendLine(Texto.FixaTamanhoVariavel("PERIODO :" & DsPeriodo, 43, " ", ContentAlignment.MiddleCenter))
                ' Now() is joined with & and printed as a full date and time under pt-BR, so two
                ' runs a second apart give different reports.
                sb.AppendLine(Texto.FixaTamanhoVariavel("EMISSAO :" & Now(), 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                ' These flags record which section headers have been printed, so each header
                ' appears at most once per report.
                Dim NoSessaoVenda As Boolean = False
                Dim NoSessaoTotal As Boolean = False
                Dim NoSessaoAfericao As Boolean = False
                Dim NoSessaoOutros As Boolean = False

                ' Each row is printed left-aligned at width 43, and only the section headers are
                ' centred.
                For Each RelatorioVO As RelatorioVO In ListRelatorioVO
                    ' Type 1 rows print as they come, with no header of their own, before or
                    ' between the sections.
                    If RelatorioVO.NoRelatorio = 1 Then
                        sb.AppendLine(Texto.FixaTamanhoVariavel(RelatorioVO.DsLinha, 43, " ", ContentAlignment.MiddleLeft))

                    ElseIf RelatorioVO.NoRelatorio = 2 Then
                        ' The first type 2 row prints the VENDA POR COMBUSTIVEL header. Later type
                        ' 2 rows go straight out, even after rows of other types.
                        If Not NoSessaoVenda Then
                            sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                            sb.AppendLine(Texto.FixaTamanhoVariavel("VENDA POR COMBUSTIVEL", 43, " ", ContentAlignment.MiddleCenter))
                            sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                            NoSessaoVenda = True
                        End If

                        sb.AppendLine(Texto.FixaTamanhoVariavel(RelatorioVO.DsLinha, 43, " ", ContentAlignment.MiddleLeft))

                    ElseIf RelatorioVO.NoRelatorio = 3 Then
                        ' Type 3 rows print directly, with no header, and set their flag.
                        sb.AppendLine(Texto.FixaTamanhoVariavel(RelatorioVO.DsLinha, 43, " ", ContentAlignment.MiddleLeft))
                        NoSessaoTotal = True

                    ElseIf RelatorioVO.NoRelatorio = 4 Then

                        ' The first type 4 row opens the AFERICAO POR COMBUSTIVEL section. Rows
                        ' after it print without a new header.
                        If Not NoSessaoAfericao Then
                            sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                            sb.AppendLine(Texto.FixaTamanhoVariavel("AFERICAO POR COMBUSTIVEL", 43, " ", ContentAlignment.MiddleCenter))
                            sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                            NoSessaoAfericao = True
                        End If

                        sb.AppendLine(Texto.FixaTamanhoVariavel(RelatorioVO.DsLinha, 43, " ", ContentAlignment.MiddleLeft))

                    ElseIf RelatorioVO.NoRelatorio = 5 Then
                        ' Type 5 rows print directly. Their flag is set but does not add a header.
                        If Not NoSessaoOutros Then
                            NoSessaoOutros = True
                        End If
                        sb.AppendLine(Texto.FixaTamanhoVariavel(RelatorioVO.DsLinha, 43, " ", ContentAlignment.MiddleLeft))
                    End If

                Next
                ' A closing rule and five empty lines end the 43 report, with no trailer that
                ' depends on the model.
                sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")


            Else
                ' The 48 branch builds the same report with wider field calls and spaced rules.
                sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmPessoa, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdCgcCpf, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdIEstRg, 48, " ", ContentAlignment.MiddleCenter))
                If DsTelefone IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(DsTelefone, 48, " ", ContentAlignment.MiddleCenter))
                If NmEMail IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(NmEMail, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmLogradouro, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmCidade, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("CONTROLE DE ENCERRANTES", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("PERIODO :" & DsPeriodo, 48, " ", ContentAlignment.MiddleCenter))
                ' The emission time is taken again here, at the moment this branch runs.
                sb.AppendLine(Texto.FixaTamanhoVariavel("EMISSAO :" & Now(), 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                Dim NoSessaoVenda As Boolean = False
                Dim NoSessaoTotal As Boolean = False
                Dim NoSessaoAfericao As Boolean = False
                Dim NoSessaoOutros As Boolean = False
                ' The routing by NoRelatorio is the same as in the 43 branch, at width 48.
                For Each RelatorioVO As RelatorioVO In ListRelatorioVO
                    If RelatorioVO.NoRelatorio = 1 Then
                        sb.AppendLine(Texto.FixaTamanhoVariavel(RelatorioVO.DsLinha, 48, " ", ContentAlignment.MiddleLeft))

                    ElseIf RelatorioVO.NoRelatorio = 2 Then
                        ' The VENDA section header is printed once, on the first type 2 row.
                        If Not NoSessaoVenda Then
                            sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                            sb.AppendLine(Texto.FixaTamanhoVariavel("VENDA POR COMBUSTIVEL", 48, " ", ContentAlignment.MiddleCenter))
                            sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                            NoSessaoVenda = True
                        End If
                        sb.AppendLine(Texto.FixaTamanhoVariavel(RelatorioVO.DsLinha, 48, " ", ContentAlignment.MiddleLeft))

                    ElseIf RelatorioVO.NoRelatorio = 3 Then
                        ' The type 3 flag is set on first use. Type 3 rows get no header line.
                        If Not NoSessaoTotal Then
                            NoSessaoTotal = True
                        End If
                        sb.AppendLine(Texto.FixaTamanhoVariavel(RelatorioVO.DsLinha, 48, " ", ContentAlignment.MiddleLeft))

                    ElseIf RelatorioVO.NoRelatorio = 4 Then

                        ' The AFERICAO header is printed once, on the first type 4 row.
                        If Not NoSessaoAfericao Then
                            sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                            sb.AppendLine(Texto.FixaTamanhoVariavel("AFERICAO POR COMBUSTIVEL", 48, " ", ContentAlignment.MiddleCenter))
                            sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                            NoSessaoAfericao = True
                        End If

                        sb.AppendLine(Texto.FixaTamanhoVariavel(RelatorioVO.DsLinha, 48, " ", ContentAlignment.MiddleLeft))
                    ElseIf RelatorioVO.NoRelatorio = 5 Then
                        If Not NoSessaoOutros Then
                            NoSessaoOutros = True
                        End If
                        sb.AppendLine(Texto.FixaTamanhoVariavel(RelatorioVO.DsLinha, 48, " ", ContentAlignment.MiddleLeft))
                    End If
                Next
                ' A closing rule and three empty lines end the 48 report.
                sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                ' Model 1 gets the closing tag line. The other models end on the feed lines.
                If NoModeloImpressora = 1 Then
                    sb.AppendLine("<gui></gui>")
                End If
            End If
            ' Returns the report text. An empty list produces only the header, the title block and
            ' the closing rule.
            Return sb.ToString()

        End Function

        ''' <summary>
        ''' FUNCAO GERAL PARA FORMATACAO DE MENSAGEM PARA IMPRESSAO 
        ''' POSSUI COLUNAS PARTICULARES PASSADAS POR PARAMETRO PARA RECEBER 
        ''' DADOS DOS BANCOS ESPECIFICOS 
        ''' DO MODELO DE CUPOM PODE SER 43 OU 48 COLUNAS DIRETO DA TABELA 
        ''' APLICACAO...   RDO-AGIL E RDO-WEB
        ''' </summary>
        Public Shared Function ImprimirRecibo(NoModeloImpressora As Integer,
                                              NmCliente As String,
                                              NmFuncionario As String,
                                              DtAbertura As DateTime,
                                              NoSequencial As Integer,
                                              NmPessoa As String,
                                              CdCgcCpf As String,
                                              CdIEstRg As String,
                                              DsTelefone As String,
                                              NmEmail As String,
                                              NmLogradouro As String,
                                              NmCidade As String,
                                              CdContaAReceber As Integer,
                                              NoRecebimento As Integer,
                                              VlReceber As Decimal,
                                              VlRecebimento As Decimal) As String
            ' Builds a payment receipt. It writes the customer, receivable number, receipt number,
            ' amount due and amount received, then a partial-payment notice when less than the
            ' amount due was received, then the cash session details and a signature rule over the
            ' operator.
            Dim sb As New StringBuilder
            Dim fmt As New Drawing.StringFormat
            'Força o CultureInfo para pt-BR
            Dim Cultura = Globalization.CultureInfo.GetCultureInfo("pt-BR")
            System.Globalization.CultureInfo.DefaultThreadCurrentCulture = Cultura
            System.Globalization.CultureInfo.DefaultThreadCurrentUICulture = Cultura
            ' The two amounts and the cash date are formatted under this pt-BR culture.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("pt-BR", False)

            ' Model 5 uses width 43, and any other model width 48.
            If NoModeloImpressora = 5 Then
                sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmPessoa, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdCgcCpf, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdIEstRg, 43, " ", ContentAlignment.MiddleCenter))
                If DsTelefone IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(DsTelefone, 43, " ", ContentAlignment.MiddleCenter))
                If NmEmail IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(NmEmail, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmLogradouro, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmCidade, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                sb.AppendLine(Texto.FixaTamanhoVariavel("R E C I B O", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("===========", 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                sb.AppendLine("")

                ' The customer name is trimmed before joining. A long label prefix leaves less
                ' room for it inside the width.
                sb.AppendLine(Texto.FixaTamanhoVariavel("CLIENTE..................: " & Trim(NmCliente), 43, " ", ContentAlignment.MiddleLeft))
                ' CStr of an Integer already has no spaces, so Trim changes nothing: 57 prints as
                ' 57.
                sb.AppendLine(Texto.FixaTamanhoVariavel("NUMERO DA CONTA A RECEBER: " & Trim(CStr(CdContaAReceber)), 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("NUMERO RECEBIMENTO.......: " & Trim(CStr(NoRecebimento)), 43, " ", ContentAlignment.MiddleLeft))
                ' Both amounts use ###,###,##0.00, so a due amount of 150 prints as 150,00.
                sb.AppendLine(Texto.FixaTamanhoVariavel("VALOR DEVIDO.............: " & Format(VlReceber, "###,###,##0.00"), 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("VALOR RECEBIDO...........: " & Format(VlRecebimento, "###,###,##0.00"), 43, " ", ContentAlignment.MiddleLeft))
                ' The comparison is strict. With 100 due and 60 received the notice prints; with
                ' 100 and 100, or 100 and 120, it does not.
                If VlRecebimento < VlReceber Then
                    sb.AppendLine(Texto.FixaTamanhoVariavel("RECEBIMENTO PARCIAL, NAO QUITA O DEBITO", 43, " ", ContentAlignment.MiddleLeft))
                End If
                sb.AppendLine(Texto.FixaTamanhoVariavel("GERADO CAIXA.............: " & Trim(NmFuncionario), 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("DATA CAIXA...............: " & Format(DtAbertura, "dd/MM/yyyy"), 43, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("SEQ. CAIXA...............: " & CStr(NoSequencial), 43, " ", ContentAlignment.MiddleLeft))
                ' Three empty lines leave room to sign above the rule.
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                ' The signature name is not trimmed here, unlike the GERADO CAIXA line above.
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmFuncionario, 43, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                ' Only model 1 adds the closing tag line.
                If NoModeloImpressora = 1 Then
                    sb.AppendLine("<gui></gui>")
                End If
            Else
                ' The 48 branch opens with the plain dash rule and closes the header with the
                ' spaced one.
                sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmPessoa, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdCgcCpf, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(CdIEstRg, 48, " ", ContentAlignment.MiddleCenter))
                If DsTelefone IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(DsTelefone, 48, " ", ContentAlignment.MiddleCenter))
                If NmEmail IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(NmEmail, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmLogradouro, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmCidade, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                sb.AppendLine(Texto.FixaTamanhoVariavel("R E C I B O", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine(Texto.FixaTamanhoVariavel("===========", 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                sb.AppendLine("")

                sb.AppendLine(Texto.FixaTamanhoVariavel("CLIENTE..................: " & Trim(NmCliente), 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("NUMERO DA CONTA A RECEBER: " & Trim(CStr(CdContaAReceber)), 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("NUMERO RECEBIMENTO.......: " & Trim(CStr(NoRecebimento)), 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("VALOR DEVIDO.............: " & Format(VlReceber, "###,###,##0.00"), 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("VALOR RECEBIDO...........: " & Format(VlRecebimento, "###,###,##0.00"), 48, " ", ContentAlignment.MiddleLeft))
                ' The same strict test for the partial-payment notice as in the 43 branch.
                If VlRecebimento < VlReceber Then
                    sb.AppendLine(Texto.FixaTamanhoVariavel("RECEBIMENTO PARCIAL, NAO QUITA O DEBITO", 48, " ", ContentAlignment.MiddleLeft))
                End If
                sb.AppendLine(Texto.FixaTamanhoVariavel("GERADO CAIXA.............: " & Trim(NmFuncionario), 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("DATA CAIXA...............: " & Format(DtAbertura, "dd/MM/yyyy"), 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine(Texto.FixaTamanhoVariavel("SEQ. CAIXA...............: " & CStr(NoSequencial), 48, " ", ContentAlignment.MiddleLeft))
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------", 48, " ", ContentAlignment.MiddleCenter))
                ' The operator name is printed untrimmed and centred at 48, followed by five feed
                ' lines.
                sb.AppendLine(Texto.FixaTamanhoVariavel(NmFuncionario, 48, " ", ContentAlignment.MiddleCenter))
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                sb.AppendLine("")
                ' Only model 1 adds the closing tag line.
                If NoModeloImpressora = 1 Then
                    sb.AppendLine("<gui></gui>")
                End If
            End If

            ' Returns the receipt text.
            Return sb.ToString()

        End Function

        ''' <summary>
        ''' FUNCAO GERAL PARA FORMATACAO DE MENSAGEM PARA IMPRESSAO 
        ''' POSSUI COLUNAS PARTICULARES PASSADAS POR PARAMETRO PARA RECEBER 
        ''' DADOS DOS BANCOS ESPECIFICOS 
        ''' DO MODELO DE CUPOM PODE SER 43 OU 48 COLUNAS DIRETO DA TABELA 
        ''' APLICACAO...   RDO-AGIL E RDO-WEB
        ''' </summary>
        Public Shared Function ImprimirBrindeConcedido(NoModeloImpressora As Integer,
                                                       CdBrindeConcedido As Integer,
                                                       NoNota As Integer,
                                                       NmBrinde As String,
                                                       DtValidade As DateTime,
                                                       IcImprimirUmaUnidadePorRelatorio As Boolean,
                                                       NoTipoPromocao As Integer,
                                                       VlConversaoEmReais As Decimal,
                                                       QtBrinde As Integer,
                                                       QtDiasLimiteResgate As Integer,
                                                       DsTextoCupomPromocaoLinha1 As String,
                                                       DsTextoCupomPromocaoLinha2 As String,
                                                       DsTextoCupomPromocaoLinha3 As String,
                                                       DsTextoCupomPromocaoLinha4 As String,
                                                       DsTextoCupomPromocaoLinha5 As String,
                                                       NmFuncionario As String,
                                                       DtAbertura As DateTime,
                                                       NoSequencial As Integer,
                                                       NmPessoa As String,
                                                       CdCgcCpf As String,
                                                       CdIEstRg As String,
                                                       DsTelefone As String,
                                                       NmEmail As String,
                                                       NmLogradouro As String,
                                                       NmCidade As String) As String
            ' Builds a gift slip in one of two forms, chosen by IcImprimirUmaUnidadePorRelatorio.
            ' True prints a fixed quantity of one with the gift name. False prints up to five
            ' promotional text lines, the gift with its quantity or just its name, an optional
            ' cash value and a validity line. Each form exists at widths 43 and 48.
            Dim sb As New StringBuilder
            Dim fmt As New Drawing.StringFormat
            'Força o CultureInfo para pt-BR
            Dim Cultura = Globalization.CultureInfo.GetCultureInfo("pt-BR")
            System.Globalization.CultureInfo.DefaultThreadCurrentCulture = Cultura
            System.Globalization.CultureInfo.DefaultThreadCurrentUICulture = Cultura
            ' The dates from FormatDateTime and all the amounts below follow this pt-BR culture.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("pt-BR", False)
            ' Comparing a Boolean with True is the same as testing the value itself.
            If IcImprimirUmaUnidadePorRelatorio = True Then
                ' Within the one-unit form, model 5 uses width 43 and other models width 48.
                If NoModeloImpressora = 5 Then
                    sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel(NmPessoa, 43, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel(CdCgcCpf, 43, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel(CdIEstRg, 43, " ", ContentAlignment.MiddleCenter))
                    If DsTelefone IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(DsTelefone, 43, " ", ContentAlignment.MiddleCenter))
                    If NmEmail IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(NmEmail, 43, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel(NmLogradouro, 43, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel(NmCidade, 43, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine("")
                    sb.AppendLine(Texto.FixaTamanhoVariavel("B R I N D E", 43, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("===========", 43, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine("")

                    sb.AppendLine(Texto.FixaTamanhoVariavel("NUMERO BRINDE: " & CStr(CdBrindeConcedido), 43, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("NOTA.........: " & CStr(NoNota), 43, " ", ContentAlignment.MiddleLeft))
                    ' The quantity is the constant 1, formatted as 1,00, whatever QtBrinde holds,
                    ' so each slip stands for a single unit.
                    sb.AppendLine(Texto.FixaTamanhoVariavel("QUANTIDADE...: " & Format(1, "###,###,##0.00"), 43, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("BRINDE.......: " & Trim(NmBrinde), 43, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("GERADO CAIXA.............: " & Trim(NmFuncionario), 43, " ", ContentAlignment.MiddleLeft))
                    ' FormatDateTime with ShortDate follows the current culture, which gives day,
                    ' month and year with slashes under pt-BR.
                    sb.AppendLine(Texto.FixaTamanhoVariavel("DATA CAIXA...............: " & FormatDateTime(DtAbertura, DateFormat.ShortDate), 43, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("SEQ. CAIXA...............: " & CStr(NoSequencial), 43, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine("")
                    sb.AppendLine("")
                    ' A signature rule with the untrimmed operator name sits at the foot.
                    sb.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel(NmFuncionario, 43, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine("")
                    sb.AppendLine("")
                    If NoModeloImpressora = 1 Then
                        sb.AppendLine("<gui></gui>")
                    End If
                Else
                    ' The 48-wide one-unit form uses longer dotted labels that line up at the same
                    ' column.
                    sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 48, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel(NmPessoa, 48, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel(CdCgcCpf, 48, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel(CdIEstRg, 48, " ", ContentAlignment.MiddleCenter))
                    If DsTelefone IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(DsTelefone, 48, " ", ContentAlignment.MiddleCenter))
                    If NmEmail IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(NmEmail, 48, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel(NmLogradouro, 48, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel(NmCidade, 48, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine("")
                    sb.AppendLine(Texto.FixaTamanhoVariavel("B R I N D E", 48, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("===========", 48, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine("")
                    sb.AppendLine(Texto.FixaTamanhoVariavel("NUMERO BRINDE............: " & CStr(CdBrindeConcedido), 48, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("NOTA.....................: " & CStr(NoNota), 48, " ", ContentAlignment.MiddleLeft))
                    ' This is the same constant quantity of one as in the 43 branch.
                    sb.AppendLine(Texto.FixaTamanhoVariavel("QUANTIDADE...............: " & Format(1, "###,###,##0.00"), 48, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("BRINDE...................: " & Trim(NmBrinde), 48, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("GERADO CAIXA.............: " & Trim(NmFuncionario), 48, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("DATA CAIXA...............: " & FormatDateTime(DtAbertura, DateFormat.ShortDate), 48, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("SEQ. CAIXA...............: " & CStr(NoSequencial), 48, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine("")
                    sb.AppendLine("")
                    sb.AppendLine("")
                    sb.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------", 48, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel(NmFuncionario, 48, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine("")
                    sb.AppendLine("")
                    If NoModeloImpressora = 1 Then
                        sb.AppendLine("<gui></gui>")
                    End If
                End If
            Else
                ' In the promotional form, model 5 again takes width 43.
                If NoModeloImpressora = 5 Then
                    sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel(NmPessoa, 43, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel(CdCgcCpf, 43, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel(CdIEstRg, 43, " ", ContentAlignment.MiddleCenter))
                    If DsTelefone IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(DsTelefone, 43, " ", ContentAlignment.MiddleCenter))
                    If NmEmail IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(NmEmail, 43, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel(NmLogradouro, 43, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel(NmCidade, 43, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine("")
                    sb.AppendLine(Texto.FixaTamanhoVariavel("B R I N D E", 43, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("===========", 43, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine("")
                    ' The second to fifth promotional texts print only when the first is not
                    ' empty. In Visual Basic, comparing Nothing with an empty string counts as
                    ' equal, so a Nothing text is treated as empty and skipped.
                    If DsTextoCupomPromocaoLinha1 <> "" Then
                        sb.AppendLine(Texto.FixaTamanhoVariavel(DsTextoCupomPromocaoLinha1, 43, " ", ContentAlignment.MiddleCenter))
                        If DsTextoCupomPromocaoLinha2 <> "" Then
                            sb.AppendLine(Texto.FixaTamanhoVariavel(DsTextoCupomPromocaoLinha2, 43, " ", ContentAlignment.MiddleCenter))
                        End If
                        If DsTextoCupomPromocaoLinha3 <> "" Then
                            sb.AppendLine(Texto.FixaTamanhoVariavel(DsTextoCupomPromocaoLinha3, 43, " ", ContentAlignment.MiddleCenter))
                        End If
                        If DsTextoCupomPromocaoLinha4 <> "" Then
                            sb.AppendLine(Texto.FixaTamanhoVariavel(DsTextoCupomPromocaoLinha4, 43, " ", ContentAlignment.MiddleCenter))
                        End If
                        If DsTextoCupomPromocaoLinha5 <> "" Then
                            sb.AppendLine(Texto.FixaTamanhoVariavel(DsTextoCupomPromocaoLinha5, 43, " ", ContentAlignment.MiddleCenter))
                        End If
                    End If
                    sb.AppendLine("")
                    ' Promotion type 5 prints only the gift name. Any other type prints VALE, the
                    ' quantity with two decimals and the name, so QtBrinde 2 with name X gives
                    ' VALE 2,00 X.
                    If NoTipoPromocao = 5 Then
                        sb.AppendLine(Texto.FixaTamanhoVariavel(Trim(NmBrinde), 43, " ", ContentAlignment.MiddleLeft))
                    Else
                        sb.AppendLine(Texto.FixaTamanhoVariavel("VALE " & Format(QtBrinde, "###,###,##0.00") & " " & Trim(NmBrinde), 43, " ", ContentAlignment.MiddleLeft))
                    End If
                    ' The cash value appears only for a positive conversion rate. It is QtBrinde
                    ' times VlConversaoEmReais rounded to two places by Math.Round, which rounds a
                    ' Decimal half to even, so 3 times 2.555 = 7.665 prints as 7,66.
                    If VlConversaoEmReais > 0 Then
                        sb.AppendLine(Texto.FixaTamanhoVariavel("VALOR EM DINHEIRO " & Format(Math.Round(QtBrinde * VlConversaoEmReais, 2), "###,###,##0.00"), 43, " ", ContentAlignment.MiddleLeft))
                    End If
                    ' With a positive day limit, the count follows the date in brackets with no
                    ' space, as in VALIDO ATE followed by the date and then (30 DIAS). A zero or
                    ' negative limit prints the date alone.
                    If QtDiasLimiteResgate > 0 Then
                        sb.AppendLine(Texto.FixaTamanhoVariavel("VALIDO ATE " & FormatDateTime(DtValidade, DateFormat.ShortDate) & "(" & QtDiasLimiteResgate & " DIAS)", 43, " ", ContentAlignment.MiddleLeft))
                    Else
                        sb.AppendLine(Texto.FixaTamanhoVariavel("VALIDO ATE " & FormatDateTime(DtValidade, DateFormat.ShortDate), 43, " ", ContentAlignment.MiddleLeft))
                    End If
                    ' The gift number and invoice follow the validity line, with labels shorter
                    ' than in the one-unit form.
                    sb.AppendLine(Texto.FixaTamanhoVariavel("NUMERO BRINDE.: " & CStr(CdBrindeConcedido), 43, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("NOTA..........: " & CStr(NoNota), 43, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("GERADO CAIXA..: " & Trim(NmFuncionario), 43, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("DATA CAIXA....: " & FormatDateTime(DtAbertura, DateFormat.ShortDate), 43, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("SEQ. CAIXA....: " & CStr(NoSequencial), 43, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine("")
                    sb.AppendLine("")
                    ' The signature block matches the one-unit form.
                    sb.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------", 43, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel(NmFuncionario, 43, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine("")
                    sb.AppendLine("")
                    If NoModeloImpressora = 1 Then
                        sb.AppendLine("<gui></gui>")
                    End If
                Else
                    ' The 48-wide promotional form follows the same rules, with no blank line
                    ' before the promotional texts.
                    sb.AppendLine(Texto.FixaTamanhoVariavel("-------------------------------------------", 48, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel(NmPessoa, 48, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel(CdCgcCpf, 48, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel(CdIEstRg, 48, " ", ContentAlignment.MiddleCenter))
                    If DsTelefone IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(DsTelefone, 48, " ", ContentAlignment.MiddleCenter))
                    If NmEmail IsNot Nothing Then sb.AppendLine(Texto.FixaTamanhoVariavel(NmEmail, 48, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel(NmLogradouro, 48, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel(NmCidade, 48, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel(" ------------------------------------------------ ", 48, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine("")
                    sb.AppendLine(Texto.FixaTamanhoVariavel("B R I N D E", 48, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("===========", 48, " ", ContentAlignment.MiddleCenter))
                    ' The nested checks are the same: nothing after the first text prints unless
                    ' the first one is non-empty.
                    If DsTextoCupomPromocaoLinha1 <> "" Then
                        sb.AppendLine(Texto.FixaTamanhoVariavel(DsTextoCupomPromocaoLinha1, 48, " ", ContentAlignment.MiddleCenter))
                        If DsTextoCupomPromocaoLinha2 <> "" Then
                            sb.AppendLine(Texto.FixaTamanhoVariavel(DsTextoCupomPromocaoLinha2, 48, " ", ContentAlignment.MiddleCenter))
                        End If
                        If DsTextoCupomPromocaoLinha3 <> "" Then
                            sb.AppendLine(Texto.FixaTamanhoVariavel(DsTextoCupomPromocaoLinha3, 48, " ", ContentAlignment.MiddleCenter))
                        End If
                        If DsTextoCupomPromocaoLinha4 <> "" Then
                            sb.AppendLine(Texto.FixaTamanhoVariavel(DsTextoCupomPromocaoLinha4, 48, " ", ContentAlignment.MiddleCenter))
                        End If
                        If DsTextoCupomPromocaoLinha5 <> "" Then
                            sb.AppendLine(Texto.FixaTamanhoVariavel(DsTextoCupomPromocaoLinha5, 48, " ", ContentAlignment.MiddleCenter))
                        End If
                    End If
                    sb.AppendLine("")
                    ' The same choice by promotion type, at width 48.
                    If NoTipoPromocao = 5 Then
                        sb.AppendLine(Texto.FixaTamanhoVariavel(Trim(NmBrinde), 48, " ", ContentAlignment.MiddleLeft))
                    Else
                        sb.AppendLine(Texto.FixaTamanhoVariavel("VALE " & Format(QtBrinde, "###,###,##0.00") & " " & Trim(NmBrinde), 48, " ", ContentAlignment.MiddleLeft))
                    End If
                    ' The same half-to-even rounding applies to the cash value here.
                    If VlConversaoEmReais > 0 Then
                        sb.AppendLine(Texto.FixaTamanhoVariavel("VALOR EM DINHEIRO " & Format(Math.Round(QtBrinde * VlConversaoEmReais, 2), "###,###,##0.00"), 48, " ", ContentAlignment.MiddleLeft))
                    End If
                    ' The validity line follows the same rule for the day limit.
                    If QtDiasLimiteResgate > 0 Then
                        sb.AppendLine(Texto.FixaTamanhoVariavel("VALIDO ATE " & FormatDateTime(DtValidade, DateFormat.ShortDate) & "(" & QtDiasLimiteResgate & " DIAS)", 48, " ", ContentAlignment.MiddleLeft))
                    Else
                        sb.AppendLine(Texto.FixaTamanhoVariavel("VALIDO ATE " & FormatDateTime(DtValidade, DateFormat.ShortDate), 48, " ", ContentAlignment.MiddleLeft))
                    End If
                    sb.AppendLine(Texto.FixaTamanhoVariavel("NUMERO BRINDE.: " & CStr(CdBrindeConcedido), 48, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("NOTA..........: " & CStr(NoNota), 48, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("GERADO CAIXA..: " & Trim(NmFuncionario), 48, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("DATA CAIXA....: " & FormatDateTime(DtAbertura, DateFormat.ShortDate), 48, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine(Texto.FixaTamanhoVariavel("SEQ. CAIXA....: " & CStr(NoSequencial), 48, " ", ContentAlignment.MiddleLeft))
                    sb.AppendLine("")
                    sb.AppendLine("")
                    sb.AppendLine(Texto.FixaTamanhoVariavel("--------------------------------------", 48, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine(Texto.FixaTamanhoVariavel(NmFuncionario, 48, " ", ContentAlignment.MiddleCenter))
                    sb.AppendLine("")
                    sb.AppendLine("")
                    ' Only model 1 adds the closing tag line.
                    If NoModeloImpressora = 1 Then
                        sb.AppendLine("<gui></gui>")
                    End If
                End If
            End If
            ' Returns the gift slip text.
            Return sb.ToString()

        End Function

    End Class

End Namespace
