' Moves records keyed by a user code, a movement date and a printer number between a ReducaoZBO
' object and SQL Server, and runs the checksum statements for them. Each write takes two steps.
' First a builder creates a SqlCommand whose parameters have types but no values. Then the calling
' method copies each property into the parameter of the same name, sending NULL for unset values.
' The key lookups build their text and their parameters from the same three arguments, adding a
' parameter only for a key not at its default. Every method that runs a command rethrows a
' SqlException as ExecuteSqlException.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' SQL Server implementation of IReducaoZDAL. Every member is Private, so callers reach this class
''' only through the interface. SQL text comes from ReducaoZDALSQL; this class binds parameters and
''' runs the commands on BDados.Conexao, which must already be open or SqlClient throws
''' InvalidOperationException. No command here is given a Transaction, and SqlClient refuses to run
''' a command without one on a connection that has an open local SqlTransaction. ByRef parameters
''' are never assigned in this class, so callers' variables come back unchanged.
''' </summary>
Public Class ReducaoZDALSqlServer
    Implements IReducaoZDAL

    ''' <summary>
    ''' Runs the select built by _consultarSQLSelect and returns an open reader, with each argument
    ''' left at its default omitted from the filter. The caller owns the reader and must close it.
    ''' Until it is closed, the connection cannot run another command unless MARS is enabled.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, _
                               Optional ByVal CdPessoaUsuaria As Integer = Nothing, _
                               Optional ByVal DtMovimento As DateTime = Nothing, _
                               Optional ByVal NoImpressora As Byte = Nothing _
                               ) As System.Data.Common.DbDataReader Implements IReducaoZDAL._consultar
        Dim strSQL As String
        ' Declared as SqlCommand rather than DbCommand because Parameters.Add with a SqlDbType
        ' argument exists only on SqlParameterCollection. The write methods further down hold
        ' their commands as DbCommand and leave the typed declarations to the builder helpers,
        ' which create SqlCommand objects.
        Dim cmdSelect As SqlCommand
        ' Held as SqlDataReader but returned through the DbDataReader signature, so callers see
        ' the provider-neutral base class and must cast to reach SqlClient-only getters such as
        ' GetSqlDecimal.
        Dim drsRetorno As SqlDataReader

        ' The builder receives the arguments exactly as the If tests below see them, so the
        ' conditions it writes and the parameters added here come from the same inputs. For
        ' example, CdPessoaUsuaria = 12 with the date and printer left out makes only the first If
        ' add a parameter, and the text must then refer to @CdPessoaUsuaria alone.
        strSQL = ReducaoZDALSQL._consultarSQLSelect(CdPessoaUsuaria, DtMovimento, NoImpressora)

        ' Only Conexao is read from BDados, here and in every other method of the class, and this
        ' code neither opens nor closes the connection. A BDados of Nothing raises
        ' NullReferenceException at this line. That happens before the Try, so the exception is
        ' not wrapped in ExecuteSqlException.
        cmdSelect = New SqlCommand(strSQL, BDados.Conexao)
        ' Nothing for a value type is its default, so this test means "not 0": a CdPessoaUsuaria
        ' of 0 adds no parameter and so no filter. The SQL text is built from the same three
        ' arguments. If that text names @CdPessoaUsuaria while the parameter is absent, SQL Server
        ' rejects the batch for an undeclared variable, so both sides must apply the same test.
        If CdPessoaUsuaria <> Nothing Then
            With cmdSelect
                ' SqlDbType.Int fixes the server type instead of leaving SqlClient to infer it
                ' from the boxed value, so the parameter is declared as int on every call,
                ' whatever numeric value the caller passes.
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                ' The value is set by looking the parameter up again by name. The string here and
                ' the one in Add must be identical, since a mismatch makes Item throw before the
                ' command ever runs.
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' Nothing for a DateTime is DateTime.MinValue, which is below the lowest value SQL
        ' Server's datetime type holds; only other dates become a filter. datetime keeps time to
        ' about 1/300 of a second, so a DtMovimento carrying a finer time part is rounded when
        ' sent.
        If Not DtMovimento = Nothing Then
            With cmdSelect
                ' The server type is datetime, not datetime2, which is why the MinValue test above
                ' is needed: datetime2 can carry MinValue, datetime cannot.
                .Parameters.Add("@DtMovimento", SqlDbType.DateTime)
                .Parameters.Item("@DtMovimento").Value = DtMovimento
            End With
        End If
        ' NoImpressora is a Byte, so it ranges from 0 to 255 and 0 means no printer filter. It is
        ' sent as Int, which holds every Byte value unchanged.
        If Not NoImpressora = Nothing Then
            With cmdSelect
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters.Item("@NoImpressora").Value = NoImpressora
            End With
        End If

        ' Only ExecuteReader sits inside the Try. The builder call and the parameter setup run
        ' before it, so a failure there reaches the caller as whatever exception was raised, never
        ' as ExecuteSqlException.
        Try
            ' ExecuteReader is called without CommandBehavior.CloseConnection, so closing the
            ' reader leaves BDados.Conexao open for the caller.
            drsRetorno = cmdSelect.ExecuteReader()

            ' The reader comes back open and positioned before the first row. A filter that
            ' matches nothing still returns a reader, whose first Read returns False, so Nothing
            ' is never returned from this point.
            Return drsRetorno

        Catch ex As SqlException
            ' The SqlException is wrapped in ExecuteSqlException with text from MergeSqlEParametro
            ' over the failing command, and the original is kept as the inner exception. Any other
            ' exception type is rethrown as it is.
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdSelect, ex), ex)
        Catch ex As Exception
            ' Failures other than SqlException arrive here. Examples are InvalidOperationException
            ' when Conexao is closed or still busy with another open reader, and SqlTypeException
            ' for a non-default date that is still outside the datetime range.
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Same parameter rules as _consultar, but the text comes from _obterSQLSelect. A key of 0 or
    ''' DateTime.MinValue adds no parameter. Returns an open reader that the caller must close
    ''' before reusing the connection.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, _
                           ByRef CdPessoaUsuaria As Integer, _
                           ByRef DtMovimento As DateTime, _
                           ByRef NoImpressora As Byte _
                            ) As System.Data.Common.DbDataReader Implements IReducaoZDAL._obter
        Dim strSQL As String
        Dim cmdSelect As SqlCommand
        Dim drsRetorno As SqlDataReader

        ' Unlike _consultar, the three arguments are ByRef and required, so every caller supplies
        ' all of them. Passing 0, DateTime.MinValue or printer 0 still leaves that key out of the
        ' parameter set, exactly as omitting it does in _consultar.
        strSQL = ReducaoZDALSQL._obterSQLSelect(CdPessoaUsuaria, DtMovimento, NoImpressora)

        ' A new command is built against Conexao on each call and nothing is cached between calls,
        ' so the builder's text may differ from one call to the next with the keys supplied.
        cmdSelect = New SqlCommand(strSQL, BDados.Conexao)
        ' Parameter names here have no underscore (@CdPessoaUsuaria), unlike @Cd_PessoaUsuaria in
        ' the insert, update, delete and checksum commands. Each name must match the text its own
        ' SQL builder produces.
        If CdPessoaUsuaria <> Nothing Then
            With cmdSelect
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' Only exactly DateTime.MinValue counts as absent. MinValue plus one tick passes this test
        ' and becomes a parameter, but it is still below the datetime range. The command then
        ' fails when it runs with SqlTypeException, which the SqlException branch does not catch.
        If Not DtMovimento = Nothing Then
            With cmdSelect
                .Parameters.Add("@DtMovimento", SqlDbType.DateTime)
                .Parameters.Item("@DtMovimento").Value = DtMovimento
            End With
        End If
        If Not NoImpressora = Nothing Then
            With cmdSelect
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters.Item("@NoImpressora").Value = NoImpressora
            End With
        End If

        Try
            ' ExecuteReader runs with the default behavior, so the reader may hold several rows.
            ' Nothing here checks that the keys matched exactly one record; the caller decides how
            ' many rows to read.
            drsRetorno = cmdSelect.ExecuteReader()

            Return drsRetorno

        Catch ex As SqlException
            ' MergeSqlEParametro receives cmdSelect holding only the parameters added above, that
            ' is, those for the keys that were not at their defaults.
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdSelect, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Inserts one record from ReducaoZBO using the fixed parameter list of
    ''' _consultarComandoIncluir. Every parameter is fetched by name, and SqlParameterCollection
    ''' throws IndexOutOfRangeException for a name that was never added, so a column added or
    ''' renamed must change in both places. NoCheckSum is copied from the BO as it is; nothing here
    ''' computes it.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, _
                        ByRef ReducaoZBO As ReducaoZBO _
                        ) Implements IReducaoZDAL._incluir
        ' Typed as the base DbCommand, so each Parameters.Item lookup below goes through
        ' DbParameterCollection's name indexer and returns a DbParameter. The object is still the
        ' SqlCommand made by _consultarComandoIncluir, so the SqlDbType and size set there apply.
        Dim cmdInsert As System.Data.Common.DbCommand

        ' A new command is built on every call, so no value can carry over from an earlier insert.
        ' Every one of the 112 names declared by the builder is assigned below, either with the
        ' ReducaoZBO value or with DBNull.
        cmdInsert = _consultarComandoIncluir(BDados.Conexao)

        ' Assignments are by name, so their order here need not follow the builder's declaration
        ' order; SQL Server binds named parameters wherever they appear in the text. If ReducaoZBO
        ' is Nothing, the first property read raises NullReferenceException before the Try, and it
        ' is not wrapped.
        With ReducaoZBO
            ' IsDBNull is True only for DBNull.Value, so a property becomes NULL only when the BO
            ' holds DBNull. Any other value, including 0 or False, is sent as it is.
            If Not IsDBNull(.AlT01) Then
                cmdInsert.Parameters.Item("@Al_T01").Value = .AlT01
            Else
                cmdInsert.Parameters.Item("@Al_T01").Value = DBNull.Value
            End If
            ' IsDBNull returns False for Nothing. If a property of this kind ever holds Nothing,
            ' the If branch assigns Nothing as Value, and SqlClient treats that parameter as not
            ' supplied. SQL Server then rejects the statement, and the error reaches the caller as
            ' ExecuteSqlException.
            If Not IsDBNull(.AlT02) Then
                cmdInsert.Parameters.Item("@Al_T02").Value = .AlT02
            Else
                cmdInsert.Parameters.Item("@Al_T02").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT03) Then
                cmdInsert.Parameters.Item("@Al_T03").Value = .AlT03
            Else
                cmdInsert.Parameters.Item("@Al_T03").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT04) Then
                cmdInsert.Parameters.Item("@Al_T04").Value = .AlT04
            Else
                cmdInsert.Parameters.Item("@Al_T04").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT05) Then
                ' The property value is stored as an Object and converted only when
                ' ExecuteNonQuery runs. A value that cannot become Decimal, such as non-numeric
                ' text, fails there with a conversion error that is not a SqlException, so it
                ' leaves through the general catch.
                cmdInsert.Parameters.Item("@Al_T05").Value = .AlT05
            Else
                cmdInsert.Parameters.Item("@Al_T05").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT06) Then
                cmdInsert.Parameters.Item("@Al_T06").Value = .AlT06
            Else
                cmdInsert.Parameters.Item("@Al_T06").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT07) Then
                cmdInsert.Parameters.Item("@Al_T07").Value = .AlT07
            Else
                cmdInsert.Parameters.Item("@Al_T07").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT08) Then
                cmdInsert.Parameters.Item("@Al_T08").Value = .AlT08
            Else
                cmdInsert.Parameters.Item("@Al_T08").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT09) Then
                cmdInsert.Parameters.Item("@Al_T09").Value = .AlT09
            Else
                cmdInsert.Parameters.Item("@Al_T09").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT10) Then
                cmdInsert.Parameters.Item("@Al_T10").Value = .AlT10
            Else
                cmdInsert.Parameters.Item("@Al_T10").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT11) Then
                cmdInsert.Parameters.Item("@Al_T11").Value = .AlT11
            Else
                cmdInsert.Parameters.Item("@Al_T11").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT12) Then
                cmdInsert.Parameters.Item("@Al_T12").Value = .AlT12
            Else
                cmdInsert.Parameters.Item("@Al_T12").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT13) Then
                cmdInsert.Parameters.Item("@Al_T13").Value = .AlT13
            Else
                cmdInsert.Parameters.Item("@Al_T13").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT14) Then
                cmdInsert.Parameters.Item("@Al_T14").Value = .AlT14
            Else
                cmdInsert.Parameters.Item("@Al_T14").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT15) Then
                cmdInsert.Parameters.Item("@Al_T15").Value = .AlT15
            Else
                cmdInsert.Parameters.Item("@Al_T15").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT16) Then
                cmdInsert.Parameters.Item("@Al_T16").Value = .AlT16
            Else
                cmdInsert.Parameters.Item("@Al_T16").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT17) Then
                cmdInsert.Parameters.Item("@Al_T17").Value = .AlT17
            Else
                cmdInsert.Parameters.Item("@Al_T17").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT18) Then
                cmdInsert.Parameters.Item("@Al_T18").Value = .AlT18
            Else
                cmdInsert.Parameters.Item("@Al_T18").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT19) Then
                cmdInsert.Parameters.Item("@Al_T19").Value = .AlT19
            Else
                cmdInsert.Parameters.Item("@Al_T19").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT20) Then
                cmdInsert.Parameters.Item("@Al_T20").Value = .AlT20
            Else
                cmdInsert.Parameters.Item("@Al_T20").Value = DBNull.Value
            End If
            ' String properties use Is Nothing: a Nothing string is stored as NULL, while an empty
            ' string is stored as an empty string.
            If Not .CdIEstadualEmpresaUsuariaECF Is Nothing Then
                ' VarChar sends non-Unicode text, so a character that has no equivalent in the
                ' code page used for the parameter may be replaced on the way to the column.
                cmdInsert.Parameters.Item("@Cd_IEstadualEmpresaUsuariaECF").Value = .CdIEstadualEmpresaUsuariaECF
            Else
                cmdInsert.Parameters.Item("@Cd_IEstadualEmpresaUsuariaECF").Value = DBNull.Value
            End If
            ' CdPessoaUsuaria and NoImpressora are compared with Nothing, which for a number means
            ' 0, so a value of 0 is stored as NULL rather than 0. For example, NoImpressora = 0
            ' inserts NULL into No_Impressora, while NoImpressora = 1 inserts 1.
            If Not .CdPessoaUsuaria = Nothing Then
                ' Any Integer other than 0 is sent unchanged, negatives included, because the Int
                ' parameter spans the whole Integer range. For example, -5 is stored as -5 while 0
                ' becomes NULL.
                cmdInsert.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmdInsert.Parameters.Item("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            If Not .DsContadorEspecificoOperacoesNaoFiscais Is Nothing Then
                cmdInsert.Parameters.Item("@Ds_ContadorEspecificoOperacoesNaoFiscais").Value = .DsContadorEspecificoOperacoesNaoFiscais
            Else
                cmdInsert.Parameters.Item("@Ds_ContadorEspecificoOperacoesNaoFiscais").Value = DBNull.Value
            End If
            If Not .DsContadorEspecificoRelatoriosGerenciais Is Nothing Then
                cmdInsert.Parameters.Item("@Ds_ContadorEspecificoRelatoriosGerenciais").Value = .DsContadorEspecificoRelatoriosGerenciais
            Else
                cmdInsert.Parameters.Item("@Ds_ContadorEspecificoRelatoriosGerenciais").Value = DBNull.Value
            End If
            ' The builder declares this as VarChar of 5, the shortest string cap in the command,
            ' so a 6-character value arrives as its first 5 characters.
            If Not .DsLetraIndicativaMemoriaAdicional Is Nothing Then
                cmdInsert.Parameters.Item("@Ds_LetraIndicativaMemoriaAdicional").Value = .DsLetraIndicativaMemoriaAdicional
            Else
                cmdInsert.Parameters.Item("@Ds_LetraIndicativaMemoriaAdicional").Value = DBNull.Value
            End If
            If Not .DsMarcaECF Is Nothing Then
                cmdInsert.Parameters.Item("@Ds_MarcaECF").Value = .DsMarcaECF
            Else
                cmdInsert.Parameters.Item("@Ds_MarcaECF").Value = DBNull.Value
            End If
            If Not .DsModeloECF Is Nothing Then
                cmdInsert.Parameters.Item("@Ds_ModeloECF").Value = .DsModeloECF
            Else
                cmdInsert.Parameters.Item("@Ds_ModeloECF").Value = DBNull.Value
            End If
            If Not .DsTipoECF Is Nothing Then
                cmdInsert.Parameters.Item("@Ds_TipoECF").Value = .DsTipoECF
            Else
                cmdInsert.Parameters.Item("@Ds_TipoECF").Value = DBNull.Value
            End If
            If Not .DsTotalizadoresParciaisNaoSujeitosAoICMS Is Nothing Then
                cmdInsert.Parameters.Item("@Ds_TotalizadoresParciaisNaoSujeitosAoICMS").Value = .DsTotalizadoresParciaisNaoSujeitosAoICMS
            Else
                cmdInsert.Parameters.Item("@Ds_TotalizadoresParciaisNaoSujeitosAoICMS").Value = DBNull.Value
            End If
            If Not .DsVersaoSoftwareBasicoECF Is Nothing Then
                cmdInsert.Parameters.Item("@Ds_VersaoSoftwareBasicoECF").Value = .DsVersaoSoftwareBasicoECF
            Else
                cmdInsert.Parameters.Item("@Ds_VersaoSoftwareBasicoECF").Value = DBNull.Value
            End If
            ' An unset date is DateTime.MinValue, which lies below the datetime range and would
            ' fail the insert. Mapping it to NULL lets records without this date be written.
            If Not .DtEmissaoReducaoZ = Nothing Then
                ' Only exactly DateTime.MinValue is mapped to NULL. A date one day after MinValue
                ' passes the test but is still below the datetime range. ExecuteNonQuery then
                ' fails with SqlTypeException, which is not wrapped in ExecuteSqlException.
                cmdInsert.Parameters.Item("@Dt_EmissaoReducaoZ").Value = .DtEmissaoReducaoZ
            Else
                cmdInsert.Parameters.Item("@Dt_EmissaoReducaoZ").Value = DBNull.Value
            End If
            ' Each date property is tested on its own, so a record can be written with an emission
            ' date and no installation date, or the other way round.
            If Not .DtInstalacaoSoftwareECF = Nothing Then
                cmdInsert.Parameters.Item("@Dt_InstalacaoSoftwareECF").Value = .DtInstalacaoSoftwareECF
            Else
                cmdInsert.Parameters.Item("@Dt_InstalacaoSoftwareECF").Value = DBNull.Value
            End If
            If Not .DtMovimento = Nothing Then
                ' The movement date is sent with whatever time of day it carries, rounded only by
                ' the datetime type; nothing in this class strips it to the date. Key arguments
                ' later passed to _excluir and the lookups are likewise sent with their own time
                ' parts.
                cmdInsert.Parameters.Item("@Dt_Movimento").Value = .DtMovimento
            Else
                cmdInsert.Parameters.Item("@Dt_Movimento").Value = DBNull.Value
            End If
            If Not IsDBNull(.IcPermiteDescontoISS) Then
                ' Bit parameters take Boolean values as 1 and 0. A value that cannot be converted
                ' to Boolean fails at execution with a conversion error rather than a
                ' SqlException.
                cmdInsert.Parameters.Item("@Ic_PermiteDescontoISS").Value = .IcPermiteDescontoISS
            Else
                cmdInsert.Parameters.Item("@Ic_PermiteDescontoISS").Value = DBNull.Value
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmdInsert.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmdInsert.Parameters.Item("@Ic_Sincronizado").Value = DBNull.Value
            End If
            ' The checksum column is filled straight from the BO value.
            If Not IsDBNull(.NoCheckSum) Then
                cmdInsert.Parameters.Item("@No_Checksum").Value = .NoCheckSum
            Else
                cmdInsert.Parameters.Item("@No_Checksum").Value = DBNull.Value
            End If
            ' Kept as a string, so leading zeros in the number survive; the builder caps it at 20
            ' characters.
            If Not .NoCnpjEmpresaUsuariaECF Is Nothing Then
                cmdInsert.Parameters.Item("@No_CnpjEmpresaUsuariaECF").Value = .NoCnpjEmpresaUsuariaECF
            Else
                cmdInsert.Parameters.Item("@No_CnpjEmpresaUsuariaECF").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoContadorComprovantesDebitoOuCredito) Then
                ' Counters go to Int parameters, so each value must fit in 32 bits when converted.
                ' 2147483647 is the largest that can be sent, while a Long of 3000000000 fails at
                ' execution with a conversion error that bypasses the SqlException branch.
                cmdInsert.Parameters.Item("@No_ContadorComprovantesDebitoOuCredito").Value = .NoContadorComprovantesDebitoOuCredito
            Else
                cmdInsert.Parameters.Item("@No_ContadorComprovantesDebitoOuCredito").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoContadorComprovantesDebitoOuCreditoCancelados) Then
                cmdInsert.Parameters.Item("@No_ContadorComprovantesDebitoOuCreditoCancelados").Value = .NoContadorComprovantesDebitoOuCreditoCancelados
            Else
                cmdInsert.Parameters.Item("@No_ContadorComprovantesDebitoOuCreditoCancelados").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoContadorComprovantesDeDebitoOuCreditoNaoEmitidos) Then
                cmdInsert.Parameters.Item("@No_ContadorComprovantesDeDebitoOuCreditoNaoEmitidos").Value = .NoContadorComprovantesDeDebitoOuCreditoNaoEmitidos
            Else
                cmdInsert.Parameters.Item("@No_ContadorComprovantesDeDebitoOuCreditoNaoEmitidos").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoContadorCupomFiscal) Then
                cmdInsert.Parameters.Item("@No_ContadorCupomFiscal").Value = .NoContadorCupomFiscal
            Else
                cmdInsert.Parameters.Item("@No_ContadorCupomFiscal").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoContadorCupomFiscalCancelado) Then
                cmdInsert.Parameters.Item("@No_ContadorCupomFiscalCancelado").Value = .NoContadorCupomFiscalCancelado
            Else
                cmdInsert.Parameters.Item("@No_ContadorCupomFiscalCancelado").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoContadorFitaDetalheEmitida) Then
                cmdInsert.Parameters.Item("@No_ContadorFitaDetalheEmitida").Value = .NoContadorFitaDetalheEmitida
            Else
                cmdInsert.Parameters.Item("@No_ContadorFitaDetalheEmitida").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoContadorGeralOperacoesNaoFiscais) Then
                cmdInsert.Parameters.Item("@No_ContadorGeralOperacoesNaoFiscais").Value = .NoContadorGeralOperacoesNaoFiscais
            Else
                cmdInsert.Parameters.Item("@No_ContadorGeralOperacoesNaoFiscais").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoContadorGeralRelatorioGerencial) Then
                cmdInsert.Parameters.Item("@No_ContadorGeralRelatorioGerencial").Value = .NoContadorGeralRelatorioGerencial
            Else
                cmdInsert.Parameters.Item("@No_ContadorGeralRelatorioGerencial").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoContadorOperacaoNaoFiscalCancelada) Then
                cmdInsert.Parameters.Item("@No_ContadorOperacaoNaoFiscalCancelada").Value = .NoContadorOperacaoNaoFiscalCancelada
            Else
                cmdInsert.Parameters.Item("@No_ContadorOperacaoNaoFiscalCancelada").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoContadorReducaoZ) Then
                cmdInsert.Parameters.Item("@No_ContadorReducaoZ").Value = .NoContadorReducaoZ
            Else
                cmdInsert.Parameters.Item("@No_ContadorReducaoZ").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoContadorReinicioDeOperacao) Then
                cmdInsert.Parameters.Item("@No_ContadorReinicioDeOperacao").Value = .NoContadorReinicioDeOperacao
            Else
                cmdInsert.Parameters.Item("@No_ContadorReinicioDeOperacao").Value = DBNull.Value
            End If
            ' Printer 0 becomes NULL, consistent with the lookups treating 0 as no printer.
            If Not .NoImpressora = Nothing Then
                cmdInsert.Parameters.Item("@No_Impressora").Value = .NoImpressora
            Else
                cmdInsert.Parameters.Item("@No_Impressora").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoModoEmissaoReducaoZ) Then
                cmdInsert.Parameters.Item("@No_ModoEmissaoReducaoZ").Value = .NoModoEmissaoReducaoZ
            Else
                cmdInsert.Parameters.Item("@No_ModoEmissaoReducaoZ").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoOrdemUsuario) Then
                cmdInsert.Parameters.Item("@No_OrdemUsuario").Value = .NoOrdemUsuario
            Else
                cmdInsert.Parameters.Item("@No_OrdemUsuario").Value = DBNull.Value
            End If
            If Not .NoSerie Is Nothing Then
                cmdInsert.Parameters.Item("@No_Serie").Value = .NoSerie
            Else
                cmdInsert.Parameters.Item("@No_Serie").Value = DBNull.Value
            End If
            If Not IsDBNull(.QtContOperacoes) Then
                cmdInsert.Parameters.Item("@Qt_ContOperacoes").Value = .QtContOperacoes
            Else
                cmdInsert.Parameters.Item("@Qt_ContOperacoes").Value = DBNull.Value
            End If
            If Not IsDBNull(.QtContReducoes) Then
                cmdInsert.Parameters.Item("@Qt_ContReducoes").Value = .QtContReducoes
            Else
                cmdInsert.Parameters.Item("@Qt_ContReducoes").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT01) Then
                cmdInsert.Parameters.Item("@Tp_T01").Value = .TpT01
            Else
                cmdInsert.Parameters.Item("@Tp_T01").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT02) Then
                cmdInsert.Parameters.Item("@Tp_T02").Value = .TpT02
            Else
                cmdInsert.Parameters.Item("@Tp_T02").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT03) Then
                cmdInsert.Parameters.Item("@Tp_T03").Value = .TpT03
            Else
                cmdInsert.Parameters.Item("@Tp_T03").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT04) Then
                cmdInsert.Parameters.Item("@Tp_T04").Value = .TpT04
            Else
                cmdInsert.Parameters.Item("@Tp_T04").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT05) Then
                cmdInsert.Parameters.Item("@Tp_T05").Value = .TpT05
            Else
                cmdInsert.Parameters.Item("@Tp_T05").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT06) Then
                cmdInsert.Parameters.Item("@Tp_T06").Value = .TpT06
            Else
                cmdInsert.Parameters.Item("@Tp_T06").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT07) Then
                cmdInsert.Parameters.Item("@Tp_T07").Value = .TpT07
            Else
                cmdInsert.Parameters.Item("@Tp_T07").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT08) Then
                cmdInsert.Parameters.Item("@Tp_T08").Value = .TpT08
            Else
                cmdInsert.Parameters.Item("@Tp_T08").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT09) Then
                cmdInsert.Parameters.Item("@Tp_T09").Value = .TpT09
            Else
                cmdInsert.Parameters.Item("@Tp_T09").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT10) Then
                cmdInsert.Parameters.Item("@Tp_T10").Value = .TpT10
            Else
                cmdInsert.Parameters.Item("@Tp_T10").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT11) Then
                cmdInsert.Parameters.Item("@Tp_T11").Value = .TpT11
            Else
                cmdInsert.Parameters.Item("@Tp_T11").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT12) Then
                cmdInsert.Parameters.Item("@Tp_T12").Value = .TpT12
            Else
                cmdInsert.Parameters.Item("@Tp_T12").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT13) Then
                cmdInsert.Parameters.Item("@Tp_T13").Value = .TpT13
            Else
                cmdInsert.Parameters.Item("@Tp_T13").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT14) Then
                cmdInsert.Parameters.Item("@Tp_T14").Value = .TpT14
            Else
                cmdInsert.Parameters.Item("@Tp_T14").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT15) Then
                cmdInsert.Parameters.Item("@Tp_T15").Value = .TpT15
            Else
                cmdInsert.Parameters.Item("@Tp_T15").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT16) Then
                cmdInsert.Parameters.Item("@Tp_T16").Value = .TpT16
            Else
                cmdInsert.Parameters.Item("@Tp_T16").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT17) Then
                cmdInsert.Parameters.Item("@Tp_T17").Value = .TpT17
            Else
                cmdInsert.Parameters.Item("@Tp_T17").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT18) Then
                cmdInsert.Parameters.Item("@Tp_T18").Value = .TpT18
            Else
                cmdInsert.Parameters.Item("@Tp_T18").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT19) Then
                cmdInsert.Parameters.Item("@Tp_T19").Value = .TpT19
            Else
                cmdInsert.Parameters.Item("@Tp_T19").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT20) Then
                cmdInsert.Parameters.Item("@Tp_T20").Value = .TpT20
            Else
                cmdInsert.Parameters.Item("@Tp_T20").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlAcrescimosICMS) Then
                cmdInsert.Parameters.Item("@Vl_AcrescimosICMS").Value = .VlAcrescimosICMS
            Else
                cmdInsert.Parameters.Item("@Vl_AcrescimosICMS").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlAcrescimosISS) Then
                cmdInsert.Parameters.Item("@Vl_AcrescimosISS").Value = .VlAcrescimosISS
            Else
                cmdInsert.Parameters.Item("@Vl_AcrescimosISS").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlCancelamentosICMS) Then
                cmdInsert.Parameters.Item("@Vl_CancelamentosICMS").Value = .VlCancelamentosICMS
            Else
                cmdInsert.Parameters.Item("@Vl_CancelamentosICMS").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlCancelamentosISS) Then
                cmdInsert.Parameters.Item("@Vl_CancelamentosISS").Value = .VlCancelamentosISS
            Else
                cmdInsert.Parameters.Item("@Vl_CancelamentosISS").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlDescontosICMS) Then
                cmdInsert.Parameters.Item("@Vl_DescontosICMS").Value = .VlDescontosICMS
            Else
                cmdInsert.Parameters.Item("@Vl_DescontosICMS").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlDescontosISS) Then
                cmdInsert.Parameters.Item("@Vl_DescontosISS").Value = .VlDescontosISS
            Else
                cmdInsert.Parameters.Item("@Vl_DescontosISS").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlGTotalFinal) Then
                cmdInsert.Parameters.Item("@Vl_GTotalFinal").Value = .VlGTotalFinal
            Else
                cmdInsert.Parameters.Item("@Vl_GTotalFinal").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlIsentasICMS) Then
                cmdInsert.Parameters.Item("@Vl_IsentasICMS").Value = .VlIsentasICMS
            Else
                cmdInsert.Parameters.Item("@Vl_IsentasICMS").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlIsentasISS) Then
                cmdInsert.Parameters.Item("@Vl_IsentasISS").Value = .VlIsentasISS
            Else
                cmdInsert.Parameters.Item("@Vl_IsentasISS").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlNaoIncidenciaICMS) Then
                cmdInsert.Parameters.Item("@Vl_NaoIncidenciaICMS").Value = .VlNaoIncidenciaICMS
            Else
                cmdInsert.Parameters.Item("@Vl_NaoIncidenciaICMS").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlNaoIncidenciaISS) Then
                cmdInsert.Parameters.Item("@Vl_NaoIncidenciaISS").Value = .VlNaoIncidenciaISS
            Else
                cmdInsert.Parameters.Item("@Vl_NaoIncidenciaISS").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlSubTribICMS) Then
                cmdInsert.Parameters.Item("@Vl_SubTribICMS").Value = .VlSubTribICMS
            Else
                cmdInsert.Parameters.Item("@Vl_SubTribICMS").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlSubTribISS) Then
                cmdInsert.Parameters.Item("@Vl_SubTribISS").Value = .VlSubTribISS
            Else
                cmdInsert.Parameters.Item("@Vl_SubTribISS").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT01) Then
                cmdInsert.Parameters.Item("@Vl_T01").Value = .VlT01
            Else
                cmdInsert.Parameters.Item("@Vl_T01").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT02) Then
                cmdInsert.Parameters.Item("@Vl_T02").Value = .VlT02
            Else
                cmdInsert.Parameters.Item("@Vl_T02").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT03) Then
                cmdInsert.Parameters.Item("@Vl_T03").Value = .VlT03
            Else
                cmdInsert.Parameters.Item("@Vl_T03").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT04) Then
                cmdInsert.Parameters.Item("@Vl_T04").Value = .VlT04
            Else
                cmdInsert.Parameters.Item("@Vl_T04").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT05) Then
                cmdInsert.Parameters.Item("@Vl_T05").Value = .VlT05
            Else
                cmdInsert.Parameters.Item("@Vl_T05").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT06) Then
                cmdInsert.Parameters.Item("@Vl_T06").Value = .VlT06
            Else
                cmdInsert.Parameters.Item("@Vl_T06").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT07) Then
                cmdInsert.Parameters.Item("@Vl_T07").Value = .VlT07
            Else
                cmdInsert.Parameters.Item("@Vl_T07").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT08) Then
                cmdInsert.Parameters.Item("@Vl_T08").Value = .VlT08
            Else
                cmdInsert.Parameters.Item("@Vl_T08").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT09) Then
                cmdInsert.Parameters.Item("@Vl_T09").Value = .VlT09
            Else
                cmdInsert.Parameters.Item("@Vl_T09").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT10) Then
                cmdInsert.Parameters.Item("@Vl_T10").Value = .VlT10
            Else
                cmdInsert.Parameters.Item("@Vl_T10").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT11) Then
                cmdInsert.Parameters.Item("@Vl_T11").Value = .VlT11
            Else
                cmdInsert.Parameters.Item("@Vl_T11").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT12) Then
                cmdInsert.Parameters.Item("@Vl_T12").Value = .VlT12
            Else
                cmdInsert.Parameters.Item("@Vl_T12").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT13) Then
                cmdInsert.Parameters.Item("@Vl_T13").Value = .VlT13
            Else
                cmdInsert.Parameters.Item("@Vl_T13").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT14) Then
                cmdInsert.Parameters.Item("@Vl_T14").Value = .VlT14
            Else
                cmdInsert.Parameters.Item("@Vl_T14").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT15) Then
                cmdInsert.Parameters.Item("@Vl_T15").Value = .VlT15
            Else
                cmdInsert.Parameters.Item("@Vl_T15").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT16) Then
                cmdInsert.Parameters.Item("@Vl_T16").Value = .VlT16
            Else
                cmdInsert.Parameters.Item("@Vl_T16").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT17) Then
                cmdInsert.Parameters.Item("@Vl_T17").Value = .VlT17
            Else
                cmdInsert.Parameters.Item("@Vl_T17").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT18) Then
                cmdInsert.Parameters.Item("@Vl_T18").Value = .VlT18
            Else
                cmdInsert.Parameters.Item("@Vl_T18").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT19) Then
                cmdInsert.Parameters.Item("@Vl_T19").Value = .VlT19
            Else
                cmdInsert.Parameters.Item("@Vl_T19").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT20) Then
                cmdInsert.Parameters.Item("@Vl_T20").Value = .VlT20
            Else
                cmdInsert.Parameters.Item("@Vl_T20").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlTotalizadorAcrescimosNaoFiscais) Then
                cmdInsert.Parameters.Item("@Vl_TotalizadorAcrescimosNaoFiscais").Value = .VlTotalizadorAcrescimosNaoFiscais
            Else
                cmdInsert.Parameters.Item("@Vl_TotalizadorAcrescimosNaoFiscais").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlTotalizadorCancelamentosNaoFiscais) Then
                cmdInsert.Parameters.Item("@Vl_TotalizadorCancelamentosNaoFiscais").Value = .VlTotalizadorCancelamentosNaoFiscais
            Else
                cmdInsert.Parameters.Item("@Vl_TotalizadorCancelamentosNaoFiscais").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlTotalizadorDescontosNaoFiscais) Then
                cmdInsert.Parameters.Item("@Vl_TotalizadorDescontosNaoFiscais").Value = .VlTotalizadorDescontosNaoFiscais
            Else
                cmdInsert.Parameters.Item("@Vl_TotalizadorDescontosNaoFiscais").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlTotalizadorSangria) Then
                cmdInsert.Parameters.Item("@Vl_TotalizadorSangria").Value = .VlTotalizadorSangria
            Else
                cmdInsert.Parameters.Item("@Vl_TotalizadorSangria").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlTotalizadorSuprimento) Then
                cmdInsert.Parameters.Item("@Vl_TotalizadorSuprimento").Value = .VlTotalizadorSuprimento
            Else
                cmdInsert.Parameters.Item("@Vl_TotalizadorSuprimento").Value = DBNull.Value
            End If
        End With

        Try
            ' The affected-row count from ExecuteNonQuery is discarded.
            cmdInsert.ExecuteNonQuery()

        Catch ex As SqlException
            ' Same wrapping as the lookups: only SqlException becomes ExecuteSqlException.
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdInsert, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Updates one record from ReducaoZBO. The null mapping is identical to _incluir, and every
    ''' name used below must exist in _consultarComandoAtualizar. Which columns select the row is
    ''' fixed by the SQL text from _consultarSQLUpdate, not here.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, _
                        ByRef ReducaoZBO As ReducaoZBO _
                        ) Implements IReducaoZDAL._alterar
        Dim cmdUpdate As System.Data.Common.DbCommand

        ' A new command is built on every call, as in _incluir, so the values set below belong to
        ' this update alone. Because the update text is fixed, the same parameter set is declared
        ' each time.
        cmdUpdate = _consultarComandoAtualizar(BDados.Conexao)

        ' There is no partial update: every declared parameter is assigned on every call, so a
        ' property left at DBNull is sent as NULL rather than skipped. The ReducaoZBO must
        ' therefore carry every column the update text writes, not only the ones the caller
        ' changed. A ReducaoZBO of Nothing fails at the first property read, before the Try.
        With ReducaoZBO
            ' Same rule as _incluir: only DBNull.Value is sent as NULL, and every other value is
            ' sent as it is.
            If Not IsDBNull(.AlT01) Then
                cmdUpdate.Parameters.Item("@Al_T01").Value = .AlT01
            Else
                cmdUpdate.Parameters.Item("@Al_T01").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT02) Then
                cmdUpdate.Parameters.Item("@Al_T02").Value = .AlT02
            Else
                cmdUpdate.Parameters.Item("@Al_T02").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT03) Then
                cmdUpdate.Parameters.Item("@Al_T03").Value = .AlT03
            Else
                cmdUpdate.Parameters.Item("@Al_T03").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT04) Then
                cmdUpdate.Parameters.Item("@Al_T04").Value = .AlT04
            Else
                cmdUpdate.Parameters.Item("@Al_T04").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT05) Then
                cmdUpdate.Parameters.Item("@Al_T05").Value = .AlT05
            Else
                cmdUpdate.Parameters.Item("@Al_T05").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT06) Then
                cmdUpdate.Parameters.Item("@Al_T06").Value = .AlT06
            Else
                cmdUpdate.Parameters.Item("@Al_T06").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT07) Then
                cmdUpdate.Parameters.Item("@Al_T07").Value = .AlT07
            Else
                cmdUpdate.Parameters.Item("@Al_T07").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT08) Then
                cmdUpdate.Parameters.Item("@Al_T08").Value = .AlT08
            Else
                cmdUpdate.Parameters.Item("@Al_T08").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT09) Then
                cmdUpdate.Parameters.Item("@Al_T09").Value = .AlT09
            Else
                cmdUpdate.Parameters.Item("@Al_T09").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT10) Then
                cmdUpdate.Parameters.Item("@Al_T10").Value = .AlT10
            Else
                cmdUpdate.Parameters.Item("@Al_T10").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT11) Then
                cmdUpdate.Parameters.Item("@Al_T11").Value = .AlT11
            Else
                cmdUpdate.Parameters.Item("@Al_T11").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT12) Then
                cmdUpdate.Parameters.Item("@Al_T12").Value = .AlT12
            Else
                cmdUpdate.Parameters.Item("@Al_T12").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT13) Then
                cmdUpdate.Parameters.Item("@Al_T13").Value = .AlT13
            Else
                cmdUpdate.Parameters.Item("@Al_T13").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT14) Then
                cmdUpdate.Parameters.Item("@Al_T14").Value = .AlT14
            Else
                cmdUpdate.Parameters.Item("@Al_T14").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT15) Then
                cmdUpdate.Parameters.Item("@Al_T15").Value = .AlT15
            Else
                cmdUpdate.Parameters.Item("@Al_T15").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT16) Then
                cmdUpdate.Parameters.Item("@Al_T16").Value = .AlT16
            Else
                cmdUpdate.Parameters.Item("@Al_T16").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT17) Then
                cmdUpdate.Parameters.Item("@Al_T17").Value = .AlT17
            Else
                cmdUpdate.Parameters.Item("@Al_T17").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT18) Then
                cmdUpdate.Parameters.Item("@Al_T18").Value = .AlT18
            Else
                cmdUpdate.Parameters.Item("@Al_T18").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT19) Then
                cmdUpdate.Parameters.Item("@Al_T19").Value = .AlT19
            Else
                cmdUpdate.Parameters.Item("@Al_T19").Value = DBNull.Value
            End If
            If Not IsDBNull(.AlT20) Then
                cmdUpdate.Parameters.Item("@Al_T20").Value = .AlT20
            Else
                cmdUpdate.Parameters.Item("@Al_T20").Value = DBNull.Value
            End If
            ' A Nothing string is sent as NULL; an empty string is sent as an empty string.
            If Not .CdIEstadualEmpresaUsuariaECF Is Nothing Then
                cmdUpdate.Parameters.Item("@Cd_IEstadualEmpresaUsuariaECF").Value = .CdIEstadualEmpresaUsuariaECF
            Else
                cmdUpdate.Parameters.Item("@Cd_IEstadualEmpresaUsuariaECF").Value = DBNull.Value
            End If
            ' A CdPessoaUsuaria of 0 is sent as NULL. If the update SQL locates the record by this
            ' column, a 0 here cannot match a stored value.
            If Not .CdPessoaUsuaria = Nothing Then
                cmdUpdate.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmdUpdate.Parameters.Item("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            If Not .DsContadorEspecificoOperacoesNaoFiscais Is Nothing Then
                cmdUpdate.Parameters.Item("@Ds_ContadorEspecificoOperacoesNaoFiscais").Value = .DsContadorEspecificoOperacoesNaoFiscais
            Else
                cmdUpdate.Parameters.Item("@Ds_ContadorEspecificoOperacoesNaoFiscais").Value = DBNull.Value
            End If
            If Not .DsContadorEspecificoRelatoriosGerenciais Is Nothing Then
                cmdUpdate.Parameters.Item("@Ds_ContadorEspecificoRelatoriosGerenciais").Value = .DsContadorEspecificoRelatoriosGerenciais
            Else
                cmdUpdate.Parameters.Item("@Ds_ContadorEspecificoRelatoriosGerenciais").Value = DBNull.Value
            End If
            If Not .DsLetraIndicativaMemoriaAdicional Is Nothing Then
                cmdUpdate.Parameters.Item("@Ds_LetraIndicativaMemoriaAdicional").Value = .DsLetraIndicativaMemoriaAdicional
            Else
                cmdUpdate.Parameters.Item("@Ds_LetraIndicativaMemoriaAdicional").Value = DBNull.Value
            End If
            If Not .DsMarcaECF Is Nothing Then
                cmdUpdate.Parameters.Item("@Ds_MarcaECF").Value = .DsMarcaECF
            Else
                cmdUpdate.Parameters.Item("@Ds_MarcaECF").Value = DBNull.Value
            End If
            If Not .DsModeloECF Is Nothing Then
                cmdUpdate.Parameters.Item("@Ds_ModeloECF").Value = .DsModeloECF
            Else
                cmdUpdate.Parameters.Item("@Ds_ModeloECF").Value = DBNull.Value
            End If
            If Not .DsTipoECF Is Nothing Then
                cmdUpdate.Parameters.Item("@Ds_TipoECF").Value = .DsTipoECF
            Else
                cmdUpdate.Parameters.Item("@Ds_TipoECF").Value = DBNull.Value
            End If
            If Not .DsTotalizadoresParciaisNaoSujeitosAoICMS Is Nothing Then
                cmdUpdate.Parameters.Item("@Ds_TotalizadoresParciaisNaoSujeitosAoICMS").Value = .DsTotalizadoresParciaisNaoSujeitosAoICMS
            Else
                cmdUpdate.Parameters.Item("@Ds_TotalizadoresParciaisNaoSujeitosAoICMS").Value = DBNull.Value
            End If
            If Not .DsVersaoSoftwareBasicoECF Is Nothing Then
                cmdUpdate.Parameters.Item("@Ds_VersaoSoftwareBasicoECF").Value = .DsVersaoSoftwareBasicoECF
            Else
                cmdUpdate.Parameters.Item("@Ds_VersaoSoftwareBasicoECF").Value = DBNull.Value
            End If
            ' DateTime.MinValue is sent as NULL because it is outside the datetime range.
            If Not .DtEmissaoReducaoZ = Nothing Then
                cmdUpdate.Parameters.Item("@Dt_EmissaoReducaoZ").Value = .DtEmissaoReducaoZ
            Else
                cmdUpdate.Parameters.Item("@Dt_EmissaoReducaoZ").Value = DBNull.Value
            End If
            If Not .DtInstalacaoSoftwareECF = Nothing Then
                cmdUpdate.Parameters.Item("@Dt_InstalacaoSoftwareECF").Value = .DtInstalacaoSoftwareECF
            Else
                cmdUpdate.Parameters.Item("@Dt_InstalacaoSoftwareECF").Value = DBNull.Value
            End If
            If Not .DtMovimento = Nothing Then
                ' The date is sent with its time of day. If the update text locates the record by
                ' this column, the value must carry the same time part that was stored.
                cmdUpdate.Parameters.Item("@Dt_Movimento").Value = .DtMovimento
            Else
                cmdUpdate.Parameters.Item("@Dt_Movimento").Value = DBNull.Value
            End If
            If Not IsDBNull(.IcPermiteDescontoISS) Then
                cmdUpdate.Parameters.Item("@Ic_PermiteDescontoISS").Value = .IcPermiteDescontoISS
            Else
                cmdUpdate.Parameters.Item("@Ic_PermiteDescontoISS").Value = DBNull.Value
            End If
            If Not IsDBNull(.IcSincronizado) Then
                ' IcSincronizado is written like any other Bit field. This method never sets or
                ' changes it on its own, so the caller decides what the update stores there.
                cmdUpdate.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmdUpdate.Parameters.Item("@Ic_Sincronizado").Value = DBNull.Value
            End If
            ' The stored checksum is overwritten with whatever the BO carries.
            If Not IsDBNull(.NoCheckSum) Then
                cmdUpdate.Parameters.Item("@No_Checksum").Value = .NoCheckSum
            Else
                cmdUpdate.Parameters.Item("@No_Checksum").Value = DBNull.Value
            End If
            If Not .NoCnpjEmpresaUsuariaECF Is Nothing Then
                cmdUpdate.Parameters.Item("@No_CnpjEmpresaUsuariaECF").Value = .NoCnpjEmpresaUsuariaECF
            Else
                cmdUpdate.Parameters.Item("@No_CnpjEmpresaUsuariaECF").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoContadorComprovantesDebitoOuCredito) Then
                cmdUpdate.Parameters.Item("@No_ContadorComprovantesDebitoOuCredito").Value = .NoContadorComprovantesDebitoOuCredito
            Else
                cmdUpdate.Parameters.Item("@No_ContadorComprovantesDebitoOuCredito").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoContadorComprovantesDebitoOuCreditoCancelados) Then
                cmdUpdate.Parameters.Item("@No_ContadorComprovantesDebitoOuCreditoCancelados").Value = .NoContadorComprovantesDebitoOuCreditoCancelados
            Else
                cmdUpdate.Parameters.Item("@No_ContadorComprovantesDebitoOuCreditoCancelados").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoContadorComprovantesDeDebitoOuCreditoNaoEmitidos) Then
                cmdUpdate.Parameters.Item("@No_ContadorComprovantesDeDebitoOuCreditoNaoEmitidos").Value = .NoContadorComprovantesDeDebitoOuCreditoNaoEmitidos
            Else
                cmdUpdate.Parameters.Item("@No_ContadorComprovantesDeDebitoOuCreditoNaoEmitidos").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoContadorCupomFiscal) Then
                cmdUpdate.Parameters.Item("@No_ContadorCupomFiscal").Value = .NoContadorCupomFiscal
            Else
                cmdUpdate.Parameters.Item("@No_ContadorCupomFiscal").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoContadorCupomFiscalCancelado) Then
                cmdUpdate.Parameters.Item("@No_ContadorCupomFiscalCancelado").Value = .NoContadorCupomFiscalCancelado
            Else
                cmdUpdate.Parameters.Item("@No_ContadorCupomFiscalCancelado").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoContadorFitaDetalheEmitida) Then
                cmdUpdate.Parameters.Item("@No_ContadorFitaDetalheEmitida").Value = .NoContadorFitaDetalheEmitida
            Else
                cmdUpdate.Parameters.Item("@No_ContadorFitaDetalheEmitida").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoContadorGeralOperacoesNaoFiscais) Then
                cmdUpdate.Parameters.Item("@No_ContadorGeralOperacoesNaoFiscais").Value = .NoContadorGeralOperacoesNaoFiscais
            Else
                cmdUpdate.Parameters.Item("@No_ContadorGeralOperacoesNaoFiscais").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoContadorGeralRelatorioGerencial) Then
                cmdUpdate.Parameters.Item("@No_ContadorGeralRelatorioGerencial").Value = .NoContadorGeralRelatorioGerencial
            Else
                cmdUpdate.Parameters.Item("@No_ContadorGeralRelatorioGerencial").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoContadorOperacaoNaoFiscalCancelada) Then
                cmdUpdate.Parameters.Item("@No_ContadorOperacaoNaoFiscalCancelada").Value = .NoContadorOperacaoNaoFiscalCancelada
            Else
                cmdUpdate.Parameters.Item("@No_ContadorOperacaoNaoFiscalCancelada").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoContadorReducaoZ) Then
                cmdUpdate.Parameters.Item("@No_ContadorReducaoZ").Value = .NoContadorReducaoZ
            Else
                cmdUpdate.Parameters.Item("@No_ContadorReducaoZ").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoContadorReinicioDeOperacao) Then
                cmdUpdate.Parameters.Item("@No_ContadorReinicioDeOperacao").Value = .NoContadorReinicioDeOperacao
            Else
                cmdUpdate.Parameters.Item("@No_ContadorReinicioDeOperacao").Value = DBNull.Value
            End If
            ' Printer 0 is sent as NULL, the same as in _incluir.
            If Not .NoImpressora = Nothing Then
                cmdUpdate.Parameters.Item("@No_Impressora").Value = .NoImpressora
            Else
                cmdUpdate.Parameters.Item("@No_Impressora").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoModoEmissaoReducaoZ) Then
                cmdUpdate.Parameters.Item("@No_ModoEmissaoReducaoZ").Value = .NoModoEmissaoReducaoZ
            Else
                cmdUpdate.Parameters.Item("@No_ModoEmissaoReducaoZ").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoOrdemUsuario) Then
                cmdUpdate.Parameters.Item("@No_OrdemUsuario").Value = .NoOrdemUsuario
            Else
                cmdUpdate.Parameters.Item("@No_OrdemUsuario").Value = DBNull.Value
            End If
            If Not .NoSerie Is Nothing Then
                cmdUpdate.Parameters.Item("@No_Serie").Value = .NoSerie
            Else
                cmdUpdate.Parameters.Item("@No_Serie").Value = DBNull.Value
            End If
            If Not IsDBNull(.QtContOperacoes) Then
                cmdUpdate.Parameters.Item("@Qt_ContOperacoes").Value = .QtContOperacoes
            Else
                cmdUpdate.Parameters.Item("@Qt_ContOperacoes").Value = DBNull.Value
            End If
            If Not IsDBNull(.QtContReducoes) Then
                cmdUpdate.Parameters.Item("@Qt_ContReducoes").Value = .QtContReducoes
            Else
                cmdUpdate.Parameters.Item("@Qt_ContReducoes").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT01) Then
                cmdUpdate.Parameters.Item("@Tp_T01").Value = .TpT01
            Else
                cmdUpdate.Parameters.Item("@Tp_T01").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT02) Then
                cmdUpdate.Parameters.Item("@Tp_T02").Value = .TpT02
            Else
                cmdUpdate.Parameters.Item("@Tp_T02").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT03) Then
                cmdUpdate.Parameters.Item("@Tp_T03").Value = .TpT03
            Else
                cmdUpdate.Parameters.Item("@Tp_T03").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT04) Then
                cmdUpdate.Parameters.Item("@Tp_T04").Value = .TpT04
            Else
                cmdUpdate.Parameters.Item("@Tp_T04").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT05) Then
                cmdUpdate.Parameters.Item("@Tp_T05").Value = .TpT05
            Else
                cmdUpdate.Parameters.Item("@Tp_T05").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT06) Then
                cmdUpdate.Parameters.Item("@Tp_T06").Value = .TpT06
            Else
                cmdUpdate.Parameters.Item("@Tp_T06").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT07) Then
                cmdUpdate.Parameters.Item("@Tp_T07").Value = .TpT07
            Else
                cmdUpdate.Parameters.Item("@Tp_T07").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT08) Then
                cmdUpdate.Parameters.Item("@Tp_T08").Value = .TpT08
            Else
                cmdUpdate.Parameters.Item("@Tp_T08").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT09) Then
                cmdUpdate.Parameters.Item("@Tp_T09").Value = .TpT09
            Else
                cmdUpdate.Parameters.Item("@Tp_T09").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT10) Then
                cmdUpdate.Parameters.Item("@Tp_T10").Value = .TpT10
            Else
                cmdUpdate.Parameters.Item("@Tp_T10").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT11) Then
                cmdUpdate.Parameters.Item("@Tp_T11").Value = .TpT11
            Else
                cmdUpdate.Parameters.Item("@Tp_T11").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT12) Then
                cmdUpdate.Parameters.Item("@Tp_T12").Value = .TpT12
            Else
                cmdUpdate.Parameters.Item("@Tp_T12").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT13) Then
                cmdUpdate.Parameters.Item("@Tp_T13").Value = .TpT13
            Else
                cmdUpdate.Parameters.Item("@Tp_T13").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT14) Then
                cmdUpdate.Parameters.Item("@Tp_T14").Value = .TpT14
            Else
                cmdUpdate.Parameters.Item("@Tp_T14").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT15) Then
                cmdUpdate.Parameters.Item("@Tp_T15").Value = .TpT15
            Else
                cmdUpdate.Parameters.Item("@Tp_T15").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT16) Then
                cmdUpdate.Parameters.Item("@Tp_T16").Value = .TpT16
            Else
                cmdUpdate.Parameters.Item("@Tp_T16").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT17) Then
                cmdUpdate.Parameters.Item("@Tp_T17").Value = .TpT17
            Else
                cmdUpdate.Parameters.Item("@Tp_T17").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT18) Then
                cmdUpdate.Parameters.Item("@Tp_T18").Value = .TpT18
            Else
                cmdUpdate.Parameters.Item("@Tp_T18").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT19) Then
                cmdUpdate.Parameters.Item("@Tp_T19").Value = .TpT19
            Else
                cmdUpdate.Parameters.Item("@Tp_T19").Value = DBNull.Value
            End If
            If Not IsDBNull(.TpT20) Then
                cmdUpdate.Parameters.Item("@Tp_T20").Value = .TpT20
            Else
                cmdUpdate.Parameters.Item("@Tp_T20").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlAcrescimosICMS) Then
                cmdUpdate.Parameters.Item("@Vl_AcrescimosICMS").Value = .VlAcrescimosICMS
            Else
                cmdUpdate.Parameters.Item("@Vl_AcrescimosICMS").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlAcrescimosISS) Then
                cmdUpdate.Parameters.Item("@Vl_AcrescimosISS").Value = .VlAcrescimosISS
            Else
                cmdUpdate.Parameters.Item("@Vl_AcrescimosISS").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlCancelamentosICMS) Then
                cmdUpdate.Parameters.Item("@Vl_CancelamentosICMS").Value = .VlCancelamentosICMS
            Else
                cmdUpdate.Parameters.Item("@Vl_CancelamentosICMS").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlCancelamentosISS) Then
                cmdUpdate.Parameters.Item("@Vl_CancelamentosISS").Value = .VlCancelamentosISS
            Else
                cmdUpdate.Parameters.Item("@Vl_CancelamentosISS").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlDescontosICMS) Then
                cmdUpdate.Parameters.Item("@Vl_DescontosICMS").Value = .VlDescontosICMS
            Else
                cmdUpdate.Parameters.Item("@Vl_DescontosICMS").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlDescontosISS) Then
                cmdUpdate.Parameters.Item("@Vl_DescontosISS").Value = .VlDescontosISS
            Else
                cmdUpdate.Parameters.Item("@Vl_DescontosISS").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlGTotalFinal) Then
                cmdUpdate.Parameters.Item("@Vl_GTotalFinal").Value = .VlGTotalFinal
            Else
                cmdUpdate.Parameters.Item("@Vl_GTotalFinal").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlIsentasICMS) Then
                cmdUpdate.Parameters.Item("@Vl_IsentasICMS").Value = .VlIsentasICMS
            Else
                cmdUpdate.Parameters.Item("@Vl_IsentasICMS").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlIsentasISS) Then
                cmdUpdate.Parameters.Item("@Vl_IsentasISS").Value = .VlIsentasISS
            Else
                cmdUpdate.Parameters.Item("@Vl_IsentasISS").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlNaoIncidenciaICMS) Then
                cmdUpdate.Parameters.Item("@Vl_NaoIncidenciaICMS").Value = .VlNaoIncidenciaICMS
            Else
                cmdUpdate.Parameters.Item("@Vl_NaoIncidenciaICMS").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlNaoIncidenciaISS) Then
                cmdUpdate.Parameters.Item("@Vl_NaoIncidenciaISS").Value = .VlNaoIncidenciaISS
            Else
                cmdUpdate.Parameters.Item("@Vl_NaoIncidenciaISS").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlSubTribICMS) Then
                cmdUpdate.Parameters.Item("@Vl_SubTribICMS").Value = .VlSubTribICMS
            Else
                cmdUpdate.Parameters.Item("@Vl_SubTribICMS").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlSubTribISS) Then
                cmdUpdate.Parameters.Item("@Vl_SubTribISS").Value = .VlSubTribISS
            Else
                cmdUpdate.Parameters.Item("@Vl_SubTribISS").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT01) Then
                cmdUpdate.Parameters.Item("@Vl_T01").Value = .VlT01
            Else
                cmdUpdate.Parameters.Item("@Vl_T01").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT02) Then
                cmdUpdate.Parameters.Item("@Vl_T02").Value = .VlT02
            Else
                cmdUpdate.Parameters.Item("@Vl_T02").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT03) Then
                cmdUpdate.Parameters.Item("@Vl_T03").Value = .VlT03
            Else
                cmdUpdate.Parameters.Item("@Vl_T03").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT04) Then
                cmdUpdate.Parameters.Item("@Vl_T04").Value = .VlT04
            Else
                cmdUpdate.Parameters.Item("@Vl_T04").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT05) Then
                cmdUpdate.Parameters.Item("@Vl_T05").Value = .VlT05
            Else
                cmdUpdate.Parameters.Item("@Vl_T05").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT06) Then
                cmdUpdate.Parameters.Item("@Vl_T06").Value = .VlT06
            Else
                cmdUpdate.Parameters.Item("@Vl_T06").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT07) Then
                cmdUpdate.Parameters.Item("@Vl_T07").Value = .VlT07
            Else
                cmdUpdate.Parameters.Item("@Vl_T07").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT08) Then
                cmdUpdate.Parameters.Item("@Vl_T08").Value = .VlT08
            Else
                cmdUpdate.Parameters.Item("@Vl_T08").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT09) Then
                cmdUpdate.Parameters.Item("@Vl_T09").Value = .VlT09
            Else
                cmdUpdate.Parameters.Item("@Vl_T09").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT10) Then
                cmdUpdate.Parameters.Item("@Vl_T10").Value = .VlT10
            Else
                cmdUpdate.Parameters.Item("@Vl_T10").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT11) Then
                cmdUpdate.Parameters.Item("@Vl_T11").Value = .VlT11
            Else
                cmdUpdate.Parameters.Item("@Vl_T11").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT12) Then
                cmdUpdate.Parameters.Item("@Vl_T12").Value = .VlT12
            Else
                cmdUpdate.Parameters.Item("@Vl_T12").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT13) Then
                cmdUpdate.Parameters.Item("@Vl_T13").Value = .VlT13
            Else
                cmdUpdate.Parameters.Item("@Vl_T13").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT14) Then
                cmdUpdate.Parameters.Item("@Vl_T14").Value = .VlT14
            Else
                cmdUpdate.Parameters.Item("@Vl_T14").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT15) Then
                cmdUpdate.Parameters.Item("@Vl_T15").Value = .VlT15
            Else
                cmdUpdate.Parameters.Item("@Vl_T15").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT16) Then
                cmdUpdate.Parameters.Item("@Vl_T16").Value = .VlT16
            Else
                cmdUpdate.Parameters.Item("@Vl_T16").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT17) Then
                cmdUpdate.Parameters.Item("@Vl_T17").Value = .VlT17
            Else
                cmdUpdate.Parameters.Item("@Vl_T17").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT18) Then
                cmdUpdate.Parameters.Item("@Vl_T18").Value = .VlT18
            Else
                cmdUpdate.Parameters.Item("@Vl_T18").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT19) Then
                cmdUpdate.Parameters.Item("@Vl_T19").Value = .VlT19
            Else
                cmdUpdate.Parameters.Item("@Vl_T19").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlT20) Then
                cmdUpdate.Parameters.Item("@Vl_T20").Value = .VlT20
            Else
                cmdUpdate.Parameters.Item("@Vl_T20").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlTotalizadorAcrescimosNaoFiscais) Then
                cmdUpdate.Parameters.Item("@Vl_TotalizadorAcrescimosNaoFiscais").Value = .VlTotalizadorAcrescimosNaoFiscais
            Else
                cmdUpdate.Parameters.Item("@Vl_TotalizadorAcrescimosNaoFiscais").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlTotalizadorCancelamentosNaoFiscais) Then
                cmdUpdate.Parameters.Item("@Vl_TotalizadorCancelamentosNaoFiscais").Value = .VlTotalizadorCancelamentosNaoFiscais
            Else
                cmdUpdate.Parameters.Item("@Vl_TotalizadorCancelamentosNaoFiscais").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlTotalizadorDescontosNaoFiscais) Then
                cmdUpdate.Parameters.Item("@Vl_TotalizadorDescontosNaoFiscais").Value = .VlTotalizadorDescontosNaoFiscais
            Else
                cmdUpdate.Parameters.Item("@Vl_TotalizadorDescontosNaoFiscais").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlTotalizadorSangria) Then
                cmdUpdate.Parameters.Item("@Vl_TotalizadorSangria").Value = .VlTotalizadorSangria
            Else
                cmdUpdate.Parameters.Item("@Vl_TotalizadorSangria").Value = DBNull.Value
            End If
            If Not IsDBNull(.VlTotalizadorSuprimento) Then
                cmdUpdate.Parameters.Item("@Vl_TotalizadorSuprimento").Value = .VlTotalizadorSuprimento
            Else
                cmdUpdate.Parameters.Item("@Vl_TotalizadorSuprimento").Value = DBNull.Value
            End If
        End With

        Try
            ' The affected-row count is discarded, so an update whose key matches no record
            ' finishes without error.
            cmdUpdate.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdUpdate, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Deletes by the three key values. Unlike the lookups and _incluir, no default-value test is
    ''' applied: 0 is sent as 0, not NULL. A DtMovimento left at DateTime.MinValue lies below the
    ''' SqlDbType.DateTime range and fails in SqlClient with a SqlTypeException, which is not a
    ''' SqlException and so is not wrapped in ExecuteSqlException. Callers must pass a real movement
    ''' date.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, _
                        ByRef CdPessoaUsuaria As Integer, _
                        ByRef DtMovimento As DateTime, _
                        ByRef NoImpressora As Byte _
                         ) Implements IReducaoZDAL._excluir
        ' Typed as DbCommand; the three Item lookups below rely on the builder having declared
        ' exactly the underscore names @Cd_PessoaUsuaria, @Dt_Movimento and @No_Impressora.
        Dim cmdDelete As System.Data.Common.DbCommand

        ' The builder only declares the three key parameters; their values are assigned just
        ' below.
        cmdDelete = _consultarComandoExcluir(BDados.Conexao, _
                                             CdPessoaUsuaria, _
                                             DtMovimento, _
                                             NoImpressora)

        With cmdDelete
            ' The Integer user code goes straight to the Int parameter, with no NULL mapping. For
            ' example, 42 is sent as 42 and 0 as int 0, whereas _incluir and _alterar write a user
            ' code of 0 as NULL.
            .Parameters.Item("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            ' The full DateTime is sent, time of day included; nothing here truncates it to the
            ' day.
            .Parameters.Item("@Dt_Movimento").Value = DtMovimento
            ' NoImpressora widens from Byte to the Int parameter unchanged: printer 200 is sent as
            ' 200 and printer 0 as int 0, not as the NULL that _incluir writes for printer 0.
            .Parameters.Item("@No_Impressora").Value = NoImpressora
        End With

        Try
            ' The affected-row count is discarded, so deleting a key that matches no record
            ' completes without error and the caller is not told.
            cmdDelete.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdDelete, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Reports whether the lookup built by _existeSQLSelect returns a non-empty first column. It
    ''' uses the same default-means-no-filter rule as _consultar, so with all three keys at their
    ''' defaults no parameter is added at all.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, _
                            ByRef CdPessoaUsuaria As Integer, _
                            ByRef DtMovimento As DateTime, _
                            ByRef NoImpressora As Byte _
                            ) As Boolean Implements IReducaoZDAL._existe
        Dim strSQL As String
        ' Declared String, so the scalar is converted before the test. A numeric 1 becomes "1" and
        ' counts as present, as does any date or number; only a missing row and an empty string
        ' give False.
        Dim strRetorno As String
        Dim cmdSelect As SqlCommand

        strSQL = ReducaoZDALSQL._existeSQLSelect(CdPessoaUsuaria, DtMovimento, NoImpressora)

        ' This command runs through ExecuteScalar, so no reader is left open and the connection is
        ' free for other commands as soon as the method returns.
        cmdSelect = New SqlCommand(strSQL, BDados.Conexao)
        ' One key alone narrows the check to that key. CdPessoaUsuaria = 7 with the date at
        ' MinValue and printer 0 sends only @CdPessoaUsuaria, so True then means some row matched
        ' under that single value, not under the full key.
        If CdPessoaUsuaria <> Nothing Then
            With cmdSelect
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If Not DtMovimento = Nothing Then
            With cmdSelect
                .Parameters.Add("@DtMovimento", SqlDbType.DateTime)
                .Parameters.Item("@DtMovimento").Value = DtMovimento
            End With
        End If
        If Not NoImpressora = Nothing Then
            With cmdSelect
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters.Item("@NoImpressora").Value = NoImpressora
            End With
        End If

        Try
            ' ExecuteScalar returns Object, and this implicit conversion to String relies on
            ' Option Strict Off. A DBNull first column cannot be converted to String and raises
            ' InvalidCastException, which leaves through the general catch rather than as
            ' ExecuteSqlException.
            strRetorno = cmdSelect.ExecuteScalar()
            ' With no row ExecuteScalar yields Nothing, and VB treats a Nothing string as equal to
            ' String.Empty, so a missing row returns False. A first column holding an empty string
            ' also returns False; any other text, such as "0", returns True.
            If Not strRetorno = String.Empty Then
                Return True
            End If
            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdSelect, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the scalar from _consultarSQLSelectIdentificador, converted implicitly to Integer
    ''' under Option Strict Off. With no row ExecuteScalar gives Nothing, which converts to 0. A
    ''' DBNull value cannot be converted to Integer and raises InvalidCastException.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IReducaoZDAL._consultarIdentificador
        Dim strSQL As String
        Dim cmdSelect As SqlCommand

        ' The builder takes no arguments and no parameter is added, so the text is the same on
        ' every call and the result depends only on the table contents when it runs.
        strSQL = ReducaoZDALSQL._consultarSQLSelectIdentificador()

        cmdSelect = New SqlCommand(strSQL, BDados.Conexao)

        Try
            ' ExecuteScalar reads only the first column of the first row and ignores the rest. The
            ' Object is converted on Return, rounding half to even: a Decimal 12.5 becomes 12 and
            ' 13.5 becomes 14. A String "15" becomes 15, and a Long above Int32.MaxValue raises
            ' OverflowException through the general catch.
            Return cmdSelect.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdSelect, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the stored checksum for one key. A DBNull result and a missing row both come back as
    ''' 0. With no row ExecuteScalar gives Nothing, which is not DBNull, and Nothing converts to 0
    ''' when assigned to Checksum. A stored checksum of 0 therefore cannot be told apart from no
    ''' checksum or no record.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                                     ByRef CdPessoaUsuaria As Integer, _
                                     ByRef DtMovimento As DateTime, _
                                     ByRef NoImpressora As Byte _
                                     ) As Integer Implements IReducaoZDAL._obterNoCheckSum
        Dim strSQL As String
        Dim cmdSelect As SqlCommand
        ' Starts at 0, which is also what the assignment below produces from a Nothing scalar.
        Dim Checksum As Integer

        ' The parameter names without underscores apply here, as in _consultar and _existe.
        ' _atualizarCheckSumDeRegistroPAF and _validarCheckSumDeRegistroPAF instead declare the
        ' @Cd_PessoaUsuaria set.
        strSQL = ReducaoZDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, _
                                                          DtMovimento, _
                                                          NoImpressora)


        cmdSelect = New SqlCommand(strSQL, BDados.Conexao)
        ' A user code of 0 adds no parameter. With all three keys at default nothing is sent, and
        ' the scalar comes from whatever the builder writes for that case.
        If CdPessoaUsuaria <> Nothing Then
            With cmdSelect
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If Not DtMovimento = Nothing Then
            With cmdSelect
                .Parameters.Add("@DtMovimento", SqlDbType.DateTime)
                .Parameters.Item("@DtMovimento").Value = DtMovimento
            End With
        End If
        If Not NoImpressora = Nothing Then
            With cmdSelect
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters.Item("@NoImpressora").Value = NoImpressora
            End With
        End If

        Try
            ' This test catches only DBNull; Nothing from an empty result falls through to the
            ' assignment below and becomes 0 there.
            If IsDBNull(cmdSelect.ExecuteScalar()) Then
                Return 0
            Else
                ' The conversion rules of _consultarIdentificador apply: a Decimal 7.5 becomes 8
                ' and 6.5 becomes 6, and a value beyond the Int32 range raises OverflowException.
                Checksum = cmdSelect.ExecuteScalar()
            End If
            Return Checksum
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdSelect, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs the statement from _selectUpDateCheckSumDeRegistroPAFSQL for the record identified by
    ''' the BO's CdPessoaUsuaria, DtMovimento and NoImpressora. No other BO field is sent, and the
    ''' BO's NoCheckSum is not read here.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                               ByRef ReducaoZBO As ReducaoZBO _
                                               ) Implements IReducaoZDAL._atualizarCheckSumDeRegistroPAF
        Dim cmdUpdate As System.Data.Common.DbCommand

        ' A new command per call. All three parameters it declares are assigned below on every
        ' path, so none is left without a value.
        cmdUpdate = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        ' A ReducaoZBO of Nothing raises NullReferenceException at the first property read, which
        ' is outside the Try and so is not wrapped.
        With ReducaoZBO
            ' The builder always declares all three key parameters, so a key at its default (0 or
            ' DateTime.MinValue) is sent as NULL instead of being left out.
            If .CdPessoaUsuaria <> Nothing Then
                cmdUpdate.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmdUpdate.Parameters.Item("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            If Not .DtMovimento = Nothing Then
                cmdUpdate.Parameters.Item("@Dt_Movimento").Value = .DtMovimento
            Else
                cmdUpdate.Parameters.Item("@Dt_Movimento").Value = DBNull.Value
            End If
            ' The Byte is compared with 0: printer 3 is sent as int 3 and printer 0 as NULL, the
            ' same mapping _incluir and _alterar use when writing No_Impressora.
            If .NoImpressora <> Nothing Then
                cmdUpdate.Parameters.Item("@No_Impressora").Value = .NoImpressora
            Else
                cmdUpdate.Parameters.Item("@No_Impressora").Value = DBNull.Value
            End If
        End With

        Try
            ' The affected-row count is discarded, so a key that matches nothing passes silently.
            cmdUpdate.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdUpdate, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs _selectUpDateCheckSumDeTabelaPAFSQL with no parameters, so no key is involved.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados _
                                              ) Implements IReducaoZDAL._atualizarCheckSumDeTabelaPAF

        Dim cmdUpdate As System.Data.Common.DbCommand

        ' No ReducaoZBO or key is taken, so one call covers whatever rows the statement text
        ' itself addresses.
        cmdUpdate = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            ' No CommandTimeout is set on this or any other command in this class, so each keeps
            ' the SqlCommand default of 30 seconds. A statement that runs longer fails with a
            ' SqlException, which is wrapped like any other.
            cmdUpdate.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdUpdate, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the scalar equals 0. Per the comment below, the query returns a
    ''' count, so any nonzero count gives False. The comparison of the Object result with 0 is
    ''' late-bound under Option Strict Off.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados _
                                                 ) As Boolean Implements IReducaoZDAL._validarCheckSumDeTabelaPAF
        Dim strSQL As String
        Dim cmdSelect As SqlCommand
        ' Starts as False, so only a zero result changes the outcome.
        Dim retorno As Boolean = False

        ' The text comes from the builder without arguments and no parameter is added, so it must
        ' not refer to any variable, or SQL Server rejects the batch.
        strSQL = ReducaoZDALSQL._selectValidarCheckSumDeTabelaPAFSQL

        cmdSelect = New SqlCommand(strSQL, BDados.Conexao)

        Try
            'Retorna o valor da quantidade 
            If cmdSelect.ExecuteScalar = 0 Then
                retorno = True
            End If
            Return retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdSelect, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns True only when the scalar for the ReducaoZBO key equals 0, using the same late-bound
    ''' comparison as _validarCheckSumDeTabelaPAF. Unlike the lookups, it always adds all three key
    ''' parameters under underscore names and sends NULL for a key at its default. The text from
    ''' _selectValidarCheckSumDeRegistroPAFSQL can therefore name all three without leaving a
    ''' variable undeclared. Only CdPessoaUsuaria, DtMovimento and NoImpressora are read from the
    ''' ReducaoZBO.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                                   ByRef ReducaoZBO As ReducaoZBO _
                                                   ) As Boolean Implements IReducaoZDAL._validarCheckSumDeRegistroPAF
        Dim strSQL As String
        Dim cmdSelect As SqlCommand
        ' Not assigned explicitly; a Boolean starts as False, so every nonzero result returns
        ' False.
        Dim retorno As Boolean

        ' The builder takes no arguments, so the text is fixed. That is why the three parameters
        ' below are declared on every path rather than only for non-default keys.
        strSQL = ReducaoZDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        cmdSelect = New SqlCommand(strSQL, BDados.Conexao)

        With ReducaoZBO
            ' Both branches add the same parameter and differ only in its value, so the name
            ' always exists. A user code of 42 is sent as 42 and 0 as NULL.
            If .CdPessoaUsuaria <> Nothing Then
                cmdSelect.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
                cmdSelect.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmdSelect.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
                cmdSelect.Parameters.Item("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            ' A DateTime.MinValue movement date is sent as NULL, so a ReducaoZBO without a date
            ' still runs the query. _excluir, given the same value, fails the datetime range check
            ' instead.
            If Not .DtMovimento = Nothing Then
                cmdSelect.Parameters.Add("@Dt_Movimento", SqlDbType.DateTime)
                cmdSelect.Parameters.Item("@Dt_Movimento").Value = .DtMovimento
            Else
                cmdSelect.Parameters.Add("@Dt_Movimento", SqlDbType.DateTime)
                cmdSelect.Parameters.Item("@Dt_Movimento").Value = DBNull.Value
            End If
            If .NoImpressora <> Nothing Then
                ' The printer number is sent as BigInt here and as Int in the other commands. Both
                ' hold every Byte value, so the value sent is the same 0 to 255.
                cmdSelect.Parameters.Add("@No_Impressora", SqlDbType.BigInt)
                cmdSelect.Parameters.Item("@No_Impressora").Value = .NoImpressora
            Else
                cmdSelect.Parameters.Add("@No_Impressora", SqlDbType.BigInt)
                cmdSelect.Parameters.Item("@No_Impressora").Value = DBNull.Value
            End If
        End With

        Try
            'Retorna o valor da quantidade 
            If cmdSelect.ExecuteScalar = 0 Then
                retorno = True
            End If
            Return retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdSelect, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    '-----------------------------------------------------------------------
    ' 
    ' Implementacoes Especificas de SqlServer
    ' 
    '-----------------------------------------------------------------------
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        ' Builds the insert command with one parameter per column and no values; _incluir fills
        ' them by name. The size argument has no effect on Int, Bit and DateTime parameters. The
        ' last argument names a DataAdapter source column and plays no part when values are
        ' assigned by hand, as _incluir does.
        Dim strSQL As String
        Dim cmdInsert As SqlCommand

        ' The insert text takes no arguments, so it is the same on every call; only the values
        ' _incluir assigns change.
        strSQL = ReducaoZDALSQL._consultarSQLInsert()

        ' The SqlCommand constructor takes a SqlConnection, while conexao is typed DbConnection.
        ' Under Option Strict Off the cast happens at run time, so a connection from another
        ' provider raises InvalidCastException here, before any SQL runs.
        cmdInsert = New SqlCommand(strSQL, conexao)
        ' Each Add uses the overload that takes a name, type, size and source column, which
        ' creates an input parameter with no Value. No value is read back from any parameter after
        ' execution.
        With cmdInsert
            ' No Precision or Scale is set on the Decimal parameters, so SqlClient takes them from
            ' each value sent; the 15 is not a precision.
            .Parameters.Add("@Al_T01", SqlDbType.Decimal, 15, "Al_T01")
            .Parameters.Add("@Al_T02", SqlDbType.Decimal, 15, "Al_T02")
            .Parameters.Add("@Al_T03", SqlDbType.Decimal, 15, "Al_T03")
            .Parameters.Add("@Al_T04", SqlDbType.Decimal, 15, "Al_T04")
            .Parameters.Add("@Al_T05", SqlDbType.Decimal, 15, "Al_T05")
            .Parameters.Add("@Al_T06", SqlDbType.Decimal, 15, "Al_T06")
            .Parameters.Add("@Al_T07", SqlDbType.Decimal, 15, "Al_T07")
            .Parameters.Add("@Al_T08", SqlDbType.Decimal, 15, "Al_T08")
            .Parameters.Add("@Al_T09", SqlDbType.Decimal, 15, "Al_T09")
            .Parameters.Add("@Al_T10", SqlDbType.Decimal, 15, "Al_T10")
            .Parameters.Add("@Al_T11", SqlDbType.Decimal, 15, "Al_T11")
            .Parameters.Add("@Al_T12", SqlDbType.Decimal, 15, "Al_T12")
            .Parameters.Add("@Al_T13", SqlDbType.Decimal, 15, "Al_T13")
            .Parameters.Add("@Al_T14", SqlDbType.Decimal, 15, "Al_T14")
            .Parameters.Add("@Al_T15", SqlDbType.Decimal, 15, "Al_T15")
            .Parameters.Add("@Al_T16", SqlDbType.Decimal, 15, "Al_T16")
            .Parameters.Add("@Al_T17", SqlDbType.Decimal, 15, "Al_T17")
            .Parameters.Add("@Al_T18", SqlDbType.Decimal, 15, "Al_T18")
            .Parameters.Add("@Al_T19", SqlDbType.Decimal, 15, "Al_T19")
            .Parameters.Add("@Al_T20", SqlDbType.Decimal, 15, "Al_T20")
            ' For VarChar the size caps what is sent. SqlClient cuts a longer input string to the
            ' declared length without raising an error, so a 25-character value reaches the
            ' database as its first 20 characters.
            .Parameters.Add("@Cd_IEstadualEmpresaUsuariaECF", SqlDbType.VarChar, 20, "Cd_IEstadualEmpresaUsuariaECF")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            ' Capped at 120 characters; longer text is truncated rather than rejected.
            .Parameters.Add("@Ds_ContadorEspecificoOperacoesNaoFiscais", SqlDbType.VarChar, 120, "Ds_ContadorEspecificoOperacoesNaoFiscais")
            .Parameters.Add("@Ds_ContadorEspecificoRelatoriosGerenciais", SqlDbType.VarChar, 120, "Ds_ContadorEspecificoRelatoriosGerenciais")
            .Parameters.Add("@Ds_LetraIndicativaMemoriaAdicional", SqlDbType.VarChar, 5, "Ds_LetraIndicativaMemoriaAdicional")
            .Parameters.Add("@Ds_MarcaECF", SqlDbType.VarChar, 15, "Ds_MarcaECF")
            .Parameters.Add("@Ds_ModeloECF", SqlDbType.VarChar, 20, "Ds_ModeloECF")
            .Parameters.Add("@Ds_TipoECF", SqlDbType.VarChar, 7, "Ds_TipoECF")
            ' At most 392 characters are sent; anything beyond that is truncated without error.
            .Parameters.Add("@Ds_TotalizadoresParciaisNaoSujeitosAoICMS", SqlDbType.VarChar, 392, "Ds_TotalizadoresParciaisNaoSujeitosAoICMS")
            .Parameters.Add("@Ds_VersaoSoftwareBasicoECF", SqlDbType.VarChar, 20, "Ds_VersaoSoftwareBasicoECF")
            .Parameters.Add("@Dt_EmissaoReducaoZ", SqlDbType.DateTime, 10, "Dt_EmissaoReducaoZ")
            .Parameters.Add("@Dt_InstalacaoSoftwareECF", SqlDbType.DateTime, 10, "Dt_InstalacaoSoftwareECF")
            .Parameters.Add("@Dt_Movimento", SqlDbType.DateTime, 10, "Dt_Movimento")
            ' For Bit parameters SqlClient converts a Boolean directly and a number by a nonzero
            ' test, so an Integer 5 is sent as 1 and 0 as 0.
            .Parameters.Add("@Ic_PermiteDescontoISS", SqlDbType.Bit, 6, "Ic_PermiteDescontoISS")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            ' Declared Int like the counters, so the checksum carried by the ReducaoZBO must fit
            ' in 32 bits; _obterNoCheckSum reads the column back as Integer too.
            .Parameters.Add("@No_Checksum", SqlDbType.Int, 10, "No_Checksum")
            .Parameters.Add("@No_CnpjEmpresaUsuariaECF", SqlDbType.VarChar, 20, "No_CnpjEmpresaUsuariaECF")
            .Parameters.Add("@No_ContadorComprovantesDebitoOuCredito", SqlDbType.Int, 10, "No_ContadorComprovantesDebitoOuCredito")
            .Parameters.Add("@No_ContadorComprovantesDebitoOuCreditoCancelados", SqlDbType.Int, 10, "No_ContadorComprovantesDebitoOuCreditoCancelados")
            .Parameters.Add("@No_ContadorComprovantesDeDebitoOuCreditoNaoEmitidos", SqlDbType.Int, 10, "No_ContadorComprovantesDeDebitoOuCreditoNaoEmitidos")
            .Parameters.Add("@No_ContadorCupomFiscal", SqlDbType.Int, 10, "No_ContadorCupomFiscal")
            .Parameters.Add("@No_ContadorCupomFiscalCancelado", SqlDbType.Int, 10, "No_ContadorCupomFiscalCancelado")
            .Parameters.Add("@No_ContadorFitaDetalheEmitida", SqlDbType.Int, 10, "No_ContadorFitaDetalheEmitida")
            .Parameters.Add("@No_ContadorGeralOperacoesNaoFiscais", SqlDbType.Int, 10, "No_ContadorGeralOperacoesNaoFiscais")
            .Parameters.Add("@No_ContadorGeralRelatorioGerencial", SqlDbType.Int, 10, "No_ContadorGeralRelatorioGerencial")
            .Parameters.Add("@No_ContadorOperacaoNaoFiscalCancelada", SqlDbType.Int, 10, "No_ContadorOperacaoNaoFiscalCancelada")
            .Parameters.Add("@No_ContadorReducaoZ", SqlDbType.Int, 10, "No_ContadorReducaoZ")
            .Parameters.Add("@No_ContadorReinicioDeOperacao", SqlDbType.Int, 10, "No_ContadorReinicioDeOperacao")
            ' Declared Int, while the key arguments elsewhere in this class are Byte; every value
            ' from 0 to 255 fits.
            .Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
            .Parameters.Add("@No_ModoEmissaoReducaoZ", SqlDbType.Int, 10, "No_ModoEmissaoReducaoZ")
            .Parameters.Add("@No_OrdemUsuario", SqlDbType.Int, 10, "No_OrdemUsuario")
            ' At most 100 characters are sent; a longer value is truncated.
            .Parameters.Add("@No_Serie", SqlDbType.VarChar, 100, "No_Serie")
            .Parameters.Add("@Qt_ContOperacoes", SqlDbType.Int, 10, "Qt_ContOperacoes")
            .Parameters.Add("@Qt_ContReducoes", SqlDbType.Int, 10, "Qt_ContReducoes")
            ' Tp_T01 to Tp_T20 are Int, while the Al_T and Vl_T series with the same numbering are
            ' Decimal, so only whole numbers within the Int32 range reach these columns.
            .Parameters.Add("@Tp_T01", SqlDbType.Int, 10, "Tp_T01")
            .Parameters.Add("@Tp_T02", SqlDbType.Int, 10, "Tp_T02")
            .Parameters.Add("@Tp_T03", SqlDbType.Int, 10, "Tp_T03")
            .Parameters.Add("@Tp_T04", SqlDbType.Int, 10, "Tp_T04")
            .Parameters.Add("@Tp_T05", SqlDbType.Int, 10, "Tp_T05")
            .Parameters.Add("@Tp_T06", SqlDbType.Int, 10, "Tp_T06")
            .Parameters.Add("@Tp_T07", SqlDbType.Int, 10, "Tp_T07")
            .Parameters.Add("@Tp_T08", SqlDbType.Int, 10, "Tp_T08")
            .Parameters.Add("@Tp_T09", SqlDbType.Int, 10, "Tp_T09")
            .Parameters.Add("@Tp_T10", SqlDbType.Int, 10, "Tp_T10")
            .Parameters.Add("@Tp_T11", SqlDbType.Int, 10, "Tp_T11")
            .Parameters.Add("@Tp_T12", SqlDbType.Int, 10, "Tp_T12")
            .Parameters.Add("@Tp_T13", SqlDbType.Int, 10, "Tp_T13")
            .Parameters.Add("@Tp_T14", SqlDbType.Int, 10, "Tp_T14")
            .Parameters.Add("@Tp_T15", SqlDbType.Int, 10, "Tp_T15")
            .Parameters.Add("@Tp_T16", SqlDbType.Int, 10, "Tp_T16")
            .Parameters.Add("@Tp_T17", SqlDbType.Int, 10, "Tp_T17")
            .Parameters.Add("@Tp_T18", SqlDbType.Int, 10, "Tp_T18")
            .Parameters.Add("@Tp_T19", SqlDbType.Int, 10, "Tp_T19")
            .Parameters.Add("@Tp_T20", SqlDbType.Int, 10, "Tp_T20")
            ' No precision or scale is set, so each value brings its own. 1234.50D goes as
            ' precision 6 and scale 2, and 1234.5D as precision 5 and scale 1. The server then
            ' converts the value to the column's declared type.
            .Parameters.Add("@Vl_AcrescimosICMS", SqlDbType.Decimal, 15, "Vl_AcrescimosICMS")
            .Parameters.Add("@Vl_AcrescimosISS", SqlDbType.Decimal, 15, "Vl_AcrescimosISS")
            .Parameters.Add("@Vl_CancelamentosICMS", SqlDbType.Decimal, 15, "Vl_CancelamentosICMS")
            .Parameters.Add("@Vl_CancelamentosISS", SqlDbType.Decimal, 15, "Vl_CancelamentosISS")
            .Parameters.Add("@Vl_DescontosICMS", SqlDbType.Decimal, 15, "Vl_DescontosICMS")
            .Parameters.Add("@Vl_DescontosISS", SqlDbType.Decimal, 15, "Vl_DescontosISS")
            .Parameters.Add("@Vl_GTotalFinal", SqlDbType.Decimal, 15, "Vl_GTotalFinal")
            .Parameters.Add("@Vl_IsentasICMS", SqlDbType.Decimal, 15, "Vl_IsentasICMS")
            .Parameters.Add("@Vl_IsentasISS", SqlDbType.Decimal, 15, "Vl_IsentasISS")
            .Parameters.Add("@Vl_NaoIncidenciaICMS", SqlDbType.Decimal, 15, "Vl_NaoIncidenciaICMS")
            .Parameters.Add("@Vl_NaoIncidenciaISS", SqlDbType.Decimal, 15, "Vl_NaoIncidenciaISS")
            .Parameters.Add("@Vl_SubTribICMS", SqlDbType.Decimal, 15, "Vl_SubTribICMS")
            .Parameters.Add("@Vl_SubTribISS", SqlDbType.Decimal, 15, "Vl_SubTribISS")
            .Parameters.Add("@Vl_T01", SqlDbType.Decimal, 15, "Vl_T01")
            .Parameters.Add("@Vl_T02", SqlDbType.Decimal, 15, "Vl_T02")
            .Parameters.Add("@Vl_T03", SqlDbType.Decimal, 15, "Vl_T03")
            .Parameters.Add("@Vl_T04", SqlDbType.Decimal, 15, "Vl_T04")
            .Parameters.Add("@Vl_T05", SqlDbType.Decimal, 15, "Vl_T05")
            .Parameters.Add("@Vl_T06", SqlDbType.Decimal, 15, "Vl_T06")
            .Parameters.Add("@Vl_T07", SqlDbType.Decimal, 15, "Vl_T07")
            .Parameters.Add("@Vl_T08", SqlDbType.Decimal, 15, "Vl_T08")
            .Parameters.Add("@Vl_T09", SqlDbType.Decimal, 15, "Vl_T09")
            .Parameters.Add("@Vl_T10", SqlDbType.Decimal, 15, "Vl_T10")
            .Parameters.Add("@Vl_T11", SqlDbType.Decimal, 15, "Vl_T11")
            .Parameters.Add("@Vl_T12", SqlDbType.Decimal, 15, "Vl_T12")
            .Parameters.Add("@Vl_T13", SqlDbType.Decimal, 15, "Vl_T13")
            .Parameters.Add("@Vl_T14", SqlDbType.Decimal, 15, "Vl_T14")
            .Parameters.Add("@Vl_T15", SqlDbType.Decimal, 15, "Vl_T15")
            .Parameters.Add("@Vl_T16", SqlDbType.Decimal, 15, "Vl_T16")
            .Parameters.Add("@Vl_T17", SqlDbType.Decimal, 15, "Vl_T17")
            .Parameters.Add("@Vl_T18", SqlDbType.Decimal, 15, "Vl_T18")
            .Parameters.Add("@Vl_T19", SqlDbType.Decimal, 15, "Vl_T19")
            .Parameters.Add("@Vl_T20", SqlDbType.Decimal, 15, "Vl_T20")
            .Parameters.Add("@Vl_TotalizadorAcrescimosNaoFiscais", SqlDbType.Decimal, 15, "Vl_TotalizadorAcrescimosNaoFiscais")
            .Parameters.Add("@Vl_TotalizadorCancelamentosNaoFiscais", SqlDbType.Decimal, 15, "Vl_TotalizadorCancelamentosNaoFiscais")
            .Parameters.Add("@Vl_TotalizadorDescontosNaoFiscais", SqlDbType.Decimal, 15, "Vl_TotalizadorDescontosNaoFiscais")
            .Parameters.Add("@Vl_TotalizadorSangria", SqlDbType.Decimal, 15, "Vl_TotalizadorSangria")
            .Parameters.Add("@Vl_TotalizadorSuprimento", SqlDbType.Decimal, 15, "Vl_TotalizadorSuprimento")
        End With

        ' The command leaves with every Value unset. SqlClient does not send a parameter whose
        ' Value is Nothing, so running it before _incluir fills all the names would make SQL
        ' Server report a missing parameter.
        Return cmdInsert
    End Function

    ''' <summary>
    ''' Same list, types and sizes as _consultarComandoIncluir. _alterar fetches every one of these
    ''' names, so a column added to the insert must be added here as well.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim strSQL As String
        Dim cmdUpdate As SqlCommand

        ' Fetched without arguments, so the update text does not depend on the ReducaoZBO, and the
        ' full parameter set below is declared on every call whatever the object holds.
        strSQL = ReducaoZDALSQL._consultarSQLUpdate

        cmdUpdate = New SqlCommand(strSQL, conexao)
        With cmdUpdate
            .Parameters.Add("@Al_T01", SqlDbType.Decimal, 15, "Al_T01")
            .Parameters.Add("@Al_T02", SqlDbType.Decimal, 15, "Al_T02")
            .Parameters.Add("@Al_T03", SqlDbType.Decimal, 15, "Al_T03")
            .Parameters.Add("@Al_T04", SqlDbType.Decimal, 15, "Al_T04")
            .Parameters.Add("@Al_T05", SqlDbType.Decimal, 15, "Al_T05")
            .Parameters.Add("@Al_T06", SqlDbType.Decimal, 15, "Al_T06")
            .Parameters.Add("@Al_T07", SqlDbType.Decimal, 15, "Al_T07")
            .Parameters.Add("@Al_T08", SqlDbType.Decimal, 15, "Al_T08")
            .Parameters.Add("@Al_T09", SqlDbType.Decimal, 15, "Al_T09")
            .Parameters.Add("@Al_T10", SqlDbType.Decimal, 15, "Al_T10")
            .Parameters.Add("@Al_T11", SqlDbType.Decimal, 15, "Al_T11")
            .Parameters.Add("@Al_T12", SqlDbType.Decimal, 15, "Al_T12")
            .Parameters.Add("@Al_T13", SqlDbType.Decimal, 15, "Al_T13")
            .Parameters.Add("@Al_T14", SqlDbType.Decimal, 15, "Al_T14")
            .Parameters.Add("@Al_T15", SqlDbType.Decimal, 15, "Al_T15")
            .Parameters.Add("@Al_T16", SqlDbType.Decimal, 15, "Al_T16")
            .Parameters.Add("@Al_T17", SqlDbType.Decimal, 15, "Al_T17")
            .Parameters.Add("@Al_T18", SqlDbType.Decimal, 15, "Al_T18")
            .Parameters.Add("@Al_T19", SqlDbType.Decimal, 15, "Al_T19")
            .Parameters.Add("@Al_T20", SqlDbType.Decimal, 15, "Al_T20")
            ' Same truncation rule as the insert: values past 20 characters are cut.
            .Parameters.Add("@Cd_IEstadualEmpresaUsuariaECF", SqlDbType.VarChar, 20, "Cd_IEstadualEmpresaUsuariaECF")
            ' Only one @Cd_PessoaUsuaria is declared. If the update text uses it both to find the
            ' row and to set the column, one value serves both roles, and the user code of an
            ' existing record cannot change through this command.
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ds_ContadorEspecificoOperacoesNaoFiscais", SqlDbType.VarChar, 120, "Ds_ContadorEspecificoOperacoesNaoFiscais")
            .Parameters.Add("@Ds_ContadorEspecificoRelatoriosGerenciais", SqlDbType.VarChar, 120, "Ds_ContadorEspecificoRelatoriosGerenciais")
            .Parameters.Add("@Ds_LetraIndicativaMemoriaAdicional", SqlDbType.VarChar, 5, "Ds_LetraIndicativaMemoriaAdicional")
            .Parameters.Add("@Ds_MarcaECF", SqlDbType.VarChar, 15, "Ds_MarcaECF")
            .Parameters.Add("@Ds_ModeloECF", SqlDbType.VarChar, 20, "Ds_ModeloECF")
            .Parameters.Add("@Ds_TipoECF", SqlDbType.VarChar, 7, "Ds_TipoECF")
            .Parameters.Add("@Ds_TotalizadoresParciaisNaoSujeitosAoICMS", SqlDbType.VarChar, 392, "Ds_TotalizadoresParciaisNaoSujeitosAoICMS")
            .Parameters.Add("@Ds_VersaoSoftwareBasicoECF", SqlDbType.VarChar, 20, "Ds_VersaoSoftwareBasicoECF")
            .Parameters.Add("@Dt_EmissaoReducaoZ", SqlDbType.DateTime, 10, "Dt_EmissaoReducaoZ")
            .Parameters.Add("@Dt_InstalacaoSoftwareECF", SqlDbType.DateTime, 10, "Dt_InstalacaoSoftwareECF")
            ' The same reasoning applies to the movement date: if the text uses @Dt_Movimento both
            ' to locate and to write, one value does both.
            .Parameters.Add("@Dt_Movimento", SqlDbType.DateTime, 10, "Dt_Movimento")
            .Parameters.Add("@Ic_PermiteDescontoISS", SqlDbType.Bit, 6, "Ic_PermiteDescontoISS")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_Checksum", SqlDbType.Int, 10, "No_Checksum")
            .Parameters.Add("@No_CnpjEmpresaUsuariaECF", SqlDbType.VarChar, 20, "No_CnpjEmpresaUsuariaECF")
            .Parameters.Add("@No_ContadorComprovantesDebitoOuCredito", SqlDbType.Int, 10, "No_ContadorComprovantesDebitoOuCredito")
            .Parameters.Add("@No_ContadorComprovantesDebitoOuCreditoCancelados", SqlDbType.Int, 10, "No_ContadorComprovantesDebitoOuCreditoCancelados")
            .Parameters.Add("@No_ContadorComprovantesDeDebitoOuCreditoNaoEmitidos", SqlDbType.Int, 10, "No_ContadorComprovantesDeDebitoOuCreditoNaoEmitidos")
            .Parameters.Add("@No_ContadorCupomFiscal", SqlDbType.Int, 10, "No_ContadorCupomFiscal")
            .Parameters.Add("@No_ContadorCupomFiscalCancelado", SqlDbType.Int, 10, "No_ContadorCupomFiscalCancelado")
            .Parameters.Add("@No_ContadorFitaDetalheEmitida", SqlDbType.Int, 10, "No_ContadorFitaDetalheEmitida")
            .Parameters.Add("@No_ContadorGeralOperacoesNaoFiscais", SqlDbType.Int, 10, "No_ContadorGeralOperacoesNaoFiscais")
            .Parameters.Add("@No_ContadorGeralRelatorioGerencial", SqlDbType.Int, 10, "No_ContadorGeralRelatorioGerencial")
            .Parameters.Add("@No_ContadorOperacaoNaoFiscalCancelada", SqlDbType.Int, 10, "No_ContadorOperacaoNaoFiscalCancelada")
            .Parameters.Add("@No_ContadorReducaoZ", SqlDbType.Int, 10, "No_ContadorReducaoZ")
            .Parameters.Add("@No_ContadorReinicioDeOperacao", SqlDbType.Int, 10, "No_ContadorReinicioDeOperacao")
            ' Int here as in the insert; the Byte key always fits.
            .Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
            .Parameters.Add("@No_ModoEmissaoReducaoZ", SqlDbType.Int, 10, "No_ModoEmissaoReducaoZ")
            .Parameters.Add("@No_OrdemUsuario", SqlDbType.Int, 10, "No_OrdemUsuario")
            .Parameters.Add("@No_Serie", SqlDbType.VarChar, 100, "No_Serie")
            .Parameters.Add("@Qt_ContOperacoes", SqlDbType.Int, 10, "Qt_ContOperacoes")
            .Parameters.Add("@Qt_ContReducoes", SqlDbType.Int, 10, "Qt_ContReducoes")
            .Parameters.Add("@Tp_T01", SqlDbType.Int, 10, "Tp_T01")
            .Parameters.Add("@Tp_T02", SqlDbType.Int, 10, "Tp_T02")
            .Parameters.Add("@Tp_T03", SqlDbType.Int, 10, "Tp_T03")
            .Parameters.Add("@Tp_T04", SqlDbType.Int, 10, "Tp_T04")
            .Parameters.Add("@Tp_T05", SqlDbType.Int, 10, "Tp_T05")
            .Parameters.Add("@Tp_T06", SqlDbType.Int, 10, "Tp_T06")
            .Parameters.Add("@Tp_T07", SqlDbType.Int, 10, "Tp_T07")
            .Parameters.Add("@Tp_T08", SqlDbType.Int, 10, "Tp_T08")
            .Parameters.Add("@Tp_T09", SqlDbType.Int, 10, "Tp_T09")
            .Parameters.Add("@Tp_T10", SqlDbType.Int, 10, "Tp_T10")
            .Parameters.Add("@Tp_T11", SqlDbType.Int, 10, "Tp_T11")
            .Parameters.Add("@Tp_T12", SqlDbType.Int, 10, "Tp_T12")
            .Parameters.Add("@Tp_T13", SqlDbType.Int, 10, "Tp_T13")
            .Parameters.Add("@Tp_T14", SqlDbType.Int, 10, "Tp_T14")
            .Parameters.Add("@Tp_T15", SqlDbType.Int, 10, "Tp_T15")
            .Parameters.Add("@Tp_T16", SqlDbType.Int, 10, "Tp_T16")
            .Parameters.Add("@Tp_T17", SqlDbType.Int, 10, "Tp_T17")
            .Parameters.Add("@Tp_T18", SqlDbType.Int, 10, "Tp_T18")
            .Parameters.Add("@Tp_T19", SqlDbType.Int, 10, "Tp_T19")
            .Parameters.Add("@Tp_T20", SqlDbType.Int, 10, "Tp_T20")
            .Parameters.Add("@Vl_AcrescimosICMS", SqlDbType.Decimal, 15, "Vl_AcrescimosICMS")
            .Parameters.Add("@Vl_AcrescimosISS", SqlDbType.Decimal, 15, "Vl_AcrescimosISS")
            .Parameters.Add("@Vl_CancelamentosICMS", SqlDbType.Decimal, 15, "Vl_CancelamentosICMS")
            .Parameters.Add("@Vl_CancelamentosISS", SqlDbType.Decimal, 15, "Vl_CancelamentosISS")
            .Parameters.Add("@Vl_DescontosICMS", SqlDbType.Decimal, 15, "Vl_DescontosICMS")
            .Parameters.Add("@Vl_DescontosISS", SqlDbType.Decimal, 15, "Vl_DescontosISS")
            .Parameters.Add("@Vl_GTotalFinal", SqlDbType.Decimal, 15, "Vl_GTotalFinal")
            .Parameters.Add("@Vl_IsentasICMS", SqlDbType.Decimal, 15, "Vl_IsentasICMS")
            .Parameters.Add("@Vl_IsentasISS", SqlDbType.Decimal, 15, "Vl_IsentasISS")
            .Parameters.Add("@Vl_NaoIncidenciaICMS", SqlDbType.Decimal, 15, "Vl_NaoIncidenciaICMS")
            .Parameters.Add("@Vl_NaoIncidenciaISS", SqlDbType.Decimal, 15, "Vl_NaoIncidenciaISS")
            .Parameters.Add("@Vl_SubTribICMS", SqlDbType.Decimal, 15, "Vl_SubTribICMS")
            .Parameters.Add("@Vl_SubTribISS", SqlDbType.Decimal, 15, "Vl_SubTribISS")
            .Parameters.Add("@Vl_T01", SqlDbType.Decimal, 15, "Vl_T01")
            .Parameters.Add("@Vl_T02", SqlDbType.Decimal, 15, "Vl_T02")
            .Parameters.Add("@Vl_T03", SqlDbType.Decimal, 15, "Vl_T03")
            .Parameters.Add("@Vl_T04", SqlDbType.Decimal, 15, "Vl_T04")
            .Parameters.Add("@Vl_T05", SqlDbType.Decimal, 15, "Vl_T05")
            .Parameters.Add("@Vl_T06", SqlDbType.Decimal, 15, "Vl_T06")
            .Parameters.Add("@Vl_T07", SqlDbType.Decimal, 15, "Vl_T07")
            .Parameters.Add("@Vl_T08", SqlDbType.Decimal, 15, "Vl_T08")
            .Parameters.Add("@Vl_T09", SqlDbType.Decimal, 15, "Vl_T09")
            .Parameters.Add("@Vl_T10", SqlDbType.Decimal, 15, "Vl_T10")
            .Parameters.Add("@Vl_T11", SqlDbType.Decimal, 15, "Vl_T11")
            .Parameters.Add("@Vl_T12", SqlDbType.Decimal, 15, "Vl_T12")
            .Parameters.Add("@Vl_T13", SqlDbType.Decimal, 15, "Vl_T13")
            .Parameters.Add("@Vl_T14", SqlDbType.Decimal, 15, "Vl_T14")
            .Parameters.Add("@Vl_T15", SqlDbType.Decimal, 15, "Vl_T15")
            .Parameters.Add("@Vl_T16", SqlDbType.Decimal, 15, "Vl_T16")
            .Parameters.Add("@Vl_T17", SqlDbType.Decimal, 15, "Vl_T17")
            .Parameters.Add("@Vl_T18", SqlDbType.Decimal, 15, "Vl_T18")
            .Parameters.Add("@Vl_T19", SqlDbType.Decimal, 15, "Vl_T19")
            .Parameters.Add("@Vl_T20", SqlDbType.Decimal, 15, "Vl_T20")
            .Parameters.Add("@Vl_TotalizadorAcrescimosNaoFiscais", SqlDbType.Decimal, 15, "Vl_TotalizadorAcrescimosNaoFiscais")
            .Parameters.Add("@Vl_TotalizadorCancelamentosNaoFiscais", SqlDbType.Decimal, 15, "Vl_TotalizadorCancelamentosNaoFiscais")
            .Parameters.Add("@Vl_TotalizadorDescontosNaoFiscais", SqlDbType.Decimal, 15, "Vl_TotalizadorDescontosNaoFiscais")
            .Parameters.Add("@Vl_TotalizadorSangria", SqlDbType.Decimal, 15, "Vl_TotalizadorSangria")
            .Parameters.Add("@Vl_TotalizadorSuprimento", SqlDbType.Decimal, 15, "Vl_TotalizadorSuprimento")
        End With

        ' Returned with no values; _alterar must assign every name before ExecuteNonQuery, for the
        ' same unsupplied-parameter reason as the insert command.
        Return cmdUpdate
    End Function

    ''' <summary>
    ''' Declares only the three key parameters; _excluir assigns their values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, _
                                             ByRef CdPessoaUsuaria As Integer, _
                                             ByRef DtMovimento As DateTime, _
                                             ByRef NoImpressora As Byte _
                                             ) As System.Data.Common.DbCommand
        Dim strSQL As String
        Dim cmdDelete As SqlCommand

        ' The delete text is fixed, so the parameter set is too. _excluir therefore assigns all
        ' three on every call instead of leaving defaults out as the lookups do.
        strSQL = ReducaoZDALSQL._consultarSQLDelete

        cmdDelete = New SqlCommand(strSQL, conexao)
        With cmdDelete
            ' Int matches the Integer user code exactly, so every code fits and 0 is sent as 0.
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            ' A DateTime parameter cannot carry DateTime.MinValue; that value fails when the
            ' command runs.
            .Parameters.Add("@Dt_Movimento", SqlDbType.DateTime, 10, "Dt_Movimento")
            .Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
        End With

        ' Returned with the three parameters empty; _excluir sets their values before the command
        ' runs.
        Return cmdDelete
    End Function

    ''' <summary>
    ''' Declares the key parameters, with underscore names, for the record checksum update;
    ''' _atualizarCheckSumDeRegistroPAF always assigns all three, using NULL for defaults.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection _
                                                        ) As System.Data.Common.DbCommand
        Dim strSQL As String
        Dim cmdUpdate As SqlCommand

        ' Any result set the text produces is discarded, since _atualizarCheckSumDeRegistroPAF
        ' runs this command with ExecuteNonQuery.
        strSQL = ReducaoZDALSQL._selectUpDateCheckSumDeRegistroPAFSQL

        cmdUpdate = New SqlCommand(strSQL, conexao)
        With cmdUpdate
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Dt_Movimento", SqlDbType.DateTime, 10, "Dt_Movimento")
            ' Declared Int here, while _validarCheckSumDeRegistroPAF declares the same name as
            ' BigInt. Each command carries its own declaration, so the two need not agree.
            .Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
        End With

        Return cmdUpdate
    End Function

    ''' <summary>
    ''' No parameters are declared. If _selectUpDateCheckSumDeTabelaPAFSQL referenced any variable,
    ''' SQL Server would reject the batch as undeclared.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection _
                                                        ) As System.Data.Common.DbCommand
        Dim strSQL As String
        Dim cmdUpdate As SqlCommand

        ' Fixed text with no parameters; any rows or result sets it produces are dropped by the
        ' ExecuteNonQuery in _atualizarCheckSumDeTabelaPAF.
        strSQL = ReducaoZDALSQL._selectUpDateCheckSumDeTabelaPAFSQL

        cmdUpdate = New SqlCommand(strSQL, conexao)

        ' The command is bound to conexao with an empty Parameters collection, so the caller's
        ' ExecuteNonQuery sends the text alone.
        Return cmdUpdate
    End Function

End Class
