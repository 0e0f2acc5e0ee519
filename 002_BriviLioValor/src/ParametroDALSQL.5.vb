' Builds, as text only, a SQL Server script that registers five report definitions (codes 264 to
' 268) for the rows of EmpresaUsuaria and then adds the nullable bit column Ic_Sincronizado to
' MensagemModuloSistema. The one method shares no state: it appends each statement to a local
' StringBuilder in a fixed order and returns the whole script as one string, so all six guarded
' statements go to the server as a single batch. Each statement carries its own existence check,
' so once every step has applied, running the returned script again changes nothing.
Partial Friend Class ParametroDALSQL

    ''' <summary>
    ''' Takes no input and opens no connection; it only concatenates fixed SQL text, so every call
    ''' returns the same string and running it is left to the caller.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1371Parte1Sql() As String
        ' AppendLine ends each fragment with a line break, which is what keeps tokens apart
        ' between fragments; with no GO or semicolon appended, each IF governs only the single
        ' INSERT or ALTER that follows it.
        Dim sql As New System.Text.StringBuilder

        ' The guard looks across all companies: if any Relatorio row with code 264 exists for any
        ' Cd_PessoaUsuaria, the whole INSERT is skipped. Example: 3 companies, one of which
        ' already has 264, gives 0 inserted rows, so the other two still lack the report.
        sql.AppendLine("If Not Exists (Select * From   Relatorio Where  Cd_Relatorio = 264)")
        sql.AppendLine("INSERT INTO Relatorio")
        sql.AppendLine("            (Cd_PessoaUsuaria,Cd_Relatorio,Cd_FiltroRelatorio,Ds_LocalRelatorio,Nm_ArquivoRelatorio,Ds_Relatorio,")
        sql.AppendLine("            Ds_Agrupamento,Ds_Aplicacao,Ic_Ativo,No_ExecutarAntesChamadaRelatorio,Ic_AlertarSobreFechamentoDiarioAtrasado,No_LocalChamada,Ic_UtilizadoSistema01,Ic_UtilizadoSistema02,Ic_UtilizadoSistema03,Ic_UtilizadoSistema04,Ic_UtilizadoSistema05)")
        ' Apart from the company key, every selected value is a constant, so each company receives
        ' an identical definition: Ic_UtilizadoSistema01 is 1 and the flags 02 to 05 are written
        ' as explicit NULLs.
        sql.AppendLine("SELECT      EmpresaUsuaria.Cd_PessoaUsuaria,")
        sql.AppendLine("            264 As Cd_Relatorio,")
        sql.AppendLine("            1 As Cd_FiltroRelatorio,")
        sql.AppendLine("            'PDV' As Ds_LocalRelatorio,")
        sql.AppendLine("            'TransacaoTEF01.rpt' As Nm_ArquivoRelatorio,")
        sql.AppendLine("            'Transação TEF' As Ds_Relatorio,")
        sql.AppendLine("            '-' As Ds_Agrupamento,")
        sql.AppendLine("            NULL As Ds_Aplicacao,")
        sql.AppendLine("            1 As Ic_Ativo,")
        sql.AppendLine("            NULL As No_ExecutarAntesChamadaRelatorio,")
        sql.AppendLine("            NULL As Ic_AlertarSobreFechamentoDiarioAtrasado,")
        sql.AppendLine("            1 As No_LocalChamada,")
        sql.AppendLine("            1 AS Ic_UtilizadoSistema01,")
        sql.AppendLine("            NULL AS Ic_UtilizadoSistema02,")
        sql.AppendLine("            NULL AS Ic_UtilizadoSistema03,")
        sql.AppendLine("            NULL AS Ic_UtilizadoSistema04,")
        sql.AppendLine("            NULL As Ic_UtilizadoSistema05")

        ' Anti-join: the LEFT JOIN keeps every company, and the IS NULL filter keeps only those
        ' with no code-264 row, yielding one new row per such company. With 3 companies and no 264
        ' rows anywhere, 3 rows are inserted.
        sql.AppendLine("FROM        EmpresaUsuaria")
        sql.AppendLine("            LEFT JOIN Relatorio ON Relatorio.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        sql.AppendLine("                   And Cd_Relatorio = 264")
        sql.AppendLine("WHERE       Relatorio.Cd_Relatorio IS NULL")

        ' Same shape as 264; this entry and 266 share filter 28, the local description and the
        ' grouping, and differ only in Nm_ArquivoRelatorio and Ds_Relatorio.
        sql.AppendLine("If Not Exists (Select * From   Relatorio Where  Cd_Relatorio = 265)")
        sql.AppendLine("INSERT INTO Relatorio")
        sql.AppendLine("            (Cd_PessoaUsuaria,Cd_Relatorio,Cd_FiltroRelatorio,Ds_LocalRelatorio,Nm_ArquivoRelatorio,Ds_Relatorio,")
        sql.AppendLine("            Ds_Agrupamento,Ds_Aplicacao,Ic_Ativo,No_ExecutarAntesChamadaRelatorio,Ic_AlertarSobreFechamentoDiarioAtrasado,No_LocalChamada,Ic_UtilizadoSistema01,Ic_UtilizadoSistema02,Ic_UtilizadoSistema03,Ic_UtilizadoSistema04,Ic_UtilizadoSistema05)")
        sql.AppendLine("SELECT      EmpresaUsuaria.Cd_PessoaUsuaria,")
        sql.AppendLine("            265 As Cd_Relatorio,")
        sql.AppendLine("            28 As Cd_FiltroRelatorio,")
        sql.AppendLine("            'Margem de contribuicao' As Ds_LocalRelatorio,")
        sql.AppendLine("            'RelKardex09C-PorCliente.rpt' As Nm_ArquivoRelatorio,")
        sql.AppendLine("            'Margem de Contribuição,por período de abertura de caixa' As Ds_Relatorio,")
        sql.AppendLine("            'Cliente e Produto' As Ds_Agrupamento,")
        sql.AppendLine("            NULL As Ds_Aplicacao,")
        sql.AppendLine("            1 As Ic_Ativo,")
        sql.AppendLine("            NULL As No_ExecutarAntesChamadaRelatorio,")
        sql.AppendLine("            NULL As Ic_AlertarSobreFechamentoDiarioAtrasado,")
        sql.AppendLine("            1 As No_LocalChamada,")
        sql.AppendLine("            1 AS Ic_UtilizadoSistema01,")
        sql.AppendLine("            NULL AS Ic_UtilizadoSistema02,")
        sql.AppendLine("            NULL AS Ic_UtilizadoSistema03,")
        sql.AppendLine("            NULL AS Ic_UtilizadoSistema04,")
        sql.AppendLine("            NULL As Ic_UtilizadoSistema05")
        sql.AppendLine("FROM        EmpresaUsuaria")
        sql.AppendLine("            LEFT JOIN Relatorio ON Relatorio.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        sql.AppendLine("                   And Cd_Relatorio = 265")
        sql.AppendLine("WHERE       Relatorio.Cd_Relatorio IS NULL")

        ' The report code appears three times per block, in the guard, the selected Cd_Relatorio
        ' and the join condition; all three must match, or the guard or the anti-join tests a
        ' different code than the one inserted and rows can be skipped or duplicated.
        sql.AppendLine("If Not Exists (Select * From   Relatorio Where  Cd_Relatorio = 266)")
        sql.AppendLine("INSERT INTO Relatorio")
        sql.AppendLine("            (Cd_PessoaUsuaria,Cd_Relatorio,Cd_FiltroRelatorio,Ds_LocalRelatorio,Nm_ArquivoRelatorio,Ds_Relatorio,")
        sql.AppendLine("            Ds_Agrupamento,Ds_Aplicacao,Ic_Ativo,No_ExecutarAntesChamadaRelatorio,Ic_AlertarSobreFechamentoDiarioAtrasado,No_LocalChamada,Ic_UtilizadoSistema01,Ic_UtilizadoSistema02,Ic_UtilizadoSistema03,Ic_UtilizadoSistema04,Ic_UtilizadoSistema05)")
        sql.AppendLine("SELECT      EmpresaUsuaria.Cd_PessoaUsuaria,")
        sql.AppendLine("            266 As Cd_Relatorio,")
        sql.AppendLine("            28 As Cd_FiltroRelatorio,")
        sql.AppendLine("            'Margem de contribuicao' As Ds_LocalRelatorio,")
        sql.AppendLine("            'RelKardex09B-PorCliente.rpt' As Nm_ArquivoRelatorio,")
        sql.AppendLine("            'Margem de Contribuição,por período de emissão' As Ds_Relatorio,")
        sql.AppendLine("            'Cliente e Produto' As Ds_Agrupamento,")
        sql.AppendLine("            NULL As Ds_Aplicacao,")
        sql.AppendLine("            1 As Ic_Ativo,")
        sql.AppendLine("            NULL As No_ExecutarAntesChamadaRelatorio,")
        sql.AppendLine("            NULL As Ic_AlertarSobreFechamentoDiarioAtrasado,")
        sql.AppendLine("            1 As No_LocalChamada,")
        sql.AppendLine("            1 AS Ic_UtilizadoSistema01,")
        sql.AppendLine("            NULL AS Ic_UtilizadoSistema02,")
        sql.AppendLine("            NULL AS Ic_UtilizadoSistema03,")
        sql.AppendLine("            NULL AS Ic_UtilizadoSistema04,")
        sql.AppendLine("            NULL As Ic_UtilizadoSistema05")
        sql.AppendLine("FROM        EmpresaUsuaria")
        sql.AppendLine("            LEFT JOIN Relatorio ON Relatorio.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        sql.AppendLine("                   And Cd_Relatorio = 266")
        sql.AppendLine("WHERE       Relatorio.Cd_Relatorio IS NULL")

        ' Entries 267 and 268 share the local description 'Apuracao ST' and the file prefix
        ' IcmsStdoEstoque; the leading spaces on their SELECT, FROM and WHERE fragments are plain
        ' whitespace to the server.
        sql.AppendLine("If Not Exists (Select * From   Relatorio Where  Cd_Relatorio = 267)")
        sql.AppendLine("INSERT INTO Relatorio")
        sql.AppendLine("            (Cd_PessoaUsuaria,Cd_Relatorio,Cd_FiltroRelatorio,Ds_LocalRelatorio,Nm_ArquivoRelatorio,Ds_Relatorio,")
        sql.AppendLine("            Ds_Agrupamento,Ds_Aplicacao,Ic_Ativo,No_ExecutarAntesChamadaRelatorio,Ic_AlertarSobreFechamentoDiarioAtrasado,No_LocalChamada,Ic_UtilizadoSistema01,Ic_UtilizadoSistema02,Ic_UtilizadoSistema03,Ic_UtilizadoSistema04,Ic_UtilizadoSistema05)")
        sql.AppendLine(" SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        sql.AppendLine("            267 As Cd_Relatorio,")
        sql.AppendLine("            1 As Cd_FiltroRelatorio,")
        sql.AppendLine("            'Apuracao ST' As Ds_LocalRelatorio,")
        sql.AppendLine("            'IcmsStdoEstoque01.rpt' As Nm_ArquivoRelatorio,")
        sql.AppendLine("            'Apuração de ICMS ST Analítico' As Ds_Relatorio,")
        sql.AppendLine("            'Código e Produto' As Ds_Agrupamento,")
        sql.AppendLine("            NULL As Ds_Aplicacao,")
        sql.AppendLine("            1 As Ic_Ativo,")
        sql.AppendLine("            NULL As No_ExecutarAntesChamadaRelatorio,")
        sql.AppendLine("            NULL As Ic_AlertarSobreFechamentoDiarioAtrasado,")
        sql.AppendLine("            1 As No_LocalChamada,")
        sql.AppendLine("            1 AS Ic_UtilizadoSistema01,")
        sql.AppendLine("            NULL AS Ic_UtilizadoSistema02,")
        sql.AppendLine("            NULL AS Ic_UtilizadoSistema03,")
        sql.AppendLine("            NULL AS Ic_UtilizadoSistema04,")
        sql.AppendLine("            NULL As Ic_UtilizadoSistema05")
        sql.AppendLine(" FROM       EmpresaUsuaria")
        sql.AppendLine("            LEFT JOIN Relatorio ON Relatorio.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        sql.AppendLine("                   And Cd_Relatorio = 267")
        sql.AppendLine(" WHERE      Relatorio.Cd_Relatorio IS NULL")


        ' Like 264, entry 268 uses filter 1 and '-' as its grouping, while 267 groups by 'Código e
        ' Produto'.
        sql.AppendLine("If Not Exists (Select * From   Relatorio Where  Cd_Relatorio = 268)")
        sql.AppendLine("INSERT INTO Relatorio")
        sql.AppendLine("            (Cd_PessoaUsuaria,Cd_Relatorio,Cd_FiltroRelatorio,Ds_LocalRelatorio,Nm_ArquivoRelatorio,Ds_Relatorio,")
        sql.AppendLine("            Ds_Agrupamento,Ds_Aplicacao,Ic_Ativo,No_ExecutarAntesChamadaRelatorio,Ic_AlertarSobreFechamentoDiarioAtrasado,No_LocalChamada,Ic_UtilizadoSistema01,Ic_UtilizadoSistema02,Ic_UtilizadoSistema03,Ic_UtilizadoSistema04,Ic_UtilizadoSistema05)")
        sql.AppendLine(" SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        sql.AppendLine("            268 As Cd_Relatorio,")
        sql.AppendLine("            1 As Cd_FiltroRelatorio,")
        sql.AppendLine("            'Apuracao ST' As Ds_LocalRelatorio,")
        sql.AppendLine("            'IcmsStdoEstoque02.rpt' As Nm_ArquivoRelatorio,")
        sql.AppendLine("            'Apuração de ICMS ST Sintético' As Ds_Relatorio,")
        sql.AppendLine("            '-' As Ds_Agrupamento,")
        sql.AppendLine("            NULL As Ds_Aplicacao,")
        sql.AppendLine("            1 As Ic_Ativo,")
        sql.AppendLine("            NULL As No_ExecutarAntesChamadaRelatorio,")
        sql.AppendLine("            NULL As Ic_AlertarSobreFechamentoDiarioAtrasado,")
        sql.AppendLine("            1 As No_LocalChamada,")
        sql.AppendLine("            1 AS Ic_UtilizadoSistema01,")
        sql.AppendLine("            NULL AS Ic_UtilizadoSistema02,")
        sql.AppendLine("            NULL AS Ic_UtilizadoSistema03,")
        sql.AppendLine("            NULL AS Ic_UtilizadoSistema04,")
        sql.AppendLine("            NULL As Ic_UtilizadoSistema05")
        sql.AppendLine(" FROM       EmpresaUsuaria")
        sql.AppendLine("            LEFT JOIN Relatorio ON Relatorio.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        sql.AppendLine("                   And Cd_Relatorio = 268")
        sql.AppendLine(" WHERE      Relatorio.Cd_Relatorio IS NULL")
        ' The empty line only puts a blank separator before the schema step and has no effect on
        ' execution.
        sql.AppendLine("")


        ' The check matches by table name and column name without a schema, so a table of the same
        ' name in any schema that already has Ic_Sincronizado also causes the ALTER to be skipped.
        sql.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'MensagemModuloSistema'")
        sql.AppendLine("                                                              And COLUMN_NAME = 'Ic_Sincronizado')")
        ' Because the column is added as NULL, existing rows need no default value. SQL Server
        ' compiles a batch before running it, so a statement appended after this one that
        ' referenced Ic_Sincronizado could fail to compile.
        sql.AppendLine("Alter table MensagemModuloSistema")
        sql.AppendLine("Add Ic_Sincronizado Bit NULL")
        sql.AppendLine("")

        ' ToString joins every appended fragment in the order it was added, and the script ends
        ' with a line break.
        Return sql.ToString
    End Function

End Class
