' Builds SQL Server statement text for LogLiberacaoBico, whose rows are keyed by Cd_PessoaUsuaria
' plus No_Liberacao. Selects use the same optional-filter pattern as the other builders and read
' With (NoLock). Four further methods maintain and check two integrity markers. One is a per-row
' BINARY_CHECKSUM stored in No_CheckSumPAF; the other is the table's row count stored in
' CheckSumTabela. The validation queries report a zero difference only when the matching update
' ran after the last change to those columns or to the row count. Writes through the insert,
' update or delete text make them report a difference until then.
Imports BriviLio.Valor.Comum

Class LogLiberacaoBicoDALSQL

#Region "Consultar"
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New Text.StringBuilder
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Zero, or an omitted argument (Nothing is 0 for Int32), drops that condition. Example:
    ''' CdPessoaUsuaria 3 with NoLiberacao 0 returns every release of that user, while both non-zero
    ''' narrows to one key.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Int32 = Nothing, _
                                                Optional NoLiberacao As Int32 = Nothing) As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       LogLiberacaoBico.Cd_Bico,")
        sql.AppendLine("       LogLiberacaoBico.Cd_Caixa,")
        sql.AppendLine("       LogLiberacaoBico.Cd_Funcionario,")
        sql.AppendLine("       LogLiberacaoBico.Cd_PessoaUsuaria,")
        sql.AppendLine("       LogLiberacaoBico.Cd_Veiculo,")
        sql.AppendLine("       LogLiberacaoBico.Dt_Liberacao,")
        sql.AppendLine("       LogLiberacaoBico.Ic_BaixaAutomatica,")
        sql.AppendLine("       LogLiberacaoBico.No_Liberacao,")
        sql.AppendLine("       LogLiberacaoBico.No_TipoHardware,")
        sql.AppendLine("       LogLiberacaoBico.No_TipoPagamento,")
        sql.AppendLine("       LogLiberacaoBico.No_TipoVencimento,")
        ' Ic_Sincronizado is read here but is not written by the insert or update in this class.
        sql.AppendLine("       LogLiberacaoBico.Ic_Sincronizado,")
        ' BINARY_CHECKSUM(*) covers every column of the table, including No_CheckSumPAF. Running
        ' the record checksum update therefore also changes the No_CheckSum read here.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ' The NoLock hint reads without shared locks. The query does not wait on writers and can
        ' return rows from transactions that have not committed.
        sql.AppendLine("FROM   LogLiberacaoBico With (NoLock)")
        Dim Diretiva As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogLiberacaoBico.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoLiberacao <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogLiberacaoBico.No_Liberacao=@NoLiberacao")
        End If
        Return sql.ToString
    End Function

#End Region

#Region "Consultar"
    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect with both keys required; the ByRef values are
    ''' only read, and a zero still removes its condition.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, _
                                            ByRef NoLiberacao As Int32) As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       LogLiberacaoBico.Cd_Bico,")
        sql.AppendLine("       LogLiberacaoBico.Cd_Caixa,")
        sql.AppendLine("       LogLiberacaoBico.Cd_Funcionario,")
        sql.AppendLine("       LogLiberacaoBico.Cd_PessoaUsuaria,")
        sql.AppendLine("       LogLiberacaoBico.Cd_Veiculo,")
        sql.AppendLine("       LogLiberacaoBico.Dt_Liberacao,")
        sql.AppendLine("       LogLiberacaoBico.Ic_BaixaAutomatica,")
        sql.AppendLine("       LogLiberacaoBico.No_Liberacao,")
        sql.AppendLine("       LogLiberacaoBico.No_TipoHardware,")
        sql.AppendLine("       LogLiberacaoBico.No_TipoPagamento,")
        sql.AppendLine("       LogLiberacaoBico.No_TipoVencimento,")
        sql.AppendLine("       LogLiberacaoBico.Ic_Sincronizado,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   LogLiberacaoBico With (NoLock)")
        Dim Diretiva As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogLiberacaoBico.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoLiberacao <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogLiberacaoBico.No_Liberacao=@NoLiberacao")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Has the same filters without No_CheckSum or Ic_Sincronizado. Cd_PessoaUsuaria comes first
    ''' here, so a caller reading columns by position must follow this order, not that of the other
    ''' selects.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, _
                                            ByRef NoLiberacao As Int32) As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       LogLiberacaoBico.Cd_PessoaUsuaria,")
        sql.AppendLine("       LogLiberacaoBico.Cd_Bico,")
        sql.AppendLine("       LogLiberacaoBico.Cd_Caixa,")
        sql.AppendLine("       LogLiberacaoBico.Cd_Funcionario,")
        sql.AppendLine("       LogLiberacaoBico.Cd_Veiculo,")
        sql.AppendLine("       LogLiberacaoBico.Dt_Liberacao,")
        sql.AppendLine("       LogLiberacaoBico.Ic_BaixaAutomatica,")
        sql.AppendLine("       LogLiberacaoBico.No_Liberacao,")
        sql.AppendLine("       LogLiberacaoBico.No_TipoHardware,")
        sql.AppendLine("       LogLiberacaoBico.No_TipoPagamento,")
        sql.AppendLine("       LogLiberacaoBico.No_TipoVencimento")
        sql.AppendLine("FROM   LogLiberacaoBico With (NoLock)")
        Dim Diretiva As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogLiberacaoBico.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoLiberacao <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogLiberacaoBico.No_Liberacao=@NoLiberacao")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns only the whole-row checksum under the same filters and lock hint, for comparison
    ''' with an earlier No_CheckSum.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, _
                                            ByRef NoLiberacao As Int32) As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   LogLiberacaoBico With (NoLock)")
        Dim Diretiva As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogLiberacaoBico.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoLiberacao <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogLiberacaoBico.No_Liberacao=@NoLiberacao")
        End If
        Return sql.ToString
    End Function

