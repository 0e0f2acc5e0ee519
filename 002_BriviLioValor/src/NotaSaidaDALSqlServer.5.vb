' Runs the SQL Server side of several INotaSaidaDAL operations on outgoing invoices: recording
' progress and NF-e data, finding a pending invoice, deleting receipts, moving an invoice to
' another cash register, and setting delivery and customer fields. Each method gets its statement
' text from NotaSaidaDALSQL, passing the values it will bind. It then builds a SqlCommand on the
' caller's BDados.Conexao, adds typed parameters and executes the command. Optional values are
' bound only when they differ from a sentinel, so the generated text must not reference a
' parameter that was left out. A SqlException is rethrown as ExecuteSqlException.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor

Partial Public Class NotaSaidaDALSqlServer
    Implements INotaSaidaDAL

    ''' <summary>
    ''' Runs, with ExecuteNonQuery, the statement NotaSaidaDALSQL builds for this invoice's progress
    ''' state, rejection reason, cancellation flag and NF-e key, protocol and status. Each optional
    ''' argument doubles as a switch: its default value means no parameter is bound for it.
    ''' CdContaAReceber and IcLimparDtLimiteTransmissaoNf are passed only to the SQL builder and are
    ''' never bound here, so whatever they change appears only through the generated text.
    ''' </summary>
    Private Sub _atualizarAndamentoNotaDeSaida(ByRef BDados As BancoDeDados,
                                               ByVal CdPessoaUsuaria As Int32,
                                               ByVal CdTipoNF As Int32,
                                               ByVal NoNota As Int32,
                                               ByVal DsMotivoRejeicao As String,
                                               ByVal IcCancelada As Boolean,
                                               ByVal NoAndamentoVenda As Int32,
                                               Optional ByVal DsChaveNfe As String = "",
                                               Optional ByVal DsProtocoloNfe As String = "",
                                               Optional ByVal NoStatusNFe As Enumerador.StatusNFE = 0,
                                               Optional ByVal CdContaAReceber As Int32 = -1,
                                               Optional ByVal DtLimiteTransmissaoNf As Date = Nothing,
                                               Optional IcLimparDtLimiteTransmissaoNf As Boolean = False,
                                               Optional ByVal DsProtocoloCancelamento As String = "") Implements INotaSaidaDAL._atualizarAndamentoNotaDeSaida

        Dim Sql As String
        ' The builder receives the same arguments as the binding below, and its conditions for
        ' including each @ name must match the If tests here; otherwise SQL Server rejects the
        ' statement because a variable is referenced but not declared.
        Sql = NotaSaidaDALSQL._atualizarAndamentoNotaDeSaidaSQL(CdPessoaUsuaria,
                                                               CdTipoNF,
                                                               NoNota,
                                                               DsMotivoRejeicao,
                                                               IcCancelada,
                                                               NoAndamentoVenda,
                                                               DsChaveNfe,
                                                               DsProtocoloNfe,
                                                               NoStatusNFe,
                                                               CdContaAReceber,
                                                               DtLimiteTransmissaoNf,
                                                               IcLimparDtLimiteTransmissaoNf,
                                                               DsProtocoloCancelamento)

        ' ExecuteNonQuery requires this connection to be open already; nothing in this method
        ' opens or closes it.
        Dim comando As SqlCommand = New SqlClient.SqlCommand(Sql, BDados.Conexao)

        ' Nothing for an Int32 is 0, so a zero user code leaves @CdPessoaUsuaria unbound; the same
        ' zero sentinel applies to CdTipoNF and NoNota just below.
        If CdPessoaUsuaria <> Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoNF <> Nothing Then
            With comando
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters.Item("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If NoNota <> Nothing Then
            With comando
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters.Item("@NoNota").Value = NoNota
            End With
        End If
        ' VB string comparison treats Nothing as equal to String.Empty, so both Nothing and ""
        ' skip the key; the protocol and cancellation-protocol strings follow the same rule.
        If DsChaveNfe <> String.Empty Then
            With comando
                .Parameters.Add("@DsChaveNfe", SqlDbType.VarChar)
                .Parameters.Item("@DsChaveNfe").Value = DsChaveNfe
            End With
        End If
        If DsProtocoloNfe <> String.Empty Then
            With comando
                .Parameters.Add("@DsProtocoloNfe", SqlDbType.VarChar)
                .Parameters.Item("@DsProtocoloNfe").Value = DsProtocoloNfe
            End With
        End If

        ' The enum is converted to Boolean here, so any nonzero status is bound and the default 0
        ' is skipped; a status whose underlying value is 0 can therefore never be sent through
        ' this parameter.
        If NoStatusNFe Then
            With comando
                .Parameters.Add("@NoStatusNFe", SqlDbType.Int)
                .Parameters.Item("@NoStatusNFe").Value = NoStatusNFe
            End With
        End If

        ' Comparing a Date with Nothing compares it with Date.MinValue, so only a date the caller
        ' actually supplied is bound. SqlDbType.DateTime covers only dates from the year 1753
        ' onward.
        If DtLimiteTransmissaoNf <> Nothing Then
            With comando
                .Parameters.Add("@DtLimiteTransmissaoNf", SqlDbType.DateTime)
                .Parameters.Item("@DtLimiteTransmissaoNf").Value = DtLimiteTransmissaoNf
            End With
        End If


        ' IcCancelada is bound only when True; False adds no parameter at all rather than sending
        ' 0, so in that case the builder's text must not refer to @IcCancelada.
        If IcCancelada Then
            With comando
                .Parameters.Add("@IcCancelada", SqlDbType.Bit)
                .Parameters.Item("@IcCancelada").Value = IcCancelada
            End With
        End If

        ' Here 0 means absent, unlike _consultaNotaSaidaPendente, which treats -1 as absent and
        ' still binds 0.
        If NoAndamentoVenda <> Nothing Then
            With comando
                .Parameters.Add("@NoAndamentoVenda", SqlDbType.Int)
                .Parameters.Item("@NoAndamentoVenda").Value = NoAndamentoVenda
            End With
        End If
        If DsProtocoloCancelamento <> String.Empty Then
            With comando
                .Parameters.Add("@DsProtocoloCancelamento", SqlDbType.VarChar)
                .Parameters.Item("@DsProtocoloCancelamento").Value = DsProtocoloCancelamento
            End With
        End If
        ' This is the only parameter in the method that is always added, so an empty reason is
        ' sent as an empty string instead of being dropped like the other text values.
        With comando
            .Parameters.Add("@DsMotivoRejeicao", SqlDbType.VarChar)
            .Parameters.Item("@DsMotivoRejeicao").Value = DsMotivoRejeicao
        End With


        ' Only SqlException is translated; any other exception leaves through the second Catch
        ' with its type unchanged.
        Try
            comando.ExecuteNonQuery()
        Catch erroSql As SqlException
            ' The wrapper's message comes from MergeSqlEParametro, which receives the command with
            ' its bound parameters and the original error; the original error is also kept as the
            ' inner exception.
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, erroSql), erroSql)
        Catch Ex As Exception
            Throw Ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns an Int32 taken from the first column of the first row of the builder's query. The
    ''' query is built for the given user, invoice type, cash register, computer serial, computer
    ''' name and progress state.
    ''' </summary>
    Private Function _consultaNotaSaidaPendente(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdTipoNF As Int32, ByVal CdCaixa As Int32, ByVal DsSerieComputador As String, ByVal NmComputador As String, ByVal NoAndamentoVenda As Int32) As Int32 Implements INotaSaidaDAL._consultaNotaSaidaPendente
        Dim Sql As String
        Sql = NotaSaidaDALSQL._consultaNoSaidaPendenteSQL(CdPessoaUsuaria, CdTipoNF, CdCaixa, DsSerieComputador, NmComputador, NoAndamentoVenda)

        Dim comando As SqlCommand = New SqlClient.SqlCommand(Sql, BDados.Conexao)

        ' User, invoice type and cash register use 0 as the absent marker, and the two text
        ' filters use empty or Nothing, mirroring the arguments the builder received.
        If CdPessoaUsuaria <> Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoNF <> Nothing Then
            With comando
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters.Item("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If CdCaixa <> Nothing Then
            With comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters.Item("@CdCaixa").Value = CdCaixa
            End With
        End If

        If DsSerieComputador <> String.Empty Then
            With comando
                .Parameters.Add("@DsSerieComputador", SqlDbType.VarChar)
                .Parameters.Item("@DsSerieComputador").Value = DsSerieComputador
            End With
        End If
        If NmComputador <> String.Empty Then
            With comando
                .Parameters.Add("@NmComputador", SqlDbType.VarChar)
                .Parameters.Item("@NmComputador").Value = NmComputador
            End With
        End If


        ' -1 is the absent marker in this method, so a progress value of 0 is still bound; for
        ' example, NoAndamentoVenda = 0 adds @NoAndamentoVenda with value 0, while -1 adds
        ' nothing.
        If NoAndamentoVenda <> -1 Then
            With comando
                .Parameters.Add("@NoAndamentoVenda", SqlDbType.Int)
                .Parameters.Item("@NoAndamentoVenda").Value = NoAndamentoVenda
            End With
        End If

        Try
            ' ExecuteScalar yields Nothing when no row comes back, and CInt(Nothing) is 0, so 0 is
            ' the result when nothing matches; a DBNull in that column fails the cast instead and
            ' leaves through the second Catch.
            Return CInt(comando.ExecuteScalar)
        Catch erroSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, erroSql), erroSql)
        Catch Ex As Exception
            Throw Ex
        End Try

    End Function

    ''' <summary>
    ''' Runs the builder's statement with ExecuteNonQuery, with user, invoice number and invoice
    ''' type all bound unconditionally, so zero values are sent as zero.
    ''' </summary>
    Private Sub _excluirRecebimentoDeNFCeCancelada(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal NoNota As Int32, ByVal CdTipoNF As Int32) Implements INotaSaidaDAL._excluirRecebimentoDeNFCeCancelada
        Dim Sql As String
        ' Only NoNota reaches the builder; user and invoice type are supplied solely as
        ' parameters, so the statement text cannot vary with them. This signature takes NoNota
        ' before CdTipoNF, while the next method takes them the other way round.
        Sql = NotaSaidaDALSQL._excluirRecebimentoDeNFCeCanceladaSQL(NoNota)

        Dim comando As SqlCommand = New SqlClient.SqlCommand(Sql, BDados.Conexao)
        With comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With comando
            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters.Item("@NoNota").Value = NoNota
        End With

        With comando
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters.Item("@CdTipoNF").Value = CdTipoNF
        End With
        Try
            comando.ExecuteNonQuery()
        Catch erroSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, erroSql), erroSql)
        Catch Ex As Exception
            Throw Ex
        End Try

    End Sub

    ''' <summary>
    ''' Same shape as _excluirRecebimentoDeNFCeCancelada, but this signature takes CdTipoNF before
    ''' NoNota, so positional callers must not swap them between the two methods; here all three
    ''' values also reach the builder.
    ''' </summary>
    Private Sub _excluirRecebimentoDeNFCeAlteradaOuExcluida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdTipoNF As Int32, ByVal NoNota As Int32) Implements INotaSaidaDAL._excluirRecebimentoDeNFCeAlteradaOuExcluida
        Dim Sql As String
        Sql = NotaSaidaDALSQL._excluirRecebimentoDeNFCeAlteradaOuExcluidaSQL(CdPessoaUsuaria, CdTipoNF, NoNota)

        Dim comando As SqlCommand = New SqlClient.SqlCommand(Sql, BDados.Conexao)
        With comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With comando
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters.Item("@CdTipoNF").Value = CdTipoNF
        End With

        With comando
            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters.Item("@NoNota").Value = NoNota
        End With

        Try
            comando.ExecuteNonQuery()
        Catch erroSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, erroSql), erroSql)
        Catch Ex As Exception
            Throw Ex
        End Try

    End Sub

    ''' <summary>
    ''' Stores a progress state for one invoice through SQL text that does not depend on the
    ''' arguments; every parameter is always bound, so 0 values are sent as 0.
    ''' </summary>
    Private Sub _atualizarAndamentoVenda(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdTipoNF As Int32, ByVal NoNota As Int32, ByVal NoAndamentoVenda As Enumerador.NoAndamentoVenda) Implements INotaSaidaDAL._atualizarAndamentoVenda
        Dim Sql As String
        Sql = NotaSaidaDALSQL._atualizarAndamentoVendaSQL

        Dim comando As SqlCommand = New SqlClient.SqlCommand(Sql, BDados.Conexao)
        With comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With comando
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters.Item("@CdTipoNF").Value = CdTipoNF
        End With

        With comando
            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters.Item("@NoNota").Value = NoNota
        End With

        With comando
            .Parameters.Add("@NoAndamentoVenda", SqlDbType.Int)
            ' The enum argument is assigned directly as the value of an Int parameter.
            .Parameters.Item("@NoAndamentoVenda").Value = NoAndamentoVenda
        End With

        Try
            comando.ExecuteNonQuery()
        Catch erroSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, erroSql), erroSql)
        Catch Ex As Exception
            Throw Ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs a check query and returns its DbDataReader still open. The caller owns the reader and
    ''' must close it; while it is open, the same connection cannot run another command unless
    ''' multiple active result sets are enabled.
    ''' </summary>
    Private Function _verificaSeValorDoRecebimentoComValorDaNotaFiscal(ByRef BDados As BancoDeDados,
                                                                     ByVal CdPessoaUsuaria As Int32,
                                                                     ByVal CdTipoNF As Byte,
                                                                     ByVal NoNota As Int32) As DbDataReader Implements INotaSaidaDAL._verificaSeValorDoRecebimentoComValorDaNotaFiscal
        Dim Sql As String
        Sql = NotaSaidaDALSQL._verificaSeValorDoRecebimentoComValorDaNotaFiscalSQL(CdPessoaUsuaria,
                                                                                   CdTipoNF,
                                                                                   NoNota)

        Dim comando As SqlCommand = New SqlClient.SqlCommand(Sql, BDados.Conexao)

        With comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With comando
            ' CdTipoNF arrives as a Byte (0 to 255) and is bound as Int, a widening that cannot
            ' overflow.
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters.Item("@CdTipoNF").Value = CdTipoNF
        End With

        With comando
            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters.Item("@NoNota").Value = NoNota
        End With

        Try
            Return comando.ExecuteReader
        Catch erroSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, erroSql), erroSql)
        Catch Ex As Exception
            Throw Ex
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as _verificaSeValorDoRecebimentoComValorDaNotaFiscal: three always-bound
    ''' parameters and an open reader handed to the caller to read and close.
    ''' </summary>
    Private Function _VerificaSeCaixaDoRecebimentoEDiferenteDoCaixaDaNotaDeSaida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdTipoNF As Byte, ByVal NoNota As Int32) As DbDataReader Implements INotaSaidaDAL._VerificaSeCaixaDoRecebimentoEDiferenteDoCaixaDaNotaDeSaida
        Dim Sql As String
        Sql = NotaSaidaDALSQL._VerificaSeCaixaDoRecebimentoEDiferenteDoCaixaDaNotaDeSaidaSQL(CdPessoaUsuaria, CdTipoNF, NoNota)

        Dim comando As SqlCommand = New SqlClient.SqlCommand(Sql, BDados.Conexao)

        With comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With comando
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters.Item("@CdTipoNF").Value = CdTipoNF
        End With

        With comando
            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters.Item("@NoNota").Value = NoNota
        End With

        Try
            Return comando.ExecuteReader
        Catch erroSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, erroSql), erroSql)
        Catch Ex As Exception
            Throw Ex
        End Try

    End Function

    ''' <summary>
    ''' Same reader-returning pattern again; only the query text from NotaSaidaDALSQL differs, and
    ''' the caller must close the returned reader.
    ''' </summary>
    Private Function _VerificaSeExisteVendaDeAbastecimentoSemCdAbastecimentoNoItemNotaSaida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdTipoNF As Byte, ByVal NoNota As Int32) As DbDataReader Implements INotaSaidaDAL._VerificaSeExisteVendaDeAbastecimentoSemCdAbastecimentoNoItemNotaSaida
        Dim Sql As String
        Sql = NotaSaidaDALSQL._VerificaSeExisteVendaDeAbastecimentoSemCdAbastecimentoNoItemNotaSaidaSQL(CdPessoaUsuaria, CdTipoNF, NoNota)

        Dim comando As SqlCommand = New SqlClient.SqlCommand(Sql, BDados.Conexao)

        With comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With comando
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters.Item("@CdTipoNF").Value = CdTipoNF
        End With

        With comando
            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters.Item("@NoNota").Value = NoNota
        End With

        Try
            Return comando.ExecuteReader
        Catch erroSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, erroSql), erroSql)
        Catch Ex As Exception
            Throw Ex
        End Try

    End Function

    ''' <summary>
    ''' Runs, with ExecuteNonQuery, the builder's statement for this invoice and cash register. All
    ''' four values, including CdCaixa, are always bound, so a 0 cash register is sent as 0 rather
    ''' than omitted.
    ''' </summary>
    Private Sub _excluirItemNotaSaidaETrocarCaixaDaNotaSaida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdTipoNF As Int32, ByVal NoNota As Int32, ByVal CdCaixa As Int32) Implements INotaSaidaDAL._excluirItemNotaSaidaETrocarCaixaDaNotaSaida
        Dim Sql As String
        Sql = NotaSaidaDALSQL._excluirItemNotaSaidaETrocarCaixaDaNotaSaidaSQL(CdPessoaUsuaria, CdTipoNF, NoNota, CdCaixa)

        Dim comando As SqlCommand = New SqlClient.SqlCommand(Sql, BDados.Conexao)
        With comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With comando
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters.Item("@CdTipoNF").Value = CdTipoNF
        End With

        With comando
            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters.Item("@NoNota").Value = NoNota
        End With

        With comando
            .Parameters.Add("@CdCaixa", SqlDbType.Int)
            .Parameters.Item("@CdCaixa").Value = CdCaixa
        End With

        Try
            comando.ExecuteNonQuery()
        Catch erroSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, erroSql), erroSql)
        Catch Ex As Exception
            Throw Ex
        End Try

    End Sub

    ''' <summary>
    ''' Binds exactly like _excluirItemNotaSaidaETrocarCaixaDaNotaSaida; the two methods differ only
    ''' in the text NotaSaidaDALSQL returns.
    ''' </summary>
    Private Sub _trocarCaixaDaNotaSaidaAnteriorParaCaixaAtual(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdTipoNF As Int32, ByVal NoNota As Int32, ByVal CdCaixa As Int32) Implements INotaSaidaDAL._trocarCaixaDaNotaSaidaAnteriorParaCaixaAtual
        Dim Sql As String
        Sql = NotaSaidaDALSQL._trocarCaixaDaNotaSaidaAnteriorParaCaixaAtualSQL(CdPessoaUsuaria, CdTipoNF, NoNota, CdCaixa)

        Dim comando As SqlCommand = New SqlClient.SqlCommand(Sql, BDados.Conexao)
        With comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With comando
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters.Item("@CdTipoNF").Value = CdTipoNF
        End With

        With comando
            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters.Item("@NoNota").Value = NoNota
        End With

        With comando
            .Parameters.Add("@CdCaixa", SqlDbType.Int)
            .Parameters.Item("@CdCaixa").Value = CdCaixa
        End With

        Try
            comando.ExecuteNonQuery()
        Catch erroSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, erroSql), erroSql)
        Catch Ex As Exception
            Throw Ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs the builder's statement for IcFazerEntrega and, optionally, a transporter on one
    ''' invoice. IcFazerEntrega is always bound as a bit, so False is sent as 0.
    ''' </summary>
    Private Sub _atualizaIcIntregarNotaSaida(ByRef BDados As BancoDeDados,
                         ByVal CdPessoaUsuaria As Int32,
                         ByVal CdTipoNF As Int32,
                         ByVal NoNota As Int32,
                         ByVal IcFazerEntrega As Boolean,
                         Optional ByVal CdTransportador As Int32 = -1) Implements INotaSaidaDAL._atualizaIcIntregarNotaSaida

        Dim Sql As String
        Sql = NotaSaidaDALSQL._atualizaIcIntregarNotaSaidaSQL(CdPessoaUsuaria, CdTipoNF, NoNota, IcFazerEntrega, CdTransportador)

        Dim comando As SqlCommand = New SqlClient.SqlCommand(Sql, BDados.Conexao)
        With comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With comando
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters.Item("@CdTipoNF").Value = CdTipoNF
        End With

        With comando
            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters.Item("@NoNota").Value = NoNota
        End With

        With comando
            .Parameters.Add("@IcFazerEntrega", SqlDbType.Bit)
            .Parameters.Item("@IcFazerEntrega").Value = IcFazerEntrega
        End With

        ' The skip test compares with Nothing, which is 0, not with the -1 default: omitting
        ' CdTransportador binds -1, and only an explicit 0 leaves @CdTransportador out.
        If CdTransportador <> Nothing Then
            With comando
                .Parameters.Add("@CdTransportador", SqlDbType.Int)
                .Parameters.Item("@CdTransportador").Value = CdTransportador
            End With
        End If

        Try
            comando.ExecuteNonQuery()
        Catch erroSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, erroSql), erroSql)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the builder's statement writing CdPessoa, IcFazerEntrega, IcParaViagem and NoTipoPessoa
    ''' onto one invoice. Every parameter is always present, so the text can reference all seven.
    ''' </summary>
    Private Sub _atualizaClienteNaNotaSaida(ByRef BDados As BancoDeDados,
                        ByVal CdPessoaUsuaria As Int32,
                        ByVal CdTipoNF As Int32,
                        ByVal NoNota As Int32,
                        ByVal CdPessoa As Int32,
                        ByVal IcFazerEntrega As Boolean,
                        ByVal IcParaViagem As Boolean,
                        ByVal NoTipoPessoa As Int32) Implements INotaSaidaDAL._atualizaClienteNaNotaSaida

        Dim Sql As String
        Sql = NotaSaidaDALSQL._atualizaClienteNaNotaSaidaSQL(CdPessoaUsuaria, CdTipoNF, NoNota, CdPessoa, IcFazerEntrega, IcParaViagem, NoTipoPessoa)

        Dim comando As SqlCommand = New SqlClient.SqlCommand(Sql, BDados.Conexao)
        With comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With comando
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters.Item("@CdTipoNF").Value = CdTipoNF
        End With

        With comando
            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters.Item("@NoNota").Value = NoNota
        End With

        With comando
            .Parameters.Add("@CdPessoa", SqlDbType.Int)
            ' A CdPessoa of 0 is sent as SQL NULL through Convert.DBNull rather than omitted, so
            ' the parameter exists either way; for example, CdPessoa = 0 writes NULL while
            ' CdPessoa = 15 writes 15.
            If CdPessoa <> Nothing Then
                .Parameters.Item("@CdPessoa").Value = CdPessoa
            Else
                .Parameters.Item("@CdPessoa").Value = Convert.DBNull
            End If
        End With

        With comando
            .Parameters.Add("@IcFazerEntrega", SqlDbType.Bit)
            .Parameters.Item("@IcFazerEntrega").Value = IcFazerEntrega
        End With

        With comando
            .Parameters.Add("@IcParaViagem", SqlDbType.Bit)
            .Parameters.Item("@IcParaViagem").Value = IcParaViagem
        End With

        ' NoTipoPessoa has no sentinel, so 0 is sent as 0.
        With comando
            .Parameters.Add("@NoTipoPessoa", SqlDbType.Int)
            .Parameters.Item("@NoTipoPessoa").Value = NoTipoPessoa
        End With
        ' Errors follow the same translation as every other method here: SqlException is wrapped
        ' with the merged parameter text, and anything else is rethrown.
        Try
            comando.ExecuteNonQuery()
        Catch erroSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, erroSql), erroSql)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

End Class
