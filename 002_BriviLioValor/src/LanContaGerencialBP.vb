' Business logic for LanContaGerencialBO entries. Reads go through an ILanContaGerencialDAL
' obtained from FabricaDeDados, and each row is mapped into a BO with DBNull replaced by 0, False,
' String.Empty or Nothing; writes are handed to the BOs' own _salvar, _incluir, _alterar and
' _excluir. Each public operation wraps its work in BDados.AbrirConexao and FecharConexao on the
' one BancoDeDados held by the instance. Most of them call _acessoPermitido first, and that call
' needs the open connection to load the user. Salvar and Excluir run their writes inside a
' RequiresNew TransactionScope. The Friend methods skip connection handling so another BP can call
' them on a shared BancoDeDados.
Imports BriviLio.Valor.Comum
Imports System.Transactions

''' <summary>
''' Holds one BancoDeDados and one UsuarioVO for its whole lifetime. Every method below reads
''' BDados, so both must be set by one of the two parameterized constructors before any call.
''' </summary>
Public Class LanContaGerencialBP

	''' <summary>
	''' Database handle used by every method and passed to each BO created, saved or deleted here. A
	''' constructor sets it once; nothing in the class replaces it afterwards.
	''' </summary>
	Private _BDados As BancoDeDados
	''' <summary>
	''' The caller's identity; _acessoPermitido passes it, through the usuarioVO property, to
	''' Contexto._obterUsuario.
	''' </summary>
	Private _usuarioVO 					As BriviLio.Valor.Comum.UsuarioVO

	''' <summary>
	''' Always throws ContrutorBPSemModuloException. Callers must use a constructor that supplies a
	''' module, or, inside the assembly, an existing BancoDeDados.
	''' </summary>
	Public Sub New()
		Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe LanContaGerencialBP sem informar o módulo do Sistema")
	End Sub

	''' <summary>
	''' Builds a new BancoDeDados for the given module, with an empty string as the second argument.
	''' ByRef on both parameters would let the constructor reassign the caller's variables, but
	''' neither is written here.
	''' </summary>
	Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
		' Each case passes the same enum member it matched, so for the listed modules this equals
		' New BancoDeDados(NoModuloSistema, ""). A module value not listed leaves _BDados as
		' Nothing, and BDados then returns Nothing to every method.
		Select Case NoModuloSistema
			Case Comum.Enumerador.ModuloSistema.Administracao: _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Administracao, "")
			Case Comum.Enumerador.ModuloSistema.BusinessIntelligence: _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BusinessIntelligence, "")
			Case Comum.Enumerador.ModuloSistema.Comercio: _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Comercio, "")
			Case Comum.Enumerador.ModuloSistema.POSFactory: _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.POSFactory, "")
			Case Comum.Enumerador.ModuloSistema.BlendFactory: _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BlendFactory, "")
			Case Comum.Enumerador.ModuloSistema.Indicadores: _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Indicadores, "")
			Case Comum.Enumerador.ModuloSistema.Rating: _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Rating, "")
			Case Comum.Enumerador.ModuloSistema.Agenda: _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Agenda, "")
			Case Comum.Enumerador.ModuloSistema.AnySell: _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.AnySell, "")
			Case Comum.Enumerador.ModuloSistema.Contabilidade: _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Contabilidade, "")
			Case Comum.Enumerador.ModuloSistema.Processos: _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Processos, "")
 		End Select

		'Setar o usuário 
		_usuarioVO 					= UsuarioVO
	End Sub

	''' <summary>
	''' Reuses a BancoDeDados owned by another component instead of creating one. The Friend methods
	''' below (_consultar, _obter and the _excluir workers) then run on that caller's handle and
	''' connection.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
		_BDados 					= BDados
		_usuarioVO 					= UsuarioVO
	End Sub

	''' <summary>
	''' The handle that the public methods open and close. A caller sharing it through the Friend
	''' constructor should expect any public method here to close it in its Finally block.
	''' </summary>
	Public ReadOnly Property BDados As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property

	''' <summary>
	''' Returns the user supplied at construction; _acessoPermitido reads this property, not the
	''' field.
	''' </summary>
	Public ReadOnly Property usuarioVO 				As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Progress notification that carries a free-text description to subscribers attached with
    ''' AddHandler or WithEvents.
    ''' </summary>
    Public Event AndamentoLanContaGerencial(ByVal DsAndamento As String)

    ''' <summary>
    ''' Lists entries matching the optional filters, which are passed unchanged to the DAL's
    ''' _consultar; each filter defaults to 0, and what 0 means is decided by the DAL. The method
    ''' opens the connection, checks the Consultar permission, then builds one BO per row in reader
    ''' order. An empty result gives an empty list, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdContaGerencial As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal NoLancamento As Int32 = 0) As List(Of LanContaGerencialBO)
        ' Ds is local, so each call gets its own DAL reference from the factory and keeps nothing
        ' between calls.
        Dim Ds As ILanContaGerencialDAL = FabricaDeDados.FabricarLanContaGerencialDAL
        ' Starts as Nothing so the Finally block can tell whether the DAL returned a reader. If
        ' the permission check throws first, Dr stays Nothing and Close is skipped.
        Dim Dr As System.Data.Common.DbDataReader = Nothing
        Dim oLista As New List(Of LanContaGerencialBO)
        Try
            ' The connection must be open before _acessoPermitido runs, because that method loads
            ' the user through BDados.
            BDados.AbrirConexao()
            'validar Permissão do usuário para este módulo
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The reader stays open while rows are mapped and is closed only in Finally.
            Dr = Ds._consultar(BDados, CdContaGerencial, CdPessoaUsuaria, NoLancamento)
            Do While Dr.Read
                ' Each BO is built with this BP's BDados, so it carries the same handle as the BP
                ' that loaded it.
                Dim oLanContaGerencialBO As New LanContaGerencialBO(BDados)
                With oLanContaGerencialBO

                    ' Every column follows one rule: DBNull becomes the type's neutral value (0
                    ' for codes and numbers, False for flags, String.Empty for text); any other
                    ' value is assigned through implicit conversion. A column missing from the DAL
                    ' result makes the reader indexer throw, and a value that cannot convert to
                    ' the property type throws InvalidCastException; either way the whole query
                    ' fails and no list is returned.
                    If Dr("Cd_Caixa") IsNot DBNull.Value Then
                        .CdCaixa = Dr("Cd_Caixa")
                    Else
                        .CdCaixa = 0
                    End If
                    If Dr("Cd_CentroDeResultado") IsNot DBNull.Value Then
                        .CdCentroDeResultado = Dr("Cd_CentroDeResultado")
                    Else
                        .CdCentroDeResultado = 0
                    End If
                    If Dr("Cd_ConBan") IsNot DBNull.Value Then
                        .CdConBan = Dr("Cd_ConBan")
                    Else
                        .CdConBan = 0
                    End If
                    If Dr("Cd_ContaAReceber") IsNot DBNull.Value Then
                        .CdContaAReceber = Dr("Cd_ContaAReceber")
                    Else
                        .CdContaAReceber = 0
                    End If
                    If Dr("Cd_ContaDRE") IsNot DBNull.Value Then
                        .CdContaDRE = Dr("Cd_ContaDRE")
                    Else
                        .CdContaDRE = 0
                    End If
                    If Dr("Cd_ContaGerencial") IsNot DBNull.Value Then
                        .CdContaGerencial = Dr("Cd_ContaGerencial")
                    Else
                        .CdContaGerencial = 0
                    End If
                    If Dr("Cd_DepositoCCBancaria") IsNot DBNull.Value Then
                        .CdDepositoCCBancaria = Dr("Cd_DepositoCCBancaria")
                    Else
                        .CdDepositoCCBancaria = 0
                    End If
                    If Dr("Cd_Devolucao") IsNot DBNull.Value Then
                        .CdDevolucao = Dr("Cd_Devolucao")
                    Else
                        .CdDevolucao = 0
                    End If
                    If Dr("Cd_Emprestimo") IsNot DBNull.Value Then
                        .CdEmprestimo = Dr("Cd_Emprestimo")
                    Else
                        .CdEmprestimo = 0
                    End If
                    If Dr("Cd_Pagamento") IsNot DBNull.Value Then
                        .CdPagamento = Dr("Cd_Pagamento")
                    Else
                        .CdPagamento = 0
                    End If
                    If Dr("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = Dr("Cd_Pessoa")
                    Else
                        .CdPessoa = 0
                    End If
                    If Dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = Dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Dr("Cd_ProcessoContaGerencial") IsNot DBNull.Value Then
                        .CdProcessoContaGerencial = Dr("Cd_ProcessoContaGerencial")
                    Else
                        .CdProcessoContaGerencial = 0
                    End If
                    If Dr("Cd_Produto") IsNot DBNull.Value Then
                        .CdProduto = Dr("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If
                    If Dr("Cd_ResgateDeCheque") IsNot DBNull.Value Then
                        .CdResgateDeCheque = Dr("Cd_ResgateDeCheque")
                    Else
                        .CdResgateDeCheque = 0
                    End If
                    If Dr("Cd_SequencialNota") IsNot DBNull.Value Then
                        .CdSequencialNota = Dr("Cd_SequencialNota")
                    Else
                        .CdSequencialNota = 0
                    End If
                    If Dr("Cd_TransferenciaBanco") IsNot DBNull.Value Then
                        .CdTransferenciaBanco = Dr("Cd_TransferenciaBanco")
                    Else
                        .CdTransferenciaBanco = 0
                    End If
                    ' A null date becomes Nothing, which is the default value of the property's
                    ' type.
                    If Dr("Dt_Lancamento") IsNot DBNull.Value Then
                        .DtLancamento = Dr("Dt_Lancamento")
                    Else
                        .DtLancamento = Nothing
                    End If
                    ' Both flags fall back to False, so after loading, a stored False and a null
                    ' look the same.
                    If Dr("Fl_IncluidoPorFecDiario") IsNot DBNull.Value Then
                        .FlIncluidoPorFecDiario = Dr("Fl_IncluidoPorFecDiario")
                    Else
                        .FlIncluidoPorFecDiario = False
                    End If
                    If Dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = Dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    ' Text falls back to String.Empty, not Nothing, so callers can use NmHistorico
                    ' without a null test.
                    If Dr("Nm_Historico") IsNot DBNull.Value Then
                        .NmHistorico = Dr("Nm_Historico")
                    Else
                        .NmHistorico = String.Empty
                    End If
                    If Dr("No_ContasAPagar") IsNot DBNull.Value Then
                        .NoContasAPagar = Dr("No_ContasAPagar")
                    Else
                        .NoContasAPagar = 0
                    End If
                    If Dr("No_Despesa") IsNot DBNull.Value Then
                        .NoDespesa = Dr("No_Despesa")
                    Else
                        .NoDespesa = 0
                    End If
                    If Dr("No_Entrada") IsNot DBNull.Value Then
                        .NoEntrada = Dr("No_Entrada")
                    Else
                        .NoEntrada = 0
                    End If
                    If Dr("No_LaCcBancariaChequeTroco") IsNot DBNull.Value Then
                        .NoLaCcBancariaChequeTroco = Dr("No_LaCcBancariaChequeTroco")
                    Else
                        .NoLaCcBancariaChequeTroco = 0
                    End If
                    ' No_Lancamento is one of the three values that Obter and _obter use as a
                    ' lookup key.
                    If Dr("No_Lancamento") IsNot DBNull.Value Then
                        .NoLancamento = Dr("No_Lancamento")
                    Else
                        .NoLancamento = 0
                    End If
                    If Dr("No_LoteChequeTroco") IsNot DBNull.Value Then
                        .NoLoteChequeTroco = Dr("No_LoteChequeTroco")
                    Else
                        .NoLoteChequeTroco = 0
                    End If
                    If Dr("No_LoteLanContaGerencial") IsNot DBNull.Value Then
                        .NoLoteLanContaGerencial = Dr("No_LoteLanContaGerencial")
                    Else
                        .NoLoteLanContaGerencial = 0
                    End If
                    If Dr("No_OrdemLancFecDiario") IsNot DBNull.Value Then
                        .NoOrdemLancFecDiario = Dr("No_OrdemLancFecDiario")
                    Else
                        .NoOrdemLancFecDiario = 0
                    End If
                    If Dr("No_Recebimento") IsNot DBNull.Value Then
                        .NoRecebimento = Dr("No_Recebimento")
                    Else
                        .NoRecebimento = 0
                    End If
                    If Dr("No_Receita") IsNot DBNull.Value Then
                        .NoReceita = Dr("No_Receita")
                    Else
                        .NoReceita = 0
                    End If
                    If Dr("No_SaqueConBan") IsNot DBNull.Value Then
                        .NoSaqueConBan = Dr("No_SaqueConBan")
                    Else
                        .NoSaqueConBan = 0
                    End If
                    ' A null amount becomes 0; as with the other numeric columns, a stored zero
                    ' and a null cannot be told apart in the BO.
                    If Dr("Vl_Lancamento") IsNot DBNull.Value Then
                        .VlLancamento = Dr("Vl_Lancamento")
                    Else
                        .VlLancamento = 0
                    End If
                    ' Nm_CentroDeResultado and No_CheckSum are read in this same loop, so the DAL
                    ' result must include them as well.
                    If Dr("Nm_CentroDeResultado") IsNot DBNull.Value Then
                        .NmCentroDeResultado = Dr("Nm_CentroDeResultado")
                    Else
                        .NmCentroDeResultado = String.Empty
                    End If
                    If Dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = Dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' Rows are added in reader order with no sorting or de-duplication, so duplicate
                ' rows from the DAL give duplicate BOs.
                oLista.Add(oLanContaGerencialBO)
            Loop
        Catch ex As Exception
            ' Passes any failure, including the permission error, on to the caller; the Finally
            ' block still runs first.
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection opened at the start is always
            ' released. The reader, if one was returned, is then closed.
            BDados.FecharConexao()
            If Dr IsNot Nothing Then
                Dr.Close()
            End If
        End Try
        Return oLista
    End Function

    ''' <summary>
    ''' Loads a single entry by key. The all-zero key is rejected before the database is touched,
    ''' and any one nonzero part passes: (10, 0, 0) reaches the DAL, while (0, 0, 0) throws. Returns
    ''' Nothing when the reader has no row. The ByRef parameters are only read.
    ''' </summary>
    Public Function Obter(ByRef CdContaGerencial As Int32, ByRef CdPessoaUsuaria As Int32, ByRef NoLancamento As Int32) As LanContaGerencialBO
        ' And evaluates all three comparisons without short-circuiting; the test is true only when
        ' all three values are zero.
        If CdContaGerencial = 0 And CdPessoaUsuaria = 0 And NoLancamento = 0 Then
            Throw New Exception("Erro na consulta da LanContaGerencial, não foi informado o código para pesquisa")
        End If

        Dim Ds As ILanContaGerencialDAL = FabricaDeDados.FabricarLanContaGerencialDAL
        ' Has no initializer, so the Finally test relies on VB giving local references a default
        ' of Nothing. That default covers the case where the permission check throws before the
        ' DAL is called.
        Dim Dr As System.Data.Common.DbDataReader
        ' Stays Nothing unless a row is found, which is how "not found" reaches the caller.
        Dim oLanContaGerencialBO As LanContaGerencialBO 			= Nothing

        Try
            BDados.AbrirConexao()
            'validar Permissão do usuário para este módulo
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Runs only after the zero-key guard and the permission check both pass.
            Dr = Ds._obter(BDados, CdContaGerencial, CdPessoaUsuaria, NoLancamento)
            ' Only the first row is read; if the DAL returns several rows, the rest are ignored.
            If Dr.Read Then
                oLanContaGerencialBO = New LanContaGerencialBO(BDados)
                With oLanContaGerencialBO
                    ' Same column-to-property mapping and defaults as Consultar. A change to
                    ' columns or defaults has to be repeated in Consultar, _consultar and _obter
                    ' to keep the four readers in step.
                    If Dr("Cd_Caixa") IsNot DBNull.Value Then
                        .CdCaixa = Dr("Cd_Caixa")
                    Else
                        .CdCaixa = 0
                    End If
                    If Dr("Cd_CentroDeResultado") IsNot DBNull.Value Then
                        .CdCentroDeResultado = Dr("Cd_CentroDeResultado")
                    Else
                        .CdCentroDeResultado = 0
                    End If
                    If Dr("Cd_ConBan") IsNot DBNull.Value Then
                        .CdConBan = Dr("Cd_ConBan")
                    Else
                        .CdConBan = 0
                    End If
                    If Dr("Cd_ContaAReceber") IsNot DBNull.Value Then
                        .CdContaAReceber = Dr("Cd_ContaAReceber")
                    Else
                        .CdContaAReceber = 0
                    End If
                    If Dr("Cd_ContaDRE") IsNot DBNull.Value Then
                        .CdContaDRE = Dr("Cd_ContaDRE")
                    Else
                        .CdContaDRE = 0
                    End If
                    If Dr("Cd_ContaGerencial") IsNot DBNull.Value Then
                        .CdContaGerencial = Dr("Cd_ContaGerencial")
                    Else
                        .CdContaGerencial = 0
                    End If
                    If Dr("Cd_DepositoCCBancaria") IsNot DBNull.Value Then
                        .CdDepositoCCBancaria = Dr("Cd_DepositoCCBancaria")
                    Else
                        .CdDepositoCCBancaria = 0
                    End If
                    If Dr("Cd_Devolucao") IsNot DBNull.Value Then
                        .CdDevolucao = Dr("Cd_Devolucao")
                    Else
                        .CdDevolucao = 0
                    End If
                    If Dr("Cd_Emprestimo") IsNot DBNull.Value Then
                        .CdEmprestimo = Dr("Cd_Emprestimo")
                    Else
                        .CdEmprestimo = 0
                    End If
                    If Dr("Cd_Pagamento") IsNot DBNull.Value Then
                        .CdPagamento = Dr("Cd_Pagamento")
                    Else
                        .CdPagamento = 0
                    End If
                    If Dr("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = Dr("Cd_Pessoa")
                    Else
                        .CdPessoa = 0
                    End If
                    If Dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = Dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Dr("Cd_ProcessoContaGerencial") IsNot DBNull.Value Then
                        .CdProcessoContaGerencial = Dr("Cd_ProcessoContaGerencial")
                    Else
                        .CdProcessoContaGerencial = 0
                    End If
                    If Dr("Cd_Produto") IsNot DBNull.Value Then
                        .CdProduto = Dr("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If
                    If Dr("Cd_ResgateDeCheque") IsNot DBNull.Value Then
                        .CdResgateDeCheque = Dr("Cd_ResgateDeCheque")
                    Else
                        .CdResgateDeCheque = 0
                    End If
                    If Dr("Cd_SequencialNota") IsNot DBNull.Value Then
                        .CdSequencialNota = Dr("Cd_SequencialNota")
                    Else
                        .CdSequencialNota = 0
                    End If
                    If Dr("Cd_TransferenciaBanco") IsNot DBNull.Value Then
                        .CdTransferenciaBanco = Dr("Cd_TransferenciaBanco")
                    Else
                        .CdTransferenciaBanco = 0
                    End If
                    If Dr("Dt_Lancamento") IsNot DBNull.Value Then
                        .DtLancamento = Dr("Dt_Lancamento")
                    Else
                        .DtLancamento = Nothing
                    End If
                    If Dr("Fl_IncluidoPorFecDiario") IsNot DBNull.Value Then
                        .FlIncluidoPorFecDiario = Dr("Fl_IncluidoPorFecDiario")
                    Else
                        .FlIncluidoPorFecDiario = False
                    End If
                    If Dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = Dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Dr("Nm_Historico") IsNot DBNull.Value Then
                        .NmHistorico = Dr("Nm_Historico")
                    Else
                        .NmHistorico = String.Empty
                    End If
                    If Dr("No_ContasAPagar") IsNot DBNull.Value Then
                        .NoContasAPagar = Dr("No_ContasAPagar")
                    Else
                        .NoContasAPagar = 0
                    End If
                    If Dr("No_Despesa") IsNot DBNull.Value Then
                        .NoDespesa = Dr("No_Despesa")
                    Else
                        .NoDespesa = 0
                    End If
                    If Dr("No_Entrada") IsNot DBNull.Value Then
                        .NoEntrada = Dr("No_Entrada")
                    Else
                        .NoEntrada = 0
                    End If
                    If Dr("No_LaCcBancariaChequeTroco") IsNot DBNull.Value Then
                        .NoLaCcBancariaChequeTroco = Dr("No_LaCcBancariaChequeTroco")
                    Else
                        .NoLaCcBancariaChequeTroco = 0
                    End If
                    If Dr("No_Lancamento") IsNot DBNull.Value Then
                        .NoLancamento = Dr("No_Lancamento")
                    Else
                        .NoLancamento = 0
                    End If
                    If Dr("No_LoteChequeTroco") IsNot DBNull.Value Then
                        .NoLoteChequeTroco = Dr("No_LoteChequeTroco")
                    Else
                        .NoLoteChequeTroco = 0
                    End If
                    If Dr("No_LoteLanContaGerencial") IsNot DBNull.Value Then
                        .NoLoteLanContaGerencial = Dr("No_LoteLanContaGerencial")
                    Else
                        .NoLoteLanContaGerencial = 0
                    End If
                    If Dr("No_OrdemLancFecDiario") IsNot DBNull.Value Then
                        .NoOrdemLancFecDiario = Dr("No_OrdemLancFecDiario")
                    Else
                        .NoOrdemLancFecDiario = 0
                    End If
                    If Dr("No_Recebimento") IsNot DBNull.Value Then
                        .NoRecebimento = Dr("No_Recebimento")
                    Else
                        .NoRecebimento = 0
                    End If
                    If Dr("No_Receita") IsNot DBNull.Value Then
                        .NoReceita = Dr("No_Receita")
                    Else
                        .NoReceita = 0
                    End If
                    If Dr("No_SaqueConBan") IsNot DBNull.Value Then
                        .NoSaqueConBan = Dr("No_SaqueConBan")
                    Else
                        .NoSaqueConBan = 0
                    End If
                    If Dr("Vl_Lancamento") IsNot DBNull.Value Then
                        .VlLancamento = Dr("Vl_Lancamento")
                    Else
                        .VlLancamento = 0
                    End If
                    If Dr("Nm_CentroDeResultado") IsNot DBNull.Value Then
                        .NmCentroDeResultado = Dr("Nm_CentroDeResultado")
                    Else
                        .NmCentroDeResultado = String.Empty
                    End If
                    ' The last mapped column; after it the BO is complete and is returned as is.
                    If Dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = Dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection whether the lookup found a row, found nothing or failed.
            BDados.FecharConexao()
            If Dr IsNot Nothing Then
                Dr.Close()
            End If
        End Try
        ' Either the filled BO or Nothing when the DAL returned no row.
        Return oLanContaGerencialBO
    End Function

    'Chamada do método para consulta da classe LanContaGerencial por outro BP
    Friend Function _consultar(Optional ByVal CdContaGerencial As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal NoLancamento As Int32 = 0) As List(Of LanContaGerencialBO)
        Dim Ds As ILanContaGerencialDAL = FabricaDeDados.FabricarLanContaGerencialDAL
        Dim Dr As System.Data.Common.DbDataReader = Nothing
        Dim oLista As New List(Of LanContaGerencialBO)
        Try
			'validar Permissão do usuário para este módulo
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The DAL receives the caller's BDados, so the query runs on the caller's connection
            ' and inside any transaction that connection has joined.
            Dr = Ds._consultar(BDados, CdContaGerencial, CdPessoaUsuaria, NoLancamento)
            Do While Dr.Read
                ' BOs built here carry the caller's BDados, because that is the handle this
                ' instance was given.
                Dim oLanContaGerencialBO 				As New LanContaGerencialBO(BDados)
                With oLanContaGerencialBO

                    ' Same null-to-default rules as Consultar; keep the two mappings identical.
                    If Dr("Cd_Caixa") IsNot DBNull.Value Then
                        .CdCaixa = Dr("Cd_Caixa")
                    Else
                        .CdCaixa = 0
                    End If
                    If Dr("Cd_CentroDeResultado") IsNot DBNull.Value Then
                        .CdCentroDeResultado = Dr("Cd_CentroDeResultado")
                    Else
                        .CdCentroDeResultado = 0
                    End If
                    If Dr("Cd_ConBan") IsNot DBNull.Value Then
                        .CdConBan = Dr("Cd_ConBan")
                    Else
                        .CdConBan = 0
                    End If
                    If Dr("Cd_ContaAReceber") IsNot DBNull.Value Then
                        .CdContaAReceber = Dr("Cd_ContaAReceber")
                    Else
                        .CdContaAReceber = 0
                    End If
                    If Dr("Cd_ContaDRE") IsNot DBNull.Value Then
                        .CdContaDRE = Dr("Cd_ContaDRE")
                    Else
                        .CdContaDRE = 0
                    End If
                    If Dr("Cd_ContaGerencial") IsNot DBNull.Value Then
                        .CdContaGerencial = Dr("Cd_ContaGerencial")
                    Else
                        .CdContaGerencial = 0
                    End If
                    If Dr("Cd_DepositoCCBancaria") IsNot DBNull.Value Then
                        .CdDepositoCCBancaria = Dr("Cd_DepositoCCBancaria")
                    Else
                        .CdDepositoCCBancaria = 0
                    End If
                    If Dr("Cd_Devolucao") IsNot DBNull.Value Then
                        .CdDevolucao = Dr("Cd_Devolucao")
                    Else
                        .CdDevolucao = 0
                    End If
                    If Dr("Cd_Emprestimo") IsNot DBNull.Value Then
                        .CdEmprestimo = Dr("Cd_Emprestimo")
                    Else
                        .CdEmprestimo = 0
                    End If
                    If Dr("Cd_Pagamento") IsNot DBNull.Value Then
                        .CdPagamento = Dr("Cd_Pagamento")
                    Else
                        .CdPagamento = 0
                    End If
                    If Dr("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = Dr("Cd_Pessoa")
                    Else
                        .CdPessoa = 0
                    End If
                    If Dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = Dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Dr("Cd_ProcessoContaGerencial") IsNot DBNull.Value Then
                        .CdProcessoContaGerencial = Dr("Cd_ProcessoContaGerencial")
                    Else
                        .CdProcessoContaGerencial = 0
                    End If
                    If Dr("Cd_Produto") IsNot DBNull.Value Then
                        .CdProduto = Dr("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If
                    If Dr("Cd_ResgateDeCheque") IsNot DBNull.Value Then
                        .CdResgateDeCheque = Dr("Cd_ResgateDeCheque")
                    Else
                        .CdResgateDeCheque = 0
                    End If
                    If Dr("Cd_SequencialNota") IsNot DBNull.Value Then
                        .CdSequencialNota = Dr("Cd_SequencialNota")
                    Else
                        .CdSequencialNota = 0
                    End If
                    If Dr("Cd_TransferenciaBanco") IsNot DBNull.Value Then
                        .CdTransferenciaBanco = Dr("Cd_TransferenciaBanco")
                    Else
                        .CdTransferenciaBanco = 0
                    End If
                    If Dr("Dt_Lancamento") IsNot DBNull.Value Then
                        .DtLancamento = Dr("Dt_Lancamento")
                    Else
                        .DtLancamento = Nothing
                    End If
                    If Dr("Fl_IncluidoPorFecDiario") IsNot DBNull.Value Then
                        .FlIncluidoPorFecDiario = Dr("Fl_IncluidoPorFecDiario")
                    Else
                        .FlIncluidoPorFecDiario = False
                    End If
                    If Dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = Dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Dr("Nm_Historico") IsNot DBNull.Value Then
                        .NmHistorico = Dr("Nm_Historico")
                    Else
                        .NmHistorico = String.Empty
                    End If
                    If Dr("No_ContasAPagar") IsNot DBNull.Value Then
                        .NoContasAPagar = Dr("No_ContasAPagar")
                    Else
                        .NoContasAPagar = 0
                    End If
                    If Dr("No_Despesa") IsNot DBNull.Value Then
                        .NoDespesa = Dr("No_Despesa")
                    Else
                        .NoDespesa = 0
                    End If
                    If Dr("No_Entrada") IsNot DBNull.Value Then
                        .NoEntrada = Dr("No_Entrada")
                    Else
                        .NoEntrada = 0
                    End If
                    If Dr("No_LaCcBancariaChequeTroco") IsNot DBNull.Value Then
                        .NoLaCcBancariaChequeTroco = Dr("No_LaCcBancariaChequeTroco")
                    Else
                        .NoLaCcBancariaChequeTroco = 0
                    End If
                    If Dr("No_Lancamento") IsNot DBNull.Value Then
                        .NoLancamento = Dr("No_Lancamento")
                    Else
                        .NoLancamento = 0
                    End If
                    If Dr("No_LoteChequeTroco") IsNot DBNull.Value Then
                        .NoLoteChequeTroco = Dr("No_LoteChequeTroco")
                    Else
                        .NoLoteChequeTroco = 0
                    End If
                    If Dr("No_LoteLanContaGerencial") IsNot DBNull.Value Then
                        .NoLoteLanContaGerencial = Dr("No_LoteLanContaGerencial")
                    Else
                        .NoLoteLanContaGerencial = 0
                    End If
                    If Dr("No_OrdemLancFecDiario") IsNot DBNull.Value Then
                        .NoOrdemLancFecDiario = Dr("No_OrdemLancFecDiario")
                    Else
                        .NoOrdemLancFecDiario = 0
                    End If
                    If Dr("No_Recebimento") IsNot DBNull.Value Then
                        .NoRecebimento = Dr("No_Recebimento")
                    Else
                        .NoRecebimento = 0
                    End If
                    If Dr("No_Receita") IsNot DBNull.Value Then
                        .NoReceita = Dr("No_Receita")
                    Else
                        .NoReceita = 0
                    End If
                    If Dr("No_SaqueConBan") IsNot DBNull.Value Then
                        .NoSaqueConBan = Dr("No_SaqueConBan")
                    Else
                        .NoSaqueConBan = 0
                    End If
                    If Dr("Vl_Lancamento") IsNot DBNull.Value Then
                        .VlLancamento = Dr("Vl_Lancamento")
                    Else
                        .VlLancamento = 0
                    End If
                    If Dr("Nm_CentroDeResultado") IsNot DBNull.Value Then
                        .NmCentroDeResultado = Dr("Nm_CentroDeResultado")
                    Else
                        .NmCentroDeResultado = String.Empty
                    End If
                    If Dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = Dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' Rows are added in reader order, exactly as in Consultar.
                oLista.Add(oLanContaGerencialBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection belongs to the caller and is not
            ' touched.
            If Dr IsNot Nothing Then
                Dr.Close()
            End If
        End Try
        Return oLista
    End Function

    'Chamada do método para obtenção da classe LanContaGerencial por outro BP
    Friend Function _obter(ByRef CdContaGerencial As Int32, ByRef CdPessoaUsuaria As Int32, ByRef NoLancamento As Int32) As LanContaGerencialBO
        ' As in Obter, the guard passes when any one of the three values is nonzero.
        If CdContaGerencial = 0 And CdPessoaUsuaria = 0 And NoLancamento = 0 Then
            Throw New Exception("Erro na consulta da LanContaGerencial, não foi informado o código para pesquisa")
        End If

        Dim Ds As ILanContaGerencialDAL = FabricaDeDados.FabricarLanContaGerencialDAL
        Dim Dr As System.Data.Common.DbDataReader
        Dim oLanContaGerencialBO As LanContaGerencialBO 			= Nothing
        Try
			'validar Permissão do usuário para este módulo
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Uses the caller's open connection; if it is closed, the DAL call fails.
            Dr = Ds._obter(BDados, CdContaGerencial, CdPessoaUsuaria, NoLancamento)
            ' Only the first row is read, as in Obter.
            If Dr.Read Then
                oLanContaGerencialBO = New LanContaGerencialBO(BDados)
                With oLanContaGerencialBO
                    If Dr("Cd_Caixa") IsNot DBNull.Value Then
                        .CdCaixa = Dr("Cd_Caixa")
                    Else
                        .CdCaixa = 0
                    End If
                    If Dr("Cd_CentroDeResultado") IsNot DBNull.Value Then
                        .CdCentroDeResultado = Dr("Cd_CentroDeResultado")
                    Else
                        .CdCentroDeResultado = 0
                    End If
                    If Dr("Cd_ConBan") IsNot DBNull.Value Then
                        .CdConBan = Dr("Cd_ConBan")
                    Else
                        .CdConBan = 0
                    End If
                    If Dr("Cd_ContaAReceber") IsNot DBNull.Value Then
                        .CdContaAReceber = Dr("Cd_ContaAReceber")
                    Else
                        .CdContaAReceber = 0
                    End If
                    If Dr("Cd_ContaDRE") IsNot DBNull.Value Then
                        .CdContaDRE = Dr("Cd_ContaDRE")
                    Else
                        .CdContaDRE = 0
                    End If
                    If Dr("Cd_ContaGerencial") IsNot DBNull.Value Then
                        .CdContaGerencial = Dr("Cd_ContaGerencial")
                    Else
                        .CdContaGerencial = 0
                    End If
                    If Dr("Cd_DepositoCCBancaria") IsNot DBNull.Value Then
                        .CdDepositoCCBancaria = Dr("Cd_DepositoCCBancaria")
                    Else
                        .CdDepositoCCBancaria = 0
                    End If
                    If Dr("Cd_Devolucao") IsNot DBNull.Value Then
                        .CdDevolucao = Dr("Cd_Devolucao")
                    Else
                        .CdDevolucao = 0
                    End If
                    If Dr("Cd_Emprestimo") IsNot DBNull.Value Then
                        .CdEmprestimo = Dr("Cd_Emprestimo")
                    Else
                        .CdEmprestimo = 0
                    End If
                    If Dr("Cd_Pagamento") IsNot DBNull.Value Then
                        .CdPagamento = Dr("Cd_Pagamento")
                    Else
                        .CdPagamento = 0
                    End If
                    If Dr("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = Dr("Cd_Pessoa")
                    Else
                        .CdPessoa = 0
                    End If
                    If Dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = Dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Dr("Cd_ProcessoContaGerencial") IsNot DBNull.Value Then
                        .CdProcessoContaGerencial = Dr("Cd_ProcessoContaGerencial")
                    Else
                        .CdProcessoContaGerencial = 0
                    End If
                    If Dr("Cd_Produto") IsNot DBNull.Value Then
                        .CdProduto = Dr("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If
                    If Dr("Cd_ResgateDeCheque") IsNot DBNull.Value Then
                        .CdResgateDeCheque = Dr("Cd_ResgateDeCheque")
                    Else
                        .CdResgateDeCheque = 0
                    End If
                    If Dr("Cd_SequencialNota") IsNot DBNull.Value Then
                        .CdSequencialNota = Dr("Cd_SequencialNota")
                    Else
                        .CdSequencialNota = 0
                    End If
                    If Dr("Cd_TransferenciaBanco") IsNot DBNull.Value Then
                        .CdTransferenciaBanco = Dr("Cd_TransferenciaBanco")
                    Else
                        .CdTransferenciaBanco = 0
                    End If
                    If Dr("Dt_Lancamento") IsNot DBNull.Value Then
                        .DtLancamento = Dr("Dt_Lancamento")
                    Else
                        .DtLancamento = Nothing
                    End If
                    If Dr("Fl_IncluidoPorFecDiario") IsNot DBNull.Value Then
                        .FlIncluidoPorFecDiario = Dr("Fl_IncluidoPorFecDiario")
                    Else
                        .FlIncluidoPorFecDiario = False
                    End If
                    If Dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = Dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Dr("Nm_Historico") IsNot DBNull.Value Then
                        .NmHistorico = Dr("Nm_Historico")
                    Else
                        .NmHistorico = String.Empty
                    End If
                    If Dr("No_ContasAPagar") IsNot DBNull.Value Then
                        .NoContasAPagar = Dr("No_ContasAPagar")
                    Else
                        .NoContasAPagar = 0
                    End If
                    If Dr("No_Despesa") IsNot DBNull.Value Then
                        .NoDespesa = Dr("No_Despesa")
                    Else
                        .NoDespesa = 0
                    End If
                    If Dr("No_Entrada") IsNot DBNull.Value Then
                        .NoEntrada = Dr("No_Entrada")
                    Else
                        .NoEntrada = 0
                    End If
                    If Dr("No_LaCcBancariaChequeTroco") IsNot DBNull.Value Then
                        .NoLaCcBancariaChequeTroco = Dr("No_LaCcBancariaChequeTroco")
                    Else
                        .NoLaCcBancariaChequeTroco = 0
                    End If
                    If Dr("No_Lancamento") IsNot DBNull.Value Then
                        .NoLancamento = Dr("No_Lancamento")
                    Else
                        .NoLancamento = 0
                    End If
                    If Dr("No_LoteChequeTroco") IsNot DBNull.Value Then
                        .NoLoteChequeTroco = Dr("No_LoteChequeTroco")
                    Else
                        .NoLoteChequeTroco = 0
                    End If
                    If Dr("No_LoteLanContaGerencial") IsNot DBNull.Value Then
                        .NoLoteLanContaGerencial = Dr("No_LoteLanContaGerencial")
                    Else
                        .NoLoteLanContaGerencial = 0
                    End If
                    If Dr("No_OrdemLancFecDiario") IsNot DBNull.Value Then
                        .NoOrdemLancFecDiario = Dr("No_OrdemLancFecDiario")
                    Else
                        .NoOrdemLancFecDiario = 0
                    End If
                    If Dr("No_Recebimento") IsNot DBNull.Value Then
                        .NoRecebimento = Dr("No_Recebimento")
                    Else
                        .NoRecebimento = 0
                    End If
                    If Dr("No_Receita") IsNot DBNull.Value Then
                        .NoReceita = Dr("No_Receita")
                    Else
                        .NoReceita = 0
                    End If
                    If Dr("No_SaqueConBan") IsNot DBNull.Value Then
                        .NoSaqueConBan = Dr("No_SaqueConBan")
                    Else
                        .NoSaqueConBan = 0
                    End If
                    If Dr("Vl_Lancamento") IsNot DBNull.Value Then
                        .VlLancamento = Dr("Vl_Lancamento")
                    Else
                        .VlLancamento = 0
                    End If
                    If Dr("Nm_CentroDeResultado") IsNot DBNull.Value Then
                        .NmCentroDeResultado = Dr("Nm_CentroDeResultado")
                    Else
                        .NmCentroDeResultado = String.Empty
                    End If
                    If Dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = Dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes only the reader, so the calling BP can keep working on its open connection.
            If Dr IsNot Nothing Then
                Dr.Close()
            End If
        End Try
        ' Nothing when no row matched.
        Return oLanContaGerencialBO
    End Function

    ''' <summary>
    ''' Saves a batch in one transaction. The permission check runs on a short-lived connection that
    ''' is closed before the TransactionScope starts, and the connection is reopened inside the
    ''' scope so the writes take part in the new transaction. Only BOs with FoiAtualizado = True are
    ''' written: a list of five with two flagged gives two _salvar calls, and a list with none
    ''' flagged commits an empty transaction.
    ''' </summary>
    Public Sub Salvar(ByRef LanContaGerencialBO As List(Of LanContaGerencialBO))
        Try
            ' Opened only so that _acessoPermitido can load the user.
            BDados.AbrirConexao()

            'validar Permissão do usuário para este módulo
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closed here so that the next AbrirConexao happens inside the scope, where ADO.NET
            ' connections that support System.Transactions enlist in the ambient transaction.
            BDados.FecharConexao()

            ' RequiresNew always starts an independent transaction, even if the caller is inside
            ' one. This batch therefore commits or rolls back on its own, whatever happens to an
            ' outer scope.
            Using TrxScp As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' The list is walked in its own order, so the writes reach the database in that
                ' order within the transaction.
                For Each oLanContaGerencialBO As LanContaGerencialBO In LanContaGerencialBO
                    If oLanContaGerencialBO.FoiAtualizado = True Then
                        ' Rebinds each BO to this BP's handle before saving, because a BO may have
                        ' been built against another BancoDeDados.
                        oLanContaGerencialBO.DefinirBDados(BDados)
                        oLanContaGerencialBO._salvar()
                    End If
                Next
                ' Reached only if every _salvar succeeded. If any one throws, Complete is skipped,
                ' and disposing the scope rolls back all writes made in this call.
                TrxScp.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope is disposed, and also when the permission check fails, so the
            ' connection is always closed on exit.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-BO form of Salvar. It uses the same permission check, close-and-reopen sequence and
    ''' new transaction, but it saves without looking at FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef LanContaGerencialBO As LanContaGerencialBO)
        Try
            BDados.AbrirConexao()

            'validar Permissão do usuário para este módulo
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using TrxScp As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' Binds the BO to this BP's handle so _salvar writes through the connection opened
                ' inside the scope.
                LanContaGerencialBO.DefinirBDados(BDados)
                LanContaGerencialBO._salvar()
                ' Skipped if _salvar throws, so the write is rolled back when the scope is
                ' disposed.
                TrxScp.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Creates an empty BO bound to BDados after checking the Alterar permission; nothing is
    ''' written to the database. The connection is opened only because _acessoPermitido needs it.
    ''' </summary>
    Public Function Novo() As LanContaGerencialBO
        Dim oLanContaGerencialBO As LanContaGerencialBO
        Try
            BDados.AbrirConexao()

            'validar Permissão do usuário para este módulo
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The BO keeps a reference to BDados; later saves rebind it through DefinirBDados
            ' anyway.
            oLanContaGerencialBO = New LanContaGerencialBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return oLanContaGerencialBO
    End Function

    ''' <summary>
    ''' Inserts one BO and returns the Int32 produced by its _incluir. No TransactionScope is
    ''' created here, so the insert runs in whatever transaction context the caller has, if any.
    ''' This method checks the Incluir permission, while Salvar and Novo check Alterar.
    ''' </summary>
    Public Function Incluir(ByRef LanContaGerencial As LanContaGerencialBO) As Int32
        Try
            BDados.AbrirConexao()

            'validar Permissão do usuário para este módulo
            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            LanContaGerencial.DefinirBDados(BDados)
            ' A Return inside Try still runs Finally, so the connection is closed after _incluir
            ' has produced its value.
            Return LanContaGerencial._incluir()
        Catch ex As Exception
            Throw ex
        Finally
			BDados.FecharConexao()
		End Try
	End Function

    ''' <summary>
    ''' Updates one BO after the Alterar check. Like Incluir, it creates no TransactionScope of its
    ''' own.
    ''' </summary>
    Public Sub Alterar(ByRef LanContaGerencial As LanContaGerencialBO)
        Try
            BDados.AbrirConexao()

            'validar Permissão do usuário para este módulo
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            LanContaGerencial.DefinirBDados(BDados)
            LanContaGerencial._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every BO in the list in one RequiresNew transaction, with the same close-and-reopen
    ''' sequence as the batch Salvar. Unlike Salvar, it applies no FoiAtualizado filter. If one
    ''' _excluir throws, none of the deletions from this call are committed.
    ''' </summary>
    Public Sub Excluir(ByRef LanContaGerencialBO As List(Of LanContaGerencialBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            'validar Permissão do usuário para este módulo
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Closed so that the reopen on the next line but two happens inside the new scope and
            ' the deletions join its transaction.
            BDados.FecharConexao()

            Using TrxScp As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each oLanContaGerencialBO As LanContaGerencialBO In LanContaGerencialBO
                    oLanContaGerencialBO.DefinirBDados(BDados)
                    oLanContaGerencialBO._excluir()
                Next
                ' Reached only after every deletion succeeded; otherwise disposal rolls the scope
                ' back.
                TrxScp.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a single BO inside its own new transaction after the Excluir permission check, using
    ''' the same open, close, then reopen-in-scope order as the list form.
    ''' </summary>
    Public Sub Excluir(ByRef LanContaGerencialBO As LanContaGerencialBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            'validar Permissão do usuário para este módulo
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using TrxScp As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                LanContaGerencialBO.DefinirBDados(BDados)
                ' If this throws, Complete is never called and the deletion is rolled back.
                LanContaGerencialBO._excluir()
                TrxScp.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
	End Sub


    ''' <summary>
    ''' Checks the named operation for the current user. It first loads a UsuarioBO through
    ''' Contexto._obterUsuario with usuarioVO and BDados, which is why each caller opens the
    ''' connection before calling it. Each of the names Consultar, Incluir, Alterar, Excluir and
    ''' Impremir returns True; any other name throws ErroGenericoException.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        ' Starts False; each matched case sets it to True.
        Dim liberado As Boolean = False
        '
        '**veriricar se o usuário possui permissão para o metodo solicitado
        '
        Dim oUsuario 													As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' The match is on the exact string passed by the caller, so a name must be written exactly
        ' as in these cases.
        Select Case dsMetodo
            Case "Consultar"
                liberado = True
            Case "Incluir"
                liberado = True
            Case "Alterar"
                liberado = True
            Case "Excluir"
                liberado = True
            Case "Impremir"
                liberado = True
            Case Else
                ' The message puts the name and the support hint into one argument: dsMetodo
                ' "Listar" yields "O usuário não tem permissão para modulo  : Listar procure o
                ' suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        ' Reached only for one of the five listed names.
        Return liberado
    End Function

    ''' <summary>
    ''' Opens the connection and hands the user code and date range to the DAL's
    ''' _atualizarLancamentosEmContaGerencial. No permission check and no TransactionScope run here,
    ''' and nothing is returned.
    ''' </summary>
    Public Sub AtualizarLancamentosEmContaGerencial(ByVal CdPessoaUsuaria As Integer, ByVal DsSerieHD As String, ByVal DtInicial As Date, ByVal DtFinal As Date)
        Dim Ds As ILanContaGerencialDAL = FabricaDeDados.FabricarLanContaGerencialDAL
        Dim Dr As System.Data.Common.DbDataReader = Nothing
        Try
            BDados.AbrirConexao()
            Ds._atualizarLancamentosEmContaGerencial(BDados, CdPessoaUsuaria, DtInicial, DtFinal)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Summary listing of expenses. Each row becomes a DespesaVO holding the account code, title,
    ''' account description and the amount already formatted as text. The connection and reader are
    ''' handled as in Consultar.
    ''' </summary>
    Public Function ConsultarDespesasSintetica(ByVal CdPessoaUsuaria As Integer, ByVal DsSerieHD As String, ByVal DtInicial As Date, ByVal DtFinal As Date) As List(Of BriviLio.Valor.Comum.DespesaVO)
        Dim Ds As ILanContaGerencialDAL 				= FabricaDeDados.FabricarLanContaGerencialDAL
        Dim Dr As System.Data.Common.DbDataReader = Nothing
        Dim oDespesasLista 								As New List(Of BriviLio.Valor.Comum.DespesaVO)
        Try
            BDados.AbrirConexao()
			'validar Permissão do usuário para este módulo
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The DAL receives the user code, DsSerieHD and the date range exactly as given.
            Dr = Ds._consultarDespesasSintetica(BDados, CdPessoaUsuaria, DsSerieHD, DtInicial, DtFinal)
            Do While Dr.Read
                Dim oDespesasVO As New BriviLio.Valor.Comum.DespesaVO
                With oDespesasVO
                    If Dr("Cd_ContaGerencial") IsNot DBNull.Value Then
                        .CdContaGerencial = Dr("Cd_ContaGerencial")
                    Else
                        .CdContaGerencial = 0
                    End If
                    If Dr("Ds_Titulo") IsNot DBNull.Value Then
                        .DsTitulo = Dr("Ds_Titulo")
                    Else
                        .DsTitulo = String.Empty
                    End If
                    If Dr("Ds_ContaGerencial") IsNot DBNull.Value Then
                        .DsContaGerencial = Dr("Ds_ContaGerencial")
                    Else
                        .DsContaGerencial = String.Empty
                    End If
                    If Dr("Vl_Lancamento") IsNot DBNull.Value Then
                        ' Format with "###,###,##0.00" always gives two decimals and at least one
                        ' integer digit, grouped by thousands with the current culture's
                        ' separators. For example, 1234567.5 becomes 1,234,567.50 under an English
                        ' culture and 1.234.567,50 under pt-BR, and 0.5 becomes 0.50.
                        .VlLancamento = Format(Dr("Vl_Lancamento"), "###,###,##0.00")
                    Else
                        ' A null amount becomes String.Empty rather than "0.00", so blanks and
                        ' zeros stay different in the output.
                        .VlLancamento = String.Empty
                    End If
                End With
                ' One DespesaVO per row, in the order the DAL returns them.
                oDespesasLista.Add(oDespesasVO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Dr IsNot Nothing Then
                Dr.Close()
            End If
        End Try
        Return oDespesasLista
    End Function

    ''' <summary>
    ''' Detail listing for one account code. Each row gives the entry date, the history text and the
    ''' formatted amount, with the same permission check and connection handling as the summary
    ''' listing.
    ''' </summary>
    Public Function ConsultarDespesasAnalitica(ByVal DsSerieHD As String, ByVal CdContaGerencial As Integer) As List(Of BriviLio.Valor.Comum.DespesaVO)
        Dim Ds As ILanContaGerencialDAL 				= FabricaDeDados.FabricarLanContaGerencialDAL
        Dim Dr As System.Data.Common.DbDataReader = Nothing
        Dim oDespesasLista 								As New List(Of BriviLio.Valor.Comum.DespesaVO)
        Try
            BDados.AbrirConexao()
			'validar Permissão do usuário para este módulo
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Dr = Ds._consultarDespesasAnalitica(BDados, DsSerieHD, CdContaGerencial)
            Do While Dr.Read
                Dim oDespesasVO As New BriviLio.Valor.Comum.DespesaVO
                With oDespesasVO
                    If Dr("Dt_Lancamento") IsNot DBNull.Value Then
                        ' The date is assigned as read, without formatting, unlike the amount
                        ' below; a null date becomes String.Empty.
                        .DtLancamento = Dr("Dt_Lancamento")
                    Else
                        .DtLancamento = String.Empty
                    End If
                    If Dr("Nm_Historico") IsNot DBNull.Value Then
                        .NmHistorico = Dr("Nm_Historico")
                    Else
                        .NmHistorico = String.Empty
                    End If
                    If Dr("Vl_Lancamento") IsNot DBNull.Value Then
                        ' Same two-decimal grouped format as in the summary listing; for example,
                        ' 250 becomes 250.00 under an English culture.
                        .VlLancamento = Format(Dr("Vl_Lancamento"), "###,###,##0.00")
                    Else
                        .VlLancamento = String.Empty
                    End If
                End With
                ' Rows are kept in reader order.
                oDespesasLista.Add(oDespesasVO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Dr IsNot Nothing Then
                Dr.Close()
            End If
        End Try
        Return oDespesasLista
	End Function

    ''' <summary>
    ''' Public wrapper that opens and closes the connection around the Friend worker; no permission
    ''' check runs here.
    ''' </summary>
    Public Sub ExcluirLancamentoContaGerencial(ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer)
        Try
            BDados.AbrirConexao()
            ' The worker itself does not open the connection, so the open on the line above is
            ' required.
            _excluirLancamentoContaGerencial(CdPessoaUsuaria, NoEntrada)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Public wrapper for deleting entries by CdContaAReceber. It opens and closes the connection
    ''' around the Friend worker and runs no permission check.
    ''' </summary>
    Public Sub ExcluirLancamentoContaGerencialContaAReceber(ByVal CdPessoaUsuaria As Integer, ByVal CdContaAReceber As Integer)
        Try
            BDados.AbrirConexao()
            _excluirLancamentoContaGerencialContaAReceber(CdPessoaUsuaria, CdContaAReceber)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Friend worker that calls the DAL directly on BDados without opening it. The caller, either
    ''' the public wrapper above or another BP sharing the handle, must have the connection open.
    ''' </summary>
    Friend Sub _excluirLancamentoContaGerencial(ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer)
        Dim Ds As ILanContaGerencialDAL = FabricaDeDados.FabricarLanContaGerencialDAL
        Dim Dr As System.Data.Common.DbDataReader = Nothing
        Ds._excluirLancamentoContaGerencial(BDados, CdPessoaUsuaria, NoEntrada)
    End Sub

    ''' <summary>
    ''' Friend worker for deletion by CdContaAReceber. Like the one above, it relies on the caller
    ''' for an open connection and leaves it open.
    ''' </summary>
    Friend Sub _excluirLancamentoContaGerencialContaAReceber(ByVal CdPessoaUsuaria As Integer, ByVal CdContaAReceber As Integer)
        Dim Ds As ILanContaGerencialDAL = FabricaDeDados.FabricarLanContaGerencialDAL
        Dim Dr As System.Data.Common.DbDataReader = Nothing
        Ds._excluirLancamentoContaGerencialContaAReceber(BDados, CdPessoaUsuaria, CdContaAReceber)
    End Sub


End Class
