' Holds one ECF record in memory, keyed by CdPessoaUsuaria plus NoImpressora, and moves it to and
' from storage through an IECFDAL object that FabricaDeDados supplies. _consultar fills the
' properties from a data reader and then clears the change flag. _salvar picks insert or update
' from NoEdicaoObjeto, or from whether a row already exists for the key. An update first runs
' _validar, which checks required keys and compares the NoCheckSum captured at load against the
' stored one. It then writes only when a freshly reloaded clone differs from this object. Callers
' must set both key parts before loading, and keep the loaded NoCheckSum and an edit mode on the
' object before saving.
Imports BriviLio.Valor.Comum.Enumerador
Public Class ECFBO
	''' <summary>
	''' The twenty AlT decimals pair by index with the twenty TpT bytes further down; nothing in
	''' this class ties one to the other beyond the shared number in their names.
	''' </summary>
	Private _alT01 As Decimal
	Private _alT02 As Decimal
	Private _alT03 As Decimal
	Private _alT04 As Decimal
	Private _alT05 As Decimal
	Private _alT06 As Decimal
	Private _alT07 As Decimal
	Private _alT08 As Decimal
	Private _alT09 As Decimal
	Private _alT10 As Decimal
	Private _alT11 As Decimal
	Private _alT12 As Decimal
	Private _alT13 As Decimal
	Private _alT14 As Decimal
	Private _alT15 As Decimal
	Private _alT16 As Decimal
	Private _alT17 As Decimal
	Private _alT18 As Decimal
	Private _alT19 As Decimal
	Private _alT20 As Decimal
	''' <summary>
	''' These fields are exposed through setters that raise _icFoiAtualizado only on a real change,
	''' and Limpar resets them to zero, empty string or False.
	''' </summary>
	Private _cdModeloECF As Integer
	Private _cdPessoaUsuaria As Integer
	Private _dsDataSWBasicoCriptografado As String
	Private _dsDataUsuarioCriptografado As String
	Private _dsFormaRecebimentoNotaCooperado As String
	Private _dsFormaRecebimentoVendaACredito As String
	Private _dsGTotalCriptografado As String
	Private _dsMarcaECF As String
	Private _dsMFAdicionalCriptografado As String
	Private _dsModeloECF As String
	Private _dsTipoECF As String
	Private _dsVersaoSoftwareBasicoCriptografado As String
	''' <summary>
	''' DateTime is a value type, so "no date" is held as DateTime.MinValue, which is what Limpar
	''' and a null column in _consultar both produce.
	''' </summary>
	Private _dtUltimoDiaAberto As DateTime
	Private _icEmitirComprovanteVinculadoVendasACredito As Boolean
	Private _icEmitirTerceiraViaComprovanteVinculadoVendasACredito As Boolean
	Private _icImprimirNomeClienteFinalCFACredito As Boolean
	Private _icImprimirNomeCnpjEnderecoFinalCupom As Boolean
	Private _icMonitorarReducaoZPendente As Boolean
	Private _icSincronizado As Boolean
	Private _noChecksumPAF As Integer
	''' <summary>
	''' As a Byte this key part ranges 0 to 255, and 0 is read as "not informed" by _consultar and
	''' _validar.
	''' </summary>
	Private _noImpressora As Byte
	Private _noSerie As String
	Private _noTipoCalculoTotalItem As Integer
	Private _noTipoMonitoramentoPoucoPapel As Integer
	''' <summary>
	''' Byte-typed, so each TpT value is limited to 0 to 255, both when set in code and when
	''' converted from its Tp_ column.
	''' </summary>
	Private _tpT01 As Byte
	Private _tpT02 As Byte
	Private _tpT03 As Byte
	Private _tpT04 As Byte
	Private _tpT05 As Byte
	Private _tpT06 As Byte
	Private _tpT07 As Byte
	Private _tpT08 As Byte
	Private _tpT09 As Byte
	Private _tpT10 As Byte
	Private _tpT11 As Byte
	Private _tpT12 As Byte
	Private _tpT13 As Byte
	Private _tpT14 As Byte
	Private _tpT15 As Byte
	Private _tpT16 As Byte
	Private _tpT17 As Byte
	Private _tpT18 As Byte
	Private _tpT19 As Byte
	Private _tpT20 As Byte
	''' <summary>
	''' Checksum read from storage at load time; _validar compares it with the stored value to
	''' detect that someone else saved the row since this object was loaded.
	''' </summary>
	Private _noCheckSum As Integer
	''' <summary>
	''' Decides the path _salvar takes and whether _validar performs the checksum comparison.
	''' </summary>
	Private _noEdicaoObjeto As TipoEdicao
	Private _icSincronizando As Boolean 'Auxilia no processo de sicronização dos dados para objeto da coligada, desta forma não precisará fazer validação de CheckSum que poderia atrapalhar o processo de sincronização
	''' <summary>
	''' Connection or context object handed to every DAL call and shared with clones made by
	''' _clonarObjeto.
	''' </summary>
	Private _BDados As BancoDeDados
	''' <summary>
	''' Dirty flag raised by the tracked setters and lowered only at the end of a successful
	''' _consultar.
	''' </summary>
	Private _icFoiAtualizado As Boolean = False
	Private _idConexaoCarregada As Integer

	''' <summary>
	''' Friend, so only code in the same assembly can create the object; the passed reference is
	''' stored, and DefinirBDados can replace it later.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados)
	   _BDados = BDados
		End Sub

	''' <summary>
	''' Each property from AlT01 through TpT20 has this shape: a getter returning the field and a
	''' setter that stores and marks the object changed only when the value differs.
	''' </summary>
	Public Property AlT01 As Decimal
		Get
		  Return _alT01
		End Get
		Set (value As Decimal)
			' The inequality guard means re-assigning the value already held leaves
			' _icFoiAtualizado untouched; for example, setting AlT01 to 7.5 twice marks the object
			' changed only on the first call.
			If _alT01 <> value Then
				_alT01 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property AlT02 As Decimal
		Get
		  Return _alT02
		End Get
		Set (value As Decimal)
			If _alT02 <> value Then
				_alT02 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property AlT03 As Decimal
		Get
		  Return _alT03
		End Get
		Set (value As Decimal)
			If _alT03 <> value Then
				_alT03 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property AlT04 As Decimal
		Get
		  Return _alT04
		End Get
		Set (value As Decimal)
			If _alT04 <> value Then
				_alT04 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property AlT05 As Decimal
		Get
		  Return _alT05
		End Get
		Set (value As Decimal)
			If _alT05 <> value Then
				_alT05 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property AlT06 As Decimal
		Get
		  Return _alT06
		End Get
		Set (value As Decimal)
			If _alT06 <> value Then
				_alT06 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property AlT07 As Decimal
		Get
		  Return _alT07
		End Get
		Set (value As Decimal)
			If _alT07 <> value Then
				_alT07 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property AlT08 As Decimal
		Get
		  Return _alT08
		End Get
		Set (value As Decimal)
			If _alT08 <> value Then
				_alT08 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property AlT09 As Decimal
		Get
		  Return _alT09
		End Get
		Set (value As Decimal)
			If _alT09 <> value Then
				_alT09 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property AlT10 As Decimal
		Get
		  Return _alT10
		End Get
		Set (value As Decimal)
			If _alT10 <> value Then
				_alT10 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property AlT11 As Decimal
		Get
		  Return _alT11
		End Get
		Set (value As Decimal)
			If _alT11 <> value Then
				_alT11 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property AlT12 As Decimal
		Get
		  Return _alT12
		End Get
		Set (value As Decimal)
			If _alT12 <> value Then
				_alT12 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property AlT13 As Decimal
		Get
		  Return _alT13
		End Get
		Set (value As Decimal)
			If _alT13 <> value Then
				_alT13 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property AlT14 As Decimal
		Get
		  Return _alT14
		End Get
		Set (value As Decimal)
			If _alT14 <> value Then
				_alT14 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property AlT15 As Decimal
		Get
		  Return _alT15
		End Get
		Set (value As Decimal)
			If _alT15 <> value Then
				_alT15 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property AlT16 As Decimal
		Get
		  Return _alT16
		End Get
		Set (value As Decimal)
			If _alT16 <> value Then
				_alT16 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property AlT17 As Decimal
		Get
		  Return _alT17
		End Get
		Set (value As Decimal)
			If _alT17 <> value Then
				_alT17 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property AlT18 As Decimal
		Get
		  Return _alT18
		End Get
		Set (value As Decimal)
			If _alT18 <> value Then
				_alT18 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property AlT19 As Decimal
		Get
		  Return _alT19
		End Get
		Set (value As Decimal)
			If _alT19 <> value Then
				_alT19 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property AlT20 As Decimal
		Get
		  Return _alT20
		End Get
		Set (value As Decimal)
			If _alT20 <> value Then
				_alT20 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdModeloECF As Integer
		Get
		  Return _cdModeloECF
		End Get
		Set (value As Integer)
			If _cdModeloECF <> value Then
				_cdModeloECF = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdPessoaUsuaria As Integer
		Get
		  Return _cdPessoaUsuaria
		End Get
		Set (value As Integer)
			If _cdPessoaUsuaria <> value Then
				_cdPessoaUsuaria = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' Visual Basic's string &lt;&gt; treats Nothing and "" as equal, so assigning String.Empty to
	''' a field that holds Nothing stores nothing and does not raise the change flag.
	''' </summary>
	Public Property DsDataSWBasicoCriptografado As String
		Get
		  Return _dsDataSWBasicoCriptografado
		End Get
		Set (value As String)
			If _dsDataSWBasicoCriptografado <> value Then
				_dsDataSWBasicoCriptografado = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsDataUsuarioCriptografado As String
		Get
		  Return _dsDataUsuarioCriptografado
		End Get
		Set (value As String)
			If _dsDataUsuarioCriptografado <> value Then
				_dsDataUsuarioCriptografado = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsFormaRecebimentoNotaCooperado As String
		Get
		  Return _dsFormaRecebimentoNotaCooperado
		End Get
		Set (value As String)
			If _dsFormaRecebimentoNotaCooperado <> value Then
				_dsFormaRecebimentoNotaCooperado = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsFormaRecebimentoVendaACredito As String
		Get
		  Return _dsFormaRecebimentoVendaACredito
		End Get
		Set (value As String)
			If _dsFormaRecebimentoVendaACredito <> value Then
				_dsFormaRecebimentoVendaACredito = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsGTotalCriptografado As String
		Get
		  Return _dsGTotalCriptografado
		End Get
		Set (value As String)
			If _dsGTotalCriptografado <> value Then
				_dsGTotalCriptografado = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsMarcaECF As String
		Get
		  Return _dsMarcaECF
		End Get
		Set (value As String)
			If _dsMarcaECF <> value Then
				_dsMarcaECF = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsMFAdicionalCriptografado As String
		Get
		  Return _dsMFAdicionalCriptografado
		End Get
		Set (value As String)
			If _dsMFAdicionalCriptografado <> value Then
				_dsMFAdicionalCriptografado = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsModeloECF As String
		Get
		  Return _dsModeloECF
		End Get
		Set (value As String)
			If _dsModeloECF <> value Then
				_dsModeloECF = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsTipoECF As String
		Get
		  Return _dsTipoECF
		End Get
		Set (value As String)
			If _dsTipoECF <> value Then
				_dsTipoECF = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsVersaoSoftwareBasicoCriptografado As String
		Get
		  Return _dsVersaoSoftwareBasicoCriptografado
		End Get
		Set (value As String)
			If _dsVersaoSoftwareBasicoCriptografado <> value Then
				_dsVersaoSoftwareBasicoCriptografado = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' The guard compares DateTime values directly, so assigning Nothing (DateTime.MinValue) to a
	''' field already at MinValue is not counted as a change.
	''' </summary>
	Public Property DtUltimoDiaAberto As DateTime
		Get
		  Return _dtUltimoDiaAberto
		End Get
		Set (value As DateTime)
			If _dtUltimoDiaAberto <> value Then
				_dtUltimoDiaAberto = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property IcEmitirComprovanteVinculadoVendasACredito As Boolean
		Get
		  Return _icEmitirComprovanteVinculadoVendasACredito
		End Get
		Set (value As Boolean)
			If _icEmitirComprovanteVinculadoVendasACredito <> value Then
				_icEmitirComprovanteVinculadoVendasACredito = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property IcEmitirTerceiraViaComprovanteVinculadoVendasACredito As Boolean
		Get
		  Return _icEmitirTerceiraViaComprovanteVinculadoVendasACredito
		End Get
		Set (value As Boolean)
			If _icEmitirTerceiraViaComprovanteVinculadoVendasACredito <> value Then
				_icEmitirTerceiraViaComprovanteVinculadoVendasACredito = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property IcImprimirNomeClienteFinalCFACredito As Boolean
		Get
		  Return _icImprimirNomeClienteFinalCFACredito
		End Get
		Set (value As Boolean)
			If _icImprimirNomeClienteFinalCFACredito <> value Then
				_icImprimirNomeClienteFinalCFACredito = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property IcImprimirNomeCnpjEnderecoFinalCupom As Boolean
		Get
		  Return _icImprimirNomeCnpjEnderecoFinalCupom
		End Get
		Set (value As Boolean)
			If _icImprimirNomeCnpjEnderecoFinalCupom <> value Then
				_icImprimirNomeCnpjEnderecoFinalCupom = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property IcMonitorarReducaoZPendente As Boolean
		Get
		  Return _icMonitorarReducaoZPendente
		End Get
		Set (value As Boolean)
			If _icMonitorarReducaoZPendente <> value Then
				_icMonitorarReducaoZPendente = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property IcSincronizado As Boolean
		Get
		  Return _icSincronizado
		End Get
		Set (value As Boolean)
			If _icSincronizado <> value Then
				_icSincronizado = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoChecksumPAF As Integer
		Get
		  Return _noChecksumPAF
		End Get
		Set (value As Integer)
			If _noChecksumPAF <> value Then
				_noChecksumPAF = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' Second key part; _consultar, _existe, _excluir and _obterNoCheckSum all receive it together
	''' with CdPessoaUsuaria.
	''' </summary>
	Public Property NoImpressora As Byte
		Get
		  Return _noImpressora
		End Get
		Set (value As Byte)
			If _noImpressora <> value Then
				_noImpressora = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoSerie As String
		Get
		  Return _noSerie
		End Get
		Set (value As String)
			If _noSerie <> value Then
				_noSerie = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoTipoCalculoTotalItem As Integer
		Get
		  Return _noTipoCalculoTotalItem
		End Get
		Set (value As Integer)
			If _noTipoCalculoTotalItem <> value Then
				_noTipoCalculoTotalItem = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoTipoMonitoramentoPoucoPapel As Integer
		Get
		  Return _noTipoMonitoramentoPoucoPapel
		End Get
		Set (value As Integer)
			If _noTipoMonitoramentoPoucoPapel <> value Then
				_noTipoMonitoramentoPoucoPapel = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' Stored as Byte, so a caller assigning an Integer above 255 gets an overflow from the
	''' implicit conversion before the setter runs.
	''' </summary>
	Public Property TpT01 As Byte
		Get
		  Return _tpT01
		End Get
		Set (value As Byte)
			If _tpT01 <> value Then
				_tpT01 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property TpT02 As Byte
		Get
		  Return _tpT02
		End Get
		Set (value As Byte)
			If _tpT02 <> value Then
				_tpT02 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property TpT03 As Byte
		Get
		  Return _tpT03
		End Get
		Set (value As Byte)
			If _tpT03 <> value Then
				_tpT03 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property TpT04 As Byte
		Get
		  Return _tpT04
		End Get
		Set (value As Byte)
			If _tpT04 <> value Then
				_tpT04 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property TpT05 As Byte
		Get
		  Return _tpT05
		End Get
		Set (value As Byte)
			If _tpT05 <> value Then
				_tpT05 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property TpT06 As Byte
		Get
		  Return _tpT06
		End Get
		Set (value As Byte)
			If _tpT06 <> value Then
				_tpT06 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property TpT07 As Byte
		Get
		  Return _tpT07
		End Get
		Set (value As Byte)
			If _tpT07 <> value Then
				_tpT07 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property TpT08 As Byte
		Get
		  Return _tpT08
		End Get
		Set (value As Byte)
			If _tpT08 <> value Then
				_tpT08 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property TpT09 As Byte
		Get
		  Return _tpT09
		End Get
		Set (value As Byte)
			If _tpT09 <> value Then
				_tpT09 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property TpT10 As Byte
		Get
		  Return _tpT10
		End Get
		Set (value As Byte)
			If _tpT10 <> value Then
				_tpT10 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property TpT11 As Byte
		Get
		  Return _tpT11
		End Get
		Set (value As Byte)
			If _tpT11 <> value Then
				_tpT11 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property TpT12 As Byte
		Get
		  Return _tpT12
		End Get
		Set (value As Byte)
			If _tpT12 <> value Then
				_tpT12 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property TpT13 As Byte
		Get
		  Return _tpT13
		End Get
		Set (value As Byte)
			If _tpT13 <> value Then
				_tpT13 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property TpT14 As Byte
		Get
		  Return _tpT14
		End Get
		Set (value As Byte)
			If _tpT14 <> value Then
				_tpT14 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property TpT15 As Byte
		Get
		  Return _tpT15
		End Get
		Set (value As Byte)
			If _tpT15 <> value Then
				_tpT15 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property TpT16 As Byte
		Get
		  Return _tpT16
		End Get
		Set (value As Byte)
			If _tpT16 <> value Then
				_tpT16 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property TpT17 As Byte
		Get
		  Return _tpT17
		End Get
		Set (value As Byte)
			If _tpT17 <> value Then
				_tpT17 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property TpT18 As Byte
		Get
		  Return _tpT18
		End Get
		Set (value As Byte)
			If _tpT18 <> value Then
				_tpT18 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property TpT19 As Byte
		Get
		  Return _tpT19
		End Get
		Set (value As Byte)
			If _tpT19 <> value Then
				_tpT19 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property TpT20 As Byte
		Get
		  Return _tpT20
		End Get
		Set (value As Byte)
			If _tpT20 <> value Then
				_tpT20 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
		'INFORMAÇÕES PARA CONTROLE DE INTEGRIDADE DO OBJETO
	Public Property NoCheckSum As Integer
  	Get
			' Unlike the data properties, this setter does not touch _icFoiAtualizado, so loading
			' or assigning a checksum never marks the object changed.
			Return _noCheckSum
	  End Get
	  Set (value As Integer)
			' Callers that build an object for update by hand must put the stored checksum here,
			' or _validar in AlterarAtualizar mode reports the record as outdated.
			_noCheckSum = value
	  End Set
	End Property
