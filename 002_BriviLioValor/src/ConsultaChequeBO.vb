' Holds one cheque-consultation record in memory and moves it to and from the database through an
' IConsultaChequeDAL that FabricaDeDados creates for each operation. Each data property setter
' raises a shared dirty flag only when the value really changes, and _consultar clears that flag
' after loading a row by the key of agency, bank, account and document id. _salvar picks insert or
' update from NoEdicaoObjeto, or from an existence check when it is neither. Both paths run
' _validar first, which can rewrite the key from the CMC7 line. An update is sent only when a
' fresh copy reloaded from the database differs from this object.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

Public Class ConsultaChequeBO
#Region "Atributos"
Private _cdAgencia As Integer
Private _cdBanco As Integer
Private _cdCgcCpf0 As String
Private _cdCgcCpf1 As String
Private _cdCmc7 As String
Private _cdConta As String
Private _cdTipo0 As Byte
Private _cdTipo1 As Byte
Private _dtConsulta As Date
Private _dtVencimento As Date
Private _flConsultado As Boolean
Private _flReceberCheque As Boolean
Private _hrConsulta As String
Private _icLiberadoComRestricoes As Boolean
Private _icSincronizado As Boolean
Private _nmIdDocumento As String
Private _nmResConsulta0 As String
Private _nmResConsulta1 As String
Private _noDDD0 As Byte
Private _noDDD1 As Byte
Private _noDigitoDocumento As String
Private _noMaquina As Byte
Private _noTelefone0 As Integer
Private _noTelefone1 As Integer
Private _noTipoConsulta0 As Integer
Private _noTipoConsulta1 As Integer
Private _tpConsulta0 As String
Private _tpConsulta1 As String
Private _tpOperacao As Byte
Private _vlCheque As Decimal
''' <summary>
''' Checksum as last read from the database; _validar compares it with the stored one on updates,
''' while cloning and equality ignore it.
''' </summary>
Private _noCheckSum As Integer
''' <summary>
''' Chooses the save path in _salvar and turns on the checksum check in _validar.
''' </summary>
Private _noEdicaoObjeto As Enumerador.TipoEdicao
''' <summary>
''' When True, _validar returns at once, so the object is saved with no business checks, including
''' the checksum check.
''' </summary>
Private _icSincronizando As Boolean
Private _BDados As BancoDeDados

''' <summary>
''' Dirty flag shared by all data setters: it starts False, is set by any setter that receives a
''' different value, and is cleared only at the end of _consultar.
''' </summary>
Private _icFoiAtualizado As New Boolean
Private idConexaoCarregada As Integer
#End Region

''' <summary>
''' The connection is stored and handed to every DAL call; DefinirBDados can swap it later.
''' </summary>
Friend Sub New(ByRef BDados As BancoDeDados)
	_BDados = BDados
End Sub

