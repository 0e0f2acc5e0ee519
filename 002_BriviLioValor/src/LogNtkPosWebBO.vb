' Holds one row of a transaction log table, with one property per column, and moves it between
' memory and the database through an ILogNtkPosWebDAL from FabricaDeDados and the BancoDeDados
' handle given at construction. _consultar loads a row by the key pair CdPessoaUsuaria and
' NoLogNtkPosWeb. _salvar picks _incluir or _alterar from NoEdicaoObjeto, or asks the data layer
' whether the row exists, and _excluir removes the row. Before any write, _validar checks the key
' pair and, in edit mode, compares the stored checksum with the one loaded earlier. _alterar
' writes only when a copy reloaded from the database differs from this object field by field.
Imports BriviLio.Valor.Comum

''' <summary>
''' Both key properties use 0 to mean "not set". _consultar and _validar reject a zero key, and
''' _incluir replaces a zero NoLogNtkPosWeb with a new identifier from the data layer. Every data
''' property setter raises a shared dirty flag, but only when the value really changes. The control
''' properties NoCheckSum, NoEdicaoObjeto and IcSincronizando store their value and change nothing
''' else.
''' </summary>
Public Class LogNtkPosWebBO
    Private _conexao As System.Data.Common.DbConnection

    ''' <summary>
    ''' Each field from here down to _vIRTMERCHIdentificadorComercianteSistema backs one public
    ''' property. _consultar reads it from the column of the same name with an underscore after the
    ''' leading prefix, for example AUTEXTREF_IdentificadorTransacaoExclusivoAdquirente or
    ''' Cd_PessoaUsuaria. On the write side the data layer is handed the whole object.
    ''' </summary>
    Private _aUTEXTREFIdentificadorTransacaoExclusivoAdquirente As String
    Private _aUTHCODECodigoDeAutorizacao As String
    Private _aUTHSYSTNomeAdquirente As String
    Private _aUTLOCREFIdentificadorTransacaoExclusivoSistema As String
    Private _aUTMERCHIDIdentificadorComercianteAdquirente As String
    Private _aUTRESPCODECasoTransacaoChegueSistemaAutorizador As String
    ''' <summary>
    ''' Several money values like this one are held as String, while TOTAMNT is an Integer.
    ''' _consultar converts each column with CType to the declared type, so a stored value that
    ''' cannot convert to that type makes the whole load throw.
    ''' </summary>
    Private _bOARDINGTAXValorDaTaxaEmbarque As String
    Private _cARDENTMODEUmaTransacaoAtualRetornoDeUmFallback As String
    Private _cARDNAMENomeDoCartaoOuEmissor As String
    Private _cARDPARCPANNumeroCartaoMascarado As String
    Private _cARDTYPEModalidadeTransacaoCartao As Integer
    Private _cASHBACKAMTValorDoSaqueTroco As String
    ''' <summary>
    ''' First half of the row key. It must be nonzero before _consultar or _validar will go on,
    ''' because both compare it with Nothing, which for an Integer is 0.
    ''' </summary>
    Private _cdPessoaUsuaria As Integer
    ''' <summary>
    ''' Char fields like this one get String.Empty in Limpar and in _consultar when the column is
    ''' null. The implicit conversion of an empty string to Char gives the null character Chr(0),
    ''' not an empty value.
    ''' </summary>
    Private _cHOLDVERIFverificaçãoOfflineDaSenha As Char
    Private _cURRENCYCodigoDeMoeda As Integer
    ''' <summary>
    ''' Held as a Long, wider than the Integer date and time fields of the original transaction
    ''' (TRNORIGDATE and TRNORIGTIME). A null column loads as 0.
    ''' </summary>
    Private _dATETIMEDataHoraTransacao As Long
    Private _dISCOUNTAMTValorDescontoConcedidoPeloProvedor As String
    Private _dUEAMNTValorPeloUsuario As String
    Private _fINTYPEModalidadeFinanciamentoDaTransacao As Integer
    Private _fISCALREFNumeroDaFatura As String
    ''' <summary>
    ''' A persisted flag, unlike _icSincronizando below. It is loaded, cloned, compared and cleared
    ''' like any data column, and its setter marks the object dirty.
    ''' </summary>
    Private _icSincronizado As Boolean
    Private _iNSTALLMDATEDadosVencimentoPrimeiraParcela As String
    Private _iNSTALLMENTSQuantidadeDeParcelas As Integer
    Private _lANGUAGEIdiomaUsadoParaInterfaceComCliente As Char
    Private _mERCHADDDATA1NumeroReferenciaTransacaoAutomaçãoComercial As String
    Private _mERCHADDDATA2NiveisAdicionaisNegocio As String
    Private _mERCHADDDATA3DadosAdicionaisNegocio As String
    Private _mERCHADDDATA4DadosAdicionaisNegocio As String
    Private _mERCHANTCNPJCPFCnpjOuCPF As String
    ''' <summary>
    ''' Uses -1 rather than 0 as its empty value, both in Limpar and when the column is null in
    ''' _consultar. _objetoEIgual does not compare it, so when this is the only field that changed,
    ''' _alterar sees no difference and does not write.
    ''' </summary>
    Private _noBDFezAtualizacao As Integer
    ''' <summary>
    ''' Second half of the row key, with _cdPessoaUsuaria. 0 means not yet assigned, and _incluir
    ''' fills that case from the data layer's identifier query.
    ''' </summary>
    Private _noLogNtkPosWeb As Integer
    Private _noTransacaoTEF As Integer
    Private _oPERATIONTransacaoRealizada As String
    Private _pNDAUTEXTREFReferenciaParaProvedorTransaçãoEstaPendente As String
    Private _pNDAUTHSYSTNomeProvedorParaQualExisteUmatransacaoPendente As String
    Private _pNDAUTLOCREFReferenciaParaOrganizacaoErro As String
    Private _pNDVIRTMERCHIdentificadorEstabelecimentoExisteCorrentePendente As String
    Private _pRODUCTNAMENomeTipoProdutoUtilizado As String
    Private _rCPTCHOLDERComprovanteViaPortador As String
    Private _rCPTCHSHORTComprovanteViaReduzida As String
    Private _rCPTFULLComprovanteViaCompleta As String
    Private _rCPTMERCHComprovanteViaEstabelecimento As String
    Private _rEADJUSTEDAMNTValorTotalDaTransacaoReajustado As String
    Private _rEQNUMIdentificadorExclusivoTransacao As Integer
    Private _rESULTCasoSejaExecutadoFuncaoRetornada As String
    Private _rESULTMSGCodigoDeErro As String
    Private _tIPAMOUNTValorDaTaxaDeServico As String
    Private _tOTAMNTValorFinalTransacao As Integer
    Private _tRNORIGAUTHCodigoAutorizacaoTransacaoOriginal As String
    Private _tRNORIGDATEDataTransacaoOriginal As Integer
    Private _tRNORIGNSUNumeroReferenciaDaTransacaoOriginal As String
    Private _tRNORIGTIMEHorarioTransacaoOriginal As Integer
    Private _vIRTMERCHIdentificadorComercianteSistema As Integer

    ''' <summary>
    ''' Checksum of the row as last loaded by _consultar. In edit mode _validar compares it with the
    ''' value the data layer reports now, so it must come from a recent load. Its setter does not
    ''' mark the object dirty, _objetoEIgual does not compare it and _clonarObjeto does not copy it.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Tells _salvar whether to insert or update, and tells _validar whether to run the checksum
    ''' check. Neither Limpar nor _consultar changes it.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' While True, _validar returns at once and skips the checksum check and both key checks.
    ''' </summary>
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' Database handle passed to every data-layer call. Copies made by _clonarObjeto share the same
    ''' handle.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Friend, so only code in the same assembly creates instances. Fields start at the .NET
    ''' defaults (Nothing for strings, 0 for numbers), not at the values Limpar sets, so
    ''' NoBDFezAtualizacao is 0 rather than -1 until Limpar or a load runs.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    ''' <summary>
    ''' Setters of this pattern compare with &lt;&gt; before storing, so assigning the current value
    ''' leaves the dirty flag alone. For String properties VB treats Nothing and an empty string as
    ''' equal. Setting String.Empty on a field that is still Nothing therefore neither stores it nor
    ''' marks the object dirty.
    ''' </summary>
    Public Property AUTEXTREFIdentificadorTransacaoExclusivoAdquirente() As String
        Get
            Return _aUTEXTREFIdentificadorTransacaoExclusivoAdquirente
        End Get
        Set(value As String)
            If _aUTEXTREFIdentificadorTransacaoExclusivoAdquirente <> value Then
                _aUTEXTREFIdentificadorTransacaoExclusivoAdquirente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property AUTHCODECodigoDeAutorizacao() As String
        Get
            Return _aUTHCODECodigoDeAutorizacao
        End Get
        Set(value As String)
            If _aUTHCODECodigoDeAutorizacao <> value Then
                _aUTHCODECodigoDeAutorizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property AUTHSYSTNomeAdquirente() As String
        Get
            Return _aUTHSYSTNomeAdquirente
        End Get
        Set(value As String)
            If _aUTHSYSTNomeAdquirente <> value Then
                _aUTHSYSTNomeAdquirente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property AUTLOCREFIdentificadorTransacaoExclusivoSistema() As String
        Get
            Return _aUTLOCREFIdentificadorTransacaoExclusivoSistema
        End Get
        Set(value As String)
            If _aUTLOCREFIdentificadorTransacaoExclusivoSistema <> value Then
                _aUTLOCREFIdentificadorTransacaoExclusivoSistema = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property AUTMERCHIDIdentificadorComercianteAdquirente() As String
        Get
            Return _aUTMERCHIDIdentificadorComercianteAdquirente
        End Get
        Set(value As String)
            If _aUTMERCHIDIdentificadorComercianteAdquirente <> value Then
                _aUTMERCHIDIdentificadorComercianteAdquirente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property AUTRESPCODECasoTransacaoChegueSistemaAutorizador() As String
        Get
            Return _aUTRESPCODECasoTransacaoChegueSistemaAutorizador
        End Get
        Set(value As String)
            If _aUTRESPCODECasoTransacaoChegueSistemaAutorizador <> value Then
                _aUTRESPCODECasoTransacaoChegueSistemaAutorizador = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property BOARDINGTAXValorDaTaxaEmbarque() As String
        Get
            Return _bOARDINGTAXValorDaTaxaEmbarque
        End Get
        Set(value As String)
            If _bOARDINGTAXValorDaTaxaEmbarque <> value Then
                _bOARDINGTAXValorDaTaxaEmbarque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CARDENTMODEUmaTransacaoAtualRetornoDeUmFallback() As String
        Get
            Return _cARDENTMODEUmaTransacaoAtualRetornoDeUmFallback
        End Get
        Set(value As String)
            If _cARDENTMODEUmaTransacaoAtualRetornoDeUmFallback <> value Then
                _cARDENTMODEUmaTransacaoAtualRetornoDeUmFallback = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CARDNAMENomeDoCartaoOuEmissor() As String
        Get
            Return _cARDNAMENomeDoCartaoOuEmissor
        End Get
        Set(value As String)
            If _cARDNAMENomeDoCartaoOuEmissor <> value Then
                _cARDNAMENomeDoCartaoOuEmissor = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CARDPARCPANNumeroCartaoMascarado() As String
        Get
            Return _cARDPARCPANNumeroCartaoMascarado
        End Get
        Set(value As String)
            If _cARDPARCPANNumeroCartaoMascarado <> value Then
                _cARDPARCPANNumeroCartaoMascarado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CARDTYPEModalidadeTransacaoCartao() As Integer
        Get
            Return _cARDTYPEModalidadeTransacaoCartao
        End Get
        Set(value As Integer)
            If _cARDTYPEModalidadeTransacaoCartao <> value Then
                _cARDTYPEModalidadeTransacaoCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CASHBACKAMTValorDoSaqueTroco() As String
        Get
            Return _cASHBACKAMTValorDoSaqueTroco
        End Get
        Set(value As String)
            If _cASHBACKAMTValorDoSaqueTroco <> value Then
                _cASHBACKAMTValorDoSaqueTroco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Changing the key here does not reload anything. The next _consultar, _salvar or _excluir
    ''' simply uses the new value.
    ''' </summary>
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CHOLDVERIFverificaçãoOfflineDaSenha() As Char
        Get
            Return _cHOLDVERIFverificaçãoOfflineDaSenha
        End Get
        Set(value As Char)
            If _cHOLDVERIFverificaçãoOfflineDaSenha <> value Then
                _cHOLDVERIFverificaçãoOfflineDaSenha = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CURRENCYCodigoDeMoeda() As Integer
        Get
            Return _cURRENCYCodigoDeMoeda
        End Get
        Set(value As Integer)
            If _cURRENCYCodigoDeMoeda <> value Then
                _cURRENCYCodigoDeMoeda = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DATETIMEDataHoraTransacao() As Long
        Get
            Return _dATETIMEDataHoraTransacao
        End Get
        Set(value As Long)
            If _dATETIMEDataHoraTransacao <> value Then
                _dATETIMEDataHoraTransacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DISCOUNTAMTValorDescontoConcedidoPeloProvedor() As String
        Get
            Return _dISCOUNTAMTValorDescontoConcedidoPeloProvedor
        End Get
        Set(value As String)
            If _dISCOUNTAMTValorDescontoConcedidoPeloProvedor <> value Then
                _dISCOUNTAMTValorDescontoConcedidoPeloProvedor = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DUEAMNTValorPeloUsuario() As String
        Get
            Return _dUEAMNTValorPeloUsuario
        End Get
        Set(value As String)
            If _dUEAMNTValorPeloUsuario <> value Then
                _dUEAMNTValorPeloUsuario = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property FINTYPEModalidadeFinanciamentoDaTransacao() As Integer
        Get
            Return _fINTYPEModalidadeFinanciamentoDaTransacao
        End Get
        Set(value As Integer)
            If _fINTYPEModalidadeFinanciamentoDaTransacao <> value Then
                _fINTYPEModalidadeFinanciamentoDaTransacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property FISCALREFNumeroDaFatura() As String
        Get
            Return _fISCALREFNumeroDaFatura
        End Get
        Set(value As String)
            If _fISCALREFNumeroDaFatura <> value Then
                _fISCALREFNumeroDaFatura = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property INSTALLMDATEDadosVencimentoPrimeiraParcela() As String
        Get
            Return _iNSTALLMDATEDadosVencimentoPrimeiraParcela
        End Get
        Set(value As String)
            If _iNSTALLMDATEDadosVencimentoPrimeiraParcela <> value Then
                _iNSTALLMDATEDadosVencimentoPrimeiraParcela = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property INSTALLMENTSQuantidadeDeParcelas() As Integer
        Get
            Return _iNSTALLMENTSQuantidadeDeParcelas
        End Get
        Set(value As Integer)
            If _iNSTALLMENTSQuantidadeDeParcelas <> value Then
                _iNSTALLMENTSQuantidadeDeParcelas = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property LANGUAGEIdiomaUsadoParaInterfaceComCliente() As Char
        Get
            Return _lANGUAGEIdiomaUsadoParaInterfaceComCliente
        End Get
        Set(value As Char)
            If _lANGUAGEIdiomaUsadoParaInterfaceComCliente <> value Then
                _lANGUAGEIdiomaUsadoParaInterfaceComCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property MERCHADDDATA1NumeroReferenciaTransacaoAutomaçãoComercial() As String
        Get
            Return _mERCHADDDATA1NumeroReferenciaTransacaoAutomaçãoComercial
        End Get
        Set(value As String)
            If _mERCHADDDATA1NumeroReferenciaTransacaoAutomaçãoComercial <> value Then
                _mERCHADDDATA1NumeroReferenciaTransacaoAutomaçãoComercial = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property MERCHADDDATA2NiveisAdicionaisNegocio() As String
        Get
            Return _mERCHADDDATA2NiveisAdicionaisNegocio
        End Get
        Set(value As String)
            If _mERCHADDDATA2NiveisAdicionaisNegocio <> value Then
                _mERCHADDDATA2NiveisAdicionaisNegocio = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property MERCHADDDATA3DadosAdicionaisNegocio() As String
        Get
            Return _mERCHADDDATA3DadosAdicionaisNegocio
        End Get
        Set(value As String)
            If _mERCHADDDATA3DadosAdicionaisNegocio <> value Then
                _mERCHADDDATA3DadosAdicionaisNegocio = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property MERCHADDDATA4DadosAdicionaisNegocio() As String
        Get
            Return _mERCHADDDATA4DadosAdicionaisNegocio
        End Get
        Set(value As String)
            If _mERCHADDDATA4DadosAdicionaisNegocio <> value Then
                _mERCHADDDATA4DadosAdicionaisNegocio = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property MERCHANTCNPJCPFCnpjOuCPF() As String
        Get
            Return _mERCHANTCNPJCPFCnpjOuCPF
        End Get
        Set(value As String)
            If _mERCHANTCNPJCPFCnpjOuCPF <> value Then
                _mERCHANTCNPJCPFCnpjOuCPF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoBDFezAtualizacao() As Integer
        Get
            Return _noBDFezAtualizacao
        End Get
        Set(value As Integer)
            If _noBDFezAtualizacao <> value Then
                _noBDFezAtualizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' A nonzero value set before _incluir is kept. Only 0 is replaced by a generated identifier.
    ''' </summary>
    Public Property NoLogNtkPosWeb() As Integer
        Get
            Return _noLogNtkPosWeb
        End Get
        Set(value As Integer)
            If _noLogNtkPosWeb <> value Then
                _noLogNtkPosWeb = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoTransacaoTEF() As Integer
        Get
            Return _noTransacaoTEF
        End Get
        Set(value As Integer)
            If _noTransacaoTEF <> value Then
                _noTransacaoTEF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property OPERATIONTransacaoRealizada() As String
        Get
            Return _oPERATIONTransacaoRealizada
        End Get
        Set(value As String)
            If _oPERATIONTransacaoRealizada <> value Then
                _oPERATIONTransacaoRealizada = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property PNDAUTEXTREFReferenciaParaProvedorTransaçãoEstaPendente() As String
        Get
            Return _pNDAUTEXTREFReferenciaParaProvedorTransaçãoEstaPendente
        End Get
        Set(value As String)
            If _pNDAUTEXTREFReferenciaParaProvedorTransaçãoEstaPendente <> value Then
                _pNDAUTEXTREFReferenciaParaProvedorTransaçãoEstaPendente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property PNDAUTHSYSTNomeProvedorParaQualExisteUmatransacaoPendente() As String
        Get
            Return _pNDAUTHSYSTNomeProvedorParaQualExisteUmatransacaoPendente
        End Get
        Set(value As String)
            If _pNDAUTHSYSTNomeProvedorParaQualExisteUmatransacaoPendente <> value Then
                _pNDAUTHSYSTNomeProvedorParaQualExisteUmatransacaoPendente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property PNDAUTLOCREFReferenciaParaOrganizacaoErro() As String
        Get
            Return _pNDAUTLOCREFReferenciaParaOrganizacaoErro
        End Get
        Set(value As String)
            If _pNDAUTLOCREFReferenciaParaOrganizacaoErro <> value Then
                _pNDAUTLOCREFReferenciaParaOrganizacaoErro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property PNDVIRTMERCHIdentificadorEstabelecimentoExisteCorrentePendente() As String
        Get
            Return _pNDVIRTMERCHIdentificadorEstabelecimentoExisteCorrentePendente
        End Get
        Set(value As String)
            If _pNDVIRTMERCHIdentificadorEstabelecimentoExisteCorrentePendente <> value Then
                _pNDVIRTMERCHIdentificadorEstabelecimentoExisteCorrentePendente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property PRODUCTNAMENomeTipoProdutoUtilizado() As String
        Get
            Return _pRODUCTNAMENomeTipoProdutoUtilizado
        End Get
        Set(value As String)
            If _pRODUCTNAMENomeTipoProdutoUtilizado <> value Then
                _pRODUCTNAMENomeTipoProdutoUtilizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property RCPTCHOLDERComprovanteViaPortador() As String
        Get
            Return _rCPTCHOLDERComprovanteViaPortador
        End Get
        Set(value As String)
            If _rCPTCHOLDERComprovanteViaPortador <> value Then
                _rCPTCHOLDERComprovanteViaPortador = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property RCPTCHSHORTComprovanteViaReduzida() As String
        Get
            Return _rCPTCHSHORTComprovanteViaReduzida
        End Get
        Set(value As String)
            If _rCPTCHSHORTComprovanteViaReduzida <> value Then
                _rCPTCHSHORTComprovanteViaReduzida = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property RCPTFULLComprovanteViaCompleta() As String
        Get
            Return _rCPTFULLComprovanteViaCompleta
        End Get
        Set(value As String)
            If _rCPTFULLComprovanteViaCompleta <> value Then
                _rCPTFULLComprovanteViaCompleta = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property RCPTMERCHComprovanteViaEstabelecimento() As String
        Get
            Return _rCPTMERCHComprovanteViaEstabelecimento
        End Get
        Set(value As String)
            If _rCPTMERCHComprovanteViaEstabelecimento <> value Then
                _rCPTMERCHComprovanteViaEstabelecimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property READJUSTEDAMNTValorTotalDaTransacaoReajustado() As String
        Get
            Return _rEADJUSTEDAMNTValorTotalDaTransacaoReajustado
        End Get
        Set(value As String)
            If _rEADJUSTEDAMNTValorTotalDaTransacaoReajustado <> value Then
                _rEADJUSTEDAMNTValorTotalDaTransacaoReajustado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property REQNUMIdentificadorExclusivoTransacao() As Integer
        Get
            Return _rEQNUMIdentificadorExclusivoTransacao
        End Get
        Set(value As Integer)
            If _rEQNUMIdentificadorExclusivoTransacao <> value Then
                _rEQNUMIdentificadorExclusivoTransacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property RESULTCasoSejaExecutadoFuncaoRetornada() As String
        Get
            Return _rESULTCasoSejaExecutadoFuncaoRetornada
        End Get
        Set(value As String)
            If _rESULTCasoSejaExecutadoFuncaoRetornada <> value Then
                _rESULTCasoSejaExecutadoFuncaoRetornada = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property RESULTMSGCodigoDeErro() As String
        Get
            Return _rESULTMSGCodigoDeErro
        End Get
        Set(value As String)
            If _rESULTMSGCodigoDeErro <> value Then
                _rESULTMSGCodigoDeErro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property TIPAMOUNTValorDaTaxaDeServico() As String
        Get
            Return _tIPAMOUNTValorDaTaxaDeServico
        End Get
        Set(value As String)
            If _tIPAMOUNTValorDaTaxaDeServico <> value Then
                _tIPAMOUNTValorDaTaxaDeServico = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property TOTAMNTValorFinalTransacao() As Integer
        Get
            Return _tOTAMNTValorFinalTransacao
        End Get
        Set(value As Integer)
            If _tOTAMNTValorFinalTransacao <> value Then
                _tOTAMNTValorFinalTransacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property TRNORIGAUTHCodigoAutorizacaoTransacaoOriginal() As String
        Get
            Return _tRNORIGAUTHCodigoAutorizacaoTransacaoOriginal
        End Get
        Set(value As String)
            If _tRNORIGAUTHCodigoAutorizacaoTransacaoOriginal <> value Then
                _tRNORIGAUTHCodigoAutorizacaoTransacaoOriginal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property TRNORIGDATEDataTransacaoOriginal() As Integer
        Get
            Return _tRNORIGDATEDataTransacaoOriginal
        End Get
        Set(value As Integer)
            If _tRNORIGDATEDataTransacaoOriginal <> value Then
                _tRNORIGDATEDataTransacaoOriginal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property TRNORIGNSUNumeroReferenciaDaTransacaoOriginal() As String
        Get
            Return _tRNORIGNSUNumeroReferenciaDaTransacaoOriginal
        End Get
        Set(value As String)
            If _tRNORIGNSUNumeroReferenciaDaTransacaoOriginal <> value Then
                _tRNORIGNSUNumeroReferenciaDaTransacaoOriginal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property TRNORIGTIMEHorarioTransacaoOriginal() As Integer
        Get
            Return _tRNORIGTIMEHorarioTransacaoOriginal
        End Get
        Set(value As Integer)
            If _tRNORIGTIMEHorarioTransacaoOriginal <> value Then
                _tRNORIGTIMEHorarioTransacaoOriginal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VIRTMERCHIdentificadorComercianteSistema() As Integer
        Get
            Return _vIRTMERCHIdentificadorComercianteSistema
        End Get
        Set(value As Integer)
            If _vIRTMERCHIdentificadorComercianteSistema <> value Then
                _vIRTMERCHIdentificadorComercianteSistema = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Plain setter with no change detection, so restoring a checksum never makes the object look
    ''' modified.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property

    ''' <summary>
    ''' Set by the caller before _salvar. Incluir forces an insert, and Alterar forces an update
    ''' with the checksum check. Any other value makes _salvar ask the data layer whether the row
    ''' exists.
    ''' </summary>
    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property
    ''' <summary>
    ''' Informa se o objeto esta sincronizando
    ''' </summary>
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property
    ''' <summary>
    ''' Read-only view of the handle. Only the constructor and DefinirBDados replace it.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    ''' <summary>
    ''' Resets every data field and the checksum by writing the fields directly, so the dirty flag
    ''' keeps whatever value it had. NoEdicaoObjeto, IcSincronizando and the database handle are
    ''' left as they were. After Limpar both keys are 0, so _consultar throws until they are set
    ''' again, and _incluir would request a new NoLogNtkPosWeb.
    ''' </summary>
    Public Sub Limpar()
        _aUTEXTREFIdentificadorTransacaoExclusivoAdquirente = String.Empty
        _aUTHCODECodigoDeAutorizacao = String.Empty
        _aUTHSYSTNomeAdquirente = String.Empty
        _aUTLOCREFIdentificadorTransacaoExclusivoSistema = String.Empty
        _aUTMERCHIDIdentificadorComercianteAdquirente = String.Empty
        _aUTRESPCODECasoTransacaoChegueSistemaAutorizador = String.Empty
        _bOARDINGTAXValorDaTaxaEmbarque = String.Empty
        _cARDENTMODEUmaTransacaoAtualRetornoDeUmFallback = String.Empty
        _cARDNAMENomeDoCartaoOuEmissor = String.Empty
        _cARDPARCPANNumeroCartaoMascarado = String.Empty
        _cARDTYPEModalidadeTransacaoCartao = 0
        _cASHBACKAMTValorDoSaqueTroco = String.Empty
        _cdPessoaUsuaria = 0
        _cHOLDVERIFverificaçãoOfflineDaSenha = String.Empty
        _cURRENCYCodigoDeMoeda = 0
        _dATETIMEDataHoraTransacao = 0
        _dISCOUNTAMTValorDescontoConcedidoPeloProvedor = String.Empty
        _dUEAMNTValorPeloUsuario = String.Empty
        _fINTYPEModalidadeFinanciamentoDaTransacao = 0
        _fISCALREFNumeroDaFatura = String.Empty
        _icSincronizado = False
        _iNSTALLMDATEDadosVencimentoPrimeiraParcela = String.Empty
        _iNSTALLMENTSQuantidadeDeParcelas = 0
        _lANGUAGEIdiomaUsadoParaInterfaceComCliente = String.Empty
        _mERCHADDDATA1NumeroReferenciaTransacaoAutomaçãoComercial = String.Empty
        _mERCHADDDATA2NiveisAdicionaisNegocio = String.Empty
        _mERCHADDDATA3DadosAdicionaisNegocio = String.Empty
        _mERCHADDDATA4DadosAdicionaisNegocio = String.Empty
        _mERCHANTCNPJCPFCnpjOuCPF = String.Empty
        ' -1 matches what _consultar assigns when the No_BDFezAtualizacao column is null.
        _noBDFezAtualizacao = -1
        _noLogNtkPosWeb = 0
        _noTransacaoTEF = 0
        _oPERATIONTransacaoRealizada = String.Empty
        _pNDAUTEXTREFReferenciaParaProvedorTransaçãoEstaPendente = String.Empty
        _pNDAUTHSYSTNomeProvedorParaQualExisteUmatransacaoPendente = String.Empty
        _pNDAUTLOCREFReferenciaParaOrganizacaoErro = String.Empty
        _pNDVIRTMERCHIdentificadorEstabelecimentoExisteCorrentePendente = String.Empty
        _pRODUCTNAMENomeTipoProdutoUtilizado = String.Empty
        _rCPTCHOLDERComprovanteViaPortador = String.Empty
        _rCPTCHSHORTComprovanteViaReduzida = String.Empty
        _rCPTFULLComprovanteViaCompleta = String.Empty
        _rCPTMERCHComprovanteViaEstabelecimento = String.Empty
        _rEADJUSTEDAMNTValorTotalDaTransacaoReajustado = String.Empty
        _rEQNUMIdentificadorExclusivoTransacao = 0
        _rESULTCasoSejaExecutadoFuncaoRetornada = String.Empty
        _rESULTMSGCodigoDeErro = String.Empty
        _tIPAMOUNTValorDaTaxaDeServico = String.Empty
        _tOTAMNTValorFinalTransacao = 0
        _tRNORIGAUTHCodigoAutorizacaoTransacaoOriginal = String.Empty
        _tRNORIGDATEDataTransacaoOriginal = 0
        _tRNORIGNSUNumeroReferenciaDaTransacaoOriginal = String.Empty
        _tRNORIGTIMEHorarioTransacaoOriginal = 0
        _vIRTMERCHIdentificadorComercianteSistema = 0
        ' After this reset, an edit-mode save passes the checksum check only if the data layer
        ' also reports 0 for the row.
        _noCheckSum = 0
    End Sub
    ''' <summary>
    ''' Dirty flag shared by all data property setters. It is cleared only at the end of _consultar.
    ''' Nothing in this class reads it except FoiAtualizado; _alterar instead decides whether to
    ''' write by reloading the row and comparing.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    ''' <summary>
    ''' Reports whether any data property changed value since the object was created or last loaded
    ''' by _consultar. A _consultar that finds no row also clears it.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Swaps the handle used by later data-layer calls. Copies made afterwards by _clonarObjeto
    ''' take the new handle, and copies made earlier keep the old one.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    ''' <summary>
    ''' Loads the row for CdPessoaUsuaria and NoLogNtkPosWeb into this object through the property
    ''' setters. Each null column becomes the empty value of its type: String.Empty, 0, False, or -1
    ''' for No_BDFezAtualizacao. When the reader returns no row, every field keeps its previous
    ''' value and no error is raised.
    ''' </summary>
    Friend Sub _consultar()
        ' Comparing an Integer with Nothing compares it with 0, so a zero in either key throws
        ' before any database access. For example, CdPessoaUsuaria 3 with NoLogNtkPosWeb 0 throws
        ' here.
        If CdPessoaUsuaria = Nothing OrElse NoLogNtkPosWeb = Nothing Then
            Throw New Exception("Erro na consulta da LogNtkPosWeb, não foi informado o código para pesquisa")
        End If

        ' A new data-layer object is taken from the factory on every call; nothing is cached
        ' between calls.
        Dim LogNtkPosWebDALObjeto As ILogNtkPosWebDAL = FabricaDeDados.FabricarLogNtkPosWebDAL
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Try

            ' The fourth argument is passed as 0. The reader that comes back is closed by the
            ' Finally block below, whatever happens in between.
            dr = LogNtkPosWebDALObjeto._consultar(BDados, CdPessoaUsuaria, NoLogNtkPosWeb, 0)
            ' Only the first row is read; any further rows the query returns are ignored.
            If dr.Read Then
                ' Every column follows the same rule. DBNull becomes the empty value of the
                ' property type; anything else is converted with CType and assigned through the
                ' property, which raises the dirty flag if the value differs.
                If Not dr("AUTEXTREF_IdentificadorTransacaoExclusivoAdquirente") Is DBNull.Value Then
                    Me.AUTEXTREFIdentificadorTransacaoExclusivoAdquirente = CType(dr("AUTEXTREF_IdentificadorTransacaoExclusivoAdquirente"), String)
                Else
                    Me.AUTEXTREFIdentificadorTransacaoExclusivoAdquirente = String.Empty
                End If
                If Not dr("AUTHCODE_CodigoDeAutorizacao") Is DBNull.Value Then
                    Me.AUTHCODECodigoDeAutorizacao = CType(dr("AUTHCODE_CodigoDeAutorizacao"), String)
                Else
                    Me.AUTHCODECodigoDeAutorizacao = String.Empty
                End If
                If Not dr("AUTHSYST_NomeAdquirente") Is DBNull.Value Then
                    Me.AUTHSYSTNomeAdquirente = CType(dr("AUTHSYST_NomeAdquirente"), String)
                Else
                    Me.AUTHSYSTNomeAdquirente = String.Empty
                End If
                If Not dr("AUTLOCREF_IdentificadorTransacaoExclusivoSistema") Is DBNull.Value Then
                    Me.AUTLOCREFIdentificadorTransacaoExclusivoSistema = CType(dr("AUTLOCREF_IdentificadorTransacaoExclusivoSistema"), String)
                Else
                    Me.AUTLOCREFIdentificadorTransacaoExclusivoSistema = String.Empty
                End If
                If Not dr("AUTMERCHID_IdentificadorComercianteAdquirente") Is DBNull.Value Then
                    Me.AUTMERCHIDIdentificadorComercianteAdquirente = CType(dr("AUTMERCHID_IdentificadorComercianteAdquirente"), String)
                Else
                    Me.AUTMERCHIDIdentificadorComercianteAdquirente = String.Empty
                End If
                If Not dr("AUTRESPCODE_CasoTransacaoChegueSistemaAutorizador") Is DBNull.Value Then
                    Me.AUTRESPCODECasoTransacaoChegueSistemaAutorizador = CType(dr("AUTRESPCODE_CasoTransacaoChegueSistemaAutorizador"), String)
                Else
                    Me.AUTRESPCODECasoTransacaoChegueSistemaAutorizador = String.Empty
                End If
                If Not dr("BOARDINGTAX_ValorDaTaxaEmbarque") Is DBNull.Value Then
                    Me.BOARDINGTAXValorDaTaxaEmbarque = CType(dr("BOARDINGTAX_ValorDaTaxaEmbarque"), String)
                Else
                    Me.BOARDINGTAXValorDaTaxaEmbarque = String.Empty
                End If
                If Not dr("CARDENTMODE_UmaTransacaoAtualRetornoDeUmFallback") Is DBNull.Value Then
                    Me.CARDENTMODEUmaTransacaoAtualRetornoDeUmFallback = CType(dr("CARDENTMODE_UmaTransacaoAtualRetornoDeUmFallback"), String)
                Else
                    Me.CARDENTMODEUmaTransacaoAtualRetornoDeUmFallback = String.Empty
                End If
                If Not dr("CARDNAME_NomeDoCartaoOuEmissor") Is DBNull.Value Then
                    Me.CARDNAMENomeDoCartaoOuEmissor = CType(dr("CARDNAME_NomeDoCartaoOuEmissor"), String)
                Else
                    Me.CARDNAMENomeDoCartaoOuEmissor = String.Empty
                End If
                If Not dr("CARDPARCPAN_NumeroCartaoMascarado") Is DBNull.Value Then
                    Me.CARDPARCPANNumeroCartaoMascarado = CType(dr("CARDPARCPAN_NumeroCartaoMascarado"), String)
                Else
                    Me.CARDPARCPANNumeroCartaoMascarado = String.Empty
                End If
                If Not dr("CARDTYPE_ModalidadeTransacaoCartao") Is DBNull.Value Then
                    Me.CARDTYPEModalidadeTransacaoCartao = CType(dr("CARDTYPE_ModalidadeTransacaoCartao"), Integer)
                Else
                    Me.CARDTYPEModalidadeTransacaoCartao = 0
                End If
                If Not dr("CASHBACKAMT_ValorDoSaqueTroco") Is DBNull.Value Then
                    Me.CASHBACKAMTValorDoSaqueTroco = CType(dr("CASHBACKAMT_ValorDoSaqueTroco"), String)
                Else
                    Me.CASHBACKAMTValorDoSaqueTroco = String.Empty
                End If
                ' The key columns are written back too, so after a load CdPessoaUsuaria and
                ' NoLogNtkPosWeb hold the stored values.
                If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                    Me.CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                Else
                    Me.CdPessoaUsuaria = 0
                End If
                ' CType of a stored string to Char keeps only its first character.
                If Not dr("CHOLDVERIF_verificaçãoOfflineDaSenha") Is DBNull.Value Then
                    Me.CHOLDVERIFverificaçãoOfflineDaSenha = CType(dr("CHOLDVERIF_verificaçãoOfflineDaSenha"), Char)
                Else
                    Me.CHOLDVERIFverificaçãoOfflineDaSenha = String.Empty
                End If
                If Not dr("CURRENCY_CodigoDeMoeda") Is DBNull.Value Then
                    Me.CURRENCYCodigoDeMoeda = CType(dr("CURRENCY_CodigoDeMoeda"), Integer)
                Else
                    Me.CURRENCYCodigoDeMoeda = 0
                End If
                ' The date-time column is converted to Long, and a null becomes 0.
                If Not dr("DATETIME_DataHoraTransacao") Is DBNull.Value Then
                    Me.DATETIMEDataHoraTransacao = CType(dr("DATETIME_DataHoraTransacao"), Long)
                Else
                    Me.DATETIMEDataHoraTransacao = 0
                End If
                If Not dr("DISCOUNTAMT_ValorDescontoConcedidoPeloProvedor") Is DBNull.Value Then
                    Me.DISCOUNTAMTValorDescontoConcedidoPeloProvedor = CType(dr("DISCOUNTAMT_ValorDescontoConcedidoPeloProvedor"), String)
                Else
                    Me.DISCOUNTAMTValorDescontoConcedidoPeloProvedor = String.Empty
                End If
                If Not dr("DUEAMNT_ValorPeloUsuario") Is DBNull.Value Then
                    Me.DUEAMNTValorPeloUsuario = CType(dr("DUEAMNT_ValorPeloUsuario"), String)
                Else
                    Me.DUEAMNTValorPeloUsuario = String.Empty
                End If
                If Not dr("FINTYPE_ModalidadeFinanciamentoDaTransacao") Is DBNull.Value Then
                    Me.FINTYPEModalidadeFinanciamentoDaTransacao = CType(dr("FINTYPE_ModalidadeFinanciamentoDaTransacao"), Integer)
                Else
                    Me.FINTYPEModalidadeFinanciamentoDaTransacao = 0
                End If
                If Not dr("FISCALREF_NumeroDaFatura") Is DBNull.Value Then
                    Me.FISCALREFNumeroDaFatura = CType(dr("FISCALREF_NumeroDaFatura"), String)
                Else
                    Me.FISCALREFNumeroDaFatura = String.Empty
                End If
                ' A null flag loads as False.
                If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                    Me.IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                Else
                    Me.IcSincronizado = False
                End If
                If Not dr("INSTALLMDATE_DadosVencimentoPrimeiraParcela") Is DBNull.Value Then
                    Me.INSTALLMDATEDadosVencimentoPrimeiraParcela = CType(dr("INSTALLMDATE_DadosVencimentoPrimeiraParcela"), String)
                Else
                    Me.INSTALLMDATEDadosVencimentoPrimeiraParcela = String.Empty
                End If
                If Not dr("INSTALLMENTS_QuantidadeDeParcelas") Is DBNull.Value Then
                    Me.INSTALLMENTSQuantidadeDeParcelas = CType(dr("INSTALLMENTS_QuantidadeDeParcelas"), Integer)
                Else
                    Me.INSTALLMENTSQuantidadeDeParcelas = 0
                End If
                If Not dr("LANGUAGE_IdiomaUsadoParaInterfaceComCliente") Is DBNull.Value Then
                    Me.LANGUAGEIdiomaUsadoParaInterfaceComCliente = CType(dr("LANGUAGE_IdiomaUsadoParaInterfaceComCliente"), Char)
                Else
                    Me.LANGUAGEIdiomaUsadoParaInterfaceComCliente = String.Empty
                End If
                If Not dr("MERCHADDDATA1_NumeroReferenciaTransacaoAutomaçãoComercial") Is DBNull.Value Then
                    Me.MERCHADDDATA1NumeroReferenciaTransacaoAutomaçãoComercial = CType(dr("MERCHADDDATA1_NumeroReferenciaTransacaoAutomaçãoComercial"), String)
                Else
                    Me.MERCHADDDATA1NumeroReferenciaTransacaoAutomaçãoComercial = String.Empty
                End If
                If Not dr("MERCHADDDATA2_NiveisAdicionaisNegocio") Is DBNull.Value Then
                    Me.MERCHADDDATA2NiveisAdicionaisNegocio = CType(dr("MERCHADDDATA2_NiveisAdicionaisNegocio"), String)
                Else
                    Me.MERCHADDDATA2NiveisAdicionaisNegocio = String.Empty
                End If
                If Not dr("MERCHADDDATA3_DadosAdicionaisNegocio") Is DBNull.Value Then
                    Me.MERCHADDDATA3DadosAdicionaisNegocio = CType(dr("MERCHADDDATA3_DadosAdicionaisNegocio"), String)
                Else
                    Me.MERCHADDDATA3DadosAdicionaisNegocio = String.Empty
                End If
                If Not dr("MERCHADDDATA4_DadosAdicionaisNegocio") Is DBNull.Value Then
                    Me.MERCHADDDATA4DadosAdicionaisNegocio = CType(dr("MERCHADDDATA4_DadosAdicionaisNegocio"), String)
                Else
                    Me.MERCHADDDATA4DadosAdicionaisNegocio = String.Empty
                End If
                If Not dr("MERCHANTCNPJCPF_CnpjOuCPF") Is DBNull.Value Then
                    Me.MERCHANTCNPJCPFCnpjOuCPF = CType(dr("MERCHANTCNPJCPF_CnpjOuCPF"), String)
                Else
                    Me.MERCHANTCNPJCPFCnpjOuCPF = String.Empty
                End If
                ' -1 is this column's empty value, matching Limpar.
                If Not dr("No_BDFezAtualizacao") Is DBNull.Value Then
                    Me.NoBDFezAtualizacao = CType(dr("No_BDFezAtualizacao"), Integer)
                Else
                    Me.NoBDFezAtualizacao = -1
                End If
                If Not dr("No_LogNtkPosWeb") Is DBNull.Value Then
                    Me.NoLogNtkPosWeb = CType(dr("No_LogNtkPosWeb"), Integer)
                Else
                    Me.NoLogNtkPosWeb = 0
                End If
                If Not dr("No_TransacaoTEF") Is DBNull.Value Then
                    Me.NoTransacaoTEF = CType(dr("No_TransacaoTEF"), Integer)
                Else
                    Me.NoTransacaoTEF = 0
                End If
                If Not dr("OPERATION_TransacaoRealizada") Is DBNull.Value Then
                    Me.OPERATIONTransacaoRealizada = CType(dr("OPERATION_TransacaoRealizada"), String)
                Else
                    Me.OPERATIONTransacaoRealizada = String.Empty
                End If
                If Not dr("PNDAUTEXTREF_ReferenciaParaProvedorTransaçãoEstaPendente") Is DBNull.Value Then
                    Me.PNDAUTEXTREFReferenciaParaProvedorTransaçãoEstaPendente = CType(dr("PNDAUTEXTREF_ReferenciaParaProvedorTransaçãoEstaPendente"), String)
                Else
                    Me.PNDAUTEXTREFReferenciaParaProvedorTransaçãoEstaPendente = String.Empty
                End If
                If Not dr("PNDAUTHSYST_NomeProvedorParaQualExisteUmatransacaoPendente") Is DBNull.Value Then
                    Me.PNDAUTHSYSTNomeProvedorParaQualExisteUmatransacaoPendente = CType(dr("PNDAUTHSYST_NomeProvedorParaQualExisteUmatransacaoPendente"), String)
                Else
                    Me.PNDAUTHSYSTNomeProvedorParaQualExisteUmatransacaoPendente = String.Empty
                End If
                If Not dr("PNDAUTLOCREF_ReferenciaParaOrganizacaoErro") Is DBNull.Value Then
                    Me.PNDAUTLOCREFReferenciaParaOrganizacaoErro = CType(dr("PNDAUTLOCREF_ReferenciaParaOrganizacaoErro"), String)
                Else
                    Me.PNDAUTLOCREFReferenciaParaOrganizacaoErro = String.Empty
                End If
                If Not dr("PNDVIRTMERCH_IdentificadorEstabelecimentoExisteCorrentePendente") Is DBNull.Value Then
                    Me.PNDVIRTMERCHIdentificadorEstabelecimentoExisteCorrentePendente = CType(dr("PNDVIRTMERCH_IdentificadorEstabelecimentoExisteCorrentePendente"), String)
                Else
                    Me.PNDVIRTMERCHIdentificadorEstabelecimentoExisteCorrentePendente = String.Empty
                End If
                If Not dr("PRODUCTNAME_NomeTipoProdutoUtilizado") Is DBNull.Value Then
                    Me.PRODUCTNAMENomeTipoProdutoUtilizado = CType(dr("PRODUCTNAME_NomeTipoProdutoUtilizado"), String)
                Else
                    Me.PRODUCTNAMENomeTipoProdutoUtilizado = String.Empty
                End If
                If Not dr("RCPTCHOLDER_ComprovanteViaPortador") Is DBNull.Value Then
                    Me.RCPTCHOLDERComprovanteViaPortador = CType(dr("RCPTCHOLDER_ComprovanteViaPortador"), String)
                Else
                    Me.RCPTCHOLDERComprovanteViaPortador = String.Empty
                End If
                If Not dr("RCPTCHSHORT_ComprovanteViaReduzida") Is DBNull.Value Then
                    Me.RCPTCHSHORTComprovanteViaReduzida = CType(dr("RCPTCHSHORT_ComprovanteViaReduzida"), String)
                Else
                    Me.RCPTCHSHORTComprovanteViaReduzida = String.Empty
                End If
                If Not dr("RCPTFULL_ComprovanteViaCompleta") Is DBNull.Value Then
                    Me.RCPTFULLComprovanteViaCompleta = CType(dr("RCPTFULL_ComprovanteViaCompleta"), String)
                Else
                    Me.RCPTFULLComprovanteViaCompleta = String.Empty
                End If
                If Not dr("RCPTMERCH_ComprovanteViaEstabelecimento") Is DBNull.Value Then
                    Me.RCPTMERCHComprovanteViaEstabelecimento = CType(dr("RCPTMERCH_ComprovanteViaEstabelecimento"), String)
                Else
                    Me.RCPTMERCHComprovanteViaEstabelecimento = String.Empty
                End If
                If Not dr("READJUSTEDAMNT_ValorTotalDaTransacaoReajustado") Is DBNull.Value Then
                    Me.READJUSTEDAMNTValorTotalDaTransacaoReajustado = CType(dr("READJUSTEDAMNT_ValorTotalDaTransacaoReajustado"), String)
                Else
                    Me.READJUSTEDAMNTValorTotalDaTransacaoReajustado = String.Empty
                End If
                If Not dr("REQNUM_IdentificadorExclusivoTransacao") Is DBNull.Value Then
                    Me.REQNUMIdentificadorExclusivoTransacao = CType(dr("REQNUM_IdentificadorExclusivoTransacao"), Integer)
                Else
                    Me.REQNUMIdentificadorExclusivoTransacao = 0
                End If
                If Not dr("RESULT_CasoSejaExecutadoFuncaoRetornada") Is DBNull.Value Then
                    Me.RESULTCasoSejaExecutadoFuncaoRetornada = CType(dr("RESULT_CasoSejaExecutadoFuncaoRetornada"), String)
                Else
                    Me.RESULTCasoSejaExecutadoFuncaoRetornada = String.Empty
                End If
                If Not dr("RESULTMSG_CodigoDeErro") Is DBNull.Value Then
                    Me.RESULTMSGCodigoDeErro = CType(dr("RESULTMSG_CodigoDeErro"), String)
                Else
                    Me.RESULTMSGCodigoDeErro = String.Empty
                End If
                If Not dr("TIPAMOUNT_ValorDaTaxaDeServico") Is DBNull.Value Then
                    Me.TIPAMOUNTValorDaTaxaDeServico = CType(dr("TIPAMOUNT_ValorDaTaxaDeServico"), String)
                Else
                    Me.TIPAMOUNTValorDaTaxaDeServico = String.Empty
                End If
                ' Loaded as an Integer, unlike the other amounts, which stay strings.
                If Not dr("TOTAMNT_ValorFinalTransacao") Is DBNull.Value Then
                    Me.TOTAMNTValorFinalTransacao = CType(dr("TOTAMNT_ValorFinalTransacao"), Integer)
                Else
                    Me.TOTAMNTValorFinalTransacao = 0
                End If
                If Not dr("TRNORIGAUTH_CodigoAutorizacaoTransacaoOriginal") Is DBNull.Value Then
                    Me.TRNORIGAUTHCodigoAutorizacaoTransacaoOriginal = CType(dr("TRNORIGAUTH_CodigoAutorizacaoTransacaoOriginal"), String)
                Else
                    Me.TRNORIGAUTHCodigoAutorizacaoTransacaoOriginal = String.Empty
                End If
                If Not dr("TRNORIGDATE_DataTransacaoOriginal") Is DBNull.Value Then
                    Me.TRNORIGDATEDataTransacaoOriginal = CType(dr("TRNORIGDATE_DataTransacaoOriginal"), Integer)
                Else
                    Me.TRNORIGDATEDataTransacaoOriginal = 0
                End If
                If Not dr("TRNORIGNSU_NumeroReferenciaDaTransacaoOriginal") Is DBNull.Value Then
                    Me.TRNORIGNSUNumeroReferenciaDaTransacaoOriginal = CType(dr("TRNORIGNSU_NumeroReferenciaDaTransacaoOriginal"), String)
                Else
                    Me.TRNORIGNSUNumeroReferenciaDaTransacaoOriginal = String.Empty
                End If
                If Not dr("TRNORIGTIME_HorarioTransacaoOriginal") Is DBNull.Value Then
                    Me.TRNORIGTIMEHorarioTransacaoOriginal = CType(dr("TRNORIGTIME_HorarioTransacaoOriginal"), Integer)
                Else
                    Me.TRNORIGTIMEHorarioTransacaoOriginal = 0
                End If
                If Not dr("VIRTMERCH_IdentificadorComercianteSistema") Is DBNull.Value Then
                    Me.VIRTMERCHIdentificadorComercianteSistema = CType(dr("VIRTMERCH_IdentificadorComercianteSistema"), Integer)
                Else
                    Me.VIRTMERCHIdentificadorComercianteSistema = 0
                End If
                ' The checksum goes through a setter that leaves the dirty flag alone. _validar
                ' compares it with the stored value later when editing.
                If Not dr("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = CType(dr("No_CheckSum"), Integer)
                Else
                    Me.NoCheckSum = 0
                End If
            End If
            ' Cleared after the assignments because the setters above raised the flag while
            ' copying the row. It runs even when no row was found.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader whether the load succeeded or threw. dr is still Nothing only if
            ' the data layer's query itself failed.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Routes to insert or update, and the Integer results of _incluir and _alterar are discarded.
    ''' With NoEdicaoObjeto set to neither Incluir nor Alterar, it asks the data layer whether the
    ''' key exists. For example, key (3, 15) found means _alterar, and not found means _incluir. On
    ''' that path NoEdicaoObjeto is not Alterar, so _validar skips the checksum comparison.
    ''' </summary>
    Friend Sub _salvar()
        Try
            ' An explicit edit mode skips the existence query entirely. Incluir on a key that
            ' already exists still goes to _incluir, and the data layer's insert decides what
            ' happens.
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim LogNtkPosWebDALObjeto As ILogNtkPosWebDAL = FabricaDeDados.FabricarLogNtkPosWebDAL
                ' The answer is not stored in NoEdicaoObjeto, so the next _salvar asks the data
                ' layer again.
                If LogNtkPosWebDALObjeto._existe(BDados, Me.CdPessoaUsuaria, Me.NoLogNtkPosWeb) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Returns the NoLogNtkPosWeb the row was inserted with. The identifier is fetched before
    ''' _validar because validation rejects a zero NoLogNtkPosWeb. Example: with 0 on entry and the
    ''' data layer returning 15, the property becomes 15, validation runs, the object is inserted
    ''' and 15 is returned.
    ''' </summary>
    Friend Function _incluir() As Integer

        Try
            Dim LogNtkPosWebDalObjeto As ILogNtkPosWebDAL = FabricaDeDados.FabricarLogNtkPosWebDAL()
            ' CType(Nothing, Integer) is 0, so this test means the identifier has not been
            ' assigned yet.
            If Me.NoLogNtkPosWeb = CType(Nothing, Integer) Then
                ' The new identifier goes through the setter, which raises the dirty flag.
                Me.NoLogNtkPosWeb = _consultarIdentificadorLogNtkPosWeb(LogNtkPosWebDalObjeto)
            End If

            _validar()
            LogNtkPosWebDalObjeto._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
        ' Reached only when neither validation nor the insert threw.
        Return Me.NoLogNtkPosWeb
    End Function
    ''' <summary>
    ''' Validates first, then writes only if the stored row differs from this object. When nothing
    ''' differs, Exit Function leaves the Integer result at its default, so the caller gets 0
    ''' instead of NoLogNtkPosWeb.
    ''' </summary>
    Friend Function _alterar() As Integer
        Try

            ' Running validation first means a stale checksum or a zero key fails before
            ' _registroFoiAlterado spends a read on reloading the row.
            _validar()

            Dim LogNtkPosWebDalObjeto As ILogNtkPosWebDAL = FabricaDeDados.FabricarLogNtkPosWebDAL

            ' A row that cannot be found counts as unchanged, so nothing is written in that case
            ' either.
            If _registroFoiAlterado() Then
                LogNtkPosWebDalObjeto._alterar(BDados, Me)
            Else
                Exit Function
            End If

        Catch ex As Exception
            Throw ex
        End Try
        Return Me.NoLogNtkPosWeb
    End Function
    ''' <summary>
    ''' Deletes by the key pair without calling _validar, so no checksum check or zero-key check
    ''' happens here.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim LogNtkPosWebDalObjeto As ILogNtkPosWebDAL = FabricaDeDados.FabricarLogNtkPosWebDAL
            ' Only the keys are sent, so the other fields of this object play no part in choosing
            ' the row to remove.
            LogNtkPosWebDalObjeto._excluir(BDados, Me.CdPessoaUsuaria, Me.NoLogNtkPosWeb)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Builds a copy carrying this object's keys, reloads the stored row into the copy with
    ''' _consultar, then compares. Example: this object has AUTHCODE "B" and the stored row has "A".
    ''' The copy ends with "A", _objetoEIgual returns False, and this returns True. If no row
    ''' matches the keys, the copy keeps this object's values and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        ' A copy is needed because _consultar overwrites the fields of the object it runs on;
        ' running it on Me would throw away the pending edits.
        Dim LogNtkPosWebBO = _clonarObjeto()
        ' Throws the key error of _consultar if either key is 0. _alterar avoids that by
        ' validating first, unless IcSincronizando is set.
        LogNtkPosWebBO._consultar()
        Return Not _objetoEIgual(LogNtkPosWebBO)
    End Function
    ''' <summary>
    ''' Copies every data property through the setters into a new instance that shares this object's
    ''' database handle. NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied, so the copy
    ''' has checksum 0 and the default edit mode.
    ''' </summary>
    Friend Function _clonarObjeto() As LogNtkPosWebBO
        Dim LogNtkPosWebObjeto As New LogNtkPosWebBO(BDados)
        With LogNtkPosWebObjeto
            .AUTEXTREFIdentificadorTransacaoExclusivoAdquirente = Me.AUTEXTREFIdentificadorTransacaoExclusivoAdquirente
            .AUTHCODECodigoDeAutorizacao = Me.AUTHCODECodigoDeAutorizacao
            .AUTHSYSTNomeAdquirente = Me.AUTHSYSTNomeAdquirente
            .AUTLOCREFIdentificadorTransacaoExclusivoSistema = Me.AUTLOCREFIdentificadorTransacaoExclusivoSistema
            .AUTMERCHIDIdentificadorComercianteAdquirente = Me.AUTMERCHIDIdentificadorComercianteAdquirente
            .AUTRESPCODECasoTransacaoChegueSistemaAutorizador = Me.AUTRESPCODECasoTransacaoChegueSistemaAutorizador
            .BOARDINGTAXValorDaTaxaEmbarque = Me.BOARDINGTAXValorDaTaxaEmbarque
            .CARDENTMODEUmaTransacaoAtualRetornoDeUmFallback = Me.CARDENTMODEUmaTransacaoAtualRetornoDeUmFallback
            .CARDNAMENomeDoCartaoOuEmissor = Me.CARDNAMENomeDoCartaoOuEmissor
            .CARDPARCPANNumeroCartaoMascarado = Me.CARDPARCPANNumeroCartaoMascarado
            .CARDTYPEModalidadeTransacaoCartao = Me.CARDTYPEModalidadeTransacaoCartao
            .CASHBACKAMTValorDoSaqueTroco = Me.CASHBACKAMTValorDoSaqueTroco
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CHOLDVERIFverificaçãoOfflineDaSenha = Me.CHOLDVERIFverificaçãoOfflineDaSenha
            .CURRENCYCodigoDeMoeda = Me.CURRENCYCodigoDeMoeda
            .DATETIMEDataHoraTransacao = Me.DATETIMEDataHoraTransacao
            .DISCOUNTAMTValorDescontoConcedidoPeloProvedor = Me.DISCOUNTAMTValorDescontoConcedidoPeloProvedor
            .DUEAMNTValorPeloUsuario = Me.DUEAMNTValorPeloUsuario
            .FINTYPEModalidadeFinanciamentoDaTransacao = Me.FINTYPEModalidadeFinanciamentoDaTransacao
            .FISCALREFNumeroDaFatura = Me.FISCALREFNumeroDaFatura
            .IcSincronizado = Me.IcSincronizado
            .INSTALLMDATEDadosVencimentoPrimeiraParcela = Me.INSTALLMDATEDadosVencimentoPrimeiraParcela
            .INSTALLMENTSQuantidadeDeParcelas = Me.INSTALLMENTSQuantidadeDeParcelas
            .LANGUAGEIdiomaUsadoParaInterfaceComCliente = Me.LANGUAGEIdiomaUsadoParaInterfaceComCliente
            .MERCHADDDATA1NumeroReferenciaTransacaoAutomaçãoComercial = Me.MERCHADDDATA1NumeroReferenciaTransacaoAutomaçãoComercial
            .MERCHADDDATA2NiveisAdicionaisNegocio = Me.MERCHADDDATA2NiveisAdicionaisNegocio
            .MERCHADDDATA3DadosAdicionaisNegocio = Me.MERCHADDDATA3DadosAdicionaisNegocio
            .MERCHADDDATA4DadosAdicionaisNegocio = Me.MERCHADDDATA4DadosAdicionaisNegocio
            .MERCHANTCNPJCPFCnpjOuCPF = Me.MERCHANTCNPJCPFCnpjOuCPF
            .NoBDFezAtualizacao = Me.NoBDFezAtualizacao
            ' Keys are copied so that the copy's _consultar looks up the same row as this object.
            .NoLogNtkPosWeb = Me.NoLogNtkPosWeb
            .NoTransacaoTEF = Me.NoTransacaoTEF
            .OPERATIONTransacaoRealizada = Me.OPERATIONTransacaoRealizada
            .PNDAUTEXTREFReferenciaParaProvedorTransaçãoEstaPendente = Me.PNDAUTEXTREFReferenciaParaProvedorTransaçãoEstaPendente
            .PNDAUTHSYSTNomeProvedorParaQualExisteUmatransacaoPendente = Me.PNDAUTHSYSTNomeProvedorParaQualExisteUmatransacaoPendente
            .PNDAUTLOCREFReferenciaParaOrganizacaoErro = Me.PNDAUTLOCREFReferenciaParaOrganizacaoErro
            .PNDVIRTMERCHIdentificadorEstabelecimentoExisteCorrentePendente = Me.PNDVIRTMERCHIdentificadorEstabelecimentoExisteCorrentePendente
            .PRODUCTNAMENomeTipoProdutoUtilizado = Me.PRODUCTNAMENomeTipoProdutoUtilizado
            .RCPTCHOLDERComprovanteViaPortador = Me.RCPTCHOLDERComprovanteViaPortador
            .RCPTCHSHORTComprovanteViaReduzida = Me.RCPTCHSHORTComprovanteViaReduzida
            .RCPTFULLComprovanteViaCompleta = Me.RCPTFULLComprovanteViaCompleta
            .RCPTMERCHComprovanteViaEstabelecimento = Me.RCPTMERCHComprovanteViaEstabelecimento
            .READJUSTEDAMNTValorTotalDaTransacaoReajustado = Me.READJUSTEDAMNTValorTotalDaTransacaoReajustado
            .REQNUMIdentificadorExclusivoTransacao = Me.REQNUMIdentificadorExclusivoTransacao
            .RESULTCasoSejaExecutadoFuncaoRetornada = Me.RESULTCasoSejaExecutadoFuncaoRetornada
            .RESULTMSGCodigoDeErro = Me.RESULTMSGCodigoDeErro
            .TIPAMOUNTValorDaTaxaDeServico = Me.TIPAMOUNTValorDaTaxaDeServico
            .TOTAMNTValorFinalTransacao = Me.TOTAMNTValorFinalTransacao
            .TRNORIGAUTHCodigoAutorizacaoTransacaoOriginal = Me.TRNORIGAUTHCodigoAutorizacaoTransacaoOriginal
            .TRNORIGDATEDataTransacaoOriginal = Me.TRNORIGDATEDataTransacaoOriginal
            .TRNORIGNSUNumeroReferenciaDaTransacaoOriginal = Me.TRNORIGNSUNumeroReferenciaDaTransacaoOriginal
            .TRNORIGTIMEHorarioTransacaoOriginal = Me.TRNORIGTIMEHorarioTransacaoOriginal
            .VIRTMERCHIdentificadorComercianteSistema = Me.VIRTMERCHIdentificadorComercianteSistema
        End With
        Return LogNtkPosWebObjeto
    End Function
    ''' <summary>
    ''' Compares the data properties one by one and returns False at the first difference;
    ''' NoBDFezAtualizacao and NoCheckSum are not compared. VB's &lt;&gt; treats Nothing and an
    ''' empty string as equal, so a field that is Nothing here and String.Empty in the reloaded copy
    ''' counts as unchanged.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal LogNtkPosWebBO As LogNtkPosWebBO) As Boolean
        With LogNtkPosWebBO
            If .AUTEXTREFIdentificadorTransacaoExclusivoAdquirente <> Me.AUTEXTREFIdentificadorTransacaoExclusivoAdquirente Then
                Return False
            ElseIf .AUTHCODECodigoDeAutorizacao <> Me.AUTHCODECodigoDeAutorizacao Then
                Return False
            ElseIf .AUTHSYSTNomeAdquirente <> Me.AUTHSYSTNomeAdquirente Then
                Return False
            ElseIf .AUTLOCREFIdentificadorTransacaoExclusivoSistema <> Me.AUTLOCREFIdentificadorTransacaoExclusivoSistema Then
                Return False
            ElseIf .AUTMERCHIDIdentificadorComercianteAdquirente <> Me.AUTMERCHIDIdentificadorComercianteAdquirente Then
                Return False
            ElseIf .AUTRESPCODECasoTransacaoChegueSistemaAutorizador <> Me.AUTRESPCODECasoTransacaoChegueSistemaAutorizador Then
                Return False
            ElseIf .BOARDINGTAXValorDaTaxaEmbarque <> Me.BOARDINGTAXValorDaTaxaEmbarque Then
                Return False
            ElseIf .CARDENTMODEUmaTransacaoAtualRetornoDeUmFallback <> Me.CARDENTMODEUmaTransacaoAtualRetornoDeUmFallback Then
                Return False
            ElseIf .CARDNAMENomeDoCartaoOuEmissor <> Me.CARDNAMENomeDoCartaoOuEmissor Then
                Return False
            ElseIf .CARDPARCPANNumeroCartaoMascarado <> Me.CARDPARCPANNumeroCartaoMascarado Then
                Return False
            ElseIf .CARDTYPEModalidadeTransacaoCartao <> Me.CARDTYPEModalidadeTransacaoCartao Then
                Return False
            ElseIf .CASHBACKAMTValorDoSaqueTroco <> Me.CASHBACKAMTValorDoSaqueTroco Then
                Return False
            ElseIf .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
                Return False
            ElseIf .CHOLDVERIFverificaçãoOfflineDaSenha <> Me.CHOLDVERIFverificaçãoOfflineDaSenha Then
                Return False
            ElseIf .CURRENCYCodigoDeMoeda <> Me.CURRENCYCodigoDeMoeda Then
                Return False
            ElseIf .DATETIMEDataHoraTransacao <> Me.DATETIMEDataHoraTransacao Then
                Return False
            ElseIf .DISCOUNTAMTValorDescontoConcedidoPeloProvedor <> Me.DISCOUNTAMTValorDescontoConcedidoPeloProvedor Then
                Return False
            ElseIf .DUEAMNTValorPeloUsuario <> Me.DUEAMNTValorPeloUsuario Then
                Return False
            ElseIf .FINTYPEModalidadeFinanciamentoDaTransacao <> Me.FINTYPEModalidadeFinanciamentoDaTransacao Then
                Return False
            ElseIf .FISCALREFNumeroDaFatura <> Me.FISCALREFNumeroDaFatura Then
                Return False
            ElseIf .IcSincronizado <> Me.IcSincronizado Then
                Return False
            ElseIf .INSTALLMDATEDadosVencimentoPrimeiraParcela <> Me.INSTALLMDATEDadosVencimentoPrimeiraParcela Then
                Return False
            ElseIf .INSTALLMENTSQuantidadeDeParcelas <> Me.INSTALLMENTSQuantidadeDeParcelas Then
                Return False
            ElseIf .LANGUAGEIdiomaUsadoParaInterfaceComCliente <> Me.LANGUAGEIdiomaUsadoParaInterfaceComCliente Then
                Return False
            ElseIf .MERCHADDDATA1NumeroReferenciaTransacaoAutomaçãoComercial <> Me.MERCHADDDATA1NumeroReferenciaTransacaoAutomaçãoComercial Then
                Return False
            ElseIf .MERCHADDDATA2NiveisAdicionaisNegocio <> Me.MERCHADDDATA2NiveisAdicionaisNegocio Then
                Return False
            ElseIf .MERCHADDDATA3DadosAdicionaisNegocio <> Me.MERCHADDDATA3DadosAdicionaisNegocio Then
                Return False
            ElseIf .MERCHADDDATA4DadosAdicionaisNegocio <> Me.MERCHADDDATA4DadosAdicionaisNegocio Then
                Return False
            ElseIf .MERCHANTCNPJCPFCnpjOuCPF <> Me.MERCHANTCNPJCPFCnpjOuCPF Then
                Return False
            ElseIf .NoLogNtkPosWeb <> Me.NoLogNtkPosWeb Then
                Return False
            ElseIf .NoTransacaoTEF <> Me.NoTransacaoTEF Then
                Return False
            ElseIf .OPERATIONTransacaoRealizada <> Me.OPERATIONTransacaoRealizada Then
                Return False
            ElseIf .PNDAUTEXTREFReferenciaParaProvedorTransaçãoEstaPendente <> Me.PNDAUTEXTREFReferenciaParaProvedorTransaçãoEstaPendente Then
                Return False
            ElseIf .PNDAUTHSYSTNomeProvedorParaQualExisteUmatransacaoPendente <> Me.PNDAUTHSYSTNomeProvedorParaQualExisteUmatransacaoPendente Then
                Return False
            ElseIf .PNDAUTLOCREFReferenciaParaOrganizacaoErro <> Me.PNDAUTLOCREFReferenciaParaOrganizacaoErro Then
                Return False
            ElseIf .PNDVIRTMERCHIdentificadorEstabelecimentoExisteCorrentePendente <> Me.PNDVIRTMERCHIdentificadorEstabelecimentoExisteCorrentePendente Then
                Return False
            ElseIf .PRODUCTNAMENomeTipoProdutoUtilizado <> Me.PRODUCTNAMENomeTipoProdutoUtilizado Then
                Return False
            ElseIf .RCPTCHOLDERComprovanteViaPortador <> Me.RCPTCHOLDERComprovanteViaPortador Then
                Return False
            ElseIf .RCPTCHSHORTComprovanteViaReduzida <> Me.RCPTCHSHORTComprovanteViaReduzida Then
                Return False
            ElseIf .RCPTFULLComprovanteViaCompleta <> Me.RCPTFULLComprovanteViaCompleta Then
                Return False
            ElseIf .RCPTMERCHComprovanteViaEstabelecimento <> Me.RCPTMERCHComprovanteViaEstabelecimento Then
                Return False
            ElseIf .READJUSTEDAMNTValorTotalDaTransacaoReajustado <> Me.READJUSTEDAMNTValorTotalDaTransacaoReajustado Then
                Return False
            ElseIf .REQNUMIdentificadorExclusivoTransacao <> Me.REQNUMIdentificadorExclusivoTransacao Then
                Return False
            ElseIf .RESULTCasoSejaExecutadoFuncaoRetornada <> Me.RESULTCasoSejaExecutadoFuncaoRetornada Then
                Return False
            ElseIf .RESULTMSGCodigoDeErro <> Me.RESULTMSGCodigoDeErro Then
                Return False
            ElseIf .TIPAMOUNTValorDaTaxaDeServico <> Me.TIPAMOUNTValorDaTaxaDeServico Then
                Return False
            ElseIf .TOTAMNTValorFinalTransacao <> Me.TOTAMNTValorFinalTransacao Then
                Return False
            ElseIf .TRNORIGAUTHCodigoAutorizacaoTransacaoOriginal <> Me.TRNORIGAUTHCodigoAutorizacaoTransacaoOriginal Then
                Return False
            ElseIf .TRNORIGDATEDataTransacaoOriginal <> Me.TRNORIGDATEDataTransacaoOriginal Then
                Return False
            ElseIf .TRNORIGNSUNumeroReferenciaDaTransacaoOriginal <> Me.TRNORIGNSUNumeroReferenciaDaTransacaoOriginal Then
                Return False
            ElseIf .TRNORIGTIMEHorarioTransacaoOriginal <> Me.TRNORIGTIMEHorarioTransacaoOriginal Then
                Return False
            ElseIf .VIRTMERCHIdentificadorComercianteSistema <> Me.VIRTMERCHIdentificadorComercianteSistema Then
                Return False
            Else
                Return True
            End If
        End With
    End Function
    ''' <summary>
    ''' Asks the data layer for the next identifier using this object's handle. How that identifier
    ''' is chosen is left to the data layer.
    ''' </summary>
    Private Function _consultarIdentificadorLogNtkPosWeb(ByRef dal As ILogNtkPosWebDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function
    ''' <summary>
    ''' Collects every failed rule and throws one ErroValidacaoException carrying them all. A caller
    ''' can see, for example, both a stale checksum and a missing CdPessoaUsuaria in a single error.
    ''' Nothing is thrown when every rule passes.
    ''' </summary>
    Private Sub _validar()
        Dim LogNtkPosWebDAL As ILogNtkPosWebDAL = FabricaDeDados.FabricarLogNtkPosWebDAL
        ' Errors pile up here rather than being thrown one at a time.
        Dim Validacoes As New List(Of ExceptionValidacaoVO)()
        Dim erro As Boolean = False

        ' Synchronization runs skip every check, so zero keys then go on to the data layer or
        ' _consultar unchecked.
        If Me.IcSincronizando Then
            Exit Sub
        End If


        ' Optimistic check, run only in Alterar mode: the checksum the data layer reports now must
        ' equal NoCheckSum as loaded. Example: a row loaded with 7 for which the data layer now
        ' reports 8 gives 8 <> 7, and the save is refused until the object is reloaded.
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
            If LogNtkPosWebDAL._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.NoLogNtkPosWeb) <> Me.NoCheckSum Then
                Validacoes.Add(New ExceptionValidacaoVO("CdLogNtkPosWeb", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                erro = True
            End If
        End If
        ' Zero keys are reported even in edit mode, after the checksum query above has already run
        ' with them.
        If CdPessoaUsuaria = CType(Nothing, Integer) Then
            Validacoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório o CdPessoaUsuaria na tabela do LogNtkPosWeb"))
            erro = True
        End If
        If NoLogNtkPosWeb = CType(Nothing, Integer) Then
            Validacoes.Add(New ExceptionValidacaoVO("CdKardex", "Obrigatório o NoLogNtkPosWeb na tabela do LogNtkPosWeb"))
            erro = True
        End If
        ' The message shows the NoLogNtkPosWeb value, which is 0 when that key is the one missing.
        If erro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.NoLogNtkPosWeb.ToString()), Nothing, Validacoes)
        End If
    End Sub

End Class
