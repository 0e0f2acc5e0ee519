' Wraps one row of the CTRCEmitido table as an editable object keyed by CdPessoaUsuaria,
' CdTipoCtrc and NoCTRCEmitido. Loading, saving and deletion go through the ICTRCEmitidoDAL that
' FabricaDeDados produces, using the BancoDeDados held in _BDados. Property setters raise a dirty
' flag when a value actually changes, and _consultar fills the fields from a data reader and then
' clears that flag. _salvar picks insert or update from NoEdicaoObjeto, or from an existence check
' when the mode is neither Incluindo nor Editando. Before updating, _alterar clones the object,
' reloads the clone from the database and writes only if _objetoEIgual finds a difference.
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Enumerador

'''<summary>
'''Classe de Gerenciamento do CTRCEmitido
''' Tabela: CTRCEmitido
'''</summary>
Public Class CTRCEmitidoBO

	''' <summary>
	''' The nineteen fields from here to _vlOutras are the persisted data columns; each one is read
	''' in _consultar, copied in _clonarObjeto and compared in _objetoEIgual.
	''' </summary>
	Private _cdCfop As Integer
	Private _cdCliente As Integer
	Private _cdClienteNF As Integer
	Private _cdPessoaUsuaria As Integer
	Private _cdTipoCtrc As Integer
	Private _cdTipoNF As Byte
	Private _dsChaveCte As String
	Private _dtEmissaoCTRCEmitido As Date
	Private _dtEmissaoNF As Date
	Private _icSincronizado As Boolean
	Private _noCTRCEmitido As Integer
	Private _noModalidadeFrete As Integer
	Private _noNf As Integer
	Private _vlBaseCalculoIcms As Decimal
	Private _vlFrete As Decimal
	Private _vlIcms As Decimal
	Private _vlIsenta As Decimal
	Private _vlNf As Decimal
	Private _vlOutras As Decimal
	''' <summary>
	''' Loaded from the No_CheckSum column, but it never raises the dirty flag and takes no part in
	''' cloning or comparison, so a checksum difference alone never triggers an update.
	''' </summary>
	Private _noCheckSum As Integer
	''' <summary>
	''' Selects the save path in _salvar: Incluindo inserts, Editando updates, and any other value
	''' falls back to an existence check against the database.
	''' </summary>
	Private _noEdicaoObjeto As TipoEdicao
	''' <summary>
	''' While True, _validar returns immediately, so inserts and updates made during synchronisation
	''' bypass validation.
	''' </summary>
	Private _icSincronizando As Boolean
	''' <summary>
	''' Connection context handed to every DAL call; _clonarObjeto passes the same reference to the
	''' clone, so the comparison reload runs against the same database.
	''' </summary>
	Private _BDados As BancoDeDados
	''' <summary>
	''' Dirty flag: the data setters set it on a real change, _consultar resets it to False at the
	''' end, and FoiAtualizado reads it.
	''' </summary>
	Private _icFoiAtualizado As Boolean = False

	''' <summary>
	''' Construtor Padrão
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub


	'--------------------- Inicio do Código de Campos ---------------------

	Public Property CdCfop() As Integer
		Get
			Return _cdCfop
		End Get
		Set(ByVal value As Integer)
			' Compares before assigning, so writing back the current value leaves the dirty flag
			' alone; for example, setting CdCfop from 5 to 5 keeps the flag, while 5 to 6 raises
			' it. The other data setters follow the same pattern.
			If _cdCfop <> value Then
				_cdCfop = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdCliente() As Integer
		Get
			Return _cdCliente
		End Get
		Set(ByVal value As Integer)
			If _cdCliente <> value Then
				_cdCliente = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdClienteNF() As Integer
		Get
			Return _cdClienteNF
		End Get
		Set(ByVal value As Integer)
			If _cdClienteNF <> value Then
				_cdClienteNF = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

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

	Public Property CdTipoCtrc() As Integer
		Get
			Return _cdTipoCtrc
		End Get
		Set(ByVal value As Integer)
			If _cdTipoCtrc <> value Then
				_cdTipoCtrc = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdTipoNF() As Byte
		Get
			Return _cdTipoNF
		End Get
		Set(ByVal value As Byte)
			If _cdTipoNF <> value Then
				_cdTipoNF = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsChaveCte() As String
		Get
			Return _dsChaveCte
		End Get
		Set(ByVal value As String)
			' VB string comparison treats Nothing and String.Empty as equal, so switching
			' DsChaveCte between those two does not raise the dirty flag.
			If _dsChaveCte <> value Then
				_dsChaveCte = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DtEmissaoCTRCEmitido() As Date
		Get
			Return _dtEmissaoCTRCEmitido
		End Get
		Set(ByVal value As Date)
			If _dtEmissaoCTRCEmitido <> value Then
				_dtEmissaoCTRCEmitido = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DtEmissaoNF() As Date
		Get
			Return _dtEmissaoNF
		End Get
		Set(ByVal value As Date)
			If _dtEmissaoNF <> value Then
				_dtEmissaoNF = value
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

	Public Property NoCTRCEmitido() As Integer
		Get
			Return _noCTRCEmitido
		End Get
		Set(ByVal value As Integer)
			If _noCTRCEmitido <> value Then
				_noCTRCEmitido = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoModalidadeFrete() As Integer
		Get
			Return _noModalidadeFrete
		End Get
		Set(ByVal value As Integer)
			If _noModalidadeFrete <> value Then
				_noModalidadeFrete = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoNf() As Integer
		Get
			Return _noNf
		End Get
		Set(ByVal value As Integer)
			If _noNf <> value Then
				_noNf = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlBaseCalculoIcms() As Decimal
		Get
			Return _vlBaseCalculoIcms
		End Get
		Set(ByVal value As Decimal)
			If _vlBaseCalculoIcms <> value Then
				_vlBaseCalculoIcms = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlFrete() As Decimal
		Get
			Return _vlFrete
		End Get
		Set(ByVal value As Decimal)
			If _vlFrete <> value Then
				_vlFrete = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlIcms() As Decimal
		Get
			Return _vlIcms
		End Get
		Set(ByVal value As Decimal)
			If _vlIcms <> value Then
				_vlIcms = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlIsenta() As Decimal
		Get
			Return _vlIsenta
		End Get
		Set(ByVal value As Decimal)
			If _vlIsenta <> value Then
				_vlIsenta = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlNf() As Decimal
		Get
			Return _vlNf
		End Get
		Set(ByVal value As Decimal)
			If _vlNf <> value Then
				_vlNf = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlOutras() As Decimal
		Get
			Return _vlOutras
		End Get
		Set(ByVal value As Decimal)
			If _vlOutras <> value Then
				_vlOutras = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoCheckSum() As Integer
		Get
			Return _noCheckSum
		End Get
		Set(ByVal value As Integer)
			' Assigns unconditionally and never raises the dirty flag; the same holds for
			' NoEdicaoObjeto and IcSincronizando below.
			_noCheckSum = value
		End Set
	End Property

	Public Property NoEdicaoObjeto() As TipoEdicao
		Get
			Return _noEdicaoObjeto
		End Get
		Set(ByVal value As TipoEdicao)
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

	Public ReadOnly Property BDados As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property
	'--------------------- Fim do Código de Campos ---------------------



