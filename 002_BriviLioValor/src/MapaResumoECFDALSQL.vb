''' <summary>
''' Builds SQL text as plain strings for reading, inserting, updating and deleting rows of the
''' MapaResumoECF table, and for storing and checking integrity hashes on it. Nothing here opens a
''' connection or binds a value. The select builders share one pattern: a fixed column list, then a
''' WHERE clause built from whichever key arguments are nonzero, with named placeholders the caller
''' must bind. Update and delete pick a row by Cd_PessoaUsuaria, Dt_Movimento, No_Impressora and
''' Qt_ContReducoes, which the insert supplies along with every other column. The hash builders
''' write a keyed BINARY_CHECKSUM per row, store a Count in CheckSumTabela, and recompute the
''' per-row hash to compare it with the stored one.
''' </summary>
Friend Class MapaResumoECFDALSQL
#Region "Métodos Sql para MapaResumoECFDTO"

    ''' <summary>
    ''' SQL Consultar
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New System.Text.StringBuilder

        Return sql.ToString


    End Function

    ''' <summary>
    ''' SQL consultar
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da pessoa usuária</param>
    ''' <param name="DtMovimentoInicial">Data inicial do movimento</param>
    ''' <param name="DtMovimentoFinal">Data final do movimento</param>
    ''' <param name="NoImpressora">Número da impressora</param>
    ''' <param name="QtContReducoes">Contador de reduções</param>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = Nothing,
                                               Optional ByVal DtMovimentoInicial As DateTime = Nothing,
                                               Optional ByVal DtMovimentoFinal As DateTime = Nothing,
                                               Optional ByVal NoImpressora As Byte = Nothing,
                                               Optional ByVal QtContReducoes As Integer = Nothing) As String
        ' All five arguments are optional and default to Nothing, which for these value types
        ' means 0 or DateTime.MinValue. Each argument left at that default adds no condition, so a
        ' call with no arguments returns every row of the table.
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("SELECT ")
        ' The column list here and in _obterSQLSelect is identical line for line, so both return
        ' the same result shape. A column added to one list should be added to the other at the
        ' same place.
        sql.AppendLine("       MapaResumoECF.Cd_PessoaUsuaria,")
        sql.AppendLine("       MapaResumoECF.Dt_Movimento,")
        sql.AppendLine("       MapaResumoECF.No_Impressora,")
        sql.AppendLine("       MapaResumoECF.Qt_ContReducoes,")
        ' Columns with the same Tnn suffix belong together. The checksum builders below hash them
        ' as Tp, Vl, Al triples per slot, and the Case expressions further down label each slot
        ' from its Tp value.
        sql.AppendLine("       MapaResumoECF.Al_T01,")
        sql.AppendLine("       MapaResumoECF.Al_T02,")
        sql.AppendLine("       MapaResumoECF.Al_T03,")
        sql.AppendLine("       MapaResumoECF.Al_T04,")
        sql.AppendLine("       MapaResumoECF.Al_T05,")
        sql.AppendLine("       MapaResumoECF.Al_T06,")
        sql.AppendLine("       MapaResumoECF.Al_T07,")
        sql.AppendLine("       MapaResumoECF.Al_T08,")
        sql.AppendLine("       MapaResumoECF.Al_T09,")
        sql.AppendLine("       MapaResumoECF.Al_T10,")
        sql.AppendLine("       MapaResumoECF.Al_T11,")
        sql.AppendLine("       MapaResumoECF.Al_T12,")
        sql.AppendLine("       MapaResumoECF.Al_T13,")
        sql.AppendLine("       MapaResumoECF.Al_T14,")
        sql.AppendLine("       MapaResumoECF.Al_T15,")
        sql.AppendLine("       MapaResumoECF.Al_T16,")
        sql.AppendLine("       MapaResumoECF.Al_T17,")
        sql.AppendLine("       MapaResumoECF.Al_T18,")
        sql.AppendLine("       MapaResumoECF.Al_T19,")
        sql.AppendLine("       MapaResumoECF.Al_T20,")
        sql.AppendLine("       MapaResumoECF.Dt_EmissaoReducaoZ,")
        sql.AppendLine("       MapaResumoECF.Ic_Sincronizado,")
        ' No_Checksum is the stored hash written by _selectUpDateCheckSumDeRegistroPAFSQL. It is
        ' returned alongside the freshly computed No_CheckSum at the end of this list, so the
        ' result holds two columns whose names differ only in letter case.
        sql.AppendLine("       MapaResumoECF.No_Checksum,")
        sql.AppendLine("       MapaResumoECF.No_ContadorReinicioDeOperacao,")
        sql.AppendLine("       MapaResumoECF.No_CupomFiscalFinal,")
        sql.AppendLine("       MapaResumoECF.No_CupomFiscalInicial,")
        sql.AppendLine("       MapaResumoECF.No_OrdemUsuario,")
        sql.AppendLine("       MapaResumoECF.Qt_ContOperacoes,")
        sql.AppendLine("       MapaResumoECF.Tp_T01,")
        sql.AppendLine("       MapaResumoECF.Tp_T02,")
        sql.AppendLine("       MapaResumoECF.Tp_T03,")
        sql.AppendLine("       MapaResumoECF.Tp_T04,")
        sql.AppendLine("       MapaResumoECF.Tp_T05,")
        sql.AppendLine("       MapaResumoECF.Tp_T06,")
        sql.AppendLine("       MapaResumoECF.Tp_T07,")
        sql.AppendLine("       MapaResumoECF.Tp_T08,")
        sql.AppendLine("       MapaResumoECF.Tp_T09,")
        sql.AppendLine("       MapaResumoECF.Tp_T10,")
        sql.AppendLine("       MapaResumoECF.Tp_T11,")
        sql.AppendLine("       MapaResumoECF.Tp_T12,")
        sql.AppendLine("       MapaResumoECF.Tp_T13,")
        sql.AppendLine("       MapaResumoECF.Tp_T14,")
        sql.AppendLine("       MapaResumoECF.Tp_T15,")
        sql.AppendLine("       MapaResumoECF.Tp_T16,")
        sql.AppendLine("       MapaResumoECF.Tp_T17,")
        sql.AppendLine("       MapaResumoECF.Tp_T18,")
        sql.AppendLine("       MapaResumoECF.Tp_T19,")
        sql.AppendLine("       MapaResumoECF.Tp_T20,")
        ' These nine Vl_ columns come before the twenty Vl_Tnn columns here, while the checksum
        ' builders place Vl_Acrescimos after all the slots. The order in a select list has no
        ' effect on any hash.
        sql.AppendLine("       MapaResumoECF.Vl_Acrescimos,")
        sql.AppendLine("       MapaResumoECF.Vl_Cancelamentos,")
        sql.AppendLine("       MapaResumoECF.Vl_Descontos,")
        sql.AppendLine("       MapaResumoECF.Vl_GTotalFinal,")
        sql.AppendLine("       MapaResumoECF.Vl_GTotalInicial,")
        sql.AppendLine("       MapaResumoECF.Vl_Isentas,")
        sql.AppendLine("       MapaResumoECF.Vl_NaoIncidencia,")
        sql.AppendLine("       MapaResumoECF.Vl_Servicos,")
        sql.AppendLine("       MapaResumoECF.Vl_SubTrib,")
        sql.AppendLine("       MapaResumoECF.Vl_T01,")
        sql.AppendLine("       MapaResumoECF.Vl_T02,")
        sql.AppendLine("       MapaResumoECF.Vl_T03,")
        sql.AppendLine("       MapaResumoECF.Vl_T04,")
        sql.AppendLine("       MapaResumoECF.Vl_T05,")
        sql.AppendLine("       MapaResumoECF.Vl_T06,")
        sql.AppendLine("       MapaResumoECF.Vl_T07,")
        sql.AppendLine("       MapaResumoECF.Vl_T08,")
        sql.AppendLine("       MapaResumoECF.Vl_T09,")
        sql.AppendLine("       MapaResumoECF.Vl_T10,")
        sql.AppendLine("       MapaResumoECF.Vl_T11,")
        sql.AppendLine("       MapaResumoECF.Vl_T12,")
        sql.AppendLine("       MapaResumoECF.Vl_T13,")
        sql.AppendLine("       MapaResumoECF.Vl_T14,")
        sql.AppendLine("       MapaResumoECF.Vl_T15,")
        sql.AppendLine("       MapaResumoECF.Vl_T16,")
        sql.AppendLine("       MapaResumoECF.Vl_T17,")
        sql.AppendLine("       MapaResumoECF.Vl_T18,")
        sql.AppendLine("       MapaResumoECF.Vl_T19,")
        sql.AppendLine("       MapaResumoECF.Vl_T20,")
        ' Each Ds_Tnn column turns the slot's Tp code into a label: 0 gives the ICMS text and 1
        ' gives the ISS text. Any other value, NULL included, falls to the Else and gives an empty
        ' text. For example, Tp_T03 = 1 yields Ds_T03 = 'TOTALIZADOR ECF ISS'.
        sql.AppendLine("       Case Tp_T01 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T01,")
        sql.AppendLine("       Case Tp_T02 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T02,")
        sql.AppendLine("       Case Tp_T03 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T03,")
        sql.AppendLine("       Case Tp_T04 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T04,")
        sql.AppendLine("       Case Tp_T05 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T05,")
        sql.AppendLine("       Case Tp_T06 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T06,")
        sql.AppendLine("       Case Tp_T07 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T07,")
        sql.AppendLine("       Case Tp_T08 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T08,")
        sql.AppendLine("       Case Tp_T09 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T09,")
        sql.AppendLine("       Case Tp_T10 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T10,")
        sql.AppendLine("       Case Tp_T11 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T11,")
        sql.AppendLine("       Case Tp_T12 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T12,")
        sql.AppendLine("       Case Tp_T13 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T13,")
        sql.AppendLine("       Case Tp_T14 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T14,")
        sql.AppendLine("       Case Tp_T15 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T15,")
        sql.AppendLine("       Case Tp_T16 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T16,")
        sql.AppendLine("       Case Tp_T17 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T17,")
        sql.AppendLine("       Case Tp_T18 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T18,")
        sql.AppendLine("       Case Tp_T19 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T19,")
        sql.AppendLine("       Case Tp_T20 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T20,")
        ' BINARY_CHECKSUM(*) hashes every column of the row as it is now, including the stored
        ' No_Checksum and Ic_Sincronizado, so a change to any column normally changes this value.
        ' It is a different figure from the stored No_Checksum, which is hashed from a chosen
        ' column list and a leading literal.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ' The table has no alias, and the Case expressions name Tp_Tnn without the table prefix.
        ' These names resolve because MapaResumoECF is the only table in the FROM.
        sql.AppendLine("FROM   MapaResumoECF")
        ' IsWhereAdd starts False. The first condition appended writes WHERE and sets the flag,
        ' and every later condition writes And instead, so the clause is valid for any subset of
        ' active filters.
        Dim IsWhereAdd As Boolean
        ' CdPessoaUsuaria = 0 means no user filter. The placeholder is @CdPessoaUsuaria, without
        ' the underscore used by the insert, update and delete statements, so the caller's
        ' parameter names differ between the two groups.
        If CdPessoaUsuaria <> 0 Then
            If Not IsWhereAdd Then
                ' The trailing spaces after WHERE do no harm, because AppendLine puts the
                ' condition on the next line.
                sql.AppendLine("WHERE    ")
                IsWhereAdd = True
            Else
                sql.AppendLine("         And ")
            End If
            ' The condition carries no keyword of its own; the WHERE or And line just before it
            ' supplies one.
            sql.AppendLine("MapaResumoECF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' Both dates must differ from DateTime.MinValue, which is what Nothing gives a DateTime,
        ' for the range to apply. If only one date is set, no date condition is added. The
        ' non-short-circuit And evaluates both comparisons, which has no side effects here.
        If DtMovimentoInicial <> Nothing And DtMovimentoFinal <> Nothing Then
            If Not IsWhereAdd Then
                sql.AppendLine("WHERE    ")
                IsWhereAdd = True
            Else
                sql.AppendLine("         And ")
            End If
            ' Convert(Date, ...) drops the time part before comparing, and Between includes both
            ' ends. So a row stamped late on the final day still matches when @DtMovimentoFinal is
            ' that day at midnight.
            sql.AppendLine("Convert(Date,MapaResumoECF.Dt_Movimento) Between @DtMovimentoInicial And @DtMovimentoFinal")
        End If
        ' NoImpressora is a Byte, so it ranges from 0 to 255, and 0 means no printer filter.
        If NoImpressora <> 0 Then
            If Not IsWhereAdd Then
                sql.AppendLine("WHERE    ")
                IsWhereAdd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("MapaResumoECF.No_Impressora=@NoImpressora")
        End If
        ' Example: QtContReducoes = 7 with CdPessoaUsuaria = 3 and the rest at their defaults
        ' gives WHERE, the user condition, And, then Qt_ContReducoes=@QtContReducoes. The caller
        ' must then bind @CdPessoaUsuaria and @QtContReducoes.
        If QtContReducoes <> 0 Then
            If Not IsWhereAdd Then
                sql.AppendLine("WHERE    ")
                IsWhereAdd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("MapaResumoECF.Qt_ContReducoes=@QtContReducoes")
        End If
        ' The returned text names only the placeholders of the conditions that were added.
        ' Parameters bound for filters left at their default are not referenced.
        Return sql.ToString
    End Function

    ''' <summary>
    ''' SQL consultar sem lazy load
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer _
                                                     , ByRef DtMovimento As DateTime _
                                                     , ByRef NoImpressora As Byte _
                                                     , ByRef QtContReducoes As Integer) As String
        ' Same column list as _consultarSQLSelect, but the date filter is an exact match on one
        ' value and there is no range. The ByRef arguments are only read, never assigned, so the
        ' caller's variables are left unchanged.
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       MapaResumoECF.Cd_PessoaUsuaria,")
        sql.AppendLine("       MapaResumoECF.Dt_Movimento,")
        sql.AppendLine("       MapaResumoECF.No_Impressora,")
        sql.AppendLine("       MapaResumoECF.Qt_ContReducoes,")
        sql.AppendLine("       MapaResumoECF.Al_T01,")
        sql.AppendLine("       MapaResumoECF.Al_T02,")
        sql.AppendLine("       MapaResumoECF.Al_T03,")
        sql.AppendLine("       MapaResumoECF.Al_T04,")
        sql.AppendLine("       MapaResumoECF.Al_T05,")
        sql.AppendLine("       MapaResumoECF.Al_T06,")
        sql.AppendLine("       MapaResumoECF.Al_T07,")
        sql.AppendLine("       MapaResumoECF.Al_T08,")
        sql.AppendLine("       MapaResumoECF.Al_T09,")
        sql.AppendLine("       MapaResumoECF.Al_T10,")
        sql.AppendLine("       MapaResumoECF.Al_T11,")
        sql.AppendLine("       MapaResumoECF.Al_T12,")
        sql.AppendLine("       MapaResumoECF.Al_T13,")
        sql.AppendLine("       MapaResumoECF.Al_T14,")
        sql.AppendLine("       MapaResumoECF.Al_T15,")
        sql.AppendLine("       MapaResumoECF.Al_T16,")
        sql.AppendLine("       MapaResumoECF.Al_T17,")
        sql.AppendLine("       MapaResumoECF.Al_T18,")
        sql.AppendLine("       MapaResumoECF.Al_T19,")
        sql.AppendLine("       MapaResumoECF.Al_T20,")
        sql.AppendLine("       MapaResumoECF.Dt_EmissaoReducaoZ,")
        sql.AppendLine("       MapaResumoECF.Ic_Sincronizado,")
        sql.AppendLine("       MapaResumoECF.No_Checksum,")
        sql.AppendLine("       MapaResumoECF.No_ContadorReinicioDeOperacao,")
        sql.AppendLine("       MapaResumoECF.No_CupomFiscalFinal,")
        sql.AppendLine("       MapaResumoECF.No_CupomFiscalInicial,")
        sql.AppendLine("       MapaResumoECF.No_OrdemUsuario,")
        sql.AppendLine("       MapaResumoECF.Qt_ContOperacoes,")
        sql.AppendLine("       MapaResumoECF.Tp_T01,")
        sql.AppendLine("       MapaResumoECF.Tp_T02,")
        sql.AppendLine("       MapaResumoECF.Tp_T03,")
        sql.AppendLine("       MapaResumoECF.Tp_T04,")
        sql.AppendLine("       MapaResumoECF.Tp_T05,")
        sql.AppendLine("       MapaResumoECF.Tp_T06,")
        sql.AppendLine("       MapaResumoECF.Tp_T07,")
        sql.AppendLine("       MapaResumoECF.Tp_T08,")
        sql.AppendLine("       MapaResumoECF.Tp_T09,")
        sql.AppendLine("       MapaResumoECF.Tp_T10,")
        sql.AppendLine("       MapaResumoECF.Tp_T11,")
        sql.AppendLine("       MapaResumoECF.Tp_T12,")
        sql.AppendLine("       MapaResumoECF.Tp_T13,")
        sql.AppendLine("       MapaResumoECF.Tp_T14,")
        sql.AppendLine("       MapaResumoECF.Tp_T15,")
        sql.AppendLine("       MapaResumoECF.Tp_T16,")
        sql.AppendLine("       MapaResumoECF.Tp_T17,")
        sql.AppendLine("       MapaResumoECF.Tp_T18,")
        sql.AppendLine("       MapaResumoECF.Tp_T19,")
        sql.AppendLine("       MapaResumoECF.Tp_T20,")
        sql.AppendLine("       MapaResumoECF.Vl_Acrescimos,")
        sql.AppendLine("       MapaResumoECF.Vl_Cancelamentos,")
        sql.AppendLine("       MapaResumoECF.Vl_Descontos,")
        sql.AppendLine("       MapaResumoECF.Vl_GTotalFinal,")
        sql.AppendLine("       MapaResumoECF.Vl_GTotalInicial,")
        sql.AppendLine("       MapaResumoECF.Vl_Isentas,")
        sql.AppendLine("       MapaResumoECF.Vl_NaoIncidencia,")
        sql.AppendLine("       MapaResumoECF.Vl_Servicos,")
        sql.AppendLine("       MapaResumoECF.Vl_SubTrib,")
        sql.AppendLine("       MapaResumoECF.Vl_T01,")
        sql.AppendLine("       MapaResumoECF.Vl_T02,")
        sql.AppendLine("       MapaResumoECF.Vl_T03,")
        sql.AppendLine("       MapaResumoECF.Vl_T04,")
        sql.AppendLine("       MapaResumoECF.Vl_T05,")
        sql.AppendLine("       MapaResumoECF.Vl_T06,")
        sql.AppendLine("       MapaResumoECF.Vl_T07,")
        sql.AppendLine("       MapaResumoECF.Vl_T08,")
        sql.AppendLine("       MapaResumoECF.Vl_T09,")
        sql.AppendLine("       MapaResumoECF.Vl_T10,")
        sql.AppendLine("       MapaResumoECF.Vl_T11,")
        sql.AppendLine("       MapaResumoECF.Vl_T12,")
        sql.AppendLine("       MapaResumoECF.Vl_T13,")
        sql.AppendLine("       MapaResumoECF.Vl_T14,")
        sql.AppendLine("       MapaResumoECF.Vl_T15,")
        sql.AppendLine("       MapaResumoECF.Vl_T16,")
        sql.AppendLine("       MapaResumoECF.Vl_T17,")
        sql.AppendLine("       MapaResumoECF.Vl_T18,")
        sql.AppendLine("       MapaResumoECF.Vl_T19,")
        sql.AppendLine("       MapaResumoECF.Vl_T20,")
        sql.AppendLine("       Case Tp_T01 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T01,")
        sql.AppendLine("       Case Tp_T02 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T02,")
        sql.AppendLine("       Case Tp_T03 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T03,")
        sql.AppendLine("       Case Tp_T04 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T04,")
        sql.AppendLine("       Case Tp_T05 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T05,")
        sql.AppendLine("       Case Tp_T06 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T06,")
        sql.AppendLine("       Case Tp_T07 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T07,")
        sql.AppendLine("       Case Tp_T08 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T08,")
        sql.AppendLine("       Case Tp_T09 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T09,")
        sql.AppendLine("       Case Tp_T10 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T10,")
        sql.AppendLine("       Case Tp_T11 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T11,")
        sql.AppendLine("       Case Tp_T12 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T12,")
        sql.AppendLine("       Case Tp_T13 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T13,")
        sql.AppendLine("       Case Tp_T14 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T14,")
        sql.AppendLine("       Case Tp_T15 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T15,")
        sql.AppendLine("       Case Tp_T16 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T16,")
        sql.AppendLine("       Case Tp_T17 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T17,")
        sql.AppendLine("       Case Tp_T18 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T18,")
        sql.AppendLine("       Case Tp_T19 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T19,")
        sql.AppendLine("       Case Tp_T20 When 0 Then 'TOTALIZADOR ECF ICMS' When 1 Then 'TOTALIZADOR ECF ISS' Else '' End As Ds_T20,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   MapaResumoECF")
        Dim IsWhereAdd As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not IsWhereAdd Then
                sql.AppendLine("WHERE    ")
                IsWhereAdd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("MapaResumoECF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' DtMovimento <> Nothing compares with DateTime.MinValue. Unlike the range filter in
        ' _consultarSQLSelect, the stored Dt_Movimento is compared whole, time included, so
        ' @DtMovimento must carry the exact stored time for a row to match.
        If DtMovimento <> Nothing Then
            If Not IsWhereAdd Then
                sql.AppendLine("WHERE    ")
                IsWhereAdd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("MapaResumoECF.Dt_Movimento=@DtMovimento")
        End If
        ' If converts the Byte to a Boolean, which is True for any nonzero value, so this behaves
        ' the same as NoImpressora <> 0 in _consultarSQLSelect.
        If NoImpressora Then
            If Not IsWhereAdd Then
                sql.AppendLine("WHERE    ")
                IsWhereAdd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("MapaResumoECF.No_Impressora=@NoImpressora")
        End If
        ' An Integer in an If is likewise True when nonzero, so QtContReducoes = 0 adds no
        ' condition.
        If QtContReducoes Then
            If Not IsWhereAdd Then
                sql.AppendLine("WHERE    ")
                IsWhereAdd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("MapaResumoECF.Qt_ContReducoes=@QtContReducoes")
        End If
        ' When all four keys are given, the WHERE names every key column, the same ones that the
        ' update and delete statements match on.
        Return sql.ToString

    End Function



    ''' <summary>
    ''' SQL existe
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer _
                                    , ByRef DtMovimento As DateTime _
                                            , ByRef NoImpressora As Byte _
                                            , ByRef QtContReducoes As Integer) As String
        ' Builds the same four-key filter as _obterSQLSelect. The table's stored columns come in
        ' alphabetical order after Cd_PessoaUsuaria, with no Ds_Tnn labels and no computed
        ' checksum.
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       MapaResumoECF.Cd_PessoaUsuaria,")
        sql.AppendLine("       MapaResumoECF.Al_T01,")
        sql.AppendLine("       MapaResumoECF.Al_T02,")
        sql.AppendLine("       MapaResumoECF.Al_T03,")
        sql.AppendLine("       MapaResumoECF.Al_T04,")
        sql.AppendLine("       MapaResumoECF.Al_T05,")
        sql.AppendLine("       MapaResumoECF.Al_T06,")
        sql.AppendLine("       MapaResumoECF.Al_T07,")
        sql.AppendLine("       MapaResumoECF.Al_T08,")
        sql.AppendLine("       MapaResumoECF.Al_T09,")
        sql.AppendLine("       MapaResumoECF.Al_T10,")
        sql.AppendLine("       MapaResumoECF.Al_T11,")
        sql.AppendLine("       MapaResumoECF.Al_T12,")
        sql.AppendLine("       MapaResumoECF.Al_T13,")
        sql.AppendLine("       MapaResumoECF.Al_T14,")
        sql.AppendLine("       MapaResumoECF.Al_T15,")
        sql.AppendLine("       MapaResumoECF.Al_T16,")
        sql.AppendLine("       MapaResumoECF.Al_T17,")
        sql.AppendLine("       MapaResumoECF.Al_T18,")
        sql.AppendLine("       MapaResumoECF.Al_T19,")
        sql.AppendLine("       MapaResumoECF.Al_T20,")
        sql.AppendLine("       MapaResumoECF.Dt_EmissaoReducaoZ,")
        sql.AppendLine("       MapaResumoECF.Dt_Movimento,")
        sql.AppendLine("       MapaResumoECF.Ic_Sincronizado,")
        sql.AppendLine("       MapaResumoECF.No_Checksum,")
        sql.AppendLine("       MapaResumoECF.No_ContadorReinicioDeOperacao,")
        sql.AppendLine("       MapaResumoECF.No_CupomFiscalFinal,")
        sql.AppendLine("       MapaResumoECF.No_CupomFiscalInicial,")
        sql.AppendLine("       MapaResumoECF.No_Impressora,")
        sql.AppendLine("       MapaResumoECF.No_OrdemUsuario,")
        sql.AppendLine("       MapaResumoECF.Qt_ContOperacoes,")
        sql.AppendLine("       MapaResumoECF.Qt_ContReducoes,")
        sql.AppendLine("       MapaResumoECF.Tp_T01,")
        sql.AppendLine("       MapaResumoECF.Tp_T02,")
        sql.AppendLine("       MapaResumoECF.Tp_T03,")
        sql.AppendLine("       MapaResumoECF.Tp_T04,")
        sql.AppendLine("       MapaResumoECF.Tp_T05,")
        sql.AppendLine("       MapaResumoECF.Tp_T06,")
        sql.AppendLine("       MapaResumoECF.Tp_T07,")
        sql.AppendLine("       MapaResumoECF.Tp_T08,")
        sql.AppendLine("       MapaResumoECF.Tp_T09,")
        sql.AppendLine("       MapaResumoECF.Tp_T10,")
        sql.AppendLine("       MapaResumoECF.Tp_T11,")
        sql.AppendLine("       MapaResumoECF.Tp_T12,")
        sql.AppendLine("       MapaResumoECF.Tp_T13,")
        sql.AppendLine("       MapaResumoECF.Tp_T14,")
        sql.AppendLine("       MapaResumoECF.Tp_T15,")
        sql.AppendLine("       MapaResumoECF.Tp_T16,")
        sql.AppendLine("       MapaResumoECF.Tp_T17,")
        sql.AppendLine("       MapaResumoECF.Tp_T18,")
        sql.AppendLine("       MapaResumoECF.Tp_T19,")
        sql.AppendLine("       MapaResumoECF.Tp_T20,")
        sql.AppendLine("       MapaResumoECF.Vl_Acrescimos,")
        sql.AppendLine("       MapaResumoECF.Vl_Cancelamentos,")
        sql.AppendLine("       MapaResumoECF.Vl_Descontos,")
        sql.AppendLine("       MapaResumoECF.Vl_GTotalFinal,")
        sql.AppendLine("       MapaResumoECF.Vl_GTotalInicial,")
        sql.AppendLine("       MapaResumoECF.Vl_Isentas,")
        sql.AppendLine("       MapaResumoECF.Vl_NaoIncidencia,")
        sql.AppendLine("       MapaResumoECF.Vl_Servicos,")
        sql.AppendLine("       MapaResumoECF.Vl_SubTrib,")
        sql.AppendLine("       MapaResumoECF.Vl_T01,")
        sql.AppendLine("       MapaResumoECF.Vl_T02,")
        sql.AppendLine("       MapaResumoECF.Vl_T03,")
        sql.AppendLine("       MapaResumoECF.Vl_T04,")
        sql.AppendLine("       MapaResumoECF.Vl_T05,")
        sql.AppendLine("       MapaResumoECF.Vl_T06,")
        sql.AppendLine("       MapaResumoECF.Vl_T07,")
        sql.AppendLine("       MapaResumoECF.Vl_T08,")
        sql.AppendLine("       MapaResumoECF.Vl_T09,")
        sql.AppendLine("       MapaResumoECF.Vl_T10,")
        sql.AppendLine("       MapaResumoECF.Vl_T11,")
        sql.AppendLine("       MapaResumoECF.Vl_T12,")
        sql.AppendLine("       MapaResumoECF.Vl_T13,")
        sql.AppendLine("       MapaResumoECF.Vl_T14,")
        sql.AppendLine("       MapaResumoECF.Vl_T15,")
        sql.AppendLine("       MapaResumoECF.Vl_T16,")
        sql.AppendLine("       MapaResumoECF.Vl_T17,")
        sql.AppendLine("       MapaResumoECF.Vl_T18,")
        sql.AppendLine("       MapaResumoECF.Vl_T19,")
        ' Vl_T20 has no trailing comma because it ends the list, so a column added after it needs
        ' a comma here first.
        sql.AppendLine("       MapaResumoECF.Vl_T20")
        sql.AppendLine("FROM   MapaResumoECF")
        Dim IsWhereAdd As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not IsWhereAdd Then
                sql.AppendLine("WHERE    ")
                IsWhereAdd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("MapaResumoECF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' The date is again an exact match including the time part, as in _obterSQLSelect.
        If DtMovimento <> Nothing Then
            If Not IsWhereAdd Then
                sql.AppendLine("WHERE    ")
                IsWhereAdd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("MapaResumoECF.Dt_Movimento=@DtMovimento")
        End If
        ' The Byte and the Integer are again used directly as Booleans, so 0 means no filter for
        ' the printer and for the reduction count.
        If NoImpressora Then
            If Not IsWhereAdd Then
                sql.AppendLine("WHERE    ")
                IsWhereAdd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("MapaResumoECF.No_Impressora=@NoImpressora")
        End If
        If QtContReducoes Then
            If Not IsWhereAdd Then
                sql.AppendLine("WHERE    ")
                IsWhereAdd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("MapaResumoECF.Qt_ContReducoes=@QtContReducoes")
        End If
        ' When every key is zero or at its default, no WHERE is written and every row of the table
        ' is returned.
        Return sql.ToString
    End Function

    ''' <summary>
    ''' SQL obterNoCheckSum
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer _
                                    , ByRef DtMovimento As DateTime _
                                            , ByRef NoImpressora As Byte _
                                            , ByRef QtContReducoes As Integer) As String
        ' Returns only BINARY_CHECKSUM(*) for the matching rows. It is computed the same way as
        ' the No_CheckSum column of _consultarSQLSelect and _obterSQLSelect, so for a row that
        ' hasn't changed since it was read, the two values are equal.
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("SELECT ")
        ' This is the whole-row hash. It is neither the stored No_Checksum nor the keyed hash that
        ' the PAF builders below compute from a fixed column list.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   MapaResumoECF")
        Dim IsWhereAdd As Boolean
        ' The filter block is identical to the ones in _existeSQLSelect and _obterSQLSelect, so
        ' the three methods select the same rows for the same arguments.
        If CdPessoaUsuaria <> 0 Then
            If Not IsWhereAdd Then
                sql.AppendLine("WHERE    ")
                IsWhereAdd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("MapaResumoECF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DtMovimento <> Nothing Then
            If Not IsWhereAdd Then
                sql.AppendLine("WHERE    ")
                IsWhereAdd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("MapaResumoECF.Dt_Movimento=@DtMovimento")
        End If
        If NoImpressora Then
            If Not IsWhereAdd Then
                sql.AppendLine("WHERE    ")
                IsWhereAdd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("MapaResumoECF.No_Impressora=@NoImpressora")
        End If
        If QtContReducoes Then
            If Not IsWhereAdd Then
                sql.AppendLine("WHERE    ")
                IsWhereAdd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("MapaResumoECF.Qt_ContReducoes=@QtContReducoes")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' SQL Inserir
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        'Comando SQL
        Dim sql As New System.Text.StringBuilder
        ' The column list and the VALUES list each hold the same 81 entries in the same order, and
        ' SQL pairs them by position, not by name. A column added to one list must be added to the
        ' other at the same place.
        sql.AppendLine("INSERT INTO MapaResumoECF")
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
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Dt_EmissaoReducaoZ")
        sql.AppendLine("           ,Dt_Movimento")
        sql.AppendLine("           ,Ic_Sincronizado")
        ' The insert stores No_Checksum from @No_Checksum as given. The keyed validation compares
        ' against what _selectUpDateCheckSumDeRegistroPAFSQL writes, not against whatever the
        ' insert supplied.
        sql.AppendLine("           ,No_Checksum")
        sql.AppendLine("           ,No_ContadorReinicioDeOperacao")
        sql.AppendLine("           ,No_CupomFiscalFinal")
        sql.AppendLine("           ,No_CupomFiscalInicial")
        sql.AppendLine("           ,No_Impressora")
        sql.AppendLine("           ,No_OrdemUsuario")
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
        sql.AppendLine("           ,Vl_Acrescimos")
        sql.AppendLine("           ,Vl_Cancelamentos")
        sql.AppendLine("           ,Vl_Descontos")
        sql.AppendLine("           ,Vl_GTotalFinal")
        sql.AppendLine("           ,Vl_GTotalInicial")
        sql.AppendLine("           ,Vl_Isentas")
        sql.AppendLine("           ,Vl_NaoIncidencia")
        sql.AppendLine("           ,Vl_Servicos")
        sql.AppendLine("           ,Vl_SubTrib")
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
        sql.AppendLine("           ,Vl_T20)")
        sql.AppendLine("VALUES")
        ' These placeholders use the underscored column names, such as @Cd_PessoaUsuaria, unlike
        ' the filter placeholders of the select builders.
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
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Dt_EmissaoReducaoZ")
        sql.AppendLine("           ,@Dt_Movimento")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@No_Checksum")
        sql.AppendLine("           ,@No_ContadorReinicioDeOperacao")
        sql.AppendLine("           ,@No_CupomFiscalFinal")
        sql.AppendLine("           ,@No_CupomFiscalInicial")
        sql.AppendLine("           ,@No_Impressora")
        sql.AppendLine("           ,@No_OrdemUsuario")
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
        sql.AppendLine("           ,@Vl_Acrescimos")
        sql.AppendLine("           ,@Vl_Cancelamentos")
        sql.AppendLine("           ,@Vl_Descontos")
        sql.AppendLine("           ,@Vl_GTotalFinal")
        sql.AppendLine("           ,@Vl_GTotalInicial")
        sql.AppendLine("           ,@Vl_Isentas")
        sql.AppendLine("           ,@Vl_NaoIncidencia")
        sql.AppendLine("           ,@Vl_Servicos")
        sql.AppendLine("           ,@Vl_SubTrib")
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
        sql.AppendLine("           ,@Vl_T20)")
        Return sql.ToString

    End Function

    ''' <summary>
    ''' SQL Alterar
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        ' Every stored column except the four key columns is overwritten from a parameter. The
        ' keys appear only in the WHERE, so this statement can't change a row's key.
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("Update MapaResumoECF")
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
        sql.AppendLine("      ,Dt_EmissaoReducaoZ = @Dt_EmissaoReducaoZ")
        ' Ic_Sincronizado and No_Checksum are among the overwritten columns, so the caller has to
        ' bind values for them too; whatever those parameters hold replaces the stored values.
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,No_Checksum = @No_Checksum")
        sql.AppendLine("      ,No_ContadorReinicioDeOperacao = @No_ContadorReinicioDeOperacao")
        sql.AppendLine("      ,No_CupomFiscalFinal = @No_CupomFiscalFinal")
        sql.AppendLine("      ,No_CupomFiscalInicial = @No_CupomFiscalInicial")
        sql.AppendLine("      ,No_OrdemUsuario = @No_OrdemUsuario")
        sql.AppendLine("      ,Qt_ContOperacoes = @Qt_ContOperacoes")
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
        sql.AppendLine("      ,Vl_Acrescimos = @Vl_Acrescimos")
        sql.AppendLine("      ,Vl_Cancelamentos = @Vl_Cancelamentos")
        sql.AppendLine("      ,Vl_Descontos = @Vl_Descontos")
        sql.AppendLine("      ,Vl_GTotalFinal = @Vl_GTotalFinal")
        sql.AppendLine("      ,Vl_GTotalInicial = @Vl_GTotalInicial")
        sql.AppendLine("      ,Vl_Isentas = @Vl_Isentas")
        sql.AppendLine("      ,Vl_NaoIncidencia = @Vl_NaoIncidencia")
        sql.AppendLine("      ,Vl_Servicos = @Vl_Servicos")
        sql.AppendLine("      ,Vl_SubTrib = @Vl_SubTrib")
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
        ' All four keys are bound through underscored names. If no row matches, the statement
        ' changes nothing and raises no error of its own.
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Dt_Movimento = @Dt_Movimento")
        sql.AppendLine("       And No_Impressora = @No_Impressora")
        sql.AppendLine("       And Qt_ContReducoes = @Qt_ContReducoes")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' SQL Excluir
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        ' Deletes the row that matches all four keys. No condition here is optional, so a key
        ' passed at a default value still takes part in the match.
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   MapaResumoECF")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Dt_Movimento = @Dt_Movimento")
        sql.AppendLine("       And No_Impressora = @No_Impressora")
        ' A successful delete lowers the Count that _selectUpDateCheckSumDeTabelaPAFSQL stores by
        ' one per row removed. The deleted row's Qt_ContReducoes matched a parameter, so it wasn't
        ' NULL and was counted. The stored figure stays behind until that update runs again.
        sql.AppendLine("       And Qt_ContReducoes = @Qt_ContReducoes")
        Return sql.ToString

    End Function

    ''' <summary>
    ''' SQL UPDATE CHECK SUM DE REGISTRO DE PAF ECF
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        ' Writes to No_CheckSum a hash of a fixed literal followed by a chosen list of the row's
        ' columns. The literal and the column order both affect the result, so both validation
        ' builders must use the same literal and list in the same order, or rows will stop
        ' matching.
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("Update MapaResumoECF")
        ' No_Checksum is left out of the list because it is the target, and hashing it would make
        ' the stored value depend on itself. Ic_Sincronizado is also left out, so changing only
        ' that flag keeps the stored hash valid.
        sql.AppendLine("SET    No_CheckSum = BINARY_CHECKSUM('na67ca',Cd_PessoaUsuaria,Dt_Movimento,No_Impressora,Qt_ContReducoes,Qt_ContOperacoes,No_CupomFiscalInicial,No_CupomFiscalFinal,Vl_GTotalFinal,Vl_GTotalInicial,Vl_Cancelamentos,Vl_Descontos")
        ' Within each slot the columns run Tp, Vl, Al, and Vl_Acrescimos sits after the twentieth
        ' slot rather than with the other Vl_ totals. This order is part of the hash.
        sql.AppendLine("                             ,Vl_Servicos,Vl_SubTrib,Vl_Isentas,Vl_NaoIncidencia,Tp_T01,Vl_T01,Al_T01,Tp_T02,Vl_T02,Al_T02,Tp_T03,Vl_T03,Al_T03,Tp_T04,Vl_T04,Al_T04,Tp_T05,Vl_T05,Al_T05,Tp_T06,Vl_T06,Al_T06")
        sql.AppendLine("                             ,Tp_T07,Vl_T07,Al_T07,Tp_T08,Vl_T08,Al_T08,Tp_T09,Vl_T09,Al_T09,Tp_T10,Vl_T10,Al_T10,Tp_T11,Vl_T11,Al_T11,Tp_T12,Vl_T12,Al_T12,Tp_T13,Vl_T13,Al_T13,Tp_T14,Vl_T14,Al_T14,Tp_T15,Vl_T15")
        ' The argument list spans four AppendLine calls, each continuation starting with a comma,
        ' and the parenthesis after No_OrdemUsuario closes the BINARY_CHECKSUM call.
        sql.AppendLine("                             ,Al_T15,Tp_T16,Vl_T16,Al_T16,Tp_T17,Vl_T17,Al_T17,Tp_T18,Vl_T18,Al_T18,Tp_T19,Vl_T19,Al_T19,Tp_T20,Vl_T20,Al_T20,Vl_Acrescimos,No_ContadorReinicioDeOperacao,Dt_EmissaoReducaoZ,No_OrdemUsuario)")
        ' All four key columns are matched here, so only the one record is recomputed. The row is
        ' hashed from its own columns.
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Dt_Movimento = @Dt_Movimento")
        sql.AppendLine("       And No_Impressora = @No_Impressora")
        sql.AppendLine("       And Qt_ContReducoes = @Qt_ContReducoes")

        ' The hash reads the row as stored. If a hashed column is later changed without running
        ' this statement again, the validation builders report a nonzero difference for that row.
        Return sql.ToString

    End Function

    ''' <summary>
    ''' SQL UPDATE CHECK DE TABELA PARA PAF ECF
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        ' Stores, in the CheckSumTabela row whose Nm_Tabela is MapaResumoECF, the Count of
        ' non-NULL Qt_ContReducoes values in MapaResumoECF. For example, twelve such rows make it
        ' write 12, and an empty table gives 0.
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(Qt_ContReducoes),0) FROM MapaResumoECF)")
        ' If CheckSumTabela has no row with that Nm_Tabela, the statement changes nothing; it
        ' doesn't insert one.
        sql.AppendLine("WHERE  Nm_Tabela = 'MapaResumoECF'")
        Return sql.ToString

    End Function

    ''' <summary>
    ''' SQL VALIDAR CHECK DE TABELA PARA PAF DE MAPA RESUMO ECF
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        ' Returns one row per MapaResumoECF row, each holding the absolute stored No_CheckSum
        ' minus the absolute recomputed hash; 0 means the hashed columns agree with the stored
        ' value. Example: stored 5120 and recomputed 5120 give 0, while a recomputed 4871 gives
        ' 249. Because both sides pass through ABS, a stored -5120 against a recomputed 5120 also
        ' gives 0.
        Dim sql As New System.Text.StringBuilder
        ' The literal and the column list must stay identical to those in
        ' _selectUpDateCheckSumDeRegistroPAFSQL. IsNull turns a NULL hash into 0, leaving
        ' ABS(No_CheckSum) as the result, while a NULL stored No_CheckSum makes the result NULL.
        sql.AppendLine("SELECT ABS(No_CheckSum) - ABS(IsNull(BINARY_CHECKSUM('na67ca',Cd_PessoaUsuaria,Dt_Movimento,No_Impressora,Qt_ContReducoes,Qt_ContOperacoes,No_CupomFiscalInicial,No_CupomFiscalFinal,Vl_GTotalFinal,Vl_GTotalInicial,Vl_Cancelamentos,Vl_Descontos")
        sql.AppendLine("                                               ,Vl_Servicos,Vl_SubTrib,Vl_Isentas,Vl_NaoIncidencia,Tp_T01,Vl_T01,Al_T01,Tp_T02,Vl_T02,Al_T02,Tp_T03,Vl_T03,Al_T03,Tp_T04,Vl_T04,Al_T04,Tp_T05,Vl_T05,Al_T05,Tp_T06,Vl_T06,Al_T06")
        sql.AppendLine("                                               ,Tp_T07,Vl_T07,Al_T07,Tp_T08,Vl_T08,Al_T08,Tp_T09,Vl_T09,Al_T09,Tp_T10,Vl_T10,Al_T10,Tp_T11,Vl_T11,Al_T11,Tp_T12,Vl_T12,Al_T12,Tp_T13,Vl_T13,Al_T13,Tp_T14,Vl_T14,Al_T14,Tp_T15,Vl_T15")
        sql.AppendLine("                                               ,Al_T15,Tp_T16,Vl_T16,Al_T16,Tp_T17,Vl_T17,Al_T17,Tp_T18,Vl_T18,Al_T18,Tp_T19,Vl_T19,Al_T19,Tp_T20,Vl_T20,Al_T20,Vl_Acrescimos,No_ContadorReinicioDeOperacao,Dt_EmissaoReducaoZ,No_OrdemUsuario),0)) As Qt_DiferencaCheckSum")
        ' There is no WHERE, so every row is checked, and an empty table gives an empty result.
        sql.AppendLine("FROM MapaResumoECF")
        Return sql.ToString

    End Function

    ''' <summary>
    ''' SQL VALIDAR CHECK SUM DE REGISTRO PARA PAF ECF DE MAPA RESUMO ECF
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        ' The same recomputation restricted to one user, date and printer. Qt_ContReducoes is not
        ' in the WHERE. Several rows can come back when more than one
        ' reduction count shares those three keys, and each must be 0 for all of them to be
        ' intact.
        Dim sql As New System.Text.StringBuilder
        ' Unlike the table-wide check, the hash has no IsNull around it, so a NULL hash gives a
        ' NULL difference here rather than ABS(No_CheckSum). The literal and the column list must
        ' still match the update that writes the stored value.
        sql.AppendLine("SELECT ABS(No_CheckSum) - ABS(BINARY_CHECKSUM('na67ca',Cd_PessoaUsuaria,Dt_Movimento,No_Impressora,Qt_ContReducoes,Qt_ContOperacoes,No_CupomFiscalInicial,No_CupomFiscalFinal,Vl_GTotalFinal,Vl_GTotalInicial,Vl_Cancelamentos,Vl_Descontos")
        sql.AppendLine("                                       ,Vl_Servicos,Vl_SubTrib,Vl_Isentas,Vl_NaoIncidencia,Tp_T01,Vl_T01,Al_T01,Tp_T02,Vl_T02,Al_T02,Tp_T03,Vl_T03,Al_T03,Tp_T04,Vl_T04,Al_T04,Tp_T05,Vl_T05,Al_T05,Tp_T06,Vl_T06,Al_T06")
        sql.AppendLine("                                       ,Tp_T07,Vl_T07,Al_T07,Tp_T08,Vl_T08,Al_T08,Tp_T09,Vl_T09,Al_T09,Tp_T10,Vl_T10,Al_T10,Tp_T11,Vl_T11,Al_T11,Tp_T12,Vl_T12,Al_T12,Tp_T13,Vl_T13,Al_T13,Tp_T14,Vl_T14,Al_T14,Tp_T15,Vl_T15")
        sql.AppendLine("                                       ,Al_T15,Tp_T16,Vl_T16,Al_T16,Tp_T17,Vl_T17,Al_T17,Tp_T18,Vl_T18,Al_T18,Tp_T19,Vl_T19,Al_T19,Tp_T20,Vl_T20,Al_T20,Vl_Acrescimos,No_ContadorReinicioDeOperacao,Dt_EmissaoReducaoZ,No_OrdemUsuario)) As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   MapaResumoECF")
        ' The placeholders use the underscored names, as in the update and delete statements. Only
        ' these three are referenced, and @Dt_Movimento must equal the stored value exactly, time
        ' included.
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Dt_Movimento = @Dt_Movimento")
        sql.AppendLine("       And No_Impressora = @No_Impressora")
        Return sql.ToString

    End Function

#End Region

End Class
