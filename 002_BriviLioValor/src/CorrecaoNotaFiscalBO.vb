' Keeps one correction record (DsCorrecao) for an outgoing or incoming fiscal note, loads and
' saves it through the DAL from FabricaDeDados, and sends it to SEFAZ as an event. Property
' setters mark the object dirty, _consultar fills it from the database and clears that flag, and
' _salvar routes to _incluir or _alterar, both of which run _validar before the DAL write. The
' linked NotaSaidaBO or NotaEntradaBO is cached per connection and reloaded when its key fields
' change. After a status 135 reply the protocol is saved with _alterar, the PDF is built and
' opened, and the PDF and XML files are e-mailed; any other status saves the reason instead. All
' database work goes through the BancoDeDados given at construction or through DefinirBDados.
Imports BriviLio.Valor.Comum
Imports System.Transactions
Imports BriviLio.ValorNFe.XML
Imports BriviLio.ValorNFe.PDF
Imports System.Net.Mail
Imports System.Text
Imports System.IO
Imports BriviLio.Valor.Comum.GerarEMail

''' <summary>
''' Business object for one row keyed by CdCorrecaoNotaFiscal plus CdPessoaUsuaria, the pair used by
''' _consultar, _existe and _excluir; NoTipoNotaFiscal 1 selects the outgoing-note fields and 2 the
''' incoming-note fields plus CdFornecedor, as _validar checks.
''' </summary>
Public Class CorrecaoNotaFiscalBO
	Private _conexao As Common.DbConnection
	Private _cdCorrecaoNotaFiscal As Integer
	Private _cdFornecedor As Integer
	Private _cdPessoaUsuaria As Integer
	Private _cdTipoNFEntrada As Byte
	Private _cdTipoNFSaida As Byte
	Private _dsCorrecao As String
	Private _dsMotivoRejeicao As String
	Private _dsProtocolo As String
	Private _dsProtocoloCancelamento As String
	Private _dtEnvio As Date
	Private _icSincronizado As Boolean
	Private _noNotaEntrada As Integer
	Private _noNotaSaida As Integer
	Private _noSequencialNotaSaida As Integer
	Private _noSequencialNotaEntrada As Integer
	Private _noTipoNotaFiscal As Integer
	''' <summary>
	''' Concurrency value read by _consultar; _validar compares it with the database value before an
	''' edit, so it must come from the last load. Its setter does not mark the object dirty, and it
	''' is neither copied by _clonarObjeto nor compared by _objetoEIgual.
	''' </summary>
	Private _noCheckSum As Integer
	''' <summary>
	''' Decides how _salvar persists (Incluir, Editar, or any other value, which asks the DAL
	''' whether the row exists) and whether _validar checks the checksum.
	''' </summary>
	Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
	''' <summary>
	''' When True, _validar returns at once, so no field or checksum check runs.
	''' </summary>
	Private _icSincronizando As Boolean
	Private _BDados As BancoDeDados
	''' <summary>
	''' Dirty flag: set by the mapped setters only when the value really changes and cleared at the
	''' end of _consultar; Limpar writes the backing fields directly and leaves it alone.
	''' </summary>
	Private _icFoiAtualizado As Boolean = False
	''' <summary>
	''' Contexto.IdConexao at the time a cached child note was created; _notaSaidaBo and
	''' _notaEntradaBo share this one value, so rebuilding either cache after a connection change
	''' records the new id for both.
	''' </summary>
	Private _idConexaoCarregada As Integer

	''' <summary>
	''' Cached child notes, reused by _obterNotaSaidaBO and _obterNotaEntradaBO while their key
	''' fields still match this object's.
	''' </summary>
	Friend _notaSaidaBo As NotaSaidaBO
	Friend _notaEntradaBo As NotaEntradaBO

	''' <summary>
	''' Keeps the given BancoDeDados; every DAL call and every child object built here uses it.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

	Public Property CdCorrecaoNotaFiscal() As Integer
		Get
			Return _cdCorrecaoNotaFiscal
		End Get
		Set(ByVal value As Integer)
			' Each mapped setter follows this pattern: assign and flag dirty only on a real
			' change, so reassigning the same value keeps FoiAtualizado False.
			If _cdCorrecaoNotaFiscal <> value Then
				_cdCorrecaoNotaFiscal = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdFornecedor() As Integer
		Get
			Return _cdFornecedor
		End Get
		Set(ByVal value As Integer)
			If _cdFornecedor <> value Then
				_cdFornecedor = value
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

	Public Property CdTipoNFEntrada() As Byte
		Get
			Return _cdTipoNFEntrada
		End Get
		Set(ByVal value As Byte)
			If _cdTipoNFEntrada <> value Then
				_cdTipoNFEntrada = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdTipoNFSaida() As Byte
		Get
			Return _cdTipoNFSaida
		End Get
		Set(ByVal value As Byte)
			If _cdTipoNFSaida <> value Then
				_cdTipoNFSaida = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsCorrecao() As String
		Get
			Return _dsCorrecao
		End Get
		Set(ByVal value As String)
			' VB string comparison treats Nothing and an empty string as equal, so switching
			' between them in these string setters does not mark the object dirty.
			If _dsCorrecao <> value Then
				_dsCorrecao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsMotivoRejeicao() As String
		Get
			Return _dsMotivoRejeicao
		End Get
		Set(ByVal value As String)
			If _dsMotivoRejeicao <> value Then
				_dsMotivoRejeicao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsProtocolo() As String
		Get
			Return _dsProtocolo
		End Get
		Set(ByVal value As String)
			If _dsProtocolo <> value Then
				_dsProtocolo = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsProtocoloCancelamento() As String
		Get
			Return _dsProtocoloCancelamento
		End Get
		Set(ByVal value As String)
			If _dsProtocoloCancelamento <> value Then
				_dsProtocoloCancelamento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DtEnvio() As Date
		Get
			Return _dtEnvio
		End Get
		Set(ByVal value As Date)
			' Nothing for a Date is its default value, so the DBNull branch of _consultar and New
			' Date in Limpar set the same value.
			If _dtEnvio <> value Then
				_dtEnvio = value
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

	Public Property NoNotaEntrada() As Integer
		Get
			Return _noNotaEntrada
		End Get
		Set(ByVal value As Integer)
			If _noNotaEntrada <> value Then
				_noNotaEntrada = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoNotaSaida() As Integer
		Get
			Return _noNotaSaida
		End Get
		Set(ByVal value As Integer)
			If _noNotaSaida <> value Then
				_noNotaSaida = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoSequencialNotaSaida() As Integer
		Get
			Return _noSequencialNotaSaida
		End Get
		Set(ByVal value As Integer)
			If _noSequencialNotaSaida <> value Then
				_noSequencialNotaSaida = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoSequencialNotaEntrada() As Integer
		Get
			Return _noSequencialNotaEntrada
		End Get
		Set(ByVal value As Integer)
			If _noSequencialNotaEntrada <> value Then
				_noSequencialNotaEntrada = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoTipoNotaFiscal() As Integer
		Get
			Return _noTipoNotaFiscal
		End Get
		Set(ByVal value As Integer)
			If _noTipoNotaFiscal <> value Then
				_noTipoNotaFiscal = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoCheckSum() As Integer
		Get
			Return _noCheckSum
		End Get
		Set(ByVal value As Integer)
			_noCheckSum = value
		End Set
	End Property

	Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
		Get
			Return _noEdicaoObjeto
		End Get
		Set(ByVal value As Comum.Enumerador.TipoEdicao)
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
	''' <summary>
	''' Handle shared with every DAL call and child object this class creates.
	''' </summary>
	Public ReadOnly Property BDados() As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property

	''' <summary>
	''' Resets the mapped fields through their backing fields, so FoiAtualizado keeps its prior
	''' value; NoEdicaoObjeto, IcSincronizando, BDados and the cached child notes are left
	''' untouched.
	''' </summary>
	Public Sub Limpar()
		_cdCorrecaoNotaFiscal = 0
		_cdFornecedor = 0
		_cdPessoaUsuaria = 0
		_cdTipoNFEntrada = 0
		_cdTipoNFSaida = 0
		_dsCorrecao = String.Empty
		_dsMotivoRejeicao = String.Empty
		_dsProtocolo = String.Empty
		_dsProtocoloCancelamento = String.Empty
		_dtEnvio = New Date
		' Nothing for a Boolean is False.
		_icSincronizado = Nothing
		_noNotaEntrada = 0
		_noNotaSaida = 0
		_noSequencialNotaSaida = 0
		_noSequencialNotaEntrada = 0
		_noTipoNotaFiscal = 0
		_noCheckSum = 0
	End Sub

	''' <summary>
	''' True after any effective setter change since construction or the last _consultar.
	''' </summary>
	Public Function FoiAtualizado() As Boolean
		Return _icFoiAtualizado
	End Function

	''' <summary>
	''' Replaces the database handle; cached child notes keep the handle they were built with until
	''' _obterNotaSaidaBO or _obterNotaEntradaBO rebuilds them.
	''' </summary>
	Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

	''' <summary>
	''' Loads the row for CdCorrecaoNotaFiscal and CdPessoaUsuaria; both must be nonzero, otherwise
	''' it throws before touching the DAL.
	''' </summary>
	Friend Sub _consultar()
		If CdCorrecaoNotaFiscal = 0 OrElse CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da CorrecaoNotaFiscal, não foi informado o código para pesquisa")

		Dim dal = FabricaDeDados.FabricarCorrecaoNotaFiscalDAL()
		Dim reader As Common.DbDataReader = Nothing
		Try
			' The remaining filter arguments are passed as zero or Nothing; only the first row
			' read is used.
			reader = dal._consultar(BDados, CdCorrecaoNotaFiscal, 0, CdPessoaUsuaria, 0, 0, Nothing, 0, 0, 0, 0, 0)
			' When no row comes back every property keeps its current value, yet the dirty flag is
			' still cleared below; in _registroFoiAlterado this leaves the clone equal to the
			' original.
			If reader.Read Then
				' Each column maps DBNull to the property's default (0, empty string or Nothing)
				' and goes through the setter, which may set the dirty flag until the reset after
				' the block.
				If (reader("Cd_CorrecaoNotaFiscal") IsNot DBNull.Value) Then
					CdCorrecaoNotaFiscal = reader("Cd_CorrecaoNotaFiscal")
				Else
					CdCorrecaoNotaFiscal = 0
				End If
				If (reader("Cd_Fornecedor") IsNot DBNull.Value) Then
					CdFornecedor = reader("Cd_Fornecedor")
				Else
					CdFornecedor = 0
				End If
				If (reader("Cd_PessoaUsuaria") IsNot DBNull.Value) Then
					CdPessoaUsuaria = reader("Cd_PessoaUsuaria")
				Else
					CdPessoaUsuaria = 0
				End If
				If (reader("Cd_TipoNFEntrada") IsNot DBNull.Value) Then
					CdTipoNFEntrada = reader("Cd_TipoNFEntrada")
				Else
					CdTipoNFEntrada = 0
				End If
				If (reader("Cd_TipoNFSaida") IsNot DBNull.Value) Then
					CdTipoNFSaida = reader("Cd_TipoNFSaida")
				Else
					CdTipoNFSaida = 0
				End If
				If (reader("Ds_Correcao") IsNot DBNull.Value) Then
					DsCorrecao = reader("Ds_Correcao")
				Else
					DsCorrecao = String.Empty
				End If
				If (reader("Ds_MotivoRejeicao") IsNot DBNull.Value) Then
					DsMotivoRejeicao = reader("Ds_MotivoRejeicao")
				Else
					DsMotivoRejeicao = String.Empty
				End If
				If (reader("Ds_Protocolo") IsNot DBNull.Value) Then
					DsProtocolo = reader("Ds_Protocolo")
				Else
					DsProtocolo = String.Empty
				End If
				If (reader("Ds_ProtocoloCancelamento") IsNot DBNull.Value) Then
					DsProtocoloCancelamento = reader("Ds_ProtocoloCancelamento")
				Else
					DsProtocoloCancelamento = String.Empty
				End If
				If (reader("Dt_Envio") IsNot DBNull.Value) Then
					DtEnvio = reader("Dt_Envio")
				Else
					DtEnvio = Nothing
				End If
				If (reader("Ic_Sincronizado") IsNot DBNull.Value) Then
					IcSincronizado = reader("Ic_Sincronizado")
				Else
					IcSincronizado = Nothing
				End If
				If (reader("No_NotaEntrada") IsNot DBNull.Value) Then
					NoNotaEntrada = reader("No_NotaEntrada")
				Else
					NoNotaEntrada = 0
				End If
				If (reader("No_NotaSaida") IsNot DBNull.Value) Then
					NoNotaSaida = reader("No_NotaSaida")
				Else
					NoNotaSaida = 0
				End If
				If (reader("No_SequencialNotaSaida") IsNot DBNull.Value) Then
					NoSequencialNotaSaida = reader("No_SequencialNotaSaida")
				Else
					NoSequencialNotaSaida = 0
				End If
				If (reader("No_SequencialNotaEntrada") IsNot DBNull.Value) Then
					NoSequencialNotaEntrada = reader("No_SequencialNotaEntrada")
				Else
					NoSequencialNotaEntrada = 0
				End If
				If (reader("No_TipoNotaFiscal") IsNot DBNull.Value) Then
					NoTipoNotaFiscal = reader("No_TipoNotaFiscal")
				Else
					NoTipoNotaFiscal = 0
				End If
				If (reader("No_CheckSum") IsNot DBNull.Value) Then
					NoCheckSum = reader("No_CheckSum")
				Else
					NoCheckSum = 0
				End If
			End If
			' Cleared after loading so values read from the database do not count as edits.
			_icFoiAtualizado = False
		Catch ex As Exception
			Throw ex
		Finally
			' Closed in Finally so the reader is released on success and on error.
			If reader IsNot Nothing Then reader.Close()
		End Try
	End Sub

	''' <summary>
	''' Routes by NoEdicaoObjeto: Incluir inserts, Editar updates, and any other value asks the DAL
	''' whether the key pair exists, so an existing row goes to _alterar and a missing one to
	''' _incluir.
	''' </summary>
	Friend Sub _salvar()
		Try
			If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
				_incluir()
			ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Editar Then
				_alterar()
			Else
				Dim dal = FabricaDeDados.FabricarCorrecaoNotaFiscalDAL()
				If dal._existe(BDados, CdCorrecaoNotaFiscal, CdPessoaUsuaria) Then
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
	''' Inserts a new row, filling a missing identifier and the sequence number first because
	''' _validar requires both.
	''' </summary>
	Friend Function _incluir() As Integer
		Try
			Dim dal As ICorrecaoNotaFiscalDAL = FabricaDeDados.FabricarCorrecaoNotaFiscalDAL
			' A zero key is replaced by the next identifier from the DAL; a key set by the caller
			' is kept.
			If CdCorrecaoNotaFiscal = 0 Then
				CdCorrecaoNotaFiscal = _consultarIdentificadorCorrecaoNotaFiscal(dal)
			End If
			' Only one sequence is fetched: the outgoing one when NoNotaSaida is set, otherwise
			' the incoming one when NoNotaEntrada is set; with both zero neither is filled and
			' _validar reports the one required by NoTipoNotaFiscal.
			If NoNotaSaida <> 0 Then
				NoSequencialNotaSaida = _obterNoSequencialCartaCorrecaoNotaSaida(CdPessoaUsuaria, NoNotaSaida)
			ElseIf NoNotaEntrada <> 0 Then
				NoSequencialNotaEntrada = _obterNoSequencialCartaCorrecaoNotaEntrada(CdPessoaUsuaria, NoNotaEntrada)
			End If
			' Validation runs after the derived values are filled and before the insert.
			_validar()
			dal._incluir(BDados, Me)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Writes only when the database copy differs, so an unchanged object causes no update;
	''' _validar still runs first, including the checksum check when NoEdicaoObjeto is Editar.
	''' </summary>
	Friend Function _alterar()
		Try
			_validar()

			Dim dal As ICorrecaoNotaFiscalDAL = FabricaDeDados.FabricarCorrecaoNotaFiscalDAL
			If _registroFoiAlterado() Then
				dal._alterar(BDados, Me)
			End If
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Deletes by the same key pair that _consultar uses.
	''' </summary>
	Friend Sub _excluir()
		Try
			Dim dal = FabricaDeDados.FabricarCorrecaoNotaFiscalDAL()
			dal._excluir(BDados, CdCorrecaoNotaFiscal, CdPessoaUsuaria)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Compares this object with a fresh database copy: the clone carries the key fields,
	''' _consultar overwrites it from the row, and any difference counts as changed. Throws through
	''' _consultar when either key is zero.
	''' </summary>
	Friend Function _registroFoiAlterado() As Boolean
		Dim CorrecaoNotaFiscalBO As CorrecaoNotaFiscalBO = _clonarObjeto()
		' objeto para refresh
		CorrecaoNotaFiscalBO._consultar()
		Return Not _objetoEIgual(CorrecaoNotaFiscalBO)
	End Function

	''' <summary>
	''' Copies the mapped fields but not NoCheckSum, NoEdicaoObjeto or IcSincronizando; the copy
	''' shares this object's BancoDeDados.
	''' </summary>
	Friend Function _clonarObjeto() As CorrecaoNotaFiscalBO
		Dim CorrecaoNotaFiscalBO As New CorrecaoNotaFiscalBO(BDados)

		With CorrecaoNotaFiscalBO
			.CdCorrecaoNotaFiscal = Me.CdCorrecaoNotaFiscal
			.CdFornecedor = Me.CdFornecedor
			.CdPessoaUsuaria = Me.CdPessoaUsuaria
			.CdTipoNFEntrada = Me.CdTipoNFEntrada
			.CdTipoNFSaida = Me.CdTipoNFSaida
			.DsCorrecao = Me.DsCorrecao
			.DsMotivoRejeicao = Me.DsMotivoRejeicao
			.DsProtocolo = Me.DsProtocolo
			.DsProtocoloCancelamento = Me.DsProtocoloCancelamento
			.DtEnvio = Me.DtEnvio
			.IcSincronizado = Me.IcSincronizado
			.NoNotaEntrada = Me.NoNotaEntrada
			.NoNotaSaida = Me.NoNotaSaida
			.NoSequencialNotaSaida = Me.NoSequencialNotaSaida
			.NoSequencialNotaEntrada = Me.NoSequencialNotaEntrada
			.NoTipoNotaFiscal = Me.NoTipoNotaFiscal

		End With

		Return CorrecaoNotaFiscalBO
	End Function

	''' <summary>
	''' Field-by-field equality over the set _clonarObjeto copies; NoCheckSum is not compared, so a
	''' difference only in the checksum reports equal.
	''' </summary>
	Friend Function _objetoEIgual(ByVal CorrecaoNotaFiscalBO As CorrecaoNotaFiscalBO) As Boolean
		With CorrecaoNotaFiscalBO
			If .CdCorrecaoNotaFiscal <> Me.CdCorrecaoNotaFiscal Then Return False
			If .CdFornecedor <> Me.CdFornecedor Then Return False
			If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
			If .CdTipoNFEntrada <> Me.CdTipoNFEntrada Then Return False
			If .CdTipoNFSaida <> Me.CdTipoNFSaida Then Return False
			If .DsCorrecao <> Me.DsCorrecao Then Return False
			If .DsMotivoRejeicao <> Me.DsMotivoRejeicao Then Return False
			If .DsProtocolo <> Me.DsProtocolo Then Return False
			If .DsProtocoloCancelamento <> Me.DsProtocoloCancelamento Then Return False
			If .DtEnvio <> Me.DtEnvio Then Return False
			If .IcSincronizado <> Me.IcSincronizado Then Return False
			If .NoNotaEntrada <> Me.NoNotaEntrada Then Return False
			If .NoNotaSaida <> Me.NoNotaSaida Then Return False
			If .NoSequencialNotaSaida <> Me.NoSequencialNotaSaida Then Return False
			If .NoSequencialNotaEntrada <> Me.NoSequencialNotaEntrada Then Return False
			If .NoTipoNotaFiscal <> Me.NoTipoNotaFiscal Then Return False

		End With

		Return True
	End Function

	''' <summary>
	''' Next free identifier from the DAL, used by _incluir when no key was set.
	''' </summary>
	Private Function _consultarIdentificadorCorrecaoNotaFiscal(ByRef dal As ICorrecaoNotaFiscalDAL) As Integer
		Return dal._consultarIdentificador(BDados)
	End Function

#Region "Objetos Filhos"

	''' <summary>
	''' Opens the connection around the lookup and closes it in Finally, even when the lookup
	''' throws.
	''' </summary>
	Public Function NotaSaida(Optional ByVal IcRefresh As Boolean = False) As NotaSaidaBO
		Try
			BDados.AbrirConexao()
			Return _obterNotaSaidaBO(IcRefresh)
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try

	End Function

	''' <summary>
	''' Same connection handling as NotaSaida, for the incoming note.
	''' </summary>
	Public Function NotaEntrada(Optional ByVal IcRefresh As Boolean = False) As NotaEntradaBO
		Try
			BDados.AbrirConexao()
			Return _obterNotaEntradaBO(IcRefresh)
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' Returns the outgoing note for CdPessoaUsuaria, NoNotaSaida and CdTipoNFSaida, reusing the
	''' cached object when its keys match and IcRefresh is False.
	''' </summary>
	Friend Function _obterNotaSaidaBO(Optional ByVal IcRefresh As Boolean = False) As NotaSaidaBO
		' The cache is rebuilt when empty or when Contexto.IdConexao differs from the id recorded
		' at build time; Or evaluates both sides, which has no side effect here.
		If _notaSaidaBo Is Nothing Or _idConexaoCarregada <> Contexto.IdConexao Then
			_notaSaidaBo = New NotaSaidaBO(BDados)
			_idConexaoCarregada = Contexto.IdConexao
		End If
		' Every missing key is named in the message: CdPessoaUsuaria = 0 with CdTipoNFSaida = 0
		' gives "CdPessoaUsuaria ;CdTipoNFSaida", while only NoNotaSaida = 0 gives " NoNotaSaida".
		If CdPessoaUsuaria = 0 OrElse NoNotaSaida = 0 OrElse CdTipoNFSaida = 0 Then
			Dim _campos As String = String.Empty
			If CdPessoaUsuaria = 0 Then
				_campos = "CdPessoaUsuaria"
			End If
			If NoNotaSaida = 0 Then
				If _campos = String.Empty Then _campos = " NoNotaSaida" Else _campos &= " ;NoNotaSaida"
			End If
			If CdTipoNFSaida = 0 Then
				If _campos = String.Empty Then _campos = " CdTipoNFSaida" Else _campos &= " ;CdTipoNFSaida"
			End If

			Throw New Exception(" 'Na correção Nota Fiscal' quando foi pesquisar NotaSaida não foi informado o código " & _campos)
		Else
			' A cache hit needs all three keys to match; any change in this object's keys, or
			' IcRefresh = True, forces a reload.
			If Not IcRefresh Then
				If _notaSaidaBo.CdPessoaUsuaria = CdPessoaUsuaria And _notaSaidaBo.NoNota = NoNotaSaida And _notaSaidaBo.CdTipoNF = CdTipoNFSaida Then
					Return _notaSaidaBo
				End If
			End If
			' Keys are written into the cached object before it reloads itself.
			Try
				With _notaSaidaBo
					.CdPessoaUsuaria = CdPessoaUsuaria
					.NoNota = NoNotaSaida
					.CdTipoNF = CdTipoNFSaida
					_notaSaidaBo._consultar()
				End With
			Catch ex As Exception
				' A failed load drops the cache, so the next call starts from a new object instead
				' of a half-filled one.
				_notaSaidaBo = Nothing
				Throw ex
			End Try
			Return _notaSaidaBo
		End If


	End Function

	''' <summary>
	''' Same as _obterNotaSaidaBO for the incoming note, with CdFornecedor as a fourth key that must
	''' be nonzero and must match for a cache hit.
	''' </summary>
	Friend Function _obterNotaEntradaBO(Optional ByVal IcRefresh As Boolean = False) As NotaEntradaBO
		If _notaEntradaBo Is Nothing Or _idConexaoCarregada <> Contexto.IdConexao Then
			_notaEntradaBo = New NotaEntradaBO(BDados)
			_idConexaoCarregada = Contexto.IdConexao
		End If
		If CdPessoaUsuaria = 0 OrElse CdFornecedor = 0 OrElse NoNotaEntrada = 0 OrElse CdTipoNFEntrada = 0 Then
			Dim _campos As String = String.Empty
			If CdPessoaUsuaria = 0 Then
				_campos = "CdPessoaUsuaria"
			End If
			If CdFornecedor = 0 Then
				If _campos = String.Empty Then _campos = " CdFornecedor" Else _campos &= " ;CdFornecedor"
			End If
			If NoNotaEntrada = 0 Then
				If _campos = String.Empty Then _campos = " NoNotaEntrada" Else _campos &= " ;NoNotaEntrada"
			End If
			If CdTipoNFEntrada = 0 Then
				If _campos = String.Empty Then _campos = " CdTipoNFEntrada" Else _campos &= " ;CdTipoNFEntrada"
			End If

			Throw New Exception(" 'Na correção Nota Fiscal' quando foi pesquisar NotaDeEntrada não foi informado o código " & _campos)
		Else
			If Not IcRefresh Then
				If _notaEntradaBo.CdPessoaUsuaria = CdPessoaUsuaria And _notaEntradaBo.CdFornecedor = CdFornecedor And _notaEntradaBo.NoNota = NoNotaEntrada And _notaEntradaBo.CdTipoNF = CdTipoNFEntrada Then
					Return _notaEntradaBo
				End If
			End If
			Try
				With _notaEntradaBo
					.CdPessoaUsuaria = CdPessoaUsuaria
					.CdFornecedor = CdFornecedor
					.NoNota = NoNotaEntrada
					.CdTipoNF = CdTipoNFEntrada
					_notaEntradaBo._consultar()
				End With
			Catch ex As Exception
				_notaEntradaBo = Nothing
				Throw ex
			End Try
			Return _notaEntradaBo
		End If


	End Function
#End Region
	'=========================================================================================================
#Region "Validação"
	''' <summary>
	''' Collects every failing rule in msgExceptions and raises ErroValidacaoException carrying the
	''' list; the exception message names the first failing field check in the order below.
	''' </summary>
	Private Sub _validar()


		Dim dal As ICorrecaoNotaFiscalDAL = FabricaDeDados.FabricarCorrecaoNotaFiscalDAL
		Dim msgExceptions As New List(Of ExceptionValidacaoVO)
		Dim temErro As Boolean = False
		' This local hides the _noCheckSum field, so inside this method the bare name is the
		' database value and NoCheckSum is the value this object loaded.
		Dim _noCheckSum As Integer
		If Me.IcSincronizando Then
			Return
		End If

		If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Editar Then
			'---------------------------------------------------------
			' --verificar CheckSum 
			'---------------------------------------------------------

			_noCheckSum = dal._obterNoCheckSum(BDados, CdCorrecaoNotaFiscal, CdPessoaUsuaria)
			' A database value different from the one loaded means the row changed since the last
			' _consultar; loaded 7 with the database now at 8 adds this error.
			If _noCheckSum <> NoCheckSum Then
				msgExceptions.Add(New ExceptionValidacaoVO("CdCorrecaoNotaFiscal", "Esta alteração não é permitido pois o registro esta desatualizado " & "'Obtenha uma nova pesquisa antes de alteralo'"))
				temErro = True
			End If
		End If
		If CdPessoaUsuaria = 0 Then
			msgExceptions.Add(New ExceptionValidacaoVO("CdCorrecaoNotaSaida", "Obrigatório"))
			temErro = True
		End If

		If CdCorrecaoNotaFiscal = 0 Then
			msgExceptions.Add(New ExceptionValidacaoVO("CdCorrecaoNotaFiscal", "Obrigatório"))
			temErro = True
		End If

		If DsCorrecao = String.Empty Then
			msgExceptions.Add(New ExceptionValidacaoVO("DsCorrecao", "Obrigatório"))
			temErro = True
		End If
		' NoTipoNotaFiscal 1 requires the outgoing-note fields and 2 the incoming-note fields plus
		' CdFornecedor; any other value checks neither group.
		If NoTipoNotaFiscal = 1 Then
			If CdTipoNFSaida = 0 Then
				msgExceptions.Add(New ExceptionValidacaoVO("CdTipoNFSaida", "Obrigatório"))
				temErro = True
			End If
			If NoNotaSaida = 0 Then
				msgExceptions.Add(New ExceptionValidacaoVO("NoNotaSaida", "Obrigatório"))
				temErro = True
			End If
			If NoSequencialNotaSaida = 0 Then
				msgExceptions.Add(New ExceptionValidacaoVO("NoSequencialNotaSaida", "Obrigatório"))
				temErro = True
			End If
		ElseIf NoTipoNotaFiscal = 2 Then
			If CdTipoNFEntrada = 0 Then
				msgExceptions.Add(New ExceptionValidacaoVO("CdTipoNFEntrada", "Obrigatório"))
				temErro = True
			End If
			If NoNotaEntrada = 0 Then
				msgExceptions.Add(New ExceptionValidacaoVO("NoNotaEntrada", "Obrigatório"))
				temErro = True
			End If
			If CdFornecedor = 0 Then
				msgExceptions.Add(New ExceptionValidacaoVO("CdFornecedor", "Obrigatório"))
				temErro = True
			End If
			If NoSequencialNotaEntrada = 0 Then
				msgExceptions.Add(New ExceptionValidacaoVO("NoSequencialNotaEntrada", "Obrigatório"))
				temErro = True
			End If
		End If

		' The checks are repeated in the same order to pick the message; the first match throws
		' with the full msgExceptions list attached.
		If temErro Then
			If CdPessoaUsuaria = 0 Then
				Throw New ErroValidacaoException(String.Format("Erro na validação da CorrecaoNotaSaida CdPessoaUsuaria {0}", CdPessoaUsuaria.ToString), Nothing, msgExceptions)
			End If
			If CdCorrecaoNotaFiscal = 0 Then
				Throw New ErroValidacaoException(String.Format("Erro na validação da CorrecaoNotaSaida CdCorrecaoNotaSaida {0}", CdCorrecaoNotaFiscal.ToString), Nothing, msgExceptions)
			End If
			If DsCorrecao = String.Empty Then
				Throw New ErroValidacaoException(String.Format("Erro na validação da DsCorrecao {0}", DsCorrecao), Nothing, msgExceptions)
			End If
			If NoTipoNotaFiscal = 1 Then
				If (CdTipoNFSaida = 0) Then
					Throw New ErroValidacaoException(String.Format("Erro na validação da CdTipoNF {0}", CdTipoNFSaida.ToString), Nothing, msgExceptions)
				End If
				If NoNotaSaida = 0 Then
					Throw New ErroValidacaoException(String.Format("Erro na validação da NoNota {0}", NoNotaSaida.ToString), Nothing, msgExceptions)
				End If
				If NoSequencialNotaSaida = 0 Then
					Throw New ErroValidacaoException(String.Format("Erro na validação da NoSequencial {0}", NoSequencialNotaSaida.ToString), Nothing, msgExceptions)
				End If
			ElseIf NoTipoNotaFiscal = 2 Then
				If (CdTipoNFEntrada = 0) Then
					Throw New ErroValidacaoException(String.Format("Erro na validação da CorrecaoNotaSaida CdCorrecaoNotaSaida {0}", CdTipoNFEntrada.ToString), Nothing, msgExceptions)
				End If
				If CdFornecedor = 0 Then
					Throw New ErroValidacaoException(String.Format("Erro na validação da DsCorrecao {0}", CdFornecedor.ToString), Nothing, msgExceptions)
				End If
				If NoNotaEntrada = 0 Then
					Throw New ErroValidacaoException(String.Format("Erro na validação da CdTipoNF {0}", NoNotaEntrada.ToString), Nothing, msgExceptions)
				End If
				If NoSequencialNotaEntrada = 0 Then
					Throw New ErroValidacaoException(String.Format("Erro na validação da NoSequencial {0}", NoSequencialNotaEntrada.ToString), Nothing, msgExceptions)
				End If
			End If

		End If
	End Sub

	''' <summary>
	''' Next correction sequence number for the given outgoing note, from the DAL; _incluir stores
	''' it in NoSequencialNotaSaida.
	''' </summary>
	Private Function _obterNoSequencialCartaCorrecaoNotaSaida(CdPessoaUsuaria As Integer, ByRef NoNotaSaida As Integer) As Integer
		Dim dal As ICorrecaoNotaFiscalDAL = FabricaDeDados.FabricarCorrecaoNotaFiscalDAL
		Return dal._obterNoSequencialCartaCorrecaoNotaSaida(BDados, CdPessoaUsuaria, NoNotaSaida)
	End Function
	''' <summary>
	''' Incoming-note counterpart; _incluir stores the result in NoSequencialNotaEntrada.
	''' </summary>
	Private Function _obterNoSequencialCartaCorrecaoNotaEntrada(CdPessoaUsuaria As Integer, ByRef NoNotaEntrada As Integer) As Integer
		Dim dal As ICorrecaoNotaFiscalDAL = FabricaDeDados.FabricarCorrecaoNotaFiscalDAL
		Return dal._obterNoSequencialCartaCorrecaoNotaEntrada(BDados, CdPessoaUsuaria, NoNotaEntrada)
	End Function
#End Region 'Validação

#Region "Funções"
	''' <summary>
	''' Sends DsCorrecao as an event for the outgoing note and records SEFAZ's answer; returns False
	''' only when a status other than 135 comes back.
	''' </summary>
	Friend Function _enviarCartaCorrecaoNotaSaidaParaSefaz(NoNota As Integer) As Boolean
		' Picks the environment from the machine name. An exact match on the first name gives
		' Homologacao, and names shorter than eight characters give Producao, which keeps the
		' Substring(0, 8) call in the next test from throwing. AndAlso binds tighter than OrElse,
		' so the last name on its own selects Homologacao; everything left gives Producao.
		Dim _tipoAmbiente As ValorNFe.TipoAmbiente
		If My.Computer.Name = "DEVHOST1.example" Then
			_tipoAmbiente = ValorNFe.TipoAmbiente.Homologacao
		ElseIf My.Computer.Name.Length < 8 Then
			_tipoAmbiente = ValorNFe.TipoAmbiente.Producao
		ElseIf My.Computer.Name <> "DEVHOST2.example" AndAlso My.Computer.Name <> "DEVHOST3.example" AndAlso My.Computer.Name.Substring(0, 8) <> "DEVHOST4.example" AndAlso My.Computer.Name <> "DEVHOST5.example" OrElse My.Computer.Name = "TESTHOST.example" Then
			_tipoAmbiente = ValorNFe.TipoAmbiente.Homologacao

		Else
			_tipoAmbiente = ValorNFe.TipoAmbiente.Producao
		End If

		' The issuing company, its city and its UF must all resolve; each missing link throws with
		' its own message before anything is sent.
		Dim _empresa As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa
		If _empresa Is Nothing Then Throw New Exception("Não possivel obter a Pessoa através da EmpresaUsuaria na Nota de Saida")

		Dim _cidade As CidadeBO = _empresa._obterCidade
		If _cidade Is Nothing Then Throw New Exception("Não possivel obter a Cidade na Nota de Saida")

		Dim _uf As UFBO = _cidade._obterUF
		If _uf Is Nothing Then Throw New Exception("Não possivel obter a UF na Nota de Saida")

		' The event carries a single correction text, DsCorrecao.
		Dim _listaCorrecoes As List(Of String) = New List(Of String)
		_listaCorrecoes.Add(DsCorrecao)
		' The certificate is needed both to build and to send the event.
		If Contexto.CertificadoBO.DsCertificado = Nothing Then Throw New Exception("Não foi encontrado valor no campo DsCertificado na tabela Certificado")
		' CdCgcCpf is stripped of '.', '/' and '-', so "1.2/3-4" becomes "1234";
		' NoSequencialNotaSaida goes as the event sequence and the note's DsChaveNfe identifies
		' the note.
		Dim _enviarEvento As New ValorNFe.XML.TEnvEvento(_empresa.CdCgcCpf.Replace(".", "").Replace("/", "").Replace("-", ""), _tipoAmbiente, _obterNotaSaidaBO.DsChaveNfe, _listaCorrecoes, NoSequencialNotaSaida.ToString, Contexto.CertificadoBO.DsCertificado)
		' Request and reply are each passed to SalvarCCeBanco, before and after Enviar; the e-mail
		' step later requires CCe-env.xml and CCe-ret.xml for this key under XmlDeContingencia.
		_enviarEvento.SalvarCCeBanco(_empresa.CdCgcCpf.Replace(".", "").Replace("/", "").Replace("-", ""), "")
		' The UF's CdUfIBGE, the environment, the certificate and its NoVersaoTLS are all passed
		' to Enviar.
		Dim evento As TRetEnvEvento = _enviarEvento.Enviar(_empresa._obterCidade._obterUF.CdUfIBGE, _tipoAmbiente, False, Contexto.CertificadoBO.DsCertificado, Contexto.CertificadoBO.NoVersaoTLS, False)
		evento.SalvarCCeBanco(_empresa.CdCgcCpf.Replace(".", "").Replace("/", "").Replace("-", ""), "")
		' Only the first retEvento entry is examined; when the reply has no retEvento or that
		' entry has no infEvento, nothing is stored and True is returned.
		If Not IsNothing(evento.retEvento) Then
			If Not IsNothing(evento.retEvento.First().infEvento) Then
				' Status 135 is handled as acceptance: nProt becomes DsProtocolo, the cancellation
				' protocol and rejection reason are cleared, and the row is saved before the PDF
				' and e-mail steps, so an error there leaves the protocol already stored.
				If evento.retEvento.First().infEvento.cStat = 135 Then

					DsProtocolo = evento.retEvento.First().infEvento.nProt
					DsProtocoloCancelamento = String.Empty
					DsMotivoRejeicao = String.Empty
					_alterar()
					_imprimirCartaCarrecaoNotaSaidaDanfe(NoNota)
					' Sent without prompting: with no NmEMailContasPagar on the recipient it
					' returns False, and send errors are only logged.
					_enviarEmailNotaSaida(IcEnviarEmailDoFormulario:=False)

				Else
					' Any other status keeps xMotivo in DsMotivoRejeicao, saves it and reports
					' False to the caller.
					DsMotivoRejeicao = evento.retEvento.First().infEvento.xMotivo
					_alterar()
					Return False
				End If
			End If
		End If
		Return True
	End Function

	''' <summary>
	''' Builds the correction PDF from the note key, the company's digits-only CdCgcCpf, the
	''' recipient name, the note number and DsCorrecao, then opens
	''' CAMIMHO_ARQUIVOS_COMUNS\Danfe\&lt;DsChaveNfe&gt;-CCe.pdf with Process.Start.
	''' </summary>
	Friend Function _imprimirCartaCarrecaoNotaSaidaDanfe(NoNota As Integer) As Boolean
		Dim _empresa As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa
		If _empresa Is Nothing Then Throw New Exception("Não possivel obter a Pessoa através da EmpresaUsuaria na Nota de Saida")
		Dim _CartaDeCorrecao As New ValorNFe.PDF.CartaDeCorrecao()
		_CartaDeCorrecao.GetDANFe(_obterNotaSaidaBO.DsChaveNfe, _empresa.CdCgcCpf.Replace(".", "").Replace("/", "").Replace("-", ""), _obterNotaSaidaBO.NmPessoa, _obterNotaSaidaBO.NoNota, DsCorrecao)
		Call Process.Start(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Danfe\" & _obterNotaSaidaBO.DsChaveNfe & "-CCe" & ".pdf")
		Return True
	End Function

	''' <summary>
	''' E-mails the PDF and both event XML files to the outgoing note's Pessoa. True for
	''' IcEnviarEmailDoFormulario may prompt for an address and rethrows send errors after logging;
	''' False never prompts, only logs send errors and still returns True.
	''' </summary>
	Friend Function _enviarEmailNotaSaida(Optional ByVal IcEnviarEmailDoFormulario As Boolean = False) As Boolean
		Dim _empresa As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa
		If _empresa Is Nothing Then Throw New Exception("Não possivel obter a Pessoa através da EmpresaUsuaria na Nota de Saida")

		Dim _pessoa As PessoaBO = _obterNotaSaidaBO._obterPessoa
		If _pessoa Is Nothing Then Throw New Exception("Não possivel obter a Pessoa na Nota de Saida")

		Dim _Emails As String
		' VB's = treats an empty string like Nothing, so a blank address also takes this branch;
		' in the prompting mode an empty or cancelled InputBox returns False.
		If _pessoa.NmEMailContasPagar = Nothing Then
			If IcEnviarEmailDoFormulario Then
				_Emails = InputBox("Não exite email cadastrado Nota :" & NoNotaSaida.ToString & ", informe ou clique em <cancelar> para desistir.", "Enviar Email", "")
				If _Emails = String.Empty Then Return False
			Else
				Return False
			End If
		Else
			' Both addresses are joined as "a;b" when DsEMailCliente also exists; otherwise only
			' NmEMailContasPagar is used.
			If _pessoa.NmEMailContasPagar <> Nothing And _pessoa.DsEMailCliente <> Nothing Then
				_Emails = _pessoa.NmEMailContasPagar & ";" & _pessoa.DsEMailCliente
			Else
				_Emails = _pessoa.NmEMailContasPagar
			End If
		End If
		Dim _Assunto = "Nota Fiscal Eletrônica; " & Contexto.NmFantasiaCliente

		Dim _texto As New StringBuilder
		_texto.AppendLine("Anexo os arquivos XML e DANFE referente a CCe: " & NoNotaSaida.ToString)
		_texto.AppendLine("")
		_texto.AppendLine(", Esse é um e-mail automatico")

		' All three attachments must already exist; a missing one throws before any send, in
		' either mode.
		If Not File.Exists(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & _obterNotaSaidaBO.DsChaveNfe & "CCe-ret.xml") Then Throw New Exception("Não foi encontrado o " + _obterNotaSaidaBO.DsChaveNfe & "CCe-ret.xml para enviar o e-mail")
		If Not File.Exists(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & _obterNotaSaidaBO.DsChaveNfe & "CCe-env.xml") Then Throw New Exception("Não foi encontrado o " + _obterNotaSaidaBO.DsChaveNfe & "CCe-env.xml para enviar o e-mail")
		If Not File.Exists(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Danfe\" & _obterNotaSaidaBO.DsChaveNfe & "-CCe.pdf") Then
			Throw New Exception("Não foi encontrado o " + _obterNotaSaidaBO.DsChaveNfe & "-CCe.pdf para enviar o e-mail")
		End If

		' Attachment paths are joined with ';' in the order PDF, CCe-env.xml, CCe-ret.xml.
		Dim _anexos As String = Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Danfe\" & _obterNotaSaidaBO.DsChaveNfe & "-CCe" & ".pdf" & ";" & Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & _obterNotaSaidaBO.DsChaveNfe & "CCe-env.xml" & ";" & Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & _obterNotaSaidaBO.DsChaveNfe & "CCe-ret.xml"

		If IcEnviarEmailDoFormulario Then
			Try
				EMail.EnviarEMailPeloGenerico(Comum.Constante.SERVIDORSMTP, Comum.Constante.PORTA, Comum.Constante.SSL, Comum.Constante.USUARIO, Comum.Constante.SENHA, Comum.Constante.EMAILREMETENTE, _Emails, _Assunto, _anexos, _texto.ToString)
			Catch ex As Exception
				Comum.Log.LogErros.Escrever(My.Application.Log, ex, System.Diagnostics.TraceEventType.Error, Contexto.IdClienteBD)
				Throw ex
			End Try

		Else
			' Errors are logged and swallowed, so the automatic send after acceptance does not
			' fail the caller.
			Try
				EMail.EnviarEMailPeloGenerico(Comum.Constante.SERVIDORSMTP, Comum.Constante.PORTA, Comum.Constante.SSL, Comum.Constante.USUARIO, Comum.Constante.SENHA, Comum.Constante.EMAILREMETENTE, _Emails, _Assunto, _anexos, _texto.ToString)
			Catch ex As Exception
				Comum.Log.LogErros.Escrever(My.Application.Log, ex, System.Diagnostics.TraceEventType.Error, Contexto.IdClienteBD)

			End Try

		End If
		Return True
	End Function

	''' <summary>
	''' Incoming-note counterpart of _enviarCartaCorrecaoNotaSaidaParaSefaz, using
	''' _obterNotaEntradaBO's key, so CdFornecedor must be set for the note lookup to succeed.
	''' </summary>
	Friend Function _enviarCartaCorrecaoNotaEntradaParaSefaz(NoNota As Integer) As Boolean
		Dim _tipoAmbiente As ValorNFe.TipoAmbiente
		' Same machine-name rules as the outgoing version; a change to one should be mirrored in
		' the other.
		If My.Computer.Name = "DEVHOST1.example" Then
			_tipoAmbiente = ValorNFe.TipoAmbiente.Homologacao
		ElseIf My.Computer.Name.Length < 8 Then
			_tipoAmbiente = ValorNFe.TipoAmbiente.Producao
		ElseIf My.Computer.Name <> "DEVHOST2.example" AndAlso My.Computer.Name <> "DEVHOST3.example" AndAlso My.Computer.Name.Substring(0, 8) <> "DEVHOST4.example" AndAlso My.Computer.Name <> "DEVHOST5.example" OrElse My.Computer.Name = "TESTHOST.example" Then
			_tipoAmbiente = ValorNFe.TipoAmbiente.Homologacao

		Else
			_tipoAmbiente = ValorNFe.TipoAmbiente.Producao
		End If

		Dim _empresa As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa
		If _empresa Is Nothing Then Throw New Exception("Não possivel obter a Pessoa através da EmpresaUsuaria na Nota de Entrada")

		Dim _cidade As CidadeBO = _empresa._obterCidade
		If _cidade Is Nothing Then Throw New Exception("Não possivel obter a Cidade na Nota de Entrada")

		Dim _uf As UFBO = _cidade._obterUF
		If _uf Is Nothing Then Throw New Exception("Não possivel obter a UF na Nota de Entrada")

		Dim _listaCorrecoes As List(Of String) = New List(Of String)
		_listaCorrecoes.Add(DsCorrecao)
		If Contexto.CertificadoBO.DsCertificado = Nothing Then Throw New Exception("Não foi encontrado valor no campo DsCertificado na tabela Certificado")
		' NoSequencialNotaEntrada supplies the event sequence here.
		Dim _enviarEvento As New ValorNFe.XML.TEnvEvento(_empresa.CdCgcCpf.Replace(".", "").Replace("/", "").Replace("-", ""), _tipoAmbiente, _obterNotaEntradaBO.DsChaveNfe, _listaCorrecoes, NoSequencialNotaEntrada.ToString, Contexto.CertificadoBO.DsCertificado)

		_enviarEvento.SalvarCCeBanco(_empresa.CdCgcCpf.Replace(".", "").Replace("/", "").Replace("-", ""), "")
		Dim evento As TRetEnvEvento = _enviarEvento.Enviar(_empresa._obterCidade._obterUF.CdUfIBGE, _tipoAmbiente, False, Contexto.CertificadoBO.DsCertificado, Contexto.CertificadoBO.NoVersaoTLS, False)
		evento.SalvarCCeBanco(_empresa.CdCgcCpf.Replace(".", "").Replace("/", "").Replace("-", ""), "")
		If Not IsNothing(evento.retEvento) Then
			If Not IsNothing(evento.retEvento.First().infEvento) Then
				' Same acceptance path as the outgoing version: protocol saved first, then the PDF
				' and a non-prompting e-mail.
				If evento.retEvento.First().infEvento.cStat = 135 Then

					DsProtocolo = evento.retEvento.First().infEvento.nProt
					DsProtocoloCancelamento = String.Empty
					DsMotivoRejeicao = String.Empty
					_alterar()
					_imprimirCartaCarrecaoNotaEntradaDanfe(NoNota)
					_enviarEmailNotaEntrada(IcEnviarEmailDoFormulario:=False)

				Else
					' Rejection reason is saved and False returned, as in the outgoing version.
					DsMotivoRejeicao = evento.retEvento.First().infEvento.xMotivo
					_alterar()

					Return False
				End If
			End If
		End If
		Return True
	End Function

	''' <summary>
	''' Same as the outgoing PDF step, with the supplier name NmFornecedor in place of the recipient
	''' name.
	''' </summary>
	Friend Function _imprimirCartaCarrecaoNotaEntradaDanfe(NoNota As Integer) As Boolean
		Dim _empresa As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa
		If _empresa Is Nothing Then Throw New Exception("Não possivel obter a Pessoa através da EmpresaUsuaria na Nota de Entrada")
		Dim _CartaDeCorrecao As New ValorNFe.PDF.CartaDeCorrecao()
		_CartaDeCorrecao.GetDANFe(_obterNotaEntradaBO.DsChaveNfe, _empresa.CdCgcCpf.Replace(".", "").Replace("/", "").Replace("-", ""), _obterNotaEntradaBO.NmFornecedor, _obterNotaEntradaBO.NoNota, DsCorrecao)
		Call Process.Start(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Danfe\" & _obterNotaEntradaBO.DsChaveNfe & "-CCe" & ".pdf")
		Return True
	End Function

	''' <summary>
	''' Mirror of _enviarEmailNotaSaida for the incoming note; the recipient is the NotaEntradaBO's
	''' Pessoa and the prompt and body quote NoNotaEntrada.
	''' </summary>
	Friend Function _enviarEmailNotaEntrada(Optional ByVal IcEnviarEmailDoFormulario As Boolean = False) As Boolean
		Dim _empresa As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa
		If _empresa Is Nothing Then Throw New Exception("Não possivel obter a Pessoa através da EmpresaUsuaria na Nota de Entrada")

		Dim _pessoa As PessoaBO = _obterNotaEntradaBO._obterPessoa
		If _pessoa Is Nothing Then Throw New Exception("Não possivel obter a Pessoa na Nota de Entrada")

		Dim _Emails As String
		If _pessoa.NmEMailContasPagar = Nothing Then
			If IcEnviarEmailDoFormulario Then
				_Emails = InputBox("Não exite email cadastrado Nota :" & NoNotaEntrada.ToString & ", informe ou clique em <cancelar> para desistir.", "Enviar Email", "")
				If _Emails = String.Empty Then Return False
			Else
				Return False
			End If
		Else
			If _pessoa.NmEMailContasPagar <> Nothing And _pessoa.DsEMailCliente <> Nothing Then
				_Emails = _pessoa.NmEMailContasPagar & ";" & _pessoa.DsEMailCliente
			Else
				_Emails = _pessoa.NmEMailContasPagar
			End If
		End If
		Dim _Assunto = "Nota Fiscal Eletrônica; " & Contexto.NmFantasiaCliente

		Dim _texto As New StringBuilder
		_texto.AppendLine("Anexo os arquivos XML e DANFE referente a CCe: " & NoNotaEntrada.ToString)
		_texto.AppendLine("")
		_texto.AppendLine(", Esse é um e-mail automatico")

		' The same three files must exist before sending.
		If Not File.Exists(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & _obterNotaEntradaBO.DsChaveNfe & "CCe-ret.xml") Then Throw New Exception("Não foi encontrado o " + _obterNotaEntradaBO.DsChaveNfe & "CCe-ret.xml para enviar o e-mail")
		If Not File.Exists(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & _obterNotaEntradaBO.DsChaveNfe & "CCe-env.xml") Then Throw New Exception("Não foi encontrado o " + _obterNotaEntradaBO.DsChaveNfe & "CCe-env.xml para enviar o e-mail")
		If Not File.Exists(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Danfe\" & _obterNotaEntradaBO.DsChaveNfe & "-CCe.pdf") Then Throw New Exception("Não foi encontrado o " + _obterNotaEntradaBO.DsChaveNfe & "-CCe.pdf para enviar o e-mail")

		Dim _anexos As String = Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Danfe\" & _obterNotaEntradaBO.DsChaveNfe & "-CCe" & ".pdf" & ";" & Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & _obterNotaEntradaBO.DsChaveNfe & "CCe-env.xml" & ";" & Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & _obterNotaEntradaBO.DsChaveNfe & "CCe-ret.xml"

		If IcEnviarEmailDoFormulario Then
			Try
				EMail.EnviarEMailPeloGenerico(Comum.Constante.SERVIDORSMTP, Comum.Constante.PORTA, Comum.Constante.SSL, Comum.Constante.USUARIO, Comum.Constante.SENHA, Comum.Constante.EMAILREMETENTE, _Emails, _Assunto, _anexos, _texto.ToString)
			Catch ex As Exception
				Comum.Log.LogErros.Escrever(My.Application.Log, ex, System.Diagnostics.TraceEventType.Error, Contexto.IdClienteBD)
				Throw ex
			End Try

		Else
			' Errors are logged and swallowed here as in the outgoing version, so the method still
			' returns True.
			Try
				EMail.EnviarEMailPeloGenerico(Comum.Constante.SERVIDORSMTP, Comum.Constante.PORTA, Comum.Constante.SSL, Comum.Constante.USUARIO, Comum.Constante.SENHA, Comum.Constante.EMAILREMETENTE, _Emails, _Assunto, _anexos, _texto.ToString)
			Catch ex As Exception
				Comum.Log.LogErros.Escrever(My.Application.Log, ex, System.Diagnostics.TraceEventType.Error, Contexto.IdClienteBD)

			End Try

		End If
		Return True
	End Function
#End Region 'Funções
End Class
