' Builds the SQL Server command texts that read, number, insert, update and delete rows of the
' MDFe table. Reads join in the driver, transporter, origin city, final UF and vehicle plates, and
' add descriptive labels for coded columns. Each method is Shared and only returns text; the
' caller must bind every @-parameter the returned text names before running it. Optional filters
' and optional SET columns appear only when their argument differs from its "unset" value, so
' which parameters must be bound depends on the arguments passed. Rows are addressed by the pair
' Cd_PessoaUsuaria and No_MDFe, except the protocol update, which looks rows up by Ds_Chave.
Imports System.Text
Imports BriviLio.Valor.Comum

''' <summary>
''' Has no fields and only Shared functions, so every returned text depends only on the arguments of
''' that one call and calls can come in any order.
''' </summary>
Friend Class MDFeDALSQL

#Region "SQL"

#Region "Select"
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim varSQL As StringBuilder = New StringBuilder()

        ' MAX over no rows is NULL, so IsNull turns an empty set into 0 and the result is 1; if
        ' that user's highest number is 41, the result is 42. Numbers are counted separately for
        ' each Cd_PessoaUsuaria.
        varSQL.AppendLine("SELECT IsNull(MAX(No_MDFe),0) + 1 As No_MDFe")
        varSQL.AppendLine("FROM   MDFe")
        varSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        varSQL.AppendLine("")
        Return varSQL.ToString
    End Function

    ''' <summary>
    ''' Builds the full listing query with joined names and plates, and narrows it only by the
    ''' arguments that are set. The unset values are 0 for the two codes, Nothing for the dates, -1
    ''' for the status and an empty string for the key. With all arguments at their defaults no
    ''' WHERE is emitted and every joined row is returned.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoMDFe As Integer = 0, Optional ByVal DtInicial As DateTime = Nothing, Optional ByVal DtFinal As DateTime = Nothing, Optional ByVal NoStatusMDFe As Integer = -1, Optional ByVal DsChave As String = "") As String
        Dim varSQL As StringBuilder = New StringBuilder()

        varSQL.AppendLine("SELECT ")
        varSQL.AppendLine("       MDFe.Cd_CidadeOrigem,")
        varSQL.AppendLine("       MDFe.Cd_Motorista,")
        varSQL.AppendLine("       MDFe.Cd_Transportador,")
        varSQL.AppendLine("       MDFe.Cd_PessoaUsuaria,")
        varSQL.AppendLine("       MDFe.Cd_UfFim,")
        varSQL.AppendLine("       MDFe.Cd_VeiculoReboque1,")
        varSQL.AppendLine("       MDFe.Cd_VeiculoReboque2,")
        varSQL.AppendLine("       MDFe.Cd_VeiculoReboque3,")
        varSQL.AppendLine("       MDFe.Cd_VeiculoTracao,")
        varSQL.AppendLine("       MDFe.Ds_Chave,")
        varSQL.AppendLine("       MDFe.Ds_LoteAbertura,")
        varSQL.AppendLine("       MDFe.Ds_LoteFechamento,")
        varSQL.AppendLine("       MDFe.Ds_Observacao,")
        varSQL.AppendLine("       MDFe.Ds_ProtocoloAbertura,")
        varSQL.AppendLine("       MDFe.Ds_ProtocoloCancelamento,")
        varSQL.AppendLine("       MDFe.Ds_ProtocoloFechamento,")
        varSQL.AppendLine("       MDFe.Dt_Saida,")
        varSQL.AppendLine("       MDFe.Ic_Sincronizado,")
        varSQL.AppendLine("       MDFe.No_MDFe,")
        varSQL.AppendLine("       MDFe.No_Modal,")
        ' A CASE with no ELSE yields NULL, so a No_Modal outside 1 to 4 comes back with a NULL
        ' Ds_Modal and not an error; the same holds for the other label columns below.
        varSQL.AppendLine("       Case MDFe.No_Modal When 1 Then 'RODOVIÁRIO'")
        varSQL.AppendLine("                          When 2 Then 'AÉREO'")
        varSQL.AppendLine("                          When 3 Then 'AQUAVIÁRIO'")
        varSQL.AppendLine("                          When 4 Then 'FERROVIÁRIO'")
        varSQL.AppendLine("       End As Ds_Modal,")
        varSQL.AppendLine("       MDFe.No_StatusMDFe,")
        ' Status 3 has no branch here, so a row holding it gets a NULL Ds_StatusMDFe while
        ' No_StatusMDFe still carries the number.
        varSQL.AppendLine("       Case MDFe.No_StatusMDFe When 0 Then 'STATUS NFE A ENVIAR'")
        varSQL.AppendLine("                               When 1 Then 'STATUS NFE VALIDADA A IMPRIMIR'")
        varSQL.AppendLine("                               When 2 Then 'STATUS NFE CANCELADA'")
        varSQL.AppendLine("                               When 4 Then 'STATUS NFE VALIDADA IMPRESSA'")
        varSQL.AppendLine("                               When 5 Then 'STATUS NFE INUTILIZADA'")
        varSQL.AppendLine("       End As Ds_StatusMDFe,")
        varSQL.AppendLine("       MDFe.No_TipoEmissao,")
        varSQL.AppendLine("       Case MDFe.No_TipoEmissao When 1 Then 'NORMAL'")
        varSQL.AppendLine("                                When 2 Then 'CONTIGENCIA'")
        varSQL.AppendLine("       End As Ds_TipoEmissao,")
        varSQL.AppendLine("       MDFe.No_TipoEmitente,")
        varSQL.AppendLine("       Case MDFe.No_TipoEmitente When 1 Then 'PRESTADOR DE SERVIÇO DE TRANSPORTE'")
        varSQL.AppendLine("                                 When 2 Then 'TRANSPORTADOR DE CARGA PROPRIA'")
        varSQL.AppendLine("                                 When 3 Then 'PRESTADOR DE SERVIÇO EMITIRÁ CTE GLOBLIZADOR'")
        varSQL.AppendLine("       End As Ds_TipoEmitente,")
        varSQL.AppendLine("       MDFe.No_TipoTransportador,")
        varSQL.AppendLine("       Case MDFe.No_TipoTransportador When 1 Then 'EMPRESA DE TRANSPORTE DE CARGAS - ETC'")
        varSQL.AppendLine("                                      When 2 Then 'TRANSPORTADOR AUTÔNOMO DE CARGAS - TAC'")
        varSQL.AppendLine("                                      When 3 Then 'COOPERATIVA DE TRANSPORTE DE CARGAS - CTC'")
        varSQL.AppendLine("       End As Ds_TipoTransportador,")
        varSQL.AppendLine("       MDFe.Qt_Documento,")
        varSQL.AppendLine("       MDFe.Qt_PesoCarga,")
        varSQL.AppendLine("       MDFe.Vl_TotalCarga,")
        varSQL.AppendLine("       MDFe.Ds_MotivoRejeicao,")
        varSQL.AppendLine("       MDFe.Ds_XML,")
        varSQL.AppendLine("       MDFe.Cd_PessoaContratante,")
        varSQL.AppendLine("       MDFe.Cd_PessoaSeguradora,")
        varSQL.AppendLine("       MDFe.Cd_ProdutoTransportador,")
        varSQL.AppendLine("       MDFe.No_ResponsavelSeguro,")
        varSQL.AppendLine("       MDFe.Ds_Apolice,")
        varSQL.AppendLine("       MDFe.Ds_Averbacao,")
        varSQL.AppendLine("       MDFe.No_UnidadeDeMedidaDoPeso,")
        varSQL.AppendLine("       MDFe.Ds_ProtocoloEncerramento,")
        varSQL.AppendLine("       PessoaMotorista.Nm_Pessoa As Nm_Motorista,")
        varSQL.AppendLine("       PessoaTransportador.Nm_Pessoa As Nm_Transportador,")
        varSQL.AppendLine("       Cidade.Nm_Cidade As Nm_CidadeOrigem,")
        varSQL.AppendLine("       UF.Nm_UF As Nm_UFFim,")
        varSQL.AppendLine("       VeiculoTransportadorVeiculoTracao.Ds_Placa As Ds_VeiculoTracao,")
        varSQL.AppendLine("       VeiculoTransportadorVeiculoReboque1.Ds_Placa As Ds_VeiculoReboque1,")
        varSQL.AppendLine("       VeiculoTransportadorVeiculoReboque2.Ds_Placa As Ds_VeiculoReboque2,")
        varSQL.AppendLine("       VeiculoTransportadorVeiculoReboque3.Ds_Placa As Ds_VeiculoReboque3,")
        ' The checksum is taken over the joined row. _obterNoCheckSumSQLSelect repeats exactly
        ' this FROM and these joins, so the two values can be compared for the same record only
        ' while both join lists stay identical.
        varSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        varSQL.AppendLine("FROM   MDFe")
        ' INNER joins drop any MDFe row whose driver, origin city, final UF or traction vehicle
        ' has no match, so such a row is missing from this result even though it exists in the
        ' table.
        varSQL.AppendLine("       INNER JOIN Pessoa As PessoaMotorista On PessoaMotorista.Cd_Pessoa =  MDFe.Cd_Motorista")
        varSQL.AppendLine("       INNER JOIN Cidade On Cidade.Cd_Cidade =  MDFe.Cd_CidadeOrigem")
        varSQL.AppendLine("       INNER JOIN UF On UF.Cd_UF =  MDFe.Cd_UfFim")
        varSQL.AppendLine("       INNER JOIN VeiculoTransportador As VeiculoTransportadorVeiculoTracao On VeiculoTransportadorVeiculoTracao.Cd_VeiculoTransportador  =  MDFe.Cd_VeiculoTracao")
        ' LEFT joins keep the MDFe row when a trailer or the transporter is absent or unmatched;
        ' the matching plate or name column then comes back NULL.
        varSQL.AppendLine("       LEFT JOIN VeiculoTransportador As VeiculoTransportadorVeiculoReboque1 On VeiculoTransportadorVeiculoReboque1.Cd_VeiculoTransportador  =  MDFe.Cd_VeiculoReboque1")
        varSQL.AppendLine("       LEFT JOIN VeiculoTransportador As VeiculoTransportadorVeiculoReboque2 On VeiculoTransportadorVeiculoReboque2.Cd_VeiculoTransportador  =  MDFe.Cd_VeiculoReboque2")
        varSQL.AppendLine("       LEFT JOIN VeiculoTransportador As VeiculoTransportadorVeiculoReboque3 On VeiculoTransportadorVeiculoReboque3.Cd_VeiculoTransportador  =  MDFe.Cd_VeiculoReboque3")
        varSQL.AppendLine("       LEFT JOIN Pessoa As PessoaTransportador On PessoaTransportador.Cd_Pessoa =  MDFe.Cd_Transportador")

        ' flgWhere starts False. The first active filter writes WHERE and sets it, and each later
        ' filter writes And, so filters can be switched on in any combination without a dangling
        ' keyword.
        Dim flgWhere As Boolean
        ' Zero means "no user filter", so a real Cd_PessoaUsuaria of 0 can never be used to filter
        ' this query.
        If CdPessoaUsuaria <> 0 Then
            If Not flgWhere Then
                varSQL.AppendLine("WHERE    ")
                flgWhere = True
            Else
                varSQL.AppendLine("         And ")
            End If
            varSQL.AppendLine("MDFe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' Example: CdPessoaUsuaria 0 and NoMDFe 7 skip the block above, so this block writes WHERE
        ' MDFe.No_MDFe=@NoMDFe as the first condition.
        If NoMDFe <> 0 Then
            If Not flgWhere Then
                varSQL.AppendLine("WHERE    ")
                flgWhere = True
            Else
                varSQL.AppendLine("         And ")
            End If
            varSQL.AppendLine("MDFe.No_MDFe=@NoMDFe")
        End If

        ' The date range applies only when both ends differ from Nothing, which for a DateTime is
        ' its default value; if only one end is given, no date filter is written at all.
        If DtInicial <> Nothing AndAlso DtFinal <> Nothing Then
            If Not flgWhere Then
                varSQL.AppendLine("WHERE    ")
                flgWhere = True
            Else
                varSQL.AppendLine("         And ")
            End If
            ' Convert(Date, ...) drops the time of day before BETWEEN, which includes both ends.
            ' For a final date of the 10th, a departure at 18:30 on the 10th still matches.
            varSQL.AppendLine("Convert(Date,MDFe.Dt_Saida) Between  @DtInicial And @DtFinal")
        End If

        ' -1 is the unset value here because 0 is a real status, labelled 'STATUS NFE A ENVIAR' in
        ' the CASE above, so a caller can filter on status 0.
        If NoStatusMDFe <> -1 Then
            If Not flgWhere Then
                varSQL.AppendLine("WHERE    ")
                flgWhere = True
            Else
                varSQL.AppendLine("         And ")
            End If
            varSQL.AppendLine("MDFe.No_StatusMDFe=@NoStatusMDFe")
        End If

        ' In Visual Basic, comparing a Nothing string with String.Empty using <> gives False, so
        ' both Nothing and "" leave out the key filter.
        If DsChave <> String.Empty Then
            If Not flgWhere Then
                varSQL.AppendLine("WHERE    ")
                flgWhere = True
            Else
                varSQL.AppendLine("         And ")
            End If
            varSQL.AppendLine("MDFe.Ds_Chave=@DsChave")
        End If
        ' The caller must bind exactly the parameters whose blocks ran; for example, NoMDFe 7 with
        ' NoStatusMDFe 2 needs @NoMDFe and @NoStatusMDFe and nothing else.
        Return varSQL.ToString
    End Function

    ''' <summary>
    ''' Returns the same columns, labels, joins and checksum as the listing query, filtered only by
    ''' user and number. The ByRef arguments are only read here, so the caller's variables are never
    ''' changed.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoMDFe As Integer) As String
        Dim varSQL As StringBuilder = New StringBuilder()

        varSQL.AppendLine("SELECT ")
        varSQL.AppendLine("       MDFe.Cd_CidadeOrigem,")
        varSQL.AppendLine("       MDFe.Cd_Motorista,")
        varSQL.AppendLine("       MDFe.Cd_Transportador,")
        varSQL.AppendLine("       MDFe.Cd_PessoaUsuaria,")
        varSQL.AppendLine("       MDFe.Cd_UfFim,")
        varSQL.AppendLine("       MDFe.Cd_VeiculoReboque1,")
        varSQL.AppendLine("       MDFe.Cd_VeiculoReboque2,")
        varSQL.AppendLine("       MDFe.Cd_VeiculoReboque3,")
        varSQL.AppendLine("       MDFe.Cd_VeiculoTracao,")
        varSQL.AppendLine("       MDFe.Ds_Chave,")
        varSQL.AppendLine("       MDFe.Ds_LoteAbertura,")
        varSQL.AppendLine("       MDFe.Ds_LoteFechamento,")
        varSQL.AppendLine("       MDFe.Ds_Observacao,")
        varSQL.AppendLine("       MDFe.Ds_ProtocoloAbertura,")
        varSQL.AppendLine("       MDFe.Ds_ProtocoloCancelamento,")
        varSQL.AppendLine("       MDFe.Ds_ProtocoloFechamento,")
        varSQL.AppendLine("       MDFe.Dt_Saida,")
        varSQL.AppendLine("       MDFe.Ic_Sincronizado,")
        varSQL.AppendLine("       MDFe.No_MDFe,")
        varSQL.AppendLine("       MDFe.No_Modal,")
        varSQL.AppendLine("       Case MDFe.No_Modal When 1 Then 'RODOVIÁRIO'")
        varSQL.AppendLine("                          When 2 Then 'AÉREO'")
        varSQL.AppendLine("                          When 3 Then 'AQUAVIÁRIO'")
        varSQL.AppendLine("                          When 4 Then 'FERROVIÁRIO'")
        varSQL.AppendLine("       End As Ds_Modal,")
        varSQL.AppendLine("       MDFe.No_StatusMDFe,")
        varSQL.AppendLine("       Case MDFe.No_StatusMDFe When 0 Then 'STATUS NFE A ENVIAR'")
        varSQL.AppendLine("                               When 1 Then 'STATUS NFE VALIDADA A IMPRIMIR'")
        varSQL.AppendLine("                               When 2 Then 'STATUS NFE CANCELADA'")
        varSQL.AppendLine("                               When 4 Then 'STATUS NFE VALIDADA IMPRESSA'")
        varSQL.AppendLine("                               When 5 Then 'STATUS NFE INUTILIZADA'")
        varSQL.AppendLine("       End As Ds_StatusMDFe,")
        varSQL.AppendLine("       MDFe.No_TipoEmissao,")
        varSQL.AppendLine("       Case MDFe.No_TipoEmissao When 1 Then 'NORMAL'")
        varSQL.AppendLine("                                When 2 Then 'CONTIGENCIA'")
        varSQL.AppendLine("       End As Ds_TipoEmissao,")
        varSQL.AppendLine("       MDFe.No_TipoEmitente,")
        varSQL.AppendLine("       Case MDFe.No_TipoEmitente When 1 Then 'PRESTADOR DE SERVIÇO DE TRANSPORTE'")
        varSQL.AppendLine("                                 When 2 Then 'TRANSPORTADOR DE CARGA PROPRIA'")
        varSQL.AppendLine("                                 When 3 Then 'PRESTADOR DE SERVIÇO EMITIRÁ CTE GLOBLIZADOR'")
        varSQL.AppendLine("       End As Ds_TipoEmitente,")
        varSQL.AppendLine("       MDFe.No_TipoTransportador,")
        varSQL.AppendLine("       Case MDFe.No_TipoTransportador When 1 Then 'EMPRESA DE TRANSPORTE DE CARGAS - ETC'")
        varSQL.AppendLine("                                      When 2 Then 'TRANSPORTADOR AUTÔNOMO DE CARGAS - TAC'")
        varSQL.AppendLine("                                      When 3 Then 'COOPERATIVA DE TRANSPORTE DE CARGAS - CTC'")
        varSQL.AppendLine("       End As Ds_TipoTransportador,")
        varSQL.AppendLine("       MDFe.Qt_Documento,")
        varSQL.AppendLine("       MDFe.Qt_PesoCarga,")
        varSQL.AppendLine("       MDFe.Vl_TotalCarga,")
        varSQL.AppendLine("       MDFe.Ds_MotivoRejeicao,")
        varSQL.AppendLine("       MDFe.Ds_XML,")
        varSQL.AppendLine("       MDFe.Cd_PessoaContratante,")
        varSQL.AppendLine("       MDFe.Cd_PessoaSeguradora,")
        varSQL.AppendLine("       MDFe.Cd_ProdutoTransportador,")
        varSQL.AppendLine("       MDFe.No_ResponsavelSeguro,")
        varSQL.AppendLine("       MDFe.Ds_Apolice,")
        varSQL.AppendLine("       MDFe.Ds_Averbacao,")
        varSQL.AppendLine("       MDFe.No_UnidadeDeMedidaDoPeso,")
        varSQL.AppendLine("       MDFe.Ds_ProtocoloEncerramento,")
        varSQL.AppendLine("       PessoaMotorista.Nm_Pessoa As Nm_Motorista,")
        varSQL.AppendLine("       PessoaTransportador.Nm_Pessoa As Nm_Transportador,")
        varSQL.AppendLine("       Cidade.Nm_Cidade As Nm_CidadeOrigem,")
        varSQL.AppendLine("       UF.Nm_UF As Nm_UFFim,")
        varSQL.AppendLine("       VeiculoTransportadorVeiculoTracao.Ds_Placa As Ds_VeiculoTracao,")
        varSQL.AppendLine("       VeiculoTransportadorVeiculoReboque1.Ds_Placa As Ds_VeiculoReboque1,")
        varSQL.AppendLine("       VeiculoTransportadorVeiculoReboque2.Ds_Placa As Ds_VeiculoReboque2,")
        varSQL.AppendLine("       VeiculoTransportadorVeiculoReboque3.Ds_Placa As Ds_VeiculoReboque3,")
        varSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        varSQL.AppendLine("FROM   MDFe")
        varSQL.AppendLine("       INNER JOIN Pessoa As PessoaMotorista On PessoaMotorista.Cd_Pessoa =  MDFe.Cd_Motorista")
        varSQL.AppendLine("       INNER JOIN Cidade On Cidade.Cd_Cidade =  MDFe.Cd_CidadeOrigem")
        varSQL.AppendLine("       INNER JOIN UF On UF.Cd_UF =  MDFe.Cd_UfFim")
        varSQL.AppendLine("       INNER JOIN VeiculoTransportador As VeiculoTransportadorVeiculoTracao On VeiculoTransportadorVeiculoTracao.Cd_VeiculoTransportador  =  MDFe.Cd_VeiculoTracao")
        varSQL.AppendLine("       LEFT JOIN VeiculoTransportador As VeiculoTransportadorVeiculoReboque1 On VeiculoTransportadorVeiculoReboque1.Cd_VeiculoTransportador  =  MDFe.Cd_VeiculoReboque1")
        varSQL.AppendLine("       LEFT JOIN VeiculoTransportador As VeiculoTransportadorVeiculoReboque2 On VeiculoTransportadorVeiculoReboque2.Cd_VeiculoTransportador  =  MDFe.Cd_VeiculoReboque2")
        varSQL.AppendLine("       LEFT JOIN VeiculoTransportador As VeiculoTransportadorVeiculoReboque3 On VeiculoTransportadorVeiculoReboque3.Cd_VeiculoTransportador  =  MDFe.Cd_VeiculoReboque3")
        varSQL.AppendLine("       LEFT JOIN Pessoa As PessoaTransportador On PessoaTransportador.Cd_Pessoa =  MDFe.Cd_Transportador")
        ' flgWhere is False at the first test, so the user filter, when present, always opens the
        ' WHERE clause and the number filter follows with And.
        Dim flgWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not flgWhere Then
                varSQL.AppendLine("WHERE    ")
                flgWhere = True
            Else
                varSQL.AppendLine("         And ")
            End If
            varSQL.AppendLine("MDFe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoMDFe <> 0 Then
            If Not flgWhere Then
                varSQL.AppendLine("WHERE    ")
                flgWhere = True
            Else
                varSQL.AppendLine("         And ")
            End If
            varSQL.AppendLine("MDFe.No_MDFe=@NoMDFe")
        End If
        Return varSQL.ToString
    End Function

    ''' <summary>
    ''' Selects the stored MDFe columns with no joins, labels or checksum. A row is therefore found
    ''' even when its driver, city, UF or traction vehicle would fail the INNER joins of the other
    ''' selects.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoMDFe As Integer) As String
        Dim varSQL As StringBuilder = New StringBuilder()

        varSQL.AppendLine("SELECT ")
        varSQL.AppendLine("       MDFe.Cd_CidadeOrigem,")
        varSQL.AppendLine("       MDFe.Cd_Motorista,")
        varSQL.AppendLine("       MDFe.Cd_Transportador,")
        varSQL.AppendLine("       MDFe.Cd_PessoaUsuaria,")
        varSQL.AppendLine("       MDFe.Cd_UfFim,")
        varSQL.AppendLine("       MDFe.Cd_VeiculoReboque1,")
        varSQL.AppendLine("       MDFe.Cd_VeiculoReboque2,")
        varSQL.AppendLine("       MDFe.Cd_VeiculoReboque3,")
        varSQL.AppendLine("       MDFe.Cd_VeiculoTracao,")
        varSQL.AppendLine("       MDFe.Ds_Chave,")
        varSQL.AppendLine("       MDFe.Ds_LoteAbertura,")
        varSQL.AppendLine("       MDFe.Ds_LoteFechamento,")
        varSQL.AppendLine("       MDFe.Ds_Observacao,")
        varSQL.AppendLine("       MDFe.Ds_ProtocoloAbertura,")
        varSQL.AppendLine("       MDFe.Ds_ProtocoloCancelamento,")
        varSQL.AppendLine("       MDFe.Ds_ProtocoloFechamento,")
        varSQL.AppendLine("       MDFe.Dt_Saida,")
        varSQL.AppendLine("       MDFe.Ic_Sincronizado,")
        varSQL.AppendLine("       MDFe.No_MDFe,")
        varSQL.AppendLine("       MDFe.No_Modal,")
        varSQL.AppendLine("       MDFe.No_StatusMDFe,")
        varSQL.AppendLine("       MDFe.No_TipoEmissao,")
        varSQL.AppendLine("       MDFe.No_TipoEmitente,")
        varSQL.AppendLine("       MDFe.No_TipoTransportador,")
        varSQL.AppendLine("       MDFe.Qt_Documento,")
        varSQL.AppendLine("       MDFe.Qt_PesoCarga,")
        varSQL.AppendLine("       MDFe.Vl_TotalCarga,")
        varSQL.AppendLine("       MDFe.Ds_MotivoRejeicao,")
        varSQL.AppendLine("       MDFe.Ds_XML,")
        varSQL.AppendLine("       MDFe.Cd_PessoaContratante,")
        varSQL.AppendLine("       MDFe.Cd_PessoaSeguradora,")
        varSQL.AppendLine("       MDFe.Cd_ProdutoTransportador,")
        varSQL.AppendLine("       MDFe.No_ResponsavelSeguro,")
        varSQL.AppendLine("       MDFe.Ds_Apolice,")
        varSQL.AppendLine("       MDFe.Ds_Averbacao,")
        varSQL.AppendLine("       MDFe.No_UnidadeDeMedidaDoPeso,")
        varSQL.AppendLine("       MDFe.Ds_ProtocoloEncerramento")
        ' With both arguments at 0 no WHERE is written and every row of MDFe is selected.
        varSQL.AppendLine("FROM   MDFe")
        Dim flgWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not flgWhere Then
                varSQL.AppendLine("WHERE    ")
                flgWhere = True
            Else
                varSQL.AppendLine("         And ")
            End If
            varSQL.AppendLine("MDFe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoMDFe <> 0 Then
            If Not flgWhere Then
                varSQL.AppendLine("WHERE    ")
                flgWhere = True
            Else
                varSQL.AppendLine("         And ")
            End If
            varSQL.AppendLine("MDFe.No_MDFe=@NoMDFe")
        End If
        Return varSQL.ToString
    End Function

    ''' <summary>
    ''' Returns only the checksum for the filtered user and number, so a caller can compare it with
    ''' the No_CheckSum read earlier from _consultarSQLSelect or _obterSQLSelect without fetching
    ''' the whole row again.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoMDFe As Integer) As String
        Dim varSQL As StringBuilder = New StringBuilder()

        varSQL.AppendLine("SELECT ")
        varSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        varSQL.AppendLine("FROM   MDFe")
        ' These joins match the listing queries line for line. Changing one list without the other
        ' alters what BINARY_CHECKSUM(*) covers, and the values would then no longer be
        ' comparable.
        varSQL.AppendLine("       INNER JOIN Pessoa As PessoaMotorista On PessoaMotorista.Cd_Pessoa =  MDFe.Cd_Motorista")
        varSQL.AppendLine("       INNER JOIN Cidade On Cidade.Cd_Cidade =  MDFe.Cd_CidadeOrigem")
        varSQL.AppendLine("       INNER JOIN UF On UF.Cd_UF =  MDFe.Cd_UfFim")
        varSQL.AppendLine("       INNER JOIN VeiculoTransportador As VeiculoTransportadorVeiculoTracao On VeiculoTransportadorVeiculoTracao.Cd_VeiculoTransportador  =  MDFe.Cd_VeiculoTracao")
        varSQL.AppendLine("       LEFT JOIN VeiculoTransportador As VeiculoTransportadorVeiculoReboque1 On VeiculoTransportadorVeiculoReboque1.Cd_VeiculoTransportador  =  MDFe.Cd_VeiculoReboque1")
        varSQL.AppendLine("       LEFT JOIN VeiculoTransportador As VeiculoTransportadorVeiculoReboque2 On VeiculoTransportadorVeiculoReboque2.Cd_VeiculoTransportador  =  MDFe.Cd_VeiculoReboque2")
        varSQL.AppendLine("       LEFT JOIN VeiculoTransportador As VeiculoTransportadorVeiculoReboque3 On VeiculoTransportadorVeiculoReboque3.Cd_VeiculoTransportador  =  MDFe.Cd_VeiculoReboque3")
        varSQL.AppendLine("       LEFT JOIN Pessoa As PessoaTransportador On PessoaTransportador.Cd_Pessoa =  MDFe.Cd_Transportador")

        Dim flgWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not flgWhere Then
                varSQL.AppendLine("WHERE    ")
                flgWhere = True
            Else
                varSQL.AppendLine("         And ")
            End If
            varSQL.AppendLine("MDFe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoMDFe <> 0 Then
            If Not flgWhere Then
                varSQL.AppendLine("WHERE    ")
                flgWhere = True
            Else
                varSQL.AppendLine("         And ")
            End If
            varSQL.AppendLine("MDFe.No_MDFe=@NoMDFe")
        End If
        Return varSQL.ToString
    End Function
#End Region
#Region "Insert"
    Friend Shared Function _consultarSQLInsert() As String
        Dim varSQL As StringBuilder = New StringBuilder()

        varSQL.AppendLine("INSERT INTO MDFe")
        ' The column list and the VALUES list below pair up by position, so a column added or
        ' moved in one list must be added or moved at the same place in the other.
        varSQL.AppendLine("           (Cd_CidadeOrigem")
        varSQL.AppendLine("           ,Cd_Motorista")
        varSQL.AppendLine("           ,Cd_Transportador")
        varSQL.AppendLine("           ,Cd_PessoaUsuaria")
        varSQL.AppendLine("           ,Cd_UfFim")
        varSQL.AppendLine("           ,Cd_VeiculoReboque1")
        varSQL.AppendLine("           ,Cd_VeiculoReboque2")
        varSQL.AppendLine("           ,Cd_VeiculoReboque3")
        varSQL.AppendLine("           ,Cd_VeiculoTracao")
        varSQL.AppendLine("           ,Ds_Chave")
        varSQL.AppendLine("           ,Ds_LoteAbertura")
        varSQL.AppendLine("           ,Ds_LoteFechamento")
        varSQL.AppendLine("           ,Ds_Observacao")
        varSQL.AppendLine("           ,Ds_ProtocoloAbertura")
        varSQL.AppendLine("           ,Ds_ProtocoloCancelamento")
        varSQL.AppendLine("           ,Ds_ProtocoloFechamento")
        varSQL.AppendLine("           ,Dt_Saida")
        varSQL.AppendLine("           ,Ic_Sincronizado")
        varSQL.AppendLine("           ,No_MDFe")
        varSQL.AppendLine("           ,No_Modal")
        varSQL.AppendLine("           ,No_StatusMDFe")
        varSQL.AppendLine("           ,No_TipoEmissao")
        varSQL.AppendLine("           ,No_TipoEmitente")
        varSQL.AppendLine("           ,No_TipoTransportador")
        varSQL.AppendLine("           ,Qt_Documento")
        varSQL.AppendLine("           ,Qt_PesoCarga")
        varSQL.AppendLine("           ,Vl_TotalCarga")
        varSQL.AppendLine("           ,Ds_MotivoRejeicao")
        varSQL.AppendLine("           ,Ds_XML")
        varSQL.AppendLine("           ,Cd_PessoaContratante")
        varSQL.AppendLine("           ,Cd_PessoaSeguradora")
        varSQL.AppendLine("           ,Cd_ProdutoTransportador")
        varSQL.AppendLine("           ,No_ResponsavelSeguro")
        varSQL.AppendLine("           ,Ds_Apolice")
        varSQL.AppendLine("           ,Ds_Averbacao")
        varSQL.AppendLine("           ,No_UnidadeDeMedidaDoPeso")
        varSQL.AppendLine("           ,Ds_ProtocoloEncerramento)")
        varSQL.AppendLine("VALUES")
        varSQL.AppendLine("           (@Cd_CidadeOrigem")
        varSQL.AppendLine("           ,@Cd_Motorista")
        varSQL.AppendLine("           ,@Cd_Transportador")
        varSQL.AppendLine("           ,@Cd_PessoaUsuaria")
        varSQL.AppendLine("           ,@Cd_UfFim")
        varSQL.AppendLine("           ,@Cd_VeiculoReboque1")
        varSQL.AppendLine("           ,@Cd_VeiculoReboque2")
        varSQL.AppendLine("           ,@Cd_VeiculoReboque3")
        varSQL.AppendLine("           ,@Cd_VeiculoTracao")
        varSQL.AppendLine("           ,@Ds_Chave")
        varSQL.AppendLine("           ,@Ds_LoteAbertura")
        varSQL.AppendLine("           ,@Ds_LoteFechamento")
        varSQL.AppendLine("           ,@Ds_Observacao")
        varSQL.AppendLine("           ,@Ds_ProtocoloAbertura")
        varSQL.AppendLine("           ,@Ds_ProtocoloCancelamento")
        varSQL.AppendLine("           ,@Ds_ProtocoloFechamento")
        varSQL.AppendLine("           ,@Dt_Saida")
        varSQL.AppendLine("           ,@Ic_Sincronizado")
        varSQL.AppendLine("           ,@No_MDFe")
        varSQL.AppendLine("           ,@No_Modal")
        varSQL.AppendLine("           ,@No_StatusMDFe")
        varSQL.AppendLine("           ,@No_TipoEmissao")
        varSQL.AppendLine("           ,@No_TipoEmitente")
        varSQL.AppendLine("           ,@No_TipoTransportador")
        varSQL.AppendLine("           ,@Qt_Documento")
        varSQL.AppendLine("           ,@Qt_PesoCarga")
        varSQL.AppendLine("           ,@Vl_TotalCarga")
        varSQL.AppendLine("           ,@Ds_MotivoRejeicao")
        varSQL.AppendLine("           ,@Ds_XML")
        varSQL.AppendLine("           ,@Cd_PessoaContratante")
        varSQL.AppendLine("           ,@Cd_PessoaSeguradora")
        varSQL.AppendLine("           ,@Cd_ProdutoTransportador")
        varSQL.AppendLine("           ,@No_ResponsavelSeguro")
        varSQL.AppendLine("           ,@Ds_Apolice")
        varSQL.AppendLine("           ,@Ds_Averbacao")
        varSQL.AppendLine("           ,@No_UnidadeDeMedidaDoPeso")
        varSQL.AppendLine("           ,@Ds_ProtocoloEncerramento)")
        Return varSQL.ToString
    End Function

#End Region
#Region "Update"
    ''' <summary>
    ''' Overwrites every column of the addressed row from parameters, so the caller must bind all of
    ''' them; any value left at a default replaces what is stored.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim varSQL As StringBuilder = New StringBuilder()

        varSQL.AppendLine("Update MDFe")
        ' Cd_PessoaUsuaria and No_MDFe are not in the SET list because they are the key in the
        ' WHERE clause; this update cannot change a row's user or number.
        varSQL.AppendLine("SET    Cd_CidadeOrigem = @Cd_CidadeOrigem")
        varSQL.AppendLine("      ,Cd_Motorista = @Cd_Motorista")
        varSQL.AppendLine("      ,Cd_Transportador = @Cd_Transportador")
        varSQL.AppendLine("      ,Cd_UfFim = @Cd_UfFim")
        varSQL.AppendLine("      ,Cd_VeiculoReboque1 = @Cd_VeiculoReboque1")
        varSQL.AppendLine("      ,Cd_VeiculoReboque2 = @Cd_VeiculoReboque2")
        varSQL.AppendLine("      ,Cd_VeiculoReboque3 = @Cd_VeiculoReboque3")
        varSQL.AppendLine("      ,Cd_VeiculoTracao = @Cd_VeiculoTracao")
        varSQL.AppendLine("      ,Ds_Chave = @Ds_Chave")
        varSQL.AppendLine("      ,Ds_LoteAbertura = @Ds_LoteAbertura")
        varSQL.AppendLine("      ,Ds_LoteFechamento = @Ds_LoteFechamento")
        varSQL.AppendLine("      ,Ds_Observacao = @Ds_Observacao")
        varSQL.AppendLine("      ,Ds_ProtocoloAbertura = @Ds_ProtocoloAbertura")
        varSQL.AppendLine("      ,Ds_ProtocoloCancelamento = @Ds_ProtocoloCancelamento")
        varSQL.AppendLine("      ,Ds_ProtocoloFechamento = @Ds_ProtocoloFechamento")
        varSQL.AppendLine("      ,Dt_Saida = @Dt_Saida")
        varSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        varSQL.AppendLine("      ,No_Modal = @No_Modal")
        varSQL.AppendLine("      ,No_StatusMDFe = @No_StatusMDFe")
        varSQL.AppendLine("      ,No_TipoEmissao = @No_TipoEmissao")
        varSQL.AppendLine("      ,No_TipoEmitente = @No_TipoEmitente")
        varSQL.AppendLine("      ,No_TipoTransportador = @No_TipoTransportador")
        varSQL.AppendLine("      ,Qt_Documento = @Qt_Documento")
        varSQL.AppendLine("      ,Qt_PesoCarga = @Qt_PesoCarga")
        varSQL.AppendLine("      ,Vl_TotalCarga = @Vl_TotalCarga")
        varSQL.AppendLine("      ,Ds_MotivoRejeicao =@Ds_MotivoRejeicao")
        varSQL.AppendLine("      ,Ds_XML =@Ds_XML")
        varSQL.AppendLine("      ,Cd_PessoaContratante =@Cd_PessoaContratante")
        varSQL.AppendLine("      ,Cd_PessoaSeguradora = @Cd_PessoaSeguradora")
        varSQL.AppendLine("      ,Cd_ProdutoTransportador =@Cd_ProdutoTransportador")
        varSQL.AppendLine("      ,No_ResponsavelSeguro =@No_ResponsavelSeguro")
        varSQL.AppendLine("      ,Ds_Apolice =@Ds_Apolice")
        varSQL.AppendLine("      ,Ds_Averbacao =@Ds_Averbacao")
        varSQL.AppendLine("      ,No_UnidadeDeMedidaDoPeso =@No_UnidadeDeMedidaDoPeso")
        varSQL.AppendLine("      ,Ds_ProtocoloEncerramento =@Ds_ProtocoloEncerramento")
        ' The key uses @Cd_PessoaUsuaria and @No_MDFe with underscores, unlike the select texts,
        ' which use @CdPessoaUsuaria and @NoMDFe.
        varSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        varSQL.AppendLine("       And No_MDFe = @No_MDFe")
        Return varSQL.ToString
    End Function

