' Holds one TarefaIdentificacaoRFIDAutomacao record in memory, keyed by CdAutomacaoBomba,
' CdPessoaUsuaria and NoTarefaIdentificacaoRFIDAutomacao, and reads, saves and deletes it through
' the ITarefaIdentificacaoRFIDAutomacaoDAL built by FabricaDeDados. The data setters mark the
' object as changed only when a value differs, and _consultar clears that mark after loading.
' _salvar chooses insert or update from NoEdicaoObjeto or, when neither is set, from whether the
' key already exists. An insert first asks the DAL for a new identifier when none is set. An
' update runs _validar, which checks the required keys and, under ALTERACAO, the stored
' NoCheckSum, and is written only when a freshly read copy differs.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Excecoes
Imports BriviLio.Valor.Comum.Classes.VO

Public Class TarefaIdentificacaoRFIDAutomacaoBO

#Region "Atributos"
	Private _conexao As DbConnection
	Private _cdAutomacaoBomba As Integer
	Private _cdPessoaUsuaria As Integer
	Private _dsIdentificadorCartao As String
	Private _icConcluido As Boolean
	Private _noTarefa As Integer
	Private _noTarefaIdentificacaoRFIDAutomacao As Long
	Private _noCheckSum As Integer
	Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
	Private _icSincronizando As Boolean
	Private _BDados As BancoDeDados
	''' <summary>
	''' Dirty flag raised by the data setters when a value actually changes; FoiAtualizado reads it
	''' and _consultar sets it back to False after loading.
	''' </summary>
	Private _icFoiAtualizado As Boolean = False
#End Region

#Region "Construtor"
	''' <summary>
	''' cria um novo objeto de TarefaIdentificacaoRFIDAutomacao
	''' </summary>
	''' <param name="BDados">Conexão com o banco de dados</param>
	Friend Sub New(ByRef BDados As BancoDeDados)
		' Keeps the caller's BancoDeDados reference for every DAL call; DefinirBDados can replace
		' it later.
		_BDados = BDados
	End Sub

#End Region