#Region "Propriedades"
''' <summary>
''' Each data property below follows the same pattern: the setter compares with the current value
''' and only on a difference stores it and marks the object as changed, so assigning the same value
''' again leaves FoiAtualizado untouched.
''' </summary>
Public Property CdAgencia As Integer
	Get
		Return _cdAgencia
	End Get
	Set(value As Integer)
		If Not _cdAgencia = value Then
			_cdAgencia = value
			_icFoiAtualizado = True
		End If
	End Set
End Property

Public Property CdBanco As Integer
	Get
		Return _cdBanco
	End Get
	Set(value As Integer)
		If Not _cdBanco = value Then
			_cdBanco = value
			_icFoiAtualizado = True
		End If
	End Set
End Property

''' <summary>
''' String setters use VB equality, where Nothing and an empty string are equal, so switching
''' between them does not count as a change.
''' </summary>
Public Property CdCgcCpf0 As String
	Get
		Return _cdCgcCpf0
	End Get
	Set(value As String)
		If Not _cdCgcCpf0 = value Then
			_cdCgcCpf0 = value
			_icFoiAtualizado = True
		End If
	End Set
End Property

Public Property CdCgcCpf1 As String
	Get
		Return _cdCgcCpf1
	End Get
	Set(value As String)
		If Not _cdCgcCpf1 = value Then
			_cdCgcCpf1 = value
			_icFoiAtualizado = True
		End If
	End Set
End Property

Public Property CdCmc7 As String
	Get
		Return _cdCmc7
	End Get
	Set(value As String)
		If Not _cdCmc7 = value Then
			_cdCmc7 = value
			_icFoiAtualizado = True
		End If
	End Set
End Property

Public Property CdConta As String
	Get
		Return _cdConta
	End Get
	Set(value As String)
		If Not _cdConta = value Then
			_cdConta = value
			_icFoiAtualizado = True
		End If
	End Set
End Property

Public Property CdTipo0 As Byte
	Get
		Return _cdTipo0
	End Get
	Set(value As Byte)
		If Not _cdTipo0 = value Then
			_cdTipo0 = value
			_icFoiAtualizado = True
		End If
	End Set
End Property

Public Property CdTipo1 As Byte
	Get
		Return _cdTipo1
	End Get
	Set(value As Byte)
		If Not _cdTipo1 = value Then
			_cdTipo1 = value
			_icFoiAtualizado = True
		End If
	End Set
End Property

Public Property DtConsulta As Date
	Get
		Return _dtConsulta
	End Get
	Set(value As Date)
		If Not _dtConsulta = value Then
			_dtConsulta = value
			_icFoiAtualizado = True
		End If
	End Set
End Property

Public Property DtVencimento As Date
	Get
		Return _dtVencimento
	End Get
	Set(value As Date)
		If Not _dtVencimento = value Then
			_dtVencimento = value
			_icFoiAtualizado = True
		End If
	End Set
End Property

Public Property FlConsultado As Boolean
	Get
		Return _flConsultado
	End Get
	Set(value As Boolean)
		If Not _flConsultado = value Then
			_flConsultado = value
			_icFoiAtualizado = True
		End If
	End Set
End Property

Public Property FlReceberCheque As Boolean
	Get
		Return _flReceberCheque
	End Get
	Set(value As Boolean)
		If Not _flReceberCheque = value Then
			_flReceberCheque = value
			_icFoiAtualizado = True
		End If
	End Set
End Property

Public Property HrConsulta As String
	Get
		Return _hrConsulta
	End Get
	Set(value As String)
		If Not _hrConsulta = value Then
			_hrConsulta = value
			_icFoiAtualizado = True
		End If
	End Set
End Property

Public Property IcLiberadoComRestricoes As Boolean
	Get
		Return _icLiberadoComRestricoes
	End Get
	Set(value As Boolean)
		If Not _icLiberadoComRestricoes = value Then
			_icLiberadoComRestricoes = value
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

Public Property NmIdDocumento As String
	Get
		Return _nmIdDocumento
	End Get
	Set(value As String)
		If Not _nmIdDocumento = value Then
			_nmIdDocumento = value
			_icFoiAtualizado = True
		End If
	End Set
End Property

Public Property NmResConsulta0 As String
	Get
		Return _nmResConsulta0
	End Get
	Set(value As String)
		If Not _nmResConsulta0 = value Then
			_nmResConsulta0 = value
			_icFoiAtualizado = True
		End If
	End Set
End Property

Public Property NmResConsulta1 As String
	Get
		Return _nmResConsulta1
	End Get
	Set(value As String)
		If Not _nmResConsulta1 = value Then
			_nmResConsulta1 = value
			_icFoiAtualizado = True
		End If
	End Set
End Property

Public Property NoDDD0 As Byte
	Get
		Return _noDDD0
	End Get
	Set(value As Byte)
		If Not _noDDD0 = value Then
			_noDDD0 = value
			_icFoiAtualizado = True
		End If
	End Set
End Property

Public Property NoDDD1 As Byte
	Get
		Return _noDDD1
	End Get
	Set(value As Byte)
		If Not _noDDD1 = value Then
			_noDDD1 = value
			_icFoiAtualizado = True
		End If
	End Set
End Property

Public Property NoDigitoDocumento As String
	Get
		Return _noDigitoDocumento
	End Get
	Set(value As String)
		If Not _noDigitoDocumento = value Then
			_noDigitoDocumento = value
			_icFoiAtualizado = True
		End If
	End Set
End Property

Public Property NoMaquina As Byte
	Get
		Return _noMaquina
	End Get
	Set(value As Byte)
		If Not _noMaquina = value Then
			_noMaquina = value
			_icFoiAtualizado = True
		End If
	End Set
End Property

Public Property NoTelefone0 As Integer
	Get
		Return _noTelefone0
	End Get
	Set(value As Integer)
		If Not _noTelefone0 = value Then
			_noTelefone0 = value
			_icFoiAtualizado = True
		End If
	End Set
End Property

Public Property NoTelefone1 As Integer
	Get
		Return _noTelefone1
	End Get
	Set(value As Integer)
		If Not _noTelefone1 = value Then
			_noTelefone1 = value
			_icFoiAtualizado = True
		End If
	End Set
End Property

Public Property NoTipoConsulta0 As Integer
	Get
		Return _noTipoConsulta0
	End Get
	Set(value As Integer)
		If Not _noTipoConsulta0 = value Then
			_noTipoConsulta0 = value
			_icFoiAtualizado = True
		End If
	End Set
End Property

Public Property NoTipoConsulta1 As Integer
	Get
		Return _noTipoConsulta1
	End Get
	Set(value As Integer)
		If Not _noTipoConsulta1 = value Then
			_noTipoConsulta1 = value
			_icFoiAtualizado = True
		End If
	End Set
End Property

Public Property TpConsulta0 As String
	Get
		Return _tpConsulta0
	End Get
	Set(value As String)
		If Not _tpConsulta0 = value Then
			_tpConsulta0 = value
			_icFoiAtualizado = True
		End If
	End Set
End Property

Public Property TpConsulta1 As String
	Get
		Return _tpConsulta1
	End Get
	Set(value As String)
		If Not _tpConsulta1 = value Then
			_tpConsulta1 = value
			_icFoiAtualizado = True
		End If
	End Set
End Property

Public Property TpOperacao As Byte
	Get
		Return _tpOperacao
	End Get
	Set(value As Byte)
		If Not _tpOperacao = value Then
			_tpOperacao = value
			_icFoiAtualizado = True
		End If
	End Set
End Property

Public Property VlCheque As Decimal
	Get
		Return _vlCheque
	End Get
	Set(value As Decimal)
		If Not _vlCheque = value Then
			_vlCheque = value
			_icFoiAtualizado = True
		End If
	End Set
End Property

''' <summary>
''' Checksum, edit mode and syncing flag use plain setters, so changing them never marks the record
''' as changed.
''' </summary>
Public Property NoCheckSum As Integer
	Get
		Return _noCheckSum
	End Get
	Set(value As Integer)
		_noCheckSum = value
	End Set
End Property

Public Property NoEdicaoObjeto As Enumerador.TipoEdicao
	Get
		Return _noEdicaoObjeto
	End Get
	Set(value As Enumerador.TipoEdicao)
		_noEdicaoObjeto = value
	End Set
End Property

Public Property IcSincronizando As Boolean
	Get
		Return _icSincronizando
	End Get
	Set(value As Boolean)
		_icSincronizando = value
	End Set
End Property

Public ReadOnly Property BDados() As BancoDeDados
	Get
		Return _BDados
	End Get
End Property

''' <summary>
''' Retorna o objeto para o estado vazio
''' </summary>
Public Sub Limpar()
	' Fields are written directly, bypassing the setters, so clearing neither sets nor resets the
	' dirty flag; edit mode, syncing flag and the connection keep their values.
	_cdAgencia = 0
	_cdBanco = 0
	_cdCgcCpf0 = String.Empty
	_cdCgcCpf1 = String.Empty
	_cdCmc7 = String.Empty
	_cdConta = String.Empty
	_cdTipo0 = 0
	_cdTipo1 = 0
	' Nothing on a Date gives Date.MinValue and on a Boolean gives False, the same values
	' _consultar stores for null columns.
	_dtConsulta = Nothing
	_dtVencimento = Nothing
	_flConsultado = Nothing
	_flReceberCheque = Nothing
	_hrConsulta = String.Empty
	_icLiberadoComRestricoes = Nothing
	_icSincronizado = Nothing
	_nmIdDocumento = String.Empty
	_nmResConsulta0 = String.Empty
	_nmResConsulta1 = String.Empty
	_noDDD0 = 0
	_noDDD1 = 0
	_noDigitoDocumento = String.Empty
	_noMaquina = 0
	_noTelefone0 = 0
	_noTelefone1 = 0
	_noTipoConsulta0 = 0
	_noTipoConsulta1 = 0
	_tpConsulta0 = String.Empty
	_tpConsulta1 = String.Empty
	_tpOperacao = 0
	_vlCheque = 0
	_noCheckSum = Nothing
