' Builds the SQL text for the Caixa table. It covers inserting, updating and deleting one row,
' finding open caixas, totalling receipts and sangria for a caixa, listing the sale and receipt
' types used in a date range, and keeping a row-count checksum in CheckSumTabela. Each function
' only returns a string and binds no values, so the caller must create the command and supply
' every @ parameter under the exact name that text uses; those names differ between functions,
' such as @Cd_PessoaUsuaria versus @CdPessoaUsuaria. The checksum validation compares the live row
' count with the value the checksum update stored, so the update has to run after rows change for
' the difference to read zero.
Imports System.Text
Imports System.Transactions
Imports BriviLio.Valor.Comum
Imports System.Data.SqlClient


Partial Friend Class CaixaDALSQL

    ''' <summary>
    ''' Sql para insert 
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        ' The column list and the VALUES list each hold 51 entries and are matched by position, so
        ' a column added, removed or moved in one list must change the same way in the other. Each
        ' parameter name is the column name with an @ prefix.
        Dim _stbComando As New System.Text.StringBuilder

        _stbComando.AppendLine("INSERT INTO Caixa")
        _stbComando.AppendLine("           (Cd_Caixa")
        _stbComando.AppendLine("           ,Cd_Funcionario")
        _stbComando.AppendLine("           ,Cd_FuncionarioControladorEstoquePv")
        _stbComando.AppendLine("           ,Cd_FuncionarioEstoquePvAnterior")
        _stbComando.AppendLine("           ,Cd_PessoaUsuaria")
        _stbComando.AppendLine("           ,Cd_Situacao")
        _stbComando.AppendLine("           ,Cd_TipoCaixa")
        _stbComando.AppendLine("           ,Dt_Abertura")
        _stbComando.AppendLine("           ,Dt_AberturaControladorEstoquePv")
        _stbComando.AppendLine("           ,Dt_AberturaEstoquePvAnterior")
        _stbComando.AppendLine("           ,Dt_Fechamento")
        _stbComando.AppendLine("           ,Dt_LancamentoCaixaGeral")
        _stbComando.AppendLine("           ,Fl_Conferido")
        _stbComando.AppendLine("           ,Fl_Recebimentos")
        _stbComando.AppendLine("           ,Fl_TotCombustiveisVendidos")
        _stbComando.AppendLine("           ,Fl_TotContasRec")
        _stbComando.AppendLine("           ,Fl_TotProdutosVend")
        _stbComando.AppendLine("           ,Fl_TotServicos")
        _stbComando.AppendLine("           ,Fl_VendaCredito")
        _stbComando.AppendLine("           ,Hr_Abertura")
        _stbComando.AppendLine("           ,Hr_Fechamento")
        _stbComando.AppendLine("           ,Ic_Sincronizado")
        _stbComando.AppendLine("           ,No_ModoCalculoDinheiroNoCaixaVendasRecebimentos")
        _stbComando.AppendLine("           ,No_ModoControleEstoqueProdutos")
        _stbComando.AppendLine("           ,No_Sequencial")
        _stbComando.AppendLine("           ,No_SequencialControladorEstoquePv")
        _stbComando.AppendLine("           ,No_SequencialEstoquePvAnterior")
        _stbComando.AppendLine("           ,Vl_AbastecimentosPendentes")
        _stbComando.AppendLine("           ,Vl_Comissao")
        _stbComando.AppendLine("           ,Vl_CredOutroCaixa")
        _stbComando.AppendLine("           ,Vl_DebOutroCaixa")
        _stbComando.AppendLine("           ,Vl_DescontoCF")
        _stbComando.AppendLine("           ,Vl_Diferenca")
        _stbComando.AppendLine("           ,Vl_FaltaSangria")
        _stbComando.AppendLine("           ,Vl_OutrosCreditos")
        _stbComando.AppendLine("           ,Vl_OutrosDebitos")
        _stbComando.AppendLine("           ,Vl_Recebimentos")
        _stbComando.AppendLine("           ,Vl_Resultado")
        _stbComando.AppendLine("           ,Vl_SobraSangria")
        _stbComando.AppendLine("           ,Vl_Suprimento")
        _stbComando.AppendLine("           ,Vl_TotCombustiveisVend")
        _stbComando.AppendLine("           ,Vl_TotContasRec")
        _stbComando.AppendLine("           ,Vl_TotCreditos")
        _stbComando.AppendLine("           ,Vl_TotDebitos")
        _stbComando.AppendLine("           ,Vl_TotProdutosVend")
        _stbComando.AppendLine("           ,Vl_TotServicos")
        _stbComando.AppendLine("           ,Vl_Vales")
        _stbComando.AppendLine("           ,Vl_VendaCredito")
        _stbComando.AppendLine("           ,Ic_UniaoDeCaixa")
        _stbComando.AppendLine("           ,Vl_TotalEntrega")
        _stbComando.AppendLine("           ,Cd_FolhaDePagamento)")
        ' The parameter list below mirrors the column list above in the same order. For example,
        ' the eighth column Dt_Abertura takes @Dt_Abertura, the eighth parameter.
        _stbComando.AppendLine("VALUES")
        _stbComando.AppendLine("           (@Cd_Caixa")
        _stbComando.AppendLine("           ,@Cd_Funcionario")
        _stbComando.AppendLine("           ,@Cd_FuncionarioControladorEstoquePv")
        _stbComando.AppendLine("           ,@Cd_FuncionarioEstoquePvAnterior")
        _stbComando.AppendLine("           ,@Cd_PessoaUsuaria")
        _stbComando.AppendLine("           ,@Cd_Situacao")
        _stbComando.AppendLine("           ,@Cd_TipoCaixa")
        _stbComando.AppendLine("           ,@Dt_Abertura")
        _stbComando.AppendLine("           ,@Dt_AberturaControladorEstoquePv")
        _stbComando.AppendLine("           ,@Dt_AberturaEstoquePvAnterior")
        _stbComando.AppendLine("           ,@Dt_Fechamento")
        _stbComando.AppendLine("           ,@Dt_LancamentoCaixaGeral")
        _stbComando.AppendLine("           ,@Fl_Conferido")
        _stbComando.AppendLine("           ,@Fl_Recebimentos")
        _stbComando.AppendLine("           ,@Fl_TotCombustiveisVendidos")
        _stbComando.AppendLine("           ,@Fl_TotContasRec")
        _stbComando.AppendLine("           ,@Fl_TotProdutosVend")
        _stbComando.AppendLine("           ,@Fl_TotServicos")
        _stbComando.AppendLine("           ,@Fl_VendaCredito")
        _stbComando.AppendLine("           ,@Hr_Abertura")
        _stbComando.AppendLine("           ,@Hr_Fechamento")
        _stbComando.AppendLine("           ,@Ic_Sincronizado")
        _stbComando.AppendLine("           ,@No_ModoCalculoDinheiroNoCaixaVendasRecebimentos")
        _stbComando.AppendLine("           ,@No_ModoControleEstoqueProdutos")
        _stbComando.AppendLine("           ,@No_Sequencial")
        _stbComando.AppendLine("           ,@No_SequencialControladorEstoquePv")
        _stbComando.AppendLine("           ,@No_SequencialEstoquePvAnterior")
        _stbComando.AppendLine("           ,@Vl_AbastecimentosPendentes")
        _stbComando.AppendLine("           ,@Vl_Comissao")
        _stbComando.AppendLine("           ,@Vl_CredOutroCaixa")
        _stbComando.AppendLine("           ,@Vl_DebOutroCaixa")
        _stbComando.AppendLine("           ,@Vl_DescontoCF")
        _stbComando.AppendLine("           ,@Vl_Diferenca")
        _stbComando.AppendLine("           ,@Vl_FaltaSangria")
        _stbComando.AppendLine("           ,@Vl_OutrosCreditos")
        _stbComando.AppendLine("           ,@Vl_OutrosDebitos")
        _stbComando.AppendLine("           ,@Vl_Recebimentos")
        _stbComando.AppendLine("           ,@Vl_Resultado")
        _stbComando.AppendLine("           ,@Vl_SobraSangria")
        _stbComando.AppendLine("           ,@Vl_Suprimento")
        _stbComando.AppendLine("           ,@Vl_TotCombustiveisVend")
        _stbComando.AppendLine("           ,@Vl_TotContasRec")
        _stbComando.AppendLine("           ,@Vl_TotCreditos")
        _stbComando.AppendLine("           ,@Vl_TotDebitos")
        _stbComando.AppendLine("           ,@Vl_TotProdutosVend")
        _stbComando.AppendLine("           ,@Vl_TotServicos")
        _stbComando.AppendLine("           ,@Vl_Vales")
        _stbComando.AppendLine("           ,@Vl_VendaCredito")
        _stbComando.AppendLine("           ,@Ic_UniaoDeCaixa")
        _stbComando.AppendLine("           ,@Vl_TotalEntrega")
        _stbComando.AppendLine("           ,@Cd_FolhaDePagamento)")
        Return _stbComando.ToString
    End Function

    ''' <summary>
    ''' Sql para update
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        ' Cd_Funcionario, Cd_PessoaUsuaria, Dt_Abertura and No_Sequencial are left out of the SET
        ' list and used only in the WHERE clause, so they act as the row key and this statement
        ' cannot change them. Cd_Caixa is not part of that key and is overwritten like any other
        ' column.
        Dim _stbComando As New System.Text.StringBuilder
        _stbComando.AppendLine("Update Caixa")
        _stbComando.AppendLine("SET    Cd_Caixa = @Cd_Caixa")
        _stbComando.AppendLine("      ,Cd_FuncionarioControladorEstoquePv = @Cd_FuncionarioControladorEstoquePv")
        _stbComando.AppendLine("      ,Cd_FuncionarioEstoquePvAnterior = @Cd_FuncionarioEstoquePvAnterior")
        _stbComando.AppendLine("      ,Cd_Situacao = @Cd_Situacao")
        _stbComando.AppendLine("      ,Cd_TipoCaixa = @Cd_TipoCaixa")
        _stbComando.AppendLine("      ,Dt_AberturaControladorEstoquePv = @Dt_AberturaControladorEstoquePv")
        _stbComando.AppendLine("      ,Dt_AberturaEstoquePvAnterior = @Dt_AberturaEstoquePvAnterior")
        _stbComando.AppendLine("      ,Dt_Fechamento = @Dt_Fechamento")
        _stbComando.AppendLine("      ,Dt_LancamentoCaixaGeral = @Dt_LancamentoCaixaGeral")
        _stbComando.AppendLine("      ,Fl_Conferido = @Fl_Conferido")
        _stbComando.AppendLine("      ,Fl_Recebimentos = @Fl_Recebimentos")
        _stbComando.AppendLine("      ,Fl_TotCombustiveisVendidos = @Fl_TotCombustiveisVendidos")
        _stbComando.AppendLine("      ,Fl_TotContasRec = @Fl_TotContasRec")
        _stbComando.AppendLine("      ,Fl_TotProdutosVend = @Fl_TotProdutosVend")
        _stbComando.AppendLine("      ,Fl_TotServicos = @Fl_TotServicos")
        _stbComando.AppendLine("      ,Fl_VendaCredito = @Fl_VendaCredito")
        _stbComando.AppendLine("      ,Hr_Abertura = @Hr_Abertura")
        _stbComando.AppendLine("      ,Hr_Fechamento = @Hr_Fechamento")
        _stbComando.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        _stbComando.AppendLine("      ,No_ModoCalculoDinheiroNoCaixaVendasRecebimentos = @No_ModoCalculoDinheiroNoCaixaVendasRecebimentos")
        _stbComando.AppendLine("      ,No_ModoControleEstoqueProdutos = @No_ModoControleEstoqueProdutos")
        _stbComando.AppendLine("      ,No_SequencialControladorEstoquePv = @No_SequencialControladorEstoquePv")
        _stbComando.AppendLine("      ,No_SequencialEstoquePvAnterior = @No_SequencialEstoquePvAnterior")
        _stbComando.AppendLine("      ,Vl_AbastecimentosPendentes = @Vl_AbastecimentosPendentes")
        _stbComando.AppendLine("      ,Vl_Comissao = @Vl_Comissao")
        _stbComando.AppendLine("      ,Vl_CredOutroCaixa = @Vl_CredOutroCaixa")
        _stbComando.AppendLine("      ,Vl_DebOutroCaixa = @Vl_DebOutroCaixa")
        _stbComando.AppendLine("      ,Vl_DescontoCF = @Vl_DescontoCF")
        _stbComando.AppendLine("      ,Vl_Diferenca = @Vl_Diferenca")
        _stbComando.AppendLine("      ,Vl_FaltaSangria = @Vl_FaltaSangria")
        _stbComando.AppendLine("      ,Vl_OutrosCreditos = @Vl_OutrosCreditos")
        _stbComando.AppendLine("      ,Vl_OutrosDebitos = @Vl_OutrosDebitos")
        _stbComando.AppendLine("      ,Vl_Recebimentos = @Vl_Recebimentos")
        _stbComando.AppendLine("      ,Vl_Resultado = @Vl_Resultado")
        _stbComando.AppendLine("      ,Vl_SobraSangria = @Vl_SobraSangria")
        _stbComando.AppendLine("      ,Vl_Suprimento = @Vl_Suprimento")
        _stbComando.AppendLine("      ,Vl_TotCombustiveisVend = @Vl_TotCombustiveisVend")
        _stbComando.AppendLine("      ,Vl_TotContasRec = @Vl_TotContasRec")
        _stbComando.AppendLine("      ,Vl_TotCreditos = @Vl_TotCreditos")
        _stbComando.AppendLine("      ,Vl_TotDebitos = @Vl_TotDebitos")
        _stbComando.AppendLine("      ,Vl_TotProdutosVend = @Vl_TotProdutosVend")
        _stbComando.AppendLine("      ,Vl_TotServicos = @Vl_TotServicos")
        _stbComando.AppendLine("      ,Vl_Vales = @Vl_Vales")
        _stbComando.AppendLine("      ,Vl_VendaCredito = @Vl_VendaCredito")
        _stbComando.AppendLine("      ,Ic_UniaoDeCaixa =@Ic_UniaoDeCaixa")
        _stbComando.AppendLine("      ,Vl_TotalEntrega =@Vl_TotalEntrega")
        _stbComando.AppendLine("      ,Cd_FolhaDePagamento =@Cd_FolhaDePagamento")
        ' All four key parameters must be supplied. If no row matches them exactly, including the
        ' time part of Dt_Abertura, the update affects zero rows and raises no error.
        _stbComando.AppendLine("WHERE  Cd_Funcionario = @Cd_Funcionario")
        _stbComando.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _stbComando.AppendLine("       And Dt_Abertura = @Dt_Abertura")
        _stbComando.AppendLine("       And No_Sequencial = @No_Sequencial")
        Return _stbComando.ToString
    End Function

    ''' <summary>
    ''' Sql para delete
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        ' The statement removes rows matching the same four-column key that the update uses. This
        ' is the same key, not Cd_Caixa, so a caller holding only a Cd_Caixa must first look up
        ' these four values.
        Dim _stbComando As New System.Text.StringBuilder
        _stbComando.AppendLine("DELETE ")
        _stbComando.AppendLine("FROM   Caixa")
        _stbComando.AppendLine("WHERE  Cd_Funcionario = @Cd_Funcionario")
        _stbComando.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _stbComando.AppendLine("       And Dt_Abertura = @Dt_Abertura")
        _stbComando.AppendLine("       And No_Sequencial = @No_Sequencial")
        Return _stbComando.ToString
    End Function


    Friend Shared Function SelectObterUltimoCaixaSQL() As String
        Dim _stbComando As New System.Text.StringBuilder

        _stbComando.AppendLine("SELECT Top 1 ")
        _stbComando.AppendLine("         Caixa.Cd_Caixa")
        _stbComando.AppendLine("FROM     Caixa")
        _stbComando.AppendLine("WHERE    Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _stbComando.AppendLine("         AND Caixa.Cd_Funcionario = @CdFuncionario")
        ' Converting Dt_Abertura to Date drops its time. A caixa opened at 18:00 therefore still
        ' matches when @DtAbastecimento holds that same day at midnight.
        _stbComando.AppendLine("         AND Convert(Date,Caixa.Dt_Abertura) <= @DtAbastecimento")
        ' Append writes the situation value straight into the SQL text instead of passing it as a
        ' parameter. The empty AppendLine that follows adds the line break, so ORDER BY does not
        ' run into the value.
        _stbComando.Append("         AND Caixa.Cd_Situacao =").Append(Enumerador.SituacaoCaixa.Aberto)
        _stbComando.AppendLine("")
        ' The query sorts by opening date and then by sequence, both descending. With two open
        ' caixas opened on the same date with sequences 1 and 2, Top 1 returns the Cd_Caixa of
        ' sequence 2.
        _stbComando.AppendLine("ORDER BY Caixa.Dt_Abertura Desc,")
        _stbComando.AppendLine("         Caixa.No_Sequencial Desc")

        Return _stbComando.ToString
    End Function

    ''' <summary>
    ''' A row is returned only when the given Cd_Caixa exists for the user person and its situation
    ''' is Aberto. An empty result covers both a missing caixa and one that is not open.
    ''' </summary>
    Friend Shared Function SelectVerificaSeCaixaEstaAbertoSQL() As String
        Dim _stbComando As New System.Text.StringBuilder

        _stbComando.AppendLine("SELECT ")
        _stbComando.AppendLine("         Caixa.Cd_Caixa")
        _stbComando.AppendLine("FROM     Caixa")
        _stbComando.AppendLine("WHERE    Caixa.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _stbComando.AppendLine("         AND Caixa.Cd_Caixa = @Cd_Caixa")
        ' The text ends without a line break after the situation value, so any caller that appends
        ' more SQL must start with whitespace.
        _stbComando.Append("         AND Caixa.Cd_Situacao =").Append(Enumerador.SituacaoCaixa.Aberto)

        Return _stbComando.ToString
    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim _stbComando As New System.Text.StringBuilder

        Return _stbComando.ToString
    End Function

    ''' <summary>
    ''' Stores the current number of Caixa rows as the checksum for the 'Caixa' entry of
    ''' CheckSumTabela. If that entry does not exist, the update changes nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim _stbComando As New System.Text.StringBuilder

        _stbComando.AppendLine("UPDATE CheckSumTabela")
        _stbComando.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM Caixa)")
        _stbComando.AppendLine("WHERE  Nm_Tabela = 'Caixa'")

        Return _stbComando.ToString
    End Function

    ''' <summary>
    ''' Returns the live row count minus the stored checksum. With 120 rows and a stored 118,
    ''' Qt_DiferencaCheckSum is 2, and zero means the counts agree. If CheckSumTabela has no 'Caixa'
    ''' row, the subquery yields NULL, so the difference is NULL as well.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim _stbComando As New System.Text.StringBuilder

        _stbComando.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        _stbComando.AppendLine("                             FROM   CheckSumTabela")
        _stbComando.AppendLine("                             WHERE  Nm_Tabela = 'Caixa') As Qt_DiferencaCheckSum")
        _stbComando.AppendLine("FROM Caixa")

        Return _stbComando.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim _stbComando As New System.Text.StringBuilder

        Return _stbComando.ToString
    End Function


    Friend Shared Function _vericarSeExisteCaixaAberto() As String
        Dim _stbComando As New StringBuilder

        _stbComando.AppendLine("Select ")
        _stbComando.AppendLine("       Caixa.Cd_Caixa,")
        _stbComando.AppendLine("       Caixa.Dt_Abertura,")
        _stbComando.AppendLine("       Caixa.No_Sequencial,")
        _stbComando.AppendLine("       Pessoa.Nm_Pessoa As Nm_Funcionario,")
        ' The CASE turns situation codes 1 to 4 into display labels, and any other code becomes an
        ' empty string.
        _stbComando.AppendLine("       Case Cd_Situacao When 1 Then 'SITUAÇÃO ABERTO' When 2 Then 'SITUAÇÃO ENCERRADO' When 3 Then 'SITUAÇÃO FECHADO' When 4 Then 'SITUAÇÃO CONFERIDO' Else '' End As Ds_Situacao")
        _stbComando.AppendLine("From   Caixa")
        _stbComando.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")
        _stbComando.AppendLine("Where  Dt_Abertura Between @DtInicial And @DtFinal")
        ' AppendLine puts a line break right after the equals sign, so each situation value begins
        ' on its own line. SQL treats that as whitespace. The parentheses keep the OR limited to
        ' the two situations, so the date range applies to both.
        _stbComando.AppendLine("       And (Cd_Situacao =").Append(Enumerador.SituacaoCaixa.Aberto)
        _stbComando.AppendLine("       Or Cd_Situacao =").Append(Enumerador.SituacaoCaixa.Encerrado).Append(")")

        Return _stbComando.ToString
    End Function

    ''' <summary>
    ''' Obter sql para verificar sangria no caixa
    ''' </summary>
    Friend Shared Function _VerificarSangriaCaixaSQL() As String
        ' Returns one row for the caixa named by @CdPessoaUsuaria and @CdCaixa. Each amount is a
        ' correlated subquery wrapped in IsNull, so a caixa with no receipts or sangria yields 0
        ' rather than NULL, and a caixa that does not exist yields no row at all.
        Dim _stbComando As New System.Text.StringBuilder

        _stbComando.AppendLine("Select")
        _stbComando.AppendLine("       IsNull((SELECT SUM(Vl_Recebimento)")
        _stbComando.AppendLine("               FROM Recebimento")
        _stbComando.AppendLine("               WHERE Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        _stbComando.AppendLine("                     And Cd_Caixa = Caixa.Cd_Caixa")
        ' Receipts with Cd_TipoRecebimento 5 are summed as Vl_Dinheiro whatever their No_Sangria
        ' value.
        _stbComando.AppendLine("                     And Cd_TipoRecebimento = 5),0) As Vl_Dinheiro,")
        _stbComando.AppendLine("       IsNull((SELECT SUM(Vl_Recebimento)")
        _stbComando.AppendLine("               FROM Recebimento")
        _stbComando.AppendLine("               WHERE Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        _stbComando.AppendLine("                     And Cd_Caixa = Caixa.Cd_Caixa")
        ' Only receipts whose No_Sangria is NULL or 0 count toward Vl_Outros, while Vl_Dinheiro
        ' has no such filter. The two totals are therefore not measured on the same basis.
        _stbComando.AppendLine("                     And IsNull(No_Sangria,0) = 0")
        _stbComando.AppendLine("                     And Cd_TipoRecebimento <> 5),0) As Vl_Outros,")
        _stbComando.AppendLine("        IsNull((SELECT SUM(Vl_Sangria)")
        _stbComando.AppendLine("                FROM Sangria")
        _stbComando.AppendLine("                WHERE Sangria.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        _stbComando.AppendLine("                      And Sangria.Cd_Caixa = Caixa.Cd_Caixa")
        _stbComando.AppendLine("                      And Sangria.Cd_TipoRecebimento = 5),0) As Vl_SangriaDinheiro,")
        _stbComando.AppendLine("       IsNull((SELECT SUM(Vl_Sangria)")
        _stbComando.AppendLine("                FROM Sangria")
        _stbComando.AppendLine("                WHERE Sangria.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        _stbComando.AppendLine("                      And Sangria.Cd_Caixa = Caixa.Cd_Caixa")
        _stbComando.AppendLine("                      And Sangria.Cd_TipoRecebimento <> 5),0) As Vl_SangriaOutros,")
        _stbComando.AppendLine("       IsNull((SELECT SUM(Vl_Sangria)")
        _stbComando.AppendLine("                FROM Sangria")
        _stbComando.AppendLine("                WHERE Sangria.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        ' Vl_TotalSangrado sums every sangria of the caixa. It equals Vl_SangriaDinheiro plus
        ' Vl_SangriaOutros except when rows have a NULL Cd_TipoRecebimento, because such rows fail
        ' both the = 5 and the <> 5 tests but are still counted here. For example, sangrias of 50
        ' with type 5, 30 with type 2 and 20 with NULL give 50, 30 and 100.
        _stbComando.AppendLine("                      And Sangria.Cd_Caixa = Caixa.Cd_Caixa),0) As Vl_TotalSangrado")
        _stbComando.AppendLine("FROM   Caixa")
        _stbComando.AppendLine("WHERE  Caixa.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        _stbComando.AppendLine("       And Caixa.Cd_Caixa =@CdCaixa")

        Return _stbComando.ToString()

    End Function

    Friend Shared Function _obterTiposDeVendaNoCaixaSql(ByVal CdPessoaUsuaria As Int32, ByVal DtInicial As Date, ByVal DtFinal As Date) As String
        Dim _stbComando As New System.Text.StringBuilder

        ' Many coupons share a sale type, and Distinct reduces them to one row per Cd_TipoVenda
        ' and Ds_TipoVenda pair.
        _stbComando.AppendLine("Select Distinct")
        _stbComando.AppendLine("        TipoVenda.Cd_TipoVenda,")
        _stbComando.AppendLine("        TipoVenda.Ds_TipoVenda")
        _stbComando.AppendLine("FROM Caixa")
        _stbComando.AppendLine("     INNER JOIN CupomFiscal ON CupomFiscal.Cd_PessoaUsuaria  = Caixa.Cd_PessoaUsuaria")
        _stbComando.AppendLine("			    And CupomFiscal.Cd_Caixa = Caixa.Cd_Caixa")
        _stbComando.AppendLine("     INNER JOIN TipoVenda ON TipoVenda.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        _stbComando.AppendLine("                And TipoVenda.Cd_TipoVenda = CupomFiscal.Cd_TipoVenda")
        _stbComando.AppendLine("WHERE Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Between includes both ends. If Dt_Abertura carries a time, a @DtFinal at midnight leaves
        ' out caixas opened later that same day.
        _stbComando.AppendLine("      And Caixa.Dt_Abertura Between @DtInicial And @DtFinal")

        Return _stbComando.ToString()

    End Function

    Friend Shared Function _obterTiposDeRecebimentoNoCaixaSql(ByVal CdPessoaUsuaria As Int32, ByVal CdTipoVenda As Int32, ByVal DtInicial As Date, ByVal DtFinal As Date) As String
        Dim _stbComando As New System.Text.StringBuilder

        _stbComando.AppendLine("Select Distinct")
        _stbComando.AppendLine("       TipoRecebimento.Cd_TipoRecebimento,")
        _stbComando.AppendLine("       TipoRecebimento.Nm_TipoRecebimento")
        _stbComando.AppendLine("FROM   Caixa")
        _stbComando.AppendLine("       INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria  = Caixa.Cd_PessoaUsuaria")
        _stbComando.AppendLine("                  And Recebimento.Cd_Caixa = Caixa.Cd_Caixa")
        _stbComando.AppendLine("       INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        _stbComando.AppendLine("                                 And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        ' The join to TipoRecebimentoAceitoEmTipoVenda matches only on user person and receipt
        ' type. One receipt type accepted in several sale types therefore produces several joined
        ' rows, and the WHERE on @CdTipoVenda together with Distinct reduces them to one row per
        ' type.
        _stbComando.AppendLine("       INNER JOIN TipoRecebimentoAceitoEmTipoVenda On TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        _stbComando.AppendLine("                  And TipoRecebimentoAceitoEmTipoVenda.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        _stbComando.AppendLine("WHERE  Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _stbComando.AppendLine("       And TipoRecebimentoAceitoEmTipoVenda.Cd_TipoVenda = @CdTipoVenda")
        _stbComando.AppendLine("       And Caixa.Dt_Abertura Between @DtInicial And @DtFinal")

        Return _stbComando.ToString()

    End Function

End Class
