' Builds, as plain text, the SQL Server statements for the ReducaoZ table. These are reads with
' optional filters, plus a full-row insert, update and delete keyed on Cd_PessoaUsuaria,
' Dt_Movimento and No_Impressora, plus statements that store and check integrity values. Nothing
' runs here: each Shared function returns a string with @-named placeholders that the caller must
' bind before executing it. The select builders share one pattern, appending a WHERE condition
' only for arguments that differ from their type's default and using a local flag to choose
' between WHERE and And. Integrity works on two levels: a per-row BINARY_CHECKSUM over a fixed
' literal and column list kept in No_CheckSum, and a table value in CheckSumTabela equal to a row
' count, each with a validating select that returns 0 when they agree, so the needed order is
' write, then refresh the row and table values, then validate.
Imports System.Text
''' <summary>
''' Holds no fields, only Shared functions that build strings, so callers use it without an instance
''' and one call cannot affect another; being Friend, it is reachable only inside its own assembly.
''' </summary>
Friend Class ReducaoZDALSQL


#Region "InstructionsSQL"


    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim sql As New StringBuilder

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns the full-width select over ReducaoZ: the stored columns, four CASE descriptions and
    ''' a whole-row checksum, followed by zero to three filter conditions. For example,
    ''' CdPessoaUsuaria = 5, DtMovimento left as Nothing and NoImpressora = 2 give a WHERE on user
    ''' and printer joined by And, with no date condition. The argument values never enter the text;
    ''' they only decide which placeholders are written.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Int32 = 0,
                                               Optional ByVal DtMovimento As Date = Nothing,
                                               Optional ByVal NoImpressora As Byte = 0) As String

        ' Each fragment goes through AppendLine, so every piece ends with a line break; those
        ' breaks are what keep keywords such as WHERE and And apart from the conditions written on
        ' the following lines.
        Dim sql As New StringBuilder
        ' Nothing for a Boolean is False. It stays False until the first filter writes WHERE, so
        ' every later filter is joined with And instead.
        Dim ListadeWhere As Boolean = Nothing

        ' The three key columns come first, and the rest follow in name order by prefix: Al_, Cd_,
        ' Ds_, Dt_, Ic_, No_, Qt_, Tp_ and finally Vl_.
        sql.AppendLine("SELECT ")
        sql.AppendLine("       ReducaoZ.Cd_PessoaUsuaria,")
        sql.AppendLine("       ReducaoZ.Dt_Movimento,")
        sql.AppendLine("       ReducaoZ.No_Impressora,")
        ' Al_, Tp_ and Vl_ each come in twenty columns numbered T01 to T20; the record checksum
        ' statements read them as Tp_, Vl_, Al_ triples sharing a number, starting with T01.
        sql.AppendLine("       ReducaoZ.Al_T01,")
        sql.AppendLine("       ReducaoZ.Al_T02,")
        sql.AppendLine("       ReducaoZ.Al_T03,")
        sql.AppendLine("       ReducaoZ.Al_T04,")
        sql.AppendLine("       ReducaoZ.Al_T05,")
        sql.AppendLine("       ReducaoZ.Al_T06,")
        sql.AppendLine("       ReducaoZ.Al_T07,")
        sql.AppendLine("       ReducaoZ.Al_T08,")
        sql.AppendLine("       ReducaoZ.Al_T09,")
        sql.AppendLine("       ReducaoZ.Al_T10,")
        sql.AppendLine("       ReducaoZ.Al_T11,")
        sql.AppendLine("       ReducaoZ.Al_T12,")
        sql.AppendLine("       ReducaoZ.Al_T13,")
        sql.AppendLine("       ReducaoZ.Al_T14,")
        sql.AppendLine("       ReducaoZ.Al_T15,")
        sql.AppendLine("       ReducaoZ.Al_T16,")
        sql.AppendLine("       ReducaoZ.Al_T17,")
        sql.AppendLine("       ReducaoZ.Al_T18,")
        sql.AppendLine("       ReducaoZ.Al_T19,")
        sql.AppendLine("       ReducaoZ.Al_T20,")
        sql.AppendLine("       ReducaoZ.Cd_IEstadualEmpresaUsuariaECF,")
        sql.AppendLine("       ReducaoZ.Ds_ContadorEspecificoOperacoesNaoFiscais,")
        sql.AppendLine("       ReducaoZ.Ds_ContadorEspecificoRelatoriosGerenciais,")
        sql.AppendLine("       ReducaoZ.Ds_LetraIndicativaMemoriaAdicional,")
        sql.AppendLine("       ReducaoZ.Ds_MarcaECF,")
        sql.AppendLine("       ReducaoZ.Ds_ModeloECF,")
        sql.AppendLine("       ReducaoZ.Ds_TipoECF,")
        sql.AppendLine("       ReducaoZ.Ds_TotalizadoresParciaisNaoSujeitosAoICMS,")
        sql.AppendLine("       ReducaoZ.Ds_VersaoSoftwareBasicoECF,")
        sql.AppendLine("       ReducaoZ.Dt_EmissaoReducaoZ,")
        sql.AppendLine("       ReducaoZ.Dt_InstalacaoSoftwareECF,")
        sql.AppendLine("       ReducaoZ.Ic_PermiteDescontoISS,")
        sql.AppendLine("       ReducaoZ.Ic_Sincronizado,")
        sql.AppendLine("       ReducaoZ.No_Checksum,")
        sql.AppendLine("       ReducaoZ.No_CnpjEmpresaUsuariaECF,")
        sql.AppendLine("       ReducaoZ.No_ContadorComprovantesDebitoOuCredito,")
        sql.AppendLine("       ReducaoZ.No_ContadorComprovantesDebitoOuCreditoCancelados,")
        sql.AppendLine("       ReducaoZ.No_ContadorComprovantesDeDebitoOuCreditoNaoEmitidos,")
        sql.AppendLine("       ReducaoZ.No_ContadorCupomFiscal,")
        sql.AppendLine("       ReducaoZ.No_ContadorCupomFiscalCancelado,")
        sql.AppendLine("       ReducaoZ.No_ContadorFitaDetalheEmitida,")
        sql.AppendLine("       ReducaoZ.No_ContadorGeralOperacoesNaoFiscais,")
        sql.AppendLine("       ReducaoZ.No_ContadorGeralRelatorioGerencial,")
        sql.AppendLine("       ReducaoZ.No_ContadorOperacaoNaoFiscalCancelada,")
        sql.AppendLine("       ReducaoZ.No_ContadorReducaoZ,")
        sql.AppendLine("       ReducaoZ.No_ContadorReinicioDeOperacao,")
        sql.AppendLine("       ReducaoZ.No_ModoEmissaoReducaoZ,")
        sql.AppendLine("       ReducaoZ.No_OrdemUsuario,")
        sql.AppendLine("       ReducaoZ.No_Serie,")
        sql.AppendLine("       ReducaoZ.Qt_ContOperacoes,")
        sql.AppendLine("       ReducaoZ.Qt_ContReducoes,")
        sql.AppendLine("       ReducaoZ.Tp_T01,")
        sql.AppendLine("       ReducaoZ.Tp_T02,")
        sql.AppendLine("       ReducaoZ.Tp_T03,")
        sql.AppendLine("       ReducaoZ.Tp_T04,")
        sql.AppendLine("       ReducaoZ.Tp_T05,")
        sql.AppendLine("       ReducaoZ.Tp_T06,")
        sql.AppendLine("       ReducaoZ.Tp_T07,")
        sql.AppendLine("       ReducaoZ.Tp_T08,")
        sql.AppendLine("       ReducaoZ.Tp_T09,")
        sql.AppendLine("       ReducaoZ.Tp_T10,")
        sql.AppendLine("       ReducaoZ.Tp_T11,")
        sql.AppendLine("       ReducaoZ.Tp_T12,")
        sql.AppendLine("       ReducaoZ.Tp_T13,")
        sql.AppendLine("       ReducaoZ.Tp_T14,")
        sql.AppendLine("       ReducaoZ.Tp_T15,")
        sql.AppendLine("       ReducaoZ.Tp_T16,")
        sql.AppendLine("       ReducaoZ.Tp_T17,")
        sql.AppendLine("       ReducaoZ.Tp_T18,")
        sql.AppendLine("       ReducaoZ.Tp_T19,")
        sql.AppendLine("       ReducaoZ.Tp_T20,")
        sql.AppendLine("       ReducaoZ.Vl_AcrescimosICMS,")
        sql.AppendLine("       ReducaoZ.Vl_AcrescimosISS,")
        sql.AppendLine("       ReducaoZ.Vl_CancelamentosICMS,")
        sql.AppendLine("       ReducaoZ.Vl_CancelamentosISS,")
        sql.AppendLine("       ReducaoZ.Vl_DescontosICMS,")
        sql.AppendLine("       ReducaoZ.Vl_DescontosISS,")
        sql.AppendLine("       ReducaoZ.Vl_GTotalFinal,")
        sql.AppendLine("       ReducaoZ.Vl_IsentasICMS,")
        sql.AppendLine("       ReducaoZ.Vl_IsentasISS,")
        sql.AppendLine("       ReducaoZ.Vl_NaoIncidenciaICMS,")
        sql.AppendLine("       ReducaoZ.Vl_NaoIncidenciaISS,")
        sql.AppendLine("       ReducaoZ.Vl_SubTribICMS,")
        sql.AppendLine("       ReducaoZ.Vl_SubTribISS,")
        sql.AppendLine("       ReducaoZ.Vl_T01,")
        sql.AppendLine("       ReducaoZ.Vl_T02,")
        sql.AppendLine("       ReducaoZ.Vl_T03,")
        sql.AppendLine("       ReducaoZ.Vl_T04,")
        sql.AppendLine("       ReducaoZ.Vl_T05,")
        sql.AppendLine("       ReducaoZ.Vl_T06,")
        sql.AppendLine("       ReducaoZ.Vl_T07,")
        sql.AppendLine("       ReducaoZ.Vl_T08,")
        sql.AppendLine("       ReducaoZ.Vl_T09,")
        sql.AppendLine("       ReducaoZ.Vl_T10,")
        sql.AppendLine("       ReducaoZ.Vl_T11,")
        sql.AppendLine("       ReducaoZ.Vl_T12,")
        sql.AppendLine("       ReducaoZ.Vl_T13,")
        sql.AppendLine("       ReducaoZ.Vl_T14,")
        sql.AppendLine("       ReducaoZ.Vl_T15,")
        sql.AppendLine("       ReducaoZ.Vl_T16,")
        sql.AppendLine("       ReducaoZ.Vl_T17,")
        sql.AppendLine("       ReducaoZ.Vl_T18,")
        sql.AppendLine("       ReducaoZ.Vl_T19,")
        sql.AppendLine("       ReducaoZ.Vl_T20,")
        sql.AppendLine("       ReducaoZ.Vl_TotalizadorAcrescimosNaoFiscais,")
        sql.AppendLine("       ReducaoZ.Vl_TotalizadorCancelamentosNaoFiscais,")
        sql.AppendLine("       ReducaoZ.Vl_TotalizadorDescontosNaoFiscais,")
        sql.AppendLine("       ReducaoZ.Vl_TotalizadorSangria,")
        ' Still ends with a comma because the derived description columns and the checksum alias
        ' follow; only the final item before FROM goes without one.
        sql.AppendLine("       ReducaoZ.Vl_TotalizadorSuprimento,")
        ' Only totalizers 17 to 20 get a description column. Type 0 reads as ICMS, 1 as ISS, and
        ' any other value, including NULL, gives an empty string.
        sql.AppendLine("       Case Tp_T17 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T17,")
        sql.AppendLine("       Case Tp_T18 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T18,")
        sql.AppendLine("       Case Tp_T19 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T19,")
        sql.AppendLine("       Case Tp_T20 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T20,")
        ' BINARY_CHECKSUM(*) covers every column of the ReducaoZ row, the stored No_Checksum and
        ' Ic_Sincronizado included. Writing any column, even just the sync flag, therefore changes
        ' this value. It shares its name with the stored ReducaoZ.No_Checksum selected above, so
        ' readers going by name may pick up either column.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ' Only one table is read, so the unqualified Tp_T17 to Tp_T20 in the CASE expressions and
        ' the * in BINARY_CHECKSUM(*) all resolve to ReducaoZ.
        sql.AppendLine("FROM   ReducaoZ")

        ' An Int32 used as a condition is True for any nonzero value, negative ones included. A
        ' zero user code therefore means "no filter", and rows with user 0 cannot be selected on
        ' their own.
        If CdPessoaUsuaria Then
            ' With CdPessoaUsuaria = 5 and a date set, this block writes WHERE and sets the flag,
            ' then the date block sees the flag and writes And, giving the lines WHERE, the user
            ' condition, And, the date condition. All three blocks follow this shape, which keeps
            ' a second WHERE, or an And with no WHERE before it, out of the text.
            If Not ListadeWhere Then
                sql.AppendLine("WHERE    ")
                ListadeWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            ' The value is not in the text; whenever this line is written the caller has to bind a
            ' parameter named @CdPessoaUsuaria, or SQL Server rejects the statement for an
            ' undeclared variable.
            sql.AppendLine("ReducaoZ.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' Nothing for a Date is the minimum DateTime value. Only that exact date disables the
        ' filter; any other date, time part included, is compared exactly against Dt_Movimento.
        If DtMovimento <> Nothing Then
            ' When CdPessoaUsuaria is 0 this block is the first to find the flag False, so it
            ' opens the clause itself, producing WHERE followed only by the date condition.
            If Not ListadeWhere Then
                sql.AppendLine("WHERE    ")
                ListadeWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            ' The placeholder is spelled @DtMovimento in all four filtering select builders, as
            ' are @CdPessoaUsuaria and @NoImpressora, so one set of filter parameters can be
            ' reused across them.
            sql.AppendLine("ReducaoZ.Dt_Movimento=@DtMovimento")
        End If

        ' A Byte is True when nonzero, so printer number 0 means "all printers" and cannot be
        ' filtered on by itself.
        If NoImpressora Then
            ' The printer condition may be the only one, as when the user code is 0 and the date
            ' is Nothing; then this block writes WHERE and the printer condition alone.
            If Not ListadeWhere Then
                sql.AppendLine("WHERE    ")
                ListadeWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            ' With all three filters set, the text ends with three conditions joined by two And
            ' lines, and the caller must bind all three placeholders.
            sql.AppendLine("ReducaoZ.No_Impressora=@NoImpressora")
        End If

        ' With all three arguments at their defaults no WHERE is written and the statement returns
        ' every row of ReducaoZ.
        Return sql.ToString

    End Function

    ''' <summary>
    ''' Builds the same statement as _consultarSQLSelect, but all three arguments must be supplied.
    ''' The same default-means-no-filter rule still applies. The two column lists must be kept
    ''' identical when columns are added, or callers of the two methods will see different shapes.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32,
                                               ByRef DtMovimento As Date,
                                               ByRef NoImpressora As Byte) As String

        ' The ByRef parameters here, and in the two builders that follow, are only read and never
        ' assigned, so the caller's variables come back unchanged.
        Dim sql As New StringBuilder
        Dim ListadeWhere As Boolean = Nothing

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ReducaoZ.Cd_PessoaUsuaria,")
        sql.AppendLine("       ReducaoZ.Dt_Movimento,")
        sql.AppendLine("       ReducaoZ.No_Impressora,")
        sql.AppendLine("       ReducaoZ.Al_T01,")
        sql.AppendLine("       ReducaoZ.Al_T02,")
        sql.AppendLine("       ReducaoZ.Al_T03,")
        sql.AppendLine("       ReducaoZ.Al_T04,")
        sql.AppendLine("       ReducaoZ.Al_T05,")
        sql.AppendLine("       ReducaoZ.Al_T06,")
        sql.AppendLine("       ReducaoZ.Al_T07,")
        sql.AppendLine("       ReducaoZ.Al_T08,")
        sql.AppendLine("       ReducaoZ.Al_T09,")
        sql.AppendLine("       ReducaoZ.Al_T10,")
        sql.AppendLine("       ReducaoZ.Al_T11,")
        sql.AppendLine("       ReducaoZ.Al_T12,")
        sql.AppendLine("       ReducaoZ.Al_T13,")
        sql.AppendLine("       ReducaoZ.Al_T14,")
        sql.AppendLine("       ReducaoZ.Al_T15,")
        sql.AppendLine("       ReducaoZ.Al_T16,")
        sql.AppendLine("       ReducaoZ.Al_T17,")
        sql.AppendLine("       ReducaoZ.Al_T18,")
        sql.AppendLine("       ReducaoZ.Al_T19,")
        sql.AppendLine("       ReducaoZ.Al_T20,")
        sql.AppendLine("       ReducaoZ.Cd_IEstadualEmpresaUsuariaECF,")
        sql.AppendLine("       ReducaoZ.Ds_ContadorEspecificoOperacoesNaoFiscais,")
        sql.AppendLine("       ReducaoZ.Ds_ContadorEspecificoRelatoriosGerenciais,")
        sql.AppendLine("       ReducaoZ.Ds_LetraIndicativaMemoriaAdicional,")
        sql.AppendLine("       ReducaoZ.Ds_MarcaECF,")
        sql.AppendLine("       ReducaoZ.Ds_ModeloECF,")
        sql.AppendLine("       ReducaoZ.Ds_TipoECF,")
        sql.AppendLine("       ReducaoZ.Ds_TotalizadoresParciaisNaoSujeitosAoICMS,")
        sql.AppendLine("       ReducaoZ.Ds_VersaoSoftwareBasicoECF,")
        sql.AppendLine("       ReducaoZ.Dt_EmissaoReducaoZ,")
        sql.AppendLine("       ReducaoZ.Dt_InstalacaoSoftwareECF,")
        sql.AppendLine("       ReducaoZ.Ic_PermiteDescontoISS,")
        sql.AppendLine("       ReducaoZ.Ic_Sincronizado,")
        sql.AppendLine("       ReducaoZ.No_Checksum,")
        sql.AppendLine("       ReducaoZ.No_CnpjEmpresaUsuariaECF,")
        sql.AppendLine("       ReducaoZ.No_ContadorComprovantesDebitoOuCredito,")
        sql.AppendLine("       ReducaoZ.No_ContadorComprovantesDebitoOuCreditoCancelados,")
        sql.AppendLine("       ReducaoZ.No_ContadorComprovantesDeDebitoOuCreditoNaoEmitidos,")
        sql.AppendLine("       ReducaoZ.No_ContadorCupomFiscal,")
        sql.AppendLine("       ReducaoZ.No_ContadorCupomFiscalCancelado,")
        sql.AppendLine("       ReducaoZ.No_ContadorFitaDetalheEmitida,")
        sql.AppendLine("       ReducaoZ.No_ContadorGeralOperacoesNaoFiscais,")
        sql.AppendLine("       ReducaoZ.No_ContadorGeralRelatorioGerencial,")
        sql.AppendLine("       ReducaoZ.No_ContadorOperacaoNaoFiscalCancelada,")
        sql.AppendLine("       ReducaoZ.No_ContadorReducaoZ,")
        sql.AppendLine("       ReducaoZ.No_ContadorReinicioDeOperacao,")
        sql.AppendLine("       ReducaoZ.No_ModoEmissaoReducaoZ,")
        sql.AppendLine("       ReducaoZ.No_OrdemUsuario,")
        sql.AppendLine("       ReducaoZ.No_Serie,")
        sql.AppendLine("       ReducaoZ.Qt_ContOperacoes,")
        sql.AppendLine("       ReducaoZ.Qt_ContReducoes,")
        sql.AppendLine("       ReducaoZ.Tp_T01,")
        sql.AppendLine("       ReducaoZ.Tp_T02,")
        sql.AppendLine("       ReducaoZ.Tp_T03,")
        sql.AppendLine("       ReducaoZ.Tp_T04,")
        sql.AppendLine("       ReducaoZ.Tp_T05,")
        sql.AppendLine("       ReducaoZ.Tp_T06,")
        sql.AppendLine("       ReducaoZ.Tp_T07,")
        sql.AppendLine("       ReducaoZ.Tp_T08,")
        sql.AppendLine("       ReducaoZ.Tp_T09,")
        sql.AppendLine("       ReducaoZ.Tp_T10,")
        sql.AppendLine("       ReducaoZ.Tp_T11,")
        sql.AppendLine("       ReducaoZ.Tp_T12,")
        sql.AppendLine("       ReducaoZ.Tp_T13,")
        sql.AppendLine("       ReducaoZ.Tp_T14,")
        sql.AppendLine("       ReducaoZ.Tp_T15,")
        sql.AppendLine("       ReducaoZ.Tp_T16,")
        sql.AppendLine("       ReducaoZ.Tp_T17,")
        sql.AppendLine("       ReducaoZ.Tp_T18,")
        sql.AppendLine("       ReducaoZ.Tp_T19,")
        sql.AppendLine("       ReducaoZ.Tp_T20,")
        sql.AppendLine("       ReducaoZ.Vl_AcrescimosICMS,")
        sql.AppendLine("       ReducaoZ.Vl_AcrescimosISS,")
        sql.AppendLine("       ReducaoZ.Vl_CancelamentosICMS,")
        sql.AppendLine("       ReducaoZ.Vl_CancelamentosISS,")
        sql.AppendLine("       ReducaoZ.Vl_DescontosICMS,")
        sql.AppendLine("       ReducaoZ.Vl_DescontosISS,")
        sql.AppendLine("       ReducaoZ.Vl_GTotalFinal,")
        sql.AppendLine("       ReducaoZ.Vl_IsentasICMS,")
        sql.AppendLine("       ReducaoZ.Vl_IsentasISS,")
        sql.AppendLine("       ReducaoZ.Vl_NaoIncidenciaICMS,")
        sql.AppendLine("       ReducaoZ.Vl_NaoIncidenciaISS,")
        sql.AppendLine("       ReducaoZ.Vl_SubTribICMS,")
        sql.AppendLine("       ReducaoZ.Vl_SubTribISS,")
        sql.AppendLine("       ReducaoZ.Vl_T01,")
        sql.AppendLine("       ReducaoZ.Vl_T02,")
        sql.AppendLine("       ReducaoZ.Vl_T03,")
        sql.AppendLine("       ReducaoZ.Vl_T04,")
        sql.AppendLine("       ReducaoZ.Vl_T05,")
        sql.AppendLine("       ReducaoZ.Vl_T06,")
        sql.AppendLine("       ReducaoZ.Vl_T07,")
        sql.AppendLine("       ReducaoZ.Vl_T08,")
        sql.AppendLine("       ReducaoZ.Vl_T09,")
        sql.AppendLine("       ReducaoZ.Vl_T10,")
        sql.AppendLine("       ReducaoZ.Vl_T11,")
        sql.AppendLine("       ReducaoZ.Vl_T12,")
        sql.AppendLine("       ReducaoZ.Vl_T13,")
        sql.AppendLine("       ReducaoZ.Vl_T14,")
        sql.AppendLine("       ReducaoZ.Vl_T15,")
        sql.AppendLine("       ReducaoZ.Vl_T16,")
        sql.AppendLine("       ReducaoZ.Vl_T17,")
        sql.AppendLine("       ReducaoZ.Vl_T18,")
        sql.AppendLine("       ReducaoZ.Vl_T19,")
        sql.AppendLine("       ReducaoZ.Vl_T20,")
        sql.AppendLine("       ReducaoZ.Vl_TotalizadorAcrescimosNaoFiscais,")
        sql.AppendLine("       ReducaoZ.Vl_TotalizadorCancelamentosNaoFiscais,")
        sql.AppendLine("       ReducaoZ.Vl_TotalizadorDescontosNaoFiscais,")
        sql.AppendLine("       ReducaoZ.Vl_TotalizadorSangria,")
        sql.AppendLine("       ReducaoZ.Vl_TotalizadorSuprimento,")
        sql.AppendLine("       Case Tp_T17 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T17,")
        sql.AppendLine("       Case Tp_T18 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T18,")
        sql.AppendLine("       Case Tp_T19 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T19,")
        sql.AppendLine("       Case Tp_T20 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T20,")
        ' This alias is computed at read time over the whole row, while the stored
        ' ReducaoZ.No_Checksum comes from the literal and listed columns in
        ' _selectUpDateCheckSumDeRegistroPAFSQL; they are built from different inputs and cannot
        ' be expected to agree.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ReducaoZ")

        ' Zero user code skips this filter, just as in _consultarSQLSelect.
        If CdPessoaUsuaria Then
            If Not ListadeWhere Then
                sql.AppendLine("WHERE    ")
                ListadeWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ReducaoZ.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' Passing the default Date drops the date filter even though the argument is required.
        If DtMovimento <> Nothing Then
            If Not ListadeWhere Then
                sql.AppendLine("WHERE    ")
                ListadeWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ReducaoZ.Dt_Movimento=@DtMovimento")
        End If

        ' A printer number of 0 leaves the printer column unfiltered here as well, exactly as in
        ' _consultarSQLSelect.
        If NoImpressora Then
            If Not ListadeWhere Then
                sql.AppendLine("WHERE    ")
                ListadeWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ReducaoZ.No_Impressora=@NoImpressora")
        End If

        ' With every argument at its default the returned text selects the whole table, the same
        ' as _consultarSQLSelect called with no arguments at all.
        Return sql.ToString

    End Function

    ''' <summary>
    ''' Used to test whether matching rows exist, with the same optional filters. This list puts
    ''' Cd_PessoaUsuaria first and moves Dt_Movimento and No_Impressora further down. It has no
    ''' derived description or checksum columns, so results must be read by column name, not by
    ''' position, if code is shared with the other selects.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32,
                                               ByRef DtMovimento As Date,
                                               ByRef NoImpressora As Byte) As String

        Dim sql As New StringBuilder
        Dim ListadeWhere As Boolean = Nothing

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ReducaoZ.Cd_PessoaUsuaria,")
        sql.AppendLine("       ReducaoZ.Al_T01,")
        sql.AppendLine("       ReducaoZ.Al_T02,")
        sql.AppendLine("       ReducaoZ.Al_T03,")
        sql.AppendLine("       ReducaoZ.Al_T04,")
        sql.AppendLine("       ReducaoZ.Al_T05,")
        sql.AppendLine("       ReducaoZ.Al_T06,")
        sql.AppendLine("       ReducaoZ.Al_T07,")
        sql.AppendLine("       ReducaoZ.Al_T08,")
        sql.AppendLine("       ReducaoZ.Al_T09,")
        sql.AppendLine("       ReducaoZ.Al_T10,")
        sql.AppendLine("       ReducaoZ.Al_T11,")
        sql.AppendLine("       ReducaoZ.Al_T12,")
        sql.AppendLine("       ReducaoZ.Al_T13,")
        sql.AppendLine("       ReducaoZ.Al_T14,")
        sql.AppendLine("       ReducaoZ.Al_T15,")
        sql.AppendLine("       ReducaoZ.Al_T16,")
        sql.AppendLine("       ReducaoZ.Al_T17,")
        sql.AppendLine("       ReducaoZ.Al_T18,")
        sql.AppendLine("       ReducaoZ.Al_T19,")
        sql.AppendLine("       ReducaoZ.Al_T20,")
        sql.AppendLine("       ReducaoZ.Cd_IEstadualEmpresaUsuariaECF,")
        sql.AppendLine("       ReducaoZ.Ds_ContadorEspecificoOperacoesNaoFiscais,")
        sql.AppendLine("       ReducaoZ.Ds_ContadorEspecificoRelatoriosGerenciais,")
        sql.AppendLine("       ReducaoZ.Ds_LetraIndicativaMemoriaAdicional,")
        sql.AppendLine("       ReducaoZ.Ds_MarcaECF,")
        sql.AppendLine("       ReducaoZ.Ds_ModeloECF,")
        sql.AppendLine("       ReducaoZ.Ds_TipoECF,")
        sql.AppendLine("       ReducaoZ.Ds_TotalizadoresParciaisNaoSujeitosAoICMS,")
        sql.AppendLine("       ReducaoZ.Ds_VersaoSoftwareBasicoECF,")
        sql.AppendLine("       ReducaoZ.Dt_EmissaoReducaoZ,")
        sql.AppendLine("       ReducaoZ.Dt_InstalacaoSoftwareECF,")
        sql.AppendLine("       ReducaoZ.Dt_Movimento,")
        sql.AppendLine("       ReducaoZ.Ic_PermiteDescontoISS,")
        sql.AppendLine("       ReducaoZ.Ic_Sincronizado,")
        ' No computed checksum alias follows in this list, so a reader asking for No_Checksum by
        ' name here gets only the stored value.
        sql.AppendLine("       ReducaoZ.No_Checksum,")
        sql.AppendLine("       ReducaoZ.No_CnpjEmpresaUsuariaECF,")
        sql.AppendLine("       ReducaoZ.No_ContadorComprovantesDebitoOuCredito,")
        sql.AppendLine("       ReducaoZ.No_ContadorComprovantesDebitoOuCreditoCancelados,")
        sql.AppendLine("       ReducaoZ.No_ContadorComprovantesDeDebitoOuCreditoNaoEmitidos,")
        sql.AppendLine("       ReducaoZ.No_ContadorCupomFiscal,")
        sql.AppendLine("       ReducaoZ.No_ContadorCupomFiscalCancelado,")
        sql.AppendLine("       ReducaoZ.No_ContadorFitaDetalheEmitida,")
        sql.AppendLine("       ReducaoZ.No_ContadorGeralOperacoesNaoFiscais,")
        sql.AppendLine("       ReducaoZ.No_ContadorGeralRelatorioGerencial,")
        sql.AppendLine("       ReducaoZ.No_ContadorOperacaoNaoFiscalCancelada,")
        sql.AppendLine("       ReducaoZ.No_ContadorReducaoZ,")
        sql.AppendLine("       ReducaoZ.No_ContadorReinicioDeOperacao,")
        sql.AppendLine("       ReducaoZ.No_Impressora,")
        sql.AppendLine("       ReducaoZ.No_ModoEmissaoReducaoZ,")
        sql.AppendLine("       ReducaoZ.No_OrdemUsuario,")
        sql.AppendLine("       ReducaoZ.No_Serie,")
        sql.AppendLine("       ReducaoZ.Qt_ContOperacoes,")
        sql.AppendLine("       ReducaoZ.Qt_ContReducoes,")
        sql.AppendLine("       ReducaoZ.Tp_T01,")
        sql.AppendLine("       ReducaoZ.Tp_T02,")
        sql.AppendLine("       ReducaoZ.Tp_T03,")
        sql.AppendLine("       ReducaoZ.Tp_T04,")
        sql.AppendLine("       ReducaoZ.Tp_T05,")
        sql.AppendLine("       ReducaoZ.Tp_T06,")
        sql.AppendLine("       ReducaoZ.Tp_T07,")
        sql.AppendLine("       ReducaoZ.Tp_T08,")
        sql.AppendLine("       ReducaoZ.Tp_T09,")
        sql.AppendLine("       ReducaoZ.Tp_T10,")
        sql.AppendLine("       ReducaoZ.Tp_T11,")
        sql.AppendLine("       ReducaoZ.Tp_T12,")
        sql.AppendLine("       ReducaoZ.Tp_T13,")
        sql.AppendLine("       ReducaoZ.Tp_T14,")
        sql.AppendLine("       ReducaoZ.Tp_T15,")
        sql.AppendLine("       ReducaoZ.Tp_T16,")
        sql.AppendLine("       ReducaoZ.Tp_T17,")
        sql.AppendLine("       ReducaoZ.Tp_T18,")
        sql.AppendLine("       ReducaoZ.Tp_T19,")
        sql.AppendLine("       ReducaoZ.Tp_T20,")
        sql.AppendLine("       ReducaoZ.Vl_AcrescimosICMS,")
        sql.AppendLine("       ReducaoZ.Vl_AcrescimosISS,")
        sql.AppendLine("       ReducaoZ.Vl_CancelamentosICMS,")
        sql.AppendLine("       ReducaoZ.Vl_CancelamentosISS,")
        sql.AppendLine("       ReducaoZ.Vl_DescontosICMS,")
        sql.AppendLine("       ReducaoZ.Vl_DescontosISS,")
        sql.AppendLine("       ReducaoZ.Vl_GTotalFinal,")
        sql.AppendLine("       ReducaoZ.Vl_IsentasICMS,")
        sql.AppendLine("       ReducaoZ.Vl_IsentasISS,")
        sql.AppendLine("       ReducaoZ.Vl_NaoIncidenciaICMS,")
        sql.AppendLine("       ReducaoZ.Vl_NaoIncidenciaISS,")
        sql.AppendLine("       ReducaoZ.Vl_SubTribICMS,")
        sql.AppendLine("       ReducaoZ.Vl_SubTribISS,")
        sql.AppendLine("       ReducaoZ.Vl_T01,")
        sql.AppendLine("       ReducaoZ.Vl_T02,")
        sql.AppendLine("       ReducaoZ.Vl_T03,")
        sql.AppendLine("       ReducaoZ.Vl_T04,")
        sql.AppendLine("       ReducaoZ.Vl_T05,")
        sql.AppendLine("       ReducaoZ.Vl_T06,")
        sql.AppendLine("       ReducaoZ.Vl_T07,")
        sql.AppendLine("       ReducaoZ.Vl_T08,")
        sql.AppendLine("       ReducaoZ.Vl_T09,")
        sql.AppendLine("       ReducaoZ.Vl_T10,")
        sql.AppendLine("       ReducaoZ.Vl_T11,")
        sql.AppendLine("       ReducaoZ.Vl_T12,")
        sql.AppendLine("       ReducaoZ.Vl_T13,")
        sql.AppendLine("       ReducaoZ.Vl_T14,")
        sql.AppendLine("       ReducaoZ.Vl_T15,")
        sql.AppendLine("       ReducaoZ.Vl_T16,")
        sql.AppendLine("       ReducaoZ.Vl_T17,")
        sql.AppendLine("       ReducaoZ.Vl_T18,")
        sql.AppendLine("       ReducaoZ.Vl_T19,")
        sql.AppendLine("       ReducaoZ.Vl_T20,")
        sql.AppendLine("       ReducaoZ.Vl_TotalizadorAcrescimosNaoFiscais,")
        sql.AppendLine("       ReducaoZ.Vl_TotalizadorCancelamentosNaoFiscais,")
        sql.AppendLine("       ReducaoZ.Vl_TotalizadorDescontosNaoFiscais,")
        sql.AppendLine("       ReducaoZ.Vl_TotalizadorSangria,")
        ' Last column, so it has no trailing comma; FROM follows directly.
        sql.AppendLine("       ReducaoZ.Vl_TotalizadorSuprimento")
        sql.AppendLine("FROM   ReducaoZ")

        ' Same filter rules as the other selects: 0, Nothing and 0 each leave their column
        ' unfiltered.
        If CdPessoaUsuaria Then
            If Not ListadeWhere Then
                sql.AppendLine("WHERE    ")
                ListadeWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ReducaoZ.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DtMovimento <> Nothing Then
            If Not ListadeWhere Then
                sql.AppendLine("WHERE    ")
                ListadeWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ReducaoZ.Dt_Movimento=@DtMovimento")
        End If

        If NoImpressora Then
            If Not ListadeWhere Then
                sql.AppendLine("WHERE    ")
                ListadeWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ReducaoZ.No_Impressora=@NoImpressora")
        End If

        ' With all three arguments at their defaults, no WHERE is written and the statement lists
        ' the whole table, so an existence test run that way shows only whether ReducaoZ has any
        ' row.
        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns only BINARY_CHECKSUM(*) for each matching row, one row per match. With no filter
    ''' set, it returns one value per row in the table. Because the checksum spans every column, a
    ''' write to any column, sync flag included, changes it. Callers comparing two readings must not
    ''' write to the row in between.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32,
                                                 ByRef DtMovimento As Date,
                                                 ByRef NoImpressora As Byte) As String

        Dim sql As New StringBuilder
        Dim ListadeWhere As Boolean = Nothing

        ' No key columns come back with the value, so a caller cannot tell which row a checksum
        ' belongs to; with more than one match and no ORDER BY, the order of the values is not
        ' defined. A single value needs filters that match a single row.
        sql.AppendLine("SELECT ")
        ' Because the record checksum update writes No_CheckSum, running
        ' _selectUpDateCheckSumDeRegistroPAFSQL on a row is by itself enough to change the value
        ' read here for that row.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ReducaoZ")

        ' Zero user code leaves this column unfiltered, as in the other selects.
        If CdPessoaUsuaria Then
            If Not ListadeWhere Then
                sql.AppendLine("WHERE    ")
                ListadeWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ReducaoZ.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DtMovimento <> Nothing Then
            If Not ListadeWhere Then
                sql.AppendLine("WHERE    ")
                ListadeWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ReducaoZ.Dt_Movimento=@DtMovimento")
        End If

        If NoImpressora Then
            If Not ListadeWhere Then
                sql.AppendLine("WHERE    ")
                ListadeWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ReducaoZ.No_Impressora=@NoImpressora")
        End If

        ' The text holds only a SELECT with one column and an optional WHERE, so running it leaves
        ' the table unchanged.
        Return sql.ToString

    End Function

    ''' <summary>
    ''' Inserts one full row. Every column, key columns included, is supplied as a parameter named
    ''' after the column with an "@" prefix. The caller supplies No_Checksum;
    ''' _selectUpDateCheckSumDeRegistroPAFSQL recomputes it. After each insert, that statement and
    ''' _selectUpDateCheckSumDeTabelaPAFSQL must run, or the record and table validations report a
    ''' difference.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim sql As New StringBuilder

        ' The result-only columns of the selects, Ds_T17 to Ds_T20 and the computed checksum, are
        ' not in this list; its 112 columns run in name order with the three key columns in their
        ' alphabetical places.
        sql.AppendLine("INSERT INTO ReducaoZ")
        sql.AppendLine("           (Al_T01")
        sql.AppendLine("           ,Al_T02")
        sql.AppendLine("           ,Al_T03")
        sql.AppendLine("           ,Al_T04")
        sql.AppendLine("           ,Al_T05")
        sql.AppendLine("           ,Al_T06")
        sql.AppendLine("           ,Al_T07")
        sql.AppendLine("           ,Al_T08")
        sql.AppendLine("           ,Al_T09")
        sql.AppendLine("           ,Al_T10")
        sql.AppendLine("           ,Al_T11")
        sql.AppendLine("           ,Al_T12")
        sql.AppendLine("           ,Al_T13")
        sql.AppendLine("           ,Al_T14")
        sql.AppendLine("           ,Al_T15")
        sql.AppendLine("           ,Al_T16")
        sql.AppendLine("           ,Al_T17")
        sql.AppendLine("           ,Al_T18")
        sql.AppendLine("           ,Al_T19")
        sql.AppendLine("           ,Al_T20")
        sql.AppendLine("           ,Cd_IEstadualEmpresaUsuariaECF")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Ds_ContadorEspecificoOperacoesNaoFiscais")
        sql.AppendLine("           ,Ds_ContadorEspecificoRelatoriosGerenciais")
        sql.AppendLine("           ,Ds_LetraIndicativaMemoriaAdicional")
        sql.AppendLine("           ,Ds_MarcaECF")
        sql.AppendLine("           ,Ds_ModeloECF")
        sql.AppendLine("           ,Ds_TipoECF")
        sql.AppendLine("           ,Ds_TotalizadoresParciaisNaoSujeitosAoICMS")
        sql.AppendLine("           ,Ds_VersaoSoftwareBasicoECF")
        sql.AppendLine("           ,Dt_EmissaoReducaoZ")
        sql.AppendLine("           ,Dt_InstalacaoSoftwareECF")
        ' Key columns are inserted like any other value; this statement itself does not check
        ' whether a row with the same user, date and printer already exists.
        sql.AppendLine("           ,Dt_Movimento")
        sql.AppendLine("           ,Ic_PermiteDescontoISS")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,No_Checksum")
        sql.AppendLine("           ,No_CnpjEmpresaUsuariaECF")
        sql.AppendLine("           ,No_ContadorComprovantesDebitoOuCredito")
        sql.AppendLine("           ,No_ContadorComprovantesDebitoOuCreditoCancelados")
        sql.AppendLine("           ,No_ContadorComprovantesDeDebitoOuCreditoNaoEmitidos")
        sql.AppendLine("           ,No_ContadorCupomFiscal")
        sql.AppendLine("           ,No_ContadorCupomFiscalCancelado")
        sql.AppendLine("           ,No_ContadorFitaDetalheEmitida")
        sql.AppendLine("           ,No_ContadorGeralOperacoesNaoFiscais")
        sql.AppendLine("           ,No_ContadorGeralRelatorioGerencial")
        sql.AppendLine("           ,No_ContadorOperacaoNaoFiscalCancelada")
        sql.AppendLine("           ,No_ContadorReducaoZ")
        sql.AppendLine("           ,No_ContadorReinicioDeOperacao")
        sql.AppendLine("           ,No_Impressora")
        sql.AppendLine("           ,No_ModoEmissaoReducaoZ")
        sql.AppendLine("           ,No_OrdemUsuario")
        sql.AppendLine("           ,No_Serie")
        sql.AppendLine("           ,Qt_ContOperacoes")
        sql.AppendLine("           ,Qt_ContReducoes")
        sql.AppendLine("           ,Tp_T01")
        sql.AppendLine("           ,Tp_T02")
        sql.AppendLine("           ,Tp_T03")
        sql.AppendLine("           ,Tp_T04")
        sql.AppendLine("           ,Tp_T05")
        sql.AppendLine("           ,Tp_T06")
        sql.AppendLine("           ,Tp_T07")
        sql.AppendLine("           ,Tp_T08")
        sql.AppendLine("           ,Tp_T09")
        sql.AppendLine("           ,Tp_T10")
        sql.AppendLine("           ,Tp_T11")
        sql.AppendLine("           ,Tp_T12")
        sql.AppendLine("           ,Tp_T13")
        sql.AppendLine("           ,Tp_T14")
        sql.AppendLine("           ,Tp_T15")
        sql.AppendLine("           ,Tp_T16")
        sql.AppendLine("           ,Tp_T17")
        sql.AppendLine("           ,Tp_T18")
        sql.AppendLine("           ,Tp_T19")
        sql.AppendLine("           ,Tp_T20")
        sql.AppendLine("           ,Vl_AcrescimosICMS")
        sql.AppendLine("           ,Vl_AcrescimosISS")
        sql.AppendLine("           ,Vl_CancelamentosICMS")
        sql.AppendLine("           ,Vl_CancelamentosISS")
        sql.AppendLine("           ,Vl_DescontosICMS")
        sql.AppendLine("           ,Vl_DescontosISS")
        sql.AppendLine("           ,Vl_GTotalFinal")
        sql.AppendLine("           ,Vl_IsentasICMS")
        sql.AppendLine("           ,Vl_IsentasISS")
        sql.AppendLine("           ,Vl_NaoIncidenciaICMS")
        sql.AppendLine("           ,Vl_NaoIncidenciaISS")
        sql.AppendLine("           ,Vl_SubTribICMS")
        sql.AppendLine("           ,Vl_SubTribISS")
        sql.AppendLine("           ,Vl_T01")
        sql.AppendLine("           ,Vl_T02")
        sql.AppendLine("           ,Vl_T03")
        sql.AppendLine("           ,Vl_T04")
        sql.AppendLine("           ,Vl_T05")
        sql.AppendLine("           ,Vl_T06")
        sql.AppendLine("           ,Vl_T07")
        sql.AppendLine("           ,Vl_T08")
        sql.AppendLine("           ,Vl_T09")
        sql.AppendLine("           ,Vl_T10")
        sql.AppendLine("           ,Vl_T11")
        sql.AppendLine("           ,Vl_T12")
        sql.AppendLine("           ,Vl_T13")
        sql.AppendLine("           ,Vl_T14")
        sql.AppendLine("           ,Vl_T15")
        sql.AppendLine("           ,Vl_T16")
        sql.AppendLine("           ,Vl_T17")
        sql.AppendLine("           ,Vl_T18")
        sql.AppendLine("           ,Vl_T19")
        sql.AppendLine("           ,Vl_T20")
        sql.AppendLine("           ,Vl_TotalizadorAcrescimosNaoFiscais")
        sql.AppendLine("           ,Vl_TotalizadorCancelamentosNaoFiscais")
        sql.AppendLine("           ,Vl_TotalizadorDescontosNaoFiscais")
        sql.AppendLine("           ,Vl_TotalizadorSangria")
        sql.AppendLine("           ,Vl_TotalizadorSuprimento)")
        ' The VALUES list must follow the column list above one to one and in the same order.
        ' Adding a column to only one of the lists either fails the statement or shifts values
        ' into the wrong columns.
        sql.AppendLine("VALUES")
        ' Each placeholder is its column's name with an @ in front, in the same position, so a
        ' caller binding by name needs no knowledge of the order.
        sql.AppendLine("           (@Al_T01")
        sql.AppendLine("           ,@Al_T02")
        sql.AppendLine("           ,@Al_T03")
        sql.AppendLine("           ,@Al_T04")
        sql.AppendLine("           ,@Al_T05")
        sql.AppendLine("           ,@Al_T06")
        sql.AppendLine("           ,@Al_T07")
        sql.AppendLine("           ,@Al_T08")
        sql.AppendLine("           ,@Al_T09")
        sql.AppendLine("           ,@Al_T10")
        sql.AppendLine("           ,@Al_T11")
        sql.AppendLine("           ,@Al_T12")
        sql.AppendLine("           ,@Al_T13")
        sql.AppendLine("           ,@Al_T14")
        sql.AppendLine("           ,@Al_T15")
        sql.AppendLine("           ,@Al_T16")
        sql.AppendLine("           ,@Al_T17")
        sql.AppendLine("           ,@Al_T18")
        sql.AppendLine("           ,@Al_T19")
        sql.AppendLine("           ,@Al_T20")
        sql.AppendLine("           ,@Cd_IEstadualEmpresaUsuariaECF")
        ' Write statements name their key parameters after the columns, @Cd_PessoaUsuaria,
        ' @Dt_Movimento and @No_Impressora, while the filtering selects use @CdPessoaUsuaria,
        ' @DtMovimento and @NoImpressora; a parameter bound under one spelling is not found by
        ' statements using the other.
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Ds_ContadorEspecificoOperacoesNaoFiscais")
        sql.AppendLine("           ,@Ds_ContadorEspecificoRelatoriosGerenciais")
        sql.AppendLine("           ,@Ds_LetraIndicativaMemoriaAdicional")
        sql.AppendLine("           ,@Ds_MarcaECF")
        sql.AppendLine("           ,@Ds_ModeloECF")
        sql.AppendLine("           ,@Ds_TipoECF")
        sql.AppendLine("           ,@Ds_TotalizadoresParciaisNaoSujeitosAoICMS")
        sql.AppendLine("           ,@Ds_VersaoSoftwareBasicoECF")
        sql.AppendLine("           ,@Dt_EmissaoReducaoZ")
        sql.AppendLine("           ,@Dt_InstalacaoSoftwareECF")
        sql.AppendLine("           ,@Dt_Movimento")
        sql.AppendLine("           ,@Ic_PermiteDescontoISS")
        sql.AppendLine("           ,@Ic_Sincronizado")
        ' The stored checksum comes straight from the caller, so until the record checksum update
        ' runs, record validation compares the recomputed value against whatever was passed here.
        sql.AppendLine("           ,@No_Checksum")
        sql.AppendLine("           ,@No_CnpjEmpresaUsuariaECF")
        sql.AppendLine("           ,@No_ContadorComprovantesDebitoOuCredito")
        sql.AppendLine("           ,@No_ContadorComprovantesDebitoOuCreditoCancelados")
        sql.AppendLine("           ,@No_ContadorComprovantesDeDebitoOuCreditoNaoEmitidos")
        sql.AppendLine("           ,@No_ContadorCupomFiscal")
        sql.AppendLine("           ,@No_ContadorCupomFiscalCancelado")
        sql.AppendLine("           ,@No_ContadorFitaDetalheEmitida")
        sql.AppendLine("           ,@No_ContadorGeralOperacoesNaoFiscais")
        sql.AppendLine("           ,@No_ContadorGeralRelatorioGerencial")
        sql.AppendLine("           ,@No_ContadorOperacaoNaoFiscalCancelada")
        sql.AppendLine("           ,@No_ContadorReducaoZ")
        sql.AppendLine("           ,@No_ContadorReinicioDeOperacao")
        sql.AppendLine("           ,@No_Impressora")
        sql.AppendLine("           ,@No_ModoEmissaoReducaoZ")
        sql.AppendLine("           ,@No_OrdemUsuario")
        sql.AppendLine("           ,@No_Serie")
        sql.AppendLine("           ,@Qt_ContOperacoes")
        sql.AppendLine("           ,@Qt_ContReducoes")
        sql.AppendLine("           ,@Tp_T01")
        sql.AppendLine("           ,@Tp_T02")
        sql.AppendLine("           ,@Tp_T03")
        sql.AppendLine("           ,@Tp_T04")
        sql.AppendLine("           ,@Tp_T05")
        sql.AppendLine("           ,@Tp_T06")
        sql.AppendLine("           ,@Tp_T07")
        sql.AppendLine("           ,@Tp_T08")
        sql.AppendLine("           ,@Tp_T09")
        sql.AppendLine("           ,@Tp_T10")
        sql.AppendLine("           ,@Tp_T11")
        sql.AppendLine("           ,@Tp_T12")
        sql.AppendLine("           ,@Tp_T13")
        sql.AppendLine("           ,@Tp_T14")
        sql.AppendLine("           ,@Tp_T15")
        sql.AppendLine("           ,@Tp_T16")
        sql.AppendLine("           ,@Tp_T17")
        sql.AppendLine("           ,@Tp_T18")
        sql.AppendLine("           ,@Tp_T19")
        sql.AppendLine("           ,@Tp_T20")
        sql.AppendLine("           ,@Vl_AcrescimosICMS")
        sql.AppendLine("           ,@Vl_AcrescimosISS")
        sql.AppendLine("           ,@Vl_CancelamentosICMS")
        sql.AppendLine("           ,@Vl_CancelamentosISS")
        sql.AppendLine("           ,@Vl_DescontosICMS")
        sql.AppendLine("           ,@Vl_DescontosISS")
        sql.AppendLine("           ,@Vl_GTotalFinal")
        sql.AppendLine("           ,@Vl_IsentasICMS")
        sql.AppendLine("           ,@Vl_IsentasISS")
        sql.AppendLine("           ,@Vl_NaoIncidenciaICMS")
        sql.AppendLine("           ,@Vl_NaoIncidenciaISS")
        sql.AppendLine("           ,@Vl_SubTribICMS")
        sql.AppendLine("           ,@Vl_SubTribISS")
        sql.AppendLine("           ,@Vl_T01")
        sql.AppendLine("           ,@Vl_T02")
        sql.AppendLine("           ,@Vl_T03")
        sql.AppendLine("           ,@Vl_T04")
        sql.AppendLine("           ,@Vl_T05")
        sql.AppendLine("           ,@Vl_T06")
        sql.AppendLine("           ,@Vl_T07")
        sql.AppendLine("           ,@Vl_T08")
        sql.AppendLine("           ,@Vl_T09")
        sql.AppendLine("           ,@Vl_T10")
        sql.AppendLine("           ,@Vl_T11")
        sql.AppendLine("           ,@Vl_T12")
        sql.AppendLine("           ,@Vl_T13")
        sql.AppendLine("           ,@Vl_T14")
        sql.AppendLine("           ,@Vl_T15")
        sql.AppendLine("           ,@Vl_T16")
        sql.AppendLine("           ,@Vl_T17")
        sql.AppendLine("           ,@Vl_T18")
        sql.AppendLine("           ,@Vl_T19")
        sql.AppendLine("           ,@Vl_T20")
        sql.AppendLine("           ,@Vl_TotalizadorAcrescimosNaoFiscais")
        sql.AppendLine("           ,@Vl_TotalizadorCancelamentosNaoFiscais")
        sql.AppendLine("           ,@Vl_TotalizadorDescontosNaoFiscais")
        sql.AppendLine("           ,@Vl_TotalizadorSangria")
        sql.AppendLine("           ,@Vl_TotalizadorSuprimento)")

        ' All 112 placeholders appear once each and must be bound; a missing one makes the whole
        ' insert fail rather than leaving that column empty.
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Rewrites every non-key column of the row matched by the three key columns. The keys
    ''' themselves are not in SET, so this statement cannot move a report to another user, date or
    ''' printer. A key that matches no row updates nothing and raises no error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sql As New StringBuilder

        sql.AppendLine("Update ReducaoZ")
        ' SET lists the insert's columns minus the three keys, 109 in all and in the same name
        ' order; a new table column would need to go into the insert, this update and each select
        ' list to be both written and read.
        sql.AppendLine("SET    Al_T01 = @Al_T01")
        sql.AppendLine("      ,Al_T02 = @Al_T02")
        sql.AppendLine("      ,Al_T03 = @Al_T03")
        sql.AppendLine("      ,Al_T04 = @Al_T04")
        sql.AppendLine("      ,Al_T05 = @Al_T05")
        sql.AppendLine("      ,Al_T06 = @Al_T06")
        sql.AppendLine("      ,Al_T07 = @Al_T07")
        sql.AppendLine("      ,Al_T08 = @Al_T08")
        sql.AppendLine("      ,Al_T09 = @Al_T09")
        sql.AppendLine("      ,Al_T10 = @Al_T10")
        sql.AppendLine("      ,Al_T11 = @Al_T11")
        sql.AppendLine("      ,Al_T12 = @Al_T12")
        sql.AppendLine("      ,Al_T13 = @Al_T13")
        sql.AppendLine("      ,Al_T14 = @Al_T14")
        sql.AppendLine("      ,Al_T15 = @Al_T15")
        sql.AppendLine("      ,Al_T16 = @Al_T16")
        sql.AppendLine("      ,Al_T17 = @Al_T17")
        sql.AppendLine("      ,Al_T18 = @Al_T18")
        sql.AppendLine("      ,Al_T19 = @Al_T19")
        sql.AppendLine("      ,Al_T20 = @Al_T20")
        sql.AppendLine("      ,Cd_IEstadualEmpresaUsuariaECF = @Cd_IEstadualEmpresaUsuariaECF")
        sql.AppendLine("      ,Ds_ContadorEspecificoOperacoesNaoFiscais = @Ds_ContadorEspecificoOperacoesNaoFiscais")
        sql.AppendLine("      ,Ds_ContadorEspecificoRelatoriosGerenciais = @Ds_ContadorEspecificoRelatoriosGerenciais")
        sql.AppendLine("      ,Ds_LetraIndicativaMemoriaAdicional = @Ds_LetraIndicativaMemoriaAdicional")
        sql.AppendLine("      ,Ds_MarcaECF = @Ds_MarcaECF")
        sql.AppendLine("      ,Ds_ModeloECF = @Ds_ModeloECF")
        sql.AppendLine("      ,Ds_TipoECF = @Ds_TipoECF")
        sql.AppendLine("      ,Ds_TotalizadoresParciaisNaoSujeitosAoICMS = @Ds_TotalizadoresParciaisNaoSujeitosAoICMS")
        sql.AppendLine("      ,Ds_VersaoSoftwareBasicoECF = @Ds_VersaoSoftwareBasicoECF")
        sql.AppendLine("      ,Dt_EmissaoReducaoZ = @Dt_EmissaoReducaoZ")
        sql.AppendLine("      ,Dt_InstalacaoSoftwareECF = @Dt_InstalacaoSoftwareECF")
        sql.AppendLine("      ,Ic_PermiteDescontoISS = @Ic_PermiteDescontoISS")
        ' Because the sync flag is written together with every other column, a caller that only
        ' wants to change it must still pass the current values of all other columns, or those
        ' columns are overwritten.
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        ' @No_Checksum overwrites the stored record checksum; unless it already holds the
        ' recomputed value, _selectUpDateCheckSumDeRegistroPAFSQL has to run after this update for
        ' record validation to give 0.
        sql.AppendLine("      ,No_Checksum = @No_Checksum")
        sql.AppendLine("      ,No_CnpjEmpresaUsuariaECF = @No_CnpjEmpresaUsuariaECF")
        sql.AppendLine("      ,No_ContadorComprovantesDebitoOuCredito = @No_ContadorComprovantesDebitoOuCredito")
        sql.AppendLine("      ,No_ContadorComprovantesDebitoOuCreditoCancelados = @No_ContadorComprovantesDebitoOuCreditoCancelados")
        sql.AppendLine("      ,No_ContadorComprovantesDeDebitoOuCreditoNaoEmitidos = @No_ContadorComprovantesDeDebitoOuCreditoNaoEmitidos")
        sql.AppendLine("      ,No_ContadorCupomFiscal = @No_ContadorCupomFiscal")
        sql.AppendLine("      ,No_ContadorCupomFiscalCancelado = @No_ContadorCupomFiscalCancelado")
        sql.AppendLine("      ,No_ContadorFitaDetalheEmitida = @No_ContadorFitaDetalheEmitida")
        sql.AppendLine("      ,No_ContadorGeralOperacoesNaoFiscais = @No_ContadorGeralOperacoesNaoFiscais")
        sql.AppendLine("      ,No_ContadorGeralRelatorioGerencial = @No_ContadorGeralRelatorioGerencial")
        sql.AppendLine("      ,No_ContadorOperacaoNaoFiscalCancelada = @No_ContadorOperacaoNaoFiscalCancelada")
        sql.AppendLine("      ,No_ContadorReducaoZ = @No_ContadorReducaoZ")
        sql.AppendLine("      ,No_ContadorReinicioDeOperacao = @No_ContadorReinicioDeOperacao")
        sql.AppendLine("      ,No_ModoEmissaoReducaoZ = @No_ModoEmissaoReducaoZ")
        sql.AppendLine("      ,No_OrdemUsuario = @No_OrdemUsuario")
        sql.AppendLine("      ,No_Serie = @No_Serie")
        sql.AppendLine("      ,Qt_ContOperacoes = @Qt_ContOperacoes")
        sql.AppendLine("      ,Qt_ContReducoes = @Qt_ContReducoes")
        sql.AppendLine("      ,Tp_T01 = @Tp_T01")
        sql.AppendLine("      ,Tp_T02 = @Tp_T02")
        sql.AppendLine("      ,Tp_T03 = @Tp_T03")
        sql.AppendLine("      ,Tp_T04 = @Tp_T04")
        sql.AppendLine("      ,Tp_T05 = @Tp_T05")
        sql.AppendLine("      ,Tp_T06 = @Tp_T06")
        sql.AppendLine("      ,Tp_T07 = @Tp_T07")
        sql.AppendLine("      ,Tp_T08 = @Tp_T08")
        sql.AppendLine("      ,Tp_T09 = @Tp_T09")
        sql.AppendLine("      ,Tp_T10 = @Tp_T10")
        sql.AppendLine("      ,Tp_T11 = @Tp_T11")
        sql.AppendLine("      ,Tp_T12 = @Tp_T12")
        sql.AppendLine("      ,Tp_T13 = @Tp_T13")
        sql.AppendLine("      ,Tp_T14 = @Tp_T14")
        sql.AppendLine("      ,Tp_T15 = @Tp_T15")
        sql.AppendLine("      ,Tp_T16 = @Tp_T16")
        sql.AppendLine("      ,Tp_T17 = @Tp_T17")
        sql.AppendLine("      ,Tp_T18 = @Tp_T18")
        sql.AppendLine("      ,Tp_T19 = @Tp_T19")
        sql.AppendLine("      ,Tp_T20 = @Tp_T20")
        sql.AppendLine("      ,Vl_AcrescimosICMS = @Vl_AcrescimosICMS")
        sql.AppendLine("      ,Vl_AcrescimosISS = @Vl_AcrescimosISS")
        sql.AppendLine("      ,Vl_CancelamentosICMS = @Vl_CancelamentosICMS")
        sql.AppendLine("      ,Vl_CancelamentosISS = @Vl_CancelamentosISS")
        sql.AppendLine("      ,Vl_DescontosICMS = @Vl_DescontosICMS")
        sql.AppendLine("      ,Vl_DescontosISS = @Vl_DescontosISS")
        sql.AppendLine("      ,Vl_GTotalFinal = @Vl_GTotalFinal")
        sql.AppendLine("      ,Vl_IsentasICMS = @Vl_IsentasICMS")
        sql.AppendLine("      ,Vl_IsentasISS = @Vl_IsentasISS")
        sql.AppendLine("      ,Vl_NaoIncidenciaICMS = @Vl_NaoIncidenciaICMS")
        sql.AppendLine("      ,Vl_NaoIncidenciaISS = @Vl_NaoIncidenciaISS")
        sql.AppendLine("      ,Vl_SubTribICMS = @Vl_SubTribICMS")
        sql.AppendLine("      ,Vl_SubTribISS = @Vl_SubTribISS")
        sql.AppendLine("      ,Vl_T01 = @Vl_T01")
        sql.AppendLine("      ,Vl_T02 = @Vl_T02")
        sql.AppendLine("      ,Vl_T03 = @Vl_T03")
        sql.AppendLine("      ,Vl_T04 = @Vl_T04")
        sql.AppendLine("      ,Vl_T05 = @Vl_T05")
        sql.AppendLine("      ,Vl_T06 = @Vl_T06")
        sql.AppendLine("      ,Vl_T07 = @Vl_T07")
        sql.AppendLine("      ,Vl_T08 = @Vl_T08")
        sql.AppendLine("      ,Vl_T09 = @Vl_T09")
        sql.AppendLine("      ,Vl_T10 = @Vl_T10")
        sql.AppendLine("      ,Vl_T11 = @Vl_T11")
        sql.AppendLine("      ,Vl_T12 = @Vl_T12")
        sql.AppendLine("      ,Vl_T13 = @Vl_T13")
        sql.AppendLine("      ,Vl_T14 = @Vl_T14")
        sql.AppendLine("      ,Vl_T15 = @Vl_T15")
        sql.AppendLine("      ,Vl_T16 = @Vl_T16")
        sql.AppendLine("      ,Vl_T17 = @Vl_T17")
        sql.AppendLine("      ,Vl_T18 = @Vl_T18")
        sql.AppendLine("      ,Vl_T19 = @Vl_T19")
        sql.AppendLine("      ,Vl_T20 = @Vl_T20")
        sql.AppendLine("      ,Vl_TotalizadorAcrescimosNaoFiscais = @Vl_TotalizadorAcrescimosNaoFiscais")
        sql.AppendLine("      ,Vl_TotalizadorCancelamentosNaoFiscais = @Vl_TotalizadorCancelamentosNaoFiscais")
        sql.AppendLine("      ,Vl_TotalizadorDescontosNaoFiscais = @Vl_TotalizadorDescontosNaoFiscais")
        sql.AppendLine("      ,Vl_TotalizadorSangria = @Vl_TotalizadorSangria")
        sql.AppendLine("      ,Vl_TotalizadorSuprimento = @Vl_TotalizadorSuprimento")
        ' The three conditions together form the row key. Dropping one would update every report
        ' sharing the other two values.
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Dt_Movimento = @Dt_Movimento")
        sql.AppendLine("       And No_Impressora = @No_Impressora")

        ' The update leaves the number of rows unchanged and does not touch CheckSumTabela, so the
        ' table checksum stays valid after it; only the record checksum is affected.
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Deletes the row matched by the three key columns; a key that matches nothing deletes
    ''' nothing. The row count changes, so the table checksum update must follow for
    ''' _selectValidarCheckSumDeTabelaPAFSQL to return 0 again.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim sql As New StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   ReducaoZ")
        ' All three key conditions are needed; with fewer, several days' or printers' reports
        ' would be removed at once.
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Dt_Movimento = @Dt_Movimento")
        sql.AppendLine("       And No_Impressora = @No_Impressora")

        Return sql.ToString
    End Function
