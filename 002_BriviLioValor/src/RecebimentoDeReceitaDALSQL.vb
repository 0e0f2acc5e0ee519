' Produces the SQL text for the RecebimentoDeReceita table as plain strings, leaving execution and
' parameter binding to callers. The select builders share one pattern: each argument that is not
' zero adds an equality filter, and the first filter opens the WHERE clause while later ones are
' joined with And. Insert, update and delete address a row by Cd_PessoaUsuaria, No_Recebimento and
' No_Receita together, and bind parameters whose names contain underscores, unlike the select
' filters. The PAF functions come in pairs: one writes a per-row or per-table checksum, and its
' partner later recomputes it and returns the difference.
Imports System.Text
Imports BriviLio.Valor.Comum.Enumerador

''' <summary>
''' Holds only Shared functions, so it is used without an instance; each call builds a fresh
''' StringBuilder and shares no state with other calls.
''' </summary>
Friend Class RecebimentoDeReceitaDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String


        Dim str As New StringBuilder



        Return str.ToString

    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = Nothing, _
                                                Optional ByVal NoRecebimento As Integer = Nothing, _
                                                Optional ByVal NoReceita As Integer = Nothing) As String
        Dim Str As New System.Text.StringBuilder
        Str.AppendLine("SELECT ")
        Str.AppendLine("       RecebimentoDeReceita.Cd_PessoaUsuaria,")
        Str.AppendLine("       RecebimentoDeReceita.Ic_Sincronizado,")
        Str.AppendLine("       RecebimentoDeReceita.No_Recebimento,")
        Str.AppendLine("       RecebimentoDeReceita.No_Receita,")
        ' BINARY_CHECKSUM(*) is computed by SQL Server over all columns of each row, so a caller
        ' can compare No_CheckSum values to detect that a row changed between reads.
        Str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Str.AppendLine("FROM   RecebimentoDeReceita")
        ' Starts False, so the first active filter writes WHERE and every later one writes And;
        ' the three blocks below must keep this check to stay valid SQL.
        Dim PrimeiraClausulaWhere As Boolean
        ' Nothing for an Integer is 0, so this test means the argument is nonzero; a real key
        ' value of 0 can therefore never be filtered on.
        If (Not CdPessoaUsuaria = Nothing) Then
            If (Not PrimeiraClausulaWhere) Then
                Str.AppendLine("WHERE    ")
                PrimeiraClausulaWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("RecebimentoDeReceita.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If (Not NoRecebimento = Nothing) Then
            If (Not PrimeiraClausulaWhere) Then
                Str.AppendLine("WHERE    ")
                PrimeiraClausulaWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("RecebimentoDeReceita.No_Recebimento=@NoRecebimento")
        End If
        If (Not NoReceita = Nothing) Then
            If (Not PrimeiraClausulaWhere) Then
                Str.AppendLine("WHERE    ")
                PrimeiraClausulaWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("RecebimentoDeReceita.No_Receita=@NoReceita")
        End If

        Return Str.ToString
    End Function

    ''' <summary>
    ''' Emits the same text as _consultarSQLSelect, including No_CheckSum, but all three arguments
    ''' are required; zero still means no filter.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, _
                                                ByRef NoRecebimento As Integer, _
                                                ByRef NoReceita As Integer) As String
        Dim Str As New System.Text.StringBuilder
        Str.AppendLine("SELECT ")
        Str.AppendLine("       RecebimentoDeReceita.Cd_PessoaUsuaria,")
        Str.AppendLine("       RecebimentoDeReceita.Ic_Sincronizado,")
        Str.AppendLine("       RecebimentoDeReceita.No_Recebimento,")
        Str.AppendLine("       RecebimentoDeReceita.No_Receita,")
        Str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Str.AppendLine("FROM   RecebimentoDeReceita")
        Dim PrimeiraClausulaWhere As Boolean
        If (Not CdPessoaUsuaria = Nothing) Then
            If (Not PrimeiraClausulaWhere) Then
                Str.AppendLine("WHERE    ")
                PrimeiraClausulaWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("RecebimentoDeReceita.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If (Not NoRecebimento = Nothing) Then
            If (Not PrimeiraClausulaWhere) Then
                Str.AppendLine("WHERE    ")
                PrimeiraClausulaWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("RecebimentoDeReceita.No_Recebimento=@NoRecebimento")
        End If
        If (Not NoReceita = Nothing) Then
            If (Not PrimeiraClausulaWhere) Then
                Str.AppendLine("WHERE    ")
                PrimeiraClausulaWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("RecebimentoDeReceita.No_Receita=@NoReceita")
        End If

        Return Str.ToString
    End Function
    ''' <summary>
    ''' Lists the same columns without the checksum and uses the same zero-skipping filters, so the
    ''' caller only needs to know whether any row came back.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, _
                                            ByRef NoRecebimento As Integer, _
                                            ByRef NoReceita As Integer) As String

        Dim Str As New System.Text.StringBuilder
        Str.AppendLine("SELECT ")
        Str.AppendLine("       RecebimentoDeReceita.Cd_PessoaUsuaria,")
        Str.AppendLine("       RecebimentoDeReceita.Ic_Sincronizado,")
        Str.AppendLine("       RecebimentoDeReceita.No_Recebimento,")
        Str.AppendLine("       RecebimentoDeReceita.No_Receita")
        Str.AppendLine("FROM   RecebimentoDeReceita")
        Dim PrimeiraClausulaWhere As Boolean
        If (Not CdPessoaUsuaria = Nothing) Then
            If (Not PrimeiraClausulaWhere) Then
                Str.AppendLine("WHERE    ")
                PrimeiraClausulaWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("RecebimentoDeReceita.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If (Not NoRecebimento = Nothing) Then
            If (Not PrimeiraClausulaWhere) Then
                Str.AppendLine("WHERE    ")
                PrimeiraClausulaWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("RecebimentoDeReceita.No_Recebimento=@NoRecebimento")
        End If
        If (Not NoReceita = Nothing) Then
            If (Not PrimeiraClausulaWhere) Then
                Str.AppendLine("WHERE    ")
                PrimeiraClausulaWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("RecebimentoDeReceita.No_Receita=@NoReceita")
        End If

        Return Str.ToString
    End Function
    ''' <summary>
    ''' Returns only the row checksum, giving one value per matching row for a cheap comparison
    ''' against a previously read No_CheckSum.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, _
                                                ByRef NoRecebimento As Integer, _
                                                ByRef NoReceita As Integer) As String
        Dim Str As New System.Text.StringBuilder
        Str.AppendLine("SELECT ")
        Str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Str.AppendLine("FROM   RecebimentoDeReceita")
        Dim PrimeiraClausulaWhere As Boolean
        If (Not CdPessoaUsuaria = Nothing) Then
            If (Not PrimeiraClausulaWhere) Then
                Str.AppendLine("WHERE    ")
                PrimeiraClausulaWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("RecebimentoDeReceita.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If (Not NoRecebimento = Nothing) Then
            If (Not PrimeiraClausulaWhere) Then
                Str.AppendLine("WHERE    ")
                PrimeiraClausulaWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("RecebimentoDeReceita.No_Recebimento=@NoRecebimento")
        End If
        If (Not NoReceita = Nothing) Then
            If (Not PrimeiraClausulaWhere) Then
                Str.AppendLine("WHERE    ")
                PrimeiraClausulaWhere = True
            Else
                Str.AppendLine("         And ")
            End If
            Str.AppendLine("RecebimentoDeReceita.No_Receita=@NoReceita")
        End If

        Return Str.ToString
    End Function

    Friend Shared Function _consultarSQLInsert() As String

        Dim str As New System.Text.StringBuilder
        str.AppendLine("INSERT INTO RecebimentoDeReceita")
        str.AppendLine("           (Cd_PessoaUsuaria")
        str.AppendLine("           ,Ic_Sincronizado")
        str.AppendLine("           ,No_Recebimento")
        str.AppendLine("           ,No_Receita)")
        str.AppendLine("VALUES")
        str.AppendLine("           (@Cd_PessoaUsuaria")
        str.AppendLine("           ,@Ic_Sincronizado")
        str.AppendLine("           ,@No_Recebimento")
        str.AppendLine("           ,@No_Receita)")

        Return str.ToString
    End Function

    ''' <summary>
    ''' Only Ic_Sincronizado can change; the three key columns identify the row and must all be
    ''' bound.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim str As New System.Text.StringBuilder
        str.AppendLine("Update RecebimentoDeReceita")
        str.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        str.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        str.AppendLine("       And No_Recebimento = @No_Recebimento")
        str.AppendLine("       And No_Receita = @No_Receita")

        Return str.ToString
    End Function

    ''' <summary>
    ''' All three key parameters are required, so at most the rows matching that full combination
    ''' are removed.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim str As New System.Text.StringBuilder
        str.AppendLine("DELETE ")
        str.AppendLine("FROM   RecebimentoDeReceita")
        str.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        str.AppendLine("       And No_Recebimento = @No_Recebimento")
        str.AppendLine("       And No_Receita = @No_Receita")

        Return str.ToString
    End Function

    ''' <summary>
    ''' Stores a record checksum in No_CheckSumPAF for one row identified by the three key columns;
    ''' _selectValidarCheckSumDeRegistroPAFSQL recomputes it later.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim str As New System.Text.StringBuilder

        str.AppendLine("Update RecebimentoDeReceita")
        ' The enum value is concatenated into the SQL as literal text, and the only column that
        ' varies in the checksum is Ic_Sincronizado, so changes to other columns leave
        ' No_CheckSumPAF unchanged.
        str.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('" & TipoTabelasPafECF.RecebimentoDeReceita & "', 'B'" & ", 'RECEB'" & ", Ic_Sincronizado)")
        str.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        str.AppendLine("       And No_Recebimento = @No_Recebimento")
        str.AppendLine("       And No_Receita = @No_Receita")

        Return str.ToString
    End Function

    ''' <summary>
    ''' The table-level value stored in CheckSumTabela is the table's row count, not a hash, kept in
    ''' the row whose Nm_Tabela is 'RecebimentoDeReceita'.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim str As New System.Text.StringBuilder

        str.AppendLine("UPDATE CheckSumTabela")
        str.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM RecebimentoDeReceita)")
        str.AppendLine("WHERE  Nm_Tabela = 'RecebimentoDeReceita'")

        Return str.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim str As New System.Text.StringBuilder

        ' Subtracts the stored count from the current count. For example, if 12 was stored and the
        ' table now has 13 rows, Qt_DiferencaCheckSum is 1. A result of 0 means the counts agree,
        ' and if no CheckSumTabela row exists the subquery is NULL and so is the result.
        str.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        str.AppendLine("                             FROM   CheckSumTabela")
        str.AppendLine("                            WHERE  Nm_Tabela = 'RecebimentoDeReceita') As Qt_DiferencaCheckSum")
        str.AppendLine("FROM   RecebimentoDeReceita")

        Return str.ToString
    End Function

    ''' <summary>
    ''' Returns stored minus recomputed checksum for one row; 0 means the stored No_CheckSumPAF
    ''' matches the row's current Ic_Sincronizado under the same expression.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim str As New System.Text.StringBuilder

        ' This expression must stay identical to the one written by
        ' _selectUpDateCheckSumDeRegistroPAFSQL, including the enum text and the literals, or
        ' every row will show a nonzero difference.
        str.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('" & TipoTabelasPafECF.RecebimentoDeReceita & "', 'B'" & ", 'RECEB'" & ", Ic_Sincronizado)")
        str.AppendLine("FROM   RecebimentoDeReceita")
        str.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        str.AppendLine("       And No_Recebimento = @No_Recebimento")
        str.AppendLine("       And No_Receita = @No_Receita")

        Return str.ToString
    End Function
End Class
