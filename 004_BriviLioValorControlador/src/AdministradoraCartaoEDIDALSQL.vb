''' <summary>
''' Builds SQL Server command texts for card-administrator EDI settings and for
''' acquirer-to-establishment links, returning each as a string without running it. Every shared
''' function fills a StringBuilder one line at a time with AppendLine. The SELECT builders read with
''' NoLock hints, and several add a BINARY_CHECKSUM column. Values never go into the text: they
''' appear as @ placeholders, and the caller must bind them under exactly those names. Optional
''' filters turn into a WHERE clause only when their argument is non-zero or non-blank, so the
''' default arguments produce an unfiltered query.
''' </summary>
Friend Class AdministradoraCartaoEDIDALSQL

#Region "Obtenção de SQL de criação/consulta/remoção dos dados"

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        'Inicializa o stringbuilder
        Dim sql As New System.Text.StringBuilder

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Joins acquirer, establishment identification and establishment, so a row appears only for an
    ''' acquirer that has at least one identified establishment. Filters are added only for a
    ''' non-zero id and a non-blank name.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal IdAdministradoraCartao As Int32 = 0, Optional ByVal NmAdministradoraCartao As String = "", Optional NoLeiauteImportacaoEDI As Integer = 0) As String
        'Inicializa o stringbuilder
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       adquirente.ds_raiz_caminho_arquivo_ee,")
        sql.AppendLine("       adquirente.ds_raiz_caminho_historico_arquivo_ee ,")
        sql.AppendLine("       adquirente.id_adquirente,")
        sql.AppendLine("       adquirente.nm_adquirente,")
        sql.AppendLine("       adquirente.ds_dominio_email,")
        sql.AppendLine("       --LeiauteImportacaoEDI.NoLeiauteImportacaoEDI,")
        sql.AppendLine("       identificacao_estabelecimento.no_codigo_estabelecimento,")
        sql.AppendLine("       identificacao_estabelecimento.id_estabelecimento ,")
        sql.AppendLine("       estabelecimento.nm_estabelecimento,")
        sql.AppendLine("       --identificacao_estabelecimento.DsComplementoCaminhoArquivosEDI,")
        ' BINARY_CHECKSUM(*) reduces every column of the joined row to one integer, No_CheckSum.
        ' Two reads of the same row give different numbers when any column changed, though equal
        ' numbers do not strictly prove the rows are equal.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ' NoLock reads without taking shared locks, so the query does not wait on writers but may
        ' see uncommitted rows.
        sql.AppendLine("FROM   adquirente With (NoLock)")
        sql.AppendLine("       INNER JOIN identificacao_estabelecimento With (NoLock) ON identificacao_estabelecimento.id_adquirente    = adquirente.id_adquirente ")
        sql.AppendLine("       --INNER JOIN LeiauteImportacaoEDI With (NoLock) ON LeiauteImportacaoEDI.IdAdministradoraCartao = identificacao_estabelecimento.IdAdministradoraCartao")
        sql.AppendLine("       --                                             AND identificacao_estabelecimento.NoLeiauteImportacaoEDI = LeiauteImportacaoEDI.NoLeiauteImportacaoEDI ")
        sql.AppendLine("       INNER JOIN estabelecimento With (NoLock) ON estabelecimento.id_estabelecimento = identificacao_estabelecimento.id_estabelecimento")
        ' bWhere starts False, so the first active filter emits WHERE and any later one emits And.
        ' For example, id 5 with name "VISA%" gives WHERE, the id test, And, then the Like test.
        Dim bWhere As Boolean
        If (IdAdministradoraCartao <> 0) Then
            If (Not (bWhere)) Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            ' Only the placeholder goes into the text, so the caller must add a parameter named
            ' @IdAdministradoraCartao to the command.
            sql.AppendLine("adquirente.id_adquirente=@IdAdministradoraCartao")
        End If
        ' Trim makes a name of only spaces add no filter. The argument must not be Nothing,
        ' because calling Trim on it would throw.
        If (NmAdministradoraCartao.Trim <> "") Then
            If (Not (bWhere)) Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            ' Wildcards such as % come only from the bound value, because the text holds just the
            ' placeholder.
            sql.AppendLine("Upper(adquirente.nm_adquirente) Like @NmAdministradoraCartao")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Reads EDI settings together with each establishment parameter and its import layout. An id
    ''' of 0 leaves out the WHERE and returns every administrator.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByVal IdAdministradoraCartao As Int32) As String
        'Inicializa o stringbuilder
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       AdministradoraCartaoEDI.DsRaizCaminhoArquivosEDI,")
        sql.AppendLine("       AdministradoraCartaoEDI.DsRaizCaminhoHistoricoArquivosEDI,")
        sql.AppendLine("       AdministradoraCartaoEDI.IdAdministradoraCartao,")
        sql.AppendLine("       AdministradoraCartaoEDI.NmAdministradoraCartao,")
        sql.AppendLine("       AdministradoraCartaoEDI.DsDominioEmail,")
        sql.AppendLine("       LeiauteImportacaoEDI.NoLeiauteImportacaoEDI,")
        sql.AppendLine("       ParametroEDI.NoEstabelecimento,")
        sql.AppendLine("       ParametroEDI.IdCliente,")
        sql.AppendLine("       ParametroEDI.DsComplementoCaminhoArquivosEDI,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   AdministradoraCartaoEDI With (NoLock)")
        sql.AppendLine("       INNER JOIN ParametroEDI With (NoLock) ON ParametroEDI.IdAdministradoraCartao  = AdministradoraCartaoEDI.IdAdministradoraCartao")
        ' The join checks both the administrator id and the layout number, so each parameter row
        ' pairs only with its own layout and not with every layout of the administrator.
        sql.AppendLine("       INNER JOIN LeiauteImportacaoEDI With (NoLock) ON LeiauteImportacaoEDI.IdAdministradoraCartao = ParametroEDI.IdAdministradoraCartao")
        sql.AppendLine("                                         AND ParametroEDI.NoLeiauteImportacaoEDI = LeiauteImportacaoEDI.NoLeiauteImportacaoEDI ")
        Dim bWhere As Boolean
        If (IdAdministradoraCartao <> 0) Then
            If (Not (bWhere)) Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AdministradoraCartaoEDI.IdAdministradoraCartao=@IdAdministradoraCartao")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Fixed text with no filter, so it returns every row of AdministradoraCartaoEDI and takes no
    ''' parameters.
    ''' </summary>
    Friend Shared Function _existeSQLSelect() As String
        'Inicializa o stringbuilder
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       AdministradoraCartaoEDI.DsRaizCaminhoArquivosEDI,")
        sql.AppendLine("       AdministradoraCartaoEDI.DsRaizCaminhoHistoricoArquivosEDI,")
        sql.AppendLine("       AdministradoraCartaoEDI.IdAdministradoraCartao,")
        sql.AppendLine("       AdministradoraCartaoEDI.NmAdministradoraCartao,")
        sql.AppendLine("       AdministradoraCartaoEDI.NoLeiauteImportacao")
        sql.AppendLine("FROM   AdministradoraCartaoEDI With (NoLock)")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns only the checksum, one value for each administrator/parameter pair, with no filter.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect() As String
        'Inicializa o stringbuilder
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   AdministradoraCartaoEDI With (NoLock)")
        sql.AppendLine("       INNER JOIN ParametroEDI With (NoLock) On ParametroEDI.IdAdministradoraCartao  = AdministradoraCartaoEDI.IdAdministradoraCartao")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Uses four placeholders, all of which must be bound. DsRaizCaminhoHistoricoArquivosEDI and
    ''' DsDominioEmail are not in the column list, so the insert does not set them.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        'Inicializa o stringbuilder
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("INSERT INTO AdministradoraCartaoEDI")
        sql.AppendLine("           (DsRaizCaminhoArquivosEDI")
        sql.AppendLine("           ,IdAdministradoraCartao")
        sql.AppendLine("           ,NmAdministradoraCartao")
        sql.AppendLine("           ,NoLeiauteImportacao)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@DsRaizCaminhoArquivosEDI")
        sql.AppendLine("           ,@IdAdministradoraCartao")
        sql.AppendLine("           ,@NmAdministradoraCartao")
        sql.AppendLine("           ,@NoLeiauteImportacao)")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Sets the four columns from their placeholders. The returned text ends after the SET list and
    ''' contains no WHERE clause.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        'Inicializa o stringbuilder
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("Update AdministradoraCartaoEDI")
        sql.AppendLine("SET    DsRaizCaminhoArquivosEDI = @DsRaizCaminhoArquivosEDI")
        sql.AppendLine("      ,IdAdministradoraCartao = @IdAdministradoraCartao")
        sql.AppendLine("      ,NmAdministradoraCartao = @NmAdministradoraCartao")
        sql.AppendLine("      ,NoLeiauteImportacao = @NoLeiauteImportacao")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns only the DELETE and FROM lines, with no WHERE clause in the returned text.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        'Inicializa o stringbuilder
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   AdministradoraCartaoEDI")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Reads the same administrator columns as _obterSQLSelect but without joins, so administrators
    ''' appear even when they have no parameters or layouts. There is also no NoLock hint, so this
    ''' read takes normal shared locks.
    ''' </summary>
    Friend Shared Function _carregarAdministradoraCartaoEDISQLSelect(Optional ByVal IdAdministradoraCartao As Int32 = 0) As String
        'Inicializa o stringbuilder
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       AdministradoraCartaoEDI.DsRaizCaminhoArquivosEDI,")
        sql.AppendLine("       AdministradoraCartaoEDI.DsRaizCaminhoHistoricoArquivosEDI,")
        sql.AppendLine("       AdministradoraCartaoEDI.IdAdministradoraCartao,")
        sql.AppendLine("       AdministradoraCartaoEDI.NmAdministradoraCartao,")
        sql.AppendLine("       AdministradoraCartaoEDI.DsDominioEmail")
        sql.AppendLine("FROM   AdministradoraCartaoEDI")
        Dim bWhere As Boolean
        ' An id of 0, the default, adds no filter and loads every administrator.
        If (IdAdministradoraCartao <> 0) Then
            If (Not (bWhere)) Then
                sql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AdministradoraCartaoEDI.IdAdministradoraCartao=@IdAdministradoraCartao")
        End If

        Return sql.ToString
    End Function

#End Region

End Class
