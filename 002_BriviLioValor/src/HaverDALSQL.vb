' Builds the SQL text for the Haver table: identifier generation, filtered selects, insert,
' update, delete, and the PAF checksum statements. Every method is Shared, touches no connection
' and returns a string, so the caller binds the values under the exact @names used in the text.
' The filter builders share one pattern: a local Boolean records whether WHERE has been written,
' so the first active filter opens the clause and later ones are joined with And. The checksum
' writers and checksum validators must list the same columns in the same order, or the comparisons
' never match.
Imports System.Text

Friend Class HaverDALSQL


    ''' <summary>
    ''' Consulta ao Identificador
    ''' </summary>
    ''' 
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        ' Returns a two-statement batch in which the SELECT runs before the UPDATE, so the caller
        ' gets the value from before the increment. The identifier is the text of No_Sequencial
        ' followed by the text of No_BD, converted back to an integer: No_Sequencial 15 and No_BD
        ' 3 give '153', which becomes 153.
        Dim SQL As New StringBuilder
        SQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        SQL.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_Haver'")
        'Caso já tenha usado o Identificador, Incrementa o seguenciador
        SQL.AppendLine("UPDATE SequenciadorGeral ")
        SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_Haver'")
        Return SQL.ToString
    End Function
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdHaver As Integer = Nothing _
                                               , Optional ByVal CdPessoaUsuaria As Integer = Nothing _
                                               , Optional ByVal VlHaver As Decimal = Nothing _
                                               , Optional ByVal DtInicial As DateTime = Nothing _
                                               , Optional ByVal DtFinal As DateTime = Nothing _
                                               , Optional ByVal IcHaverLiquidado As Integer = -1 _
                                               , Optional ByVal NoRecebimentoEmitido As Integer = Nothing _
                                               , Optional ByVal NoRecebimentoRecebido As Integer = Nothing _
                                               ) As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Haver.Cd_Haver,")
        SQL.AppendLine("       Haver.Cd_PessoaUsuaria,")
        SQL.AppendLine("       Haver.Ds_Haver,")
        SQL.AppendLine("       Haver.Dt_Haver,")
        SQL.AppendLine("       Haver.Ic_HaverLiquidado,")
        SQL.AppendLine("       Haver.Ic_Sincronizado,")
        SQL.AppendLine("       Haver.No_RecebimentoEmitido,")
        SQL.AppendLine("       Haver.No_RecebimentoRecebido,")
        SQL.AppendLine("       Haver.Vl_Haver,")
        ' BINARY_CHECKSUM(*) covers every column of the row and is returned as No_CheckSum
        ' alongside the data.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Haver")

        ' Starts as False, so the first filter that is present writes WHERE. When every filter is
        ' at its default, no WHERE is added and the query returns the whole table.
        Dim bPrimeiroRegistro As Boolean

        If CdHaver <> 0 Then
            If Not bPrimeiroRegistro Then
                SQL.AppendLine("WHERE    ")
                bPrimeiroRegistro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Haver.Cd_Haver=@CdHaver")
        End If


        If CdPessoaUsuaria <> 0 Then
            If Not bPrimeiroRegistro Then
                SQL.AppendLine("WHERE    ")
                bPrimeiroRegistro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Haver.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If VlHaver <> 0 Then
            If Not bPrimeiroRegistro Then
                SQL.AppendLine("WHERE    ")
                bPrimeiroRegistro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Haver.Vl_Haver=@VlHaver")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not bPrimeiroRegistro Then
                SQL.AppendLine("WHERE    ")
                bPrimeiroRegistro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Haver.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' The filter is triggered only by DtInicial, since a DateTime left as Nothing is
        ' DateTime.MinValue. The text still references @DtFinal, so the caller must bind both
        ' dates. Between includes both ends.
        If DtInicial <> Nothing Then
            If Not bPrimeiroRegistro Then
                SQL.AppendLine("WHERE    ")
                bPrimeiroRegistro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Haver.Dt_Haver Between @DtInicial And @DtFinal")
        End If

        ' -1 is the "not filtered" marker; both 0 and 1 produce a condition.
        If IcHaverLiquidado <> -1 Then
            If Not bPrimeiroRegistro Then
                SQL.AppendLine("WHERE    ")
                bPrimeiroRegistro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Haver.Ic_HaverLiquidado = @IcHaverLiquidado")
        End If


        If NoRecebimentoEmitido <> 0 Then
            If Not bPrimeiroRegistro Then
                SQL.AppendLine("WHERE    ")
                bPrimeiroRegistro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Haver.No_RecebimentoEmitido = @NoRecebimentoEmitido")
        End If


        If NoRecebimentoRecebido <> 0 Then
            If Not bPrimeiroRegistro Then
                SQL.AppendLine("WHERE    ")
                bPrimeiroRegistro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Haver.No_RecebimentoRecebido = @NoRecebimentoRecebido")
        End If

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Obter SQL Select
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdHaver As Integer _
                                         , ByRef CdPessoaUsuaria As Integer _
                                         ) As String
        ' Same columns and No_CheckSum as _consultarSQLSelect, but it filters only on the two
        ' keys. The ByRef arguments are only read. Passing 0 for both returns every row.
        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Haver.Cd_Haver,")
        SQL.AppendLine("       Haver.Cd_PessoaUsuaria,")
        SQL.AppendLine("       Haver.Ds_Haver,")
        SQL.AppendLine("       Haver.Dt_Haver,")
        SQL.AppendLine("       Haver.Ic_HaverLiquidado,")
        SQL.AppendLine("       Haver.Ic_Sincronizado,")
        SQL.AppendLine("       Haver.No_RecebimentoEmitido,")
        SQL.AppendLine("       Haver.No_RecebimentoRecebido,")
        SQL.AppendLine("       Haver.Vl_Haver,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Haver")

        Dim bPrimeiroRegistro As Boolean


        If CdHaver <> 0 Then
            If Not bPrimeiroRegistro Then
                SQL.AppendLine("WHERE    ")
                bPrimeiroRegistro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Haver.Cd_Haver=@CdHaver")
        End If


        If CdPessoaUsuaria <> 0 Then
            If Not bPrimeiroRegistro Then
                SQL.AppendLine("WHERE    ")
                bPrimeiroRegistro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Haver.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Existe SQL Select
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdHaver As Integer _
                                         , ByRef CdPessoaUsuaria As Integer _
                                         ) As String

        ' Lists Cd_PessoaUsuaria before Cd_Haver and has no No_CheckSum column. Any caller that
        ' reads by column position must follow this order.
        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Haver.Cd_PessoaUsuaria,")
        SQL.AppendLine("       Haver.Cd_Haver,")
        SQL.AppendLine("       Haver.Ds_Haver,")
        SQL.AppendLine("       Haver.Dt_Haver,")
        SQL.AppendLine("       Haver.Ic_HaverLiquidado,")
        SQL.AppendLine("       Haver.Ic_Sincronizado,")
        SQL.AppendLine("       Haver.No_RecebimentoEmitido,")
        SQL.AppendLine("       Haver.No_RecebimentoRecebido,")
        SQL.AppendLine("       Haver.Vl_Haver")
        SQL.AppendLine("FROM   Haver")

        Dim bPrimeiroRegistro As Boolean


        If CdHaver <> 0 Then
            If Not bPrimeiroRegistro Then
                SQL.AppendLine("WHERE    ")
                bPrimeiroRegistro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Haver.Cd_Haver=@CdHaver")
        End If


        If CdPessoaUsuaria <> 0 Then
            If Not bPrimeiroRegistro Then
                SQL.AppendLine("WHERE    ")
                bPrimeiroRegistro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Haver.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Obter SQL Check Sum Select
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdHaver As Integer _
                                         , ByRef CdPessoaUsuaria As Integer _
                                         ) As String
        ' Returns only BINARY_CHECKSUM(*), computed the same way as No_CheckSum in the full
        ' selects. A value read earlier can therefore be compared with the current one under the
        ' same key filters.
        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Haver")

        Dim bPrimeiroRegistro As Boolean


        If CdHaver <> 0 Then
            If Not bPrimeiroRegistro Then
                SQL.AppendLine("WHERE    ")
                bPrimeiroRegistro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Haver.Cd_Haver=@CdHaver")
        End If


        If CdPessoaUsuaria <> 0 Then
            If Not bPrimeiroRegistro Then
                SQL.AppendLine("WHERE    ")
                bPrimeiroRegistro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Haver.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Consulta ao Banco de Dados SQL Insert
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        ' Cd_Haver is not generated here, so the caller supplies it. No_CheckSumPAF is not set by
        ' this insert; _selectUpDateCheckSumDeRegistroPAFSQL writes it for the row.
        Dim SQL As New StringBuilder
        SQL.AppendLine("INSERT INTO Haver")
        SQL.AppendLine("           (Cd_Haver")
        SQL.AppendLine("           ,Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Ds_Haver")
        SQL.AppendLine("           ,Dt_Haver")
        SQL.AppendLine("           ,Ic_HaverLiquidado")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,No_RecebimentoEmitido")
        SQL.AppendLine("           ,No_RecebimentoRecebido")
        SQL.AppendLine("           ,Vl_Haver)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_Haver")
        SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Ds_Haver")
        SQL.AppendLine("           ,@Dt_Haver")
        SQL.AppendLine("           ,@Ic_HaverLiquidado")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@No_RecebimentoEmitido")
        SQL.AppendLine("           ,@No_RecebimentoRecebido")
        SQL.AppendLine("           ,@Vl_Haver)")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Consulta ao Banco de Dados SQL Update
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        ' The two keys appear only in WHERE and are never changed. A row is updated only when both
        ' Cd_Haver and Cd_PessoaUsuaria match, otherwise zero rows are affected.
        Dim SQL As New StringBuilder
        SQL.AppendLine("Update Haver")
        SQL.AppendLine("SET    Ds_Haver = @Ds_Haver")
        SQL.AppendLine("      ,Dt_Haver = @Dt_Haver")
        SQL.AppendLine("      ,Ic_HaverLiquidado = @Ic_HaverLiquidado")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,No_RecebimentoEmitido = @No_RecebimentoEmitido")
        SQL.AppendLine("      ,No_RecebimentoRecebido = @No_RecebimentoRecebido")
        SQL.AppendLine("      ,Vl_Haver = @Vl_Haver")
        SQL.AppendLine("WHERE  Cd_Haver = @Cd_Haver")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Consulta ao Banco de Dados SQL Delete
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        ' Deletes only on a match of both keys. A mismatch on either key removes nothing.
        Dim SQL As New StringBuilder
        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   Haver")
        SQL.AppendLine("WHERE  Cd_Haver = @Cd_Haver")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Stores in No_CheckSumPAF a checksum of a fixed literal followed by the seven non-key data
    ''' columns. The literal and the column order must stay identical to those in
    ''' _selectValidarCheckSumDeRegistroPAFSQL, or every row reads as altered.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("Update Haver")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca', Ds_Haver")
        SQL.AppendLine("      ,Dt_Haver")
        SQL.AppendLine("      ,Ic_HaverLiquidado")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,No_RecebimentoEmitido")
        SQL.AppendLine("      ,No_RecebimentoRecebido")
        SQL.AppendLine("      ,Vl_Haver)")
        SQL.AppendLine("WHERE  Cd_Haver = @Cd_Haver")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' The table-level value is the row count, not a hash. For example, 12 rows in Haver store 12
    ''' in the 'Haver' row of CheckSumTabela.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM Haver)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'Haver'")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Returns the current row count minus the stored count, so 0 means they agree. For example, 13
    ''' rows against a stored 12 give 1. If CheckSumTabela has no 'Haver' row, the subquery is NULL
    ''' and so is the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'Haver') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   Haver")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Recomputes the row checksum exactly as _selectUpDateCheckSumDeRegistroPAFSQL does and
    ''' returns the sign of the difference: 0 when they match, 1 or -1 otherwise. Converting to
    ''' bigint keeps the subtraction of two int checksums from overflowing, e.g. 2147483647 - (-1).
    ''' A key with no row gives an empty result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT Convert(int, Sign(Convert(bigint, No_ChecksumPAF) - BINARY_CHECKSUM('na67ca', Ds_Haver")
        SQL.AppendLine("      ,Dt_Haver")
        SQL.AppendLine("      ,Ic_HaverLiquidado")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,No_RecebimentoEmitido")
        SQL.AppendLine("      ,No_RecebimentoRecebido")
        SQL.AppendLine("      ,Vl_Haver)))")
        SQL.AppendLine("FROM   Haver")
        SQL.AppendLine("WHERE  Cd_Haver = @Cd_Haver")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return SQL.ToString
    End Function

    Friend Shared Function _alterarSituacaoDoHaverSQL() As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("UpDate Haver")
        SQL.AppendLine("Set    Ic_HaverLiquidado =@IcHaverLiquidado")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Cd_Haver = @CdHaver")
        Return SQL.ToString
    End Function

End Class
