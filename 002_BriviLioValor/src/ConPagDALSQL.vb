Friend Class ConPagDALSQL

#Region " MIT - Comandos - Select "

    ''' <summary>
    ''' Returns a batch that hands out one value per execution. It reads the 'Cd_ConPag' counter,
    ''' combines it with Parametro.No_BD, and then advances the counter, so the value returned is
    ''' the one from before the increment.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim lstrSQL As New System.Text.StringBuilder

        ' The explicit transaction makes the read and the increment one unit. The locks taken by
        ' the read are held until COMMIT, so two callers running this batch at the same time are
        ' serialized and cannot read the same No_Sequencial.
        lstrSQL.AppendLine("BEGIN TRANSACTION")
        ' The result is built by joining text, not by arithmetic. For example, No_Sequencial 42
        ' and No_BD 3 give '42' + '3' = '423', which converts to 423. If the joined text is larger
        ' than the integer range (2147483647), the outer Convert raises an error instead of
        ' returning a value.
        lstrSQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        ' UPDLOCK takes an update lock on the counter row during the read, and HOLDLOCK keeps that
        ' lock until the transaction ends. Without them, a concurrent batch could read the same
        ' value before this batch's UPDATE runs. Parametro is joined with no condition, so each
        ' row in Parametro produces one result row.
        lstrSQL.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro  ")
        lstrSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_ConPag'")

        ' The increment runs after the read. With No_BD 3, the next execution reads 43 and returns
        ' 433.
        lstrSQL.AppendLine("UPDATE SequenciadorGeral ")
        lstrSQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        lstrSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_ConPag'")
        lstrSQL.AppendLine("COMMIT TRANSACTION")

        Return lstrSQL.ToString
    End Function

    ''' <summary>
    ''' Builds the main listing query. An Integer argument left at Nothing is 0, and a 0 adds no
    ''' filter. Each nonzero argument adds an equality test on its column. With all three arguments
    ''' at 0 the query returns every ConPag row. A stored key or type of 0 cannot be filtered on,
    ''' because it looks the same as the default.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdConPag As Integer = Nothing, _
                                               Optional CdPessoaUsuaria As Integer = Nothing, _
                                                Optional NoTipoFaturamento As Integer = Nothing) As String
        Dim lstrSQL As New System.Text.StringBuilder

        ' Raw columns come first, then the computed text columns Ds_TipoPeriodo and Ds_Periodo1 to
        ' Ds_Periodo5, then No_CheckSum. _obterSQLSelect lists them in the same order, so rows
        ' from either statement can be read the same way.
        lstrSQL.AppendLine("SELECT ")
        lstrSQL.AppendLine("       ConPag.Cd_ConPag,")
        lstrSQL.AppendLine("       ConPag.Cd_PessoaUsuaria,")
        lstrSQL.AppendLine("       ConPag.Ic_Sincronizado,")
        lstrSQL.AppendLine("       ConPag.No_TipoFaturamento,")
        lstrSQL.AppendLine("       ConPag.Qt_A1,")
        lstrSQL.AppendLine("       ConPag.Qt_A2,")
        lstrSQL.AppendLine("       ConPag.Qt_A3,")
        lstrSQL.AppendLine("       ConPag.Qt_A4,")
        lstrSQL.AppendLine("       ConPag.Qt_A5,")
        lstrSQL.AppendLine("       ConPag.Qt_De1,")
        lstrSQL.AppendLine("       ConPag.Qt_De2,")
        lstrSQL.AppendLine("       ConPag.Qt_De3,")
        lstrSQL.AppendLine("       ConPag.Qt_De4,")
        lstrSQL.AppendLine("       ConPag.Qt_De5,")
        lstrSQL.AppendLine("       ConPag.Qt_DiasPrazo,")
        lstrSQL.AppendLine("       ConPag.Qt_Fechamento1,")
        lstrSQL.AppendLine("       ConPag.Qt_Fechamento2,")
        lstrSQL.AppendLine("       ConPag.Qt_Fechamento3,")
        lstrSQL.AppendLine("       ConPag.Qt_Fechamento4,")
        lstrSQL.AppendLine("       ConPag.Qt_Fechamento5,")
        lstrSQL.AppendLine("       ConPag.Qt_Pagamento1,")
        lstrSQL.AppendLine("       ConPag.Qt_Pagamento2,")
        lstrSQL.AppendLine("       ConPag.Qt_Pagamento3,")
        lstrSQL.AppendLine("       ConPag.Qt_Pagamento4,")
        lstrSQL.AppendLine("       ConPag.Qt_Pagamento5,")
        ' No_TipoFaturamento chooses both this label and the layout of every Ds_Periodo column
        ' below. These Case expressions have no Else, so a type outside 1 to 3 leaves
        ' Ds_TipoPeriodo and all five Ds_Periodo columns NULL.
        lstrSQL.AppendLine("       Case No_TipoFaturamento")
        lstrSQL.AppendLine("            When 1 Then 'POR DIA DA SEMANA'")
        lstrSQL.AppendLine("            When 2 Then 'POR DIA DO MES'")
        lstrSQL.AppendLine("            When 3 Then 'PRAZO FIXO'")
        lstrSQL.AppendLine("       End As Ds_TipoPeriodo,")
        ' Ds_Periodo1 is the only period column that has text for type 3. For types 1 and 2 it
        ' also differs from periods 2 to 5 in how it handles NULL.
        lstrSQL.AppendLine("       Case No_TipoFaturamento")
        ' For type 1, each of the four fields maps codes 1 to 7 to a day label. A NULL field is
        ' first turned into 0, which matches no When, so that inner Case yields NULL. Joining with
        ' + then makes the whole expression NULL, and the outer IsNull turns it into ''. As a
        ' result, a single field outside 1 to 7 blanks the entire description.
        lstrSQL.AppendLine("            When 1 Then IsNull(Case IsNull(Qt_De1,0)")
        lstrSQL.AppendLine("                    When 1 Then 'DE:DOM ' When 2 Then 'DE:SEG ' When 3 Then 'DE:TER ' When 4 Then 'DE:QUA ' When 5 Then 'DE:QUI ' When 6 Then 'DE:SEX ' When 7 Then 'DE:SAB ' End +")
        lstrSQL.AppendLine("            Case IsNull(Qt_A1,0)  ")
        lstrSQL.AppendLine("                    When 1 Then 'A DOM - '  When 2 Then 'A SEG - ' When 3 Then 'A TER - ' When 4 Then 'A QUA - ' When 5 Then 'A QUI - '  When 6 Then 'A SEX - ' When 7 Then 'A SAB - ' End +")
        lstrSQL.AppendLine("            Case IsNull(Qt_Fechamento1,0)  ")
        lstrSQL.AppendLine("                    When 1 Then 'FAT.:DOM - ' When 2 Then 'FAT.:SEG - ' When 3 Then 'FAT.:TER - ' When 4 Then 'FAT.:QUA - ' When 5 Then 'FAT.:QUI - ' When 6 Then 'FAT.:SEX - ' When 7 Then 'FAT.:SAB - ' End +")
        lstrSQL.AppendLine("            Case IsNull(Qt_Pagamento1,0)  ")
        ' Example: Qt_De1 2, Qt_A1 6, Qt_Fechamento1 6 and Qt_Pagamento1 2 give 'DE:SEG A SEX -
        ' FAT.:SEX - VEN.:SEG. '. A payment code of 7 ends in 'VEN.:SAB' with no dot or trailing
        ' space, unlike the other six codes.
        lstrSQL.AppendLine("                    When 1 Then 'VEN.:DOM. '  When 2 Then 'VEN.:SEG. '  When 3 Then 'VEN.:TER. '  When 4 Then 'VEN.:QUA. '  When 5 Then 'VEN.:QUI. '  When 6 Then 'VEN.:SEX. '  When 7 Then 'VEN.:SAB'    End,'')")
        ' For type 2 the numbers are printed as stored. Only the 'DE:' part sits inside IsNull, so
        ' a NULL Qt_De1 just drops that part. A NULL in Qt_A1, Qt_Fechamento1 or Qt_Pagamento1,
        ' however, makes Ds_Periodo1 NULL. Example: 1, 15, 16, 25 give 'DE:1 A 15 -  FAT.:16 -
        ' VEN.:25', with two spaces after the first dash because of the extra ' '.
        lstrSQL.AppendLine("            When 2 Then IsNull('DE:' + Convert(Varchar,Qt_De1),'') + ' ' +")
        lstrSQL.AppendLine("                   'A ' + Convert(Varchar,Qt_A1) + ' - ' + ' ' +")
        lstrSQL.AppendLine("                   'FAT.:' + Convert(Varchar,Qt_Fechamento1) + ' - ' +")
        lstrSQL.AppendLine("                   'VEN.:' + Convert(Varchar,Qt_Pagamento1)")
        ' Type 3 uses only Qt_DiasPrazo: a value of 30 gives 'VENCIMENTO EM:30 DIA(S)'. The '
        ' DIA(S)' suffix sits outside the IsNull, so a NULL Qt_DiasPrazo leaves just ' DIA(S)'.
        lstrSQL.AppendLine("            When 3 Then IsNull('VENCIMENTO EM:' + Convert(Varchar,Qt_DiasPrazo),'') + ' DIA(S)'")
        lstrSQL.AppendLine("       End As Ds_Periodo1,")
        ' Periods 2 to 5 repeat one pattern using their own numbered columns. For type 1 they
        ' match period 1 exactly. For type 2 they add a zero test and wrap the whole text in
        ' IsNull. For type 3 they are empty.
        lstrSQL.AppendLine("       Case No_TipoFaturamento")
        lstrSQL.AppendLine("            When 1 Then IsNull(Case IsNull(Qt_De2,0)")
        lstrSQL.AppendLine("                   When 1 Then 'DE:DOM ' When 2 Then 'DE:SEG ' When 3 Then 'DE:TER '  When 4 Then 'DE:QUA '  When 5 Then 'DE:QUI '  When 6 Then 'DE:SEX '  When 7 Then 'DE:SAB '  End +")
        lstrSQL.AppendLine("            Case IsNull(Qt_A2,0)  ")
        lstrSQL.AppendLine("                   When 1 Then 'A DOM - '    When 2 Then 'A SEG - ' When 3 Then 'A TER - ' When 4 Then 'A QUA - ' When 5 Then 'A QUI - ' When 6 Then 'A SEX - ' When 7 Then 'A SAB - ' End +")
        lstrSQL.AppendLine("            Case IsNull(Qt_Fechamento2,0)  ")
        lstrSQL.AppendLine("                   When 1 Then 'FAT.:DOM - ' When 2 Then 'FAT.:SEG - ' When 3 Then 'FAT.:TER - ' When 4 Then 'FAT.:QUA - ' When 5 Then 'FAT.:QUI - ' When 6 Then 'FAT.:SEX - ' When 7 Then 'FAT.:SAB - ' End +")
        lstrSQL.AppendLine("            Case IsNull(Qt_Pagamento2,0)  ")
        lstrSQL.AppendLine("                   When 1 Then 'VEN.:DOM. '  When 2 Then 'VEN.:SEG. ' When 3 Then 'VEN.:TER. ' When 4 Then 'VEN.:QUA. '  When 5 Then 'VEN.:QUI. ' When 6 Then 'VEN.:SEX. ' When 7 Then 'VEN.:SAB' End,'')")
        ' For type 2, a Qt_De2 of 0 yields '' straight away. A NULL Qt_De2 fails the = 0 test and
        ' falls to Else, where IsNull covers the whole joined text. So a NULL in any of the four
        ' fields also yields '' here, unlike period 1.
        lstrSQL.AppendLine("            When 2 Then Case When Qt_De2 = 0 Then ''")
        lstrSQL.AppendLine("                    Else IsNull('DE:'   + Convert(Varchar,Qt_De2)         + ' '   +")
        lstrSQL.AppendLine("                                'A '    + Convert(Varchar,Qt_A2)          + ' - ' +")
        lstrSQL.AppendLine("                                'FAT.:' + Convert(Varchar,Qt_Fechamento2) + ' - ' +")
        lstrSQL.AppendLine("                                'VEN.:' + Convert(Varchar,Qt_Pagamento2),'')")
        lstrSQL.AppendLine("                                 End")
        ' Type 3 has a single period, so periods 2 to 5 give an empty string rather than NULL. A
        ' caller can therefore show them without a null check.
        lstrSQL.AppendLine("                       When 3 Then ''")
        lstrSQL.AppendLine("       End As Ds_Periodo2,")
        lstrSQL.AppendLine("       Case No_TipoFaturamento")
        lstrSQL.AppendLine("            When 1 Then IsNull(Case IsNull(Qt_De3,0)")
        lstrSQL.AppendLine("            When 1 Then 'DE:DOM '  When 2 Then 'DE:SEG '  When 3 Then 'DE:TER '  When 4 Then 'DE:QUA ' When 5 Then 'DE:QUI '  When 6 Then 'DE:SEX ' When 7 Then 'DE:SAB ' End +")
        lstrSQL.AppendLine("                 Case IsNull(Qt_A3,0)  ")
        lstrSQL.AppendLine("                       When 1 Then 'A DOM - '  When 2 Then 'A SEG - '  When 3 Then 'A TER - '  When 4 Then 'A QUA - '  When 5 Then 'A QUI - ' When 6 Then 'A SEX - ' When 7 Then 'A SAB - ' End +")
        lstrSQL.AppendLine("                 Case IsNull(Qt_Fechamento3,0)  ")
        lstrSQL.AppendLine("                       When 1 Then 'FAT.:DOM - ' When 2 Then 'FAT.:SEG - ' When 3 Then 'FAT.:TER - ' When 4 Then 'FAT.:QUA - ' When 5 Then 'FAT.:QUI - ' When 6 Then 'FAT.:SEX - ' When 7 Then 'FAT.:SAB - ' End +")
        lstrSQL.AppendLine("                 Case IsNull(Qt_Pagamento3,0)  ")
        lstrSQL.AppendLine("                       When 1 Then 'VEN.:DOM. '  When 2 Then 'VEN.:SEG. '  When 3 Then 'VEN.:TER. '  When 4 Then 'VEN.:QUA. '  When 5 Then 'VEN.:QUI. ' When 6 Then 'VEN.:SEX. ' When 7 Then 'VEN.:SAB' End,'')")
        lstrSQL.AppendLine("            When 2 Then Case When Qt_De3 = 0 Then ''")
        lstrSQL.AppendLine("            Else IsNull('DE:'   + Convert(Varchar,Qt_De3)         + ' '   +")
        lstrSQL.AppendLine("                        'A '    + Convert(Varchar,Qt_A3)          + ' - ' +")
        lstrSQL.AppendLine("                        'FAT.:' + Convert(Varchar,Qt_Fechamento3) + ' - ' +")
        lstrSQL.AppendLine("                        'VEN.:' + Convert(Varchar,Qt_Pagamento3),'')")
        lstrSQL.AppendLine("                         End")
        lstrSQL.AppendLine("            When 3 Then ''")
        lstrSQL.AppendLine("       End As Ds_Periodo3,")
        lstrSQL.AppendLine("       Case No_TipoFaturamento")
        lstrSQL.AppendLine("            When 1 Then IsNull(Case IsNull(Qt_De4,0)")
        lstrSQL.AppendLine("                    When 1 Then 'DE:DOM '  When 2 Then 'DE:SEG ' When 3 Then 'DE:TER ' When 4 Then 'DE:QUA ' When 5 Then 'DE:QUI ' When 6 Then 'DE:SEX ' When 7 Then 'DE:SAB ' End +")
        lstrSQL.AppendLine("            Case IsNull(Qt_A4,0)")
        lstrSQL.AppendLine("                    When 1 Then 'A DOM - '  When 2 Then 'A SEG - ' When 3 Then 'A TER - ' When 4 Then 'A QUA - ' When 5 Then 'A QUI - ' When 6 Then 'A SEX - ' When 7 Then 'A SAB - ' End +")
        lstrSQL.AppendLine("            Case IsNull(Qt_Fechamento4,0)")
        lstrSQL.AppendLine("                    When 1 Then 'FAT.:DOM - ' When 2 Then 'FAT.:SEG - ' When 3 Then 'FAT.:TER - ' When 4 Then 'FAT.:QUA - ' When 5 Then 'FAT.:QUI - ' When 6 Then 'FAT.:SEX - ' When 7 Then 'FAT.:SAB - ' End +")
        lstrSQL.AppendLine("            Case IsNull(Qt_Pagamento4,0)")
        lstrSQL.AppendLine("                    When 1 Then 'VEN.:DOM. ' When 2 Then 'VEN.:SEG. ' When 3 Then 'VEN.:TER. ' When 4 Then 'VEN.:QUA. ' When 5 Then 'VEN.:QUI. ' When 6 Then 'VEN.:SEX. ' When 7 Then 'VEN.:SAB' End,'')")
        ' This When 2 still belongs to the outer Case on No_TipoFaturamento for Ds_Periodo4, even
        ' though it is indented to look nested under the type 1 branch.
        lstrSQL.AppendLine("                    When 2 Then Case When Qt_De4 = 0 Then ''")
        lstrSQL.AppendLine("             Else IsNull('DE:'   + Convert(Varchar,Qt_De4)         + ' '   +")
        lstrSQL.AppendLine("                         'A '    + Convert(Varchar,Qt_A4)          + ' - ' +")
        lstrSQL.AppendLine("                         'FAT.:' + Convert(Varchar,Qt_Fechamento4) + ' - ' +")
        lstrSQL.AppendLine("                         'VEN.:' + Convert(Varchar,Qt_Pagamento4),'')")
        lstrSQL.AppendLine("                          End")
        lstrSQL.AppendLine("             When 3 Then ''")
        lstrSQL.AppendLine("       End As Ds_Periodo4,")
        ' Period 5 is the last group. It matches the five numbered column groups that the insert
        ' and update statements write.
        lstrSQL.AppendLine("       Case No_TipoFaturamento")
        lstrSQL.AppendLine("            When 1 Then IsNull(Case IsNull(Qt_De5,0)")
        lstrSQL.AppendLine("                   When 1 Then 'DE:DOM ' When 2 Then 'DE:SEG ' When 3 Then 'DE:TER ' When 4 Then 'DE:QUA ' When 5 Then 'DE:QUI ' When 6 Then 'DE:SEX ' When 7 Then 'DE:SAB ' End +")
        lstrSQL.AppendLine("            Case IsNull(Qt_A5,0)  ")
        lstrSQL.AppendLine("                   When 1 Then 'A DOM - ' When 2 Then 'A SEG - ' When 3 Then 'A TER - ' When 4 Then 'A QUA - ' When 5 Then 'A QUI - ' When 6 Then 'A SEX - ' When 7 Then 'A SAB - ' End +")
        lstrSQL.AppendLine("            Case IsNull(Qt_Fechamento5,0)")
        lstrSQL.AppendLine("                   When 1 Then 'FAT.:DOM - ' When 2 Then 'FAT.:SEG - ' When 3 Then 'FAT.:TER - ' When 4 Then 'FAT.:QUA - ' When 5 Then 'FAT.:QUI - ' When 6 Then 'FAT.:SEX - ' When 7 Then 'FAT.:SAB - ' End +")
        lstrSQL.AppendLine("            Case IsNull(Qt_Pagamento5,0)")
        lstrSQL.AppendLine("                  When 1 Then 'VEN.:DOM. ' When 2 Then 'VEN.:SEG. ' When 3 Then 'VEN.:TER. ' When 4 Then 'VEN.:QUA. ' When 5 Then 'VEN.:QUI. ' When 6 Then 'VEN.:SEX. ' When 7 Then 'VEN.:SAB' End,'')")
        lstrSQL.AppendLine("            When 2 Then Case When Qt_De5 = 0 Then ''")
        lstrSQL.AppendLine("            Else IsNull('DE:'   + Convert(Varchar,Qt_De5)         + ' '   +")
        lstrSQL.AppendLine("                        'A '    + Convert(Varchar,Qt_A5)          + ' - ' +")
        lstrSQL.AppendLine("                        'FAT.:' + Convert(Varchar,Qt_Fechamento5) + ' - ' +")
        lstrSQL.AppendLine("                        'VEN.:' + Convert(Varchar,Qt_Pagamento5),'')")
        lstrSQL.AppendLine("                         End")
        lstrSQL.AppendLine("           When 3 Then ''")
        lstrSQL.AppendLine("       End As Ds_Periodo5,")
        ' BINARY_CHECKSUM(*) covers the stored ConPag columns of the row, not the computed
        ' description columns. _obterNoCheckSumSQLSelect therefore returns the same value for the
        ' same unchanged row, and comparing the two shows whether the row changed between reads.
        ' Equal checksums do not prove the rows are identical, because different data can produce
        ' the same checksum.
        lstrSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        lstrSQL.AppendLine("FROM   ConPag")

        ' lblnWhere starts as False. The first active filter writes WHERE and sets the flag, and
        ' later filters write And. This keeps the clause valid for any combination of arguments,
        ' including none.
        Dim lblnWhere As Boolean
        ' In Visual Basic, comparing an Integer with Nothing compares it with 0. So this test
        ' means "a nonzero code was passed".
        If CdConPag <> Nothing Then
            If Not lblnWhere Then
                lstrSQL.AppendLine("WHERE    ")
                lblnWhere = True
            Else
                lstrSQL.AppendLine("         And ")
            End If
            ' The placeholder is @CdConPag, with no underscore. Whenever this line is emitted, the
            ' command must have a parameter bound under exactly this name.
            lstrSQL.AppendLine("ConPag.Cd_ConPag=@CdConPag")
        End If

        ' Filtering on the user alone returns every ConPag row that belongs to that user.
        If CdPessoaUsuaria <> Nothing Then
            If Not lblnWhere Then
                lstrSQL.AppendLine("WHERE    ")
                lblnWhere = True
            Else
                lstrSQL.AppendLine("         And ")
            End If
            lstrSQL.AppendLine("ConPag.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' Type codes 1 to 3 are nonzero, so each of them can be used as a filter. Passing 0 lists
        ' all types.
        If NoTipoFaturamento <> Nothing Then
            If Not lblnWhere Then
                lstrSQL.AppendLine("WHERE    ")
                lblnWhere = True
            Else
                lstrSQL.AppendLine("         And ")
            End If
            lstrSQL.AppendLine("ConPag.No_TipoFaturamento=@NoTipoFaturamento")
        End If

        Return lstrSQL.ToString
    End Function

    ''' <summary>
    ''' Uses the same select list as _consultarSQLSelect but filters only by code and user. The
    ''' ByRef arguments are only read here, never assigned, so the caller's variables come back
    ''' unchanged. A zero in either argument skips that filter, and zero in both returns the whole
    ''' table.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdConPag As Integer, _
                                               ByRef CdPessoaUsuaria As Integer) As String
        Dim lstrSQL As New System.Text.StringBuilder

        lstrSQL.AppendLine("SELECT ")
        lstrSQL.AppendLine("       ConPag.Cd_ConPag,")
        lstrSQL.AppendLine("       ConPag.Cd_PessoaUsuaria,")
        lstrSQL.AppendLine("       ConPag.Ic_Sincronizado,")
        lstrSQL.AppendLine("       ConPag.No_TipoFaturamento,")
        lstrSQL.AppendLine("       ConPag.Qt_A1,")
        lstrSQL.AppendLine("       ConPag.Qt_A2,")
        lstrSQL.AppendLine("       ConPag.Qt_A3,")
        lstrSQL.AppendLine("       ConPag.Qt_A4,")
        lstrSQL.AppendLine("       ConPag.Qt_A5,")
        lstrSQL.AppendLine("       ConPag.Qt_De1,")
        lstrSQL.AppendLine("       ConPag.Qt_De2,")
        lstrSQL.AppendLine("       ConPag.Qt_De3,")
        lstrSQL.AppendLine("       ConPag.Qt_De4,")
        lstrSQL.AppendLine("       ConPag.Qt_De5,")
        lstrSQL.AppendLine("       ConPag.Qt_DiasPrazo,")
        lstrSQL.AppendLine("       ConPag.Qt_Fechamento1,")
        lstrSQL.AppendLine("       ConPag.Qt_Fechamento2,")
        lstrSQL.AppendLine("       ConPag.Qt_Fechamento3,")
        lstrSQL.AppendLine("       ConPag.Qt_Fechamento4,")
        lstrSQL.AppendLine("       ConPag.Qt_Fechamento5,")
        lstrSQL.AppendLine("       ConPag.Qt_Pagamento1,")
        lstrSQL.AppendLine("       ConPag.Qt_Pagamento2,")
        lstrSQL.AppendLine("       ConPag.Qt_Pagamento3,")
        lstrSQL.AppendLine("       ConPag.Qt_Pagamento4,")
        lstrSQL.AppendLine("       ConPag.Qt_Pagamento5,")
        ' The computed description columns here copy those in _consultarSQLSelect. Any change to
        ' the text layout must be made in both places, or the two statements will describe the
        ' same row differently.
        lstrSQL.AppendLine("       Case No_TipoFaturamento")
        lstrSQL.AppendLine("            When 1 Then 'POR DIA DA SEMANA'")
        lstrSQL.AppendLine("            When 2 Then 'POR DIA DO MES'")
        lstrSQL.AppendLine("            When 3 Then 'PRAZO FIXO'")
        lstrSQL.AppendLine("       End As Ds_TipoPeriodo,")
        lstrSQL.AppendLine("       Case No_TipoFaturamento")
        lstrSQL.AppendLine("            When 1 Then IsNull(Case IsNull(Qt_De1,0)")
        lstrSQL.AppendLine("                    When 1 Then 'DE:DOM ' When 2 Then 'DE:SEG ' When 3 Then 'DE:TER ' When 4 Then 'DE:QUA ' When 5 Then 'DE:QUI ' When 6 Then 'DE:SEX ' When 7 Then 'DE:SAB ' End +")
        lstrSQL.AppendLine("            Case IsNull(Qt_A1,0)  ")
        lstrSQL.AppendLine("                    When 1 Then 'A DOM - '  When 2 Then 'A SEG - ' When 3 Then 'A TER - ' When 4 Then 'A QUA - ' When 5 Then 'A QUI - '  When 6 Then 'A SEX - ' When 7 Then 'A SAB - ' End +")
        lstrSQL.AppendLine("            Case IsNull(Qt_Fechamento1,0)  ")
        lstrSQL.AppendLine("                    When 1 Then 'FAT.:DOM - ' When 2 Then 'FAT.:SEG - ' When 3 Then 'FAT.:TER - ' When 4 Then 'FAT.:QUA - ' When 5 Then 'FAT.:QUI - ' When 6 Then 'FAT.:SEX - ' When 7 Then 'FAT.:SAB - ' End +")
        lstrSQL.AppendLine("            Case IsNull(Qt_Pagamento1,0)  ")
        lstrSQL.AppendLine("                    When 1 Then 'VEN.:DOM. '  When 2 Then 'VEN.:SEG. '  When 3 Then 'VEN.:TER. '  When 4 Then 'VEN.:QUA. '  When 5 Then 'VEN.:QUI. '  When 6 Then 'VEN.:SEX. '  When 7 Then 'VEN.:SAB'    End,'')")
        lstrSQL.AppendLine("            When 2 Then IsNull('DE:' + Convert(Varchar,Qt_De1),'') + ' ' +")
        lstrSQL.AppendLine("                   'A ' + Convert(Varchar,Qt_A1) + ' - ' + ' ' +")
        lstrSQL.AppendLine("                   'FAT.:' + Convert(Varchar,Qt_Fechamento1) + ' - ' +")
        lstrSQL.AppendLine("                   'VEN.:' + Convert(Varchar,Qt_Pagamento1)")
        lstrSQL.AppendLine("            When 3 Then IsNull('VENCIMENTO EM:' + Convert(Varchar,Qt_DiasPrazo),'') + ' DIA(S)'")
        lstrSQL.AppendLine("       End As Ds_Periodo1,")
        lstrSQL.AppendLine("       Case No_TipoFaturamento")
        lstrSQL.AppendLine("            When 1 Then IsNull(Case IsNull(Qt_De2,0)")
        lstrSQL.AppendLine("                   When 1 Then 'DE:DOM ' When 2 Then 'DE:SEG ' When 3 Then 'DE:TER '  When 4 Then 'DE:QUA '  When 5 Then 'DE:QUI '  When 6 Then 'DE:SEX '  When 7 Then 'DE:SAB '  End +")
        lstrSQL.AppendLine("            Case IsNull(Qt_A2,0)  ")
        lstrSQL.AppendLine("                   When 1 Then 'A DOM - '    When 2 Then 'A SEG - ' When 3 Then 'A TER - ' When 4 Then 'A QUA - ' When 5 Then 'A QUI - ' When 6 Then 'A SEX - ' When 7 Then 'A SAB - ' End +")
        lstrSQL.AppendLine("            Case IsNull(Qt_Fechamento2,0)  ")
        lstrSQL.AppendLine("                   When 1 Then 'FAT.:DOM - ' When 2 Then 'FAT.:SEG - ' When 3 Then 'FAT.:TER - ' When 4 Then 'FAT.:QUA - ' When 5 Then 'FAT.:QUI - ' When 6 Then 'FAT.:SEX - ' When 7 Then 'FAT.:SAB - ' End +")
        lstrSQL.AppendLine("            Case IsNull(Qt_Pagamento2,0)  ")
        lstrSQL.AppendLine("                   When 1 Then 'VEN.:DOM. '  When 2 Then 'VEN.:SEG. ' When 3 Then 'VEN.:TER. ' When 4 Then 'VEN.:QUA. '  When 5 Then 'VEN.:QUI. ' When 6 Then 'VEN.:SEX. ' When 7 Then 'VEN.:SAB' End,'')")
        lstrSQL.AppendLine("            When 2 Then Case When Qt_De2 = 0 Then ''")
        lstrSQL.AppendLine("                    Else IsNull('DE:'   + Convert(Varchar,Qt_De2)         + ' '   +")
        lstrSQL.AppendLine("                                'A '    + Convert(Varchar,Qt_A2)          + ' - ' +")
        lstrSQL.AppendLine("                                'FAT.:' + Convert(Varchar,Qt_Fechamento2) + ' - ' +")
        lstrSQL.AppendLine("                                'VEN.:' + Convert(Varchar,Qt_Pagamento2),'')")
        lstrSQL.AppendLine("                                 End")
        lstrSQL.AppendLine("                       When 3 Then ''")
        lstrSQL.AppendLine("       End As Ds_Periodo2,")
        lstrSQL.AppendLine("       Case No_TipoFaturamento")
        lstrSQL.AppendLine("            When 1 Then IsNull(Case IsNull(Qt_De3,0)")
        lstrSQL.AppendLine("            When 1 Then 'DE:DOM '  When 2 Then 'DE:SEG '  When 3 Then 'DE:TER '  When 4 Then 'DE:QUA ' When 5 Then 'DE:QUI '  When 6 Then 'DE:SEX ' When 7 Then 'DE:SAB ' End +")
        lstrSQL.AppendLine("                 Case IsNull(Qt_A3,0)  ")
        lstrSQL.AppendLine("                       When 1 Then 'A DOM - '  When 2 Then 'A SEG - '  When 3 Then 'A TER - '  When 4 Then 'A QUA - '  When 5 Then 'A QUI - ' When 6 Then 'A SEX - ' When 7 Then 'A SAB - ' End +")
        lstrSQL.AppendLine("                 Case IsNull(Qt_Fechamento3,0)  ")
        lstrSQL.AppendLine("                       When 1 Then 'FAT.:DOM - ' When 2 Then 'FAT.:SEG - ' When 3 Then 'FAT.:TER - ' When 4 Then 'FAT.:QUA - ' When 5 Then 'FAT.:QUI - ' When 6 Then 'FAT.:SEX - ' When 7 Then 'FAT.:SAB - ' End +")
        lstrSQL.AppendLine("                 Case IsNull(Qt_Pagamento3,0)  ")
        lstrSQL.AppendLine("                       When 1 Then 'VEN.:DOM. '  When 2 Then 'VEN.:SEG. '  When 3 Then 'VEN.:TER. '  When 4 Then 'VEN.:QUA. '  When 5 Then 'VEN.:QUI. ' When 6 Then 'VEN.:SEX. ' When 7 Then 'VEN.:SAB' End,'')")
        lstrSQL.AppendLine("            When 2 Then Case When Qt_De3 = 0 Then ''")
        lstrSQL.AppendLine("            Else IsNull('DE:'   + Convert(Varchar,Qt_De3)         + ' '   +")
        lstrSQL.AppendLine("                        'A '    + Convert(Varchar,Qt_A3)          + ' - ' +")
        lstrSQL.AppendLine("                        'FAT.:' + Convert(Varchar,Qt_Fechamento3) + ' - ' +")
        lstrSQL.AppendLine("                        'VEN.:' + Convert(Varchar,Qt_Pagamento3),'')")
        lstrSQL.AppendLine("                         End")
        lstrSQL.AppendLine("            When 3 Then ''")
        lstrSQL.AppendLine("       End As Ds_Periodo3,")
        lstrSQL.AppendLine("       Case No_TipoFaturamento")
        lstrSQL.AppendLine("            When 1 Then IsNull(Case IsNull(Qt_De4,0)")
        lstrSQL.AppendLine("                    When 1 Then 'DE:DOM '  When 2 Then 'DE:SEG ' When 3 Then 'DE:TER ' When 4 Then 'DE:QUA ' When 5 Then 'DE:QUI ' When 6 Then 'DE:SEX ' When 7 Then 'DE:SAB ' End +")
        lstrSQL.AppendLine("            Case IsNull(Qt_A4,0)")
        lstrSQL.AppendLine("                    When 1 Then 'A DOM - '  When 2 Then 'A SEG - ' When 3 Then 'A TER - ' When 4 Then 'A QUA - ' When 5 Then 'A QUI - ' When 6 Then 'A SEX - ' When 7 Then 'A SAB - ' End +")
        lstrSQL.AppendLine("            Case IsNull(Qt_Fechamento4,0)")
        lstrSQL.AppendLine("                    When 1 Then 'FAT.:DOM - ' When 2 Then 'FAT.:SEG - ' When 3 Then 'FAT.:TER - ' When 4 Then 'FAT.:QUA - ' When 5 Then 'FAT.:QUI - ' When 6 Then 'FAT.:SEX - ' When 7 Then 'FAT.:SAB - ' End +")
        lstrSQL.AppendLine("            Case IsNull(Qt_Pagamento4,0)")
        lstrSQL.AppendLine("                    When 1 Then 'VEN.:DOM. ' When 2 Then 'VEN.:SEG. ' When 3 Then 'VEN.:TER. ' When 4 Then 'VEN.:QUA. ' When 5 Then 'VEN.:QUI. ' When 6 Then 'VEN.:SEX. ' When 7 Then 'VEN.:SAB' End,'')")
        lstrSQL.AppendLine("                    When 2 Then Case When Qt_De4 = 0 Then ''")
        lstrSQL.AppendLine("             Else IsNull('DE:'   + Convert(Varchar,Qt_De4)         + ' '   +")
        lstrSQL.AppendLine("                         'A '    + Convert(Varchar,Qt_A4)          + ' - ' +")
        lstrSQL.AppendLine("                         'FAT.:' + Convert(Varchar,Qt_Fechamento4) + ' - ' +")
        lstrSQL.AppendLine("                         'VEN.:' + Convert(Varchar,Qt_Pagamento4),'')")
        lstrSQL.AppendLine("                          End")
        lstrSQL.AppendLine("             When 3 Then ''")
        lstrSQL.AppendLine("       End As Ds_Periodo4,")
        lstrSQL.AppendLine("       Case No_TipoFaturamento")
        lstrSQL.AppendLine("            When 1 Then IsNull(Case IsNull(Qt_De5,0)")
        lstrSQL.AppendLine("                   When 1 Then 'DE:DOM ' When 2 Then 'DE:SEG ' When 3 Then 'DE:TER ' When 4 Then 'DE:QUA ' When 5 Then 'DE:QUI ' When 6 Then 'DE:SEX ' When 7 Then 'DE:SAB ' End +")
        lstrSQL.AppendLine("            Case IsNull(Qt_A5,0)  ")
        lstrSQL.AppendLine("                   When 1 Then 'A DOM - ' When 2 Then 'A SEG - ' When 3 Then 'A TER - ' When 4 Then 'A QUA - ' When 5 Then 'A QUI - ' When 6 Then 'A SEX - ' When 7 Then 'A SAB - ' End +")
        lstrSQL.AppendLine("            Case IsNull(Qt_Fechamento5,0)")
        lstrSQL.AppendLine("                   When 1 Then 'FAT.:DOM - ' When 2 Then 'FAT.:SEG - ' When 3 Then 'FAT.:TER - ' When 4 Then 'FAT.:QUA - ' When 5 Then 'FAT.:QUI - ' When 6 Then 'FAT.:SEX - ' When 7 Then 'FAT.:SAB - ' End +")
        lstrSQL.AppendLine("            Case IsNull(Qt_Pagamento5,0)")
        lstrSQL.AppendLine("                  When 1 Then 'VEN.:DOM. ' When 2 Then 'VEN.:SEG. ' When 3 Then 'VEN.:TER. ' When 4 Then 'VEN.:QUA. ' When 5 Then 'VEN.:QUI. ' When 6 Then 'VEN.:SEX. ' When 7 Then 'VEN.:SAB' End,'')")
        lstrSQL.AppendLine("            When 2 Then Case When Qt_De5 = 0 Then ''")
        lstrSQL.AppendLine("            Else IsNull('DE:'   + Convert(Varchar,Qt_De5)         + ' '   +")
        lstrSQL.AppendLine("                        'A '    + Convert(Varchar,Qt_A5)          + ' - ' +")
        lstrSQL.AppendLine("                        'FAT.:' + Convert(Varchar,Qt_Fechamento5) + ' - ' +")
        lstrSQL.AppendLine("                        'VEN.:' + Convert(Varchar,Qt_Pagamento5),'')")
        lstrSQL.AppendLine("                         End")
        lstrSQL.AppendLine("           When 3 Then ''")
        lstrSQL.AppendLine("       End As Ds_Periodo5,")
        ' This is the same row checksum as in the other selects. It can be compared with the
        ' result of _obterNoCheckSumSQLSelect for the same keys.
        lstrSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        lstrSQL.AppendLine("FROM   ConPag")

        ' The filter logic is the same as in _consultarSQLSelect, minus the type filter. It uses
        ' the same @CdConPag and @CdPessoaUsuaria placeholder names.
        Dim lblnWhere As Boolean
        If CdConPag <> Nothing Then
            If Not lblnWhere Then
                lstrSQL.AppendLine("WHERE    ")
                lblnWhere = True
            Else
                lstrSQL.AppendLine("         And ")
            End If
            lstrSQL.AppendLine("ConPag.Cd_ConPag=@CdConPag")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If Not lblnWhere Then
                lstrSQL.AppendLine("WHERE    ")
                lblnWhere = True
            Else
                lstrSQL.AppendLine("         And ")
            End If
            lstrSQL.AppendLine("ConPag.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return lstrSQL.ToString
    End Function

    ''' <summary>
    ''' Returns only the stored columns, without descriptions or checksum, using the same two
    ''' optional filters. The query just returns the matching rows, so whether a row exists is
    ''' decided from what comes back.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdConPag As Integer, _
                                            ByRef CdPessoaUsuaria As Integer) As String

        Dim lstrSQL As New System.Text.StringBuilder

        ' Cd_PessoaUsuaria comes before Cd_ConPag here, the reverse of the other selects. Code
        ' that reads columns by position must use this order for this statement.
        lstrSQL.AppendLine("SELECT ")
        lstrSQL.AppendLine("       ConPag.Cd_PessoaUsuaria,")
        lstrSQL.AppendLine("       ConPag.Cd_ConPag,")
        lstrSQL.AppendLine("       ConPag.Ic_Sincronizado,")
        lstrSQL.AppendLine("       ConPag.No_TipoFaturamento,")
        lstrSQL.AppendLine("       ConPag.Qt_A1,")
        lstrSQL.AppendLine("       ConPag.Qt_A2,")
        lstrSQL.AppendLine("       ConPag.Qt_A3,")
        lstrSQL.AppendLine("       ConPag.Qt_A4,")
        lstrSQL.AppendLine("       ConPag.Qt_A5,")
        lstrSQL.AppendLine("       ConPag.Qt_De1,")
        lstrSQL.AppendLine("       ConPag.Qt_De2,")
        lstrSQL.AppendLine("       ConPag.Qt_De3,")
        lstrSQL.AppendLine("       ConPag.Qt_De4,")
        lstrSQL.AppendLine("       ConPag.Qt_De5,")
        lstrSQL.AppendLine("       ConPag.Qt_DiasPrazo,")
        lstrSQL.AppendLine("       ConPag.Qt_Fechamento1,")
        lstrSQL.AppendLine("       ConPag.Qt_Fechamento2,")
        lstrSQL.AppendLine("       ConPag.Qt_Fechamento3,")
        lstrSQL.AppendLine("       ConPag.Qt_Fechamento4,")
        lstrSQL.AppendLine("       ConPag.Qt_Fechamento5,")
        lstrSQL.AppendLine("       ConPag.Qt_Pagamento1,")
        lstrSQL.AppendLine("       ConPag.Qt_Pagamento2,")
        lstrSQL.AppendLine("       ConPag.Qt_Pagamento3,")
        lstrSQL.AppendLine("       ConPag.Qt_Pagamento4,")
        lstrSQL.AppendLine("       ConPag.Qt_Pagamento5")
        lstrSQL.AppendLine("FROM   ConPag")

        Dim lblnWhere As Boolean
        If CdConPag <> Nothing Then
            If Not lblnWhere Then
                lstrSQL.AppendLine("WHERE    ")
                lblnWhere = True
            Else
                lstrSQL.AppendLine("         And ")
            End If
            lstrSQL.AppendLine("ConPag.Cd_ConPag=@CdConPag")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If Not lblnWhere Then
                lstrSQL.AppendLine("WHERE    ")
                lblnWhere = True
            Else
                lstrSQL.AppendLine("         And ")
            End If
            lstrSQL.AppendLine("ConPag.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return lstrSQL.ToString
    End Function

    ''' <summary>
    ''' Returns only No_CheckSum for the filtered rows, which is lighter than the full select. For a
    ''' given row it yields the same value as the No_CheckSum column of _consultarSQLSelect and
    ''' _obterSQLSelect. With both keys at zero it returns one checksum per row in the table.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdConPag As Integer, _
                                                    ByRef CdPessoaUsuaria As Integer) As String
        Dim lstrSQL As New System.Text.StringBuilder

        lstrSQL.AppendLine("SELECT ")
        lstrSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        lstrSQL.AppendLine("FROM   ConPag")

        ' The filters and placeholder names are the same as in the other selects, so the caller
        ' can bind them the same way.
        Dim lblnWhere As Boolean
        If CdConPag <> Nothing Then
            If Not lblnWhere Then
                lstrSQL.AppendLine("WHERE    ")
                lblnWhere = True
            Else
                lstrSQL.AppendLine("         And ")
            End If
            lstrSQL.AppendLine("ConPag.Cd_ConPag=@CdConPag")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If Not lblnWhere Then
                lstrSQL.AppendLine("WHERE    ")
                lblnWhere = True
            Else
                lstrSQL.AppendLine("         And ")
            End If
            lstrSQL.AppendLine("ConPag.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return lstrSQL.ToString
    End Function

#End Region

#Region " MIT - Comandos - Insert "

    ''' <summary>
    ''' Writes all 25 stored columns, including Cd_ConPag, from parameters whose names match the
    ''' columns with an @ prefix, so every one of them must be bound. No_CheckSumPAF is not set
    ''' here. It keeps whatever the table gives a new row until
    ''' _selectUpDateCheckSumDeRegistroPAFSQL runs for that row.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim lstrSQL As New System.Text.StringBuilder

        lstrSQL.AppendLine("INSERT INTO ConPag")
        lstrSQL.AppendLine("           (Cd_ConPag")
        lstrSQL.AppendLine("           ,Cd_PessoaUsuaria")
        lstrSQL.AppendLine("           ,Ic_Sincronizado")
        lstrSQL.AppendLine("           ,No_TipoFaturamento")
        lstrSQL.AppendLine("           ,Qt_A1")
        lstrSQL.AppendLine("           ,Qt_A2")
        lstrSQL.AppendLine("           ,Qt_A3")
        lstrSQL.AppendLine("           ,Qt_A4")
        lstrSQL.AppendLine("           ,Qt_A5")
        lstrSQL.AppendLine("           ,Qt_De1")
        lstrSQL.AppendLine("           ,Qt_De2")
        lstrSQL.AppendLine("           ,Qt_De3")
        lstrSQL.AppendLine("           ,Qt_De4")
        lstrSQL.AppendLine("           ,Qt_De5")
        lstrSQL.AppendLine("           ,Qt_DiasPrazo")
        lstrSQL.AppendLine("           ,Qt_Fechamento1")
        lstrSQL.AppendLine("           ,Qt_Fechamento2")
        lstrSQL.AppendLine("           ,Qt_Fechamento3")
        lstrSQL.AppendLine("           ,Qt_Fechamento4")
        lstrSQL.AppendLine("           ,Qt_Fechamento5")
        lstrSQL.AppendLine("           ,Qt_Pagamento1")
        lstrSQL.AppendLine("           ,Qt_Pagamento2")
        lstrSQL.AppendLine("           ,Qt_Pagamento3")
        lstrSQL.AppendLine("           ,Qt_Pagamento4")
        lstrSQL.AppendLine("           ,Qt_Pagamento5)")
        lstrSQL.AppendLine("VALUES")
        ' Insert, update and delete use underscore names such as @Cd_ConPag, unlike the @CdConPag
        ' names in the filtered selects.
        lstrSQL.AppendLine("           (@Cd_ConPag")
        lstrSQL.AppendLine("           ,@Cd_PessoaUsuaria")
        lstrSQL.AppendLine("           ,@Ic_Sincronizado")
        lstrSQL.AppendLine("           ,@No_TipoFaturamento")
        lstrSQL.AppendLine("           ,@Qt_A1")
        lstrSQL.AppendLine("           ,@Qt_A2")
        lstrSQL.AppendLine("           ,@Qt_A3")
        lstrSQL.AppendLine("           ,@Qt_A4")
        lstrSQL.AppendLine("           ,@Qt_A5")
        lstrSQL.AppendLine("           ,@Qt_De1")
        lstrSQL.AppendLine("           ,@Qt_De2")
        lstrSQL.AppendLine("           ,@Qt_De3")
        lstrSQL.AppendLine("           ,@Qt_De4")
        lstrSQL.AppendLine("           ,@Qt_De5")
        lstrSQL.AppendLine("           ,@Qt_DiasPrazo")
        lstrSQL.AppendLine("           ,@Qt_Fechamento1")
        lstrSQL.AppendLine("           ,@Qt_Fechamento2")
        lstrSQL.AppendLine("           ,@Qt_Fechamento3")
        lstrSQL.AppendLine("           ,@Qt_Fechamento4")
        lstrSQL.AppendLine("           ,@Qt_Fechamento5")
        lstrSQL.AppendLine("           ,@Qt_Pagamento1")
        lstrSQL.AppendLine("           ,@Qt_Pagamento2")
        lstrSQL.AppendLine("           ,@Qt_Pagamento3")
        lstrSQL.AppendLine("           ,@Qt_Pagamento4")
        lstrSQL.AppendLine("           ,@Qt_Pagamento5)")
        Return lstrSQL.ToString
    End Function

#End Region

#Region " MIT - Comandos - Update "

    ''' <summary>
    ''' Overwrites every non-key column from its parameter, so even unchanged values must be bound
    ''' with their current contents, or they will be replaced. If no row matches the key pair, no
    ''' rows are affected. After a change, the stored No_CheckSumPAF no longer matches the row until
    ''' the PAF record stamp is run again.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim lstrSQL As New System.Text.StringBuilder

        lstrSQL.AppendLine("Update ConPag")
        lstrSQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        lstrSQL.AppendLine("      ,No_TipoFaturamento = @No_TipoFaturamento")
        lstrSQL.AppendLine("      ,Qt_A1 = @Qt_A1")
        lstrSQL.AppendLine("      ,Qt_A2 = @Qt_A2")
        lstrSQL.AppendLine("      ,Qt_A3 = @Qt_A3")
        lstrSQL.AppendLine("      ,Qt_A4 = @Qt_A4")
        lstrSQL.AppendLine("      ,Qt_A5 = @Qt_A5")
        lstrSQL.AppendLine("      ,Qt_De1 = @Qt_De1")
        lstrSQL.AppendLine("      ,Qt_De2 = @Qt_De2")
        lstrSQL.AppendLine("      ,Qt_De3 = @Qt_De3")
        lstrSQL.AppendLine("      ,Qt_De4 = @Qt_De4")
        lstrSQL.AppendLine("      ,Qt_De5 = @Qt_De5")
        lstrSQL.AppendLine("      ,Qt_DiasPrazo = @Qt_DiasPrazo")
        lstrSQL.AppendLine("      ,Qt_Fechamento1 = @Qt_Fechamento1")
        lstrSQL.AppendLine("      ,Qt_Fechamento2 = @Qt_Fechamento2")
        lstrSQL.AppendLine("      ,Qt_Fechamento3 = @Qt_Fechamento3")
        lstrSQL.AppendLine("      ,Qt_Fechamento4 = @Qt_Fechamento4")
        lstrSQL.AppendLine("      ,Qt_Fechamento5 = @Qt_Fechamento5")
        lstrSQL.AppendLine("      ,Qt_Pagamento1 = @Qt_Pagamento1")
        lstrSQL.AppendLine("      ,Qt_Pagamento2 = @Qt_Pagamento2")
        lstrSQL.AppendLine("      ,Qt_Pagamento3 = @Qt_Pagamento3")
        lstrSQL.AppendLine("      ,Qt_Pagamento4 = @Qt_Pagamento4")
        lstrSQL.AppendLine("      ,Qt_Pagamento5 = @Qt_Pagamento5")
        ' Both keys must match. A row with the same Cd_ConPag but a different Cd_PessoaUsuaria is
        ' left alone.
        lstrSQL.AppendLine("WHERE  Cd_ConPag = @Cd_ConPag")
        lstrSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return lstrSQL.ToString
    End Function

#End Region

#Region " MIT - Comandos - Delete "

    ''' <summary>
    ''' Deletes only rows that match both keys. After a deletion, the count stored in CheckSumTabela
    ''' is one higher than the table's count until _selectUpDateCheckSumDeTabelaPAFSQL runs again.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim lstrSQL As New System.Text.StringBuilder

        lstrSQL.AppendLine("DELETE ")
        lstrSQL.AppendLine("FROM   ConPag")
        lstrSQL.AppendLine("WHERE  Cd_ConPag = @Cd_ConPag")
        lstrSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return lstrSQL.ToString
    End Function

#End Region

#Region " PAF - Comando - Update - DML1176 e Decreto 8.541 "
    ''' <summary>
    ''' Stamps No_CheckSumPAF for one row with a BINARY_CHECKSUM over a fixed string literal
    ''' followed by all non-key columns in a set order. _selectValidarCheckSumDeRegistroPAFSQL
    ''' recomputes the same expression. Changing the literal, the column list or the column order in
    ''' one statement and not the other makes validation nonzero for every row.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim lstrSQL As New System.Text.StringBuilder

        lstrSQL.AppendLine("Update ConPag")
        ' The keys are not part of the checksum, so only the data columns, Ic_Sincronizado
        ' included, affect the stamp.
        lstrSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        lstrSQL.AppendLine("      ,No_TipoFaturamento")
        lstrSQL.AppendLine("      ,Qt_A1")
        lstrSQL.AppendLine("      ,Qt_A2")
        lstrSQL.AppendLine("      ,Qt_A3")
        lstrSQL.AppendLine("      ,Qt_A4")
        lstrSQL.AppendLine("      ,Qt_A5")
        lstrSQL.AppendLine("      ,Qt_De1")
        lstrSQL.AppendLine("      ,Qt_De2")
        lstrSQL.AppendLine("      ,Qt_De3")
        lstrSQL.AppendLine("      ,Qt_De4")
        lstrSQL.AppendLine("      ,Qt_De5")
        lstrSQL.AppendLine("      ,Qt_DiasPrazo")
        lstrSQL.AppendLine("      ,Qt_Fechamento1")
        lstrSQL.AppendLine("      ,Qt_Fechamento2")
        lstrSQL.AppendLine("      ,Qt_Fechamento3")
        lstrSQL.AppendLine("      ,Qt_Fechamento4")
        lstrSQL.AppendLine("      ,Qt_Fechamento5")
        lstrSQL.AppendLine("      ,Qt_Pagamento1")
        lstrSQL.AppendLine("      ,Qt_Pagamento2")
        lstrSQL.AppendLine("      ,Qt_Pagamento3")
        lstrSQL.AppendLine("      ,Qt_Pagamento4")
        lstrSQL.AppendLine("      ,Qt_Pagamento5)")
        ' The stamp is written for one row per call, so it must be run for each row whose data was
        ' inserted or updated.
        lstrSQL.AppendLine("WHERE  Cd_ConPag = @Cd_ConPag")
        lstrSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return lstrSQL.ToString
    End Function

    ''' <summary>
    ''' The "checksum" stored for the table is just the ConPag row count, written to the
    ''' CheckSumTabela row named 'ConPag'. It tracks how many rows there are, not what they contain.
    ''' If no such row exists, the update affects nothing. Count(*) is never NULL, so the IsNull has
    ''' no effect.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim lstrSQL As New System.Text.StringBuilder

        lstrSQL.AppendLine("UPDATE CheckSumTabela")
        ' The count is read while the update runs, so the stamp reflects the table as it stands at
        ' that moment.
        lstrSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ConPag)")
        lstrSQL.AppendLine("WHERE  Nm_Tabela = 'ConPag'")

        Return lstrSQL.ToString
    End Function

    ''' <summary>
    ''' Returns the current row count minus the stored count, and 0 means the count is unchanged
    ''' since the last table stamp. Example: 12 rows with a stored 10 give 2, and a stored 13 gives
    ''' -1. An insert followed by a delete also gives 0, because only the count is compared.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim lstrSQL As New System.Text.StringBuilder

        ' If CheckSumTabela has no 'ConPag' row, the subquery is NULL and so is
        ' Qt_DiferencaCheckSum. The result is then neither zero nor a number.
        lstrSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        lstrSQL.AppendLine("                             FROM   CheckSumTabela")
        lstrSQL.AppendLine("                            WHERE  Nm_Tabela = 'ConPag') As Qt_DiferencaCheckSum")
        lstrSQL.AppendLine("FROM   ConPag")

        Return lstrSQL.ToString
    End Function

    ''' <summary>
    ''' Returns the stored stamp minus a fresh checksum of the same literal and columns used by
    ''' _selectUpDateCheckSumDeRegistroPAFSQL. 0 means the data columns match the last stamp. A
    ''' nonzero value means they changed without a new stamp. A NULL No_ChecksumPAF gives NULL.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim lstrSQL As New System.Text.StringBuilder


        ' The subtraction is done in int. Two stamps of opposite sign that are far apart, such as
        ' 2000000000 and -2000000000, exceed the int range, and SQL Server then raises an
        ' arithmetic overflow instead of returning a number.
        lstrSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        lstrSQL.AppendLine("      ,No_TipoFaturamento")
        lstrSQL.AppendLine("      ,Qt_A1")
        lstrSQL.AppendLine("      ,Qt_A2")
        lstrSQL.AppendLine("      ,Qt_A3")
        lstrSQL.AppendLine("      ,Qt_A4")
        lstrSQL.AppendLine("      ,Qt_A5")
        lstrSQL.AppendLine("      ,Qt_De1")
        lstrSQL.AppendLine("      ,Qt_De2")
        lstrSQL.AppendLine("      ,Qt_De3")
        lstrSQL.AppendLine("      ,Qt_De4")
        lstrSQL.AppendLine("      ,Qt_De5")
        lstrSQL.AppendLine("      ,Qt_DiasPrazo")
        lstrSQL.AppendLine("      ,Qt_Fechamento1")
        lstrSQL.AppendLine("      ,Qt_Fechamento2")
        lstrSQL.AppendLine("      ,Qt_Fechamento3")
        lstrSQL.AppendLine("      ,Qt_Fechamento4")
        lstrSQL.AppendLine("      ,Qt_Fechamento5")
        lstrSQL.AppendLine("      ,Qt_Pagamento1")
        lstrSQL.AppendLine("      ,Qt_Pagamento2")
        lstrSQL.AppendLine("      ,Qt_Pagamento3")
        lstrSQL.AppendLine("      ,Qt_Pagamento4")
        lstrSQL.AppendLine("      ,Qt_Pagamento5)")
        lstrSQL.AppendLine("FROM   ConPag")
        ' If no row matches the key pair, the result set is empty rather than 0. A caller must
        ' treat an empty result separately from a passed check.
        lstrSQL.AppendLine("WHERE  Cd_ConPag = @Cd_ConPag")
        lstrSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return lstrSQL.ToString
    End Function
#End Region

End Class
