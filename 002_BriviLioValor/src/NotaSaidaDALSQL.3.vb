' Builds, as plain strings, the SQL Server statements that read, check, insert, update and delete
' rows of the NotaSaida table, and leaves connection handling and parameter binding to the caller.
' The two SELECT builders share one filter pattern: each nonzero key argument adds one equality
' test on a named parameter, opened by WHERE and joined by And. The insert, update and delete
' texts address one row by its three-part key, and every @-parameter they name must be bound. The
' PAF checksum update recomputes a stored checksum on the server from the row's current values, so
' it must run after those values are written.
Partial Friend Class NotaSaidaDALSQL

    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdTipoNF As Byte, ByRef NoNota As Int32) As String
        Dim sql As New System.Text.StringBuilder
        ' AppendLine ends each piece with a line break, so adjacent fragments such as a column and
        ' the next keyword never run together in the final text.
        sql.AppendLine("SELECT ")
        sql.AppendLine("       NotaSaida.Cd_PessoaUsuaria,")
        sql.AppendLine("       NotaSaida.Cd_TipoNF,")
        sql.AppendLine("       NotaSaida.No_Nota,")
        sql.AppendLine("       NotaSaida.Cd_Caixa,")
        sql.AppendLine("       NotaSaida.Cd_Cfop,")
        sql.AppendLine("       NotaSaida.Cd_ContaAReceber,")
        sql.AppendLine("       NotaSaida.Cd_Operacao,")
        sql.AppendLine("       NotaSaida.Cd_Pessoa,")
        sql.AppendLine("       NotaSaida.Cd_SequencialNota,")
        sql.AppendLine("       NotaSaida.Cd_Transportador,")
        sql.AppendLine("       NotaSaida.Cd_Veiculo,")
        sql.AppendLine("       NotaSaida.Ds_ChaveNfe,")
        sql.AppendLine("       NotaSaida.Ds_ChaveNfeOrigem,")
        sql.AppendLine("       NotaSaida.Ds_ImpostoIBPT,")
        sql.AppendLine("       NotaSaida.Ds_LoteSefaz,")
        sql.AppendLine("       NotaSaida.Ds_MotivoRejeicao,")
        sql.AppendLine("       NotaSaida.Ds_ProtocoloCancelamento,")
        sql.AppendLine("       NotaSaida.Ds_ProtocoloNfe,")
        sql.AppendLine("       NotaSaida.Dt_Emissao,")
        ' A row with no Dt_Saida reports its Dt_Emissao instead, so the result holds null here
        ' only when both dates are null.
        sql.AppendLine("       IsNull(NotaSaida.Dt_Saida,NotaSaida.Dt_Emissao) As Dt_Saida,")
        ' Compares dates only and drops the time part: a due date before today is reported as
        ' today, and today or later passes through unchanged. Example: with today on day 10, a
        ' Dt_Vencimento on day 8 returns day 10 and one on day 12 returns day 12. A null due date
        ' makes the comparison unknown, so the Else branch returns null. Only the returned value
        ' is adjusted; the stored column is not changed.
        sql.AppendLine("       Case When Convert(Date,NotaSaida.Dt_Vencimento) < Convert(Date,GetDate()) Then Convert(Date,GetDate())")
        sql.AppendLine("       Else NotaSaida.Dt_Vencimento")
        sql.AppendLine("       End As Dt_Vencimento,")
        sql.AppendLine("       NotaSaida.Fl_FatUnicoCupom,")
        sql.AppendLine("       NotaSaida.Fl_FatVariosCupons,")
        sql.AppendLine("       NotaSaida.Fl_NfServicosDeCupom,")
        sql.AppendLine("       NotaSaida.Hr_Emissao,")
        sql.AppendLine("       NotaSaida.Ic_Cancelada,")
        sql.AppendLine("       NotaSaida.Ic_Concluido,")
        sql.AppendLine("       NotaSaida.Ic_DestacadoIcmsST,")
        sql.AppendLine("       NotaSaida.Ic_Sincronizado,")
        sql.AppendLine("       NotaSaida.Nm_IdCliente,")
        sql.AppendLine("       NotaSaida.Nm_Observacao,")
        sql.AppendLine("       NotaSaida.No_ChecksumPAF,")
        sql.AppendLine("       NotaSaida.No_CupomFinal,")
        sql.AppendLine("       NotaSaida.No_Km,")
        sql.AppendLine("       NotaSaida.No_StatusNFe,")
        sql.AppendLine("       NotaSaida.Tx_Iss,")
        sql.AppendLine("       NotaSaida.Vl_Acrescimo,")
        sql.AppendLine("       NotaSaida.Vl_BasCalIcms,")
        sql.AppendLine("       NotaSaida.Vl_BasCalIcmsST,")
        sql.AppendLine("       NotaSaida.Vl_BasCalIss,")
        sql.AppendLine("       NotaSaida.Vl_BaseCalculoIcmsStAnterior,")
        sql.AppendLine("       NotaSaida.Vl_Desconto,")
        sql.AppendLine("       NotaSaida.Vl_Frete,")
        sql.AppendLine("       NotaSaida.Vl_Icms,")
        sql.AppendLine("       NotaSaida.Vl_IcmsST,")
        sql.AppendLine("       NotaSaida.Vl_IcmsStAnterior,")
        sql.AppendLine("       NotaSaida.Vl_IPI,")
        sql.AppendLine("       NotaSaida.Vl_Isentas,")
        sql.AppendLine("       NotaSaida.Vl_Iss,")
        sql.AppendLine("       NotaSaida.Vl_IssRetido,")
        sql.AppendLine("       NotaSaida.Vl_OutrasDespesas,")
        sql.AppendLine("       NotaSaida.Vl_Seguro,")
        sql.AppendLine("       NotaSaida.Vl_SubTrib,")
        sql.AppendLine("       NotaSaida.Vl_Total,")
        sql.AppendLine("       NotaSaida.Vl_TotalLiquido,")
        sql.AppendLine("       NotaSaida.Vl_TotProd,")
        sql.AppendLine("       NotaSaida.Vl_TotSer,")
        sql.AppendLine("       NotaSaida.Cd_CartaoFidelidade,")
        sql.AppendLine("       NotaSaida.Cd_TipoVenda,")
        sql.AppendLine("       NotaSaida.Cd_Vendedor,")
        sql.AppendLine("       NotaSaida.Id_Empenho,")
        sql.AppendLine("       NotaSaida.Dt_LimiteTransmissaoNf,")
        sql.AppendLine("       NotaSaida.Dt_Faturamento,")
        sql.AppendLine("       NotaSaida.Ds_SerieComputador,")
        sql.AppendLine("       NotaSaida.No_AndamentoVenda,")
        sql.AppendLine("       NotaSaida.Cd_CaixaOrigem,")
        sql.AppendLine("       NotaSaida.Ic_FazerEntrega,")
        sql.AppendLine("       NotaSaida.No_AndamentoEntrega,")
        sql.AppendLine("       NotaSaida.No_SenhaChamadaCliente,")
        sql.AppendLine("       NotaSaida.Vl_Entrega,")
        sql.AppendLine("       NotaSaida.Tx_Desconto,")
        sql.AppendLine("       NotaSaida.Ic_ParaViagem,")
        sql.AppendLine("       NotaSaida.No_TipoPessoa,")
        sql.AppendLine("       NotaSaida.Ic_Faturado,")
        sql.AppendLine("       NotaSaida.Ds_MesAnoReferencia,")
        sql.AppendLine("       NotaSaida.Dt_EfetuadoFaturamento,")
        sql.AppendLine("       NotaSaida.No_KmAnterior,")
        sql.AppendLine("       NotaSaida.Qt_MediaKmPorLitro,")
        sql.AppendLine("       NotaSaida.Qt_KmRodado,")
        sql.AppendLine("       NotaSaida.No_Requisicao,")
        sql.AppendLine("       NotaSaida.Nm_Motorista,")
        sql.AppendLine("       NotaSaida.Ds_Pedido,")
        sql.AppendLine("       NotaSaida.Nm_Computador,")
        sql.AppendLine("       NotaSaida.No_ModalidadeDoFrete,")
        sql.AppendLine("       NotaSaida.Ds_EspecieDoVolumeTransportado,")
        sql.AppendLine("       NotaSaida.Qt_VolumeTransportado,")
        sql.AppendLine("       NotaSaida.Qt_PesoLiquido,")
        sql.AppendLine("       NotaSaida.Qt_PesoBruto,")
        sql.AppendLine("       NotaSaida.Ds_ChaveDaNotaSubstituta,")
        ' The last column has no trailing comma, so appending a column means adding a comma here
        ' first. Ds_XML, which the insert and update write, is not in this list, so rows read
        ' through this query carry no XML.
        sql.AppendLine("       NotaSaida.Cd_Destinatario")
        sql.AppendLine("FROM   NotaSaida")

        ' Tracks whether WHERE has already been emitted, so the first active filter opens the
        ' clause and each later one is prefixed with And. As a Boolean it starts False.
        Dim Where_Jah_Usado As Boolean
        ' For an Int32, Nothing is 0, so the filter is skipped when the argument is 0. Example:
        ' (5, 0, 120) yields WHERE on Cd_PessoaUsuaria and And on No_Nota, with no Cd_TipoNF test;
        ' (0, 0, 0) yields no WHERE and selects every row of the table.
        If CdPessoaUsuaria <> Nothing Then
            If Not Where_Jah_Usado Then
                sql.AppendLine("WHERE    ")
                Where_Jah_Usado = True
            Else
                sql.AppendLine("         And ")
            End If
            ' Values reach the query only through the bound parameter and are not written into
            ' this text.
            sql.AppendLine("NotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' Nothing for a Byte is also 0, so a CdTipoNF of 0 cannot be searched for; it always means
        ' no filter on the type.
        If CdTipoNF <> Nothing Then
            If Not Where_Jah_Usado Then
                sql.AppendLine("WHERE    ")
                Where_Jah_Usado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NotaSaida.Cd_TipoNF=@CdTipoNF")
        End If
        ' The same rule applies to the note number: 0 leaves it out. Each condition goes on the
        ' line after its own WHERE or And, so keyword and condition sit on separate lines of the
        ' SQL.
        If NoNota <> Nothing Then
            If Not Where_Jah_Usado Then
                sql.AppendLine("WHERE    ")
                Where_Jah_Usado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NotaSaida.No_Nota=@NoNota")
        End If
        ' Only the parameters of the filters that were appended appear in the returned text.
        Return sql.ToString()
    End Function
    ''' <summary>
    ''' Returns a query that yields one BINARY_CHECKSUM per matching note, computed over the columns
    ''' of NotaSaida and of each joined row. A change to the note or to its linked TipoNF, Caixa,
    ''' Pessoa, Bairro, Veiculo or ContaAReceber rows therefore changes the value. Comparing two
    ''' readings tells the caller whether anything in that group changed. Equal checksums are no
    ''' guarantee, because BINARY_CHECKSUM can collide.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdTipoNF As Byte, ByRef NoNota As Int32) As String
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("SELECT ")
        ' BINARY_CHECKSUM(*) covers every column in the FROM clause. Adding a join, or a column to
        ' any joined table, changes the result for every note, so values taken before such a
        ' change will no longer match.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   NotaSaida")
        ' This is an inner join: a note whose Cd_PessoaUsuaria and Cd_TipoNF find no TipoNF row
        ' returns no checksum at all. The left joins below contribute nulls when they find no
        ' match.
        sql.AppendLine("       INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("       LEFT JOIN Caixa On Caixa.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                 And Caixa.Cd_Caixa = NotaSaida.Cd_Caixa")
        sql.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = NotaSaida.Cd_Pessoa")
        ' Bairro is reached through Pessoa, so it matches only when the note's Cd_Pessoa finds a
        ' person whose Cd_Bairro exists in Bairro.
        sql.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        ' Pessoa is joined again under the aliases PessoaCaixa, Transportador and PessoaVendedor,
        ' each keyed by a different column. The same person can therefore enter the checksum more
        ' than once.
        sql.AppendLine("       LEFT JOIN Pessoa As PessoaCaixa On PessoaCaixa.Cd_Pessoa = Caixa.Cd_Funcionario")
        sql.AppendLine("       LEFT JOIN Pessoa As Transportador On Transportador.Cd_Pessoa = NotaSaida.Cd_Transportador")
        sql.AppendLine("       LEFT JOIN Veiculo On Veiculo.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                 And Veiculo.Cd_Veiculo = NotaSaida.Cd_Veiculo")
        sql.AppendLine("       LEFT JOIN ContaAReceber On ContaAReceber.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("       	                      And ContaAReceber.Cd_ContaAReceber = NotaSaida.Cd_ContaAReceber")
        sql.AppendLine("       LEFT JOIN Pessoa As PessoaVendedor  On PessoaVendedor.Cd_Pessoa = NotaSaida.Cd_Vendedor")

        Dim Where_Jah_Usado As Boolean
        ' This follows the filter rules of _existeSQLSelect: a 0 argument drops its condition, and
        ' with all three at 0 the query returns a checksum for every note that has a TipoNF row.
        If CdPessoaUsuaria <> Nothing Then
            If Not Where_Jah_Usado Then
                sql.AppendLine("WHERE    ")
                Where_Jah_Usado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoNF <> Nothing Then
            If Not Where_Jah_Usado Then
                sql.AppendLine("WHERE    ")
                Where_Jah_Usado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NotaSaida.Cd_TipoNF=@CdTipoNF")
        End If
        If NoNota <> Nothing Then
            If Not Where_Jah_Usado Then
                sql.AppendLine("WHERE    ")
                Where_Jah_Usado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NotaSaida.No_Nota=@NoNota")
        End If
        Return sql.ToString()
    End Function
    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("INSERT INTO NotaSaida")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_TipoNF")
        sql.AppendLine("           ,No_Nota")
        sql.AppendLine("           ,Cd_Caixa")
        sql.AppendLine("           ,Cd_Cfop")
        sql.AppendLine("           ,Cd_ContaAReceber")
        sql.AppendLine("           ,Cd_Operacao")
        sql.AppendLine("           ,Cd_Pessoa")
        sql.AppendLine("           ,Cd_SequencialNota")
        sql.AppendLine("           ,Cd_Transportador")
        sql.AppendLine("           ,Cd_Veiculo")
        sql.AppendLine("           ,Ds_ChaveNfe")
        sql.AppendLine("           ,Ds_ChaveNfeOrigem")
        sql.AppendLine("           ,Ds_ImpostoIBPT")
        sql.AppendLine("           ,Ds_LoteSefaz")
        sql.AppendLine("           ,Ds_MotivoRejeicao")
        sql.AppendLine("           ,Ds_ProtocoloCancelamento")
        sql.AppendLine("           ,Ds_ProtocoloNfe")
        sql.AppendLine("           ,Dt_Emissao")
        sql.AppendLine("           ,Dt_Saida")
        sql.AppendLine("           ,Dt_Vencimento")
        sql.AppendLine("           ,Fl_FatUnicoCupom")
        sql.AppendLine("           ,Fl_FatVariosCupons")
        sql.AppendLine("           ,Fl_NfServicosDeCupom")
        sql.AppendLine("           ,Hr_Emissao")
        sql.AppendLine("           ,Ic_Cancelada")
        sql.AppendLine("           ,Ic_Concluido")
        sql.AppendLine("           ,Ic_DestacadoIcmsST")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,Nm_IdCliente")
        sql.AppendLine("           ,Nm_Observacao")
        sql.AppendLine("           ,No_ChecksumPAF")
        sql.AppendLine("           ,No_CupomFinal")
        sql.AppendLine("           ,No_Km")
        sql.AppendLine("           ,No_StatusNFe")
        sql.AppendLine("           ,Tx_Iss")
        sql.AppendLine("           ,Vl_Acrescimo")
        sql.AppendLine("           ,Vl_BasCalIcms")
        sql.AppendLine("           ,Vl_BasCalIcmsST")
        sql.AppendLine("           ,Vl_BasCalIss")
        sql.AppendLine("           ,Vl_BaseCalculoIcmsStAnterior")
        sql.AppendLine("           ,Vl_Desconto")
        sql.AppendLine("           ,Vl_Frete")
        sql.AppendLine("           ,Vl_Icms")
        sql.AppendLine("           ,Vl_IcmsST")
        sql.AppendLine("           ,Vl_IcmsStAnterior")
        sql.AppendLine("           ,Vl_IPI")
        sql.AppendLine("           ,Vl_Isentas")
        sql.AppendLine("           ,Vl_Iss")
        sql.AppendLine("           ,Vl_IssRetido")
        sql.AppendLine("           ,Vl_OutrasDespesas")
        sql.AppendLine("           ,Vl_Seguro")
        sql.AppendLine("           ,Vl_SubTrib")
        sql.AppendLine("           ,Vl_Total")
        sql.AppendLine("           ,Vl_TotalLiquido")
        sql.AppendLine("           ,Vl_TotProd")
        sql.AppendLine("           ,Vl_TotSer")
        sql.AppendLine("           ,Cd_CartaoFidelidade")
        sql.AppendLine("           ,Cd_TipoVenda")
        sql.AppendLine("           ,Cd_Vendedor")
        sql.AppendLine("           ,Id_Empenho")
        sql.AppendLine("           ,Dt_LimiteTransmissaoNf")
        sql.AppendLine("           ,Dt_Faturamento")
        sql.AppendLine("           ,Ds_SerieComputador")
        sql.AppendLine("           ,No_AndamentoVenda")
        sql.AppendLine("           ,Cd_CaixaOrigem")
        sql.AppendLine("           ,Ic_FazerEntrega")
        sql.AppendLine("           ,No_AndamentoEntrega")
        sql.AppendLine("           ,No_SenhaChamadaCliente")
        sql.AppendLine("           ,Vl_Entrega")
        sql.AppendLine("           ,Tx_Desconto")
        sql.AppendLine("           ,Ic_ParaViagem")
        sql.AppendLine("           ,No_TipoPessoa")
        ' Ds_XML is written here although the SELECT built above does not return it.
        sql.AppendLine("           ,Ds_XML")
        sql.AppendLine("           ,Ic_Faturado")
        sql.AppendLine("           ,Ds_MesAnoReferencia")
        sql.AppendLine("           ,Dt_EfetuadoFaturamento")
        sql.AppendLine("           ,No_KmAnterior")
        sql.AppendLine("           ,Qt_MediaKmPorLitro")
        sql.AppendLine("           ,Qt_KmRodado")
        sql.AppendLine("           ,No_Requisicao")
        sql.AppendLine("           ,Nm_Motorista")
        sql.AppendLine("           ,Ds_Pedido")
        sql.AppendLine("           ,Nm_Computador")
        sql.AppendLine("           ,No_ModalidadeDoFrete")
        sql.AppendLine("           ,Ds_EspecieDoVolumeTransportado")
        sql.AppendLine("           ,Qt_VolumeTransportado")
        sql.AppendLine("           ,Qt_PesoLiquido")
        sql.AppendLine("           ,Qt_PesoBruto")
        sql.AppendLine("           ,Ds_ChaveDaNotaSubstituta")
        ' The closing parenthesis ends the column list. Its column count must equal the VALUES
        ' count below, or SQL Server rejects the statement.
        sql.AppendLine("           ,Cd_Destinatario)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Cd_TipoNF")
        sql.AppendLine("           ,@No_Nota")
        sql.AppendLine("           ,@Cd_Caixa")
        sql.AppendLine("           ,@Cd_Cfop")
        sql.AppendLine("           ,@Cd_ContaAReceber")
        sql.AppendLine("           ,@Cd_Operacao")
        sql.AppendLine("           ,@Cd_Pessoa")
        sql.AppendLine("           ,@Cd_SequencialNota")
        sql.AppendLine("           ,@Cd_Transportador")
        sql.AppendLine("           ,@Cd_Veiculo")
        sql.AppendLine("           ,@Ds_ChaveNfe")
        sql.AppendLine("           ,@Ds_ChaveNfeOrigem")
        sql.AppendLine("           ,@Ds_ImpostoIBPT")
        sql.AppendLine("           ,@Ds_LoteSefaz")
        sql.AppendLine("           ,@Ds_MotivoRejeicao")
        sql.AppendLine("           ,@Ds_ProtocoloCancelamento")
        sql.AppendLine("           ,@Ds_ProtocoloNfe")
        sql.AppendLine("           ,@Dt_Emissao")
        sql.AppendLine("           ,@Dt_Saida")
        sql.AppendLine("           ,@Dt_Vencimento")
        sql.AppendLine("           ,@Fl_FatUnicoCupom")
        sql.AppendLine("           ,@Fl_FatVariosCupons")
        sql.AppendLine("           ,@Fl_NfServicosDeCupom")
        sql.AppendLine("           ,@Hr_Emissao")
        sql.AppendLine("           ,@Ic_Cancelada")
        sql.AppendLine("           ,@Ic_Concluido")
        sql.AppendLine("           ,@Ic_DestacadoIcmsST")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@Nm_IdCliente")
        sql.AppendLine("           ,@Nm_Observacao")
        sql.AppendLine("           ,@No_ChecksumPAF")
        sql.AppendLine("           ,@No_CupomFinal")
        sql.AppendLine("           ,@No_Km")
        sql.AppendLine("           ,@No_StatusNFe")
        sql.AppendLine("           ,@Tx_Iss")
        sql.AppendLine("           ,@Vl_Acrescimo")
        sql.AppendLine("           ,@Vl_BasCalIcms")
        sql.AppendLine("           ,@Vl_BasCalIcmsST")
        sql.AppendLine("           ,@Vl_BasCalIss")
        sql.AppendLine("           ,@Vl_BaseCalculoIcmsStAnterior")
        sql.AppendLine("           ,@Vl_Desconto")
        sql.AppendLine("           ,@Vl_Frete")
        sql.AppendLine("           ,@Vl_Icms")
        sql.AppendLine("           ,@Vl_IcmsST")
        sql.AppendLine("           ,@Vl_IcmsStAnterior")
        sql.AppendLine("           ,@Vl_IPI")
        sql.AppendLine("           ,@Vl_Isentas")
        sql.AppendLine("           ,@Vl_Iss")
        sql.AppendLine("           ,@Vl_IssRetido")
        sql.AppendLine("           ,@Vl_OutrasDespesas")
        sql.AppendLine("           ,@Vl_Seguro")
        sql.AppendLine("           ,@Vl_SubTrib")
        sql.AppendLine("           ,@Vl_Total")
        sql.AppendLine("           ,@Vl_TotalLiquido")
        sql.AppendLine("           ,@Vl_TotProd")
        sql.AppendLine("           ,@Vl_TotSer")
        sql.AppendLine("           ,@Cd_CartaoFidelidade")
        sql.AppendLine("           ,@Cd_TipoVenda")
        sql.AppendLine("           ,@Cd_Vendedor")
        sql.AppendLine("           ,@Id_Empenho")
        sql.AppendLine("           ,@Dt_LimiteTransmissaoNf")
        sql.AppendLine("           ,@Dt_Faturamento")
        sql.AppendLine("           ,@Ds_SerieComputador")
        sql.AppendLine("           ,@No_AndamentoVenda")
        sql.AppendLine("           ,@Cd_CaixaOrigem")
        sql.AppendLine("           ,@Ic_FazerEntrega")
        sql.AppendLine("           ,@No_AndamentoEntrega")
        sql.AppendLine("           ,@No_SenhaChamadaCliente")
        sql.AppendLine("           ,@Vl_Entrega")
        sql.AppendLine("           ,@Tx_Desconto")
        sql.AppendLine("           ,@Ic_ParaViagem")
        sql.AppendLine("           ,@No_TipoPessoa")
        sql.AppendLine("           ,@Ds_XML")
        sql.AppendLine("           ,@Ic_Faturado")
        sql.AppendLine("           ,@Ds_MesAnoReferencia")
        sql.AppendLine("           ,@Dt_EfetuadoFaturamento")
        sql.AppendLine("           ,@No_KmAnterior")
        sql.AppendLine("           ,@Qt_MediaKmPorLitro")
        sql.AppendLine("           ,@Qt_KmRodado")
        sql.AppendLine("           ,@No_Requisicao")
        sql.AppendLine("           ,@Nm_Motorista")
        sql.AppendLine("           ,@Ds_Pedido")
        sql.AppendLine("           ,@Nm_Computador")
        sql.AppendLine("           ,@No_ModalidadeDoFrete")
        sql.AppendLine("           ,@Ds_EspecieDoVolumeTransportado")
        sql.AppendLine("           ,@Qt_VolumeTransportado")
        sql.AppendLine("           ,@Qt_PesoLiquido")
        sql.AppendLine("           ,@Qt_PesoBruto")
        sql.AppendLine("           ,@Ds_ChaveDaNotaSubstituta")
        sql.AppendLine("           ,@Cd_Destinatario)")

        Return sql.ToString()
    End Function
    ''' <summary>
    ''' Returns the UPDATE for one note, located by the three key columns in WHERE. Those keys are
    ''' not in SET, so this statement cannot change a note's identity. Every other listed column is
    ''' overwritten from its parameter, so each one must be bound, and whatever value is bound
    ''' replaces the stored one, including nulls and zeros.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("Update NotaSaida")
        sql.AppendLine("SET    Cd_Caixa = @Cd_Caixa")
        sql.AppendLine("      ,Cd_Cfop = @Cd_Cfop")
        sql.AppendLine("      ,Cd_ContaAReceber = @Cd_ContaAReceber")
        sql.AppendLine("      ,Cd_Operacao = @Cd_Operacao")
        sql.AppendLine("      ,Cd_Pessoa = @Cd_Pessoa")
        sql.AppendLine("      ,Cd_SequencialNota = @Cd_SequencialNota")
        sql.AppendLine("      ,Cd_Transportador = @Cd_Transportador")
        sql.AppendLine("      ,Cd_Veiculo = @Cd_Veiculo")
        sql.AppendLine("      ,Ds_ChaveNfe = @Ds_ChaveNfe")
        sql.AppendLine("      ,Ds_ChaveNfeOrigem = @Ds_ChaveNfeOrigem")
        sql.AppendLine("      ,Ds_ImpostoIBPT = @Ds_ImpostoIBPT")
        sql.AppendLine("      ,Ds_LoteSefaz = @Ds_LoteSefaz")
        sql.AppendLine("      ,Ds_MotivoRejeicao = @Ds_MotivoRejeicao")
        sql.AppendLine("      ,Ds_ProtocoloCancelamento = @Ds_ProtocoloCancelamento")
        sql.AppendLine("      ,Ds_ProtocoloNfe = @Ds_ProtocoloNfe")
        sql.AppendLine("      ,Dt_Emissao = @Dt_Emissao")
        sql.AppendLine("      ,Dt_Saida = @Dt_Saida")
        sql.AppendLine("      ,Dt_Vencimento = @Dt_Vencimento")
        sql.AppendLine("      ,Fl_FatUnicoCupom = @Fl_FatUnicoCupom")
        sql.AppendLine("      ,Fl_FatVariosCupons = @Fl_FatVariosCupons")
        sql.AppendLine("      ,Fl_NfServicosDeCupom = @Fl_NfServicosDeCupom")
        sql.AppendLine("      ,Hr_Emissao = @Hr_Emissao")
        sql.AppendLine("      ,Ic_Cancelada = @Ic_Cancelada")
        sql.AppendLine("      ,Ic_Concluido = @Ic_Concluido")
        sql.AppendLine("      ,Ic_DestacadoIcmsST = @Ic_DestacadoIcmsST")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,Nm_IdCliente = @Nm_IdCliente")
        sql.AppendLine("      ,Nm_Observacao = @Nm_Observacao")
        ' No_ChecksumPAF is set from the parameter here. Running this statement after
        ' _selectUpDateCheckSumDeRegistroPAFSQL replaces the server-computed checksum with the
        ' bound value.
        sql.AppendLine("      ,No_ChecksumPAF = @No_ChecksumPAF")
        sql.AppendLine("      ,No_CupomFinal = @No_CupomFinal")
        sql.AppendLine("      ,No_Km = @No_Km")
        sql.AppendLine("      ,No_StatusNFe = @No_StatusNFe")
        sql.AppendLine("      ,Tx_Iss = @Tx_Iss")
        sql.AppendLine("      ,Vl_Acrescimo = @Vl_Acrescimo")
        sql.AppendLine("      ,Vl_BasCalIcms = @Vl_BasCalIcms")
        sql.AppendLine("      ,Vl_BasCalIcmsST = @Vl_BasCalIcmsST")
        sql.AppendLine("      ,Vl_BasCalIss = @Vl_BasCalIss")
        sql.AppendLine("      ,Vl_BaseCalculoIcmsStAnterior = @Vl_BaseCalculoIcmsStAnterior")
        sql.AppendLine("      ,Vl_Desconto = @Vl_Desconto")
        sql.AppendLine("      ,Vl_Frete = @Vl_Frete")
        sql.AppendLine("      ,Vl_Icms = @Vl_Icms")
        sql.AppendLine("      ,Vl_IcmsST = @Vl_IcmsST")
        sql.AppendLine("      ,Vl_IcmsStAnterior = @Vl_IcmsStAnterior")
        sql.AppendLine("      ,Vl_IPI = @Vl_IPI")
        sql.AppendLine("      ,Vl_Isentas = @Vl_Isentas")
        sql.AppendLine("      ,Vl_Iss = @Vl_Iss")
        sql.AppendLine("      ,Vl_IssRetido = @Vl_IssRetido")
        sql.AppendLine("      ,Vl_OutrasDespesas = @Vl_OutrasDespesas")
        sql.AppendLine("      ,Vl_Seguro = @Vl_Seguro")
        sql.AppendLine("      ,Vl_SubTrib = @Vl_SubTrib")
        sql.AppendLine("      ,Vl_Total = @Vl_Total")
        sql.AppendLine("      ,Vl_TotalLiquido = @Vl_TotalLiquido")
        sql.AppendLine("      ,Vl_TotProd = @Vl_TotProd")
        sql.AppendLine("      ,Vl_TotSer = @Vl_TotSer")
        sql.AppendLine("      ,Cd_CartaoFidelidade = @Cd_CartaoFidelidade")
        sql.AppendLine("      ,Cd_TipoVenda = @Cd_TipoVenda")
        sql.AppendLine("      ,Cd_Vendedor = @Cd_Vendedor")
        sql.AppendLine("      ,Id_Empenho = @Id_Empenho")
        sql.AppendLine("      ,Dt_LimiteTransmissaoNf = @Dt_LimiteTransmissaoNf")
        sql.AppendLine("      ,Dt_Faturamento = @Dt_Faturamento")
        sql.AppendLine("      ,Ds_SerieComputador =@Ds_SerieComputador")
        sql.AppendLine("      ,No_AndamentoVenda =@No_AndamentoVenda")
        sql.AppendLine("      ,Cd_CaixaOrigem =@Cd_CaixaOrigem")
        sql.AppendLine("      ,Ic_FazerEntrega =@Ic_FazerEntrega")
        sql.AppendLine("      ,No_AndamentoEntrega =@No_AndamentoEntrega")
        sql.AppendLine("      ,No_SenhaChamadaCliente =@No_SenhaChamadaCliente")
        sql.AppendLine("      ,Vl_Entrega =@Vl_Entrega")
        sql.AppendLine("      ,Tx_Desconto =@Tx_Desconto")
        sql.AppendLine("      ,Ic_ParaViagem =@Ic_ParaViagem")
        sql.AppendLine("      ,No_TipoPessoa =@No_TipoPessoa")
        ' Ds_XML is overwritten on every update, so the caller must bind the XML it wants kept
        ' even when only other fields changed.
        sql.AppendLine("      ,Ds_XML = @Ds_XML")
        sql.AppendLine("      ,Ic_Faturado = @Ic_Faturado")
        sql.AppendLine("      ,Ds_MesAnoReferencia = @Ds_MesAnoReferencia")
        sql.AppendLine("      ,Dt_EfetuadoFaturamento = @Dt_EfetuadoFaturamento")
        sql.AppendLine("      ,No_KmAnterior =@No_KmAnterior")
        sql.AppendLine("      ,Qt_MediaKmPorLitro =@Qt_MediaKmPorLitro")
        sql.AppendLine("      ,Qt_KmRodado =@Qt_KmRodado")
        sql.AppendLine("      ,No_Requisicao =@No_Requisicao")
        sql.AppendLine("      ,Nm_Motorista =@Nm_Motorista")
        sql.AppendLine("      ,Ds_Pedido =@Ds_Pedido")
        sql.AppendLine("      ,Nm_Computador =@Nm_Computador")
        sql.AppendLine("      ,No_ModalidadeDoFrete =@No_ModalidadeDoFrete")
        sql.AppendLine("      ,Ds_EspecieDoVolumeTransportado =@Ds_EspecieDoVolumeTransportado")
        sql.AppendLine("      ,Qt_VolumeTransportado =@Qt_VolumeTransportado")
        sql.AppendLine("      ,Qt_PesoLiquido =@Qt_PesoLiquido")
        sql.AppendLine("      ,Qt_PesoBruto =@Qt_PesoBruto")
        sql.AppendLine("      ,Ds_ChaveDaNotaSubstituta =@Ds_ChaveDaNotaSubstituta")
        sql.AppendLine("      ,Cd_Destinatario =@Cd_Destinatario")
        ' If no row matches the key, the UPDATE affects zero rows and raises no error; the caller
        ' can tell only from the affected-row count.
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
        sql.AppendLine("       And No_Nota = @No_Nota")
        Return sql.ToString()
    End Function
    ''' <summary>
    ''' Returns the DELETE for the single note matching all three key columns. A note that does not
    ''' exist deletes zero rows and raises no error.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   NotaSaida")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
        sql.AppendLine("       And No_Nota = @No_Nota")
        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Returns an UPDATE that recomputes No_CheckSumPAF on the server, applying BINARY_CHECKSUM to
    ''' a fixed literal and a chosen subset of the note's columns as stored. It must run after the
    ''' note's values are saved; run before, it hashes the old values. Columns outside the list,
    ''' such as Cd_Caixa, Vl_Desconto, Vl_Frete or Nm_Observacao, can change without altering the
    ''' checksum. A change to any listed column, including Ic_Cancelada or Vl_Total, alters it.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("Update NotaSaida")
        ' The leading string literal is part of every checksum computed here. Changing it, or the
        ' order or set of columns, makes previously stored checksums stop matching a fresh
        ' recomputation of the same row.
        sql.AppendLine("SET    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_Operacao,Cd_Pessoa,Cd_PessoaUsuaria,Cd_TipoNF,Ds_ChaveNfe,Ds_ProtocoloNfe,Dt_Emissao,")
        sql.AppendLine("                                 Dt_Saida, Hr_Emissao, Ic_Cancelada, No_CupomFinal, No_Nota, Tx_Iss, Vl_BasCalIcms, Vl_BasCalIcmsST, ")
        sql.AppendLine("                                 Vl_BasCalIss, Vl_Icms, Vl_IcmsStAnterior, Vl_Isentas, Vl_Iss, Vl_OutrasDespesas, Vl_SubTrib, Vl_Total, ")
        sql.AppendLine("                                 Vl_TotalLiquido,Vl_TotProd,Vl_TotSer)")
        ' This uses the same three-part key and underscore parameter names as the update and
        ' delete texts, so one set of key parameters serves all three.
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
        sql.AppendLine("       And No_Nota = @No_Nota")
        Return sql.ToString()
    End Function
End Class
