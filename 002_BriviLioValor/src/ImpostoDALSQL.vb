' Builds the SQL Server text for reading, writing and checking rows of the Imposto table, and
' returns it as strings for a data-access class to bind and run. The four selects share one filter
' pattern. Each nonzero key code appends a condition, so passing both codes narrows the result to
' one row and passing neither reads the whole table. Writes address a row by both key columns. The
' PAF methods come in pairs: each update stores a checksum (per row, or a row count for the
' table), and the matching validation select subtracts the stored value from a fresh one, so a
' result of 0 means nothing changed since the last update.
Imports BriviLio.Valor.Comum

''' <summary>
''' SQL text for the Imposto table (tax due day and revenue code per company and tax type), keyed by
''' Cd_PessoaUsuaria and Cd_TipoImposto. Selects bind @CdPessoaUsuaria and @CdTipoImposto; insert, update
''' and delete bind the column names, as ImpostoDALSqlServer adds them.
''' </summary>
Class ImpostoDALSQL

    ''' <summary>
    ''' The table has a composite key and no sequence of its own, so there is no identifier query.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New Text.StringBuilder
        Return sql.ToString
    End Function

    ''' <summary>
    ''' A zero code or a blank text leaves its filter out; with none given every row is read.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Int32 = Nothing, Optional CdTipoImposto As Int32 = Nothing) As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       Imposto.Cd_PessoaUsuaria,")
        sql.AppendLine("       Imposto.Cd_ReceitaParaFisco,")
        sql.AppendLine("       Imposto.Cd_TipoImposto,")
        sql.AppendLine("       Imposto.Ic_Sincronizado,")
        sql.AppendLine("       Imposto.No_DiaVencimento,")
        ' BINARY_CHECKSUM computes one integer from all five columns, so a change in any of them
        ' will usually change No_CheckSum. Collisions are possible, so equal values do not prove
        ' equal rows.
        sql.AppendLine("       BINARY_CHECKSUM(Imposto.Cd_PessoaUsuaria, Imposto.Cd_ReceitaParaFisco, Imposto.Cd_TipoImposto, Imposto.Ic_Sincronizado, Imposto.No_DiaVencimento) As No_CheckSum")
        ' The NoLock hint reads without taking shared locks, so the result can include rows that
        ' other transactions have not yet committed.
        sql.AppendLine("FROM   Imposto With (NoLock)")
        ' Diretiva records whether WHERE has been written, so that any later filter is joined with
        ' And instead. Example: codes 7 and 3 give WHERE
        ' Imposto.Cd_PessoaUsuaria=@CdPessoaUsuaria, then And
        ' Imposto.Cd_TipoImposto=@CdTipoImposto. Codes 0 and 3 give only WHERE with the type
        ' filter.
        Dim Diretiva As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Imposto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoImposto <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Imposto.Cd_TipoImposto=@CdTipoImposto")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Uses the same column list and filter rule as _consultarSQLSelect, and the ByRef codes are
    ''' only read. Both codes at zero leave out the WHERE clause, so the text reads every row rather
    ''' than one.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdTipoImposto As Int32) As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       Imposto.Cd_PessoaUsuaria,")
        sql.AppendLine("       Imposto.Cd_ReceitaParaFisco,")
        sql.AppendLine("       Imposto.Cd_TipoImposto,")
        sql.AppendLine("       Imposto.Ic_Sincronizado,")
        sql.AppendLine("       Imposto.No_DiaVencimento,")
        sql.AppendLine("       BINARY_CHECKSUM(Imposto.Cd_PessoaUsuaria, Imposto.Cd_ReceitaParaFisco, Imposto.Cd_TipoImposto, Imposto.Ic_Sincronizado, Imposto.No_DiaVencimento) As No_CheckSum")
        sql.AppendLine("FROM   Imposto With (NoLock)")
        Dim Diretiva As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Imposto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoImposto <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Imposto.Cd_TipoImposto=@CdTipoImposto")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Uses the same filters as the other selects, but the column list ends at No_DiaVencimento and
    ''' carries no checksum.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdTipoImposto As Int32) As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       Imposto.Cd_PessoaUsuaria,")
        sql.AppendLine("       Imposto.Cd_ReceitaParaFisco,")
        sql.AppendLine("       Imposto.Cd_TipoImposto,")
        sql.AppendLine("       Imposto.Ic_Sincronizado,")
        sql.AppendLine("       Imposto.No_DiaVencimento")
        sql.AppendLine("FROM   Imposto With (NoLock)")
        Dim Diretiva As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Imposto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoImposto <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Imposto.Cd_TipoImposto=@CdTipoImposto")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns only the checksum, computed exactly as No_CheckSum in the full selects, so it can be
    ''' compared with a value read earlier through them.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdTipoImposto As Int32) As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(Imposto.Cd_PessoaUsuaria, Imposto.Cd_ReceitaParaFisco, Imposto.Cd_TipoImposto, Imposto.Ic_Sincronizado, Imposto.No_DiaVencimento) As No_CheckSum")
        sql.AppendLine("FROM   Imposto With (NoLock)")
        Dim Diretiva As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Imposto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoImposto <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Imposto.Cd_TipoImposto=@CdTipoImposto")
        End If
        Return sql.ToString
    End Function

    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New Text.StringBuilder
        ' Both key columns are inserted from caller-supplied values, alongside the three data
        ' columns.
        sql.AppendLine("INSERT INTO Imposto")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_ReceitaParaFisco")
        sql.AppendLine("           ,Cd_TipoImposto")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,No_DiaVencimento)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Cd_ReceitaParaFisco")
        sql.AppendLine("           ,@Cd_TipoImposto")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@No_DiaVencimento)")
        Return sql.ToString
    End Function

    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New Text.StringBuilder
        ' Only the three non-key columns are set, and the key columns appear only in WHERE, so
        ' moving a row to another key takes a delete and an insert. A key with no matching row
        ' updates nothing.
        sql.AppendLine("Update Imposto")
        sql.AppendLine("SET    Cd_ReceitaParaFisco = @Cd_ReceitaParaFisco")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,No_DiaVencimento = @No_DiaVencimento")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_TipoImposto = @Cd_TipoImposto")
        Return sql.ToString
    End Function

    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New Text.StringBuilder
        ' Matches on the full composite key, so at most the one row with that pair is removed. A
        ' pair with no row deletes nothing.
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   Imposto")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_TipoImposto = @Cd_TipoImposto")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' The PAF checksum of one row covers its data columns.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("Update Imposto")
        ' Only Cd_ReceitaParaFisco and No_DiaVencimento feed the checksum, so changing
        ' Ic_Sincronizado leaves No_CheckSumPAF as it is. Rerunning this after each write to those
        ' two columns keeps _selectValidarCheckSumDeRegistroPAFSQL at 0.
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM(Cd_ReceitaParaFisco, No_DiaVencimento)")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_TipoImposto = @Cd_TipoImposto")
        Return sql.ToString
    End Function

    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("UPDATE CheckSumTabela")
        ' The table-level value is the row count, not a hash, so this must be rerun after inserts
        ' and deletes for the stored count to match. If CheckSumTabela has no 'Imposto' row,
        ' nothing is updated.
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM Imposto)")
        sql.AppendLine("WHERE  Nm_Tabela = 'Imposto'")
        Return sql.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim sql As New Text.StringBuilder
        ' Gives the current row count minus the stored count. Eleven rows against a stored 10
        ' gives 1. A missing CheckSumTabela row makes the subquery NULL, and so the whole result
        ' NULL.
        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                             WHERE  Nm_Tabela = 'Imposto') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM Imposto")
        Return sql.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim sql As New Text.StringBuilder
        ' Gives the stored value minus the recomputed one for a single row, which stays 0 while
        ' both data columns are unchanged. A key with no matching row returns no result row at
        ' all.
        sql.AppendLine("SELECT No_CheckSumPAF - BINARY_CHECKSUM(Cd_ReceitaParaFisco, No_DiaVencimento)")
        sql.AppendLine("FROM   Imposto")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_TipoImposto = @Cd_TipoImposto")
        Return sql.ToString
    End Function

End Class
