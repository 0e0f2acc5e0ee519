' Builds SQL Server statement text for the MFD coupon table MFDCuponsFiscais and returns it as
' strings; nothing here opens a connection or runs a query. The read queries join each coupon to
' the ECF identity and to a reduction reading, and reshape it into columns named like CupomFiscal
' sale rows and receipt rows. The insert, update, delete, existence and checksum texts work on
' MFDCuponsFiscais itself, with contCOO as the key wherever a row is picked. Every function is
' Shared and starts a fresh StringBuilder, so no state passes between calls and they can be used
' in any order. Values travel as named parameters such as @contCOO, which the caller must add to
' the command that runs the text, and a separate batch recomputes the tax totals of one
' CupomFiscal row from its ItemCupomFiscal rows.
Imports System.Text

Friend Class MFDCuponsFiscaisDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim sql As New StringBuilder

        Return sql.ToString

    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal contCOO As Integer = 0) As String

        Dim sql As New StringBuilder

        ' Cd_PessoaUsuaria and No_Impressora come from the ECF row whose No_Serie matches the MFD
        ' identity serial, so each coupon takes the owner and printer number of that registered
        ' device.
        sql.AppendLine("Select  ECF.Cd_PessoaUsuaria")
        sql.AppendLine("       ,ECF.No_Impressora")
        sql.AppendLine("       ,MFDCuponsFiscais.Ic_Sincronizado")
        ' The coupon's COO counter becomes the coupon number, and the counter of the joined
        ' reduction reading becomes Qt_ContReducoes.
        sql.AppendLine("       ,MFDCuponsFiscais.contCOO As No_CupomFiscal")
        sql.AppendLine("       ,MFDLeiturasX_ReducoesZ.contCRZ As Qt_ContReducoes")
        ' CONVERT to Date drops the time of HoraInicio, and style 108 formats the time as
        ' hh:mi:ss. For example, a start at 14:05:09 gives that day as Dt_Emissao and '14:05:09'
        ' as Hr_Emissao.
        sql.AppendLine("       ,CONVERT(Date, MFDCuponsFiscais.HoraInicio) As Dt_Emissao")
        sql.AppendLine("       ,CONVERT(Varchar, MFDCuponsFiscais.HoraInicio,108) As Hr_Emissao")
        ' IsNull turns a coupon with no Total into 0, and that same value fills Vl_TotProd,
        ' Vl_Total, Vl_TotalLiquido and Vl_SubTrib.
        sql.AppendLine("       ,IsNull(Total,0) As Vl_TotProd")
        ' These tax columns go out as 0. They share their names with the columns that
        ' _totalizarCupomFiscalSql recomputes from the items of a CupomFiscal row.
        sql.AppendLine("       ,0 As Vl_BasCalIcms --Calcular com base nos itens")
        sql.AppendLine("       ,0 As Vl_Icms --Calcular com base nos itens")
        sql.AppendLine("       ,0 As Vl_TotSer --Calcular com base nos itens")
        sql.AppendLine("       ,0 As Vl_BasCalIss --Calcular com base nos itens")
        sql.AppendLine("       ,0 As Vl_Iss --Calcular com base nos itens")
        sql.AppendLine("       ,IsNull(Total,0) As Vl_Total")
        sql.AppendLine("       ,IsNull(ValorDesconto,0) As Vl_DesAcr")
        sql.AppendLine("       ,0 As Vl_IssRetido")
        sql.AppendLine("       ,IsNull(Total,0) As Vl_TotalLiquido")
        sql.AppendLine("       ,NULL As Cd_Veiculo")
        sql.AppendLine("       ,0 As No_Km")
        sql.AppendLine("       ,1 As Tp_ImpNf")
        sql.AppendLine("       ,0 As No_NF")
        sql.AppendLine("       ,CONVERT(Date, MFDCuponsFiscais.HoraInicio) As Dt_Fechamento")
        sql.AppendLine("       ,'N' As FL_Fechada")
        sql.AppendLine("       ,NULL As Cd_ContaAReceber")
        sql.AppendLine("       ,CONVERT(Date, MFDCuponsFiscais.HoraInicio) As Dt_Vencimento")
        ' Without the AS keyword SQL Server still takes Cd_Cfop as the alias, so this column holds
        ' the literal '-'.
        sql.AppendLine("       ,'-'Cd_Cfop")
        sql.AppendLine("       ,NULL As Cd_Caixa")
        sql.AppendLine("       ,NULL As Dt_EfeFechamento")
        sql.AppendLine("       ,NULL As Cd_FuncionarioEfeFechamento")
        sql.AppendLine("       ,'' As Nm_IdCliente")
        sql.AppendLine("       ,0 As Tx_Iss")
        sql.AppendLine("       ,0 As Fl_IssRetido")
        sql.AppendLine("       ,MFDLeiturasX_ReducoesZ.totalGT As Vl_GTotal")
        sql.AppendLine("       ,MFDLeiturasX_ReducoesZ.contCRZ ")
        sql.AppendLine("       ,0 As Vl_Isentas")
        sql.AppendLine("       ,IsNull(Total,0) As Vl_SubTrib")
        ' The cancellation and grand totals come from the reading, not from the coupon, so every
        ' coupon joined to the same reading gets the same Vl_Cancelamentos and Vl_GTotal.
        sql.AppendLine("       ,MFDLeiturasX_ReducoesZ.totalCancICMS As Vl_Cancelamentos")
        sql.AppendLine("       ,MFDLeiturasX_ReducoesZ.totalGT")
        sql.AppendLine("       ,NULL As Id_CampoExtraCF")
        sql.AppendLine("       ,1 As Ic_CupomConcluido")
        sql.AppendLine("       ,NULL As Cd_SequenciaNotaServico")
        sql.AppendLine("       ,NULL As Cd_SequenciaNotaCupom")
        sql.AppendLine("       ,NULL As Cd_Cliente")
        sql.AppendLine("       ,0 As No_Requisicao")
        sql.AppendLine("       ,0 As Ic_BaixaAutomatica")
        sql.AppendLine("       ,0 As Vl_DescontoCF")
        sql.AppendLine("       ,NULL As Cd_Vendedor")
        sql.AppendLine("       ,CONVERT(Date, MFDCuponsFiscais.HoraInicio) As Dt_Movimento")
        sql.AppendLine("       ,NULL As Id_Empenho")
        ' The coupon's Cancelado flag comes back as Ic_Excluido, so a cancelled coupon is marked
        ' as deleted rather than left out of the result.
        sql.AppendLine("       ,Cancelado As Ic_Excluido")
        sql.AppendLine("       ,MFDCuponsFiscais.HoraInicio As Dt_Conclusao")
        sql.AppendLine("       ,0 As Vl_NaoTributadoICMS -- Calcular com base nos itens")
        sql.AppendLine("       ,contCCF As  No_ContadorCupomFiscal")
        sql.AppendLine("       ,NULL As Cd_TipoNF")
        sql.AppendLine("       ,0 As Ic_CancelamentoAntesConcluir")
        sql.AppendLine("       ,0 As No_HashR04")
        sql.AppendLine("       ,0 As No_HashR05b")
        sql.AppendLine("       ,0 As No_HashR07a")
        sql.AppendLine("       ,0 As Ic_RemanescentePAF")
        ' The sale type is fixed at 21 for every row of this query.
        sql.AppendLine("       ,21 As Cd_TipoVenda --ACERTADA")
        sql.AppendLine("FROM    MFDCuponsFiscais")
        ' CROSS JOIN pairs each coupon with every MFDIdentidadeECF row, and the ECF join then
        ' keeps only the pairs whose IDNumSerie is a registered No_Serie. If the identity table
        ' holds two rows that both match, each coupon appears twice.
        sql.AppendLine("        CROSS JOIN MFDIdentidadeECF")
        ' A coupon is matched to the reading whose contCRZ is one higher than its own; for
        ' example, a coupon stored with contCRZ 41 joins reading 42. Because this is an INNER
        ' JOIN, a coupon whose next reading isn't stored is left out.
        sql.AppendLine("        INNER JOIN MFDLeiturasX_ReducoesZ On (MFDLeiturasX_ReducoesZ.contCRZ -1) = MFDCuponsFiscais.contCRZ ")
        sql.AppendLine("        INNER JOIN ECF On ECF.No_Serie = MFDIdentidadeECF.IDNumSerie")

        ' Only a non-zero contCOO adds a filter, so 0 cannot be used to ask for a coupon numbered
        ' 0.
        If contCOO <> 0 Then

            ' And_Where is a new local that starts as False on each call, so the WHERE branch is
            ' the one that runs here.
            Dim And_Where As Boolean

            If Not And_Where Then
                sql.AppendLine("WHERE    ")
                And_Where = True
            Else
                sql.AppendLine("         And ")
            End If

            ' The value isn't written into the text; the text refers to @contCOO, so the command
            ' must carry a parameter by that name.
            sql.AppendLine("MFDCuponsFiscais.contCOO=@contCOO")

        End If


        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns one receipt row for every coupon in MFDCuponsFiscais, with no filter. Each coupon is
    ''' recorded as a single payment of its Total.
    ''' </summary>
    Friend Shared Function _consultarRecebimentoSQL() As String
        Dim sql As New StringBuilder

        ' Each receipt is keyed by the ECF owner, the printer and the coupon number, which are the
        ' same key columns the sale query returns.
        sql.AppendLine("Select ECF.Cd_PessoaUsuaria")
        sql.AppendLine("      ,ECF.No_Impressora")
        sql.AppendLine("      ,MFDCuponsFiscais.Ic_Sincronizado")
        sql.AppendLine("      ,MFDCuponsFiscais.contCOO As No_CupomFiscal")
        sql.AppendLine("      ,0 As No_Recebimento")
        sql.AppendLine("      ,20 As Tp_DocDebito")
        sql.AppendLine("      ,0 As No_DocDebito")
        ' Receipt type 5 and debit document type 20 are constants here, so all rows share them.
        sql.AppendLine("      ,5 As Cd_TipoRecebimento --Dinheiro")
        sql.AppendLine("      ,'' As Cd_Cmc7Rec")
        sql.AppendLine("      ,NULL As Cd_BancoRec")
        sql.AppendLine("      ,NULL As Cd_AgenciaRec")
        sql.AppendLine("      ,'' AS Cd_ContaRec")
        sql.AppendLine("      ,'' As Nm_IdDocumentoRec")
        sql.AppendLine("      ,0 As Tp_Operacao")
        sql.AppendLine("      ,0 As Cd_Tipo0")
        sql.AppendLine("      ,0 As Cd_Tipo1")
        sql.AppendLine("      ,0 AS Cd_CgcCpf0")
        sql.AppendLine("      ,'' As Cd_CgcCpf1")
        sql.AppendLine("      ,MFDCuponsFiscais.HoraInicio As Dt_Recebimento")
        ' Unlike the sale query, this Total isn't wrapped in IsNull, so a coupon with no Total
        ' yields NULL for both Vl_Recebimento and Vl_Amortizacao.
        sql.AppendLine("      ,MFDCuponsFiscais.Total As Vl_Recebimento")
        sql.AppendLine("      ,0 As Qt_DiasAtraso")
        sql.AppendLine("      ,MFDCuponsFiscais.Total As Vl_Amortizacao")
        sql.AppendLine("      ,0 As Vl_JurosRec")
        sql.AppendLine("      ,0 As Tx_MoraRec")
        sql.AppendLine("      ,MFDCuponsFiscais.HoraInicio As Dt_Lancamento")
        sql.AppendLine("      ,NUll As Cd_Caixa")
        sql.AppendLine("      ,0 As No_Sangria")
        sql.AppendLine("      ,0 As Ic_Suprimento")
        sql.AppendLine("      ,NULL As Ic_AjusteTipoRecebimento")
        sql.AppendLine("      ,NULL As Cd_SequencialCartaFrete")
        sql.AppendLine("      ,0 As Ic_Recebido")
        sql.AppendLine("      ,0 As Ic_Depositado")
        sql.AppendLine("      ,NULL No_LanCcBancaria")
        ' There is no join to the reduction readings, so a coupon appears here even when the sale
        ' query leaves it out for lack of a next reading. The CROSS JOIN and the ECF match behave
        ' as in _consultarSQLSelect.
        sql.AppendLine("FROM   MFDCuponsFiscais")
        sql.AppendLine("      CROSS JOIN MFDIdentidadeECF")
        sql.AppendLine("      INNER JOIN ECF ON ECF.No_Serie = MFDIdentidadeECF.IDNumSerie")


        Return sql.ToString
    End Function

    ''' <summary>
    ''' Builds the same sale-shaped query as _consultarSQLSelect with a slightly different column
    ''' set: Ic_Sincronizado and Qt_ContReducoes are absent, and the fixed sale type 21 appears as
    ''' Tp_Venda instead of Cd_TipoVenda. contCOO is only read, and 0 again means no filter.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef contCOO As Integer
                                                    ) As String


        Dim sql As New StringBuilder

        sql.AppendLine("Select  ECF.Cd_PessoaUsuaria")
        sql.AppendLine("       ,ECF.No_Impressora")
        sql.AppendLine("       ,MFDCuponsFiscais.contCOO As No_CupomFiscal")
        ' contCRZ is selected here without an alias and again further down, so the result holds
        ' two columns of that name.
        sql.AppendLine("       ,MFDLeiturasX_ReducoesZ.contCRZ")
        sql.AppendLine("       ,CONVERT(Date, MFDCuponsFiscais.HoraInicio) As Dt_Emissao")
        sql.AppendLine("       ,CONVERT(Varchar, MFDCuponsFiscais.HoraInicio,108) As Hr_Emissao")
        sql.AppendLine("       ,IsNull(Total,0) As Vl_TotProd")
        sql.AppendLine("       ,0 As Vl_BasCalIcms --Calcular com base nos itens")
        sql.AppendLine("       ,0 As Vl_Icms --Calcular com base nos itens")
        sql.AppendLine("       ,0 As Vl_TotSer --Calcular com base nos itens")
        sql.AppendLine("       ,0 As Vl_BasCalIss --Calcular com base nos itens")
        sql.AppendLine("       ,0 As Vl_Iss --Calcular com base nos itens")
        sql.AppendLine("       ,IsNull(Total,0) As Vl_Total")
        sql.AppendLine("       ,IsNull(ValorDesconto,0) As Vl_DesAcr")
        sql.AppendLine("       ,0 As Vl_IssRetido")
        sql.AppendLine("       ,IsNull(Total,0) As Vl_TotalLiquido")
        sql.AppendLine("       ,21 As Tp_Venda")
        sql.AppendLine("       ,NULL As Cd_Veiculo")
        sql.AppendLine("       ,0 As No_Km")
        sql.AppendLine("       ,1 As Tp_ImpNf")
        sql.AppendLine("       ,0 As No_NF")
        sql.AppendLine("       ,CONVERT(Date, MFDCuponsFiscais.HoraInicio) As Dt_Fechamento")
        sql.AppendLine("       ,'N' As FL_Fechada")
        sql.AppendLine("       ,NULL As Cd_ContaAReceber")
        sql.AppendLine("       ,CONVERT(Date, MFDCuponsFiscais.HoraInicio) As Dt_Vencimento")
        sql.AppendLine("       ,'-'Cd_Cfop")
        sql.AppendLine("       ,NULL As Cd_Caixa")
        sql.AppendLine("       ,NULL As Dt_EfeFechamento")
        sql.AppendLine("       ,NULL As Cd_FuncionarioEfeFechamento")
        sql.AppendLine("       ,'' As Nm_IdCliente")
        sql.AppendLine("       ,0 As Tx_Iss")
        sql.AppendLine("       ,0 As Fl_IssRetido")
        sql.AppendLine("       ,MFDLeiturasX_ReducoesZ.totalGT As Vl_GTotal")
        sql.AppendLine("       ,MFDLeiturasX_ReducoesZ.contCRZ ")
        sql.AppendLine("       ,0 As Vl_Isentas")
        sql.AppendLine("       ,IsNull(Total,0) As Vl_SubTrib")
        sql.AppendLine("       ,MFDLeiturasX_ReducoesZ.totalCancICMS As Vl_Cancelamentos")
        sql.AppendLine("       ,MFDLeiturasX_ReducoesZ.totalGT")
        sql.AppendLine("       ,NULL As Id_CampoExtraCF")
        sql.AppendLine("       ,1 As Ic_CupomConcluido")
        sql.AppendLine("       ,NULL As Cd_SequenciaNotaServico")
        sql.AppendLine("       ,NULL As Cd_SequenciaNotaCupom")
        sql.AppendLine("       ,NULL As Cd_Cliente")
        sql.AppendLine("       ,0 As No_Requisicao")
        sql.AppendLine("       ,0 As Ic_BaixaAutomatica")
        sql.AppendLine("       ,0 As Vl_DescontoCF")
        sql.AppendLine("       ,NULL As Cd_Vendedor")
        sql.AppendLine("       ,CONVERT(Date, MFDCuponsFiscais.HoraInicio) As Dt_Movimento")
        sql.AppendLine("       ,NULL As Id_Empenho")
        sql.AppendLine("       ,Cancelado As Ic_Excluido")
        sql.AppendLine("       ,MFDCuponsFiscais.HoraInicio As Dt_Conclusao")
        sql.AppendLine("       ,0 As Vl_NaoTributadoICMS -- Calcular com base nos itens")
        sql.AppendLine("       ,contCCF As  No_ContadorCupomFiscal")
        sql.AppendLine("       ,NULL As Cd_TipoNF")
        sql.AppendLine("       ,0 As Ic_CancelamentoAntesConcluir")
        sql.AppendLine("       ,0 As No_HashR04")
        sql.AppendLine("       ,0 As No_HashR05b")
        sql.AppendLine("       ,0 As No_HashR07a")
        sql.AppendLine("       ,0 As Ic_RemanescentePAF")
        sql.AppendLine("FROM    MFDCuponsFiscais")
        sql.AppendLine("        CROSS JOIN MFDIdentidadeECF")
        ' This uses the same one-ahead match as the other sale query: a coupon with contCRZ n
        ' joins reading n + 1, and coupons without that reading drop out.
        sql.AppendLine("        INNER JOIN MFDLeiturasX_ReducoesZ On (MFDLeiturasX_ReducoesZ.contCRZ -1) = MFDCuponsFiscais.contCRZ ")
        sql.AppendLine("        INNER JOIN ECF On ECF.No_Serie = MFDIdentidadeECF.IDNumSerie")

        ' As in _consultarSQLSelect, a non-zero contCOO adds a WHERE on @contCOO, and 0 returns
        ' every matching coupon.
        If contCOO <> 0 Then

            Dim And_Where As Boolean

            If Not And_Where Then
                sql.AppendLine("WHERE    ")
                And_Where = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("MFDCuponsFiscais.contCOO=@contCOO")

        End If


        Return sql.ToString
    End Function

    ''' <summary>
    ''' Reads the raw MFDCuponsFiscais columns with no joins, in the same order as the INSERT column
    ''' list, so a row read here maps field by field onto the insert and update parameters. With
    ''' contCOO 0 the whole table comes back.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef contCOO As Integer
                                                    ) As String


        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       MFDCuponsFiscais.Cancelado,")
        sql.AppendLine("       MFDCuponsFiscais.CNPJ_CPFConsumidor,")
        sql.AppendLine("       MFDCuponsFiscais.contCCF,")
        sql.AppendLine("       MFDCuponsFiscais.contCOO,")
        sql.AppendLine("       MFDCuponsFiscais.contCRZ,")
        sql.AppendLine("       MFDCuponsFiscais.CupomAdicional,")
        sql.AppendLine("       MFDCuponsFiscais.DescontoISSDesabilitado,")
        sql.AppendLine("       MFDCuponsFiscais.Endereco,")
        sql.AppendLine("       MFDCuponsFiscais.HoraInicio,")
        sql.AppendLine("       MFDCuponsFiscais.Ic_Sincronizado,")
        sql.AppendLine("       MFDCuponsFiscais.Nome,")
        sql.AppendLine("       MFDCuponsFiscais.SomaPgto,")
        sql.AppendLine("       MFDCuponsFiscais.SubTotal,")
        sql.AppendLine("       MFDCuponsFiscais.TextoSuplementar,")
        sql.AppendLine("       MFDCuponsFiscais.Total,")
        sql.AppendLine("       MFDCuponsFiscais.Troco,")
        sql.AppendLine("       MFDCuponsFiscais.ValorAcrescimo,")
        sql.AppendLine("       MFDCuponsFiscais.ValorDesconto")

        sql.AppendLine("FROM   MFDCuponsFiscais")


        If contCOO <> 0 Then

            Dim And_Where As Boolean

            If Not And_Where Then
                sql.AppendLine("WHERE    ")
                And_Where = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("MFDCuponsFiscais.contCOO=@contCOO")

        End If


        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns BINARY_CHECKSUM over every column of each coupon row, one value per row; with
    ''' contCOO 0 there is one checksum for each coupon in the table. Equal rows give equal
    ''' checksums, but different rows can also collide, so a matching value doesn't prove the rows
    ''' are identical.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef contCOO As Integer
                                                    ) As String


        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   MFDCuponsFiscais")


        If contCOO <> 0 Then

            Dim And_Where As Boolean

            If Not And_Where Then
                sql.AppendLine("WHERE    ")
                And_Where = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("MFDCuponsFiscais.contCOO=@contCOO")

        End If


        Return sql.ToString
    End Function

    ''' <summary>
    ''' Inserts one coupon with eighteen columns, each fed by a parameter of the same name prefixed
    ''' with @. The caller must add all eighteen, or SQL Server rejects the statement because a
    ''' variable is undeclared.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim sql As New StringBuilder

        sql.AppendLine("INSERT INTO MFDCuponsFiscais")
        sql.AppendLine("           (Cancelado")
        sql.AppendLine("           ,CNPJ_CPFConsumidor")
        sql.AppendLine("           ,contCCF")
        sql.AppendLine("           ,contCOO")
        sql.AppendLine("           ,contCRZ")
        sql.AppendLine("           ,CupomAdicional")
        sql.AppendLine("           ,DescontoISSDesabilitado")
        sql.AppendLine("           ,Endereco")
        sql.AppendLine("           ,HoraInicio")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,Nome")
        sql.AppendLine("           ,SomaPgto")
        sql.AppendLine("           ,SubTotal")
        sql.AppendLine("           ,TextoSuplementar")
        sql.AppendLine("           ,Total")
        sql.AppendLine("           ,Troco")
        sql.AppendLine("           ,ValorAcrescimo")
        sql.AppendLine("           ,ValorDesconto)")
        sql.AppendLine("VALUES")
        ' The VALUES list follows the column list position by position, so a column added above
        ' needs its parameter added at the same place here.
        sql.AppendLine("           (@Cancelado")
        sql.AppendLine("           ,@CNPJ_CPFConsumidor")
        sql.AppendLine("           ,@contCCF")
        sql.AppendLine("           ,@contCOO")
        sql.AppendLine("           ,@contCRZ")
        sql.AppendLine("           ,@CupomAdicional")
        sql.AppendLine("           ,@DescontoISSDesabilitado")
        sql.AppendLine("           ,@Endereco")
        sql.AppendLine("           ,@HoraInicio")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@Nome")
        sql.AppendLine("           ,@SomaPgto")
        sql.AppendLine("           ,@SubTotal")
        sql.AppendLine("           ,@TextoSuplementar")
        sql.AppendLine("           ,@Total")
        sql.AppendLine("           ,@Troco")
        sql.AppendLine("           ,@ValorAcrescimo")
        sql.AppendLine("           ,@ValorDesconto)")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Overwrites every column except contCOO on the rows whose contCOO matches. contCOO serves
    ''' only as the key, so this statement cannot change a coupon's number.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sql As New StringBuilder

        sql.AppendLine("Update MFDCuponsFiscais")
        sql.AppendLine("SET    Cancelado = @Cancelado")
        sql.AppendLine("      ,CNPJ_CPFConsumidor = @CNPJ_CPFConsumidor")
        sql.AppendLine("      ,contCCF = @contCCF")
        sql.AppendLine("      ,contCRZ = @contCRZ")
        sql.AppendLine("      ,CupomAdicional = @CupomAdicional")
        sql.AppendLine("      ,DescontoISSDesabilitado = @DescontoISSDesabilitado")
        sql.AppendLine("      ,Endereco = @Endereco")
        sql.AppendLine("      ,HoraInicio = @HoraInicio")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,Nome = @Nome")
        sql.AppendLine("      ,SomaPgto = @SomaPgto")
        sql.AppendLine("      ,SubTotal = @SubTotal")
        sql.AppendLine("      ,TextoSuplementar = @TextoSuplementar")
        sql.AppendLine("      ,Total = @Total")
        sql.AppendLine("      ,Troco = @Troco")
        sql.AppendLine("      ,ValorAcrescimo = @ValorAcrescimo")
        sql.AppendLine("      ,ValorDesconto = @ValorDesconto")
        ' If no row has that contCOO, nothing is updated and no error is raised. If several rows
        ' share it, all of them receive the same values.
        sql.AppendLine("WHERE  contCOO = @contCOO")

        Return sql.ToString

    End Function

    Friend Shared Function _consultarSQLDelete() As String

        Dim sql As New StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   MFDCuponsFiscais")
        sql.AppendLine("WHERE  contCOO = @contCOO")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' There is no WHERE clause, so running this text empties MFDCuponsFiscais entirely.
    ''' </summary>
    Friend Shared Function _apagarTodosSQL() As String

        Dim sql As New StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   MFDCuponsFiscais")

        Return sql.ToString

    End Function

    Friend Shared Function _totalizarCupomFiscalSql(ByVal CdPessoaUsuaria As Integer, _
                                                    ByVal NoImpressora As Integer, _
                                                    ByVal NoCupomFiscal As Integer, _
                                                    ByVal DtEmissao As Date) As String

        Dim sql As New StringBuilder

        ' SQL Server stores a local temp table in tempdb under a padded name, so OBJECT_ID is used
        ' to find this connection's own table. Dropping first keeps an earlier run on the same
        ' connection from making SELECT INTO fail.
        sql.AppendLine("If OBJECT_ID('tempdb..#TotalCupomFiscal') Is Not Null")
        sql.AppendLine("DROP TABLE #TotalCupomFiscal")
        sql.AppendLine("")
        ' The query groups on the four key columns, so the work table holds at most one row: the
        ' one for the coupon named by the parameters.
        sql.AppendLine("SELECT   CupomFiscal.Cd_PessoaUsuaria,")
        sql.AppendLine("		 CupomFiscal.No_Impressora,")
        sql.AppendLine("		 CupomFiscal.No_CupomFiscal,")
        sql.AppendLine("		 CupomFiscal.Dt_Emissao,")
        ' Each item value is Qt_Unidade times Vl_UnitVenda, rounded to 2 places before it is
        ' summed; for example, 3 units at 0.333 give 0.999, which rounds to 1.00. Items whose
        ' product has No_Tipo 1 or 3 count toward Vl_TotProd.
        sql.AppendLine("         IsNull(Sum(Case When Produto.No_Tipo IN (1,3) Then Convert(Decimal(12,2),Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda, 2))")
        sql.AppendLine("                    Else 0")
        sql.AppendLine("         End),0) As Vl_TotProd,")
        ' Items of No_Tipo 2 are summed as services, and the same sum fills both Vl_TotSer and
        ' Vl_BasCalIss.
        sql.AppendLine("         IsNull(Sum(Case When Produto.No_Tipo = 2 Then Convert(Decimal(12,2), Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda, 2))")
        sql.AppendLine("                    Else 0")
        sql.AppendLine("         End),0) As Vl_TotSer,")
        sql.AppendLine("         IsNull(Sum(Case When Produto.No_Tipo = 2 Then Convert(Decimal(12,2),Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda, 2))")
        sql.AppendLine("        	        Else 0")
        sql.AppendLine("         End),0) As Vl_BasCalIss,")
        ' ISS is computed per service item at the user company's Tx_Iss percent, rounded, and then
        ' summed. For example, an item of 100.00 at a Tx_Iss of 5 adds 5.00.
        sql.AppendLine("         IsNull(Sum(Case When Produto.No_Tipo = 2 Then Convert(Decimal(12,2),Round(Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda, 2) * (EmpresaUsuaria.Tx_Iss / 100), 2))")
        sql.AppendLine("        	        Else 0")
        sql.AppendLine("          End),0) As Vl_Iss,")
        ' Only product items with tax situation '000' or '020' form the ICMS base, scaled by each
        ' item's own Tx_BaseCalculo percent. For example, an item of 200.00 with a Tx_BaseCalculo
        ' of 50 adds 100.00.
        sql.AppendLine("          IsNull(Sum(Case When Produto.No_Tipo IN (1,3) And ItemCupomFiscal.No_SitTributaria IN ('000','020') Then Round(Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda, 2) * (ItemCupomFiscal.Tx_BaseCalculo / 100), 2)")
        sql.AppendLine("        	         Else 0")
        sql.AppendLine("          End),0) As Vl_BasCalIcms,")
        ' ICMS rounds three times: first the item value, then the base, then the base times the
        ' Tx_Icms percent. Continuing the example, a 100.00 base at a Tx_Icms of 18 adds 18.00.
        sql.AppendLine("          IsNull(Sum(Case When Produto.No_Tipo IN (1,3) And ItemCupomFiscal.No_SitTributaria IN ('000','020') Then Round(Round(Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda, 2) * (ItemCupomFiscal.Tx_BaseCalculo / 100), 2) * (ItemCupomFiscal.Tx_Icms / 100),2)")
        sql.AppendLine("        	         Else 0")
        sql.AppendLine("          End),0) As Vl_Icms,")
        ' Situations '040' and '050' go to Vl_Isentas and '060' goes to Vl_SubTrib. A product with
        ' any other situation code counts only in Vl_TotProd.
        sql.AppendLine("          IsNull(Sum(Case When Produto.No_Tipo IN (1,3) And ItemCupomFiscal.No_SitTributaria IN ('040','050') Then Convert(Decimal(12,2),Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda, 2))")
        sql.AppendLine("        	         Else 0")
        sql.AppendLine("          End),0) As Vl_Isentas,")
        sql.AppendLine("          IsNull(Sum(Case When Produto.No_Tipo IN (1,3) And ItemCupomFiscal.No_SitTributaria = '060' Then Convert(Decimal(12,2),Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda, 2))")
        sql.AppendLine("        	         Else 0")
        sql.AppendLine("          End),0) As Vl_SubTrib")
        sql.AppendLine("INTO     #TotalCupomFiscal")
        sql.AppendLine("FROM     CupomFiscal")
        ' All joins are INNER, so an item whose Produto or EmpresaUsuaria row is missing is left
        ' out of the sums. A coupon with no items yields no work row, so the UPDATE below leaves
        ' its columns unchanged.
        sql.AppendLine("         INNER JOIN ItemCupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("		            And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        sql.AppendLine("					And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        sql.AppendLine("					And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        sql.AppendLine("         INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("         INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                            And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        ' The four parameters together pick one coupon. Dt_Emissao is part of the key, so the same
        ' printer and coupon number on another date is a different coupon.
        sql.AppendLine("WHERE    CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("		 And CupomFiscal.No_Impressora = @NoImpressora")
        sql.AppendLine("		 And CupomFiscal.No_CupomFiscal = @NoCupomFiscal")
        sql.AppendLine("		 And CupomFiscal.Dt_Emissao = @DtEmissao")
        sql.AppendLine("GROUP BY CupomFiscal.Cd_PessoaUsuaria,")
        sql.AppendLine("		 CupomFiscal.No_Impressora,")
        sql.AppendLine("		 CupomFiscal.No_CupomFiscal,")
        sql.AppendLine("		 CupomFiscal.Dt_Emissao       ")
        sql.AppendLine("")
        ' Only seven columns are copied back. Vl_TotProd is summed into the work table, but
        ' CupomFiscal keeps its stored value.
        sql.AppendLine("UPDATE CupomFiscal")
        sql.AppendLine("SET    Vl_TotSer = #TotalCupomFiscal.Vl_TotSer,")
        sql.AppendLine("       Vl_BasCalIss = #TotalCupomFiscal.Vl_BasCalIss,")
        sql.AppendLine("       Vl_Iss = #TotalCupomFiscal.Vl_Iss,")
        sql.AppendLine("       Vl_BasCalIcms = #TotalCupomFiscal.Vl_BasCalIcms,")
        sql.AppendLine("       Vl_Icms = #TotalCupomFiscal.Vl_Icms,")
        sql.AppendLine("       Vl_Isentas = #TotalCupomFiscal.Vl_Isentas,")
        sql.AppendLine("       Vl_SubTrib = #TotalCupomFiscal.Vl_SubTrib")
        sql.AppendLine("FROM   CupomFiscal")
        ' Joining on the same four key columns limits the UPDATE to the coupon summed above.
        sql.AppendLine("       INNER JOIN #TotalCupomFiscal ON #TotalCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("		            And #TotalCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        sql.AppendLine("					And #TotalCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        sql.AppendLine("					And #TotalCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        sql.AppendLine("")
        ' Removes the work table once the UPDATE is done, so it doesn't stay on the connection
        ' until the next run drops it.
        sql.AppendLine("If Exists( Select * from Tempdb ..SysObjects Where Name Like '#TotalCupomFiscal%')")
        sql.AppendLine("DROP TABLE #TotalCupomFiscal")

        Return sql.ToString

    End Function

End Class
