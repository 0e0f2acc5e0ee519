' Holds one ledger-entry record as a set of change-tracked properties, identified by the composite
' key CdContaGerencial, CdPessoaUsuaria and NoLancamento. Every database call goes through an
' ILanContaGerencialDAL created by FabricaDeDados and receives the shared BancoDeDados held in
' _BDados. _consultar fills the properties from a DbDataReader and then clears the dirty flag.
' _salvar picks insert or update from NoEdicaoObjeto, or asks the DAL whether the key exists.
' Updates first reload a clone of the object from the database and compare field by field, so an
' unchanged record is never rewritten.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

''' <summary>
''' Instances can only be created inside the assembly through the Friend constructor, and each one
''' carries the BancoDeDados that it passes to every DAL call.
''' </summary>
Public Class LanContaGerencialBO

#Region "Declaracoes"
	Private _cdCaixa As Integer
	Private _cdCentroDeResultado As Integer
	Private _cdConBan As Integer
	Private _cdContaAReceber As Integer
	Private _cdContaDRE As Integer
	Private _cdContaGerencial As Integer
	Private _cdDepositoCCBancaria As Integer
	Private _cdDevolucao As Integer
	Private _cdEmprestimo As Integer
	Private _cdPagamento As Integer
	Private _cdPessoa As Integer
	Private _cdPessoaUsuaria As Integer
	Private _cdProcessoContaGerencial As Integer
	Private _cdProduto As Integer
	Private _cdResgateDeCheque As Integer
	Private _cdSequencialNota As Integer
	Private _cdTransferenciaBanco As Integer
	Private _dtLancamento As DateTime
	Private _flIncluidoPorFecDiario As Boolean
	Private _icSincronizado As Boolean
	Private _nmHistorico As String
	Private _noContasAPagar As Integer
	Private _noDespesa As Integer
	Private _noEntrada As Integer
	Private _noLaCcBancariaChequeTroco As Integer
	Private _noLancamento As Integer
	Private _noLoteChequeTroco As Integer
	Private _noLoteLanContaGerencial As Integer
	Private _noOrdemLancFecDiario As Byte
	Private _noRecebimento As Integer
	Private _noReceita As Integer
	Private _noSaqueConBan As Integer
	Private _vlLancamento As Decimal
	Private _nmCentroDeResultado As String
	Private _noCheckSum As Integer
	''' <summary>
	''' Selects the branch taken by _salvar; its setter never marks the object as modified.
	''' </summary>
	Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
	''' <summary>
	''' While True, _validar returns before doing anything; this flag does not mark the object as
	''' modified either.
	''' </summary>
	Private _icSincronizando As Boolean

	Private _BDados As BancoDeDados

	''' <summary>
	''' Nothing on a Boolean is False. A setter flips this to True only when it actually changes a
	''' value, and _consultar resets it to False after loading.
	''' </summary>
	Private _icFoiAtualizado As Boolean = Nothing
	Private _idConexaoCarregada As Integer
#End Region

#Region "Construtores"
	''' <summary>
	''' Only the reference is stored, so all objects built from the same BancoDeDados, including
	''' clones made by _clonarObjeto, share one connection context.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub
#End Region

