' Holds one row of the LogNtkConvencional table in memory as typed properties and moves it to and
' from the database through an ILogNtkConvencionalDAL from FabricaDeDados. Each column setter
' raises a dirty flag only when the value really changes, and _consultar clears that flag after
' loading a row by CdPessoaUsuaria and NoLogNtkConvencional. _salvar picks _incluir or _alterar
' from NoEdicaoObjeto, or asks the data layer whether the key exists. Before an update, _validar
' compares the stored checksum with the one held here. _alterar then reloads a clone and skips the
' write when nothing differs. The BancoDeDados given to the constructor or to DefinirBDados is
' passed to every data-layer call.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

''' <summary>
''' The constructor is Friend, so only code in this assembly can create instances, and the same
''' holds for the persistence methods whose names start with an underscore.
''' </summary>
Public Class LogNtkConvencionalBO
    

    Private _conexao As DbConnection

    ''' <summary>
    ''' Column values, one field per column read in _consultar; for example _c000Comando is loaded
    ''' from C000_Comando. Integer fields start at 0 and string fields at Nothing until they are
    ''' set, loaded or reset by Limpar.
    ''' </summary>
    Private _c000Comando As String
    Private _c001Identificacao As Integer
    Private _c002DocumentoFiscal As Integer
    Private _c003ValorTotal As Integer
    Private _c004TipoMoeda As Integer
    Private _c007IdentificacaoCliente As String
    Private _c009StatusTransacao As String
    Private _c010RedeAdquirente As String
    Private _c011TipoTransacao As Integer
    Private _c012NSURedeAdquirente As String
    Private _c013CodigoAutorizacao As String
    Private _c017TipoParcelamento As Integer
    Private _c018NoParcelas As Integer
    Private _c022DataComprovante As String
    Private _c023HoraComprovante As String
    Private _c025NSUOriginal As String
    Private _c026DataTransacaoOriginal As String
    Private _c027CodControlePayGo As String
    Private _c030MensagemOperador As String
    Private _c040NomeCartaoAdm As String
    Private _c706CapacidadeAutomacao As Integer
    Private _c707ValorOriginal As Integer
    Private _c708ValorTroco As Integer
    Private _c709ValorDesconto As Integer
    Private _c716NomeEmpresaAutomacao As String
    Private _c717DataHoraCupomFiscal As String
    Private _c718NoTerminal As String
    Private _c719CodEstabelecimento As String
    Private _c729StatusConfirmacaoTransacao As Integer
    Private _c730Operacao As Integer
    Private _c731TipoCartao As Integer
    Private _c732TipoFinanciamento As Integer
    Private _c733VersaoInterface As Integer
    Private _c735NomeAplicacaoAutomacao As String
    Private _c736VersaoAplicacaoAutomacao As String
    Private _c737TipoImpressaoViasComprovante As Integer
    Private _c738RegistroCertificacao As String
    Private _c739CodRedeAdquirente As Integer
    Private _c740NumCartao As String
    Private _c741NomeCliente As String
    Private _c742NomeCartao As String
    Private _c743ValorDevido As Integer
    Private _c744ValorReajustado As Integer
    Private _c999RegistroFinalizador As Integer
    Private _cdPessoaUsuaria As Integer
    ''' <summary>
    ''' Stored column Ic_Sincronizado. Unlike _icSincronizando below, a change through its property
    ''' raises the dirty flag, and _objetoEIgual compares it.
    ''' </summary>
    Private _icSincronizado As Boolean
    ''' <summary>
    ''' Limpar uses -1 here, and so does _consultar when the column is null, so -1 rather than 0 is
    ''' this field's empty value.
    ''' </summary>
    Private _noBDFezAtualizacao As Integer
    ''' <summary>
    ''' Together with _cdPessoaUsuaria this forms the key that _consultar, _salvar, _excluir and the
    ''' checksum lookup pass to the data layer.
    ''' </summary>
    Private _noLogNtkConvencional As Integer
    Private _noTransacaoTEF As Integer
    ''' <summary>
    ''' Checksum last read from the row. Before an update, _validar compares it with the value now
    ''' in the database.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Decides which path _salvar takes and whether _validar runs the checksum check. It is not
    ''' persisted, not reset by Limpar and not copied by _clonarObjeto.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' While True, _validar returns at once, so no validation runs on insert or update.
    ''' </summary>
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' Database context passed unchanged to every data-layer call made by this object.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag; a Boolean initialised to Nothing starts as False. Column setters set it on a
    ''' real change, _consultar clears it at the end, and Limpar never touches it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

    ''' <summary>
    ''' Only stores the database context. No values are loaded, so integer columns read 0 and string
    ''' columns Nothing until _consultar or the setters fill them.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Every column property below follows this pattern. The getter returns the field, and the
    ''' setter writes and raises _icFoiAtualizado only when the new value differs, so assigning the
    ''' same value again leaves the flag as it was.
    ''' </summary>
    Public Property C000Comando As String
        Get
            Return Me._c000Comando
        End Get
        Set(ByVal Value As String)
            ' VB string equality treats Nothing and an empty string as equal. Assigning
            ' String.Empty to a field still holding Nothing therefore stores nothing and does not
            ' raise the flag.
            If Not Me._c000Comando = Value Then
                Me._c000Comando = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Integer columns compare by value. 0 is both the default and what _consultar assigns for a
    ''' null column, because Nothing converts to 0 for an Integer.
    ''' </summary>
    Public Property C001Identificacao As Integer
        Get
            Return Me._c001Identificacao
        End Get
        Set(ByVal Value As Integer)
            If Not Me._c001Identificacao = Value Then
                Me._c001Identificacao = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C002DocumentoFiscal As Integer
        Get
            Return Me._c002DocumentoFiscal
        End Get
        Set(ByVal Value As Integer)
            If Not Me._c002DocumentoFiscal = Value Then
                Me._c002DocumentoFiscal = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Held as Integer, like the other value columns C707 to C709, C743 and C744; this class
    ''' applies no scaling or rounding to any of them.
    ''' </summary>
    Public Property C003ValorTotal As Integer
        Get
            Return Me._c003ValorTotal
        End Get
        Set(ByVal Value As Integer)
            If Not Me._c003ValorTotal = Value Then
                Me._c003ValorTotal = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C004TipoMoeda As Integer
        Get
            Return Me._c004TipoMoeda
        End Get
        Set(ByVal Value As Integer)
            If Not Me._c004TipoMoeda = Value Then
                Me._c004TipoMoeda = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C007IdentificacaoCliente As String
        Get
            Return Me._c007IdentificacaoCliente
        End Get
        Set(ByVal Value As String)
            If Not Me._c007IdentificacaoCliente = Value Then
                Me._c007IdentificacaoCliente = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' String columns keep whatever text the row or the caller supplies; this class does no
    ''' trimming, length check or format check.
    ''' </summary>
    Public Property C009StatusTransacao As String
        Get
            Return Me._c009StatusTransacao
        End Get
        Set(ByVal Value As String)
            If Not Me._c009StatusTransacao = Value Then
                Me._c009StatusTransacao = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C010RedeAdquirente As String
        Get
            Return Me._c010RedeAdquirente
        End Get
        Set(ByVal Value As String)
            If Not Me._c010RedeAdquirente = Value Then
                Me._c010RedeAdquirente = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C011TipoTransacao As Integer
        Get
            Return Me._c011TipoTransacao
        End Get
        Set(ByVal Value As Integer)
            If Not Me._c011TipoTransacao = Value Then
                Me._c011TipoTransacao = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C012NSURedeAdquirente As String
        Get
            Return Me._c012NSURedeAdquirente
        End Get
        Set(ByVal Value As String)
            If Not Me._c012NSURedeAdquirente = Value Then
                Me._c012NSURedeAdquirente = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C013CodigoAutorizacao As String
        Get
            Return Me._c013CodigoAutorizacao
        End Get
        Set(ByVal Value As String)
            If Not Me._c013CodigoAutorizacao = Value Then
                Me._c013CodigoAutorizacao = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C017TipoParcelamento As Integer
        Get
            Return Me._c017TipoParcelamento
        End Get
        Set(ByVal Value As Integer)
            If Not Me._c017TipoParcelamento = Value Then
                Me._c017TipoParcelamento = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C018NoParcelas As Integer
        Get
            Return Me._c018NoParcelas
        End Get
        Set(ByVal Value As Integer)
            If Not Me._c018NoParcelas = Value Then
                Me._c018NoParcelas = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C022DataComprovante As String
        Get
            Return Me._c022DataComprovante
        End Get
        Set(ByVal Value As String)
            If Not Me._c022DataComprovante = Value Then
                Me._c022DataComprovante = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C023HoraComprovante As String
        Get
            Return Me._c023HoraComprovante
        End Get
        Set(ByVal Value As String)
            If Not Me._c023HoraComprovante = Value Then
                Me._c023HoraComprovante = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C025NSUOriginal As String
        Get
            Return Me._c025NSUOriginal
        End Get
        Set(ByVal Value As String)
            If Not Me._c025NSUOriginal = Value Then
                Me._c025NSUOriginal = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C026DataTransacaoOriginal As String
        Get
            Return Me._c026DataTransacaoOriginal
        End Get
        Set(ByVal Value As String)
            If Not Me._c026DataTransacaoOriginal = Value Then
                Me._c026DataTransacaoOriginal = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C027CodControlePayGo As String
        Get
            Return Me._c027CodControlePayGo
        End Get
        Set(ByVal Value As String)
            If Not Me._c027CodControlePayGo = Value Then
                Me._c027CodControlePayGo = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C030MensagemOperador As String
        Get
            Return Me._c030MensagemOperador
        End Get
        Set(ByVal Value As String)
            If Not Me._c030MensagemOperador = Value Then
                Me._c030MensagemOperador = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C040NomeCartaoAdm As String
        Get
            Return Me._c040NomeCartaoAdm
        End Get
        Set(ByVal Value As String)
            If Not Me._c040NomeCartaoAdm = Value Then
                Me._c040NomeCartaoAdm = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C706CapacidadeAutomacao As Integer
        Get
            Return Me._c706CapacidadeAutomacao
        End Get
        Set(ByVal Value As Integer)
            If Not Me._c706CapacidadeAutomacao = Value Then
                Me._c706CapacidadeAutomacao = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C707ValorOriginal As Integer
        Get
            Return Me._c707ValorOriginal
        End Get
        Set(ByVal Value As Integer)
            If Not Me._c707ValorOriginal = Value Then
                Me._c707ValorOriginal = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C708ValorTroco As Integer
        Get
            Return Me._c708ValorTroco
        End Get
        Set(ByVal Value As Integer)
            If Not Me._c708ValorTroco = Value Then
                Me._c708ValorTroco = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C709ValorDesconto As Integer
        Get
            Return Me._c709ValorDesconto
        End Get
        Set(ByVal Value As Integer)
            If Not Me._c709ValorDesconto = Value Then
                Me._c709ValorDesconto = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C716NomeEmpresaAutomacao As String
        Get
            Return Me._c716NomeEmpresaAutomacao
        End Get
        Set(ByVal Value As String)
            If Not Me._c716NomeEmpresaAutomacao = Value Then
                Me._c716NomeEmpresaAutomacao = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C717DataHoraCupomFiscal As String
        Get
            Return Me._c717DataHoraCupomFiscal
        End Get
        Set(ByVal Value As String)
            If Not Me._c717DataHoraCupomFiscal = Value Then
                Me._c717DataHoraCupomFiscal = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C718NoTerminal As String
        Get
            Return Me._c718NoTerminal
        End Get
        Set(ByVal Value As String)
            If Not Me._c718NoTerminal = Value Then
                Me._c718NoTerminal = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C719CodEstabelecimento As String
        Get
            Return Me._c719CodEstabelecimento
        End Get
        Set(ByVal Value As String)
            If Not Me._c719CodEstabelecimento = Value Then
                Me._c719CodEstabelecimento = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C729StatusConfirmacaoTransacao As Integer
        Get
            Return Me._c729StatusConfirmacaoTransacao
        End Get
        Set(ByVal Value As Integer)
            If Not Me._c729StatusConfirmacaoTransacao = Value Then
                Me._c729StatusConfirmacaoTransacao = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C730Operacao As Integer
        Get
            Return Me._c730Operacao
        End Get
        Set(ByVal Value As Integer)
            If Not Me._c730Operacao = Value Then
                Me._c730Operacao = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C731TipoCartao As Integer
        Get
            Return Me._c731TipoCartao
        End Get
        Set(ByVal Value As Integer)
            If Not Me._c731TipoCartao = Value Then
                Me._c731TipoCartao = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C732TipoFinanciamento As Integer
        Get
            Return Me._c732TipoFinanciamento
        End Get
        Set(ByVal Value As Integer)
            If Not Me._c732TipoFinanciamento = Value Then
                Me._c732TipoFinanciamento = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C733VersaoInterface As Integer
        Get
            Return Me._c733VersaoInterface
        End Get
        Set(ByVal Value As Integer)
            If Not Me._c733VersaoInterface = Value Then
                Me._c733VersaoInterface = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C735NomeAplicacaoAutomacao As String
        Get
            Return Me._c735NomeAplicacaoAutomacao
        End Get
        Set(ByVal Value As String)
            If Not Me._c735NomeAplicacaoAutomacao = Value Then
                Me._c735NomeAplicacaoAutomacao = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C736VersaoAplicacaoAutomacao As String
        Get
            Return Me._c736VersaoAplicacaoAutomacao
        End Get
        Set(ByVal Value As String)
            If Not Me._c736VersaoAplicacaoAutomacao = Value Then
                Me._c736VersaoAplicacaoAutomacao = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C737TipoImpressaoViasComprovante As Integer
        Get
            Return Me._c737TipoImpressaoViasComprovante
        End Get
        Set(ByVal Value As Integer)
            If Not Me._c737TipoImpressaoViasComprovante = Value Then
                Me._c737TipoImpressaoViasComprovante = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C738RegistroCertificacao As String
        Get
            Return Me._c738RegistroCertificacao
        End Get
        Set(ByVal Value As String)
            If Not Me._c738RegistroCertificacao = Value Then
                Me._c738RegistroCertificacao = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C739CodRedeAdquirente As Integer
        Get
            Return Me._c739CodRedeAdquirente
        End Get
        Set(ByVal Value As Integer)
            If Not Me._c739CodRedeAdquirente = Value Then
                Me._c739CodRedeAdquirente = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C740NumCartao As String
        Get
            Return Me._c740NumCartao
        End Get
        Set(ByVal Value As String)
            If Not Me._c740NumCartao = Value Then
                Me._c740NumCartao = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C741NomeCliente As String
        Get
            Return Me._c741NomeCliente
        End Get
        Set(ByVal Value As String)
            If Not Me._c741NomeCliente = Value Then
                Me._c741NomeCliente = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C742NomeCartao As String
        Get
            Return Me._c742NomeCartao
        End Get
        Set(ByVal Value As String)
            If Not Me._c742NomeCartao = Value Then
                Me._c742NomeCartao = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C743ValorDevido As Integer
        Get
            Return Me._c743ValorDevido
        End Get
        Set(ByVal Value As Integer)
            If Not Me._c743ValorDevido = Value Then
                Me._c743ValorDevido = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C744ValorReajustado As Integer
        Get
            Return Me._c744ValorReajustado
        End Get
        Set(ByVal Value As Integer)
            If Not Me._c744ValorReajustado = Value Then
                Me._c744ValorReajustado = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property C999RegistroFinalizador As Integer
        Get
            Return Me._c999RegistroFinalizador
        End Get
        Set(ByVal Value As Integer)
            If Not Me._c999RegistroFinalizador = Value Then
                Me._c999RegistroFinalizador = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' First part of the record key used by every data-layer call here. It also appears in the
    ''' message of the validation exception thrown by _validar.
    ''' </summary>
    Public Property CdPessoaUsuaria As Integer
        Get
            Return Me._cdPessoaUsuaria
        End Get
        Set(ByVal Value As Integer)
            If Not Me._cdPessoaUsuaria = Value Then
                Me._cdPessoaUsuaria = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Persisted flag with the usual dirty-tracking setter. IcSincronizando further down is a
    ''' different, non-persisted switch.
    ''' </summary>
    Public Property IcSincronizado As Boolean
        Get
            Return Me._icSincronizado
        End Get
        Set(ByVal Value As Boolean)
            If Not Me._icSincronizado = Value Then
                Me._icSincronizado = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Copied by _clonarObjeto but not compared in _objetoEIgual, so a difference here alone never
    ''' makes _registroFoiAlterado return True.
    ''' </summary>
    Public Property NoBDFezAtualizacao As Integer
        Get
            Return Me._noBDFezAtualizacao
        End Get
        Set(ByVal Value As Integer)
            If Not Me._noBDFezAtualizacao = Value Then
                Me._noBDFezAtualizacao = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Second part of the record key. If it is still 0 at insert time, _incluir fills it from the
    ''' data layer, and that assignment goes through this setter and raises the dirty flag.
    ''' </summary>
    Public Property NoLogNtkConvencional As Integer
        Get
            Return Me._noLogNtkConvencional
        End Get
        Set(ByVal Value As Integer)
            If Not Me._noLogNtkConvencional = Value Then
                Me._noLogNtkConvencional = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NoTransacaoTEF As Integer
        Get
            Return Me._noTransacaoTEF
        End Get
        Set(ByVal Value As Integer)
            If Not Me._noTransacaoTEF = Value Then
                Me._noTransacaoTEF = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Unlike the column properties, this setter always writes and never raises the dirty flag, so
    ''' loading or changing the checksum alone leaves FoiAtualizado unchanged.
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return Me._noCheckSum
        End Get
        Set(ByVal Value As Integer)
            Me._noCheckSum = Value
        End Set
    End Property

    ''' <summary>
    ''' Plain property with no dirty tracking. Inclusao and Alteracao force the insert or update
    ''' path in _salvar, and any other value lets the data layer decide by looking up the key.
    ''' </summary>
    Public Property NoEdicaoObjeto As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' Plain property with no dirty tracking. While it is True, _validar skips every check,
    ''' including the checksum comparison on updates.
    ''' </summary>
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only view of the context; DefinirBDados is the way to replace it after construction.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Resets every column field to its default by writing the fields directly, so no setter runs
    ''' and the dirty flag keeps its current value. NoEdicaoObjeto, IcSincronizando and BDados are
    ''' left as they are.
    ''' </summary>
    Public Sub Limpar()

        Me._c000Comando = String.Empty
        Me._c001Identificacao = 0
        Me._c002DocumentoFiscal = 0
        Me._c003ValorTotal = 0
        Me._c004TipoMoeda = 0
        Me._c007IdentificacaoCliente = String.Empty
        Me._c009StatusTransacao = String.Empty
        Me._c010RedeAdquirente = String.Empty
        Me._c011TipoTransacao = 0
        Me._c012NSURedeAdquirente = String.Empty
        Me._c013CodigoAutorizacao = String.Empty
        Me._c017TipoParcelamento = 0
        Me._c018NoParcelas = 0
        Me._c022DataComprovante = String.Empty
        Me._c023HoraComprovante = String.Empty
        Me._c025NSUOriginal = String.Empty
        Me._c026DataTransacaoOriginal = String.Empty
        Me._c027CodControlePayGo = String.Empty
        Me._c030MensagemOperador = String.Empty
        Me._c040NomeCartaoAdm = String.Empty
        Me._c706CapacidadeAutomacao = 0
        Me._c707ValorOriginal = 0
        Me._c708ValorTroco = 0
        Me._c709ValorDesconto = 0
        Me._c716NomeEmpresaAutomacao = String.Empty
        Me._c717DataHoraCupomFiscal = String.Empty
        Me._c718NoTerminal = String.Empty
        Me._c719CodEstabelecimento = String.Empty
        Me._c729StatusConfirmacaoTransacao = 0
        Me._c730Operacao = 0
        Me._c731TipoCartao = 0
        Me._c732TipoFinanciamento = 0
        Me._c733VersaoInterface = 0
        Me._c735NomeAplicacaoAutomacao = String.Empty
        Me._c736VersaoAplicacaoAutomacao = String.Empty
        Me._c737TipoImpressaoViasComprovante = 0
        Me._c738RegistroCertificacao = String.Empty
        Me._c739CodRedeAdquirente = 0
        Me._c740NumCartao = String.Empty
        Me._c741NomeCliente = String.Empty
        Me._c742NomeCartao = String.Empty
        Me._c743ValorDevido = 0
        Me._c744ValorReajustado = 0
        Me._c999RegistroFinalizador = 0
        Me._cdPessoaUsuaria = 0
        Me._icSincronizado = False
        ' Set to -1 rather than 0, the same null default that _consultar uses when loading this
        ' column.
        Me._noBDFezAtualizacao = -1
        Me._noLogNtkConvencional = 0
        Me._noTransacaoTEF = 0
        Me._noCheckSum = 0

    End Sub

    ''' <summary>
    ''' Tells whether any column setter changed a value since construction or since the last
    ''' _consultar. Changes to NoCheckSum, NoEdicaoObjeto or IcSincronizando do not count.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean

        Return _icFoiAtualizado

    End Function

    ''' <summary>
    ''' Replaces the context used by later data-layer calls. It neither reloads nor clears any value
    ''' held here.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)

        _BDados = BDados

    End Sub

    ''' <summary>
    ''' Loads the row for CdPessoaUsuaria and NoLogNtkConvencional through the property setters,
    ''' then clears the dirty flag. Null columns become String.Empty, 0, False or -1 depending on
    ''' the column. If no row comes back, every value stays as it was, but the flag is still
    ''' cleared.
    ''' </summary>
    Friend Sub _consultar()

        ' Comparing an Integer with Nothing is comparing it with 0, so a 0 in either key part
        ' throws before any database access. Example: CdPessoaUsuaria 7 with NoLogNtkConvencional
        ' 0 throws.
        If Me.CdPessoaUsuaria = Nothing OrElse Me.NoLogNtkConvencional = Nothing Then
            Throw New Exception("Erro na consulta da LogNtkConvencional, não foi informado o código para pesquisa")
        End If

        ' A new data-layer instance is made for this call only and is not kept on the object.
        Dim dal As ILogNtkConvencionalDAL = FabricaDeDados.FabricarLogNtkConvencionalDAL()

        Dim dr As DbDataReader = Nothing

        Try
            ' The reader is stored in dr at once, so the Finally block can close it even when Read
            ' or one of the casts below throws.
            dr = dal._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.NoLogNtkConvencional)

            ' Only the first row returned is used; any further rows are ignored.
            If dr.Read() Then

                ' Each column is checked against DBNull before the cast, because converting
                ' DBNull.Value to String or Integer with CType throws. Assigning through the
                ' property also raises the dirty flag on changes, but the flag is reset after the
                ' last column.
                If dr("C000_Comando") IsNot DBNull.Value Then
                    Me.C000Comando = CType(dr("C000_Comando"), String)
                Else
                    Me.C000Comando = String.Empty
                End If

                If dr("C001_Identificacao") IsNot DBNull.Value Then
                    Me.C001Identificacao = CType(dr("C001_Identificacao"), Integer)
                Else
                    ' Nothing assigned to an Integer property stores 0, so after loading, a null
                    ' column and a stored 0 look the same.
                    Me.C001Identificacao = Nothing
                End If

                If dr("C002_DocumentoFiscal") IsNot DBNull.Value Then
                    Me.C002DocumentoFiscal = CType(dr("C002_DocumentoFiscal"), Integer)
                Else
                    Me.C002DocumentoFiscal = Nothing
                End If

                If dr("C003_ValorTotal") IsNot DBNull.Value Then
                    Me.C003ValorTotal = CType(dr("C003_ValorTotal"), Integer)
                Else
                    Me.C003ValorTotal = Nothing
                End If

                If dr("C004_TipoMoeda") IsNot DBNull.Value Then
                    Me.C004TipoMoeda = CType(dr("C004_TipoMoeda"), Integer)
                Else
                    Me.C004TipoMoeda = Nothing
                End If

                If dr("C007_IdentificacaoCliente") IsNot DBNull.Value Then
                    Me.C007IdentificacaoCliente = CType(dr("C007_IdentificacaoCliente"), String)
                Else
                    Me.C007IdentificacaoCliente = String.Empty
                End If

                If dr("C009_StatusTransacao") IsNot DBNull.Value Then
                    Me.C009StatusTransacao = CType(dr("C009_StatusTransacao"), String)
                Else
                    Me.C009StatusTransacao = String.Empty
                End If

                If dr("C010_RedeAdquirente") IsNot DBNull.Value Then
                    Me.C010RedeAdquirente = CType(dr("C010_RedeAdquirente"), String)
                Else
                    Me.C010RedeAdquirente = String.Empty
                End If

                If dr("C011_TipoTransacao") IsNot DBNull.Value Then
                    Me.C011TipoTransacao = CType(dr("C011_TipoTransacao"), Integer)
                Else
                    Me.C011TipoTransacao = Nothing
                End If

                If dr("C012_NSURedeAdquirente") IsNot DBNull.Value Then
                    Me.C012NSURedeAdquirente = CType(dr("C012_NSURedeAdquirente"), String)
                Else
                    Me.C012NSURedeAdquirente = String.Empty
                End If

                If dr("C013_CodigoAutorizacao") IsNot DBNull.Value Then
                    Me.C013CodigoAutorizacao = CType(dr("C013_CodigoAutorizacao"), String)
                Else
                    Me.C013CodigoAutorizacao = String.Empty
                End If

                If dr("C017_TipoParcelamento") IsNot DBNull.Value Then
                    Me.C017TipoParcelamento = CType(dr("C017_TipoParcelamento"), Integer)
                Else
                    Me.C017TipoParcelamento = Nothing
                End If

                If dr("C018_NoParcelas") IsNot DBNull.Value Then
                    Me.C018NoParcelas = CType(dr("C018_NoParcelas"), Integer)
                Else
                    Me.C018NoParcelas = Nothing
                End If

                If dr("C022_DataComprovante") IsNot DBNull.Value Then
                    Me.C022DataComprovante = CType(dr("C022_DataComprovante"), String)
                Else
                    Me.C022DataComprovante = String.Empty
                End If

                If dr("C023_HoraComprovante") IsNot DBNull.Value Then
                    Me.C023HoraComprovante = CType(dr("C023_HoraComprovante"), String)
                Else
                    Me.C023HoraComprovante = String.Empty
                End If

                If dr("C025_NSUOriginal") IsNot DBNull.Value Then
                    Me.C025NSUOriginal = CType(dr("C025_NSUOriginal"), String)
                Else
                    Me.C025NSUOriginal = String.Empty
                End If

                If dr("C026_DataTransacaoOriginal") IsNot DBNull.Value Then
                    Me.C026DataTransacaoOriginal = CType(dr("C026_DataTransacaoOriginal"), String)
                Else
                    Me.C026DataTransacaoOriginal = String.Empty
                End If

                If dr("C027_CodControlePayGo") IsNot DBNull.Value Then
                    Me.C027CodControlePayGo = CType(dr("C027_CodControlePayGo"), String)
                Else
                    Me.C027CodControlePayGo = String.Empty
                End If

                If dr("C030_MensagemOperador") IsNot DBNull.Value Then
                    Me.C030MensagemOperador = CType(dr("C030_MensagemOperador"), String)
                Else
                    Me.C030MensagemOperador = String.Empty
                End If

                If dr("C040_NomeCartaoAdm") IsNot DBNull.Value Then
                    Me.C040NomeCartaoAdm = CType(dr("C040_NomeCartaoAdm"), String)
                Else
                    Me.C040NomeCartaoAdm = String.Empty
                End If

                If dr("C706_CapacidadeAutomacao") IsNot DBNull.Value Then
                    Me.C706CapacidadeAutomacao = CType(dr("C706_CapacidadeAutomacao"), Integer)
                Else
                    Me.C706CapacidadeAutomacao = Nothing
                End If

                If dr("C707_ValorOriginal") IsNot DBNull.Value Then
                    Me.C707ValorOriginal = CType(dr("C707_ValorOriginal"), Integer)
                Else
                    Me.C707ValorOriginal = Nothing
                End If

                If dr("C708_ValorTroco") IsNot DBNull.Value Then
                    Me.C708ValorTroco = CType(dr("C708_ValorTroco"), Integer)
                Else
                    Me.C708ValorTroco = Nothing
                End If

                If dr("C709_ValorDesconto") IsNot DBNull.Value Then
                    Me.C709ValorDesconto = CType(dr("C709_ValorDesconto"), Integer)
                Else
                    Me.C709ValorDesconto = Nothing
                End If

                If dr("C716_NomeEmpresaAutomacao") IsNot DBNull.Value Then
                    Me.C716NomeEmpresaAutomacao = CType(dr("C716_NomeEmpresaAutomacao"), String)
                Else
                    Me.C716NomeEmpresaAutomacao = String.Empty
                End If

                If dr("C717_DataHoraCupomFiscal") IsNot DBNull.Value Then
                    Me.C717DataHoraCupomFiscal = CType(dr("C717_DataHoraCupomFiscal"), String)
                Else
                    Me.C717DataHoraCupomFiscal = String.Empty
                End If

                If dr("C718_NoTerminal") IsNot DBNull.Value Then
                    Me.C718NoTerminal = CType(dr("C718_NoTerminal"), String)
                Else
                    Me.C718NoTerminal = String.Empty
                End If

                If dr("C719_CodEstabelecimento") IsNot DBNull.Value Then
                    Me.C719CodEstabelecimento = CType(dr("C719_CodEstabelecimento"), String)
                Else
                    Me.C719CodEstabelecimento = String.Empty
                End If

                If dr("C729_StatusConfirmacaoTransacao") IsNot DBNull.Value Then
                    Me.C729StatusConfirmacaoTransacao = CType(dr("C729_StatusConfirmacaoTransacao"), Integer)
                Else
                    Me.C729StatusConfirmacaoTransacao = Nothing
                End If

                If dr("C730_Operacao") IsNot DBNull.Value Then
                    Me.C730Operacao = CType(dr("C730_Operacao"), Integer)
                Else
                    Me.C730Operacao = Nothing
                End If

                If dr("C731_TipoCartao") IsNot DBNull.Value Then
                    Me.C731TipoCartao = CType(dr("C731_TipoCartao"), Integer)
                Else
                    Me.C731TipoCartao = Nothing
                End If

                If dr("C732_TipoFinanciamento") IsNot DBNull.Value Then
                    Me.C732TipoFinanciamento = CType(dr("C732_TipoFinanciamento"), Integer)
                Else
                    Me.C732TipoFinanciamento = Nothing
                End If

                If dr("C733_VersaoInterface") IsNot DBNull.Value Then
                    Me.C733VersaoInterface = CType(dr("C733_VersaoInterface"), Integer)
                Else
                    Me.C733VersaoInterface = Nothing
                End If

                If dr("C735_NomeAplicacaoAutomacao") IsNot DBNull.Value Then
                    Me.C735NomeAplicacaoAutomacao = CType(dr("C735_NomeAplicacaoAutomacao"), String)
                Else
                    Me.C735NomeAplicacaoAutomacao = String.Empty
                End If

                If dr("C736_VersaoAplicacaoAutomacao") IsNot DBNull.Value Then
                    Me.C736VersaoAplicacaoAutomacao = CType(dr("C736_VersaoAplicacaoAutomacao"), String)
                Else
                    Me.C736VersaoAplicacaoAutomacao = String.Empty
                End If

                If dr("C737_TipoImpressaoViasComprovante") IsNot DBNull.Value Then
                    Me.C737TipoImpressaoViasComprovante = CType(dr("C737_TipoImpressaoViasComprovante"), Integer)
                Else
                    Me.C737TipoImpressaoViasComprovante = Nothing
                End If

                If dr("C738_RegistroCertificacao") IsNot DBNull.Value Then
                    Me.C738RegistroCertificacao = CType(dr("C738_RegistroCertificacao"), String)
                Else
                    Me.C738RegistroCertificacao = String.Empty
                End If

                If dr("C739_CodRedeAdquirente") IsNot DBNull.Value Then
                    Me.C739CodRedeAdquirente = CType(dr("C739_CodRedeAdquirente"), Integer)
                Else
                    Me.C739CodRedeAdquirente = Nothing
                End If

                If dr("C740_NumCartao") IsNot DBNull.Value Then
                    Me.C740NumCartao = CType(dr("C740_NumCartao"), String)
                Else
                    Me.C740NumCartao = String.Empty
                End If

                If dr("C741_NomeCliente") IsNot DBNull.Value Then
                    Me.C741NomeCliente = CType(dr("C741_NomeCliente"), String)
                Else
                    Me.C741NomeCliente = String.Empty
                End If

                If dr("C742_NomeCartao") IsNot DBNull.Value Then
                    Me.C742NomeCartao = CType(dr("C742_NomeCartao"), String)
                Else
                    Me.C742NomeCartao = String.Empty
                End If

                If dr("C743_ValorDevido") IsNot DBNull.Value Then
                    Me.C743ValorDevido = CType(dr("C743_ValorDevido"), Integer)
                Else
                    Me.C743ValorDevido = Nothing
                End If

                If dr("C744_ValorReajustado") IsNot DBNull.Value Then
                    Me.C744ValorReajustado = CType(dr("C744_ValorReajustado"), Integer)
                Else
                    Me.C744ValorReajustado = Nothing
                End If

                If dr("C999_RegistroFinalizador") IsNot DBNull.Value Then
                    Me.C999RegistroFinalizador = CType(dr("C999_RegistroFinalizador"), Integer)
                Else
                    Me.C999RegistroFinalizador = Nothing
                End If

                ' The key parts are overwritten from the row as well, so after a successful read
                ' they hold exactly what the database returned.
                If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    Me.CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If

                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                Else
                    ' A null becomes False, the same default Limpar uses.
                    Me.IcSincronizado = False
                End If

                If dr("No_BDFezAtualizacao") IsNot DBNull.Value Then
                    Me.NoBDFezAtualizacao = CType(dr("No_BDFezAtualizacao"), Integer)
                Else
                    ' A null becomes -1 here, matching Limpar, and not 0 as for the other integer
                    ' columns.
                    Me.NoBDFezAtualizacao = -1
                End If

                If dr("No_LogNtkConvencional") IsNot DBNull.Value Then
                    Me.NoLogNtkConvencional = CType(dr("No_LogNtkConvencional"), Integer)
                Else
                    Me.NoLogNtkConvencional = Nothing
                End If

                If dr("No_TransacaoTEF") IsNot DBNull.Value Then
                    Me.NoTransacaoTEF = CType(dr("No_TransacaoTEF"), Integer)
                Else
                    Me.NoTransacaoTEF = Nothing
                End If

                ' The checksum loaded here is the one _validar later compares with the database
                ' before an update.
                If dr("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = CType(dr("No_CheckSum"), Integer)
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            ' Clearing the flag after all setters have run makes a freshly loaded object report
            ' FoiAtualizado as False. This line runs whether or not a row was found.
            Me._icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader whether the method succeeds or fails. dr is still Nothing only
            ' when the data-layer call itself threw.
            If dr IsNot Nothing Then dr.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Saves this object. Inclusao always inserts and Alteracao always takes the update path,
    ''' neither checking whether the row exists. For any other mode the data layer is asked whether
    ''' the key exists and the method updates or inserts accordingly, so a second save with such a
    ''' mode becomes an update.
    ''' </summary>
    Friend Sub _salvar()

        Try

            ' Inclusao goes straight to insert even if a row with this key already exists; what
            ' happens then depends on the data layer.
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao Then
                Me._incluir()

            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
                Me._alterar()

            Else

                ' Only this branch needs a data-layer instance here, because _incluir and _alterar
                ' create their own.
                Dim dal As ILogNtkConvencionalDAL = FabricaDeDados.FabricarLogNtkConvencionalDAL()

                ' Uses the current key as it stands. When no row is found, _incluir runs and
                ' assigns a new NoLogNtkConvencional if it is still 0.
                If dal._existe(Me.BDados, Me.CdPessoaUsuaria, Me.NoLogNtkConvencional) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Inserts this object as a new row and returns its NoLogNtkConvencional. The number is fetched
    ''' from the data layer before validation and only when it is 0, so a number already set by the
    ''' caller is kept as given.
    ''' </summary>
    Friend Function _incluir() As Integer

        Try

            Dim dal As ILogNtkConvencionalDAL = FabricaDeDados.FabricarLogNtkConvencionalDAL()

            ' Comparing an Integer with Nothing means comparing with 0. Example: with
            ' NoLogNtkConvencional 0 and the data layer returning 15, the object holds 15, the
            ' insert uses 15 and the method returns 15.
            If Me.NoLogNtkConvencional = Nothing Then
                Me.NoLogNtkConvencional = Me._consultarIdentificadorLogNtkConvencional(dal)
            End If

            ' The checksum check in _validar applies only to Alteracao, so on this insert path
            ' validation throws only in that mode.
            Me._validar()

            ' The whole object is handed to the data layer, which takes the values it writes from
            ' these properties.
            dal._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

        Return Me.NoLogNtkConvencional

    End Function

    ''' <summary>
    ''' Updates the existing row. It validates first, which in Alteracao mode compares checksums,
    ''' then reloads a copy and writes only when the stored row differs from this object. It
    ''' declares no return type, so it returns Object: the record number after a write, or Nothing
    ''' when the write is skipped.
    ''' </summary>
    Friend Function _alterar()

        Try

            ' Validation runs before the reload, so an outdated checksum throws before the extra
            ' read in _registroFoiAlterado.
            Me._validar()

            Dim dal As ILogNtkConvencionalDAL = FabricaDeDados.FabricarLogNtkConvencionalDAL()

            '## VERIFICA ANTES DE SALVAR SE O REGISTRO NÃO FOI ALTERADO NO BANCO DE DADOS
            If Me._registroFoiAlterado() Then
                ' Reached when _registroFoiAlterado returns True, meaning at least one compared
                ' property differs between this object and the row now stored.
                dal._alterar(Me.BDados, Me)
            Else
                ' When the stored row already matches, no update is sent. The same happens when no
                ' row exists for the key, because the clone then keeps its copied values.
                Exit Function
            End If

        Catch ex As Exception
            Throw ex
        End Try

        Return Me.NoLogNtkConvencional

    End Function

    ''' <summary>
    ''' Deletes the row for the current key through the data layer. There is no validation, checksum
    ''' comparison or existence check here.
    ''' </summary>
    Friend Sub _excluir()

        Try

            ' Both key parts are passed as they are; unlike _consultar, this method does not
            ' reject a 0 key.
            Dim dal As ILogNtkConvencionalDAL = FabricaDeDados.FabricarLogNtkConvencionalDAL()

            dal._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.NoLogNtkConvencional)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Copies this object, reloads the copy from the database by the same key and returns True when
    ''' the copy then differs from this object. Reloading a copy keeps this object's own values and
    ''' dirty flag from being overwritten. Example: C003ValorTotal 1500 here and 1200 in the row
    ''' gives True.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        Dim logNtkConvencionalBOConsulta As LogNtkConvencionalBO

        ' The clone starts with this object's values. If the reload finds no row, those copied
        ' values remain and the comparison reports no change.
        logNtkConvencionalBOConsulta = Me._clonarObjeto()

        ' _consultar throws when either key part is 0, so this method needs a complete key.
        logNtkConvencionalBOConsulta._consultar()

        ' Negated because _objetoEIgual returns True on a match, while this method answers whether
        ' the stored row differs.
        Return Not Me._objetoEIgual(logNtkConvencionalBOConsulta)

    End Function

    ''' <summary>
    ''' Builds a new object on the same BDados and copies the column and key properties through its
    ''' setters, which also raises the copy's dirty flag. NoCheckSum, NoEdicaoObjeto and
    ''' IcSincronizando are not copied and keep their defaults in the copy.
    ''' </summary>
    Friend Function _clonarObjeto() As LogNtkConvencionalBO

        Dim LogNtkConvencionalBORetorno As New LogNtkConvencionalBO(Me.BDados)

        With LogNtkConvencionalBORetorno
            .C000Comando = Me.C000Comando
            .C001Identificacao = Me.C001Identificacao
            .C002DocumentoFiscal = Me.C002DocumentoFiscal
            .C003ValorTotal = Me.C003ValorTotal
            .C004TipoMoeda = Me.C004TipoMoeda
            .C007IdentificacaoCliente = Me.C007IdentificacaoCliente
            .C009StatusTransacao = Me.C009StatusTransacao
            .C010RedeAdquirente = Me.C010RedeAdquirente
            .C011TipoTransacao = Me.C011TipoTransacao
            .C012NSURedeAdquirente = Me.C012NSURedeAdquirente
            .C013CodigoAutorizacao = Me.C013CodigoAutorizacao
            .C017TipoParcelamento = Me.C017TipoParcelamento
            .C018NoParcelas = Me.C018NoParcelas
            .C022DataComprovante = Me.C022DataComprovante
            .C023HoraComprovante = Me.C023HoraComprovante
            .C025NSUOriginal = Me.C025NSUOriginal
            .C026DataTransacaoOriginal = Me.C026DataTransacaoOriginal
            .C027CodControlePayGo = Me.C027CodControlePayGo
            .C030MensagemOperador = Me.C030MensagemOperador
            .C040NomeCartaoAdm = Me.C040NomeCartaoAdm
            .C706CapacidadeAutomacao = Me.C706CapacidadeAutomacao
            .C707ValorOriginal = Me.C707ValorOriginal
            .C708ValorTroco = Me.C708ValorTroco
            .C709ValorDesconto = Me.C709ValorDesconto
            .C716NomeEmpresaAutomacao = Me.C716NomeEmpresaAutomacao
            .C717DataHoraCupomFiscal = Me.C717DataHoraCupomFiscal
            .C718NoTerminal = Me.C718NoTerminal
            .C719CodEstabelecimento = Me.C719CodEstabelecimento
            .C729StatusConfirmacaoTransacao = Me.C729StatusConfirmacaoTransacao
            .C730Operacao = Me.C730Operacao
            .C731TipoCartao = Me.C731TipoCartao
            .C732TipoFinanciamento = Me.C732TipoFinanciamento
            .C733VersaoInterface = Me.C733VersaoInterface
            .C735NomeAplicacaoAutomacao = Me.C735NomeAplicacaoAutomacao
            .C736VersaoAplicacaoAutomacao = Me.C736VersaoAplicacaoAutomacao
            .C737TipoImpressaoViasComprovante = Me.C737TipoImpressaoViasComprovante
            .C738RegistroCertificacao = Me.C738RegistroCertificacao
            .C739CodRedeAdquirente = Me.C739CodRedeAdquirente
            .C740NumCartao = Me.C740NumCartao
            .C741NomeCliente = Me.C741NomeCliente
            .C742NomeCartao = Me.C742NomeCartao
            .C743ValorDevido = Me.C743ValorDevido
            .C744ValorReajustado = Me.C744ValorReajustado
            .C999RegistroFinalizador = Me.C999RegistroFinalizador
            ' The key parts are copied too, so the copy's _consultar reads the same row this
            ' object refers to.
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .IcSincronizado = Me.IcSincronizado
            .NoBDFezAtualizacao = Me.NoBDFezAtualizacao
            .NoLogNtkConvencional = Me.NoLogNtkConvencional
            .NoTransacaoTEF = Me.NoTransacaoTEF

        End With

        Return LogNtkConvencionalBORetorno

    End Function

    ''' <summary>
    ''' Compares the given object with this one property by property and returns False at the first
    ''' difference. NoBDFezAtualizacao and NoCheckSum are not compared, and string comparison treats
    ''' Nothing and an empty string as equal.
    ''' </summary>
    Friend Function _objetoEIgual(LogNtkConvencionalBO As LogNtkConvencionalBO) As Boolean

        ' Inside the With block, members starting with a dot belong to the argument; the
        ' right-hand sides belong to this object.
        With LogNtkConvencionalBO
            If Not .C000Comando = Me.C000Comando Then Return False
            If Not .C001Identificacao = Me.C001Identificacao Then Return False
            If Not .C002DocumentoFiscal = Me.C002DocumentoFiscal Then Return False
            If Not .C003ValorTotal = Me.C003ValorTotal Then Return False
            If Not .C004TipoMoeda = Me.C004TipoMoeda Then Return False
            If Not .C007IdentificacaoCliente = Me.C007IdentificacaoCliente Then Return False
            If Not .C009StatusTransacao = Me.C009StatusTransacao Then Return False
            If Not .C010RedeAdquirente = Me.C010RedeAdquirente Then Return False
            If Not .C011TipoTransacao = Me.C011TipoTransacao Then Return False
            If Not .C012NSURedeAdquirente = Me.C012NSURedeAdquirente Then Return False
            If Not .C013CodigoAutorizacao = Me.C013CodigoAutorizacao Then Return False
            If Not .C017TipoParcelamento = Me.C017TipoParcelamento Then Return False
            If Not .C018NoParcelas = Me.C018NoParcelas Then Return False
            If Not .C022DataComprovante = Me.C022DataComprovante Then Return False
            If Not .C023HoraComprovante = Me.C023HoraComprovante Then Return False
            If Not .C025NSUOriginal = Me.C025NSUOriginal Then Return False
            If Not .C026DataTransacaoOriginal = Me.C026DataTransacaoOriginal Then Return False
            If Not .C027CodControlePayGo = Me.C027CodControlePayGo Then Return False
            If Not .C030MensagemOperador = Me.C030MensagemOperador Then Return False
            If Not .C040NomeCartaoAdm = Me.C040NomeCartaoAdm Then Return False
            If Not .C706CapacidadeAutomacao = Me.C706CapacidadeAutomacao Then Return False
            If Not .C707ValorOriginal = Me.C707ValorOriginal Then Return False
            If Not .C708ValorTroco = Me.C708ValorTroco Then Return False
            If Not .C709ValorDesconto = Me.C709ValorDesconto Then Return False
            If Not .C716NomeEmpresaAutomacao = Me.C716NomeEmpresaAutomacao Then Return False
            If Not .C717DataHoraCupomFiscal = Me.C717DataHoraCupomFiscal Then Return False
            If Not .C718NoTerminal = Me.C718NoTerminal Then Return False
            If Not .C719CodEstabelecimento = Me.C719CodEstabelecimento Then Return False
            If Not .C729StatusConfirmacaoTransacao = Me.C729StatusConfirmacaoTransacao Then Return False
            If Not .C730Operacao = Me.C730Operacao Then Return False
            If Not .C731TipoCartao = Me.C731TipoCartao Then Return False
            If Not .C732TipoFinanciamento = Me.C732TipoFinanciamento Then Return False
            If Not .C733VersaoInterface = Me.C733VersaoInterface Then Return False
            If Not .C735NomeAplicacaoAutomacao = Me.C735NomeAplicacaoAutomacao Then Return False
            If Not .C736VersaoAplicacaoAutomacao = Me.C736VersaoAplicacaoAutomacao Then Return False
            If Not .C737TipoImpressaoViasComprovante = Me.C737TipoImpressaoViasComprovante Then Return False
            If Not .C738RegistroCertificacao = Me.C738RegistroCertificacao Then Return False
            If Not .C739CodRedeAdquirente = Me.C739CodRedeAdquirente Then Return False
            If Not .C740NumCartao = Me.C740NumCartao Then Return False
            If Not .C741NomeCliente = Me.C741NomeCliente Then Return False
            If Not .C742NomeCartao = Me.C742NomeCartao Then Return False
            If Not .C743ValorDevido = Me.C743ValorDevido Then Return False
            If Not .C744ValorReajustado = Me.C744ValorReajustado Then Return False
            If Not .C999RegistroFinalizador = Me.C999RegistroFinalizador Then Return False
            ' The key parts are compared too. After a reload by the same key, the argument holds
            ' the values of the row found for that key.
            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then Return False
            If Not .IcSincronizado = Me.IcSincronizado Then Return False
            If Not .NoLogNtkConvencional = Me.NoLogNtkConvencional Then Return False
            If Not .NoTransacaoTEF = Me.NoTransacaoTEF Then Return False

        End With

        Return True

    End Function

    ''' <summary>
    ''' Asks the data layer for the number to give a new record; it is called only from _incluir,
    ''' and only when the number is 0.
    ''' </summary>
    Private Function _consultarIdentificadorLogNtkConvencional(ByRef dal As ILogNtkConvencionalDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Collects validation failures and throws them together in one ErroValidacaoException. The
    ''' only check runs in Alteracao mode: the checksum now stored for the key must equal
    ''' NoCheckSum, or the row has changed since it was loaded. The whole method is skipped while
    ''' IcSincronizando is True.
    ''' </summary>
    Private Sub _validar()

        Dim dal As ILogNtkConvencionalDAL = FabricaDeDados.FabricarLogNtkConvencionalDAL()

        ' Failures are gathered before throwing so the caller gets every message at once; with the
        ' single check below, the list holds at most one entry.
        Dim lista As New List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = False

        ' Returning here skips the checksum comparison, so a write made while synchronizing goes
        ' ahead whatever checksum is stored.
        If Me.IcSincronizando Then Exit Sub

        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then

            ' Example: the object was loaded with NoCheckSum 8 and another write has since left 9
            ' in the database. 9 differs from 8, so the entry below is added and the save throws.
            Dim novoNoCheckSum As Integer = dal._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.NoLogNtkConvencional)
            If novoNoCheckSum <> Me.NoCheckSum Then
                lista.Add(New ExceptionValidacaoVO("CdLogNtkConvencional", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErro = True
            End If

        End If

        ' The message is built from CdPessoaUsuaria; for 42 it reads "Erro na validação da 42",
        ' and the list carries the individual messages.
        If icErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdPessoaUsuaria.ToString()), Nothing, lista)
        End If

    End Sub

End Class
