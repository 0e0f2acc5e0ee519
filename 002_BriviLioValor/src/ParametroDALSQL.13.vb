' Builds T-SQL upgrade scripts as text, one shared method per database version, and returns them
' without running them. Each method appends statements to a StringBuilder in a fixed order and
' returns the joined text. Column additions and report inserts are guarded by existence checks, so
' running a script again does not add duplicates. The unguarded statements only overwrite values
' or reapply permissions, so they give the same result each time.
Partial Friend Class ParametroDALSQL

#Region "Atualizacao do Banco de Dados"

    ''' <summary>
    ''' The script has these steps in order: add a nullable date column to NotaSaida, register
    ''' report 270, rename report 176, register report 271, raise the minimum client versions in
    ''' Parametro to 1388, and deny write and alter rights on two tables to the principals suporteN1
    ''' and suporteN2.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1388Sql() As String

        Dim sb As New Text.StringBuilder

        ' The check looks up the column in INFORMATION_SCHEMA.COLUMNS and matches only on table
        ' and column name, not on schema. If the column is already present, the ALTER is skipped.
        sb.AppendLine("If Not EXISTS(SELECT *")
        sb.AppendLine("              From  INFORMATION_SCHEMA.COLUMNS")
        sb.AppendLine("              Where TABLE_NAME = 'NotaSaida'")
        sb.AppendLine("                    And COLUMN_NAME = 'Dt_EfetuadoFaturamento')")
        sb.AppendLine("ALTER TABLE NotaSaida")
        sb.AppendLine("ADD Dt_EfetuadoFaturamento Date NULL")
        sb.AppendLine("")
        ' The guard tests for code 270 across all rows. If any user already has report 270, no
        ' rows are inserted for any user, even a user that lacks it.
        sb.AppendLine("IF NOT EXISTS(SELECT * FROM Relatorio WHERE Cd_Relatorio = 270)")
        sb.AppendLine("INSERT INTO Relatorio")
        sb.AppendLine("           (Cd_PessoaUsuaria,")
        sb.AppendLine("		   Cd_Relatorio,")
        sb.AppendLine("		   Cd_FiltroRelatorio,")
        sb.AppendLine("		   Ds_LocalRelatorio,")
        sb.AppendLine("		   Nm_ArquivoRelatorio,")
        sb.AppendLine("		   Ds_Relatorio,")
        sb.AppendLine("		   Ds_Agrupamento,")
        sb.AppendLine("		   Ds_Aplicacao,")
        sb.AppendLine("		   Ic_Ativo,")
        sb.AppendLine("		   No_ExecutarAntesChamadaRelatorio,")
        sb.AppendLine("		   No_LocalChamada,")
        sb.AppendLine("		   Ic_UtilizadoSistema01,")
        sb.AppendLine("		   Ic_UtilizadoSistema02,")
        sb.AppendLine("		   Ic_UtilizadoSistema03,")
        sb.AppendLine("		   Ic_UtilizadoSistema04,")
        sb.AppendLine("		   Ic_UtilizadoSistema05)")
        ' The INSERT...SELECT adds one Relatorio row per row in EmpresaUsuaria, copying only
        ' Cd_PessoaUsuaria and using constants for every other column. For example, three
        ' EmpresaUsuaria rows give three rows with code 270. An empty EmpresaUsuaria inserts
        ' nothing.
        sb.AppendLine("SELECT     Cd_PessoaUsuaria,")
        sb.AppendLine("           270 As Cd_Relatorio, ")
        sb.AppendLine("	       1 As Cd_FiltroRelatorio,")
        sb.AppendLine("	       'Caixa venda' As Ds_LocalRelatorio,")
        sb.AppendLine("	       'RelVendaLmcXVendaCaixa.rpt' As Nm_ArquivoRelatorio,")
        sb.AppendLine("	       'Venda de Combustível Caixa X LMC' As Ds_Relatorio,")
        sb.AppendLine("	       '-' As Ds_Agrupamento,")
        sb.AppendLine("	       NULL As Ds_Aplicacao,")
        sb.AppendLine("	       1 As Ic_Ativo,")
        sb.AppendLine("	       NULL As No_ExecutarAntesChamadaRelatorio,")
        sb.AppendLine("	       1 As No_LocalChamada,")
        sb.AppendLine("	       1 As Ic_UtilizadoSistema01,")
        sb.AppendLine("	       NULL As Ic_UtilizadoSistema02,")
        sb.AppendLine("	       NULL As Ic_UtilizadoSistema03,")
        sb.AppendLine("	       NULL As Ic_UtilizadoSistema04,")
        sb.AppendLine("	       NULL As Ic_UtilizadoSistema05")
        sb.AppendLine("FROM       EmpresaUsuaria")
        sb.AppendLine("")
        ' This update has no guard and always rewrites the description of report 176. Running it
        ' again leaves the same text in place.
        sb.AppendLine("UPDATE Relatorio")
        sb.AppendLine("SET    Ds_Relatorio = 'Venda por Grupo - Analítico, período de emissão (Cupom Fiscal e Nfce)'")
        sb.AppendLine("WHERE  Cd_Relatorio = 176")
        sb.AppendLine("")
        ' Report 271 follows the same pattern as report 270 above, with the same per-user row
        ' creation and the same all-or-nothing guard. Only the code, location, file name and
        ' description differ.
        sb.AppendLine("IF NOT EXISTS(SELECT * FROM Relatorio WHERE Cd_Relatorio = 271)")
        sb.AppendLine("INSERT INTO Relatorio")
        sb.AppendLine("           (Cd_PessoaUsuaria,")
        sb.AppendLine("		   Cd_Relatorio,")
        sb.AppendLine("		   Cd_FiltroRelatorio,")
        sb.AppendLine("		   Ds_LocalRelatorio,")
        sb.AppendLine("		   Nm_ArquivoRelatorio,")
        sb.AppendLine("		   Ds_Relatorio,")
        sb.AppendLine("		   Ds_Agrupamento,")
        sb.AppendLine("		   Ds_Aplicacao,")
        sb.AppendLine("		   Ic_Ativo,")
        sb.AppendLine("		   No_ExecutarAntesChamadaRelatorio,")
        sb.AppendLine("		   No_LocalChamada,")
        sb.AppendLine("		   Ic_UtilizadoSistema01,")
        sb.AppendLine("		   Ic_UtilizadoSistema02,")
        sb.AppendLine("		   Ic_UtilizadoSistema03,")
        sb.AppendLine("		   Ic_UtilizadoSistema04,")
        sb.AppendLine("		   Ic_UtilizadoSistema05)")
        sb.AppendLine("SELECT     Cd_PessoaUsuaria,")
        sb.AppendLine("           271 As Cd_Relatorio, ")
        sb.AppendLine("	       1 As Cd_FiltroRelatorio,")
        sb.AppendLine("	       'Apuracao ST' As Ds_LocalRelatorio,")
        sb.AppendLine("	       'IcmsStdoEstoqueInicial01.rpt' As Nm_ArquivoRelatorio,")
        sb.AppendLine("	       'ICMS ST do estoque Inicial (valores e origem)' As Ds_Relatorio,")
        sb.AppendLine("	       '-' As Ds_Agrupamento,")
        sb.AppendLine("	       NULL As Ds_Aplicacao,")
        sb.AppendLine("	       1 As Ic_Ativo,")
        sb.AppendLine("	       NULL As No_ExecutarAntesChamadaRelatorio,")
        sb.AppendLine("	       1 As No_LocalChamada,")
        sb.AppendLine("	       1 As Ic_UtilizadoSistema01,")
        sb.AppendLine("	       NULL As Ic_UtilizadoSistema02,")
        sb.AppendLine("	       NULL As Ic_UtilizadoSistema03,")
        sb.AppendLine("	       NULL As Ic_UtilizadoSistema04,")
        sb.AppendLine("	       NULL As Ic_UtilizadoSistema05")
        sb.AppendLine("FROM       EmpresaUsuaria")
        sb.AppendLine("")
        ' There is no WHERE clause, so all three minimum-version columns are set to 1388 on every
        ' Parametro row.
        sb.AppendLine("UpDate Parametro")
        sb.AppendLine("Set    No_VersaoMinimaPermitidaRetFiscal = 1388")
        sb.AppendLine("      ,No_VersaoMinimaPermitidaRetGerencial =1388")
        sb.AppendLine("      ,No_VersaoMinimaPermitidaPDV = 1388")
        sb.AppendLine("")
        ' The DENY statements have no existence guard. Issuing them again only reapplies the same
        ' denials, so reruns are harmless as long as the principal exists.
        sb.AppendLine("DENY ALTER  ON LogSincronizacao TO suporteN1")
        sb.AppendLine("DENY UPDATE ON LogSincronizacao TO suporteN1")
        sb.AppendLine("DENY DELETE ON LogSincronizacao TO suporteN1")
        sb.AppendLine("DENY INSERT ON LogSincronizacao TO suporteN1")
        sb.AppendLine("")
        sb.AppendLine("DENY ALTER  ON LogSincronizacao TO suporteN2")
        sb.AppendLine("DENY UPDATE ON LogSincronizacao TO suporteN2")
        sb.AppendLine("DENY DELETE ON LogSincronizacao TO suporteN2")
        sb.AppendLine("DENY INSERT ON LogSincronizacao TO suporteN2")
        sb.AppendLine("")
        ' The later blocks deny rights on NotaSaida and ItemNotaSaida only to suporteN1. Unlike
        ' LogSincronizacao, these tables get no DENY statements for suporteN2.
        sb.AppendLine("DENY ALTER  ON NotaSaida TO suporteN1")
        sb.AppendLine("DENY UPDATE ON NotaSaida TO suporteN1")
        sb.AppendLine("DENY DELETE ON NotaSaida TO suporteN1")
        sb.AppendLine("DENY INSERT ON NotaSaida TO suporteN1")
        sb.AppendLine("")
        sb.AppendLine("DENY ALTER  ON ItemNotaSaida TO suporteN1")
        sb.AppendLine("DENY UPDATE ON ItemNotaSaida TO suporteN1")
        sb.AppendLine("DENY DELETE ON ItemNotaSaida TO suporteN1")
        sb.AppendLine("DENY INSERT ON ItemNotaSaida TO suporteN1")
        sb.AppendLine("")

        Return sb.ToString()

    End Function

	''' <summary>
	''' The steps are: add a text column to Abastecimento, register report 272 for each
	''' EmpresaUsuaria row, and add three mileage columns to NotaSaida. Each step has its own
	''' existence guard.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1400Sql() As String

		Dim sb As New Text.StringBuilder

		' The check uses the same INFORMATION_SCHEMA lookup as the 1388 script. It keeps
		' Nm_ComputadorMarcou from being added twice.
		sb.AppendLine("If Not Exists(Select *")
		sb.AppendLine("              From   INFORMATION_SCHEMA.COLUMNS")
		sb.AppendLine("              Where  TABLE_NAME = 'Abastecimento'")
		sb.AppendLine("                     And COLUMN_NAME = 'Nm_ComputadorMarcou')")
		sb.AppendLine("ALTER TABLE Abastecimento")
		sb.AppendLine("ADD Nm_ComputadorMarcou Varchar(50) NULL")

		' No blank line separates this block from the ALTER above, but T-SQL still parses the IF
		' as a new statement. The insert follows the same per-user pattern and whole-table guard
		' as reports 270 and 271.
		sb.AppendLine("IF NOT EXISTS(SELECT * FROM Relatorio WHERE Cd_Relatorio = 272)")
		sb.AppendLine("INSERT INTO Relatorio")
		sb.AppendLine("              (Cd_PessoaUsuaria,")
		sb.AppendLine("		       Cd_Relatorio,")
		sb.AppendLine("		       Cd_FiltroRelatorio,")
		sb.AppendLine("		       Ds_LocalRelatorio,")
		sb.AppendLine("		       Nm_ArquivoRelatorio,")
		sb.AppendLine("		       Ds_Relatorio,")
		sb.AppendLine("		       Ds_Agrupamento,")
		sb.AppendLine("		       Ds_Aplicacao,")
		sb.AppendLine("		       Ic_Ativo,")
		sb.AppendLine("		       No_ExecutarAntesChamadaRelatorio,")
		sb.AppendLine("		       No_LocalChamada,")
		sb.AppendLine("		       Ic_UtilizadoSistema01,")
		sb.AppendLine("		       Ic_UtilizadoSistema02,")
		sb.AppendLine("		       Ic_UtilizadoSistema03,")
		sb.AppendLine("		       Ic_UtilizadoSistema04,")
		sb.AppendLine("		       Ic_UtilizadoSistema05)")
		sb.AppendLine("SELECT         Cd_PessoaUsuaria,")
		sb.AppendLine("               272 As Cd_Relatorio, ")
		sb.AppendLine("	           1 As Cd_FiltroRelatorio,")
		sb.AppendLine("	           'Apuracao ST' As Ds_LocalRelatorio,")
		sb.AppendLine("	           'IcmsStdoEstoque03.rpt' As Nm_ArquivoRelatorio,")
		sb.AppendLine("	           'ICMS ST Nota Entrada' As Ds_Relatorio,")
		sb.AppendLine("	           '-' As Ds_Agrupamento,")
		sb.AppendLine("	           NULL As Ds_Aplicacao,")
		sb.AppendLine("	           1 As Ic_Ativo,")
		sb.AppendLine("	           NULL As No_ExecutarAntesChamadaRelatorio,")
		sb.AppendLine("	           1 As No_LocalChamada,")
		sb.AppendLine("	           1 As Ic_UtilizadoSistema01,")
		sb.AppendLine("	           NULL As Ic_UtilizadoSistema02,")
		sb.AppendLine("	           NULL As Ic_UtilizadoSistema03,")
		sb.AppendLine("	           NULL As Ic_UtilizadoSistema04,")
		sb.AppendLine("	           NULL As Ic_UtilizadoSistema05")
		sb.AppendLine("FROM           EmpresaUsuaria")

		sb.AppendLine("")
		' Only No_KmAnterior is checked, yet one ALTER adds three columns. If No_KmAnterior
		' already exists, none of the three are added. If it is missing but another of the columns
		' exists, the whole ALTER fails on the duplicate name.
		sb.AppendLine("If Not Exists(Select *")
		sb.AppendLine("              From   INFORMATION_SCHEMA.COLUMNS")
		sb.AppendLine("              Where  TABLE_NAME = 'NotaSaida'")
		sb.AppendLine("                     And COLUMN_NAME = 'No_KmAnterior')")
		sb.AppendLine("ALTER Table NotaSaida")
		' No_KmAnterior is declared NULL. The two money columns state no nullability, so they get
		' the server's default nullability setting.
		sb.AppendLine("ADD   No_KmAnterior int NULL,")
		sb.AppendLine("      Qt_MediaKmPorLitro money,")
		sb.AppendLine("	  Qt_KmRodado money")
		sb.AppendLine("")

		Return sb.ToString()
	End Function

#End Region

End Class
