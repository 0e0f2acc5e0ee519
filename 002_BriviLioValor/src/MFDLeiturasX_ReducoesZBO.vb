' Holds one record of counters, dates and ICMS/ISSQN totals in memory and moves it to and from the
' database through the IMFDLeiturasX_ReducoesZDAL that FabricaDeDados creates, always keyed by
' contCOO. _consultar fills the properties from one reader row, _salvar picks _incluir or _alterar
' from NoEdicaoObjeto or from an existence check, and _excluir deletes by key. Tracked setters
' raise a dirty flag that only _consultar clears. _alterar writes only when a freshly read copy
' differs field by field, and _validar stops an ALTERAR whose NoCheckSum no longer matches the
' stored one. The BancoDeDados held here is passed to every DAL call.
Imports System.Data.Common

Public Class MFDLeiturasX_ReducoesZBO

	Private _conexao As DbConnection


	Private _contCCFCBP As Integer
	Private _contCDC As Integer
	Private _contCFCBPC As Integer
	Private _contCFD As Integer
	''' <summary>
	''' Record key: _consultar, _excluir, the existence check in _salvar and the checksum lookup in
	''' _validar all use only this value to find the row, so it must be set before any of them runs.
	''' </summary>
	Private _contCOO As Integer
	Private _contCRO As Integer
	Private _contCRZ As Integer
	Private _contGNF As Integer
	Private _contGRG As Integer
	Private _contNFC As Integer
	Private _dataReferencia As Date
	Private _horaInicio As Date
	Private _icSincronizado As Boolean
	Private _indNCN As Integer
	Private _mfdNumSerie As String
	Private _mfdRestante As Integer
	Private _tempoEmitindoFiscal As Date
	Private _tempoOperacional As Date
	Private _tipoImpressora As Byte
	Private _totalAcresICMS As Decimal
	Private _totalAcresISSQN As Decimal
	Private _totalAcresNF As Decimal
	Private _totalCancICMS As Decimal
	Private _totalCancISSQN As Decimal
	Private _totalCancNF As Decimal
	Private _totalDescICMS As Decimal
	Private _totalDescISSQN As Decimal
	Private _totalDescNF As Decimal
	Private _totalGT As Decimal
	Private _totalImpostoICMS As Decimal
	Private _totalImpostoISSQN As Decimal
	Private _totalIsencaoICMS As Decimal
	Private _totalIsencaoISSQN As Decimal
	Private _totalISSQN As Decimal
	Private _totalNaoIncidenciaICMS As Decimal
	Private _totalNaoIncidenciaISSQN As Decimal
	Private _totalParciaisICMS As Decimal
	Private _totalParciaisISSQN As Decimal
	Private _totalSubstTributariaICMS As Decimal
	Private _totalSubstTributariaISSQN As Decimal
	Private _totalTroco As Decimal
	Private _totalVB As Decimal
	Private _totalVendaLiquida As Decimal

	''' <summary>
	''' Checksum read with the row and compared in _validar against the one stored now; it is not
	''' part of the field-by-field comparison, and _clonarObjeto does not copy it.
	''' </summary>
	Private _noCheckSum As Integer
	''' <summary>
	''' Chooses the save path in _salvar and turns on the checksum check in _validar; it is set only
	''' from outside, never by _consultar or Limpar.
	''' </summary>
	Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
	''' <summary>
	''' While True, _validar returns at once, so saves skip the checksum check.
	''' </summary>
	Private _icSincronizando As Boolean

	''' <summary>
	''' Database handle passed unchanged to every DAL call; clones made by _clonarObjeto share the
	''' same instance.
	''' </summary>
	Private _BDados As BancoDeDados
	''' <summary>
	''' Dirty flag. Assigning Nothing to a Boolean gives False, so a new object starts clean; it
	''' turns True on the first tracked setter that changes a value.
	''' </summary>
	Private _icFoiAtualizado As Boolean = Nothing


	''' <summary>
	''' ByRef only lets the callee reassign the caller's variable, and this body never does, so it
	''' acts like ByVal: the object just keeps the reference.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

	''' <summary>
	''' Each tracked setter writes and flags only when the value differs, so assigning the same
	''' value again leaves FoiAtualizado unchanged. For example, contCCFCBP 3 set to 3 does nothing,
	''' while 3 set to 4 stores 4 and sets the flag.
	''' </summary>
	Public Property contCCFCBP As Integer
		Get
			Return _contCCFCBP
		End Get
		Set(value As Integer)
			If Not _contCCFCBP = value Then

				_contCCFCBP = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property contCDC As Integer
		Get
			Return _contCDC
		End Get
		Set(value As Integer)
			If Not _contCDC = value Then

				_contCDC = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property contCFCBPC As Integer
		Get
			Return _contCFCBPC
		End Get
		Set(value As Integer)
			If Not _contCFCBPC = value Then

				_contCFCBPC = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property contCFD As Integer
		Get
			Return _contCFD
		End Get
		Set(value As Integer)
			If Not _contCFD = value Then

				_contCFD = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property contCOO As Integer
		Get
			Return _contCOO
		End Get
		Set(value As Integer)
			If Not _contCOO = value Then

				_contCOO = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property contCRO As Integer
		Get
			Return _contCRO
		End Get
		Set(value As Integer)
			If Not _contCRO = value Then

				_contCRO = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property contCRZ As Integer
		Get
			Return _contCRZ
		End Get
		Set(value As Integer)
			If Not _contCRZ = value Then

				_contCRZ = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property contGNF As Integer
		Get
			Return _contGNF
		End Get
		Set(value As Integer)
			If Not _contGNF = value Then

				_contGNF = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property contGRG As Integer
		Get
			Return _contGRG
		End Get
		Set(value As Integer)
			If Not _contGRG = value Then

				_contGRG = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property contNFC As Integer
		Get
			Return _contNFC
		End Get
		Set(value As Integer)
			If Not _contNFC = value Then

				_contNFC = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	''' <summary>
	''' Date properties compare with &lt;&gt;, which is the same test as Not =, so they follow the
	''' same only-on-change rule.
	''' </summary>
	Public Property DataReferencia As Date
		Get
			Return _dataReferencia
		End Get
		Set(value As Date)
			If _dataReferencia <> value Then

				_dataReferencia = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property HoraInicio As Date
		Get
			Return _horaInicio
		End Get
		Set(value As Date)
			If _horaInicio <> value Then

				_horaInicio = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property IcSincronizado As Boolean
		Get
			Return _icSincronizado
		End Get
		Set(value As Boolean)
			If Not _icSincronizado = value Then

				_icSincronizado = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property indNCN As Integer
		Get
			Return _indNCN
		End Get
		Set(value As Integer)
			If Not _indNCN = value Then

				_indNCN = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property mfdNumSerie As String
		Get
			Return _mfdNumSerie
		End Get
		Set(value As String)
			' VB string = treats Nothing and "" as equal, so setting String.Empty over a Nothing
			' value (or the reverse) stores nothing and raises no flag.
			If Not _mfdNumSerie = value Then

				_mfdNumSerie = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property mfdRestante As Integer
		Get
			Return _mfdRestante
		End Get
		Set(value As Integer)
			If Not _mfdRestante = value Then

				_mfdRestante = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property tempoEmitindoFiscal As Date
		Get
			Return _tempoEmitindoFiscal
		End Get
		Set(value As Date)
			If _tempoEmitindoFiscal <> value Then

				_tempoEmitindoFiscal = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property tempoOperacional As Date
		Get
			Return _tempoOperacional
		End Get
		Set(value As Date)
			If _tempoOperacional <> value Then

				_tempoOperacional = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property TipoImpressora As Byte
		Get
			Return _tipoImpressora
		End Get
		Set(value As Byte)
			If Not _tipoImpressora = value Then

				_tipoImpressora = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property totalAcresICMS As Decimal
		Get
			Return _totalAcresICMS
		End Get
		Set(value As Decimal)
			If _totalAcresICMS <> value Then

				_totalAcresICMS = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property totalAcresISSQN As Decimal
		Get
			Return _totalAcresISSQN
		End Get
		Set(value As Decimal)
			If _totalAcresISSQN <> value Then

				_totalAcresISSQN = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property totalAcresNF As Decimal
		Get
			Return _totalAcresNF
		End Get
		Set(value As Decimal)
			If _totalAcresNF <> value Then

				_totalAcresNF = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property totalCancICMS As Decimal
		Get
			Return _totalCancICMS
		End Get
		Set(value As Decimal)
			If _totalCancICMS <> value Then

				_totalCancICMS = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property totalCancISSQN As Decimal
		Get
			Return _totalCancISSQN
		End Get
		Set(value As Decimal)
			If _totalCancISSQN <> value Then

				_totalCancISSQN = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property totalCancNF As Decimal
		Get
			Return _totalCancNF
		End Get
		Set(value As Decimal)
			If _totalCancNF <> value Then

				_totalCancNF = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property totalDescICMS As Decimal
		Get
			Return _totalDescICMS
		End Get
		Set(value As Decimal)
			If _totalDescICMS <> value Then

				_totalDescICMS = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property totalDescISSQN As Decimal
		Get
			Return _totalDescISSQN
		End Get
		Set(value As Decimal)
			If _totalDescISSQN <> value Then

				_totalDescISSQN = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property totalDescNF As Decimal
		Get
			Return _totalDescNF
		End Get
		Set(value As Decimal)
			If _totalDescNF <> value Then

				_totalDescNF = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property totalGT As Decimal
		Get
			Return _totalGT
		End Get
		Set(value As Decimal)
			If _totalGT <> value Then

				_totalGT = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property totalImpostoICMS As Decimal
		Get
			Return _totalImpostoICMS
		End Get
		Set(value As Decimal)
			If _totalImpostoICMS <> value Then

				_totalImpostoICMS = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property totalImpostoISSQN As Decimal
		Get
			Return _totalImpostoISSQN
		End Get
		Set(value As Decimal)
			If _totalImpostoISSQN <> value Then

				_totalImpostoISSQN = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property totalIsencaoICMS As Decimal
		Get
			Return _totalIsencaoICMS
		End Get
		Set(value As Decimal)
			If _totalIsencaoICMS <> value Then

				_totalIsencaoICMS = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property totalIsencaoISSQN As Decimal
		Get
			Return _totalIsencaoISSQN
		End Get
		Set(value As Decimal)
			If _totalIsencaoISSQN <> value Then

				_totalIsencaoISSQN = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property totalISSQN As Decimal
		Get
			Return _totalISSQN
		End Get
		Set(value As Decimal)
			If _totalISSQN <> value Then

				_totalISSQN = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property totalNaoIncidenciaICMS As Decimal
		Get
			Return _totalNaoIncidenciaICMS
		End Get
		Set(value As Decimal)
			If _totalNaoIncidenciaICMS <> value Then

				_totalNaoIncidenciaICMS = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property totalNaoIncidenciaISSQN As Decimal
		Get
			Return _totalNaoIncidenciaISSQN
		End Get
		Set(value As Decimal)
			If _totalNaoIncidenciaISSQN <> value Then

				_totalNaoIncidenciaISSQN = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property totalParciaisICMS As Decimal
		Get
			Return _totalParciaisICMS
		End Get
		Set(value As Decimal)
			If _totalParciaisICMS <> value Then

				_totalParciaisICMS = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property totalParciaisISSQN As Decimal
		Get
			Return _totalParciaisISSQN
		End Get
		Set(value As Decimal)
			If _totalParciaisISSQN <> value Then

				_totalParciaisISSQN = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property totalSubstTributariaICMS As Decimal
		Get
			Return _totalSubstTributariaICMS
		End Get
		Set(value As Decimal)
			If _totalSubstTributariaICMS <> value Then

				_totalSubstTributariaICMS = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property totalSubstTributariaISSQN As Decimal
		Get
			Return _totalSubstTributariaISSQN
		End Get
		Set(value As Decimal)
			If _totalSubstTributariaISSQN <> value Then

				_totalSubstTributariaISSQN = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property totalTroco As Decimal
		Get
			Return _totalTroco
		End Get
		Set(value As Decimal)
			If _totalTroco <> value Then

				_totalTroco = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property totalVB As Decimal
		Get
			Return _totalVB
		End Get
		Set(value As Decimal)
			If _totalVB <> value Then

				_totalVB = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	Public Property totalVendaLiquida As Decimal
		Get
			Return _totalVendaLiquida
		End Get
		Set(value As Decimal)
			If _totalVendaLiquida <> value Then

				_totalVendaLiquida = value
				_icFoiAtualizado = True

			End If
		End Set
	End Property

	''' <summary>
	''' Untracked setter: changing the checksum never marks the object as updated.
	''' </summary>
	Public Property NoCheckSum As Integer
		Get
			Return _noCheckSum
		End Get
		Set(value As Integer)
			_noCheckSum = value
		End Set
	End Property

	''' <summary>
	''' Untracked setter, so switching the edit mode does not affect FoiAtualizado.
	''' </summary>
	Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
		Get
			Return _noEdicaoObjeto
		End Get
		Set(value As Comum.Enumerador.TipoEdicao)
			_noEdicaoObjeto = value
		End Set
	End Property

	''' <summary>
	''' Untracked setter; the flag controls only whether _validar runs its checks.
	''' </summary>
	Public Property IcSincronizando As Boolean
		Get
			Return _icSincronizando
		End Get
		Set(value As Boolean)
			_icSincronizando = value
		End Set
	End Property

	Public ReadOnly Property BDados As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property

	''' <summary>
	''' Resets the record fields straight through the backing fields, not the setters, so the dirty
	''' flag keeps its state. NoEdicaoObjeto, IcSincronizando and BDados are left as they are.
	''' mfdNumSerie becomes String.Empty rather than Nothing, while every value-type field returns
	''' to its default (0, False or the zero Date).
	''' </summary>
	Public Sub Limpar()

		_contCCFCBP = Nothing
		_contCDC = Nothing
		_contCFCBPC = Nothing
		_contCFD = Nothing
		_contCOO = Nothing
		_contCRO = Nothing
		_contCRZ = Nothing
		_contGNF = Nothing
		_contGRG = Nothing
		_contNFC = Nothing
		_dataReferencia = Nothing
		_horaInicio = Nothing
		_icSincronizado = Nothing
		_indNCN = Nothing
		_mfdNumSerie = String.Empty
		_mfdRestante = Nothing
		_tempoEmitindoFiscal = Nothing
		_tempoOperacional = Nothing
		_tipoImpressora = Nothing
		_totalAcresICMS = Nothing
		_totalAcresISSQN = Nothing
		_totalAcresNF = Nothing
		_totalCancICMS = Nothing
		_totalCancISSQN = Nothing
		_totalCancNF = Nothing
		_totalDescICMS = Nothing
		_totalDescISSQN = Nothing
		_totalDescNF = Nothing
		_totalGT = Nothing
		_totalImpostoICMS = Nothing
		_totalImpostoISSQN = Nothing
		_totalIsencaoICMS = Nothing
		_totalIsencaoISSQN = Nothing
		_totalISSQN = Nothing
		_totalNaoIncidenciaICMS = Nothing
		_totalNaoIncidenciaISSQN = Nothing
		_totalParciaisICMS = Nothing
		_totalParciaisISSQN = Nothing
		_totalSubstTributariaICMS = Nothing
		_totalSubstTributariaISSQN = Nothing
		_totalTroco = Nothing
		_totalVB = Nothing
		_totalVendaLiquida = Nothing
		_noCheckSum = Nothing

	End Sub

	''' <summary>
	''' True once any tracked setter has changed a value since construction or since the last
	''' successful _consultar; saving and Limpar do not reset it.
	''' </summary>
	Public Function FoiAtualizado() As Boolean
		Return _icFoiAtualizado
	End Function

	''' <summary>
	''' Replaces the handle used by later DAL calls and by clones made after this point; clones that
	''' already exist keep the old one.
	''' </summary>
	Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

	''' <summary>
	''' Loads the stored row whose key is contCOO into this object. An Integer compared with Nothing
	''' compares with 0, so a key of 0 is rejected before any query. If the reader returns no row,
	''' every property keeps its current value, yet the flag is still cleared.
	''' </summary>
	Friend Sub _consultar()
		If contCOO = Nothing Then Throw New Exception("Erro na consulta da MFDLeiturasX_ReducoesZ, não foi informado o código para pesquisa")

		Dim dalLeiturasX_ReducoesZ As IMFDLeiturasX_ReducoesZDAL = FabricaDeDados.FabricarMFDLeiturasX_ReducoesZDAL()
		Dim leitorLeiturasX_ReducoesZ As DbDataReader = Nothing

		Try

			' The DAL receives only the handle and the key; the object then reads at most the
			' first row of the result.
			leitorLeiturasX_ReducoesZ = dalLeiturasX_ReducoesZ._consultar(BDados, contCOO)

			If leitorLeiturasX_ReducoesZ.Read Then

				' Each column follows the same rule: DBNull becomes the type's default, otherwise
				' the Object value is converted to the property type on assignment, and a value
				' that cannot be converted throws InvalidCastException. All writes go through the
				' setters, so changed values set the dirty flag until the reset below.
				If Not leitorLeiturasX_ReducoesZ.Item("contCCF_CBP") Is DBNull.Value Then
					contCCFCBP = leitorLeiturasX_ReducoesZ.Item("contCCF_CBP")
				Else
					contCCFCBP = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("contCDC") Is DBNull.Value Then
					contCDC = leitorLeiturasX_ReducoesZ.Item("contCDC")
				Else
					contCDC = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("contCFC_BPC") Is DBNull.Value Then
					contCFCBPC = leitorLeiturasX_ReducoesZ.Item("contCFC_BPC")
				Else
					contCFCBPC = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("contCFD") Is DBNull.Value Then
					contCFD = leitorLeiturasX_ReducoesZ.Item("contCFD")
				Else
					contCFD = Nothing
				End If

				' The key itself is overwritten from the row, so a DBNull key column turns contCOO
				' into 0, and later calls would then fail the check at the top.
				If Not leitorLeiturasX_ReducoesZ.Item("contCOO") Is DBNull.Value Then
					contCOO = leitorLeiturasX_ReducoesZ.Item("contCOO")
				Else
					contCOO = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("contCRO") Is DBNull.Value Then
					contCRO = leitorLeiturasX_ReducoesZ.Item("contCRO")
				Else
					contCRO = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("contCRZ") Is DBNull.Value Then
					contCRZ = leitorLeiturasX_ReducoesZ.Item("contCRZ")
				Else
					contCRZ = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("contGNF") Is DBNull.Value Then
					contGNF = leitorLeiturasX_ReducoesZ.Item("contGNF")
				Else
					contGNF = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("contGRG") Is DBNull.Value Then
					contGRG = leitorLeiturasX_ReducoesZ.Item("contGRG")
				Else
					contGRG = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("contNFC") Is DBNull.Value Then
					contNFC = leitorLeiturasX_ReducoesZ.Item("contNFC")
				Else
					contNFC = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("DataReferencia") Is DBNull.Value Then
					DataReferencia = leitorLeiturasX_ReducoesZ.Item("DataReferencia")
				Else
					DataReferencia = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("HoraInicio") Is DBNull.Value Then
					HoraInicio = leitorLeiturasX_ReducoesZ.Item("HoraInicio")
				Else
					HoraInicio = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("Ic_Sincronizado") Is DBNull.Value Then
					IcSincronizado = leitorLeiturasX_ReducoesZ.Item("Ic_Sincronizado")
				Else
					IcSincronizado = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("indNCN") Is DBNull.Value Then
					indNCN = leitorLeiturasX_ReducoesZ.Item("indNCN")
				Else
					indNCN = Nothing
				End If

				' Text column: DBNull maps to String.Empty, not Nothing, matching Limpar.
				If Not leitorLeiturasX_ReducoesZ.Item("mfdNumSerie") Is DBNull.Value Then
					mfdNumSerie = leitorLeiturasX_ReducoesZ.Item("mfdNumSerie")
				Else
					mfdNumSerie = String.Empty
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("mfdRestante") Is DBNull.Value Then
					mfdRestante = leitorLeiturasX_ReducoesZ.Item("mfdRestante")
				Else
					mfdRestante = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("tempoEmitindoFiscal") Is DBNull.Value Then
					tempoEmitindoFiscal = leitorLeiturasX_ReducoesZ.Item("tempoEmitindoFiscal")
				Else
					tempoEmitindoFiscal = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("tempoOperacional") Is DBNull.Value Then
					tempoOperacional = leitorLeiturasX_ReducoesZ.Item("tempoOperacional")
				Else
					tempoOperacional = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("TipoImpressora") Is DBNull.Value Then
					TipoImpressora = leitorLeiturasX_ReducoesZ.Item("TipoImpressora")
				Else
					TipoImpressora = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("totalAcresICMS") Is DBNull.Value Then
					totalAcresICMS = leitorLeiturasX_ReducoesZ.Item("totalAcresICMS")
				Else
					totalAcresICMS = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("totalAcresISSQN") Is DBNull.Value Then
					totalAcresISSQN = leitorLeiturasX_ReducoesZ.Item("totalAcresISSQN")
				Else
					totalAcresISSQN = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("totalAcresNF") Is DBNull.Value Then
					totalAcresNF = leitorLeiturasX_ReducoesZ.Item("totalAcresNF")
				Else
					totalAcresNF = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("totalCancICMS") Is DBNull.Value Then
					totalCancICMS = leitorLeiturasX_ReducoesZ.Item("totalCancICMS")
				Else
					totalCancICMS = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("totalCancISSQN") Is DBNull.Value Then
					totalCancISSQN = leitorLeiturasX_ReducoesZ.Item("totalCancISSQN")
				Else
					totalCancISSQN = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("totalCancNF") Is DBNull.Value Then
					totalCancNF = leitorLeiturasX_ReducoesZ.Item("totalCancNF")
				Else
					totalCancNF = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("totalDescICMS") Is DBNull.Value Then
					totalDescICMS = leitorLeiturasX_ReducoesZ.Item("totalDescICMS")
				Else
					totalDescICMS = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("totalDescISSQN") Is DBNull.Value Then
					totalDescISSQN = leitorLeiturasX_ReducoesZ.Item("totalDescISSQN")
				Else
					totalDescISSQN = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("totalDescNF") Is DBNull.Value Then
					totalDescNF = leitorLeiturasX_ReducoesZ.Item("totalDescNF")
				Else
					totalDescNF = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("totalGT") Is DBNull.Value Then
					totalGT = leitorLeiturasX_ReducoesZ.Item("totalGT")
				Else
					totalGT = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("totalImpostoICMS") Is DBNull.Value Then
					totalImpostoICMS = leitorLeiturasX_ReducoesZ.Item("totalImpostoICMS")
				Else
					totalImpostoICMS = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("totalImpostoISSQN") Is DBNull.Value Then
					totalImpostoISSQN = leitorLeiturasX_ReducoesZ.Item("totalImpostoISSQN")
				Else
					totalImpostoISSQN = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("totalIsencaoICMS") Is DBNull.Value Then
					totalIsencaoICMS = leitorLeiturasX_ReducoesZ.Item("totalIsencaoICMS")
				Else
					totalIsencaoICMS = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("totalIsencaoISSQN") Is DBNull.Value Then
					totalIsencaoISSQN = leitorLeiturasX_ReducoesZ.Item("totalIsencaoISSQN")
				Else
					totalIsencaoISSQN = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("totalISSQN") Is DBNull.Value Then
					totalISSQN = leitorLeiturasX_ReducoesZ.Item("totalISSQN")
				Else
					totalISSQN = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("totalNaoIncidenciaICMS") Is DBNull.Value Then
					totalNaoIncidenciaICMS = leitorLeiturasX_ReducoesZ.Item("totalNaoIncidenciaICMS")
				Else
					totalNaoIncidenciaICMS = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("totalNaoIncidenciaISSQN") Is DBNull.Value Then
					totalNaoIncidenciaISSQN = leitorLeiturasX_ReducoesZ.Item("totalNaoIncidenciaISSQN")
				Else
					totalNaoIncidenciaISSQN = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("totalParciaisICMS") Is DBNull.Value Then
					totalParciaisICMS = leitorLeiturasX_ReducoesZ.Item("totalParciaisICMS")
				Else
					totalParciaisICMS = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("totalParciaisISSQN") Is DBNull.Value Then
					totalParciaisISSQN = leitorLeiturasX_ReducoesZ.Item("totalParciaisISSQN")
				Else
					totalParciaisISSQN = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("totalSubstTributariaICMS") Is DBNull.Value Then
					totalSubstTributariaICMS = leitorLeiturasX_ReducoesZ.Item("totalSubstTributariaICMS")
				Else
					totalSubstTributariaICMS = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("totalSubstTributariaISSQN") Is DBNull.Value Then
					totalSubstTributariaISSQN = leitorLeiturasX_ReducoesZ.Item("totalSubstTributariaISSQN")
				Else
					totalSubstTributariaISSQN = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("totalTroco") Is DBNull.Value Then
					totalTroco = leitorLeiturasX_ReducoesZ.Item("totalTroco")
				Else
					totalTroco = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("totalVB") Is DBNull.Value Then
					totalVB = leitorLeiturasX_ReducoesZ.Item("totalVB")
				Else
					totalVB = Nothing
				End If

				If Not leitorLeiturasX_ReducoesZ.Item("totalVendaLiquida") Is DBNull.Value Then
					totalVendaLiquida = leitorLeiturasX_ReducoesZ.Item("totalVendaLiquida")
				Else
					totalVendaLiquida = Nothing
				End If

				' The checksum is loaded here so that a later ALTERAR can be compared against the
				' stored value in _validar.
				If Not leitorLeiturasX_ReducoesZ.Item("No_CheckSum") Is DBNull.Value Then
					NoCheckSum = leitorLeiturasX_ReducoesZ.Item("No_CheckSum")
				Else
					NoCheckSum = Nothing
				End If

			End If

			' Controle
			_icFoiAtualizado = False

		Catch ex As Exception
			' The reader is still closed by the Finally block before the exception leaves the
			' method.
			Throw ex
		Finally
			' Guarded because the reader stays Nothing if the DAL call throws before returning it.
			If Not leitorLeiturasX_ReducoesZ Is Nothing Then leitorLeiturasX_ReducoesZ.Close()

		End Try

	End Sub

	''' <summary>
	''' With INCLUIR it always inserts and with ALTERAR it always updates. With any other mode it
	''' asks the DAL whether a row with contCOO exists and updates or inserts to match. On that
	''' fallback path NoEdicaoObjeto is not ALTERAR, so _validar skips the checksum comparison.
	''' </summary>
	Friend Sub _salvar()
		Try


			If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.INCLUIR Then
				_incluir()
			ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.ALTERAR Then
				_alterar()
			Else

				Dim iLeituraX As IMFDLeiturasX_ReducoesZDAL = FabricaDeDados.FabricarMFDLeiturasX_ReducoesZDAL()
				' Existence is decided by contCOO alone; a key of 0 is passed as it is, since no
				' check like the one in _consultar is made here.
				If iLeituraX._existe(BDados, contCOO) Then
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
	''' Validation runs before the insert, so a checksum or sync problem stops the write; the DAL
	''' gets the whole object and reads the property values it needs.
	''' </summary>
	Friend Function _incluir() As Integer

		Try

			Dim daoMFDLeiturasX_ReducoesZ As IMFDLeiturasX_ReducoesZDAL = FabricaDeDados.FabricarMFDLeiturasX_ReducoesZDAL()

			_validar()

			daoMFDLeiturasX_ReducoesZ._incluir(BDados, Me)

		Catch ex As Exception

			Throw ex

		End Try

	End Function

	''' <summary>
	''' Validates first, then asks _registroFoiAlterado whether the stored row differs, and calls
	''' the DAL update only in that case. An object equal to the database therefore causes no write,
	''' whatever FoiAtualizado reports.
	''' </summary>
	Friend Function _alterar()

		Try

			_validar()

			Dim daoMFDLeiturasX_ReducoesZ As IMFDLeiturasX_ReducoesZDAL = FabricaDeDados.FabricarMFDLeiturasX_ReducoesZDAL()

			' This comparison reads the row again, so an update costs one extra query on top of
			' the checksum query in _validar.
			If _registroFoiAlterado() Then

				daoMFDLeiturasX_ReducoesZ._alterar(BDados, Me)

			End If


		Catch ex As Exception

			Throw ex

		End Try

	End Function

	''' <summary>
	''' Deletes by contCOO only: no validation, checksum or sync check runs first.
	''' </summary>
	Friend Sub _excluir()

		Try

			Dim daoMFDLeiturasX_ReducoesZ As IMFDLeiturasX_ReducoesZDAL = FabricaDeDados.FabricarMFDLeiturasX_ReducoesZDAL()

			daoMFDLeiturasX_ReducoesZ._excluir(BDados, contCOO)

		Catch ex As Exception

			Throw ex

		End Try

	End Sub

	''' <summary>
	''' Copies this object, reloads the copy from the database by contCOO, and returns True when any
	''' compared field differs. If no row exists, the copy keeps the copied values, compares equal,
	''' and the result is False, so _alterar would write nothing. NoCheckSum is not compared, so a
	''' change to it alone reports False.
	''' </summary>
	Friend Function _registroFoiAlterado() As Boolean
		Dim clon = _clonarObjeto()
		clon._consultar()
		Return Not _objetoEIgual(clon)
	End Function

	''' <summary>
	''' Copies the record fields through the setters onto a new object sharing the same BDados.
	''' NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied, so the copy starts in the
	''' default edit mode with checksum 0. Its dirty flag is True after the copy whenever any value
	''' differed from the defaults.
	''' </summary>
	Friend Function _clonarObjeto() As MFDLeiturasX_ReducoesZBO
		Dim MFDLeiturasX_ReducoesZBO As New MFDLeiturasX_ReducoesZBO(BDados)
		With MFDLeiturasX_ReducoesZBO
			.contCCFCBP = contCCFCBP
			.contCDC = contCDC
			.contCFCBPC = contCFCBPC
			.contCFD = contCFD
			.contCOO = contCOO
			.contCRO = contCRO
			.contCRZ = contCRZ
			.contGNF = contGNF
			.contGRG = contGRG
			.contNFC = contNFC
			.DataReferencia = DataReferencia
			.HoraInicio = HoraInicio
			.IcSincronizado = IcSincronizado
			.indNCN = indNCN
			.mfdNumSerie = mfdNumSerie
			.mfdRestante = mfdRestante
			.tempoEmitindoFiscal = tempoEmitindoFiscal
			.tempoOperacional = tempoOperacional
			.TipoImpressora = TipoImpressora
			.totalAcresICMS = totalAcresICMS
			.totalAcresISSQN = totalAcresISSQN
			.totalAcresNF = totalAcresNF
			.totalCancICMS = totalCancICMS
			.totalCancISSQN = totalCancISSQN
			.totalCancNF = totalCancNF
			.totalDescICMS = totalDescICMS
			.totalDescISSQN = totalDescISSQN
			.totalDescNF = totalDescNF
			.totalGT = totalGT
			.totalImpostoICMS = totalImpostoICMS
			.totalImpostoISSQN = totalImpostoISSQN
			.totalIsencaoICMS = totalIsencaoICMS
			.totalIsencaoISSQN = totalIsencaoISSQN
			.totalISSQN = totalISSQN
			.totalNaoIncidenciaICMS = totalNaoIncidenciaICMS
			.totalNaoIncidenciaISSQN = totalNaoIncidenciaISSQN
			.totalParciaisICMS = totalParciaisICMS
			.totalParciaisISSQN = totalParciaisISSQN
			.totalSubstTributariaICMS = totalSubstTributariaICMS
			.totalSubstTributariaISSQN = totalSubstTributariaISSQN
			.totalTroco = totalTroco
			.totalVB = totalVB
			.totalVendaLiquida = totalVendaLiquida
		End With
		Return MFDLeiturasX_ReducoesZBO
	End Function

	''' <summary>
	''' Compares the same fields _clonarObjeto copies and stops at the first difference. For
	''' example, totalGT 10.50 against 10.5 is equal, because Decimal = compares numeric value and
	''' ignores trailing zeros. mfdNumSerie treats Nothing and "" as equal.
	''' </summary>
	Friend Function _objetoEIgual(MFDLeiturasX_ReducoesZBO As MFDLeiturasX_ReducoesZBO) As Boolean
		With MFDLeiturasX_ReducoesZBO
			If Not .contCCFCBP = contCCFCBP Then Return False
			If Not .contCDC = contCDC Then Return False
			If Not .contCFCBPC = contCFCBPC Then Return False
			If Not .contCFD = contCFD Then Return False
			If Not .contCOO = contCOO Then Return False
			If Not .contCRO = contCRO Then Return False
			If Not .contCRZ = contCRZ Then Return False
			If Not .contGNF = contGNF Then Return False
			If Not .contGRG = contGRG Then Return False
			If Not .contNFC = contNFC Then Return False
			If Not .DataReferencia = DataReferencia Then Return False
			If Not .HoraInicio = HoraInicio Then Return False
			If Not .IcSincronizado = IcSincronizado Then Return False
			If Not .indNCN = indNCN Then Return False
			If Not .mfdNumSerie = mfdNumSerie Then Return False
			If Not .mfdRestante = mfdRestante Then Return False
			If Not .tempoEmitindoFiscal = tempoEmitindoFiscal Then Return False
			If Not .tempoOperacional = tempoOperacional Then Return False
			If Not .TipoImpressora = TipoImpressora Then Return False
			If Not .totalAcresICMS = totalAcresICMS Then Return False
			If Not .totalAcresISSQN = totalAcresISSQN Then Return False
			If Not .totalAcresNF = totalAcresNF Then Return False
			If Not .totalCancICMS = totalCancICMS Then Return False
			If Not .totalCancISSQN = totalCancISSQN Then Return False
			If Not .totalCancNF = totalCancNF Then Return False
			If Not .totalDescICMS = totalDescICMS Then Return False
			If Not .totalDescISSQN = totalDescISSQN Then Return False
			If Not .totalDescNF = totalDescNF Then Return False
			If Not .totalGT = totalGT Then Return False
			If Not .totalImpostoICMS = totalImpostoICMS Then Return False
			If Not .totalImpostoISSQN = totalImpostoISSQN Then Return False
			If Not .totalIsencaoICMS = totalIsencaoICMS Then Return False
			If Not .totalIsencaoISSQN = totalIsencaoISSQN Then Return False
			If Not .totalISSQN = totalISSQN Then Return False
			If Not .totalNaoIncidenciaICMS = totalNaoIncidenciaICMS Then Return False
			If Not .totalNaoIncidenciaISSQN = totalNaoIncidenciaISSQN Then Return False
			If Not .totalParciaisICMS = totalParciaisICMS Then Return False
			If Not .totalParciaisISSQN = totalParciaisISSQN Then Return False
			If Not .totalSubstTributariaICMS = totalSubstTributariaICMS Then Return False
			If Not .totalSubstTributariaISSQN = totalSubstTributariaISSQN Then Return False
			If Not .totalTroco = totalTroco Then Return False
			If Not .totalVB = totalVB Then Return False
			If Not .totalVendaLiquida = totalVendaLiquida Then Return False
		End With
		Return True
	End Function

	''' <summary>
	''' Returns whatever the given DAL reports as the identifier for the current database handle; no
	''' value of this object is used.
	''' </summary>
	Private Function _consultarIdentificadorMFDLeiturasX_ReducoesZ(ByRef dal As IMFDLeiturasX_ReducoesZDAL) As Integer
		Return dal._consultarIdentificador(BDados)
	End Function

	''' <summary>
	''' The DAL is created before the sync check, so it is built even when validation is skipped.
	''' Errors are collected in a list and thrown together in one ErroValidacaoException.
	''' </summary>
	Private Sub _validar()
		Dim dalMFDLeiturasX_ReducoesZ As IMFDLeiturasX_ReducoesZDAL = FabricaDeDados.FabricarMFDLeiturasX_ReducoesZDAL()

		Dim erros As New List(Of ExceptionValidacaoVO)()
		Dim dtAlterado As Boolean = False

		' During synchronization every check is skipped, including the checksum guard below.
		If IcSincronizando Then
			Return
		End If

		' Only ALTERAR compares checksums. For example, if the object was loaded with NoCheckSum 5
		' and the stored row now reports 6, the values differ, one error is added, and the save is
		' refused until the record is read again.
		If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.ALTERAR Then
			If Not dalMFDLeiturasX_ReducoesZ._obterNoCheckSum(BDados, contCOO) = NoCheckSum Then
				erros.Add(New ExceptionValidacaoVO("CdMFDLeiturasX_ReducoesZ", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
				dtAlterado = True
			End If
		End If

		If dtAlterado Then
			' The message carries the key, e.g. "Erro na validação da 123" for contCOO 123, and
			' the collected errors travel in the exception.
			Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", contCOO.ToString()), Nothing, erros)
		End If

	End Sub

End Class
