' Implements the INotaEntradaDAL data access for invoice entries on SQL Server. Each method takes
' the open connection from BancoDeDados.Conexao and builds a SqlCommand in one of two ways: from
' SQL text produced by NotaEntradaDALSQL, or from a command factory such as
' _consultarComandoIncluir that already declares its parameters. It then fills the parameters and
' runs the command as a reader, a scalar or a non-query. Most query methods add a parameter only
' when its argument is nonzero or non-empty, so each depends on the SQL text leaving out the same
' conditions. Readers are handed back still open on the caller's connection. Every SqlException is
' wrapped in ExecuteSqlException, and any other exception is rethrown.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Data.SqlClient


Partial Public Class NotaEntradaDALSqlServer
    Implements INotaEntradaDAL

#Region " Métodos Generated "

    ''' <summary>
    ''' Searches invoice entries using optional filters. A filter counts as absent when it is left
    ''' at its default: 0 for codes and numbers, empty text, and the default DateTime for dates. The
    ''' parameters added below must follow the same tests the SQL builder applies to these
    ''' arguments. Otherwise the command refers to a variable that is never declared, or carries one
    ''' it never uses.
    ''' </summary>
    Private Function INotaEntradaDAL_consultar(ByRef BDados As BancoDeDados, Optional ByVal CdFornecedor As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoNF As Integer = 0, Optional ByVal DsChaveNfe As String = "", Optional ByVal DtEmissaoInicial As DateTime = Nothing, Optional ByVal DtEmissaoFinal As DateTime = Nothing, Optional ByVal DtEntregaInicial As DateTime = Nothing, Optional ByVal DtEntregaFinal As DateTime = Nothing, Optional ByVal DtSaidaInicial As DateTime = Nothing, Optional ByVal DtSaidaFinal As DateTime = Nothing, Optional NoDespesa As Integer = 0, Optional NoEntrada As Integer = 0, Optional NoNota As Integer = 0, Optional NoTipoEntrada As Integer = 0, Optional NmFornecedor As String = "", Optional CdTransportador As Integer = 0, Optional ByVal CdCgcCpf As String = "") As System.Data.Common.DbDataReader Implements INotaEntradaDAL._consultar
        ' The SELECT text is built from the same arguments that decide which parameters are added
        ' below, so the two must stay in step. For example, CdFornecedor = 15 with every other
        ' filter at its default should give text that names only @CdFornecedor, and the command
        ' then carries exactly that one parameter.
        Dim cmdString As String = NotaEntradaDALSQL._consultarSQLSelect(CdFornecedor, CdPessoaUsuaria, CdTipoNF, DsChaveNfe, DtEmissaoInicial, DtEmissaoFinal, DtEntregaInicial, DtEntregaFinal, DtSaidaInicial, DtSaidaFinal, NoDespesa, NoEntrada, NoNota, NoTipoEntrada, NmFornecedor, CdTransportador, CdCgcCpf)
        ' The command runs on the caller's connection, and this method neither opens nor closes
        ' it. BDados.Conexao must already be open, and it stays in use by the returned reader.
        Dim cmd As New SqlClient.SqlCommand(cmdString, BDados.Conexao)
        ' A code of 0 means no filter. Any other value, negatives included, is sent as given.
        If (CdFornecedor <> 0) Then
            With cmd
                ' The parameter is added with only its SQL type, then fetched again by name to set
                ' its value. The name, including the @ prefix, must match the variable in the
                ' generated text exactly.
                .Parameters.Add("@CdFornecedor", SqlDbType.Int)
                .Parameters("@CdFornecedor").Value = CdFornecedor
            End With
        End If
        ' A user code of 0 adds no user parameter, so nothing here narrows the search to one user.
        If (CdPessoaUsuaria <> 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' The invoice type follows the same rule: 0 is treated as absent.
        If (CdTipoNF <> 0) Then
            With cmd
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If
        ' The key is trimmed only for this test. A blank key adds no filter, but a padded key is
        ' sent with its spaces. Trim throws on Nothing, so callers must pass "" rather than
        ' Nothing.
        If (DsChaveNfe.Trim <> "") Then
            With cmd
                ' VarChar is given no size here, so SqlClient sizes the parameter from the length
                ' of the value on each call.
                .Parameters.Add("@DsChaveNfe", SqlDbType.VarChar)
                .Parameters("@DsChaveNfe").Value = DsChaveNfe
            End With
        End If
        ' A date range is applied only when both ends are set. If only one end is given, neither
        ' parameter is added and that range is ignored.
        If (DtEmissaoInicial <> Nothing And DtEmissaoFinal <> Nothing) Then
            With cmd
                ' SqlDbType.DateTime keeps the time of day. A bound passed as a bare date is
                ' therefore sent with a time of midnight; 1 March and 31 March, for example, go
                ' out as 1 March 00:00 and 31 March 00:00.
                .Parameters.Add("@DtEmissaoInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtEmissaoFinal", SqlDbType.DateTime)
                .Parameters("@DtEmissaoInicial").Value = DtEmissaoInicial
                .Parameters("@DtEmissaoFinal").Value = DtEmissaoFinal
            End With
        End If
        ' Delivery dates use the same both-or-neither rule. An initial date set with the final one
        ' left at the default adds neither @DtEntregaInicial nor @DtEntregaFinal.
        If (DtEntregaInicial <> Nothing And DtEntregaFinal <> Nothing) Then
            With cmd
                .Parameters.Add("@DtEntregaInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtEntregaFinal", SqlDbType.DateTime)
                .Parameters("@DtEntregaInicial").Value = DtEntregaInicial
                .Parameters("@DtEntregaFinal").Value = DtEntregaFinal
            End With
        End If
        ' Exit dates follow the same rule, independently of the other two ranges. Any combination
        ' of the three ranges can therefore be active in one search.
        If (DtSaidaInicial <> Nothing And DtSaidaFinal <> Nothing) Then
            With cmd
                .Parameters.Add("@DtSaidaInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtSaidaFinal", SqlDbType.DateTime)
                .Parameters("@DtSaidaInicial").Value = DtSaidaInicial
                .Parameters("@DtSaidaFinal").Value = DtSaidaFinal
            End With
        End If
        ' The expense, entry, note and entry-type numbers each count as absent at 0, so a stored
        ' value of 0 can never be searched for through this method.
        If (NoDespesa <> 0) Then
            With cmd
                .Parameters.Add("@NoDespesa", SqlDbType.Int)
                .Parameters("@NoDespesa").Value = NoDespesa
            End With
        End If
        ' The entry number is tested separately from the note number below, so both can narrow the
        ' same search.
        If (NoEntrada <> 0) Then
            With cmd
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters("@NoEntrada").Value = NoEntrada
            End With
        End If
        If (NoNota <> 0) Then
            With cmd
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If
        ' An entry type of 0 cannot be told apart from no filter at all.
        If (NoTipoEntrada <> 0) Then
            With cmd
                .Parameters.Add("@NoTipoEntrada", SqlDbType.Int)
                .Parameters("@NoTipoEntrada").Value = NoTipoEntrada
            End With
        End If
        ' The supplier name is not trimmed, so "  " counts as a real filter value. Nothing
        ' compares equal to String.Empty in VB, so Nothing also means no filter.
        If (NmFornecedor <> String.Empty) Then
            With cmd
                .Parameters.Add("@NmFornecedor", SqlDbType.VarChar)
                .Parameters("@NmFornecedor").Value = NmFornecedor
            End With
        End If
        ' The carrier code follows the zero-means-absent rule of the other codes.
        If (CdTransportador <> 0) Then
            With cmd
                .Parameters.Add("@CdTransportador", SqlDbType.Int)
                .Parameters("@CdTransportador").Value = CdTransportador
            End With
        End If
        ' The tax id goes through the same untrimmed test as the supplier name. Nothing and "" add
        ' no filter, but a value made only of spaces is sent.
        If (CdCgcCpf <> String.Empty) Then
            With cmd
                .Parameters.Add("@CdCgcCpf", SqlDbType.VarChar)
                .Parameters("@CdCgcCpf").Value = CdCgcCpf
            End With
        End If
        ' The open reader is handed to the caller, who owns it and must close it. Until it is
        ' closed, the connection cannot run another command unless MARS is enabled.
        Dim dr As SqlDataReader
        Try
            ' ExecuteReader uses the default behaviour, so closing the returned reader does not
            ' close the connection.
            dr = cmd.ExecuteReader()
            Return dr
        Catch ex As SqlException
            ' The SQL error is wrapped so that the message carries the command and its parameters
            ' as built by ParaString.MergeSqlEParametro. The SqlException stays reachable as
            ' InnerException.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            ' Exceptions other than SqlException pass up unwrapped. An example is the
            ' InvalidOperationException that ExecuteReader raises on a closed connection.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads one entry by its four-column key. A key part of 0 adds no parameter, so for the same
    ''' input the text from _obterSQLSelect must leave out that condition.
    ''' </summary>
    Private Function INotaEntradaDAL_obter(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Int32, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoNF As Int32, ByRef NoNota As Int32) As System.Data.Common.DbDataReader Implements INotaEntradaDAL._obter
        ' The key text is built from the four key values. A part left at 0 must drop its condition
        ' from that text, to match the parameter tests below.
        Dim cmdString As String = NotaEntradaDALSQL._obterSQLSelect(CdFornecedor, CdPessoaUsuaria, CdTipoNF, NoNota)
        Dim cmd As New SqlClient.SqlCommand(cmdString, BDados.Conexao)
        ' Example: CdFornecedor 7, CdPessoaUsuaria 1, CdTipoNF 0 and NoNota 1234 add three
        ' parameters and no @CdTipoNF. The read is then narrowed by the other three parts only.
        If (CdFornecedor <> 0) Then
            With cmd
                .Parameters.Add("@CdFornecedor", SqlDbType.Int)
                .Parameters("@CdFornecedor").Value = CdFornecedor
            End With
        End If
        If (CdPessoaUsuaria <> 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (CdTipoNF <> 0) Then
            With cmd
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If
        If (NoNota <> 0) Then
            With cmd
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If
        Dim dr As SqlDataReader
        Try
            ' The reader is returned before any Read call. An entry that does not exist shows up
            ' as a reader with no rows, not as an exception.
            dr = cmd.ExecuteReader()
            Return dr
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Counts item operation types for one entry. Unlike _obter, all four key parameters are always
    ''' added, zeros included, so the SQL text must refer to each of them.
    ''' </summary>
    Private Function INotaEntradaDAL_obterQtTipoOperacaoItemNotaEntrada(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Int32, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoNF As Int32, ByRef NoNota As Int32) As Int32 Implements INotaEntradaDAL._obterQtTipoOperacaoItemNotaEntrada
        ' The builder still receives the four key values, although the values themselves reach the
        ' server only as parameters.
        Dim cmdString As String = NotaEntradaDALSQL._obterQtTipoOperacaoItemNotaEntradaSQL(CdFornecedor, CdPessoaUsuaria, CdTipoNF, NoNota)
        Dim cmd As New SqlClient.SqlCommand(cmdString, BDados.Conexao)
        With cmd
            ' SqlClient matches parameters by name, so the order in which the four are added has
            ' no effect on the query.
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With cmd
            .Parameters.Add("@CdFornecedor", SqlDbType.Int)
            .Parameters("@CdFornecedor").Value = CdFornecedor
        End With
        With cmd
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters("@CdTipoNF").Value = CdTipoNF
        End With
        With cmd
            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters("@NoNota").Value = NoNota
        End With
        Try
            ' The Object result is converted to Int32 on return. An empty result (Nothing) becomes
            ' 0, but a DBNull result cannot be converted and throws InvalidCastException.
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one invoice entry from the business object. NULL is chosen per kind of field:
    ''' strings that are Nothing, key and number fields at 0, and dates at the default DateTime are
    ''' all sent as NULL. The remaining fields go through the IsDBNull test.
    ''' </summary>
    Private Sub INotaEntradaDAL_incluir(ByRef BDados As BancoDeDados, ByRef NotaEntradaBO As NotaEntradaBO) Implements INotaEntradaDAL._incluir
        ' The command comes from a factory with its parameters already declared under underscore
        ' names such as @Cd_Cfop. The query methods use the @CdFornecedor style instead. Each name
        ' assigned below must be one that _consultarComandoIncluir creates.
        Dim cmd As Common.DbCommand

        ' The command is obtained for the caller's connection, which must already be open when
        ' ExecuteNonQuery runs at the end.
        cmd = _consultarComandoIncluir(BDados.Conexao)
        ' Each field of the business object maps to one parameter. The order of the assignments
        ' does not matter, because the parameters are looked up by name.
        With NotaEntradaBO
            ' A Nothing CFOP is stored as NULL, but "" is sent as an empty string, because Is
            ' Nothing does not treat "" as missing.
            If (Not .CdCfop Is Nothing) Then
                cmd.Parameters("@Cd_Cfop").Value = .CdCfop
            Else
                cmd.Parameters("@Cd_Cfop").Value = Convert.DBNull
            End If
            ' IsDBNull is True only for DBNull.Value. A property holding 0, False or any other
            ' plain value is always sent as that value and is never turned into NULL by this
            ' check.
            If (IsDBNull(.CdForFrete) = False) Then
                cmd.Parameters("@Cd_ForFrete").Value = .CdForFrete
            Else
                cmd.Parameters("@Cd_ForFrete").Value = Convert.DBNull
            End If
            ' 0 is the "not set" marker for the supplier code, so a supplier code of 0 is sent as
            ' NULL and can never be stored as 0.
            If (.CdFornecedor <> 0) Then
                cmd.Parameters("@Cd_Fornecedor").Value = .CdFornecedor
            Else
                cmd.Parameters("@Cd_Fornecedor").Value = Convert.DBNull
            End If
            ' CdOperacao goes through IsDBNull rather than the zero test. An operation code of 0
            ' is therefore stored as 0, while a supplier code of 0 becomes NULL.
            If (IsDBNull(.CdOperacao) = False) Then
                cmd.Parameters("@Cd_Operacao").Value = .CdOperacao
            Else
                cmd.Parameters("@Cd_Operacao").Value = Convert.DBNull
            End If
            ' User and invoice-type codes share the supplier's rule. Together with No_Nota, these
            ' are the four key columns used by obter, existe and excluir. An insert with any of
            ' them at 0 writes NULL into that key column.
            If (.CdPessoaUsuaria <> 0) Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If (.CdTipoNF <> 0) Then
                cmd.Parameters("@Cd_TipoNF").Value = .CdTipoNF
            Else
                cmd.Parameters("@Cd_TipoNF").Value = Convert.DBNull
            End If
            ' Vehicle codes use Is Nothing, so an empty string is written as an empty string and
            ' only Nothing becomes NULL.
            If (Not .CdVeiculo1 Is Nothing) Then
                cmd.Parameters("@Cd_Veiculo1").Value = .CdVeiculo1
            Else
                cmd.Parameters("@Cd_Veiculo1").Value = Convert.DBNull
            End If
            If (Not .CdVeiculo2 Is Nothing) Then
                cmd.Parameters("@Cd_Veiculo2").Value = .CdVeiculo2
            Else
                cmd.Parameters("@Cd_Veiculo2").Value = Convert.DBNull
            End If
            ' The NF-e key follows the Is Nothing rule, so "" is stored as empty text. In
            ' consultar, by contrast, a blank key means no filter.
            If (Not .DsChaveNfe Is Nothing) Then
                cmd.Parameters("@Ds_ChaveNfe").Value = .DsChaveNfe
            Else
                cmd.Parameters("@Ds_ChaveNfe").Value = Convert.DBNull
            End If
            ' The series follows the same Is Nothing rule as the vehicle codes and the NF-e key.
            If (Not .DsSerie Is Nothing) Then
                cmd.Parameters("@Ds_Serie").Value = .DsSerie
            Else
                cmd.Parameters("@Ds_Serie").Value = Convert.DBNull
            End If
            ' Comparing a DateTime with Nothing tests for the default DateTime, so an unset date
            ' is sent as NULL. The SQL Server datetime type cannot hold that default value in any
            ' case.
            If (.DtEmissao <> Nothing) Then
                cmd.Parameters("@Dt_Emissao").Value = .DtEmissao
            Else
                cmd.Parameters("@Dt_Emissao").Value = Convert.DBNull
            End If
            ' Delivery and exit dates use the default-DateTime test, so each can be left unset
            ' independently of the issue date.
            If (.DtEntrega <> Nothing) Then
                cmd.Parameters("@Dt_Entrega").Value = .DtEntrega
            Else
                cmd.Parameters("@Dt_Entrega").Value = Convert.DBNull
            End If
            If (.DtSaida <> Nothing) Then
                cmd.Parameters("@Dt_Saida").Value = .DtSaida
            Else
                cmd.Parameters("@Dt_Saida").Value = Convert.DBNull
            End If
            ' Flags go through IsDBNull, so a False flag is written as False and is never turned
            ' into NULL.
            If (IsDBNull(.IcConcluido) = False) Then
                cmd.Parameters("@Ic_Concluido").Value = .IcConcluido
            Else
                cmd.Parameters("@Ic_Concluido").Value = Convert.DBNull
            End If
            If (IsDBNull(.IcNotaAvulsa) = False) Then
                cmd.Parameters("@Ic_NotaAvulsa").Value = .IcNotaAvulsa
            Else
                cmd.Parameters("@Ic_NotaAvulsa").Value = Convert.DBNull
            End If
            If (IsDBNull(.IcSincronizado) = False) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            ' The freight document number is tested with Is Nothing, like the text codes, rather
            ' than with the zero test used for the key numbers.
            If (Not .NoConhFrete Is Nothing) Then
                cmd.Parameters("@No_ConhFrete").Value = .NoConhFrete
            Else
                cmd.Parameters("@No_ConhFrete").Value = Convert.DBNull
            End If
            ' No_Despesa at 0 is sent as NULL, while No_Entrada below goes through IsDBNull and is
            ' sent as 0. The two numbers follow different NULL rules.
            If (.NoDespesa <> 0) Then
                cmd.Parameters("@No_Despesa").Value = .NoDespesa
            Else
                cmd.Parameters("@No_Despesa").Value = Convert.DBNull
            End If
            If (IsDBNull(.NoEntrada) = False) Then
                cmd.Parameters("@No_Entrada").Value = .NoEntrada
            Else
                cmd.Parameters("@No_Entrada").Value = Convert.DBNull
            End If
            ' The note number is a key part and becomes NULL at 0, like the other key columns.
            If (.NoNota <> 0) Then
                cmd.Parameters("@No_Nota").Value = .NoNota
            Else
                cmd.Parameters("@No_Nota").Value = Convert.DBNull
            End If
            ' Entry type and freight type go through IsDBNull, so 0 is kept as 0.
            If (IsDBNull(.NoTipoEntrada) = False) Then
                cmd.Parameters("@No_TipoEntrada").Value = .NoTipoEntrada
            Else
                cmd.Parameters("@No_TipoEntrada").Value = Convert.DBNull
            End If
            If (IsDBNull(.NoTipoFrete) = False) Then
                cmd.Parameters("@No_TipoFrete").Value = .NoTipoFrete
            Else
                cmd.Parameters("@No_TipoFrete").Value = Convert.DBNull
            End If
            ' Each monetary amount goes through IsDBNull, so an amount of 0 is stored as 0, not
            ' NULL.
            If (IsDBNull(.VlAcrescimoGeral) = False) Then
                cmd.Parameters("@Vl_AcrescimoGeral").Value = .VlAcrescimoGeral
            Else
                cmd.Parameters("@Vl_AcrescimoGeral").Value = Convert.DBNull
            End If
            If (IsDBNull(.VlBasCalIcms) = False) Then
                cmd.Parameters("@Vl_BasCalIcms").Value = .VlBasCalIcms
            Else
                cmd.Parameters("@Vl_BasCalIcms").Value = Convert.DBNull
            End If
            If (IsDBNull(.VlBasCalIcmsST) = False) Then
                cmd.Parameters("@Vl_BasCalIcmsST").Value = .VlBasCalIcmsST
            Else
                cmd.Parameters("@Vl_BasCalIcmsST").Value = Convert.DBNull
            End If
            If (IsDBNull(.VlBCCofins) = False) Then
                cmd.Parameters("@Vl_BCCofins").Value = .VlBCCofins
            Else
                cmd.Parameters("@Vl_BCCofins").Value = Convert.DBNull
            End If
            If (IsDBNull(.VlBCPis) = False) Then
                cmd.Parameters("@Vl_BCPis").Value = .VlBCPis
            Else
                cmd.Parameters("@Vl_BCPis").Value = Convert.DBNull
            End If
            If (IsDBNull(.VlDescontoGeral) = False) Then
                cmd.Parameters("@Vl_DescontoGeral").Value = .VlDescontoGeral
            Else
                cmd.Parameters("@Vl_DescontoGeral").Value = Convert.DBNull
            End If
            If (IsDBNull(.VlFrete) = False) Then
                cmd.Parameters("@Vl_Frete").Value = .VlFrete
            Else
                cmd.Parameters("@Vl_Frete").Value = Convert.DBNull
            End If
            If (IsDBNull(.VlFreteCTRC) = False) Then
                cmd.Parameters("@Vl_FreteCTRC").Value = .VlFreteCTRC
            Else
                cmd.Parameters("@Vl_FreteCTRC").Value = Convert.DBNull
            End If
            If (IsDBNull(.VlIcms) = False) Then
                cmd.Parameters("@Vl_Icms").Value = .VlIcms
            Else
                cmd.Parameters("@Vl_Icms").Value = Convert.DBNull
            End If
            If (IsDBNull(.VlIcmsST) = False) Then
                cmd.Parameters("@Vl_IcmsST").Value = .VlIcmsST
            Else
                cmd.Parameters("@Vl_IcmsST").Value = Convert.DBNull
            End If
            If (IsDBNull(.VlIPI) = False) Then
                cmd.Parameters("@Vl_IPI").Value = .VlIPI
            Else
                cmd.Parameters("@Vl_IPI").Value = Convert.DBNull
            End If
            If (IsDBNull(.VlOutrasDespesas) = False) Then
                cmd.Parameters("@Vl_OutrasDespesas").Value = .VlOutrasDespesas
            Else
                cmd.Parameters("@Vl_OutrasDespesas").Value = Convert.DBNull
            End If
            If (IsDBNull(.VlSeguro) = False) Then
                cmd.Parameters("@Vl_Seguro").Value = .VlSeguro
            Else
                cmd.Parameters("@Vl_Seguro").Value = Convert.DBNull
            End If
            ' Vl_Total and Vl_TotProd are written as they stand. Nothing here checks that they
            ' agree with the other amounts.
            If (IsDBNull(.VlTotal) = False) Then
                cmd.Parameters("@Vl_Total").Value = .VlTotal
            Else
                cmd.Parameters("@Vl_Total").Value = Convert.DBNull
            End If
            If (IsDBNull(.VlTotProd) = False) Then
                cmd.Parameters("@Vl_TotProd").Value = .VlTotProd
            Else
                cmd.Parameters("@Vl_TotProd").Value = Convert.DBNull
            End If
            ' Using <> Nothing on a String treats Nothing and "" the same, so both are sent as
            ' NULL here. The earlier Is Nothing tests send "" through as an empty string. An empty
            ' text field is therefore stored differently depending on which test guards it.
            If (.DsChaveNfeOrigem <> Nothing) Then
                cmd.Parameters("@Ds_ChaveNfeOrigem").Value = .DsChaveNfeOrigem
            Else
                cmd.Parameters("@Ds_ChaveNfeOrigem").Value = Convert.DBNull
            End If
            If (.DsMotivoRejeicao <> Nothing) Then
                cmd.Parameters("@Ds_MotivoRejeicao").Value = .DsMotivoRejeicao
            Else
                cmd.Parameters("@Ds_MotivoRejeicao").Value = Convert.DBNull
            End If
            If (.DsProtocoloCancelamento <> Nothing) Then
                cmd.Parameters("@Ds_ProtocoloCancelamento").Value = .DsProtocoloCancelamento
            Else
                cmd.Parameters("@Ds_ProtocoloCancelamento").Value = Convert.DBNull
            End If
            If (.DsProtocoloNfe <> Nothing) Then
                cmd.Parameters("@Ds_ProtocoloNfe").Value = .DsProtocoloNfe
            Else
                cmd.Parameters("@Ds_ProtocoloNfe").Value = Convert.DBNull
            End If
            ' The cancelled flag follows the flag rule: False is stored as False.
            If (IsDBNull(.IcCancelada) = False) Then
                cmd.Parameters("@Ic_Cancelada").Value = .IcCancelada
            Else
                cmd.Parameters("@Ic_Cancelada").Value = Convert.DBNull
            End If
            ' The observation uses the <> Nothing test, so an empty observation is stored as NULL.
            If (.NmObservacao <> Nothing) Then
                cmd.Parameters("@Nm_Observacao").Value = .NmObservacao
            Else
                cmd.Parameters("@Nm_Observacao").Value = Convert.DBNull
            End If
            ' The NF-e status goes through IsDBNull, so a status of 0 is written as given here.
            ' atualizarAndamentoNotaDeEntrada, by contrast, leaves a status of 0 out.
            If (IsDBNull(.NoStatusNFe) = False) Then
                cmd.Parameters("@No_StatusNFe").Value = .NoStatusNFe
            Else
                cmd.Parameters("@NoStatusNFe").Value = Convert.DBNull
            End If
            ' The three FCP amounts follow the same IsDBNull rule as the other amounts.
            If (IsDBNull(.VlFCP) = False) Then
                cmd.Parameters("@Vl_FCP").Value = .VlFCP
            Else
                cmd.Parameters("@Vl_FCP").Value = Convert.DBNull
            End If
            If (IsDBNull(.VlFCPST) = False) Then
                cmd.Parameters("@Vl_FCPST").Value = .VlFCPST
            Else
                cmd.Parameters("@Vl_FCPST").Value = Convert.DBNull
            End If
            If (IsDBNull(.VlFCPSTRet) = False) Then
                cmd.Parameters("@Vl_FCPSTRet").Value = .VlFCPSTRet
            Else
                cmd.Parameters("@Vl_FCPSTRet").Value = Convert.DBNull
            End If
            ' The month-year reference uses <> Nothing, so both "" and Nothing are written as
            ' NULL.
            If (.DsMesAnoReferencia <> Nothing) Then
                cmd.Parameters("@Ds_MesAnoReferencia").Value = .DsMesAnoReferencia
            Else
                cmd.Parameters("@Ds_MesAnoReferencia").Value = Convert.DBNull
            End If
        End With
        ' Any SqlException, such as a duplicate key or a constraint violation, reaches the caller
        ' as ExecuteSqlException, with the SQL text and the values in its message.
        Try
            ' The affected-row count returned by ExecuteNonQuery is not read.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates an entry using the same field-to-NULL rules as INotaEntradaDAL_incluir. Every field
    ''' is sent, so the object must be fully loaded. A field left at 0 or Nothing is sent as NULL
    ''' rather than skipped.
    ''' </summary>
    Private Sub INotaEntradaDAL_alterar(ByRef BDados As BancoDeDados, ByRef NotaEntradaBO As NotaEntradaBO) Implements INotaEntradaDAL._alterar
        Dim cmd As Common.DbCommand

        ' The update command comes from _consultarComandoAtualizar and is filled under the same
        ' underscore names as the insert. A field added to one method must be added to the other
        ' with the same NULL rule.
        cmd = _consultarComandoAtualizar(BDados.Conexao)
        With NotaEntradaBO
            ' CFOP: Nothing becomes NULL and "" stays empty, exactly as in the insert.
            If (Not .CdCfop Is Nothing) Then
                cmd.Parameters("@Cd_Cfop").Value = .CdCfop
            Else
                cmd.Parameters("@Cd_Cfop").Value = Convert.DBNull
            End If
            If (IsDBNull(.CdForFrete) = False) Then
                cmd.Parameters("@Cd_ForFrete").Value = .CdForFrete
            Else
                cmd.Parameters("@Cd_ForFrete").Value = Convert.DBNull
            End If
            ' The four key fields are filled like any other column. A key part at 0 is sent as
            ' NULL, and an equality test against NULL in SQL matches no row.
            If (.CdFornecedor <> 0) Then
                cmd.Parameters("@Cd_Fornecedor").Value = .CdFornecedor
            Else
                cmd.Parameters("@Cd_Fornecedor").Value = Convert.DBNull
            End If
            ' The operation code keeps 0 as 0, unlike the key codes around it.
            If (IsDBNull(.CdOperacao) = False) Then
                cmd.Parameters("@Cd_Operacao").Value = .CdOperacao
            Else
                cmd.Parameters("@Cd_Operacao").Value = Convert.DBNull
            End If
            ' User and invoice-type codes are sent as NULL at 0, like the supplier code.
            If (.CdPessoaUsuaria <> 0) Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If (.CdTipoNF <> 0) Then
                cmd.Parameters("@Cd_TipoNF").Value = .CdTipoNF
            Else
                cmd.Parameters("@Cd_TipoNF").Value = Convert.DBNull
            End If
            ' The vehicle codes, the NF-e key and the series use Is Nothing here as in the insert,
            ' so an empty string overwrites the stored text with empty text.
            If (Not .CdVeiculo1 Is Nothing) Then
                cmd.Parameters("@Cd_Veiculo1").Value = .CdVeiculo1
            Else
                cmd.Parameters("@Cd_Veiculo1").Value = Convert.DBNull
            End If
            If (Not .CdVeiculo2 Is Nothing) Then
                cmd.Parameters("@Cd_Veiculo2").Value = .CdVeiculo2
            Else
                cmd.Parameters("@Cd_Veiculo2").Value = Convert.DBNull
            End If
            If (Not .DsChaveNfe Is Nothing) Then
                cmd.Parameters("@Ds_ChaveNfe").Value = .DsChaveNfe
            Else
                cmd.Parameters("@Ds_ChaveNfe").Value = Convert.DBNull
            End If
            If (Not .DsSerie Is Nothing) Then
                cmd.Parameters("@Ds_Serie").Value = .DsSerie
            Else
                cmd.Parameters("@Ds_Serie").Value = Convert.DBNull
            End If
            ' An unset date is sent as NULL. Updating from an object loaded without dates
            ' therefore clears the stored dates.
            If (.DtEmissao <> Nothing) Then
                cmd.Parameters("@Dt_Emissao").Value = .DtEmissao
            Else
                cmd.Parameters("@Dt_Emissao").Value = Convert.DBNull
            End If
            If (.DtEntrega <> Nothing) Then
                cmd.Parameters("@Dt_Entrega").Value = .DtEntrega
            Else
                cmd.Parameters("@Dt_Entrega").Value = Convert.DBNull
            End If
            If (.DtSaida <> Nothing) Then
                cmd.Parameters("@Dt_Saida").Value = .DtSaida
            Else
                cmd.Parameters("@Dt_Saida").Value = Convert.DBNull
            End If
            ' Flags, and the entry, entry-type and freight-type numbers, keep False or 0 as real
            ' values.
            If (IsDBNull(.IcConcluido) = False) Then
                cmd.Parameters("@Ic_Concluido").Value = .IcConcluido
            Else
                cmd.Parameters("@Ic_Concluido").Value = Convert.DBNull
            End If
            If (IsDBNull(.IcNotaAvulsa) = False) Then
                cmd.Parameters("@Ic_NotaAvulsa").Value = .IcNotaAvulsa
            Else
                cmd.Parameters("@Ic_NotaAvulsa").Value = Convert.DBNull
            End If
            If (IsDBNull(.IcSincronizado) = False) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If (Not .NoConhFrete Is Nothing) Then
                cmd.Parameters("@No_ConhFrete").Value = .NoConhFrete
            Else
                cmd.Parameters("@No_ConhFrete").Value = Convert.DBNull
            End If
            ' An expense number of 0 clears the column to NULL.
            If (.NoDespesa <> 0) Then
                cmd.Parameters("@No_Despesa").Value = .NoDespesa
            Else
                cmd.Parameters("@No_Despesa").Value = Convert.DBNull
            End If
            If (IsDBNull(.NoEntrada) = False) Then
                cmd.Parameters("@No_Entrada").Value = .NoEntrada
            Else
                cmd.Parameters("@No_Entrada").Value = Convert.DBNull
            End If
            ' The note number is a key part, and 0 sends NULL.
            If (.NoNota <> 0) Then
                cmd.Parameters("@No_Nota").Value = .NoNota
            Else
                cmd.Parameters("@No_Nota").Value = Convert.DBNull
            End If
            If (IsDBNull(.NoTipoEntrada) = False) Then
                cmd.Parameters("@No_TipoEntrada").Value = .NoTipoEntrada
            Else
                cmd.Parameters("@No_TipoEntrada").Value = Convert.DBNull
            End If
            If (IsDBNull(.NoTipoFrete) = False) Then
                cmd.Parameters("@No_TipoFrete").Value = .NoTipoFrete
            Else
                cmd.Parameters("@No_TipoFrete").Value = Convert.DBNull
            End If
            ' The amounts are written exactly as they stand in the object, including 0.
            If (IsDBNull(.VlAcrescimoGeral) = False) Then
                cmd.Parameters("@Vl_AcrescimoGeral").Value = .VlAcrescimoGeral
            Else
                cmd.Parameters("@Vl_AcrescimoGeral").Value = Convert.DBNull
            End If
            If (IsDBNull(.VlBasCalIcms) = False) Then
                cmd.Parameters("@Vl_BasCalIcms").Value = .VlBasCalIcms
            Else
                cmd.Parameters("@Vl_BasCalIcms").Value = Convert.DBNull
            End If
            If (IsDBNull(.VlBasCalIcmsST) = False) Then
                cmd.Parameters("@Vl_BasCalIcmsST").Value = .VlBasCalIcmsST
            Else
                cmd.Parameters("@Vl_BasCalIcmsST").Value = Convert.DBNull
            End If
            If (IsDBNull(.VlBCCofins) = False) Then
                cmd.Parameters("@Vl_BCCofins").Value = .VlBCCofins
            Else
                cmd.Parameters("@Vl_BCCofins").Value = Convert.DBNull
            End If
            If (IsDBNull(.VlBCPis) = False) Then
                cmd.Parameters("@Vl_BCPis").Value = .VlBCPis
            Else
                cmd.Parameters("@Vl_BCPis").Value = Convert.DBNull
            End If
            If (IsDBNull(.VlDescontoGeral) = False) Then
                cmd.Parameters("@Vl_DescontoGeral").Value = .VlDescontoGeral
            Else
                cmd.Parameters("@Vl_DescontoGeral").Value = Convert.DBNull
            End If
            If (IsDBNull(.VlFrete) = False) Then
                cmd.Parameters("@Vl_Frete").Value = .VlFrete
            Else
                cmd.Parameters("@Vl_Frete").Value = Convert.DBNull
            End If
            If (IsDBNull(.VlFreteCTRC) = False) Then
                cmd.Parameters("@Vl_FreteCTRC").Value = .VlFreteCTRC
            Else
                cmd.Parameters("@Vl_FreteCTRC").Value = Convert.DBNull
            End If
            If (IsDBNull(.VlIcms) = False) Then
                cmd.Parameters("@Vl_Icms").Value = .VlIcms
            Else
                cmd.Parameters("@Vl_Icms").Value = Convert.DBNull
            End If
            If (IsDBNull(.VlIcmsST) = False) Then
                cmd.Parameters("@Vl_IcmsST").Value = .VlIcmsST
            Else
                cmd.Parameters("@Vl_IcmsST").Value = Convert.DBNull
            End If
            If (IsDBNull(.VlIPI) = False) Then
                cmd.Parameters("@Vl_IPI").Value = .VlIPI
            Else
                cmd.Parameters("@Vl_IPI").Value = Convert.DBNull
            End If
            If (IsDBNull(.VlOutrasDespesas) = False) Then
                cmd.Parameters("@Vl_OutrasDespesas").Value = .VlOutrasDespesas
            Else
                cmd.Parameters("@Vl_OutrasDespesas").Value = Convert.DBNull
            End If
            If (IsDBNull(.VlSeguro) = False) Then
                cmd.Parameters("@Vl_Seguro").Value = .VlSeguro
            Else
                cmd.Parameters("@Vl_Seguro").Value = Convert.DBNull
            End If
            If (IsDBNull(.VlTotal) = False) Then
                cmd.Parameters("@Vl_Total").Value = .VlTotal
            Else
                cmd.Parameters("@Vl_Total").Value = Convert.DBNull
            End If
            If (IsDBNull(.VlTotProd) = False) Then
                cmd.Parameters("@Vl_TotProd").Value = .VlTotProd
            Else
                cmd.Parameters("@Vl_TotProd").Value = Convert.DBNull
            End If
            ' These text fields use <> Nothing, so an empty string clears the column to NULL on
            ' update.
            If (.DsChaveNfeOrigem <> Nothing) Then
                cmd.Parameters("@Ds_ChaveNfeOrigem").Value = .DsChaveNfeOrigem
            Else
                cmd.Parameters("@Ds_ChaveNfeOrigem").Value = Convert.DBNull
            End If
            If (.DsMotivoRejeicao <> Nothing) Then
                cmd.Parameters("@Ds_MotivoRejeicao").Value = .DsMotivoRejeicao
            Else
                cmd.Parameters("@Ds_MotivoRejeicao").Value = Convert.DBNull
            End If
            If (.DsProtocoloCancelamento <> Nothing) Then
                cmd.Parameters("@Ds_ProtocoloCancelamento").Value = .DsProtocoloCancelamento
            Else
                cmd.Parameters("@Ds_ProtocoloCancelamento").Value = Convert.DBNull
            End If
            If (.DsProtocoloNfe <> Nothing) Then
                cmd.Parameters("@Ds_ProtocoloNfe").Value = .DsProtocoloNfe
            Else
                cmd.Parameters("@Ds_ProtocoloNfe").Value = Convert.DBNull
            End If
            ' The cancelled flag follows the IsDBNull rule, so False is written as False.
            If (IsDBNull(.IcCancelada) = False) Then
                cmd.Parameters("@Ic_Cancelada").Value = .IcCancelada
            Else
                cmd.Parameters("@Ic_Cancelada").Value = Convert.DBNull
            End If
            If (.NmObservacao <> Nothing) Then
                cmd.Parameters("@Nm_Observacao").Value = .NmObservacao
            Else
                cmd.Parameters("@Nm_Observacao").Value = Convert.DBNull
            End If
            ' A status of 0 is written as 0 here.
            If (IsDBNull(.NoStatusNFe) = False) Then
                cmd.Parameters("@No_StatusNFe").Value = .NoStatusNFe
            Else
                cmd.Parameters("@NoStatusNFe").Value = Convert.DBNull
            End If
            ' The FCP amounts follow the same rule as the other amounts.
            If (IsDBNull(.VlFCP) = False) Then
                cmd.Parameters("@Vl_FCP").Value = .VlFCP
            Else
                cmd.Parameters("@Vl_FCP").Value = Convert.DBNull
            End If
            If (IsDBNull(.VlFCPST) = False) Then
                cmd.Parameters("@Vl_FCPST").Value = .VlFCPST
            Else
                cmd.Parameters("@Vl_FCPST").Value = Convert.DBNull
            End If
            If (IsDBNull(.VlFCPSTRet) = False) Then
                cmd.Parameters("@Vl_FCPSTRet").Value = .VlFCPSTRet
            Else
                cmd.Parameters("@Vl_FCPSTRet").Value = Convert.DBNull
            End If
            ' An empty month-year reference clears the stored value.
            If (.DsMesAnoReferencia <> Nothing) Then
                cmd.Parameters("@Ds_MesAnoReferencia").Value = .DsMesAnoReferencia
            Else
                cmd.Parameters("@Ds_MesAnoReferencia").Value = Convert.DBNull
            End If
        End With
        Try
            ' The row count is not checked. An update whose key matches no row therefore finishes
            ' without an exception.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one entry by its four-column key. The values are assigned exactly as given, so a 0
    ''' is sent as 0, not NULL, unlike in incluir and alterar.
    ''' </summary>
    Private Sub INotaEntradaDAL_excluir(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Int32, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoNF As Int32, ByRef NoNota As Int32) Implements INotaEntradaDAL._excluir
        Dim cmd As Common.DbCommand
        ' The delete command is built from the key values. Its parameters use the underscore
        ' names, not the @CdFornecedor style of obter and existe.
        cmd = _consultarComandoExcluir(BDados.Conexao, CdFornecedor, CdPessoaUsuaria, CdTipoNF, NoNota)
        ' The ByRef key arguments are only read here, and their values reach the command
        ' unchanged.
        cmd.Parameters("@Cd_Fornecedor").Value = CdFornecedor
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmd.Parameters("@Cd_TipoNF").Value = CdTipoNF
        cmd.Parameters("@No_Nota").Value = NoNota
        Try
            ' A delete whose key matches no row finishes without an exception, because the row
            ' count is not read.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the query gives back a non-empty value. The scalar is stored in a String.
    ''' When no row is found the result is Nothing, and VB compares Nothing as equal to
    ''' String.Empty, so a missing entry returns False. A numeric result such as 1 becomes "1" and
    ''' returns True.
    ''' </summary>
    Private Function INotaEntradaDAL_existe(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Int32, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoNF As Int32, ByRef NoNota As Int32) As Boolean Implements INotaEntradaDAL._existe
        ' The existence text is built with the same zero-means-absent key rule as obter.
        Dim cmdString As String = NotaEntradaDALSQL._existeSQLSelect(CdFornecedor, CdPessoaUsuaria, CdTipoNF, NoNota)
        Dim cmd As New SqlClient.SqlCommand(cmdString, BDados.Conexao)
        ' Example: NoNota 0 with the other three parts set adds three parameters. The answer is
        ' then only as narrow as the three conditions left in the text.
        If (CdFornecedor <> 0) Then
            With cmd
                .Parameters.Add("@CdFornecedor", SqlDbType.Int)
                .Parameters("@CdFornecedor").Value = CdFornecedor
            End With
        End If
        If (CdPessoaUsuaria <> 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (CdTipoNF <> 0) Then
            With cmd
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If
        If (NoNota <> 0) Then
            With cmd
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If
        Dim dr As String
        Try
            ' A NULL scalar arrives as DBNull, which VB cannot convert to String. It throws
            ' InvalidCastException rather than returning False.
            dr = cmd.ExecuteScalar()
            ' Any non-empty text counts as found, so a scalar of 0 becomes "0" and also returns
            ' True. For a missing entry to return False, the text must return no row.
            If (dr <> String.Empty) Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' The scalar is converted to Integer on return, and an empty result gives 0.
    ''' </summary>
    Private Function INotaEntradaDAL_consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements INotaEntradaDAL._consultarIdentificador
        ' The text takes no arguments and the command has no parameters, so the result does not
        ' depend on any user or type.
        Dim cmdString As String = NotaEntradaDALSQL._consultarSQLSelectIdentificador()
        Dim cmd As New SqlClient.SqlCommand(cmdString, BDados.Conexao)
        Try
            ' When the query yields NULL, the conversion to Integer throws InvalidCastException.
            ' When no row is returned, the result is 0.
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Here an Integer is used as a condition. Any nonzero value, negatives included, adds the
    ''' parameter, and 0 leaves it out. The SQL from _consultarSQLSelectIdentificadorNotaSaida must
    ''' allow for both cases.
    ''' </summary>
    Private Function INotaEntradaDAL_consultarIdentificadorNotaSaida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer) As Integer Implements INotaEntradaDAL._consultarIdentificadorNotaSaida
        ' The builder takes no arguments, so the text is the same whether or not the two
        ' parameters below are added.
        Dim cmdString As String = NotaEntradaDALSQL._consultarSQLSelectIdentificadorNotaSaida()
        Dim cmd As New SqlClient.SqlCommand(cmdString, BDados.Conexao)
        If (CdPessoaUsuaria) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (CdTipoNF) Then
            With cmd
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If
        Try
            ' The scalar is converted to Integer on return: no row gives 0, and a NULL result
            ' throws.
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored checksum, or 0 when it is NULL. The command runs twice: the first result
    ''' is only tested for DBNull, and the second is the value returned.
    ''' </summary>
    Private Function INotaEntradaDAL_obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Int32, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoNF As Int32, ByRef NoNota As Int32) As Integer Implements INotaEntradaDAL._obterNoCheckSum
        ' The key text is built with the same zero-means-absent rule as obter and existe.
        Dim cmdString As String = NotaEntradaDALSQL._obterNoCheckSumSQLSelect(CdFornecedor, CdPessoaUsuaria, CdTipoNF, NoNota)
        Dim cmd As New SqlClient.SqlCommand(cmdString, BDados.Conexao)
        If (CdFornecedor <> 0) Then
            With cmd
                .Parameters.Add("@CdFornecedor", SqlDbType.Int)
                .Parameters("@CdFornecedor").Value = CdFornecedor
            End With
        End If
        If (CdPessoaUsuaria <> 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (CdTipoNF <> 0) Then
            With cmd
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If
        If (NoNota <> 0) Then
            With cmd
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If
        Try
            ' No row gives Nothing, which IsDBNull does not count as DBNull. The command then runs
            ' a second time, and that Nothing converts to 0. Only a NULL value takes the first
            ' branch.
            If IsDBNull(cmd.ExecuteScalar) = True Then
                Return 0
            Else
                ' The Object from the second run is converted to Integer on return.
                Return cmd.ExecuteScalar
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#Region " Métodos Analista "

    ''' <summary>
    ''' Recomputes the checksum of one entry, keyed by the object's four key fields. A key part at 0
    ''' is sent as NULL.
    ''' </summary>
    Private Sub INotaEntradaDAL_atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NotaEntradaBO As NotaEntradaBO) Implements INotaEntradaDAL._atualizarCheckSumDeRegistroPAF
        Dim cmd As Common.DbCommand

        ' The PAF checksum command comes from a factory that declares underscore-named key
        ' parameters.
        cmd = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With NotaEntradaBO
            ' Example: an object with NoNota 0 sends @No_Nota as NULL, and a SQL equality test
            ' against NULL matches no row.
            If (.CdFornecedor <> 0) Then
                cmd.Parameters("@Cd_Fornecedor").Value = .CdFornecedor
            Else
                cmd.Parameters("@Cd_Fornecedor").Value = Convert.DBNull
            End If
            If (.CdPessoaUsuaria <> 0) Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If (.CdTipoNF <> 0) Then
                cmd.Parameters("@Cd_TipoNF").Value = .CdTipoNF
            Else
                cmd.Parameters("@Cd_TipoNF").Value = Convert.DBNull
            End If
            If (.NoNota <> 0) Then
                cmd.Parameters("@No_Nota").Value = .NoNota
            Else
                cmd.Parameters("@No_Nota").Value = Convert.DBNull
            End If
        End With
        Try

            ' The row count is not read, so a key that matches nothing finishes without an
            ' exception.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the table-level checksum with a single statement that takes no parameters.
    ''' </summary>
    Private Sub INotaEntradaDAL_atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements INotaEntradaDAL._atualizarCheckSumDeTabelaPAF
        Dim cmd As Common.DbCommand

        ' The factory supplies the complete command, and no value is assigned before it runs.
        cmd = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try

            ' The statement runs once per call over the whole table, with no key.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the scalar equals 0. The comparison is late bound, so a scalar of
    ''' Nothing (no row) also counts as 0 and is reported as valid. Any other number returns False.
    ''' </summary>
    Private Function INotaEntradaDAL_validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements INotaEntradaDAL._validarCheckSumDeTabelaPAF
        Dim cmdString As String = NotaEntradaDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        Dim cmd As New SqlClient.SqlCommand(cmdString, BDados.Conexao)
        ' bRET starts as False and is changed only by the zero test below.
        Dim bRET As Boolean = False

        Try
            ' Example: a scalar of 0 gives True, and a scalar of 5 leaves bRET False.
            If cmd.ExecuteScalar = 0 Then
                bRET = True
            End If

            Return bRET

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the scalar for one entry's key equals 0. The same late-bound
    ''' comparison as validarCheckSumDeTabelaPAF is used, so no row also gives True. Unlike the
    ''' query methods, all four key parameters are always declared. A part at 0 is given NULL
    ''' instead of being left out, so the text can refer to each of them.
    ''' </summary>
    Private Function INotaEntradaDAL_validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NotaEntradaBO As NotaEntradaBO) As Boolean Implements INotaEntradaDAL._validarCheckSumDeRegistroPAF
        Dim cmdString As String = NotaEntradaDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        Dim cmd As New SqlClient.SqlCommand(cmdString, BDados.Conexao)
        ' bRET holds the Boolean default, False, until the zero test sets it.
        Dim bRET As Boolean

        ' The four parameters are declared before any value is set, so they exist whatever the key
        ' holds.
        cmd.Parameters.Add("@Cd_Fornecedor", SqlDbType.Int)
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
        cmd.Parameters.Add("@Cd_TipoNF", SqlDbType.Int)
        cmd.Parameters.Add("@No_Nota", SqlDbType.Int)
        With NotaEntradaBO
            ' Example: CdFornecedor 0 sends @Cd_Fornecedor as NULL, and the other three parts are
            ' sent as given.
            If .CdFornecedor <> 0 Then
                cmd.Parameters("@Cd_Fornecedor").Value = .CdFornecedor
            Else
                cmd.Parameters("@Cd_Fornecedor").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdTipoNF <> 0 Then
                cmd.Parameters("@Cd_TipoNF").Value = .CdTipoNF
            Else
                cmd.Parameters("@Cd_TipoNF").Value = Convert.DBNull
            End If
            If .NoNota <> 0 Then
                cmd.Parameters("@No_Nota").Value = .NoNota
            Else
                cmd.Parameters("@No_Nota").Value = Convert.DBNull
            End If
        End With

        Try
            ' Example: a scalar of 2 leaves bRET False, so the checksum is reported as invalid.
            If cmd.ExecuteScalar = 0 Then
                bRET = True
            End If

            Return bRET
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Records the NF-e progress of one entry. The SQL text depends on which optional values are
    ''' supplied, and the parameters below are added under matching tests. Empty strings and a
    ''' status of 0 are left out, so a status of 0 can never be written through this method.
    ''' </summary>
    Private Sub INotaEntradaDAL_atualizarAndamentoNotaDeEntrada(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoNota As Integer, ByVal DsMotivoRejeicao As String, Optional ByVal DsChaveNfe As String = "", Optional ByVal DsProtocoloNfe As String = "", Optional ByVal DsProtocoloCancelamento As String = "", Optional ByVal NoStatusNFe As StatusNFE = 0) Implements INotaEntradaDAL._atualizarAndamentoNotaDeEntrada
        ' The builder gets only the optional text values and the status, not CdPessoaUsuaria or
        ' NoNota, so its text does not vary with those two.
        Dim cmdString As String = NotaEntradaDALSQL._atualizarAndamentoNotaDeEntradaSQL(DsChaveNfe, DsProtocoloNfe, DsProtocoloCancelamento, NoStatusNFe)
        Dim cmd As New SqlClient.SqlCommand(cmdString, BDados.Conexao)

        ' An Integer used as a condition is True for any nonzero value. A value of 0 leaves
        ' @CdPessoaUsuaria out.
        If (CdPessoaUsuaria) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' The note number uses the same Integer-as-condition test: 0 leaves @NoNota out.
        If (NoNota) Then
            With cmd
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        ' Nothing compares equal to String.Empty, so both Nothing and "" leave the parameter out.
        ' The builder received the same value when it chose its text.
        If (DsChaveNfe <> String.Empty) Then
            With cmd
                .Parameters.Add("@DsChaveNfe", SqlDbType.VarChar)
                .Parameters("@DsChaveNfe").Value = DsChaveNfe
            End With
        End If

        ' The NF-e protocol follows the same empty test, and so does the cancellation protocol
        ' below.
        If (DsProtocoloNfe <> String.Empty) Then
            With cmd
                .Parameters.Add("@DsProtocoloNfe", SqlDbType.VarChar)
                .Parameters("@DsProtocoloNfe").Value = DsProtocoloNfe
            End With
        End If

        If (DsProtocoloCancelamento <> String.Empty) Then
            With cmd
                .Parameters.Add("@DsProtocoloCancelamento", SqlDbType.VarChar)
                .Parameters("@DsProtocoloCancelamento").Value = DsProtocoloCancelamento
            End With
        End If

        ' The enum is tested through its numeric value, so any member with a nonzero value adds
        ' @NoStatusNFe.
        If (NoStatusNFe) Then
            With cmd
                .Parameters.Add("@NoStatusNFe", SqlDbType.Int)
                .Parameters("@NoStatusNFe").Value = NoStatusNFe
            End With
        End If

        ' DsMotivoRejeicao is always added, unlike the optional values above. SqlClient does not
        ' send a parameter whose Value is Nothing, and the server then reports it as not supplied.
        ' Pass String.Empty when there is no rejection reason.
        With cmd
            .Parameters.Add("@DsMotivoRejeicao", SqlDbType.VarChar)
            .Parameters("@DsMotivoRejeicao").Value = DsMotivoRejeicao
        End With

        Try
            ' The row count is not read, so a key that matches no entry finishes without an
            ' exception.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns an open reader over the rows from _registro88STITNFSQL for one user and date range,
    ''' and the caller must close it. All three parameters are always declared, so the text is fixed
    ''' and can refer to each of them.
    ''' </summary>
    Private Function INotaEntradaDAL_registro88STITNFS(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal DtInicial As Date, ByVal DtFinal As Date) As System.Data.Common.DbDataReader Implements INotaEntradaDAL._registro88STITNFS
        Dim cmdString As String = NotaEntradaDALSQL._registro88STITNFSQL()
        Dim cmd As New SqlClient.SqlCommand(cmdString, BDados.Conexao)

        ' @CdPessoaUsuaria is always added, even when it is 0.
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            ' DtInicial is also sent as Date, so both bounds are whole days. Example: 1 January
            ' 09:30 to 31 January 18:00 is sent as 1 January to 31 January.
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
        End With

        With cmd
            ' SqlDbType.Date sends only the date part, so any time of day in DtFinal is dropped
            ' before the server compares it.
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Dim dr As SqlDataReader
        Try
            ' The reader is returned before any Read call, and closing it does not close the
            ' connection.
            dr = cmd.ExecuteReader()
            Return dr
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns a reader over price data for one entry, and the caller must close it. Each parameter
    ''' is left out when it is 0.
    ''' </summary>
    Private Function INotaEntradaDAL_obterPrecoNota(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal NoEntrada As Integer) As System.Data.Common.DbDataReader Implements INotaEntradaDAL._obterPrecoNota
        ' The builder takes no arguments, so its text cannot drop a condition when a value below
        ' is 0.
        Dim cmdString As String = NotaEntradaDALSQL._obterPrecoNotaSQL()
        Dim cmd As New SqlClient.SqlCommand(cmdString, BDados.Conexao)
        Dim dr As SqlDataReader

        ' Any nonzero user code adds @CdPessoaUsuaria, and 0 leaves it out. The entry number below
        ' follows the same rule.
        If (CdPessoaUsuaria) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (NoEntrada) Then
            With cmd
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters("@NoEntrada").Value = NoEntrada
            End With
        End If
        Try
            ' The reader stays open on the shared connection until the caller closes it.
            dr = cmd.ExecuteReader()
            Return dr
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs _atualizarValorUnitarioFinalSQL for one entry. A parameter left out at 0 must also be
    ''' absent from that SQL.
    ''' </summary>
    Private Sub INotaEntradaDAL_atualizarValorUnitarioFinal(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal NoEntrada As Integer) Implements INotaEntradaDAL._atualizarValorUnitarioFinal

        ' The text is fixed, while the two parameters below are added only when nonzero.
        Dim cmdString As String = NotaEntradaDALSQL._atualizarValorUnitarioFinalSQL()
        Dim cmd As New SqlClient.SqlCommand(cmdString, BDados.Conexao)

        ' A user code or entry number of 0 leaves its parameter out. The fixed text above is then
        ' sent without it.
        If (CdPessoaUsuaria) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (NoEntrada) Then
            With cmd
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters("@NoEntrada").Value = NoEntrada
            End With
        End If
        Try
            ' The row count is not read, so an entry with no matching items finishes without an
            ' exception.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns a reader over the rows from _ItemNotaEntradaKardexDivergenteSQL for one entry. The
    ''' caller owns the reader and must close it. Each of the four filters is omitted when it is 0.
    ''' </summary>
    Private Function INotaEntradaDAL_ItemNotaEntradaKardexDivergente(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdTipoNF As Int32, ByVal NoEntrada As Integer, ByVal CdFornecedor As Integer) As System.Data.Common.DbDataReader Implements INotaEntradaDAL._ItemNotaEntradaKardexDivergente

        ' The text is fixed, and each of the four parameters below depends only on its own value.
        Dim cmdString As String = NotaEntradaDALSQL._ItemNotaEntradaKardexDivergenteSQL()
        Dim cmd As New SqlClient.SqlCommand(cmdString, BDados.Conexao)
        Dim dr As SqlDataReader

        ' Example: CdPessoaUsuaria 1, CdTipoNF 0, NoEntrada 50 and CdFornecedor 0 add only
        ' @CdPessoaUsuaria and @NoEntrada.
        If (CdPessoaUsuaria) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If (CdTipoNF) Then
            With cmd
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If (NoEntrada) Then
            With cmd
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters("@NoEntrada").Value = NoEntrada
            End With
        End If

        If (CdFornecedor) Then
            With cmd
                .Parameters.Add("@CdFornecedor", SqlDbType.Int)
                .Parameters("@CdFornecedor").Value = CdFornecedor
            End With
        End If

        Try
            ' The reader stays open on the caller's connection until the caller closes it.
            dr = cmd.ExecuteReader()
            Return dr
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs the text from _ItemNotaEntradaKardexDivergenteSQL as a non-query, with up to four
    ''' parameters, each left out when it is 0. The Object result is never assigned, so callers
    ''' receive Nothing.
    ''' </summary>
    Private Function INotaEntradaDAL_atualizarIcmsStNoProduto(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdTipoNF As Int32, ByVal NoEntrada As Integer, ByVal CdFornecedor As Integer) As Object Implements INotaEntradaDAL._atualizarIcmsStNoProduto

        Dim cmdString As String = NotaEntradaDALSQL._ItemNotaEntradaKardexDivergenteSQL()
        Dim cmd As New SqlClient.SqlCommand(cmdString, BDados.Conexao)

        If (CdPessoaUsuaria) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If (CdTipoNF) Then
            With cmd
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If (NoEntrada) Then
            With cmd
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters("@NoEntrada").Value = NoEntrada
            End With
        End If

        If (CdFornecedor) Then
            With cmd
                .Parameters.Add("@CdFornecedor", SqlDbType.Int)
                .Parameters("@CdFornecedor").Value = CdFornecedor
            End With
        End If

        Try
            ' The row count from ExecuteNonQuery is discarded.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Creates ledger entries for one entry. _excluirLancamentoContaGerencial removes entries for
    ''' the same CdPessoaUsuaria and NoEntrada.
    ''' </summary>
    Private Sub INotaEntradaDAL_incluirLancamentoContaGerencial(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal NoEntrada As Integer) Implements INotaEntradaDAL._incluirLancamentoContaGerencial
        ' The text is fixed, and each of the two parameters below is added only when it is
        ' nonzero.
        Dim cmdString As String = NotaEntradaDALSQL._incluirLancamentoContaGerencialSQL()
        Dim cmd As New SqlClient.SqlCommand(cmdString, BDados.Conexao)

        If (CdPessoaUsuaria) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If (NoEntrada) Then
            With cmd
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters("@NoEntrada").Value = NoEntrada
            End With
        End If

        Try
            ' The row count is not read, so the number of ledger entries created is not reported.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The scalar is converted to Decimal on return. No row gives 0, but a NULL result, such as an
    ''' aggregate over no matching rows, cannot be converted and throws InvalidCastException.
    ''' </summary>
    Private Function INotaEntradaDAL_somarLancamentoContaGerencial(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal NoEntrada As Integer) As Decimal Implements INotaEntradaDAL._somarLancamentoContaGerencial
        ' The text is fixed, and each parameter below is left out when it is 0.
        Dim cmdString As String = NotaEntradaDALSQL._somarLancamentoContaGerencialSQL()
        Dim cmd As New SqlClient.SqlCommand(cmdString, BDados.Conexao)

        If (CdPessoaUsuaria) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If (NoEntrada) Then
            With cmd
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters("@NoEntrada").Value = NoEntrada
            End With
        End If

        Try
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Removes ledger entries for one entry. Each parameter is left out when it is 0, so the SQL
    ''' text must not require it in that case.
    ''' </summary>
    Private Sub INotaEntradaDAL_excluirLancamentoContaGerencial(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal NoEntrada As Integer) Implements INotaEntradaDAL._excluirLancamentoContaGerencial
        ' The text is fixed, and the two parameters below are added only when they are nonzero.
        Dim cmdString As String = NotaEntradaDALSQL._excluirLancamentoContaGerencialSQL()
        Dim cmd As New SqlClient.SqlCommand(cmdString, BDados.Conexao)

        If (CdPessoaUsuaria) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If (NoEntrada) Then
            With cmd
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters("@NoEntrada").Value = NoEntrada
            End With
        End If

        Try
            ' When no ledger entries exist for the entry, the delete finishes without an
            ' exception.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns a reader of inconsistent output records for one entry. The caller owns the reader
    ''' and must close it before running another command on this connection.
    ''' </summary>
    Private Function INotaEntradaDAL_registroDeSaidaInconsistente(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal NoEntrada As Integer) As System.Data.Common.DbDataReader Implements INotaEntradaDAL._registroDeSaidaInconsistente
        ' The text is fixed, and each of the two parameters is left out at 0.
        Dim cmdString As String = NotaEntradaDALSQL._registroDeSaidaInconsistenteSQL()
        Dim cmd As New SqlClient.SqlCommand(cmdString, BDados.Conexao)
        Dim dr As SqlDataReader

        If (CdPessoaUsuaria) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (NoEntrada) Then
            With cmd
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters("@NoEntrada").Value = NoEntrada
            End With
        End If
        Try
            dr = cmd.ExecuteReader()
            Return dr
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns a Decimal from the scalar for one entry and operation. No row gives 0, and a NULL
    ''' result throws InvalidCastException. Each of the three parameters, CdOperacao included, is
    ''' left out when it is 0.
    ''' </summary>
    Private Function INotaEntradaDAL_obterValorItemPorOperacao(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal NoEntrada As Integer, ByVal CdOperacao As Integer) As Decimal Implements INotaEntradaDAL._obterValorItemPorOperacao
        Dim cmdString As String = NotaEntradaDALSQL._obterValorItemPorOperacaoSQL()
        Dim cmd As New SqlClient.SqlCommand(cmdString, BDados.Conexao)

        If (CdPessoaUsuaria) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If (NoEntrada) Then
            With cmd
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters("@NoEntrada").Value = NoEntrada
            End With
        End If

        ' An operation code of 0 cannot be queried, because it is treated as no parameter.
        If (CdOperacao) Then
            With cmd
                .Parameters.Add("@CdOperacao", SqlDbType.Int)
                .Parameters("@CdOperacao").Value = CdOperacao
            End With
        End If

        Try
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Payable total for the four-column key, returned as Decimal. A NULL result throws on
    ''' conversion, and any key part at 0 is left out.
    ''' </summary>
    Private Function INotaEntradaDAL_valorTotalContasAPagar(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdFornecedor As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As Decimal Implements INotaEntradaDAL._valorTotalContasAPagar
        ' The text is fixed, with up to four optional key parts below.
        Dim cmdString As String = NotaEntradaDALSQL._valorTotalContasAPagarSQL()
        Dim cmd As New SqlClient.SqlCommand(cmdString, BDados.Conexao)

        If (CdPessoaUsuaria) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' Example: CdPessoaUsuaria 1, CdFornecedor 9, CdTipoNF 1 and NoNota 500 add all four
        ' parameters. Setting NoNota to 0 would leave @NoNota out.
        If (CdFornecedor) Then
            With cmd
                .Parameters.Add("@CdFornecedor", SqlDbType.Int)
                .Parameters("@CdFornecedor").Value = CdFornecedor
            End With
        End If

        If (CdTipoNF) Then
            With cmd
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If (NoNota) Then
            With cmd
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If
        Try
            ' The scalar is converted to Decimal on return, and no row gives 0.
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Payable total for one expense, returned as Decimal. A NULL result cannot be converted and
    ''' throws.
    ''' </summary>
    Private Function INotaEntradaDAL_valorTotalContasAPagarDeDespesa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal NoDespesa As Integer) As Decimal Implements INotaEntradaDAL._valorTotalContasAPagarDeDespesa
        ' The text is fixed, and each of the two parameters is left out at 0.
        Dim cmdString As String = NotaEntradaDALSQL._valorTotalContasAPagarDeDespesaSQL()
        Dim cmd As New SqlClient.SqlCommand(cmdString, BDados.Conexao)

        If (CdPessoaUsuaria) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (NoDespesa) Then
            With cmd
                .Parameters.Add("@NoDespesa", SqlDbType.Int)
                .Parameters("@NoDespesa").Value = NoDespesa
            End With
        End If

        Try
            ' No row gives 0 on the conversion to Decimal.
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Total of the expense paid through the general cash account, returned as Decimal. A NULL
    ''' result throws on conversion.
    ''' </summary>
    Private Function INotaEntradaDAL_valorTotalDeDespesaPagaPeloCaixaGeral(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal NoDespesa As Integer) As Decimal Implements INotaEntradaDAL._valorTotalDeDespesaPagaPeloCaixaGeral
        ' The text is fixed, and each of the two parameters is left out at 0.
        Dim cmdString As String = NotaEntradaDALSQL._valorTotalDeDespesaPagaPeloCaixaGeralSQL()
        Dim cmd As New SqlClient.SqlCommand(cmdString, BDados.Conexao)

        If (CdPessoaUsuaria) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (NoDespesa) Then
            With cmd
                .Parameters.Add("@NoDespesa", SqlDbType.Int)
                .Parameters("@NoDespesa").Value = NoDespesa
            End With
        End If
        Try
            ' No row gives 0, while a NULL result cannot become Decimal.
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The scalar is converted to Integer, and an empty result gives 0.
    ''' </summary>
    Private Function INotaEntradaDAL_CFOPsItens(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal NoEntrada As Integer) As Integer Implements INotaEntradaDAL._CFOPsItens
        ' The text is fixed, and each of the two parameters is left out at 0.
        Dim cmdString As String = NotaEntradaDALSQL._CFOPsItensSQL()
        Dim cmd As New SqlClient.SqlCommand(cmdString, BDados.Conexao)

        If (CdPessoaUsuaria) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (NoEntrada) Then
            With cmd
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters("@NoEntrada").Value = NoEntrada
            End With
        End If

        Try
            ' A NULL result cannot become Integer and throws InvalidCastException.
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns a reader for the closing check of fuel entries. The caller owns the reader and must
    ''' close it. DtFechamento is sent as Date, so its time of day is dropped.
    ''' </summary>
    Private Function INotaEntradaDAL_todasEntradasDeCombustivelForamConcluidas(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal DtFechamento As Date) As System.Data.Common.DbDataReader Implements INotaEntradaDAL._todasEntradasDeCombustivelForamConcluidas

        ' The text is fixed, while the user parameter and the closing date are each added only
        ' when set.
        Dim cmdString As String = NotaEntradaDALSQL._todasEntradasDeCombustivelForamConcluidasSQL()
        Dim cmd As New SqlClient.SqlCommand(cmdString, BDados.Conexao)

        If (CdPessoaUsuaria) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' Comparing with Nothing tests for the default DateTime. Only then is @DtFechamento left
        ' out.
        If (DtFechamento <> Nothing) Then
            With cmd
                .Parameters.Add("@DtFechamento", SqlDbType.Date)
                .Parameters("@DtFechamento").Value = DtFechamento
            End With
        End If

        Dim dr As SqlDataReader
        Try
            ' The reader stays open on the caller's connection until the caller closes it.
            dr = cmd.ExecuteReader()
            Return dr
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try


    End Function


#End Region


#End Region

End Class
