#Region " Imports "

Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Transactions

#End Region

''' <summary>
''' Holds one card-sales summary row. Setters raise _icFoiAtualizado only when the new value
''' differs, so assigning a value equal to the current one never marks the object as changed.
''' </summary>
Public Class ResumoDeVendaEDIBO

#Region " Declaração de Atributos "

	Private _conexao As System.Data.Common.DbConnection

	Private _dtCredito As Date
	Private _dtResumoVenda As DateTime
	Private _idAdministradoraCartao As Int32
	Private _idArquivoEDI As Int32
	Private _idBandeira As Int32
	Private _idResumoDeVenda As Int32
	Private _noAgencia As Int32
	Private _noBanco As Int32
	Private _noConta As Int32
	Private _noEstabelecimento As Int32
	Private _noResumoDeVenda As Int32
	Private _noTipoResumoVenda As Int32
	Private _IcVendaGeradaPeloRecebimento As Boolean
	Private _qtComprovanteVendaAceito As Int32
	Private _qtComprovanteVendaRejeitado As Int32
	Private _vlBruto As Decimal
	Private _vlDesconto As Decimal
	Private _vlGorjeta As Decimal
	Private _vlLiquido As Decimal
	Private _vlRejeitado As Decimal
	Private _vlTaxaServico As Decimal
	Private _dsIdentificadorUnico As String
	Private _qtParcela As Int32
	Private _noParcela As Int32

	Private _DsTipoNaAdministradoraEDI As String
	Private _DtCapturaTransacao As Date
	Private _TxComissao As Decimal
	Private _TxGarantia As Decimal

	Private _noCheckSum As Int32
	Private _noEdicaoObjeto As TipoEdicao
	Private _icSincronizando As Boolean

	Dim _BDados As BancoDeDados
	''' <summary>
	''' Nothing for a Boolean is False, so a new object starts as unchanged.
	''' </summary>
	Private _icFoiAtualizado As Boolean = Nothing

#End Region

	''' <summary>
	''' The given BancoDeDados is kept as is, and every DAL call in this class goes through it.
	''' DefinirBDados replaces it later.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub
#Region " Propriedades "

	Public Property DtCredito() As Date
		Get
			Return _dtCredito
		End Get
		Set(ByVal value As Date)
			' Comparing before assigning keeps the change flag untouched when the same value
			' is set again, as happens when a row is reloaded.
			If _dtCredito <> value Then
				_dtCredito = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DtResumoVenda() As Date
		Get
			Return _dtResumoVenda
		End Get
		Set(ByVal value As Date)
			If _dtResumoVenda <> value Then
				_dtResumoVenda = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property IdAdministradoraCartao() As Int32
		Get
			Return _idAdministradoraCartao
		End Get
		Set(ByVal value As Int32)
			If _idAdministradoraCartao <> value Then
				_idAdministradoraCartao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property IdArquivoEDI() As Int32
		Get
			Return _idArquivoEDI
		End Get
		Set(ByVal value As Int32)
			If _idArquivoEDI <> value Then
				_idArquivoEDI = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property IdBandeira() As Int32
		Get
			Return _idBandeira
		End Get
		Set(ByVal value As Int32)
			If _idBandeira <> value Then
				_idBandeira = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property IdResumoDeVenda() As Int32
		Get
			Return _idResumoDeVenda
		End Get
		Set(ByVal value As Int32)
			If _idResumoDeVenda <> value Then
				_idResumoDeVenda = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoAgencia() As Int32
		Get
			Return _noAgencia
		End Get
		Set(ByVal value As Int32)
			If _noAgencia <> value Then
				_noAgencia = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoBanco() As Int32
		Get
			Return _noBanco
		End Get
		Set(ByVal value As Int32)
			If _noBanco <> value Then
				_noBanco = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoConta() As Int32
		Get
			Return _noConta
		End Get
		Set(ByVal value As Int32)
			If _noConta <> value Then
				_noConta = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoEstabelecimento() As Int32
		Get
			Return _noEstabelecimento
		End Get
		Set(ByVal value As Int32)
			If _noEstabelecimento <> value Then
				_noEstabelecimento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoResumoDeVenda() As Int32
		Get
			Return _noResumoDeVenda
		End Get
		Set(ByVal value As Int32)
			If _noResumoDeVenda <> value Then
				_noResumoDeVenda = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoTipoResumoVenda() As Int32
		Get
			Return _noTipoResumoVenda
		End Get
		Set(ByVal value As Int32)
			If _noTipoResumoVenda <> value Then
				_noTipoResumoVenda = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property IcVendaGeradaPeloRecebimento As Boolean
		Get
			Return _IcVendaGeradaPeloRecebimento
		End Get
		Set(value As Boolean)
			If _IcVendaGeradaPeloRecebimento <> value Then
				_IcVendaGeradaPeloRecebimento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property QtComprovanteVendaAceito() As Int32
		Get
			Return _qtComprovanteVendaAceito
		End Get
		Set(ByVal value As Int32)
			If _qtComprovanteVendaAceito <> value Then
				_qtComprovanteVendaAceito = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property QtComprovanteVendaRejeitado() As Int32
		Get
			Return _qtComprovanteVendaRejeitado
		End Get
		Set(ByVal value As Int32)
			If _qtComprovanteVendaRejeitado <> value Then
				_qtComprovanteVendaRejeitado = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlBruto() As Decimal
		Get
			Return _vlBruto
		End Get
		Set(ByVal value As Decimal)
			If _vlBruto <> value Then
				_vlBruto = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlDesconto() As Decimal
		Get
			Return _vlDesconto
		End Get
		Set(ByVal value As Decimal)
			If _vlDesconto <> value Then
				_vlDesconto = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlGorjeta() As Decimal
		Get
			Return _vlGorjeta
		End Get
		Set(ByVal value As Decimal)
			If _vlGorjeta <> value Then
				_vlGorjeta = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlLiquido() As Decimal
		Get
			Return _vlLiquido
		End Get
		Set(ByVal value As Decimal)
			If _vlLiquido <> value Then
				_vlLiquido = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlRejeitado() As Decimal
		Get
			Return _vlRejeitado
		End Get
		Set(ByVal value As Decimal)
			If _vlRejeitado <> value Then
				_vlRejeitado = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlTaxaServico() As Decimal
		Get
			Return _vlTaxaServico
		End Get
		Set(ByVal value As Decimal)
			If _vlTaxaServico <> value Then
				_vlTaxaServico = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsIdentificadorUnico() As String
		Get
			Return _dsIdentificadorUnico
		End Get
		Set(ByVal value As String)
			If _dsIdentificadorUnico <> value Then
				_dsIdentificadorUnico = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property QtParcela() As Int32
		Get
			Return _qtParcela
		End Get
		Set(ByVal value As Int32)
			If _qtParcela <> value Then
				_qtParcela = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoParcela() As Int32
		Get
			Return _noParcela
		End Get
		Set(ByVal value As Int32)
			If _noParcela <> value Then
				_noParcela = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsTipoNaAdministradoraEDI() As String
		Get
			Return _DsTipoNaAdministradoraEDI
		End Get
		Set(ByVal value As String)
			If _DsTipoNaAdministradoraEDI <> value Then
				_DsTipoNaAdministradoraEDI = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DtCapturaTransacao() As Date
		Get
			Return _DtCapturaTransacao
		End Get
		Set(ByVal value As Date)
			If _DtCapturaTransacao <> value Then
				_DtCapturaTransacao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property TxComissao() As Decimal
		Get
			Return _TxComissao
		End Get
		Set(ByVal value As Decimal)
			If _TxComissao <> value Then
				_TxComissao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property TxGarantia() As Decimal
		Get
			Return _TxGarantia
		End Get
		Set(ByVal value As Decimal)
			If _TxGarantia <> value Then
				_TxGarantia = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoCheckSum() As Int32
		Get
			Return _noCheckSum
		End Get
		Set(ByVal value As Int32)
			' This setter assigns without comparing and never raises the change flag, so
			' loading the checksum does not count as an edit.
			_noCheckSum = value
		End Set
	End Property

	' <summary>
	' Indica qual a operação que será realizada quando o Fachadas.Salvar, 
	' se estiver como Incluir irá incluir, se estiver como Alterar irá Alterar</summary>
	Public Property NoEdicaoObjeto() As TipoEdicao
		Get
			Return _noEdicaoObjeto
		End Get
		Set(ByVal value As TipoEdicao)
			' Setting the edit mode does not mark the object as changed. It only steers which
			' path _salvar takes.
			_noEdicaoObjeto = value
		End Set
	End Property

	' <summary>
	' Se esta propriedade estiver true, indica que o objeto foi trazido do servidor pqra ser atualizado local, por 
	' tanto, na sincronismo automatico não é necessário enviar este objeto de volta, pois ele ja esta atualizado
	' em ambos bancos. Esta prpriedade e manipulado via programação e não pelo usuario</summary>
	Public Property IcSincronizando() As Boolean
		Get
			Return _icSincronizando
		End Get
		Set(ByVal pIcSincronizando As Boolean)

			' This flag is not read by any persistence method of this class, and setting it
			' does not mark the object as changed.
			_icSincronizando = pIcSincronizando

		End Set
	End Property