End Sub

#End Region

''' <summary>
''' Reports whether any data setter changed a value since creation or since the last _consultar.
''' </summary>
Public Function FoiAtualizado() As Boolean
	Return _icFoiAtualizado
End Function

''' <summary>
''' Replaces the connection used by every later DAL call; clones made afterwards take the new one.
''' </summary>
Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
	_BDados = BDados
End Sub

Friend Sub _consultar()
	' Integer key parts compared with Nothing are tested against 0, and string parts compared with
	' Nothing also match an empty string, so a zero agency or bank or an empty account or document
	' id throws before any database access.
	If (Me.CdAgencia = Nothing OrElse Me.CdBanco = Nothing OrElse Me.CdConta = Nothing) OrElse Me.NmIdDocumento = Nothing Then
		Throw New Exception("Erro na consulta da ConsultaCheque, não foi informado o código para pesquisa")
	End If

	Dim _ConsultaChequeDAL As IConsultaChequeDAL = FabricaDeDados.FabricarConsultaChequeDAL()
	Dim drLocal As Common.DbDataReader = Nothing
	Try
		' Only agency, bank, account and document id are passed as filters; the empty strings and
		' Nothing fill the other positional parameters of the DAL call.
		drLocal = _ConsultaChequeDAL._consultar(Me.BDados, Me.CdAgencia, Me.CdBanco, "", "", "", Me.CdConta, Nothing, Nothing, Nothing, Me.NmIdDocumento)
		' Only the first row is read; when no row matches, every property keeps its value, yet the
		' dirty flag is still cleared below.
		If drLocal.Read() Then
			' Each column is copied through its setter, and a DBNull becomes 0, False,
			' Date.MinValue or an empty string, so a null column and an empty value cannot be told
			' apart afterwards.
			If Not drLocal.Item("Cd_Agencia") Is DBNull.Value Then
				Me.CdAgencia = drLocal.Item("Cd_Agencia")
			Else
				Me.CdAgencia = Nothing
			End If
			If Not drLocal.Item("Cd_Banco") Is DBNull.Value Then
				Me.CdBanco = drLocal.Item("Cd_Banco")
			Else
				Me.CdBanco = Nothing
			End If
			If Not drLocal.Item("Cd_CgcCpf0") Is DBNull.Value Then
				Me.CdCgcCpf0 = drLocal.Item("Cd_CgcCpf0")
			Else
				Me.CdCgcCpf0 = String.Empty
			End If
			If Not drLocal.Item("Cd_CgcCpf1") Is DBNull.Value Then
				Me.CdCgcCpf1 = drLocal.Item("Cd_CgcCpf1")
			Else
				Me.CdCgcCpf1 = String.Empty
			End If
			If Not drLocal.Item("Cd_Cmc7") Is DBNull.Value Then
				Me.CdCmc7 = drLocal.Item("Cd_Cmc7")
			Else
				Me.CdCmc7 = String.Empty
			End If
			If Not drLocal.Item("Cd_Conta") Is DBNull.Value Then
				Me.CdConta = drLocal.Item("Cd_Conta")
			Else
				Me.CdConta = String.Empty
			End If
			If Not drLocal.Item("Cd_Tipo0") Is DBNull.Value Then
				Me.CdTipo0 = drLocal.Item("Cd_Tipo0")
			Else
				Me.CdTipo0 = Nothing
			End If
			If Not drLocal.Item("Cd_Tipo1") Is DBNull.Value Then
				Me.CdTipo1 = drLocal.Item("Cd_Tipo1")
			Else
				Me.CdTipo1 = Nothing
			End If
			If Not drLocal.Item("Dt_Consulta") Is DBNull.Value Then
				Me.DtConsulta = drLocal.Item("Dt_Consulta")
			Else
				Me.DtConsulta = Nothing
			End If
			If Not drLocal.Item("Dt_Vencimento") Is DBNull.Value Then
				Me.DtVencimento = drLocal.Item("Dt_Vencimento")
			Else
				Me.DtVencimento = Nothing
			End If
			If Not drLocal.Item("Fl_Consultado") Is DBNull.Value Then
				Me.FlConsultado = drLocal.Item("Fl_Consultado")
			Else
				Me.FlConsultado = Nothing
			End If
			If Not drLocal.Item("Fl_ReceberCheque") Is DBNull.Value Then
				Me.FlReceberCheque = drLocal.Item("Fl_ReceberCheque")
			Else
				Me.FlReceberCheque = Nothing
			End If
			If Not drLocal.Item("Hr_Consulta") Is DBNull.Value Then
				Me.HrConsulta = drLocal.Item("Hr_Consulta")
			Else
				Me.HrConsulta = String.Empty
			End If
			If Not drLocal.Item("Ic_LiberadoComRestricoes") Is DBNull.Value Then
				Me.IcLiberadoComRestricoes = drLocal.Item("Ic_LiberadoComRestricoes")
			Else
				Me.IcLiberadoComRestricoes = Nothing
			End If
			If Not drLocal.Item("Ic_Sincronizado") Is DBNull.Value Then
				Me.IcSincronizado = drLocal.Item("Ic_Sincronizado")
			Else
				Me.IcSincronizado = Nothing
			End If
			If Not drLocal.Item("Nm_IdDocumento") Is DBNull.Value Then
				Me.NmIdDocumento = drLocal.Item("Nm_IdDocumento")
			Else
				Me.NmIdDocumento = String.Empty
			End If
			If Not drLocal.Item("Nm_ResConsulta0") Is DBNull.Value Then
				Me.NmResConsulta0 = drLocal.Item("Nm_ResConsulta0")
			Else
				Me.NmResConsulta0 = String.Empty
			End If
			If Not drLocal.Item("Nm_ResConsulta1") Is DBNull.Value Then
				Me.NmResConsulta1 = drLocal.Item("Nm_ResConsulta1")
			Else
				Me.NmResConsulta1 = String.Empty
			End If
			If Not drLocal.Item("No_DDD0") Is DBNull.Value Then
				Me.NoDDD0 = drLocal.Item("No_DDD0")
			Else
				Me.NoDDD0 = Nothing
			End If
			If Not drLocal.Item("No_DDD1") Is DBNull.Value Then
				Me.NoDDD1 = drLocal.Item("No_DDD1")
			Else
				Me.NoDDD1 = Nothing
			End If
			If Not drLocal.Item("No_DigitoDocumento") Is DBNull.Value Then
				Me.NoDigitoDocumento = drLocal.Item("No_DigitoDocumento")
			Else
				Me.NoDigitoDocumento = String.Empty
			End If
			If Not drLocal.Item("No_Maquina") Is DBNull.Value Then
				Me.NoMaquina = drLocal.Item("No_Maquina")
			Else
				Me.NoMaquina = Nothing
			End If
			If Not drLocal.Item("No_Telefone0") Is DBNull.Value Then
				Me.NoTelefone0 = drLocal.Item("No_Telefone0")
			Else
				Me.NoTelefone0 = Nothing
			End If
			If Not drLocal.Item("No_Telefone1") Is DBNull.Value Then
				Me.NoTelefone1 = drLocal.Item("No_Telefone1")
			Else
				Me.NoTelefone1 = Nothing
			End If
			If Not drLocal.Item("No_TipoConsulta0") Is DBNull.Value Then
				Me.NoTipoConsulta0 = drLocal.Item("No_TipoConsulta0")
			Else
				Me.NoTipoConsulta0 = Nothing
			End If
			If Not drLocal.Item("No_TipoConsulta1") Is DBNull.Value Then
				Me.NoTipoConsulta1 = drLocal.Item("No_TipoConsulta1")
			Else
				Me.NoTipoConsulta1 = Nothing
			End If
			If Not drLocal.Item("Tp_Consulta0") Is DBNull.Value Then
				Me.TpConsulta0 = drLocal.Item("Tp_Consulta0")
			Else
				Me.TpConsulta0 = String.Empty
			End If
			If Not drLocal.Item("Tp_Consulta1") Is DBNull.Value Then
				Me.TpConsulta1 = drLocal.Item("Tp_Consulta1")
			Else
				Me.TpConsulta1 = String.Empty
			End If
			If Not drLocal.Item("Tp_Operacao") Is DBNull.Value Then
				Me.TpOperacao = drLocal.Item("Tp_Operacao")
			Else
				Me.TpOperacao = Nothing
			End If
			If Not drLocal.Item("Vl_Cheque") Is DBNull.Value Then
				Me.VlCheque = drLocal.Item("Vl_Cheque")
			Else
				Me.VlCheque = Nothing
			End If
			If Not drLocal.Item("No_CheckSum") Is DBNull.Value Then
				' NoCheckSum is loaded here so that a later update can be checked against the
				' stored checksum in _validar.
				Me.NoCheckSum = drLocal.Item("No_CheckSum")
			Else
				Me.NoCheckSum = 0
			End If
		End If
		' The assignments above went through the setters and may have set the dirty flag; clearing
		' it here makes a freshly loaded object count as unchanged.
		_icFoiAtualizado = False
	Catch ex As Exception
		Throw ex
	Finally
		' The reader is closed on success and on error alike.
		If drLocal IsNot Nothing Then drLocal.Close()
	End Try
