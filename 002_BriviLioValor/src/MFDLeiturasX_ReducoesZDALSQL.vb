Friend Class MFDLeiturasX_ReducoesZDALSQL

#Region "Métodos Somente Leitura"

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim strSQL As New Text.StringBuilder

        Return strSQL.ToString

    End Function ' _consultarSQLSelectIdentificador()

    Friend Shared Function _consultarSQLSelect(Optional contCOO As Integer = 0) As String

        Dim strSQL As New Text.StringBuilder

        ' Cd_PessoaUsuaria is also the key that the Pessoa join uses, so this column and the CNPJ
        ' and IE further down always describe the same person row.
        strSQL.AppendLine("SELECT ECF.Cd_PessoaUsuaria")
        ' DataReferencia, HoraInicio, totalGT and the totals below are not qualified with a table
        ' name. They resolve only while no other joined table has a column with the same name.
        ' Qualify them with MFDLeiturasX_ReducoesZ before adding a join that brings in such a
        ' column.
        strSQL.AppendLine("      ,DataReferencia AS Dt_Movimento")
        strSQL.AppendLine("      ,ECF.No_Impressora")
        ' The columns written as literals, such as this 1, the zeros and NULLs further down, and
        ' the No_Hash columns, are not read from stored data. Every row carries the same value in
        ' them.
        strSQL.AppendLine("      ,1 As No_ModoEmissaoReducaoZ")
        ' contcrz is selected twice, as Qt_ContReducoes and again as No_ContadorReducaoZ below, so
        ' both report columns always hold the same value.
        strSQL.AppendLine("      ,MFDLeiturasX_ReducoesZ.contcrz As Qt_ContReducoes")
        strSQL.AppendLine("      ,HoraInicio As Dt_EmissaoReducaoZ")
        ' Ordem comes from the cross-joined MFDContribuintesPorLeitMF. No condition ties it to a
        ' particular reading, so every reading receives whatever Ordem is paired with it.
        strSQL.AppendLine("      ,MFDContribuintesPorLeitMF.Ordem As No_OrdemUsuario")
        strSQL.AppendLine("      ,MFDLeiturasX_ReducoesZ.contCRO As No_ContadorReinicioDeOperacao")
        strSQL.AppendLine("      ,MFDLeiturasX_ReducoesZ.contcrz No_ContadorReducaoZ")
        ' contCOO is the column that the optional filter, the No_CheckSum subquery, the update and
        ' the deletes all match on, so one contCOO value identifies the same stored row across
        ' every statement built here.
        strSQL.AppendLine("      ,MFDLeiturasX_ReducoesZ.contCOO as Qt_ContOperacoes")
        strSQL.AppendLine("      ,MFDLeiturasX_ReducoesZ.contGNF As  No_ContadorGeralOperacoesNaoFiscais")
        strSQL.AppendLine("      ,MFDLeiturasX_ReducoesZ.contCCF_CBP As No_ContadorCupomFiscal")
        strSQL.AppendLine("      ,MFDLeiturasX_ReducoesZ.contGRG As No_ContadorGeralRelatorioGerencial")
        strSQL.AppendLine("      ,MFDLeiturasX_ReducoesZ.contCFD As No_ContadorFitaDetalheEmitida")
        strSQL.AppendLine("      ,MFDLeiturasX_ReducoesZ.contNFC As No_ContadorOperacaoNaoFiscalCancelada")
        strSQL.AppendLine("      ,MFDLeiturasX_ReducoesZ.contCFC_BPC As No_ContadorCupomFiscalCancelado")
        ' Ic_Sincronizado appears twice in the result, once here and once through
        ' MFDLeiturasX_ReducoesZ.* at the end, so a caller that looks it up by name gets two
        ' columns with the same name.
        strSQL.AppendLine("      ,MFDLeiturasX_ReducoesZ.Ic_Sincronizado")
        strSQL.AppendLine("      ,'000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000' As Ds_ContadorEspecificoOperacoesNaoFiscais")
        strSQL.AppendLine("      ,'000500000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000' As Ds_ContadorEspecificoRelatoriosGerenciais")
        strSQL.AppendLine("      ,MFDLeiturasX_ReducoesZ.contCDC As No_ContadorComprovantesDebitoOuCredito")
        strSQL.AppendLine("      ,MFDLeiturasX_ReducoesZ.indNCN As No_ContadorComprovantesDeDebitoOuCreditoNaoEmitidos")
        strSQL.AppendLine("      ,0 As No_ContadorComprovantesDebitoOuCreditoCancelados")
        strSQL.AppendLine("      ,totalGT As Vl_GTotalFinal")
        strSQL.AppendLine("      ,ECF.Tp_T01")
        ' Each Vl_Tnn subquery sums item ValorTotal over the coupons recorded under the previous Z
        ' counter, contCRZ - 1, not this row's own contCRZ. For example, a record with contCRZ 15
        ' totals the coupons stored with contCRZ 14. IsNull turns a slot with no matching items
        ' into 0 instead of NULL.
        strSQL.AppendLine("	  ,IsNull((SELECT Sum(ValorTotal)")
        ' An item is summed only when both inner joins find a row. An item whose coupon has no
        ' MFDCuponsFiscais row, or whose SituacaoTributaria has no MFDAliquotas row, is left out
        ' of every slot, so Vl_T01 to Vl_T20 together can add up to less than the total of all
        ' items.
        strSQL.AppendLine("               FROM   MFDItensPorCupom")
        ' If two MFDCuponsFiscais rows share one contCOO and both carry the matching contCRZ, each
        ' item of that coupon joins twice and its ValorTotal is counted twice in the sum.
        strSQL.AppendLine("                      INNER JOIN MFDCuponsFiscais ON MFDCuponsFiscais.contCOO = MFDItensPorCupom.contCOOCupom")
        strSQL.AppendLine("        	          INNER JOIN MFDAliquotas ON MFDAliquotas.IDCodAliquota = MFDItensPorCupom.SituacaoTributaria")
        ' The subquery's only conditions are the Z counter and the rate text, so every coupon row
        ' stored with that contCRZ counts, whatever else the row holds. Example: a reading with
        ' contCRZ 7 and Al_T01 converting to '18.00' finds coupons with contCRZ 6. Items of 10.00
        ' at a rate stored as '18.00%' and 5.00 at '12.00%' give Vl_T01 = 10.00. A reading with a
        ' NULL contCRZ matches nothing, and IsNull makes its total 0.
        strSQL.AppendLine("               WHERE  MFDCuponsFiscais.contCRZ = (MFDLeiturasX_ReducoesZ.contCRZ -1)")
        ' The rate is matched as text. The '%' is removed from MFDAliquotas.Aliquota and the
        ' result is compared with Al_Tnn converted to Varchar. Both sides must produce exactly the
        ' same string: '7.00%' becomes '7.00' and matches only if the conversion of Al_T01 also
        ' yields '7.00'.
        strSQL.AppendLine("                      And Replace(MFDAliquotas.Aliquota,'%','') = Convert(Varchar,ECF.Al_T01)),0) As Vl_T01")
        ' Al_T01 is returned exactly as stored, after its total, so a caller can see which rate
        ' value the Vl_T01 subquery compared against.
        strSQL.AppendLine("      ,ECF.Al_T01")
        strSQL.AppendLine("      ,ECF.Tp_T02")
        ' The twenty rate blocks differ only in their nn suffix. Tp_Tnn, the Vl_Tnn subquery and
        ' Al_Tnn must all use the same nn, or a slot's total is paired with the wrong rate. Any
        ' change to the subquery has to be made in all twenty blocks.
        strSQL.AppendLine("      ,IsNull((SELECT Sum(ValorTotal)")
        strSQL.AppendLine("               FROM   MFDItensPorCupom")
        strSQL.AppendLine("                      INNER JOIN MFDCuponsFiscais ON MFDCuponsFiscais.contCOO = MFDItensPorCupom.contCOOCupom")
        strSQL.AppendLine("        	          INNER JOIN MFDAliquotas ON MFDAliquotas.IDCodAliquota = MFDItensPorCupom.SituacaoTributaria")
        strSQL.AppendLine("               WHERE  MFDCuponsFiscais.contCRZ = (MFDLeiturasX_ReducoesZ.contCRZ -1)")
        strSQL.AppendLine("                      And Replace(MFDAliquotas.Aliquota,'%','') = Convert(Varchar,ECF.Al_T02)),0) As Vl_T02")
        strSQL.AppendLine("      ,ECF.Al_T02")
        strSQL.AppendLine("      ,ECF.Tp_T03")
        ' The slots are matched by rate text alone, so if two slots hold the same Al_Tnn value,
        ' the same items are summed into both. For example, if Al_T02 and Al_T03 both convert to
        ' '7.00', items totalling 30.00 at '7.00%' give Vl_T02 = 30.00 and Vl_T03 = 30.00. Adding
        ' all the slots together then counts those items twice.
        strSQL.AppendLine("      ,IsNull((SELECT Sum(ValorTotal)")
        strSQL.AppendLine("               FROM   MFDItensPorCupom")
        strSQL.AppendLine("                      INNER JOIN MFDCuponsFiscais ON MFDCuponsFiscais.contCOO = MFDItensPorCupom.contCOOCupom")
        strSQL.AppendLine("        	          INNER JOIN MFDAliquotas ON MFDAliquotas.IDCodAliquota = MFDItensPorCupom.SituacaoTributaria")
        strSQL.AppendLine("               WHERE  MFDCuponsFiscais.contCRZ = (MFDLeiturasX_ReducoesZ.contCRZ -1)")
        strSQL.AppendLine("                      And Replace(MFDAliquotas.Aliquota,'%','') = Convert(Varchar,ECF.Al_T03)),0)  As Vl_T03")
        strSQL.AppendLine("      ,ECF.Al_T03")
        strSQL.AppendLine("      ,ECF.Tp_T04")
        strSQL.AppendLine("      ,IsNull((SELECT Sum(ValorTotal)")
        strSQL.AppendLine("               FROM   MFDItensPorCupom")
        strSQL.AppendLine("                      INNER JOIN MFDCuponsFiscais ON MFDCuponsFiscais.contCOO = MFDItensPorCupom.contCOOCupom")
        strSQL.AppendLine("        	          INNER JOIN MFDAliquotas ON MFDAliquotas.IDCodAliquota = MFDItensPorCupom.SituacaoTributaria")
        strSQL.AppendLine("               WHERE  MFDCuponsFiscais.contCRZ = (MFDLeiturasX_ReducoesZ.contCRZ -1)")
        strSQL.AppendLine("                      And Replace(MFDAliquotas.Aliquota,'%','') = Convert(Varchar,ECF.Al_T04)),0)  As Vl_T04")
        strSQL.AppendLine("      ,ECF.Al_T04")
        strSQL.AppendLine("      ,ECF.Tp_T05")
        ' Each of the twenty subqueries is correlated with the outer row, so every returned row
        ' runs twenty separate sums over the items joined with coupons and rates.
        strSQL.AppendLine("      ,IsNull((SELECT Sum(ValorTotal)")
        strSQL.AppendLine("               FROM   MFDItensPorCupom")
        strSQL.AppendLine("                      INNER JOIN MFDCuponsFiscais ON MFDCuponsFiscais.contCOO = MFDItensPorCupom.contCOOCupom")
        strSQL.AppendLine("        	          INNER JOIN MFDAliquotas ON MFDAliquotas.IDCodAliquota = MFDItensPorCupom.SituacaoTributaria")
        strSQL.AppendLine("               WHERE  MFDCuponsFiscais.contCRZ = (MFDLeiturasX_ReducoesZ.contCRZ -1)")
        strSQL.AppendLine("                      And Replace(MFDAliquotas.Aliquota,'%','') = Convert(Varchar,ECF.Al_T05)),0)  As Vl_T05")
        strSQL.AppendLine("      ,ECF.Al_T05")
        strSQL.AppendLine("      ,ECF.Tp_T06")
        strSQL.AppendLine("      ,IsNull((SELECT Sum(ValorTotal)")
        strSQL.AppendLine("               FROM   MFDItensPorCupom")
        strSQL.AppendLine("                      INNER JOIN MFDCuponsFiscais ON MFDCuponsFiscais.contCOO = MFDItensPorCupom.contCOOCupom")
        strSQL.AppendLine("        	          INNER JOIN MFDAliquotas ON MFDAliquotas.IDCodAliquota = MFDItensPorCupom.SituacaoTributaria")
        strSQL.AppendLine("               WHERE  MFDCuponsFiscais.contCRZ = (MFDLeiturasX_ReducoesZ.contCRZ -1)")
        strSQL.AppendLine("                      And Replace(MFDAliquotas.Aliquota,'%','') = Convert(Varchar,ECF.Al_T06)),0)  As Vl_T06")
        strSQL.AppendLine("      ,ECF.Al_T06")
        strSQL.AppendLine("      ,ECF.Tp_T07")
        strSQL.AppendLine("      ,IsNull((SELECT Sum(ValorTotal)")
        strSQL.AppendLine("               FROM   MFDItensPorCupom")
        strSQL.AppendLine("                      INNER JOIN MFDCuponsFiscais ON MFDCuponsFiscais.contCOO = MFDItensPorCupom.contCOOCupom")
        strSQL.AppendLine("        	          INNER JOIN MFDAliquotas ON MFDAliquotas.IDCodAliquota = MFDItensPorCupom.SituacaoTributaria")
        strSQL.AppendLine("               WHERE  MFDCuponsFiscais.contCRZ = (MFDLeiturasX_ReducoesZ.contCRZ -1)")
        strSQL.AppendLine("                      And Replace(MFDAliquotas.Aliquota,'%','') = Convert(Varchar,ECF.Al_T07)),0)  As Vl_T07")
        strSQL.AppendLine("      ,ECF.Al_T07")
        strSQL.AppendLine("      ,ECF.Tp_T08")
        strSQL.AppendLine("      ,IsNull((SELECT Sum(ValorTotal)")
        strSQL.AppendLine("               FROM   MFDItensPorCupom")
        strSQL.AppendLine("                      INNER JOIN MFDCuponsFiscais ON MFDCuponsFiscais.contCOO = MFDItensPorCupom.contCOOCupom")
        strSQL.AppendLine("        	          INNER JOIN MFDAliquotas ON MFDAliquotas.IDCodAliquota = MFDItensPorCupom.SituacaoTributaria")
        strSQL.AppendLine("               WHERE  MFDCuponsFiscais.contCRZ = (MFDLeiturasX_ReducoesZ.contCRZ -1)")
        strSQL.AppendLine("                      And Replace(MFDAliquotas.Aliquota,'%','') = Convert(Varchar,ECF.Al_T08)),0)  As Vl_T08")
        strSQL.AppendLine("      ,ECF.Al_T08")
        strSQL.AppendLine("      ,ECF.Tp_T09")
        strSQL.AppendLine("      ,IsNull((SELECT Sum(ValorTotal)")
        strSQL.AppendLine("               FROM   MFDItensPorCupom")
        strSQL.AppendLine("                      INNER JOIN MFDCuponsFiscais ON MFDCuponsFiscais.contCOO = MFDItensPorCupom.contCOOCupom")
        strSQL.AppendLine("        	          INNER JOIN MFDAliquotas ON MFDAliquotas.IDCodAliquota = MFDItensPorCupom.SituacaoTributaria")
        strSQL.AppendLine("               WHERE  MFDCuponsFiscais.contCRZ = (MFDLeiturasX_ReducoesZ.contCRZ -1)")
        strSQL.AppendLine("                      And Replace(MFDAliquotas.Aliquota,'%','') = Convert(Varchar,ECF.Al_T09)),0)  As Vl_T09")
        strSQL.AppendLine("      ,ECF.Al_T09")
        strSQL.AppendLine("      ,ECF.Tp_T10")
        strSQL.AppendLine("      ,IsNull((SELECT Sum(ValorTotal)")
        strSQL.AppendLine("               FROM   MFDItensPorCupom")
        strSQL.AppendLine("                      INNER JOIN MFDCuponsFiscais ON MFDCuponsFiscais.contCOO = MFDItensPorCupom.contCOOCupom")
        strSQL.AppendLine("        	          INNER JOIN MFDAliquotas ON MFDAliquotas.IDCodAliquota = MFDItensPorCupom.SituacaoTributaria")
        strSQL.AppendLine("               WHERE  MFDCuponsFiscais.contCRZ = (MFDLeiturasX_ReducoesZ.contCRZ -1)")
        strSQL.AppendLine("                      And Replace(MFDAliquotas.Aliquota,'%','') = Convert(Varchar,ECF.Al_T10)),0)  AS Vl_T10")
        strSQL.AppendLine("      ,ECF.Al_T10")
        strSQL.AppendLine("      ,ECF.Tp_T11")
        strSQL.AppendLine("      ,IsNull((SELECT Sum(ValorTotal)")
        strSQL.AppendLine("               FROM   MFDItensPorCupom")
        strSQL.AppendLine("                      INNER JOIN MFDCuponsFiscais ON MFDCuponsFiscais.contCOO = MFDItensPorCupom.contCOOCupom")
        strSQL.AppendLine("        	          INNER JOIN MFDAliquotas ON MFDAliquotas.IDCodAliquota = MFDItensPorCupom.SituacaoTributaria")
        strSQL.AppendLine("               WHERE  MFDCuponsFiscais.contCRZ = (MFDLeiturasX_ReducoesZ.contCRZ -1)")
        strSQL.AppendLine("                      And Replace(MFDAliquotas.Aliquota,'%','') = Convert(Varchar,ECF.Al_T11)),0)  As Vl_T11")
        strSQL.AppendLine("      ,ECF.Al_T11")
        strSQL.AppendLine("      ,ECF.Tp_T12")
        strSQL.AppendLine("      ,IsNull((SELECT Sum(ValorTotal)")
        strSQL.AppendLine("               FROM   MFDItensPorCupom")
        strSQL.AppendLine("                      INNER JOIN MFDCuponsFiscais ON MFDCuponsFiscais.contCOO = MFDItensPorCupom.contCOOCupom")
        strSQL.AppendLine("        	          INNER JOIN MFDAliquotas ON MFDAliquotas.IDCodAliquota = MFDItensPorCupom.SituacaoTributaria")
        strSQL.AppendLine("               WHERE  MFDCuponsFiscais.contCRZ = (MFDLeiturasX_ReducoesZ.contCRZ -1)")
        strSQL.AppendLine("                      And Replace(MFDAliquotas.Aliquota,'%','') = Convert(Varchar,ECF.Al_T12)),0) As Vl_T12")
        strSQL.AppendLine("      ,ECF.Al_T12")
        strSQL.AppendLine("      ,ECF.Tp_T13")
        strSQL.AppendLine("      ,IsNull((SELECT Sum(ValorTotal)")
        strSQL.AppendLine("               FROM   MFDItensPorCupom")
        strSQL.AppendLine("                      INNER JOIN MFDCuponsFiscais ON MFDCuponsFiscais.contCOO = MFDItensPorCupom.contCOOCupom")
        strSQL.AppendLine("        	          INNER JOIN MFDAliquotas ON MFDAliquotas.IDCodAliquota = MFDItensPorCupom.SituacaoTributaria")
        strSQL.AppendLine("               WHERE  MFDCuponsFiscais.contCRZ = (MFDLeiturasX_ReducoesZ.contCRZ -1)")
        strSQL.AppendLine("                      And Replace(MFDAliquotas.Aliquota,'%','') = Convert(Varchar,ECF.Al_T13)),0)  As Vl_T13")
        strSQL.AppendLine("      ,ECF.Al_T13")
        strSQL.AppendLine("      ,ECF.Tp_T14")
        strSQL.AppendLine("      ,IsNull((SELECT Sum(ValorTotal)")
        strSQL.AppendLine("               FROM   MFDItensPorCupom")
        strSQL.AppendLine("                      INNER JOIN MFDCuponsFiscais ON MFDCuponsFiscais.contCOO = MFDItensPorCupom.contCOOCupom")
        strSQL.AppendLine("        	          INNER JOIN MFDAliquotas ON MFDAliquotas.IDCodAliquota = MFDItensPorCupom.SituacaoTributaria")
        strSQL.AppendLine("               WHERE  MFDCuponsFiscais.contCRZ = (MFDLeiturasX_ReducoesZ.contCRZ -1)")
        strSQL.AppendLine("                      And Replace(MFDAliquotas.Aliquota,'%','') = Convert(Varchar,ECF.Al_T14)),0)  As Vl_T14")
        strSQL.AppendLine("      ,ECF.Al_T14")
        strSQL.AppendLine("      ,ECF.Tp_T15")
        strSQL.AppendLine("      ,IsNull((SELECT Sum(ValorTotal)")
        strSQL.AppendLine("               FROM   MFDItensPorCupom")
        strSQL.AppendLine("                      INNER JOIN MFDCuponsFiscais ON MFDCuponsFiscais.contCOO = MFDItensPorCupom.contCOOCupom")
        strSQL.AppendLine("        	          INNER JOIN MFDAliquotas ON MFDAliquotas.IDCodAliquota = MFDItensPorCupom.SituacaoTributaria")
        strSQL.AppendLine("               WHERE  MFDCuponsFiscais.contCRZ = (MFDLeiturasX_ReducoesZ.contCRZ -1)")
        strSQL.AppendLine("                      And Replace(MFDAliquotas.Aliquota,'%','') = Convert(Varchar,ECF.Al_T15)),0)  As Vl_T15")
        strSQL.AppendLine("      ,ECF.Al_T15")
        strSQL.AppendLine("      ,ECF.Tp_T16")
        strSQL.AppendLine("      ,IsNull((SELECT Sum(ValorTotal)")
        strSQL.AppendLine("               FROM   MFDItensPorCupom")
        strSQL.AppendLine("                      INNER JOIN MFDCuponsFiscais ON MFDCuponsFiscais.contCOO = MFDItensPorCupom.contCOOCupom")
        strSQL.AppendLine("        	          INNER JOIN MFDAliquotas ON MFDAliquotas.IDCodAliquota = MFDItensPorCupom.SituacaoTributaria")
        strSQL.AppendLine("               WHERE  MFDCuponsFiscais.contCRZ = (MFDLeiturasX_ReducoesZ.contCRZ -1)")
        strSQL.AppendLine("                      And Replace(MFDAliquotas.Aliquota,'%','') = Convert(Varchar,ECF.Al_T16)),0)  As Vl_T16")
        strSQL.AppendLine("      ,ECF.Al_T16")
        strSQL.AppendLine("      ,ECF.Tp_T17")
        strSQL.AppendLine("      ,IsNull((SELECT Sum(ValorTotal)")
        strSQL.AppendLine("               FROM   MFDItensPorCupom")
        strSQL.AppendLine("                      INNER JOIN MFDCuponsFiscais ON MFDCuponsFiscais.contCOO = MFDItensPorCupom.contCOOCupom")
        strSQL.AppendLine("        	          INNER JOIN MFDAliquotas ON MFDAliquotas.IDCodAliquota = MFDItensPorCupom.SituacaoTributaria")
        strSQL.AppendLine("               WHERE  MFDCuponsFiscais.contCRZ = (MFDLeiturasX_ReducoesZ.contCRZ -1)")
        strSQL.AppendLine("                      And Replace(MFDAliquotas.Aliquota,'%','') = Convert(Varchar,ECF.Al_T17)),0)  As Vl_T17")
        strSQL.AppendLine("      ,ECF.Al_T17")
        strSQL.AppendLine("      ,ECF.Tp_T18")
        strSQL.AppendLine("      ,IsNull((SELECT Sum(ValorTotal)")
        strSQL.AppendLine("               FROM   MFDItensPorCupom")
        strSQL.AppendLine("                      INNER JOIN MFDCuponsFiscais ON MFDCuponsFiscais.contCOO = MFDItensPorCupom.contCOOCupom")
        strSQL.AppendLine("        	          INNER JOIN MFDAliquotas ON MFDAliquotas.IDCodAliquota = MFDItensPorCupom.SituacaoTributaria")
        strSQL.AppendLine("               WHERE  MFDCuponsFiscais.contCRZ = (MFDLeiturasX_ReducoesZ.contCRZ -1)")
        strSQL.AppendLine("                      And Replace(MFDAliquotas.Aliquota,'%','') = Convert(Varchar,ECF.Al_T18)),0)  As Vl_T18")
        strSQL.AppendLine("      ,ECF.Al_T18")
        strSQL.AppendLine("      ,ECF.Tp_T19")
        strSQL.AppendLine("      ,IsNull((SELECT Sum(ValorTotal)")
        strSQL.AppendLine("               FROM   MFDItensPorCupom")
        strSQL.AppendLine("                      INNER JOIN MFDCuponsFiscais ON MFDCuponsFiscais.contCOO = MFDItensPorCupom.contCOOCupom")
        strSQL.AppendLine("        	          INNER JOIN MFDAliquotas ON MFDAliquotas.IDCodAliquota = MFDItensPorCupom.SituacaoTributaria")
        strSQL.AppendLine("               WHERE  MFDCuponsFiscais.contCRZ = (MFDLeiturasX_ReducoesZ.contCRZ -1)")
        strSQL.AppendLine("                      And Replace(MFDAliquotas.Aliquota,'%','') = Convert(Varchar,ECF.Al_T19)),0)  As Vl_T19")
        strSQL.AppendLine("      ,ECF.Al_T19")
        strSQL.AppendLine("      ,ECF.Tp_T20")
        strSQL.AppendLine("      ,IsNull((SELECT Sum(ValorTotal)")
        strSQL.AppendLine("               FROM   MFDItensPorCupom")
        strSQL.AppendLine("                      INNER JOIN MFDCuponsFiscais ON MFDCuponsFiscais.contCOO = MFDItensPorCupom.contCOOCupom")
        strSQL.AppendLine("        	          INNER JOIN MFDAliquotas ON MFDAliquotas.IDCodAliquota = MFDItensPorCupom.SituacaoTributaria")
        strSQL.AppendLine("               WHERE  MFDCuponsFiscais.contCRZ = (MFDLeiturasX_ReducoesZ.contCRZ -1)")
        strSQL.AppendLine("                      And Replace(MFDAliquotas.Aliquota,'%','') = Convert(Varchar,ECF.Al_T20)),0)  As Vl_T20")
        strSQL.AppendLine("      ,ECF.Al_T20")
        strSQL.AppendLine("      ,totalIsencaoICMS As Vl_IsentasICMS")
        strSQL.AppendLine("      ,totalNaoIncidenciaICMS As Vl_NaoIncidenciaICMS")
        strSQL.AppendLine("      ,totalSubstTributariaICMS As Vl_SubTribICMS")
        strSQL.AppendLine("      ,totalIsencaoISSQN Vl_IsentasISS")
        strSQL.AppendLine("      ,totalNaoIncidenciaISSQN As Vl_NaoIncidenciaISS")
        ' Vl_SubTribISS is filled from totalParciaisISSQN. totalSubstTributariaISSQN has no report
        ' alias here and reaches the result only under its own name through
        ' MFDLeiturasX_ReducoesZ.* below.
        strSQL.AppendLine("      ,totalParciaisISSQN As Vl_SubTribISS")
        strSQL.AppendLine("      ,totalDescICMS As Vl_DescontosICMS")
        strSQL.AppendLine("      ,totalDescISSQN As Vl_DescontosISS")
        strSQL.AppendLine("      ,totalAcresICMS As Vl_AcrescimosICMS")
        strSQL.AppendLine("      ,totalAcresISSQN As Vl_AcrescimosISS")
        strSQL.AppendLine("      ,totalCancICMS As Vl_CancelamentosICMS")
        strSQL.AppendLine("      ,totalCancISSQN As Vl_CancelamentosISS")
        strSQL.AppendLine("      ,'00000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000' As Ds_TotalizadoresParciaisNaoSujeitosAoICMS")
        strSQL.AppendLine("      ,0 As Vl_TotalizadorSangria")
        strSQL.AppendLine("      ,0 As Vl_TotalizadorSuprimento")
        strSQL.AppendLine("      ,MFDLeiturasX_ReducoesZ.totalCancNF As Vl_TotalizadorCancelamentosNaoFiscais")
        strSQL.AppendLine("      ,MFDLeiturasX_ReducoesZ.totalDescNF As Vl_TotalizadorDescontosNaoFiscais")
        strSQL.AppendLine("      ,MFDLeiturasX_ReducoesZ.totalAcresNF As Vl_TotalizadorAcrescimosNaoFiscais")
        strSQL.AppendLine("      ,'' As Ds_LetraIndicativaMemoriaAdicional")
        strSQL.AppendLine("      ,ECF.Ds_TipoECF")
        strSQL.AppendLine("      ,ECF.Ds_MarcaECF")
        strSQL.AppendLine("      ,ECF.Ds_ModeloECF")
        strSQL.AppendLine("      ,NULL As Dt_InstalacaoSoftwareECF")
        ' The company's tax identifiers come from Pessoa, reached through ECF.Cd_PessoaUsuaria.
        ' They are therefore those of the printer's user, not anything stored with the reading.
        strSQL.AppendLine("      ,Pessoa.Cd_CgcCpf  As No_CnpjEmpresaUsuariaECF")
        strSQL.AppendLine("      ,Pessoa.Cd_IEstRg  As Cd_IEstadualEmpresaUsuariaECF")
        strSQL.AppendLine("      ,1 As Ic_PermiteDescontoISS")
        strSQL.AppendLine("      ,NULL As Ds_VersaoSoftwareBasicoECF")
        ' By the join condition, ECF.No_Serie always equals MFDIdentidadeECF.IDNumSerie. The
        ' printer is chosen through MFDIdentidadeECF, not through the row's own mfdNumSerie, so
        ' every returned row carries the same ECF values whatever serial the row itself stores.
        strSQL.AppendLine("      ,ECF.No_Serie")
        strSQL.AppendLine("      ,0 As No_HashR01")
        strSQL.AppendLine("      ,0 As No_HashR02")
        strSQL.AppendLine("      ,0 As No_HashR03")
        strSQL.AppendLine("      ,0 As No_HashT01")
        strSQL.AppendLine("      ,0 As No_HashT02")
        strSQL.AppendLine("      ,0 As No_HashT03")
        strSQL.AppendLine("      ,0 As No_HashT04")
        strSQL.AppendLine("      ,0 As No_HashT05")
        strSQL.AppendLine("      ,0 As No_HashT06")
        strSQL.AppendLine("      ,0 As No_HashT07")
        strSQL.AppendLine("      ,0 As No_HashT08")
        strSQL.AppendLine("      ,0 As No_HashT09")
        strSQL.AppendLine("      ,0 As No_HashT10")
        strSQL.AppendLine("      ,0 As No_HashT11")
        strSQL.AppendLine("      ,0 As No_HashT12")
        strSQL.AppendLine("      ,0 As No_HashT13")
        strSQL.AppendLine("      ,0 As No_HashT14")
        strSQL.AppendLine("      ,0 As No_HashT15")
        strSQL.AppendLine("      ,0 As No_HashT16")
        strSQL.AppendLine("      ,0 As No_HashT17")
        strSQL.AppendLine("      ,0 As No_HashT18")
        strSQL.AppendLine("      ,0 As No_HashT19")
        strSQL.AppendLine("      ,0 As No_HashT20")
        strSQL.AppendLine("      ,0 As No_HashTotalizadoresFixos")
        ' The reading's own columns under their names, and its checksum as _obterNoCheckSumSQLSelect
        ' gives it, which the reading's BP and BO read.
        strSQL.AppendLine("      ,MFDLeiturasX_ReducoesZ.*")
        ' The subquery must return at most one row. If two stored rows share a contCOO, SQL Server
        ' raises an error for the whole query because a scalar subquery returned more than one
        ' value. Hashing the aliased copy Leitura, instead of the joined row, keeps No_CheckSum
        ' equal to what _obterSQLSelect and _obterNoCheckSumSQLSelect compute for that same
        ' contCOO.
        strSQL.AppendLine("      ,(SELECT BINARY_CHECKSUM(*) FROM MFDLeiturasX_ReducoesZ As Leitura WHERE Leitura.contCOO = MFDLeiturasX_ReducoesZ.contCOO) As No_CheckSum")
        ' The reading table drives this query. A reading that has no matching ECF or Pessoa row
        ' through the joins below never appears in the report.
        strSQL.AppendLine("FROM   MFDLeiturasX_ReducoesZ")
        ' CROSS JOIN pairs every reading row with every row of MFDIdentidadeECF and
        ' MFDContribuintesPorLeitMF. A reading therefore comes back once only when each of those
        ' tables holds a single row after the joins below; with two rows in either, every reading
        ' is returned twice.
        strSQL.AppendLine("       CROSS JOIN MFDIdentidadeECF")
        strSQL.AppendLine("	   CROSS JOIN MFDContribuintesPorLeitMF")
        ' These are inner joins, so a reading is dropped entirely when the serial in
        ' MFDIdentidadeECF has no ECF row or when that ECF has no Pessoa row.
        strSQL.AppendLine("	   INNER JOIN ECF On ECF.No_Serie = MFDIdentidadeECF.IDNumSerie")
        strSQL.AppendLine("	   INNER JOIN Pessoa On Pessoa.Cd_Pessoa = ECF.Cd_PessoaUsuaria ")

        ' blnWhere records whether WHERE has already been written, so that each further filter
        ' placed here is joined with And instead of a second WHERE. Keep that pattern when adding
        ' conditions.
        Dim blnWhere As Boolean

        ' contCOO 0 means no filter. A reading whose contCOO is really 0 cannot be selected alone
        ' through this method.
        If contCOO <> 0 Then
            If Not blnWhere Then
                strSQL.AppendLine("WHERE    ")
                blnWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            ' Only the parameter name is written into the text. Whenever a nonzero contCOO is
            ' passed, the caller must add a parameter named @contCOO, usually holding the same
            ' value, before running the command. With 0, the text names no parameter.
            strSQL.AppendLine("MFDLeiturasX_ReducoesZ.contCOO=@contCOO")
        End If

        Return strSQL.ToString

    End Function ' _consultarSQLSelect()

    ''' <summary>
    ''' Returns a SELECT of the stored columns plus BINARY_CHECKSUM(*), so a caller can keep the
    ''' checksum alongside the values it reads. contCOO is passed ByRef but only read, so the
    ''' caller's variable is left as it was. As in the report query, the value itself never enters
    ''' the SQL text.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef contCOO As Integer) As String

        Dim strSQL As New Text.StringBuilder

        strSQL.AppendLine("SELECT ")
        ' The columns are listed by name in this select, in _existeSQLSelect, in the insert and in
        ' the update. A column added to the table must be added to each of these by hand, while
        ' BINARY_CHECKSUM(*) includes it automatically.
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.contCCF_CBP,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.contCDC,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.contCFC_BPC,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.contCFD,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.contCOO,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.contCRO,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.contCRZ,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.contGNF,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.contGRG,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.contNFC,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.Ic_Sincronizado,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.DataReferencia,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.HoraInicio,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.indNCN,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.mfdNumSerie,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.mfdRestante,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.tempoEmitindoFiscal,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.tempoOperacional,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.TipoImpressora,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalAcresICMS,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalAcresISSQN,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalAcresNF,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalCancICMS,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalCancISSQN,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalCancNF,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalDescICMS,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalDescISSQN,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalDescNF,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalGT,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalImpostoICMS,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalImpostoISSQN,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalIsencaoICMS,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalIsencaoISSQN,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalISSQN,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalNaoIncidenciaICMS,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalNaoIncidenciaISSQN,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalParciaisICMS,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalParciaisISSQN,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalSubstTributariaICMS,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalSubstTributariaISSQN,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalTroco,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalVB,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalVendaLiquida,")
        ' BINARY_CHECKSUM(*) is computed over every column of the stored row. It lets a caller
        ' compare a row as it was read with its current state. Because _obterNoCheckSumSQLSelect
        ' uses the same expression, the two results can be compared. Equal checksums do not by
        ' themselves prove the rows are identical.
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ' There are no joins here, so a stored row comes back whether or not any ECF, Pessoa or
        ' identity row matches it, unlike the report query, which drops such rows.
        strSQL.AppendLine("FROM   MFDLeiturasX_ReducoesZ")

        Dim blnWhere As Boolean

        ' With contCOO 0, every stored row is returned, each with its own checksum. With any other
        ' value, the text expects @contCOO to be bound by the caller.
        If contCOO <> 0 Then
            If Not blnWhere Then
                strSQL.AppendLine("WHERE    ")
                blnWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("MFDLeiturasX_ReducoesZ.contCOO=@contCOO")
        End If


        Return strSQL.ToString

    End Function ' _obterSQLSelect()

    ''' <summary>
    ''' Selects the same named columns as _obterSQLSelect, without the checksum. A caller can treat
    ''' the existence of a reading as whether any row comes back. The select returns whole rows
    ''' instead of a count, so the caller may read the values from the same result. contCOO is ByRef
    ''' and only read.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef contCOO As Integer) As String

        Dim strSQL As New Text.StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.contCCF_CBP,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.contCDC,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.contCFC_BPC,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.contCFD,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.contCOO,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.contCRO,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.contCRZ,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.contGNF,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.contGRG,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.contNFC,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.DataReferencia,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.HoraInicio,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.Ic_Sincronizado,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.indNCN,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.mfdNumSerie,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.mfdRestante,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.tempoEmitindoFiscal,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.tempoOperacional,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.TipoImpressora,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalAcresICMS,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalAcresISSQN,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalAcresNF,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalCancICMS,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalCancISSQN,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalCancNF,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalDescICMS,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalDescISSQN,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalDescNF,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalGT,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalImpostoICMS,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalImpostoISSQN,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalIsencaoICMS,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalIsencaoISSQN,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalISSQN,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalNaoIncidenciaICMS,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalNaoIncidenciaISSQN,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalParciaisICMS,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalParciaisISSQN,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalSubstTributariaICMS,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalSubstTributariaISSQN,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalTroco,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalVB,")
        strSQL.AppendLine("       MFDLeiturasX_ReducoesZ.totalVendaLiquida")
        strSQL.AppendLine("FROM   MFDLeiturasX_ReducoesZ")

        Dim blnWhere As Boolean

        ' When contCOO is 0 no filter is written, so a row comes back whenever the table holds any
        ' row at all, regardless of which contCOO the caller meant.
        If contCOO <> 0 Then
            If Not blnWhere Then
                strSQL.AppendLine("WHERE    ")
                blnWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("MFDLeiturasX_ReducoesZ.contCOO=@contCOO")
        End If


        Return strSQL.ToString

    End Function ' _existeSQLSelect()


    ''' <summary>
    ''' Returns only BINARY_CHECKSUM(*) for the stored row, computed with the same expression as in
    ''' _obterSQLSelect and the report query. A caller can compare it with a No_CheckSum read
    ''' earlier for the same contCOO to tell whether the row has changed since then.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef contCOO As Integer) As String

        Dim strSQL As New Text.StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   MFDLeiturasX_ReducoesZ")

        Dim blnWhere As Boolean

        ' With contCOO 0, the result holds one checksum per stored row, in no order the text
        ' specifies, not a single checksum for the whole table.
        If contCOO <> 0 Then
            If Not blnWhere Then
                strSQL.AppendLine("WHERE    ")
                blnWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("MFDLeiturasX_ReducoesZ.contCOO=@contCOO")
        End If

        Return strSQL.ToString

    End Function ' _obterNoCheckSumSQLSelect()

