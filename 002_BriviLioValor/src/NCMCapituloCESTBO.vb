Option Strict On
Option Explicit On

Imports BriviLio.Valor.Comum

''' <summary>	
''' Classe de negócio para o objeto NCMCapituloCEST
''' </summary>
Public Class NCMCapituloCESTBO

#Region "PROPRIEDADES"
	''' <summary>
	''' VB string equality treats Nothing and an empty string as equal, so switching between
	''' them does not flag the object as changed.
	''' </summary>
	Public Property CdCEST As String
	Get
		Return _cdCEST
	End Get
	Set (value As String)
		If Not _cdCEST = value
			_cdCEST = value
			_icFoiAtualizado = True
		End If
	End Set
	End Property
	Private _cdCEST As String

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
	''' Outside change tracking: setting it never flags the object, and _objetoEIgual does not
	''' compare it.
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
	' Clears the backing fields directly so the change flag is untouched; the code becomes an
	' empty string, the others 0 or False.
	_cdCEST = String.Empty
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

Friend Sub New(ByRef BDados As BancoDeDados)
	_BDados = BDados
End Sub

#End Region

#Region "MÉTODOS"
''' <summary>
''' Carrega um objeto NCMCapituloCEST a partir de uma instrução SQL
''' </summary>
''' <remarks>Propriedades obrigatórias para a consulta: [DROP-DOWN]</remarks>
Friend Sub _consultar()
	' Throws only when both parts of the key are missing: an empty or Nothing code and a
	' chapter of -1. Either one alone still goes to the query.
	If Me.CdCEST = String.Empty AndAlso Me.CdNCMCapitulo = -1 Then
		Throw New Exception("Erro na consulta da NCMCapituloCEST, não foi informado o código para pesquisa")
	End If

	Dim NCMCapituloCESTDAL As INCMCapituloCESTDAL = FabricaDeDados.FabricarNCMCapituloCESTDAL()
	Dim dr As Common.DbDataReader = Nothing

	Try
		dr = NCMCapituloCESTDAL._consultar(Me.BDados, Me.CdCEST, Me.CdNCMCapitulo)

		' With no matching row the fields keep their earlier values.
		If dr.Read() Then
			' A NULL code becomes an empty string; the other NULL columns become 0 or False.
			If Not DBNull.Value Is dr("Cd_CEST") Then Me.CdCEST = CType(dr("Cd_CEST"), String) Else Me.CdCEST = String.Empty
			If Not DBNull.Value Is dr("Cd_NCMCapitulo") Then Me.CdNCMCapitulo = CType(dr("Cd_NCMCapitulo"), Integer) Else Me.CdNCMCapitulo = Nothing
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
		' Explicit edit mode decides first; otherwise an existing key pair means update and a
		' missing one means insert.
		If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.IncluindoRegistro Then
			Me._incluir()
		ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.AlterandoRegistro Then
			Me._alterar()
		Else
			Dim NCMCapituloCESTDAL As INCMCapituloCESTDAL = FabricaDeDados.FabricarNCMCapituloCESTDAL()
			If NCMCapituloCESTDAL._existe(Me.BDados, Me.CdCEST, Me.CdNCMCapitulo) Then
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
		Dim NCMCapituloCESTDAL As INCMCapituloCESTDAL = FabricaDeDados.FabricarNCMCapituloCESTDAL()

		' Validation precedes the insert, so a validation error leaves the table untouched.
		Me._validar()

		NCMCapituloCESTDAL._incluir(Me.BDados,Me)

	Catch ex As Exception
		Throw ex
	End Try
End Function

Friend Function _alterar() As Object
	Try
		Me._validar()

		Dim NCMCapituloCESTDAL As INCMCapituloCESTDAL = FabricaDeDados.FabricarNCMCapituloCESTDAL()
		' The update is sent only when the stored row differs in code, chapter or
		' IcSincronizado.
		If Me._registroFoiAlterado() Then
			NCMCapituloCESTDAL._alterar(Me.BDados,Me)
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
		Dim NCMCapituloCESTDAL As INCMCapituloCESTDAL = FabricaDeDados.FabricarNCMCapituloCESTDAL()
			
		' Deletes by the key pair alone, without validation.
		NCMCapituloCESTDAL._excluir(Me.BDados, Me.CdCEST, Me.CdNCMCapitulo)

	Catch ex As Exception
		Throw ex
	End Try
End Sub

''' <summary>
''' Verifica se um objeto foi alterado, comparando-o com seu registro de mesmo identificador existente no banco de dados
''' </summary>
''' <returns>True se o registro sofreu alguma alteração</returns>
Friend Function _registroFoiAlterado() As Boolean
	' The clone keeps the key pair and is then overwritten by the stored row; when no row
	' exists it keeps the copied values and the result is False.
	Dim objetoAntigo As NCMCapituloCESTBO = Me._clonarObjeto()
	objetoAntigo._consultar()
	Return Not Me._objetoEIgual(objetoAntigo)
End Function

''' <summary>
''' Clona o objeto para uma cópia independente
''' </summary>
''' <returns>Retorna a cópia do objeto</returns>
Friend Function _clonarObjeto() As NCMCapituloCESTBO
	' Copies only the compared fields; checksum and edit mode stay at their defaults and the
	' database handle is shared.
	Dim objetoClone As NCMCapituloCESTBO = New NCMCapituloCESTBO(Me.BDados) With {
		.CdCEST = Me.CdCEST, 	
		.CdNCMCapitulo = Me.CdNCMCapitulo, 	
		.IcSincronizado = Me.IcSincronizado 
	}

	Return objetoClone
End Function

''' <summary>
''' Verifica se um objeto é igual a outra 
''' </summary>
''' <returns>True se o objeto é igual ao passado por parâmetro</returns>
Friend Function _objetoEIgual(NCMCapituloCESTBO As NCMCapituloCESTBO) As Boolean
	With NCMCapituloCESTBO
		If Not .CdCEST = Me.CdCEST Then Return False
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
Private Function _consultarIdentificadorNCMCapituloCEST(ByRef dal As INCMCapituloCESTDAL) As Integer
	Return dal._consultarIdentificador(Me.BDados)
End Function

''' <summary>
''' Valida as regras de negócio do objeto
''' </summary>	
Private Sub _validar()
	Dim NCMCapituloCESTDAL As INCMCapituloCESTDAL = FabricaDeDados.FabricarNCMCapituloCESTDAL()
	Dim lstException As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
	Dim flValidacao As Boolean = False

	If Me.IcSincronizando Then
		Exit Sub
	End If

	If flValidacao Then Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdNCMCapitulo.ToString()), Nothing, lstException)
End Sub
#End Region
End Class