End Sub

Friend Sub _salvar()
	Try
		' Incluir and Alterar are taken at face value. Any other edit mode asks the database
		' whether a row with the current key exists and then updates or inserts. That check uses
		' the key held before _validar rewrites it from the CMC7.
		If Me.NoEdicaoObjeto = TipoEdicao.Incluir Then
			Me._incluir()
		ElseIf Me.NoEdicaoObjeto = TipoEdicao.Alterar Then
			Me._alterar()
		Else
			Dim _ConsultaChequeDAL As IConsultaChequeDAL = FabricaDeDados.FabricarConsultaChequeDAL()
			If _ConsultaChequeDAL._existe(Me.BDados, Me.CdAgencia, Me.CdBanco, Me.CdConta, Me.NmIdDocumento) Then
				Me._alterar()
			Else
				Me._incluir()
			End If
		End If
	Catch ex As Exception
		Throw ex
	End Try
End Sub

Friend Function _incluir() As Integer
	Try
		Dim _ConsultaChequeDAL As IConsultaChequeDAL = FabricaDeDados.FabricarConsultaChequeDAL()
		' Validation throws ErroValidacaoException on any rule failure, so nothing is written for
		' an invalid record.
		Me._validar()
		_ConsultaChequeDAL._incluir(Me.BDados, Me)
	Catch ex As Exception
		Throw ex
	End Try
