' Builds T-SQL command texts for the PagamentoDeConta table and for its checksum bookkeeping, each
' as a new string from a shared function. The select builders add one condition per nonzero filter
' argument, opening with WHERE and joining the rest with And. They name their parameters without
' underscores (@CdPagamento). The insert, update and delete texts use underscored names
' (@Cd_Pagamento) and the full key Cd_Pagamento, Cd_PessoaUsuaria, No_ContasAPagar, so the
' parameters bound to a command must follow the text it runs. A row count kept in CheckSumTabela
' is written by one text and compared with the live count by another.
Imports BriviLio.Comum
Imports System.Transactions
Imports FirebirdSql.Data.FirebirdClient
Imports Npgsql

''' <summary>
''' Holds no state: every member is a shared function that builds and returns a string, so the
''' functions can be called in any order, apart from the table-count update and validate pair, whose
''' result depends on when the update last ran.
''' </summary>
Friend Class PagamentoDeContaDALSQL

#Region "Consultar"

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New System.Text.StringBuilder()
        Return SQL.ToString()
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdFuncionario As Integer = Nothing, Optional ByVal CdPagamento As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal NoContasAPagar As Integer = Nothing) As String

        Dim SQL As New System.Text.StringBuilder()
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       PagamentoDeConta.Cd_Funcionario,")
        SQL.AppendLine("       PagamentoDeConta.Cd_Pagamento,")
        SQL.AppendLine("       PagamentoDeConta.Cd_PessoaUsuaria,")
        SQL.AppendLine("       PagamentoDeConta.Ic_Sincronizado,")
        SQL.AppendLine("       PagamentoDeConta.No_ContasAPagar,")
        ' BINARY_CHECKSUM(*) hashes every column of the row and is returned as the last column,
        ' after the five data columns, so a caller can compare it later to spot a changed row.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   PagamentoDeConta")
        ' Where_And starts False. The first matching filter writes WHERE and sets it, and each
        ' later one writes And instead. Every select builder in this class uses the same pattern.
        Dim Where_And As Boolean
        If CdFuncionario <> Nothing Then
            If Where_And = False Then
                SQL.AppendLine("WHERE    ")
                Where_And = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' Parameter names here have no underscore, unlike @Cd_Funcionario in the insert and
            ' update texts, so a command built from this string must bind @CdFuncionario.
            SQL.AppendLine("PagamentoDeConta.Cd_Funcionario=@CdFuncionario")
        End If

        If CdPagamento <> Nothing Then
            If Where_And = False Then
                SQL.AppendLine("WHERE    ")
                Where_And = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("PagamentoDeConta.Cd_Pagamento=@CdPagamento")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If Where_And = False Then
                SQL.AppendLine("WHERE    ")
                Where_And = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("PagamentoDeConta.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoContasAPagar <> Nothing Then
            If Where_And = False Then
                SQL.AppendLine("WHERE    ")
                Where_And = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("PagamentoDeConta.No_ContasAPagar=@NoContasAPagar")
        End If

        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Same columns as _consultarSQLSelect, but without a Cd_Funcionario filter. The ByRef
    ''' arguments are only read, never assigned. A zero argument drops its condition, so only when
    ''' all three are nonzero does the WHERE cover the full key used by the update and delete texts.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoContasAPagar As Integer) As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       PagamentoDeConta.Cd_Funcionario,")
        SQL.AppendLine("       PagamentoDeConta.Cd_Pagamento,")
        SQL.AppendLine("       PagamentoDeConta.Cd_PessoaUsuaria,")
        SQL.AppendLine("       PagamentoDeConta.Ic_Sincronizado,")
        SQL.AppendLine("       PagamentoDeConta.No_ContasAPagar,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   PagamentoDeConta")
        Dim Where_And As Boolean
        If CdPagamento <> Nothing Then
            If Where_And = False Then
                SQL.AppendLine("WHERE    ")
                Where_And = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("PagamentoDeConta.Cd_Pagamento=@CdPagamento")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If Where_And = False Then
                SQL.AppendLine("WHERE    ")
                Where_And = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("PagamentoDeConta.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoContasAPagar <> Nothing Then
            If Where_And = False Then
                SQL.AppendLine("WHERE    ")
                Where_And = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("PagamentoDeConta.No_ContasAPagar=@NoContasAPagar")
        End If

        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Lists Cd_PessoaUsuaria first and has no checksum column, so results read by position do not
    ''' line up with the ordinals of _obterSQLSelect.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoContasAPagar As Integer) As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       PagamentoDeConta.Cd_PessoaUsuaria,")
        SQL.AppendLine("       PagamentoDeConta.Cd_Funcionario,")
        SQL.AppendLine("       PagamentoDeConta.Cd_Pagamento,")
        SQL.AppendLine("       PagamentoDeConta.Ic_Sincronizado,")
        SQL.AppendLine("       PagamentoDeConta.No_ContasAPagar")
        SQL.AppendLine("FROM   PagamentoDeConta")
        Dim Where_And As Boolean
        If CdPagamento <> Nothing Then
            If Where_And = False Then
                SQL.AppendLine("WHERE    ")
                Where_And = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("PagamentoDeConta.Cd_Pagamento=@CdPagamento")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If Where_And = False Then
                SQL.AppendLine("WHERE    ")
                Where_And = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("PagamentoDeConta.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoContasAPagar <> Nothing Then
            If Where_And = False Then
                SQL.AppendLine("WHERE    ")
                Where_And = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("PagamentoDeConta.No_ContasAPagar=@NoContasAPagar")
        End If

        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Returns only the row checksum under the same filters. A caller can compare it with the
    ''' No_CheckSum read earlier through _obterSQLSelect without fetching the data columns again.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoContasAPagar As Integer) As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   PagamentoDeConta")
        Dim Where_And As Boolean
        If CdPagamento <> Nothing Then
            If Where_And = False Then
                SQL.AppendLine("WHERE    ")
                Where_And = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("PagamentoDeConta.Cd_Pagamento=@CdPagamento")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If Where_And = False Then
                SQL.AppendLine("WHERE    ")
                Where_And = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("PagamentoDeConta.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoContasAPagar <> Nothing Then
            If Where_And = False Then
                SQL.AppendLine("WHERE    ")
                Where_And = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("PagamentoDeConta.No_ContasAPagar=@NoContasAPagar")
        End If

        Return SQL.ToString()

    End Function

#End Region

#Region "Salvar"

    ''' <summary>
    ''' Writes all five columns from underscored parameters, so all five must be bound,
    ''' Ic_Sincronizado included.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("INSERT INTO PagamentoDeConta")
        SQL.AppendLine("           (Cd_Funcionario")
        SQL.AppendLine("           ,Cd_Pagamento")
        SQL.AppendLine("           ,Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,No_ContasAPagar)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_Funcionario")
        SQL.AppendLine("           ,@Cd_Pagamento")
        SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@No_ContasAPagar)")
        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Changes only Cd_Funcionario and Ic_Sincronizado. The three key columns appear only in the
    ''' WHERE, so this text cannot move a row to another key, and a key with no matching row updates
    ''' nothing.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("Update PagamentoDeConta")
        SQL.AppendLine("SET    Cd_Funcionario = @Cd_Funcionario")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("WHERE  Cd_Pagamento = @Cd_Pagamento")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_ContasAPagar = @No_ContasAPagar")
        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Unlike the select builders, no key condition is optional here. A zero parameter matches only
    ''' rows that store 0 in that column.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   PagamentoDeConta")
        SQL.AppendLine("WHERE  Cd_Pagamento = @Cd_Pagamento")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_ContasAPagar = @No_ContasAPagar")
        Return SQL.ToString()

    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("Update PagamentoDeConta")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        ' The WHERE uses the same full key as the update and delete texts, so it targets the same
        ' row those statements affect.
        SQL.AppendLine("WHERE  Cd_Pagamento = @Cd_Pagamento")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_ContasAPagar = @No_ContasAPagar")
        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Stores the current row count of PagamentoDeConta in this table's CheckSumTabela entry.
    ''' Example: after inserts bring the table to 12 rows, No_CheckSum becomes 12. If that entry
    ''' does not exist, the UPDATE changes nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM PagamentoDeConta)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'PagamentoDeConta'")
        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Returns the live count minus the stored No_CheckSum, so the result is 0 only while the count
    ''' matches the last run of _selectUpDateCheckSumDeTabelaPAFSQL. Example: 14 rows against a
    ''' stored 12 gives 2. If CheckSumTabela has no entry for the table, the subquery is NULL and so
    ''' is the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'PagamentoDeConta') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   PagamentoDeConta")
        Return SQL.ToString()

    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        ' Keyed by the same three underscored parameters as the update and delete texts.
        SQL.AppendLine("WHERE  Cd_Pagamento = @Cd_Pagamento")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_ContasAPagar = @No_ContasAPagar")
        Return SQL.ToString()

    End Function

