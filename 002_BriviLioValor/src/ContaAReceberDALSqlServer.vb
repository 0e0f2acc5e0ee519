' Runs the insert, update, delete and query statements for ContaAReceber records against SQL
' Server, behind the IContaAReceberDAL interface. Each public method takes the BancoDeDados it is
' given, gets the statement text from ContaAReceberDALSQL and builds a SqlCommand on that object's
' Conexao. It then binds parameter values taken from its arguments or from a ContaAReceberBO and
' executes the command. Results come back as an open reader, a scalar converted to the return
' type, or nothing. A SqlException is wrapped in ExecuteSqlException, and any other exception is
' rethrown.
Imports System.Data
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
''' <summary>
''' The class has no fields, so nothing carries over between calls. Every command runs on the
''' connection passed in through BancoDeDados. Nothing here opens or closes that connection, so it
''' must already be open when a method is called.
''' </summary>
Public Class ContaAReceberDALSqlServer
    Implements IContaAReceberDAL

#Region "Métodos Públicos"
    ''' <summary>
    ''' Builds the insert command with 45 named parameters whose values are still unset. _incluir
    ''' fills each one by name before executing. The fourth argument to Add is a source column,
    ''' which only a data adapter reads; values here are assigned directly, so it has no effect on
    ''' these calls.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = ContaAReceberDALSQL._consultarSQLInsert()
        Dim cmd As New SqlCommand(sql, conexao)
        ' Each name string must match the placeholder in the text from _consultarSQLInsert and the
        ' key that _incluir uses. Looking up a name that was never added makes the parameter
        ' collection throw when the value is assigned.
        cmd.Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
        cmd.Parameters.Add("@Cd_AgenciaContrapartida", SqlDbType.Int, 10, "Cd_AgenciaContrapartida")
        cmd.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
        cmd.Parameters.Add("@Cd_BancoContrapartida", SqlDbType.Int, 10, "Cd_BancoContrapartida")
        cmd.Parameters.Add("@Cd_CarCob", SqlDbType.Int, 10, "Cd_CarCob")
        cmd.Parameters.Add("@Cd_Cmc7", SqlDbType.VarChar, 30, "Cd_Cmc7")
        cmd.Parameters.Add("@Cd_Conta", SqlDbType.VarChar, 20, "Cd_Conta")
        cmd.Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
        cmd.Parameters.Add("@Cd_ContaContrapartida", SqlDbType.Int, 10, "Cd_ContaContrapartida")
        cmd.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
        cmd.Parameters.Add("@Cd_Origem", SqlDbType.Int, 10, "Cd_Origem")
        cmd.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
        cmd.Parameters.Add("@Cd_PessoaAvalista", SqlDbType.Int, 10, "Cd_PessoaAvalista")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_RecebimentoOrigem", SqlDbType.Int, 10, "Cd_RecebimentoOrigem")
        cmd.Parameters.Add("@Cd_TipoContaAReceber", SqlDbType.Int, 10, "Cd_TipoContaAReceber")
        cmd.Parameters.Add("@Ds_Observacao", SqlDbType.VarChar, 100, "Ds_Observacao")
        ' Dates are declared as DateTime, so any time of day on the business object's value is
        ' sent along with the date.
        cmd.Parameters.Add("@Dt_BloqueioCredito", SqlDbType.DateTime, 10, "Dt_BloqueioCredito")
        cmd.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
        cmd.Parameters.Add("@Dt_ExcNegativo", SqlDbType.DateTime, 10, "Dt_ExcNegativo")
        cmd.Parameters.Add("@Dt_IncInsoluvel", SqlDbType.DateTime, 10, "Dt_IncInsoluvel")
        cmd.Parameters.Add("@Dt_IncNegativo", SqlDbType.DateTime, 10, "Dt_IncNegativo")
        cmd.Parameters.Add("@Dt_Lanc", SqlDbType.DateTime, 10, "Dt_Lanc")
        cmd.Parameters.Add("@Dt_ProCarCob", SqlDbType.DateTime, 10, "Dt_ProCarCob")
        cmd.Parameters.Add("@Dt_Vencimento", SqlDbType.DateTime, 10, "Dt_Vencimento")
        cmd.Parameters.Add("@Dt_VencPro", SqlDbType.DateTime, 10, "Dt_VencPro")
        cmd.Parameters.Add("@Fl_LiberarXdiasJuros", SqlDbType.Int, 10, "Fl_LiberarXdiasJuros")
        ' The Bit parameters receive the Ic_ properties. _incluir and _alterar skip only DBNull
        ' for these, so a False value is written as a real 0 bit and not as a database null.
        cmd.Parameters.Add("@Ic_Avalista", SqlDbType.Bit, 6, "Ic_Avalista")
        cmd.Parameters.Add("@Ic_EFechamento", SqlDbType.Bit, 6, "Ic_EFechamento")
        cmd.Parameters.Add("@Ic_LancamentoFeitoPeloSistema", SqlDbType.Bit, 6, "Ic_LancamentoFeitoPeloSistema")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Nm_IdDocumento", SqlDbType.VarChar, 20, "Nm_IdDocumento")
        cmd.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")
        cmd.Parameters.Add("@No_SituacaoPagamento", SqlDbType.Int, 10, "No_SituacaoPagamento")
        cmd.Parameters.Add("@No_TipoFaturamento", SqlDbType.Int, 10, "No_TipoFaturamento")
        cmd.Parameters.Add("@Qt_DiasAtraso", SqlDbType.Int, 10, "Qt_DiasAtraso")
        cmd.Parameters.Add("@Qt_DiasPro", SqlDbType.Int, 10, "Qt_DiasPro")
        cmd.Parameters.Add("@Tp_ProCarCob", SqlDbType.VarChar, 1, "Tp_ProCarCob")
        ' The Decimal parameters set no precision or scale here. How the value fits the column is
        ' left to SqlClient and the table definition.
        cmd.Parameters.Add("@Tx_Mora", SqlDbType.Decimal, 15, "Tx_Mora")
        cmd.Parameters.Add("@Vl_AcrPag", SqlDbType.Decimal, 15, "Vl_AcrPag")
        cmd.Parameters.Add("@Vl_ComJuros", SqlDbType.Decimal, 15, "Vl_ComJuros")
        cmd.Parameters.Add("@Vl_Debito", SqlDbType.Decimal, 15, "Vl_Debito")
        cmd.Parameters.Add("@Vl_DesPag", SqlDbType.Decimal, 15, "Vl_DesPag")
        cmd.Parameters.Add("@Vl_Pagamentos", SqlDbType.Decimal, 15, "Vl_Pagamentos")
        cmd.Parameters.Add("@Vl_Saldo", SqlDbType.Decimal, 15, "Vl_Saldo")
        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same 45 parameters, in the same order and with the same types and sizes, as the
    ''' insert command, but over the text from _consultarSQLUpdate. A column added to the record has
    ''' to be added to both builders and to both _incluir and _alterar, or the fill step will throw
    ''' on the missing name.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = ContaAReceberDALSQL._consultarSQLUpdate
        Dim cmd As New SqlCommand(sql, conexao)
        cmd.Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
        cmd.Parameters.Add("@Cd_AgenciaContrapartida", SqlDbType.Int, 10, "Cd_AgenciaContrapartida")
        cmd.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
        cmd.Parameters.Add("@Cd_BancoContrapartida", SqlDbType.Int, 10, "Cd_BancoContrapartida")
        cmd.Parameters.Add("@Cd_CarCob", SqlDbType.Int, 10, "Cd_CarCob")
        cmd.Parameters.Add("@Cd_Cmc7", SqlDbType.VarChar, 30, "Cd_Cmc7")
        cmd.Parameters.Add("@Cd_Conta", SqlDbType.VarChar, 20, "Cd_Conta")
        cmd.Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
        cmd.Parameters.Add("@Cd_ContaContrapartida", SqlDbType.Int, 10, "Cd_ContaContrapartida")
        cmd.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
        cmd.Parameters.Add("@Cd_Origem", SqlDbType.Int, 10, "Cd_Origem")
        cmd.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
        cmd.Parameters.Add("@Cd_PessoaAvalista", SqlDbType.Int, 10, "Cd_PessoaAvalista")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_RecebimentoOrigem", SqlDbType.Int, 10, "Cd_RecebimentoOrigem")
        cmd.Parameters.Add("@Cd_TipoContaAReceber", SqlDbType.Int, 10, "Cd_TipoContaAReceber")
        cmd.Parameters.Add("@Ds_Observacao", SqlDbType.VarChar, 100, "Ds_Observacao")
        cmd.Parameters.Add("@Dt_BloqueioCredito", SqlDbType.DateTime, 10, "Dt_BloqueioCredito")
        cmd.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
        cmd.Parameters.Add("@Dt_ExcNegativo", SqlDbType.DateTime, 10, "Dt_ExcNegativo")
        cmd.Parameters.Add("@Dt_IncInsoluvel", SqlDbType.DateTime, 10, "Dt_IncInsoluvel")
        cmd.Parameters.Add("@Dt_IncNegativo", SqlDbType.DateTime, 10, "Dt_IncNegativo")
        cmd.Parameters.Add("@Dt_Lanc", SqlDbType.DateTime, 10, "Dt_Lanc")
        cmd.Parameters.Add("@Dt_ProCarCob", SqlDbType.DateTime, 10, "Dt_ProCarCob")
        cmd.Parameters.Add("@Dt_Vencimento", SqlDbType.DateTime, 10, "Dt_Vencimento")
        cmd.Parameters.Add("@Dt_VencPro", SqlDbType.DateTime, 10, "Dt_VencPro")
        cmd.Parameters.Add("@Fl_LiberarXdiasJuros", SqlDbType.Int, 10, "Fl_LiberarXdiasJuros")
        cmd.Parameters.Add("@Ic_Avalista", SqlDbType.Bit, 6, "Ic_Avalista")
        cmd.Parameters.Add("@Ic_EFechamento", SqlDbType.Bit, 6, "Ic_EFechamento")
        cmd.Parameters.Add("@Ic_LancamentoFeitoPeloSistema", SqlDbType.Bit, 6, "Ic_LancamentoFeitoPeloSistema")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Nm_IdDocumento", SqlDbType.VarChar, 20, "Nm_IdDocumento")
        cmd.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")
        cmd.Parameters.Add("@No_SituacaoPagamento", SqlDbType.Int, 10, "No_SituacaoPagamento")
        cmd.Parameters.Add("@No_TipoFaturamento", SqlDbType.Int, 10, "No_TipoFaturamento")
        cmd.Parameters.Add("@Qt_DiasAtraso", SqlDbType.Int, 10, "Qt_DiasAtraso")
        cmd.Parameters.Add("@Qt_DiasPro", SqlDbType.Int, 10, "Qt_DiasPro")
        cmd.Parameters.Add("@Tp_ProCarCob", SqlDbType.VarChar, 1, "Tp_ProCarCob")
        cmd.Parameters.Add("@Tx_Mora", SqlDbType.Decimal, 15, "Tx_Mora")
        cmd.Parameters.Add("@Vl_AcrPag", SqlDbType.Decimal, 15, "Vl_AcrPag")
        cmd.Parameters.Add("@Vl_ComJuros", SqlDbType.Decimal, 15, "Vl_ComJuros")
        cmd.Parameters.Add("@Vl_Debito", SqlDbType.Decimal, 15, "Vl_Debito")
        cmd.Parameters.Add("@Vl_DesPag", SqlDbType.Decimal, 15, "Vl_DesPag")
        cmd.Parameters.Add("@Vl_Pagamentos", SqlDbType.Decimal, 15, "Vl_Pagamentos")
        cmd.Parameters.Add("@Vl_Saldo", SqlDbType.Decimal, 15, "Vl_Saldo")
        Return cmd
    End Function

    ''' <summary>
    ''' Declares only the two key parameters for the delete statement. _excluir assigns their values
    ''' after this returns, so the identifier arguments passed in here do not reach the parameters
    ''' through this method.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdContaAReceber As Integer, ByRef CdPessoaUsuaria As Integer) As Common.DbCommand
        Dim sql As String = ContaAReceberDALSQL._consultarSQLDelete()
        Dim cmd As New SqlCommand(sql, conexao)
        cmd.Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return cmd
    End Function

    ''' <summary>
    ''' Command for the per-record checksum update. Its two key parameters are filled from the
    ''' business object by _atualizarCheckSumDeRegistroPAF.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = ContaAReceberDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim cmd As New SqlCommand(sql, conexao)
        cmd.Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return cmd
    End Function

    ''' <summary>
    ''' The table-level checksum statement takes no parameters, so the command is returned exactly
    ''' as built from the SQL text.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = ContaAReceberDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Dim cmd As New SqlCommand(sql, conexao)

        Return cmd
    End Function

    Private Function ObterComandoConcederPrazo(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = ContaAReceberDALSQL.SelectUpDateConcederPrazoSQL
        Dim cmd As New SqlCommand(sql, conexao)
        cmd.Parameters.Add("@CdCliente", SqlDbType.Int, 10, "CdCliente")
        cmd.Parameters.Add("@DtPrazo", SqlDbType.Date, 15, "DtPrazo")
        Return cmd
    End Function

    ''' <summary>
    ''' Runs a filtered search and returns an open reader. Every filter is optional, and its default
    ''' value (0, the default Date, or an empty string) means that filter is not applied. The caller
    ''' owns the reader and must close it.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdContaAReceber As Integer = Nothing, Optional ByVal CdOrigem As Byte = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal DtEmissaoInicial As Date = Nothing, Optional ByVal DtEmissaoFinal As Date = Nothing, Optional ByVal DtVencimentoInicial As Date = Nothing, Optional ByVal DtVencimentoFinal As Date = Nothing, Optional ByVal NoSituacaoPagamento As Byte = Nothing, Optional NmPessoaSacado As String = "", Optional NmFuncionario As String = "") As Common.DbDataReader Implements IContaAReceberDAL._consultar
        ' The SQL builder receives the same arguments. The parameters added below follow fixed
        ' rules, so every placeholder the built text uses must be one that these rules add for the
        ' same input.
        Dim sql As String = ContaAReceberDALSQL._consultarSQLSelect(CdContaAReceber, CdOrigem, CdPessoaUsuaria, DtEmissaoInicial, DtEmissaoFinal, DtVencimentoInicial, DtVencimentoFinal, NoSituacaoPagamento, NmPessoaSacado, NmFuncionario)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        ' Comparing an Integer with Nothing in Visual Basic compares it with 0. For example,
        ' CdContaAReceber = 0 adds no parameter, while 125 adds @CdContaAReceber = 125.
        If CdContaAReceber <> Nothing Then
            With cmd
                .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
                .Parameters("@CdContaAReceber").Value = CdContaAReceber
            End With
        End If

        ' CdOrigem is a Byte but is bound as Int. Because 0 means "no filter", an origin code of 0
        ' can never be used as a filter through this method.
        If CdOrigem <> Nothing Then
            With cmd
                .Parameters.Add("@CdOrigem", SqlDbType.Int)
                .Parameters("@CdOrigem").Value = CdOrigem
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' A date range is bound only when both ends are set. If only DtEmissaoInicial is given and
        ' DtEmissaoFinal stays at the default Date, neither parameter is added.
        If DtEmissaoInicial <> Nothing And DtEmissaoFinal <> Nothing Then
            With cmd
                .Parameters.Add("@DtEmissaoInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtEmissaoFinal", SqlDbType.DateTime)
                .Parameters("@DtEmissaoInicial").Value = DtEmissaoInicial
                .Parameters("@DtEmissaoFinal").Value = DtEmissaoFinal
            End With
        End If

        ' Same rule for the due-date range: both ends must differ from the default Date, or the
        ' range is left out entirely.
        If DtVencimentoInicial <> Nothing And DtVencimentoFinal <> Nothing Then
            With cmd
                .Parameters.Add("@DtVencimentoInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtVencimentoFinal", SqlDbType.DateTime)
                .Parameters("@DtVencimentoInicial").Value = DtVencimentoInicial
                .Parameters("@DtVencimentoFinal").Value = DtVencimentoFinal
            End With
        End If

        ' A payment situation of 0 is treated as "no filter", just like the Integer codes above.
        If NoSituacaoPagamento <> Nothing Then
            With cmd
                .Parameters.Add("@NoSituacaoPagamento", SqlDbType.Int)
                .Parameters("@NoSituacaoPagamento").Value = NoSituacaoPagamento
            End With
        End If

        ' In Visual Basic a string compared with String.Empty treats Nothing as empty, so both
        ' Nothing and "" skip this filter. No size is declared, so SqlClient infers the size from
        ' the value.
        If NmPessoaSacado <> String.Empty Then
            With cmd
                .Parameters.Add("@NmPessoaSacado", SqlDbType.VarChar)
                .Parameters("@NmPessoaSacado").Value = NmPessoaSacado
            End With
        End If

        If NmFuncionario <> String.Empty Then
            With cmd
                .Parameters.Add("@NmFuncionario", SqlDbType.VarChar)
                .Parameters("@NmFuncionario").Value = NmFuncionario
            End With
        End If
        ' The same error pattern appears in every method. A SqlException becomes an
        ' ExecuteSqlException whose message is built by Conversor.ParaString.MergeSqlEParametro
        ' from the command and the error, with the original kept as the inner exception. Other
        ' exceptions pass through unchanged.
        Try
            ' The reader holds the connection until the caller closes it. Other commands issued on
            ' BDados.Conexao before then can fail while the reader is open.
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader for the record picked by the two codes. A code of 0 adds no
    ''' parameter, following the same rule as _consultar, and the caller must close the reader.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdContaAReceber As Integer, ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader Implements IContaAReceberDAL._obter
        Dim sql As String = ContaAReceberDALSQL._obterSQLSelect(CdContaAReceber, CdPessoaUsuaria)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        If CdContaAReceber <> Nothing Then
            With cmd
                .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
                .Parameters("@CdContaAReceber").Value = CdContaAReceber
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Copies the business object into the insert command and executes it. Different families of
    ''' properties are mapped to database nulls by different tests, as described on the lines below.
    ''' </summary>
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ContaAReceberBO As ContaAReceberBO) Implements IContaAReceberDAL._incluir
        Dim cmd As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With ContaAReceberBO
            ' Numeric codes tested against Nothing turn 0 into a database null. For example,
            ' CdBanco = 0 is sent as DBNull, while CdBanco = 341 is sent as 341.
            If .CdAgencia <> Nothing Then cmd.Parameters("@Cd_Agencia").Value = .CdAgencia Else cmd.Parameters("@Cd_Agencia").Value = Convert.DBNull
            If .CdAgenciaContrapartida <> Nothing Then cmd.Parameters("@Cd_AgenciaContrapartida").Value = .CdAgenciaContrapartida Else cmd.Parameters("@Cd_AgenciaContrapartida").Value = Convert.DBNull
            If .CdBanco <> Nothing Then cmd.Parameters("@Cd_Banco").Value = .CdBanco Else cmd.Parameters("@Cd_Banco").Value = Convert.DBNull
            If .CdBancoContrapartida <> Nothing Then cmd.Parameters("@Cd_BancoContrapartida").Value = .CdBancoContrapartida Else cmd.Parameters("@Cd_BancoContrapartida").Value = Convert.DBNull
            If .CdCarCob <> Nothing Then cmd.Parameters("@Cd_CarCob").Value = .CdCarCob Else cmd.Parameters("@Cd_CarCob").Value = Convert.DBNull
            ' Strings tested with IsNot Nothing become null only when they are Nothing. An empty
            ' string "" is written as an empty string, unlike NmIdDocumento further down.
            If .CdCmc7 IsNot Nothing Then cmd.Parameters("@Cd_Cmc7").Value = .CdCmc7 Else cmd.Parameters("@Cd_Cmc7").Value = Convert.DBNull
            If .CdConta IsNot Nothing Then cmd.Parameters("@Cd_Conta").Value = .CdConta Else cmd.Parameters("@Cd_Conta").Value = Convert.DBNull
            ' A key of 0 goes as DBNull. A caller that needs a specific key stored must set a
            ' nonzero CdContaAReceber before calling.
            If .CdContaAReceber <> Nothing Then cmd.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber Else cmd.Parameters("@Cd_ContaAReceber").Value = Convert.DBNull
            If .CdContaContrapartida <> Nothing Then cmd.Parameters("@Cd_ContaContrapartida").Value = .CdContaContrapartida Else cmd.Parameters("@Cd_ContaContrapartida").Value = Convert.DBNull
            If .CdFuncionario <> Nothing Then cmd.Parameters("@Cd_Funcionario").Value = .CdFuncionario Else cmd.Parameters("@Cd_Funcionario").Value = Convert.DBNull
            ' Properties tested with IsDBNull become null only when they hold DBNull. A value of 0
            ' is sent as 0, so CdOrigem = 0 is stored as 0 while CdPessoa = 0 is stored as null.
            If Not IsDBNull(.CdOrigem) Then cmd.Parameters("@Cd_Origem").Value = .CdOrigem Else cmd.Parameters("@Cd_Origem").Value = Convert.DBNull
            If .CdPessoa <> Nothing Then cmd.Parameters("@Cd_Pessoa").Value = .CdPessoa Else cmd.Parameters("@Cd_Pessoa").Value = Convert.DBNull
            If .CdPessoaAvalista <> Nothing Then cmd.Parameters("@Cd_PessoaAvalista").Value = .CdPessoaAvalista Else cmd.Parameters("@Cd_PessoaAvalista").Value = Convert.DBNull
            If .CdPessoaUsuaria <> Nothing Then cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            If Not IsDBNull(.CdRecebimentoOrigem) Then cmd.Parameters("@Cd_RecebimentoOrigem").Value = .CdRecebimentoOrigem Else cmd.Parameters("@Cd_RecebimentoOrigem").Value = Convert.DBNull
            If .CdTipoContaAReceber <> Nothing Then cmd.Parameters("@Cd_TipoContaAReceber").Value = .CdTipoContaAReceber Else cmd.Parameters("@Cd_TipoContaAReceber").Value = Convert.DBNull
            If .DsObservacao IsNot Nothing Then cmd.Parameters("@Ds_Observacao").Value = .DsObservacao Else cmd.Parameters("@Ds_Observacao").Value = Convert.DBNull
            ' Every date goes through two tests. The default Date is sent as DBNull. The date's
            ' dd/MM/yyyy text is then compared with the text Format produces from the literal, and
            ' a match also becomes DBNull. The "/" in the pattern is replaced by the current
            ' culture's date separator, so whether the texts match depends on culture.
            If .DtBloqueioCredito <> Nothing AndAlso Format(.DtBloqueioCredito, "dd/MM/yyyy") <> Format("07/01/0001", "") Then cmd.Parameters("@Dt_BloqueioCredito").Value = .DtBloqueioCredito Else cmd.Parameters("@Dt_BloqueioCredito").Value = Convert.DBNull
            If .DtEmissao <> Nothing AndAlso Format(.DtEmissao, "dd/MM/yyyy") <> Format("07/01/0001", "") Then cmd.Parameters("@Dt_Emissao").Value = .DtEmissao Else cmd.Parameters("@Dt_Emissao").Value = Convert.DBNull
            If .DtExcNegativo <> Nothing AndAlso Format(.DtExcNegativo, "dd/MM/yyyy") <> Format("07/01/0001", "") Then cmd.Parameters("@Dt_ExcNegativo").Value = .DtExcNegativo Else cmd.Parameters("@Dt_ExcNegativo").Value = Convert.DBNull
            If .DtIncInsoluvel <> Nothing AndAlso Format(.DtIncInsoluvel, "dd/MM/yyyy") <> Format("07/01/0001", "") Then cmd.Parameters("@Dt_IncInsoluvel").Value = .DtIncInsoluvel Else cmd.Parameters("@Dt_IncInsoluvel").Value = Convert.DBNull
            If .DtIncNegativo <> Nothing AndAlso Format(.DtIncNegativo, "dd/MM/yyyy") <> Format("07/01/0001", "") Then cmd.Parameters("@Dt_IncNegativo").Value = .DtIncNegativo Else cmd.Parameters("@Dt_IncNegativo").Value = Convert.DBNull
            If .DtLanc <> Nothing AndAlso Format(.DtLanc, "dd/MM/yyyy") <> Format("07/01/0001", "") Then cmd.Parameters("@Dt_Lanc").Value = .DtLanc Else cmd.Parameters("@Dt_Lanc").Value = Convert.DBNull
            If .DtProCarCob <> Nothing AndAlso Format(.DtProCarCob, "dd/MM/yyyy") <> Format("07/01/0001", "") Then cmd.Parameters("@Dt_ProCarCob").Value = .DtProCarCob Else cmd.Parameters("@Dt_ProCarCob").Value = Convert.DBNull
            If .DtVencimento <> Nothing AndAlso Format(.DtVencimento, "dd/MM/yyyy") <> Format("07/01/0001", "") Then cmd.Parameters("@Dt_Vencimento").Value = .DtVencimento Else cmd.Parameters("@Dt_Vencimento").Value = Convert.DBNull
            If .DtVencPro <> Nothing AndAlso Format(.DtVencPro, "dd/MM/yyyy") <> Format("07/01/0001", "") Then cmd.Parameters("@Dt_VencPro").Value = .DtVencPro Else cmd.Parameters("@Dt_VencPro").Value = Convert.DBNull
            ' From here through the saldo field, the flags, counts, rates and amounts use the
            ' IsDBNull test. Zero, False and any other non-DBNull value are written as they are.
            If Not IsDBNull(.FlLiberarXdiasJuros) Then cmd.Parameters("@Fl_LiberarXdiasJuros").Value = .FlLiberarXdiasJuros Else cmd.Parameters("@Fl_LiberarXdiasJuros").Value = Convert.DBNull
            If Not IsDBNull(.IcAvalista) Then cmd.Parameters("@Ic_Avalista").Value = .IcAvalista Else cmd.Parameters("@Ic_Avalista").Value = Convert.DBNull
            If Not IsDBNull(.IcEFechamento) Then cmd.Parameters("@Ic_EFechamento").Value = .IcEFechamento Else cmd.Parameters("@Ic_EFechamento").Value = Convert.DBNull
            If Not IsDBNull(.IcLancamentoFeitoPeloSistema) Then cmd.Parameters("@Ic_LancamentoFeitoPeloSistema").Value = .IcLancamentoFeitoPeloSistema Else cmd.Parameters("@Ic_LancamentoFeitoPeloSistema").Value = Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            ' NmIdDocumento uses a String.Empty comparison, so both Nothing and "" become DBNull.
            ' Here an empty identifier is stored as null, not as an empty string.
            If .NmIdDocumento <> String.Empty Then cmd.Parameters("@Nm_IdDocumento").Value = .NmIdDocumento Else cmd.Parameters("@Nm_IdDocumento").Value = Convert.DBNull
            If .NoLanCcBancaria <> Nothing Then cmd.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria Else cmd.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
            If Not IsDBNull(.NoSituacaoPagamento) Then cmd.Parameters("@No_SituacaoPagamento").Value = .NoSituacaoPagamento Else cmd.Parameters("@No_SituacaoPagamento").Value = Convert.DBNull
            If Not IsDBNull(.NoTipoFaturamento) Then cmd.Parameters("@No_TipoFaturamento").Value = .NoTipoFaturamento Else cmd.Parameters("@No_TipoFaturamento").Value = Convert.DBNull
            If Not IsDBNull(.QtDiasAtraso) Then cmd.Parameters("@Qt_DiasAtraso").Value = .QtDiasAtraso Else cmd.Parameters("@Qt_DiasAtraso").Value = Convert.DBNull
            If Not IsDBNull(.QtDiasPro) Then cmd.Parameters("@Qt_DiasPro").Value = .QtDiasPro Else cmd.Parameters("@Qt_DiasPro").Value = Convert.DBNull
            ' TpProCarCob is checked only for Nothing. An empty string is passed to the
            ' one-character VarChar parameter as is.
            If .TpProCarCob IsNot Nothing Then cmd.Parameters("@Tp_ProCarCob").Value = .TpProCarCob Else cmd.Parameters("@Tp_ProCarCob").Value = Convert.DBNull
            If Not IsDBNull(.TxMora) Then cmd.Parameters("@Tx_Mora").Value = .TxMora Else cmd.Parameters("@Tx_Mora").Value = Convert.DBNull
            If Not IsDBNull(.VlAcrPag) Then cmd.Parameters("@Vl_AcrPag").Value = .VlAcrPag Else cmd.Parameters("@Vl_AcrPag").Value = Convert.DBNull
            If Not IsDBNull(.VlComJuros) Then cmd.Parameters("@Vl_ComJuros").Value = .VlComJuros Else cmd.Parameters("@Vl_ComJuros").Value = Convert.DBNull
            If Not IsDBNull(.VlDebito) Then cmd.Parameters("@Vl_Debito").Value = .VlDebito Else cmd.Parameters("@Vl_Debito").Value = Convert.DBNull
            If Not IsDBNull(.VlDesPag) Then cmd.Parameters("@Vl_DesPag").Value = .VlDesPag Else cmd.Parameters("@Vl_DesPag").Value = Convert.DBNull
            If Not IsDBNull(.VlPagamentos) Then cmd.Parameters("@Vl_Pagamentos").Value = .VlPagamentos Else cmd.Parameters("@Vl_Pagamentos").Value = Convert.DBNull
            If Not IsDBNull(.VlSaldo) Then cmd.Parameters("@Vl_Saldo").Value = .VlSaldo Else cmd.Parameters("@Vl_Saldo").Value = Convert.DBNull
        End With

        ' The statement runs only after every parameter has a value. A parameter left unassigned
        ' would reach the server without a value and fail there.
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Copies the business object into the update command and executes it. Every field follows the
    ''' same rules as in _incluir, except the dates (see below).
    ''' </summary>
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ContaAReceberBO As ContaAReceberBO) Implements IContaAReceberDAL._alterar
        Dim cmd As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With ContaAReceberBO
            If .CdAgencia <> Nothing Then cmd.Parameters("@Cd_Agencia").Value = .CdAgencia Else cmd.Parameters("@Cd_Agencia").Value = Convert.DBNull
            If .CdAgenciaContrapartida <> Nothing Then cmd.Parameters("@Cd_AgenciaContrapartida").Value = .CdAgenciaContrapartida Else cmd.Parameters("@Cd_AgenciaContrapartida").Value = Convert.DBNull
            If .CdBanco <> Nothing Then cmd.Parameters("@Cd_Banco").Value = .CdBanco Else cmd.Parameters("@Cd_Banco").Value = Convert.DBNull
            If .CdBancoContrapartida <> Nothing Then cmd.Parameters("@Cd_BancoContrapartida").Value = .CdBancoContrapartida Else cmd.Parameters("@Cd_BancoContrapartida").Value = Convert.DBNull
            If .CdCarCob <> Nothing Then cmd.Parameters("@Cd_CarCob").Value = .CdCarCob Else cmd.Parameters("@Cd_CarCob").Value = Convert.DBNull
            If .CdCmc7 IsNot Nothing Then cmd.Parameters("@Cd_Cmc7").Value = .CdCmc7 Else cmd.Parameters("@Cd_Cmc7").Value = Convert.DBNull
            If .CdConta IsNot Nothing Then cmd.Parameters("@Cd_Conta").Value = .CdConta Else cmd.Parameters("@Cd_Conta").Value = Convert.DBNull
            ' The key is bound like any other field. A CdContaAReceber of 0 goes as DBNull, and
            ' how the update reacts to that depends on the text from _consultarSQLUpdate.
            If .CdContaAReceber <> Nothing Then cmd.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber Else cmd.Parameters("@Cd_ContaAReceber").Value = Convert.DBNull
            If .CdContaContrapartida <> Nothing Then cmd.Parameters("@Cd_ContaContrapartida").Value = .CdContaContrapartida Else cmd.Parameters("@Cd_ContaContrapartida").Value = Convert.DBNull
            If .CdFuncionario <> Nothing Then cmd.Parameters("@Cd_Funcionario").Value = .CdFuncionario Else cmd.Parameters("@Cd_Funcionario").Value = Convert.DBNull
            If Not IsDBNull(.CdOrigem) Then cmd.Parameters("@Cd_Origem").Value = .CdOrigem Else cmd.Parameters("@Cd_Origem").Value = Convert.DBNull
            If .CdPessoa <> Nothing Then cmd.Parameters("@Cd_Pessoa").Value = .CdPessoa Else cmd.Parameters("@Cd_Pessoa").Value = Convert.DBNull
            If .CdPessoaAvalista <> Nothing Then cmd.Parameters("@Cd_PessoaAvalista").Value = .CdPessoaAvalista Else cmd.Parameters("@Cd_PessoaAvalista").Value = Convert.DBNull
            If .CdPessoaUsuaria <> Nothing Then cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            If Not IsDBNull(.CdRecebimentoOrigem) Then cmd.Parameters("@Cd_RecebimentoOrigem").Value = .CdRecebimentoOrigem Else cmd.Parameters("@Cd_RecebimentoOrigem").Value = Convert.DBNull
            If .CdTipoContaAReceber <> Nothing Then cmd.Parameters("@Cd_TipoContaAReceber").Value = .CdTipoContaAReceber Else cmd.Parameters("@Cd_TipoContaAReceber").Value = Convert.DBNull
            If .DsObservacao IsNot Nothing Then cmd.Parameters("@Ds_Observacao").Value = .DsObservacao Else cmd.Parameters("@Ds_Observacao").Value = Convert.DBNull
            ' Unlike _incluir, dates here are checked only against the default Date. A date whose
            ' text matches the literal used in _incluir is written as a real date by this method.
            If .DtBloqueioCredito <> Nothing Then cmd.Parameters("@Dt_BloqueioCredito").Value = .DtBloqueioCredito Else cmd.Parameters("@Dt_BloqueioCredito").Value = Convert.DBNull
            If .DtEmissao <> Nothing Then cmd.Parameters("@Dt_Emissao").Value = .DtEmissao Else cmd.Parameters("@Dt_Emissao").Value = Convert.DBNull
            If .DtExcNegativo <> Nothing Then cmd.Parameters("@Dt_ExcNegativo").Value = .DtExcNegativo Else cmd.Parameters("@Dt_ExcNegativo").Value = Convert.DBNull
            If .DtIncInsoluvel <> Nothing Then cmd.Parameters("@Dt_IncInsoluvel").Value = .DtIncInsoluvel Else cmd.Parameters("@Dt_IncInsoluvel").Value = Convert.DBNull
            If .DtIncNegativo <> Nothing Then cmd.Parameters("@Dt_IncNegativo").Value = .DtIncNegativo Else cmd.Parameters("@Dt_IncNegativo").Value = Convert.DBNull
            If .DtLanc <> Nothing Then cmd.Parameters("@Dt_Lanc").Value = .DtLanc Else cmd.Parameters("@Dt_Lanc").Value = Convert.DBNull
            If .DtProCarCob <> Nothing Then cmd.Parameters("@Dt_ProCarCob").Value = .DtProCarCob Else cmd.Parameters("@Dt_ProCarCob").Value = Convert.DBNull
            If .DtVencimento <> Nothing Then cmd.Parameters("@Dt_Vencimento").Value = .DtVencimento Else cmd.Parameters("@Dt_Vencimento").Value = Convert.DBNull
            If .DtVencPro <> Nothing Then cmd.Parameters("@Dt_VencPro").Value = .DtVencPro Else cmd.Parameters("@Dt_VencPro").Value = Convert.DBNull
            If Not IsDBNull(.FlLiberarXdiasJuros) Then cmd.Parameters("@Fl_LiberarXdiasJuros").Value = .FlLiberarXdiasJuros Else cmd.Parameters("@Fl_LiberarXdiasJuros").Value = Convert.DBNull
            If Not IsDBNull(.IcAvalista) Then cmd.Parameters("@Ic_Avalista").Value = .IcAvalista Else cmd.Parameters("@Ic_Avalista").Value = Convert.DBNull
            If Not IsDBNull(.IcEFechamento) Then cmd.Parameters("@Ic_EFechamento").Value = .IcEFechamento Else cmd.Parameters("@Ic_EFechamento").Value = Convert.DBNull
            If Not IsDBNull(.IcLancamentoFeitoPeloSistema) Then cmd.Parameters("@Ic_LancamentoFeitoPeloSistema").Value = .IcLancamentoFeitoPeloSistema Else cmd.Parameters("@Ic_LancamentoFeitoPeloSistema").Value = Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            ' The same String.Empty rule as in _incluir applies, so an empty NmIdDocumento clears
            ' the stored value to null.
            If .NmIdDocumento <> String.Empty Then cmd.Parameters("@Nm_IdDocumento").Value = .NmIdDocumento Else cmd.Parameters("@Nm_IdDocumento").Value = Convert.DBNull
            If .NoLanCcBancaria <> Nothing Then cmd.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria Else cmd.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
            If Not IsDBNull(.NoSituacaoPagamento) Then cmd.Parameters("@No_SituacaoPagamento").Value = .NoSituacaoPagamento Else cmd.Parameters("@No_SituacaoPagamento").Value = Convert.DBNull
            If Not IsDBNull(.NoTipoFaturamento) Then cmd.Parameters("@No_TipoFaturamento").Value = .NoTipoFaturamento Else cmd.Parameters("@No_TipoFaturamento").Value = Convert.DBNull
            If Not IsDBNull(.QtDiasAtraso) Then cmd.Parameters("@Qt_DiasAtraso").Value = .QtDiasAtraso Else cmd.Parameters("@Qt_DiasAtraso").Value = Convert.DBNull
            If Not IsDBNull(.QtDiasPro) Then cmd.Parameters("@Qt_DiasPro").Value = .QtDiasPro Else cmd.Parameters("@Qt_DiasPro").Value = Convert.DBNull
            If .TpProCarCob IsNot Nothing Then cmd.Parameters("@Tp_ProCarCob").Value = .TpProCarCob Else cmd.Parameters("@Tp_ProCarCob").Value = Convert.DBNull
            If Not IsDBNull(.TxMora) Then cmd.Parameters("@Tx_Mora").Value = .TxMora Else cmd.Parameters("@Tx_Mora").Value = Convert.DBNull
            If Not IsDBNull(.VlAcrPag) Then cmd.Parameters("@Vl_AcrPag").Value = .VlAcrPag Else cmd.Parameters("@Vl_AcrPag").Value = Convert.DBNull
            If Not IsDBNull(.VlComJuros) Then cmd.Parameters("@Vl_ComJuros").Value = .VlComJuros Else cmd.Parameters("@Vl_ComJuros").Value = Convert.DBNull
            If Not IsDBNull(.VlDebito) Then cmd.Parameters("@Vl_Debito").Value = .VlDebito Else cmd.Parameters("@Vl_Debito").Value = Convert.DBNull
            If Not IsDBNull(.VlDesPag) Then cmd.Parameters("@Vl_DesPag").Value = .VlDesPag Else cmd.Parameters("@Vl_DesPag").Value = Convert.DBNull
            If Not IsDBNull(.VlPagamentos) Then cmd.Parameters("@Vl_Pagamentos").Value = .VlPagamentos Else cmd.Parameters("@Vl_Pagamentos").Value = Convert.DBNull
            If Not IsDBNull(.VlSaldo) Then cmd.Parameters("@Vl_Saldo").Value = .VlSaldo Else cmd.Parameters("@Vl_Saldo").Value = Convert.DBNull
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the two codes using the command from _consultarComandoExcluir.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdContaAReceber As Integer, ByRef CdPessoaUsuaria As Integer) Implements IContaAReceberDAL._excluir
        Dim cmd As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdContaAReceber, CdPessoaUsuaria)
        ' The values are assigned with no zero test, so a code of 0 is sent as 0 and not as
        ' DBNull, unlike the fill methods above.
        cmd.Parameters("@Cd_ContaAReceber").Value = CdContaAReceber
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the existence query returns a non-empty first value. Codes of 0 add no
    ''' parameter, following the same rule as _obter.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdContaAReceber As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IContaAReceberDAL._existe
        Dim sql As String = ContaAReceberDALSQL._existeSQLSelect(CdContaAReceber, CdPessoaUsuaria)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        ' ExecuteScalar returns Object, which is converted to String when it is assigned to valor.
        Dim valor As String
        If CdContaAReceber <> Nothing Then
            With cmd
                .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
                .Parameters("@CdContaAReceber").Value = CdContaAReceber
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            valor = cmd.ExecuteScalar
            ' When no row comes back, ExecuteScalar gives Nothing. Nothing compares equal to
            ' String.Empty, so the result is False. A row whose first column holds 42 gives "42",
            ' and the result is True.
            If valor <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the identifier query with no parameters and returns its scalar converted to Integer.
    ''' What that number means is fixed by the text of _consultarSQLSelectIdentificador.
    ''' </summary>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IContaAReceberDAL._consultarIdentificador
        Dim sql As String = ContaAReceberDALSQL._consultarSQLSelectIdentificador
        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        Try
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the checksum number stored for the record picked by the two codes, with 0 when the
    ''' query gives DBNull.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdContaAReceber As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IContaAReceberDAL._obterNoCheckSum
        Dim sql As String = ContaAReceberDALSQL._obterNoCheckSumSQLSelect(CdContaAReceber, CdPessoaUsuaria)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        If CdContaAReceber <> Nothing Then
            With cmd
                .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
                .Parameters("@CdContaAReceber").Value = CdContaAReceber
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The query is executed once for the DBNull test and a second time to produce the
            ' returned value. When no row exists, ExecuteScalar gives Nothing, which is not
            ' DBNull, so the second branch runs and converting Nothing to Integer yields 0.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            Else
                Return cmd.ExecuteScalar
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Unlike most methods here, the client code and deadline are taken by value, so the caller's
    ''' variables cannot be affected.
    ''' </summary>
    Sub _concederPrazo(ByRef BDados As BancoDeDados, CdCliente As Integer, DtPrazo As Date) Implements IContaAReceberDAL._concederPrazo
        Dim cmd As Common.DbCommand = ObterComandoConcederPrazo(BDados.Conexao)
        ' A client code of 0 is sent as DBNull, so the statement receives a null client and not
        ' the number 0.
        If CdCliente <> Nothing Then
            cmd.Parameters("@CdCliente").Value = CdCliente
        Else
            cmd.Parameters("@CdCliente").Value = Convert.DBNull
        End If

        ' A DtPrazo left at the default Date is sent as DBNull. Any other value keeps only its
        ' date part, because of the Date parameter type.
        If DtPrazo <> Nothing Then
            cmd.Parameters("@DtPrazo").Value = DtPrazo
        Else
            cmd.Parameters("@DtPrazo").Value = Convert.DBNull
        End If

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the per-record checksum statement for the record identified by the business object's
    ''' two codes. Codes of 0 are sent as DBNull.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ContaAReceberBO As ContaAReceberBO) Implements IContaAReceberDAL._atualizarCheckSumDeRegistroPAF
        Dim cmd As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With ContaAReceberBO
            If .CdContaAReceber <> Nothing Then cmd.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber Else cmd.Parameters("@Cd_ContaAReceber").Value = Convert.DBNull
            If .CdPessoaUsuaria <> Nothing Then cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-level checksum statement. It has no inputs, so it depends only on the current
    ''' table contents as the SQL text reads them.
    ''' </summary>
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IContaAReceberDAL._atualizarCheckSumDeTabelaPAF
        Dim cmd As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table checksum check and reads its scalar.
    ''' </summary>
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IContaAReceberDAL._validarCheckSumDeTabelaPAF
        Dim sql As String = ContaAReceberDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        Dim retorno As Boolean = False

        Try
            ' A scalar equal to 0 makes the check return True. Any other value leaves retorno at
            ' False, so a result of 3, for example, yields False.
            If cmd.ExecuteScalar = 0 Then
                retorno = True
            End If
            Return retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same check as the table version, but for one record. The two key parameters are declared
    ''' inline here instead of through a helper, and codes of 0 are sent as DBNull.
    ''' </summary>
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ContaAReceberBO As ContaAReceberBO) As Boolean Implements IContaAReceberDAL._validarCheckSumDeRegistroPAF
        Dim sql As String = ContaAReceberDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        ' A Boolean local starts as False, so the method returns False unless the scalar equals 0.
        Dim retorno As Boolean
        cmd.Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        With ContaAReceberBO
            If .CdContaAReceber <> Nothing Then cmd.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber Else cmd.Parameters("@Cd_ContaAReceber").Value = Convert.DBNull
            If .CdPessoaUsuaria <> Nothing Then cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
        End With

        Try
            If cmd.ExecuteScalar = 0 Then
                retorno = True
            End If
            Return retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader from _quantidadeFaturamentoSQL, filtered by the two codes when they
    ''' are nonzero. The caller must close the reader.
    ''' </summary>
    Function _quantidadeFaturamento(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdContaAReceber As Integer) As Common.DbDataReader Implements IContaAReceberDAL._quantidadeFaturamento
        Dim sql As String = ContaAReceberDALSQL._quantidadeFaturamentoSQL
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdContaAReceber <> Nothing Then
            With cmd
                .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
                .Parameters("@CdContaAReceber").Value = CdContaAReceber
            End With
        End If

        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the same statement as _quantidadeFaturamento but keeps only the first column of the
    ''' first row, converted to Integer.
    ''' </summary>
    Function _existeRecebimentoParaContaAReceber(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdContaAReceber As Integer) As Integer Implements IContaAReceberDAL._existeRecebimentoParaContaAReceber
        Dim sql As String = ContaAReceberDALSQL._quantidadeFaturamentoSQL
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdContaAReceber <> Nothing Then
            With cmd
                .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
                .Parameters("@CdContaAReceber").Value = CdContaAReceber
            End With
        End If

        Try
            ' When the query returns no row, ExecuteScalar gives Nothing, and converting that to
            ' Integer yields 0.
            Return cmd.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the scalar from _consultarValorDasContasVencidaSQL converted to Decimal, for the
    ''' user and person codes given.
    ''' </summary>
    Public Function _consultarValorDasContasVencida(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdPessoa As Integer) As Decimal Implements IContaAReceberDAL._consultarValorDasContasVencida

        Dim sql As String = ContaAReceberDALSQL._consultarValorDasContasVencidaSQL()
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        ' Either code adds its parameter only when it is nonzero. A code of 0 therefore leaves
        ' that parameter out of the command entirely.
        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdPessoa <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoa", SqlDbType.Int)
                .Parameters("@CdPessoa").Value = CdPessoa
            End With
        End If

        Try
            ' The scalar is converted to Decimal on return. If no row comes back, the result is
            ' Nothing, and converting Nothing to Decimal yields 0.
            Return cmd.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

End Class