End Function

Friend Function _alterar()
	Try
		' _validar comes first because it may rewrite bank, agency, document id and account from
		' the CMC7, and the reload in _registroFoiAlterado uses that key.
		Me._validar()
		Dim _ConsultaChequeDAL As IConsultaChequeDAL = FabricaDeDados.FabricarConsultaChequeDAL()
		' When the stored row already equals this object field by field, the update is skipped.
		If Me._registroFoiAlterado Then
			_ConsultaChequeDAL._alterar(Me.BDados, Me)
		End If
	Catch ex As Exception
		Throw ex
	End Try
End Function

Friend Sub _excluir()
	Try
		Dim _ConsultaChequeDAL As IConsultaChequeDAL = FabricaDeDados.FabricarConsultaChequeDAL()
		' Deletes by the four-part key alone; no validation runs.
		_ConsultaChequeDAL._excluir(Me.BDados, Me.CdAgencia, Me.CdBanco, Me.CdConta, Me.NmIdDocumento)
	Catch ex As Exception
		Throw ex
	End Try
End Sub

Friend Function _registroFoiAlterado() As Boolean
	' The clone carries this object's key, and _consultar overwrites its fields with the stored
	' row. If no row matches, the clone keeps this object's values, compares equal, and the update
	' is skipped. A key of 0 or empty makes _consultar throw here.
	Dim _ConsultaChequeBOVerificar As ConsultaChequeBO = Me._clonarObjeto
	_ConsultaChequeBOVerificar._consultar()
	Return Not Me._objetoEIgual(_ConsultaChequeBOVerificar)
