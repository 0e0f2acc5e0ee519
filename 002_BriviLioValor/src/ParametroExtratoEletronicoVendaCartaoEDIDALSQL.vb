Friend Class ParametroExtratoEletronicoVendaCartaoEDIDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim _stbSQL As New System.text.StringBuilder

        Return _stbSQL.ToString
    End Function

    ''' <summary>
    ''' Returns every column plus BINARY_CHECKSUM(*) as No_CheckSum, computed by SQL Server over all
    ''' columns of each row. Each filter is optional: an integer left at its default is 0 and adds
    ''' nothing, and a blank or whitespace-only name adds nothing. The string arguments must not be
    ''' Nothing, because Trim is called on them and would throw.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Integer = Nothing, 
                                               Optional NmAdministradoraCartao As String = "", 
                                               Optional NmBandeira As String = "") As String

        Dim _stbSQL As New System.text.StringBuilder
        ' Records whether WHERE has been written yet, so each active filter either opens the
        ' clause or continues it with And.
        Dim _blnWhere As Boolean : _blnWhere = False

        _stbSQL.AppendLine("SELECT ")
        _stbSQL.AppendLine("       ParametroExtratoEletronicoVendaCartaoEDI.Cd_PessoaUsuaria,")
        _stbSQL.AppendLine("       ParametroExtratoEletronicoVendaCartaoEDI.Cd_BandeiraCartao,")
        _stbSQL.AppendLine("       ParametroExtratoEletronicoVendaCartaoEDI.Dt_InicioUtilizacao,")
        _stbSQL.AppendLine("       ParametroExtratoEletronicoVendaCartaoEDI.Ic_Sincronizado,")
        _stbSQL.AppendLine("       ParametroExtratoEletronicoVendaCartaoEDI.Nm_AdministradoraCartao,")
        _stbSQL.AppendLine("       ParametroExtratoEletronicoVendaCartaoEDI.Nm_Bandeira,")
        _stbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _stbSQL.AppendLine("FROM   ParametroExtratoEletronicoVendaCartaoEDI")

        ' Parsed as (CdPessoaUsuaria = Nothing) = False, and Nothing for Integer is 0, so the
        ' filter is added for any nonzero code. For example, 0 adds no clause and 25 adds WHERE
        ' then the Cd_PessoaUsuaria=@CdPessoaUsuaria line.
        If CdPessoaUsuaria = Nothing = False Then

            ' In a single-line If, the colon keeps both the WHERE append and the flag assignment
            ' in the Then branch; only the And append belongs to Else.
            If _blnWhere = False Then _stbSQL.AppendLine("WHERE    ") : _blnWhere = True Else _stbSQL.AppendLine("         And ")

            _stbSQL.AppendLine("ParametroExtratoEletronicoVendaCartaoEDI.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        ' Only the column is upper-cased in SQL, not the parameter. The match ignores case only if
        ' the caller passes an upper-case value, and any LIKE wildcards must already be inside
        ' that value.
        If NmAdministradoraCartao.Trim <> "" Then

            If _blnWhere = False Then _stbSQL.AppendLine("WHERE    ") : _blnWhere = True Else _stbSQL.AppendLine("         And ")

            _stbSQL.AppendLine("Upper(ParametroExtratoEletronicoVendaCartaoEDI.Nm_AdministradoraCartao) Like @NmAdministradoraCartao")

        End If

        ' Worked case: code 25, administrator "  ", brand "A%" gives WHERE with the code test,
        ' skips the administrator (Trim leaves it empty), then adds And Upper(Nm_Bandeira) Like
        ' @NmBandeira.
        If NmBandeira.Trim <> "" Then

            If _blnWhere = False Then _stbSQL.AppendLine("WHERE    ") : _blnWhere = True Else _stbSQL.AppendLine("         And ")

            _stbSQL.AppendLine("Upper(ParametroExtratoEletronicoVendaCartaoEDI.Nm_Bandeira) Like @NmBandeira")

        End If

        Return _stbSQL.ToString
    End Function

    ''' <summary>
    ''' Builds the same text as _consultarSQLSelect, but all three arguments are required. They are
    ''' ByRef yet never assigned, so the caller's variables come back unchanged.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NmAdministradoraCartao As String, ByRef NmBandeira As String) As String

        Dim _stbSQL As New System.text.StringBuilder
        Dim _blnWhere As Boolean : _blnWhere = False

        _stbSQL.AppendLine("SELECT ")
        _stbSQL.AppendLine("       ParametroExtratoEletronicoVendaCartaoEDI.Cd_PessoaUsuaria,")
        _stbSQL.AppendLine("       ParametroExtratoEletronicoVendaCartaoEDI.Cd_BandeiraCartao,")
        _stbSQL.AppendLine("       ParametroExtratoEletronicoVendaCartaoEDI.Dt_InicioUtilizacao,")
        _stbSQL.AppendLine("       ParametroExtratoEletronicoVendaCartaoEDI.Ic_Sincronizado,")
        _stbSQL.AppendLine("       ParametroExtratoEletronicoVendaCartaoEDI.Nm_AdministradoraCartao,")
        _stbSQL.AppendLine("       ParametroExtratoEletronicoVendaCartaoEDI.Nm_Bandeira,")
        _stbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _stbSQL.AppendLine("FROM   ParametroExtratoEletronicoVendaCartaoEDI")

        If CdPessoaUsuaria = Nothing = False Then

            If _blnWhere = False Then _stbSQL.AppendLine("WHERE    ") : _blnWhere = True Else _stbSQL.AppendLine("         And ")

            _stbSQL.AppendLine("ParametroExtratoEletronicoVendaCartaoEDI.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If NmAdministradoraCartao.Trim <> "" Then

            If _blnWhere = False Then _stbSQL.AppendLine("WHERE    ") : _blnWhere = True Else _stbSQL.AppendLine("         And ")

            _stbSQL.AppendLine("Upper(ParametroExtratoEletronicoVendaCartaoEDI.Nm_AdministradoraCartao) Like @NmAdministradoraCartao")

        End If

        If NmBandeira.Trim <> "" Then

            If _blnWhere = False Then _stbSQL.AppendLine("WHERE    ") : _blnWhere = True Else _stbSQL.AppendLine("         And ")

            _stbSQL.AppendLine("Upper(ParametroExtratoEletronicoVendaCartaoEDI.Nm_Bandeira) Like @NmBandeira")

        End If

        Return _stbSQL.ToString
    End Function

    ''' <summary>
    ''' Same filters as the other selects, but the column list ends at Nm_Bandeira, so the result
    ''' has no No_CheckSum column.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NmAdministradoraCartao As String, ByRef NmBandeira As String) As String

        Dim _stbSQL As New System.text.StringBuilder
        Dim _blnWhere As Boolean : _blnWhere = False

        _stbSQL.AppendLine("SELECT ")
        _stbSQL.AppendLine("       ParametroExtratoEletronicoVendaCartaoEDI.Cd_PessoaUsuaria,")
        _stbSQL.AppendLine("       ParametroExtratoEletronicoVendaCartaoEDI.Cd_BandeiraCartao,")
        _stbSQL.AppendLine("       ParametroExtratoEletronicoVendaCartaoEDI.Dt_InicioUtilizacao,")
        _stbSQL.AppendLine("       ParametroExtratoEletronicoVendaCartaoEDI.Ic_Sincronizado,")
        _stbSQL.AppendLine("       ParametroExtratoEletronicoVendaCartaoEDI.Nm_AdministradoraCartao,")
        _stbSQL.AppendLine("       ParametroExtratoEletronicoVendaCartaoEDI.Nm_Bandeira")
        _stbSQL.AppendLine("FROM   ParametroExtratoEletronicoVendaCartaoEDI")

        If CdPessoaUsuaria = Nothing = False Then

            If _blnWhere = False Then _stbSQL.AppendLine("WHERE    ") : _blnWhere = True Else _stbSQL.AppendLine("         And ")

            _stbSQL.AppendLine("ParametroExtratoEletronicoVendaCartaoEDI.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If NmAdministradoraCartao.Trim <> "" Then

            If _blnWhere = False Then _stbSQL.AppendLine("WHERE    ") : _blnWhere = True Else _stbSQL.AppendLine("         And ")

            _stbSQL.AppendLine("Upper(ParametroExtratoEletronicoVendaCartaoEDI.Nm_AdministradoraCartao) Like @NmAdministradoraCartao")

        End If

        If NmBandeira.Trim <> "" Then

            If _blnWhere = False Then _stbSQL.AppendLine("WHERE    ") : _blnWhere = True Else _stbSQL.AppendLine("         And ")

            _stbSQL.AppendLine("Upper(ParametroExtratoEletronicoVendaCartaoEDI.Nm_Bandeira) Like @NmBandeira")

        End If

        Return _stbSQL.ToString
    End Function

    ''' <summary>
    ''' Selects only BINARY_CHECKSUM(*), one value per matching row, under the same filter rules.
    ''' With no filter active it returns a checksum for every row of the table.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NmAdministradoraCartao As String, ByRef NmBandeira As String) As String

        Dim _stbSQL As New System.text.StringBuilder
        Dim _blnWhere As Boolean : _blnWhere = False

        _stbSQL.AppendLine("SELECT ")
        _stbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _stbSQL.AppendLine("FROM   ParametroExtratoEletronicoVendaCartaoEDI")

        If CdPessoaUsuaria = Nothing = False Then

            If _blnWhere = False Then _stbSQL.AppendLine("WHERE    ") : _blnWhere = True Else _stbSQL.AppendLine("         And ")

            _stbSQL.AppendLine("ParametroExtratoEletronicoVendaCartaoEDI.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If NmAdministradoraCartao.Trim <> "" Then

            If _blnWhere = False Then _stbSQL.AppendLine("WHERE    ") : _blnWhere = True Else _stbSQL.AppendLine("         And ")

            _stbSQL.AppendLine("Upper(ParametroExtratoEletronicoVendaCartaoEDI.Nm_AdministradoraCartao) Like @NmAdministradoraCartao")

        End If

        If NmBandeira.Trim <> "" Then

            If _blnWhere = False Then _stbSQL.AppendLine("WHERE    ") : _blnWhere = True Else _stbSQL.AppendLine("         And ")

            _stbSQL.AppendLine("Upper(ParametroExtratoEletronicoVendaCartaoEDI.Nm_Bandeira) Like @NmBandeira")

        End If

        Return _stbSQL.ToString
    End Function

    ''' <summary>
    ''' The column list and the VALUES list pair by position. A column added to one must be added at
    ''' the same place in the other, with a matching @ parameter bound by the caller.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim _stbSQL As New System.text.StringBuilder
        With _stbSQL
            .AppendLine("INSERT INTO ParametroExtratoEletronicoVendaCartaoEDI")
            .AppendLine("           (Cd_BandeiraCartao")
            .AppendLine("           ,Cd_PessoaUsuaria")
            .AppendLine("           ,Dt_InicioUtilizacao")
            .AppendLine("           ,Ic_Sincronizado")
            .AppendLine("           ,Nm_AdministradoraCartao")
            .AppendLine("           ,Nm_Bandeira)")
            .AppendLine("VALUES")
            .AppendLine("           (@Cd_BandeiraCartao")
            .AppendLine("           ,@Cd_PessoaUsuaria")
            .AppendLine("           ,@Dt_InicioUtilizacao")
            .AppendLine("           ,@Ic_Sincronizado")
            .AppendLine("           ,@Nm_AdministradoraCartao")
            .AppendLine("           ,@Nm_Bandeira)")
        End With
        Return _stbSQL.ToString
    End Function

    ''' <summary>
    ''' The three key columns appear only in WHERE, so this statement cannot change them. They are
    ''' compared with = rather than the select's Upper/LIKE, so wildcard characters in the values
    ''' match literally. Every row matching all three gets the same new values.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim _stbSQL As New System.Text.StringBuilder
        With _stbSQL
            .AppendLine("Update ParametroExtratoEletronicoVendaCartaoEDI")
            .AppendLine("SET    Cd_BandeiraCartao = @Cd_BandeiraCartao")
            .AppendLine("      ,Dt_InicioUtilizacao = @Dt_InicioUtilizacao")
            .AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
            .AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
            .AppendLine("       And Nm_AdministradoraCartao = @Nm_AdministradoraCartao")
            .AppendLine("       And Nm_Bandeira = @Nm_Bandeira")
        End With
        Return _stbSQL.ToString
    End Function

    ''' <summary>
    ''' Removes each row whose user code, administrator name and brand name all equal the bound
    ''' values; as in the update, % or _ in a name is not treated as a wildcard.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim _stbSQL As New System.Text.StringBuilder
        With _stbSQL
            .AppendLine("DELETE ")
            .AppendLine("FROM   ParametroExtratoEletronicoVendaCartaoEDI")
            .AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
            .AppendLine("       And Nm_AdministradoraCartao = @Nm_AdministradoraCartao")
            .AppendLine("       And Nm_Bandeira = @Nm_Bandeira")
        End With
        Return _stbSQL.ToString
    End Function

End Class