#End Region

    Friend Shared Function _consultarSQLInsert() As String

        Dim strSQL As New Text.StringBuilder

        ' The statement does not look for an existing row with the same contCOO before inserting.
        ' Whether a duplicate is refused depends on the table's constraints or on a prior check by
        ' the caller.
        strSQL.AppendLine("INSERT INTO MFDLeiturasX_ReducoesZ")
        strSQL.AppendLine("           (contCCF_CBP")
        strSQL.AppendLine("           ,contCDC")
        strSQL.AppendLine("           ,contCFC_BPC")
        strSQL.AppendLine("           ,contCFD")
        strSQL.AppendLine("           ,contCOO")
        strSQL.AppendLine("           ,contCRO")
        strSQL.AppendLine("           ,contCRZ")
        strSQL.AppendLine("           ,contGNF")
        strSQL.AppendLine("           ,contGRG")
        strSQL.AppendLine("           ,contNFC")
        strSQL.AppendLine("           ,DataReferencia")
        strSQL.AppendLine("           ,HoraInicio")
        strSQL.AppendLine("           ,Ic_Sincronizado")
        strSQL.AppendLine("           ,indNCN")
        strSQL.AppendLine("           ,mfdNumSerie")
        strSQL.AppendLine("           ,mfdRestante")
        strSQL.AppendLine("           ,tempoEmitindoFiscal")
        strSQL.AppendLine("           ,tempoOperacional")
        strSQL.AppendLine("           ,TipoImpressora")
        strSQL.AppendLine("           ,totalAcresICMS")
        strSQL.AppendLine("           ,totalAcresISSQN")
        strSQL.AppendLine("           ,totalAcresNF")
        strSQL.AppendLine("           ,totalCancICMS")
        strSQL.AppendLine("           ,totalCancISSQN")
        strSQL.AppendLine("           ,totalCancNF")
        strSQL.AppendLine("           ,totalDescICMS")
        strSQL.AppendLine("           ,totalDescISSQN")
        strSQL.AppendLine("           ,totalDescNF")
        strSQL.AppendLine("           ,totalGT")
        strSQL.AppendLine("           ,totalImpostoICMS")
        strSQL.AppendLine("           ,totalImpostoISSQN")
        strSQL.AppendLine("           ,totalIsencaoICMS")
        strSQL.AppendLine("           ,totalIsencaoISSQN")
        strSQL.AppendLine("           ,totalISSQN")
        strSQL.AppendLine("           ,totalNaoIncidenciaICMS")
        strSQL.AppendLine("           ,totalNaoIncidenciaISSQN")
        strSQL.AppendLine("           ,totalParciaisICMS")
        strSQL.AppendLine("           ,totalParciaisISSQN")
        strSQL.AppendLine("           ,totalSubstTributariaICMS")
        strSQL.AppendLine("           ,totalSubstTributariaISSQN")
        strSQL.AppendLine("           ,totalTroco")
        strSQL.AppendLine("           ,totalVB")
        strSQL.AppendLine("           ,totalVendaLiquida)")
        strSQL.AppendLine("VALUES")
        ' SQL pairs VALUES with the column list by position, not by parameter name. Keeping both
        ' lists in the same order is what puts @totalGT into totalGT. Swapping two entries in one
        ' list only would store each value in the other column without any error.
        strSQL.AppendLine("           (@contCCF_CBP")
        strSQL.AppendLine("           ,@contCDC")
        strSQL.AppendLine("           ,@contCFC_BPC")
        strSQL.AppendLine("           ,@contCFD")
        strSQL.AppendLine("           ,@contCOO")
        strSQL.AppendLine("           ,@contCRO")
        strSQL.AppendLine("           ,@contCRZ")
        strSQL.AppendLine("           ,@contGNF")
        strSQL.AppendLine("           ,@contGRG")
        strSQL.AppendLine("           ,@contNFC")
        strSQL.AppendLine("           ,@DataReferencia")
        strSQL.AppendLine("           ,@HoraInicio")
        strSQL.AppendLine("           ,@Ic_Sincronizado")
        strSQL.AppendLine("           ,@indNCN")
        strSQL.AppendLine("           ,@mfdNumSerie")
        strSQL.AppendLine("           ,@mfdRestante")
        strSQL.AppendLine("           ,@tempoEmitindoFiscal")
        strSQL.AppendLine("           ,@tempoOperacional")
        strSQL.AppendLine("           ,@TipoImpressora")
        strSQL.AppendLine("           ,@totalAcresICMS")
        strSQL.AppendLine("           ,@totalAcresISSQN")
        strSQL.AppendLine("           ,@totalAcresNF")
        strSQL.AppendLine("           ,@totalCancICMS")
        strSQL.AppendLine("           ,@totalCancISSQN")
        strSQL.AppendLine("           ,@totalCancNF")
        strSQL.AppendLine("           ,@totalDescICMS")
        strSQL.AppendLine("           ,@totalDescISSQN")
        strSQL.AppendLine("           ,@totalDescNF")
        strSQL.AppendLine("           ,@totalGT")
        strSQL.AppendLine("           ,@totalImpostoICMS")
        strSQL.AppendLine("           ,@totalImpostoISSQN")
        strSQL.AppendLine("           ,@totalIsencaoICMS")
        strSQL.AppendLine("           ,@totalIsencaoISSQN")
        strSQL.AppendLine("           ,@totalISSQN")
        strSQL.AppendLine("           ,@totalNaoIncidenciaICMS")
        strSQL.AppendLine("           ,@totalNaoIncidenciaISSQN")
        strSQL.AppendLine("           ,@totalParciaisICMS")
        strSQL.AppendLine("           ,@totalParciaisISSQN")
        strSQL.AppendLine("           ,@totalSubstTributariaICMS")
        strSQL.AppendLine("           ,@totalSubstTributariaISSQN")
        strSQL.AppendLine("           ,@totalTroco")
        strSQL.AppendLine("           ,@totalVB")
        strSQL.AppendLine("           ,@totalVendaLiquida)")

        Return strSQL.ToString

    End Function ' _consultarSQLInsert()

    Friend Shared Function _consultarSQLUpdate() As String

        Dim strSQL As New Text.StringBuilder

        ' Every listed column is assigned, so a caller that wants to change one value must still
        ' bind the current values of all the others, or they are replaced.
        strSQL.AppendLine("Update MFDLeiturasX_ReducoesZ")
        strSQL.AppendLine("SET    contCCF_CBP = @contCCF_CBP")
        strSQL.AppendLine("      ,contCDC = @contCDC")
        strSQL.AppendLine("      ,contCFC_BPC = @contCFC_BPC")
        strSQL.AppendLine("      ,contCFD = @contCFD")
        strSQL.AppendLine("      ,contCRO = @contCRO")
        strSQL.AppendLine("      ,contCRZ = @contCRZ")
        strSQL.AppendLine("      ,contGNF = @contGNF")
        strSQL.AppendLine("      ,contGRG = @contGRG")
        strSQL.AppendLine("      ,contNFC = @contNFC")
        strSQL.AppendLine("      ,DataReferencia = @DataReferencia")
        strSQL.AppendLine("      ,HoraInicio = @HoraInicio")
        strSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        strSQL.AppendLine("      ,indNCN = @indNCN")
        strSQL.AppendLine("      ,mfdNumSerie = @mfdNumSerie")
        strSQL.AppendLine("      ,mfdRestante = @mfdRestante")
        strSQL.AppendLine("      ,tempoEmitindoFiscal = @tempoEmitindoFiscal")
        strSQL.AppendLine("      ,tempoOperacional = @tempoOperacional")
        strSQL.AppendLine("      ,TipoImpressora = @TipoImpressora")
        strSQL.AppendLine("      ,totalAcresICMS = @totalAcresICMS")
        strSQL.AppendLine("      ,totalAcresISSQN = @totalAcresISSQN")
        strSQL.AppendLine("      ,totalAcresNF = @totalAcresNF")
        strSQL.AppendLine("      ,totalCancICMS = @totalCancICMS")
        strSQL.AppendLine("      ,totalCancISSQN = @totalCancISSQN")
        strSQL.AppendLine("      ,totalCancNF = @totalCancNF")
        strSQL.AppendLine("      ,totalDescICMS = @totalDescICMS")
        strSQL.AppendLine("      ,totalDescISSQN = @totalDescISSQN")
        strSQL.AppendLine("      ,totalDescNF = @totalDescNF")
        strSQL.AppendLine("      ,totalGT = @totalGT")
        strSQL.AppendLine("      ,totalImpostoICMS = @totalImpostoICMS")
        strSQL.AppendLine("      ,totalImpostoISSQN = @totalImpostoISSQN")
        strSQL.AppendLine("      ,totalIsencaoICMS = @totalIsencaoICMS")
        strSQL.AppendLine("      ,totalIsencaoISSQN = @totalIsencaoISSQN")
        strSQL.AppendLine("      ,totalISSQN = @totalISSQN")
        strSQL.AppendLine("      ,totalNaoIncidenciaICMS = @totalNaoIncidenciaICMS")
        strSQL.AppendLine("      ,totalNaoIncidenciaISSQN = @totalNaoIncidenciaISSQN")
        strSQL.AppendLine("      ,totalParciaisICMS = @totalParciaisICMS")
        strSQL.AppendLine("      ,totalParciaisISSQN = @totalParciaisISSQN")
        strSQL.AppendLine("      ,totalSubstTributariaICMS = @totalSubstTributariaICMS")
        strSQL.AppendLine("      ,totalSubstTributariaISSQN = @totalSubstTributariaISSQN")
        strSQL.AppendLine("      ,totalTroco = @totalTroco")
        strSQL.AppendLine("      ,totalVB = @totalVB")
        strSQL.AppendLine("      ,totalVendaLiquida = @totalVendaLiquida")
        ' Every row whose contCOO equals @contCOO is changed. If none matches, the statement
        ' succeeds with zero rows affected and raises no error.
        strSQL.AppendLine("WHERE  contCOO = @contCOO")

        Return strSQL.ToString

    End Function ' _consultarSQLUpdate()

    Friend Shared Function _consultarSQLDelete() As String

        Dim strSQL As New Text.StringBuilder

        strSQL.AppendLine("DELETE ")
        strSQL.AppendLine("FROM   MFDLeiturasX_ReducoesZ")
        strSQL.AppendLine("WHERE  contCOO = @contCOO")

        Return strSQL.ToString

    End Function ' _consultarSQLDelete()

    ''' <summary>
    ''' There is no WHERE clause, so this deletes every row in MFDLeiturasX_ReducoesZ regardless of
    ''' printer or date.
    ''' </summary>
    Friend Shared Function _apagarTodosSQL() As String

        Dim strSQL As New Text.StringBuilder

        ' Only this table is named, so the ECF, Pessoa, identity, coupon, item and rate tables
        ' that the report query reads all keep their rows.
        strSQL.AppendLine("DELETE ")
        strSQL.AppendLine("FROM   MFDLeiturasX_ReducoesZ")

        Return strSQL.ToString

    End Function ' _apagarTodosSQL()

End Class