#End Region

    ''' <summary>
    ''' Counts the PagamentoPorLanCcBancaria rows that point to the same No_LanCcBancaria as the row
    ''' for this user and payment, including that row itself. Example: three payments sharing one
    ''' bank entry give 3. The inner select is compared with =, so it must return at most one row.
    ''' If it returns none, the comparison is NULL and the count is 0.
    ''' </summary>
    Friend Shared Function _obterQuantidadePagamentoMesmoLancamentoBancarioSQL() As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("SELECT Isnull(COUNT(*),0) As Qt_PagamentoMesmoLancamentoBancario")
        SQL.AppendLine("FROM   PagamentoPorLanCcBancaria")
        SQL.AppendLine("WHERE  No_LanCcBancaria = (SELECT No_LanCcBancaria")
        SQL.AppendLine("                           FROM PagamentoPorLanCcBancaria")
        SQL.AppendLine("                           WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("                                  And Cd_Pagamento = @CdPagamento)")

        Return SQL.ToString()

    End Function


    ''' <summary>
    ''' Lists the person-ledger entries (number, date, history, value) behind each payment of one
    ''' account payable for one user. PagamentoDeConta joins Pagamento and PagamentoPorLanCcPessoa
    ''' on user and payment, and LanCcPessoa is matched on person, date and entry number. Inner
    ''' joins drop payments lacking any of these links, and a payment linked to several entries
    ''' yields one row per entry.
    ''' </summary>
    Friend Shared Function _consultarPagamentPorContaSQL() As String

        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("SELECT LanCcPessoa.No_LancamentoCcPessoa,")
        SQL.AppendLine("       Pagamento.Cd_Pagamento,")
        SQL.AppendLine("       LanCcPessoa.Dt_Lancamento,")
        SQL.AppendLine("       LanCcPessoa.Ds_Historico,")
        SQL.AppendLine("       LanCcPessoa.Vl_Lancamento")
        SQL.AppendLine("FROM   PagamentoDeConta")
        SQL.AppendLine("       INNER JOIN Pagamento On Pagamento.Cd_PessoaUsuaria = PagamentoDeConta.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And Pagamento.Cd_Pagamento = PagamentoDeConta.Cd_Pagamento")
        SQL.AppendLine("       INNER JOIN PagamentoPorLanCcPessoa On PagamentoPorLanCcPessoa.Cd_PessoaUsuaria = PagamentoDeConta.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And PagamentoPorLanCcPessoa.Cd_Pagamento = PagamentoDeConta.Cd_Pagamento")
        SQL.AppendLine("       INNER JOIN LanCcPessoa On LanCcPessoa.Cd_Pessoa = PagamentoPorLanCcPessoa.Cd_Pessoa")
        SQL.AppendLine("                  And LanCcPessoa.Dt_Lancamento = PagamentoPorLanCcPessoa.Dt_Lancamento")
        SQL.AppendLine("                  And LanCcPessoa.No_LancamentoCcPessoa = PagamentoPorLanCcPessoa.No_LancamentoCcPessoa")
        SQL.AppendLine("WHERE PagamentoDeConta.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And PagamentoDeConta.No_ContasAPagar = @NoContasAPagar")

        Return SQL.ToString()

    End Function

End Class
