' Builds T-SQL text for SPED PIS/COFINS records without running it, so each caller must bind
' @CdPessoaUsuaria, plus @DtInicial and @DtFinal for the sales batch. One batch totals sales from
' two tables through a temporary table. The other reads one company's registration data.
Imports System.Text

Partial Friend Class SpedCofinsDALSQL

#Region "REGISTRO 0111: DADOS COMPLEMENTARES DA ESCRITURAÇÃO FISCAL DIGITAL DE PIS/COFINS"

    ''' <summary>
    ''' Returns one batch that recreates #ValorVendas, inserts one sum per source table and selects
    ''' their total. ISNULL turns an empty source into 0, which the NOT NULL column requires.
    ''' </summary>
    Friend Shared Function _registroSped0111SQL() As String
        Dim Sql As New System.Text.StringBuilder
        ' Temp tables last for the whole session, so running this again on the same connection
        ' would fail at CREATE without this drop.
        Sql.AppendLine("If OBJECT_ID(N'tempdb..#ValorVendas', N'U') IS NOT NULL") 'Limpando o que sobrou de resíduo
        Sql.AppendLine("DROP TABLE #ValorVendas")

        Sql.AppendLine("")
        Sql.AppendLine("Create Table #ValorVendas")
        Sql.AppendLine("             (Vl_Venda money Not NULL)")
        Sql.AppendLine("")
        Sql.AppendLine("DELETE #ValorVendas")

        Sql.AppendLine("")
        Sql.AppendLine("INSERT INTO #ValorVendas")
        Sql.AppendLine("Select ISNULL(SUM(Vl_TotalLiquido), 0) As Vl_Venda")
        Sql.AppendLine("From   CupomFiscal")
        Sql.AppendLine("Where  CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' BETWEEN includes both ends of the date range.
        Sql.AppendLine("       And CupomFiscal.Dt_Movimento Between @DtInicial and @DtFinal")
        Sql.AppendLine("	   And Ic_CupomConcluido = 1")
        Sql.AppendLine("	   And Ic_CancelamentoAntesConcluir = 0")
        Sql.AppendLine("	   And Ic_Excluido = 0")

        Sql.AppendLine("")
        Sql.AppendLine("INSERT INTO #ValorVendas")
        Sql.AppendLine("Select IsNull(Sum(Vl_TotalLiquido), 0) As Vl_Venda")
        Sql.AppendLine("From NotaSaida")
        Sql.AppendLine("Where NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Converting to Date drops the time, so a note issued at 18:00 on @DtFinal still counts.
        Sql.AppendLine("       And Convert(Date, NotaSaida.Dt_Emissao) Between @DtInicial and @DtFinal")
        Sql.AppendLine("       And NotaSaida.Cd_Operacao = 10")
        Sql.AppendLine("	   And Cd_TipoNF IN (104,105)")
        Sql.AppendLine("	   And No_StatusNFe IN (1,4)")

        Sql.AppendLine("")
        ' Both inserted rows are never NULL, so the total is never NULL. For example, coupons 1500
        ' and no notes give rows 1500 and 0, so VlVenda is 1500.
        Sql.AppendLine("Select SUM(Vl_Venda) As VlVenda")
        Sql.AppendLine("FROM   #ValorVendas")

        Return Sql.ToString
    End Function

#End Region

#Region "REGISTRO 0140: TABELA DE CADASTRO DE ESTABELECIMENTOS"

    ''' <summary>
    ''' The inner joins return no row if the company lacks a matching Pessoa, UF or Cidade.
    ''' </summary>
    Friend Shared Function _registroSped0140SQL() As String
        Dim Sql As New System.Text.StringBuilder
        Sql.AppendLine("")
        Sql.AppendLine("Select EmpresaUsuaria.Cd_PessoaUsuaria As CdPessoaUsuaria,")
        Sql.AppendLine("       Pessoa.Nm_Pessoa As NmPessoa,")
        Sql.AppendLine("       Pessoa.Cd_CgcCpf As CdCgcCpf,")
        Sql.AppendLine("       UF.Ds_SiglaUF As DsSiglaUF,")
        Sql.AppendLine("       Pessoa.Cd_IEstRg As CdIEstRg,")
        Sql.AppendLine("       Cidade.Cd_CidadeIBGE As CdCidadeIBGE")
        Sql.AppendLine("FROM   EmpresaUsuaria")
        Sql.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = EmpresaUsuaria.Cd_PessoaUsuaria")
        Sql.AppendLine("       INNER JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        Sql.AppendLine("       INNER JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        Sql.AppendLine("WHERE  EmpresaUsuaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")

        Return Sql.ToString
    End Function

#End Region

End Class
