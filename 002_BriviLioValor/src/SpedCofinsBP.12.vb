' Writes the D, F and M blocks of a pipe-delimited PIS/COFINS text file into a shared
' StringBuilder, one record per line. Each generator that reads data gets an ISpedCofinsDAL from
' FabricaDeDados, runs a query on BDados through a DbDataReader, and builds a line of the form
' |CODE|field|...|. For each line it writes, a generator also increments the block line counter
' and the per-record counter held on the class. Parent records call their child generators right
' after appending their own line, so D501 and D505 lines follow each D500 line, and the F-record
' generators run after the F010 line. The closing D990 and F990 records print the block line
' counter, so each must be called after every other record of its block.
Imports System.Text
Imports BriviLio.Valor.Comum

Partial Public Class SpedCofinsBP

#Region "Propriedades"

#End Region

#Region "Bloco D"

    ''' <summary>
    ''' Runs in two passes: it first copies every row of the D500 query into a list of
    ''' RegistroD500CofinsVO, then closes the reader and writes the lines. The second pass calls
    ''' D501 and D505, which open their own readers, so no reader from this query stays open while
    ''' those queries run on BDados.
    ''' </summary>
    Private Sub _geraRegistroD500(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date)

        Dim lsLinha As String
        Dim dalSpedPisCofins As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL()
        Dim drRegistroD500 As Common.DbDataReader = Nothing
        Dim lstRegistroD500 As New List(Of RegistroD500CofinsVO)

        Try

            With dalSpedPisCofins
                drRegistroD500 = ._registroSpedD500(BDados, CdPessoaUsuaria, DtInicio, DtFinal)

                Do While drRegistroD500.Read

                    Dim rgD500 As New RegistroD500CofinsVO

                    With rgD500

                        ' Each DBNull column falls back to a default: Nothing for Integer and Date
                        ' fields (0 and Date.MinValue), String.Empty for text, 0 for amounts. A
                        ' NULL CdFornecedor is therefore written later as "0".
                        If drRegistroD500("CdFornecedor") IsNot DBNull.Value Then .CdFornecedor = CType(drRegistroD500("CdFornecedor"), Integer) Else .CdFornecedor = Nothing
                        If drRegistroD500("DsModeloNF") IsNot DBNull.Value Then .DsModeloNF = CType(drRegistroD500("DsModeloNF"), String) Else .DsModeloNF = String.Empty
                        If drRegistroD500("DtSaida") IsNot DBNull.Value Then .DtSaida = CType(drRegistroD500("DtSaida"), Date) Else .DtSaida = Nothing
                        If drRegistroD500("DsSerie") IsNot DBNull.Value Then .DsSerie = CType(drRegistroD500("DsSerie"), String) Else .DsSerie = String.Empty
                        If drRegistroD500("CdSubSerie") IsNot DBNull.Value Then .CdSubSerie = CType(drRegistroD500("CdSubSerie"), Integer) Else .CdSubSerie = Nothing
                        If drRegistroD500("NoNota") IsNot DBNull.Value Then .NoNota = CType(drRegistroD500("NoNota"), Integer) Else .NoNota = Nothing
                        If drRegistroD500("DtEmissao") IsNot DBNull.Value Then .DtEmissao = CType(drRegistroD500("DtEmissao"), Date) Else .DtEmissao = Nothing
                        If drRegistroD500("VlTotal") IsNot DBNull.Value Then .VlTotal = CType(drRegistroD500("VlTotal"), Decimal) Else .VlTotal = 0
                        If drRegistroD500("VlDesconto") IsNot DBNull.Value Then .VlDesconto = CType(drRegistroD500("VlDesconto"), Decimal) Else .VlDesconto = 0
                        If drRegistroD500("VlTotalConsumido") IsNot DBNull.Value Then .VlTotalConsumido = CType(drRegistroD500("VlTotalConsumido"), Decimal) Else .VlTotalConsumido = 0
                        If drRegistroD500("VlIcms") IsNot DBNull.Value Then .VlIcms = CType(drRegistroD500("VlIcms"), Decimal) Else .VlIcms = 0
                        If drRegistroD500("VlNaoTributado") IsNot DBNull.Value Then .VlNaoTributado = CType(drRegistroD500("VlNaoTributado"), Decimal) Else .VlNaoTributado = 0
                        If drRegistroD500("VlCobradoNomeTerceiros") IsNot DBNull.Value Then .VlCobradoNomeTerceiros = CType(drRegistroD500("VlCobradoNomeTerceiros"), Decimal) Else .VlCobradoNomeTerceiros = 0
                        If drRegistroD500("VlOutrasDespesas") IsNot DBNull.Value Then .VlOutrasDespesas = CType(drRegistroD500("VlOutrasDespesas"), Decimal) Else .VlOutrasDespesas = 0
                        If drRegistroD500("VlBasCalIcms") IsNot DBNull.Value Then .VlBasCalIcms = CType(drRegistroD500("VlBasCalIcms"), Decimal) Else .VlBasCalIcms = 0
                        If drRegistroD500("VlPis") IsNot DBNull.Value Then .VlPis = CType(drRegistroD500("VlPis"), Decimal) Else .VlPis = 0
                        If drRegistroD500("VlCofins") IsNot DBNull.Value Then .VlCofins = CType(drRegistroD500("VlCofins"), Decimal) Else .VlCofins = 0
                        ' NoEntrada is the key passed to the D501 and D505 queries; a NULL here
                        ' becomes 0 and is passed through as 0.
                        If drRegistroD500("NoEntrada") IsNot DBNull.Value Then .NoEntrada = CType(drRegistroD500("NoEntrada"), Integer) Else .NoEntrada = Nothing

                    End With

                    lstRegistroD500.Add(rgD500)

                Loop

                ' Closing here, before the writing pass, is what frees the reader ahead of the
                ' child queries. The Finally block still guards the case where Read throws first.
                If Not drRegistroD500 Is Nothing Then
                    drRegistroD500.Close()
                End If

                For Each value As RegistroD500CofinsVO In lstRegistroD500

                    lsLinha = String.Empty

                    ' A row is written only when PIS or COFINS is positive. Rows where both are 0
                    ' produce no D500 line and no D501/D505 children.
                    If value.VlPis > 0 OrElse value.VlCofins > 0 Then

                        lsLinha = lsLinha & "|D500|"

                        lsLinha = lsLinha & "0|"  'CAMPO=2 INDICADOR DE OPERAÇÃO
                        lsLinha = lsLinha & "1|"  'CAMPO=3 INDICADOR DO EMITENTE
                        lsLinha = lsLinha & CType(value.CdFornecedor, String) & "|"  'CAMPO=4 - CÓDIGO DO PARTICIPANTE(FORNECEDOR/CLIENTE)
                        ' A single-character model is left-padded, so "6" becomes "06"; two
                        ' characters stay as they are.
                        lsLinha = lsLinha & value.DsModeloNF.PadLeft(2, "0") & "|"  'CAMPO=5 - CÓDIGO DO MODELO NOTA FISCAL
                        lsLinha = lsLinha & "00|"  'CAMPO=6 - CÓDIGO DA SITUAÇÃO DO DOCUMENTO FISCAL

                        ' An empty series leaves field 7 blank, giving "||" in the line. Otherwise
                        ' the series is trimmed before it is written.
                        If value.DsSerie = String.Empty Then
                            lsLinha = lsLinha & "|"
                        Else
                            lsLinha = lsLinha & Trim(value.DsSerie) & "|"  'CAMPO=7 - SÉRIE
                        End If

                        ' A sub-series of 0, which includes a NULL column, is written as an empty
                        ' field instead of "0".
                        If value.CdSubSerie = 0 Then
                            lsLinha = lsLinha & "|"
                        Else
                            lsLinha = lsLinha & CType(value.CdSubSerie, String) + "|"  'CAMPO 8 = SUB SÉRIE
                        End If

                        lsLinha = lsLinha & CType(value.NoNota, String) + "|"  'CAMPO=9 - NÚMERO DO DOCUMENTO 
                        ' Dates are written as two-digit day, two-digit month and four-digit year,
                        ' with no separators.
                        lsLinha = lsLinha & Format(value.DtEmissao, "ddMMyyyy") & "|"  'CAMPO=10 - DATA DA EMISSÃO 
                        lsLinha = lsLinha & Format(value.DtSaida, "ddMMyyyy") & "|"  ' CAMPO=11 - DATA DA SAÍDA, DA ENTRADA OU DA UTILIZAÇÃO DO SERVIÇO
                        ' The "########0.00" mask always keeps two decimals and at least one
                        ' integer digit, so 1234.5 becomes "1234.50" and 0.5 becomes "0.50".
                        ' Format uses the current culture for the decimal separator.
                        lsLinha = lsLinha & Format(value.VlTotal, "########0.00") & "|"  'CAMPO=12 - VALOR TOTAL
                        ' Optional amounts follow one rule: a positive value is formatted, while
                        ' zero or negative leaves the field empty. Field 14 (VlTotalConsumido) is
                        ' the exception and is always written, even as "0.00".
                        If value.VlDesconto > 0 Then
                            lsLinha = lsLinha & Format(value.VlDesconto, "########0.00") & "|"  'CAMPO=13 - VALOR DESCONTO
                        Else
                            lsLinha = lsLinha & "|"  'CAMPO=13 - VALOR DESCONTO
                        End If

                        lsLinha = lsLinha & Format(value.VlTotalConsumido, "########0.00") & "|"

                        If value.VlNaoTributado > 0 Then
                            lsLinha = lsLinha & Format(value.VlNaoTributado, "########0.00") & "|"
                        Else
                            lsLinha = lsLinha & "|"
                        End If

                        If value.VlCobradoNomeTerceiros > 0 Then
                            lsLinha = lsLinha & Format(value.VlCobradoNomeTerceiros, "########0.00") & "|"
                        Else
                            lsLinha = lsLinha & "|"
                        End If

                        If value.VlOutrasDespesas > 0 Then
                            lsLinha = lsLinha & Format(value.VlOutrasDespesas, "########0.00") & "|"
                        Else
                            lsLinha = lsLinha & "|"
                        End If

                        If value.VlBasCalIcms > 0 Then
                            lsLinha = lsLinha & Format(value.VlBasCalIcms, "########0.00") & "|"
                        Else
                            lsLinha = lsLinha & "|"
                        End If

                        If value.VlIcms > 0 Then
                            lsLinha = lsLinha & Format(value.VlIcms, "########0.00") & "|"
                        Else
                            lsLinha = lsLinha & "|"
                        End If

                        ' Adds one more empty field between the ICMS value and the PIS value, so
                        ' PIS and COFINS land in the positions after it.
                        lsLinha = lsLinha & "|"

                        If value.VlPis > 0 Then
                            lsLinha = lsLinha & Format(value.VlPis, "########0.00") & "|"
                        Else
                            lsLinha = lsLinha & "|"
                        End If

                        If value.VlCofins > 0 Then
                            lsLinha = lsLinha & Format(value.VlCofins, "########0.00") & "|"
                        Else
                            lsLinha = lsLinha & "|"
                        End If

                        ' Both counters advance once per written D500 line. The block counter is
                        ' what D990 later reports.
                        QtLinhasBlocoD = QtLinhasBlocoD + 1
                        QtRegistroD500 += 1

                        ConteudoArquivoStringBuilder.AppendLine(lsLinha)

                        ' The children are written immediately after their parent, so the file
                        ' keeps each D501/D505 group directly under its D500 line.
                        Call _geraRegistroD501(ConteudoArquivoStringBuilder, CdPessoaUsuaria, value.NoEntrada)
                        Call _geraRegistroD505(ConteudoArquivoStringBuilder, CdPessoaUsuaria, value.NoEntrada)

                    End If

                Next

            End With

        Catch ex As Exception
            ' Any failure, including one raised inside D501 or D505, is rethrown as a new
            ' Exception. Its message has the D500 prefix followed by the original message.
            Throw New Exception("Houve um erro quando estava sendo gerado os registros D500 (NF de Serviço de Comunicação e Telecomunicação; " & ex.Message)
        Finally
            If Not drRegistroD500 Is Nothing Then
                drRegistroD500.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when the D100 query for the period yields at least one row, and False
    ''' otherwise. Rows are never read; the reader is only opened, checked with HasRows, and closed.
    ''' </summary>
    Private Function _ExisteRegistroSpedD100(ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As Boolean

        Dim blRetorno As Boolean
        Dim dalSpedPisCofins As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL()
        Dim drRegistroD100 As Common.DbDataReader = Nothing

        Try

            With dalSpedPisCofins
                drRegistroD100 = ._registroSpedD100(BDados, CdPessoaUsuaria, DtInicio, DtFinal)

                If drRegistroD100.HasRows Then
                    blRetorno = True
                End If

            End With

        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo consultado se existe registro D100; " & ex.Message)
        Finally
            If Not drRegistroD100 Is Nothing Then
                drRegistroD100.Close()
            End If
        End Try

        ' blRetorno starts as False, so an empty result returns False. A failing query does not
        ' return; it raises the wrapped exception instead.
        Return blRetorno

    End Function

    ''' <summary>
    ''' Works like the D100 check against the D500 query. The person code sent to the query comes
    ''' from Contexto.CdPessoaUsuaria rather than from the CdPessoaUsuaria argument.
    ''' </summary>
    Private Function _ExisteRegistroSpedD500(ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As Boolean

        Dim blRetorno As Boolean
        Dim dalSpedPisCofins As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL()
        Dim drRegistroD500 As Common.DbDataReader = Nothing

        Try

            With dalSpedPisCofins
                drRegistroD500 = ._registroSpedD500(BDados, Contexto.CdPessoaUsuaria, DtInicio, DtFinal)

                If drRegistroD500.HasRows Then
                    blRetorno = True
                End If

            End With

        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo consultado se existe registro D500; " & ex.Message)
        Finally
            If Not drRegistroD500 Is Nothing Then
                drRegistroD500.Close()
            End If
        End Try

        Return blRetorno

    End Function

    ''' <summary>
    ''' Writes one D501 line for each row the query returns for the given NoEntrada. With no rows it
    ''' writes nothing and leaves the counters unchanged.
    ''' </summary>
    Private Sub _geraRegistroD501(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer)

        Dim lsLinha As String
        Dim dalSpedPisCofins As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL()
        Dim drRegistroD501 As Common.DbDataReader = Nothing

        Try

            With dalSpedPisCofins
                drRegistroD501 = ._registroSpedD501(BDados, CdPessoaUsuaria, NoEntrada)

                Do While drRegistroD501.Read

                    lsLinha = String.Empty

                    lsLinha = lsLinha & "|D501|"

                    ' The "00" mask pads the tax situation code to two digits, so 1 becomes "01".
                    lsLinha = lsLinha & Format(drRegistroD501("NoCstEntrada"), "00") & "|"  'CAMPO=2 CODIGO DA SITUACAO TRIBUTARIA
                    lsLinha = lsLinha & Format(drRegistroD501("VlTotal"), "########0.00") & "|"  'CAMPO=3 VALOR TOTAL ITEM SERVIÇO
                    ' The column value is concatenated as it comes from the reader, without any
                    ' format mask.
                    lsLinha = lsLinha & drRegistroD501("CdNaturezaBaseCalculo") & "|" 'CAMPO=4 CODIGO DA NATUREZA DA BASE DE CALCULO DO PIS E COFINS
                    lsLinha = lsLinha & Format(drRegistroD501("VlBaseCalculo"), "########0.00") & "|"  'CAMPO=5 VALOR DA BASE DE CALCULO PIS COFINS
                    ' The rate uses "#0.00", so 1.65 is written as "1.65" and 0.5 as "0.50".
                    lsLinha = lsLinha & Format(drRegistroD501("TxPis"), "#0.00") & "|" 'CAMPO=6 ALIQUOTA DO PIS
                    lsLinha = lsLinha & Format(drRegistroD501("VlPis"), "########0.00") & "|" 'CAMPO=7 VALOR DO PIS
                    ' The last field is the same configured account identifier on every D501 line,
                    ' taken from Contexto.ParametroSpedPisCofinsBO.
                    lsLinha = lsLinha & Contexto.ParametroSpedPisCofinsBO.DsIdentificacaoContaContabilD501 & "|"

                    QtLinhasBlocoD = QtLinhasBlocoD + 1
                    QtRegistroD501 += 1

                    ConteudoArquivoStringBuilder.AppendLine(lsLinha)

                Loop

            End With

        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros D501; " & ex.Message)
        Finally
            If Not drRegistroD501 Is Nothing Then
                drRegistroD501.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Mirrors D501 field for field, but it reads the COFINS rate and value and the D505 account
    ''' identifier instead of the PIS ones.
    ''' </summary>
    Private Sub _geraRegistroD505(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer)

        Dim lsLinha As String
        Dim dalSpedPisCofins As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL()
        Dim drRegistroD505 As Common.DbDataReader = Nothing

        Try

            With dalSpedPisCofins
                drRegistroD505 = ._registroSpedD505(BDados, CdPessoaUsuaria, NoEntrada)

                Do While drRegistroD505.Read

                    lsLinha = String.Empty
                    lsLinha = lsLinha & "|D505|"

                    lsLinha = lsLinha & Format(drRegistroD505("NoCstEntrada"), "00") & "|"  'CAMPO=2 CODIGO DA SITUACAO TRIBUTARIA
                    lsLinha = lsLinha & Format(drRegistroD505("VlTotal"), "########0.00") & "|"  'CAMPO=3 VALOR TOTAL ITEM SERVIÇO
                    lsLinha = lsLinha & drRegistroD505("CdNaturezaBaseCalculo") & "|" 'CAMPO=4 CODIGO DA NATUREZA DA BASE DE CALCULO DO PIS E COFINS
                    lsLinha = lsLinha & Format(drRegistroD505("VlBaseCalculo"), "########0.00") & "|"  'CAMPO=5 VALOR DA BASE DE CALCULO PIS COFINS
                    lsLinha = lsLinha & Format(drRegistroD505("TxCofins"), "#0.00") & "|" 'CAMPO=6 ALIQUOTA DO COFINS
                    lsLinha = lsLinha & Format(drRegistroD505("VlCofins"), "########0.00") & "|" 'CAMPO=7 VALOR DO COFINS
                    lsLinha = lsLinha & Contexto.ParametroSpedPisCofinsBO.DsIdentificacaoContaContabilD505 & "|"

                    QtLinhasBlocoD = QtLinhasBlocoD + 1
                    QtRegistroD505 += 1

                    ConteudoArquivoStringBuilder.AppendLine(lsLinha)

                Loop

            End With

        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros D505; " & ex.Message)
        Finally
            If Not drRegistroD505 Is Nothing Then
                drRegistroD505.Close()
            End If
        End Try

    End Sub

    Private Sub _geraRegistroD509(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer)

    End Sub

    Private Sub _geraRegistroD600(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer)

    End Sub

    Private Sub _geraRegistroD601(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer)

    End Sub

    Private Sub _geraRegistroD605(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer)

    End Sub

    Private Sub _geraRegistroD609(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer)

    End Sub

    ''' <summary>
    ''' The counter is incremented before the line is built, so the reported total includes the D990
    ''' line itself. If 7 block-D lines were already counted, it writes "|D990|8|".
    ''' </summary>
    Private Sub _geraRegistroD990(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder)

        Dim lsLinha As String

        QtLinhasBlocoD = QtLinhasBlocoD + 1
        QtRegistroD990 += 1

        lsLinha = String.Empty
        lsLinha = lsLinha & "|D990|"
        lsLinha = lsLinha & QtLinhasBlocoD & "|"

        ConteudoArquivoStringBuilder.AppendLine(lsLinha)

    End Sub

#End Region

#Region "Bloco F"

    ''' <summary>
    ''' Field 2 is "1" only when the company's NoTipoSpedPisCofins equals the
    ''' SpedPisCofinsIndividualizado value passed in; any other value writes "0".
    ''' </summary>
    Private Sub _geraRegistroF001(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal SpedPisCofinsIndividualizado As Integer)

        Dim lsLinha As String = String.Empty

        lsLinha = lsLinha & "|F001|"

        If Contexto.EmpresaUsuariaBO.NoTipoSpedPisCofins = SpedPisCofinsIndividualizado Then
            lsLinha = lsLinha & "1|"
        Else
            lsLinha = lsLinha & "0|"
        End If

        QtLinhasBlocoF += 1
        QtRegistroF001 += 1

        ConteudoArquivoStringBuilder.AppendLine(lsLinha)

    End Sub

    ''' <summary>
    ''' Writes the F010 line and then calls the F100 to F800 generators in a fixed order. Whatever
    ''' lines those generators write come after F010 and are counted in QtLinhasBlocoF. Only F100
    ''' and F550 receive the period dates.
    ''' </summary>
    Private Sub _geraRegistroF010(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer, ByVal CNPJ As String, ByVal DtInicio As Date, ByVal DtFinal As Date)

        Dim lsLinha As String = String.Empty

        lsLinha = lsLinha & "|F010|"
        ' The CNPJ is passed through ValidarCampo.RetirarMarcadores before it is written as the
        ' single field after the record code.
        lsLinha = lsLinha & BriviLio.Valor.Comum.ValidarCampo.RetirarMarcadores(CNPJ) & "|"

        QtLinhasBlocoF += 1
        QtRegistroF010 += 1

        ConteudoArquivoStringBuilder.AppendLine(lsLinha)

        Call _geraRegistroF100(ConteudoArquivoStringBuilder, DtInicio, DtFinal)
        Call _geraRegistroF120(ConteudoArquivoStringBuilder, CdPessoaUsuaria)
        Call _geraRegistroF130(ConteudoArquivoStringBuilder, CdPessoaUsuaria)
        Call _geraRegistroF150(ConteudoArquivoStringBuilder, CdPessoaUsuaria)
        Call _geraRegistroF200(ConteudoArquivoStringBuilder, CdPessoaUsuaria)
        Call _geraRegistroF500(ConteudoArquivoStringBuilder, CdPessoaUsuaria)
        Call _geraRegistroF510(ConteudoArquivoStringBuilder, CdPessoaUsuaria)
        Call _geraRegistroF525(ConteudoArquivoStringBuilder, CdPessoaUsuaria)
        Call _geraRegistroF550(ConteudoArquivoStringBuilder, CdPessoaUsuaria, DtInicio, DtFinal)
        Call _geraRegistroF560(ConteudoArquivoStringBuilder, CdPessoaUsuaria)
        Call _geraRegistroF600(ConteudoArquivoStringBuilder, CdPessoaUsuaria)
        Call _geraRegistroF700(ConteudoArquivoStringBuilder, CdPessoaUsuaria)
        Call _geraRegistroF800(ConteudoArquivoStringBuilder, CdPessoaUsuaria)

    End Sub

    Private Sub _geraRegistroF100(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal DtInicio As Date, ByVal DtFinal As Date)

    End Sub

    Private Sub _geraRegistroF111(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer)

    End Sub

    Private Sub _geraRegistroF120(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer)

    End Sub

    Private Sub _geraRegistroF129(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer)

    End Sub

    Private Sub _geraRegistroF130(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer)

    End Sub

    Private Sub _geraRegistroF139(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer)

    End Sub

    Private Sub _geraRegistroF150(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer)

    End Sub

    Private Sub _geraRegistroF200(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer)

    End Sub

    Private Sub _geraRegistroF205(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer)
        'Foi Descontinuado a partir de 01/01/2008  -  Substituído pelo registro F700
    End Sub

    Private Sub _geraRegistroF210(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer)
        'Foi Descontinuado a partir de 01/01/2008  -  Substituído pelo registro F700
    End Sub

    Private Sub _geraRegistroF211(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer)
        'Foi Descontinuado a partir de 01/01/2008  -  Substituído pelo registro F700
    End Sub

    Private Sub _geraRegistroF500(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer)

    End Sub

    Private Sub _geraRegistroF509(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer)
        'Foi Descontinuado a partir de 01/01/2013  -  Substituído pelo registro F550 e F559
    End Sub

    Private Sub _geraRegistroF510(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer)

    End Sub

    Private Sub _geraRegistroF519(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer)
        'Foi Descontinuado a partir de 01/01/2013  -  Substituído pelo registro F550 e F559
    End Sub

    Private Sub _geraRegistroF525(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer)

    End Sub

    ''' <summary>
    ''' Writes one F550 line per row of the period query. Each line holds a PIS half and a COFINS
    ''' half that reuse the same NoCstSaida and VlBaseCalculo columns.
    ''' </summary>
    Private Sub _geraRegistroF550(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date)

        Dim lsLinha As String
        Dim dalSpedPisCofins As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL()
        Dim drRegistroF550 As Common.DbDataReader = Nothing

        Try

            With dalSpedPisCofins
                drRegistroF550 = ._registroSpedF550(BDados, CdPessoaUsuaria, DtInicio, DtFinal)

                Do While drRegistroF550.Read

                    lsLinha = String.Empty

                    lsLinha = lsLinha & "|F550|"
                    lsLinha = lsLinha & Format(drRegistroF550("VlTotal"), "########0.00") & "|" ' CAMPO=2 Valor da operacao com Monitoramento Eletronico em caixa registradora
                    lsLinha = lsLinha & Format(drRegistroF550("NoCstSaida"), "00") & "|"  'CAMPO=3 CODIGO DA SITUACAO TRIBUTARIA
                    ' The base-calculation discount is always written as "0.00", both here and in
                    ' field 9.
                    lsLinha = lsLinha & Format(0, "########0.00") & "|" 'CAMPO=4 DESCONTO APLICADO A BASE DE CALCULO PIS/COFINS – com credito
                    lsLinha = lsLinha & Format(drRegistroF550("VlBaseCalculo"), "########0.00") & "|" 'CAMPO=5 VALOR DA BASE DE CALCULO PIS – com credito
                    ' The rates use "##0.00", so 7.6 is written as "7.60".
                    lsLinha = lsLinha & Format(drRegistroF550("TxPis"), "##0.00") & "|"  'CAMPO=6 ALIQUOTA DO PIS – com credito 
                    lsLinha = lsLinha & Format(drRegistroF550("VlPis"), "########0.00") & "|"  'CAMPO=7 VALOR DO PIS – com credito  
                    lsLinha = lsLinha & Format(drRegistroF550("NoCstSaida"), "00") & "|" 'CAMPO=8 CODIGO DA SITUACAO TRIBUTARIA ref. COFINS 
                    lsLinha = lsLinha & Format(0, "########0.00") & "|" 'CAMPO=9 DESCONTO APLICADO A BASE DE CALCULO COFINS – com credito
                    lsLinha = lsLinha & Format(drRegistroF550("VlBaseCalculo"), "########0.00") & "|" 'CAMPO=10 VALOR DA BASE DE CALCULO COFINS – com credito
                    lsLinha = lsLinha & Format(drRegistroF550("TxCofins"), "##0.00") & "|" 'CAMPO=11 ALIQUOTA DO COFINS – com credito
                    lsLinha = lsLinha & Format(drRegistroF550("VlCofins"), "########0.00") & "|" 'CAMPO=12 VALOR DO COFINS – com credito
                    lsLinha = lsLinha & drRegistroF550("CdModelo") & "|" 'CAMPO=13 MODELO DE REFERENCIA
                    lsLinha = lsLinha & drRegistroF550("CdCfop") & "|" 'CAMPO=14 CFOP
                    lsLinha = lsLinha & Contexto.ParametroSpedPisCofinsBO.DsIdentificacaoContaContabilF550 & "|" 'CAMPO=15 IDENTIFICACAO DA CONTA ANALÍTICA (CONTA CONTÁBIL)
                    ' The cost-center field is always empty, which makes the line end in "||".
                    lsLinha = lsLinha & "|" 'CAMPO=16 CODIGO DO CENTRO DE CUSTOS

                    QtLinhasBlocoF += 1
                    QtRegistroF550 += 1

                    ConteudoArquivoStringBuilder.AppendLine(lsLinha)

                Loop

            End With

        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros F550; " & ex.Message)
        Finally
            If Not drRegistroF550 Is Nothing Then
                drRegistroF550.Close()
            End If
        End Try

    End Sub

    Private Sub _geraRegistroF559(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer)

    End Sub

    Private Sub _geraRegistroF560(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer)

    End Sub

    Private Sub _geraRegistroF569(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer)

    End Sub

    Private Sub _geraRegistroF600(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer)

    End Sub

    Private Sub _geraRegistroF700(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer)

    End Sub

    Private Sub _geraRegistroF800(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer)

    End Sub

    ''' <summary>
    ''' As in D990, the count includes the F990 line itself. If the F block already has 3 lines, it
    ''' writes "|F990|4|".
    ''' </summary>
    Private Sub _geraRegistroF990(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder)

        Dim lsLinha As String

        QtLinhasBlocoF += 1
        QtRegistroF990 += 1

        lsLinha = String.Empty
        ' This assignment replaces the String.Empty set on the line before, so the record starts
        ' fresh with its code.
        lsLinha = "|F990|"
        lsLinha = lsLinha & QtLinhasBlocoF & "|"

        ConteudoArquivoStringBuilder.AppendLine(lsLinha)

    End Sub

#End Region

#Region "Bloco M"

    ''' <summary>
    ''' Always writes the fixed line "|M001|0|" and adds one line to the M block counters.
    ''' </summary>
    Private Sub _geraRegistroM001(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder)

        Dim lsLinha As String = String.Empty

        lsLinha = lsLinha & "|M001|"
        lsLinha = lsLinha & "0|"

        QtLinhasBlocoM += 1
        QtRegistroM001 += 1

        ConteudoArquivoStringBuilder.AppendLine(lsLinha)

    End Sub

#End Region

End Class
