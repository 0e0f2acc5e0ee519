''' <summary>
''' SQL text for ImpostoFecombustiveis, keyed by Cd_ProdutoANP and Cd_UF together, holding a
''' state and a federal amount per product and state.
''' </summary>
Class ImpostoFecombustiveisDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New System.Text.StringBuilder

        Return sql.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdProdutoANP As Integer = 0, Optional ByVal CdUF As Integer = 0) As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ImpostoFecombustiveis.Cd_ProdutoANP,")
        sql.AppendLine("       ImpostoFecombustiveis.Cd_UF,")
        sql.AppendLine("       ImpostoFecombustiveis.Ic_Sincronizado,")
        sql.AppendLine("       ImpostoFecombustiveis.Vl_EstadualSeProdutoNacional,")
        sql.AppendLine("       ImpostoFecombustiveis.Vl_FederalSeProdutoNacional,")
        ' There are no joins here, so the checksum covers only this table's five columns.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ImpostoFecombustiveis")
        ' The flag records whether WHERE has already been written, so the first condition to
        ' appear gets WHERE and any later one gets And. With both keys nonzero the text reads
        ' WHERE, the product condition, And, then the state condition.
        Dim primeiroWhere As Boolean = False
        If CdProdutoANP <> 0 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImpostoFecombustiveis.Cd_ProdutoANP=@CdProdutoANP")
        End If
        ' The keys are checked in a fixed order, so when only CdUF is nonzero the state condition
        ' gets the WHERE and no And appears.
        If CdUF <> 0 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImpostoFecombustiveis.Cd_UF=@CdUF")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Builds the same text as _consultarSQLSelect. The ByRef arguments are only read.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdProdutoANP As Integer,
                                              ByRef CdUF As Integer) As String

        ' A row is pinned down only when both keys are nonzero. A zero in either one widens the
        ' result to every row sharing the other key, or to the whole table when both are zero.
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ImpostoFecombustiveis.Cd_ProdutoANP,")
        sql.AppendLine("       ImpostoFecombustiveis.Cd_UF,")
        sql.AppendLine("       ImpostoFecombustiveis.Ic_Sincronizado,")
        sql.AppendLine("       ImpostoFecombustiveis.Vl_EstadualSeProdutoNacional,")
        sql.AppendLine("       ImpostoFecombustiveis.Vl_FederalSeProdutoNacional,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ImpostoFecombustiveis")

        ' This flag does the same job as in _consultarSQLSelect and starts False on every call, so
        ' each call builds its WHERE clause from scratch.
        Dim primeiroWhere As Boolean = False

        If CdProdutoANP <> 0 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImpostoFecombustiveis.Cd_ProdutoANP=@CdProdutoANP")
        End If
        If CdUF <> 0 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImpostoFecombustiveis.Cd_UF=@CdUF")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Uses the same filters without the checksum column. Any row returned means the key
    ''' exists.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdProdutoANP As Integer,
                                               ByRef CdUF As Integer) As String

        ' The caller judges existence by whether rows come back. With CdUF = 0 the test is true if
        ' the product has a row in any state, and with both keys zero it is true whenever the
        ' table holds any row.
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ImpostoFecombustiveis.Cd_ProdutoANP,")
        sql.AppendLine("       ImpostoFecombustiveis.Cd_UF,")
        sql.AppendLine("       ImpostoFecombustiveis.Ic_Sincronizado,")
        sql.AppendLine("       ImpostoFecombustiveis.Vl_EstadualSeProdutoNacional,")
        sql.AppendLine("       ImpostoFecombustiveis.Vl_FederalSeProdutoNacional")
        sql.AppendLine("FROM   ImpostoFecombustiveis")

        ' The filter logic and parameter names match _obterSQLSelect, so one set of bound values
        ' serves both statements.
        Dim primeiroWhere As Boolean = False

        If CdProdutoANP <> 0 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImpostoFecombustiveis.Cd_ProdutoANP=@CdProdutoANP")
        End If
        If CdUF <> 0 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImpostoFecombustiveis.Cd_UF=@CdUF")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Uses the same table and filters as _obterSQLSelect, so the two checksums are directly
    ''' comparable. A differing value shows the row changed since it was read.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdProdutoANP As Integer,
                                                        ByRef CdUF As Integer) As String

        ' Only the checksum is selected, which keeps the round trip small. With a zero key it can
        ' return one checksum per matching row, so comparing against a single stored value is only
        ' meaningful when both keys are set.
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ImpostoFecombustiveis")

        Dim primeiroWhere As Boolean = False

        If CdProdutoANP <> 0 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImpostoFecombustiveis.Cd_ProdutoANP=@CdProdutoANP")
        End If
        If CdUF <> 0 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImpostoFecombustiveis.Cd_UF=@CdUF")
        End If

        Return sql.ToString
    End Function

    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("INSERT INTO ImpostoFecombustiveis")
        sql.AppendLine("           (Cd_ProdutoANP")
        sql.AppendLine("           ,Cd_UF")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,Vl_EstadualSeProdutoNacional")
        sql.AppendLine("           ,Vl_FederalSeProdutoNacional)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_ProdutoANP")
        sql.AppendLine("           ,@Cd_UF")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@Vl_EstadualSeProdutoNacional")
        sql.AppendLine("           ,@Vl_FederalSeProdutoNacional)")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Only the sync flag and the two amounts change. The key columns are matched, not set, so
    ''' moving a row to another product or state takes a delete and an insert.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        ' Both key parameters are always part of the WHERE clause, so the zero-means-all rule from
        ' the select builders does not apply here. A key pair with no row updates zero rows and
        ' raises no error.
        Dim sql As New System.Text.StringBuilder

        ' The SET list and the WHERE list together use every insert parameter name, so a caller
        ' can bind the same five parameters for either statement.
        sql.AppendLine("Update ImpostoFecombustiveis")
        sql.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,Vl_EstadualSeProdutoNacional = @Vl_EstadualSeProdutoNacional")
        sql.AppendLine("      ,Vl_FederalSeProdutoNacional = @Vl_FederalSeProdutoNacional")
        sql.AppendLine("WHERE  Cd_ProdutoANP = @Cd_ProdutoANP")
        sql.AppendLine("       And Cd_UF = @Cd_UF")

        Return sql.ToString
    End Function

    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New System.Text.StringBuilder

        ' Both @Cd_ProdutoANP and @Cd_UF must be bound. This statement has no zero-means-all
        ' rule.
        sql.AppendLine("DELETE ")
        ' A key pair that matches no row deletes nothing and raises no error, so the statement can
        ' be run again without changing the result.
        sql.AppendLine("FROM   ImpostoFecombustiveis")
        sql.AppendLine("WHERE  Cd_ProdutoANP = @Cd_ProdutoANP")
        sql.AppendLine("       And Cd_UF = @Cd_UF")

        Return sql.ToString
    End Function

End Class