'INFORMAÇÔES PARA CONTROLE DE EDIÇÂO DO OBJETO NA INTERFACE
	Public Property NoEdicaoObjeto As TipoEdicao
  	Get
			' Read by _salvar to choose insert or update, and by _validar to decide whether the
			' checksum comparison runs.
			Return _noEdicaoObjeto
	  End Get
	  Set (value As TipoEdicao)
			' Not reset by Limpar and not copied by _clonarObjeto, so a clone starts with the
			' enum's default value.
			_noEdicaoObjeto = value
	  End Set
End Property
	'INFORMAÇÂO AUXILIAR PARA SINCRONIZAR COLIGADAS
	Public Property IcSincronizando As Boolean
  	Get
			' When True, _validar returns at once, so besides the checksum, the required-key
			' checks are skipped as well.
			Return _icSincronizando
	  End Get
	  Set (value As Boolean)
			' Plain assignment with no change tracking; the flag stays set until the caller clears
			' it.
			_icSincronizando = value
	  End Set
End Property
	''' <summary>
	''' Returns the reference given to the constructor or to DefinirBDados; every DAL call in this
	''' class passes it along.
	''' </summary>
	Public ReadOnly Property BDados As BancoDeDados
  	Get
			Return _BDados
	  End Get
	End Property
	''' <summary>
	''' Resets every data field plus NoCheckSum by writing the fields directly, so the change flag
	''' is neither raised nor cleared, and NoEdicaoObjeto, IcSincronizando and BDados keep their
	''' values.
	''' </summary>
	Public Sub Limpar()
  		' Decimal.Zero is the same value a null Al_ column yields in _consultar, so a cleared
  		' object and a row of nulls compare equal in _objetoEIgual.
  		_alT01 = Decimal.Zero
		_alT02 = Decimal.Zero
		_alT03 = Decimal.Zero
		_alT04 = Decimal.Zero
		_alT05 = Decimal.Zero
		_alT06 = Decimal.Zero
		_alT07 = Decimal.Zero
		_alT08 = Decimal.Zero
		_alT09 = Decimal.Zero
		_alT10 = Decimal.Zero
		_alT11 = Decimal.Zero
		_alT12 = Decimal.Zero
		_alT13 = Decimal.Zero
		_alT14 = Decimal.Zero
		_alT15 = Decimal.Zero
		_alT16 = Decimal.Zero
		_alT17 = Decimal.Zero
		_alT18 = Decimal.Zero
		_alT19 = Decimal.Zero
		_alT20 = Decimal.Zero
		_cdModeloECF = 0
		_cdPessoaUsuaria = 0
		' Strings are reset to String.Empty rather than Nothing; because VB string comparison
		' treats both alike, either form compares equal in the setters and in _objetoEIgual.
		_dsDataSWBasicoCriptografado = String.Empty
		_dsDataUsuarioCriptografado = String.Empty
		_dsFormaRecebimentoNotaCooperado = String.Empty
		_dsFormaRecebimentoVendaACredito = String.Empty
		_dsGTotalCriptografado = String.Empty
		_dsMarcaECF = String.Empty
		_dsMFAdicionalCriptografado = String.Empty
		_dsModeloECF = String.Empty
		_dsTipoECF = String.Empty
		_dsVersaoSoftwareBasicoCriptografado = String.Empty
		' Assigning Nothing to a DateTime gives DateTime.MinValue.
		_dtUltimoDiaAberto = Nothing
		_icEmitirComprovanteVinculadoVendasACredito = False
		_icEmitirTerceiraViaComprovanteVinculadoVendasACredito = False
		_icImprimirNomeClienteFinalCFACredito = False
		_icImprimirNomeCnpjEnderecoFinalCupom = False
		_icMonitorarReducaoZPendente = False
		_icSincronizado = False
		_noChecksumPAF = 0
		_noImpressora = 0
		_noSerie = String.Empty
		_noTipoCalculoTotalItem = 0
		_noTipoMonitoramentoPoucoPapel = 0
		_tpT01 = 0
		_tpT02 = 0
		_tpT03 = 0
		_tpT04 = 0
		_tpT05 = 0
		_tpT06 = 0
		_tpT07 = 0
		_tpT08 = 0
		_tpT09 = 0
		_tpT10 = 0
		_tpT11 = 0
		_tpT12 = 0
		_tpT13 = 0
		_tpT14 = 0
		_tpT15 = 0
		_tpT16 = 0
		_tpT17 = 0
		_tpT18 = 0
		_tpT19 = 0
		_tpT20 = 0
		' Clearing the checksum to 0 means a cleared object saved in AlterarAtualizar mode fails
		' _validar unless the stored checksum is also 0.
		_noCheckSum = 0
	End Sub
''' <summary>
''' True once any tracked setter changed a value since construction or the last successful
''' _consultar; Limpar and the untracked properties do not affect it.
''' </summary>
Public Function FoiAtualizado As Boolean
		Return _icFoiAtualizado
	End Function
	''' <summary>
	''' Replaces the connection reference for later calls; clones already made by _clonarObjeto keep
	''' the reference they were given.
	''' </summary>
	Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

	''' <summary>
	''' Loads the row for the current key through the public setters, mapping each null column to
	''' the type's default, and then clears the change flag so the loaded state counts as
	''' unmodified.
	''' </summary>
	Friend Sub _consultar()
  ' Zero in either key part is read as "no key given"; for example, NoImpressora = 0 throws here
  ' before any database access.
  If Me.CdPessoaUsuaria = 0 OrElse Me.NoImpressora = 0 Then
    Throw New Exception("Erro na consulta da ECF, não foi informado o código para pesquisa")
  End If
  ' The factory supplies the DAL implementation; this class only relies on the IECFDAL members it
  ' calls.
  Dim ECFDAL As IECFDAL = FabricaDeDados.FabricarECFDAL()
  Dim dr As System.Data.Common.DbDataReader
  Try
    ' Only the first row of the returned reader is read; any further rows are ignored.
    dr = ECFDAL._consultar(BDados, Me.CdPessoaUsuaria , Me.NoImpressora , "")
    ' When no row comes back, no property is assigned, so the object keeps whatever values it
    ' already had, yet the flag is still cleared afterwards; pending edits survive but
    ' FoiAtualizado then reports False.
    If dr.Read Then
      ' Every column follows this pattern: a DBNull yields a default, and otherwise CType converts
      ' the boxed value, throwing if it cannot be converted to the property's type.
      If dr.Item("Al_T01") IsNot DBNull.Value Then
        Me.AlT01 = CType(dr.Item("Al_T01"), Decimal)
      Else
        Me.AlT01 = Decimal.Zero
      End If
      If dr.Item("Al_T02") IsNot DBNull.Value Then
        Me.AlT02 = CType(dr.Item("Al_T02"), Decimal)
      Else
        Me.AlT02 = Decimal.Zero
      End If
      If dr.Item("Al_T03") IsNot DBNull.Value Then
        Me.AlT03 = CType(dr.Item("Al_T03"), Decimal)
      Else
        Me.AlT03 = Decimal.Zero
      End If
      If dr.Item("Al_T04") IsNot DBNull.Value Then
        Me.AlT04 = CType(dr.Item("Al_T04"), Decimal)
      Else
        Me.AlT04 = Decimal.Zero
      End If
      If dr.Item("Al_T05") IsNot DBNull.Value Then
        Me.AlT05 = CType(dr.Item("Al_T05"), Decimal)
      Else
        Me.AlT05 = Decimal.Zero
      End If
      If dr.Item("Al_T06") IsNot DBNull.Value Then
        Me.AlT06 = CType(dr.Item("Al_T06"), Decimal)
      Else
        Me.AlT06 = Decimal.Zero
      End If
      If dr.Item("Al_T07") IsNot DBNull.Value Then
        Me.AlT07 = CType(dr.Item("Al_T07"), Decimal)
      Else
        Me.AlT07 = Decimal.Zero
      End If
      If dr.Item("Al_T08") IsNot DBNull.Value Then
        Me.AlT08 = CType(dr.Item("Al_T08"), Decimal)
      Else
        Me.AlT08 = Decimal.Zero
      End If
      If dr.Item("Al_T09") IsNot DBNull.Value Then
        Me.AlT09 = CType(dr.Item("Al_T09"), Decimal)
      Else
        Me.AlT09 = Decimal.Zero
      End If
      If dr.Item("Al_T10") IsNot DBNull.Value Then
        Me.AlT10 = CType(dr.Item("Al_T10"), Decimal)
      Else
        Me.AlT10 = Decimal.Zero
      End If
      If dr.Item("Al_T11") IsNot DBNull.Value Then
        Me.AlT11 = CType(dr.Item("Al_T11"), Decimal)
      Else
        Me.AlT11 = Decimal.Zero
      End If
      If dr.Item("Al_T12") IsNot DBNull.Value Then
        Me.AlT12 = CType(dr.Item("Al_T12"), Decimal)
      Else
        Me.AlT12 = Decimal.Zero
      End If
      If dr.Item("Al_T13") IsNot DBNull.Value Then
        Me.AlT13 = CType(dr.Item("Al_T13"), Decimal)
      Else
        Me.AlT13 = Decimal.Zero
      End If
      If dr.Item("Al_T14") IsNot DBNull.Value Then
        Me.AlT14 = CType(dr.Item("Al_T14"), Decimal)
      Else
        Me.AlT14 = Decimal.Zero
      End If
      If dr.Item("Al_T15") IsNot DBNull.Value Then
        Me.AlT15 = CType(dr.Item("Al_T15"), Decimal)
      Else
        Me.AlT15 = Decimal.Zero
      End If
      If dr.Item("Al_T16") IsNot DBNull.Value Then
        Me.AlT16 = CType(dr.Item("Al_T16"), Decimal)
      Else
        Me.AlT16 = Decimal.Zero
      End If
      If dr.Item("Al_T17") IsNot DBNull.Value Then
        Me.AlT17 = CType(dr.Item("Al_T17"), Decimal)
      Else
        Me.AlT17 = Decimal.Zero
      End If
      If dr.Item("Al_T18") IsNot DBNull.Value Then
        Me.AlT18 = CType(dr.Item("Al_T18"), Decimal)
      Else
        Me.AlT18 = Decimal.Zero
      End If
      If dr.Item("Al_T19") IsNot DBNull.Value Then
        Me.AlT19 = CType(dr.Item("Al_T19"), Decimal)
      Else
        Me.AlT19 = Decimal.Zero
      End If
      If dr.Item("Al_T20") IsNot DBNull.Value Then
        Me.AlT20 = CType(dr.Item("Al_T20"), Decimal)
      Else
        Me.AlT20 = Decimal.Zero
      End If
      If dr.Item("Cd_ModeloECF") IsNot DBNull.Value Then
        Me.CdModeloECF = CType(dr.Item("Cd_ModeloECF"), Integer)
      Else
        Me.CdModeloECF = 0
      End If
      ' The key is overwritten from the row too; a null here would zero it, and later calls to
      ' _consultar and _validar would then reject the object.
      If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
        Me.CdPessoaUsuaria = CType(dr.Item("Cd_PessoaUsuaria"), Integer)
      Else
        Me.CdPessoaUsuaria = 0
      End If
      If dr.Item("Ds_DataSWBasicoCriptografado") IsNot DBNull.Value Then
        Me.DsDataSWBasicoCriptografado = CType(dr.Item("Ds_DataSWBasicoCriptografado"), String)
      Else
        Me.DsDataSWBasicoCriptografado = String.Empty
      End If
      If dr.Item("Ds_DataUsuarioCriptografado") IsNot DBNull.Value Then
        Me.DsDataUsuarioCriptografado = CType(dr.Item("Ds_DataUsuarioCriptografado"), String)
      Else
        Me.DsDataUsuarioCriptografado = String.Empty
      End If
      If dr.Item("Ds_FormaRecebimentoNotaCooperado") IsNot DBNull.Value Then
        Me.DsFormaRecebimentoNotaCooperado = CType(dr.Item("Ds_FormaRecebimentoNotaCooperado"), String)
      Else
        Me.DsFormaRecebimentoNotaCooperado = String.Empty
      End If
      If dr.Item("Ds_FormaRecebimentoVendaACredito") IsNot DBNull.Value Then
        Me.DsFormaRecebimentoVendaACredito = CType(dr.Item("Ds_FormaRecebimentoVendaACredito"), String)
      Else
        Me.DsFormaRecebimentoVendaACredito = String.Empty
      End If
      If dr.Item("Ds_GTotalCriptografado") IsNot DBNull.Value Then
        Me.DsGTotalCriptografado = CType(dr.Item("Ds_GTotalCriptografado"), String)
      Else
        Me.DsGTotalCriptografado = String.Empty
      End If
      If dr.Item("Ds_MarcaECF") IsNot DBNull.Value Then
        Me.DsMarcaECF = CType(dr.Item("Ds_MarcaECF"), String)
      Else
        Me.DsMarcaECF = String.Empty
      End If
      If dr.Item("Ds_MFAdicionalCriptografado") IsNot DBNull.Value Then
        Me.DsMFAdicionalCriptografado = CType(dr.Item("Ds_MFAdicionalCriptografado"), String)
      Else
        Me.DsMFAdicionalCriptografado = String.Empty
      End If
      If dr.Item("Ds_ModeloECF") IsNot DBNull.Value Then
        Me.DsModeloECF = CType(dr.Item("Ds_ModeloECF"), String)
      Else
        Me.DsModeloECF = String.Empty
      End If
      If dr.Item("Ds_TipoECF") IsNot DBNull.Value Then
        Me.DsTipoECF = CType(dr.Item("Ds_TipoECF"), String)
      Else
        Me.DsTipoECF = String.Empty
      End If
      If dr.Item("Ds_VersaoSoftwareBasicoCriptografado") IsNot DBNull.Value Then
        Me.DsVersaoSoftwareBasicoCriptografado = CType(dr.Item("Ds_VersaoSoftwareBasicoCriptografado"), String)
      Else
        Me.DsVersaoSoftwareBasicoCriptografado = String.Empty
      End If
      ' A null date is stored as DateTime.MinValue, the same value Limpar uses.
      If dr.Item("Dt_UltimoDiaAberto") IsNot DBNull.Value Then
        Me.DtUltimoDiaAberto = CType(dr.Item("Dt_UltimoDiaAberto"), DateTime)
      Else
        Me.DtUltimoDiaAberto = Nothing
      End If
      If dr.Item("Ic_EmitirComprovanteVinculadoVendasACredito") IsNot DBNull.Value Then
        Me.IcEmitirComprovanteVinculadoVendasACredito = CType(dr.Item("Ic_EmitirComprovanteVinculadoVendasACredito"), Boolean)
      Else
        Me.IcEmitirComprovanteVinculadoVendasACredito = False
      End If
      If dr.Item("Ic_EmitirTerceiraViaComprovanteVinculadoVendasACredito") IsNot DBNull.Value Then
        Me.IcEmitirTerceiraViaComprovanteVinculadoVendasACredito = CType(dr.Item("Ic_EmitirTerceiraViaComprovanteVinculadoVendasACredito"), Boolean)
      Else
        Me.IcEmitirTerceiraViaComprovanteVinculadoVendasACredito = False
      End If
      If dr.Item("Ic_ImprimirNomeClienteFinalCFACredito") IsNot DBNull.Value Then
        Me.IcImprimirNomeClienteFinalCFACredito = CType(dr.Item("Ic_ImprimirNomeClienteFinalCFACredito"), Boolean)
      Else
        Me.IcImprimirNomeClienteFinalCFACredito = False
      End If
      If dr.Item("Ic_ImprimirNomeCnpjEnderecoFinalCupom") IsNot DBNull.Value Then
        Me.IcImprimirNomeCnpjEnderecoFinalCupom = CType(dr.Item("Ic_ImprimirNomeCnpjEnderecoFinalCupom"), Boolean)
      Else
        Me.IcImprimirNomeCnpjEnderecoFinalCupom = False
      End If
      If dr.Item("Ic_MonitorarReducaoZPendente") IsNot DBNull.Value Then
        Me.IcMonitorarReducaoZPendente = CType(dr.Item("Ic_MonitorarReducaoZPendente"), Boolean)
      Else
        Me.IcMonitorarReducaoZPendente = False
      End If
      If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
        Me.IcSincronizado = CType(dr.Item("Ic_Sincronizado"), Boolean)
      Else
        Me.IcSincronizado = False
      End If
      If dr.Item("No_ChecksumPAF") IsNot DBNull.Value Then
        Me.NoChecksumPAF = CType(dr.Item("No_ChecksumPAF"), Integer)
      Else
        Me.NoChecksumPAF = 0
      End If
      If dr.Item("No_Impressora") IsNot DBNull.Value Then
        ' CType to Brivilio a boxed column value converts numerically. A stored number above 255
        ' or below 0 makes the load throw OverflowException.
        Me.NoImpressora = CType(dr.Item("No_Impressora"), Byte)
      Else
        Me.NoImpressora = 0
      End If
      If dr.Item("No_Serie") IsNot DBNull.Value Then
        Me.NoSerie = CType(dr.Item("No_Serie"), String)
      Else
        Me.NoSerie = String.Empty
      End If
      If dr.Item("No_TipoCalculoTotalItem") IsNot DBNull.Value Then
        Me.NoTipoCalculoTotalItem = CType(dr.Item("No_TipoCalculoTotalItem"), Integer)
      Else
        Me.NoTipoCalculoTotalItem = 0
      End If
      If dr.Item("No_TipoMonitoramentoPoucoPapel") IsNot DBNull.Value Then
        Me.NoTipoMonitoramentoPoucoPapel = CType(dr.Item("No_TipoMonitoramentoPoucoPapel"), Integer)
      Else
        Me.NoTipoMonitoramentoPoucoPapel = 0
      End If
      ' Each Tp_ column lands in a Byte property, so a stored value outside 0 to 255 makes the
      ' conversion throw and stops the load part-way.
      If dr.Item("Tp_T01") IsNot DBNull.Value Then
        Me.TpT01 = CType(dr.Item("Tp_T01"), Byte)
      Else
        Me.TpT01 = 0
      End If
      If dr.Item("Tp_T02") IsNot DBNull.Value Then
        Me.TpT02 = CType(dr.Item("Tp_T02"), Byte)
      Else
        Me.TpT02 = 0
      End If
      If dr.Item("Tp_T03") IsNot DBNull.Value Then
        Me.TpT03 = CType(dr.Item("Tp_T03"), Byte)
      Else
        Me.TpT03 = 0
      End If
      If dr.Item("Tp_T04") IsNot DBNull.Value Then
        Me.TpT04 = CType(dr.Item("Tp_T04"), Byte)
      Else
        Me.TpT04 = 0
      End If
      If dr.Item("Tp_T05") IsNot DBNull.Value Then
        Me.TpT05 = CType(dr.Item("Tp_T05"), Byte)
      Else
        Me.TpT05 = 0
      End If
      If dr.Item("Tp_T06") IsNot DBNull.Value Then
        Me.TpT06 = CType(dr.Item("Tp_T06"), Byte)
      Else
        Me.TpT06 = 0
      End If
      If dr.Item("Tp_T07") IsNot DBNull.Value Then
        Me.TpT07 = CType(dr.Item("Tp_T07"), Byte)
      Else
        Me.TpT07 = 0
      End If
      If dr.Item("Tp_T08") IsNot DBNull.Value Then
        Me.TpT08 = CType(dr.Item("Tp_T08"), Byte)
      Else
        Me.TpT08 = 0
      End If
      If dr.Item("Tp_T09") IsNot DBNull.Value Then
        Me.TpT09 = CType(dr.Item("Tp_T09"), Byte)
      Else
        Me.TpT09 = 0
      End If
      If dr.Item("Tp_T10") IsNot DBNull.Value Then
        Me.TpT10 = CType(dr.Item("Tp_T10"), Byte)
      Else
        Me.TpT10 = 0
      End If
      If dr.Item("Tp_T11") IsNot DBNull.Value Then
        Me.TpT11 = CType(dr.Item("Tp_T11"), Byte)
      Else
        Me.TpT11 = 0
      End If
      If dr.Item("Tp_T12") IsNot DBNull.Value Then
        Me.TpT12 = CType(dr.Item("Tp_T12"), Byte)
      Else
        Me.TpT12 = 0
      End If
      If dr.Item("Tp_T13") IsNot DBNull.Value Then
        Me.TpT13 = CType(dr.Item("Tp_T13"), Byte)
      Else
        Me.TpT13 = 0
      End If
      If dr.Item("Tp_T14") IsNot DBNull.Value Then
        Me.TpT14 = CType(dr.Item("Tp_T14"), Byte)
      Else
        Me.TpT14 = 0
      End If
      If dr.Item("Tp_T15") IsNot DBNull.Value Then
        Me.TpT15 = CType(dr.Item("Tp_T15"), Byte)
      Else
        Me.TpT15 = 0
      End If
      If dr.Item("Tp_T16") IsNot DBNull.Value Then
        Me.TpT16 = CType(dr.Item("Tp_T16"), Byte)
      Else
        Me.TpT16 = 0
      End If
      If dr.Item("Tp_T17") IsNot DBNull.Value Then
        Me.TpT17 = CType(dr.Item("Tp_T17"), Byte)
      Else
        Me.TpT17 = 0
      End If
      If dr.Item("Tp_T18") IsNot DBNull.Value Then
        Me.TpT18 = CType(dr.Item("Tp_T18"), Byte)
      Else
        Me.TpT18 = 0
      End If
      If dr.Item("Tp_T19") IsNot DBNull.Value Then
        Me.TpT19 = CType(dr.Item("Tp_T19"), Byte)
      Else
        Me.TpT19 = 0
      End If
      If dr.Item("Tp_T20") IsNot DBNull.Value Then
        Me.TpT20 = CType(dr.Item("Tp_T20"), Byte)
      Else
        Me.TpT20 = 0
      End If
      ' This loaded value becomes the baseline that _validar later compares with storage; it goes
      ' through a setter that does not touch the change flag.
      If dr.Item("No_CheckSum") IsNot DBNull.Value Then
        Me.NoCheckSum = CType(dr.Item("No_CheckSum"), Integer)
      Else
        Me.NoCheckSum = 0
      End If
    End If
    ' Needed because the setters above raised the flag wherever a loaded value differed from the
    ' previous one; when an exception occurs earlier, control skips this line and the flag stays
    ' raised.
    _icFoiAtualizado = False
  Catch ex As Exception
    ' Passes the error on to the caller; the Finally block still runs first and closes the reader.
    Throw ex
  Finally
    ' Closes the reader whether a row was found, none was, or a conversion failed; the Nothing
    ' check covers a failure inside the DAL call before dr was assigned.
    If dr IsNot Nothing Then dr.Close()
  End Try


