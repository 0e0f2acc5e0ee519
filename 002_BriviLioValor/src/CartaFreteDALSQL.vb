' Builds SQL text for the CartaFrete table and returns it as a string, leaving execution and
' parameter binding to the caller. The listing queries add WHERE/And conditions only for arguments
' that differ from their defaults, and they return a BINARY_CHECKSUM over the joined row that
' _obterNoCheckSumSQLSelect can recompute later with the same joins. The insert, update and delete
' templates write rows by the user and sequence key pair. A second group stamps a per-row checksum
' into No_CheckSumPAF and the row count into CheckSumTabela, and matching validation queries
' return the difference, which is zero only while those stamps are refreshed after each write. The
' billing queries list received cartas with no account link, then link a comma-separated list of
' them to an account or release every carta of an account.
#Region "Imports"

Imports System.Collections.Generic
Imports System.Text
#End Region

''' <summary>
''' 09.2016
''' $003 WMS-652 No_CheckSumPAF
''' </summary>
Friend Class CartaFreteDALSQL

#Region "Identificador"

    ''' <summary>
    ''' Builds a two-statement batch that returns the next carta frete identifier and then advances
    ''' the SequenciadorGeral row named 'Cd_SequencialCartaFrete'. The SELECT result holds the
    ''' counter value from before the UPDATE, so two consecutive runs of the whole batch give
    ''' consecutive counter values.
    ''' </summary>
    Friend Overloads Shared Function _consultarSQLSelectIdentificador() As String

        Dim sql As New StringBuilder
        ' The counter and Parametro.No_BD are joined as text and then converted back to a number.
        ' For example, counter 57 with No_BD 3 becomes '57' + '3' = '573', which returns 573. The
        ' number therefore ends with the No_BD digits, and Convert to integer fails once the
        ' joined digits exceed the integer range.
        sql.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        sql.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        sql.AppendLine("WHERE  Nm_Atributo = 'Cd_SequencialCartaFrete'")

        ' The increment follows the SELECT in the same text, so it runs only when the caller
        ' executes the whole batch. Afterwards the stored counter is left one past the value just
        ' returned.
        sql.AppendLine("UPDATE SequenciadorGeral ")
        sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        sql.AppendLine("WHERE  Nm_Atributo = 'Cd_SequencialCartaFrete'")

        Return sql.ToString

    End Function

#End Region

