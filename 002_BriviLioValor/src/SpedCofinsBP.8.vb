' Builds the pipe-delimited C170, C175 and C180 lines of block C of a SPED PIS/COFINS text file
' and appends them to a StringBuilder owned by the caller. Each method gets a data object from
' FabricaDeDados and runs a query on the shared BDados to obtain a DbDataReader. It formats each
' row's columns with VB Format, appends one line per row, and increments the class counters
' QtLinhasBlocoC and the per-record counter. C170 first copies its rows into VOs with DBNull
' defaults and closes the reader, then chooses values by NoOperacao, NoSituacao and the company
' tax option held in Contexto. C180 calls C181 and C185 after each of its lines, so those lines
' land right after it. Every method rewraps failures in a new Exception naming the record and
' closes its reader in Finally.
Imports BriviLio.Valor.Comercial.SpedCofins
Imports BriviLio.Valor.OFX

Partial Public Class SpedCofinsBP    

    ''' <summary>
    ''' Writes one C170 line per item of the note identified by CdSequencialNota. NoOperacao 0 takes
    ''' the branches the code marks as entry notes, and any other value takes the outgoing-note
    ''' branches, where NoSituacao 0 decides whether tax fields carry values.
    ''' CumulativoLucroPesumido is compared with the company's NoOpcaoTributacaoReceitaFederal to
    ''' choose how the PIS/COFINS groups are filled.
    ''' </summary>
    Private Sub _geraRegistroC170(ByRef ConteudoArquivoStringBuilder As Text.StringBuilder,
                                  ByVal CdPessoaUsuaria As Integer,
                                  ByVal NoOperacao As Integer,
                                  ByVal CdSequencialNota As Integer,
                                  ByVal NoTipoSped As Integer,
                                  ByVal NoSituacao As Integer,
                                  ByVal CumulativoLucroPesumido As Integer)

        Dim SpedCofinsDAL As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL()
        ' Starts as Nothing so the Finally block can test it even when the query call itself
        ' throws before a reader exists.
        Dim dbrC170 As Data.Common.DbDataReader = Nothing
        ' Items are buffered here so the reader can be closed before any text is built.
        Dim ListaRegistroC170CofinsVO As New List(Of RegistroC170CofinsVO)
        Dim ConteudoArquivoString As String
        Dim Registro0500CofinsVO As New Registro0500CofinsVO

        Try
            'Carrego os itens da nota fiscal
            dbrC170 = SpedCofinsDAL._registroSpedC170(BDados, CdPessoaUsuaria, NoOperacao, CdSequencialNota, NoTipoSped)
            'Transfiro o DataReader para minha estrutura de lista
            While (dbrC170.Read())
                ' A fresh VO for each row; reusing one instance would leave every list entry
                ' pointing at the same object with the last row's values.
                Dim RegistroC170CofinsVO As New RegistroC170CofinsVO
                With RegistroC170CofinsVO
                    ' Each column is tested against DBNull and replaced by 0, or by Nothing or
                    ' String.Empty for text columns, so the Format calls and arithmetic below
                    ' never receive DBNull.
                    If dbrC170("NoItem") IsNot DBNull.Value Then .NoItem = dbrC170("NoItem") Else .NoItem = 0
                    If dbrC170("CdProduto") IsNot DBNull.Value Then .CdProduto = dbrC170("CdProduto") Else .CdProduto = 0
                    If dbrC170("QtUnidade") IsNot DBNull.Value Then .QtUnidade = dbrC170("QtUnidade") Else .QtUnidade = 0
                    If dbrC170("CdUnidade") IsNot DBNull.Value Then .CdUnidade = dbrC170("CdUnidade") Else .CdUnidade = 0
                    If dbrC170("VlTotal") IsNot DBNull.Value Then .VlTotal = dbrC170("VlTotal") Else .VlTotal = 0
                    If dbrC170("VlTotalProduto") IsNot DBNull.Value Then .VlTotalProduto = dbrC170("VlTotalProduto") Else .VlTotalProduto = 0
                    If dbrC170("VlDescontoItem") IsNot DBNull.Value Then .VlDescontoItem = dbrC170("VlDescontoItem") Else .VlDescontoItem = 0
                    If dbrC170("NoLancadoNoEstoque") IsNot DBNull.Value Then .NoLancadoNoEstoque = dbrC170("NoLancadoNoEstoque") Else .NoLancadoNoEstoque = 0
                    If dbrC170("NoSitTributaria") IsNot DBNull.Value Then
                        ' A stored "056" is written as "060"; any other non-null value passes
                        ' through unchanged.
                        If dbrC170("NoSitTributaria") = "056" Then
                            .NoSitTributaria = "060"
                        Else
                            .NoSitTributaria = dbrC170("NoSitTributaria")
                        End If
                    Else
                        .NoSitTributaria = 0
                    End If
                    If dbrC170("NoTipoEntrada") IsNot DBNull.Value Then .NoTipoEntrada = dbrC170("NoTipoEntrada") Else .NoTipoEntrada = 0
                    If dbrC170("CdCfopItem") IsNot DBNull.Value Then .CdCfopItem = dbrC170("CdCfopItem") Else .CdCfopItem = 0
                    If dbrC170("VlBaseCalculoIcms") IsNot DBNull.Value Then .VlBaseCalculoIcms = dbrC170("VlBaseCalculoIcms") Else .VlBaseCalculoIcms = 0
                    If dbrC170("TxIcms") IsNot DBNull.Value Then .TxIcms = dbrC170("TxIcms") Else .TxIcms = 0
                    If dbrC170("VlIcms") IsNot DBNull.Value Then .VlIcms = dbrC170("VlIcms") Else .VlIcms = 0
                    ' Unlike the numeric columns, a null CST becomes Nothing. Every PIS/COFINS
                    ' branch below calls PadLeft on NoCst, so items are expected to have this
                    ' column filled, or the Catch rewraps the resulting exception.
                    If dbrC170("NoCstPisCofins") IsNot DBNull.Value Then .NoCst = dbrC170("NoCstPisCofins") Else .NoCst = Nothing
                    If dbrC170("VlBCPis") IsNot DBNull.Value Then .VlBCPis = dbrC170("VlBCPis") Else .VlBCPis = 0
                    If dbrC170("VlPis") IsNot DBNull.Value Then .VlPis = dbrC170("VlPis") Else .VlPis = 0
                    If dbrC170("VlBCCofins") IsNot DBNull.Value Then .VlBCCofins = dbrC170("VlBCCofins") Else .VlBCCofins = 0
                    If dbrC170("VlCofins") IsNot DBNull.Value Then .VlCofins = dbrC170("VlCofins") Else .VlCofins = 0
                    If dbrC170("TxDescontoItem") IsNot DBNull.Value Then .TxDescontoItem = dbrC170("TxDescontoItem") Else .TxDescontoItem = 0
                    ' The String.Empty default still takes the empty-field branch at the end,
                    ' because VB's = treats Nothing and "" as equal for strings.
                    If dbrC170("DsIdentificacaoContaContabil") IsNot DBNull.Value Then .DsIdentificacaoContaContabil = dbrC170("DsIdentificacaoContaContabil") Else .DsIdentificacaoContaContabil = String.Empty
                End With
                ListaRegistroC170CofinsVO.Add(RegistroC170CofinsVO)
            End While
            ' Closes the reader once all rows are read; if the loop stops on an exception, the
            ' Finally block closes it instead.
            If dbrC170 IsNot Nothing Then dbrC170.Close()

            'Gero as linhas do registro C170
            For Each RegistroC170Cofins In ListaRegistroC170CofinsVO
                ' Each item starts a new line that opens with the record tag and ends with a pipe
                ' after its last field, as in "|C170|1|123||...".
                ConteudoArquivoString = String.Empty
                ConteudoArquivoString &= "|C170|"
                ConteudoArquivoString &= RegistroC170Cofins.NoItem & "|"
                ConteudoArquivoString &= RegistroC170Cofins.CdProduto & "|"
                ' The third data field is always written empty.
                ConteudoArquivoString &= "|"
                ' Writes the quantity with five decimals, so 2.5 becomes "2.50000", using the
                ' current culture's decimal separator.
                ConteudoArquivoString &= Format(RegistroC170Cofins.QtUnidade, "######0.00000") & "|"
                ConteudoArquivoString &= RegistroC170Cofins.CdUnidade & "|"

                If RegistroC170Cofins.VlTotal < 0 Then
                    If NoOperacao = 0 Then
                    Else
                        'Nota Fiscal não de entrada
                    End If
                End If

                ' The item value field takes VlTotalProduto; VlTotal is used in the PIS/COFINS
                ' base computations further down.
                ConteudoArquivoString &= Format(RegistroC170Cofins.VlTotalProduto, "########0.00") & "|"
                ConteudoArquivoString &= "|" 'CodigoDeclaracaoImportacaoDI
                ' Falls back to 0 when the column is null.
                ConteudoArquivoString &= RegistroC170Cofins.NoLancadoNoEstoque & "|"

                ' Chooses the situation code. For entry notes, "000" stays "000" only when
                ' NoTipoEntrada is 0 and otherwise becomes "090", the codes 010, 020, 030 and 070
                ' also become "090", and any other code passes through; for example "020" writes
                ' "090|". For outgoing notes the stored code is written only when NoSituacao is 0,
                ' and the field is left empty otherwise.
                If NoOperacao = 0 Then
                    'Nota de entrada 
                    If RegistroC170Cofins.NoSitTributaria = "000" Then
                        If RegistroC170Cofins.NoTipoEntrada = 0 Then 'Revenda
                            ConteudoArquivoString &= Format(RegistroC170Cofins.NoSitTributaria, "000") & "|"
                        Else
                            ConteudoArquivoString &= "090" & "|"
                        End If
                    ElseIf RegistroC170Cofins.NoSitTributaria = "010" OrElse
                        RegistroC170Cofins.NoSitTributaria = "020" OrElse
                        RegistroC170Cofins.NoSitTributaria = "030" OrElse
                        RegistroC170Cofins.NoSitTributaria = "070" Then
                        ConteudoArquivoString &= "090" & "|"
                    Else
                        ConteudoArquivoString &= Format(RegistroC170Cofins.NoSitTributaria, "000") & "|"
                    End If
                Else
                    If NoSituacao = 0 Then
                        ConteudoArquivoString &= Format(RegistroC170Cofins.NoSitTributaria, "000") & "|"
                    Else
                        ConteudoArquivoString &= "|"
                    End If
                End If

                ' This test ignores NoOperacao, so entry notes with a non-zero NoSituacao also get
                ' an empty CFOP field.
                If NoSituacao = 0 Then
                    ConteudoArquivoString &= RegistroC170Cofins.CdCfopItem & "|"
                Else
                    ConteudoArquivoString &= "|"
                End If

                ' One empty field comes before the ICMS base, rate and value trio.
                ConteudoArquivoString &= "|" 'Código da Natureza da Base de Cálculo do Crédito 
                ' Entry notes keep the ICMS trio only in the same "000" with NoTipoEntrada 0 case
                ' that kept "000" above, and write "0.00|0.00|0.00|" otherwise. Outgoing notes
                ' write the values when NoSituacao is 0 and three empty fields otherwise, so zeros
                ' and empty fields are not interchangeable here.
                If NoOperacao = 0 Then
                    'Nota de entrada 
                    If RegistroC170Cofins.NoSitTributaria = "000" And RegistroC170Cofins.NoTipoEntrada = 0 Then
                        ConteudoArquivoString &= Format(RegistroC170Cofins.VlBaseCalculoIcms, "########0.00") & "|"
                        ' The rate uses two decimals, so 18 becomes "18.00".
                        ConteudoArquivoString &= Format(RegistroC170Cofins.TxIcms, "##0.00") & "|"
                        ConteudoArquivoString &= Format(RegistroC170Cofins.VlIcms, "########0.00") & "|"
                    Else

                        ConteudoArquivoString &= Format(0, "########0.00") & "|"
                        ConteudoArquivoString &= Format(0, "##0.00") & "|"
                        ConteudoArquivoString &= Format(0, "########0.00") & "|"
                    End If
                Else
                    If NoSituacao = 0 Then
                        ConteudoArquivoString &= Format(RegistroC170Cofins.VlBaseCalculoIcms, "########0.00") & "|"
                        ConteudoArquivoString &= Format(RegistroC170Cofins.TxIcms, "##0.00") & "|"
                        ConteudoArquivoString &= Format(RegistroC170Cofins.VlIcms, "########0.00") & "|"
                    Else
                        ConteudoArquivoString &= "|"
                        ConteudoArquivoString &= "|"
                        ConteudoArquivoString &= "|"
                    End If
                End If
                ' Nine fixed fields follow for every item: one empty, "0", four empty, "0" and two
                ' empty.
                ConteudoArquivoString &= "|"
                ConteudoArquivoString &= "0|"
                ConteudoArquivoString &= "|"
                ConteudoArquivoString &= "|"
                ConteudoArquivoString &= "|"
                ConteudoArquivoString &= "|"
                ConteudoArquivoString &= "0|"
                ConteudoArquivoString &= "|"
                ConteudoArquivoString &= "|"

                ' The company option decides the PIS/COFINS block. When it matches
                ' CumulativoLucroPesumido, outgoing notes apply the company rates TxPis and
                ' TxCofins to a computed base. Otherwise entry notes use the per-item stored bases
                ' and amounts, and outgoing notes compute values only for CST 1 to 3.
                If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = CumulativoLucroPesumido Then
                    ' Each tax group has six fields: CST padded to two digits, base, rate, two
                    ' empty fields and amount. Entry notes here write the CST with zero base, rate
                    ' and amount in both groups.
                    If NoOperacao = 0 Then
                        'Nota de entrada
                        ConteudoArquivoString &= RegistroC170Cofins.NoCst.PadLeft(2, "0") & "|"
                        ConteudoArquivoString &= "0|" 'VlBaseCalculoPis
                        ConteudoArquivoString &= "0|" 'TxPis
                        ConteudoArquivoString &= "|" 'QtTotalVendidoEBonificado
                        ConteudoArquivoString &= "|" ' PisValorDoAPurar
                        ConteudoArquivoString &= "0|" ' PisValorDoRecolher
                        'COFINS
                        ConteudoArquivoString &= RegistroC170Cofins.NoCst.PadLeft(2, "0") & "|"  'Nota de entrada
                        ConteudoArquivoString &= "0|" 'VlBaseCalculoCofins
                        ConteudoArquivoString &= "0|" 'TxCofins
                        ConteudoArquivoString &= "|" 'QtTotalVendidoEBonificado
                        ConteudoArquivoString &= "|" ' CofinsValorDoAPurar
                        ConteudoArquivoString &= "0|" ' CofinsValorDoRecolher
                    Else
                        ' The base is VlTotal − VlDescontoItem − Round(VlTotal × TxDescontoItem /
                        ' 100, 2). For example, VlTotal 100, VlDescontoItem 5 and TxDescontoItem 2
                        ' give 100 − 5 − 2.00 = 93.00.
                        If NoSituacao = 0 Then
                            'PIS
                            ConteudoArquivoString &= RegistroC170Cofins.NoCst.PadLeft(2, "0") & "|"
                            ConteudoArquivoString &= Format(((RegistroC170Cofins.VlTotal - RegistroC170Cofins.VlDescontoItem) - Math.Round(((RegistroC170Cofins.VlTotal * RegistroC170Cofins.TxDescontoItem) / 100), 2)), "########0.00") & "|" 'VlBaseCalculoPis
                            ConteudoArquivoString &= Format(Contexto.EmpresaUsuariaBO.TxPis, "##0.00") & "|" 'TxPis
                            ConteudoArquivoString &= "|" 'QtTotalVendidoEBonificado
                            ConteudoArquivoString &= "|" ' PisValorDoAPurar
                            ' The amount is base × TxPis / 100, rounded only by Format. A base of
                            ' 93 with TxPis 1.65 gives 1.5345, written as "1.53".
                            ConteudoArquivoString &= Format((((RegistroC170Cofins.VlTotal - RegistroC170Cofins.VlDescontoItem) - Math.Round(((RegistroC170Cofins.VlTotal * RegistroC170Cofins.TxDescontoItem) / 100), 2)) * (Contexto.EmpresaUsuariaBO.TxPis / 100)), "########0.00") & "|" ' PisValorDoRecolher()
                            'COFINS
                            ConteudoArquivoString &= RegistroC170Cofins.NoCst.PadLeft(2, "0") & "|"
                            ConteudoArquivoString &= Format(((RegistroC170Cofins.VlTotal - RegistroC170Cofins.VlDescontoItem) - Math.Round(((RegistroC170Cofins.VlTotal * RegistroC170Cofins.TxDescontoItem) / 100), 2)), "########0.00") & "|" 'VlBaseCalculoCofins
                            ConteudoArquivoString &= Format(Contexto.EmpresaUsuariaBO.TxCofins, "##0.00") & "|" 'TxCofins
                            ConteudoArquivoString &= "|" 'QtTotalVendidoEBonificado
                            ConteudoArquivoString &= "|" 'CofinsValorDoAPurar
                            ' The same base with the COFINS rate: 93 × 7.6 / 100 = 7.068, written
                            ' as "7.07".
                            ConteudoArquivoString &= Format((((RegistroC170Cofins.VlTotal - RegistroC170Cofins.VlDescontoItem) - Math.Round(((RegistroC170Cofins.VlTotal * RegistroC170Cofins.TxDescontoItem) / 100), 2)) * (Contexto.EmpresaUsuariaBO.TxCofins / 100)), "########0.00") & "|" 'CofinsValorDoRecolher
                        Else
                            'PIS
                            ConteudoArquivoString &= RegistroC170Cofins.NoCst.PadLeft(2, "0") & "|"
                            ' With a non-zero NoSituacao the CST is still written, but base, rate
                            ' and amount are all zero.
                            ConteudoArquivoString &= "0|" 'VlBaseCalculoPis
                            ConteudoArquivoString &= "0|" 'TxPis
                            ConteudoArquivoString &= "|" 'QtTotalVendidoEBonificado
                            ConteudoArquivoString &= "|" ' PisValorDoAPurar
                            ConteudoArquivoString &= "0|" ' PisValorDoRecolher
                            'COFINS
                            ConteudoArquivoString &= RegistroC170Cofins.NoCst.PadLeft(2, "0") & "|"
                            ConteudoArquivoString &= "0|" 'VlBaseCalculoCofins
                            ConteudoArquivoString &= "0|" 'TxCofins
                            ConteudoArquivoString &= "|" 'QtTotalVendidoEBonificado
                            ConteudoArquivoString &= "|" ' CofinsValorDoAPurar
                            ConteudoArquivoString &= "0|" ' CofinsValorDoRecolher
                        End If
                    End If
                Else
                    ' NoCst is compared with numbers here, so both "70" and 70 match. CST 70 to 75
                    ' on entry notes produce zero groups in both taxes.
                    If NoOperacao = 0 Then
                        'Nota de entrada
                        If RegistroC170Cofins.NoCst = 70 Or RegistroC170Cofins.NoCst = 71 Or RegistroC170Cofins.NoCst = 72 Or RegistroC170Cofins.NoCst = 73 Or RegistroC170Cofins.NoCst = 74 Or RegistroC170Cofins.NoCst = 75 Then
                            'PIS
                            ConteudoArquivoString &= RegistroC170Cofins.NoCst.PadLeft(2, "0") & "|"
                            ConteudoArquivoString &= "0|" 'VlBaseCalculoPis
                            ConteudoArquivoString &= "0|" 'TxPis
                            ConteudoArquivoString &= "|" 'QtTotalVendidoEBonificado
                            ConteudoArquivoString &= "|" ' PisValorDoAPurar
                            ConteudoArquivoString &= "0|" ' PisValorDoRecolher
                            'COFINS
                            ConteudoArquivoString &= RegistroC170Cofins.NoCst.PadLeft(2, "0") & "|"  'Nota de entrada
                            ConteudoArquivoString &= "0|" 'VlBaseCalculoCofins
                            ConteudoArquivoString &= "0|" 'TxCofins
                            ConteudoArquivoString &= "|" 'QtTotalVendidoEBonificado
                            ConteudoArquivoString &= "|" ' CofinsValorDoAPurar
                            ConteudoArquivoString &= "0|" ' CofinsValorDoRecolher
                        Else
                            ' Only VlPis is tested; when it is 0, both the PIS and COFINS groups
                            ' are zeroed even if VlCofins is not.
                            If RegistroC170Cofins.VlPis = 0 Then
                                'PIS
                                ConteudoArquivoString &= RegistroC170Cofins.NoCst.PadLeft(2, "0") & "|"
                                ConteudoArquivoString &= "0|" 'VlBaseCalculoPis
                                ConteudoArquivoString &= "0|" 'TxPis
                                ConteudoArquivoString &= "|" 'QtTotalVendidoEBonificado
                                ConteudoArquivoString &= "|" ' PisValorDoAPurar
                                ConteudoArquivoString &= "0|" ' PisValorDoRecolher
                                'COFINS
                                ConteudoArquivoString &= RegistroC170Cofins.NoCst.PadLeft(2, "0") & "|"  'Nota de entrada
                                ConteudoArquivoString &= "0|" 'VlBaseCalculoCofins
                                ConteudoArquivoString &= "0|" 'TxCofins
                                ConteudoArquivoString &= "|" 'QtTotalVendidoEBonificado
                                ConteudoArquivoString &= "|" ' CofinsValorDoAPurar
                                ConteudoArquivoString &= "0|" ' CofinsValorDoRecolher
                            Else
                                'PIS
                                ConteudoArquivoString &= RegistroC170Cofins.NoCst.PadLeft(2, "0") & "|"
                                ' The base and amount come from the item row, while the rate comes
                                ' from company settings. Nothing here checks that rate × base
                                ' matches the stored amount.
                                ConteudoArquivoString &= Format(RegistroC170Cofins.VlBCPis, "########0.00") & "|" 'VlBaseCalculoPisRetido
                                ConteudoArquivoString &= Format(Contexto.EmpresaUsuariaBO.TxPis, "##0.00") & "|" 'TxPis
                                ConteudoArquivoString &= "|" 'QtTotalVendidoEBonificado
                                ConteudoArquivoString &= "|" ' PisValorDoAPurar
                                ConteudoArquivoString &= Format(RegistroC170Cofins.VlPis, "########0.00") & "|" ' PisValorDoRecolher()
                                'COFINS
                                ConteudoArquivoString &= RegistroC170Cofins.NoCst.PadLeft(2, "0") & "|"
                                ConteudoArquivoString &= Format(RegistroC170Cofins.VlBCCofins, "########0.00") & "|" 'VlBaseCalculoCofins
                                ConteudoArquivoString &= Format(Contexto.EmpresaUsuariaBO.TxCofins, "##0.00") & "|" 'TxCofins
                                ConteudoArquivoString &= "|" 'QtTotalVendidoEBonificado
                                ConteudoArquivoString &= "|" 'CofinsValorDoAPurar
                                ConteudoArquivoString &= Format(RegistroC170Cofins.VlCofins, "########0.00") & "|" 'CofinsValorDoRecolher
                            End If
                        End If
                    Else
                        ' Outgoing notes get computed values only when NoSituacao is 0 and NoCst
                        ' is numerically 1, 2 or 3, so "01" counts as 1. Any other CST, for
                        ' example "06", writes "06|0|0|||0|" for each group.
                        If NoSituacao = 0 And RegistroC170Cofins.NoCst >= 1 And RegistroC170Cofins.NoCst <= 3 Then
                            'PIS
                            ConteudoArquivoString &= RegistroC170Cofins.NoCst.PadLeft(2, "0") & "|"
                            ' Uses the same base formula as the cumulative branch, so both
                            ' branches give 93.00 for the example above.
                            ConteudoArquivoString &= Format(((RegistroC170Cofins.VlTotal - RegistroC170Cofins.VlDescontoItem) - Math.Round(((RegistroC170Cofins.VlTotal * RegistroC170Cofins.TxDescontoItem) / 100), 2)), "########0.00") & "|" 'VlBaseCalculoPis
                            ConteudoArquivoString &= Format(Contexto.EmpresaUsuariaBO.TxPis, "##0.00") & "|" 'TxPis
                            ConteudoArquivoString &= "|" 'QtTotalVendidoEBonificado
                            ConteudoArquivoString &= "|" ' PisValorDoAPurar
                            ConteudoArquivoString &= Format((((RegistroC170Cofins.VlTotal - RegistroC170Cofins.VlDescontoItem) - Math.Round(((RegistroC170Cofins.VlTotal * RegistroC170Cofins.TxDescontoItem) / 100), 2)) * (Contexto.EmpresaUsuariaBO.TxPis / 100)), "########0.00") & "|" ' PisValorDoRecolher()

                            'COFINS
                            ConteudoArquivoString &= RegistroC170Cofins.NoCst.PadLeft(2, "0") & "|"
                            ConteudoArquivoString &= Format(((RegistroC170Cofins.VlTotal - RegistroC170Cofins.VlDescontoItem) - Math.Round(((RegistroC170Cofins.VlTotal * RegistroC170Cofins.TxDescontoItem) / 100), 2)), "########0.00") & "|" 'VlBaseCalculoCofins
                            ConteudoArquivoString &= Format(Contexto.EmpresaUsuariaBO.TxCofins, "##0.00") & "|" 'TxCofins
                            ConteudoArquivoString &= "|" 'QtTotalVendidoEBonificado
                            ConteudoArquivoString &= "|" 'CofinsValorDoAPurar
                            ConteudoArquivoString &= Format((((RegistroC170Cofins.VlTotal - RegistroC170Cofins.VlDescontoItem) - Math.Round(((RegistroC170Cofins.VlTotal * RegistroC170Cofins.TxDescontoItem) / 100), 2)) * (Contexto.EmpresaUsuariaBO.TxCofins / 100)), "########0.00") & "|" 'CofinsValorDoRecolher
                        Else
                            'PIS
                            ConteudoArquivoString &= RegistroC170Cofins.NoCst.PadLeft(2, "0") & "|"
                            ConteudoArquivoString &= "0|" 'VlBaseCalculoPis
                            ConteudoArquivoString &= "0|" 'TxPis
                            ConteudoArquivoString &= "|" 'QtTotalVendidoEBonificado
                            ConteudoArquivoString &= "|" ' PisValorDoAPurar
                            ConteudoArquivoString &= "0|" ' PisValorDoRecolher
                            'COFINS
                            ConteudoArquivoString &= RegistroC170Cofins.NoCst.PadLeft(2, "0") & "|"
                            ConteudoArquivoString &= "0|" 'VlBaseCalculoCofins
                            ConteudoArquivoString &= "0|" 'TxCofins
                            ConteudoArquivoString &= "|" 'QtTotalVendidoEBonificado
                            ConteudoArquivoString &= "|" ' CofinsValorDoAPurar
                            ConteudoArquivoString &= "0|" ' CofinsValorDoRecolher
                        End If
                    End If
                End If

                ' Nothing and String.Empty both produce an empty last field; any other value is
                ' written as it is.
                If RegistroC170Cofins.DsIdentificacaoContaContabil = Nothing Then
                    ConteudoArquivoString &= "|"
                Else
                    ConteudoArquivoString &= RegistroC170Cofins.DsIdentificacaoContaContabil & "|"
                End If

                ' Class-level counters: QtLinhasBlocoC counts every block C line written by these
                ' generators, and QtRegistroC170 counts only this record. Both are incremented
                ' exactly once per line appended.
                QtLinhasBlocoC += 1
                QtRegistroC170 += 1
                ' AppendLine ends each record with Environment.NewLine.
                ConteudoArquivoStringBuilder.AppendLine(ConteudoArquivoString)
            Next
        Catch ex As Exception
            ' Any failure, including a conversion of a row value, is rethrown with the note
            ' sequence prepended to the original message. The original exception is not attached
            ' as InnerException.
            Throw New Exception("Houve um erro quando estava sendo gerado os registros C170 (Itens de NF); Cd_SequencialNota: " & CdSequencialNota & ex.Message)
        Finally
            If dbrC170 IsNot Nothing Then dbrC170.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Writes one C175 line per row returned for the note, straight from the reader without
    ''' buffering. Columns are formatted with no DBNull defaults, so numeric columns are expected to
    ''' be filled.
    ''' </summary>
    Private Sub _geraRegistroC175(ByRef ConteudoArquivoStringBuilder As Text.StringBuilder,
                                  ByVal CdPessoaUsuaria As Integer,
                                  ByVal CdSequencialNota As Integer)

        Dim SpedCofinsDAL As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL()
        Dim ConteudoArquivoString As String
        Dim dbrC175 As Data.Common.DbDataReader = Nothing

        Try
            ' The reader stays open while every line is built and is closed only in Finally.
            dbrC175 = SpedCofinsDAL._registroSpedC175(BDados, CdPessoaUsuaria, CdSequencialNota)
            While (dbrC175.Read)
                ConteudoArquivoString = String.Empty
                ConteudoArquivoString &= "|C175|"
                ConteudoArquivoString &= dbrC175("CdCfopItem") & "|"
                ConteudoArquivoString &= Format(dbrC175("VlTotalProduto"), "########0.00") & "|"
                ConteudoArquivoString &= Format(dbrC175("VlDescontoItem"), "########0.00") & "|"
                ' The CST is formatted to two digits, so 1 becomes "01"; it is repeated before the
                ' COFINS group at the matching position.
                ConteudoArquivoString &= Format(dbrC175("NoCstPisCofins"), "00") & "|"
                ConteudoArquivoString &= Format(dbrC175("VlBCPis"), "########0.00") & "|"

                ' For CST 5 the literal "0,65" replaces the TxPis column. It is written with a
                ' comma whatever the culture, while the Format calls use the current culture's
                ' separator.
                If dbrC175("NoCstPisCofins") = 5 Then
                    ConteudoArquivoString &= "0,65|"
                Else
                    ConteudoArquivoString &= Format(dbrC175("TxPis"), "##0.00") & "|"
                End If
                ' Two empty fields sit between the rate and the amount, the same shape as the C170
                ' tax groups.
                ConteudoArquivoString &= "|"
                ConteudoArquivoString &= "|"
                ConteudoArquivoString &= Format(dbrC175("VlPis"), "########0.00") & "|"
                ConteudoArquivoString &= Format(dbrC175("NoCstPisCofins"), "00") & "|"
                ConteudoArquivoString &= Format(dbrC175("VlBCCofins"), "########0.00") & "|"

                ' For CST 5 the literal "3" replaces the TxCofins column, written with no
                ' decimals.
                If dbrC175("NoCstPisCofins") = 5 Then
                    ConteudoArquivoString &= "3|"
                Else
                    ConteudoArquivoString &= Format(dbrC175("TxCofins"), "##0.00") & "|"
                End If

                ConteudoArquivoString &= "|"
                ConteudoArquivoString &= "|"
                ConteudoArquivoString &= Format(dbrC175("VlCofins"), "########0.00") & "|"
                ' When the account identifier compares equal to Nothing, including an empty
                ' string, the field is left empty.
                If dbrC175("DsIdentificacaoContaContabil") = Nothing Then
                    ConteudoArquivoString &= "|"
                Else
                    ConteudoArquivoString &= dbrC175("DsIdentificacaoContaContabil") & "|"
                End If
                ' One more empty field follows the account identifier, so C175 lines end with an
                ' extra empty field after it.
                ConteudoArquivoString &= "|"
                ' Kept in step with the C170 counters: one increment of each per line appended.
                QtLinhasBlocoC += 1
                QtRegistroC175 += 1
                ConteudoArquivoStringBuilder.AppendLine(ConteudoArquivoString)
            End While
        Catch ex As Exception
            ' Unlike C170, this message carries no note sequence, only the record name and the
            ' original message.
            Throw New Exception("Houve um erro quando estava sendo gerado os registros C175 (Registro Analítico da NFCe); " & ex.Message)
        Finally
            If dbrC175 IsNot Nothing Then dbrC175.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Writes one C180 line per row of the DtInicio–DtFinal period, consolidated by CdProduto. Each
    ''' line is followed by that product's C181 and C185 lines, generated while this reader is still
    ''' open.
    ''' </summary>
    Private Sub _geraRegistroC180(ByRef ConteudoArquivoStringBuilder As Text.StringBuilder,
                                  ByVal CdPessoaUsuaria As Integer,
                                  ByVal DtInicio As Date,
                                  ByVal DtFinal As Date)

        Dim SpedCofinsDAL As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL()
        Dim ConteudoArquivoString As String
        Dim dbrC180 As Data.Common.DbDataReader = Nothing

        Try
            dbrC180 = SpedCofinsDAL._registroSpedC180(BDados, CdPessoaUsuaria, DtInicio, DtFinal)
            While (dbrC180.Read)
                ConteudoArquivoString = String.Empty
                ConteudoArquivoString &= "|C180|"
                ' The second field is the fixed value "55" on every line.
                ConteudoArquivoString &= "55|"
                ' Dates are written as day, month and four-digit year with no separators.
                ConteudoArquivoString &= Format(dbrC180("DtEmissaoInicial"), "ddMMyyyy") & "|"
                ConteudoArquivoString &= Format(dbrC180("DtEmissaoFinal"), "ddMMyyyy") & "|"
                ConteudoArquivoString &= CStr(dbrC180("CdProduto")) & "|"
                ' The classification is written only when its trimmed length is exactly 8
                ' characters, so " 12345678 " becomes "12345678" and "1234" leaves the field
                ' empty.
                If Len(Trim(dbrC180("DsClassificacaoFiscal"))) = 8 Then
                    ConteudoArquivoString &= Trim(dbrC180("DsClassificacaoFiscal")) & "|"
                Else
                    ConteudoArquivoString &= "|"
                End If
                ' An empty field comes before the total.
                ConteudoArquivoString &= "|"
                ' The total uses two decimals and the current culture's separator.
                ConteudoArquivoString &= Format(dbrC180("VlTotal"), "########0.00") & "|"
                ' Counted before the child records, so QtLinhasBlocoC also grows through the C181
                ' and C185 calls.
                QtLinhasBlocoC += 1
                QtRegistroC180 += 1
                ConteudoArquivoStringBuilder.AppendLine(ConteudoArquivoString)

                'gera o C181 e C185
                _geraRegistroC181(ConteudoArquivoStringBuilder, CdPessoaUsuaria, dbrC180("CdProduto"), DtInicio, DtFinal)
                ' Both child generators receive the whole DtInicio–DtFinal range, not the row's
                ' emission dates, and C185 output follows C181 output for the same product.
                _geraRegistroC185(ConteudoArquivoStringBuilder, CdPessoaUsuaria, dbrC180("CdProduto"), DtInicio, DtFinal)
            End While
        Catch ex As Exception
            ' Exceptions raised inside the nested C181 or C185 calls are also caught here and
            ' rewrapped with the C180 message prefix.
            Throw New Exception("Houve um erro quando estava sendo gerado os registros C180 (Consolidação de Notas Fiscais Emitidas); " & ex.Message)
        Finally
            ' Runs after success or failure, so the reader is released even when a child generator
            ' throws.
            If dbrC180 IsNot Nothing Then dbrC180.Close()
        End Try
    End Sub

End Class
