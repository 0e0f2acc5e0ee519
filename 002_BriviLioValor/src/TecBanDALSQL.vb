' Builds SQL Server command text for the TecBan table as plain strings, and the caller binds the
' parameters and runs them. The text covers filtered reads, insert, update and delete by key, and
' two checksum schemes. The filtered reads share one pattern: a zero or blank argument leaves its
' condition out, and the first condition added opens the WHERE clause. In the per-record scheme,
' one statement stores a checksum in No_CheckSumPAF and a later one recomputes it to compare. In
' the per-table scheme, the TecBan row count is stored in CheckSumTabela and later compared with
' the live count.
Imports System.Text

Friend Class TecBanDALSQL

#Region "Comandos SQL"

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim SQL As New StringBuilder

        Return SQL.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Int32 = 0, Optional DsTipoOperacao As String = "", Optional NoIdentificacao As Int32 = 0) As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       TecBan.Cd_PessoaUsuaria,")
        SQL.AppendLine("       TecBan.Ds_Status,")
        SQL.AppendLine("       TecBan.Ds_TipoOperacao,")
        SQL.AppendLine("       TecBan.Dt_PreDatado,")
        SQL.AppendLine("       TecBan.Dt_Transacao,")
        SQL.AppendLine("       TecBan.Hr_TransacaoHost,")
        SQL.AppendLine("       TecBan.Hr_TransacaoLocal,")
        SQL.AppendLine("       TecBan.Ic_Sincronizado,")
        SQL.AppendLine("       TecBan.Nm_Rede,")
        SQL.AppendLine("       TecBan.No_Autorizacao,")
        SQL.AppendLine("       TecBan.No_Identificacao,")
        SQL.AppendLine("       TecBan.No_Lote,")
        SQL.AppendLine("       TecBan.No_Recebimento,")
        SQL.AppendLine("       TecBan.No_TipoParcelamento,")
        SQL.AppendLine("       TecBan.No_TipoTransacao,")
        SQL.AppendLine("       TecBan.No_Transacao,")
        SQL.AppendLine("       TecBan.Qt_Parcelas,")
        ' BINARY_CHECKSUM(*) covers every comparable column of the row, including No_CheckSumPAF.
        ' So this value also changes after the record-checksum update writes that column.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   TecBan")

        ' Adicionado starts False, so the first condition that applies writes WHERE and any later
        ' one writes And. For example, CdPessoaUsuaria=5, DsTipoOperacao="" and NoIdentificacao=7
        ' gives WHERE TecBan.Cd_PessoaUsuaria=@CdPessoaUsuaria And
        ' TecBan.No_Identificacao=@NoIdentificacao.
        Dim Adicionado As Boolean
        If _
            CdPessoaUsuaria <> 0 Then

            If Not Adicionado Then
                SQL.AppendLine("WHERE    ")
                Adicionado = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("TecBan.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' A Nothing value here throws on Trim, so callers must pass at least an empty string. A
        ' blank or whitespace-only value skips this condition.
        If _
            DsTipoOperacao.Trim <> "" Then

            If Not Adicionado Then
                SQL.AppendLine("WHERE    ")
                Adicionado = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' The column is uppercased before LIKE, so the bound pattern should be uppercase to
            ' match under a case-sensitive collation. Wildcards in the bound value are honoured.
            SQL.AppendLine("Upper(TecBan.Ds_TipoOperacao) Like @DsTipoOperacao")
        End If

        If _
            NoIdentificacao <> 0 Then

            If Not Adicionado Then
                SQL.AppendLine("WHERE    ")
                Adicionado = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("TecBan.No_Identificacao=@NoIdentificacao")
        End If

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect with the same rules, except that all three
    ''' arguments are required. Keep the two in step when columns or filters change.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Int32) As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       TecBan.Cd_PessoaUsuaria,")
        SQL.AppendLine("       TecBan.Ds_Status,")
        SQL.AppendLine("       TecBan.Ds_TipoOperacao,")
        SQL.AppendLine("       TecBan.Dt_PreDatado,")
        SQL.AppendLine("       TecBan.Dt_Transacao,")
        SQL.AppendLine("       TecBan.Hr_TransacaoHost,")
        SQL.AppendLine("       TecBan.Hr_TransacaoLocal,")
        SQL.AppendLine("       TecBan.Ic_Sincronizado,")
        SQL.AppendLine("       TecBan.Nm_Rede,")
        SQL.AppendLine("       TecBan.No_Autorizacao,")
        SQL.AppendLine("       TecBan.No_Identificacao,")
        SQL.AppendLine("       TecBan.No_Lote,")
        SQL.AppendLine("       TecBan.No_Recebimento,")
        SQL.AppendLine("       TecBan.No_TipoParcelamento,")
        SQL.AppendLine("       TecBan.No_TipoTransacao,")
        SQL.AppendLine("       TecBan.No_Transacao,")
        SQL.AppendLine("       TecBan.Qt_Parcelas,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   TecBan")

        Dim Adicionado As Boolean

        If _
            CdPessoaUsuaria <> 0 Then

            If Not Adicionado Then
                SQL.AppendLine("WHERE    ")
                Adicionado = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("TecBan.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If _
            DsTipoOperacao.Trim <> "" Then

            If Not Adicionado Then
                SQL.AppendLine("WHERE    ")
                Adicionado = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(TecBan.Ds_TipoOperacao) Like @DsTipoOperacao")
        End If

        If _
            NoIdentificacao <> 0 Then

            If Not Adicionado Then
                SQL.AppendLine("WHERE    ")
                Adicionado = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("TecBan.No_Identificacao=@NoIdentificacao")
        End If

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Uses the same filter logic as the reads above, but the column list has no checksum column.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Int32) As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       TecBan.Cd_PessoaUsuaria,")
        SQL.AppendLine("       TecBan.Ds_Status,")
        SQL.AppendLine("       TecBan.Ds_TipoOperacao,")
        SQL.AppendLine("       TecBan.Dt_PreDatado,")
        SQL.AppendLine("       TecBan.Dt_Transacao,")
        SQL.AppendLine("       TecBan.Hr_TransacaoHost,")
        SQL.AppendLine("       TecBan.Hr_TransacaoLocal,")
        SQL.AppendLine("       TecBan.Ic_Sincronizado,")
        SQL.AppendLine("       TecBan.Nm_Rede,")
        SQL.AppendLine("       TecBan.No_Autorizacao,")
        SQL.AppendLine("       TecBan.No_Identificacao,")
        SQL.AppendLine("       TecBan.No_Lote,")
        SQL.AppendLine("       TecBan.No_Recebimento,")
        SQL.AppendLine("       TecBan.No_TipoParcelamento,")
        SQL.AppendLine("       TecBan.No_TipoTransacao,")
        SQL.AppendLine("       TecBan.No_Transacao,")
        SQL.AppendLine("       TecBan.Qt_Parcelas")
        SQL.AppendLine("FROM   TecBan")

        Dim Adicionado As Boolean

        If _
            CdPessoaUsuaria <> 0 Then

            If Not Adicionado Then
                SQL.AppendLine("WHERE    ")
                Adicionado = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("TecBan.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If _
            DsTipoOperacao.Trim <> "" Then

            If Not Adicionado Then
                SQL.AppendLine("WHERE    ")
                Adicionado = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(TecBan.Ds_TipoOperacao) Like @DsTipoOperacao")
        End If

        If _
            NoIdentificacao <> 0 Then

            If Not Adicionado Then
                SQL.AppendLine("WHERE    ")
                Adicionado = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("TecBan.No_Identificacao=@NoIdentificacao")
        End If

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Returns only the whole-row BINARY_CHECKSUM for each row that matches, under the same
    ''' optional filters and parameter names.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Int32) As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   TecBan")

        Dim Adicionado As Boolean

        If _
            CdPessoaUsuaria <> 0 Then

            If Not Adicionado Then
                SQL.AppendLine("WHERE    ")
                Adicionado = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("TecBan.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If _
            DsTipoOperacao.Trim <> "" Then

            If Not Adicionado Then
                SQL.AppendLine("WHERE    ")
                Adicionado = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(TecBan.Ds_TipoOperacao) Like @DsTipoOperacao")
        End If

        If _
            NoIdentificacao <> 0 Then

            If Not Adicionado Then
                SQL.AppendLine("WHERE    ")
                Adicionado = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("TecBan.No_Identificacao=@NoIdentificacao")
        End If

        Return SQL.ToString
    End Function

    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("INSERT INTO TecBan")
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
    ''' Updates only the columns outside the key. To change a row's key, delete the row and insert
    ''' it again. The key match uses plain equality on Ds_TipoOperacao, with no Upper and no LIKE.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("Update TecBan")
        SQL.AppendLine("SET    Ds_Status = @Ds_Status")
        SQL.AppendLine("      ,Dt_PreDatado = @Dt_PreDatado")
        SQL.AppendLine("      ,Dt_Transacao = @Dt_Transacao")
        SQL.AppendLine("      ,Hr_TransacaoHost = @Hr_TransacaoHost")
        SQL.AppendLine("      ,Hr_TransacaoLocal = @Hr_TransacaoLocal")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_Rede = @Nm_Rede")
        SQL.AppendLine("      ,No_Autorizacao = @No_Autorizacao")
        SQL.AppendLine("      ,No_Lote = @No_Lote")
        SQL.AppendLine("      ,No_Recebimento = @No_Recebimento")
        SQL.AppendLine("      ,No_TipoParcelamento = @No_TipoParcelamento")
        SQL.AppendLine("      ,No_TipoTransacao = @No_TipoTransacao")
        SQL.AppendLine("      ,No_Transacao = @No_Transacao")
        SQL.AppendLine("      ,Qt_Parcelas = @Qt_Parcelas")
        ' Cd_PessoaUsuaria, Ds_TipoOperacao and No_Identificacao together select the row. If
        ' several rows share these values, all of them are updated.
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Ds_TipoOperacao = @Ds_TipoOperacao")
        SQL.AppendLine("       And No_Identificacao = @No_Identificacao")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Removes the rows matching the same three-column key as the update. After a delete, the
    ''' stored row count in CheckSumTabela no longer matches until
    ''' _selectUpDateCheckSumDeTabelaPAFSQL runs again.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   TecBan")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Ds_TipoOperacao = @Ds_TipoOperacao")
        SQL.AppendLine("       And No_Identificacao = @No_Identificacao")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Stores a checksum of the current non-key columns in No_CheckSumPAF, for the rows that match
    ''' the key. The three key columns are not in the checksum input, so changing only a key does
    ''' not change the value.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("Update TecBan")
        ' The fixed literal is the first checksum argument. Changing it, or the list or order of
        ' the following columns, makes every stored No_CheckSumPAF fail validation. The list here
        ' must stay identical to the one in _selectValidarCheckSumDeRegistroPAFSQL.
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ds_Status")
        SQL.AppendLine("      ,Dt_PreDatado")
        SQL.AppendLine("      ,Dt_Transacao")
        SQL.AppendLine("      ,Hr_TransacaoHost")
        SQL.AppendLine("      ,Hr_TransacaoLocal")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_Rede")
        SQL.AppendLine("      ,No_Autorizacao")
        SQL.AppendLine("      ,No_Lote")
        SQL.AppendLine("      ,No_Recebimento")
        SQL.AppendLine("      ,No_TipoParcelamento")
        SQL.AppendLine("      ,No_TipoTransacao")
        SQL.AppendLine("      ,No_Transacao")
        SQL.AppendLine("      ,Qt_Parcelas)")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Ds_TipoOperacao = @Ds_TipoOperacao")
        SQL.AppendLine("       And No_Identificacao = @No_Identificacao")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Writes the current TecBan row count into CheckSumTabela.No_CheckSum on the row named TecBan.
    ''' If that row does not exist, nothing is updated.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("UPDATE CheckSumTabela")
        ' The count is a row count, not a content hash, so edits that leave the number of rows
        ' unchanged do not change it.
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM TecBan)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'TecBan'")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Returns one value: the live row count minus the stored count. For example, 120 rows against
    ''' a stored 118 gives 2, and 0 means the count matches. A missing CheckSumTabela row gives
    ''' NULL, and more than one TecBan row there makes the subquery fail.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'TecBan') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   TecBan")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' For the row matching the key, returns the stored checksum minus a fresh checksum computed
    ''' the same way as in _selectUpDateCheckSumDeRegistroPAFSQL. Zero means no checksummed column
    ''' has changed since that update ran. If no row matches, the result set is empty.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New StringBuilder

        ' If No_ChecksumPAF was never set and is NULL, the difference is NULL rather than a
        ' number. Callers must treat NULL as a separate case.
        SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ds_Status")
        SQL.AppendLine("      ,Dt_PreDatado")
        SQL.AppendLine("      ,Dt_Transacao")
        SQL.AppendLine("      ,Hr_TransacaoHost")
        SQL.AppendLine("      ,Hr_TransacaoLocal")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_Rede")
        SQL.AppendLine("      ,No_Autorizacao")
        SQL.AppendLine("      ,No_Lote")
        SQL.AppendLine("      ,No_Recebimento")
        SQL.AppendLine("      ,No_TipoParcelamento")
        SQL.AppendLine("      ,No_TipoTransacao")
        SQL.AppendLine("      ,No_Transacao")
        SQL.AppendLine("      ,Qt_Parcelas)")
        SQL.AppendLine("FROM   TecBan")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Ds_TipoOperacao = @Ds_TipoOperacao")
        SQL.AppendLine("       And No_Identificacao = @No_Identificacao")

        Return SQL.ToString

    End Function
#End Region

End Class
