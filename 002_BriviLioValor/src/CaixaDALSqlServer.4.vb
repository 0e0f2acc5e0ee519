' Provides the cash-register data layer's SQL Server commands: card sales, managerial-account
' postings, PV stock import and sales calculation, checks run when a register closes, and cash
' summary data. Each method gets SQL text from CaixaDALSQL (or names a stored procedure), binds
' the user code plus a register or employee key as typed parameters, and runs it on
' BDados.Conexao, so the connection must already be open when any method is called. Results come
' back in three forms: nothing, a scalar that is checked or returned, or an open DbDataReader that
' the caller must consume. Every SqlException is rethrown as ExecuteSqlException, with a message
' built by MergeSqlEParametro from the command and the error and the original kept as the inner
' exception.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Partial Public Class CaixaDALSqlServer
    Implements ICaixaDAL

    ''' <summary>
    ''' Runs the card-sale insert for one register and user. The affected-row count is not read, so
    ''' a statement that touches no rows still completes without error.
    ''' </summary>
    Private Overloads Sub IncluirVendaCartao(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) Implements ICaixaDAL._incluirVendaCartao
        Dim sSql As String

        ' The builder gets the same values that are then bound below. Any parameter name its text
        ' uses must be @CdPessoaUsuaria or @CdCaixa, or the server rejects the batch because the
        ' variable is undeclared.
        sSql = CaixaDALSQL._incluirVendaCartaoSQL(CdPessoaUsuaria, CdCaixa)

        Dim Command As New SqlCommand(sSql, BDados.Conexao)

        With Command.Parameters
            .Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Add("@CdCaixa", SqlDbType.Int)
            .Item("@CdCaixa").Value = CdCaixa
        End With

        Try
            Command.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            ' Only SQL errors are wrapped. MergeSqlEParametro gets the command so the message can
            ' include the parameters used, and ex stays as the inner exception for the original
            ' error details.
            Throw New ExecuteSqlException(MergeSqlEParametro(Command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the card-sale delete for one register with the same bindings as IncluirVendaCartao. No
    ''' return value is assigned, so callers of this Function always receive Nothing.
    ''' </summary>
    Private Overloads Function ExcluirVendaCartao(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Object Implements ICaixaDAL._excluirVendaCartao
        Dim sSql As String

        sSql = CaixaDALSQL._excluirVendaCartaoSQL(CdPessoaUsuaria, CdCaixa)

        Dim Command As New SqlCommand(sSql, BDados.Conexao)

        With Command.Parameters
            .Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Add("@CdCaixa", SqlDbType.Int)
            .Item("@CdCaixa").Value = CdCaixa
        End With

        Try
            Command.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The statement inserts the managerial-account postings and also returns one scalar: the
    ''' amount by which postings and contra-entries fail to net to zero. That balance is checked
    ''' here instead of in a separate call.
    ''' </summary>
    Private Overloads Sub IncluirLancamentoContaGerencial(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) Implements ICaixaDAL._incluirLancamentoContaGerencial
        Dim sSql As String

        sSql = CaixaDALSQL._incluirLancamentoContaGerencialSQL(CdPessoaUsuaria, CdCaixa)

        Dim Command As New SqlCommand(sSql, BDados.Conexao)

        With Command.Parameters
            .Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Add("@CdCaixa", SqlDbType.Int)
            .Item("@CdCaixa").Value = CdCaixa
        End With

        Try
            ' A missing result (no row) becomes Nothing, which CType turns into 0 and so passes
            ' the check. A NULL comes back as DBNull, which cannot be converted to Decimal and
            ' raises InvalidCastException, handled by the generic Catch below.
            Dim ValorDiferenca As Decimal = CType(Command.ExecuteScalar, Decimal)
            If ValorDiferenca <> 0 Then
                ' Example: a scalar of 1234.5 raises the message ending in "diferença:1,234.50".
                ' The group and decimal separators follow the current culture, so under pt-BR it
                ' reads "1.234,50".
                Throw New Exception("Erro na soma dos lançamentos das contas gerenciais, soma dos lançamentos e contrapartida deve ser zero, diferença:" & Format(ValorDiferenca, "###,###,##0.00"))
            End If
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Command, ex), ex)
        Catch ex As Exception
            ' The imbalance exception thrown above is not a SqlException, so it lands here and
            ' reaches the caller as a plain Exception with that message, not as
            ' ExecuteSqlException.
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the managerial-account postings for one register and user. The count of deleted rows
    ''' is not checked.
    ''' </summary>
    Private Overloads Sub ExcluirLancamentoContaGerencial(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) Implements ICaixaDAL._excluirLancamentoContaGerencial
        Dim sSql As String

        sSql = CaixaDALSQL._excluirLancamentoContaGerencialSQL(CdPessoaUsuaria, CdCaixa)

        Dim Command As New SqlCommand(sSql, BDados.Conexao)

        With Command.Parameters
            .Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Add("@CdCaixa", SqlDbType.Int)
            .Item("@CdCaixa").Value = CdCaixa
        End With

        Try
            Command.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Keyed by employee rather than register: it reports whether the query's count for this user
    ''' and employee is above zero.
    ''' </summary>
    Private Overloads Function ExisteOutrosCaixaAbertoParaFuncionario(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer,
                                        ByVal CdFuncionario As Integer) As Boolean Implements ICaixaDAL._existeOutrosCaixaAbertoParaFuncionario

        Dim sSql As String

        sSql = CaixaDALSQL._existeOutrosCaixaAbertoParaFuncionarioSQL(CdPessoaUsuaria, CdFuncionario)

        Dim Command As New SqlCommand(sSql, BDados.Conexao)

        With Command.Parameters
            .Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Add("@CdFuncionario", SqlDbType.Int)
            .Item("@CdFuncionario").Value = CdFuncionario
        End With

        Try
            ' Example: a count of 2 returns True, and 0 returns False. A query that returns no row
            ' gives Nothing, which CType converts to 0, so the result is False. A NULL count would
            ' fail the Integer conversion.
            Dim Qtde As Integer = CType(Command.ExecuteScalar, Integer)
            If Qtde > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Imports opening stock for a PV session identified by four values together: user, employee,
    ''' opening date and sequence number.
    ''' </summary>
    Private Overloads Sub ImportarEstoqueDeAberturaPV(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer,
                                                      ByVal CdFuncionario As Integer, ByVal DtAbertura As DateTime,
                                                      ByVal NoSequencial As Integer) Implements ICaixaDAL._ImportarEstoqueDeAberturaPV
        Dim sSql As String

        sSql = CaixaDALSQL._ImportarEstoqueDeAberturaPVSQL(CdPessoaUsuaria, CdFuncionario, DtAbertura, NoSequencial)

        Dim Command As New SqlCommand(sSql, BDados.Conexao)

        With Command.Parameters
            .Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Add("@CdFuncionario", SqlDbType.Int)
            .Item("@CdFuncionario").Value = CdFuncionario
            ' SqlDbType.Date carries no time of day, so only the date part of DtAbertura is sent.
            ' Two openings on the same day are told apart only by NoSequencial.
            .Add("@DtAbertura", SqlDbType.Date)
            .Item("@DtAbertura").Value = DtAbertura
            .Add("@NoSequencial", SqlDbType.Int)
            .Item("@NoSequencial").Value = NoSequencial
        End With

        Try
            Command.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Calculates PV sales for the same four-part session key as ImportarEstoqueDeAberturaPV, with
    ''' identical bindings. Only the generated statement differs.
    ''' </summary>
    Private Overloads Sub CalcularVendasPV(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer,
                                           ByVal CdFuncionario As Integer, ByVal DtAbertura As DateTime, ByVal NoSequencial As Integer) _
                                    Implements ICaixaDAL._calcularVendasPV
        Dim sSql As String

        sSql = CaixaDALSQL._calcularVendasPVSQL(CdPessoaUsuaria, CdFuncionario, DtAbertura, NoSequencial)

        Dim Command As New SqlCommand(sSql, BDados.Conexao)

        With Command.Parameters
            .Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Add("@CdFuncionario", SqlDbType.Int)
            .Item("@CdFuncionario").Value = CdFuncionario
            .Add("@DtAbertura", SqlDbType.Date)
            .Item("@DtAbertura").Value = DtAbertura
            .Add("@NoSequencial", SqlDbType.Int)
            .Item("@NoSequencial").Value = NoSequencial
        End With

        Try
            Command.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Only the user code is bound, so the statement is scoped by that single value and not by any
    ''' register or employee.
    ''' </summary>
    Private Overloads Sub ExcluirResponsabilidadeDeCaixaFechado(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) _
                                    Implements ICaixaDAL._excluirResponsabilidadeDeCaixaFechado
        Dim sSql As String

        sSql = CaixaDALSQL._excluirResponsabilidadeDeCaixaFechadoSQL(CdPessoaUsuaria)

        Dim Command As New SqlCommand(sSql, BDados.Conexao)

        With Command.Parameters
            .Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        Try
            Command.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Calls the stored procedure directly instead of using generated text. The procedure's own
    ''' output parameters signal failure. The Function's Integer result is never assigned, so it
    ''' returns 0.
    ''' </summary>
    Private Overloads Function AtualizarEstoqueDaProducaoEInsumos(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer,
                                                                  ByVal CdCaixa As Integer) As Integer Implements ICaixaDAL._atualizarEstoqueDaProducaoEInsumos
        Dim Command As New SqlCommand("ProducaoProduto_IncluirDeVendaCaixa", BDados.Conexao)

        ' With CommandType.StoredProcedure the parameter names must match the procedure's
        ' declaration exactly. That is why these use underscored names (@Cd_Caixa) unlike the text
        ' commands in this class.
        Command.CommandType = CommandType.StoredProcedure
        With Command.Parameters
            .Add("@Cd_PessoaUsuaria", SqlDbType.Int).Direction = ParameterDirection.Input
            .Item("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Add("@Cd_Caixa", SqlDbType.Int).Direction = ParameterDirection.Input
            .Item("@Cd_Caixa").Value = CdCaixa
            .Add("@No_Retorno", SqlDbType.Int).Direction = ParameterDirection.Output
            ' The procedure's error text is read through a VarChar(300) output, so any longer
            ' message it produces comes back cut to 300 characters.
            .Add("@Ds_Erro", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output
        End With

        Try
            ' Any scalar the procedure selects is discarded. The call is only a way to run the
            ' procedure, and the output parameters are filled once execution completes.
            Command.ExecuteScalar()

            ' A @No_Retorno above zero means the procedure reported a failure. For example, 1 with
            ' @Ds_Erro set raises an Exception carrying that text, which passes through the
            ' generic Catch unchanged. 0 or a negative value is treated as success.
            If Command.Parameters("@No_Retorno").Value > 0 Then
                Throw New Exception(Command.Parameters("@Ds_Erro").Value.ToString)
            End If

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader over abastecimento rows whose posting is tied to a cancelled cupom or
    ''' item, for the given register. Rows are only produced as the caller reads.
    ''' </summary>
    Private Overloads Function AbastecimentoBaixadoComCupomOuItemCancelado(ByRef BDados As BancoDeDados,
                                                ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) _
                                                As System.Data.Common.DbDataReader Implements ICaixaDAL._abastecimentoBaixadoComCupomOuItemCancelado
        Dim sSql As String

        sSql = CaixaDALSQL._abastecimentoBaixadoComCupomOuItemCanceladoSQL(CdPessoaUsuaria, CdCaixa)

        Dim Command As New SqlCommand(sSql, BDados.Conexao)

        With Command.Parameters
            .Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Add("@CdCaixa", SqlDbType.Int)
            .Item("@CdCaixa").Value = CdCaixa
        End With

        Try
            ' The reader is returned while still open, so the caller owns it and must close it.
            ' Until then, other commands on the same connection fail unless the connection allows
            ' multiple active result sets.
            Return Command.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as the previous method: an open reader over the query's rows for this user and
    ''' register, which the caller must read and close.
    ''' </summary>
    Private Overloads Function AbastecimentoNaoRemascenteBaixadoEmCupomSemCaixa(ByRef BDados As BancoDeDados,
                                            ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) _
                                            As System.Data.Common.DbDataReader Implements ICaixaDAL._abastecimentoNaoRemascenteBaixadoEmCupomSemCaixa
        Dim sSql As String

        sSql = CaixaDALSQL._abastecimentoNaoRemascenteBaixadoEmCupomSemCaixaSQL(CdPessoaUsuaria, CdCaixa)

        Dim Command As New SqlCommand(sSql, BDados.Conexao)

        With Command.Parameters
            .Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Add("@CdCaixa", SqlDbType.Int)
            .Item("@CdCaixa").Value = CdCaixa
        End With

        Try
            Return Command.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' This builder takes no arguments, so the SQL text is fixed and the register and user are
    ''' selected only through the two bound parameters.
    ''' </summary>
    Private Overloads Function InconsistenciaVendaTEFNoFechamentoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer,
                                            ByVal CdCaixa As Integer) As System.Data.Common.DbDataReader Implements ICaixaDAL._inconsistenciaVendaTEFNoFechamentoCaixa
        Dim sSql As String

        sSql = CaixaDALSQL._inconsistenciaVendaTEFNoFechamentoCaixaSQL()

        Dim Command As New SqlCommand(sSql, BDados.Conexao)

        With Command.Parameters
            .Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Add("@CdCaixa", SqlDbType.Int)
            .Item("@CdCaixa").Value = CdCaixa
        End With

        Try
            Return Command.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Fixed SQL text like the TEF check above. The returned open reader lists the matching
    ''' recebimento rows for the register, and an empty reader means none were found.
    ''' </summary>
    Private Overloads Function ExisteRecebimentoSemCupomOuNotaSaida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer,
                                            ByVal CdCaixa As Integer) As System.Data.Common.DbDataReader Implements ICaixaDAL._existeRecebimentoSemCupomOuNotaSaida
        Dim sSql As String

        sSql = CaixaDALSQL._existeRecebimentoSemCupomOuNotaSaidaSQL()

        Dim Command As New SqlCommand(sSql, BDados.Conexao)

        With Command.Parameters
            .Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Add("@CdCaixa", SqlDbType.Int)
            .Item("@CdCaixa").Value = CdCaixa
        End With

        Try
            Return Command.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the raw net sum of the register's managerial-account postings, the same figure
    ''' IncluirLancamentoContaGerencial requires to be zero. Here it is returned unchecked for the
    ''' caller to judge.
    ''' </summary>
    Private Overloads Function SomarLancamentoContaGerencial(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer,
                                            ByVal CdCaixa As Integer) As Decimal Implements ICaixaDAL._somarLancamentoContaGerencial
        Dim sSql As String

        sSql = CaixaDALSQL._somarLancamentoContaGerencialSQL(CdPessoaUsuaria, CdCaixa)

        Dim Command As New SqlCommand(sSql, BDados.Conexao)

        With Command.Parameters
            .Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Add("@CdCaixa", SqlDbType.Int)
            .Item("@CdCaixa").Value = CdCaixa
        End With

        Try
            ' No row yields Nothing, which converts to 0, so "no postings" and "balanced" look the
            ' same to the caller. A NULL sum raises InvalidCastException.
            Return CType(Command.ExecuteScalar, Decimal)
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' The amounts and flags reach the query only through the SQL builder. Only the user and
    ''' register codes are bound as parameters, so any other value the text uses must already be
    ''' written into it.
    ''' </summary>
    Private Overloads Function GerarDadosParaResumoDeCaixaTipo1(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer,
                                            ByVal CdCaixa As Integer, ByVal VlSobraSangria As Decimal, ByVal VlFaltaSangria As Decimal,
                                            ByVal VlOutrosCreditos As Decimal, ByVal VlOutrosDebitos As Decimal, ByVal VlTotCreditos As Decimal,
                                            ByVal VlTotDebitos As Decimal, ByVal IcSeraImpressoEmECF As Boolean, ByVal IcDetalharSuprimentos As Boolean) As System.Data.Common.DbDataReader Implements ICaixaDAL._gerarDadosParaResumoDeCaixaTipo1
        Dim sSql As String

        sSql = CaixaDALSQL._gerarDadosParaResumoDeCaixaTipo1SQL(CdPessoaUsuaria, CdCaixa, VlSobraSangria, VlFaltaSangria,
                                                     VlOutrosCreditos, VlOutrosDebitos, VlTotCreditos, VlTotDebitos, IcSeraImpressoEmECF,
                                                     IcDetalharSuprimentos)

        Dim Command As New SqlCommand(sSql, BDados.Conexao)

        With Command.Parameters
            .Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Add("@CdCaixa", SqlDbType.Int)
            .Item("@CdCaixa").Value = CdCaixa
        End With

        Try
            Return Command.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Takes the same arguments and bindings as GerarDadosParaResumoDeCaixaTipo1. The two summary
    ''' layouts differ only in the text CaixaDALSQL builds.
    ''' </summary>
    Private Overloads Function GerarDadosParaResumoDeCaixaTipo2(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer,
                                            ByVal CdCaixa As Integer, ByVal VlSobraSangria As Decimal, ByVal VlFaltaSangria As Decimal,
                                            ByVal VlOutrosCreditos As Decimal, ByVal VlOutrosDebitos As Decimal, ByVal VlTotCreditos As Decimal,
                                            ByVal VlTotDebitos As Decimal, ByVal IcSeraImpressoEmECF As Boolean, ByVal IcDetalharSuprimentos As Boolean) As System.Data.Common.DbDataReader Implements ICaixaDAL._gerarDadosParaResumoDeCaixaTipo2
        Dim sSql As String

        sSql = CaixaDALSQL._gerarDadosParaResumoDeCaixaTipo2SQL(CdPessoaUsuaria, CdCaixa, VlSobraSangria, VlFaltaSangria,
                                                     VlOutrosCreditos, VlOutrosDebitos, VlTotCreditos, VlTotDebitos, IcSeraImpressoEmECF,
                                                     IcDetalharSuprimentos)

        Dim Command As New SqlCommand(sSql, BDados.Conexao)

        With Command.Parameters
            .Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Add("@CdCaixa", SqlDbType.Int)
            .Item("@CdCaixa").Value = CdCaixa

        End With

        Try
            Return Command.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


End Class
