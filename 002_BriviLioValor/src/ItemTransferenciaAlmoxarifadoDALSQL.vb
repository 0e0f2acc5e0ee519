''' <summary>
''' SQL text for warehouse-transfer lines. Each row is keyed by Cd_PessoaUsuaria,
''' Cd_TransferenciaAlmoxarifado and No_ItemTransferenciaAlmoxarifado.
''' </summary>
Friend Class ItemTransferenciaAlmoxarifadoDALSQL

    ''' <summary>
    ''' Next item number within one user's transfer. Existing items 1, 2 and 5 give 6, and no items
    ''' gives 1 through IsNull, because Max over no rows is NULL. Gaps are never reused except above
    ''' the current maximum.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador(ByVal CdPessoaUsuaria As Integer, ByVal CdTransferenciaAlmoxarifado As Integer) As String

        Dim _sql As New Text.StringBuilder

        ' Numbering restarts in each transfer of each user. If user 7 has transfer 10 with items 1
        ' and 2, and transfer 11 with none, this returns 3 for (7, 10) and 1 for (7, 11). The
        ' result is one row with one value, so callers can read it as a scalar.
        _sql.AppendLine("Select IsNull(Max(No_ItemTransferenciaAlmoxarifado) + 1,1)")
        _sql.AppendLine("From   ItemTransferenciaAlmoxarifado")
        ' These placeholders have no underscore, unlike the @Cd_PessoaUsuaria and
        ' @Cd_TransferenciaAlmoxarifado that _consultarSQLInsert expects. The caller binds this
        ' number under these names and then passes it again under the insert's names.
        _sql.AppendLine("Where  Cd_PessoaUsuaria =@CdPessoaUsuaria")
        _sql.AppendLine("       And Cd_TransferenciaAlmoxarifado =@CdTransferenciaAlmoxarifado")

        Return _sql.ToString()

    End Function

    ''' <summary>
    ''' Lists lines filtered by any combination of the three keys. An argument left at 0 (Integer
    ''' Nothing) adds no filter, so 0 itself cannot be searched for, and no arguments returns every
    ''' row. Filter parameters have no underscore, unlike insert, update and delete.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal CdTransferenciaAlmoxarifado As Integer = Nothing, Optional ByVal NoItemTransferenciaAlmoxarifado As Integer = Nothing) As String

        Dim _sql As New Text.StringBuilder

        ' Columns are listed by name in a fixed order, and Nm_Produto comes from the joined
        ' Produto row. Any column added here must also go into _obterSQLSelect and
        ' _existeSQLSelect so that the three stay consistent.
        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       ItemTransferenciaAlmoxarifado.Cd_KardexEntrada,")
        _sql.AppendLine("       ItemTransferenciaAlmoxarifado.Cd_KardexSaida,")
        _sql.AppendLine("       ItemTransferenciaAlmoxarifado.Cd_PessoaUsuaria,")
        _sql.AppendLine("       ItemTransferenciaAlmoxarifado.Cd_Produto,")
        _sql.AppendLine("       ItemTransferenciaAlmoxarifado.Cd_TransferenciaAlmoxarifado,")
        _sql.AppendLine("       ItemTransferenciaAlmoxarifado.Ic_Sincronizado,")
        _sql.AppendLine("       ItemTransferenciaAlmoxarifado.No_ItemTransferenciaAlmoxarifado,")
        _sql.AppendLine("       ItemTransferenciaAlmoxarifado.Qt_Unidade,")
        _sql.AppendLine("       Produto.Nm_Produto,")
        ' Covers every joined column, Produto's included, so a product change alters it.
        ' _obterNoCheckSumSQLSelect must keep the same FROM for the values to be comparable.
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   ItemTransferenciaAlmoxarifado")
        ' As an inner join, it hides lines whose Cd_Produto has no Produto row.
        _sql.AppendLine("       INNER JOIN Produto On Produto.Cd_Produto = ItemTransferenciaAlmoxarifado.Cd_Produto")

        ' Set once WHERE is written, so later filters are joined with And. Each new filter must
        ' check and set it the same way.
        Dim _flWhereUtilizada As Boolean

        ' Trace: with CdPessoaUsuaria = 3, CdTransferenciaAlmoxarifado = 0 and
        ' NoItemTransferenciaAlmoxarifado = 2, this writes WHERE, then the user filter, then And,
        ' then the item filter. The text then names only @CdPessoaUsuaria and
        ' @NoItemTransferenciaAlmoxarifado, so the caller must bind at least those.
        If (CdPessoaUsuaria <> Nothing) Then
            If (Not _flWhereUtilizada) Then
                ' AppendLine ends each piece with a line break, so WHERE, And and the conditions
                ' stay separate tokens without explicit spaces between them.
                _sql.AppendLine("WHERE    ")
                _flWhereUtilizada = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemTransferenciaAlmoxarifado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' The filters are always written in key order (user, transfer, item), whichever arguments
        ' are given. Only the first one written opens with WHERE.
        If (CdTransferenciaAlmoxarifado <> Nothing) Then
            If (Not _flWhereUtilizada) Then
                _sql.AppendLine("WHERE    ")
                _flWhereUtilizada = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemTransferenciaAlmoxarifado.Cd_TransferenciaAlmoxarifado=@CdTransferenciaAlmoxarifado")
        End If
        If (NoItemTransferenciaAlmoxarifado <> Nothing) Then
            If (Not _flWhereUtilizada) Then
                _sql.AppendLine("WHERE    ")
                _flWhereUtilizada = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemTransferenciaAlmoxarifado.No_ItemTransferenciaAlmoxarifado=@NoItemTransferenciaAlmoxarifado")
        End If

        ' The returned text still holds placeholders. Values are bound by the caller, never
        ' concatenated here.
        Return _sql.ToString()

    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect. The ByRef arguments are only read.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaAlmoxarifado As Integer, ByRef NoItemTransferenciaAlmoxarifado As Integer) As String

        ' This is a copy of the body of _consultarSQLSelect. A change to the column list, join or
        ' filters must be repeated in both, or the two will return different rows.
        Dim _sql As New Text.StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       ItemTransferenciaAlmoxarifado.Cd_KardexEntrada,")
        _sql.AppendLine("       ItemTransferenciaAlmoxarifado.Cd_KardexSaida,")
        _sql.AppendLine("       ItemTransferenciaAlmoxarifado.Cd_PessoaUsuaria,")
        _sql.AppendLine("       ItemTransferenciaAlmoxarifado.Cd_Produto,")
        _sql.AppendLine("       ItemTransferenciaAlmoxarifado.Cd_TransferenciaAlmoxarifado,")
        _sql.AppendLine("       ItemTransferenciaAlmoxarifado.Ic_Sincronizado,")
        _sql.AppendLine("       ItemTransferenciaAlmoxarifado.No_ItemTransferenciaAlmoxarifado,")
        _sql.AppendLine("       ItemTransferenciaAlmoxarifado.Qt_Unidade,")
        _sql.AppendLine("       Produto.Nm_Produto,")
        ' The checksum is computed per row over every column of both joined tables, not only the
        ' ones listed above.
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   ItemTransferenciaAlmoxarifado")
        _sql.AppendLine("       INNER JOIN Produto On Produto.Cd_Produto = ItemTransferenciaAlmoxarifado.Cd_Produto")

        Dim _flWhereUtilizada As Boolean

        ' The arguments are ByRef but only compared against zero. An argument of 0 therefore
        ' leaves its filter out, just as in _consultarSQLSelect.
        If (CdPessoaUsuaria <> Nothing) Then
            If (Not _flWhereUtilizada) Then
                _sql.AppendLine("WHERE    ")
                _flWhereUtilizada = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemTransferenciaAlmoxarifado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If (CdTransferenciaAlmoxarifado <> Nothing) Then
            If (Not _flWhereUtilizada) Then
                _sql.AppendLine("WHERE    ")
                _flWhereUtilizada = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemTransferenciaAlmoxarifado.Cd_TransferenciaAlmoxarifado=@CdTransferenciaAlmoxarifado")
        End If
        If (NoItemTransferenciaAlmoxarifado <> Nothing) Then
            If (Not _flWhereUtilizada) Then
                _sql.AppendLine("WHERE    ")
                _flWhereUtilizada = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemTransferenciaAlmoxarifado.No_ItemTransferenciaAlmoxarifado=@NoItemTransferenciaAlmoxarifado")
        End If

        Return _sql.ToString()

    End Function

    ''' <summary>
    ''' Has no Produto join and no checksum, so a line is found even when its product has no row.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaAlmoxarifado As Integer, ByRef NoItemTransferenciaAlmoxarifado As Integer) As String

        Dim _sql As New Text.StringBuilder

        ' Qt_Unidade is the last column, so it has no trailing comma. Adding a column after it
        ' means adding a comma to that line.
        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       ItemTransferenciaAlmoxarifado.Cd_KardexEntrada,")
        _sql.AppendLine("       ItemTransferenciaAlmoxarifado.Cd_KardexSaida,")
        _sql.AppendLine("       ItemTransferenciaAlmoxarifado.Cd_PessoaUsuaria,")
        _sql.AppendLine("       ItemTransferenciaAlmoxarifado.Cd_Produto,")
        _sql.AppendLine("       ItemTransferenciaAlmoxarifado.Cd_TransferenciaAlmoxarifado,")
        _sql.AppendLine("       ItemTransferenciaAlmoxarifado.Ic_Sincronizado,")
        _sql.AppendLine("       ItemTransferenciaAlmoxarifado.No_ItemTransferenciaAlmoxarifado,")
        _sql.AppendLine("       ItemTransferenciaAlmoxarifado.Qt_Unidade")
        _sql.AppendLine("FROM   ItemTransferenciaAlmoxarifado")

        ' The WHERE/And logic matches the other selects. Given the full key it returns one row or
        ' none, which is how a caller can test existence without depending on Produto.
        Dim _flWhereUtilizada As Boolean

        If (CdPessoaUsuaria <> Nothing) Then
            If (Not _flWhereUtilizada) Then
                _sql.AppendLine("WHERE    ")
                _flWhereUtilizada = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemTransferenciaAlmoxarifado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If (CdTransferenciaAlmoxarifado <> Nothing) Then
            If (Not _flWhereUtilizada) Then
                _sql.AppendLine("WHERE    ")
                _flWhereUtilizada = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemTransferenciaAlmoxarifado.Cd_TransferenciaAlmoxarifado=@CdTransferenciaAlmoxarifado")
        End If
        If (NoItemTransferenciaAlmoxarifado <> Nothing) Then
            If (Not _flWhereUtilizada) Then
                _sql.AppendLine("WHERE    ")
                _flWhereUtilizada = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemTransferenciaAlmoxarifado.No_ItemTransferenciaAlmoxarifado=@NoItemTransferenciaAlmoxarifado")
        End If

        Return _sql.ToString()

    End Function

    ''' <summary>
    ''' Returns only the checksum, with joins and filters matching _consultarSQLSelect.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaAlmoxarifado As Integer, ByRef NoItemTransferenciaAlmoxarifado As Integer) As String

        Dim _sql As New Text.StringBuilder

        _sql.AppendLine("SELECT ")
        ' One checksum row is returned per matching line. With all three keys given, at most one
        ' row comes back, and it can be compared against the No_CheckSum read earlier through
        ' _consultarSQLSelect.
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   ItemTransferenciaAlmoxarifado")
        ' Because of the inner join, a line whose product row is gone yields no checksum row, the
        ' same way _consultarSQLSelect would not return it.
        _sql.AppendLine("       INNER JOIN Produto On Produto.Cd_Produto = ItemTransferenciaAlmoxarifado.Cd_Produto")

        Dim _flWhereUtilizada As Boolean

        ' These filters must stay identical to those of _consultarSQLSelect. A different filter
        ' set would pair checksums with different rows.
        If (CdPessoaUsuaria <> Nothing) Then
            If (Not _flWhereUtilizada) Then
                _sql.AppendLine("WHERE    ")
                _flWhereUtilizada = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemTransferenciaAlmoxarifado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If (CdTransferenciaAlmoxarifado <> Nothing) Then
            If (Not _flWhereUtilizada) Then
                _sql.AppendLine("WHERE    ")
                _flWhereUtilizada = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemTransferenciaAlmoxarifado.Cd_TransferenciaAlmoxarifado=@CdTransferenciaAlmoxarifado")
        End If
        If (NoItemTransferenciaAlmoxarifado <> Nothing) Then
            If (Not _flWhereUtilizada) Then
                _sql.AppendLine("WHERE    ")
                _flWhereUtilizada = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemTransferenciaAlmoxarifado.No_ItemTransferenciaAlmoxarifado=@NoItemTransferenciaAlmoxarifado")
        End If

        Return _sql.ToString()

    End Function


    ''' <summary>
    ''' No_ItemTransferenciaAlmoxarifado is not generated here. _consultarSQLSelectIdentificador
    ''' returns the next one for the same user and transfer.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim _sql As New Text.StringBuilder

        ' The column list and the VALUES list are in the same order, and each placeholder repeats
        ' its column name with the underscore. A new column must be added at the same position in
        ' both lists.
        _sql.AppendLine("INSERT INTO ItemTransferenciaAlmoxarifado")
        _sql.AppendLine("           (Cd_KardexEntrada")
        _sql.AppendLine("           ,Cd_KardexSaida")
        _sql.AppendLine("           ,Cd_PessoaUsuaria")
        _sql.AppendLine("           ,Cd_Produto")
        _sql.AppendLine("           ,Cd_TransferenciaAlmoxarifado")
        _sql.AppendLine("           ,Ic_Sincronizado")
        ' The caller supplies this value, normally the result of _consultarSQLSelectIdentificador.
        ' If the same number is reused for the same user and transfer, both rows share the key
        ' used by update and delete.
        _sql.AppendLine("           ,No_ItemTransferenciaAlmoxarifado")
        _sql.AppendLine("           ,Qt_Unidade)")
        _sql.AppendLine("VALUES")
        _sql.AppendLine("           (@Cd_KardexEntrada")
        _sql.AppendLine("           ,@Cd_KardexSaida")
        _sql.AppendLine("           ,@Cd_PessoaUsuaria")
        ' Cd_Produto should name an existing Produto row. Otherwise the line is still inserted but
        ' is missing from _consultarSQLSelect and _obterSQLSelect because of their inner join.
        _sql.AppendLine("           ,@Cd_Produto")
        _sql.AppendLine("           ,@Cd_TransferenciaAlmoxarifado")
        _sql.AppendLine("           ,@Ic_Sincronizado")
        _sql.AppendLine("           ,@No_ItemTransferenciaAlmoxarifado")
        _sql.AppendLine("           ,@Qt_Unidade)")

        Return _sql.ToString()

    End Function

    ''' <summary>
    ''' The three-part key is matched and left out of SET, so one line changes. Moving a line to
    ''' another transfer or number needs a delete and insert.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim _sql As New Text.StringBuilder

        ' All five SET columns are overwritten. To change only Qt_Unidade, the caller must still
        ' pass the current values of Cd_KardexEntrada, Cd_KardexSaida, Cd_Produto and
        ' Ic_Sincronizado.
        _sql.AppendLine("Update ItemTransferenciaAlmoxarifado")
        _sql.AppendLine("SET    Cd_KardexEntrada = @Cd_KardexEntrada")
        _sql.AppendLine("      ,Cd_KardexSaida = @Cd_KardexSaida")
        _sql.AppendLine("      ,Cd_Produto = @Cd_Produto")
        _sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        _sql.AppendLine("      ,Qt_Unidade = @Qt_Unidade")
        ' If no row has this key, the statement changes zero rows. The only sign of this is the
        ' affected-row count the caller receives.
        _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And Cd_TransferenciaAlmoxarifado = @Cd_TransferenciaAlmoxarifado")
        _sql.AppendLine("       And No_ItemTransferenciaAlmoxarifado = @No_ItemTransferenciaAlmoxarifado")

        Return _sql.ToString()

    End Function

    ''' <summary>
    ''' Deletes at most one line, identified by the full three-part key, and leaves a gap in the
    ''' numbering. With items 1, 2 and 3, deleting 3 makes the next number 3 again, while deleting 2
    ''' keeps the next number at 4.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim _sql As New Text.StringBuilder

        _sql.AppendLine("DELETE ")
        _sql.AppendLine("FROM   ItemTransferenciaAlmoxarifado")
        ' The placeholders use the same underscore names as insert and update, so the same
        ' parameter set built for those can be reused here.
        _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And Cd_TransferenciaAlmoxarifado = @Cd_TransferenciaAlmoxarifado")
        _sql.AppendLine("       And No_ItemTransferenciaAlmoxarifado = @No_ItemTransferenciaAlmoxarifado")

        Return _sql.ToString()

    End Function

End Class
