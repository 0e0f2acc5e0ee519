' Holds one warehouse stock record, keyed by CdAlmoxarifado, CdPessoaUsuaria, CdProduto and
' DtMovimento, with entry, exit, initial and final quantities, and moves it to and from storage
' through a data-access object from FabricaDeDados. Data setters raise a changed flag, which
' _consultar clears after loading a row by the four-part key. _salvar picks insert or update from
' NoEdicaoObjeto, or asks the data-access object whether the key exists when neither mode is set.
' Before writing, _validar rejects an update whose NoCheckSum no longer matches the stored one,
' and _alterar writes only when a fresh read of the row differs from the values in memory. Every
' storage call passes BDados, so it must be given through the constructor or DefinirBDados first.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Public Class EstoqueAlmoxarifadoBO

Private _conexao As DbConnection

'--------------------------------------------------------------------------------------------------------
'PROPRIEDADES
#Region "PROPRIEDADES"


Private _cdAlmoxarifado As Integer
Public Property CdAlmoxarifado() As Integer
Get
	Return _cdAlmoxarifado
End Get
Set(ByVal value As Integer)
	' Assigning the value already held does nothing, so setting CdAlmoxarifado to 5 when it is
	' already 5 leaves FoiAtualizado False.
	If _cdAlmoxarifado<>value Then
		_cdAlmoxarifado= value
		_icFoiAtualizado= True
	End If
End Set
End Property


Private _cdPessoaUsuaria As Integer
Public Property CdPessoaUsuaria() As Integer
Get
	Return _cdPessoaUsuaria
End Get
Set(ByVal value As Integer)
	If _cdPessoaUsuaria<>value Then
		_cdPessoaUsuaria= value
		_icFoiAtualizado= True
	End If
End Set
End Property


Private _cdProduto As Integer
Public Property CdProduto() As Integer
Get
	Return _cdProduto
End Get
Set(ByVal value As Integer)
	If _cdProduto<>value Then
		_cdProduto= value
		_icFoiAtualizado= True
	End If
End Set
End Property


Private _dtMovimento As Date
Public Property DtMovimento() As Date
Get
	Return _dtMovimento
End Get
Set(ByVal value As Date)
	If _dtMovimento<>value Then
		_dtMovimento= value
		_icFoiAtualizado= True
	End If
End Set
End Property


Private _icSincronizado As Boolean
Public Property IcSincronizado() As Boolean
Get
	Return _icSincronizado
End Get
Set(ByVal value As Boolean)
	If _icSincronizado<>value Then
		_icSincronizado= value
		_icFoiAtualizado= True
	End If
End Set
End Property


Private _qtEntradas As Decimal
Public Property QtEntradas() As Decimal
Get
	Return _qtEntradas
End Get
Set(ByVal value As Decimal)
	If _qtEntradas<>value Then
		_qtEntradas= value
		_icFoiAtualizado= True
	End If
End Set
End Property


Private _qtEstoqueFinal As Decimal
Public Property QtEstoqueFinal() As Decimal
Get
	Return _qtEstoqueFinal
End Get
Set(ByVal value As Decimal)
	If _qtEstoqueFinal<>value Then
		_qtEstoqueFinal= value
		_icFoiAtualizado= True
	End If
End Set
End Property


Private _qtEstoqueInicial As Decimal
Public Property QtEstoqueInicial() As Decimal
Get
	Return _qtEstoqueInicial
End Get
Set(ByVal value As Decimal)
	If _qtEstoqueInicial<>value Then
		_qtEstoqueInicial= value
		_icFoiAtualizado= True
	End If
End Set
End Property


Private _qtSaidas As Decimal
Public Property QtSaidas() As Decimal
Get
	Return _qtSaidas
End Get
Set(ByVal value As Decimal)
	If _qtSaidas<>value Then
		_qtSaidas= value
		_icFoiAtualizado= True
	End If
End Set
End Property


Private _nmProduto As String
Public Property NmProduto() As String
Get
	Return _nmProduto
End Get
Set(ByVal value As String)
	If _nmProduto<>value Then
		_nmProduto= value
		_icFoiAtualizado= True
	End If
