' Implements the SQL Server side of IRecebimentoDAL, reading and writing receipt records over the
' open connection that each caller passes in inside a BancoDeDados. Nearly every method follows
' one path: it gets the SQL text from RecebimentoDALSQL, wraps it in a SqlCommand on
' BDados.Conexao, binds parameters, and runs it as a reader, a scalar or a non-query. For most
' parameters, a zero Integer, a Date left at Nothing or an empty string means "not supplied".
' Query methods then leave that parameter out, and the insert and update methods send DBNull
' instead. The insert, update, delete and PAF checksum commands come from the factory functions at
' the end of the class, which declare their parameters up front so the callers only assign values.
' In almost every method, a SqlException is rethrown as ExecuteSqlException.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor.Sql
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Holds no fields or shared state, so every call builds its own command and depends only on its
''' arguments and the connection inside BDados. None of the ByRef parameters is assigned in this
''' class, so callers never see their variables change.
''' </summary>
Public Class RecebimentoDALSqlServer
    Implements IRecebimentoDAL


    ''' <summary>
    ''' Runs a filtered search over receipts and returns the open reader. Every filter is optional.
    ''' The same argument list is handed to RecebimentoDALSQL._consultarSQLSelect, which writes the
    ''' WHERE clause, and a parameter is bound below only under the same "supplied" test. A filter
    ''' passed as 0, Nothing or "" therefore adds no parameter. IcResgateCheque and DsCampoOrderBy
    ''' only reach the SQL builder and never become command parameters.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdCaixa As Integer = Nothing,
                                Optional CdCmc7Rec As String = "", Optional CdContaAReceber As Integer = Nothing,
                                Optional CdPessoaUsuaria As Integer = Nothing,
                                Optional CdSequencialCartaFrete As Integer = Nothing, Optional CdTipoRecebimento As Integer = Nothing,
                                Optional DtLancamentoInicial As Date = Nothing, Optional DtLancamentoFinal As Date = Nothing,
                                Optional DtRecebimentoInicial As Date = Nothing, Optional DtRecebimentoFinal As Date = Nothing,
                                Optional NoLancamentoCaixaGeral As Integer = Nothing, Optional NoLanCcBancaria As Integer = 0,
                                Optional NoRecebimento As Integer = Nothing, Optional NmFuncionario As String = "",
                                Optional CdBancoRec As Integer = Nothing, Optional NmIdDocumentoRec As String = "",
                                Optional VlRecebimento As Integer = Nothing, Optional IcResgateCheque As Boolean = False,
                                Optional IcDepositado As Integer = -1, Optional IcSuprimento As Integer = -1, Optional DsCampoOrderBy As String = "") As Data.Common.DbDataReader Implements IRecebimentoDAL._consultar

        ' The SQL text depends on which arguments are set, so the text and the parameter bindings
        ' below have to agree. If the builder refers to a parameter name that the checks below
        ' skip, the query fails when it runs.
        Dim _sql As String = RecebimentoDALSQL._consultarSQLSelect(CdCaixa, CdCmc7Rec, CdContaAReceber, CdPessoaUsuaria, CdSequencialCartaFrete, CdTipoRecebimento, DtLancamentoInicial, DtLancamentoFinal, DtRecebimentoInicial, DtRecebimentoFinal, NoLancamentoCaixaGeral, NoLanCcBancaria, NoRecebimento, NmFuncionario, CdBancoRec, NmIdDocumentoRec, VlRecebimento, IcResgateCheque, IcDepositado, IcSuprimento, DsCampoOrderBy)
        ' The command is attached to the caller's connection, which must already be open, because
        ' ExecuteReader does not open it.
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)

        ' For an Integer, "<> Nothing" means "<> 0". A box code of 0 cannot be searched for,
        ' because 0 is treated as "no filter".
        If CdCaixa <> Nothing Then
            With _comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If
        ' Trim runs before the comparison, so a value made only of spaces is treated as absent.
        ' The argument must not be Nothing, because Trim is called on it directly.
        If CdCmc7Rec.Trim <> "" Then
            With _comando
                .Parameters.Add("@CdCmc7Rec", SqlDbType.VarChar)
                .Parameters("@CdCmc7Rec").Value = CdCmc7Rec
            End With
        End If
        ' Follows the same zero-means-absent rule as the other Integer keys. For example,
        ' CdContaAReceber = 0 leaves @CdContaAReceber out of the command.
        If CdContaAReceber <> Nothing Then
            With _comando
                .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
                .Parameters("@CdContaAReceber").Value = CdContaAReceber
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With _comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdSequencialCartaFrete <> Nothing Then
            With _comando
                .Parameters.Add("@CdSequencialCartaFrete", SqlDbType.Int)
                .Parameters("@CdSequencialCartaFrete").Value = CdSequencialCartaFrete
            End With
        End If
        ' A receipt type code of 0 cannot be used as a filter value for the same reason.
        If CdTipoRecebimento <> Nothing Then
            With _comando
                .Parameters.Add("@CdTipoRecebimento", SqlDbType.Int)
                .Parameters("@CdTipoRecebimento").Value = CdTipoRecebimento
            End With
        End If
        ' Both ends of the launch-date range must be set before either parameter is bound. A Date
        ' at Nothing is 1/1/0001. If only DtLancamentoInicial is given and DtLancamentoFinal is
        ' left at that default, neither @DtLancamentoInicial nor @DtLancamentoFinal is added.
        If DtLancamentoInicial <> Nothing And DtLancamentoFinal <> Nothing Then
            With _comando
                .Parameters.Add("@DtLancamentoInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtLancamentoFinal", SqlDbType.DateTime)
                .Parameters("@DtLancamentoInicial").Value = DtLancamentoInicial
                .Parameters("@DtLancamentoFinal").Value = DtLancamentoFinal
            End With
        End If
        ' Uses the same all-or-nothing rule for the receipt-date range. A half-open range adds no
        ' date parameters at all.
        If DtRecebimentoInicial <> Nothing And DtRecebimentoFinal <> Nothing Then
            With _comando
                .Parameters.Add("@DtRecebimentoInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtRecebimentoFinal", SqlDbType.DateTime)
                .Parameters("@DtRecebimentoInicial").Value = DtRecebimentoInicial
                .Parameters("@DtRecebimentoFinal").Value = DtRecebimentoFinal
            End With
        End If

        ' Follows the zero-means-absent rule for the general cash-book entry number.
        If NoLancamentoCaixaGeral <> Nothing Then
            With _comando
                .Parameters.Add("@NoLancamentoCaixaGeral", SqlDbType.Int)
                .Parameters("@NoLancamentoCaixaGeral").Value = NoLancamentoCaixaGeral
            End With
        End If
        ' NoLanCcBancaria defaults to 0 rather than Nothing. For an Integer these are the same
        ' value, so both mean "no filter".
        If NoLanCcBancaria <> Nothing Then
            With _comando
                .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
                .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
            End With
        End If
        If NoRecebimento <> Nothing Then
            With _comando
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If
        ' In VB, a Nothing string compares equal to String.Empty, so a name passed as Nothing is
        ' skipped as well.
        If NmFuncionario <> String.Empty Then
            With _comando
                .Parameters.Add("@NmFuncionario", SqlDbType.VarChar)
                .Parameters("@NmFuncionario").Value = NmFuncionario
            End With
        End If
        If CdBancoRec <> Nothing Then
            With _comando
                .Parameters.Add("@CdBancoRec", SqlDbType.Int)
                .Parameters("@CdBancoRec").Value = CdBancoRec
            End With
        End If
        ' The document identifier is bound only when non-empty. Unlike CdCmc7Rec, it is not
        ' trimmed, so a value of spaces is still bound.
        If NmIdDocumentoRec <> String.Empty Then
            With _comando
                .Parameters.Add("@NmIdDocumentoRec", SqlDbType.VarChar)
                .Parameters("@NmIdDocumentoRec").Value = NmIdDocumentoRec
            End With
        End If
        ' VlRecebimento is an Integer here and is bound as SqlDbType.Int. An amount filter can
        ' therefore only match whole values, and 0 means "no filter".
        If VlRecebimento <> Nothing Then
            With _comando
                .Parameters.Add("@VlRecebimento", SqlDbType.Int)
                .Parameters("@VlRecebimento").Value = VlRecebimento
            End With
        End If
        ' These flags use -1 as the "not supplied" marker instead of 0, so 0 is a real filter
        ' value. For example, IcDepositado = 0 binds @IcDepositado = 0, while the default -1
        ' leaves it out.
        If IcDepositado <> -1 Then
            With _comando
                .Parameters.Add("@IcDepositado", SqlDbType.Int)
                .Parameters("@IcDepositado").Value = IcDepositado
            End With
        End If
        ' Uses the same -1 marker as IcDepositado, so both 0 and 1 can be searched for.
        If IcSuprimento <> -1 Then
            With _comando
                .Parameters.Add("@IcSuprimento", SqlDbType.Int)
                .Parameters("@IcSuprimento").Value = IcSuprimento
            End With
        End If

        ' The reader is returned open, and the command stays tied to it. The caller must finish
        ' reading and close the reader before the same connection runs another command, unless the
        ' connection allows multiple active result sets.
        Try
            Return _comando.ExecuteReader
        Catch ex As SqlClient.SqlException
            ' Wraps only SQL Server errors. The message is built by ParaString.MergeSqlEParametro
            ' from the command and the exception, and the original SqlException is kept as the
            ' inner exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            ' Any non-SQL exception propagates without wrapping, so callers that catch
            ' ExecuteSqlException see only errors raised by SqlClient.
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Loads one receipt identified by user and receipt number, returning an open reader that the
    ''' caller must close. Either key passed as 0 is left unbound, so
    ''' RecebimentoDALSQL._obterSQLSelect has to produce text that matches what is bound.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoRecebimento As Integer) As Data.Common.DbDataReader Implements IRecebimentoDAL._obter

        ' Both key values go to the SQL builder as well as into the parameter bindings below.
        Dim _sql As String = RecebimentoDALSQL._obterSQLSelect(CdPessoaUsuaria, NoRecebimento)
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)

        ' A user code of 0 is treated as absent, and no @CdPessoaUsuaria parameter is added.
        If CdPessoaUsuaria <> Nothing Then
            With _comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' A receipt number of 0 is likewise treated as absent.
        If NoRecebimento <> Nothing Then
            With _comando
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If

        ' Returns the open reader. A key with no match gives an empty reader rather than an error.
        Try
            Return _comando.ExecuteReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Inserts one receipt from the RecebimentoBO. The command comes from _consultarComandoIncluir
    ''' with every column parameter already declared, so each branch below must give its parameter a
    ''' value, either the property or DBNull. A declared parameter with no value makes the insert
    ''' fail. Adding a column means declaring it in _consultarComandoIncluir, assigning it here and
    ''' adding it to the insert text.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef RecebimentoBO As RecebimentoBO) Implements IRecebimentoDAL._incluir

        ' Typed as DbCommand because the factory returns that type. Parameters are then reached by
        ' name through the base collection.
        Dim _comando As Data.Common.DbCommand
        With BDados
            _comando = _consultarComandoIncluir(.Conexao)
        End With

        ' Three tests are used to decide between a value and DBNull. "<> Nothing" turns 0 or a
        ' 1/1/0001 date into DBNull. "IsNot Nothing" turns only a Nothing string into DBNull and
        ' keeps "". IsDBNull sends DBNull only when the property itself holds DBNull.Value.
        With RecebimentoBO
            ' The else branch is taken only when the property yields DBNull.Value. Any other
            ' value, including 0, is sent as it is.
            If Not IsDBNull(.CdAgenciaRec) Then
                _comando.Parameters("@Cd_AgenciaRec").Value = .CdAgenciaRec
            Else
                _comando.Parameters("@Cd_AgenciaRec").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.CdBancoRec) Then
                _comando.Parameters("@Cd_BancoRec").Value = .CdBancoRec
            Else
                _comando.Parameters("@Cd_BancoRec").Value = System.Convert.DBNull
            End If
            ' For this Integer key, 0 is stored as NULL. For example, CdCaixa = 0 writes a NULL
            ' box code rather than 0.
            If .CdCaixa <> Nothing Then
                _comando.Parameters("@Cd_Caixa").Value = .CdCaixa
            Else
                _comando.Parameters("@Cd_Caixa").Value = System.Convert.DBNull
            End If
            ' A Nothing string becomes NULL, but an empty string is written as an empty VarChar
            ' because this test does not treat "" as missing.
            If .CdCgcCpf0 IsNot Nothing Then
                _comando.Parameters("@Cd_CgcCpf0").Value = .CdCgcCpf0
            Else
                _comando.Parameters("@Cd_CgcCpf0").Value = System.Convert.DBNull
            End If
            If .CdCgcCpf1 IsNot Nothing Then
                _comando.Parameters("@Cd_CgcCpf1").Value = .CdCgcCpf1
            Else
                _comando.Parameters("@Cd_CgcCpf1").Value = System.Convert.DBNull
            End If
            If .CdCmc7Rec IsNot Nothing Then
                _comando.Parameters("@Cd_Cmc7Rec").Value = .CdCmc7Rec
            Else
                _comando.Parameters("@Cd_Cmc7Rec").Value = System.Convert.DBNull
            End If
            ' An account-receivable code of 0 is stored as NULL, so 0 never reaches the column.
            If .CdContaAReceber <> Nothing Then
                _comando.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber
            Else
                _comando.Parameters("@Cd_ContaAReceber").Value = System.Convert.DBNull
            End If
            If .CdContaRec IsNot Nothing Then
                _comando.Parameters("@Cd_ContaRec").Value = .CdContaRec
            Else
                _comando.Parameters("@Cd_ContaRec").Value = System.Convert.DBNull
            End If
            ' The user code is part of the receipt key used by _obter, _excluir and _existe. A
            ' value of 0 writes NULL here.
            If .CdPessoaUsuaria <> Nothing Then
                _comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                _comando.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If .CdSequencialCartaFrete <> Nothing Then
                _comando.Parameters("@Cd_SequencialCartaFrete").Value = .CdSequencialCartaFrete
            Else
                _comando.Parameters("@Cd_SequencialCartaFrete").Value = System.Convert.DBNull
            End If
            ' The CdTipo0 and CdTipo1 pair follows the CdCgcCpf0 and CdCgcCpf1 pair. Each is sent
            ' as it is unless it holds DBNull.Value.
            If Not IsDBNull(.CdTipo0) Then
                _comando.Parameters("@Cd_Tipo0").Value = .CdTipo0
            Else
                _comando.Parameters("@Cd_Tipo0").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.CdTipo1) Then
                _comando.Parameters("@Cd_Tipo1").Value = .CdTipo1
            Else
                _comando.Parameters("@Cd_Tipo1").Value = System.Convert.DBNull
            End If
            If .CdTipoRecebimento <> Nothing Then
                _comando.Parameters("@Cd_TipoRecebimento").Value = .CdTipoRecebimento
            Else
                _comando.Parameters("@Cd_TipoRecebimento").Value = System.Convert.DBNull
            End If
            ' An unset date is 1/1/0001, which lies outside SQL Server's DateTime range. Sending
            ' DBNull instead keeps the insert from failing on that value.
            If .DtLancamento <> Nothing Then
                _comando.Parameters("@Dt_Lancamento").Value = .DtLancamento
            Else
                _comando.Parameters("@Dt_Lancamento").Value = System.Convert.DBNull
            End If
            If .DtRecebimento <> Nothing Then
                _comando.Parameters("@Dt_Recebimento").Value = .DtRecebimento
            Else
                _comando.Parameters("@Dt_Recebimento").Value = System.Convert.DBNull
            End If
            ' The Ic_ flags go to Bit parameters. Because of the IsDBNull test, a False flag is
            ' still written as 0 rather than NULL.
            If Not IsDBNull(.IcAjusteTipoRecebimento) Then
                _comando.Parameters("@Ic_AjusteTipoRecebimento").Value = .IcAjusteTipoRecebimento
            Else
                _comando.Parameters("@Ic_AjusteTipoRecebimento").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcDepositado) Then
                _comando.Parameters("@Ic_Depositado").Value = .IcDepositado
            Else
                _comando.Parameters("@Ic_Depositado").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcRecebido) Then
                _comando.Parameters("@Ic_Recebido").Value = .IcRecebido
            Else
                _comando.Parameters("@Ic_Recebido").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                _comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                _comando.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcSuprimento) Then
                _comando.Parameters("@Ic_Suprimento").Value = .IcSuprimento
            Else
                _comando.Parameters("@Ic_Suprimento").Value = System.Convert.DBNull
            End If
            If .NmIdDocumentoRec IsNot Nothing Then
                _comando.Parameters("@Nm_IdDocumentoRec").Value = .NmIdDocumentoRec
            Else
                _comando.Parameters("@Nm_IdDocumentoRec").Value = System.Convert.DBNull
            End If
            If .NoLancamentoCaixaGeral <> Nothing Then
                _comando.Parameters("@No_LancamentoCaixaGeral").Value = .NoLancamentoCaixaGeral
            Else
                _comando.Parameters("@No_LancamentoCaixaGeral").Value = System.Convert.DBNull
            End If
            If .NoLanCcBancaria <> Nothing Then
                _comando.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
            Else
                _comando.Parameters("@No_LanCcBancaria").Value = System.Convert.DBNull
            End If
            ' The receipt number is written from the object. When it is 0 it is stored as NULL,
            ' and the value is not generated here; _consultarIdentificador is the query that
            ' returns an identifier.
            If .NoRecebimento <> Nothing Then
                _comando.Parameters("@No_Recebimento").Value = .NoRecebimento
            Else
                _comando.Parameters("@No_Recebimento").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoSangria) Then
                _comando.Parameters("@No_Sangria").Value = .NoSangria
            Else
                _comando.Parameters("@No_Sangria").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtDiasAtraso) Then
                _comando.Parameters("@Qt_DiasAtraso").Value = .QtDiasAtraso
            Else
                _comando.Parameters("@Qt_DiasAtraso").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.TpDocDebito) Then
                _comando.Parameters("@Tp_DocDebito").Value = .TpDocDebito
            Else
                _comando.Parameters("@Tp_DocDebito").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.TpOperacao) Then
                _comando.Parameters("@Tp_Operacao").Value = .TpOperacao
            Else
                _comando.Parameters("@Tp_Operacao").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.TxMoraRec) Then
                _comando.Parameters("@Tx_MoraRec").Value = .TxMoraRec
            Else
                _comando.Parameters("@Tx_MoraRec").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.VlAmortizacao) Then
                _comando.Parameters("@Vl_Amortizacao").Value = .VlAmortizacao
            Else
                _comando.Parameters("@Vl_Amortizacao").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.VlJurosRec) Then
                _comando.Parameters("@Vl_JurosRec").Value = .VlJurosRec
            Else
                _comando.Parameters("@Vl_JurosRec").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.VlRecebimento) Then
                _comando.Parameters("@Vl_Recebimento").Value = .VlRecebimento
            Else
                _comando.Parameters("@Vl_Recebimento").Value = System.Convert.DBNull
            End If
            ' Uses "<> Nothing" instead of "IsNot Nothing". For a string property, VB compares
            ' Nothing and "" as equal, so both Nothing and an empty authorization are stored as
            ' NULL.
            If .DsAutorizacao <> Nothing Then
                _comando.Parameters("@Ds_Autorizacao").Value = .DsAutorizacao
            Else
                _comando.Parameters("@Ds_Autorizacao").Value = System.Convert.DBNull
            End If
            ' A source box code of 0 becomes NULL, following the Integer convention above.
            If .CdCaixaOrigem <> Nothing Then
                _comando.Parameters("@Cd_CaixaOrigem").Value = .CdCaixaOrigem
            Else
                _comando.Parameters("@Cd_CaixaOrigem").Value = System.Convert.DBNull
            End If
            ' Compared with Nothing, so a zero fee is stored as NULL rather than 0. Readers of the
            ' column must treat NULL and zero alike.
            If .VlTarifa <> Nothing Then
                _comando.Parameters("@Vl_Tarifa").Value = .VlTarifa
            Else
                _comando.Parameters("@Vl_Tarifa").Value = System.Convert.DBNull
            End If
            ' A transaction number of 0 becomes NULL. _atualizarNoTransacaoNoRecebimemto can set
            ' the value later.
            If .NoTransacao <> Nothing Then
                _comando.Parameters("@No_Transacao").Value = .NoTransacao
            Else
                _comando.Parameters("@No_Transacao").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcTransacaoTEF) Then
                _comando.Parameters("@Ic_TransacaoTEF").Value = .IcTransacaoTEF
            Else
                _comando.Parameters("@Ic_TransacaoTEF").Value = System.Convert.DBNull
            End If
        End With

        ' Runs the insert. The affected-row count is discarded, so a statement that inserts
        ' nothing raises no error here.
        Try
            _comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Updates a receipt from the RecebimentoBO, using the same value-or-DBNull mapping as _incluir
    ''' for every column. Only the command source differs: _consultarComandoAtualizar declares the
    ''' same parameter set, and the update text decides which parameters act as the key. Keep both
    ''' methods and both factories in step when a column changes.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef RecebimentoBO As RecebimentoBO) Implements IRecebimentoDAL._alterar

        Dim _comando As Data.Common.DbCommand
        With BDados
            _comando = _consultarComandoAtualizar(.Conexao)
        End With

        ' Every declared parameter must be assigned before execution, which is why each property
        ' has its own branch even when the value is unchanged.
        With RecebimentoBO
            ' Sends DBNull only when the property holds DBNull.Value, as in _incluir.
            If Not IsDBNull(.CdAgenciaRec) Then
                _comando.Parameters("@Cd_AgenciaRec").Value = .CdAgenciaRec
            Else
                _comando.Parameters("@Cd_AgenciaRec").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.CdBancoRec) Then
                _comando.Parameters("@Cd_BancoRec").Value = .CdBancoRec
            Else
                _comando.Parameters("@Cd_BancoRec").Value = System.Convert.DBNull
            End If
            If .CdCaixa <> Nothing Then
                _comando.Parameters("@Cd_Caixa").Value = .CdCaixa
            Else
                _comando.Parameters("@Cd_Caixa").Value = System.Convert.DBNull
            End If
            ' A Nothing document string clears the column to NULL. An empty string is written as
            ' "".
            If .CdCgcCpf0 IsNot Nothing Then
                _comando.Parameters("@Cd_CgcCpf0").Value = .CdCgcCpf0
            Else
                _comando.Parameters("@Cd_CgcCpf0").Value = System.Convert.DBNull
            End If
            If .CdCgcCpf1 IsNot Nothing Then
                _comando.Parameters("@Cd_CgcCpf1").Value = .CdCgcCpf1
            Else
                _comando.Parameters("@Cd_CgcCpf1").Value = System.Convert.DBNull
            End If
            If .CdCmc7Rec IsNot Nothing Then
                _comando.Parameters("@Cd_Cmc7Rec").Value = .CdCmc7Rec
            Else
                _comando.Parameters("@Cd_Cmc7Rec").Value = System.Convert.DBNull
            End If
            If .CdContaAReceber <> Nothing Then
                _comando.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber
            Else
                _comando.Parameters("@Cd_ContaAReceber").Value = System.Convert.DBNull
            End If
            If .CdContaRec IsNot Nothing Then
                _comando.Parameters("@Cd_ContaRec").Value = .CdContaRec
            Else
                _comando.Parameters("@Cd_ContaRec").Value = System.Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                _comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                _comando.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If .CdSequencialCartaFrete <> Nothing Then
                _comando.Parameters("@Cd_SequencialCartaFrete").Value = .CdSequencialCartaFrete
            Else
                _comando.Parameters("@Cd_SequencialCartaFrete").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.CdTipo0) Then
                _comando.Parameters("@Cd_Tipo0").Value = .CdTipo0
            Else
                _comando.Parameters("@Cd_Tipo0").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.CdTipo1) Then
                _comando.Parameters("@Cd_Tipo1").Value = .CdTipo1
            Else
                _comando.Parameters("@Cd_Tipo1").Value = System.Convert.DBNull
            End If
            If .CdTipoRecebimento <> Nothing Then
                _comando.Parameters("@Cd_TipoRecebimento").Value = .CdTipoRecebimento
            Else
                _comando.Parameters("@Cd_TipoRecebimento").Value = System.Convert.DBNull
            End If
            ' A launch date at 1/1/0001 is stored as NULL rather than rejected.
            If .DtLancamento <> Nothing Then
                _comando.Parameters("@Dt_Lancamento").Value = .DtLancamento
            Else
                _comando.Parameters("@Dt_Lancamento").Value = System.Convert.DBNull
            End If
            If .DtRecebimento <> Nothing Then
                _comando.Parameters("@Dt_Recebimento").Value = .DtRecebimento
            Else
                _comando.Parameters("@Dt_Recebimento").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcAjusteTipoRecebimento) Then
                _comando.Parameters("@Ic_AjusteTipoRecebimento").Value = .IcAjusteTipoRecebimento
            Else
                _comando.Parameters("@Ic_AjusteTipoRecebimento").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcDepositado) Then
                _comando.Parameters("@Ic_Depositado").Value = .IcDepositado
            Else
                _comando.Parameters("@Ic_Depositado").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcRecebido) Then
                _comando.Parameters("@Ic_Recebido").Value = .IcRecebido
            Else
                _comando.Parameters("@Ic_Recebido").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                _comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                _comando.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcSuprimento) Then
                _comando.Parameters("@Ic_Suprimento").Value = .IcSuprimento
            Else
                _comando.Parameters("@Ic_Suprimento").Value = System.Convert.DBNull
            End If
            If .NmIdDocumentoRec IsNot Nothing Then
                _comando.Parameters("@Nm_IdDocumentoRec").Value = .NmIdDocumentoRec
            Else
                _comando.Parameters("@Nm_IdDocumentoRec").Value = System.Convert.DBNull
            End If
            If .NoLancamentoCaixaGeral <> Nothing Then
                _comando.Parameters("@No_LancamentoCaixaGeral").Value = .NoLancamentoCaixaGeral
            Else
                _comando.Parameters("@No_LancamentoCaixaGeral").Value = System.Convert.DBNull
            End If
            If .NoLanCcBancaria <> Nothing Then
                _comando.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
            Else
                _comando.Parameters("@No_LanCcBancaria").Value = System.Convert.DBNull
            End If
            ' Key columns also go through the zero-to-NULL rule. If NoRecebimento or
            ' CdPessoaUsuaria is 0, any key comparison in the update text compares against NULL.
            If .NoRecebimento <> Nothing Then
                _comando.Parameters("@No_Recebimento").Value = .NoRecebimento
            Else
                _comando.Parameters("@No_Recebimento").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoSangria) Then
                _comando.Parameters("@No_Sangria").Value = .NoSangria
            Else
                _comando.Parameters("@No_Sangria").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtDiasAtraso) Then
                _comando.Parameters("@Qt_DiasAtraso").Value = .QtDiasAtraso
            Else
                _comando.Parameters("@Qt_DiasAtraso").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.TpDocDebito) Then
                _comando.Parameters("@Tp_DocDebito").Value = .TpDocDebito
            Else
                _comando.Parameters("@Tp_DocDebito").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.TpOperacao) Then
                _comando.Parameters("@Tp_Operacao").Value = .TpOperacao
            Else
                _comando.Parameters("@Tp_Operacao").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.TxMoraRec) Then
                _comando.Parameters("@Tx_MoraRec").Value = .TxMoraRec
            Else
                _comando.Parameters("@Tx_MoraRec").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.VlAmortizacao) Then
                _comando.Parameters("@Vl_Amortizacao").Value = .VlAmortizacao
            Else
                _comando.Parameters("@Vl_Amortizacao").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.VlJurosRec) Then
                _comando.Parameters("@Vl_JurosRec").Value = .VlJurosRec
            Else
                _comando.Parameters("@Vl_JurosRec").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.VlRecebimento) Then
                _comando.Parameters("@Vl_Recebimento").Value = .VlRecebimento
            Else
                _comando.Parameters("@Vl_Recebimento").Value = System.Convert.DBNull
            End If
            ' Both Nothing and an empty authorization are written as NULL, as in _incluir.
            If .DsAutorizacao <> Nothing Then
                _comando.Parameters("@Ds_Autorizacao").Value = .DsAutorizacao
            Else
                _comando.Parameters("@Ds_Autorizacao").Value = System.Convert.DBNull
            End If
            If .CdCaixaOrigem <> Nothing Then
                _comando.Parameters("@Cd_CaixaOrigem").Value = .CdCaixaOrigem
            Else
                _comando.Parameters("@Cd_CaixaOrigem").Value = System.Convert.DBNull
            End If
            If .VlTarifa <> Nothing Then
                _comando.Parameters("@Vl_Tarifa").Value = .VlTarifa
            Else
                _comando.Parameters("@Vl_Tarifa").Value = System.Convert.DBNull
            End If
            If .NoTransacao <> Nothing Then
                _comando.Parameters("@No_Transacao").Value = .NoTransacao
            Else
                _comando.Parameters("@No_Transacao").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcTransacaoTEF) Then
                _comando.Parameters("@Ic_TransacaoTEF").Value = .IcTransacaoTEF
            Else
                _comando.Parameters("@Ic_TransacaoTEF").Value = System.Convert.DBNull
            End If
        End With

        Try
            ' Runs the update. The row count is ignored, so an update whose key matches no row
            ' completes silently.
            _comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Deletes one receipt by user code and receipt number. The factory only declares the two
    ''' parameters, and their values are assigned here afterwards.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoRecebimento As Integer) Implements IRecebimentoDAL._excluir
        Dim _comando As Data.Common.DbCommand
        With BDados
            ' Both keys are passed to the factory, but the parameter values are set on the lines
            ' that follow.
            _comando = _consultarComandoExcluir(.Conexao, CdPessoaUsuaria, NoRecebimento)
        End With

        ' Unlike the other methods, the keys are assigned directly without the zero check, so 0 is
        ' sent as the value 0 rather than DBNull.
        _comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        _comando.Parameters("@No_Recebimento").Value = NoRecebimento

        Try
            ' The deleted-row count is not checked, so deleting a missing receipt is not reported.
            _comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns whether a receipt exists by running RecebimentoDALSQL._existeSQLSelect as a scalar
    ''' and testing whether any non-empty value came back.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoRecebimento As Integer) As Boolean Implements IRecebimentoDAL._existe

        Dim _sql As String = RecebimentoDALSQL._existeSQLSelect(CdPessoaUsuaria, NoRecebimento)
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)
        ' A user code of 0 leaves @CdPessoaUsuaria unbound.
        If CdPessoaUsuaria <> Nothing Then
            With _comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' The receipt number uses -1 as its "absent" marker, unlike the 0 used elsewhere, so
        ' NoRecebimento = 0 is bound and searched for as 0.
        If NoRecebimento <> -1 Then
            With _comando
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If

        ' The scalar is stored in a String, so the first column of the first row is converted to
        ' text whatever its SQL type.
        Dim _ret As String
        Try
            ' With no row, ExecuteScalar returns Nothing, and assigning that to a String leaves it
            ' Nothing.
            _ret = _comando.ExecuteScalar
            ' VB compares a Nothing string as equal to String.Empty, so "no row" gives False. For
            ' example, a scalar of 1 becomes "1" and gives True.
            If Not _ret = String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the identifier produced by RecebimentoDALSQL._consultarSQLSelectIdentificador as an
    ''' Integer. No parameters are bound, so the query depends only on its own text.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IRecebimentoDAL._consultarIdentificador
        Dim _sql As String = RecebimentoDALSQL._consultarSQLSelectIdentificador()
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)

        Try
            ' The scalar is converted implicitly to Integer on return. A result that cannot
            ' convert raises an exception that reaches the caller unwrapped.
            Return _comando.ExecuteScalar
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the stored checksum number for one receipt, with 0 standing for a NULL value in the
    ''' database.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoRecebimento As Integer) As Integer Implements IRecebimentoDAL._obterNoCheckSum

        ' Both keys go into the SQL builder as well as the bindings below. Each is bound only when
        ' it is non-zero.
        Dim _sql As String = RecebimentoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoRecebimento)
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)

        ' A user code of 0 adds no @CdPessoaUsuaria parameter.
        If CdPessoaUsuaria <> Nothing Then
            With _comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoRecebimento <> Nothing Then
            With _comando
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If

        Try
            ' The scalar is executed once to test for DBNull and, when it is not DBNull, a second
            ' time to supply the returned value. Both runs use the same command and parameters.
            If IsDBNull(_comando.ExecuteScalar()) Then
                ' A NULL checksum maps to 0. For example, a receipt whose checksum column is NULL
                ' returns 0, not an error.
                Return 0
            Else
                Return _comando.ExecuteScalar
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the receipt number linked to an account receivable for one user, as an Integer taken
    ''' from a scalar. Both parameters are always bound, even when 0.
    ''' </summary>
    Private Function _obterRecebimentoPeloCdContaAReceber(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, ByRef CdContaAReceber As Integer) As Integer Implements IRecebimentoDAL._obterRecebimentoPeloCdContaAReceber
        Dim _sql As String = RecebimentoDALSQL.SelectObterRecebimentoPeloCdContaAReceberSQL
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)

        ' The two With blocks differ from the methods above: here no zero check is made, so 0 is
        ' passed to the query as 0.
        With _comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With _comando
            .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
            .Parameters("@CdContaAReceber").Value = CdContaAReceber
        End With
        Try
            ' The scalar is converted to Integer on return, so the SQL must yield a value
            ' convertible to Integer.
            Return _comando.ExecuteScalar
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the receipt amount linked to an account receivable as a Decimal. It uses the same
    ''' binding as _obterRecebimentoPeloCdContaAReceber, with both keys always sent.
    ''' </summary>
    Private Function _obterValorDoRecebimentoPeloCdContaAReceber(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, ByRef CdContaAReceber As Integer) As Decimal Implements IRecebimentoDAL._obterValorDoRecebimentoPeloCdContaAReceber
        Dim _sql As String = RecebimentoDALSQL.SelectObterValorDoRecebimentoPeloCdContaAReceberSQL
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)

        With _comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With _comando
            .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
            .Parameters("@CdContaAReceber").Value = CdContaAReceber
        End With
        Try
            ' The scalar is converted to Decimal on return.
            Return _comando.ExecuteScalar
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the exclusion check from RecebimentoDALSQL.ValidarExclusaoDoRecebimentoSQL and returns
    ''' its single text result to the caller, which decides whether the receipt may be deleted.
    ''' </summary>
    Private Function _validarExclusaoDoRecebimento(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, ByRef NoRecebimento As Integer) As String Implements IRecebimentoDAL._validarExclusaoDoRecebimento
        Dim _sql As String = RecebimentoDALSQL.ValidarExclusaoDoRecebimentoSQL()
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)

        With _comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With _comando
            .Parameters.Add("@NoRecebimento", SqlDbType.Int)
            .Parameters("@NoRecebimento").Value = NoRecebimento
        End With
        Try
            ' CType turns the first column of the first row into a String. When no row is
            ' returned, the result is Nothing.
            Return CType(_comando.ExecuteScalar, String)
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#Region "Metodos Para o PAF-ECF"
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RecebimentoBO As RecebimentoBO) Implements IRecebimentoDAL._atualizarCheckSumDeRegistroPAF
        Dim _comando As Data.Common.DbCommand
        With BDados
            ' The factory declares the parameters without values, so both assignments below are
            ' needed before ExecuteNonQuery.
            _comando = _obterComandoCheckSumDeRegistroPAF(.Conexao)
        End With

        With RecebimentoBO
            ' A zero key is sent as DBNull, matching the mapping used by _incluir and _alterar.
            If .CdPessoaUsuaria <> Nothing Then
                _comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                _comando.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If .NoRecebimento <> Nothing Then
                _comando.Parameters("@No_Recebimento").Value = .NoRecebimento
            Else
                _comando.Parameters("@No_Recebimento").Value = System.Convert.DBNull
            End If

        End With

        Try
            _comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the table-level PAF checksum. The command from
    ''' _obterComandoAtualizarCheckSumDeTabelaPAF takes no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IRecebimentoDAL._atualizarCheckSumDeTabelaPAF
        Dim _comando As Data.Common.DbCommand
        With BDados
            _comando = _obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)
        End With

        Try
            _comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the table-level PAF checksum is valid. The method returns True only when the
    ''' check query's scalar equals 0.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IRecebimentoDAL._validarCheckSumDeTabelaPAF

        Dim _sql As String = RecebimentoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)
        Dim ret As Boolean = False

        Try
            ' Compares the scalar with 0 through late binding. For example, a result of 0 gives
            ' True, and a result of 2 leaves ret False.
            If _comando.ExecuteScalar() = 0 Then
                ret = True
            End If
            Return ret
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Reports whether the PAF checksum of one receipt is valid, returning True only when the
    ''' scalar from RecebimentoDALSQL._selectValidarCheckSumDeRegistroPAFSQL equals 0.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RecebimentoBO As RecebimentoBO) As Boolean Implements IRecebimentoDAL._validarCheckSumDeRegistroPAF

        Dim _sql As String = RecebimentoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)
        ' Starts as False, the Boolean default, so any non-zero result returns False.
        Dim ret As Boolean

        ' Both parameters are declared before any value is set, so they always exist even when the
        ' value becomes DBNull below.
        _comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
        _comando.Parameters.Add("@No_Recebimento", SqlDbType.Int)

        With RecebimentoBO
            ' A zero key is sent as DBNull rather than omitted, so the query text can always refer
            ' to both parameters.
            If .CdPessoaUsuaria <> Nothing Then
                _comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                _comando.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If .NoRecebimento <> Nothing Then
                _comando.Parameters("@No_Recebimento").Value = .NoRecebimento
            Else
                _comando.Parameters("@No_Recebimento").Value = System.Convert.DBNull
            End If
        End With

        Try
            ' A result of 0 sets ret to True. Any other value leaves the default False.
            If _comando.ExecuteScalar() = 0 Then
                ret = True
            End If
            Return ret
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns an open reader over receipts for a bank transfer, filtered by user and box.
    ''' IcRecebimentoTransferenciaBancoNaoGerado only shapes the SQL text and is not bound as a
    ''' parameter.
    ''' </summary>
    Private Function _recebimentoTransferenciaBanco(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdCaixa As Integer, IcRecebimentoTransferenciaBancoNaoGerado As Boolean) As Data.Common.DbDataReader Implements IRecebimentoDAL._recebimentoTransferenciaBanco
        ' All three arguments go to the SQL builder. The two codes are also bound below when
        ' non-zero.
        Dim _sql As String = RecebimentoDALSQL._recebimentoTransferenciaBancoSQL(CdPessoaUsuaria, CdCaixa, IcRecebimentoTransferenciaBancoNaoGerado)
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then
            With _comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdCaixa <> Nothing Then
            With _comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If
        Try
            Return _comando.ExecuteReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader for the bank-transfer query built by
    ''' _conBanEmRecebimentoTransferenciaBancoSQL. A user or box code of 0 is left unbound.
    ''' </summary>
    Private Function _conBanEmRecebimentoTransferenciaBanco(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdCaixa As Integer) As Data.Common.DbDataReader Implements IRecebimentoDAL._conBanEmRecebimentoTransferenciaBanco
        Dim _sql As String = RecebimentoDALSQL._conBanEmRecebimentoTransferenciaBancoSQL(CdPessoaUsuaria, CdCaixa)
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then
            With _comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdCaixa <> Nothing Then
            With _comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If
        Try
            Return _comando.ExecuteReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader over card receipts not yet invoiced for a user and box. Unlike its
    ''' neighbours, both codes are always bound, even when 0.
    ''' </summary>
    Private Function _recebimentoPorCartaoNaoFaturado(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdCaixa As Integer) As Data.Common.DbDataReader Implements IRecebimentoDAL._recebimentoPorCartaoNaoFaturado
        Dim _sql As String = RecebimentoDALSQL._recebimentoPorCartaoNaoFaturadoSQL(CdPessoaUsuaria, CdCaixa)
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)

        ' No zero check is made here, so a box code of 0 is sent and compared as 0.
        With _comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With _comando
            .Parameters.Add("@CdCaixa", SqlDbType.Int)
            .Parameters("@CdCaixa").Value = CdCaixa
        End With

        Try
            Return _comando.ExecuteReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the accumulated cheque total, as a Decimal, for an issuer or a third party on a
    ''' given receipt date.
    ''' </summary>
    Private Function _obterAcumulosRecebimentoEmCheque(ByRef BDados As BancoDeDados, CdCgcCpfEmitente As String, CdCgcCpfTerceiro As String, DtRecebimento As Date) As Decimal Implements IRecebimentoDAL._obterAcumulosRecebimentoEmCheque
        Dim _sql As String = RecebimentoDALSQL._obterAcumulosRecebimentoEmChequeSQL(CdCgcCpfEmitente, CdCgcCpfTerceiro, DtRecebimento)

        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)

        ' Each tax-id string is bound only when non-empty, so the SQL text from
        ' _obterAcumulosRecebimentoEmChequeSQL must leave out any absent one.
        If CdCgcCpfEmitente <> String.Empty Then
            With _comando
                .Parameters.Add("@CdCgcCpfEmitente", SqlDbType.VarChar)
                .Parameters("@CdCgcCpfEmitente").Value = CdCgcCpfEmitente
            End With
        End If

        If CdCgcCpfTerceiro <> String.Empty Then
            With _comando
                .Parameters.Add("@CdCgcCpfTerceiro", SqlDbType.VarChar)
                .Parameters("@CdCgcCpfTerceiro").Value = CdCgcCpfTerceiro
            End With
        End If

        ' The date is always bound, and as SqlDbType.Date, so only the calendar day is sent and
        ' the time part is dropped.
        With _comando
            .Parameters.Add("@DtRecebimento", SqlDbType.Date)
            .Parameters("@DtRecebimento").Value = DtRecebimento
        End With

        Try
            ' The scalar is converted to Decimal on return, so the query must produce a numeric
            ' value.
            Return _comando.ExecuteScalar
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the receipt number for a user's account receivable, binding both keys
    ''' unconditionally. The keys also go to the SQL builder, whose text has to refer to the bound
    ''' names.
    ''' </summary>
    Private Function _obterRecebimentoPeloContaAReceber(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdContaAReceber As Integer) As Integer Implements IRecebimentoDAL._obterRecebimentoPeloContaAReceber
        Dim _sql As String = RecebimentoDALSQL._obterRecebimentoPeloContaAReceberSQL(CdPessoaUsuaria, CdContaAReceber)

        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)

        With _comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With _comando
            .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
            .Parameters("@CdContaAReceber").Value = CdContaAReceber
        End With

        Try
            ' The scalar is converted to Integer on return.
            Return _comando.ExecuteScalar

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader over the receipts of an outgoing invoice, identified by user, invoice
    ''' type and invoice number. All three parameters are always bound.
    ''' </summary>
    Private Function _consultarRecebimentoNotaSaida(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As Data.Common.DbDataReader Implements IRecebimentoDAL._consultarRecebimentoNotaSaida
        Dim _sql As String = RecebimentoDALSQL._consultarRecebimentoNotaSaidaSQ(CdPessoaUsuaria, CdTipoNF, NoNota)
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)

        With _comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With _comando
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters("@CdTipoNF").Value = CdTipoNF
        End With

        With _comando
            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters("@NoNota").Value = NoNota
        End With

        Try
            ' The reader is declared as SqlDataReader and returned through the DbDataReader
            ' signature. The caller must close it.
            Dim _reader As SqlClient.SqlDataReader
            _reader = _comando.ExecuteReader
            Return _reader

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader over the receipts of one account receivable. The SQL text takes no
    ''' arguments, so its parameter names must match the bindings, which are made only for non-zero
    ''' codes.
    ''' </summary>
    Private Function _consultarRecebimentoDaContaAReceber(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdContaAReceber As Integer) As Data.Common.DbDataReader Implements IRecebimentoDAL._consultarRecebimentoDaContaAReceber
        Dim _sql As String = RecebimentoDALSQL._consultarRecebimentoContaAReceberSQL()
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With _comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdContaAReceber <> Nothing Then
            With _comando
                .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
                .Parameters("@CdContaAReceber").Value = CdContaAReceber
            End With
        End If

        Try
            Return _comando.ExecuteReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader over receipts grouped for one user and box. Each code is bound only
    ''' when non-zero.
    ''' </summary>
    Private Function _recebimentosPorGrupo(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdCaixa As Integer) As Data.Common.DbDataReader Implements IRecebimentoDAL._recebimentosPorGrupo
        Dim _sql As String = RecebimentoDALSQL._recebimentosPorGrupoSQL(CdPessoaUsuaria, CdCaixa)
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then
            With _comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdCaixa <> Nothing Then
            With _comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        Try
            Return _comando.ExecuteReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader with the summary receipt listing. The cash-calculation mode and the
    ''' group-by-bleed flag only shape the SQL text, while the user and box codes are also bound
    ''' when non-zero.
    ''' </summary>
    Private Function _recebimentosSintetico(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdCaixa As Integer, NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer, IcAgruparPorSangria As Boolean) As Data.Common.DbDataReader Implements IRecebimentoDAL._recebimentosSintetico
        ' Because the SQL depends on the mode and flag values, each combination can produce
        ' different text and columns.
        Dim _sql As String = RecebimentoDALSQL._recebimentosSinteticoSQL(CdPessoaUsuaria, CdCaixa, NoModoCalculoDinheiroNoCaixaVendasRecebimentos, IcAgruparPorSangria)
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With _comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdCaixa <> Nothing Then
            With _comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        Try
            Return _comando.ExecuteReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader with the detailed receipt listing for one user and box. Zero codes
    ''' are left unbound.
    ''' </summary>
    Private Function _recebimentoAnalitico(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdCaixa As Integer) As Data.Common.DbDataReader Implements IRecebimentoDAL._recebimentoAnalitico

        Dim _sql As String = RecebimentoDALSQL._recebimentoAnaliticoSQL(CdPessoaUsuaria, CdCaixa)
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With _comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdCaixa <> Nothing Then
            With _comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        Try
            Return _comando.ExecuteReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader with the cash summary for one user and box, using the same binding
    ''' rule as the reports above.
    ''' </summary>
    Private Function _resumoDinheiro(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdCaixa As Integer) As Data.Common.DbDataReader Implements IRecebimentoDAL._resumoDinheiro

        Dim _sql As String = RecebimentoDALSQL._resumoDinheiroSQL(CdPessoaUsuaria, CdCaixa)
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With _comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdCaixa <> Nothing Then
            With _comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        Try
            Return _comando.ExecuteReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Writes a transaction number onto one receipt. Each of the three values is bound only when
    ''' non-zero, so the update text from RecebimentoDALSQL must match that.
    ''' </summary>
    Private Sub _atualizarNoTransacaoNoRecebimemto(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoRecebimento As Integer, NoTransacao As Long) Implements IRecebimentoDAL._atualizarNoTransacaoNoRecebimemto
        Dim _sql As String = RecebimentoDALSQL._atualizarNoTransacaoNoRecebimemtoSQL(CdPessoaUsuaria, NoRecebimento, NoTransacao)
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then
            With _comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoRecebimento <> Nothing Then
            With _comando
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If

        ' NoTransacao is a Long bound as BigInt, the same type used for No_Transacao in the insert
        ' and update commands.
        If NoTransacao <> Nothing Then
            With _comando
                .Parameters.Add("@NoTransacao", SqlDbType.BigInt)
                .Parameters("@NoTransacao").Value = NoTransacao
            End With
        End If


        Try
            _comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs the receipt-type correction for one user. The user code is always bound, even when 0.
    ''' </summary>
    Private Sub _corrigirTipoRecebimento(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer) Implements IRecebimentoDAL._corrigirTipoRecebimento
        Dim _sql As String = RecebimentoDALSQL._corrigirTipoRecebimentoSQL()
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)

        With _comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        Try
            _comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns an open reader with the receipt tied to a fuel-dispensing code. Both parameters are
    ''' always bound.
    ''' </summary>
    Private Function _obterRecebimentoPeloCodigoAbastecimento(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdAbastecimento As Integer) As Data.Common.DbDataReader Implements IRecebimentoDAL._obterRecebimentoPeloCodigoAbastecimento

        Dim _sql As String = RecebimentoDALSQL._obterRecebimentoPeloCodigoAbastecimentoSQL
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)

        With _comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With _comando
            .Parameters.Add("@CdAbastecimento", SqlDbType.Int)
            .Parameters("@CdAbastecimento").Value = CdAbastecimento
        End With

        Try
            Return _comando.ExecuteReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Public, unlike the other members, so it can be called on the class directly as well as
    ''' through IRecebimentoDAL. Returns an open reader over the receipts of an outgoing invoice.
    ''' </summary>
    Public Function _obterRecebimentoDaNotaSaida(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As Data.Common.DbDataReader Implements IRecebimentoDAL._obterRecebimentoDaNotaSaida

        Dim _sql As String = RecebimentoDALSQL._obterRecebimentoDaNotaSaidaSQL()
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)

        With _comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With _comando
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters("@CdTipoNF").Value = CdTipoNF
        End With

        With _comando
            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters("@NoNota").Value = NoNota
        End With

        Try
            Dim _reader As SqlClient.SqlDataReader
            _reader = _comando.ExecuteReader
            Return _reader

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Changes the receipt type of one receipt. Each argument is bound only when non-zero.
    ''' </summary>
    Private Sub _mudarTipoRecebimento(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoRecebimento As Integer, NoRecebimento As Integer) Implements IRecebimentoDAL._mudarTipoRecebimento
        Dim _sql As String = RecebimentoDALSQL._mudarTipoRecebimentoSQL()
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With _comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoRecebimento <> Nothing Then
            With _comando
                .Parameters.Add("@CdTipoRecebimento", SqlDbType.Int)
                .Parameters("@CdTipoRecebimento").Value = CdTipoRecebimento
            End With
        End If
        If NoRecebimento <> Nothing Then
            With _comando
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If

        Try
            _comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    Private Function _consultarRecebimentosNaoSangradosDoCaixa(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdCaixa As Integer, CdTipoRecebimento As Integer) As Data.Common.DbDataReader Implements IRecebimentoDAL._consultarRecebimentosNaoSangradosDoCaixa

        Dim _sql As String = RecebimentoDALSQL._consultarRecebimentosNaoSangradosDoCaixaSQL()
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With _comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdCaixa <> Nothing Then
            With _comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If
        If CdTipoRecebimento <> Nothing Then
            With _comando
                .Parameters.Add("@CdTipoRecebimento", SqlDbType.Int)
                .Parameters("@CdTipoRecebimento").Value = CdTipoRecebimento
            End With
        End If

        Try
            Return _comando.ExecuteReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Links a receipt to a bleed code. As in the other updates, each argument is bound only when
    ''' non-zero.
    ''' </summary>
    Private Sub _atualizarRecebimentoComCdSangria(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoRecebimento As Integer, CdSangria As Integer) Implements IRecebimentoDAL._atualizarRecebimentoComCdSangria
        Dim _sql As String = RecebimentoDALSQL._atualizarRecebimentoComCdSangriaSQL()
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then
            With _comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoRecebimento <> Nothing Then
            With _comando
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If
        If CdSangria <> Nothing Then
            With _comando
                .Parameters.Add("@CdSangria", SqlDbType.Int)
                .Parameters("@CdSangria").Value = CdSangria
            End With
        End If

        Try
            _comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns, as an Integer, the scalar result of the check on whether the receipts of an
    ''' outgoing invoice have already been bled. Zero keys are left unbound.
    ''' </summary>
    Private Function _verificarSeJaHouveSangriaDoRecebimentoDaNotaSaida(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As Integer Implements IRecebimentoDAL._verificarSeJaHouveSangriaDoRecebimentoDaNotaSaida
        Dim _sql As String = RecebimentoDALSQL._verificarSeJaHouveSangriaDoRecebimentoDaNotaSaidaSQL()
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then
            With _comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoNF <> Nothing Then
            With _comando
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If
        If NoNota <> Nothing Then
            With _comando
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        Try
            Return _comando.ExecuteScalar
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the statement that unlinks a receipt from change cheques when an outgoing-invoice
    ''' receipt is deleted. Zero keys are left unbound.
    ''' </summary>
    Private Sub _desvincularRecebimentoDoChequeTrocoExcluirRecebimentoNotaSaida(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoRecebimento As Integer) Implements IRecebimentoDAL._desvincularRecebimentoDoChequeTrocoExcluirRecebimentoNotaSaida
        Dim _sql As String = RecebimentoDALSQL._desvincularRecebimentoDoChequeTrocoExcluirRecebimentoNotaSaidaSQL()
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then
            With _comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoRecebimento <> Nothing Then
            With _comando
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If

        Try
            _comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether a receipt is a TEF transaction by running a scalar query and testing whether
    ''' the result is positive.
    ''' </summary>
    Private Function _verificarSeRecebimentoETransacaoTEF(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoRecebimento As Integer) As Boolean Implements IRecebimentoDAL._verificarSeRecebimentoETransacaoTEF
        Dim _sql As String = RecebimentoDALSQL._verificarSeRecebimentoETransacaoTEFSQL()
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then
            With _comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoRecebimento <> Nothing Then
            With _comando
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If


        Try
            ' Any result above zero counts as TEF. For example, 1 gives True, and 0 falls through
            ' to False.
            If _comando.ExecuteScalar > 0 Then
                Return True
            End If
            Return False
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Deletes the TEF transaction data of a receipt whose payment was changed to cash. Each key is
    ''' bound only when non-zero.
    ''' </summary>
    Private Sub _excluirTransacaoTEFDeTransacaoSAGEAlteradaParaDinheiro(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoRecebimento As Integer) Implements IRecebimentoDAL._excluirTransacaoTEFDeTransacaoSAGEAlteradaParaDinheiro
        Dim _sql As String = RecebimentoDALSQL._excluirTransacaoTEFDeTransacaoSAGEAlteradaParaDinheiroSQL()
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then
            With _comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoRecebimento <> Nothing Then
            With _comando
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If

        Try
            _comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns, as an Integer, the count from the query that checks other receipts carrying the
    ''' same CMC7 code.
    ''' </summary>
    Private Function _verificaQuantidadeRecebimentoMesmoCmc7(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoRecebimento As Integer, CdCmc7Rec As String) As Integer Implements IRecebimentoDAL._verificaQuantidadeRecebimentoMesmoCmc7
        Dim _sql As String = RecebimentoDALSQL._verificaQuantidadeRecebimentoMesmoCmc7SQL()
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then
            With _comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoRecebimento <> Nothing Then
            With _comando
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If
        ' Here the CMC7 code is compared with String.Empty without trimming, unlike _consultar, so
        ' a value of spaces is bound as it is.
        If CdCmc7Rec <> String.Empty Then
            With _comando
                .Parameters.Add("@CdCmc7Rec", SqlDbType.VarChar)
                .Parameters("@CdCmc7Rec").Value = CdCmc7Rec
            End With
        End If

        Try
            Return _comando.ExecuteScalar
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns, as an Integer, the scalar from the check on whether a cheque receipt has already
    ''' been deposited.
    ''' </summary>
    Private Function _verificarSeChequeJaFoiDepositado(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoRecebimento As Integer) As Integer Implements IRecebimentoDAL._verificarSeChequeJaFoiDepositado
        Dim _sql As String = RecebimentoDALSQL._verificarSeChequeJaFoiDepositadoSQL()
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then
            With _comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoRecebimento <> Nothing Then
            With _comando
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If

        Try
            Return _comando.ExecuteScalar
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader over the cheques in a deposit. No parameters are bound.
    ''' </summary>
    Private Function _consultarChequeNoDeposito(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdDeposito As Integer) As Data.Common.DbDataReader Implements IRecebimentoDAL._consultarChequeNoDeposito
        ' The user and deposit codes reach the query only through
        ' RecebimentoDALSQL._consultarChequeNoDepositoSQL, so the returned text itself must
        ' contain them.
        Dim _sql As String = RecebimentoDALSQL._consultarChequeNoDepositoSQL(CdPessoaUsuaria, CdDeposito)
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)

        Try
            Return _comando.ExecuteReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader over cheques still held, filtered by receipt, amount, cheque number
    ''' and date range. No parameters are bound.
    ''' </summary>
    Private Function _consultarChequeEmcarteira(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoRecebimento As Integer, VlRecebimento As Decimal, NoCheque As Integer, DtInicial As Date, DtFinal As Date) As Data.Common.DbDataReader Implements IRecebimentoDAL._consultarChequeEmcarteira
        ' All six filters are given only to _consultarChequeEmCarteiraSQL, so any filtering comes
        ' entirely from the text it returns.
        Dim _sql As String = RecebimentoDALSQL._consultarChequeEmCarteiraSQL(CdPessoaUsuaria, NoRecebimento, VlRecebimento, NoCheque, DtInicial, DtFinal)
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)

        Try
            Return _comando.ExecuteReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Sets the deposited state of a cheque receipt. The keys are bound only when non-zero, but the
    ''' state is always bound.
    ''' </summary>
    Private Sub _atualizarSituacaoRecebimentoCheque(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoRecebimento As Integer, IcDepositado As Boolean) Implements IRecebimentoDAL._atualizarSituacaoRecebimentoCheque
        Dim _sql As String = RecebimentoDALSQL._atualizarSituacaoRecebimentoChequeSQL()
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then
            With _comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoRecebimento <> Nothing Then
            With _comando
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If
        ' The Boolean is assigned to a parameter declared as SqlDbType.Int, so the value sent to
        ' the query is a number rather than a bit.
        With _comando
            .Parameters.Add("@IcDepositado", SqlDbType.Int)
            .Parameters("@IcDepositado").Value = IcDepositado
        End With

        Try
            _comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Turns the receipts of a transaction into cash for one user and fidelity-discount code. Each
    ''' code is bound only when non-zero.
    ''' </summary>
    Private Sub _transformarRecebimentoDaTransacaoParaDinheiro(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdDescontoFidelidadeAdministradora As Integer) Implements IRecebimentoDAL._transformarRecebimentoDaTransacaoParaDinheiro
        Dim _sql As String = RecebimentoDALSQL._transformarRecebimentoDaTransacaoParaDinheiroSQL()
        Dim _comando As New SqlClient.SqlCommand(_sql, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then
            With _comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdDescontoFidelidadeAdministradora <> Nothing Then
            With _comando
                .Parameters.Add("@CdDescontoFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdDescontoFidelidadeAdministradora").Value = CdDescontoFidelidadeAdministradora
            End With
        End If

        Try
            _comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "Metodos para gerar comando"

    ''' <summary>
    ''' Builds the insert command used by _incluir. It declares every column parameter with a type
    ''' and size but sets no values, so callers must assign all of them before execution.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

        Dim _sql As String = RecebimentoDALSQL._consultarSQLInsert()
        Dim _comando As New SqlClient.SqlCommand(_sql, conexao)

        With _comando.Parameters
            ' Each Add gives the parameter name, SQL type, size and source column name. The
            ' parameter names must match the ones used in _incluir and in the text of
            ' _consultarSQLInsert.
            .Add("@Cd_AgenciaRec", SqlDbType.Int, 10, "Cd_AgenciaRec")
            .Add("@Cd_BancoRec", SqlDbType.Int, 10, "Cd_BancoRec")
            .Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
            ' The string sizes set how long a VarChar value the parameter carries. For example, a
            ' tax id longer than 18 characters is sent cut to 18.
            .Add("@Cd_CgcCpf0", SqlDbType.VarChar, 18, "Cd_CgcCpf0")
            .Add("@Cd_CgcCpf1", SqlDbType.VarChar, 18, "Cd_CgcCpf1")
            .Add("@Cd_Cmc7Rec", SqlDbType.VarChar, 30, "Cd_Cmc7Rec")
            .Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
            .Add("@Cd_ContaRec", SqlDbType.VarChar, 20, "Cd_ContaRec")
            .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Add("@Cd_SequencialCartaFrete", SqlDbType.Int, 10, "Cd_SequencialCartaFrete")
            .Add("@Cd_Tipo0", SqlDbType.Int, 10, "Cd_Tipo0")
            .Add("@Cd_Tipo1", SqlDbType.Int, 10, "Cd_Tipo1")
            .Add("@Cd_TipoRecebimento", SqlDbType.Int, 10, "Cd_TipoRecebimento")
            ' A size is given for DateTime too, but for fixed-size types the provider takes the
            ' length from the type itself.
            .Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
            .Add("@Dt_Recebimento", SqlDbType.DateTime, 10, "Dt_Recebimento")
            ' The flags are declared as Bit, so any Boolean assigned in _incluir is sent as 0 or
            ' 1.
            .Add("@Ic_AjusteTipoRecebimento", SqlDbType.Bit, 6, "Ic_AjusteTipoRecebimento")
            .Add("@Ic_Depositado", SqlDbType.Bit, 6, "Ic_Depositado")
            .Add("@Ic_Recebido", SqlDbType.Bit, 6, "Ic_Recebido")
            .Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Add("@Ic_Suprimento", SqlDbType.Bit, 6, "Ic_Suprimento")
            .Add("@Nm_IdDocumentoRec", SqlDbType.VarChar, 20, "Nm_IdDocumentoRec")
            .Add("@No_LancamentoCaixaGeral", SqlDbType.Int, 10, "No_LancamentoCaixaGeral")
            .Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")
            .Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
            .Add("@No_Sangria", SqlDbType.Int, 10, "No_Sangria")
            .Add("@Qt_DiasAtraso", SqlDbType.Int, 10, "Qt_DiasAtraso")
            .Add("@Tp_DocDebito", SqlDbType.Int, 10, "Tp_DocDebito")
            .Add("@Tp_Operacao", SqlDbType.Int, 10, "Tp_Operacao")
            ' The Decimal parameters declare no precision or scale here, so the provider works
            ' those out from the assigned values.
            .Add("@Tx_MoraRec", SqlDbType.Decimal, 15, "Tx_MoraRec")
            .Add("@Vl_Amortizacao", SqlDbType.Decimal, 15, "Vl_Amortizacao")
            .Add("@Vl_JurosRec", SqlDbType.Decimal, 15, "Vl_JurosRec")
            .Add("@Vl_Recebimento", SqlDbType.Decimal, 15, "Vl_Recebimento")
            .Add("@Ds_Autorizacao", SqlDbType.VarChar, 20, "Ds_Autorizacao")
            .Add("@Cd_CaixaOrigem", SqlDbType.Int, 10, "Cd_CaixaOrigem")
            .Add("@Vl_Tarifa", SqlDbType.Decimal, 15, "Vl_Tarifa")
            ' Declared as BigInt so that a Long transaction number fits. This matches the binding
            ' in _atualizarNoTransacaoNoRecebimemto.
            .Add("@No_Transacao", SqlDbType.BigInt, 15, "No_Transacao")
            .Add("@Ic_TransacaoTEF", SqlDbType.Bit, 6, "Ic_TransacaoTEF")
        End With

        Return _comando

    End Function

    ''' <summary>
    ''' Builds the update command used by _alterar. It has exactly the same parameter list as the
    ''' insert factory, and only the SQL text from _consultarSQLUpdate differs. Any column change
    ''' has to be made in both factories.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

        Dim _sql As String = RecebimentoDALSQL._consultarSQLUpdate()
        Dim _comando As New SqlClient.SqlCommand(_sql, conexao)

        With _comando.Parameters

            .Add("@Cd_AgenciaRec", SqlDbType.Int, 10, "Cd_AgenciaRec")
            .Add("@Cd_BancoRec", SqlDbType.Int, 10, "Cd_BancoRec")
            .Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
            .Add("@Cd_CgcCpf0", SqlDbType.VarChar, 18, "Cd_CgcCpf0")
            .Add("@Cd_CgcCpf1", SqlDbType.VarChar, 18, "Cd_CgcCpf1")
            .Add("@Cd_Cmc7Rec", SqlDbType.VarChar, 30, "Cd_Cmc7Rec")
            .Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
            .Add("@Cd_ContaRec", SqlDbType.VarChar, 20, "Cd_ContaRec")
            .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Add("@Cd_SequencialCartaFrete", SqlDbType.Int, 10, "Cd_SequencialCartaFrete")
            .Add("@Cd_Tipo0", SqlDbType.Int, 10, "Cd_Tipo0")
            .Add("@Cd_Tipo1", SqlDbType.Int, 10, "Cd_Tipo1")
            .Add("@Cd_TipoRecebimento", SqlDbType.Int, 10, "Cd_TipoRecebimento")
            .Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
            .Add("@Dt_Recebimento", SqlDbType.DateTime, 10, "Dt_Recebimento")
            .Add("@Ic_AjusteTipoRecebimento", SqlDbType.Bit, 6, "Ic_AjusteTipoRecebimento")
            .Add("@Ic_Depositado", SqlDbType.Bit, 6, "Ic_Depositado")
            .Add("@Ic_Recebido", SqlDbType.Bit, 6, "Ic_Recebido")
            .Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Add("@Ic_Suprimento", SqlDbType.Bit, 6, "Ic_Suprimento")
            .Add("@Nm_IdDocumentoRec", SqlDbType.VarChar, 20, "Nm_IdDocumentoRec")
            .Add("@No_LancamentoCaixaGeral", SqlDbType.Int, 10, "No_LancamentoCaixaGeral")
            .Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")
            .Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
            .Add("@No_Sangria", SqlDbType.Int, 10, "No_Sangria")
            .Add("@Qt_DiasAtraso", SqlDbType.Int, 10, "Qt_DiasAtraso")
            .Add("@Tp_DocDebito", SqlDbType.Int, 10, "Tp_DocDebito")
            .Add("@Tp_Operacao", SqlDbType.Int, 10, "Tp_Operacao")
            .Add("@Tx_MoraRec", SqlDbType.Decimal, 15, "Tx_MoraRec")
            .Add("@Vl_Amortizacao", SqlDbType.Decimal, 15, "Vl_Amortizacao")
            .Add("@Vl_JurosRec", SqlDbType.Decimal, 15, "Vl_JurosRec")
            .Add("@Vl_Recebimento", SqlDbType.Decimal, 15, "Vl_Recebimento")
            .Add("@Ds_Autorizacao", SqlDbType.VarChar, 20, "Ds_Autorizacao")
            .Add("@Cd_CaixaOrigem", SqlDbType.Int, 10, "Cd_CaixaOrigem")
            .Add("@Vl_Tarifa", SqlDbType.Decimal, 15, "Vl_Tarifa")
            .Add("@No_Transacao", SqlDbType.BigInt, 15, "No_Transacao")
            .Add("@Ic_TransacaoTEF", SqlDbType.Bit, 6, "Ic_TransacaoTEF")

        End With

        Return _comando
    End Function

    ''' <summary>
    ''' Builds the delete command with only the two key parameters declared. The key values received
    ''' here are not assigned; _excluir sets them on the returned command.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef NoRecebimento As Integer) As Data.Common.DbCommand

        Dim _sql As String = RecebimentoDALSQL._consultarSQLDelete()
        Dim _comando As New SqlClient.SqlCommand(_sql, conexao)

        With _comando.Parameters
            ' The names carry underscores, as in the insert and update commands, unlike the
            ' @CdPessoaUsuaria style used in the query methods.
            .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
        End With

        Return _comando

    End Function

    ''' <summary>
    ''' Builds the per-receipt PAF checksum update command with its two key parameters declared.
    ''' _atualizarCheckSumDeRegistroPAF fills them in from the RecebimentoBO.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

        Dim _sql As String = RecebimentoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim _comando As New SqlClient.SqlCommand(_sql, conexao)
        With _comando.Parameters
            .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
        End With

        Return _comando
    End Function

    ''' <summary>
    ''' Builds the table-level PAF checksum update command. The SQL takes no parameters, so the
    ''' command is returned as it is.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

        Dim _sql As String = RecebimentoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim _comando As New SqlClient.SqlCommand(_sql, conexao)

        Return _comando
    End Function

#End Region

End Class
