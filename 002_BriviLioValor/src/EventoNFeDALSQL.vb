Friend Class EventoNFeDALSQL

#Region "Select"
    ''' <summary>
    ''' String SQL de Select da tabela EventoNFe
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sb As New Text.StringBuilder

        Return sb.ToString
    End Function


    ''' <summary>
    ''' String SQL de Select da tabela EventoNFe
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoNsu As Integer = 0, Optional ByVal DsChaveNfe As String = "", Optional ByVal DsCnpjOuCpf As String = "", Optional ByVal DsProtocolo As String = "", Optional ByVal HrAutorizacaoInicial As Date = Nothing, Optional ByVal HrAutorizacaoFinal As Date = Nothing, Optional ByVal HrEventoInicial As Date = Nothing, Optional ByVal HrEventoFinal As Date = Nothing, Optional ByVal NoNota As Integer = 0, Optional ByVal NoTipoEvento As Integer = 0) As String
        Dim sb As New Text.StringBuilder
        sb.AppendLine("SELECT ")
        sb.AppendLine("       EventoNFe.Cd_PessoaUsuaria,")
        sb.AppendLine("       EventoNFe.Ds_ChaveNfe,")
        sb.AppendLine("       EventoNFe.Ds_CnpjOuCpf,")
        sb.AppendLine("       EventoNFe.Ds_Evento,")
        sb.AppendLine("       EventoNFe.Ds_Protocolo,")
        sb.AppendLine("       EventoNFe.Hr_Autorizacao,")
        sb.AppendLine("       EventoNFe.Hr_Evento,")
        sb.AppendLine("       EventoNFe.Ic_Sincronizado,")
        sb.AppendLine("       EventoNFe.No_Nsu,")
        sb.AppendLine("       EventoNFe.No_SequenciaEvento,")
        sb.AppendLine("       EventoNFe.No_TipoEvento,")
        sb.AppendLine("       EventoNFe.No_VersaoLeiaute,")
        ' BINARY_CHECKSUM(*) is computed by the server over every column of each returned row, so
        ' each row gets one extra column, No_CheckSum, that reflects the whole row and can be
        ' compared with the value from _obterNoCheckSumSQLSelect for the same key.
        sb.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sb.AppendLine("FROM   EventoNFe")

        ' bLigado starts False. The first active filter writes WHERE and sets it, and every later
        ' filter writes And instead, so any subset of filters yields valid SQL. Example: only
        ' NoNsu = 5 and NoTipoEvento = 110 give WHERE, EventoNFe.No_Nsu=@NoNsu, And,
        ' EventoNFe.No_TipoEvento=@NoTipoEvento, each on its own line. With no active filter the
        ' query returns the whole table.
        Dim bLigado As Boolean

        ' Zero means no filter for every integer argument, so this method cannot select rows whose
        ' value in that column is actually 0.
        If CdPessoaUsuaria <> 0 Then
            If Not bLigado Then
                sb.AppendLine("WHERE    ")
                bLigado = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("EventoNFe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoNsu <> 0 Then
            If Not bLigado Then
                sb.AppendLine("WHERE    ")
                bLigado = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("EventoNFe.No_Nsu=@NoNsu")
        End If

        ' Trim makes a blank or whitespace-only string count as no filter. The argument must not
        ' be Nothing, since calling Trim on it raises a NullReferenceException. Only the column is
        ' upper-cased, not the bound @DsChaveNfe value, and any % wildcards must be part of that
        ' value. Without wildcards, Like acts as an equality test.
        If DsChaveNfe.Trim <> "" Then
            If Not bLigado Then
                sb.AppendLine("WHERE    ")
                bLigado = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("Upper(EventoNFe.Ds_ChaveNfe) Like @DsChaveNfe")
        End If

        If DsCnpjOuCpf.Trim <> "" Then
            If Not bLigado Then
                sb.AppendLine("WHERE    ")
                bLigado = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("Upper(EventoNFe.Ds_CnpjOuCpf) Like @DsCnpjOuCpf")
        End If

        If DsProtocolo.Trim <> "" Then
            If Not bLigado Then
                sb.AppendLine("WHERE    ")
                bLigado = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("Upper(EventoNFe.Ds_Protocolo) Like @DsProtocolo")
        End If

        ' The range clause is added only when both bounds differ from Nothing, which for Date is
        ' its default value. With only HrAutorizacaoInicial set, for example, no clause is written
        ' at all. Between includes both ends, so a final bound at midnight excludes later times on
        ' that day.
        If HrAutorizacaoInicial <> Nothing And HrAutorizacaoFinal <> Nothing Then
            If Not bLigado Then
                sb.AppendLine("WHERE    ")
                bLigado = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("EventoNFe.Hr_Autorizacao Between @HrAutorizacaoInicial AND @HrAutorizacaoFinal")
        End If

        ' The same rule applies here: HrEventoInicial and HrEventoFinal must both be set for the
        ' event-time clause to appear.
        If HrEventoInicial <> Nothing And HrEventoFinal <> Nothing Then
            If Not bLigado Then
                sb.AppendLine("WHERE    ")
                bLigado = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("EventoNFe.Hr_Evento Between @HrEventoInicial AND @HrEventoFinal")
        End If

        ' No_Nota is tested here but is not in the select list, so callers filter on it without
        ' getting it back.
        If NoNota <> 0 Then
            If Not bLigado Then
                sb.AppendLine("WHERE    ")
                bLigado = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("EventoNFe.No_Nota=@NoNota")
        End If

        If NoTipoEvento <> 0 Then
            If Not bLigado Then
                sb.AppendLine("WHERE    ")
                bLigado = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("EventoNFe.No_TipoEvento=@NoTipoEvento")
        End If

        Return sb.ToString
    End Function

    ''' <summary>
    ''' String SQL de Select da tabela EventoNFe
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Campo de chave primaria</param>    
    ''' <param name="NoNsu">Campo de chave primaria</param>    
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoNsu As Integer) As String
        ' Builds the same column list as _consultarSQLSelect but filters only by the key pair, and
        ' the ByRef arguments are only read. If both are 0 no WHERE is written and every row is
        ' selected. If only one is non-zero, all rows sharing that value match.
        Dim sb As New Text.StringBuilder
        sb.AppendLine("SELECT ")
        sb.AppendLine("       EventoNFe.Cd_PessoaUsuaria,")
        sb.AppendLine("       EventoNFe.Ds_ChaveNfe,")
        sb.AppendLine("       EventoNFe.Ds_CnpjOuCpf,")
        sb.AppendLine("       EventoNFe.Ds_Evento,")
        sb.AppendLine("       EventoNFe.Ds_Protocolo,")
        sb.AppendLine("       EventoNFe.Hr_Autorizacao,")
        sb.AppendLine("       EventoNFe.Hr_Evento,")
        sb.AppendLine("       EventoNFe.Ic_Sincronizado,")
        sb.AppendLine("       EventoNFe.No_Nsu,")
        sb.AppendLine("       EventoNFe.No_SequenciaEvento,")
        sb.AppendLine("       EventoNFe.No_TipoEvento,")
        sb.AppendLine("       EventoNFe.No_VersaoLeiaute,")
        sb.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sb.AppendLine("FROM   EventoNFe")

        Dim bLigado As Boolean

        If CdPessoaUsuaria <> 0 Then
            If Not bLigado Then
                sb.AppendLine("WHERE    ")
                bLigado = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("EventoNFe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoNsu <> 0 Then
            If Not bLigado Then
                sb.AppendLine("WHERE    ")
                bLigado = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("EventoNFe.No_Nsu=@NoNsu")
        End If

        Return sb.ToString
    End Function

    ''' <summary>
    ''' String SQL de Select da tabela EventoNFe para retornar apenas para uso interno
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Campo de chave primaria</param>   
    ''' <param name="NoNsu">Campo de chave primaria</param>       
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoNsu As Integer) As String
        ' Filters by key exactly like _obterSQLSelect but leaves out the No_CheckSum column, so
        ' the row data comes back without the server computing a checksum.
        Dim sb As New Text.StringBuilder
        sb.AppendLine("SELECT ")
        sb.AppendLine("       EventoNFe.Cd_PessoaUsuaria,")
        sb.AppendLine("       EventoNFe.Ds_ChaveNfe,")
        sb.AppendLine("       EventoNFe.Ds_CnpjOuCpf,")
        sb.AppendLine("       EventoNFe.Ds_Evento,")
        sb.AppendLine("       EventoNFe.Ds_Protocolo,")
        sb.AppendLine("       EventoNFe.Hr_Autorizacao,")
        sb.AppendLine("       EventoNFe.Hr_Evento,")
        sb.AppendLine("       EventoNFe.Ic_Sincronizado,")
        sb.AppendLine("       EventoNFe.No_Nsu,")
        sb.AppendLine("       EventoNFe.No_SequenciaEvento,")
        sb.AppendLine("       EventoNFe.No_TipoEvento,")
        sb.AppendLine("       EventoNFe.No_VersaoLeiaute")
        sb.AppendLine("FROM   EventoNFe")

        Dim bLigado As Boolean

        If CdPessoaUsuaria <> 0 Then
            If Not bLigado Then
                sb.AppendLine("WHERE    ")
                bLigado = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("EventoNFe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoNsu <> 0 Then
            If Not bLigado Then
                sb.AppendLine("WHERE    ")
                bLigado = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("EventoNFe.No_Nsu=@NoNsu")
        End If

        Return sb.ToString
    End Function

    ''' <summary>
    ''' String SQL de Select da tabela EventoNFe para uso interno
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Campo de chave primaria</param>    
    ''' <param name="NoNsu">Campo de chave primaria</param>    
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoNsu As Integer) As String
        ' Returns only BINARY_CHECKSUM(*) for the rows matching the key. A caller can compare it
        ' with a No_CheckSum read earlier from _consultarSQLSelect or _obterSQLSelect without
        ' fetching the row again. With both keys at 0 it returns one checksum per table row.
        Dim sb As New Text.StringBuilder
        sb.AppendLine("SELECT ")
        sb.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sb.AppendLine("FROM   EventoNFe")

        Dim bLigado As Boolean

        If CdPessoaUsuaria <> 0 Then
            If Not bLigado Then
                sb.AppendLine("WHERE    ")
                bLigado = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("EventoNFe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoNsu <> 0 Then
            If Not bLigado Then
                sb.AppendLine("WHERE    ")
                bLigado = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("EventoNFe.No_Nsu=@NoNsu")
        End If

        Return sb.ToString
    End Function
#End Region    

#Region "Inserir"

    ''' <summary>
    ''' String SQL de insert da tabela EventoNFe
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sb As New Text.StringBuilder

        ' Lists every column the select builders return except the computed No_CheckSum.
        ' No_CheckSumPAF is not written here; _selectUpDateCheckSumDeRegistroPAFSQL sets it. Each
        ' VALUES parameter takes its column's name with the underscore, e.g. @Ds_ChaveNfe.
        sb.AppendLine("INSERT INTO EventoNFe")
        sb.AppendLine("           (Cd_PessoaUsuaria")
        sb.AppendLine("           ,Ds_ChaveNfe")
        sb.AppendLine("           ,Ds_CnpjOuCpf")
        sb.AppendLine("           ,Ds_Evento")
        sb.AppendLine("           ,Ds_Protocolo")
        sb.AppendLine("           ,Hr_Autorizacao")
        sb.AppendLine("           ,Hr_Evento")
        sb.AppendLine("           ,Ic_Sincronizado")
        sb.AppendLine("           ,No_Nsu")
        sb.AppendLine("           ,No_SequenciaEvento")
        sb.AppendLine("           ,No_TipoEvento")
        sb.AppendLine("           ,No_VersaoLeiaute)")
        sb.AppendLine("VALUES")
        sb.AppendLine("           (@Cd_PessoaUsuaria")
        sb.AppendLine("           ,@Ds_ChaveNfe")
        sb.AppendLine("           ,@Ds_CnpjOuCpf")
        sb.AppendLine("           ,@Ds_Evento")
        sb.AppendLine("           ,@Ds_Protocolo")
        sb.AppendLine("           ,@Hr_Autorizacao")
        sb.AppendLine("           ,@Hr_Evento")
        sb.AppendLine("           ,@Ic_Sincronizado")
        sb.AppendLine("           ,@No_Nsu")
        sb.AppendLine("           ,@No_SequenciaEvento")
        sb.AppendLine("           ,@No_TipoEvento")
        sb.AppendLine("           ,@No_VersaoLeiaute)")

        Return sb.ToString
    End Function

#End Region

#Region "Alterar"

    ''' <summary>
    ''' String SQL de Update da tabela EventoNFe
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sb As New Text.StringBuilder
        ' The key columns appear only in WHERE, so this update never changes Cd_PessoaUsuaria or
        ' No_Nsu; changing a key takes a delete followed by an insert. When no row matches, the
        ' statement affects zero rows and raises no error.
        sb.AppendLine("Update EventoNFe")
        sb.AppendLine("SET    Ds_ChaveNfe = @Ds_ChaveNfe")
        sb.AppendLine("      ,Ds_CnpjOuCpf = @Ds_CnpjOuCpf")
        sb.AppendLine("      ,Ds_Evento = @Ds_Evento")
        sb.AppendLine("      ,Ds_Protocolo = @Ds_Protocolo")
        sb.AppendLine("      ,Hr_Autorizacao = @Hr_Autorizacao")
        sb.AppendLine("      ,Hr_Evento = @Hr_Evento")
        sb.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sb.AppendLine("      ,No_SequenciaEvento = @No_SequenciaEvento")
        sb.AppendLine("      ,No_TipoEvento = @No_TipoEvento")
        sb.AppendLine("      ,No_VersaoLeiaute = @No_VersaoLeiaute")
        sb.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sb.AppendLine("       And No_Nsu = @No_Nsu")


        Return sb.ToString
    End Function


#End Region

#Region "Excluir"

    ''' <summary>
    ''' String SQL de Delete da tabela EventoNFe
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        ' Removes the rows matching both key parameters. After a delete, the row count no longer
        ' equals the value stored in CheckSumTabela until _selectUpDateCheckSumDeTabelaPAFSQL runs
        ' again.
        Dim sb As New Text.StringBuilder
        sb.AppendLine("DELETE ")
        sb.AppendLine("FROM   EventoNFe")
        sb.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sb.AppendLine("       And No_Nsu = @No_Nsu")


        Return sb.ToString
    End Function

#End Region

#Region "CheckSum de Tabela"

    ''' <summary>
    ''' Verificar se é necessário atualizar o checkSum da tabela de PAF
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim sb As New Text.StringBuilder
        ' Stores in No_CheckSumPAF a checksum over a fixed string literal followed by the non-key
        ' data columns. The key columns and No_CheckSumPAF itself are left out, so the stored
        ' value depends only on row content. It must run after each insert or update of the row,
        ' or _selectValidarCheckSumDeRegistroPAFSQL reports a non-zero difference for that row.
        sb.AppendLine("Update EventoNFe")
        ' This argument list and the one in _selectValidarCheckSumDeRegistroPAFSQL must match in
        ' content and order, including the leading literal, because a different list generally
        ' yields a different checksum. Adding a column to only one of them makes every row fail
        ' validation.
        sb.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ds_ChaveNfe")
        sb.AppendLine("      ,Ds_CnpjOuCpf")
        sb.AppendLine("      ,Ds_Evento")
        sb.AppendLine("      ,Ds_Protocolo")
        sb.AppendLine("      ,Hr_Autorizacao")
        sb.AppendLine("      ,Hr_Evento")
        sb.AppendLine("      ,Ic_Sincronizado")
        sb.AppendLine("      ,No_SequenciaEvento")
        sb.AppendLine("      ,No_TipoEvento")
        sb.AppendLine("      ,No_VersaoLeiaute)")
        sb.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sb.AppendLine("       And No_Nsu = @No_Nsu")
        Return sb.ToString

    End Function

    ''' <summary>
    ''' Verificar se é necessário atualizar o checkSum da tabela de PAF
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim sb As New Text.StringBuilder
        ' Stamps the current row count of EventoNFe into the CheckSumTabela row named 'EventoNFe'.
        ' If that row does not exist the update affects nothing, so CheckSumTabela must already
        ' contain it.
        sb.AppendLine("UPDATE CheckSumTabela")
        sb.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM EventoNFe)")
        sb.AppendLine("WHERE  Nm_Tabela = 'EventoNFe'")
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Verificar se é necessário atualizar o checkSum da tabela de PAF
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim sb As New Text.StringBuilder
        ' Returns the current row count minus the stamped count. With 10 stamped and 12 rows now,
        ' the result is 2; after one unstamped delete from 10 it is -1. Zero means the counts
        ' agree. If CheckSumTabela has no 'EventoNFe' row, the subquery yields NULL and so does
        ' the result. Only counts are compared, so one insert plus one delete still gives zero.
        sb.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sb.AppendLine("                             FROM   CheckSumTabela")
        sb.AppendLine("                            WHERE  Nm_Tabela = 'EventoNFe') As Qt_DiferencaCheckSum")
        sb.AppendLine("FROM   EventoNFe")

        Return sb.ToString

    End Function


    ''' <summary>
    ''' Validar o checksum da tabela de PAF
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim sb As New Text.StringBuilder
        ' For the key pair, returns the stored No_ChecksumPAF minus a checksum recomputed over the
        ' same literal and columns as the stamping update. Zero means the content is unchanged
        ' since the last stamp; any other value means it differs. No row comes back when the key
        ' matches nothing, and a NULL stored checksum gives NULL.
        sb.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ds_ChaveNfe")
        sb.AppendLine("      ,Ds_CnpjOuCpf")
        sb.AppendLine("      ,Ds_Evento")
        sb.AppendLine("      ,Ds_Protocolo")
        sb.AppendLine("      ,Hr_Autorizacao")
        sb.AppendLine("      ,Hr_Evento")
        sb.AppendLine("      ,Ic_Sincronizado")
        sb.AppendLine("      ,No_SequenciaEvento")
        sb.AppendLine("      ,No_TipoEvento")
        sb.AppendLine("      ,No_VersaoLeiaute)")
        sb.AppendLine("FROM   EventoNFe")
        sb.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sb.AppendLine("       And No_Nsu = @No_Nsu")
        Return sb.ToString

    End Function

#End Region


End Class
