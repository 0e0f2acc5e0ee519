' Builds T-SQL batches as plain strings for two numbered database update steps; the functions only
' return the text and do not execute it.
Imports BriviLio.Valor.Comum
Imports System
Imports System.Text
Imports Newtonsoft.Json

Partial Friend Class ParametroDALSQL

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1558Parte1SQL() As String
        Dim strSQL As New Text.StringBuilder()
        ' The join on both Cd_PessoaUsuaria and Cd_Relatorio picks only the LocalRelatorioMostrado
        ' rows that belong to reports with this file name.
        strSQL.AppendLine("DELETE LocalRelatorioMostrado")
        strSQL.AppendLine("FROM   Relatorio")
        strSQL.AppendLine("       INNER JOIN LocalRelatorioMostrado ON LocalRelatorioMostrado.Cd_PessoaUsuaria = Relatorio.Cd_PessoaUsuaria")
        strSQL.AppendLine(vbTab & "              And LocalRelatorioMostrado.Cd_Relatorio = Relatorio.Cd_Relatorio")
        strSQL.AppendLine("WHERE  Relatorio.Nm_ArquivoRelatorio = 'IcmsStdoEstoque02valido.rpt'")
        strSQL.AppendLine("")
        ' Must run after the first statement, which finds its rows through Relatorio; reversed,
        ' that join would match nothing and those rows would stay.
        strSQL.AppendLine("DELETE Relatorio")
        strSQL.AppendLine("FROM   Relatorio")
        strSQL.AppendLine("WHERE  Relatorio.Nm_ArquivoRelatorio = 'IcmsStdoEstoque02valido.rpt'")
        strSQL.AppendLine("")
        Return strSQL.ToString
    End Function ' _obterComandoAtualizarEstruturaDoBancoParaVersao1558Parte1SQL

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1559Parte1SQL() As String
        Dim strSQL As New Text.StringBuilder()
        strSQL.AppendLine("UPDATE NotaSaida")
        ' Fills Cd_Destinatario from Cd_Pessoa only where it is still NULL, so existing
        ' destinations are kept and a second run changes no rows.
        strSQL.AppendLine("SET    Cd_Destinatario = Cd_Pessoa")
        strSQL.AppendLine("WHERE  Cd_Pessoa IS NOT NULL")
        strSQL.AppendLine("       AND Cd_Destinatario Is NULL")
        strSQL.AppendLine("")
        Return strSQL.ToString
    End Function ' _obterComandoAtualizarEstruturaDoBancoParaVersao1559Parte1SQL

End Class 'ParametroDALSQL