#Region "Propriedades"
''' <summary>
''' Each setter compares before it assigns, so setting CdCaixa to 7 when it already holds 7 leaves
''' FoiAtualizado unchanged, while changing it from 7 to 8 sets it to True.
''' </summary>
Public Property CdCaixa() As Integer
	Get
		Return _cdCaixa
	End Get
	Set (ByVal value as Integer)
		If _cdCaixa <> value Then
			_cdCaixa = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property CdCentroDeResultado() As Integer
	Get
		Return _cdCentroDeResultado
	End Get
	Set (ByVal value as Integer)
		If _cdCentroDeResultado <> value Then
			_cdCentroDeResultado = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property CdConBan() As Integer
	Get
		Return _cdConBan
	End Get
	Set (ByVal value as Integer)
		If _cdConBan <> value Then
			_cdConBan = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property CdContaAReceber() As Integer
	Get
		Return _cdContaAReceber
	End Get
	Set (ByVal value as Integer)
		If _cdContaAReceber <> value Then
			_cdContaAReceber = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property CdContaDRE() As Integer
	Get
		Return _cdContaDRE
	End Get
	Set (ByVal value as Integer)
		If _cdContaDRE <> value Then
			_cdContaDRE = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property CdContaGerencial() As Integer
	Get
		Return _cdContaGerencial
	End Get
	Set (ByVal value as Integer)
		If _cdContaGerencial <> value Then
			_cdContaGerencial = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property CdDepositoCCBancaria() As Integer
	Get
		Return _cdDepositoCCBancaria
	End Get
	Set (ByVal value as Integer)
		If _cdDepositoCCBancaria <> value Then
			_cdDepositoCCBancaria = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property CdDevolucao() As Integer
	Get
		Return _cdDevolucao
	End Get
	Set (ByVal value as Integer)
		If _cdDevolucao <> value Then
			_cdDevolucao = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property CdEmprestimo() As Integer
	Get
		Return _cdEmprestimo
	End Get
	Set (ByVal value as Integer)
		If _cdEmprestimo <> value Then
			_cdEmprestimo = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property CdPagamento() As Integer
	Get
		Return _cdPagamento
	End Get
	Set (ByVal value as Integer)
		If _cdPagamento <> value Then
			_cdPagamento = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property CdPessoa() As Integer
	Get
		Return _cdPessoa
	End Get
	Set (ByVal value as Integer)
		If _cdPessoa <> value Then
			_cdPessoa = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property CdPessoaUsuaria() As Integer
	Get
		Return _cdPessoaUsuaria
	End Get
	Set (ByVal value as Integer)
		If _cdPessoaUsuaria <> value Then
			_cdPessoaUsuaria = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property CdProcessoContaGerencial() As Integer
	Get
		Return _cdProcessoContaGerencial
	End Get
	Set (ByVal value as Integer)
		If _cdProcessoContaGerencial <> value Then
			_cdProcessoContaGerencial = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property CdProduto() As Integer
	Get
		Return _cdProduto
	End Get
	Set (ByVal value as Integer)
		If _cdProduto <> value Then
			_cdProduto = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property CdResgateDeCheque() As Integer
	Get
		Return _cdResgateDeCheque
	End Get
	Set (ByVal value as Integer)
		If _cdResgateDeCheque <> value Then
			_cdResgateDeCheque = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property CdSequencialNota() As Integer
	Get
		Return _cdSequencialNota
	End Get
	Set (ByVal value as Integer)
		If _cdSequencialNota <> value Then
			_cdSequencialNota = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property CdTransferenciaBanco() As Integer
	Get
		Return _cdTransferenciaBanco
	End Get
	Set (ByVal value as Integer)
		If _cdTransferenciaBanco <> value Then
			_cdTransferenciaBanco = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
''' <summary>
''' Assigning Nothing to a DateTime gives DateTime.MinValue, which is the value this property holds
''' after Limpar or when the column is DBNull.
''' </summary>
Public Property DtLancamento() As DateTime
	Get
		Return _dtLancamento
	End Get
	Set (ByVal value as DateTime)
		If _dtLancamento <> value Then
			_dtLancamento = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property FlIncluidoPorFecDiario() As Boolean
	Get
		Return _flIncluidoPorFecDiario
	End Get
	Set (ByVal value as Boolean)
		If _flIncluidoPorFecDiario <> value Then
			_flIncluidoPorFecDiario = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property IcSincronizado() As Boolean
	Get
		Return _icSincronizado
	End Get
	Set (ByVal value as Boolean)
		If _icSincronizado <> value Then
			_icSincronizado = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
