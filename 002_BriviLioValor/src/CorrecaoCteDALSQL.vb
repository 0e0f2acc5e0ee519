Friend Class CorrecaoCteDALSQL

    ''' <summary>
    ''' Returns one batch that both reads and advances the sequencer for Cd_CorrecaoCte. The
    ''' transaction statements are inside the text, so the whole batch must run as a single command
    ''' for the lock to be held until the commit.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("BEGIN TRANSACTION")
        ' The identifier joins the sequencer value and Parametro.No_BD as text and then converts
        ' the result. For example, No_Sequencial 57 and No_BD 3 give "573", which becomes 573. The
        ' joined digits must fit in an integer for the conversion to succeed.
        SQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        ' Parametro is listed without a join condition, so the result has one row for each
        ' Parametro row, each paired with the sequencer row.
        SQL.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro  ")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_CorrecaoCte'")
        ' The SELECT runs before the UPDATE in the same transaction, and its lock keeps another
        ' session from reading the same value. The identifier returned is therefore the value
        ' before the increment, and the next call gets the following number.
        SQL.AppendLine("UPDATE SequenciadorGeral ")
        SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_CorrecaoCte'")
        SQL.AppendLine("COMMIT TRANSACTION")
        Return SQL.ToString
    End Function

    Friend Shared Function ObterNoSequencialCartaCorrecaoCTeSQL(ByVal CdPessoaUsuaria As Integer, ByVal NoCTe As Integer) As String
        Dim SQL As New System.Text.StringBuilder
        ' IsNull makes the first correction of a CT-e number 1. Later ones continue from the
        ' highest stored value, so existing 1, 2 and 3 yield 4. The filter uses the user and No_CTe.
        SQL.AppendLine("Select IsNull(Max(No_SequencialCorrecao),0) + 1 As No_SequencialCorrecao")
        SQL.AppendLine("From   CorrecaoCTe")
        SQL.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And No_CTe = @NoCTe")
        Return SQL.ToString
    End Function


    Friend Shared Function _consultarSQLSelect(Optional ByVal CdCorrecaoCte As Integer = 0,
                                               Optional ByVal CdPessoaUsuaria As Integer = 0,
                                               Optional ByVal DtEnvioInicial As Date = Nothing,
                                               Optional ByVal DtEnvioFinal As Date = Nothing,
                                               Optional ByVal NoCTe As Integer = 0) As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       CorrecaoCte.Cd_CondecaoDeUsoCorrecaoCte,")
        SQL.AppendLine("       CorrecaoCte.Cd_CorrecaoCte,")
        SQL.AppendLine("       CorrecaoCte.Cd_PessoaEmitente,")
        SQL.AppendLine("       CorrecaoCte.Cd_PessoaUsuaria,")
        SQL.AppendLine("       CorrecaoCte.Cd_TipoCTe,")
        SQL.AppendLine("       CorrecaoCte.Ds_Alteracao,")
        SQL.AppendLine("       CorrecaoCte.Ds_Correcao,")
        SQL.AppendLine("       CorrecaoCte.Ds_Evento,")
        SQL.AppendLine("       CorrecaoCte.Ds_GrupoAlterado,")
        SQL.AppendLine("       CorrecaoCte.Ds_MotivoRejeicao,")
        SQL.AppendLine("       CorrecaoCte.Ds_Protocolo,")
        SQL.AppendLine("       CorrecaoCte.Ds_ProtocoloCancelamento,")
        SQL.AppendLine("       CorrecaoCte.Dt_Envio,")
        SQL.AppendLine("       CorrecaoCte.Ic_Sincronizado,")
        SQL.AppendLine("       CorrecaoCte.Nm_CampoAlterado,")
        SQL.AppendLine("       CorrecaoCte.No_CTe,")
        SQL.AppendLine("       CorrecaoCte.No_SequencialCorrecao,")
        ' BINARY_CHECKSUM(*) is computed over the row's columns, so comparing it with a later read
        ' of the same row shows whether its values changed. Different rows can still share a
        ' checksum.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   CorrecaoCte")
        ' bCondicao starts False, so the first filter added writes WHERE and each later one writes
        ' And.
        Dim bCondicao As Boolean
        If CdCorrecaoCte <> 0 Then
            If Not bCondicao Then
                SQL.AppendLine("WHERE    ")
                bCondicao = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CorrecaoCte.Cd_CorrecaoCte=@CdCorrecaoCte")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not bCondicao Then
                SQL.AppendLine("WHERE    ")
                bCondicao = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CorrecaoCte.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' The date range is applied only when both bounds are given; with only one bound set, no
        ' date filter is added. Between includes both end values.
        If DtEnvioInicial <> Nothing And DtEnvioFinal <> Nothing Then
            If Not bCondicao Then
                SQL.AppendLine("WHERE    ")
                bCondicao = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CorrecaoCte.Dt_Envio Between @DtEnvioInicial AND @DtEnvioFinal")
        End If
        ' For an Integer, Nothing is 0, so this is the same zero test used for the other keys.
        If NoCTe <> Nothing Then
            If Not bCondicao Then
                SQL.AppendLine("WHERE    ")
                bCondicao = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CorrecaoCte.No_CTe =@NoCTe")
        End If
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' The ByRef arguments are only read. The column list and filter logic match
    ''' _consultarSQLSelect but are limited to the two keys, so with both keys at zero the query
    ''' returns every row.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdCorrecaoCte As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       CorrecaoCte.Cd_CondecaoDeUsoCorrecaoCte,")
        SQL.AppendLine("       CorrecaoCte.Cd_CorrecaoCte,")
        SQL.AppendLine("       CorrecaoCte.Cd_PessoaEmitente,")
        SQL.AppendLine("       CorrecaoCte.Cd_PessoaUsuaria,")
        SQL.AppendLine("       CorrecaoCte.Cd_TipoCTe,")
        SQL.AppendLine("       CorrecaoCte.Ds_Alteracao,")
        SQL.AppendLine("       CorrecaoCte.Ds_Correcao,")
        SQL.AppendLine("       CorrecaoCte.Ds_Evento,")
        SQL.AppendLine("       CorrecaoCte.Ds_GrupoAlterado,")
        SQL.AppendLine("       CorrecaoCte.Ds_MotivoRejeicao,")
        SQL.AppendLine("       CorrecaoCte.Ds_Protocolo,")
        SQL.AppendLine("       CorrecaoCte.Ds_ProtocoloCancelamento,")
        SQL.AppendLine("       CorrecaoCte.Dt_Envio,")
        SQL.AppendLine("       CorrecaoCte.Ic_Sincronizado,")
        SQL.AppendLine("       CorrecaoCte.Nm_CampoAlterado,")
        SQL.AppendLine("       CorrecaoCte.No_CTe,")
        SQL.AppendLine("       CorrecaoCte.No_SequencialCorrecao,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   CorrecaoCte")
        Dim bCondicao As Boolean
        If CdCorrecaoCte <> 0 Then
            If Not bCondicao Then
                SQL.AppendLine("WHERE    ")
                bCondicao = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CorrecaoCte.Cd_CorrecaoCte=@CdCorrecaoCte")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not bCondicao Then
                SQL.AppendLine("WHERE    ")
                bCondicao = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CorrecaoCte.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return SQL.ToString
    End Function


    ''' <summary>
    ''' Builds the same query as _obterSQLSelect without the No_CheckSum column. Whether a row
    ''' exists is left to the caller to judge from the rows returned.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdCorrecaoCte As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       CorrecaoCte.Cd_CondecaoDeUsoCorrecaoCte,")
        SQL.AppendLine("       CorrecaoCte.Cd_CorrecaoCte,")
        SQL.AppendLine("       CorrecaoCte.Cd_PessoaEmitente,")
        SQL.AppendLine("       CorrecaoCte.Cd_PessoaUsuaria,")
        SQL.AppendLine("       CorrecaoCte.Cd_TipoCTe,")
        SQL.AppendLine("       CorrecaoCte.Ds_Alteracao,")
        SQL.AppendLine("       CorrecaoCte.Ds_Correcao,")
        SQL.AppendLine("       CorrecaoCte.Ds_Evento,")
        SQL.AppendLine("       CorrecaoCte.Ds_GrupoAlterado,")
        SQL.AppendLine("       CorrecaoCte.Ds_MotivoRejeicao,")
        SQL.AppendLine("       CorrecaoCte.Ds_Protocolo,")
        SQL.AppendLine("       CorrecaoCte.Ds_ProtocoloCancelamento,")
        SQL.AppendLine("       CorrecaoCte.Dt_Envio,")
        SQL.AppendLine("       CorrecaoCte.Ic_Sincronizado,")
        SQL.AppendLine("       CorrecaoCte.Nm_CampoAlterado,")
        SQL.AppendLine("       CorrecaoCte.No_CTe,")
        SQL.AppendLine("       CorrecaoCte.No_SequencialCorrecao")
        SQL.AppendLine("FROM   CorrecaoCte")
        Dim bCondicao As Boolean
        If CdCorrecaoCte <> 0 Then
            If Not bCondicao Then
                SQL.AppendLine("WHERE    ")
                bCondicao = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CorrecaoCte.Cd_CorrecaoCte=@CdCorrecaoCte")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not bCondicao Then
                SQL.AppendLine("WHERE    ")
                bCondicao = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CorrecaoCte.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Returns only the checksum for the rows matching the keys. It is computed the same way as the
    ''' No_CheckSum column in _obterSQLSelect and _consultarSQLSelect, so the two values can be
    ''' compared.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCorrecaoCte As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   CorrecaoCte")
        Dim bCondicao As Boolean
        If CdCorrecaoCte <> 0 Then
            If Not bCondicao Then
                SQL.AppendLine("WHERE    ")
                bCondicao = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CorrecaoCte.Cd_CorrecaoCte=@CdCorrecaoCte")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not bCondicao Then
                SQL.AppendLine("WHERE    ")
                bCondicao = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CorrecaoCte.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Every column, including the key Cd_CorrecaoCte and No_SequencialCorrecao, comes from a
    ''' parameter, so the caller supplies the identifier and the sequence number before inserting.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("INSERT INTO CorrecaoCte")
        SQL.AppendLine("           (Cd_CondecaoDeUsoCorrecaoCte")
        SQL.AppendLine("           ,Cd_CorrecaoCte")
        SQL.AppendLine("           ,Cd_PessoaEmitente")
        SQL.AppendLine("           ,Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Cd_TipoCTe")
        SQL.AppendLine("           ,Ds_Alteracao")
        SQL.AppendLine("           ,Ds_Correcao")
        SQL.AppendLine("           ,Ds_Evento")
        SQL.AppendLine("           ,Ds_GrupoAlterado")
        SQL.AppendLine("           ,Ds_MotivoRejeicao")
        SQL.AppendLine("           ,Ds_Protocolo")
        SQL.AppendLine("           ,Ds_ProtocoloCancelamento")
        SQL.AppendLine("           ,Dt_Envio")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,Nm_CampoAlterado")
        SQL.AppendLine("           ,No_CTe")
        SQL.AppendLine("           ,No_SequencialCorrecao)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_CondecaoDeUsoCorrecaoCte")
        SQL.AppendLine("           ,@Cd_CorrecaoCte")
        SQL.AppendLine("           ,@Cd_PessoaEmitente")
        SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Cd_TipoCTe")
        SQL.AppendLine("           ,@Ds_Alteracao")
        SQL.AppendLine("           ,@Ds_Correcao")
        SQL.AppendLine("           ,@Ds_Evento")
        SQL.AppendLine("           ,@Ds_GrupoAlterado")
        SQL.AppendLine("           ,@Ds_MotivoRejeicao")
        SQL.AppendLine("           ,@Ds_Protocolo")
        SQL.AppendLine("           ,@Ds_ProtocoloCancelamento")
        SQL.AppendLine("           ,@Dt_Envio")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@Nm_CampoAlterado")
        SQL.AppendLine("           ,@No_CTe")
        SQL.AppendLine("           ,@No_SequencialCorrecao)")
        Return SQL.ToString
    End Function


    ''' <summary>
    ''' Cd_CorrecaoCte and Cd_PessoaUsuaria are not in the SET list; they only select the row, so
    ''' this statement cannot change them. Every other column is overwritten, so values that should
    ''' not change must be passed back as they were read.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("Update CorrecaoCte")
        SQL.AppendLine("SET    Cd_CondecaoDeUsoCorrecaoCte = @Cd_CondecaoDeUsoCorrecaoCte")
        SQL.AppendLine("      ,Cd_PessoaEmitente = @Cd_PessoaEmitente")
        SQL.AppendLine("      ,Cd_TipoCTe = @Cd_TipoCTe")
        SQL.AppendLine("      ,Ds_Alteracao = @Ds_Alteracao")
        SQL.AppendLine("      ,Ds_Correcao = @Ds_Correcao")
        SQL.AppendLine("      ,Ds_Evento = @Ds_Evento")
        SQL.AppendLine("      ,Ds_GrupoAlterado = @Ds_GrupoAlterado")
        SQL.AppendLine("      ,Ds_MotivoRejeicao = @Ds_MotivoRejeicao")
        SQL.AppendLine("      ,Ds_Protocolo = @Ds_Protocolo")
        SQL.AppendLine("      ,Ds_ProtocoloCancelamento = @Ds_ProtocoloCancelamento")
        SQL.AppendLine("      ,Dt_Envio = @Dt_Envio")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_CampoAlterado = @Nm_CampoAlterado")
        SQL.AppendLine("      ,No_CTe = @No_CTe")
        SQL.AppendLine("      ,No_SequencialCorrecao = @No_SequencialCorrecao")
        SQL.AppendLine("WHERE  Cd_CorrecaoCte = @Cd_CorrecaoCte")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return SQL.ToString
    End Function


    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   CorrecaoCte")
        SQL.AppendLine("WHERE  Cd_CorrecaoCte = @Cd_CorrecaoCte")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return SQL.ToString
    End Function

    Friend Shared Function _obterUltimaCartaCorrecaoSQL(ByVal CdPessoaUsuaria As Integer, ByVal NoCTe As Integer) As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("Select top 1")
        SQL.AppendLine("       Ds_Correcao")
        SQL.AppendLine("From   CorrecaoCTe")
        SQL.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And No_CTe = @NoCTe")
        SQL.AppendLine("Order By No_SequencialCorrecao desc")
        Return SQL.ToString
    End Function
End Class
