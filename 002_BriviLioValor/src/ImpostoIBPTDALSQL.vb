''' <summary>
''' Builds SQL text for the ImpostoIBPT table and for a few bookkeeping statements around it.
''' Nothing here opens a connection or executes anything, so callers run each string and bind its @
''' parameters. The select builders share one pattern: a fixed column list, then a WHERE that gains
''' one equality for each filter argument. Zero, or -1 for the type, means no filter. Reads carry a
''' BINARY_CHECKSUM per row that _obterNoCheckSumSQLSelect can recompute later with the same
''' filters, so a caller can tell whether a row changed. Insert, update and delete address one row
''' by the four-column key Cd_NCM, Cd_UF, No_Ex, No_Tipo, and a separate pair of statements stores
''' and checks the table's row count in CheckSumTabela.
''' </summary>
Class ImpostoIBPTDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New System.Text.StringBuilder

        ' The number is the counter's text followed by Parametro.No_BD's text, converted back to
        ' an integer. Counter 57 with No_BD 3 gives 573, and with No_BD 12 gives 5712. A
        ' concatenation past the integer range makes the outer Convert fail.
        sql.AppendLine("Select  Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        sql.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        sql.AppendLine("WHERE   Nm_Atributo = 'Cd_UF'")

        ' This runs in the same batch after the SELECT, so the value returned is built from the
        ' counter before the increment. The counter row read and raised is the one whose
        ' Nm_Atributo is 'Cd_UF'.
        sql.AppendLine("UPDATE SequenciadorGeral ")
        sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        sql.AppendLine("WHERE  Nm_Atributo = 'Cd_UF'")


        Return sql.ToString
    End Function

    ''' <summary>
    ''' Each argument left at its default adds no condition. NoTipo defaults to -1 so that 0 can
    ''' still be used as a filter value.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdNCM As Integer = 0, Optional ByVal CdUF As Integer = 0, Optional ByVal NoEx As Integer = 0, Optional ByVal NoTipo As Integer = -1) As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ImpostoIBPT.Cd_NCM,")
        sql.AppendLine("       ImpostoIBPT.Cd_UF,")
        sql.AppendLine("       ImpostoIBPT.Ic_Sincronizado,")
        sql.AppendLine("       ImpostoIBPT.No_Ex,")
        sql.AppendLine("       ImpostoIBPT.No_Tipo,")
        sql.AppendLine("       ImpostoIBPT.Tx_AliquotaEstadual,")
        sql.AppendLine("       ImpostoIBPT.Tx_AliquotaFederalSeProdutoImportado,")
        sql.AppendLine("       ImpostoIBPT.Tx_AliquotaFederalSeProdutoNacional,")
        sql.AppendLine("       ImpostoIBPT.Tx_AliquotaMunicipal,")
        ' The checksum is computed over the row's columns with the same expression and FROM as
        ' _obterNoCheckSumSQLSelect, so both give the same value for an unchanged row.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ImpostoIBPT")
        ' primeiroWhere turns True after the first condition, so the first one opens with WHERE
        ' and each later one with And. For example, CdNCM 0, CdUF 35, NoEx 0 and NoTipo 0 yield
        ' WHERE ImpostoIBPT.Cd_UF=@CdUF And ImpostoIBPT.No_Tipo=@NoTipo. All defaults yield no
        ' WHERE and every row.
        Dim primeiroWhere As Boolean = False
        If CdNCM <> 0 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            ' The filter parameters have no underscore (@CdNCM, @CdUF, @NoEx, @NoTipo), unlike
            ' those in the insert, update and delete statements, so callers must bind each
            ' statement by its own names.
            sql.AppendLine("ImpostoIBPT.Cd_NCM=@CdNCM")
        End If
        If CdUF <> 0 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImpostoIBPT.Cd_UF=@CdUF")
        End If
        If NoEx <> 0 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImpostoIBPT.No_Ex=@NoEx")
        End If
        ' The type filter is tested against -1 rather than 0, so a type of 0 is filtered like any
        ' other value.
        If NoTipo <> -1 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImpostoIBPT.No_Tipo=@NoTipo")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Builds the same text as _consultarSQLSelect, but all four arguments are required. They are
    ''' ByRef yet only read, so the caller's variables are left unchanged.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdNCM As Integer,
                                              ByRef CdUF As Integer,
                                              ByRef NoEx As Integer,
                                              ByRef NoTipo As Integer) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ImpostoIBPT.Cd_NCM,")
        sql.AppendLine("       ImpostoIBPT.Cd_UF,")
        sql.AppendLine("       ImpostoIBPT.Ic_Sincronizado,")
        sql.AppendLine("       ImpostoIBPT.No_Ex,")
        sql.AppendLine("       ImpostoIBPT.No_Tipo,")
        sql.AppendLine("       ImpostoIBPT.Tx_AliquotaEstadual,")
        sql.AppendLine("       ImpostoIBPT.Tx_AliquotaFederalSeProdutoImportado,")
        sql.AppendLine("       ImpostoIBPT.Tx_AliquotaFederalSeProdutoNacional,")
        sql.AppendLine("       ImpostoIBPT.Tx_AliquotaMunicipal,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ImpostoIBPT")

        Dim primeiroWhere As Boolean = False

        ' This is the same clause chain as in _consultarSQLSelect. A zero key part, or a -1 type,
        ' is left out and widens the match.
        If CdNCM <> 0 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImpostoIBPT.Cd_NCM=@CdNCM")
        End If
        If CdUF <> 0 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImpostoIBPT.Cd_UF=@CdUF")
        End If
        If NoEx <> 0 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImpostoIBPT.No_Ex=@NoEx")
        End If
        If NoTipo <> -1 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImpostoIBPT.No_Tipo=@NoTipo")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Uses the same filters without the checksum column, for a caller that only needs to know
    ''' whether a matching row exists.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdNCM As Integer,
                                               ByRef CdUF As Integer,
                                               ByRef NoEx As Integer,
                                               ByRef NoTipo As Integer) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ImpostoIBPT.Cd_NCM,")
        sql.AppendLine("       ImpostoIBPT.Cd_UF,")
        sql.AppendLine("       ImpostoIBPT.Ic_Sincronizado,")
        sql.AppendLine("       ImpostoIBPT.No_Ex,")
        sql.AppendLine("       ImpostoIBPT.No_Tipo,")
        sql.AppendLine("       ImpostoIBPT.Tx_AliquotaEstadual,")
        sql.AppendLine("       ImpostoIBPT.Tx_AliquotaFederalSeProdutoImportado,")
        sql.AppendLine("       ImpostoIBPT.Tx_AliquotaFederalSeProdutoNacional,")
        sql.AppendLine("       ImpostoIBPT.Tx_AliquotaMunicipal")
        sql.AppendLine("FROM   ImpostoIBPT")

        Dim primeiroWhere As Boolean = False

        If CdNCM <> 0 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImpostoIBPT.Cd_NCM=@CdNCM")
        End If
        If CdUF <> 0 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImpostoIBPT.Cd_UF=@CdUF")
        End If
        If NoEx <> 0 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImpostoIBPT.No_Ex=@NoEx")
        End If
        If NoTipo <> -1 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImpostoIBPT.No_Tipo=@NoTipo")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns only the checksum for the rows matched by the same filters. Compared with a
    ''' No_CheckSum read earlier, an unequal value shows that the row's columns now differ.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdNCM As Integer,
                                                        ByRef CdUF As Integer,
                                                        ByRef NoEx As Integer,
                                                        ByRef NoTipo As Integer) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ImpostoIBPT")

        Dim primeiroWhere As Boolean = False

        If CdNCM <> 0 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImpostoIBPT.Cd_NCM=@CdNCM")
        End If
        If CdUF <> 0 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImpostoIBPT.Cd_UF=@CdUF")
        End If
        If NoEx <> 0 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImpostoIBPT.No_Ex=@NoEx")
        End If
        If NoTipo <> -1 Then
            If Not primeiroWhere Then
                sql.AppendLine("WHERE    ")
                primeiroWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ImpostoIBPT.No_Tipo=@NoTipo")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Every column comes from a parameter, including the four key columns, so the caller supplies
    ''' the full key and all four rates.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("INSERT INTO ImpostoIBPT")
        sql.AppendLine("           (Cd_NCM")
        sql.AppendLine("           ,Cd_UF")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,No_Ex")
        sql.AppendLine("           ,No_Tipo")
        sql.AppendLine("           ,Tx_AliquotaEstadual")
        sql.AppendLine("           ,Tx_AliquotaFederalSeProdutoImportado")
        sql.AppendLine("           ,Tx_AliquotaFederalSeProdutoNacional")
        sql.AppendLine("           ,Tx_AliquotaMunicipal)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_NCM")
        sql.AppendLine("           ,@Cd_UF")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@No_Ex")
        sql.AppendLine("           ,@No_Tipo")
        sql.AppendLine("           ,@Tx_AliquotaEstadual")
        sql.AppendLine("           ,@Tx_AliquotaFederalSeProdutoImportado")
        sql.AppendLine("           ,@Tx_AliquotaFederalSeProdutoNacional")
        sql.AppendLine("           ,@Tx_AliquotaMunicipal)")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Only Ic_Sincronizado and the four rates are rewritten. The key columns appear only in the
    ''' WHERE, so a key cannot be changed here, and a key with no match updates zero rows.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("Update ImpostoIBPT")
        sql.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,Tx_AliquotaEstadual = @Tx_AliquotaEstadual")
        sql.AppendLine("      ,Tx_AliquotaFederalSeProdutoImportado = @Tx_AliquotaFederalSeProdutoImportado")
        sql.AppendLine("      ,Tx_AliquotaFederalSeProdutoNacional = @Tx_AliquotaFederalSeProdutoNacional")
        sql.AppendLine("      ,Tx_AliquotaMunicipal = @Tx_AliquotaMunicipal")
        sql.AppendLine("WHERE  Cd_NCM = @Cd_NCM")
        sql.AppendLine("       And Cd_UF = @Cd_UF")
        sql.AppendLine("       And No_Ex = @No_Ex")
        sql.AppendLine("       And No_Tipo = @No_Tipo")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' All four key parts are required, unlike in the select builders, so only rows matching the
    ''' exact key are removed.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   ImpostoIBPT")
        sql.AppendLine("WHERE  Cd_NCM = @Cd_NCM")
        sql.AppendLine("       And Cd_UF = @Cd_UF")
        sql.AppendLine("       And No_Ex = @No_Ex")
        sql.AppendLine("       And No_Tipo = @No_Tipo")

        Return sql.ToString
    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("Update ImpostoIBPT")
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Cd_NCM")
        sql.AppendLine("      ,Ic_Sincronizado")
        sql.AppendLine("      ,No_Ex")
        sql.AppendLine("      ,No_Tabela")
        sql.AppendLine("      ,Tx_AliquotaImportacao")
        sql.AppendLine("      ,Tx_AliquotaNacional")
        sql.AppendLine("WHERE  Cd_ImpostoIBPT = @Cd_ImpostoIBPT")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Stores the table's current row count as its checksum in the CheckSumTabela row named
    ''' 'ImpostoIBPT'. The validation statement below compares against this value.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ImpostoIBPT)")
        sql.AppendLine("WHERE  Nm_Tabela = 'ImpostoIBPT'")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns the current row count minus the stored value. For example, 120 rows against a stored
    ''' 118 gives 2, and 0 means the count matches the last store. If CheckSumTabela has no
    ''' 'ImpostoIBPT' row, the subquery is NULL and so is the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                             WHERE  Nm_Tabela = 'ImpostoIBPT') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   ImpostoIBPT")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' There is no WHERE clause, so every row of ImpostoIBPT is removed. The count stored in
    ''' CheckSumTabela is not touched, so validation then returns minus the stored count (118 gives
    ''' -118) until the store runs again.
    ''' </summary>
    Friend Shared Function _apagarTodosRegistroImpostoIBPTSQL() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   ImpostoIBPT")
        sql.AppendLine("")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Sets both federal rates to zero for the two listed Cd_NCM values. State and municipal rates,
    ''' and all other rows, keep their values.
    ''' </summary>
    Friend Shared Function _zerarTabelaIBPTDieselSQL() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("UPDATE ImpostoIBPT")
        sql.AppendLine("SET    Tx_AliquotaFederalSeProdutoImportado = 0,")
        sql.AppendLine("       Tx_AliquotaFederalSeProdutoNacional = 0")
        sql.AppendLine("WHERE  Cd_NCM  IN('27102000','27101921')")
        sql.AppendLine("")

        Return sql.ToString
    End Function

End Class
