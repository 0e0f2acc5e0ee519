' Business layer for LogSiTefConvencional records. It builds LogSiTefConvencionalBO objects from
' rows read through an ILogSiTefConvencionalDAL that FabricaDeDados supplies, and it passes save,
' insert, change and delete requests to the BOs themselves. Each public data method follows the
' same order: open the connection held in BDados, pass _acessoPermitido for the operation, do the
' work, then close the connection in Finally. Both Salvar overloads and both Excluir overloads
' reopen the connection inside a new TransactionScope, so their writes commit together on
' Complete. The Friend _consultar and _obter do the same reads without opening or closing the
' connection, so the caller must already have it open.
Option Explicit On

Imports System.Data.Common
Imports System.Transactions

''' <summary>
'''Regras de Negócios da tabela LogSiTefConvencional.
''' </summary>
Public Class LogSiTefConvencionalBP


    ''' <summary>
    ''' Database handle used by every call on this instance. The public methods open and close its
    ''' connection around their work, and it is passed to the DAL and to each BO that is built or
    ''' saved here. It stays Nothing when the constructor gets ModuloSistema.Desconhecido or a
    ''' module that no case below lists.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User given at construction. _acessoPermitido passes it to Contexto._obterUsuario together
    ''' with BDados before any operation is allowed, so every public method depends on it.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Construtor padrão da classe  
    ''' </summary>
    Public Sub New()
        ' The parameterless constructor always throws. An instance can only be made with a module
        ' and a user (the public constructor below) or with an existing BancoDeDados (the Friend
        ' constructor).
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe LogSiTefConvencionalBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Construtor padrão da classe  
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Chooses the database from the module. Each listed module except Desconhecido gets a new
        ' BancoDeDados built with that same module and an empty second argument. For example,
        ' ModuloSistema.frotas gives New BancoDeDados(frotas, ""). No BancoDeDados is created for
        ' Desconhecido or for any module missing from this list, and _BDados keeps its default of
        ' Nothing. Methods that call BDados.AbrirConexao therefore need a module that reaches one
        ' of the assigning cases.
        Select Case NoModuloSistema
            ' This case is empty. It matches Desconhecido only to leave it out of BancoDeDados
            ' creation, which gives the same result as an unlisted module.
            Case Comum.Enumerador.ModuloSistema.Desconhecido
            Case Comum.Enumerador.ModuloSistema.Servidor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Servidor, "")
            Case Comum.Enumerador.ModuloSistema.atendimento
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.atendimento, "")
            Case Comum.Enumerador.ModuloSistema.cartaovisita
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.cartaovisita, "")
            Case Comum.Enumerador.ModuloSistema.frotas
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.frotas, "")
            Case Comum.Enumerador.ModuloSistema.ponto
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ponto, "")
            Case Comum.Enumerador.ModuloSistema.coletordados
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.coletordados, "")
            Case Comum.Enumerador.ModuloSistema.empresarial
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.empresarial, "")
            Case Comum.Enumerador.ModuloSistema.estoque
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.estoque, "")
            Case Comum.Enumerador.ModuloSistema.previdenciaTerceiro
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.previdenciaTerceiro, "")
            Case Comum.Enumerador.ModuloSistema.ATF
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ATF, "")
        End Select
        ' The user is stored whichever branch ran above, Desconhecido included. The ByRef
        ' parameters are only read here, so the caller's variables are not changed.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Friend constructor that reuses a BancoDeDados already built elsewhere in the assembly. Reads
    ''' and writes from this BP then go through that same object and its connection. Together with
    ''' _consultar and _obter, this lets code that has already opened the connection read rows
    ''' without another open and close.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Read-only access to _BDados. The methods below use this property rather than the field; only
    ''' the constructors write the field.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    ''' <summary>
    ''' Read-only view of the user stored at construction. No method here replaces it after the
    ''' constructor runs.
    ''' </summary>
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property


    ''' <summary>
    ''' Reads every row that the DAL's _consultar returns for the two filters and turns each row
    ''' into a LogSiTefConvencionalBO bound to BDados. Omitted arguments default to Nothing, which
    ''' for Integer is 0, so they reach the DAL as 0; the DAL decides what 0 means as a filter. The
    ''' method returns an empty list, not Nothing, when no row matches. The connection is opened
    ''' here and closed in Finally, so the returned BOs hold a BDados whose connection is already
    ''' closed.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing, _
            Optional ByVal NoLogSitefConvencional As Integer = Nothing) As List(Of LogSiTefConvencionalBO)
        ' A DAL instance is requested from FabricaDeDados on every call. This BP only uses it
        ' through the ILogSiTefConvencionalDAL interface, so the concrete class is chosen by the
        ' factory.
        Dim BD_LogSiTefConvencional As ILogSiTefConvencionalDAL = FabricaDeDados.FabricarLogSiTefConvencionalDAL
        ' Set to Nothing so that Finally can tell whether a reader was ever obtained. If
        ' AbrirConexao, the permission check or the DAL call throws, there is no reader to close.
        Dim dbLogSiTefConvencional As Common.DbDataReader = Nothing
        Dim oLogSiTefConvencional As LogSiTefConvencionalBO
        ' Created before Try, so the caller gets an empty list when the reader returns no rows.
        Dim oListLogSiTefConvencional As New List(Of LogSiTefConvencionalBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido looks
            ' the user up through BDados.
            BDados.AbrirConexao()
            ' _acessoPermitido returns True for "Consultar" or throws on its own. As the cases now
            ' stand, this ErroGenericoException is only reached if that method changes.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Filtering by CdPessoaUsuaria and NoLogSitefConvencional happens in the DAL. This
            ' method only maps the rows it gets back, in the order they arrive.
            dbLogSiTefConvencional = BD_LogSiTefConvencional._consultar(BDados, CdPessoaUsuaria, NoLogSitefConvencional)
            ' One BO is built per row, in reader order. Duplicate rows in the result set become
            ' separate BOs with equal values. Nothing here sorts or removes duplicates.
            Do While dbLogSiTefConvencional.Read()
                ' Each BO receives BDados in its constructor, so later writes through it use this
                ' BP's database object unless DefinirBDados replaces it.
                oLogSiTefConvencional = New LogSiTefConvencionalBO(BDados)
                With oLogSiTefConvencional
                    ' Every column follows the same rule: compare with DBNull.Value first, then
                    ' CType to the BO's type. The test is needed because CType on DBNull throws
                    ' InvalidCastException. Text columns that are null become String.Empty.
                    ' Columns are read by name, so a column missing from the DAL's query makes
                    ' Item throw IndexOutOfRangeException and the whole list fails.
                    If Not dbLogSiTefConvencional.Item("C000_Header") Is DBNull.Value Then
                        .C000Header = CType(dbLogSiTefConvencional.Item("C000_Header"), String)
                    Else
                        .C000Header = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C001_Identificacao") Is DBNull.Value Then
                        ' Integer columns are converted with CType to Integer, and a null gives 0
                        ' (the literal 0.0 becomes zero on assignment). A value that cannot become
                        ' an Integer makes CType throw, which ends the loop and discards the rows
                        ' already read.
                        .C001Identificacao = CType(dbLogSiTefConvencional.Item("C001_Identificacao"), Integer)
                    Else
                        .C001Identificacao = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C002_RegistroFiscalVinculado") Is DBNull.Value Then
                        .C002RegistroFiscalVinculado = CType(dbLogSiTefConvencional.Item("C002_RegistroFiscalVinculado"), Integer)
                    Else
                        .C002RegistroFiscalVinculado = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C003_Valor") Is DBNull.Value Then
                        ' C003_Valor is converted to Decimal, so a stored fraction survives; a
                        ' stored 12.34 stays 12.34. A null leaves the property at Nothing, which
                        ' is the default of its type, rather than a chosen number.
                        .C003Valor = CType(dbLogSiTefConvencional.Item("C003_Valor"), Decimal)
                    Else
                        .C003Valor = Nothing
                    End If
                    If Not dbLogSiTefConvencional.Item("C004_Moeda") Is DBNull.Value Then
                        .C004Moeda = CType(dbLogSiTefConvencional.Item("C004_Moeda"), Integer)
                    Else
                        .C004Moeda = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C005_Cmc7") Is DBNull.Value Then
                        ' C005_Cmc7 is copied as text without any checking or reformatting;
                        ' whatever the column holds reaches the BO.
                        .C005Cmc7 = CType(dbLogSiTefConvencional.Item("C005_Cmc7"), String)
                    Else
                        .C005Cmc7 = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C006_TipoPessoa") Is DBNull.Value Then
                        .C006TipoPessoa = CType(dbLogSiTefConvencional.Item("C006_TipoPessoa"), String)
                    Else
                        .C006TipoPessoa = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C007_DocumentoPessoa") Is DBNull.Value Then
                        .C007DocumentoPessoa = CType(dbLogSiTefConvencional.Item("C007_DocumentoPessoa"), String)
                    Else
                        .C007DocumentoPessoa = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C008_DataDoCheque") Is DBNull.Value Then
                        ' C008_DataDoCheque is kept as a String, so no date is parsed here. A date
                        ' in any format passes through unchanged, and an empty or null column
                        ' gives String.Empty.
                        .C008DataDoCheque = CType(dbLogSiTefConvencional.Item("C008_DataDoCheque"), String)
                    Else
                        .C008DataDoCheque = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C009_StatusTransacao") Is DBNull.Value Then
                        .C009StatusTransacao = CType(dbLogSiTefConvencional.Item("C009_StatusTransacao"), String)
                    Else
                        .C009StatusTransacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C010_BinCartao") Is DBNull.Value Then
                        ' C010_BinCartao is read as an Integer, so a stored value above
                        ' 2,147,483,647 would make CType throw OverflowException and end the read.
                        .C010BinCartao = CType(dbLogSiTefConvencional.Item("C010_BinCartao"), Integer)
                    Else
                        .C010BinCartao = 0.0
                    End If
                    ' Four columns share the C010 prefix: BinCartao, CodBandeira,
                    ' CodRedeAutorizadora and Rede. Each one goes to its own property, and only
                    ' the suffix tells them apart.
                    If Not dbLogSiTefConvencional.Item("C010_CodBandeira") Is DBNull.Value Then
                        .C010CodBandeira = CType(dbLogSiTefConvencional.Item("C010_CodBandeira"), String)
                    Else
                        .C010CodBandeira = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C010_CodRedeAutorizadora") Is DBNull.Value Then
                        .C010CodRedeAutorizadora = CType(dbLogSiTefConvencional.Item("C010_CodRedeAutorizadora"), String)
                    Else
                        .C010CodRedeAutorizadora = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C010_Rede") Is DBNull.Value Then
                        .C010Rede = CType(dbLogSiTefConvencional.Item("C010_Rede"), String)
                    Else
                        .C010Rede = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C011_TipoTransacao") Is DBNull.Value Then
                        .C011TipoTransacao = CType(dbLogSiTefConvencional.Item("C011_TipoTransacao"), Integer)
                    Else
                        .C011TipoTransacao = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C012_NumeroTransacao") Is DBNull.Value Then
                        ' C012_NumeroTransacao is an Integer, while C025_NumeroTransacaoCancelada
                        ' below is read as text. The two are not converted to a common type here.
                        .C012NumeroTransacao = CType(dbLogSiTefConvencional.Item("C012_NumeroTransacao"), Integer)
                    Else
                        .C012NumeroTransacao = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C013_CodigoAutorizacao") Is DBNull.Value Then
                        .C013CodigoAutorizacao = CType(dbLogSiTefConvencional.Item("C013_CodigoAutorizacao"), String)
                    Else
                        .C013CodigoAutorizacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C015_DataTransacaoHost") Is DBNull.Value Then
                        .C015DataTransacaoHost = CType(dbLogSiTefConvencional.Item("C015_DataTransacaoHost"), String)
                    Else
                        .C015DataTransacaoHost = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C017_TipoParcelamento") Is DBNull.Value Then
                        ' C017_TipoParcelamento and C018_QuantidadeParcelas are both Integers with
                        ' 0 for null, so "no value" and a stored 0 look the same in the BO.
                        .C017TipoParcelamento = CType(dbLogSiTefConvencional.Item("C017_TipoParcelamento"), Integer)
                    Else
                        .C017TipoParcelamento = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C018_QuantidadeParcelas") Is DBNull.Value Then
                        .C018QuantidadeParcelas = CType(dbLogSiTefConvencional.Item("C018_QuantidadeParcelas"), Integer)
                    Else
                        .C018QuantidadeParcelas = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C019_DataParcelaTransacao") Is DBNull.Value Then
                        .C019DataParcelaTransacao = CType(dbLogSiTefConvencional.Item("C019_DataParcelaTransacao"), String)
                    Else
                        .C019DataParcelaTransacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C020_ValorParcela") Is DBNull.Value Then
                        ' C020_ValorParcela is read as text, not as a Decimal like C003_Valor, so
                        ' its null default is String.Empty rather than Nothing.
                        .C020ValorParcela = CType(dbLogSiTefConvencional.Item("C020_ValorParcela"), String)
                    Else
                        .C020ValorParcela = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C022_DataTransacao") Is DBNull.Value Then
                        .C022DataTransacao = CType(dbLogSiTefConvencional.Item("C022_DataTransacao"), String)
                    Else
                        .C022DataTransacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C023_HoraTransacao") Is DBNull.Value Then
                        .C023HoraTransacao = CType(dbLogSiTefConvencional.Item("C023_HoraTransacao"), String)
                    Else
                        .C023HoraTransacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C025_NumeroTransacaoCancelada") Is DBNull.Value Then
                        ' C025_NumeroTransacaoCancelada and C026_DataHoraTransacaoCancelada are
                        ' copied as text. A row with nulls here ends up with two empty strings.
                        .C025NumeroTransacaoCancelada = CType(dbLogSiTefConvencional.Item("C025_NumeroTransacaoCancelada"), String)
                    Else
                        .C025NumeroTransacaoCancelada = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C026_DataHoraTransacaoCancelada") Is DBNull.Value Then
                        .C026DataHoraTransacaoCancelada = CType(dbLogSiTefConvencional.Item("C026_DataHoraTransacaoCancelada"), String)
                    Else
                        .C026DataHoraTransacaoCancelada = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C027_Finalizacao") Is DBNull.Value Then
                        .C027Finalizacao = CType(dbLogSiTefConvencional.Item("C027_Finalizacao"), String)
                    Else
                        .C027Finalizacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C030_TextoEspecialOperador") Is DBNull.Value Then
                        .C030TextoEspecialOperador = CType(dbLogSiTefConvencional.Item("C030_TextoEspecialOperador"), String)
                    Else
                        .C030TextoEspecialOperador = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C032_Autenticacao") Is DBNull.Value Then
                        .C032Autenticacao = CType(dbLogSiTefConvencional.Item("C032_Autenticacao"), String)
                    Else
                        .C032Autenticacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C033_Banco") Is DBNull.Value Then
                        .C033Banco = CType(dbLogSiTefConvencional.Item("C033_Banco"), String)
                    Else
                        .C033Banco = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C034_Agencia") Is DBNull.Value Then
                        ' From here the columns C034 to C039 are converted with CType to Char, but
                        ' their null branches assign String.Empty. The value then passes through
                        ' the property's own type on assignment. C150, C250_LitrosCombustivel and
                        ' C806 below follow the same pattern.
                        .C034Agencia = CType(dbLogSiTefConvencional.Item("C034_Agencia"), Char)
                    Else
                        .C034Agencia = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C035_AgenciaDC") Is DBNull.Value Then
                        .C035AgenciaDC = CType(dbLogSiTefConvencional.Item("C035_AgenciaDC"), Char)
                    Else
                        .C035AgenciaDC = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C036_ContaCorrente") Is DBNull.Value Then
                        .C036ContaCorrente = CType(dbLogSiTefConvencional.Item("C036_ContaCorrente"), Char)
                    Else
                        .C036ContaCorrente = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C037_ContaCorrenteDC") Is DBNull.Value Then
                        .C037ContaCorrenteDC = CType(dbLogSiTefConvencional.Item("C037_ContaCorrenteDC"), Char)
                    Else
                        .C037ContaCorrenteDC = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C038_NumeroDoCheque") Is DBNull.Value Then
                        .C038NumeroDoCheque = CType(dbLogSiTefConvencional.Item("C038_NumeroDoCheque"), Char)
                    Else
                        .C038NumeroDoCheque = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C039_NumeroDoChequeDC") Is DBNull.Value Then
                        .C039NumeroDoChequeDC = CType(dbLogSiTefConvencional.Item("C039_NumeroDoChequeDC"), Char)
                    Else
                        .C039NumeroDoChequeDC = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C040_DataExpiraPreAutorizacao") Is DBNull.Value Then
                        .C040DataExpiraPreAutorizacao = CType(dbLogSiTefConvencional.Item("C040_DataExpiraPreAutorizacao"), String)
                    Else
                        .C040DataExpiraPreAutorizacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C042_CodCompensacao") Is DBNull.Value Then
                        .C042CodCompensacao = CType(dbLogSiTefConvencional.Item("C042_CodCompensacao"), String)
                    Else
                        .C042CodCompensacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C043_NumeroTransacaoSitef") Is DBNull.Value Then
                        ' C043_NumeroTransacaoSitef and C171_NumeroTransacaoSitef further down are
                        ' separate columns copied to separate properties. Both are Integers with 0
                        ' for null.
                        .C043NumeroTransacaoSitef = CType(dbLogSiTefConvencional.Item("C043_NumeroTransacaoSitef"), Integer)
                    Else
                        .C043NumeroTransacaoSitef = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C047_CodResposta") Is DBNull.Value Then
                        .C047CodResposta = CType(dbLogSiTefConvencional.Item("C047_CodResposta"), String)
                    Else
                        .C047CodResposta = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C051_CodRespostaExtendido") Is DBNull.Value Then
                        .C051CodRespostaExtendido = CType(dbLogSiTefConvencional.Item("C051_CodRespostaExtendido"), String)
                    Else
                        .C051CodRespostaExtendido = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C150_CodEstabelecimento") Is DBNull.Value Then
                        ' C150_CodEstabelecimento follows the Char pattern described at C034, not
                        ' the String pattern used by its neighbours.
                        .C150CodEstabelecimento = CType(dbLogSiTefConvencional.Item("C150_CodEstabelecimento"), Char)
                    Else
                        .C150CodEstabelecimento = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C170_NumeroTransacaoHost") Is DBNull.Value Then
                        .C170NumeroTransacaoHost = CType(dbLogSiTefConvencional.Item("C170_NumeroTransacaoHost"), Integer)
                    Else
                        .C170NumeroTransacaoHost = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C171_NumeroTransacaoSitef") Is DBNull.Value Then
                        .C171NumeroTransacaoSitef = CType(dbLogSiTefConvencional.Item("C171_NumeroTransacaoSitef"), Integer)
                    Else
                        .C171NumeroTransacaoSitef = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C172_CodAutorizacaoHost") Is DBNull.Value Then
                        .C172CodAutorizacaoHost = CType(dbLogSiTefConvencional.Item("C172_CodAutorizacaoHost"), String)
                    Else
                        .C172CodAutorizacaoHost = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C173_NomeProdutoRede") Is DBNull.Value Then
                        .C173NomeProdutoRede = CType(dbLogSiTefConvencional.Item("C173_NomeProdutoRede"), String)
                    Else
                        .C173NomeProdutoRede = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C174_CodRedeAutorizadora") Is DBNull.Value Then
                        ' C174_CodRedeAutorizadora is a different column from
                        ' C010_CodRedeAutorizadora above. Both are read, and each has its own
                        ' property.
                        .C174CodRedeAutorizadora = CType(dbLogSiTefConvencional.Item("C174_CodRedeAutorizadora"), String)
                    Else
                        .C174CodRedeAutorizadora = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C204_DataEmissaoCupom") Is DBNull.Value Then
                        .C204DataEmissaoCupom = CType(dbLogSiTefConvencional.Item("C204_DataEmissaoCupom"), String)
                    Else
                        .C204DataEmissaoCupom = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C204_NumeroCupom") Is DBNull.Value Then
                        ' C204_NumeroCupom is an Integer, while C204_DataEmissaoCupom above is
                        ' text, even though they share the C204 prefix.
                        .C204NumeroCupom = CType(dbLogSiTefConvencional.Item("C204_NumeroCupom"), Integer)
                    Else
                        .C204NumeroCupom = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C210_HoraCupomFiscal") Is DBNull.Value Then
                        .C210HoraCupomFiscal = CType(dbLogSiTefConvencional.Item("C210_HoraCupomFiscal"), String)
                    Else
                        .C210HoraCupomFiscal = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C250_CodProduto") Is DBNull.Value Then
                        ' The five C250 columns get different null defaults according to their
                        ' type: 0 for CodProduto, MatriculaMotorista and Quilometragem, and
                        ' String.Empty for LitrosCombustivel and Placa.
                        .C250CodProduto = CType(dbLogSiTefConvencional.Item("C250_CodProduto"), Integer)
                    Else
                        .C250CodProduto = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C250_LitrosCombustivel") Is DBNull.Value Then
                        .C250LitrosCombustivel = CType(dbLogSiTefConvencional.Item("C250_LitrosCombustivel"), Char)
                    Else
                        .C250LitrosCombustivel = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C250_MatriculaMotorista") Is DBNull.Value Then
                        .C250MatriculaMotorista = CType(dbLogSiTefConvencional.Item("C250_MatriculaMotorista"), Integer)
                    Else
                        .C250MatriculaMotorista = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C250_Placa") Is DBNull.Value Then
                        .C250Placa = CType(dbLogSiTefConvencional.Item("C250_Placa"), String)
                    Else
                        .C250Placa = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C250_Quilometragem") Is DBNull.Value Then
                        .C250Quilometragem = CType(dbLogSiTefConvencional.Item("C250_Quilometragem"), Integer)
                    Else
                        .C250Quilometragem = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C400_ChaveDeAcesso") Is DBNull.Value Then
                        ' C400_ChaveDeAcesso is copied as text with no length or format check
                        ' here.
                        .C400ChaveDeAcesso = CType(dbLogSiTefConvencional.Item("C400_ChaveDeAcesso"), String)
                    Else
                        .C400ChaveDeAcesso = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C806_IcPermiteParcelamento") Is DBNull.Value Then
                        .C806IcPermiteParcelamento = CType(dbLogSiTefConvencional.Item("C806_IcPermiteParcelamento"), Char)
                    Else
                        .C806IcPermiteParcelamento = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        ' Cd_PessoaUsuaria and, below, No_LogSitefConvencional hold the two values
                        ' this method filters on. They are loaded into the BO as well, so they can
                        ' be passed to Obter.
                        .CdPessoaUsuaria = CType(dbLogSiTefConvencional.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("Ic_Sincronizado") Is DBNull.Value Then
                        ' Ic_Sincronizado is converted to Boolean. A null assigns Nothing, which
                        ' is False if the property is a Boolean, so a null and a stored false then
                        ' read the same.
                        .IcSincronizado = CType(dbLogSiTefConvencional.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not dbLogSiTefConvencional.Item("No_BDFezAtualizacao") Is DBNull.Value Then
                        .NoBDFezAtualizacao = CType(dbLogSiTefConvencional.Item("No_BDFezAtualizacao"), Integer)
                    Else
                        ' No_BDFezAtualizacao is the only column whose null becomes -1 instead of
                        ' 0. A missing value reads as -1 and a stored 0 reads as 0, so the two
                        ' stay distinct.
                        .NoBDFezAtualizacao = -1.0
                    End If
                    If Not dbLogSiTefConvencional.Item("No_LogSitefConvencional") Is DBNull.Value Then
                        .NoLogSitefConvencional = CType(dbLogSiTefConvencional.Item("No_LogSitefConvencional"), Integer)
                    Else
                        .NoLogSitefConvencional = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("No_TransacaoTEF") Is DBNull.Value Then
                        .NoTransacaoTEF = CType(dbLogSiTefConvencional.Item("No_TransacaoTEF"), Integer)
                    Else
                        .NoTransacaoTEF = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("No_CheckSum") Is DBNull.Value Then
                        ' No_CheckSum is copied as stored. This method neither computes nor
                        ' compares it.
                        .NoCheckSum = CType(dbLogSiTefConvencional.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' The BO is added only after all its columns are set. A conversion failure on any
                ' column therefore never leaves a half-filled BO in the list; the read ends
                ' through Catch instead.
                oListLogSiTefConvencional.Add(oLogSiTefConvencional)
            Loop
        Catch ex As Exception
            ' Any failure goes up to the caller, and Finally still runs to close the connection
            ' and the reader.
            Throw ex
        Finally
            ' Runs on success and on failure alike. The connection is closed first, and the reader
            ' is then closed only if the DAL call got as far as returning one.
            BDados.FecharConexao()
            If dbLogSiTefConvencional IsNot Nothing Then
                dbLogSiTefConvencional.Close()
            End If
        End Try
        ' Returned after Finally has run, so the caller always receives BOs whose connection is
        ' closed. Saving them goes through Salvar, Incluir or Alterar, which open it again.
        Return oListLogSiTefConvencional
    End Function

    ''' <summary>
    ''' Reads at most one record: the first row that the DAL's _obter returns for the two keys,
    ''' mapped exactly as in Consultar. Returns Nothing when no row matches, so callers must test
    ''' the result before using it. If the DAL returns more than one row, the rows after the first
    ''' are ignored.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, _
                      ByRef NoLogSitefConvencional As Integer) As LogSiTefConvencionalBO
        ' Guard before any database work. It throws only when both keys are 0: Obter(0, 0) fails
        ' at once, while Obter(5, 0) or Obter(0, 7) go on to the DAL. Because the parameters are
        ' ByRef, the caller's variables are passed, but nothing here changes them.
        If CdPessoaUsuaria = 0 And NoLogSitefConvencional = 0 Then
            Throw New Exception("Erro na consulta da LogSiTefConvencional, não foi informado o código para pesquisa")
        End If
        Dim BD_LogSiTefConvencional As ILogSiTefConvencionalDAL = FabricaDeDados.FabricarLogSiTefConvencionalDAL
        ' Declared without a value. As a local reference it starts as Nothing, and the IsNot
        ' Nothing test in Finally relies on that when an earlier step throws.
        Dim dbLogSiTefConvencional As DbDataReader
        ' Stays Nothing unless a row is read, which gives the Nothing result for no match.
        Dim oLogSiTefConvencional As LogSiTefConvencionalBO = Nothing
        Try
            ' Opened before the check for the same reason as in Consultar: _acessoPermitido reads
            ' the user through BDados.
            BDados.AbrirConexao()
            ' Single reads use the same "Consultar" permission name as list reads; there is no
            ' separate name for Obter.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The DAL chooses the row from the two keys. A key of 0 reaches it unchanged as long
            ' as the other key is not 0.
            dbLogSiTefConvencional = BD_LogSiTefConvencional._obter(BDados, CdPessoaUsuaria, NoLogSitefConvencional)

            ' If is used instead of Do While, so only the first row is mapped and the reader is
            ' closed in Finally with any further rows unread.
            If dbLogSiTefConvencional.Read() Then
                oLogSiTefConvencional = New LogSiTefConvencionalBO(BDados)
                With oLogSiTefConvencional
                    ' The column mapping below matches Consultar line for line. A change to one
                    ' column's name, type or null default has to be repeated in Consultar,
                    ' _consultar and _obter so that every read builds BOs the same way.
                    If Not dbLogSiTefConvencional.Item("C000_Header") Is DBNull.Value Then
                        .C000Header = CType(dbLogSiTefConvencional.Item("C000_Header"), String)
                    Else
                        .C000Header = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C001_Identificacao") Is DBNull.Value Then
                        .C001Identificacao = CType(dbLogSiTefConvencional.Item("C001_Identificacao"), Integer)
                    Else
                        .C001Identificacao = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C002_RegistroFiscalVinculado") Is DBNull.Value Then
                        .C002RegistroFiscalVinculado = CType(dbLogSiTefConvencional.Item("C002_RegistroFiscalVinculado"), Integer)
                    Else
                        .C002RegistroFiscalVinculado = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C003_Valor") Is DBNull.Value Then
                        ' Unlike the Integer conversions, the Decimal conversion keeps the
                        ' fraction. A null still gives Nothing, which is the default of the
                        ' property's type.
                        .C003Valor = CType(dbLogSiTefConvencional.Item("C003_Valor"), Decimal)
                    Else
                        .C003Valor = Nothing
                    End If
                    If Not dbLogSiTefConvencional.Item("C004_Moeda") Is DBNull.Value Then
                        ' When a stored value is a floating type, CType to Integer rounds to the
                        ' nearest whole number, and exact halves go to the even number: 2.5
                        ' becomes 2 and 3.5 becomes 4. A value outside the Integer range makes
                        ' CType throw OverflowException.
                        .C004Moeda = CType(dbLogSiTefConvencional.Item("C004_Moeda"), Integer)
                    Else
                        .C004Moeda = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C005_Cmc7") Is DBNull.Value Then
                        .C005Cmc7 = CType(dbLogSiTefConvencional.Item("C005_Cmc7"), String)
                    Else
                        .C005Cmc7 = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C006_TipoPessoa") Is DBNull.Value Then
                        .C006TipoPessoa = CType(dbLogSiTefConvencional.Item("C006_TipoPessoa"), String)
                    Else
                        .C006TipoPessoa = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C007_DocumentoPessoa") Is DBNull.Value Then
                        .C007DocumentoPessoa = CType(dbLogSiTefConvencional.Item("C007_DocumentoPessoa"), String)
                    Else
                        .C007DocumentoPessoa = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C008_DataDoCheque") Is DBNull.Value Then
                        .C008DataDoCheque = CType(dbLogSiTefConvencional.Item("C008_DataDoCheque"), String)
                    Else
                        .C008DataDoCheque = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C009_StatusTransacao") Is DBNull.Value Then
                        ' C009_StatusTransacao is copied as text with no check against any list of
                        ' known statuses here.
                        .C009StatusTransacao = CType(dbLogSiTefConvencional.Item("C009_StatusTransacao"), String)
                    Else
                        .C009StatusTransacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C010_BinCartao") Is DBNull.Value Then
                        .C010BinCartao = CType(dbLogSiTefConvencional.Item("C010_BinCartao"), Integer)
                    Else
                        .C010BinCartao = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C010_CodBandeira") Is DBNull.Value Then
                        .C010CodBandeira = CType(dbLogSiTefConvencional.Item("C010_CodBandeira"), String)
                    Else
                        .C010CodBandeira = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C010_CodRedeAutorizadora") Is DBNull.Value Then
                        .C010CodRedeAutorizadora = CType(dbLogSiTefConvencional.Item("C010_CodRedeAutorizadora"), String)
                    Else
                        .C010CodRedeAutorizadora = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C010_Rede") Is DBNull.Value Then
                        .C010Rede = CType(dbLogSiTefConvencional.Item("C010_Rede"), String)
                    Else
                        .C010Rede = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C011_TipoTransacao") Is DBNull.Value Then
                        .C011TipoTransacao = CType(dbLogSiTefConvencional.Item("C011_TipoTransacao"), Integer)
                    Else
                        .C011TipoTransacao = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C012_NumeroTransacao") Is DBNull.Value Then
                        .C012NumeroTransacao = CType(dbLogSiTefConvencional.Item("C012_NumeroTransacao"), Integer)
                    Else
                        .C012NumeroTransacao = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C013_CodigoAutorizacao") Is DBNull.Value Then
                        .C013CodigoAutorizacao = CType(dbLogSiTefConvencional.Item("C013_CodigoAutorizacao"), String)
                    Else
                        .C013CodigoAutorizacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C015_DataTransacaoHost") Is DBNull.Value Then
                        .C015DataTransacaoHost = CType(dbLogSiTefConvencional.Item("C015_DataTransacaoHost"), String)
                    Else
                        .C015DataTransacaoHost = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C017_TipoParcelamento") Is DBNull.Value Then
                        .C017TipoParcelamento = CType(dbLogSiTefConvencional.Item("C017_TipoParcelamento"), Integer)
                    Else
                        .C017TipoParcelamento = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C018_QuantidadeParcelas") Is DBNull.Value Then
                        .C018QuantidadeParcelas = CType(dbLogSiTefConvencional.Item("C018_QuantidadeParcelas"), Integer)
                    Else
                        .C018QuantidadeParcelas = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C019_DataParcelaTransacao") Is DBNull.Value Then
                        .C019DataParcelaTransacao = CType(dbLogSiTefConvencional.Item("C019_DataParcelaTransacao"), String)
                    Else
                        .C019DataParcelaTransacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C020_ValorParcela") Is DBNull.Value Then
                        .C020ValorParcela = CType(dbLogSiTefConvencional.Item("C020_ValorParcela"), String)
                    Else
                        .C020ValorParcela = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C022_DataTransacao") Is DBNull.Value Then
                        ' C022_DataTransacao and C023_HoraTransacao below stay as separate
                        ' strings. Nothing here joins them into one date and time.
                        .C022DataTransacao = CType(dbLogSiTefConvencional.Item("C022_DataTransacao"), String)
                    Else
                        .C022DataTransacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C023_HoraTransacao") Is DBNull.Value Then
                        .C023HoraTransacao = CType(dbLogSiTefConvencional.Item("C023_HoraTransacao"), String)
                    Else
                        .C023HoraTransacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C025_NumeroTransacaoCancelada") Is DBNull.Value Then
                        .C025NumeroTransacaoCancelada = CType(dbLogSiTefConvencional.Item("C025_NumeroTransacaoCancelada"), String)
                    Else
                        .C025NumeroTransacaoCancelada = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C026_DataHoraTransacaoCancelada") Is DBNull.Value Then
                        .C026DataHoraTransacaoCancelada = CType(dbLogSiTefConvencional.Item("C026_DataHoraTransacaoCancelada"), String)
                    Else
                        .C026DataHoraTransacaoCancelada = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C027_Finalizacao") Is DBNull.Value Then
                        .C027Finalizacao = CType(dbLogSiTefConvencional.Item("C027_Finalizacao"), String)
                    Else
                        .C027Finalizacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C030_TextoEspecialOperador") Is DBNull.Value Then
                        .C030TextoEspecialOperador = CType(dbLogSiTefConvencional.Item("C030_TextoEspecialOperador"), String)
                    Else
                        .C030TextoEspecialOperador = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C032_Autenticacao") Is DBNull.Value Then
                        .C032Autenticacao = CType(dbLogSiTefConvencional.Item("C032_Autenticacao"), String)
                    Else
                        .C032Autenticacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C033_Banco") Is DBNull.Value Then
                        .C033Banco = CType(dbLogSiTefConvencional.Item("C033_Banco"), String)
                    Else
                        .C033Banco = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C034_Agencia") Is DBNull.Value Then
                        ' Same Char conversion as described at C034 in Consultar, with
                        ' String.Empty when the column is null.
                        .C034Agencia = CType(dbLogSiTefConvencional.Item("C034_Agencia"), Char)
                    Else
                        .C034Agencia = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C035_AgenciaDC") Is DBNull.Value Then
                        .C035AgenciaDC = CType(dbLogSiTefConvencional.Item("C035_AgenciaDC"), Char)
                    Else
                        .C035AgenciaDC = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C036_ContaCorrente") Is DBNull.Value Then
                        .C036ContaCorrente = CType(dbLogSiTefConvencional.Item("C036_ContaCorrente"), Char)
                    Else
                        .C036ContaCorrente = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C037_ContaCorrenteDC") Is DBNull.Value Then
                        .C037ContaCorrenteDC = CType(dbLogSiTefConvencional.Item("C037_ContaCorrenteDC"), Char)
                    Else
                        .C037ContaCorrenteDC = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C038_NumeroDoCheque") Is DBNull.Value Then
                        .C038NumeroDoCheque = CType(dbLogSiTefConvencional.Item("C038_NumeroDoCheque"), Char)
                    Else
                        .C038NumeroDoCheque = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C039_NumeroDoChequeDC") Is DBNull.Value Then
                        .C039NumeroDoChequeDC = CType(dbLogSiTefConvencional.Item("C039_NumeroDoChequeDC"), Char)
                    Else
                        .C039NumeroDoChequeDC = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C040_DataExpiraPreAutorizacao") Is DBNull.Value Then
                        .C040DataExpiraPreAutorizacao = CType(dbLogSiTefConvencional.Item("C040_DataExpiraPreAutorizacao"), String)
                    Else
                        .C040DataExpiraPreAutorizacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C042_CodCompensacao") Is DBNull.Value Then
                        .C042CodCompensacao = CType(dbLogSiTefConvencional.Item("C042_CodCompensacao"), String)
                    Else
                        .C042CodCompensacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C043_NumeroTransacaoSitef") Is DBNull.Value Then
                        .C043NumeroTransacaoSitef = CType(dbLogSiTefConvencional.Item("C043_NumeroTransacaoSitef"), Integer)
                    Else
                        .C043NumeroTransacaoSitef = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C047_CodResposta") Is DBNull.Value Then
                        .C047CodResposta = CType(dbLogSiTefConvencional.Item("C047_CodResposta"), String)
                    Else
                        .C047CodResposta = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C051_CodRespostaExtendido") Is DBNull.Value Then
                        .C051CodRespostaExtendido = CType(dbLogSiTefConvencional.Item("C051_CodRespostaExtendido"), String)
                    Else
                        .C051CodRespostaExtendido = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C150_CodEstabelecimento") Is DBNull.Value Then
                        .C150CodEstabelecimento = CType(dbLogSiTefConvencional.Item("C150_CodEstabelecimento"), Char)
                    Else
                        .C150CodEstabelecimento = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C170_NumeroTransacaoHost") Is DBNull.Value Then
                        .C170NumeroTransacaoHost = CType(dbLogSiTefConvencional.Item("C170_NumeroTransacaoHost"), Integer)
                    Else
                        .C170NumeroTransacaoHost = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C171_NumeroTransacaoSitef") Is DBNull.Value Then
                        .C171NumeroTransacaoSitef = CType(dbLogSiTefConvencional.Item("C171_NumeroTransacaoSitef"), Integer)
                    Else
                        .C171NumeroTransacaoSitef = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C172_CodAutorizacaoHost") Is DBNull.Value Then
                        .C172CodAutorizacaoHost = CType(dbLogSiTefConvencional.Item("C172_CodAutorizacaoHost"), String)
                    Else
                        .C172CodAutorizacaoHost = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C173_NomeProdutoRede") Is DBNull.Value Then
                        .C173NomeProdutoRede = CType(dbLogSiTefConvencional.Item("C173_NomeProdutoRede"), String)
                    Else
                        .C173NomeProdutoRede = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C174_CodRedeAutorizadora") Is DBNull.Value Then
                        .C174CodRedeAutorizadora = CType(dbLogSiTefConvencional.Item("C174_CodRedeAutorizadora"), String)
                    Else
                        .C174CodRedeAutorizadora = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C204_DataEmissaoCupom") Is DBNull.Value Then
                        .C204DataEmissaoCupom = CType(dbLogSiTefConvencional.Item("C204_DataEmissaoCupom"), String)
                    Else
                        .C204DataEmissaoCupom = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C204_NumeroCupom") Is DBNull.Value Then
                        ' C204_NumeroCupom uses an Integer conversion, so any non-numeric text
                        ' stored in that column would make CType throw.
                        .C204NumeroCupom = CType(dbLogSiTefConvencional.Item("C204_NumeroCupom"), Integer)
                    Else
                        .C204NumeroCupom = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C210_HoraCupomFiscal") Is DBNull.Value Then
                        .C210HoraCupomFiscal = CType(dbLogSiTefConvencional.Item("C210_HoraCupomFiscal"), String)
                    Else
                        .C210HoraCupomFiscal = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C250_CodProduto") Is DBNull.Value Then
                        .C250CodProduto = CType(dbLogSiTefConvencional.Item("C250_CodProduto"), Integer)
                    Else
                        .C250CodProduto = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C250_LitrosCombustivel") Is DBNull.Value Then
                        .C250LitrosCombustivel = CType(dbLogSiTefConvencional.Item("C250_LitrosCombustivel"), Char)
                    Else
                        .C250LitrosCombustivel = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C250_MatriculaMotorista") Is DBNull.Value Then
                        .C250MatriculaMotorista = CType(dbLogSiTefConvencional.Item("C250_MatriculaMotorista"), Integer)
                    Else
                        .C250MatriculaMotorista = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C250_Placa") Is DBNull.Value Then
                        .C250Placa = CType(dbLogSiTefConvencional.Item("C250_Placa"), String)
                    Else
                        .C250Placa = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C250_Quilometragem") Is DBNull.Value Then
                        .C250Quilometragem = CType(dbLogSiTefConvencional.Item("C250_Quilometragem"), Integer)
                    Else
                        .C250Quilometragem = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C400_ChaveDeAcesso") Is DBNull.Value Then
                        .C400ChaveDeAcesso = CType(dbLogSiTefConvencional.Item("C400_ChaveDeAcesso"), String)
                    Else
                        .C400ChaveDeAcesso = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C806_IcPermiteParcelamento") Is DBNull.Value Then
                        .C806IcPermiteParcelamento = CType(dbLogSiTefConvencional.Item("C806_IcPermiteParcelamento"), Char)
                    Else
                        .C806IcPermiteParcelamento = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        ' The key columns are read back from the row, not copied from the
                        ' arguments. When the DAL matches on only one key, the other property
                        ' takes whatever the row stores.
                        .CdPessoaUsuaria = CType(dbLogSiTefConvencional.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("Ic_Sincronizado") Is DBNull.Value Then
                        ' As in Consultar, a null Ic_Sincronizado becomes Nothing, not an explicit
                        ' False.
                        .IcSincronizado = CType(dbLogSiTefConvencional.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not dbLogSiTefConvencional.Item("No_BDFezAtualizacao") Is DBNull.Value Then
                        .NoBDFezAtualizacao = CType(dbLogSiTefConvencional.Item("No_BDFezAtualizacao"), Integer)
                    Else
                        ' The -1 for null is shared by all four mapping blocks, so a BO from any
                        ' read reports a missing No_BDFezAtualizacao the same way.
                        .NoBDFezAtualizacao = -1.0
                    End If
                    If Not dbLogSiTefConvencional.Item("No_LogSitefConvencional") Is DBNull.Value Then
                        .NoLogSitefConvencional = CType(dbLogSiTefConvencional.Item("No_LogSitefConvencional"), Integer)
                    Else
                        .NoLogSitefConvencional = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("No_TransacaoTEF") Is DBNull.Value Then
                        .NoTransacaoTEF = CType(dbLogSiTefConvencional.Item("No_TransacaoTEF"), Integer)
                    Else
                        .NoTransacaoTEF = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(dbLogSiTefConvencional.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If
        Catch ex As Exception
            ' Rethrows any failure from the guard-free part: the permission check, the DAL call or
            ' a column conversion.
            Throw ex
        Finally
            ' The connection is closed whether a row was found, none was found, or an error
            ' occurred.
            BDados.FecharConexao()
            If dbLogSiTefConvencional IsNot Nothing Then
                dbLogSiTefConvencional.Close()
            End If
        End Try
        ' Nothing when the reader had no row; otherwise the single mapped BO, bound to a BDados
        ' whose connection is now closed.
        Return oLogSiTefConvencional
    End Function


#Region "Métodos Deste BP Internos "

    ''' <summary>
    ''' Same read and mapping as Consultar, except that it never opens or closes BDados. The caller
    ''' must open the connection beforehand and close it afterwards, and only the reader is closed
    ''' here. This suits code that already holds an open connection, such as a BP built with the
    ''' Friend constructor from another object's BancoDeDados.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing, _
            Optional ByVal NoLogSitefConvencional As Integer = Nothing) As List(Of LogSiTefConvencionalBO)
        Dim BD_LogSiTefConvencional As ILogSiTefConvencionalDAL = FabricaDeDados.FabricarLogSiTefConvencionalDAL
        ' Set to Nothing for the same reason as in Consultar, so that Finally skips Close when no
        ' reader was returned.
        Dim dbLogSiTefConvencional As Common.DbDataReader = Nothing
        Dim oLogSiTefConvencional As LogSiTefConvencionalBO
        Dim oListLogSiTefConvencional As New List(Of LogSiTefConvencionalBO)
        Try
            ' The permission check still runs here. Because it reads the user through BDados, it
            ' also depends on the connection the caller has opened.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Same DAL call as Consultar, made on the connection that the caller is responsible
            ' for.
            dbLogSiTefConvencional = BD_LogSiTefConvencional._consultar(BDados, CdPessoaUsuaria, NoLogSitefConvencional)
            ' The loop and the per-row BO creation match Consultar. An empty result gives an empty
            ' list.
            Do While dbLogSiTefConvencional.Read()
                oLogSiTefConvencional = New LogSiTefConvencionalBO(BDados)
                With oLogSiTefConvencional
                    If Not dbLogSiTefConvencional.Item("C000_Header") Is DBNull.Value Then
                        .C000Header = CType(dbLogSiTefConvencional.Item("C000_Header"), String)
                    Else
                        .C000Header = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C001_Identificacao") Is DBNull.Value Then
                        .C001Identificacao = CType(dbLogSiTefConvencional.Item("C001_Identificacao"), Integer)
                    Else
                        .C001Identificacao = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C002_RegistroFiscalVinculado") Is DBNull.Value Then
                        .C002RegistroFiscalVinculado = CType(dbLogSiTefConvencional.Item("C002_RegistroFiscalVinculado"), Integer)
                    Else
                        .C002RegistroFiscalVinculado = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C003_Valor") Is DBNull.Value Then
                        .C003Valor = CType(dbLogSiTefConvencional.Item("C003_Valor"), Decimal)
                    Else
                        .C003Valor = Nothing
                    End If
                    If Not dbLogSiTefConvencional.Item("C004_Moeda") Is DBNull.Value Then
                        .C004Moeda = CType(dbLogSiTefConvencional.Item("C004_Moeda"), Integer)
                    Else
                        .C004Moeda = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C005_Cmc7") Is DBNull.Value Then
                        ' Text columns in this copy follow the same null-to-String.Empty rule as
                        ' in Consultar.
                        .C005Cmc7 = CType(dbLogSiTefConvencional.Item("C005_Cmc7"), String)
                    Else
                        .C005Cmc7 = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C006_TipoPessoa") Is DBNull.Value Then
                        .C006TipoPessoa = CType(dbLogSiTefConvencional.Item("C006_TipoPessoa"), String)
                    Else
                        .C006TipoPessoa = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C007_DocumentoPessoa") Is DBNull.Value Then
                        .C007DocumentoPessoa = CType(dbLogSiTefConvencional.Item("C007_DocumentoPessoa"), String)
                    Else
                        .C007DocumentoPessoa = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C008_DataDoCheque") Is DBNull.Value Then
                        .C008DataDoCheque = CType(dbLogSiTefConvencional.Item("C008_DataDoCheque"), String)
                    Else
                        .C008DataDoCheque = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C009_StatusTransacao") Is DBNull.Value Then
                        .C009StatusTransacao = CType(dbLogSiTefConvencional.Item("C009_StatusTransacao"), String)
                    Else
                        .C009StatusTransacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C010_BinCartao") Is DBNull.Value Then
                        .C010BinCartao = CType(dbLogSiTefConvencional.Item("C010_BinCartao"), Integer)
                    Else
                        .C010BinCartao = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C010_CodBandeira") Is DBNull.Value Then
                        .C010CodBandeira = CType(dbLogSiTefConvencional.Item("C010_CodBandeira"), String)
                    Else
                        .C010CodBandeira = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C010_CodRedeAutorizadora") Is DBNull.Value Then
                        .C010CodRedeAutorizadora = CType(dbLogSiTefConvencional.Item("C010_CodRedeAutorizadora"), String)
                    Else
                        .C010CodRedeAutorizadora = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C010_Rede") Is DBNull.Value Then
                        .C010Rede = CType(dbLogSiTefConvencional.Item("C010_Rede"), String)
                    Else
                        .C010Rede = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C011_TipoTransacao") Is DBNull.Value Then
                        .C011TipoTransacao = CType(dbLogSiTefConvencional.Item("C011_TipoTransacao"), Integer)
                    Else
                        .C011TipoTransacao = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C012_NumeroTransacao") Is DBNull.Value Then
                        .C012NumeroTransacao = CType(dbLogSiTefConvencional.Item("C012_NumeroTransacao"), Integer)
                    Else
                        .C012NumeroTransacao = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C013_CodigoAutorizacao") Is DBNull.Value Then
                        .C013CodigoAutorizacao = CType(dbLogSiTefConvencional.Item("C013_CodigoAutorizacao"), String)
                    Else
                        .C013CodigoAutorizacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C015_DataTransacaoHost") Is DBNull.Value Then
                        .C015DataTransacaoHost = CType(dbLogSiTefConvencional.Item("C015_DataTransacaoHost"), String)
                    Else
                        .C015DataTransacaoHost = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C017_TipoParcelamento") Is DBNull.Value Then
                        .C017TipoParcelamento = CType(dbLogSiTefConvencional.Item("C017_TipoParcelamento"), Integer)
                    Else
                        .C017TipoParcelamento = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C018_QuantidadeParcelas") Is DBNull.Value Then
                        .C018QuantidadeParcelas = CType(dbLogSiTefConvencional.Item("C018_QuantidadeParcelas"), Integer)
                    Else
                        .C018QuantidadeParcelas = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C019_DataParcelaTransacao") Is DBNull.Value Then
                        .C019DataParcelaTransacao = CType(dbLogSiTefConvencional.Item("C019_DataParcelaTransacao"), String)
                    Else
                        .C019DataParcelaTransacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C020_ValorParcela") Is DBNull.Value Then
                        .C020ValorParcela = CType(dbLogSiTefConvencional.Item("C020_ValorParcela"), String)
                    Else
                        .C020ValorParcela = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C022_DataTransacao") Is DBNull.Value Then
                        ' Dates and times stay as strings here too, so callers compare or parse
                        ' them themselves.
                        .C022DataTransacao = CType(dbLogSiTefConvencional.Item("C022_DataTransacao"), String)
                    Else
                        .C022DataTransacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C023_HoraTransacao") Is DBNull.Value Then
                        .C023HoraTransacao = CType(dbLogSiTefConvencional.Item("C023_HoraTransacao"), String)
                    Else
                        .C023HoraTransacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C025_NumeroTransacaoCancelada") Is DBNull.Value Then
                        .C025NumeroTransacaoCancelada = CType(dbLogSiTefConvencional.Item("C025_NumeroTransacaoCancelada"), String)
                    Else
                        .C025NumeroTransacaoCancelada = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C026_DataHoraTransacaoCancelada") Is DBNull.Value Then
                        .C026DataHoraTransacaoCancelada = CType(dbLogSiTefConvencional.Item("C026_DataHoraTransacaoCancelada"), String)
                    Else
                        .C026DataHoraTransacaoCancelada = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C027_Finalizacao") Is DBNull.Value Then
                        .C027Finalizacao = CType(dbLogSiTefConvencional.Item("C027_Finalizacao"), String)
                    Else
                        .C027Finalizacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C030_TextoEspecialOperador") Is DBNull.Value Then
                        .C030TextoEspecialOperador = CType(dbLogSiTefConvencional.Item("C030_TextoEspecialOperador"), String)
                    Else
                        .C030TextoEspecialOperador = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C032_Autenticacao") Is DBNull.Value Then
                        .C032Autenticacao = CType(dbLogSiTefConvencional.Item("C032_Autenticacao"), String)
                    Else
                        .C032Autenticacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C033_Banco") Is DBNull.Value Then
                        .C033Banco = CType(dbLogSiTefConvencional.Item("C033_Banco"), String)
                    Else
                        .C033Banco = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C034_Agencia") Is DBNull.Value Then
                        ' The Char conversions match those in Consultar and Obter, including
                        ' String.Empty for null.
                        .C034Agencia = CType(dbLogSiTefConvencional.Item("C034_Agencia"), Char)
                    Else
                        .C034Agencia = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C035_AgenciaDC") Is DBNull.Value Then
                        .C035AgenciaDC = CType(dbLogSiTefConvencional.Item("C035_AgenciaDC"), Char)
                    Else
                        .C035AgenciaDC = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C036_ContaCorrente") Is DBNull.Value Then
                        .C036ContaCorrente = CType(dbLogSiTefConvencional.Item("C036_ContaCorrente"), Char)
                    Else
                        .C036ContaCorrente = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C037_ContaCorrenteDC") Is DBNull.Value Then
                        .C037ContaCorrenteDC = CType(dbLogSiTefConvencional.Item("C037_ContaCorrenteDC"), Char)
                    Else
                        .C037ContaCorrenteDC = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C038_NumeroDoCheque") Is DBNull.Value Then
                        .C038NumeroDoCheque = CType(dbLogSiTefConvencional.Item("C038_NumeroDoCheque"), Char)
                    Else
                        .C038NumeroDoCheque = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C039_NumeroDoChequeDC") Is DBNull.Value Then
                        .C039NumeroDoChequeDC = CType(dbLogSiTefConvencional.Item("C039_NumeroDoChequeDC"), Char)
                    Else
                        .C039NumeroDoChequeDC = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C040_DataExpiraPreAutorizacao") Is DBNull.Value Then
                        .C040DataExpiraPreAutorizacao = CType(dbLogSiTefConvencional.Item("C040_DataExpiraPreAutorizacao"), String)
                    Else
                        .C040DataExpiraPreAutorizacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C042_CodCompensacao") Is DBNull.Value Then
                        .C042CodCompensacao = CType(dbLogSiTefConvencional.Item("C042_CodCompensacao"), String)
                    Else
                        .C042CodCompensacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C043_NumeroTransacaoSitef") Is DBNull.Value Then
                        .C043NumeroTransacaoSitef = CType(dbLogSiTefConvencional.Item("C043_NumeroTransacaoSitef"), Integer)
                    Else
                        .C043NumeroTransacaoSitef = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C047_CodResposta") Is DBNull.Value Then
                        .C047CodResposta = CType(dbLogSiTefConvencional.Item("C047_CodResposta"), String)
                    Else
                        .C047CodResposta = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C051_CodRespostaExtendido") Is DBNull.Value Then
                        .C051CodRespostaExtendido = CType(dbLogSiTefConvencional.Item("C051_CodRespostaExtendido"), String)
                    Else
                        .C051CodRespostaExtendido = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C150_CodEstabelecimento") Is DBNull.Value Then
                        .C150CodEstabelecimento = CType(dbLogSiTefConvencional.Item("C150_CodEstabelecimento"), Char)
                    Else
                        .C150CodEstabelecimento = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C170_NumeroTransacaoHost") Is DBNull.Value Then
                        .C170NumeroTransacaoHost = CType(dbLogSiTefConvencional.Item("C170_NumeroTransacaoHost"), Integer)
                    Else
                        .C170NumeroTransacaoHost = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C171_NumeroTransacaoSitef") Is DBNull.Value Then
                        .C171NumeroTransacaoSitef = CType(dbLogSiTefConvencional.Item("C171_NumeroTransacaoSitef"), Integer)
                    Else
                        .C171NumeroTransacaoSitef = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C172_CodAutorizacaoHost") Is DBNull.Value Then
                        .C172CodAutorizacaoHost = CType(dbLogSiTefConvencional.Item("C172_CodAutorizacaoHost"), String)
                    Else
                        .C172CodAutorizacaoHost = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C173_NomeProdutoRede") Is DBNull.Value Then
                        .C173NomeProdutoRede = CType(dbLogSiTefConvencional.Item("C173_NomeProdutoRede"), String)
                    Else
                        .C173NomeProdutoRede = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C174_CodRedeAutorizadora") Is DBNull.Value Then
                        .C174CodRedeAutorizadora = CType(dbLogSiTefConvencional.Item("C174_CodRedeAutorizadora"), String)
                    Else
                        .C174CodRedeAutorizadora = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C204_DataEmissaoCupom") Is DBNull.Value Then
                        .C204DataEmissaoCupom = CType(dbLogSiTefConvencional.Item("C204_DataEmissaoCupom"), String)
                    Else
                        .C204DataEmissaoCupom = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C204_NumeroCupom") Is DBNull.Value Then
                        .C204NumeroCupom = CType(dbLogSiTefConvencional.Item("C204_NumeroCupom"), Integer)
                    Else
                        .C204NumeroCupom = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C210_HoraCupomFiscal") Is DBNull.Value Then
                        .C210HoraCupomFiscal = CType(dbLogSiTefConvencional.Item("C210_HoraCupomFiscal"), String)
                    Else
                        .C210HoraCupomFiscal = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C250_CodProduto") Is DBNull.Value Then
                        ' The C250 group keeps the same type-by-type null defaults as in
                        ' Consultar.
                        .C250CodProduto = CType(dbLogSiTefConvencional.Item("C250_CodProduto"), Integer)
                    Else
                        .C250CodProduto = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C250_LitrosCombustivel") Is DBNull.Value Then
                        .C250LitrosCombustivel = CType(dbLogSiTefConvencional.Item("C250_LitrosCombustivel"), Char)
                    Else
                        .C250LitrosCombustivel = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C250_MatriculaMotorista") Is DBNull.Value Then
                        .C250MatriculaMotorista = CType(dbLogSiTefConvencional.Item("C250_MatriculaMotorista"), Integer)
                    Else
                        .C250MatriculaMotorista = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C250_Placa") Is DBNull.Value Then
                        .C250Placa = CType(dbLogSiTefConvencional.Item("C250_Placa"), String)
                    Else
                        .C250Placa = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C250_Quilometragem") Is DBNull.Value Then
                        .C250Quilometragem = CType(dbLogSiTefConvencional.Item("C250_Quilometragem"), Integer)
                    Else
                        .C250Quilometragem = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C400_ChaveDeAcesso") Is DBNull.Value Then
                        .C400ChaveDeAcesso = CType(dbLogSiTefConvencional.Item("C400_ChaveDeAcesso"), String)
                    Else
                        .C400ChaveDeAcesso = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C806_IcPermiteParcelamento") Is DBNull.Value Then
                        .C806IcPermiteParcelamento = CType(dbLogSiTefConvencional.Item("C806_IcPermiteParcelamento"), Char)
                    Else
                        .C806IcPermiteParcelamento = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CType(dbLogSiTefConvencional.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(dbLogSiTefConvencional.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not dbLogSiTefConvencional.Item("No_BDFezAtualizacao") Is DBNull.Value Then
                        ' -1 for a null No_BDFezAtualizacao, as in the other three mapping blocks.
                        .NoBDFezAtualizacao = CType(dbLogSiTefConvencional.Item("No_BDFezAtualizacao"), Integer)
                    Else
                        .NoBDFezAtualizacao = -1.0
                    End If
                    If Not dbLogSiTefConvencional.Item("No_LogSitefConvencional") Is DBNull.Value Then
                        .NoLogSitefConvencional = CType(dbLogSiTefConvencional.Item("No_LogSitefConvencional"), Integer)
                    Else
                        .NoLogSitefConvencional = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("No_TransacaoTEF") Is DBNull.Value Then
                        .NoTransacaoTEF = CType(dbLogSiTefConvencional.Item("No_TransacaoTEF"), Integer)
                    Else
                        .NoTransacaoTEF = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(dbLogSiTefConvencional.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' Each BO is added only once all its columns are set, so a failed conversion adds
                ' nothing for that row.
                oListLogSiTefConvencional.Add(oLogSiTefConvencional)
            Loop
        Catch ex As Exception
            ' Failures go to the caller, who still owns the open connection and must close it.
            Throw ex
        Finally
            ' Only the reader is closed; the connection belongs to the caller and stays open after
            ' this method returns.
            If dbLogSiTefConvencional IsNot Nothing Then
                dbLogSiTefConvencional.Close()
            End If
        End Try
        ' An empty list when there were no rows; this method never returns Nothing.
        Return oListLogSiTefConvencional
    End Function

    ''' <summary>
    ''' Single-row counterpart of _consultar. It has the same key guard as Obter and the same
    ''' first-row mapping, but opens and closes no connection, so the caller must have BDados open.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, _
                      ByRef NoLogSitefConvencional As Integer) As LogSiTefConvencionalBO
        ' Same guard as Obter: both keys 0 throw a plain Exception before the permission check, so
        ' no database call is made.
        If CdPessoaUsuaria = 0 And NoLogSitefConvencional = 0 Then
            Throw New Exception("Erro na consulta da LogSiTefConvencional, não foi informado o código para pesquisa")
        End If
        Dim BD_LogSiTefConvencional As ILogSiTefConvencionalDAL = FabricaDeDados.FabricarLogSiTefConvencionalDAL
        ' Starts as Nothing, which the Finally test relies on if the permission check or the DAL
        ' call throws.
        Dim dbLogSiTefConvencional As DbDataReader
        ' Remains Nothing when no row is read; that is the value returned for no match.
        Dim oLogSiTefConvencional As LogSiTefConvencionalBO = Nothing
        Try
            ' The permission check uses the caller's open connection to look up the user.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dbLogSiTefConvencional = BD_LogSiTefConvencional._obter(BDados, CdPessoaUsuaria, NoLogSitefConvencional)
            ' Only the first row is mapped, as in Obter.
            If dbLogSiTefConvencional.Read() Then
                oLogSiTefConvencional = New LogSiTefConvencionalBO(BDados)
                With oLogSiTefConvencional
                    If Not dbLogSiTefConvencional.Item("C000_Header") Is DBNull.Value Then
                        .C000Header = CType(dbLogSiTefConvencional.Item("C000_Header"), String)
                    Else
                        .C000Header = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C001_Identificacao") Is DBNull.Value Then
                        .C001Identificacao = CType(dbLogSiTefConvencional.Item("C001_Identificacao"), Integer)
                    Else
                        .C001Identificacao = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C002_RegistroFiscalVinculado") Is DBNull.Value Then
                        .C002RegistroFiscalVinculado = CType(dbLogSiTefConvencional.Item("C002_RegistroFiscalVinculado"), Integer)
                    Else
                        .C002RegistroFiscalVinculado = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C003_Valor") Is DBNull.Value Then
                        ' Decimal conversion with Nothing for null, as in the other mapping
                        ' blocks.
                        .C003Valor = CType(dbLogSiTefConvencional.Item("C003_Valor"), Decimal)
                    Else
                        .C003Valor = Nothing
                    End If
                    If Not dbLogSiTefConvencional.Item("C004_Moeda") Is DBNull.Value Then
                        .C004Moeda = CType(dbLogSiTefConvencional.Item("C004_Moeda"), Integer)
                    Else
                        .C004Moeda = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C005_Cmc7") Is DBNull.Value Then
                        .C005Cmc7 = CType(dbLogSiTefConvencional.Item("C005_Cmc7"), String)
                    Else
                        .C005Cmc7 = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C006_TipoPessoa") Is DBNull.Value Then
                        .C006TipoPessoa = CType(dbLogSiTefConvencional.Item("C006_TipoPessoa"), String)
                    Else
                        .C006TipoPessoa = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C007_DocumentoPessoa") Is DBNull.Value Then
                        .C007DocumentoPessoa = CType(dbLogSiTefConvencional.Item("C007_DocumentoPessoa"), String)
                    Else
                        .C007DocumentoPessoa = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C008_DataDoCheque") Is DBNull.Value Then
                        .C008DataDoCheque = CType(dbLogSiTefConvencional.Item("C008_DataDoCheque"), String)
                    Else
                        .C008DataDoCheque = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C009_StatusTransacao") Is DBNull.Value Then
                        .C009StatusTransacao = CType(dbLogSiTefConvencional.Item("C009_StatusTransacao"), String)
                    Else
                        .C009StatusTransacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C010_BinCartao") Is DBNull.Value Then
                        .C010BinCartao = CType(dbLogSiTefConvencional.Item("C010_BinCartao"), Integer)
                    Else
                        .C010BinCartao = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C010_CodBandeira") Is DBNull.Value Then
                        .C010CodBandeira = CType(dbLogSiTefConvencional.Item("C010_CodBandeira"), String)
                    Else
                        .C010CodBandeira = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C010_CodRedeAutorizadora") Is DBNull.Value Then
                        .C010CodRedeAutorizadora = CType(dbLogSiTefConvencional.Item("C010_CodRedeAutorizadora"), String)
                    Else
                        .C010CodRedeAutorizadora = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C010_Rede") Is DBNull.Value Then
                        .C010Rede = CType(dbLogSiTefConvencional.Item("C010_Rede"), String)
                    Else
                        .C010Rede = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C011_TipoTransacao") Is DBNull.Value Then
                        .C011TipoTransacao = CType(dbLogSiTefConvencional.Item("C011_TipoTransacao"), Integer)
                    Else
                        .C011TipoTransacao = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C012_NumeroTransacao") Is DBNull.Value Then
                        .C012NumeroTransacao = CType(dbLogSiTefConvencional.Item("C012_NumeroTransacao"), Integer)
                    Else
                        .C012NumeroTransacao = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C013_CodigoAutorizacao") Is DBNull.Value Then
                        .C013CodigoAutorizacao = CType(dbLogSiTefConvencional.Item("C013_CodigoAutorizacao"), String)
                    Else
                        .C013CodigoAutorizacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C015_DataTransacaoHost") Is DBNull.Value Then
                        .C015DataTransacaoHost = CType(dbLogSiTefConvencional.Item("C015_DataTransacaoHost"), String)
                    Else
                        .C015DataTransacaoHost = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C017_TipoParcelamento") Is DBNull.Value Then
                        .C017TipoParcelamento = CType(dbLogSiTefConvencional.Item("C017_TipoParcelamento"), Integer)
                    Else
                        .C017TipoParcelamento = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C018_QuantidadeParcelas") Is DBNull.Value Then
                        .C018QuantidadeParcelas = CType(dbLogSiTefConvencional.Item("C018_QuantidadeParcelas"), Integer)
                    Else
                        .C018QuantidadeParcelas = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C019_DataParcelaTransacao") Is DBNull.Value Then
                        .C019DataParcelaTransacao = CType(dbLogSiTefConvencional.Item("C019_DataParcelaTransacao"), String)
                    Else
                        .C019DataParcelaTransacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C020_ValorParcela") Is DBNull.Value Then
                        .C020ValorParcela = CType(dbLogSiTefConvencional.Item("C020_ValorParcela"), String)
                    Else
                        .C020ValorParcela = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C022_DataTransacao") Is DBNull.Value Then
                        .C022DataTransacao = CType(dbLogSiTefConvencional.Item("C022_DataTransacao"), String)
                    Else
                        .C022DataTransacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C023_HoraTransacao") Is DBNull.Value Then
                        .C023HoraTransacao = CType(dbLogSiTefConvencional.Item("C023_HoraTransacao"), String)
                    Else
                        .C023HoraTransacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C025_NumeroTransacaoCancelada") Is DBNull.Value Then
                        .C025NumeroTransacaoCancelada = CType(dbLogSiTefConvencional.Item("C025_NumeroTransacaoCancelada"), String)
                    Else
                        .C025NumeroTransacaoCancelada = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C026_DataHoraTransacaoCancelada") Is DBNull.Value Then
                        .C026DataHoraTransacaoCancelada = CType(dbLogSiTefConvencional.Item("C026_DataHoraTransacaoCancelada"), String)
                    Else
                        .C026DataHoraTransacaoCancelada = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C027_Finalizacao") Is DBNull.Value Then
                        .C027Finalizacao = CType(dbLogSiTefConvencional.Item("C027_Finalizacao"), String)
                    Else
                        .C027Finalizacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C030_TextoEspecialOperador") Is DBNull.Value Then
                        .C030TextoEspecialOperador = CType(dbLogSiTefConvencional.Item("C030_TextoEspecialOperador"), String)
                    Else
                        .C030TextoEspecialOperador = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C032_Autenticacao") Is DBNull.Value Then
                        .C032Autenticacao = CType(dbLogSiTefConvencional.Item("C032_Autenticacao"), String)
                    Else
                        .C032Autenticacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C033_Banco") Is DBNull.Value Then
                        .C033Banco = CType(dbLogSiTefConvencional.Item("C033_Banco"), String)
                    Else
                        .C033Banco = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C034_Agencia") Is DBNull.Value Then
                        ' Char conversions with String.Empty for null, matching the other three
                        ' blocks.
                        .C034Agencia = CType(dbLogSiTefConvencional.Item("C034_Agencia"), Char)
                    Else
                        .C034Agencia = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C035_AgenciaDC") Is DBNull.Value Then
                        .C035AgenciaDC = CType(dbLogSiTefConvencional.Item("C035_AgenciaDC"), Char)
                    Else
                        .C035AgenciaDC = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C036_ContaCorrente") Is DBNull.Value Then
                        .C036ContaCorrente = CType(dbLogSiTefConvencional.Item("C036_ContaCorrente"), Char)
                    Else
                        .C036ContaCorrente = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C037_ContaCorrenteDC") Is DBNull.Value Then
                        .C037ContaCorrenteDC = CType(dbLogSiTefConvencional.Item("C037_ContaCorrenteDC"), Char)
                    Else
                        .C037ContaCorrenteDC = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C038_NumeroDoCheque") Is DBNull.Value Then
                        .C038NumeroDoCheque = CType(dbLogSiTefConvencional.Item("C038_NumeroDoCheque"), Char)
                    Else
                        .C038NumeroDoCheque = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C039_NumeroDoChequeDC") Is DBNull.Value Then
                        .C039NumeroDoChequeDC = CType(dbLogSiTefConvencional.Item("C039_NumeroDoChequeDC"), Char)
                    Else
                        .C039NumeroDoChequeDC = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C040_DataExpiraPreAutorizacao") Is DBNull.Value Then
                        .C040DataExpiraPreAutorizacao = CType(dbLogSiTefConvencional.Item("C040_DataExpiraPreAutorizacao"), String)
                    Else
                        .C040DataExpiraPreAutorizacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C042_CodCompensacao") Is DBNull.Value Then
                        .C042CodCompensacao = CType(dbLogSiTefConvencional.Item("C042_CodCompensacao"), String)
                    Else
                        .C042CodCompensacao = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C043_NumeroTransacaoSitef") Is DBNull.Value Then
                        .C043NumeroTransacaoSitef = CType(dbLogSiTefConvencional.Item("C043_NumeroTransacaoSitef"), Integer)
                    Else
                        .C043NumeroTransacaoSitef = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C047_CodResposta") Is DBNull.Value Then
                        .C047CodResposta = CType(dbLogSiTefConvencional.Item("C047_CodResposta"), String)
                    Else
                        .C047CodResposta = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C051_CodRespostaExtendido") Is DBNull.Value Then
                        .C051CodRespostaExtendido = CType(dbLogSiTefConvencional.Item("C051_CodRespostaExtendido"), String)
                    Else
                        .C051CodRespostaExtendido = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C150_CodEstabelecimento") Is DBNull.Value Then
                        .C150CodEstabelecimento = CType(dbLogSiTefConvencional.Item("C150_CodEstabelecimento"), Char)
                    Else
                        .C150CodEstabelecimento = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C170_NumeroTransacaoHost") Is DBNull.Value Then
                        .C170NumeroTransacaoHost = CType(dbLogSiTefConvencional.Item("C170_NumeroTransacaoHost"), Integer)
                    Else
                        .C170NumeroTransacaoHost = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C171_NumeroTransacaoSitef") Is DBNull.Value Then
                        .C171NumeroTransacaoSitef = CType(dbLogSiTefConvencional.Item("C171_NumeroTransacaoSitef"), Integer)
                    Else
                        .C171NumeroTransacaoSitef = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C172_CodAutorizacaoHost") Is DBNull.Value Then
                        .C172CodAutorizacaoHost = CType(dbLogSiTefConvencional.Item("C172_CodAutorizacaoHost"), String)
                    Else
                        .C172CodAutorizacaoHost = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C173_NomeProdutoRede") Is DBNull.Value Then
                        .C173NomeProdutoRede = CType(dbLogSiTefConvencional.Item("C173_NomeProdutoRede"), String)
                    Else
                        .C173NomeProdutoRede = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C174_CodRedeAutorizadora") Is DBNull.Value Then
                        .C174CodRedeAutorizadora = CType(dbLogSiTefConvencional.Item("C174_CodRedeAutorizadora"), String)
                    Else
                        .C174CodRedeAutorizadora = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C204_DataEmissaoCupom") Is DBNull.Value Then
                        .C204DataEmissaoCupom = CType(dbLogSiTefConvencional.Item("C204_DataEmissaoCupom"), String)
                    Else
                        .C204DataEmissaoCupom = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C204_NumeroCupom") Is DBNull.Value Then
                        .C204NumeroCupom = CType(dbLogSiTefConvencional.Item("C204_NumeroCupom"), Integer)
                    Else
                        .C204NumeroCupom = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C210_HoraCupomFiscal") Is DBNull.Value Then
                        .C210HoraCupomFiscal = CType(dbLogSiTefConvencional.Item("C210_HoraCupomFiscal"), String)
                    Else
                        .C210HoraCupomFiscal = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C250_CodProduto") Is DBNull.Value Then
                        .C250CodProduto = CType(dbLogSiTefConvencional.Item("C250_CodProduto"), Integer)
                    Else
                        .C250CodProduto = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C250_LitrosCombustivel") Is DBNull.Value Then
                        .C250LitrosCombustivel = CType(dbLogSiTefConvencional.Item("C250_LitrosCombustivel"), Char)
                    Else
                        .C250LitrosCombustivel = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C250_MatriculaMotorista") Is DBNull.Value Then
                        .C250MatriculaMotorista = CType(dbLogSiTefConvencional.Item("C250_MatriculaMotorista"), Integer)
                    Else
                        .C250MatriculaMotorista = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C250_Placa") Is DBNull.Value Then
                        .C250Placa = CType(dbLogSiTefConvencional.Item("C250_Placa"), String)
                    Else
                        .C250Placa = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C250_Quilometragem") Is DBNull.Value Then
                        .C250Quilometragem = CType(dbLogSiTefConvencional.Item("C250_Quilometragem"), Integer)
                    Else
                        .C250Quilometragem = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("C400_ChaveDeAcesso") Is DBNull.Value Then
                        .C400ChaveDeAcesso = CType(dbLogSiTefConvencional.Item("C400_ChaveDeAcesso"), String)
                    Else
                        .C400ChaveDeAcesso = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("C806_IcPermiteParcelamento") Is DBNull.Value Then
                        .C806IcPermiteParcelamento = CType(dbLogSiTefConvencional.Item("C806_IcPermiteParcelamento"), Char)
                    Else
                        .C806IcPermiteParcelamento = String.Empty
                    End If
                    If Not dbLogSiTefConvencional.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CType(dbLogSiTefConvencional.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(dbLogSiTefConvencional.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not dbLogSiTefConvencional.Item("No_BDFezAtualizacao") Is DBNull.Value Then
                        ' No_BDFezAtualizacao again maps null to -1, unlike every other numeric
                        ' column.
                        .NoBDFezAtualizacao = CType(dbLogSiTefConvencional.Item("No_BDFezAtualizacao"), Integer)
                    Else
                        .NoBDFezAtualizacao = -1.0
                    End If
                    If Not dbLogSiTefConvencional.Item("No_LogSitefConvencional") Is DBNull.Value Then
                        .NoLogSitefConvencional = CType(dbLogSiTefConvencional.Item("No_LogSitefConvencional"), Integer)
                    Else
                        .NoLogSitefConvencional = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("No_TransacaoTEF") Is DBNull.Value Then
                        .NoTransacaoTEF = CType(dbLogSiTefConvencional.Item("No_TransacaoTEF"), Integer)
                    Else
                        .NoTransacaoTEF = 0.0
                    End If
                    If Not dbLogSiTefConvencional.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(dbLogSiTefConvencional.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed; the connection stays open for the caller.
            If dbLogSiTefConvencional IsNot Nothing Then
                dbLogSiTefConvencional.Close()
            End If
        End Try
        ' Nothing when no row matched; otherwise a BO bound to the caller's BDados.
        Return oLogSiTefConvencional
    End Function

#End Region
    ''' <summary>
    ''' Saves, inside one new transaction, each BO in the list whose FoiAtualizado() is True; BOs
    ''' that report no change are skipped without touching the database. For example, in a list of
    ''' four BOs where two report changes, _salvar runs twice. An empty list completes the
    ''' transaction with no writes.
    ''' </summary>
    Public Sub Salvar(ByRef LogSiTefConvencionalBO As List(Of LogSiTefConvencionalBO))
        Try
            ' The connection is opened here only for the permission check, which reads the user
            ' through BDados.
            BDados.AbrirConexao()
            ' The "Alterar" permission name covers saving; there is no separate name for Salvar.
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closed before the TransactionScope so that the next open happens while the scope is
            ' active. A connection already open when the scope starts would not be opened again
            ' inside it.
            BDados.FecharConexao()
            ' RequiresNew starts a transaction of its own even when the caller is already inside
            ' one, so these writes commit or roll back apart from any outer transaction.
            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                ' Opened inside the scope so that the writes below run while the new transaction
                ' is current.
                BDados.AbrirConexao()
                For Each oLogSiTefConvencional As LogSiTefConvencionalBO In LogSiTefConvencionalBO
                    ' FoiAtualizado decides which BOs are written. It is asked of each BO as it
                    ' stands when the loop reaches it.
                    If oLogSiTefConvencional.FoiAtualizado() Then
                        ' Each BO is pointed at this BP's BDados before saving, so BOs read by
                        ' another BP or built with another BancoDeDados still write through the
                        ' connection opened in this scope.
                        oLogSiTefConvencional.DefinirBDados(BDados)
                        ' How each BO is written is decided by its own _salvar; this method only
                        ' supplies the connection, the transaction and the filtering.
                        oLogSiTefConvencional._salvar()
                    End If
                Next
                ' Complete is reached only after every selected BO has saved. If any _salvar
                ' throws, the Using block disposes the scope without Complete, and the transaction
                ' is rolled back rather than committed.
                transacao.Complete()
            End Using
        Catch ex As Exception
            ' The failure, whether from the permission check or from a save, goes to the caller
            ' after the scope has been disposed.
            Throw ex
        Finally
            ' Closes the connection opened inside the scope, after the Using block has ended, on
            ' success and on failure.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Saves one BO in its own new transaction. Unlike the list overload, it does not ask
    ''' FoiAtualizado and always calls _salvar.
    ''' </summary>
    Public Sub Salvar(ByRef LogSiTefConvencionalBO As LogSiTefConvencionalBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closed after the check so that it can be reopened inside the new scope, as in the
            ' list overload.
            BDados.FecharConexao()
            ' A new transaction even if the caller is already in one, so this single save commits
            ' independently.
            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' The BO is bound to this BP's BDados before it writes, whichever BancoDeDados it
                ' held before.
                LogSiTefConvencionalBO.DefinirBDados(BDados)
                LogSiTefConvencionalBO._salvar()
                ' Not reached if _salvar throws, in which case the scope is disposed and its
                ' transaction rolled back.
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope is disposed and closes the connection on every path.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns a new, empty BO bound to BDados after an "Alterar" permission check; Novo has no
    ''' permission name of its own. The Return inside Try still runs Finally, so the connection is
    ''' closed before the caller gets the BO. The BO is written later through Incluir, Alterar or
    ''' Salvar, which set BDados again.
    ''' </summary>
    Public Function Novo() As LogSiTefConvencionalBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The BO is created without reading the database, so its fields start from whatever
            ' defaults its constructor gives.
            Return New LogSiTefConvencionalBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection after the Return value has been computed, before control
            ' reaches the caller.
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one BO and returns the Integer that its _incluir gives back. It runs under the
    ''' "Incluir" permission and without a TransactionScope, so the insert joins whatever ambient
    ''' transaction, if any, surrounds the call.
    ''' </summary>
    Public Function Incluir(ByRef LogSiTefConvencional As LogSiTefConvencionalBO) As Integer
        Try
            BDados.AbrirConexao()
            ' "Incluir" is the only permission name used for inserting; the list and single saves
            ' use "Alterar".
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' Binds the BO to this BP's open connection before the insert.
            LogSiTefConvencional.DefinirBDados(BDados)
            ' The Finally block runs after _incluir returns, so its result is handed back with the
            ' connection already closed.
            Return LogSiTefConvencional._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Changes one BO through its _alterar under the "Alterar" permission. There is no
    ''' TransactionScope and no FoiAtualizado check, so the change is sent even when the BO reports
    ''' nothing changed.
    ''' </summary>
    Public Sub Alterar(ByRef LogSiTefConvencional As LogSiTefConvencionalBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' Binds the BO to this BP's BDados, opened just above, so _alterar writes through it.
            LogSiTefConvencional.DefinirBDados(BDados)
            LogSiTefConvencional._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection on success and failure.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every BO in the list inside one new transaction, with no FoiAtualizado filter. If
    ''' any _excluir throws, Complete is not reached and the transaction is rolled back. An empty
    ''' list completes with no deletes.
    ''' </summary>
    Public Sub Excluir(ByRef LogSiTefConvencionalBO As List(Of LogSiTefConvencionalBO), Optional ByVal IcSincronizando As Boolean = False)

        Try
            ' Opened only for the "Excluir" permission check and then closed, so that the deletes
            ' can reopen it inside the scope.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            ' RequiresNew keeps these deletes in a transaction separate from any one the caller is
            ' running.
            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each oLogSiTefConvencional As LogSiTefConvencionalBO In LogSiTefConvencionalBO
                    ' Each BO is bound to the connection opened inside the scope, whatever BDados
                    ' it carried before.
                    oLogSiTefConvencional.DefinirBDados(BDados)
                    oLogSiTefConvencional._excluir()
                Next
                ' Reached only when every BO in the list has been deleted without error.
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection after the Using block, on every path.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one BO in its own new transaction, under the "Excluir" permission.
    ''' </summary>
    Public Sub Excluir(ByRef LogSiTefConvencionalBO As LogSiTefConvencionalBO, Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            ' Closed so that the open inside the scope below starts the connection while the new
            ' transaction is active.
            BDados.FecharConexao()
            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' Binds the BO to this BP's connection before _excluir runs.
                LogSiTefConvencionalBO.DefinirBDados(BDados)
                LogSiTefConvencionalBO._excluir()
                ' Commits only if _excluir returned normally; otherwise disposal rolls the
                ' transaction back.
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection on success and failure alike.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Decides whether the operation named by dsMetodo may run. The five names Consultar, Incluir,
    ''' Alterar, Excluir and Imprimir all return True, and any other name throws
    ''' ErroGenericoException containing the name. The method therefore never returns False: it
    ''' either returns True or throws. A name that is not listed, such as "Salvar", fails at run
    ''' time instead of being refused quietly. It also reads through BDados, so its callers open the
    ''' connection before calling it.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        ' Starts as False, but every listed case sets it to True and the Else branch throws, so
        ' the starting value is never returned.
        Dim liberado As Boolean = False

        'Verificar se usuário existe na base de dados
        Dim oUsuario As UsuarioBO = Contexto._obterUsuario(_usuarioVO, BDados)

        ' Compares dsMetodo against the literal names used by the public methods above. A new
        ' operation needs its name added here, or it will throw.
        Select Case dsMetodo
            Case "Consultar"
                liberado = True
            Case "Incluir"

                liberado = True

            Case "Alterar"

                liberado = True

            Case "Excluir"

                liberado = True
            Case "Imprimir"

                liberado = True
            Case Else
                ' The message joins the name with the support text. For example, dsMetodo "Salvar"
                ' gives "O usuário não tem permissão para modulo  : Salvar procure o suporte
                ' técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select
        ' True for every listed name, since each unlisted name has already thrown.
        Return liberado
    End Function


    ''' <summary>
    ''' Handlers receive a single text argument, DsAndamento.
    ''' </summary>
    Public Event AndamentoLogSiTefConvencional(ByVal DsAndamento As String)

End Class
