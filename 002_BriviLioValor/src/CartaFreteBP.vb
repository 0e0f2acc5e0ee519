' Loads, saves, creates and deletes CartaFreteBO records by calling an ICartaFreteDAL obtained
' from FabricaDeDados and copying the DbDataReader rows it returns onto CartaFreteBO properties.
' Most public methods follow the same order: open the connection held in _BDados, run
' _acessoPermitido, call the DAL or the BO, then close the connection in a Finally block. Methods
' that save or delete through the BO close the connection after the permission check and reopen it
' inside a new TransactionScope, so all their writes commit or roll back together. The Friend
' methods _consultar and _obter never open or close the connection, so they need a caller that
' shares the same BancoDeDados through the Friend constructor and has already opened it.
Imports BriviLio.Valor.Controlador.DAL
Imports BriviLio.Valor.Controlador.FabricaDAL
Imports BriviLio.Valor.Controlador.BO

Imports BriviLio.Valor.Comum
Imports System.Transactions

Public Class CartaFreteBP

    ''' <summary>
    ''' Connection wrapper used by every method here and handed to each CartaFreteBO built or saved;
    ''' only the constructors assign it, so it is never replaced during the object's life.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User given at construction; _acessoPermitido reads it through the usuarioVO property to load
    ''' the matching UsuarioBO before any permission decision.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' Always throws, so an instance can only be made through a constructor that supplies a module
    ''' or an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe CartaFreteBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a fresh BancoDeDados of its own for the caller's module and keeps the user for later
    ''' permission checks. The ByRef arguments are only read, never written back.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Each listed module is paired with a different module value for BancoDeDados, e.g.
        ' ValorWindowns opens BancoDeDados(Valor_Motorista); only CONTAS is passed through
        ' unchanged. A module missing from this list leaves _BDados as Nothing, so every later
        ' method would fail at its first BDados.AbrirConexao call.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.ValorWindowns
                _BDados = New BriviLio.Valor.Comum.BancoDeDados(Enumerador.ModuloSistema.Valor_Motorista)
            Case Enumerador.ModuloSistema.ValorFrotaWindows
                _BDados = New BriviLio.Valor.Comum.BancoDeDados(Enumerador.ModuloSistema.Valor_Comercial)
            Case Enumerador.ModuloSistema.ValorSincronizadorLocal
                _BDados = New BriviLio.Valor.Comum.BancoDeDados(Enumerador.ModuloSistema.Valor_Financeiro)
            Case Enumerador.ModuloSistema.ValorSincronizadorServidor
                _BDados = New BriviLio.Valor.Comum.BancoDeDados(Enumerador.ModuloSistema.ValorPos)
            Case Enumerador.ModuloSistema.ValorPDVeGAB
                _BDados = New BriviLio.Valor.Comum.BancoDeDados(Enumerador.ModuloSistema.ValorAdm)
            Case Enumerador.ModuloSistema.ValorDispMovel
                _BDados = New BriviLio.Valor.Comum.BancoDeDados(Enumerador.ModuloSistema.Valor_Comum)
            Case Enumerador.ModuloSistema.ValorFidelidade
                _BDados = New BriviLio.Valor.Comum.BancoDeDados(Enumerador.ModuloSistema.CTe)
            Case Enumerador.ModuloSistema.ValorPosSitef
                _BDados = New BriviLio.Valor.Comum.BancoDeDados(Enumerador.ModuloSistema.SAT)
            Case Enumerador.ModuloSistema.ValorGerencial5
                _BDados = New BriviLio.Valor.Comum.BancoDeDados(Enumerador.ModuloSistema.ValorWebAdm)
            Case Enumerador.ModuloSistema.ValorPDV5
                _BDados = New BriviLio.Valor.Comum.BancoDeDados(Enumerador.ModuloSistema.Valor_Controlador)
            Case Enumerador.ModuloSistema.ValorGAB5
                _BDados = New BriviLio.Valor.Comum.BancoDeDados(Enumerador.ModuloSistema.BriviLio_Balcao)
            Case Enumerador.ModuloSistema.CONTAS
                _BDados = New BriviLio.Valor.Comum.BancoDeDados(Enumerador.ModuloSistema.CONTAS)
        End Select
        ' The user is stored whether or not a module matched above.
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados that the caller in the same assembly already owns instead of creating
    ''' one, so this object opens, closes and enlists the very same connection wrapper as that
    ''' caller. _consultar and _obter depend on this sharing, since they run their queries on a
    ''' connection they never open themselves.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Every method reads the connection through this property rather than the field, so both
    ''' always refer to the one wrapper set by the constructor.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Read by _acessoPermitido when it resolves the current user through Contexto.
    ''' </summary>
    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoCartaFrete(ByVal DsAndamento As String)

    ''' <summary>
    ''' Runs a filtered search and returns one CartaFreteBO per row of the reader, in the order the
    ''' reader yields them; no rows give an empty list, never Nothing. Every filter argument,
    ''' including the 0, -1, Nothing and empty-string defaults, goes to the DAL unchanged, so which
    ''' values mean "no filter" is decided by _consultar in the DAL.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdCaixa As Integer = 0 _
                                                                     , Optional ByVal CdPessoaUsuaria As Integer = 0 _
                                                                     , Optional ByVal CdSequencialCartaFrete As Integer = 0 _
                                                                     , Optional ByVal CdCliente As Integer = 0 _
                                                                     , Optional ByVal DtFaturamentoInicial As Date = Nothing _
                                                                     , Optional ByVal DtFaturamentoFinal As Date = Nothing _
                                                                     , Optional ByVal DtInclusaoInicial As Date = Nothing _
                                                                     , Optional ByVal DtInclusaoFinal As Date = Nothing _
                                                                     , Optional ByVal DtVencimentoInicial As Date = Nothing _
                                                                     , Optional ByVal DtVencimentoFinal As Date = Nothing _
                                                                     , Optional ByVal NoSituacaoCartaFrete As Integer = -1 _
                                                                     , Optional ByVal CdTipoCartaFrete As Integer = -1 _
                                                                     , Optional ByVal NmCliente As String = "" _
                                                                     , Optional ByVal DsCartaFrete As String = "" _
                                                                    ) As List(Of CartaFreteBO)
        ' The DAL is requested from the factory on each call rather than kept in a field.
        Dim _objDAL As ICartaFreteDAL = FabricaDeDados.FabricarCartaFreteDAL()
        ' Starts as Nothing so the Finally block can tell whether the DAL ever returned a reader
        ' before something failed.
        Dim _Dr As Common.DbDataReader = Nothing
        ' Created before the Try so that a search with no rows still returns an empty list.
        Dim _Lista As New List(Of CartaFreteBO)
        Try
            ' Opened before the permission check because _acessoPermitido loads the user through
            ' Me.BDados.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' All fourteen filters are passed positionally, so their order here must match the DAL
            ' signature exactly; swapping two Date arguments would compile and silently filter on
            ' the wrong dates.
            _Dr = _objDAL._consultar(Me.BDados, CdCaixa, CdPessoaUsuaria, CdSequencialCartaFrete, CdCliente, DtFaturamentoInicial, DtFaturamentoFinal,
                                     DtInclusaoInicial, DtInclusaoFinal, DtVencimentoInicial, DtVencimentoFinal, NoSituacaoCartaFrete, CdTipoCartaFrete, NmCliente, DsCartaFrete)
            While _Dr.Read()
                ' Each result shares this instance's BancoDeDados, so the object can later be
                ' saved or deleted over the same connection wrapper.
                Dim A As New CartaFreteBO(Me.BDados)
                With A
                    ' Every column follows the same pattern: a DBNull value becomes a fixed
                    ' default instead of reaching CType, which cannot convert DBNull. A row with
                    ' Cd_Caixa 7 and Cd_Cliente NULL therefore gives CdCaixa 7 and CdCliente 0.
                    If Not _Dr("Cd_Caixa") Is DBNull.Value Then .CdCaixa = CType(_Dr("Cd_Caixa"), Integer) Else .CdCaixa = 0

                    If Not _Dr("Cd_Cliente") Is DBNull.Value Then .CdCliente = CType(_Dr("Cd_Cliente"), Integer) Else .CdCliente = 0

                    If Not _Dr("Cd_ContaAReceber") Is DBNull.Value Then .CdContaAReceber = CType(_Dr("Cd_ContaAReceber"), Integer) Else .CdContaAReceber = 0

                    If Not _Dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CType(_Dr("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0

                    ' A NULL key reads as 0, so a 0 here cannot be told apart from a stored 0.
                    If Not _Dr("Cd_SequencialCartaFrete") Is DBNull.Value Then .CdSequencialCartaFrete = CType(_Dr("Cd_SequencialCartaFrete"), Integer) Else .CdSequencialCartaFrete = 0

                    If Not _Dr("Cd_TipoCartaFrete") Is DBNull.Value Then .CdTipoCartaFrete = CType(_Dr("Cd_TipoCartaFrete"), Integer) Else .CdTipoCartaFrete = 0

                    ' Text columns default to String.Empty, so callers can use the string without
                    ' a Nothing check.
                    If Not _Dr("Ds_CartaFrete") Is DBNull.Value Then .DsCartaFrete = CType(_Dr("Ds_CartaFrete"), String) Else .DsCartaFrete = String.Empty

                    If Not _Dr("Ds_Observacao") Is DBNull.Value Then .DsObservacao = CType(_Dr("Ds_Observacao"), String) Else .DsObservacao = String.Empty

                    ' Date columns fall back to Nothing; the property then holds whatever Nothing
                    ' converts to for its declared type.
                    If Not _Dr("Dt_Faturamento") Is DBNull.Value Then .DtFaturamento = CType(_Dr("Dt_Faturamento"), DateTime) Else .DtFaturamento = Nothing

                    If Not _Dr("Dt_Inclusao") Is DBNull.Value Then .DtInclusao = CType(_Dr("Dt_Inclusao"), DateTime) Else .DtInclusao = Nothing

                    If Not _Dr("Dt_Vencimento") Is DBNull.Value Then .DtVencimento = CType(_Dr("Dt_Vencimento"), DateTime) Else .DtVencimento = Nothing

                    ' A NULL Ic_Sincronizado reads as False.
                    If Not _Dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CType(_Dr("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False

                    ' The No_ code columns are read as Integer and default to 0 like the Cd_ keys.
                    If Not _Dr("No_FormaDescontoQuebra") Is DBNull.Value Then .NoFormaDescontoQuebra = CType(_Dr("No_FormaDescontoQuebra"), Integer) Else .NoFormaDescontoQuebra = 0

                    If Not _Dr("No_SituacaoCartaFrete") Is DBNull.Value Then .NoSituacaoCartaFrete = CType(_Dr("No_SituacaoCartaFrete"), Integer) Else .NoSituacaoCartaFrete = 0

                    If Not _Dr("No_TipoPesoParaCalculo") Is DBNull.Value Then .NoTipoPesoParaCalculo = CType(_Dr("No_TipoPesoParaCalculo"), Integer) Else .NoTipoPesoParaCalculo = 0

                    ' Weight, rate and money columns fall back to Nothing rather than a number,
                    ' using the same DBNull test as the other columns.
                    If Not _Dr("Qt_PesoChegada") Is DBNull.Value Then .QtPesoChegada = CType(_Dr("Qt_PesoChegada"), Decimal) Else .QtPesoChegada = Nothing

                    If Not _Dr("Qt_PesoParaCalculo") Is DBNull.Value Then .QtPesoParaCalculo = CType(_Dr("Qt_PesoParaCalculo"), Decimal) Else .QtPesoParaCalculo = Nothing

                    If Not _Dr("Qt_PesoQuebra") Is DBNull.Value Then .QtPesoQuebra = CType(_Dr("Qt_PesoQuebra"), Decimal) Else .QtPesoQuebra = Nothing

                    If Not _Dr("Qt_PesoSaida") Is DBNull.Value Then .QtPesoSaida = CType(_Dr("Qt_PesoSaida"), Decimal) Else .QtPesoSaida = Nothing

                    If Not _Dr("Qt_PesoToleranciaQuebra") Is DBNull.Value Then .QtPesoToleranciaQuebra = CType(_Dr("Qt_PesoToleranciaQuebra"), Decimal) Else .QtPesoToleranciaQuebra = Nothing

                    If Not _Dr("Tx_ToleranciaQuebra") Is DBNull.Value Then .TxToleranciaQuebra = CType(_Dr("Tx_ToleranciaQuebra"), Decimal) Else .TxToleranciaQuebra = Nothing

                    If Not _Dr("Vl_Adiantamento") Is DBNull.Value Then .VlAdiantamento = CType(_Dr("Vl_Adiantamento"), Decimal) Else .VlAdiantamento = Nothing

                    If Not _Dr("Vl_CartaFrete") Is DBNull.Value Then .VlCartaFrete = CType(_Dr("Vl_CartaFrete"), Decimal) Else .VlCartaFrete = Nothing

                    If Not _Dr("Vl_Classificacao") Is DBNull.Value Then .VlClassificacao = CType(_Dr("Vl_Classificacao"), Decimal) Else .VlClassificacao = Nothing

                    If Not _Dr("Vl_CustoMercadoria") Is DBNull.Value Then .VlCustoMercadoria = CType(_Dr("Vl_CustoMercadoria"), Decimal) Else .VlCustoMercadoria = Nothing

                    If Not _Dr("Vl_DescontoQuebra") Is DBNull.Value Then .VlDescontoQuebra = CType(_Dr("Vl_DescontoQuebra"), Decimal) Else .VlDescontoQuebra = Nothing

                    If Not _Dr("Vl_Estadia") Is DBNull.Value Then .VlEstadia = CType(_Dr("Vl_Estadia"), Decimal) Else .VlEstadia = Nothing

                    If Not _Dr("Vl_FaltaMercadoria") Is DBNull.Value Then .VlFaltaMercadoria = CType(_Dr("Vl_FaltaMercadoria"), Decimal) Else .VlFaltaMercadoria = Nothing

                    If Not _Dr("Vl_FretePeso") Is DBNull.Value Then .VlFretePeso = CType(_Dr("Vl_FretePeso"), Decimal) Else .VlFretePeso = Nothing

                    If Not _Dr("Vl_ICMS") Is DBNull.Value Then .VlICMS = CType(_Dr("Vl_ICMS"), Decimal) Else .VlICMS = Nothing

                    If Not _Dr("Vl_IRRF") Is DBNull.Value Then .VlIRRF = CType(_Dr("Vl_IRRF"), Decimal) Else .VlIRRF = Nothing

                    If Not _Dr("Vl_Mercadoria") Is DBNull.Value Then .VlMercadoria = CType(_Dr("Vl_Mercadoria"), Decimal) Else .VlMercadoria = Nothing

                    If Not _Dr("Vl_Outros") Is DBNull.Value Then .VlOutros = CType(_Dr("Vl_Outros"), Decimal) Else .VlOutros = Nothing

                    If Not _Dr("Vl_RetencaoINSS") Is DBNull.Value Then .VlRetencaoINSS = CType(_Dr("Vl_RetencaoINSS"), Decimal) Else .VlRetencaoINSS = Nothing

                    If Not _Dr("Vl_Seguro") Is DBNull.Value Then .VlSeguro = CType(_Dr("Vl_Seguro"), Decimal) Else .VlSeguro = Nothing

                    If Not _Dr("Vl_SestSenat") Is DBNull.Value Then .VlSestSenat = CType(_Dr("Vl_SestSenat"), Decimal) Else .VlSestSenat = Nothing

                    If Not _Dr("Vl_ValePedagio") Is DBNull.Value Then .VlValePedagio = CType(_Dr("Vl_ValePedagio"), Decimal) Else .VlValePedagio = Nothing

                    ' Every column named in this block must exist in the DAL's result set; the
                    ' DbDataReader indexer throws for an unknown name, which would abort the whole
                    ' search and return no list.
                    If Not _Dr("Ds_SituacaoCartaFrete") Is DBNull.Value Then .DsSituacaoCartaFrete = CType(_Dr("Ds_SituacaoCartaFrete"), String) Else .DsSituacaoCartaFrete = String.Empty
                    If Not _Dr("Ds_TipoPesoParaCalculo") Is DBNull.Value Then .DsTipoPesoParaCalculo = CType(_Dr("Ds_TipoPesoParaCalculo"), String) Else .DsTipoPesoParaCalculo = String.Empty
                    If Not _Dr("Ds_FormaDescontoQuebra") Is DBNull.Value Then .DsFormaDescontoQuebra = CType(_Dr("Ds_FormaDescontoQuebra"), String) Else .DsFormaDescontoQuebra = String.Empty
                    If Not _Dr("Nm_Cliente") Is DBNull.Value Then .NmCliente = CType(_Dr("Nm_Cliente"), String) Else .NmCliente = String.Empty
                    If Not _Dr("Nm_TipoCartaFrete") Is DBNull.Value Then .NmTipoCartaFrete = CType(_Dr("Nm_TipoCartaFrete"), String) Else .NmTipoCartaFrete = String.Empty

                    ' Dt_Abertura and No_Sequencial are read as text rather than as a date and a
                    ' number, and default to String.Empty.
                    If Not _Dr("Dt_Abertura") Is DBNull.Value Then .DtAbertura = CType(_Dr("Dt_Abertura"), String) Else .DtAbertura = String.Empty
                    If Not _Dr("No_Sequencial") Is DBNull.Value Then .NoSequencial = CType(_Dr("No_Sequencial"), String) Else .NoSequencial = String.Empty


                    ' Cd_CaixaOrigem and No_CheckSum default to 0 like the other integer columns.
                    If Not _Dr("Cd_CaixaOrigem") Is DBNull.Value Then .CdCaixaOrigem = CType(_Dr("Cd_CaixaOrigem"), Integer) Else .CdCaixaOrigem = 0
                    If Not _Dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CType(_Dr("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
                _Lista.Add(A)
            End While
        Catch ex As Exception
            ' Any failure, including the permission exception, reaches the caller; the Finally
            ' block runs on the way out.
            Throw ex
        Finally
            ' The connection is closed first and the reader second; both happen whether the loop
            ' finished or threw.
            Me.BDados.FecharConexao()
            ' Skipped when the DAL call or anything before it failed, since _Dr is then still
            ' Nothing.
            If Not _Dr Is Nothing Then
                _Dr.Close()
            End If
        End Try
        Return _Lista
    End Function

    ''' <summary>
    ''' Loads one CartaFreteBO by its two keys and returns Nothing when the reader has no row; if
    ''' the reader had several rows only the first would be mapped. The keys are ByRef but are only
    ''' read.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdSequencialCartaFrete As Integer) As CartaFreteBO
        ' Rejected only when both keys are zero: Obter(0, 15) passes this check and reaches the
        ' DAL as is, while Obter(0, 0) throws before any connection is opened.
        If CdPessoaUsuaria = 0 And CdSequencialCartaFrete = 0 Then
            Throw New Exception("Erro na consulta da CartaFrete, não foi informado o código para pesquisa")
        End If
        Dim _objDAL As ICartaFreteDAL = FabricaDeDados.FabricarCartaFreteDAL()
        ' A reference-type local with no initializer still starts as Nothing, which the Finally
        ' test relies on when the DAL call fails.
        Dim _Dr As Common.DbDataReader
        Dim _CartaFrete As CartaFreteBO = Nothing
        Try
            Me.BDados.AbrirConexao()
            ' Same permission name as Consultar, since this is also a read.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _Dr = _objDAL._obter(Me.BDados, CdPessoaUsuaria, CdSequencialCartaFrete)
            ' If rather than While: at most one row is turned into an object.
            If _Dr.Read() Then
                ' Created only when a row exists, so _CartaFrete stays Nothing for an unknown key
                ' pair.
                _CartaFrete = New CartaFreteBO(Me.BDados)
                With _CartaFrete
                    ' Same column mapping and DBNull defaults as Consultar, so a change to one
                    ' column must be made in all the mapping blocks of this class to keep their
                    ' results alike.
                    If Not _Dr("Cd_Caixa") Is DBNull.Value Then .CdCaixa = CType(_Dr("Cd_Caixa"), Integer) Else .CdCaixa = 0

                    If Not _Dr("Cd_Cliente") Is DBNull.Value Then .CdCliente = CType(_Dr("Cd_Cliente"), Integer) Else .CdCliente = 0

                    If Not _Dr("Cd_ContaAReceber") Is DBNull.Value Then .CdContaAReceber = CType(_Dr("Cd_ContaAReceber"), Integer) Else .CdContaAReceber = 0

                    If Not _Dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CType(_Dr("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0

                    If Not _Dr("Cd_SequencialCartaFrete") Is DBNull.Value Then .CdSequencialCartaFrete = CType(_Dr("Cd_SequencialCartaFrete"), Integer) Else .CdSequencialCartaFrete = 0

                    If Not _Dr("Cd_TipoCartaFrete") Is DBNull.Value Then .CdTipoCartaFrete = CType(_Dr("Cd_TipoCartaFrete"), Integer) Else .CdTipoCartaFrete = 0

                    If Not _Dr("Ds_CartaFrete") Is DBNull.Value Then .DsCartaFrete = CType(_Dr("Ds_CartaFrete"), String) Else .DsCartaFrete = String.Empty

                    If Not _Dr("Ds_Observacao") Is DBNull.Value Then .DsObservacao = CType(_Dr("Ds_Observacao"), String) Else .DsObservacao = String.Empty

                    If Not _Dr("Dt_Faturamento") Is DBNull.Value Then .DtFaturamento = CType(_Dr("Dt_Faturamento"), DateTime) Else .DtFaturamento = Nothing

                    If Not _Dr("Dt_Inclusao") Is DBNull.Value Then .DtInclusao = CType(_Dr("Dt_Inclusao"), DateTime) Else .DtInclusao = Nothing

                    If Not _Dr("Dt_Vencimento") Is DBNull.Value Then .DtVencimento = CType(_Dr("Dt_Vencimento"), DateTime) Else .DtVencimento = Nothing

                    If Not _Dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CType(_Dr("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False

                    If Not _Dr("No_FormaDescontoQuebra") Is DBNull.Value Then .NoFormaDescontoQuebra = CType(_Dr("No_FormaDescontoQuebra"), Integer) Else .NoFormaDescontoQuebra = 0

                    If Not _Dr("No_SituacaoCartaFrete") Is DBNull.Value Then .NoSituacaoCartaFrete = CType(_Dr("No_SituacaoCartaFrete"), Integer) Else .NoSituacaoCartaFrete = 0

                    If Not _Dr("No_TipoPesoParaCalculo") Is DBNull.Value Then .NoTipoPesoParaCalculo = CType(_Dr("No_TipoPesoParaCalculo"), Integer) Else .NoTipoPesoParaCalculo = 0

                    If Not _Dr("Qt_PesoChegada") Is DBNull.Value Then .QtPesoChegada = CType(_Dr("Qt_PesoChegada"), Decimal) Else .QtPesoChegada = Nothing

                    If Not _Dr("Qt_PesoParaCalculo") Is DBNull.Value Then .QtPesoParaCalculo = CType(_Dr("Qt_PesoParaCalculo"), Decimal) Else .QtPesoParaCalculo = Nothing

                    If Not _Dr("Qt_PesoQuebra") Is DBNull.Value Then .QtPesoQuebra = CType(_Dr("Qt_PesoQuebra"), Decimal) Else .QtPesoQuebra = Nothing

                    If Not _Dr("Qt_PesoSaida") Is DBNull.Value Then .QtPesoSaida = CType(_Dr("Qt_PesoSaida"), Decimal) Else .QtPesoSaida = Nothing

                    If Not _Dr("Qt_PesoToleranciaQuebra") Is DBNull.Value Then .QtPesoToleranciaQuebra = CType(_Dr("Qt_PesoToleranciaQuebra"), Decimal) Else .QtPesoToleranciaQuebra = Nothing

                    If Not _Dr("Tx_ToleranciaQuebra") Is DBNull.Value Then .TxToleranciaQuebra = CType(_Dr("Tx_ToleranciaQuebra"), Decimal) Else .TxToleranciaQuebra = Nothing

                    If Not _Dr("Vl_Adiantamento") Is DBNull.Value Then .VlAdiantamento = CType(_Dr("Vl_Adiantamento"), Decimal) Else .VlAdiantamento = Nothing

                    If Not _Dr("Vl_CartaFrete") Is DBNull.Value Then .VlCartaFrete = CType(_Dr("Vl_CartaFrete"), Decimal) Else .VlCartaFrete = Nothing

                    If Not _Dr("Vl_Classificacao") Is DBNull.Value Then .VlClassificacao = CType(_Dr("Vl_Classificacao"), Decimal) Else .VlClassificacao = Nothing

                    If Not _Dr("Vl_CustoMercadoria") Is DBNull.Value Then .VlCustoMercadoria = CType(_Dr("Vl_CustoMercadoria"), Decimal) Else .VlCustoMercadoria = Nothing

                    If Not _Dr("Vl_DescontoQuebra") Is DBNull.Value Then .VlDescontoQuebra = CType(_Dr("Vl_DescontoQuebra"), Decimal) Else .VlDescontoQuebra = Nothing

                    If Not _Dr("Vl_Estadia") Is DBNull.Value Then .VlEstadia = CType(_Dr("Vl_Estadia"), Decimal) Else .VlEstadia = Nothing

                    If Not _Dr("Vl_FaltaMercadoria") Is DBNull.Value Then .VlFaltaMercadoria = CType(_Dr("Vl_FaltaMercadoria"), Decimal) Else .VlFaltaMercadoria = Nothing

                    If Not _Dr("Vl_FretePeso") Is DBNull.Value Then .VlFretePeso = CType(_Dr("Vl_FretePeso"), Decimal) Else .VlFretePeso = Nothing

                    If Not _Dr("Vl_ICMS") Is DBNull.Value Then .VlICMS = CType(_Dr("Vl_ICMS"), Decimal) Else .VlICMS = Nothing

                    If Not _Dr("Vl_IRRF") Is DBNull.Value Then .VlIRRF = CType(_Dr("Vl_IRRF"), Decimal) Else .VlIRRF = Nothing

                    If Not _Dr("Vl_Mercadoria") Is DBNull.Value Then .VlMercadoria = CType(_Dr("Vl_Mercadoria"), Decimal) Else .VlMercadoria = Nothing

                    If Not _Dr("Vl_Outros") Is DBNull.Value Then .VlOutros = CType(_Dr("Vl_Outros"), Decimal) Else .VlOutros = Nothing

                    If Not _Dr("Vl_RetencaoINSS") Is DBNull.Value Then .VlRetencaoINSS = CType(_Dr("Vl_RetencaoINSS"), Decimal) Else .VlRetencaoINSS = Nothing

                    If Not _Dr("Vl_Seguro") Is DBNull.Value Then .VlSeguro = CType(_Dr("Vl_Seguro"), Decimal) Else .VlSeguro = Nothing

                    If Not _Dr("Vl_SestSenat") Is DBNull.Value Then .VlSestSenat = CType(_Dr("Vl_SestSenat"), Decimal) Else .VlSestSenat = Nothing

                    If Not _Dr("Vl_ValePedagio") Is DBNull.Value Then .VlValePedagio = CType(_Dr("Vl_ValePedagio"), Decimal) Else .VlValePedagio = Nothing

                    If Not _Dr("Ds_SituacaoCartaFrete") Is DBNull.Value Then .DsSituacaoCartaFrete = CType(_Dr("Ds_SituacaoCartaFrete"), String) Else .DsSituacaoCartaFrete = String.Empty
                    If Not _Dr("Ds_TipoPesoParaCalculo") Is DBNull.Value Then .DsTipoPesoParaCalculo = CType(_Dr("Ds_TipoPesoParaCalculo"), String) Else .DsTipoPesoParaCalculo = String.Empty
                    If Not _Dr("Ds_FormaDescontoQuebra") Is DBNull.Value Then .DsFormaDescontoQuebra = CType(_Dr("Ds_FormaDescontoQuebra"), String) Else .DsFormaDescontoQuebra = String.Empty
                    If Not _Dr("Nm_Cliente") Is DBNull.Value Then .NmCliente = CType(_Dr("Nm_Cliente"), String) Else .NmCliente = String.Empty
                    If Not _Dr("Nm_TipoCartaFrete") Is DBNull.Value Then .NmTipoCartaFrete = CType(_Dr("Nm_TipoCartaFrete"), String) Else .NmTipoCartaFrete = String.Empty

                    If Not _Dr("Dt_Abertura") Is DBNull.Value Then .DtAbertura = CType(_Dr("Dt_Abertura"), String) Else .DtAbertura = String.Empty
                    If Not _Dr("No_Sequencial") Is DBNull.Value Then .NoSequencial = CType(_Dr("No_Sequencial"), String) Else .NoSequencial = String.Empty

                    If Not _Dr("Cd_CaixaOrigem") Is DBNull.Value Then .CdCaixaOrigem = CType(_Dr("Cd_CaixaOrigem"), Integer) Else .CdCaixaOrigem = 0
                    If Not _Dr("Cd_CaixaOrigem") Is DBNull.Value Then .CdCaixaOrigem = CType(_Dr("Cd_CaixaOrigem"), Integer) Else .CdCaixaOrigem = 0

                    If Not _Dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CType(_Dr("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Same cleanup order as Consultar: connection first, then the reader if one was
            ' returned.
            Me.BDados.FecharConexao()
            If Not _Dr Is Nothing Then
                _Dr.Close()
            End If
        End Try
        ' Nothing here means no matching row, not an error; errors leave through the rethrow
        ' above.
        Return _CartaFrete
    End Function

    ''' <summary>
    ''' Same search and row mapping as Consultar, for callers in this assembly that already hold an
    ''' open connection on the shared BancoDeDados: it neither opens nor closes it. It has no type
    ''' or description parameters, so those two filters are fixed in the DAL call below.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdCaixa As Integer = 0 _
                                                                     , Optional ByVal CdPessoaUsuaria As Integer = 0 _
                                                                     , Optional ByVal CdSequencialCartaFrete As Integer = 0 _
                                                                     , Optional ByVal CdCliente As Integer = 0 _
                                                                     , Optional ByVal DtFaturamentoInicial As Date = Nothing _
                                                                     , Optional ByVal DtFaturamentoFinal As Date = Nothing _
                                                                     , Optional ByVal DtInclusaoInicial As Date = Nothing _
                                                                     , Optional ByVal DtInclusaoFinal As Date = Nothing _
                                                                     , Optional ByVal DtVencimentoInicial As Date = Nothing _
                                                                     , Optional ByVal DtVencimentoFinal As Date = Nothing _
                                                                     , Optional ByVal NoSituacaoCartaFrete As Integer = -1 _
                                                                     , Optional ByVal NmCliente As String = "" _
                                                                    ) As List(Of CartaFreteBO)
        Dim _objDAL As ICartaFreteDAL = FabricaDeDados.FabricarCartaFreteDAL()
        Dim _Dr As Common.DbDataReader = Nothing
        Dim _Lista As New List(Of CartaFreteBO)
        Try
            ' _acessoPermitido queries through Me.BDados, so the connection must already be open
            ' when this line runs.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' -1 is fixed here for CdTipoCartaFrete, the same value Consultar uses as its default,
            ' and no DsCartaFrete argument is passed.
            _Dr = _objDAL._consultar(Me.BDados, CdCaixa, CdPessoaUsuaria, CdSequencialCartaFrete, CdCliente, DtFaturamentoInicial, DtFaturamentoFinal,
                                     DtInclusaoInicial, DtInclusaoFinal, DtVencimentoInicial, DtVencimentoFinal, NoSituacaoCartaFrete, -1, NmCliente)
            While _Dr.Read()
                ' Results share the caller's BancoDeDados, the same one the query ran on.
                Dim A As New CartaFreteBO(Me.BDados)
                With A
                    If Not _Dr("Cd_Caixa") Is DBNull.Value Then .CdCaixa = CType(_Dr("Cd_Caixa"), Integer) Else .CdCaixa = 0

                    If Not _Dr("Cd_Cliente") Is DBNull.Value Then .CdCliente = CType(_Dr("Cd_Cliente"), Integer) Else .CdCliente = 0

                    If Not _Dr("Cd_ContaAReceber") Is DBNull.Value Then .CdContaAReceber = CType(_Dr("Cd_ContaAReceber"), Integer) Else .CdContaAReceber = 0

                    If Not _Dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CType(_Dr("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0

                    If Not _Dr("Cd_SequencialCartaFrete") Is DBNull.Value Then .CdSequencialCartaFrete = CType(_Dr("Cd_SequencialCartaFrete"), Integer) Else .CdSequencialCartaFrete = 0

                    If Not _Dr("Cd_TipoCartaFrete") Is DBNull.Value Then .CdTipoCartaFrete = CType(_Dr("Cd_TipoCartaFrete"), Integer) Else .CdTipoCartaFrete = 0

                    If Not _Dr("Ds_CartaFrete") Is DBNull.Value Then .DsCartaFrete = CType(_Dr("Ds_CartaFrete"), String) Else .DsCartaFrete = String.Empty

                    If Not _Dr("Ds_Observacao") Is DBNull.Value Then .DsObservacao = CType(_Dr("Ds_Observacao"), String) Else .DsObservacao = String.Empty

                    If Not _Dr("Dt_Faturamento") Is DBNull.Value Then .DtFaturamento = CType(_Dr("Dt_Faturamento"), DateTime) Else .DtFaturamento = Nothing

                    If Not _Dr("Dt_Inclusao") Is DBNull.Value Then .DtInclusao = CType(_Dr("Dt_Inclusao"), DateTime) Else .DtInclusao = Nothing

                    If Not _Dr("Dt_Vencimento") Is DBNull.Value Then .DtVencimento = CType(_Dr("Dt_Vencimento"), DateTime) Else .DtVencimento = Nothing

                    If Not _Dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CType(_Dr("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False

                    If Not _Dr("No_FormaDescontoQuebra") Is DBNull.Value Then .NoFormaDescontoQuebra = CType(_Dr("No_FormaDescontoQuebra"), Integer) Else .NoFormaDescontoQuebra = 0

                    If Not _Dr("No_SituacaoCartaFrete") Is DBNull.Value Then .NoSituacaoCartaFrete = CType(_Dr("No_SituacaoCartaFrete"), Integer) Else .NoSituacaoCartaFrete = 0

                    If Not _Dr("No_TipoPesoParaCalculo") Is DBNull.Value Then .NoTipoPesoParaCalculo = CType(_Dr("No_TipoPesoParaCalculo"), Integer) Else .NoTipoPesoParaCalculo = 0

                    If Not _Dr("Qt_PesoChegada") Is DBNull.Value Then .QtPesoChegada = CType(_Dr("Qt_PesoChegada"), Decimal) Else .QtPesoChegada = Nothing

                    If Not _Dr("Qt_PesoParaCalculo") Is DBNull.Value Then .QtPesoParaCalculo = CType(_Dr("Qt_PesoParaCalculo"), Decimal) Else .QtPesoParaCalculo = Nothing

                    If Not _Dr("Qt_PesoQuebra") Is DBNull.Value Then .QtPesoQuebra = CType(_Dr("Qt_PesoQuebra"), Decimal) Else .QtPesoQuebra = Nothing

                    If Not _Dr("Qt_PesoSaida") Is DBNull.Value Then .QtPesoSaida = CType(_Dr("Qt_PesoSaida"), Decimal) Else .QtPesoSaida = Nothing

                    If Not _Dr("Qt_PesoToleranciaQuebra") Is DBNull.Value Then .QtPesoToleranciaQuebra = CType(_Dr("Qt_PesoToleranciaQuebra"), Decimal) Else .QtPesoToleranciaQuebra = Nothing

                    If Not _Dr("Tx_ToleranciaQuebra") Is DBNull.Value Then .TxToleranciaQuebra = CType(_Dr("Tx_ToleranciaQuebra"), Decimal) Else .TxToleranciaQuebra = Nothing

                    If Not _Dr("Vl_Adiantamento") Is DBNull.Value Then .VlAdiantamento = CType(_Dr("Vl_Adiantamento"), Decimal) Else .VlAdiantamento = Nothing

                    If Not _Dr("Vl_CartaFrete") Is DBNull.Value Then .VlCartaFrete = CType(_Dr("Vl_CartaFrete"), Decimal) Else .VlCartaFrete = Nothing

                    If Not _Dr("Vl_Classificacao") Is DBNull.Value Then .VlClassificacao = CType(_Dr("Vl_Classificacao"), Decimal) Else .VlClassificacao = Nothing

                    If Not _Dr("Vl_CustoMercadoria") Is DBNull.Value Then .VlCustoMercadoria = CType(_Dr("Vl_CustoMercadoria"), Decimal) Else .VlCustoMercadoria = Nothing

                    If Not _Dr("Vl_DescontoQuebra") Is DBNull.Value Then .VlDescontoQuebra = CType(_Dr("Vl_DescontoQuebra"), Decimal) Else .VlDescontoQuebra = Nothing

                    If Not _Dr("Vl_Estadia") Is DBNull.Value Then .VlEstadia = CType(_Dr("Vl_Estadia"), Decimal) Else .VlEstadia = Nothing

                    If Not _Dr("Vl_FaltaMercadoria") Is DBNull.Value Then .VlFaltaMercadoria = CType(_Dr("Vl_FaltaMercadoria"), Decimal) Else .VlFaltaMercadoria = Nothing

                    If Not _Dr("Vl_FretePeso") Is DBNull.Value Then .VlFretePeso = CType(_Dr("Vl_FretePeso"), Decimal) Else .VlFretePeso = Nothing

                    If Not _Dr("Vl_ICMS") Is DBNull.Value Then .VlICMS = CType(_Dr("Vl_ICMS"), Decimal) Else .VlICMS = Nothing

                    If Not _Dr("Vl_IRRF") Is DBNull.Value Then .VlIRRF = CType(_Dr("Vl_IRRF"), Decimal) Else .VlIRRF = Nothing

                    If Not _Dr("Vl_Mercadoria") Is DBNull.Value Then .VlMercadoria = CType(_Dr("Vl_Mercadoria"), Decimal) Else .VlMercadoria = Nothing

                    If Not _Dr("Vl_Outros") Is DBNull.Value Then .VlOutros = CType(_Dr("Vl_Outros"), Decimal) Else .VlOutros = Nothing

                    If Not _Dr("Vl_RetencaoINSS") Is DBNull.Value Then .VlRetencaoINSS = CType(_Dr("Vl_RetencaoINSS"), Decimal) Else .VlRetencaoINSS = Nothing

                    If Not _Dr("Vl_Seguro") Is DBNull.Value Then .VlSeguro = CType(_Dr("Vl_Seguro"), Decimal) Else .VlSeguro = Nothing

                    If Not _Dr("Vl_SestSenat") Is DBNull.Value Then .VlSestSenat = CType(_Dr("Vl_SestSenat"), Decimal) Else .VlSestSenat = Nothing

                    If Not _Dr("Vl_ValePedagio") Is DBNull.Value Then .VlValePedagio = CType(_Dr("Vl_ValePedagio"), Decimal) Else .VlValePedagio = Nothing

                    If Not _Dr("Ds_SituacaoCartaFrete") Is DBNull.Value Then .DsSituacaoCartaFrete = CType(_Dr("Ds_SituacaoCartaFrete"), String) Else .DsSituacaoCartaFrete = String.Empty
                    If Not _Dr("Ds_TipoPesoParaCalculo") Is DBNull.Value Then .DsTipoPesoParaCalculo = CType(_Dr("Ds_TipoPesoParaCalculo"), String) Else .DsTipoPesoParaCalculo = String.Empty
                    If Not _Dr("Ds_FormaDescontoQuebra") Is DBNull.Value Then .DsFormaDescontoQuebra = CType(_Dr("Ds_FormaDescontoQuebra"), String) Else .DsFormaDescontoQuebra = String.Empty
                    If Not _Dr("Nm_Cliente") Is DBNull.Value Then .NmCliente = CType(_Dr("Nm_Cliente"), String) Else .NmCliente = String.Empty
                    If Not _Dr("Nm_TipoCartaFrete") Is DBNull.Value Then .NmTipoCartaFrete = CType(_Dr("Nm_TipoCartaFrete"), String) Else .NmTipoCartaFrete = String.Empty

                    If Not _Dr("Dt_Abertura") Is DBNull.Value Then .DtAbertura = CType(_Dr("Dt_Abertura"), String) Else .DtAbertura = String.Empty
                    If Not _Dr("No_Sequencial") Is DBNull.Value Then .NoSequencial = CType(_Dr("No_Sequencial"), String) Else .NoSequencial = String.Empty

                    If Not _Dr("Cd_CaixaOrigem") Is DBNull.Value Then .CdCaixaOrigem = CType(_Dr("Cd_CaixaOrigem"), Integer) Else .CdCaixaOrigem = 0
                    If Not _Dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CType(_Dr("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
                _Lista.Add(A)
            End While
        Catch ex As Exception
            ' The error goes back to the caller, whose connection is still open and is the
            ' caller's to close.
            Throw ex
        Finally
            ' Only the reader is closed; the connection stays open for the caller that opened it.
            If Not _Dr Is Nothing Then
                _Dr.Close()
            End If
        End Try
        ' An empty list when the reader had no rows.
        Return _Lista
    End Function


    ''' <summary>
    ''' Counterpart of Obter that runs on the caller's already open connection and leaves it open;
    ''' key validation, single-row mapping and the Nothing result for a missing row are the same as
    ''' in Obter.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdSequencialCartaFrete As Integer) As CartaFreteBO
        ' Same rule as Obter: only the pair (0, 0) is refused.
        If CdPessoaUsuaria = 0 And CdSequencialCartaFrete = 0 Then
            Throw New Exception("Erro na consulta da CartaFrete, não foi informado o código para pesquisa")
        End If
        Dim _objDAL As ICartaFreteDAL = FabricaDeDados.FabricarCartaFreteDAL()
        Dim _Dr As Common.DbDataReader
        Dim _CartaFrete As CartaFreteBO = Nothing
        Try
            ' Needs the connection the caller already opened, since the user is loaded through it.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _Dr = _objDAL._obter(Me.BDados, CdPessoaUsuaria, CdSequencialCartaFrete)
            If _Dr.Read() Then
                _CartaFrete = New CartaFreteBO(Me.BDados)
                With _CartaFrete
                    If Not _Dr("Cd_Caixa") Is DBNull.Value Then .CdCaixa = CType(_Dr("Cd_Caixa"), Integer) Else .CdCaixa = 0

                    If Not _Dr("Cd_Cliente") Is DBNull.Value Then .CdCliente = CType(_Dr("Cd_Cliente"), Integer) Else .CdCliente = 0

                    If Not _Dr("Cd_ContaAReceber") Is DBNull.Value Then .CdContaAReceber = CType(_Dr("Cd_ContaAReceber"), Integer) Else .CdContaAReceber = 0

                    If Not _Dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CType(_Dr("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0

                    If Not _Dr("Cd_SequencialCartaFrete") Is DBNull.Value Then .CdSequencialCartaFrete = CType(_Dr("Cd_SequencialCartaFrete"), Integer) Else .CdSequencialCartaFrete = 0

                    If Not _Dr("Cd_TipoCartaFrete") Is DBNull.Value Then .CdTipoCartaFrete = CType(_Dr("Cd_TipoCartaFrete"), Integer) Else .CdTipoCartaFrete = 0

                    If Not _Dr("Ds_CartaFrete") Is DBNull.Value Then .DsCartaFrete = CType(_Dr("Ds_CartaFrete"), String) Else .DsCartaFrete = String.Empty

                    If Not _Dr("Ds_Observacao") Is DBNull.Value Then .DsObservacao = CType(_Dr("Ds_Observacao"), String) Else .DsObservacao = String.Empty

                    If Not _Dr("Dt_Faturamento") Is DBNull.Value Then .DtFaturamento = CType(_Dr("Dt_Faturamento"), DateTime) Else .DtFaturamento = Nothing

                    If Not _Dr("Dt_Inclusao") Is DBNull.Value Then .DtInclusao = CType(_Dr("Dt_Inclusao"), DateTime) Else .DtInclusao = Nothing

                    If Not _Dr("Dt_Vencimento") Is DBNull.Value Then .DtVencimento = CType(_Dr("Dt_Vencimento"), DateTime) Else .DtVencimento = Nothing

                    If Not _Dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CType(_Dr("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False

                    If Not _Dr("No_FormaDescontoQuebra") Is DBNull.Value Then .NoFormaDescontoQuebra = CType(_Dr("No_FormaDescontoQuebra"), Integer) Else .NoFormaDescontoQuebra = 0

                    If Not _Dr("No_SituacaoCartaFrete") Is DBNull.Value Then .NoSituacaoCartaFrete = CType(_Dr("No_SituacaoCartaFrete"), Integer) Else .NoSituacaoCartaFrete = 0

                    If Not _Dr("No_TipoPesoParaCalculo") Is DBNull.Value Then .NoTipoPesoParaCalculo = CType(_Dr("No_TipoPesoParaCalculo"), Integer) Else .NoTipoPesoParaCalculo = 0

                    If Not _Dr("Qt_PesoChegada") Is DBNull.Value Then .QtPesoChegada = CType(_Dr("Qt_PesoChegada"), Decimal) Else .QtPesoChegada = Nothing

                    If Not _Dr("Qt_PesoParaCalculo") Is DBNull.Value Then .QtPesoParaCalculo = CType(_Dr("Qt_PesoParaCalculo"), Decimal) Else .QtPesoParaCalculo = Nothing

                    If Not _Dr("Qt_PesoQuebra") Is DBNull.Value Then .QtPesoQuebra = CType(_Dr("Qt_PesoQuebra"), Decimal) Else .QtPesoQuebra = Nothing

                    If Not _Dr("Qt_PesoSaida") Is DBNull.Value Then .QtPesoSaida = CType(_Dr("Qt_PesoSaida"), Decimal) Else .QtPesoSaida = Nothing

                    If Not _Dr("Qt_PesoToleranciaQuebra") Is DBNull.Value Then .QtPesoToleranciaQuebra = CType(_Dr("Qt_PesoToleranciaQuebra"), Decimal) Else .QtPesoToleranciaQuebra = Nothing

                    If Not _Dr("Tx_ToleranciaQuebra") Is DBNull.Value Then .TxToleranciaQuebra = CType(_Dr("Tx_ToleranciaQuebra"), Decimal) Else .TxToleranciaQuebra = Nothing

                    If Not _Dr("Vl_Adiantamento") Is DBNull.Value Then .VlAdiantamento = CType(_Dr("Vl_Adiantamento"), Decimal) Else .VlAdiantamento = Nothing

                    If Not _Dr("Vl_CartaFrete") Is DBNull.Value Then .VlCartaFrete = CType(_Dr("Vl_CartaFrete"), Decimal) Else .VlCartaFrete = Nothing

                    If Not _Dr("Vl_Classificacao") Is DBNull.Value Then .VlClassificacao = CType(_Dr("Vl_Classificacao"), Decimal) Else .VlClassificacao = Nothing

                    If Not _Dr("Vl_CustoMercadoria") Is DBNull.Value Then .VlCustoMercadoria = CType(_Dr("Vl_CustoMercadoria"), Decimal) Else .VlCustoMercadoria = Nothing

                    If Not _Dr("Vl_DescontoQuebra") Is DBNull.Value Then .VlDescontoQuebra = CType(_Dr("Vl_DescontoQuebra"), Decimal) Else .VlDescontoQuebra = Nothing

                    If Not _Dr("Vl_Estadia") Is DBNull.Value Then .VlEstadia = CType(_Dr("Vl_Estadia"), Decimal) Else .VlEstadia = Nothing

                    If Not _Dr("Vl_FaltaMercadoria") Is DBNull.Value Then .VlFaltaMercadoria = CType(_Dr("Vl_FaltaMercadoria"), Decimal) Else .VlFaltaMercadoria = Nothing

                    If Not _Dr("Vl_FretePeso") Is DBNull.Value Then .VlFretePeso = CType(_Dr("Vl_FretePeso"), Decimal) Else .VlFretePeso = Nothing

                    If Not _Dr("Vl_ICMS") Is DBNull.Value Then .VlICMS = CType(_Dr("Vl_ICMS"), Decimal) Else .VlICMS = Nothing

                    If Not _Dr("Vl_IRRF") Is DBNull.Value Then .VlIRRF = CType(_Dr("Vl_IRRF"), Decimal) Else .VlIRRF = Nothing

                    If Not _Dr("Vl_Mercadoria") Is DBNull.Value Then .VlMercadoria = CType(_Dr("Vl_Mercadoria"), Decimal) Else .VlMercadoria = Nothing

                    If Not _Dr("Vl_Outros") Is DBNull.Value Then .VlOutros = CType(_Dr("Vl_Outros"), Decimal) Else .VlOutros = Nothing

                    If Not _Dr("Vl_RetencaoINSS") Is DBNull.Value Then .VlRetencaoINSS = CType(_Dr("Vl_RetencaoINSS"), Decimal) Else .VlRetencaoINSS = Nothing

                    If Not _Dr("Vl_Seguro") Is DBNull.Value Then .VlSeguro = CType(_Dr("Vl_Seguro"), Decimal) Else .VlSeguro = Nothing

                    If Not _Dr("Vl_SestSenat") Is DBNull.Value Then .VlSestSenat = CType(_Dr("Vl_SestSenat"), Decimal) Else .VlSestSenat = Nothing

                    If Not _Dr("Vl_ValePedagio") Is DBNull.Value Then .VlValePedagio = CType(_Dr("Vl_ValePedagio"), Decimal) Else .VlValePedagio = Nothing

                    If Not _Dr("Ds_SituacaoCartaFrete") Is DBNull.Value Then .DsSituacaoCartaFrete = CType(_Dr("Ds_SituacaoCartaFrete"), String) Else .DsSituacaoCartaFrete = String.Empty
                    If Not _Dr("Ds_TipoPesoParaCalculo") Is DBNull.Value Then .DsTipoPesoParaCalculo = CType(_Dr("Ds_TipoPesoParaCalculo"), String) Else .DsTipoPesoParaCalculo = String.Empty
                    If Not _Dr("Ds_FormaDescontoQuebra") Is DBNull.Value Then .DsFormaDescontoQuebra = CType(_Dr("Ds_FormaDescontoQuebra"), String) Else .DsFormaDescontoQuebra = String.Empty
                    If Not _Dr("Nm_Cliente") Is DBNull.Value Then .NmCliente = CType(_Dr("Nm_Cliente"), String) Else .NmCliente = String.Empty
                    If Not _Dr("Nm_TipoCartaFrete") Is DBNull.Value Then .NmTipoCartaFrete = CType(_Dr("Nm_TipoCartaFrete"), String) Else .NmTipoCartaFrete = String.Empty

                    If Not _Dr("Dt_Abertura") Is DBNull.Value Then .DtAbertura = CType(_Dr("Dt_Abertura"), String) Else .DtAbertura = String.Empty
                    If Not _Dr("No_Sequencial") Is DBNull.Value Then .NoSequencial = CType(_Dr("No_Sequencial"), String) Else .NoSequencial = String.Empty

                    If Not _Dr("Cd_CaixaOrigem") Is DBNull.Value Then .CdCaixaOrigem = CType(_Dr("Cd_CaixaOrigem"), Integer) Else .CdCaixaOrigem = 0
                    If Not _Dr("Cd_CaixaOrigem") Is DBNull.Value Then .CdCaixaOrigem = CType(_Dr("Cd_CaixaOrigem"), Integer) Else .CdCaixaOrigem = 0

                    If Not _Dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CType(_Dr("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is released here; the connection belongs to the caller.
            If Not _Dr Is Nothing Then
                _Dr.Close()
            End If
        End Try
        Return _CartaFrete
    End Function

    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is True, all inside one new transaction. With three
    ''' items of which two are flagged, _salvar runs twice; if the second call throws,
    ''' scope.Complete is never reached and the first save is rolled back with it. An empty list or
    ''' one with no flagged items writes nothing.
    ''' </summary>
    Public Sub Salvar(ByRef CartaFreteBO As List(Of CartaFreteBO))
        Try
            ' Opened only for the permission check, which reads the user through the connection.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closed so that the next open happens inside the TransactionScope; a connection is
            ' enlisted in the ambient transaction when it is opened, so one opened before the
            ' scope would not take part in it.
            Me.BDados.FecharConexao()
            ' RequiresNew starts a transaction of its own even when the caller is already inside
            ' one, so this save commits or rolls back independently of any outer scope.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Reopened inside the scope so every _salvar below writes within this transaction.
                Me.BDados.AbrirConexao()
                For Each A As CartaFreteBO In CartaFreteBO
                    ' Items with FoiAtualizado False are skipped entirely and keep whatever
                    ' BancoDeDados they had.
                    If A.FoiAtualizado Then
                        ' Points the item at this instance's BancoDeDados before _salvar, so it
                        ' writes through the connection opened inside the scope.
                        A.DefinirBDados(Me.BDados)
                        A._salvar()
                    End If
                Next
                ' Marks the scope to commit when it is disposed at End Using; an exception before
                ' this line leaves it uncompleted and the disposal rolls everything back.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on every path, after the scope has already been disposed.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item form of the list Salvar, with no FoiAtualizado test: the item is always saved
    ''' inside its own RequiresNew transaction. Returns CdSequencialCartaFrete as read from the BO
    ''' after _salvar, so any value _salvar assigned to it is what the caller gets.
    ''' </summary>
    Public Function Salvar(ByRef CartaFreteBO As CartaFreteBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' The BO is bound to the connection opened inside the scope before it saves.
                CartaFreteBO.DefinirBDados(Me.BDados)
                CartaFreteBO._salvar()
                scope.Complete()
            End Using
            ' Read after End Using, so the transaction has already been committed when the key is
            ' returned.
            Return CartaFreteBO.CdSequencialCartaFrete
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty CartaFreteBO bound to this instance's BancoDeDados after an "Incluir"
    ''' permission check; nothing is written to the database.
    ''' </summary>
    Public Function Novo() As CartaFreteBO
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The Finally block still runs after this Return, so the new object holds a closed
            ' connection wrapper until a later method opens it again.
            Return New CartaFreteBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts on the connection opened here, without a TransactionScope, and returns whatever
    ''' Integer _incluir produces. Any error from _incluir reaches the caller after the connection
    ''' is closed.
    ''' </summary>
    Public Function Incluir(ByRef CartaFrete As CartaFreteBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' Binds the BO to this instance's connection, replacing whatever BancoDeDados it
            ' carried before.
            CartaFrete.DefinirBDados(Me.BDados)
            Return CartaFrete._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Same flow as Incluir but calls _alterar and returns nothing; it also runs without a
    ''' TransactionScope, so the update is not grouped with other writes.
    ''' </summary>
    Public Sub Alterar(ByRef CartaFrete As CartaFreteBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            CartaFrete.DefinirBDados(Me.BDados)
            CartaFrete._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, inside one RequiresNew
    ''' transaction; one failing _excluir rolls back the deletions already made for earlier items in
    ''' the list.
    ''' </summary>
    Public Sub Excluir(ByRef CartaFreteBO As List(Of CartaFreteBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            ' Same close-then-reopen order as Salvar, so the deletions run on a connection opened
            ' inside the scope.
            Me.BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each A As CartaFreteBO In CartaFreteBO
                    ' Each item is bound to the scoped connection before it deletes itself.
                    A.DefinirBDados(Me.BDados)
                    A._excluir()
                Next
                ' Reached only when every item was deleted without an exception.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item form of Excluir, also wrapped in its own RequiresNew transaction so the deletion
    ''' commits only when _excluir returns normally.
    ''' </summary>
    Public Sub Excluir(ByRef CartaFreteBO As CartaFreteBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                CartaFreteBO.DefinirBDados(Me.BDados)
                CartaFreteBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Decides access by the method name passed in: "Consultar", "Incluir", "Alterar", "Excluir"
    ''' and "Impremir" each give True, and any other name throws ErroGenericoException instead of
    ''' returning. Callers must pass one of these exact strings; "Salvar", for example, would throw.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim IcAcessoLiberado As Boolean = False
        ' Loads the UsuarioBO through Me.BDados, which is why each public caller opens the
        ' connection before calling this method.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, Me.BDados)
        Select Case dsMetodo
            Case "Consultar"
                IcAcessoLiberado = True
            Case "Incluir"
                IcAcessoLiberado = True
            Case "Alterar"
                IcAcessoLiberado = True
            Case "Excluir"
                IcAcessoLiberado = True
            Case "Impremir"
                IcAcessoLiberado = True
            ' An unknown name ends the whole operation with an exception whose message includes
            ' that name.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select
        Return IcAcessoLiberado
    End Function

    ''' <summary>
    ''' Sends the new NoSituacaoCartaFrete for the record identified by the two keys straight to the
    ''' DAL, opening and closing the connection around the call and using no TransactionScope; the
    ''' caller gets no result saying whether a row changed.
    ''' </summary>
    Public Sub AtualizarSituacaoCartaFrete(ByVal CdPessoaUsuaria As Integer, ByVal CdSequencialCartaFrete As Integer, ByVal NoSituacaoCartaFrete As Integer)
        Dim _objDAL As ICartaFreteDAL = FabricaDeDados.FabricarCartaFreteDAL()
        Try
            Me.BDados.AbrirConexao()
            _objDAL._atualizarSituacaoCartaFrete(Me.BDados, CdPessoaUsuaria, CdSequencialCartaFrete, NoSituacaoCartaFrete)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Passes CdPessoaUsuaria, CdContaReceber and the list string to _alterarCartaFreteParaFaturado
    ''' and returns that call's Boolean. DsListCdCartaFrete goes through as one string, so its
    ''' format is whatever the DAL expects.
    ''' </summary>
    Public Function AlterarCartaFreteParaFaturado(ByVal CdPessoaUsuaria As Integer _
                                            , ByVal CdContaReceber As Integer _
                                            , ByVal DsListCdCartaFrete As String
                                     ) As Boolean
        Dim _objDAL As ICartaFreteDAL = FabricaDeDados.FabricarCartaFreteDAL()
        Dim IcAlterado As Boolean
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' A single DAL call with no TransactionScope; grouping it with other writes is left to
            ' the caller.
            IcAlterado = _objDAL._alterarCartaFreteParaFaturado(Me.BDados, CdPessoaUsuaria, CdContaReceber, DsListCdCartaFrete)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
        ' Returned only when the DAL call completed; any exception is rethrown before this line.
        Return IcAlterado
    End Function

    ''' <summary>
    ''' Counterpart that takes only the user and CdContaReceber: the DAL gets no list, only these
    ''' two codes, and its Boolean is passed back unchanged.
    ''' </summary>
    Public Function AlterarCartaFreteParaNAOFaturado(ByVal CdPessoaUsuaria As Integer _
                                            , ByVal CdContaReceber As Integer
                                     ) As Boolean
        Dim _objDAL As ICartaFreteDAL = FabricaDeDados.FabricarCartaFreteDAL()
        Dim IcAlterado As Boolean
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            IcAlterado = _objDAL._alterarCartaFreteParaNAOFaturado(Me.BDados, CdPessoaUsuaria, CdContaReceber)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
        Return IcAlterado
    End Function

    ''' <summary>
    ''' Returns one partly filled CartaFreteBO per row of _consultarCartaFreteAFaturar; only the
    ''' columns read below are set, and the other properties keep what the CartaFreteBO constructor
    ''' gives them.
    ''' </summary>
    Public Function ConsultarCartaFreteAFaturar(ByRef CdPessoaUsuaria As Integer _
                                                          , ByRef CdCliente As Integer _
                                                          , ByVal DtInicial As Nullable(Of Date) _
                                                          , ByVal DtFinal As Nullable(Of Date) _
                                                          , ByVal NoCartaFrete As Integer _
                                                          ) As List(Of CartaFreteBO)
        Dim _objDAL As ICartaFreteDAL = FabricaDeDados.FabricarCartaFreteDAL()
        Dim _Dr As Common.DbDataReader = Nothing
        Dim _Lista As New List(Of CartaFreteBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' GetValueOrDefault turns a missing date into DateTime.MinValue before the DAL sees
            ' it, so the DAL never receives Nothing for either end of the range.
            _Dr = _objDAL._consultarCartaFreteAFaturar(Me.BDados, CdPessoaUsuaria, CdCliente, DtInicial.GetValueOrDefault(), DtFinal.GetValueOrDefault(), NoCartaFrete)
            While _Dr.Read()
                Dim A As New CartaFreteBO(Me.BDados)
                With A
                    If Not _Dr("Nm_TipoCartaFrete") Is DBNull.Value Then .NmTipoCartaFrete = CType(_Dr("Nm_TipoCartaFrete"), String) Else .NmTipoCartaFrete = String.Empty

                    If Not _Dr("Cd_Cliente") Is DBNull.Value Then .CdCliente = CType(_Dr("Cd_Cliente"), Integer) Else .CdCliente = 0

                    ' This query names the client column Nm_Pessoa; its value goes into NmCliente.
                    If Not _Dr("Nm_Pessoa") Is DBNull.Value Then .NmCliente = CType(_Dr("Nm_Pessoa"), String) Else .NmCliente = String.Empty

                    If Not _Dr("Cd_SequencialCartaFrete") Is DBNull.Value Then .CdSequencialCartaFrete = CType(_Dr("Cd_SequencialCartaFrete"), Integer) Else .CdSequencialCartaFrete = 0

                    If Not _Dr("Cd_TipoCartaFrete") Is DBNull.Value Then .CdTipoCartaFrete = CType(_Dr("Cd_TipoCartaFrete"), Integer) Else .CdTipoCartaFrete = 0

                    If Not _Dr("Ds_CartaFrete") Is DBNull.Value Then .DsCartaFrete = CType(_Dr("Ds_CartaFrete"), String) Else .DsCartaFrete = String.Empty

                    If Not _Dr("Dt_Inclusao") Is DBNull.Value Then .DtInclusao = CType(_Dr("Dt_Inclusao"), DateTime) Else .DtInclusao = Nothing

                    If Not _Dr("Dt_Inclusao") Is DBNull.Value Then .DtInclusao = CType(_Dr("Dt_Inclusao"), DateTime) Else .DtInclusao = Nothing

                    If Not _Dr("Dt_Vencimento") Is DBNull.Value Then .DtVencimento = CType(_Dr("Dt_Vencimento"), DateTime) Else .DtVencimento = Nothing

                    If Not _Dr("Cd_Caixa") Is DBNull.Value Then .CdCaixa = CType(_Dr("Cd_Caixa"), Integer) Else .CdCaixa = 0

                    ' Dt_Abertura falls back to Nothing here, not String.Empty as in Consultar and
                    ' Obter.
                    If Not _Dr("Dt_Abertura") Is DBNull.Value Then .DtAbertura = CType(_Dr("Dt_Abertura"), String) Else .DtAbertura = Nothing

                    If Not _Dr("Dt_Faturamento") Is DBNull.Value Then .DtFaturamento = CType(_Dr("Dt_Faturamento"), DateTime) Else .DtFaturamento = Nothing

                    If Not _Dr("Vl_FretePeso") Is DBNull.Value Then .VlFretePeso = CType(_Dr("Vl_FretePeso"), Decimal) Else .VlFretePeso = Nothing

                    ' Vl_Desconto from this query is stored in VlDescontoQuebra.
                    If Not _Dr("Vl_Desconto") Is DBNull.Value Then .VlDescontoQuebra = CType(_Dr("Vl_Desconto"), Decimal) Else .VlDescontoQuebra = Nothing

                    If Not _Dr("Vl_CartaFrete") Is DBNull.Value Then .VlCartaFrete = CType(_Dr("Vl_CartaFrete"), Decimal) Else .VlCartaFrete = Nothing

                    If Not _Dr("Ds_Observacao") Is DBNull.Value Then .DsObservacao = CType(_Dr("Ds_Observacao"), String) Else .DsObservacao = String.Empty
                End With
                _Lista.Add(A)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Same cleanup order as Consultar: the connection is closed, then the reader if one
            ' was returned.
            Me.BDados.FecharConexao()
            If Not _Dr Is Nothing Then
                _Dr.Close()
            End If
        End Try
        Return _Lista
    End Function


End Class
