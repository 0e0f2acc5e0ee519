' Builds T-SQL text (SQL Server syntax) for reading and numbering outgoing notes. Each function
' only returns a string. The caller must run it and bind the @-named parameters it contains.
' Several functions read a named counter row in SequenciadorGeral and then increment it. Other
' queries derive the next note number or call ticket from existing rows. The main select chains
' its optional filters through a shared WHERE/And flag. The two list filters are passed through
' _filtrarListaNumerica before they are written straight into the text.
Imports BriviLio.ValorCTe
Imports BriviLio.ValorNFe
Imports DFe.Classes
Imports System.Net.Mail
Imports BriviLio.Valor.DFe.Classes
Imports DFe.Utils
Imports BriviLio.Valor.DFe

Partial Friend Class NotaSaidaDALSQL
    Friend Shared Function _consultarSQLSelectIdentificadorNotaSaida() As String
        Dim _Sql As New System.Text.StringBuilder()

        ' The temp table is dropped first so the batch can run again on the same connection, where
        ' a #NoNota left from an earlier run would make SELECT INTO fail.
        _Sql.AppendLine("IF OBJECT_ID('tempdb..#NoNota') IS NOT NULL")
        _Sql.AppendLine("DROP TABLE #NoNota")
        _Sql.AppendLine("")

        _Sql.AppendLine("SELECT IsNull(MAX(No_Nota),0) + 1 As ProximoNo_Nota")
        _Sql.AppendLine("INTO   #NoNota")
        _Sql.AppendLine("FROM   NotaSaida")
        _Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _Sql.AppendLine("       And Cd_TipoNF = @CdTipoNF")
        _Sql.AppendLine("")

        ' Adds the incoming-note candidate as a second row in the same temp table, so the final
        ' Max can compare both sources.
        _Sql.AppendLine("INSERT INTO #NoNota")
        _Sql.AppendLine("SELECT IsNull(MAX(No_Nota),0) + 1 As ProximoNo_Nota")
        _Sql.AppendLine("FROM   NotaEntrada")
        _Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _Sql.AppendLine("       And Cd_TipoNF = @CdTipoNF")
        _Sql.AppendLine("")

        _Sql.AppendLine("SELECT Max(ProximoNo_Nota) As ProximoNo_Nota")
        _Sql.AppendLine("FROM   #NoNota")
        _Sql.AppendLine("")


        Return _Sql.ToString
    End Function

    ''' <summary>
    ''' Reads the Cd_SequencialNota counter with Parametro.No_BD appended as text, then increments
    ''' the counter. The value returned is the one from before the increment. Example: counter 57
    ''' and No_BD 3 concatenate to '573', which converts to 573, and the counter becomes 58.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectSequencialNota() As String
        Dim _Sql As New System.Text.StringBuilder()

        _Sql.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        _Sql.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        _Sql.AppendLine("WHERE  Nm_Atributo = 'Cd_SequencialNota'")

        ' The update runs after the select in the same batch, so the next call reads the following
        ' counter value.
        _Sql.AppendLine("UPDATE SequenciadorGeral ")
        _Sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        _Sql.AppendLine("WHERE  Nm_Atributo = 'Cd_SequencialNota'")

        Return _Sql.ToString()

    End Function

    Friend Shared Function _consultarSequencialNoSenhaChamadaClienteSQLSelect(ByVal CdPessoaUsuaria As Integer) As String

        Dim _Sql As New System.Text.StringBuilder()

        _Sql.AppendLine("Select IsNUll(Max(No_SenhaChamadaCliente),0) + 1 As No_SenhaChamadaCliente")
        _Sql.AppendLine("From   NotaSaida")
        _Sql.AppendLine("Where  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _Sql.AppendLine("       And Convert(Date,NotaSaida.Dt_Emissao) = Convert(Date,GetDate())")

        Return _Sql.ToString()
    End Function

    ''' <summary>
    ''' Reads and increments the Cd_Venda counter inside one transaction. UPDLOCK with HOLDLOCK
    ''' keeps the row locked from the read until COMMIT, so a second run of this batch waits instead
    ''' of reading the same value. The number returned is the one before the increment.
    ''' </summary>
    Friend Shared Function _consultarIdentificadorDaVenda() As String

        Dim _Sql As New System.Text.StringBuilder()

        _Sql.AppendLine("BEGIN TRANSACTION")
        _Sql.AppendLine("Select  SequenciadorGeral.No_Sequencial")
        _Sql.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK)")
        _Sql.AppendLine("WHERE   Nm_Atributo = 'Cd_Venda'")

        _Sql.AppendLine("UPDATE SequenciadorGeral ")
        _Sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        _Sql.AppendLine("WHERE  Nm_Atributo = 'Cd_Venda'")
        _Sql.AppendLine("COMMIT TRANSACTION")

        Return _Sql.ToString()
    End Function

    ''' <summary>
    ''' Uses the same read-then-increment pattern on the Cd_CaixaVenda row, without an explicit
    ''' transaction or lock hints. The caller receives the value before the increment.
    ''' </summary>
    Friend Shared Function _consultarIdentificadorDaCaixaVenda() As String

        Dim _Sql As New System.Text.StringBuilder()

        _Sql.AppendLine("Select  SequenciadorGeral.No_Sequencial")
        _Sql.AppendLine("FROM    SequenciadorGeral")
        _Sql.AppendLine("WHERE   Nm_Atributo = 'Cd_CaixaVenda'")

        _Sql.AppendLine("UPDATE SequenciadorGeral ")
        _Sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        _Sql.AppendLine("WHERE  Nm_Atributo = 'Cd_CaixaVenda'")

        Return _Sql.ToString()
    End Function

    ''' <summary>
    ''' Same read-then-increment pattern on the Cd_Cartao counter row.
    ''' </summary>
    Friend Shared Function _consultarIdentificadorDaCartao() As String

        Dim _Sql As New System.Text.StringBuilder()

        _Sql.AppendLine("Select  SequenciadorGeral.No_Sequencial")
        _Sql.AppendLine("FROM    SequenciadorGeral")
        _Sql.AppendLine("WHERE   Nm_Atributo = 'Cd_Cartao'")

        _Sql.AppendLine("UPDATE SequenciadorGeral ")
        _Sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        _Sql.AppendLine("WHERE  Nm_Atributo = 'Cd_Cartao'")

        Return _Sql.ToString()
    End Function

    ''' <summary>
    ''' Same read-then-increment pattern, here on the counter row named Cd_ReceberAEnviar.
    ''' </summary>
    Friend Shared Function _consultarIdentificadorDaReceberEnvia() As String

        Dim _Sql As New System.Text.StringBuilder()

        _Sql.AppendLine("Select  SequenciadorGeral.No_Sequencial")
        _Sql.AppendLine("FROM    SequenciadorGeral")
        _Sql.AppendLine("WHERE   Nm_Atributo = 'Cd_ReceberAEnviar'")

        _Sql.AppendLine("UPDATE SequenciadorGeral ")
        _Sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        _Sql.AppendLine("WHERE  Nm_Atributo = 'Cd_ReceberAEnviar'")

        Return _Sql.ToString()
    End Function

    ''' <summary>
    ''' Same read-then-increment pattern on the Cd_Remessa counter row.
    ''' </summary>
    Friend Shared Function _consultarIdentificadorDaRemessa() As String

        Dim _Sql As New System.Text.StringBuilder()

        _Sql.AppendLine("Select  SequenciadorGeral.No_Sequencial")
        _Sql.AppendLine("FROM    SequenciadorGeral")
        _Sql.AppendLine("WHERE   Nm_Atributo = 'Cd_Remessa'")

        _Sql.AppendLine("UPDATE SequenciadorGeral ")
        _Sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        _Sql.AppendLine("WHERE  Nm_Atributo = 'Cd_Remessa'")

        Return _Sql.ToString()
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoNF As Integer = 0, Optional ByVal NoNota As Integer = 0,
                                                Optional ByVal DsChaveNfe As String = "", Optional ByVal DsChaveNfeOrigem As String = "",
                                                Optional ByVal DtEmissaoInicial As Date = Nothing, Optional ByVal DtEmissaoFinal As Date = Nothing, Optional ByVal NoStatusNFe As Integer = -1, _
                                                Optional ByVal NmPessoaDestinatario As String = "", Optional ByVal CdCgcCpf As String = "", Optional ByVal IcNotaFiscalPendenteDeEnvioParaSefaz As Boolean = False, _
                                                Optional ByVal IcNotaComXML As Boolean = False, Optional ByVal IcNotaEnviadaValidadaNoSefaz As Boolean = False, Optional ByVal IcFazerEntrega As Integer = -1, _
                                                Optional ByVal DsListNotaSaida As String = "", Optional ByVal DsStatusNFe As String = "", Optional ByVal CdOperacao As Integer = 0, Optional ByVal CdCaixa As Integer = 0, _
                                                Optional ByVal NoTop As Integer = 0) As String
        Dim _Sql As New System.Text.StringBuilder()

        _Sql.AppendLine("SELECT ")

        ' TOP is emitted only for a non-zero NoTop. For example, 50 gives "SELECT Top 50", while 0
        ' returns all matching rows.
        If NoTop <> 0 Then
            _Sql.Append("       Top ").Append(NoTop)
            _Sql.AppendLine()
        End If

        _Sql.AppendLine("       NotaSaida.Cd_PessoaUsuaria,")
        _Sql.AppendLine("       NotaSaida.Cd_TipoNF,")
        _Sql.AppendLine("       NotaSaida.No_Nota,")
        _Sql.AppendLine("       NotaSaida.Cd_Caixa,")
        _Sql.AppendLine("       NotaSaida.Cd_Cfop,")
        _Sql.AppendLine("       NotaSaida.Cd_ContaAReceber,")
        _Sql.AppendLine("       NotaSaida.Cd_Operacao,")
        _Sql.AppendLine("       NotaSaida.Cd_Pessoa,")
        _Sql.AppendLine("       NotaSaida.Cd_SequencialNota,")
        _Sql.AppendLine("       NotaSaida.Cd_Transportador,")
        _Sql.AppendLine("       NotaSaida.Cd_Veiculo,")
        _Sql.AppendLine("       NotaSaida.Ds_ChaveNfe,")
        _Sql.AppendLine("       NotaSaida.Ds_ChaveNfeOrigem,")
        _Sql.AppendLine("       NotaSaida.Ds_ImpostoIBPT,")
        _Sql.AppendLine("       NotaSaida.Ds_LoteSefaz,")
        _Sql.AppendLine("       NotaSaida.Ds_MotivoRejeicao,")
        _Sql.AppendLine("       NotaSaida.Ds_ProtocoloCancelamento,")
        _Sql.AppendLine("       NotaSaida.Ds_ProtocoloNfe,")
        _Sql.AppendLine("       NotaSaida.Dt_Emissao,")
        ' When Dt_Saida is NULL, the emission date is reported in its place.
        _Sql.AppendLine("       IsNull(NotaSaida.Dt_Saida,NotaSaida.Dt_Emissao) As Dt_Saida,")
        _Sql.AppendLine("       NotaSaida.Dt_Vencimento,")
        _Sql.AppendLine("       NotaSaida.Fl_FatUnicoCupom,")
        _Sql.AppendLine("       NotaSaida.Fl_FatVariosCupons,")
        _Sql.AppendLine("       NotaSaida.Fl_NfServicosDeCupom,")
        _Sql.AppendLine("       NotaSaida.Hr_Emissao,")
        _Sql.AppendLine("       NotaSaida.Ic_Cancelada,")
        _Sql.AppendLine("       NotaSaida.Ic_Concluido,")
        _Sql.AppendLine("       NotaSaida.Ic_DestacadoIcmsST,")
        _Sql.AppendLine("       NotaSaida.Ic_Sincronizado,")
        _Sql.AppendLine("       NotaSaida.Nm_IdCliente,")
        _Sql.AppendLine("       NotaSaida.Nm_Observacao,")
        _Sql.AppendLine("       NotaSaida.No_ChecksumPAF,")
        _Sql.AppendLine("       NotaSaida.No_CupomFinal,")
        _Sql.AppendLine("       NotaSaida.No_Km,")
        _Sql.AppendLine("       NotaSaida.No_StatusNFe,")
        _Sql.AppendLine("       NotaSaida.Tx_Iss,")
        _Sql.AppendLine("       NotaSaida.Vl_Acrescimo,")
        _Sql.AppendLine("       NotaSaida.Vl_BasCalIcms,")
        _Sql.AppendLine("       NotaSaida.Vl_BasCalIcmsST,")
        _Sql.AppendLine("       NotaSaida.Vl_BasCalIss,")
        _Sql.AppendLine("       NotaSaida.Vl_BaseCalculoIcmsStAnterior,")
        _Sql.AppendLine("       NotaSaida.Vl_Desconto,")
        _Sql.AppendLine("       NotaSaida.Vl_Frete,")
        _Sql.AppendLine("       NotaSaida.Vl_Icms,")
        _Sql.AppendLine("       NotaSaida.Vl_IcmsST,")
        _Sql.AppendLine("       NotaSaida.Vl_IcmsStAnterior,")
        _Sql.AppendLine("       NotaSaida.Vl_IPI,")
        _Sql.AppendLine("       NotaSaida.Vl_Isentas,")
        _Sql.AppendLine("       NotaSaida.Vl_Iss,")
        _Sql.AppendLine("       NotaSaida.Vl_IssRetido,")
        _Sql.AppendLine("       NotaSaida.Vl_OutrasDespesas,")
        _Sql.AppendLine("       NotaSaida.Vl_Seguro,")
        _Sql.AppendLine("       NotaSaida.Vl_SubTrib,")
        _Sql.AppendLine("       NotaSaida.Vl_Total,")
        _Sql.AppendLine("       NotaSaida.Vl_TotalLiquido,")
        _Sql.AppendLine("       NotaSaida.Vl_TotProd,")
        _Sql.AppendLine("       NotaSaida.Vl_TotSer,")
        _Sql.AppendLine("       NotaSaida.Cd_CartaoFidelidade,")
        _Sql.AppendLine("       NotaSaida.Cd_TipoVenda,")
        _Sql.AppendLine("       NotaSaida.Cd_Vendedor,")
        _Sql.AppendLine("       NotaSaida.Id_Empenho,")
        _Sql.AppendLine("       NotaSaida.Dt_LimiteTransmissaoNf,")
        _Sql.AppendLine("       NotaSaida.Dt_Faturamento,")
        _Sql.AppendLine("       NotaSaida.Ds_SerieComputador,")
        _Sql.AppendLine("       NotaSaida.No_AndamentoVenda,")
        _Sql.AppendLine("       NotaSaida.Cd_CaixaOrigem,")
        _Sql.AppendLine("       NotaSaida.Ic_FazerEntrega,")
        _Sql.AppendLine("       NotaSaida.No_AndamentoEntrega,")
        _Sql.AppendLine("       NotaSaida.No_SenhaChamadaCliente,")
        _Sql.AppendLine("       NotaSaida.Vl_Entrega,")
        _Sql.AppendLine("       NotaSaida.Tx_Desconto,")
        _Sql.AppendLine("       NotaSaida.Ic_ParaViagem,")
        _Sql.AppendLine("       NotaSaida.No_TipoPessoa,")
        _Sql.AppendLine("       NotaSaida.Ds_XML,")
        _Sql.AppendLine("       NotaSaida.Ic_Faturado,")
        _Sql.AppendLine("       NotaSaida.Ds_MesAnoReferencia,")
        _Sql.AppendLine("       NotaSaida.Dt_EfetuadoFaturamento,")
        _Sql.AppendLine("       NotaSaida.No_KmAnterior,")
        _Sql.AppendLine("       NotaSaida.Qt_MediaKmPorLitro,")
        _Sql.AppendLine("       NotaSaida.Qt_KmRodado,")
        _Sql.AppendLine("       NotaSaida.No_Requisicao,")
        _Sql.AppendLine("       NotaSaida.Nm_Motorista,")
        _Sql.AppendLine("       NotaSaida.Ds_Pedido,")
        _Sql.AppendLine("       NotaSaida.Nm_Computador,")
        _Sql.AppendLine("       NotaSaida.No_ModalidadeDoFrete,")
        _Sql.AppendLine("       NotaSaida.Ds_EspecieDoVolumeTransportado,")
        _Sql.AppendLine("       NotaSaida.Qt_VolumeTransportado,")
        _Sql.AppendLine("       NotaSaida.Qt_PesoLiquido,")
        _Sql.AppendLine("       NotaSaida.Qt_PesoBruto,")
        _Sql.AppendLine("       NotaSaida.Ds_ChaveDaNotaSubstituta,")
        _Sql.AppendLine("       NotaSaida.Cd_Destinatario,")
        _Sql.AppendLine("       Transportador.Nm_Pessoa As Nm_Transportador,")
        _Sql.AppendLine("       Bairro.Nm_Bairro,")
        ' Turns operation codes into labels. Any code not listed, such as 13, falls to Else and
        ' shows as 'VENDA', the same as code 10.
        _Sql.AppendLine("       Case NotaSaida.Cd_Operacao When 0 Then 'OPERACAO INDEFINIDA'")
        _Sql.AppendLine("                                  When 10 Then 'VENDA'")
        _Sql.AppendLine("                                  When 11 Then 'VENDA IMOBILIZADO'")
        _Sql.AppendLine("                                  When 12 Then 'TRANSFERENCIA FILIAL'")
        _Sql.AppendLine("                                  When 30 Then 'DEVOLUCAO COMPRA'")
        _Sql.AppendLine("                                  When 31 Then 'DEVOLUCAO COMODATO'")
        _Sql.AppendLine("                                  When 32 Then 'DEV.MERC.REC.P/DEMON.'")
        _Sql.AppendLine("                                  When 33 Then 'DEV.REMESSA GARANTIA'")
        _Sql.AppendLine("                                  When 34 Then 'DEV.MERC.RECEBIDA EM CONSIGNACAO'")
        _Sql.AppendLine("                                  When 35 Then 'NOTA COMPLEMENTAR'")
        _Sql.AppendLine("                                  When 81 Then 'BONIF.DOACAO OU BRINDE'")
        _Sql.AppendLine("                                  When 90 Then 'OUTRAS SAIDAS'")
        _Sql.AppendLine("                                  When 91 Then 'EMIS.DOC.FISCAL OPER.TAMBEM REGISTRADA EM ECF'")
        _Sql.AppendLine("                                  When 92 Then 'REMESSA P/CONSERTO'")
        _Sql.AppendLine("                                  When 93 Then 'RECLAMACAO GARANTIA'")
        _Sql.AppendLine("                                  When 94 Then 'FATUR.DECORRENTE DE VENDA PARA ENTREGA FUTURA'")
        _Sql.AppendLine("                                  When 95 Then 'REMESSA MERC.EM CONSIGNACAO'")
        _Sql.AppendLine("                                  When 96 Then 'RESTITUICAO DE ICMS ST ASPECTO QUANTITATIVO'")
        _Sql.AppendLine("                                  When 97 Then 'COMPLEMENTO DE ICMS ST ASPECTO QUANTITATIVO'")
        _Sql.AppendLine("                                  When 98 Then 'RETORNO DE MERCADORIA'")
        _Sql.AppendLine("                                  When 99 Then 'SUBSTITUIÇÃO EM GARANTIA'")
        _Sql.AppendLine("                                  When 100 Then 'COMODATO'")
        _Sql.AppendLine("                                  Else 'VENDA' End As Ds_Operacao,")
        ' Codes other than 0, 1 and 2, including NULL, give an empty label.
        _Sql.AppendLine("       Case NotaSaida.Ic_DestacadoIcmsST When 0 Then 'EMITIDA ANTES IMPLEMENTACAO' When 1 Then 'NAO FOI DESTACADO ICM SST' When 2 Then 'FOI DESTACADO ICM SST' Else '' End As Ds_DestacadoIcmsST,")
        ' Status 3 and any unlisted value give an empty label. Only 0, 1, 2, 4 and 5 have text.
        _Sql.AppendLine("       Case NotaSaida.No_StatusNFe When 0 Then 'STATUS NFE A ENVIAR' When 1 Then 'STATUS NFE VALIDADA A IMPRIMIR' When 2 Then 'STATUS NFE CANCELADA' When 4 Then 'STATUS NFE VALIDADA IMPRESSA' When 5 Then 'STATUS NFE INUTILIZADA' Else '' End As Ds_StatusNFe,")
        ' Styles 103 and 114 give dd/mm/yyyy and hh:mi:ss:mmm, joined by a space. The result is
        ' NULL when the note has no matching Caixa row.
        _Sql.AppendLine("       Convert(Varchar,Caixa.Dt_Abertura,103) + ' ' + Convert(Varchar,Caixa.Hr_Abertura,114) As Ds_Abertura,")
        _Sql.AppendLine("       Caixa.No_Sequencial,")
        _Sql.AppendLine("       Caixa.Dt_Abertura,")
        _Sql.AppendLine("       Pessoa.Nm_Pessoa,")
        _Sql.AppendLine("       Pessoa.Cd_CgcCpf,")
        _Sql.AppendLine("       Pessoa.Cd_IEstRg,")
        _Sql.AppendLine("       PessoaCaixa.Nm_Pessoa As Nm_PessoaCaixa,")
        _Sql.AppendLine("       Veiculo.Nm_IdCliente As Nm_ClienteVeiculo,")
        _Sql.AppendLine("       TipoNF.Ds_TipoNF,")
        _Sql.AppendLine("       ContaAReceber.Dt_Vencimento As Dt_VencimentoContaAReceber,")
        _Sql.AppendLine("       PessoaVendedor.Nm_Pessoa As Nm_PessoaVendedor,")
        ' A correlated count of the item rows that share the note's three-part key (user, type,
        ' number). A note without items gives 0.
        _Sql.AppendLine("       (Select Count(No_Nota)")
        _Sql.AppendLine("        From   ItemNotaSaida")
        _Sql.AppendLine("               Where ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        _Sql.AppendLine("                     And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        _Sql.AppendLine("                     And ItemNotaSaida.No_Nota = NotaSaida.No_Nota) As Qt_ItensNota,")
        ' BINARY_CHECKSUM(*) covers every column of every table in the FROM clause, so a change in
        ' a joined row such as Pessoa also changes this value.
        _Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _Sql.AppendLine("FROM   NotaSaida")
        ' This is the only inner join, so only notes whose type exists in TipoNF for the same user
        ' are returned. The other joins are LEFT, so a missing cash register, person, vehicle,
        ' receivable or seller leaves NULL columns instead of dropping the note.
        _Sql.AppendLine("       INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        _Sql.AppendLine("                  And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        _Sql.AppendLine("       LEFT JOIN Caixa On Caixa.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        _Sql.AppendLine("                 And Caixa.Cd_Caixa = NotaSaida.Cd_Caixa")
        _Sql.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = NotaSaida.Cd_Pessoa")
        _Sql.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        ' The cashier is reached through Caixa.Cd_Funcionario, so these columns are NULL whenever
        ' the Caixa join found nothing.
        _Sql.AppendLine("       LEFT JOIN Pessoa As PessoaCaixa On PessoaCaixa.Cd_Pessoa = Caixa.Cd_Funcionario")
        _Sql.AppendLine("       LEFT JOIN Pessoa As Transportador On Transportador.Cd_Pessoa = NotaSaida.Cd_Transportador")
        _Sql.AppendLine("       LEFT JOIN Veiculo On Veiculo.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        _Sql.AppendLine("                 And Veiculo.Cd_Veiculo = NotaSaida.Cd_Veiculo")
        _Sql.AppendLine("       LEFT JOIN ContaAReceber On ContaAReceber.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        _Sql.AppendLine("       " & vbTab & "                      And ContaAReceber.Cd_ContaAReceber = NotaSaida.Cd_ContaAReceber")
        _Sql.AppendLine("       LEFT JOIN Pessoa As PessoaVendedor  On PessoaVendedor.Cd_Pessoa = NotaSaida.Cd_Vendedor")

        ' _Where starts False. The first active filter writes WHERE and sets the flag, and each
        ' later filter writes And. Example: CdPessoaUsuaria 5 and NoNota 10 give "WHERE
        ' NotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria And NotaSaida.No_Nota=@NoNota". A new filter
        ' block must follow the same check to keep the SQL valid.
        Dim _Where As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not _Where Then
                _Sql.AppendLine("WHERE    ")
                _Where = True
            Else
                _Sql.AppendLine("         And ")
            End If
            _Sql.AppendLine("NotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdTipoNF <> 0 Then
            If Not _Where Then
                _Sql.AppendLine("WHERE    ")
                _Where = True
            Else
                _Sql.AppendLine("         And ")
            End If
            _Sql.AppendLine("NotaSaida.Cd_TipoNF=@CdTipoNF")
        End If

        If NoNota <> 0 Then
            If Not _Where Then
                _Sql.AppendLine("WHERE    ")
                _Where = True
            Else
                _Sql.AppendLine("         And ")
            End If
            _Sql.AppendLine("NotaSaida.No_Nota=@NoNota")
        End If

        ' LIKE is compared against the upper-cased key, so the bound @DsChaveNfe must be upper
        ' case and carry any % wildcards itself. A whitespace-only argument counts as empty
        ' because of Trim.
        If DsChaveNfe.Trim <> "" Then
            If Not _Where Then
                _Sql.AppendLine("WHERE    ")
                _Where = True
            Else
                _Sql.AppendLine("         And ")
            End If
            _Sql.AppendLine("Upper(NotaSaida.Ds_ChaveNfe) Like @DsChaveNfe")
        End If

        ' Same rule as the key filter above: upper-case the bound value, and supply any wildcards
        ' in it.
        If DsChaveNfeOrigem.Trim <> "" Then
            If Not _Where Then
                _Sql.AppendLine("WHERE    ")
                _Where = True
            Else
                _Sql.AppendLine("         And ")
            End If
            _Sql.AppendLine("Upper(NotaSaida.Ds_ChaveNfeOrigem) Like @DsChaveNfeOrigem")
        End If

        ' Both dates must be set; if only one is given, no date filter is added. Dt_Emissao is cut
        ' to a date before BETWEEN, so a note issued at 23:59 on the final date is included.
        If DtEmissaoInicial <> Nothing And DtEmissaoFinal <> Nothing Then
            If Not _Where Then
                _Sql.AppendLine("WHERE    ")
                _Where = True
            Else
                _Sql.AppendLine("         And ")
            End If
            _Sql.AppendLine("Convert(Date,NotaSaida.Dt_Emissao) Between @DtEmissaoInicial And @DtEmissaoFinal")
        End If

        If NoStatusNFe <> -1 Then
            ' The value 12 selects statuses 1 or 4, written into the text as literals, so
            ' @NoStatusNFe needs no binding in that case. Any other value except -1, including 0,
            ' is matched exactly through the parameter.
            If NoStatusNFe = 12 Then
                If Not _Where Then
                    _Sql.AppendLine("WHERE    ")
                    _Where = True
                Else
                    _Sql.AppendLine("         And ")
                End If
                _Sql.Append("(NotaSaida.No_StatusNFe= ").Append(1)
                _Sql.Append(" Or NotaSaida.No_StatusNFe = ").Append(4).Append(")")
            Else
                If Not _Where Then
                    _Sql.AppendLine("WHERE    ")
                    _Where = True
                Else
                    _Sql.AppendLine("         And ")
                End If
                _Sql.AppendLine("NotaSaida.No_StatusNFe=@NoStatusNFe")
            End If
        End If

        ' LIKE lets the caller put wildcards in @NmPessoaDestinatario. Pessoa comes from a LEFT
        ' JOIN, so notes without a recipient never match.
        If NmPessoaDestinatario.Trim <> "" Then
            If Not _Where Then
                _Sql.AppendLine("WHERE    ")
                _Where = True
            Else
                _Sql.AppendLine("         And ")
            End If
            _Sql.AppendLine("Pessoa.Nm_Pessoa Like @NmPessoaDestinatario")
        End If

        ' This value is compared without Trim, so a string of spaces still adds an exact-match
        ' clause.
        If CdCgcCpf <> "" Then
            If Not _Where Then
                _Sql.AppendLine("WHERE    ")
                _Where = True
            Else
                _Sql.AppendLine("         And ")
            End If
            _Sql.AppendLine("Pessoa.Cd_CgcCpf = @CdCgcCpf")
        End If

        'NF a enviar 
        If IcNotaFiscalPendenteDeEnvioParaSefaz Then
            If Not _Where Then
                _Sql.AppendLine("WHERE    ")
                _Where = True
            Else
                _Sql.AppendLine("         And ")
            End If
            ' The threshold is a literal, so this needs no parameter. Notes with No_AndamentoVenda
            ' of 2 or more match, and NULL never matches.
            _Sql.Append("NotaSaida.No_AndamentoVenda >= ").Append(2)
            _Sql.AppendLine("")
        End If

        ' Keeps only notes that have a stored XML.
        If IcNotaComXML Then
            If Not _Where Then
                _Sql.AppendLine("WHERE    ")
                _Where = True
            Else
                _Sql.AppendLine("         And ")
            End If
            _Sql.AppendLine("Not NotaSaida.Ds_XML Is NULL")
        End If

        If IcNotaEnviadaValidadaNoSefaz Then
            If Not _Where Then
                _Sql.AppendLine("WHERE    ")
                _Where = True
            Else
                _Sql.AppendLine("         And ")
            End If
            ' Statuses 1 and 4 are the validated invoices, printed or not.
            _Sql.AppendLine("(NotaSaida.No_StatusNFe = 1 Or NotaSaida.No_StatusNFe = 4)")
        End If

        ' -1 turns this filter off. IsNull maps NULL to 0, so passing 0 also returns notes whose
        ' flag was never set.
        If IcFazerEntrega <> -1 Then
            If Not _Where Then
                _Sql.AppendLine("WHERE    ")
                _Where = True
            Else
                _Sql.AppendLine("         And ")
            End If
            _Sql.AppendLine("IsNull(NotaSaida.Ic_FazerEntrega,0) = @IcFazerEntrega")
        End If

        'Condição para buscar varias notas
        If (DsListNotaSaida <> String.Empty) Then
            If Not _Where Then
                _Sql.AppendLine("WHERE    ")
                _Where = True
            Else
                _Sql.AppendLine("         And ")
            End If
            ' The filtered list goes straight into the text. AppendLine puts a line break after
            ' "In(", which SQL ignores, and the closing parenthesis is appended after the list.
            ' Example: "12,15" yields "No_Nota In(" then "12,15)".
            _Sql.AppendLine("NotaSaida.No_Nota In(").Append(_filtrarListaNumerica(DsListNotaSaida)).Append(")")
        End If

        'Condição para buscar status nota fiscal.
        If (DsStatusNFe <> String.Empty) Then
            If Not _Where Then
                _Sql.AppendLine("WHERE    ")
                _Where = True
            Else
                _Sql.AppendLine("         And ")
            End If
            ' No parentheses are added here, so DsStatusNFe must bring its own. For example,
            ' "(1,4)" gives "No_StatusNFe In (1,4)", since the filter keeps parentheses.
            _Sql.Append("NotaSaida.No_StatusNFe In ").Append(_filtrarListaNumerica(DsStatusNFe))
            _Sql.AppendLine("")
        End If

        If CdOperacao <> 0 Then
            If Not _Where Then
                _Sql.AppendLine("WHERE    ")
                _Where = True
            Else
                _Sql.AppendLine("         And ")
            End If
            ' 0 means no operation filter, so operation code 0 itself can never be selected
            ' through this argument.
            _Sql.AppendLine("NotaSaida.Cd_Operacao =@CdOperacao")
        End If

        If CdCaixa <> 0 Then
            If Not _Where Then
                _Sql.AppendLine("WHERE    ")
                _Where = True
            Else
                _Sql.AppendLine("         And ")
            End If
            ' 0 means no cash-register filter.
            _Sql.AppendLine("NotaSaida.Cd_Caixa =@CdCaixa")
        End If

        Return _Sql.ToString
    End Function

    'Mantém apenas dígitos, vírgulas, espaços, parênteses e sinal negativo de uma lista numérica
    Private Shared Function _filtrarListaNumerica(ByVal Valor As String) As String
        ' Characters outside the allowed set are dropped, not rejected. For example, "(1,4)x"
        ' becomes "(1,4)". An empty input returns an empty string, and the output can only contain
        ' digits, commas, spaces, parentheses and minus signs.
        Dim _Resultado As New System.Text.StringBuilder()
        For Each _Caractere As Char In Valor
            If (_Caractere >= "0"c AndAlso _Caractere <= "9"c) OrElse _Caractere = ","c OrElse _Caractere = " "c OrElse _Caractere = "("c OrElse _Caractere = ")"c OrElse _Caractere = "-"c Then
                _Resultado.Append(_Caractere)
            End If
        Next
        Return _Resultado.ToString()
    End Function
End Class
