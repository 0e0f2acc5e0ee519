' Builds the C185, C190 and C195 lines of a SPED fiscal text file, one note at a time, and appends
' each pipe-delimited line to a StringBuilder that the caller passes in. The two C185 methods and
' the C190 method follow one pattern. Each asks the data-access object from FabricaDeDados for a
' DbDataReader, copies every row into a list of value objects with a fallback for each null
' column, and closes the reader. It then formats one output line per list entry. Every written
' line increments QtLinhasBlocoC and a per-record counter on the class, so those totals stay in
' step with what was appended, while C195 runs no query and builds its single line from its
' arguments alone.
Imports System.Text

Partial Public Class SpedFiscalBP

#Region "Propriedades / Campos"
#End Region


#Region "Metodos Privados"
    ''' <summary>
    ''' Writes one C185 line per row returned by the DAL's _registroSpedC185Ate2020 query for the
    ''' note CdSequencialNota. Its mapping and formatting are identical to _geraRegistroC185, and
    ''' only the query differs, so a change to the line layout has to be made in both methods. When
    ''' the query returns no rows, nothing is appended and no counter moves.
    ''' </summary>
    Private Sub _geraRegistroC185Ate2020(ByRef ConteudoArquivoStringBuilder As StringBuilder, CdSequencialNota As Integer)
        Dim cDAL As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL
        Dim dr As System.Data.Common.DbDataReader = Nothing

        Dim oRegistroC185VOList As New List(Of RegistroC185VO)
        Dim LinhaDoc As String
        Try
            ' The query is scoped by the database handle BDados, the current user's
            ' CdPessoaUsuaria and the note's sequential code.
            dr = cDAL._registroSpedC185Ate2020(Me.BDados, Contexto.CdPessoaUsuaria, CdSequencialNota)
            ' All rows are read into the list first, so the reader can be closed before any text
            ' is built.
            Do While dr.Read
                Dim oRegistroC185VO As New RegistroC185VO
                With oRegistroC185VO
                    ' Every column is checked for DBNull and given a fallback: NoItem becomes 1,
                    ' the unit of measure becomes UN, the CST becomes empty, and the numeric codes
                    ' and unit values become 0.
                    If dr("NUM_ITEM") IsNot DBNull.Value Then
                        .NoItem = CInt(dr("NUM_ITEM"))
                    Else
                        .NoItem = 1
                    End If
                    If dr("COD_ITEM") IsNot DBNull.Value Then
                        .CdItem = CInt(dr("COD_ITEM"))
                    Else
                        .CdItem = 0
                    End If
                    If dr("CST_ICMS") IsNot DBNull.Value Then
                        .DsCSTICMS = dr("CST_ICMS")
                    Else
                        .DsCSTICMS = String.Empty
                    End If
                    If dr("CFOP") IsNot DBNull.Value Then
                        .CdCFOP = CInt(dr("CFOP"))
                    Else
                        .CdCFOP = 0
                    End If
                    If dr("COD_MOT_REST_COMPL") IsNot DBNull.Value Then
                        .DsMotivoRestComp = dr("COD_MOT_REST_COMPL")
                    Else
                        .DsMotivoRestComp = 0
                    End If
                    If dr("QUANT_CONV") IsNot DBNull.Value Then
                        .QtItem = CDec(dr("QUANT_CONV"))
                    Else
                        .QtItem = 0
                    End If
                    If dr("UNID") IsNot DBNull.Value Then
                        .DsUnidadeMedida = dr("UNID")
                    Else
                        .DsUnidadeMedida = "UN"
                    End If
                    If dr("VL_UNIT_CONV") IsNot DBNull.Value Then
                        .VlUnitario = CDec(dr("VL_UNIT_CONV"))
                    Else
                        .VlUnitario = 0
                    End If
                    If dr("VL_UNIT_ICMS_NA_OPERACAO_CONV") IsNot DBNull.Value Then
                        .VlUnitSeICMSNormal = CDec(dr("VL_UNIT_ICMS_NA_OPERACAO_CONV"))
                    Else
                        .VlUnitSeICMSNormal = 0
                    End If
                    If dr("VL_UNIT_ICMS_OP_ESTOQUE_CONV") IsNot DBNull.Value Then
                        .VlUnitMedioSeICMSNormal = CDec(dr("VL_UNIT_ICMS_OP_ESTOQUE_CONV"))
                    Else
                        .VlUnitMedioSeICMSNormal = 0
                    End If
                    If dr("VL_UNIT_ICMS_ST_ESTOQUE_CONV") IsNot DBNull.Value Then
                        .VlUnitMedioICMSST = CDec(dr("VL_UNIT_ICMS_ST_ESTOQUE_CONV"))
                    Else
                        .VlUnitMedioICMSST = 0
                    End If
                    If dr("VL_UNIT_FCP_ICMS_ST_ESTOQUE_CONV") IsNot DBNull.Value Then
                        .VlUnitFCPICMSST = CDec(dr("VL_UNIT_FCP_ICMS_ST_ESTOQUE_CONV"))
                    Else
                        .VlUnitFCPICMSST = 0
                    End If
                    If dr("VL_UNIT_ICMS_ST_CONV_REST") IsNot DBNull.Value Then
                        .VlUnitICMSSTRestitRessarcido = CDec(dr("VL_UNIT_ICMS_ST_CONV_REST"))
                    Else
                        .VlUnitICMSSTRestitRessarcido = 0
                    End If
                    If dr("VL_UNIT_FCP_ST_CONV_REST") IsNot DBNull.Value Then
                        .VlUnitFCPST = CDec(dr("VL_UNIT_FCP_ST_CONV_REST"))
                    Else
                        .VlUnitFCPST = 0
                    End If
                    If dr("VL_UNIT_ICMS_ST_CONV_COMPL") IsNot DBNull.Value Then
                        .VlUnitICMSSTComplemento = CDec(dr("VL_UNIT_ICMS_ST_CONV_COMPL"))
                    Else
                        .VlUnitICMSSTComplemento = 0
                    End If
                    If dr("VL_UNIT_FCP_ST_CONV_COMPL") IsNot DBNull.Value Then
                        .VlUnitFCPSTComplemento = CDec(dr("VL_UNIT_FCP_ST_CONV_COMPL"))
                    Else
                        .VlUnitFCPSTComplemento = 0
                    End If
                End With
                oRegistroC185VOList.Add(oRegistroC185VO)
            Loop
            ' Closes the reader as soon as reading ends. The Finally block closes it again, so the
            ' exception path also releases it.
            If dr IsNot Nothing Then
                dr.Close()
            End If
            For Each oRegistroC185VO As RegistroC185VO In oRegistroC185VOList
                LinhaDoc = String.Empty
                ' Field order is record tag, item number, item code, CST, CFOP, motive code,
                ' quantity, unit, and then the unit values, each followed by a separator.
                LinhaDoc = "|C185|"
                LinhaDoc &= CStr(oRegistroC185VO.NoItem) & "|"
                LinhaDoc &= CStr(oRegistroC185VO.CdItem) & "|"
                LinhaDoc &= oRegistroC185VO.DsCSTICMS & "|"
                LinhaDoc &= CStr(oRegistroC185VO.CdCFOP) & "|"
                LinhaDoc &= oRegistroC185VO.DsMotivoRestComp & "|"
                ' Quantities and unit values use the mask ######0.000000, which gives at least one
                ' integer digit and always six decimals: 2.5 becomes 2.500000. Format takes the
                ' decimal separator from the current culture.
                LinhaDoc &= Format(oRegistroC185VO.QtItem, "######0.000000") & "|"
                LinhaDoc &= oRegistroC185VO.DsUnidadeMedida & "|"

                LinhaDoc &= Format(oRegistroC185VO.VlUnitario, "######0.000000") & "|"

                LinhaDoc &= Format(oRegistroC185VO.VlUnitSeICMSNormal, "######0.000000") & "|"

                ' This extra separator leaves the field after VlUnitSeICMSNormal empty, ahead of
                ' the three stock-average values.
                LinhaDoc &= "|"
                LinhaDoc &= Format(oRegistroC185VO.VlUnitMedioSeICMSNormal, "######0.000000") & "|"
                LinhaDoc &= Format(oRegistroC185VO.VlUnitMedioICMSST, "######0.000000") & "|"
                LinhaDoc &= Format(oRegistroC185VO.VlUnitFCPICMSST, "######0.000000") & "|"

                ' The two restitution values, ICMS ST and FCP ST, are filled only when the motive
                ' code is exactly MG100. For any other code each becomes an empty field, so the
                ' column count stays the same for every line.
                If oRegistroC185VO.DsMotivoRestComp = "MG100" Then
                    LinhaDoc &= Format(oRegistroC185VO.VlUnitICMSSTRestitRessarcido, "######0.000000") & "|"
                Else
                    LinhaDoc &= "|"
                End If

                If oRegistroC185VO.DsMotivoRestComp = "MG100" Then
                    LinhaDoc &= Format(oRegistroC185VO.VlUnitFCPST, "######0.000000") & "|"
                Else
                    LinhaDoc &= "|"
                End If

                ' The complement ICMS ST field is filled only for motive MG300. A value of zero or
                ' below is written as the literal 0,000000 rather than through Format, so it
                ' always carries a comma whatever the culture.
                If oRegistroC185VO.DsMotivoRestComp = "MG300" Then
                    If oRegistroC185VO.VlUnitICMSSTComplemento > 0 Then
                        LinhaDoc &= Format(oRegistroC185VO.VlUnitICMSSTComplemento, "######0.000000") & "|"
                    Else
                        LinhaDoc = LinhaDoc & "0,000000|"
                    End If
                Else
                    LinhaDoc &= "|"
                End If

                ' For MG300 the complement FCP ST value goes through the mask with no
                ' positive-value check, so zero prints as formatted by the current culture.
                If oRegistroC185VO.DsMotivoRestComp = "MG300" Then
                    LinhaDoc &= Format(oRegistroC185VO.VlUnitFCPSTComplemento, "######0.000000") & "|"
                Else
                    LinhaDoc &= "|"
                End If

                ' Each line ends with the builder's newline and adds one to both the block C line
                ' total and the C185 count.
                ConteudoArquivoStringBuilder.AppendLine(LinhaDoc)
                Me.QtLinhasBlocoC += 1
                Me.QtRegistroC185 += 1
            Next 'Itens da nota
        Catch ex As Exception
            ' Rethrows as a new exception whose message names the record and the note's sequential
            ' code, followed by the original message text.
            Throw New Exception("Houve erro ao gerar os registros C185 (Informações complementares das operações de saída de mercadorias sujeitas à substituição tributária); Codigo Sequencial Nota: " & CdSequencialNota & ". " & ex.Message)
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Sub 'Fim - Gera Bloco C - REGISTRO: C185

    ''' <summary>
    ''' Writes C185 lines exactly as _geraRegistroC185Ate2020 does, but the rows come from the DAL's
    ''' _registroSpedC185 query instead. Both methods add to the same QtRegistroC185 counter.
    ''' </summary>
    Private Sub _geraRegistroC185(ByRef ConteudoArquivoStringBuilder As StringBuilder, CdSequencialNota As Integer)
        Dim cDAL As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL
        Dim dr As System.Data.Common.DbDataReader = Nothing

        Dim oRegistroC185VOList As New List(Of RegistroC185VO)
        Dim LinhaDoc As String
        Try
            ' Same arguments as the other C185 query: the database handle, the user's
            ' CdPessoaUsuaria and the note's sequential code.
            dr = cDAL._registroSpedC185(Me.BDados, Contexto.CdPessoaUsuaria, CdSequencialNota)
            ' Rows are buffered into the list, so the reader is finished with before formatting
            ' starts.
            Do While dr.Read
                Dim oRegistroC185VO As New RegistroC185VO
                With oRegistroC185VO

                    If dr("NUM_ITEM") IsNot DBNull.Value Then
                        .NoItem = CInt(dr("NUM_ITEM"))
                    Else
                        .NoItem = 1
                    End If
                    If dr("COD_ITEM") IsNot DBNull.Value Then
                        .CdItem = CInt(dr("COD_ITEM"))
                    Else
                        .CdItem = 0
                    End If
                    If dr("CST_ICMS") IsNot DBNull.Value Then
                        .DsCSTICMS = dr("CST_ICMS")
                    Else
                        .DsCSTICMS = String.Empty
                    End If
                    If dr("CFOP") IsNot DBNull.Value Then
                        .CdCFOP = CInt(dr("CFOP"))
                    Else
                        .CdCFOP = 0
                    End If
                    ' A null motive code falls back to 0, so neither the MG100 branch nor the
                    ' MG300 branch below applies to that row.
                    If dr("COD_MOT_REST_COMPL") IsNot DBNull.Value Then
                        .DsMotivoRestComp = dr("COD_MOT_REST_COMPL")
                    Else
                        .DsMotivoRestComp = 0
                    End If
                    If dr("QUANT_CONV") IsNot DBNull.Value Then
                        .QtItem = CDec(dr("QUANT_CONV"))
                    Else
                        .QtItem = 0
                    End If
                    If dr("UNID") IsNot DBNull.Value Then
                        .DsUnidadeMedida = dr("UNID")
                    Else
                        .DsUnidadeMedida = "UN"
                    End If
                    If dr("VL_UNIT_CONV") IsNot DBNull.Value Then
                        .VlUnitario = CDec(dr("VL_UNIT_CONV"))
                    Else
                        .VlUnitario = 0
                    End If
                    If dr("VL_UNIT_ICMS_NA_OPERACAO_CONV") IsNot DBNull.Value Then
                        .VlUnitSeICMSNormal = CDec(dr("VL_UNIT_ICMS_NA_OPERACAO_CONV"))
                    Else
                        .VlUnitSeICMSNormal = 0
                    End If
                    If dr("VL_UNIT_ICMS_OP_ESTOQUE_CONV") IsNot DBNull.Value Then
                        .VlUnitMedioSeICMSNormal = CDec(dr("VL_UNIT_ICMS_OP_ESTOQUE_CONV"))
                    Else
                        .VlUnitMedioSeICMSNormal = 0
                    End If
                    If dr("VL_UNIT_ICMS_ST_ESTOQUE_CONV") IsNot DBNull.Value Then
                        .VlUnitMedioICMSST = CDec(dr("VL_UNIT_ICMS_ST_ESTOQUE_CONV"))
                    Else
                        .VlUnitMedioICMSST = 0
                    End If
                    If dr("VL_UNIT_FCP_ICMS_ST_ESTOQUE_CONV") IsNot DBNull.Value Then
                        .VlUnitFCPICMSST = CDec(dr("VL_UNIT_FCP_ICMS_ST_ESTOQUE_CONV"))
                    Else
                        .VlUnitFCPICMSST = 0
                    End If
                    If dr("VL_UNIT_ICMS_ST_CONV_REST") IsNot DBNull.Value Then
                        .VlUnitICMSSTRestitRessarcido = CDec(dr("VL_UNIT_ICMS_ST_CONV_REST"))
                    Else
                        .VlUnitICMSSTRestitRessarcido = 0
                    End If
                    If dr("VL_UNIT_FCP_ST_CONV_REST") IsNot DBNull.Value Then
                        .VlUnitFCPST = CDec(dr("VL_UNIT_FCP_ST_CONV_REST"))
                    Else
                        .VlUnitFCPST = 0
                    End If
                    If dr("VL_UNIT_ICMS_ST_CONV_COMPL") IsNot DBNull.Value Then
                        .VlUnitICMSSTComplemento = CDec(dr("VL_UNIT_ICMS_ST_CONV_COMPL"))
                    Else
                        .VlUnitICMSSTComplemento = 0
                    End If
                    If dr("VL_UNIT_FCP_ST_CONV_COMPL") IsNot DBNull.Value Then
                        .VlUnitFCPSTComplemento = CDec(dr("VL_UNIT_FCP_ST_CONV_COMPL"))
                    Else
                        .VlUnitFCPSTComplemento = 0
                    End If
                End With
                oRegistroC185VOList.Add(oRegistroC185VO)
            Loop
            ' Early close after reading; the Finally block repeats it for the case where an
            ' exception interrupted the loop.
            If dr IsNot Nothing Then
                dr.Close()
            End If
            For Each oRegistroC185VO As RegistroC185VO In oRegistroC185VOList
                LinhaDoc = String.Empty
                LinhaDoc = "|C185|"
                LinhaDoc &= CStr(oRegistroC185VO.NoItem) & "|"
                LinhaDoc &= CStr(oRegistroC185VO.CdItem) & "|"
                LinhaDoc &= oRegistroC185VO.DsCSTICMS & "|"
                LinhaDoc &= CStr(oRegistroC185VO.CdCFOP) & "|"
                LinhaDoc &= oRegistroC185VO.DsMotivoRestComp & "|"
                ' Same six-decimal mask as the other C185 method, so output from either query
                ' lines up field for field.
                LinhaDoc &= Format(oRegistroC185VO.QtItem, "######0.000000") & "|"
                LinhaDoc &= oRegistroC185VO.DsUnidadeMedida & "|"

                LinhaDoc &= Format(oRegistroC185VO.VlUnitario, "######0.000000") & "|"

                LinhaDoc &= Format(oRegistroC185VO.VlUnitSeICMSNormal, "######0.000000") & "|"

                LinhaDoc &= "|"
                LinhaDoc &= Format(oRegistroC185VO.VlUnitMedioSeICMSNormal, "######0.000000") & "|"
                LinhaDoc &= Format(oRegistroC185VO.VlUnitMedioICMSST, "######0.000000") & "|"
                LinhaDoc &= Format(oRegistroC185VO.VlUnitFCPICMSST, "######0.000000") & "|"

                ' The restitution values appear only for motive MG100, and the complement values
                ' further down only for MG300. Every other code leaves all four as empty fields.
                If oRegistroC185VO.DsMotivoRestComp = "MG100" Then
                    LinhaDoc &= Format(oRegistroC185VO.VlUnitICMSSTRestitRessarcido, "######0.000000") & "|"
                Else
                    LinhaDoc &= "|"
                End If

                If oRegistroC185VO.DsMotivoRestComp = "MG100" Then
                    LinhaDoc &= Format(oRegistroC185VO.VlUnitFCPST, "######0.000000") & "|"
                Else
                    LinhaDoc &= "|"
                End If

                ' For MG300, a complement ICMS ST value that is not positive is replaced by the
                ' fixed text 0,000000.
                If oRegistroC185VO.DsMotivoRestComp = "MG300" Then
                    If oRegistroC185VO.VlUnitICMSSTComplemento > 0 Then
                        LinhaDoc &= Format(oRegistroC185VO.VlUnitICMSSTComplemento, "######0.000000") & "|"
                    Else
                        LinhaDoc = LinhaDoc & "0,000000|"
                    End If
                Else
                    LinhaDoc &= "|"
                End If

                If oRegistroC185VO.DsMotivoRestComp = "MG300" Then
                    LinhaDoc &= Format(oRegistroC185VO.VlUnitFCPSTComplemento, "######0.000000") & "|"
                Else
                    LinhaDoc &= "|"
                End If

                ' Each appended line counts toward both QtLinhasBlocoC and QtRegistroC185.
                ConteudoArquivoStringBuilder.AppendLine(LinhaDoc)
                Me.QtLinhasBlocoC += 1
                Me.QtRegistroC185 += 1
            Next 'Itens da nota
        Catch ex As Exception
            ' The message carries the note's sequential code, so a failure can be traced to the
            ' note that caused it.
            Throw New Exception("Houve erro ao gerar os registros C185 (Informações complementares das operações de saída de mercadorias sujeitas à substituição tributária); Codigo Sequencial Nota: " & CdSequencialNota & ". " & ex.Message)
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Sub 'Fim - Gera Bloco C - REGISTRO: C185

    ''' <summary>
    ''' Writes one C190 line per row from _registroSpedC190, which is queried with the note and
    ''' NoOperacao. NoSituacao is not passed to the query and only decides whether the amounts
    ''' printed are the real ones or zero.
    ''' </summary>
    Private Sub _geraRegistroC190(ByRef ConteudoArquivoStringBuilder As StringBuilder, CdSequencialNota As Integer, NoOperacao As Integer, NoSituacao As Integer)
        Dim cDAL As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL
        Dim dr As System.Data.Common.DbDataReader = Nothing

        Dim oRegistroC190VOList As New List(Of RegistroC190CofinsVO)
        Dim LinhaDoc As String
        Try
            dr = cDAL._registroSpedC190(Me.BDados, Contexto.CdPessoaUsuaria, CdSequencialNota, NoOperacao)
            ' Rows are copied into RegistroC190CofinsVO objects before the reader is closed and
            ' the lines are formatted.
            Do While dr.Read
                Dim oRegistroC190VO As New RegistroC190CofinsVO
                With oRegistroC190VO

                    ' A null CST defaults to 000, and every other column defaults to zero.
                    If dr("NoSitTributaria") IsNot DBNull.Value Then
                        .NoSitTributaria = dr("NoSitTributaria")
                    Else
                        .NoSitTributaria = "000"
                    End If
                    If dr("CdCfopItem") IsNot DBNull.Value Then
                        .CdCfopItem = dr("CdCfopItem")
                    Else
                        .CdCfopItem = 0
                    End If
                    If dr("VlBaseCalculoIcms") IsNot DBNull.Value Then
                        .VlBaseCalculoIcms = CDec(dr("VlBaseCalculoIcms"))
                    Else
                        .VlBaseCalculoIcms = 0
                    End If
                    If dr("TxIcms") IsNot DBNull.Value Then
                        .TxIcms = CDec(dr("TxIcms"))
                    Else
                        .TxIcms = 0
                    End If
                    If dr("VlTotal") IsNot DBNull.Value Then
                        .VlTotal = CDec(dr("VlTotal"))
                    Else
                        .VlTotal = 0
                    End If
                    If dr("VlBaseCalculoIcms") IsNot DBNull.Value Then
                        .VlBaseCalculoIcms = CDec(dr("VlBaseCalculoIcms"))
                    Else
                        .VlBaseCalculoIcms = 0
                    End If
                    If dr("VlIcms") IsNot DBNull.Value Then
                        .VlIcms = CDec(dr("VlIcms"))
                    Else
                        .VlIcms = 0
                    End If

                End With
                oRegistroC190VOList.Add(oRegistroC190VO)
            Loop
            ' Closes the reader before the output loop; the Finally block also covers the
            ' exception path.
            If dr IsNot Nothing Then
                dr.Close()
            End If

            For Each oRegistroC190VO As RegistroC190CofinsVO In oRegistroC190VOList
                LinhaDoc = String.Empty
                LinhaDoc &= "|"
                LinhaDoc &= "C190|"

                ' A CST longer than three characters keeps the three characters starting at index
                ' 1, and shorter values are left-padded with zeros. For example, 1060 becomes 060,
                ' 60 becomes 060 and 5 becomes 005.
                Dim CSTComString As String = oRegistroC190VO.NoSitTributaria
                If CSTComString.Length > 3 Then
                    CSTComString = CSTComString.Substring(1, 3)
                End If

                LinhaDoc &= CSTComString.PadLeft(3, "0"c) & "|"
                LinhaDoc &= CStr(oRegistroC190VO.CdCfopItem) & "|"
                ' The ICMS rate uses ##0.00, so 18 prints as 18.00 and 0 as 0.00, with the
                ' separator taken from the current culture.
                LinhaDoc &= Format(oRegistroC190VO.TxIcms, "##0.00") & "|"

                ' The total, ICMS base and ICMS amount are printed only when NoSituacao is 0, or
                ' when it is 8 and the company flag IcExportarItemNfeModelo55DeFaturamentoParaSped
                ' is set. Any other situation prints 0.00 in all three, so the line keeps its
                ' fields; for example, NoSituacao 2 with VlTotal 150 yields 0.00.
                If NoSituacao = 0 Or (NoSituacao = 8 And Contexto.EmpresaUsuariaBO.IcExportarItemNfeModelo55DeFaturamentoParaSped) Then
                    LinhaDoc &= Format(oRegistroC190VO.VlTotal, "########0.00") & "|"
                Else
                    LinhaDoc &= Format(0, "########0.00") & "|"
                End If
                ' Same situation test as the total, applied to the ICMS base.
                If NoSituacao = 0 Or (NoSituacao = 8 And Contexto.EmpresaUsuariaBO.IcExportarItemNfeModelo55DeFaturamentoParaSped) Then
                    LinhaDoc &= Format(oRegistroC190VO.VlBaseCalculoIcms, "########0.00") & "|"
                Else
                    LinhaDoc &= Format(0, "########0.00") & "|"
                End If
                ' Same situation test again, applied to the ICMS amount.
                If NoSituacao = 0 Or (NoSituacao = 8 And Contexto.EmpresaUsuariaBO.IcExportarItemNfeModelo55DeFaturamentoParaSped) Then
                    LinhaDoc &= Format(oRegistroC190VO.VlIcms, "########0.00") & "|"
                Else
                    LinhaDoc &= Format(0, "########0.00") & "|"
                End If

                ' The next four amount fields are always written as 0.00 whatever the row holds. A
                ' further separator after them leaves one final empty field.
                LinhaDoc &= Format(0, "########0.00") & "|"
                LinhaDoc &= Format(0, "########0.00") & "|"
                LinhaDoc &= Format(0, "########0.00") & "|"
                LinhaDoc &= Format(0, "########0.00") & "|"
                LinhaDoc = LinhaDoc & "|"
                ' Each line adds one to both QtLinhasBlocoC and QtRegistroC190.
                ConteudoArquivoStringBuilder.AppendLine(LinhaDoc)
                Me.QtLinhasBlocoC += 1
                Me.QtRegistroC190 += 1
            Next 'oRegistroC190VOList

        Catch ex As Exception
            ' The wrapped message names the C190 record and the note's sequential code, followed
            ' by the original message.
            Throw New Exception("Houve erro ao gerar os registros C190 (escrituração dos documentos fiscais totalizados por CST, CFOP e Alíquota de ICMS); Codigo Sequencial Nota: " & CdSequencialNota & ". " & ex.Message)
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Sub 'Fim - Gera Bloco C - REGISTRO: C190

    ''' <summary>
    ''' Appends a single C195 line built only from its arguments, with no query and no loop. The
    ''' first field is 03 when CdOperacao is 97; otherwise it is 02 when DsMesAnoReferencia is not
    ''' empty, and 01 when it is.
    ''' </summary>
    Private Sub _geraRegistroC195(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByRef CdOperacao As Integer, ByRef VlBaseCalculoDiferencaAliquotaICMS As Decimal, ByRef DsMesAnoReferencia As String)
        Dim LinhaDoc As String = "|C195|"
        If CdOperacao = 97 Then
            LinhaDoc &= "03|"
        Else
            If DsMesAnoReferencia <> String.Empty Then
                LinhaDoc &= "02|"
            Else
                LinhaDoc &= "01|"
            End If
        End If

        ' The second field reads "Referente a" followed by DsMesAnoReferencia, or is empty. For
        ' example, CdOperacao 97 with reference X gives |C195|03|Referente a X|, and CdOperacao 5
        ' with no reference gives |C195|01||.
        If DsMesAnoReferencia <> String.Empty Then
            LinhaDoc = String.Concat(LinhaDoc, "Referente a ", DsMesAnoReferencia, "|")
        Else
            LinhaDoc &= "|"
        End If

        ' Like the other records, this line counts toward the block C line total and its own C195
        ' counter.
        ConteudoArquivoStringBuilder.AppendLine(LinhaDoc)
        Me.QtLinhasBlocoC += 1
        Me.QtRegistroC195 += 1
    End Sub 'Fim - Gera Bloco C - REGISTRO: C195
#End Region 'Metodos Privados

End Class 'SpedFiscalBP
