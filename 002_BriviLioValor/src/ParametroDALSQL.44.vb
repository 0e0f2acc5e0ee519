' Builds the T-SQL scripts that move the database structure to versions 15.4.0 and 15.4.1, each
' returned as one string from a Shared function for a caller to run. For 15.4.0, the first script
' creates the reconciliation tables and new columns, and the second seeds rows into those tables,
' so the second needs the first to have run. For 15.4.1, one script removes write-offs tied to a
' kind of card summary and then recomputes each receivable's received amount from the write-offs
' that remain. Every script works only on user company 1.
Imports System.Text

Partial Class ParametroDALSQL

#Region "Atualização da estutura do banco de dados para a versão 15.4.0 - Conciliação de adquirentes com o valor do recebível"

    ''' <summary>
    ''' Pure DDL with no existence checks, so a second run fails at the first CREATE TABLE because
    ''' the table already exists. The lines are joined with AppendLine into one batch with no GO
    ''' separators.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1540Parte1SQL() As String
        Dim Sql As New StringBuilder()

        ' Lookup table keyed by Cd_ConciliadoraCartao. The later foreign key and the seed script
        ' both depend on it.
        Sql.AppendLine("CREATE TABLE ConciliadoraCartao( ")
        Sql.AppendLine("	Cd_ConciliadoraCartao integer  NOT NULL ,")
        Sql.AppendLine("	Nm_ConciliadoraCartao varchar(40)  NOT NULL )")
        Sql.AppendLine("")
        Sql.AppendLine("ALTER TABLE ConciliadoraCartao")
        Sql.AppendLine("	ADD  PRIMARY KEY (Cd_ConciliadoraCartao ASC)")
        Sql.AppendLine("")
        ' The primary key on Cd_PessoaUsuaria alone allows at most one reconciler configuration
        ' per user company, whichever reconciler it names. Ds_ChaveAPI and Ds_Estabelecimento are
        ' the only nullable columns.
        Sql.AppendLine("CREATE TABLE ParametroConciliadoraCartao( ")
        Sql.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        Sql.AppendLine("	Cd_ConciliadoraCartao integer  NOT NULL ,")
        Sql.AppendLine("	Ds_EmpresaNaConciliadora varchar(10)  NOT NULL ,")
        Sql.AppendLine("	Ds_SenhaNaConciliadora varchar(10)  NOT NULL ,")
        Sql.AppendLine("	Ds_ChaveAPI          varchar(40)  NULL ,")
        Sql.AppendLine("	Ds_Estabelecimento   varchar(10)  NULL )")
        Sql.AppendLine("")
        Sql.AppendLine("ALTER TABLE ParametroConciliadoraCartao")
        Sql.AppendLine("	ADD  PRIMARY KEY (Cd_PessoaUsuaria ASC)")
        Sql.AppendLine("")
        Sql.AppendLine("CREATE UNIQUE INDEX XIF1ParametroConciliadoraCartao ON ParametroConciliadoraCartao( ")
        Sql.AppendLine("	Cd_PessoaUsuaria      ASC)")
        Sql.AppendLine("")
        Sql.AppendLine("CREATE INDEX XIF2ParametroConciliadoraCartao ON ParametroConciliadoraCartao( ")
        Sql.AppendLine("	Cd_ConciliadoraCartao  ASC)")
        Sql.AppendLine("")
        ' The two foreign keys tie each configuration to an existing EmpresaUsuaria row and an
        ' existing ConciliadoraCartao row, so inserts into this table must come after both parents
        ' exist.
        Sql.AppendLine("ALTER TABLE ParametroConciliadoraCartao")
        Sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria) REFERENCES EmpresaUsuaria(Cd_PessoaUsuaria)")
        Sql.AppendLine("")
        Sql.AppendLine("ALTER TABLE ParametroConciliadoraCartao")
        Sql.AppendLine("	ADD  FOREIGN KEY (Cd_ConciliadoraCartao) REFERENCES ConciliadoraCartao(Cd_ConciliadoraCartao)")
        Sql.AppendLine("")
        ' Both new columns are added as NULL, so existing rows in BandeiraCartao and
        ' AdministradoraCartao stay valid without a default value.
        Sql.AppendLine("ALTER TABLE BandeiraCartao")
        Sql.AppendLine("ADD No_BandeiraNaConciliadoraCartao int NULL")
        Sql.AppendLine("")
        Sql.AppendLine("ALTER TABLE AdministradoraCartao")
        Sql.AppendLine("ADD No_AdquirenteNaConciliadoraCartao int NULL")
        Sql.AppendLine("")

        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Seed script that needs the tables from the 15.4.0 Parte1 script. In T-SQL each If guards
    ''' only the single INSERT that follows it, and the Not Exists check makes every block skip when
    ''' its row is already there, so this script can be run again.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1540Parte2SQL() As String
        Dim Sql As New StringBuilder()

        ' Runs only when person 1's Cd_CgcCpf is one of the three listed values. It also runs
        ' before the parameter inserts, so the reconciler row with code 1 exists when their
        ' foreign key is checked.
        Sql.AppendLine("If Exists(Select * ")
        Sql.AppendLine("          From EmpresaUsuaria ")
        Sql.AppendLine("		       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = EmpresaUsuaria.Cd_PessoaUsuaria")
        Sql.AppendLine("	      Where Cd_Pessoa = 1")
        Sql.AppendLine("		        And Cd_CgcCpf In ('11.111.111/0001-11','22.222.222/0001-22','33.333.333/0001-33')")
        Sql.AppendLine("				And Not Exists(Select * ")
        Sql.AppendLine("				               From ConciliadoraCartao ")
        Sql.AppendLine("							   Where ConciliadoraCartao.Cd_ConciliadoraCartao = 1")
        Sql.AppendLine("							         And ConciliadoraCartao.Nm_ConciliadoraCartao = 'CONCIFLEX'))")
        Sql.AppendLine("INSERT INTO ConciliadoraCartao (Cd_ConciliadoraCartao,Nm_ConciliadoraCartao)")
        Sql.AppendLine("VALUES (1,'CONCIFLEX')")
        Sql.AppendLine("")
        ' This block and the next two differ only in the Cd_CgcCpf they test and the values they
        ' insert. Person 1 has a single Cd_CgcCpf, so at most one of the three inserts can run.
        Sql.AppendLine("If Exists(Select * ")
        Sql.AppendLine("          From EmpresaUsuaria ")
        Sql.AppendLine("		       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = EmpresaUsuaria.Cd_PessoaUsuaria")
        Sql.AppendLine("	      Where Cd_Pessoa = 1")
        Sql.AppendLine("		        And Cd_CgcCpf In ('11.111.111/0001-11')")
        Sql.AppendLine("				And Not Exists(Select * ")
        Sql.AppendLine("				               From ParametroConciliadoraCartao ")
        Sql.AppendLine("							   Where ParametroConciliadoraCartao.Cd_PessoaUsuaria = 1")
        Sql.AppendLine("							         And ParametroConciliadoraCartao.Cd_ConciliadoraCartao = 1))")
        Sql.AppendLine("INSERT INTO ParametroConciliadoraCartao(Cd_PessoaUsuaria,Cd_ConciliadoraCartao,Ds_EmpresaNaConciliadora")
        Sql.AppendLine("                                       ,Ds_SenhaNaConciliadora,Ds_ChaveAPI,Ds_Estabelecimento)")
        Sql.AppendLine("VALUES    (1")
        Sql.AppendLine("          ,1")
        Sql.AppendLine("          ,'<EMPRESA1>'")
        Sql.AppendLine("          ,'<SENHA1>'")
        Sql.AppendLine("          ,'<CHAVE_API>'")
        Sql.AppendLine("          ,'<ESTAB1>')")
        Sql.AppendLine("")
        ' Because of the Not Exists test on user 1 and reconciler 1, this insert is also skipped
        ' whenever a previous block has already written that row.
        Sql.AppendLine("If Exists(Select * ")
        Sql.AppendLine("          From EmpresaUsuaria ")
        Sql.AppendLine("		       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = EmpresaUsuaria.Cd_PessoaUsuaria")
        Sql.AppendLine("	      Where Cd_Pessoa = 1")
        Sql.AppendLine("		        And Cd_CgcCpf In ('22.222.222/0001-22')")
        Sql.AppendLine("				And Not Exists(Select * ")
        Sql.AppendLine("				               From ParametroConciliadoraCartao ")
        Sql.AppendLine("							   Where ParametroConciliadoraCartao.Cd_PessoaUsuaria = 1")
        Sql.AppendLine("							         And ParametroConciliadoraCartao.Cd_ConciliadoraCartao = 1))")
        Sql.AppendLine("INSERT INTO ParametroConciliadoraCartao(Cd_PessoaUsuaria,Cd_ConciliadoraCartao,Ds_EmpresaNaConciliadora")
        Sql.AppendLine("                                       ,Ds_SenhaNaConciliadora,Ds_ChaveAPI,Ds_Estabelecimento)")
        Sql.AppendLine("VALUES    (1")
        Sql.AppendLine("          ,1")
        Sql.AppendLine("          ,'<EMPRESA2>'")
        Sql.AppendLine("          ,'<SENHA2>'")
        Sql.AppendLine("          ,'<CHAVE_API>'")
        Sql.AppendLine("          ,'<ESTAB2>')")
        Sql.AppendLine("")
        ' Same guard for the third listed Cd_CgcCpf. Its Ds_Estabelecimento value is the same one
        ' used by the first block.
        Sql.AppendLine("If Exists(Select * ")
        Sql.AppendLine("          From EmpresaUsuaria ")
        Sql.AppendLine("		       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = EmpresaUsuaria.Cd_PessoaUsuaria")
        Sql.AppendLine("	      Where Cd_Pessoa = 1")
        Sql.AppendLine("		        And Cd_CgcCpf In ('33.333.333/0001-33')")
        Sql.AppendLine("				And Not Exists(Select * ")
        Sql.AppendLine("				               From ParametroConciliadoraCartao ")
        Sql.AppendLine("							   Where ParametroConciliadoraCartao.Cd_PessoaUsuaria = 1")
        Sql.AppendLine("							         And ParametroConciliadoraCartao.Cd_ConciliadoraCartao = 1))")
        Sql.AppendLine("INSERT INTO ParametroConciliadoraCartao(Cd_PessoaUsuaria,Cd_ConciliadoraCartao,Ds_EmpresaNaConciliadora")
        Sql.AppendLine("                                       ,Ds_SenhaNaConciliadora,Ds_ChaveAPI,Ds_Estabelecimento)")
        Sql.AppendLine("VALUES    (1")
        Sql.AppendLine("          ,1")
        Sql.AppendLine("          ,'<EMPRESA3>'")
        Sql.AppendLine("          ,'<SENHA3>'")
        Sql.AppendLine("          ,'<CHAVE_API>'")
        Sql.AppendLine("          ,'<ESTAB1>')")
        Sql.AppendLine("")

        Return Sql.ToString
    End Function