End Function

Friend Function _clonarObjeto() As ConsultaChequeBO
	' The clone shares the same connection. Its setters run, so its dirty flag may be set until
	' _consultar clears it. Checksum, edit mode and syncing flag are not copied.
	Dim _ConsultaChequeBOClone As New ConsultaChequeBO(Me.BDados)
	With _ConsultaChequeBOClone
		.CdAgencia = Me.CdAgencia
		.CdBanco = Me.CdBanco
		.CdCgcCpf0 = Me.CdCgcCpf0
		.CdCgcCpf1 = Me.CdCgcCpf1
		.CdCmc7 = Me.CdCmc7
		.CdConta = Me.CdConta
		.CdTipo0 = Me.CdTipo0
		.CdTipo1 = Me.CdTipo1
		.DtConsulta = Me.DtConsulta
		.DtVencimento = Me.DtVencimento
		.FlConsultado = Me.FlConsultado
		.FlReceberCheque = Me.FlReceberCheque
		.HrConsulta = Me.HrConsulta
		.IcLiberadoComRestricoes = Me.IcLiberadoComRestricoes
		.IcSincronizado = Me.IcSincronizado
		.NmIdDocumento = Me.NmIdDocumento
		.NmResConsulta0 = Me.NmResConsulta0
		.NmResConsulta1 = Me.NmResConsulta1
		.NoDDD0 = Me.NoDDD0
		.NoDDD1 = Me.NoDDD1
		.NoDigitoDocumento = Me.NoDigitoDocumento
		.NoMaquina = Me.NoMaquina
		.NoTelefone0 = Me.NoTelefone0
		.NoTelefone1 = Me.NoTelefone1
		.NoTipoConsulta0 = Me.NoTipoConsulta0
		.NoTipoConsulta1 = Me.NoTipoConsulta1
		.TpConsulta0 = Me.TpConsulta0
		.TpConsulta1 = Me.TpConsulta1
		.TpOperacao = Me.TpOperacao
		.VlCheque = Me.VlCheque
	End With
	Return _ConsultaChequeBOClone
End Function