''' <summary>
''' The VB &lt;&gt; operator treats Nothing and an empty string as equal, so replacing Nothing with
''' "" neither changes the field nor marks the object as modified.
''' </summary>
Public Property NmHistorico() As String
	Get
		Return _nmHistorico
	End Get
	Set (ByVal value as String)
		If _nmHistorico <> value Then
			_nmHistorico = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property NoContasAPagar() As Integer
	Get
		Return _noContasAPagar
	End Get
	Set (ByVal value as Integer)
		If _noContasAPagar <> value Then
			_noContasAPagar = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property NoDespesa() As Integer
	Get
		Return _noDespesa
	End Get
	Set (ByVal value as Integer)
		If _noDespesa <> value Then
			_noDespesa = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property NoEntrada() As Integer
	Get
		Return _noEntrada
	End Get
	Set (ByVal value as Integer)
		If _noEntrada <> value Then
			_noEntrada = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property NoLaCcBancariaChequeTroco() As Integer
	Get
		Return _noLaCcBancariaChequeTroco
	End Get
	Set (ByVal value as Integer)
		If _noLaCcBancariaChequeTroco <> value Then
			_noLaCcBancariaChequeTroco = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property NoLancamento() As Integer
	Get
		Return _noLancamento
	End Get
	Set (ByVal value as Integer)
		If _noLancamento <> value Then
			_noLancamento = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property NoLoteChequeTroco() As Integer
	Get
		Return _noLoteChequeTroco
	End Get
	Set (ByVal value as Integer)
		If _noLoteChequeTroco <> value Then
			_noLoteChequeTroco = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property NoLoteLanContaGerencial() As Integer
	Get
		Return _noLoteLanContaGerencial
	End Get
	Set (ByVal value as Integer)
		If _noLoteLanContaGerencial <> value Then
			_noLoteLanContaGerencial = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
''' <summary>
''' The field is a Byte, so a database value above 255 raises an OverflowException when _consultar
''' converts it.
''' </summary>
Public Property NoOrdemLancFecDiario() As Byte
	Get
		Return _noOrdemLancFecDiario
	End Get
	Set (ByVal value as Byte)
		If _noOrdemLancFecDiario <> value Then
			_noOrdemLancFecDiario = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property NoRecebimento() As Integer
	Get
		Return _noRecebimento
	End Get
	Set (ByVal value as Integer)
		If _noRecebimento <> value Then
			_noRecebimento = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property NoReceita() As Integer
	Get
		Return _noReceita
	End Get
	Set (ByVal value as Integer)
		If _noReceita <> value Then
			_noReceita = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property NoSaqueConBan() As Integer
	Get
		Return _noSaqueConBan
	End Get
	Set (ByVal value as Integer)
		If _noSaqueConBan <> value Then
			_noSaqueConBan = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property VlLancamento() As Decimal
	Get
		Return _vlLancamento
	End Get
	Set (ByVal value as Decimal)
		If _vlLancamento <> value Then
			_vlLancamento = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property NmCentroDeResultado() As String
	Get
		Return _nmCentroDeResultado
	End Get
	Set (ByVal value as String)
		If _nmCentroDeResultado <> value Then
			_nmCentroDeResultado = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
''' <summary>
''' This setter and the two after it assign without comparing and never set _icFoiAtualizado, so
''' changing them does not count as a modification.
''' </summary>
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
''' Read-only; the connection can only be swapped through DefinirBDados.
''' </summary>
Public ReadOnly Property BDados() As BancoDeDados
	Get
		Return _BDados
	End Get
End Property
#End Region

#Region "Metodos Publicos"
#Region "Métodos Porprieade"
''' <summary>
''' Resets each data field to its type default: Integers to 0, Booleans to False, the date to
''' DateTime.MinValue and strings to "". It writes the fields directly and leaves _icFoiAtualizado,
''' the edit mode, the sync flag and the connection as they were, so a cleared object still reports
''' any earlier modification.
''' </summary>
Public Sub Limpar()
	_cdCaixa = Nothing
	_cdCentroDeResultado = Nothing
	_cdConBan = Nothing
	_cdContaAReceber = Nothing
	_cdContaDRE = Nothing
	_cdContaGerencial = Nothing
	_cdDepositoCCBancaria = Nothing
	_cdDevolucao = Nothing
	_cdEmprestimo = Nothing
	_cdPagamento = Nothing
	_cdPessoa = Nothing
	_cdPessoaUsuaria = Nothing
	_cdProcessoContaGerencial = Nothing
	_cdProduto = Nothing
	_cdResgateDeCheque = Nothing
	_cdSequencialNota = Nothing
	_cdTransferenciaBanco = Nothing
	_dtLancamento = Nothing
	_flIncluidoPorFecDiario = Nothing
	_icSincronizado = Nothing
	_nmHistorico = String.Empty
	_noContasAPagar = Nothing
	_noDespesa = Nothing
	_noEntrada = Nothing
	_noLaCcBancariaChequeTroco = Nothing
	_noLancamento = Nothing
	_noLoteChequeTroco = Nothing
	_noLoteLanContaGerencial = Nothing
	_noOrdemLancFecDiario = Nothing
	_noRecebimento = Nothing
	_noReceita = Nothing
	_noSaqueConBan = Nothing
	_vlLancamento = Nothing
	_nmCentroDeResultado = String.Empty
	_noCheckSum = Nothing
