' Builds the SQL text used to read, insert, update and delete rows of LayOutNotaFiscalSaida, which
' is keyed by Cd_PessoaUsuaria, and to maintain two integrity values for that table. Each method
' only assembles a string and returns it, so the caller must bind the named parameters and run the
' statement. The select builders return a BINARY_CHECKSUM(*) column that can later be compared
' with the output of _obterNoCheckSumSQLSelect to see whether a row changed since it was read. Two
' pairs of update/validate statements must be kept in step: one stores a per-row checksum in
' No_CheckSumPAF and the other stores the table's row count in CheckSumTabela, and each validate
' query returns zero only while its stored value still matches.
Imports System.Text

Friend Class LayOutNotaFiscalSaidaDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim cSQL As New StringBuilder

        Return cSQL.ToString
    End Function

    ''' <summary>
    ''' In VB an Integer declared Optional with a default of Nothing defaults to 0, so calling this
    ''' with no argument, or with 0, leaves out the WHERE clause and returns every row.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Integer = Nothing) As String

        Dim cSQL As New StringBuilder

        cSQL.AppendLine("SELECT ")
        cSQL.AppendLine("       LayOutNotaFiscalSaida.Cd_PessoaUsuaria,")
        cSQL.AppendLine("       LayOutNotaFiscalSaida.Ic_Sincronizado,")
        cSQL.AppendLine("       LayOutNotaFiscalSaida.No_LocalNFCanhoto,")
        cSQL.AppendLine("       LayOutNotaFiscalSaida.Qt_ComprimentoPapel,")
        cSQL.AppendLine("       LayOutNotaFiscalSaida.Qt_DistanciaDoTopoLinhaObservacao,")
        cSQL.AppendLine("       LayOutNotaFiscalSaida.Qt_DistanciaDoTopoPrimeiroItem,")
        cSQL.AppendLine("       LayOutNotaFiscalSaida.Qt_DistanciaDoTopoUltimoItem,")
        cSQL.AppendLine("       LayOutNotaFiscalSaida.Qt_LarguraPapel,")
        ' BINARY_CHECKSUM(*) is computed over every column of the row in the FROM clause and
        ' returned as No_CheckSum. _obterNoCheckSumSQLSelect computes the same expression over the
        ' same FROM clause, so the two values can be compared to detect a change made after the
        ' read.
        cSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        cSQL.AppendLine("FROM   LayOutNotaFiscalSaida")

        ' lPrimeiro starts False, so the single filter always opens with WHERE. For example,
        ' CdPessoaUsuaria = 12 appends "WHERE" and then
        ' "LayOutNotaFiscalSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria".
        Dim lPrimeiro As Boolean
        If CdPessoaUsuaria <> 0 Then
            If lPrimeiro = False Then
                cSQL.AppendLine("WHERE    ")
                lPrimeiro = True
            Else
                cSQL.AppendLine("         And ")
            End If
            ' The filter parameter is named @CdPessoaUsuaria, with no underscore, while the
            ' insert, update and delete statements use @Cd_PessoaUsuaria. The caller must bind the
            ' name that matches the statement it runs.
            cSQL.AppendLine("LayOutNotaFiscalSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return cSQL.ToString
    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect. The ByRef argument is only read, to decide
    ''' whether the key filter is added, so a value of 0 still returns all rows.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer) As String

        Dim cSQL As New StringBuilder

        cSQL.AppendLine("SELECT ")
        cSQL.AppendLine("       LayOutNotaFiscalSaida.Cd_PessoaUsuaria,")
        cSQL.AppendLine("       LayOutNotaFiscalSaida.Ic_Sincronizado,")
        cSQL.AppendLine("       LayOutNotaFiscalSaida.No_LocalNFCanhoto,")
        cSQL.AppendLine("       LayOutNotaFiscalSaida.Qt_ComprimentoPapel,")
        cSQL.AppendLine("       LayOutNotaFiscalSaida.Qt_DistanciaDoTopoLinhaObservacao,")
        cSQL.AppendLine("       LayOutNotaFiscalSaida.Qt_DistanciaDoTopoPrimeiroItem,")
        cSQL.AppendLine("       LayOutNotaFiscalSaida.Qt_DistanciaDoTopoUltimoItem,")
        cSQL.AppendLine("       LayOutNotaFiscalSaida.Qt_LarguraPapel,")
        cSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        cSQL.AppendLine("FROM   LayOutNotaFiscalSaida")
        Dim lPrimeiro As Boolean
        If CdPessoaUsuaria <> 0 Then
            If lPrimeiro = False Then
                cSQL.AppendLine("WHERE    ")
                lPrimeiro = True
            Else
                cSQL.AppendLine("         And ")
            End If
            cSQL.AppendLine("LayOutNotaFiscalSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return cSQL.ToString
    End Function

    ''' <summary>
    ''' Same columns as the other selects but without the checksum column, so it only tells whether
    ''' a row for the key is present. As in the other selects, a key of 0 adds no filter.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer) As String

        Dim cSQL As New StringBuilder

        cSQL.AppendLine("SELECT ")
        cSQL.AppendLine("       LayOutNotaFiscalSaida.Cd_PessoaUsuaria,")
        cSQL.AppendLine("       LayOutNotaFiscalSaida.Ic_Sincronizado,")
        cSQL.AppendLine("       LayOutNotaFiscalSaida.No_LocalNFCanhoto,")
        cSQL.AppendLine("       LayOutNotaFiscalSaida.Qt_ComprimentoPapel,")
        cSQL.AppendLine("       LayOutNotaFiscalSaida.Qt_DistanciaDoTopoLinhaObservacao,")
        cSQL.AppendLine("       LayOutNotaFiscalSaida.Qt_DistanciaDoTopoPrimeiroItem,")
        cSQL.AppendLine("       LayOutNotaFiscalSaida.Qt_DistanciaDoTopoUltimoItem,")
        cSQL.AppendLine("       LayOutNotaFiscalSaida.Qt_LarguraPapel")
        cSQL.AppendLine("FROM   LayOutNotaFiscalSaida")
        Dim lPrimeiro As Boolean
        If CdPessoaUsuaria <> 0 Then
            If lPrimeiro = False Then
                cSQL.AppendLine("WHERE    ")
                lPrimeiro = True
            Else
                cSQL.AppendLine("         And ")
            End If
            cSQL.AppendLine("LayOutNotaFiscalSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return cSQL.ToString
    End Function

    ''' <summary>
    ''' Returns only the row checksum, using the same expression and FROM clause as the full
    ''' selects. The result can therefore be compared directly with the No_CheckSum value read
    ''' earlier for the same key.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer) As String

        Dim cSQL As New StringBuilder

        cSQL.AppendLine("SELECT ")
        cSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        cSQL.AppendLine("FROM   LayOutNotaFiscalSaida")
        Dim lPrimeiro As Boolean
        If CdPessoaUsuaria <> 0 Then
            If lPrimeiro = False Then
                cSQL.AppendLine("WHERE    ")
                lPrimeiro = True
            Else
                cSQL.AppendLine("         And ")
            End If
            cSQL.AppendLine("LayOutNotaFiscalSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return cSQL.ToString
    End Function

    ''' <summary>
    ''' Every column, including the key, comes from a parameter. No_CheckSumPAF is not set here, so
    ''' _selectUpDateCheckSumDeRegistroPAFSQL has to run for the new row before its record
    ''' validation can return 0.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim cSQL As New StringBuilder

        cSQL.AppendLine("INSERT INTO LayOutNotaFiscalSaida")
        cSQL.AppendLine("           (Cd_PessoaUsuaria")
        cSQL.AppendLine("           ,Ic_Sincronizado")
        cSQL.AppendLine("           ,No_LocalNFCanhoto")
        cSQL.AppendLine("           ,Qt_ComprimentoPapel")
        cSQL.AppendLine("           ,Qt_DistanciaDoTopoLinhaObservacao")
        cSQL.AppendLine("           ,Qt_DistanciaDoTopoPrimeiroItem")
        cSQL.AppendLine("           ,Qt_DistanciaDoTopoUltimoItem")
        cSQL.AppendLine("           ,Qt_LarguraPapel)")
        cSQL.AppendLine("VALUES")
        cSQL.AppendLine("           (@Cd_PessoaUsuaria")
        cSQL.AppendLine("           ,@Ic_Sincronizado")
        cSQL.AppendLine("           ,@No_LocalNFCanhoto")
        cSQL.AppendLine("           ,@Qt_ComprimentoPapel")
        cSQL.AppendLine("           ,@Qt_DistanciaDoTopoLinhaObservacao")
        cSQL.AppendLine("           ,@Qt_DistanciaDoTopoPrimeiroItem")
        cSQL.AppendLine("           ,@Qt_DistanciaDoTopoUltimoItem")
        cSQL.AppendLine("           ,@Qt_LarguraPapel)")

        Return cSQL.ToString
    End Function

    ''' <summary>
    ''' The key appears only in the WHERE clause, so this statement cannot change Cd_PessoaUsuaria.
    ''' If no row has that key, nothing is updated.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim cSQL As New StringBuilder

        cSQL.AppendLine("Update LayOutNotaFiscalSaida")
        cSQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        cSQL.AppendLine("      ,No_LocalNFCanhoto = @No_LocalNFCanhoto")
        cSQL.AppendLine("      ,Qt_ComprimentoPapel = @Qt_ComprimentoPapel")
        cSQL.AppendLine("      ,Qt_DistanciaDoTopoLinhaObservacao = @Qt_DistanciaDoTopoLinhaObservacao")
        cSQL.AppendLine("      ,Qt_DistanciaDoTopoPrimeiroItem = @Qt_DistanciaDoTopoPrimeiroItem")
        cSQL.AppendLine("      ,Qt_DistanciaDoTopoUltimoItem = @Qt_DistanciaDoTopoUltimoItem")
        cSQL.AppendLine("      ,Qt_LarguraPapel = @Qt_LarguraPapel")
        cSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return cSQL.ToString
    End Function

    Friend Shared Function _consultarSQLDelete() As String

        Dim cSQL As New StringBuilder

        cSQL.AppendLine("DELETE ")
        cSQL.AppendLine("FROM   LayOutNotaFiscalSaida")
        cSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return cSQL.ToString
    End Function

    ''' <summary>
    ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM of a constant literal followed by the seven
    ''' non-key columns. BINARY_CHECKSUM depends on the order of its arguments, so this list must
    ''' stay identical to the one in _selectValidarCheckSumDeRegistroPAFSQL.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim cSQL As New StringBuilder

        cSQL.AppendLine("Update LayOutNotaFiscalSaida")
        cSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        cSQL.AppendLine("      ,No_LocalNFCanhoto")
        cSQL.AppendLine("      ,Qt_ComprimentoPapel")
        cSQL.AppendLine("      ,Qt_DistanciaDoTopoLinhaObservacao")
        cSQL.AppendLine("      ,Qt_DistanciaDoTopoPrimeiroItem")
        cSQL.AppendLine("      ,Qt_DistanciaDoTopoUltimoItem")
        cSQL.AppendLine("      ,Qt_LarguraPapel)")
        cSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return cSQL.ToString
    End Function

    ''' <summary>
    ''' Despite its name, this stores the table's current row count, not a hash, in the
    ''' CheckSumTabela row named after this table. For example, if the table holds 3 rows,
    ''' No_CheckSum becomes 3. It needs to run again after each insert or delete to keep the stored
    ''' count current.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim cSQL As New StringBuilder

        cSQL.AppendLine("UPDATE CheckSumTabela")
        cSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM LayOutNotaFiscalSaida)")
        cSQL.AppendLine("WHERE  Nm_Tabela = 'LayOutNotaFiscalSaida'")

        Return cSQL.ToString
    End Function

    ''' <summary>
    ''' Returns the live row count minus the count stored by _selectUpDateCheckSumDeTabelaPAFSQL.
    ''' For example, 4 rows against a stored 3 gives 1, and 0 means the counts agree. If
    ''' CheckSumTabela has no row for this table, the subquery yields NULL and so does the
    ''' difference.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim cSQL As New StringBuilder

        cSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        cSQL.AppendLine("                             FROM   CheckSumTabela")
        cSQL.AppendLine("                            WHERE  Nm_Tabela = 'LayOutNotaFiscalSaida') As Qt_DiferencaCheckSum")
        cSQL.AppendLine("FROM   LayOutNotaFiscalSaida")

        Return cSQL.ToString
    End Function

    ''' <summary>
    ''' Subtracts the checksum recomputed now from the one stored in No_ChecksumPAF. The result is 0
    ''' while none of the seven columns has changed since the last checksum update, and the query
    ''' returns no row when the key does not exist.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim cSQL As New StringBuilder

        cSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        cSQL.AppendLine("      ,No_LocalNFCanhoto")
        cSQL.AppendLine("      ,Qt_ComprimentoPapel")
        cSQL.AppendLine("      ,Qt_DistanciaDoTopoLinhaObservacao")
        cSQL.AppendLine("      ,Qt_DistanciaDoTopoPrimeiroItem")
        cSQL.AppendLine("      ,Qt_DistanciaDoTopoUltimoItem")
        cSQL.AppendLine("      ,Qt_LarguraPapel)")
        cSQL.AppendLine("FROM   LayOutNotaFiscalSaida")
        cSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return cSQL.ToString
    End Function

End Class
