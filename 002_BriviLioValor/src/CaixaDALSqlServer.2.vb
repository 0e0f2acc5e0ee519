' Reads and writes rows of one SQL Server table through an open connection held by a BancoDeDados
' object, and implements ICaixaDAL. An update copies every field of a CaixaBO into a prepared
' command, and a delete removes a row by a four-part key: CdFuncionario, CdPessoaUsuaria,
' DtAbertura and NoSequencial. The remaining methods run single-value queries: an existence test,
' a checksum and an identifier by that key, and a last-record lookup. Commands come either from
' builders in the class's other part (_consultarComandoAtualizar, _consultarComandoExcluir) or
' from SQL text supplied by CaixaDALSQL. Every method runs its command and wraps any SqlException
' in an ExecuteSqlException carrying the command details. Each method needs BDados.Conexao to be
' open before it is called.
Imports System.Data.SqlClient
Imports System.Exception
Imports System.Data
Imports BriviLio.Valor.Comum.Conversor

Partial Public Class CaixaDALSqlServer
    Implements ICaixaDAL

    ''' <summary>
    ''' Writes every column of the CaixaBO through the update command, so a field left empty in the
    ''' object overwrites the stored column with NULL rather than keeping it.
    ''' </summary>
    Private Overloads Sub _alterar(ByRef BDados As BancoDeDados, CaixaBO As CaixaBO) Implements ICaixaDAL._alterar

        ' Cria o comando a partir da referência da classe de acesso à base de dados
        With BDados
            ' The command comes already built with its parameters, so every name assigned below
            ' must exist in it; a name the builder did not add makes the indexer fail before
            ' anything runs.
            Dim Comando_ = _consultarComandoAtualizar(.Conexao)

            With CaixaBO

                ' Atribui os dados dos parâmetros
                If Not IsDBNull(.CdCaixa) Then
                    Comando_.Parameters("@Cd_Caixa").Value = .CdCaixa
                Else
                    Comando_.Parameters("@Cd_Caixa").Value = Convert.DBNull
                End If
                ' Comparing with Nothing compares with the property's default value, so a
                ' CdFuncionario of 0 is sent as NULL while 7 is sent as 7; the same rule applies
                ' to every field tested with <> Nothing below.
                If .CdFuncionario <> Nothing Then
                    Comando_.Parameters("@Cd_Funcionario").Value = .CdFuncionario
                Else
                    Comando_.Parameters("@Cd_Funcionario").Value = Convert.DBNull
                End If
                If Not IsDBNull(.CdFuncionarioControladorEstoquePv) Then
                    Comando_.Parameters("@Cd_FuncionarioControladorEstoquePv").Value = .CdFuncionarioControladorEstoquePv
                Else
                    Comando_.Parameters("@Cd_FuncionarioControladorEstoquePv").Value = Convert.DBNull
                End If
                If Not IsDBNull(.CdFuncionarioEstoquePvAnterior) Then
                    Comando_.Parameters("@Cd_FuncionarioEstoquePvAnterior").Value = .CdFuncionarioEstoquePvAnterior
                Else
                    Comando_.Parameters("@Cd_FuncionarioEstoquePvAnterior").Value = Convert.DBNull
                End If
                ' As with CdFuncionario, a CdPessoaUsuaria of 0 goes to the server as NULL, not as
                ' the number 0.
                If .CdPessoaUsuaria <> Nothing Then
                    Comando_.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    Comando_.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
                If Not IsDBNull(.CdSituacao) Then
                    Comando_.Parameters("@Cd_Situacao").Value = .CdSituacao
                Else
                    Comando_.Parameters("@Cd_Situacao").Value = Convert.DBNull
                End If
                If .CdTipoCaixa <> Nothing Then
                    Comando_.Parameters("@Cd_TipoCaixa").Value = .CdTipoCaixa
                Else
                    Comando_.Parameters("@Cd_TipoCaixa").Value = Convert.DBNull
                End If
                ' For a Date, Nothing means its default value (midnight of 1 January, year 1), so
                ' an unset opening date reaches the database as NULL instead of as that date.
                If .DtAbertura <> Nothing Then
                    Comando_.Parameters("@Dt_Abertura").Value = .DtAbertura
                Else
                    Comando_.Parameters("@Dt_Abertura").Value = Convert.DBNull
                End If
                If .DtAberturaControladorEstoquePv <> Nothing Then
                    Comando_.Parameters("@Dt_AberturaControladorEstoquePv").Value = .DtAberturaControladorEstoquePv
                Else
                    Comando_.Parameters("@Dt_AberturaControladorEstoquePv").Value = Convert.DBNull
                End If
                If .DtAberturaEstoquePvAnterior <> Nothing Then
                    Comando_.Parameters("@Dt_AberturaEstoquePvAnterior").Value = .DtAberturaEstoquePvAnterior
                Else
                    Comando_.Parameters("@Dt_AberturaEstoquePvAnterior").Value = Convert.DBNull
                End If
                If .DtFechamento <> Nothing Then
                    Comando_.Parameters("@Dt_Fechamento").Value = .DtFechamento
                Else
                    Comando_.Parameters("@Dt_Fechamento").Value = Convert.DBNull
                End If
                ' The same default-date rule applies to the closing and general-cash-posting
                ' dates, and to the other date fields in this block.
                If .DtLancamentoCaixaGeral <> Nothing Then
                    Comando_.Parameters("@Dt_LancamentoCaixaGeral").Value = .DtLancamentoCaixaGeral
                Else
                    Comando_.Parameters("@Dt_LancamentoCaixaGeral").Value = Convert.DBNull
                End If
                If Not IsDBNull(.FlConferido) Then
                    Comando_.Parameters("@Fl_Conferido").Value = .FlConferido
                Else
                    Comando_.Parameters("@Fl_Conferido").Value = Convert.DBNull
                End If
                If Not IsDBNull(.FlRecebimentos) Then
                    Comando_.Parameters("@Fl_Recebimentos").Value = .FlRecebimentos
                Else
                    Comando_.Parameters("@Fl_Recebimentos").Value = Convert.DBNull
                End If
                If Not IsDBNull(.FlTotCombustiveisVendidos) Then
                    Comando_.Parameters("@Fl_TotCombustiveisVendidos").Value = .FlTotCombustiveisVendidos
                Else
                    Comando_.Parameters("@Fl_TotCombustiveisVendidos").Value = Convert.DBNull
                End If
                If Not IsDBNull(.FlTotContasRec) Then
                    Comando_.Parameters("@Fl_TotContasRec").Value = .FlTotContasRec
                Else
                    Comando_.Parameters("@Fl_TotContasRec").Value = Convert.DBNull
                End If
                If Not IsDBNull(.FlTotProdutosVend) Then
                    Comando_.Parameters("@Fl_TotProdutosVend").Value = .FlTotProdutosVend
                Else
                    Comando_.Parameters("@Fl_TotProdutosVend").Value = Convert.DBNull
                End If
                If Not IsDBNull(.FlTotServicos) Then
                    Comando_.Parameters("@Fl_TotServicos").Value = .FlTotServicos
                Else
                    Comando_.Parameters("@Fl_TotServicos").Value = Convert.DBNull
                End If
                If Not IsDBNull(.FlVendaCredito) Then
                    Comando_.Parameters("@Fl_VendaCredito").Value = .FlVendaCredito
                Else
                    Comando_.Parameters("@Fl_VendaCredito").Value = Convert.DBNull
                End If
                ' IsNot Nothing is a reference test, so only a missing time value (null reference)
                ' becomes NULL; any value that is present, even an empty one, is sent as it is.
                If .HrAbertura IsNot Nothing Then
                    Comando_.Parameters("@Hr_Abertura").Value = .HrAbertura
                Else
                    Comando_.Parameters("@Hr_Abertura").Value = Convert.DBNull
                End If
                If .HrFechamento IsNot Nothing Then
                    Comando_.Parameters("@Hr_Fechamento").Value = .HrFechamento
                Else
                    Comando_.Parameters("@Hr_Fechamento").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcSincronizado) Then
                    Comando_.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    Comando_.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoModoCalculoDinheiroNoCaixaVendasRecebimentos) Then
                    Comando_.Parameters("@No_ModoCalculoDinheiroNoCaixaVendasRecebimentos").Value = .NoModoCalculoDinheiroNoCaixaVendasRecebimentos
                Else
                    Comando_.Parameters("@No_ModoCalculoDinheiroNoCaixaVendasRecebimentos").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoModoControleEstoqueProdutos) Then
                    Comando_.Parameters("@No_ModoControleEstoqueProdutos").Value = .NoModoControleEstoqueProdutos
                Else
                    Comando_.Parameters("@No_ModoControleEstoqueProdutos").Value = Convert.DBNull
                End If
                ' A sequence number of 0 is treated as unset and stored as NULL, while the key
                ' columns are written with whatever the object holds.
                If .NoSequencial <> Nothing Then
                    Comando_.Parameters("@No_Sequencial").Value = .NoSequencial
                Else
                    Comando_.Parameters("@No_Sequencial").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoSequencialControladorEstoquePv) Then
                    Comando_.Parameters("@No_SequencialControladorEstoquePv").Value = .NoSequencialControladorEstoquePv
                Else
                    Comando_.Parameters("@No_SequencialControladorEstoquePv").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoSequencialEstoquePvAnterior) Then
                    Comando_.Parameters("@No_SequencialEstoquePvAnterior").Value = .NoSequencialEstoquePvAnterior
                Else
                    Comando_.Parameters("@No_SequencialEstoquePvAnterior").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlAbastecimentosPendentes) Then
                    Comando_.Parameters("@Vl_AbastecimentosPendentes").Value = .VlAbastecimentosPendentes
                Else
                    Comando_.Parameters("@Vl_AbastecimentosPendentes").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlComissao) Then
                    Comando_.Parameters("@Vl_Comissao").Value = .VlComissao
                Else
                    Comando_.Parameters("@Vl_Comissao").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlCredOutroCaixa) Then
                    Comando_.Parameters("@Vl_CredOutroCaixa").Value = .VlCredOutroCaixa
                Else
                    Comando_.Parameters("@Vl_CredOutroCaixa").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlDebOutroCaixa) Then
                    Comando_.Parameters("@Vl_DebOutroCaixa").Value = .VlDebOutroCaixa
                Else
                    Comando_.Parameters("@Vl_DebOutroCaixa").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlDescontoCF) Then
                    Comando_.Parameters("@Vl_DescontoCF").Value = .VlDescontoCF
                Else
                    Comando_.Parameters("@Vl_DescontoCF").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlDiferenca) Then
                    Comando_.Parameters("@Vl_Diferenca").Value = .VlDiferenca
                Else
                    Comando_.Parameters("@Vl_Diferenca").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlFaltaSangria) Then
                    Comando_.Parameters("@Vl_FaltaSangria").Value = .VlFaltaSangria
                Else
                    Comando_.Parameters("@Vl_FaltaSangria").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlOutrosCreditos) Then
                    Comando_.Parameters("@Vl_OutrosCreditos").Value = .VlOutrosCreditos
                Else
                    Comando_.Parameters("@Vl_OutrosCreditos").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlOutrosDebitos) Then
                    Comando_.Parameters("@Vl_OutrosDebitos").Value = .VlOutrosDebitos
                Else
                    Comando_.Parameters("@Vl_OutrosDebitos").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlRecebimentos) Then
                    Comando_.Parameters("@Vl_Recebimentos").Value = .VlRecebimentos
                Else
                    Comando_.Parameters("@Vl_Recebimentos").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlResultado) Then
                    Comando_.Parameters("@Vl_Resultado").Value = .VlResultado
                Else
                    Comando_.Parameters("@Vl_Resultado").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlSobraSangria) Then
                    Comando_.Parameters("@Vl_SobraSangria").Value = .VlSobraSangria
                Else
                    Comando_.Parameters("@Vl_SobraSangria").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlSuprimento) Then
                    Comando_.Parameters("@Vl_Suprimento").Value = .VlSuprimento
                Else
                    Comando_.Parameters("@Vl_Suprimento").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlTotCombustiveisVend) Then
                    Comando_.Parameters("@Vl_TotCombustiveisVend").Value = .VlTotCombustiveisVend
                Else
                    Comando_.Parameters("@Vl_TotCombustiveisVend").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlTotContasRec) Then
                    Comando_.Parameters("@Vl_TotContasRec").Value = .VlTotContasRec
                Else
                    Comando_.Parameters("@Vl_TotContasRec").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlTotCreditos) Then
                    Comando_.Parameters("@Vl_TotCreditos").Value = .VlTotCreditos
                Else
                    Comando_.Parameters("@Vl_TotCreditos").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlTotDebitos) Then
                    Comando_.Parameters("@Vl_TotDebitos").Value = .VlTotDebitos
                Else
                    Comando_.Parameters("@Vl_TotDebitos").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlTotProdutosVend) Then
                    Comando_.Parameters("@Vl_TotProdutosVend").Value = .VlTotProdutosVend
                Else
                    Comando_.Parameters("@Vl_TotProdutosVend").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlTotServicos) Then
                    Comando_.Parameters("@Vl_TotServicos").Value = .VlTotServicos
                Else
                    Comando_.Parameters("@Vl_TotServicos").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlVales) Then
                    Comando_.Parameters("@Vl_Vales").Value = .VlVales
                Else
                    Comando_.Parameters("@Vl_Vales").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlVendaCredito) Then
                    Comando_.Parameters("@Vl_VendaCredito").Value = .VlVendaCredito
                Else
                    Comando_.Parameters("@Vl_VendaCredito").Value = Convert.DBNull
                End If

                ' Atribui os dados dos parâmetros
                If Not IsDBNull(.IcUniaoDeCaixa) Then
                    Comando_.Parameters("@Ic_UniaoDeCaixa").Value = .IcUniaoDeCaixa
                Else
                    Comando_.Parameters("@Ic_UniaoDeCaixa").Value = Convert.DBNull
                End If


                If Not IsDBNull(.VlTotalEntrega) Then
                    Comando_.Parameters("@Vl_TotalEntrega").Value = .VlTotalEntrega
                Else
                    Comando_.Parameters("@Vl_TotalEntrega").Value = Convert.DBNull
                End If


                ' A CdFolhaDePagamento of 0 means no payroll link and is written as NULL.
                If .CdFolhaDePagamento <> Nothing Then
                    Comando_.Parameters("@Cd_FolhaDePagamento").Value = .CdFolhaDePagamento
                Else
                    Comando_.Parameters("@Cd_FolhaDePagamento").Value = Convert.DBNull
                End If

            End With

            Try

                ' The affected-row count is discarded, so an update whose key matches no row ends
                ' without an error.
                Comando_.ExecuteNonQuery()

            Catch ExcecaoSql As SqlException
                ' The new exception's message is built by ParaString.MergeSqlEParametro from the
                ' failed command and the SQL error, and the original SqlException is kept as the
                ' inner exception.
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando_, ExcecaoSql), ExcecaoSql)
            Catch e As Exception
                ' Errors other than SqlException are passed on without being wrapped.
                Throw e
            End Try

        End With

    End Sub


    ''' <summary>
    ''' Deletes the row identified by the four key values; the values are passed both to the command
    ''' builder and into its parameters.
    ''' </summary>
    Private Overloads Sub _excluir(ByRef BDados As BancoDeDados, CdFuncionario As Integer, CdPessoaUsuaria As Integer, DtAbertura As Date, NoSequencial As Byte) Implements ICaixaDAL._excluir

        ' Cria o comando a partir da referência da classe de acesso à base de dados
        With BDados
            ' The builder receives the key values and must create the four parameters assigned
            ' below under exactly these names.
            Dim Comando_ = _consultarComandoExcluir(.Conexao, CdFuncionario, CdPessoaUsuaria, DtAbertura, NoSequencial)

            ' Atribui os parâmetros
            Comando_.Parameters("@Cd_Funcionario").Value = CdFuncionario
            ' Unlike the update, no default-value test is made here, so a key part of 0 is sent as
            ' 0 and not as NULL.
            Comando_.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            Comando_.Parameters("@Dt_Abertura").Value = DtAbertura
            Comando_.Parameters("@No_Sequencial").Value = NoSequencial

            Try

                ' The row count is ignored, so deleting a key that does not exist completes
                ' silently.
                Comando_.ExecuteNonQuery()

            Catch ExcecaoSql As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando_, ExcecaoSql), ExcecaoSql)
            Catch e As Exception
                Throw e
            End Try

        End With

    End Sub


    ''' <summary>
    ''' Returns True when the existence query yields a first-column value whose text is not empty,
    ''' and False when it yields no row.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, CdFuncionario As Integer, CdPessoaUsuaria As Integer, DtAbertura As Date, NoSequencial As Byte) As Boolean Implements ICaixaDAL._existe

        ' Obtém o script Sql do comando
        Dim Sql_ = CaixaDALSQL._existeSQLSelect(CdFuncionario, CdPessoaUsuaria, DtAbertura, NoSequencial)

        ' Cria o comando a partir da referência da classe de acesso à base de dados
        Dim Comando_ As New SqlCommand(Sql_, BDados.Conexao)

        ' Adiciona o parâmetro do Identificador
        If CdFuncionario <> Nothing Then
            ' Each key parameter is added only when its value differs from the default (0, or the
            ' default Date). The SQL text built from the same values may name only the parameters
            ' that are added here; otherwise execution fails for an undeclared variable.
            With Comando_
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If

        ' Adiciona o parâmetro do Identificador
        If CdPessoaUsuaria <> Nothing Then
            With Comando_
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' Adiciona o parâmetro do Identificador
        If DtAbertura <> Nothing Then
            With Comando_
                ' The opening date is sent as DateTime, so its time of day is part of the
                ' comparison.
                .Parameters.Add("@DtAbertura", SqlDbType.DateTime)
                .Parameters("@DtAbertura").Value = DtAbertura
            End With
        End If

        ' Adiciona o parâmetro do Identificador
        If NoSequencial <> Nothing Then
            With Comando_
                ' The Byte sequence number is widened and sent as an Int parameter.
                .Parameters.Add("@NoSequencial", SqlDbType.Int)
                .Parameters("@NoSequencial").Value = NoSequencial
            End With
        End If

        ' Holding the result as a String relies on implicit conversion of whatever ExecuteScalar
        ' returns.
        Dim Resultado_ As String

        ' Tenta executar o comando
        Try

            ' ExecuteScalar returns the first column of the first row, or Nothing when the query
            ' returns no row.
            Resultado_ = Comando_.ExecuteScalar()

            ' In Visual Basic string comparison, Nothing equals String.Empty, so an empty result
            ' gives False. The test is on text, not on a number: a returned 0 becomes "0" and
            ' counts as found.
            If Resultado_ <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch ExcecaoSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando_, ExcecaoSql), ExcecaoSql)
        Catch e As Exception
            Throw e
        End Try

    End Function


    ''' <summary>
    ''' Runs a parameterless query from CaixaDALSQL and returns its single value as an Integer.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ICaixaDAL._consultarIdentificador

        ' Obtém o script Sql do comando
        Dim Sql_ = CaixaDALSQL._consultarSQLSelectIdentificador()

        ' Cria o comando a partir da referência da classe de acesso à base de dados
        Dim Comando_ As New SqlCommand(Sql_, BDados.Conexao)

        Dim Resultado_ As Integer

        ' Tenta executar o comando
        Try

            ' The Object result is converted implicitly to Integer; when the query returns no row,
            ' Nothing converts to 0.
            Resultado_ = Comando_.ExecuteScalar()

        Catch ExcecaoSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando_, ExcecaoSql), ExcecaoSql)
        Catch e As Exception
            Throw e
        End Try

        Return Resultado_

    End Function

    ''' <summary>
    ''' Returns the checksum value stored for the row with the given key, or 0 when there is none.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, CdFuncionario As Integer, CdPessoaUsuaria As Integer, DtAbertura As Date, NoSequencial As Byte) As Integer Implements ICaixaDAL._obterNoCheckSum

        ' Obtém o script Sql do comando
        Dim Sql_ = CaixaDALSQL._obterNoCheckSumSQLSelect(CdFuncionario, CdPessoaUsuaria, DtAbertura, NoSequencial)

        ' Cria o comando a partir da referência da classe de acesso à base de dados
        Dim Comando_ As New SqlCommand(Sql_, BDados.Conexao)

        ' Adiciona o parâmetro do Identificador
        If CdFuncionario <> Nothing Then
            ' Parameters are added under the same conditional rules as in _existe. The checksum
            ' SQL text is built from these same four values and must match the set of parameters
            ' present.
            With Comando_
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If

        ' Adiciona o parâmetro do Identificador
        If CdPessoaUsuaria <> Nothing Then
            With Comando_
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' Adiciona o parâmetro do Identificador
        If DtAbertura <> Nothing Then
            With Comando_
                .Parameters.Add("@DtAbertura", SqlDbType.DateTime)
                .Parameters("@DtAbertura").Value = DtAbertura
            End With
        End If

        ' Adiciona o parâmetro do Identificador
        If NoSequencial <> Nothing Then
            With Comando_
                .Parameters.Add("@NoSequencial", SqlDbType.Int)
                .Parameters("@NoSequencial").Value = NoSequencial
            End With
        End If

        ' Tenta executar o comando
        Try

            ' The first execution only tests for a NULL value and maps it to 0.
            If (IsDBNull(Comando_.ExecuteScalar) = True) Then
                Return 0
            End If

            ' The query runs a second time to get the value returned; when there is no row,
            ' Nothing converts to 0, so both cases give 0.
            Return Comando_.ExecuteScalar()

        Catch ExcecaoSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando_, ExcecaoSql), ExcecaoSql)
        Catch e As Exception
            Throw e
        End Try

    End Function

    ''' <summary>
    ''' Returns the value of a fixed query filtered by user, employee and supply date. Note the
    ''' argument order: CdPessoaUsuaria comes before CdFuncionario.
    ''' </summary>
    Private Function _obterUltimoCaixa(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdFuncionario As Integer, DtAbastecimento As Date) As Integer Implements ICaixaDAL._obterUltimoCaixa

        ' Obtém o script Sql do comando
        Dim Sql_ = CaixaDALSQL.SelectObterUltimoCaixaSQL()

        ' Cria o comando a partir da referência da classe de acesso à base de dados
        Dim Comando_ As New SqlCommand(Sql_, BDados.Conexao)

        ' Adiciona o parâmetro do Identificador
        If CdFuncionario <> Nothing Then
            ' The SQL text here takes no arguments, so it is the same whatever values arrive; if
            ' it names a parameter that a zero or default value caused to be skipped, the
            ' execution fails.
            With Comando_
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If

        ' Adiciona o parâmetro do Identificador
        If CdPessoaUsuaria <> Nothing Then
            With Comando_
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' A DtAbastecimento left at its default is not added, so the query then runs without a
        ' date parameter.
        If DtAbastecimento <> Nothing Then
            With Comando_
                ' SqlDbType.Date carries only the calendar day, so any time of day in
                ' DtAbastecimento is not sent.
                .Parameters.Add("@DtAbastecimento", SqlDbType.Date)
                .Parameters("@DtAbastecimento").Value = DtAbastecimento
            End With
        End If

        ' Tenta executar o comando
        Try

            ' The scalar result is converted to Integer on return; when no row comes back, Nothing
            ' becomes 0.
            Return Comando_.ExecuteScalar()

        Catch ExcecaoSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando_, ExcecaoSql), ExcecaoSql)
        Catch e As Exception
            Throw e
        End Try
    End Function

End Class
