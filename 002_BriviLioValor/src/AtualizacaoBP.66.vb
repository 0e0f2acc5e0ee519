' Sends locally recorded point-of-sale data to an external Firebird database for the SISCOM
' integration, with one function each for sales, cash withdrawals (sangria) and cash supplies
' (suprimento). Each function splits the pending entry's DsChave into its key parts and reads the
' matching records locally through CupomFiscalBP. It then writes every record, plus a matching
' remessa row, inside one Firebird transaction. The local integration entry is deleted only after
' the commit, so a failed run leaves it in place. On failure the functions roll back, raise
' Andamento with Erro status, log through Escrever and return False.
Imports System.ServiceModel
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum
Imports System.Transactions
Imports System.Drawing.Imaging
Imports BriviLio.Valor.Comum.LogErrosEmTxt
Imports FirebirdSql.Data.FirebirdClient
Imports Npgsql

Partial Public Class AtualizacaoBP

#Region "Integração"

#Region "Siscom"

    ''' <summary>
    ''' Sends one sales key, whose DsChave is laid out as company;sale date;station;shift, covering
    ''' sales, cash entries, credit cash entries, card sales and receivables, in that order.
    ''' </summary>
    Private Function _integracaoVendaSISCOM(ByVal IntegracaoBO As IntegracaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        ' A missing parameter row throws here, before the Try, so it reaches the caller without
        ' the Andamento event or the log entry.
        Dim parametroIntegracao As ParametroIntegracaoBO = _ParametroIntegracaoBP._obter(Contexto.CdPessoaUsuaria)

        If parametroIntegracao Is Nothing Then
            Throw New Exception("Não existe registro na tabela ParametroIntegracao")
        End If

        ' Every DAL is picked by CdTipoIntegracao, so the same flow writes through whatever
        ' implementation the factory returns for that type.
        Dim VendaDAL As IVenda = FabricaDeIntegracao.FabricarVendaDAL(parametroIntegracao.CdTipoIntegracao)
        Dim RemessaDAL As IRemessa = FabricaDeIntegracao.FabricarRemessaDAL(parametroIntegracao.CdTipoIntegracao)
        Dim CaixaVendaDAL As ICaixaVenda = FabricaDeIntegracao.FabricarCaixaVendaDAL(parametroIntegracao.CdTipoIntegracao)
        Dim CartaoDAL = FabricaDeIntegracao.FabricarCartaoDAL(parametroIntegracao.CdTipoIntegracao)
        Dim AReceberEnviaDAL = FabricaDeIntegracao.FabricarAReceberEnviaDAL(parametroIntegracao.CdTipoIntegracao)

        ' The connection is created outside the Try so that Finally can close it. It is only
        ' opened after all local reads are done.
        Dim con As New FbConnection(parametroIntegracao.DsConexao)
        Dim trans As FbTransaction = Nothing

        Try

            Dim cupomBP As New CupomFiscalBP(LocalBDados, usuarioVO)
            Dim vendacartaoBP As New VendaCartaoBP(LocalBDados, usuarioVO)
            Dim vendaIntegracaoLista As New List(Of VendaIntegracaoVO)
            Dim remessaIntegracaoLista As New List(Of RemessaIntegracaoVO)
            Dim caixaVendaIntegracaoLista As New List(Of CaixaVendaIntegracaoVO)
            Dim caixaVendaCreditoIntegracaoLista As New List(Of CaixaVendaIntegracaoVO)
            Dim vendaCartaoIntegracaoLista As New List(Of CartaoIntegracaoVO)
            Dim aReceberEnviaIntegracaoLista As New List(Of AReceberEnviaIntegracaoVO)
            ' UltimaDTInventario is local and starts at Date.MinValue, so the test below is true
            ' on every call and the Kardex update runs once per call.
            Dim UltimaDTInventario As Date = Date.MinValue

            Dim DsChave() As String
            Dim CdEmpresa, DtVenda, CdEstacao, CdTurno As String

            ' A key with fewer than four parts throws IndexOutOfRangeException here, inside the
            ' Try, and the function returns False.
            DsChave = IntegracaoBO.DsChave.Split(";")
            CdEmpresa = DsChave(0)
            DtVenda = DsChave(1)
            CdEstacao = DsChave(2)
            CdTurno = DsChave(3)

            ' CDate parses DtVenda with the current culture, so the date text in the key must
            ' match that format.
            If UltimaDTInventario = Date.MinValue OrElse UltimaDTInventario <> CDate(DtVenda) Then

                _KardexBP._atualizaEstoqueKardex(CdEmpresa, DtVenda)
                UltimaDTInventario = CDate(DtVenda)
            End If

            vendaIntegracaoLista = cupomBP._consultarVenda(CdEmpresa, DtVenda, CdEstacao, CdTurno, 1)

            'Pega os caixa venda
            caixaVendaIntegracaoLista = cupomBP._consultarCaixaVenda(CdEmpresa, DtVenda, CdEstacao, CdTurno, 1)

            'busca os caixa venda a crédito
            caixaVendaCreditoIntegracaoLista = cupomBP._consultarCaixaVendaACredito(CdEmpresa, DtVenda, CdEstacao, CdTurno)


            ' Runs before _consultarCartao so that the card query reads the card sales as updated
            ' for this key.
            vendacartaoBP._atualizaVendaCartao(CdEmpresa, DtVenda, CdEstacao, CdTurno)

            vendaCartaoIntegracaoLista = cupomBP._consultarCartao(CdEmpresa, DtVenda, CdEstacao, CdTurno, 1)

            aReceberEnviaIntegracaoLista = cupomBP._consultarAReceberEnvia(CdEmpresa, DtVenda, CdEstacao, CdTurno)

            ' The Firebird transaction covers only the writes. The local reads and the Kardex
            ' update above are not part of it.
            con.Open()
            trans = con.BeginTransaction()

            For Each v As VendaIntegracaoVO In vendaIntegracaoLista

                ' Each record waits 500 ms, so a key with 10 sales and 4 cash entries spends at
                ' least 7 seconds sleeping.
                Threading.Thread.Sleep(500)
                Dim CdRemessa As Integer = cupomBP._consultarIdentificadorDaRemessa()
                Dim CdVendas As Integer = cupomBP._consultarIdentificadorDaVenda()
                ' The new id is concatenated with a one-digit suffix as text. For example, id 57
                ' becomes "571". Sales use 1, cash entries 2, cards 3, receivables 4, withdrawals
                ' 5 and supplies 6.
                v.CodVendas = CdVendas & "1"

                cupomBP._incluirVendaIntegracao(con, trans, VendaDAL, v)
                ' Each inserted row gets a remessa row that records its table, key column and
                ' generated key, dated today rather than on the sale date.
                cupomBP._incluirRemessaIntegracao(con, trans, RemessaDAL, CdRemessa, "VENDAS", "CODVENDAS", v.CodVendas, Now.Date)

            Next

            For Each CX As CaixaVendaIntegracaoVO In caixaVendaIntegracaoLista

                Threading.Thread.Sleep(500)
                Dim CdRemessa As Integer = cupomBP._consultarIdentificadorDaRemessa()
                Dim CdCxVenda As Integer = cupomBP._consultarIdentificadorDaCaixaVenda()
                CX.CodCXVendas = CdCxVenda & "2"
                cupomBP._incluirCaixaVendaIntegracao(con, trans, CaixaVendaDAL, CX)
                cupomBP._incluirRemessaIntegracao(con, trans, RemessaDAL, CdRemessa, "CX_VENDAS", "CODCXVENDAS", CX.CodCXVendas, Now.Date)
            Next

            ' Credit cash entries go through the same DAL and the same "2" suffix as the regular
            ' cash entries above.
            For Each CXC As CaixaVendaIntegracaoVO In caixaVendaCreditoIntegracaoLista

                Threading.Thread.Sleep(500)
                Dim CdRemessa As Integer = cupomBP._consultarIdentificadorDaRemessa()
                Dim CdCxVenda As Integer = cupomBP._consultarIdentificadorDaCaixaVenda()
                CXC.CodCXVendas = CdCxVenda & "2"
                cupomBP._incluirCaixaVendaIntegracao(con, trans, CaixaVendaDAL, CXC)
                cupomBP._incluirRemessaIntegracao(con, trans, RemessaDAL, CdRemessa, "CX_VENDAS", "CODCXVENDAS", CXC.CodCXVendas, Now.Date)
            Next

            For Each cartao As CartaoIntegracaoVO In vendaCartaoIntegracaoLista

                Threading.Thread.Sleep(500)
                Dim CdRemessa As Integer = cupomBP._consultarIdentificadorDaRemessa()
                Dim CdCartao As Integer = cupomBP._consultarIdentificadorDaCartao()

                ' CodVendCartao receives the suffixed id before the insert, because the remessa
                ' row below reuses that value.
                cartao.CodVendCartao = CdCartao & "3"

                cupomBP._incluirCartaoIntegracao(con, trans, CartaoDAL, cartao)
                cupomBP._incluirRemessaIntegracao(con, trans, RemessaDAL, CdRemessa, "CARTAO", "CODVENDCARTAO", cartao.CodVendCartao, Now.Date)

            Next

            For Each areceberenvia As AReceberEnviaIntegracaoVO In aReceberEnviaIntegracaoLista

                Threading.Thread.Sleep(500)
                ' A receivable with no partner code aborts the whole key. The rollback also undoes
                ' the sales, cash and card rows already written in this transaction.
                If areceberenvia.CodParceiro = 0 Then
                    Throw New Exception("Na venda a credido do cupom :" + areceberenvia.NroCupom + " ,não foi informado o código do cliente no depara do sistema Apollo")
                End If

                Dim CdRemessa As Integer = cupomBP._consultarIdentificadorDaRemessa()
                Dim CdReceberAEnviar As Integer = cupomBP._consultarIdentificadorDaReceberAEnviar()
                areceberenvia.CodRCB = CdReceberAEnviar & "4"
                cupomBP._incluirAReceberEnviaIntegracao(con, trans, AReceberEnviaDAL, areceberenvia)
                cupomBP._incluirRemessaIntegracao(con, trans, RemessaDAL, CdRemessa, "ARECEBER_ENVIA", "CODRCB", areceberenvia.CodRCB, Now.Date)
            Next

            ' trans is cleared right after the commit. If _excluirIntegracaoLocal then throws, the
            ' Catch skips Rollback but still returns False.
            trans.Commit()
            trans = Nothing
            _excluirIntegracaoLocal(IntegracaoBO.IdIntegracao)
            Return True

        Catch ex As Exception

            If trans IsNot Nothing Then
                trans.Rollback()
            End If

            ' All three functions report their errors with the same CupomFiscal table text.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela CupomFiscal", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Escrever("Integracao", ex.Message, ex)
            Return False

        Finally

            If con IsNot Nothing Then
                con.Close()
            End If

        End Try

    End Function

    ''' <summary>
    ''' Sends one cash withdrawal, whose DsChave is company;withdrawal code. All of its cash rows
    ''' are written in a single transaction with the "5" suffix.
    ''' </summary>
    Private Function _integracaoSangriaSISCOM(ByVal IntegracaoBO As IntegracaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim parametroIntegracao As ParametroIntegracaoBO = _ParametroIntegracaoBP._obter(Contexto.CdPessoaUsuaria)

        If parametroIntegracao Is Nothing Then
            Throw New Exception("Não existe registro na tabela ParametroIntegracao")
        End If

        Dim RemessaDAL As IRemessa = FabricaDeIntegracao.FabricarRemessaDAL(parametroIntegracao.CdTipoIntegracao)
        Dim CaixaVendaDAL As ICaixaVenda = FabricaDeIntegracao.FabricarCaixaVendaDAL(parametroIntegracao.CdTipoIntegracao)
        Dim con As New FbConnection(parametroIntegracao.DsConexao)
        Dim trans As FbTransaction = Nothing

        Try

            Dim cupomBP As New CupomFiscalBP(LocalBDados, usuarioVO)
            Dim caixaVendaIntegracaoLista As New List(Of CaixaVendaIntegracaoVO)

            Dim DsChave() As String
            Dim CdEmpresa, CdSangria As String

            DsChave = IntegracaoBO.DsChave.Split(";")
            CdEmpresa = DsChave(0)
            CdSangria = DsChave(1)

            ' The withdrawal lookup uses only company and code, with no date, station or shift.
            caixaVendaIntegracaoLista = cupomBP._consultarCaixaSangria(CdEmpresa, CdSangria)

            con.Open()
            trans = con.BeginTransaction()

            For Each CX As CaixaVendaIntegracaoVO In caixaVendaIntegracaoLista

                Threading.Thread.Sleep(500)
                Dim CdRemessa As Integer = cupomBP._consultarIdentificadorDaRemessa()
                Dim CdCxVenda As Integer = cupomBP._consultarIdentificadorDaCaixaVenda()
                ' The suffix "5" sets these rows apart from sales cash entries ("2") and supplies
                ' ("6"), which share the same table and key column.
                CX.CodCXVendas = CdCxVenda & "5"
                cupomBP._incluirCaixaVendaIntegracao(con, trans, CaixaVendaDAL, CX)
                cupomBP._incluirRemessaIntegracao(con, trans, RemessaDAL, CdRemessa, "CX_VENDAS", "CODCXVENDAS", CX.CodCXVendas, Now.Date)
            Next

            ' Same ordering as in the sales function: commit, clear trans, then delete the local
            ' entry.
            trans.Commit()
            trans = Nothing
            _excluirIntegracaoLocal(IntegracaoBO.IdIntegracao)
            Return True

        Catch ex As Exception

            If trans IsNot Nothing Then
                trans.Rollback()
            End If

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela CupomFiscal", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Escrever("Integracao", ex.Message, ex)
            Return False

        Finally

            If con IsNot Nothing Then
                con.Close()
            End If

        End Try

    End Function

    ''' <summary>
    ''' Sends one cash supply. Its DsChave order is company;shift;date;station, which differs from
    ''' the sales key, so the positions below must not be aligned with the sales function.
    ''' </summary>
    Private Function _integracaoSuprimentoSISCOM(ByVal IntegracaoBO As IntegracaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim parametroIntegracao As ParametroIntegracaoBO = _ParametroIntegracaoBP._obter(Contexto.CdPessoaUsuaria)

        If parametroIntegracao Is Nothing Then
            Throw New Exception("Não existe registro na tabela ParametroIntegracao")
        End If

        Dim RemessaDAL As IRemessa = FabricaDeIntegracao.FabricarRemessaDAL(parametroIntegracao.CdTipoIntegracao)
        Dim CaixaVendaDAL As ICaixaVenda = FabricaDeIntegracao.FabricarCaixaVendaDAL(parametroIntegracao.CdTipoIntegracao)
        Dim con As New FbConnection(parametroIntegracao.DsConexao)
        Dim trans As FbTransaction = Nothing

        Try

            Dim cupomBP As New CupomFiscalBP(LocalBDados, usuarioVO)
            Dim caixaVendaIntegracaoLista As New List(Of CaixaVendaIntegracaoVO)

            Dim DsChave() As String
            Dim CdEmpresa, DtSuprimento, CdEstacao, CdTurno As String

            DsChave = IntegracaoBO.DsChave.Split(";")
            CdEmpresa = DsChave(0)
            CdTurno = DsChave(1)
            DtSuprimento = DsChave(2)
            CdEstacao = DsChave(3)

            ' The parts are passed back in company, date, station, shift order, so the query's
            ' signature is the same as the sales queries.
            caixaVendaIntegracaoLista = cupomBP._consultarCaixaSuprimento(CdEmpresa, DtSuprimento, CdEstacao, CdTurno)

            con.Open()
            trans = con.BeginTransaction()

            For Each CX As CaixaVendaIntegracaoVO In caixaVendaIntegracaoLista

                Threading.Thread.Sleep(500)
                Dim CdRemessa As Integer = cupomBP._consultarIdentificadorDaRemessa()
                Dim CdCxVenda As Integer = cupomBP._consultarIdentificadorDaCaixaVenda()
                ' The suffix "6" marks supply rows in the shared cash table.
                CX.CodCXVendas = CdCxVenda & "6"
                cupomBP._incluirCaixaVendaIntegracao(con, trans, CaixaVendaDAL, CX)
                cupomBP._incluirRemessaIntegracao(con, trans, RemessaDAL, CdRemessa, "CX_VENDAS", "CODCXVENDAS", CX.CodCXVendas, Now.Date)
            Next

            trans.Commit()
            trans = Nothing
            _excluirIntegracaoLocal(IntegracaoBO.IdIntegracao)
            Return True

        Catch ex As Exception

            ' trans is still set only when the failure happened after BeginTransaction and before
            ' the commit.
            If trans IsNot Nothing Then
                trans.Rollback()
            End If

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela CupomFiscal", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Escrever("Integracao", ex.Message, ex)
            Return False

        Finally

            ' con is never Nothing here because it is created before the Try, so Close always
            ' runs, including when the connection was never opened.
            If con IsNot Nothing Then
                con.Close()
            End If

        End Try

    End Function

#End Region

#End Region

End Class