#End Region

	Public ReadOnly Property BDados As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property

#Region " -- Métodos de Objeto -- "

	Public Sub Limpar()

		' Assigning Nothing gives each field its type default (Date.MinValue for dates, 0 for
		' numbers). The change flag, NoEdicaoObjeto and IcSincronizando are left as they are.
		_dtCredito = Nothing
		_dtResumoVenda = Nothing
		_idAdministradoraCartao = Nothing
		_idArquivoEDI = Nothing
		_idBandeira = Nothing
		_idResumoDeVenda = Nothing
		_noAgencia = Nothing
		_noBanco = Nothing
		_noConta = Nothing
		_noEstabelecimento = Nothing
		_noResumoDeVenda = Nothing
		_noTipoResumoVenda = Nothing
		_qtComprovanteVendaAceito = Nothing
		_qtComprovanteVendaRejeitado = Nothing
		_vlBruto = Nothing
		_vlDesconto = Nothing
		_vlGorjeta = Nothing
		_vlLiquido = Nothing
		_vlRejeitado = Nothing
		_vlTaxaServico = Nothing
		_noCheckSum = Nothing

	End Sub
	''' <summary>
	''' Reports whether any flagged setter changed a value since the object was created or last
	''' loaded by _consultar. The save path does not consult it.
	''' </summary>
	Public Function FoiAtualizado() As Boolean
		Return _icFoiAtualizado
	End Function

	' <summary>
	' Renova o BDados com um novo ContextoDeConexao
	' </summary>
	Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		' Later DAL calls, and any clone made for comparison, use the new BDados.
		_BDados = BDados
	End Sub

#End Region

