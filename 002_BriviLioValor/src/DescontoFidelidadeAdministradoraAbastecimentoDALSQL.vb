''' <summary>
''' Builds the SQL text for DescontoFidelidadeAdministradoraAbastecimento. Update, delete and the
''' two-key lookups match rows by Cd_Abastecimento and Cd_PessoaUsuaria only.
''' </summary>
Class DescontoFidelidadeAdministradoraAbastecimentoDALSQL

    ''' <summary>
    ''' No statement is built, so callers always receive an empty string.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New System.Text.StringBuilder
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' A 0 in any argument leaves its condition out. With all three at 0, every joined row is
    ''' returned.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdAbastecimento As Integer = Nothing, Optional ByVal CdDescontoFidelidadeAdministradora As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing) As String
        ' Each filter is appended in the order fuelling, user, discount code, which is not the
        ' parameter order. For example, CdAbastecimento=0, CdDescontoFidelidadeAdministradora=3
        ' and CdPessoaUsuaria=5 yields WHERE ...Cd_PessoaUsuaria=@CdPessoaUsuaria And
        ' ...Cd_DescontoFidelidadeAdministradora=@CdDescontoFidelidadeAdministradora.
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       DescontoFidelidadeAdministradoraAbastecimento.Cd_Abastecimento,")
        SQL.AppendLine("       DescontoFidelidadeAdministradoraAbastecimento.Cd_DescontoFidelidadeAdministradora,")
        SQL.AppendLine("       DescontoFidelidadeAdministradoraAbastecimento.Cd_PessoaUsuaria,")
        SQL.AppendLine("       DescontoFidelidadeAdministradoraAbastecimento.Vl_DescontoPorUnidade,")
        ' Because of the join, the * here spans the columns of both tables. A change to the parent
        ' DescontoFidelidadeAdministradora row also changes this checksum.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   DescontoFidelidadeAdministradoraAbastecimento")
        ' The INNER JOIN drops any row whose discount has no matching
        ' DescontoFidelidadeAdministradora for the same Cd_PessoaUsuaria.
        SQL.AppendLine("       INNER JOIN DescontoFidelidadeAdministradora ON DescontoFidelidadeAdministradora.Cd_PessoaUsuaria = DescontoFidelidadeAdministradoraAbastecimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                                  AND DescontoFidelidadeAdministradora.Cd_DescontoFidelidadeAdministradora = DescontoFidelidadeAdministradoraAbastecimento.Cd_DescontoFidelidadeAdministradora")
        ' Where starts False, so the first condition that is present writes the WHERE keyword and
        ' each later one writes And instead. This keeps the text valid for any mix of present and
        ' absent filters.
        Dim Where As Boolean
        ' For an Integer, Nothing is 0, so this test is simply CdAbastecimento <> 0. A real code
        ' of 0 can never be used as a filter here.
        If CdAbastecimento <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' The placeholder names have no underscore (@CdAbastecimento), unlike the @Cd_ names
            ' that the INSERT, UPDATE and DELETE use. The command must carry parameters under
            ' these exact names, and only the conditions that were appended refer to them.
            SQL.AppendLine("DescontoFidelidadeAdministradoraAbastecimento.Cd_Abastecimento=@CdAbastecimento")
        End If
        ' This condition is written before the discount code condition, so it gets the WHERE
        ' keyword whenever CdAbastecimento was 0.
        If CdPessoaUsuaria <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("DescontoFidelidadeAdministradoraAbastecimento.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdDescontoFidelidadeAdministradora <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("DescontoFidelidadeAdministradoraAbastecimento.Cd_DescontoFidelidadeAdministradora=@CdDescontoFidelidadeAdministradora")
        End If
        ' When no filter was appended, the text ends after the join, with no WHERE at all.
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' The discount code is not filtered, so a fuelling with more than one discount returns several
    ''' rows.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdAbastecimento As Integer, ByRef CdPessoaUsuaria As Integer) As String
        ' Both arguments are only read, so taking them ByRef never changes the caller's variables.
        ' Passing 0 for either drops that condition, and 0 for both returns the whole joined
        ' table.
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       DescontoFidelidadeAdministradoraAbastecimento.Cd_Abastecimento,")
        SQL.AppendLine("       DescontoFidelidadeAdministradoraAbastecimento.Cd_DescontoFidelidadeAdministradora,")
        SQL.AppendLine("       DescontoFidelidadeAdministradoraAbastecimento.Cd_PessoaUsuaria,")
        SQL.AppendLine("       DescontoFidelidadeAdministradoraAbastecimento.Vl_DescontoPorUnidade,")
        ' The column list and join are the same as in _consultarSQLSelect, so rows from either
        ' method have the same shape and the same checksum.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   DescontoFidelidadeAdministradoraAbastecimento")
        SQL.AppendLine("       INNER JOIN DescontoFidelidadeAdministradora ON DescontoFidelidadeAdministradora.Cd_PessoaUsuaria = DescontoFidelidadeAdministradoraAbastecimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                                  AND DescontoFidelidadeAdministradora.Cd_DescontoFidelidadeAdministradora = DescontoFidelidadeAdministradoraAbastecimento.Cd_DescontoFidelidadeAdministradora")
        Dim Where As Boolean
        ' The same 0-means-absent rule as in _consultarSQLSelect applies. With only one of the two
        ' keys given, rows for every fuelling or for every user of that key can match.
        If CdAbastecimento <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("DescontoFidelidadeAdministradoraAbastecimento.Cd_Abastecimento=@CdAbastecimento")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("DescontoFidelidadeAdministradoraAbastecimento.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' There is no join here, so this finds rows that the joined SELECTs would drop. It also
    ''' returns no checksum.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdAbastecimento As Integer, ByRef CdPessoaUsuaria As Integer) As String
        ' As in _obterSQLSelect, a 0 key drops its condition, so passing 0 for both returns every
        ' row of the table.
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       DescontoFidelidadeAdministradoraAbastecimento.Cd_Abastecimento,")
        SQL.AppendLine("       DescontoFidelidadeAdministradoraAbastecimento.Cd_DescontoFidelidadeAdministradora,")
        SQL.AppendLine("       DescontoFidelidadeAdministradoraAbastecimento.Cd_PessoaUsuaria,")
        ' No comma follows this column because it is the last one in the list, with no checksum
        ' after it.
        SQL.AppendLine("       DescontoFidelidadeAdministradoraAbastecimento.Vl_DescontoPorUnidade")
        SQL.AppendLine("FROM   DescontoFidelidadeAdministradoraAbastecimento")
        Dim Where As Boolean
        If CdAbastecimento <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("DescontoFidelidadeAdministradoraAbastecimento.Cd_Abastecimento=@CdAbastecimento")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("DescontoFidelidadeAdministradoraAbastecimento.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' The join matches the one in the SELECTs, so this value equals their No_CheckSum for the same
    ''' row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdAbastecimento As Integer, ByRef CdPessoaUsuaria As Integer) As String
        ' Only the checksum is selected. If the fuelling and user have several discounts, one
        ' checksum comes back per row rather than a single value.
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   DescontoFidelidadeAdministradoraAbastecimento")
        SQL.AppendLine("       INNER JOIN DescontoFidelidadeAdministradora ON DescontoFidelidadeAdministradora.Cd_PessoaUsuaria = DescontoFidelidadeAdministradoraAbastecimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                                  AND DescontoFidelidadeAdministradora.Cd_DescontoFidelidadeAdministradora = DescontoFidelidadeAdministradoraAbastecimento.Cd_DescontoFidelidadeAdministradora")
        Dim Where As Boolean
        ' The same 0-means-absent filters apply here, with the same placeholder names, without
        ' underscores, as the SELECTs.
        If CdAbastecimento <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("DescontoFidelidadeAdministradoraAbastecimento.Cd_Abastecimento=@CdAbastecimento")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("DescontoFidelidadeAdministradoraAbastecimento.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return SQL.ToString
    End Function


    Friend Shared Function _consultarSQLInsert() As String
        ' No 0 skipping happens here: all four placeholders always appear, so each needs a value.
        ' No_CheckSum is a computed alias and not a stored column, so it is not inserted.
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("INSERT INTO DescontoFidelidadeAdministradoraAbastecimento")
        SQL.AppendLine("           (Cd_Abastecimento")
        SQL.AppendLine("           ,Cd_DescontoFidelidadeAdministradora")
        SQL.AppendLine("           ,Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Vl_DescontoPorUnidade)")
        SQL.AppendLine("VALUES")
        ' These placeholders use the underscored names (@Cd_Abastecimento), not the
        ' @CdAbastecimento names that the SELECT builders use.
        SQL.AppendLine("           (@Cd_Abastecimento")
        SQL.AppendLine("           ,@Cd_DescontoFidelidadeAdministradora")
        SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Vl_DescontoPorUnidade)")
        Return SQL.ToString
    End Function


    ''' <summary>
    ''' Every row for the fuelling and user is set to the same discount code and value, even when
    ''' there are several.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        ' Cd_Abastecimento and Cd_PessoaUsuaria are absent from SET, so this statement can change
        ' a row's discount but never move the row to another fuelling or user.
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("Update DescontoFidelidadeAdministradoraAbastecimento")
        SQL.AppendLine("SET    Cd_DescontoFidelidadeAdministradora = @Cd_DescontoFidelidadeAdministradora")
        SQL.AppendLine("      ,Vl_DescontoPorUnidade = @Vl_DescontoPorUnidade")
        ' There is no join and no checksum test here, so rows without a matching
        ' DescontoFidelidadeAdministradora, which the joined SELECTs leave out, are updated too.
        SQL.AppendLine("WHERE  Cd_Abastecimento = @Cd_Abastecimento")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Removes every discount recorded for the fuelling and user, whatever the discount code.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        ' Both placeholders are always written, so unlike the SELECT builders a 0 is not treated
        ' as absent; it matches only rows whose code really is 0.
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   DescontoFidelidadeAdministradoraAbastecimento")
        SQL.AppendLine("WHERE  Cd_Abastecimento = @Cd_Abastecimento")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return SQL.ToString
    End Function

End Class
