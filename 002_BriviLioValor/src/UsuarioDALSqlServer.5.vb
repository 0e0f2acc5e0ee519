' Builds the parameterised SQL Server UPDATE command that writes back a user row together with its
' very large set of permission flags. The private function takes the SQL text from UsuarioDALSQL
' and wraps it in a SqlCommand on the caller's connection. It then attaches one input parameter
' per column, each tied to a DataTable column through its source-column name. No values are set
' here. The command is a template whose parameters get their values from each modified DataRow
' when a data adapter runs it as its update command.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador
Imports System.Data.SqlClient
Imports System.Data.Common

Partial Public Class UsuarioDALSqlServer
    Implements IUsuarioDAL

#Region "Métodos Privados"

    ''' <summary>
    ''' Returns the command typed as DbCommand, so callers keep working with the provider-neutral
    ''' base types even though the object is a SqlCommand. ByRef hands nothing back: the body never
    ''' assigns conexao, so the caller's reference is unchanged after the call. The command is not
    ''' executed here and no transaction is attached. A caller that needs one must set the
    ''' Transaction property on the returned command before it runs.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        ' The UPDATE text comes from a separate SQL-holder class. Every @name it uses must match a
        ' parameter added below, because SqlClient binds parameters of a text command by name, not
        ' by position. A placeholder in the SQL that has no matching parameter makes execution
        ' fail with an undeclared-variable error from the server.
        Dim sql As String = UsuarioDALSQL._consultarSQLUpdate()
        ' SqlCommand expects a SqlConnection, but conexao is declared as DbConnection, so this
        ' line relies on an implicit narrowing conversion. A connection from any other provider
        ' raises an InvalidCastException here, before any parameter is added. CommandType stays at
        ' its default of Text, which is what a plain UPDATE statement needs.
        Dim comandoAtualizar As New SqlCommand(sql, conexao)
        With comandoAtualizar
            ' Each Add call uses the overload (name, type, size, sourceColumn). The fourth
            ' argument is SourceColumn: when a DbDataAdapter uses this command as its
            ' UpdateCommand, it copies that column's value from every modified DataRow into the
            ' parameter before executing. SourceVersion is never set, so every parameter,
            ' including identifiers such as Cd_Usuario, reads the row's Current value, and no
            ' parameter carries the Original version. For Int the size 10 has no effect, since the
            ' type is fixed-length.
            .Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_Usuario", SqlDbType.Int, 10, "Cd_Usuario")
            ' For VarChar the size caps what is sent. SqlClient cuts an input string longer than
            ' Size down to Size characters and raises no error. A value of 40 characters in the
            ' row would therefore reach the server as its first 32.
            .Parameters.Add("@Ds_CriptoSenha", SqlDbType.VarChar, 32, "Ds_CriptoSenha")
            ' The single-character flags all use VarChar with size 1, so only the first character
            ' of whatever the DataRow holds is sent. For example, a value "SN" would go out as
            ' "S". A DBNull in the row goes out as SQL NULL, and an empty string goes out as an
            ' empty string, not as NULL.
            .Parameters.Add("@Fl_DescontoAbastecimento", SqlDbType.VarChar, 1, "Fl_DescontoAbastecimento")
            .Parameters.Add("@FlCBancos_A", SqlDbType.VarChar, 1, "FlCBancos_A")
            .Parameters.Add("@FlcBancos_C", SqlDbType.VarChar, 1, "FlcBancos_C")
            .Parameters.Add("@FlcBancos_E", SqlDbType.VarChar, 1, "FlcBancos_E")
            .Parameters.Add("@FlCBancos_I", SqlDbType.VarChar, 1, "FlCBancos_I")
            .Parameters.Add("@FlCBicos_A", SqlDbType.VarChar, 1, "FlCBicos_A")
            .Parameters.Add("@FlCBicos_C", SqlDbType.VarChar, 1, "FlCBicos_C")
            .Parameters.Add("@FlCBicos_E", SqlDbType.VarChar, 1, "FlCBicos_E")
            .Parameters.Add("@FlCBicos_I", SqlDbType.VarChar, 1, "FlCBicos_I")
            .Parameters.Add("@FlcCarCob_A", SqlDbType.VarChar, 1, "FlcCarCob_A")
            .Parameters.Add("@FlcCarCob_C", SqlDbType.VarChar, 1, "FlcCarCob_C")
            .Parameters.Add("@FlcCarCob_E", SqlDbType.VarChar, 1, "FlcCarCob_E")
            .Parameters.Add("@FlcCarCob_I", SqlDbType.VarChar, 1, "FlcCarCob_I")
            .Parameters.Add("@FlCCartao_A", SqlDbType.VarChar, 1, "FlCCartao_A")
            .Parameters.Add("@FlCCartao_C", SqlDbType.VarChar, 1, "FlCCartao_C")
            .Parameters.Add("@FlCCartao_E", SqlDbType.VarChar, 1, "FlCCartao_E")
            .Parameters.Add("@FlCCartao_I", SqlDbType.VarChar, 1, "FlCCartao_I")
            .Parameters.Add("@FlCCliente_A", SqlDbType.VarChar, 1, "FlCCliente_A")
            .Parameters.Add("@FlCCliente_C", SqlDbType.VarChar, 1, "FlCCliente_C")
            .Parameters.Add("@FlCCliente_E", SqlDbType.VarChar, 1, "FlCCliente_E")
            .Parameters.Add("@FlCCliente_I", SqlDbType.VarChar, 1, "FlCCliente_I")
            ' Not every flag belongs to a four-suffix group; this one and the next four stand
            ' alone. The DataTable being updated must contain a column with each source-column
            ' name. When the row's table lacks one, the adapter raises a missing-DataColumn error
            ' for that SourceColumn rather than skipping the parameter.
            .Parameters.Add("@FlcClienteCobBloq_I", SqlDbType.VarChar, 1, "FlcClienteCobBloq_I")
            .Parameters.Add("@FlcClienteCom_I", SqlDbType.VarChar, 1, "FlcClienteCom_I")
            .Parameters.Add("@FlCClienteCred_I", SqlDbType.VarChar, 1, "FlCClienteCred_I")
            .Parameters.Add("@FlCClienteLibCredito_I", SqlDbType.VarChar, 1, "FlCClienteLibCredito_I")
            .Parameters.Add("@FlCClienteLibVendaCupomAssinado_I", SqlDbType.VarChar, 1, "FlCClienteLibVendaCupomAssinado_I")
            .Parameters.Add("@FlCConBan_A", SqlDbType.VarChar, 1, "FlCConBan_A")
            .Parameters.Add("@FlCConBan_C", SqlDbType.VarChar, 1, "FlCConBan_C")
            .Parameters.Add("@FlCConBan_E", SqlDbType.VarChar, 1, "FlCConBan_E")
            .Parameters.Add("@FlCConBan_I", SqlDbType.VarChar, 1, "FlCConBan_I")
            .Parameters.Add("@FlcCondEspecialPreco_U", SqlDbType.VarChar, 1, "FlcCondEspecialPreco_U")
            .Parameters.Add("@FlCFornecedor_A", SqlDbType.VarChar, 1, "FlCFornecedor_A")
            .Parameters.Add("@FlCFornecedor_C", SqlDbType.VarChar, 1, "FlCFornecedor_C")
            .Parameters.Add("@FlCFornecedor_E", SqlDbType.VarChar, 1, "FlCFornecedor_E")
            .Parameters.Add("@FlCFornecedor_I", SqlDbType.VarChar, 1, "FlCFornecedor_I")
            .Parameters.Add("@FlCFuncionario_A", SqlDbType.VarChar, 1, "FlCFuncionario_A")
            .Parameters.Add("@FlCFuncionario_C", SqlDbType.VarChar, 1, "FlCFuncionario_C")
            .Parameters.Add("@FlCFuncionario_E", SqlDbType.VarChar, 1, "FlCFuncionario_E")
            .Parameters.Add("@FlCFuncionario_I", SqlDbType.VarChar, 1, "FlCFuncionario_I")
            ' Long names work in both roles. The parameter name only has to match the placeholder
            ' in the UPDATE text, and the source column only has to match the DataTable column.
            ' Throughout this list the two strings are identical apart from the @ prefix, which is
            ' what lets each mapping be checked line by line.
            .Parameters.Add("@FlCLiberarLimiteCreditoAcimaValorPadrao_I", SqlDbType.VarChar, 1, "FlCLiberarLimiteCreditoAcimaValorPadrao_I")
            .Parameters.Add("@FlCPonVen_A", SqlDbType.VarChar, 1, "FlCPonVen_A")
            .Parameters.Add("@FlCPonVen_C", SqlDbType.VarChar, 1, "FlCPonVen_C")
            .Parameters.Add("@FlCPonVen_E", SqlDbType.VarChar, 1, "FlCPonVen_E")
            .Parameters.Add("@FlCPonVen_I", SqlDbType.VarChar, 1, "FlCPonVen_I")
            .Parameters.Add("@FlCProdutos_A", SqlDbType.VarChar, 1, "FlCProdutos_A")
            .Parameters.Add("@FlCProdutos_C", SqlDbType.VarChar, 1, "FlCProdutos_C")
            .Parameters.Add("@FlCProdutos_E", SqlDbType.VarChar, 1, "FlCProdutos_E")
            .Parameters.Add("@FlCProdutos_I", SqlDbType.VarChar, 1, "FlCProdutos_I")
            .Parameters.Add("@FlCSecoes_A", SqlDbType.VarChar, 1, "FlCSecoes_A")
            .Parameters.Add("@FlCSecoes_C", SqlDbType.VarChar, 1, "FlCSecoes_C")
            .Parameters.Add("@FlCSecoes_E", SqlDbType.VarChar, 1, "FlCSecoes_E")
            .Parameters.Add("@FlCSecoes_I", SqlDbType.VarChar, 1, "FlCSecoes_I")
            .Parameters.Add("@FlCUsuarios_A", SqlDbType.VarChar, 1, "FlCUsuarios_A")
            .Parameters.Add("@FlCUsuarios_C", SqlDbType.VarChar, 1, "FlCUsuarios_C")
            .Parameters.Add("@FlCUsuarios_E", SqlDbType.VarChar, 1, "FlCUsuarios_E")
            .Parameters.Add("@FlCUsuarios_I", SqlDbType.VarChar, 1, "FlCUsuarios_I")
            .Parameters.Add("@FlCVeiculos_A", SqlDbType.VarChar, 1, "FlCVeiculos_A")
            .Parameters.Add("@FlCVeiculos_C", SqlDbType.VarChar, 1, "FlCVeiculos_C")
            .Parameters.Add("@FlCVeiculos_E", SqlDbType.VarChar, 1, "FlCVeiculos_E")
            .Parameters.Add("@FlCVeiculos_I", SqlDbType.VarChar, 1, "FlCVeiculos_I")
            ' Three flags carry the _U suffix: this one, FlcCondEspecialPreco_U above and
            ' FlmCaixaConferencia_U below. They are ordinary one-character VarChar parameters,
            ' bound the same way as the four-suffix groups.
            .Parameters.Add("@FlEFaturamento_U", SqlDbType.VarChar, 1, "FlEFaturamento_U")
            .Parameters.Add("@FlEFecDiario_A", SqlDbType.VarChar, 1, "FlEFecDiario_A")
            .Parameters.Add("@FlEFecDiario_C", SqlDbType.VarChar, 1, "FlEFecDiario_C")
            .Parameters.Add("@FlEFecDiario_E", SqlDbType.VarChar, 1, "FlEFecDiario_E")
            .Parameters.Add("@FlEFecDiario_I", SqlDbType.VarChar, 1, "FlEFecDiario_I")
            .Parameters.Add("@FlmCaixaConferencia_U", SqlDbType.VarChar, 1, "FlmCaixaConferencia_U")
            .Parameters.Add("@FlMCobrancas_A", SqlDbType.VarChar, 1, "FlMCobrancas_A")
            .Parameters.Add("@FlMCobrancas_C", SqlDbType.VarChar, 1, "FlMCobrancas_C")
            .Parameters.Add("@FlMCobrancas_E", SqlDbType.VarChar, 1, "FlMCobrancas_E")
            .Parameters.Add("@FlMCobrancas_I", SqlDbType.VarChar, 1, "FlMCobrancas_I")
            .Parameters.Add("@FlMColetaDeSangria_A", SqlDbType.VarChar, 1, "FlMColetaDeSangria_A")
            .Parameters.Add("@FlMColetaDeSangria_C", SqlDbType.VarChar, 1, "FlMColetaDeSangria_C")
            .Parameters.Add("@FlMColetaDeSangria_E", SqlDbType.VarChar, 1, "FlMColetaDeSangria_E")
            .Parameters.Add("@FlMColetaDeSangria_I", SqlDbType.VarChar, 1, "FlMColetaDeSangria_I")
            .Parameters.Add("@FlMConCor_A", SqlDbType.VarChar, 1, "FlMConCor_A")
            .Parameters.Add("@FlMConCor_C", SqlDbType.VarChar, 1, "FlMConCor_C")
            .Parameters.Add("@FlMConCor_E", SqlDbType.VarChar, 1, "FlMConCor_E")
            .Parameters.Add("@FlMConCor_I", SqlDbType.VarChar, 1, "FlMConCor_I")
            .Parameters.Add("@FlMConferenciaDeColetaDeSangria_A", SqlDbType.VarChar, 1, "FlMConferenciaDeColetaDeSangria_A")
            .Parameters.Add("@FlMConferenciaDeColetaDeSangria_C", SqlDbType.VarChar, 1, "FlMConferenciaDeColetaDeSangria_C")
            .Parameters.Add("@FlMConferenciaDeColetaDeSangria_E", SqlDbType.VarChar, 1, "FlMConferenciaDeColetaDeSangria_E")
            .Parameters.Add("@FlMConferenciaDeColetaDeSangria_I", SqlDbType.VarChar, 1, "FlMConferenciaDeColetaDeSangria_I")
            .Parameters.Add("@FlMConPag_A", SqlDbType.VarChar, 1, "FlMConPag_A")
            .Parameters.Add("@FlMConPag_C", SqlDbType.VarChar, 1, "FlMConPag_C")
            .Parameters.Add("@FlMConPag_E", SqlDbType.VarChar, 1, "FlMConPag_E")
            .Parameters.Add("@FlMConPag_I", SqlDbType.VarChar, 1, "FlMConPag_I")
            .Parameters.Add("@FlMContasAPagar_A", SqlDbType.VarChar, 1, "FlMContasAPagar_A")
            .Parameters.Add("@FlMContasAPagar_C", SqlDbType.VarChar, 1, "FlMContasAPagar_C")
            .Parameters.Add("@FlMContasAPagar_E", SqlDbType.VarChar, 1, "FlMContasAPagar_E")
            .Parameters.Add("@FlMContasAPagar_I", SqlDbType.VarChar, 1, "FlMContasAPagar_I")
            .Parameters.Add("@FlMContasReceberLibJuros_I", SqlDbType.VarChar, 1, "FlMContasReceberLibJuros_I")
            .Parameters.Add("@FlMCupomFiscal_A", SqlDbType.VarChar, 1, "FlMCupomFiscal_A")
            .Parameters.Add("@FlMCupomFiscal_C", SqlDbType.VarChar, 1, "FlMCupomFiscal_C")
            .Parameters.Add("@FlMCupomFiscal_E", SqlDbType.VarChar, 1, "FlMCupomFiscal_E")
            .Parameters.Add("@FlMCupomFiscal_I", SqlDbType.VarChar, 1, "FlMCupomFiscal_I")
            .Parameters.Add("@FlMDespesas_A", SqlDbType.VarChar, 1, "FlMDespesas_A")
            .Parameters.Add("@FlMDespesas_C", SqlDbType.VarChar, 1, "FlMDespesas_C")
            .Parameters.Add("@FlMDespesas_E", SqlDbType.VarChar, 1, "FlMDespesas_E")
            .Parameters.Add("@FlMDespesas_I", SqlDbType.VarChar, 1, "FlMDespesas_I")
            .Parameters.Add("@FlMEmprestimo_A", SqlDbType.VarChar, 1, "FlMEmprestimo_A")
            .Parameters.Add("@FlMEmprestimo_C", SqlDbType.VarChar, 1, "FlMEmprestimo_C")
            .Parameters.Add("@FlMEmprestimo_E", SqlDbType.VarChar, 1, "FlMEmprestimo_E")
            .Parameters.Add("@FlMEmprestimo_I", SqlDbType.VarChar, 1, "FlMEmprestimo_I")
            .Parameters.Add("@FlMFecCai_A", SqlDbType.VarChar, 1, "FlMFecCai_A")
            .Parameters.Add("@FlMFecCai_C", SqlDbType.VarChar, 1, "FlMFecCai_C")
            .Parameters.Add("@FlMFecCai_E", SqlDbType.VarChar, 1, "FlMFecCai_E")
            .Parameters.Add("@FlMFecCai_I", SqlDbType.VarChar, 1, "FlMFecCai_I")
            .Parameters.Add("@FlMInventarioDeEstoque_A", SqlDbType.VarChar, 1, "FlMInventarioDeEstoque_A")
            .Parameters.Add("@FlMInventarioDeEstoque_C", SqlDbType.VarChar, 1, "FlMInventarioDeEstoque_C")
            .Parameters.Add("@FlMInventarioDeEstoque_E", SqlDbType.VarChar, 1, "FlMInventarioDeEstoque_E")
            .Parameters.Add("@FlMInventarioDeEstoque_I", SqlDbType.VarChar, 1, "FlMInventarioDeEstoque_I")
            .Parameters.Add("@FlMLanBan_A", SqlDbType.VarChar, 1, "FlMLanBan_A")
            .Parameters.Add("@FlMLanBan_C", SqlDbType.VarChar, 1, "FlMLanBan_C")
            .Parameters.Add("@FlMLanBan_E", SqlDbType.VarChar, 1, "FlMLanBan_E")
            .Parameters.Add("@FlMLanBan_I", SqlDbType.VarChar, 1, "FlMLanBan_I")
            ' Adding a new permission takes two matching edits: a placeholder in the UPDATE text
            ' and an Add line here, using a name that also exists as a DataTable column. Where the
            ' line goes in this list does not matter, because binding is by name.
            .Parameters.Add("@FlMLiberarChequeRestricao", SqlDbType.VarChar, 1, "FlMLiberarChequeRestricao")
            .Parameters.Add("@FlMNotaEntrada_A", SqlDbType.VarChar, 1, "FlMNotaEntrada_A")
            .Parameters.Add("@FlMNotaEntrada_C", SqlDbType.VarChar, 1, "FlMNotaEntrada_C")
            .Parameters.Add("@FlMNotaEntrada_E", SqlDbType.VarChar, 1, "FlMNotaEntrada_E")
            .Parameters.Add("@FlMNotaEntrada_I", SqlDbType.VarChar, 1, "FlMNotaEntrada_I")
            .Parameters.Add("@FlMNotaSaida_A", SqlDbType.VarChar, 1, "FlMNotaSaida_A")
            .Parameters.Add("@FlMNotaSaida_C", SqlDbType.VarChar, 1, "FlMNotaSaida_C")
            .Parameters.Add("@FlMNotaSaida_E", SqlDbType.VarChar, 1, "FlMNotaSaida_E")
            .Parameters.Add("@FlMNotaSaida_I", SqlDbType.VarChar, 1, "FlMNotaSaida_I")
            .Parameters.Add("@FlMOS_A", SqlDbType.VarChar, 1, "FlMOS_A")
            .Parameters.Add("@FlMOS_C", SqlDbType.VarChar, 1, "FlMOS_C")
            .Parameters.Add("@FlMOS_E", SqlDbType.VarChar, 1, "FlMOS_E")
            .Parameters.Add("@FlMOS_I", SqlDbType.VarChar, 1, "FlMOS_I")
            .Parameters.Add("@FlMPagamentos_I", SqlDbType.VarChar, 1, "FlMPagamentos_I")
            .Parameters.Add("@FlMPermitidoAfericoes", SqlDbType.VarChar, 1, "FlMPermitidoAfericoes")
            .Parameters.Add("@FlMPosFin_I", SqlDbType.VarChar, 1, "FlMPosFin_I")
            .Parameters.Add("@FlMTraEst_A", SqlDbType.VarChar, 1, "FlMTraEst_A")
            .Parameters.Add("@FlMTraEst_C", SqlDbType.VarChar, 1, "FlMTraEst_C")
            .Parameters.Add("@FlMTraEst_E", SqlDbType.VarChar, 1, "FlMTraEst_E")
            .Parameters.Add("@FlMTraEst_I", SqlDbType.VarChar, 1, "FlMTraEst_I")
            ' One flag per name in this FlPermitidoRel block, none with a suffix group. The
            ' adapter writes every mapped parameter for each row it updates, so a flag held as
            ' DBNull in the row is written as NULL. Nothing here skips columns whose value did not
            ' change.
            .Parameters.Add("@FlPermitidoRelAbastecimentos", SqlDbType.VarChar, 1, "FlPermitidoRelAbastecimentos")
            .Parameters.Add("@FlPermitidoRelAfericoes", SqlDbType.VarChar, 1, "FlPermitidoRelAfericoes")
            .Parameters.Add("@FlPermitidoRelCaixaGeral", SqlDbType.VarChar, 1, "FlPermitidoRelCaixaGeral")
            .Parameters.Add("@FlPermitidoRelCaixasVendasRecebimentos", SqlDbType.VarChar, 1, "FlPermitidoRelCaixasVendasRecebimentos")
            .Parameters.Add("@FlPermitidoRelCapitalDeGiro", SqlDbType.VarChar, 1, "FlPermitidoRelCapitalDeGiro")
            .Parameters.Add("@FlPermitidoRelCheques", SqlDbType.VarChar, 1, "FlPermitidoRelCheques")
            .Parameters.Add("@FlPermitidoRelClientes", SqlDbType.VarChar, 1, "FlPermitidoRelClientes")
            .Parameters.Add("@FlPermitidoRelCompras", SqlDbType.VarChar, 1, "FlPermitidoRelCompras")
            .Parameters.Add("@FlPermitidoRelConciliacaoDosTanques", SqlDbType.VarChar, 1, "FlPermitidoRelConciliacaoDosTanques")
            .Parameters.Add("@FlPermitidoRelContasAPagar", SqlDbType.VarChar, 1, "FlPermitidoRelContasAPagar")
            .Parameters.Add("@FlPermitidoRelContasAReceber", SqlDbType.VarChar, 1, "FlPermitidoRelContasAReceber")
            .Parameters.Add("@FlPermitidoRelControleDeentradas", SqlDbType.VarChar, 1, "FlPermitidoRelControleDeentradas")
            .Parameters.Add("@FlPermitidoRelCuponsFiscais", SqlDbType.VarChar, 1, "FlPermitidoRelCuponsFiscais")
            .Parameters.Add("@FlPermitidoRelDespesas", SqlDbType.VarChar, 1, "FlPermitidoRelDespesas")
            .Parameters.Add("@FlPermitidoRelEstoque", SqlDbType.VarChar, 1, "FlPermitidoRelEstoque")
            .Parameters.Add("@FlPermitidoRelEstoqueDeCombustiveis", SqlDbType.VarChar, 1, "FlPermitidoRelEstoqueDeCombustiveis")
            .Parameters.Add("@FlPermitidoRelFaturamento", SqlDbType.VarChar, 1, "FlPermitidoRelFaturamento")
            .Parameters.Add("@FlPermitidoRelHistoricoPrecosCombustiveis", SqlDbType.VarChar, 1, "FlPermitidoRelHistoricoPrecosCombustiveis")
            .Parameters.Add("@FlPermitidoRelInadimplencia", SqlDbType.VarChar, 1, "FlPermitidoRelInadimplencia")
            .Parameters.Add("@FlPermitidoRelLMC", SqlDbType.VarChar, 1, "FlPermitidoRelLMC")
            .Parameters.Add("@FlPermitidoRelMovimentoDeCombustiveis", SqlDbType.VarChar, 1, "FlPermitidoRelMovimentoDeCombustiveis")
            .Parameters.Add("@FlPermitidoRelNotasDeEntrada", SqlDbType.VarChar, 1, "FlPermitidoRelNotasDeEntrada")
            .Parameters.Add("@FlPermitidoRelNotasDeSaida", SqlDbType.VarChar, 1, "FlPermitidoRelNotasDeSaida")
            .Parameters.Add("@FlPermitidoRelPagamentos", SqlDbType.VarChar, 1, "FlPermitidoRelPagamentos")
            .Parameters.Add("@FlPermitidoRelPrecoNegociado", SqlDbType.VarChar, 1, "FlPermitidoRelPrecoNegociado")
            .Parameters.Add("@FlPermitidoRelPrecos", SqlDbType.VarChar, 1, "FlPermitidoRelPrecos")
            .Parameters.Add("@FlPermitidoRelPrecoVendaMargem", SqlDbType.VarChar, 1, "FlPermitidoRelPrecoVendaMargem")
            .Parameters.Add("@FlPermitidoRelRecebimentoVendas", SqlDbType.VarChar, 1, "FlPermitidoRelRecebimentoVendas")
            .Parameters.Add("@FlPermitidoRelSugestaoDeCompra", SqlDbType.VarChar, 1, "FlPermitidoRelSugestaoDeCompra")
            .Parameters.Add("@FlPermitidoRelVeiculos", SqlDbType.VarChar, 1, "FlPermitidoRelVeiculos")
            .Parameters.Add("@FlPermitidoRelVendas", SqlDbType.VarChar, 1, "FlPermitidoRelVendas")
            .Parameters.Add("@FlRBalancete_I", SqlDbType.VarChar, 1, "FlRBalancete_I")
            ' The Ic_-prefixed parameters are bound exactly like the Fl ones: one-character
            ' VarChar, value from the same-named column, Current version.
            .Parameters.Add("@Ic_AlterarCaixaGeral", SqlDbType.VarChar, 1, "Ic_AlterarCaixaGeral")
            .Parameters.Add("@Ic_AlterarCartaFrete", SqlDbType.VarChar, 1, "Ic_AlterarCartaFrete")
            .Parameters.Add("@Ic_ConsultarCaixaGeral", SqlDbType.VarChar, 1, "Ic_ConsultarCaixaGeral")
            .Parameters.Add("@Ic_ConsultarCartaFrete", SqlDbType.VarChar, 1, "Ic_ConsultarCartaFrete")
            .Parameters.Add("@Ic_DefinirLimiteCredito", SqlDbType.VarChar, 1, "Ic_DefinirLimiteCredito")
            .Parameters.Add("@Ic_ExcluirCaixaGeral", SqlDbType.VarChar, 1, "Ic_ExcluirCaixaGeral")
            .Parameters.Add("@Ic_ExcluirCartaFrete", SqlDbType.VarChar, 1, "Ic_ExcluirCartaFrete")
            .Parameters.Add("@Ic_IncluirCaixaGeral", SqlDbType.VarChar, 1, "Ic_IncluirCaixaGeral")
            .Parameters.Add("@Ic_IncluirCartaFrete", SqlDbType.VarChar, 1, "Ic_IncluirCartaFrete")
            ' This parameter and Ic_Sincronizado are typed Bit instead of VarChar, so the row
            ' value must convert to a boolean. True/False and numeric values convert. A string
            ' other than "True" or "False", such as "S", fails with a conversion error when the
            ' command runs. The size 6 has no effect on a fixed-length type.
            .Parameters.Add("@Ic_PermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom", SqlDbType.Bit, 6, "Ic_PermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom")
            .Parameters.Add("@Ic_PermitidoConciliarBanco", SqlDbType.VarChar, 1, "Ic_PermitidoConciliarBanco")
            .Parameters.Add("@Ic_PermitidoConciliarCaixaGeral", SqlDbType.VarChar, 1, "Ic_PermitidoConciliarCaixaGeral")
            .Parameters.Add("@Ic_PermitidoCorrigirValorDasSangrias", SqlDbType.VarChar, 1, "Ic_PermitidoCorrigirValorDasSangrias")
            .Parameters.Add("@Ic_PermitidoDesconciliarBanco", SqlDbType.VarChar, 1, "Ic_PermitidoDesconciliarBanco")
            .Parameters.Add("@Ic_PermitidoDesconciliarCaixaGeral", SqlDbType.VarChar, 1, "Ic_PermitidoDesconciliarCaixaGeral")
            .Parameters.Add("@Ic_PermitidoVisualizarEstoqueNoInventario", SqlDbType.VarChar, 1, "Ic_PermitidoVisualizarEstoqueNoInventario")
            .Parameters.Add("@Ic_PermitirConciliarTanques", SqlDbType.VarChar, 1, "Ic_PermitirConciliarTanques")
            .Parameters.Add("@Ic_PermitirLancarOutrosDebitosEOutrosCreditos", SqlDbType.VarChar, 1, "Ic_PermitirLancarOutrosDebitosEOutrosCreditos")
            .Parameters.Add("@Ic_PermitirTransferirEmbalagem", SqlDbType.VarChar, 1, "Ic_PermitirTransferirEmbalagem")
            .Parameters.Add("@Ic_PermitirVerAbastecimentoOutrosNoPDV", SqlDbType.VarChar, 1, "Ic_PermitirVerAbastecimentoOutrosNoPDV")
            ' Ic_Sincronizado uses the same Bit binding. Because the update sends every mapped
            ' column, this value is written back on each row update exactly as it stands in the
            ' DataRow.
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            ' Nm_Usuario is capped at 20 characters. A longer name in the row is truncated
            ' silently, just like the other sized strings.
            .Parameters.Add("@Nm_Usuario", SqlDbType.VarChar, 20, "Nm_Usuario")
            ' No_NivelAcessoUsuario goes out as Int. A row value that does not fit in 32 bits, or
            ' a string that is not numeric, raises a conversion error when the adapter fills the
            ' parameter.
            .Parameters.Add("@No_NivelAcessoUsuario", SqlDbType.Int, 10, "No_NivelAcessoUsuario")
            ' Neither Decimal parameter gets Precision or Scale, and Size 15 does not set them, so
            ' SqlClient infers both from each value sent. For example, 12.5 goes out with
            ' precision 3 and scale 1, and the server then converts it to the column's own decimal
            ' type during the UPDATE.
            .Parameters.Add("@Tx_MaximoDescontoCF", SqlDbType.Decimal, 15, "Tx_MaximoDescontoCF")
            .Parameters.Add("@Tx_MaximoDescontoItemCF", SqlDbType.Decimal, 15, "Tx_MaximoDescontoItemCF")
            ' From here on, entries no longer follow alphabetical order. Placement is free because
            ' binding is by name, but each parameter name may appear only once in the collection.
            .Parameters.Add("@Ic_PermitidoConsultaPrecoPorCodigoBarrasNoPdv", SqlDbType.VarChar, 1, "Ic_PermitidoConsultaPrecoPorCodigoBarrasNoPdv")
            .Parameters.Add("@FlMEntregador_C", SqlDbType.VarChar, 1, "FlMEntregador_C")
            .Parameters.Add("@FlMEntregador_E", SqlDbType.VarChar, 1, "FlMEntregador_E")
            .Parameters.Add("@FlMEntregador_I", SqlDbType.VarChar, 1, "FlMEntregador_I")
            .Parameters.Add("@FlMEntregador_A", SqlDbType.VarChar, 1, "FlMEntregador_A")
            .Parameters.Add("@Ic_AndamentoPedido", SqlDbType.VarChar, 1, "Ic_AndamentoPedido")
            ' From here most groups use the Ic_ prefix with suffixes in the order I, A, C, E. Each
            ' still maps one-to-one onto a same-named DataTable column and a same-named
            ' placeholder in the UPDATE text.
            .Parameters.Add("@Ic_ParametroFidelidade", SqlDbType.VarChar, 1, "Ic_ParametroFidelidade")
            .Parameters.Add("@Ic_RegraPontuacao_I", SqlDbType.VarChar, 1, "Ic_RegraPontuacao_I")
            .Parameters.Add("@Ic_RegraPontuacao_A", SqlDbType.VarChar, 1, "Ic_RegraPontuacao_A")
            .Parameters.Add("@Ic_RegraPontuacao_C", SqlDbType.VarChar, 1, "Ic_RegraPontuacao_C")
            .Parameters.Add("@Ic_RegraPontuacao_E", SqlDbType.VarChar, 1, "Ic_RegraPontuacao_E")
            .Parameters.Add("@Ic_ClienteFidelidade_I", SqlDbType.VarChar, 1, "Ic_ClienteFidelidade_I")
            .Parameters.Add("@Ic_ClienteFidelidade_A", SqlDbType.VarChar, 1, "Ic_ClienteFidelidade_A")
            .Parameters.Add("@Ic_ClienteFidelidade_C", SqlDbType.VarChar, 1, "Ic_ClienteFidelidade_C")
            .Parameters.Add("@Ic_ClienteFidelidade_E", SqlDbType.VarChar, 1, "Ic_ClienteFidelidade_E")
            .Parameters.Add("@Ic_EtiquetaRFID_I", SqlDbType.VarChar, 1, "Ic_EtiquetaRFID_I")
            .Parameters.Add("@Ic_EtiquetaRFID_A", SqlDbType.VarChar, 1, "Ic_EtiquetaRFID_A")
            .Parameters.Add("@Ic_EtiquetaRFID_C", SqlDbType.VarChar, 1, "Ic_EtiquetaRFID_C")
            .Parameters.Add("@Ic_EtiquetaRFID_E", SqlDbType.VarChar, 1, "Ic_EtiquetaRFID_E")
            .Parameters.Add("@Ic_PontosFidelidade_I", SqlDbType.VarChar, 1, "Ic_PontosFidelidade_I")
            .Parameters.Add("@Ic_PontosFidelidade_A", SqlDbType.VarChar, 1, "Ic_PontosFidelidade_A")
            .Parameters.Add("@Ic_PontosFidelidade_C", SqlDbType.VarChar, 1, "Ic_PontosFidelidade_C")
            .Parameters.Add("@Ic_PontosFidelidade_E", SqlDbType.VarChar, 1, "Ic_PontosFidelidade_E")
            .Parameters.Add("@Ic_ResgateFidelidade_I", SqlDbType.VarChar, 1, "Ic_ResgateFidelidade_I")
            .Parameters.Add("@Ic_ResgateFidelidade_A", SqlDbType.VarChar, 1, "Ic_ResgateFidelidade_A")
            .Parameters.Add("@Ic_ResgateFidelidade_C", SqlDbType.VarChar, 1, "Ic_ResgateFidelidade_C")
            .Parameters.Add("@Ic_ResgateFidelidade_E", SqlDbType.VarChar, 1, "Ic_ResgateFidelidade_E")
            .Parameters.Add("@Ic_Brinde_I", SqlDbType.VarChar, 1, "Ic_Brinde_I")
            .Parameters.Add("@Ic_Brinde_A", SqlDbType.VarChar, 1, "Ic_Brinde_A")
            .Parameters.Add("@Ic_Brinde_C", SqlDbType.VarChar, 1, "Ic_Brinde_C")
            .Parameters.Add("@Ic_Brinde_E", SqlDbType.VarChar, 1, "Ic_Brinde_E")
            ' Ds_VariavelDeAmbiente is the widest string: up to 5000 characters are sent. Anything
            ' longer in the row is cut to 5000 before it reaches the server, with no error raised.
            .Parameters.Add("@Ds_VariavelDeAmbiente", SqlDbType.VarChar, 5000, "Ds_VariavelDeAmbiente")
            ' Some groups are partial. Ic_Abastecimento has only _C, Ic_ConciliacaoCartao and
            ' Ic_GradeComissao have only _A and _C, and several others have a single _C. The
            ' UPDATE text must not reference a suffix that is not added here, or execution fails
            ' on an undeclared variable.
            .Parameters.Add("@Ic_Abastecimento_C", SqlDbType.VarChar, 1, "Ic_Abastecimento_C")
            .Parameters.Add("@Ic_Adquirente_A", SqlDbType.VarChar, 1, "Ic_Adquirente_A")
            .Parameters.Add("@Ic_Adquirente_C", SqlDbType.VarChar, 1, "Ic_Adquirente_C")
            .Parameters.Add("@Ic_Adquirente_E", SqlDbType.VarChar, 1, "Ic_Adquirente_E")
            .Parameters.Add("@Ic_Adquirente_I", SqlDbType.VarChar, 1, "Ic_Adquirente_I")
            .Parameters.Add("@Ic_ChequeTroco_A", SqlDbType.VarChar, 1, "Ic_ChequeTroco_A")
            .Parameters.Add("@Ic_ChequeTroco_C", SqlDbType.VarChar, 1, "Ic_ChequeTroco_C")
            .Parameters.Add("@Ic_ChequeTroco_E", SqlDbType.VarChar, 1, "Ic_ChequeTroco_E")
            .Parameters.Add("@Ic_ChequeTroco_I", SqlDbType.VarChar, 1, "Ic_ChequeTroco_I")
            .Parameters.Add("@Ic_ConciliacaoCartao_A", SqlDbType.VarChar, 1, "Ic_ConciliacaoCartao_A")
            .Parameters.Add("@Ic_ConciliacaoCartao_C", SqlDbType.VarChar, 1, "Ic_ConciliacaoCartao_C")
            .Parameters.Add("@Ic_Ctrc_A", SqlDbType.VarChar, 1, "Ic_Ctrc_A")
            .Parameters.Add("@Ic_Ctrc_C", SqlDbType.VarChar, 1, "Ic_Ctrc_C")
            .Parameters.Add("@Ic_Ctrc_E", SqlDbType.VarChar, 1, "Ic_Ctrc_E")
            .Parameters.Add("@Ic_Ctrc_I", SqlDbType.VarChar, 1, "Ic_Ctrc_I")
            .Parameters.Add("@Ic_Deposito_A", SqlDbType.VarChar, 1, "Ic_Deposito_A")
            .Parameters.Add("@Ic_Deposito_C", SqlDbType.VarChar, 1, "Ic_Deposito_C")
            .Parameters.Add("@Ic_Deposito_E", SqlDbType.VarChar, 1, "Ic_Deposito_E")
            .Parameters.Add("@Ic_Deposito_I", SqlDbType.VarChar, 1, "Ic_Deposito_I")
            .Parameters.Add("@Ic_Estoque_C", SqlDbType.VarChar, 1, "Ic_Estoque_C")
            .Parameters.Add("@Ic_EventoFolhaPagamento_A", SqlDbType.VarChar, 1, "Ic_EventoFolhaPagamento_A")
            .Parameters.Add("@Ic_EventoFolhaPagamento_C", SqlDbType.VarChar, 1, "Ic_EventoFolhaPagamento_C")
            .Parameters.Add("@Ic_EventoFolhaPagamento_E", SqlDbType.VarChar, 1, "Ic_EventoFolhaPagamento_E")
            .Parameters.Add("@Ic_EventoFolhaPagamento_I", SqlDbType.VarChar, 1, "Ic_EventoFolhaPagamento_I")
            ' Ic_ExportacaoArquivoFiscal is a lone flag among the groups. It is bound the same
            ' way: one character, taken from the same-named column.
            .Parameters.Add("@Ic_ExportacaoArquivoFiscal", SqlDbType.VarChar, 1, "Ic_ExportacaoArquivoFiscal")
            .Parameters.Add("@Ic_FolhaPagamento_A", SqlDbType.VarChar, 1, "Ic_FolhaPagamento_A")
            .Parameters.Add("@Ic_FolhaPagamento_C", SqlDbType.VarChar, 1, "Ic_FolhaPagamento_C")
            .Parameters.Add("@Ic_FolhaPagamento_E", SqlDbType.VarChar, 1, "Ic_FolhaPagamento_E")
            .Parameters.Add("@Ic_FolhaPagamento_I", SqlDbType.VarChar, 1, "Ic_FolhaPagamento_I")
            .Parameters.Add("@Ic_GradeComissao_A", SqlDbType.VarChar, 1, "Ic_GradeComissao_A")
            .Parameters.Add("@Ic_GradeComissao_C", SqlDbType.VarChar, 1, "Ic_GradeComissao_C")
            .Parameters.Add("@Ic_Haver_C", SqlDbType.VarChar, 1, "Ic_Haver_C")
            .Parameters.Add("@Ic_Inadimplencia_C", SqlDbType.VarChar, 1, "Ic_Inadimplencia_C")
            .Parameters.Add("@Ic_InformacoesGerenciaisEResultado", SqlDbType.VarChar, 1, "Ic_InformacoesGerenciaisEResultado")
            .Parameters.Add("@Ic_LancamentoPontoProgramaFidelidade_A", SqlDbType.VarChar, 1, "Ic_LancamentoPontoProgramaFidelidade_A")
            .Parameters.Add("@Ic_LancamentoPontoProgramaFidelidade_C", SqlDbType.VarChar, 1, "Ic_LancamentoPontoProgramaFidelidade_C")
            .Parameters.Add("@Ic_LancamentoPontoProgramaFidelidade_E", SqlDbType.VarChar, 1, "Ic_LancamentoPontoProgramaFidelidade_E")
            .Parameters.Add("@Ic_LancamentoPontoProgramaFidelidade_I", SqlDbType.VarChar, 1, "Ic_LancamentoPontoProgramaFidelidade_I")
            .Parameters.Add("@Ic_MovimentoCombustivel_C", SqlDbType.VarChar, 1, "Ic_MovimentoCombustivel_C")
            .Parameters.Add("@Ic_NegociacaoPreco_A", SqlDbType.VarChar, 1, "Ic_NegociacaoPreco_A")
            .Parameters.Add("@Ic_NegociacaoPreco_C", SqlDbType.VarChar, 1, "Ic_NegociacaoPreco_C")
            .Parameters.Add("@Ic_NegociacaoPreco_E", SqlDbType.VarChar, 1, "Ic_NegociacaoPreco_E")
            .Parameters.Add("@Ic_NegociacaoPreco_I", SqlDbType.VarChar, 1, "Ic_NegociacaoPreco_I")
            .Parameters.Add("@Ic_Pagamento_C", SqlDbType.VarChar, 1, "Ic_Pagamento_C")
            .Parameters.Add("@Ic_Preco_C", SqlDbType.VarChar, 1, "Ic_Preco_C")
            .Parameters.Add("@Ic_Recebimento_C", SqlDbType.VarChar, 1, "Ic_Recebimento_C")
            .Parameters.Add("@Ic_Receita_A", SqlDbType.VarChar, 1, "Ic_Receita_A")
            .Parameters.Add("@Ic_Receita_C", SqlDbType.VarChar, 1, "Ic_Receita_C")
            .Parameters.Add("@Ic_Receita_E", SqlDbType.VarChar, 1, "Ic_Receita_E")
            .Parameters.Add("@Ic_Receita_I", SqlDbType.VarChar, 1, "Ic_Receita_I")
            .Parameters.Add("@Ic_ResgateCheque_A", SqlDbType.VarChar, 1, "Ic_ResgateCheque_A")
            .Parameters.Add("@Ic_ResgateCheque_C", SqlDbType.VarChar, 1, "Ic_ResgateCheque_C")
            .Parameters.Add("@Ic_ResgateCheque_E", SqlDbType.VarChar, 1, "Ic_ResgateCheque_E")
            .Parameters.Add("@Ic_ResgateCheque_I", SqlDbType.VarChar, 1, "Ic_ResgateCheque_I")
            .Parameters.Add("@Ic_Resultado_C", SqlDbType.VarChar, 1, "Ic_Resultado_C")
            .Parameters.Add("@Ic_Saque_A", SqlDbType.VarChar, 1, "Ic_Saque_A")
            .Parameters.Add("@Ic_Saque_C", SqlDbType.VarChar, 1, "Ic_Saque_C")
            .Parameters.Add("@Ic_Saque_E", SqlDbType.VarChar, 1, "Ic_Saque_E")
            .Parameters.Add("@Ic_Saque_I", SqlDbType.VarChar, 1, "Ic_Saque_I")
            ' Qt_MaximoDiasPermitidoGerarNfeDeNfce is the only integer among the trailing
            ' parameters. DBNull goes out as NULL, and a value outside the Int range raises an
            ' overflow when the parameter is filled.
            .Parameters.Add("@Qt_MaximoDiasPermitidoGerarNfeDeNfce", SqlDbType.Int, 10, "Qt_MaximoDiasPermitidoGerarNfeDeNfce")
            ' Each of these last eight entries is a standalone one-character VarChar flag. Each
            ' needs its own matching column and placeholder, just like the grouped ones.
            .Parameters.Add("@Ic_IncluirFechamentoCartao", SqlDbType.VarChar, 1, "Ic_IncluirFechamentoCartao")
            .Parameters.Add("@Ic_AlterarFechamentoCartao", SqlDbType.VarChar, 1, "Ic_AlterarFechamentoCartao")
            .Parameters.Add("@Ic_ConsultarFechamentoCartao", SqlDbType.VarChar, 1, "Ic_ConsultarFechamentoCartao")
            .Parameters.Add("@Ic_ExcluirFechamentoCartao", SqlDbType.VarChar, 1, "Ic_ExcluirFechamentoCartao")
            .Parameters.Add("@Ic_ExcluirItemDeNfce", SqlDbType.VarChar, 1, "Ic_ExcluirItemDeNfce")
            .Parameters.Add("@Ic_CancelarNfce", SqlDbType.VarChar, 1, "Ic_CancelarNfce")
            .Parameters.Add("@Ic_InutilizarNfce", SqlDbType.VarChar, 1, "Ic_InutilizarNfce")
            ' This is the final parameter. Any @name in the UPDATE text that does not appear
            ' somewhere in this list has no binding, and the statement fails when it runs.
            .Parameters.Add("@Ic_PermitidoInformarDataAberturaCaixaNoGerencial", SqlDbType.VarChar, 1, "Ic_PermitidoInformarDataAberturaCaixaNoGerencial")

        End With
        ' The command leaves carrying only parameter definitions, and each Value is filled per row
        ' by the adapter at update time. Running it directly, for example with ExecuteNonQuery,
        ' without first setting every Value fails, because SqlClient treats a parameter whose
        ' Value is Nothing as not supplied.
        Return comandoAtualizar
    End Function

#End Region

End Class