#Region "CRUD"
    ''' <summary>
    ''' $003 WMS-652
    ''' </summary>

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdCaixa As Integer = 0,
                                               Optional ByVal CdPessoaUsuaria As Integer = 0,
                                               Optional ByVal CdSequencialCartaFrete As Integer = 0,
                                               Optional ByVal CdCliente As Integer = 0,
                                               Optional ByVal DtFaturamentoInicial As Date = Nothing,
                                               Optional ByVal DtFaturamentoFinal As Date = Nothing,
                                               Optional ByVal DtInclusaoInicial As Date = Nothing,
                                               Optional ByVal DtInclusaoFinal As Date = Nothing,
                                               Optional ByVal DtVencimentoInicial As Date = Nothing,
                                               Optional ByVal DtVencimentoFinal As Date = Nothing,
                                               Optional ByVal NoSituacaoCartaFrete As Integer = -1,
                                               Optional ByVal CdTipoCartaFrete As Integer = -1,
                                               Optional ByVal NmCliente As String = "",
                                               Optional ByVal DsCartaFrete As String = "") As String

        ' Builds the filtered listing query. Each argument left at its default adds nothing, and
        ' every other argument adds one condition on a named parameter (@CdCaixa, @NmCliente and
        ' so on). The caller must bind these with exactly that spelling, which differs from the
        ' underscored names in the insert and update templates. For example, CdCliente = 8 and
        ' NmCliente = "A%" give "WHERE CartaFrete.Cd_Cliente=@CdCliente And Pessoa.Nm_Pessoa Like
        ' @NmCliente".
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       CartaFrete.Cd_Caixa,")
        sql.AppendLine("       CartaFrete.Cd_Cliente,")
        sql.AppendLine("       CartaFrete.Cd_ContaAReceber,")
        sql.AppendLine("       CartaFrete.Cd_PessoaUsuaria,")
        sql.AppendLine("       CartaFrete.Cd_SequencialCartaFrete,")
        sql.AppendLine("       CartaFrete.Cd_TipoCartaFrete,")
        sql.AppendLine("       CartaFrete.Ds_CartaFrete,")
        sql.AppendLine("       CartaFrete.Ds_Observacao,")
        sql.AppendLine("       CartaFrete.Dt_Faturamento,")
        sql.AppendLine("       CartaFrete.Dt_Inclusao,")
        sql.AppendLine("       CartaFrete.Dt_Vencimento,")
        sql.AppendLine("       CartaFrete.Ic_Sincronizado,")
        sql.AppendLine("       CartaFrete.No_FormaDescontoQuebra,")
        sql.AppendLine("       CartaFrete.No_SituacaoCartaFrete,")
        sql.AppendLine("       CartaFrete.No_TipoPesoParaCalculo,")
        sql.AppendLine("       CartaFrete.Qt_PesoChegada,")
        sql.AppendLine("       CartaFrete.Qt_PesoParaCalculo,")
        sql.AppendLine("       CartaFrete.Qt_PesoQuebra,")
        sql.AppendLine("       CartaFrete.Qt_PesoSaida,")
        sql.AppendLine("       CartaFrete.Qt_PesoToleranciaQuebra,")
        sql.AppendLine("       CartaFrete.Tx_ToleranciaQuebra,")
        sql.AppendLine("       CartaFrete.Vl_Adiantamento,")
        sql.AppendLine("       CartaFrete.Vl_CartaFrete,")
        sql.AppendLine("       CartaFrete.Vl_Classificacao,")
        sql.AppendLine("       CartaFrete.Vl_CustoMercadoria,")
        sql.AppendLine("       CartaFrete.Vl_DescontoQuebra,")
        sql.AppendLine("       CartaFrete.Vl_Estadia,")
        sql.AppendLine("       CartaFrete.Vl_FaltaMercadoria,")
        sql.AppendLine("       CartaFrete.Vl_FretePeso,")
        sql.AppendLine("       CartaFrete.Vl_ICMS,")
        sql.AppendLine("       CartaFrete.Vl_IRRF,")
        sql.AppendLine("       CartaFrete.Vl_Mercadoria,")
        sql.AppendLine("       CartaFrete.Vl_Outros,")
        sql.AppendLine("       CartaFrete.Vl_RetencaoINSS,")
        sql.AppendLine("       CartaFrete.Vl_Seguro,")
        sql.AppendLine("       CartaFrete.Vl_SestSenat,")
        sql.AppendLine("       CartaFrete.Vl_ValePedagio,")
        ' Cd_CaixaOrigem is the last CartaFrete column in the list; computed labels and joined
        ' columns follow, so the trailing comma is required.
        sql.AppendLine("       CartaFrete.Cd_CaixaOrigem,")
        '$003
        sql.AppendLine("       Case No_SituacaoCartaFrete When 0 Then 'INDEFINIDO' When 1 Then 'DIGITADO' When 2 Then 'DOCUMENTO RECEBIDO' When 3 Then 'FATURADO' Else '' End As Ds_SituacaoCartaFrete,")
        ' These CASE expressions turn stored codes into display labels, and a code outside the
        ' listed ones yields an empty string rather than NULL. For example, No_TipoPesoParaCalculo
        ' 3 gives 'MENORPESO' and 7 gives ''.
        sql.AppendLine("       Case No_TipoPesoParaCalculo When 0 Then 'INDEFINIDO' When 1 Then 'PESOSAIDA' When 2 Then 'PESOCHEGADA' When 3 Then 'MENORPESO' Else '' End As Ds_TipoPesoParaCalculo,")
        sql.AppendLine("       Case No_FormaDescontoQuebra When 0 Then 'INDEFINIDO' When 1 Then 'COBRAR INTEGRAL' When 2 Then 'COBRAR DIFERENCA' Else '' End As Ds_FormaDescontoQuebra,")
        ' The alias exposes the client's name from Pessoa under the key Nm_Cliente in the result.
        sql.AppendLine("       Pessoa.Nm_Pessoa As Nm_Cliente,")
        sql.AppendLine("       TipoCartaFrete.Nm_TipoCartaFrete,")
        ' Styles 103 and 114 render the opening date as day/month/year and the time as
        ' hours:minutes:seconds:milliseconds, joined by a space. Because of the LEFT JOIN, a carta
        ' without a matching Caixa row gets NULL here, since joining NULL text yields NULL under
        ' the default setting.
        sql.AppendLine("       Convert(Varchar,Caixa.Dt_Abertura,103) + ' ' + Convert(Varchar,Caixa.Hr_Abertura,114) As Dt_Abertura,")
        sql.AppendLine("       Caixa.No_Sequencial,")
        ' BINARY_CHECKSUM(*) covers every column of all the joined tables, so editing the client,
        ' the type or the Caixa row also changes this value. _obterNoCheckSumSQLSelect repeats the
        ' same joins so that its result can be compared with this one.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   CartaFrete")
        ' The two INNER JOINs drop any carta whose client or type has no matching row, while the
        ' LEFT JOIN below keeps cartas whose Caixa row is missing.
        sql.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = CartaFrete.Cd_Cliente")
        sql.AppendLine("       INNER JOIN TipoCartaFrete On TipoCartaFrete.Cd_TipoCartaFrete = CartaFrete.Cd_TipoCartaFrete")
        sql.AppendLine("       LEFT JOIN Caixa On Caixa.Cd_PessoaUsuaria = CartaFrete.Cd_PessoaUsuaria")
        sql.AppendLine("       And Caixa.Cd_Caixa = CartaFrete.Cd_Caixa")

        ' iniciouFiltro starts False, so the first active filter writes WHERE and each later one
        ' writes And. Any new filter block needs this same check to keep the clause valid.
        Dim iniciouFiltro As Boolean
        ' Zero means "no filter" for the integer keys, so a key value of 0 cannot be searched for.
        If CdCaixa <> 0 Then
            If iniciouFiltro = False Then
                sql.AppendLine("WHERE    ")
                iniciouFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CartaFrete.Cd_Caixa=@CdCaixa")
        End If
        If CdPessoaUsuaria <> 0 Then
            If iniciouFiltro = False Then
                sql.AppendLine("WHERE    ")
                iniciouFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CartaFrete.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdSequencialCartaFrete <> 0 Then
            If iniciouFiltro = False Then
                sql.AppendLine("WHERE    ")
                iniciouFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CartaFrete.Cd_SequencialCartaFrete=@CdSequencialCartaFrete")
        End If
        If CdCliente <> 0 Then
            If iniciouFiltro = False Then
                sql.AppendLine("WHERE    ")
                iniciouFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CartaFrete.Cd_Cliente=@CdCliente")
        End If
        ' Both bounds must be set for the range to apply; if only one is given, the range is
        ' skipped without any error. For example, DtFaturamentoInicial set with DtFaturamentoFinal
        ' left at Nothing adds no condition.
        If (DtFaturamentoInicial <> CDate(Nothing) And DtFaturamentoFinal <> CDate(Nothing)) Then
            If iniciouFiltro = False Then
                sql.AppendLine("WHERE    ")
                iniciouFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            ' Unlike the two ranges below, Dt_Faturamento is compared without Convert(Date, ...),
            ' so any time part it holds takes part in the comparison.
            sql.AppendLine("CartaFrete.Dt_Faturamento Between @DtFaturamentoInicial AND @DtFaturamentoFinal")
        End If
        If (DtInclusaoInicial <> CDate(Nothing) And DtInclusaoFinal <> CDate(Nothing)) Then
            If iniciouFiltro = False Then
                sql.AppendLine("WHERE    ")
                iniciouFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            ' Converting to Date drops the time of day, so a row included at any hour of the final
            ' day still falls inside the range.
            sql.AppendLine("Convert(Date,CartaFrete.Dt_Inclusao) Between @DtInclusaoInicial AND @DtInclusaoFinal")
        End If

        If (DtVencimentoInicial <> CDate(Nothing) And DtVencimentoFinal <> CDate(Nothing)) Then
            If iniciouFiltro = False Then
                sql.AppendLine("WHERE    ")
                iniciouFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Convert(Date,CartaFrete.Dt_Vencimento) Between @DtVencimentoInicial AND @DtVencimentoFinal")
        End If

        ' Situation uses -1 as its "off" value because 0 is a real code (the CASE above labels it
        ' 'INDEFINIDO') and must stay searchable; the type filter below follows the same -1
        ' convention.
        If NoSituacaoCartaFrete <> -1 Then
            If iniciouFiltro = False Then
                sql.AppendLine("WHERE    ")
                iniciouFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CartaFrete.No_SituacaoCartaFrete=@NoSituacaoCartaFrete")
        End If

        If CdTipoCartaFrete <> -1 Then
            If iniciouFiltro = False Then
                sql.AppendLine("WHERE    ")
                iniciouFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            ' The condition is on the joined TipoCartaFrete column, which the INNER JOIN makes
            ' equal to CartaFrete.Cd_TipoCartaFrete.
            sql.AppendLine("TipoCartaFrete.Cd_TipoCartaFrete=@CdTipoCartaFrete")
        End If

        ' The text filters pass the bound value straight to LIKE, so wildcards such as % must
        ' already be in the parameter; without them the match is exact.
        If NmCliente <> String.Empty Then
            If iniciouFiltro = False Then
                sql.AppendLine("WHERE    ")
                iniciouFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Pessoa.Nm_Pessoa Like @NmCliente")
        End If

        If DsCartaFrete <> String.Empty Then
            If iniciouFiltro = False Then
                sql.AppendLine("WHERE    ")
                iniciouFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CartaFrete.Ds_CartaFrete Like @DsCartaFrete")
        End If


        ' If no filter was given, no WHERE is emitted and every carta that passes the joins is
        ' listed.
        Return sql.ToString

    End Function

    ''' <summary>
    ''' Uses the same columns and joins as the listing query but filters only by user and sequence;
    ''' the ByRef arguments are read and never changed. With both arguments at zero there is no
    ''' WHERE clause and every row comes back.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                           ByRef CdSequencialCartaFrete As Integer) As String

        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       CartaFrete.Cd_Caixa,")
        sql.AppendLine("       CartaFrete.Cd_Cliente,")
        sql.AppendLine("       CartaFrete.Cd_ContaAReceber,")
        sql.AppendLine("       CartaFrete.Cd_PessoaUsuaria,")
        sql.AppendLine("       CartaFrete.Cd_SequencialCartaFrete,")
        sql.AppendLine("       CartaFrete.Cd_TipoCartaFrete,")
        sql.AppendLine("       CartaFrete.Ds_CartaFrete,")
        sql.AppendLine("       CartaFrete.Ds_Observacao,")
        sql.AppendLine("       CartaFrete.Dt_Faturamento,")
        sql.AppendLine("       CartaFrete.Dt_Inclusao,")
        sql.AppendLine("       CartaFrete.Dt_Vencimento,")
        sql.AppendLine("       CartaFrete.Ic_Sincronizado,")
        sql.AppendLine("       CartaFrete.No_FormaDescontoQuebra,")
        sql.AppendLine("       CartaFrete.No_SituacaoCartaFrete,")
        sql.AppendLine("       CartaFrete.No_TipoPesoParaCalculo,")
        sql.AppendLine("       CartaFrete.Qt_PesoChegada,")
        sql.AppendLine("       CartaFrete.Qt_PesoParaCalculo,")
        sql.AppendLine("       CartaFrete.Qt_PesoQuebra,")
        sql.AppendLine("       CartaFrete.Qt_PesoSaida,")
        sql.AppendLine("       CartaFrete.Qt_PesoToleranciaQuebra,")
        sql.AppendLine("       CartaFrete.Tx_ToleranciaQuebra,")
        sql.AppendLine("       CartaFrete.Vl_Adiantamento,")
        sql.AppendLine("       CartaFrete.Vl_CartaFrete,")
        sql.AppendLine("       CartaFrete.Vl_Classificacao,")
        sql.AppendLine("       CartaFrete.Vl_CustoMercadoria,")
        sql.AppendLine("       CartaFrete.Vl_DescontoQuebra,")
        sql.AppendLine("       CartaFrete.Vl_Estadia,")
        sql.AppendLine("       CartaFrete.Vl_FaltaMercadoria,")
        sql.AppendLine("       CartaFrete.Vl_FretePeso,")
        sql.AppendLine("       CartaFrete.Vl_ICMS,")
        sql.AppendLine("       CartaFrete.Vl_IRRF,")
        sql.AppendLine("       CartaFrete.Vl_Mercadoria,")
        sql.AppendLine("       CartaFrete.Vl_Outros,")
        sql.AppendLine("       CartaFrete.Vl_RetencaoINSS,")
        sql.AppendLine("       CartaFrete.Vl_Seguro,")
        sql.AppendLine("       CartaFrete.Vl_SestSenat,")
        sql.AppendLine("       CartaFrete.Vl_ValePedagio,")
        sql.AppendLine("       CartaFrete.Cd_CaixaOrigem,")
        '$003
        sql.AppendLine("       Case No_SituacaoCartaFrete When 0 Then 'INDEFINIDO' When 1 Then 'DIGITADO' When 2 Then 'DOCUMENTO RECEBIDO' When 3 Then 'FATURADO' Else '' End As Ds_SituacaoCartaFrete,")
        sql.AppendLine("       Case No_TipoPesoParaCalculo When 0 Then 'INDEFINIDO' When 1 Then 'PESOSAIDA' When 2 Then 'PESOCHEGADA' When 3 Then 'MENORPESO' Else '' End As Ds_TipoPesoParaCalculo,")
        sql.AppendLine("       Case No_FormaDescontoQuebra When 0 Then 'INDEFINIDO' When 1 Then 'COBRAR INTEGRAL' When 2 Then 'COBRAR DIFERENCA' Else '' End As Ds_FormaDescontoQuebra,")
        sql.AppendLine("       Pessoa.Nm_Pessoa As Nm_Cliente,")
        sql.AppendLine("       TipoCartaFrete.Nm_TipoCartaFrete,")
        sql.AppendLine("       Convert(Varchar,Caixa.Dt_Abertura,103) + ' ' + Convert(Varchar,Caixa.Hr_Abertura,114) As Dt_Abertura,")
        sql.AppendLine("       Caixa.No_Sequencial,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   CartaFrete")
        sql.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = CartaFrete.Cd_Cliente")
        sql.AppendLine("       INNER JOIN TipoCartaFrete On TipoCartaFrete.Cd_TipoCartaFrete = CartaFrete.Cd_TipoCartaFrete")
        sql.AppendLine("       LEFT JOIN Caixa On Caixa.Cd_PessoaUsuaria = CartaFrete.Cd_PessoaUsuaria")
        sql.AppendLine("       And Caixa.Cd_Caixa = CartaFrete.Cd_Caixa")

        Dim iniciouFiltro As Boolean


        If CdPessoaUsuaria <> 0 Then
            If iniciouFiltro = False Then
                sql.AppendLine("WHERE    ")
                iniciouFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CartaFrete.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' The keys are combined with And, so passing only the sequence returns that sequence for
        ' every user that has it.
        If CdSequencialCartaFrete <> 0 Then
            If iniciouFiltro = False Then
                sql.AppendLine("WHERE    ")
                iniciouFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CartaFrete.Cd_SequencialCartaFrete=@CdSequencialCartaFrete")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Chooses one fixed WHERE shape based on which arguments are non-zero, checking in this order:
    ''' user plus sequence, then user plus type, client and description, then user plus description.
    ''' The first match wins and any other combination throws. For example, user 5, sequence 0 and
    ''' description 12 skip the first two branches and get the third shape.
    ''' </summary>
    Friend Shared Function _consultarCartaFreteSQL( _
                                                             Optional ByVal CdPessoaUsuaria As Integer = 0, _
                                                             Optional ByVal CdSequencialCartaFrete As Integer = 0, _
                                                             Optional ByVal CdTipoCartaFrete As Integer = 0, _
                                                             Optional ByVal DsCartaFrete As Integer = 0, _
                                                             Optional ByVal CdCliente As Integer = 0 _
                                                            ) As String

        Dim Sql As New StringBuilder
        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       CartaFrete.Cd_Caixa,")
        Sql.AppendLine("       CartaFrete.Cd_Cliente,")
        Sql.AppendLine("       CartaFrete.Cd_ContaAReceber,")
        Sql.AppendLine("       CartaFrete.Cd_PessoaUsuaria,")
        Sql.AppendLine("       CartaFrete.Cd_SequencialCartaFrete,")
        Sql.AppendLine("       CartaFrete.Cd_TipoCartaFrete,")
        Sql.AppendLine("       CartaFrete.Ds_CartaFrete,")
        Sql.AppendLine("       CartaFrete.Ds_Observacao,")
        Sql.AppendLine("       CartaFrete.Dt_Faturamento,")
        Sql.AppendLine("       CartaFrete.Dt_Inclusao,")
        Sql.AppendLine("       CartaFrete.Dt_Vencimento,")
        Sql.AppendLine("       CartaFrete.Ic_Sincronizado,")
        Sql.AppendLine("       CartaFrete.No_FormaDescontoQuebra,")
        Sql.AppendLine("       CartaFrete.No_SituacaoCartaFrete,")
        Sql.AppendLine("       CartaFrete.No_TipoPesoParaCalculo,")
        Sql.AppendLine("       CartaFrete.Qt_PesoChegada,")
        Sql.AppendLine("       CartaFrete.Qt_PesoParaCalculo,")
        Sql.AppendLine("       CartaFrete.Qt_PesoQuebra,")
        Sql.AppendLine("       CartaFrete.Qt_PesoSaida,")
        Sql.AppendLine("       CartaFrete.Qt_PesoToleranciaQuebra,")
        Sql.AppendLine("       CartaFrete.Tx_ToleranciaQuebra,")
        Sql.AppendLine("       CartaFrete.Vl_Adiantamento,")
        Sql.AppendLine("       CartaFrete.Vl_CartaFrete,")
        Sql.AppendLine("       CartaFrete.Vl_Classificacao,")
        Sql.AppendLine("       CartaFrete.Vl_CustoMercadoria,")
        Sql.AppendLine("       CartaFrete.Vl_DescontoQuebra,")
        Sql.AppendLine("       CartaFrete.Vl_Estadia,")
        Sql.AppendLine("       CartaFrete.Vl_FaltaMercadoria,")
        Sql.AppendLine("       CartaFrete.Vl_FretePeso,")
        Sql.AppendLine("       CartaFrete.Vl_ICMS,")
        Sql.AppendLine("       CartaFrete.Vl_IRRF,")
        Sql.AppendLine("       CartaFrete.Vl_Mercadoria,")
        Sql.AppendLine("       CartaFrete.Vl_Outros,")
        Sql.AppendLine("       CartaFrete.Vl_RetencaoINSS,")
        Sql.AppendLine("       CartaFrete.Vl_Seguro,")
        Sql.AppendLine("       CartaFrete.Vl_SestSenat,")
        Sql.AppendLine("       CartaFrete.Vl_ValePedagio,")
        Sql.AppendLine("       CartaFrete.Cd_CaixaOrigem,")
        '$003
        Sql.AppendLine("       Case No_SituacaoCartaFrete When 0 Then 'INDEFINIDO' When 1 Then 'DIGITADO' When 2 Then 'DOCUMENTO RECEBIDO' When 3 Then 'FATURADO' Else '' End As Ds_SituacaoCartaFrete,")
        Sql.AppendLine("       Case No_TipoPesoParaCalculo When 0 Then 'INDEFINIDO' When 1 Then 'PESOSAIDA' When 2 Then 'PESOCHEGADA' When 3 Then 'MENORPESO' Else '' End As Ds_TipoPesoParaCalculo,")
        Sql.AppendLine("       Case No_FormaDescontoQuebra When 0 Then 'INDEFINIDO' When 1 Then 'COBRAR INTEGRAL' When 2 Then 'COBRAR DIFERENCA' Else '' End As Ds_FormaDescontoQuebra,")
        Sql.AppendLine("       Pessoa.Nm_Pessoa As Nm_Cliente,")
        Sql.AppendLine("       TipoCartaFrete.Nm_TipoCartaFrete,")
        Sql.AppendLine("       Convert(Varchar,Caixa.Dt_Abertura,103) + ' ' + Convert(Varchar,Caixa.Hr_Abertura,114) As Dt_Abertura,")
        Sql.AppendLine("       Caixa.No_Sequencial,")
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Sql.AppendLine("FROM   CartaFrete")
        Sql.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = CartaFrete.Cd_Cliente")
        Sql.AppendLine("       INNER JOIN TipoCartaFrete On TipoCartaFrete.Cd_TipoCartaFrete = CartaFrete.Cd_TipoCartaFrete")
        Sql.AppendLine("       LEFT JOIN Caixa On Caixa.Cd_PessoaUsuaria = CartaFrete.Cd_PessoaUsuaria")
        Sql.AppendLine("       And Caixa.Cd_Caixa = CartaFrete.Cd_Caixa")
        ' In this branch type, client and description are ignored even when given, and only
        ' @CdPessoaUsuaria and @CdSequencialCartaFrete need binding.
        If (CdPessoaUsuaria <> 0) AndAlso (CdSequencialCartaFrete <> 0) Then
            Sql.AppendLine("Where CartaFrete.Cd_PessoaUsuaria= @CdPessoaUsuaria")
            Sql.AppendLine("      And CartaFrete.Cd_SequencialCartaFrete=@CdSequencialCartaFrete")
        ElseIf (CdPessoaUsuaria <> 0) AndAlso (CdTipoCartaFrete <> 0) AndAlso (CdCliente <> 0) AndAlso (DsCartaFrete <> 0) Then
            Sql.AppendLine("Where CartaFrete.Cd_PessoaUsuaria= @CdPessoaUsuaria")
            Sql.AppendLine("      And CartaFrete.Cd_TipoCartaFrete =@CdTipoCartaFrete")
            Sql.AppendLine("      And CartaFrete.Cd_Cliente =@CdCliente")
            Sql.AppendLine("      And CartaFrete.Ds_CartaFrete =@DsCartaFrete")
        ElseIf (CdPessoaUsuaria <> 0) AndAlso (DsCartaFrete <> 0) Then
            Sql.AppendLine("Where CartaFrete.Cd_PessoaUsuaria= @CdPessoaUsuaria")
            Sql.AppendLine("      And CartaFrete.Ds_CartaFrete =@DsCartaFrete")
        Else
            ' Reached when the user is zero or no second key is present, so this method never
            ' returns a query without a WHERE clause.
            Throw New Exception("Não foi informado os parametros suficiente para consultar a cartaFrete no Fechamento do caixa")
        End If


        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Reads only CartaFrete columns, with no joins, labels or checksum, so a carta is found even
    ''' when its client, type or Caixa row is missing. Its filter logic matches _obterSQLSelect,
    ''' including returning every row when both keys are zero.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                            ByRef CdSequencialCartaFrete As Integer) As String

        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       CartaFrete.Cd_PessoaUsuaria,")
        sql.AppendLine("       CartaFrete.Cd_Caixa,")
        sql.AppendLine("       CartaFrete.Cd_Cliente,")
        sql.AppendLine("       CartaFrete.Cd_ContaAReceber,")
        sql.AppendLine("       CartaFrete.Cd_SequencialCartaFrete,")
        sql.AppendLine("       CartaFrete.Cd_TipoCartaFrete,")
        sql.AppendLine("       CartaFrete.Ds_CartaFrete,")
        sql.AppendLine("       CartaFrete.Ds_Observacao,")
        sql.AppendLine("       CartaFrete.Dt_Faturamento,")
        sql.AppendLine("       CartaFrete.Dt_Inclusao,")
        sql.AppendLine("       CartaFrete.Dt_Vencimento,")
        sql.AppendLine("       CartaFrete.Ic_Sincronizado,")
        sql.AppendLine("       CartaFrete.No_FormaDescontoQuebra,")
        sql.AppendLine("       CartaFrete.No_SituacaoCartaFrete,")
        sql.AppendLine("       CartaFrete.No_TipoPesoParaCalculo,")
        sql.AppendLine("       CartaFrete.Qt_PesoChegada,")
        sql.AppendLine("       CartaFrete.Qt_PesoParaCalculo,")
        sql.AppendLine("       CartaFrete.Qt_PesoQuebra,")
        sql.AppendLine("       CartaFrete.Qt_PesoSaida,")
        sql.AppendLine("       CartaFrete.Qt_PesoToleranciaQuebra,")
        sql.AppendLine("       CartaFrete.Tx_ToleranciaQuebra,")
        sql.AppendLine("       CartaFrete.Vl_Adiantamento,")
        sql.AppendLine("       CartaFrete.Vl_CartaFrete,")
        sql.AppendLine("       CartaFrete.Vl_Classificacao,")
        sql.AppendLine("       CartaFrete.Vl_CustoMercadoria,")
        sql.AppendLine("       CartaFrete.Vl_DescontoQuebra,")
        sql.AppendLine("       CartaFrete.Vl_Estadia,")
        sql.AppendLine("       CartaFrete.Vl_FaltaMercadoria,")
        sql.AppendLine("       CartaFrete.Vl_FretePeso,")
        sql.AppendLine("       CartaFrete.Vl_ICMS,")
        sql.AppendLine("       CartaFrete.Vl_IRRF,")
        sql.AppendLine("       CartaFrete.Vl_Mercadoria,")
        sql.AppendLine("       CartaFrete.Vl_Outros,")
        sql.AppendLine("       CartaFrete.Vl_RetencaoINSS,")
        sql.AppendLine("       CartaFrete.Vl_Seguro,")
        sql.AppendLine("       CartaFrete.Vl_SestSenat,")
        sql.AppendLine("       CartaFrete.Vl_ValePedagio,")
        ' No trailing comma here because this is the last selected column.
        sql.AppendLine("       CartaFrete.Cd_CaixaOrigem")

        sql.AppendLine("FROM   CartaFrete")

        Dim iniciouFiltro As Boolean


        If CdPessoaUsuaria <> 0 Then
            If iniciouFiltro = False Then
                sql.AppendLine("WHERE    ")
                iniciouFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CartaFrete.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdSequencialCartaFrete <> 0 Then
            If iniciouFiltro = False Then
                sql.AppendLine("WHERE    ")
                iniciouFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CartaFrete.Cd_SequencialCartaFrete=@CdSequencialCartaFrete")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns only BINARY_CHECKSUM(*) over the same joined tables as the listing queries. A value
    ''' different from a No_CheckSum read earlier means the carta or one of its joined rows changed
    ''' in between. These joins must stay identical to those in the listing queries, or the two
    ''' values are not comparable.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                                     ByRef CdSequencialCartaFrete As Integer) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        sql.AppendLine("FROM   CartaFrete")
        sql.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = CartaFrete.Cd_Cliente")
        sql.AppendLine("       INNER JOIN TipoCartaFrete On TipoCartaFrete.Cd_TipoCartaFrete = CartaFrete.Cd_TipoCartaFrete")
        sql.AppendLine("       LEFT JOIN Caixa On Caixa.Cd_PessoaUsuaria = CartaFrete.Cd_PessoaUsuaria")
        sql.AppendLine("       And Caixa.Cd_Caixa = CartaFrete.Cd_Caixa")

        Dim iniciouFiltro As Boolean


        If CdPessoaUsuaria <> 0 Then
            If iniciouFiltro = False Then
                sql.AppendLine("WHERE    ")
                iniciouFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CartaFrete.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdSequencialCartaFrete <> 0 Then
            If iniciouFiltro = False Then
                sql.AppendLine("WHERE    ")
                iniciouFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CartaFrete.Cd_SequencialCartaFrete=@CdSequencialCartaFrete")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Insert template with one @ parameter per column, in the same order as the column list, so
    ''' the caller supplies Cd_SequencialCartaFrete itself. No_CheckSumPAF is not written, so the
    ''' new row fails _selectValidarCheckSumDeRegistroPAFSQL until
    ''' _selectUpDateCheckSumDeRegistroPAFSQL runs for its keys. The stored count also trails by one
    ''' until _selectUpDateCheckSumDeTabelaPAFSQL runs.
    ''' </summary>
    Friend Overloads Shared Function _consultarSQLInsert() As String

        Dim sql As New StringBuilder
        sql.AppendLine("INSERT INTO CartaFrete")
        sql.AppendLine("           (Cd_Caixa")
        sql.AppendLine("           ,Cd_Cliente")
        sql.AppendLine("           ,Cd_ContaAReceber")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_SequencialCartaFrete")
        sql.AppendLine("           ,Cd_TipoCartaFrete")
        sql.AppendLine("           ,Ds_CartaFrete")
        sql.AppendLine("           ,Ds_Observacao")
        sql.AppendLine("           ,Dt_Faturamento")
        sql.AppendLine("           ,Dt_Inclusao")
        sql.AppendLine("           ,Dt_Vencimento")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,No_FormaDescontoQuebra")
        sql.AppendLine("           ,No_SituacaoCartaFrete")
        sql.AppendLine("           ,No_TipoPesoParaCalculo")
        sql.AppendLine("           ,Qt_PesoChegada")
        sql.AppendLine("           ,Qt_PesoParaCalculo")
        sql.AppendLine("           ,Qt_PesoQuebra")
        sql.AppendLine("           ,Qt_PesoSaida")
        sql.AppendLine("           ,Qt_PesoToleranciaQuebra")
        sql.AppendLine("           ,Tx_ToleranciaQuebra")
        sql.AppendLine("           ,Vl_Adiantamento")
        sql.AppendLine("           ,Vl_CartaFrete")
        sql.AppendLine("           ,Vl_Classificacao")
        sql.AppendLine("           ,Vl_CustoMercadoria")
        sql.AppendLine("           ,Vl_DescontoQuebra")
        sql.AppendLine("           ,Vl_Estadia")
        sql.AppendLine("           ,Vl_FaltaMercadoria")
        sql.AppendLine("           ,Vl_FretePeso")
        sql.AppendLine("           ,Vl_ICMS")
        sql.AppendLine("           ,Vl_IRRF")
        sql.AppendLine("           ,Vl_Mercadoria")
        sql.AppendLine("           ,Vl_Outros")
        sql.AppendLine("           ,Vl_RetencaoINSS")
        sql.AppendLine("           ,Vl_Seguro")
        sql.AppendLine("           ,Vl_SestSenat")
        sql.AppendLine("           ,Vl_ValePedagio")
        ' A new column must be added both here and in the VALUES list at the same position.
        sql.AppendLine("           ,Cd_CaixaOrigem)")

        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_Caixa")
        sql.AppendLine("           ,@Cd_Cliente")
        sql.AppendLine("           ,@Cd_ContaAReceber")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Cd_SequencialCartaFrete")
        sql.AppendLine("           ,@Cd_TipoCartaFrete")
        sql.AppendLine("           ,@Ds_CartaFrete")
        sql.AppendLine("           ,@Ds_Observacao")
        sql.AppendLine("           ,@Dt_Faturamento")
        sql.AppendLine("           ,@Dt_Inclusao")
        sql.AppendLine("           ,@Dt_Vencimento")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@No_FormaDescontoQuebra")
        sql.AppendLine("           ,@No_SituacaoCartaFrete")
        sql.AppendLine("           ,@No_TipoPesoParaCalculo")
        sql.AppendLine("           ,@Qt_PesoChegada")
        sql.AppendLine("           ,@Qt_PesoParaCalculo")
        sql.AppendLine("           ,@Qt_PesoQuebra")
        sql.AppendLine("           ,@Qt_PesoSaida")
        sql.AppendLine("           ,@Qt_PesoToleranciaQuebra")
        sql.AppendLine("           ,@Tx_ToleranciaQuebra")
        sql.AppendLine("           ,@Vl_Adiantamento")
        sql.AppendLine("           ,@Vl_CartaFrete")
        sql.AppendLine("           ,@Vl_Classificacao")
        sql.AppendLine("           ,@Vl_CustoMercadoria")
        sql.AppendLine("           ,@Vl_DescontoQuebra")
        sql.AppendLine("           ,@Vl_Estadia")
        sql.AppendLine("           ,@Vl_FaltaMercadoria")
        sql.AppendLine("           ,@Vl_FretePeso")
        sql.AppendLine("           ,@Vl_ICMS")
        sql.AppendLine("           ,@Vl_IRRF")
        sql.AppendLine("           ,@Vl_Mercadoria")
        sql.AppendLine("           ,@Vl_Outros")
        sql.AppendLine("           ,@Vl_RetencaoINSS")
        sql.AppendLine("           ,@Vl_Seguro")
        sql.AppendLine("           ,@Vl_SestSenat")
        sql.AppendLine("           ,@Vl_ValePedagio")
        sql.AppendLine("           ,@Cd_CaixaOrigem)")



        Return sql.ToString

    End Function

    ''' <summary>
    ''' Rewrites every non-key column, so the caller must bind all of them, not only the ones that
    ''' changed. The two key columns appear only in the WHERE clause and cannot be changed through
    ''' this statement. Afterwards No_CheckSumPAF is stale until the row checksum update runs for
    ''' the same keys.
    ''' </summary>
    Friend Overloads Shared Function _consultarSQLUpdate() As String

        Dim sql As New StringBuilder
        sql.AppendLine("Update CartaFrete")
        sql.AppendLine("SET    Cd_Caixa = @Cd_Caixa")
        sql.AppendLine("      ,Cd_Cliente = @Cd_Cliente")
        sql.AppendLine("      ,Cd_ContaAReceber = @Cd_ContaAReceber")
        sql.AppendLine("      ,Cd_TipoCartaFrete = @Cd_TipoCartaFrete")
        sql.AppendLine("      ,Ds_CartaFrete = @Ds_CartaFrete")
        sql.AppendLine("      ,Ds_Observacao = @Ds_Observacao")
        sql.AppendLine("      ,Dt_Faturamento = @Dt_Faturamento")
        sql.AppendLine("      ,Dt_Inclusao = @Dt_Inclusao")
        sql.AppendLine("      ,Dt_Vencimento = @Dt_Vencimento")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,No_FormaDescontoQuebra = @No_FormaDescontoQuebra")
        sql.AppendLine("      ,No_SituacaoCartaFrete = @No_SituacaoCartaFrete")
        sql.AppendLine("      ,No_TipoPesoParaCalculo = @No_TipoPesoParaCalculo")
        sql.AppendLine("      ,Qt_PesoChegada = @Qt_PesoChegada")
        sql.AppendLine("      ,Qt_PesoParaCalculo = @Qt_PesoParaCalculo")
        sql.AppendLine("      ,Qt_PesoQuebra = @Qt_PesoQuebra")
        sql.AppendLine("      ,Qt_PesoSaida = @Qt_PesoSaida")
        sql.AppendLine("      ,Qt_PesoToleranciaQuebra = @Qt_PesoToleranciaQuebra")
        sql.AppendLine("      ,Tx_ToleranciaQuebra = @Tx_ToleranciaQuebra")
        sql.AppendLine("      ,Vl_Adiantamento = @Vl_Adiantamento")
        sql.AppendLine("      ,Vl_CartaFrete = @Vl_CartaFrete")
        sql.AppendLine("      ,Vl_Classificacao = @Vl_Classificacao")
        sql.AppendLine("      ,Vl_CustoMercadoria = @Vl_CustoMercadoria")
        sql.AppendLine("      ,Vl_DescontoQuebra = @Vl_DescontoQuebra")
        sql.AppendLine("      ,Vl_Estadia = @Vl_Estadia")
        sql.AppendLine("      ,Vl_FaltaMercadoria = @Vl_FaltaMercadoria")
        sql.AppendLine("      ,Vl_FretePeso = @Vl_FretePeso")
        sql.AppendLine("      ,Vl_ICMS = @Vl_ICMS")
        sql.AppendLine("      ,Vl_IRRF = @Vl_IRRF")
        sql.AppendLine("      ,Vl_Mercadoria = @Vl_Mercadoria")
        sql.AppendLine("      ,Vl_Outros = @Vl_Outros")
        sql.AppendLine("      ,Vl_RetencaoINSS = @Vl_RetencaoINSS")
        sql.AppendLine("      ,Vl_Seguro = @Vl_Seguro")
        sql.AppendLine("      ,Vl_SestSenat = @Vl_SestSenat")
        sql.AppendLine("      ,Vl_ValePedagio = @Vl_ValePedagio")
        sql.AppendLine("      ,Cd_CaixaOrigem = @Cd_CaixaOrigem")
        ' User and sequence together select the row, the same pair used by the delete, situation
        ' and checksum statements.
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_SequencialCartaFrete = @Cd_SequencialCartaFrete")


        Return sql.ToString

    End Function

    ''' <summary>
    ''' Deletes by the same key pair. Afterwards the count stored in CheckSumTabela exceeds the real
    ''' count by the number of rows removed until _selectUpDateCheckSumDeTabelaPAFSQL runs again.
    ''' </summary>
    Friend Overloads Shared Function _consultarSQLDelete() As String

        Dim sql As New StringBuilder
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   CartaFrete")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_SequencialCartaFrete = @Cd_SequencialCartaFrete")


        Return sql.ToString

    End Function

#End Region

#Region "No_CheckSumPAF"
    ''' <summary>
    ''' $003
    ''' </summary>

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        ' Stores a BINARY_CHECKSUM of the row's data columns in No_CheckSumPAF. The literal first
        ' argument and the column list must stay identical to those in
        ' _selectValidarCheckSumDeRegistroPAFSQL, or every row validates as changed. The key
        ' columns, Cd_CaixaOrigem and the checksum column itself are not in the list, so changing
        ' them leaves the stamp unaffected.
        Dim sql As New StringBuilder
        sql.AppendLine("Update CartaFrete")
        ' The leading string literal is hashed together with the columns, so the stamp differs
        ' from a checksum of the columns alone.
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_Caixa")
        sql.AppendLine("      ,Cd_Cliente")
        sql.AppendLine("      ,Cd_ContaAReceber")
        sql.AppendLine("      ,Cd_TipoCartaFrete")
        sql.AppendLine("      ,Ds_CartaFrete")
        sql.AppendLine("      ,Ds_Observacao")
        sql.AppendLine("      ,Dt_Faturamento")
        sql.AppendLine("      ,Dt_Inclusao")
        sql.AppendLine("      ,Dt_Vencimento")
        sql.AppendLine("      ,Ic_Sincronizado")
        sql.AppendLine("      ,No_FormaDescontoQuebra")
        sql.AppendLine("      ,No_SituacaoCartaFrete")
        sql.AppendLine("      ,No_TipoPesoParaCalculo")
        sql.AppendLine("      ,Qt_PesoChegada")
        sql.AppendLine("      ,Qt_PesoParaCalculo")
        sql.AppendLine("      ,Qt_PesoQuebra")
        sql.AppendLine("      ,Qt_PesoSaida")
        sql.AppendLine("      ,Qt_PesoToleranciaQuebra")
        sql.AppendLine("      ,Tx_ToleranciaQuebra")
        sql.AppendLine("      ,Vl_Adiantamento")
        sql.AppendLine("      ,Vl_CartaFrete")
        sql.AppendLine("      ,Vl_Classificacao")
        sql.AppendLine("      ,Vl_CustoMercadoria")
        sql.AppendLine("      ,Vl_DescontoQuebra")
        sql.AppendLine("      ,Vl_Estadia")
        sql.AppendLine("      ,Vl_FaltaMercadoria")
        sql.AppendLine("      ,Vl_FretePeso")
        sql.AppendLine("      ,Vl_ICMS")
        sql.AppendLine("      ,Vl_IRRF")
        sql.AppendLine("      ,Vl_Mercadoria")
        sql.AppendLine("      ,Vl_Outros")
        sql.AppendLine("      ,Vl_RetencaoINSS")
        sql.AppendLine("      ,Vl_Seguro")
        sql.AppendLine("      ,Vl_SestSenat")
        ' The closing parenthesis ends the BINARY_CHECKSUM argument list; a column added to the
        ' table only counts if it is added here and in the validation query.
        sql.AppendLine("      ,Vl_ValePedagio)")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_SequencialCartaFrete = @Cd_SequencialCartaFrete")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Records the current CartaFrete row count as the table checksum. It only updates an existing
    ''' 'CartaFrete' row in CheckSumTabela and changes nothing when that row is missing, so the row
    ''' must already exist.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim sql As New StringBuilder
        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM CartaFrete)")
        sql.AppendLine("WHERE  Nm_Tabela = 'CartaFrete'")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns the live row count minus the stored count. The result is zero when they agree,
    ''' positive when rows were added without refreshing and negative when rows were removed; for
    ''' example, 120 rows against a stored 118 gives 2. If CheckSumTabela has no 'CartaFrete' row,
    ''' the subquery is NULL and so is the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim sql As New StringBuilder
        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'CartaFrete') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM CartaFrete")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Recomputes the row checksum exactly as _selectUpDateCheckSumDeRegistroPAFSQL stored it and
    ''' subtracts it from the stored value. A result of 0 means the data columns match the last
    ''' stamp, and any other value means they changed since then. No row comes back when the key
    ''' pair does not exist, and NULL comes back when No_ChecksumPAF was never set.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim sql As New StringBuilder
        sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_Caixa")
        sql.AppendLine("      ,Cd_Cliente")
        sql.AppendLine("      ,Cd_ContaAReceber")
        sql.AppendLine("      ,Cd_TipoCartaFrete")
        sql.AppendLine("      ,Ds_CartaFrete")
        sql.AppendLine("      ,Ds_Observacao")
        sql.AppendLine("      ,Dt_Faturamento")
        sql.AppendLine("      ,Dt_Inclusao")
        sql.AppendLine("      ,Dt_Vencimento")
        sql.AppendLine("      ,Ic_Sincronizado")
        sql.AppendLine("      ,No_FormaDescontoQuebra")
        sql.AppendLine("      ,No_SituacaoCartaFrete")
        sql.AppendLine("      ,No_TipoPesoParaCalculo")
        sql.AppendLine("      ,Qt_PesoChegada")
        sql.AppendLine("      ,Qt_PesoParaCalculo")
        sql.AppendLine("      ,Qt_PesoQuebra")
        sql.AppendLine("      ,Qt_PesoSaida")
        sql.AppendLine("      ,Qt_PesoToleranciaQuebra")
        sql.AppendLine("      ,Tx_ToleranciaQuebra")
        sql.AppendLine("      ,Vl_Adiantamento")
        sql.AppendLine("      ,Vl_CartaFrete")
        sql.AppendLine("      ,Vl_Classificacao")
        sql.AppendLine("      ,Vl_CustoMercadoria")
        sql.AppendLine("      ,Vl_DescontoQuebra")
        sql.AppendLine("      ,Vl_Estadia")
        sql.AppendLine("      ,Vl_FaltaMercadoria")
        sql.AppendLine("      ,Vl_FretePeso")
        sql.AppendLine("      ,Vl_ICMS")
        sql.AppendLine("      ,Vl_IRRF")
        sql.AppendLine("      ,Vl_Mercadoria")
        sql.AppendLine("      ,Vl_Outros")
        sql.AppendLine("      ,Vl_RetencaoINSS")
        sql.AppendLine("      ,Vl_Seguro")
        sql.AppendLine("      ,Vl_SestSenat")
        sql.AppendLine("      ,Vl_ValePedagio)")
        sql.AppendLine("FROM   CartaFrete")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_SequencialCartaFrete = @Cd_SequencialCartaFrete")

        Return sql.ToString

    End Function

