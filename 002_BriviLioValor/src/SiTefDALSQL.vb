Class SiTefDALSQL
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New Text.StringBuilder()
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Returns every SiTef column plus a whole-row checksum, so No_CheckSum can later be compared
    ''' with the result of _obterNoCheckSumSQLSelect for the same filters. Each filter is optional:
    ''' a 0 for either number, or a blank or whitespace-only DsTipoOperacao, leaves that condition
    ''' out. With all three omitted, the query has no WHERE and returns the whole table.
    ''' DsTipoOperacao must not be Nothing, because Trim is called on it.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DsTipoOperacao As String = "", Optional ByVal NoIdentificacao As Integer = 0) As String
        Dim SQL As New Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       SiTef.Cd_PessoaUsuaria,")
        SQL.AppendLine("       SiTef.Ds_Status,")
        SQL.AppendLine("       SiTef.Ds_TipoOperacao,")
        SQL.AppendLine("       SiTef.Dt_PreDatado,")
        SQL.AppendLine("       SiTef.Dt_Transacao,")
        SQL.AppendLine("       SiTef.Hr_TransacaoHost,")
        SQL.AppendLine("       SiTef.Hr_TransacaoLocal,")
        SQL.AppendLine("       SiTef.Ic_Sincronizado,")
        SQL.AppendLine("       SiTef.Nm_Rede,")
        SQL.AppendLine("       SiTef.No_Atualizacao,")
        SQL.AppendLine("       SiTef.No_Autorizacao,")
        SQL.AppendLine("       SiTef.No_BDFezAtualizacao,")
        SQL.AppendLine("       SiTef.No_Identificacao,")
        SQL.AppendLine("       SiTef.No_Lote,")
        SQL.AppendLine("       SiTef.No_Recebimento,")
        SQL.AppendLine("       SiTef.No_TipoParcelamento,")
        SQL.AppendLine("       SiTef.No_TipoTransacao,")
        SQL.AppendLine("       SiTef.No_Transacao,")
        SQL.AppendLine("       SiTef.Qt_Parcelas,")
        ' BINARY_CHECKSUM(*) hashes every column of the SiTef row, including any not listed above,
        ' into one integer returned as No_CheckSum.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   SiTef")
        ' Starts False, so the first filter added writes WHERE and sets the flag, and each later
        ' filter writes And. For example, CdPessoaUsuaria 5, a blank DsTipoOperacao and
        ' NoIdentificacao 7 give WHERE SiTef.Cd_PessoaUsuaria=@CdPessoaUsuaria And
        ' SiTef.No_Identificacao=@NoIdentificacao.
        Dim adicionouWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not adicionouWhere Then
                SQL.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("SiTef.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DsTipoOperacao.Trim <> "" Then
            If Not adicionouWhere Then
                SQL.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' The column is upper-cased and matched with LIKE, so the bound @DsTipoOperacao value
            ' acts as a pattern and any wildcards in it widen the match. UPDATE and DELETE compare
            ' the same column with plain equality instead.
            SQL.AppendLine("Upper(SiTef.Ds_TipoOperacao) Like @DsTipoOperacao")
        End If
        If NoIdentificacao <> 0 Then
            If Not adicionouWhere Then
                SQL.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("SiTef.No_Identificacao=@NoIdentificacao")
        End If
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Produces the same statement as _consultarSQLSelect, with the same columns, checksum and
    ''' filter rules, but all three arguments are required. The method only reads them, even though
    ''' they are passed ByRef.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Integer) As String
        Dim SQL As New Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       SiTef.Cd_PessoaUsuaria,")
        SQL.AppendLine("       SiTef.Ds_Status,")
        SQL.AppendLine("       SiTef.Ds_TipoOperacao,")
        SQL.AppendLine("       SiTef.Dt_PreDatado,")
        SQL.AppendLine("       SiTef.Dt_Transacao,")
        SQL.AppendLine("       SiTef.Hr_TransacaoHost,")
        SQL.AppendLine("       SiTef.Hr_TransacaoLocal,")
        SQL.AppendLine("       SiTef.Ic_Sincronizado,")
        SQL.AppendLine("       SiTef.Nm_Rede,")
        SQL.AppendLine("       SiTef.No_Atualizacao,")
        SQL.AppendLine("       SiTef.No_Autorizacao,")
        SQL.AppendLine("       SiTef.No_BDFezAtualizacao,")
        SQL.AppendLine("       SiTef.No_Identificacao,")
        SQL.AppendLine("       SiTef.No_Lote,")
        SQL.AppendLine("       SiTef.No_Recebimento,")
        SQL.AppendLine("       SiTef.No_TipoParcelamento,")
        SQL.AppendLine("       SiTef.No_TipoTransacao,")
        SQL.AppendLine("       SiTef.No_Transacao,")
        SQL.AppendLine("       SiTef.Qt_Parcelas,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   SiTef")
        Dim adicionouWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not adicionouWhere Then
                SQL.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("SiTef.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DsTipoOperacao.Trim <> "" Then
            If Not adicionouWhere Then
                SQL.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(SiTef.Ds_TipoOperacao) Like @DsTipoOperacao")
        End If
        If NoIdentificacao <> 0 Then
            If Not adicionouWhere Then
                SQL.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("SiTef.No_Identificacao=@NoIdentificacao")
        End If
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Uses the same filters as the other SELECTs but leaves out the BINARY_CHECKSUM column, so its
    ''' result shows which rows match but gives nothing to compare for changes.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Integer) As String
        Dim SQL As New Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       SiTef.Cd_PessoaUsuaria,")
        SQL.AppendLine("       SiTef.Ds_Status,")
        SQL.AppendLine("       SiTef.Ds_TipoOperacao,")
        SQL.AppendLine("       SiTef.Dt_PreDatado,")
        SQL.AppendLine("       SiTef.Dt_Transacao,")
        SQL.AppendLine("       SiTef.Hr_TransacaoHost,")
        SQL.AppendLine("       SiTef.Hr_TransacaoLocal,")
        SQL.AppendLine("       SiTef.Ic_Sincronizado,")
        SQL.AppendLine("       SiTef.Nm_Rede,")
        SQL.AppendLine("       SiTef.No_Atualizacao,")
        SQL.AppendLine("       SiTef.No_Autorizacao,")
        SQL.AppendLine("       SiTef.No_BDFezAtualizacao,")
        SQL.AppendLine("       SiTef.No_Identificacao,")
        SQL.AppendLine("       SiTef.No_Lote,")
        SQL.AppendLine("       SiTef.No_Recebimento,")
        SQL.AppendLine("       SiTef.No_TipoParcelamento,")
        SQL.AppendLine("       SiTef.No_TipoTransacao,")
        SQL.AppendLine("       SiTef.No_Transacao,")
        SQL.AppendLine("       SiTef.Qt_Parcelas")
        SQL.AppendLine("FROM   SiTef")
        Dim adicionouWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not adicionouWhere Then
                SQL.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("SiTef.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DsTipoOperacao.Trim <> "" Then
            If Not adicionouWhere Then
                SQL.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(SiTef.Ds_TipoOperacao) Like @DsTipoOperacao")
        End If
        If NoIdentificacao <> 0 Then
            If Not adicionouWhere Then
                SQL.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("SiTef.No_Identificacao=@NoIdentificacao")
        End If
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Returns only the row checksum, computed over the same SiTef row as the No_CheckSum column of
    ''' _consultarSQLSelect and _obterSQLSelect. For the same filters the two values can be
    ''' compared, and a different value shows that some column of the row changed since it was read.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Integer) As String
        Dim SQL As New Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   SiTef")
        Dim adicionouWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not adicionouWhere Then
                SQL.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("SiTef.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DsTipoOperacao.Trim <> "" Then
            If Not adicionouWhere Then
                SQL.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(SiTef.Ds_TipoOperacao) Like @DsTipoOperacao")
        End If
        If NoIdentificacao <> 0 Then
            If Not adicionouWhere Then
                SQL.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("SiTef.No_Identificacao=@NoIdentificacao")
        End If
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Writes one SiTef row from eighteen underscored parameters, one per listed column.
    ''' No_Atualizacao, which the SELECTs read, is not in the column list, so this statement never
    ''' sets it.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As New Text.StringBuilder
        SQL.AppendLine("INSERT INTO SiTef")
        SQL.AppendLine("           (Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Ds_Status")
        SQL.AppendLine("           ,Ds_TipoOperacao")
        SQL.AppendLine("           ,Dt_PreDatado")
        SQL.AppendLine("           ,Dt_Transacao")
        SQL.AppendLine("           ,Hr_TransacaoHost")
        SQL.AppendLine("           ,Hr_TransacaoLocal")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,Nm_Rede")
        SQL.AppendLine("           ,No_Autorizacao")
        SQL.AppendLine("           ,No_BDFezAtualizacao")
        SQL.AppendLine("           ,No_Identificacao")
        SQL.AppendLine("           ,No_Lote")
        SQL.AppendLine("           ,No_Recebimento")
        SQL.AppendLine("           ,No_TipoParcelamento")
        SQL.AppendLine("           ,No_TipoTransacao")
        SQL.AppendLine("           ,No_Transacao")
        SQL.AppendLine("           ,Qt_Parcelas)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Ds_Status")
        SQL.AppendLine("           ,@Ds_TipoOperacao")
        SQL.AppendLine("           ,@Dt_PreDatado")
        SQL.AppendLine("           ,@Dt_Transacao")
        SQL.AppendLine("           ,@Hr_TransacaoHost")
        SQL.AppendLine("           ,@Hr_TransacaoLocal")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@Nm_Rede")
        SQL.AppendLine("           ,@No_Autorizacao")
        SQL.AppendLine("           ,@No_BDFezAtualizacao")
        SQL.AppendLine("           ,@No_Identificacao")
        SQL.AppendLine("           ,@No_Lote")
        SQL.AppendLine("           ,@No_Recebimento")
        SQL.AppendLine("           ,@No_TipoParcelamento")
        SQL.AppendLine("           ,@No_TipoTransacao")
        SQL.AppendLine("           ,@No_Transacao")
        SQL.AppendLine("           ,@Qt_Parcelas)")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Rewrites every non-key column of the row whose key triple matches. The three key columns
    ''' appear only in the WHERE, so the key cannot be changed through this statement, and
    ''' No_Atualizacao is left untouched. Ds_TipoOperacao is compared with plain equality here, so
    ''' the exact stored text must be bound, not a LIKE pattern.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As New Text.StringBuilder
        SQL.AppendLine("Update SiTef")
        SQL.AppendLine("SET    Ds_Status = @Ds_Status")
        SQL.AppendLine("      ,Dt_PreDatado = @Dt_PreDatado")
        SQL.AppendLine("      ,Dt_Transacao = @Dt_Transacao")
        SQL.AppendLine("      ,Hr_TransacaoHost = @Hr_TransacaoHost")
        SQL.AppendLine("      ,Hr_TransacaoLocal = @Hr_TransacaoLocal")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_Rede = @Nm_Rede")
        SQL.AppendLine("      ,No_Autorizacao = @No_Autorizacao")
        SQL.AppendLine("      ,No_BDFezAtualizacao = @No_BDFezAtualizacao")
        SQL.AppendLine("      ,No_Lote = @No_Lote")
        SQL.AppendLine("      ,No_Recebimento = @No_Recebimento")
        SQL.AppendLine("      ,No_TipoParcelamento = @No_TipoParcelamento")
        SQL.AppendLine("      ,No_TipoTransacao = @No_TipoTransacao")
        SQL.AppendLine("      ,No_Transacao = @No_Transacao")
        SQL.AppendLine("      ,Qt_Parcelas = @Qt_Parcelas")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Ds_TipoOperacao = @Ds_TipoOperacao")
        SQL.AppendLine("       And No_Identificacao = @No_Identificacao")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Removes the rows that match all three key parameters. Each parameter is required, so there
    ''' is no form that deletes without a key, and a key with no match deletes nothing.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New Text.StringBuilder
        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   SiTef")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Ds_TipoOperacao = @Ds_TipoOperacao")
        SQL.AppendLine("       And No_Identificacao = @No_Identificacao")
        Return SQL.ToString
    End Function
End Class
