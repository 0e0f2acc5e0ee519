' Builds the SQL text for reading, inserting, updating and deleting rows of the ParametroCurvaABC
' table, and for stamping and checking its checksums. Each function returns a new string and runs
' no query, so the caller must run it and bind its parameters. The SELECT builders add WHERE and
' And filters only for keys that are not zero. The write statements name their parameters
' @Cd_ParametroCurvaABC and @Cd_PessoaUsuaria, while the filtered SELECTs use @CdParametroCurvaABC
' and @CdPessoaUsuaria. The PAF functions come in pairs: one stores a checksum and the other
' reports how far the current data differs from it.
Imports System.Text

Friend Class ParametroCurvaABCDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim stb As New StringBuilder
        Return stb.ToString
    End Function

    ''' <summary>
    ''' Omitted arguments default to Nothing, which for Integer is 0, so a key of 0 adds no filter.
    ''' When both keys are 0, the query returns every row of the table.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdParametroCurvaABC As Integer = Nothing,
                                               Optional CdPessoaUsuaria As Integer = Nothing) As String
        Dim stb As New StringBuilder

        stb.AppendLine("SELECT ")
        stb.AppendLine("       ParametroCurvaABC.Cd_ParametroCurvaABC,")
        stb.AppendLine("       ParametroCurvaABC.Cd_PessoaUsuaria,")
        stb.AppendLine("       ParametroCurvaABC.Ds_ParametroCurvaABC,")
        stb.AppendLine("       ParametroCurvaABC.Ic_Sincronizado,")
        stb.AppendLine("       ParametroCurvaABC.Tx_AcumuladoA,")
        stb.AppendLine("       ParametroCurvaABC.Tx_AcumuladoB,")
        ' BINARY_CHECKSUM(*) covers every column of the row, including columns not listed in this
        ' SELECT. The caller can compare it with the value from _obterNoCheckSumSQLSelect to see
        ' whether the row changed since it was read.
        stb.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        stb.AppendLine("FROM   ParametroCurvaABC")
        ' The flag is False until the first filter is written. The first condition gets WHERE, and
        ' any later one gets And. For example, keys 5 and 0 give only the Cd_ParametroCurvaABC
        ' condition, while 5 and 3 give WHERE for the first condition and And for the second.
        Dim wh As Boolean
        If CdParametroCurvaABC <> Nothing Then
            If wh = False Then
                stb.AppendLine("WHERE    ")
                wh = True
            Else
                stb.AppendLine("         And ")
            End If
            stb.AppendLine("ParametroCurvaABC.Cd_ParametroCurvaABC=@CdParametroCurvaABC")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If wh = False Then
                stb.AppendLine("WHERE    ")
                wh = True
            Else
                stb.AppendLine("         And ")
            End If
            stb.AppendLine("ParametroCurvaABC.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return stb.ToString
    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect. The ByRef keys are only read, and a key of 0
    ''' drops its filter.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdParametroCurvaABC As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim stb As New StringBuilder
        stb.AppendLine("SELECT ")
        stb.AppendLine("       ParametroCurvaABC.Cd_ParametroCurvaABC,")
        stb.AppendLine("       ParametroCurvaABC.Cd_PessoaUsuaria,")
        stb.AppendLine("       ParametroCurvaABC.Ds_ParametroCurvaABC,")
        stb.AppendLine("       ParametroCurvaABC.Ic_Sincronizado,")
        stb.AppendLine("       ParametroCurvaABC.Tx_AcumuladoA,")
        stb.AppendLine("       ParametroCurvaABC.Tx_AcumuladoB,")
        stb.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        stb.AppendLine("FROM   ParametroCurvaABC")
        Dim wh As Boolean
        If CdParametroCurvaABC <> Nothing Then
            If wh = False Then
                stb.AppendLine("WHERE    ")
                wh = True
            Else
                stb.AppendLine("         And ")
            End If
            stb.AppendLine("ParametroCurvaABC.Cd_ParametroCurvaABC=@CdParametroCurvaABC")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If wh = False Then
                stb.AppendLine("WHERE    ")
                wh = True
            Else
                stb.AppendLine("         And ")
            End If
            stb.AppendLine("ParametroCurvaABC.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return stb.ToString
    End Function

    ''' <summary>
    ''' Lists Cd_PessoaUsuaria before Cd_ParametroCurvaABC and has no checksum column. A caller that
    ''' reads the columns by position must follow this order.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdParametroCurvaABC As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim stb As New StringBuilder
        stb.AppendLine("SELECT ")
        stb.AppendLine("       ParametroCurvaABC.Cd_PessoaUsuaria,")
        stb.AppendLine("       ParametroCurvaABC.Cd_ParametroCurvaABC,")
        stb.AppendLine("       ParametroCurvaABC.Ds_ParametroCurvaABC,")
        stb.AppendLine("       ParametroCurvaABC.Ic_Sincronizado,")
        stb.AppendLine("       ParametroCurvaABC.Tx_AcumuladoA,")
        stb.AppendLine("       ParametroCurvaABC.Tx_AcumuladoB")
        stb.AppendLine("FROM   ParametroCurvaABC")
        Dim wh As Boolean
        If CdParametroCurvaABC <> Nothing Then
            If wh = False Then
                stb.AppendLine("WHERE    ")
                wh = True
            Else
                stb.AppendLine("         And ")
            End If
            stb.AppendLine("ParametroCurvaABC.Cd_ParametroCurvaABC=@CdParametroCurvaABC")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If wh = False Then
                stb.AppendLine("WHERE    ")
                wh = True
            Else
                stb.AppendLine("         And ")
            End If
            stb.AppendLine("ParametroCurvaABC.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return stb.ToString
    End Function

    ''' <summary>
    ''' Returns only the whole-row checksum, using the same filter rules as the other SELECTs. It
    ''' gives a cheap way to compare a row's state without reading its data columns.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdParametroCurvaABC As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim stb As New StringBuilder
        stb.AppendLine("SELECT ")
        stb.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        stb.AppendLine("FROM   ParametroCurvaABC")
        Dim wh As Boolean
        If CdParametroCurvaABC <> Nothing Then
            If wh = False Then
                stb.AppendLine("WHERE    ")
                wh = True
            Else
                stb.AppendLine("         And ")
            End If
            stb.AppendLine("ParametroCurvaABC.Cd_ParametroCurvaABC=@CdParametroCurvaABC")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If wh = False Then
                stb.AppendLine("WHERE    ")
                wh = True
            Else
                stb.AppendLine("         And ")
            End If
            stb.AppendLine("ParametroCurvaABC.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return stb.ToString
    End Function

    ''' <summary>
    ''' Both keys are inserted explicitly, so the caller must supply Cd_ParametroCurvaABC rather
    ''' than expect the database to generate it.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim stb As New StringBuilder
        stb.AppendLine("INSERT INTO ParametroCurvaABC")
        stb.AppendLine("           (Cd_ParametroCurvaABC")
        stb.AppendLine("           ,Cd_PessoaUsuaria")
        stb.AppendLine("           ,Ds_ParametroCurvaABC")
        stb.AppendLine("           ,Ic_Sincronizado")
        stb.AppendLine("           ,Tx_AcumuladoA")
        stb.AppendLine("           ,Tx_AcumuladoB)")
        stb.AppendLine("VALUES")
        stb.AppendLine("           (@Cd_ParametroCurvaABC")
        stb.AppendLine("           ,@Cd_PessoaUsuaria")
        stb.AppendLine("           ,@Ds_ParametroCurvaABC")
        stb.AppendLine("           ,@Ic_Sincronizado")
        stb.AppendLine("           ,@Tx_AcumuladoA")
        stb.AppendLine("           ,@Tx_AcumuladoB)")

        Return stb.ToString
    End Function

    ''' <summary>
    ''' Only the descriptive and accumulated columns are set. The two key columns select the row and
    ''' are never changed by this statement.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim stb As New StringBuilder
        stb.AppendLine("Update ParametroCurvaABC")
        stb.AppendLine("SET    Ds_ParametroCurvaABC = @Ds_ParametroCurvaABC")
        stb.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        stb.AppendLine("      ,Tx_AcumuladoA = @Tx_AcumuladoA")
        stb.AppendLine("      ,Tx_AcumuladoB = @Tx_AcumuladoB")
        stb.AppendLine("WHERE  Cd_ParametroCurvaABC = @Cd_ParametroCurvaABC")
        stb.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return stb.ToString
    End Function

    ''' <summary>
    ''' Both keys must be bound, because the composite key selects exactly the rows to delete.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim stb As New StringBuilder
        stb.AppendLine("DELETE ")
        stb.AppendLine("FROM   ParametroCurvaABC")
        stb.AppendLine("WHERE  Cd_ParametroCurvaABC = @Cd_ParametroCurvaABC")
        stb.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return stb.ToString
    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim stb As New StringBuilder
        stb.AppendLine("Update ParametroCurvaABC")
        ' The literal first argument and the column list must stay identical to those in
        ' _selectValidarCheckSumDeRegistroPAFSQL. Otherwise validation would report a difference
        ' for an unchanged row. Run this after the row's last change, or the stored value will be
        ' stale.
        stb.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ds_ParametroCurvaABC")
        stb.AppendLine("      ,Ic_Sincronizado")
        stb.AppendLine("      ,Tx_AcumuladoA")
        stb.AppendLine("      ,Tx_AcumuladoB)")
        stb.AppendLine("WHERE  Cd_ParametroCurvaABC = @Cd_ParametroCurvaABC")
        stb.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return stb.ToString
    End Function

    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim stb As New StringBuilder
        stb.AppendLine("UPDATE CheckSumTabela")
        ' The stored table checksum is the current row count. It should be refreshed after inserts
        ' and deletes, or validation will show a difference.
        stb.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ParametroCurvaABC)")
        stb.AppendLine("WHERE  Nm_Tabela = 'ParametroCurvaABC'")
        Return stb.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim stb As New StringBuilder
        ' Subtracts the stored count from the live count, so 0 means they agree. For example, a
        ' stored 10 with 12 current rows yields 2. When CheckSumTabela has no row for this table,
        ' the subquery is NULL and so is the result.
        stb.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        stb.AppendLine("                             FROM   CheckSumTabela")
        stb.AppendLine("                            WHERE  Nm_Tabela = 'ParametroCurvaABC') As Qt_DiferencaCheckSum")
        stb.AppendLine("FROM   ParametroCurvaABC")
        Return stb.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim stb As New StringBuilder

        ' A row never stamped has NULL, which is read as 0, so it yields the negated checksum
        ' rather than 0. A stamped row that is unchanged yields 0. When the keys match no row, no
        ' result row is returned.
        stb.AppendLine("SELECT IsNULL(No_ChecksumPAF,0) - BINARY_CHECKSUM('na67ca',Ds_ParametroCurvaABC")
        stb.AppendLine("      ,Ic_Sincronizado")
        stb.AppendLine("      ,Tx_AcumuladoA")
        stb.AppendLine("      ,Tx_AcumuladoB)")
        stb.AppendLine("FROM   ParametroCurvaABC")
        stb.AppendLine("WHERE  Cd_ParametroCurvaABC = @Cd_ParametroCurvaABC")
        stb.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return stb.ToString
    End Function

End Class
