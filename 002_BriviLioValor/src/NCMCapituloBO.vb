Option Strict On
Option Explicit On

Imports BriviLio.Valor.Comum

''' <summary>	
''' Classe de negócio para o objeto NCMCapitulo
''' </summary>
Public Class NCMCapituloBO

#Region "PROPRIEDADES"
	''' <summary>
	''' Key of the chapter. Setters of stored fields flag the object as changed only when the
	''' value really differs, so assigning the same value leaves FoiAtualizado false.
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
	''' Outside change tracking: setting the checksum never flags the object as changed, and
	''' _objetoEIgual does not compare it.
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

	''' <summary>
	''' Chooses the path taken by _salvar; setting it never flags the object as changed.
	''' </summary>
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
''' While true, _validar returns at once, so business rules are skipped on insert and update.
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
	' Writes the backing fields directly so clearing does not flag the object as changed;
	' Nothing here means 0 or False. The change flag itself keeps its value.
	_cdNCMCapitulo = Nothing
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
''' Only code in this assembly can create instances; clones share this same database handle.
''' </summary>
Friend Sub New(ByRef BDados As BancoDeDados)
	_BDados = BDados
End Sub

#End Region

#Region "MÉTODOS"
''' <summary>
''' Carrega um objeto NCMCapitulo a partir de uma instrução SQL
''' </summary>
''' <remarks>Propriedades obrigatórias para a consulta: [DROP-DOWN]</remarks>
Friend Sub _consultar()
	' Only -1 counts as a missing code; 0 or any other value goes on to the query.
	If Me.CdNCMCapitulo = -1 Then
		Throw New Exception("Erro na consulta da NCMCapitulo, não foi informado o código para pesquisa")
	End If

	Dim NCMCapituloDAL As INCMCapituloDAL = FabricaDeDados.FabricarNCMCapituloDAL()
	Dim dr As Common.DbDataReader = Nothing

	Try
		dr = NCMCapituloDAL._consultar(Me.BDados, Me.CdNCMCapitulo)

		' With no matching row the fields keep the values they had before the call.
		If dr.Read() Then
			If Not DBNull.Value Is dr("Cd_NCMCapitulo") Then Me.CdNCMCapitulo = CType(dr("Cd_NCMCapitulo"), Integer) Else Me.CdNCMCapitulo = Nothing
			If Not DBNull.Value Is dr("Ic_Sincronizado") Then Me.IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean) Else Me.IcSincronizado = Nothing
			If Not DBNull.Value Is dr("No_CheckSum") Then Me.NoCheckSum = CType(dr("No_CheckSum"), Integer) Else Me.NoCheckSum = 0
		End If

		' Loading through the setters raises the change flag, so it is cleared here, found row
		' or not; a loaded object reports no changes.
		_icFoiAtualizado = False
	Catch ex As Exception
		Throw ex
	Finally
		' Runs on success and on failure; dr is still Nothing if the query call itself threw.
		If (dr IsNot Nothing) Then dr.Close()
	End Try
End Sub

''' <summary>
''' Envia as alterações do objeto para a base de dados, decidindo se serão aplicadas com INCLUI ou ALTERA
''' </summary>
Friend Sub _salvar()
	Try
		' An explicit edit mode wins; only without one does the existence of the key decide
		' between update and insert.
		If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.IncluindoRegistro Then
			Me._incluir()
		ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.AlterandoRegistro Then
			Me._alterar()
		Else
			Dim NCMCapituloDAL As INCMCapituloDAL = FabricaDeDados.FabricarNCMCapituloDAL()
			If NCMCapituloDAL._existe(Me.BDados, Me.CdNCMCapitulo) Then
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
		Dim NCMCapituloDAL As INCMCapituloDAL = FabricaDeDados.FabricarNCMCapituloDAL()

		' Validation comes before the insert, so a validation error writes nothing.
		Me._validar()

		NCMCapituloDAL._incluir(Me.BDados,Me)

		Return Me.CdNCMCapitulo
	Catch ex As Exception
		Throw ex
	End Try
End Function

Friend Function _alterar() As Object
	Try
		Me._validar()

		Dim NCMCapituloDAL As INCMCapituloDAL = FabricaDeDados.FabricarNCMCapituloDAL()
		' The update is sent only when the stored row differs in the compared fields.
		If Me._registroFoiAlterado() Then
			NCMCapituloDAL._alterar(Me.BDados,Me)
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
		Dim NCMCapituloDAL As INCMCapituloDAL = FabricaDeDados.FabricarNCMCapituloDAL()
			
		NCMCapituloDAL._excluir(Me.BDados, Me.CdNCMCapitulo)

	Catch ex As Exception
		Throw ex
	End Try
End Sub

''' <summary>
''' Verifica se um objeto foi alterado, comparando-o com seu registro de mesmo identificador existente no banco de dados
''' </summary>
''' <returns>True se o registro sofreu alguma alteração</returns>
Friend Function _registroFoiAlterado() As Boolean
	' The clone carries the key and is then overwritten by the stored row; if no row exists it
	' keeps the copied values and the result is False.
	Dim objetoAntigo As NCMCapituloBO = Me._clonarObjeto()
	objetoAntigo._consultar()
	Return Not Me._objetoEIgual(objetoAntigo)
End Function

''' <summary>
''' Clona o objeto para uma cópia independente
''' </summary>
''' <returns>Retorna a cópia do objeto</returns>
Friend Function _clonarObjeto() As NCMCapituloBO
	' Copies only the compared fields; checksum, edit mode and IcSincronizando stay at their
	' defaults.
	Dim objetoClone As NCMCapituloBO = New NCMCapituloBO(Me.BDados) With {
		.CdNCMCapitulo = Me.CdNCMCapitulo, 	
		.IcSincronizado = Me.IcSincronizado 
	}

	Return objetoClone
End Function

''' <summary>
''' Verifica se um objeto é igual a outra 
''' </summary>
''' <returns>True se o objeto é igual ao passado por parâmetro</returns>
Friend Function _objetoEIgual(NCMCapituloBO As NCMCapituloBO) As Boolean
	With NCMCapituloBO
		If Not .CdNCMCapitulo = Me.CdNCMCapitulo Then Return False
		If Not .IcSincronizado = Me.IcSincronizado Then Return False
	End With

	Return True
End Function

''' <summary>
''' Consulta o identificador deste objeto
''' </summary>
''' <param name="dal">objeto de persistência</param>
''' <returns>O identificador do objeto</returns>
Private Function _consultarIdentificadorNCMCapitulo(ByRef dal As INCMCapituloDAL) As Integer
	Return dal._consultarIdentificador(Me.BDados)
End Function

''' <summary>
''' Valida as regras de negócio do objeto
''' </summary>	
Private Sub _validar()
	Dim NCMCapituloDAL As INCMCapituloDAL = FabricaDeDados.FabricarNCMCapituloDAL()
	Dim lstException As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
	Dim flValidacao As Boolean = False

	If Me.IcSincronizando Then
		Exit Sub
	End If

	If flValidacao Then Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdNCMCapitulo.ToString()), Nothing, lstException)
End Sub
#End Region
End Class
