' Keeps one receipt-type record in memory and moves it to and from storage. The record is
' identified by the pair CdPessoaUsuaria and CdTipoRecebimento, and each operation gets an
' ITipoRecebimentoDAL from FabricaDeDados. Every data setter raises a shared change flag when its
' value really changes, and _consultar fills the fields from the first row of a keyed query and
' then lowers that flag. _salvar chooses _incluir or _alterar from NoEdicaoObjeto, or from an
' existence check when neither mode is set. Both call _validar before writing, and _alterar writes
' only when a freshly loaded copy of the stored row differs from this object.
Imports BriviLio.Valor.Comum

''' <summary>
''' Only code in the same assembly can create instances, because the constructor is Friend. Each
''' instance carries the BancoDeDados it was given, and every DAL call below passes that object
''' along, including the calls made on copies built by _clonarObjeto.
''' </summary>
Public Class TipoRecebimentoBO
    ''' <summary>
    ''' This field and _cdTipoRecebimento together form the key. _consultar, _validar, _excluir, the
    ''' existence test in _salvar and the checksum lookup all receive the pair, and _consultar and
    ''' _validar reject a zero in either one.
    ''' </summary>
    Private _cdPessoaUsuaria As Int32
    Private _cdAdministradoraFidelidade As Int32
    Private _cdBandeiraCartao As Int32
    Private _cdGrupoTipoRecebimento As Int32
    ''' <summary>
    ''' This key part is stored as a Byte, so it can only hold 0 to 255. Zero means no identifier
    ''' has been assigned yet, and it makes _incluir ask the DAL for one before validating.
    ''' </summary>
    Private _cdTipoRecebimento As Byte
    Private _dsCadastroECF As String
    Private _flAceitarDataAtual As Boolean
    Private _flAceitarDataFutura As Boolean
    Private _flAceitarDataPassada As Boolean
    Private _flAceitarDuplicidade As Boolean
    Private _flAceitarValorNegativo As Boolean
    Private _flAceitarValorPositivo As Boolean
    Private _flAvisarParaAnotaNumero As Boolean
    Private _flDigAgencia As Boolean
    Private _flDigBanco As Boolean
    Private _flDigCmc7 As Boolean
    Private _flDigConta As Boolean
    Private _flDigNumero As Boolean
    Private _flDigOperacao As Boolean
    Private _flDisCobranca As Boolean
    Private _flDisParaSuprimento As Boolean
    Private _fleCartaFrete As Boolean
    Private _fleCheque As Boolean
    Private _fleChequeTroco As Boolean
    Private _fleChequeTrocoRetornado As Boolean
    Private _CdModoAutorizacaoRecebimento As Int32
    Private _fleTransferenciaBanco As Boolean
    Private _fleValeTrocoCartaFrete As Boolean
    Private _flPermitidoTroco As Boolean
    Private _flPermitirTrocoNaVenda As Boolean
    Private _flSomarNoFaturamento As Boolean
    Private _iceGeradoDeTefOuTecban As Boolean
    Private _icEHaverEmitido As Boolean
    Private _icEHaverRecebido As Boolean
    Private _icEResgateFidelidade As Boolean
    Private _icExigirRecebimentoMesmoValorCompra As Boolean
    Private _icPermitirSomenteUmCombustivelPorCupom As Boolean
    Private _icSincronizado As Boolean
    Private _nmMensagem As String
    Private _nmTipoRecebimento As String
    ''' <summary>
    ''' This is an ordinary data column: it is loaded, copied, compared and flagged like the other
    ''' data fields. NoCheckSum further down is the value that _validar checks.
    ''' </summary>
    Private _noChecksumPAF As Int32
    Private _noSequenciaColunaRelatorioRecebimentos As Int32
    Private _noTipoPagamento As Byte
    Private _noTipoVencimento As Byte
    Private _vlAdmitidoDiferencaValorCompraERecebimento As Decimal
    ''' <summary>
    ''' These four strings are read by _consultar and reset by Limpar. _clonarObjeto does not copy
    ''' them and _objetoEIgual does not compare them, so a change to only these values never makes
    ''' _alterar write.
    ''' </summary>
    Private _dsTipoPagamento As String
    Private _dsTipoVencimento As String
    Private _nmBandeiraCartao As String
    Private _dsGrupoTipoRecebimento As String
    Private _noFormaPagamentoNfe As Int32
    Private _noTipoIntegracaoRecebimento As Int32
    Private _icAceitoPOS As Boolean
    ''' <summary>
    ''' _consultar fills this from the No_CheckSum column. In Alterar mode, _validar compares it
    ''' with the value the DAL reports for the stored row. It is neither copied into clones nor part
    ''' of the equality test.
    ''' </summary>
    Private _noCheckSum As Int32
    ''' <summary>
    ''' The edit mode chooses the path taken by _salvar. It also decides whether _validar checks the
    ''' stored checksum. Limpar does not reset it.
    ''' </summary>
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When this is True, _validar returns before any check, so a save goes straight to the DAL
    ''' with whatever values the object holds.
    ''' </summary>
    Private _icSincronizando As Boolean


    ''' <summary>
    ''' This connection is handed to every DAL call. It can be replaced later through DefinirBDados.
    ''' </summary>
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' The connection is stored as given and not checked here. A Nothing value only surfaces when a
    ''' DAL call uses it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Every data property below follows this pattern. The setter assigns the value and raises
    ''' _icFoiAtualizado only if the new value differs from the stored one, so assigning the current
    ''' value leaves the flag untouched. No setter ever lowers the flag; only _consultar does that.
    ''' </summary>
    Public Property CdPessoaUsuaria As Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal strNewValue As Int32)
            ' Worked case: with the field at 5, assigning 5 does nothing. Assigning 7 stores 7 and
            ' sets the flag, and assigning 5 again afterwards restores the value but leaves the
            ' flag True.
            If _cdPessoaUsuaria <> strNewValue Then
                _cdPessoaUsuaria = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdAdministradoraFidelidade As Int32
        Get
            Return _cdAdministradoraFidelidade
        End Get
        Set(ByVal strNewValue As Int32)
            If _cdAdministradoraFidelidade <> strNewValue Then
                _cdAdministradoraFidelidade = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdBandeiraCartao As Int32
        Get
            Return _cdBandeiraCartao
        End Get
        Set(ByVal strNewValue As Int32)
            If _cdBandeiraCartao <> strNewValue Then
                _cdBandeiraCartao = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdGrupoTipoRecebimento As Int32
        Get
            Return _cdGrupoTipoRecebimento
        End Get
        Set(ByVal strNewValue As Int32)
            If _cdGrupoTipoRecebimento <> strNewValue Then
                _cdGrupoTipoRecebimento = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' This setter takes a Byte. Callers holding an Int32 identifier, such as _incluir with the DAL
    ''' result, rely on an implicit narrowing conversion, so the value must lie between 0 and 255.
    ''' </summary>
    Public Property CdTipoRecebimento As Byte
        Get
            Return _cdTipoRecebimento
        End Get
        Set(ByVal strNewValue As Byte)
            If _cdTipoRecebimento <> strNewValue Then
                _cdTipoRecebimento = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsCadastroECF As String
        Get
            Return _dsCadastroECF
        End Get
        Set(ByVal strNewValue As String)
            ' VB string inequality treats Nothing and String.Empty as equal. Replacing an unset
            ' value with an empty string, as _consultar does for NULL columns, therefore does not
            ' raise the flag.
            If _dsCadastroECF <> strNewValue Then
                _dsCadastroECF = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property FlAceitarDataAtual As Boolean
        Get
            Return _flAceitarDataAtual
        End Get
        Set(ByVal strNewValue As Boolean)
            If _flAceitarDataAtual <> strNewValue Then
                _flAceitarDataAtual = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property FlAceitarDataFutura As Boolean
        Get
            Return _flAceitarDataFutura
        End Get
        Set(ByVal strNewValue As Boolean)
            If _flAceitarDataFutura <> strNewValue Then
                _flAceitarDataFutura = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property FlAceitarDataPassada As Boolean
        Get
            Return _flAceitarDataPassada
        End Get
        Set(ByVal strNewValue As Boolean)
            If _flAceitarDataPassada <> strNewValue Then
                _flAceitarDataPassada = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property FlAceitarDuplicidade As Boolean
        Get
            Return _flAceitarDuplicidade
        End Get
        Set(ByVal strNewValue As Boolean)
            If _flAceitarDuplicidade <> strNewValue Then
                _flAceitarDuplicidade = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property FlAceitarValorNegativo As Boolean
        Get
            Return _flAceitarValorNegativo
        End Get
        Set(ByVal strNewValue As Boolean)
            If _flAceitarValorNegativo <> strNewValue Then
                _flAceitarValorNegativo = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property FlAceitarValorPositivo As Boolean
        Get
            Return _flAceitarValorPositivo
        End Get
        Set(ByVal strNewValue As Boolean)
            If _flAceitarValorPositivo <> strNewValue Then
                _flAceitarValorPositivo = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property FlAvisarParaAnotaNumero As Boolean
        Get
            Return _flAvisarParaAnotaNumero
        End Get
        Set(ByVal strNewValue As Boolean)
            If _flAvisarParaAnotaNumero <> strNewValue Then
                _flAvisarParaAnotaNumero = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property FlDigAgencia As Boolean
        Get
            Return _flDigAgencia
        End Get
        Set(ByVal strNewValue As Boolean)
            If _flDigAgencia <> strNewValue Then
                _flDigAgencia = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property FlDigBanco As Boolean
        Get
            Return _flDigBanco
        End Get
        Set(ByVal strNewValue As Boolean)
            If _flDigBanco <> strNewValue Then
                _flDigBanco = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property FlDigCmc7 As Boolean
        Get
            Return _flDigCmc7
        End Get
        Set(ByVal strNewValue As Boolean)
            If _flDigCmc7 <> strNewValue Then
                _flDigCmc7 = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property FlDigConta As Boolean
        Get
            Return _flDigConta
        End Get
        Set(ByVal strNewValue As Boolean)
            If _flDigConta <> strNewValue Then
                _flDigConta = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property FlDigNumero As Boolean
        Get
            Return _flDigNumero
        End Get
        Set(ByVal strNewValue As Boolean)
            If _flDigNumero <> strNewValue Then
                _flDigNumero = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property FlDigOperacao As Boolean
        Get
            Return _flDigOperacao
        End Get
        Set(ByVal strNewValue As Boolean)
            If _flDigOperacao <> strNewValue Then
                _flDigOperacao = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property FlDisCobranca As Boolean
        Get
            Return _flDisCobranca
        End Get
        Set(ByVal strNewValue As Boolean)
            If _flDisCobranca <> strNewValue Then
                _flDisCobranca = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property FlDisParaSuprimento As Boolean
        Get
            Return _flDisParaSuprimento
        End Get
        Set(ByVal strNewValue As Boolean)
            If _flDisParaSuprimento <> strNewValue Then
                _flDisParaSuprimento = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property FleCartaFrete As Boolean
        Get
            Return _fleCartaFrete
        End Get
        Set(ByVal strNewValue As Boolean)
            If _fleCartaFrete <> strNewValue Then
                _fleCartaFrete = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property FleCheque As Boolean
        Get
            Return _fleCheque
        End Get
        Set(ByVal strNewValue As Boolean)
            If _fleCheque <> strNewValue Then
                _fleCheque = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property FleChequeTroco As Boolean
        Get
            Return _fleChequeTroco
        End Get
        Set(ByVal strNewValue As Boolean)
            If _fleChequeTroco <> strNewValue Then
                _fleChequeTroco = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property FleChequeTrocoRetornado As Boolean
        Get
            Return _fleChequeTrocoRetornado
        End Get
        Set(ByVal strNewValue As Boolean)
            If _fleChequeTrocoRetornado <> strNewValue Then
                _fleChequeTrocoRetornado = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' This code is an Int32, unlike the Byte codes for the key and the payment and due-date
    ''' numbers. _consultar reads it with CInt.
    ''' </summary>
    Public Property CdModoAutorizacaoRecebimento As Int32
        Get
            Return _CdModoAutorizacaoRecebimento
        End Get
        Set(ByVal strNewValue As Int32)
            If _CdModoAutorizacaoRecebimento <> strNewValue Then
                _CdModoAutorizacaoRecebimento = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property FleTransferenciaBanco As Boolean
        Get
            Return _fleTransferenciaBanco
        End Get
        Set(ByVal strNewValue As Boolean)
            If _fleTransferenciaBanco <> strNewValue Then
                _fleTransferenciaBanco = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property FleValeTrocoCartaFrete As Boolean
        Get
            Return _fleValeTrocoCartaFrete
        End Get
        Set(ByVal strNewValue As Boolean)
            If _fleValeTrocoCartaFrete <> strNewValue Then
                _fleValeTrocoCartaFrete = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property FlPermitidoTroco As Boolean
        Get
            Return _flPermitidoTroco
        End Get
        Set(ByVal strNewValue As Boolean)
            If _flPermitidoTroco <> strNewValue Then
                _flPermitidoTroco = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property FlPermitirTrocoNaVenda As Boolean
        Get
            Return _flPermitirTrocoNaVenda
        End Get
        Set(ByVal strNewValue As Boolean)
            If _flPermitirTrocoNaVenda <> strNewValue Then
                _flPermitirTrocoNaVenda = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property FlSomarNoFaturamento As Boolean
        Get
            Return _flSomarNoFaturamento
        End Get
        Set(ByVal strNewValue As Boolean)
            If _flSomarNoFaturamento <> strNewValue Then
                _flSomarNoFaturamento = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IceGeradoDeTefOuTecban As Boolean
        Get
            Return _iceGeradoDeTefOuTecban
        End Get
        Set(ByVal strNewValue As Boolean)
            If _iceGeradoDeTefOuTecban <> strNewValue Then
                _iceGeradoDeTefOuTecban = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcEHaverEmitido As Boolean
        Get
            Return _icEHaverEmitido
        End Get
        Set(ByVal strNewValue As Boolean)
            If _icEHaverEmitido <> strNewValue Then
                _icEHaverEmitido = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcEHaverRecebido As Boolean
        Get
            Return _icEHaverRecebido
        End Get
        Set(ByVal strNewValue As Boolean)
            If _icEHaverRecebido <> strNewValue Then
                _icEHaverRecebido = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcEResgateFidelidade As Boolean
        Get
            Return _icEResgateFidelidade
        End Get
        Set(ByVal strNewValue As Boolean)
            If _icEResgateFidelidade <> strNewValue Then
                _icEResgateFidelidade = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcExigirRecebimentoMesmoValorCompra As Boolean
        Get
            Return _icExigirRecebimentoMesmoValorCompra
        End Get
        Set(ByVal strNewValue As Boolean)
            If _icExigirRecebimentoMesmoValorCompra <> strNewValue Then
                _icExigirRecebimentoMesmoValorCompra = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcPermitirSomenteUmCombustivelPorCupom As Boolean
        Get
            Return _icPermitirSomenteUmCombustivelPorCupom
        End Get
        Set(ByVal strNewValue As Boolean)
            If _icPermitirSomenteUmCombustivelPorCupom <> strNewValue Then
                _icPermitirSomenteUmCombustivelPorCupom = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' This is a stored column, loaded and compared like the other data fields. It is separate from
    ''' IcSincronizando below, which only switches validation off and never reaches storage through
    ''' _consultar or the comparison.
    ''' </summary>
    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal strNewValue As Boolean)
            If _icSincronizado <> strNewValue Then
                _icSincronizado = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmMensagem As String
        Get
            Return _nmMensagem
        End Get
        Set(ByVal strNewValue As String)
            If _nmMensagem <> strNewValue Then
                _nmMensagem = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmTipoRecebimento As String
        Get
            Return _nmTipoRecebimento
        End Get
        Set(ByVal strNewValue As String)
            If _nmTipoRecebimento <> strNewValue Then
                _nmTipoRecebimento = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoChecksumPAF As Int32
        Get
            Return _noChecksumPAF
        End Get
        Set(ByVal strNewValue As Int32)
            If _noChecksumPAF <> strNewValue Then
                _noChecksumPAF = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoSequenciaColunaRelatorioRecebimentos As Int32
        Get
            Return _noSequenciaColunaRelatorioRecebimentos
        End Get
        Set(ByVal strNewValue As Int32)
            If _noSequenciaColunaRelatorioRecebimentos <> strNewValue Then
                _noSequenciaColunaRelatorioRecebimentos = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Like the key part, this is a Byte, so _consultar's CByte conversion fails when the stored
    ''' value is outside 0 to 255.
    ''' </summary>
    Public Property NoTipoPagamento As Byte
        Get
            Return _noTipoPagamento
        End Get
        Set(ByVal strNewValue As Byte)
            If _noTipoPagamento <> strNewValue Then
                _noTipoPagamento = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoTipoVencimento As Byte
        Get
            Return _noTipoVencimento
        End Get
        Set(ByVal strNewValue As Byte)
            If _noTipoVencimento <> strNewValue Then
                _noTipoVencimento = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Decimal comparison ignores trailing zeros. Assigning 1.50 when 1.5 is stored is treated as
    ''' no change and leaves the flag as it was.
    ''' </summary>
    Public Property VlAdmitidoDiferencaValorCompraERecebimento As Decimal
        Get
            Return _vlAdmitidoDiferencaValorCompraERecebimento
        End Get
        Set(ByVal strNewValue As Decimal)
            If _vlAdmitidoDiferencaValorCompraERecebimento <> strNewValue Then
                _vlAdmitidoDiferencaValorCompraERecebimento = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsTipoPagamento As String
        Get
            Return _dsTipoPagamento
        End Get
        Set(ByVal strNewValue As String)
            If _dsTipoPagamento <> strNewValue Then
                _dsTipoPagamento = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsTipoVencimento As String
        Get
            Return _dsTipoVencimento
        End Get
        Set(ByVal strNewValue As String)
            If _dsTipoVencimento <> strNewValue Then
                _dsTipoVencimento = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmBandeiraCartao As String
        Get
            Return _nmBandeiraCartao
        End Get
        Set(ByVal strNewValue As String)
            If _nmBandeiraCartao <> strNewValue Then
                _nmBandeiraCartao = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsGrupoTipoRecebimento As String
        Get
            Return _dsGrupoTipoRecebimento
        End Get
        Set(ByVal strNewValue As String)
            If _dsGrupoTipoRecebimento <> strNewValue Then
                _dsGrupoTipoRecebimento = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoFormaPagamentoNfe As Int32
        Get
            Return _noFormaPagamentoNfe
        End Get
        Set(ByVal strNewValue As Int32)
            If _noFormaPagamentoNfe <> strNewValue Then
                _noFormaPagamentoNfe = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoTipoIntegracaoRecebimento As Int32
        Get
            Return _noTipoIntegracaoRecebimento
        End Get
        Set(ByVal strNewValue As Int32)
            If _noTipoIntegracaoRecebimento <> strNewValue Then
                _noTipoIntegracaoRecebimento = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcAceitoPOS As Boolean
        Get
            Return _icAceitoPOS
        End Get
        Set(ByVal strNewValue As Boolean)
            If _icAceitoPOS <> strNewValue Then
                _icAceitoPOS = strNewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unlike the data properties, this setter stores the value without comparing it and never
    ''' raises _icFoiAtualizado. NoEdicaoObjeto and IcSincronizando below behave the same way, so
    ''' setting these control values never marks the record as changed.
    ''' </summary>
    Public Property NoCheckSum As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Int32)
            _noCheckSum = value
        End Set
    End Property
    ''' <summary>
    ''' Incluir and Alterar force the matching path in _salvar. Any other value makes _salvar ask
    ''' the DAL whether the key already exists.
    ''' </summary>
    Public Property NoEdicaoObjeto As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property
    ''' <summary>
    ''' While this is True, _validar skips every check. Callers turn it on around writes that must
    ''' bypass validation.
    ''' </summary>
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property
    ''' <summary>
    ''' This is read-only; only the constructor and DefinirBDados change the connection.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property


    ''' <summary>
    ''' Resets every data field and NoCheckSum to 0, False or String.Empty by writing the fields
    ''' directly rather than through the setters. Because of that, _icFoiAtualizado keeps whatever
    ''' value it had, and NoEdicaoObjeto, IcSincronizando and the connection are left as they were.
    ''' Strings end up as String.Empty, not Nothing.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = 0
        _cdAdministradoraFidelidade = 0
        _cdBandeiraCartao = 0
        _cdGrupoTipoRecebimento = 0
        _cdTipoRecebimento = 0
        _dsCadastroECF = String.Empty
        _flAceitarDataAtual = False
        _flAceitarDataFutura = False
        _flAceitarDataPassada = False
        _flAceitarDuplicidade = False
        _flAceitarValorNegativo = False
        _flAceitarValorPositivo = False
        _flAvisarParaAnotaNumero = False
        _flDigAgencia = False
        _flDigBanco = False
        _flDigCmc7 = False
        _flDigConta = False
        _flDigNumero = False
        _flDigOperacao = False
        _flDisCobranca = False
        _flDisParaSuprimento = False
        _fleCartaFrete = False
        _fleCheque = False
        _fleChequeTroco = False
        _fleChequeTrocoRetornado = False
        _CdModoAutorizacaoRecebimento = 0
        _fleTransferenciaBanco = False
        _fleValeTrocoCartaFrete = False
        _flPermitidoTroco = False
        _flPermitirTrocoNaVenda = False
        _flSomarNoFaturamento = False
        _iceGeradoDeTefOuTecban = False
        _icEHaverEmitido = False
        _icEHaverRecebido = False
        _icEResgateFidelidade = False
        _icExigirRecebimentoMesmoValorCompra = False
        _icPermitirSomenteUmCombustivelPorCupom = False
        _icSincronizado = False
        _nmMensagem = String.Empty
        _nmTipoRecebimento = String.Empty
        _noChecksumPAF = 0
        _noSequenciaColunaRelatorioRecebimentos = 0
        _noTipoPagamento = 0
        _noTipoVencimento = 0
        _vlAdmitidoDiferencaValorCompraERecebimento = 0
        _dsTipoPagamento = String.Empty
        _dsTipoVencimento = String.Empty
        _nmBandeiraCartao = String.Empty
        _dsGrupoTipoRecebimento = String.Empty
        _noFormaPagamentoNfe = 0
        _noTipoIntegracaoRecebimento = 0
        _icAceitoPOS = False
        _noCheckSum = 0
    End Sub


    ''' <summary>
    ''' This change flag is shared by all data setters. It is raised when any value really changes
    ''' and lowered only at the end of a successful _consultar.
    ''' </summary>
    Dim _icFoiAtualizado As Boolean = False
    Dim _idConexaoCarregada As Int32

    ''' <summary>
    ''' Returns True if any data property has changed since the last successful _consultar, or since
    ''' construction. Limpar and the control properties do not affect the answer.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the connection used by all later DAL calls. Copies made afterwards through
    ''' _clonarObjeto also use the new connection.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Loads the stored row for this object's key into its properties. The key must already be set,
    ''' and the reader is always closed before the method returns or rethrows.
    ''' </summary>
    Friend Sub _consultar()
        ' Both key parts must be non-zero before any query runs. Otherwise a plain Exception
        ' naming the missing code is thrown and no field changes.
        If Me.CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da TipoRecebimento, não foi informado o código CdPessoaUsuaria  para pesquisa")
        End If
        If Me.CdTipoRecebimento = 0 Then
            Throw New Exception("Erro na consulta da TipoRecebimento, não foi informado o código CdTipoRecebimento para pesquisa")
        End If
        Dim dal As ITipoRecebimentoDAL = FabricaDeDados.FabricarTipoRecebimentoDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Try
            ' Only the two key values come from this object. Every other argument is passed as a
            ' fixed value: zeros, empty strings and -1.
            dr = dal._consultar(BDados, Me.CdPessoaUsuaria, 0, 0, 0, Me.CdTipoRecebimento, "", "", 0, 0, -1, -1, -1, -1)
            ' Only the first row is used. If the query returns no rows, every field keeps its
            ' previous value, including edits not yet saved, and the method still ends by lowering
            ' the change flag.
            If dr.Read Then

                ' Each column goes through its property setter. A database NULL becomes 0, False
                ' or String.Empty, and any real change raises the flag, which is then cleared
                ' after the last column.
                If (dr("Cd_PessoaUsuaria") IsNot System.DBNull.Value) Then
                    Me.CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                Else
                    Me.CdPessoaUsuaria = 0
                End If
                If (dr("Cd_AdministradoraFidelidade") IsNot System.DBNull.Value) Then
                    Me.CdAdministradoraFidelidade = CInt(dr("Cd_AdministradoraFidelidade"))
                Else
                    Me.CdAdministradoraFidelidade = 0
                End If
                If (dr("Cd_BandeiraCartao") IsNot System.DBNull.Value) Then
                    Me.CdBandeiraCartao = CInt(dr("Cd_BandeiraCartao"))
                Else
                    Me.CdBandeiraCartao = 0
                End If
                If (dr("Cd_GrupoTipoRecebimento") IsNot System.DBNull.Value) Then
                    Me.CdGrupoTipoRecebimento = CInt(dr("Cd_GrupoTipoRecebimento"))
                Else
                    Me.CdGrupoTipoRecebimento = 0
                End If
                If (dr("Cd_TipoRecebimento") IsNot System.DBNull.Value) Then
                    ' CByte throws an OverflowException for a stored value above 255, so such a
                    ' row cannot be loaded into this object.
                    Me.CdTipoRecebimento = CByte(dr("Cd_TipoRecebimento"))
                Else
                    Me.CdTipoRecebimento = 0
                End If
                If (dr("Ds_CadastroECF") IsNot System.DBNull.Value) Then
                    Me.DsCadastroECF = CStr(dr("Ds_CadastroECF"))
                Else
                    Me.DsCadastroECF = String.Empty
                End If
                If (dr("Fl_AceitarDataAtual") IsNot System.DBNull.Value) Then
                    Me.FlAceitarDataAtual = CBool(dr("Fl_AceitarDataAtual"))
                Else
                    Me.FlAceitarDataAtual = False
                End If
                If (dr("Fl_AceitarDataFutura") IsNot System.DBNull.Value) Then
                    Me.FlAceitarDataFutura = CBool(dr("Fl_AceitarDataFutura"))
                Else
                    Me.FlAceitarDataFutura = False
                End If
                If (dr("Fl_AceitarDataPassada") IsNot System.DBNull.Value) Then
                    Me.FlAceitarDataPassada = CBool(dr("Fl_AceitarDataPassada"))
                Else
                    Me.FlAceitarDataPassada = False
                End If
                If (dr("Fl_AceitarDuplicidade") IsNot System.DBNull.Value) Then
                    Me.FlAceitarDuplicidade = CBool(dr("Fl_AceitarDuplicidade"))
                Else
                    Me.FlAceitarDuplicidade = False
                End If
                If (dr("Fl_AceitarValorNegativo") IsNot System.DBNull.Value) Then
                    Me.FlAceitarValorNegativo = CBool(dr("Fl_AceitarValorNegativo"))
                Else
                    Me.FlAceitarValorNegativo = False
                End If
                If (dr("Fl_AceitarValorPositivo") IsNot System.DBNull.Value) Then
                    Me.FlAceitarValorPositivo = CBool(dr("Fl_AceitarValorPositivo"))
                Else
                    Me.FlAceitarValorPositivo = False
                End If
                If (dr("Fl_AvisarParaAnotaNumero") IsNot System.DBNull.Value) Then
                    Me.FlAvisarParaAnotaNumero = CBool(dr("Fl_AvisarParaAnotaNumero"))
                Else
                    Me.FlAvisarParaAnotaNumero = False
                End If
                If (dr("Fl_DigAgencia") IsNot System.DBNull.Value) Then
                    Me.FlDigAgencia = CBool(dr("Fl_DigAgencia"))
                Else
                    Me.FlDigAgencia = False
                End If
                If (dr("Fl_DigBanco") IsNot System.DBNull.Value) Then
                    Me.FlDigBanco = CBool(dr("Fl_DigBanco"))
                Else
                    Me.FlDigBanco = False
                End If
                If (dr("Fl_DigCmc7") IsNot System.DBNull.Value) Then
                    Me.FlDigCmc7 = CBool(dr("Fl_DigCmc7"))
                Else
                    Me.FlDigCmc7 = False
                End If
                If (dr("Fl_DigConta") IsNot System.DBNull.Value) Then
                    Me.FlDigConta = CBool(dr("Fl_DigConta"))
                Else
                    Me.FlDigConta = False
                End If
                If (dr("Fl_DigNumero") IsNot System.DBNull.Value) Then
                    Me.FlDigNumero = CBool(dr("Fl_DigNumero"))
                Else
                    Me.FlDigNumero = False
                End If
                If (dr("Fl_DigOperacao") IsNot System.DBNull.Value) Then
                    Me.FlDigOperacao = CBool(dr("Fl_DigOperacao"))
                Else
                    Me.FlDigOperacao = False
                End If
                If (dr("Fl_DisCobranca") IsNot System.DBNull.Value) Then
                    Me.FlDisCobranca = CBool(dr("Fl_DisCobranca"))
                Else
                    Me.FlDisCobranca = False
                End If
                If (dr("Fl_DisParaSuprimento") IsNot System.DBNull.Value) Then
                    Me.FlDisParaSuprimento = CBool(dr("Fl_DisParaSuprimento"))
                Else
                    Me.FlDisParaSuprimento = False
                End If
                If (dr("Fl_eCartaFrete") IsNot System.DBNull.Value) Then
                    Me.FleCartaFrete = CBool(dr("Fl_eCartaFrete"))
                Else
                    Me.FleCartaFrete = False
                End If
                If (dr("Fl_eCheque") IsNot System.DBNull.Value) Then
                    Me.FleCheque = CBool(dr("Fl_eCheque"))
                Else
                    Me.FleCheque = False
                End If
                If (dr("Fl_eChequeTroco") IsNot System.DBNull.Value) Then
                    Me.FleChequeTroco = CBool(dr("Fl_eChequeTroco"))
                Else
                    Me.FleChequeTroco = False
                End If
                If (dr("Fl_eChequeTrocoRetornado") IsNot System.DBNull.Value) Then
                    Me.FleChequeTrocoRetornado = CBool(dr("Fl_eChequeTrocoRetornado"))
                Else
                    Me.FleChequeTrocoRetornado = False
                End If
                If (dr("Cd_ModoAutorizacaoRecebimento") IsNot System.DBNull.Value) Then
                    Me.CdModoAutorizacaoRecebimento = CInt(dr("Cd_ModoAutorizacaoRecebimento"))
                Else
                    Me.CdModoAutorizacaoRecebimento = 0
                End If
                If (dr("Fl_eTransferenciaBanco") IsNot System.DBNull.Value) Then
                    Me.FleTransferenciaBanco = CBool(dr("Fl_eTransferenciaBanco"))
                Else
                    Me.FleTransferenciaBanco = False
                End If
                If (dr("Fl_eValeTrocoCartaFrete") IsNot System.DBNull.Value) Then
                    Me.FleValeTrocoCartaFrete = CBool(dr("Fl_eValeTrocoCartaFrete"))
                Else
                    Me.FleValeTrocoCartaFrete = False
                End If
                If (dr("Fl_PermitidoTroco") IsNot System.DBNull.Value) Then
                    Me.FlPermitidoTroco = CBool(dr("Fl_PermitidoTroco"))
                Else
                    Me.FlPermitidoTroco = False
                End If
                If (dr("Fl_PermitirTrocoNaVenda") IsNot System.DBNull.Value) Then
                    Me.FlPermitirTrocoNaVenda = CBool(dr("Fl_PermitirTrocoNaVenda"))
                Else
                    Me.FlPermitirTrocoNaVenda = False
                End If
                If (dr("Fl_SomarNoFaturamento") IsNot System.DBNull.Value) Then
                    Me.FlSomarNoFaturamento = CBool(dr("Fl_SomarNoFaturamento"))
                Else
                    Me.FlSomarNoFaturamento = False
                End If
                If (dr("Ic_eGeradoDeTefOuTecban") IsNot System.DBNull.Value) Then
                    Me.IceGeradoDeTefOuTecban = CBool(dr("Ic_eGeradoDeTefOuTecban"))
                Else
                    Me.IceGeradoDeTefOuTecban = False
                End If
                If (dr("Ic_EHaverEmitido") IsNot System.DBNull.Value) Then
                    Me.IcEHaverEmitido = CBool(dr("Ic_EHaverEmitido"))
                Else
                    Me.IcEHaverEmitido = False
                End If
                If (dr("Ic_EHaverRecebido") IsNot System.DBNull.Value) Then
                    Me.IcEHaverRecebido = CBool(dr("Ic_EHaverRecebido"))
                Else
                    Me.IcEHaverRecebido = False
                End If
                If (dr("Ic_EResgateFidelidade") IsNot System.DBNull.Value) Then
                    Me.IcEResgateFidelidade = CBool(dr("Ic_EResgateFidelidade"))
                Else
                    Me.IcEResgateFidelidade = False
                End If
                If (dr("Ic_ExigirRecebimentoMesmoValorCompra") IsNot System.DBNull.Value) Then
                    Me.IcExigirRecebimentoMesmoValorCompra = CBool(dr("Ic_ExigirRecebimentoMesmoValorCompra"))
                Else
                    Me.IcExigirRecebimentoMesmoValorCompra = False
                End If
                If (dr("Ic_PermitirSomenteUmCombustivelPorCupom") IsNot System.DBNull.Value) Then
                    Me.IcPermitirSomenteUmCombustivelPorCupom = CBool(dr("Ic_PermitirSomenteUmCombustivelPorCupom"))
                Else
                    Me.IcPermitirSomenteUmCombustivelPorCupom = False
                End If
                If (dr("Ic_Sincronizado") IsNot System.DBNull.Value) Then
                    Me.IcSincronizado = CBool(dr("Ic_Sincronizado"))
                Else
                    Me.IcSincronizado = False
                End If
                If (dr("Nm_Mensagem") IsNot System.DBNull.Value) Then
                    Me.NmMensagem = CStr(dr("Nm_Mensagem"))
                Else
                    Me.NmMensagem = String.Empty
                End If
                If (dr("Nm_TipoRecebimento") IsNot System.DBNull.Value) Then
                    Me.NmTipoRecebimento = CStr(dr("Nm_TipoRecebimento"))
                Else
                    Me.NmTipoRecebimento = String.Empty
                End If
                If (dr("No_ChecksumPAF") IsNot System.DBNull.Value) Then
                    Me.NoChecksumPAF = CInt(dr("No_ChecksumPAF"))
                Else
                    Me.NoChecksumPAF = 0
                End If
                If (dr("No_SequenciaColunaRelatorioRecebimentos") IsNot System.DBNull.Value) Then
                    Me.NoSequenciaColunaRelatorioRecebimentos = CInt(dr("No_SequenciaColunaRelatorioRecebimentos"))
                Else
                    Me.NoSequenciaColunaRelatorioRecebimentos = 0
                End If
                If (dr("No_TipoPagamento") IsNot System.DBNull.Value) Then
                    Me.NoTipoPagamento = CByte(dr("No_TipoPagamento"))
                Else
                    Me.NoTipoPagamento = 0
                End If
                If (dr("No_TipoVencimento") IsNot System.DBNull.Value) Then
                    Me.NoTipoVencimento = CByte(dr("No_TipoVencimento"))
                Else
                    Me.NoTipoVencimento = 0
                End If
                If (dr("Vl_AdmitidoDiferencaValorCompraERecebimento") IsNot System.DBNull.Value) Then
                    Me.VlAdmitidoDiferencaValorCompraERecebimento = CDec(dr("Vl_AdmitidoDiferencaValorCompraERecebimento"))
                Else
                    Me.VlAdmitidoDiferencaValorCompraERecebimento = 0
                End If
                If (dr("Ds_TipoPagamento") IsNot System.DBNull.Value) Then
                    Me.DsTipoPagamento = CStr(dr("Ds_TipoPagamento"))
                Else
                    Me.DsTipoPagamento = String.Empty
                End If
                If (dr("Ds_TipoVencimento") IsNot System.DBNull.Value) Then
                    Me.DsTipoVencimento = CStr(dr("Ds_TipoVencimento"))
                Else
                    Me.DsTipoVencimento = String.Empty
                End If
                If (dr("Nm_BandeiraCartao") IsNot System.DBNull.Value) Then
                    Me.NmBandeiraCartao = CStr(dr("Nm_BandeiraCartao"))
                Else
                    Me.NmBandeiraCartao = String.Empty
                End If
                If (dr("Ds_GrupoTipoRecebimento") IsNot System.DBNull.Value) Then
                    Me.DsGrupoTipoRecebimento = CStr(dr("Ds_GrupoTipoRecebimento"))
                Else
                    Me.DsGrupoTipoRecebimento = String.Empty
                End If
                If (dr("No_FormaPagamentoNfe") IsNot System.DBNull.Value) Then
                    Me.NoFormaPagamentoNfe = CInt(dr("No_FormaPagamentoNfe"))
                Else
                    Me.NoFormaPagamentoNfe = 0
                End If
                If (dr("No_TipoIntegracaoRecebimento") IsNot System.DBNull.Value) Then
                    Me.NoTipoIntegracaoRecebimento = CInt(dr("No_TipoIntegracaoRecebimento"))
                Else
                    Me.NoTipoIntegracaoRecebimento = 0
                End If
                If (dr("Ic_AceitoPOS") IsNot System.DBNull.Value) Then
                    Me.IcAceitoPOS = CBool(dr("Ic_AceitoPOS"))
                Else
                    Me.IcAceitoPOS = False
                End If
                ' This is the checksum of the row as loaded. _validar later compares it with the
                ' current stored value to detect that the row was changed after this read.
                If (dr("No_CheckSum") IsNot System.DBNull.Value) Then
                    Me.NoCheckSum = CInt(dr("No_CheckSum"))
                Else
                    Me.NoCheckSum = 0
                End If
            End If
            ' This step runs whether or not a row was found. After a successful call FoiAtualizado
            ' returns False until a setter changes a value, but an exception skips it and leaves
            ' the flag as it was.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The Finally block closes the reader on both success and failure. The check against
            ' Nothing covers a failure in the DAL call before a reader was returned.
            If Not dr Is Nothing Then dr.Close()

        End Try
    End Sub


    ''' <summary>
    ''' Chooses between insert and update. NoEdicaoObjeto decides when it is Incluir or Alterar;
    ''' otherwise the DAL is asked whether the key already exists. Exceptions from either path are
    ''' rethrown to the caller.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else

                ' In this branch the edit mode is neither Incluir nor Alterar. So when _alterar
                ' runs from here, _validar does not perform the stale-checksum comparison.
                If FabricaDeDados.FabricarTipoRecebimentoDAL()._existe(_BDados, CdPessoaUsuaria, CdTipoRecebimento) Then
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
    ''' Inserts this object as a new row and returns its CdTipoRecebimento widened to Int32. A zero
    ''' key is replaced with an identifier from the DAL first.
    ''' </summary>
    Friend Function _incluir() As Int32
        Try
            Dim dal As ITipoRecebimentoDAL = FabricaDeDados.FabricarTipoRecebimentoDAL()
            ' Assigning the Int32 identifier to the Byte property means the DAL must return a
            ' value between 1 and 255. Zero would leave the key unset and make _validar fail.
            If Me.CdTipoRecebimento = 0 Then
                Me.CdTipoRecebimento = Me._consultarIdentificadorTipoRecebimento(dal)
            End If
            ' Validation runs after the identifier step, so a generated key satisfies the
            ' required-field check. When the key is still zero, or CdPessoaUsuaria is zero,
            ' ErroValidacaoException stops the insert.
            _validar()
            dal._incluir(_BDados, Me)
            ' The returned value is the key that was just inserted, whether it was supplied by the
            ' caller or generated above.
            Return Me.CdTipoRecebimento
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' This function has no declared type, so it returns Object. It gives CdTipoRecebimento after a
    ''' write, and Nothing when the stored row already matches on every compared field. Validation
    ''' always runs first, even when no write follows.
    ''' </summary>
    Friend Function _alterar()
        Try
            ' In Alterar mode this is where a stale NoCheckSum is rejected, before the extra query
            ' that looks for changes.
            _validar()
            Dim dal As ITipoRecebimentoDAL = FabricaDeDados.FabricarTipoRecebimentoDAL()
            ' This reloads the stored row into a copy and compares it. If the key does not exist
            ' in storage, the copy keeps the copied values, the objects compare equal and nothing
            ' is written.
            If _registroFoiAlterado() Then
                dal._alterar(_BDados, Me)
                Return Me.CdTipoRecebimento
            End If
        Catch ex As Exception
            Throw ex
        End Try
        ' This return is reached only when nothing differed, because any exception has already
        ' been rethrown above.
        Return Nothing
    End Function

    ''' <summary>
    ''' Deletes the stored row for this object's key pair. No validation or checksum check runs
    ''' here, and a zero key is passed through to the DAL unchanged.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As ITipoRecebimentoDAL = FabricaDeDados.FabricarTipoRecebimentoDAL()
            dal._excluir(_BDados, Me.CdPessoaUsuaria, Me.CdTipoRecebimento)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when at least one compared field differs from storage. For example, with
    ''' FlPermitidoTroco True here and False in the stored row, the comparison fails on that field
    ''' and the result is True.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        ' A copy is loaded because _consultar overwrites the object it runs on. Running it on Me
        ' would replace the pending edits with the stored values before they could be compared.
        Dim objOrigemDados As TipoRecebimentoBO = _clonarObjeto()
        objOrigemDados._consultar()
        Return Not _objetoEIgual(objOrigemDados)
    End Function

    ''' <summary>
    ''' Builds a new instance on the same connection and copies the key and data values through the
    ''' setters, so the copy's change flag is raised. The descriptive strings, NoCheckSum,
    ''' NoEdicaoObjeto and IcSincronizando are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As TipoRecebimentoBO
        Dim objRetorno As New TipoRecebimentoBO(_BDados)
        With objRetorno
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdAdministradoraFidelidade = Me.CdAdministradoraFidelidade
            .CdBandeiraCartao = Me.CdBandeiraCartao
            .CdGrupoTipoRecebimento = Me.CdGrupoTipoRecebimento
            .CdTipoRecebimento = Me.CdTipoRecebimento
            .DsCadastroECF = Me.DsCadastroECF
            .FlAceitarDataAtual = Me.FlAceitarDataAtual
            .FlAceitarDataFutura = Me.FlAceitarDataFutura
            .FlAceitarDataPassada = Me.FlAceitarDataPassada
            .FlAceitarDuplicidade = Me.FlAceitarDuplicidade
            .FlAceitarValorNegativo = Me.FlAceitarValorNegativo
            .FlAceitarValorPositivo = Me.FlAceitarValorPositivo
            .FlAvisarParaAnotaNumero = Me.FlAvisarParaAnotaNumero
            .FlDigAgencia = Me.FlDigAgencia
            .FlDigBanco = Me.FlDigBanco
            .FlDigCmc7 = Me.FlDigCmc7
            .FlDigConta = Me.FlDigConta
            .FlDigNumero = Me.FlDigNumero
            .FlDigOperacao = Me.FlDigOperacao
            .FlDisCobranca = Me.FlDisCobranca
            .FlDisParaSuprimento = Me.FlDisParaSuprimento
            .FleCartaFrete = Me.FleCartaFrete
            .FleCheque = Me.FleCheque
            .FleChequeTroco = Me.FleChequeTroco
            .FleChequeTrocoRetornado = Me.FleChequeTrocoRetornado
            .CdModoAutorizacaoRecebimento = Me.CdModoAutorizacaoRecebimento
            .FleTransferenciaBanco = Me.FleTransferenciaBanco
            .FleValeTrocoCartaFrete = Me.FleValeTrocoCartaFrete
            .FlPermitidoTroco = Me.FlPermitidoTroco
            .FlPermitirTrocoNaVenda = Me.FlPermitirTrocoNaVenda
            .FlSomarNoFaturamento = Me.FlSomarNoFaturamento
            .IceGeradoDeTefOuTecban = Me.IceGeradoDeTefOuTecban
            .IcEHaverEmitido = Me.IcEHaverEmitido
            .IcEHaverRecebido = Me.IcEHaverRecebido
            .IcEResgateFidelidade = Me.IcEResgateFidelidade
            .IcExigirRecebimentoMesmoValorCompra = Me.IcExigirRecebimentoMesmoValorCompra
            .IcPermitirSomenteUmCombustivelPorCupom = Me.IcPermitirSomenteUmCombustivelPorCupom
            .IcSincronizado = Me.IcSincronizado
            .NmMensagem = Me.NmMensagem
            .NmTipoRecebimento = Me.NmTipoRecebimento
            .NoChecksumPAF = Me.NoChecksumPAF
            .NoSequenciaColunaRelatorioRecebimentos = Me.NoSequenciaColunaRelatorioRecebimentos
            .NoTipoPagamento = Me.NoTipoPagamento
            .NoTipoVencimento = Me.NoTipoVencimento
            .VlAdmitidoDiferencaValorCompraERecebimento = Me.VlAdmitidoDiferencaValorCompraERecebimento
            .NoFormaPagamentoNfe = Me.NoFormaPagamentoNfe
            .NoTipoIntegracaoRecebimento = Me.NoTipoIntegracaoRecebimento
            .IcAceitoPOS = Me.IcAceitoPOS
        End With
        Return objRetorno
    End Function

    ''' <summary>
    ''' Returns False at the first field that differs, checked in declaration order. The descriptive
    ''' strings and NoCheckSum are not compared, and the string tests use VB equality, so Nothing
    ''' and String.Empty count as equal.
    ''' </summary>
    Friend Function _objetoEIgual(TipoRecebimentoBO As TipoRecebimentoBO) As Boolean
        With TipoRecebimentoBO
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .CdAdministradoraFidelidade <> Me.CdAdministradoraFidelidade Then Return False
            If .CdBandeiraCartao <> Me.CdBandeiraCartao Then Return False
            If .CdGrupoTipoRecebimento <> Me.CdGrupoTipoRecebimento Then Return False
            If .CdTipoRecebimento <> Me.CdTipoRecebimento Then Return False
            If .DsCadastroECF <> Me.DsCadastroECF Then Return False
            If .FlAceitarDataAtual <> Me.FlAceitarDataAtual Then Return False
            If .FlAceitarDataFutura <> Me.FlAceitarDataFutura Then Return False
            If .FlAceitarDataPassada <> Me.FlAceitarDataPassada Then Return False
            If .FlAceitarDuplicidade <> Me.FlAceitarDuplicidade Then Return False
            If .FlAceitarValorNegativo <> Me.FlAceitarValorNegativo Then Return False
            If .FlAceitarValorPositivo <> Me.FlAceitarValorPositivo Then Return False
            If .FlAvisarParaAnotaNumero <> Me.FlAvisarParaAnotaNumero Then Return False
            If .FlDigAgencia <> Me.FlDigAgencia Then Return False
            If .FlDigBanco <> Me.FlDigBanco Then Return False
            If .FlDigCmc7 <> Me.FlDigCmc7 Then Return False
            If .FlDigConta <> Me.FlDigConta Then Return False
            If .FlDigNumero <> Me.FlDigNumero Then Return False
            If .FlDigOperacao <> Me.FlDigOperacao Then Return False
            If .FlDisCobranca <> Me.FlDisCobranca Then Return False
            If .FlDisParaSuprimento <> Me.FlDisParaSuprimento Then Return False
            If .FleCartaFrete <> Me.FleCartaFrete Then Return False
            If .FleCheque <> Me.FleCheque Then Return False
            If .FleChequeTroco <> Me.FleChequeTroco Then Return False
            If .FleChequeTrocoRetornado <> Me.FleChequeTrocoRetornado Then Return False
            If .CdModoAutorizacaoRecebimento <> Me.CdModoAutorizacaoRecebimento Then Return False
            If .FleTransferenciaBanco <> Me.FleTransferenciaBanco Then Return False
            If .FleValeTrocoCartaFrete <> Me.FleValeTrocoCartaFrete Then Return False
            If .FlPermitidoTroco <> Me.FlPermitidoTroco Then Return False
            If .FlPermitirTrocoNaVenda <> Me.FlPermitirTrocoNaVenda Then Return False
            If .FlSomarNoFaturamento <> Me.FlSomarNoFaturamento Then Return False
            If .IceGeradoDeTefOuTecban <> Me.IceGeradoDeTefOuTecban Then Return False
            If .IcEHaverEmitido <> Me.IcEHaverEmitido Then Return False
            If .IcEHaverRecebido <> Me.IcEHaverRecebido Then Return False
            If .IcEResgateFidelidade <> Me.IcEResgateFidelidade Then Return False
            If .IcExigirRecebimentoMesmoValorCompra <> Me.IcExigirRecebimentoMesmoValorCompra Then Return False
            If .IcPermitirSomenteUmCombustivelPorCupom <> Me.IcPermitirSomenteUmCombustivelPorCupom Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NmMensagem <> Me.NmMensagem Then Return False
            If .NmTipoRecebimento <> Me.NmTipoRecebimento Then Return False
            If .NoChecksumPAF <> Me.NoChecksumPAF Then Return False
            If .NoSequenciaColunaRelatorioRecebimentos <> Me.NoSequenciaColunaRelatorioRecebimentos Then Return False
            If .NoTipoPagamento <> Me.NoTipoPagamento Then Return False
            If .NoTipoVencimento <> Me.NoTipoVencimento Then Return False
            If .VlAdmitidoDiferencaValorCompraERecebimento <> Me.VlAdmitidoDiferencaValorCompraERecebimento Then Return False
            If .NoFormaPagamentoNfe <> Me.NoFormaPagamentoNfe Then Return False
            If .NoTipoIntegracaoRecebimento <> Me.NoTipoIntegracaoRecebimento Then Return False
            If .IcAceitoPOS <> Me.IcAceitoPOS Then Return False
        End With
        Return True
    End Function

    ''' <summary>
    ''' Returns the DAL's next identifier as an Int32. The only caller stores it in the Byte
    ''' CdTipoRecebimento, so values above 255 cannot be used.
    ''' </summary>
    Private Function _consultarIdentificadorTipoRecebimento(ByRef dal As ITipoRecebimentoDAL) As Int32
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Collects every failed rule into one list and throws a single ErroValidacaoException. Nothing
    ''' is thrown when every check passes or when IcSincronizando is set.
    ''' </summary>
    Private Sub _validar()
        Dim dal As ITipoRecebimentoDAL = FabricaDeDados.FabricarTipoRecebimentoDAL()
        Dim lstExceptionValidacaoVO As New List(Of ExceptionValidacaoVO)
        Dim vlErro As Boolean = False
        ' This early exit skips the checksum comparison and both required-key checks as well.
        If Me.IcSincronizando Then Return

        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
            ' In Alterar mode only, the checksum loaded by _consultar must still match the stored
            ' one. For example, loaded 10 against a stored 11 adds the outdated-record entry, and
            ' the required-field checks still run.
            If Not (dal._obterNoCheckSum(_BDados, Me.CdPessoaUsuaria, Me.CdTipoRecebimento) = NoCheckSum) Then
                lstExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdTipoRecebimento", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                vlErro = True
            End If
        End If


        ' Failures accumulate instead of stopping at the first one. With both keys zero and a
        ' stale checksum in Alterar mode, the exception carries three entries, two of them under
        ' CdTipoRecebimento.
        If Me.CdPessoaUsuaria = 0 Then
            lstExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            vlErro = True
        End If
        If Me.CdTipoRecebimento = 0 Then
            lstExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdTipoRecebimento", "Obrigatório"))
            vlErro = True
        End If
        If vlErro Then
            ' The message includes the current CdTipoRecebimento, 0 when it is missing. The inner
            ' exception is Nothing, and the field-level details travel in the list.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Tipo Recebimento {0}", Me.CdTipoRecebimento.ToString), Nothing, lstExceptionValidacaoVO)
        End If
    End Sub

    ''' <summary>
    ''' Answers from storage for the key passed as arguments, not this object's key, and returns the
    ''' DAL's result unchanged. Here the receipt-type code is an Int32 rather than the Byte used by
    ''' the property.
    ''' </summary>
    Friend Function _verificarSeTipoRecebimentoEChequeTroco(ByVal CdPessoaUsuaria As Int32, ByVal CdTipoRecebimento As Int32) As Boolean
        Dim dal As ITipoRecebimentoDAL = FabricaDeDados.FabricarTipoRecebimentoDAL()
        Return dal._verificarSeTipoRecebimentoEChequeTroco(_BDados, CdPessoaUsuaria, CdTipoRecebimento)
    End Function

End Class
