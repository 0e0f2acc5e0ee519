Friend Class MFDItensPorCupomDALSQL
    ''' <summary>
    ''' Gera o Script SQL para consulta dos dados possiveis de serem utilizados como chave primaria.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim Str As New Text.StringBuilder
        Return Str.ToString
    End Function

    ''' <summary>
    ''' Gera o Script SQL para pesquisa dos registros.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CodigoItem As Integer = 0, Optional contCOOCupom As Integer = 0, Optional Ordem As Integer = 0) As String
        Dim Str As New Text.StringBuilder
        Str.AppendLine("SELECT ")
        Str.AppendLine("       MFDItensPorCupom.AcresDescPosterior,")
        Str.AppendLine("       MFDItensPorCupom.Cancelado,")
        Str.AppendLine("       MFDItensPorCupom.CodigoItem,")
        Str.AppendLine("       MFDItensPorCupom.contCOOCupom,")
        Str.AppendLine("       MFDItensPorCupom.HoraInicioCupom,")
        Str.AppendLine("       MFDItensPorCupom.Ic_Sincronizado,")
        Str.AppendLine("       MFDItensPorCupom.Ordem,")
        Str.AppendLine("       MFDItensPorCupom.Quantidade,")
        Str.AppendLine("       MFDItensPorCupom.SituacaoTributaria,")
        Str.AppendLine("       MFDItensPorCupom.ValorAcrescimo,")
        Str.AppendLine("       MFDItensPorCupom.ValorDesconto,")
        Str.AppendLine("       MFDItensPorCupom.ValorPosterior,")
        Str.AppendLine("       MFDItensPorCupom.ValorTotal,")
        Str.AppendLine("       MFDItensPorCupom.ValorUnitario,")
        Str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Str.AppendLine("FROM   MFDItensPorCupom")

        ' False at the start, so whichever nonzero key comes first opens the WHERE clause and each
        ' later one is prefixed with And.
        Dim existeWhere As Boolean

        ' Zero means no filter for each key, so no search can target the value 0. Example:
        ' CodigoItem 0, contCOOCupom 15, Ordem 2 gives WHERE contCOOCupom=@contCOOCupom And
        ' Ordem=@Ordem, and all three zero return every row.
        If CodigoItem <> 0 Then
            If Not existeWhere Then
                Str.AppendLine("WHERE    ")
                existeWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            ' Conditions come out in the order CodigoItem, contCOOCupom, Ordem, and the caller
            ' binds a parameter for each placeholder emitted.
            Str.AppendLine("MFDItensPorCupom.CodigoItem=@CodigoItem")
        End If
        If contCOOCupom <> 0 Then
            If Not existeWhere Then
                Str.AppendLine("WHERE    ")
                existeWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("MFDItensPorCupom.contCOOCupom=@contCOOCupom")
        End If
        If Ordem <> 0 Then
            If Not existeWhere Then
                Str.AppendLine("WHERE    ")
                existeWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("MFDItensPorCupom.Ordem=@Ordem")
        End If

        Return Str.ToString
    End Function

    ''' <summary>
    ''' Gera o Script SQL para pesquisa dos registros.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(CdTipoImportacaoVendaECF As Integer) As String
        ' A call with a single positional Integer resolves to this overload, because Visual Basic
        ' prefers the candidate that needs no optional defaults; to filter only by CodigoItem,
        ' pass it by name, as CodigoItem:=5.
        Dim Str As New Text.StringBuilder
        ' Cd_PessoaUsuaria and No_Impressora come from the ECF whose No_Serie matches the identity
        ' row joined below.
        Str.AppendLine("Select  ECF.Cd_PessoaUsuaria")
        Str.AppendLine("       ,ECF.No_Impressora")
        Str.AppendLine("       ,contCOOCupom As No_CupomFiscal")
        ' CONVERT to Date keeps only the calendar day of HoraInicioCupom.
        Str.AppendLine("       ,CONVERT(Date, HoraInicioCupom) As Dt_Emissao")
        Str.AppendLine("       ,Ordem As No_Item")
        ' The WHERE clause below keeps only rows where this same test holds, so Cd_Produto in the
        ' result always comes from ProdutoImportacaoVendaECF.
        Str.AppendLine("       ,Case When ProdutoImportacaoVendaECF.Cd_TipoImportacaoVendaECF = @CdTipoImportacaoVendaECF Then ProdutoImportacaoVendaECF.Cd_Produto")
        Str.AppendLine("             Else MFDItensCadastrados.Codigo")
        Str.AppendLine("        End As Cd_Produto")
        ' Derived from the totals rather than read: ValorTotal 12.00 over ValorUnitario 4.00 gives
        ' Qt_Unidade 3, while the stored Quantidade is returned separately as Qt_UnidadeECF.
        Str.AppendLine("       ,ValorTotal / ValorUnitario As Qt_Unidade")
        ' Both the table price and the sale price take the same ValorUnitario.
        Str.AppendLine("       ,ValorUnitario As Vl_UnitTabela")
        Str.AppendLine("       ,ValorUnitario As Vl_UnitVenda")
        ' Columns with no source in these tables are returned as fixed 0, NULL or '' values.
        Str.AppendLine("       ,0 As Vl_AltAut")
        Str.AppendLine("       ,0 As Vl_AltDig")
        ' The codes F1, I1 and N1 drive this CASE and the three that follow, each giving fixed
        ' results; every other aliquota falls to the Else branches.
        Str.AppendLine("       ,Case MFDAliquotas.Aliquota When 'F1' Then '060'")
        Str.AppendLine("                                   When 'I1' Then '040'")
        Str.AppendLine("                                   When 'N1' Then '041'")
        Str.AppendLine("                                   Else '000'")
        Str.AppendLine("        End As No_SitTributaria")
        Str.AppendLine("       ,Produto.Cd_Unidade")
        Str.AppendLine("       ,Case MFDAliquotas.Aliquota When 'F1' Then '0'")
        Str.AppendLine("                                   When 'I1' Then '0'")
        Str.AppendLine("                                   When 'N1' Then '0'")
        ' For other aliquotas the text minus any % sign becomes Tx_Icms, so '18%' gives '18'; the
        ' result stays text because every branch here is a string.
        Str.AppendLine("                                   Else Replace(MFDAliquotas.Aliquota,'%','')")
        Str.AppendLine("        End As Tx_Icms")
        Str.AppendLine("       ,Case MFDAliquotas.Aliquota When 'F1' Then 0")
        Str.AppendLine("                                   When 'I1' Then 0")
        Str.AppendLine("                                   When 'N1' Then 0")
        ' Unlike Tx_Icms this column is numeric: 0 for the three fixed codes and 100 otherwise.
        Str.AppendLine("                                   Else 100")
        Str.AppendLine("        End  As Tx_BaseCalculo")
        Str.AppendLine("       ,Case MFDAliquotas.Aliquota When 'F1' Then '6'")
        Str.AppendLine("                                   When 'I1' Then '4'")
        Str.AppendLine("                                   When 'N1' Then '8'")
        Str.AppendLine("                                   Else '0'")
        Str.AppendLine("        End  AS No_TribIcms")
        Str.AppendLine("       ,NUll  As Cd_SisTubulacao")
        ' The subquery takes the lowest Cd_PonVen in PonVen, so every row gets the same value, and
        ' MIN over an empty PonVen gives NULL.
        Str.AppendLine("       ,(Select Min(Cd_PonVen) From PonVen) As Cd_PonVen")
        ' Cd_CFOP is read from Cd_CFOPVendaEstadual of the product's nature for every row.
        Str.AppendLine("       ,NaturezaProduto.Cd_CFOPVendaEstadual As Cd_CFOP")
        Str.AppendLine("       ,'' As Cd_CompCFOP")
        Str.AppendLine("       ,NULL As Cd_Abastecimento")
        Str.AppendLine("       ,NULL As Cd_LancamentoCardex")
        Str.AppendLine("       ,NULL As Cd_Bomba")
        Str.AppendLine("       ,0 As Qt_KmPorLitro")
        Str.AppendLine("       ,0 As Vl_ComissaoVendedor")
        Str.AppendLine("       ,0 As Vl_AltFinalCupom")
        ' The item's Cancelado flag is passed through unchanged as Ic_Excluido.
        Str.AppendLine("       ,MFDItensPorCupom.Cancelado As Ic_Excluido")
        Str.AppendLine("       ,0 As No_HashR05a")
        Str.AppendLine("       ,0 As Tx_Iss")
        Str.AppendLine("       ,MFDItensPorCupom.Quantidade As Qt_UnidadeECF")
        Str.AppendLine("       ,0 As Vl_BCPis")
        Str.AppendLine("       ,0 As Vl_BCCofins")
        Str.AppendLine("       ,GrupoTributacaoPIS.No_CstSaida As No_CstPisCofins")
        Str.AppendLine("       ,GrupoTributacaoPIS.No_NaturezaReceita")
        Str.AppendLine("FROM    MFDItensPorCupom")
        ' CROSS JOIN pairs each item with every MFDIdentidadeECF row, and the ECF join keeps only
        ' pairs whose IDNumSerie is a registered No_Serie; with two such identity rows each item
        ' is returned twice.
        Str.AppendLine("        CROSS JOIN MFDIdentidadeECF")
        ' Items reach their registered item through IDCodigoItem, and that item's Codigo is then
        ' the key into ProdutoImportacaoVendaECF.
        Str.AppendLine("        INNER JOIN MFDItensCadastrados On MFDItensCadastrados.IDCodigoItem = MFDItensPorCupom.CodigoItem")
        ' No coupon column is selected; this join only drops items whose contCOOCupom has no
        ' MFDCuponsFiscais row, and repeats an item if several coupons share that contCOO.
        Str.AppendLine("        INNER JOIN MFDCuponsFiscais ON MFDCuponsFiscais.contCOO = MFDItensPorCupom.contCOOCupom")
        Str.AppendLine("        INNER JOIN ECF ON ECF.No_Serie = MFDIdentidadeECF.IDNumSerie")
        ' The mapping must belong to the same Cd_PessoaUsuaria as the ECF and list the item's
        ' Codigo as Cd_ProdutoVendaECF; every join here is INNER, so an item without such a
        ' mapping is left out.
        Str.AppendLine("        INNER JOIN ProdutoImportacaoVendaECF ON ProdutoImportacaoVendaECF.Cd_PessoaUsuaria = ECF.Cd_PessoaUsuaria")
        Str.AppendLine("                   And ProdutoImportacaoVendaECF.Cd_ProdutoVendaECF = MFDItensCadastrados.Codigo")
        Str.AppendLine("       INNER JOIN MFDAliquotas ON MFDAliquotas.IDCodAliquota = MFDItensPorCupom.SituacaoTributaria")
        ' Produto is found through the mapped Cd_Produto for the same Cd_PessoaUsuaria, and its
        ' nature and PIS group join in turn, each dropping the row when missing.
        Str.AppendLine("       INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ProdutoImportacaoVendaECF.Cd_PessoaUsuaria")
        Str.AppendLine("                  And Produto.Cd_Produto = ProdutoImportacaoVendaECF.Cd_Produto")
        Str.AppendLine("       INNER JOIN NaturezaProduto ON NaturezaProduto.Cd_Natureza = Produto.Cd_Natureza")
        Str.AppendLine("       INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        ' The single bound @CdTipoImportacaoVendaECF serves both this filter and the Cd_Produto
        ' CASE.
        Str.AppendLine("WHERE ProdutoImportacaoVendaECF.Cd_TipoImportacaoVendaECF = @CdTipoImportacaoVendaECF")
        Return Str.ToString

    End Function


    ''' <summary>
    ''' Gera script SQL utilizado para obtenção de dados.
    ''' </summary>
    ''' <param name="Ordem">Chave primaria para persistencia utilizada.</param>
    ''' <param name="contCOOCupom">Chave primaria para persistencia utilizada.</param>
    Friend Shared Function _obterSQLSelect(ByRef Ordem As Integer, ByRef contCOOCupom As Integer) As String
        ' The ByRef keys are only read, never assigned, so the caller's variables are unchanged.
        Dim Str As New Text.StringBuilder
        Str.AppendLine("SELECT ")
        Str.AppendLine("       MFDItensPorCupom.AcresDescPosterior,")
        Str.AppendLine("       MFDItensPorCupom.Cancelado,")
        Str.AppendLine("       MFDItensPorCupom.CodigoItem,")
        Str.AppendLine("       MFDItensPorCupom.contCOOCupom,")
        Str.AppendLine("       MFDItensPorCupom.HoraInicioCupom,")
        Str.AppendLine("       MFDItensPorCupom.Ic_Sincronizado,")
        Str.AppendLine("       MFDItensPorCupom.Ordem,")
        Str.AppendLine("       MFDItensPorCupom.Quantidade,")
        Str.AppendLine("       MFDItensPorCupom.SituacaoTributaria,")
        Str.AppendLine("       MFDItensPorCupom.ValorAcrescimo,")
        Str.AppendLine("       MFDItensPorCupom.ValorDesconto,")
        Str.AppendLine("       MFDItensPorCupom.ValorPosterior,")
        Str.AppendLine("       MFDItensPorCupom.ValorTotal,")
        Str.AppendLine("       MFDItensPorCupom.ValorUnitario,")
        ' BINARY_CHECKSUM(*) spans every column of MFDItensPorCupom, so it equals the No_CheckSum
        ' from _obterNoCheckSumSQLSelect for the same row.
        Str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Str.AppendLine("FROM   MFDItensPorCupom")

        Dim existeWhere As Boolean

        ' Ordem is tested first, then contCOOCupom; both nonzero give WHERE Ordem=@Ordem And
        ' contCOOCupom=@contCOOCupom, the pair the update and delete use. With Ordem 0 and
        ' contCOOCupom 15 only the coupon filter remains and every item of coupon 15 comes back.
        If Ordem <> 0 Then
            If Not existeWhere Then
                Str.AppendLine("WHERE    ")
                existeWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("MFDItensPorCupom.Ordem=@Ordem")
        End If
        If contCOOCupom <> 0 Then
            If Not existeWhere Then
                Str.AppendLine("WHERE    ")
                existeWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("MFDItensPorCupom.contCOOCupom=@contCOOCupom")
        End If

        Return Str.ToString
    End Function

    ''' <summary>
    ''' Gera script SQL para validar se o registro ja existe cadastrado.
    ''' </summary>
    ''' <param name="Ordem">Chave primaria para persistencia utilizada.</param>
    ''' <param name="contCOOCupom">Chave primaria para persistencia utilizada.</param>
    Friend Shared Function _existeSQLSelect(ByRef Ordem As Integer, ByRef contCOOCupom As Integer) As String
        ' Same columns and filter as _obterSQLSelect, without the checksum.
        Dim Str As New Text.StringBuilder
        Str.AppendLine("SELECT ")
        Str.AppendLine("       MFDItensPorCupom.AcresDescPosterior,")
        Str.AppendLine("       MFDItensPorCupom.Cancelado,")
        Str.AppendLine("       MFDItensPorCupom.CodigoItem,")
        Str.AppendLine("       MFDItensPorCupom.contCOOCupom,")
        Str.AppendLine("       MFDItensPorCupom.HoraInicioCupom,")
        Str.AppendLine("       MFDItensPorCupom.Ic_Sincronizado,")
        Str.AppendLine("       MFDItensPorCupom.Ordem,")
        Str.AppendLine("       MFDItensPorCupom.Quantidade,")
        Str.AppendLine("       MFDItensPorCupom.SituacaoTributaria,")
        Str.AppendLine("       MFDItensPorCupom.ValorAcrescimo,")
        Str.AppendLine("       MFDItensPorCupom.ValorDesconto,")
        Str.AppendLine("       MFDItensPorCupom.ValorPosterior,")
        Str.AppendLine("       MFDItensPorCupom.ValorTotal,")
        Str.AppendLine("       MFDItensPorCupom.ValorUnitario")
        Str.AppendLine("FROM   MFDItensPorCupom")

        Dim existeWhere As Boolean

        ' A zero key drops its condition, so with both keys zero any row of the table is found.
        If Ordem <> 0 Then
            If Not existeWhere Then
                Str.AppendLine("WHERE    ")
                existeWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("MFDItensPorCupom.Ordem=@Ordem")
        End If
        If contCOOCupom <> 0 Then
            If Not existeWhere Then
                Str.AppendLine("WHERE    ")
                existeWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("MFDItensPorCupom.contCOOCupom=@contCOOCupom")
        End If

        Return Str.ToString
    End Function

    ''' <summary>
    ''' Gera script SQL para obtenção do checksum do registro.
    ''' </summary>
    ''' <param name="Ordem">Chave primaria para persistencia utilizada.</param>
    ''' <param name="contCOOCupom">Chave primaria para persistencia utilizada.</param>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef Ordem As Integer, ByRef contCOOCupom As Integer) As String
        Dim Str As New Text.StringBuilder
        Str.AppendLine("SELECT ")
        Str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Str.AppendLine("FROM   MFDItensPorCupom")

        Dim existeWhere As Boolean

        ' Only with both keys nonzero is the result narrowed to one row's checksum; a zero key
        ' drops its condition as in the other selects.
        If Ordem <> 0 Then
            If Not existeWhere Then
                Str.AppendLine("WHERE    ")
                existeWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("MFDItensPorCupom.Ordem=@Ordem")
        End If
        If contCOOCupom <> 0 Then
            If Not existeWhere Then
                Str.AppendLine("WHERE    ")
                existeWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("MFDItensPorCupom.contCOOCupom=@contCOOCupom")
        End If

        Return Str.ToString
    End Function

    ''' <summary>
    ''' Gera Script SQL para insert.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim Str As New Text.StringBuilder

        ' All fourteen columns take parameters of the same names, and the caller binds each one,
        ' both keys included.
        Str.AppendLine("INSERT INTO MFDItensPorCupom")
        Str.AppendLine("           (AcresDescPosterior")
        Str.AppendLine("           ,Cancelado")
        Str.AppendLine("           ,CodigoItem")
        Str.AppendLine("           ,contCOOCupom")
        Str.AppendLine("           ,HoraInicioCupom")
        Str.AppendLine("           ,Ic_Sincronizado")
        Str.AppendLine("           ,Ordem")
        Str.AppendLine("           ,Quantidade")
        Str.AppendLine("           ,SituacaoTributaria")
        Str.AppendLine("           ,ValorAcrescimo")
        Str.AppendLine("           ,ValorDesconto")
        Str.AppendLine("           ,ValorPosterior")
        Str.AppendLine("           ,ValorTotal")
        Str.AppendLine("           ,ValorUnitario)")
        Str.AppendLine("VALUES")
        Str.AppendLine("           (@AcresDescPosterior")
        Str.AppendLine("           ,@Cancelado")
        Str.AppendLine("           ,@CodigoItem")
        Str.AppendLine("           ,@contCOOCupom")
        Str.AppendLine("           ,@HoraInicioCupom")
        Str.AppendLine("           ,@Ic_Sincronizado")
        Str.AppendLine("           ,@Ordem")
        Str.AppendLine("           ,@Quantidade")
        Str.AppendLine("           ,@SituacaoTributaria")
        Str.AppendLine("           ,@ValorAcrescimo")
        Str.AppendLine("           ,@ValorDesconto")
        Str.AppendLine("           ,@ValorPosterior")
        Str.AppendLine("           ,@ValorTotal")
        Str.AppendLine("           ,@ValorUnitario)")

        Return Str.ToString
    End Function

    ''' <summary>
    ''' Gera Script SQL para update.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim Str As New Text.StringBuilder

        ' Sets the other twelve columns; Ordem and contCOOCupom appear only in the WHERE clause,
        ' so an update never moves a row to another key.
        Str.AppendLine("Update MFDItensPorCupom")
        Str.AppendLine("SET    AcresDescPosterior = @AcresDescPosterior")
        Str.AppendLine("      ,Cancelado = @Cancelado")
        Str.AppendLine("      ,HoraInicioCupom = @HoraInicioCupom")
        Str.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        Str.AppendLine("      ,CodigoItem = @CodigoItem")
        Str.AppendLine("      ,Quantidade = @Quantidade")
        Str.AppendLine("      ,SituacaoTributaria = @SituacaoTributaria")
        Str.AppendLine("      ,ValorAcrescimo = @ValorAcrescimo")
        Str.AppendLine("      ,ValorDesconto = @ValorDesconto")
        Str.AppendLine("      ,ValorPosterior = @ValorPosterior")
        Str.AppendLine("      ,ValorTotal = @ValorTotal")
        Str.AppendLine("      ,ValorUnitario = @ValorUnitario")
        ' Unlike the selects, both keys are always present here, and a value of 0 is compared as
        ' is rather than dropped.
        Str.AppendLine("WHERE  Ordem = @Ordem")
        Str.AppendLine("       And contCOOCupom = @contCOOCupom")

        Return Str.ToString
    End Function

    ''' <summary>
    ''' Gera Script SQL para DELETE.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim Str As New Text.StringBuilder

        Str.AppendLine("DELETE ")
        Str.AppendLine("FROM   MFDItensPorCupom")
        ' Ordem 0 matches only rows whose Ordem is 0; it does not widen the delete.
        Str.AppendLine("WHERE  Ordem = @Ordem")
        Str.AppendLine("       And contCOOCupom = @contCOOCupom")

        Return Str.ToString
    End Function

    ''' <summary>
    ''' Gera Script SQL para DELETE de todos.
    ''' </summary>
    Friend Shared Function _apagarTodosSQL() As String
        Dim Str As New Text.StringBuilder

        ' No WHERE clause and no parameters, so every row of MFDItensPorCupom is removed.
        Str.AppendLine("DELETE ")
        Str.AppendLine("FROM   MFDItensPorCupom")

        Return Str.ToString
    End Function
End Class