End Sub
''' <summary>
''' True once any change-tracked setter has altered a value since construction or since the last
''' _consultar.
''' </summary>
Public Function FoiAtualizado() As Boolean
	Return _icFoiAtualizado
End Function
''' <summary>
''' Replaces the connection context that every later DAL call from this object will use.
''' </summary>
Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		_BDados = BDados
End Sub
#End Region

#End Region

#Region "Métodos Privados"
	''' <summary>
	''' Loads the row that matches the current key into this object, using the property setters so
	''' that DBNull columns become 0, False, DateTime.MinValue or "".
	''' </summary>
	Friend Sub _consultar()

		' Integer compared with Nothing means compared with 0, so all three key parts must be
		' non-zero; for example CdContaGerencial 5, CdPessoaUsuaria 2 and NoLancamento 0 throws
		' before the DAL is reached.
		If Not (Me.CdContaGerencial <> Nothing AndAlso Me.CdPessoaUsuaria <> Nothing) OrElse Not (Me.NoLancamento <> Nothing) Then Throw New Exception("Erro na consulta da LanContaGerencial, não foi informado o código para pesquisa")
		Dim dal As ILanContaGerencialDAL = FabricaDeDados.FabricarLanContaGerencialDAL()
		Dim drConsulta As DbDataReader = Nothing

		Try
			drConsulta = dal._consultar(BDados, Me.CdContaGerencial, Me.CdPessoaUsuaria, Me.NoLancamento)
			' Only the first row is read; if none comes back, every property keeps the value it
			' had before the call.
			If drConsulta.Read() Then
				' Each column is checked against DBNull before the implicit conversion from
				' Object, since converting DBNull.Value to Integer would throw.
				If drConsulta("Cd_Caixa") IsNot DBNull.Value Then Me.CdCaixa = drConsulta("Cd_Caixa") Else CdCaixa = Nothing
				If drConsulta("Cd_CentroDeResultado") IsNot DBNull.Value Then Me.CdCentroDeResultado = drConsulta("Cd_CentroDeResultado") Else CdCentroDeResultado = Nothing
				If drConsulta("Cd_ConBan") IsNot DBNull.Value Then Me.CdConBan = drConsulta("Cd_ConBan") Else CdConBan = Nothing
				If drConsulta("Cd_ContaAReceber") IsNot DBNull.Value Then Me.CdContaAReceber = drConsulta("Cd_ContaAReceber") Else CdContaAReceber = Nothing
				If drConsulta("Cd_ContaDRE") IsNot DBNull.Value Then Me.CdContaDRE = drConsulta("Cd_ContaDRE") Else CdContaDRE = Nothing
				If drConsulta("Cd_ContaGerencial") IsNot DBNull.Value Then Me.CdContaGerencial = drConsulta("Cd_ContaGerencial") Else CdContaGerencial = Nothing
				If drConsulta("Cd_DepositoCCBancaria") IsNot DBNull.Value Then Me.CdDepositoCCBancaria = drConsulta("Cd_DepositoCCBancaria") Else CdDepositoCCBancaria = Nothing
				If drConsulta("Cd_Devolucao") IsNot DBNull.Value Then Me.CdDevolucao = drConsulta("Cd_Devolucao") Else CdDevolucao = Nothing
				If drConsulta("Cd_Emprestimo") IsNot DBNull.Value Then Me.CdEmprestimo = drConsulta("Cd_Emprestimo") Else CdEmprestimo = Nothing
				If drConsulta("Cd_Pagamento") IsNot DBNull.Value Then Me.CdPagamento = drConsulta("Cd_Pagamento") Else CdPagamento = Nothing
				If drConsulta("Cd_Pessoa") IsNot DBNull.Value Then Me.CdPessoa = drConsulta("Cd_Pessoa") Else CdPessoa = Nothing
				If drConsulta("Cd_PessoaUsuaria") IsNot DBNull.Value Then Me.CdPessoaUsuaria = drConsulta("Cd_PessoaUsuaria") Else CdPessoaUsuaria = Nothing
				If drConsulta("Cd_ProcessoContaGerencial") IsNot DBNull.Value Then Me.CdProcessoContaGerencial = drConsulta("Cd_ProcessoContaGerencial") Else CdProcessoContaGerencial = Nothing
				If drConsulta("Cd_Produto") IsNot DBNull.Value Then Me.CdProduto = drConsulta("Cd_Produto") Else CdProduto = Nothing
				If drConsulta("Cd_ResgateDeCheque") IsNot DBNull.Value Then Me.CdResgateDeCheque = drConsulta("Cd_ResgateDeCheque") Else CdResgateDeCheque = Nothing
				If drConsulta("Cd_SequencialNota") IsNot DBNull.Value Then Me.CdSequencialNota = drConsulta("Cd_SequencialNota") Else CdSequencialNota = Nothing
				If drConsulta("Cd_TransferenciaBanco") IsNot DBNull.Value Then Me.CdTransferenciaBanco = drConsulta("Cd_TransferenciaBanco") Else CdTransferenciaBanco = Nothing
				If drConsulta("Dt_Lancamento") IsNot DBNull.Value Then Me.DtLancamento = drConsulta("Dt_Lancamento") Else DtLancamento = Nothing
				If drConsulta("Fl_IncluidoPorFecDiario") IsNot DBNull.Value Then Me.FlIncluidoPorFecDiario = drConsulta("Fl_IncluidoPorFecDiario") Else FlIncluidoPorFecDiario = Nothing
				If drConsulta("Ic_Sincronizado") IsNot DBNull.Value Then Me.IcSincronizado = drConsulta("Ic_Sincronizado") Else IcSincronizado = Nothing
				' String columns fall back to "" rather than Nothing, which matches what Limpar
				' assigns.
				If drConsulta("Nm_Historico") IsNot DBNull.Value Then Me.NmHistorico = drConsulta("Nm_Historico") Else NmHistorico = String.Empty
				If drConsulta("No_ContasAPagar") IsNot DBNull.Value Then Me.NoContasAPagar = drConsulta("No_ContasAPagar") Else NoContasAPagar = Nothing
				If drConsulta("No_Despesa") IsNot DBNull.Value Then Me.NoDespesa = drConsulta("No_Despesa") Else NoDespesa = Nothing
				If drConsulta("No_Entrada") IsNot DBNull.Value Then Me.NoEntrada = drConsulta("No_Entrada") Else NoEntrada = Nothing
				If drConsulta("No_LaCcBancariaChequeTroco") IsNot DBNull.Value Then Me.NoLaCcBancariaChequeTroco = drConsulta("No_LaCcBancariaChequeTroco") Else NoLaCcBancariaChequeTroco = Nothing
				If drConsulta("No_Lancamento") IsNot DBNull.Value Then Me.NoLancamento = drConsulta("No_Lancamento") Else NoLancamento = Nothing
				If drConsulta("No_LoteChequeTroco") IsNot DBNull.Value Then Me.NoLoteChequeTroco = drConsulta("No_LoteChequeTroco") Else NoLoteChequeTroco = Nothing
				If drConsulta("No_LoteLanContaGerencial") IsNot DBNull.Value Then Me.NoLoteLanContaGerencial = drConsulta("No_LoteLanContaGerencial") Else NoLoteLanContaGerencial = Nothing
				' The Object value is narrowed to Byte here, so the value has to fit 0 to 255.
				If drConsulta("No_OrdemLancFecDiario") IsNot DBNull.Value Then Me.NoOrdemLancFecDiario = drConsulta("No_OrdemLancFecDiario") Else NoOrdemLancFecDiario = Nothing
				If drConsulta("No_Recebimento") IsNot DBNull.Value Then Me.NoRecebimento = drConsulta("No_Recebimento") Else NoRecebimento = Nothing
				If drConsulta("No_Receita") IsNot DBNull.Value Then Me.NoReceita = drConsulta("No_Receita") Else NoReceita = Nothing
				If drConsulta("No_SaqueConBan") IsNot DBNull.Value Then Me.NoSaqueConBan = drConsulta("No_SaqueConBan") Else NoSaqueConBan = Nothing
				If drConsulta("Vl_Lancamento") IsNot DBNull.Value Then Me.VlLancamento = drConsulta("Vl_Lancamento") Else VlLancamento = Nothing
				If drConsulta("Nm_CentroDeResultado") IsNot DBNull.Value Then Me.NmCentroDeResultado = drConsulta("Nm_CentroDeResultado") Else NmCentroDeResultado = String.Empty
				If drConsulta("No_CheckSum") IsNot DBNull.Value Then Me.NoCheckSum = drConsulta("No_CheckSum") Else NoCheckSum = Nothing
			End If
			' Reached whether or not a row was found, so right after a consult the object always
			' reports itself as unmodified, even though the setters above may have flipped the
			' flag.
			_icFoiAtualizado = False
		Catch ex As Exception
			Throw ex
		Finally
			' The reader is closed in Finally so that a conversion error in any column still
			' releases it before the exception propagates.
			If drConsulta IsNot Nothing Then drConsulta.Close()
		End Try
	End Sub
	''' <summary>
	''' Saves the object: Incluir forces an insert, Alterar forces an update, and any other edit
	''' mode lets the existence of the key in the database decide.
	''' </summary>
	Friend Sub _salvar()
		Try

			If _noEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
				_incluir()
			ElseIf _noEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
				_alterar()
			Else


				' The DAL existence check on the composite key makes this branch behave like an
				' upsert.
				Dim dal As ILanContaGerencialDAL = FabricaDeDados.FabricarLanContaGerencialDAL()
				If dal._existe(BDados, Me.CdContaGerencial, Me.CdPessoaUsuaria, Me.NoLancamento) Then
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
	''' Validates and then hands the whole object to the DAL insert. Unlike _alterar, it does not
	''' compare against the database first.
	''' </summary>
	Friend Function _incluir() As Integer
		Try
			Dim dal As ILanContaGerencialDAL = FabricaDeDados.FabricarLanContaGerencialDAL()
			
			_validar()
			dal._incluir(BDados, Me)
			
		Catch ex As Exception
			Throw ex
		End Try

	End Function
	''' <summary>
	''' Validates, and then writes only when _registroFoiAlterado finds a difference from the stored
	''' row; this avoids an update round-trip for an unchanged record.
	''' </summary>
	Friend Function _alterar()
		Try
			_validar()
			Dim dal As ILanContaGerencialDAL = FabricaDeDados.FabricarLanContaGerencialDAL()
			' This step itself runs a query, and _consultar throws if any key part is 0, so an
			' update needs a complete key.
			If _registroFoiAlterado() Then
				dal._alterar(BDados, Me)
			End If
		Catch ex As Exception
			Throw ex
		End Try


	End Function
	''' <summary>
	''' Deletes by composite key only; other property values and validation play no part in this.
	''' </summary>
	Friend Sub _excluir()
		Try
			Dim dal As ILanContaGerencialDAL = FabricaDeDados.FabricarLanContaGerencialDAL()
			dal._excluir(BDados, Me.CdContaGerencial, Me.CdPessoaUsuaria, Me.NoLancamento)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub
  ''' <summary>
  ''' Copies this object, reloads the copy from the database using the same key, and reports True
  ''' when any compared field differs. If no row exists, the copy keeps the values copied from this
  ''' object, so the result is False.
  ''' </summary>
  Friend Function _registroFoiAlterado() As Boolean
    Dim objLanContaGerencialBO As LanContaGerencialBO
    objLanContaGerencialBO = _clonarObjeto()
    objLanContaGerencialBO._consultar()
    Return Not _objetoEIgual(objLanContaGerencialBO)
  End Function

	''' <summary>
	''' Builds a new instance on the same BancoDeDados and copies the fields through the setters,
	''' which leaves the copy marked as modified until its own _consultar resets it. The copied key
	''' is what the later _consultar uses to find the row.
	''' </summary>
	Friend Function _clonarObjeto() As LanContaGerencialBO
    Dim objLanContaGerencial As New LanContaGerencialBO(Me.BDados)
    With objLanContaGerencial
      .CdCaixa = Me.CdCaixa
      .CdCentroDeResultado = Me.CdCentroDeResultado
      .CdConBan = Me.CdConBan
      .CdContaAReceber = Me.CdContaAReceber
      .CdContaDRE = Me.CdContaDRE
      .CdContaGerencial = Me.CdContaGerencial
      .CdDepositoCCBancaria = Me.CdDepositoCCBancaria
      .CdDevolucao = Me.CdDevolucao
      .CdEmprestimo = Me.CdEmprestimo
      .CdPagamento = Me.CdPagamento
      .CdPessoa = Me.CdPessoa
      .CdPessoaUsuaria = Me.CdPessoaUsuaria
      .CdProcessoContaGerencial = Me.CdProcessoContaGerencial
      .CdProduto = Me.CdProduto
      .CdResgateDeCheque = Me.CdResgateDeCheque
      .CdSequencialNota = Me.CdSequencialNota
      .CdTransferenciaBanco = Me.CdTransferenciaBanco
      .DtLancamento = Me.DtLancamento
      .FlIncluidoPorFecDiario = Me.FlIncluidoPorFecDiario
      .IcSincronizado = Me.IcSincronizado
      .NmHistorico = Me.NmHistorico
      .NoContasAPagar = Me.NoContasAPagar
      .NoDespesa = Me.NoDespesa
      .NoEntrada = Me.NoEntrada
      .NoLaCcBancariaChequeTroco = Me.NoLaCcBancariaChequeTroco
      .NoLancamento = Me.NoLancamento
      .NoLoteChequeTroco = Me.NoLoteChequeTroco
      .NoLoteLanContaGerencial = Me.NoLoteLanContaGerencial
      .NoOrdemLancFecDiario = Me.NoOrdemLancFecDiario
      .NoRecebimento = Me.NoRecebimento
      .NoReceita = Me.NoReceita
      .NoSaqueConBan = Me.NoSaqueConBan
      .VlLancamento = Me.VlLancamento
    End With
    Return objLanContaGerencial
  End Function
	''' <summary>
	''' Checks the fields in the same order that _clonarObjeto copies them and returns False at the
	''' first mismatch; for example CdCaixa 3 against 4 stops at the first test. Strings use VB
	''' comparison, so Nothing equals "".
	''' </summary>
	Friend Function _objetoEIgual(ByVal LanContaGerencialBO As LanContaGerencialBO) As Boolean
		Dim objLanContaGerencial As LanContaGerencialBO = LanContaGerencialBO
		If objLanContaGerencial.CdCaixa <> Me.CdCaixa Then
			Return False
		ElseIf objLanContaGerencial.CdCentroDeResultado <> Me.CdCentroDeResultado Then
			Return False
		ElseIf objLanContaGerencial.CdConBan <> Me.CdConBan Then
			Return False
		ElseIf objLanContaGerencial.CdContaAReceber <> Me.CdContaAReceber Then
			Return False
		ElseIf objLanContaGerencial.CdContaDRE <> Me.CdContaDRE Then
			Return False
		ElseIf objLanContaGerencial.CdContaGerencial <> Me.CdContaGerencial Then
			Return False
		ElseIf objLanContaGerencial.CdDepositoCCBancaria <> Me.CdDepositoCCBancaria Then
			Return False
		ElseIf objLanContaGerencial.CdDevolucao <> Me.CdDevolucao Then
			Return False
		ElseIf objLanContaGerencial.CdEmprestimo <> Me.CdEmprestimo Then
			Return False
		ElseIf objLanContaGerencial.CdPagamento <> Me.CdPagamento Then
			Return False
		ElseIf objLanContaGerencial.CdPessoa <> Me.CdPessoa Then
			Return False
		ElseIf objLanContaGerencial.CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
			Return False
		ElseIf objLanContaGerencial.CdProcessoContaGerencial <> Me.CdProcessoContaGerencial Then
			Return False
		ElseIf objLanContaGerencial.CdProduto <> Me.CdProduto Then
			Return False
		ElseIf objLanContaGerencial.CdResgateDeCheque <> Me.CdResgateDeCheque Then
			Return False
		ElseIf objLanContaGerencial.CdSequencialNota <> Me.CdSequencialNota Then
			Return False
		ElseIf objLanContaGerencial.CdTransferenciaBanco <> Me.CdTransferenciaBanco Then
			Return False
		ElseIf objLanContaGerencial.DtLancamento <> Me.DtLancamento Then
			Return False
		ElseIf objLanContaGerencial.FlIncluidoPorFecDiario <> Me.FlIncluidoPorFecDiario Then
			Return False
		ElseIf objLanContaGerencial.IcSincronizado <> Me.IcSincronizado Then
			Return False
		ElseIf objLanContaGerencial.NmHistorico <> Me.NmHistorico Then
			Return False
		ElseIf objLanContaGerencial.NoContasAPagar <> Me.NoContasAPagar Then
			Return False
		ElseIf objLanContaGerencial.NoDespesa <> Me.NoDespesa Then
			Return False
		ElseIf objLanContaGerencial.NoEntrada <> Me.NoEntrada Then
			Return False
		ElseIf objLanContaGerencial.NoLaCcBancariaChequeTroco <> Me.NoLaCcBancariaChequeTroco Then
			Return False
		ElseIf objLanContaGerencial.NoLancamento <> Me.NoLancamento Then
			Return False
		ElseIf objLanContaGerencial.NoLoteChequeTroco <> Me.NoLoteChequeTroco Then
			Return False
		ElseIf objLanContaGerencial.NoLoteLanContaGerencial <> Me.NoLoteLanContaGerencial Then
			Return False
		ElseIf objLanContaGerencial.NoOrdemLancFecDiario <> Me.NoOrdemLancFecDiario Then
			Return False
		ElseIf objLanContaGerencial.NoRecebimento <> Me.NoRecebimento Then
			Return False
		ElseIf objLanContaGerencial.NoReceita <> Me.NoReceita Then
			Return False
		ElseIf objLanContaGerencial.NoSaqueConBan <> Me.NoSaqueConBan Then
			Return False
		ElseIf objLanContaGerencial.VlLancamento <> Me.VlLancamento Then
			Return False
		End If
		objLanContaGerencial = Nothing
		Return True
	End Function
	''' <summary>
	''' Passes the current connection context to the DAL and returns whatever identifier it
	''' produces.
	''' </summary>
	Private Function _consultarIdentificadorLanContaGerencial(ByRef dal As ILanContaGerencialDAL) As Int32
		Return dal._consultarIdentificador(BDados)
	End Function
	''' <summary>
	''' The DAL and the error list are created before the sync check, so they exist even when the
	''' method exits early.
	''' </summary>
	Private Sub _validar()
		Dim dal As ILanContaGerencialDAL = FabricaDeDados.FabricarLanContaGerencialDAL()
		Dim listaDeErro As New List(Of ExceptionValidacaoVO)
		Dim err As Boolean = False
		' During synchronization the method returns immediately, which skips validation for both
		' _incluir and _alterar.
		If Me.IcSincronizando Then Exit Sub
		If err Then
		End If
	End Sub
