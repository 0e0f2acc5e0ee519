' Holds one stock movement row, keyed by user person, product, kardex type and movement date, and
' persists it through the DAL from FabricaDeDados using the shared BancoDeDados handle. Any
' tracked setter that receives a different value raises a change flag, and _consultar clears that
' flag after loading. _salvar picks insert or update from NoEdicaoObjeto, or from a key existence
' check when neither is set. Both insert and update run _validar first, which rejects stale
' updates by comparing checksums. _alterar writes only when a fresh copy reloaded from the
' database differs from this instance.
Imports System.Data.Common
Imports BriviLio.Valor.Comum
''' <summary>
''' Classe com as funções e métodos de negócios do Estoque
''' </summary>
Public Class EstoqueBO

	Private _conexao As DbConnection

	Private _cdPessoaUsuaria As Integer

	Private _cdProduto As Integer

	Private _cdTipoKardex As Integer

	Private _dtMovimento As Date

	Private _icSincronizado As Boolean

	Private _qtEntradas As Decimal

	Private _qtEstoqueInicial As Decimal

	Private _qtEstoqueFinal As Decimal

	Private _qtSaidas As Decimal

	Private _vlCustoMedioEntrada As Decimal

	Private _vlCustoMedioFinal As Decimal

	Private _vlCustoMedioInicial As Decimal

	Private _vlIcmsStInicial As Decimal

	Private _nmProduto As String

	Private _cdUnidade As String

	Private _cdCodBarras As String

	''' <summary>
	''' Loaded from No_CheckSum by _consultar and compared in _validar with the value now stored, so
	''' it must come from the last read before an update.
	''' </summary>
	Private _noCheckSum As Integer

	''' <summary>
	''' Decides the path in _salvar and whether _validar runs the checksum test; values other than
	''' Incluir and Alterar make _salvar ask the database whether the key exists.
	''' </summary>
	Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao

	''' <summary>
	''' When True, _validar returns at once and performs no checks at all.
	''' </summary>
	Private _icSincronizando As Boolean

	Private _BDados As BriviLio.Valor.Comum.BancoDeDados
	''' <summary>
	''' Nothing on a Boolean is False, so the flag starts False; tracked setters raise it and the
	''' end of _consultar lowers it again.
	''' </summary>
	Private _icFoiAtualizado As Boolean = Nothing

	#Region "Construtores"
	''' <summary>
	''' Keeps the given BancoDeDados reference, which every DAL call made by this instance and its
	''' clones then uses.
	''' </summary>
	Friend Sub New(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados)
		_BDados = BDados
	End Sub
	#End Region

	#Region "Propriedades"
	''' <summary>
	''' Every tracked setter follows this pattern: the flag is raised only on a real change, so
	''' setting CdPessoaUsuaria to 12 when it already holds 12 leaves FoiAtualizado unchanged.
	''' </summary>
	Public Property CdPessoaUsuaria() As Integer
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

	Public Property CdProduto() As Integer
		Get
			Return _cdProduto
		End Get
		Set(ByVal value As Integer)
			If _cdProduto <> value Then
				_cdProduto = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdTipoKardex() As Integer
		Get
			Return _cdTipoKardex
		End Get
		Set(ByVal value As Integer)
			If _cdTipoKardex <> value Then
				_cdTipoKardex = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DtMovimento() As Date
		Get
			Return _dtMovimento
		End Get
		Set(ByVal value As Date)
			If _dtMovimento <> value Then
				_dtMovimento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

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

	Public Property QtEntradas() As Decimal
		Get
			Return _qtEntradas
		End Get
		Set(ByVal value As Decimal)
			If _qtEntradas <> value Then
				_qtEntradas = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property QtEstoqueInicial() As Decimal
		Get
			Return _qtEstoqueInicial
		End Get
		Set(ByVal value As Decimal)
			If _qtEstoqueInicial <> value Then
				_qtEstoqueInicial = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property QtEstoqueFinal() As Decimal
		Get
			Return _qtEstoqueFinal
		End Get
		Set(ByVal value As Decimal)
			If _qtEstoqueFinal <> value Then
				_qtEstoqueFinal = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property QtSaidas() As Decimal
		Get
			Return _qtSaidas
		End Get
		Set(ByVal value As Decimal)
			If _qtSaidas <> value Then
				_qtSaidas = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlCustoMedioEntrada() As Decimal
		Get
			Return _vlCustoMedioEntrada
		End Get
		Set(ByVal value As Decimal)
			If _vlCustoMedioEntrada <> value Then
				_vlCustoMedioEntrada = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlCustoMedioFinal() As Decimal
		Get
			Return _vlCustoMedioFinal
		End Get
		Set(ByVal value As Decimal)
			If _vlCustoMedioFinal <> value Then
				_vlCustoMedioFinal = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlCustoMedioInicial() As Decimal
		Get
			Return _vlCustoMedioInicial
		End Get
		Set(ByVal value As Decimal)
			If _vlCustoMedioInicial <> value Then
				_vlCustoMedioInicial = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlIcmsStInicial() As Decimal
		Get
			Return _vlIcmsStInicial
		End Get
		Set(ByVal value As Decimal)
			If _vlIcmsStInicial <> value Then
				_vlIcmsStInicial = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NmProduto() As String
		Get
			Return _nmProduto
		End Get
		Set(ByVal value As String)
			' The VB string <> operator treats Nothing and an empty string as equal, so changing
			' Nothing to "" does not raise the change flag.
			If _nmProduto <> value Then
				_nmProduto = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdUnidade() As String
		Get
			Return _cdUnidade
		End Get
		Set(ByVal value As String)
			If _cdUnidade <> value Then
				_cdUnidade = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdCodBarras() As String
		Get
			Return _cdCodBarras
		End Get
		Set(ByVal value As String)
			If _cdCodBarras <> value Then
				_cdCodBarras = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' Unlike the data properties, this setter and the next two leave the change flag untouched, so
	''' loading a checksum or switching edit mode never counts as an edit.
	''' </summary>
	Public Property NoCheckSum() As Integer
		Get
			Return _noCheckSum
		End Get
		Set(ByVal value As Integer)
			_noCheckSum = value
		End Set
	End Property

	Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
		Get
			Return _noEdicaoObjeto
		End Get
		Set(ByVal value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
			_noEdicaoObjeto = value
		End Set
	End Property

	Public Property IcSincronizando() As Boolean
		Get
			Return _icSincronizando
		End Get
		Set(ByVal value As Boolean)
			_icSincronizando = value
		End Set
	End Property
	Public ReadOnly Property BDados() As BriviLio.Valor.Comum.BancoDeDados
		Get
			Return _BDados
		End Get
	End Property

	#End Region

	#Region "Métodos Públicos"
	''' <summary>
	''' Writes the fields directly and bypasses the setters, so the change flag keeps its current
	''' value, and NoEdicaoObjeto, IcSincronizando and BDados are not reset. Numbers become zero and
	''' the date becomes the default Date.
	''' </summary>
	Public Sub Limpar()
		_cdPessoaUsuaria = Nothing
		_cdProduto = Nothing
		_cdTipoKardex = Nothing
		_dtMovimento = Nothing
		_icSincronizado = Nothing
		_qtEntradas = Nothing
		_qtEstoqueInicial = Nothing
		_qtEstoqueFinal = Nothing
		_qtSaidas = Nothing
		_vlCustoMedioEntrada = Nothing
		_vlCustoMedioFinal = Nothing
		_vlCustoMedioInicial = Nothing
		_vlIcmsStInicial = Nothing
		_nmProduto = String.Empty
		_cdUnidade = String.Empty
		_cdCodBarras = String.Empty
		_noCheckSum = 0
	End Sub

	''' <summary>
	''' Reports whether any tracked setter changed a value since construction or the last
	''' _consultar.
	''' </summary>
	Public Function FoiAtualizado() As Boolean
		Return _icFoiAtualizado
	End Function

	''' <summary>
	''' Replaces the handle used by every later DAL call on this instance.
	''' </summary>
	Public Sub DefinirBDados(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados)
		_BDados = BDados
	End Sub
	#End Region

	#Region "Métodos de Banco de Dados"
	''' <summary>
	''' Método reponsável para consulta do registro
	''' </summary>
	Friend Sub _consultar()

		' Comparing with Nothing means comparing with zero or the default Date, so a key part
		' equal to 0, such as CdTipoKardex = 0, is rejected before any database access.
		If (Me.CdPessoaUsuaria = Nothing OrElse _
			 Me.CdProduto = Nothing OrElse _
			 Me.CdTipoKardex = Nothing OrElse _
			 Me.DtMovimento = Nothing) Then
			Throw New Exception("Erro na consulta da Estoque, não foi informado o código para pesquisa")
		End If

		Dim dal As IEstoqueDAL = FabricaDeDados.FabricarEstoqueDAL
		Dim dr As DbDataReader = Nothing
		Try
			dr = dal._consultar(BDados, Me.CdPessoaUsuaria, Me.CdProduto, Me.CdTipoKardex, Me.DtMovimento)

			' When no row matches, nothing is read and the properties keep the values they held,
			' but the change flag is still cleared below.
			If dr.Read() Then
				' DBNull columns become the type default through Nothing. The columns read here
				' are the key, the sync flag, the quantities, the three average costs and the
				' checksum; VlIcmsStInicial and the three string properties keep their current
				' values.
				If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
					Me.CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
				Else
					Me.CdPessoaUsuaria = Nothing
				End If
				If dr("Cd_Produto") IsNot DBNull.Value Then
					Me.CdProduto = dr("Cd_Produto")
				Else
					Me.CdProduto = Nothing
				End If
				If dr("Cd_TipoKardex") IsNot DBNull.Value Then
					Me.CdTipoKardex = dr("Cd_TipoKardex")
				Else
					Me.CdTipoKardex = Nothing
				End If
				If dr("Dt_Movimento") IsNot DBNull.Value Then
					Me.DtMovimento = dr("Dt_Movimento")
				Else
					Me.DtMovimento = Nothing
				End If
				If dr("Ic_Sincronizado") IsNot DBNull.Value Then
					Me.IcSincronizado = dr("Ic_Sincronizado")
				Else
					Me.IcSincronizado = Nothing
				End If
				If dr("Qt_Entradas") IsNot DBNull.Value Then
					Me.QtEntradas = dr("Qt_Entradas")
				Else
					Me.QtEntradas = Nothing
				End If
				If dr("Qt_EstoqueFinal") IsNot DBNull.Value Then
					Me.QtEstoqueFinal = dr("Qt_EstoqueFinal")
				Else
					Me.QtEstoqueFinal = Nothing
				End If
				If dr("Qt_EstoqueInicial") IsNot DBNull.Value Then
					Me.QtEstoqueInicial = dr("Qt_EstoqueInicial")
				Else
					Me.QtEstoqueInicial = Nothing
				End If
				If dr("Qt_Saidas") IsNot DBNull.Value Then
					Me.QtSaidas = dr("Qt_Saidas")
				Else
					Me.QtSaidas = Nothing
				End If
				If dr("Vl_CustoMedioEntrada") IsNot DBNull.Value Then
					Me.VlCustoMedioEntrada = dr("Vl_CustoMedioEntrada")
				Else
					Me.VlCustoMedioEntrada = Nothing
				End If
				If dr("Vl_CustoMedioFinal") IsNot DBNull.Value Then
					Me.VlCustoMedioFinal = dr("Vl_CustoMedioFinal")
				Else
					Me.VlCustoMedioFinal = Nothing
				End If
				If dr("Vl_CustoMedioInicial") IsNot DBNull.Value Then
					Me.VlCustoMedioInicial = dr("Vl_CustoMedioInicial")
				Else
					Me.VlCustoMedioInicial = Nothing
				End If
				If dr("No_CheckSum") IsNot DBNull.Value Then
					Me.NoCheckSum = dr("No_CheckSum")
				Else
					Me.NoCheckSum = Nothing
				End If
			End If

			' Cleared after the setters above, so a freshly loaded object reports no pending
			' change.
			_icFoiAtualizado = False
		Catch ex As Exception
			Throw ex

		Finally
			' The reader is closed on both success and failure; dr stays Nothing if the DAL call
			' itself threw.
			If Not dr Is Nothing Then
				dr.Close()
			End If

		End Try


	End Sub


	''' <summary>
	''' Método responsável por salvar o registro
	''' </summary>
	''' <remarks>Irá verificar se o registro já existe, 
	''' caso não exista ele chamará o método <see cref="_incluir">incluir</see>, 
	''' caso contrário ele chamará o método <see cref="_alterar">alterar</see></remarks>
	Friend Sub _salvar()

		' An explicit edit type wins over the database lookup, so an object marked Incluir is
		' inserted even if its key already exists.
		Try
			'Verifica qual foi o tipo de edição
			If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
				_incluir()
			ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
				_alterar()
			Else
				'Instancia a fabrica de dados e Verifica se o registro já existe
				Dim dal As IEstoqueDAL = FabricaDeDados.FabricarEstoqueDAL

				' Existence is tested on the same four key values that _consultar and _excluir
				' use.
				If dal._existe(BDados, Me.CdPessoaUsuaria, Me.CdProduto, Me.CdTipoKardex, Me.DtMovimento) Then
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
	''' Método responsável por incluir o registro do banco de dados 
	''' </summary>
	Friend Function _incluir() As Integer

		' Validation runs before the insert, so a failed validation stops the insert before
		' anything is written.
		Try
			'Instância dos objetos de persistencia
			Dim dal As IEstoqueDAL = FabricaDeDados.FabricarEstoqueDAL

			'Validações dos dados
			_validar()

			'Inclui o registro no banco de dados
			dal._incluir(BDados, Me)

		Catch ex As Exception
			Throw ex        'Repassar a exception de erro
		End Try

	End Function


	''' <summary>
	''' Métodos reponsável por alterar o registro no
	''' banco de dados
	''' </summary>
	Friend Function _alterar()

		' _validar runs before the comparison below, so a stale checksum throws before the extra
		' database read in _registroFoiAlterado happens.
		Try
			'Validações dos dados
			_validar()

			Dim dal As IEstoqueDAL = FabricaDeDados.FabricarEstoqueDAL

			'se o registro foi alterado, altera
			If _registroFoiAlterado() Then
				' Reached only when one of the twelve compared fields differs from the stored row;
				' otherwise the update call is skipped.
				dal._alterar(BDados, Me)
			End If

		Catch ex As Exception
			Throw ex
		End Try

	End Function


	''' <summary>
	''' Método para exclusão do registro de Estoque
	''' </summary>
	Friend Sub _excluir()

		' Deletes by the four key values alone, with no validation and no checksum check.
		Try
			Dim dal As IEstoqueDAL = FabricaDeDados.FabricarEstoqueDAL

			'Exclui o registro de Estoque
			dal._excluir(BDados, Me.CdPessoaUsuaria, Me.CdProduto, Me.CdTipoKardex, Me.DtMovimento)

		Catch ex As Exception
			Throw ex
		End Try


	End Sub
	#End Region

	#Region "Métodos de Comparação"

	''' <summary>
	''' Método responsável por verificar se o estado atual do 
	''' objeto é diferente do valor no banco de dados 
	''' </summary>
	Friend Function _registroFoiAlterado() As Boolean
		' The clone keeps this object's key, and _consultar then overwrites its fields with the
		' stored row. If no row matches, the clone keeps this object's own values, the comparison
		' finds them equal, and the result is False.
		Dim objEstoqueBO As EstoqueBO

		objEstoqueBO = _clonarObjeto()
		'carrega o objeto do banco de dados
		objEstoqueBO._consultar()

		Return Not _objetoEIgual(objEstoqueBO)

	End Function


	''' <summary>
	''' Método responsável por instanciar um objeto de 
	''' <see cref="EstoqueBO">EstoqueBO</see> com os 
	''' valores do objeto intanciado
	''' </summary>
	''' <returns>Objeto preenchido com valores do objeto "Isso"</returns>
	Friend Function _clonarObjeto() As EstoqueBO
		' The copy shares this object's BDados and receives twelve fields: the key, the sync flag,
		' the quantities and the three average costs. Its checksum, strings, VlIcmsStInicial and
		' edit mode stay at their defaults.
		Dim objTempEstoque As New EstoqueBO(Me.BDados)

		With objTempEstoque
			.CdPessoaUsuaria = CdPessoaUsuaria
			.CdProduto = CdProduto
			.CdTipoKardex = CdTipoKardex
			.DtMovimento = DtMovimento
			.IcSincronizado = IcSincronizado
			.QtEntradas = QtEntradas
			.QtEstoqueFinal = QtEstoqueFinal
			.QtEstoqueInicial = QtEstoqueInicial
			.QtSaidas = QtSaidas
			.VlCustoMedioEntrada = VlCustoMedioEntrada
			.VlCustoMedioFinal = VlCustoMedioFinal
			.VlCustoMedioInicial = VlCustoMedioInicial
		End With

		Return objTempEstoque

	End Function

	''' <summary>
	''' Método responsável por verificar se o estado do objeto atual 
	''' é igual o estado de um <paramref name="EstoqueBO">objeto</paramref> passado.
	''' </summary>
	''' <param name="EstoqueBO">Objeto de Estoque (<see cref="EstoqueBO">EstoqueBO</see>) a ser comparado</param>
	Friend Function _objetoEIgual(ByVal EstoqueBO As EstoqueBO) As Boolean
		' Compares the same twelve fields the clone copies and returns at the first difference;
		' for example, QtSaidas of 10 here against 12 stored returns False, which makes _alterar
		' write.
		With EstoqueBO
			If Not .CdPessoaUsuaria = CdPessoaUsuaria Then Return False
			If Not .CdProduto = CdProduto Then Return False
			If Not .CdTipoKardex = CdTipoKardex Then Return False
			If Not .DtMovimento = DtMovimento Then Return False
			If Not .IcSincronizado = IcSincronizado Then Return False
			If Not .QtEntradas = QtEntradas Then Return False
			If Not .QtEstoqueFinal = QtEstoqueFinal Then Return False
			If Not .QtEstoqueInicial = QtEstoqueInicial Then Return False
			If Not .QtSaidas = QtSaidas Then Return False
			If Not .VlCustoMedioEntrada = VlCustoMedioEntrada Then Return False
			If Not .VlCustoMedioFinal = VlCustoMedioFinal Then Return False
			If Not .VlCustoMedioInicial = VlCustoMedioInicial Then Return False

		End With

		Return True
	End Function

	#End Region

	#Region "Métodos Privados"
	''' <summary>
	''' Método responsável por consultar o identificador da 
	''' Estoque
	''' </summary>
	''' <param name="dal">Objeto de DAO instanciado</param>
	''' <returns>Retorna o código identificador do registro</returns>
	Private Function _consultarIdentificadorEstoque(ByRef dal As IEstoqueDAL) As Integer
		' Passes only the database handle to the DAL and returns whatever identifier it gives
		' back.
		Return dal._consultarIdentificador(BDados)
	End Function

	''' <summary>
	''' Método responsável por validar os dados da Estoque
	''' </summary>
	Private Sub _validar()
		'instância do dal
		Dim dal As IEstoqueDAL = FabricaDeDados.FabricarEstoqueDAL
		' Errors are gathered in this list and thrown together at the end as a single
		' ErroValidacaoException.
		Dim objErro As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
		Dim icErro As Boolean = False


		'Em edição de sincronização não valida
		If Me.IcSincronizando Then
			' Leaving here skips the checksum test below, so synchronized writes are never
			' rejected as stale.
			Exit Sub
		End If

		Dim noCheckSumBanco As Integer

		'Verifica se o objeto foi alterado em outra estação
		If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
			' For example, a value of 7 loaded earlier against 8 now stored means another station
			' saved the row in between, so an error is recorded.
			noCheckSumBanco = dal._obterNoCheckSum(BDados, Me.CdPessoaUsuaria, Me.CdProduto, Me.CdTipoKardex, Me.DtMovimento)
			If noCheckSumBanco <> Me.NoCheckSum Then
				objErro.Add(New ExceptionValidacaoVO("CdEstoque", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
				icErro = True
			End If
		End If


		If icErro Then
			' The message carries CdPessoaUsuaria, and the list of validation entries travels with
			' the exception.
			Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdPessoaUsuaria.ToString), Nothing, objErro)
		End If

	End Sub

	#End Region


End Class
