' Builds the text of several SQL Server schema upgrade scripts as plain strings; each shared
' function appends lines to its own StringBuilder, returns the result and executes nothing itself,
' so the functions share no state and can be called in any order. The largest script redefines a
' stored procedure that works through one user and customer's vehicles. For each plate found on
' their non-deleted fiscal coupons or on NotaSaida rows with status 0, 1 or 4, it pools
' pump-product sales by date and odometer in a temporary table, walks them in order, and writes
' the previous odometer reading and the km-per-unit average back onto the matching documents, all
' inside one transaction. The other scripts add columns, a foreign key, a sequencer row, a
' parameter value and an index, several of them guarded by existence checks so they can be run
' again.
Imports System.Text

Partial Friend Class ParametroDALSQL

    ''' <summary>
    ''' Returns an ALTER PROCEDURE script, so Abastecimento_CalcularConsumo must already exist in
    ''' the target database, because ALTER raises an error for a missing procedure.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1400Parte2Sql() As String
        Dim Consulta As New StringBuilder
        ' The dashed header lines are SQL comments and have no effect when the script runs.
        Consulta.AppendLine("-- ============================================================")
        Consulta.AppendLine("-- Author:		João Exemplo")
        Consulta.AppendLine("-- Create date: 15/06/2019")
        Consulta.AppendLine("-- Description:	Alterada")
        Consulta.AppendLine("-- ============================================================")
        Consulta.AppendLine("ALTER PROCEDURE Abastecimento_CalcularConsumo")
        ' On return, @No_Retorno is 0 with an empty @Ds_Erro on success, or 1 with @Ds_Erro
        ' holding a step-specific message after any caught error. A caller needs both outputs to
        ' know what happened.
        Consulta.AppendLine("   @Cd_PessoaUsuaria As integer,")
        Consulta.AppendLine("   @Cd_Cliente as integer,")
        Consulta.AppendLine("   @No_Retorno as integer OUTPUT,")
        Consulta.AppendLine("   @Ds_Erro as Varchar(300) OUTPUT")
        Consulta.AppendLine("AS")
        Consulta.AppendLine("BEGIN")
        ' NOCOUNT stops the many INSERT and UPDATE statements below from sending row-count
        ' messages back to the client.
        Consulta.AppendLine("    SET NOCOUNT ON;")
        Consulta.AppendLine("")
        ' @Cd_Veiculo holds the current plate from the outer cursor. The next four variables hold
        ' the current grouped row from the inner cursor, and @No_KmAnterior carries the odometer
        ' of the previous inner row from one iteration to the next.
        Consulta.AppendLine("    DECLARE @Cd_Veiculo as Varchar(8)")
        Consulta.AppendLine("    DECLARE @Dt_Emissao As date")
        Consulta.AppendLine("    DECLARE @No_Km As Money")
        Consulta.AppendLine("    DECLARE @No_KmAnterior as Integer")
        Consulta.AppendLine("    DECLARE @Qt_KmRodado As Money")
        Consulta.AppendLine("    DECLARE @Qt_MediaKmPorLitro As Money")
        Consulta.AppendLine("    DECLARE @Qt_Unidade As Money")
        Consulta.AppendLine("    DECLARE @Qt_Abastecida As Integer")
        Consulta.AppendLine("")
        ' Everything up to COMMIT runs in one transaction. An error at any step reaches the erro
        ' label and rolls back the updates already made for earlier vehicles as well.
        Consulta.AppendLine("    BEGIN TRANSACTION")
        Consulta.AppendLine("")
        Consulta.AppendLine("    BEGIN TRY")
        Consulta.AppendLine("")
        Consulta.AppendLine("		--1) Apaga a tabela temporária, caso exista")
        ' Dropping a #Abastecidas left in the same session first keeps the CREATE TABLE below from
        ' failing because the name is already in use.
        Consulta.AppendLine("        if object_id('tempdb..#Abastecidas') is not null")
        Consulta.AppendLine("           drop table #Abastecidas")
        Consulta.AppendLine("")
        Consulta.AppendLine("		--2) Cria a tabela temporária, que vai guardar os cupons fiscais e nfce")
        ' One row per document group: emission timestamp, odometer (never null, since inserts
        ' replace a null with 0), summed quantity and number of item lines.
        Consulta.AppendLine("        CREATE TABLE #Abastecidas(")
        Consulta.AppendLine("	                 Dt_Emissao datetime NOT NULL,")
        Consulta.AppendLine("	                 No_Km int NOT NULL,")
        Consulta.AppendLine("	                 Qt_Unidade float NULL,")
        Consulta.AppendLine("	                 Qt_Abastecida int NULL)")
        Consulta.AppendLine("")
        Consulta.AppendLine("        --3) Obtem as placas dos veículos que abasteceram no período, depois ele varre 1 por 1 para ir calculando as médias")
        Consulta.AppendLine("        BEGIN TRY")
        ' UNION merges plates from both document sources and removes duplicates, so a vehicle with
        ' both coupons and NotaSaida rows is visited once. Null plates are excluded because the
        ' later filters compare with = @Cd_Veiculo, which never matches null.
        Consulta.AppendLine("            DECLARE Db_Cursor01 CURSOR FOR ")
        Consulta.AppendLine("                                SELECT Distinct")
        Consulta.AppendLine("                                       Cd_Veiculo")
        Consulta.AppendLine("                                FROM   CupomFiscal")
        Consulta.AppendLine("                                WHERE  CupomFiscal.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Consulta.AppendLine("                                       And CupomFiscal.Cd_Cliente = @Cd_Cliente")
        Consulta.AppendLine("                                       And IsNull(CupomFiscal.Ic_Excluido,0) = 0")
        Consulta.AppendLine("                                	   And CupomFiscal.Cd_Veiculo IS NOT NULL")
        Consulta.AppendLine("                                UNION")
        Consulta.AppendLine("                                SELECT Distinct ")
        Consulta.AppendLine("                                       Cd_Veiculo")
        Consulta.AppendLine("                                FROM   NotaSaida")
        Consulta.AppendLine("                                WHERE  NotaSaida.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        ' For NotaSaida, the customer is matched through Cd_Pessoa, while coupons use Cd_Cliente.
        Consulta.AppendLine("                                       And NotaSaida.Cd_Pessoa = @Cd_Cliente")
        Consulta.AppendLine("                                	   And NotaSaida.No_StatusNFe IN (0,1,4)")
        Consulta.AppendLine("                                	   And NotaSaida.Cd_Veiculo IS NOT NULL")
        Consulta.AppendLine("                                ORDER BY 1")
        Consulta.AppendLine("            OPEN Db_Cursor01")
        ' This first FETCH sets @@FETCH_STATUS for the WHILE below. When no plate qualifies it is
        ' nonzero and the loop body never runs.
        Consulta.AppendLine("            FETCH NEXT FROM Db_Cursor01 INTO @Cd_Veiculo")
        Consulta.AppendLine("        END TRY")
        Consulta.AppendLine("        BEGIN CATCH")
        ' Each inner CATCH stores its own message and jumps straight to erro, so the outer CATCH
        ' message only appears for errors raised outside these blocks.
        Consulta.AppendLine("            SET @Ds_Erro = 'Erro ao obter relação de placas que deverá calcular média (' + ERROR_MESSAGE() + ')'")
        Consulta.AppendLine("            GOTO erro")
        Consulta.AppendLine("        END CATCH")
        Consulta.AppendLine("")
        Consulta.AppendLine("        --4) Varre todos os veiculos para calcular a média")
        Consulta.AppendLine("        WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS")
        Consulta.AppendLine("        BEGIN")
        Consulta.AppendLine("")
        Consulta.AppendLine("            --4.1) Insere as abastecidas emitidas por cupom fiscal")
        Consulta.AppendLine("            BEGIN TRY")
        ' Collapses the current plate's coupon items for pump-sold products into one row per
        ' emission date and odometer. The quantities are summed and Count(*) counts the item
        ' lines.
        Consulta.AppendLine("			   INSERT INTO #Abastecidas")
        Consulta.AppendLine("               SELECT   CupomFiscal.Dt_Emissao,")
        Consulta.AppendLine("                        IsNull(CupomFiscal.No_Km,0) As No_Km,")
        Consulta.AppendLine("                        Sum(ItemCupomFiscal.Qt_Unidade) As Qt_Unidade,")
        Consulta.AppendLine("                        Count(*) As Qt_Abastecida")
        Consulta.AppendLine("               FROM     CupomFiscal")
        ' Items are tied to their coupon by user, printer, coupon number and emission date
        ' together.
        Consulta.AppendLine("                        INNER JOIN ItemCupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        Consulta.AppendLine("                                   And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        Consulta.AppendLine("                                   And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        Consulta.AppendLine("                                   And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        Consulta.AppendLine("                        INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        Consulta.AppendLine("                                   And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        Consulta.AppendLine("               WHERE    CupomFiscal.Cd_Veiculo = @Cd_Veiculo")
        Consulta.AppendLine("                        And Produto.Fl_VendBomba <> 0")
        Consulta.AppendLine("                        And IsNull(CupomFiscal.Ic_Excluido,0) = 0")
        Consulta.AppendLine("                        And IsNull(ItemCupomFiscal.Ic_Excluido,0) = 0")
        Consulta.AppendLine("               GROUP BY CupomFiscal.Dt_Emissao,")
        Consulta.AppendLine("                        CupomFiscal.No_Km")
        Consulta.AppendLine("               ORDER BY 1,2")
        Consulta.AppendLine("            END TRY")
        Consulta.AppendLine("            BEGIN CATCH")
        Consulta.AppendLine("                SET @Ds_Erro = 'Erro ao obter os registros (de cupom fiscal) por calculo da média (' + ERROR_MESSAGE() + ')'")
        Consulta.AppendLine("                GOTO erro")
        Consulta.AppendLine("            END CATCH")
        Consulta.AppendLine("")
        Consulta.AppendLine("            --4.2) Insere as abastecidas emitidas por nfce")
        Consulta.AppendLine("            BEGIN TRY")
        ' Has the same shape as 4.1 for NotaSaida. Instead of an exclusion flag, documents are
        ' kept by status 0, 1 or 4, and items are tied to their note by user, note type and note
        ' number.
        Consulta.AppendLine("			   INSERT INTO #Abastecidas")
        Consulta.AppendLine("               SELECT   NotaSaida.Dt_Emissao,")
        Consulta.AppendLine("                        IsNull(NotaSaida.No_Km,0) As No_Km,")
        Consulta.AppendLine("                        Sum(ItemNotaSaida.Qt_Unidade) As Qt_Unidade,")
        Consulta.AppendLine("                        Count(*) As Qt_Abastecida")
        Consulta.AppendLine("               FROM     NotaSaida")
        Consulta.AppendLine("                        INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        Consulta.AppendLine("                                   And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        Consulta.AppendLine("                                   And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        Consulta.AppendLine("                        INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        Consulta.AppendLine("                                   And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        Consulta.AppendLine("               WHERE    NotaSaida.Cd_Veiculo = @Cd_Veiculo")
        Consulta.AppendLine("                        And Produto.Fl_VendBomba <> 0")
        Consulta.AppendLine("                        And NotaSaida.No_StatusNFe IN (0,1,4)")
        Consulta.AppendLine("               GROUP BY NotaSaida.Dt_Emissao,")
        Consulta.AppendLine("                        NotaSaida.No_Km")
        Consulta.AppendLine("               ORDER BY 1,2")
        Consulta.AppendLine("            END TRY")
        Consulta.AppendLine("            BEGIN CATCH")
        Consulta.AppendLine("                SET @Ds_Erro = 'Erro ao obter os registros (de NFCE) por calculo da média (' + ERROR_MESSAGE() + ')'")
        Consulta.AppendLine("                GOTO erro")
        Consulta.AppendLine("            END CATCH")
        Consulta.AppendLine("")
        Consulta.AppendLine("            --4.3) Dentro do veículo declara o cursor para query que obtem a soma do que foi abatecido, agrupado por dia e km			")
        Consulta.AppendLine("			BEGIN TRY")
        ' Regrouping the temporary table merges a coupon group and a NotaSaida group that share a
        ' timestamp and odometer into one row with their quantities added. Sorting by date and
        ' then km fixes the order in which consecutive odometer differences are taken. Declaring
        ' the cursor inside the loop works only because step 4.6 deallocates it before the next
        ' vehicle.
        Consulta.AppendLine("                DECLARE Db_Cursor02 CURSOR FOR")
        Consulta.AppendLine("                                    SELECT   Dt_Emissao,")
        Consulta.AppendLine("                                             IsNull(No_Km,0) As No_Km,")
        Consulta.AppendLine("                                             Sum(Qt_Unidade) As Qt_Unidade,")
        Consulta.AppendLine("                                             Count(*) As Qt_Abastecida")
        Consulta.AppendLine("                                    FROM     #Abastecidas")
        Consulta.AppendLine("                                    GROUP BY Dt_Emissao,")
        Consulta.AppendLine("                                             No_Km")
        Consulta.AppendLine("                                    ORDER BY 1,2")
        Consulta.AppendLine("            END TRY")
        Consulta.AppendLine("            BEGIN CATCH")
        Consulta.AppendLine("                SET @Ds_Erro = 'Erro ao obter os registros por calculo da média (' + ERROR_MESSAGE() + ')'")
        Consulta.AppendLine("                GOTO erro")
        Consulta.AppendLine("            END CATCH")
        Consulta.AppendLine("")
        Consulta.AppendLine("            --4.4) Abre o cursor com os registros")
        Consulta.AppendLine("            BEGIN TRY")
        Consulta.AppendLine("                OPEN Db_Cursor02")
        ' Fetching into the date-typed @Dt_Emissao keeps only the date part of each grouped
        ' timestamp.
        Consulta.AppendLine("                FETCH NEXT FROM Db_Cursor02 INTO @Dt_Emissao,@No_Km,@Qt_Unidade,@Qt_Abastecida")
        Consulta.AppendLine("            END TRY")
        Consulta.AppendLine("            BEGIN CATCH")
        Consulta.AppendLine("                SET @Ds_Erro = 'Erro ao carregar os registros por data (' + ERROR_MESSAGE() + ')'")
        Consulta.AppendLine("                GOTO erro")
        Consulta.AppendLine("            END CATCH")
        Consulta.AppendLine("")
        Consulta.AppendLine("            --4.5) Varre os registros para calculo da média")
        ' Resetting to 0 for each vehicle makes that vehicle's first row count as 0 km driven,
        ' because there is no earlier reading to subtract.
        Consulta.AppendLine("            SET @No_KmAnterior = 0")
        Consulta.AppendLine("            WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS")
        Consulta.AppendLine("            BEGIN ")
        Consulta.AppendLine("                --4.5.1 Faz dos Kms percorridos")
        Consulta.AppendLine("                BEGIN TRY")
        ' Example: a previous reading of 10000 and a current one of 10500 give 500. A current
        ' reading of 9800 gives -200, which is clamped to 0, and a previous reading of 0 also
        ' forces 0.
        Consulta.AppendLine("                    SET @Qt_KmRodado = IsNull(@No_Km,0) - IsNull(@No_KmAnterior,0)")
        Consulta.AppendLine("                    If @Qt_KmRodado < 0 SET @Qt_KmRodado = 0")
        Consulta.AppendLine("                    IF @No_KmAnterior <= 0 SET @Qt_KmRodado = 0")
        Consulta.AppendLine("                END TRY")
        Consulta.AppendLine("                BEGIN CATCH")
        Consulta.AppendLine("                    SET @Ds_Erro = 'Erro no cálculo dos Km rodado (' + ERROR_MESSAGE() + ')'")
        Consulta.AppendLine("                    GOTO erro")
        Consulta.AppendLine("                END CATCH")
        Consulta.AppendLine("")
        Consulta.AppendLine("                --4.5.2 Faz o cálculo da média")
        Consulta.AppendLine("                BEGIN TRY")
        ' Divides km driven by this row's quantity, so 500 km over 50 gives 10. A null quantity
        ' makes the average null, which the updates store as 0. An arithmetic error here jumps to
        ' erro and rolls back the whole run.
        Consulta.AppendLine("                    SET @Qt_MediaKmPorLitro = @Qt_KmRodado / @Qt_Unidade")
        Consulta.AppendLine("                END TRY")
        Consulta.AppendLine("                BEGIN CATCH")
        Consulta.AppendLine("                    SET @Ds_Erro = 'Erro no cálculo da média (' + ERROR_MESSAGE() + ')'")
        Consulta.AppendLine("                    GOTO erro")
        Consulta.AppendLine("                END CATCH")
        Consulta.AppendLine("")
        Consulta.AppendLine("                -- 4.5.3 Grava a média na tabela de cupom fiscal")
        Consulta.AppendLine("                BEGIN TRY")
        ' Writes the pair onto every non-deleted coupon of this plate with the same date and
        ' odometer that has at least one pump-sold item. The final condition skips coupons already
        ' holding both values, so unchanged rows are not rewritten.
        Consulta.AppendLine("                    UPDATE   CupomFiscal")
        Consulta.AppendLine("                    SET      No_KmAnterior = IsNull(@No_KmAnterior,0),")
        Consulta.AppendLine("                             Qt_MediaKmPorLitro = IsNull(@Qt_MediaKmPorLitro,0)")
        Consulta.AppendLine("                    FROM     CupomFiscal")
        Consulta.AppendLine("                             INNER JOIN ItemCupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        Consulta.AppendLine("                                        And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        Consulta.AppendLine("                                        And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        Consulta.AppendLine("                                        And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        Consulta.AppendLine("                             INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        Consulta.AppendLine("                                        And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        Consulta.AppendLine("                    WHERE    CupomFiscal.Cd_Veiculo = @Cd_Veiculo")
        Consulta.AppendLine("                             And CupomFiscal.Dt_Emissao = @Dt_Emissao")
        ' A coupon whose odometer is null was grouped under 0 but never satisfies this equality,
        ' so it receives no values.
        Consulta.AppendLine("                             And CupomFiscal.No_Km = @No_Km")
        Consulta.AppendLine("                             And IsNull(Produto.Fl_VendBomba,0) <> 0")
        Consulta.AppendLine("                             And IsNull(CupomFiscal.Ic_Excluido,0) = 0")
        Consulta.AppendLine("                             And (IsNull(No_KmAnterior,0) <> IsNull(@No_KmAnterior,0)")
        Consulta.AppendLine("                                  Or IsNull(Qt_MediaKmPorLitro,0) <> IsNull(@Qt_MediaKmPorLitro,0))")
        Consulta.AppendLine("                END TRY")
        Consulta.AppendLine("                BEGIN CATCH")
        Consulta.AppendLine("                    SET @Ds_Erro = 'Erro ao atualizar o consumo na tabela de cupom fiscal (' + ERROR_MESSAGE() + ')'")
        Consulta.AppendLine("                    GOTO erro")
        Consulta.AppendLine("                END CATCH")
        Consulta.AppendLine("")
        Consulta.AppendLine("                -- 4.5.4 Grava a média na tabela de nfce")
        Consulta.AppendLine("                BEGIN TRY")
        ' Mirrors 4.5.3 for NotaSaida, keeping only notes with status 0, 1 or 4.
        Consulta.AppendLine("                    UPDATE   NotaSaida")
        Consulta.AppendLine("                    SET      No_KmAnterior = IsNull(@No_KmAnterior,0),")
        Consulta.AppendLine("                             Qt_MediaKmPorLitro = IsNull(@Qt_MediaKmPorLitro,0)")
        Consulta.AppendLine("                    FROM     NotaSaida")
        Consulta.AppendLine("                             INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        Consulta.AppendLine("                                        And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        Consulta.AppendLine("                                        And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        Consulta.AppendLine("                             INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        Consulta.AppendLine("                                        And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        Consulta.AppendLine("                    WHERE    NotaSaida.Cd_Veiculo = @Cd_Veiculo")
        ' The emission value is reduced to its date so it can equal the date-only @Dt_Emissao.
        Consulta.AppendLine("                             And Convert(Date,NotaSaida.Dt_Emissao) = @Dt_Emissao")
        Consulta.AppendLine("                             And NotaSaida.No_Km = @No_Km")
        Consulta.AppendLine("                             And IsNull(Produto.Fl_VendBomba,0) <> 0")
        Consulta.AppendLine("                             And NotaSaida.No_StatusNFe IN (0,1,4)")
        Consulta.AppendLine("                             And (IsNull(No_KmAnterior,0) <> IsNull(@No_KmAnterior,0)")
        Consulta.AppendLine("                                  Or IsNull(Qt_MediaKmPorLitro,0) <> IsNull(@Qt_MediaKmPorLitro,0))")
        Consulta.AppendLine("                END TRY")
        Consulta.AppendLine("                BEGIN CATCH")
        Consulta.AppendLine("                    SET @Ds_Erro = 'Erro ao atualizar o consumo na tabela de nota saida (' + ERROR_MESSAGE() + ')'")
        Consulta.AppendLine("                    GOTO erro")
        Consulta.AppendLine("                END CATCH")
        Consulta.AppendLine("")
        Consulta.AppendLine("                -- 4.5.5 Atribui o Km desse registro para o Km Anterior")
        Consulta.AppendLine("                BEGIN TRY")
        ' The current reading becomes the baseline for the next row. A row read as 0 therefore
        ' makes the following row count 0 km through the check in 4.5.1.
        Consulta.AppendLine("                    SET @No_KmAnterior = IsNull(@No_Km,0)")
        Consulta.AppendLine("                END TRY")
        Consulta.AppendLine("                BEGIN CATCH")
        Consulta.AppendLine("                    SET @Ds_Erro = 'Erro ao transferir o Km atual para o anterior (' + ERROR_MESSAGE() + ')'")
        Consulta.AppendLine("                    GOTO erro")
        Consulta.AppendLine("                END CATCH")
        Consulta.AppendLine("                ")
        ' Advancing at the end of the body lets @@FETCH_STATUS end the inner loop after the last
        ' grouped row.
        Consulta.AppendLine("                FETCH NEXT FROM Db_Cursor02 INTO @Dt_Emissao,@No_Km,@Qt_Unidade,@Qt_Abastecida")
        Consulta.AppendLine("            END")
        Consulta.AppendLine("")
        Consulta.AppendLine("            --4.6) Limpa o cursor Db_Cursor02")
        Consulta.AppendLine("            BEGIN TRY")
        ' Closing and deallocating frees the name Db_Cursor02 so the DECLARE in 4.3 succeeds for
        ' the next vehicle.
        Consulta.AppendLine("                CLOSE Db_Cursor02 --FECHA E LIMPA O CURSOR.")
        Consulta.AppendLine("                DEALLOCATE Db_Cursor02")
        Consulta.AppendLine("            END TRY")
        Consulta.AppendLine("            BEGIN CATCH")
        Consulta.AppendLine("                SET @Ds_Erro = 'Erro ao desalocar o cursor 2 (' + ERROR_MESSAGE() + ')'")
        Consulta.AppendLine("                GOTO erro")
        Consulta.AppendLine("            END CATCH")
        Consulta.AppendLine("            ")
        Consulta.AppendLine("            --4.7) Move para a próxima linha")
        ' Moves to the next plate. The outer WHILE stops when this fetch finds no more rows.
        Consulta.AppendLine("            FETCH NEXT FROM Db_Cursor01 INTO @Cd_Veiculo")
        Consulta.AppendLine("        END  ")
        Consulta.AppendLine("")
        Consulta.AppendLine("		--5) Apaga a tabela temporária")
        ' The existence check keeps the drop from raising an error if the table is already gone.
        Consulta.AppendLine("        if object_id('tempdb..#Abastecidas') is not null")
        Consulta.AppendLine("           drop table #Abastecidas")
        Consulta.AppendLine("        ")
        Consulta.AppendLine("        --6) Limpa o cursor Db_Cursor01")
        Consulta.AppendLine("        BEGIN TRY")
        Consulta.AppendLine("            CLOSE Db_Cursor01 --FECHA E LIMPA O CURSOR.")
        Consulta.AppendLine("            DEALLOCATE Db_Cursor01")
        Consulta.AppendLine("        END TRY")
        Consulta.AppendLine("        BEGIN CATCH")
        Consulta.AppendLine("            SET @Ds_Erro = 'Erro ao desalocar o cursor 1 (' + ERROR_MESSAGE() + ')'")
        Consulta.AppendLine("            GOTO erro")
        Consulta.AppendLine("        END CATCH")
        Consulta.AppendLine("        ")
        Consulta.AppendLine("    END TRY")
        Consulta.AppendLine("    BEGIN CATCH")
        Consulta.AppendLine("        SET @Ds_Erro = 'Erro ao processar o calculo do consumo (' + ERROR_MESSAGE() + ')'")
        Consulta.AppendLine("        GOTO erro")
        Consulta.AppendLine("    END CATCH")
        Consulta.AppendLine("    ")
        ' Reached only when every step succeeded. The outputs are set after the commit so a caller
        ' sees 0 and an empty message only for a committed run.
        Consulta.AppendLine("    COMMIT TRANSACTION")
        Consulta.AppendLine("    SET @Ds_Erro = ''")
        Consulta.AppendLine("    SET @No_Retorno = 0")
        Consulta.AppendLine("    Return ")
        Consulta.AppendLine("    ")
        ' Every caught error lands here. Both cursors are closed and deallocated, all work since
        ' BEGIN TRANSACTION is rolled back, and @No_Retorno becomes 1 while @Ds_Erro keeps the
        ' message set by the failing step.
        Consulta.AppendLine("Erro:")
        Consulta.AppendLine("    CLOSE Db_Cursor01")
        Consulta.AppendLine("    DEALLOCATE Db_Cursor01")
        Consulta.AppendLine("")
        Consulta.AppendLine("    CLOSE Db_Cursor02")
        Consulta.AppendLine("    DEALLOCATE Db_Cursor02")
        Consulta.AppendLine("")
        Consulta.AppendLine("    ROLLBACK;")
        Consulta.AppendLine("    SET @No_Retorno = 1")
        Consulta.AppendLine("END")
        Consulta.AppendLine("")
        Return Consulta.ToString()
    End Function

    ''' <summary>
    ''' Returns a script that adds two nullable NotaSaida columns. Being nullable, they need no
    ''' default for rows that already exist.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1402Sql() As String
        Dim Consulta As New StringBuilder

        ' Each column is added only when INFORMATION_SCHEMA.COLUMNS shows it missing, so rerunning
        ' the script does not fail with a column-already-exists error.
        Consulta.AppendLine("If Not Exists(Select *")
        Consulta.AppendLine("              From INFORMATION_SCHEMA.COLUMNS")
        Consulta.AppendLine("			  Where Table_Name = 'NotaSaida'")
        Consulta.AppendLine("			        And Column_Name = 'No_Requisicao')")
        Consulta.AppendLine("Alter Table NotaSaida")
        Consulta.AppendLine("Add No_Requisicao Int NULL")
        Consulta.AppendLine("")
        Consulta.AppendLine("If Not Exists(Select *")
        Consulta.AppendLine("              From INFORMATION_SCHEMA.COLUMNS")
        Consulta.AppendLine("			  Where Table_Name = 'NotaSaida'")
        Consulta.AppendLine("			        And Column_Name = 'Nm_Motorista')")
        Consulta.AppendLine("Alter Table NotaSaida")
        Consulta.AppendLine("Add  Nm_Motorista Varchar(100) NULL")
        Consulta.AppendLine("")

        Return Consulta.ToString()
    End Function

    ''' <summary>
    ''' Returns a script that repeats the two guarded NotaSaida column additions and then seeds a
    ''' sequencer row. On a database that already has the columns, the first two blocks do nothing.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1403Sql() As String
        Dim Consulta As New StringBuilder

        Consulta.AppendLine("If Not Exists(Select *")
        Consulta.AppendLine("              From INFORMATION_SCHEMA.COLUMNS")
        Consulta.AppendLine("			  Where Table_Name = 'NotaSaida'")
        Consulta.AppendLine("			        And Column_Name = 'No_Requisicao')")
        Consulta.AppendLine("Alter Table NotaSaida")
        Consulta.AppendLine("Add No_Requisicao Int NULL")
        Consulta.AppendLine("")
        Consulta.AppendLine("If Not Exists(Select *")
        Consulta.AppendLine("              From INFORMATION_SCHEMA.COLUMNS")
        Consulta.AppendLine("			  Where Table_Name = 'NotaSaida'")
        Consulta.AppendLine("			        And Column_Name = 'Nm_Motorista')")
        Consulta.AppendLine("Alter Table NotaSaida")
        Consulta.AppendLine("Add  Nm_Motorista Varchar(100) NULL")
        Consulta.AppendLine("")

        ' Creates the Cd_AcumuloFidelidadeAdministradora counter in SequenciadorGeral starting at
        ' 1, only when no row has that attribute name. An existing row keeps its current value.
        Consulta.AppendLine("If Not Exists(Select *")
        Consulta.AppendLine("              From   SequenciadorGeral")
        Consulta.AppendLine("              Where  Nm_Atributo = 'Cd_AcumuloFidelidadeAdministradora')")
        Consulta.AppendLine("Insert Into SequenciadorGeral ")
        Consulta.AppendLine("(Nm_Atributo,")
        Consulta.AppendLine(" No_Sequencial)")
        Consulta.AppendLine("Values")
        Consulta.AppendLine("('Cd_AcumuloFidelidadeAdministradora',")
        Consulta.AppendLine(" 1)")
        Consulta.AppendLine("")
        Consulta.AppendLine("If Not Exists(Select *")
        Consulta.AppendLine("              From   SequenciadorGeral")
        Consulta.AppendLine("              Where  Nm_Atributo = 'Cd_AcumuloFidelidadeAdministradora')")
        Consulta.AppendLine("UPDATE SequenciadorGeral")
        Consulta.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        Consulta.AppendLine("WHERE  Nm_Atributo = 'Cd_AcumuloFidelidadeAdministradora'")
        Consulta.AppendLine("")
        Consulta.AppendLine("")


        Return Consulta.ToString()
    End Function

    ''' <summary>
    ''' Returns a script that links TransacaoTEF to ContaAReceber, sets a minimum version in
    ''' Parametro and adds an index on CupomFiscal.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1407Parte1Sql() As String
        Dim Consulta As New StringBuilder


        ' The new column is added only when missing and is nullable, so existing TransacaoTEF rows
        ' start with no receivable linked.
        Consulta.AppendLine("If Not Exists(Select *")
        Consulta.AppendLine("              From  INFORMATION_SCHEMA.COLUMNS ")
        Consulta.AppendLine("	          Where TABLE_NAME = 'TransacaoTEF'")
        Consulta.AppendLine("                    And Column_Name = 'Cd_ContaAReceber')")
        Consulta.AppendLine("Alter Table TransacaoTEF")
        Consulta.AppendLine("Add Cd_ContaAReceber Int NULL")
        Consulta.AppendLine("")
        ' The key pairs Cd_PessoaUsuaria with the new column to reference ContaAReceber's
        ' two-column key, so a link is valid only within the same user. Rows with a null
        ' Cd_ContaAReceber are not checked against ContaAReceber.
        Consulta.AppendLine("ALTER TABLE TransacaoTEF")
        Consulta.AppendLine("ADD  FOREIGN KEY (Cd_PessoaUsuaria, Cd_ContaAReceber) REFERENCES ContaAReceber(Cd_PessoaUsuaria,Cd_ContaAReceber)")
        Consulta.AppendLine("")
        ' With no WHERE clause, every Parametro row gets 1394.
        Consulta.AppendLine("UPDATE Parametro")
        Consulta.AppendLine("SET    No_VersaoMinimaPermitidaRetGerencial = 1394")
        Consulta.AppendLine("")

        ' The index is created only when no index named CupomFiscal_32 exists. Its key columns are
        ' the ones the coupon half of the plate cursor in Abastecimento_CalcularConsumo filters
        ' on.
        Consulta.AppendLine("If Not exists(select * from sys.indexes WHERE name = 'CupomFiscal_32')")
        Consulta.AppendLine("CREATE NONCLUSTERED INDEX CupomFiscal_32")
        Consulta.AppendLine("On CupomFiscal (Cd_PessoaUsuaria,Cd_Cliente,Ic_Excluido,Cd_Veiculo)")

        Return Consulta.ToString()
    End Function

End Class
