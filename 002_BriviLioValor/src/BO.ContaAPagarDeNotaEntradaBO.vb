' Holds one ContaAPagarDeNotaEntrada row, identified by CdFornecedor, CdPessoaUsuaria, CdTipoNF,
' NoContasAPagar and NoNota, and keeps a linked ContaAPagarBO record in step with it. Property
' setters mark the object as changed only when a value really differs, and the two query methods
' fill it from a DAL reader and then clear that mark. _salvar chooses _incluir or _alterar from
' NoEdicaoObjeto, or from whether the row already exists. Inserting first creates the ContaAPagar
' when NoContasAPagar is 0, updating writes only when the stored row differs and then updates the
' ContaAPagar, and deleting removes this row before the ContaAPagar. _validar runs before each
' insert and update.
Option Strict On
Imports BriviLio.Valor.Comum

Public Class ContaAPagarDeNotaEntradaBO


	''' <summary>
	''' The first five fields form the key that every DAL call in this class receives, in the order
	''' CdFornecedor, CdPessoaUsuaria, CdTipoNF, NoContasAPagar, NoNota.
	''' </summary>
	Private _cdFornecedor As Int32
	Private _cdPessoaUsuaria As Int32
	Private _cdTipoNF As Byte
	Private _icSincronizado As Boolean
	Private _noContasAPagar As Int32
	Private _noNota As Int32
	Private _cdBancoContaAPagar As Int32
	Private _cdFPag As Byte
	Private _cdPessoa As Int32
	Private _cdTipoContaAPagar As Int32
	Private _dtLancamento As DateTime
	Private _dtVencimento As DateTime
	Private _icLancamentoFeitoPeloSistema As Boolean
	Private _idDocumentoFornecedor As String
	Private _noCodigoBarras As String
	Private _noSeqDespesa As Int32
	Private _noSituacao As Byte
	Private _qtDiasProtesto As Byte
	Private _vlAcrescimo As Decimal 
	Private _vlDebito As Decimal 
	Private _vlDescontos As Decimal 
	Private _vlMoraDiaria As Decimal 
	Private _vlMoraMulta As Decimal 
	Private _vlPagamentos As Decimal 
	Private _vlSaldoDebito As Decimal 
	Private _nmFornecedor As String
	Private _dsContaAPagar As String
	Private _dsSituacao As String
	Private _dsFPag As String

	''' <summary>
	''' Value loaded with the row and compared in _validar with the value now stored, so an edit
	''' based on stale data is refused. Its setter does not mark the object as changed.
	''' </summary>
	Private _noCheckSum as Int32
	''' <summary>
	''' Chooses the path taken by _salvar and turns on the checksum check in _validar when it is
	''' Alterando.
	''' </summary>
	Private _noEdicaoObjeto As Enumerador.TipoEdicao

	''' <summary>
	''' When True, _validar returns without any checks, so key and checksum checks are skipped on
	''' that path.
	''' </summary>
	Private _icSincronizando As Boolean 

	Private _BDados As BancoDeDados
	''' <summary>
	''' Dirty flag. Data setters set it only when the value actually changes. _consultar and
	''' _consultarContaAPagarDeEntrada set it back to False after loading, and FoiAtualizado reports
	''' it.
	''' </summary>
	Private _icFoiAtualizado As Boolean = False
	Private _idConexaoCarregada As Int32


	''' <summary>
	''' Friend, so instances are created only inside this assembly. The database object is only
	''' stored here; every DAL call and every ContaAPagarBO made by this class uses it.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados)

		_BDados = BDados
		
	End Sub


	Public Property CdFornecedor As Int32
	Get
		CdFornecedor = _cdFornecedor
	End Get
	Set (Value As Int32)
		' Writing the same value again returns early, so the dirty flag stays False. For example,
		' setting CdFornecedor to 10 when it is already 10 changes nothing. The other data setters
		' below follow the same pattern.
		if _cdFornecedor = Value Then
			Return
		End If
		_cdFornecedor = Value
		_icFoiAtualizado = True
	End Set
	End Property


	Public Property CdPessoaUsuaria As Int32
	Get
		CdPessoaUsuaria = _cdPessoaUsuaria
	End Get
	Set (Value As Int32)
		if _cdPessoaUsuaria = Value Then
			Return
		End If
		_cdPessoaUsuaria = Value
		_icFoiAtualizado = True
	End Set
	End Property


	Public Property CdTipoNF As Byte
	Get
		CdTipoNF = _cdTipoNF
	End Get
	Set (Value As Byte)
		if _cdTipoNF = Value Then
			Return
		End If
		_cdTipoNF = Value
		_icFoiAtualizado = True
	End Set
	End Property


	Public Property IcSincronizado As Boolean
	Get
		IcSincronizado = _icSincronizado
	End Get
	Set (Value As Boolean)
		if _icSincronizado = Value Then
			Return
		End If
		_icSincronizado = Value
		_icFoiAtualizado = True
	End Set
	End Property


	Public Property NoContasAPagar As Int32
	Get
		NoContasAPagar = _noContasAPagar
	End Get
	Set (Value As Int32)
		if _noContasAPagar = Value Then
			Return
		End If
		_noContasAPagar = Value
		_icFoiAtualizado = True
	End Set
	End Property


	Public Property NoNota As Int32
	Get
		NoNota = _noNota
	End Get
	Set (Value As Int32)
		if _noNota = Value Then
			Return
		End If
		_noNota = Value
		_icFoiAtualizado = True
	End Set
	End Property


	Public Property CdBancoContaAPagar As Int32
	Get
		CdBancoContaAPagar = _cdBancoContaAPagar
	End Get
	Set (Value As Int32)
		if _cdBancoContaAPagar = Value Then
			Return
		End If
		_cdBancoContaAPagar = Value
		_icFoiAtualizado = True
	End Set
	End Property


	Public Property CdFPag As Byte
	Get
		CdFPag = _cdFPag
	End Get
	Set (Value As Byte)
		if _cdFPag = Value Then
			Return
		End If
		_cdFPag = Value
		_icFoiAtualizado = True
	End Set
	End Property


	Public Property CdPessoa As Int32
	Get
		CdPessoa = _cdPessoa
	End Get
	Set (Value As Int32)
		if _cdPessoa = Value Then
			Return
		End If
		_cdPessoa = Value
		_icFoiAtualizado = True
	End Set
	End Property


	Public Property CdTipoContaAPagar As Int32
	Get
		CdTipoContaAPagar = _cdTipoContaAPagar
	End Get
	Set (Value As Int32)
		if _cdTipoContaAPagar = Value Then
			Return
		End If
		_cdTipoContaAPagar = Value
		_icFoiAtualizado = True
	End Set
	End Property


	Public Property DtLancamento As DateTime
	Get
		DtLancamento = _dtLancamento
	End Get
	Set (Value As DateTime)
		if _dtLancamento = Value Then
			Return
		End If
		_dtLancamento = Value
		_icFoiAtualizado = True
	End Set
	End Property


	Public Property DtVencimento As DateTime
	Get
		DtVencimento = _dtVencimento
	End Get
	Set (Value As DateTime)
		if _dtVencimento = Value Then
			Return
		End If
		_dtVencimento = Value
		_icFoiAtualizado = True
	End Set
	End Property


	Public Property IcLancamentoFeitoPeloSistema As Boolean
	Get
		IcLancamentoFeitoPeloSistema = _icLancamentoFeitoPeloSistema
	End Get
	Set (Value As Boolean)
		if _icLancamentoFeitoPeloSistema = Value Then
			Return
		End If
		_icLancamentoFeitoPeloSistema = Value
		_icFoiAtualizado = True
	End Set
	End Property


	Public Property IdDocumentoFornecedor As String
	Get
		IdDocumentoFornecedor = _idDocumentoFornecedor
	End Get
	Set (Value As String)
		' Uses VB string equality, so Nothing and an empty string count as equal here and no
		' change is flagged between them.
		if _idDocumentoFornecedor = Value Then
			Return
		End If
		_idDocumentoFornecedor = Value
		_icFoiAtualizado = True
	End Set
	End Property


	Public Property NoCodigoBarras As String
	Get
		NoCodigoBarras = _noCodigoBarras
	End Get
	Set (Value As String)
		if _noCodigoBarras = Value Then
			Return
		End If
		_noCodigoBarras = Value
		_icFoiAtualizado = True
	End Set
	End Property


	Public Property NoSeqDespesa As Int32
	Get
		NoSeqDespesa = _noSeqDespesa
	End Get
	Set (Value As Int32)
		if _noSeqDespesa = Value Then
			Return
		End If
		_noSeqDespesa = Value
		_icFoiAtualizado = True
	End Set
	End Property


	Public Property NoSituacao As Byte
	Get
		NoSituacao = _noSituacao
	End Get
	Set (Value As Byte)
		if _noSituacao = Value Then
			Return
		End If
		_noSituacao = Value
		_icFoiAtualizado = True
	End Set
	End Property


	Public Property QtDiasProtesto As Byte
	Get
		QtDiasProtesto = _qtDiasProtesto
	End Get
	Set (Value As Byte)
		if _qtDiasProtesto = Value Then
			Return
		End If
		_qtDiasProtesto = Value
		_icFoiAtualizado = True
	End Set
	End Property


	Public Property VlAcrescimo As Decimal 
	Get
		VlAcrescimo = _vlAcrescimo
	End Get
	Set (Value As Decimal )
		if _vlAcrescimo = Value Then
			Return
		End If
		_vlAcrescimo = Value
		_icFoiAtualizado = True
	End Set
	End Property


	Public Property VlDebito As Decimal 
	Get
		VlDebito = _vlDebito
	End Get
	Set (Value As Decimal )
		if _vlDebito = Value Then
			Return
		End If
		_vlDebito = Value
		_icFoiAtualizado = True
	End Set
	End Property


	Public Property VlDescontos As Decimal 
	Get
		VlDescontos = _vlDescontos
	End Get
	Set (Value As Decimal )
		if _vlDescontos = Value Then
			Return
		End If
		_vlDescontos = Value
		_icFoiAtualizado = True
	End Set
	End Property


	Public Property VlMoraDiaria As Decimal 
	Get
		VlMoraDiaria = _vlMoraDiaria
	End Get
	Set (Value As Decimal )
		if _vlMoraDiaria = Value Then
			Return
		End If
		_vlMoraDiaria = Value
		_icFoiAtualizado = True
	End Set
	End Property


	Public Property VlMoraMulta As Decimal 
	Get
		VlMoraMulta = _vlMoraMulta
	End Get
	Set (Value As Decimal )
		if _vlMoraMulta = Value Then
			Return
		End If
		_vlMoraMulta = Value
		_icFoiAtualizado = True
	End Set
	End Property


	Public Property VlPagamentos As Decimal 
	Get
		VlPagamentos = _vlPagamentos
	End Get
	Set (Value As Decimal )
		if _vlPagamentos = Value Then
			Return
		End If
		_vlPagamentos = Value
		_icFoiAtualizado = True
	End Set
	End Property


	Public Property VlSaldoDebito As Decimal 
	Get
		VlSaldoDebito = _vlSaldoDebito
	End Get
	Set (Value As Decimal )
		if _vlSaldoDebito = Value Then
			Return
		End If
		_vlSaldoDebito = Value
		_icFoiAtualizado = True
	End Set
	End Property


	Public Property NmFornecedor As String
	Get
		NmFornecedor = _nmFornecedor
	End Get
	Set (Value As String)
		if _nmFornecedor = Value Then
			Return
		End If
		_nmFornecedor = Value
		_icFoiAtualizado = True
	End Set
	End Property


	Public Property DsContaAPagar As String
	Get
		DsContaAPagar = _dsContaAPagar
	End Get
	Set (Value As String)
		if _dsContaAPagar = Value Then
			Return
		End If
		_dsContaAPagar = Value
		_icFoiAtualizado = True
	End Set
	End Property


	Public Property DsSituacao As String
	Get
		DsSituacao = _dsSituacao
	End Get
	Set (Value As String)
		if _dsSituacao = Value Then
			Return
		End If
		_dsSituacao = Value
		_icFoiAtualizado = True
	End Set
	End Property


	Public Property DsFPag As String
	Get
		DsFPag = _dsFPag
	End Get
	Set (Value As String)
		if _dsFPag = Value Then
			Return
		End If
		_dsFPag = Value
		_icFoiAtualizado = True
	End Set
	End Property


	''' <summary>
	''' Unlike the data properties, this setter and the next two do not touch the dirty flag, so
	''' setting them never makes FoiAtualizado return True.
	''' </summary>
	Public Property NoCheckSum As Int32 
	Get
		NoCheckSum = _noCheckSum
	End Get
	Set (Value As Int32 )
		_noCheckSum = Value
	End Set
	End Property


	Public Property NoEdicaoObjeto As Enumerador.TipoEdicao
	Get
		NoEdicaoObjeto = _noEdicaoObjeto
	End Get
	Set (Value As Enumerador.TipoEdicao)
		_noEdicaoObjeto = Value
	End Set
	End Property


	Public Property IcSincronizando As Boolean
	Get
		IcSincronizando = _icSincronizando
	End Get
	Set (Value As Boolean)
		_icSincronizando = Value
	End Set
	End Property


	Public ReadOnly Property BDados As BancoDeDados
	Get
		BDados = _BDados
	End Get
	End Property

	''' <summary>
	''' Writes the fields directly, so the dirty flag, NoEdicaoObjeto, IcSincronizando and the
	''' database object keep their current values. Dates go back to their default value, and strings
	''' become empty rather than Nothing.
	''' </summary>
	Public Sub Limpar()

		_cdFornecedor = 0
		_cdPessoaUsuaria = 0
		_cdTipoNF = 0
		_icSincronizado = False
		_noNota = 0
		_cdBancoContaAPagar = 0
		_cdFPag = 0
		_cdPessoa = 0
		_cdTipoContaAPagar = 0
		_dtLancamento = Nothing
		_dtVencimento = Nothing
		_icLancamentoFeitoPeloSistema = False
		_idDocumentoFornecedor = String.Empty
		_noCodigoBarras = String.Empty
		_noContasAPagar = 0
		_noSeqDespesa = 0
		_noSituacao = 0
		_qtDiasProtesto = 0
		_vlAcrescimo = 0
		_vlDebito = 0
		_vlDescontos = 0
		_vlMoraDiaria = 0
		_vlMoraMulta = 0
		_vlPagamentos = 0
		_vlSaldoDebito = 0
		_nmFornecedor = String.Empty
		_dsContaAPagar = String.Empty
		_dsSituacao = String.Empty
		_dsFPag = String.Empty
		_noCheckSum = 0

	End Sub
	
	''' <summary>
	''' Reports whether any data property has changed value since construction or since the last
	''' successful load.
	''' </summary>
	Public Function FoiAtualizado() As Boolean
		FoiAtualizado = _icFoiAtualizado
	End Function

	''' <summary>
	''' Replaces the database object used by later queries and saves. Clones and ContaAPagarBO
	''' objects made afterwards pick up the new one.
	''' </summary>
	Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub


	''' <summary>
	''' Needs all five key fields to be non-zero and throws before touching the database otherwise.
	''' The empty string passed as the last argument is where _consultarContaAPagarDeEntrada passes
	''' IdDocumentoFornecedor.
	''' </summary>
	Friend Sub _consultar() 
		if CdPessoaUsuaria = 0 
			Throw New Exception("Erro na consulta da ContaAPagarDeNotaEntrada, não foi informado o código CdPessoaUsuaria para pesquisa")
		End If
		if CdFornecedor = 0 
			Throw New Exception("Erro na consulta da ContaAPagarDeNotaEntrada, não foi informado o código CdFornecedor para pesquisa")
		End If
		if CdTipoNF = 0 
			Throw New Exception("Erro na consulta da ContaAPagarDeNotaEntrada, não foi informado o código CdTipoNF para pesquisa")
		End If
		if NoContasAPagar = 0 
			Throw New Exception("Erro na consulta da ContaAPagarDeNotaEntrada, não foi informado o código NoContasAPagar para pesquisa")
		End If
		if NoNota = 0 
			Throw New Exception("Erro na consulta da ContaAPagarDeNotaEntrada, não foi informado o código NoNota para pesquisa")
		End If

		Dim contariaAPagarDeNotaEntradaDAL As IContaAPagarDeNotaEntradaDAL
		contariaAPagarDeNotaEntradaDAL = FabricaDeDados.FabricarContaAPagarDeNotaEntradaDAL()
		Dim dReader As Common.DbDataReader = Nothing

		Try
			dReader = contariaAPagarDeNotaEntradaDAL._consultar(BDados, CdFornecedor, CdPessoaUsuaria, CdTipoNF, NoContasAPagar, NoNota, "")
			
			' Only the first row is read. If there is no row, every property keeps its previous
			' value, yet the dirty flag is still cleared below.
			If dReader.Read() Then
				If dReader("Cd_Fornecedor") IsNot DBNull.Value Then
					Me.CdFornecedor = CInt(dReader("Cd_Fornecedor"))
				Else
					' Assigning Nothing to a value-type property stores its default (0, False or
					' the default date), so a NULL column ends up the same as zero here.
					Me.CdFornecedor = Nothing
				End If
				If dReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
					Me.CdPessoaUsuaria = CInt(dReader("Cd_PessoaUsuaria"))
				Else
					Me.CdPessoaUsuaria = Nothing
				End If
				If dReader("Cd_TipoNF") IsNot DBNull.Value Then
					Me.CdTipoNF = CByte(dReader("Cd_TipoNF"))
				Else
					Me.CdTipoNF = Nothing
				End If
				If dReader("Ic_Sincronizado") IsNot DBNull.Value Then
					Me.IcSincronizado = CBool(dReader("Ic_Sincronizado"))
				Else
					Me.IcSincronizado = Nothing
				End If
				If dReader("No_Nota") IsNot DBNull.Value Then
					Me.NoNota = CInt(dReader("No_Nota"))
				Else
					Me.NoNota = Nothing
				End If
				If dReader("Cd_BancoContaAPagar") IsNot DBNull.Value Then
					Me.CdBancoContaAPagar = CInt(dReader("Cd_BancoContaAPagar"))
				Else
					Me.CdBancoContaAPagar = Nothing
				End If
				If dReader("Cd_Pessoa") IsNot DBNull.Value Then
					Me.CdPessoa = CInt(dReader("Cd_Pessoa"))
				Else
					Me.CdPessoa = Nothing
				End If
				If dReader("Cd_FPag") IsNot DBNull.Value Then
					Me.CdFPag = CByte(dReader("Cd_FPag"))
				Else
					Me.CdFPag = Nothing
				End If
				' Cd_PessoaUsuaria and Ic_Sincronizado are each read a second time further down.
				' The second read yields the same value, so with the change check in the setter it
				' has no further effect.
				If dReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
					Me.CdPessoaUsuaria = CInt(dReader("Cd_PessoaUsuaria"))
				Else
					Me.CdPessoaUsuaria = Nothing
				End If
				If dReader("Cd_TipoContaAPagar") IsNot DBNull.Value Then
					Me.CdTipoContaAPagar = CInt(dReader("Cd_TipoContaAPagar"))
				Else
					Me.CdTipoContaAPagar = Nothing
				End If
				If dReader("Dt_Lancamento") IsNot DBNull.Value Then
					Me.DtLancamento = CDate(dReader("Dt_Lancamento"))
				Else
					Me.DtLancamento = Nothing
				End If
				If dReader("Dt_Vencimento") IsNot DBNull.Value Then
					Me.DtVencimento = CDate(dReader("Dt_Vencimento"))
				Else
					Me.DtVencimento = Nothing
				End If
				If dReader("Ic_LancamentoFeitoPeloSistema") IsNot DBNull.Value Then
					Me.IcLancamentoFeitoPeloSistema = CBool(dReader("Ic_LancamentoFeitoPeloSistema"))
				Else
					Me.IcLancamentoFeitoPeloSistema = Nothing
				End If
				If dReader("Ic_Sincronizado") IsNot DBNull.Value Then
					Me.IcSincronizado = CBool(dReader("Ic_Sincronizado"))
				Else
					Me.IcSincronizado = Nothing
				End If
				If dReader("Id_DocumentoFornecedor") IsNot DBNull.Value Then
					Me.IdDocumentoFornecedor = CStr(dReader("Id_DocumentoFornecedor"))
				Else
					Me.IdDocumentoFornecedor = String.Empty
				End If
				If dReader("No_CodigoBarras") IsNot DBNull.Value Then
					Me.NoCodigoBarras = CStr(dReader("No_CodigoBarras"))
				Else
					Me.NoCodigoBarras = String.Empty
				End If
				If dReader("No_ContasAPagar") IsNot DBNull.Value Then
					Me.NoContasAPagar = CInt(dReader("No_ContasAPagar"))
				Else
					Me.NoContasAPagar = Nothing
				End If
				If dReader("No_SeqDespesa") IsNot DBNull.Value Then
					Me.NoSeqDespesa = CInt(dReader("No_SeqDespesa"))
				Else
					Me.NoSeqDespesa = Nothing
				End If
				If dReader("No_Situacao") IsNot DBNull.Value Then
					Me.NoSituacao = CByte(dReader("No_Situacao"))
				Else
					Me.NoSituacao = Nothing
				End If
				If dReader("Qt_DiasProtesto") IsNot DBNull.Value Then
					Me.QtDiasProtesto = CByte(dReader("Qt_DiasProtesto"))
				Else
					Me.QtDiasProtesto = Nothing
				End If
				If dReader("Vl_Acrescimo") IsNot DBNull.Value Then
					Me.VlAcrescimo = CDec(dReader("Vl_Acrescimo"))
				Else
					Me.VlAcrescimo = Nothing
				End If
				If dReader("Vl_Debito") IsNot DBNull.Value Then
					Me.VlDebito = CDec(dReader("Vl_Debito"))
				Else
					Me.VlDebito = Nothing
				End If
				If dReader("Vl_Descontos") IsNot DBNull.Value Then
					Me.VlDescontos = CDec(dReader("Vl_Descontos"))
				Else
					Me.VlDescontos = Nothing
				End If
				If dReader("Vl_MoraDiaria") IsNot DBNull.Value Then
					Me.VlMoraDiaria = CDec(dReader("Vl_MoraDiaria"))
				Else
					Me.VlMoraDiaria = Nothing
				End If
				If dReader("Vl_MoraMulta") IsNot DBNull.Value Then
					Me.VlMoraMulta = CDec(dReader("Vl_MoraMulta"))
				Else
					Me.VlMoraMulta = Nothing
				End If
				If dReader("Vl_Pagamentos") IsNot DBNull.Value Then
					Me.VlPagamentos = CDec(dReader("Vl_Pagamentos"))
				Else
					Me.VlPagamentos = Nothing
				End If
				If dReader("Vl_SaldoDebito") IsNot DBNull.Value Then
					Me.VlSaldoDebito = CDec(dReader("Vl_SaldoDebito"))
				Else
					Me.VlSaldoDebito = Nothing
				End If
				If dReader("Nm_Fornecedor") IsNot DBNull.Value Then
					Me.NmFornecedor = CStr(dReader("Nm_Fornecedor"))
				Else
					Me.NmFornecedor = String.Empty
				End If
				If dReader("Ds_ContaAPagar") IsNot DBNull.Value Then
					Me.DsContaAPagar = CStr(dReader("Ds_ContaAPagar"))
				Else
					Me.DsContaAPagar = String.Empty
				End If
				If dReader("DsSituacao") IsNot DBNull.Value Then
					Me.DsSituacao = CStr(dReader("DsSituacao"))
				Else
					Me.DsSituacao = String.Empty
				End If
				If dReader("Ds_FPag") IsNot DBNull.Value Then
					Me.DsFPag = CStr(dReader("Ds_FPag"))
				Else
					Me.DsFPag = String.Empty
				End If
				If dReader("No_CheckSum") IsNot DBNull.Value Then
					' The checksum loaded here is what _validar later compares with the stored
					' value when NoEdicaoObjeto is Alterando.
					Me.NoCheckSum = CInt(dReader("No_CheckSum"))
				Else
					Me.NoCheckSum = 0
				End If
			End If
			' Assignments through the properties above set the dirty flag. Clearing it here makes
			' a freshly loaded object report no changes.
			_icFoiAtualizado = False
		Catch exc As Exception
			Throw exc
		Finally
			' The reader is closed on both success and failure, which frees the connection for the
			' next DAL call.
			If dReader IsNot Nothing Then
				dReader.Close()
			End If
		End Try
	End Sub

	''' <summary>
	''' With Incluindo or Alterando set, the database is not asked. Otherwise the row is updated
	''' only if it exists and NoContasAPagar is positive. For example, NoContasAPagar 0 always leads
	''' to _incluir, which then creates the ContaAPagar first.
	''' </summary>
	Friend Sub _salvar()
		Try
			If NoEdicaoObjeto = Enumerador.TipoEdicao.Incluindo 
				_incluir()
			ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando 
				_alterar()
			Else
				' In this branch NoEdicaoObjeto is neither Incluindo nor Alterando, so if _alterar
				' runs, the checksum comparison in _validar does not.
				Dim contariaAPagarDeNotaEntradaDAL As IContaAPagarDeNotaEntradaDAL
				contariaAPagarDeNotaEntradaDAL = FabricaDeDados.FabricarContaAPagarDeNotaEntradaDAL()

				If contariaAPagarDeNotaEntradaDAL._existe(BDados, CdFornecedor, CdPessoaUsuaria, CdTipoNF, NoContasAPagar, NoNota) AndAlso NoContasAPagar > 0 Then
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
	''' The ContaAPagar must exist before validation, because _validar rejects NoContasAPagar = 0.
	''' When the caller already supplied a number, no ContaAPagar is created and that number is used
	''' as is.
	''' </summary>
	Friend Function _incluir() As Int32
		Try
			Dim contariaAPagarDeNotaEntradaDAL As IContaAPagarDeNotaEntradaDAL
			contariaAPagarDeNotaEntradaDAL = FabricaDeDados.FabricarContaAPagarDeNotaEntradaDAL()
			if NoContasAPagar = 0 Then
			NoContasAPagar = _incluirContaAPagar()
			End If
			_validar()
			
			' The DAL receives the whole object, so every property value at this moment is what
			' gets inserted.
			contariaAPagarDeNotaEntradaDAL._incluir(BDados, Me)
		Catch exc As Exception
			Throw exc
		End Try
	End Function

	''' <summary>
	''' Validation, including the checksum check, runs before the comparison. If the stored row
	''' matches the seven fields compared by _objetoEIgual, neither this row nor the ContaAPagar is
	''' written.
	''' </summary>
	Friend Function _alterar() As Object
		Try
			_validar()
			Dim contariaAPagarDeNotaEntradaDAL As IContaAPagarDeNotaEntradaDAL
			contariaAPagarDeNotaEntradaDAL = FabricaDeDados.FabricarContaAPagarDeNotaEntradaDAL()
			If _registroFoiAlterado() Then
				' This row is written before the ContaAPagar. If _alterarContaAPagar then throws,
				' this row has already been changed unless BDados wraps both in one transaction.
				contariaAPagarDeNotaEntradaDAL._alterar(BDados, Me)
				_alterarContaAPagar()
			End If
		Catch exc As Exception
			Throw exc
		End Try
	End Function 

	Friend Sub _excluir()

		Try
			Dim contariaAPagarDeNotaEntradaDAL As IContaAPagarDeNotaEntradaDAL
			contariaAPagarDeNotaEntradaDAL = FabricaDeDados.FabricarContaAPagarDeNotaEntradaDAL()
			' Deletes by the five key fields, then loads and deletes the linked ContaAPagar by
			' CdPessoaUsuaria and NoContasAPagar. No validation or checksum check runs on this
			' path.
			contariaAPagarDeNotaEntradaDAL._excluir(BDados, CdFornecedor, CdPessoaUsuaria, CdTipoNF, NoContasAPagar, NoNota)
			_excluirContaAPagar()
		Catch exc As Exception
			Throw exc
		End Try

	End Sub

	''' <summary>
	''' Builds a copy holding the key, IcSincronizado and VlDebito, reloads it from the database,
	''' and compares it with this object. For example, a VlDebito of 150 in memory against 120
	''' stored returns True. If no stored row is found, the copy keeps the copied values and the
	''' result is False.
	''' </summary>
	Friend Function _registroFoiAlterado() As Boolean

		Dim coObjeto As ContaAPagarDeNotaEntradaBO
		Dim coObjetoAux As ContaAPagarDeNotaEntradaBO = Me._clonarObjeto()
		coObjetoAux._consultar()
		coObjeto = coObjetoAux

		Return Not Me._objetoEIgual(coObjeto)

	End Function

	''' <summary>
	''' Only the five key fields, IcSincronizado and VlDebito are copied, which is exactly what
	''' _objetoEIgual compares. The copy shares this object's database object.
	''' </summary>
	Friend Function _clonarObjeto() As ContaAPagarDeNotaEntradaBO

		Dim coObjeto As New ContaAPagarDeNotaEntradaBO(BDados)

		With coObjeto
			.CdFornecedor = CdFornecedor
			.CdPessoaUsuaria = CdPessoaUsuaria
			.CdTipoNF = CdTipoNF
			.IcSincronizado = IcSincronizado
			.NoContasAPagar = NoContasAPagar
			.NoNota = NoNota
			.VlDebito = VlDebito
		End With

		Return coObjeto

	End Function

	''' <summary>
	''' Returns False at the first of the seven fields that differs. Other fields such as
	''' DtVencimento or IdDocumentoFornecedor are not compared, so a change only there does not
	''' count as a change in _registroFoiAlterado.
	''' </summary>
	Friend Function _objetoEIgual(ContaAPagarDeNotaEntradaBO As ContaAPagarDeNotaEntradaBO) As Boolean
		With ContaAPagarDeNotaEntradaBO
			If .CdFornecedor <> CdFornecedor Then
				Return False
			ElseIf .CdPessoaUsuaria <> CdPessoaUsuaria Then
				Return False
			ElseIf .CdTipoNF <> CdTipoNF Then
				Return False
			ElseIf .IcSincronizado <> IcSincronizado Then
				Return False
			ElseIf .NoContasAPagar <> NoContasAPagar Then
				Return False
			ElseIf .NoNota <> NoNota Then
				Return False
			ElseIf .VlDebito <> VlDebito Then
				Return False
			Else 
				Return True
			End If
		End With
	End Function

	''' <summary>
	''' Passes the current database object through to the DAL and returns its result unchanged.
	''' </summary>
	Private function _consultarIdentificadorContaAPagarDeNotaEntrada(ByRef dal As IContaAPagarDeNotaEntradaDAL) As Int32
		Return dal._consultarIdentificador(BDados)
	End Function


	''' <summary>
	''' Collects every failed rule into one list and throws a single ErroValidacaoException at the
	''' end, so the caller sees all problems at once rather than only the first.
	''' </summary>
	Private Sub _validar()

		Dim contariaAPagarDeNotaEntradaDAL As IContaAPagarDeNotaEntradaDAL
		contariaAPagarDeNotaEntradaDAL = FabricaDeDados.FabricarContaAPagarDeNotaEntradaDAL()

		Dim listaDeveSer As List(Of ExceptionValidacaoVO)
		listaDeveSer = New List(Of ExceptionValidacaoVO)

		Dim TeveErro As Boolean = false

		If IcSincronizando Then 
			return
		End If

		' Concurrency check. If this object was loaded with NoCheckSum 7 and the stored value is
		' now 8, the edit is refused until the row is queried again.
		If NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then
			Dim NoCheckSumAux As Int32 = contariaAPagarDeNotaEntradaDAL._obterNoCheckSum(BDados, CdFornecedor, CdPessoaUsuaria, CdTipoNF, NoContasAPagar, NoNota)
			
			If NoCheckSumAux <> NoCheckSum  Then
				listaDeveSer.Add(New ExceptionValidacaoVO("NoContasAPagar", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de altera-lo'"))
				TeveErro = True
			End If

		End If
		' A zero key field counts as missing, matching the checks in _consultar. A Nothing loaded
		' from a NULL column also becomes 0 and fails here.
		if CdPessoaUsuaria = 0 
			listaDeveSer.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
			TeveErro = True 
		End If
		if NoContasAPagar = 0 
			listaDeveSer.Add(New ExceptionValidacaoVO("NoContasAPagar", "Obrigatório"))
			TeveErro = True 
		End If
		if CdFornecedor = 0 
			listaDeveSer.Add(New ExceptionValidacaoVO("CdFornecedor", "Obrigatório"))
			TeveErro = True 
		End If
		if CdTipoNF = 0 
			listaDeveSer.Add(New ExceptionValidacaoVO("CdTipoNF", "Obrigatório"))
			TeveErro = True 
		End If
		if NoNota = 0 
			listaDeveSer.Add(New ExceptionValidacaoVO("NoNota", "Obrigatório"))
			TeveErro = True 
		End If


		If TeveErro = True Then
			Throw New ErroValidacaoException(String.Format("Erro na validação da ContaAPagarNotaEntrada {0}", NoContasAPagar.ToString), Nothing, listaDeveSer)
		End If
	End Sub

	
''' <summary>
''' Creates the ContaAPagar using this object's user, supplier (as CdPessoa), document, due date and
''' debit. NoSituacao, CdFPag and CdTipoContaAPagar are set to 1, the saldo starts equal to the
''' debit, and the launch date is the current time.
''' </summary>
Private Function _incluirContaAPagar() As Int32
Dim contaAPagarBO As New ContaAPagarBO(Me.BDados)
		With contaAPagarBO
			.CdPessoaUsuaria = CdPessoaUsuaria
			.CdPessoa = CdFornecedor
			.NoSituacao = 1
			.CdFPag = 1
			.CdTipoContaAPagar = 1
			.IdDocumentoFornecedor = IdDocumentoFornecedor
			.DtVencimento = DtVencimento
			.VlDebito = VlDebito
			.VlSaldoDebito = VlDebito
			.DtLancamento = now()
			.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluindo
			' The number of the new ContaAPagar is read back from contaAPagarBO after this call. A
			' result of 0 is treated as a failed insert and throws.
			._incluir()
		End With
		If contaAPagarBO.NoContasAPagar <> 0 Then
			' Sets NoContasAPagar here as well as returning it, so _incluir's assignment stores
			' the same value again.
			NoContasAPagar = contaAPagarBO.NoContasAPagar
		Else
			Throw new Exception("Erro ao incluir o ContaAPagar o valor NoContasAPagar é : " & contaAPagarBO.NoContasAPagar.ToString())
		End If

		Return contaAPagarBO.NoContasAPagar
	End Function
	
	''' <summary>
	''' Loads the current ContaAPagar, copies the due date, document and debit onto it, and resets
	''' its saldo to the debit. The save happens only when the stored NoSituacao is 1; in any other
	''' state the copied values are discarded without error.
	''' </summary>
	Private Sub _alterarContaAPagar()
		Dim contaAPagarBO As New ContaAPagarBO(Me.BDados)
		With contaAPagarBO
			.CdPessoaUsuaria = CdPessoaUsuaria
			.NoContasAPagar = NoContasAPagar
			._consultar()
			
			.CdFPag = 1
			.CdTipoContaAPagar = 1
			.IdDocumentoFornecedor = IdDocumentoFornecedor
			.DtVencimento = DtVencimento
			.VlDebito = VlDebito
			.VlSaldoDebito = VlDebito
			.DtLancamento = now()
			.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando
			' NoSituacao was not overwritten above, so this tests the value just loaded by
			' _consultar.
			If .NoSituacao = 1 Then
				._alterar()
			End If
		End With

	End Sub
	
	''' <summary>
	''' The ContaAPagar is loaded before _excluir so that it holds the stored values when it is
	''' deleted.
	''' </summary>
	Private Sub _excluirContaAPagar()
		Dim contaAPagarBO As New ContaAPagarBO(Me.BDados)
		With contaAPagarBO
			.CdPessoaUsuaria = CdPessoaUsuaria
			.NoContasAPagar = NoContasAPagar
			._consultar()
			._excluir()
		End With

	End Sub


	''' <summary>
	''' Same loading as _consultar, but NoContasAPagar is not required. It passes 0 in its place
	''' together with IdDocumentoFornecedor, so that value must be set before the call.
	''' NoContasAPagar is then taken from the returned row.
	''' </summary>
	Friend Sub _consultarContaAPagarDeEntrada() 
		if CdPessoaUsuaria = 0 
			Throw New Exception("Erro na consulta da ContaAPagarDeNotaEntrada, não foi informado o código CdPessoaUsuaria para pesquisa")
		End If
		if CdFornecedor = 0 
			Throw New Exception("Erro na consulta da ContaAPagarDeNotaEntrada, não foi informado o código CdFornecedor para pesquisa")
		End If
		if CdTipoNF = 0 
			Throw New Exception("Erro na consulta da ContaAPagarDeNotaEntrada, não foi informado o código CdTipoNF para pesquisa")
		End If
		if NoNota = 0 
			Throw New Exception("Erro na consulta da ContaAPagarDeNotaEntrada, não foi informado o código NoNota para pesquisa")
		End If

		Dim contaAPagarDeEntradaDAL As IContaAPagarDeNotaEntradaDAL
		contaAPagarDeEntradaDAL = FabricaDeDados.FabricarContaAPagarDeNotaEntradaDAL()
		Dim dReader As Common.DbDataReader = Nothing

		Try
			' Only the first returned row is used. When no row comes back, the properties keep
			' their previous values, including NoContasAPagar.
			dReader = contaAPagarDeEntradaDAL._consultar(Me.BDados ,CdFornecedor , CdPessoaUsuaria,CdTipoNF ,0, NoNota , me.IdDocumentoFornecedor )


			If dReader.Read() Then
				If dReader("Cd_Fornecedor") IsNot DBNull.Value Then
					Me.CdFornecedor = CInt(dReader("Cd_Fornecedor"))
				Else
					Me.CdFornecedor = Nothing
				End If

				If dReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
					Me.CdPessoaUsuaria = CInt(dReader("Cd_PessoaUsuaria"))
				Else
					Me.CdPessoaUsuaria = Nothing
				End If


				If dReader("Cd_TipoNF") IsNot DBNull.Value Then
					Me.CdTipoNF = CByte(dReader("Cd_TipoNF"))
				Else
					Me.CdTipoNF = Nothing
				End If


				If dReader("Ic_Sincronizado") IsNot DBNull.Value Then
					Me.IcSincronizado = CBool(dReader("Ic_Sincronizado"))
				Else
					Me.IcSincronizado = Nothing
				End If


				If dReader("No_Nota") IsNot DBNull.Value Then
					Me.NoNota = CInt(dReader("No_Nota"))
				Else
					Me.NoNota = Nothing
				End If


				If dReader("Cd_BancoContaAPagar") IsNot DBNull.Value Then
					Me.CdBancoContaAPagar = CInt(dReader("Cd_BancoContaAPagar"))
				Else
					Me.CdBancoContaAPagar = Nothing
				End If


				If dReader("Cd_Pessoa") IsNot DBNull.Value Then
					Me.CdPessoa = CInt(dReader("Cd_Pessoa"))
				Else
					Me.CdPessoa = Nothing
				End If


				If dReader("Cd_FPag") IsNot DBNull.Value Then
					Me.CdFPag = CByte(dReader("Cd_FPag"))
				Else
					Me.CdFPag = Nothing
				End If


				If dReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
					Me.CdPessoaUsuaria = CInt(dReader("Cd_PessoaUsuaria"))
				Else
					Me.CdPessoaUsuaria = Nothing
				End If


				If dReader("Cd_TipoContaAPagar") IsNot DBNull.Value Then
					Me.CdTipoContaAPagar = CInt(dReader("Cd_TipoContaAPagar"))
				Else
					Me.CdTipoContaAPagar = Nothing
				End If


				If dReader("Dt_Lancamento") IsNot DBNull.Value Then
					Me.DtLancamento = CDate(dReader("Dt_Lancamento"))
				Else
					Me.DtLancamento = Nothing
				End If


				If dReader("Dt_Vencimento") IsNot DBNull.Value Then
					Me.DtVencimento = CDate(dReader("Dt_Vencimento"))
				Else
					Me.DtVencimento = Nothing
				End If


				If dReader("Ic_LancamentoFeitoPeloSistema") IsNot DBNull.Value Then
					Me.IcLancamentoFeitoPeloSistema = CBool(dReader("Ic_LancamentoFeitoPeloSistema"))
				Else
					Me.IcLancamentoFeitoPeloSistema = Nothing
				End If


				If dReader("Ic_Sincronizado") IsNot DBNull.Value Then
					Me.IcSincronizado = CBool(dReader("Ic_Sincronizado"))
				Else
					Me.IcSincronizado = Nothing
				End If


				If dReader("Id_DocumentoFornecedor") IsNot DBNull.Value Then
					Me.IdDocumentoFornecedor = CStr(dReader("Id_DocumentoFornecedor"))
				Else
					Me.IdDocumentoFornecedor = String.Empty
				End If


				If dReader("No_CodigoBarras") IsNot DBNull.Value Then
					Me.NoCodigoBarras = CStr(dReader("No_CodigoBarras"))
				Else
					Me.NoCodigoBarras = String.Empty
				End If


				If dReader("No_ContasAPagar") IsNot DBNull.Value Then
					Me.NoContasAPagar = CInt(dReader("No_ContasAPagar"))
				Else
					Me.NoContasAPagar = Nothing
				End If

				If dReader("No_SeqDespesa") IsNot DBNull.Value Then
					Me.NoSeqDespesa = CInt(dReader("No_SeqDespesa"))
				Else
					Me.NoSeqDespesa = Nothing
				End If

				If dReader("No_Situacao") IsNot DBNull.Value Then
					Me.NoSituacao = CByte(dReader("No_Situacao"))
				Else
					Me.NoSituacao = Nothing
				End If

				If dReader("Qt_DiasProtesto") IsNot DBNull.Value Then
					Me.QtDiasProtesto = CByte(dReader("Qt_DiasProtesto"))
				Else
					Me.QtDiasProtesto = Nothing
				End If

				If dReader("Vl_Acrescimo") IsNot DBNull.Value Then
					Me.VlAcrescimo = CDec(dReader("Vl_Acrescimo"))
				Else
					Me.VlAcrescimo = Nothing
				End If

				If dReader("Vl_Debito") IsNot DBNull.Value Then
					Me.VlDebito = CDec(dReader("Vl_Debito"))
				Else
					Me.VlDebito = Nothing
				End If

				If dReader("Vl_Descontos") IsNot DBNull.Value Then
					Me.VlDescontos = CDec(dReader("Vl_Descontos"))
				Else
					Me.VlDescontos = Nothing
				End If

				If dReader("Vl_MoraDiaria") IsNot DBNull.Value Then
					Me.VlMoraDiaria = CDec(dReader("Vl_MoraDiaria"))
				Else
					Me.VlMoraDiaria = Nothing
				End If

				If dReader("Vl_MoraMulta") IsNot DBNull.Value Then
					Me.VlMoraMulta = CDec(dReader("Vl_MoraMulta"))
				Else
					Me.VlMoraMulta = Nothing
				End If

				If dReader("Vl_Pagamentos") IsNot DBNull.Value Then
					Me.VlPagamentos = CDec(dReader("Vl_Pagamentos"))
				Else
					Me.VlPagamentos = Nothing
				End If

				If dReader("Vl_SaldoDebito") IsNot DBNull.Value Then
					Me.VlSaldoDebito = CDec(dReader("Vl_SaldoDebito"))
				Else
					Me.VlSaldoDebito = Nothing
				End If

				If dReader("Nm_Fornecedor") IsNot DBNull.Value Then
					Me.NmFornecedor = CStr(dReader("Nm_Fornecedor"))
				Else
					Me.NmFornecedor = String.Empty
				End If

				If dReader("Ds_ContaAPagar") IsNot DBNull.Value Then
					Me.DsContaAPagar = CStr(dReader("Ds_ContaAPagar"))
				Else
					Me.DsContaAPagar = String.Empty
				End If

				If dReader("DsSituacao") IsNot DBNull.Value Then
					Me.DsSituacao = CStr(dReader("DsSituacao"))
				Else
					Me.DsSituacao = String.Empty
				End If

				If dReader("Ds_FPag") IsNot DBNull.Value Then
					Me.DsFPag = CStr(dReader("Ds_FPag"))
				Else
					Me.DsFPag = String.Empty
				End If

				If dReader("No_CheckSum") IsNot DBNull.Value Then
					Me.NoCheckSum = CInt(dReader("No_CheckSum"))
				Else
					Me.NoCheckSum = 0
				End If
			End If
			' Clears the dirty flag even when no row was read, matching _consultar.
			_icFoiAtualizado = False
		Catch exc As Exception
			Throw exc
		Finally
			' The reader is closed whether the load succeeded or threw.
			If dReader IsNot Nothing Then
				dReader.Close()
			End If
		End Try
	End Sub

End Class
