' Builds SQL Server statement text for the BandeiraCartaoContratoEDI table: filtered selects, an
' existence probe, a checksum-only read, and parameterized insert, update and delete. Every method
' only returns a string, and the caller must bind the named parameters before running it. The four
' select builders share the same filter logic. A condition is added only for an argument that
' differs from its "no filter" value. The first condition opens WHERE and later ones are joined
' with And. Filter parameters are named @CdX, while insert, update and delete use @Cd_X, so the
' binding must match the statement chosen.
Imports System.Text

Friend Class BandeiraCartaoContratoEDIDALSQL
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim _sql As New StringBuilder
        Return _sql.ToString
    End Function
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdAdministradoraCartaoEDI As Integer = 0,
                                       Optional ByVal CdBandeiraCartao As Integer = 0,
                                       Optional ByVal CdBandeiraCartaoEDI As Integer = -1,
                                       Optional ByVal CdPessoaUsuaria As Integer = 0
                                       ) As String
        Dim _sql As New StringBuilder
        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       BandeiraCartaoContratoEDI.Cd_PessoaUsuaria,")
        _sql.AppendLine("       BandeiraCartaoContratoEDI.Cd_AdministradoraCartaoEDI,")
        _sql.AppendLine("       BandeiraCartaoContratoEDI.Cd_BandeiraCartao,")
        _sql.AppendLine("       BandeiraCartaoContratoEDI.Cd_BandeiraCartaoEDI,")
        ' BINARY_CHECKSUM(*) is computed by SQL Server over all columns of each row. A caller can
        ' compare it with a later value from _obterNoCheckSumSQLSelect to detect whether the row's
        ' contents differ.
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   BandeiraCartaoContratoEDI")

        ' Starts as False. It records whether WHERE has been emitted, so every later active
        ' condition is prefixed with And instead of a second WHERE. The order of the four blocks
        ' fixes the order of the conditions in the text.
        Dim _possuiWhere As Boolean
        If CdAdministradoraCartaoEDI <> 0 Then
            If Not _possuiWhere Then
                ' AppendLine ends the keyword with a line break, and the condition follows on its
                ' own line; SQL treats the break as whitespace.
                _sql.AppendLine("WHERE    ")
                _possuiWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("BandeiraCartaoContratoEDI.Cd_AdministradoraCartaoEDI=@CdAdministradoraCartaoEDI")
        End If
        If CdBandeiraCartao <> 0 Then
            If Not _possuiWhere Then
                _sql.AppendLine("WHERE    ")
                _possuiWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("BandeiraCartaoContratoEDI.Cd_BandeiraCartao=@CdBandeiraCartao")
        End If
        ' The sentinel here is -1, not 0. Passing 0 therefore adds the condition
        ' Cd_BandeiraCartaoEDI = 0, while for the other three codes 0 means no filter.
        If Not CdBandeiraCartaoEDI = -1 Then
            If Not _possuiWhere Then
                _sql.AppendLine("WHERE    ")
                _possuiWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("BandeiraCartaoContratoEDI.Cd_BandeiraCartaoEDI=@CdBandeiraCartaoEDI")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not _possuiWhere Then
                _sql.AppendLine("WHERE    ")
                _possuiWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("BandeiraCartaoContratoEDI.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return _sql.ToString
    End Function
    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, but all four arguments are required. Callers
    ''' must pass 0, or -1 for CdBandeiraCartaoEDI, to leave a filter out. The ByRef arguments are
    ''' only read, never assigned, so the caller's variables are unchanged.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdAdministradoraCartaoEDI As Integer, ByRef CdBandeiraCartao As Integer, ByRef CdBandeiraCartaoEDI As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim _sql As New StringBuilder
        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       BandeiraCartaoContratoEDI.Cd_PessoaUsuaria,")
        _sql.AppendLine("       BandeiraCartaoContratoEDI.Cd_AdministradoraCartaoEDI,")
        _sql.AppendLine("       BandeiraCartaoContratoEDI.Cd_BandeiraCartao,")
        _sql.AppendLine("       BandeiraCartaoContratoEDI.Cd_BandeiraCartaoEDI,")
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   BandeiraCartaoContratoEDI")

        Dim _possuiWhere As Boolean
        ' Same filter chain as in _consultarSQLSelect; any change to conditions or parameter names
        ' has to be repeated in all four select builders to keep them consistent.
        If CdAdministradoraCartaoEDI <> 0 Then
            If Not _possuiWhere Then
                _sql.AppendLine("WHERE    ")
                _possuiWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("BandeiraCartaoContratoEDI.Cd_AdministradoraCartaoEDI=@CdAdministradoraCartaoEDI")
        End If
        If CdBandeiraCartao <> 0 Then
            If Not _possuiWhere Then
                _sql.AppendLine("WHERE    ")
                _possuiWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("BandeiraCartaoContratoEDI.Cd_BandeiraCartao=@CdBandeiraCartao")
        End If
        If Not CdBandeiraCartaoEDI = -1 Then
            If Not _possuiWhere Then
                _sql.AppendLine("WHERE    ")
                _possuiWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("BandeiraCartaoContratoEDI.Cd_BandeiraCartaoEDI=@CdBandeiraCartaoEDI")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not _possuiWhere Then
                _sql.AppendLine("WHERE    ")
                _possuiWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("BandeiraCartaoContratoEDI.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return _sql.ToString
    End Function
    ''' <summary>
    ''' Returns the four code columns without the checksum. The same filters apply, so whether a row
    ''' exists follows from whether the query returns any row.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdAdministradoraCartaoEDI As Integer, ByRef CdBandeiraCartao As Integer, ByRef CdBandeiraCartaoEDI As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim _sql As New StringBuilder
        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       BandeiraCartaoContratoEDI.Cd_PessoaUsuaria,")
        _sql.AppendLine("       BandeiraCartaoContratoEDI.Cd_AdministradoraCartaoEDI,")
        _sql.AppendLine("       BandeiraCartaoContratoEDI.Cd_BandeiraCartao,")
        _sql.AppendLine("       BandeiraCartaoContratoEDI.Cd_BandeiraCartaoEDI")
        _sql.AppendLine("FROM   BandeiraCartaoContratoEDI")

        Dim _possuiWhere As Boolean
        ' Filter rules match the other selects: 0 skips the three codes and -1 skips
        ' CdBandeiraCartaoEDI.
        If CdAdministradoraCartaoEDI <> 0 Then
            If Not _possuiWhere Then
                _sql.AppendLine("WHERE    ")
                _possuiWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("BandeiraCartaoContratoEDI.Cd_AdministradoraCartaoEDI=@CdAdministradoraCartaoEDI")
        End If
        If CdBandeiraCartao <> 0 Then
            If Not _possuiWhere Then
                _sql.AppendLine("WHERE    ")
                _possuiWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("BandeiraCartaoContratoEDI.Cd_BandeiraCartao=@CdBandeiraCartao")
        End If
        If Not CdBandeiraCartaoEDI = -1 Then
            If Not _possuiWhere Then
                _sql.AppendLine("WHERE    ")
                _possuiWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("BandeiraCartaoContratoEDI.Cd_BandeiraCartaoEDI=@CdBandeiraCartaoEDI")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not _possuiWhere Then
                _sql.AppendLine("WHERE    ")
                _possuiWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("BandeiraCartaoContratoEDI.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return _sql.ToString
    End Function
    ''' <summary>
    ''' Selects only the checksum column. It returns one No_CheckSum per row that passes the active
    ''' filters, or one per table row when every argument is at its sentinel.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdAdministradoraCartaoEDI As Integer, ByRef CdBandeiraCartao As Integer, ByRef CdBandeiraCartaoEDI As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim _sql As New StringBuilder
        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   BandeiraCartaoContratoEDI")

        Dim _possuiWhere As Boolean
        ' Same filter chain and sentinels as the other selects, so the checksum read covers
        ' exactly the rows those queries would return for the same arguments.
        If CdAdministradoraCartaoEDI <> 0 Then
            If Not _possuiWhere Then
                _sql.AppendLine("WHERE    ")
                _possuiWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("BandeiraCartaoContratoEDI.Cd_AdministradoraCartaoEDI=@CdAdministradoraCartaoEDI")
        End If
        If CdBandeiraCartao <> 0 Then
            If Not _possuiWhere Then
                _sql.AppendLine("WHERE    ")
                _possuiWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("BandeiraCartaoContratoEDI.Cd_BandeiraCartao=@CdBandeiraCartao")
        End If
        If Not CdBandeiraCartaoEDI = -1 Then
            If Not _possuiWhere Then
                _sql.AppendLine("WHERE    ")
                _possuiWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("BandeiraCartaoContratoEDI.Cd_BandeiraCartaoEDI=@CdBandeiraCartaoEDI")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not _possuiWhere Then
                _sql.AppendLine("WHERE    ")
                _possuiWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("BandeiraCartaoContratoEDI.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return _sql.ToString
    End Function

    Friend Shared Function _consultarSQLInsert() As String
        Dim _sql As New StringBuilder
        _sql.AppendLine("INSERT INTO BandeiraCartaoContratoEDI")
        _sql.AppendLine("           (Cd_AdministradoraCartaoEDI")
        _sql.AppendLine("           ,Cd_BandeiraCartao")
        _sql.AppendLine("           ,Cd_BandeiraCartaoEDI")
        _sql.AppendLine("           ,Cd_PessoaUsuaria)")
        _sql.AppendLine("VALUES")
        _sql.AppendLine("           (@Cd_AdministradoraCartaoEDI")
        _sql.AppendLine("           ,@Cd_BandeiraCartao")
        _sql.AppendLine("           ,@Cd_BandeiraCartaoEDI")
        _sql.AppendLine("           ,@Cd_PessoaUsuaria)")

        Return _sql.ToString
    End Function
    ''' <summary>
    ''' SET and WHERE use the same four parameters. A row is matched by its current values, and
    ''' those same values are written back. The affected-row count tells the caller how many rows
    ''' held that exact combination.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim _sql As New StringBuilder
        _sql.AppendLine("Update BandeiraCartaoContratoEDI")
        _sql.AppendLine("SET    Cd_AdministradoraCartaoEDI = @Cd_AdministradoraCartaoEDI")
        _sql.AppendLine("       ,Cd_BandeiraCartao = @Cd_BandeiraCartao")
        _sql.AppendLine("       ,Cd_BandeiraCartaoEDI = @Cd_BandeiraCartaoEDI")
        _sql.AppendLine("       ,Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        ' Every WHERE condition is mandatory here, unlike the selects. A missing parameter is an
        ' error when the command runs, not a skipped filter.
        _sql.AppendLine("WHERE  Cd_AdministradoraCartaoEDI = @Cd_AdministradoraCartaoEDI")
        _sql.AppendLine("       And Cd_BandeiraCartao = @Cd_BandeiraCartao")
        _sql.AppendLine("       And Cd_BandeiraCartaoEDI = @Cd_BandeiraCartaoEDI")
        _sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return _sql.ToString
    End Function
    ''' <summary>
    ''' Deletes only rows matching all four codes at once. There is no optional filter, so a partial
    ''' key cannot widen the delete to more rows.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim _sql As New StringBuilder
        _sql.AppendLine("DELETE ")
        _sql.AppendLine("FROM   BandeiraCartaoContratoEDI")
        _sql.AppendLine("WHERE  Cd_AdministradoraCartaoEDI = @Cd_AdministradoraCartaoEDI")
        _sql.AppendLine("       And Cd_BandeiraCartao = @Cd_BandeiraCartao")
        _sql.AppendLine("       And Cd_BandeiraCartaoEDI = @Cd_BandeiraCartaoEDI")
        _sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return _sql.ToString
    End Function
End Class
