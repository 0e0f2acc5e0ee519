' Builds SQL Server statement text for the EstoqueConsolidado table, which holds stock quantity,
' average cost and ICMS values keyed by user, product and reference date. The select builders add
' a WHERE clause only for the filters the caller supplies, and the command builders always address
' one row by its three-column key. Integrity is kept with two checks. A per-row No_ChecksumPAF is
' recomputed in SQL after each write and later compared against a fresh computation. A row count
' is stored in CheckSumTabela and later compared against the live count. All values travel as
' named parameters, which the caller must bind on the command that runs each string.
Imports System.Text
''' <summary>
''' Stateless holder of shared builders; each call starts a new StringBuilder, so the methods share
''' no data and may be called in any order.
''' </summary>
Friend Class EstoqueConsolidadoDALSQL

#Region "Métodos de consulta SQL"

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim Sql As New StringBuilder
        Return Sql.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Integer = 0,
                                               Optional CdProduto As Integer = 0,
                                               Optional DtReferencia As Date = Nothing) As String
        Dim Sql As New StringBuilder
        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       EstoqueConsolidado.Cd_PessoaUsuaria,")
        Sql.AppendLine("       EstoqueConsolidado.Cd_Produto,")
        Sql.AppendLine("       EstoqueConsolidado.Dt_Referencia,")
        Sql.AppendLine("       EstoqueConsolidado.No_ChecksumPAF,")
        Sql.AppendLine("       EstoqueConsolidado.Qt_Estoque,")
        Sql.AppendLine("       EstoqueConsolidado.Vl_CustoMedio,")
        Sql.AppendLine("       EstoqueConsolidado.Vl_IcmsRecuperar,")
        Sql.AppendLine("       EstoqueConsolidado.Ic_Sincronizado,")
        ' BINARY_CHECKSUM(*) covers every column of the row, so this value can be compared with
        ' the one returned by _obterNoCheckSumSQLSelect for the same filters.
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Sql.AppendLine("FROM   EstoqueConsolidado")
        ' Tracks whether WHERE has been written, so the first active filter opens the clause and
        ' each later one is joined with And. For example, CdPessoaUsuaria=5, CdProduto=0 and a set
        ' date give "WHERE Cd_PessoaUsuaria=@CdPessoaUsuaria And Dt_Referencia=@DtReferencia".
        Dim Where As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not Where Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("EstoqueConsolidado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If Not Where Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("EstoqueConsolidado.Cd_Produto=@CdProduto")
        End If
        ' A Date compared with Nothing is compared with Date.MinValue, so only a date the caller
        ' actually set adds this filter.
        If DtReferencia <> Nothing Then
            If Not Where Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("EstoqueConsolidado.Dt_Referencia=@DtReferencia")
        End If
        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect under the same rules for zero and MinValue.
    ''' The ByRef arguments are only read, never assigned, so the caller's variables stay unchanged.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                           ByRef CdProduto As Integer,
                                           ByRef DtReferencia As Date) As String
        Dim Sql As New StringBuilder
        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       EstoqueConsolidado.Cd_PessoaUsuaria,")
        Sql.AppendLine("       EstoqueConsolidado.Cd_Produto,")
        Sql.AppendLine("       EstoqueConsolidado.Dt_Referencia,")
        Sql.AppendLine("       EstoqueConsolidado.No_ChecksumPAF,")
        Sql.AppendLine("       EstoqueConsolidado.Qt_Estoque,")
        Sql.AppendLine("       EstoqueConsolidado.Vl_CustoMedio,")
        Sql.AppendLine("       EstoqueConsolidado.Vl_IcmsRecuperar,")
        Sql.AppendLine("       EstoqueConsolidado.Ic_Sincronizado,")
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Sql.AppendLine("FROM   EstoqueConsolidado")
        Dim Where As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not Where Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("EstoqueConsolidado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If Not Where Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("EstoqueConsolidado.Cd_Produto=@CdProduto")
        End If
        If DtReferencia <> Nothing Then
            If Not Where Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("EstoqueConsolidado.Dt_Referencia=@DtReferencia")
        End If
        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Uses the same filter rules as the other selects but returns only the stored columns, without
    ''' Ic_Sincronizado or the computed No_CheckSum.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                            ByRef CdProduto As Integer,
                                            ByRef DtReferencia As Date) As String
        Dim Sql As New StringBuilder
        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       EstoqueConsolidado.Cd_PessoaUsuaria,")
        Sql.AppendLine("       EstoqueConsolidado.Cd_Produto,")
        Sql.AppendLine("       EstoqueConsolidado.Dt_Referencia,")
        Sql.AppendLine("       EstoqueConsolidado.No_ChecksumPAF,")
        Sql.AppendLine("       EstoqueConsolidado.Qt_Estoque,")
        Sql.AppendLine("       EstoqueConsolidado.Vl_CustoMedio,")
        Sql.AppendLine("       EstoqueConsolidado.Vl_IcmsRecuperar")
        Sql.AppendLine("FROM   EstoqueConsolidado")
        Dim Where As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not Where Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("EstoqueConsolidado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If Not Where Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("EstoqueConsolidado.Cd_Produto=@CdProduto")
        End If
        If DtReferencia <> Nothing Then
            If Not Where Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("EstoqueConsolidado.Dt_Referencia=@DtReferencia")
        End If
        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Returns only BINARY_CHECKSUM(*) for the filtered rows. With all three keys set this is at
    ''' most one value, and with fewer filters there is one value per matching row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                                     ByRef CdProduto As Integer,
                                                     ByRef DtReferencia As Date) As String
        Dim Sql As New StringBuilder
        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Sql.AppendLine("FROM   EstoqueConsolidado")
        Dim Where As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not Where Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("EstoqueConsolidado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProduto <> 0 Then
            If Not Where Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("EstoqueConsolidado.Cd_Produto=@CdProduto")
        End If
        If DtReferencia <> Nothing Then
            If Not Where Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("EstoqueConsolidado.Dt_Referencia=@DtReferencia")
        End If
        Return Sql.ToString
    End Function

#End Region

#Region "Métodos para montar SQL Command"

    Friend Shared Function _consultarSQLInsert() As String
        Dim Sql As New StringBuilder
        Sql.AppendLine("INSERT INTO EstoqueConsolidado")
        Sql.AppendLine("           (Cd_PessoaUsuaria")
        Sql.AppendLine("           ,Cd_Produto")
        Sql.AppendLine("           ,Dt_Referencia")
        Sql.AppendLine("           ,No_ChecksumPAF")
        Sql.AppendLine("           ,Qt_Estoque")
        Sql.AppendLine("           ,Vl_CustoMedio")
        Sql.AppendLine("           ,Vl_IcmsRecuperar)")
        Sql.AppendLine("VALUES")
        Sql.AppendLine("           (@Cd_PessoaUsuaria")
        Sql.AppendLine("           ,@Cd_Produto")
        Sql.AppendLine("           ,@Dt_Referencia")
        Sql.AppendLine("           ,@No_ChecksumPAF")
        Sql.AppendLine("           ,@Qt_Estoque")
        Sql.AppendLine("           ,@Vl_CustoMedio")
        Sql.AppendLine("           ,@Vl_IcmsRecuperar)")
        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Changes only the value columns. The three key columns appear solely in the WHERE, so a
    ''' changed key must be handled as a delete followed by an insert. Ic_Sincronizado is not
    ''' touched.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim Sql As New StringBuilder
        Sql.AppendLine("Update EstoqueConsolidado")
        Sql.AppendLine("SET    No_ChecksumPAF = @No_ChecksumPAF")
        Sql.AppendLine("      ,Qt_Estoque = @Qt_Estoque")
        Sql.AppendLine("      ,Vl_CustoMedio = @Vl_CustoMedio")
        Sql.AppendLine("      ,Vl_IcmsRecuperar = @Vl_IcmsRecuperar")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Sql.AppendLine("       And Cd_Produto = @Cd_Produto")
        Sql.AppendLine("       And Dt_Referencia = @Dt_Referencia")
        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Removes at most the single row matching all three keys. Afterwards the table checksum in
    ''' CheckSumTabela no longer matches the row count until it is refreshed.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim Sql As New StringBuilder
        Sql.AppendLine("DELETE ")
        Sql.AppendLine("FROM   EstoqueConsolidado")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Sql.AppendLine("       And Cd_Produto = @Cd_Produto")
        Sql.AppendLine("       And Dt_Referencia = @Dt_Referencia")
        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Recomputes the row's stored checksum from the values already saved. It therefore has to run
    ''' after the insert or update of that row, or the stored value will describe the old data.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim Sql As New StringBuilder
        Sql.AppendLine("Update EstoqueConsolidado")
        ' The literal and the four columns must stay identical to those in
        ' _selectValidarCheckSumDeRegistroPAFSQL. Dt_Referencia and Vl_IcmsRecuperar are not part
        ' of the computation, so changing only those columns leaves the checksum valid.
        Sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_PessoaUsuaria,Cd_Produto,Qt_Estoque,Vl_CustoMedio)")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Sql.AppendLine("       And Cd_Produto = @Cd_Produto")
        Sql.AppendLine("       And Dt_Referencia = @Dt_Referencia")
        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Stores the current row count as the table's checksum. This should follow every insert or
    ''' delete. If CheckSumTabela has no 'EstoqueConsolidado' row, the UPDATE changes nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim Sql As New StringBuilder
        Sql.AppendLine("UPDATE CheckSumTabela")
        Sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM EstoqueConsolidado)")
        Sql.AppendLine("WHERE  Nm_Tabela = 'EstoqueConsolidado'")
        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Returns the live row count minus the count stored by _selectUpDateCheckSumDeTabelaPAFSQL.
    ''' Zero means they agree.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim Sql As New StringBuilder
        ' Example: 120 rows in the table and 118 stored gives 2. If the CheckSumTabela row is
        ' missing, the subquery's NULL becomes 0 and the result equals the full row count.
        Sql.AppendLine("SELECT ABS(IsNull(Count(*),0)) - ABS(IsNull((SELECT CheckSumTabela.No_CheckSum")
        Sql.AppendLine("                                        FROM   CheckSumTabela")
        Sql.AppendLine("                                        WHERE  Nm_Tabela = 'EstoqueConsolidado'),0)) As Qt_DiferencaCheckSum")
        Sql.AppendLine("FROM EstoqueConsolidado")
        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Returns one value for the keyed row, or no rows if the key does not exist. Zero means the
    ''' stored checksum matches a fresh computation over the current values.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim Sql As New StringBuilder
        ' Both sides pass through ABS, so the check compares magnitudes. A NULL stored checksum
        ' becomes 0, which yields the negative magnitude of the recomputed value rather than zero.
        Sql.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - ABS(BINARY_CHECKSUM('na67ca',Cd_PessoaUsuaria,Cd_Produto,Qt_Estoque,Vl_CustoMedio))")
        Sql.AppendLine("FROM   EstoqueConsolidado")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Sql.AppendLine("       And Cd_Produto = @Cd_Produto")
        Sql.AppendLine("       And Dt_Referencia = @Dt_Referencia")
        Return Sql.ToString
    End Function

#End Region

End Class
