' Holds the payment's data and tracks whether any of it changed since the last load. Each data
' setter assigns only when the new value differs and then raises _icFoiAtualizado, which
' FoiAtualizado reports. NoCheckSum, NoEdicaoObjeto and IcSincronizando are control state and
' never raise the flag. BDados comes from the constructor or DefinirBDados and is handed to every
' data-access call in the other part of the class. Limpar writes the backing fields directly, so
' clearing does not change the flag.
Imports BriviLio.Valor.Comum

Partial Public Class PagamentoBO
   ''' <summary>
   ''' The context stored here is the one every DAL call receives; clones made by _clonarObjeto
   ''' share it.
   ''' </summary>
   Friend Sub New(ByRef BDados As BancoDeDados)
       _BDados = BDados
   End Sub

   ''' <summary>
   ''' With CdPessoaUsuaria this forms the record key for _consultar, _existe and _excluir. 0 means
   ''' unset, and _incluir then replaces it with a generated identifier.
   ''' </summary>
   Public Property CdPagamento() As Int32
       Get
           Return _cdPagamento
       End Get
       Set(ByVal value As Int32)
           ' Comparing before assigning keeps the flag honest: setting 7 over 7 leaves
           ' FoiAtualizado False, while 7 to 8 makes it True.
           If _cdPagamento <> value Then
               _cdPagamento = value
               _icFoiAtualizado = True
           End If
       End Set
   End Property
   Private _cdPagamento As Int32

   Public Property CdPessoaUsuaria() As Int32
       Get
           Return _cdPessoaUsuaria
       End Get
       Set(ByVal value As Int32)
           If _cdPessoaUsuaria <> value Then
               _cdPessoaUsuaria = value
               _icFoiAtualizado = True
           End If
       End Set
   End Property
   Private _cdPessoaUsuaria As Int32

   ''' <summary>
   ''' The default Date.MinValue, also what Nothing produces, is what _validar treats as a missing
   ''' payment date.
   ''' </summary>
   Public Property DtPagamento() As Date
       Get
           Return _dtPagamento
       End Get
       Set(ByVal value As Date)
           If _dtPagamento <> value Then
               _dtPagamento = value
               _icFoiAtualizado = True
           End If
       End Set
   End Property
   Private _dtPagamento As Date

   ''' <summary>
   ''' A persisted column compared by _objetoEIgual; IcSincronizando below is a separate runtime
   ''' switch that disables validation.
   ''' </summary>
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
   Private _icSincronizado As Boolean

   ''' <summary>
   ''' Must be nonzero to pass _validar.
   ''' </summary>
   Public Property NoPagamentoDe() As Int32
       Get
           Return _noPagamentoDe
       End Get
       Set(ByVal value As Int32)
           If _noPagamentoDe <> value Then
               _noPagamentoDe = value
               _icFoiAtualizado = True
           End If
       End Set
   End Property
   Private _noPagamentoDe As Int32

   Public Property NoPagamentoPor() As Int32
       Get
           Return _noPagamentoPor
       End Get
       Set(ByVal value As Int32)
           If _noPagamentoPor <> value Then
               _noPagamentoPor = value
               _icFoiAtualizado = True
           End If
       End Set
   End Property
   Private _noPagamentoPor As Int32

   ''' <summary>
   ''' The three amounts are among the nine fields that decide whether _alterar writes. Zero is the
   ''' "missing" value for VlPagamento and VlPrincipal only.
   ''' </summary>
   Public Property VlMoraOuMulta() As Decimal
       Get
           Return _vlMoraOuMulta
       End Get
       Set(ByVal value As Decimal)
           If _vlMoraOuMulta <> value Then
               _vlMoraOuMulta = value
               _icFoiAtualizado = True
           End If
       End Set
   End Property
   Private _vlMoraOuMulta As Decimal

   Public Property VlPagamento() As Decimal
       Get
           Return _vlPagamento
       End Get
       Set(ByVal value As Decimal)
           If _vlPagamento <> value Then
               _vlPagamento = value
               _icFoiAtualizado = True
           End If
       End Set
   End Property
   Private _vlPagamento As Decimal

   Public Property VlPrincipal() As Decimal
       Get
           Return _vlPrincipal
       End Get
       Set(ByVal value As Decimal)
           If _vlPrincipal <> value Then
               _vlPrincipal = value
               _icFoiAtualizado = True
           End If
       End Set
   End Property
   Private _vlPrincipal As Decimal

   ''' <summary>
   ''' VB string comparison treats Nothing and String.Empty as equal, so replacing Nothing with ""
   ''' does not raise the change flag.
   ''' </summary>
   Public Property DsPagamentoPor() As String
       Get
           Return _dsPagamentoPor
       End Get
       Set(ByVal value As String)
           If _dsPagamentoPor <> value Then
               _dsPagamentoPor = value
               _icFoiAtualizado = True
           End If
       End Set
   End Property
   Private _dsPagamentoPor As String

   Public Property DsPagamentoDe() As String
       Get
           Return _dsPagamentoDe
       End Get
       Set(ByVal value As String)
           If _dsPagamentoDe <> value Then
               _dsPagamentoDe = value
               _icFoiAtualizado = True
           End If
       End Set
   End Property
   Private _dsPagamentoDe As String

   Public Property CdPessoa() As Int32
       Get
           Return _cdPessoa
       End Get
       Set(ByVal value As Int32)
           If _cdPessoa <> value Then
               _cdPessoa = value
               _icFoiAtualizado = True
           End If
       End Set
   End Property
   Private _cdPessoa As Int32

   Public Property NmPessoa() As String
       Get
           Return _nmPessoa
       End Get
       Set(ByVal value As String)
           If _nmPessoa <> value Then
               _nmPessoa = value
               _icFoiAtualizado = True
           End If
       End Set
   End Property
   Private _nmPessoa As String

   Public Property CdFolhaDePagamento() As Int32
       Get
           Return _cdFolhaDePagamento
       End Get
       Set(ByVal value As Int32)
           If _cdFolhaDePagamento <> value Then
               _cdFolhaDePagamento = value
               _icFoiAtualizado = True
           End If
       End Set
   End Property
   Private _cdFolhaDePagamento As Int32

   Public Property NoContasAPagar() As Int32
       Get
           Return _noContasAPagar
       End Get
       Set(ByVal value As Int32)
           If _noContasAPagar <> value Then
               _noContasAPagar = value
               _icFoiAtualizado = True
           End If
       End Set
   End Property
   Private _noContasAPagar As Int32

   Public Property CdBanco() As Int32
       Get
           Return _cdBanco
       End Get
       Set(ByVal value As Int32)
           If _cdBanco <> value Then
               _cdBanco = value
               _icFoiAtualizado = True
           End If
       End Set
   End Property
   Private _cdBanco As Int32

   Public Property CdAgencia() As Int32
       Get
           Return _cdAgencia
       End Get
       Set(ByVal value As Int32)
           If _cdAgencia <> value Then
               _cdAgencia = value
               _icFoiAtualizado = True
           End If
       End Set
   End Property
   Private _cdAgencia As Int32

   ''' <summary>
   ''' Stays 0 when the database value is NULL or an empty string, per _consultar.
   ''' </summary>
   Public Property DvAgencia() As Int32
       Get
           Return _dvAgencia
       End Get
       Set(ByVal value As Int32)
           If _dvAgencia <> value Then
               _dvAgencia = value
               _icFoiAtualizado = True
           End If
       End Set
   End Property
   Private _dvAgencia As Int32

   Public Property CdConta() As Int32
       Get
           Return _cdConta
       End Get
       Set(ByVal value As Int32)
           If _cdConta <> value Then
               _cdConta = value
               _icFoiAtualizado = True
           End If
       End Set
   End Property
   Private _cdConta As Int32

   Public Property DvConta() As Int32
       Get
           Return _dvConta
       End Get
       Set(ByVal value As Int32)
           If _dvConta <> value Then
               _dvConta = value
               _icFoiAtualizado = True
           End If
       End Set
   End Property
   Private _dvConta As Int32

   Public Property FuncionarioCdBanco() As Int32
       Get
           Return _funcionarioCdBanco
       End Get
       Set(ByVal value As Int32)
           If _funcionarioCdBanco <> value Then
               _funcionarioCdBanco = value
               _icFoiAtualizado = True
           End If
       End Set
   End Property
   Private _funcionarioCdBanco As Int32

   ''' <summary>
   ''' Unlike CdAgencia and CdConta, the employee agency and account are strings, defaulting to
   ''' String.Empty in _consultar and Limpar.
   ''' </summary>
   Public Property FuncionarioCdAgencia() As String
       Get
           Return _funcionarioCdAgencia
       End Get
       Set(ByVal value As String)
           If _funcionarioCdAgencia <> value Then
               _funcionarioCdAgencia = value
               _icFoiAtualizado = True
           End If
       End Set
   End Property
   Private _funcionarioCdAgencia As String

   Public Property FuncionarioDvAgencia() As Int32
       Get
           Return _funcionarioDvAgencia
       End Get
       Set(ByVal value As Int32)
           If _funcionarioDvAgencia <> value Then
               _funcionarioDvAgencia = value
               _icFoiAtualizado = True
           End If
       End Set
   End Property
   Private _funcionarioDvAgencia As Int32

   Public Property FuncionarioCdConta() As String
       Get
           Return _funcionarioCdConta
       End Get
       Set(ByVal value As String)
           If _funcionarioCdConta <> value Then
               _funcionarioCdConta = value
               _icFoiAtualizado = True
           End If
       End Set
   End Property
   Private _funcionarioCdConta As String

   Public Property FuncionarioDvConta() As Int32
       Get
           Return _funcionarioDvConta
       End Get
       Set(ByVal value As Int32)
           If _funcionarioDvConta <> value Then
               _funcionarioDvConta = value
               _icFoiAtualizado = True
           End If
       End Set
   End Property
   Private _funcionarioDvConta As Int32

   Public Property DsConvenioNoBanco() As String
       Get
           Return _dsConvenioNoBanco
       End Get
       Set(ByVal value As String)
           If _dsConvenioNoBanco <> value Then
               _dsConvenioNoBanco = value
               _icFoiAtualizado = True
           End If
       End Set
   End Property
   Private _dsConvenioNoBanco As String

   ''' <summary>
   ''' Not filled by _consultar and not reset by Limpar; callers set it before the cash-record
   ''' deletion methods, which depend on it.
   ''' </summary>
   Public Property NoLancamentoCaixaGeral() As Int32
       Get
           Return _noLancamentoCaixaGeral
       End Get
       Set(ByVal value As Int32)
           If _noLancamentoCaixaGeral <> value Then
               _noLancamentoCaixaGeral = value
               _icFoiAtualizado = True
           End If
       End Set
   End Property
   Private _noLancamentoCaixaGeral As Int32

   ''' <summary>
   ''' This property and the four after it are neither loaded by _consultar nor cleared by Limpar,
   ''' so they keep whatever the caller assigned.
   ''' </summary>
   Public Property NoLanCcBancaria() As Int32
       Get
           Return _noLanCcBancaria
       End Get
       Set(ByVal value As Int32)
           If _noLanCcBancaria <> value Then
               _noLanCcBancaria = value
               _icFoiAtualizado = True
           End If
       End Set
   End Property
   Private _noLanCcBancaria As Int32

   Public Property DsHistorico() As String
       Get
           Return _dsHistorico
       End Get
       Set(ByVal value As String)
           If _dsHistorico <> value Then
               _dsHistorico = value
               _icFoiAtualizado = True
           End If
       End Set
   End Property
   Private _dsHistorico As String

   Public Property IcConciliado() As Byte
       Get
           Return _icConciliado
       End Get
       Set(ByVal value As Byte)
           If _icConciliado <> value Then
               _icConciliado = value
               _icFoiAtualizado = True
           End If
       End Set
   End Property
   Private _icConciliado As Byte

   Public Property CdTipoLanCCBancaria() As Int32
       Get
           Return _cdTipoLanCCBancaria
       End Get
       Set(ByVal value As Int32)
           If _cdTipoLanCCBancaria <> value Then
               _cdTipoLanCCBancaria = value
               _icFoiAtualizado = True
           End If
       End Set
   End Property
   Private _cdTipoLanCCBancaria As Int32

   Public Property IdLancamento() As String
       Get
           Return _idLancamento
       End Get
       Set(ByVal value As String)
           If _idLancamento <> value Then
               _idLancamento = value
               _icFoiAtualizado = True
           End If
       End Set
   End Property
   Private _idLancamento As String

   ''' <summary>
   ''' Checksum é utilizado para verificar se o registro foi alterado por outra estação.
   ''' </summary>
   Public Property NoCheckSum() As Int32
       Get
           Return _noCheckSum
       End Get
       Set(ByVal value As Int32)
           ' No change check or flag update, so reloading the checksum never makes the object look
           ' edited.
           _noCheckSum = value
       End Set
   End Property
   Private _noCheckSum As Int32

   ''' <summary>
   ''' Chooses the path in _salvar and which rules _validar applies. The checksum check runs only
   ''' for Alterar.
   ''' </summary>
   Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
       Get
           Return _noEdicaoObjeto
       End Get
       Set(ByVal value As Enumerador.TipoEdicao)
           _noEdicaoObjeto = value
       End Set
   End Property
   Private _noEdicaoObjeto As Enumerador.TipoEdicao

   ''' <summary>
   ''' When True, _validar returns before any rule, including the checksum and required-field
   ''' checks.
   ''' </summary>
   Public Property IcSincronizando() As Boolean
       Get
           Return _icSincronizando
       End Get
       Set(ByVal value As Boolean)
           _icSincronizando = value
       End Set
   End Property
   Private _icSincronizando As Boolean

   Private _BDados As BancoDeDados
   ''' <summary>
   ''' Starts False, is raised by any effective data-setter change, and is cleared only at the end
   ''' of _consultar.
   ''' </summary>
   Private _icFoiAtualizado As Boolean = False

   Public ReadOnly Property BDados() As BancoDeDados
       Get
           Return _BDados
       End Get
   End Property

   ''' <summary>
   ''' After this call both keys are 0, so _consultar would throw until they are set again.
   ''' NoLancamentoCaixaGeral, the bank-entry fields, NoEdicaoObjeto, IcSincronizando and BDados are
   ''' left untouched.
   ''' </summary>
   Public Sub Limpar()
       _cdPagamento = Nothing
       _cdPessoaUsuaria = Nothing
       _dtPagamento = Nothing
       _icSincronizado = Nothing
       _noPagamentoDe = Nothing
       _noPagamentoPor = Nothing
       _vlMoraOuMulta = Nothing
       _vlPagamento = Nothing
       _vlPrincipal = Nothing
       _dsPagamentoPor = String.Empty
       _dsPagamentoDe = String.Empty
       _cdPessoa = Nothing
       _nmPessoa = String.Empty
       _cdFolhaDePagamento = Nothing
       _noContasAPagar = Nothing
       _cdBanco = Nothing
       _cdAgencia = Nothing
       _dvAgencia = Nothing
       _cdConta = Nothing
       _dvConta = Nothing
       _funcionarioCdBanco = Nothing
       _funcionarioCdAgencia = String.Empty
       _funcionarioDvAgencia = Nothing
       _funcionarioCdConta = String.Empty
       _funcionarioDvConta = Nothing
       _dsConvenioNoBanco = String.Empty
       _noCheckSum = Nothing
   End Sub

   ''' <summary>
   ''' Reflects setter changes since construction or the last _consultar; Limpar does not reset it.
   ''' _alterar ignores it and compares against the database instead.
   ''' </summary>
   Public Function FoiAtualizado() As Boolean
       Return _icFoiAtualizado
   End Function

   ''' <summary>
   ''' Later data-access calls, including those made by clones created afterwards, use the new
   ''' context.
   ''' </summary>
   Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
       _BDados = BDados
   End Sub
End Class