#End Region

#Region "Inserir"
    ''' <summary>
    ''' Ic_Sincronizado and No_CheckSumPAF are not listed, so their values after insert come from
    ''' the table definition. The new row passes the record validation only after
    ''' _selectUpDateCheckSumDeRegistroPAFSQL runs for its key. It passes the table validation only
    ''' after _selectUpDateCheckSumDeTabelaPAFSQL runs.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("INSERT INTO LogLiberacaoBico")
        sql.AppendLine("           (Cd_Bico")
        sql.AppendLine("           ,Cd_Caixa")
        sql.AppendLine("           ,Cd_Funcionario")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Veiculo")
        sql.AppendLine("           ,Dt_Liberacao")
        sql.AppendLine("           ,Ic_BaixaAutomatica")
        sql.AppendLine("           ,No_Liberacao")
        sql.AppendLine("           ,No_TipoHardware")
        sql.AppendLine("           ,No_TipoPagamento")
        sql.AppendLine("           ,No_TipoVencimento)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_Bico")
        sql.AppendLine("           ,@Cd_Caixa")
        sql.AppendLine("           ,@Cd_Funcionario")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Cd_Veiculo")
        sql.AppendLine("           ,@Dt_Liberacao")
        sql.AppendLine("           ,@Ic_BaixaAutomatica")
        sql.AppendLine("           ,@No_Liberacao")
        sql.AppendLine("           ,@No_TipoHardware")
        sql.AppendLine("           ,@No_TipoPagamento")
        sql.AppendLine("           ,@No_TipoVencimento)")
        Return sql.ToString
    End Function
#End Region

#Region "Alterar"
    ''' <summary>
    ''' The key columns appear only in WHERE. Every SET column except the keys is inside the record
    ''' checksum, so the stored No_CheckSumPAF goes stale until the record checksum update runs for
    ''' this key.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("Update LogLiberacaoBico")
        sql.AppendLine("SET    Cd_Bico = @Cd_Bico")
        sql.AppendLine("      ,Cd_Caixa = @Cd_Caixa")
        sql.AppendLine("      ,Cd_Funcionario = @Cd_Funcionario")
        sql.AppendLine("      ,Cd_Veiculo = @Cd_Veiculo")
        sql.AppendLine("      ,Dt_Liberacao = @Dt_Liberacao")
        sql.AppendLine("      ,Ic_BaixaAutomatica = @Ic_BaixaAutomatica")
        sql.AppendLine("      ,No_TipoHardware = @No_TipoHardware")
        sql.AppendLine("      ,No_TipoPagamento = @No_TipoPagamento")
        sql.AppendLine("      ,No_TipoVencimento = @No_TipoVencimento")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And No_Liberacao = @No_Liberacao")
        Return sql.ToString
    End Function
#End Region

#Region "Deletar"
    ''' <summary>
    ''' Each deleted row lowers the live count. Example: stored count 10, one delete leaves 9 rows,
    ''' so the table validation returns -1 until the table checksum update runs again.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   LogLiberacaoBico")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And No_Liberacao = @No_Liberacao")
        Return Sql.ToString
    End Function
#End Region

    ''' <summary>
    ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM of a fixed string literal plus nine columns for
    ''' one key. The key columns and Ic_Sincronizado are not included, so changing them leaves this
    ''' value unaffected. The argument list, order and literal must stay identical to those in
    ''' _selectValidarCheckSumDeRegistroPAFSQL, or validation shows a difference for every row.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("Update LogLiberacaoBico")
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_Bico,Cd_Caixa,Cd_Funcionario,Cd_Veiculo,Dt_Liberacao,Ic_BaixaAutomatica,No_TipoHardware,No_TipoPagamento,No_TipoVencimento)")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And No_Liberacao = @No_Liberacao")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Stores the current row count, not a hash, in the CheckSumTabela row named LogLiberacaoBico;
    ''' IsNull has no effect because Count(*) never yields NULL. If no such row exists, the update
    ''' changes nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM LogLiberacaoBico)")
        sql.AppendLine("WHERE  Nm_Tabela = 'LogLiberacaoBico'")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns the live count minus the stored count as Qt_DiferencaCheckSum. Example: stored 10
    ''' with 12 rows now gives 2, and 0 means the counts agree. Without a CheckSumTabela row for
    ''' this table the subquery, and so the result, is NULL. More than one such row makes the scalar
    ''' subquery fail.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                             WHERE  Nm_Tabela = 'LogLiberacaoBico') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM LogLiberacaoBico")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Subtracts a fresh checksum, built from the same literal and nine columns, from the stored
    ''' No_ChecksumPAF for one key. The result is 0 when those columns still hash to the stored
    ''' value and NULL when no checksum was stored. No row comes back for an unknown key. Different
    ''' values can share a BINARY_CHECKSUM, so 0 does not strictly prove the columns are unchanged.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_Bico,Cd_Caixa,Cd_Funcionario,Cd_Veiculo,Dt_Liberacao,Ic_BaixaAutomatica,No_TipoHardware,No_TipoPagamento,No_TipoVencimento)")
        sql.AppendLine("FROM   LogLiberacaoBico")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And No_Liberacao = @No_Liberacao")
        Return sql.ToString
    End Function

End Class
