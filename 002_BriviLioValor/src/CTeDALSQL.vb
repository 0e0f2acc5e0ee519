Friend Class CTeDALSQL

#Region "SQL"
#Region "Select"
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim _SQL As New System.Text.StringBuilder
        ' Local temporary tables are stored in tempdb under a name padded with a generated suffix,
        ' so the lookup uses OBJECT_ID, which resolves the name for this connection only. The drop
        ' lets the batch run again on a connection that already holds #NoCTe.
        _SQL.AppendLine("If OBJECT_ID('tempdb..#NoCTe') Is Not Null")
        _SQL.AppendLine("DROP TABLE #NoCTe")
        _SQL.AppendLine("")
        ' An aggregate with no GROUP BY yields exactly one row even when no CTe matches, so #NoCTe
        ' always holds a single value.
        _SQL.AppendLine("SELECT IsNull(MAX(No_CTe),0) + 1 As ProximoNo_CTe")
        _SQL.AppendLine("INTO   #NoCTe")
        _SQL.AppendLine("FROM   CTe")
        _SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _SQL.AppendLine("       And Cd_TipoCTe = @CdTipoCTe")
        _SQL.AppendLine("")
        ' SELECT INTO sends no rows to the client, so this last statement is the one whose single
        ' ProximoNo_CTe column the caller reads; MAX over the single row simply returns it.
        _SQL.AppendLine("SELECT Max(ProximoNo_CTe) As ProximoNo_CTe")
        _SQL.AppendLine("FROM   #NoCTe")
        _SQL.AppendLine("")
        Return _SQL.ToString()
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdCidadeFim As Integer = 0, Optional ByVal CdCidadeInicio As Integer = 0, Optional ByVal CdPessoaDestinatario As Integer = 0, Optional ByVal CdPessoaEmitente As Integer = 0, Optional ByVal CdPessoaExpedidor As Integer = 0, Optional ByVal CdPessoaRecebedor As Integer = 0, Optional ByVal CdPessoaRemetente As Integer = 0, Optional ByVal CdPessoaSeguradora As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoCTe As Integer = 0, Optional ByVal DsChaveCTe As String = "", Optional ByVal DsMotivoRejeicao As String = "", Optional ByVal HrEmissaoInicial As Date = Nothing, Optional ByVal HrEmissaoFinal As Date = Nothing, Optional ByVal NoCTe As Integer = 0, Optional ByVal NoModal As Integer = 0, Optional ByVal NoModelo As Integer = 0, Optional ByVal NoSerie As Integer = 0, Optional ByVal NoStatusCTe As Integer = -1, Optional ByVal NoTipoCTe As Integer = 0, Optional ByVal NoTipoEmissao As Integer = 0, Optional ByVal NmPessoaDestinatario As String = "") As String

        Dim _SQL As New System.Text.StringBuilder
        _SQL.AppendLine("SELECT ")
        _SQL.AppendLine("       CTe.Cd_Cfop,")
        _SQL.AppendLine("       CTe.Cd_CidadeFim,")
        _SQL.AppendLine("       CTe.Cd_CidadeInicio,")
        _SQL.AppendLine("       CTe.Cd_PessoaDestinatario,")
        _SQL.AppendLine("       CTe.Cd_PessoaEmitente,")
        _SQL.AppendLine("       CTe.Cd_PessoaExpedidor,")
        _SQL.AppendLine("       CTe.Cd_PessoaRecebedor,")
        _SQL.AppendLine("       CTe.Cd_PessoaRemetente,")
        _SQL.AppendLine("       CTe.Cd_PessoaSeguradora,")
        _SQL.AppendLine("       CTe.Cd_PessoaUsuaria,")
        _SQL.AppendLine("       CTe.Cd_TipoCTe,")
        _SQL.AppendLine("       CTe.Ds_ChaveCTe,")
        _SQL.AppendLine("       CTe.Ds_ClienteRetira,")
        _SQL.AppendLine("       CTe.Ds_Cst,")
        _SQL.AppendLine("       CTe.Ds_InformacoesComplmentares,")
        _SQL.AppendLine("       CTe.Ds_MotivoRejeicao,")
        _SQL.AppendLine("       CTe.Ds_OutrasCaracteristicasDaCarga,")
        _SQL.AppendLine("       CTe.Ds_ProdutoPredominante,")
        _SQL.AppendLine("       CTe.Ds_ProtocoloCTe,")
        _SQL.AppendLine("       CTe.Ds_XML,")
        _SQL.AppendLine("       CTe.Dt_PrevistaEntrega,")
        _SQL.AppendLine("       CTe.Hr_Emissao,")
        _SQL.AppendLine("       CTe.Ic_ClienteRetira,")
        _SQL.AppendLine("       CTe.Ic_Sincronizado,")
        _SQL.AppendLine("       CTe.No_CTe,")
        _SQL.AppendLine("       CTe.No_Modal,")
        _SQL.AppendLine("       CTe.No_Modelo,")
        _SQL.AppendLine("       CTe.No_Serie,")
        _SQL.AppendLine("       CTe.No_StatusCTe,")
        _SQL.AppendLine("       CTe.No_TipoCTe,")
        _SQL.AppendLine("       CTe.No_TipoEmissao,")
        _SQL.AppendLine("       CTe.No_TipoMedida,")
        _SQL.AppendLine("       CTe.No_TipoMedida1,")
        _SQL.AppendLine("       CTe.No_Tomador,")
        _SQL.AppendLine("       CTe.No_UnidadeMedida,")
        _SQL.AppendLine("       CTe.Qt_Carga,")
        _SQL.AppendLine("       CTe.Qt_PesoCarga,")
        _SQL.AppendLine("       CTe.Qt_Volume,")
        _SQL.AppendLine("       CTe.Tx_Icms,")
        _SQL.AppendLine("       CTe.Tx_ReducaoBaseCalculo,")
        _SQL.AppendLine("       CTe.Vl_BaseCalculoICMS,")
        _SQL.AppendLine("       CTe.Vl_Credito,")
        _SQL.AppendLine("       CTe.Vl_Frete,")
        _SQL.AppendLine("       CTe.Vl_Icms,")
        _SQL.AppendLine("       CTe.Vl_Receber,")
        _SQL.AppendLine("       CTe.Vl_TotalCarga,")
        _SQL.AppendLine("       CTe.Ds_XML,")
        _SQL.AppendLine("       CTe.No_cCT,")
        _SQL.AppendLine("       CTe.Cd_ContaAReceber,")
        _SQL.AppendLine("       CTe.Cd_PessoaTomador,")
        ' Maps the status number to display text. Values 3 and any value not listed give an empty
        ' string. Example: No_StatusCTe = 4 yields 'STATUS CTe VALIDADA IMPRESSA', and 3 yields
        ' ''.
        _SQL.AppendLine("       Case CTe.No_StatusCTe When 0 Then 'STATUS CTe A ENVIAR' When 1 Then 'STATUS CTe VALIDADA A IMPRIMIR' When 2 Then 'STATUS CTe CANCELADA' When 4 Then 'STATUS CTe VALIDADA IMPRESSA' When 5 Then 'STATUS CTe INUTILIZADA' Else '' End As Ds_StatusCTe,")
        _SQL.AppendLine("       PessoaEmitente.Nm_Pessoa As Nm_PessoaEmitente,")
        _SQL.AppendLine("       PessoaRemetente.Nm_Pessoa As Nm_PessoaRemetente,")
        _SQL.AppendLine("       PessoaExpedidor.Nm_Pessoa As Nm_PessoaExpedidor,")
        _SQL.AppendLine("       PessoaRecebedor.Nm_Pessoa As Nm_PessoaRecebedor,")
        _SQL.AppendLine("       PessoaDestinatario.Nm_Pessoa As Nm_PessoaDestinatario,")
        _SQL.AppendLine("       PessoaTomador.Nm_Pessoa As Nm_PessoaTomador,")
        ' With *, the checksum covers every column of every table in the FROM clause, including
        ' the joined Pessoa rows. It therefore changes when the CTe row or one of those people
        ' changes, though two different rows can produce the same value. _obterNoCheckSumSQLSelect
        ' uses the same FROM and joins, so its value for the same key can be compared with this
        ' one.
        _SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _SQL.AppendLine("FROM   CTe")
        ' The INNER joins on emitente, remetente and destinatario drop any CTe whose code has no
        ' matching Pessoa row or is NULL. The LEFT joins keep the CTe and return NULL names
        ' instead.
        _SQL.AppendLine("       INNER JOIN Pessoa As PessoaEmitente On PessoaEmitente.Cd_Pessoa = Cte.Cd_PessoaEmitente")
        _SQL.AppendLine("       INNER JOIN Pessoa As PessoaRemetente  On PessoaRemetente.Cd_Pessoa = Cte.Cd_PessoaRemetente")
        _SQL.AppendLine("       LEFT JOIN Pessoa As PessoaExpedidor On PessoaExpedidor.Cd_Pessoa = Cte.Cd_PessoaExpedidor")
        _SQL.AppendLine("       LEFT JOIN Pessoa As PessoaRecebedor On PessoaRecebedor.Cd_Pessoa = Cte.Cd_PessoaRecebedor")
        _SQL.AppendLine("       INNER JOIN Pessoa As PessoaDestinatario On PessoaDestinatario.Cd_Pessoa = Cte.Cd_PessoaDestinatario")
        ' No column from PessoaSegurada is selected, but the join still feeds that Pessoa row into
        ' BINARY_CHECKSUM(*) and can repeat a CTe if several Pessoa rows share the code.
        _SQL.AppendLine("       LEFT JOIN Pessoa As PessoaSegurada On PessoaSegurada.Cd_Pessoa = Cte.Cd_PessoaSeguradora")
        _SQL.AppendLine("       LEFT JOIN Pessoa As PessoaTomador On PessoaTomador.Cd_Pessoa = Cte.Cd_PessoaTomador")

        ' _Where starts False, so the first condition added opens with WHERE and each later one
        ' with And. Every block below follows this pattern, so blocks can be added or reordered
        ' without breaking the syntax.
        Dim _Where As Boolean
        ' For an Integer, comparing with Nothing compares with 0, so only nonzero codes filter.
        If CdCidadeFim <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("CTe.Cd_CidadeFim=@CdCidadeFim")
        End If

        If CdCidadeInicio <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("CTe.Cd_CidadeInicio=@CdCidadeInicio")
        End If

        If CdPessoaDestinatario <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("CTe.Cd_PessoaDestinatario=@CdPessoaDestinatario")
        End If

        If CdPessoaEmitente <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("CTe.Cd_PessoaEmitente=@CdPessoaEmitente")
        End If

        If CdPessoaExpedidor <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("CTe.Cd_PessoaExpedidor=@CdPessoaExpedidor")
        End If

        If CdPessoaRecebedor <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("CTe.Cd_PessoaRecebedor=@CdPessoaRecebedor")
        End If

        If CdPessoaRemetente <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("CTe.Cd_PessoaRemetente=@CdPessoaRemetente")
        End If

        If CdPessoaSeguradora <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("CTe.Cd_PessoaSeguradora=@CdPessoaSeguradora")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("CTe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdTipoCTe <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("CTe.Cd_TipoCTe=@CdTipoCTe")
        End If

        ' Trim is called on the argument, so it must not be Nothing. A value made only of spaces
        ' adds no filter. The column is upper-cased and matched with Like, but no wildcard or case
        ' change is applied to the value here, so the caller's bound @DsChaveCTe must already
        ' carry any % and be in upper case to match.
        If DsChaveCTe.Trim <> "" Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("Upper(CTe.Ds_ChaveCTe) Like @DsChaveCTe")
        End If

        ' Uses the same Trim and Upper/Like rule as the key filter: the bound @DsMotivoRejeicao
        ' supplies the pattern and its case.
        If DsMotivoRejeicao.Trim <> "" Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("Upper(CTe.Ds_MotivoRejeicao) Like @DsMotivoRejeicao")
        End If

        ' The date range applies only when both ends are set. A Date left at Nothing is
        ' DateTime.MinValue, so passing MinValue counts as unset. Converting Hr_Emissao to Date
        ' drops the time, so a document emitted late on the final day still falls inside Between.
        If HrEmissaoInicial <> Nothing And HrEmissaoFinal <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("Convert(Date,CTe.Hr_Emissao) Between @HrEmissaoInicial AND @HrEmissaoFinal")
        End If

        If NoCTe <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("CTe.No_CTe=@NoCTe")
        End If

        If NoModal <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("CTe.No_Modal=@NoModal")
        End If

        If NoModelo <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("CTe.No_Modelo=@NoModelo")
        End If

        If NoSerie <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("CTe.No_Serie=@NoSerie")
        End If

        ' -1 is the "no filter" marker here, which keeps status 0 searchable, unlike the
        ' zero-defaulted filters.
        If NoStatusCTe <> -1 Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("CTe.No_StatusCTe=@NoStatusCTe")
        End If

        If NoTipoCTe <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("CTe.No_TipoCTe=@NoTipoCTe")
        End If

        If NoTipoEmissao <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("CTe.No_TipoEmissao=@NoTipoEmissao")
        End If

        ' Unlike the two text filters above, this one is not trimmed and not upper-cased: a value
        ' of spaces still adds a condition, and matching follows the column's collation. It
        ' filters on the joined Pessoa name, not on a CTe column.
        If NmPessoaDestinatario <> String.Empty Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                ' This And line is spaced differently from the others, but AppendLine's line break
                ' still separates it from the condition that follows.
                _SQL.AppendLine("        And")
            End If
            _SQL.AppendLine("PessoaDestinatario.Nm_Pessoa Like @NmPessoaDestinatario")
        End If

        Return _SQL.ToString()
    End Function

    ''' <summary>
    ''' Selects the same columns and joins as the search, filtered only by the four key columns that
    ''' the update and delete statements use. The ByRef arguments are only read, never assigned. A
    ''' key argument left at 0 drops its condition, so a missing part widens the result to every row
    ''' matching the remaining parts.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCTe As Integer, ByRef NoCTe As Integer) As String
        Dim _SQL As New System.Text.StringBuilder
        _SQL.AppendLine("SELECT ")
        _SQL.AppendLine("       CTe.Cd_Cfop,")
        _SQL.AppendLine("       CTe.Cd_CidadeFim,")
        _SQL.AppendLine("       CTe.Cd_CidadeInicio,")
        _SQL.AppendLine("       CTe.Cd_PessoaDestinatario,")
        _SQL.AppendLine("       CTe.Cd_PessoaEmitente,")
        _SQL.AppendLine("       CTe.Cd_PessoaExpedidor,")
        _SQL.AppendLine("       CTe.Cd_PessoaRecebedor,")
        _SQL.AppendLine("       CTe.Cd_PessoaRemetente,")
        _SQL.AppendLine("       CTe.Cd_PessoaSeguradora,")
        _SQL.AppendLine("       CTe.Cd_PessoaUsuaria,")
        _SQL.AppendLine("       CTe.Cd_TipoCTe,")
        _SQL.AppendLine("       CTe.Ds_ChaveCTe,")
        _SQL.AppendLine("       CTe.Ds_ClienteRetira,")
        _SQL.AppendLine("       CTe.Ds_Cst,")
        _SQL.AppendLine("       CTe.Ds_InformacoesComplmentares,")
        _SQL.AppendLine("       CTe.Ds_MotivoRejeicao,")
        _SQL.AppendLine("       CTe.Ds_OutrasCaracteristicasDaCarga,")
        _SQL.AppendLine("       CTe.Ds_ProdutoPredominante,")
        _SQL.AppendLine("       CTe.Ds_ProtocoloCTe,")
        _SQL.AppendLine("       CTe.Ds_XML,")
        _SQL.AppendLine("       CTe.Dt_PrevistaEntrega,")
        _SQL.AppendLine("       CTe.Hr_Emissao,")
        _SQL.AppendLine("       CTe.Ic_ClienteRetira,")
        _SQL.AppendLine("       CTe.Ic_Sincronizado,")
        _SQL.AppendLine("       CTe.No_CTe,")
        _SQL.AppendLine("       CTe.No_Modal,")
        _SQL.AppendLine("       CTe.No_Modelo,")
        _SQL.AppendLine("       CTe.No_Serie,")
        _SQL.AppendLine("       CTe.No_StatusCTe,")
        _SQL.AppendLine("       CTe.No_TipoCTe,")
        _SQL.AppendLine("       CTe.No_TipoEmissao,")
        _SQL.AppendLine("       CTe.No_TipoMedida,")
        _SQL.AppendLine("       CTe.No_TipoMedida1,")
        _SQL.AppendLine("       CTe.No_Tomador,")
        _SQL.AppendLine("       CTe.No_UnidadeMedida,")
        _SQL.AppendLine("       CTe.Qt_Carga,")
        _SQL.AppendLine("       CTe.Qt_PesoCarga,")
        _SQL.AppendLine("       CTe.Qt_Volume,")
        _SQL.AppendLine("       CTe.Tx_Icms,")
        _SQL.AppendLine("       CTe.Tx_ReducaoBaseCalculo,")
        _SQL.AppendLine("       CTe.Vl_BaseCalculoICMS,")
        _SQL.AppendLine("       CTe.Vl_Credito,")
        _SQL.AppendLine("       CTe.Vl_Frete,")
        _SQL.AppendLine("       CTe.Vl_Icms,")
        _SQL.AppendLine("       CTe.Vl_Receber,")
        _SQL.AppendLine("       CTe.Vl_TotalCarga,")
        _SQL.AppendLine("       CTe.Ds_XML,")
        _SQL.AppendLine("       CTe.No_cCT,")
        _SQL.AppendLine("       CTe.Cd_ContaAReceber,")
        _SQL.AppendLine("       CTe.Cd_PessoaTomador,")
        _SQL.AppendLine("       Case CTe.No_StatusCTe When 0 Then 'STATUS CTe A ENVIAR' When 1 Then 'STATUS CTe VALIDADA A IMPRIMIR' When 2 Then 'STATUS CTe CANCELADA' When 4 Then 'STATUS CTe VALIDADA IMPRESSA' When 5 Then 'STATUS CTe INUTILIZADA' Else '' End As Ds_StatusCTe,")
        _SQL.AppendLine("       PessoaEmitente.Nm_Pessoa As Nm_PessoaEmitente,")
        _SQL.AppendLine("       PessoaRemetente.Nm_Pessoa As Nm_PessoaRemetente,")
        _SQL.AppendLine("       PessoaExpedidor.Nm_Pessoa As Nm_PessoaExpedidor,")
        _SQL.AppendLine("       PessoaRecebedor.Nm_Pessoa As Nm_PessoaRecebedor,")
        _SQL.AppendLine("       PessoaDestinatario.Nm_Pessoa As Nm_PessoaDestinatario,")
        _SQL.AppendLine("       PessoaTomador.Nm_Pessoa As Nm_PessoaTomador,")
        _SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _SQL.AppendLine("FROM   CTe")
        _SQL.AppendLine("       INNER JOIN Pessoa As PessoaEmitente On PessoaEmitente.Cd_Pessoa = Cte.Cd_PessoaEmitente")
        _SQL.AppendLine("       INNER JOIN Pessoa As PessoaRemetente  On PessoaRemetente.Cd_Pessoa = Cte.Cd_PessoaRemetente")
        _SQL.AppendLine("       LEFT JOIN Pessoa As PessoaExpedidor On PessoaExpedidor.Cd_Pessoa = Cte.Cd_PessoaExpedidor")
        _SQL.AppendLine("       LEFT JOIN Pessoa As PessoaRecebedor On PessoaRecebedor.Cd_Pessoa = Cte.Cd_PessoaRecebedor")
        _SQL.AppendLine("       INNER JOIN Pessoa As PessoaDestinatario On PessoaDestinatario.Cd_Pessoa = Cte.Cd_PessoaDestinatario")
        _SQL.AppendLine("       LEFT JOIN Pessoa As PessoaSegurada On PessoaSegurada.Cd_Pessoa = Cte.Cd_PessoaSeguradora")
        _SQL.AppendLine("       LEFT JOIN Pessoa As PessoaTomador On PessoaTomador.Cd_Pessoa = Cte.Cd_PessoaTomador")

        ' Each key argument adds a condition in the fixed order emitente, user, type, number, and
        ' each one needs its parameter bound: @CdPessoaEmitente, @CdPessoaUsuaria, @CdTipoCTe,
        ' @NoCTe.
        Dim _Where As Boolean
        If CdPessoaEmitente <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("CTe.Cd_PessoaEmitente=@CdPessoaEmitente")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("CTe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdTipoCTe <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("CTe.Cd_TipoCTe=@CdTipoCTe")
        End If

        If NoCTe <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("CTe.No_CTe=@NoCTe")
        End If

        Return _SQL.ToString()
    End Function

    ''' <summary>
    ''' Returns the same CTe columns as _obterSQLSelect but with no Pessoa joins, no status text and
    ''' no checksum. A row whose emitente, remetente or destinatario has no Pessoa match is still
    ''' found here, while the inner joins in _obterSQLSelect would leave it out.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCTe As Integer, ByRef NoCTe As Integer) As String
        Dim _SQL As New System.Text.StringBuilder
        _SQL.AppendLine("SELECT ")
        _SQL.AppendLine("       CTe.Cd_Cfop,")
        _SQL.AppendLine("       CTe.Cd_CidadeFim,")
        _SQL.AppendLine("       CTe.Cd_CidadeInicio,")
        _SQL.AppendLine("       CTe.Cd_PessoaDestinatario,")
        _SQL.AppendLine("       CTe.Cd_PessoaEmitente,")
        _SQL.AppendLine("       CTe.Cd_PessoaExpedidor,")
        _SQL.AppendLine("       CTe.Cd_PessoaRecebedor,")
        _SQL.AppendLine("       CTe.Cd_PessoaRemetente,")
        _SQL.AppendLine("       CTe.Cd_PessoaSeguradora,")
        _SQL.AppendLine("       CTe.Cd_PessoaUsuaria,")
        _SQL.AppendLine("       CTe.Cd_TipoCTe,")
        _SQL.AppendLine("       CTe.Ds_ChaveCTe,")
        _SQL.AppendLine("       CTe.Ds_ClienteRetira,")
        _SQL.AppendLine("       CTe.Ds_Cst,")
        _SQL.AppendLine("       CTe.Ds_InformacoesComplmentares,")
        _SQL.AppendLine("       CTe.Ds_MotivoRejeicao,")
        _SQL.AppendLine("       CTe.Ds_OutrasCaracteristicasDaCarga,")
        _SQL.AppendLine("       CTe.Ds_ProdutoPredominante,")
        _SQL.AppendLine("       CTe.Ds_ProtocoloCTe,")
        _SQL.AppendLine("       CTe.Ds_XML,")
        _SQL.AppendLine("       CTe.Dt_PrevistaEntrega,")
        _SQL.AppendLine("       CTe.Hr_Emissao,")
        _SQL.AppendLine("       CTe.Ic_ClienteRetira,")
        _SQL.AppendLine("       CTe.Ic_Sincronizado,")
        _SQL.AppendLine("       CTe.No_CTe,")
        _SQL.AppendLine("       CTe.No_Modal,")
        _SQL.AppendLine("       CTe.No_Modelo,")
        _SQL.AppendLine("       CTe.No_Serie,")
        _SQL.AppendLine("       CTe.No_StatusCTe,")
        _SQL.AppendLine("       CTe.No_TipoCTe,")
        _SQL.AppendLine("       CTe.No_TipoEmissao,")
        _SQL.AppendLine("       CTe.No_TipoMedida,")
        _SQL.AppendLine("       CTe.No_TipoMedida1,")
        _SQL.AppendLine("       CTe.No_Tomador,")
        _SQL.AppendLine("       CTe.No_UnidadeMedida,")
        _SQL.AppendLine("       CTe.Qt_Carga,")
        _SQL.AppendLine("       CTe.Qt_PesoCarga,")
        _SQL.AppendLine("       CTe.Qt_Volume,")
        _SQL.AppendLine("       CTe.Tx_Icms,")
        _SQL.AppendLine("       CTe.Tx_ReducaoBaseCalculo,")
        _SQL.AppendLine("       CTe.Vl_BaseCalculoICMS,")
        _SQL.AppendLine("       CTe.Vl_Credito,")
        _SQL.AppendLine("       CTe.Vl_Frete,")
        _SQL.AppendLine("       CTe.Vl_Icms,")
        _SQL.AppendLine("       CTe.Vl_Receber,")
        _SQL.AppendLine("       CTe.Vl_TotalCarga,")
        _SQL.AppendLine("       CTe.No_cCT,")
        _SQL.AppendLine("       CTe.Cd_ContaAReceber,")
        _SQL.AppendLine("       CTe.Cd_PessoaTomador")
        _SQL.AppendLine("FROM   CTe")

        ' Uses the same optional four-key filter as _obterSQLSelect, so both queries need the same
        ' parameters.
        Dim _Where As Boolean
        If CdPessoaEmitente <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("CTe.Cd_PessoaEmitente=@CdPessoaEmitente")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("CTe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdTipoCTe <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("CTe.Cd_TipoCTe=@CdTipoCTe")
        End If

        If NoCTe <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("CTe.No_CTe=@NoCTe")
        End If

        Return _SQL.ToString()
    End Function

    ''' <summary>
    ''' Returns only BINARY_CHECKSUM(*) over the same FROM clause and joins as the full selects.
    ''' Because * expands from the FROM clause, not from the select list, an unchanged row gives the
    ''' same No_CheckSum here as in _obterSQLSelect or _consultarSQLSelect.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCTe As Integer, ByRef NoCTe As Integer) As String
        Dim _SQL As New System.Text.StringBuilder
        _SQL.AppendLine("SELECT ")
        _SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _SQL.AppendLine("FROM   CTe")
        _SQL.AppendLine("       INNER JOIN Pessoa As PessoaEmitente On PessoaEmitente.Cd_Pessoa = Cte.Cd_PessoaEmitente")
        _SQL.AppendLine("       INNER JOIN Pessoa As PessoaRemetente  On PessoaRemetente.Cd_Pessoa = Cte.Cd_PessoaRemetente")
        _SQL.AppendLine("       LEFT JOIN Pessoa As PessoaExpedidor On PessoaExpedidor.Cd_Pessoa = Cte.Cd_PessoaExpedidor")
        _SQL.AppendLine("       LEFT JOIN Pessoa As PessoaRecebedor On PessoaRecebedor.Cd_Pessoa = Cte.Cd_PessoaRecebedor")
        _SQL.AppendLine("       INNER JOIN Pessoa As PessoaDestinatario On PessoaDestinatario.Cd_Pessoa = Cte.Cd_PessoaDestinatario")
        _SQL.AppendLine("       LEFT JOIN Pessoa As PessoaSegurada On PessoaSegurada.Cd_Pessoa = Cte.Cd_PessoaSeguradora")
        _SQL.AppendLine("       LEFT JOIN Pessoa As PessoaTomador On PessoaTomador.Cd_Pessoa = Cte.Cd_PessoaTomador")

        ' The key filter repeats the one in _obterSQLSelect, so the checksum is taken over the
        ' same rows for the same arguments.
        Dim _Where As Boolean
        If CdPessoaEmitente <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("CTe.Cd_PessoaEmitente=@CdPessoaEmitente")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("CTe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdTipoCTe <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("CTe.Cd_TipoCTe=@CdTipoCTe")
        End If

        If NoCTe <> Nothing Then
            If Not _Where Then
                _SQL.AppendLine("WHERE    ")
                _Where = True
            Else
                _SQL.AppendLine("         And ")
            End If
            _SQL.AppendLine("CTe.No_CTe=@NoCTe")
        End If

        Return _SQL.ToString()
    End Function
#End Region

#Region "Insert"
    Friend Shared Function _consultarSQLInsert() As String
        Dim _SQL As New System.Text.StringBuilder
        _SQL.AppendLine("INSERT INTO CTe")
        _SQL.AppendLine("           (Cd_Cfop")
        _SQL.AppendLine("           ,Cd_CidadeFim")
        _SQL.AppendLine("           ,Cd_CidadeInicio")
        _SQL.AppendLine("           ,Cd_PessoaDestinatario")
        _SQL.AppendLine("           ,Cd_PessoaEmitente")
        _SQL.AppendLine("           ,Cd_PessoaExpedidor")
        _SQL.AppendLine("           ,Cd_PessoaRecebedor")
        _SQL.AppendLine("           ,Cd_PessoaRemetente")
        _SQL.AppendLine("           ,Cd_PessoaSeguradora")
        _SQL.AppendLine("           ,Cd_PessoaUsuaria")
        _SQL.AppendLine("           ,Cd_TipoCTe")
        _SQL.AppendLine("           ,Ds_ChaveCTe")
        _SQL.AppendLine("           ,Ds_ClienteRetira")
        _SQL.AppendLine("           ,Ds_Cst")
        _SQL.AppendLine("           ,Ds_InformacoesComplmentares")
        _SQL.AppendLine("           ,Ds_MotivoRejeicao")
        _SQL.AppendLine("           ,Ds_OutrasCaracteristicasDaCarga")
        _SQL.AppendLine("           ,Ds_ProdutoPredominante")
        _SQL.AppendLine("           ,Dt_PrevistaEntrega")
        _SQL.AppendLine("           ,Hr_Emissao")
        _SQL.AppendLine("           ,Ic_ClienteRetira")
        _SQL.AppendLine("           ,Ic_Sincronizado")
        _SQL.AppendLine("           ,No_CTe")
        _SQL.AppendLine("           ,No_Modal")
        _SQL.AppendLine("           ,No_Modelo")
        _SQL.AppendLine("           ,No_Serie")
        _SQL.AppendLine("           ,No_StatusCTe")
        _SQL.AppendLine("           ,No_TipoCTe")
        _SQL.AppendLine("           ,No_TipoEmissao")
        _SQL.AppendLine("           ,No_TipoMedida")
        _SQL.AppendLine("           ,No_TipoMedida1")
        _SQL.AppendLine("           ,No_Tomador")
        _SQL.AppendLine("           ,No_UnidadeMedida")
        _SQL.AppendLine("           ,Qt_Carga")
        _SQL.AppendLine("           ,Qt_PesoCarga")
        _SQL.AppendLine("           ,Qt_Volume")
        _SQL.AppendLine("           ,Tx_Icms")
        _SQL.AppendLine("           ,Tx_ReducaoBaseCalculo")
        _SQL.AppendLine("           ,Vl_BaseCalculoICMS")
        _SQL.AppendLine("           ,Vl_Credito")
        _SQL.AppendLine("           ,Vl_Frete")
        _SQL.AppendLine("           ,Vl_Icms")
        _SQL.AppendLine("           ,Vl_Receber")
        _SQL.AppendLine("           ,Vl_TotalCarga")
        _SQL.AppendLine("           ,Ds_XML")
        _SQL.AppendLine("           ,No_cCT")
        _SQL.AppendLine("           ,Cd_ContaAReceber")
        _SQL.AppendLine("           ,Cd_PessoaTomador)")
        ' The VALUES list must stay in the same order and count as the column list above; adding a
        ' column means adding it in both places.
        _SQL.AppendLine("VALUES")
        _SQL.AppendLine("           (@Cd_Cfop")
        _SQL.AppendLine("           ,@Cd_CidadeFim")
        _SQL.AppendLine("           ,@Cd_CidadeInicio")
        _SQL.AppendLine("           ,@Cd_PessoaDestinatario")
        _SQL.AppendLine("           ,@Cd_PessoaEmitente")
        _SQL.AppendLine("           ,@Cd_PessoaExpedidor")
        _SQL.AppendLine("           ,@Cd_PessoaRecebedor")
        _SQL.AppendLine("           ,@Cd_PessoaRemetente")
        _SQL.AppendLine("           ,@Cd_PessoaSeguradora")
        _SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        _SQL.AppendLine("           ,@Cd_TipoCTe")
        _SQL.AppendLine("           ,@Ds_ChaveCTe")
        _SQL.AppendLine("           ,@Ds_ClienteRetira")
        _SQL.AppendLine("           ,@Ds_Cst")
        _SQL.AppendLine("           ,@Ds_InformacoesComplmentares")
        _SQL.AppendLine("           ,@Ds_MotivoRejeicao")
        _SQL.AppendLine("           ,@Ds_OutrasCaracteristicasDaCarga")
        _SQL.AppendLine("           ,@Ds_ProdutoPredominante")
        _SQL.AppendLine("           ,@Dt_PrevistaEntrega")
        _SQL.AppendLine("           ,@Hr_Emissao")
        _SQL.AppendLine("           ,@Ic_ClienteRetira")
        _SQL.AppendLine("           ,@Ic_Sincronizado")
        _SQL.AppendLine("           ,@No_CTe")
        _SQL.AppendLine("           ,@No_Modal")
        _SQL.AppendLine("           ,@No_Modelo")
        _SQL.AppendLine("           ,@No_Serie")
        _SQL.AppendLine("           ,@No_StatusCTe")
        _SQL.AppendLine("           ,@No_TipoCTe")
        _SQL.AppendLine("           ,@No_TipoEmissao")
        _SQL.AppendLine("           ,@No_TipoMedida")
        _SQL.AppendLine("           ,@No_TipoMedida1")
        _SQL.AppendLine("           ,@No_Tomador")
        _SQL.AppendLine("           ,@No_UnidadeMedida")
        _SQL.AppendLine("           ,@Qt_Carga")
        _SQL.AppendLine("           ,@Qt_PesoCarga")
        _SQL.AppendLine("           ,@Qt_Volume")
        _SQL.AppendLine("           ,@Tx_Icms")
        _SQL.AppendLine("           ,@Tx_ReducaoBaseCalculo")
        _SQL.AppendLine("           ,@Vl_BaseCalculoICMS")
        _SQL.AppendLine("           ,@Vl_Credito")
        _SQL.AppendLine("           ,@Vl_Frete")
        _SQL.AppendLine("           ,@Vl_Icms")
        _SQL.AppendLine("           ,@Vl_Receber")
        _SQL.AppendLine("           ,@Vl_TotalCarga")
        _SQL.AppendLine("           ,@Ds_XML")
        _SQL.AppendLine("           ,@No_cCT")
        _SQL.AppendLine("           ,@Cd_ContaAReceber")
        _SQL.AppendLine("           ,@Cd_PessoaTomador)")
        Return _SQL.ToString()
    End Function
#End Region

#Region "Update"
    ''' <summary>
    ''' Overwrites every stored column except Cd_PessoaEmitente, Cd_PessoaUsuaria, Cd_TipoCTe,
    ''' No_CTe and Ds_ProtocoloCTe. The four key columns appear only in WHERE, so this statement
    ''' cannot move a record to another key. Every parameter must be bound, the key ones included,
    ''' and with underscore names as in the insert.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim _SQL As New System.Text.StringBuilder
        _SQL.AppendLine("Update CTe")
        _SQL.AppendLine("SET    Cd_Cfop = @Cd_Cfop")
        _SQL.AppendLine("      ,Cd_CidadeFim = @Cd_CidadeFim")
        _SQL.AppendLine("      ,Cd_CidadeInicio = @Cd_CidadeInicio")
        _SQL.AppendLine("      ,Cd_PessoaDestinatario = @Cd_PessoaDestinatario")
        _SQL.AppendLine("      ,Cd_PessoaExpedidor = @Cd_PessoaExpedidor")
        _SQL.AppendLine("      ,Cd_PessoaRecebedor = @Cd_PessoaRecebedor")
        _SQL.AppendLine("      ,Cd_PessoaRemetente = @Cd_PessoaRemetente")
        _SQL.AppendLine("      ,Cd_PessoaSeguradora = @Cd_PessoaSeguradora")
        _SQL.AppendLine("      ,Ds_ChaveCTe = @Ds_ChaveCTe")
        _SQL.AppendLine("      ,Ds_ClienteRetira = @Ds_ClienteRetira")
        _SQL.AppendLine("      ,Ds_Cst = @Ds_Cst")
        _SQL.AppendLine("      ,Ds_InformacoesComplmentares = @Ds_InformacoesComplmentares")
        _SQL.AppendLine("      ,Ds_MotivoRejeicao = @Ds_MotivoRejeicao")
        _SQL.AppendLine("      ,Ds_OutrasCaracteristicasDaCarga = @Ds_OutrasCaracteristicasDaCarga")
        _SQL.AppendLine("      ,Ds_ProdutoPredominante = @Ds_ProdutoPredominante")
        _SQL.AppendLine("      ,Dt_PrevistaEntrega = @Dt_PrevistaEntrega")
        _SQL.AppendLine("      ,Hr_Emissao = @Hr_Emissao")
        _SQL.AppendLine("      ,Ic_ClienteRetira = @Ic_ClienteRetira")
        _SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        _SQL.AppendLine("      ,No_Modal = @No_Modal")
        _SQL.AppendLine("      ,No_Modelo = @No_Modelo")
        _SQL.AppendLine("      ,No_Serie = @No_Serie")
        _SQL.AppendLine("      ,No_StatusCTe = @No_StatusCTe")
        _SQL.AppendLine("      ,No_TipoCTe = @No_TipoCTe")
        _SQL.AppendLine("      ,No_TipoEmissao = @No_TipoEmissao")
        _SQL.AppendLine("      ,No_TipoMedida = @No_TipoMedida")
        _SQL.AppendLine("      ,No_TipoMedida1 = @No_TipoMedida1")
        _SQL.AppendLine("      ,No_Tomador = @No_Tomador")
        _SQL.AppendLine("      ,No_UnidadeMedida = @No_UnidadeMedida")
        _SQL.AppendLine("      ,Qt_Carga = @Qt_Carga")
        _SQL.AppendLine("      ,Qt_PesoCarga = @Qt_PesoCarga")
        _SQL.AppendLine("      ,Qt_Volume = @Qt_Volume")
        _SQL.AppendLine("      ,Tx_Icms = @Tx_Icms")
        _SQL.AppendLine("      ,Tx_ReducaoBaseCalculo = @Tx_ReducaoBaseCalculo")
        _SQL.AppendLine("      ,Vl_BaseCalculoICMS = @Vl_BaseCalculoICMS")
        _SQL.AppendLine("      ,Vl_Credito = @Vl_Credito")
        _SQL.AppendLine("      ,Vl_Frete = @Vl_Frete")
        _SQL.AppendLine("      ,Vl_Icms = @Vl_Icms")
        _SQL.AppendLine("      ,Vl_Receber = @Vl_Receber")
        _SQL.AppendLine("      ,Vl_TotalCarga = @Vl_TotalCarga")
        _SQL.AppendLine("      ,Ds_XML =@Ds_XML")
        _SQL.AppendLine("      ,No_cCT =@No_cCT")
        _SQL.AppendLine("      ,Cd_ContaAReceber =@Cd_ContaAReceber")
        _SQL.AppendLine("      ,Cd_PessoaTomador =@Cd_PessoaTomador")
        ' The full four-part key is required; a caller that binds a wrong part updates nothing
        ' rather than another row with a partly matching key.
        _SQL.AppendLine("WHERE  Cd_PessoaEmitente = @Cd_PessoaEmitente")
        _SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _SQL.AppendLine("       And Cd_TipoCTe = @Cd_TipoCTe")
        _SQL.AppendLine("       And No_CTe = @No_CTe")
        Return _SQL.ToString()
    End Function
#End Region

#Region "Delete"
    ''' <summary>
    ''' Deletes by the same four-part key as the update, with underscore parameter names; all four
    ''' must be bound.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim _SQL As New System.Text.StringBuilder
        _SQL.AppendLine("DELETE ")
        _SQL.AppendLine("FROM   CTe")
        _SQL.AppendLine("WHERE  Cd_PessoaEmitente = @Cd_PessoaEmitente")
        _SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _SQL.AppendLine("       And Cd_TipoCTe = @Cd_TipoCTe")
        _SQL.AppendLine("       And No_CTe = @No_CTe")
        Return _SQL.ToString()
    End Function
#End Region

#End Region

#Region "Outros"

    Friend Shared Function _atualizarAndamentoCTeSQL(ByVal CdPessoaUsuaria As Integer, ByVal NoCTe As Integer, ByVal DsMotivoRejeicao As String, Optional ByVal DsChaveCTe As String = "", Optional ByVal DsProtocoloCTe As String = "", Optional ByVal NoStatusCTe As Comum.Enumerador.StatusNFE = Nothing) As String
        Dim _SQL As New System.Text.StringBuilder
        _SQL.AppendLine("UpDate CTe")
        _SQL.AppendLine("Set    Ds_MotivoRejeicao =@DsMotivoRejeicao")
        ' In VB a Nothing string equals String.Empty, so both leave this column unchanged. Each
        ' optional line starts with a comma, which depends on Ds_MotivoRejeicao always being the
        ' first SET item.
        If DsChaveCTe <> String.Empty Then _SQL.AppendLine("      ,Ds_ChaveCTe =@DsChaveCTe")
        If DsProtocoloCTe <> String.Empty Then _SQL.AppendLine("      ,Ds_ProtocoloCTe =@DsProtocoloCTe")
        ' An enum compared with Nothing is compared with 0, so a status whose underlying value is
        ' 0 leaves No_StatusCTe as it was.
        If NoStatusCTe <> Nothing Then _SQL.AppendLine("       ,No_StatusCTe =@NoStatusCTe")
        _SQL.AppendLine("Where      Cd_PessoaUsuaria =@CdPessoaUsuaria")
        _SQL.AppendLine("           And Cd_TipoCTe =@CdTipoCTe")
        _SQL.AppendLine("           And Cd_PessoaEmitente =@CdPessoaEmitente")
        _SQL.AppendLine("           And No_CTe =@NoCTe")

        Return _SQL.ToString()
    End Function

    ''' <summary>
    ''' Marks one CTe as billed by storing the receivable code in Cd_ContaAReceber. The four key
    ''' parameters pick the row; the vbTab-prefixed lines only change whitespace.
    ''' </summary>
    Friend Shared Function _alterarCTeParaFaturadoSQL() As String
        Dim _SQL As New System.Text.StringBuilder
        _SQL.AppendLine("UPDATE CTe")
        _SQL.AppendLine("SET    Cd_ContaAReceber = @CdContaAReceber")
        _SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _SQL.AppendLine(vbTab & "   And Cd_PessoaEmitente = @CdPessoaEmitente")
        _SQL.AppendLine("       And Cd_TipoCTe = @CdTipoCTe")
        _SQL.AppendLine(vbTab & "   And No_CTe = @NoCTe")
        Return _SQL.ToString()
    End Function

    Friend Shared Function _alterarCTeParaNaoFaturadoSQL() As String
        Dim _SQL As New System.Text.StringBuilder
        _SQL.AppendLine("UPDATE CTe")
        _SQL.AppendLine("SET    Cd_ContaAReceber = NULL")
        _SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _SQL.AppendLine(vbTab & "   And Cd_ContaAReceber = @CdContaAReceber")
        Return _SQL.ToString()
    End Function

    Friend Shared Function _consultarCTeAFaturarSQL(ByVal DtEmisssaoInicial As Date, ByVal DtEmisssaoFinal As Date, ByVal NoCTe As Integer) As String
        Dim _SQL As New System.Text.StringBuilder
        _SQL.AppendLine("Select CTe.Cd_PessoaUsuaria")
        _SQL.AppendLine("       ,CTe.Cd_TipoCTe")
        _SQL.AppendLine("       ,CTe.Cd_PessoaEmitente")
        _SQL.AppendLine("       ,CTe.No_CTe")
        _SQL.AppendLine("       ,CTe.No_Serie")
        _SQL.AppendLine("       ,CTe.No_Modelo")
        _SQL.AppendLine("       ,CTe.Cd_PessoaRemetente")
        _SQL.AppendLine("       ,CTe.Cd_PessoaExpedidor")
        _SQL.AppendLine("       ,CTe.Cd_PessoaRecebedor")
        _SQL.AppendLine("       ,CTe.Cd_PessoaDestinatario")
        _SQL.AppendLine("       ,CTe.Cd_PessoaTomador")
        _SQL.AppendLine("       ,Pessoa.Nm_Pessoa As Nm_PessoaTomador")
        _SQL.AppendLine("       ,CTe.Cd_Cfop")
        _SQL.AppendLine("       ,CTe.Ds_Cst")
        _SQL.AppendLine("       ,CTe.Vl_Frete")
        _SQL.AppendLine("       ,CTe.Vl_Receber")
        _SQL.AppendLine("       ,CTe.Vl_TotalCarga")
        _SQL.AppendLine("       ,CTe.Ds_InformacoesComplmentares")
        _SQL.AppendLine("       ,CTe.Ds_ChaveCTe")
        _SQL.AppendLine("       ,CTe.Hr_Emissao")
        _SQL.AppendLine("       ,CTe.No_TipoEmissao")
        _SQL.AppendLine("       ,CTe.No_TipoCTe")
        _SQL.AppendLine("       ,CTe.No_Tomador")
        _SQL.AppendLine("       ,CTe.Dt_PrevistaEntrega")
        _SQL.AppendLine("       ,CTe.No_StatusCTe")
        _SQL.AppendLine("       ,CTe.No_cCT")
        _SQL.AppendLine("       ,CTe.Cd_ContaAReceber")
        _SQL.AppendLine("       ,CTe.Cd_PessoaTomador")
        _SQL.AppendLine("From   CTe")
        ' The tomador's Pessoa row supplies Nm_PessoaTomador, and a CTe whose tomador has no
        ' Pessoa match is left out.
        _SQL.AppendLine("        INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = CTe.Cd_PessoaTomador")
        _SQL.AppendLine("WHERE  CTe.Cd_PessoaUsuaria= @CdPessoaUsuaria")
        ' Emitente is compared with the same @CdPessoaUsuaria parameter as the user column, so
        ' only CTe emitted by the user itself are listed.
        _SQL.AppendLine("       And CTe.Cd_PessoaEmitente= @CdPessoaUsuaria")
        _SQL.AppendLine("       And CTe.Cd_TipoCTe= @CdTipoCTe")
        _SQL.AppendLine("       And CTe.Cd_PessoaTomador = @CdPessoaTomador")
        ' A NULL receivable is what _alterarCTeParaNaoFaturadoSQL leaves behind, so un-billed
        ' documents reappear here.
        _SQL.AppendLine("       And CTe.Cd_ContaAReceber Is NULL")
        ' Only statuses 1 and 4 qualify, the two the status text in the full selects calls
        ' validated.
        _SQL.AppendLine("       And CTe.No_StatusCTe IN (1,4)")

        ' Both dates are written into the SQL text as yyyyMMdd literals, not as parameters. That
        ' form does not depend on the thread culture or the server's date settings.
        If DtEmisssaoInicial <> Nothing AndAlso DtEmisssaoFinal <> Nothing Then
            ' Each date is rendered as eight digits, year, month, day. If either end is Nothing,
            ' no date condition is added and every emission date qualifies.
            _SQL.Append("       And CONVERT(Date, CTe.Hr_Emissao) Between '").Append(DtEmisssaoInicial.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture)).Append("' And '").Append(DtEmisssaoFinal.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture)).AppendLine("'")
        End If

        ' Only a positive number filters; 0 or a negative value lists every qualifying number. The
        ' Integer is converted to its decimal digits and placed directly in the text, so no @NoCTe
        ' parameter is needed.
        If NoCTe > 0 Then
            _SQL.Append("       And CTe.No_CTe = ").AppendLine(NoCTe)
        End If

        Return _SQL.ToString
    End Function
#End Region

End Class
