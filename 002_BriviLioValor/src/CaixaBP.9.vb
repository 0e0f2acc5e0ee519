' Cash-register (caixa) operations for CaixaBP, all running on the shared BDados connection. One
' method writes a card payment reported by a SiTef POS log back into an existing receipt and its
' TEF transaction record. The remaining methods fetch caixa report data through an ICaixaDAL built
' by FabricaDeDados. Every method opens BDados first and closes it in its Finally block, so each
' call is self-contained and the connection is closed on success and on error alike. Reader-based
' methods turn DBNull columns into an empty string, zero or Nothing, so callers never see DBNull.
Imports BriviLio.Valor.Comum.Dados
Imports BriviLio.Valor.Comum.Dados.FabricaDeDados
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum.Excecao
Imports BriviLio.Valor.Comum.Util
Imports DFe.Classes

Partial Public Class CaixaBP

#Region "Métodos"

    ''' <summary>
    ''' Runs in two stages on one open connection. It first loads the receipt identified by the user
    ''' and NoRecebimento of TransacaoTEF, overwrites its payment fields from the POS log and saves
    ''' it. It then loads the TEF transaction with the same NoTransacaoTEF, fills it from the log,
    ''' marks it Concluída and saves it. If the first save fails, the second stage is not reached.
    ''' The connection is still closed, and the exception reaches the caller.
    ''' </summary>
    Public Sub AlterarRecebimentoPOSComBaseNoArquivo(TransacaoTEF As TransacaoTEFBO, LogSitefPosBO As LogSitefPosBO)
        Try
            Me.BDados.AbrirConexao()
            Dim oRecebimentoBO As New RecebimentoBO(Me.BDados)
            With oRecebimentoBO
                .CdPessoaUsuaria = TransacaoTEF.CdPessoaUsuaria
                .NoRecebimento = TransacaoTEF.NoRecebimento
                ' _consultar loads the stored row first, so fields not set below keep their
                ' current database values when _alterar writes the record back.
                ._consultar()

                .TpDocDebito = Enumerador.TipoDocumentoDebito.RecebimentoDeVenda 'Cartão de crédito
                ' The generic TEF receipt type is looked up per user. The literal 5 is passed
                ' through as it stands.
                .CdTipoRecebimento = Me._TipoRecebimentoBP._obterTipoRecebimentoGenericoTEF(TransacaoTEF.CdPessoaUsuaria, 5)
                ' This NSUHOST value is replaced further down by CODAUTORIZACAO, so the receipt
                ' ends up storing the authorization code.
                .DsAutorizacao = LogSitefPosBO.NSUHOST

                ' Aparentemente, status da transação não tem retorno de valores. 
                .VlRecebimento = Math.Round((LogSitefPosBO.VALOR / 100), 2)
                ' VALOR is read as hundredths, so both amounts come from the same division. For
                ' example, a VALOR of 1990 gives 19.9.
                .VlAmortizacao = Math.Round((LogSitefPosBO.VALOR / 100), 2)
                ' Only the date part of the current day is kept for both receipt and posting
                ' dates, so they carry no time of day.
                .DtRecebimento = DateAndTime.Now.Date
                .DtLancamento = DateAndTime.Now.Date
                .CdCaixa = TransacaoTEF.CdCaixa
                ' Converted to Long to fit the receipt's field. A non-numeric NoTransacao would
                ' make this conversion throw.
                .NoTransacao = CType(TransacaoTEF.NoTransacao, Long)
                .IcTransacaoTEF = True ' TRUE
                .DsAutorizacao = LogSitefPosBO.CODAUTORIZACAO ' Status["DadosAutomação"]
                .NmIdDocumentoRec = CType(TransacaoTEF.NoTransacaoTEF, String)

                ' Alterando a cobrança com todos os dados. A Transação Já deve estar sendo Iniciada
                ._alterar()
            End With

            ' Alterar Comum.TransacaoTEF
            Dim oTransacaoTEFBO As New TransacaoTEFBO(Me.BDados)
            With oTransacaoTEFBO
                ' The TEF record is keyed by the log's CdPessoaUsuaria, while the receipt above
                ' used the one from TransacaoTEF. Both must refer to the same user for the correct
                ' row to be loaded.
                .CdPessoaUsuaria = LogSitefPosBO.CdPessoaUsuaria
                .NoTransacaoTEF = TransacaoTEF.NoTransacaoTEF
                ._consultar()

                .NmRede = LogSitefPosBO.REDEAUT
                .NmBandeira = LogSitefPosBO.BANDEIRA

                .NoOrigemTransacao = OrigemTransacaoTEF.SiTefPos
                ' Unlike the receipt, the TEF record keeps the host NSU in NoTransacao.
                .NoTransacao = LogSitefPosBO.NSUHOST

                ' The authorization code is only replaced when the log has one. Otherwise the
                ' value loaded by _consultar stays.
                If LogSitefPosBO.CODAUTORIZACAO IsNot Nothing Then .DsAutorizacao = LogSitefPosBO.CODAUTORIZACAO

                ' Hora deste lançamento (Data vem como 'yyyyMMddHHmmss')
                .HrTransacaoHost = New DateTime(LogSitefPosBO.DATAHORASITEF.Substring(0, 4), LogSitefPosBO.DATAHORASITEF.Substring(4, 2), LogSitefPosBO.DATAHORASITEF.Substring(6, 2), LogSitefPosBO.DATAHORASITEF.Substring(8, 2), LogSitefPosBO.DATAHORASITEF.Substring(10, 2), LogSitefPosBO.DATAHORASITEF.Substring(12, 2))
                ' If the host's year is earlier than the current year, the year is replaced by the
                ' current one. Month, day and time are kept, so only the year changes.
                If .HrTransacaoHost.Year < DateAndTime.Now.Year Then .HrTransacaoHost = New DateTime(DateAndTime.Now.Year, LogSitefPosBO.DATAHORASITEF.Substring(4, 2), LogSitefPosBO.DATAHORASITEF.Substring(6, 2), LogSitefPosBO.DATAHORASITEF.Substring(8, 2), LogSitefPosBO.DATAHORASITEF.Substring(10, 2), LogSitefPosBO.DATAHORASITEF.Substring(12, 2))

                .HrTransacaoLocal = DateAndTime.Now
                ' NUMPARC feeds both the installment type and the installment count.
                .NoTipoParcelamento = LogSitefPosBO.NUMPARC
                .QtParcelas = LogSitefPosBO.NUMPARC
                ' Hora que o TEF Server fez a troca de mensagens
                .DtTransacao = New DateTime(LogSitefPosBO.DATAHORASITEF.Substring(0, 4), LogSitefPosBO.DATAHORASITEF.Substring(4, 2), LogSitefPosBO.DATAHORASITEF.Substring(6, 2), LogSitefPosBO.DATAHORASITEF.Substring(8, 2), LogSitefPosBO.DATAHORASITEF.Substring(10, 2), LogSitefPosBO.DATAHORASITEF.Substring(12, 2))
                ' Applies the same year correction as HrTransacaoHost, so the two fields stay
                ' consistent.
                If .DtTransacao.Year < DateAndTime.Now.Year Then .DtTransacao = New DateTime(DateAndTime.Now.Year, LogSitefPosBO.DATAHORASITEF.Substring(4, 2), LogSitefPosBO.DATAHORASITEF.Substring(6, 2), LogSitefPosBO.DATAHORASITEF.Substring(8, 2), LogSitefPosBO.DATAHORASITEF.Substring(10, 2), LogSitefPosBO.DATAHORASITEF.Substring(12, 2))
                ' The card BIN is only set when the log carries a masked PAN. Otherwise the value
                ' loaded from the database is kept.
                If LogSitefPosBO.PANCARTAOMASCARADO IsNot Nothing Then
                    If LogSitefPosBO.PANCARTAOMASCARADO.IndexOf("*") <> -1 Then
                        ' With a mask, the BIN is everything before the first asterisk. For
                        ' example, "123456****9999" gives "123456".
                        .NoBinCartao = LogSitefPosBO.PANCARTAOMASCARADO.Split("*"c)(0)
                    Else
                        ' Without an asterisk, the first four characters are taken. A PAN shorter
                        ' than four characters would make Substring throw.
                        .NoBinCartao = LogSitefPosBO.PANCARTAOMASCARADO.Substring(0, 4)
                    End If

                End If

                ' Same hundredths conversion as the receipt amount, so VlTransacao matches
                ' VlRecebimento.
                .VlTransacao = Math.Round((LogSitefPosBO.VALOR / 100), 2)
                .NoTipoTransacao = 1
                ' Setting the progress to Concluída marks this TEF transaction as finished once
                ' _alterar saves it.
                .NoAndamentoTransacaoTEF = AndamentoTransacaoTEF.Concluída
                ' Links the TEF record to the receipt saved above and copies the abastecimento and
                ' caixa from the incoming TransacaoTEF, not from the loaded row.
                .NoRecebimento = TransacaoTEF.NoRecebimento

                .CdAbastecimento = TransacaoTEF.CdAbastecimento
                .CdCaixa = TransacaoTEF.CdCaixa

                ' Não terá como o sistema se lembrar do cód. do abastecimento
                ._alterar()
            End With
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Returns "code,name" from the first row found for the caixa. If no row is found, the result
    ''' is an empty string. A null code gives ",name", and a null name gives just the code. For
    ''' example, code 12 with a null name returns "12".
    ''' </summary>
    Public Function ObterNomeEUsuarioDoCaixa(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As String
        Dim oCaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim ret As String = String.Empty

        Try
            Me.BDados.AbrirConexao()

            ' The reader stays open while its first row is read. The Finally block below closes it
            ' whatever happens.
            dr = oCaixaDAL._obterNomeEUsuarioDoCaixa(Me.BDados, CdPessoaUsuaria, CdCaixa)

            If dr.Read Then
                ' Each column is tested separately, so a null in one column does not stop the
                ' other from being read.
                If Not dr("Cd_Funcionario") Is DBNull.Value Then
                    ret = CType(dr("Cd_Funcionario"), String)
                End If
                If Not dr("Nm_Funcionario") Is DBNull.Value Then
                    ' The name is appended to whatever ret already holds, with a comma as the
                    ' separator.
                    ret = CType(ret + ("," + dr("Nm_Funcionario")), String)
                End If
            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Returns the DAL's date for the user's most recent caixa directly. The Finally block still
    ''' closes the connection after that value is obtained.
    ''' </summary>
    Public Function ObterDataDoUltimoCaixa(ByVal CdPessoaUsuaria As Integer) As Date
        Dim oCaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim ret As String = String.Empty

        Try
            Me.BDados.AbrirConexao()

            Return oCaixaDAL._obterDataDoUltimoCaixa(Me.BDados, CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Builds one ItensVendidosVO for each row of products sold in the caixa. FlVendBomba is passed
    ''' to the DAL query unchanged. If the query returns no rows, the result is an empty list, not
    ''' Nothing.
    ''' </summary>
    Public Function ConsultarProdutosVendidos(CdPessoaUsuaria As Integer, CdCaixa As Integer, FlVendBomba As Boolean) As List(Of ItensVendidosVO)
        Dim oCaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim dr As Common.DbDataReader
        Dim oListaItensVendidos As New List(Of ItensVendidosVO)

        Try
            Me.BDados.AbrirConexao()

            ' If the DAL call throws, dr is still Nothing. The null check in Finally then skips
            ' Close.
            dr = oCaixaDAL._consultarProdutosVendidos(Me.BDados, CdPessoaUsuaria, CdCaixa, FlVendBomba)

            While dr.Read
                Dim oItensVendidosVO As New ItensVendidosVO

                With oItensVendidosVO
                    ' Null text columns become "", and null numeric columns become 0, so totals
                    ' can be summed without null checks.
                    If dr("NmGrupoProduto") IsNot DBNull.Value Then .NmGrupoProduto = dr("NmGrupoProduto") Else .NmGrupoProduto = ""
                    If dr("NmProduto") IsNot DBNull.Value Then .NmProduto = dr("NmProduto") Else .NmProduto = ""
                    If dr("CdProduto") IsNot DBNull.Value Then .CdProduto = dr("CdProduto") Else .CdProduto = 0
                    If dr("QtUnidade") IsNot DBNull.Value Then .QtUnidade = dr("QtUnidade") Else .QtUnidade = 0
                    If dr("VlUnitVenda") IsNot DBNull.Value Then .VlUnitVenda = dr("VlUnitVenda") Else .VlUnitVenda = 0
                    If dr("VlUnitTabela") IsNot DBNull.Value Then .VlUnitTabela = dr("VlUnitTabela") Else .VlUnitTabela = 0
                    If dr("VlTotal") IsNot DBNull.Value Then .VlTotal = dr("VlTotal") Else .VlTotal = 0
                End With
                oListaItensVendidos.Add(oItensVendidosVO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Here the reader is closed before the connection, the reverse of the order used in
            ' the methods above.
            If dr IsNot Nothing Then
                dr.Close()
            End If
            Me.BDados.FecharConexao()
        End Try
        Return oListaItensVendidos
    End Function

    ''' <summary>
    ''' Uses the same column-to-VO mapping as ConsultarProdutosVendidos but a different DAL query,
    ''' and it has no pump flag. This lets both lists be handled as the same type.
    ''' </summary>
    Public Function ConsultarServicosVendidos(CdPessoaUsuaria As Integer, CdCaixa As Integer) As List(Of ItensVendidosVO)
        Dim oCaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim dr As Common.DbDataReader
        Dim oListaItensVendidos As New List(Of ItensVendidosVO)

        Try
            Me.BDados.AbrirConexao()

            dr = oCaixaDAL._consultarServicosVendidos(Me.BDados, CdPessoaUsuaria, CdCaixa)

            While dr.Read
                Dim oItensVendidosVO As New ItensVendidosVO

                With oItensVendidosVO
                    If dr("NmGrupoProduto") IsNot DBNull.Value Then .NmGrupoProduto = dr("NmGrupoProduto") Else .NmGrupoProduto = ""
                    If dr("NmProduto") IsNot DBNull.Value Then .NmProduto = dr("NmProduto") Else .NmProduto = ""
                    If dr("CdProduto") IsNot DBNull.Value Then .CdProduto = dr("CdProduto") Else .CdProduto = 0
                    If dr("QtUnidade") IsNot DBNull.Value Then .QtUnidade = dr("QtUnidade") Else .QtUnidade = 0
                    If dr("VlUnitVenda") IsNot DBNull.Value Then .VlUnitVenda = dr("VlUnitVenda") Else .VlUnitVenda = 0
                    If dr("VlUnitTabela") IsNot DBNull.Value Then .VlUnitTabela = dr("VlUnitTabela") Else .VlUnitTabela = 0
                    If dr("VlTotal") IsNot DBNull.Value Then .VlTotal = dr("VlTotal") Else .VlTotal = 0
                End With
                oListaItensVendidos.Add(oItensVendidosVO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
            Me.BDados.FecharConexao()
        End Try
        Return oListaItensVendidos
    End Function

    ''' <summary>
    ''' Lists the credit sales of a caixa, one CaixaBO per row. Each CaixaBO is built on the shared
    ''' BDados instance. The query only runs when the current user has the "Consultar" permission.
    ''' </summary>
    Public Function VendasACreditoAnalitico(CdPessoaUsuaria As Integer, CdCaixa As Integer) As List(Of CaixaBO)
        Dim oCaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim oLista As New List(Of CaixaBO)

        Try
            Me.BDados.AbrirConexao()

            ' The permission check runs after the connection is opened. A refused user gets
            ' ErroGenericoException before any query runs, and the Finally block still closes the
            ' connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = oCaixaDAL._vendasACreditoAnalitico(Me.BDados, CdPessoaUsuaria, CdCaixa)

            While dr.Read
                Dim oCaixaBO As New CaixaBO(Me.BDados)

                With oCaixaBO
                    If dr("No_Impressora") IsNot DBNull.Value Then .NoImpressora = dr("No_Impressora") Else .NoImpressora = 0
                    If dr("No_Nota") IsNot DBNull.Value Then .NoNota = dr("No_Nota") Else .NoNota = 0
                    ' A null emission date is stored as Nothing instead of raising an error.
                    If dr("Dt_Emissao") IsNot DBNull.Value Then .DtEmissao = dr("Dt_Emissao") Else .DtEmissao = Nothing
                    If dr("Nm_Cliente") IsNot DBNull.Value Then .NmCliente = dr("Nm_Cliente") Else .NmCliente = String.Empty
                    ' CdVeiculo defaults to an empty string, so it is read as text, not as a
                    ' number.
                    If dr("Cd_Veiculo") IsNot DBNull.Value Then .CdVeiculo = dr("Cd_Veiculo") Else .CdVeiculo = String.Empty
                    If dr("Vl_Total") IsNot DBNull.Value Then .VlTotal = dr("Vl_Total") Else .VlTotal = 0
                    If dr("Vl_TotalLiquido") IsNot DBNull.Value Then .VlTotalLiquido = dr("Vl_TotalLiquido") Else .VlTotalLiquido = 0
                    If dr("Cd_Caixa") IsNot DBNull.Value Then .CdCaixa = dr("Cd_Caixa") Else .CdCaixa = 0
                    If dr("Ds_TipoVenda") IsNot DBNull.Value Then .DsTipoVenda = dr("Ds_TipoVenda") Else .DsTipoVenda = String.Empty
                    If dr("Id_CampoExtraCF") IsNot DBNull.Value Then .IdCampoExtraCF = dr("Id_CampoExtraCF") Else .IdCampoExtraCF = String.Empty
                End With
                oLista.Add(oCaixaBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return oLista
    End Function

    ''' <summary>
    ''' Returns one CaixaCombustiveisPorBicoVO per row returned for the caixa. The per-nozzle
    ''' quantity comes from the SomaDeQt_Unidade column.
    ''' </summary>
    Public Function ConsultarVendaCaixaCombustiveisPorBico(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As List(Of CaixaCombustiveisPorBicoVO)
        Dim oCaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim oListaDeAbastecimentos As New List(Of CaixaCombustiveisPorBicoVO)

        Try
            Me.BDados.AbrirConexao()

            dr = oCaixaDAL._consultarVendaCaixaCombustiveisPorBico(Me.BDados, CdPessoaUsuaria, CdCaixa)

            While dr.Read
                Dim oCaixaCombustiveisPorBico As New CaixaCombustiveisPorBicoVO

                With oCaixaCombustiveisPorBico
                    If dr("Cd_Bico") IsNot DBNull.Value Then .CdBico = dr("Cd_Bico") Else .CdBico = 0
                    If dr("Nm_Produto") IsNot DBNull.Value Then .NmProduto = dr("Nm_Produto") Else .NmProduto = ""
                    ' Null quantities and prices become 0, so a nozzle with no volume still
                    ' appears in the list.
                    If dr("SomaDeQt_Unidade") IsNot DBNull.Value Then .SomaDeQtUnidade = dr("SomaDeQt_Unidade") Else .SomaDeQtUnidade = 0
                    If dr("Vl_UnitVenda") IsNot DBNull.Value Then .VlUnitVenda = dr("Vl_UnitVenda") Else .VlUnitVenda = 0
                    If dr("Vl_UnitTabela") IsNot DBNull.Value Then .VlUnitTabela = dr("Vl_UnitTabela") Else .VlUnitTabela = 0
                    If dr("Cd_Caixa") IsNot DBNull.Value Then .CdCaixa = dr("Cd_Caixa") Else .CdCaixa = 0
                    If dr("Vl_Total") IsNot DBNull.Value Then .VlTotal = dr("Vl_Total") Else .VlTotal = 0
                End With
                oListaDeAbastecimentos.Add(oCaixaCombustiveisPorBico)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return oListaDeAbastecimentos
    End Function

    ''' <summary>
    ''' Lists individual fuel dispenses for the caixa. CdAfericao is passed to the DAL unchanged.
    ''' Each row carries its nozzle, counter readings, amounts, fiscal document and the people
    ''' involved.
    ''' </summary>
    Public Function ConsultarVendaCaixaCombustiveisPorAbastecimento(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal CdAfericao As Integer) As List(Of CaixaCombustiveisPorAbastecimentoVO)
        Dim oCaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim oListaDeAbastecimentos As New List(Of CaixaCombustiveisPorAbastecimentoVO)


        Try
            Me.BDados.AbrirConexao()

            dr = oCaixaDAL._consultarVendaCaixaCombustiveisPorAbastecimento(Me.BDados, CdPessoaUsuaria, CdCaixa, CdAfericao)

            While dr.Read
                Dim oConsultarVendaCaixaCombustiveisPorAbastecimento As New CaixaCombustiveisPorAbastecimentoVO

                With oConsultarVendaCaixaCombustiveisPorAbastecimento
                    If dr("Cd_Bico") IsNot DBNull.Value Then .CdBico = dr("Cd_Bico") Else .CdBico = 0
                    If dr("Nm_Produto") IsNot DBNull.Value Then .NmProduto = dr("Nm_Produto") Else .NmProduto = ""
                    If dr("Cd_Abastecimento") IsNot DBNull.Value Then .CdAbastecimento = dr("Cd_Abastecimento") Else .CdAbastecimento = 0
                    If dr("Tp_OrigemRegistro") IsNot DBNull.Value Then .TpOrigemRegistro = dr("Tp_OrigemRegistro") Else .TpOrigemRegistro = 0
                    ' Null dates (termination and, below, emission) stay Nothing. Text columns
                    ' default to "" and numeric ones to 0.
                    If dr("Dt_Termino") IsNot DBNull.Value Then .DtTermino = dr("Dt_Termino") Else .DtTermino = Nothing
                    If dr("No_Contador") IsNot DBNull.Value Then .NoContador = dr("No_Contador") Else .NoContador = 0
                    If dr("Qt_Litros") IsNot DBNull.Value Then .QtLitros = dr("Qt_Litros") Else .QtLitros = 0
                    If dr("Vl_Preco") IsNot DBNull.Value Then .VlPreco = dr("Vl_Preco") Else .VlPreco = 0
                    If dr("Vl_Total") IsNot DBNull.Value Then .VlTotal = dr("Vl_Total") Else .VlTotal = 0
                    If dr("No_EncerranteFechamento") IsNot DBNull.Value Then .NoEncerranteFechamento = dr("No_EncerranteFechamento") Else .NoEncerranteFechamento = 0
                    If dr("Nm_Pessoa") IsNot DBNull.Value Then .NmPessoa = dr("Nm_Pessoa") Else .NmPessoa = ""
                    If dr("Cd_CaixaBaixa") IsNot DBNull.Value Then .CdCaixaBaixa = dr("Cd_CaixaBaixa") Else .CdCaixaBaixa = 0
                    If dr("Nm_FuncionarioAfericao") IsNot DBNull.Value Then .NmFuncionarioAfericao = dr("Nm_FuncionarioAfericao") Else .NmFuncionarioAfericao = ""
                    ' DsDocumentoFiscal gets 0 when the column is null, unlike the other text
                    ' fields, which get "".
                    If dr("Ds_DocumentoFiscal") IsNot DBNull.Value Then .DsDocumentoFiscal = dr("Ds_DocumentoFiscal") Else .DsDocumentoFiscal = 0
                    If dr("Dt_Emissao") IsNot DBNull.Value Then .DtEmissao = dr("Dt_Emissao") Else .DtEmissao = Nothing
                    If dr("Nm_Frentista") IsNot DBNull.Value Then .NmFrentista = dr("Nm_Frentista") Else .NmFrentista = ""
                End With
                oListaDeAbastecimentos.Add(oConsultarVendaCaixaCombustiveisPorAbastecimento)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed before the reader in this Finally block, the same order as
            ' in ConsultarVendaCaixaCombustiveisPorBico.
            Me.BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return oListaDeAbastecimentos
    End Function

#End Region

End Class