End Set
End Property


	Private _noCheckSum As Integer
	Public Property NoCheckSum() As Integer
	Get
		Return _noCheckSum
	End Get
	Set(ByVal value As Integer)
		' Unlike the data properties, this setter and those of NoEdicaoObjeto and IcSincronizando
		' do not raise the changed flag.
		_noCheckSum = value
	End Set
	End Property


	Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
	Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
	Get
		Return (_noEdicaoObjeto)
	End Get
	Set(ByVal value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
		_noEdicaoObjeto = value
	End Set
	End Property


	Private _icSincronizando As Boolean
	Public Property IcSincronizando() As Boolean
	Get
		Return _icSincronizando
	End Get
	Set(ByVal value As Boolean)
		_icSincronizando = value
	End Set
	End Property

	''' <summary>
	''' Clones made by _clonarObjeto receive this same BancoDeDados reference, so they query through
	''' the same connection object.
	''' </summary>
	Private _BDados As BancoDeDados
	Public ReadOnly Property BDados() As BancoDeDados
	Get
		Return _BDados
	End Get
	End Property

#End Region

'FIM PROPRIEDADES
'--------------------------------------------------------------------------------------------------------
'CONSTRUTORES
#Region "Construtores"

''' <summary>
''' Only code in the same assembly can create instances; the reference is stored and never
''' reassigned through the ByRef parameter.
''' </summary>
Friend Sub New(ByRef BDados As BancoDeDados)
	_BDados = BDados
End Sub

#End Region
'FIM CONSTRUTORES
'--------------------------------------------------------------------------------------------------------
'MÉTODOS PÚBLICOS
#Region "Métodos Públicos"

'''<summary>
'''Atribui valores padroes aos atributos do objeto
'''</summary>
Public Sub Limpar()
	' Fields are written directly rather than through the setters, so the changed flag keeps its
	' value; NoEdicaoObjeto, IcSincronizando and BDados are kept. Date.MinValue equals Nothing for
	' a Date, so _consultar rejects a cleared object until a date is set.
	_cdAlmoxarifado = 0 
	_cdPessoaUsuaria = 0 
	_cdProduto = 0 
	_dtMovimento = Date.MinValue 
	_icSincronizado = false 
	_qtEntradas = 0 
	_qtEstoqueFinal = 0 
	_qtEstoqueInicial = 0 
	_qtSaidas = 0 
	_nmProduto = String.Empty 
	_noCheckSum=0
End Sub

''' <summary>
''' Nothing for a Boolean is False, so a new object reports no change.
''' </summary>
Private _icFoiAtualizado As Boolean =Nothing
'''<summary>
'''Verifica se o objeto foi atualizado
'''</summary>
Public Function FoiAtualizado() As Boolean
	' True once any data setter changed a value since the last _consultar.
	Return _icFoiAtualizado
End Function

'''<summary>
''' Altera o objeto de banco de dados da classe
'''</summary>
'''<param name="BDados"> objeto de conexão com banco de dados </param>
Public Sub DefinirBDados (ByRef BDados As BriviLio.Valor.Comum.BancoDeDados )
	_BDados = BDados
End Sub

#End Region
'FIM MÉTODOS PÚBLICOS
'--------------------------------------------------------------------------------------------------------
'MÉTODOS FRIENDS
#Region "Métodos Friends"

'''<Summary>
'''Consulta um objeto EstoqueAlmoxarifado
'''</Summary>
Friend Sub _consultar()
	' Requires all three codes non-zero and a date other than the default; for example CdProduto
	' 0, or an unset DtMovimento, throws before any query runs.
	If Not (CdAlmoxarifado <> 0 AndAlso CdPessoaUsuaria <> 0 AndAlso CdProduto <> 0) OrElse DtMovimento = Nothing Then Throw New Exception("Erro na consulta da EstoqueAlmoxarifado, não foi informado o código para pesquisa")
	Dim dal As IEstoqueAlmoxarifadoDAL = FabricaDeDados.FabricarEstoqueAlmoxarifadoDAL
	Dim drConsulta As DbDataReader= Nothing 
	Try
		drConsulta = dal._consultar(BDados, CdAlmoxarifado, CdPessoaUsuaria, CdProduto, DtMovimento)
		' Values are loaded through the setters, which raise the changed flag; if no row is
		' returned the properties keep their values.
		If drConsulta.Read Then 
			If drConsulta("Cd_Almoxarifado") isnot DBNull.Value then
				CdAlmoxarifado=CInt(drConsulta("Cd_Almoxarifado"))
			Else
				CdAlmoxarifado=0
			End If
			If drConsulta("Cd_PessoaUsuaria") isnot DBNull.Value then
				CdPessoaUsuaria=CInt(drConsulta("Cd_PessoaUsuaria"))
			Else
				CdPessoaUsuaria=0
			End If
			If drConsulta("Cd_Produto") isnot DBNull.Value then
				CdProduto=CInt(drConsulta("Cd_Produto"))
			Else
				CdProduto=0
			End If
			If drConsulta("Dt_Movimento") isnot DBNull.Value then
				DtMovimento=CDate(drConsulta("Dt_Movimento"))
			Else
				' Nothing here is Date.MinValue, and below Nothing for IcSincronizado is False.
				DtMovimento=Nothing
			End If
			If drConsulta("Ic_Sincronizado") isnot DBNull.Value then
				IcSincronizado=CBool(drConsulta("Ic_Sincronizado"))
			Else
				IcSincronizado=Nothing
			End If
			If drConsulta("Qt_Entradas") isnot DBNull.Value then
				QtEntradas=CDec(drConsulta("Qt_Entradas"))
			Else
				QtEntradas=0
			End If
			If drConsulta("Qt_EstoqueFinal") isnot DBNull.Value then
				QtEstoqueFinal=CDec(drConsulta("Qt_EstoqueFinal"))
			Else
				QtEstoqueFinal=0
			End If
			If drConsulta("Qt_EstoqueInicial") isnot DBNull.Value then
				QtEstoqueInicial=CDec(drConsulta("Qt_EstoqueInicial"))
			Else
				QtEstoqueInicial=0
			End If
			If drConsulta("Qt_Saidas") isnot DBNull.Value then
				QtSaidas=CDec(drConsulta("Qt_Saidas"))
			Else
				QtSaidas=0
			End If
			If drConsulta("Nm_Produto") isnot DBNull.Value then
				NmProduto=CStr(drConsulta("Nm_Produto"))
			Else
				NmProduto=String.Empty
			End If
			If drConsulta("No_CheckSum") isnot DBNull.Value then
				NoCheckSum=CInt(drConsulta("No_CheckSum"))
			Else
				NoCheckSum=0
			End If
		End If
		' Cleared after loading so the setters' own flagging does not count as a user change; it
		' is also cleared when no row was found.
		_icFoiAtualizado = False
	Catch ex As Exception
		Throw ex
		Finally 
			' Runs even when a conversion above throws, so the reader is always closed once
			' opened.
			If drConsulta IsNot Nothing Then drConsulta.Close() 
	End Try
End Sub

'''<Summary>
'''Salva um objeto EstoqueAlmoxarifado
'''</Summary>
Friend Sub _salvar()
	Try
		' An explicit mode skips the existence query; any other mode decides by whether the key is
		' already stored.
		If NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao then
			_incluir()
		ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao then	
			_alterar()
		Else								
			Dim dal As IEstoqueAlmoxarifadoDAL = FabricaDeDados.FabricarEstoqueAlmoxarifadoDAL
			' In this path NoEdicaoObjeto is not Alteracao, so the checksum test in _validar does
			' not run for the resulting update.
			If dal._existe(BDados, CdAlmoxarifado, CdPessoaUsuaria, CdProduto, DtMovimento) then
				_alterar()
			Else
				_incluir()
				End If
			End If
	Catch ex As Exception
		Throw ex
	End Try
End Sub

'''<Summary>
'''Inclui um objeto EstoqueAlmoxarifado
'''</Summary>
Friend Function _incluir () As Integer
	Try
		Dim dal As IEstoqueAlmoxarifadoDAL = FabricaDeDados.FabricarEstoqueAlmoxarifadoDAL
		' Validation runs first, so a validation exception stops the insert before the data-access
		' call.
		_validar()
		dal._incluir(BDados, Me)
	Catch ex As Exception
		Throw ex
	End Try
End Function

'''<Summary>
'''Altera um objeto EstoqueAlmoxarifado
'''</Summary>
Friend Function _alterar ()
	Try
		_validar()
		Dim dal As IEstoqueAlmoxarifadoDAL = FabricaDeDados.FabricarEstoqueAlmoxarifadoDAL
		' Compares against a fresh read of the stored row; when nothing differs, no update is
		' sent.
		If _registroFoiAlterado then
			dal._alterar(BDados, Me)
		End If
	Catch ex As Exception
		Throw ex
	End Try
	End Function

'''<Summary>
'''Exclui um objeto EstoqueAlmoxarifado
'''</Summary>
Friend Sub _excluir ()
	Try
		Dim dal As IEstoqueAlmoxarifadoDAL = FabricaDeDados.FabricarEstoqueAlmoxarifadoDAL
		' Deletes by the four-part key alone, without validation or a checksum test.
		dal._excluir(BDados, CdAlmoxarifado, CdPessoaUsuaria, CdProduto, DtMovimento)
	Catch ex As Exception
		Throw ex
	End Try
End Sub


Friend Function _registroFoiAlterado () As Boolean
	' The clone starts with this object's key and quantities and is then overwritten by the stored
	' row. If no row matches, the clone keeps the copied values, compares equal, and _alterar
	' writes nothing.
	Dim clone As EstoqueAlmoxarifadoBO = _clonarObjeto()
	clone._consultar()
	Return Not _objetoEIgual(clone)
End Function

''' <summary>
''' NmProduto and NoCheckSum are not copied; _consultar fills them from the row.
''' </summary>
Friend Function _clonarObjeto () As EstoqueAlmoxarifadoBO
	Dim novoEstoqueAlmoxarifadoBO As New EstoqueAlmoxarifadoBO(BDados)
	With novoEstoqueAlmoxarifadoBO
		.CdAlmoxarifado = CdAlmoxarifado
		.CdPessoaUsuaria = CdPessoaUsuaria
		.CdProduto = CdProduto
		.DtMovimento = DtMovimento
		.IcSincronizado = IcSincronizado
		.QtEntradas = QtEntradas
		.QtEstoqueFinal = QtEstoqueFinal
		.QtEstoqueInicial = QtEstoqueInicial
		.QtSaidas = QtSaidas
	End With
	Return novoEstoqueAlmoxarifadoBO
End Function

''' <summary>
''' Compares the key, IcSincronizado and the four quantities only; a clone differing only in
''' NmProduto or NoCheckSum counts as equal. For example, QtSaidas 3 against a stored 4 returns
''' False at the last check.
''' </summary>
Friend Function _objetoEIgual (ByVal EstoqueAlmoxarifadoBO As EstoqueAlmoxarifadoBO) As Boolean
	With EstoqueAlmoxarifadoBO
		If .CdAlmoxarifado <> CdAlmoxarifado Then
			Return False
		End if
		If .CdPessoaUsuaria <> CdPessoaUsuaria Then
			Return False
		End if
		If .CdProduto <> CdProduto Then
			Return False
		End if
		If .DtMovimento <> DtMovimento Then
			Return False
		End if
		If .IcSincronizado <> IcSincronizado Then
			Return False
		End if
		If .QtEntradas <> QtEntradas Then
			Return False
		End if
		If .QtEstoqueFinal <> QtEstoqueFinal Then
			Return False
		End if
		If .QtEstoqueInicial <> QtEstoqueInicial Then
			Return False
		End if
		If .QtSaidas <> QtSaidas Then
			Return False
		End if
	End With
	Return True
End Function

Private Function _consultarIdentificadorEstoqueAlmoxarifado(ByRef dal As IEstoqueAlmoxarifadoDAL) As Integer
	' Returns whatever identifier the data-access object reports for BDados.
	Return dal._consultarIdentificador(BDados)
End Function
#End Region
'FIM FRIENDS
'--------------------------------------------------------------------------------------------------------
'MÉTODOS PRIVADOS
#Region "Métodos Privados"

'''<Summary>
'''Valida o objeto EstoqueAlmoxarifado
'''</Summary>
'''<remarks>
'''    Caso exista alguma regra de negócio que impeça de incluir ou alterar o objeto, uma ExceptionValidacao
'''		deve ser disparada
''' </remarks>
Private Sub _validar()
	Dim dal As IEstoqueAlmoxarifadoDAL = FabricaDeDados.FabricarEstoqueAlmoxarifadoDAL
	Dim listaDeErros As List(Of ExceptionValidacaoVO)= New List(Of ExceptionValidacaoVO)()
	Dim temErro As Boolean = False
	' While synchronizing, every check below is skipped, including the checksum test.
	If IcSincronizando then
	Return
	End if
	Dim noCheckSumAtualEstoqueAlmoxarifado As Integer
	
	'É alteração
	If NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao then
		'Verifica se o noCheckSum é o mesmo do Banco de Dados
		noCheckSumAtualEstoqueAlmoxarifado = dal._obterNoCheckSum(BDados,CdAlmoxarifado,CdPessoaUsuaria,CdProduto,DtMovimento)
			' For example, a record read with NoCheckSum 7 whose stored value is now 8 is refused
			' until it is read again.
			If noCheckSumAtualEstoqueAlmoxarifado<> NoCheckSum Then
			listaDeErros.Add (	New ExceptionValidacaoVO("CdEstoqueAlmoxarifado", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
			temErro = True	
		End if
	End if

	'Verifica se algum erro aconteceu
	If temErro Then
	' The message carries only CdAlmoxarifado; the collected messages travel in listaDeErros.
	Throw new ErroValidacaoException( String.Format("Erro na validação da {0}", CdAlmoxarifado.ToString), Nothing, listaDeErros)
	End if

End Sub


#End Region

End Class