#End Region
#Region "Delete"
    Friend Shared Function _consultarSQLDelete() As String
        Dim varSQL As StringBuilder = New StringBuilder()

        varSQL.AppendLine("DELETE ")
        varSQL.AppendLine("FROM   MDFe")
        varSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        varSQL.AppendLine("       And No_MDFe = @No_MDFe")
        Return varSQL.ToString
    End Function

#End Region

    ''' <summary>
    ''' Builds a partial update that always writes the rejection reason and writes each other listed
    ''' column only when its argument is set. An empty argument means "leave unchanged", not
    ''' "clear". The argument values are never placed in the text, so the caller must bind the
    ''' matching parameter for each column that was emitted.
    ''' </summary>
    Friend Shared Function _atualizarAndamentoMDFeSQL(ByVal CdPessoaUsuaria As Integer, ByVal NoMDFe As Integer, ByVal DsMotivoRejeicao As String, Optional ByVal DsChave As String = "", Optional ByVal DsLoteAbertura As String = "", Optional ByVal DsLoteFechamento As String = "", Optional ByVal DsProtocoloAbertura As String = "", Optional ByVal DsProtocoloFechamento As String = "", Optional ByVal DsProtocoloCancelamento As String = "", Optional ByVal DsProtocoloEncerramento As String = "", Optional ByVal NoStatus As Enumerador.StatusNFE = 0) As String
        Dim varSQL As StringBuilder = New StringBuilder()

        varSQL.AppendLine("UpDate MDFe")
        ' Ds_MotivoRejeicao is always written, so @DsMotivoRejeicao must always be bound. It also
        ' opens the SET list, which lets every optional line below start with a comma.
        varSQL.AppendLine("Set    Ds_MotivoRejeicao =@DsMotivoRejeicao")
        ' Example: DsChave "X", NoStatus 2 and every other optional left empty give SET
        ' Ds_MotivoRejeicao=@DsMotivoRejeicao, Ds_Chave=@DsChave, No_StatusMDFe=@NoStatus, so the
        ' caller binds those three parameters plus the two key parameters.
        If DsChave <> String.Empty Then
            varSQL.AppendLine("      ,Ds_Chave =@DsChave")
        End If
        If DsLoteAbertura <> String.Empty Then
            varSQL.AppendLine("      ,Ds_LoteAbertura =@DsLoteAbertura")
        End If
        If DsLoteFechamento <> String.Empty Then
            varSQL.AppendLine("      ,Ds_LoteFechamento =@DsLoteFechamento")
        End If
        If DsProtocoloAbertura <> String.Empty Then
            varSQL.AppendLine("      ,Ds_ProtocoloAbertura =@DsProtocoloAbertura")
        End If
        If DsProtocoloFechamento <> String.Empty Then
            varSQL.AppendLine("      ,Ds_ProtocoloFechamento =@DsProtocoloFechamento")
        End If
        If DsProtocoloCancelamento <> String.Empty Then
            varSQL.AppendLine("      ,Ds_ProtocoloCancelamento =@DsProtocoloCancelamento")
        End If
        If DsProtocoloEncerramento <> String.Empty Then
            varSQL.AppendLine("      ,Ds_ProtocoloEncerramento =@DsProtocoloEncerramento")
        End If
        ' 0 is the unset value for the status, so this method leaves No_StatusMDFe as it is when
        ' passed 0 and can never write status 0 to the row.
        If NoStatus <> 0 Then
            varSQL.AppendLine("       ,No_StatusMDFe =@NoStatus")
        End If
        ' The key parameters here are @CdPessoaUsuaria and @NoMDFe without underscores, matching
        ' the select texts rather than the insert and update texts.
        varSQL.AppendLine("Where      Cd_PessoaUsuaria =@CdPessoaUsuaria")
        varSQL.AppendLine("           And No_MDFe =@NoMDFe")
        Return varSQL.ToString
    End Function

    ''' <summary>
    ''' Replaces only Ds_XML for the user and number pair and leaves every other column as it is,
    ''' unlike the full update, which overwrites them all.
    ''' </summary>
    Friend Shared Function _salvarXMLSQL() As String
        Dim varSQL As StringBuilder = New StringBuilder()

        varSQL.AppendLine("UPDATE MDFe")
        varSQL.AppendLine("SET    Ds_XML = @DsXML")
        varSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        varSQL.AppendLine("       And No_MDFe = @NoMDFe")
        Return varSQL.ToString
    End Function

    ''' <summary>
    ''' Sets the opening protocol on the rows found by access key rather than by the user and number
    ''' pair.
    ''' </summary>
    Friend Shared Function _atualizarMDFeComProtocoloSQL() As String
        Dim varSQL As StringBuilder = New StringBuilder()

        varSQL.AppendLine("UPDATE MDFe")
        varSQL.AppendLine("SET    Ds_ProtocoloAbertura = @DsProtocoloAbertura")
        ' No user filter is applied, so every row whose Ds_Chave equals @DsChaveMDFe receives the
        ' protocol, whichever Cd_PessoaUsuaria it belongs to.
        varSQL.AppendLine("WHERE  Ds_Chave = @DsChaveMDFe")
        varSQL.AppendLine("")
        Return varSQL.ToString
    End Function

#End Region

End Class