#Region " Métodos Públicos "
	''' <summary>
	''' Método que Limpa o Objeto
	''' </summary>
	Public Sub Limpar()

		' Assigning Nothing resets each value type to its default (0, False or the minimum Date),
		' and the key string becomes String.Empty. The dirty flag, edit mode, sync flag and BDados
		' are left untouched, so a cleared object can still report FoiAtualizado as True.
		_cdCfop = Nothing
		_cdCliente = Nothing
		_cdClienteNF = Nothing
		_cdPessoaUsuaria = Nothing
		_cdTipoCtrc = Nothing
		_cdTipoNF = Nothing
		_dsChaveCte = String.Empty
		_dtEmissaoCTRCEmitido = Nothing
		_dtEmissaoNF = Nothing
		_icSincronizado = Nothing
		_noCTRCEmitido = Nothing
		_noModalidadeFrete = Nothing
		_noNf = Nothing
		_vlBaseCalculoIcms = Nothing
		_vlFrete = Nothing
		_vlIcms = Nothing
		_vlIsenta = Nothing
		_vlNf = Nothing
		_vlOutras = Nothing
		_noCheckSum = Nothing

	End Sub

	''' <summary>
	''' Consulta se Objeto Foi Modificado
	''' </summary>
	Public Function FoiAtualizado() As Boolean
		' Only the data setters raise this flag and only _consultar clears it, so True means a
		' data property changed since the last load, or since construction if the object was never
		' loaded.
		Return _icFoiAtualizado
	End Function

	''' <summary>
	''' Definição do BDados, não deve ser utilizado esse método
	''' </summary>
	Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		' Replaces the BancoDeDados reference used by all later DAL calls from this object; clones
		' made afterwards receive the new reference.
		_BDados = BDados
	End Sub

#End Region

#Region " Métodos Internos "
	''' <summary>
	''' Método para Consultar Objeto
	''' </summary>
	Friend Sub _consultar()

		' All three key parts must be non-zero; for example, CdPessoaUsuaria 3, CdTipoCtrc 1 and
		' NoCTRCEmitido 0 throws before any DAL work starts.
		If Not (CdPessoaUsuaria <> 0 _
					 AndAlso CdTipoCtrc <> 0 _
								AndAlso NoCTRCEmitido <> 0) _
								Then
			Throw New Exception("Erro na consulta da CTRCEmitido, não foi informado o código para pesquisa")
		End If

		'Cria o objeto DAL
		Dim objDAL As ICTRCEmitidoDAL = FabricaDeDados.FabricarCTRCEmitidoDAL()
		' Declared outside the Try so the Finally block can close it even when the DAL call or a
		' column read fails.
		Dim dr As DbDataReader = Nothing


		' The DAL query receives only the three identifier fields; the remaining arguments are
		' passed as Nothing.
		Try
			'Método no DAL que Pesquisa de CTRCEmitido baseado no seu Identificador
			dr = objDAL._consultar( _
						 BDados _
						 , CdPessoaUsuaria _
						 , CdTipoCtrc _
						 , NoCTRCEmitido _
						 , Nothing _
						 , Nothing _
						 , Nothing _
						 , Nothing _
						 , Nothing _
						 , Nothing _
						 )

			' Only the first row is read. If no row comes back, the fields keep their current
			' values, yet the dirty flag is still cleared below.
			If dr.Read Then

				' Each column goes through its property setter, so a DBNull maps to the type's
				' default value (String.Empty for Ds_ChaveCte). Loading therefore raises the dirty
				' flag, which is why it is reset after the block.
				If Not dr("Cd_Cfop") Is DBNull.Value Then CdCfop = dr("Cd_Cfop") Else CdCfop = Nothing
				If Not dr("Cd_Cliente") Is DBNull.Value Then CdCliente = dr("Cd_Cliente") Else CdCliente = Nothing
				If Not dr("Cd_ClienteNF") Is DBNull.Value Then CdClienteNF = dr("Cd_ClienteNF") Else CdClienteNF = Nothing
				If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else CdPessoaUsuaria = Nothing
				If Not dr("Cd_TipoCtrc") Is DBNull.Value Then CdTipoCtrc = dr("Cd_TipoCtrc") Else CdTipoCtrc = Nothing
				If Not dr("Cd_TipoNF") Is DBNull.Value Then CdTipoNF = dr("Cd_TipoNF") Else CdTipoNF = Nothing
				If Not dr("Ds_ChaveCte") Is DBNull.Value Then DsChaveCte = dr("Ds_ChaveCte") Else DsChaveCte = String.Empty
				If Not dr("Dt_EmissaoCTRCEmitido") Is DBNull.Value Then DtEmissaoCTRCEmitido = dr("Dt_EmissaoCTRCEmitido") Else DtEmissaoCTRCEmitido = Nothing
				If Not dr("Dt_EmissaoNF") Is DBNull.Value Then DtEmissaoNF = dr("Dt_EmissaoNF") Else DtEmissaoNF = Nothing
				If Not dr("Ic_Sincronizado") Is DBNull.Value Then IcSincronizado = dr("Ic_Sincronizado") Else IcSincronizado = Nothing
				If Not dr("No_CTRCEmitido") Is DBNull.Value Then NoCTRCEmitido = dr("No_CTRCEmitido") Else NoCTRCEmitido = Nothing
				If Not dr("No_ModalidadeFrete") Is DBNull.Value Then NoModalidadeFrete = dr("No_ModalidadeFrete") Else NoModalidadeFrete = Nothing
				If Not dr("No_Nf") Is DBNull.Value Then NoNf = dr("No_Nf") Else NoNf = Nothing
				If Not dr("Vl_BaseCalculoIcms") Is DBNull.Value Then VlBaseCalculoIcms = dr("Vl_BaseCalculoIcms") Else VlBaseCalculoIcms = Nothing
				If Not dr("Vl_Frete") Is DBNull.Value Then VlFrete = dr("Vl_Frete") Else VlFrete = Nothing
				If Not dr("Vl_Icms") Is DBNull.Value Then VlIcms = dr("Vl_Icms") Else VlIcms = Nothing
				If Not dr("Vl_Isenta") Is DBNull.Value Then VlIsenta = dr("Vl_Isenta") Else VlIsenta = Nothing
				If Not dr("Vl_Nf") Is DBNull.Value Then VlNf = dr("Vl_Nf") Else VlNf = Nothing
				If Not dr("Vl_Outras") Is DBNull.Value Then VlOutras = dr("Vl_Outras") Else VlOutras = Nothing
				If Not dr("No_CheckSum") Is DBNull.Value Then NoCheckSum = dr("No_CheckSum") Else NoCheckSum = Nothing

			End If

			' Marks the object as matching the database after a load; without this, every consult
			' would leave FoiAtualizado True.
			_icFoiAtualizado = False

		Catch ex As Exception
			Throw ex
		Finally
			' Closes the reader on both success and failure, so no open reader is left on the
			' connection.
			If Not dr Is Nothing Then
				dr.Close()
			End If
		End Try

	End Sub

	''' <summary>
	''' Verifica se deve incluir ou alterar o objeto
	''' </summary>
	Friend Sub _salvar()

		Try
			' Explicit edit modes skip the database round trip that the fallback branch needs.
			If NoEdicaoObjeto = TipoEdicao.Incluindo Then
				_incluir()
			ElseIf NoEdicaoObjeto = TipoEdicao.Editando Then
				_alterar()
			Else
				' Neither mode is set, so this asks the DAL whether a row with this key exists,
				' then updates it if so and inserts otherwise, making the save behave as an
				' upsert.
				If _
				FabricaDeDados.FabricarCTRCEmitidoDAL()._existe( _
						  BDados _
						  , CdPessoaUsuaria _
						  , CdTipoCtrc _
						  , NoCTRCEmitido _
						  ) Then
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
	''' Método para Inclusão no Banco de Dados
	''' </summary>
	Friend Function _incluir() As Integer

		Try

			' Validation runs before the DAL insert, so a validation exception prevents the
			' insert.
			Dim DAL As ICTRCEmitidoDAL = FabricaDeDados.FabricarCTRCEmitidoDAL()

			'Call the function to validate all the properties and enable the validation exception
			_validar()

			'Call DAL method to insert
			DAL._incluir(BDados, Me)

		Catch ex As Exception
			Throw ex
		End Try

	End Function


	''' <summary>
	''' Método para Alteração no Banco de Dados
	''' </summary>
	Friend Function _alterar()

		Try

			'Chama função que valida propriedades e dispara a exceção de validação
			_validar()

			' Validation has already run above. The update is skipped entirely when the stored row
			' equals this object, so saving an unchanged object issues no write.
			Dim DAL As ICTRCEmitidoDAL = FabricaDeDados.FabricarCTRCEmitidoDAL()

			'Chama o select para verificar se o objeto mudou
			If _registroFoiAlterado() Then

				'Chama Método do DAL
				DAL._alterar(BDados, Me)

			End If

		Catch ex As Exception
			Throw ex
		End Try

	End Function

	''' <summary>
	''' Método para Exclusão no Banco de Dados
	''' </summary>
	Friend Sub _excluir()

		Try
			Dim DAL As ICTRCEmitidoDAL = FabricaDeDados.FabricarCTRCEmitidoDAL()


			' Deletes by the three key fields only; no validation or existence check runs first,
			' and the other field values play no part.
			DAL._excluir( _
			BDados _
			, CdPessoaUsuaria _
			, CdTipoCtrc _
			, NoCTRCEmitido _
			)


		Catch ex As Exception
			Throw ex
		End Try

	End Sub

	''' <summary>
	''' Método Para Verificar se o Registro no Banco de Dados é Diferente do Objeto Corrente
	''' </summary>
	''' <returns>True caso tenha ocorrido alteração, False em Outros Casos</returns>
	Friend Function _registroFoiAlterado() As Boolean

		'Cria Objeto CTRCEmitidoBO com o Item do Banco de Dados
		Dim objBanco As CTRCEmitidoBO = _clonarObjeto()

		' The clone carries this object's key, so this reload replaces its fields with the stored
		' row; if no row exists, the clone keeps this object's values and the method reports
		' False.
		Call objBanco._consultar()

		'Se os objetos não são iguais, então retorna True (se foi alterado)
		Return Not _objetoEIgual(objBanco)

	End Function

	''' <summary>
	''' Método que Clona o Objeto Para Outro Objeto Novo
	''' </summary>
	Friend Function _clonarObjeto() As CTRCEmitidoBO
		' The clone shares this object's BDados. Only the nineteen data fields are copied, while
		' NoCheckSum, edit mode and sync flag start at their defaults. The setters leave the
		' clone's dirty flag True whenever any copied value is non-default.
		Dim Retorno As New CTRCEmitidoBO(BDados)

		With Retorno
			.CdCfop = Me.CdCfop
			.CdCliente = Me.CdCliente
			.CdClienteNF = Me.CdClienteNF
			.CdPessoaUsuaria = Me.CdPessoaUsuaria
			.CdTipoCtrc = Me.CdTipoCtrc
			.CdTipoNF = Me.CdTipoNF
			.DsChaveCte = Me.DsChaveCte
			.DtEmissaoCTRCEmitido = Me.DtEmissaoCTRCEmitido
			.DtEmissaoNF = Me.DtEmissaoNF
			.IcSincronizado = Me.IcSincronizado
			.NoCTRCEmitido = Me.NoCTRCEmitido
			.NoModalidadeFrete = Me.NoModalidadeFrete
			.NoNf = Me.NoNf
			.VlBaseCalculoIcms = Me.VlBaseCalculoIcms
			.VlFrete = Me.VlFrete
			.VlIcms = Me.VlIcms
			.VlIsenta = Me.VlIsenta
			.VlNf = Me.VlNf
			.VlOutras = Me.VlOutras

		End With

		Return Retorno

	End Function

	''' <summary>
	''' Verifica se um objeto é igual ao outro
	''' </summary>
	Friend Function _objetoEIgual(CTRCEmitidoBO As CTRCEmitidoBO) As Boolean

		With CTRCEmitidoBO

			' Fields are compared in declaration order and the first mismatch returns False;
			' NoCheckSum is not compared. Dates must match exactly, and strings follow VB rules,
			' so Nothing and String.Empty count as equal.
			If Not (.CdCfop = CdCfop) Then Return False
			If Not (.CdCliente = CdCliente) Then Return False
			If Not (.CdClienteNF = CdClienteNF) Then Return False
			If Not (.CdPessoaUsuaria = CdPessoaUsuaria) Then Return False
			If Not (.CdTipoCtrc = CdTipoCtrc) Then Return False
			If Not (.CdTipoNF = CdTipoNF) Then Return False
			If Not (.DsChaveCte = DsChaveCte) Then Return False
			If Not (.DtEmissaoCTRCEmitido = DtEmissaoCTRCEmitido) Then Return False
			If Not (.DtEmissaoNF = DtEmissaoNF) Then Return False
			If Not (.IcSincronizado = IcSincronizado) Then Return False
			If Not (.NoCTRCEmitido = NoCTRCEmitido) Then Return False
			If Not (.NoModalidadeFrete = NoModalidadeFrete) Then Return False
			If Not (.NoNf = NoNf) Then Return False
			If Not (.VlBaseCalculoIcms = VlBaseCalculoIcms) Then Return False
			If Not (.VlFrete = VlFrete) Then Return False
			If Not (.VlIcms = VlIcms) Then Return False
			If Not (.VlIsenta = VlIsenta) Then Return False
			If Not (.VlNf = VlNf) Then Return False
			If Not (.VlOutras = VlOutras) Then Return False

		End With

		' Reached only when all nineteen data fields match.
		Return True
	End Function

	''' <summary>
	''' Consulta o Identificador 
	''' </summary>
	Private Function _consultarIdentificadorCTRCEmitido(ByRef dal As ICTRCEmitidoDAL) As Integer
		' Delegates to the DAL with this object's BDados and returns whatever identifier that
		' query yields.
		Return dal._consultarIdentificador(BDados)
	End Function

#End Region

#Region " Métodos Privados "
	''' <summary>
	''' Método Privado Que Valida o Objeto, se for inválido dispara uma exceção
	''' </summary>
	Private Sub _validar()

		Dim objDAL As ICTRCEmitidoDAL = FabricaDeDados.FabricarCTRCEmitidoDAL()

		' Holds the validation entries passed to ErroValidacaoException; MotivoErro decides
		' whether that exception is thrown.
		Dim ListaExceptionValidacaoVO As New List(Of ExceptionValidacaoVO)
		Dim MotivoErro As Boolean = False


		' Objects being synchronised skip validation entirely, before any error check.
		If _icSincronizando Then
			Return
		End If

		'It not validates causes an Exception
		If MotivoErro Then
			' The message embeds CdCfop, and the exception carries the collected
			' ExceptionValidacaoVO list for the caller.
			Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdCfop.ToString), Nothing, ListaExceptionValidacaoVO)
		End If


	End Sub
#End Region

End Class
