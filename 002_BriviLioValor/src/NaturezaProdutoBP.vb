' Business-layer access to product tax-nature records. Each record has a code, a name, a
' tax-situation value and many CFOP-style code columns. A guarded method checks permission, gets
' rows from a DAL made by FabricaDeDados, and copies each reader column into a NaturezaProdutoBO,
' turning DBNull into a per-field default. The public methods open and close the shared
' BancoDeDados themselves, while the Friend _consultar and _obter leave it to a caller that
' already holds it open. Writes go through the BO's own methods after DefinirBDados hands it this
' connection, and Salvar and Excluir wrap them in a new TransactionScope.
Imports System.Transactions

Public Class NaturezaProdutoBP

    ''' <summary>
    ''' Handler shape for progress notices: one string that carries the description of the current
    ''' step.
    ''' </summary>
    Public Delegate Sub AndamentoNaturezaProdutoEventHandler(ByVal DsAndamento As String)

    ''' <summary>
    ''' Progress event that listeners can attach to; each handler receives the step description
    ''' through the delegate declared above.
    ''' </summary>
    Public Event AndamentoNaturezaProduto As AndamentoNaturezaProdutoEventHandler

#Region "Construtoras e destrutoras"
    ''' <summary>
    ''' Construction without a module is refused outright, because the module decides which
    ''' BancoDeDados the instance uses. Any New NaturezaProdutoBP() with no arguments raises
    ''' ContrutorBPSemModuloException, so no instance can exist without a connection choice.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe NaturezaProdutoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Public constructor: builds a fresh BancoDeDados for the given module and keeps the user for
    ''' later permission lookups. Both arguments are ByRef, but neither is reassigned here, so the
    ''' caller's variables come back as they were passed.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Each listed module maps to a BancoDeDados built with that same enum value and an empty
        ' second argument. A module value not covered by these cases leaves _BDados as Nothing,
        ' and the first BDados.AbrirConexao in any later method then fails with a null reference.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.CTe
                ' Every branch passes an empty string as the second BancoDeDados argument;
                ' supporting another module means adding another Case here, or the instance ends
                ' up with no connection object.
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTe, "")
            Case Comum.Enumerador.ModuloSistema.MDFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MDFe, "")
            Case Comum.Enumerador.ModuloSistema.NFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFe, "")
            Case Comum.Enumerador.ModuloSistema.NFCe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFCe, "")
            Case Comum.Enumerador.ModuloSistema.Valor_CarracaRecupera
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Valor_CarracaRecupera, "")
            Case Comum.Enumerador.ModuloSistema.CarracaRecupera
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CarracaRecupera, "")
            Case Comum.Enumerador.ModuloSistema.ValorSAC
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorSAC, "")
            Case Comum.Enumerador.ModuloSistema.SOL
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SOL, "")
            Case Comum.Enumerador.ModuloSistema.Marketplace
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Marketplace, "")
            Case Comum.Enumerador.ModuloSistema.ValorMobileLink
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorMobileLink, "")
            Case Comum.Enumerador.ModuloSistema.APP
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.APP, "")
        End Select
        ' The user is stored as given and is resolved to a UsuarioBO through Contexto inside
        ' _acessoPermitido on every guarded call, not once here.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Friend overload for code in the same assembly that already owns a BancoDeDados. The instance
    ''' stores that same reference, so it shares the caller's connection and any transaction that
    ''' connection takes part in. Pair it with _consultar or _obter, which do not open or close the
    ''' connection themselves.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Propriedades"
    ''' <summary>
    ''' Connection wrapper used by every method. A constructor sets it once and nothing replaces it
    ''' afterwards; each BO gets it through its constructor or through DefinirBDados.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Read-only, so callers can reuse the same connection, for example with another instance built
    ''' through the Friend constructor, but cannot swap it out.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' User identity captured at construction; it is looked up again through Contexto on every
    ''' permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
    ''' <summary>
    ''' Read-only view of the stored user; Me.usuarioVO is the value _acessoPermitido passes to
    ''' Contexto._obterUsuario.
    ''' </summary>
    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region

