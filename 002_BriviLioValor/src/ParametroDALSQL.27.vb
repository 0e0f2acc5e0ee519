' Builds T-SQL text for one step of the database structure update at each listed version, with
' each shared function returning the script as a string for the caller to run. Every function
' follows the same pattern: append lines to a StringBuilder, with an empty line between
' statements, and return the result. Most scripts guard their changes with IF NOT EXISTS checks so
' that running them again leaves the database unchanged. The 1484 steps depend on one another:
' Parte2 deletes report rows above 269 and Parte3 re-inserts reports 270 to 279, so running Parte2
' after Parte3 would remove those reports again.
Imports System.Text

Partial Friend Class ParametroDALSQL

   ''' <summary>
   ''' Returns a guarded ALTER TABLE script; because it checks INFORMATION_SCHEMA.COLUMNS first,
   ''' running it a second time adds nothing and raises no duplicate-column error.
   ''' </summary>
   Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1480Parte1SQL() As String
      Dim sbSQL As New StringBuilder

      With sbSQL
         .AppendLine("If Not EXISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'AutomacaoBomba' And COLUMN_NAME = 'Ic_ExcluirCartaoFechamentoCaixa')")
         .AppendLine("ALTER TABLE AutomacaoBomba")
         ' Because the new column is NOT NULL with a default, SQL Server fills every existing
         ' AutomacaoBomba row with 1 when the column is added.
         .AppendLine("ADD Ic_ExcluirCartaoFechamentoCaixa bit Not NULL Default 1")
         .AppendLine("")
      End With

      Return sbSQL.ToString()
   End Function

   ''' <summary>
   ''' Same guarded add-column pattern as the 1480 step: the column check makes repeated runs
   ''' harmless.
   ''' </summary>
   Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1483Parte1SQL() As String
      Dim sbSQL As New StringBuilder

      With sbSQL
         .AppendLine("If Not Exists(Select *")
         .AppendLine("              From   INFORMATION_SCHEMA.COLUMNS")
         .AppendLine("			  WHERE  TABLE_NAME = 'AutomacaoBomba'")
         .AppendLine("			         AND COLUMN_NAME = 'No_Porta')")
         .AppendLine("Alter Table AutomacaoBomba")
         ' Existing rows receive the default 2001, as NOT NULL requires a value for every row
         ' already in the table.
         .AppendLine("Add  No_Porta Int Not NULL Default(2001)")
         .AppendLine("")
      End With

      Return sbSQL.ToString()
   End Function

   ''' <summary>
   ''' Ensures that the sequencer row for Cd_DescontinuidadeEncerranteBico exists and then aligns
   ''' its counter with the data already present in the table.
   ''' </summary>
   Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1484Parte1SQL() As String
      Dim sbSQL As New StringBuilder

      With sbSQL
         .AppendLine("If Not Exists (SELECT *")
         .AppendLine("               FROM SequenciadorGeral")
         .AppendLine("			   WHERE Nm_Atributo = 'Cd_DescontinuidadeEncerranteBico')")
         ' Inserted with No_Sequencial 0 only when missing, so the UPDATE below always finds
         ' exactly this one row to adjust.
         .AppendLine("INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao)")
         .AppendLine("VALUES ('Cd_DescontinuidadeEncerranteBico',0, 0, 1, 1)")
         .AppendLine("")
         .AppendLine("UPDATE SequenciadorGeral")
         ' Sets the counter one past the current maximum: a table whose largest code is 41 gives
         ' 42, and an empty table gives IsNull(NULL,0)+1 = 1. The UPDATE runs on every execution,
         ' so it also realigns a counter that already existed.
         .AppendLine("SET No_Sequencial = (SELECT IsNull(MAX(Cd_DescontinuidadeEncerranteBico),0) FROM DescontinuidadeEncerranteBico) + 1")
         .AppendLine("WHERE Nm_Atributo = 'Cd_DescontinuidadeEncerranteBico'")
         .AppendLine("")
      End With

      Return sbSQL.ToString()
   End Function

   ''' <summary>
   ''' Has no guards, so each run deletes again whatever matches at that time.
   ''' </summary>
   Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1484Parte2SQL() As String
      Dim sbSQL As New StringBuilder

      With sbSQL
         ' RelatorioFavorito rows are deleted before Relatorio rows, so favourites that point to
         ' reports above 269 are gone before the reports they reference.
         .AppendLine("DELETE RelatorioFavorito")
         .AppendLine("WHERE Cd_Relatorio > 269")
         .AppendLine("")

         .AppendLine("DELETE Relatorio")
         .AppendLine("WHERE Cd_Relatorio > 269")
         .AppendLine("")

         ' Deletes every Sincronizacao row for the Relatorio table, whatever its report code.
         .AppendLine("DELETE Sincronizacao")
         .AppendLine("WHERE Nm_Tabela = 'Relatorio'")
         .AppendLine("")
      End With

      Return sbSQL.ToString()
   End Function

   ''' <summary>
   ''' Re-inserts reports 270 to 279 for Cd_PessoaUsuaria 1, one guarded INSERT per report, so a
   ''' report row that already exists is left untouched.
   ''' </summary>
   Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1484Parte3SQL() As String
      Dim sbSQL As New StringBuilder

      With sbSQL
         .AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 270)")
         ' The INSERT gives no column list, so its 21 positional values must match the Relatorio
         ' columns in number and in table order. A change to that table's layout makes these
         ' statements fail or store values in the wrong columns.
         .AppendLine("Insert Into Relatorio Values(1,270,1,'Caixa venda','RelVendaLmcXVendaCaixa.rpt','Venda de Combustível Caixa X LMC','-', NULL,1,0,NULL,NULL,0,0,1,1,0,0,0,0,0)")
         .AppendLine("")

         .AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 271)")
         .AppendLine("Insert Into Relatorio Values(1,	271,1,'Apuracao ST','IcmsStdoEstoqueInicial01.rpt','ICMS ST do estoque Inicial (valores e origem)','-',	NULL,1,0,NULL,NULL,0,0,1,1,0,0,0,0,0)")
         .AppendLine("")

         .AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 272)")
         .AppendLine("Insert Into Relatorio Values(1,	272,1,	'Apuracao ST','IcmsStdoEstoque03.rpt','ICMS ST Nota Entrada', '-', NULL, 1,0,NULL,NULL,0,0,1,1,0,0,0,0,0)")
         .AppendLine("")

         .AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 273)")
         ' Differs from report 270 only in its texts and in the 1 in the twentieth value, where
         ' the other rows have 0.
         .AppendLine("Insert Into Relatorio Values(1,	273,1,	'Nota fiscal de saida','RelNotaSaida10.rpt','Nota de saída, por período de emissão','-',NULL,1,0,NULL,NULL,0,0,1,1,0,0,0,1,0)")
         .AppendLine("")

         .AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 274)")
         ' Differs from the others by using 'Grupo de produto' in place of '-' and 1 as the
         ' thirteenth value.
         .AppendLine("Insert Into Relatorio Values(1,	274,1,	'Margem de contribuicao','RelKardex23.rpt','Margem de Contribuição (venda bruta / venda líquida),por período de emissão','Grupo de produto',NULL, 1,0,NULL,NULL,1, 0,1,1,0,0,0,0,0)")
         .AppendLine("")

         .AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 275)")
         .AppendLine("Insert Into Relatorio Values(1,	275,1,	'PDV','RelLancamentoPontoProgramaFidelidade01.rpt','LANÇAMENTO PONTOPROGRAMA FIDELIDADE','-', NULL, 1,0,NULL,NULL,0,0,1,1,0,0,0,0,0)")
         .AppendLine("")

         .AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 276)")
         .AppendLine("Insert Into Relatorio Values(1,	276,1,'Recebimento','RelContaAReceber10Sintetico.rpt','Posição da Carteira - Sintético','-',NULL,1,0,NULL,NULL,0,0,1,1,0,0,0,0,0)")
         .AppendLine("")

         .AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 277)")
         .AppendLine("Insert Into Relatorio Values(1,	277,1,	'Transacao TEF','TransacaoTEF03.rpt','Transacao TEF por caixa','-', NULL,1,0,NULL,NULL,0,0,1,1,0,0,0,0,0)")
         .AppendLine("")

         .AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 278)")
         ' Reports 278 and 279 use 7 as their third value, where every other row here uses 1.
         .AppendLine("Insert Into Relatorio Values(1,	278,7,	'Conta a receber','RelNotaSaida7.rpt','Nfce não faturadas - Analítico','Cliente', NULL,1,0,NULL,NULL,0,0,1,1,0,0,0,0,0)")
         .AppendLine("")

         .AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 279)")
         .AppendLine("Insert Into Relatorio Values(1,	279,7,	'Conta a receber','RelNotaSaida8.rpt','Nfce não faturadas - Sintético','-', NULL,1,0,NULL,NULL,0,0,1,1,0,0,0,0,0)")
         .AppendLine("")
      End With

      Return sbSQL.ToString()
   End Function
   
   ''' <summary>
   ''' Returns a script that replaces the body of an existing stored procedure. Because ALTER
   ''' PROCEDURE must be the only statement in its batch, this script holds nothing else. The
   ''' procedure works in two passes inside one transaction, then commits, or rolls back on any
   ''' error.
   ''' </summary>
   Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1485Parte1SQL() As String
      Dim sbSQL As New StringBuilder

      With sbSQL
         .AppendLine("-- ============================================================")
         .AppendLine("-- Author:      Paulo Andrade")
         .AppendLine("-- Create date: 25/04/2019")
         .AppendLine("-- Description:   Corrigir a transação TEF de POS-SITEF")
         .AppendLine("--                com base no ExtratoTEF")
         .AppendLine("-- ============================================================")
         ' ALTER, not CREATE, so the procedure must already exist in the database when this script
         ' runs.
         .AppendLine("ALTER PROCEDURE TransacaoTEF_DeNFCe_DePOSSITEF_AjustarAPartirDeExtratoTEF")
         .AppendLine("   @Cd_PessoaUsuaria As Integer,")
         .AppendLine("   @No_Retorno as integer OUTPUT,")
         .AppendLine("   @Ds_Erro as Varchar(300) OUTPUT")
         .AppendLine("AS")
         .AppendLine("BEGIN")
         ' One transaction covers both passes. An error in any cursor iteration rolls back every
         ' earlier iteration as well as pass 2.
         .AppendLine("   BEGIN TRAN")
         .AppendLine("")
         .AppendLine("   DECLARE @No_TransacaoTEF  As Integer")
         .AppendLine("   DECLARE @Cd_Abastecimento As Integer")
         .AppendLine("   DECLARE @No_Recebimento   As Integer")
         .AppendLine("   DECLARE @Cd_Caixa         As Integer")
         .AppendLine("   DECLARE @Cd_TipoNF        As tinyint")
         .AppendLine("   DECLARE @No_Nota          As Integer")
         .AppendLine("   DECLARE @Dt_Emissao       As Date")
         .AppendLine("   DECLARE @Cd_ExtratoTef    As Integer")
         .AppendLine("")
         .AppendLine("   --1) Identificar quais transações estão com problema")
         .AppendLine("   BEGIN TRY")
         ' The cursor picks POS-SITEF transactions that have no transaction number. It joins each
         ' one to its statement line through the fueling code and value, and to its sale item and
         ' sale note through the fueling.
         .AppendLine("      DECLARE Db_Cursor01 CURSOR FOR")
         .AppendLine("              SELECT  TransacaoTEF.No_TransacaoTEF,")
         .AppendLine("                      Abastecimento.Cd_Abastecimento,")
         .AppendLine("                      IsNull(Abastecimento.No_Recebimento,0) As No_Recebimento,")
         .AppendLine("                      Abastecimento.Cd_Caixa,")
         .AppendLine("                      ItemNotaSaida.Cd_TipoNF,")
         .AppendLine("                      ItemNotaSaida.No_Nota,")
         .AppendLine("                      Convert(Date,NotaSaida.Dt_Emissao) As Dt_Emissao,")
         .AppendLine("                      ExtratoTEF.Cd_ExtratoTef")
         .AppendLine("              FROM    TransacaoTEF")
         .AppendLine("                      INNER JOIN ExtratoTEF ON ExtratoTEF.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria ")
         .AppendLine("                                 And ExtratoTEF.No_DocumentoFiscal = TransacaoTEF.Cd_Abastecimento")
         .AppendLine("                                 And ExtratoTEF.Vl_Transacao = TransacaoTEF.Vl_Transacao")
         .AppendLine("                      INNER JOIN Abastecimento ON Abastecimento.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
         .AppendLine("                                 And Abastecimento.Cd_Abastecimento = TransacaoTEF.Cd_Abastecimento")
         .AppendLine("                      INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
         .AppendLine("                                 And ItemNotaSaida.Cd_Abastecimento = Abastecimento.Cd_Abastecimento")
         .AppendLine("                      INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
         .AppendLine("                                 And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
         .AppendLine("                                 And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
         .AppendLine("              WHERE   TransacaoTEF.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
         .AppendLine("                      And TransacaoTEF.No_OrigemTransacao = 4 -- POS-SITEF")
         ' A transaction that pass 1 fixes gets No_Transacao from the statement line, so it drops
         ' out of this query on later runs unless that number is 0.
         .AppendLine("                      And IsNull(TransacaoTEF.No_Transacao,0) = 0 -- Sem informação nesse campo é indicativo que está com problema")
         .AppendLine("                      And ExtratoTEF.Ic_Duplicado = 0")
         .AppendLine("                      And ExtratoTEF.Ds_EstadoTransacao IN ('Efetuada Local', 'Efetuada PDV')")
         ' Only notes whose No_StatusNFe is 0, 1 or 4 are considered; transactions on notes with
         ' any other status are skipped.
         .AppendLine("                      And NotaSaida.No_StatusNFe IN (0,1,4)")
         .AppendLine("              OPEN Db_Cursor01")
         .AppendLine("")
         .AppendLine("      FETCH NEXT FROM Db_Cursor01 INTO @No_TransacaoTEF, @Cd_Abastecimento, @No_Recebimento, @Cd_Caixa, @Cd_TipoNF, @No_Nota, @Dt_Emissao,@Cd_ExtratoTef")
         .AppendLine("      WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS")
         .AppendLine("         BEGIN")
         .AppendLine("          --1.1) Insere o Recebimento")
         ' A receipt is created only when the fueling has none. Otherwise the fueling's existing
         ' No_Recebimento is reused in the TransacaoTEF update below.
         .AppendLine("         If @No_Recebimento = 0")
         .AppendLine("            BEGIN")
         .AppendLine("               --1.1.1) Obtem o próximo No_Recebimento")
         ' Builds the number by concatenating text: sequence 57 and No_BD 3 give '573', stored as
         ' the integer 573. The cross join must return exactly one row, or the subquery raises an
         ' error. A concatenation too large for an integer also fails, and both errors lead to the
         ' rollback.
         .AppendLine("              SET @No_Recebimento = (SELECT Convert(Varchar,No_Sequencial) + Convert(Varchar,Parametro.No_BD) FROM SequenciadorGeral,Parametro WHERE Nm_Atributo = 'No_Recebimento')")
         .AppendLine("")
         .AppendLine("              --1.1.2) Atualiza sequenciador geral")
         ' The counter is advanced after the read, so the next receipt takes the following
         ' sequence value.
         .AppendLine("              UPDATE SequenciadorGeral ")
         .AppendLine("              SET    No_Sequencial = No_Sequencial + 1")
         .AppendLine("              WHERE  Nm_Atributo = 'No_Recebimento'")
         .AppendLine("")
         .AppendLine("              --1.1.3) Insere o recebimento")
         ' Copies the date and value from the TransacaoTEF row being fixed, and sets
         ' Vl_Amortizacao equal to the value. The row is marked not received, not deposited and
         ' not synchronized.
         .AppendLine("              INSERT INTO Recebimento(Cd_PessoaUsuaria,No_Recebimento,Tp_DocDebito,Cd_TipoRecebimento,Cd_BancoRec,Cd_AgenciaRec,Tp_Operacao,")
         .AppendLine("                                      Cd_Tipo0,Cd_Tipo1,Dt_Recebimento,Vl_Recebimento,Qt_DiasAtraso,Vl_Amortizacao,Vl_JurosRec,Tx_MoraRec,")
         .AppendLine("                                      Dt_Lancamento,Cd_Caixa,No_Sangria,Ic_Suprimento,Ic_AjusteTipoRecebimento,Ic_Recebido,Ic_Depositado,Ic_Sincronizado)")
         .AppendLine("              SELECT Cd_PessoaUsuaria")
         .AppendLine("                    ,@No_Recebimento As No_Recebimento")
         .AppendLine("                    ,20 As Tp_DocDebito")
         .AppendLine("                    ,197 As Cd_TipoRecebimento")
         .AppendLine("                    ,0 As Cd_BancoRec")
         .AppendLine("                    ,0 As Cd_AgenciaRec")
         .AppendLine("                    ,0 As Tp_Operacao")
         .AppendLine("                    ,0 As Cd_Tipo0")
         .AppendLine("                    ,0 AS Cd_Tipo1")
         .AppendLine("                    ,Convert(Date,Dt_Transacao) As Dt_Recebimento")
         .AppendLine("                    ,Vl_Transacao As Vl_Recebimento")
         .AppendLine("                    ,0 As Qt_DiasAtraso")
         .AppendLine("                    ,Vl_Transacao As Vl_Amortizacao")
         .AppendLine("                    ,0 As Vl_JurosRec")
         .AppendLine("                    ,0 As Tx_MoraRec")
         .AppendLine("                    ,GetDate() As Dt_Lancamento")
         .AppendLine("                    ,@Cd_Caixa As Cd_Caixa")
         .AppendLine("                    ,0 As No_Sangria")
         .AppendLine("                    ,0 As Ic_Suprimento")
         .AppendLine("                    ,0 As Ic_AjusteTipoRecebimento")
         .AppendLine("                    ,0 As Ic_Recebido")
         .AppendLine("                    ,0 As Ic_Depositado")
         .AppendLine("                    ,0 As Ic_Sincronizado")
         .AppendLine("              FROM   TransacaoTEF")
         .AppendLine("              WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
         .AppendLine("                     And No_TransacaoTEF = @No_TransacaoTEF")
         .AppendLine("")
         .AppendLine("              --1.1.4) Insere o recebimento NotaSaida")
         ' Selects back from Recebimento by the new number, so it must run after the insert above.
         ' If that insert added no row, this inserts nothing too.
         .AppendLine("              INSERT INTO RecebimentoNotaSaida(Cd_PessoaUsuaria,Cd_TipoNF,No_Nota,No_Recebimento,Ic_Sincronizado)")
         .AppendLine("              SELECT Cd_PessoaUsuaria,")
         .AppendLine("                     @Cd_TipoNF As Cd_TipoNF,")
         .AppendLine("                     @No_Nota As No_Nota,")
         .AppendLine("                     No_Recebimento,")
         .AppendLine("                     0 As Ic_Sincronizado")
         .AppendLine("              FROM   Recebimento")
         .AppendLine("              WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
         .AppendLine("                     And No_Recebimento = @No_Recebimento")
         .AppendLine("                  ")
         .AppendLine("            END")
         .AppendLine("         ")
         .AppendLine("         --1.2) Atualiza a transação")
         ' Rewrites the transaction from its statement line. The network names 'Rede' and 'Cielo'
         ' are mapped to 'Redecard' and 'Visanet', and any other name becomes an empty string.
         .AppendLine("          UPDATE TransacaoTEF")
         .AppendLine("            SET    Nm_Rede = (Case ExtratoTEF.Nm_Rede ")
         .AppendLine("                                   When 'Rede' Then 'Redecard'")
         .AppendLine("                              When 'Cielo' Then 'Visanet'")
         .AppendLine("                              Else ''")
         .AppendLine("                              End),")
         .AppendLine("                   No_OrigemTransacao = 4,")
         .AppendLine("                   No_Transacao = ExtratoTEF.No_TransacaoAdquirente,")
         ' Ds_Autorizacao is converted to an integer only when IsNumeric accepts it; any other
         ' text stores 0, while the raw text is still copied into Ds_Autorizacao.
         .AppendLine("                   No_Autorizacao = (Case When IsNumeric(ExtratoTEF.Ds_Autorizacao) <> 0 Then Convert(Integer,ExtratoTEF.Ds_Autorizacao)")
         .AppendLine("                                          Else 0")
         .AppendLine("                                     End),")
         .AppendLine("                   Ds_Autorizacao = ExtratoTEF.Ds_Autorizacao,")
         .AppendLine("                   Hr_TransacaoHost = ExtratoTEF.Dt_Transacao,")
         .AppendLine("                   Hr_TransacaoLocal = ExtratoTEF.Dt_Transacao,")
         .AppendLine("                   No_TipoParcelamento = 0,")
         .AppendLine("                   Qt_Parcelas = ExtratoTEF.No_Parcela,")
         .AppendLine("                   Dt_Transacao = ExtratoTEF.Dt_Transacao,")
         .AppendLine("                   No_Recebimento = @No_Recebimento,")
         .AppendLine("                   Vl_Transacao = ExtratoTEF.Vl_Transacao,")
         .AppendLine("                   No_TipoTransacao = 1,")
         .AppendLine("                   Nm_Bandeira = ExtratoTEF.Nm_Bandeira,")
         .AppendLine("                   No_Identificacao = 0,")
         .AppendLine("                   No_AndamentoTransacaoTEF = 11")
         .AppendLine("            FROM   TransacaoTEF")
         .AppendLine("                   INNER JOIN ExtratoTEF ON ExtratoTEF.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria ")
         .AppendLine("                              And ExtratoTEF.No_DocumentoFiscal = TransacaoTEF.Cd_Abastecimento")
         .AppendLine("                              And ExtratoTEF.Vl_Transacao = TransacaoTEF.Vl_Transacao")
         .AppendLine("            WHERE  TransacaoTEF.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
         ' Limited to the exact statement line and transaction fetched by the cursor, so one
         ' statement line updates one transaction.
         .AppendLine("                   And ExtratoTEF.Cd_ExtratoTef = @Cd_ExtratoTef")
         .AppendLine("                   And TransacaoTEF.No_TransacaoTEF = @No_TransacaoTEF")
         .AppendLine("")
         .AppendLine("         --1.3) Altera o caixa para finalizado")
         ' Caixa rows are changed only when Cd_Situacao is greater than 2; a cashier already at 2
         ' or below keeps its value.
         .AppendLine("            UPDATE Caixa")
         .AppendLine("            SET    Cd_Situacao = 2")
         .AppendLine("            WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
         .AppendLine("                   And Cd_Caixa = @Cd_Caixa")
         .AppendLine("                   And Cd_Situacao > 2")
         .AppendLine("       ")
         .AppendLine("         FETCH NEXT FROM Db_Cursor01 INTO @No_TransacaoTEF, @Cd_Abastecimento, @No_Recebimento, @Cd_Caixa, @Cd_TipoNF, @No_Nota, @Dt_Emissao,@Cd_ExtratoTef")
         .AppendLine("       END")
         .AppendLine("")
         .AppendLine("   END TRY")
         .AppendLine("   BEGIN CATCH")
         ' On failure, the message carries ERROR_MESSAGE(), and GOTO skips the COMMIT so that
         ' control goes to the rollback.
         .AppendLine("      SET @Ds_Erro = 'Erro ao consulta as transações a ajustar (' + ERROR_MESSAGE() + ')'")
         .AppendLine("      GOTO Erros")
         .AppendLine("   END CATCH")
         .AppendLine("")
         .AppendLine("   --2) Corrigir numero da transação da tabela 'TransacaoTEF' com os valor do extrato, necessário para corrigir um erro do SITEF")
         .AppendLine("   BEGIN TRY")
         ' Pass 2 is independent of the cursor. It matches statement lines by authorization,
         ' value, house transaction number and same calendar date, then replaces No_Transacao with
         ' the acquirer's number. It covers origins 2 and 4, progress states 11 and 12, and only
         ' the 'ER' network with the 'CARDSE' brand.
         .AppendLine("      UPDATE TransacaoTEF")
         .AppendLine("      SET    TransacaoTEF.No_Transacao = ExtratoTEF.No_TransacaoAdquirente")
         .AppendLine("      FROM   TransacaoTEF")
         .AppendLine("             INNER JOIN ExtratoTEF ON ExtratoTEF.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
         .AppendLine("                        And ExtratoTEF.Ds_Autorizacao = TransacaoTEF.Ds_Autorizacao")
         .AppendLine("                        And ExtratoTEF.Vl_Transacao = TransacaoTEF.Vl_Transacao")
         ' This join reads No_Transacao while the SET overwrites it, so once a row is updated the
         ' same statement line no longer matches it on a later run.
         .AppendLine("                        And ExtratoTEF.No_TransacaoTefHouse = TransacaoTEF.No_Transacao")
         .AppendLine("                        And CONVERT(Date, ExtratoTEF.Dt_Transacao) = CONVERT(Date, TransacaoTEF.Hr_TransacaoLocal)")
         .AppendLine("      WHERE  TransacaoTEF.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
         .AppendLine("             And TransacaoTEF.No_OrigemTransacao IN(2,4) -- SITEF CONVENCIONAL OU POS-SITEF")
         .AppendLine("             And TransacaoTEF.No_AndamentoTransacaoTEF IN (11, 12)")
         .AppendLine("             And TransacaoTEF.Nm_Rede = 'ER'")
         .AppendLine("             And TransacaoTEF.Nm_Bandeira = 'CARDSE'")
         .AppendLine("             And ExtratoTEF.Ds_EstadoTransacao = 'Efetuada PDV'")
         .AppendLine("   END TRY")
         .AppendLine("   BEGIN CATCH")
         .AppendLine("      SET @Ds_Erro = 'Erro ao consulta as transações a ajustar (' + ERROR_MESSAGE() + ')'")
         .AppendLine("      GOTO Erros")
         .AppendLine("   END CATCH")
         .AppendLine("")
         ' The success path leaves @Ds_Erro empty and @No_Retorno at 0. The error path below sets
         ' @No_Retorno to 1 and keeps the message already placed in @Ds_Erro.
         .AppendLine("   COMMIT")
         .AppendLine("   SET @Ds_Erro = ''")
         .AppendLine("   SET @No_Retorno = 0")
         .AppendLine("   GOTO FIM")
         .AppendLine("ERROS:")
         .AppendLine("   ROLLBACK")
         .AppendLine("   SET @No_Retorno = 1")
         .AppendLine("")
         .AppendLine("FIM:")
         ' CLOSE and DEALLOCATE each sit in their own TRY with an empty CATCH. An error while the
         ' cursor is not open or not declared is swallowed, so the procedure still ends with the
         ' output values already set.
         .AppendLine("   BEGIN TRY")
         .AppendLine("      CLOSE Db_Cursor01 --FECHA E LIMPA O CURSOR.")
         .AppendLine("   END TRY")
         .AppendLine("   BEGIN CATCH")
         .AppendLine("      ")
         .AppendLine("   END CATCH")
         .AppendLine("")
         .AppendLine("   BEGIN TRY")
         .AppendLine("      DEALLOCATE Db_Cursor01")
         .AppendLine("   END TRY")
         .AppendLine("   BEGIN CATCH")
         .AppendLine("      ")
         .AppendLine("   END CATCH ")
         .AppendLine("")
         .AppendLine("END")
         .AppendLine("")
      End With

      Return sbSQL.ToString()
   End Function

   ''' <summary>
   ''' Has no WHERE clause, so every Parametro row gets 1484 as its minimum permitted version.
   ''' </summary>
   Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1485Parte2SQL() As String
      Dim sbSQL As New StringBuilder

      With sbSQL
         .AppendLine("UpDate Parametro")
         .AppendLine("Set    No_VersaoMinimaPermitidaRetGerencial = 1484")
         .AppendLine("")
      End With

      Return sbSQL.ToString()
   End Function

   ''' <summary>
   ''' Creates the LocalRelatorioMostrado table, its primary key and its foreign key, each step
   ''' guarded, so the script can be run repeatedly.
   ''' </summary>
   Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1486Parte1SQL() As String
      Dim sbSQL As New StringBuilder

      With sbSQL
         ' Checks for the table by looking for any of its columns in INFORMATION_SCHEMA.COLUMNS; a
         ' table with that name and any set of columns causes the CREATE to be skipped.
         .AppendLine("If Not Exists(Select *")
         .AppendLine("      From INFORMATION_SCHEMA.COLUMNS")
         .AppendLine("	  Where Table_Name = 'LocalRelatorioMostrado')")
         .AppendLine("CREATE TABLE LocalRelatorioMostrado(")
         .AppendLine("	Cd_PessoaUsuaria      int  NOT NULL ,")
         .AppendLine("	Cd_Relatorio          integer  NOT NULL ,")
         .AppendLine("	Ds_LocalRelatorio     varchar(200)  NOT NULL,")
         .AppendLine("	Ds_Relatorio          varchar(200)  NOT NULL,")
         .AppendLine("	Ic_UtilizadoSistema01 bit  NOT NULL,")
         .AppendLine("	Ic_UtilizadoSistema05 bit  NOT NULL)")
         .AppendLine("")

         ' The guard checks only whether the table has any primary key at all, so an existing
         ' primary key on other columns prevents this one from being added.
         .AppendLine("If Not Exists(Select *")
         .AppendLine("      From INFORMATION_SCHEMA.TABLE_CONSTRAINTS")
         .AppendLine("	  Where Table_Name = 'LocalRelatorioMostrado' And Constraint_Type = 'PRIMARY KEY')")
         .AppendLine("ALTER TABLE LocalRelatorioMostrado")
         ' The key allows one row per user, report and location text, so the same report can be
         ' listed at several locations.
         .AppendLine("	ADD  PRIMARY KEY  CLUSTERED (Cd_PessoaUsuaria ASC,Cd_Relatorio ASC,Ds_LocalRelatorio ASC)")
         .AppendLine("")

         ' As with the primary key, any existing foreign key on this table causes this one to be
         ' skipped, even if it references a different table.
         .AppendLine("If Not Exists(Select *")
         .AppendLine("      From INFORMATION_SCHEMA.TABLE_CONSTRAINTS")
         .AppendLine("	  Where Table_Name = 'LocalRelatorioMostrado' And Constraint_Type = 'FOREIGN KEY')")
         .AppendLine("ALTER TABLE LocalRelatorioMostrado")
         ' Each (Cd_PessoaUsuaria, Cd_Relatorio) pair stored here must exist in Relatorio, so the
         ' matching reports must be present before rows are inserted.
         .AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_Relatorio) REFERENCES Relatorio(Cd_PessoaUsuaria,Cd_Relatorio)")
         .AppendLine("")
      End With

      Return sbSQL.ToString()
   End Function


End Class
