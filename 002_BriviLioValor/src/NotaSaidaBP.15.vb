' Business operations for outgoing notes, covering two areas: integration records and the note's
' items. The integration records cover card payments, receivables to send, remittances, sales and
' cash-register sales. The read methods each get a fresh DAL from FabricaDeDados, run a query on
' the shared BDados connection, and map every row of the returned reader into a VO, replacing
' database nulls with defaults. The _incluir* methods instead receive a Firebird connection,
' transaction and DAL from the caller, so several inserts can be committed or rolled back together
' outside this class. The public item methods open BDados, most of them inside a new
' TransactionScope, change the note's items, then recompute at least its totals before completing
' the scope. Every public item method closes BDados in Finally.
Option Explicit On
Imports System.Xml.Serialization
Imports NReco.PdfGenerator
Imports BriviLio.ValorNFe
Imports System.Transactions
Imports Newtonsoft.Json
Imports FirebirdSql.Data.FirebirdClient

Partial Public Class NotaSaidaBP

#Region "Integração"

    ''' <summary>
    ''' Loads the card-payment integration rows tied to one note (user, note type, note number) and
    ''' turns each into a CartaoIntegracaoVO. It neither opens nor closes BDados, so it runs on
    ''' whatever connection state the caller has set up. Each column is tested for DBNull and given
    ''' a default instead: empty string for text, 0 for numbers, Nothing for dates. A query with no
    ''' rows yields an empty list, never Nothing.
    ''' </summary>
    Friend Function _consultarCartao(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As List(Of Comum.CartaoIntegracaoVO)
        Dim NotaSaidaDAL As INotaSaidaDAL
        ' A new DAL instance is built on each call, so no DAL state is kept between calls.
        NotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        Dim DataReader As Common.DbDataReader = Nothing
        Dim list As New List(Of Comum.CartaoIntegracaoVO)
        Try
            With NotaSaidaDAL
                ' The reader comes from a query on BDados and is closed in Finally whether mapping
                ' succeeds or fails partway through.
                DataReader = ._consultarCartao(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
                Do While DataReader.Read
                    Dim CartaoIntegracaoVO As New Comum.CartaoIntegracaoVO()
                    With CartaoIntegracaoVO
                        ' Column names must match what the DAL query selects; a column that is not
                        ' in the result makes the indexer throw, and that exception leaves the
                        ' method after the reader is closed.
                        If Not DataReader("NROCUPOM") Is DBNull.Value Then
                            .NroCupom = CStr(DataReader("NROCUPOM"))
                        Else
                            .NroCupom = String.Empty
                        End If
                        If Not DataReader("VALOR") Is DBNull.Value Then
                            ' CDec and CInt convert the provider value; a non-null value that does
                            ' not fit the target type raises a cast or overflow error instead of
                            ' falling back to a default.
                            .Valor = CDec(DataReader("VALOR"))
                        Else
                            .Valor = 0
                        End If
                        If Not DataReader("NROPARCELA") Is DBNull.Value Then
                            .NroParcela = CInt(DataReader("NROPARCELA"))
                        Else
                            .NroParcela = 0
                        End If
                        If Not DataReader("IDEMPRESA") Is DBNull.Value Then
                            .IdEmpresa = CInt(DataReader("IDEMPRESA"))
                        Else
                            .IdEmpresa = 0
                        End If
                        If Not DataReader("DTVENDA") Is DBNull.Value Then
                            .DtVenda = CDate(DataReader("DTVENDA"))
                        Else
                            ' Nothing assigns the property type's default, so after mapping a null
                            ' sale date cannot be told apart from that default value.
                            .DtVenda = Nothing
                        End If
                        If Not DataReader("NROPEDIDO") Is DBNull.Value Then
                            ' The order number is converted with ToString and trimmed, so spaces
                            ' around the stored value are dropped.
                            .NroPedido = DataReader("NROPEDIDO").ToString.Trim
                        Else
                            .NroPedido = String.Empty
                        End If
                        If Not DataReader("CODOPERADORA") Is DBNull.Value Then
                            .CodOperadora = CInt(DataReader("CODOPERADORA"))
                        Else
                            .CodOperadora = 0
                        End If
                        If Not DataReader("CODCX") Is DBNull.Value Then
                            .CodCx = CInt(DataReader("CODCX"))
                        Else
                            .CodCx = 0
                        End If
                        If Not DataReader("OBS") Is DBNull.Value Then
                            .OBS = CStr(DataReader("OBS"))
                        Else
                            .OBS = String.Empty
                        End If
                        If Not DataReader("IDLOTE") Is DBNull.Value Then
                            .IdLote = CInt(DataReader("IDLOTE"))
                        Else
                            .IdLote = 0
                        End If
                        If Not DataReader("DTBAIXA") Is DBNull.Value Then
                            .DtBaixa = CDate(DataReader("DTBAIXA"))
                        Else
                            .DtBaixa = Nothing
                        End If
                        If Not DataReader("LIBERADO") Is DBNull.Value Then
                            ' LIBERADO stays as text and is not converted to a Boolean here.
                            .Liberado = CStr(DataReader("LIBERADO"))
                        Else
                            .Liberado = String.Empty
                        End If
                        If Not DataReader("CODOPBX") Is DBNull.Value Then
                            .CodOPBX = CInt(DataReader("CODOPBX"))
                        Else
                            .CodOPBX = 0
                        End If
                        If Not DataReader("CODOPERADOR") Is DBNull.Value Then
                            .CodOperador = CInt(DataReader("CODOPERADOR"))
                        Else
                            .CodOperador = 0
                        End If
                        If Not DataReader("CODPDV") Is DBNull.Value Then
                            .CodPDV = CInt(DataReader("CODPDV"))
                        Else
                            .CodPDV = 0
                        End If
                        If Not DataReader("IDPGTO") Is DBNull.Value Then
                            .IdPGTO = CInt(DataReader("IDPGTO"))
                        Else
                            .IdPGTO = 0
                        End If
                        If Not DataReader("OPERADORA") Is DBNull.Value Then
                            .Operadora = CStr(DataReader("OPERADORA"))
                        Else
                            .Operadora = String.Empty
                        End If
                        If Not DataReader("OPERADORA") Is DBNull.Value Then
                            .Operadora = CStr(DataReader("OPERADORA"))
                        Else
                            .Operadora = String.Empty
                        End If
                        If Not DataReader("NSU") Is DBNull.Value Then
                            .NSU = CStr(DataReader("NSU"))
                        Else
                            .NSU = String.Empty
                        End If
                        If Not DataReader("NSUHOST") Is DBNull.Value Then
                            .NSUHOST = CStr(DataReader("NSUHOST"))
                        Else
                            .NSUHOST = String.Empty
                        End If
                        If Not DataReader("AUTORIZACAO") Is DBNull.Value Then
                            .Autorizacao = CStr(DataReader("AUTORIZACAO"))
                        Else
                            .Autorizacao = String.Empty
                        End If
                        ' CHAVE is read as plain text; a null key becomes an empty string.
                        If Not DataReader("CHAVE") Is DBNull.Value Then
                            .Chave = CStr(DataReader("CHAVE"))
                        Else
                            .Chave = String.Empty
                        End If
                    End With
                    ' One VO is added per row, in the order the reader returns the rows.
                    list.Add(CartaoIntegracaoVO)
                Loop
            End With
        Catch ex As Exception
            Throw ex
        Finally
            ' The null check covers a failure in the DAL call itself, when no reader was ever
            ' assigned.
            If Not DataReader Is Nothing Then
                DataReader.Close()
            End If
        End Try
        Return list
    End Function

    ''' <summary>
    ''' Uses the same pattern as _consultarCartao, applied to receivables to send. It builds one
    ''' AReceberEnviaIntegracaoVO per row of the DAL query on BDados, maps nulls to defaults and
    ''' closes the reader in Finally. It opens no connection of its own.
    ''' </summary>
    Friend Function _consultarAReceberEnvia(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As List(Of Comum.AReceberEnviaIntegracaoVO)
        Dim NotaSaidaDAL As INotaSaidaDAL
        NotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        Dim DataReader As Common.DbDataReader = Nothing
        Dim list As New List(Of Comum.AReceberEnviaIntegracaoVO)
        Try
            With NotaSaidaDAL
                DataReader = ._consultarAReceberEnvia(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
                Do While DataReader.Read
                    Dim AReceberEnviaIntegracaoVO As New Comum.AReceberEnviaIntegracaoVO()
                    With AReceberEnviaIntegracaoVO
                        If Not DataReader("DUPLICATA") Is DBNull.Value Then
                            .Duplicata = CStr(DataReader("DUPLICATA"))
                        Else
                            ' A null duplicate becomes the text "0" from CStr(0), not an empty
                            ' string as with the other text columns.
                            .Duplicata = CStr(0)
                        End If
                        If Not DataReader("NROCUPOM") Is DBNull.Value Then
                            .NroCupom = CStr(DataReader("NROCUPOM"))
                        Else
                            .NroCupom = String.Empty
                        End If
                        If Not DataReader("DOCNF") Is DBNull.Value Then
                            .DoCNF = CStr(DataReader("DOCNF"))
                        Else
                            .DoCNF = String.Empty
                        End If
                        If Not DataReader("OBS") Is DBNull.Value Then
                            .Obs = CStr(DataReader("OBS"))
                        Else
                            .Obs = String.Empty
                        End If
                        If Not DataReader("DTVENDA") Is DBNull.Value Then
                            .DtVenda = CDate(DataReader("DTVENDA"))
                        Else
                            .DtVenda = Nothing
                        End If
                        If Not DataReader("CODVENDEDOR") Is DBNull.Value Then
                            .CodVendedor = CInt(DataReader("CODVENDEDOR"))
                        Else
                            .CodVendedor = 0
                        End If
                        If Not DataReader("CODCOBRADOR") Is DBNull.Value Then
                            .CodCobrador = CInt(DataReader("CODCOBRADOR"))
                        Else
                            .CodCobrador = 0
                        End If
                        If Not DataReader("CODOPERADOR") Is DBNull.Value Then
                            .CodOperador = CInt(DataReader("CODOPERADOR"))
                        Else
                            .CodOperador = 0
                        End If
                        If Not DataReader("CODPARCEIRO") Is DBNull.Value Then
                            .CodParceiro = CInt(DataReader("CODPARCEIRO"))
                        Else
                            .CodParceiro = 0
                        End If
                        If Not DataReader("QUITADA") Is DBNull.Value Then
                            .Quitada = CStr(DataReader("QUITADA"))
                        Else
                            .Quitada = String.Empty
                        End If
                        If Not DataReader("LOGADO") Is DBNull.Value Then
                            .Logado = CStr(DataReader("LOGADO"))
                        Else
                            .Logado = String.Empty
                        End If
                        If Not DataReader("NROPEDIDO") Is DBNull.Value Then
                            .NroPedido = DataReader("NROPEDIDO").ToString.Trim
                        Else
                            .NroPedido = String.Empty
                        End If
                        If Not DataReader("NROPEDIDO") Is DBNull.Value Then
                            .NroPedido = CStr(DataReader("NROPEDIDO"))
                        Else
                            .NroPedido = CStr(0)
                        End If
                        If Not DataReader("CODEMPRESA") Is DBNull.Value Then
                            .CodEmpresa = CInt(DataReader("CODEMPRESA"))
                        Else
                            .CodEmpresa = 0
                        End If
                        If Not DataReader("GERADO") Is DBNull.Value Then
                            .Gerado = CStr(DataReader("GERADO"))
                        Else
                            .Gerado = String.Empty
                        End If
                        If Not DataReader("VALOR") Is DBNull.Value Then
                            .Valor = CDec(DataReader("VALOR"))
                        Else
                            .Valor = 0
                        End If
                        ' The interest rate is read as Decimal; a null rate counts as 0.
                        If Not DataReader("TXJUROS") Is DBNull.Value Then
                            .TxJuros = CDec(DataReader("TXJUROS"))
                        Else
                            .TxJuros = 0
                        End If
                        ' A null due date becomes Nothing, the default of the property type.
                        If Not DataReader("DTVENC") Is DBNull.Value Then
                            .DtVenc = CDate(DataReader("DTVENC"))
                        Else
                            .DtVenc = Nothing
                        End If
                        If Not DataReader("TIPODOC") Is DBNull.Value Then
                            .TipoDoc = CStr(DataReader("TIPODOC"))
                        Else
                            .TipoDoc = String.Empty
                        End If
                        If Not DataReader("NRODUP") Is DBNull.Value Then
                            .NroDup = CInt(DataReader("NRODUP"))
                        Else
                            .NroDup = 0
                        End If
                        If Not DataReader("CODPDV") Is DBNull.Value Then
                            .CodPDV = CInt(DataReader("CODPDV"))
                        Else
                            .CodPDV = 0
                        End If
                        If Not DataReader("IDPGTO") Is DBNull.Value Then
                            .IdPGTO = CInt(DataReader("IDPGTO"))
                        Else
                            .IdPGTO = 0
                        End If
                        If Not DataReader("CHAVE") Is DBNull.Value Then
                            .Chave = CStr(DataReader("CHAVE"))
                        Else
                            .Chave = String.Empty
                        End If
                    End With
                    list.Add(AReceberEnviaIntegracaoVO)
                Loop
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not DataReader Is Nothing Then
                DataReader.Close()
            End If
        End Try
        Return list
    End Function

    ''' <summary>
    ''' Loads remittance rows for a note, further narrowed by a table name and a key-column name.
    ''' Mapping follows the other readers: each row becomes a RemessaIntegracaoVO, nulls become
    ''' defaults, and the reader is closed in Finally.
    ''' </summary>
    Friend Function _consultarRemesa(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal Nmtabela As String, ByVal NmCampoChave As String) As List(Of Comum.RemessaIntegracaoVO)
        Dim NotaSaidaDAL As INotaSaidaDAL
        NotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        Dim DataReader As Common.DbDataReader = Nothing
        Dim list As New List(Of Comum.RemessaIntegracaoVO)
        Try
            With NotaSaidaDAL
                ' Nmtabela and NmCampoChave are handed to the DAL unchanged; no checks are made on
                ' them here.
                DataReader = ._consultarRemesa(BDados, CdPessoaUsuaria, CdTipoNF, NoNota, Nmtabela, NmCampoChave)
                Do While DataReader.Read
                    Dim RemessaIntegracaoVO As New Comum.RemessaIntegracaoVO()
                    With RemessaIntegracaoVO
                        If Not DataReader("ID") Is DBNull.Value Then
                            .ID = CInt(DataReader("ID"))
                        Else
                            .ID = 0
                        End If
                        If Not DataReader("TABELA") Is DBNull.Value Then
                            .Tabela = CStr(DataReader("TABELA"))
                        Else
                            ' A null table name becomes the text "0" rather than an empty string.
                            .Tabela = CStr(0)
                        End If
                        If Not DataReader("CAMPOCHAVE") Is DBNull.Value Then
                            .CampoChave = CStr(DataReader("CAMPOCHAVE"))
                        Else
                            .CampoChave = String.Empty
                        End If
                        If Not DataReader("CHAVE") Is DBNull.Value Then
                            .Chave = CStr(DataReader("CHAVE"))
                        Else
                            .Chave = String.Empty
                        End If
                        If Not DataReader("DATA") Is DBNull.Value Then
                            .Data = CDate(DataReader("DATA"))
                        Else
                            .Data = Nothing
                        End If
                        ' A null lot code becomes 0, the same value _incluirRemessaIntegracao
                        ' writes for every remittance it creates.
                        If Not DataReader("CODLOTE") Is DBNull.Value Then
                            .CodLote = CInt(DataReader("CODLOTE"))
                        Else
                            .CodLote = 0
                        End If
                    End With
                    list.Add(RemessaIntegracaoVO)
                Loop
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not DataReader Is Nothing Then
                DataReader.Close()
            End If
        End Try
        Return list
    End Function

    ''' <summary>
    ''' Inserts one sale record through the DAL the caller supplies, on the caller's Firebird
    ''' connection and transaction. Nothing is committed here; commit or rollback is left to the
    ''' caller, so this insert can share one transaction with the other _incluir* methods.
    ''' </summary>
    Friend Sub _incluirVendaIntegracao(ByRef FbConexao As FbConnection, ByRef FbTransacao As FbTransaction, ByVal dal As IVenda, ByVal VendaIntegracaoVO As Comum.VendaIntegracaoVO)
        dal._incluir(FbConexao, FbTransacao, VendaIntegracaoVO)
    End Sub

    ''' <summary>
    ''' Passes the sale-to-note link VO as-is to the supplied DAL, inside the caller's connection
    ''' and transaction.
    ''' </summary>
    Friend Sub _incluirVendaNotaSaidaIntegracao(ByRef FbConexao As FbConnection, ByRef FbTransacao As FbTransaction, ByVal dal As INFC, ByVal VendaNotaSaidaIntegracaoVO As Comum.VendaNotaSaidaIntegracaoVO)
        dal._incluir(FbConexao, FbTransacao, VendaNotaSaidaIntegracaoVO)
    End Sub

    ''' <summary>
    ''' Builds a RemessaIntegracaoVO from separate values and inserts it in the caller's
    ''' transaction. The ID comes from the caller, and CodLote is fixed at 0 for every remittance
    ''' written here.
    ''' </summary>
    Friend Sub _incluirRemessaIntegracao(ByRef FbConexao As FbConnection, ByRef FbTransacao As FbTransaction, ByVal dal As IRemessa, ByVal ID As Integer, ByVal Tabela As String, ByVal CampoChave As String, ByVal Chave As String, ByVal Data As Date)
        Dim RemessaIntegracaoVO As New Comum.RemessaIntegracaoVO()
        With RemessaIntegracaoVO
            .ID = ID
            .Tabela = Tabela
            .CampoChave = CampoChave
            .Chave = Chave
            .Data = Data
            .CodLote = 0
        End With
        dal._incluir(FbConexao, FbTransacao, RemessaIntegracaoVO)
    End Sub

    ''' <summary>
    ''' Inserts a cash-register sale record through the supplied DAL, within the caller's connection
    ''' and transaction.
    ''' </summary>
    Friend Sub _incluirCaixaVendaIntegracao(ByRef FbConexao As FbConnection, ByRef FbTransacao As FbTransaction, ByVal dal As ICaixaVenda, ByVal CaixaVendaIntegracaoVO As Comum.CaixaVendaIntegracaoVO)
        dal._incluir(FbConexao, FbTransacao, CaixaVendaIntegracaoVO)
    End Sub

    ''' <summary>
    ''' Inserts a card record in the caller's transaction; the VO has the same shape that
    ''' _consultarCartao reads back.
    ''' </summary>
    Friend Sub _incluirCartaoIntegracao(ByRef FbConexao As FbConnection, ByRef FbTransacao As FbTransaction, ByVal dal As ICartao, ByVal CartaoIntegracaoVO As Comum.CartaoIntegracaoVO)
        dal._incluir(FbConexao, FbTransacao, CartaoIntegracaoVO)
    End Sub

    ''' <summary>
    ''' Inserts a receivable-to-send record through the supplied DAL, within the caller's
    ''' transaction.
    ''' </summary>
    Friend Sub _incluirAReceberEnviaIntegracao(ByRef FbConexao As FbConnection, ByRef FbTransacao As FbTransaction, ByVal dal As IAReceberEnvia, ByVal AReceberEnviaIntegracaoVO As Comum.AReceberEnviaIntegracaoVO)
        dal._incluir(FbConexao, FbTransacao, AReceberEnviaIntegracaoVO)
    End Sub

    ''' <summary>
    ''' Returns the integer that the DAL's sale-identifier query produces through BDados. Like the
    ''' identifier methods below it, it builds a fresh DAL and opens no connection itself.
    ''' </summary>
    Friend Function _consultarIdentificadorDaVenda() As Integer
        Dim NotaSaidaDAL As INotaSaidaDAL
        NotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        With NotaSaidaDAL
            Return ._consultarIdentificadorDaVenda(BDados)
        End With
    End Function

    ''' <summary>
    ''' Same lookup for the cash-register sale identifier.
    ''' </summary>
    Friend Function _consultarIdentificadorDaCaixaVenda() As Integer
        Dim NotaSaidaDAL As INotaSaidaDAL
        NotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        With NotaSaidaDAL
            Return ._consultarIdentificadorDaCaixaVenda(BDados)
        End With
    End Function

    ''' <summary>
    ''' Same lookup for the card identifier.
    ''' </summary>
    Friend Function _consultarIdentificadorDaCartao() As Integer
        Dim NotaSaidaDAL As INotaSaidaDAL
        NotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        With NotaSaidaDAL
            Return ._consultarIdentificadorDaCartao(BDados)
        End With
    End Function

    ''' <summary>
    ''' Same lookup for the receivable-to-send identifier, through the DAL method spelled
    ''' _consultarIdentificadorDaReceverAEnviar.
    ''' </summary>
    Friend Function _consultarIdentificadorDaReceberAEnviar() As Integer
        Dim NotaSaidaDAL As INotaSaidaDAL
        NotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        With NotaSaidaDAL
            Return ._consultarIdentificadorDaReceverAEnviar(BDados)
        End With
    End Function

    ''' <summary>
    ''' Same lookup for the remittance identifier.
    ''' </summary>
    Friend Function _consultarIdentificadorDaRemessa() As Integer
        Dim NotaSaidaDAL As INotaSaidaDAL
        NotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        With NotaSaidaDAL
            Return ._consultarIdentificadorDaRemessa(BDados)
        End With
    End Function

#End Region

#Region "ItemNotaSaida"
    ''' <summary>
    ''' Saves the items of a whole note, identified by user, type and number, then recalculates the
    ''' note, all in one new transaction. RequiresNew starts a transaction of its own even when the
    ''' caller already has one, so these changes commit or roll back apart from any outer scope.
    ''' BDados is opened after the scope is created, so the connection is opened under that ambient
    ''' transaction.
    ''' </summary>
    Public Sub SalvarItemNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer)
        Dim ListaItemNota As New List(Of ItemNotaSaidaBO)
        Try
            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' The items are written first; the totalizing and tax steps below work from the
                ' items as they stand after this call and after the receipt removal.
                _salvarItemNotaSaida(CdPessoaUsuaria, CdTipoNF, NoNota)
                ' The note's receipt records are removed before the totals change.
                _excluirRecebimentoDeNFCeAlteradaOuExcluida(CdPessoaUsuaria, CdTipoNF, NoNota)

                ' These three steps take the user from Contexto.CdPessoaUsuaria rather than from
                ' the argument, so they act on the note of the current context's user. They run in
                ' a fixed order: totals first, then tax information, then the PIS/COFINS CST and
                ' nature.
                _totalizarNotaSaida(BDados, Contexto.CdPessoaUsuaria, CdTipoNF, NoNota)
                _atualizarInformacaoImpostosNotaSaida(BDados, Contexto.CdPessoaUsuaria, CdTipoNF, NoNota)
                _atualizarCstENaturezaPisCofins(BDados, Contexto.CdPessoaUsuaria, CdTipoNF, NoNota)

                ' Complete is reached only if every step above succeeded; any exception leaves the
                ' scope uncompleted, and disposing it rolls all of the above back.
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' This runs after the Using block has disposed the scope, so the connection is closed
            ' whether the transaction committed or rolled back.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Saves a single item, then clears the note's receipts and recalculates totals, taxes and
    ''' PIS/COFINS data, all in a new independent transaction.
    ''' </summary>
    Public Sub SalvarItemNotaSaida(ByVal ItemNotaSaidaBO As ItemNotaSaidaBO)
        Try
            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' The check runs inside the transaction before any write, so a rejected note
                ' throws with nothing changed; the message lists the note states that are
                ' accepted.
                If Not _verificaSePodeIncluirItemNaNota(ItemNotaSaidaBO.CdPessoaUsuaria, ItemNotaSaidaBO.CdTipoNF, ItemNotaSaidaBO.NoNota) Then
                    Throw New System.Exception("Para incluir o item na NFCe a condição é No_AndamentoVenda = 0 Ou 1 ,o No_StatusNFe = 0 e Ds_XML Is NULL")
                End If
                ' False is always passed as IcEditandoItem here; SalvarItemNota lets the caller
                ' choose that flag.
                _salvarItemNotaSaida(ItemNotaSaidaBO, False)
                _excluirRecebimentoDeNFCeAlteradaOuExcluida(ItemNotaSaidaBO.CdPessoaUsuaria, ItemNotaSaidaBO.CdTipoNF, ItemNotaSaidaBO.NoNota)
                _totalizarNotaSaida(BDados, Contexto.CdPessoaUsuaria, ItemNotaSaidaBO.CdTipoNF, ItemNotaSaidaBO.NoNota)
                _atualizarInformacaoImpostosNotaSaida(BDados, Contexto.CdPessoaUsuaria, ItemNotaSaidaBO.CdTipoNF, ItemNotaSaidaBO.NoNota)
                _atualizarCstENaturezaPisCofins(BDados, Contexto.CdPessoaUsuaria, ItemNotaSaidaBO.CdTipoNF, ItemNotaSaidaBO.NoNota)
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Saves one item without a TransactionScope, without the inclusion check and without removing
    ''' receipts or recalculating anything. The note's totals and taxes therefore stay as they were
    ''' until another method recalculates them.
    ''' </summary>
    Public Sub SalvarItemNota(ByVal ItemNotaSaidaBO As ItemNotaSaidaBO, ByVal IcEditandoItem As Boolean)
        Try
            BDados.AbrirConexao()
            _salvarItemNotaSaida(ItemNotaSaidaBO, IcEditandoItem)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one item by its number and recalculates totals in a new transaction. The same state
    ''' check used for inclusion applies, so an item can only be removed while the note passes
    ''' _verificaSePodeIncluirItemNaNota.
    ''' </summary>
    Public Sub ExcluirItemNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal NoItem As Integer, Optional ByVal CdAbastecimento As Integer = 0)
        Try
            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                If Not _verificaSePodeIncluirItemNaNota(CdPessoaUsuaria, CdTipoNF, NoNota) Then
                    Throw New System.Exception("Para incluir o item na NFCe a condição é No_AndamentoVenda = 0 Ou 1 ,o No_StatusNFe = 0 e Ds_XML Is NULL")
                End If
                _excluirItemNotaSaida(CdPessoaUsuaria, CdTipoNF, NoNota, NoItem)
                ' Here receipts are removed only for NFCeEmissaoPropria notes, while the other
                ' delete and save methods remove them for any note type.
                If CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria Then
                    _excluirRecebimentoDeNFCeAlteradaOuExcluida(CdPessoaUsuaria, CdTipoNF, NoNota)
                End If
                ' A CdAbastecimento above 0 is passed to _voltarAbastecimentoParaPendente inside
                ' the same transaction, so it takes effect only if the deletion commits. For
                ' example, ExcluirItemNotaSaida(u, t, n, 3, 57) deletes item 3 and passes 57 on,
                ' while the default of 0 skips this step.
                If CdAbastecimento > 0 Then
                    _AbastecimentoBP()._voltarAbastecimentoParaPendente(CdPessoaUsuaria, CdAbastecimento)
                End If
                ' Only the totals are recalculated here, using the CdPessoaUsuaria argument rather
                ' than Contexto; tax information and the PIS/COFINS CST and nature are not
                ' refreshed.
                _totalizarNotaSaida(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the note's items by product code instead of by item number, then clears receipts and
    ''' recalculates totals in a new transaction. Unlike ExcluirItemNotaSaida, it makes no inclusion
    ''' check first.
    ''' </summary>
    Public Sub ExcluirItemNotaSaidaComBaseNoProduto(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal CdProduto As Integer)
        Try
            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                _excluirItemNotaSaidaComBaseNoProduto(CdPessoaUsuaria, CdTipoNF, NoNota, CdProduto)
                _excluirRecebimentoDeNFCeAlteradaOuExcluida(CdPessoaUsuaria, CdTipoNF, NoNota)
                _totalizarNotaSaida(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Removes all items of the note, clears its receipts and recalculates totals in a new
    ''' transaction, also without the inclusion check, so the totals afterwards come from an empty
    ''' item set.
    ''' </summary>
    Public Sub ExcluirTodosItemNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer)
        Try
            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                _excluirTodosItemNotaSaida(CdPessoaUsuaria, CdTipoNF, NoNota)
                _excluirRecebimentoDeNFCeAlteradaOuExcluida(CdPessoaUsuaria, CdTipoNF, NoNota)
                _totalizarNotaSaida(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Read-only calls such as this one open BDados without a TransactionScope; Finally still
    ''' closes the connection after the return value has been computed.
    ''' </summary>
    Public Function ObterItemNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal NoItem As Integer) As ItemNotaSaidaBO
        Try
            BDados.AbrirConexao()
            Return _obterItemNotaSaida(CdPessoaUsuaria, CdTipoNF, NoNota, NoItem)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Lists the note's items through _consultarItemNotaSaida, passing a fixed 0 as its fourth
    ''' argument.
    ''' </summary>
    Public Function ConsultarItemNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As List(Of ItemNotaSaidaBO)
        Try
            BDados.AbrirConexao()
            Return _consultarItemNotaSaida(CdPessoaUsuaria, CdTipoNF, NoNota, 0)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns the NotaSaidaRecebimentoVO built by
    ''' _verificaSeValorDoRecebimentoComValorDaNotaFiscal on an open BDados; no transaction is
    ''' opened.
    ''' </summary>
    Public Function VerificaSeValorDoRecebimentoComValorDaNotaFiscal(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As Comum.NotaSaidaRecebimentoVO
        Try
            BDados.AbrirConexao()
            Return _verificaSeValorDoRecebimentoComValorDaNotaFiscal(CdPessoaUsuaria, CdTipoNF, NoNota)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns the NotaSaidaRecebimentoVO built by
    ''' _VerificaSeCaixaDoRecebimentoEDiferenteDoCaixaDaNotaDeSaida, read on an open BDados without
    ''' a transaction.
    ''' </summary>
    Public Function VerificaSeCaixaDoRecebimentoEDiferenteDoCaixaDaNotaDeSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As Comum.NotaSaidaRecebimentoVO
        Try
            BDados.AbrirConexao()
            Return _VerificaSeCaixaDoRecebimentoEDiferenteDoCaixaDaNotaDeSaida(CdPessoaUsuaria, CdTipoNF, NoNota)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    Public Function ObterDiferencaPrecoTabelaNoItemNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As Decimal
        ' The DAL is created before the Try, so if the factory throws, the exception escapes
        ' before BDados is opened and FecharConexao is never called.
        Dim NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        Try
            BDados.AbrirConexao()
            ' The DAL method is called directly with BDados rather than through a private helper,
            ' and its Decimal result is returned unchanged.
            Return NotaSaidaDAL._obterDiferencaPrecoTabelaNoItemNotaSaida(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

#End Region

End Class