#End Region

#Region "Métodos de colocar/retirar conta a receber"
	''' <summary>
	''' Passes straight through to the DAL with this object's connection context; none of this
	''' object's own properties are used or changed.
	''' </summary>
	Friend Sub _excluirLancamentoContaGerencialContaAReceber(ByVal CdPessoaUsuaria As Integer, ByVal CdContaAReceber As Integer)
		Dim dal As ILanContaGerencialDAL = FabricaDeDados.FabricarLanContaGerencialDAL()
		Dim drConsulta As DbDataReader = Nothing
		dal._excluirLancamentoContaGerencialContaAReceber(BDados, CdPessoaUsuaria, CdContaAReceber)
	End Sub
	''' <summary>
	''' Like the exclusion method above, this works only from the two parameters and BDados, and
	''' leaves this object's properties and dirty flag untouched.
	''' </summary>
	Friend Sub _incluirLancamentoContaGerencialContaAReceber(ByVal CdPessoaUsuaria As Integer, ByVal CdContaAReceber As Integer)
		Dim dal As ILanContaGerencialDAL = FabricaDeDados.FabricarLanContaGerencialDAL()
		Dim drConsulta As DbDataReader = Nothing
		dal._incluirLancamentoContaGerencialContaAReceber(BDados, CdPessoaUsuaria, CdContaAReceber)
	End Sub
#End Region

	''' <summary>
	''' Declared without an As clause, so it returns Object, carrying whatever value the DAL sum
	''' produces for the given person and receivable codes.
	''' </summary>
	Friend Function _somarLancamentoContaGerencial(ByVal CdPessoaUsuaria As Integer, ByVal CdContaAReceber As Integer)
		Dim dal As ILanContaGerencialDAL = FabricaDeDados.FabricarLanContaGerencialDAL()
		Dim drConsulta As DbDataReader = Nothing
		Return dal._somarLancamentoContaGerencial(BDados, CdPessoaUsuaria, CdContaAReceber)
	End Function

End Class