#End Region

#Region "Atualização da estutura do banco de dados para a versão 15.4.1"

    ''' <summary>
    ''' Data correction in two phases, and the order matters. Deleting the adjustment write-offs
    ''' first means the recomputed Vl_Recebido sums in the second phase leave them out.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte1SQL() As String
        Dim Sql As New StringBuilder()

        Sql.AppendLine("-- Excluir baixa de recebivel de ajuste")
        ' SELECT INTO fails if the temporary table already exists in the session, so any leftover
        ' copy is dropped first. The same drop after use frees it right away.
        Sql.AppendLine("if object_id('tempdb..#AExcluir01') is not null")
        Sql.AppendLine("   drop table #AExcluir01")
        Sql.AppendLine("SELECT   ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria,")
        Sql.AppendLine("         ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI,")
        Sql.AppendLine("         ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao")
        Sql.AppendLine("INTO     #AExcluir01")
        Sql.AppendLine("FROM     ResumoEletronicoCartaoEDI")
        Sql.AppendLine("         INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria")
        Sql.AppendLine("		            And BaixaRecebivelCartao.Cd_BaixaRecebivelCartao = ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao")
        ' The selection covers only user company 1 and summaries with No_TipoResumoVenda = 5. The
        ' INNER JOIN on Cd_BaixaRecebivelCartao already requires a matching write-off, so only
        ' summaries whose Cd_BaixaRecebivelCartao is not null are captured.
        Sql.AppendLine("WHERE    ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = 1 --@Cd_PessoaUsuaria")
        Sql.AppendLine("         And ResumoEletronicoCartaoEDI.No_TipoResumoVenda = 5")
        Sql.AppendLine("		 And (ResumoEletronicoCartaoEDI.Cd_RecebivelCartao IS NOT NULL")
        Sql.AppendLine("		      Or ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao IS NOT NULL)")
        ' The write-off reference on each captured summary is cleared before the delete, so no
        ' summary is left pointing at a BaixaRecebivelCartao row that no longer exists.
        Sql.AppendLine("UPDATE   ResumoEletronicoCartaoEDI")
        Sql.AppendLine("SET      Cd_BaixaRecebivelCartao = NULL")
        Sql.AppendLine("FROM     #AExcluir01")
        Sql.AppendLine("         INNER JOIN ResumoEletronicoCartaoEDI ON ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = #AExcluir01.Cd_PessoaUsuaria")
        Sql.AppendLine("		            And ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI = #AExcluir01.Id_ResumoEletronicoCartaoEDI")
        ' Deletes the write-offs by using the keys saved in #AExcluir01. It cannot find them
        ' through ResumoEletronicoCartaoEDI because the update just above set that link to NULL.
        Sql.AppendLine("DELETE   BaixaRecebivelCartao")
        Sql.AppendLine("FROM     #AExcluir01")
        Sql.AppendLine("         INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = #AExcluir01.Cd_PessoaUsuaria")
        Sql.AppendLine("		            And BaixaRecebivelCartao.Cd_BaixaRecebivelCartao = #AExcluir01.Cd_BaixaRecebivelCartao")
        Sql.AppendLine("if object_id('tempdb..#AExcluir01') is not null")
        Sql.AppendLine("   drop table #AExcluir01")
        Sql.AppendLine("   ")
        Sql.AppendLine("-- Corrigir Vl_Recebido em RecebivelCartao")
        ' Second phase: find the receivables of user company 1 whose stored Vl_Recebido differs
        ' from the total of their write-offs.
        Sql.AppendLine("if object_id('tempdb..#CorrigirVlRecebido') is not null")
        Sql.AppendLine("   drop table #CorrigirVlRecebido")
        Sql.AppendLine("SELECT   RecebivelCartao.Cd_PessoaUsuaria,")
        Sql.AppendLine("         RecebivelCartao.Cd_RecebivelCartao,")
        Sql.AppendLine("	     RecebivelCartao.Vl_Recebido,")
        ' The LEFT JOIN keeps receivables with no write-offs, and IsNull turns their empty Sum
        ' into 0. A receivable stored at 50 with no write-offs therefore qualifies and is reset to
        ' 0.
        Sql.AppendLine("		 IsNull(Sum(BaixaRecebivelCartao.Vl_Recebido),0) As Vl_RecebidoNaBaixa")
        Sql.AppendLine("INTO     #CorrigirVlRecebido")
        Sql.AppendLine("FROM     RecebivelCartao")
        Sql.AppendLine("         LEFT JOIN  BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria")
        Sql.AppendLine("	                And BaixaRecebivelCartao.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao")
        Sql.AppendLine("WHERE    RecebivelCartao.Cd_PessoaUsuaria = 1")
        Sql.AppendLine("GROUP BY RecebivelCartao.Cd_PessoaUsuaria,")
        Sql.AppendLine("         RecebivelCartao.Cd_RecebivelCartao,")
        Sql.AppendLine("	     RecebivelCartao.Vl_Recebido")
        ' Example: a receivable stored at 100 with write-offs of 60 and 30 totals 90, so 100 <> 90
        ' holds and the row is kept. If Vl_Recebido is NULL, the comparison is unknown and that
        ' receivable is not selected.
        Sql.AppendLine("HAVING   RecebivelCartao.Vl_Recebido <> IsNull(Sum(BaixaRecebivelCartao.Vl_Recebido),0)")
        ' Overwrites only the receivables captured in #CorrigirVlRecebido, setting Vl_Recebido to
        ' the write-off total, so their stored amount matches their write-offs.
        Sql.AppendLine("UPDATE   RecebivelCartao")
        Sql.AppendLine("SET      Vl_Recebido = #CorrigirVlRecebido.Vl_RecebidoNaBaixa")
        Sql.AppendLine("FROM     #CorrigirVlRecebido")
        Sql.AppendLine("         INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = #CorrigirVlRecebido.Cd_PessoaUsuaria")
        Sql.AppendLine("		            And RecebivelCartao.Cd_RecebivelCartao = #CorrigirVlRecebido.Cd_RecebivelCartao")
        Sql.AppendLine("if object_id('tempdb..#CorrigirVlRecebido') is not null")
        Sql.AppendLine("   drop table #CorrigirVlRecebido")
        Sql.AppendLine("")

        ' The caller receives the whole script as one string, with its temporary tables dropped at
        ' the end of the script.
        Return Sql.ToString
    End Function

#End Region

End Class
