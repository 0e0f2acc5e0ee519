Friend Class ParametroImpressoraDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim _stbSQL As New System.text.StringBuilder

        Return _stbSQL.ToString
    End Function

    ''' <summary>
    ''' Includes BINARY_CHECKSUM(*) over the whole row as No_CheckSum next to the eight listed
    ''' columns. Omitted arguments fall back to 0 or an empty string, and both mean no filter.
    ''' Passing Nothing for a string throws, because Trim is called on it.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Integer = Nothing, 
                                               Optional DsSerie As String = "", 
                                               Optional NmComputador As String = "", 
                                               Optional NoTipoImpresso As String = "") As String

        Dim _stbSQL As New System.text.StringBuilder
        ' False until the first active filter writes WHERE; after that every further filter is
        ' prefixed with And.
        Dim _blnWhere As Boolean : _blnWhere = False

        _stbSQL.AppendLine("SELECT ")
        _stbSQL.AppendLine("       ParametroImpressora.Cd_PessoaUsuaria,")
        _stbSQL.AppendLine("       ParametroImpressora.Ds_PortaOuIP,")
        _stbSQL.AppendLine("       ParametroImpressora.Ds_Serie,")
        _stbSQL.AppendLine("       ParametroImpressora.Ic_Sincronizado,")
        _stbSQL.AppendLine("       ParametroImpressora.Nm_Computador,")
        _stbSQL.AppendLine("       ParametroImpressora.No_BDFezAtualizacao,")
        _stbSQL.AppendLine("       ParametroImpressora.No_ModeloImpressora,")
        _stbSQL.AppendLine("       ParametroImpressora.No_TipoImpresso,")
        _stbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _stbSQL.AppendLine("FROM   ParametroImpressora")

        ' Compares (CdPessoaUsuaria = Nothing) with False. Integer Nothing is 0, so only a nonzero
        ' code filters; a real user code of 0 could not be selected through this test.
        If CdPessoaUsuaria = Nothing = False Then

            ' The colon-separated WHERE append and flag set both run in the Then branch of this
            ' single-line If; Else runs only the And append.
            If _blnWhere = False Then _stbSQL.AppendLine("WHERE    ") : _blnWhere = True Else _stbSQL.AppendLine("         And ")

            _stbSQL.AppendLine("ParametroImpressora.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        ' The series column is upper-cased but @DsSerie is used as given. The caller supplies the
        ' case and any %/_ wildcards in the parameter value.
        If DsSerie.Trim <> "" Then

            If _blnWhere = False Then _stbSQL.AppendLine("WHERE    ") : _blnWhere = True Else _stbSQL.AppendLine("         And ")

            _stbSQL.AppendLine("Upper(ParametroImpressora.Ds_Serie) Like @DsSerie")

        End If

        If NmComputador.Trim <> "" Then

            If _blnWhere = False Then _stbSQL.AppendLine("WHERE    ") : _blnWhere = True Else _stbSQL.AppendLine("         And ")

            _stbSQL.AppendLine("Upper(ParametroImpressora.Nm_Computador) Like @NmComputador")

        End If

        ' Worked case: code 0, series "", computer "PC%", type "N" gives WHERE
        ' Upper(Nm_Computador) Like @NmComputador, then And Upper(No_TipoImpresso) Like
        ' @NoTipoImpresso; code and series add nothing.
        If NoTipoImpresso.Trim <> "" Then

            If _blnWhere = False Then _stbSQL.AppendLine("WHERE    ") : _blnWhere = True Else _stbSQL.AppendLine("         And ")

            _stbSQL.AppendLine("Upper(ParametroImpressora.No_TipoImpresso) Like @NoTipoImpresso")

        End If

        Return _stbSQL.ToString
    End Function

    ''' <summary>
    ''' Same output as _consultarSQLSelect but with every argument required. The ByRef arguments are
    ''' only read, never reassigned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DsSerie As String, ByRef NmComputador As String, ByRef NoTipoImpresso As String) As String

        Dim _stbSQL As New System.text.StringBuilder
        Dim _blnWhere As Boolean : _blnWhere = False

        _stbSQL.AppendLine("SELECT ")
        _stbSQL.AppendLine("       ParametroImpressora.Cd_PessoaUsuaria,")
        _stbSQL.AppendLine("       ParametroImpressora.Ds_PortaOuIP,")
        _stbSQL.AppendLine("       ParametroImpressora.Ds_Serie,")
        _stbSQL.AppendLine("       ParametroImpressora.Ic_Sincronizado,")
        _stbSQL.AppendLine("       ParametroImpressora.Nm_Computador,")
        _stbSQL.AppendLine("       ParametroImpressora.No_BDFezAtualizacao,")
        _stbSQL.AppendLine("       ParametroImpressora.No_ModeloImpressora,")
        _stbSQL.AppendLine("       ParametroImpressora.No_TipoImpresso,")
        _stbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _stbSQL.AppendLine("FROM   ParametroImpressora")

        If CdPessoaUsuaria = Nothing = False Then

            If _blnWhere = False Then _stbSQL.AppendLine("WHERE    ") : _blnWhere = True Else _stbSQL.AppendLine("         And ")

            _stbSQL.AppendLine("ParametroImpressora.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If DsSerie.Trim <> "" Then

            If _blnWhere = False Then _stbSQL.AppendLine("WHERE    ") : _blnWhere = True Else _stbSQL.AppendLine("         And ")

            _stbSQL.AppendLine("Upper(ParametroImpressora.Ds_Serie) Like @DsSerie")

        End If

        If NmComputador.Trim <> "" Then

            If _blnWhere = False Then _stbSQL.AppendLine("WHERE    ") : _blnWhere = True Else _stbSQL.AppendLine("         And ")

            _stbSQL.AppendLine("Upper(ParametroImpressora.Nm_Computador) Like @NmComputador")

        End If

        If NoTipoImpresso.Trim <> "" Then

            If _blnWhere = False Then _stbSQL.AppendLine("WHERE    ") : _blnWhere = True Else _stbSQL.AppendLine("         And ")

            _stbSQL.AppendLine("Upper(ParametroImpressora.No_TipoImpresso) Like @NoTipoImpresso")

        End If

        Return _stbSQL.ToString
    End Function

    ''' <summary>
    ''' Shares the four filters and column list with _obterSQLSelect but leaves out the checksum,
    ''' ending the select list at No_TipoImpresso.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DsSerie As String, ByRef NmComputador As String, ByRef NoTipoImpresso As String) As String

        Dim _stbSQL As New System.text.StringBuilder
        Dim _blnWhere As Boolean : _blnWhere = False

        _stbSQL.AppendLine("SELECT ")
        _stbSQL.AppendLine("       ParametroImpressora.Cd_PessoaUsuaria,")
        _stbSQL.AppendLine("       ParametroImpressora.Ds_PortaOuIP,")
        _stbSQL.AppendLine("       ParametroImpressora.Ds_Serie,")
        _stbSQL.AppendLine("       ParametroImpressora.Ic_Sincronizado,")
        _stbSQL.AppendLine("       ParametroImpressora.Nm_Computador,")
        _stbSQL.AppendLine("       ParametroImpressora.No_BDFezAtualizacao,")
        _stbSQL.AppendLine("       ParametroImpressora.No_ModeloImpressora,")
        _stbSQL.AppendLine("       ParametroImpressora.No_TipoImpresso")
        _stbSQL.AppendLine("FROM   ParametroImpressora")

        If CdPessoaUsuaria = Nothing = False Then

            If _blnWhere = False Then _stbSQL.AppendLine("WHERE    ") : _blnWhere = True Else _stbSQL.AppendLine("         And ")

            _stbSQL.AppendLine("ParametroImpressora.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If DsSerie.Trim <> "" Then

            If _blnWhere = False Then _stbSQL.AppendLine("WHERE    ") : _blnWhere = True Else _stbSQL.AppendLine("         And ")

            _stbSQL.AppendLine("Upper(ParametroImpressora.Ds_Serie) Like @DsSerie")

        End If

        If NmComputador.Trim <> "" Then

            If _blnWhere = False Then _stbSQL.AppendLine("WHERE    ") : _blnWhere = True Else _stbSQL.AppendLine("         And ")

            _stbSQL.AppendLine("Upper(ParametroImpressora.Nm_Computador) Like @NmComputador")

        End If

        If NoTipoImpresso.Trim <> "" Then

            If _blnWhere = False Then _stbSQL.AppendLine("WHERE    ") : _blnWhere = True Else _stbSQL.AppendLine("         And ")

            _stbSQL.AppendLine("Upper(ParametroImpressora.No_TipoImpresso) Like @NoTipoImpresso")

        End If

        Return _stbSQL.ToString
    End Function

    ''' <summary>
    ''' Returns just the No_CheckSum column, one row per match. If every filter is empty or 0 there
    ''' is no WHERE clause, so each printer row in the table contributes a checksum.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DsSerie As String, ByRef NmComputador As String, ByRef NoTipoImpresso As String) As String

        Dim _stbSQL As New System.text.StringBuilder
        Dim _blnWhere As Boolean : _blnWhere = False

        _stbSQL.AppendLine("SELECT ")
        _stbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _stbSQL.AppendLine("FROM   ParametroImpressora")

        If CdPessoaUsuaria = Nothing = False Then

            If _blnWhere = False Then _stbSQL.AppendLine("WHERE    ") : _blnWhere = True Else _stbSQL.AppendLine("         And ")

            _stbSQL.AppendLine("ParametroImpressora.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If DsSerie.Trim <> "" Then

            If _blnWhere = False Then _stbSQL.AppendLine("WHERE    ") : _blnWhere = True Else _stbSQL.AppendLine("         And ")

            _stbSQL.AppendLine("Upper(ParametroImpressora.Ds_Serie) Like @DsSerie")

        End If

        If NmComputador.Trim <> "" Then

            If _blnWhere = False Then _stbSQL.AppendLine("WHERE    ") : _blnWhere = True Else _stbSQL.AppendLine("         And ")

            _stbSQL.AppendLine("Upper(ParametroImpressora.Nm_Computador) Like @NmComputador")

        End If

        If NoTipoImpresso.Trim <> "" Then

            If _blnWhere = False Then _stbSQL.AppendLine("WHERE    ") : _blnWhere = True Else _stbSQL.AppendLine("         And ")

            _stbSQL.AppendLine("Upper(ParametroImpressora.No_TipoImpresso) Like @NoTipoImpresso")

        End If

        Return _stbSQL.ToString
    End Function

    ''' <summary>
    ''' Eight columns and eight @ parameters, paired by position. The key values set here (user,
    ''' series, computer, print type) are what update and delete later match on.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim _stbSQL As New System.text.StringBuilder
        With _stbSQL
            .AppendLine("INSERT INTO ParametroImpressora")
            .AppendLine("           (Cd_PessoaUsuaria")
            .AppendLine("           ,Ds_PortaOuIP")
            .AppendLine("           ,Ds_Serie")
            .AppendLine("           ,Ic_Sincronizado")
            .AppendLine("           ,Nm_Computador")
            .AppendLine("           ,No_BDFezAtualizacao")
            .AppendLine("           ,No_ModeloImpressora")
            .AppendLine("           ,No_TipoImpresso)")
            .AppendLine("VALUES")
            .AppendLine("           (@Cd_PessoaUsuaria")
            .AppendLine("           ,@Ds_PortaOuIP")
            .AppendLine("           ,@Ds_Serie")
            .AppendLine("           ,@Ic_Sincronizado")
            .AppendLine("           ,@Nm_Computador")
            .AppendLine("           ,@No_BDFezAtualizacao")
            .AppendLine("           ,@No_ModeloImpressora")
            .AppendLine("           ,@No_TipoImpresso)")
        End With
        Return _stbSQL.ToString
    End Function

    ''' <summary>
    ''' Rewrites port/IP, the synchronized flag, No_BDFezAtualizacao and the printer model. The four
    ''' identifying columns are only matched, with =, so a series or computer name containing % is
    ''' taken literally.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim _stbSQL As New System.Text.StringBuilder
        With _stbSQL
            .AppendLine("Update ParametroImpressora")
            .AppendLine("SET    Ds_PortaOuIP = @Ds_PortaOuIP")
            .AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
            .AppendLine("      ,No_BDFezAtualizacao = @No_BDFezAtualizacao")
            .AppendLine("      ,No_ModeloImpressora = @No_ModeloImpressora")
            .AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
            .AppendLine("       And Ds_Serie = @Ds_Serie")
            .AppendLine("       And Nm_Computador = @Nm_Computador")
            .AppendLine("       And No_TipoImpresso = @No_TipoImpresso")
        End With
        Return _stbSQL.ToString
    End Function

    ''' <summary>
    ''' Deletes the row set whose four identifying columns equal the bound values exactly; there is
    ''' no LIKE or upper-casing here, unlike the select filters.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim _stbSQL As New System.Text.StringBuilder
        With _stbSQL
            .AppendLine("DELETE ")
            .AppendLine("FROM   ParametroImpressora")
            .AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
            .AppendLine("       And Ds_Serie = @Ds_Serie")
            .AppendLine("       And Nm_Computador = @Nm_Computador")
            .AppendLine("       And No_TipoImpresso = @No_TipoImpresso")
        End With
        Return _stbSQL.ToString
    End Function

End Class