#Region " -- Métodos de persistência --"

	' <summary>
	' Consulta o objeto ResumoDeVendaEDIBO com base na chave primaria carregando todas a propriedades do objeto
	' </summary>
	' <remarks>
	' Propriedades necessarias para o funcionamento do metodo 
	'	- Chave Primaria (IdResumoDeVenda)
	' Refêrencia do DAL utilizados neste metodos
	'	- IResumoDeVendaEDIDAL._consultar
	' </remarks>      
	Friend Sub _consultar()

		Dim dal As IResumoDeVendaEDIDAL = FabricaDeDados.FabricarResumoDeVendaEDIDAL
		Dim drResultado As System.Data.Common.DbDataReader = Nothing
		Try
			drResultado = dal._consultar(BDados, String.Empty, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' When no row comes back, every property keeps its previous value and nothing
			' signals the miss to the caller.
			If (drResultado.Read) Then

				' A DBNull column becomes the type default (Date.MinValue, 0 or 0D). After
				' loading, a null column cannot be told apart from a stored zero or minimum
				' date.
				If drResultado("DtCredito") IsNot DBNull.Value Then
					DtCredito = CType(drResultado("DtCredito"), Date)
				Else
					DtCredito = Nothing
				End If

				If drResultado("DtResumoVenda") IsNot DBNull.Value Then
					DtResumoVenda = CType(drResultado("DtResumoVenda"), DateTime)
				Else
					DtResumoVenda = Nothing
				End If

				If drResultado("IdAdministradoraCartao") IsNot DBNull.Value Then
					IdAdministradoraCartao = CType(drResultado("IdAdministradoraCartao"), Int32)
				Else
					IdAdministradoraCartao = Nothing
				End If

				If drResultado("IdArquivoEDI") IsNot DBNull.Value Then
					IdArquivoEDI = CType(drResultado("IdArquivoEDI"), Int32)
				Else
					IdArquivoEDI = Nothing
				End If

				If drResultado("IdBandeira") IsNot DBNull.Value Then
					IdBandeira = CType(drResultado("IdBandeira"), Int32)
				Else
					IdBandeira = Nothing
				End If

				If drResultado("IdResumoDeVenda") IsNot DBNull.Value Then
					IdResumoDeVenda = CType(drResultado("IdResumoDeVenda"), Int32)
				Else
					IdResumoDeVenda = Nothing
				End If

				If drResultado("NoAgencia") IsNot DBNull.Value Then
					NoAgencia = CType(drResultado("NoAgencia"), Int32)
				Else
					NoAgencia = Nothing
				End If

				If drResultado("NoBanco") IsNot DBNull.Value Then
					NoBanco = CType(drResultado("NoBanco"), Int32)
				Else
					NoBanco = Nothing
				End If

				If drResultado("NoConta") IsNot DBNull.Value Then
					NoConta = CType(drResultado("NoConta"), Int32)
				Else
					NoConta = Nothing
				End If

				If drResultado("NoEstabelecimento") IsNot DBNull.Value Then
					NoEstabelecimento = CType(drResultado("NoEstabelecimento"), Int32)
				Else
					NoEstabelecimento = Nothing
				End If

				If drResultado("NoResumoDeVenda") IsNot DBNull.Value Then
					NoResumoDeVenda = CType(drResultado("NoResumoDeVenda"), Int32)
				Else
					NoResumoDeVenda = Nothing
				End If

				If drResultado("NoTipoResumoVenda") IsNot DBNull.Value Then
					NoTipoResumoVenda = CType(drResultado("NoTipoResumoVenda"), Int32)
				Else
					NoTipoResumoVenda = Nothing
				End If

				If drResultado("QtComprovanteVendaAceito") IsNot DBNull.Value Then
					QtComprovanteVendaAceito = CType(drResultado("QtComprovanteVendaAceito"), Int32)
				Else
					QtComprovanteVendaAceito = Nothing
				End If

				If drResultado("QtComprovanteVendaRejeitado") IsNot DBNull.Value Then
					QtComprovanteVendaRejeitado = CType(drResultado("QtComprovanteVendaRejeitado"), Int32)
				Else
					QtComprovanteVendaRejeitado = Nothing
				End If

				If drResultado("VlBruto") IsNot DBNull.Value Then
					VlBruto = CType(drResultado("VlBruto"), Decimal)
				Else
					VlBruto = Nothing
				End If

				If drResultado("VlDesconto") IsNot DBNull.Value Then
					VlDesconto = CType(drResultado("VlDesconto"), Decimal)
				Else
					VlDesconto = Nothing
				End If

				If drResultado("VlGorjeta") IsNot DBNull.Value Then
					VlGorjeta = CType(drResultado("VlGorjeta"), Decimal)
				Else
					VlGorjeta = Nothing
				End If

				If drResultado("VlLiquido") IsNot DBNull.Value Then
					VlLiquido = CType(drResultado("VlLiquido"), Decimal)
				Else
					VlLiquido = Nothing
				End If

				If drResultado("VlRejeitado") IsNot DBNull.Value Then
					VlRejeitado = CType(drResultado("VlRejeitado"), Decimal)
				Else
					VlRejeitado = Nothing
				End If

				If drResultado("VlTaxaServico") IsNot DBNull.Value Then
					VlTaxaServico = CType(drResultado("VlTaxaServico"), Decimal)
				Else
					VlTaxaServico = Nothing
				End If

				If drResultado("No_CheckSum") IsNot DBNull.Value Then
					NoCheckSum = CType(drResultado("No_CheckSum"), Int32)
				Else
					NoCheckSum = Nothing
				End If

			End If

			' Every setter called while loading raises the change flag, so it is cleared
			' afterwards. This sits outside the If, so an empty result also leaves the object
			' marked unchanged.
			_icFoiAtualizado = False

		Catch excecao As Exception

			Throw excecao

		Finally

			' The Finally block closes the reader on success and on failure, so the connection
			' in BDados is not left with an open reader.
			If drResultado IsNot Nothing Then
				drResultado.Close()
			End If

		End Try

	End Sub

	' <summary>
	' Verifica se existe o objeto ResumoDeVendaEDIBO e se existe será realizado uma alteração no registro
	' senão existir será feito a inclusão do novo objeto
	' </summary>
	' <remarks>
	' Refêrencia do DAL utilizados neste metodos
	'	- IResumoDeVendaEDIDAL._existe
	' </remarks>

	Friend Sub _salvar()
		Try
			' Modificação realizada para corrigir BUG identificado na rotina de DE PARA
			' onde a chave era mapeada como Nothing e ao salvar o mapeamento a ChavePrimaria
			' correta era desconsiderada.
			' caso um objeto em NoEdicaoObjeto estiver com valor de Incluir, 
			' o sistema gravar irá lançar um exceção caso já exista um registro para sobreescrever
			' com o valor desta ChavePrimaria

			If NoEdicaoObjeto = TipoEdicao.Incluir Then
				_incluir()
			ElseIf NoEdicaoObjeto = TipoEdicao.Alterar Then
				' Alterar goes straight to the update path, which itself writes only when the
				' stored row differs.
				_alterar()
			Else
				' Any NoEdicaoObjeto value other than Incluir or Alterar asks the DAL whether
				' the row exists, then updates or inserts.
				Dim dal As IResumoDeVendaEDIDAL = FabricaDeDados.FabricarResumoDeVendaEDIDAL
				If dal._existe(BDados) Then
					_alterar()
				Else
					_incluir()
				End If
			End If

		Catch excecao As Exception

			Throw excecao

		End Try

	End Sub

	' <summary>
	' Responsavel por realizar chamada do metodo de inclusão no DAL
	' </summary>
	' <remarks>
	' Refêrencia do DAL utilizados neste metodos
	'	- IResumoDeVendaEDIDAL._incluir
	' </remarks>
	Friend Function _incluir() As Int32

		Try
			Dim dal As IResumoDeVendaEDIDAL = FabricaDeDados.FabricarResumoDeVendaEDIDAL
			If IdResumoDeVenda = 0 Then IdResumoDeVenda = _consultarIdentificadorResumoDeVendaEDI(dal)

			' Validation runs before the DAL call, so a validation exception stops the insert
			' before anything is written.
			_validar()

			' The whole object is passed to the DAL, so every property, including ones the
			' update comparison ignores, is sent on insert.
			dal._incluir(BDados, Me)

		Catch excecao As Exception

			Throw excecao

		End Try
		Return IdResumoDeVenda

	End Function

	' <summary>
	' Verifica se registro foi alterado, se sim executa o metodo de alteração no DAL
	' </summary>
	' <remarks>
	' Refêrencia do DAL utilizados neste metodos 
	'	- IResumoDeVendaEDIDAL._alterar
	' </remarks>
	Friend Function _alterar() As Object

		Try

			' Validation runs before the stored row is read, so a failing object never reaches
			' the comparison or the update.
			_validar()

			Dim dal As IResumoDeVendaEDIDAL = FabricaDeDados.FabricarResumoDeVendaEDIDAL

			' The decision to write comes from a fresh database read, not from FoiAtualizado.
			' An Alterar on unchanged data costs one read and no write.
			If _registroFoiAlterado() Then
				dal._alterar(BDados, Me)
			End If

		Catch excecao As Exception

			Throw excecao

		End Try

	End Function

	' <summary>
	' Exclui um objeto da base de dados com base em sua chave primaria
	' </summary>
	' <remarks>
	' Refêrencia do DAL utilizados neste metodos 
	'	- IResumoDeVendaEDIDAL._excluir
	' </remarks>
	Friend Sub _excluir()

		Try
			Dim dal As IResumoDeVendaEDIDAL = FabricaDeDados.FabricarResumoDeVendaEDIDAL
			' The record to delete is identified through BDados and the DAL, not through any
			' property read here.
			dal._excluir(BDados)

		Catch excecao As Exception

			Throw excecao

		End Try

	End Sub

	' <summary>
	' Retorna se o registro atual teve alterações em relação ao registro persistido na 
	' base de dados</summary>
	' <remarks>
	' Propriedades necessarias para o funcionamento do metodo 
	'	- Chave Primaria (IdResumoDeVenda)
	' Metodos necessarius para o funcionamento 
	'	- _objetoEIgual
	' </remarks>      
	Friend Function _registroFoiAlterado() As Boolean
		Dim ObjetoNoBanco As ResumoDeVendaEDIBO
		' The copy shares this object's BDados, so the stored row is read through the same
		' connection context. _consultar then overwrites the copied values. If no row is
		' found, the copy keeps the current values, compares equal, and no update is issued.
		ObjetoNoBanco = _clonarObjeto()
		ObjetoNoBanco._consultar()

		Return Not _objetoEIgual(ObjetoNoBanco)

	End Function

	' <summary>
	' Retorna uma nova intancia do objeto com todas as propriedades iguais ao objeto de origem
	' </summary>
	Friend Function _clonarObjeto() As ResumoDeVendaEDIBO

		' The fields copied here are exactly the fields _objetoEIgual compares. Keep the two
		' lists in step, or a missing field would compare a default value against the current
		' one.
		Dim ResumoDeVendaEDIBONovo As New ResumoDeVendaEDIBO(BDados)
		With ResumoDeVendaEDIBONovo
			.DtCredito = DtCredito
			.DtResumoVenda = DtResumoVenda
			.IdAdministradoraCartao = IdAdministradoraCartao
			.IdArquivoEDI = IdArquivoEDI
			.IdBandeira = IdBandeira
			.IdResumoDeVenda = IdResumoDeVenda
			.NoAgencia = NoAgencia
			.NoBanco = NoBanco
			.NoConta = NoConta
			.NoEstabelecimento = NoEstabelecimento
			.NoResumoDeVenda = NoResumoDeVenda
			.NoTipoResumoVenda = NoTipoResumoVenda
			.QtComprovanteVendaAceito = QtComprovanteVendaAceito
			.QtComprovanteVendaRejeitado = QtComprovanteVendaRejeitado
			.VlBruto = VlBruto
			.VlDesconto = VlDesconto
			.VlGorjeta = VlGorjeta
			.VlLiquido = VlLiquido
			.VlRejeitado = VlRejeitado
			.VlTaxaServico = VlTaxaServico
		End With

		Return ResumoDeVendaEDIBONovo

	End Function

	' <summary>
	' Efetua a comparação deste objeto com o objeto passado
	' </summary>
	Friend Function _objetoEIgual(ByVal ResumoDeVendaEDIBO As ResumoDeVendaEDIBO) As Boolean

		With ResumoDeVendaEDIBO
			' Checks run in order and stop at the first difference. Only the fields listed
			' here count. A change limited to NoCheckSum, DsIdentificadorUnico, QtParcela,
			' NoParcela, DsTipoNaAdministradoraEDI, DtCapturaTransacao, TxComissao, TxGarantia
			' or IcVendaGeradaPeloRecebimento makes the object compare equal to the stored
			' one.
			If .DtCredito <> DtCredito Then
				Return False
			ElseIf .DtResumoVenda <> DtResumoVenda Then
				Return False
			ElseIf Not .IdAdministradoraCartao = IdAdministradoraCartao Then
				Return False
			ElseIf Not .IdArquivoEDI = IdArquivoEDI Then
				Return False
			ElseIf Not .IdBandeira = IdBandeira Then
				Return False
			ElseIf Not .IdResumoDeVenda = IdResumoDeVenda Then
				Return False
			ElseIf Not .NoAgencia = NoAgencia Then
				Return False
			ElseIf Not .NoBanco = NoBanco Then
				Return False
			ElseIf Not .NoConta = NoConta Then
				Return False
			ElseIf Not .NoEstabelecimento = NoEstabelecimento Then
				Return False
			ElseIf Not .NoResumoDeVenda = NoResumoDeVenda Then
				Return False
			ElseIf Not .NoTipoResumoVenda = NoTipoResumoVenda Then
				Return False
			ElseIf Not .QtComprovanteVendaAceito = QtComprovanteVendaAceito Then
				Return False
			ElseIf Not .QtComprovanteVendaRejeitado = QtComprovanteVendaRejeitado Then
				Return False
			ElseIf .VlBruto <> VlBruto Then
				Return False
			ElseIf .VlDesconto <> VlDesconto Then
				Return False
			ElseIf .VlGorjeta <> VlGorjeta Then
				Return False
			ElseIf .VlLiquido <> VlLiquido Then
				Return False
			ElseIf .VlRejeitado <> VlRejeitado Then
				Return False
			ElseIf .VlTaxaServico <> VlTaxaServico Then
				Return False
			Else
				Return True
			End If

		End With
	End Function

	' <summary>
	' Consulta no banco de dados o valor da ultima chave primaria e soma 1 criando um novo valor de chave inexistente
	' </summary>
	' <remarks>
	' Refêrencia do DAL utilizados neste metodos 
	'	- IResumoDeVendaEDIDAL._consultarIdentificador
	' </remarks> 
	Private Function _consultarIdentificadorResumoDeVendaEDI(ByRef dal As IResumoDeVendaEDIDAL) As Int32
		Return dal._consultarIdentificador(BDados)
	End Function

	' <summary>
	' Este emtodo é chamado pelo metodo _salvar antes de submeter o objeto a inclusão.
	' Caso o objeto necessite ser validado antes de incuir/salvar ele, deve ser implementado neste metodo
	' </summary>
	Private Sub _validar()

		' Lista de erros da valição
		Dim listaErros As New System.Collections.Generic.List(Of ExceptionValidacaoVO)

		Dim icErro As Boolean = False
		If icErro Then
			Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.IdResumoDeVenda.ToString), Nothing, listaErros)
		End If
	End Sub

#End Region

End Class
