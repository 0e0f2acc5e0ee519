Friend Class ContaAPagarDeDespesaDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String
       
        Dim lcSQL = New Text.StringBuilder

        Return lcSQL.ToString()

    End Function
    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Integer = Nothing,
                                               Optional NoContasAPagar As Integer = Nothing,
                                               Optional NoDespesa As Integer = Nothing) As String
        Dim lcSQL = New Text.StringBuilder

        lcSQL.AppendLine("SELECT ")
        lcSQL.AppendLine("       ContaAPagarDeDespesa.Cd_PessoaUsuaria,")
        lcSQL.AppendLine("       ContaAPagarDeDespesa.Ic_Sincronizado,")
        lcSQL.AppendLine("       ContaAPagarDeDespesa.No_ContasAPagar,")
        lcSQL.AppendLine("       ContaAPagarDeDespesa.No_Despesa,")
        ' BINARY_CHECKSUM(*) hashes all columns of each row, giving callers a No_CheckSum value to
        ' compare later to notice a changed row; equal checksums do not prove that two rows are
        ' equal.
        lcSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        lcSQL.AppendLine("FROM   ContaAPagarDeDespesa")

        ' Stays False until the first condition is written. It decides whether the next condition
        ' opens with WHERE or continues with And, so any combination of the three filters produces
        ' valid text.
        Dim lnPrimeira As Boolean

        ' Example: CdPessoaUsuaria 5, NoContasAPagar 0 and NoDespesa 7 give WHERE
        ' Cd_PessoaUsuaria=@CdPessoaUsuaria And No_Despesa=@NoDespesa. With all three at 0 there
        ' is no WHERE, and the query returns every row of the table.
        If CdPessoaUsuaria <> 0 Then

            If lnPrimeira = False Then

                lcSQL.AppendLine("WHERE    ")

                lnPrimeira = True
            Else

                lcSQL.AppendLine("         And ")
            End If

            lcSQL.AppendLine("ContaAPagarDeDespesa.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        ' The Integer is converted to Boolean here, so any nonzero value, negative values
        ' included, adds the filter. This has the same outcome as the explicit <> 0 test above.
        If NoContasAPagar Then

            If lnPrimeira = False Then

                lcSQL.AppendLine("WHERE    ")

                lnPrimeira = True
            Else

                lcSQL.AppendLine("         And ")
            End If

            lcSQL.AppendLine("ContaAPagarDeDespesa.No_ContasAPagar=@NoContasAPagar")

        End If


        If NoDespesa Then

            If lnPrimeira = False Then

                lcSQL.AppendLine("WHERE    ")

                lnPrimeira = True
            Else

                lcSQL.AppendLine("         And ")
            End If

            lcSQL.AppendLine("ContaAPagarDeDespesa.No_Despesa=@NoDespesa")

        End If

        Return lcSQL.ToString()

    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, but all three keys are required arguments.
    ''' They are only tested for zero and never assigned, so ByRef leaves the caller's variables
    ''' unchanged.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(
                                          ByRef CdPessoaUsuaria As Integer,
                                          ByRef NoContasAPagar As Integer,
                                          ByRef NoDespesa As Integer) As String

        Dim lcSQL = New Text.StringBuilder

        lcSQL.AppendLine("SELECT ")
        lcSQL.AppendLine("       ContaAPagarDeDespesa.Cd_PessoaUsuaria,")
        lcSQL.AppendLine("       ContaAPagarDeDespesa.Ic_Sincronizado,")
        lcSQL.AppendLine("       ContaAPagarDeDespesa.No_ContasAPagar,")
        lcSQL.AppendLine("       ContaAPagarDeDespesa.No_Despesa,")
        lcSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        lcSQL.AppendLine("FROM   ContaAPagarDeDespesa")

        Dim lnPrimeira As Boolean
        If CdPessoaUsuaria Then

            If lnPrimeira = False Then

                lcSQL.AppendLine("WHERE    ")

                lnPrimeira = True
            Else

                lcSQL.AppendLine("         And ")
            End If

            lcSQL.AppendLine("ContaAPagarDeDespesa.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If
        If NoContasAPagar Then

            If lnPrimeira = False Then

                lcSQL.AppendLine("WHERE    ")

                lnPrimeira = True
            Else

                lcSQL.AppendLine("         And ")
            End If

            lcSQL.AppendLine("ContaAPagarDeDespesa.No_ContasAPagar=@NoContasAPagar")

        End If
        If NoDespesa Then

            If lnPrimeira = False Then

                lcSQL.AppendLine("WHERE    ")

                lnPrimeira = True
            Else

                lcSQL.AppendLine("         And ")
            End If

            lcSQL.AppendLine("ContaAPagarDeDespesa.No_Despesa=@NoDespesa")

        End If

        Return lcSQL.ToString()

    End Function

    ''' <summary>
    ''' Uses the same filter logic as the other selects but leaves out the checksum column, so a
    ''' caller can test whether any row matches. Passing all zeros matches any row in the table.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(
                                           ByRef CdPessoaUsuaria As Integer,
                                           ByRef NoContasAPagar As Integer,
                                           ByRef NoDespesa As Integer) As String

        Dim lcSQL = New Text.StringBuilder

        lcSQL.AppendLine("SELECT ")
        lcSQL.AppendLine("       ContaAPagarDeDespesa.Cd_PessoaUsuaria,")
        lcSQL.AppendLine("       ContaAPagarDeDespesa.Ic_Sincronizado,")
        lcSQL.AppendLine("       ContaAPagarDeDespesa.No_ContasAPagar,")
        lcSQL.AppendLine("       ContaAPagarDeDespesa.No_Despesa")
        lcSQL.AppendLine("FROM   ContaAPagarDeDespesa")

        Dim lnPrimeira As Boolean
        If CdPessoaUsuaria Then

            If lnPrimeira = False Then

                lcSQL.AppendLine("WHERE    ")

                lnPrimeira = True
            Else

                lcSQL.AppendLine("         And ")
            End If

            lcSQL.AppendLine("ContaAPagarDeDespesa.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If
        If NoContasAPagar Then

            If lnPrimeira = False Then

                lcSQL.AppendLine("WHERE    ")

                lnPrimeira = True
            Else

                lcSQL.AppendLine("         And ")
            End If

            lcSQL.AppendLine("ContaAPagarDeDespesa.No_ContasAPagar=@NoContasAPagar")

        End If
        If NoDespesa Then

            If lnPrimeira = False Then

                lcSQL.AppendLine("WHERE    ")

                lnPrimeira = True
            Else

                lcSQL.AppendLine("         And ")
            End If

            lcSQL.AppendLine("ContaAPagarDeDespesa.No_Despesa=@NoDespesa")

        End If

        Return lcSQL.ToString()

    End Function

    ''' <summary>
    ''' Returns only the checksum column under the same filter. A caller can compare a row's current
    ''' BINARY_CHECKSUM with one read earlier through _consultarSQLSelect or _obterSQLSelect.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                                     ByRef NoContasAPagar As Integer,
                                                     ByRef NoDespesa As Integer) As String

        Dim lcSQL = New Text.StringBuilder

        lcSQL.AppendLine("SELECT ")
        lcSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        lcSQL.AppendLine("FROM   ContaAPagarDeDespesa")

        Dim lnPrimeira As Boolean

        If CdPessoaUsuaria Then

            If lnPrimeira = False Then

                lcSQL.AppendLine("WHERE    ")

                lnPrimeira = True
            Else

                lcSQL.AppendLine("         And ")
            End If

            lcSQL.AppendLine("ContaAPagarDeDespesa.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If
        If NoContasAPagar Then

            If lnPrimeira = False Then

                lcSQL.AppendLine("WHERE    ")

                lnPrimeira = True
            Else

                lcSQL.AppendLine("         And ")
            End If

            lcSQL.AppendLine("ContaAPagarDeDespesa.No_ContasAPagar=@NoContasAPagar")

        End If
        If NoDespesa Then

            If lnPrimeira = False Then

                lcSQL.AppendLine("WHERE    ")

                lnPrimeira = True
            Else

                lcSQL.AppendLine("         And ")
            End If

            lcSQL.AppendLine("ContaAPagarDeDespesa.No_Despesa=@NoDespesa")

        End If

        Return lcSQL.ToString()

    End Function

    Friend Shared Function _consultarSQLInsert() As String

        Dim lcSQL = New Text.StringBuilder

        lcSQL.AppendLine("INSERT INTO ContaAPagarDeDespesa")
        lcSQL.AppendLine("           (Cd_PessoaUsuaria")
        lcSQL.AppendLine("           ,Ic_Sincronizado")
        lcSQL.AppendLine("           ,No_ContasAPagar")
        lcSQL.AppendLine("           ,No_Despesa)")
        lcSQL.AppendLine("VALUES")
        lcSQL.AppendLine("           (@Cd_PessoaUsuaria")
        lcSQL.AppendLine("           ,@Ic_Sincronizado")
        lcSQL.AppendLine("           ,@No_ContasAPagar")
        lcSQL.AppendLine("           ,@No_Despesa)")

        Return lcSQL.ToString()

    End Function

    ''' <summary>
    ''' Only Ic_Sincronizado changes. The three key columns together pick the row, and keys that
    ''' match nothing affect zero rows without raising an error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim lcSQL = New Text.StringBuilder

        lcSQL.AppendLine("Update ContaAPagarDeDespesa")
        lcSQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        lcSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        lcSQL.AppendLine("       And No_ContasAPagar = @No_ContasAPagar")
        lcSQL.AppendLine("       And No_Despesa = @No_Despesa")

        Return lcSQL.ToString()

    End Function

    ''' <summary>
    ''' All three key parameters must be bound because no filter here is optional, so one call
    ''' removes only the rows that share the full key.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim lcSQL = New Text.StringBuilder

        lcSQL.AppendLine("DELETE ")
        lcSQL.AppendLine("FROM   ContaAPagarDeDespesa")
        lcSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        lcSQL.AppendLine("       And No_ContasAPagar = @No_ContasAPagar")
        lcSQL.AppendLine("       And No_Despesa = @No_Despesa")

        Return lcSQL.ToString()

    End Function

    ''' <summary>
    ''' Targets one row through the same three-part key as the update and delete statements and
    ''' writes to that row's No_CheckSumPAF column.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim lcSQL = New Text.StringBuilder

        lcSQL.AppendLine("Update ContaAPagarDeDespesa")
        lcSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        lcSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        lcSQL.AppendLine("       And No_ContasAPagar = @No_ContasAPagar")
        lcSQL.AppendLine("       And No_Despesa = @No_Despesa")

        Return lcSQL.ToString()

    End Function

    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim lcSQL = New Text.StringBuilder

        lcSQL.AppendLine("UPDATE CheckSumTabela")
        ' Despite the column name, the stored value is the table's current row count; Count(*)
        ' gives 0 for an empty table.
        lcSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ContaAPagarDeDespesa)")
        lcSQL.AppendLine("WHERE  Nm_Tabela = 'ContaAPagarDeDespesa'")
        Return lcSQL.ToString()

    End Function

    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim lcSQL = New Text.StringBuilder

        ' Subtracts the stored value from the current row count. For example, a stored 10 with 12
        ' rows now gives Qt_DiferencaCheckSum 2, and 0 means the count matches the last stored
        ' value. If CheckSumTabela has no row for this table, the subquery is NULL and so is the
        ' result.
        lcSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        lcSQL.AppendLine("                             FROM   CheckSumTabela")
        lcSQL.AppendLine("                            WHERE  Nm_Tabela = 'ContaAPagarDeDespesa') As Qt_DiferencaCheckSum")
        lcSQL.AppendLine("FROM   ContaAPagarDeDespesa")
        Return lcSQL.ToString()

    End Function
    ''' <summary>
    ''' Uses the same three-part key as _selectUpDateCheckSumDeRegistroPAFSQL and subtracts a
    ''' checksum from that row's stored No_ChecksumPAF value.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim lcSQL = New Text.StringBuilder

        lcSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        lcSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        lcSQL.AppendLine("       And No_ContasAPagar = @No_ContasAPagar")
        lcSQL.AppendLine("       And No_Despesa = @No_Despesa")

        Return lcSQL.ToString()

    End Function


End Class
