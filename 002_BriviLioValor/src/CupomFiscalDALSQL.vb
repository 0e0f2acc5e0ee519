' Builds SQL Server command texts, as plain strings, for reading, writing and exporting
' CupomFiscal records together with their items, payments, cash movements and Z-reduction
' summaries; no method here opens a connection or runs anything. Every member is a shared function
' that appends lines to a StringBuilder and returns its text, so the caller must bind each @-named
' parameter the text refers to. Methods with optional filters add a WHERE or And clause only for
' arguments that differ from their type's default, using a local PossuiWhere flag to know whether
' WHERE was already written. The sales, payment, card and receivable export queries build
' NROPEDIDO and CHAVE with the same expressions, so one coupon gets the same key text in each of
' them. The PAF checksum methods come in update and validate pairs that must compute identical
' expressions.
Imports System.Text


''' <summary>
''' Holds no instance state: every member is Friend Shared and returns a string, and the Variaveis
''' region is empty, so calls can come in any order and share nothing between them.
''' </summary>
Friend Class CupomFiscalDALSQL

#Region " Variaveis "

#End Region


#Region " Metodos "

#Region " Metodos Publicos "
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New StringBuilder

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Returns a two-statement batch for the 'Cd_Venda' counter row of SequenciadorGeral. The
    ''' SELECT runs first and produces the only result set, so a reader of that first value gets the
    ''' number before the increment; the UPDATE then bumps the stored counter. Example: with
    ''' No_Sequencial at 41, the batch returns 41 and leaves 42 in the table, so the next call
    ''' returns 42.
    ''' </summary>
    Friend Shared Function _consultarIdentificadorDaVenda() As String
        Dim SQL As New StringBuilder

        ' The SELECT must stay before the UPDATE; swapping them would make the batch return the
        ' already incremented value, and the first number handed out would be skipped.
        SQL.AppendLine("Select  SequenciadorGeral.No_Sequencial")
        SQL.AppendLine("FROM    SequenciadorGeral")
        SQL.AppendLine("WHERE   Nm_Atributo = 'Cd_Venda'")

        ' The UPDATE produces a row count but no result set; when no row has this Nm_Atributo, the
        ' SELECT returns no rows and the UPDATE changes nothing.
        SQL.AppendLine("UPDATE SequenciadorGeral ")
        SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_Venda'")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Same read-then-increment batch as the sale counter, keyed on the 'Cd_CaixaVenda' row; only
    ''' the Nm_Atributo literal differs, and it must match in both statements.
    ''' </summary>
    Friend Shared Function _consultarIdentificadorDaCaixaVenda() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("Select  SequenciadorGeral.No_Sequencial")
        SQL.AppendLine("FROM    SequenciadorGeral")
        SQL.AppendLine("WHERE   Nm_Atributo = 'Cd_CaixaVenda'")

        SQL.AppendLine("UPDATE SequenciadorGeral ")
        SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_CaixaVenda'")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Read-then-increment batch for the 'Cd_Cartao' counter row; returns the value held before
    ''' this call's increment.
    ''' </summary>
    Friend Shared Function _consultarIdentificadorDaCartao() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("Select  SequenciadorGeral.No_Sequencial")
        SQL.AppendLine("FROM    SequenciadorGeral")
        SQL.AppendLine("WHERE   Nm_Atributo = 'Cd_Cartao'")

        SQL.AppendLine("UPDATE SequenciadorGeral ")
        SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_Cartao'")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Read-then-increment batch for the 'Cd_ReceberAEnviar' counter row; the method name and the
    ''' attribute literal differ, so a search for one will not find the other.
    ''' </summary>
    Friend Shared Function _consultarIdentificadorDaReceberEnvia() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("Select  SequenciadorGeral.No_Sequencial")
        SQL.AppendLine("FROM    SequenciadorGeral")
        SQL.AppendLine("WHERE   Nm_Atributo = 'Cd_ReceberAEnviar'")

        SQL.AppendLine("UPDATE SequenciadorGeral ")
        SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_ReceberAEnviar'")

        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Read-then-increment batch for the 'Cd_ReducaoZ' counter row.
    ''' </summary>
    Friend Shared Function _consultarIdentificadorDaRedecaoZ() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("Select  SequenciadorGeral.No_Sequencial")
        SQL.AppendLine("FROM    SequenciadorGeral")
        SQL.AppendLine("WHERE   Nm_Atributo = 'Cd_ReducaoZ'")

        SQL.AppendLine("UPDATE SequenciadorGeral ")
        SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_ReducaoZ'")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Read-then-increment batch for the 'Cd_ReducaoZAliq' counter row.
    ''' </summary>
    Friend Shared Function _consultarIdentificadorDaRedecaoZALiq() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("Select  SequenciadorGeral.No_Sequencial")
        SQL.AppendLine("FROM    SequenciadorGeral")
        SQL.AppendLine("WHERE   Nm_Atributo = 'Cd_ReducaoZAliq'")

        SQL.AppendLine("UPDATE SequenciadorGeral ")
        SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_ReducaoZAliq'")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Read-then-increment batch for the 'Cd_ReducaoZPgto' counter row; note the literal is
    ''' singular while the method name is plural.
    ''' </summary>
    Friend Shared Function _consultarIdentificadorDaRedecaoZPgtos() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("Select  SequenciadorGeral.No_Sequencial")
        SQL.AppendLine("FROM    SequenciadorGeral")
        SQL.AppendLine("WHERE   Nm_Atributo = 'Cd_ReducaoZPgto'")

        SQL.AppendLine("UPDATE SequenciadorGeral ")
        SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_ReducaoZPgto'")

        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Read-then-increment batch for the 'Cd_Remessa' counter row.
    ''' </summary>
    Friend Shared Function _consultarIdentificadorDaRemessa() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("Select  SequenciadorGeral.No_Sequencial")
        SQL.AppendLine("FROM    SequenciadorGeral")
        SQL.AppendLine("WHERE   Nm_Atributo = 'Cd_Remessa'")

        SQL.AppendLine("UPDATE SequenciadorGeral ")
        SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_Remessa'")

        Return SQL.ToString
    End Function
#End Region


