' Builds SQL Server statement text for the ParametroSpedPisCofins table and returns it as strings;
' nothing here opens a connection or runs a query. Four methods write SELECT text with a fixed
' column list and an optional Cd_PessoaUsuaria filter that appears only for a non-zero argument,
' and three of them add a BINARY_CHECKSUM(*) column named No_CheckSum. The insert, update and
' delete texts take no arguments and name the key @Cd_PessoaUsuaria, while the select filters name
' it @CdPessoaUsuaria. Each method fills its own StringBuilder, so no state is shared and calls
' can come in any order.
Imports System.Text

Friend Class ParametroSpedPisCofinsDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New StringBuilder

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Nothing for an Integer is 0, so omitting CdPessoaUsuaria and passing 0 behave the same. No
    ''' WHERE clause is written and every row of the table is selected.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = Nothing) As String
        ' Each call starts from an empty builder, so repeated calls return equal but separate
        ' strings.
        Dim sql As New StringBuilder
        Dim _WhereOk As Boolean


        ' AppendLine ends each piece with a line break, so the commas inside the strings are what
        ' separate the select items; dropping one from a column line runs two column names
        ' together and the query no longer parses.
        sql.AppendLine("SELECT ")
        ' No table alias is used, so each column comes back under its own name, and only the
        ' checksum is given one, No_CheckSum.
        sql.AppendLine("       ParametroSpedPisCofins.Cd_PessoaUsuaria,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilA170,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilC381,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilC385,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilC481,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilC485,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilC501,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilC505,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilD501,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilD505,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilF550,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilM400,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilM410,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilM800,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilM810,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilD101,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilD105,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilD100,")
        sql.AppendLine("       ParametroSpedPisCofins.Ic_Sincronizado,")
        ' BINARY_CHECKSUM(*) is computed over every column of the row. A change to any column,
        ' Ic_Sincronizado included, normally gives a different No_CheckSum, but distinct rows can
        ' still share a value.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ParametroSpedPisCofins")

        ' The first filter that applies writes WHERE and sets _WhereOk. Any later filter added
        ' below it would be joined with And instead.
        If CdPessoaUsuaria <> Nothing Then
            If Not _WhereOk Then
                ' Example: CdPessoaUsuaria = 7 adds a WHERE line and then the line
                ' ParametroSpedPisCofins.Cd_PessoaUsuaria=@CdPessoaUsuaria; the number 7 is never
                ' written into the text, so the caller must still bind it as a parameter.
                sql.AppendLine("WHERE    ")
                _WhereOk = True
            Else
                sql.AppendLine("         And ")
            End If
            ' The name is @CdPessoaUsuaria, without the underscore of the write statements, so a
            ' caller that binds only the insert parameter name leaves @CdPessoaUsuaria undeclared
            ' and SQL Server rejects the text.
            sql.AppendLine("ParametroSpedPisCofins.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' The returned text ends with the line break from the last AppendLine, which SQL Server
        ' ignores.
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Builds the same text as _consultarSQLSelect. ByRef returns nothing here, because
    ''' CdPessoaUsuaria is only read. A value of 0 still drops the filter and selects every row.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer) As String
        Dim sql As New StringBuilder
        Dim _WhereOk As Boolean


        ' This list repeats _consultarSQLSelect line for line; a column added to one method and
        ' not the other makes the two texts return different shapes.
        sql.AppendLine("SELECT ")
        sql.AppendLine("       ParametroSpedPisCofins.Cd_PessoaUsuaria,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilA170,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilC381,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilC385,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilC481,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilC485,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilC501,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilC505,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilD501,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilD505,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilF550,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilM400,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilM410,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilM800,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilM810,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilD101,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilD105,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilD100,")
        sql.AppendLine("       ParametroSpedPisCofins.Ic_Sincronizado,")
        ' BINARY_CHECKSUM(*) is taken over every column of the table, not over this select list,
        ' so for the same row it equals the No_CheckSum returned by _consultarSQLSelect and
        ' _obterNoCheckSumSQLSelect.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ParametroSpedPisCofins")

        ' CdPessoaUsuaria is compared with Nothing, which for an Integer is 0, so any non-zero
        ' value, negative ones included, adds the filter.
        If CdPessoaUsuaria <> Nothing Then
            If Not _WhereOk Then
                sql.AppendLine("WHERE    ")
                _WhereOk = True
            Else
                sql.AppendLine("         And ")
            End If
            ' Same @CdPessoaUsuaria name as in _consultarSQLSelect, so one bound parameter serves
            ' either text.
            sql.AppendLine("ParametroSpedPisCofins.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Same columns and filter as _obterSQLSelect, but without No_CheckSum. With CdPessoaUsuaria =
    ''' 0 it matches any row in the table.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer) As String
        Dim sql As New StringBuilder
        Dim _WhereOk As Boolean


        ' The column list matches _obterSQLSelect up to Ic_Sincronizado and stops there, so rows
        ' come back without a checksum.
        sql.AppendLine("SELECT ")
        sql.AppendLine("       ParametroSpedPisCofins.Cd_PessoaUsuaria,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilA170,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilC381,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilC385,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilC481,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilC485,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilC501,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilC505,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilD501,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilD505,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilF550,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilM400,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilM410,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilM800,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilM810,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilD101,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilD105,")
        sql.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilD100,")
        ' This is the last select item, so it has no trailing comma. A column added after it needs
        ' a comma here.
        sql.AppendLine("       ParametroSpedPisCofins.Ic_Sincronizado")
        sql.AppendLine("FROM   ParametroSpedPisCofins")

        ' With a non-zero key, an empty result means no row has that Cd_PessoaUsuaria; with 0, an
        ' empty result means the table itself is empty.
        If CdPessoaUsuaria <> Nothing Then
            If Not _WhereOk Then
                sql.AppendLine("WHERE    ")
                _WhereOk = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ParametroSpedPisCofins.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Returns only the checksum column, so No_CheckSum can be read again without fetching the data
    ''' columns. With CdPessoaUsuaria = 0 it returns one checksum per row, not one value for the
    ''' whole table.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer) As String
        Dim sql As New StringBuilder
        Dim _WhereOk As Boolean


        sql.AppendLine("SELECT ")
        ' No data column is listed, yet BINARY_CHECKSUM(*) still reads the whole row, so a value
        ' saved from _obterSQLSelect can be compared with this one to tell whether the row has
        ' changed, subject to checksum collisions.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ParametroSpedPisCofins")

        ' Example: CdPessoaUsuaria = 12 yields five lines (SELECT, the checksum, FROM, WHERE and
        ' the key condition) and one checksum for each row whose key is 12.
        If CdPessoaUsuaria <> Nothing Then
            If Not _WhereOk Then
                sql.AppendLine("WHERE    ")
                _WhereOk = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ParametroSpedPisCofins.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString
    End Function
    ''' <summary>
    ''' The column list and the VALUES list are matched by position. A column added to one list must
    ''' go in the same place in the other. Cd_PessoaUsuaria is bound by the caller like every other
    ''' value.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New StringBuilder

        sql.AppendLine("INSERT INTO ParametroSpedPisCofins")
        ' The key is supplied through @Cd_PessoaUsuaria, with an underscore, unlike the
        ' @CdPessoaUsuaria used by the select filters; every parameter in VALUES must be bound
        ' before the text is run.
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Ds_IdentificacaoContaContabilA170")
        sql.AppendLine("           ,Ds_IdentificacaoContaContabilC381")
        sql.AppendLine("           ,Ds_IdentificacaoContaContabilC385")
        sql.AppendLine("           ,Ds_IdentificacaoContaContabilC481")
        sql.AppendLine("           ,Ds_IdentificacaoContaContabilC485")
        sql.AppendLine("           ,Ds_IdentificacaoContaContabilC501")
        sql.AppendLine("           ,Ds_IdentificacaoContaContabilC505")
        sql.AppendLine("           ,Ds_IdentificacaoContaContabilD501")
        sql.AppendLine("           ,Ds_IdentificacaoContaContabilD505")
        sql.AppendLine("           ,Ds_IdentificacaoContaContabilF550")
        sql.AppendLine("           ,Ds_IdentificacaoContaContabilM400")
        sql.AppendLine("           ,Ds_IdentificacaoContaContabilM410")
        sql.AppendLine("           ,Ds_IdentificacaoContaContabilM800")
        sql.AppendLine("           ,Ds_IdentificacaoContaContabilM810")
        sql.AppendLine("           ,Ds_IdentificacaoContaContabilD101")
        sql.AppendLine("           ,Ds_IdentificacaoContaContabilD105")
        sql.AppendLine("           ,Ds_IdentificacaoContaContabilD100")
        ' Ic_Sincronizado carries the closing parenthesis of the column list, as @Ic_Sincronizado
        ' does for VALUES; a column appended after it must move both parentheses.
        sql.AppendLine("           ,Ic_Sincronizado)")
        sql.AppendLine("VALUES")
        ' Each @ name here must appear in the caller's parameter set exactly as written, or SQL
        ' Server rejects the statement as using an undeclared variable.
        sql.AppendLine("           (@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Ds_IdentificacaoContaContabilA170")
        sql.AppendLine("           ,@Ds_IdentificacaoContaContabilC381")
        sql.AppendLine("           ,@Ds_IdentificacaoContaContabilC385")
        sql.AppendLine("           ,@Ds_IdentificacaoContaContabilC481")
        sql.AppendLine("           ,@Ds_IdentificacaoContaContabilC485")
        sql.AppendLine("           ,@Ds_IdentificacaoContaContabilC501")
        sql.AppendLine("           ,@Ds_IdentificacaoContaContabilC505")
        sql.AppendLine("           ,@Ds_IdentificacaoContaContabilD501")
        sql.AppendLine("           ,@Ds_IdentificacaoContaContabilD505")
        sql.AppendLine("           ,@Ds_IdentificacaoContaContabilF550")
        sql.AppendLine("           ,@Ds_IdentificacaoContaContabilM400")
        sql.AppendLine("           ,@Ds_IdentificacaoContaContabilM410")
        sql.AppendLine("           ,@Ds_IdentificacaoContaContabilM800")
        sql.AppendLine("           ,@Ds_IdentificacaoContaContabilM810")
        sql.AppendLine("           ,@Ds_IdentificacaoContaContabilD101")
        sql.AppendLine("           ,@Ds_IdentificacaoContaContabilD105")
        sql.AppendLine("           ,@Ds_IdentificacaoContaContabilD100")
        sql.AppendLine("           ,@Ic_Sincronizado)")

        ' The returned text names every parameter but carries no values; binding them is left to
        ' the caller.
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Cd_PessoaUsuaria is the row key, so it stays out of SET and picks the row in WHERE. If no
    ''' row has that key, the statement changes nothing and raises no error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New StringBuilder

        ' Every non-key column is overwritten, Ic_Sincronizado included, so the caller binds all
        ' of them; a missing parameter makes SQL Server reject the statement instead of keeping
        ' the old value.
        sql.AppendLine("Update ParametroSpedPisCofins")
        sql.AppendLine("SET    Ds_IdentificacaoContaContabilA170 = @Ds_IdentificacaoContaContabilA170")
        sql.AppendLine("      ,Ds_IdentificacaoContaContabilC381 = @Ds_IdentificacaoContaContabilC381")
        sql.AppendLine("      ,Ds_IdentificacaoContaContabilC385 = @Ds_IdentificacaoContaContabilC385")
        sql.AppendLine("      ,Ds_IdentificacaoContaContabilC481 = @Ds_IdentificacaoContaContabilC481")
        sql.AppendLine("      ,Ds_IdentificacaoContaContabilC485 = @Ds_IdentificacaoContaContabilC485")
        sql.AppendLine("      ,Ds_IdentificacaoContaContabilC501 = @Ds_IdentificacaoContaContabilC501")
        sql.AppendLine("      ,Ds_IdentificacaoContaContabilC505 = @Ds_IdentificacaoContaContabilC505")
        sql.AppendLine("      ,Ds_IdentificacaoContaContabilD501 = @Ds_IdentificacaoContaContabilD501")
        sql.AppendLine("      ,Ds_IdentificacaoContaContabilD505 = @Ds_IdentificacaoContaContabilD505")
        sql.AppendLine("      ,Ds_IdentificacaoContaContabilF550 = @Ds_IdentificacaoContaContabilF550")
        sql.AppendLine("      ,Ds_IdentificacaoContaContabilM400 = @Ds_IdentificacaoContaContabilM400")
        sql.AppendLine("      ,Ds_IdentificacaoContaContabilM410 = @Ds_IdentificacaoContaContabilM410")
        sql.AppendLine("      ,Ds_IdentificacaoContaContabilM800 = @Ds_IdentificacaoContaContabilM800")
        sql.AppendLine("      ,Ds_IdentificacaoContaContabilM810 = @Ds_IdentificacaoContaContabilM810")
        sql.AppendLine("      ,Ds_IdentificacaoContaContabilD101 = @Ds_IdentificacaoContaContabilD101")
        sql.AppendLine("      ,Ds_IdentificacaoContaContabilD105 = @Ds_IdentificacaoContaContabilD105")
        sql.AppendLine("      ,Ds_IdentificacaoContaContabilD100 = @Ds_IdentificacaoContaContabilD100")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        ' The key parameter here matches the insert and delete texts, @Cd_PessoaUsuaria, not the
        ' select name.
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString
    End Function
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   ParametroSpedPisCofins")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString
    End Function

End Class
