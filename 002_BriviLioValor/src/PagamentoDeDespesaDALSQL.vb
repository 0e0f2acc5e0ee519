' Builds T-SQL command texts for the PagamentoDeDespesa table, keyed by Cd_Pagamento,
' Cd_PessoaUsuaria and No_Despesa, and for its checksum bookkeeping, each as a fresh string from a
' shared function with no state. The select builders turn each nonzero filter into a WHERE or And
' condition on @CdPagamento-style parameters, while the write texts use @Cd_Pagamento-style names,
' so bound names must follow the text in use. Two checks are kept: a per-row value in
' No_CheckSumPAF and a per-table row count in CheckSumTabela. Each is written by an update text
' and checked by a select that returns a difference, where zero means unchanged.
Imports BriviLio.Comum
Imports System.Transactions
Imports FirebirdSql.Data.FirebirdClient
Imports Npgsql

Friend Class PagamentoDeDespesaDALSQL

#Region "Consultar"

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New System.Text.StringBuilder()
        Return SQL.ToString()
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPagamento As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal NoDespesa As Integer = Nothing) As String

        Dim SQL As New System.Text.StringBuilder()
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       PagamentoDeDespesa.Cd_Pagamento,")
        SQL.AppendLine("       PagamentoDeDespesa.Cd_PessoaUsuaria,")
        SQL.AppendLine("       PagamentoDeDespesa.Ic_Sincronizado,")
        SQL.AppendLine("       PagamentoDeDespesa.No_Despesa,")
        ' BINARY_CHECKSUM(*) covers every column, so a change to any of them, Ic_Sincronizado
        ' included, normally yields a different No_CheckSum.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   PagamentoDeDespesa")
        ' The first nonzero filter emits WHERE and sets Where_And, and later ones emit And, so
        ' conditions appear in argument order.
        Dim Where_And As Boolean
        If CdPagamento <> Nothing Then
            If Where_And = False Then
                SQL.AppendLine("WHERE    ")
                Where_And = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("PagamentoDeDespesa.Cd_Pagamento=@CdPagamento")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If Where_And = False Then
                SQL.AppendLine("WHERE    ")
                Where_And = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("PagamentoDeDespesa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoDespesa <> Nothing Then
            If Where_And = False Then
                SQL.AppendLine("WHERE    ")
                Where_And = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("PagamentoDeDespesa.No_Despesa=@NoDespesa")
        End If

        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Same text as _consultarSQLSelect, and the ByRef keys are only read. All three nonzero limit
    ''' the result to the row with that full key, while any zero key widens the match.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoDespesa As Integer) As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       PagamentoDeDespesa.Cd_Pagamento,")
        SQL.AppendLine("       PagamentoDeDespesa.Cd_PessoaUsuaria,")
        SQL.AppendLine("       PagamentoDeDespesa.Ic_Sincronizado,")
        SQL.AppendLine("       PagamentoDeDespesa.No_Despesa,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   PagamentoDeDespesa")
        Dim Where_And As Boolean
        If CdPagamento <> Nothing Then
            If Where_And = False Then
                SQL.AppendLine("WHERE    ")
                Where_And = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("PagamentoDeDespesa.Cd_Pagamento=@CdPagamento")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If Where_And = False Then
                SQL.AppendLine("WHERE    ")
                Where_And = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("PagamentoDeDespesa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoDespesa <> Nothing Then
            If Where_And = False Then
                SQL.AppendLine("WHERE    ")
                Where_And = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("PagamentoDeDespesa.No_Despesa=@NoDespesa")
        End If

        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Returns the four data columns in a different order and no checksum, which is enough to test
    ''' whether a matching row exists.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoDespesa As Integer) As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       PagamentoDeDespesa.Cd_PessoaUsuaria,")
        SQL.AppendLine("       PagamentoDeDespesa.Cd_Pagamento,")
        SQL.AppendLine("       PagamentoDeDespesa.Ic_Sincronizado,")
        SQL.AppendLine("       PagamentoDeDespesa.No_Despesa")
        SQL.AppendLine("FROM   PagamentoDeDespesa")
        Dim Where_And As Boolean
        If CdPagamento <> Nothing Then
            If Where_And = False Then
                SQL.AppendLine("WHERE    ")
                Where_And = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("PagamentoDeDespesa.Cd_Pagamento=@CdPagamento")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If Where_And = False Then
                SQL.AppendLine("WHERE    ")
                Where_And = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("PagamentoDeDespesa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoDespesa <> Nothing Then
            If Where_And = False Then
                SQL.AppendLine("WHERE    ")
                Where_And = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("PagamentoDeDespesa.No_Despesa=@NoDespesa")
        End If

        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Returns only BINARY_CHECKSUM(*) for the filtered rows. Comparing it with a No_CheckSum read
    ''' earlier shows whether the row changed in between.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoDespesa As Integer) As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   PagamentoDeDespesa")
        Dim Where_And As Boolean
        If CdPagamento <> Nothing Then
            If Where_And = False Then
                SQL.AppendLine("WHERE    ")
                Where_And = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("PagamentoDeDespesa.Cd_Pagamento=@CdPagamento")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If Where_And = False Then
                SQL.AppendLine("WHERE    ")
                Where_And = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("PagamentoDeDespesa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoDespesa <> Nothing Then
            If Where_And = False Then
                SQL.AppendLine("WHERE    ")
                Where_And = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("PagamentoDeDespesa.No_Despesa=@NoDespesa")
        End If

        Return SQL.ToString()

    End Function

#End Region

#Region "Salvar"

    ''' <summary>
    ''' Inserts all four columns. The parameter names carry underscores, unlike those of the select
    ''' builders.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("INSERT INTO PagamentoDeDespesa")
        SQL.AppendLine("           (Cd_Pagamento")
        SQL.AppendLine("           ,Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,No_Despesa)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_Pagamento")
        SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@No_Despesa)")
        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Only Ic_Sincronizado can change. The key columns appear only in the WHERE, so rows cannot
    ''' move to another key, and an unmatched key updates nothing.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("Update PagamentoDeDespesa")
        SQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("WHERE  Cd_Pagamento = @Cd_Pagamento")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_Despesa = @No_Despesa")
        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Every key condition is mandatory here, so a zero parameter matches only rows whose column
    ''' holds 0.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   PagamentoDeDespesa")
        SQL.AppendLine("WHERE  Cd_Pagamento = @Cd_Pagamento")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_Despesa = @No_Despesa")
        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Stores in No_CheckSumPAF a checksum of a fixed literal together with Ic_Sincronizado, so for
    ''' the keyed row the stored value depends only on that flag.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("Update PagamentoDeDespesa")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca', Ic_Sincronizado)")
        SQL.AppendLine("WHERE  Cd_Pagamento = @Cd_Pagamento")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_Despesa = @No_Despesa")
        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Writes the current row count into this table's CheckSumTabela entry. If there is no such
    ''' entry, nothing is stored.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM PagamentoDeDespesa)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'PagamentoDeDespesa'")
        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Returns the live count minus the stored count. Example: 8 rows against a stored 8 gives 0,
    ''' and one deletion since then gives -1. The result is NULL when CheckSumTabela lacks the
    ''' entry.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'PagamentoDeDespesa') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   PagamentoDeDespesa")
        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Recomputes the same expression used by _selectUpDateCheckSumDeRegistroPAFSQL and subtracts
    ''' it from the stored value. The result is 0 when Ic_Sincronizado still matches its value at
    ''' the last update, barring checksum collisions, and no row comes back when the key is absent.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca', Ic_Sincronizado)")
        SQL.AppendLine("FROM   PagamentoDeDespesa")
        SQL.AppendLine("WHERE  Cd_Pagamento = @Cd_Pagamento")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_Despesa = @No_Despesa")
        Return SQL.ToString()

    End Function
#End Region

End Class
