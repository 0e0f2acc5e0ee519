' Builds the T-SQL batches that update the database to version 1666, split into three functions
' that each fill a StringBuilder line by line and return the text for a caller to run. Part 1
' re-seeds two counters in SequenciadorGeral from the current Receita data. Part 2 adjusts report
' 298 and registers reports 299 and 300 with where they are shown. Part 3 adds an index to
' Abastecimento. The functions share no state, and each insert or create is wrapped in an
' existence check so that running a batch again adds no duplicate rows or indexes.
Imports System.Text

Partial Friend Class ParametroDALSQL

#Region "Comandos de atualização de estrutura do banco"

#Region "1666"

#Region "Parte1"

    ''' <summary>
    ''' Makes sure the counter rows for No_Receita and Cd_SeqReceita exist, then sets each counter
    ''' to one past the highest value already stored in Receita.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte1SQL() As String
        Dim sql As New StringBuilder()

        ' In T-SQL an If with no Begin/End guards only the next statement, so only the Insert
        ' below is skipped when the row already exists.
        sql.AppendLine("If Not Exists(Select * From  SequenciadorGeral Where Nm_Atributo = 'No_Receita')")
        ' The Values list has no column names, so it depends on the column order of
        ' SequenciadorGeral; the 1 put here is replaced by the Update that follows.
        sql.AppendLine("Insert Into SequenciadorGeral Values('No_Receita',1,0,0,0)")
        sql.AppendLine("")
        sql.AppendLine("if Not Exists(Select * From  SequenciadorGeral Where Nm_Atributo = 'Cd_SeqReceita')")
        sql.AppendLine("Insert Into SequenciadorGeral Values('Cd_SeqReceita',1,0,0,0)")
        sql.AppendLine("")
        ' The Updates must come after both Inserts; on a database that lacks the rows, running
        ' them first would change nothing.
        sql.AppendLine("UpDate SequenciadorGeral")
        ' IsNull covers an empty Receita: with no rows Max gives NULL and the counter becomes 1;
        ' with a highest No_Receita of 41 it becomes 42.
        sql.AppendLine("Set   No_Sequencial = (Select IsNull(Max(No_Receita),0) + 1 From Receita)")
        sql.AppendLine("Where  Nm_Atributo = 'No_Receita'")
        sql.AppendLine("")
        sql.AppendLine("UpDate SequenciadorGeral")
        sql.AppendLine("Set   No_Sequencial = (Select IsNull(Max(Cd_SeqReceita),0) + 1 From Receita)")
        sql.AppendLine("Where  Nm_Atributo = 'Cd_SeqReceita'")
        sql.AppendLine("")

        Return sql.ToString()
    End Function

#End Region

#Region "Parte2"

    ''' <summary>
    ''' Renames report 298 and clears its grouping, then adds reports 299 and 300 for user 1, each
    ''' with a display entry under 'Transacao Beblue'. The two Updates are not guarded but give the
    ''' same result when run again.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte2SQL() As String
        Dim sql As New StringBuilder()

        sql.AppendLine("Update LocalRelatorioMostrado")
        sql.AppendLine("Set Ds_Relatorio = 'Acúmulos Beblue sintético, totalizado por CPF'")
        sql.AppendLine("WHERE  Cd_Relatorio = 298")
        sql.AppendLine("")
        sql.AppendLine("Update Relatorio")
        sql.AppendLine("Set Ds_Agrupamento = '-'")
        sql.AppendLine("WHERE  Cd_Relatorio = 298 ")
        sql.AppendLine("")
        ' The check looks only at user and report code, so an existing row for report 299 is left
        ' as it is even if its other columns differ from the values below.
        sql.AppendLine("If Not Exists(Select * From  Relatorio Where Cd_PessoaUsuaria = 1 And Cd_Relatorio = 299)")
        sql.AppendLine("INSERT INTO Relatorio")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Relatorio")
        sql.AppendLine("           ,Cd_FiltroRelatorio")
        sql.AppendLine("           ,Nm_ArquivoRelatorio")
        sql.AppendLine("           ,Ds_Agrupamento")
        sql.AppendLine("           ,Ds_Aplicacao")
        sql.AppendLine("           ,Ic_Ativo")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,No_Atualizacao")
        sql.AppendLine("           ,No_BDFezAtualizacao")
        sql.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        sql.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        sql.AppendLine("           ,Ic_ExigirSincronizacao")
        sql.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        sql.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        sql.AppendLine("           ,Ds_CampoFiltroNaoAtribuirParametro)")
        sql.AppendLine("     VALUES")
        ' Values follow the column list in order: No_Atualizacao is NULL,
        ' Ds_CamposFiltrosDesabilitar is empty, and DtInicial and DtFinal go in
        ' Ds_CamposFiltrosObrigatorio.
        sql.AppendLine("           (1,299,1,'RelAcumuloBeblue02.rpt','-','Analisar acumulos de cashback Beblue',1,0,NULL,0,0,0,0,'','DtInicial,DtFinal','')")
        sql.AppendLine("")
        ' This check also includes the display location, so report 299 can have other locations
        ' without blocking this insert.
        sql.AppendLine("If Not Exists(Select * From  LocalRelatorioMostrado Where Cd_PessoaUsuaria = 1 And  Cd_Relatorio = 299 And Ds_LocalRelatorio ='Transacao Beblue')")
        sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Relatorio")
        sql.AppendLine("           ,Ds_LocalRelatorio")
        sql.AppendLine("           ,Ds_Relatorio")
        sql.AppendLine("           ,Ic_UtilizadoSistema01")
        sql.AppendLine("           ,Ic_UtilizadoSistema05)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (1,299,'Transacao Beblue','Acúmulos Beblue sintético, totalizado por Operador de caixa',1,1)")
        sql.AppendLine("")
        ' Report 300 follows the same pattern as 299 but uses its own .rpt file and description.
        sql.AppendLine("If Not Exists(Select * From  Relatorio Where Cd_PessoaUsuaria = 1 And Cd_Relatorio = 300)")
        sql.AppendLine("INSERT INTO Relatorio")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Relatorio")
        sql.AppendLine("           ,Cd_FiltroRelatorio")
        sql.AppendLine("           ,Nm_ArquivoRelatorio")
        sql.AppendLine("           ,Ds_Agrupamento")
        sql.AppendLine("           ,Ds_Aplicacao")
        sql.AppendLine("           ,Ic_Ativo")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,No_Atualizacao")
        sql.AppendLine("           ,No_BDFezAtualizacao")
        sql.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        sql.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        sql.AppendLine("           ,Ic_ExigirSincronizacao")
        sql.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        sql.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        sql.AppendLine("           ,Ds_CampoFiltroNaoAtribuirParametro)")
        sql.AppendLine("     VALUES")
        sql.AppendLine("           (1,300,1,'RelResgateBeblue.rpt','-','Analisar resgate de cashback Beblue',1,0,NULL,0,0,0,0,'','DtInicial,DtFinal','')")
        sql.AppendLine("")
        sql.AppendLine("If Not Exists(Select * From  LocalRelatorioMostrado Where Cd_PessoaUsuaria = 1 And  Cd_Relatorio = 300 And Ds_LocalRelatorio ='Transacao Beblue')")
        sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Relatorio")
        sql.AppendLine("           ,Ds_LocalRelatorio")
        sql.AppendLine("           ,Ds_Relatorio")
        sql.AppendLine("           ,Ic_UtilizadoSistema01")
        sql.AppendLine("           ,Ic_UtilizadoSistema05)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (1,300,'Transacao Beblue','Resgate Beblue sintético, totalizado por Operador de caixa',1,1)")
        sql.AppendLine("")

        Return sql.ToString()
    End Function

#End Region

#Region "Parte3"

    ''' <summary>
    ''' Creates a nonclustered index on Abastecimento keyed by user, nozzle and end time. It also
    ''' includes the origin and meter-sequence columns, so queries on those keys can read them from
    ''' the index.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1666Parte3SQL() As String
        Dim sql As New StringBuilder()

        ' sys.indexes is searched by name across every table in the database, so an index named
        ' Abastecimento_21 on any table stops this one from being created.
        sql.AppendLine("If Not EXISTS(SELECT * FROM Sys.indexes WHERE name = 'Abastecimento_21')")
        sql.AppendLine("CREATE NONCLUSTERED INDEX Abastecimento_21")
        sql.AppendLine("On Abastecimento (Cd_PessoaUsuaria,Cd_Bico,Dt_Termino)")
        sql.AppendLine("INCLUDE(Tp_OrigemRegistro, No_SequenciaDeEncerrante)")
        sql.AppendLine("")

        Return sql.ToString()
    End Function

#End Region

#End Region

#End Region

End Class