#End Region

#Region "PAF-ECF"

    ''' <summary>
    ''' Stores in No_CheckSum a checksum computed from a fixed literal followed by a listed set of
    ''' columns. No_CheckSum and Ic_Sincronizado are not in the list, so changing the sync flag or
    ''' rewriting the stored checksum does not invalidate the record.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim sql As New StringBuilder

        ' Only No_CheckSum is assigned; every other column is just read, so running the statement
        ' twice in a row stores the same value both times.
        sql.AppendLine("Update ReducaoZ")
        ' BINARY_CHECKSUM depends on the order of its arguments. The literal and the column
        ' sequence here must stay identical to those in _selectValidarCheckSumDeRegistroPAFSQL;
        ' any change to either list alone makes every row fail validation. Changing the literal
        ' changes every stored value.
        sql.AppendLine("SET    No_CheckSum = BINARY_CHECKSUM('na67ca',Cd_PessoaUsuaria,Dt_Movimento,No_Impressora,No_ModoEmissaoReducaoZ,Qt_ContReducoes,Dt_EmissaoReducaoZ,No_OrdemUsuario,No_ContadorReinicioDeOperacao,No_ContadorReducaoZ,Qt_ContOperacoes")
        ' Of the 112 columns the insert writes, all but Ic_Sincronizado and No_Checksum appear in
        ' this list, the three key columns among them, and the totalizers go as Tp_, Vl_, Al_
        ' triples from T01 to T20. Because the key is signed, a stored value copied onto the same
        ' data under another user, date or printer will generally stop matching.
        sql.AppendLine("                              ,No_ContadorGeralOperacoesNaoFiscais,No_ContadorCupomFiscal,No_ContadorGeralRelatorioGerencial,No_ContadorFitaDetalheEmitida,No_ContadorOperacaoNaoFiscalCancelada,No_ContadorCupomFiscalCancelado")
        sql.AppendLine("                              ,Ds_ContadorEspecificoOperacoesNaoFiscais,Ds_ContadorEspecificoRelatoriosGerenciais,No_ContadorComprovantesDebitoOuCredito,No_ContadorComprovantesDeDebitoOuCreditoNaoEmitidos")
        sql.AppendLine("                              ,No_ContadorComprovantesDebitoOuCreditoCancelados,Vl_GTotalFinal,Tp_T01,Vl_T01,Al_T01,Tp_T02,Vl_T02,Al_T02,Tp_T03,Vl_T03,Al_T03,Tp_T04,Vl_T04,Al_T04,Tp_T05,Vl_T05,Al_T05,Tp_T06,Vl_T06")
        sql.AppendLine("                              ,Al_T06,Tp_T07,Vl_T07,Al_T07,Tp_T08,Vl_T08,Al_T08,Tp_T09,Vl_T09,Al_T09,Tp_T10,Vl_T10,Al_T10,Tp_T11,Vl_T11,Al_T11,Tp_T12,Vl_T12,Al_T12,Tp_T13,Vl_T13,Al_T13,Tp_T14,Vl_T14,Al_T14,Tp_T15,Vl_T15")
        sql.AppendLine("                              ,Al_T15,Tp_T16,Vl_T16,Al_T16,Tp_T17,Vl_T17,Al_T17,Tp_T18,Vl_T18,Al_T18,Tp_T19,Vl_T19,Al_T19,Tp_T20,Vl_T20,Al_T20,Vl_IsentasICMS,Vl_NaoIncidenciaICMS,Vl_SubTribICMS,Vl_IsentasISS,Vl_NaoIncidenciaISS")
        sql.AppendLine("                              ,Vl_SubTribISS,Vl_DescontosICMS,Vl_DescontosISS,Vl_AcrescimosICMS,Vl_AcrescimosISS,Vl_CancelamentosICMS,Vl_CancelamentosISS,Ds_TotalizadoresParciaisNaoSujeitosAoICMS,Vl_TotalizadorSangria")
        sql.AppendLine("                              ,Vl_TotalizadorSuprimento,Vl_TotalizadorCancelamentosNaoFiscais,Vl_TotalizadorDescontosNaoFiscais,Vl_TotalizadorAcrescimosNaoFiscais,Ds_LetraIndicativaMemoriaAdicional,Ds_TipoECF")
        sql.AppendLine("                              ,Ds_MarcaECF,Ds_ModeloECF,Dt_InstalacaoSoftwareECF,No_CnpjEmpresaUsuariaECF,Cd_IEstadualEmpresaUsuariaECF,Ic_PermiteDescontoISS,Ds_VersaoSoftwareBasicoECF,No_Serie)")
        ' Same three-column key as update and delete, so only the one report is re-signed.
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Dt_Movimento = @Dt_Movimento")
        sql.AppendLine("       And No_Impressora = @No_Impressora")

        ' The statement re-signs one row per run, so several inserted or updated rows need one run
        ' per key.
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Stores the number of ReducaoZ rows as the table checksum in the CheckSumTabela row named
    ''' 'ReducaoZ'. It must run after every insert or delete on ReducaoZ so that
    ''' _selectValidarCheckSumDeTabelaPAFSQL returns 0.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim sql As New StringBuilder

        ' Works only on CheckSumTabela and reads no row's No_CheckSum, so it reflects a change in
        ' the number of rows but not a change inside a row; edits are caught by the record
        ' checksum instead.
        sql.AppendLine("UPDATE CheckSumTabela")
        ' COUNT(No_ContadorReducaoZ) counts only rows where that column is not NULL. It returns 0
        ' on an empty table, never NULL. For example, 5 rows of which one has a NULL counter store
        ' 4.
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(No_ContadorReducaoZ),0) FROM ReducaoZ)")
        ' If CheckSumTabela has no row named 'ReducaoZ', nothing is updated and no error is
        ' raised.
        sql.AppendLine("WHERE  Nm_Tabela = 'ReducaoZ'")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns a single row with the current counted rows minus the stored table checksum; 0 means
    ''' they agree. For example, 7 counted rows against a stored 5 give 2, and 5 against 7 give -2.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim sql As New StringBuilder

        ' A missing CheckSumTabela row is read as 0, so the difference then equals the row count
        ' and is 0 only for an empty table. The subquery must return at most one row; two
        ' 'ReducaoZ' rows in CheckSumTabela make SQL Server raise an error.
        sql.AppendLine("SELECT ABS(IsNull(Count(No_ContadorReducaoZ),0)) -ABS(IsNull((SELECT CheckSumTabela.No_CheckSum")
        ' ABS is applied to both sides; the count is never negative, so only the stored value is
        ' affected, and a stored -5 against 5 counted rows still gives 0.
        sql.AppendLine("                                                              FROM   CheckSumTabela")
        sql.AppendLine("                                                              WHERE  CheckSumTabela.Nm_Tabela = 'ReducaoZ'),0)) As Qt_DiferencaCheckSum")
        ' Count is an aggregate with no GROUP BY, so the result has exactly one row even for an
        ' empty ReducaoZ, where the value is 0 minus the absolute stored value.
        sql.AppendLine("FROM ReducaoZ")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns, for the row matched by the three key columns, the absolute stored record checksum
    ''' minus the absolute recomputed one; 0 means the record matches. A NULL stored value counts as
    ''' 0, so the difference is nonzero unless the recomputed checksum is itself 0.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim sql As New StringBuilder

        ' The literal and column order here must match _selectUpDateCheckSumDeRegistroPAFSQL
        ' exactly, since BINARY_CHECKSUM is order sensitive.
        sql.AppendLine("SELECT ABS(IsNULL(No_CheckSum,0)) - ABS(BINARY_CHECKSUM('na67ca',Cd_PessoaUsuaria,Dt_Movimento,No_Impressora,No_ModoEmissaoReducaoZ,Qt_ContReducoes,Dt_EmissaoReducaoZ,No_OrdemUsuario,No_ContadorReinicioDeOperacao,No_ContadorReducaoZ,Qt_ContOperacoes")
        ' Because both sides go through ABS, a stored value equal to the recomputed one with its
        ' sign flipped also gives 0; for example, a stored -1234 against a recomputed 1234 reads
        ' as a match.
        sql.AppendLine("                                                    ,No_ContadorGeralOperacoesNaoFiscais,No_ContadorCupomFiscal,No_ContadorGeralRelatorioGerencial,No_ContadorFitaDetalheEmitida,No_ContadorOperacaoNaoFiscalCancelada,No_ContadorCupomFiscalCancelado")
        sql.AppendLine("                                                    ,Ds_ContadorEspecificoOperacoesNaoFiscais,Ds_ContadorEspecificoRelatoriosGerenciais,No_ContadorComprovantesDebitoOuCredito,No_ContadorComprovantesDeDebitoOuCreditoNaoEmitidos")
        sql.AppendLine("                                                    ,No_ContadorComprovantesDebitoOuCreditoCancelados,Vl_GTotalFinal,Tp_T01,Vl_T01,Al_T01,Tp_T02,Vl_T02,Al_T02,Tp_T03,Vl_T03,Al_T03,Tp_T04,Vl_T04,Al_T04,Tp_T05,Vl_T05,Al_T05,Tp_T06,Vl_T06")
        sql.AppendLine("                                                    ,Al_T06,Tp_T07,Vl_T07,Al_T07,Tp_T08,Vl_T08,Al_T08,Tp_T09,Vl_T09,Al_T09,Tp_T10,Vl_T10,Al_T10,Tp_T11,Vl_T11,Al_T11,Tp_T12,Vl_T12,Al_T12,Tp_T13,Vl_T13,Al_T13,Tp_T14,Vl_T14,Al_T14,Tp_T15,Vl_T15")
        sql.AppendLine("                                                    ,Al_T15,Tp_T16,Vl_T16,Al_T16,Tp_T17,Vl_T17,Al_T17,Tp_T18,Vl_T18,Al_T18,Tp_T19,Vl_T19,Al_T19,Tp_T20,Vl_T20,Al_T20,Vl_IsentasICMS,Vl_NaoIncidenciaICMS,Vl_SubTribICMS,Vl_IsentasISS,Vl_NaoIncidenciaISS")
        sql.AppendLine("                                                    ,Vl_SubTribISS,Vl_DescontosICMS,Vl_DescontosISS,Vl_AcrescimosICMS,Vl_AcrescimosISS,Vl_CancelamentosICMS,Vl_CancelamentosISS,Ds_TotalizadoresParciaisNaoSujeitosAoICMS,Vl_TotalizadorSangria")
        sql.AppendLine("                                                    ,Vl_TotalizadorSuprimento,Vl_TotalizadorCancelamentosNaoFiscais,Vl_TotalizadorDescontosNaoFiscais,Vl_TotalizadorAcrescimosNaoFiscais,Ds_LetraIndicativaMemoriaAdicional,Ds_TipoECF")
        ' The alias is the same as in the table check, so both validation results are read under
        ' one column name, Qt_DiferencaCheckSum.
        sql.AppendLine("                                                    ,Ds_MarcaECF,Ds_ModeloECF,Dt_InstalacaoSoftwareECF,No_CnpjEmpresaUsuariaECF,Cd_IEstadualEmpresaUsuariaECF,Ic_PermiteDescontoISS,Ds_VersaoSoftwareBasicoECF,No_Serie)) As Qt_DiferencaCheckSum")
        ' The three key conditions narrow this to the report being checked; if several rows
        ' matched, each would yield its own difference row.
        sql.AppendLine("FROM   ReducaoZ")
        ' When no row matches the key, the result set is empty rather than a row with a
        ' difference, so callers must treat "no row" separately from 0.
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Dt_Movimento = @Dt_Movimento")
        sql.AppendLine("       And No_Impressora = @No_Impressora")

        Return sql.ToString

    End Function
#End Region

End Class
