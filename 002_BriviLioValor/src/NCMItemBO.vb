Option Strict On
Option Explicit On

Imports BriviLio.Valor.Comum

''' <summary>	
''' Classe de negócio para o objeto NCMItem
''' </summary>
Public Class NCMItemBO

#Region "PROPRIEDADES"
	''' <summary>
	''' The four codes together identify a record; each setter flags the object as changed only
	''' when the value really differs.
	''' </summary>
	Public Property CdNCMCapitulo As Integer
	Get
		Return _cdNCMCapitulo
	End Get
	Set (value As Integer)
		If Not _cdNCMCapitulo = value
			_cdNCMCapitulo = value
			_icFoiAtualizado = True
		End If
	End Set
	End Property
	Private _cdNCMCapitulo As Integer

	Public Property CdNCMItem As Integer
	Get
		Return _cdNCMItem
	End Get
	Set (value As Integer)
		If Not _cdNCMItem = value
			_cdNCMItem = value
			_icFoiAtualizado = True
		End If
	End Set
	End Property
	Private _cdNCMItem As Integer

	Public Property CdNCMPosicao As Integer
	Get
		Return _cdNCMPosicao
	End Get
	Set (value As Integer)
		If Not _cdNCMPosicao = value
			_cdNCMPosicao = value
			_icFoiAtualizado = True
		End If
	End Set
	End Property
	Private _cdNCMPosicao As Integer

	Public Property CdNCMSubPosicao As Integer
	Get
		Return _cdNCMSubPosicao
	End Get
	Set (value As Integer)
		If Not _cdNCMSubPosicao = value
			_cdNCMSubPosicao = value
			_icFoiAtualizado = True
		End If
	End Set
	End Property
	Private _cdNCMSubPosicao As Integer

	Public Property IcSincronizado As Boolean
	Get
		Return _icSincronizado
	End Get
	Set (value As Boolean)
		If Not _icSincronizado = value
			_icSincronizado = value
			_icFoiAtualizado = True
		End If
	End Set
	End Property
	Private _icSincronizado As Boolean

	''' <summary>
	''' Outside change tracking: setting the checksum never flags the object, and _objetoEIgual
	''' does not compare it.
	''' </summary>
	Public Property NoCheckSum As Integer
	Get
		Return _noCheckSum
	End Get
	Set (value As Integer)
		_noCheckSum = value
	End Set
	End Property
	Private _noCheckSum As Integer

	Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
	Get
		Return _noEdicaoObjeto
	End Get
	Set (value As Comum.Enumerador.TipoEdicao)
		_noEdicaoObjeto = value
	End Set
	End Property
	Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao

''' <summary>
''' While true, _validar returns at once and business rules are skipped on insert and update.
''' </summary>
Public Property IcSincronizando As Boolean
	Get
		Return _icSincronizando
	End Get
	Set(value As Boolean)
		_icSincronizando = value
	End Set
End Property
Private _icSincronizando As Boolean

Public ReadOnly Property BDados As BancoDeDados
	Get
		Return _BDados
	End Get
End Property
Private _BDados As BancoDeDados

''' <summary>
''' Limpa todos os dados do objeto
''' </summary>
Public Sub Limpar()
	' Clears the backing fields directly so the change flag keeps its value; every field
	' becomes 0 or False.
	_cdNCMCapitulo = Nothing
	_cdNCMItem = Nothing
	_cdNCMPosicao = Nothing
	_cdNCMSubPosicao = Nothing
	_icSincronizado = Nothing
	_noCheckSum = Nothing
End Sub

''' <summary>
''' Verifica se foram aplicadas alterações nos atributos do objeto
''' </summary>
''' <returns>True se houveram alterações</returns>
Public Function FoiAtualizado() As Boolean
	Return _icFoiAtualizado
End Function
Private _icFoiAtualizado As Boolean

Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
	_BDados = BDados
End Sub

''' <summary>
''' Only code in this assembly can create instances; clones share this database handle.
''' </summary>
Friend Sub New(ByRef BDados As BancoDeDados)
	_BDados = BDados