''' <summary>
''' Compares the same thirty data fields the clone copies and stops at the first difference;
''' checksum, edit mode and syncing flag are ignored, and strings use VB equality, so Nothing equals
''' an empty string.
''' </summary>
Friend Function _objetoEIgual(ConsultaChequeBO As ConsultaChequeBO) As Boolean
	With ConsultaChequeBO
		If Not .CdAgencia = Me.CdAgencia Then
			Return False
		ElseIf Not .CdBanco = Me.CdBanco Then
			Return False
		ElseIf Not .CdCgcCpf0 = Me.CdCgcCpf0 Then
			Return False
		ElseIf Not .CdCgcCpf1 = Me.CdCgcCpf1 Then
			Return False
		ElseIf Not .CdCmc7 = Me.CdCmc7 Then
			Return False
		ElseIf Not .CdConta = Me.CdConta Then
			Return False
		ElseIf Not .CdTipo0 = Me.CdTipo0 Then
			Return False
		ElseIf Not .CdTipo1 = Me.CdTipo1 Then
			Return False
		ElseIf Not .DtConsulta = Me.DtConsulta Then
			Return False
		ElseIf Not .DtVencimento = Me.DtVencimento Then
			Return False
		ElseIf Not .FlConsultado = Me.FlConsultado Then
			Return False
		ElseIf Not .FlReceberCheque = Me.FlReceberCheque Then
			Return False
		ElseIf Not .HrConsulta = Me.HrConsulta Then
			Return False
		ElseIf Not .IcLiberadoComRestricoes = Me.IcLiberadoComRestricoes Then
			Return False
		ElseIf Not .IcSincronizado = Me.IcSincronizado Then
			Return False
		ElseIf Not .NmIdDocumento = Me.NmIdDocumento Then
			Return False
		ElseIf Not .NmResConsulta0 = Me.NmResConsulta0 Then
			Return False
		ElseIf Not .NmResConsulta1 = Me.NmResConsulta1 Then
			Return False
		ElseIf Not .NoDDD0 = Me.NoDDD0 Then
			Return False
		ElseIf Not .NoDDD1 = Me.NoDDD1 Then
			Return False
		ElseIf Not .NoDigitoDocumento = Me.NoDigitoDocumento Then
			Return False
		ElseIf Not .NoMaquina = Me.NoMaquina Then
			Return False
		ElseIf Not .NoTelefone0 = Me.NoTelefone0 Then
			Return False
		ElseIf Not .NoTelefone1 = Me.NoTelefone1 Then
			Return False
		ElseIf Not .NoTipoConsulta0 = Me.NoTipoConsulta0 Then
			Return False
		ElseIf Not .NoTipoConsulta1 = Me.NoTipoConsulta1 Then
			Return False
		ElseIf Not .TpConsulta0 = Me.TpConsulta0 Then
			Return False
		ElseIf Not .TpConsulta1 = Me.TpConsulta1 Then
			Return False
		ElseIf Not .TpOperacao = Me.TpOperacao Then
			Return False
		ElseIf Not .VlCheque = Me.VlCheque Then
			Return False
		End If
	End With
	Return True
End Function

''' <summary>
''' Asks the DAL for an identifier over the current connection and returns it unchanged.
''' </summary>
Private Function _consultarIdentificadorConsultaCheque(ByRef dal As IConsultaChequeDAL) As Integer
	Return dal._consultarIdentificador(Me.BDados)
End Function