#End Region

#Region "Alterar situação Carta Frete"
    ''' <summary>
    ''' $003
    ''' </summary>

    Friend Shared Function _atualizarSituacaoCartaFreteSQL() As String

        ' Changes only the situation code of one carta. Because No_SituacaoCartaFrete is part of
        ' the row checksum, No_CheckSumPAF is stale afterwards until it is restamped. The
        ' parameters are @NoSituacaoCartaFrete, @CdPessoaUsuaria and @CdSequencialCartaFrete,
        ' without underscores, unlike the update template.
        Dim Sql As New StringBuilder

        Sql.AppendLine("UpDate CartaFrete")
        Sql.AppendLine("Set    No_SituacaoCartaFrete =@NoSituacaoCartaFrete")
        Sql.AppendLine("WHERE Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("      AND  Cd_SequencialCartaFrete = @CdSequencialCartaFrete")

        Return Sql.ToString
    End Function
#End Region

    ''' <summary>
    ''' Chooses the lookup by which values are present: user plus sequence first, otherwise user
    ''' plus description, with the description matched exactly by = rather than LIKE. When neither
    ''' pair is complete, nothing is appended and the method returns an empty string, so the caller
    ''' has to check for that before executing.
    ''' </summary>
    Friend Shared Function _existeSQL(ByVal CdPessoaUsuaria As Integer, ByVal CdSequencialCartaFrete As Integer, ByVal DsCartaFrete As String) As String

        Dim Sql As New StringBuilder

        If CdPessoaUsuaria <> 0 AndAlso CdSequencialCartaFrete <> 0 Then
            Sql.AppendLine("SELECT *")
            Sql.AppendLine("FROM   CartaFrete")
            Sql.AppendLine("WHERE  CartaFrete.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            Sql.AppendLine("       And CartaFrete.Cd_SequencialCartaFrete = @CdSequencialCartaFrete")
            Sql.AppendLine("")
        ElseIf CdPessoaUsuaria <> 0 AndAlso DsCartaFrete <> "" Then
            Sql.AppendLine("SELECT *")
            Sql.AppendLine("FROM   CartaFrete")
            Sql.AppendLine("WHERE  CartaFrete.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            Sql.AppendLine("       And CartaFrete.Ds_CartaFrete = @DsCartaFrete")
            Sql.AppendLine("")
        End If

        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Lists the cartas of one user and one client that are in the received-document state and not
    ''' yet tied to an account, as candidates for billing. Unlike the other queries, user, client,
    ''' situation, dates and number are written into the text as literals, so no parameters are
    ''' bound. _alterarCartaFreteParaFaturadoSQL removes selected rows from this list and
    ''' _alterarCartaFreteParaNAOFaturadoSQL brings them back.
    ''' </summary>
    Friend Shared Function _consultarCartaFreteAFaturarSQL(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal DtInicial As Date, ByVal DtFinal As Date, ByVal NoCartaFrete As Integer) As String
        Dim Sql As New StringBuilder

        Sql.AppendLine("") 'Nm_TipoCartaFrete	Cd_Cliente	Nm_Pessoa	Cd_SequencialCartaFrete	Cd_TipoCartaFrete	Ds_CartaFrete	Dt_Inclusao	Dt_Vencimento	Cd_Caixa	Dt_Abertura	Dt_Faturamento	Vl_FretePeso	Vl_Desconto	Vl_Reembolso	Vl_CartaFrete	Ds_Observacao

        Sql.AppendLine("SELECT   TipoCF.Nm_TipoCartaFrete,")
        Sql.AppendLine("         CF.Cd_Cliente,")
        Sql.AppendLine("         Pessoa.Nm_Pessoa,")
        Sql.AppendLine("         CF.Cd_SequencialCartaFrete,")
        Sql.AppendLine("         CF.Cd_TipoCartaFrete,")
        Sql.AppendLine("         IsNull(CF.Ds_CartaFrete,'') As Ds_CartaFrete,")
        Sql.AppendLine("         CF.Dt_Inclusao,")
        Sql.AppendLine("         CF.Dt_Vencimento,")
        Sql.AppendLine("         Caixa.Cd_Caixa,")
        Sql.AppendLine("         Caixa.Dt_Abertura,")
        Sql.AppendLine("         CF.Dt_Faturamento,")
        Sql.AppendLine("         CF.Vl_FretePeso,")
        ' Vl_Desconto adds seven deduction columns. For example, quebra 10, IRRF 5, seguro 2,
        ' SestSenat 3, INSS 4, adiantamento 100 and falta 6 give 130. If any of these columns is
        ' NULL, the whole sum is NULL.
        Sql.AppendLine("         CF.Vl_DescontoQuebra + CF.Vl_IRRF + CF.Vl_Seguro + CF.Vl_SestSenat + CF.Vl_RetencaoINSS + CF.Vl_Adiantamento + CF.Vl_FaltaMercadoria As Vl_Desconto,")
        ' Vl_Reembolso sums ICMS, classificação, estadia and vale-pedágio the same way; for
        ' example, 12 + 8 + 50 + 30 = 100, again NULL if any term is NULL.
        Sql.AppendLine("         CF.Vl_ICMS + CF.Vl_Classificacao + CF.Vl_Estadia + Vl_ValePedagio As Vl_Reembolso,")
        Sql.AppendLine("         CF.Vl_CartaFrete,")
        Sql.AppendLine("         CF.Ds_Observacao")
        Sql.AppendLine("FROM     CartaFrete CF")
        Sql.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = CF.Cd_Cliente")
        Sql.AppendLine("         INNER JOIN TipoCartaFrete TipoCF On TipoCF.Cd_TipoCartaFrete = CF.Cd_TipoCartaFrete")
        ' Joining Recebimento keeps only cartas that have a Recebimento row with the same sequence
        ' number. Caixa is an INNER JOIN here, so cartas whose Caixa row is missing are left out,
        ' unlike in the listing queries.
        Sql.AppendLine("         INNER JOIN Recebimento ON Recebimento.Cd_SequencialCartaFrete = CF.Cd_SequencialCartaFrete")
        Sql.AppendLine("         INNER JOIN Caixa ON Caixa.Cd_PessoaUsuaria = CF.Cd_PessoaUsuaria")
        Sql.AppendLine("                    And Caixa.Cd_Caixa = CF.Cd_Caixa")
        ' Integers are concatenated as plain digits; for example, user 5 becomes
        ' "CF.Cd_PessoaUsuaria = 5".
        Sql.AppendLine("WHERE    CF.Cd_PessoaUsuaria = " & CdPessoaUsuaria)
        ' The enum member is written into the text as its underlying number.
        Sql.AppendLine("         And CF.No_SituacaoCartaFrete = " & Enumerador.SituacaoCartaFrete.DocumentoRecebido)
        ' Both the received situation and the missing account link must hold for a carta to be
        ' listed.
        Sql.AppendLine("         And CF.Cd_ContaAReceber Is NULL")
        Sql.AppendLine("         And CF.Cd_Cliente = " & CdCliente)
        ' Both dates must be set for the range to apply. The range compares Dt_Inclusao including
        ' its time, so a final date at 00:00:00 excludes rows included later that day. The fixed
        ' yyyyMMdd HH:mm:ss text built with the invariant culture is the same on any machine and
        ' is read the same way whatever the server's language setting.
        If (DtInicial <> CDate(Nothing) And DtFinal <> CDate(Nothing)) Then
            Sql.Append("         And CF.Dt_Inclusao Between '").Append(DtInicial.ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)).Append("' And '").Append(DtFinal.ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)).AppendLine("'")
        End If
        ' Zero or a negative number skips this filter. A positive number is compared as text, so
        ' 457 becomes '457' and does not match a stored '0457'.
        If (NoCartaFrete > 0) Then
            Sql.AppendLine("         And CF.Ds_CartaFrete = '" & NoCartaFrete & "'")
        End If
        ' Sorts by the Caixa opening date, then by Ds_CartaFrete as text, so '10' sorts before
        ' '9'.
        Sql.AppendLine("ORDER BY Caixa.Dt_Abertura,")
        Sql.AppendLine("         CF.Ds_CartaFrete")

        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Marks the listed cartas of one user as billed and links them to the account code; the
    ''' sequence list is rebuilt by _listaDeCodigosCartaFrete before it goes into the IN clause.
    ''' Afterwards these cartas no longer appear in _consultarCartaFreteAFaturarSQL, and their
    ''' No_CheckSumPAF no longer validates until they are restamped.
    ''' </summary>
    Friend Shared Function _alterarCartaFreteParaFaturadoSQL(ByVal CdPessoaUsuaria As Integer, ByVal CdContaAReceber As Integer, ByVal DsListCartaFrete As String) As String
        Dim Sql As New StringBuilder

        Sql.AppendLine("")
        Sql.AppendLine("UPDATE CartaFrete")
        Sql.AppendLine("SET    No_SituacaoCartaFrete = " & Enumerador.SituacaoCartaFrete.Faturado)
        Sql.AppendLine("      ,Cd_ContaAReceber = " & CdContaAReceber)
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = " & CdPessoaUsuaria)
        ' For example, the list " 12, ,7" gives "IN (12,7)"; if every item is blank, the
        ' parentheses are left empty.
        Sql.AppendLine("       And Cd_SequencialCartaFrete IN (" & _listaDeCodigosCartaFrete(DsListCartaFrete) & ")")

        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Splits on commas, drops blank items and parses each remaining item as Int32 with the
    ''' invariant culture, then writes it back out. A non-numeric item throws FormatException, a
    ''' value beyond the Int32 range throws OverflowException, and a Nothing argument fails at
    ''' Split. The output therefore holds only digits, optional minus signs and commas; for example,
    ''' "+7, 12 " yields "7,12".
    ''' </summary>
    Private Shared Function _listaDeCodigosCartaFrete(ByVal DsListCartaFrete As String) As String
        Dim codigos As New List(Of String)
        For Each item As String In DsListCartaFrete.Split(","c)
            If item.Trim <> String.Empty Then
                codigos.Add(Integer.Parse(item.Trim, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture))
            End If
        Next
        Return String.Join(",", codigos)
    End Function

    ''' <summary>
    ''' Reverses billing for one account. Every carta of the user linked to that account returns to
    ''' the received-document state with the link cleared, which makes those cartas candidates in
    ''' _consultarCartaFreteAFaturarSQL again. Matching is by account, not by a list, so all cartas
    ''' billed together are released together.
    ''' </summary>
    Friend Shared Function _alterarCartaFreteParaNAOFaturadoSQL(ByVal CdPessoaUsuaria As Integer, ByVal CdContaAReceber As Integer) As String
        Dim Sql As New StringBuilder

        Sql.AppendLine("")
        Sql.AppendLine("UPDATE CartaFrete")
        Sql.AppendLine("SET    No_SituacaoCartaFrete = " & Enumerador.SituacaoCartaFrete.DocumentoRecebido)
        Sql.AppendLine("      ,Cd_ContaAReceber = NULL")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = " & CdPessoaUsuaria)
        ' An equality test never matches NULL, so cartas that have not been billed are untouched.
        Sql.AppendLine("       And Cd_ContaAReceber = " & CdContaAReceber)

        Return Sql.ToString
    End Function
End Class