#Region "Propriedades"
	''' <summary>
	''' atributo de mapeamento para o campo CdAutomacaoBomba
	''' </summary>
	''' <value>Código</value>
	Public Property CdAutomacaoBomba As Integer
		Get
			Return _cdAutomacaoBomba
		End Get
		Set(ByVal value As Integer)
			' Assigning the value already held leaves _icFoiAtualizado alone, so reloading
			' identical data does not count as an edit.
			If _cdAutomacaoBomba <> value Then
				_cdAutomacaoBomba = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' atributo de mapeamento para o campo CdPessoaUsuaria
	''' </summary>
	''' <value>Código</value>
	Public Property CdPessoaUsuaria As Integer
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
	''' atributo de mapeamento para o campo DsIdentificadorCartao
	''' </summary>
	''' <value>Código</value>
	Public Property DsIdentificadorCartao As String
		Get
			Return _dsIdentificadorCartao
		End Get
		Set(ByVal value As String)
			' VB string comparison treats Nothing and an empty string as equal, so switching
			' between them does not raise the dirty flag.
			If _dsIdentificadorCartao <> value Then
				_dsIdentificadorCartao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' atributo de mapeamento para o campo IcConcluido
	''' </summary>
	''' <value>Código</value>
	Public Property IcConcluido As Boolean
		Get
			Return _icConcluido
		End Get
		Set(ByVal value As Boolean)
			If _icConcluido <> value Then
				_icConcluido = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' atributo de mapeamento para o campo NoTarefa
	''' </summary>
	''' <value>Código</value>
	Public Property NoTarefa As Integer
		Get
			Return _noTarefa
		End Get
		Set(ByVal value As Integer)
			If _noTarefa <> value Then
				_noTarefa = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' atributo de mapeamento para o campo NoTarefaIdentificacaoRFIDAutomacao
	''' </summary>
	''' <value>Código</value>
	Public Property NoTarefaIdentificacaoRFIDAutomacao As Long
		Get
			Return _noTarefaIdentificacaoRFIDAutomacao
		End Get
		Set(ByVal value As Long)
			If _noTarefaIdentificacaoRFIDAutomacao <> value Then
				_noTarefaIdentificacaoRFIDAutomacao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' atributo de mapeamento para o campo NoCheckSum
	''' </summary>
	''' <value>Código</value>
	Public Property NoCheckSum As Integer
		Get
			Return _noCheckSum
		End Get
		Set(ByVal value As Integer)
			' Does not raise the dirty flag; _validar compares it with the stored value under
			' ALTERACAO to detect a stale read.
			_noCheckSum = value
		End Set
	End Property

	Public Property NoEdicaoObjeto As Enumerador.TipoEdicao
		Get
			Return _noEdicaoObjeto
		End Get
		Set(value As Enumerador.TipoEdicao)
			' Decides the path in _salvar and whether _validar runs the NoCheckSum comparison.
			_noEdicaoObjeto = value
		End Set
	End Property

	''' <summary>
	''' guarda o estado do flag se o objeto está sendo sincronizando
	''' </summary>
	''' <returns>True = está sincronizando</returns>
	Public Property IcSincronizando As Boolean
		Get
			Return _icSincronizando
		End Get
		Set(value As Boolean)
			' When True, _validar returns at once and skips every check.
			_icSincronizando = value
		End Set
	End Property

	Public ReadOnly Property BDados As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property


#End Region


#Region "Métodos"

	''' <summary>
	''' método para limpar os atributos do objeto
	''' </summary>
	Public Sub Limpar()
		' Writes the fields directly, so _icFoiAtualizado keeps its value; NoEdicaoObjeto,
		' IcSincronizando and BDados are not reset.
		_cdAutomacaoBomba = 0
		_cdPessoaUsuaria = 0
		_dsIdentificadorCartao = String.Empty
		_icConcluido = False
		_noTarefa = 0
		_noTarefaIdentificacaoRFIDAutomacao = 0
		_noCheckSum = 0
	End Sub

	Public Function FoiAtualizado() As Boolean
		Return _icFoiAtualizado
	End Function


	Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

	Friend Sub _consultar()
		' All three key fields must be non-zero, otherwise an exception is raised before any
		' database access.
		If Not CdAutomacaoBomba <> 0 OrElse Not CdPessoaUsuaria <> 0 OrElse NoTarefaIdentificacaoRFIDAutomacao = 0 Then
			Throw New Exception("Erro na consulta da TarefaIdentificacaoRFIDAutomacao, não foi informado o código para pesquisa")
		End If

		Dim it As ITarefaIdentificacaoRFIDAutomacaoDAL = FabricaDeDados.FabricarTarefaIdentificacaoRFIDAutomacaoDAL
		Dim dr As DbDataReader = Nothing
		Try
			' Passes the three key values; the remaining arguments are fixed values for the DAL's
			' other parameters.
			dr = it._consultar(BDados, CdAutomacaoBomba, CdPessoaUsuaria, "", -1, 0, NoTarefaIdentificacaoRFIDAutomacao)
			' Only the first row is used; with no row the object keeps its current values.
			If dr.Read Then
				' Each column goes through its property, with DBNull mapped to zero, False or an
				' empty string; the setters raise the dirty flag, which is cleared below.
				If Not dr("Cd_AutomacaoBomba") Is DBNull.Value Then CdAutomacaoBomba = dr("Cd_AutomacaoBomba") Else CdAutomacaoBomba = 0
				If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else CdPessoaUsuaria = 0
				If Not dr("Ds_IdentificadorCartao") Is DBNull.Value Then DsIdentificadorCartao = dr("Ds_IdentificadorCartao") Else DsIdentificadorCartao = String.Empty
				If Not dr("Ic_Concluido") Is DBNull.Value Then IcConcluido = dr("Ic_Concluido") Else IcConcluido = False
				If Not dr("No_Tarefa") Is DBNull.Value Then NoTarefa = dr("No_Tarefa") Else NoTarefa = 0
				If Not dr("No_TarefaIdentificacaoRFIDAutomacao") Is DBNull.Value Then NoTarefaIdentificacaoRFIDAutomacao = dr("No_TarefaIdentificacaoRFIDAutomacao") Else NoTarefaIdentificacaoRFIDAutomacao = 0
				If Not dr("No_CheckSum") Is DBNull.Value Then NoCheckSum = dr("No_CheckSum") Else NoCheckSum = 0
			End If
			' Cleared whether or not a row was found, so after a lookup the object always counts
			' as unchanged.
			_icFoiAtualizado = False
		Catch ex As Exception
			Throw ex
		Finally
			' Closes the reader on every exit, including when the lookup or a column conversion
			' throws.
			If Not dr Is Nothing Then dr.Close()
		End Try
	End Sub

	Friend Sub _salvar()
		Try
			If NoEdicaoObjeto = Enumerador.TipoEdicao.INCLUSAO Then
				_incluir()
			ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.ALTERACAO Then
				_alterar()
			Else
				' With no explicit mode, existence of the key decides; this route reaches _alterar
				' without ALTERACAO set, so _validar skips the NoCheckSum comparison.
				Dim it As ITarefaIdentificacaoRFIDAutomacaoDAL = FabricaDeDados.FabricarTarefaIdentificacaoRFIDAutomacaoDAL
				If it._existe(BDados, CdAutomacaoBomba, CdPessoaUsuaria, NoTarefaIdentificacaoRFIDAutomacao) Then
					_alterar()
				Else
					_incluir()
				End If
			End If
			Return
		Catch ex As Exception
			Throw ex
		End Try
	End Sub


	''' <summary>
	''' efetua a inclusão da TarefaIdentificacaoRFIDAutomacao no banco de dados
	''' </summary>
	Friend Function _incluir() As Integer
		Try
			Dim it As ITarefaIdentificacaoRFIDAutomacaoDAL = FabricaDeDados.FabricarTarefaIdentificacaoRFIDAutomacaoDAL
			' A zero identifier is replaced by one from the DAL before validation, because
			' _validar rejects zero; a non-zero value set by the caller is kept.
			If NoTarefaIdentificacaoRFIDAutomacao = 0 Then
				NoTarefaIdentificacaoRFIDAutomacao = _consultarIdentificadorTarefaIdentificacaoRFIDAutomacao(it)
			End If
			_validar()
			' Reached only after _validar passes, so a zero CdPessoaUsuaria or CdAutomacaoBomba
			' stops the insert.
			it._incluir(BDados, Me)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Efetua a alteração da TarefaIdentificacaoRFIDAutomacao
	''' </summary>
	Friend Function _alterar()
		Try
			_validar()
			Dim it As ITarefaIdentificacaoRFIDAutomacaoDAL = FabricaDeDados.FabricarTarefaIdentificacaoRFIDAutomacaoDAL
			' Skips the write when the stored row matches on every compared field.
			If _registroFoiAlterado() Then
				it._alterar(BDados, Me)
			End If
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Friend Sub _excluir()
		Try
			Dim itD As ITarefaIdentificacaoRFIDAutomacaoDAL = FabricaDeDados.FabricarTarefaIdentificacaoRFIDAutomacaoDAL
			' Deletes by the three key values only.
			itD._excluir(BDados, CdAutomacaoBomba, CdPessoaUsuaria, NoTarefaIdentificacaoRFIDAutomacao)

		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	Friend Function _registroFoiAlterado() As Boolean
		' Reloads a copy with the same key and compares it with this object; if the key is not
		' found the copy keeps the copied values, compares equal, and no update is sent.
		Dim obj As TarefaIdentificacaoRFIDAutomacaoBO = _clonarObjeto()
		obj._consultar()
		Return Not _objetoEIgual(obj)
	End Function

	''' <summary>
	''' The copy shares this object's BancoDeDados and takes all six data fields but not NoCheckSum.
	''' </summary>
	Friend Function _clonarObjeto() As TarefaIdentificacaoRFIDAutomacaoBO
		Dim obj As New TarefaIdentificacaoRFIDAutomacaoBO(BDados)
		With obj
			.CdAutomacaoBomba = Me.CdAutomacaoBomba
			.CdPessoaUsuaria = Me.CdPessoaUsuaria
			.DsIdentificadorCartao = Me.DsIdentificadorCartao
			.IcConcluido = Me.IcConcluido
			.NoTarefa = Me.NoTarefa
			.NoTarefaIdentificacaoRFIDAutomacao = Me.NoTarefaIdentificacaoRFIDAutomacao
		End With
		Return obj
	End Function

	''' <summary>
	''' Checks the same six fields and returns False at the first difference.
	''' </summary>
	Friend Function _objetoEIgual(ByVal TarefaIdentificacaoRFIDAutomacaoBO As TarefaIdentificacaoRFIDAutomacaoBO) As Boolean
		With TarefaIdentificacaoRFIDAutomacaoBO
			If .CdAutomacaoBomba <> CdAutomacaoBomba Then Return False
			If .CdPessoaUsuaria <> CdPessoaUsuaria Then Return False
			If .DsIdentificadorCartao <> DsIdentificadorCartao Then Return False
			If .IcConcluido <> IcConcluido Then Return False
			If .NoTarefa <> NoTarefa Then Return False
			If .NoTarefaIdentificacaoRFIDAutomacao <> NoTarefaIdentificacaoRFIDAutomacao Then Return False
			Return True
		End With
	End Function


	Private Function _consultarIdentificadorTarefaIdentificacaoRFIDAutomacao(ByRef dal As ITarefaIdentificacaoRFIDAutomacaoDAL) As Integer
		' CInt narrows the DAL value to Integer and raises OverflowException if it falls outside
		' that range; the caller then stores it in a Long property.
		Return CInt(dal._consultarIdentificador(BDados))
	End Function

	Private Sub _validar()
		Dim dal As ITarefaIdentificacaoRFIDAutomacaoDAL = FabricaDeDados.FabricarTarefaIdentificacaoRFIDAutomacaoDAL
		Dim listaErr As New List(Of ExceptionValidacaoVO)
		Dim achouErro As Boolean = False
		Dim noCheckSumTemp As Integer

		If IcSincronizando Then
			Exit Sub
		End If

		' Stale-read check: the stored NoCheckSum must equal the one loaded by _consultar; for
		' example, loaded 3 but stored 4 adds the error.
		If NoEdicaoObjeto = Enumerador.TipoEdicao.ALTERACAO Then
			'preposição lógica, valida
			noCheckSumTemp = dal._obterNoCheckSum(BDados, CdAutomacaoBomba, CdPessoaUsuaria, NoTarefaIdentificacaoRFIDAutomacao)
			If noCheckSumTemp <> NoCheckSum Then
				listaErr.Add(New ExceptionValidacaoVO("CdTarefaIdentificacaoRFIDAutomacao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
				achouErro = True
			End If
		End If
		' Errors are gathered so one ErroValidacaoException carries every failed field.
		If CdPessoaUsuaria = 0 Then listaErr.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório")) : achouErro = True
		If NoTarefaIdentificacaoRFIDAutomacao = 0 Then listaErr.Add(New ExceptionValidacaoVO("NoTarefaIdentificacaoRFIDAutomacao", "Obrigatório")) : achouErro = True
		If CdAutomacaoBomba = 0 Then listaErr.Add(New ExceptionValidacaoVO("CdAutomacaoBomba", "Obrigatório")) : achouErro = True

		If achouErro = True Then
			' The message is built from CdPessoaUsuaria; the failed fields are listed in listaErr.
			Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdPessoaUsuaria.ToString), Nothing, listaErr)
		End If

	End Sub

#End Region

End Class
