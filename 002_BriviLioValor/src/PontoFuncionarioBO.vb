''' <summary>
''' Holds one time-clock day for an employee, keyed by the trio CdFuncionario, CdPessoaUsuaria and
''' DtPonto, and persists it through the IPontoFuncionarioDAL from FabricaDeDados. The entry and
''' exit times and minute totals are carried as given; nothing here derives one from another.
''' _consultar fills the properties from the stored row and clears the change flag, and _salvar
''' picks insert or update from NoEdicaoObjeto or, failing that, from whether the key exists. Writes
''' pass _validar, which checks the stored NoCheckSum in update mode and the three required keys.
''' Updates are sent only when a freshly loaded clone differs from this object.
''' </summary>
Public Class PontoFuncionarioBO
	Dim _cdFuncionario As Integer
	Dim _cdPessoaUsuaria As Integer
	''' <summary>
	''' Date fields use Nothing, the default Date value, to mean unset, and DBNull columns load as
	''' that same value.
	''' </summary>
	Dim _dtEntrada1 As Date
	Dim _dtEntrada2 As Date
	Dim _dtPonto As Date
	Dim _dtSaida1 As Date
	Dim _dtSaida2 As Date
	Dim _icSincronizado As Boolean
	Dim _noProximoAndamento As Byte
	Dim _qtMinutosDevidosNaEscala As Integer
	Dim _qtMinutosIntervaloDiluido As Integer
	Dim _qtMinutosPermanenciaEmpresa As Integer
	Dim _qtMinutosTrabalhado As Integer
	Dim _qtSaldoParaBancoHoras As Integer
	Dim _noCheckSum As Integer
	Dim _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
	Dim _icSincronizando As Boolean
	Dim _BDados As BancoDeDados
	''' <summary>
	''' Starts False; the setter of each of the fourteen data properties sets it when given a
	''' different value, and only _consultar clears it. NoCheckSum, NoEdicaoObjeto and
	''' IcSincronizando leave it alone.
	''' </summary>
	Dim _icFoiAtualizado As Boolean = Nothing
	Dim _idConexaoCarregada As Integer
	Friend Sub New(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub
	Public Property CdFuncionario() As Integer
		Get
			Return _cdFuncionario
		End Get
		Set(value As Integer)
			If _cdFuncionario <> value Then
				_cdFuncionario = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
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
	Public Property DtEntrada1() As Date
		Get
			Return _dtEntrada1
		End Get
		Set(value As Date)
			If _dtEntrada1 <> value Then
				_dtEntrada1 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property DtEntrada2() As Date
		Get
			Return _dtEntrada2
		End Get
		Set(value As Date)
			If _dtEntrada2 <> value Then
				_dtEntrada2 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property DtPonto() As Date
		Get
			Return _dtPonto
		End Get
		Set(value As Date)
			If _dtPonto <> value Then
				_dtPonto = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property DtSaida1() As Date
		Get
			Return _dtSaida1
		End Get
		Set(value As Date)
			If _dtSaida1 <> value Then
				_dtSaida1 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property DtSaida2() As Date
		Get
			Return _dtSaida2
		End Get
		Set(value As Date)
			If _dtSaida2 <> value Then
				_dtSaida2 = value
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
	Public Property NoProximoAndamento() As Byte
		Get
			Return _noProximoAndamento
		End Get
		Set(value As Byte)
			If _noProximoAndamento <> value Then
				_noProximoAndamento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property QtMinutosDevidosNaEscala() As Integer
		Get
			Return _qtMinutosDevidosNaEscala
		End Get
		Set(value As Integer)
			If _qtMinutosDevidosNaEscala <> value Then
				_qtMinutosDevidosNaEscala = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property QtMinutosIntervaloDiluido() As Integer
		Get
			Return _qtMinutosIntervaloDiluido
		End Get
		Set(value As Integer)
			If _qtMinutosIntervaloDiluido <> value Then
				_qtMinutosIntervaloDiluido = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property QtMinutosPermanenciaEmpresa() As Integer
		Get
			Return _qtMinutosPermanenciaEmpresa
		End Get
		Set(value As Integer)
			If _qtMinutosPermanenciaEmpresa <> value Then
				_qtMinutosPermanenciaEmpresa = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property QtMinutosTrabalhado() As Integer
		Get
			Return _qtMinutosTrabalhado
		End Get
		Set(value As Integer)
			If _qtMinutosTrabalhado <> value Then
				_qtMinutosTrabalhado = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property QtSaldoParaBancoHoras() As Integer
		Get
			Return _qtSaldoParaBancoHoras
		End Get
		Set(value As Integer)
			If _qtSaldoParaBancoHoras <> value Then
				_qtSaldoParaBancoHoras = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property NoCheckSum() As Integer
		Get
			Return _noCheckSum
		End Get
		Set(value As Integer)
			_noCheckSum = value
		End Set
	End Property
	Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
		Get
			Return _noEdicaoObjeto
		End Get
		Set(value As Comum.Enumerador.TipoEdicao)
			_noEdicaoObjeto = value
		End Set
	End Property
	Public Property IcSincronizando() As Boolean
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
	''' Resets all fourteen data fields and NoCheckSum through the backing fields, so FoiAtualizado
	''' keeps its last answer; NoEdicaoObjeto, IcSincronizando and BDados are kept.
	''' </summary>
	Public Sub Limpar()
		_cdFuncionario = Nothing
		_cdPessoaUsuaria = Nothing
		_dtEntrada1 = Nothing
		_dtEntrada2 = Nothing
		_dtPonto = Nothing
		_dtSaida1 = Nothing
		_dtSaida2 = Nothing
		_icSincronizado = Nothing
		_noProximoAndamento = Nothing
		_qtMinutosDevidosNaEscala = Nothing
		_qtMinutosIntervaloDiluido = Nothing
		_qtMinutosPermanenciaEmpresa = Nothing
		_qtMinutosTrabalhado = Nothing
		_qtSaldoParaBancoHoras = Nothing
		_noCheckSum = Nothing
	End Sub
	Public Function FoiAtualizado() As Boolean
		Return _icFoiAtualizado
	End Function
	Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub
	Friend Sub _consultar()
		' All three key parts are required: a 0 code or a DtPonto equal to the default Date stops
		' the lookup before the DAL is called. Because _registroFoiAlterado runs this on a clone,
		' the same rule holds for every update check.
		If Me.CdFuncionario = 0 OrElse Me.CdPessoaUsuaria = 0 OrElse Me.DtPonto = Nothing Then
			Throw New Exception("Erro na consulta da PontoFuncionario, não foi informado o código para pesquisa")
		End If

		Dim DAL As IPontoFuncionarioDAL = FabricaDeDados.FabricarPontoFuncionarioDAL
		Dim dr As Common.DbDataReader = Nothing
		Try
			dr = DAL._consultar(BDados, Me.CdFuncionario, Me.CdPessoaUsuaria, Me.DtPonto)
			' Only the first row is read; with no row the properties keep their values, but the
			' flag is still cleared below.
			If dr.Read Then
				If dr("Cd_Funcionario") IsNot DBNull.Value Then
					Me.CdFuncionario = dr("Cd_Funcionario")
				Else
					Me.CdFuncionario = Nothing
				End If
				If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
					Me.CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
				Else
					Me.CdPessoaUsuaria = Nothing
				End If
				If dr("Dt_Entrada1") IsNot DBNull.Value Then
					Me.DtEntrada1 = dr("Dt_Entrada1")
				Else
					Me.DtEntrada1 = Nothing
				End If
				If dr("Dt_Entrada2") IsNot DBNull.Value Then
					Me.DtEntrada2 = dr("Dt_Entrada2")
				Else
					Me.DtEntrada2 = Nothing
				End If
				If dr("Dt_Ponto") IsNot DBNull.Value Then
					Me.DtPonto = dr("Dt_Ponto")
				Else
					Me.DtPonto = Nothing
				End If
				If dr("Dt_Saida1") IsNot DBNull.Value Then
					Me.DtSaida1 = dr("Dt_Saida1")
				Else
					Me.DtSaida1 = Nothing
				End If
				If dr("Dt_Saida2") IsNot DBNull.Value Then
					Me.DtSaida2 = dr("Dt_Saida2")
				Else
					Me.DtSaida2 = Nothing
				End If
				If dr("Ic_Sincronizado") IsNot DBNull.Value Then
					Me.IcSincronizado = dr("Ic_Sincronizado")
				Else
					Me.IcSincronizado = Nothing
				End If
				If dr("No_ProximoAndamento") IsNot DBNull.Value Then
					Me.NoProximoAndamento = dr("No_ProximoAndamento")
				Else
					Me.NoProximoAndamento = Nothing
				End If
				If dr("Qt_MinutosDevidosNaEscala") IsNot DBNull.Value Then
					Me.QtMinutosDevidosNaEscala = dr("Qt_MinutosDevidosNaEscala")
				Else
					Me.QtMinutosDevidosNaEscala = Nothing
				End If
				If dr("Qt_MinutosIntervaloDiluido") IsNot DBNull.Value Then
					Me.QtMinutosIntervaloDiluido = dr("Qt_MinutosIntervaloDiluido")
				Else
					Me.QtMinutosIntervaloDiluido = Nothing
				End If
				If dr("Qt_MinutosPermanenciaEmpresa") IsNot DBNull.Value Then
					Me.QtMinutosPermanenciaEmpresa = dr("Qt_MinutosPermanenciaEmpresa")
				Else
					Me.QtMinutosPermanenciaEmpresa = Nothing
				End If
				If dr("Qt_MinutosTrabalhado") IsNot DBNull.Value Then
					Me.QtMinutosTrabalhado = dr("Qt_MinutosTrabalhado")
				Else
					Me.QtMinutosTrabalhado = Nothing
				End If
				If dr("Qt_SaldoParaBancoHoras") IsNot DBNull.Value Then
					Me.QtSaldoParaBancoHoras = dr("Qt_SaldoParaBancoHoras")
				Else
					Me.QtSaldoParaBancoHoras = Nothing
				End If
				If dr("No_CheckSum") IsNot DBNull.Value Then
					Me.NoCheckSum = dr("No_CheckSum")
				Else
					Me.NoCheckSum = 0
				End If
			End If
			' The assignments above go through the setters and may have raised the flag, so
			' clearing it afterwards makes a freshly loaded object report FoiAtualizado as False.
			_icFoiAtualizado = False
		Catch ex As Exception
			Throw ex
		Finally
			' dr is still Nothing when the DAL call itself throws, so the reader is closed only
			' when one was obtained.
			If Not dr Is Nothing Then
				dr.Close()
			End If
		End Try
	End Sub
	Friend Sub _salvar()
		Try
			If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluindo Then
				_incluir()
			ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
				_alterar()
			Else
				Dim DAL As IPontoFuncionarioDAL = FabricaDeDados.FabricarPontoFuncionarioDAL
				' Neither mode is set: an existing row for the three-part key means update,
				' otherwise insert. NoEdicaoObjeto is not Alterando on this path, so _validar
				' skips the checksum test but still enforces the required keys.
				If DAL._existe(BDados, Me.CdFuncionario, Me.CdPessoaUsuaria, Me.DtPonto) Then
					_alterar()
				Else
					_incluir()
				End If
			End If
		Catch ex As Exception
			Throw ex
		End Try
	End Sub
	Friend Function _incluir() As Integer
		Try
			Dim DAL = FabricaDeDados.FabricarPontoFuncionarioDAL
			' On insert, _validar checks only the required keys, and nothing at all when
			' IcSincronizando is set.
			_validar()
			DAL._incluir(BDados, (Me))
		Catch ex As Exception
			Throw ex
		End Try
	End Function
	Friend Function _alterar()
		Try
			' Validation comes first, so a stale checksum or a missing key is rejected even when
			' the stored row would not change.
			_validar()
			Dim DAL = FabricaDeDados.FabricarPontoFuncionarioDAL
			If _registroFoiAlterado() Then
				DAL._alterar(BDados, (Me))
			End If
		Catch ex As Exception
			Throw ex
		End Try
	End Function
	Friend Sub _excluir()
		Try
			Dim DAL As IPontoFuncionarioDAL = FabricaDeDados.FabricarPontoFuncionarioDAL
			' Deletion goes straight to the DAL with the three-part key; no validation or
			' existence check runs here.
			DAL._excluir(BDados, Me.CdFuncionario, Me.CdPessoaUsuaria, Me.DtPonto)
		Catch ex As Exception
			Throw (ex)
		End Try
	End Sub
	Friend Function _registroFoiAlterado() As Boolean
		' The clone is loaded by the same key, so it ends up holding the stored row; with no
		' stored row it keeps the copied values, compares equal and no update is sent. Example:
		' only DtSaida2 moved from 17:00 to 18:00 in memory, the clone loads 17:00, the comparison
		' fails on DtSaida2 and _alterar writes.
		Dim objOriginal As PontoFuncionarioBO = _clonarObjeto()
		objOriginal._consultar()
		Return Not _objetoEIgual(objOriginal)
	End Function
	Friend Function _clonarObjeto() As PontoFuncionarioBO

		' Copies every property that _objetoEIgual compares; NoCheckSum, NoEdicaoObjeto and
		' IcSincronizando stay at their defaults in the clone, which shares this BDados.
		Dim Ent As New PontoFuncionarioBO(BDados)
		With Ent
			.CdFuncionario = Me.CdFuncionario
			.CdPessoaUsuaria = Me.CdPessoaUsuaria
			.DtEntrada1 = Me.DtEntrada1
			.DtEntrada2 = Me.DtEntrada2
			.DtPonto = Me.DtPonto
			.DtSaida1 = Me.DtSaida1
			.DtSaida2 = Me.DtSaida2
			.IcSincronizado = Me.IcSincronizado
			.NoProximoAndamento = Me.NoProximoAndamento
			.QtMinutosDevidosNaEscala = Me.QtMinutosDevidosNaEscala
			.QtMinutosIntervaloDiluido = Me.QtMinutosIntervaloDiluido
			.QtMinutosPermanenciaEmpresa = Me.QtMinutosPermanenciaEmpresa
			.QtMinutosTrabalhado = Me.QtMinutosTrabalhado
			.QtSaldoParaBancoHoras = Me.QtSaldoParaBancoHoras

		End With
		Return Ent
	End Function
	Friend Function _objetoEIgual(PontoFuncionarioBO As PontoFuncionarioBO) As Boolean
		' Returns False at the first difference found, in the order below; Date values are
		' compared to the tick, and NoCheckSum is not compared at all.
		With PontoFuncionarioBO
			If .CdFuncionario <> Me.CdFuncionario Then
				Return False
			ElseIf .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
				Return False
			ElseIf .DtEntrada1 <> Me.DtEntrada1 Then
				Return False
			ElseIf .DtEntrada2 <> Me.DtEntrada2 Then
				Return False
			ElseIf .DtPonto <> Me.DtPonto Then
				Return False
			ElseIf .DtSaida1 <> Me.DtSaida1 Then
				Return False
			ElseIf .DtSaida2 <> Me.DtSaida2 Then
				Return False
			ElseIf .IcSincronizado <> Me.IcSincronizado Then
				Return False
			ElseIf .NoProximoAndamento <> Me.NoProximoAndamento Then
				Return False
			ElseIf .QtMinutosDevidosNaEscala <> Me.QtMinutosDevidosNaEscala Then
				Return False
			ElseIf .QtMinutosIntervaloDiluido <> Me.QtMinutosIntervaloDiluido Then
				Return False
			ElseIf .QtMinutosPermanenciaEmpresa <> Me.QtMinutosPermanenciaEmpresa Then
				Return False
			ElseIf .QtMinutosTrabalhado <> Me.QtMinutosTrabalhado Then
				Return False
			ElseIf .QtSaldoParaBancoHoras <> Me.QtSaldoParaBancoHoras Then
				Return False
			End If
		End With
		Return True
	End Function
	Private Function _consultarIdentificadorPontoFuncionario(ByRef dal As IPontoFuncionarioDAL) As Integer
		Return dal._consultarIdentificador(BDados)
	End Function
	Private Sub _validar()
		Dim DAL As IPontoFuncionarioDAL = FabricaDeDados.FabricarPontoFuncionarioDAL
		Dim listErros As New List(Of ExceptionValidacaoVO)
		Dim icErro As Boolean = False
		' An object marked as synchronizing skips the checksum test and the required-key checks
		' alike.
		If Me.IcSincronizando Then
			Exit Sub
		End If
		If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
			' Example: the last load gave NoCheckSum 12 and the store now returns 15 for the same
			' key; 15 <> 12 records an error under CdFuncionario, and the checks below still run,
			' so every problem lands in one exception.
			Dim NoCheckSumAtual As Integer = DAL._obterNoCheckSum(BDados, Me.CdFuncionario, Me.CdPessoaUsuaria, Me.DtPonto)
			If NoCheckSumAtual <> Me.NoCheckSum Then
				listErros.Add(New ExceptionValidacaoVO("CdFuncionario", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
				icErro = True
			End If
		End If
		' Errors accumulate instead of throwing one by one: with CdFuncionario 0 and DtPonto
		' unset, both entries are collected and raised together below.
		If Me.CdPessoaUsuaria = 0 Then
			listErros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
			icErro = True
		End If
		If Me.CdFuncionario = 0 Then
			listErros.Add(New ExceptionValidacaoVO("CdFuncionario", "Obrigatório"))
			icErro = True
		End If

		' A DtPonto never assigned, or loaded from DBNull, equals the default Date and fails this
		' check.
		If Me.DtPonto = Nothing Then
			listErros.Add(New ExceptionValidacaoVO("DtPonto", "Obrigatório"))
			icErro = True
		End If
		If icErro = True Then
			' The message names only CdFuncionario, while listErros carries each field-level error
			' for the caller.
			Throw New ErroValidacaoException(String.Format("Erro na validação da Ponto Funcionário {0}", Me.CdFuncionario.ToString), Nothing, listErros)
		End If
	End Sub
End Class
