' Builds the text of T-SQL upgrade scripts as strings, with one Shared function per upgrade step.
' Each function fills its own StringBuilder line by line and returns the text, so the functions
' share no state and run nothing themselves; the caller executes the string. The scripts correct
' TEF card transactions through a stored procedure, extend the CTe, ConPag and MDFe data, and seed
' a sequencer row plus a Parametro column. Order matters across the 1602 parts: Parte1 creates
' ProdutoTransportador, and Parte2 adds a foreign key to it, so Parte1 must run first.
Imports System.Text

Partial Friend Class ParametroDALSQL

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1599Parte3SQL() As String
        Dim SQL As New StringBuilder

        ' These SQL comment lines come before ALTER PROCEDURE in the same string, which SQL Server
        ' accepts because comments don't count as the batch's first statement.
        SQL.AppendLine("--============================================================")
        SQL.AppendLine("-- Author:        Paulo Mendes")
        SQL.AppendLine("-- Create date:   14/09/2020")
        SQL.AppendLine("-- Description:   Corrigir a transação TEF de POS-SITEF")
        SQL.AppendLine("--                com base no ExtratoTEF")
        SQL.AppendLine("-- ============================================================")
        SQL.AppendLine("ALTER PROCEDURE TransacaoTEF_DeNFCe_DePOSSITEF_AjustarAPartirDeExtratoTEF")
        SQL.AppendLine("   @Cd_PessoaUsuaria As Integer,")
        SQL.AppendLine("   @No_Retorno as integer OUTPUT,")
        SQL.AppendLine("   @Ds_Erro as Varchar(300) OUTPUT")
        SQL.AppendLine("AS")
        SQL.AppendLine("BEGIN")
        ' The transaction opens before the first TRY block, and both exits close it: COMMIT on the
        ' success path and ROLLBACK at the ERROS label. Steps 1 and 2 therefore succeed or fail
        ' together.
        SQL.AppendLine("   BEGIN TRAN")
        SQL.AppendLine("")
        SQL.AppendLine("   DECLARE @No_TransacaoTEF  As Integer")
        SQL.AppendLine("   DECLARE @Cd_Abastecimento As Integer")
        SQL.AppendLine("   DECLARE @No_Recebimento   As Integer")
        SQL.AppendLine("   DECLARE @Cd_Caixa         As Integer")
        SQL.AppendLine("   DECLARE @Cd_TipoNF        As tinyint")
        SQL.AppendLine("   DECLARE @No_Nota          As Integer")
        SQL.AppendLine("   DECLARE @Dt_Emissao       As Date")
        SQL.AppendLine("   DECLARE @Cd_ExtratoTef    As Integer")
        SQL.AppendLine("")
        SQL.AppendLine("   --1) Identificar quais transações estão com problema")
        SQL.AppendLine("   BEGIN TRY")
        ' The cursor selects POS-SITEF transactions whose No_Transacao is null or 0. Each one is
        ' matched to an extract row on user, fiscal document number equal to Cd_Abastecimento, and
        ' equal value. An abastecimento with several ItemNotaSaida rows, or several matching
        ' extract rows, yields one cursor row per combination.
        SQL.AppendLine("      DECLARE Db_Cursor01 CURSOR FOR")
        SQL.AppendLine("              SELECT  TransacaoTEF.No_TransacaoTEF,")
        SQL.AppendLine("                      Abastecimento.Cd_Abastecimento,")
        ' A missing receipt becomes 0 here, and the check at step 1.1 treats 0 as meaning the
        ' abastecimento still needs a receipt.
        SQL.AppendLine("                      IsNull(Abastecimento.No_Recebimento,0) As No_Recebimento,")
        SQL.AppendLine("                      Abastecimento.Cd_Caixa,")
        SQL.AppendLine("                      ItemNotaSaida.Cd_TipoNF,")
        SQL.AppendLine("                      ItemNotaSaida.No_Nota,")
        SQL.AppendLine("                      Convert(Date,NotaSaida.Dt_Emissao) As Dt_Emissao,")
        SQL.AppendLine("                      ExtratoTEF.Cd_ExtratoTef")
        SQL.AppendLine("              FROM    TransacaoTEF")
        SQL.AppendLine("                      INNER JOIN ExtratoTEF ON ExtratoTEF.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria ")
        SQL.AppendLine("                                 And ExtratoTEF.No_DocumentoFiscal = TransacaoTEF.Cd_Abastecimento")
        SQL.AppendLine("                                 And ExtratoTEF.Vl_Transacao = TransacaoTEF.Vl_Transacao")
        SQL.AppendLine("                      INNER JOIN Abastecimento ON Abastecimento.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
        SQL.AppendLine("                                 And Abastecimento.Cd_Abastecimento = TransacaoTEF.Cd_Abastecimento")
        SQL.AppendLine("                      INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                 And ItemNotaSaida.Cd_Abastecimento = Abastecimento.Cd_Abastecimento")
        SQL.AppendLine("                      INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                                 And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        SQL.AppendLine("                                 And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        SQL.AppendLine("              WHERE   TransacaoTEF.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("                      And TransacaoTEF.No_OrigemTransacao = 4 -- POS-SITEF")
        SQL.AppendLine("                      And IsNull(TransacaoTEF.No_Transacao,0) = 0 -- Sem informação nesse campo é indicativo que está com problema")
        SQL.AppendLine("                      And ExtratoTEF.Ic_Duplicado = 0")
        SQL.AppendLine("                      And ExtratoTEF.Ds_EstadoTransacao IN ('Efetuada Local', 'Efetuada PDV')")
        SQL.AppendLine("                      And NotaSaida.No_StatusNFe IN (0,1,4)")
        SQL.AppendLine("              OPEN Db_Cursor01")
        SQL.AppendLine("")
        ' This priming fetch and the fetch at the end of the loop body feed @@FETCH_STATUS. The
        ' second fetch must stay the last statement in the loop, or the loop never advances.
        SQL.AppendLine("      FETCH NEXT FROM Db_Cursor01 INTO @No_TransacaoTEF, @Cd_Abastecimento, @No_Recebimento, @Cd_Caixa, @Cd_TipoNF, @No_Nota, @Dt_Emissao,@Cd_ExtratoTef")
        SQL.AppendLine("      WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS")
        SQL.AppendLine("         BEGIN")
        SQL.AppendLine("          --1.1) Insere o Recebimento")
        ' A receipt is created only when the abastecimento had none. Otherwise the existing
        ' @No_Recebimento passes straight to step 1.2.
        SQL.AppendLine("         If @No_Recebimento = 0")
        SQL.AppendLine("            BEGIN")
        SQL.AppendLine("               --1.1.1) Obtem o próximo No_Recebimento")
        ' The number is built by text concatenation and then implicitly converted to the integer
        ' variable. For example, No_Sequencial 57 and No_BD 3 give '573', which becomes 573. The
        ' value read is the pre-increment sequence, and the UPDATE that follows advances it.
        SQL.AppendLine("              SET @No_Recebimento = (SELECT Convert(Varchar,No_Sequencial) + Convert(Varchar,Parametro.No_BD) FROM SequenciadorGeral,Parametro WHERE Nm_Atributo = 'No_Recebimento')")
        SQL.AppendLine("")
        SQL.AppendLine("              --1.1.2) Atualiza sequenciador geral")
        ' The read and the increment run inside the procedure's transaction, so a rollback also
        ' undoes the sequencer advance.
        SQL.AppendLine("              UPDATE SequenciadorGeral ")
        SQL.AppendLine("              SET    No_Sequencial = No_Sequencial + 1")
        SQL.AppendLine("              WHERE  Nm_Atributo = 'No_Recebimento'")
        SQL.AppendLine("")
        SQL.AppendLine("              --1.1.3) Insere o recebimento")
        ' This inserts one receipt built from the TEF transaction row. The date is the transaction
        ' date without its time, and the full transaction value goes to both the received and the
        ' amortized amounts, with interest and late fees at 0. The cash register comes from the
        ' cursor's Abastecimento row.
        SQL.AppendLine("              INSERT INTO Recebimento(Cd_PessoaUsuaria,No_Recebimento,Tp_DocDebito,Cd_TipoRecebimento,Cd_BancoRec,Cd_AgenciaRec,Tp_Operacao,")
        SQL.AppendLine("                                      Cd_Tipo0,Cd_Tipo1,Dt_Recebimento,Vl_Recebimento,Qt_DiasAtraso,Vl_Amortizacao,Vl_JurosRec,Tx_MoraRec,")
        SQL.AppendLine("                                      Dt_Lancamento,Cd_Caixa,No_Sangria,Ic_Suprimento,Ic_AjusteTipoRecebimento,Ic_Recebido,Ic_Depositado,Ic_Sincronizado)")
        SQL.AppendLine("              SELECT Cd_PessoaUsuaria")
        SQL.AppendLine("                    ,@No_Recebimento As No_Recebimento")
        SQL.AppendLine("                    ,20 As Tp_DocDebito")
        SQL.AppendLine("                    ,197 As Cd_TipoRecebimento")
        SQL.AppendLine("                    ,0 As Cd_BancoRec")
        SQL.AppendLine("                    ,0 As Cd_AgenciaRec")
        SQL.AppendLine("                    ,0 As Tp_Operacao")
        SQL.AppendLine("                    ,0 As Cd_Tipo0")
        SQL.AppendLine("                    ,0 AS Cd_Tipo1")
        SQL.AppendLine("                    ,Convert(Date,Dt_Transacao) As Dt_Recebimento")
        SQL.AppendLine("                    ,Vl_Transacao As Vl_Recebimento")
        SQL.AppendLine("                    ,0 As Qt_DiasAtraso")
        SQL.AppendLine("                    ,Vl_Transacao As Vl_Amortizacao")
        SQL.AppendLine("                    ,0 As Vl_JurosRec")
        SQL.AppendLine("                    ,0 As Tx_MoraRec")
        SQL.AppendLine("                    ,GetDate() As Dt_Lancamento")
        SQL.AppendLine("                    ,@Cd_Caixa As Cd_Caixa")
        SQL.AppendLine("                    ,0 As No_Sangria")
        SQL.AppendLine("                    ,0 As Ic_Suprimento")
        SQL.AppendLine("                    ,0 As Ic_AjusteTipoRecebimento")
        SQL.AppendLine("                    ,0 As Ic_Recebido")
        SQL.AppendLine("                    ,0 As Ic_Depositado")
        SQL.AppendLine("                    ,0 As Ic_Sincronizado")
        SQL.AppendLine("              FROM   TransacaoTEF")
        SQL.AppendLine("              WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("                     And No_TransacaoTEF = @No_TransacaoTEF")
        SQL.AppendLine("")
        SQL.AppendLine("              --1.1.4) Insere o recebimento NotaSaida")
        ' This links the new receipt to the cursor row's note type and number. Selecting from
        ' Recebimento by the new number returns exactly the row just inserted.
        SQL.AppendLine("              INSERT INTO RecebimentoNotaSaida(Cd_PessoaUsuaria,Cd_TipoNF,No_Nota,No_Recebimento,Ic_Sincronizado)")
        SQL.AppendLine("              SELECT Cd_PessoaUsuaria,")
        SQL.AppendLine("                     @Cd_TipoNF As Cd_TipoNF,")
        SQL.AppendLine("                     @No_Nota As No_Nota,")
        SQL.AppendLine("                     No_Recebimento,")
        SQL.AppendLine("                     0 As Ic_Sincronizado")
        SQL.AppendLine("              FROM   Recebimento")
        SQL.AppendLine("              WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("                     And No_Recebimento = @No_Recebimento")
        SQL.AppendLine("                  ")
        SQL.AppendLine("            END")
        SQL.AppendLine("         ")
        SQL.AppendLine("         --1.2) Atualiza a transação")
        ' The update is restricted by @Cd_ExtratoTef rather than by @No_TransacaoTEF. Every
        ' TransacaoTEF row that joins to that extract row on document number and value receives
        ' the extract's data and the receipt number.
        SQL.AppendLine("          UPDATE TransacaoTEF")
        ' Two of the extract's network names are mapped to the names stored in TransacaoTEF, and
        ' any other name becomes an empty string.
        SQL.AppendLine("            SET    Nm_Rede = (Case ExtratoTEF.Nm_Rede ")
        SQL.AppendLine("                                   When 'Rede' Then 'Redecard'")
        SQL.AppendLine("                              When 'Cielo' Then 'Visanet'")
        SQL.AppendLine("                              Else ''")
        SQL.AppendLine("                              End),")
        SQL.AppendLine("                   No_OrigemTransacao = 4,")
        ' Once No_Transacao holds a non-zero acquirer number, the row no longer passes the
        ' cursor's IsNull(No_Transacao,0) = 0 filter on later runs.
        SQL.AppendLine("                   No_Transacao = ExtratoTEF.No_TransacaoAdquirente,")
        SQL.AppendLine("                   Ds_Autorizacao = ExtratoTEF.Ds_Autorizacao,")
        SQL.AppendLine("                   Hr_TransacaoHost = ExtratoTEF.Dt_Transacao,")
        SQL.AppendLine("                   Hr_TransacaoLocal = ExtratoTEF.Dt_Transacao,")
        SQL.AppendLine("                   No_TipoParcelamento = 0,")
        SQL.AppendLine("                   Qt_Parcelas = ExtratoTEF.No_Parcela,")
        SQL.AppendLine("                   Dt_Transacao = ExtratoTEF.Dt_Transacao,")
        SQL.AppendLine("                   No_Recebimento = @No_Recebimento,")
        SQL.AppendLine("                   Vl_Transacao = ExtratoTEF.Vl_Transacao,")
        SQL.AppendLine("                   No_TipoTransacao = 1,")
        SQL.AppendLine("                   Nm_Bandeira = ExtratoTEF.Nm_Bandeira,")
        SQL.AppendLine("                   No_Identificacao = 0,")
        ' State 11 is one of the two states that step 2 filters on. Step 2 also requires Nm_Rede =
        ' 'ER', a value the mapping above never writes, so rows changed here are not also changed
        ' by step 2.
        SQL.AppendLine("                   No_AndamentoTransacaoTEF = 11")
        SQL.AppendLine("            FROM   TransacaoTEF")
        SQL.AppendLine("                   INNER JOIN ExtratoTEF ON ExtratoTEF.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria ")
        SQL.AppendLine("                              And ExtratoTEF.No_DocumentoFiscal = TransacaoTEF.Cd_Abastecimento")
        SQL.AppendLine("                              And ExtratoTEF.Vl_Transacao = TransacaoTEF.Vl_Transacao")
        SQL.AppendLine("            WHERE  TransacaoTEF.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("                   And ExtratoTEF.Cd_ExtratoTef = @Cd_ExtratoTef")
        SQL.AppendLine("")
        SQL.AppendLine("         --1.3) Altera o caixa para finalizado")
        ' Only registers with Cd_Situacao above 2 are set to 2. A register already at 2 or lower
        ' is left unchanged, and repeated rows for the same register change nothing further.
        SQL.AppendLine("            UPDATE Caixa")
        SQL.AppendLine("            SET    Cd_Situacao = 2")
        SQL.AppendLine("            WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("                   And Cd_Caixa = @Cd_Caixa")
        SQL.AppendLine("                   And Cd_Situacao > 2")
        SQL.AppendLine("       ")
        SQL.AppendLine("         FETCH NEXT FROM Db_Cursor01 INTO @No_TransacaoTEF, @Cd_Abastecimento, @No_Recebimento, @Cd_Caixa, @Cd_TipoNF, @No_Nota, @Dt_Emissao,@Cd_ExtratoTef")
        SQL.AppendLine("       END")
        SQL.AppendLine("")
        SQL.AppendLine("   END TRY")
        ' Any failure in the cursor loop jumps to ERROS, where the rollback also discards receipts
        ' and sequencer increments made for earlier cursor rows.
        SQL.AppendLine("   BEGIN CATCH")
        SQL.AppendLine("      SET @Ds_Erro = 'Erro ao consulta as transações a ajustar (' + ERROR_MESSAGE() + ')'")
        SQL.AppendLine("      GOTO Erros")
        SQL.AppendLine("   END CATCH")
        SQL.AppendLine("")
        SQL.AppendLine("   --2) Corrigir numero da transação da tabela 'TransacaoTEF' com os valor do extrato, necessário para corrigir um erro do SITEF")
        SQL.AppendLine("   BEGIN TRY")
        ' Step 2 finds transactions whose current No_Transacao equals the extract's
        ' No_TransacaoTefHouse and replaces it with the acquirer's number. Once replaced, the row
        ' no longer joins on that column unless the two numbers are equal, so a later run does not
        ' reapply the change.
        SQL.AppendLine("      UPDATE TransacaoTEF")
        SQL.AppendLine("      SET    TransacaoTEF.No_Transacao = ExtratoTEF.No_TransacaoAdquirente")
        SQL.AppendLine("      FROM   TransacaoTEF")
        SQL.AppendLine("             INNER JOIN ExtratoTEF ON ExtratoTEF.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
        SQL.AppendLine("                        And ExtratoTEF.Ds_Autorizacao = TransacaoTEF.Ds_Autorizacao")
        SQL.AppendLine("                        And ExtratoTEF.Vl_Transacao = TransacaoTEF.Vl_Transacao")
        SQL.AppendLine("                        And ExtratoTEF.No_TransacaoTefHouse = TransacaoTEF.No_Transacao")
        ' Converting both sides to Date drops the time, so a transaction and an extract row with
        ' different times on the same calendar day still match.
        SQL.AppendLine("                        And CONVERT(Date, ExtratoTEF.Dt_Transacao) = CONVERT(Date, TransacaoTEF.Hr_TransacaoLocal)")
        SQL.AppendLine("      WHERE  TransacaoTEF.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        ' Unlike the cursor, this step covers origins 2 and 4.
        SQL.AppendLine("             And TransacaoTEF.No_OrigemTransacao IN(2,4) -- SITEF CONVENCIONAL OU POS-SITEF")
        SQL.AppendLine("             And TransacaoTEF.No_AndamentoTransacaoTEF IN (11, 12)")
        SQL.AppendLine("             And TransacaoTEF.Nm_Rede = 'ER'")
        SQL.AppendLine("             And TransacaoTEF.Nm_Bandeira = 'CARDSE'")
        SQL.AppendLine("             And ExtratoTEF.Ds_EstadoTransacao = 'Efetuada PDV'")
        SQL.AppendLine("   END TRY")
        SQL.AppendLine("   BEGIN CATCH")
        SQL.AppendLine("      SET @Ds_Erro = 'Erro ao consulta as transações a ajustar (' + ERROR_MESSAGE() + ')'")
        SQL.AppendLine("      GOTO Erros")
        SQL.AppendLine("   END CATCH")
        SQL.AppendLine("")
        ' Output values are set only after a successful commit. GOTO FIM then skips the ERROS
        ' block so the rollback does not run.
        SQL.AppendLine("   COMMIT")
        SQL.AppendLine("   SET @Ds_Erro = ''")
        SQL.AppendLine("   SET @No_Retorno = 0")
        SQL.AppendLine("   GOTO FIM")
        SQL.AppendLine("ERROS:")
        SQL.AppendLine("   ROLLBACK")
        SQL.AppendLine("   SET @No_Retorno = 1")
        SQL.AppendLine("")
        SQL.AppendLine("FIM:")
        ' Both the success and error paths reach the cleanup. Each cursor statement sits in its
        ' own TRY with an empty CATCH, because after an early failure the cursor may be unopened
        ' or undeclared, and that error is dropped rather than overwriting the result.
        SQL.AppendLine("   BEGIN TRY")
        SQL.AppendLine("      CLOSE Db_Cursor01 --FECHA E LIMPA O CURSOR.")
        SQL.AppendLine("   END TRY")
        SQL.AppendLine("   BEGIN CATCH")
        SQL.AppendLine("      ")
        SQL.AppendLine("   END CATCH")
        SQL.AppendLine("")
        SQL.AppendLine("   BEGIN TRY")
        SQL.AppendLine("      DEALLOCATE Db_Cursor01")
        SQL.AppendLine("   END TRY")
        SQL.AppendLine("   BEGIN CATCH")
        SQL.AppendLine("      ")
        SQL.AppendLine("   END CATCH ")
        SQL.AppendLine("")
        SQL.AppendLine("END")
        SQL.AppendLine("")

        Return SQL.ToString
    End Function


    ''' <summary>
    ''' Adds a nullable Cd_ContaAReceber column to CTe, an index on the user and account pair, and a
    ''' foreign key to ContaAReceber. The column and the index each carry an existence check. The
    ''' foreign key has no check and no explicit name, so the server generates a name.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1600Parte1SQL() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'CTe' And  COLUMN_NAME = 'Cd_ContaAReceber')")
        SQL.AppendLine("ALTER TABLE CTe")
        ' The column is nullable, and a composite foreign key with a NULL column is not checked,
        ' so existing CTe rows satisfy the new constraint.
        SQL.AppendLine("ADD Cd_ContaAReceber int NULL")
        SQL.AppendLine("")
        SQL.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF12CTe' AND object_id = OBJECT_ID('CTe'))")
        SQL.AppendLine("CREATE INDEX XIF12CTe ON CTe (")
        SQL.AppendLine("	Cd_PessoaUsuaria      ASC,")
        SQL.AppendLine("	Cd_ContaAReceber      ASC)")
        SQL.AppendLine("")
        SQL.AppendLine("ALTER TABLE CTe")
        SQL.AppendLine("ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_ContaAReceber) REFERENCES ContaAReceber(Cd_PessoaUsuaria,Cd_ContaAReceber)")
        SQL.AppendLine("")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Rewrites the five payment quantities of billing type 1 as the forward distance from closing
    ''' to payment on a cycle of seven. For example, closing 5 and payment 2 give 2 + 7 - 5 = 4, and
    ''' closing 2 and payment 5 give 3. Equal values give 7, not 0.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1601Parte1SQL() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("UPDATE ConPag")
        ' All five CASE expressions read the pre-update column values, because SQL Server
        ' evaluates the whole SET list against the row as it was before the statement.
        SQL.AppendLine("SET    Qt_Pagamento1 = (CASE WHEN Qt_Fechamento1 >= Qt_Pagamento1 THEN Qt_Pagamento1 + 7 - Qt_Fechamento1")
        SQL.AppendLine("                             ELSE Qt_Pagamento1 - Qt_Fechamento1")
        SQL.AppendLine("	                      END),")
        SQL.AppendLine("       Qt_Pagamento2 = (CASE WHEN Qt_Fechamento2 >= Qt_Pagamento2 THEN Qt_Pagamento2 + 7 - Qt_Fechamento2")
        SQL.AppendLine("                             ELSE Qt_Pagamento2 - Qt_Fechamento2")
        SQL.AppendLine("	                      END),")
        SQL.AppendLine("       Qt_Pagamento3 = (CASE WHEN Qt_Fechamento3 >= Qt_Pagamento3 THEN Qt_Pagamento3 + 7 - Qt_Fechamento3")
        SQL.AppendLine("                             ELSE Qt_Pagamento3 - Qt_Fechamento3")
        SQL.AppendLine("	                      END),")
        SQL.AppendLine("       Qt_Pagamento4 = (CASE WHEN Qt_Fechamento4 >= Qt_Pagamento4 THEN Qt_Pagamento4 + 7 - Qt_Fechamento4")
        SQL.AppendLine("                             ELSE Qt_Pagamento4 - Qt_Fechamento4")
        SQL.AppendLine("	                      END),")
        SQL.AppendLine("       Qt_Pagamento5 = (CASE WHEN Qt_Fechamento5 >= Qt_Pagamento5 THEN Qt_Pagamento5 + 7 - Qt_Fechamento5")
        SQL.AppendLine("                             ELSE Qt_Pagamento5 - Qt_Fechamento5")
        SQL.AppendLine("	                      END)")
        ' Rows of any other billing type keep their stored quantities.
        SQL.AppendLine("WHERE  No_TipoFaturamento = 1")
        SQL.AppendLine("")

        Return SQL.ToString
    End Function


    ''' <summary>
    ''' Creates NfeMDFe, ProdutoTransportador and PercursoMDFe with their keys, indexes and foreign
    ''' keys. MDFe and Cidade must already exist. This script has no existence checks, and Parte2
    ''' depends on the ProdutoTransportador table created here.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1602Parte1SQL() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("CREATE TABLE NfeMDFe( ")
        SQL.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        SQL.AppendLine("	No_MDFe              integer  NOT NULL ,")
        SQL.AppendLine("	Ds_ChaveNFe          varchar(44)  NOT NULL ,")
        SQL.AppendLine("	Vl_NFe               money  NOT NULL )")
        SQL.AppendLine("")
        SQL.AppendLine("ALTER TABLE NfeMDFe")
        ' With the key on user, MDFe and NF-e key, each 44-character NF-e key can appear at most
        ' once per MDFe. Vl_NFe is stored per pairing.
        SQL.AppendLine("	ADD  PRIMARY KEY (Cd_PessoaUsuaria ASC,No_MDFe ASC,Ds_ChaveNFe ASC)")
        SQL.AppendLine("")
        SQL.AppendLine("CREATE INDEX XIF1NfeMDFe ON NfeMDFe( ")
        SQL.AppendLine("	Cd_PessoaUsuaria      ASC,")
        SQL.AppendLine("	No_MDFe               ASC)")
        SQL.AppendLine("")
        SQL.AppendLine("ALTER TABLE NfeMDFe")
        SQL.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,No_MDFe) REFERENCES MDFe(Cd_PessoaUsuaria,No_MDFe)")
        SQL.AppendLine("")
        SQL.AppendLine("CREATE TABLE ProdutoTransportador( ")
        SQL.AppendLine("	Cd_ProdutoTransportador integer  NOT NULL ,")
        SQL.AppendLine("	Nm_ProdutoTransportador varchar(50)  NOT NULL ,")
        SQL.AppendLine("	Ds_Ean13             varchar(13)  NULL ,")
        SQL.AppendLine("	Ds_NCM               varchar(8)  NOT NULL ,")
        SQL.AppendLine("	No_Tipo              integer  NOT NULL )")
        SQL.AppendLine("")
        SQL.AppendLine("ALTER TABLE ProdutoTransportador")
        ' ProdutoTransportador has a single-column key and no user column, so its rows are not
        ' partitioned by Cd_PessoaUsuaria the way the other new tables are.
        SQL.AppendLine("	ADD  PRIMARY KEY (Cd_ProdutoTransportador ASC)")
        SQL.AppendLine("")
        SQL.AppendLine("CREATE TABLE PercursoMDFe( ")
        SQL.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        SQL.AppendLine("	No_MDFe              integer  NOT NULL ,")
        SQL.AppendLine("	Cd_Cidade            int  NOT NULL ,")
        SQL.AppendLine("	No_SequenciaPercursoEntrega integer  NOT NULL )")
        SQL.AppendLine("")
        SQL.AppendLine("ALTER TABLE PercursoMDFe")
        ' The key allows each city at most once per MDFe. No_SequenciaPercursoEntrega carries the
        ' route order but is not part of any key, so duplicate sequence numbers are accepted.
        SQL.AppendLine("	ADD  PRIMARY KEY (Cd_PessoaUsuaria ASC,No_MDFe ASC,Cd_Cidade ASC)")
        SQL.AppendLine("")
        SQL.AppendLine("CREATE INDEX XIF1PercursoMDFe ON PercursoMDFe( ")
        SQL.AppendLine("	Cd_PessoaUsuaria      ASC,")
        SQL.AppendLine("	No_MDFe               ASC)")
        SQL.AppendLine("")
        SQL.AppendLine("CREATE INDEX XIF2PercursoMDFe ON PercursoMDFe( ")
        SQL.AppendLine("	Cd_Cidade             ASC)")
        SQL.AppendLine("")
        SQL.AppendLine("ALTER TABLE PercursoMDFe")
        SQL.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,No_MDFe) REFERENCES MDFe(Cd_PessoaUsuaria,No_MDFe)")
        SQL.AppendLine("")
        SQL.AppendLine("ALTER TABLE PercursoMDFe")
        SQL.AppendLine("	ADD  FOREIGN KEY (Cd_Cidade) REFERENCES Cidade(Cd_Cidade)")
        SQL.AppendLine("")

        Return SQL.ToString
    End Function


    ''' <summary>
    ''' Adds six nullable columns to MDFe in one ALTER, then indexes three of them and adds foreign
    ''' keys. Contratante and Seguradora both reference Pessoa, and Cd_ProdutoTransportador
    ''' references the table from Parte1. Because the columns start as NULL, existing MDFe rows pass
    ''' the new constraints.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1602Parte2SQL() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("ALTER TABLE MDFe")
        SQL.AppendLine("ADD Cd_PessoaContratante int  NULL ,")
        SQL.AppendLine("	Cd_PessoaSeguradora  int  NULL ,")
        SQL.AppendLine("	No_ResponsavelSeguro integer  NULL ,")
        SQL.AppendLine("	Ds_Apolice           varchar(20)  NULL ,")
        SQL.AppendLine("	Ds_Averbacao         varchar(40)  NULL ,")
        SQL.AppendLine("	Cd_ProdutoTransportador integer  NULL ")
        SQL.AppendLine("")
        SQL.AppendLine("CREATE INDEX XIF12MDFe ON MDFe( ")
        SQL.AppendLine("	Cd_PessoaContratante  ASC)")
        SQL.AppendLine("")
        SQL.AppendLine("ALTER TABLE MDFe")
        SQL.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaContratante) REFERENCES Pessoa(Cd_Pessoa)")
        SQL.AppendLine("")
        SQL.AppendLine("CREATE INDEX XIF13MDFe ON MDFe( ")
        SQL.AppendLine("	Cd_PessoaSeguradora   ASC)")
        SQL.AppendLine("")
        SQL.AppendLine("ALTER TABLE MDFe")
        SQL.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaSeguradora) REFERENCES Pessoa(Cd_Pessoa)")
        SQL.AppendLine("")
        SQL.AppendLine("CREATE INDEX XIF14MDFe ON MDFe( ")
        SQL.AppendLine("	Cd_ProdutoTransportador  ASC)")
        SQL.AppendLine("")
        SQL.AppendLine("ALTER TABLE MDFe")
        SQL.AppendLine("	ADD  FOREIGN KEY (Cd_ProdutoTransportador) REFERENCES ProdutoTransportador(Cd_ProdutoTransportador)")
        SQL.AppendLine("")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Both statements carry an existence check, so running this script again leaves the data
    ''' unchanged.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1602Parte3SQL() As String
        Dim SQL As New StringBuilder


        ' Seeds a sequencer row named CdProdutoTransportador that starts at 1 with the other
        ' columns at 0. The check on Nm_Atributo prevents a second row with the same name.
        SQL.AppendLine("If Not Exists(Select * From SequenciadorGeral Where Nm_Atributo = 'CdProdutoTransportador')")
        SQL.AppendLine("INSERT INTO SequenciadorGeral")
        SQL.AppendLine("           (Nm_Atributo")
        SQL.AppendLine("           ,No_Sequencial")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,No_Atualizacao")
        SQL.AppendLine("           ,No_BDFezAtualizacao)")
        SQL.AppendLine("     VALUES")
        SQL.AppendLine("           ('CdProdutoTransportador',")
        SQL.AppendLine("		    1,")
        SQL.AppendLine("			0,")
        SQL.AppendLine("			0,")
        SQL.AppendLine("			0)")
        SQL.AppendLine("")

        ' The new bit column is nullable, so existing Parametro rows read NULL rather than 0 until
        ' a value is written.
        SQL.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Parametro' And COLUMN_NAME = 'Ic_PermitirSomenteCaixaSequencial1')")
        SQL.AppendLine("Alter Table Parametro")
        SQL.AppendLine("Add Ic_PermitirSomenteCaixaSequencial1 Bit NULL")
        SQL.AppendLine("")

        Return SQL.ToString
    End Function

End Class
