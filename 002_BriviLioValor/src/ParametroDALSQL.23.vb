' Builds SQL Server scripts as plain text and returns them. The scripts change the database
' structure: a stored procedure that splits the card receipts of an outgoing note into installment
' rows, a trigger that queues changed receipts for integration, a new table of client users, and a
' fuel-consumption view. Each Friend Shared function fills its own StringBuilder one line at a
' time and returns the finished text. Nothing is executed here, and the functions share no state.
' The scripts depend on existing tables such as Recebimento, VendaCartao, NotaSaida, Cliente and
' SequenciadorGeral.
Partial Class ParametroDALSQL

   Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte5Sql() As String
      Dim _stbComando As New System.Text.StringBuilder

      _stbComando.AppendLine("-- ============================================================")
      _stbComando.AppendLine("-- Author:		Marcos Oliveira")
      _stbComando.AppendLine("-- Create date: 19/09/2019")
      _stbComando.AppendLine("-- Description:	Adicionou a EmpresaUsuaria como chave")
      _stbComando.AppendLine("--              no TipoRecebimento E BandeiraCartao")
      _stbComando.AppendLine("-- ============================================================")
      _stbComando.AppendLine("CREATE PROCEDURE pGerarVendaCartaoNotaSaidaEmpresaUsuaria")
      ' The outcome reaches the caller only through the two OUTPUT parameters, because the
      ' procedure selects no result set. @Cd_PessoaUsuaria is the first key column in every join
      ' of the cursor.
      _stbComando.AppendLine("    @Cd_PessoaUsuaria As int,")
      _stbComando.AppendLine("    @Cd_TipoNF As tinyint,")
      _stbComando.AppendLine("    @No_Nota As int,")
      _stbComando.AppendLine("    @No_Retorno as integer OUTPUT,")
      _stbComando.AppendLine("    @Ds_Erro as Varchar(300) OUTPUT")
      _stbComando.AppendLine("AS  ")
      _stbComando.AppendLine("BEGIN")
      _stbComando.AppendLine("    SET NOCOUNT ON;")
      _stbComando.AppendLine("    ")
      _stbComando.AppendLine("    DECLARE @No_Recebimento As int")
      _stbComando.AppendLine("    DECLARE @Cd_BandeiraCartao As int")
      _stbComando.AppendLine("    DECLARE @Dt_Vencimento As Date")
      _stbComando.AppendLine("    DECLARE @Dt_Fechamento As Date")
      _stbComando.AppendLine("    DECLARE @Ic_Fechada As Bit")
      _stbComando.AppendLine("    DECLARE @Vl_Recebimento As Money")
      _stbComando.AppendLine("    DECLARE @Qt_Parcelas As int")
      _stbComando.AppendLine("    ")
      _stbComando.AppendLine("    DECLARE @No_Parcela As int")
      _stbComando.AppendLine("    DECLARE @Vl_DemaisParcelas As Money")
      _stbComando.AppendLine("    DECLARE @Vl_PrimeiraParcela as Money")
      _stbComando.AppendLine("")
      _stbComando.AppendLine("	DECLARE @Cd_VendaCartaoSequenciador As Int")
      _stbComando.AppendLine("	DECLARE @Cd_MaiorVendaCartao As Int")
      _stbComando.AppendLine("")
      _stbComando.AppendLine("	-- Corrige problema no sequenciador geral, estava perdendo o sequenciador")
      ' Before the transaction starts, the Cd_VendaCartao sequencer is realigned. If its value is
      ' at or below the highest existing Cd_VendaCartao, it becomes that maximum plus one; for
      ' example, sequencer 40 with maximum 42 becomes 43. If VendaCartao is empty or the sequencer
      ' row is missing, one side is NULL, the comparison is not true, and nothing changes.
      _stbComando.AppendLine("	SELECT @Cd_VendaCartaoSequenciador = No_Sequencial")
      _stbComando.AppendLine("    FROM   SequenciadorGeral")
      _stbComando.AppendLine("    WHERE  Nm_Atributo = 'Cd_VendaCartao'")
      _stbComando.AppendLine("")
      _stbComando.AppendLine("	Select @Cd_MaiorVendaCartao = MAX(Cd_VendaCartao)")
      _stbComando.AppendLine("    FROM   VendaCartao")
      _stbComando.AppendLine("")
      _stbComando.AppendLine("	If @Cd_VendaCartaoSequenciador <= @Cd_MaiorVendaCartao")
      _stbComando.AppendLine("	   BEGIN")
      _stbComando.AppendLine("	      UPDATE SequenciadorGeral")
      _stbComando.AppendLine("		  SET    No_Sequencial = @Cd_MaiorVendaCartao + 1")
      _stbComando.AppendLine("		  WHERE  Nm_Atributo = 'Cd_VendaCartao'")
      _stbComando.AppendLine("	   END")
      _stbComando.AppendLine("")
      ' The transaction covers opening the cursor and every insert and sequencer update in the
      ' loop. Any CATCH sends control to ERROS, which rolls back, so either every installment of
      ' every receipt is kept or none is. The realignment above runs before BEGIN TRANSACTION and
      ' is kept either way.
      _stbComando.AppendLine("    BEGIN TRANSACTION")
      _stbComando.AppendLine("")
      _stbComando.AppendLine("    -- Obtém todos os recebimento que ainda não foi gerado registro na tabela 'VendaCartao'")
      _stbComando.AppendLine("    BEGIN TRY")
      ' The cursor keeps receipts of the given note only. The LEFT JOIN to VendaCartao combined
      ' with the Is Null test drops any receipt that already has installment rows, so running the
      ' procedure again for the same note adds nothing for receipts already processed. Receipts
      ' with a value of zero or less are skipped, and only the listed note status codes qualify.
      ' Due and closing dates both start at the receipt date plus the term of the card brand, and
      ' Ic_Fechada starts at 0.
      _stbComando.AppendLine("        DECLARE DbCursorRecebimentoSemVendaCartao CURSOR FOR")
      _stbComando.AppendLine("                SELECT   Recebimento.No_Recebimento,")
      _stbComando.AppendLine("                         BandeiraCartao.Cd_BandeiraCartao,")
      _stbComando.AppendLine("                         Recebimento.Dt_Recebimento + BandeiraCartao.Qt_PrazoRecebimento As Dt_Vencimento,")
      _stbComando.AppendLine("                         Recebimento.Dt_Recebimento + BandeiraCartao.Qt_PrazoRecebimento As Dt_Fechamento,")
      _stbComando.AppendLine("                         0 As Ic_Fechada,")
      _stbComando.AppendLine("                         Recebimento.Vl_Recebimento,")
      _stbComando.AppendLine("                         BandeiraCartao.Qt_Parcelas")
      _stbComando.AppendLine("                FROM     Recebimento")
      _stbComando.AppendLine("                         INNER JOIN RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
      _stbComando.AppendLine("                                    And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
      _stbComando.AppendLine("                         INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
      _stbComando.AppendLine("                                    And NotaSaida.Cd_TipoNF  = RecebimentoNotaSaida.Cd_TipoNF ")
      _stbComando.AppendLine("                                    And NotaSaida.No_Nota  = RecebimentoNotaSaida.No_Nota ")
      _stbComando.AppendLine("                         INNER JOIN TipoRecebimento On TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
      _stbComando.AppendLine("						                           And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
      _stbComando.AppendLine("                         INNER JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
      _stbComando.AppendLine("						                          And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
      _stbComando.AppendLine("                         LEFT  JOIN VendaCartao ON VendaCartao.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
      _stbComando.AppendLine("                                    And VendaCartao.No_Recebimento = Recebimento.No_Recebimento")
      _stbComando.AppendLine("                WHERE    RecebimentoNotaSaida.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
      _stbComando.AppendLine("                      And NotaSaida.Cd_TipoNF = @Cd_TipoNF")
      _stbComando.AppendLine("                      And NotaSaida.No_Nota = @No_Nota")
      _stbComando.AppendLine("                      And VendaCartao.No_Recebimento Is Null")
      _stbComando.AppendLine("                      And Recebimento.Vl_Recebimento > 0")
      _stbComando.AppendLine("                      And NotaSaida.No_StatusNFe In (0,1,4)")
      _stbComando.AppendLine("                ORDER BY NotaSaida.Dt_Emissao Desc")
      _stbComando.AppendLine("                OPEN DbCursorRecebimentoSemVendaCartao")
      _stbComando.AppendLine("    END TRY")
      ' If declaring or opening the cursor fails, the message is wrapped around ERROR_MESSAGE()
      ' and control jumps to ERROS without fetching any row.
      _stbComando.AppendLine("    BEGIN CATCH")
      _stbComando.AppendLine("        SET @Ds_Erro = 'Erro ao obter os os recebimentos sem venda cartão (' + ERROR_MESSAGE() + ')'")
      _stbComando.AppendLine("        GOTO Erros")
      _stbComando.AppendLine("    END CATCH")
      _stbComando.AppendLine("    ")
      ' The first fetch primes the loop, and @@FETCH_STATUS stays 0 only while a row was read. If
      ' the cursor is empty, the loop is skipped and the procedure commits with no rows written
      ' and @No_Retorno set to 0.
      _stbComando.AppendLine("    FETCH NEXT FROM DbCursorRecebimentoSemVendaCartao INTO @No_Recebimento, @Cd_BandeiraCartao, @Dt_Vencimento, @Dt_Fechamento, @Ic_Fechada, @Vl_Recebimento, @Qt_Parcelas")
      _stbComando.AppendLine("       WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS")
      _stbComando.AppendLine("       BEGIN")
      _stbComando.AppendLine("             BEGIN TRY")
      _stbComando.AppendLine("                ")
      _stbComando.AppendLine("                SET @No_Parcela = 1")
      ' Round with a third argument of 1 truncates instead of rounding. Each installment is
      ' therefore the receipt divided by the count, cut to cents, and the first installment takes
      ' the remainder so the installments add up exactly to the receipt. For example, 100.00 in 3
      ' installments gives 33.33 for each later installment and 100.00 − 66.66 = 33.34 for the
      ' first. A count of 0 raises a divide error, which is caught below. A NULL count makes the
      ' loop test unknown, so that receipt gets no rows.
      _stbComando.AppendLine("                SET @Vl_DemaisParcelas = Round(@Vl_Recebimento / @Qt_Parcelas,2,1)")
      _stbComando.AppendLine("                SET @Vl_PrimeiraParcela = @Vl_Recebimento - (@Vl_DemaisParcelas * (@Qt_Parcelas - 1))")
      _stbComando.AppendLine("                ")
      _stbComando.AppendLine("                WHILE @No_Parcela <= @Qt_Parcelas")
      _stbComando.AppendLine("                BEGIN")
      _stbComando.AppendLine("                    ")
      _stbComando.AppendLine("                    --Se for a primeira parcela")
      ' The two INSERT branches differ only in the amount: installment 1 stores
      ' @Vl_PrimeiraParcela and every later installment stores @Vl_DemaisParcelas.
      _stbComando.AppendLine("                    If @No_Parcela = 1")
      _stbComando.AppendLine("                    BEGIN")
      _stbComando.AppendLine("                       INSERT INTO VendaCartao")
      _stbComando.AppendLine("                                  (No_Recebimento")
      _stbComando.AppendLine("                                  ,Cd_PessoaUsuaria")
      _stbComando.AppendLine("                                  ,Cd_BandeiraCartao")
      _stbComando.AppendLine("                                  ,Cd_VendaCartao")
      _stbComando.AppendLine("                                  ,Dt_Vencimento")
      _stbComando.AppendLine("                                  ,Dt_Fechamento")
      _stbComando.AppendLine("                                  ,Ic_Fechada")
      _stbComando.AppendLine("                                  ,Vl_VendaCartao")
      _stbComando.AppendLine("                                  ,No_Parcela)")
      _stbComando.AppendLine("                            VALUES")
      _stbComando.AppendLine("                                  (@No_Recebimento")
      _stbComando.AppendLine("                                  ,@Cd_PessoaUsuaria")
      _stbComando.AppendLine("                                  ,@Cd_BandeiraCartao")
      ' Cd_VendaCartao is read from the sequencer at the moment of each insert. It stays unique
      ' only because the sequencer was realigned before the loop and is recomputed after each
      ' insert.
      _stbComando.AppendLine("                                  ,(SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'Cd_VendaCartao')")
      _stbComando.AppendLine("                                  ,@Dt_Vencimento")
      _stbComando.AppendLine("                                  ,@Dt_Fechamento")
      _stbComando.AppendLine("                                  ,@Ic_Fechada")
      _stbComando.AppendLine("                                  ,@Vl_PrimeiraParcela")
      _stbComando.AppendLine("                                  ,@No_Parcela)")
      _stbComando.AppendLine("                    END")
      _stbComando.AppendLine("                    Else")
      _stbComando.AppendLine("                    BEGIN")
      _stbComando.AppendLine("                       INSERT INTO VendaCartao")
      _stbComando.AppendLine("                                  (No_Recebimento")
      _stbComando.AppendLine("                                  ,Cd_PessoaUsuaria")
      _stbComando.AppendLine("                                  ,Cd_BandeiraCartao")
      _stbComando.AppendLine("                                  ,Cd_VendaCartao")
      _stbComando.AppendLine("                                  ,Dt_Vencimento")
      _stbComando.AppendLine("                                  ,Dt_Fechamento")
      _stbComando.AppendLine("                                  ,Ic_Fechada")
      _stbComando.AppendLine("                                  ,Vl_VendaCartao")
      _stbComando.AppendLine("                                  ,No_Parcela)")
      _stbComando.AppendLine("                            VALUES")
      _stbComando.AppendLine("                                  (@No_Recebimento")
      _stbComando.AppendLine("                                  ,@Cd_PessoaUsuaria")
      _stbComando.AppendLine("                                  ,@Cd_BandeiraCartao")
      _stbComando.AppendLine("                                  ,(SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'Cd_VendaCartao')")
      _stbComando.AppendLine("                                  ,@Dt_Vencimento")
      _stbComando.AppendLine("                                  ,@Dt_Fechamento")
      _stbComando.AppendLine("                                  ,@Ic_Fechada")
      _stbComando.AppendLine("                                  ,@Vl_DemaisParcelas")
      _stbComando.AppendLine("                                  ,@No_Parcela)")
      _stbComando.AppendLine("                    END")
      _stbComando.AppendLine("                    ")
      _stbComando.AppendLine("                    --Incrementa o sequenciador")
      ' After each insert, the sequencer is recomputed from the table rather than incremented, so
      ' it always equals the highest Cd_VendaCartao plus one; for example, after inserting 43 it
      ' becomes 44. IsNull makes it 1 when VendaCartao is empty.
      _stbComando.AppendLine("                    Update   SequenciadorGeral")
      _stbComando.AppendLine("                    SET      No_Sequencial = (SELECT IsNull(MAX(Cd_VendaCartao),0) + 1 FROM VendaCartao)")
      _stbComando.AppendLine("                    WHERE    Nm_Atributo = 'Cd_VendaCartao'")
      _stbComando.AppendLine("                    ")
      _stbComando.AppendLine("                    --Incrementa a vária que conta as parcelas")
      _stbComando.AppendLine("                    SET @No_Parcela = @No_Parcela + 1")
      ' Each later installment falls due and closes 30 calendar days after the one before it. With
      ' 3 installments starting on day D, the dates are D, D+30 and D+60.
      _stbComando.AppendLine("                    SET @Dt_Vencimento = DATEADD(Day,30,@Dt_Vencimento)")
      _stbComando.AppendLine("                    SET @Dt_Fechamento = DATEADD(Day,30,@Dt_Fechamento)")
      _stbComando.AppendLine("                END")
      _stbComando.AppendLine("             END TRY")
      _stbComando.AppendLine("             BEGIN CATCH")
      ' An error in any installment aborts every receipt, not only the current one, because ERROS
      ' rolls back the single shared transaction.
      _stbComando.AppendLine("                 SET @Ds_Erro = 'Erro na geração da venda cartão (' + ERROR_MESSAGE() + ')'")
      _stbComando.AppendLine("                 GOTO Erros")
      _stbComando.AppendLine("             END CATCH")
      ' The next fetch overwrites every loop variable, the dates included, so the 30-day shifts
      ' made for one receipt do not carry over to the next.
      _stbComando.AppendLine("          FETCH NEXT FROM DbCursorRecebimentoSemVendaCartao INTO @No_Recebimento, @Cd_BandeiraCartao, @Dt_Vencimento, @Dt_Fechamento, @Ic_Fechada, @Vl_Recebimento, @Qt_Parcelas")
      _stbComando.AppendLine("       END      ")
      _stbComando.AppendLine("    ")
      _stbComando.AppendLine("    COMMIT TRANSACTION")
      _stbComando.AppendLine("    SET @Ds_Erro = ''")
      _stbComando.AppendLine("    SET @No_Retorno = 0")
      ' The success path jumps over ERROS, so the rollback and @No_Retorno = 1 run only when a
      ' CATCH block issued GOTO Erros.
      _stbComando.AppendLine(" GOTO FIM")
      _stbComando.AppendLine(" ")
      _stbComando.AppendLine(" ERROS:")
      ' ROLLBACK undoes every insert and sequencer update made inside the transaction. @Ds_Erro
      ' keeps the text the CATCH block set.
      _stbComando.AppendLine("    ROLLBACK")
      _stbComando.AppendLine("    SET @No_Retorno = 1")
      _stbComando.AppendLine("    ")
      _stbComando.AppendLine(" FIM:")
      _stbComando.AppendLine("    --Fecha o cursor")
      ' Both paths reach FIM. CLOSE and DEALLOCATE each sit in a TRY with an empty CATCH, so a
      ' cursor that was never declared or opened, because the first TRY failed, raises no further
      ' error after the output parameters have been set.
      _stbComando.AppendLine("    BEGIN TRY")
      _stbComando.AppendLine("        CLOSE DbCursorRecebimentoSemVendaCartao ")
      _stbComando.AppendLine("    END TRY")
      _stbComando.AppendLine("    BEGIN CATCH")
      _stbComando.AppendLine("        --Se der errado, não tem tratamento do erro")
      _stbComando.AppendLine("    END CATCH")
      _stbComando.AppendLine("    ")
      _stbComando.AppendLine("    --Desaloca o cursor")
      _stbComando.AppendLine("    BEGIN TRY")
      _stbComando.AppendLine("        DEALLOCATE DbCursorRecebimentoSemVendaCartao")
      _stbComando.AppendLine("    END TRY")
      _stbComando.AppendLine("    BEGIN CATCH")
      _stbComando.AppendLine("        --Se der errado, não tem tratamento do erro")
      _stbComando.AppendLine("    END CATCH")
      _stbComando.AppendLine("    ")
      _stbComando.AppendLine("END")
      _stbComando.AppendLine("")

      Return _stbComando.ToString

   End Function

   ''' <summary>
   ''' Returns the script that creates TriggerRecebimento_Integracao. After each insert or update on
   ''' Recebimento, the trigger records the affected receipts flagged with Ic_Suprimento in
   ''' Integracao and LogIntegracao, numbers them from the Id_Integracao sequencer, and then
   ''' advances that sequencer.
   ''' </summary>
   Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte6Sql() As String
      Dim _stbComando As New System.Text.StringBuilder

      _stbComando.AppendLine("CREATE TRIGGER TriggerRecebimento_Integracao")
      _stbComando.AppendLine("   ON   Recebimento")
      _stbComando.AppendLine("   AFTER UPDATE,INSERT")
      _stbComando.AppendLine("AS")
      _stbComando.AppendLine("   DECLARE @QtLinhas int")
      _stbComando.AppendLine("   BEGIN")
      ' If ParametroIntegracao has no rows, the trigger returns before it reads inserted, so
      ' nothing is queued.
      _stbComando.AppendLine("      If IsNull((SELECT Count(*) FROM ParametroIntegracao),0) = 0 ")
      _stbComando.AppendLine("         BEGIN")
      _stbComando.AppendLine("            Return")
      _stbComando.AppendLine("         END")
      _stbComando.AppendLine("         ")
      ' @QtLinhas counts the rows in inserted whose Ic_Suprimento is 1, with NULL treated as 0.
      ' This count is the amount later added to the Id_Integracao sequencer.
      _stbComando.AppendLine("         SET @QtLinhas = (SELECT COUNT(*) FROM inserted Where IsNull(inserted.Ic_Suprimento,0) = 1)")
      _stbComando.AppendLine("         ")
      _stbComando.AppendLine("         INSERT INTO Integracao")
      ' Each id is the current sequencer value plus a row number ordered by company and receipt
      ' number; with sequencer 50 and two qualifying rows, the ids are 51 and 52. The key joins
      ' company and receipt with a semicolon, as in '3;1205'. The INSERT has no column list, so
      ' the column order of Integracao must match these five values.
      _stbComando.AppendLine("         SELECT  (SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'Id_Integracao') + Row_number() over(Order by Cd_PessoaUsuaria,No_Recebimento) As Id_Integracao,")
      _stbComando.AppendLine("                 'A' As Ds_Evento, ")
      _stbComando.AppendLine("                 'Recebimento' As Nm_Tabela,")
      _stbComando.AppendLine("                 CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.No_Recebimento) As Ds_Chave,")
      _stbComando.AppendLine("                 GETDATE() As Dt_ExclusaoRegistro")
      _stbComando.AppendLine("         FROM    Inserted")
      ' A row is written only when the session login differs from the one named here and the first
      ' Parametro row has Ic_UtilizaSinconizacaoDoBancoDeDados set to a nonzero value. A key that
      ' already exists in Integracao or LogIntegracao with event 'A' and table 'Recebimento' is
      ' skipped, so repeated updates to one receipt queue it only once.
      _stbComando.AppendLine("         WHERE   (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
      _stbComando.AppendLine("                 And NOT EXISTS(SELECT B.* FROM Integracao As B WHERE B.Ds_Evento = 'A' And B.Nm_Tabela = 'Recebimento' And B.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.No_Recebimento))                ")
      _stbComando.AppendLine("                 And NOT EXISTS(SELECT C.* FROM LogIntegracao As C WHERE C.Ds_Evento = 'A' And C.Nm_Tabela = 'Recebimento' And C.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.No_Recebimento))                 ")
      _stbComando.AppendLine("                 And IsNull(inserted.Ic_Suprimento,0) = 1 ")
      _stbComando.AppendLine("         ")
      ' The LogIntegracao insert comes second because the Integracao insert above checks
      ' LogIntegracao for the key. If the log were written first, the Integracao insert would find
      ' the key there and skip it. This insert checks only LogIntegracao and uses the same
      ' numbering expression.
      _stbComando.AppendLine("         INSERT INTO LogIntegracao")
      _stbComando.AppendLine("         SELECT  Distinct")
      _stbComando.AppendLine("                 (SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'Id_Integracao') + Row_number() over(Order by Cd_PessoaUsuaria,No_Recebimento) As Id_Integracao,")
      _stbComando.AppendLine("                 'A' As Ds_Evento, ")
      _stbComando.AppendLine("                 'Recebimento' As Nm_Tabela,")
      _stbComando.AppendLine("                 CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.No_Recebimento) As Ds_Chave,")
      _stbComando.AppendLine("                 GETDATE() As Dt_ExclusaoRegistro")
      _stbComando.AppendLine("         FROM    Inserted")
      _stbComando.AppendLine("         WHERE   (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
      _stbComando.AppendLine("                  And NOT EXISTS(SELECT C.* FROM LogIntegracao As C WHERE C.Ds_Evento = 'A' And C.Nm_Tabela = 'Recebimento' And C.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.No_Recebimento))                 ")
      _stbComando.AppendLine("                  And IsNull(inserted.Ic_Suprimento,0) = 1 ")
      _stbComando.AppendLine("         ")
      _stbComando.AppendLine("         --Incrementa o campo Id_Integracao na tabela SequenciadorGeral          ")
      ' The sequencer advances by @QtLinhas under the same login and parameter conditions as the
      ' inserts, so it stays as it was whenever those conditions block them. For example, 50 + 2 =
      ' 52, the last id handed out above.
      _stbComando.AppendLine("         UPDATE  SequenciadorGeral")
      _stbComando.AppendLine("         SET     No_Sequencial = No_Sequencial + @QtLinhas")
      _stbComando.AppendLine("         WHERE   Nm_Atributo = 'Id_Integracao'")
      _stbComando.AppendLine("                 And (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
      _stbComando.AppendLine("      END")
      _stbComando.AppendLine("")
      _stbComando.AppendLine("")
      _stbComando.AppendLine("ALTER TABLE Recebimento ENABLE TRIGGER TriggerRecebimento_Integracao")
      _stbComando.AppendLine("")
      _stbComando.AppendLine("")

      Return _stbComando.ToString

   End Function

   ''' <summary>
   ''' Returns the script that drops UsuarioAdministradoraterminal and creates UsuarioCliente. Each
   ''' row of the new table belongs to one client of a company and holds an e-mail, an access level,
   ''' a password column and a flag for changing the password at the next access.
   ''' </summary>
   Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte7Sql() As String
      Dim _stbComando As New System.Text.StringBuilder

      _stbComando.AppendLine("DROP TABLE UsuarioAdministradoraterminal")
      _stbComando.AppendLine("")
      _stbComando.AppendLine("CREATE TABLE UsuarioCliente(")
      _stbComando.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
      _stbComando.AppendLine("	Cd_Cliente           int  NOT NULL ,")
      _stbComando.AppendLine("	Ds_Email             varchar(60)  NOT NULL ,")
      _stbComando.AppendLine("	No_NivelAcesso       integer  NULL ,")
      _stbComando.AppendLine("	Ds_CriptoSenha       varchar(32)  NOT NULL ,")
      _stbComando.AppendLine("	Ic_AlterarSenhaProximoAcesso bit  NULL ,")
      ' The primary key is company, client and e-mail. One client can therefore have several users
      ' with different e-mails, and the same e-mail can appear under another client. E-mail is
      ' limited to 60 characters and the password column to 32, and both are required.
      _stbComando.AppendLine("	 PRIMARY KEY  CLUSTERED (Cd_PessoaUsuaria ASC,Cd_Cliente ASC,Ds_Email ASC))")
      _stbComando.AppendLine("")
      _stbComando.AppendLine("CREATE NONCLUSTERED INDEX XIF1UsuarioCliente ON UsuarioCliente( ")
      _stbComando.AppendLine("	Cd_PessoaUsuaria      ASC,")
      _stbComando.AppendLine("	Cd_Cliente            ASC)")
      _stbComando.AppendLine("")
      ' The foreign key on the company and client pair uses NO ACTION. Every user row must point
      ' to an existing Cliente, and a client that still has users cannot be deleted or have its
      ' key changed until those UsuarioCliente rows are removed.
      _stbComando.AppendLine("ALTER TABLE UsuarioCliente")
      _stbComando.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_Cliente) REFERENCES Cliente(Cd_PessoaUsuaria,Cd_Cliente)")
      _stbComando.AppendLine("		ON DELETE NO ACTION")
      _stbComando.AppendLine("		ON UPDATE NO ACTION")

      Return _stbComando.ToString

   End Function

   ''' <summary>
   ''' Returns the script that creates the view vConsumoCombustivel. The view has one row per
   ''' document and product, with quantity, total and, for pump-sold products, odometer data. Its
   ''' columns carry bracketed display names that contain spaces.
   ''' </summary>
   Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1460Parte2Sql() As String
      Dim _stbComando As New System.Text.StringBuilder

      _stbComando.AppendLine("CREATE View [vConsumoCombustivel]")
      _stbComando.AppendLine("As ")
      ' The first half reads fiscal coupons and sets [Nota Fiscal] to NULL. The second half reads
      ' notes and sets [Cupom Fiscal] to NULL, so each row shows which kind of document it came
      ' from.
      _stbComando.AppendLine("SELECT   CupomFiscal.Cd_PessoaUsuaria As [Cod Empresa],")
      _stbComando.AppendLine("         CupomFiscal.Cd_Cliente As [Cod Cliente],")
      _stbComando.AppendLine("         Pessoa.Nm_Pessoa As [Cliente],")
      _stbComando.AppendLine("	     CupomFiscal.Cd_Veiculo As [Placa],")
      _stbComando.AppendLine("	     CupomFiscal.Dt_Emissao As [Emissao],")
      _stbComando.AppendLine("	     CupomFiscal.No_CupomFiscal As [Cupom Fiscal],")
      _stbComando.AppendLine("	     NULL As [Nota Fiscal] ,")
      _stbComando.AppendLine("		 CupomFiscal.Cd_ContaAReceber As [Numero Fatura],")
      _stbComando.AppendLine("	     Produto.Nm_Produto As [Produto],")
      _stbComando.AppendLine("	     Sum(ItemCupomFiscal.Qt_Unidade) As [Quantidade],")
      ' Each item's quantity times unit price is rounded to cents and reduced by its final-coupon
      ' adjustment, with NULL treated as 0, and the results are summed. For example, 10.5 × 5.799
      ' = 60.8895, which rounds to 60.89, and an adjustment of 0.89 leaves 60.00.
      _stbComando.AppendLine("	     Sum(Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda,2) - IsNull(ItemCupomFiscal.Vl_TotalAltFinalCupom,0)) As [Total],")
      ' The km and consumption columns are filled only for products whose Fl_VendBomba is nonzero,
      ' and are NULL otherwise. Km Rodado also needs the current reading to be at least the
      ' previous one: 1000 then 1350 gives 350, while 1350 then 900 gives NULL, and so does a NULL
      ' in either reading.
      _stbComando.AppendLine("	     Case When IsNull(Produto.Fl_VendBomba,0) <> 0 Then CupomFiscal.No_KmAnterior")
      _stbComando.AppendLine("	          Else NULL")
      _stbComando.AppendLine("	     End As [Km Anterior],")
      _stbComando.AppendLine("	     Case When IsNull(Produto.Fl_VendBomba,0) <> 0 Then CupomFiscal.No_Km")
      _stbComando.AppendLine("	          Else NULL")
      _stbComando.AppendLine("	     End As [Km Atual],")
      _stbComando.AppendLine("	     Case When IsNull(Produto.Fl_VendBomba,0) <> 0 And CupomFiscal.No_Km >= CupomFiscal.No_KmAnterior Then CupomFiscal.No_Km - CupomFiscal.No_KmAnterior")
      _stbComando.AppendLine("	          Else NULL")
      _stbComando.AppendLine("	     End As [Km Rodado],")
      _stbComando.AppendLine("	     Case When IsNull(Produto.Fl_VendBomba,0) <> 0 Then CupomFiscal.Qt_MediaKmPorLitro")
      _stbComando.AppendLine("	          Else NULL")
      _stbComando.AppendLine("	     End As [Consumo km]")
      _stbComando.AppendLine("FROM     CupomFiscal")
      ' The client name comes from Pessoa, matched on Cd_Pessoa = Cd_Cliente. Because the joins
      ' are INNER, a coupon with no matching person, items or product leaves no row.
      _stbComando.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = CupomFiscal.Cd_Cliente")
      _stbComando.AppendLine("	     INNER JOIN ItemCupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
      _stbComando.AppendLine("	                And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
      _stbComando.AppendLine("		  		    And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
      _stbComando.AppendLine("		  		    And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
      _stbComando.AppendLine("	     INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
      _stbComando.AppendLine("	                And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
      ' Coupons and items flagged Ic_Excluido are left out, and a NULL flag counts as not deleted.
      _stbComando.AppendLine("WHERE    IsNull(CupomFiscal.Ic_Excluido,0) = 0")
      _stbComando.AppendLine("	     And IsNull(ItemCupomFiscal.Ic_Excluido,0) = 0")
      ' Grouping by document, product and the odometer columns merges several items of the same
      ' product on one coupon into a single row with summed quantity and total.
      _stbComando.AppendLine("GROUP BY CupomFiscal.Cd_PessoaUsuaria,")
      _stbComando.AppendLine("         CupomFiscal.Cd_Cliente,")
      _stbComando.AppendLine("         Pessoa.Nm_Pessoa,")
      _stbComando.AppendLine("	     CupomFiscal.Cd_Veiculo,")
      _stbComando.AppendLine("	     CupomFiscal.Dt_Emissao,")
      _stbComando.AppendLine("	     CupomFiscal.No_CupomFiscal,")
      _stbComando.AppendLine("		 CupomFiscal.Cd_ContaAReceber,")
      _stbComando.AppendLine("	     Produto.Nm_Produto,")
      _stbComando.AppendLine("		 Produto.Fl_VendBomba,")
      _stbComando.AppendLine("	     CupomFiscal.No_KmAnterior,")
      _stbComando.AppendLine("	     CupomFiscal.No_Km,")
      _stbComando.AppendLine("	     CupomFiscal.Qt_MediaKmPorLitro")
      ' UNION, unlike UNION ALL, drops rows that are identical in every column, both within each
      ' half and across the two halves.
      _stbComando.AppendLine("UNION")
      _stbComando.AppendLine("")
      _stbComando.AppendLine("SELECT   NotaSaida.Cd_PessoaUsuaria As [Cod Empresa],")
      _stbComando.AppendLine("         NotaSaida.Cd_Pessoa As [Cod Cliente],")
      _stbComando.AppendLine("         Pessoa.Nm_Pessoa As [Cliente],")
      _stbComando.AppendLine("	     NotaSaida.Cd_Veiculo As [Placa],")
      _stbComando.AppendLine("	     NotaSaida.Dt_Emissao As [Emissao],")
      _stbComando.AppendLine("	     NULL As [Cupom Fiscal],")
      _stbComando.AppendLine("	     NotaSaida.No_Nota As [Nota Fiscal],")
      _stbComando.AppendLine("		 NotaSaida.Cd_ContaAReceber As [Numero Fatura],")
      _stbComando.AppendLine("	     Produto.Nm_Produto As [Produto],")
      _stbComando.AppendLine("	     Sum(ItemNotaSaida.Qt_Unidade) As [Quantidade],")
      ' Note totals only round each item to cents and sum them; no adjustment is subtracted,
      ' unlike in the coupon half.
      _stbComando.AppendLine("	     Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)) As [Total],")
      _stbComando.AppendLine("	     Case When IsNull(Produto.Fl_VendBomba,0) <> 0 Then NotaSaida.No_KmAnterior")
      _stbComando.AppendLine("	          Else NULL")
      _stbComando.AppendLine("	     End As [Km Anterior],")
      _stbComando.AppendLine("	     Case When IsNull(Produto.Fl_VendBomba,0) <> 0 Then NotaSaida.No_Km")
      _stbComando.AppendLine("	          Else NULL")
      _stbComando.AppendLine("	     End As [Km Atual],")
      _stbComando.AppendLine("	     Case When IsNull(Produto.Fl_VendBomba,0) <> 0 And NotaSaida.No_Km >= NotaSaida.No_KmAnterior Then NotaSaida.No_Km - NotaSaida.No_KmAnterior")
      _stbComando.AppendLine("	          Else NULL")
      _stbComando.AppendLine("	     End As [Km Rodado],")
      _stbComando.AppendLine("	     Case When IsNull(Produto.Fl_VendBomba,0) <> 0 Then NotaSaida.Qt_MediaKmPorLitro")
      _stbComando.AppendLine("	          Else NULL")
      _stbComando.AppendLine("	     End As [Consumo km]")
      _stbComando.AppendLine("FROM     NotaSaida")
      _stbComando.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = NotaSaida.Cd_Pessoa")
      _stbComando.AppendLine("	     INNER JOIN ItemNotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria ")
      _stbComando.AppendLine("		            And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
      _stbComando.AppendLine("                    And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
      _stbComando.AppendLine("	     INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
      _stbComando.AppendLine("	                And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
      ' The note half keeps only the listed NFe status codes and a single Cd_TipoNF value, so
      ' notes of any other type never appear in the view.
      _stbComando.AppendLine("WHERE    NotaSaida.No_StatusNFe IN (0,1,4)")
      _stbComando.AppendLine("         And NotaSaida.Cd_TipoNF = 104")
      _stbComando.AppendLine("GROUP BY NotaSaida.Cd_PessoaUsuaria,")
      _stbComando.AppendLine("         NotaSaida.Cd_Pessoa,")
      _stbComando.AppendLine("         Pessoa.Nm_Pessoa,")
      _stbComando.AppendLine("	     NotaSaida.Cd_Veiculo,")
      _stbComando.AppendLine("	     NotaSaida.Dt_Emissao,")
      _stbComando.AppendLine("	     NotaSaida.No_Nota,")
      _stbComando.AppendLine("		 NotaSaida.Cd_ContaAReceber,")
      _stbComando.AppendLine("	     Produto.Nm_Produto,")
      _stbComando.AppendLine("		 Produto.Fl_VendBomba,	    ")
      _stbComando.AppendLine("	     No_KmAnterior,")
      _stbComando.AppendLine("	     No_Km,")
      _stbComando.AppendLine("	     Qt_KmRodado,")
      _stbComando.AppendLine("	     Qt_MediaKmPorLitro")

      Return _stbComando.ToString

   End Function

End Class