#Region " Metodos Internos "


    ''' <summary>
    ''' Builds the coupon search query: every CupomFiscal column plus customer name, cash-register
    ''' opening text, cash-register sequence and loyalty-card holder, filtered by whichever
    ''' arguments are set. Each Optional parameter defaults to Nothing, which for Integer and Byte
    ''' is 0, for Date is the minimum date, and NmCliente defaults to an empty string; a value equal
    ''' to that default adds no filter. With all defaults the query has no WHERE and returns every
    ''' coupon.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal DtEmissaoInicial As Date = Nothing, Optional ByVal DtEmissaoFinal As Date = Nothing, Optional ByVal NoCupomFiscal As Integer = Nothing, Optional ByVal NoImpressora As Byte = Nothing, Optional ByVal CdCaixa As Integer = Nothing, Optional ByVal NmCliente As String = "") As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       CupomFiscal.Cd_PessoaUsuaria,")
        SQL.AppendLine("       CupomFiscal.Dt_Emissao,")
        SQL.AppendLine("       CupomFiscal.No_CupomFiscal,")
        SQL.AppendLine("       CupomFiscal.No_Impressora,")
        SQL.AppendLine("       CupomFiscal.Cd_Caixa,")
        SQL.AppendLine("       CupomFiscal.Cd_CartaoFidelidade,")
        SQL.AppendLine("       CupomFiscal.Cd_Cfop,")
        SQL.AppendLine("       CupomFiscal.Cd_Cliente,")
        SQL.AppendLine("       CupomFiscal.Cd_ContaAReceber,")
        SQL.AppendLine("       CupomFiscal.Cd_FuncionarioEfeFechamento,")
        SQL.AppendLine("       CupomFiscal.Cd_SequenciaNotaCupom,")
        SQL.AppendLine("       CupomFiscal.Cd_SequenciaNotaServico,")
        SQL.AppendLine("       CupomFiscal.Cd_TipoNF,")
        SQL.AppendLine("       CupomFiscal.Cd_Veiculo,")
        SQL.AppendLine("       CupomFiscal.Cd_Vendedor,")
        SQL.AppendLine("       CupomFiscal.Ds_Frota,")
        SQL.AppendLine("       CupomFiscal.Dt_Conclusao,")
        SQL.AppendLine("       CupomFiscal.Dt_EfeFechamento,")
        SQL.AppendLine("       CupomFiscal.Dt_Fechamento,")
        SQL.AppendLine("       CupomFiscal.Dt_Movimento,")
        SQL.AppendLine("       CupomFiscal.Dt_Vencimento,")
        SQL.AppendLine("       CupomFiscal.FL_Fechada,")
        SQL.AppendLine("       CupomFiscal.Fl_IssRetido,")
        SQL.AppendLine("       CupomFiscal.Hr_Emissao,")
        SQL.AppendLine("       CupomFiscal.Ic_BaixaAutomatica,")
        SQL.AppendLine("       CupomFiscal.Ic_CancelamentoAntesConcluir,")
        SQL.AppendLine("       CupomFiscal.Ic_CupomConcluido,")
        SQL.AppendLine("       CupomFiscal.Ic_Excluido,")
        SQL.AppendLine("       CupomFiscal.Ic_RemanescentePAF,")
        SQL.AppendLine("       CupomFiscal.Ic_Sincronizado,")
        SQL.AppendLine("       CupomFiscal.Id_CampoExtraCF,")
        SQL.AppendLine("       CupomFiscal.Id_Empenho,")
        SQL.AppendLine("       CupomFiscal.Nm_IdCliente,")
        SQL.AppendLine("       CupomFiscal.No_ChecksumPAF,")
        SQL.AppendLine("       CupomFiscal.No_ContadorCupomFiscal,")
        SQL.AppendLine("       CupomFiscal.No_Km,")
        SQL.AppendLine("       CupomFiscal.No_NF,")
        SQL.AppendLine("       CupomFiscal.No_Requisicao,")
        SQL.AppendLine("       CupomFiscal.Qt_ContReducoes,")
        SQL.AppendLine("       CupomFiscal.Tp_ImpNf,")
        SQL.AppendLine("       CupomFiscal.Cd_TipoVenda,")
        SQL.AppendLine("       CupomFiscal.Tx_Iss,")
        SQL.AppendLine("       CupomFiscal.Vl_BasCalIcms,")
        SQL.AppendLine("       CupomFiscal.Vl_BasCalIss,")
        SQL.AppendLine("       CupomFiscal.Vl_Cancelamentos,")
        SQL.AppendLine("       CupomFiscal.Vl_DesAcr,")
        SQL.AppendLine("       CupomFiscal.Vl_DescontoCF,")
        SQL.AppendLine("       CupomFiscal.Vl_GTotal,")
        SQL.AppendLine("       CupomFiscal.Vl_Icms,")
        SQL.AppendLine("       CupomFiscal.Vl_Isentas,")
        SQL.AppendLine("       CupomFiscal.Vl_Iss,")
        SQL.AppendLine("       CupomFiscal.Vl_IssRetido,")
        SQL.AppendLine("       CupomFiscal.Vl_NaoTributadoICMS,")
        SQL.AppendLine("       CupomFiscal.Vl_SubTrib,")
        SQL.AppendLine("       CupomFiscal.Vl_Total,")
        SQL.AppendLine("       CupomFiscal.Vl_TotalLiquido,")
        SQL.AppendLine("       CupomFiscal.Vl_TotProd,")
        SQL.AppendLine("       CupomFiscal.Vl_TotSer,")
        SQL.AppendLine("       CupomFiscal.No_KmAnterior,")
        SQL.AppendLine("       CupomFiscal.Qt_MediaKmPorLitro,")
        SQL.AppendLine("       CupomFiscal.Cd_CaixaOrigem,")
        SQL.AppendLine("       Pessoa.Nm_Pessoa As Nm_Cliente,")
        ' Joins the cash-register opening date and time into one text: style 103 gives dd/mm/yyyy
        ' and style 114 gives hh:mi:ss:mmm, separated by a space. When the coupon has no matching
        ' Caixa row the LEFT JOIN yields NULLs and the whole concatenation becomes NULL.
        SQL.AppendLine("       Convert(Varchar,Caixa.Dt_Abertura,103) + ' ' + Convert(Varchar,Caixa.Hr_Abertura,114) As Ds_Abertura,")
        SQL.AppendLine("       Caixa.No_Sequencial,")
        SQL.AppendLine("       CartaoFidelidade.Nm_Portador,")
        ' BINARY_CHECKSUM(*) is taken over every column of the joined row, including the Pessoa,
        ' Caixa and CartaoFidelidade columns, so a change in any of those tables can change
        ' No_CheckSum. _obterNoCheckSumSQLSelect uses the same FROM and joins, so both produce the
        ' same value for the same row.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   CupomFiscal")
        ' All three joins are LEFT, so a coupon with no customer, no cash register or no loyalty
        ' card still comes back, with NULL in the columns taken from the missing table.
        SQL.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = CupomFiscal.Cd_Cliente")
        SQL.AppendLine("       LEFT JOIN Caixa On Caixa.Cd_Caixa = CupomFiscal.Cd_Caixa")
        SQL.AppendLine("                       And Caixa.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("       LEFT JOIN CartaoFidelidade On CartaoFidelidade.Cd_CartaoFidelidade = CupomFiscal.Cd_CartaoFidelidade")

        ' PossuiWhere starts False, so the first filter that applies writes WHERE and each later
        ' one writes And; the filters are checked in a fixed order, which fixes the order of the
        ' predicates in the text.
        Dim PossuiWhere As Boolean
        ' Comparing an Integer with Nothing in Visual Basic compares it with 0, so a
        ' Cd_PessoaUsuaria of 0 cannot be searched for; it always means no filter.
        If CdPessoaUsuaria <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CupomFiscal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' The range filter is added only when both dates are set; if just one is given, the date
        ' filter is dropped entirely rather than becoming open-ended. The And here evaluates both
        ' sides, which makes no difference for these comparisons.
        If DtEmissaoInicial <> Nothing And DtEmissaoFinal <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' Convert(Date, ...) drops the time of day from Dt_Emissao, so BETWEEN includes the
            ' whole final day: a coupon issued at 18:30 on the final date still matches a
            ' @DtEmissaoFinal at midnight of that date.
            SQL.AppendLine("Convert(Date,CupomFiscal.Dt_Emissao) Between @DtEmissaoInicial And @DtEmissaoFinal")
        End If

        If NoCupomFiscal <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CupomFiscal.No_CupomFiscal=@NoCupomFiscal")
        End If

        If NoImpressora <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CupomFiscal.No_Impressora=@NoImpressora")
        End If

        If CdCaixa <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CupomFiscal.Cd_Caixa=@CdCaixa")
        End If

        ' Uses LIKE, so any wildcard must already be in the bound @NmCliente value; the method
        ' adds no percent signs. An empty NmCliente adds no filter. This branch writes slightly
        ' different whitespace, which SQL Server ignores.
        If NmCliente <> String.Empty Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE     ")
                PossuiWhere = True
            Else
                SQL.AppendLine("        And")
            End If
            SQL.AppendLine("Pessoa.Nm_Pessoa Like @NmCliente")
        End If

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Returns the same columns and joins as _consultarSQLSelect, but filters on the four key
    ''' columns of a coupon instead of a range and a name, so it is suited to fetching one record by
    ''' key. Any key argument left at its default (0 or the minimum date) is left out, and the query
    ''' then widens to every coupon matching the rest.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       CupomFiscal.Cd_PessoaUsuaria,")
        SQL.AppendLine("       CupomFiscal.Dt_Emissao,")
        SQL.AppendLine("       CupomFiscal.No_CupomFiscal,")
        SQL.AppendLine("       CupomFiscal.No_Impressora,")
        SQL.AppendLine("       CupomFiscal.Cd_Caixa,")
        SQL.AppendLine("       CupomFiscal.Cd_CartaoFidelidade,")
        SQL.AppendLine("       CupomFiscal.Cd_Cfop,")
        SQL.AppendLine("       CupomFiscal.Cd_Cliente,")
        SQL.AppendLine("       CupomFiscal.Cd_ContaAReceber,")
        SQL.AppendLine("       CupomFiscal.Cd_FuncionarioEfeFechamento,")
        SQL.AppendLine("       CupomFiscal.Cd_SequenciaNotaCupom,")
        SQL.AppendLine("       CupomFiscal.Cd_SequenciaNotaServico,")
        SQL.AppendLine("       CupomFiscal.Cd_TipoNF,")
        SQL.AppendLine("       CupomFiscal.Cd_Veiculo,")
        SQL.AppendLine("       CupomFiscal.Cd_Vendedor,")
        SQL.AppendLine("       CupomFiscal.Ds_Frota,")
        SQL.AppendLine("       CupomFiscal.Dt_Conclusao,")
        SQL.AppendLine("       CupomFiscal.Dt_EfeFechamento,")
        SQL.AppendLine("       CupomFiscal.Dt_Fechamento,")
        SQL.AppendLine("       CupomFiscal.Dt_Movimento,")
        SQL.AppendLine("       CupomFiscal.Dt_Vencimento,")
        SQL.AppendLine("       CupomFiscal.FL_Fechada,")
        SQL.AppendLine("       CupomFiscal.Fl_IssRetido,")
        SQL.AppendLine("       CupomFiscal.Hr_Emissao,")
        SQL.AppendLine("       CupomFiscal.Ic_BaixaAutomatica,")
        SQL.AppendLine("       CupomFiscal.Ic_CancelamentoAntesConcluir,")
        SQL.AppendLine("       CupomFiscal.Ic_CupomConcluido,")
        SQL.AppendLine("       CupomFiscal.Ic_Excluido,")
        SQL.AppendLine("       CupomFiscal.Ic_RemanescentePAF,")
        SQL.AppendLine("       CupomFiscal.Ic_Sincronizado,")
        SQL.AppendLine("       CupomFiscal.Id_CampoExtraCF,")
        SQL.AppendLine("       CupomFiscal.Id_Empenho,")
        SQL.AppendLine("       CupomFiscal.Nm_IdCliente,")
        SQL.AppendLine("       CupomFiscal.No_ChecksumPAF,")
        SQL.AppendLine("       CupomFiscal.No_ContadorCupomFiscal,")
        SQL.AppendLine("       CupomFiscal.No_Km,")
        SQL.AppendLine("       CupomFiscal.No_NF,")
        SQL.AppendLine("       CupomFiscal.No_Requisicao,")
        SQL.AppendLine("       CupomFiscal.Qt_ContReducoes,")
        SQL.AppendLine("       CupomFiscal.Tp_ImpNf,")
        SQL.AppendLine("       CupomFiscal.Cd_TipoVenda,")
        SQL.AppendLine("       CupomFiscal.Tx_Iss,")
        SQL.AppendLine("       CupomFiscal.Vl_BasCalIcms,")
        SQL.AppendLine("       CupomFiscal.Vl_BasCalIss,")
        SQL.AppendLine("       CupomFiscal.Vl_Cancelamentos,")
        SQL.AppendLine("       CupomFiscal.Vl_DesAcr,")
        SQL.AppendLine("       CupomFiscal.Vl_DescontoCF,")
        SQL.AppendLine("       CupomFiscal.Vl_GTotal,")
        SQL.AppendLine("       CupomFiscal.Vl_Icms,")
        SQL.AppendLine("       CupomFiscal.Vl_Isentas,")
        SQL.AppendLine("       CupomFiscal.Vl_Iss,")
        SQL.AppendLine("       CupomFiscal.Vl_IssRetido,")
        SQL.AppendLine("       CupomFiscal.Vl_NaoTributadoICMS,")
        SQL.AppendLine("       CupomFiscal.Vl_SubTrib,")
        SQL.AppendLine("       CupomFiscal.Vl_Total,")
        SQL.AppendLine("       CupomFiscal.Vl_TotalLiquido,")
        SQL.AppendLine("       CupomFiscal.Vl_TotProd,")
        SQL.AppendLine("       CupomFiscal.Vl_TotSer,")
        SQL.AppendLine("       CupomFiscal.No_KmAnterior,")
        SQL.AppendLine("       CupomFiscal.Qt_MediaKmPorLitro,")
        SQL.AppendLine("       CupomFiscal.Cd_CaixaOrigem,")
        SQL.AppendLine("       Pessoa.Nm_Pessoa As Nm_Cliente,")
        SQL.AppendLine("       Convert(Varchar,Caixa.Dt_Abertura,103) + ' ' + Convert(Varchar,Caixa.Hr_Abertura,114) As Ds_Abertura,")
        SQL.AppendLine("       Caixa.No_Sequencial,")
        SQL.AppendLine("       CartaoFidelidade.Nm_Portador,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   CupomFiscal")
        SQL.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = CupomFiscal.Cd_Cliente")
        SQL.AppendLine("       LEFT JOIN Caixa On Caixa.Cd_Caixa = CupomFiscal.Cd_Caixa")
        SQL.AppendLine("                       And Caixa.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("       LEFT JOIN CartaoFidelidade On CartaoFidelidade.Cd_CartaoFidelidade = CupomFiscal.Cd_CartaoFidelidade")

        Dim PossuiWhere As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CupomFiscal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' Compares Dt_Emissao with equality and no Convert, so the bound @DtEmissao must carry the
        ' stored time part exactly; the search method strips the time, this one does not.
        If DtEmissao <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CupomFiscal.Dt_Emissao=@DtEmissao")
        End If
        If NoCupomFiscal <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CupomFiscal.No_CupomFiscal=@NoCupomFiscal")
        End If
        If NoImpressora <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CupomFiscal.No_Impressora=@NoImpressora")
        End If

        Return SQL.ToString
    End Function


    Friend Shared Function _consultarVendaSQL(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte, ByRef CdTipoKardex As Integer) As String
        Dim SQL As New StringBuilder

        ' NROPEDIDO is the printer number padded to two digits, then the issue date in style 3
        ' (dd/mm/yy) with slashes removed, then Hr_Emissao with colons removed. Example: printer 3
        ' gives '03', followed by six date digits and the time digits. A printer number of 100 or
        ' more makes the REPLICATE count negative, REPLICATE then returns NULL, and the whole key
        ' becomes NULL.
        SQL.AppendLine("SELECT  REPLICATE('0', 2 - Len(Convert(Varchar,ItemCupomFiscal.No_Impressora))) + Convert(Varchar,ItemCupomFiscal.No_Impressora) +")
        SQL.AppendLine("        REPLACE(Convert(Varchar,ItemCupomFiscal.Dt_Emissao,3),'/','') +")
        SQL.AppendLine("        REPLACE(CupomFiscal.Hr_Emissao,':','') As NROPEDIDO")
        SQL.AppendLine("       ,ECF.No_Serie As NROSERIE")
        SQL.AppendLine("       ,CupomFiscal.No_CupomFiscal As NROCUPOM")
        SQL.AppendLine("       ,ProdutoIntegracao.Cd_ProdutoIntegracao As CODPRODUTO")
        SQL.AppendLine("       ,ParametroIntegracao.Id_Empresa")
        ' Both cost columns come from the same Estoque row, VRCUSTO from the starting average cost
        ' and VRCUSTOREP from the final one; when no Estoque row matches the item's product, date
        ' and kardex type, both are NULL.
        SQL.AppendLine("       ,Estoque.Vl_CustoMedioInicial As VRCUSTO ")
        SQL.AppendLine("       ,ItemCupomFiscal.Vl_UnitVenda As VRVENDA")
        SQL.AppendLine("       ,ItemCupomFiscal.Qt_Unidade As QTDE")
        SQL.AppendLine("       ,'N' As PROMOCAO")
        SQL.AppendLine("       ,Produto.Nm_Produto As DESCRICAO")
        SQL.AppendLine("       ,Produto.Cd_Unidade As UNIDADE")
        ' Three No_SitTributaria codes are tested first and map straight to fixed labels;
        ' otherwise Tx_Icms is compared with the printer's twenty rate slots in order and the
        ' first equal slot names the label. Example: with Tx_Icms 18 and both Al_T03 and Al_T07 at
        ' 18, the result is 'T03'. A slot holding NULL never matches, and a rate found in no slot
        ' gives NULL.
        SQL.AppendLine("       ,Case When ItemCupomFiscal.No_SitTributaria = '060' Then 'STB'")
        SQL.AppendLine("       	     When ItemCupomFiscal.No_SitTributaria = '040' Then 'IST'")
        SQL.AppendLine("       		 When ItemCupomFiscal.No_SitTributaria = '041' Then 'NTB'")
        SQL.AppendLine("       		 When ItemCupomFiscal.Tx_Icms = ECF.Al_T01 Then 'T01'")
        SQL.AppendLine("       		 When ItemCupomFiscal.Tx_Icms = ECF.Al_T02 Then 'T02'")
        SQL.AppendLine("       		 When ItemCupomFiscal.Tx_Icms = ECF.Al_T03 Then 'T03'")
        SQL.AppendLine("       		 When ItemCupomFiscal.Tx_Icms = ECF.Al_T04 Then 'T04'")
        SQL.AppendLine("       		 When ItemCupomFiscal.Tx_Icms = ECF.Al_T05 Then 'T05'")
        SQL.AppendLine("       		 When ItemCupomFiscal.Tx_Icms = ECF.Al_T06 Then 'T06'")
        SQL.AppendLine("       		 When ItemCupomFiscal.Tx_Icms = ECF.Al_T07 Then 'T07'")
        SQL.AppendLine("       		 When ItemCupomFiscal.Tx_Icms = ECF.Al_T08 Then 'T08'")
        SQL.AppendLine("       		 When ItemCupomFiscal.Tx_Icms = ECF.Al_T09 Then 'T09'")
        SQL.AppendLine("       		 When ItemCupomFiscal.Tx_Icms = ECF.Al_T10 Then 'T10'")
        SQL.AppendLine("       		 When ItemCupomFiscal.Tx_Icms = ECF.Al_T11 Then 'T11'")
        SQL.AppendLine("       		 When ItemCupomFiscal.Tx_Icms = ECF.Al_T12 Then 'T12'")
        SQL.AppendLine("       		 When ItemCupomFiscal.Tx_Icms = ECF.Al_T13 Then 'T13'")
        SQL.AppendLine("       		 When ItemCupomFiscal.Tx_Icms = ECF.Al_T14 Then 'T14'")
        SQL.AppendLine("       		 When ItemCupomFiscal.Tx_Icms = ECF.Al_T15 Then 'T15'")
        SQL.AppendLine("       		 When ItemCupomFiscal.Tx_Icms = ECF.Al_T16 Then 'T16'")
        SQL.AppendLine("       		 When ItemCupomFiscal.Tx_Icms = ECF.Al_T17 Then 'T17'")
        SQL.AppendLine("       		 When ItemCupomFiscal.Tx_Icms = ECF.Al_T18 Then 'T18'")
        SQL.AppendLine("       		 When ItemCupomFiscal.Tx_Icms = ECF.Al_T19 Then 'T19'")
        SQL.AppendLine("       		 When ItemCupomFiscal.Tx_Icms = ECF.Al_T20 Then 'T20'")
        SQL.AppendLine("       	     Else NULL")
        SQL.AppendLine("       	End As ALIQUOTA")
        SQL.AppendLine("       ,ItemCupomFiscal.Tx_Icms As ICMS")
        SQL.AppendLine("       ,CupomFiscal.Dt_Conclusao As DTVENDA")
        SQL.AppendLine("       ,CupomFiscal.Cd_Caixa")
        SQL.AppendLine("       ,PessoaIntegracaoFuncionario.Cd_Operador As OPERADOR")
        SQL.AppendLine("       ,ItemCupomFiscal.No_Item As NROITEM")
        SQL.AppendLine("       ,NULL As CODDPTO")
        SQL.AppendLine("       ,NULL As CODGRUPO")
        SQL.AppendLine("       ,NULL As CODSUBGRUPO")
        SQL.AppendLine("       ,ItemCupomFiscal.Vl_ComissaoVendedor As COMISSAO")
        ' Prefers the integration code of the person recorded in
        ' Abastecimento.Cd_FuncionarioAbasteceu for this item and falls back to the code for the
        ' coupon's Cd_Vendedor; an item with no Abastecimento row takes the fallback, and both
        ' missing gives NULL.
        SQL.AppendLine("       ,IsNULL(PessoaIntegracaoFuncionarioAbastecimento.Cd_PessoaIntegracao,PessoaIntegracaoFuncionarioVendor.Cd_PessoaIntegracao)  As CODVENDEDOR")
        SQL.AppendLine("       ,0 As DESC_ACRE ")
        ' 'S' only when the product's PIS group has a No_CstSaida of 1, 2 or 3; any other value,
        ' including NULL, gives 'N'.
        SQL.AppendLine("       ,Case When GrupoTributacaoPIS.No_CstSaida IN(1,2,3) Then 'S'")
        SQL.AppendLine("             Else 'N'")
        SQL.AppendLine("        End As PIS")
        SQL.AppendLine("       ,PessoaIntegracao.Cd_PessoaIntegracao As CODPARCEIRO")
        SQL.AppendLine("       ,'N' As STATE")
        SQL.AppendLine("       ,CupomFiscal.No_ContadorCupomFiscal As CCF")
        ' Maps the item's Ic_Excluido 1 to 'S' and 0 to 'N'; the CASE has no ELSE, so NULL or any
        ' other value gives NULL. Cancelled items are not filtered out here, only flagged.
        SQL.AppendLine("       ,Case ItemCupomFiscal.Ic_Excluido When 1 Then 'S'")
        SQL.AppendLine("                                         When 0 Then 'N'")
        SQL.AppendLine("        End  As CANCELADO")
        ' Unlike CANCELADO, NULL is treated as 0 here through IsNull, so an item with NULL
        ' Ic_Excluido gets an empty string and any nonzero value gets 'C'.
        SQL.AppendLine("       ,Case  When IsNull(ItemCupomFiscal.Ic_Excluido,0) <> 0 Then 'C'")
        SQL.AppendLine("       	Else  ''")
        SQL.AppendLine("        End As TIPOCANC")
        SQL.AppendLine("       ,Pessoa.Nm_Pessoa As RAZAO")
        SQL.AppendLine("       ,NULL As IDPISCOFINS ")
        SQL.AppendLine("       ,NULL As MARGEM_COMISSAO")
        SQL.AppendLine("       ,NULL As QTDELIBAMBEV")
        SQL.AppendLine("       ,NULL As DESCLIBAMBEV")
        ' Strips dots, hyphens and slashes from the customer's Cd_CgcCpf, leaving the digits; a
        ' coupon with no customer gives NULL through the LEFT JOIN.
        SQL.AppendLine("       ,Replace(Replace(Replace(Pessoa.Cd_CgcCpf,'.',''),'-',''),'/','') As CNPJ_CPF")
        SQL.AppendLine("       ,NULL As NROCOMANDA")
        SQL.AppendLine("       ,NULL As ID_CUPOM")
        SQL.AppendLine("       ,NULL As ID_CUPOM_PROD")
        SQL.AppendLine("       ,Estoque.Vl_CustoMedioFinal As VRCUSTOREP")
        SQL.AppendLine("       ,'A' As IAT")
        SQL.AppendLine("       ,NULL As DESC_ACRE_MEDIO")
        SQL.AppendLine("       ,NULL As DESC_ACRE_ITEM")
        ' CHAVE follows the NROPEDIDO pattern but takes its date and time from the cash-register
        ' opening, so every coupon of one cash session on one printer shares the same CHAVE. With
        ' no matching Caixa row the concatenation becomes NULL.
        SQL.AppendLine("       ,REPLICATE('0', 2 - Len(Convert(Varchar,ItemCupomFiscal.No_Impressora))) + Convert(Varchar,ItemCupomFiscal.No_Impressora) +")
        SQL.AppendLine("        REPLACE(Convert(Varchar,Caixa.Dt_Abertura,3),'/','') +")
        SQL.AppendLine("        REPLACE(Caixa.Hr_Abertura,':','') As CHAVE")
        SQL.AppendLine("FROM   CupomFiscal")
        ' ParametroIntegracao, ECF, ItemCupomFiscal, Produto and GrupoTributacaoPIS are inner
        ' joins, so an item whose company has no integration parameters, whose printer has no ECF
        ' row, or whose product or PIS group is missing is left out of the export entirely.
        SQL.AppendLine("       INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("       LEFT JOIN  Pessoa ON Pessoa.Cd_Pessoa = CupomFiscal.Cd_Cliente")
        SQL.AppendLine("       INNER JOIN ECF ON ECF.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("               And ECF.No_Impressora = CupomFiscal.No_Impressora")
        SQL.AppendLine("       INNER JOIN ItemCupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("       		      And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        SQL.AppendLine("       			  And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        SQL.AppendLine("       			  And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        SQL.AppendLine("      LEFT JOIN Abastecimento On Abastecimento.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("                 And Abastecimento.Cd_Abastecimento = ItemCupomFiscal.Cd_Abastecimento")
        SQL.AppendLine("       INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("       		          And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        SQL.AppendLine("       INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        SQL.AppendLine("       LEFT  JOIN Caixa ON Caixa.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("       		      And Caixa.Cd_Caixa = CupomFiscal.Cd_Caixa")
        ' Matches stock on product, on Dt_Movimento equal to the item's Dt_Emissao and on the
        ' bound kardex type; since Dt_Emissao is compared as is, a time part on either side stops
        ' the match and the cost columns come back NULL.
        SQL.AppendLine("       LEFT  JOIN Estoque ON Estoque.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("       		          And Estoque.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        SQL.AppendLine("       				  And Estoque.Dt_Movimento = ItemCupomFiscal.Dt_Emissao")
        SQL.AppendLine("       				  And Estoque.Cd_TipoKardex = @CdTipoKardex")
        ' Each PessoaIntegracao join matches on Cd_Pessoa alone, so a person with more than one
        ' integration row repeats the item line once per row.
        SQL.AppendLine("       LEFT JOIN  PessoaIntegracao As PessoaIntegracaoFuncionario ON PessoaIntegracaoFuncionario.Cd_Pessoa = Caixa.Cd_Funcionario")
        SQL.AppendLine("       LEFT JOIN  PessoaIntegracao ON PessoaIntegracao.Cd_Pessoa = CupomFiscal.Cd_Cliente")
        SQL.AppendLine("       LEFT JOIN  PessoaIntegracao As PessoaIntegracaoFuncionarioVendor ON PessoaIntegracaoFuncionarioVendor.Cd_Pessoa = CupomFiscal.Cd_Vendedor")
        SQL.AppendLine("       LEFT JOIN  PessoaIntegracao As PessoaIntegracaoFuncionarioAbastecimento ON PessoaIntegracaoFuncionarioAbastecimento.Cd_Pessoa  = Abastecimento.Cd_FuncionarioAbasteceu")
        SQL.AppendLine("	   LEFT JOIN  ProdutoIntegracao ON ProdutoIntegracao.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("       	          And ProdutoIntegracao.Cd_Produto  = ItemCupomFiscal.Cd_Produto")
        ' The export always excludes coupons with Ic_Excluido or Ic_RemanescentePAF set, whatever
        ' arguments are passed.
        SQL.AppendLine("WHERE  CupomFiscal.Ic_Excluido = 0")
        SQL.AppendLine("       And CupomFiscal.Ic_RemanescentePAF = 0")

        ' PossuiWhere starts True because the fixed WHERE is already written; the optional filters
        ' must therefore be added with And, and starting it False would produce a second WHERE and
        ' invalid SQL.
        Dim PossuiWhere As Boolean = True
        If CdPessoaUsuaria <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CupomFiscal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DtEmissao <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CupomFiscal.Dt_Emissao=@DtEmissao")
        End If

        If NoCupomFiscal <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CupomFiscal.No_CupomFiscal=@NoCupomFiscal")
        End If

        If NoImpressora <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CupomFiscal.No_Impressora=@NoImpressora")
        End If


        Return SQL.ToString
    End Function


    Friend Shared Function _consultarVendaCanceladaSQL(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte, ByRef CdTipoKardex As Integer) As String
        Dim SQL As New StringBuilder

        ' The joins yield one row per item, and DISTINCT folds them back to one row per coupon,
        ' since both selected values are the same for every item of a coupon.
        SQL.AppendLine("SELECT  Distinct")
        SQL.AppendLine("        REPLICATE('0', 2 - Len(Convert(Varchar,ItemCupomFiscal.No_Impressora))) + Convert(Varchar,ItemCupomFiscal.No_Impressora) +")
        SQL.AppendLine("        REPLACE(Convert(Varchar,ItemCupomFiscal.Dt_Emissao,3),'/','') +")
        SQL.AppendLine("        REPLACE(CupomFiscal.Hr_Emissao,':','') As NROPEDIDO,")
        SQL.AppendLine("        REPLICATE('0', 2 - Len(Convert(Varchar,ItemCupomFiscal.No_Impressora))) + Convert(Varchar,ItemCupomFiscal.No_Impressora) +")
        SQL.AppendLine("        REPLACE(Convert(Varchar,Caixa.Dt_Abertura,3),'/','') +")
        SQL.AppendLine("        REPLACE(Caixa.Hr_Abertura,':','') As CHAVE")
        SQL.AppendLine("FROM   CupomFiscal")
        SQL.AppendLine("       INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("       LEFT JOIN  Pessoa ON Pessoa.Cd_Pessoa = CupomFiscal.Cd_Cliente")
        SQL.AppendLine("       INNER JOIN ECF ON ECF.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("               And ECF.No_Impressora = CupomFiscal.No_Impressora")
        SQL.AppendLine("       INNER JOIN ItemCupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("       		      And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        SQL.AppendLine("       			  And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        SQL.AppendLine("       			  And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        SQL.AppendLine("       INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("       		          And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        SQL.AppendLine("       INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        SQL.AppendLine("       LEFT  JOIN Caixa ON Caixa.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("       		      And Caixa.Cd_Caixa = CupomFiscal.Cd_Caixa")
        SQL.AppendLine("       LEFT  JOIN Estoque ON Estoque.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("       		          And Estoque.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        SQL.AppendLine("       				  And Estoque.Dt_Movimento = ItemCupomFiscal.Dt_Emissao")
        SQL.AppendLine("       				  And Estoque.Cd_TipoKardex = @CdTipoKardex")
        SQL.AppendLine("       LEFT JOIN  PessoaIntegracao As PessoaIntegracaoFuncionario ON PessoaIntegracaoFuncionario.Cd_Pessoa = Caixa.Cd_Funcionario")
        SQL.AppendLine("       LEFT JOIN  PessoaIntegracao ON PessoaIntegracao.Cd_Pessoa = CupomFiscal.Cd_Cliente")
        SQL.AppendLine("       LEFT JOIN  PessoaIntegracao As PessoaIntegracaoFuncionarioVendor ON PessoaIntegracaoFuncionarioVendor.Cd_Pessoa = CupomFiscal.Cd_Vendedor ")
        SQL.AppendLine("	   LEFT JOIN  ProdutoIntegracao ON ProdutoIntegracao.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("       	          And ProdutoIntegracao.Cd_Produto  = ItemCupomFiscal.Cd_Produto")
        ' Only coupons with Ic_Excluido = 1 are returned, the opposite of the sales export, while
        ' Ic_RemanescentePAF must still be 0.
        SQL.AppendLine("WHERE  CupomFiscal.Ic_Excluido = 1")
        SQL.AppendLine("       And CupomFiscal.Ic_RemanescentePAF = 0")
        SQL.AppendLine("       And CupomFiscal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        SQL.AppendLine("       And CupomFiscal.Dt_Emissao=@DtEmissao")
        SQL.AppendLine("       And CupomFiscal.No_CupomFiscal=@NoCupomFiscal")
        SQL.AppendLine("       And CupomFiscal.No_Impressora=@NoImpressora")

        Return SQL.ToString
    End Function

    Friend Shared Function _consultarCaixaVendaSQL(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte, ByRef CdTipoKardex As Integer) As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT  ECF.No_Impressora As NROPDV,--Numero do ECF")
        SQL.AppendLine("        CupomFiscal.Dt_Conclusao As DATA,--Data da ECF")
        SQL.AppendLine("        PessoaIntegracaoFuncionario.Cd_Operador As CODOPERADORA,")
        SQL.AppendLine("        REPLICATE('0', 2 - Len(Convert(Varchar,CupomFiscal.No_Impressora))) + Convert(Varchar,CupomFiscal.No_Impressora) +")
        SQL.AppendLine("        Replace(Convert(Varchar,CupomFiscal.Dt_Emissao,3),'/','') +")
        SQL.AppendLine("        Replace(CupomFiscal.Hr_Emissao,':','') As NROPEDIDO,	--ecf + dia + mês + ano + hora + minuto + segundo")
        SQL.AppendLine("        TipoRecebimento.Ds_CadastroECF As OPERACAO,	--Forma de recebimento envida para impressora")
        SQL.AppendLine("        'C' As DEBITO_CREDITO,	--C para Credito D para debito")
        SQL.AppendLine("        Recebimento.Vl_Recebimento As VALOR,	--Valor da forma  de recebimento")
        ' ROW_NUMBER has no PARTITION BY, so numbering runs over the whole result ordered by
        ' No_Recebimento descending, and only the single row with the highest number carries the
        ' change value; all others get 0. When the filters select one coupon, that is the coupon's
        ' last positive payment. ROW_NUMBER is applied after the WHERE, so the negative entries
        ' removed there are never numbered.
        SQL.AppendLine("        Case When ROW_NUMBER() OVER(ORDER BY Recebimento.No_Recebimento DESC) = 1 Then")
        SQL.AppendLine("                   IsNull((SELECT Sum(Troco.Vl_Recebimento) * -1")
        SQL.AppendLine("                           FROM   RecebimentoCupom As TrocoCupom")
        SQL.AppendLine("                                  INNER JOIN Recebimento As Troco ON Troco.Cd_PessoaUsuaria = TrocoCupom.Cd_PessoaUsuaria")
        SQL.AppendLine("                                             And Troco.No_Recebimento = TrocoCupom.No_Recebimento")
        SQL.AppendLine("                           WHERE TrocoCupom.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("                                 And TrocoCupom.No_Impressora = CupomFiscal.No_Impressora")
        SQL.AppendLine("                                 And TrocoCupom.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        SQL.AppendLine("                                 And TrocoCupom.Dt_Emissao = CupomFiscal.Dt_Emissao")
        ' The change total sums the coupon's Cd_TipoRecebimento 5 entries with a negative value
        ' and flips the sign. Example: entries of -3.50 and -1.50 sum to -5.00, which becomes
        ' 5.00; with no such entries the SUM is NULL and IsNull turns it into 0.
        SQL.AppendLine("                                 And Troco.Cd_TipoRecebimento = 5")
        SQL.AppendLine("                                 And Troco.Vl_Recebimento < 0),0) ")
        SQL.AppendLine("        	Else 0 ")
        SQL.AppendLine("        	End As TROCO,")
        SQL.AppendLine("        CupomFiscal.No_CupomFiscal  As COO,	")
        SQL.AppendLine("        1 As GNF,")
        SQL.AppendLine("        ParametroIntegracao.Id_Empresa  As IDEMPRESA,	--o que esta no parametro")
        SQL.AppendLine("        NULL As GT,	--opcional")
        SQL.AppendLine("        REPLICATE('0', 2 - Len(Convert(Varchar,CupomFiscal.No_Impressora))) + Convert(Varchar,CupomFiscal.No_Impressora) +")
        SQL.AppendLine("        REPLACE(Convert(Varchar,Caixa.Dt_Abertura,3),'/','') +")
        SQL.AppendLine("        REPLACE(Caixa.Hr_Abertura,':','') As CHAVE")
        SQL.AppendLine("FROM   CupomFiscal --CaixaVenda")
        SQL.AppendLine("       INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN ECF ON ECF.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("                          And ECF.No_Impressora = CupomFiscal.No_Impressora")
        SQL.AppendLine("       LEFT  JOIN Caixa ON Caixa.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("                          And Caixa.Cd_Caixa = CupomFiscal.Cd_Caixa")
        ' RecebimentoCupom links the coupon to its payment rows on the four coupon key columns,
        ' and Recebimento is then reached by No_Recebimento within the same Cd_PessoaUsuaria.
        SQL.AppendLine("       INNER JOIN RecebimentoCupom ON RecebimentoCupom.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("                          And RecebimentoCupom.No_Impressora = CupomFiscal.No_Impressora")
        SQL.AppendLine("                          And RecebimentoCupom.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        SQL.AppendLine("                          And RecebimentoCupom.Dt_Emissao = CupomFiscal.Dt_Emissao")
        SQL.AppendLine("       INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = RecebimentoCupom.Cd_PessoaUsuaria")
        SQL.AppendLine("                          And Recebimento.No_Recebimento = RecebimentoCupom.No_Recebimento")
        SQL.AppendLine("	   INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("		                         AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        ' This inner join drops every payment whose type has no TipoRecebimentoIntegracao row, so
        ' such payments never appear in the export.
        SQL.AppendLine("       INNER JOIN TipoRecebimentoIntegracao ON TipoRecebimentoIntegracao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                           AND TipoRecebimentoIntegracao.Cd_TipoRecebimento = TipoRecebimento.Cd_TipoRecebimento")
        SQL.AppendLine("       LEFT  JOIN BandeiraCartao ON BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                AND BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
        SQL.AppendLine("       LEFT JOIN  PessoaIntegracao As PessoaIntegracaoFuncionario ON PessoaIntegracaoFuncionario.Cd_Pessoa = Caixa.Cd_Funcionario")
        SQL.AppendLine("WHERE  CupomFiscal.Ic_Excluido = 0")
        SQL.AppendLine("       And CupomFiscal.Ic_RemanescentePAF = 0")

        ' PossuiWhere starts True because the fixed WHERE is already in the text; each optional
        ' key filter is therefore added with And.
        Dim PossuiWhere As Boolean = True
        If CdPessoaUsuaria <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CupomFiscal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DtEmissao <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CupomFiscal.Dt_Emissao=@DtEmissao")
        End If

        If NoCupomFiscal <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CupomFiscal.No_CupomFiscal=@NoCupomFiscal")
        End If

        If NoImpressora <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CupomFiscal.No_Impressora=@NoImpressora")
        End If
        ' Since PossuiWhere is already True here, the positive-value rule is joined with And; it
        ' removes the negative change entries from the rows while the TROCO subquery still reads
        ' them directly.
        If Not PossuiWhere Then
            SQL.AppendLine("WHERE  Recebimento.Vl_Recebimento > 0")
        Else
            SQL.AppendLine("And    Recebimento.Vl_Recebimento > 0")
        End If
        Return SQL.ToString
    End Function


    ''' <summary>
    ''' Builds the cash-movement export row for a cash withdrawal (Sangria): fixed operation
    ''' 'SANGRIA', debit side 'D', the withdrawal value and no change. Only withdrawals whose No_Coo
    ''' is NULL or 0 qualify. The function declares no return type, so it returns Object holding the
    ''' string.
    ''' </summary>
    Friend Shared Function _consultarCaixaSangriaSQL(ByRef CdPessoaUsuaria As Integer, ByRef CdSangria As Integer)
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT  Sangria.No_Impressora As NROPDV,--Numero do ECF")
        SQL.AppendLine("        Sangria.Dt_Emissao As DATA,--Data da ECF")
        SQL.AppendLine("        NULL As CODOPERADORA,")
        SQL.AppendLine("        REPLICATE('0', 2 - Len(Convert(Varchar,Sangria.No_Impressora))) + Convert(Varchar,Sangria.No_Impressora) +")
        SQL.AppendLine("        Replace(Convert(Varchar,Sangria.Dt_Emissao,3),'/','') +")
        ' Sangria has no separate time column, so the time digits come from Dt_Emissao itself
        ' through style 108 (hh:mi:ss) with colons removed; the printer and date parts follow the
        ' same pattern as the sales NROPEDIDO.
        SQL.AppendLine("        Replace(Convert(Varchar,Sangria.Dt_Emissao,108),':','') As NROPEDIDO,	--ecf + dia + mês + ano + hora + minuto + segundo")
        SQL.AppendLine("        'SANGRIA' As OPERACAO,	--Forma de recebimento envida para impressora")
        SQL.AppendLine("        'D' As DEBITO_CREDITO,	--C para Credito D para debito")
        SQL.AppendLine("        Sangria.Vl_Sangria As VALOR,	--Valor da forma  de recebimento")
        SQL.AppendLine("        0 As TROCO,")
        SQL.AppendLine("        Sangria.No_Coo As COO,")
        SQL.AppendLine("        1 As GNF,	")
        SQL.AppendLine("        ParametroIntegracao.Id_Empresa  As IDEMPRESA,	--o que esta no parametro")
        SQL.AppendLine("        NULL As GT,	--opcional")
        SQL.AppendLine("        REPLICATE('0', 2 - Len(Convert(Varchar,Sangria.No_Impressora))) + Convert(Varchar,Sangria.No_Impressora) +")
        SQL.AppendLine("        REPLACE(Convert(Varchar,Caixa.Dt_Abertura,3),'/','') +")
        SQL.AppendLine("        REPLACE(Caixa.Hr_Abertura,':','') As CHAVE")
        SQL.AppendLine("FROM    Sangria")
        ' Inner join: a withdrawal with no matching Caixa row is not exported, which also keeps
        ' CHAVE from being NULL for returned rows.
        SQL.AppendLine("        INNER JOIN Caixa ON Caixa.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
        SQL.AppendLine("                   And Caixa.Cd_Caixa = Sangria.Cd_Caixa")
        SQL.AppendLine("        INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
        ' IsNull makes a NULL No_Coo count as 0, so both NULL and zero qualify; a withdrawal that
        ' already has a nonzero No_Coo is excluded.
        SQL.AppendLine("Where   IsNull(Sangria.No_Coo,0)  = 0")

        ' PossuiWhere starts True because the fixed Where is written; an argument left at 0 adds
        ' no filter, so CdSangria 0 returns every qualifying withdrawal of the company, or of all
        ' companies when CdPessoaUsuaria is also 0.
        Dim PossuiWhere As Boolean = True
        If CdPessoaUsuaria <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ParametroIntegracao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdSangria <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Sangria.Cd_Sangria=@CdSangria")
        End If

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Builds the cash-movement export row for a cash supply (Suprimento) taken from
    ''' LogDocumentoEmitidoECF: fixed operation 'SUPRIMENTO', credit side 'C', the document value.
    ''' All four predicates are unconditional, so every parameter must be bound. Unlike the sales,
    ''' withdrawal and credit-sale queries it returns no CHAVE column. The function declares no
    ''' return type, so it returns Object holding the string.
    ''' </summary>
    Friend Shared Function _consultarCaixaSuprimentoSQL(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte)
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT  LogDocumentoEmitidoECF.No_Impressora As NROPDV,--Numero do ECF")
        SQL.AppendLine("        LogDocumentoEmitidoECF.Dt_Emissao As DATA,--Data da ECF")
        SQL.AppendLine("        NULL As CODOPERADORA,")
        SQL.AppendLine("        REPLICATE('0', 2 - Len(Convert(Varchar,LogDocumentoEmitidoECF.No_Impressora))) + Convert(Varchar,LogDocumentoEmitidoECF.No_Impressora) +")
        SQL.AppendLine("        Replace(Convert(Varchar,LogDocumentoEmitidoECF.Dt_Emissao,3),'/','') +")
        SQL.AppendLine("        Replace(Convert(Varchar,LogDocumentoEmitidoECF.Dt_Emissao,108),':','') As NROPEDIDO,	--ecf + dia + mês + ano + hora + minuto + segundo")
        SQL.AppendLine("        'SUPRIMENTO' As OPERACAO,	--Forma de recebimento envida para impressora")
        SQL.AppendLine("        'C' As DEBITO_CREDITO,	--C para Credito D para debito")
        SQL.AppendLine("        LogDocumentoEmitidoECF.Vl_Documento  As VALOR,	--Valor da forma  de recebimento")
        SQL.AppendLine("        0 As TROCO,")
        SQL.AppendLine("        LogDocumentoEmitidoECF.No_Coo As COO,")
        SQL.AppendLine("        1 As GNF,")
        SQL.AppendLine("        ParametroIntegracao.Id_Empresa  As IDEMPRESA,	--o que esta no parametro")
        SQL.AppendLine("        NULL As GT")
        SQL.AppendLine("FROM    LogDocumentoEmitidoECF")
        SQL.AppendLine("        INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = LogDocumentoEmitidoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("Where   LogDocumentoEmitidoECF.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        SQL.AppendLine("        And LogDocumentoEmitidoECF.No_Impressora =@NoImpressora")
        SQL.AppendLine("        And LogDocumentoEmitidoECF.Dt_Emissao =@DtEmissao")
        ' The coupon-number argument is matched against the log's No_COO, and only rows flagged
        ' Ic_Suprimento = 1 are returned.
        SQL.AppendLine("        And LogDocumentoEmitidoECF.No_COO =@NoCupomFiscal")
        SQL.AppendLine("        And LogDocumentoEmitidoECF.Ic_Suprimento = 1")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Builds the cash-movement export row for a coupon of sale type 12: fixed operation 'VENDAS A
    ''' PRAZO', credit side 'C', the whole Vl_Total as value and NULL change. The four key
    ''' predicates are unconditional. EmpresaUsuaria is an inner join, so a company without that row
    ''' returns nothing. The function declares no return type, so it returns Object holding the
    ''' string.
    ''' </summary>
    Friend Shared Function _consultarCaixaVendaACreditoSQL(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte)
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT  ECF.No_Impressora As NROPDV,--Numero do ECF")
        SQL.AppendLine("        CupomFiscal.Dt_Conclusao As DATA,--Data da ECF")
        SQL.AppendLine("        PessoaIntegracaoFuncionario.Cd_Operador As CODOPERADORA,")
        SQL.AppendLine("        REPLICATE('0', 2 - Len(Convert(Varchar,CupomFiscal.No_Impressora))) + Convert(Varchar,CupomFiscal.No_Impressora) +")
        SQL.AppendLine("        Replace(Convert(Varchar,CupomFiscal.Dt_Emissao,3),'/','') +")
        SQL.AppendLine("        Replace(CupomFiscal.Hr_Emissao,':','') As NROPEDIDO,	--ecf + dia + mês + ano + hora + minuto + segundo")
        SQL.AppendLine("        'VENDAS A PRAZO' As OPERACAO,	--Forma de recebimento envida para impressora")
        SQL.AppendLine("        'C' As DEBITO_CREDITO,	--C para Credito D para debito")
        SQL.AppendLine("        CupomFiscal.Vl_Total As VALOR,	--Valor da forma  de recebimento")
        SQL.AppendLine("        NULL  As TROCO,")
        SQL.AppendLine("        CupomFiscal.No_CupomFiscal  As COO,	")
        SQL.AppendLine("        1 As GNF,")
        SQL.AppendLine("        ParametroIntegracao.Id_Empresa  As IDEMPRESA,	--o que esta no parametro")
        SQL.AppendLine("        NULL As GT,	--opcional")
        SQL.AppendLine("        REPLICATE('0', 2 - Len(Convert(Varchar,CupomFiscal.No_Impressora))) + Convert(Varchar,CupomFiscal.No_Impressora) +")
        SQL.AppendLine("        REPLACE(Convert(Varchar,Caixa.Dt_Abertura,3),'/','') +")
        SQL.AppendLine("        REPLACE(Caixa.Hr_Abertura,':','') As CHAVE")
        SQL.AppendLine("FROM    CupomFiscal --CaixaVenda")
        SQL.AppendLine("        INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("        INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = ParametroIntegracao.Cd_PessoaUsuaria")
        SQL.AppendLine("        INNER JOIN ECF ON ECF.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("                   And ECF.No_Impressora = CupomFiscal.No_Impressora")
        SQL.AppendLine("        LEFT  JOIN Caixa ON Caixa.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("            		     And Caixa.Cd_Caixa = CupomFiscal.Cd_Caixa")
        SQL.AppendLine("        LEFT JOIN  PessoaIntegracao ON PessoaIntegracao.Cd_Pessoa = CupomFiscal.Cd_Cliente")
        SQL.AppendLine("        LEFT JOIN  PessoaIntegracao As FuncionarioVendedor ON FuncionarioVendedor.Cd_Pessoa = CupomFiscal.Cd_Vendedor")
        SQL.AppendLine("        LEFT JOIN  PessoaIntegracao As PessoaIntegracaoFuncionario ON PessoaIntegracaoFuncionario.Cd_Pessoa = Caixa.Cd_Funcionario")
        ' AppendLine writes the text and a line break, and Append then puts 12 at the start of the
        ' next line, before that line's indentation and And; SQL Server reads the split tokens as
        ' one expression, so the condition is Cd_TipoVenda = 12.
        SQL.AppendLine("Where   CupomFiscal.Cd_TipoVenda  = ").Append(12)
        SQL.AppendLine("        And CupomFiscal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        SQL.AppendLine("        And CupomFiscal.Dt_Emissao=@DtEmissao")
        SQL.AppendLine("        And CupomFiscal.No_CupomFiscal=@NoCupomFiscal")
        SQL.AppendLine("        And CupomFiscal.No_Impressora=@NoImpressora")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Builds the card-receivable export: one row per VendaCartao row of each card payment of the
    ''' selected coupons, with the parcel number, value, operator codes and the TEF network,
    ''' transaction number and authorization when present. PossuiWhere starts False here, so with
    ''' every argument at its default there is no WHERE and every coupon's card rows come back,
    ''' excluded coupons included.
    ''' </summary>
    Friend Shared Function _consultarCartaoSQL(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT 	CupomFiscal.No_CupomFiscal As NROCUPOM, --COO")
        SQL.AppendLine("        Recebimento.Vl_Recebimento As VALOR,	--Valor do recebimento")
        SQL.AppendLine("        VendaCartao.No_Parcela As NROPARCELA, ")
        SQL.AppendLine("        ParametroIntegracao.Id_Empresa As IDEMPRESA,")
        SQL.AppendLine("        Convert(Date,CupomFiscal.Dt_Emissao) As DTVENDA,")
        SQL.AppendLine("        Replicate('0', 2 - Len(Convert(Varchar,CupomFiscal.No_Impressora))) + Convert(Varchar,CupomFiscal.No_Impressora) +")
        SQL.AppendLine("        Replace(Convert(Varchar,CupomFiscal.Dt_Emissao,3),'/','') +")
        SQL.AppendLine("        Replace(CupomFiscal.Hr_Emissao,':','') As NROPEDIDO,--ecf + dia + mês + ano + hora + minuto + segundo")
        SQL.AppendLine("        TipoRecebimentoIntegracao.Cd_Operadora As CODOPERADORA, ")
        SQL.AppendLine("        NULL As CODCX,")
        SQL.AppendLine("        'CONTA ORIGINADA DE VENDAS' As OBS,")
        SQL.AppendLine("        NULL As IDLOTE,")
        SQL.AppendLine("        NULL As DTBAIXA,")
        SQL.AppendLine("        'N' As LIBERADO,")
        SQL.AppendLine("        NULL As CODOPBX,")
        SQL.AppendLine("        PessoaIntegracaoFuncionario.Cd_Operador As CODOPERADOR,")
        SQL.AppendLine("        CupomFiscal.No_Impressora As CODPDV,")
        SQL.AppendLine("        TipoRecebimentoIntegracao.Cd_TipoRecebimentoIntegracao As IDPGTO,")
        SQL.AppendLine("        TransacaoTEF.Nm_Rede As OPERADORA,")
        SQL.AppendLine("        NULL As NROCARTAO,")
        SQL.AppendLine("        TransacaoTEF.No_Transacao As NSU,")
        SQL.AppendLine("        NULL As NSUHOST,")
        SQL.AppendLine("        TransacaOTEF.Ds_Autorizacao As  AUTORIZACAO,")
        SQL.AppendLine("        NULL As TipoCartao,")
        SQL.AppendLine("        NULL As TipoModalidade,")
        SQL.AppendLine("        NULL As CodRede,")
        SQL.AppendLine("        NULL As CodBandeira,")
        SQL.AppendLine("        NULL As  ModalidadeOperadora,")
        SQL.AppendLine("        REPLICATE('0', 2 - Len(Convert(Varchar,CupomFiscal.No_Impressora))) + Convert(Varchar,CupomFiscal.No_Impressora) +")
        SQL.AppendLine("        REPLACE(Convert(Varchar,Caixa.Dt_Abertura,3),'/','') +")
        SQL.AppendLine("        REPLACE(Caixa.Hr_Abertura,':','') As CHAVE")
        SQL.AppendLine("FROM    CupomFiscal ---Cartao")
        SQL.AppendLine("        INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("        LEFT JOIN  Pessoa ON Pessoa.Cd_Pessoa = CupomFiscal.Cd_Cliente")
        SQL.AppendLine("        INNER JOIN ECF ON ECF.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("        		           And ECF.No_Impressora = CupomFiscal.No_Impressora")
        SQL.AppendLine("        LEFT  JOIN Caixa ON Caixa.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("        		           And Caixa.Cd_Caixa = CupomFiscal.Cd_Caixa")
        SQL.AppendLine("        LEFT JOIN  PessoaIntegracao As PessoaIntegracaoFuncionario ON PessoaIntegracaoFuncionario.Cd_Pessoa = Caixa.Cd_Funcionario ")
        SQL.AppendLine("        INNER JOIN RecebimentoCupom ON RecebimentoCupom.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("        		           And RecebimentoCupom.No_Impressora = CupomFiscal.No_Impressora")
        SQL.AppendLine("        				   And RecebimentoCupom.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        SQL.AppendLine("        				   And RecebimentoCupom.Dt_Emissao = CupomFiscal.Dt_Emissao")
        SQL.AppendLine("        INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = RecebimentoCupom.Cd_PessoaUsuaria")
        SQL.AppendLine("        		              And Recebimento.No_Recebimento = RecebimentoCupom.No_Recebimento")
        SQL.AppendLine("	   INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("		                         AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        SQL.AppendLine("       INNER JOIN TipoRecebimentoIntegracao ON TipoRecebimentoIntegracao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                           AND TipoRecebimentoIntegracao.Cd_TipoRecebimento = TipoRecebimento.Cd_TipoRecebimento")
        SQL.AppendLine("       LEFT  JOIN BandeiraCartao ON BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                AND BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
        ' BandeiraCartao is joined LEFT, but this inner join on its Cd_AdministradoraCartao can
        ' only match when a BandeiraCartao row exists, so payments whose type has no card brand
        ' are dropped as well.
        SQL.AppendLine("        INNER JOIN PessoaIntegracao As PessoaIntegracaoAdministradora ON PessoaIntegracaoAdministradora.Cd_Pessoa = BandeiraCartao.Cd_AdministradoraCartao")
        ' The inner join on VendaCartao limits the rows to payments recorded as card sales; a
        ' payment with several VendaCartao rows gives one output row each, all with the payment's
        ' full Recebimento value.
        SQL.AppendLine("        INNER JOIN VendaCartao ON VendaCartao.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                   And VendaCartao.No_Recebimento = Recebimento.No_Recebimento")
        ' LEFT join: card payments without a TEF record still appear, with NULL in OPERADORA, NSU
        ' and AUTORIZACAO.
        SQL.AppendLine("        LEFT JOIN  TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                   And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")

        ' Here no fixed WHERE precedes the filters, so PossuiWhere starts False and the first set
        ' argument writes WHERE.
        Dim PossuiWhere As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CupomFiscal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DtEmissao <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CupomFiscal.Dt_Emissao=@DtEmissao")
        End If

        If NoCupomFiscal <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CupomFiscal.No_CupomFiscal=@NoCupomFiscal")
        End If

        If NoImpressora <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CupomFiscal.No_Impressora=@NoImpressora")
        End If

        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Builds the receivable export for a coupon of sale type 12: a single duplicate, labelled 'DUP
    ''' 01/01' with NRODUP 1, for the coupon's whole Vl_Total, due on Dt_Vencimento and carrying the
    ''' company's Tx_Mora as interest rate. The four key predicates are unconditional.
    ''' </summary>
    Friend Shared Function _consultarAReceberEnviaSQL(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT  'DUP 01/01' As DUPLICATA,")
        SQL.AppendLine("       	 CupomFiscal.No_CupomFiscal As NROCUPOM,")
        SQL.AppendLine("       	 NULL As DOCNF,")
        SQL.AppendLine("       	'CONTA ORIGINADA DE VENDAS' As OBS,")
        SQL.AppendLine("       	 Convert(Date,CupomFiscal.Dt_Emissao) As DTVENDA,")
        SQL.AppendLine("       	 FuncionarioVendedor.Cd_PessoaIntegracao As CODVENDEDOR,")
        SQL.AppendLine("       	 NULL As CODCOBRADOR,")
        SQL.AppendLine("         PessoaIntegracaoFuncionario.Cd_Operador As CODOPERADOR,")
        SQL.AppendLine("       	 PessoaIntegracao.Cd_PessoaIntegracao As CODPARCEIRO,")
        SQL.AppendLine("       	'N' As QUITADA,")
        ' The correlated subquery returns a Nm_Usuario of a user linked to the cash register's
        ' employee within the same company; it gives NULL when the coupon has no Caixa row or no
        ' such user exists.
        SQL.AppendLine("       	(SELECT TOP 1 Nm_Usuario FROM Usuario WHERE Usuario.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria And Usuario.Cd_Funcionario = Caixa.Cd_Funcionario) As LOGADO,")
        SQL.AppendLine("         REPLICATE('0', 2 - Len(Convert(Varchar,CupomFiscal.No_Impressora))) + Convert(Varchar,CupomFiscal.No_Impressora) +")
        SQL.AppendLine("         Replace(Convert(Varchar,CupomFiscal.Dt_Emissao,3),'/','') +")
        SQL.AppendLine("         Replace(CupomFiscal.Hr_Emissao,':','') As NROPEDIDO,")
        SQL.AppendLine("         ParametroIntegracao.Id_Empresa As CODEMPRESA,")
        SQL.AppendLine("         'SISTEMA' As GERADO,")
        SQL.AppendLine("         CupomFiscal.Vl_Total As VALOR,")
        ' EmpresaUsuaria is an inner join, so a company without that row produces no receivable
        ' row at all.
        SQL.AppendLine("         EmpresaUsuaria.Tx_Mora As TXJUROS,")
        SQL.AppendLine("         CupomFiscal.Dt_Vencimento As DTVENC,")
        SQL.AppendLine("         'DUPLICATA' As TIPODOC,")
        SQL.AppendLine("         1 As NRODUP,")
        SQL.AppendLine("         CupomFiscal.No_Impressora As CODPDV,")
        SQL.AppendLine("         ParametroIntegracao.Cd_CondPagVendaACredito As IDPGTO,")
        SQL.AppendLine("         REPLICATE('0', 2 - Len(Convert(Varchar,CupomFiscal.No_Impressora))) + Convert(Varchar,CupomFiscal.No_Impressora) +")
        SQL.AppendLine("         REPLACE(Convert(Varchar,Caixa.Dt_Abertura,3),'/','') +")
        SQL.AppendLine("         REPLACE(Caixa.Hr_Abertura,':','') As CHAVE")
        SQL.AppendLine("FROM     CupomFiscal")
        SQL.AppendLine("         INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("         INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = ParametroIntegracao.Cd_PessoaUsuaria")
        SQL.AppendLine("         INNER JOIN ECF ON ECF.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("               		           And ECF.No_Impressora = CupomFiscal.No_Impressora")
        SQL.AppendLine("         LEFT  JOIN Caixa ON Caixa.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("               		           And Caixa.Cd_Caixa = CupomFiscal.Cd_Caixa")
        SQL.AppendLine("         LEFT JOIN  PessoaIntegracao As PessoaIntegracaoFuncionario ON PessoaIntegracaoFuncionario.Cd_Pessoa = Caixa.Cd_Funcionario")
        SQL.AppendLine("         LEFT JOIN  PessoaIntegracao ON PessoaIntegracao.Cd_Pessoa = CupomFiscal.Cd_Cliente")
        SQL.AppendLine("         LEFT JOIN  PessoaIntegracao As FuncionarioVendedor ON FuncionarioVendedor.Cd_Pessoa = CupomFiscal.Cd_Vendedor")
        ' Same split as in the credit-sale query: Append puts 12 at the head of the next line,
        ' giving Cd_TipoVenda = 12.
        SQL.AppendLine("Where    CupomFiscal.Cd_TipoVenda  = ").Append(12)
        SQL.AppendLine("         And CupomFiscal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        SQL.AppendLine("         And CupomFiscal.Dt_Emissao=@DtEmissao")
        SQL.AppendLine("         And CupomFiscal.No_CupomFiscal=@NoCupomFiscal")
        SQL.AppendLine("         And CupomFiscal.No_Impressora=@NoImpressora")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Builds the Z-reduction export from MapaResumoECF, one row per summary that has a matching
    ''' ReducaoZ, ECF and ParametroIntegracao row. PossuiWhere starts False, so each argument left
    ''' at its default widens the result, and with all three at default every summary is returned.
    ''' </summary>
    Friend Shared Function _consultarReducaoZSQL(ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As Date, ByRef NoImpressora As Byte) As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT MapaResumoECF.Dt_Movimento As DATA,")
        SQL.AppendLine("	   ReducaoZ.Dt_EmissaoReducaoZ As DATAREDUCAO,")
        SQL.AppendLine("       MapaResumoECF.No_Impressora As NROTERMINAL,")
        SQL.AppendLine("       ECF.No_Serie As NROSERIE,")
        SQL.AppendLine("       '2D' As MODELO,")
        SQL.AppendLine("       MapaResumoECF.No_CupomFiscalInicial As COOI,")
        SQL.AppendLine("       MapaResumoECF.No_CupomFiscalFinal As COOF,")
        SQL.AppendLine("       MapaResumoECF.Qt_ContReducoes As COOZ,")
        SQL.AppendLine("       MapaResumoECF.Vl_GTotalInicial As GTINICIAL,")
        SQL.AppendLine("       MapaResumoECF.Vl_GTotalFinal as GTFINAL,")
        ' VENDABRUTA is the grand-total difference and VENDALIQ also subtracts cancellations.
        ' Example: initial total 1000.00, final total 1500.00 and cancellations 20.00 give a gross
        ' of 500.00 and a net of 480.00; a NULL in any of these columns makes the result NULL.
        SQL.AppendLine("       MapaResumoECF.Vl_GTotalFinal - MapaResumoECF.Vl_GTotalInicial - MapaResumoECF.Vl_Cancelamentos As VENDALIQ,")
        SQL.AppendLine("       MapaResumoECF.Vl_GTotalFinal - MapaResumoECF.Vl_GTotalInicial As VENDABRUTA,")
        SQL.AppendLine("       MapaResumoECF.Vl_Isentas As ISENTOS,")
        SQL.AppendLine("       MapaResumoECF.Vl_NaoIncidencia As NTB,")
        SQL.AppendLine("       MapaResumoECF.Vl_SubTrib As STB,")
        SQL.AppendLine("       MapaResumoECF.Vl_Cancelamentos As CANC,")
        SQL.AppendLine("       MapaResumoECF.Vl_Descontos As DESCONTOS,")
        SQL.AppendLine("       MapaResumoECF.No_ContadorReinicioDeOperacao As CRO,")
        SQL.AppendLine("       ParametroIntegracao.Id_Empresa As IDEMPRESA,")
        SQL.AppendLine("       MapaResumoECF.Qt_ContReducoes As CRZ,")
        SQL.AppendLine("       MapaResumoECF.Vl_Acrescimos As ACRES,")
        SQL.AppendLine("       0 As OPNF,")
        SQL.AppendLine("       NULL As VERIFICADO")
        SQL.AppendLine("FROM   MapaResumoECF")
        SQL.AppendLine("       INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN ECF ON ECF.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And ECF.No_Impressora = MapaResumoECF.No_Impressora")
        ' ReducaoZ is matched on company, movement date and printer, so a summary with no matching
        ' ReducaoZ row is not exported, and more than one matching row repeats the summary.
        SQL.AppendLine("	   INNER JOIN ReducaoZ ON ReducaoZ.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And ReducaoZ.Dt_Movimento = MapaResumoECF.Dt_Movimento")
        SQL.AppendLine("				  And ReducaoZ.No_Impressora = MapaResumoECF.No_Impressora")


        Dim PossuiWhere As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("MapaResumoECF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DtMovimento <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("MapaResumoECF.Dt_Movimento=@DtMovimento")
        End If

        If NoImpressora <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("MapaResumoECF.No_Impressora=@NoImpressora")
        End If
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Turns the twenty rate slots of one MapaResumoECF row into rows: one branch per slot Tn, each
    ''' kept only when Tp_Tn is 0 and Al_Tn is above 0, labelled 'Tn', with ISS fixed at 0. The
    ''' three predicates are written in every branch, so all three parameters must be bound. Each
    ''' branch carries a different ALIQUOTA literal, so UNION can only merge rows repeated within
    ''' one branch, never rows of two slots sharing a rate.
    ''' </summary>
    Friend Shared Function _consultarReducaoZAliqSQL(ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As Date, ByRef NoImpressora As Byte) As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT MapaResumoECF.Al_T01 As ICMS,")
        SQL.AppendLine("	   MapaResumoECF.Vl_T01 As VALOR,")
        ' The tax is the slot's total times its rate over 100, rounded to two places. Example:
        ' Vl_T01 of 250.00 at 18.00 gives 45.00.
        SQL.AppendLine("	   Round(MapaResumoECF.Vl_T01 * MapaResumoECF.Al_T01 / 100,2) As IMPOSTO,")
        SQL.AppendLine("	   0 As ISS,")
        SQL.AppendLine("	   'T01' As ALIQUOTA")
        SQL.AppendLine("FROM   MapaResumoECF")
        SQL.AppendLine("       INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN ECF ON ECF.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And ECF.No_Impressora = MapaResumoECF.No_Impressora")
        SQL.AppendLine("WHERE  MapaResumoECF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("      And MapaResumoECF.Dt_Movimento = @DtMovimento")
        SQL.AppendLine("	   And MapaResumoECF.No_Impressora = @NoImpressora")
        ' A slot is exported only when its type flag is 0 and its rate is positive, so slots with
        ' rate 0 or NULL produce no row.
        SQL.AppendLine("	   And MapaResumoECF.Tp_T01 = 0")
        SQL.AppendLine("	   And MapaResumoECF.Al_T01 > 0")
        SQL.AppendLine("")
        ' UNION without ALL also removes duplicate rows, which collapses any repeat caused by more
        ' than one ParametroIntegracao or ECF row matching.
        SQL.AppendLine("UNION ")
        SQL.AppendLine("")
        SQL.AppendLine("SELECT MapaResumoECF.Al_T02 As ICMS,")
        SQL.AppendLine("	   MapaResumoECF.Vl_T02 As VALOR,")
        SQL.AppendLine("	   Round(MapaResumoECF.Vl_T02 * MapaResumoECF.Al_T02 / 100,2) As IMPOSTO,")
        SQL.AppendLine("	   0 As ISS,")
        SQL.AppendLine("	   'T02' As ALIQUOTA")
        SQL.AppendLine("FROM   MapaResumoECF")
        SQL.AppendLine("       INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN ECF ON ECF.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And ECF.No_Impressora = MapaResumoECF.No_Impressora")
        SQL.AppendLine("WHERE  MapaResumoECF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And MapaResumoECF.Dt_Movimento = @DtMovimento")
        SQL.AppendLine("	   And MapaResumoECF.No_Impressora = @NoImpressora")
        SQL.AppendLine("	   And MapaResumoECF.Tp_T02 = 0")
        SQL.AppendLine("	   And MapaResumoECF.Al_T02 > 0")
        SQL.AppendLine("")
        SQL.AppendLine("UNION ")
        SQL.AppendLine("")
        SQL.AppendLine("SELECT MapaResumoECF.Al_T03 As ICMS,")
        SQL.AppendLine("	   MapaResumoECF.Vl_T03 As VALOR,")
        SQL.AppendLine("	   Round(MapaResumoECF.Vl_T03 * MapaResumoECF.Al_T03 / 100,2) As IMPOSTO,")
        SQL.AppendLine("	   0 As ISS,")
        SQL.AppendLine("	   'T03' As ALIQUOTA")
        SQL.AppendLine("FROM   MapaResumoECF")
        SQL.AppendLine("       INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN ECF ON ECF.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And ECF.No_Impressora = MapaResumoECF.No_Impressora")
        SQL.AppendLine("WHERE  MapaResumoECF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And MapaResumoECF.Dt_Movimento = @DtMovimento")
        SQL.AppendLine("	   And MapaResumoECF.No_Impressora = @NoImpressora")
        SQL.AppendLine("	   And MapaResumoECF.Tp_T03 = 0")
        SQL.AppendLine("	   And MapaResumoECF.Al_T03 > 0")
        SQL.AppendLine("")
        SQL.AppendLine("UNION ")
        SQL.AppendLine("")
        SQL.AppendLine("SELECT MapaResumoECF.Al_T04 As ICMS,")
        SQL.AppendLine("	   MapaResumoECF.Vl_T04 As VALOR,")
        SQL.AppendLine("	   Round(MapaResumoECF.Vl_T04 * MapaResumoECF.Al_T04 / 100,2) As IMPOSTO,")
        SQL.AppendLine("	   0 As ISS,")
        SQL.AppendLine("	   'T04' As ALIQUOTA")
        SQL.AppendLine("FROM   MapaResumoECF")
        SQL.AppendLine("       INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN ECF ON ECF.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And ECF.No_Impressora = MapaResumoECF.No_Impressora")
        SQL.AppendLine("WHERE  MapaResumoECF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And MapaResumoECF.Dt_Movimento = @DtMovimento")
        SQL.AppendLine("	   And MapaResumoECF.No_Impressora = @NoImpressora")
        SQL.AppendLine("	   And MapaResumoECF.Tp_T04 = 0")
        SQL.AppendLine("	   And MapaResumoECF.Al_T04 > 0")
        SQL.AppendLine("")
        SQL.AppendLine("UNION ")
        SQL.AppendLine("")
        SQL.AppendLine("SELECT MapaResumoECF.Al_T05 As ICMS,")
        SQL.AppendLine("	   MapaResumoECF.Vl_T05 As VALOR,")
        SQL.AppendLine("	   Round(MapaResumoECF.Vl_T05 * MapaResumoECF.Al_T05 / 100,2) As IMPOSTO,")
        SQL.AppendLine("	   0 As ISS,")
        SQL.AppendLine("	   'T05' As ALIQUOTA")
        SQL.AppendLine("FROM   MapaResumoECF")
        SQL.AppendLine("       INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN ECF ON ECF.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And ECF.No_Impressora = MapaResumoECF.No_Impressora")
        SQL.AppendLine("WHERE  MapaResumoECF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And MapaResumoECF.Dt_Movimento = @DtMovimento")
        SQL.AppendLine("	   And MapaResumoECF.No_Impressora = @NoImpressora")
        SQL.AppendLine("	   And MapaResumoECF.Tp_T05 = 0")
        SQL.AppendLine("	   And MapaResumoECF.Al_T05 > 0")
        SQL.AppendLine("")
        SQL.AppendLine("UNION ")
        SQL.AppendLine("")
        SQL.AppendLine("SELECT MapaResumoECF.Al_T06 As ICMS,")
        SQL.AppendLine("	   MapaResumoECF.Vl_T06 As VALOR,")
        SQL.AppendLine("	   Round(MapaResumoECF.Vl_T06 * MapaResumoECF.Al_T06 / 100,2) As IMPOSTO,")
        SQL.AppendLine("	   0 As ISS,")
        SQL.AppendLine("	   'T06' As ALIQUOTA")
        SQL.AppendLine("FROM   MapaResumoECF")
        SQL.AppendLine("       INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN ECF ON ECF.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And ECF.No_Impressora = MapaResumoECF.No_Impressora")
        SQL.AppendLine("WHERE  MapaResumoECF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And MapaResumoECF.Dt_Movimento = @DtMovimento")
        SQL.AppendLine("	   And MapaResumoECF.No_Impressora = @NoImpressora")
        SQL.AppendLine("	   And MapaResumoECF.Tp_T06 = 0")
        SQL.AppendLine("	   And MapaResumoECF.Al_T06 > 0")
        SQL.AppendLine("")
        SQL.AppendLine("UNION ")
        SQL.AppendLine("")
        SQL.AppendLine("SELECT MapaResumoECF.Al_T07 As ICMS,")
        SQL.AppendLine("	   MapaResumoECF.Vl_T07 As VALOR,")
        SQL.AppendLine("	   Round(MapaResumoECF.Vl_T07 * MapaResumoECF.Al_T07 / 100,2) As IMPOSTO,")
        SQL.AppendLine("	   0 As ISS,")
        SQL.AppendLine("	   'T07' As ALIQUOTA")
        SQL.AppendLine("FROM   MapaResumoECF")
        SQL.AppendLine("       INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN ECF ON ECF.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And ECF.No_Impressora = MapaResumoECF.No_Impressora")
        SQL.AppendLine("WHERE  MapaResumoECF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And MapaResumoECF.Dt_Movimento = @DtMovimento")
        SQL.AppendLine("	   And MapaResumoECF.No_Impressora = @NoImpressora")
        SQL.AppendLine("	   And MapaResumoECF.Tp_T07 = 0")
        SQL.AppendLine("	   And MapaResumoECF.Al_T07 > 0")
        SQL.AppendLine("")
        SQL.AppendLine("UNION ")
        SQL.AppendLine("")
        SQL.AppendLine("SELECT MapaResumoECF.Al_T08 As ICMS,")
        SQL.AppendLine("	   MapaResumoECF.Vl_T08 As VALOR,")
        SQL.AppendLine("	   Round(MapaResumoECF.Vl_T08 * MapaResumoECF.Al_T08 / 100,2) As IMPOSTO,")
        SQL.AppendLine("	   0 As ISS,")
        SQL.AppendLine("	   'T08' As ALIQUOTA")
        SQL.AppendLine("FROM   MapaResumoECF")
        SQL.AppendLine("       INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN ECF ON ECF.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And ECF.No_Impressora = MapaResumoECF.No_Impressora")
        SQL.AppendLine("WHERE  MapaResumoECF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And MapaResumoECF.Dt_Movimento = @DtMovimento")
        SQL.AppendLine("	   And MapaResumoECF.No_Impressora = @NoImpressora")
        SQL.AppendLine("	   And MapaResumoECF.Tp_T08 = 0")
        SQL.AppendLine("	   And MapaResumoECF.Al_T08 > 0")
        SQL.AppendLine("")
        SQL.AppendLine("UNION ")
        SQL.AppendLine("")
        SQL.AppendLine("SELECT MapaResumoECF.Al_T09 As ICMS,")
        SQL.AppendLine("	   MapaResumoECF.Vl_T09 As VALOR,")
        SQL.AppendLine("	   Round(MapaResumoECF.Vl_T09 * MapaResumoECF.Al_T09 / 100,2) As IMPOSTO,")
        SQL.AppendLine("	   0 As ISS,")
        SQL.AppendLine("	   'T09' As ALIQUOTA")
        SQL.AppendLine("FROM   MapaResumoECF")
        SQL.AppendLine("       INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN ECF ON ECF.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And ECF.No_Impressora = MapaResumoECF.No_Impressora")
        SQL.AppendLine("WHERE  MapaResumoECF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And MapaResumoECF.Dt_Movimento = @DtMovimento")
        SQL.AppendLine("	   And MapaResumoECF.No_Impressora = @NoImpressora")
        SQL.AppendLine("	   And MapaResumoECF.Tp_T09 = 0")
        SQL.AppendLine("	   And MapaResumoECF.Al_T09 > 0")
        SQL.AppendLine("")
        SQL.AppendLine("UNION ")
        SQL.AppendLine("")
        SQL.AppendLine("SELECT MapaResumoECF.Al_T10 As ICMS,")
        SQL.AppendLine("	   MapaResumoECF.Vl_T10 As VALOR,")
        SQL.AppendLine("	   Round(MapaResumoECF.Vl_T10 * MapaResumoECF.Al_T10 / 100,2) As IMPOSTO,")
        SQL.AppendLine("	   0 As ISS,")
        SQL.AppendLine("	   'T10' As ALIQUOTA")
        SQL.AppendLine("FROM   MapaResumoECF")
        SQL.AppendLine("       INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN ECF ON ECF.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And ECF.No_Impressora = MapaResumoECF.No_Impressora")
        SQL.AppendLine("WHERE  MapaResumoECF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And MapaResumoECF.Dt_Movimento = @DtMovimento")
        SQL.AppendLine("	   And MapaResumoECF.No_Impressora = @NoImpressora")
        SQL.AppendLine("	   And MapaResumoECF.Tp_T10 = 0")
        SQL.AppendLine("	   And MapaResumoECF.Al_T10 > 0")
        SQL.AppendLine("")
        SQL.AppendLine("UNION ")
        SQL.AppendLine("")
        SQL.AppendLine("SELECT MapaResumoECF.Al_T11 As ICMS,")
        SQL.AppendLine("	   MapaResumoECF.Vl_T11 As VALOR,")
        SQL.AppendLine("	   Round(MapaResumoECF.Vl_T11 * MapaResumoECF.Al_T11 / 100,2) As IMPOSTO,")
        SQL.AppendLine("	   0 As ISS,")
        SQL.AppendLine("	   'T11' As ALIQUOTA")
        SQL.AppendLine("FROM   MapaResumoECF")
        SQL.AppendLine("       INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN ECF ON ECF.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And ECF.No_Impressora = MapaResumoECF.No_Impressora")
        SQL.AppendLine("WHERE  MapaResumoECF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And MapaResumoECF.Dt_Movimento = @DtMovimento")
        SQL.AppendLine("	   And MapaResumoECF.No_Impressora = @NoImpressora")
        SQL.AppendLine("	   And MapaResumoECF.Tp_T11 = 0")
        SQL.AppendLine("	   And MapaResumoECF.Al_T11 > 0")
        SQL.AppendLine("")
        SQL.AppendLine("UNION ")
        SQL.AppendLine("")
        SQL.AppendLine("SELECT MapaResumoECF.Al_T12 As ICMS,")
        SQL.AppendLine("	   MapaResumoECF.Vl_T12 As VALOR,")
        SQL.AppendLine("	   Round(MapaResumoECF.Vl_T12 * MapaResumoECF.Al_T12 / 100,2) As IMPOSTO,")
        SQL.AppendLine("	   0 As ISS,")
        SQL.AppendLine("	   'T12' As ALIQUOTA")
        SQL.AppendLine("FROM   MapaResumoECF")
        SQL.AppendLine("       INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN ECF ON ECF.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And ECF.No_Impressora = MapaResumoECF.No_Impressora")
        SQL.AppendLine("WHERE  MapaResumoECF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And MapaResumoECF.Dt_Movimento = @DtMovimento")
        SQL.AppendLine("	   And MapaResumoECF.No_Impressora = @NoImpressora")
        SQL.AppendLine("	   And MapaResumoECF.Tp_T12 = 0")
        SQL.AppendLine("	   And MapaResumoECF.Al_T12 > 0")
        SQL.AppendLine("")
        SQL.AppendLine("UNION ")
        SQL.AppendLine("")
        SQL.AppendLine("SELECT MapaResumoECF.Al_T13 As ICMS,")
        SQL.AppendLine("	   MapaResumoECF.Vl_T13 As VALOR,")
        SQL.AppendLine("	   Round(MapaResumoECF.Vl_T13 * MapaResumoECF.Al_T13 / 100,2) As IMPOSTO,")
        SQL.AppendLine("	   0 As ISS,")
        SQL.AppendLine("	   'T13' As ALIQUOTA")
        SQL.AppendLine("FROM   MapaResumoECF")
        SQL.AppendLine("       INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN ECF ON ECF.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And ECF.No_Impressora = MapaResumoECF.No_Impressora")
        SQL.AppendLine("WHERE  MapaResumoECF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And MapaResumoECF.Dt_Movimento = @DtMovimento")
        SQL.AppendLine("	   And MapaResumoECF.No_Impressora = @NoImpressora")
        SQL.AppendLine("	   And MapaResumoECF.Tp_T13 = 0")
        SQL.AppendLine("	   And MapaResumoECF.Al_T13 > 0")
        SQL.AppendLine("")
        SQL.AppendLine("UNION ")
        SQL.AppendLine("")
        SQL.AppendLine("SELECT MapaResumoECF.Al_T14 As ICMS,")
        SQL.AppendLine("	   MapaResumoECF.Vl_T14 As VALOR,")
        SQL.AppendLine("	   Round(MapaResumoECF.Vl_T14 * MapaResumoECF.Al_T14 / 100,2) As IMPOSTO,")
        SQL.AppendLine("	   0 As ISS,")
        SQL.AppendLine("	   'T14' As ALIQUOTA")
        SQL.AppendLine("FROM   MapaResumoECF")
        SQL.AppendLine("       INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN ECF ON ECF.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And ECF.No_Impressora = MapaResumoECF.No_Impressora")
        SQL.AppendLine("WHERE  MapaResumoECF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And MapaResumoECF.Dt_Movimento = @DtMovimento")
        SQL.AppendLine("	   And MapaResumoECF.No_Impressora = @NoImpressora")
        SQL.AppendLine("	   And MapaResumoECF.Tp_T14 = 0")
        SQL.AppendLine("	   And MapaResumoECF.Al_T14 > 0")
        SQL.AppendLine("")
        SQL.AppendLine("UNION ")
        SQL.AppendLine("")
        SQL.AppendLine("SELECT MapaResumoECF.Al_T15 As ICMS,")
        SQL.AppendLine("	   MapaResumoECF.Vl_T15 As VALOR,")
        SQL.AppendLine("	   Round(MapaResumoECF.Vl_T15 * MapaResumoECF.Al_T15 / 100,2) As IMPOSTO,")
        SQL.AppendLine("	   0 As ISS,")
        SQL.AppendLine("	   'T15' As ALIQUOTA")
        SQL.AppendLine("FROM   MapaResumoECF")
        SQL.AppendLine("       INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN ECF ON ECF.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And ECF.No_Impressora = MapaResumoECF.No_Impressora")
        SQL.AppendLine("WHERE  MapaResumoECF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And MapaResumoECF.Dt_Movimento = @DtMovimento")
        SQL.AppendLine("	   And MapaResumoECF.No_Impressora = @NoImpressora")
        SQL.AppendLine("	   And MapaResumoECF.Tp_T15 = 0")
        SQL.AppendLine("	   And MapaResumoECF.Al_T15 > 0")
        SQL.AppendLine("")
        SQL.AppendLine("UNION ")
        SQL.AppendLine("")
        SQL.AppendLine("SELECT MapaResumoECF.Al_T16 As ICMS,")
        SQL.AppendLine("	   MapaResumoECF.Vl_T16 As VALOR,")
        SQL.AppendLine("	   Round(MapaResumoECF.Vl_T16 * MapaResumoECF.Al_T16 / 100,2) As IMPOSTO,")
        SQL.AppendLine("	   0 As ISS,")
        SQL.AppendLine("	   'T16' As ALIQUOTA")
        SQL.AppendLine("FROM   MapaResumoECF")
        SQL.AppendLine("       INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN ECF ON ECF.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And ECF.No_Impressora = MapaResumoECF.No_Impressora")
        SQL.AppendLine("WHERE  MapaResumoECF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And MapaResumoECF.Dt_Movimento = @DtMovimento")
        SQL.AppendLine("	   And MapaResumoECF.No_Impressora = @NoImpressora")
        SQL.AppendLine("	   And MapaResumoECF.Tp_T16 = 0")
        SQL.AppendLine("	   And MapaResumoECF.Al_T16 > 0")
        ' From this slot on the branches are separated without a blank line; the line break before
        ' UNION is enough for SQL Server.
        SQL.AppendLine("UNION ")
        SQL.AppendLine("")
        SQL.AppendLine("SELECT MapaResumoECF.Al_T17 As ICMS,")
        SQL.AppendLine("	   MapaResumoECF.Vl_T17 As VALOR,")
        SQL.AppendLine("	   Round(MapaResumoECF.Vl_T17 * MapaResumoECF.Al_T17 / 100,2) As IMPOSTO,")
        SQL.AppendLine("	   0 As ISS,")
        SQL.AppendLine("	   'T17' As ALIQUOTA")
        SQL.AppendLine("FROM   MapaResumoECF")
        SQL.AppendLine("       INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN ECF ON ECF.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And ECF.No_Impressora = MapaResumoECF.No_Impressora")
        SQL.AppendLine("WHERE  MapaResumoECF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And MapaResumoECF.Dt_Movimento = @DtMovimento")
        SQL.AppendLine("	   And MapaResumoECF.No_Impressora = @NoImpressora")
        SQL.AppendLine("	   And MapaResumoECF.Tp_T17 = 0")
        SQL.AppendLine("	   And MapaResumoECF.Al_T17 > 0")
        SQL.AppendLine("UNION ")
        SQL.AppendLine("")
        SQL.AppendLine("SELECT MapaResumoECF.Al_T18 As ICMS,")
        SQL.AppendLine("	   MapaResumoECF.Vl_T18 As VALOR,")
        SQL.AppendLine("	   Round(MapaResumoECF.Vl_T18 * MapaResumoECF.Al_T18 / 100,2) As IMPOSTO,")
        SQL.AppendLine("	   0 As ISS,")
        SQL.AppendLine("	   'T18' As ALIQUOTA")
        SQL.AppendLine("FROM   MapaResumoECF")
        SQL.AppendLine("       INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN ECF ON ECF.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And ECF.No_Impressora = MapaResumoECF.No_Impressora")
        SQL.AppendLine("WHERE  MapaResumoECF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And MapaResumoECF.Dt_Movimento = @DtMovimento")
        SQL.AppendLine("	   And MapaResumoECF.No_Impressora = @NoImpressora")
        SQL.AppendLine("	   And MapaResumoECF.Tp_T18 = 0")
        SQL.AppendLine("	   And MapaResumoECF.Al_T18 > 0")
        SQL.AppendLine("UNION ")
        SQL.AppendLine("")
        SQL.AppendLine("SELECT MapaResumoECF.Al_T19 As ICMS,")
        SQL.AppendLine("	   MapaResumoECF.Vl_T19 As VALOR,")
        SQL.AppendLine("	   Round(MapaResumoECF.Vl_T19 * MapaResumoECF.Al_T19 / 100,2) As IMPOSTO,")
        SQL.AppendLine("	   0 As ISS,")
        SQL.AppendLine("	   'T19' As ALIQUOTA")
        SQL.AppendLine("FROM   MapaResumoECF")
        SQL.AppendLine("       INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN ECF ON ECF.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And ECF.No_Impressora = MapaResumoECF.No_Impressora")
        SQL.AppendLine("WHERE  MapaResumoECF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And MapaResumoECF.Dt_Movimento = @DtMovimento")
        SQL.AppendLine("	   And MapaResumoECF.No_Impressora = @NoImpressora")
        SQL.AppendLine("	   And MapaResumoECF.Tp_T19 = 0")
        SQL.AppendLine("	   And MapaResumoECF.Al_T19 > 0")
        SQL.AppendLine("UNION ")
        SQL.AppendLine("")
        ' Last slot; adding slots beyond T20 would require another branch like this one and
        ' matching columns in MapaResumoECF.
        SQL.AppendLine("SELECT MapaResumoECF.Al_T20 As ICMS,")
        SQL.AppendLine("	   MapaResumoECF.Vl_T20 As VALOR,")
        SQL.AppendLine("	   Round(MapaResumoECF.Vl_T20 * MapaResumoECF.Al_T20 / 100,2) As IMPOSTO,")
        SQL.AppendLine("	   0 As ISS,")
        SQL.AppendLine("	   'T20' As ALIQUOTA")
        SQL.AppendLine("FROM   MapaResumoECF")
        SQL.AppendLine("       INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN ECF ON ECF.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And ECF.No_Impressora = MapaResumoECF.No_Impressora")
        SQL.AppendLine("WHERE  MapaResumoECF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And MapaResumoECF.Dt_Movimento = @DtMovimento")
        SQL.AppendLine("	   And MapaResumoECF.No_Impressora = @NoImpressora")
        SQL.AppendLine("	   And MapaResumoECF.Tp_T20 = 0")
        SQL.AppendLine("	   And MapaResumoECF.Al_T20 > 0")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Builds the payment totals of one Z reduction: sums the positive payments of the non-excluded
    ''' coupons that belong to the same printer, movement date and reduction counter as the
    ''' MapaResumoECF row, grouped by the payment type's Ds_CadastroECF. The three predicates are
    ''' unconditional, so all three parameters must be bound.
    ''' </summary>
    Friend Shared Function _consultarReducaoZPgtosSQL(ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As Date, ByRef NoImpressora As Byte) As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT   TipoRecebimento.Ds_CadastroECF As DESCRICAO,")
        SQL.AppendLine("	     Sum(Recebimento.Vl_Recebimento) As VALOR")
        SQL.AppendLine("FROM     MapaResumoECF")
        SQL.AppendLine("         INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        ' Coupons are tied to the summary through Dt_Movimento and Qt_ContReducoes, not through
        ' the issue date, so a coupon counts toward the reduction whose counter it carries.
        SQL.AppendLine("         INNER JOIN CupomFiscal ON CupomFiscal.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        SQL.AppendLine("	                And CupomFiscal.No_Impressora = MapaResumoECF.No_Impressora")
        SQL.AppendLine("		  		  And CupomFiscal.Dt_Movimento = MapaResumoECF.Dt_Movimento")
        SQL.AppendLine("		  		  And CupomFiscal.Qt_ContReducoes = MapaResumoECF.Qt_ContReducoes")
        SQL.AppendLine("	     INNER JOIN RecebimentoCupom ON RecebimentoCupom.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("	                And RecebimentoCupom.No_Impressora = CupomFiscal.No_Impressora")
        SQL.AppendLine("		  		  And RecebimentoCupom.Dt_Emissao = CupomFiscal.Dt_Emissao")
        SQL.AppendLine("		  		  And RecebimentoCupom.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        SQL.AppendLine("         INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = RecebimentoCupom.Cd_PessoaUsuaria")
        SQL.AppendLine("	                And Recebimento.No_Recebimento = RecebimentoCupom.No_Recebimento")
        SQL.AppendLine("	     INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("	                               AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        SQL.AppendLine("WHERE    MapaResumoECF.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        SQL.AppendLine("         And MapaResumoECF.Dt_Movimento =@DtMovimento")
        SQL.AppendLine("	     And MapaResumoECF.No_Impressora = @NoImpressora")
        SQL.AppendLine("	     And CupomFiscal.Ic_Excluido = 0")
        ' Only positive payment values are summed, so negative change entries do not reduce a
        ' payment type's total.
        SQL.AppendLine("         And Recebimento.Vl_Recebimento > 0")
        ' The summary's printer and date are fixed by the WHERE, so groups differ by payment
        ' description and by Qt_ContReducoes; two summaries for the same printer and day with
        ' different counters give separate rows per description.
        SQL.AppendLine("GROUP BY MapaResumoECF.No_Impressora,")
        SQL.AppendLine("         MapaResumoECF.Dt_Movimento,")
        SQL.AppendLine("	     MapaResumoECF.Qt_ContReducoes,")
        SQL.AppendLine("	     TipoRecebimento.Ds_CadastroECF")
        ' Sorts by the first and second output columns, that is by DESCRICAO and then VALOR.
        SQL.AppendLine("ORDER BY 1,2")

        Return SQL.ToString
    End Function
    Friend Shared Function _consultarRemesaSQL(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte, ByRef CdTipoKardex As Integer, Nmtabela As String, NmCampoChave As String) As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT")
        ' ID is the kardex code as text with the character '1' appended, not added. Example:
        ' Cd_Kardex 5120 gives '51201'; a NULL Cd_Kardex gives NULL.
        SQL.AppendLine("        Convert(Varchar,ItemCupomFiscal.Cd_Kardex) + '1' As ID,	--Qualquer identificador único")
        ' The table name and key-column name are read from bound parameters, so they reach the
        ' result as data values and the caller must bind @Nmtabela and @NmCampoChave.
        SQL.AppendLine("        @Nmtabela As TABELA,	--Nome da tabela em questão")
        SQL.AppendLine("        @NmCampoChave As CAMPOCHAVE,	--Nome do campo da chave da tabela venda =  CodVendas")
        SQL.AppendLine("        ItemCupomFiscal.Cd_Kardex As CHAVE,	--O valor que esta no campo CodVendas")
        ' GetDATE() is evaluated by the database server, so Data carries the server's clock, not
        ' the client's.
        SQL.AppendLine("        GetDATE() As Data,	--A data e hora que gerou a remesa")
        SQL.AppendLine("        Null As CODLOTE	")
        SQL.AppendLine("FROM    CupomFiscal --Remesa")
        ' The inner joins on ParametroIntegracao, ECF, ItemCupomFiscal, Produto and
        ' GrupoTributacaoPIS match those of the sales export, so an item without those rows gets
        ' no shipment row either.
        SQL.AppendLine("        INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("        LEFT JOIN  Pessoa ON Pessoa.Cd_Pessoa = CupomFiscal.Cd_Cliente")
        SQL.AppendLine("        INNER JOIN ECF ON ECF.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("                   And ECF.No_Impressora = CupomFiscal.No_Impressora")
        SQL.AppendLine("        INNER JOIN ItemCupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("                   And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        SQL.AppendLine("                   And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        SQL.AppendLine("                   And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        SQL.AppendLine("        INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("                   And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        SQL.AppendLine("        INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        SQL.AppendLine("        LEFT  JOIN Caixa ON Caixa.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("                   And Caixa.Cd_Caixa = CupomFiscal.Cd_Caixa")
        SQL.AppendLine("        LEFT JOIN  Estoque ON Estoque.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("                   And Estoque.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        SQL.AppendLine("                   And Estoque.Dt_Movimento = ItemCupomFiscal.Dt_Emissao")
        SQL.AppendLine("                   And Estoque.Cd_TipoKardex = @CdTipoKardex")
        SQL.AppendLine("        LEFT JOIN  PessoaIntegracao ON PessoaIntegracao.Cd_Pessoa = CupomFiscal.Cd_Cliente")
        SQL.AppendLine("        LEFT JOIN  PessoaIntegracao As Funcionario ON Funcionario.Cd_Pessoa = CupomFiscal.Cd_Vendedor ")
        SQL.AppendLine("        LEFT JOIN  ProdutoIntegracao ON ProdutoIntegracao.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("                   And ProdutoIntegracao.Cd_Produto  = ItemCupomFiscal.Cd_Produto")

        ' PossuiWhere starts False; with every argument at its default the query has no WHERE and
        ' returns a row for every coupon item.
        Dim PossuiWhere As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CupomFiscal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DtEmissao <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CupomFiscal.Dt_Emissao=@DtEmissao")
        End If

        If NoCupomFiscal <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CupomFiscal.No_CupomFiscal=@NoCupomFiscal")
        End If

        If NoImpressora <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CupomFiscal.No_Impressora=@NoImpressora")
        End If

        Return SQL.ToString
    End Function


    ''' <summary>
    ''' Returns only CupomFiscal's own columns, with no joins and no checksum, filtered by whichever
    ''' key arguments differ from their defaults; any row returned shows that a matching coupon
    ''' exists.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       CupomFiscal.Cd_PessoaUsuaria,")
        SQL.AppendLine("       CupomFiscal.Cd_Caixa,")
        SQL.AppendLine("       CupomFiscal.Cd_CartaoFidelidade,")
        SQL.AppendLine("       CupomFiscal.Cd_Cfop,")
        SQL.AppendLine("       CupomFiscal.Cd_Cliente,")
        SQL.AppendLine("       CupomFiscal.Cd_ContaAReceber,")
        SQL.AppendLine("       CupomFiscal.Cd_FuncionarioEfeFechamento,")
        SQL.AppendLine("       CupomFiscal.Cd_SequenciaNotaCupom,")
        SQL.AppendLine("       CupomFiscal.Cd_SequenciaNotaServico,")
        SQL.AppendLine("       CupomFiscal.Cd_TipoNF,")
        SQL.AppendLine("       CupomFiscal.Cd_TipoVenda,")
        SQL.AppendLine("       CupomFiscal.Cd_Veiculo,")
        SQL.AppendLine("       CupomFiscal.Cd_Vendedor,")
        SQL.AppendLine("       CupomFiscal.Ds_Frota,")
        SQL.AppendLine("       CupomFiscal.Dt_Conclusao,")
        SQL.AppendLine("       CupomFiscal.Dt_EfeFechamento,")
        SQL.AppendLine("       CupomFiscal.Dt_Emissao,")
        SQL.AppendLine("       CupomFiscal.Dt_Fechamento,")
        SQL.AppendLine("       CupomFiscal.Dt_Movimento,")
        SQL.AppendLine("       CupomFiscal.Dt_Vencimento,")
        SQL.AppendLine("       CupomFiscal.FL_Fechada,")
        SQL.AppendLine("       CupomFiscal.Fl_IssRetido,")
        SQL.AppendLine("       CupomFiscal.Hr_Emissao,")
        SQL.AppendLine("       CupomFiscal.Ic_BaixaAutomatica,")
        SQL.AppendLine("       CupomFiscal.Ic_CancelamentoAntesConcluir,")
        SQL.AppendLine("       CupomFiscal.Ic_CupomConcluido,")
        SQL.AppendLine("       CupomFiscal.Ic_Excluido,")
        SQL.AppendLine("       CupomFiscal.Ic_RemanescentePAF,")
        SQL.AppendLine("       CupomFiscal.Ic_Sincronizado,")
        SQL.AppendLine("       CupomFiscal.Id_CampoExtraCF,")
        SQL.AppendLine("       CupomFiscal.Id_Empenho,")
        SQL.AppendLine("       CupomFiscal.Nm_IdCliente,")
        SQL.AppendLine("       CupomFiscal.No_ChecksumPAF,")
        SQL.AppendLine("       CupomFiscal.No_ContadorCupomFiscal,")
        SQL.AppendLine("       CupomFiscal.No_CupomFiscal,")
        SQL.AppendLine("       CupomFiscal.No_Impressora,")
        SQL.AppendLine("       CupomFiscal.No_Km,")
        SQL.AppendLine("       CupomFiscal.No_NF,")
        SQL.AppendLine("       CupomFiscal.No_Requisicao,")
        SQL.AppendLine("       CupomFiscal.Qt_ContReducoes,")
        SQL.AppendLine("       CupomFiscal.Tp_ImpNf,")
        SQL.AppendLine("       CupomFiscal.Tx_Iss,")
        SQL.AppendLine("       CupomFiscal.Vl_BasCalIcms,")
        SQL.AppendLine("       CupomFiscal.Vl_BasCalIss,")
        SQL.AppendLine("       CupomFiscal.Vl_Cancelamentos,")
        SQL.AppendLine("       CupomFiscal.Vl_DesAcr,")
        SQL.AppendLine("       CupomFiscal.Vl_DescontoCF,")
        SQL.AppendLine("       CupomFiscal.Vl_GTotal,")
        SQL.AppendLine("       CupomFiscal.Vl_Icms,")
        SQL.AppendLine("       CupomFiscal.Vl_Isentas,")
        SQL.AppendLine("       CupomFiscal.Vl_Iss,")
        SQL.AppendLine("       CupomFiscal.Vl_IssRetido,")
        SQL.AppendLine("       CupomFiscal.Vl_NaoTributadoICMS,")
        SQL.AppendLine("       CupomFiscal.Vl_SubTrib,")
        SQL.AppendLine("       CupomFiscal.Vl_Total,")
        SQL.AppendLine("       CupomFiscal.Vl_TotalLiquido,")
        SQL.AppendLine("       CupomFiscal.Vl_TotProd,")
        SQL.AppendLine("       CupomFiscal.Vl_TotSer,")
        SQL.AppendLine("       CupomFiscal.No_KmAnterior,")
        SQL.AppendLine("       CupomFiscal.Qt_MediaKmPorLitro")
        SQL.AppendLine("FROM   CupomFiscal")

        Dim PossuiWhere As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CupomFiscal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DtEmissao <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CupomFiscal.Dt_Emissao=@DtEmissao")
        End If
        If NoCupomFiscal <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CupomFiscal.No_CupomFiscal=@NoCupomFiscal")
        End If
        If NoImpressora <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CupomFiscal.No_Impressora=@NoImpressora")
        End If

        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Computes only BINARY_CHECKSUM(*) over the same joins as _obterSQLSelect and
    ''' _consultarSQLSelect, so comparing its value with the No_CheckSum read earlier from those
    ''' queries shows whether the coupon, its customer, cash register or loyalty card changed since
    ''' that read.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   CupomFiscal")
        SQL.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = CupomFiscal.Cd_Cliente")
        SQL.AppendLine("       LEFT JOIN Caixa On Caixa.Cd_Caixa = CupomFiscal.Cd_Caixa")
        SQL.AppendLine("                       And Caixa.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("       LEFT JOIN CartaoFidelidade On CartaoFidelidade.Cd_CartaoFidelidade = CupomFiscal.Cd_CartaoFidelidade")

        Dim PossuiWhere As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CupomFiscal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DtEmissao <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CupomFiscal.Dt_Emissao=@DtEmissao")
        End If
        If NoCupomFiscal <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CupomFiscal.No_CupomFiscal=@NoCupomFiscal")
        End If
        If NoImpressora <> Nothing Then
            If Not PossuiWhere Then
                SQL.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CupomFiscal.No_Impressora=@NoImpressora")
        End If

        Return SQL.ToString
    End Function


    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("INSERT INTO CupomFiscal")
        SQL.AppendLine("           (Cd_Caixa")
        SQL.AppendLine("           ,Cd_CartaoFidelidade")
        SQL.AppendLine("           ,Cd_Cfop")
        SQL.AppendLine("           ,Cd_Cliente")
        SQL.AppendLine("           ,Cd_ContaAReceber")
        SQL.AppendLine("           ,Cd_FuncionarioEfeFechamento")
        SQL.AppendLine("           ,Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Cd_SequenciaNotaCupom")
        SQL.AppendLine("           ,Cd_SequenciaNotaServico")
        SQL.AppendLine("           ,Cd_TipoNF")
        SQL.AppendLine("           ,Cd_TipoVenda")
        SQL.AppendLine("           ,Cd_Veiculo")
        SQL.AppendLine("           ,Cd_Vendedor")
        SQL.AppendLine("           ,Ds_Frota")
        SQL.AppendLine("           ,Dt_Conclusao")
        SQL.AppendLine("           ,Dt_EfeFechamento")
        SQL.AppendLine("           ,Dt_Emissao")
        SQL.AppendLine("           ,Dt_Fechamento")
        SQL.AppendLine("           ,Dt_Movimento")
        SQL.AppendLine("           ,Dt_Vencimento")
        SQL.AppendLine("           ,FL_Fechada")
        SQL.AppendLine("           ,Fl_IssRetido")
        SQL.AppendLine("           ,Hr_Emissao")
        SQL.AppendLine("           ,Ic_BaixaAutomatica")
        SQL.AppendLine("           ,Ic_CancelamentoAntesConcluir")
        SQL.AppendLine("           ,Ic_CupomConcluido")
        SQL.AppendLine("           ,Ic_Excluido")
        SQL.AppendLine("           ,Ic_RemanescentePAF")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,Id_CampoExtraCF")
        SQL.AppendLine("           ,Id_Empenho")
        SQL.AppendLine("           ,Nm_IdCliente")
        SQL.AppendLine("           ,No_ChecksumPAF")
        SQL.AppendLine("           ,No_ContadorCupomFiscal")
        SQL.AppendLine("           ,No_CupomFiscal")
        SQL.AppendLine("           ,No_Impressora")
        SQL.AppendLine("           ,No_Km")
        SQL.AppendLine("           ,No_NF")
        SQL.AppendLine("           ,No_Requisicao")
        SQL.AppendLine("           ,Qt_ContReducoes")
        SQL.AppendLine("           ,Tp_ImpNf")
        SQL.AppendLine("           ,Tx_Iss")
        SQL.AppendLine("           ,Vl_BasCalIcms")
        SQL.AppendLine("           ,Vl_BasCalIss")
        SQL.AppendLine("           ,Vl_Cancelamentos")
        SQL.AppendLine("           ,Vl_DesAcr")
        SQL.AppendLine("           ,Vl_DescontoCF")
        SQL.AppendLine("           ,Vl_GTotal")
        SQL.AppendLine("           ,Vl_Icms")
        SQL.AppendLine("           ,Vl_Isentas")
        SQL.AppendLine("           ,Vl_Iss")
        SQL.AppendLine("           ,Vl_IssRetido")
        SQL.AppendLine("           ,Vl_NaoTributadoICMS")
        SQL.AppendLine("           ,Vl_SubTrib")
        SQL.AppendLine("           ,Vl_Total")
        SQL.AppendLine("           ,Vl_TotalLiquido")
        SQL.AppendLine("           ,Vl_TotProd")
        SQL.AppendLine("           ,Vl_TotSer")
        SQL.AppendLine("           ,No_KmAnterior")
        SQL.AppendLine("           ,Qt_MediaKmPorLitro")
        SQL.AppendLine("           ,Cd_CaixaOrigem)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_Caixa")
        SQL.AppendLine("           ,@Cd_CartaoFidelidade")
        SQL.AppendLine("           ,@Cd_Cfop")
        SQL.AppendLine("           ,@Cd_Cliente")
        SQL.AppendLine("           ,@Cd_ContaAReceber")
        SQL.AppendLine("           ,@Cd_FuncionarioEfeFechamento")
        SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Cd_SequenciaNotaCupom")
        SQL.AppendLine("           ,@Cd_SequenciaNotaServico")
        SQL.AppendLine("           ,@Cd_TipoNF")
        SQL.AppendLine("           ,@Cd_TipoVenda")
        SQL.AppendLine("           ,@Cd_Veiculo")
        SQL.AppendLine("           ,@Cd_Vendedor")
        SQL.AppendLine("           ,@Ds_Frota")
        SQL.AppendLine("           ,@Dt_Conclusao")
        SQL.AppendLine("           ,@Dt_EfeFechamento")
        SQL.AppendLine("           ,@Dt_Emissao")
        SQL.AppendLine("           ,@Dt_Fechamento")
        SQL.AppendLine("           ,@Dt_Movimento")
        SQL.AppendLine("           ,@Dt_Vencimento")
        SQL.AppendLine("           ,@FL_Fechada")
        SQL.AppendLine("           ,@Fl_IssRetido")
        SQL.AppendLine("           ,@Hr_Emissao")
        SQL.AppendLine("           ,@Ic_BaixaAutomatica")
        SQL.AppendLine("           ,@Ic_CancelamentoAntesConcluir")
        SQL.AppendLine("           ,@Ic_CupomConcluido")
        SQL.AppendLine("           ,@Ic_Excluido")
        SQL.AppendLine("           ,@Ic_RemanescentePAF")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@Id_CampoExtraCF")
        SQL.AppendLine("           ,@Id_Empenho")
        SQL.AppendLine("           ,@Nm_IdCliente")
        SQL.AppendLine("           ,@No_ChecksumPAF")
        SQL.AppendLine("           ,@No_ContadorCupomFiscal")
        SQL.AppendLine("           ,@No_CupomFiscal")
        SQL.AppendLine("           ,@No_Impressora")
        SQL.AppendLine("           ,@No_Km")
        SQL.AppendLine("           ,@No_NF")
        SQL.AppendLine("           ,@No_Requisicao")
        SQL.AppendLine("           ,@Qt_ContReducoes")
        SQL.AppendLine("           ,@Tp_ImpNf")
        SQL.AppendLine("           ,@Tx_Iss")
        SQL.AppendLine("           ,@Vl_BasCalIcms")
        SQL.AppendLine("           ,@Vl_BasCalIss")
        SQL.AppendLine("           ,@Vl_Cancelamentos")
        SQL.AppendLine("           ,@Vl_DesAcr")
        SQL.AppendLine("           ,@Vl_DescontoCF")
        SQL.AppendLine("           ,@Vl_GTotal")
        SQL.AppendLine("           ,@Vl_Icms")
        SQL.AppendLine("           ,@Vl_Isentas")
        SQL.AppendLine("           ,@Vl_Iss")
        SQL.AppendLine("           ,@Vl_IssRetido")
        SQL.AppendLine("           ,@Vl_NaoTributadoICMS")
        SQL.AppendLine("           ,@Vl_SubTrib")
        SQL.AppendLine("           ,@Vl_Total")
        SQL.AppendLine("           ,@Vl_TotalLiquido")
        SQL.AppendLine("           ,@Vl_TotProd")
        SQL.AppendLine("           ,@Vl_TotSer")
        SQL.AppendLine("           ,@No_KmAnterior")
        SQL.AppendLine("           ,@Qt_MediaKmPorLitro")
        SQL.AppendLine("           ,@Cd_CaixaOrigem)")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Updates every non-key column of one coupon. The four key columns, Cd_PessoaUsuaria,
    ''' Dt_Emissao, No_CupomFiscal and No_Impressora, appear only in the WHERE, so this command
    ''' cannot change a coupon's key; a key that matches no row updates nothing without error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("Update CupomFiscal")
        SQL.AppendLine("SET    Cd_Caixa = @Cd_Caixa")
        SQL.AppendLine("      ,Cd_CartaoFidelidade = @Cd_CartaoFidelidade")
        SQL.AppendLine("      ,Cd_Cfop = @Cd_Cfop")
        SQL.AppendLine("      ,Cd_Cliente = @Cd_Cliente")
        SQL.AppendLine("      ,Cd_ContaAReceber = @Cd_ContaAReceber")
        SQL.AppendLine("      ,Cd_FuncionarioEfeFechamento = @Cd_FuncionarioEfeFechamento")
        SQL.AppendLine("      ,Cd_SequenciaNotaCupom = @Cd_SequenciaNotaCupom")
        SQL.AppendLine("      ,Cd_SequenciaNotaServico = @Cd_SequenciaNotaServico")
        SQL.AppendLine("      ,Cd_TipoNF = @Cd_TipoNF")
        SQL.AppendLine("      ,Cd_TipoVenda = @Cd_TipoVenda")
        SQL.AppendLine("      ,Cd_Veiculo = @Cd_Veiculo")
        SQL.AppendLine("      ,Cd_Vendedor = @Cd_Vendedor")
        SQL.AppendLine("      ,Ds_Frota = @Ds_Frota")
        SQL.AppendLine("      ,Dt_Conclusao = @Dt_Conclusao")
        SQL.AppendLine("      ,Dt_EfeFechamento = @Dt_EfeFechamento")
        SQL.AppendLine("      ,Dt_Fechamento = @Dt_Fechamento")
        SQL.AppendLine("      ,Dt_Movimento = @Dt_Movimento")
        SQL.AppendLine("      ,Dt_Vencimento = @Dt_Vencimento")
        SQL.AppendLine("      ,FL_Fechada = @FL_Fechada")
        SQL.AppendLine("      ,Fl_IssRetido = @Fl_IssRetido")
        SQL.AppendLine("      ,Hr_Emissao = @Hr_Emissao")
        SQL.AppendLine("      ,Ic_BaixaAutomatica = @Ic_BaixaAutomatica")
        SQL.AppendLine("      ,Ic_CancelamentoAntesConcluir = @Ic_CancelamentoAntesConcluir")
        SQL.AppendLine("      ,Ic_CupomConcluido = @Ic_CupomConcluido")
        SQL.AppendLine("      ,Ic_Excluido = @Ic_Excluido")
        SQL.AppendLine("      ,Ic_RemanescentePAF = @Ic_RemanescentePAF")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,Id_CampoExtraCF = @Id_CampoExtraCF")
        SQL.AppendLine("      ,Id_Empenho = @Id_Empenho")
        SQL.AppendLine("      ,Nm_IdCliente = @Nm_IdCliente")

        SQL.AppendLine("      ,No_ChecksumPAF = @No_ChecksumPAF")
        SQL.AppendLine("      ,No_ContadorCupomFiscal = @No_ContadorCupomFiscal")
        SQL.AppendLine("      ,No_Km = @No_Km")
        SQL.AppendLine("      ,No_NF = @No_NF")
        SQL.AppendLine("      ,No_Requisicao = @No_Requisicao")
        SQL.AppendLine("      ,Qt_ContReducoes = @Qt_ContReducoes")
        SQL.AppendLine("      ,Tp_ImpNf = @Tp_ImpNf")
        SQL.AppendLine("      ,Tx_Iss = @Tx_Iss")
        SQL.AppendLine("      ,Vl_BasCalIcms = @Vl_BasCalIcms")
        SQL.AppendLine("      ,Vl_BasCalIss = @Vl_BasCalIss")
        SQL.AppendLine("      ,Vl_Cancelamentos = @Vl_Cancelamentos")
        SQL.AppendLine("      ,Vl_DesAcr = @Vl_DesAcr")
        SQL.AppendLine("      ,Vl_DescontoCF = @Vl_DescontoCF")
        SQL.AppendLine("      ,Vl_GTotal = @Vl_GTotal")
        SQL.AppendLine("      ,Vl_Icms = @Vl_Icms")
        SQL.AppendLine("      ,Vl_Isentas = @Vl_Isentas")
        SQL.AppendLine("      ,Vl_Iss = @Vl_Iss")
        SQL.AppendLine("      ,Vl_IssRetido = @Vl_IssRetido")
        SQL.AppendLine("      ,Vl_NaoTributadoICMS = @Vl_NaoTributadoICMS")
        SQL.AppendLine("      ,Vl_SubTrib = @Vl_SubTrib")
        SQL.AppendLine("      ,Vl_Total = @Vl_Total")
        SQL.AppendLine("      ,Vl_TotalLiquido = @Vl_TotalLiquido")
        SQL.AppendLine("      ,Vl_TotProd = @Vl_TotProd")
        SQL.AppendLine("      ,Vl_TotSer = @Vl_TotSer")
        SQL.AppendLine("      ,No_KmAnterior = @No_KmAnterior")
        SQL.AppendLine("      ,Qt_MediaKmPorLitro = @Qt_MediaKmPorLitro")
        SQL.AppendLine("      ,Cd_CaixaOrigem = @Cd_CaixaOrigem")
        ' The four-column key identifies exactly one coupon, so at most one row is updated per
        ' execution when the key is unique in the table.
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Dt_Emissao = @Dt_Emissao")
        SQL.AppendLine("       And No_CupomFiscal = @No_CupomFiscal")
        SQL.AppendLine("       And No_Impressora = @No_Impressora")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Deletes one coupon by the same four-column key as the update; rows in ItemCupomFiscal,
    ''' RecebimentoCupom or other tables are not touched by this text.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   CupomFiscal")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Dt_Emissao = @Dt_Emissao")
        SQL.AppendLine("       And No_CupomFiscal = @No_CupomFiscal")
        SQL.AppendLine("       And No_Impressora = @No_Impressora")

        Return SQL.ToString
    End Function
    Friend Shared Function SelectUpDateDesvincularCupomFiscalSQL(NoNota As Integer)
        Dim SQL As New StringBuilder

        SQL.AppendLine("UpDate CupomFiscal")
        SQL.AppendLine("Set    No_NF = 0")
        SQL.AppendLine("Where  CupomFiscal.No_NF =@NoNota")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM over a fixed literal followed by a fixed list of
    ''' coupon columns, for the one coupon given by the four-column key. The literal, the column
    ''' list and its order must stay identical to those in _selectValidarCheckSumDeRegistroPAFSQL;
    ''' changing either side alone makes every record fail validation.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("Update CupomFiscal")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_PessoaUsuaria, Dt_Emissao, Dt_Movimento, Hr_Emissao, Ic_CancelamentoAntesConcluir, Ic_Excluido, Ic_RemanescentePAF, No_CupomFiscal, No_Impressora, Qt_ContReducoes, Vl_Total, Vl_TotalLiquido, No_ContadorCupomFiscal)")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_Impressora = @No_Impressora")
        SQL.AppendLine("       And No_CupomFiscal = @No_CupomFiscal")
        SQL.AppendLine("       And Dt_Emissao = @Dt_Emissao")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Stores the current count of CupomFiscal rows with a non-NULL No_CupomFiscal in the
    ''' CheckSumTabela row named 'CupomFiscal'; when that row does not exist the UPDATE changes
    ''' nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(No_CupomFiscal),0) FROM CupomFiscal)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'CupomFiscal'")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Returns the current row count minus the count stored by _selectUpDateCheckSumDeTabelaPAFSQL;
    ''' 0 means the count is unchanged. Example: 1002 rows against a stored 1000 gives 2. With no
    ''' 'CupomFiscal' row in CheckSumTabela the subquery is NULL, IsNull makes it 0, and the result
    ''' equals the full row count.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ABS(IsNull(Count(No_CupomFiscal),0)) - ABS(IsNull((SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                                                          FROM   CheckSumTabela")
        SQL.AppendLine("                                                          WHERE  CheckSumTabela.Nm_Tabela = 'CupomFiscal'),0)) As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM CupomFiscal")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Returns the stored No_ChecksumPAF minus a freshly computed checksum of the same literal and
    ''' columns, both as absolute values, for one coupon by its key. A result of 0 means the
    ''' magnitudes match; a NULL stored checksum counts as 0, so an unstamped record gives a nonzero
    ''' result unless the computed value is 0; no matching coupon gives no row.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - ABS(BINARY_CHECKSUM('na67ca',Cd_PessoaUsuaria, Dt_Emissao, Dt_Movimento, Hr_Emissao, Ic_CancelamentoAntesConcluir, Ic_Excluido, Ic_RemanescentePAF, No_CupomFiscal, No_Impressora, Qt_ContReducoes, Vl_Total, Vl_TotalLiquido, No_ContadorCupomFiscal)) As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   CupomFiscal")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_Impressora = @No_Impressora")
        SQL.AppendLine("       And No_CupomFiscal = @No_CupomFiscal")
        SQL.AppendLine("       And Dt_Emissao = @Dt_Emissao")

        Return SQL.ToString
    End Function


    ''' <summary>
    ''' Builds a one-column report of semicolon-separated lines, one per customer and sale type,
    ''' over coupons of sale type 14 with movement date in the inclusive range. NoTipoCooperado 1
    ''' selects the sale-total variant; any other value selects the 'MENSALIDADE' variant. Only the
    ''' SELECT and FROM text differ between the branches; the WHERE, GROUP BY and ORDER BY that
    ''' follow are shared.
    ''' </summary>
    Friend Shared Function _consultarResumoDeVendasCooperadosEMensalistaSQL(CdPessoaUsuaria As Integer, DtMovimentoInicial As Date, DtMovimentoFinal As Date, NoTipoCooperado As Integer) As String
        Dim SQL As New StringBuilder

        ' Only the value 1 chooses the first layout; 0, 2 or any other number falls into the Else
        ' branch.
        If NoTipoCooperado = 1 Then
            SQL.AppendLine("SELECT   RTrim(TipoVenda.Ds_TipoVenda) + ';' +")
            SQL.AppendLine("Replace(Replace(Replace(Pessoa.Cd_CgcCpf,'.',''),'-',''),'/','') + ';' +")
            SQL.AppendLine("Pessoa.Nm_Pessoa + ';' +")
            ' Each item's quantity times unit sale price is rounded to two places before summing,
            ' and the decimal point of the total is replaced by a comma. Example: items of 2 ×
            ' 10.00 and 1 × 5.25 sum to 25.25, output as '25,25'.
            SQL.AppendLine("Replace(Convert(Varchar,SUM(Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda,2))),'.',',') As DsResumoVendas")
            SQL.AppendLine("FROM     CupomFiscal")
            SQL.AppendLine("         INNER JOIN ItemCupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
            SQL.AppendLine("                    And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
            SQL.AppendLine("                    And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
            SQL.AppendLine("                    And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
            SQL.AppendLine("		 INNER JOIN TipoVenda ON TipoVenda.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
            SQL.AppendLine("		               And TipoVenda.Cd_TipoVenda = CupomFiscal.Cd_TipoVenda")
            SQL.AppendLine("  	     LEFT JOIN  Cliente ON Cliente.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
            SQL.AppendLine("	                   And Cliente.Cd_Cliente = CupomFiscal.Cd_Cliente")
            ' Pessoa is reached through Cliente.Cd_Cliente; a coupon with no Cliente or Pessoa row
            ' yields NULL name and document, and since + with NULL gives NULL, that group's whole
            ' line becomes NULL.
            SQL.AppendLine("         LEFT JOIN  Pessoa ON Pessoa.Cd_Pessoa = Cliente.Cd_Cliente")
            SQL.AppendLine("	     LEFT JOIN  GrupoCliente On GrupoCliente.Cd_GrupoCliente = Cliente.Cd_GrupoCliente")
        Else
            SQL.AppendLine("SELECT   'MENSALIDADE' + ';' +")
            SQL.AppendLine("Replace(Replace(Replace(Pessoa.Cd_CgcCpf,'.',''),'-',''),'/','') + ';' +")
            SQL.AppendLine("Pessoa.Nm_Pessoa + ';' +")
            ' Sums, per item, the list-price amount minus the sale-price amount, each rounded to
            ' two places first. Example: 3 units at a table price of 12.50 and a sale price of
            ' 10.00 give 37.50 − 30.00 = 7.50, output as '7,50'.
            SQL.AppendLine("Replace(Convert(Varchar,SUM(Round(Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitTabela,2)  - Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda,2),2))),'.',',') As DsResumoVendas")
            SQL.AppendLine("FROM     CupomFiscal")
            SQL.AppendLine("         INNER JOIN ItemCupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
            SQL.AppendLine("					And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
            SQL.AppendLine("					And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
            SQL.AppendLine("					And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
            SQL.AppendLine("		 INNER JOIN TipoVenda ON TipoVenda.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
            SQL.AppendLine("					And TipoVenda.Cd_TipoVenda = CupomFiscal.Cd_TipoVenda")
            SQL.AppendLine("         LEFT JOIN  Cliente ON Cliente.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
            SQL.AppendLine("                    And Cliente.Cd_Cliente = CupomFiscal.Cd_Cliente")
            SQL.AppendLine("	     LEFT JOIN  Pessoa ON Pessoa.Cd_Pessoa = Cliente.Cd_Cliente")
            SQL.AppendLine("	     LEFT JOIN  GrupoCliente On GrupoCliente.Cd_GrupoCliente = Cliente.Cd_GrupoCliente")
        End If
        ' Written after both branches, so the two layouts always share the same company,
        ' date-range and exclusion rules; BETWEEN includes both end dates, and since Dt_Movimento
        ' is compared without Convert, any time part on the column or the bound values affects the
        ' range.
        SQL.AppendLine("WHERE    CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("	              And CupomFiscal.Dt_Movimento Between @DtMovimentoInicial And @DtMovimentoFinal")

        ' Both layouts only ever report coupons of sale type 14, and excluded coupons and excluded
        ' items are both left out of the sums.
        SQL.AppendLine("	              And CupomFiscal.Cd_TipoVenda = 14")
        SQL.AppendLine("	              And CupomFiscal.Ic_Excluido = 0")
        SQL.AppendLine("	              And ItemCupomFiscal.Ic_Excluido = 0")
        ' Groups on the customer's name, id and document plus the sale-type description, so one
        ' customer with sales under two descriptions gets two lines, ordered by customer name.
        SQL.AppendLine("GROUP BY Pessoa.Nm_Pessoa,")
        SQL.AppendLine("Pessoa.Cd_Pessoa,")
        SQL.AppendLine("TipoVenda.Ds_TipoVenda,")
        SQL.AppendLine("Pessoa.Cd_CgcCpf")
        SQL.AppendLine("ORDER BY Pessoa.Nm_Pessoa")

        Return SQL.ToString

    End Function

#End Region

#End Region

End Class
