' Builds the SQL Server SELECT statements that read one outgoing note (its items, header,
' payments, cancellation or voiding) and one Sangria withdrawal, and renames the columns to an
' integration layout. Each function only returns text. The caller must bind the named parameters:
' @CdPessoaUsuaria, @CdTipoNF and @NoNota for the note queries, and @CdPessoaUsuaria with
' @CdSangria for the withdrawal. The note queries share that key and differ in their No_StatusNFe
' filter: 1 or 4 for items, header and payments, 2 for cancelled and 5 for voided. The NROPEDIDO
' and CHAVE codes are derived the same way wherever they appear, so queries run for the same note
' return identical values.
Imports System.Text

Partial Friend Class NotaSaidaDALSQL

#Region "Leitura"
    ''' <summary>
    ''' Returns one row per item of the note, joined with product, PIS tax group, cash register and
    ''' integration codes. The joins to ItemNotaSaida, Produto and GrupoTributacaoPIS are INNER, so
    ''' a note with no items, or items lacking those rows, returns nothing.
    ''' </summary>
    Friend Shared Function _consultarVendaSQL() As String

        Dim VSql As New StringBuilder

        ' NROPEDIDO is the series padded to two digits, then the emission date in style 3
        ' (dd/mm/yy) without slashes, then the emission time in style 108 (hh:mm:ss) without
        ' colons. Series 7 emitted at 14:05:09 gives "07", the six date digits, then "140509": 14
        ' characters. A series of three or more digits gives REPLICATE a negative count, which
        ' returns NULL and makes the whole code NULL.
        VSql.AppendLine("SELECT  REPLICATE('0', 2 - Len(Convert(Varchar,TipoNF.Ds_Serie))) + Convert(Varchar,TipoNF.Ds_Serie) +")
        VSql.AppendLine("        REPLACE(Convert(Varchar,NotaSaida.Dt_Emissao,3),'/','') +")
        VSql.AppendLine("        REPLACE(Convert(CHAR,Convert(time,NotaSaida.Hr_Emissao),108),':','') As NROPEDIDO")
        ' NROSERIE pads to three digits instead of two, so series 7 becomes "007" here but "07"
        ' inside NROPEDIDO and CHAVE.
        VSql.AppendLine("       ,REPLICATE('0', 3 - Len(Convert(Varchar,TipoNF.Ds_Serie))) + Convert(Varchar,TipoNF.Ds_Serie) As NROSERIE")
        VSql.AppendLine("       ,NotaSaida.No_Nota As NROCUPOM")
        VSql.AppendLine("       ,ProdutoIntegracao.Cd_ProdutoIntegracao As CODPRODUTO")
        VSql.AppendLine("       ,ParametroIntegracao.Id_Empresa")
        VSql.AppendLine("       ,ItemNotaSaida.Vl_UnitVenda As VRCUSTO --Estoque.Vl_CustoMedioInicial As VRCUSTO ")
        VSql.AppendLine("       ,ItemNotaSaida.Vl_UnitVenda As VRVENDA")
        VSql.AppendLine("       ,ItemNotaSaida.Qt_Unidade As QTDE")
        VSql.AppendLine("       ,'N' As PROMOCAO")
        VSql.AppendLine("       ,Produto.Nm_Produto As DESCRICAO")
        VSql.AppendLine("       ,Produto.Cd_Unidade As UNIDADE")
        ' Tax situation 040 maps to IST, 041 to NTB, and 060 or any unlisted code to STB. The
        ' comparison is against text, so the code must keep its leading zero to match.
        VSql.AppendLine("       ,Case When ItemNotaSaida.No_SitTributaria = '060' Then 'STB'")
        VSql.AppendLine("       	     When ItemNotaSaida.No_SitTributaria = '040' Then 'IST'")
        VSql.AppendLine("       		 When ItemNotaSaida.No_SitTributaria = '041' Then 'NTB'")
        VSql.AppendLine("       	     Else 'STB'")
        VSql.AppendLine("       	End As ALIQUOTA")
        VSql.AppendLine("       ,ItemNotaSaida.Tx_Icms As ALIQUOTA")
        VSql.AppendLine("       ,NotaSaida.Dt_Emissao As DTVENDA")
        VSql.AppendLine("       ,NotaSaida.Cd_Caixa")
        VSql.AppendLine("       ,PessoaIntegracaoFuncionario.Cd_Operador As OPERADOR")
        VSql.AppendLine("       ,ItemNotaSaida.No_Item As NROITEM")
        VSql.AppendLine("       ,NULL As CODDPTO")
        VSql.AppendLine("       ,NULL As CODGRUPO")
        VSql.AppendLine("       ,NULL As CODSUBGRUPO")
        VSql.AppendLine("       ,ItemNotaSaida.Vl_Comissao As COMISSAO")
        ' Takes the integration code of the employee recorded on the item's Abastecimento,
        ' otherwise the note's seller. Abastecimento is LEFT joined, so an item without
        ' Cd_Abastecimento falls through to the seller.
        VSql.AppendLine("       ,IsNULL(PessoaIntegracaoFuncionarioAbastecimento.Cd_PessoaIntegracao,PessoaIntegracaoFuncionarioVendor.Cd_PessoaIntegracao)  As CODVENDEDOR")
        VSql.AppendLine("       ,0 As DESC_ACRE ")
        ' PIS is 'S' only when the product's tax group has CST 1, 2 or 3 on output; any other
        ' value, NULL included, gives 'N'.
        VSql.AppendLine("       ,Case When GrupoTributacaoPIS.No_CstSaida IN(1,2,3) Then 'S'")
        VSql.AppendLine("             Else 'N'")
        VSql.AppendLine("        End As PIS")
        VSql.AppendLine("       ,PessoaIntegracao.Cd_PessoaIntegracao As CODPARCEIRO")
        VSql.AppendLine("       ,'N' As STATE")
        VSql.AppendLine("       ,0 As CCF")
        ' The WHERE clause admits only status 1 or 4, so no row reaching this query has status 2.
        ' CANCELADO therefore always comes out 'N' and TIPOCANC an empty string.
        VSql.AppendLine("       ,Case NotaSaida.No_StatusNFe When 2 Then 'S'")
        VSql.AppendLine("                                    Else 'N'")
        VSql.AppendLine("        End  As CANCELADO")
        VSql.AppendLine("       ,Case  When  NotaSaida.No_StatusNFe = 2 Then 'C'")
        VSql.AppendLine("       	Else  ''")
        VSql.AppendLine("        End As TIPOCANC")
        VSql.AppendLine("       ,Pessoa.Nm_Pessoa As RAZAO")
        VSql.AppendLine("       ,NULL As IDPISCOFINS ")
        VSql.AppendLine("       ,NULL As MARGEM_COMISSAO")
        VSql.AppendLine("       ,NULL As QTDELIBAMBEV")
        VSql.AppendLine("       ,NULL As DESCLIBAMBEV")
        ' Strips dots, dashes and slashes so a formatted CPF or CNPJ leaves only its digits.
        ' Pessoa is LEFT joined, so a note without a person gives NULL here, as it does for RAZAO.
        VSql.AppendLine("       ,Replace(Replace(Replace(Pessoa.Cd_CgcCpf,'.',''),'-',''),'/','') As CNPJ_CPF")
        VSql.AppendLine("       ,NULL As NROCOMANDA")
        VSql.AppendLine("       ,NULL As ID_CUPOM")
        VSql.AppendLine("       ,NULL As ID_CUPOM_PROD")
        VSql.AppendLine("       ,ItemNotaSaida.Vl_UnitVenda As VRCUSTOREP--Estoque.Vl_CustoMedioFinal As VRCUSTOREP")
        VSql.AppendLine("       ,'A' As IAT")
        VSql.AppendLine("       ,NULL As DESC_ACRE_MEDIO")
        VSql.AppendLine("       ,NULL As DESC_ACRE_ITEM")
        VSql.AppendLine("       ,'S' As VENDA_NFC")
        ' CHAVE joins the two-digit series to the cash register's opening date (ddmmyy) and its
        ' opening time with colons removed. When no Caixa row matches, the LEFT JOIN yields NULLs
        ' and the concatenation makes CHAVE NULL.
        VSql.AppendLine("       ,REPLICATE('0', 2 - Len(Convert(Varchar,TipoNF.Ds_Serie))) + Convert(Varchar,TipoNF.Ds_Serie) +")
        VSql.AppendLine("        REPLACE(Convert(Varchar,Caixa.Dt_Abertura,3),'/','') +")
        VSql.AppendLine("        REPLACE(Caixa.Hr_Abertura,':','') As CHAVE")


        VSql.AppendLine("FROM   NotaSaida")
        VSql.AppendLine("       INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        VSql.AppendLine("	   INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria =NotaSaida.Cd_PessoaUsuaria ")
        VSql.AppendLine("	                     And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        VSql.AppendLine("       LEFT JOIN  Pessoa ON Pessoa.Cd_Pessoa = NotaSaida.Cd_Pessoa")
        VSql.AppendLine("       INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        VSql.AppendLine("       		      And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        VSql.AppendLine("       			  And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        VSql.AppendLine("      LEFT JOIN Abastecimento On Abastecimento.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        VSql.AppendLine("                 And Abastecimento.Cd_Abastecimento = ItemNotaSaida.Cd_Abastecimento")
        VSql.AppendLine("       INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        VSql.AppendLine("       		          And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        VSql.AppendLine("       INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        VSql.AppendLine("       LEFT  JOIN Caixa ON Caixa.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        VSql.AppendLine("       		      And Caixa.Cd_Caixa = NotaSaida.Cd_Caixa")
        VSql.AppendLine("       LEFT  JOIN Estoque ON Estoque.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        VSql.AppendLine("       		          And Estoque.Cd_Produto = ItemNotaSaida.Cd_Produto")
        VSql.AppendLine("       				  And Estoque.Dt_Movimento = NotaSaida.Dt_Emissao")
        VSql.AppendLine("       				  And Estoque.Cd_TipoKardex = ItemNotaSaida.Cd_Kardex")
        ' PessoaIntegracao is joined four times by Cd_Pessoa alone: for the cash employee,
        ' customer, seller and Abastecimento employee. A person with more than one integration row
        ' repeats the item rows.
        VSql.AppendLine("       LEFT JOIN  PessoaIntegracao As PessoaIntegracaoFuncionario ON PessoaIntegracaoFuncionario.Cd_Pessoa = Caixa.Cd_Funcionario")
        VSql.AppendLine("       LEFT JOIN  PessoaIntegracao ON PessoaIntegracao.Cd_Pessoa = NotaSaida.Cd_Pessoa")
        VSql.AppendLine("       LEFT JOIN  PessoaIntegracao As PessoaIntegracaoFuncionarioVendor ON PessoaIntegracaoFuncionarioVendor.Cd_Pessoa = NotaSaida.Cd_Vendedor")
        VSql.AppendLine("       LEFT JOIN  PessoaIntegracao As PessoaIntegracaoFuncionarioAbastecimento ON PessoaIntegracaoFuncionarioAbastecimento.Cd_Pessoa  = Abastecimento.Cd_FuncionarioAbasteceu")
        VSql.AppendLine("	   LEFT JOIN  ProdutoIntegracao ON ProdutoIntegracao.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        VSql.AppendLine("       	          And ProdutoIntegracao.Cd_Produto  = ItemNotaSaida.Cd_Produto")
        VSql.AppendLine("Where  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        VSql.AppendLine("       And NotaSaida.Cd_TipoNF = @CdTipoNF")
        VSql.AppendLine("       And NotaSaida.No_Nota = @NoNota")
        ' Status values are written into the text as literals, not parameters. The empty
        ' AppendLine only breaks the line, and the closing parenthesis ends the OR group.
        VSql.Append("           And (NotaSaida.No_StatusNFe =").Append(1)
        VSql.AppendLine("")
        VSql.Append("                Or NotaSaida.No_StatusNFe =").Append(4).Append(")")

        Return VSql.ToString

    End Function

    ''' <summary>
    ''' Returns one header row for the note with totals, NF-e key, protocols and stored XML. TIPO,
    ''' PROC, CANCELADA, MODELO, STATUSNFE and IND_PGTO are constants, the same on every row.
    ''' </summary>
    Friend Shared Function _consultarNotaSaidaSQL() As String

        Dim VSql As New StringBuilder

        VSql.AppendLine("Select  0 As CODNFC,")
        VSql.AppendLine("       'S' As TIPO,")
        VSql.AppendLine("        NotaSaida.No_Nota As NRONF,")
        VSql.AppendLine("        NotaSaida.No_Nota As NRONF,")
        VSql.AppendLine("        REPLICATE('0', 2 - Len(Convert(Varchar,TipoNF.Ds_Serie))) + Convert(Varchar,TipoNF.Ds_Serie) +")
        VSql.AppendLine("        REPLACE(Convert(Varchar,NotaSaida.Dt_Emissao,3),'/','') +")
        VSql.AppendLine("        REPLACE(Convert(CHAR,Convert(time,NotaSaida.Hr_Emissao),108),':','') As NROPEDIDO,")
        VSql.AppendLine("        NotaSaida.Dt_Emissao As DTEMISSAO,")
        ' TOTALNF takes the net total and TOTALPROD the gross total. TOTALICM has no As keyword,
        ' but T-SQL still reads it as the alias.
        VSql.AppendLine("        NotaSaida.Vl_TotalLiquido As TOTALNF,")
        VSql.AppendLine("        NotaSaida.Vl_Total As TOTALPROD,")
        VSql.AppendLine("        NotaSaida.Vl_Icms TOTALICM,")
        VSql.AppendLine("        NotaSaida.Vl_Desconto As TOTALDESC,")
        VSql.AppendLine("       'S' As 'PROC',")
        VSql.AppendLine("       'N' As CANCELADA,")
        VSql.AppendLine("       '65' As MODELO,")
        VSql.AppendLine("        REPLICATE('0', 3 - Len(Convert(Varchar,TipoNF.Ds_Serie))) + Convert(Varchar,TipoNF.Ds_Serie) As SERIE,")
        VSql.AppendLine("        ParametroIntegracao.Id_Empresa As IDEMPRESA,")
        VSql.AppendLine("        NotaSaida.Ds_ChaveNfe As CHAVENFE,")
        VSql.AppendLine("        'P' As STATUSNFE,")
        VSql.AppendLine("        NotaSaida.Ds_ProtocoloNfe As PROTOCOLO_NFE,")
        ' Here the seller comes only from the note's Cd_Vendedor, unlike the item query, which
        ' prefers the Abastecimento employee.
        VSql.AppendLine("        FuncionarioVendedor.Cd_PessoaIntegracao As CODVENDEDOR,")
        VSql.AppendLine("        NotaSaida.Dt_Emissao As DTCADASTRO,")
        VSql.AppendLine("        NotaSaida.Ds_ProtocoloCancelamento As PROTOCOLO_CANCELAMENTO,")
        VSql.AppendLine("        NotaSaida.Ds_XML As ARQUIVO_XML,")
        VSql.AppendLine("        NotaSaida.Dt_Saida As DTHORASAIDA,")
        ' Same CHAVE derivation as the item query, and likewise NULL when the note has no matching
        ' Caixa row.
        VSql.AppendLine("        REPLICATE('0', 2 - Len(Convert(Varchar,TipoNF.Ds_Serie))) + Convert(Varchar,TipoNF.Ds_Serie) +")
        VSql.AppendLine("        REPLACE(Convert(Varchar,Caixa.Dt_Abertura,3),'/','') +")
        VSql.AppendLine("        REPLACE(Caixa.Hr_Abertura,':','') As CHAVE,")
        VSql.AppendLine("        NotaSaida.Dt_Emissao As DTPROCESSAMENTO,")
        VSql.AppendLine("        2 As IND_PGTO")
        VSql.AppendLine("From   NotaSaida")
        VSql.AppendLine("       INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        VSql.AppendLine("       INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        VSql.AppendLine("                        And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        VSql.AppendLine("       LEFT  JOIN Caixa ON Caixa.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        VSql.AppendLine("                          And Caixa.Cd_Caixa = NotaSaida.Cd_Caixa")
        VSql.AppendLine("       LEFT JOIN  PessoaIntegracao As PessoaIntegracaoFuncionario ON PessoaIntegracaoFuncionario.Cd_Pessoa = Caixa.Cd_Funcionario")
        VSql.AppendLine("       LEFT JOIN  PessoaIntegracao ON PessoaIntegracao.Cd_Pessoa = NotaSaida.Cd_Pessoa")
        VSql.AppendLine("       LEFT JOIN  PessoaIntegracao As FuncionarioVendedor ON FuncionarioVendedor.Cd_Pessoa = NotaSaida.Cd_Vendedor")
        VSql.AppendLine("Where  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        VSql.AppendLine("       And NotaSaida.Cd_TipoNF = @CdTipoNF")
        VSql.AppendLine("       And NotaSaida.No_Nota = @NoNota")
        ' Same status filter as the item and payment queries, so all three select notes by the
        ' same statuses.
        VSql.Append("           And (NotaSaida.No_StatusNFe =").Append(1)
        VSql.AppendLine("")
        VSql.Append("                Or NotaSaida.No_StatusNFe =").Append(4).Append(")")


        Return VSql.ToString

    End Function

    ''' <summary>
    ''' Returns the cancellation row for a note at status 2. NROPEDIDO, SERIE and CHAVE use the same
    ''' expressions as the sale queries, so they match what those queries compute from the same
    ''' columns.
    ''' </summary>
    Friend Shared Function _consultarNotaSaidaCanceladaSQL() As String

        Dim VSql As New StringBuilder

        VSql.AppendLine("Select ")
        VSql.AppendLine("       0 As CODNF_CANCELAMENTO,")
        VSql.AppendLine("       ParametroIntegracao.Id_Empresa As IDEMPRESA,")
        ' The operator is the integration code of the cash register's employee; it is NULL without
        ' a Caixa row or without an integration row for that employee.
        VSql.AppendLine("       PessoaIntegracaoFuncionario.Cd_Operador As CODOPERADOR,")
        VSql.AppendLine("       NotaSaida.No_Nota As NRONF,")
        VSql.AppendLine("       REPLICATE('0', 2 - Len(Convert(Varchar,TipoNF.Ds_Serie))) + Convert(Varchar,TipoNF.Ds_Serie) +")
        VSql.AppendLine("       REPLACE(Convert(Varchar,NotaSaida.Dt_Emissao,3),'/','') +")
        VSql.AppendLine("       REPLACE(Convert(CHAR,Convert(time,NotaSaida.Hr_Emissao),108),':','') As NROPEDIDO,")
        VSql.AppendLine("       NotaSaida.Dt_Emissao As DTCANCELAMENTO,")
        ' MODELO is the integer 65 here, while the header query returns the text '65'.
        VSql.AppendLine("       65 As MODELO,")
        VSql.AppendLine("       REPLICATE('0', 3 - Len(Convert(Varchar,TipoNF.Ds_Serie))) + Convert(Varchar,TipoNF.Ds_Serie) As SERIE,")
        VSql.AppendLine("       NotaSaida.Ds_ChaveNFe As CHAVENFE,")
        VSql.AppendLine("       NotaSaida.Ds_ProtocoloCancelamento As PROTOCOLO_CANCELAMENTO,")
        VSql.AppendLine("       'C' As STATUSCANCELAMENTO,")
        VSql.AppendLine("       '' As MOTIVO,")
        VSql.AppendLine("       REPLICATE('0', 2 - Len(Convert(Varchar,TipoNF.Ds_Serie))) + Convert(Varchar,TipoNF.Ds_Serie) +")
        VSql.AppendLine("       REPLACE(Convert(Varchar,Caixa.Dt_Abertura,3),'/','') +")
        VSql.AppendLine("       REPLACE(Caixa.Hr_Abertura,':','') As CHAVE,")
        ' The same Ds_XML column is returned as ARQUIVO_XML by the header query and as the
        ' cancellation file here.
        VSql.AppendLine("       NotaSaida.Ds_XML As ARQUIVO_XML_CANCELAMENTO ")
        VSql.AppendLine("From   NotaSaida")
        VSql.AppendLine("       INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        VSql.AppendLine("       INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        VSql.AppendLine("                        And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        VSql.AppendLine("       LEFT  JOIN Caixa ON Caixa.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        VSql.AppendLine("                          And Caixa.Cd_Caixa = NotaSaida.Cd_Caixa")
        VSql.AppendLine("       LEFT JOIN  PessoaIntegracao As PessoaIntegracaoFuncionario ON PessoaIntegracaoFuncionario.Cd_Pessoa = Caixa.Cd_Funcionario")
        VSql.AppendLine("       LEFT JOIN  PessoaIntegracao ON PessoaIntegracao.Cd_Pessoa = NotaSaida.Cd_Pessoa")
        VSql.AppendLine("       LEFT JOIN  PessoaIntegracao As FuncionarioVendedor ON FuncionarioVendedor.Cd_Pessoa = NotaSaida.Cd_Vendedor")
        VSql.AppendLine("Where  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        VSql.AppendLine("       And NotaSaida.Cd_TipoNF = @CdTipoNF")
        VSql.AppendLine("       And NotaSaida.No_Nota = @NoNota")
        ' Only status 2 passes. A note still at status 1 or 4 returns no row here and is read
        ' through the sale queries instead.
        VSql.Append("           And NotaSaida.No_StatusNFe =").Append(2)

        Return VSql.ToString

    End Function


    ''' <summary>
    ''' Returns one voiding record for a note at status 5. NUMERACAO_INI and NUMERACAO_FIM both hold
    ''' No_Nota, so each record covers a range of exactly one number.
    ''' </summary>
    Friend Shared Function _consultarNotaSaidaInutilizadaSQL() As String

        Dim VSql As New StringBuilder

        VSql.AppendLine("Select ")
        VSql.AppendLine("       0 As CODINUTILIZACAO,")
        VSql.AppendLine("       NotaSaida.Dt_Emissao As DATA,")
        VSql.AppendLine("       NotaSaida.No_Nota As NUMERACAO_INI,")
        VSql.AppendLine("       NotaSaida.No_Nota As NUMERACAO_FIM,")
        ' PROTOCOLO reuses the note's cancellation protocol column; there is no separate voiding
        ' protocol column.
        VSql.AppendLine("       NotaSaida.Ds_ProtocoloCancelamento As PROTOCOLO,")
        ' Only the three-digit series form appears here; this query builds neither NROPEDIDO nor
        ' CHAVE.
        VSql.AppendLine("       REPLICATE('0', 3 - Len(Convert(Varchar,TipoNF.Ds_Serie))) + Convert(Varchar,TipoNF.Ds_Serie) As SERIE,")
        VSql.AppendLine("       ParametroIntegracao.Id_Empresa As CODEMPRESA,")
        VSql.AppendLine("       NotaSaida.Dt_Emissao As DTCADASTRO,")
        VSql.AppendLine("       'NFCE' As TIPONF")
        VSql.AppendLine("From   NotaSaida")
        VSql.AppendLine("       INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        VSql.AppendLine("       INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        VSql.AppendLine("                        And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        VSql.AppendLine("       LEFT  JOIN Caixa ON Caixa.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        VSql.AppendLine("                          And Caixa.Cd_Caixa = NotaSaida.Cd_Caixa")
        VSql.AppendLine("       LEFT JOIN  PessoaIntegracao As PessoaIntegracaoFuncionario ON PessoaIntegracaoFuncionario.Cd_Pessoa = Caixa.Cd_Funcionario")
        VSql.AppendLine("       LEFT JOIN  PessoaIntegracao ON PessoaIntegracao.Cd_Pessoa = NotaSaida.Cd_Pessoa")
        VSql.AppendLine("       LEFT JOIN  PessoaIntegracao As FuncionarioVendedor ON FuncionarioVendedor.Cd_Pessoa = NotaSaida.Cd_Vendedor")
        VSql.AppendLine("Where  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        VSql.AppendLine("       And NotaSaida.Cd_TipoNF = @CdTipoNF")
        VSql.AppendLine("       And NotaSaida.No_Nota = @NoNota")
        VSql.Append("           And NotaSaida.No_StatusNFe =").Append(5)

        Return VSql.ToString

    End Function


    ''' <summary>
    ''' Returns one row per positive payment (Recebimento) linked to the note, with its payment-form
    ''' description and amount. TipoRecebimentoIntegracao is an INNER JOIN, so a payment whose type
    ''' has no integration row is dropped, and a note with no payments returns nothing.
    ''' </summary>
    Friend Shared Function _consultarCaixaVendaSQL() As String

        Dim VSql As New StringBuilder

        ' NROPDV is the raw series, not padded, while NROPEDIDO and CHAVE use the two-digit
        ' prefix.
        VSql.AppendLine("SELECT  TipoNF.Ds_Serie As NROPDV,--Numero do ECF")
        VSql.AppendLine("        NotaSaida.Dt_Emissao As DATA,--Data da ECF")
        VSql.AppendLine("        PessoaIntegracaoFuncionario.Cd_Operador As CODOPERADORA,")
        VSql.AppendLine("        REPLICATE('0', 2 - Len(Convert(Varchar,TipoNF.Ds_Serie))) + Convert(Varchar,TipoNF.Ds_Serie) +")
        VSql.AppendLine("        REPLACE(Convert(Varchar,NotaSaida.Dt_Emissao,3),'/','') +")
        VSql.AppendLine("        REPLACE(Convert(CHAR,Convert(time,NotaSaida.Hr_Emissao),108),':','') As NROPEDIDO,--ecf + dia + mês + ano + hora + minuto + segundo")
        VSql.AppendLine("        TipoRecebimento.Ds_CadastroECF As OPERACAO,	--Forma de recebimento envida para impressora")
        VSql.AppendLine("        'C' As DEBITO_CREDITO,	--C para Credito D para debito")
        VSql.AppendLine("        Recebimento.Vl_Recebimento As VALOR,	--Valor da forma  de recebimento")
        ' Only the row with the highest No_Recebimento carries the change; every other row gets 0.
        ' The subquery sums the note's change entries, which are negative, and multiplies by -1.
        ' Entries of -3.50 and -1.50 sum to -5.00 and give 5.00. With no such entries, Sum returns
        ' NULL and IsNull turns it into 0.
        VSql.AppendLine("        Case When ROW_NUMBER() OVER(ORDER BY Recebimento.No_Recebimento DESC) = 1 Then")
        VSql.AppendLine("                   IsNull((SELECT Sum(Troco.Vl_Recebimento) * -1")
        VSql.AppendLine("                           FROM   RecebimentoNotaSaida As TrocoNotaSaida")
        VSql.AppendLine("                                  INNER JOIN Recebimento As Troco ON Troco.Cd_PessoaUsuaria = TrocoNotaSaida.Cd_PessoaUsuaria")
        VSql.AppendLine("                                             And Troco.No_Recebimento = TrocoNotaSaida.No_Recebimento")
        VSql.AppendLine("                           WHERE TrocoNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        VSql.AppendLine("                                 And TrocoNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        VSql.AppendLine("                                 And TrocoNotaSaida.No_Nota = NotaSaida.No_Nota")
        ' Change is recognised as receipt type code 5 with a negative amount, scoped to this note
        ' through RecebimentoNotaSaida independently of the outer joins.
        VSql.AppendLine("                                 And Troco.Cd_TipoRecebimento = 5")
        VSql.AppendLine("                                 And Troco.Vl_Recebimento < 0),0) ")
        VSql.AppendLine("        	Else 0 ")
        VSql.AppendLine("        	End As TROCO,")
        ' COO is the note number, and GNF is always 1.
        VSql.AppendLine("        NotaSaida.No_Nota  As COO,")
        VSql.AppendLine("        1 As GNF,")
        VSql.AppendLine("        ParametroIntegracao.Id_Empresa  As IDEMPRESA,	--o que esta no parametro")
        VSql.AppendLine("        NULL As GT,	--opcional")
        VSql.AppendLine("        REPLICATE('0', 2 - Len(Convert(Varchar,TipoNF.Ds_Serie))) + Convert(Varchar,TipoNF.Ds_Serie) +")
        VSql.AppendLine("        REPLACE(Convert(Varchar,Caixa.Dt_Abertura,3),'/','') +")
        VSql.AppendLine("        REPLACE(Caixa.Hr_Abertura,':','') As CHAVE")
        VSql.AppendLine("FROM   NotaSaida --CaixaVenda")
        VSql.AppendLine("       INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        VSql.AppendLine("                        And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        VSql.AppendLine("       INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        VSql.AppendLine("       LEFT  JOIN Caixa ON Caixa.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        VSql.AppendLine("                          And Caixa.Cd_Caixa = NotaSaida.Cd_Caixa")
        VSql.AppendLine("       INNER JOIN RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        VSql.AppendLine("                                       And RecebimentoNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        VSql.AppendLine("                                       And RecebimentoNotaSaida.No_Nota = NotaSaida.No_Nota")
        VSql.AppendLine("       INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        VSql.AppendLine("                              And Recebimento.No_Recebimento = RecebimentoNotaSaida.No_Recebimento")
        VSql.AppendLine("	   INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        VSql.AppendLine("		                          AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        VSql.AppendLine("       INNER JOIN TipoRecebimentoIntegracao ON TipoRecebimentoIntegracao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        VSql.AppendLine("                                            AND TipoRecebimentoIntegracao.Cd_TipoRecebimento = TipoRecebimento.Cd_TipoRecebimento")
        VSql.AppendLine("       LEFT  JOIN BandeiraCartao ON BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        VSql.AppendLine("                                AND BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
        VSql.AppendLine("       LEFT JOIN  PessoaIntegracao As PessoaIntegracaoFuncionario ON PessoaIntegracaoFuncionario.Cd_Pessoa = Caixa.Cd_Funcionario")
        VSql.AppendLine("Where  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        VSql.AppendLine("       And NotaSaida.Cd_TipoNF = @CdTipoNF")
        VSql.AppendLine("       And NotaSaida.No_Nota = @NoNota")
        VSql.Append("           And (NotaSaida.No_StatusNFe =").Append(1)
        VSql.AppendLine("")
        VSql.Append("                Or NotaSaida.No_StatusNFe =").Append(4).Append(")")

        ' Keeps only positive amounts, so change entries never appear as rows of their own and
        ' reach the result only through the TROCO subquery. The ROW_NUMBER above is also computed
        ' over these filtered rows. The text continues directly after the closing parenthesis of
        ' the status group.
        VSql.AppendLine("And    Recebimento.Vl_Recebimento > 0")

        Return VSql.ToString


    End Function


    Friend Shared Function _consultarCaixaSangriaSQL()

        Dim VSql As New StringBuilder

        VSql.AppendLine("SELECT  TipoNF.Ds_Serie As NROPDV,--Numero do ECF")
        VSql.AppendLine("        Sangria.Dt_Emissao As DATA,--Data da ECF")
        VSql.AppendLine("        NULL As CODOPERADORA,")
        ' Both the date (style 3) and the time (style 108) come from Sangria.Dt_Emissao, so the
        ' last six digits are that column's time of day. A value with no time portion ends in
        ' 000000.
        VSql.AppendLine("        REPLICATE('0', 2 - Len(Convert(Varchar,TipoNF.Ds_Serie))) + Convert(Varchar,TipoNF.Ds_Serie) +")
        VSql.AppendLine("        Replace(Convert(Varchar,Sangria.Dt_Emissao,3),'/','') +")
        VSql.AppendLine("        Replace(Convert(Varchar,Sangria.Dt_Emissao,108),':','') As NROPEDIDO,--ecf + dia + mês + ano + hora + minuto + segundo")
        VSql.AppendLine("        'SANGRIA' As OPERACAO,	--Forma de recebimento envida para impressora")
        VSql.AppendLine("        'D' As DEBITO_CREDITO,	--C para Credito D para debito")
        VSql.AppendLine("        Sangria.Vl_Sangria As VALOR,	--Valor da forma  de recebimento")
        VSql.AppendLine("        0 As TROCO,")
        VSql.AppendLine("        0 As COO,")
        VSql.AppendLine("        1 As GNF,	")
        VSql.AppendLine("        ParametroIntegracao.Id_Empresa  As IDEMPRESA,	--o que esta no parametro")
        VSql.AppendLine("        NULL As GT,	--opcional")
        VSql.AppendLine("        REPLICATE('0', 2 - Len(Convert(Varchar,TipoNF.Ds_Serie))) + Convert(Varchar,TipoNF.Ds_Serie) +")
        VSql.AppendLine("        REPLACE(Convert(Varchar,Caixa.Dt_Abertura,3),'/','') +")
        VSql.AppendLine("        REPLACE(Caixa.Hr_Abertura,':','') As CHAVE")
        VSql.AppendLine("FROM    Sangria")
        VSql.AppendLine("        INNER JOIN Caixa ON Caixa.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
        VSql.AppendLine("                   And Caixa.Cd_Caixa = Sangria.Cd_Caixa")
        VSql.AppendLine("        INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
        VSql.AppendLine("        INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
        VSql.AppendLine("                         And TipoNF.Cd_TipoNF =").Append(104)
        ' The user filter goes through ParametroIntegracao, which the join ties to the Sangria's
        ' Cd_PessoaUsuaria. It therefore also restricts the withdrawal to that user.
        VSql.AppendLine("Where   ParametroIntegracao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        VSql.AppendLine("        And Sangria.Cd_Sangria=@CdSangria")


        Return VSql.ToString


    End Function

#End Region


End Class
