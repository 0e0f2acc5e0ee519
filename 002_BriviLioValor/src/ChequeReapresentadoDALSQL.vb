''' <summary>
''' Builds the SQL text for every read and write on the ChequeReapresentado table and returns it as
''' strings for a caller to execute with parameters. The select builders add a WHERE clause only for
''' filter arguments that are non-zero or non-empty, chaining them with And. Insert, update and
''' delete address a row by the pair Cd_Devolucao and Cd_PessoaUsuaria. A second set of statements
''' keeps integrity values in step with the data: a per-row BINARY_CHECKSUM stored in
''' No_CheckSumPAF, and a row count stored in CheckSumTabela, each with a validation query that
''' returns the difference between the stored and recomputed value.
''' </summary>
Friend Class ChequeReapresentadoDALSQL


    ''' <summary>
    ''' Returns a batch that reads the next Cd_Devolucao and advances the sequencer inside one
    ''' transaction. UPDLOCK with HOLDLOCK keeps the sequencer row locked until COMMIT, so two
    ''' concurrent callers cannot read the same value before either increments it. The SELECT runs
    ''' before the UPDATE, so the value returned is the one before the increment. It is built by
    ''' joining the digits of No_Sequencial and No_BD as text before converting to integer:
    ''' No_Sequencial 57 with No_BD 3 gives "573", then 573.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("BEGIN TRANSACTION")
        sql.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        ' Parametro is listed without a join condition, so each Parametro row is paired with the
        ' sequencer row.
        sql.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro  ")
        sql.AppendLine("WHERE  Nm_Atributo = 'Cd_Devolucao'")

        sql.AppendLine("UPDATE SequenciadorGeral ")
        sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        sql.AppendLine("WHERE  Nm_Atributo = 'Cd_Devolucao'")
        sql.AppendLine("COMMIT TRANSACTION")

        Return sql.ToString

    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdDevolucao As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtDeposito As Date = Nothing, Optional ByVal VlCheque As Decimal = 0) As String

        Dim sql As New System.Text.StringBuilder

        Dim WhereOuAnd As Boolean

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ChequeReapresentado.Cd_Agencia,")
        sql.AppendLine("       ChequeReapresentado.Cd_Banco,")
        sql.AppendLine("       ChequeReapresentado.Cd_Conta,")
        sql.AppendLine("       ChequeReapresentado.Cd_Devolucao,")
        sql.AppendLine("       ChequeReapresentado.Cd_PessoaUsuaria,")
        sql.AppendLine("       ChequeReapresentado.Ds_Historico,")
        sql.AppendLine("       ChequeReapresentado.Dt_Debito,")
        sql.AppendLine("       ChequeReapresentado.Dt_Deposito,")
        sql.AppendLine("       ChequeReapresentado.Ic_Sincronizado,")
        sql.AppendLine("       ChequeReapresentado.No_LanCcBancariaDebito,")
        sql.AppendLine("       ChequeReapresentado.No_LanCcBancariaDeposito,")
        sql.AppendLine("       ChequeReapresentado.Vl_Cheque,")
        ' The row checksum is returned with the data. _obterNoCheckSumSQLSelect produces the same
        ' expression, so the two values can be compared for the same row.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ChequeReapresentado")

        If CdDevolucao <> 0 Then
            If Not WhereOuAnd Then
                sql.AppendLine("WHERE    ")
                WhereOuAnd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ChequeReapresentado.Cd_Devolucao=@CdDevolucao")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not WhereOuAnd Then
                sql.AppendLine("WHERE    ")
                WhereOuAnd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ChequeReapresentado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' An unset Date equals Nothing (DateTime.MinValue), so passing that exact date also skips
        ' the filter.
        If DtDeposito <> Nothing Then
            If Not WhereOuAnd Then
                sql.AppendLine("WHERE    ")
                WhereOuAnd = True
            Else
                sql.AppendLine("         And ")
            End If
            ' Converting the stored value to Date drops its time part, so a deposit at any time on
            ' the given day matches a date-only parameter.
            sql.AppendLine("Convert(Date,ChequeReapresentado.Dt_Deposito)=@DtDeposito")
        End If

        If VlCheque <> 0 Then
            If Not WhereOuAnd Then
                sql.AppendLine("WHERE    ")
                WhereOuAnd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ChequeReapresentado.Vl_Cheque=@VlCheque")
        End If

        ' Ordering by Cd_Devolucao keeps results in sequencer order, whichever filters are active.
        sql.AppendLine("Order By ChequeReapresentado.Cd_Devolucao ASC")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Same columns and key filters as _consultarSQLSelect, but with no date or value filters and
    ''' no ordering. The ByRef arguments are only read. With both keys zero there is no WHERE, so
    ''' every row is returned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdDevolucao As Integer, ByRef CdPessoaUsuaria As Integer) As String

        Dim sql As New System.Text.StringBuilder

        Dim WhereOuAnd As Boolean

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ChequeReapresentado.Cd_Agencia,")
        sql.AppendLine("       ChequeReapresentado.Cd_Banco,")
        sql.AppendLine("       ChequeReapresentado.Cd_Conta,")
        sql.AppendLine("       ChequeReapresentado.Cd_Devolucao,")
        sql.AppendLine("       ChequeReapresentado.Cd_PessoaUsuaria,")
        sql.AppendLine("       ChequeReapresentado.Ds_Historico,")
        sql.AppendLine("       ChequeReapresentado.Dt_Debito,")
        sql.AppendLine("       ChequeReapresentado.Dt_Deposito,")
        sql.AppendLine("       ChequeReapresentado.Ic_Sincronizado,")
        sql.AppendLine("       ChequeReapresentado.No_LanCcBancariaDebito,")
        sql.AppendLine("       ChequeReapresentado.No_LanCcBancariaDeposito,")
        sql.AppendLine("       ChequeReapresentado.Vl_Cheque,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ChequeReapresentado")

        If CdDevolucao <> 0 Then
            If Not WhereOuAnd Then
                sql.AppendLine("WHERE    ")
                WhereOuAnd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ChequeReapresentado.Cd_Devolucao=@CdDevolucao")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not WhereOuAnd Then
                sql.AppendLine("WHERE    ")
                WhereOuAnd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ChequeReapresentado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Selects the data columns without the checksum and filters on the same two optional keys,
    ''' using the same WHERE/And chaining as the other builders.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdDevolucao As Integer, ByRef CdPessoaUsuaria As Integer) As String

        Dim sql As New System.Text.StringBuilder

        Dim WhereOuAnd As Boolean

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ChequeReapresentado.Cd_PessoaUsuaria,")
        sql.AppendLine("       ChequeReapresentado.Cd_Agencia,")
        sql.AppendLine("       ChequeReapresentado.Cd_Banco,")
        sql.AppendLine("       ChequeReapresentado.Cd_Conta,")
        sql.AppendLine("       ChequeReapresentado.Cd_Devolucao,")
        sql.AppendLine("       ChequeReapresentado.Ds_Historico,")
        sql.AppendLine("       ChequeReapresentado.Dt_Debito,")
        sql.AppendLine("       ChequeReapresentado.Dt_Deposito,")
        sql.AppendLine("       ChequeReapresentado.Ic_Sincronizado,")
        sql.AppendLine("       ChequeReapresentado.No_LanCcBancariaDebito,")
        sql.AppendLine("       ChequeReapresentado.No_LanCcBancariaDeposito,")
        sql.AppendLine("       ChequeReapresentado.Vl_Cheque")
        sql.AppendLine("FROM   ChequeReapresentado")

        If CdDevolucao <> 0 Then
            If Not WhereOuAnd Then
                sql.AppendLine("WHERE    ")
                WhereOuAnd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ChequeReapresentado.Cd_Devolucao=@CdDevolucao")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not WhereOuAnd Then
                sql.AppendLine("WHERE    ")
                WhereOuAnd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ChequeReapresentado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns only the row checksum for the given keys. It can be compared with the No_CheckSum
    ''' value read earlier through _consultarSQLSelect or _obterSQLSelect.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdDevolucao As Integer, ByRef CdPessoaUsuaria As Integer) As String

        Dim sql As New System.Text.StringBuilder

        Dim WhereOuAnd As Boolean

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ChequeReapresentado")

        If CdDevolucao <> 0 Then
            If Not WhereOuAnd Then
                sql.AppendLine("WHERE    ")
                WhereOuAnd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ChequeReapresentado.Cd_Devolucao=@CdDevolucao")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not WhereOuAnd Then
                sql.AppendLine("WHERE    ")
                WhereOuAnd = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ChequeReapresentado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Cd_Devolucao is among the inserted values, so the key comes from the caller rather than
    ''' being generated by this statement. No_CheckSumPAF is not set here. It is filled by
    ''' _selectUpDateCheckSumDeRegistroPAFSQL for the same keys.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("INSERT INTO ChequeReapresentado")
        sql.AppendLine("           (Cd_Agencia")
        sql.AppendLine("           ,Cd_Banco")
        sql.AppendLine("           ,Cd_Conta")
        sql.AppendLine("           ,Cd_Devolucao")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Ds_Historico")
        sql.AppendLine("           ,Dt_Debito")
        sql.AppendLine("           ,Dt_Deposito")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,No_LanCcBancariaDebito")
        sql.AppendLine("           ,No_LanCcBancariaDeposito")
        sql.AppendLine("           ,Vl_Cheque)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_Agencia")
        sql.AppendLine("           ,@Cd_Banco")
        sql.AppendLine("           ,@Cd_Conta")
        sql.AppendLine("           ,@Cd_Devolucao")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Ds_Historico")
        sql.AppendLine("           ,@Dt_Debito")
        sql.AppendLine("           ,@Dt_Deposito")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@No_LanCcBancariaDebito")
        sql.AppendLine("           ,@No_LanCcBancariaDeposito")
        sql.AppendLine("           ,@Vl_Cheque)")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' The two key columns appear only in the WHERE clause, so an update can change every data
    ''' column but never a row's identity. A row whose keys match nothing is left untouched, and no
    ''' error is raised by the statement.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("Update ChequeReapresentado")
        sql.AppendLine("SET    Cd_Agencia = @Cd_Agencia")
        sql.AppendLine("      ,Cd_Banco = @Cd_Banco")
        sql.AppendLine("      ,Cd_Conta = @Cd_Conta")
        sql.AppendLine("      ,Ds_Historico = @Ds_Historico")
        sql.AppendLine("      ,Dt_Debito = @Dt_Debito")
        sql.AppendLine("      ,Dt_Deposito = @Dt_Deposito")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,No_LanCcBancariaDebito = @No_LanCcBancariaDebito")
        sql.AppendLine("      ,No_LanCcBancariaDeposito = @No_LanCcBancariaDeposito")
        sql.AppendLine("      ,Vl_Cheque = @Vl_Cheque")
        sql.AppendLine("WHERE  Cd_Devolucao = @Cd_Devolucao")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Deletes at most the rows matching both keys. CheckSumTabela is not touched here, so the
    ''' stored count changes only when _selectUpDateCheckSumDeTabelaPAFSQL runs.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   ChequeReapresentado")
        sql.AppendLine("WHERE  Cd_Devolucao = @Cd_Devolucao")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Recomputes BINARY_CHECKSUM over a fixed literal followed by the data columns (not the keys)
    ''' and stores it in No_CheckSumPAF for one row. The literal and the column list, in this exact
    ''' order, must match _selectValidarCheckSumDeRegistroPAFSQL. Otherwise the validation
    ''' difference is non-zero even for unchanged data. Run it after each insert or update of the
    ''' row.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("Update ChequeReapresentado")
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_Agencia")
        sql.AppendLine("      ,Cd_Banco")
        sql.AppendLine("      ,Cd_Conta")
        sql.AppendLine("      ,Ds_Historico")
        sql.AppendLine("      ,Dt_Debito")
        sql.AppendLine("      ,Dt_Deposito")
        sql.AppendLine("      ,Ic_Sincronizado")
        sql.AppendLine("      ,No_LanCcBancariaDebito")
        sql.AppendLine("      ,No_LanCcBancariaDeposito")
        sql.AppendLine("      ,Vl_Cheque)")
        sql.AppendLine("WHERE  Cd_Devolucao = @Cd_Devolucao")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Stores the current row count of ChequeReapresentado, not a checksum, in the CheckSumTabela
    ''' entry for this table. For example, 12 rows store 12.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ChequeReapresentado)")
        sql.AppendLine("WHERE  Nm_Tabela = 'ChequeReapresentado'")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns the live row count minus the stored count: 0 when they agree. With 13 rows and a
    ''' stored 12 the result is 1, and after one unrecorded delete it is -1. If CheckSumTabela has
    ''' no entry for this table, the subquery is NULL and so is the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'ChequeReapresentado') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   ChequeReapresentado")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns stored No_ChecksumPAF minus a fresh checksum over the same literal and columns, so 0
    ''' means the row's data columns match what was last recorded. A non-existent key returns no row
    ''' at all rather than a difference.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_Agencia")
        sql.AppendLine("      ,Cd_Banco")
        sql.AppendLine("      ,Cd_Conta")
        sql.AppendLine("      ,Ds_Historico")
        sql.AppendLine("      ,Dt_Debito")
        sql.AppendLine("      ,Dt_Deposito")
        sql.AppendLine("      ,Ic_Sincronizado")
        sql.AppendLine("      ,No_LanCcBancariaDebito")
        sql.AppendLine("      ,No_LanCcBancariaDeposito")
        sql.AppendLine("      ,Vl_Cheque)")
        sql.AppendLine("FROM   ChequeReapresentado")
        sql.AppendLine("WHERE  Cd_Devolucao = @Cd_Devolucao")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString

    End Function

End Class
