' Builds database upgrade steps as plain SQL text. One method returns an ALTER PROCEDURE script
' for a fuel-consumption calculation. The others return statements that add a Cd_PessoaUsuaria
' column to TipoRecebimentoIntegracao and TipoRecebimento, or queries that list DROP CONSTRAINT
' statements for those tables' foreign and primary keys. Every method only assembles a string with
' StringBuilder.AppendLine and returns it; none opens a connection, so running the text, and in
' what order, is left to the caller. The SQL itself needs an order: the composite primary key
' added in Parte4 can only be created once the old primary key listed by the Parte3 query has been
' dropped.
Imports System.Text

Partial Class ParametroDALSQL

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1407Parte2Sql() As String
        Dim Criteria As New StringBuilder

        Criteria.AppendLine("-- ============================================================")
        Criteria.AppendLine("-- Author:		Carlos Andrade Pinto")
        Criteria.AppendLine("-- Create date: 15/06/2019")
        Criteria.AppendLine("-- Description:	Alterada")
        Criteria.AppendLine("-- ============================================================")
        Criteria.AppendLine("ALTER PROCEDURE Abastecimento_CalcularConsumo")
        Criteria.AppendLine("   @Cd_PessoaUsuaria As integer,")
        Criteria.AppendLine("   @Cd_Cliente as integer,")
        Criteria.AppendLine("   @No_Retorno as integer OUTPUT,")
        Criteria.AppendLine("   @Ds_Erro as Varchar(300) OUTPUT")
        Criteria.AppendLine("AS")
        Criteria.AppendLine("BEGIN")
        ' Suppresses the row-count message that each INSERT, DELETE and UPDATE inside the loops
        ' would otherwise send back to the caller.
        Criteria.AppendLine("    SET NOCOUNT ON;")
        Criteria.AppendLine("")
        Criteria.AppendLine("    DECLARE @Cd_Veiculo as Varchar(8)")
        Criteria.AppendLine("    DECLARE @Dt_Emissao As date")
        ' @No_Km and the quantity and average variables are money, so values fetched from the int
        ' and float columns of #Abastecidas are held with four decimal places. @No_KmAnterior is
        ' an integer.
        Criteria.AppendLine("    DECLARE @No_Km As Money")
        Criteria.AppendLine("    DECLARE @No_KmAnterior as Integer")
        Criteria.AppendLine("    DECLARE @Qt_KmRodado As Money")
        Criteria.AppendLine("    DECLARE @Qt_MediaKmPorLitro As Money")
        Criteria.AppendLine("    DECLARE @Qt_Unidade As Money")
        Criteria.AppendLine("    DECLARE @Qt_AbastecidaCupom As Integer")
        Criteria.AppendLine("	DECLARE @Qt_AbastecidaNfce As Integer")
        Criteria.AppendLine("")
        ' With the transaction lines commented out, each INSERT and UPDATE stands on its own.
        ' Updates already made for earlier plates or rows stay in place when a later step jumps to
        ' the error exit, unless the caller wraps the call in its own transaction.
        Criteria.AppendLine("    --BEGIN TRANSACTION")
        Criteria.AppendLine("")
        Criteria.AppendLine("    BEGIN TRY")
        Criteria.AppendLine("")
        Criteria.AppendLine("		--1) Apaga a tabela temporária, caso exista")
        ' Dropping any leftover #Placas and #Abastecidas first lets the CREATE TABLE statements
        ' below succeed even when a table of the same name is still visible in the session.
        Criteria.AppendLine("        if object_id('tempdb..#Placas') is not null")
        Criteria.AppendLine("           drop table #Placas")
        Criteria.AppendLine("")
        Criteria.AppendLine("        if object_id('tempdb..#Abastecidas') is not null")
        Criteria.AppendLine("           drop table #Abastecidas")
        Criteria.AppendLine("")
        Criteria.AppendLine("		--2) Cria a tabela temporária")
        Criteria.AppendLine("		--2.1) Tabela que vai guardar os cupons fiscais e nfce")
        ' #Placas collects candidate plates from both sources. A plate found in both gets two
        ' rows, which the DISTINCT in Db_Cursor01 collapses so each plate is processed once.
        Criteria.AppendLine("        CREATE TABLE #Placas(")
        Criteria.AppendLine("		             Cd_Veiculo Varchar(8) NOT NULL)")
        Criteria.AppendLine("		--2.2) Tabela que vai guardar os cupons fiscais e nfce")
        ' #Abastecidas holds one plate's sales at a time, with one row per source, date and km.
        ' The two count columns hold the number of joined item rows from coupons and from NFC-e;
        ' later steps only test whether each count is above zero, to decide which table to update.
        Criteria.AppendLine("        CREATE TABLE #Abastecidas(")
        Criteria.AppendLine("	                 Dt_Emissao datetime NOT NULL,")
        Criteria.AppendLine("	                 No_Km int NOT NULL,")
        Criteria.AppendLine("	                 Qt_Unidade float NULL,")
        Criteria.AppendLine("	                 Qt_AbastecidaCupom int NULL,")
        Criteria.AppendLine("					 Qt_AbastecidaNfce int NULL)")
        Criteria.AppendLine("")
        Criteria.AppendLine("		--3) Insere as placas do cliente, nas quais deverá ser calculado a média")
        Criteria.AppendLine("		--3.1) Verifica as placas de cupom fiscal")
        Criteria.AppendLine("		INSERT INTO #Placas")
        Criteria.AppendLine("        SELECT Distinct")
        Criteria.AppendLine("               Cd_Veiculo")
        Criteria.AppendLine("        FROM   CupomFiscal")
        Criteria.AppendLine("        WHERE  CupomFiscal.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Criteria.AppendLine("               And CupomFiscal.Cd_Cliente = @Cd_Cliente")
        Criteria.AppendLine("               And IsNull(CupomFiscal.Ic_Excluido,0) = 0")
        Criteria.AppendLine("        	   And CupomFiscal.Cd_Veiculo IS NOT NULL")
        ' The window starts at midnight 91 days before today: Convert(date, Getdate()) drops the
        ' time, so a run at any hour of the same day uses the same lower bound. The same bound
        ' appears in four queries, and they must stay equal.
        Criteria.AppendLine("			   And CupomFiscal.Dt_Emissao >= DateAdd(day,-91,Convert(date,Getdate()))")
        Criteria.AppendLine("		--3.2) Verifica as placas de nfce")
        Criteria.AppendLine("		INSERT INTO #Placas")
        Criteria.AppendLine("        SELECT Distinct ")
        Criteria.AppendLine("               Cd_Veiculo")
        Criteria.AppendLine("        FROM   NotaSaida")
        Criteria.AppendLine("        WHERE  NotaSaida.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Criteria.AppendLine("               And NotaSaida.Cd_Pessoa = @Cd_Cliente")
        ' Only notes with No_StatusNFe 0, 1 or 4 are used. The same set appears in the per-plate
        ' NFC-e insert and in the NotaSaida update; if they differ, rows counted in an average
        ' would not receive it, or the reverse.
        Criteria.AppendLine("        	   And NotaSaida.No_StatusNFe IN (0,1,4)")
        Criteria.AppendLine("        	   And NotaSaida.Cd_Veiculo IS NOT NULL")
        Criteria.AppendLine("			   And NotaSaida.Dt_Emissao >= DateAdd(day,-91,Convert(date,Getdate()))")
        Criteria.AppendLine("        ORDER BY 1")
        Criteria.AppendLine("")
        Criteria.AppendLine("        --4) Obtem as placas dos veículos que abasteceram no período, depois ele varre 1 por 1 para ir calculando as médias")
        Criteria.AppendLine("        BEGIN TRY")
        ' The FETCH right after OPEN primes @@FETCH_STATUS for the outer WHILE. An empty #Placas
        ' leaves it non-zero, so the loop is skipped and the procedure still ends with @No_Retorno
        ' 0.
        Criteria.AppendLine("            DECLARE Db_Cursor01 CURSOR FOR ")
        Criteria.AppendLine("			        SELECT Distinct ")
        Criteria.AppendLine("                           Cd_Veiculo")
        Criteria.AppendLine("                    FROM   #Placas")
        Criteria.AppendLine("            OPEN Db_Cursor01")
        Criteria.AppendLine("            FETCH NEXT FROM Db_Cursor01 INTO @Cd_Veiculo")
        Criteria.AppendLine("        END TRY")
        Criteria.AppendLine("        BEGIN CATCH")
        Criteria.AppendLine("            SET @Ds_Erro = 'Erro ao obter relação de placas que deverá calcular média (' + ERROR_MESSAGE() + ')'")
        Criteria.AppendLine("            GOTO erro")
        Criteria.AppendLine("        END CATCH")
        Criteria.AppendLine("")
        Criteria.AppendLine("        --5) Varre todos os veiculos para calcular a média")
        ' @@FETCH_STATUS reflects the most recent fetch on any cursor in the connection. This test
        ' therefore relies on the Db_Cursor01 fetch at the end of the loop body being the last
        ' fetch before it.
        Criteria.AppendLine("        WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS")
        Criteria.AppendLine("        BEGIN")
        Criteria.AppendLine("			--5.1 Apaga todas as linhda da tabela temporária, porque mudou de placa")
        ' Clearing #Abastecidas at the top of each pass keeps one plate's sales out of the next
        ' plate's km sequence.
        Criteria.AppendLine("			DELETE #Abastecidas")
        Criteria.AppendLine("")
        Criteria.AppendLine("            --5.2) Insere as abastecidas emitidas por cupom fiscal")
        Criteria.AppendLine("            BEGIN TRY")
        Criteria.AppendLine("			   INSERT INTO #Abastecidas")
        Criteria.AppendLine("               SELECT   CupomFiscal.Dt_Emissao,")
        ' IsNull is needed because #Abastecidas.No_Km is NOT NULL. Coupons without a km are stored
        ' as km 0, so they sort first within their date and reset the running km in the distance
        ' step.
        Criteria.AppendLine("                        IsNull(CupomFiscal.No_Km,0) As No_Km,")
        Criteria.AppendLine("                        Sum(ItemCupomFiscal.Qt_Unidade) As Qt_Unidade,")
        Criteria.AppendLine("                        Count(1) As Qt_AbastecidaCupom,")
        Criteria.AppendLine("						0 As Qt_AbastecidaNfce")
        Criteria.AppendLine("               FROM     CupomFiscal")
        Criteria.AppendLine("                        INNER JOIN ItemCupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        Criteria.AppendLine("                                   And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        Criteria.AppendLine("                                   And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        Criteria.AppendLine("                                   And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        Criteria.AppendLine("                        INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        Criteria.AppendLine("                                   And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        ' The filter here uses the plate only, not client or Cd_PessoaUsuaria. Once a plate has
        ' been selected, all of its sales in the window feed the average.
        Criteria.AppendLine("               WHERE    CupomFiscal.Cd_Veiculo = @Cd_Veiculo")
        ' Only pump products (Fl_VendBomba not zero) count, so other items on the same coupon add
        ' neither quantity nor rows. Sum(Qt_Unidade) totals every pump item sold at that date and
        ' km.
        Criteria.AppendLine("                        And Produto.Fl_VendBomba <> 0")
        Criteria.AppendLine("                        And IsNull(CupomFiscal.Ic_Excluido,0) = 0")
        Criteria.AppendLine("                        And IsNull(ItemCupomFiscal.Ic_Excluido,0) = 0")
        Criteria.AppendLine("						And CupomFiscal.Dt_Emissao >= DateAdd(day,-91,Convert(date,Getdate()))")
        ' Grouping by the raw No_Km keeps NULL km apart from a literal 0 here. Both appear as 0 in
        ' the stored column, and Db_Cursor02 merges them again.
        Criteria.AppendLine("               GROUP BY CupomFiscal.Dt_Emissao,")
        Criteria.AppendLine("                        CupomFiscal.No_Km")
        Criteria.AppendLine("               ORDER BY 1,2")
        Criteria.AppendLine("            END TRY")
        Criteria.AppendLine("            BEGIN CATCH")
        Criteria.AppendLine("                SET @Ds_Erro = 'Erro ao obter os registros (de cupom fiscal) por calculo da média (' + ERROR_MESSAGE() + ')'")
        Criteria.AppendLine("                GOTO erro")
        Criteria.AppendLine("            END CATCH")
        Criteria.AppendLine("")
        Criteria.AppendLine("            --4.2) Insere as abastecidas emitidas por nfce")
        Criteria.AppendLine("            BEGIN TRY")
        ' Mirrors the coupon insert for NFC-e. It joins items by Cd_TipoNF and No_Nota and filters
        ' on status instead of Ic_Excluido, filling the NFC-e count and leaving the coupon count
        ' at 0.
        Criteria.AppendLine("			   INSERT INTO #Abastecidas")
        Criteria.AppendLine("               SELECT   NotaSaida.Dt_Emissao,")
        Criteria.AppendLine("                        IsNull(NotaSaida.No_Km,0) As No_Km,")
        Criteria.AppendLine("                        Sum(ItemNotaSaida.Qt_Unidade) As Qt_Unidade,")
        Criteria.AppendLine("						0 As Qt_AbastecidaCupom,")
        Criteria.AppendLine("						Count(1) As Qt_AbastecidaNfce")
        Criteria.AppendLine("               FROM     NotaSaida")
        Criteria.AppendLine("                        INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        Criteria.AppendLine("                                   And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        Criteria.AppendLine("                                   And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        Criteria.AppendLine("                        INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        Criteria.AppendLine("                                   And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        Criteria.AppendLine("               WHERE    NotaSaida.Cd_Veiculo = @Cd_Veiculo")
        Criteria.AppendLine("                        And Produto.Fl_VendBomba <> 0")
        Criteria.AppendLine("                        And NotaSaida.No_StatusNFe IN (0,1,4)")
        Criteria.AppendLine("						And NotaSaida.Dt_Emissao >= DateAdd(day,-91,Convert(date,Getdate()))")
        Criteria.AppendLine("               GROUP BY NotaSaida.Dt_Emissao,")
        Criteria.AppendLine("                        NotaSaida.No_Km")
        Criteria.AppendLine("               ORDER BY 1,2")
        Criteria.AppendLine("            END TRY")
        Criteria.AppendLine("            BEGIN CATCH")
        Criteria.AppendLine("                SET @Ds_Erro = 'Erro ao obter os registros (de NFCE) por calculo da média (' + ERROR_MESSAGE() + ')'")
        Criteria.AppendLine("                GOTO erro")
        Criteria.AppendLine("            END CATCH")
        Criteria.AppendLine("")
        Criteria.AppendLine("            --4.3) Dentro do veículo declara o cursor para query que obtem a soma do que foi abatecido, agrupado por dia e km			")
        Criteria.AppendLine("			BEGIN TRY")
        ' Re-groups #Abastecidas so that a coupon and an NFC-e sale at the same date and km become
        ' one row carrying both counts. ORDER BY date then km sets the order in which the running
        ' distance is computed. The cursor is declared again on every pass. That works only
        ' because it is deallocated at the end of the previous pass, since declaring a cursor name
        ' that still exists fails.
        Criteria.AppendLine("                DECLARE Db_Cursor02 CURSOR FOR")
        Criteria.AppendLine("                                    SELECT   Dt_Emissao,")
        Criteria.AppendLine("                                             IsNull(No_Km,0) As No_Km,")
        Criteria.AppendLine("                                             Sum(Qt_Unidade) As Qt_Unidade,")
        Criteria.AppendLine("                                             Sum(Qt_AbastecidaCupom) As Qt_AbastecidaCupom,")
        Criteria.AppendLine("											 Sum(Qt_AbastecidaNfce) As Qt_AbastecidaNfce")
        Criteria.AppendLine("                                    FROM     #Abastecidas")
        Criteria.AppendLine("                                    GROUP BY Dt_Emissao,")
        Criteria.AppendLine("                                             No_Km")
        Criteria.AppendLine("                                    ORDER BY 1,2")
        Criteria.AppendLine("            END TRY")
        Criteria.AppendLine("            BEGIN CATCH")
        Criteria.AppendLine("                SET @Ds_Erro = 'Erro ao obter os registros por calculo da média (' + ERROR_MESSAGE() + ')'")
        Criteria.AppendLine("                GOTO erro")
        Criteria.AppendLine("            END CATCH")
        Criteria.AppendLine("")
        Criteria.AppendLine("            --4.4) Abre o cursor com os registros")
        Criteria.AppendLine("            BEGIN TRY")
        Criteria.AppendLine("                OPEN Db_Cursor02")
        ' @Dt_Emissao is a date, so the datetime from #Abastecidas loses its time part when
        ' fetched, and both updates below compare against that day value.
        Criteria.AppendLine("                FETCH NEXT FROM Db_Cursor02 INTO @Dt_Emissao,@No_Km,@Qt_Unidade,@Qt_AbastecidaCupom,@Qt_AbastecidaNfce")
        Criteria.AppendLine("            END TRY")
        Criteria.AppendLine("            BEGIN CATCH")
        Criteria.AppendLine("                SET @Ds_Erro = 'Erro ao carregar os registros por data (' + ERROR_MESSAGE() + ')'")
        Criteria.AppendLine("                GOTO erro")
        Criteria.AppendLine("            END CATCH")
        Criteria.AppendLine("")
        Criteria.AppendLine("            --4.5) Varre os registros para calculo da média")
        ' Resetting @No_KmAnterior to 0 for every plate marks the plate's first row as having no
        ' previous reading.
        Criteria.AppendLine("            SET @No_KmAnterior = 0")
        Criteria.AppendLine("            WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS")
        Criteria.AppendLine("            BEGIN ")
        Criteria.AppendLine("                --4.5.1 Faz dos Kms percorridos")
        Criteria.AppendLine("                BEGIN TRY")
        ' Example: one row at km 10000 with 40 units, then one at km 10500 with 50 units. For the
        ' first row the previous km is 0, so the distance is forced to 0 and the average is 0. For
        ' the second, 10500 - 10000 = 500 and 500 / 50 = 10, stored with previous km 10000.
        Criteria.AppendLine("                    SET @Qt_KmRodado = IsNull(@No_Km,0) - IsNull(@No_KmAnterior,0)")
        ' A reading lower than the previous one, such as a km 0 row, gives 0 km instead of a
        ' negative distance.
        Criteria.AppendLine("                    If @Qt_KmRodado < 0 SET @Qt_KmRodado = 0")
        ' A previous reading of 0 gives no starting point, so the distance is 0. Because each
        ' row's km is copied forward at the end of the loop, a km 0 row also zeroes the distance
        ' of the row after it.
        Criteria.AppendLine("                    IF @No_KmAnterior <= 0 SET @Qt_KmRodado = 0")
        Criteria.AppendLine("                END TRY")
        Criteria.AppendLine("                BEGIN CATCH")
        Criteria.AppendLine("                    SET @Ds_Erro = 'Erro no cálculo dos Km rodado (' + ERROR_MESSAGE() + ')'")
        Criteria.AppendLine("                    GOTO erro")
        Criteria.AppendLine("                END CATCH")
        Criteria.AppendLine("")
        Criteria.AppendLine("                --4.5.2 Faz o cálculo da média")
        Criteria.AppendLine("                BEGIN TRY")
        ' Under default arithmetic settings, a zero quantity makes this division raise an error,
        ' which the CATCH turns into the error exit for the whole run. A NULL quantity gives a
        ' NULL average, which the updates store as 0 through IsNull.
        Criteria.AppendLine("                    SET @Qt_MediaKmPorLitro = @Qt_KmRodado / @Qt_Unidade")
        Criteria.AppendLine("                END TRY")
        Criteria.AppendLine("                BEGIN CATCH")
        Criteria.AppendLine("                    SET @Ds_Erro = 'Erro no cálculo da média (' + ERROR_MESSAGE() + ')'")
        Criteria.AppendLine("                    GOTO erro")
        Criteria.AppendLine("                END CATCH")
        Criteria.AppendLine("")
        Criteria.AppendLine("                -- 4.5.3 Grava a média na tabela de cupom fiscal")
        Criteria.AppendLine("                BEGIN TRY")
        ' The counts only choose the target tables. A merged row with both counts above zero
        ' writes the same previous km and average to coupons and to NFC-e.
        Criteria.AppendLine("					If @Qt_AbastecidaCupom > 0 ")
        Criteria.AppendLine("					   BEGIN")
        Criteria.AppendLine("                          UPDATE   CupomFiscal")
        Criteria.AppendLine("                          SET      No_KmAnterior = IsNull(@No_KmAnterior,0),")
        Criteria.AppendLine("                                   Qt_MediaKmPorLitro = IsNull(@Qt_MediaKmPorLitro,0)")
        Criteria.AppendLine("                          FROM     CupomFiscal")
        Criteria.AppendLine("                                   INNER JOIN ItemCupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        Criteria.AppendLine("                                              And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        Criteria.AppendLine("                                              And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        Criteria.AppendLine("                                              And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        Criteria.AppendLine("                                   INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        Criteria.AppendLine("                                              And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        Criteria.AppendLine("                          WHERE    CupomFiscal.Cd_Veiculo = @Cd_Veiculo")
        ' CupomFiscal.Dt_Emissao is compared directly with the date variable, whereas the
        ' NotaSaida update converts its column to date first.
        Criteria.AppendLine("                                   And CupomFiscal.Dt_Emissao = @Dt_Emissao")
        ' An equality test cannot match a NULL km, so coupons without a km, counted as km 0 above,
        ' keep whatever values they already hold.
        Criteria.AppendLine("                                   And CupomFiscal.No_Km = @No_Km")
        Criteria.AppendLine("                                   And IsNull(Produto.Fl_VendBomba,0) <> 0")
        Criteria.AppendLine("                                   And IsNull(CupomFiscal.Ic_Excluido,0) = 0")
        ' Rows that already hold the same previous km and average are skipped, so running the
        ' procedure again on unchanged data writes nothing.
        Criteria.AppendLine("                                   And (IsNull(No_KmAnterior,0) <> IsNull(@No_KmAnterior,0)")
        Criteria.AppendLine("                                        Or IsNull(Qt_MediaKmPorLitro,0) <> IsNull(@Qt_MediaKmPorLitro,0))")
        Criteria.AppendLine("					   END")
        Criteria.AppendLine("                END TRY")
        Criteria.AppendLine("                BEGIN CATCH")
        Criteria.AppendLine("                    SET @Ds_Erro = 'Erro ao atualizar o consumo na tabela de cupom fiscal (' + ERROR_MESSAGE() + ')'")
        Criteria.AppendLine("                    GOTO erro")
        Criteria.AppendLine("                END CATCH")
        Criteria.AppendLine("")
        Criteria.AppendLine("                -- 4.5.4 Grava a média na tabela de nfce")
        Criteria.AppendLine("                BEGIN TRY")
        Criteria.AppendLine("					If @Qt_AbastecidaNfce > 0 ")
        Criteria.AppendLine("					   BEGIN")
        Criteria.AppendLine("                          UPDATE   NotaSaida")
        Criteria.AppendLine("                          SET      No_KmAnterior = IsNull(@No_KmAnterior,0),")
        Criteria.AppendLine("                                   Qt_MediaKmPorLitro = IsNull(@Qt_MediaKmPorLitro,0)")
        Criteria.AppendLine("                          FROM     NotaSaida")
        Criteria.AppendLine("                                   INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        Criteria.AppendLine("                                              And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        Criteria.AppendLine("                                              And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        Criteria.AppendLine("                                   INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        Criteria.AppendLine("                                              And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        Criteria.AppendLine("                          WHERE    NotaSaida.Cd_Veiculo = @Cd_Veiculo")
        ' Converting NotaSaida.Dt_Emissao to date makes the match ignore the time of day, because
        ' @Dt_Emissao holds only a day.
        Criteria.AppendLine("                                   And Convert(Date,NotaSaida.Dt_Emissao) = @Dt_Emissao")
        Criteria.AppendLine("                                   And NotaSaida.No_Km = @No_Km")
        Criteria.AppendLine("                                   And IsNull(Produto.Fl_VendBomba,0) <> 0")
        Criteria.AppendLine("                                   And NotaSaida.No_StatusNFe IN (0,1,4)")
        Criteria.AppendLine("                                   And (IsNull(No_KmAnterior,0) <> IsNull(@No_KmAnterior,0)")
        Criteria.AppendLine("                                        Or IsNull(Qt_MediaKmPorLitro,0) <> IsNull(@Qt_MediaKmPorLitro,0))")
        Criteria.AppendLine("				       END")
        Criteria.AppendLine("                END TRY")
        Criteria.AppendLine("                BEGIN CATCH")
        Criteria.AppendLine("                    SET @Ds_Erro = 'Erro ao atualizar o consumo na tabela de nota saida (' + ERROR_MESSAGE() + ')'")
        Criteria.AppendLine("                    GOTO erro")
        Criteria.AppendLine("                END CATCH")
        Criteria.AppendLine("")
        Criteria.AppendLine("                -- 4.5.5 Atribui o Km desse registro para o Km Anterior")
        Criteria.AppendLine("                BEGIN TRY")
        ' The km is copied forward only after both updates, which makes each row's distance
        ' relative to the row before it in date and km order. Moving this above the updates would
        ' store the current km as the previous one.
        Criteria.AppendLine("                    SET @No_KmAnterior = IsNull(@No_Km,0)")
        Criteria.AppendLine("                END TRY")
        Criteria.AppendLine("                BEGIN CATCH")
        Criteria.AppendLine("                    SET @Ds_Erro = 'Erro ao transferir o Km atual para o anterior (' + ERROR_MESSAGE() + ')'")
        Criteria.AppendLine("                    GOTO erro")
        Criteria.AppendLine("                END CATCH")
        Criteria.AppendLine("                ")
        ' Once #Abastecidas is exhausted, this fetch ends the inner loop with a non-zero
        ' @@FETCH_STATUS. That is why the outer loop needs its own fetch below before it re-tests.
        Criteria.AppendLine("                FETCH NEXT FROM Db_Cursor02 INTO @Dt_Emissao,@No_Km,@Qt_Unidade,@Qt_AbastecidaCupom,@Qt_AbastecidaNfce")
        Criteria.AppendLine("            END")
        Criteria.AppendLine("")
        Criteria.AppendLine("            --4.6) Limpa o cursor Db_Cursor02")
        Criteria.AppendLine("            BEGIN TRY")
        ' Closing and deallocating here frees the name Db_Cursor02 for the DECLARE on the next
        ' plate.
        Criteria.AppendLine("                CLOSE Db_Cursor02 --FECHA E LIMPA O CURSOR.")
        Criteria.AppendLine("                DEALLOCATE Db_Cursor02")
        Criteria.AppendLine("            END TRY")
        Criteria.AppendLine("            BEGIN CATCH")
        Criteria.AppendLine("                SET @Ds_Erro = 'Erro ao desalocar o cursor 2 (' + ERROR_MESSAGE() + ')'")
        Criteria.AppendLine("                GOTO erro")
        Criteria.AppendLine("            END CATCH")
        Criteria.AppendLine("            ")
        Criteria.AppendLine("            --4.7) Move para a próxima linha")
        ' Moving to the next plate must be the final fetch in the body, so that the outer WHILE
        ' tests the status of Db_Cursor01 and not that of Db_Cursor02.
        Criteria.AppendLine("            FETCH NEXT FROM Db_Cursor01 INTO @Cd_Veiculo")
        Criteria.AppendLine("        END  ")
        Criteria.AppendLine("")
        Criteria.AppendLine("		--5) Apaga a tabela temporária")
        ' #Placas is not dropped here. As a temporary table created inside the procedure, SQL
        ' Server drops it when the procedure ends.
        Criteria.AppendLine("        if object_id('tempdb..#Abastecidas') is not null")
        Criteria.AppendLine("           drop table #Abastecidas")
        Criteria.AppendLine("        ")
        Criteria.AppendLine("        --6) Limpa o cursor Db_Cursor01")
        Criteria.AppendLine("        BEGIN TRY")
        Criteria.AppendLine("            CLOSE Db_Cursor01 --FECHA E LIMPA O CURSOR.")
        Criteria.AppendLine("            DEALLOCATE Db_Cursor01")
        Criteria.AppendLine("        END TRY")
        Criteria.AppendLine("        BEGIN CATCH")
        Criteria.AppendLine("            SET @Ds_Erro = 'Erro ao desalocar o cursor 1 (' + ERROR_MESSAGE() + ')'")
        Criteria.AppendLine("            GOTO erro")
        Criteria.AppendLine("        END CATCH")
        Criteria.AppendLine("        ")
        Criteria.AppendLine("    END TRY")
        Criteria.AppendLine("    BEGIN CATCH")
        ' Errors not caught by an inner block arrive here with a generic message. Like the inner
        ' handlers, this block jumps to the shared error exit.
        Criteria.AppendLine("        SET @Ds_Erro = 'Erro ao processar o calculo do consumo (' + ERROR_MESSAGE() + ')'")
        Criteria.AppendLine("        GOTO erro")
        Criteria.AppendLine("    END CATCH")
        Criteria.AppendLine("    ")
        Criteria.AppendLine("    --COMMIT TRANSACTION")
        ' The success path clears @Ds_Erro, sets 0 and returns before the Erro label, so the
        ' cleanup there runs only after a GOTO.
        Criteria.AppendLine("    SET @Ds_Erro = ''")
        Criteria.AppendLine("    SET @No_Retorno = 0")
        Criteria.AppendLine("    Return ")
        Criteria.AppendLine("    ")
        Criteria.AppendLine("Erro:")
        ' CURSOR_STATUS returns 0 or more for an open cursor and -1 for one that is declared but
        ' closed. Each cursor is therefore closed only if it is open, and deallocated only if it
        ' still exists. This covers a jump from before the DECLARE, from inside a loop, or from
        ' after the normal cleanup.
        Criteria.AppendLine("    IF CURSOR_STATUS('global','Db_Cursor01') >= 0 CLOSE Db_Cursor01")
        Criteria.AppendLine("    IF CURSOR_STATUS('global','Db_Cursor01') >= -1 DEALLOCATE Db_Cursor01")
        Criteria.AppendLine("")
        Criteria.AppendLine("    IF CURSOR_STATUS('global','Db_Cursor02') >= 0 CLOSE Db_Cursor02")
        Criteria.AppendLine("    IF CURSOR_STATUS('global','Db_Cursor02') >= -1 DEALLOCATE Db_Cursor02")
        Criteria.AppendLine("")
        Criteria.AppendLine("    --ROLLBACK;")
        ' 1 tells the caller to read @Ds_Erro, which each handler sets just before its GOTO.
        Criteria.AppendLine("    SET @No_Retorno = 1")
        Criteria.AppendLine("END")

        ' The text is one ALTER PROCEDURE body, and such a statement must start its batch, so the
        ' text has to be sent as a batch of its own.
        Return Criteria.ToString
    End Function

    ''' <summary>
    ''' Returns a query rather than a change. Each row's DsComando is the text of an ALTER TABLE ...
    ''' DROP CONSTRAINT: one for every foreign key that references TipoRecebimentoIntegracao, and
    ''' one for its dbo primary key. Nothing here runs them, and an empty result means neither kind
    ''' exists.
    ''' </summary>
    Friend Shared Function _ObterComandoExcluirTabelaParaVersao1407Parte3Sql() As String
        Dim Criteria As New StringBuilder

        Criteria.AppendLine("-- Inclur Cd_PessoaUsuaria em TipoRecebimentoIntegracao")
        ' Foreign keys come from sys.foreign_keys and are named with their referencing (parent)
        ' table taken from sys.all_objects. The referenced table is matched by name only, with no
        ' schema filter.
        Criteria.AppendLine("Select 'ALTER TABLE ' + Tabela.name + ' DROP CONSTRAINT ' + ChaveEstrangeira.name As DsComando")
        Criteria.AppendLine("From    sys.foreign_keys As ChaveEstrangeira")
        Criteria.AppendLine("        INNER JOIN sys.all_objects As Tabela ON Tabela.object_id = ChaveEstrangeira.parent_object_id")
        Criteria.AppendLine("WHERE   OBJECT_NAME(ChaveEstrangeira.referenced_object_id) ='TipoRecebimentoIntegracao'")
        Criteria.AppendLine("")
        Criteria.AppendLine("UNION ALL")
        Criteria.AppendLine("")
        ' The primary key is looked up in INFORMATION_SCHEMA and limited to dbo. A primary key
        ' that other tables reference can only be dropped after those foreign keys are gone, so
        ' the foreign key statements have to run before this one.
        Criteria.AppendLine("Select 'ALTER TABLE ' + TABLE_NAME + ' DROP CONSTRAINT ' + CONSTRAINT_NAME As DsComando")
        Criteria.AppendLine("From   INFORMATION_SCHEMA.TABLE_CONSTRAINTS ")
        Criteria.AppendLine("Where  CONSTRAINT_TYPE = 'PRIMARY KEY' AND TABLE_NAME = 'TipoRecebimentoIntegracao'")
        Criteria.AppendLine("       And TABLE_SCHEMA ='dbo'")
        Criteria.AppendLine("")

        Return Criteria.ToString
    End Function

    ''' <summary>
    ''' Returns statements that give TipoRecebimentoIntegracao and TipoRecebimento a
    ''' Cd_PessoaUsuaria column, and that make the first table's primary key composite.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1407Parte4Sql() As String
        Dim Criteria As New StringBuilder

        Criteria.AppendLine("ALTER TABLE TipoRecebimentoIntegracao")
        ' Because the column is NOT NULL with a default, SQL Server fills every existing row with
        ' 1, so all current rows fall under Cd_PessoaUsuaria 1.
        Criteria.AppendLine("ADD Cd_PessoaUsuaria int Not NULL Default 1")
        Criteria.AppendLine("")
        ' ADD PRIMARY KEY fails while the table still has a primary key, so the drop statements
        ' listed by the Parte3 query must have run first. With every row at 1, the pair
        ' (Cd_PessoaUsuaria, Cd_TipoRecebimento) is unique exactly when Cd_TipoRecebimento alone
        ' already was. No constraint name is given, so SQL Server generates one; the drop queries
        ' find keys by type, not by name.
        Criteria.AppendLine("ALTER TABLE TipoRecebimentoIntegracao ADD PRIMARY KEY CLUSTERED (Cd_PessoaUsuaria, Cd_TipoRecebimento ASC)")
        Criteria.AppendLine("")
        ' TipoRecebimento only gains the column here, with existing rows also set to 1; its keys
        ' are left unchanged.
        Criteria.AppendLine("ALTER TABLE TipoRecebimento")
        Criteria.AppendLine("ADD Cd_PessoaUsuaria int NOT NULL Default 1")
        Criteria.AppendLine("")

        Return Criteria.ToString
    End Function

    ''' <summary>
    ''' Same query shape as Parte3, applied to TipoRecebimento. It lists, as DsComando text, a DROP
    ''' CONSTRAINT for each foreign key referencing that table and one for its dbo primary key, and
    ''' runs none of them.
    ''' </summary>
    Friend Shared Function _ObterComandoExcluirTabelaParaVersao1407Parte5Sql() As String
        Dim Criteria As New StringBuilder

        Criteria.AppendLine("-- Incluir Cd_PessoaUsuaria em TipoRecebimento")
        Criteria.AppendLine("Select 'ALTER TABLE ' + Tabela.name + ' DROP CONSTRAINT ' + ChaveEstrangeira.name As DsComando")
        Criteria.AppendLine("From   sys.foreign_keys As ChaveEstrangeira")
        Criteria.AppendLine("       INNER JOIN sys.all_objects As Tabela ON Tabela.object_id = ChaveEstrangeira.parent_object_id")
        Criteria.AppendLine("WHERE  OBJECT_NAME(ChaveEstrangeira.referenced_object_id) ='TipoRecebimento'")
        Criteria.AppendLine("")
        Criteria.AppendLine("UNION ALL")
        Criteria.AppendLine("")
        Criteria.AppendLine("Select 'ALTER TABLE ' + TABLE_NAME + ' DROP CONSTRAINT ' + CONSTRAINT_NAME As DsComando")
        Criteria.AppendLine("From   INFORMATION_SCHEMA.TABLE_CONSTRAINTS ")
        ' As in Parte3, the foreign key part matches the table by name in any schema, while this
        ' primary key part is limited to dbo.
        Criteria.AppendLine("Where  CONSTRAINT_TYPE = 'PRIMARY KEY' AND TABLE_NAME = 'TipoRecebimento' ")
        Criteria.AppendLine("      And TABLE_SCHEMA ='dbo'")
        Criteria.AppendLine("")

        Return Criteria.ToString
    End Function

End Class