End Sub

	''' <summary>
	''' Chooses between insert and update; any exception from validation or the DAL reaches the
	''' caller unchanged.
	''' </summary>
	Friend Sub _salvar()
  Try
    ' Incluir always inserts without checking existence, so a key that is already stored fails
    ' wherever the DAL or the database rejects duplicates.
    If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
      Me._incluir()
    ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.AlterarAtualizar Then
      Me._alterar()
    Else
      ' For any other mode, the DAL's existence check on the key decides; because _validar
      ' compares checksums only in AlterarAtualizar mode, this path updates without the staleness
      ' check.
      Dim ECFDAL As IECFDAL = FabricaDeDados.FabricarECFDAL()
      If ECFDAL._existe(BDados, Me.CdPessoaUsuaria, Me.NoImpressora ) Then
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
''' Validates first, so a missing key throws ErroValidacaoException before the DAL insert runs; the
''' whole object is then handed to the DAL.
''' </summary>
Friend Function _incluir() As Integer
  Try
		  Dim ECFDAL As IECFDAL = FabricaDeDados.FabricarECFDAL()
      ' Validation in Incluir mode checks only the two required key parts, because the checksum
      ' comparison belongs to AlterarAtualizar.
      Me._validar()
		  ECFDAL._incluir(Me.BDados,Me)
  Catch ex As Exception
    Throw ex
  End Try
End Function

''' <summary>
''' Validates, then writes only when the stored row differs from this object, so saving an unchanged
''' object costs reads but no write.
''' </summary>
Friend Function _alterar()
  Try
    _validar()
    Dim ECFDAL As IECFDAL = FabricaDeDados.FabricarECFDAL()
    ' This issues its own read of the row, so an update performs a checksum read, this comparison
    ' read, and then the write.
    If Me._registroFoiAlterado Then
      ECFDAL._alterar(BDados,Me)
    End If
  Catch ex As Exception
    Throw ex
  End Try
End Function

	''' <summary>
	''' Deletes by key without calling _validar, so no checksum or required-key check happens first;
	''' zero keys are passed straight to the DAL.
	''' </summary>
	Friend Sub _excluir()
      Try
        Dim ECFDAL As IECFDAL = FabricaDeDados.FabricarECFDAL()
        ECFDAL._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.NoImpressora )
      Catch ex As Exception
        Throw ex
      End Try
    End Sub


  ''' <summary>
  ''' Tells whether storage differs from this object by loading the stored row into a copy and
  ''' comparing field by field.
  ''' </summary>
  Friend Function _registroFoiAlterado() As Boolean
    ' A copy is loaded instead of Me so that the reload does not overwrite this object's edited
    ' values or its change flag.
    Dim ECFBOAux As ECFBO = Me._clonarObjeto
    ' The clone carries this object's key; _consultar throws on a zero key part, which can happen
    ' here only when IcSincronizando let _validar skip its required-key checks.
    ECFBOAux._consultar()
    ' When no row exists, _consultar leaves the clone with Me's values, they compare equal, and
    ' this returns False, so _alterar writes nothing.
    Return Not Me._objetoEIgual(ECFBOAux)
  End Function

	''' <summary>
	''' Copies every data property through the setters, but not NoCheckSum, NoEdicaoObjeto or
	''' IcSincronizando, so a clone starts with checksum 0 and default edit state.
	''' </summary>
	Friend Function _clonarObjeto() As ECFBO
		' The clone shares this object's BDados reference, so its reload in _registroFoiAlterado
		' uses the same connection.
		Dim ECFBONovo As New ECFBO(BDados)
		With ECFBONovo
		  ' Assigning through the setters raises the clone's own change flag; its _consultar later
		  ' clears it.
		  .AlT01 = Me.AlT01
		  .AlT02 = Me.AlT02
		  .AlT03 = Me.AlT03
		  .AlT04 = Me.AlT04
		  .AlT05 = Me.AlT05
		  .AlT06 = Me.AlT06
		  .AlT07 = Me.AlT07
		  .AlT08 = Me.AlT08
		  .AlT09 = Me.AlT09
		  .AlT10 = Me.AlT10
		  .AlT11 = Me.AlT11
		  .AlT12 = Me.AlT12
		  .AlT13 = Me.AlT13
		  .AlT14 = Me.AlT14
		  .AlT15 = Me.AlT15
		  .AlT16 = Me.AlT16
		  .AlT17 = Me.AlT17
		  .AlT18 = Me.AlT18
		  .AlT19 = Me.AlT19
		  .AlT20 = Me.AlT20
	.CdModeloECF = Me.CdModeloECF
	.CdPessoaUsuaria = Me.CdPessoaUsuaria
	.DsDataSWBasicoCriptografado = Me.DsDataSWBasicoCriptografado
	.DsDataUsuarioCriptografado = Me.DsDataUsuarioCriptografado
	.DsFormaRecebimentoNotaCooperado = Me.DsFormaRecebimentoNotaCooperado
	.DsFormaRecebimentoVendaACredito = Me.DsFormaRecebimentoVendaACredito
	.DsGTotalCriptografado = Me.DsGTotalCriptografado
	.DsMarcaECF = Me.DsMarcaECF
	.DsMFAdicionalCriptografado = Me.DsMFAdicionalCriptografado
	.DsModeloECF = Me.DsModeloECF
	.DsTipoECF = Me.DsTipoECF
	.DsVersaoSoftwareBasicoCriptografado = Me.DsVersaoSoftwareBasicoCriptografado
	.DtUltimoDiaAberto = Me.DtUltimoDiaAberto
	.IcEmitirComprovanteVinculadoVendasACredito = Me.IcEmitirComprovanteVinculadoVendasACredito
	.IcEmitirTerceiraViaComprovanteVinculadoVendasACredito = Me.IcEmitirTerceiraViaComprovanteVinculadoVendasACredito
	.IcImprimirNomeClienteFinalCFACredito = Me.IcImprimirNomeClienteFinalCFACredito
	.IcImprimirNomeCnpjEnderecoFinalCupom = Me.IcImprimirNomeCnpjEnderecoFinalCupom
	.IcMonitorarReducaoZPendente = Me.IcMonitorarReducaoZPendente
	.IcSincronizado = Me.IcSincronizado
	.NoChecksumPAF = Me.NoChecksumPAF
	.NoImpressora = Me.NoImpressora
	.NoSerie = Me.NoSerie
	.NoTipoCalculoTotalItem = Me.NoTipoCalculoTotalItem
	.NoTipoMonitoramentoPoucoPapel = Me.NoTipoMonitoramentoPoucoPapel
	.TpT01 = Me.TpT01
	.TpT02 = Me.TpT02
	.TpT03 = Me.TpT03
	.TpT04 = Me.TpT04
	.TpT05 = Me.TpT05
	.TpT06 = Me.TpT06
	.TpT07 = Me.TpT07
	.TpT08 = Me.TpT08
	.TpT09 = Me.TpT09
	.TpT10 = Me.TpT10
	.TpT11 = Me.TpT11
	.TpT12 = Me.TpT12
	.TpT13 = Me.TpT13
	.TpT14 = Me.TpT14
	.TpT15 = Me.TpT15
	.TpT16 = Me.TpT16
	.TpT17 = Me.TpT17
	.TpT18 = Me.TpT18
	.TpT19 = Me.TpT19
	.TpT20 = Me.TpT20
		  End With
		  Return ECFBONovo
		End Function

	''' <summary>
	''' Returns False at the first differing field, else True; it covers the same fields
	''' _clonarObjeto copies, so a difference only in NoCheckSum or edit mode still counts as equal.
	''' </summary>
	Friend Function _objetoEIgual(ECFBO As ECFBO) As Boolean
		With ECFBO
				If .AlT01 <> Me.AlT01 Then Return False
				If .AlT02 <> Me.AlT02 Then Return False
				If .AlT03 <> Me.AlT03 Then Return False
				If .AlT04 <> Me.AlT04 Then Return False
				If .AlT05 <> Me.AlT05 Then Return False
				If .AlT06 <> Me.AlT06 Then Return False
				If .AlT07 <> Me.AlT07 Then Return False
				If .AlT08 <> Me.AlT08 Then Return False
				If .AlT09 <> Me.AlT09 Then Return False
				If .AlT10 <> Me.AlT10 Then Return False
				If .AlT11 <> Me.AlT11 Then Return False
				If .AlT12 <> Me.AlT12 Then Return False
				If .AlT13 <> Me.AlT13 Then Return False
				If .AlT14 <> Me.AlT14 Then Return False
				If .AlT15 <> Me.AlT15 Then Return False
				If .AlT16 <> Me.AlT16 Then Return False
				If .AlT17 <> Me.AlT17 Then Return False
				If .AlT18 <> Me.AlT18 Then Return False
				If .AlT19 <> Me.AlT19 Then Return False
				If .AlT20 <> Me.AlT20 Then Return False
			If .CdModeloECF <> Me.CdModeloECF Then Return False
			If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
			' String fields compare with VB semantics, so one side holding Nothing and the other
			' String.Empty counts as equal.
			If .DsDataSWBasicoCriptografado <> Me.DsDataSWBasicoCriptografado Then Return False
			If .DsDataUsuarioCriptografado <> Me.DsDataUsuarioCriptografado Then Return False
			If .DsFormaRecebimentoNotaCooperado <> Me.DsFormaRecebimentoNotaCooperado Then Return False
			If .DsFormaRecebimentoVendaACredito <> Me.DsFormaRecebimentoVendaACredito Then Return False
			If .DsGTotalCriptografado <> Me.DsGTotalCriptografado Then Return False
			If .DsMarcaECF <> Me.DsMarcaECF Then Return False
			If .DsMFAdicionalCriptografado <> Me.DsMFAdicionalCriptografado Then Return False
			If .DsModeloECF <> Me.DsModeloECF Then Return False
			If .DsTipoECF <> Me.DsTipoECF Then Return False
			If .DsVersaoSoftwareBasicoCriptografado <> Me.DsVersaoSoftwareBasicoCriptografado Then Return False
			' DateTime equality is exact, so a stored date whose time part differs from the
			' in-memory value counts as a change.
			If .DtUltimoDiaAberto <> Me.DtUltimoDiaAberto Then Return False
			If .IcEmitirComprovanteVinculadoVendasACredito <> Me.IcEmitirComprovanteVinculadoVendasACredito Then Return False
			If .IcEmitirTerceiraViaComprovanteVinculadoVendasACredito <> Me.IcEmitirTerceiraViaComprovanteVinculadoVendasACredito Then Return False
			If .IcImprimirNomeClienteFinalCFACredito <> Me.IcImprimirNomeClienteFinalCFACredito Then Return False
			If .IcImprimirNomeCnpjEnderecoFinalCupom <> Me.IcImprimirNomeCnpjEnderecoFinalCupom Then Return False
			If .IcMonitorarReducaoZPendente <> Me.IcMonitorarReducaoZPendente Then Return False
			If .IcSincronizado <> Me.IcSincronizado Then Return False
			If .NoChecksumPAF <> Me.NoChecksumPAF Then Return False
			If .NoImpressora <> Me.NoImpressora Then Return False
			If .NoSerie <> Me.NoSerie Then Return False
			If .NoTipoCalculoTotalItem <> Me.NoTipoCalculoTotalItem Then Return False
			If .NoTipoMonitoramentoPoucoPapel <> Me.NoTipoMonitoramentoPoucoPapel Then Return False
			If .TpT01 <> Me.TpT01 Then Return False
			If .TpT02 <> Me.TpT02 Then Return False
			If .TpT03 <> Me.TpT03 Then Return False
			If .TpT04 <> Me.TpT04 Then Return False
			If .TpT05 <> Me.TpT05 Then Return False
			If .TpT06 <> Me.TpT06 Then Return False
			If .TpT07 <> Me.TpT07 Then Return False
			If .TpT08 <> Me.TpT08 Then Return False
			If .TpT09 <> Me.TpT09 Then Return False
			If .TpT10 <> Me.TpT10 Then Return False
			If .TpT11 <> Me.TpT11 Then Return False
			If .TpT12 <> Me.TpT12 Then Return False
			If .TpT13 <> Me.TpT13 Then Return False
			If .TpT14 <> Me.TpT14 Then Return False
			If .TpT15 <> Me.TpT15 Then Return False
			If .TpT16 <> Me.TpT16 Then Return False
			If .TpT17 <> Me.TpT17 Then Return False
			If .TpT18 <> Me.TpT18 Then Return False
			If .TpT19 <> Me.TpT19 Then Return False
			If .TpT20 <> Me.TpT20 Then Return False
		End With
		' Reached only after every listed field matched.
		Return True
	End Function

  ''' <summary>
  ''' Delegates to the DAL's identifier lookup with this object's BDados and returns its result
  ''' unchanged.
  ''' </summary>
  Private Function _consultarIdentificadorECF(ByRef dal as IECFDAL) As Integer
    With dal
      Return ._consultarIdentificador(BDados)
    End With
  End Function
	''' <summary>
	''' Collects every failed rule into one list and then throws a single ErroValidacaoException
	''' holding all of them, so callers see all problems at once.
	''' </summary>
	Private Sub _validar()
  			' The DAL is created before the IcSincronizando check, so it is built even when
  			' validation is skipped.
  			Dim ECFDAL As IECFDAL = FabricaDeDados.FabricarECFDAL
		Dim ListaException As New List(Of ExceptionValidacaoVO)
		Dim Err As Boolean = False
		' Skips everything below, including the required-key checks, while synchronization is
		' under way.
		If Me.IcSincronizando Then Exit Sub
	  ' The staleness check applies only to AlterarAtualizar; Incluir and the existence-based path
	  ' in _salvar never reach it.
	  If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.AlterarAtualizar Then
	    ' Reads the checksum now stored for the key; for example, a record loaded with 10 whose
	    ' stored value has since become 11 is rejected as outdated.
	    Dim NoCheckSum As Integer = ECFDAL._obterNoCheckSum(BDados,Me.CdPessoaUsuaria ,Me.NoImpressora )
	    ' Any difference fails, including a NoCheckSum left at 0 because the object was never
	    ' loaded, or because Limpar cleared it.
	    If NoCheckSum <> Me.NoCheckSum Then 
	      ' The outdated-record error is attached to the NoImpressora field name so the interface
	      ' can place it next to that key.
	      ListaException.Add(New ExceptionValidacaoVO("NoImpressora","Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
	      Err = True
	    End If
	  End If
		' Zero is the "not informed" value for the person key, matching the check in _consultar.
		If Me.CdPessoaUsuaria = 0 Then
			ListaException.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
			Err = True
		End If
		' The Byte key has the same zero-means-missing rule; both key errors can be reported
		' together.
		If Me.NoImpressora = 0 Then
			ListaException.Add(New ExceptionValidacaoVO("NoImpressora", "Obrigatório"))
			Err = True
		End If
		' Thrown once after all checks; for example, with both keys zero the list holds two
		' "Obrigatório" entries and the message ends in "0".
		If Err Then
			' The message includes NoImpressora, the list carries the per-field errors, and the
			' Nothing argument is passed in the second position.
			Throw New ErroValidacaoException(String.Format("Erro na validação da ECF {0}",Me.NoImpressora.ToString),Nothing,ListaException)
	  End If

	End Sub

End Class
