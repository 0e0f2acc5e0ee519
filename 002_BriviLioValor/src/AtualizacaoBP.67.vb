' Sends pending local integration items to a Firebird destination database, one item per call,
' through three handlers: Z-reduction summaries, cancelled sales and NFC-e sales. Each handler
' loads the integration parameters for the current user and builds the destination DALs for that
' integration type. It splits the item's DsChave on semicolons into query keys and reads the rows
' to send through a local business object. It then opens the destination connection and inserts
' every row plus a matching remessa row inside one FbTransaction, commits, and only then removes
' the local integration item. On an error inside the Try it rolls back, raises Andamento with the
' message, logs it and returns False, and Finally closes the connection.
Imports System.Transactions
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports FirebirdSql.Data.FirebirdClient

Partial Public Class AtualizacaoBP
    ''' <summary>
    ''' Sends the Z-reduction header, aliquot and payment rows selected by a three-part key (pessoa,
    ''' date, regime tributário), and returns True only after both the destination commit and the
    ''' local delete succeed.
    ''' </summary>
    Private Function _integracaoMapaResumoECFSISCOM(ByVal IntegracaoBO As IntegracaoBO,
                                                ByVal QtTotalDeRegistro As Integer,
                                                ByVal QtRegistroProcessado As Integer) As Boolean

        Dim ParametroIntegracaoBP As ParametroIntegracaoBP = Me._ParametroIntegracaoBP()
        Dim ParametroIntegracaoBO As ParametroIntegracaoBO
        Dim RemessaDAL As IRemessa
        Dim ReducaoZDAL As IReducaoZ
        Dim ReducaoZAliqDal As IReducaoZAliq
        Dim ReducaoZPgtosDal As IReducaoZPgtos

        ParametroIntegracaoBO = ParametroIntegracaoBP._obter(Contexto.CdPessoaUsuaria)

        ' A missing parameter row throws here, before the Try, so the caller gets the exception
        ' instead of a False return, and no Andamento event is raised.
        If ParametroIntegracaoBO Is Nothing Then
            Throw New Exception("Não existe registro na tabela ParametroIntegracao")
        End If

        ' The DALs are chosen by CdTipoIntegracao and are built outside the Try, so a factory
        ' failure also propagates to the caller instead of being logged here.
        RemessaDAL = FabricaDeIntegracao.FabricarRemessaDAL(ParametroIntegracaoBO.CdTipoIntegracao)
        ReducaoZDAL = FabricaDeIntegracao.FabricarReducaoZDAL(ParametroIntegracaoBO.CdTipoIntegracao)
        ReducaoZAliqDal = FabricaDeIntegracao.FabricarReducaoZAliqDAL(ParametroIntegracaoBO.CdTipoIntegracao)
        ReducaoZPgtosDal = FabricaDeIntegracao.FabricarReducaoZPgtosDAL(ParametroIntegracaoBO.CdTipoIntegracao)

        ' The connection is only constructed here; Open is called later, after all local reads
        ' have finished.
        Dim ConexaoDadosDestino As New FbConnection(ParametroIntegracaoBO.DsConexao)
        Dim TransacaoDadosDestino As FbTransaction = Nothing

        Try
            Dim CupomFiscalBP As New CupomFiscalBP(Me.LocalBDados, Me.usuarioVO)

            Dim ReducaoZList As New List(Of ReducaoZIntegracaoVO)
            Dim ReducaoZAliqList As New List(Of ReducaoZAliqIntegracaoVO)
            Dim ReducaoZPgtosList As New List(Of ReducaoZPgtosIntegracaoVO)

            ' DsChave must hold at least three semicolon-separated parts; "15;X;2" gives pessoa
            ' "15", data "X" and regime "2". With fewer parts the indexing throws
            ' IndexOutOfRangeException, which the Catch turns into a False return.
            Dim Chave() As String = IntegracaoBO.DsChave.Split(";")
            Dim StrCdPessoaConsulta As String = Chave(0)
            Dim StrDataConsulta As String = Chave(1)
            Dim StrRegimeTributario As String = Chave(2)

            ' The three lists are read independently with the same key. An empty list just skips
            ' its loop; if all three are empty, the transaction commits nothing and the local item
            ' is still deleted.
            ReducaoZList = CupomFiscalBP._consultarReducaoZ(StrCdPessoaConsulta, StrDataConsulta, StrRegimeTributario)
            ReducaoZAliqList = CupomFiscalBP._consultarReducaoZAliq(StrCdPessoaConsulta, StrDataConsulta, StrRegimeTributario)
            ReducaoZPgtosList = CupomFiscalBP._consultarReducaoZPgtos(StrCdPessoaConsulta, StrDataConsulta, StrRegimeTributario)

            ConexaoDadosDestino.Open()

            TransacaoDadosDestino = ConexaoDadosDestino.BeginTransaction()
            ' This identifier is fetched once, before the loops, so every header, aliquot and
            ' payment row sent in this call carries the same CodReducao value.
            Dim CodigoIdentificadorReducaoZ = CupomFiscalBP._consultarIdentificadorDaReducaoZ()
            For Each ReducaoZ As ReducaoZIntegracaoVO In ReducaoZList
                ' Each row waits 500 ms before being sent while the destination transaction stays
                ' open, so 20 headers add 10 seconds.
                System.Threading.Thread.Sleep(500)
                Dim CodigoIdentificadorRemessa = CupomFiscalBP._consultarIdentificadorDaRemessa()
                ' The code is the identifier as text with "7" appended, so an identifier of 1234
                ' becomes "12347".
                ReducaoZ.CodReducao = CodigoIdentificadorReducaoZ & "7"
                ' The data row and its remessa row use the same connection and transaction, so
                ' both are committed or rolled back together. The same holds for every loop below.
                CupomFiscalBP._incluirReducaoZIntegracao(ConexaoDadosDestino, TransacaoDadosDestino, ReducaoZDAL, ReducaoZ)
                ' The remessa row records the table name, key column and key value of the row just
                ' inserted, with today's date. Each row gets its own remessa identifier, fetched
                ' at the start of its iteration.
                CupomFiscalBP._incluirRemessaIntegracao(ConexaoDadosDestino, TransacaoDadosDestino, RemessaDAL, CodigoIdentificadorRemessa, "REDUCAOZ", "CODREDUCAO",
                                                        ReducaoZ.CodReducao, Now.Date)
            Next

            For Each ReducaoZAliq As ReducaoZAliqIntegracaoVO In ReducaoZAliqList
                ' Aliquot rows wait 400 ms each instead of 500.
                System.Threading.Thread.Sleep(400)
                Dim CodigoIdentificadorRemessa = CupomFiscalBP._consultarIdentificadorDaRemessa()
                Dim CodigoIdentificadorReducaoZAliq = CupomFiscalBP._consultarIdentificadorDaReducaoZAliq()
                ReducaoZAliq.CodReducao = CodigoIdentificadorReducaoZ & "7"
                ' CodAliquota comes from its own identifier with "8" appended, while CodReducao
                ' reuses the single header value fetched before the first loop.
                ReducaoZAliq.CodAliquota = CodigoIdentificadorReducaoZAliq & "8"
                CupomFiscalBP._incluirReducaoZAliqIntegracao(ConexaoDadosDestino, TransacaoDadosDestino, ReducaoZAliqDal, ReducaoZAliq)
                CupomFiscalBP._incluirRemessaIntegracao(ConexaoDadosDestino, TransacaoDadosDestino, RemessaDAL, CodigoIdentificadorRemessa, "REDUCAOZ_ALIQ", "CODALIQUOTA",
                                                     ReducaoZAliq.CodAliquota, Now.Date)
            Next

            For Each ReducaoZPgto As ReducaoZPgtosIntegracaoVO In ReducaoZPgtosList
                System.Threading.Thread.Sleep(500)
                Dim CodigoIdentificadorRemessa = CupomFiscalBP._consultarIdentificadorDaRemessa()
                Dim CodigoIdentificadorReducaoZAliq = CupomFiscalBP._consultarIdentificadorDaReducaoZPgto()
                ReducaoZPgto.CodReducao = CodigoIdentificadorReducaoZ & "7"
                ' CodPgtos is the payment identifier with "9" appended, so 50 becomes "509".
                ReducaoZPgto.CodPgtos = CodigoIdentificadorReducaoZAliq & "9"
                CupomFiscalBP._incluirReducaoZPgtosIntegracao(ConexaoDadosDestino, TransacaoDadosDestino, ReducaoZPgtosDal, ReducaoZPgto)
                CupomFiscalBP._incluirRemessaIntegracao(ConexaoDadosDestino, TransacaoDadosDestino, RemessaDAL, CodigoIdentificadorRemessa, "REDUCAOZ_PGTOS", "CODPGTOS",
                                                        ReducaoZPgto.CodPgtos, Now.Date)
            Next
            ' The local item is deleted only after the commit, so a failed commit leaves it
            ' pending for the next run.
            TransacaoDadosDestino.Commit()
            ' Clearing the reference keeps the Catch from calling Rollback on a committed
            ' transaction if _excluirIntegracaoLocal throws. In that case the function returns
            ' False even though the destination already holds the rows.
            TransacaoDadosDestino = Nothing
            _excluirIntegracaoLocal(IntegracaoBO.IdIntegracao)

            Return True
        Catch ex As Exception
            ' The reference is Nothing when the failure came before BeginTransaction (a short key,
            ' a local query or Open) or after the commit, and then no rollback is attempted.
            If TransacaoDadosDestino IsNot Nothing Then
                TransacaoDadosDestino.Rollback()
            End If
            ' The counters passed in are only forwarded to the event. The error goes both to
            ' Andamento and to the text log, and the caller receives False instead of an
            ' exception.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela CupomFiscal", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Integracao", ex.Message, ex)
            Return False
        Finally
            ' Close runs on every path out of the Try, after a commit as well as after a rollback.
            If ConexaoDadosDestino IsNot Nothing Then
                ConexaoDadosDestino.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Sends the cancelled sales selected by a four-part key (pessoa, date, estado da filial,
    ''' regime tributário), writing entries only through the remessa DAL.
    ''' </summary>
    Private Function _integracaoVendaCanceladaSISCOM(ByVal IntegracaoBO As IntegracaoBO,
                                                     ByVal QtTotalDeRegistro As Integer,
                                                     ByVal QtRegistroProcessado As Integer) As Boolean

        Dim ParametroIntegracaoBP As ParametroIntegracaoBP = Me._ParametroIntegracaoBP()
        Dim ParametroIntegracaoBO As ParametroIntegracaoBO
        Dim VendaDAL As IVenda
        Dim RemessaDAL As IRemessa

        ParametroIntegracaoBO = ParametroIntegracaoBP._obter(Contexto.CdPessoaUsuaria)

        If ParametroIntegracaoBO Is Nothing Then
            Throw New Exception("Não existe registro na tabela ParametroIntegracao")
        End If

        VendaDAL = FabricaDeIntegracao.FabricarVendaDAL(ParametroIntegracaoBO.CdTipoIntegracao)
        RemessaDAL = FabricaDeIntegracao.FabricarRemessaDAL(ParametroIntegracaoBO.CdTipoIntegracao)

        Dim ConexaoDadosDestino As New FbConnection(ParametroIntegracaoBO.DsConexao)
        Dim TransacaoDadosDestino As FbTransaction = Nothing
        Try
            Dim CupomFiscalBP As New CupomFiscalBP(Me.LocalBDados, Me.usuarioVO)

            Dim VendaList As New List(Of VendaIntegracaoVO)
            Dim RemessaList As New List(Of RemessaIntegracaoVO)

            ' DsChave needs four parts here. A three-part key like the one the Z-reduction handler
            ' reads fails at Chave(3) inside the Try and returns False.
            Dim Chave() As String = IntegracaoBO.DsChave.Split(";")
            Dim StrCdPessoaConsulta As String = Chave(0)
            Dim StrDataConsulta As String = Chave(1)
            Dim StrCdEstadoFilial As String = Chave(2)
            Dim StrRegimeTributario As String = Chave(3)
            VendaList = CupomFiscalBP._consultarVendaCancelada(StrCdPessoaConsulta, StrDataConsulta, StrCdEstadoFilial, StrRegimeTributario, 1)

            ConexaoDadosDestino.Open()

            TransacaoDadosDestino = ConexaoDadosDestino.BeginTransaction()
            ' Each cancelled sale draws a fresh remessa identifier and sale identifier, and
            ' CodVendas gets "1" appended. Only the remessa row is written, tagged VENDAS_DEL,
            ' with NroPedido and the text "0" in the last two key arguments.
            For Each Venda As VendaIntegracaoVO In VendaList
                System.Threading.Thread.Sleep(500)
                Dim CodigoIdentificadorRemessa = CupomFiscalBP._consultarIdentificadorDaRemessa()
                Dim CodigoIdentificadorVenda = CupomFiscalBP._consultarIdentificadorDaVenda()
                Venda.CodVendas = CodigoIdentificadorVenda & "1"
                CupomFiscalBP._incluirRemessaIntegracao(ConexaoDadosDestino, TransacaoDadosDestino, RemessaDAL, CodigoIdentificadorRemessa, "VENDAS_DEL",
                                                        Venda.NroPedido, CStr(0), Now.Date)
            Next

            ' As in the Z-reduction handler, the commit comes before the local delete. An empty
            ' VendaList still commits and deletes the item.
            TransacaoDadosDestino.Commit()
            TransacaoDadosDestino = Nothing
            _excluirIntegracaoLocal(IntegracaoBO.IdIntegracao)

            Return True
        Catch ex As Exception
            If TransacaoDadosDestino IsNot Nothing Then
                TransacaoDadosDestino.Rollback()
            End If
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela CupomFiscal", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Integracao", ex.Message, ex)
            Return False
        Finally
            If ConexaoDadosDestino IsNot Nothing Then
                ConexaoDadosDestino.Close()
            End If
        End Try

    End Function
    ''' <summary>
    ''' Sends one sale, selected by pessoa, filial and venda code, together with its NFC-e, cash
    ''' entries, credit cash entries, card rows and receivables, all in one destination transaction.
    ''' </summary>
    Private Function _integracaoVendaNFCeSISCOM(ByVal IntegracaoBO As IntegracaoBO,
                                                ByVal QtTotalDeRegistro As Integer,
                                                ByVal QtRegistroProcessado As Integer) As Boolean

        Dim ParametroIntegracaoBP As ParametroIntegracaoBP = Me._ParametroIntegracaoBP()
        Dim ParametroIntegracaoBO As ParametroIntegracaoBO
        Dim VendaDAL As IVenda
        Dim NFCDAL As INFC
        Dim RemessaDAL As IRemessa
        Dim CaixaVendaDAL As ICaixaVenda
        Dim CartaoDAL As ICartao
        Dim ReceberEnviaDAL As IAReceberEnvia

        ParametroIntegracaoBO = ParametroIntegracaoBP._obter(Contexto.CdPessoaUsuaria)

        If ParametroIntegracaoBO Is Nothing Then
            Throw New Exception("Não existe registro na tabela ParametroIntegracao")
        End If

        ' All six DALs come from the same CdTipoIntegracao, outside the Try, so a factory failure
        ' reaches the caller directly.
        VendaDAL = FabricaDeIntegracao.FabricarVendaDAL(ParametroIntegracaoBO.CdTipoIntegracao)
        NFCDAL = FabricaDeIntegracao.FabricarINFCDAL(ParametroIntegracaoBO.CdTipoIntegracao)
        RemessaDAL = FabricaDeIntegracao.FabricarRemessaDAL(ParametroIntegracaoBO.CdTipoIntegracao)
        CaixaVendaDAL = FabricaDeIntegracao.FabricarCaixaVendaDAL(ParametroIntegracaoBO.CdTipoIntegracao)
        CartaoDAL = FabricaDeIntegracao.FabricarCartaoDAL(ParametroIntegracaoBO.CdTipoIntegracao)
        ReceberEnviaDAL = FabricaDeIntegracao.FabricarAReceberEnviaDAL(ParametroIntegracaoBO.CdTipoIntegracao)

        Dim ConexaoDadosDestino As New FbConnection(ParametroIntegracaoBO.DsConexao)
        Dim TransacaoDadosDestino As FbTransaction = Nothing
        Try
            ' Both business objects read the local database; the destination connection and
            ' transaction are only passed into their _incluir methods.
            Dim NotaSaidaBP As New NotaSaidaBP(Me.LocalBDados, Me.usuarioVO)
            Dim VendaCartaoBP As New VendaCartaoBP(Me.LocalBDados, Me.usuarioVO)
            Dim VendaList As New List(Of VendaIntegracaoVO)
            Dim NFCList As New List(Of VendaNotaSaidaIntegracaoVO)
            Dim RemessaList As New List(Of RemessaIntegracaoVO)
            Dim CaixaVendaList As New List(Of CaixaVendaIntegracaoVO)
            Dim CaixaVendaACreditoList As New List(Of CaixaVendaIntegracaoVO)
            Dim CartaoList As New List(Of CartaoIntegracaoVO)
            Dim ReceberEnvia As New List(Of AReceberEnviaIntegracaoVO)
            Dim DataFim As Date = Date.MinValue

            ' DsChave needs three parts, so "15;2;900" gives pessoa "15", filial "2" and venda
            ' "900". A shorter key throws inside the Try and returns False.
            Dim Chave() As String = IntegracaoBO.DsChave.Split(";")
            Dim StrCdPessoaConsulta As String = Chave(0)
            Dim StrCdfilialVenda As String = Chave(1)
            Dim StrCdVendaConsulta As String = Chave(2)
            VendaList = NotaSaidaBP._consultarVenda(StrCdPessoaConsulta, StrCdfilialVenda, StrCdVendaConsulta)
            NFCList = NotaSaidaBP._consultarNotaSaida(StrCdPessoaConsulta, StrCdfilialVenda, StrCdVendaConsulta)
            CaixaVendaList = NotaSaidaBP._consultarCaixaVenda(StrCdPessoaConsulta, StrCdfilialVenda, StrCdVendaConsulta)
            CaixaVendaACreditoList = NotaSaidaBP._consultarCaixaVendaACredito(StrCdPessoaConsulta, StrCdfilialVenda, StrCdVendaConsulta)
            ' This call runs after the cash-entry reads and before the card read, and it receives
            ' no destination connection or transaction, so whatever it changes is not undone by a
            ' later Rollback.
            VendaCartaoBP._atualizaVendaCartaoNotaSaida(StrCdPessoaConsulta, StrCdfilialVenda, StrCdVendaConsulta)
            CartaoList = NotaSaidaBP._consultarCartao(StrCdPessoaConsulta, StrCdfilialVenda, StrCdVendaConsulta)
            ReceberEnvia = NotaSaidaBP._consultarAReceberEnvia(StrCdPessoaConsulta, StrCdfilialVenda, StrCdVendaConsulta)

            ConexaoDadosDestino.Open()

            ' Inserts run in a fixed order: sales, NFC-e, cash entries, credit cash entries,
            ' cards, receivables. An error at any step skips every later step.
            TransacaoDadosDestino = ConexaoDadosDestino.BeginTransaction()
            For Each Venda As VendaIntegracaoVO In VendaList
                System.Threading.Thread.Sleep(500)
                Dim CodigoIdentificadorRemessa = NotaSaidaBP._consultarIdentificadorDaRemessa()
                Dim CodigoIdentificadorVenda = NotaSaidaBP._consultarIdentificadorDaVenda()
                ' CodVendas is the sale identifier with "1" appended, so 77 becomes "771".
                Venda.CodVendas = CodigoIdentificadorVenda & "1"
                NotaSaidaBP._incluirVendaIntegracao(ConexaoDadosDestino, TransacaoDadosDestino, VendaDAL, Venda)
                NotaSaidaBP._incluirRemessaIntegracao(ConexaoDadosDestino, TransacaoDadosDestino, RemessaDAL, CodigoIdentificadorRemessa, "VENDAS", "CODVENDAS",
                                                      Venda.CodVendas, Now.Date)
            Next

            For Each NotaSaida As VendaNotaSaidaIntegracaoVO In NFCList
                System.Threading.Thread.Sleep(500)
                Dim CodigoIdentificadorRemessa = NotaSaidaBP._consultarIdentificadorDaRemessa()
                ' The NFC-e code draws from the same sale identifier source but ends in "2"
                ' instead of "1".
                Dim CodigoIdentificadorVendas = NotaSaidaBP._consultarIdentificadorDaVenda()
                NotaSaida.CODNFC = CodigoIdentificadorVendas & "2"
                NotaSaidaBP._incluirVendaNotaSaidaIntegracao(ConexaoDadosDestino, TransacaoDadosDestino, NFCDAL, NotaSaida)
                NotaSaidaBP._incluirRemessaIntegracao(ConexaoDadosDestino, TransacaoDadosDestino, RemessaDAL, CodigoIdentificadorRemessa, "NFC", "CODNFC",
                                                        NotaSaida.CODNFC, Now.Date)
            Next

            For Each CaixaVenda As CaixaVendaIntegracaoVO In CaixaVendaList
                System.Threading.Thread.Sleep(500)
                Dim CodigoIdentificadorRemessa = NotaSaidaBP._consultarIdentificadorDaRemessa()
                Dim CodigoIdentificadorCaixaVendas = NotaSaidaBP._consultarIdentificadorDaCaixaVenda()
                ' Ordinary cash entries end in "3" and credit cash entries in "4". Both go to
                ' CX_VENDAS from the same identifier source, so the last digit tells the two lists
                ' apart.
                CaixaVenda.CodCXVendas = CodigoIdentificadorCaixaVendas & "3"
                NotaSaidaBP._incluirCaixaVendaIntegracao(ConexaoDadosDestino, TransacaoDadosDestino, CaixaVendaDAL, CaixaVenda)
                NotaSaidaBP._incluirRemessaIntegracao(ConexaoDadosDestino, TransacaoDadosDestino, RemessaDAL, CodigoIdentificadorRemessa, "CX_VENDAS", "CODCXVENDAS",
                                                        CaixaVenda.CodCXVendas, Now.Date)
            Next

            For Each CaixaVenda As CaixaVendaIntegracaoVO In CaixaVendaACreditoList
                System.Threading.Thread.Sleep(500)
                Dim CodigoIdentificadorRemessa = NotaSaidaBP._consultarIdentificadorDaRemessa()
                Dim CodigoIdentificadorCaixaVendas = NotaSaidaBP._consultarIdentificadorDaCaixaVenda()
                CaixaVenda.CodCXVendas = CodigoIdentificadorCaixaVendas & "4"
                NotaSaidaBP._incluirCaixaVendaIntegracao(ConexaoDadosDestino, TransacaoDadosDestino, CaixaVendaDAL, CaixaVenda)
                NotaSaidaBP._incluirRemessaIntegracao(ConexaoDadosDestino, TransacaoDadosDestino, RemessaDAL, CodigoIdentificadorRemessa, "CX_VENDAS", "CODCXVENDAS",
                                                        CaixaVenda.CodCXVendas, Now.Date)
            Next


            For Each Cartao As CartaoIntegracaoVO In CartaoList
                System.Threading.Thread.Sleep(500)
                Dim CodigoIdentificadorRemessa = NotaSaidaBP._consultarIdentificadorDaRemessa()
                Dim CodigoIdentificadorCartao = NotaSaidaBP._consultarIdentificadorDaCartao()
                ' Card codes are the card identifier with "5" appended.
                Cartao.CodVendCartao = CodigoIdentificadorCartao & "5"
                NotaSaidaBP._incluirCartaoIntegracao(ConexaoDadosDestino, TransacaoDadosDestino, CartaoDAL, Cartao)
                NotaSaidaBP._incluirRemessaIntegracao(ConexaoDadosDestino, TransacaoDadosDestino, RemessaDAL, CodigoIdentificadorRemessa, "CARTAO", "CODVENDCARTAO",
                                                        Cartao.CodVendCartao, Now.Date)
            Next

            For Each ReceberEnviar As AReceberEnviaIntegracaoVO In ReceberEnvia
                System.Threading.Thread.Sleep(500)
                ' A receivable without a partner code stops the whole sale. The exception reaches
                ' the Catch, everything inserted so far is rolled back, and the message naming the
                ' cupom is raised through Andamento.
                If ReceberEnviar.CodParceiro = 0 Then
                    Throw New Exception("Na venda a credido do cupom :" & ReceberEnviar.NroCupom & " ,não foi informado o código do cliente no depara do sistema Apollo")
                End If
                Dim CodigoIdentificadorRemessa = NotaSaidaBP._consultarIdentificadorDaRemessa()
                Dim CodigoIdentificadorReceberaEnviar = NotaSaidaBP._consultarIdentificadorDaReceberAEnviar()
                ' Receivable codes are their own identifier with "6" appended, and the remessa row
                ' keys on CODRCB.
                ReceberEnviar.CodRCB = CodigoIdentificadorReceberaEnviar & "6"
                NotaSaidaBP._incluirAReceberEnviaIntegracao(ConexaoDadosDestino, TransacaoDadosDestino, ReceberEnviaDAL, ReceberEnviar)
                NotaSaidaBP._incluirRemessaIntegracao(ConexaoDadosDestino, TransacaoDadosDestino, RemessaDAL, CodigoIdentificadorRemessa, "ARECEBER_ENVIA", "CODRCB", ReceberEnviar.CodRCB, Now.Date)
            Next

            ' The commit covers every table above at once, and the local item is removed only
            ' after it succeeds.
            TransacaoDadosDestino.Commit()
            TransacaoDadosDestino = Nothing
            _excluirIntegracaoLocal(IntegracaoBO.IdIntegracao)

            Return True
        Catch ex As Exception
            ' Any failure before the Commit leaves the destination without any part of this sale.
            If TransacaoDadosDestino IsNot Nothing Then
                TransacaoDadosDestino.Rollback()
            End If
            ' The progress text names the NotaSaida table, which separates these errors from those
            ' of the other two handlers, which both name CupomFiscal.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela NotaSaida", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Integracao", ex.Message, ex)
            Return False
        Finally
            If ConexaoDadosDestino IsNot Nothing Then
                ConexaoDadosDestino.Close()
            End If
        End Try

    End Function

End Class
