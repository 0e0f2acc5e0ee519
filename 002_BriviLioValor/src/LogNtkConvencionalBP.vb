' Wraps the data-access object for LogNtkConvencional records with per-call connection handling
' and a permission check, turning reader rows into LogNtkConvencionalBO instances and handing
' writes to the business objects themselves. Each public method opens the shared BancoDeDados
' connection, asks _acessoPermitido whether the named operation is allowed, does its work and
' closes the connection in a Finally block. The Friend _consultar and _obter variants skip opening
' and closing, so a caller that already holds an open connection can use them. Reads go through an
' ILogNtkConvencionalDAL from FabricaDeDados, and each row is copied column by column with fixed
' fallbacks for NULL. Batch saves and deletes run inside a TransactionScope created after the
' permission check and complete it only after every item succeeds.
Imports BriviLio.Valor.Comum
Imports System.Transactions
''' <summary>
''' Every instance holds one BancoDeDados and one UsuarioVO for its whole life, and no method
''' replaces them, so the module or connection chosen at construction decides which database all
''' calls use.
''' </summary>
Public Class LogNtkConvencionalBP
    ''' <summary>
    ''' Shared by every method and passed into each LogNtkConvencionalBO this class creates or
    ''' writes, so objects returned from reads point at this same connection holder.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Read only through usuarioVO by _acessoPermitido, which hands it to Contexto._obterUsuario
    ''' together with BDados.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' Throws on every call, so callers must use one of the constructors that supply a module or an
    ''' existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe LogNtkConvencionalBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a fresh BancoDeDados for the given module; ByRef has no effect on the caller's values
    ''' here because neither argument is assigned.
    ''' </summary>
    Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Each of the ten listed modules maps to a BancoDeDados for that same module with an empty
        ' second argument. A module value not listed falls through with no Case Else and leaves
        ' _BDados as Nothing, so the first method that touches BDados fails with a
        ' NullReferenceException.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.FRENTE_DE_CAIXA
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.FRENTE_DE_CAIXA, "")
            Case Enumerador.ModuloSistema.Caixa
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Caixa, "")
            Case Enumerador.ModuloSistema.BASE_GERAL
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.BASE_GERAL, "")
            Case Enumerador.ModuloSistema.ADMINISTRATIVO
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ADMINISTRATIVO, "")
            Case Enumerador.ModuloSistema.MOBILECAIXA
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.MOBILECAIXA, "")
            Case Enumerador.ModuloSistema.Base_PAF
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Base_PAF, "")
            Case Enumerador.ModuloSistema.Base_DFE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Base_DFE, "")
            Case Enumerador.ModuloSistema.NOTITIASONLINE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NOTITIASONLINE, "")
            Case Enumerador.ModuloSistema.POS_VENDA
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.POS_VENDA, "")
            Case Enumerador.ModuloSistema.POS_VENDA_ADM
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.POS_VENDA_ADM, "")
        End Select

        ' The user is stored as given, even when no module matched; it is looked up only later, on
        ' each permission check.
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados owned by another object instead of creating one, which lets the Friend
    ''' _consultar and _obter run on a connection the caller already opened.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Exposes the same instance every method works on, so a caller can pass it to another object
    ''' built with the Friend constructor and share one connection.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    ''' <summary>
    ''' Returned as stored; _acessoPermitido reads the user through this property.
    ''' </summary>
    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Handlers receive a single String argument, DsAndamento.
    ''' </summary>
    Public Event AndamentoLogNtkConvencional(DsAndamento As String)

    ''' <summary>
    ''' Returns the rows the DAL yields for the two filters as a new list. Both filters default to
    ''' 0, and what 0 means as a filter is decided inside the DAL's _consultar, not here. The
    ''' connection is opened before the permission check because that check loads the user through
    ''' BDados, and it is closed in Finally whether the read succeeded or threw.
    ''' </summary>
    Public Function Consultar(Optional CdPessoaUsuaria As Integer = 0, Optional NoLogNtkConvencional As Integer = 0) As List(Of LogNtkConvencionalBO)
        ' The DAL is obtained from the factory on each call; nothing is kept between calls.
        Dim oLogNtkConvencionalDAL As ILogNtkConvencionalDAL = FabricaDeDados.FabricarLogNtkConvencionalDAL
        ' Starts as Nothing so the Finally block can tell whether the DAL call ever returned a
        ' reader; if opening the connection or the permission check throws, there is no reader to
        ' close.
        Dim oData As Common.DbDataReader = Nothing
        ' Created up front so a query with no matching rows returns an empty list rather than
        ' Nothing.
        Dim oRetorno As New List(Of LogNtkConvencionalBO)
        Try
            BDados.AbrirConexao()
            ' NameOf yields the literal "Consultar", which must match one of the names accepted by
            ' _acessoPermitido; an unknown name makes that method throw rather than return False.
            If Not _acessoPermitido(NameOf(Consultar)) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The reader stays tied to the open connection, so all rows are consumed in the loop
            ' below before the Finally closes anything.
            oData = oLogNtkConvencionalDAL._consultar(BDados, CdPessoaUsuaria, NoLogNtkConvencional)
            ' Each Read advances one row; a result with zero rows skips the loop and leaves the
            ' list empty.
            Do While (oData.Read())
                ' Each row gets its own business object carrying this same BDados, so it can be
                ' written back through this class; the write methods rebind it anyway before
                ' writing.
                Dim oLogNtkConvencional As New LogNtkConvencionalBO(BDados)
                With oLogNtkConvencional
                    ' Every column follows one pattern: when NULL it falls back either to
                    ' String.Empty or to Nothing, and Nothing assigned to a value-type property
                    ' becomes that type's default, for example 0 for an Integer. Column names must
                    ' match the reader exactly, since DbDataReader's indexer by name throws
                    ' IndexOutOfRangeException for an unknown name.
                    If Not IsDBNull(oData("C000_Comando")) Then .C000Comando = oData("C000_Comando") Else .C000Comando = String.Empty
                    If Not IsDBNull(oData("C001_Identificacao")) Then .C001Identificacao = oData("C001_Identificacao") Else .C001Identificacao = Nothing
                    If Not IsDBNull(oData("C002_DocumentoFiscal")) Then .C002DocumentoFiscal = oData("C002_DocumentoFiscal") Else .C002DocumentoFiscal = Nothing
                    If Not IsDBNull(oData("C003_ValorTotal")) Then .C003ValorTotal = oData("C003_ValorTotal") Else .C003ValorTotal = Nothing
                    If Not IsDBNull(oData("C004_TipoMoeda")) Then .C004TipoMoeda = oData("C004_TipoMoeda") Else .C004TipoMoeda = Nothing
                    If Not IsDBNull(oData("C007_IdentificacaoCliente")) Then .C007IdentificacaoCliente = oData("C007_IdentificacaoCliente") Else .C007IdentificacaoCliente = String.Empty
                    If Not IsDBNull(oData("C009_StatusTransacao")) Then .C009StatusTransacao = oData("C009_StatusTransacao") Else .C009StatusTransacao = String.Empty
                    If Not IsDBNull(oData("C010_RedeAdquirente")) Then .C010RedeAdquirente = oData("C010_RedeAdquirente") Else .C010RedeAdquirente = String.Empty
                    If Not IsDBNull(oData("C011_TipoTransacao")) Then .C011TipoTransacao = oData("C011_TipoTransacao") Else .C011TipoTransacao = Nothing
                    If Not IsDBNull(oData("C012_NSURedeAdquirente")) Then .C012NSURedeAdquirente = oData("C012_NSURedeAdquirente") Else .C012NSURedeAdquirente = String.Empty
                    If Not IsDBNull(oData("C013_CodigoAutorizacao")) Then .C013CodigoAutorizacao = oData("C013_CodigoAutorizacao") Else .C013CodigoAutorizacao = String.Empty
                    If Not IsDBNull(oData("C017_TipoParcelamento")) Then .C017TipoParcelamento = oData("C017_TipoParcelamento") Else .C017TipoParcelamento = Nothing
                    If Not IsDBNull(oData("C018_NoParcelas")) Then .C018NoParcelas = oData("C018_NoParcelas") Else .C018NoParcelas = Nothing
                    If Not IsDBNull(oData("C022_DataComprovante")) Then .C022DataComprovante = oData("C022_DataComprovante") Else .C022DataComprovante = String.Empty
                    If Not IsDBNull(oData("C023_HoraComprovante")) Then .C023HoraComprovante = oData("C023_HoraComprovante") Else .C023HoraComprovante = String.Empty
                    If Not IsDBNull(oData("C025_NSUOriginal")) Then .C025NSUOriginal = oData("C025_NSUOriginal") Else .C025NSUOriginal = String.Empty
                    If Not IsDBNull(oData("C026_DataTransacaoOriginal")) Then .C026DataTransacaoOriginal = oData("C026_DataTransacaoOriginal") Else .C026DataTransacaoOriginal = String.Empty
                    If Not IsDBNull(oData("C027_CodControlePayGo")) Then .C027CodControlePayGo = oData("C027_CodControlePayGo") Else .C027CodControlePayGo = String.Empty
                    If Not IsDBNull(oData("C030_MensagemOperador")) Then .C030MensagemOperador = oData("C030_MensagemOperador") Else .C030MensagemOperador = String.Empty
                    If Not IsDBNull(oData("C040_NomeCartaoAdm")) Then .C040NomeCartaoAdm = oData("C040_NomeCartaoAdm") Else .C040NomeCartaoAdm = String.Empty
                    If Not IsDBNull(oData("C706_CapacidadeAutomacao")) Then .C706CapacidadeAutomacao = oData("C706_CapacidadeAutomacao") Else .C706CapacidadeAutomacao = Nothing
                    If Not IsDBNull(oData("C707_ValorOriginal")) Then .C707ValorOriginal = oData("C707_ValorOriginal") Else .C707ValorOriginal = Nothing
                    If Not IsDBNull(oData("C708_ValorTroco")) Then .C708ValorTroco = oData("C708_ValorTroco") Else .C708ValorTroco = Nothing
                    If Not IsDBNull(oData("C709_ValorDesconto")) Then .C709ValorDesconto = oData("C709_ValorDesconto") Else .C709ValorDesconto = Nothing
                    If Not IsDBNull(oData("C716_NomeEmpresaAutomacao")) Then .C716NomeEmpresaAutomacao = oData("C716_NomeEmpresaAutomacao") Else .C716NomeEmpresaAutomacao = String.Empty
                    If Not IsDBNull(oData("C717_DataHoraCupomFiscal")) Then .C717DataHoraCupomFiscal = oData("C717_DataHoraCupomFiscal") Else .C717DataHoraCupomFiscal = String.Empty
                    If Not IsDBNull(oData("C718_NoTerminal")) Then .C718NoTerminal = oData("C718_NoTerminal") Else .C718NoTerminal = String.Empty
                    If Not IsDBNull(oData("C719_CodEstabelecimento")) Then .C719CodEstabelecimento = oData("C719_CodEstabelecimento") Else .C719CodEstabelecimento = String.Empty
                    If Not IsDBNull(oData("C729_StatusConfirmacaoTransacao")) Then .C729StatusConfirmacaoTransacao = oData("C729_StatusConfirmacaoTransacao") Else .C729StatusConfirmacaoTransacao = Nothing
                    If Not IsDBNull(oData("C730_Operacao")) Then .C730Operacao = oData("C730_Operacao") Else .C730Operacao = Nothing
                    If Not IsDBNull(oData("C731_TipoCartao")) Then .C731TipoCartao = oData("C731_TipoCartao") Else .C731TipoCartao = Nothing
                    If Not IsDBNull(oData("C732_TipoFinanciamento")) Then .C732TipoFinanciamento = oData("C732_TipoFinanciamento") Else .C732TipoFinanciamento = Nothing
                    If Not IsDBNull(oData("C733_VersaoInterface")) Then .C733VersaoInterface = oData("C733_VersaoInterface") Else .C733VersaoInterface = Nothing
                    If Not IsDBNull(oData("C735_NomeAplicacaoAutomacao")) Then .C735NomeAplicacaoAutomacao = oData("C735_NomeAplicacaoAutomacao") Else .C735NomeAplicacaoAutomacao = String.Empty
                    If Not IsDBNull(oData("C736_VersaoAplicacaoAutomacao")) Then .C736VersaoAplicacaoAutomacao = oData("C736_VersaoAplicacaoAutomacao") Else .C736VersaoAplicacaoAutomacao = String.Empty
                    If Not IsDBNull(oData("C737_TipoImpressaoViasComprovante")) Then .C737TipoImpressaoViasComprovante = oData("C737_TipoImpressaoViasComprovante") Else .C737TipoImpressaoViasComprovante = Nothing
                    If Not IsDBNull(oData("C738_RegistroCertificacao")) Then .C738RegistroCertificacao = oData("C738_RegistroCertificacao") Else .C738RegistroCertificacao = String.Empty
                    If Not IsDBNull(oData("C739_CodRedeAdquirente")) Then .C739CodRedeAdquirente = oData("C739_CodRedeAdquirente") Else .C739CodRedeAdquirente = Nothing
                    If Not IsDBNull(oData("C740_NumCartao")) Then .C740NumCartao = oData("C740_NumCartao") Else .C740NumCartao = String.Empty
                    If Not IsDBNull(oData("C741_NomeCliente")) Then .C741NomeCliente = oData("C741_NomeCliente") Else .C741NomeCliente = String.Empty
                    If Not IsDBNull(oData("C742_NomeCartao")) Then .C742NomeCartao = oData("C742_NomeCartao") Else .C742NomeCartao = String.Empty
                    If Not IsDBNull(oData("C743_ValorDevido")) Then .C743ValorDevido = oData("C743_ValorDevido") Else .C743ValorDevido = Nothing
                    If Not IsDBNull(oData("C744_ValorReajustado")) Then .C744ValorReajustado = oData("C744_ValorReajustado") Else .C744ValorReajustado = Nothing
                    If Not IsDBNull(oData("C999_RegistroFinalizador")) Then .C999RegistroFinalizador = oData("C999_RegistroFinalizador") Else .C999RegistroFinalizador = Nothing
                    If Not IsDBNull(oData("Cd_PessoaUsuaria")) Then .CdPessoaUsuaria = oData("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
                    ' A NULL flag is read as not synchronized, giving False.
                    If Not IsDBNull(oData("Ic_Sincronizado")) Then .IcSincronizado = oData("Ic_Sincronizado") Else .IcSincronizado = False
                    ' NULL becomes -1 rather than Nothing, so an absent value stays distinct from
                    ' the 0 that Nothing would give a numeric property; a row with both
                    ' No_BDFezAtualizacao and Ic_Sincronizado NULL comes back as -1 and False.
                    If Not IsDBNull(oData("No_BDFezAtualizacao")) Then .NoBDFezAtualizacao = oData("No_BDFezAtualizacao") Else .NoBDFezAtualizacao = -1
                    ' Together with Cd_PessoaUsuaria this holds the same two values Obter takes as
                    ' its search keys, so a listed object's numbers can be used to fetch it again.
                    If Not IsDBNull(oData("No_LogNtkConvencional")) Then .NoLogNtkConvencional = oData("No_LogNtkConvencional") Else .NoLogNtkConvencional = Nothing
                    If Not IsDBNull(oData("No_TransacaoTEF")) Then .NoTransacaoTEF = oData("No_TransacaoTEF") Else .NoTransacaoTEF = Nothing
                    If Not IsDBNull(oData("No_CheckSum")) Then .NoCheckSum = oData("No_CheckSum") Else .NoCheckSum = Nothing
                End With
                ' Added in reader order, so the list keeps whatever order the DAL query produced.
                oRetorno.Add(oLogNtkConvencional)
            Loop
        Catch ex As System.Exception
            Throw ex
        Finally
            ' Runs on success and on error: the connection is closed first and the reader after
            ' it, and the reader is closed only when the DAL call got as far as returning one.
            BDados.FecharConexao()
            If oData IsNot Nothing Then
                oData.Close()
            End If
        End Try
        ' Reached only when no exception escaped; the list may be empty.
        Return oRetorno
    End Function
    ''' <summary>
    ''' Fetches a single record by user code and record number, opening and closing the connection
    ''' itself, and returns Nothing when the DAL yields no row.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef NoLogNtkConvencional As Integer) As LogNtkConvencionalBO
        ' Both parameters are Integer, so comparing with Nothing compares with 0 and the call is
        ' rejected only when both are 0. For example (0, 5) or (12, 0) go on to the DAL, while (0,
        ' 0) throws before any connection is opened.
        If CdPessoaUsuaria = Nothing And NoLogNtkConvencional = Nothing Then
            Throw New System.Exception("Erro na consulta da LogNtkConvencional, não foi informado o código para pesquisa")
        End If
        Dim oLogNtkConvencionalDAL As ILogNtkConvencionalDAL = FabricaDeDados.FabricarLogNtkConvencionalDAL
        ' A local starts as Nothing, so if AbrirConexao or the permission check throws, the
        ' Finally block sees Nothing and skips Close.
        Dim oData As Common.DbDataReader
        Dim oRetorno As LogNtkConvencionalBO = Nothing
        Try
            BDados.AbrirConexao()
            ' Checked under the same "Consultar" name as the list query, so a single fetch needs
            ' the same permission as a listing.
            If Not _acessoPermitido(NameOf(Consultar)) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' How the two keys combine is decided by the DAL; this method only guarantees that at
            ' least one of them is non-zero.
            oData = oLogNtkConvencionalDAL._obter(BDados, CdPessoaUsuaria, NoLogNtkConvencional)
            ' Only the first row is read; any further rows the reader returns are ignored.
            If oData.Read Then
                ' Column mapping and NULL fallbacks are identical to Consultar, so a change to one
                ' column has to be repeated in all four read methods.
                Dim oLogNtkConvencional As New LogNtkConvencionalBO(BDados)
                With oLogNtkConvencional
                    If Not IsDBNull(oData("C000_Comando")) Then .C000Comando = oData("C000_Comando") Else .C000Comando = String.Empty
                    If Not IsDBNull(oData("C001_Identificacao")) Then .C001Identificacao = oData("C001_Identificacao") Else .C001Identificacao = Nothing
                    If Not IsDBNull(oData("C002_DocumentoFiscal")) Then .C002DocumentoFiscal = oData("C002_DocumentoFiscal") Else .C002DocumentoFiscal = Nothing
                    If Not IsDBNull(oData("C003_ValorTotal")) Then .C003ValorTotal = oData("C003_ValorTotal") Else .C003ValorTotal = Nothing
                    If Not IsDBNull(oData("C004_TipoMoeda")) Then .C004TipoMoeda = oData("C004_TipoMoeda") Else .C004TipoMoeda = Nothing
                    If Not IsDBNull(oData("C007_IdentificacaoCliente")) Then .C007IdentificacaoCliente = oData("C007_IdentificacaoCliente") Else .C007IdentificacaoCliente = String.Empty
                    If Not IsDBNull(oData("C009_StatusTransacao")) Then .C009StatusTransacao = oData("C009_StatusTransacao") Else .C009StatusTransacao = String.Empty
                    If Not IsDBNull(oData("C010_RedeAdquirente")) Then .C010RedeAdquirente = oData("C010_RedeAdquirente") Else .C010RedeAdquirente = String.Empty
                    If Not IsDBNull(oData("C011_TipoTransacao")) Then .C011TipoTransacao = oData("C011_TipoTransacao") Else .C011TipoTransacao = Nothing
                    If Not IsDBNull(oData("C012_NSURedeAdquirente")) Then .C012NSURedeAdquirente = oData("C012_NSURedeAdquirente") Else .C012NSURedeAdquirente = String.Empty
                    If Not IsDBNull(oData("C013_CodigoAutorizacao")) Then .C013CodigoAutorizacao = oData("C013_CodigoAutorizacao") Else .C013CodigoAutorizacao = String.Empty
                    If Not IsDBNull(oData("C017_TipoParcelamento")) Then .C017TipoParcelamento = oData("C017_TipoParcelamento") Else .C017TipoParcelamento = Nothing
                    If Not IsDBNull(oData("C018_NoParcelas")) Then .C018NoParcelas = oData("C018_NoParcelas") Else .C018NoParcelas = Nothing
                    If Not IsDBNull(oData("C022_DataComprovante")) Then .C022DataComprovante = oData("C022_DataComprovante") Else .C022DataComprovante = String.Empty
                    If Not IsDBNull(oData("C023_HoraComprovante")) Then .C023HoraComprovante = oData("C023_HoraComprovante") Else .C023HoraComprovante = String.Empty
                    If Not IsDBNull(oData("C025_NSUOriginal")) Then .C025NSUOriginal = oData("C025_NSUOriginal") Else .C025NSUOriginal = String.Empty
                    If Not IsDBNull(oData("C026_DataTransacaoOriginal")) Then .C026DataTransacaoOriginal = oData("C026_DataTransacaoOriginal") Else .C026DataTransacaoOriginal = String.Empty
                    If Not IsDBNull(oData("C027_CodControlePayGo")) Then .C027CodControlePayGo = oData("C027_CodControlePayGo") Else .C027CodControlePayGo = String.Empty
                    If Not IsDBNull(oData("C030_MensagemOperador")) Then .C030MensagemOperador = oData("C030_MensagemOperador") Else .C030MensagemOperador = String.Empty
                    If Not IsDBNull(oData("C040_NomeCartaoAdm")) Then .C040NomeCartaoAdm = oData("C040_NomeCartaoAdm") Else .C040NomeCartaoAdm = String.Empty
                    If Not IsDBNull(oData("C706_CapacidadeAutomacao")) Then .C706CapacidadeAutomacao = oData("C706_CapacidadeAutomacao") Else .C706CapacidadeAutomacao = Nothing
                    If Not IsDBNull(oData("C707_ValorOriginal")) Then .C707ValorOriginal = oData("C707_ValorOriginal") Else .C707ValorOriginal = Nothing
                    If Not IsDBNull(oData("C708_ValorTroco")) Then .C708ValorTroco = oData("C708_ValorTroco") Else .C708ValorTroco = Nothing
                    If Not IsDBNull(oData("C709_ValorDesconto")) Then .C709ValorDesconto = oData("C709_ValorDesconto") Else .C709ValorDesconto = Nothing
                    If Not IsDBNull(oData("C716_NomeEmpresaAutomacao")) Then .C716NomeEmpresaAutomacao = oData("C716_NomeEmpresaAutomacao") Else .C716NomeEmpresaAutomacao = String.Empty
                    If Not IsDBNull(oData("C717_DataHoraCupomFiscal")) Then .C717DataHoraCupomFiscal = oData("C717_DataHoraCupomFiscal") Else .C717DataHoraCupomFiscal = String.Empty
                    If Not IsDBNull(oData("C718_NoTerminal")) Then .C718NoTerminal = oData("C718_NoTerminal") Else .C718NoTerminal = String.Empty
                    If Not IsDBNull(oData("C719_CodEstabelecimento")) Then .C719CodEstabelecimento = oData("C719_CodEstabelecimento") Else .C719CodEstabelecimento = String.Empty
                    If Not IsDBNull(oData("C729_StatusConfirmacaoTransacao")) Then .C729StatusConfirmacaoTransacao = oData("C729_StatusConfirmacaoTransacao") Else .C729StatusConfirmacaoTransacao = Nothing
                    If Not IsDBNull(oData("C730_Operacao")) Then .C730Operacao = oData("C730_Operacao") Else .C730Operacao = Nothing
                    If Not IsDBNull(oData("C731_TipoCartao")) Then .C731TipoCartao = oData("C731_TipoCartao") Else .C731TipoCartao = Nothing
                    If Not IsDBNull(oData("C732_TipoFinanciamento")) Then .C732TipoFinanciamento = oData("C732_TipoFinanciamento") Else .C732TipoFinanciamento = Nothing
                    If Not IsDBNull(oData("C733_VersaoInterface")) Then .C733VersaoInterface = oData("C733_VersaoInterface") Else .C733VersaoInterface = Nothing
                    If Not IsDBNull(oData("C735_NomeAplicacaoAutomacao")) Then .C735NomeAplicacaoAutomacao = oData("C735_NomeAplicacaoAutomacao") Else .C735NomeAplicacaoAutomacao = String.Empty
                    If Not IsDBNull(oData("C736_VersaoAplicacaoAutomacao")) Then .C736VersaoAplicacaoAutomacao = oData("C736_VersaoAplicacaoAutomacao") Else .C736VersaoAplicacaoAutomacao = String.Empty
                    If Not IsDBNull(oData("C737_TipoImpressaoViasComprovante")) Then .C737TipoImpressaoViasComprovante = oData("C737_TipoImpressaoViasComprovante") Else .C737TipoImpressaoViasComprovante = Nothing
                    If Not IsDBNull(oData("C738_RegistroCertificacao")) Then .C738RegistroCertificacao = oData("C738_RegistroCertificacao") Else .C738RegistroCertificacao = String.Empty
                    If Not IsDBNull(oData("C739_CodRedeAdquirente")) Then .C739CodRedeAdquirente = oData("C739_CodRedeAdquirente") Else .C739CodRedeAdquirente = Nothing
                    If Not IsDBNull(oData("C740_NumCartao")) Then .C740NumCartao = oData("C740_NumCartao") Else .C740NumCartao = String.Empty
                    If Not IsDBNull(oData("C741_NomeCliente")) Then .C741NomeCliente = oData("C741_NomeCliente") Else .C741NomeCliente = String.Empty
                    If Not IsDBNull(oData("C742_NomeCartao")) Then .C742NomeCartao = oData("C742_NomeCartao") Else .C742NomeCartao = String.Empty
                    If Not IsDBNull(oData("C743_ValorDevido")) Then .C743ValorDevido = oData("C743_ValorDevido") Else .C743ValorDevido = Nothing
                    If Not IsDBNull(oData("C744_ValorReajustado")) Then .C744ValorReajustado = oData("C744_ValorReajustado") Else .C744ValorReajustado = Nothing
                    If Not IsDBNull(oData("C999_RegistroFinalizador")) Then .C999RegistroFinalizador = oData("C999_RegistroFinalizador") Else .C999RegistroFinalizador = Nothing
                    If Not IsDBNull(oData("Cd_PessoaUsuaria")) Then .CdPessoaUsuaria = oData("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
                    If Not IsDBNull(oData("Ic_Sincronizado")) Then .IcSincronizado = oData("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not IsDBNull(oData("No_BDFezAtualizacao")) Then .NoBDFezAtualizacao = oData("No_BDFezAtualizacao") Else .NoBDFezAtualizacao = -1
                    If Not IsDBNull(oData("No_LogNtkConvencional")) Then .NoLogNtkConvencional = oData("No_LogNtkConvencional") Else .NoLogNtkConvencional = Nothing
                    If Not IsDBNull(oData("No_TransacaoTEF")) Then .NoTransacaoTEF = oData("No_TransacaoTEF") Else .NoTransacaoTEF = Nothing
                    If Not IsDBNull(oData("No_CheckSum")) Then .NoCheckSum = oData("No_CheckSum") Else .NoCheckSum = Nothing
                End With
                ' Assigned only after every column is copied, so a failure partway through the
                ' mapping never hands back a half-filled object.
                oRetorno = oLogNtkConvencional
            End If
        Catch ex As System.Exception
            Throw ex
        Finally
            ' Same order as in Consultar: connection closed, then the reader if one was obtained.
            BDados.FecharConexao()
            If oData IsNot Nothing Then
                oData.Close()
            End If
        End Try
        ' Nothing here means no row matched; callers must check for it before use.
        Return oRetorno
    End Function
    ''' <summary>
    ''' Same result as Consultar but without opening or closing the connection, so it must be called
    ''' while BDados is already open, for instance by an object sharing this BancoDeDados through
    ''' the Friend constructor.
    ''' </summary>
    Friend Function _consultar(Optional CdPessoaUsuaria As Integer = 0, Optional NoLogNtkConvencional As Integer = 0) As List(Of LogNtkConvencionalBO)
        Dim oLogNtkConvencionalDAL As ILogNtkConvencionalDAL = FabricaDeDados.FabricarLogNtkConvencionalDAL
        Dim oData As Common.DbDataReader = Nothing
        Dim oRetorno As New List(Of LogNtkConvencionalBO)
        Try
            ' The permission check also relies on the already open connection, because
            ' _acessoPermitido loads the user through BDados.
            If Not _acessoPermitido(NameOf(Consultar)) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Filters are passed through unchanged, including the default 0 for either of them.
            oData = oLogNtkConvencionalDAL._consultar(BDados, CdPessoaUsuaria, NoLogNtkConvencional)
            Do While (oData.Read())
                Dim oLogNtkConvencional As New LogNtkConvencionalBO(BDados)
                With oLogNtkConvencional
                    If Not IsDBNull(oData("C000_Comando")) Then .C000Comando = oData("C000_Comando") Else .C000Comando = String.Empty
                    If Not IsDBNull(oData("C001_Identificacao")) Then .C001Identificacao = oData("C001_Identificacao") Else .C001Identificacao = Nothing
                    If Not IsDBNull(oData("C002_DocumentoFiscal")) Then .C002DocumentoFiscal = oData("C002_DocumentoFiscal") Else .C002DocumentoFiscal = Nothing
                    If Not IsDBNull(oData("C003_ValorTotal")) Then .C003ValorTotal = oData("C003_ValorTotal") Else .C003ValorTotal = Nothing
                    If Not IsDBNull(oData("C004_TipoMoeda")) Then .C004TipoMoeda = oData("C004_TipoMoeda") Else .C004TipoMoeda = Nothing
                    If Not IsDBNull(oData("C007_IdentificacaoCliente")) Then .C007IdentificacaoCliente = oData("C007_IdentificacaoCliente") Else .C007IdentificacaoCliente = String.Empty
                    If Not IsDBNull(oData("C009_StatusTransacao")) Then .C009StatusTransacao = oData("C009_StatusTransacao") Else .C009StatusTransacao = String.Empty
                    If Not IsDBNull(oData("C010_RedeAdquirente")) Then .C010RedeAdquirente = oData("C010_RedeAdquirente") Else .C010RedeAdquirente = String.Empty
                    If Not IsDBNull(oData("C011_TipoTransacao")) Then .C011TipoTransacao = oData("C011_TipoTransacao") Else .C011TipoTransacao = Nothing
                    If Not IsDBNull(oData("C012_NSURedeAdquirente")) Then .C012NSURedeAdquirente = oData("C012_NSURedeAdquirente") Else .C012NSURedeAdquirente = String.Empty
                    If Not IsDBNull(oData("C013_CodigoAutorizacao")) Then .C013CodigoAutorizacao = oData("C013_CodigoAutorizacao") Else .C013CodigoAutorizacao = String.Empty
                    If Not IsDBNull(oData("C017_TipoParcelamento")) Then .C017TipoParcelamento = oData("C017_TipoParcelamento") Else .C017TipoParcelamento = Nothing
                    If Not IsDBNull(oData("C018_NoParcelas")) Then .C018NoParcelas = oData("C018_NoParcelas") Else .C018NoParcelas = Nothing
                    If Not IsDBNull(oData("C022_DataComprovante")) Then .C022DataComprovante = oData("C022_DataComprovante") Else .C022DataComprovante = String.Empty
                    If Not IsDBNull(oData("C023_HoraComprovante")) Then .C023HoraComprovante = oData("C023_HoraComprovante") Else .C023HoraComprovante = String.Empty
                    If Not IsDBNull(oData("C025_NSUOriginal")) Then .C025NSUOriginal = oData("C025_NSUOriginal") Else .C025NSUOriginal = String.Empty
                    If Not IsDBNull(oData("C026_DataTransacaoOriginal")) Then .C026DataTransacaoOriginal = oData("C026_DataTransacaoOriginal") Else .C026DataTransacaoOriginal = String.Empty
                    If Not IsDBNull(oData("C027_CodControlePayGo")) Then .C027CodControlePayGo = oData("C027_CodControlePayGo") Else .C027CodControlePayGo = String.Empty
                    If Not IsDBNull(oData("C030_MensagemOperador")) Then .C030MensagemOperador = oData("C030_MensagemOperador") Else .C030MensagemOperador = String.Empty
                    If Not IsDBNull(oData("C040_NomeCartaoAdm")) Then .C040NomeCartaoAdm = oData("C040_NomeCartaoAdm") Else .C040NomeCartaoAdm = String.Empty
                    If Not IsDBNull(oData("C706_CapacidadeAutomacao")) Then .C706CapacidadeAutomacao = oData("C706_CapacidadeAutomacao") Else .C706CapacidadeAutomacao = Nothing
                    If Not IsDBNull(oData("C707_ValorOriginal")) Then .C707ValorOriginal = oData("C707_ValorOriginal") Else .C707ValorOriginal = Nothing
                    If Not IsDBNull(oData("C708_ValorTroco")) Then .C708ValorTroco = oData("C708_ValorTroco") Else .C708ValorTroco = Nothing
                    If Not IsDBNull(oData("C709_ValorDesconto")) Then .C709ValorDesconto = oData("C709_ValorDesconto") Else .C709ValorDesconto = Nothing
                    If Not IsDBNull(oData("C716_NomeEmpresaAutomacao")) Then .C716NomeEmpresaAutomacao = oData("C716_NomeEmpresaAutomacao") Else .C716NomeEmpresaAutomacao = String.Empty
                    If Not IsDBNull(oData("C717_DataHoraCupomFiscal")) Then .C717DataHoraCupomFiscal = oData("C717_DataHoraCupomFiscal") Else .C717DataHoraCupomFiscal = String.Empty
                    If Not IsDBNull(oData("C718_NoTerminal")) Then .C718NoTerminal = oData("C718_NoTerminal") Else .C718NoTerminal = String.Empty
                    If Not IsDBNull(oData("C719_CodEstabelecimento")) Then .C719CodEstabelecimento = oData("C719_CodEstabelecimento") Else .C719CodEstabelecimento = String.Empty
                    If Not IsDBNull(oData("C729_StatusConfirmacaoTransacao")) Then .C729StatusConfirmacaoTransacao = oData("C729_StatusConfirmacaoTransacao") Else .C729StatusConfirmacaoTransacao = Nothing
                    If Not IsDBNull(oData("C730_Operacao")) Then .C730Operacao = oData("C730_Operacao") Else .C730Operacao = Nothing
                    If Not IsDBNull(oData("C731_TipoCartao")) Then .C731TipoCartao = oData("C731_TipoCartao") Else .C731TipoCartao = Nothing
                    If Not IsDBNull(oData("C732_TipoFinanciamento")) Then .C732TipoFinanciamento = oData("C732_TipoFinanciamento") Else .C732TipoFinanciamento = Nothing
                    If Not IsDBNull(oData("C733_VersaoInterface")) Then .C733VersaoInterface = oData("C733_VersaoInterface") Else .C733VersaoInterface = Nothing
                    If Not IsDBNull(oData("C735_NomeAplicacaoAutomacao")) Then .C735NomeAplicacaoAutomacao = oData("C735_NomeAplicacaoAutomacao") Else .C735NomeAplicacaoAutomacao = String.Empty
                    If Not IsDBNull(oData("C736_VersaoAplicacaoAutomacao")) Then .C736VersaoAplicacaoAutomacao = oData("C736_VersaoAplicacaoAutomacao") Else .C736VersaoAplicacaoAutomacao = String.Empty
                    If Not IsDBNull(oData("C737_TipoImpressaoViasComprovante")) Then .C737TipoImpressaoViasComprovante = oData("C737_TipoImpressaoViasComprovante") Else .C737TipoImpressaoViasComprovante = Nothing
                    If Not IsDBNull(oData("C738_RegistroCertificacao")) Then .C738RegistroCertificacao = oData("C738_RegistroCertificacao") Else .C738RegistroCertificacao = String.Empty
                    If Not IsDBNull(oData("C739_CodRedeAdquirente")) Then .C739CodRedeAdquirente = oData("C739_CodRedeAdquirente") Else .C739CodRedeAdquirente = Nothing
                    If Not IsDBNull(oData("C740_NumCartao")) Then .C740NumCartao = oData("C740_NumCartao") Else .C740NumCartao = String.Empty
                    If Not IsDBNull(oData("C741_NomeCliente")) Then .C741NomeCliente = oData("C741_NomeCliente") Else .C741NomeCliente = String.Empty
                    If Not IsDBNull(oData("C742_NomeCartao")) Then .C742NomeCartao = oData("C742_NomeCartao") Else .C742NomeCartao = String.Empty
                    If Not IsDBNull(oData("C743_ValorDevido")) Then .C743ValorDevido = oData("C743_ValorDevido") Else .C743ValorDevido = Nothing
                    If Not IsDBNull(oData("C744_ValorReajustado")) Then .C744ValorReajustado = oData("C744_ValorReajustado") Else .C744ValorReajustado = Nothing
                    If Not IsDBNull(oData("C999_RegistroFinalizador")) Then .C999RegistroFinalizador = oData("C999_RegistroFinalizador") Else .C999RegistroFinalizador = Nothing
                    If Not IsDBNull(oData("Cd_PessoaUsuaria")) Then .CdPessoaUsuaria = oData("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
                    If Not IsDBNull(oData("Ic_Sincronizado")) Then .IcSincronizado = oData("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not IsDBNull(oData("No_BDFezAtualizacao")) Then .NoBDFezAtualizacao = oData("No_BDFezAtualizacao") Else .NoBDFezAtualizacao = -1
                    If Not IsDBNull(oData("No_LogNtkConvencional")) Then .NoLogNtkConvencional = oData("No_LogNtkConvencional") Else .NoLogNtkConvencional = Nothing
                    If Not IsDBNull(oData("No_TransacaoTEF")) Then .NoTransacaoTEF = oData("No_TransacaoTEF") Else .NoTransacaoTEF = Nothing
                    If Not IsDBNull(oData("No_CheckSum")) Then .NoCheckSum = oData("No_CheckSum") Else .NoCheckSum = Nothing
                End With
                oRetorno.Add(oLogNtkConvencional)
            Loop
        Catch ex As System.Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection stays open for whoever opened it.
            If oData IsNot Nothing Then
                oData.Close()
            End If
        End Try
        ' The caller still owns the open connection after this returns.
        Return oRetorno
    End Function
    ''' <summary>
    ''' Single-record fetch on an already open connection; the input guard and first-row-only rule
    ''' match Obter.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef NoLogNtkConvencional As Integer) As LogNtkConvencionalBO
        ' Rejects (0, 0) before touching the database, exactly as Obter does.
        If CdPessoaUsuaria = Nothing And NoLogNtkConvencional = Nothing Then
            Throw New System.Exception("Erro na consulta da LogNtkConvencional, não foi informado o código para pesquisa")
        End If
        Dim oLogNtkConvencionalDAL As ILogNtkConvencionalDAL = FabricaDeDados.FabricarLogNtkConvencionalDAL
        Dim oData As Common.DbDataReader
        Dim oRetorno As LogNtkConvencionalBO = Nothing
        Try
            ' No AbrirConexao comes before this check, so BDados must already be open when this
            ' method is entered.
            If Not _acessoPermitido(NameOf(Consultar)) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            oData = oLogNtkConvencionalDAL._obter(BDados, CdPessoaUsuaria, NoLogNtkConvencional)
            ' Only the first row is used; extra rows are ignored.
            If oData.Read Then
                Dim oLogNtkConvencional As New LogNtkConvencionalBO(BDados)
                With oLogNtkConvencional
                    If Not IsDBNull(oData("C000_Comando")) Then .C000Comando = oData("C000_Comando") Else .C000Comando = String.Empty
                    If Not IsDBNull(oData("C001_Identificacao")) Then .C001Identificacao = oData("C001_Identificacao") Else .C001Identificacao = Nothing
                    If Not IsDBNull(oData("C002_DocumentoFiscal")) Then .C002DocumentoFiscal = oData("C002_DocumentoFiscal") Else .C002DocumentoFiscal = Nothing
                    If Not IsDBNull(oData("C003_ValorTotal")) Then .C003ValorTotal = oData("C003_ValorTotal") Else .C003ValorTotal = Nothing
                    If Not IsDBNull(oData("C004_TipoMoeda")) Then .C004TipoMoeda = oData("C004_TipoMoeda") Else .C004TipoMoeda = Nothing
                    If Not IsDBNull(oData("C007_IdentificacaoCliente")) Then .C007IdentificacaoCliente = oData("C007_IdentificacaoCliente") Else .C007IdentificacaoCliente = String.Empty
                    If Not IsDBNull(oData("C009_StatusTransacao")) Then .C009StatusTransacao = oData("C009_StatusTransacao") Else .C009StatusTransacao = String.Empty
                    If Not IsDBNull(oData("C010_RedeAdquirente")) Then .C010RedeAdquirente = oData("C010_RedeAdquirente") Else .C010RedeAdquirente = String.Empty
                    If Not IsDBNull(oData("C011_TipoTransacao")) Then .C011TipoTransacao = oData("C011_TipoTransacao") Else .C011TipoTransacao = Nothing
                    If Not IsDBNull(oData("C012_NSURedeAdquirente")) Then .C012NSURedeAdquirente = oData("C012_NSURedeAdquirente") Else .C012NSURedeAdquirente = String.Empty
                    If Not IsDBNull(oData("C013_CodigoAutorizacao")) Then .C013CodigoAutorizacao = oData("C013_CodigoAutorizacao") Else .C013CodigoAutorizacao = String.Empty
                    If Not IsDBNull(oData("C017_TipoParcelamento")) Then .C017TipoParcelamento = oData("C017_TipoParcelamento") Else .C017TipoParcelamento = Nothing
                    If Not IsDBNull(oData("C018_NoParcelas")) Then .C018NoParcelas = oData("C018_NoParcelas") Else .C018NoParcelas = Nothing
                    If Not IsDBNull(oData("C022_DataComprovante")) Then .C022DataComprovante = oData("C022_DataComprovante") Else .C022DataComprovante = String.Empty
                    If Not IsDBNull(oData("C023_HoraComprovante")) Then .C023HoraComprovante = oData("C023_HoraComprovante") Else .C023HoraComprovante = String.Empty
                    If Not IsDBNull(oData("C025_NSUOriginal")) Then .C025NSUOriginal = oData("C025_NSUOriginal") Else .C025NSUOriginal = String.Empty
                    If Not IsDBNull(oData("C026_DataTransacaoOriginal")) Then .C026DataTransacaoOriginal = oData("C026_DataTransacaoOriginal") Else .C026DataTransacaoOriginal = String.Empty
                    If Not IsDBNull(oData("C027_CodControlePayGo")) Then .C027CodControlePayGo = oData("C027_CodControlePayGo") Else .C027CodControlePayGo = String.Empty
                    If Not IsDBNull(oData("C030_MensagemOperador")) Then .C030MensagemOperador = oData("C030_MensagemOperador") Else .C030MensagemOperador = String.Empty
                    If Not IsDBNull(oData("C040_NomeCartaoAdm")) Then .C040NomeCartaoAdm = oData("C040_NomeCartaoAdm") Else .C040NomeCartaoAdm = String.Empty
                    If Not IsDBNull(oData("C706_CapacidadeAutomacao")) Then .C706CapacidadeAutomacao = oData("C706_CapacidadeAutomacao") Else .C706CapacidadeAutomacao = Nothing
                    If Not IsDBNull(oData("C707_ValorOriginal")) Then .C707ValorOriginal = oData("C707_ValorOriginal") Else .C707ValorOriginal = Nothing
                    If Not IsDBNull(oData("C708_ValorTroco")) Then .C708ValorTroco = oData("C708_ValorTroco") Else .C708ValorTroco = Nothing
                    If Not IsDBNull(oData("C709_ValorDesconto")) Then .C709ValorDesconto = oData("C709_ValorDesconto") Else .C709ValorDesconto = Nothing
                    If Not IsDBNull(oData("C716_NomeEmpresaAutomacao")) Then .C716NomeEmpresaAutomacao = oData("C716_NomeEmpresaAutomacao") Else .C716NomeEmpresaAutomacao = String.Empty
                    If Not IsDBNull(oData("C717_DataHoraCupomFiscal")) Then .C717DataHoraCupomFiscal = oData("C717_DataHoraCupomFiscal") Else .C717DataHoraCupomFiscal = String.Empty
                    If Not IsDBNull(oData("C718_NoTerminal")) Then .C718NoTerminal = oData("C718_NoTerminal") Else .C718NoTerminal = String.Empty
                    If Not IsDBNull(oData("C719_CodEstabelecimento")) Then .C719CodEstabelecimento = oData("C719_CodEstabelecimento") Else .C719CodEstabelecimento = String.Empty
                    If Not IsDBNull(oData("C729_StatusConfirmacaoTransacao")) Then .C729StatusConfirmacaoTransacao = oData("C729_StatusConfirmacaoTransacao") Else .C729StatusConfirmacaoTransacao = Nothing
                    If Not IsDBNull(oData("C730_Operacao")) Then .C730Operacao = oData("C730_Operacao") Else .C730Operacao = Nothing
                    If Not IsDBNull(oData("C731_TipoCartao")) Then .C731TipoCartao = oData("C731_TipoCartao") Else .C731TipoCartao = Nothing
                    If Not IsDBNull(oData("C732_TipoFinanciamento")) Then .C732TipoFinanciamento = oData("C732_TipoFinanciamento") Else .C732TipoFinanciamento = Nothing
                    If Not IsDBNull(oData("C733_VersaoInterface")) Then .C733VersaoInterface = oData("C733_VersaoInterface") Else .C733VersaoInterface = Nothing
                    If Not IsDBNull(oData("C735_NomeAplicacaoAutomacao")) Then .C735NomeAplicacaoAutomacao = oData("C735_NomeAplicacaoAutomacao") Else .C735NomeAplicacaoAutomacao = String.Empty
                    If Not IsDBNull(oData("C736_VersaoAplicacaoAutomacao")) Then .C736VersaoAplicacaoAutomacao = oData("C736_VersaoAplicacaoAutomacao") Else .C736VersaoAplicacaoAutomacao = String.Empty
                    If Not IsDBNull(oData("C737_TipoImpressaoViasComprovante")) Then .C737TipoImpressaoViasComprovante = oData("C737_TipoImpressaoViasComprovante") Else .C737TipoImpressaoViasComprovante = Nothing
                    If Not IsDBNull(oData("C738_RegistroCertificacao")) Then .C738RegistroCertificacao = oData("C738_RegistroCertificacao") Else .C738RegistroCertificacao = String.Empty
                    If Not IsDBNull(oData("C739_CodRedeAdquirente")) Then .C739CodRedeAdquirente = oData("C739_CodRedeAdquirente") Else .C739CodRedeAdquirente = Nothing
                    If Not IsDBNull(oData("C740_NumCartao")) Then .C740NumCartao = oData("C740_NumCartao") Else .C740NumCartao = String.Empty
                    If Not IsDBNull(oData("C741_NomeCliente")) Then .C741NomeCliente = oData("C741_NomeCliente") Else .C741NomeCliente = String.Empty
                    If Not IsDBNull(oData("C742_NomeCartao")) Then .C742NomeCartao = oData("C742_NomeCartao") Else .C742NomeCartao = String.Empty
                    If Not IsDBNull(oData("C743_ValorDevido")) Then .C743ValorDevido = oData("C743_ValorDevido") Else .C743ValorDevido = Nothing
                    If Not IsDBNull(oData("C744_ValorReajustado")) Then .C744ValorReajustado = oData("C744_ValorReajustado") Else .C744ValorReajustado = Nothing
                    If Not IsDBNull(oData("C999_RegistroFinalizador")) Then .C999RegistroFinalizador = oData("C999_RegistroFinalizador") Else .C999RegistroFinalizador = Nothing
                    If Not IsDBNull(oData("Cd_PessoaUsuaria")) Then .CdPessoaUsuaria = oData("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
                    If Not IsDBNull(oData("Ic_Sincronizado")) Then .IcSincronizado = oData("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not IsDBNull(oData("No_BDFezAtualizacao")) Then .NoBDFezAtualizacao = oData("No_BDFezAtualizacao") Else .NoBDFezAtualizacao = -1
                    If Not IsDBNull(oData("No_LogNtkConvencional")) Then .NoLogNtkConvencional = oData("No_LogNtkConvencional") Else .NoLogNtkConvencional = Nothing
                    If Not IsDBNull(oData("No_TransacaoTEF")) Then .NoTransacaoTEF = oData("No_TransacaoTEF") Else .NoTransacaoTEF = Nothing
                    If Not IsDBNull(oData("No_CheckSum")) Then .NoCheckSum = oData("No_CheckSum") Else .NoCheckSum = Nothing
                End With
                oRetorno = oLogNtkConvencional
            End If
        Catch ex As System.Exception
            Throw ex
        Finally
            ' Leaves the connection open; only the reader is released.
            If oData IsNot Nothing Then
                oData.Close()
            End If
        End Try
        ' Nothing when no row matched; the connection is still open for the caller.
        Return oRetorno
    End Function
    ''' <summary>
    ''' Saves only the items flagged as changed, all inside one new transaction scope, after
    ''' checking the "Alterar" permission.
    ''' </summary>
    Public Sub Salvar(ByRef LogNtkConvencionalBO As List(Of LogNtkConvencionalBO))
        Try
            ' Opened just long enough for the permission check, which loads the user through
            ' BDados.
            BDados.AbrirConexao()
            ' Saving is checked under "Alterar", the same text NameOf(Alterar) produces, so it
            ' matches that Case in _acessoPermitido.
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closed again before the scope is created, so the connection reopened below is opened
            ' while the new transaction is the ambient one.
            BDados.FecharConexao()

            ' RequiresNew always starts a fresh transaction, even when the caller is already
            ' inside another TransactionScope, so this batch commits or rolls back independently
            ' of any outer one.
            Using oScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Reopened inside the scope; every item in the loop is written through this one
                ' connection.
                BDados.AbrirConexao()
                For Each oItem As LogNtkConvencionalBO In LogNtkConvencionalBO
                    ' Items whose FoiAtualizado is False are skipped; in a list of three where
                    ' only the second is flagged, _salvar runs once.
                    If oItem.FoiAtualizado Then
                        ' Rebinds each item to this instance's BancoDeDados, so items read through
                        ' a different BancoDeDados are written through this one.
                        oItem.DefinirBDados(BDados)
                        oItem._salvar()
                    End If
                Next
                ' Reached only if every _salvar succeeded; if one throws, Complete is skipped and
                ' disposing the scope at End Using rolls the transaction back.
                oScope.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            ' Closes the connection after the scope has been disposed, on success and on error
            ' alike.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item save; unlike the list overload it does not look at FoiAtualizado, so the object
    ''' is always passed to _salvar.
    ''' </summary>
    Public Sub Salvar(ByRef LogNtkConvencionalBO As LogNtkConvencionalBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            ' Same RequiresNew scope as the list overload, with the connection closed above and
            ' reopened inside it.
            Using oScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                With LogNtkConvencionalBO
                    ' Binds the object to this BancoDeDados before _salvar uses it.
                    .DefinirBDados(BDados)
                    LogNtkConvencionalBO._salvar()
                End With
                ' Skipped if _salvar throws, so the scope is disposed without completing and the
                ' transaction rolls back.
                oScope.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Returns an empty business object bound to BDados after an "Alterar" permission check, not an
    ''' "Incluir" one.
    ''' </summary>
    Public Function Novo() As LogNtkConvencionalBO
        Try
            BDados.AbrirConexao()
            ' Only the permission check needs the open connection; building the object does not.
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The Finally still runs after this Return, so the caller receives an object whose
            ' BancoDeDados has been closed again; Incluir, Alterar and the Salvar overloads open
            ' it again when the object is written.
            Return New LogNtkConvencionalBO(BDados)
        Catch ex As System.Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Inserts one object under the "Incluir" permission and returns the Integer produced by its
    ''' _incluir, with no TransactionScope of its own.
    ''' </summary>
    Public Function Incluir(ByRef LogNtkConvencional As LogNtkConvencionalBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            With LogNtkConvencional
                .DefinirBDados(BDados)
                ' The value is computed first, then the Finally closes the connection before the
                ' result reaches the caller.
                Return LogNtkConvencional._incluir()
            End With
        Catch ex As System.Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Updates one object under the "Alterar" permission; like Incluir it runs on the plain
    ''' connection with no TransactionScope here.
    ''' </summary>
    Public Sub Alterar(ByRef LogNtkConvencional As LogNtkConvencionalBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            With LogNtkConvencional
                .DefinirBDados(BDados)
                ' Rebinding first makes the update use this instance's connection, opened at the
                ' start of the method.
                LogNtkConvencional._alterar()
            End With
        Catch ex As System.Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every item in the list inside one new transaction scope after checking the "Excluir"
    ''' permission; unlike Salvar there is no FoiAtualizado filter.
    ''' </summary>
    Public Sub Excluir(ByRef LogNtkConvencionalBO As List(Of LogNtkConvencionalBO), Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            ' NameOf(Excluir) yields "Excluir", the same name for both overloads.
            If Not _acessoPermitido(NameOf(Excluir)) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            ' If any _excluir throws, the scope is disposed without Complete, which rolls back the
            ' deletions already made in this batch.
            Using oScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' An empty list still opens the connection and completes an empty scope.
                For Each oItem As LogNtkConvencionalBO In LogNtkConvencionalBO
                    With oItem
                        .DefinirBDados(BDados)
                        oItem._excluir()
                    End With
                Next
                ' Reached only after the last deletion succeeded.
                oScope.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-object delete with the same permission check, scope and rebinding steps as the list
    ''' overload.
    ''' </summary>
    Public Sub Excluir(ByRef LogNtkConvencionalBO As LogNtkConvencionalBO, Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido(NameOf(Excluir)) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            ' The connection was closed above and is reopened inside so the delete runs while this
            ' scope's transaction is ambient.
            Using oScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                With LogNtkConvencionalBO
                    .DefinirBDados(BDados)
                    LogNtkConvencionalBO._excluir()
                End With
                oScope.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns True for the five operation names it knows and throws ErroGenericoException for any
    ''' other, so it never returns False.
    ''' </summary>
    Private Function _acessoPermitido(dsMetodo As String) As Boolean
        Dim Retorno As Boolean = False
        ' The user is looked up through BDados before the name is examined, so every caller must
        ' open the connection first, and any failure of that lookup surfaces before the name is
        ' checked.
        Dim oUsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        ' Matched as plain text: NameOf(Consultar) is "Consultar", and the literal "Alterar" used
        ' by Salvar and Novo equals NameOf(Alterar).
        Select Case dsMetodo
            Case NameOf(Consultar)
                Retorno = True
            Case NameOf(Incluir)
                Retorno = True
            Case NameOf(Alterar)
                Retorno = True
            Case NameOf(Excluir)
                Retorno = True
            ' The one accepted name given as a string literal rather than through NameOf.
            Case "Imprimir"
                Retorno = True
            ' An unknown name produces a message with the name and a support hint; passing
            ' "Salvar" would give "O usuário não tem permissão para modulo  : Salvar procure o
            ' suporte técnico".
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select
        ' Always True at this point, since every refusal leaves through the exception above.
        Return Retorno
    End Function
End Class
