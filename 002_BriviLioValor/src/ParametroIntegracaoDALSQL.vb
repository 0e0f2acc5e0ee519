Friend Class ParametroIntegracaoDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim _stbSQL As New System.text.StringBuilder

        Return _stbSQL.ToString
    End Function

    ''' <summary>
    ''' Lists eleven columns plus BINARY_CHECKSUM(*) as No_CheckSum, computed over every column of
    ''' each row. With the argument left at its default of 0 there is no WHERE clause and every row
    ''' comes back.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Integer = Nothing) As String

        Dim _stbSQL As New System.text.StringBuilder
        ' The flag and the WHERE/And branching mirror the other builders, though with a single
        ' possible filter the And path is never reached here.
        Dim _blnWhere As Boolean : _blnWhere = False

        _stbSQL.AppendLine("SELECT ")
        _stbSQL.AppendLine("       ParametroIntegracao.Cd_CondPagVendaACredito,")
        _stbSQL.AppendLine("       ParametroIntegracao.Cd_PessoaUsuaria,")
        _stbSQL.AppendLine("       ParametroIntegracao.Cd_TipoIntegracao,")
        _stbSQL.AppendLine("       ParametroIntegracao.Ds_Conexao,")
        _stbSQL.AppendLine("       ParametroIntegracao.Ds_DB,")
        _stbSQL.AppendLine("       ParametroIntegracao.Ds_Login,")
        _stbSQL.AppendLine("       ParametroIntegracao.Ds_Senha,")
        _stbSQL.AppendLine("       ParametroIntegracao.Ds_Servidor,")
        _stbSQL.AppendLine("       ParametroIntegracao.Ic_Sincronizado,")
        _stbSQL.AppendLine("       ParametroIntegracao.Id_Empresa,")
        _stbSQL.AppendLine("       ParametroIntegracao.No_Porta,")
        _stbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _stbSQL.AppendLine("FROM   ParametroIntegracao")

        ' (CdPessoaUsuaria = Nothing) = False is True for any nonzero code. For example, 7 appends
        ' WHERE and the Cd_PessoaUsuaria=@CdPessoaUsuaria line, while 0 appends nothing.
        If CdPessoaUsuaria = Nothing = False Then

            If _blnWhere = False Then _stbSQL.AppendLine("WHERE    ") : _blnWhere = True Else _stbSQL.AppendLine("         And ")

            _stbSQL.AppendLine("ParametroIntegracao.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        Return _stbSQL.ToString
    End Function

    ''' <summary>
    ''' Gives the same text as _consultarSQLSelect but needs the code passed explicitly. It is ByRef
    ''' yet never assigned, so the caller's variable is untouched.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer) As String

        Dim _stbSQL As New System.text.StringBuilder
        Dim _blnWhere As Boolean : _blnWhere = False

        _stbSQL.AppendLine("SELECT ")
        _stbSQL.AppendLine("       ParametroIntegracao.Cd_CondPagVendaACredito,")
        _stbSQL.AppendLine("       ParametroIntegracao.Cd_PessoaUsuaria,")
        _stbSQL.AppendLine("       ParametroIntegracao.Cd_TipoIntegracao,")
        _stbSQL.AppendLine("       ParametroIntegracao.Ds_Conexao,")
        _stbSQL.AppendLine("       ParametroIntegracao.Ds_DB,")
        _stbSQL.AppendLine("       ParametroIntegracao.Ds_Login,")
        _stbSQL.AppendLine("       ParametroIntegracao.Ds_Senha,")
        _stbSQL.AppendLine("       ParametroIntegracao.Ds_Servidor,")
        _stbSQL.AppendLine("       ParametroIntegracao.Ic_Sincronizado,")
        _stbSQL.AppendLine("       ParametroIntegracao.Id_Empresa,")
        _stbSQL.AppendLine("       ParametroIntegracao.No_Porta,")
        _stbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _stbSQL.AppendLine("FROM   ParametroIntegracao")

        If CdPessoaUsuaria = Nothing = False Then

            If _blnWhere = False Then _stbSQL.AppendLine("WHERE    ") : _blnWhere = True Else _stbSQL.AppendLine("         And ")

            _stbSQL.AppendLine("ParametroIntegracao.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        Return _stbSQL.ToString
    End Function

    ''' <summary>
    ''' Same column list and filter as _obterSQLSelect, minus the No_CheckSum column.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer) As String

        Dim _stbSQL As New System.text.StringBuilder
        Dim _blnWhere As Boolean : _blnWhere = False

        _stbSQL.AppendLine("SELECT ")
        _stbSQL.AppendLine("       ParametroIntegracao.Cd_CondPagVendaACredito,")
        _stbSQL.AppendLine("       ParametroIntegracao.Cd_PessoaUsuaria,")
        _stbSQL.AppendLine("       ParametroIntegracao.Cd_TipoIntegracao,")
        _stbSQL.AppendLine("       ParametroIntegracao.Ds_Conexao,")
        _stbSQL.AppendLine("       ParametroIntegracao.Ds_DB,")
        _stbSQL.AppendLine("       ParametroIntegracao.Ds_Login,")
        _stbSQL.AppendLine("       ParametroIntegracao.Ds_Senha,")
        _stbSQL.AppendLine("       ParametroIntegracao.Ds_Servidor,")
        _stbSQL.AppendLine("       ParametroIntegracao.Ic_Sincronizado,")
        _stbSQL.AppendLine("       ParametroIntegracao.Id_Empresa,")
        _stbSQL.AppendLine("       ParametroIntegracao.No_Porta")
        _stbSQL.AppendLine("FROM   ParametroIntegracao")

        If CdPessoaUsuaria = Nothing = False Then

            If _blnWhere = False Then _stbSQL.AppendLine("WHERE    ") : _blnWhere = True Else _stbSQL.AppendLine("         And ")

            _stbSQL.AppendLine("ParametroIntegracao.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        Return _stbSQL.ToString
    End Function

    ''' <summary>
    ''' Selects only the row checksum under the same nonzero-code filter. A code of 0 returns one
    ''' checksum per table row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer) As String

        Dim _stbSQL As New System.text.StringBuilder
        Dim _blnWhere As Boolean : _blnWhere = False

        _stbSQL.AppendLine("SELECT ")
        _stbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _stbSQL.AppendLine("FROM   ParametroIntegracao")

        If CdPessoaUsuaria = Nothing = False Then

            If _blnWhere = False Then _stbSQL.AppendLine("WHERE    ") : _blnWhere = True Else _stbSQL.AppendLine("         And ")

            _stbSQL.AppendLine("ParametroIntegracao.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        Return _stbSQL.ToString
    End Function

    ''' <summary>
    ''' The eleven columns and eleven @ parameters match by position, so reordering one list without
    ''' the other stores values in the wrong columns.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim _stbSQL As New System.text.StringBuilder
        With _stbSQL
            .AppendLine("INSERT INTO ParametroIntegracao")
            .AppendLine("           (Cd_CondPagVendaACredito")
            .AppendLine("           ,Cd_PessoaUsuaria")
            .AppendLine("           ,Cd_TipoIntegracao")
            .AppendLine("           ,Ds_Conexao")
            .AppendLine("           ,Ds_DB")
            .AppendLine("           ,Ds_Login")
            .AppendLine("           ,Ds_Senha")
            .AppendLine("           ,Ds_Servidor")
            .AppendLine("           ,Ic_Sincronizado")
            .AppendLine("           ,Id_Empresa")
            .AppendLine("           ,No_Porta)")
            .AppendLine("VALUES")
            .AppendLine("           (@Cd_CondPagVendaACredito")
            .AppendLine("           ,@Cd_PessoaUsuaria")
            .AppendLine("           ,@Cd_TipoIntegracao")
            .AppendLine("           ,@Ds_Conexao")
            .AppendLine("           ,@Ds_DB")
            .AppendLine("           ,@Ds_Login")
            .AppendLine("           ,@Ds_Senha")
            .AppendLine("           ,@Ds_Servidor")
            .AppendLine("           ,@Ic_Sincronizado")
            .AppendLine("           ,@Id_Empresa")
            .AppendLine("           ,@No_Porta)")
        End With
        Return _stbSQL.ToString
    End Function

    ''' <summary>
    ''' Every column except Cd_PessoaUsuaria is overwritten, so the caller must bind all ten values
    ''' even when only one changed. Each row with the given user code receives them.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim _stbSQL As New System.Text.StringBuilder
        With _stbSQL
            .AppendLine("Update ParametroIntegracao")
            .AppendLine("SET    Cd_CondPagVendaACredito = @Cd_CondPagVendaACredito")
            .AppendLine("      ,Cd_TipoIntegracao = @Cd_TipoIntegracao")
            .AppendLine("      ,Ds_Conexao = @Ds_Conexao")
            .AppendLine("      ,Ds_DB = @Ds_DB")
            .AppendLine("      ,Ds_Login = @Ds_Login")
            .AppendLine("      ,Ds_Senha = @Ds_Senha")
            .AppendLine("      ,Ds_Servidor = @Ds_Servidor")
            .AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
            .AppendLine("      ,Id_Empresa = @Id_Empresa")
            .AppendLine("      ,No_Porta = @No_Porta")
            .AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        End With
        Return _stbSQL.ToString
    End Function

    ''' <summary>
    ''' Removes all rows for the bound user code; no other column narrows the delete.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim _stbSQL As New System.text.StringBuilder
        With _stbSQL
            .AppendLine("DELETE ")
            .AppendLine("FROM   ParametroIntegracao")
            .AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        End With
        Return _stbSQL.ToString
    End Function

End Class