#Region "Consultar"

    ''' <summary>
    ''' Returns every record the DAL matches for the optional code and name filters, opening and
    ''' closing the connection itself. The defaults 0 and empty string are passed through unchanged,
    ''' so the DAL's _consultar decides what they mean as filters. When no rows match, the result is
    ''' an empty list, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdNatureza As Integer = 0, Optional ByVal NmNatureza As String = "") As List(Of NaturezaProdutoBO)
        ' A fresh DAL instance comes from the factory on each call; no DAL is kept between calls.
        Dim NaturezaProdutoDAL As INaturezaProdutoDAL = FabricaDeDados.FabricarNaturezaProdutoDAL
        ' Starts as Nothing so the Finally block can tell whether the DAL ever returned a reader,
        ' for example when the permission check throws first.
        Dim dr As Common.DbDataReader = Nothing
        ' Created before the query, so a result set with zero rows still returns this empty list
        ' to the caller.
        Dim ListNaturezaProduto As New List(Of NaturezaProdutoBO)
        Try
            ' Opened before the permission check, because _acessoPermitido passes BDados to
            ' Contexto._obterUsuario to resolve the user.
            BDados.AbrirConexao()

            ' The guard runs before any query, so a refused caller never reaches the DAL; the
            ' exception still passes through Finally, which closes the connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader streams rows from the open connection, so the connection has to stay open
            ' until the loop below finishes.
            dr = NaturezaProdutoDAL._consultar(BDados, CdNatureza, NmNatureza)

            ' Each Read moves to the next row. The loop ends when the result set is used up,
            ' giving one BO per row in the order the DAL returns them.
            Do While dr.Read()
                ' Each BO receives this same BancoDeDados, so later calls made on it work against
                ' this class's connection.
                Dim NaturezaProdutoBO = New NaturezaProdutoBO(BDados)
                With NaturezaProdutoBO
                    ' Pattern for every field below: a non-null column value is assigned by
                    ' implicit conversion from the Object the reader returns, and DBNull gets a
                    ' fixed default instead. A column missing from the DAL's result set makes
                    ' dr(name) throw. The DAL query must therefore return every column named in
                    ' this block.
                    If Not dr("Cd_CFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao") Is DBNull.Value Then
                        .CdCFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao = dr("Cd_CFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao")
                    Else
                        ' This column defaults to Nothing, while most CFOP columns default to
                        ' String.Empty. If the property is a String, callers get a null reference
                        ' here instead of an empty string and must test for both.
                        .CdCFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao = Nothing
                    End If
                    If Not dr("Cd_CFOPCompraConsumoEstadual") Is DBNull.Value Then
                        .CdCFOPCompraConsumoEstadual = dr("Cd_CFOPCompraConsumoEstadual")
                    Else
                        ' Empty-string default: a NULL in the database and an empty code read back
                        ' the same way for this field.
                        .CdCFOPCompraConsumoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPCompraConsumoInterestadual") Is DBNull.Value Then
                        .CdCFOPCompraConsumoInterestadual = dr("Cd_CFOPCompraConsumoInterestadual")
                    Else
                        .CdCFOPCompraConsumoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPCompraDeBemParaAtivoImobilizadoEstadual") Is DBNull.Value Then
                        .CdCFOPCompraDeBemParaAtivoImobilizadoEstadual = dr("Cd_CFOPCompraDeBemParaAtivoImobilizadoEstadual")
                    Else
                        ' The statewide fixed-asset purchase code defaults to Nothing, but its
                        ' interstate twin in the next field defaults to String.Empty, so the pair
                        ' does not share one empty representation.
                        .CdCFOPCompraDeBemParaAtivoImobilizadoEstadual = Nothing
                    End If
                    If Not dr("Cd_CFOPCompraDeBemParaAtivoImobilizadoInterestadual") Is DBNull.Value Then
                        .CdCFOPCompraDeBemParaAtivoImobilizadoInterestadual = dr("Cd_CFOPCompraDeBemParaAtivoImobilizadoInterestadual")
                    Else
                        .CdCFOPCompraDeBemParaAtivoImobilizadoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPCompraEstadual") Is DBNull.Value Then
                        .CdCFOPCompraEstadual = dr("Cd_CFOPCompraEstadual")
                    Else
                        .CdCFOPCompraEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPCompraInterestadual") Is DBNull.Value Then
                        .CdCFOPCompraInterestadual = dr("Cd_CFOPCompraInterestadual")
                    Else
                        .CdCFOPCompraInterestadual = String.Empty
                    End If
                    ' Only the interstate variant of this CompRemessaConserto code is read, and
                    ' the column name must match the DAL's spelling exactly.
                    If Not dr("Cd_CFOPCompRemessaConsertoInterestadual") Is DBNull.Value Then
                        .CdCFOPCompRemessaConsertoInterestadual = dr("Cd_CFOPCompRemessaConsertoInterestadual")
                    Else
                        .CdCFOPCompRemessaConsertoInterestadual = String.Empty
                    End If
                    ' Both consignment-return fields default to Nothing on NULL. The interstate
                    ' one is spelled Intestadual in both column and property, and that spelling
                    ' must match the result set exactly.
                    If Not dr("Cd_CFOPDevolucaoConsignacaoEstadual") Is DBNull.Value Then
                        .CdCFOPDevolucaoConsignacaoEstadual = dr("Cd_CFOPDevolucaoConsignacaoEstadual")
                    Else
                        .CdCFOPDevolucaoConsignacaoEstadual = Nothing
                    End If
                    If Not dr("Cd_CFOPDevolucaoConsignacaoIntestadual") Is DBNull.Value Then
                        .CdCFOPDevolucaoConsignacaoIntestadual = dr("Cd_CFOPDevolucaoConsignacaoIntestadual")
                    Else
                        .CdCFOPDevolucaoConsignacaoIntestadual = Nothing
                    End If
                    If Not dr("Cd_CFOPDevolucaoEstadual") Is DBNull.Value Then
                        .CdCFOPDevolucaoEstadual = dr("Cd_CFOPDevolucaoEstadual")
                    Else
                        .CdCFOPDevolucaoEstadual = String.Empty
                    End If
                    ' The statewide and interstate return codes both default to String.Empty.
                    If Not dr("Cd_CFOPDevolucaoInterestadual") Is DBNull.Value Then
                        .CdCFOPDevolucaoInterestadual = dr("Cd_CFOPDevolucaoInterestadual")
                    Else
                        .CdCFOPDevolucaoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPDevolucaoRemessaGarantiaEstadual") Is DBNull.Value Then
                        .CdCFOPDevolucaoRemessaGarantiaEstadual = dr("Cd_CFOPDevolucaoRemessaGarantiaEstadual")
                    Else
                        .CdCFOPDevolucaoRemessaGarantiaEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPDevolucaoRemessaGarantiaInterestadual") Is DBNull.Value Then
                        .CdCFOPDevolucaoRemessaGarantiaInterestadual = dr("Cd_CFOPDevolucaoRemessaGarantiaInterestadual")
                    Else
                        .CdCFOPDevolucaoRemessaGarantiaInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPEntradaBonificacaoDoacaoBrindeEstadual") Is DBNull.Value Then
                        .CdCFOPEntradaBonificacaoDoacaoBrindeEstadual = dr("Cd_CFOPEntradaBonificacaoDoacaoBrindeEstadual")
                    Else
                        .CdCFOPEntradaBonificacaoDoacaoBrindeEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPEntradaBonificacaoDoacaoBrindeInterestadual") Is DBNull.Value Then
                        .CdCFOPEntradaBonificacaoDoacaoBrindeInterestadual = dr("Cd_CFOPEntradaBonificacaoDoacaoBrindeInterestadual")
                    Else
                        .CdCFOPEntradaBonificacaoDoacaoBrindeInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPNotaCupomEstadual") Is DBNull.Value Then
                        .CdCFOPNotaCupomEstadual = dr("Cd_CFOPNotaCupomEstadual")
                    Else
                        .CdCFOPNotaCupomEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPNotaCupomInterestadual") Is DBNull.Value Then
                        .CdCFOPNotaCupomInterestadual = dr("Cd_CFOPNotaCupomInterestadual")
                    Else
                        .CdCFOPNotaCupomInterestadual = String.Empty
                    End If
                    ' The outgoing bonus/donation/gift fields default to Nothing, while the
                    ' incoming counterparts read just above default to String.Empty.
                    If Not dr("Cd_CFOPRemessaBonificacaoDoacaoOuBrindeEstadual") Is DBNull.Value Then
                        .CdCFOPRemessaBonificacaoDoacaoOuBrindeEstadual = dr("Cd_CFOPRemessaBonificacaoDoacaoOuBrindeEstadual")
                    Else
                        .CdCFOPRemessaBonificacaoDoacaoOuBrindeEstadual = Nothing
                    End If
                    If Not dr("Cd_CFOPRemessaBonificacaoDoacaoOuBrindeInterestadual") Is DBNull.Value Then
                        .CdCFOPRemessaBonificacaoDoacaoOuBrindeInterestadual = dr("Cd_CFOPRemessaBonificacaoDoacaoOuBrindeInterestadual")
                    Else
                        .CdCFOPRemessaBonificacaoDoacaoOuBrindeInterestadual = Nothing
                    End If
                    If Not dr("Cd_CFOPRemessaConsertoEstadual") Is DBNull.Value Then
                        .CdCFOPRemessaConsertoEstadual = dr("Cd_CFOPRemessaConsertoEstadual")
                    Else
                        .CdCFOPRemessaConsertoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPRemessaConsertoInterestadual") Is DBNull.Value Then
                        .CdCFOPRemessaConsertoInterestadual = dr("Cd_CFOPRemessaConsertoInterestadual")
                    Else
                        .CdCFOPRemessaConsertoInterestadual = String.Empty
                    End If
                    ' The consignment shipment pair behaves like the consignment-return pair:
                    ' Nothing on NULL, with the Intestadual spelling in both column and property
                    ' name.
                    If Not dr("Cd_CFOPRemessaConsignacaoEstadual") Is DBNull.Value Then
                        .CdCFOPRemessaConsignacaoEstadual = dr("Cd_CFOPRemessaConsignacaoEstadual")
                    Else
                        .CdCFOPRemessaConsignacaoEstadual = Nothing
                    End If
                    If Not dr("Cd_CFOPRemessaConsignacaoIntestadual") Is DBNull.Value Then
                        .CdCFOPRemessaConsignacaoIntestadual = dr("Cd_CFOPRemessaConsignacaoIntestadual")
                    Else
                        .CdCFOPRemessaConsignacaoIntestadual = Nothing
                    End If
                    ' The loan-of-goods shipment fields here default to Nothing; the separate
                    ' Cd_CFOPComodato columns read further down default to String.Empty.
                    If Not dr("Cd_CFOPRemessaDeBemPorComodatoEstadual") Is DBNull.Value Then
                        .CdCFOPRemessaDeBemPorComodatoEstadual = dr("Cd_CFOPRemessaDeBemPorComodatoEstadual")
                    Else
                        .CdCFOPRemessaDeBemPorComodatoEstadual = Nothing
                    End If
                    If Not dr("Cd_CFOPRemessaDeBemPorComodatoInterestadual") Is DBNull.Value Then
                        .CdCFOPRemessaDeBemPorComodatoInterestadual = dr("Cd_CFOPRemessaDeBemPorComodatoInterestadual")
                    Else
                        .CdCFOPRemessaDeBemPorComodatoInterestadual = Nothing
                    End If
                    If Not dr("Cd_CFOPSimplesRemessaEstadual") Is DBNull.Value Then
                        .CdCFOPSimplesRemessaEstadual = dr("Cd_CFOPSimplesRemessaEstadual")
                    Else
                        .CdCFOPSimplesRemessaEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPSimplesRemessaInterestadual") Is DBNull.Value Then
                        .CdCFOPSimplesRemessaInterestadual = dr("Cd_CFOPSimplesRemessaInterestadual")
                    Else
                        .CdCFOPSimplesRemessaInterestadual = String.Empty
                    End If
                    ' The inter-branch transfer codes, statewide and interstate, default to
                    ' String.Empty.
                    If Not dr("Cd_CFOPTransferenciaEntreFiliaisEstadual") Is DBNull.Value Then
                        .CdCFOPTransferenciaEntreFiliaisEstadual = dr("Cd_CFOPTransferenciaEntreFiliaisEstadual")
                    Else
                        .CdCFOPTransferenciaEntreFiliaisEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPTransferenciaEntreFiliaisInterestadual") Is DBNull.Value Then
                        .CdCFOPTransferenciaEntreFiliaisInterestadual = dr("Cd_CFOPTransferenciaEntreFiliaisInterestadual")
                    Else
                        .CdCFOPTransferenciaEntreFiliaisInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPTrocaProdutoEstadual") Is DBNull.Value Then
                        .CdCFOPTrocaProdutoEstadual = dr("Cd_CFOPTrocaProdutoEstadual")
                    Else
                        .CdCFOPTrocaProdutoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPTrocaProdutoInterestadual") Is DBNull.Value Then
                        .CdCFOPTrocaProdutoInterestadual = dr("Cd_CFOPTrocaProdutoInterestadual")
                    Else
                        .CdCFOPTrocaProdutoInterestadual = String.Empty
                    End If
                    ' The advance-sale codes default to Nothing on NULL; the plain sale codes in
                    ' the next two fields default to String.Empty.
                    If Not dr("Cd_CFOPVendaAntecipadaEstadual") Is DBNull.Value Then
                        .CdCFOPVendaAntecipadaEstadual = dr("Cd_CFOPVendaAntecipadaEstadual")
                    Else
                        .CdCFOPVendaAntecipadaEstadual = Nothing
                    End If
                    If Not dr("Cd_CFOPVendaAntecipadaInterestadual") Is DBNull.Value Then
                        .CdCFOPVendaAntecipadaInterestadual = dr("Cd_CFOPVendaAntecipadaInterestadual")
                    Else
                        .CdCFOPVendaAntecipadaInterestadual = Nothing
                    End If
                    ' The sale codes use String.Empty, unlike the advance-sale pair just above.
                    If Not dr("Cd_CFOPVendaEstadual") Is DBNull.Value Then
                        .CdCFOPVendaEstadual = dr("Cd_CFOPVendaEstadual")
                    Else
                        .CdCFOPVendaEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPVendaInterestadual") Is DBNull.Value Then
                        .CdCFOPVendaInterestadual = dr("Cd_CFOPVendaInterestadual")
                    Else
                        .CdCFOPVendaInterestadual = String.Empty
                    End If
                    ' The CdComp fields are a second set of codes alongside the CFOP ones, and
                    ' every one of them defaults to String.Empty.
                    If Not dr("Cd_CompCFOPCompraEstadual") Is DBNull.Value Then
                        .CdCompCFOPCompraEstadual = dr("Cd_CompCFOPCompraEstadual")
                    Else
                        .CdCompCFOPCompraEstadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPCompraInterestadual") Is DBNull.Value Then
                        .CdCompCFOPCompraInterestadual = dr("Cd_CompCFOPCompraInterestadual")
                    Else
                        .CdCompCFOPCompraInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPDevolucaoEstadual") Is DBNull.Value Then
                        .CdCompCFOPDevolucaoEstadual = dr("Cd_CompCFOPDevolucaoEstadual")
                    Else
                        .CdCompCFOPDevolucaoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPDevolucaoInterestadual") Is DBNull.Value Then
                        .CdCompCFOPDevolucaoInterestadual = dr("Cd_CompCFOPDevolucaoInterestadual")
                    Else
                        .CdCompCFOPDevolucaoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPNotaCupomEstadual") Is DBNull.Value Then
                        .CdCompCFOPNotaCupomEstadual = dr("Cd_CompCFOPNotaCupomEstadual")
                    Else
                        .CdCompCFOPNotaCupomEstadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPNotaCupomInterestadual") Is DBNull.Value Then
                        .CdCompCFOPNotaCupomInterestadual = dr("Cd_CompCFOPNotaCupomInterestadual")
                    Else
                        .CdCompCFOPNotaCupomInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPRemessaConsertoEstadual") Is DBNull.Value Then
                        .CdCompCFOPRemessaConsertoEstadual = dr("Cd_CompCFOPRemessaConsertoEstadual")
                    Else
                        .CdCompCFOPRemessaConsertoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPSimplesRemessaEstadual") Is DBNull.Value Then
                        .CdCompCFOPSimplesRemessaEstadual = dr("Cd_CompCFOPSimplesRemessaEstadual")
                    Else
                        .CdCompCFOPSimplesRemessaEstadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPSimplesRemessaInterestadual") Is DBNull.Value Then
                        .CdCompCFOPSimplesRemessaInterestadual = dr("Cd_CompCFOPSimplesRemessaInterestadual")
                    Else
                        .CdCompCFOPSimplesRemessaInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPVendaEstadual") Is DBNull.Value Then
                        .CdCompCFOPVendaEstadual = dr("Cd_CompCFOPVendaEstadual")
                    Else
                        .CdCompCFOPVendaEstadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPVendaInterestadual") Is DBNull.Value Then
                        .CdCompCFOPVendaInterestadual = dr("Cd_CompCFOPVendaInterestadual")
                    Else
                        .CdCompCFOPVendaInterestadual = String.Empty
                    End If
                    ' The record's key. NULL becomes Nothing; if the property is an Integer that
                    ' is 0, the same value Obter rejects as meaning no code was given.
                    If Not dr("Cd_Natureza") Is DBNull.Value Then
                        .CdNatureza = dr("Cd_Natureza")
                    Else
                        .CdNatureza = Nothing
                    End If
                    ' A NULL flag means False in this method. Obter assigns Nothing for the same
                    ' case, which also converts to False if the property is Boolean.
                    If Not dr("Ic_DestacarIcmsST") Is DBNull.Value Then
                        .IcDestacarIcmsST = dr("Ic_DestacarIcmsST")
                    Else
                        .IcDestacarIcmsST = False
                    End If
                    ' Synchronisation flag, False on NULL.
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    ' The name and the tax-situation value fall back to String.Empty, so a record
                    ' read here never carries a null name.
                    If Not dr("Nm_Natureza") Is DBNull.Value Then
                        .NmNatureza = dr("Nm_Natureza")
                    Else
                        .NmNatureza = String.Empty
                    End If
                    If Not dr("No_SitTributaria") Is DBNull.Value Then
                        .NoSitTributaria = dr("No_SitTributaria")
                    Else
                        .NoSitTributaria = String.Empty
                    End If
                    ' Codes for other unspecified outgoing movements, String.Empty on NULL.
                    If Not dr("Cd_CFOPOutrasSaidasNaoEspecificadasEstadual") Is DBNull.Value Then
                        .CdCFOPOutrasSaidasNaoEspecificadasEstadual = dr("Cd_CFOPOutrasSaidasNaoEspecificadasEstadual")
                    Else
                        .CdCFOPOutrasSaidasNaoEspecificadasEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPOutrasSaidasNaoEspecificadasInterestadual") Is DBNull.Value Then
                        .CdCFOPOutrasSaidasNaoEspecificadasInterestadual = dr("Cd_CFOPOutrasSaidasNaoEspecificadasInterestadual")
                    Else
                        .CdCFOPOutrasSaidasNaoEspecificadasInterestadual = String.Empty
                    End If
                    ' Comodato codes come from their own columns, separate from the
                    ' RemessaDeBemPorComodato pair, and default to String.Empty rather than
                    ' Nothing.
                    If Not dr("Cd_CFOPComodatoEstadual") Is DBNull.Value Then
                        .CdCFOPComodatoEstadual = dr("Cd_CFOPComodatoEstadual")
                    Else
                        .CdCFOPComodatoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPComodatoInterestadual") Is DBNull.Value Then
                        .CdCFOPComodatoInterestadual = dr("Cd_CFOPComodatoInterestadual")
                    Else
                        .CdCFOPComodatoInterestadual = String.Empty
                    End If
                    ' Restitution and complement codes for quantitative ICMS-ST adjustments, each
                    ' defaulting to String.Empty.
                    If Not dr("Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual") Is DBNull.Value Then
                        .CdCFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual = dr("Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual")
                    Else
                        .CdCFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual") Is DBNull.Value Then
                        .CdCFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual = dr("Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual")
                    Else
                        .CdCFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPComplementoDeIcmsStAspectoQuantitativoEstadual") Is DBNull.Value Then
                        .CdCFOPComplementoDeIcmsStAspectoQuantitativoEstadual = dr("Cd_CFOPComplementoDeIcmsStAspectoQuantitativoEstadual")
                    Else
                        .CdCFOPComplementoDeIcmsStAspectoQuantitativoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPComplementoDeIcmsStAspectoQuantitativoInterestadual") Is DBNull.Value Then
                        .CdCFOPComplementoDeIcmsStAspectoQuantitativoInterestadual = dr("Cd_CFOPComplementoDeIcmsStAspectoQuantitativoInterestadual")
                    Else
                        .CdCFOPComplementoDeIcmsStAspectoQuantitativoInterestadual = String.Empty
                    End If
                    ' Goods-return codes, String.Empty on NULL.
                    If Not dr("Cd_CFOPRetornoDeMercadoriaEstadual") Is DBNull.Value Then
                        .CdCFOPRetornoDeMercadoriaEstadual = dr("Cd_CFOPRetornoDeMercadoriaEstadual")
                    Else
                        .CdCFOPRetornoDeMercadoriaEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPRetornoDeMercadoriaInterestadual") Is DBNull.Value Then
                        .CdCFOPRetornoDeMercadoriaInterestadual = dr("Cd_CFOPRetornoDeMercadoriaInterestadual")
                    Else
                        .CdCFOPRetornoDeMercadoriaInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPRetornoDeMercadoriaInterestadual") Is DBNull.Value Then
                        .CdCFOPRetornoDeMercadoriaInterestadual = dr("Cd_CFOPRetornoDeMercadoriaInterestadual")
                    Else
                        .CdCFOPRetornoDeMercadoriaInterestadual = String.Empty
                    End If
                    ' Only the interstate warranty-replacement column is read; this mapping has no
                    ' statewide counterpart.
                    If Not dr("Cd_CFOPSubstituicaoEmGarantiaInterestadual") Is DBNull.Value Then
                        .CdCFOPSubstituicaoEmGarantiaInterestadual = dr("Cd_CFOPSubstituicaoEmGarantiaInterestadual")
                    Else
                        .CdCFOPSubstituicaoEmGarantiaInterestadual = String.Empty
                    End If
                    ' The checksum number defaults to 0 on NULL. It is copied onto the BO with the
                    ' rest of the row; nothing in this class compares it.
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' The BO is added only after all fields are set, so a conversion failure part-way
                ' through a row aborts the whole call instead of adding a half-filled BO.
                ListNaturezaProduto.Add(NaturezaProdutoBO)
            Loop
        Catch ex As Exception
            ' Any failure, including the permission exception and conversion errors from the
            ' mapping, goes back to the caller, and the partly built list is discarded.
            Throw ex
        Finally
            ' Runs on success and on failure, closing the connection opened at the top of the
            ' method; the reader is closed after it if one was obtained.
            BDados.FecharConexao()
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
        ' Reached only when no exception occurred; the list may be empty.
        Return ListNaturezaProduto
    End Function

    ''' <summary>
    ''' Fetches a single record by code and opens and closes the connection itself. A code with no
    ''' row returns Nothing, and if the DAL returns several rows only the first is mapped. Example:
    ''' Obter(0) throws before touching the database, while Obter(15) with no matching row returns
    ''' Nothing without error.
    ''' </summary>
    Public Function Obter(ByRef CdNatureza As Integer) As NaturezaProdutoBO
        ' Zero is the no-code marker. It is checked before the DAL or the connection is touched,
        ' so nothing needs closing when this throws.
        If CdNatureza = 0 Then
            Throw New Exception("Erro na consulta da NaturezaProduto, não foi informado o código para pesquisa")
        End If
        Dim NaturezaProdutoDAL As INaturezaProdutoDAL = FabricaDeDados.FabricarNaturezaProdutoDAL
        ' No explicit initializer, but as a VB local it starts as Nothing; the Finally check
        ' depends on that when the permission check throws before the DAL call.
        Dim dr As Common.DbDataReader
        ' Stays Nothing when the reader yields no row, and that Nothing is what the method
        ' returns.
        Dim NaturezaProdutoBO As NaturezaProdutoBO = Nothing

        Try
            ' Opened before the permission check, as in Consultar, because the user lookup uses
            ' BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Uses the DAL's single-record query, not the filtered list query.
            dr = NaturezaProdutoDAL._obter(BDados, CdNatureza)

            ' An If, not a loop: any second row is ignored.
            If dr.Read() Then
                NaturezaProdutoBO = New NaturezaProdutoBO(BDados)
                With NaturezaProdutoBO
                    ' Same column-to-property mapping and defaults as Consultar, except for the
                    ' two flag fields below. A change to one mapping usually has to be repeated in
                    ' Consultar, _consultar and _obter, which hold copies of this block.
                    If Not dr("Cd_CFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao") Is DBNull.Value Then
                        .CdCFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao = dr("Cd_CFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao")
                    Else
                        .CdCFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao = Nothing
                    End If
                    If Not dr("Cd_CFOPCompraConsumoEstadual") Is DBNull.Value Then
                        .CdCFOPCompraConsumoEstadual = dr("Cd_CFOPCompraConsumoEstadual")
                    Else
                        .CdCFOPCompraConsumoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPCompraConsumoInterestadual") Is DBNull.Value Then
                        .CdCFOPCompraConsumoInterestadual = dr("Cd_CFOPCompraConsumoInterestadual")
                    Else
                        .CdCFOPCompraConsumoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPCompraDeBemParaAtivoImobilizadoEstadual") Is DBNull.Value Then
                        .CdCFOPCompraDeBemParaAtivoImobilizadoEstadual = dr("Cd_CFOPCompraDeBemParaAtivoImobilizadoEstadual")
                    Else
                        .CdCFOPCompraDeBemParaAtivoImobilizadoEstadual = Nothing
                    End If
                    If Not dr("Cd_CFOPCompraDeBemParaAtivoImobilizadoInterestadual") Is DBNull.Value Then
                        .CdCFOPCompraDeBemParaAtivoImobilizadoInterestadual = dr("Cd_CFOPCompraDeBemParaAtivoImobilizadoInterestadual")
                    Else
                        .CdCFOPCompraDeBemParaAtivoImobilizadoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPCompraEstadual") Is DBNull.Value Then
                        .CdCFOPCompraEstadual = dr("Cd_CFOPCompraEstadual")
                    Else
                        .CdCFOPCompraEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPCompraInterestadual") Is DBNull.Value Then
                        .CdCFOPCompraInterestadual = dr("Cd_CFOPCompraInterestadual")
                    Else
                        .CdCFOPCompraInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPCompRemessaConsertoInterestadual") Is DBNull.Value Then
                        .CdCFOPCompRemessaConsertoInterestadual = dr("Cd_CFOPCompRemessaConsertoInterestadual")
                    Else
                        .CdCFOPCompRemessaConsertoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPDevolucaoConsignacaoEstadual") Is DBNull.Value Then
                        .CdCFOPDevolucaoConsignacaoEstadual = dr("Cd_CFOPDevolucaoConsignacaoEstadual")
                    Else
                        .CdCFOPDevolucaoConsignacaoEstadual = Nothing
                    End If
                    If Not dr("Cd_CFOPDevolucaoConsignacaoIntestadual") Is DBNull.Value Then
                        .CdCFOPDevolucaoConsignacaoIntestadual = dr("Cd_CFOPDevolucaoConsignacaoIntestadual")
                    Else
                        .CdCFOPDevolucaoConsignacaoIntestadual = Nothing
                    End If
                    If Not dr("Cd_CFOPDevolucaoEstadual") Is DBNull.Value Then
                        .CdCFOPDevolucaoEstadual = dr("Cd_CFOPDevolucaoEstadual")
                    Else
                        .CdCFOPDevolucaoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPDevolucaoInterestadual") Is DBNull.Value Then
                        .CdCFOPDevolucaoInterestadual = dr("Cd_CFOPDevolucaoInterestadual")
                    Else
                        .CdCFOPDevolucaoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPDevolucaoRemessaGarantiaEstadual") Is DBNull.Value Then
                        .CdCFOPDevolucaoRemessaGarantiaEstadual = dr("Cd_CFOPDevolucaoRemessaGarantiaEstadual")
                    Else
                        .CdCFOPDevolucaoRemessaGarantiaEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPDevolucaoRemessaGarantiaInterestadual") Is DBNull.Value Then
                        .CdCFOPDevolucaoRemessaGarantiaInterestadual = dr("Cd_CFOPDevolucaoRemessaGarantiaInterestadual")
                    Else
                        .CdCFOPDevolucaoRemessaGarantiaInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPEntradaBonificacaoDoacaoBrindeEstadual") Is DBNull.Value Then
                        .CdCFOPEntradaBonificacaoDoacaoBrindeEstadual = dr("Cd_CFOPEntradaBonificacaoDoacaoBrindeEstadual")
                    Else
                        .CdCFOPEntradaBonificacaoDoacaoBrindeEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPEntradaBonificacaoDoacaoBrindeInterestadual") Is DBNull.Value Then
                        .CdCFOPEntradaBonificacaoDoacaoBrindeInterestadual = dr("Cd_CFOPEntradaBonificacaoDoacaoBrindeInterestadual")
                    Else
                        .CdCFOPEntradaBonificacaoDoacaoBrindeInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPNotaCupomEstadual") Is DBNull.Value Then
                        .CdCFOPNotaCupomEstadual = dr("Cd_CFOPNotaCupomEstadual")
                    Else
                        .CdCFOPNotaCupomEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPNotaCupomInterestadual") Is DBNull.Value Then
                        .CdCFOPNotaCupomInterestadual = dr("Cd_CFOPNotaCupomInterestadual")
                    Else
                        .CdCFOPNotaCupomInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPRemessaBonificacaoDoacaoOuBrindeEstadual") Is DBNull.Value Then
                        .CdCFOPRemessaBonificacaoDoacaoOuBrindeEstadual = dr("Cd_CFOPRemessaBonificacaoDoacaoOuBrindeEstadual")
                    Else
                        .CdCFOPRemessaBonificacaoDoacaoOuBrindeEstadual = Nothing
                    End If
                    If Not dr("Cd_CFOPRemessaBonificacaoDoacaoOuBrindeInterestadual") Is DBNull.Value Then
                        .CdCFOPRemessaBonificacaoDoacaoOuBrindeInterestadual = dr("Cd_CFOPRemessaBonificacaoDoacaoOuBrindeInterestadual")
                    Else
                        .CdCFOPRemessaBonificacaoDoacaoOuBrindeInterestadual = Nothing
                    End If
                    If Not dr("Cd_CFOPRemessaConsertoEstadual") Is DBNull.Value Then
                        .CdCFOPRemessaConsertoEstadual = dr("Cd_CFOPRemessaConsertoEstadual")
                    Else
                        .CdCFOPRemessaConsertoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPRemessaConsertoInterestadual") Is DBNull.Value Then
                        .CdCFOPRemessaConsertoInterestadual = dr("Cd_CFOPRemessaConsertoInterestadual")
                    Else
                        .CdCFOPRemessaConsertoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPRemessaConsignacaoEstadual") Is DBNull.Value Then
                        .CdCFOPRemessaConsignacaoEstadual = dr("Cd_CFOPRemessaConsignacaoEstadual")
                    Else
                        .CdCFOPRemessaConsignacaoEstadual = Nothing
                    End If
                    If Not dr("Cd_CFOPRemessaConsignacaoIntestadual") Is DBNull.Value Then
                        .CdCFOPRemessaConsignacaoIntestadual = dr("Cd_CFOPRemessaConsignacaoIntestadual")
                    Else
                        .CdCFOPRemessaConsignacaoIntestadual = Nothing
                    End If
                    If Not dr("Cd_CFOPRemessaDeBemPorComodatoEstadual") Is DBNull.Value Then
                        .CdCFOPRemessaDeBemPorComodatoEstadual = dr("Cd_CFOPRemessaDeBemPorComodatoEstadual")
                    Else
                        .CdCFOPRemessaDeBemPorComodatoEstadual = Nothing
                    End If
                    If Not dr("Cd_CFOPRemessaDeBemPorComodatoInterestadual") Is DBNull.Value Then
                        .CdCFOPRemessaDeBemPorComodatoInterestadual = dr("Cd_CFOPRemessaDeBemPorComodatoInterestadual")
                    Else
                        .CdCFOPRemessaDeBemPorComodatoInterestadual = Nothing
                    End If
                    If Not dr("Cd_CFOPSimplesRemessaEstadual") Is DBNull.Value Then
                        .CdCFOPSimplesRemessaEstadual = dr("Cd_CFOPSimplesRemessaEstadual")
                    Else
                        .CdCFOPSimplesRemessaEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPSimplesRemessaInterestadual") Is DBNull.Value Then
                        .CdCFOPSimplesRemessaInterestadual = dr("Cd_CFOPSimplesRemessaInterestadual")
                    Else
                        .CdCFOPSimplesRemessaInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPTransferenciaEntreFiliaisEstadual") Is DBNull.Value Then
                        .CdCFOPTransferenciaEntreFiliaisEstadual = dr("Cd_CFOPTransferenciaEntreFiliaisEstadual")
                    Else
                        .CdCFOPTransferenciaEntreFiliaisEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPTransferenciaEntreFiliaisInterestadual") Is DBNull.Value Then
                        .CdCFOPTransferenciaEntreFiliaisInterestadual = dr("Cd_CFOPTransferenciaEntreFiliaisInterestadual")
                    Else
                        .CdCFOPTransferenciaEntreFiliaisInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPTrocaProdutoEstadual") Is DBNull.Value Then
                        .CdCFOPTrocaProdutoEstadual = dr("Cd_CFOPTrocaProdutoEstadual")
                    Else
                        .CdCFOPTrocaProdutoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPTrocaProdutoInterestadual") Is DBNull.Value Then
                        .CdCFOPTrocaProdutoInterestadual = dr("Cd_CFOPTrocaProdutoInterestadual")
                    Else
                        .CdCFOPTrocaProdutoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPVendaAntecipadaEstadual") Is DBNull.Value Then
                        .CdCFOPVendaAntecipadaEstadual = dr("Cd_CFOPVendaAntecipadaEstadual")
                    Else
                        .CdCFOPVendaAntecipadaEstadual = Nothing
                    End If
                    If Not dr("Cd_CFOPVendaAntecipadaInterestadual") Is DBNull.Value Then
                        .CdCFOPVendaAntecipadaInterestadual = dr("Cd_CFOPVendaAntecipadaInterestadual")
                    Else
                        .CdCFOPVendaAntecipadaInterestadual = Nothing
                    End If
                    If Not dr("Cd_CFOPVendaEstadual") Is DBNull.Value Then
                        .CdCFOPVendaEstadual = dr("Cd_CFOPVendaEstadual")
                    Else
                        .CdCFOPVendaEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPVendaInterestadual") Is DBNull.Value Then
                        .CdCFOPVendaInterestadual = dr("Cd_CFOPVendaInterestadual")
                    Else
                        .CdCFOPVendaInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPCompraEstadual") Is DBNull.Value Then
                        .CdCompCFOPCompraEstadual = dr("Cd_CompCFOPCompraEstadual")
                    Else
                        .CdCompCFOPCompraEstadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPCompraInterestadual") Is DBNull.Value Then
                        .CdCompCFOPCompraInterestadual = dr("Cd_CompCFOPCompraInterestadual")
                    Else
                        .CdCompCFOPCompraInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPDevolucaoEstadual") Is DBNull.Value Then
                        .CdCompCFOPDevolucaoEstadual = dr("Cd_CompCFOPDevolucaoEstadual")
                    Else
                        .CdCompCFOPDevolucaoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPDevolucaoInterestadual") Is DBNull.Value Then
                        .CdCompCFOPDevolucaoInterestadual = dr("Cd_CompCFOPDevolucaoInterestadual")
                    Else
                        .CdCompCFOPDevolucaoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPNotaCupomEstadual") Is DBNull.Value Then
                        .CdCompCFOPNotaCupomEstadual = dr("Cd_CompCFOPNotaCupomEstadual")
                    Else
                        .CdCompCFOPNotaCupomEstadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPNotaCupomInterestadual") Is DBNull.Value Then
                        .CdCompCFOPNotaCupomInterestadual = dr("Cd_CompCFOPNotaCupomInterestadual")
                    Else
                        .CdCompCFOPNotaCupomInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPRemessaConsertoEstadual") Is DBNull.Value Then
                        .CdCompCFOPRemessaConsertoEstadual = dr("Cd_CompCFOPRemessaConsertoEstadual")
                    Else
                        .CdCompCFOPRemessaConsertoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPSimplesRemessaEstadual") Is DBNull.Value Then
                        .CdCompCFOPSimplesRemessaEstadual = dr("Cd_CompCFOPSimplesRemessaEstadual")
                    Else
                        .CdCompCFOPSimplesRemessaEstadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPSimplesRemessaInterestadual") Is DBNull.Value Then
                        .CdCompCFOPSimplesRemessaInterestadual = dr("Cd_CompCFOPSimplesRemessaInterestadual")
                    Else
                        .CdCompCFOPSimplesRemessaInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPVendaEstadual") Is DBNull.Value Then
                        .CdCompCFOPVendaEstadual = dr("Cd_CompCFOPVendaEstadual")
                    Else
                        .CdCompCFOPVendaEstadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPVendaInterestadual") Is DBNull.Value Then
                        .CdCompCFOPVendaInterestadual = dr("Cd_CompCFOPVendaInterestadual")
                    Else
                        .CdCompCFOPVendaInterestadual = String.Empty
                    End If
                    If Not dr("Cd_Natureza") Is DBNull.Value Then
                        .CdNatureza = dr("Cd_Natureza")
                    Else
                        .CdNatureza = Nothing
                    End If
                    If Not dr("Ic_DestacarIcmsST") Is DBNull.Value Then
                        .IcDestacarIcmsST = dr("Ic_DestacarIcmsST")
                    Else
                        ' Nothing here, where Consultar assigns False for the same NULL column.
                        ' Both end as False if the property is Boolean, but they differ if it is a
                        ' nullable type.
                        .IcDestacarIcmsST = Nothing
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        ' Same Nothing-versus-False difference for the synchronisation flag.
                        .IcSincronizado = Nothing
                    End If
                    If Not dr("Nm_Natureza") Is DBNull.Value Then
                        .NmNatureza = dr("Nm_Natureza")
                    Else
                        .NmNatureza = String.Empty
                    End If
                    If Not dr("No_SitTributaria") Is DBNull.Value Then
                        .NoSitTributaria = dr("No_SitTributaria")
                    Else
                        .NoSitTributaria = String.Empty
                    End If
                    If Not dr("Cd_CFOPOutrasSaidasNaoEspecificadasEstadual") Is DBNull.Value Then
                        .CdCFOPOutrasSaidasNaoEspecificadasEstadual = dr("Cd_CFOPOutrasSaidasNaoEspecificadasEstadual")
                    Else
                        .CdCFOPOutrasSaidasNaoEspecificadasEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPOutrasSaidasNaoEspecificadasInterestadual") Is DBNull.Value Then
                        .CdCFOPOutrasSaidasNaoEspecificadasInterestadual = dr("Cd_CFOPOutrasSaidasNaoEspecificadasInterestadual")
                    Else
                        .CdCFOPOutrasSaidasNaoEspecificadasInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPComodatoEstadual") Is DBNull.Value Then
                        .CdCFOPComodatoEstadual = dr("Cd_CFOPComodatoEstadual")
                    Else
                        .CdCFOPComodatoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPComodatoInterestadual") Is DBNull.Value Then
                        .CdCFOPComodatoInterestadual = dr("Cd_CFOPComodatoInterestadual")
                    Else
                        .CdCFOPComodatoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual") Is DBNull.Value Then
                        .CdCFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual = dr("Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual")
                    Else
                        .CdCFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual") Is DBNull.Value Then
                        .CdCFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual = dr("Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual")
                    Else
                        .CdCFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPComplementoDeIcmsStAspectoQuantitativoEstadual") Is DBNull.Value Then
                        .CdCFOPComplementoDeIcmsStAspectoQuantitativoEstadual = dr("Cd_CFOPComplementoDeIcmsStAspectoQuantitativoEstadual")
                    Else
                        .CdCFOPComplementoDeIcmsStAspectoQuantitativoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPComplementoDeIcmsStAspectoQuantitativoInterestadual") Is DBNull.Value Then
                        .CdCFOPComplementoDeIcmsStAspectoQuantitativoInterestadual = dr("Cd_CFOPComplementoDeIcmsStAspectoQuantitativoInterestadual")
                    Else
                        .CdCFOPComplementoDeIcmsStAspectoQuantitativoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPRetornoDeMercadoriaEstadual") Is DBNull.Value Then
                        .CdCFOPRetornoDeMercadoriaEstadual = dr("Cd_CFOPRetornoDeMercadoriaEstadual")
                    Else
                        .CdCFOPRetornoDeMercadoriaEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPRetornoDeMercadoriaInterestadual") Is DBNull.Value Then
                        .CdCFOPRetornoDeMercadoriaInterestadual = dr("Cd_CFOPRetornoDeMercadoriaInterestadual")
                    Else
                        .CdCFOPRetornoDeMercadoriaInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPRetornoDeMercadoriaInterestadual") Is DBNull.Value Then
                        .CdCFOPRetornoDeMercadoriaInterestadual = dr("Cd_CFOPRetornoDeMercadoriaInterestadual")
                    Else
                        .CdCFOPRetornoDeMercadoriaInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPSubstituicaoEmGarantiaInterestadual") Is DBNull.Value Then
                        .CdCFOPSubstituicaoEmGarantiaInterestadual = dr("Cd_CFOPSubstituicaoEmGarantiaInterestadual")
                    Else
                        .CdCFOPSubstituicaoEmGarantiaInterestadual = String.Empty
                    End If
                    ' The checksum falls back to 0 on NULL, as in Consultar.
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

            End If
        Catch ex As Exception
            ' Passes the exception to the caller once Finally has closed the connection and the
            ' reader.
            Throw ex
        Finally
            ' Closed whether or not a row was found.
            BDados.FecharConexao()
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
        ' Nothing when no row matched, so callers must test for it before use.
        Return NaturezaProdutoBO
    End Function

    ''''<summary>Metodo responsavel por encapsular a logica de consulta</summary>.
    Friend Function _consultar(Optional ByVal CdNatureza As Integer = 0, Optional ByVal NmNatureza As String = "") As List(Of NaturezaProdutoBO)
        ' Friend twin of Consultar that neither opens nor closes the connection. The caller must
        ' already have BDados open and is responsible for closing it. Code sharing this connection
        ' through the Friend constructor can therefore query inside its own unit of work. The
        ' permission check and the mapping are the same as in Consultar.
        Dim NaturezaProdutoDAL As INaturezaProdutoDAL = FabricaDeDados.FabricarNaturezaProdutoDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim ListNaturezaProduto As New List(Of NaturezaProdutoBO)
        ' There is no AbrirConexao here; if the connection is closed, the user lookup or the DAL
        ' call fails.
        Try

            ' Permission is still checked for callers inside the assembly.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Same DAL list query, and so the same filter meaning, as Consultar.
            dr = NaturezaProdutoDAL._consultar(BDados, CdNatureza, NmNatureza)

            ' One BO per row, mapped exactly as in Consultar, including the False defaults for the
            ' two flags.
            Do While dr.Read()
                Dim NaturezaProdutoBO = New NaturezaProdutoBO(BDados)
                With NaturezaProdutoBO
                    If Not dr("Cd_CFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao") Is DBNull.Value Then
                        .CdCFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao = dr("Cd_CFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao")
                    Else
                        .CdCFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao = Nothing
                    End If
                    If Not dr("Cd_CFOPCompraConsumoEstadual") Is DBNull.Value Then
                        .CdCFOPCompraConsumoEstadual = dr("Cd_CFOPCompraConsumoEstadual")
                    Else
                        .CdCFOPCompraConsumoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPCompraConsumoInterestadual") Is DBNull.Value Then
                        .CdCFOPCompraConsumoInterestadual = dr("Cd_CFOPCompraConsumoInterestadual")
                    Else
                        .CdCFOPCompraConsumoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPCompraDeBemParaAtivoImobilizadoEstadual") Is DBNull.Value Then
                        .CdCFOPCompraDeBemParaAtivoImobilizadoEstadual = dr("Cd_CFOPCompraDeBemParaAtivoImobilizadoEstadual")
                    Else
                        .CdCFOPCompraDeBemParaAtivoImobilizadoEstadual = Nothing
                    End If
                    If Not dr("Cd_CFOPCompraDeBemParaAtivoImobilizadoInterestadual") Is DBNull.Value Then
                        .CdCFOPCompraDeBemParaAtivoImobilizadoInterestadual = dr("Cd_CFOPCompraDeBemParaAtivoImobilizadoInterestadual")
                    Else
                        .CdCFOPCompraDeBemParaAtivoImobilizadoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPCompraEstadual") Is DBNull.Value Then
                        .CdCFOPCompraEstadual = dr("Cd_CFOPCompraEstadual")
                    Else
                        .CdCFOPCompraEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPCompraInterestadual") Is DBNull.Value Then
                        .CdCFOPCompraInterestadual = dr("Cd_CFOPCompraInterestadual")
                    Else
                        .CdCFOPCompraInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPCompRemessaConsertoInterestadual") Is DBNull.Value Then
                        .CdCFOPCompRemessaConsertoInterestadual = dr("Cd_CFOPCompRemessaConsertoInterestadual")
                    Else
                        .CdCFOPCompRemessaConsertoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPDevolucaoConsignacaoEstadual") Is DBNull.Value Then
                        .CdCFOPDevolucaoConsignacaoEstadual = dr("Cd_CFOPDevolucaoConsignacaoEstadual")
                    Else
                        .CdCFOPDevolucaoConsignacaoEstadual = Nothing
                    End If
                    If Not dr("Cd_CFOPDevolucaoConsignacaoIntestadual") Is DBNull.Value Then
                        .CdCFOPDevolucaoConsignacaoIntestadual = dr("Cd_CFOPDevolucaoConsignacaoIntestadual")
                    Else
                        .CdCFOPDevolucaoConsignacaoIntestadual = Nothing
                    End If
                    If Not dr("Cd_CFOPDevolucaoEstadual") Is DBNull.Value Then
                        .CdCFOPDevolucaoEstadual = dr("Cd_CFOPDevolucaoEstadual")
                    Else
                        .CdCFOPDevolucaoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPDevolucaoInterestadual") Is DBNull.Value Then
                        .CdCFOPDevolucaoInterestadual = dr("Cd_CFOPDevolucaoInterestadual")
                    Else
                        .CdCFOPDevolucaoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPDevolucaoRemessaGarantiaEstadual") Is DBNull.Value Then
                        .CdCFOPDevolucaoRemessaGarantiaEstadual = dr("Cd_CFOPDevolucaoRemessaGarantiaEstadual")
                    Else
                        .CdCFOPDevolucaoRemessaGarantiaEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPDevolucaoRemessaGarantiaInterestadual") Is DBNull.Value Then
                        .CdCFOPDevolucaoRemessaGarantiaInterestadual = dr("Cd_CFOPDevolucaoRemessaGarantiaInterestadual")
                    Else
                        .CdCFOPDevolucaoRemessaGarantiaInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPEntradaBonificacaoDoacaoBrindeEstadual") Is DBNull.Value Then
                        .CdCFOPEntradaBonificacaoDoacaoBrindeEstadual = dr("Cd_CFOPEntradaBonificacaoDoacaoBrindeEstadual")
                    Else
                        .CdCFOPEntradaBonificacaoDoacaoBrindeEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPEntradaBonificacaoDoacaoBrindeInterestadual") Is DBNull.Value Then
                        .CdCFOPEntradaBonificacaoDoacaoBrindeInterestadual = dr("Cd_CFOPEntradaBonificacaoDoacaoBrindeInterestadual")
                    Else
                        .CdCFOPEntradaBonificacaoDoacaoBrindeInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPNotaCupomEstadual") Is DBNull.Value Then
                        .CdCFOPNotaCupomEstadual = dr("Cd_CFOPNotaCupomEstadual")
                    Else
                        .CdCFOPNotaCupomEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPNotaCupomInterestadual") Is DBNull.Value Then
                        .CdCFOPNotaCupomInterestadual = dr("Cd_CFOPNotaCupomInterestadual")
                    Else
                        .CdCFOPNotaCupomInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPRemessaBonificacaoDoacaoOuBrindeEstadual") Is DBNull.Value Then
                        .CdCFOPRemessaBonificacaoDoacaoOuBrindeEstadual = dr("Cd_CFOPRemessaBonificacaoDoacaoOuBrindeEstadual")
                    Else
                        .CdCFOPRemessaBonificacaoDoacaoOuBrindeEstadual = Nothing
                    End If
                    If Not dr("Cd_CFOPRemessaBonificacaoDoacaoOuBrindeInterestadual") Is DBNull.Value Then
                        .CdCFOPRemessaBonificacaoDoacaoOuBrindeInterestadual = dr("Cd_CFOPRemessaBonificacaoDoacaoOuBrindeInterestadual")
                    Else
                        .CdCFOPRemessaBonificacaoDoacaoOuBrindeInterestadual = Nothing
                    End If
                    If Not dr("Cd_CFOPRemessaConsertoEstadual") Is DBNull.Value Then
                        .CdCFOPRemessaConsertoEstadual = dr("Cd_CFOPRemessaConsertoEstadual")
                    Else
                        .CdCFOPRemessaConsertoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPRemessaConsertoInterestadual") Is DBNull.Value Then
                        .CdCFOPRemessaConsertoInterestadual = dr("Cd_CFOPRemessaConsertoInterestadual")
                    Else
                        .CdCFOPRemessaConsertoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPRemessaConsignacaoEstadual") Is DBNull.Value Then
                        .CdCFOPRemessaConsignacaoEstadual = dr("Cd_CFOPRemessaConsignacaoEstadual")
                    Else
                        .CdCFOPRemessaConsignacaoEstadual = Nothing
                    End If
                    If Not dr("Cd_CFOPRemessaConsignacaoIntestadual") Is DBNull.Value Then
                        .CdCFOPRemessaConsignacaoIntestadual = dr("Cd_CFOPRemessaConsignacaoIntestadual")
                    Else
                        .CdCFOPRemessaConsignacaoIntestadual = Nothing
                    End If
                    If Not dr("Cd_CFOPRemessaDeBemPorComodatoEstadual") Is DBNull.Value Then
                        .CdCFOPRemessaDeBemPorComodatoEstadual = dr("Cd_CFOPRemessaDeBemPorComodatoEstadual")
                    Else
                        .CdCFOPRemessaDeBemPorComodatoEstadual = Nothing
                    End If
                    If Not dr("Cd_CFOPRemessaDeBemPorComodatoInterestadual") Is DBNull.Value Then
                        .CdCFOPRemessaDeBemPorComodatoInterestadual = dr("Cd_CFOPRemessaDeBemPorComodatoInterestadual")
                    Else
                        .CdCFOPRemessaDeBemPorComodatoInterestadual = Nothing
                    End If
                    If Not dr("Cd_CFOPSimplesRemessaEstadual") Is DBNull.Value Then
                        .CdCFOPSimplesRemessaEstadual = dr("Cd_CFOPSimplesRemessaEstadual")
                    Else
                        .CdCFOPSimplesRemessaEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPSimplesRemessaInterestadual") Is DBNull.Value Then
                        .CdCFOPSimplesRemessaInterestadual = dr("Cd_CFOPSimplesRemessaInterestadual")
                    Else
                        .CdCFOPSimplesRemessaInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPTransferenciaEntreFiliaisEstadual") Is DBNull.Value Then
                        .CdCFOPTransferenciaEntreFiliaisEstadual = dr("Cd_CFOPTransferenciaEntreFiliaisEstadual")
                    Else
                        .CdCFOPTransferenciaEntreFiliaisEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPTransferenciaEntreFiliaisInterestadual") Is DBNull.Value Then
                        .CdCFOPTransferenciaEntreFiliaisInterestadual = dr("Cd_CFOPTransferenciaEntreFiliaisInterestadual")
                    Else
                        .CdCFOPTransferenciaEntreFiliaisInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPTrocaProdutoEstadual") Is DBNull.Value Then
                        .CdCFOPTrocaProdutoEstadual = dr("Cd_CFOPTrocaProdutoEstadual")
                    Else
                        .CdCFOPTrocaProdutoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPTrocaProdutoInterestadual") Is DBNull.Value Then
                        .CdCFOPTrocaProdutoInterestadual = dr("Cd_CFOPTrocaProdutoInterestadual")
                    Else
                        .CdCFOPTrocaProdutoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPVendaAntecipadaEstadual") Is DBNull.Value Then
                        .CdCFOPVendaAntecipadaEstadual = dr("Cd_CFOPVendaAntecipadaEstadual")
                    Else
                        .CdCFOPVendaAntecipadaEstadual = Nothing
                    End If
                    If Not dr("Cd_CFOPVendaAntecipadaInterestadual") Is DBNull.Value Then
                        .CdCFOPVendaAntecipadaInterestadual = dr("Cd_CFOPVendaAntecipadaInterestadual")
                    Else
                        .CdCFOPVendaAntecipadaInterestadual = Nothing
                    End If
                    If Not dr("Cd_CFOPVendaEstadual") Is DBNull.Value Then
                        .CdCFOPVendaEstadual = dr("Cd_CFOPVendaEstadual")
                    Else
                        .CdCFOPVendaEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPVendaInterestadual") Is DBNull.Value Then
                        .CdCFOPVendaInterestadual = dr("Cd_CFOPVendaInterestadual")
                    Else
                        .CdCFOPVendaInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPCompraEstadual") Is DBNull.Value Then
                        .CdCompCFOPCompraEstadual = dr("Cd_CompCFOPCompraEstadual")
                    Else
                        .CdCompCFOPCompraEstadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPCompraInterestadual") Is DBNull.Value Then
                        .CdCompCFOPCompraInterestadual = dr("Cd_CompCFOPCompraInterestadual")
                    Else
                        .CdCompCFOPCompraInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPDevolucaoEstadual") Is DBNull.Value Then
                        .CdCompCFOPDevolucaoEstadual = dr("Cd_CompCFOPDevolucaoEstadual")
                    Else
                        .CdCompCFOPDevolucaoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPDevolucaoInterestadual") Is DBNull.Value Then
                        .CdCompCFOPDevolucaoInterestadual = dr("Cd_CompCFOPDevolucaoInterestadual")
                    Else
                        .CdCompCFOPDevolucaoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPNotaCupomEstadual") Is DBNull.Value Then
                        .CdCompCFOPNotaCupomEstadual = dr("Cd_CompCFOPNotaCupomEstadual")
                    Else
                        .CdCompCFOPNotaCupomEstadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPNotaCupomInterestadual") Is DBNull.Value Then
                        .CdCompCFOPNotaCupomInterestadual = dr("Cd_CompCFOPNotaCupomInterestadual")
                    Else
                        .CdCompCFOPNotaCupomInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPRemessaConsertoEstadual") Is DBNull.Value Then
                        .CdCompCFOPRemessaConsertoEstadual = dr("Cd_CompCFOPRemessaConsertoEstadual")
                    Else
                        .CdCompCFOPRemessaConsertoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPSimplesRemessaEstadual") Is DBNull.Value Then
                        .CdCompCFOPSimplesRemessaEstadual = dr("Cd_CompCFOPSimplesRemessaEstadual")
                    Else
                        .CdCompCFOPSimplesRemessaEstadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPSimplesRemessaInterestadual") Is DBNull.Value Then
                        .CdCompCFOPSimplesRemessaInterestadual = dr("Cd_CompCFOPSimplesRemessaInterestadual")
                    Else
                        .CdCompCFOPSimplesRemessaInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPVendaEstadual") Is DBNull.Value Then
                        .CdCompCFOPVendaEstadual = dr("Cd_CompCFOPVendaEstadual")
                    Else
                        .CdCompCFOPVendaEstadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPVendaInterestadual") Is DBNull.Value Then
                        .CdCompCFOPVendaInterestadual = dr("Cd_CompCFOPVendaInterestadual")
                    Else
                        .CdCompCFOPVendaInterestadual = String.Empty
                    End If
                    If Not dr("Cd_Natureza") Is DBNull.Value Then
                        .CdNatureza = dr("Cd_Natureza")
                    Else
                        .CdNatureza = Nothing
                    End If
                    If Not dr("Ic_DestacarIcmsST") Is DBNull.Value Then
                        .IcDestacarIcmsST = dr("Ic_DestacarIcmsST")
                    Else
                        .IcDestacarIcmsST = False
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not dr("Nm_Natureza") Is DBNull.Value Then
                        .NmNatureza = dr("Nm_Natureza")
                    Else
                        .NmNatureza = String.Empty
                    End If
                    If Not dr("No_SitTributaria") Is DBNull.Value Then
                        .NoSitTributaria = dr("No_SitTributaria")
                    Else
                        .NoSitTributaria = String.Empty
                    End If
                    If Not dr("Cd_CFOPOutrasSaidasNaoEspecificadasEstadual") Is DBNull.Value Then
                        .CdCFOPOutrasSaidasNaoEspecificadasEstadual = dr("Cd_CFOPOutrasSaidasNaoEspecificadasEstadual")
                    Else
                        .CdCFOPOutrasSaidasNaoEspecificadasEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPOutrasSaidasNaoEspecificadasInterestadual") Is DBNull.Value Then
                        .CdCFOPOutrasSaidasNaoEspecificadasInterestadual = dr("Cd_CFOPOutrasSaidasNaoEspecificadasInterestadual")
                    Else
                        .CdCFOPOutrasSaidasNaoEspecificadasInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPComodatoEstadual") Is DBNull.Value Then
                        .CdCFOPComodatoEstadual = dr("Cd_CFOPComodatoEstadual")
                    Else
                        .CdCFOPComodatoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPComodatoInterestadual") Is DBNull.Value Then
                        .CdCFOPComodatoInterestadual = dr("Cd_CFOPComodatoInterestadual")
                    Else
                        .CdCFOPComodatoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual") Is DBNull.Value Then
                        .CdCFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual = dr("Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual")
                    Else
                        .CdCFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual") Is DBNull.Value Then
                        .CdCFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual = dr("Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual")
                    Else
                        .CdCFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPComplementoDeIcmsStAspectoQuantitativoEstadual") Is DBNull.Value Then
                        .CdCFOPComplementoDeIcmsStAspectoQuantitativoEstadual = dr("Cd_CFOPComplementoDeIcmsStAspectoQuantitativoEstadual")
                    Else
                        .CdCFOPComplementoDeIcmsStAspectoQuantitativoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPComplementoDeIcmsStAspectoQuantitativoInterestadual") Is DBNull.Value Then
                        .CdCFOPComplementoDeIcmsStAspectoQuantitativoInterestadual = dr("Cd_CFOPComplementoDeIcmsStAspectoQuantitativoInterestadual")
                    Else
                        .CdCFOPComplementoDeIcmsStAspectoQuantitativoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPRetornoDeMercadoriaEstadual") Is DBNull.Value Then
                        .CdCFOPRetornoDeMercadoriaEstadual = dr("Cd_CFOPRetornoDeMercadoriaEstadual")
                    Else
                        .CdCFOPRetornoDeMercadoriaEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPRetornoDeMercadoriaInterestadual") Is DBNull.Value Then
                        .CdCFOPRetornoDeMercadoriaInterestadual = dr("Cd_CFOPRetornoDeMercadoriaInterestadual")
                    Else
                        .CdCFOPRetornoDeMercadoriaInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPRetornoDeMercadoriaInterestadual") Is DBNull.Value Then
                        .CdCFOPRetornoDeMercadoriaInterestadual = dr("Cd_CFOPRetornoDeMercadoriaInterestadual")
                    Else
                        .CdCFOPRetornoDeMercadoriaInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPSubstituicaoEmGarantiaInterestadual") Is DBNull.Value Then
                        .CdCFOPSubstituicaoEmGarantiaInterestadual = dr("Cd_CFOPSubstituicaoEmGarantiaInterestadual")
                    Else
                        .CdCFOPSubstituicaoEmGarantiaInterestadual = String.Empty
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' Appended once the row is fully mapped.
                ListNaturezaProduto.Add(NaturezaProdutoBO)
            Loop
        Catch ex As Exception
            ' Errors propagate, and the caller's connection is left in whatever state it had.
            Throw ex
        Finally

            ' Only the reader is closed; unlike Consultar's Finally, this leaves the connection
            ' open for the caller.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
        ' An empty list when nothing matched.
        Return ListNaturezaProduto
    End Function


    ''''<summary>Metodo responsavel por encapsular a logica de consulta</summary>.
    Friend Function _obter(ByRef CdNatureza As Integer) As NaturezaProdutoBO
        ' Friend twin of Obter for callers that already hold an open connection; it does not open
        ' or close BDados. Zero is rejected before anything else, and Nothing is returned when no
        ' row matches.
        If CdNatureza = 0 Then
            Throw New Exception("Erro na consulta da NaturezaProduto, não foi informado o código para pesquisa")
        End If
        Dim NaturezaProdutoDAL As INaturezaProdutoDAL = FabricaDeDados.FabricarNaturezaProdutoDAL
        ' Starts as Nothing because it is a VB local, so Finally closes it only if the DAL call
        ' was reached.
        Dim dr As Common.DbDataReader
        Dim NaturezaProdutoBO As NaturezaProdutoBO = Nothing

        Try

            ' Same guard as Obter; the user lookup runs over the caller's open connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Single-record DAL query.
            dr = NaturezaProdutoDAL._obter(BDados, CdNatureza)

            ' Only the first row is mapped.
            If dr.Read() Then
                NaturezaProdutoBO = New NaturezaProdutoBO(BDados)
                With NaturezaProdutoBO
                    ' Column mapping copied from Obter, including the Nothing defaults for the two
                    ' flag fields.
                    If Not dr("Cd_CFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao") Is DBNull.Value Then
                        .CdCFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao = dr("Cd_CFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao")
                    Else
                        .CdCFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao = Nothing
                    End If
                    If Not dr("Cd_CFOPCompraConsumoEstadual") Is DBNull.Value Then
                        .CdCFOPCompraConsumoEstadual = dr("Cd_CFOPCompraConsumoEstadual")
                    Else
                        .CdCFOPCompraConsumoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPCompraConsumoInterestadual") Is DBNull.Value Then
                        .CdCFOPCompraConsumoInterestadual = dr("Cd_CFOPCompraConsumoInterestadual")
                    Else
                        .CdCFOPCompraConsumoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPCompraDeBemParaAtivoImobilizadoEstadual") Is DBNull.Value Then
                        .CdCFOPCompraDeBemParaAtivoImobilizadoEstadual = dr("Cd_CFOPCompraDeBemParaAtivoImobilizadoEstadual")
                    Else
                        .CdCFOPCompraDeBemParaAtivoImobilizadoEstadual = Nothing
                    End If
                    If Not dr("Cd_CFOPCompraDeBemParaAtivoImobilizadoInterestadual") Is DBNull.Value Then
                        .CdCFOPCompraDeBemParaAtivoImobilizadoInterestadual = dr("Cd_CFOPCompraDeBemParaAtivoImobilizadoInterestadual")
                    Else
                        .CdCFOPCompraDeBemParaAtivoImobilizadoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPCompraEstadual") Is DBNull.Value Then
                        .CdCFOPCompraEstadual = dr("Cd_CFOPCompraEstadual")
                    Else
                        .CdCFOPCompraEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPCompraInterestadual") Is DBNull.Value Then
                        .CdCFOPCompraInterestadual = dr("Cd_CFOPCompraInterestadual")
                    Else
                        .CdCFOPCompraInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPCompRemessaConsertoInterestadual") Is DBNull.Value Then
                        .CdCFOPCompRemessaConsertoInterestadual = dr("Cd_CFOPCompRemessaConsertoInterestadual")
                    Else
                        .CdCFOPCompRemessaConsertoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPDevolucaoConsignacaoEstadual") Is DBNull.Value Then
                        .CdCFOPDevolucaoConsignacaoEstadual = dr("Cd_CFOPDevolucaoConsignacaoEstadual")
                    Else
                        .CdCFOPDevolucaoConsignacaoEstadual = Nothing
                    End If
                    If Not dr("Cd_CFOPDevolucaoConsignacaoIntestadual") Is DBNull.Value Then
                        .CdCFOPDevolucaoConsignacaoIntestadual = dr("Cd_CFOPDevolucaoConsignacaoIntestadual")
                    Else
                        .CdCFOPDevolucaoConsignacaoIntestadual = Nothing
                    End If
                    If Not dr("Cd_CFOPDevolucaoEstadual") Is DBNull.Value Then
                        .CdCFOPDevolucaoEstadual = dr("Cd_CFOPDevolucaoEstadual")
                    Else
                        .CdCFOPDevolucaoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPDevolucaoInterestadual") Is DBNull.Value Then
                        .CdCFOPDevolucaoInterestadual = dr("Cd_CFOPDevolucaoInterestadual")
                    Else
                        .CdCFOPDevolucaoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPDevolucaoRemessaGarantiaEstadual") Is DBNull.Value Then
                        .CdCFOPDevolucaoRemessaGarantiaEstadual = dr("Cd_CFOPDevolucaoRemessaGarantiaEstadual")
                    Else
                        .CdCFOPDevolucaoRemessaGarantiaEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPDevolucaoRemessaGarantiaInterestadual") Is DBNull.Value Then
                        .CdCFOPDevolucaoRemessaGarantiaInterestadual = dr("Cd_CFOPDevolucaoRemessaGarantiaInterestadual")
                    Else
                        .CdCFOPDevolucaoRemessaGarantiaInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPEntradaBonificacaoDoacaoBrindeEstadual") Is DBNull.Value Then
                        .CdCFOPEntradaBonificacaoDoacaoBrindeEstadual = dr("Cd_CFOPEntradaBonificacaoDoacaoBrindeEstadual")
                    Else
                        .CdCFOPEntradaBonificacaoDoacaoBrindeEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPEntradaBonificacaoDoacaoBrindeInterestadual") Is DBNull.Value Then
                        .CdCFOPEntradaBonificacaoDoacaoBrindeInterestadual = dr("Cd_CFOPEntradaBonificacaoDoacaoBrindeInterestadual")
                    Else
                        .CdCFOPEntradaBonificacaoDoacaoBrindeInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPNotaCupomEstadual") Is DBNull.Value Then
                        .CdCFOPNotaCupomEstadual = dr("Cd_CFOPNotaCupomEstadual")
                    Else
                        .CdCFOPNotaCupomEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPNotaCupomInterestadual") Is DBNull.Value Then
                        .CdCFOPNotaCupomInterestadual = dr("Cd_CFOPNotaCupomInterestadual")
                    Else
                        .CdCFOPNotaCupomInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPRemessaBonificacaoDoacaoOuBrindeEstadual") Is DBNull.Value Then
                        .CdCFOPRemessaBonificacaoDoacaoOuBrindeEstadual = dr("Cd_CFOPRemessaBonificacaoDoacaoOuBrindeEstadual")
                    Else
                        .CdCFOPRemessaBonificacaoDoacaoOuBrindeEstadual = Nothing
                    End If
                    If Not dr("Cd_CFOPRemessaBonificacaoDoacaoOuBrindeInterestadual") Is DBNull.Value Then
                        .CdCFOPRemessaBonificacaoDoacaoOuBrindeInterestadual = dr("Cd_CFOPRemessaBonificacaoDoacaoOuBrindeInterestadual")
                    Else
                        .CdCFOPRemessaBonificacaoDoacaoOuBrindeInterestadual = Nothing
                    End If
                    If Not dr("Cd_CFOPRemessaConsertoEstadual") Is DBNull.Value Then
                        .CdCFOPRemessaConsertoEstadual = dr("Cd_CFOPRemessaConsertoEstadual")
                    Else
                        .CdCFOPRemessaConsertoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPRemessaConsertoInterestadual") Is DBNull.Value Then
                        .CdCFOPRemessaConsertoInterestadual = dr("Cd_CFOPRemessaConsertoInterestadual")
                    Else
                        .CdCFOPRemessaConsertoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPRemessaConsignacaoEstadual") Is DBNull.Value Then
                        .CdCFOPRemessaConsignacaoEstadual = dr("Cd_CFOPRemessaConsignacaoEstadual")
                    Else
                        .CdCFOPRemessaConsignacaoEstadual = Nothing
                    End If
                    If Not dr("Cd_CFOPRemessaConsignacaoIntestadual") Is DBNull.Value Then
                        .CdCFOPRemessaConsignacaoIntestadual = dr("Cd_CFOPRemessaConsignacaoIntestadual")
                    Else
                        .CdCFOPRemessaConsignacaoIntestadual = Nothing
                    End If
                    If Not dr("Cd_CFOPRemessaDeBemPorComodatoEstadual") Is DBNull.Value Then
                        .CdCFOPRemessaDeBemPorComodatoEstadual = dr("Cd_CFOPRemessaDeBemPorComodatoEstadual")
                    Else
                        .CdCFOPRemessaDeBemPorComodatoEstadual = Nothing
                    End If
                    If Not dr("Cd_CFOPRemessaDeBemPorComodatoInterestadual") Is DBNull.Value Then
                        .CdCFOPRemessaDeBemPorComodatoInterestadual = dr("Cd_CFOPRemessaDeBemPorComodatoInterestadual")
                    Else
                        .CdCFOPRemessaDeBemPorComodatoInterestadual = Nothing
                    End If
                    If Not dr("Cd_CFOPSimplesRemessaEstadual") Is DBNull.Value Then
                        .CdCFOPSimplesRemessaEstadual = dr("Cd_CFOPSimplesRemessaEstadual")
                    Else
                        .CdCFOPSimplesRemessaEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPSimplesRemessaInterestadual") Is DBNull.Value Then
                        .CdCFOPSimplesRemessaInterestadual = dr("Cd_CFOPSimplesRemessaInterestadual")
                    Else
                        .CdCFOPSimplesRemessaInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPTransferenciaEntreFiliaisEstadual") Is DBNull.Value Then
                        .CdCFOPTransferenciaEntreFiliaisEstadual = dr("Cd_CFOPTransferenciaEntreFiliaisEstadual")
                    Else
                        .CdCFOPTransferenciaEntreFiliaisEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPTransferenciaEntreFiliaisInterestadual") Is DBNull.Value Then
                        .CdCFOPTransferenciaEntreFiliaisInterestadual = dr("Cd_CFOPTransferenciaEntreFiliaisInterestadual")
                    Else
                        .CdCFOPTransferenciaEntreFiliaisInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPTrocaProdutoEstadual") Is DBNull.Value Then
                        .CdCFOPTrocaProdutoEstadual = dr("Cd_CFOPTrocaProdutoEstadual")
                    Else
                        .CdCFOPTrocaProdutoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPTrocaProdutoInterestadual") Is DBNull.Value Then
                        .CdCFOPTrocaProdutoInterestadual = dr("Cd_CFOPTrocaProdutoInterestadual")
                    Else
                        .CdCFOPTrocaProdutoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPVendaAntecipadaEstadual") Is DBNull.Value Then
                        .CdCFOPVendaAntecipadaEstadual = dr("Cd_CFOPVendaAntecipadaEstadual")
                    Else
                        .CdCFOPVendaAntecipadaEstadual = Nothing
                    End If
                    If Not dr("Cd_CFOPVendaAntecipadaInterestadual") Is DBNull.Value Then
                        .CdCFOPVendaAntecipadaInterestadual = dr("Cd_CFOPVendaAntecipadaInterestadual")
                    Else
                        .CdCFOPVendaAntecipadaInterestadual = Nothing
                    End If
                    If Not dr("Cd_CFOPVendaEstadual") Is DBNull.Value Then
                        .CdCFOPVendaEstadual = dr("Cd_CFOPVendaEstadual")
                    Else
                        .CdCFOPVendaEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPVendaInterestadual") Is DBNull.Value Then
                        .CdCFOPVendaInterestadual = dr("Cd_CFOPVendaInterestadual")
                    Else
                        .CdCFOPVendaInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPCompraEstadual") Is DBNull.Value Then
                        .CdCompCFOPCompraEstadual = dr("Cd_CompCFOPCompraEstadual")
                    Else
                        .CdCompCFOPCompraEstadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPCompraInterestadual") Is DBNull.Value Then
                        .CdCompCFOPCompraInterestadual = dr("Cd_CompCFOPCompraInterestadual")
                    Else
                        .CdCompCFOPCompraInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPDevolucaoEstadual") Is DBNull.Value Then
                        .CdCompCFOPDevolucaoEstadual = dr("Cd_CompCFOPDevolucaoEstadual")
                    Else
                        .CdCompCFOPDevolucaoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPDevolucaoInterestadual") Is DBNull.Value Then
                        .CdCompCFOPDevolucaoInterestadual = dr("Cd_CompCFOPDevolucaoInterestadual")
                    Else
                        .CdCompCFOPDevolucaoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPNotaCupomEstadual") Is DBNull.Value Then
                        .CdCompCFOPNotaCupomEstadual = dr("Cd_CompCFOPNotaCupomEstadual")
                    Else
                        .CdCompCFOPNotaCupomEstadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPNotaCupomInterestadual") Is DBNull.Value Then
                        .CdCompCFOPNotaCupomInterestadual = dr("Cd_CompCFOPNotaCupomInterestadual")
                    Else
                        .CdCompCFOPNotaCupomInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPRemessaConsertoEstadual") Is DBNull.Value Then
                        .CdCompCFOPRemessaConsertoEstadual = dr("Cd_CompCFOPRemessaConsertoEstadual")
                    Else
                        .CdCompCFOPRemessaConsertoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPSimplesRemessaEstadual") Is DBNull.Value Then
                        .CdCompCFOPSimplesRemessaEstadual = dr("Cd_CompCFOPSimplesRemessaEstadual")
                    Else
                        .CdCompCFOPSimplesRemessaEstadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPSimplesRemessaInterestadual") Is DBNull.Value Then
                        .CdCompCFOPSimplesRemessaInterestadual = dr("Cd_CompCFOPSimplesRemessaInterestadual")
                    Else
                        .CdCompCFOPSimplesRemessaInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPVendaEstadual") Is DBNull.Value Then
                        .CdCompCFOPVendaEstadual = dr("Cd_CompCFOPVendaEstadual")
                    Else
                        .CdCompCFOPVendaEstadual = String.Empty
                    End If
                    If Not dr("Cd_CompCFOPVendaInterestadual") Is DBNull.Value Then
                        .CdCompCFOPVendaInterestadual = dr("Cd_CompCFOPVendaInterestadual")
                    Else
                        .CdCompCFOPVendaInterestadual = String.Empty
                    End If
                    If Not dr("Cd_Natureza") Is DBNull.Value Then
                        .CdNatureza = dr("Cd_Natureza")
                    Else
                        .CdNatureza = Nothing
                    End If
                    If Not dr("Ic_DestacarIcmsST") Is DBNull.Value Then
                        .IcDestacarIcmsST = dr("Ic_DestacarIcmsST")
                    Else
                        ' Nothing on NULL, matching Obter rather than _consultar.
                        .IcDestacarIcmsST = Nothing
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not dr("Nm_Natureza") Is DBNull.Value Then
                        .NmNatureza = dr("Nm_Natureza")
                    Else
                        .NmNatureza = String.Empty
                    End If
                    If Not dr("No_SitTributaria") Is DBNull.Value Then
                        .NoSitTributaria = dr("No_SitTributaria")
                    Else
                        .NoSitTributaria = String.Empty
                    End If
                    If Not dr("Cd_CFOPOutrasSaidasNaoEspecificadasEstadual") Is DBNull.Value Then
                        .CdCFOPOutrasSaidasNaoEspecificadasEstadual = dr("Cd_CFOPOutrasSaidasNaoEspecificadasEstadual")
                    Else
                        .CdCFOPOutrasSaidasNaoEspecificadasEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPOutrasSaidasNaoEspecificadasInterestadual") Is DBNull.Value Then
                        .CdCFOPOutrasSaidasNaoEspecificadasInterestadual = dr("Cd_CFOPOutrasSaidasNaoEspecificadasInterestadual")
                    Else
                        .CdCFOPOutrasSaidasNaoEspecificadasInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPComodatoEstadual") Is DBNull.Value Then
                        .CdCFOPComodatoEstadual = dr("Cd_CFOPComodatoEstadual")
                    Else
                        .CdCFOPComodatoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPComodatoInterestadual") Is DBNull.Value Then
                        .CdCFOPComodatoInterestadual = dr("Cd_CFOPComodatoInterestadual")
                    Else
                        .CdCFOPComodatoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual") Is DBNull.Value Then
                        .CdCFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual = dr("Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual")
                    Else
                        .CdCFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual") Is DBNull.Value Then
                        .CdCFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual = dr("Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual")
                    Else
                        .CdCFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPComplementoDeIcmsStAspectoQuantitativoEstadual") Is DBNull.Value Then
                        .CdCFOPComplementoDeIcmsStAspectoQuantitativoEstadual = dr("Cd_CFOPComplementoDeIcmsStAspectoQuantitativoEstadual")
                    Else
                        .CdCFOPComplementoDeIcmsStAspectoQuantitativoEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPComplementoDeIcmsStAspectoQuantitativoInterestadual") Is DBNull.Value Then
                        .CdCFOPComplementoDeIcmsStAspectoQuantitativoInterestadual = dr("Cd_CFOPComplementoDeIcmsStAspectoQuantitativoInterestadual")
                    Else
                        .CdCFOPComplementoDeIcmsStAspectoQuantitativoInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPRetornoDeMercadoriaEstadual") Is DBNull.Value Then
                        .CdCFOPRetornoDeMercadoriaEstadual = dr("Cd_CFOPRetornoDeMercadoriaEstadual")
                    Else
                        .CdCFOPRetornoDeMercadoriaEstadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPRetornoDeMercadoriaInterestadual") Is DBNull.Value Then
                        .CdCFOPRetornoDeMercadoriaInterestadual = dr("Cd_CFOPRetornoDeMercadoriaInterestadual")
                    Else
                        .CdCFOPRetornoDeMercadoriaInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPRetornoDeMercadoriaInterestadual") Is DBNull.Value Then
                        .CdCFOPRetornoDeMercadoriaInterestadual = dr("Cd_CFOPRetornoDeMercadoriaInterestadual")
                    Else
                        .CdCFOPRetornoDeMercadoriaInterestadual = String.Empty
                    End If
                    If Not dr("Cd_CFOPSubstituicaoEmGarantiaInterestadual") Is DBNull.Value Then
                        .CdCFOPSubstituicaoEmGarantiaInterestadual = dr("Cd_CFOPSubstituicaoEmGarantiaInterestadual")
                    Else
                        .CdCFOPSubstituicaoEmGarantiaInterestadual = String.Empty
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

            End If
        Catch ex As Exception
            Throw ex
        Finally

            ' Closes the reader only; the connection stays under the caller's control.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
        ' Nothing when no row matched.
        Return NaturezaProdutoBO
    End Function

#End Region

    ''' <summary>
    ''' Saves a batch: after the permission check, each BO with FoiAtualizado set is saved through
    ''' its own _salvar inside one new transaction. Either every changed item is written or, on any
    ''' exception, none are. Example: for three BOs where only the second has FoiAtualizado True,
    ''' exactly one _salvar call runs inside the scope. An empty list completes the scope without
    ''' doing any work.
    ''' </summary>
    Public Sub Salvar(ByRef NaturezaProdutoBO As List(Of NaturezaProdutoBO))
        Try

            ' The connection is opened only long enough for the permission lookup.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closed before the scope starts so it can be reopened inside it while the new ambient
            ' transaction is active; a connection already open before the scope would not join
            ' that transaction.
            BDados.FecharConexao()

            ' RequiresNew gives this save its own transaction even when the caller is already
            ' inside one, so this batch commits or rolls back independently of the caller's scope.
            Using ts As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                ' Reopened inside the scope so the work below runs under the ambient transaction.
                BDados.AbrirConexao()
                For Each NaturezaProduto As NaturezaProdutoBO In NaturezaProdutoBO
                    ' Unchanged items are skipped, so their rows are not rewritten.
                    If NaturezaProduto.FoiAtualizado Then
                        ' Each BO is pointed at this class's connection before saving, so all
                        ' saves share the connection opened inside the scope.
                        NaturezaProduto.DefinirBDados(BDados)
                        ' An exception here leaves the Using block without Complete, so disposing
                        ' the scope rolls back the saves already made in this loop.
                        NaturezaProduto._salvar()
                    End If
                Next
                ' Marks the scope for commit; the commit itself happens when the Using block
                ' disposes the scope.
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection after the scope has been disposed, on success and on failure.
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-item save with the same sequence as the list overload: permission check, close,
    ''' reopen inside a RequiresNew scope. The one difference is that FoiAtualizado is not checked,
    ''' so _salvar is called in every case.
    ''' </summary>
    Public Sub Salvar(ByRef NaturezaProdutoBO As NaturezaProdutoBO)
        Try

            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closed here so the reopen inside the scope joins its transaction.
            BDados.FecharConexao()

            ' RequiresNew keeps this save separate from any transaction the caller has open.
            Using ts As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Binds the BO to the connection opened inside the scope.
                NaturezaProdutoBO.DefinirBDados(BDados)
                NaturezaProdutoBO._salvar()
                ' Reached only if _salvar returns normally; otherwise disposing the scope rolls
                ' the save back.
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Creates an empty BO bound to this class's connection after checking the Alterar permission.
    ''' The connection is opened only for the check and closed in Finally. The returned BO therefore
    ''' holds a closed BancoDeDados until a later call opens it.
    ''' </summary>
    Public Function Novo() As NaturezaProdutoBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' A Return inside Try still runs Finally, so the connection is closed before the
            ' caller receives the BO.
            Return New NaturezaProdutoBO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one record through the BO and returns _incluir's integer result unchanged. Unlike
    ''' Salvar and Excluir it uses no TransactionScope. The insert runs on the plain connection
    ''' opened at the top and closed in Finally.
    ''' </summary>
    Public Function Incluir(ByRef NaturezaProduto As NaturezaProdutoBO) As Integer
        Try
            BDados.AbrirConexao()
            ' An insert is checked under the Incluir action name rather than Alterar.
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' The BO has to use this class's open connection before _incluir runs.
            NaturezaProduto.DefinirBDados(BDados)
            Return NaturezaProduto._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection after the return value has been produced or the exception
            ' raised.
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one record through the BO's _alterar, guarded by the Alterar permission, with no
    ''' TransactionScope. The connection is opened and closed by this method.
    ''' </summary>
    Public Sub Alterar(ByRef NaturezaProduto As NaturezaProdutoBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Binds the BO to the open connection so _alterar uses it.
            NaturezaProduto.DefinirBDados(BDados)
            NaturezaProduto._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#Region "Excluir"
    ''' <summary>
    ''' Deletes a batch inside one new transaction. Each BO in the list is deleted, with no
    ''' FoiAtualizado filter, and any exception rolls back the deletions already done.
    ''' </summary>
    Public Sub Excluir(ByRef NaturezaProdutoBO As List(Of NaturezaProdutoBO), Optional ByVal IcSincronizando As Boolean = False)

        Try
            ' Opened only for the permission lookup, then closed before the scope starts.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            ' A new transaction independent of any caller scope, as in Salvar; the connection is
            ' opened afresh inside it.
            Using ts As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Deletions follow list order; a failure on any item stops the loop before later
                ' items are touched.
                For Each NaturezaProduto As NaturezaProdutoBO In NaturezaProdutoBO
                    NaturezaProduto.DefinirBDados(BDados)
                    NaturezaProduto._excluir()
                Next


                ' Commit is requested only after every item has been deleted.
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection after the scope has been disposed.
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes a single record with the same permission check, close-and-reopen and RequiresNew
    ''' transaction as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef NaturezaProdutoBO As NaturezaProdutoBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            ' Its own transaction, independent of the caller's.
            Using ts As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                NaturezaProdutoBO.DefinirBDados(BDados)
                ' An exception here skips Complete, so the delete is rolled back when the scope is
                ' disposed.
                NaturezaProdutoBO._excluir()
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, after the scope has been disposed.
            Me.BDados.FecharConexao()
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Permission gate shared by the guarded methods. It first resolves the current user through
    ''' Contexto with this class's connection, which is why callers open BDados beforehand. The five
    ''' listed action names return True. Any other string throws ErroGenericoException naming the
    ''' action, so a wrong name passed by a caller shows up as an error rather than as a silent
    ''' denial.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim AcessoPermitido As Boolean = False
        ' The user lookup runs on every check, using the stored user and the connection.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        ' Matching uses VB string comparison, which is exact under the default Option Compare
        ' Binary.
        Select Case dsMetodo
            Case "Consultar"
                AcessoPermitido = True
            Case "Incluir"
                AcessoPermitido = True
            Case "Alterar"
                AcessoPermitido = True
            Case "Excluir"
                AcessoPermitido = True
            ' This case is spelled Impremir, and a caller must pass that exact spelling to match
            ' it.
            Case "Impremir"
                AcessoPermitido = True
            ' Any unlisted name ends here. For example, passing Imprimir puts "Imprimir procure o
            ' suporte técnico" into the message, because the name and the suffix are joined before
            ' String.Format inserts them.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        ' Reached only from one of the listed cases.
        Return AcessoPermitido

    End Function

#Region "ObterTipo"

    ''' <summary>
    ''' Returns the tax-situation value for a code straight from the DAL, opening and closing the
    ''' connection itself. Unlike the other public data methods, it runs no permission check and
    ''' does not reject 0. The DAL decides what a missing or zero code returns.
    ''' </summary>
    Public Function ObterNoSitTributaria(ByVal CdNatureza As Integer) As String
        Dim NaturezaProdutoDAL As INaturezaProdutoDAL = FabricaDeDados.FabricarNaturezaProdutoDAL

        Try
            BDados.AbrirConexao()

            ' Returned inside Try; Finally still closes the connection once the DAL result has
            ' been obtained.
            Return NaturezaProdutoDAL._obterNoSitTributaria(BDados, CdNatureza)

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection on success and on failure.
            BDados.FecharConexao()
        End Try
    End Function

#End Region

End Class
