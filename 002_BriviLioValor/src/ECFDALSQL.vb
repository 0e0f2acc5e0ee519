' Produces SQL Server command text for the ECF printer table and for the checksum records kept
' about it and about the RegistroE2 and RegistroE3 tables. No state is shared between calls,
' because each method fills a fresh StringBuilder and returns its text. The select builders turn
' nonzero or non-empty arguments into WHERE filters on @CdPessoaUsuaria, @NoImpressora and
' @NoSerie. The insert, update, delete and stamp statements take parameters named after the
' columns themselves. Integrity checks come in pairs: a stamp statement stores a checksum or a row
' count, and a validation select recomputes it and subtracts, so after any write to ECF both the
' row stamp and the table stamp have to run before the validations read zero.
Imports System.Text

''' <summary>
''' Builds SQL Server statement text for the ECF printer table and its checksum records. It does not
''' run anything. Each caller binds the @ parameters that the returned text names.
''' </summary>
Friend Class ECFDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim _sql As New StringBuilder

        Return _sql.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Int32 = 0, Optional NoImpressora As Byte = 0, Optional NoSerie As String = "") As String
        ' A new builder is created on every call, so no text carries over from one call to the
        ' next.
        Dim _sql As New StringBuilder
        ' Becomes True once the WHERE keyword has been written, so each later filter is joined
        ' with And instead of a second WHERE.
        Dim f_Where As Boolean

        ' AppendLine ends every fragment with a line break, and SQL Server reads the break as
        ' whitespace. This is why a keyword and the condition after it can sit on separate lines
        ' without running together.
        _sql.AppendLine("SELECT ")
        ' The columns run in alphabetical order by prefix: Al_, Cd_, Ds_, Dt_, Ic_, No_, Tp_. A
        ' new column needs a trailing comma here, because the list is closed by the checksum
        ' column that has none.
        _sql.AppendLine("       ECF.Al_T01,")
        _sql.AppendLine("       ECF.Al_T02,")
        _sql.AppendLine("       ECF.Al_T03,")
        _sql.AppendLine("       ECF.Al_T04,")
        _sql.AppendLine("       ECF.Al_T05,")
        _sql.AppendLine("       ECF.Al_T06,")
        _sql.AppendLine("       ECF.Al_T07,")
        _sql.AppendLine("       ECF.Al_T08,")
        _sql.AppendLine("       ECF.Al_T09,")
        _sql.AppendLine("       ECF.Al_T10,")
        _sql.AppendLine("       ECF.Al_T11,")
        _sql.AppendLine("       ECF.Al_T12,")
        _sql.AppendLine("       ECF.Al_T13,")
        _sql.AppendLine("       ECF.Al_T14,")
        _sql.AppendLine("       ECF.Al_T15,")
        _sql.AppendLine("       ECF.Al_T16,")
        _sql.AppendLine("       ECF.Al_T17,")
        _sql.AppendLine("       ECF.Al_T18,")
        _sql.AppendLine("       ECF.Al_T19,")
        _sql.AppendLine("       ECF.Al_T20,")
        _sql.AppendLine("       ECF.Cd_ModeloECF,")
        _sql.AppendLine("       ECF.Cd_PessoaUsuaria,")
        _sql.AppendLine("       ECF.Ds_DataSWBasicoCriptografado,")
        _sql.AppendLine("       ECF.Ds_DataUsuarioCriptografado,")
        _sql.AppendLine("       ECF.Ds_FormaRecebimentoNotaCooperado,")
        _sql.AppendLine("       ECF.Ds_FormaRecebimentoVendaACredito,")
        _sql.AppendLine("       ECF.Ds_GTotalCriptografado,")
        _sql.AppendLine("       ECF.Ds_MarcaECF,")
        _sql.AppendLine("       ECF.Ds_MFAdicionalCriptografado,")
        _sql.AppendLine("       ECF.Ds_ModeloECF,")
        _sql.AppendLine("       ECF.Ds_TipoECF,")
        _sql.AppendLine("       ECF.Ds_VersaoSoftwareBasicoCriptografado,")
        _sql.AppendLine("       ECF.Dt_UltimoDiaAberto,")
        _sql.AppendLine("       ECF.Ic_EmitirComprovanteVinculadoVendasACredito,")
        _sql.AppendLine("       ECF.Ic_EmitirTerceiraViaComprovanteVinculadoVendasACredito,")
        _sql.AppendLine("       ECF.Ic_ImprimirNomeClienteFinalCFACredito,")
        _sql.AppendLine("       ECF.Ic_ImprimirNomeCnpjEnderecoFinalCupom,")
        _sql.AppendLine("       ECF.Ic_MonitorarReducaoZPendente,")
        _sql.AppendLine("       ECF.Ic_Sincronizado,")
        _sql.AppendLine("       ECF.No_ChecksumPAF,")
        _sql.AppendLine("       ECF.No_Impressora,")
        _sql.AppendLine("       ECF.No_Serie,")
        _sql.AppendLine("       ECF.No_TipoCalculoTotalItem,")
        _sql.AppendLine("       ECF.No_TipoMonitoramentoPoucoPapel,")
        _sql.AppendLine("       ECF.Tp_T01,")
        _sql.AppendLine("       ECF.Tp_T02,")
        _sql.AppendLine("       ECF.Tp_T03,")
        _sql.AppendLine("       ECF.Tp_T04,")
        _sql.AppendLine("       ECF.Tp_T05,")
        _sql.AppendLine("       ECF.Tp_T06,")
        _sql.AppendLine("       ECF.Tp_T07,")
        _sql.AppendLine("       ECF.Tp_T08,")
        _sql.AppendLine("       ECF.Tp_T09,")
        _sql.AppendLine("       ECF.Tp_T10,")
        _sql.AppendLine("       ECF.Tp_T11,")
        _sql.AppendLine("       ECF.Tp_T12,")
        _sql.AppendLine("       ECF.Tp_T13,")
        _sql.AppendLine("       ECF.Tp_T14,")
        _sql.AppendLine("       ECF.Tp_T15,")
        _sql.AppendLine("       ECF.Tp_T16,")
        _sql.AppendLine("       ECF.Tp_T17,")
        _sql.AppendLine("       ECF.Tp_T18,")
        _sql.AppendLine("       ECF.Tp_T19,")
        ' This line keeps its comma because the computed No_CheckSum column follows it.
        _sql.AppendLine("       ECF.Tp_T20,")
        ' This is the checksum of every column of the stored row, No_ChecksumPAF included. It is
        ' computed when the row is read, so a caller can reread it and compare the two values to
        ' see whether the row changed in the meantime.
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ' Filter lines are appended after FROM, so the text ends either here or with the last
        ' filter.
        _sql.AppendLine("FROM   ECF")

        ' Each appended filter line starts with WHERE the first time and with And after that. The
        ' single-line If sets f_Where = True only on the WHERE branch, because both statements
        ' before Else belong to Then.
        f_Where = False
        ' Zero stands for "no filter", so this builder cannot select rows whose Cd_PessoaUsuaria
        ' is actually 0.
        If Not CdPessoaUsuaria = 0 Then
            ' For example, with only NoImpressora nonzero, this test is skipped. The printer test
            ' then takes the WHERE branch and sets f_Where itself.
            If f_Where = False Then _sql.AppendLine("WHERE    ") : f_Where = True Else _sql.AppendLine("         And ")
            ' The name written here, @CdPessoaUsuaria, has no underscore. A caller that reuses
            ' parameters prepared for the write statements must rename them.
            _sql.AppendLine("ECF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' NoImpressora is a Byte, so only printer numbers 1 to 255 can be filtered, and 0 turns
        ' the filter off.
        If Not NoImpressora = 0 Then
            If f_Where = False Then _sql.AppendLine("WHERE    ") : f_Where = True Else _sql.AppendLine("         And ")
            _sql.AppendLine("ECF.No_Impressora=@NoImpressora")
        End If
        ' In Visual Basic, Nothing compares equal to String.Empty, so a Nothing serie also leaves
        ' this filter out.
        If Not NoSerie = String.Empty Then
            If f_Where = False Then _sql.AppendLine("WHERE    ") : f_Where = True Else _sql.AppendLine("         And ")
            ' The serial filter is matched with plain equality, so the stored value must equal the
            ' bound @NoSerie exactly. Any case or trailing-space rules are those of the column's
            ' collation.
            _sql.AppendLine("ECF.No_Serie=@NoSerie")
        End If

        ' With no filters, the returned text ends with the FROM ECF line and a line break.
        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Selects the same columns as _consultarSQLSelect but filters only by user and printer. The
    ''' ByRef arguments are only read here. Passing zero for both returns all rows.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef NoImpressora As Byte) As String
        ' The filter logic is the same as in _consultarSQLSelect, minus the serial filter. A user
        ' code of 3 and printer 0 therefore give only WHERE ECF.Cd_PessoaUsuaria=@CdPessoaUsuaria.
        Dim _sql As New StringBuilder
        Dim f_Where As Boolean

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       ECF.Al_T01,")
        _sql.AppendLine("       ECF.Al_T02,")
        _sql.AppendLine("       ECF.Al_T03,")
        _sql.AppendLine("       ECF.Al_T04,")
        _sql.AppendLine("       ECF.Al_T05,")
        _sql.AppendLine("       ECF.Al_T06,")
        _sql.AppendLine("       ECF.Al_T07,")
        _sql.AppendLine("       ECF.Al_T08,")
        _sql.AppendLine("       ECF.Al_T09,")
        _sql.AppendLine("       ECF.Al_T10,")
        _sql.AppendLine("       ECF.Al_T11,")
        _sql.AppendLine("       ECF.Al_T12,")
        _sql.AppendLine("       ECF.Al_T13,")
        _sql.AppendLine("       ECF.Al_T14,")
        _sql.AppendLine("       ECF.Al_T15,")
        _sql.AppendLine("       ECF.Al_T16,")
        _sql.AppendLine("       ECF.Al_T17,")
        _sql.AppendLine("       ECF.Al_T18,")
        _sql.AppendLine("       ECF.Al_T19,")
        _sql.AppendLine("       ECF.Al_T20,")
        _sql.AppendLine("       ECF.Cd_ModeloECF,")
        _sql.AppendLine("       ECF.Cd_PessoaUsuaria,")
        _sql.AppendLine("       ECF.Ds_DataSWBasicoCriptografado,")
        _sql.AppendLine("       ECF.Ds_DataUsuarioCriptografado,")
        _sql.AppendLine("       ECF.Ds_FormaRecebimentoNotaCooperado,")
        _sql.AppendLine("       ECF.Ds_FormaRecebimentoVendaACredito,")
        _sql.AppendLine("       ECF.Ds_GTotalCriptografado,")
        _sql.AppendLine("       ECF.Ds_MarcaECF,")
        _sql.AppendLine("       ECF.Ds_MFAdicionalCriptografado,")
        _sql.AppendLine("       ECF.Ds_ModeloECF,")
        _sql.AppendLine("       ECF.Ds_TipoECF,")
        _sql.AppendLine("       ECF.Ds_VersaoSoftwareBasicoCriptografado,")
        _sql.AppendLine("       ECF.Dt_UltimoDiaAberto,")
        _sql.AppendLine("       ECF.Ic_EmitirComprovanteVinculadoVendasACredito,")
        _sql.AppendLine("       ECF.Ic_EmitirTerceiraViaComprovanteVinculadoVendasACredito,")
        _sql.AppendLine("       ECF.Ic_ImprimirNomeClienteFinalCFACredito,")
        _sql.AppendLine("       ECF.Ic_ImprimirNomeCnpjEnderecoFinalCupom,")
        _sql.AppendLine("       ECF.Ic_MonitorarReducaoZPendente,")
        _sql.AppendLine("       ECF.Ic_Sincronizado,")
        _sql.AppendLine("       ECF.No_ChecksumPAF,")
        _sql.AppendLine("       ECF.No_Impressora,")
        _sql.AppendLine("       ECF.No_Serie,")
        _sql.AppendLine("       ECF.No_TipoCalculoTotalItem,")
        _sql.AppendLine("       ECF.No_TipoMonitoramentoPoucoPapel,")
        _sql.AppendLine("       ECF.Tp_T01,")
        _sql.AppendLine("       ECF.Tp_T02,")
        _sql.AppendLine("       ECF.Tp_T03,")
        _sql.AppendLine("       ECF.Tp_T04,")
        _sql.AppendLine("       ECF.Tp_T05,")
        _sql.AppendLine("       ECF.Tp_T06,")
        _sql.AppendLine("       ECF.Tp_T07,")
        _sql.AppendLine("       ECF.Tp_T08,")
        _sql.AppendLine("       ECF.Tp_T09,")
        _sql.AppendLine("       ECF.Tp_T10,")
        _sql.AppendLine("       ECF.Tp_T11,")
        _sql.AppendLine("       ECF.Tp_T12,")
        _sql.AppendLine("       ECF.Tp_T13,")
        _sql.AppendLine("       ECF.Tp_T14,")
        _sql.AppendLine("       ECF.Tp_T15,")
        _sql.AppendLine("       ECF.Tp_T16,")
        _sql.AppendLine("       ECF.Tp_T17,")
        _sql.AppendLine("       ECF.Tp_T18,")
        _sql.AppendLine("       ECF.Tp_T19,")
        _sql.AppendLine("       ECF.Tp_T20,")
        ' The value is computed over all columns as read by this query. It can therefore be
        ' compared with the value from _obterNoCheckSumSQLSelect when that query uses the same
        ' filters.
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   ECF")

        f_Where = False
        If Not CdPessoaUsuaria = 0 Then
            If f_Where = False Then _sql.AppendLine("WHERE    ") : f_Where = True Else _sql.AppendLine("         And ")
            _sql.AppendLine("ECF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If Not NoImpressora = 0 Then
            If f_Where = False Then _sql.AppendLine("WHERE    ") : f_Where = True Else _sql.AppendLine("         And ")
            _sql.AppendLine("ECF.No_Impressora=@NoImpressora")
        End If

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Selects the same columns except the row checksum, with Cd_PessoaUsuaria moved first. Zero
    ''' for both filters gives no WHERE, so any row at all will match.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef NoImpressora As Byte) As String
        ' The filters follow the same rules as _obterSQLSelect, and no checksum column is
        ' produced. With both arguments nonzero, the text ends in a WHERE with two conditions
        ' joined by And.
        Dim _sql As New StringBuilder
        Dim f_Where As Boolean

        _sql.AppendLine("SELECT ")
        ' Moving Cd_PessoaUsuaria to the front means that a reader looking at the first column of
        ' a result gets the user code.
        _sql.AppendLine("       ECF.Cd_PessoaUsuaria,")
        _sql.AppendLine("       ECF.Al_T01,")
        _sql.AppendLine("       ECF.Al_T02,")
        _sql.AppendLine("       ECF.Al_T03,")
        _sql.AppendLine("       ECF.Al_T04,")
        _sql.AppendLine("       ECF.Al_T05,")
        _sql.AppendLine("       ECF.Al_T06,")
        _sql.AppendLine("       ECF.Al_T07,")
        _sql.AppendLine("       ECF.Al_T08,")
        _sql.AppendLine("       ECF.Al_T09,")
        _sql.AppendLine("       ECF.Al_T10,")
        _sql.AppendLine("       ECF.Al_T11,")
        _sql.AppendLine("       ECF.Al_T12,")
        _sql.AppendLine("       ECF.Al_T13,")
        _sql.AppendLine("       ECF.Al_T14,")
        _sql.AppendLine("       ECF.Al_T15,")
        _sql.AppendLine("       ECF.Al_T16,")
        _sql.AppendLine("       ECF.Al_T17,")
        _sql.AppendLine("       ECF.Al_T18,")
        _sql.AppendLine("       ECF.Al_T19,")
        _sql.AppendLine("       ECF.Al_T20,")
        _sql.AppendLine("       ECF.Cd_ModeloECF,")
        _sql.AppendLine("       ECF.Ds_DataSWBasicoCriptografado,")
        _sql.AppendLine("       ECF.Ds_DataUsuarioCriptografado,")
        _sql.AppendLine("       ECF.Ds_FormaRecebimentoNotaCooperado,")
        _sql.AppendLine("       ECF.Ds_FormaRecebimentoVendaACredito,")
        _sql.AppendLine("       ECF.Ds_GTotalCriptografado,")
        _sql.AppendLine("       ECF.Ds_MarcaECF,")
        _sql.AppendLine("       ECF.Ds_MFAdicionalCriptografado,")
        _sql.AppendLine("       ECF.Ds_ModeloECF,")
        _sql.AppendLine("       ECF.Ds_TipoECF,")
        _sql.AppendLine("       ECF.Ds_VersaoSoftwareBasicoCriptografado,")
        _sql.AppendLine("       ECF.Dt_UltimoDiaAberto,")
        _sql.AppendLine("       ECF.Ic_EmitirComprovanteVinculadoVendasACredito,")
        _sql.AppendLine("       ECF.Ic_EmitirTerceiraViaComprovanteVinculadoVendasACredito,")
        _sql.AppendLine("       ECF.Ic_ImprimirNomeClienteFinalCFACredito,")
        _sql.AppendLine("       ECF.Ic_ImprimirNomeCnpjEnderecoFinalCupom,")
        _sql.AppendLine("       ECF.Ic_MonitorarReducaoZPendente,")
        _sql.AppendLine("       ECF.Ic_Sincronizado,")
        _sql.AppendLine("       ECF.No_ChecksumPAF,")
        _sql.AppendLine("       ECF.No_Impressora,")
        _sql.AppendLine("       ECF.No_Serie,")
        _sql.AppendLine("       ECF.No_TipoCalculoTotalItem,")
        _sql.AppendLine("       ECF.No_TipoMonitoramentoPoucoPapel,")
        _sql.AppendLine("       ECF.Tp_T01,")
        _sql.AppendLine("       ECF.Tp_T02,")
        _sql.AppendLine("       ECF.Tp_T03,")
        _sql.AppendLine("       ECF.Tp_T04,")
        _sql.AppendLine("       ECF.Tp_T05,")
        _sql.AppendLine("       ECF.Tp_T06,")
        _sql.AppendLine("       ECF.Tp_T07,")
        _sql.AppendLine("       ECF.Tp_T08,")
        _sql.AppendLine("       ECF.Tp_T09,")
        _sql.AppendLine("       ECF.Tp_T10,")
        _sql.AppendLine("       ECF.Tp_T11,")
        _sql.AppendLine("       ECF.Tp_T12,")
        _sql.AppendLine("       ECF.Tp_T13,")
        _sql.AppendLine("       ECF.Tp_T14,")
        _sql.AppendLine("       ECF.Tp_T15,")
        _sql.AppendLine("       ECF.Tp_T16,")
        _sql.AppendLine("       ECF.Tp_T17,")
        _sql.AppendLine("       ECF.Tp_T18,")
        _sql.AppendLine("       ECF.Tp_T19,")
        ' There is no trailing comma here, because no computed column follows the last Tp_ column
        ' in this query.
        _sql.AppendLine("       ECF.Tp_T20")
        _sql.AppendLine("FROM   ECF")

        f_Where = False
        If Not CdPessoaUsuaria = 0 Then
            If f_Where = False Then _sql.AppendLine("WHERE    ") : f_Where = True Else _sql.AppendLine("         And ")
            _sql.AppendLine("ECF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If Not NoImpressora = 0 Then
            If f_Where = False Then _sql.AppendLine("WHERE    ") : f_Where = True Else _sql.AppendLine("         And ")
            _sql.AppendLine("ECF.No_Impressora=@NoImpressora")
        End If

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Returns only the live checksum that _consultarSQLSelect calls No_CheckSum. It is meant for
    ''' comparison with a value read earlier. With both filters zero, it returns one checksum per
    ''' row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef NoImpressora As Byte) As String
        ' Only the checksum is selected, so each matching row returns a single integer and little
        ' data has to travel.
        Dim _sql As New StringBuilder
        Dim f_Where As Boolean

        _sql.AppendLine("SELECT ")
        ' This is the same BINARY_CHECKSUM(*) expression that the two full selects produce. A
        ' change to any column of the row, No_ChecksumPAF included, can change it.
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   ECF")

        f_Where = False
        ' The filters are built just as in _obterSQLSelect. Both queries must be given the same
        ' arguments if their checksums are to refer to the same rows.
        If Not CdPessoaUsuaria = 0 Then
            If f_Where = False Then _sql.AppendLine("WHERE    ") : f_Where = True Else _sql.AppendLine("         And ")
            _sql.AppendLine("ECF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If Not NoImpressora = 0 Then
            If f_Where = False Then _sql.AppendLine("WHERE    ") : f_Where = True Else _sql.AppendLine("         And ")
            _sql.AppendLine("ECF.No_Impressora=@NoImpressora")
        End If

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' The column list and the VALUES list are matched by position, not by name. A column added to
    ''' one list needs its parameter at the same place in the other, or values land in the wrong
    ''' columns.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim _sql As New StringBuilder

        ' No_ChecksumPAF is inserted from whatever @No_ChecksumPAF holds, not computed here. Until
        ' _selectUpDateCheckSumDeRegistroPAFSQL runs for the new row, the row validation reports a
        ' difference unless that bound value already has the same absolute value as the recomputed
        ' sum.
        _sql.AppendLine("INSERT INTO ECF")
        _sql.AppendLine("           (Al_T01")
        _sql.AppendLine("           ,Al_T02")
        _sql.AppendLine("           ,Al_T03")
        _sql.AppendLine("           ,Al_T04")
        _sql.AppendLine("           ,Al_T05")
        _sql.AppendLine("           ,Al_T06")
        _sql.AppendLine("           ,Al_T07")
        _sql.AppendLine("           ,Al_T08")
        _sql.AppendLine("           ,Al_T09")
        _sql.AppendLine("           ,Al_T10")
        _sql.AppendLine("           ,Al_T11")
        _sql.AppendLine("           ,Al_T12")
        _sql.AppendLine("           ,Al_T13")
        _sql.AppendLine("           ,Al_T14")
        _sql.AppendLine("           ,Al_T15")
        _sql.AppendLine("           ,Al_T16")
        _sql.AppendLine("           ,Al_T17")
        _sql.AppendLine("           ,Al_T18")
        _sql.AppendLine("           ,Al_T19")
        _sql.AppendLine("           ,Al_T20")
        _sql.AppendLine("           ,Cd_ModeloECF")
        _sql.AppendLine("           ,Cd_PessoaUsuaria")
        _sql.AppendLine("           ,Ds_DataSWBasicoCriptografado")
        _sql.AppendLine("           ,Ds_DataUsuarioCriptografado")
        _sql.AppendLine("           ,Ds_FormaRecebimentoNotaCooperado")
        _sql.AppendLine("           ,Ds_FormaRecebimentoVendaACredito")
        _sql.AppendLine("           ,Ds_GTotalCriptografado")
        _sql.AppendLine("           ,Ds_MarcaECF")
        _sql.AppendLine("           ,Ds_MFAdicionalCriptografado")
        _sql.AppendLine("           ,Ds_ModeloECF")
        _sql.AppendLine("           ,Ds_TipoECF")
        _sql.AppendLine("           ,Ds_VersaoSoftwareBasicoCriptografado")
        _sql.AppendLine("           ,Dt_UltimoDiaAberto")
        _sql.AppendLine("           ,Ic_EmitirComprovanteVinculadoVendasACredito")
        _sql.AppendLine("           ,Ic_EmitirTerceiraViaComprovanteVinculadoVendasACredito")
        _sql.AppendLine("           ,Ic_ImprimirNomeClienteFinalCFACredito")
        _sql.AppendLine("           ,Ic_ImprimirNomeCnpjEnderecoFinalCupom")
        _sql.AppendLine("           ,Ic_MonitorarReducaoZPendente")
        _sql.AppendLine("           ,Ic_Sincronizado")
        _sql.AppendLine("           ,No_ChecksumPAF")
        _sql.AppendLine("           ,No_Impressora")
        _sql.AppendLine("           ,No_Serie")
        _sql.AppendLine("           ,No_TipoCalculoTotalItem")
        _sql.AppendLine("           ,No_TipoMonitoramentoPoucoPapel")
        _sql.AppendLine("           ,Tp_T01")
        _sql.AppendLine("           ,Tp_T02")
        _sql.AppendLine("           ,Tp_T03")
        _sql.AppendLine("           ,Tp_T04")
        _sql.AppendLine("           ,Tp_T05")
        _sql.AppendLine("           ,Tp_T06")
        _sql.AppendLine("           ,Tp_T07")
        _sql.AppendLine("           ,Tp_T08")
        _sql.AppendLine("           ,Tp_T09")
        _sql.AppendLine("           ,Tp_T10")
        _sql.AppendLine("           ,Tp_T11")
        _sql.AppendLine("           ,Tp_T12")
        _sql.AppendLine("           ,Tp_T13")
        _sql.AppendLine("           ,Tp_T14")
        _sql.AppendLine("           ,Tp_T15")
        _sql.AppendLine("           ,Tp_T16")
        _sql.AppendLine("           ,Tp_T17")
        _sql.AppendLine("           ,Tp_T18")
        _sql.AppendLine("           ,Tp_T19")
        _sql.AppendLine("           ,Tp_T20)")

        ' Parameter names matter only for binding. Each @ name must be supplied once by the
        ' caller, and it is used at its own position in the list.
        _sql.AppendLine("VALUES")
        _sql.AppendLine("           (@Al_T01")
        _sql.AppendLine("           ,@Al_T02")
        _sql.AppendLine("           ,@Al_T03")
        _sql.AppendLine("           ,@Al_T04")
        _sql.AppendLine("           ,@Al_T05")
        _sql.AppendLine("           ,@Al_T06")
        _sql.AppendLine("           ,@Al_T07")
        _sql.AppendLine("           ,@Al_T08")
        _sql.AppendLine("           ,@Al_T09")
        _sql.AppendLine("           ,@Al_T10")
        _sql.AppendLine("           ,@Al_T11")
        _sql.AppendLine("           ,@Al_T12")
        _sql.AppendLine("           ,@Al_T13")
        _sql.AppendLine("           ,@Al_T14")
        _sql.AppendLine("           ,@Al_T15")
        _sql.AppendLine("           ,@Al_T16")
        _sql.AppendLine("           ,@Al_T17")
        _sql.AppendLine("           ,@Al_T18")
        _sql.AppendLine("           ,@Al_T19")
        _sql.AppendLine("           ,@Al_T20")
        _sql.AppendLine("           ,@Cd_ModeloECF")
        _sql.AppendLine("           ,@Cd_PessoaUsuaria")
        _sql.AppendLine("           ,@Ds_DataSWBasicoCriptografado")
        _sql.AppendLine("           ,@Ds_DataUsuarioCriptografado")
        _sql.AppendLine("           ,@Ds_FormaRecebimentoNotaCooperado")
        _sql.AppendLine("           ,@Ds_FormaRecebimentoVendaACredito")
        _sql.AppendLine("           ,@Ds_GTotalCriptografado")
        _sql.AppendLine("           ,@Ds_MarcaECF")
        _sql.AppendLine("           ,@Ds_MFAdicionalCriptografado")
        _sql.AppendLine("           ,@Ds_ModeloECF")
        _sql.AppendLine("           ,@Ds_TipoECF")
        _sql.AppendLine("           ,@Ds_VersaoSoftwareBasicoCriptografado")
        _sql.AppendLine("           ,@Dt_UltimoDiaAberto")
        _sql.AppendLine("           ,@Ic_EmitirComprovanteVinculadoVendasACredito")
        _sql.AppendLine("           ,@Ic_EmitirTerceiraViaComprovanteVinculadoVendasACredito")
        _sql.AppendLine("           ,@Ic_ImprimirNomeClienteFinalCFACredito")
        _sql.AppendLine("           ,@Ic_ImprimirNomeCnpjEnderecoFinalCupom")
        _sql.AppendLine("           ,@Ic_MonitorarReducaoZPendente")
        _sql.AppendLine("           ,@Ic_Sincronizado")
        _sql.AppendLine("           ,@No_ChecksumPAF")
        _sql.AppendLine("           ,@No_Impressora")
        _sql.AppendLine("           ,@No_Serie")
        _sql.AppendLine("           ,@No_TipoCalculoTotalItem")
        _sql.AppendLine("           ,@No_TipoMonitoramentoPoucoPapel")
        _sql.AppendLine("           ,@Tp_T01")
        _sql.AppendLine("           ,@Tp_T02")
        _sql.AppendLine("           ,@Tp_T03")
        _sql.AppendLine("           ,@Tp_T04")
        _sql.AppendLine("           ,@Tp_T05")
        _sql.AppendLine("           ,@Tp_T06")
        _sql.AppendLine("           ,@Tp_T07")
        _sql.AppendLine("           ,@Tp_T08")
        _sql.AppendLine("           ,@Tp_T09")
        _sql.AppendLine("           ,@Tp_T10")
        _sql.AppendLine("           ,@Tp_T11")
        _sql.AppendLine("           ,@Tp_T12")
        _sql.AppendLine("           ,@Tp_T13")
        _sql.AppendLine("           ,@Tp_T14")
        _sql.AppendLine("           ,@Tp_T15")
        _sql.AppendLine("           ,@Tp_T16")
        _sql.AppendLine("           ,@Tp_T17")
        _sql.AppendLine("           ,@Tp_T18")
        _sql.AppendLine("           ,@Tp_T19")
        _sql.AppendLine("           ,@Tp_T20)")

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Every column except Cd_PessoaUsuaria and No_Impressora is rewritten. Those two appear only
    ''' in the WHERE, so this statement cannot change a row's key.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim _sql As New StringBuilder

        _sql.AppendLine("Update ECF")
        _sql.AppendLine("SET    Al_T01 = @Al_T01")
        _sql.AppendLine("      ,Al_T02 = @Al_T02")
        _sql.AppendLine("      ,Al_T03 = @Al_T03")
        _sql.AppendLine("      ,Al_T04 = @Al_T04")
        _sql.AppendLine("      ,Al_T05 = @Al_T05")
        _sql.AppendLine("      ,Al_T06 = @Al_T06")
        _sql.AppendLine("      ,Al_T07 = @Al_T07")
        _sql.AppendLine("      ,Al_T08 = @Al_T08")
        _sql.AppendLine("      ,Al_T09 = @Al_T09")
        _sql.AppendLine("      ,Al_T10 = @Al_T10")
        _sql.AppendLine("      ,Al_T11 = @Al_T11")
        _sql.AppendLine("      ,Al_T12 = @Al_T12")
        _sql.AppendLine("      ,Al_T13 = @Al_T13")
        _sql.AppendLine("      ,Al_T14 = @Al_T14")
        _sql.AppendLine("      ,Al_T15 = @Al_T15")
        _sql.AppendLine("      ,Al_T16 = @Al_T16")
        _sql.AppendLine("      ,Al_T17 = @Al_T17")
        _sql.AppendLine("      ,Al_T18 = @Al_T18")
        _sql.AppendLine("      ,Al_T19 = @Al_T19")
        _sql.AppendLine("      ,Al_T20 = @Al_T20")
        _sql.AppendLine("      ,Cd_ModeloECF = @Cd_ModeloECF")
        _sql.AppendLine("      ,Ds_DataSWBasicoCriptografado = @Ds_DataSWBasicoCriptografado")
        _sql.AppendLine("      ,Ds_DataUsuarioCriptografado = @Ds_DataUsuarioCriptografado")
        _sql.AppendLine("      ,Ds_FormaRecebimentoNotaCooperado = @Ds_FormaRecebimentoNotaCooperado")
        _sql.AppendLine("      ,Ds_FormaRecebimentoVendaACredito = @Ds_FormaRecebimentoVendaACredito")
        _sql.AppendLine("      ,Ds_GTotalCriptografado = @Ds_GTotalCriptografado")
        _sql.AppendLine("      ,Ds_MarcaECF = @Ds_MarcaECF")
        _sql.AppendLine("      ,Ds_MFAdicionalCriptografado = @Ds_MFAdicionalCriptografado")
        _sql.AppendLine("      ,Ds_ModeloECF = @Ds_ModeloECF")
        _sql.AppendLine("      ,Ds_TipoECF = @Ds_TipoECF")
        _sql.AppendLine("      ,Ds_VersaoSoftwareBasicoCriptografado = @Ds_VersaoSoftwareBasicoCriptografado")
        _sql.AppendLine("      ,Dt_UltimoDiaAberto = @Dt_UltimoDiaAberto")
        _sql.AppendLine("      ,Ic_EmitirComprovanteVinculadoVendasACredito = @Ic_EmitirComprovanteVinculadoVendasACredito")
        _sql.AppendLine("      ,Ic_EmitirTerceiraViaComprovanteVinculadoVendasACredito = @Ic_EmitirTerceiraViaComprovanteVinculadoVendasACredito")
        _sql.AppendLine("      ,Ic_ImprimirNomeClienteFinalCFACredito = @Ic_ImprimirNomeClienteFinalCFACredito")
        _sql.AppendLine("      ,Ic_ImprimirNomeCnpjEnderecoFinalCupom = @Ic_ImprimirNomeCnpjEnderecoFinalCupom")
        _sql.AppendLine("      ,Ic_MonitorarReducaoZPendente = @Ic_MonitorarReducaoZPendente")
        _sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        ' The stored stamp is overwritten with the bound value. Because the update also rewrites
        ' the stamped columns, the row stamp has to be run after it for the row validation to
        ' return zero.
        _sql.AppendLine("      ,No_ChecksumPAF = @No_ChecksumPAF")
        ' No_Serie can change through this update even though it is part of the row stamp. This is
        ' another reason the stamp must be recomputed after an update.
        _sql.AppendLine("      ,No_Serie = @No_Serie")
        _sql.AppendLine("      ,No_TipoCalculoTotalItem = @No_TipoCalculoTotalItem")
        _sql.AppendLine("      ,No_TipoMonitoramentoPoucoPapel = @No_TipoMonitoramentoPoucoPapel")
        _sql.AppendLine("      ,Tp_T01 = @Tp_T01")
        _sql.AppendLine("      ,Tp_T02 = @Tp_T02")
        _sql.AppendLine("      ,Tp_T03 = @Tp_T03")
        _sql.AppendLine("      ,Tp_T04 = @Tp_T04")
        _sql.AppendLine("      ,Tp_T05 = @Tp_T05")
        _sql.AppendLine("      ,Tp_T06 = @Tp_T06")
        _sql.AppendLine("      ,Tp_T07 = @Tp_T07")
        _sql.AppendLine("      ,Tp_T08 = @Tp_T08")
        _sql.AppendLine("      ,Tp_T09 = @Tp_T09")
        _sql.AppendLine("      ,Tp_T10 = @Tp_T10")
        _sql.AppendLine("      ,Tp_T11 = @Tp_T11")
        _sql.AppendLine("      ,Tp_T12 = @Tp_T12")
        _sql.AppendLine("      ,Tp_T13 = @Tp_T13")
        _sql.AppendLine("      ,Tp_T14 = @Tp_T14")
        _sql.AppendLine("      ,Tp_T15 = @Tp_T15")
        _sql.AppendLine("      ,Tp_T16 = @Tp_T16")
        _sql.AppendLine("      ,Tp_T17 = @Tp_T17")
        _sql.AppendLine("      ,Tp_T18 = @Tp_T18")
        _sql.AppendLine("      ,Tp_T19 = @Tp_T19")
        _sql.AppendLine("      ,Tp_T20 = @Tp_T20")
        ' The key parameters here are @Cd_PessoaUsuaria and @No_Impressora, with underscores. They
        ' are not the names the select builders use.
        _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        ' Both key parts must match. If either bound value finds no row, nothing is updated and
        ' the statement still completes without error.
        _sql.AppendLine("       And No_Impressora = @No_Impressora")

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Removes at most the one printer row with this key. Until the table stamp is run again, the
    ''' table check will differ by the number of countable rows removed.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim _sql As New StringBuilder
        _sql.AppendLine("DELETE ")
        _sql.AppendLine("FROM   ECF")
        ' These are the same underscore-named key parameters as the update. The values bound for
        ' an update can therefore be used again to delete the same row.
        _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And No_Impressora = @No_Impressora")
        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Stamps one printer row. The column list and the leading literal must match
    ''' _selectValidarCheckSumDeRegistroPAFSQL exactly, in the same order, because BINARY_CHECKSUM
    ''' depends on argument order. The stamp leaves out the payment-form texts,
    ''' Ds_GTotalCriptografado, Dt_UltimoDiaAberto, the Ic_ flags, the No_Tipo columns and
    ''' No_ChecksumPAF, so changing those columns does not disturb the stored stamp.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("Update ECF")
        ' The stamp is computed from the row's own current values inside the same statement, so
        ' the key is the only thing the caller binds. Because No_ChecksumPAF is not among the
        ' arguments, writing the stamp does not change the value it will later be compared with.
        _sql.AppendLine("SET    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Al_T01,Al_T02,Al_T03,Al_T04,Al_T05,Al_T06,Al_T07,Al_T08,Al_T09,Al_T10,Al_T11,Al_T12,Al_T13,Al_T14,Al_T15,Al_T16,Al_T17,Al_T18,Al_T19,Al_T20,")
        _sql.AppendLine("                                 Cd_ModeloECF,Cd_PessoaUsuaria,Ds_DataSWBasicoCriptografado,Ds_DataUsuarioCriptografado,Ds_MarcaECF,Ds_MFAdicionalCriptografado,Ds_ModeloECF,")
        _sql.AppendLine("                                 Ds_TipoECF,Ds_VersaoSoftwareBasicoCriptografado,No_Impressora,No_Serie,")
        _sql.AppendLine("                                 Tp_T01,Tp_T02,Tp_T03,Tp_T04,Tp_T05,Tp_T06,Tp_T07,Tp_T08,Tp_T09,Tp_T10,Tp_T11,Tp_T12,Tp_T13,Tp_T14,Tp_T15,Tp_T16,Tp_T17,Tp_T18,Tp_T19,Tp_T20)")
        ' The key parameters match those of _consultarSQLUpdate and
        ' _selectValidarCheckSumDeRegistroPAFSQL. The same two bound values can stamp and then
        ' validate one row.
        _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And No_Impressora = @No_Impressora")

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' The table stamp is a row count, not a hash of the contents. COUNT of the sum only counts
    ''' rows where all three columns are non-NULL, since one NULL makes the whole expression NULL.
    ''' For example, with 3 rows where one has a NULL No_TipoCalculoTotalItem, the stamp is 2.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim _sql As New System.Text.StringBuilder

        ' This only updates an existing CheckSumTabela row named 'ECF'. If that row is missing,
        ' nothing is written and no row is created.
        _sql.AppendLine("UPDATE CheckSumTabela")
        ' The subquery reads the whole ECF table with no key, so this statement needs no
        ' parameters. COUNT returns 0 on an empty table, never NULL, so the IsNull wrapper does
        ' not change the value. It is kept the same as in the validation so that both read alike.
        _sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(Cd_ModeloECF + No_TipoCalculoTotalItem + No_TipoMonitoramentoPoucoPapel),0) FROM ECF)")
        ' The filter is the literal table name, not a parameter. This builder always targets the
        ' 'ECF' entry.
        _sql.AppendLine("WHERE  Nm_Tabela = 'ECF'")

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Must count with the same expression as _selectUpDateCheckSumDeTabelaPAFSQL. Zero means they
    ''' match. For example, 4 countable rows against a stored 3 gives 1. If CheckSumTabela has no
    ''' 'ECF' row, the subquery is NULL and so is the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim _sql As New System.Text.StringBuilder

        ' COUNT is never negative, so ABS only matters on the stored side. The result can be
        ' negative: 2 countable rows against a stored 3 give -1. The query has no GROUP BY, so it
        ' returns a single row even when ECF is empty, and an empty table with a stored 0 gives 0.
        ' If CheckSumTabela held more than one 'ECF' row, SQL Server would reject the scalar
        ' subquery at run time.
        _sql.AppendLine("SELECT ABS(IsNull(Count(Cd_ModeloECF + No_TipoCalculoTotalItem + No_TipoMonitoramentoPoucoPapel),0)) - ABS((SELECT CheckSumTabela.No_CheckSum")
        _sql.AppendLine("                                                                                                            FROM   CheckSumTabela")
        _sql.AppendLine("                                                                                                            WHERE  CheckSumTabela.Nm_Tabela = 'ECF')) As Qt_DiferencaCheckSum")
        ' No WHERE is applied, so every row of ECF takes part in the count, whoever its user or
        ' printer is.
        _sql.AppendLine("FROM ECF")

        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Returns one row for the given key, or no row if the key is absent. Zero means the stored
    ''' stamp matches the current columns. The column list and literal must stay the same as in
    ''' _selectUpDateCheckSumDeRegistroPAFSQL.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim _sql As New System.Text.StringBuilder

        ' ABS on both sides makes stamps that differ only in sign count as equal. For example, a
        ' stored -123 and a computed 123 give 0. A NULL stamp is read as 0, so a row that was
        ' never stamped gives a nonzero result unless its computed sum is itself 0.
        _sql.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - ABS(BINARY_CHECKSUM('na67ca',Al_T01,Al_T02,Al_T03,Al_T04,Al_T05,Al_T06,Al_T07,Al_T08,Al_T09,Al_T10,Al_T11,Al_T12,Al_T13,Al_T14,Al_T15,Al_T16,Al_T17,Al_T18,Al_T19,Al_T20,")
        _sql.AppendLine("                                          Cd_ModeloECF,Cd_PessoaUsuaria,Ds_DataSWBasicoCriptografado,Ds_DataUsuarioCriptografado,Ds_MarcaECF,Ds_MFAdicionalCriptografado,Ds_ModeloECF,")
        _sql.AppendLine("                                          Ds_TipoECF,Ds_VersaoSoftwareBasicoCriptografado,No_Impressora,No_Serie,")
        _sql.AppendLine("                                          Tp_T01,Tp_T02,Tp_T03,Tp_T04,Tp_T05,Tp_T06,Tp_T07,Tp_T08,Tp_T09,Tp_T10,Tp_T11,Tp_T12,Tp_T13,Tp_T14,Tp_T15,Tp_T16,Tp_T17,Tp_T18,Tp_T19,Tp_T20)) As Qt_DiferencaCheckSum")
        _sql.AppendLine("FROM   ECF")
        ' These are the same underscore-named key parameters as the stamp update. Validation
        ' therefore checks exactly the row that the stamp wrote.
        _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And No_Impressora = @No_Impressora")

        Return _sql.ToString
    End Function

#Region "REGISTRO_E2"

    ''' <summary>
    ''' This is an instance method, unlike the Shared builders above, so it needs an ECFDALSQL
    ''' object. It counts every row of RegistroE2, including rows with NULLs.
    ''' </summary>
    Public Function SelectValidarCheckSumDeTabelaRegistroE2() As String
        Dim _sql As New System.Text.StringBuilder

        ' IsNull around the subquery turns a missing 'RegistroE2' entry into 0. The result is then
        ' the plain row count, for example 5 rows gives 5.
        _sql.AppendLine("SELECT ABS(IsNull(Count(*),0)) - ABS(IsNull((SELECT CheckSumTabela.No_CheckSum")
        _sql.AppendLine("                                             FROM   CheckSumTabela")
        _sql.AppendLine("                                             WHERE  CheckSumTabela.Nm_Tabela = 'RegistroE2'),0)) As Qt_DiferencaCheckSum")
        ' The whole RegistroE2 table is counted, with no filter.
        _sql.AppendLine("FROM RegistroE2")

        Return _sql.ToString
    End Function

#End Region

#Region "REGISTRO_E3"

    ''' <summary>
    ''' This is also an instance method, and it counts every row of RegistroE3.
    ''' </summary>
    Public Function SelectValidarCheckSumDeTabelaRegistroE3() As String
        Dim _sql As New System.Text.StringBuilder

        ' There is no IsNull around this subquery. A missing 'RegistroE3' entry therefore makes
        ' the result NULL rather than the row count.
        _sql.AppendLine("SELECT ABS(IsNull(Count(*),0)) - ABS((SELECT CheckSumTabela.No_CheckSum")
        _sql.AppendLine("                                      FROM   CheckSumTabela")
        _sql.AppendLine("                                      WHERE  CheckSumTabela.Nm_Tabela = 'RegistroE3')) As Qt_DiferencaCheckSum")
        ' The whole RegistroE3 table is counted, with no filter, so any insert or delete there
        ' moves the result away from zero until its stored count is updated.
        _sql.AppendLine("FROM RegistroE3")

        Return _sql.ToString
    End Function

#End Region

End Class