End Sub

#End Region

#Region "MÉTODOS"
''' <summary>
''' Carrega um objeto NCMItem a partir de uma instrução SQL
''' </summary>
''' <remarks>Propriedades obrigatórias para a consulta: [DROP-DOWN]</remarks>
Friend Sub _consultar()
	' Throws only when all four codes are -1; if any one is set, the query runs with the
	' others as they are.
	If Me.CdNCMCapitulo = -1 AndAlso Me.CdNCMItem = -1 AndAlso Me.CdNCMPosicao = -1 AndAlso Me.CdNCMSubPosicao = -1 Then
		Throw New Exception("Erro na consulta da NCMItem, não foi informado o código para pesquisa")
	End If

	Dim NCMItemDAL As INCMItemDAL = FabricaDeDados.FabricarNCMItemDAL()
	Dim dr As Common.DbDataReader = Nothing

	Try
		dr = NCMItemDAL._consultar(Me.BDados, Me.CdNCMCapitulo, Me.CdNCMItem, Me.CdNCMPosicao, Me.CdNCMSubPosicao)

		' With no matching row the fields keep their earlier values.
		If dr.Read() Then
			' A NULL column becomes 0 or False, the defaults of these value types.
			If Not DBNull.Value Is dr("Cd_NCMCapitulo") Then Me.CdNCMCapitulo = CType(dr("Cd_NCMCapitulo"), Integer) Else Me.CdNCMCapitulo = Nothing
			If Not DBNull.Value Is dr("Cd_NCMItem") Then Me.CdNCMItem = CType(dr("Cd_NCMItem"), Integer) Else Me.CdNCMItem = Nothing
			If Not DBNull.Value Is dr("Cd_NCMPosicao") Then Me.CdNCMPosicao = CType(dr("Cd_NCMPosicao"), Integer) Else Me.CdNCMPosicao = Nothing
			If Not DBNull.Value Is dr("Cd_NCMSubPosicao") Then Me.CdNCMSubPosicao = CType(dr("Cd_NCMSubPosicao"), Integer) Else Me.CdNCMSubPosicao = Nothing
			If Not DBNull.Value Is dr("Ic_Sincronizado") Then Me.IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean) Else Me.IcSincronizado = Nothing
			If Not DBNull.Value Is dr("No_CheckSum") Then Me.NoCheckSum = CType(dr("No_CheckSum"), Integer) Else Me.NoCheckSum = 0
		End If

		' Cleared after loading because the setters raised it; a loaded object reports no
		' changes even when no row was found.
		_icFoiAtualizado = False
	Catch ex As Exception
		Throw ex
	Finally
		' Runs on success and on failure; dr is Nothing if the query call threw.
		If (dr IsNot Nothing) Then dr.Close()
	End Try
End Sub

''' <summary>
''' Envia as alterações do objeto para a base de dados, decidindo se serão aplicadas com INCLUI ou ALTERA
''' </summary>
Friend Sub _salvar()
	Try
		' Explicit edit mode decides first; otherwise the existence of the four-part key
		' chooses update or insert.
		If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.IncluindoRegistro Then
			Me._incluir()
		ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.AlterandoRegistro Then
			Me._alterar()
		Else
			Dim NCMItemDAL As INCMItemDAL = FabricaDeDados.FabricarNCMItemDAL()
			If NCMItemDAL._existe(Me.BDados, Me.CdNCMCapitulo, Me.CdNCMItem, Me.CdNCMPosicao, Me.CdNCMSubPosicao) Then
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
''' Efetua a inclusão de um registro para o objeto
''' </summary>
Friend Function _incluir() As Integer
	Try
		Dim NCMItemDAL As INCMItemDAL = FabricaDeDados.FabricarNCMItemDAL()

		' Validation precedes the insert, so a validation error leaves the table untouched.
		Me._validar()

		NCMItemDAL._incluir(Me.BDados,Me)

	Catch ex As Exception
		Throw ex
	End Try
End Function

Friend Function _alterar() As Object
	Try
		Me._validar()

		Dim NCMItemDAL As INCMItemDAL = FabricaDeDados.FabricarNCMItemDAL()
		' The update is sent only when the stored row differs in one of the four codes or
		' IcSincronizado.
		If Me._registroFoiAlterado() Then
			NCMItemDAL._alterar(Me.BDados,Me)
		End If

	Catch ex As Exception
		Throw ex
	End Try
End Function
''' <summary>
''' Efetua a exclusão do registro de um objeto
''' </summary>
Friend Sub _excluir()
	Try
		Dim NCMItemDAL As INCMItemDAL = FabricaDeDados.FabricarNCMItemDAL()
			
		' Deletes by the four-part key alone, without validation.
		NCMItemDAL._excluir(Me.BDados, Me.CdNCMCapitulo, Me.CdNCMItem, Me.CdNCMPosicao, Me.CdNCMSubPosicao)

	Catch ex As Exception
		Throw ex
	End Try
