' Keeps one card transaction record in memory and moves it to and from the database through the
' ITransacaoTEFDAL object built by FabricaDeDados, passing BancoDeDados into each call. Most
' property setters raise a shared change flag when they receive a different value. _consultar
' fills the properties from one reader row keyed by CdPessoaUsuaria and NoTransacaoTEF, then
' clears that flag. _salvar picks insert or update from NoEdicaoObjeto, or asks the DAL whether
' the key exists when neither mode is set. Updates first pass _validar, which rejects a stale
' NoCheckSum. They then pass _registroFoiAlterado, which reloads a copy and compares it field by
' field, so an unchanged record is not written.
Imports System.Data.Common
Imports System.String
Imports BriviLio.Valor.Comum.Enumerador

''' <summary>
''' Business object for one transaction row, identified by the pair CdPessoaUsuaria plus
''' NoTransacaoTEF in the load, existence, checksum and delete calls to the DAL.
''' </summary>
Public Class TransacaoTEFBO

#Region "Variáveis da Classe"
    'campos referente a classe TransacaoTEF
    Private _conexao As DbConnection
    Private _cdPessoaUsuaria As Integer
    ''' <summary>
    ''' Has the same enum type as _noOrigemTransacao, but only its own property reads or writes it.
    ''' _consultar, _clonarObjeto and _objetoEIgual work with NoOrigemTransacao instead.
    ''' </summary>
    Private _cdOrigemTransacaoTEF As OrigemTransacaoTEF
    Private _dtTransacao As Date
    Private _hrTransacaoHost As Date
    Private _hrTransacaoLocal As Date
    Private _icConciliadoComExtratoEletronicoCartao As Char
    Private _icSincronizado As Boolean
    Private _nmBandeira As String
    Private _nmRede As String
    ''' <summary>
    ''' -1 stands for absent: Limpar sets it, and _consultar sets it when the column is null.
    ''' </summary>
    Private _noBDFezAtualizacao As Integer
    Private _noBinCartao As Integer
    Private _noOrigemTransacao As OrigemTransacaoTEF
    Private _noRecebimento As Integer
    Private _noTipoParcelamento As Byte
    Private _noTipoTransacao As Integer
    Private _noTransacao As String
    Private _noTransacaoCancelada As String
    Private _noTransacaoTEF As Integer
    Private _noTransacaoTEFDeCancelamento As Integer
    Private _qtParcelas As Byte
    Private _vlDesconto As Decimal
    Private _vlTransacao As Decimal
    Private _vlTroco As Decimal
    Private _noBinCartao2 As Integer
    Private _noIdentificacao As Integer
    Private _noAndamentoTransacaoTEF As AndamentoTransacaoTEF
    Private _nmPortador As String
    Private _dsAutorizacao As String
    Private _cdAbastecimento As Integer
    ''' <summary>
    ''' Checksum loaded together with the record. Before an update, _validar compares it with the
    ''' one currently stored, to detect that the row changed after this object was loaded.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Edit mode. Incluindo or Alterando chooses the path in _salvar, and Alterando also turns on
    ''' the checksum check in _validar.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once without running any check.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _dsMensagemOperador As String
    Private _dsImpressaoVia1 As String
    Private _dsImpressaoVia2 As String
    Private _cdTipoNF As Integer
    Private _noNota As Integer
    Private _cdContaAReceber As Integer
    Private _cdCaixa As Integer
    Private _IcPreRecebimento As Boolean
    Private _cdBandeiraSitef As Integer
    ''' <summary>
    ''' Database context handed to every DAL call in this class. It is set by the constructor or by
    ''' DefinirBDados.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Change flag. A setter raises it when its value differs from the stored one. It is cleared
    ''' only at the end of _consultar, and FoiAtualizado reads it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Pattern used by most setters: the field is written and the change flag raised only when the
    ''' new value differs. Assigning the same value, as _consultar does for a column that did not
    ''' change, leaves FoiAtualizado as it was.
    ''' </summary>
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike most properties, this setter stores the value without raising the change flag.
    ''' </summary>
    Public Property CdOrigemTransacaoTEF() As OrigemTransacaoTEF
        Get
            Return _cdOrigemTransacaoTEF
        End Get
        Set(ByVal value As OrigemTransacaoTEF)
            _cdOrigemTransacaoTEF = value
        End Set
    End Property

    ''' <summary>
    ''' Dates are compared down to the tick, so a difference only in the time part still raises the
    ''' change flag.
    ''' </summary>
    Public Property DtTransacao() As Date
        Get
            Return _dtTransacao
        End Get
        Set(ByVal value As Date)
            If _dtTransacao <> value Then
                _dtTransacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property HrTransacaoHost() As Date
        Get
            Return _hrTransacaoHost
        End Get
        Set(ByVal value As Date)
            If _hrTransacaoHost <> value Then
                _hrTransacaoHost = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property HrTransacaoLocal() As Date
        Get
            Return _hrTransacaoLocal
        End Get
        Set(ByVal value As Date)
            If _hrTransacaoLocal <> value Then
                _hrTransacaoLocal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcConciliadoComExtratoEletronicoCartao() As Char
        Get
            Return _icConciliadoComExtratoEletronicoCartao
        End Get
        Set(ByVal value As Char)
            If _icConciliadoComExtratoEletronicoCartao <> value Then
                _icConciliadoComExtratoEletronicoCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Visual Basic string comparison with &lt;&gt; treats Nothing and an empty string as equal.
    ''' Switching between the two therefore neither raises the change flag nor counts as a
    ''' difference in _objetoEIgual.
    ''' </summary>
    Public Property NmBandeira() As String
        Get
            Return _nmBandeira
        End Get
        Set(ByVal value As String)
            If _nmBandeira <> value Then
                _nmBandeira = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmRede() As String
        Get
            Return _nmRede
        End Get
        Set(ByVal value As String)
            If _nmRede <> value Then
                _nmRede = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Set to -1 when the column is null. It is left out of _objetoEIgual, so a difference here
    ''' alone does not count as an alteration.
    ''' </summary>
    Public Property NoBDFezAtualizacao() As Integer
        Get
            Return _noBDFezAtualizacao
        End Get
        Set(ByVal value As Integer)
            If _noBDFezAtualizacao <> value Then
                _noBDFezAtualizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoBinCartao() As Integer
        Get
            Return _noBinCartao
        End Get
        Set(ByVal value As Integer)
            If _noBinCartao <> value Then
                _noBinCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' This origin value is the one that is loaded, cloned and compared. CdOrigemTransacaoTEF is
    ''' separate.
    ''' </summary>
    Public Property NoOrigemTransacao() As OrigemTransacaoTEF
        Get
            Return _noOrigemTransacao
        End Get
        Set(ByVal value As OrigemTransacaoTEF)
            If _noOrigemTransacao <> value Then
                _noOrigemTransacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoRecebimento() As Integer
        Get
            Return _noRecebimento
        End Get
        Set(ByVal value As Integer)
            If _noRecebimento <> value Then
                _noRecebimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoTipoParcelamento() As Byte
        Get
            Return _noTipoParcelamento
        End Get
        Set(ByVal value As Byte)
            If _noTipoParcelamento <> value Then
                _noTipoParcelamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoTipoTransacao() As Integer
        Get
            Return _noTipoTransacao
        End Get
        Set(ByVal value As Integer)
            If _noTipoTransacao <> value Then
                _noTipoTransacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoTransacao() As String
        Get
            Return _noTransacao
        End Get
        Set(ByVal value As String)
            If _noTransacao <> value Then
                _noTransacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoTransacaoCancelada() As String
        Get
            Return _noTransacaoCancelada
        End Get
        Set(ByVal value As String)
            If _noTransacaoCancelada <> value Then
                _noTransacaoCancelada = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Second half of the record key. The value 0 means not assigned yet: _incluir then fetches a
    ''' new identifier, and _consultar refuses to run.
    ''' </summary>
    Public Property NoTransacaoTEF() As Integer
        Get
            Return _noTransacaoTEF
        End Get
        Set(ByVal value As Integer)
            If _noTransacaoTEF <> value Then
                _noTransacaoTEF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoTransacaoTEFDeCancelamento() As Integer
        Get
            Return _noTransacaoTEFDeCancelamento
        End Get
        Set(ByVal value As Integer)
            If _noTransacaoTEFDeCancelamento <> value Then
                _noTransacaoTEFDeCancelamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property QtParcelas() As Byte
        Get
            Return _qtParcelas
        End Get
        Set(ByVal value As Byte)
            If _qtParcelas <> value Then
                _qtParcelas = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlDesconto() As Decimal
        Get
            Return _vlDesconto
        End Get
        Set(ByVal value As Decimal)
            If _vlDesconto <> value Then
                _vlDesconto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Decimal comparison is by value, so 10.5 and 10.50 are equal here and in _objetoEIgual.
    ''' </summary>
    Public Property VlTransacao() As Decimal
        Get
            Return _vlTransacao
        End Get
        Set(ByVal value As Decimal)
            If _vlTransacao <> value Then
                _vlTransacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlTroco() As Decimal
        Get
            Return _vlTroco
        End Get
        Set(ByVal value As Decimal)
            If _vlTroco <> value Then
                _vlTroco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoBinCartao2() As Integer
        Get
            Return _noBinCartao2
        End Get
        Set(ByVal value As Integer)
            If _noBinCartao2 <> value Then
                _noBinCartao2 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoIdentificacao() As Integer
        Get
            Return _noIdentificacao
        End Get
        Set(ByVal value As Integer)
            If _noIdentificacao <> value Then
                _noIdentificacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoAndamentoTransacaoTEF() As AndamentoTransacaoTEF
        Get
            Return _noAndamentoTransacaoTEF
        End Get
        Set(ByVal value As AndamentoTransacaoTEF)
            If _noAndamentoTransacaoTEF <> value Then
                _noAndamentoTransacaoTEF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmPortador() As String
        Get
            Return _nmPortador
        End Get
        Set(ByVal value As String)
            If _nmPortador <> value Then
                _nmPortador = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsAutorizacao() As String
        Get
            Return _dsAutorizacao
        End Get
        Set(ByVal value As String)
            If _dsAutorizacao <> value Then
                _dsAutorizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdAbastecimento() As Integer
        Get
            Return _cdAbastecimento
        End Get
        Set(ByVal value As Integer)
            If _cdAbastecimento <> value Then
                _cdAbastecimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Stored without raising the change flag. _clonarObjeto does not copy it and _objetoEIgual
    ''' does not compare it; in this class only _validar reads it.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

    ''' <summary>
    ''' Not loaded, cloned or compared, and writing it does not raise the change flag.
    ''' </summary>
    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' Stored without raising the change flag. Its only reader is the early exit in _validar.
    ''' </summary>
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property
    Public Property DsMensagemOperador() As String
        Get
            Return _dsMensagemOperador
        End Get
        Set(ByVal value As String)
            If _dsMensagemOperador <> value Then
                _dsMensagemOperador = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsImpressaoVia1() As String
        Get
            Return _dsImpressaoVia1
        End Get
        Set(ByVal value As String)
            If _dsImpressaoVia1 <> value Then
                _dsImpressaoVia1 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsImpressaoVia2() As String
        Get
            Return _dsImpressaoVia2
        End Get
        Set(ByVal value As String)
            If _dsImpressaoVia2 <> value Then
                _dsImpressaoVia2 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdTipoNF() As Integer
        Get
            Return _cdTipoNF
        End Get
        Set(ByVal value As Integer)
            If _cdTipoNF <> value Then
                _cdTipoNF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Stored without raising the change flag, yet still copied and compared. A new value here is
    ''' therefore seen by _registroFoiAlterado but not by FoiAtualizado.
    ''' </summary>
    Public Property NoNota() As Integer
        Get
            Return _noNota
        End Get
        Set(ByVal value As Integer)
            _noNota = value
        End Set
    End Property

    Public Property CdContaAReceber() As Integer
        Get
            Return _cdContaAReceber
        End Get
        Set(ByVal value As Integer)
            If _cdContaAReceber <> value Then
                _cdContaAReceber = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdCaixa() As Integer
        Get
            Return _cdCaixa
        End Get
        Set(ByVal value As Integer)
            If _cdCaixa <> value Then
                _cdCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcPreRecebimento() As Boolean
        Get
            Return _IcPreRecebimento
        End Get
        Set(ByVal value As Boolean)
            If _IcPreRecebimento <> value Then
                _IcPreRecebimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdBandeiraSitef() As Integer
        Get
            Return _cdBandeiraSitef
        End Get
        Set(ByVal value As Integer)
            If _cdBandeiraSitef <> value Then
                _cdBandeiraSitef = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Read-only here. DefinirBDados replaces it.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region "Construtores"

    ''' <summary>
    ''' The only constructor, and it is Friend, so instances are created inside this assembly with a
    ''' database context. All other fields start at their type defaults, with the change flag False.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Funções Friend"

    ''' <summary>
    ''' Resets the data fields to their defaults by writing the fields directly, which bypasses the
    ''' setters, so clearing does not change the flag read by FoiAtualizado. NoBDFezAtualizacao goes
    ''' to -1, matching how _consultar handles a null column.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = Nothing
        _dtTransacao = Nothing
        _hrTransacaoHost = Nothing
        _hrTransacaoLocal = Nothing
        _icConciliadoComExtratoEletronicoCartao = String.Empty
        _icSincronizado = Nothing
        _nmBandeira = String.Empty
        _nmRede = String.Empty
        _noBDFezAtualizacao = -1
        _noBinCartao = Nothing
        _noOrigemTransacao = Nothing
        _noRecebimento = Nothing
        _noTipoParcelamento = Nothing
        _noTipoTransacao = Nothing
        _noTransacao = String.Empty
        _noTransacaoCancelada = String.Empty
        _noTransacaoTEF = Nothing
        _noTransacaoTEFDeCancelamento = Nothing
        _qtParcelas = Nothing
        _vlDesconto = Nothing
        _vlTransacao = Nothing
        _vlTroco = Nothing
        _noIdentificacao = Nothing
        _noBinCartao2 = Nothing
        _noAndamentoTransacaoTEF = Nothing
        _dsAutorizacao = String.Empty
        _cdAbastecimento = Nothing
        _dsMensagemOperador = String.Empty
        _dsImpressaoVia1 = String.Empty
        _dsImpressaoVia2 = String.Empty
        _cdTipoNF = Nothing
        _noNota = Nothing
        _cdContaAReceber = Nothing
        _cdCaixa = Nothing
        _IcPreRecebimento = Nothing
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' Indica se o objeto TransacaoTEF foi atualizado apos a pesquisa ou inclusao
    ''' </summary>
    ''' <returns>boolean indicando se foi atualizado</returns>
    Public Function FoiAtualizado() As Boolean
        ' True once any flag-raising setter has changed a value since the last _consultar, or
        ' since construction if no load has run.
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Define o BancoDeDados
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        ' Lets an existing instance switch to another database context. Every later DAL call from
        ' this object uses the new one.
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Consulta uma TransacaoTEF por identificador
    ''' </summary>
    Friend Sub _consultar()
        ' An Integer compared with Nothing tests for 0, so a 0 in either key part stops the load
        ' before any database access. For example, CdPessoaUsuaria = 0 throws here.
        If Me.CdPessoaUsuaria = Nothing Then Throw New Exception("Erro na consulta da TransacaoTEF, não foi informado o código CdPessoaUsuaria para pesquisa")
        If Me.NoTransacaoTEF = Nothing Then Throw New Exception("Erro na consulta da TransacaoTEF, não foi informado o código NoTransacaoTEF para pesquisa")

        'Declaração de variáveis
        Dim fábricaDAL As ITransacaoTEFDAL = FabricaDeDados.FabricarTransacaoTEFDAL()
        ' Declared outside the Try so Finally can close it. It stays Nothing if the DAL call
        ' throws.
        Dim dr As DbDataReader = Nothing

        Try
            ' Looks the record up by CdPessoaUsuaria and NoTransacaoTEF. The remaining arguments
            ' are passed as fixed values.
            dr = fábricaDAL._consultar(BDados, Me.CdPessoaUsuaria, Nothing, Me.NoTransacaoTEF, 0D, 0, False, False)
            ' Only the first row is used. With no row, the properties keep their current values,
            ' and _registroFoiAlterado relies on this: a copy that finds nothing stays equal to
            ' the original.
            If dr.Read Then
                ' Each column goes through its property setter. A non-null value is converted to
                ' the property's type; a null one becomes the type default, or an empty string for
                ' text columns.
                If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then : Me.CdPessoaUsuaria = CType(dr.Item("Cd_PessoaUsuaria"), Integer) : Else : Me.CdPessoaUsuaria = Nothing : End If
                If dr.Item("Dt_Transacao") IsNot DBNull.Value Then : Me.DtTransacao = CType(dr.Item("Dt_Transacao"), Date) : Else : Me.DtTransacao = Nothing : End If
                If dr.Item("Hr_TransacaoHost") IsNot DBNull.Value Then : Me.HrTransacaoHost = CType(dr.Item("Hr_TransacaoHost"), Date) : Else : Me.HrTransacaoHost = Nothing : End If
                If dr.Item("Hr_TransacaoLocal") IsNot DBNull.Value Then : Me.HrTransacaoLocal = CType(dr.Item("Hr_TransacaoLocal"), Date) : Else : Me.HrTransacaoLocal = Nothing : End If
                If dr.Item("Ic_ConciliadoComExtratoEletronicoCartao") IsNot DBNull.Value Then : Me.IcConciliadoComExtratoEletronicoCartao = CType(dr.Item("Ic_ConciliadoComExtratoEletronicoCartao"), Char) : Else : Me.IcConciliadoComExtratoEletronicoCartao = String.Empty : End If
                If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then : Me.IcSincronizado = CType(dr.Item("Ic_Sincronizado"), Boolean) : Else : Me.IcSincronizado = Nothing : End If
                If dr.Item("Nm_Bandeira") IsNot DBNull.Value Then : Me.NmBandeira = CType(dr.Item("Nm_Bandeira"), String) : Else : Me.NmBandeira = String.Empty : End If
                If dr.Item("Nm_Rede") IsNot DBNull.Value Then : Me.NmRede = CType(dr.Item("Nm_Rede"), String) : Else : Me.NmRede = String.Empty : End If
                ' Null maps to -1 here rather than 0, matching Limpar.
                If dr.Item("No_BDFezAtualizacao") IsNot DBNull.Value Then : Me.NoBDFezAtualizacao = CType(dr.Item("No_BDFezAtualizacao"), Integer) : Else : Me.NoBDFezAtualizacao = -1 : End If
                If dr.Item("No_BinCartao") IsNot DBNull.Value Then : Me.NoBinCartao = CType(dr.Item("No_BinCartao"), Integer) : Else : Me.NoBinCartao = Nothing : End If
                If dr.Item("No_OrigemTransacao") IsNot DBNull.Value Then : Me.NoOrigemTransacao = CType(dr.Item("No_OrigemTransacao"), OrigemTransacaoTEF) : Else : Me.NoOrigemTransacao = Nothing : End If
                If dr.Item("No_Recebimento") IsNot DBNull.Value Then : Me.NoRecebimento = CType(dr.Item("No_Recebimento"), Integer) : Else : Me.NoRecebimento = Nothing : End If
                If dr.Item("No_TipoParcelamento") IsNot DBNull.Value Then : Me.NoTipoParcelamento = CType(dr.Item("No_TipoParcelamento"), Byte) : Else : Me.NoTipoParcelamento = Nothing : End If
                If dr.Item("No_TipoTransacao") IsNot DBNull.Value Then : Me.NoTipoTransacao = CType(dr.Item("No_TipoTransacao"), Integer) : Else : Me.NoTipoTransacao = Nothing : End If
                If dr.Item("No_Transacao") IsNot DBNull.Value Then : Me.NoTransacao = CType(dr.Item("No_Transacao"), String) : Else : Me.NoTransacao = String.Empty : End If
                If dr.Item("No_TransacaoCancelada") IsNot DBNull.Value Then : Me.NoTransacaoCancelada = CType(dr.Item("No_TransacaoCancelada"), String) : Else : Me.NoTransacaoCancelada = String.Empty : End If
                ' The key itself is also reloaded from the row, so afterwards it holds the stored
                ' value.
                If dr.Item("No_TransacaoTEF") IsNot DBNull.Value Then : Me.NoTransacaoTEF = CType(dr.Item("No_TransacaoTEF"), Integer) : Else : Me.NoTransacaoTEF = Nothing : End If
                If dr.Item("No_TransacaoTEFDeCancelamento") IsNot DBNull.Value Then : Me.NoTransacaoTEFDeCancelamento = CType(dr.Item("No_TransacaoTEFDeCancelamento"), Integer) : Else : Me.NoTransacaoTEFDeCancelamento = Nothing : End If
                If dr.Item("Qt_Parcelas") IsNot DBNull.Value Then : Me.QtParcelas = CType(dr.Item("Qt_Parcelas"), Byte) : Else : Me.QtParcelas = Nothing : End If
                If dr.Item("Vl_Desconto") IsNot DBNull.Value Then : Me.VlDesconto = CType(dr.Item("Vl_Desconto"), Decimal) : Else : Me.VlDesconto = Nothing : End If
                If dr.Item("Vl_Transacao") IsNot DBNull.Value Then : Me.VlTransacao = CType(dr.Item("Vl_Transacao"), Decimal) : Else : Me.VlTransacao = Nothing : End If
                If dr.Item("Vl_Troco") IsNot DBNull.Value Then : Me.VlTroco = CType(dr.Item("Vl_Troco"), Decimal) : Else : Me.VlTroco = Nothing : End If
                If dr.Item("No_BinCartao2") IsNot DBNull.Value Then : Me.NoBinCartao2 = CType(dr.Item("No_BinCartao2"), Integer) : Else : Me.NoBinCartao2 = Nothing : End If
                If dr.Item("No_Identificacao") IsNot DBNull.Value Then : Me.NoIdentificacao = CType(dr.Item("No_Identificacao"), Integer) : Else : Me.NoIdentificacao = Nothing : End If
                If dr.Item("No_AndamentoTransacaoTEF") IsNot DBNull.Value Then : Me.NoAndamentoTransacaoTEF = CType(dr.Item("No_AndamentoTransacaoTEF"), AndamentoTransacaoTEF) : Else : Me.NoAndamentoTransacaoTEF = Nothing : End If
                If dr.Item("Nm_Portador") IsNot DBNull.Value Then : Me.NmPortador = CType(dr.Item("Nm_Portador"), String) : Else : Me.NmPortador = String.Empty : End If
                If dr.Item("Ds_Autorizacao") IsNot DBNull.Value Then : Me.DsAutorizacao = CType(dr.Item("Ds_Autorizacao"), String) : Else : Me.DsAutorizacao = String.Empty : End If
                If dr.Item("Cd_Abastecimento") IsNot DBNull.Value Then : Me.CdAbastecimento = CType(dr.Item("Cd_Abastecimento"), Integer) : Else : Me.CdAbastecimento = Nothing : End If
                If dr.Item("Ds_MensagemOperador") IsNot DBNull.Value Then : Me.DsMensagemOperador = CType(dr.Item("Ds_MensagemOperador"), String) : Else : Me.DsMensagemOperador = String.Empty : End If
                If dr.Item("Ds_ImpressaoVia1") IsNot DBNull.Value Then : Me.DsImpressaoVia1 = CType(dr.Item("Ds_ImpressaoVia1"), String) : Else : Me.DsImpressaoVia1 = String.Empty : End If
                If dr.Item("Ds_ImpressaoVia2") IsNot DBNull.Value Then : Me.DsImpressaoVia2 = CType(dr.Item("Ds_ImpressaoVia2"), String) : Else : Me.DsImpressaoVia2 = String.Empty : End If
                If dr.Item("Cd_TipoNF") IsNot DBNull.Value Then : Me.CdTipoNF = CType(dr.Item("Cd_TipoNF"), Integer) : Else : Me.CdTipoNF = Nothing : End If
                If dr.Item("No_Nota") IsNot DBNull.Value Then : Me.NoNota = CType(dr.Item("No_Nota"), Integer) : Else : Me.NoNota = Nothing : End If
                If dr.Item("Cd_ContaAReceber") IsNot DBNull.Value Then : Me.CdContaAReceber = CType(dr.Item("Cd_ContaAReceber"), Integer) : Else : Me.CdContaAReceber = Nothing : End If
                If dr.Item("Cd_Caixa") IsNot DBNull.Value Then : Me.CdCaixa = CType(dr.Item("Cd_Caixa"), Integer) : Else : Me.CdCaixa = Nothing : End If
                If dr.Item("Ic_PreRecebimento") IsNot DBNull.Value Then : Me.IcPreRecebimento = CType(dr.Item("Ic_PreRecebimento"), Boolean) : Else : Me.IcPreRecebimento = Nothing : End If
                If dr.Item("Cd_BandeiraSitef") IsNot DBNull.Value Then : Me.CdBandeiraSitef = CType(dr.Item("Cd_BandeiraSitef"), Integer) : Else : Me.CdBandeiraSitef = Nothing : End If
                ' The checksum read here is the one _validar later compares with the stored
                ' checksum. It has to come from the same load as the other values for the
                ' stale-record check to mean anything.
                If dr.Item("No_CheckSum") IsNot DBNull.Value Then : Me.NoCheckSum = CType(dr.Item("No_CheckSum"), Integer) : Else : Me.NoCheckSum = Nothing : End If
            End If
            ' The setters above raise the change flag for each column that differs, so it is
            ' cleared last to make FoiAtualizado report only edits made after this load. It is
            ' cleared even when no row was found.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader whether the read succeeded or threw.
            If dr IsNot Nothing Then dr.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Responsável por gravar 
    ''' </summary>
    Friend Sub _salvar()
        ' Dispatches by edit mode. For example, NoEdicaoObjeto = Incluindo goes straight to
        ' _incluir without asking the DAL whether the key already exists.
        Try
            'Se a flag do aggregate 'NoEdicaoObjeto' informar o 'TipoEdicao.Incluindo' então executaremos o incluir
            If NoEdicaoObjeto = TipoEdicao.Incluindo Then
                _incluir()
                'se não então podemos verificar se o registro ja existe
            ElseIf NoEdicaoObjeto = TipoEdicao.Alterando Then
                ' Alterando goes to _alterar, and _validar then runs the checksum check.
                _alterar()
            Else
                'Declaração de variáveis
                Dim fábricaDAL As ITransacaoTEFDAL = FabricaDeDados.FabricarTransacaoTEFDAL()

                'Se existir o identificador certifique-se que o registro existe para poder alterá-lo
                If fábricaDAL._existe(BDados, Me.CdPessoaUsuaria, Me.NoTransacaoTEF) Then
                    ' With no edit mode set, an existing key means update. _validar then skips the
                    ' checksum check, because NoEdicaoObjeto is not Alterando.
                    _alterar()
                Else
                    'Se não existir o identificador informado então é um registro a ser incluido
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Inclui um registro
    ''' </summary>
    Friend Function _incluir() As Integer

        Try
            ' Steps run in this order: resolve the identifier, run _validar, then hand the whole
            ' object to the DAL insert. The identifier is assigned first so the inserted object
            ' carries it.
            Dim fábricaDAL As ITransacaoTEFDAL = FabricaDeDados.FabricarTransacaoTEFDAL()

            'Se o identificador não foi informado
            If Me.NoTransacaoTEF = Nothing Then
                ' Example: NoTransacaoTEF = 0 asks the DAL for a new identifier, and the setter
                ' raises the change flag. A nonzero value is kept as given.
                Me.NoTransacaoTEF = _consultarIdentificadorTransacaoTEF(fábricaDAL)
            End If

            'Valida antes de incluir
            _validar()

            'inclui o registro
            fábricaDAL._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

        ' Returns the identifier the record was inserted with, including one generated above.
        Return Me.NoTransacaoTEF

    End Function

    ''' <summary>
    ''' Responsável por alterar 
    ''' </summary>
    Friend Function _alterar()

        ' Validation runs before the comparison, so a stale checksum throws even when nothing
        ' changed. The DAL update happens only if the stored copy differs from this object.
        Try
            _validar()
            Dim fábricaDAL As ITransacaoTEFDAL = FabricaDeDados.FabricarTransacaoTEFDAL()
            'Altera somente se o conteúdo do registro foi alterado
            If Me._registroFoiAlterado = True Then
                fábricaDAL._alterar(BDados, Me)
            Else
                ' The function declares no return type, so leaving here returns Nothing rather
                ' than the identifier. Callers that read the result must allow for that.
                Exit Function
            End If

        Catch ex As Exception
            Throw ex
        End Try
        ' Reached only after the DAL update ran. Returns the record key.
        Return Me.NoTransacaoTEF

    End Function

    ''' <summary>
    ''' Exclui uma TransacaoTEF
    ''' </summary>
    Friend Sub _excluir()
        ' Deletes by the key pair alone, without _validar or a checksum check. No other property
        ' is passed to the DAL.
        Try
            'Declaração de variáveis
            Dim fábricaDAL As ITransacaoTEFDAL = FabricaDeDados.FabricarTransacaoTEFDAL()

            'exclui o registro
            fábricaDAL._excluir(BDados, Me.CdPessoaUsuaria, Me.NoTransacaoTEF)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Retorna se o objeto foi alterado em relação a base de dados
    ''' </summary>
    ''' <returns>boolean</returns>
    Friend Function _registroFoiAlterado() As Boolean
        ' Works on a copy with the same key and values, so the reload does not overwrite this
        ' instance.
        Dim TransacaoTEF As TransacaoTEFBO = Me._clonarObjeto

        ' Reloads the copy by its key. Columns found overwrite the copied values; if no row
        ' exists, the copy keeps this instance's values and the comparison reports no change.
        TransacaoTEF._consultar()

        ' Example: if VlTransacao here is 10.50 and the stored row has 10.00, the comparison fails
        ' and this returns True, so _alterar writes.
        Return Not Me._objetoEIgual(TransacaoTEF)
    End Function

    ''' <summary>
    ''' Retorna uma nova instância de um objeto TransacaoTEF de acordo com o registro atual
    ''' </summary>
    ''' <returns>classe TransacaoTEF</returns>
    Friend Function _clonarObjeto() As TransacaoTEFBO
        ' The copy shares this instance's database context. NoCheckSum, CdOrigemTransacaoTEF,
        ' NoEdicaoObjeto and IcSincronizando are not copied.
        Dim TransacaoTEF As New TransacaoTEFBO(Me.BDados)
        With TransacaoTEF
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DtTransacao = Me.DtTransacao
            .HrTransacaoHost = Me.HrTransacaoHost
            .HrTransacaoLocal = Me.HrTransacaoLocal
            .IcConciliadoComExtratoEletronicoCartao = Me.IcConciliadoComExtratoEletronicoCartao
            .IcSincronizado = Me.IcSincronizado
            .NmBandeira = Me.NmBandeira
            .NmRede = Me.NmRede
            .NoBDFezAtualizacao = Me.NoBDFezAtualizacao
            .NoBinCartao = Me.NoBinCartao
            .NoOrigemTransacao = Me.NoOrigemTransacao
            .NoRecebimento = Me.NoRecebimento
            .NoTipoParcelamento = Me.NoTipoParcelamento
            .NoTipoTransacao = Me.NoTipoTransacao
            .NoTransacao = Me.NoTransacao
            .NoTransacaoCancelada = Me.NoTransacaoCancelada
            .NoTransacaoTEF = Me.NoTransacaoTEF
            .NoTransacaoTEFDeCancelamento = Me.NoTransacaoTEFDeCancelamento
            .QtParcelas = Me.QtParcelas
            .VlDesconto = Me.VlDesconto
            .VlTransacao = Me.VlTransacao
            .VlTroco = Me.VlTroco
            .NoBinCartao2 = Me.NoBinCartao2
            .NoIdentificacao = Me.NoIdentificacao
            .NoAndamentoTransacaoTEF = Me.NoAndamentoTransacaoTEF
            .NmPortador = Me.NmPortador
            .DsAutorizacao = Me.DsAutorizacao
            .CdAbastecimento = Me.CdAbastecimento
            .DsMensagemOperador = Me.DsMensagemOperador
            .DsImpressaoVia1 = Me.DsImpressaoVia1
            .DsImpressaoVia2 = Me.DsImpressaoVia2
            .CdTipoNF = Me.CdTipoNF
            .NoNota = Me.NoNota
            .CdContaAReceber = Me.CdContaAReceber
            .CdCaixa = Me.CdCaixa
            .IcPreRecebimento = Me.IcPreRecebimento
            .CdBandeiraSitef = Me.CdBandeiraSitef
        End With

        Return TransacaoTEF
    End Function

    ''' <summary>
    ''' Verifica se o objeto TransacaoTEF é igual a essa instância
    ''' </summary>
    ''' <param name="TransacaoTEFBO">Objeto TransacaoTEF</param>
    ''' <returns>boolean indicando se os objetos são iguais</returns>
    Friend Function _objetoEIgual(ByVal TransacaoTEFBO As TransacaoTEFBO) As Boolean
        ' Compares field by field and returns False at the first difference. NoBDFezAtualizacao,
        ' NoCheckSum, CdOrigemTransacaoTEF, NoEdicaoObjeto and IcSincronizando are not compared.
        With TransacaoTEFBO


            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
                Return False
            ElseIf .DtTransacao <> Me.DtTransacao Then
                Return False
            ElseIf .HrTransacaoHost <> Me.HrTransacaoHost Then
                Return False
            ElseIf .HrTransacaoLocal <> Me.HrTransacaoLocal Then
                Return False
            ElseIf .IcConciliadoComExtratoEletronicoCartao <> Me.IcConciliadoComExtratoEletronicoCartao Then
                Return False
            ElseIf .IcSincronizado <> Me.IcSincronizado Then
                Return False
            ' Text fields use Visual Basic string comparison, so Nothing and an empty string count
            ' as the same value.
            ElseIf .NmBandeira <> Me.NmBandeira Then
                Return False
            ElseIf .NmRede <> Me.NmRede Then
                Return False
            ElseIf .NoBinCartao <> Me.NoBinCartao Then
                Return False
            ElseIf .NoOrigemTransacao <> Me.NoOrigemTransacao Then
                Return False
            ElseIf .NoRecebimento <> Me.NoRecebimento Then
                Return False
            ElseIf .NoTipoParcelamento <> Me.NoTipoParcelamento Then
                Return False
            ElseIf .NoTipoTransacao <> Me.NoTipoTransacao Then
                Return False
            ElseIf .NoTransacao <> Me.NoTransacao Then
                Return False
            ElseIf .NoTransacaoCancelada <> Me.NoTransacaoCancelada Then
                Return False
            ElseIf .NoTransacaoTEF <> Me.NoTransacaoTEF Then
                Return False
            ElseIf .NoTransacaoTEFDeCancelamento <> Me.NoTransacaoTEFDeCancelamento Then
                Return False
            ElseIf .QtParcelas <> Me.QtParcelas Then
                Return False
            ElseIf .VlDesconto <> Me.VlDesconto Then
                Return False
            ElseIf .VlTransacao <> Me.VlTransacao Then
                Return False
            ElseIf .VlTroco <> Me.VlTroco Then
                Return False
            ElseIf .NoBinCartao2 <> Me.NoBinCartao2 Then
                Return False
            ElseIf .NoIdentificacao <> Me.NoIdentificacao Then
                Return False
            ElseIf .NoAndamentoTransacaoTEF <> Me.NoAndamentoTransacaoTEF Then
                Return False
            ElseIf .NmPortador <> Me.NmPortador Then
                Return False
            ElseIf .DsAutorizacao <> Me.DsAutorizacao Then
                Return False
            ElseIf .CdAbastecimento <> Me.CdAbastecimento Then
                Return False
            ElseIf .DsMensagemOperador <> Me.DsMensagemOperador Then
                Return False
            ElseIf .DsImpressaoVia1 <> Me.DsImpressaoVia1 Then
                Return False
            ElseIf .DsImpressaoVia2 <> Me.DsImpressaoVia2 Then
                Return False
            ElseIf .CdTipoNF <> Me.CdTipoNF Then
                Return False
            ElseIf .NoNota <> Me.NoNota Then
                Return False
            ElseIf .CdContaAReceber <> Me.CdContaAReceber Then
                Return False
            ElseIf .CdCaixa <> Me.CdCaixa Then
                Return False
            ElseIf .IcPreRecebimento <> Me.IcPreRecebimento Then
                Return False
            ElseIf .CdBandeiraSitef <> Me.CdBandeiraSitef Then
                Return False

            End If
        End With

        ' Reached only when every compared field matched.
        Return True

    End Function

#End Region

#Region "Funções Privadas"

    ''' <summary>
    ''' Asks the DAL for a new identifier. _incluir calls this only when NoTransacaoTEF is 0.
    ''' </summary>
    Private Function _consultarIdentificadorTransacaoTEF(ByRef dal As ITransacaoTEFDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Collects validation failures in a list and throws them together as one
    ''' ErroValidacaoException. An empty list means no exception.
    ''' </summary>
    Private Sub _validar()
        Dim FabricaDAL As ITransacaoTEFDAL = FabricaDeDados.FabricarTransacaoTEFDAL()
        Dim listaResultados As New List(Of ExceptionValidacaoVO)
        Dim contemErros As Boolean = False

        'CONCEITOS
        '       Abaixo escreva os requisitos das colunas e outros dados para serem verificado na base de dados antes de incluir ou alterar
        '       Os requisitos referente a validação de domínio devem ser implementados na camada de apresentação pois refere-se a validação do campo
        If Me.IcSincronizando = True Then Exit Sub

        ' Only in Alterando mode: the checksum held since the last load must equal the one stored
        ' now. Example: loaded as 17 but stored now as 18 means the row was updated in between, so
        ' this update is refused until the record is loaded again.
        If Me.NoEdicaoObjeto = TipoEdicao.Alterando Then
            If Me.NoCheckSum <> FabricaDAL._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.NoTransacaoTEF) Then
                listaResultados.Add(New ExceptionValidacaoVO("CdTransacaoTEF", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                contemErros = True
            End If
        End If

        ' The exception message carries CdPessoaUsuaria, and the list carries the details.
        If contemErros Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdPessoaUsuaria.ToString), Nothing, listaResultados)
        End If

    End Sub

    ''' <summary>
    ''' Remove o vínculo com o recebimento.
    ''' </summary>
    Friend Function _desvincularRecebimento()

        ' Writes the object as it stands through the DAL update. It skips _validar and the
        ' comparison with the stored row that _alterar performs, so the current property values
        ' reach the DAL even if nothing changed.
        Try
            Dim fábricaDAL As ITransacaoTEFDAL = FabricaDeDados.FabricarTransacaoTEFDAL()

            fábricaDAL._alterar(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
        ' Like _alterar, declared without a return type. It returns the record key as an Object.
        Return Me.NoTransacaoTEF

    End Function

#End Region


End Class
