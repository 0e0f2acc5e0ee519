' Builds T-SQL scripts for database version upgrades and returns each one as a string; nothing in
' these functions opens a connection or runs SQL, so the caller must execute the text. Each
' function appends its lines to a StringBuilder and returns the result. Scripts for one version
' are split into numbered parts, and the parts must run in order. For example, the 1428 second
' part updates a column that the first part adds. Most statements are wrapped in IF NOT EXISTS
' checks against catalog views or key values, so running a script again skips what is already in
' place.
Partial Class ParametroDALSQL

    ''' <summary>
    ''' Returns an ALTER PROCEDURE statement with no other statement before it. SQL Server requires
    ''' CREATE or ALTER PROCEDURE to be alone in its batch, so this text has to be sent as its own
    ''' batch. The leading "--" header lines are comments and do not break that rule.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1419Parte1Sql() As String
        ' AppendLine ends every fragment with a line break. The scripts depend on this because a
        ' "--" comment runs to the end of its line. If the fragments were joined without breaks,
        ' everything after the first comment would be commented out.
        Dim comando As New System.Text.StringBuilder

        comando.AppendLine("-- ============================================================")
        comando.AppendLine("-- Author:		Joao Pereira Santos")
        comando.AppendLine("-- Create date: 24/07/2019")
        comando.AppendLine("-- Description:	Adicionou a EmpresaUsuaria como chave")
        comando.AppendLine("--              no TipoRecebimento E BandeiraCartao")
        comando.AppendLine("-- ============================================================")
        ' The procedure creates VendaCartao installment rows for the card receipts of one fiscal
        ' coupon. The coupon is identified by company, printer, coupon number and issue date. It
        ' reports its outcome through @No_Retorno and @Ds_Erro.
        comando.AppendLine("ALTER PROCEDURE [dbo].[pGerarVendaCartaoEmpresaUsuaria]")
        comando.AppendLine("    @Cd_PessoaUsuaria As int,")
        comando.AppendLine("    @No_Impressora As tinyint,")
        comando.AppendLine("    @No_CupomFiscal As int,")
        comando.AppendLine("    @Dt_Emissao As date,")
        comando.AppendLine("    @No_Retorno as integer OUTPUT,")
        comando.AppendLine("    @Ds_Erro as Varchar(300) OUTPUT")
        comando.AppendLine("AS  ")
        comando.AppendLine("BEGIN")
        comando.AppendLine("    SET NOCOUNT ON;")
        comando.AppendLine("    ")
        ' These variables receive one cursor row at a time. They keep the same column order as
        ' both FETCH INTO lists, so a column added to the cursor SELECT must be added to the
        ' declarations and to both FETCH statements.
        comando.AppendLine("    DECLARE @No_Recebimento As int")
        comando.AppendLine("    DECLARE @Cd_BandeiraCartao As int")
        comando.AppendLine("    DECLARE @Dt_Vencimento As Date")
        comando.AppendLine("    DECLARE @Dt_Fechamento As Date")
        comando.AppendLine("    DECLARE @Ic_Fechada As Bit")
        comando.AppendLine("    DECLARE @Vl_Recebimento As Money")
        comando.AppendLine("    DECLARE @Qt_Parcelas As int")
        comando.AppendLine("    ")
        comando.AppendLine("    DECLARE @No_Parcela As int")
        comando.AppendLine("    DECLARE @Vl_DemaisParcelas As Money")
        comando.AppendLine("    DECLARE @Vl_PrimeiraParcela as Money")
        comando.AppendLine("")
        comando.AppendLine("	DECLARE @Cd_VendaCartaoSequenciador As Int")
        comando.AppendLine("	DECLARE @Cd_MaiorVendaCartao As Int")
        comando.AppendLine("")
        ' This repair runs before BEGIN TRANSACTION, so a later ROLLBACK at Erros does not undo
        ' it. If the sequencer row is missing, or VendaCartao has no rows, one side of the
        ' comparison is NULL and no update happens.
        comando.AppendLine("	-- Corrige problema no sequenciador geral, estava perdendo o sequenciador")
        comando.AppendLine("	SELECT @Cd_VendaCartaoSequenciador = No_Sequencial")
        comando.AppendLine("    FROM   SequenciadorGeral")
        comando.AppendLine("    WHERE  Nm_Atributo = 'Cd_VendaCartao'")
        comando.AppendLine("")
        comando.AppendLine("	Select @Cd_MaiorVendaCartao = MAX(Cd_VendaCartao)")
        comando.AppendLine("    FROM   VendaCartao")
        comando.AppendLine("")
        ' Example: if the sequencer holds 500 and the highest existing Cd_VendaCartao is 520, the
        ' sequencer becomes 521. That keeps the next insert from reusing an existing code.
        comando.AppendLine("	If @Cd_VendaCartaoSequenciador <= @Cd_MaiorVendaCartao")
        comando.AppendLine("	   BEGIN")
        comando.AppendLine("	      UPDATE SequenciadorGeral")
        comando.AppendLine("		  SET    No_Sequencial = @Cd_MaiorVendaCartao + 1")
        comando.AppendLine("		  WHERE  Nm_Atributo = 'Cd_VendaCartao'")
        comando.AppendLine("	   END")
        comando.AppendLine("")
        ' Every VendaCartao insert and sequencer update between here and COMMIT belongs to one
        ' transaction. An error on any receipt sends control to Erros, which rolls back all rows
        ' generated by this call.
        comando.AppendLine("    BEGIN TRANSACTION")
        comando.AppendLine("")
        comando.AppendLine("    -- Obtém todos os recebimento que ainda não foi gerado registro na tabela 'VendaCartao'")
        comando.AppendLine("    BEGIN TRY")
        ' Both the DECLARE and the OPEN are inside TRY, so a failure to open the cursor is
        ' reported as a failure to read the receipts, and control jumps to Erros.
        comando.AppendLine("        DECLARE DbCursorRecebimentoSemVendaCartao CURSOR FOR")
        comando.AppendLine("                SELECT   Recebimento.No_Recebimento,")
        comando.AppendLine("                         BandeiraCartao.Cd_BandeiraCartao,")
        ' Both dates start at the receipt date plus the card flag's Qt_PrazoRecebimento days.
        ' Inside the installment loop the two dates then move forward together.
        comando.AppendLine("                         Recebimento.Dt_Recebimento + BandeiraCartao.Qt_PrazoRecebimento As Dt_Vencimento,")
        comando.AppendLine("                         Recebimento.Dt_Recebimento + BandeiraCartao.Qt_PrazoRecebimento As Dt_Fechamento,")
        ' Every generated installment is inserted with Ic_Fechada set to 0.
        comando.AppendLine("                         0 As Ic_Fechada,")
        comando.AppendLine("                         Recebimento.Vl_Recebimento,")
        comando.AppendLine("                         BandeiraCartao.Qt_Parcelas")
        comando.AppendLine("                FROM     Recebimento")
        ' A receipt is linked to the coupon through RecebimentoCupom. Each join also matches
        ' Cd_PessoaUsuaria, so only rows that belong to the same company are combined.
        comando.AppendLine("                         INNER JOIN RecebimentoCupom ON RecebimentoCupom.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        comando.AppendLine("                                    And RecebimentoCupom.No_Recebimento = Recebimento.No_Recebimento")
        comando.AppendLine("                         INNER JOIN CupomFiscal ON CupomFiscal.Cd_PessoaUsuaria = RecebimentoCupom.Cd_PessoaUsuaria")
        comando.AppendLine("                                    And CupomFiscal.No_Impressora = RecebimentoCupom.No_Impressora")
        comando.AppendLine("                                    And CupomFiscal.No_CupomFiscal = RecebimentoCupom.No_CupomFiscal")
        comando.AppendLine("                                    And CupomFiscal.Dt_Emissao = RecebimentoCupom.Dt_Emissao")
        ' The card flag is found through the receipt's TipoRecebimento, using the company as part
        ' of the key. A receipt whose type has no matching BandeiraCartao row is dropped by the
        ' INNER JOIN and gets no installments.
        comando.AppendLine("                         INNER JOIN TipoRecebimento On TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        comando.AppendLine("						                           And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        comando.AppendLine("                         INNER JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        comando.AppendLine("						                          And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
        ' The LEFT JOIN, together with the IS NULL test below, keeps only receipts that have no
        ' VendaCartao row yet. Calling the procedure again for the same coupon therefore does not
        ' duplicate installments.
        comando.AppendLine("                         LEFT  JOIN VendaCartao ON VendaCartao.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        comando.AppendLine("                                    And VendaCartao.No_Recebimento = Recebimento.No_Recebimento")
        comando.AppendLine("                WHERE    RecebimentoCupom.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        comando.AppendLine("                      And CupomFiscal.No_Impressora = @No_Impressora")
        comando.AppendLine("                      And CupomFiscal.No_CupomFiscal = @No_CupomFiscal")
        comando.AppendLine("                      And CupomFiscal.Dt_Emissao = @Dt_Emissao")
        comando.AppendLine("                         And VendaCartao.No_Recebimento Is Null")
        ' Receipts with a zero or negative amount are skipped, as are coupons whose
        ' Ic_CupomConcluido is 0.
        comando.AppendLine("                         And Recebimento.Vl_Recebimento > 0")
        comando.AppendLine("                         And CupomFiscal.Ic_CupomConcluido <> 0")
        comando.AppendLine("                ORDER BY RecebimentoCupom.Dt_Emissao Desc")
        comando.AppendLine("                OPEN DbCursorRecebimentoSemVendaCartao")
        comando.AppendLine("    END TRY")
        comando.AppendLine("    BEGIN CATCH")
        comando.AppendLine("        SET @Ds_Erro = 'Erro ao obter os os recebimentos sem venda cartão (' + ERROR_MESSAGE() + ')'")
        comando.AppendLine("        GOTO Erros")
        comando.AppendLine("    END CATCH")
        comando.AppendLine("    ")
        ' The first FETCH sits outside the loop, and a second FETCH at the end of the loop body
        ' advances it. The loop stops when @@FETCH_STATUS is no longer 0, and that includes the
        ' case where no receipt matched.
        comando.AppendLine("    FETCH NEXT FROM DbCursorRecebimentoSemVendaCartao INTO @No_Recebimento, @Cd_BandeiraCartao, @Dt_Vencimento, @Dt_Fechamento, @Ic_Fechada, @Vl_Recebimento, @Qt_Parcelas")
        comando.AppendLine("       WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS")
        comando.AppendLine("       BEGIN")
        comando.AppendLine("             BEGIN TRY")
        comando.AppendLine("                ")
        comando.AppendLine("                SET @No_Parcela = 1")
        ' ROUND with a third argument other than 0 truncates instead of rounding. Example: 100.00
        ' split into 3 gives 33.33 for each of the other installments. A zero Qt_Parcelas raises a
        ' divide-by-zero error, which the CATCH below sends to Erros.
        comando.AppendLine("                SET @Vl_DemaisParcelas = Round(@Vl_Recebimento / @Qt_Parcelas,2,1)")
        ' The first installment takes whatever the truncation left over. Example: 100.00 - (33.33
        ' * 2) = 33.34, so the three installments 33.34, 33.33 and 33.33 add up exactly to the
        ' receipt amount.
        comando.AppendLine("                SET @Vl_PrimeiraParcela = @Vl_Recebimento - (@Vl_DemaisParcelas * (@Qt_Parcelas - 1))")
        comando.AppendLine("                ")
        ' This loop inserts one row for each installment, from 1 to Qt_Parcelas. If Qt_Parcelas is
        ' NULL the condition is never true, and the receipt produces no rows.
        comando.AppendLine("                WHILE @No_Parcela <= @Qt_Parcelas")
        comando.AppendLine("                BEGIN")
        comando.AppendLine("                    ")
        comando.AppendLine("                    --Se for a primeira parcela")
        ' The two INSERT statements differ only in the amount: installment 1 stores
        ' @Vl_PrimeiraParcela, and every later installment stores @Vl_DemaisParcelas.
        comando.AppendLine("                    If @No_Parcela = 1")
        comando.AppendLine("                    BEGIN")
        comando.AppendLine("                       INSERT INTO VendaCartao")
        comando.AppendLine("                                  (No_Recebimento")
        comando.AppendLine("                                  ,Cd_PessoaUsuaria")
        comando.AppendLine("                                  ,Cd_BandeiraCartao")
        comando.AppendLine("                                  ,Cd_VendaCartao")
        comando.AppendLine("                                  ,Dt_Vencimento")
        comando.AppendLine("                                  ,Dt_Fechamento")
        comando.AppendLine("                                  ,Ic_Fechada")
        comando.AppendLine("                                  ,Vl_VendaCartao")
        comando.AppendLine("                                  ,No_Parcela)")
        comando.AppendLine("                            VALUES")
        comando.AppendLine("                                  (@No_Recebimento")
        comando.AppendLine("                                  ,@Cd_PessoaUsuaria")
        comando.AppendLine("                                  ,@Cd_BandeiraCartao")
        ' The installment code is read from the sequencer at insert time. This works only because
        ' the sequencer is moved past the new code after every insert; without that step, the next
        ' installment would get the same Cd_VendaCartao.
        comando.AppendLine("                                  ,(SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'Cd_VendaCartao')")
        comando.AppendLine("                                  ,@Dt_Vencimento")
        comando.AppendLine("                                  ,@Dt_Fechamento")
        comando.AppendLine("                                  ,@Ic_Fechada")
        comando.AppendLine("                                  ,@Vl_PrimeiraParcela")
        comando.AppendLine("                                  ,@No_Parcela)")
        comando.AppendLine("                    END")
        comando.AppendLine("                    Else")
        comando.AppendLine("                    BEGIN")
        comando.AppendLine("                       INSERT INTO VendaCartao")
        comando.AppendLine("                                  (No_Recebimento")
        comando.AppendLine("                                  ,Cd_PessoaUsuaria")
        comando.AppendLine("                                  ,Cd_BandeiraCartao")
        comando.AppendLine("                                  ,Cd_VendaCartao")
        comando.AppendLine("                                  ,Dt_Vencimento")
        comando.AppendLine("                                  ,Dt_Fechamento")
        comando.AppendLine("                                  ,Ic_Fechada")
        comando.AppendLine("                                  ,Vl_VendaCartao")
        comando.AppendLine("                                  ,No_Parcela)")
        comando.AppendLine("                            VALUES")
        comando.AppendLine("                                  (@No_Recebimento")
        comando.AppendLine("                                  ,@Cd_PessoaUsuaria")
        comando.AppendLine("                                  ,@Cd_BandeiraCartao")
        comando.AppendLine("                                  ,(SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'Cd_VendaCartao')")
        comando.AppendLine("                                  ,@Dt_Vencimento")
        comando.AppendLine("                                  ,@Dt_Fechamento")
        comando.AppendLine("                                  ,@Ic_Fechada")
        ' Every installment after the first stores the truncated equal share.
        comando.AppendLine("                                  ,@Vl_DemaisParcelas")
        comando.AppendLine("                                  ,@No_Parcela)")
        comando.AppendLine("                    END")
        comando.AppendLine("                    ")
        comando.AppendLine("                    --Incrementa o sequenciador")
        comando.AppendLine("                    Update   SequenciadorGeral")
        ' The next code is taken from the table itself rather than by adding 1 to the sequencer.
        ' After inserting code N, the maximum is at least N, so the sequencer becomes at least
        ' N+1. On an empty table IsNull makes it 1.
        comando.AppendLine("                    SET      No_Sequencial = (SELECT IsNull(MAX(Cd_VendaCartao),0) + 1 FROM VendaCartao)")
        comando.AppendLine("                    WHERE    Nm_Atributo = 'Cd_VendaCartao'")
        comando.AppendLine("                    ")
        comando.AppendLine("                    --Incrementa a vária que conta as parcelas")
        comando.AppendLine("                    SET @No_Parcela = @No_Parcela + 1")
        ' Each later installment falls due 30 days after the previous one. Example: with a 30-day
        ' prazo on a receipt dated day 0, installments fall on days 30, 60 and 90.
        comando.AppendLine("                    SET @Dt_Vencimento = DATEADD(Day,30,@Dt_Vencimento)")
        comando.AppendLine("                    SET @Dt_Fechamento = DATEADD(Day,30,@Dt_Fechamento)")
        comando.AppendLine("                END")
        comando.AppendLine("             END TRY")
        comando.AppendLine("             BEGIN CATCH")
        ' An error on any receipt stops the whole run. It does not skip to the next cursor row;
        ' control jumps to Erros, which rolls back every installment inserted so far.
        comando.AppendLine("                 SET @Ds_Erro = 'Erro na geração da venda cartão (' + ERROR_MESSAGE() + ')'")
        comando.AppendLine("                 GOTO Erros")
        comando.AppendLine("             END CATCH")
        comando.AppendLine("          FETCH NEXT FROM DbCursorRecebimentoSemVendaCartao INTO @No_Recebimento, @Cd_BandeiraCartao, @Dt_Vencimento, @Dt_Fechamento, @Ic_Fechada, @Vl_Recebimento, @Qt_Parcelas")
        comando.AppendLine("       END      ")
        comando.AppendLine("    ")
        ' On success @Ds_Erro is set to empty and @No_Retorno to 0, and GOTO FIM skips the
        ' rollback block.
        comando.AppendLine("    COMMIT TRANSACTION")
        comando.AppendLine("    SET @Ds_Erro = ''")
        comando.AppendLine("    SET @No_Retorno = 0")
        comando.AppendLine(" GOTO FIM")
        comando.AppendLine(" ")
        ' The error path is reached only through GOTO from a CATCH block. @Ds_Erro was already
        ' filled in by that block, so here only @No_Retorno is set, to 1.
        comando.AppendLine(" ERROS:")
        comando.AppendLine("    ROLLBACK")
        comando.AppendLine("    SET @No_Retorno = 1")
        comando.AppendLine("    ")
        ' Both the success path and the error path end here, so the cursor is released either way.
        comando.AppendLine(" FIM:")
        comando.AppendLine("    --Fecha o cursor")
        ' CLOSE and DEALLOCATE each sit in their own TRY, and the CATCH blocks are empty. If the
        ' cursor was never declared or opened, the error is swallowed and the procedure still ends
        ' normally.
        comando.AppendLine("    BEGIN TRY")
        comando.AppendLine("        CLOSE DbCursorRecebimentoSemVendaCartao ")
        comando.AppendLine("    END TRY")
        comando.AppendLine("    BEGIN CATCH")
        comando.AppendLine("        --Se der errado, não tem tratamento do erro")
        comando.AppendLine("    END CATCH")
        comando.AppendLine("    ")
        comando.AppendLine("    --Desaloca o cursor")
        comando.AppendLine("    BEGIN TRY")
        comando.AppendLine("        DEALLOCATE DbCursorRecebimentoSemVendaCartao")
        comando.AppendLine("    END TRY")
        comando.AppendLine("    BEGIN CATCH")
        comando.AppendLine("        --Se der errado, não tem tratamento do erro")
        comando.AppendLine("    END CATCH")
        comando.AppendLine("    ")
        comando.AppendLine("END")
        comando.AppendLine("")

        Return comando.ToString
    End Function

    ''' <summary>
    ''' Runs as a separate batch. It renames the description of report 216, registers report 273,
    ''' and adds a serial-port column to Computador.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1419Parte2Sql() As String
        Dim comando As New System.Text.StringBuilder

        ' This UPDATE has no existence check. Running it again simply writes the same description.
        comando.AppendLine("UPDATE Relatorio")
        comando.AppendLine("SET    Ds_Relatorio = 'Nota de saída, por período de emissão (com itens)'")
        comando.AppendLine("WHERE  Cd_Relatorio = 216")
        comando.AppendLine("")
        ' The check looks for report 273 under any company. If one company already has it, the
        ' INSERT below is skipped for every company.
        comando.AppendLine("IF NOT EXISTS(SELECT * FROM Relatorio WHERE Cd_Relatorio = 273)")
        comando.AppendLine("INSERT INTO Relatorio (Cd_PessoaUsuaria,Cd_Relatorio,Cd_FiltroRelatorio,")
        comando.AppendLine("       Ds_LocalRelatorio,Nm_ArquivoRelatorio,Ds_Relatorio,")
        comando.AppendLine("	   Ds_Agrupamento,Ds_Aplicacao,Ic_Ativo,No_LocalChamada,Ic_UtilizadoSistema01,")
        comando.AppendLine("	   Ic_UtilizadoSistema02,Ic_UtilizadoSistema03,Ic_UtilizadoSistema04,Ic_UtilizadoSistema05)")
        ' The INSERT ... SELECT adds one report 273 row for each EmpresaUsuaria row, with the same
        ' fixed values except Cd_PessoaUsuaria.
        comando.AppendLine("SELECT EmpresaUsuaria.Cd_PessoaUsuaria")
        comando.AppendLine("      ,273 As Cd_Relatorio")
        comando.AppendLine("      ,1 As Cd_FiltroRelatorio")
        comando.AppendLine("      ,'Nota fiscal de saida' As Ds_LocalRelatorio")
        comando.AppendLine("      ,'RelNotaSaida10.rpt' As Nm_ArquivoRelatorio")
        comando.AppendLine("      ,'Nota de saída, por período de emissão' As Ds_Relatorio")
        comando.AppendLine("      ,'-' Ds_Agrupamento")
        comando.AppendLine("      ,NULL Ds_Aplicacao")
        comando.AppendLine("      ,1 As Ic_Ativo")
        comando.AppendLine("      ,1 As No_LocalChamada")
        comando.AppendLine("      ,1 As Ic_UtilizadoSistema01")
        comando.AppendLine("      ,0 As Ic_UtilizadoSistema02")
        comando.AppendLine("      ,0 As Ic_UtilizadoSistema03")
        comando.AppendLine("      ,0 As Ic_UtilizadoSistema04")
        comando.AppendLine("      ,1 As Ic_UtilizadoSistema05")
        comando.AppendLine("FROM   EmpresaUsuaria")
        comando.AppendLine("")
        ' The column is added only if INFORMATION_SCHEMA.COLUMNS does not list it for Computador.
        ' It is nullable, so existing rows need no value.
        comando.AppendLine("If Not Exists(Select *")
        comando.AppendLine("              From   Information_schema.COLUMNS")
        comando.AppendLine("              Where  TABLE_NAME = 'Computador'")
        comando.AppendLine("                      And COLUMN_NAME = 'Ds_PortaSerial')")
        comando.AppendLine("Alter Table Computador")
        comando.AppendLine("Add Ds_PortaSerial Varchar(8) NULL")
        comando.AppendLine("")

        Return comando.ToString
    End Function

    ''' <summary>
    ''' Creates TipoDocumentoDespesa, links Despesa to it, seeds the codes, and sets the minimum
    ''' allowed version in Parametro.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1426Sql() As String
        Dim comando As New System.Text.StringBuilder

        comando.AppendLine("-- Cria a tabela ")
        ' The table is created only if no object with this name exists in sys.all_objects.
        comando.AppendLine("IF NOT EXISTS(SELECT * FROM sys.all_objects WHERE name = 'TipoDocumentoDespesa')")
        comando.AppendLine("CREATE TABLE TipoDocumentoDespesa (")
        comando.AppendLine("	 Cd_TipoDocumentoDespesa integer  NOT NULL ,")
        comando.AppendLine("	 Nm_TipoDocumentoDespesa varchar(30)  NOT NULL ,")
        comando.AppendLine("	 Ic_UtilizadoEmFolha bit Not NULL,")
        comando.AppendLine("	 PRIMARY KEY  CLUSTERED (Cd_TipoDocumentoDespesa ASC))")
        comando.AppendLine("	 ")
        comando.AppendLine("-- Criar o campo Cd_TipoDocumentoDespesa na tabela Despesa")
        ' The index and the foreign key are created in the same BEGIN block as the column. They
        ' are therefore added only together with the new column, and a rerun skips all three.
        comando.AppendLine("IF NOT EXISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'Despesa' AND  COLUMN_NAME = 'Cd_TipoDocumentoDespesa')")
        comando.AppendLine("BEGIN")
        comando.AppendLine("   ALTER TABLE Despesa ADD Cd_TipoDocumentoDespesa integer  NULL")
        comando.AppendLine("")
        comando.AppendLine("   CREATE NONCLUSTERED INDEX XIF3Despesa ON Despesa (Cd_TipoDocumentoDespesa ASC)")
        comando.AppendLine("")
        ' The foreign key references TipoDocumentoDespesa, so the table must exist first. The
        ' CREATE TABLE above this step guarantees that.
        comando.AppendLine("   ALTER TABLE Despesa")
        comando.AppendLine("	ADD  FOREIGN KEY (Cd_TipoDocumentoDespesa) REFERENCES TipoDocumentoDespesa(Cd_TipoDocumentoDespesa)")
        comando.AppendLine("END")
        comando.AppendLine("")
        comando.AppendLine("-- Insere os valores para a tabela TipoDocumentoDespesa")
        ' Each seed row is guarded by its own key check, so a rerun inserts only the codes that
        ' are missing. All of them start with Ic_UtilizadoEmFolha set to 0.
        comando.AppendLine("IF NOT EXISTS(SELECT * FROM TipoDocumentoDespesa WHERE Cd_TipoDocumentoDespesa = 1)")
        comando.AppendLine("INSERT INTO TipoDocumentoDespesa (Cd_TipoDocumentoDespesa,Nm_TipoDocumentoDespesa,Ic_UtilizadoEmFolha) VALUES (1,'CSRF',0)")
        comando.AppendLine("")
        comando.AppendLine("IF NOT EXISTS(SELECT * FROM TipoDocumentoDespesa WHERE Cd_TipoDocumentoDespesa = 2)")
        comando.AppendLine("INSERT INTO TipoDocumentoDespesa (Cd_TipoDocumentoDespesa,Nm_TipoDocumentoDespesa,Ic_UtilizadoEmFolha) VALUES (2,'IRRF 0561',0)")
        comando.AppendLine("")
        comando.AppendLine("IF NOT EXISTS(SELECT * FROM TipoDocumentoDespesa WHERE Cd_TipoDocumentoDespesa = 3)")
        comando.AppendLine("INSERT INTO TipoDocumentoDespesa (Cd_TipoDocumentoDespesa,Nm_TipoDocumentoDespesa,Ic_UtilizadoEmFolha) VALUES (3,'IRRF 1708',0)")
        comando.AppendLine("")
        comando.AppendLine("IF NOT EXISTS(SELECT * FROM TipoDocumentoDespesa WHERE Cd_TipoDocumentoDespesa = 4)")
        comando.AppendLine("INSERT INTO TipoDocumentoDespesa (Cd_TipoDocumentoDespesa,Nm_TipoDocumentoDespesa,Ic_UtilizadoEmFolha) VALUES (4,'FGTS',0)")
        comando.AppendLine("")
        comando.AppendLine("IF NOT EXISTS(SELECT * FROM TipoDocumentoDespesa WHERE Cd_TipoDocumentoDespesa = 5)")
        comando.AppendLine("INSERT INTO TipoDocumentoDespesa (Cd_TipoDocumentoDespesa,Nm_TipoDocumentoDespesa,Ic_UtilizadoEmFolha) VALUES (5,'GRRF',0)")
        comando.AppendLine("")
        comando.AppendLine("IF NOT EXISTS(SELECT * FROM TipoDocumentoDespesa WHERE Cd_TipoDocumentoDespesa = 6)")
        comando.AppendLine("INSERT INTO TipoDocumentoDespesa (Cd_TipoDocumentoDespesa,Nm_TipoDocumentoDespesa,Ic_UtilizadoEmFolha) VALUES (6,'FERIAS',0)")
        comando.AppendLine("")
        comando.AppendLine("IF NOT EXISTS(SELECT * FROM TipoDocumentoDespesa WHERE Cd_TipoDocumentoDespesa = 7)")
        comando.AppendLine("INSERT INTO TipoDocumentoDespesa (Cd_TipoDocumentoDespesa,Nm_TipoDocumentoDespesa,Ic_UtilizadoEmFolha) VALUES (7,'FOLHA(SALARIOS)',0)")
        comando.AppendLine("")
        comando.AppendLine("IF NOT EXISTS(SELECT * FROM TipoDocumentoDespesa WHERE Cd_TipoDocumentoDespesa = 8)")
        comando.AppendLine("INSERT INTO TipoDocumentoDespesa (Cd_TipoDocumentoDespesa,Nm_TipoDocumentoDespesa,Ic_UtilizadoEmFolha) VALUES (8,'FOLHA(RESCISÃO)',0)")
        comando.AppendLine("")
        comando.AppendLine("IF NOT EXISTS(SELECT * FROM TipoDocumentoDespesa WHERE Cd_TipoDocumentoDespesa = 9)")
        comando.AppendLine("INSERT INTO TipoDocumentoDespesa (Cd_TipoDocumentoDespesa,Nm_TipoDocumentoDespesa,Ic_UtilizadoEmFolha) VALUES (9,'INSS',0)")
        comando.AppendLine("")
        comando.AppendLine("IF NOT EXISTS(SELECT * FROM TipoDocumentoDespesa WHERE Cd_TipoDocumentoDespesa = 10)")
        comando.AppendLine("INSERT INTO TipoDocumentoDespesa (Cd_TipoDocumentoDespesa,Nm_TipoDocumentoDespesa,Ic_UtilizadoEmFolha) VALUES (10,'NOTA FISCAL',0)")
        comando.AppendLine("")
        comando.AppendLine("IF NOT EXISTS(SELECT * FROM TipoDocumentoDespesa WHERE Cd_TipoDocumentoDespesa = 999)")
        comando.AppendLine("INSERT INTO TipoDocumentoDespesa (Cd_TipoDocumentoDespesa,Nm_TipoDocumentoDespesa,Ic_UtilizadoEmFolha) VALUES (999,'RECIBO',0)")
        ' This UPDATE has no WHERE clause, so it sets No_VersaoMinimaPermitidaRetGerencial to 1426
        ' on every Parametro row.
        comando.AppendLine("UpDate Parametro")
        comando.AppendLine("Set    No_VersaoMinimaPermitidaRetGerencial = 1426")

        Return comando.ToString
    End Function

    ''' <summary>
    ''' Adds Ic_UtilizadoEmFolha to TipoDocumentoDespesa only where the table lacks it. A table
    ''' created by the 1426 script already has the column, and this step does nothing there.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1428Parte1Sql() As String
        Dim comando As New System.Text.StringBuilder

        comando.AppendLine("IF NOT EXISTS( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TipoDocumentoDespesa' AND  COLUMN_NAME = 'Ic_UtilizadoEmFolha')")
        comando.AppendLine("ALTER TABLE TipoDocumentoDespesa")
        ' Because the column is NOT NULL with DEFAULT 0, SQL Server fills existing rows with 0
        ' when it adds the column.
        comando.AppendLine("ADD Ic_UtilizadoEmFolha bit NOT NULL Default 0")
        comando.AppendLine("")

        Return comando.ToString
    End Function

    ''' <summary>
    ''' Must run after part 1, in a later batch. SQL Server resolves column names when it compiles a
    ''' batch, so the UPDATE of Ic_UtilizadoEmFolha fails if the column does not exist yet.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1428Parte2Sql() As String
        Dim comando As New System.Text.StringBuilder

        ' Codes 6, 7 and 8 are flagged as used in payroll; all other codes keep 0.
        comando.AppendLine("UPDATE TipoDocumentoDespesa")
        comando.AppendLine("SET    Ic_UtilizadoEmFolha = 1")
        comando.AppendLine("WHERE  Cd_TipoDocumentoDespesa IN (6,7,8)")
        comando.AppendLine("")
        ' Each step below has its own existence check, so a partially applied run can be repeated.
        ' Only the missing column, index, key or rows are added.
        comando.AppendLine("IF NOT EXISTS( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'FolhaDePagamentoFuncionario' AND  COLUMN_NAME = 'Cd_TipoDocumentoDespesa')")
        comando.AppendLine("ALTER TABLE FolhaDePagamentoFuncionario")
        comando.AppendLine("ADD Cd_TipoDocumentoDespesa integer NULL")
        comando.AppendLine("")
        comando.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF5FolhaDePagamentoFuncionario')")
        comando.AppendLine("CREATE INDEX XIF5FolhaDePagamentoFuncionario ON FolhaDePagamentoFuncionario( ")
        comando.AppendLine("	Cd_TipoDocumentoDespesa  ASC)")
        comando.AppendLine("")
        ' The foreign key is detected by parent table, parent column and referenced table in
        ' sys.foreign_key_columns. This lets the check work even though the constraint has a name
        ' generated by the system.
        comando.AppendLine("IF NOT EXISTS(SELECT * FROM sys.foreign_key_columns WHERE parent_object_id = OBJECT_ID('FolhaDePagamentoFuncionario') AND parent_column_id = COLUMNPROPERTY(OBJECT_ID('FolhaDePagamentoFuncionario'),'Cd_TipoDocumentoDespesa','ColumnId') AND referenced_object_id = OBJECT_ID('TipoDocumentoDespesa'))")
        comando.AppendLine("ALTER TABLE FolhaDePagamentoFuncionario")
        comando.AppendLine("	ADD  FOREIGN KEY (Cd_TipoDocumentoDespesa) REFERENCES TipoDocumentoDespesa(Cd_TipoDocumentoDespesa)")
        comando.AppendLine("")
        ' Each seed insert is skipped when its code is already present. A second check for the
        ' same code finds the row and inserts nothing.
        comando.AppendLine("IF NOT EXISTS(SELECT * FROM TipoDocumentoDespesa WHERE Cd_TipoDocumentoDespesa = 11)")
        comando.AppendLine("INSERT INTO TipoDocumentoDespesa (Cd_TipoDocumentoDespesa,Nm_TipoDocumentoDespesa,Ic_UtilizadoEmFolha) VALUES (11,'TARIFA BANCARIA',0)")
        comando.AppendLine("")
        ' The new NotaSaida column is nullable, so existing notes keep NULL.
        comando.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'NotaSaida' And COLUMN_NAME = 'Nm_Computador')")
        comando.AppendLine("Alter Table NotaSaida")
        comando.AppendLine("Add   Nm_Computador Varchar(100) NULL")
        comando.AppendLine("")
        comando.AppendLine("IF NOT EXISTS(SELECT * FROM TipoDocumentoDespesa WHERE Cd_TipoDocumentoDespesa = 13)")
        comando.AppendLine("INSERT INTO TipoDocumentoDespesa (Cd_TipoDocumentoDespesa,Nm_TipoDocumentoDespesa,Ic_UtilizadoEmFolha)")
        comando.AppendLine("                                  VALUES (13,'ISSQN RETIDO',0)")
        comando.AppendLine("")
        comando.AppendLine("IF NOT EXISTS(SELECT * FROM TipoDocumentoDespesa WHERE Cd_TipoDocumentoDespesa = 14)")
        comando.AppendLine("INSERT INTO TipoDocumentoDespesa (Cd_TipoDocumentoDespesa,Nm_TipoDocumentoDespesa,Ic_UtilizadoEmFolha)")
        comando.AppendLine("                                  VALUES (14,'VALE TRANSPORTE',0)")
        comando.AppendLine("")
        comando.AppendLine("IF NOT EXISTS(SELECT * FROM TipoDocumentoDespesa WHERE Cd_TipoDocumentoDespesa = 12)")
        comando.AppendLine("INSERT INTO TipoDocumentoDespesa (Cd_TipoDocumentoDespesa,Nm_TipoDocumentoDespesa,Ic_UtilizadoEmFolha)")
        comando.AppendLine("                                 VALUES (12,'DAE ICMS',0)")
        comando.AppendLine("")
        comando.AppendLine("IF NOT EXISTS(SELECT * FROM TipoDocumentoDespesa WHERE Cd_TipoDocumentoDespesa = 11)")
        comando.AppendLine("INSERT INTO TipoDocumentoDespesa (Cd_TipoDocumentoDespesa,Nm_TipoDocumentoDespesa,Ic_UtilizadoEmFolha)")
        comando.AppendLine("                                  VALUES (11,'TARIFA BANCARIA',0)")
        comando.AppendLine("")

        Return comando.ToString
    End Function


    ''' <summary>
    ''' Adds composite references from ResgateFidelidadeAdministradora and ItemNotaSaida to
    ''' NotaSaida, each with a supporting index.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1432Parte1Sql() As String
        Dim comando As New System.Text.StringBuilder

        ' The check tests only No_Nota, but the ALTER adds both Cd_TipoNF and No_Nota. Both new
        ' columns are nullable.
        comando.AppendLine("IF NOT EXISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'ResgateFidelidadeAdministradora' AND  COLUMN_NAME = 'No_Nota')")
        comando.AppendLine("ALTER TABLE ResgateFidelidadeAdministradora")
        comando.AppendLine("ADD Cd_TipoNF tinyint NULL,")
        comando.AppendLine("    No_Nota int NULL")
        comando.AppendLine("")
        ' The index columns follow the same order as the foreign key below: company, note type,
        ' note number.
        comando.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF5ResgateFidelidadeAdministradora')")
        comando.AppendLine("CREATE NONCLUSTERED INDEX XIF5ResgateFidelidadeAdministradora ON ResgateFidelidadeAdministradora ( ")
        comando.AppendLine("	Cd_PessoaUsuaria      ASC,")
        comando.AppendLine("	Cd_TipoNF             ASC,")
        comando.AppendLine("	No_Nota               ASC)")
        comando.AppendLine("")
        ' The foreign key spans three columns and matches the NotaSaida key on Cd_PessoaUsuaria,
        ' Cd_TipoNF and No_Nota. Rows where Cd_TipoNF or No_Nota is NULL are not checked against
        ' NotaSaida.
        comando.AppendLine("IF NOT EXISTS(SELECT * FROM sys.foreign_key_columns WHERE parent_object_id = OBJECT_ID('ResgateFidelidadeAdministradora') AND parent_column_id = COLUMNPROPERTY(OBJECT_ID('ResgateFidelidadeAdministradora'),'No_Nota','ColumnId') AND referenced_object_id = OBJECT_ID('NotaSaida'))")
        comando.AppendLine("ALTER TABLE ResgateFidelidadeAdministradora")
        comando.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_TipoNF,No_Nota) REFERENCES NotaSaida(Cd_PessoaUsuaria,Cd_TipoNF,No_Nota)")
        comando.AppendLine("")
        ' The check tests only No_NotaFaturamento, but the ALTER adds both billing-note columns.
        comando.AppendLine("IF NOT EXISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS")
        comando.AppendLine("              WHERE TABLE_NAME = 'ItemNotaSaida'")
        comando.AppendLine("                    AND  COLUMN_NAME = 'No_NotaFaturamento')")
        comando.AppendLine("ALTER TABLE ItemNotaSaida ")
        comando.AppendLine("ADD   Cd_TipoNFFaturamento tinyint NULL, ")
        comando.AppendLine("      No_NotaFaturamento int NULL")
        comando.AppendLine("")
        comando.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF5ItemNotaSaida')")
        comando.AppendLine("CREATE INDEX XIF5ItemNotaSaida ON ItemNotaSaida(Cd_PessoaUsuaria ASC,Cd_TipoNFFaturamento ASC, No_NotaFaturamento ASC)")
        comando.AppendLine("")
        comando.AppendLine("IF NOT EXISTS(SELECT * FROM sys.foreign_key_columns WHERE parent_object_id = OBJECT_ID('ItemNotaSaida') AND parent_column_id = COLUMNPROPERTY(OBJECT_ID('ItemNotaSaida'),'No_NotaFaturamento','ColumnId') AND referenced_object_id = OBJECT_ID('NotaSaida'))")
        ' WITH NOCHECK adds the constraint without checking rows already in ItemNotaSaida, and SQL
        ' Server marks the constraint as not trusted. New and updated rows are still checked.
        comando.AppendLine("ALTER TABLE ItemNotaSaida WITH NOCHECK ")
        comando.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_TipoNFFaturamento,No_NotaFaturamento) REFERENCES NotaSaida(Cd_PessoaUsuaria,Cd_TipoNF,No_Nota)")
        comando.AppendLine("")

        Return comando.ToString
    End Function


End Class