End Sub

''' <summary>
''' Verifica se um objeto foi alterado, comparando-o com seu registro de mesmo identificador existente no banco de dados
''' </summary>
''' <returns>True se o registro sofreu alguma alteração</returns>
Friend Function _registroFoiAlterado() As Boolean
	' The clone keeps the key and is then overwritten by the stored row; when no row exists it
	' keeps the copied values and the result is False.
	Dim objetoAntigo As NCMItemBO = Me._clonarObjeto()
	objetoAntigo._consultar()
	Return Not Me._objetoEIgual(objetoAntigo)
End Function

''' <summary>
''' Clona o objeto para uma cópia independente
''' </summary>
''' <returns>Retorna a cópia do objeto</returns>
Friend Function _clonarObjeto() As NCMItemBO
	' Copies only the compared fields; checksum, edit mode and IcSincronizando stay at their
	' defaults.
	Dim objetoClone As NCMItemBO = New NCMItemBO(Me.BDados) With {
		.CdNCMCapitulo = Me.CdNCMCapitulo, 	
		.CdNCMItem = Me.CdNCMItem, 	
		.CdNCMPosicao = Me.CdNCMPosicao, 	
		.CdNCMSubPosicao = Me.CdNCMSubPosicao, 	
		.IcSincronizado = Me.IcSincronizado 
	}

	Return objetoClone
End Function

''' <summary>
''' Verifica se um objeto é igual a outra 
''' </summary>
''' <returns>True se o objeto é igual ao passado por parâmetro</returns>
Friend Function _objetoEIgual(NCMItemBO As NCMItemBO) As Boolean
	With NCMItemBO
		' Fields are compared one by one and the first difference returns False; NoCheckSum is
		' never compared.
		If Not .CdNCMCapitulo = Me.CdNCMCapitulo Then Return False
		If Not .CdNCMItem = Me.CdNCMItem Then Return False
		If Not .CdNCMPosicao = Me.CdNCMPosicao Then Return False
		If Not .CdNCMSubPosicao = Me.CdNCMSubPosicao Then Return False
		If Not .IcSincronizado = Me.IcSincronizado Then Return False
	End With

	Return True
End Function

''' <summary>
''' Consulta o identificador deste objeto
''' </summary>
''' <param name="dal">objeto de persistência</param>
''' <returns>O identificador do objeto</returns>
Private Function _consultarIdentificadorNCMItem(ByRef dal As INCMItemDAL) As Integer
	Return dal._consultarIdentificador(Me.BDados)
End Function

''' <summary>
''' Valida as regras de negócio do objeto
''' </summary>	
Private Sub _validar()
	Dim NCMItemDAL As INCMItemDAL = FabricaDeDados.FabricarNCMItemDAL()
	Dim lstException As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
	Dim flValidacao As Boolean = False

	' During synchronisation the object is written without any rule check.
	If Me.IcSincronizando Then
		Exit Sub
	End If

	If flValidacao Then Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdNCMItem.ToString()), Nothing, lstException)
End Sub
#End Region
End Class