Private Sub _validar()
		Dim _ConsultaChequeDAL As IConsultaChequeDAL = FabricaDeDados.FabricarConsultaChequeDAL()
		Dim _listaErroValidacao As New List(Of ExceptionValidacaoVO)
		Dim _temErro As Boolean = False
		' Returns before any rule is checked, so a syncing object is saved without validation.
		If Me.IcSincronizando Then
			Exit Sub
		End If
		' Optimistic check for updates: the stored checksum for the current key must equal
		' NoCheckSum as loaded by _consultar, so a row changed in the database since it was read
		' fails here.
		If Me.NoEdicaoObjeto = TipoEdicao.Alterar Then
			Select Case _ConsultaChequeDAL._obterNoCheckSum(Me.BDados, Me.CdAgencia, Me.CdBanco, Me.CdConta, Me.NmIdDocumento)
				Case Me.NoCheckSum
				Case Else
					_listaErroValidacao.Add(New ExceptionValidacaoVO("CdConta", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
					_temErro = True
			End Select
		End If
		If Me.CdCmc7 = String.Empty Then
			_listaErroValidacao.Add(New ExceptionValidacaoVO("CdCmc7", "Obrigatório CdCmc7 na tabela Consulta Cheque"))
			_temErro = True
		Else
			' Key parts are cut from fixed positions of the CMC7: indexes 0–2 give the bank, 3–6
			' the agency, 11–16 the document id and 22–28 the account, so the string needs at
			' least 29 characters. Assigning a substring to an Integer property converts it, e.g.
			' a bank part "001" becomes 1.
			If Validador.CMC7.ValidarCMC7(Me.CdCmc7) Then
				Me.CdBanco = Me.CdCmc7.Substring(0, 3)
				Me.CdAgencia = Me.CdCmc7.Substring(3, 4)
				Me.NmIdDocumento = Me.CdCmc7.Substring(11, 6)
				Me.CdConta = Me.CdCmc7.Substring(22, 7)
				' Because the substrings go through the setters, a key that differs from the
				' current one marks the object as changed. An agency or bank part of all zeros
				' converts to 0 and is reported as missing.
				If Me.CdAgencia = Nothing OrElse Me.CdAgencia = Nothing Then
					_listaErroValidacao.Add(New ExceptionValidacaoVO("CdAgencia", "Obrigatório"))
					_temErro = True
				End If
				If Me.CdBanco = Nothing OrElse Me.CdBanco = Nothing Then
					_listaErroValidacao.Add(New ExceptionValidacaoVO("CdBanco", "Obrigatório"))
					_temErro = True
				End If
				' The account string is compared with the number 0, so it is converted to a number
				' and an all-zero account is rejected.
				If Me.CdConta = 0 Then
					_listaErroValidacao.Add(New ExceptionValidacaoVO("CdConta", "Obrigatório"))
					_temErro = True
				End If
				If Me.NmIdDocumento = String.Empty Then
					_listaErroValidacao.Add(New ExceptionValidacaoVO("NmIdDocumento", "Obrigatório"))
					_temErro = True
				End If
			Else
				_listaErroValidacao.Add(New ExceptionValidacaoVO("CdCmc7", "CdCmc7 na tabela Consulta Cheque é inválido"))
				_temErro = True
			End If

		End If


		' The remaining rules run whatever the CMC7 outcome, so one exception can report several
		' fields at once.
		If Me.NoDigitoDocumento = "" Then
			_listaErroValidacao.Add(New ExceptionValidacaoVO("CdCmc7", "obrigatório o NoDigitoDocumento informar o dígito do cheque"))
			_temErro = True
		End If

		' A cheque value of 0 counts as not informed.
		If Me.VlCheque = Nothing Then
			_listaErroValidacao.Add(New ExceptionValidacaoVO("CdCmc7", "obrigatório informar o VlCheque na tabela ConsultaCheque"))
			_temErro = True
		End If

		If Me.DtVencimento = Nothing Then
			_listaErroValidacao.Add(New ExceptionValidacaoVO("DtVencimento", "obrigatório informar o DtVencimento na tabela ConsultaCheque"))
			_temErro = True
		Else
			' Only the date part of now is used, so a due date of today passes and yesterday
			' fails.
			If Me.DtVencimento < Now.Date Then
				_listaErroValidacao.Add(New ExceptionValidacaoVO("DtVencimento", "Data de deposito do cheque deve ser maior que a  data atual na tabela ConsultaCheque"))
				_temErro = True
			End If
		End If

		' Only operation type 3 requires a second document: CdTipo1 of 1 checks CdCgcCpf1 as a
		' CPF, 2 checks it as a CNPJ, and any other value is an error.
		If Me.TpOperacao = 3 Then
			If Me.CdTipo1 = 1 Then
				If Not Validador.CPF.Validar(Me.CdCgcCpf1) Then
					_listaErroValidacao.Add(New ExceptionValidacaoVO("CdCgcCpf1", "O CPF informado é invalido na tabela ConsultaCheque"))
					_temErro = True
				End If
			ElseIf Me.CdTipo1 = 2 Then
				If Not Validador.CNPJ.Validar(Me.CdCgcCpf1) Then
					_listaErroValidacao.Add(New ExceptionValidacaoVO("CdCgcCpf1", "O CNPJ informado é invalido na tabela ConsultaCheque"))
					_temErro = True
				End If
			Else
				_listaErroValidacao.Add(New ExceptionValidacaoVO("CdTipo1", "Não foi informado o tipo de pessoa avalista do cheque na tabela ConsultaCheque"))
				_temErro = True
			End If
		End If

		' The first document is checked for every operation type: CdTipo0 must be 1 (CPF) or 2
		' (CNPJ), and CdCgcCpf0 must pass the matching validator.
		If Me.CdTipo0 = 1 Then
			If Not Validador.CPF.Validar(Me.CdCgcCpf0) Then
				_listaErroValidacao.Add(New ExceptionValidacaoVO("CdCgcCpf0", "O CPF informado é invalido na tabela ConsultaCheque"))
				_temErro = True
			End If
		ElseIf Me.CdTipo0 = 2 Then
			If Not Validador.CNPJ.Validar(Me.CdCgcCpf0) Then
				_listaErroValidacao.Add(New ExceptionValidacaoVO("CdCgcCpf0", "O CNPJ informado é invalido na tabela ConsultaCheque"))
				_temErro = True
			End If
		Else
			_listaErroValidacao.Add(New ExceptionValidacaoVO("CdTipo0", "Não foi informado o tipo de pessoa avalista do cheque na tabela ConsultaCheque"))
			_temErro = True
		End If


		' All collected errors go out together in one ErroValidacaoException whose message
		' includes the account.
		If _temErro Then
			Throw New ErroValidacaoException(String.Format("Erro na validação da ConsultaCheque {0}", Me.CdConta), Nothing, _listaErroValidacao)
		End If
	End Sub

	Friend Function _existe() As Boolean
		Dim _ConsultaChequeDAL As IConsultaChequeDAL = FabricaDeDados.FabricarConsultaChequeDAL()
		' Existence is tested on the same four-part key used by loading, deleting and the save
		' dispatch.
		Return _ConsultaChequeDAL._existe(Me.BDados, Me.CdAgencia, Me.CdBanco, Me.CdConta, Me.NmIdDocumento)
	End Function

End Class
