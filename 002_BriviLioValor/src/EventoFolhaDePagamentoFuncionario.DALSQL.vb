' Builds the SQL text that the data layer runs against the EventoFolhaDePagamentoFuncionario
' table: filtered reads joined to Pessoa, EventoFolhaDePagamento and ContaGerencial, an existence
' read, a checksum read, and insert, update and delete by the four key columns. The select
' builders share one pattern: each nonzero argument adds a condition that names a parameter, and a
' local flag chooses between WHERE and And. The caller has to bind a value for every parameter the
' returned text names. Other builders return the text for totals, a count from Recebimento, a
' check for payments already made or entries already reconciled, and the row and table checksums
' kept in CheckSumTabela and No_CheckSumPAF.
Imports System.Text

''' <summary>
''' Every member is Shared and only assembles a string. No method opens a connection or runs a
''' command, so the caller does the execution.
''' </summary>
Friend Class EventoFolhaDePagamentoFuncionarioDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New StringBuilder

        Return SQL.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdContaAReceber As Integer = 0, Optional ByVal CdContaGerencial As Integer = 0, Optional ByVal CdEventoFolhaDePagamento As Integer = 0, Optional ByVal CdFolhaDePagamento As Integer = 0, Optional ByVal CdFuncionario As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdSeqDespesa As Integer = 0, Optional ByVal NoItemDespesa As Integer = 0, Optional ByVal NoRecebimento As Integer = 0) As String
        Dim SQL As New StringBuilder

        ' DISTINCT removes duplicate result rows. The joins below match on the key columns, so
        ' duplicates would only appear if a joined table held repeated keys.
        SQL.AppendLine("SELECT Distinct")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.Cd_ContaAReceber,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.Cd_ContaGerencial,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.Cd_EventoFolhaDePagamento,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.Cd_FolhaDePagamento,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.Cd_Funcionario,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.Ic_Sincronizado,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.No_Recebimento,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.Vl_Evento,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.No_ItemDespesa,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.Cd_SeqDespesa,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.Vl_Sistema,")
        SQL.AppendLine("       Pessoa.Nm_Pessoa,")
        SQL.AppendLine("       ContaGerencial.Nm_ContaGerencial,")
        SQL.AppendLine("       EventoFolhaDePagamento.Nm_EventoFolhaDePagamento,")
        SQL.AppendLine("       EventoFolhaDePagamento.No_TipoEventoFolhaDePagamento,")
        ' BINARY_CHECKSUM(*) covers the columns of the whole FROM clause, joined tables included.
        ' A change to the joined Pessoa or ContaGerencial data also changes No_CheckSum.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   EventoFolhaDePagamentoFuncionario")
        ' These are inner joins. A row whose Cd_Funcionario has no Pessoa row, or whose event has
        ' no EventoFolhaDePagamento row for the same Cd_PessoaUsuaria, is left out of the result.
        SQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = EventoFolhaDePagamentoFuncionario.Cd_Funcionario")
        SQL.AppendLine("       INNER JOIN EventoFolhaDePagamento On EventoFolhaDePagamento.Cd_PessoaUsuaria = EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria")
        SQL.AppendLine("                                        And EventoFolhaDePagamento.Cd_EventoFolhaDePagamento = EventoFolhaDePagamentoFuncionario.Cd_EventoFolhaDePagamento")
        ' This is a left join. Rows with a null or unmatched Cd_ContaGerencial are still returned,
        ' with Nm_ContaGerencial as null.
        SQL.AppendLine("       LEFT JOIN ContaGerencial On ContaGerencial.Cd_PessoaUsuaria = EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria")
        SQL.AppendLine("                               And ContaGerencial.Cd_ContaGerencial = EventoFolhaDePagamentoFuncionario.Cd_ContaGerencial")
        ' The flag starts as False, so the first condition added writes WHERE. Every later
        ' condition writes And and then its own line.
        Dim primeiroFiltro As Boolean

        ' For example, with only CdFuncionario = 7 and CdPessoaUsuaria = 3, the text ends in
        ' "WHERE", the Cd_Funcionario=@CdFuncionario line, "And", and the
        ' Cd_PessoaUsuaria=@CdPessoaUsuaria line. The conditions always appear in the order of the
        ' If blocks, whatever order the caller passes the arguments in.
        If CdContaAReceber <> 0 Then
            If Not primeiroFiltro Then
                SQL.AppendLine("WHERE    ")
                primeiroFiltro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("EventoFolhaDePagamentoFuncionario.Cd_ContaAReceber=@CdContaAReceber")
        End If
        If CdContaGerencial <> 0 Then
            If Not primeiroFiltro Then
                SQL.AppendLine("WHERE    ")
                primeiroFiltro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("EventoFolhaDePagamentoFuncionario.Cd_ContaGerencial=@CdContaGerencial")
        End If
        If CdEventoFolhaDePagamento <> 0 Then
            If Not primeiroFiltro Then
                SQL.AppendLine("WHERE    ")
                primeiroFiltro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("EventoFolhaDePagamentoFuncionario.Cd_EventoFolhaDePagamento=@CdEventoFolhaDePagamento")
        End If
        If CdFolhaDePagamento <> 0 Then
            If Not primeiroFiltro Then
                SQL.AppendLine("WHERE    ")
                primeiroFiltro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("EventoFolhaDePagamentoFuncionario.Cd_FolhaDePagamento=@CdFolhaDePagamento")
        End If
        If CdFuncionario <> 0 Then
            If Not primeiroFiltro Then
                SQL.AppendLine("WHERE    ")
                primeiroFiltro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("EventoFolhaDePagamentoFuncionario.Cd_Funcionario=@CdFuncionario")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not primeiroFiltro Then
                SQL.AppendLine("WHERE    ")
                primeiroFiltro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdSeqDespesa <> 0 Then
            If Not primeiroFiltro Then
                SQL.AppendLine("WHERE    ")
                primeiroFiltro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("EventoFolhaDePagamentoFuncionario.Cd_SeqDespesa=@CdSeqDespesa")
        End If
        If NoItemDespesa <> 0 Then
            If Not primeiroFiltro Then
                SQL.AppendLine("WHERE    ")
                primeiroFiltro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("EventoFolhaDePagamentoFuncionario.No_ItemDespesa=@NoItemDespesa")
        End If
        If NoRecebimento <> 0 Then
            If Not primeiroFiltro Then
                SQL.AppendLine("WHERE    ")
                primeiroFiltro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("EventoFolhaDePagamentoFuncionario.No_Recebimento=@NoRecebimento")
        End If


        ' If every argument is 0, no WHERE is appended and the statement returns every row that
        ' survives the joins.
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Builds the same select as the filtered read, restricted to the four key columns. The
    ''' arguments are passed ByRef but are only read, never assigned. A zero key drops its
    ''' condition, so passing all four keys is what narrows the result to one record.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdEventoFolhaDePagamento As Integer, ByRef CdFolhaDePagamento As Integer, ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT Distinct")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.Cd_ContaAReceber,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.Cd_ContaGerencial,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.Cd_EventoFolhaDePagamento,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.Cd_FolhaDePagamento,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.Cd_Funcionario,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.Ic_Sincronizado,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.No_Recebimento,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.Vl_Evento,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.No_ItemDespesa,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.Cd_SeqDespesa,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.Vl_Sistema,")
        SQL.AppendLine("       Pessoa.Nm_Pessoa,")
        SQL.AppendLine("       ContaGerencial.Nm_ContaGerencial,")
        SQL.AppendLine("       EventoFolhaDePagamento.Nm_EventoFolhaDePagamento,")
        SQL.AppendLine("       EventoFolhaDePagamento.No_TipoEventoFolhaDePagamento,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   EventoFolhaDePagamentoFuncionario")
        SQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = EventoFolhaDePagamentoFuncionario.Cd_Funcionario")
        SQL.AppendLine("       INNER JOIN EventoFolhaDePagamento On EventoFolhaDePagamento.Cd_PessoaUsuaria = EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria")
        SQL.AppendLine("                                        And EventoFolhaDePagamento.Cd_EventoFolhaDePagamento = EventoFolhaDePagamentoFuncionario.Cd_EventoFolhaDePagamento")
        SQL.AppendLine("       LEFT JOIN ContaGerencial On ContaGerencial.Cd_PessoaUsuaria = EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria")
        SQL.AppendLine("                               And ContaGerencial.Cd_ContaGerencial = EventoFolhaDePagamentoFuncionario.Cd_ContaGerencial")
        Dim primeiroFiltro As Boolean
        If CdEventoFolhaDePagamento <> 0 Then
            If Not primeiroFiltro Then
                SQL.AppendLine("WHERE    ")
                primeiroFiltro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("EventoFolhaDePagamentoFuncionario.Cd_EventoFolhaDePagamento=@CdEventoFolhaDePagamento")
        End If
        If CdFolhaDePagamento <> 0 Then
            If Not primeiroFiltro Then
                SQL.AppendLine("WHERE    ")
                primeiroFiltro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("EventoFolhaDePagamentoFuncionario.Cd_FolhaDePagamento=@CdFolhaDePagamento")
        End If
        If CdFuncionario <> 0 Then
            If Not primeiroFiltro Then
                SQL.AppendLine("WHERE    ")
                primeiroFiltro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("EventoFolhaDePagamentoFuncionario.Cd_Funcionario=@CdFuncionario")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not primeiroFiltro Then
                SQL.AppendLine("WHERE    ")
                primeiroFiltro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Reads only the base table, with no joins. A record is therefore found here even when its
    ''' Pessoa or EventoFolhaDePagamento row is missing, while the joined read would not return it.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdEventoFolhaDePagamento As Integer, ByRef CdFolhaDePagamento As Integer, ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim SQL As New StringBuilder

        ' There is no DISTINCT and no checksum column. The caller gets the stored columns exactly
        ' as they are in the table.
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.Cd_ContaAReceber,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.Cd_ContaGerencial,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.Cd_EventoFolhaDePagamento,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.Cd_FolhaDePagamento,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.Cd_Funcionario,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.Ic_Sincronizado,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.No_Recebimento,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.Vl_Evento,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.No_ItemDespesa,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.Cd_SeqDespesa,")
        SQL.AppendLine("       EventoFolhaDePagamentoFuncionario.Vl_Sistema")
        SQL.AppendLine("FROM   EventoFolhaDePagamentoFuncionario")
        Dim primeiroFiltro As Boolean
        If CdEventoFolhaDePagamento <> 0 Then
            If Not primeiroFiltro Then
                SQL.AppendLine("WHERE    ")
                primeiroFiltro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("EventoFolhaDePagamentoFuncionario.Cd_EventoFolhaDePagamento=@CdEventoFolhaDePagamento")
        End If
        If CdFolhaDePagamento <> 0 Then
            If Not primeiroFiltro Then
                SQL.AppendLine("WHERE    ")
                primeiroFiltro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("EventoFolhaDePagamentoFuncionario.Cd_FolhaDePagamento=@CdFolhaDePagamento")
        End If
        If CdFuncionario <> 0 Then
            If Not primeiroFiltro Then
                SQL.AppendLine("WHERE    ")
                primeiroFiltro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("EventoFolhaDePagamentoFuncionario.Cd_Funcionario=@CdFuncionario")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not primeiroFiltro Then
                SQL.AppendLine("WHERE    ")
                primeiroFiltro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' The FROM clause and joins repeat those of the joined read. For an unchanged record, the
    ''' checksum returned here therefore equals the No_CheckSum column that read produced.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdEventoFolhaDePagamento As Integer, ByRef CdFolhaDePagamento As Integer, ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   EventoFolhaDePagamentoFuncionario")
        SQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = EventoFolhaDePagamentoFuncionario.Cd_Funcionario")
        SQL.AppendLine("       INNER JOIN EventoFolhaDePagamento On EventoFolhaDePagamento.Cd_PessoaUsuaria = EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria")
        SQL.AppendLine("                                        And EventoFolhaDePagamento.Cd_EventoFolhaDePagamento = EventoFolhaDePagamentoFuncionario.Cd_EventoFolhaDePagamento")
        SQL.AppendLine("       LEFT JOIN ContaGerencial On ContaGerencial.Cd_PessoaUsuaria = EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria")
        SQL.AppendLine("                               And ContaGerencial.Cd_ContaGerencial = EventoFolhaDePagamentoFuncionario.Cd_ContaGerencial")
        ' The filter assembly is the same as in the other selects. With all four keys at 0, one
        ' checksum row is returned for every joined record.
        Dim primeiroFiltro As Boolean
        If CdEventoFolhaDePagamento <> 0 Then
            If Not primeiroFiltro Then
                SQL.AppendLine("WHERE    ")
                primeiroFiltro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("EventoFolhaDePagamentoFuncionario.Cd_EventoFolhaDePagamento=@CdEventoFolhaDePagamento")
        End If
        If CdFolhaDePagamento <> 0 Then
            If Not primeiroFiltro Then
                SQL.AppendLine("WHERE    ")
                primeiroFiltro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("EventoFolhaDePagamentoFuncionario.Cd_FolhaDePagamento=@CdFolhaDePagamento")
        End If
        If CdFuncionario <> 0 Then
            If Not primeiroFiltro Then
                SQL.AppendLine("WHERE    ")
                primeiroFiltro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("EventoFolhaDePagamentoFuncionario.Cd_Funcionario=@CdFuncionario")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not primeiroFiltro Then
                SQL.AppendLine("WHERE    ")
                primeiroFiltro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("EventoFolhaDePagamentoFuncionario.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQL.ToString
    End Function

    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("INSERT INTO EventoFolhaDePagamentoFuncionario")
        SQL.AppendLine("           (Cd_ContaAReceber")
        SQL.AppendLine("           ,Cd_ContaGerencial")
        SQL.AppendLine("           ,Cd_EventoFolhaDePagamento")
        SQL.AppendLine("           ,Cd_FolhaDePagamento")
        SQL.AppendLine("           ,Cd_Funcionario")
        SQL.AppendLine("           ,Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,No_Recebimento")
        SQL.AppendLine("           ,Vl_Evento")
        SQL.AppendLine("           ,No_ItemDespesa")
        SQL.AppendLine("           ,Cd_SeqDespesa")
        SQL.AppendLine("           ,Vl_Sistema)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_ContaAReceber")
        SQL.AppendLine("           ,@Cd_ContaGerencial")
        SQL.AppendLine("           ,@Cd_EventoFolhaDePagamento")
        SQL.AppendLine("           ,@Cd_FolhaDePagamento")
        SQL.AppendLine("           ,@Cd_Funcionario")
        SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@No_Recebimento")
        SQL.AppendLine("           ,@Vl_Evento")
        SQL.AppendLine("           ,@No_ItemDespesa")
        SQL.AppendLine("           ,@Cd_SeqDespesa")
        SQL.AppendLine("           ,@Vl_Sistema)")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Only the eight non-key columns are in SET. Changing any of the four key columns of an
    ''' existing record is not possible through this statement.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("Update EventoFolhaDePagamentoFuncionario")
        SQL.AppendLine("SET    Cd_ContaAReceber = @Cd_ContaAReceber")
        SQL.AppendLine("      ,Cd_ContaGerencial = @Cd_ContaGerencial")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,No_Recebimento = @No_Recebimento")
        SQL.AppendLine("      ,Vl_Evento = @Vl_Evento")
        SQL.AppendLine("      ,No_ItemDespesa = @No_ItemDespesa")
        SQL.AppendLine("      ,Cd_SeqDespesa = @Cd_SeqDespesa")
        SQL.AppendLine("      ,Vl_Sistema = @Vl_Sistema")
        ' All four key conditions are always present. At most the one record identified by the
        ' full key is updated, and none is updated if any key value does not match.
        SQL.AppendLine("WHERE  Cd_EventoFolhaDePagamento = @Cd_EventoFolhaDePagamento")
        SQL.AppendLine("       And Cd_FolhaDePagamento = @Cd_FolhaDePagamento")
        SQL.AppendLine("       And Cd_Funcionario = @Cd_Funcionario")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Deletes by the same four-column key as the update, using the underscore parameter names.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   EventoFolhaDePagamentoFuncionario")
        SQL.AppendLine("WHERE  Cd_EventoFolhaDePagamento = @Cd_EventoFolhaDePagamento")
        SQL.AppendLine("       And Cd_FolhaDePagamento = @Cd_FolhaDePagamento")
        SQL.AppendLine("       And Cd_Funcionario = @Cd_Funcionario")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' The text is returned as Object. COUNT(No_Recebimento) counts only non-null values and gives
    ''' 0 when no Recebimento row matches the user and receivable account.
    ''' </summary>
    Friend Shared Function SelectQtRecebimento() As Object
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("Select Count(No_Recebimento) As QtRecebimento")
        SQL.AppendLine("From   Recebimento")
        SQL.AppendLine("Where  Cd_PessoaUsuaria =@CdPessoaUsuaria")
        SQL.AppendLine("       And Cd_ContaAReceber =@CdContaAReceber")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' SUM returns NULL, not 0, when no row matches. Callers reading VlTotal must allow for a null
    ''' result.
    ''' </summary>
    Friend Shared Function SelectTotalDaDespesaNoEventoFolhaDePagamentoFuncionario() As Object
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("Select Sum(Vl_Evento) As VlTotal")
        SQL.AppendLine("From   EventoFolhaDePagamentoFuncionario")
        SQL.AppendLine("Where  Cd_PessoaUsuaria =@CdPessoaUsuaria")
        SQL.AppendLine("       And Cd_FolhaDePagamento =@CdFolhaDePagamento")
        ' Only events with a Cd_ContaGerencial count toward the total. Rows with a null account
        ' add nothing.
        SQL.AppendLine("       And Not Cd_ContaGerencial Is Null")
        Return SQL.ToString
    End Function


    Friend Shared Function ValidarAlteracaoExclusaoDaDespesaSQL(ByVal CdPessoaUsuaria As Integer, ByVal CdFolhaDePagamento As Integer, Optional CdFuncionario As Integer = 0) As String
        Dim SQL As New System.Text.StringBuilder
        ' First branch: one message row for each accounts-payable entry of the payroll with a
        ' nonzero Vl_Pagamentos. The entry is reached through
        ' FolhaDePagamentoFuncionario.No_ContasAPagar.
        SQL.AppendLine("SELECT 'Já houve pagamento para a conta: ' + Convert(Varchar,ContaAPagar.No_ContasAPagar) As Ds_ValidacaoAlteração")
        SQL.AppendLine("FROM   ContaAPagar")
        SQL.AppendLine("       INNER JOIN FolhaDePagamentoFuncionario On FolhaDePagamentoFuncionario.No_ContasAPagar = ContaAPagar.No_ContasAPagar")
        SQL.AppendLine("WHERE  FolhaDePagamentoFuncionario.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        SQL.AppendLine("       And FolhaDePagamentoFuncionario.Cd_FolhaDePagamento  =@CdFolhaDePagamento")
        ' The employee condition is added only when CdFuncionario is nonzero, and only to this
        ' first branch. The two later branches always check the whole payroll.
        If CdFuncionario <> 0 Then SQL.AppendLine("       And FolhaDePagamentoFuncionario.Cd_Funcionario  = @CdFuncionario")
        SQL.AppendLine("       And ContaAPagar.Vl_Pagamentos <> 0")

        ' UNION removes duplicate message rows. The same account or bank entry found through more
        ' than one path appears only once.
        SQL.AppendLine("UNION")
        ' Second branch: follows Despesa to PagamentoDeDespesa, Pagamento,
        ' PagamentoPorLanCcBancaria and LanCcBancaria. It then reaches the payroll through
        ' FolhaDePagamento.No_Despesa. Its message starts with a comma so it can be appended after
        ' another message.
        SQL.AppendLine("SELECT ', A contrapartida, lançamento bancário:' + Convert(Varchar,LanCcBancaria.No_LanCcBancaria) + ' já foi conciliado' As Ds_ValidacaoAlteração")
        SQL.AppendLine("FROM   Despesa")
        SQL.AppendLine("       INNER JOIN PagamentoDeDespesa ON PagamentoDeDespesa.Cd_PessoaUsuaria = Despesa.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And PagamentoDeDespesa.No_Despesa = Despesa.No_Despesa")
        SQL.AppendLine("       INNER JOIN Pagamento ON Pagamento.Cd_PessoaUsuaria = PagamentoDeDespesa.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And Pagamento.Cd_Pagamento = PagamentoDeDespesa.Cd_Pagamento")
        SQL.AppendLine("       INNER JOIN PagamentoPorLanCcBancaria ON PagamentoPorLanCcBancaria.Cd_PessoaUsuaria = Pagamento.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And PagamentoPorLanCcBancaria.Cd_Pagamento = Pagamento.Cd_Pagamento")
        SQL.AppendLine("       INNER JOIN LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = PagamentoPorLanCcBancaria.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And LanCcBancaria.No_LanCcBancaria = PagamentoPorLanCcBancaria.No_LanCcBancaria")
        SQL.AppendLine("       INNER JOIN FolhaDePagamento ON FolhaDePagamento.Cd_PessoaUsuaria = Despesa.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And FolhaDePagamento.No_Despesa  = Despesa.No_Despesa")
        SQL.AppendLine("Where FolhaDePagamento.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        SQL.AppendLine("      And FolhaDePagamento.Cd_FolhaDePagamento =@CdFolhaDePagamento")
        ' IsNull treats a null Ic_Conciliado as 0. Only entries with an explicit nonzero flag
        ' produce a message.
        SQL.AppendLine("      And IsNull(LanCcBancaria.Ic_Conciliado,0) <> 0")

        SQL.AppendLine("UNION")
        ' Third branch: the same path as the bank branch, ending at PagamentoPorCaixa and
        ' LanCaixaGeral instead. It reports cash-book entries of the payroll's expense that are
        ' marked as reconciled.
        SQL.AppendLine("SELECT ', A contrapartida, lançamento no caixa geral:' + Convert(Varchar,LanCaixaGeral.No_LancamentoCaixaGeral) + ' já foi conciliado' As Ds_ValidacaoAlteração")
        SQL.AppendLine("FROM    Despesa")
        SQL.AppendLine("        INNER JOIN PagamentoDeDespesa ON PagamentoDeDespesa.Cd_PessoaUsuaria = Despesa.Cd_PessoaUsuaria")
        SQL.AppendLine("                   And PagamentoDeDespesa.No_Despesa = Despesa.No_Despesa")
        SQL.AppendLine("        INNER JOIN Pagamento ON Pagamento.Cd_PessoaUsuaria = PagamentoDeDespesa.Cd_PessoaUsuaria")
        SQL.AppendLine("                   And Pagamento.Cd_Pagamento = PagamentoDeDespesa.Cd_Pagamento")
        SQL.AppendLine("        INNER JOIN PagamentoPorCaixa ON PagamentoPorCaixa.Cd_PessoaUsuaria = Pagamento.Cd_PessoaUsuaria")
        SQL.AppendLine("                   And PagamentoPorCaixa.Cd_Pagamento = Pagamento.Cd_Pagamento")
        SQL.AppendLine("        INNER JOIN LanCaixaGeral ON LanCaixaGeral.Cd_PessoaUsuaria = PagamentoPorCaixa.Cd_PessoaUsuaria")
        SQL.AppendLine("                   And LanCaixaGeral.No_LancamentoCaixaGeral = PagamentoPorCaixa.No_LancamentoCaixaGeral")
        SQL.AppendLine("        INNER JOIN FolhaDePagamento ON FolhaDePagamento.Cd_PessoaUsuaria = Despesa.Cd_PessoaUsuaria")
        SQL.AppendLine("                   And FolhaDePagamento.No_Despesa  = Despesa.No_Despesa")
        SQL.AppendLine("Where FolhaDePagamento.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        SQL.AppendLine("                   And FolhaDePagamento.Cd_FolhaDePagamento =@CdFolhaDePagamento")
        SQL.AppendLine("                   And IsNull(LanCaixaGeral.Ic_Conciliado,0) <> 0")

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Builds an update that writes No_CheckSumPAF from a BINARY_CHECKSUM over fields of the same
    ''' record. The record is chosen by the four key parameters, with the underscore names used by
    ''' insert and update.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update EventoFolhaDePagamentoFuncionario")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Cd_ContaAReceber")
        SQL.AppendLine("      ,Cd_ContaGerencial")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,Vl_Evento")
        SQL.AppendLine("WHERE  Cd_EventoFolhaDePagamento = @Cd_EventoFolhaDePagamento")
        SQL.AppendLine("       And Cd_FolhaDePagamento = @Cd_FolhaDePagamento")
        SQL.AppendLine("       And Cd_Funcionario = @Cd_Funcionario")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Stores the current row count of EventoFolhaDePagamentoFuncionario as No_CheckSum in the
    ''' CheckSumTabela row named for this table. If no such row exists, nothing is updated.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("UPDATE CheckSumTabela")
        ' COUNT(*) never yields null, so the stored value is the plain row count. For example, a
        ' table of 120 records stores 120.
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM EventoFolhaDePagamentoFuncionario)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'EventoFolhaDePagamentoFuncionario'")

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Returns the current row count minus the count stored by the table checksum update. For
    ''' example, 123 records against a stored 120 gives Qt_DiferencaCheckSum = 3, while an unchanged
    ''' table gives 0.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder

        ' If CheckSumTabela has no row for this table, the subquery is null and so is the
        ' difference. A null result is therefore distinct from 0.
        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'EventoFolhaDePagamentoFuncionario') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM EventoFolhaDePagamentoFuncionario")

        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Returns the stored No_ChecksumPAF minus a BINARY_CHECKSUM over the same fields the record
    ''' checksum update uses. It applies to the record matched by the four key parameters. A result
    ''' of 0 means the stored and recomputed values agree.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Cd_ContaAReceber")
        SQL.AppendLine("      ,Cd_ContaGerencial")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,Vl_Evento")
        SQL.AppendLine("WHERE  Cd_EventoFolhaDePagamento = @Cd_EventoFolhaDePagamento")
        SQL.AppendLine("       And Cd_FolhaDePagamento = @Cd_FolhaDePagamento")
        SQL.AppendLine("       And Cd_Funcionario = @Cd_Funcionario")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SQL.ToString
    End Function

End Class
