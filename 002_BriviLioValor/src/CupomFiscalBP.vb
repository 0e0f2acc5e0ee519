' Reads, saves, inserts, updates and deletes fiscal receipts through a data layer object made by
' FabricaDeDados. The class also supplies integration readers and inserts for sale items, cash
' movements, card payments, receivables, daily closings and remittances. Most public methods
' follow one pattern: they open BDados, check a permission through _acessoPermitido, do the work
' and close BDados in Finally. Friend readers share the same BDados but leave opening and closing
' to their caller. The integration inserts write through a Firebird connection and transaction
' that the caller passes in, while list saves and deletes run inside a new TransactionScope so
' that a list is written all or nothing.
Imports System.Text
Imports System.Xml.Serialization
Imports System.Transactions
Imports FirebirdSql.Data.FirebirdClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.VO

''' <summary>
''' Business object for fiscal receipts. Public methods open and close BDados themselves and check
''' the user's receipt permissions. The Friend methods with a leading underscore expect the caller
''' to hold the connection open, and all of them except _consultar and _obter skip the permission
''' check.
''' </summary>
Public Class CupomFiscalBP
	''' <summary>
	''' Database wrapper that every query, save and permission check in this class goes through.
	''' Only the constructors assign it. Receipts are pointed at this same instance through
	''' DefinirBDados before they save, insert, update or delete, so opening and closing it here
	''' controls the connection those receipts use.
	''' </summary>
	Private _BDados As BancoDeDados
	''' <summary>
	''' User whose permission flags are looked up on every _acessoPermitido call, and which
	''' _ParametroIntegracaoBP passes on together with BDados. It is stored as given and never
	''' replaced after construction.
	''' </summary>
	Private _usuarioVO As UsuarioVO
#Region "Construtores"
	''' <summary>
	''' Always throws, because the class needs a module and a user; only the other constructors can
	''' create an instance.
	''' </summary>
	Public Sub New()
		Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe CupomFiscalBP sem informar o módulo do Sistema")

	End Sub
	''' <summary>
	''' Builds a BancoDeDados for the chosen module and keeps the user for later permission checks.
	''' Both parameters are ByRef, but neither is assigned here, so the caller's variables keep
	''' their values after the call.
	''' </summary>
	Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
		' Each listed module gets its own BancoDeDados. A value not listed leaves _BDados as
		' Nothing, and the first BDados.AbrirConexao call then throws NullReferenceException.
		Select Case NoModuloSistema
			Case Enumerador.ModuloSistema.PontoDeVenda
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.PontoDeVenda)
			Case Enumerador.ModuloSistema.Suprimento
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.Suprimento)
			Case Enumerador.ModuloSistema.GestaoFinanceiro
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.GestaoFinanceiro)
			Case Enumerador.ModuloSistema.Fiscal
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.Fiscal)
			Case Enumerador.ModuloSistema.ControleFrota
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.ControleFrota)
			Case Enumerador.ModuloSistema.Aluguel
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.Aluguel)
			Case Enumerador.ModuloSistema.Turismo
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.Turismo)
			Case Enumerador.ModuloSistema.ControleLavanderia
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.ControleLavanderia)
			Case Enumerador.ModuloSistema.ControleEstacionamento
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.ControleEstacionamento)
			Case Enumerador.ModuloSistema.ControleLoteria
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.ControleLoteria)
			Case Enumerador.ModuloSistema.Pedagio
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.Pedagio)
		End Select
		' Assigned after the Select Case whichever module was passed. The user is therefore kept
		' even when no case matched and _BDados was left as Nothing.
		_usuarioVO = UsuarioVO
	End Sub
	''' <summary>
	''' For code in the same assembly that already has a BancoDeDados. This object then works with
	''' the caller's database instead of creating one for a module.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
		' The caller's instance is kept rather than a new one. Every AbrirConexao and
		' FecharConexao made by this object acts on the wrapper the caller uses, and a public
		' method called here closes, in its Finally, a connection the caller may still expect to
		' be open.
		_BDados = BDados
		_usuarioVO = UsuarioVO
	End Sub
#End Region
#Region "Metodos Publicos"
	''' <summary>
	''' Every method reads the wrapper through this property rather than the field. Every receipt
	''' built or saved here is bound to the instance it returns.
	''' </summary>
	Public ReadOnly Property BDados() As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property

	''' <summary>
	''' Read on each permission check and whenever integration parameters are built. It returns the
	''' stored reference unchanged.
	''' </summary>
	Public ReadOnly Property usuarioVO() As UsuarioVO
		Get
			Return _usuarioVO
		End Get
	End Property

    Public Event AndamentoCupomFiscal(DsAndamento As String)
    ''' <summary>
    ''' Public query. It opens the connection, checks the Consultar permission, reads every row into
    ''' a new list and closes the connection again. Omitted filters arrive as 0, DateTime.MinValue
    ''' or an empty string, so an explicit zero and an omitted argument reach the data layer as the
    ''' same value.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal DtEmissaoInicial As Date = Nothing, Optional ByVal DtEmissaoFinal As Date = Nothing, Optional ByVal NoCupomFiscal As Integer = Nothing, Optional ByVal NoImpressora As Byte = Nothing, Optional ByVal CdCaixa As Integer = Nothing, Optional ByVal NmCliente As String = "") As List(Of CupomFiscalBO)
        ' A new data layer object is made on every call and nothing from it is kept on this
        ' instance, so consecutive queries share no state beyond BDados.
        Dim dal As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL()
        ' Starts as Nothing so that Finally can tell whether a reader was ever returned. It stays
        ' Nothing when the permission check or the data layer call throws.
        Dim dr As Common.DbDataReader = Nothing
        ' The list has the same name as the CupomFiscalBO type. In expressions inside this method
        ' the name means the list, but after New only a type can follow, so New
        ' CupomFiscalBO(BDados) still builds a receipt.
        Dim CupomFiscalBO As New List(Of CupomFiscalBO)
        Try
            ' Opened before the permission check because _acessoPermitido loads the user through
            ' BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                ' Thrown inside Try, so it passes through Catch and Finally. The connection opened
                ' above is closed, and the caller receives ErroGenericoException with no rows
                ' read.
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' All seven filters reach the data layer as received, defaults included, and the data
            ' layer decides whether 0, DateTime.MinValue or an empty name means no filter.
            ' Example: a call that sets only DtEmissaoInicial and DtEmissaoFinal passes 0 for the
            ' user, receipt, printer and cash codes and an empty client name.
            dr = dal._consultar(BDados, CdPessoaUsuaria, DtEmissaoInicial, DtEmissaoFinal, NoCupomFiscal, NoImpressora, CdCaixa, NmCliente)
            ' An empty result gives an empty list, never Nothing.
            While dr.Read

                ' Each receipt is created bound to this object's BDados. A later Salvar, Alterar
                ' or Excluir on this object would rebind it to that same wrapper.
                Dim CupomFiscal As New CupomFiscalBO(BDados)
                ' This column-to-property block appears four times, in Consultar, Obter,
                ' _consultar and _obter. A column added to or removed from the query has to be
                ' changed in all four, and the names here must match the data layer's column list
                ' exactly, or reading the row throws.
                With CupomFiscal
                    ' Values come from the reader as Object and are converted to each property's
                    ' type at run time. A value that cannot convert throws InvalidCastException
                    ' and aborts the whole query, discarding the rows read so far.
                    If (dr("Cd_Caixa") IsNot DBNull.Value) Then .CdCaixa = dr("Cd_Caixa") Else .CdCaixa = Nothing
                    ' A NULL column maps to Nothing. For numeric and Date properties that is 0 and
                    ' DateTime.MinValue, so afterwards a NULL and a stored zero cannot be told
                    ' apart. Text columns map NULL to String.Empty.
                    If (dr("Cd_CartaoFidelidade") IsNot DBNull.Value) Then .CdCartaoFidelidade = dr("Cd_CartaoFidelidade") Else .CdCartaoFidelidade = Nothing
                    If (dr("Cd_Cfop") IsNot DBNull.Value) Then .CdCfop = dr("Cd_Cfop") Else .CdCfop = String.Empty
                    If (dr("Cd_Cliente") IsNot DBNull.Value) Then .CdCliente = dr("Cd_Cliente") Else .CdCliente = Nothing
                    If (dr("Cd_ContaAReceber") IsNot DBNull.Value) Then .CdContaAReceber = dr("Cd_ContaAReceber") Else .CdContaAReceber = Nothing
                    If (dr("Cd_FuncionarioEfeFechamento") IsNot DBNull.Value) Then .CdFuncionarioEfeFechamento = dr("Cd_FuncionarioEfeFechamento") Else .CdFuncionarioEfeFechamento = Nothing
                    If (dr("Cd_PessoaUsuaria") IsNot DBNull.Value) Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
                    If (dr("Cd_SequenciaNotaCupom") IsNot DBNull.Value) Then .CdSequenciaNotaCupom = dr("Cd_SequenciaNotaCupom") Else .CdSequenciaNotaCupom = Nothing
                    If (dr("Cd_SequenciaNotaServico") IsNot DBNull.Value) Then .CdSequenciaNotaServico = dr("Cd_SequenciaNotaServico") Else .CdSequenciaNotaServico = Nothing
                    If (dr("Cd_TipoNF") IsNot DBNull.Value) Then .CdTipoNF = dr("Cd_TipoNF") Else .CdTipoNF = Nothing
                    If (dr("Cd_TipoVenda") IsNot DBNull.Value) Then .CdTipoVenda = dr("Cd_TipoVenda") Else .CdTipoVenda = Nothing
                    If (dr("Cd_Veiculo") IsNot DBNull.Value) Then .CdVeiculo = dr("Cd_Veiculo") Else .CdVeiculo = String.Empty
                    If (dr("Cd_Vendedor") IsNot DBNull.Value) Then .CdVendedor = dr("Cd_Vendedor") Else .CdVendedor = Nothing
                    If (dr("Ds_Frota") IsNot DBNull.Value) Then .DsFrota = dr("Ds_Frota") Else .DsFrota = String.Empty
                    If (dr("Dt_Conclusao") IsNot DBNull.Value) Then .DtConclusao = dr("Dt_Conclusao") Else .DtConclusao = Nothing
                    If (dr("Dt_EfeFechamento") IsNot DBNull.Value) Then .DtEfeFechamento = dr("Dt_EfeFechamento") Else .DtEfeFechamento = Nothing
                    ' The emission date and its time are kept apart. Dt_Emissao fills DtEmissao
                    ' and the text column Hr_Emissao fills HrEmissao, so a NULL time becomes an
                    ' empty string while a NULL date becomes DateTime.MinValue.
                    If (dr("Dt_Emissao") IsNot DBNull.Value) Then .DtEmissao = dr("Dt_Emissao") Else .DtEmissao = Nothing
                    If (dr("Dt_Fechamento") IsNot DBNull.Value) Then .DtFechamento = dr("Dt_Fechamento") Else .DtFechamento = Nothing
                    If (dr("Dt_Movimento") IsNot DBNull.Value) Then .DtMovimento = dr("Dt_Movimento") Else .DtMovimento = Nothing
                    If (dr("Dt_Vencimento") IsNot DBNull.Value) Then .DtVencimento = dr("Dt_Vencimento") Else .DtVencimento = Nothing
                    If (dr("FL_Fechada") IsNot DBNull.Value) Then .FLFechada = dr("FL_Fechada") Else .FLFechada = String.Empty
                    If (dr("Fl_IssRetido") IsNot DBNull.Value) Then .FlIssRetido = dr("Fl_IssRetido") Else .FlIssRetido = Nothing
                    If (dr("Hr_Emissao") IsNot DBNull.Value) Then .HrEmissao = dr("Hr_Emissao") Else .HrEmissao = String.Empty
                    If (dr("Ic_BaixaAutomatica") IsNot DBNull.Value) Then .IcBaixaAutomatica = dr("Ic_BaixaAutomatica") Else .IcBaixaAutomatica = Nothing
                    If (dr("Ic_CancelamentoAntesConcluir") IsNot DBNull.Value) Then .IcCancelamentoAntesConcluir = dr("Ic_CancelamentoAntesConcluir") Else .IcCancelamentoAntesConcluir = Nothing
                    If (dr("Ic_CupomConcluido") IsNot DBNull.Value) Then .IcCupomConcluido = dr("Ic_CupomConcluido") Else .IcCupomConcluido = Nothing
                    If (dr("Ic_Excluido") IsNot DBNull.Value) Then .IcExcluido = dr("Ic_Excluido") Else .IcExcluido = Nothing
                    If (dr("Ic_RemanescentePAF") IsNot DBNull.Value) Then .IcRemanescentePAF = dr("Ic_RemanescentePAF") Else .IcRemanescentePAF = Nothing
                    If (dr("Ic_Sincronizado") IsNot DBNull.Value) Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If (dr("Id_CampoExtraCF") IsNot DBNull.Value) Then .IdCampoExtraCF = dr("Id_CampoExtraCF") Else .IdCampoExtraCF = String.Empty
                    If (dr("Id_Empenho") IsNot DBNull.Value) Then .IdEmpenho = dr("Id_Empenho") Else .IdEmpenho = String.Empty
                    If (dr("Nm_IdCliente") IsNot DBNull.Value) Then .NmIdCliente = dr("Nm_IdCliente") Else .NmIdCliente = String.Empty
                    If (dr("No_ChecksumPAF") IsNot DBNull.Value) Then .NoChecksumPAF = dr("No_ChecksumPAF") Else .NoChecksumPAF = Nothing
                    If (dr("No_ContadorCupomFiscal") IsNot DBNull.Value) Then .NoContadorCupomFiscal = dr("No_ContadorCupomFiscal") Else .NoContadorCupomFiscal = Nothing
                    ' No_CupomFiscal and No_Impressora, together with Cd_PessoaUsuaria and
                    ' Dt_Emissao, are the four values Obter takes as arguments. A receipt read
                    ' here therefore carries what is needed to fetch it again through Obter.
                    If (dr("No_CupomFiscal") IsNot DBNull.Value) Then .NoCupomFiscal = dr("No_CupomFiscal") Else .NoCupomFiscal = Nothing
                    If (dr("No_Impressora") IsNot DBNull.Value) Then .NoImpressora = dr("No_Impressora") Else .NoImpressora = Nothing
                    If (dr("No_Km") IsNot DBNull.Value) Then .NoKm = dr("No_Km") Else .NoKm = Nothing
                    If (dr("No_NF") IsNot DBNull.Value) Then .NoNF = dr("No_NF") Else .NoNF = Nothing
                    If (dr("No_Requisicao") IsNot DBNull.Value) Then .NoRequisicao = dr("No_Requisicao") Else .NoRequisicao = Nothing
                    If (dr("Qt_ContReducoes") IsNot DBNull.Value) Then .QtContReducoes = dr("Qt_ContReducoes") Else .QtContReducoes = Nothing
                    If (dr("Tp_ImpNf") IsNot DBNull.Value) Then .TpImpNf = dr("Tp_ImpNf") Else .TpImpNf = Nothing
                    If (dr("Tx_Iss") IsNot DBNull.Value) Then .TxIss = dr("Tx_Iss") Else .TxIss = Nothing
                    If (dr("Vl_BasCalIcms") IsNot DBNull.Value) Then .VlBasCalIcms = dr("Vl_BasCalIcms") Else .VlBasCalIcms = Nothing
                    If (dr("Vl_BasCalIss") IsNot DBNull.Value) Then .VlBasCalIss = dr("Vl_BasCalIss") Else .VlBasCalIss = Nothing
                    If (dr("Vl_Cancelamentos") IsNot DBNull.Value) Then .VlCancelamentos = dr("Vl_Cancelamentos") Else .VlCancelamentos = Nothing
                    If (dr("Vl_DesAcr") IsNot DBNull.Value) Then .VlDesAcr = dr("Vl_DesAcr") Else .VlDesAcr = Nothing
                    If (dr("Vl_DescontoCF") IsNot DBNull.Value) Then .VlDescontoCF = dr("Vl_DescontoCF") Else .VlDescontoCF = Nothing
                    If (dr("Vl_GTotal") IsNot DBNull.Value) Then .VlGTotal = dr("Vl_GTotal") Else .VlGTotal = Nothing
                    If (dr("Vl_Icms") IsNot DBNull.Value) Then .VlIcms = dr("Vl_Icms") Else .VlIcms = Nothing
                    If (dr("Vl_Isentas") IsNot DBNull.Value) Then .VlIsentas = dr("Vl_Isentas") Else .VlIsentas = Nothing
                    If (dr("Vl_Iss") IsNot DBNull.Value) Then .VlIss = dr("Vl_Iss") Else .VlIss = Nothing
                    If (dr("Vl_IssRetido") IsNot DBNull.Value) Then .VlIssRetido = dr("Vl_IssRetido") Else .VlIssRetido = Nothing
                    If (dr("Vl_NaoTributadoICMS") IsNot DBNull.Value) Then .VlNaoTributadoICMS = dr("Vl_NaoTributadoICMS") Else .VlNaoTributadoICMS = Nothing
                    If (dr("Vl_SubTrib") IsNot DBNull.Value) Then .VlSubTrib = dr("Vl_SubTrib") Else .VlSubTrib = Nothing
                    If (dr("Vl_Total") IsNot DBNull.Value) Then .VlTotal = dr("Vl_Total") Else .VlTotal = Nothing
                    If (dr("Vl_TotalLiquido") IsNot DBNull.Value) Then .VlTotalLiquido = dr("Vl_TotalLiquido") Else .VlTotalLiquido = Nothing
                    If (dr("Vl_TotProd") IsNot DBNull.Value) Then .VlTotProd = dr("Vl_TotProd") Else .VlTotProd = Nothing
                    If (dr("Vl_TotSer") IsNot DBNull.Value) Then .VlTotSer = dr("Vl_TotSer") Else .VlTotSer = Nothing
                    If (dr("Nm_Cliente") IsNot DBNull.Value) Then .NmCliente = dr("Nm_Cliente") Else .NmCliente = String.Empty
                    If (dr("Ds_Abertura") IsNot DBNull.Value) Then .DsAbertura = dr("Ds_Abertura") Else .DsAbertura = String.Empty
                    If (dr("No_Sequencial") IsNot DBNull.Value) Then .NoSequencial = dr("No_Sequencial") Else .NoSequencial = String.Empty
                    If (dr("Nm_Portador") IsNot DBNull.Value) Then .NmPortador = dr("Nm_Portador") Else .NmPortador = String.Empty
                    If (dr("No_KmAnterior") IsNot DBNull.Value) Then .NoKmAnterior = dr("No_KmAnterior") Else .NoKmAnterior = Nothing
                    If (dr("Qt_MediaKmPorLitro") IsNot DBNull.Value) Then .QtMediaKmPorLitro = dr("Qt_MediaKmPorLitro") Else .QtMediaKmPorLitro = Nothing
                    If (dr("Cd_CaixaOrigem") IsNot DBNull.Value) Then .CdCaixaOrigem = dr("Cd_CaixaOrigem") Else .CdCaixaOrigem = Nothing
                    ' NoCheckSum is the only property in this block whose NULL fallback is written
                    ' as the literal 0 rather than Nothing or String.Empty. The same holds in the
                    ' three other copies of the block.
                    If (dr("No_CheckSum") IsNot DBNull.Value) Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0

				End With
				' A receipt is added only after all its columns have been mapped, so the list
				' never holds a half-filled object. If a later row fails, the exception discards
				' the list anyway.
				CupomFiscalBO.Add(CupomFiscal)

			End While
		Catch ex As Exception
			Throw ex
		Finally
			' Runs on every path, including a failed permission check and a conversion error
			' partway through the rows. The connection opened at the top of the method is released
			' before control returns.
			BDados.FecharConexao()
			' The guard matters when the failure came before the data layer call. dr is still
			' Nothing then, and calling Close on it would throw inside Finally and replace the
			' original exception.
			If dr IsNot Nothing Then
				dr.Close()
			End If
		End Try
		' Returned after Finally has run, so the caller gets a complete list with the connection
		' already closed.
		Return CupomFiscalBO
	End Function

	''' <summary>
	''' Returns the first matching receipt, or Nothing when the query yields no row. Any further
	''' rows are not read. The ByRef arguments are passed on ByRef to the data layer, so a change it
	''' makes to them would reach the caller's variables.
	''' </summary>
	Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As CupomFiscalBO
		' Nothing for these parameter types is 0 and DateTime.MinValue. The guard therefore throws
		' only when all four keys are at those defaults, and setting any one of them lets the
		' query run. Example: Obter(0, Nothing, 0, 0) throws, while Obter(5, Nothing, 0, 0)
		' queries with only the user code set.
		If CdPessoaUsuaria = Nothing And DtEmissao = Nothing And NoCupomFiscal = Nothing And NoImpressora = Nothing Then
			Throw New Exception("Erro na consulta da CupomFiscal, não foi informado o código para pesquisa")
		End If
		' Made after the guard, so a call with every key at its default throws before any data
		' layer object or connection is involved.
		Dim dal As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL()
		Dim dr As Common.DbDataReader
		' Stays Nothing unless the reader returns a row, which is how this method reports that
		' nothing matched.
		Dim CupomFiscalBO As CupomFiscalBO = Nothing
		Try
			' Opened after the key guard but before the permission check, because _acessoPermitido
			' needs the connection to load the user.
			BDados.AbrirConexao()
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			' The keys are passed on ByRef. A key left at its default reaches the data layer as 0
			' or DateTime.MinValue, the same values the guard above tests for.
			dr = dal._obter(BDados, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora)

			If dr.Read Then
				' Bound to this object's BDados, like every receipt built by Consultar.
				Dim CupomFiscal As New CupomFiscalBO(BDados)
				With CupomFiscal
					If (dr("Cd_Caixa") IsNot DBNull.Value) Then .CdCaixa = dr("Cd_Caixa") Else .CdCaixa = Nothing
					If (dr("Cd_CartaoFidelidade") IsNot DBNull.Value) Then .CdCartaoFidelidade = dr("Cd_CartaoFidelidade") Else .CdCartaoFidelidade = Nothing
					If (dr("Cd_Cfop") IsNot DBNull.Value) Then .CdCfop = dr("Cd_Cfop") Else .CdCfop = String.Empty
					If (dr("Cd_Cliente") IsNot DBNull.Value) Then .CdCliente = dr("Cd_Cliente") Else .CdCliente = Nothing
					If (dr("Cd_ContaAReceber") IsNot DBNull.Value) Then .CdContaAReceber = dr("Cd_ContaAReceber") Else .CdContaAReceber = Nothing
					If (dr("Cd_FuncionarioEfeFechamento") IsNot DBNull.Value) Then .CdFuncionarioEfeFechamento = dr("Cd_FuncionarioEfeFechamento") Else .CdFuncionarioEfeFechamento = Nothing
					If (dr("Cd_PessoaUsuaria") IsNot DBNull.Value) Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
					If (dr("Cd_SequenciaNotaCupom") IsNot DBNull.Value) Then .CdSequenciaNotaCupom = dr("Cd_SequenciaNotaCupom") Else .CdSequenciaNotaCupom = Nothing
					If (dr("Cd_SequenciaNotaServico") IsNot DBNull.Value) Then .CdSequenciaNotaServico = dr("Cd_SequenciaNotaServico") Else .CdSequenciaNotaServico = Nothing
					If (dr("Cd_TipoNF") IsNot DBNull.Value) Then .CdTipoNF = dr("Cd_TipoNF") Else .CdTipoNF = Nothing
					If (dr("Cd_TipoVenda") IsNot DBNull.Value) Then .CdTipoVenda = dr("Cd_TipoVenda") Else .CdTipoVenda = Nothing
					If (dr("Cd_Veiculo") IsNot DBNull.Value) Then .CdVeiculo = dr("Cd_Veiculo") Else .CdVeiculo = String.Empty
					If (dr("Cd_Vendedor") IsNot DBNull.Value) Then .CdVendedor = dr("Cd_Vendedor") Else .CdVendedor = Nothing
					If (dr("Ds_Frota") IsNot DBNull.Value) Then .DsFrota = dr("Ds_Frota") Else .DsFrota = String.Empty
					If (dr("Dt_Conclusao") IsNot DBNull.Value) Then .DtConclusao = dr("Dt_Conclusao") Else .DtConclusao = Nothing
					If (dr("Dt_EfeFechamento") IsNot DBNull.Value) Then .DtEfeFechamento = dr("Dt_EfeFechamento") Else .DtEfeFechamento = Nothing
					If (dr("Dt_Emissao") IsNot DBNull.Value) Then .DtEmissao = dr("Dt_Emissao") Else .DtEmissao = Nothing
					If (dr("Dt_Fechamento") IsNot DBNull.Value) Then .DtFechamento = dr("Dt_Fechamento") Else .DtFechamento = Nothing
					If (dr("Dt_Movimento") IsNot DBNull.Value) Then .DtMovimento = dr("Dt_Movimento") Else .DtMovimento = Nothing
					If (dr("Dt_Vencimento") IsNot DBNull.Value) Then .DtVencimento = dr("Dt_Vencimento") Else .DtVencimento = Nothing
					If (dr("FL_Fechada") IsNot DBNull.Value) Then .FLFechada = dr("FL_Fechada") Else .FLFechada = String.Empty
					If (dr("Fl_IssRetido") IsNot DBNull.Value) Then .FlIssRetido = dr("Fl_IssRetido") Else .FlIssRetido = Nothing
					If (dr("Hr_Emissao") IsNot DBNull.Value) Then .HrEmissao = dr("Hr_Emissao") Else .HrEmissao = String.Empty
					If (dr("Ic_BaixaAutomatica") IsNot DBNull.Value) Then .IcBaixaAutomatica = dr("Ic_BaixaAutomatica") Else .IcBaixaAutomatica = Nothing
					If (dr("Ic_CancelamentoAntesConcluir") IsNot DBNull.Value) Then .IcCancelamentoAntesConcluir = dr("Ic_CancelamentoAntesConcluir") Else .IcCancelamentoAntesConcluir = Nothing
					If (dr("Ic_CupomConcluido") IsNot DBNull.Value) Then .IcCupomConcluido = dr("Ic_CupomConcluido") Else .IcCupomConcluido = Nothing
					If (dr("Ic_Excluido") IsNot DBNull.Value) Then .IcExcluido = dr("Ic_Excluido") Else .IcExcluido = Nothing
					If (dr("Ic_RemanescentePAF") IsNot DBNull.Value) Then .IcRemanescentePAF = dr("Ic_RemanescentePAF") Else .IcRemanescentePAF = Nothing
					If (dr("Ic_Sincronizado") IsNot DBNull.Value) Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = Nothing
					If (dr("Id_CampoExtraCF") IsNot DBNull.Value) Then .IdCampoExtraCF = dr("Id_CampoExtraCF") Else .IdCampoExtraCF = String.Empty
					If (dr("Id_Empenho") IsNot DBNull.Value) Then .IdEmpenho = dr("Id_Empenho") Else .IdEmpenho = String.Empty
					If (dr("Nm_IdCliente") IsNot DBNull.Value) Then .NmIdCliente = dr("Nm_IdCliente") Else .NmIdCliente = String.Empty
					If (dr("No_ChecksumPAF") IsNot DBNull.Value) Then .NoChecksumPAF = dr("No_ChecksumPAF") Else .NoChecksumPAF = Nothing
					If (dr("No_ContadorCupomFiscal") IsNot DBNull.Value) Then .NoContadorCupomFiscal = dr("No_ContadorCupomFiscal") Else .NoContadorCupomFiscal = Nothing
					If (dr("No_CupomFiscal") IsNot DBNull.Value) Then .NoCupomFiscal = dr("No_CupomFiscal") Else .NoCupomFiscal = Nothing
					If (dr("No_Impressora") IsNot DBNull.Value) Then .NoImpressora = dr("No_Impressora") Else .NoImpressora = Nothing
					If (dr("No_Km") IsNot DBNull.Value) Then .NoKm = dr("No_Km") Else .NoKm = Nothing
					If (dr("No_NF") IsNot DBNull.Value) Then .NoNF = dr("No_NF") Else .NoNF = Nothing
					If (dr("No_Requisicao") IsNot DBNull.Value) Then .NoRequisicao = dr("No_Requisicao") Else .NoRequisicao = Nothing
					If (dr("Qt_ContReducoes") IsNot DBNull.Value) Then .QtContReducoes = dr("Qt_ContReducoes") Else .QtContReducoes = Nothing
					If (dr("Tp_ImpNf") IsNot DBNull.Value) Then .TpImpNf = dr("Tp_ImpNf") Else .TpImpNf = Nothing
					If (dr("Tx_Iss") IsNot DBNull.Value) Then .TxIss = dr("Tx_Iss") Else .TxIss = Nothing
					If (dr("Vl_BasCalIcms") IsNot DBNull.Value) Then .VlBasCalIcms = dr("Vl_BasCalIcms") Else .VlBasCalIcms = Nothing
					If (dr("Vl_BasCalIss") IsNot DBNull.Value) Then .VlBasCalIss = dr("Vl_BasCalIss") Else .VlBasCalIss = Nothing
					If (dr("Vl_Cancelamentos") IsNot DBNull.Value) Then .VlCancelamentos = dr("Vl_Cancelamentos") Else .VlCancelamentos = Nothing
					If (dr("Vl_DesAcr") IsNot DBNull.Value) Then .VlDesAcr = dr("Vl_DesAcr") Else .VlDesAcr = Nothing
					If (dr("Vl_DescontoCF") IsNot DBNull.Value) Then .VlDescontoCF = dr("Vl_DescontoCF") Else .VlDescontoCF = Nothing
					If (dr("Vl_GTotal") IsNot DBNull.Value) Then .VlGTotal = dr("Vl_GTotal") Else .VlGTotal = Nothing
					If (dr("Vl_Icms") IsNot DBNull.Value) Then .VlIcms = dr("Vl_Icms") Else .VlIcms = Nothing
					If (dr("Vl_Isentas") IsNot DBNull.Value) Then .VlIsentas = dr("Vl_Isentas") Else .VlIsentas = Nothing
					If (dr("Vl_Iss") IsNot DBNull.Value) Then .VlIss = dr("Vl_Iss") Else .VlIss = Nothing
					If (dr("Vl_IssRetido") IsNot DBNull.Value) Then .VlIssRetido = dr("Vl_IssRetido") Else .VlIssRetido = Nothing
					If (dr("Vl_NaoTributadoICMS") IsNot DBNull.Value) Then .VlNaoTributadoICMS = dr("Vl_NaoTributadoICMS") Else .VlNaoTributadoICMS = Nothing
					If (dr("Vl_SubTrib") IsNot DBNull.Value) Then .VlSubTrib = dr("Vl_SubTrib") Else .VlSubTrib = Nothing
					If (dr("Vl_Total") IsNot DBNull.Value) Then .VlTotal = dr("Vl_Total") Else .VlTotal = Nothing
					If (dr("Vl_TotalLiquido") IsNot DBNull.Value) Then .VlTotalLiquido = dr("Vl_TotalLiquido") Else .VlTotalLiquido = Nothing
					If (dr("Vl_TotProd") IsNot DBNull.Value) Then .VlTotProd = dr("Vl_TotProd") Else .VlTotProd = Nothing
					If (dr("Vl_TotSer") IsNot DBNull.Value) Then .VlTotSer = dr("Vl_TotSer") Else .VlTotSer = Nothing
					If (dr("Nm_Cliente") IsNot DBNull.Value) Then .NmCliente = dr("Nm_Cliente") Else .NmCliente = String.Empty
					If (dr("Ds_Abertura") IsNot DBNull.Value) Then .DsAbertura = dr("Ds_Abertura") Else .DsAbertura = String.Empty
					If (dr("No_Sequencial") IsNot DBNull.Value) Then .NoSequencial = dr("No_Sequencial") Else .NoSequencial = String.Empty
					If (dr("Nm_Portador") IsNot DBNull.Value) Then .NmPortador = dr("Nm_Portador") Else .NmPortador = String.Empty
					If (dr("No_KmAnterior") IsNot DBNull.Value) Then .NoKmAnterior = dr("No_KmAnterior") Else .NoKmAnterior = Nothing
					If (dr("Qt_MediaKmPorLitro") IsNot DBNull.Value) Then .QtMediaKmPorLitro = dr("Qt_MediaKmPorLitro") Else .QtMediaKmPorLitro = Nothing
					If (dr("Cd_CaixaOrigem") IsNot DBNull.Value) Then .CdCaixaOrigem = dr("Cd_CaixaOrigem") Else .CdCaixaOrigem = Nothing
					If (dr("No_CheckSum") IsNot DBNull.Value) Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0

				End With
				' Assigned only after all columns have been mapped, so a conversion error leaves
				' the result Nothing while the exception propagates.
				CupomFiscalBO = CupomFiscal
			End If

		Catch ex As Exception
			Throw ex
		Finally
			' Closes the connection in every case, the no-row case included, before the result is
			' returned.
			BDados.FecharConexao()
			If dr IsNot Nothing Then
				dr.Close()
			End If
		End Try
		' Callers have to test the result for Nothing. A key combination that passes the guard but
		' matches no row returns Nothing instead of throwing.
		Return CupomFiscalBO
	End Function

#Region "Métodos Internos"
	''' <summary>
	''' Same query as Consultar, for callers in the assembly that already hold BDados open. It
	''' neither opens nor closes the connection, only the reader, and the Consultar permission check
	''' still applies.
	''' </summary>
	Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal DtEmissaoInicial As Date = Nothing, Optional ByVal DtEmissaoFinal As Date = Nothing, Optional ByVal NoCupomFiscal As Integer = Nothing, Optional ByVal NoImpressora As Byte = Nothing, Optional ByVal CdCaixa As Integer = Nothing, Optional ByVal NmCliente As String = "") As List(Of CupomFiscalBO)
		' Made fresh on each call, as in Consultar. Only BDados is shared with the caller.
		Dim dal As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL()
		Dim dr As Common.DbDataReader = Nothing
		Dim CupomFiscalBO As New List(Of CupomFiscalBO)
		Try
			' The permission lookup itself goes through BDados. The caller must therefore have
			' opened the connection, or the check fails before any query is made.
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If
			' Runs on whatever connection state the caller left BDados in. If the caller opened it
			' inside a TransactionScope, the query is made on that enlisted connection.
			dr = dal._consultar(BDados, CdPessoaUsuaria, DtEmissaoInicial, DtEmissaoFinal, NoCupomFiscal, NoImpressora, CdCaixa, NmCliente)
            While dr.Read

                Dim CupomFiscal As New CupomFiscalBO(BDados)
                With CupomFiscal
                    If (dr("Cd_Caixa") IsNot DBNull.Value) Then .CdCaixa = dr("Cd_Caixa") Else .CdCaixa = Nothing
                    If (dr("Cd_CartaoFidelidade") IsNot DBNull.Value) Then .CdCartaoFidelidade = dr("Cd_CartaoFidelidade") Else .CdCartaoFidelidade = Nothing
                    If (dr("Cd_Cfop") IsNot DBNull.Value) Then .CdCfop = dr("Cd_Cfop") Else .CdCfop = String.Empty
                    If (dr("Cd_Cliente") IsNot DBNull.Value) Then .CdCliente = dr("Cd_Cliente") Else .CdCliente = Nothing
                    If (dr("Cd_ContaAReceber") IsNot DBNull.Value) Then .CdContaAReceber = dr("Cd_ContaAReceber") Else .CdContaAReceber = Nothing
                    If (dr("Cd_FuncionarioEfeFechamento") IsNot DBNull.Value) Then .CdFuncionarioEfeFechamento = dr("Cd_FuncionarioEfeFechamento") Else .CdFuncionarioEfeFechamento = Nothing
                    If (dr("Cd_PessoaUsuaria") IsNot DBNull.Value) Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
                    If (dr("Cd_SequenciaNotaCupom") IsNot DBNull.Value) Then .CdSequenciaNotaCupom = dr("Cd_SequenciaNotaCupom") Else .CdSequenciaNotaCupom = Nothing
                    If (dr("Cd_SequenciaNotaServico") IsNot DBNull.Value) Then .CdSequenciaNotaServico = dr("Cd_SequenciaNotaServico") Else .CdSequenciaNotaServico = Nothing
                    If (dr("Cd_TipoNF") IsNot DBNull.Value) Then .CdTipoNF = dr("Cd_TipoNF") Else .CdTipoNF = Nothing
                    If (dr("Cd_TipoVenda") IsNot DBNull.Value) Then .CdTipoVenda = dr("Cd_TipoVenda") Else .CdTipoVenda = Nothing
                    If (dr("Cd_Veiculo") IsNot DBNull.Value) Then .CdVeiculo = dr("Cd_Veiculo") Else .CdVeiculo = String.Empty
                    If (dr("Cd_Vendedor") IsNot DBNull.Value) Then .CdVendedor = dr("Cd_Vendedor") Else .CdVendedor = Nothing
                    If (dr("Ds_Frota") IsNot DBNull.Value) Then .DsFrota = dr("Ds_Frota") Else .DsFrota = String.Empty
                    If (dr("Dt_Conclusao") IsNot DBNull.Value) Then .DtConclusao = dr("Dt_Conclusao") Else .DtConclusao = Nothing
                    If (dr("Dt_EfeFechamento") IsNot DBNull.Value) Then .DtEfeFechamento = dr("Dt_EfeFechamento") Else .DtEfeFechamento = Nothing
                    If (dr("Dt_Emissao") IsNot DBNull.Value) Then .DtEmissao = dr("Dt_Emissao") Else .DtEmissao = Nothing
                    If (dr("Dt_Fechamento") IsNot DBNull.Value) Then .DtFechamento = dr("Dt_Fechamento") Else .DtFechamento = Nothing
                    If (dr("Dt_Movimento") IsNot DBNull.Value) Then .DtMovimento = dr("Dt_Movimento") Else .DtMovimento = Nothing
                    If (dr("Dt_Vencimento") IsNot DBNull.Value) Then .DtVencimento = dr("Dt_Vencimento") Else .DtVencimento = Nothing
                    If (dr("FL_Fechada") IsNot DBNull.Value) Then .FLFechada = dr("FL_Fechada") Else .FLFechada = String.Empty
                    If (dr("Fl_IssRetido") IsNot DBNull.Value) Then .FlIssRetido = dr("Fl_IssRetido") Else .FlIssRetido = Nothing
                    If (dr("Hr_Emissao") IsNot DBNull.Value) Then .HrEmissao = dr("Hr_Emissao") Else .HrEmissao = String.Empty
                    If (dr("Ic_BaixaAutomatica") IsNot DBNull.Value) Then .IcBaixaAutomatica = dr("Ic_BaixaAutomatica") Else .IcBaixaAutomatica = Nothing
                    If (dr("Ic_CancelamentoAntesConcluir") IsNot DBNull.Value) Then .IcCancelamentoAntesConcluir = dr("Ic_CancelamentoAntesConcluir") Else .IcCancelamentoAntesConcluir = Nothing
                    If (dr("Ic_CupomConcluido") IsNot DBNull.Value) Then .IcCupomConcluido = dr("Ic_CupomConcluido") Else .IcCupomConcluido = Nothing
                    If (dr("Ic_Excluido") IsNot DBNull.Value) Then .IcExcluido = dr("Ic_Excluido") Else .IcExcluido = Nothing
                    If (dr("Ic_RemanescentePAF") IsNot DBNull.Value) Then .IcRemanescentePAF = dr("Ic_RemanescentePAF") Else .IcRemanescentePAF = Nothing
                    If (dr("Ic_Sincronizado") IsNot DBNull.Value) Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If (dr("Id_CampoExtraCF") IsNot DBNull.Value) Then .IdCampoExtraCF = dr("Id_CampoExtraCF") Else .IdCampoExtraCF = String.Empty
                    If (dr("Id_Empenho") IsNot DBNull.Value) Then .IdEmpenho = dr("Id_Empenho") Else .IdEmpenho = String.Empty
                    If (dr("Nm_IdCliente") IsNot DBNull.Value) Then .NmIdCliente = dr("Nm_IdCliente") Else .NmIdCliente = String.Empty
                    If (dr("No_ChecksumPAF") IsNot DBNull.Value) Then .NoChecksumPAF = dr("No_ChecksumPAF") Else .NoChecksumPAF = Nothing
                    If (dr("No_ContadorCupomFiscal") IsNot DBNull.Value) Then .NoContadorCupomFiscal = dr("No_ContadorCupomFiscal") Else .NoContadorCupomFiscal = Nothing
                    If (dr("No_CupomFiscal") IsNot DBNull.Value) Then .NoCupomFiscal = dr("No_CupomFiscal") Else .NoCupomFiscal = Nothing
                    If (dr("No_Impressora") IsNot DBNull.Value) Then .NoImpressora = dr("No_Impressora") Else .NoImpressora = Nothing
                    If (dr("No_Km") IsNot DBNull.Value) Then .NoKm = dr("No_Km") Else .NoKm = Nothing
                    If (dr("No_NF") IsNot DBNull.Value) Then .NoNF = dr("No_NF") Else .NoNF = Nothing
                    If (dr("No_Requisicao") IsNot DBNull.Value) Then .NoRequisicao = dr("No_Requisicao") Else .NoRequisicao = Nothing
                    If (dr("Qt_ContReducoes") IsNot DBNull.Value) Then .QtContReducoes = dr("Qt_ContReducoes") Else .QtContReducoes = Nothing
                    If (dr("Tp_ImpNf") IsNot DBNull.Value) Then .TpImpNf = dr("Tp_ImpNf") Else .TpImpNf = Nothing
                    If (dr("Tx_Iss") IsNot DBNull.Value) Then .TxIss = dr("Tx_Iss") Else .TxIss = Nothing
                    If (dr("Vl_BasCalIcms") IsNot DBNull.Value) Then .VlBasCalIcms = dr("Vl_BasCalIcms") Else .VlBasCalIcms = Nothing
                    If (dr("Vl_BasCalIss") IsNot DBNull.Value) Then .VlBasCalIss = dr("Vl_BasCalIss") Else .VlBasCalIss = Nothing
                    If (dr("Vl_Cancelamentos") IsNot DBNull.Value) Then .VlCancelamentos = dr("Vl_Cancelamentos") Else .VlCancelamentos = Nothing
                    If (dr("Vl_DesAcr") IsNot DBNull.Value) Then .VlDesAcr = dr("Vl_DesAcr") Else .VlDesAcr = Nothing
                    If (dr("Vl_DescontoCF") IsNot DBNull.Value) Then .VlDescontoCF = dr("Vl_DescontoCF") Else .VlDescontoCF = Nothing
                    If (dr("Vl_GTotal") IsNot DBNull.Value) Then .VlGTotal = dr("Vl_GTotal") Else .VlGTotal = Nothing
                    If (dr("Vl_Icms") IsNot DBNull.Value) Then .VlIcms = dr("Vl_Icms") Else .VlIcms = Nothing
                    If (dr("Vl_Isentas") IsNot DBNull.Value) Then .VlIsentas = dr("Vl_Isentas") Else .VlIsentas = Nothing
                    If (dr("Vl_Iss") IsNot DBNull.Value) Then .VlIss = dr("Vl_Iss") Else .VlIss = Nothing
                    If (dr("Vl_IssRetido") IsNot DBNull.Value) Then .VlIssRetido = dr("Vl_IssRetido") Else .VlIssRetido = Nothing
                    If (dr("Vl_NaoTributadoICMS") IsNot DBNull.Value) Then .VlNaoTributadoICMS = dr("Vl_NaoTributadoICMS") Else .VlNaoTributadoICMS = Nothing
                    If (dr("Vl_SubTrib") IsNot DBNull.Value) Then .VlSubTrib = dr("Vl_SubTrib") Else .VlSubTrib = Nothing
                    If (dr("Vl_Total") IsNot DBNull.Value) Then .VlTotal = dr("Vl_Total") Else .VlTotal = Nothing
                    If (dr("Vl_TotalLiquido") IsNot DBNull.Value) Then .VlTotalLiquido = dr("Vl_TotalLiquido") Else .VlTotalLiquido = Nothing
                    If (dr("Vl_TotProd") IsNot DBNull.Value) Then .VlTotProd = dr("Vl_TotProd") Else .VlTotProd = Nothing
                    If (dr("Vl_TotSer") IsNot DBNull.Value) Then .VlTotSer = dr("Vl_TotSer") Else .VlTotSer = Nothing
                    If (dr("Nm_Cliente") IsNot DBNull.Value) Then .NmCliente = dr("Nm_Cliente") Else .NmCliente = String.Empty
                    If (dr("Ds_Abertura") IsNot DBNull.Value) Then .DsAbertura = dr("Ds_Abertura") Else .DsAbertura = String.Empty
                    If (dr("No_Sequencial") IsNot DBNull.Value) Then .NoSequencial = dr("No_Sequencial") Else .NoSequencial = String.Empty
                    If (dr("Nm_Portador") IsNot DBNull.Value) Then .NmPortador = dr("Nm_Portador") Else .NmPortador = String.Empty
                    If (dr("No_KmAnterior") IsNot DBNull.Value) Then .NoKmAnterior = dr("No_KmAnterior") Else .NoKmAnterior = Nothing
                    If (dr("Qt_MediaKmPorLitro") IsNot DBNull.Value) Then .QtMediaKmPorLitro = dr("Qt_MediaKmPorLitro") Else .QtMediaKmPorLitro = Nothing
                    If (dr("Cd_CaixaOrigem") IsNot DBNull.Value) Then .CdCaixaOrigem = dr("Cd_CaixaOrigem") Else .CdCaixaOrigem = Nothing
                    If (dr("No_CheckSum") IsNot DBNull.Value) Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0

                End With
				' Rows are collected in the order the reader returns them. No sorting is done
				' here.
				CupomFiscalBO.Add(CupomFiscal)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			' Only the reader is closed here; the connection stays open for the caller.
			If dr IsNot Nothing Then
				dr.Close()
			End If
		End Try
		' Returned with the connection still open, so the caller can make further Friend calls on
		' the same BDados before closing it.
		Return CupomFiscalBO
	End Function

	''' <summary>
	''' Connection-sharing counterpart of Obter, with the same all-keys-empty guard and permission
	''' check. Opening and closing BDados is left to the caller.
	''' </summary>
	Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As CupomFiscalBO
		' Checked before the permission lookup, so an all-default call throws even when the
		' connection is closed.
		If CdPessoaUsuaria = Nothing And DtEmissao = Nothing And NoCupomFiscal = Nothing And NoImpressora = Nothing Then
			Throw New Exception("Erro na consulta da CupomFiscal, não foi informado o código para pesquisa")
		End If
		Dim dal As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL()
		Dim dr As Common.DbDataReader
		Dim CupomFiscalBO As CupomFiscalBO = Nothing
		Try
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			dr = dal._obter(BDados, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora)

			' Read is called once. Any further matching rows are dropped when the reader is closed
			' in Finally.
			If dr.Read Then
				Dim CupomFiscal As New CupomFiscalBO(BDados)
				With CupomFiscal
					If (dr("Cd_Caixa") IsNot DBNull.Value) Then .CdCaixa = dr("Cd_Caixa") Else .CdCaixa = Nothing
					If (dr("Cd_CartaoFidelidade") IsNot DBNull.Value) Then .CdCartaoFidelidade = dr("Cd_CartaoFidelidade") Else .CdCartaoFidelidade = Nothing
					If (dr("Cd_Cfop") IsNot DBNull.Value) Then .CdCfop = dr("Cd_Cfop") Else .CdCfop = String.Empty
					If (dr("Cd_Cliente") IsNot DBNull.Value) Then .CdCliente = dr("Cd_Cliente") Else .CdCliente = Nothing
					If (dr("Cd_ContaAReceber") IsNot DBNull.Value) Then .CdContaAReceber = dr("Cd_ContaAReceber") Else .CdContaAReceber = Nothing
					If (dr("Cd_FuncionarioEfeFechamento") IsNot DBNull.Value) Then .CdFuncionarioEfeFechamento = dr("Cd_FuncionarioEfeFechamento") Else .CdFuncionarioEfeFechamento = Nothing
					If (dr("Cd_PessoaUsuaria") IsNot DBNull.Value) Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
					If (dr("Cd_SequenciaNotaCupom") IsNot DBNull.Value) Then .CdSequenciaNotaCupom = dr("Cd_SequenciaNotaCupom") Else .CdSequenciaNotaCupom = Nothing
					If (dr("Cd_SequenciaNotaServico") IsNot DBNull.Value) Then .CdSequenciaNotaServico = dr("Cd_SequenciaNotaServico") Else .CdSequenciaNotaServico = Nothing
					If (dr("Cd_TipoNF") IsNot DBNull.Value) Then .CdTipoNF = dr("Cd_TipoNF") Else .CdTipoNF = Nothing
					If (dr("Cd_TipoVenda") IsNot DBNull.Value) Then .CdTipoVenda = dr("Cd_TipoVenda") Else .CdTipoVenda = Nothing
					If (dr("Cd_Veiculo") IsNot DBNull.Value) Then .CdVeiculo = dr("Cd_Veiculo") Else .CdVeiculo = String.Empty
					If (dr("Cd_Vendedor") IsNot DBNull.Value) Then .CdVendedor = dr("Cd_Vendedor") Else .CdVendedor = Nothing
					If (dr("Ds_Frota") IsNot DBNull.Value) Then .DsFrota = dr("Ds_Frota") Else .DsFrota = String.Empty
					If (dr("Dt_Conclusao") IsNot DBNull.Value) Then .DtConclusao = dr("Dt_Conclusao") Else .DtConclusao = Nothing
					If (dr("Dt_EfeFechamento") IsNot DBNull.Value) Then .DtEfeFechamento = dr("Dt_EfeFechamento") Else .DtEfeFechamento = Nothing
					If (dr("Dt_Emissao") IsNot DBNull.Value) Then .DtEmissao = dr("Dt_Emissao") Else .DtEmissao = Nothing
					If (dr("Dt_Fechamento") IsNot DBNull.Value) Then .DtFechamento = dr("Dt_Fechamento") Else .DtFechamento = Nothing
					If (dr("Dt_Movimento") IsNot DBNull.Value) Then .DtMovimento = dr("Dt_Movimento") Else .DtMovimento = Nothing
					If (dr("Dt_Vencimento") IsNot DBNull.Value) Then .DtVencimento = dr("Dt_Vencimento") Else .DtVencimento = Nothing
					If (dr("FL_Fechada") IsNot DBNull.Value) Then .FLFechada = dr("FL_Fechada") Else .FLFechada = String.Empty
					If (dr("Fl_IssRetido") IsNot DBNull.Value) Then .FlIssRetido = dr("Fl_IssRetido") Else .FlIssRetido = Nothing
					If (dr("Hr_Emissao") IsNot DBNull.Value) Then .HrEmissao = dr("Hr_Emissao") Else .HrEmissao = String.Empty
					If (dr("Ic_BaixaAutomatica") IsNot DBNull.Value) Then .IcBaixaAutomatica = dr("Ic_BaixaAutomatica") Else .IcBaixaAutomatica = Nothing
					If (dr("Ic_CancelamentoAntesConcluir") IsNot DBNull.Value) Then .IcCancelamentoAntesConcluir = dr("Ic_CancelamentoAntesConcluir") Else .IcCancelamentoAntesConcluir = Nothing
					If (dr("Ic_CupomConcluido") IsNot DBNull.Value) Then .IcCupomConcluido = dr("Ic_CupomConcluido") Else .IcCupomConcluido = Nothing
					If (dr("Ic_Excluido") IsNot DBNull.Value) Then .IcExcluido = dr("Ic_Excluido") Else .IcExcluido = Nothing
					If (dr("Ic_RemanescentePAF") IsNot DBNull.Value) Then .IcRemanescentePAF = dr("Ic_RemanescentePAF") Else .IcRemanescentePAF = Nothing
					If (dr("Ic_Sincronizado") IsNot DBNull.Value) Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = Nothing
					If (dr("Id_CampoExtraCF") IsNot DBNull.Value) Then .IdCampoExtraCF = dr("Id_CampoExtraCF") Else .IdCampoExtraCF = String.Empty
					If (dr("Id_Empenho") IsNot DBNull.Value) Then .IdEmpenho = dr("Id_Empenho") Else .IdEmpenho = String.Empty
					If (dr("Nm_IdCliente") IsNot DBNull.Value) Then .NmIdCliente = dr("Nm_IdCliente") Else .NmIdCliente = String.Empty
					If (dr("No_ChecksumPAF") IsNot DBNull.Value) Then .NoChecksumPAF = dr("No_ChecksumPAF") Else .NoChecksumPAF = Nothing
					If (dr("No_ContadorCupomFiscal") IsNot DBNull.Value) Then .NoContadorCupomFiscal = dr("No_ContadorCupomFiscal") Else .NoContadorCupomFiscal = Nothing
					If (dr("No_CupomFiscal") IsNot DBNull.Value) Then .NoCupomFiscal = dr("No_CupomFiscal") Else .NoCupomFiscal = Nothing
					If (dr("No_Impressora") IsNot DBNull.Value) Then .NoImpressora = dr("No_Impressora") Else .NoImpressora = Nothing
					If (dr("No_Km") IsNot DBNull.Value) Then .NoKm = dr("No_Km") Else .NoKm = Nothing
					If (dr("No_NF") IsNot DBNull.Value) Then .NoNF = dr("No_NF") Else .NoNF = Nothing
					If (dr("No_Requisicao") IsNot DBNull.Value) Then .NoRequisicao = dr("No_Requisicao") Else .NoRequisicao = Nothing
					If (dr("Qt_ContReducoes") IsNot DBNull.Value) Then .QtContReducoes = dr("Qt_ContReducoes") Else .QtContReducoes = Nothing
					If (dr("Tp_ImpNf") IsNot DBNull.Value) Then .TpImpNf = dr("Tp_ImpNf") Else .TpImpNf = Nothing
					If (dr("Tx_Iss") IsNot DBNull.Value) Then .TxIss = dr("Tx_Iss") Else .TxIss = Nothing
					If (dr("Vl_BasCalIcms") IsNot DBNull.Value) Then .VlBasCalIcms = dr("Vl_BasCalIcms") Else .VlBasCalIcms = Nothing
					If (dr("Vl_BasCalIss") IsNot DBNull.Value) Then .VlBasCalIss = dr("Vl_BasCalIss") Else .VlBasCalIss = Nothing
					If (dr("Vl_Cancelamentos") IsNot DBNull.Value) Then .VlCancelamentos = dr("Vl_Cancelamentos") Else .VlCancelamentos = Nothing
					If (dr("Vl_DesAcr") IsNot DBNull.Value) Then .VlDesAcr = dr("Vl_DesAcr") Else .VlDesAcr = Nothing
					If (dr("Vl_DescontoCF") IsNot DBNull.Value) Then .VlDescontoCF = dr("Vl_DescontoCF") Else .VlDescontoCF = Nothing
					If (dr("Vl_GTotal") IsNot DBNull.Value) Then .VlGTotal = dr("Vl_GTotal") Else .VlGTotal = Nothing
					If (dr("Vl_Icms") IsNot DBNull.Value) Then .VlIcms = dr("Vl_Icms") Else .VlIcms = Nothing
					If (dr("Vl_Isentas") IsNot DBNull.Value) Then .VlIsentas = dr("Vl_Isentas") Else .VlIsentas = Nothing
					If (dr("Vl_Iss") IsNot DBNull.Value) Then .VlIss = dr("Vl_Iss") Else .VlIss = Nothing
					If (dr("Vl_IssRetido") IsNot DBNull.Value) Then .VlIssRetido = dr("Vl_IssRetido") Else .VlIssRetido = Nothing
					If (dr("Vl_NaoTributadoICMS") IsNot DBNull.Value) Then .VlNaoTributadoICMS = dr("Vl_NaoTributadoICMS") Else .VlNaoTributadoICMS = Nothing
					If (dr("Vl_SubTrib") IsNot DBNull.Value) Then .VlSubTrib = dr("Vl_SubTrib") Else .VlSubTrib = Nothing
					If (dr("Vl_Total") IsNot DBNull.Value) Then .VlTotal = dr("Vl_Total") Else .VlTotal = Nothing
					If (dr("Vl_TotalLiquido") IsNot DBNull.Value) Then .VlTotalLiquido = dr("Vl_TotalLiquido") Else .VlTotalLiquido = Nothing
					If (dr("Vl_TotProd") IsNot DBNull.Value) Then .VlTotProd = dr("Vl_TotProd") Else .VlTotProd = Nothing
					If (dr("Vl_TotSer") IsNot DBNull.Value) Then .VlTotSer = dr("Vl_TotSer") Else .VlTotSer = Nothing
					If (dr("Nm_Cliente") IsNot DBNull.Value) Then .NmCliente = dr("Nm_Cliente") Else .NmCliente = String.Empty
					If (dr("Ds_Abertura") IsNot DBNull.Value) Then .DsAbertura = dr("Ds_Abertura") Else .DsAbertura = String.Empty
					If (dr("No_Sequencial") IsNot DBNull.Value) Then .NoSequencial = dr("No_Sequencial") Else .NoSequencial = String.Empty
					If (dr("Nm_Portador") IsNot DBNull.Value) Then .NmPortador = dr("Nm_Portador") Else .NmPortador = String.Empty
					If (dr("No_KmAnterior") IsNot DBNull.Value) Then .NoKmAnterior = dr("No_KmAnterior") Else .NoKmAnterior = Nothing
					If (dr("Qt_MediaKmPorLitro") IsNot DBNull.Value) Then .QtMediaKmPorLitro = dr("Qt_MediaKmPorLitro") Else .QtMediaKmPorLitro = Nothing
					If (dr("Cd_CaixaOrigem") IsNot DBNull.Value) Then .CdCaixaOrigem = dr("Cd_CaixaOrigem") Else .CdCaixaOrigem = Nothing
					If (dr("No_CheckSum") IsNot DBNull.Value) Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0

				End With
				CupomFiscalBO = CupomFiscal
			End If

		Catch ex As Exception
			Throw ex
		Finally
			If dr IsNot Nothing Then
				dr.Close()
			End If
		End Try
		' Nothing means no row matched. Unlike Obter, the connection is still open when the caller
		' receives this value.
		Return CupomFiscalBO
	End Function

#End Region

	''' <summary>
	''' Saves the changed receipts of a list in one transaction of its own after checking the
	''' Alterar permission. The list is passed ByRef but never reassigned. Example: in a list of
	''' three receipts where only the second has FoiAtualizado set, one receipt is written and
	''' rebound to this BDados, and the scope still commits.
	''' </summary>
	Public Sub Salvar(ByRef CupomFiscalBO As List(Of CupomFiscalBO))
		Try
			' This first opening serves only the permission check. The saves use a second opening
			' made inside the scope.
			BDados.AbrirConexao()
			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If

			' The connection is closed after the permission check and opened again inside the
			' scope below. Only a connection opened inside a TransactionScope can enlist in that
			' scope's transaction; one opened before it would carry the saves outside the
			' transaction.
			BDados.FecharConexao()

			' RequiresNew starts a transaction of its own even when the caller is already inside
			' one. These saves therefore commit or roll back independently of any outer scope.
			Using Scope As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
				' Opened inside the scope so that every save in the loop below runs in the scope's
				' transaction.
				BDados.AbrirConexao()
				For Each CupomFiscal As CupomFiscalBO In CupomFiscalBO
					' Only receipts flagged as changed are written, and unchanged ones in the list
					' are left as they are. An empty list, or one with nothing changed, completes
					' the scope without any writes.
					If CupomFiscal.FoiAtualizado Then
						' Rebinds each receipt to this object's BDados. Its save then goes through
						' the connection just opened inside the scope, not whatever BancoDeDados
						' the receipt carried before.
						CupomFiscal.DefinirBDados(BDados)
						' An exception here leaves the For Each at once, so the receipts after the
						' failing one are not attempted in this call.
						CupomFiscal._salvar(False)
					End If
				Next

				' Reached only when every save has returned. If any _salvar throws, Complete is
				' skipped and disposing the scope rolls back every save made in this call,
				' including those for earlier items in the list.
				Scope.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			' Runs after the Using block has disposed the scope, on both the success path and the
			' failure path.
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Saves one receipt in a transaction of its own after checking the Alterar permission. Unlike
	''' the list overload, it does not test FoiAtualizado, so the receipt is written whether or not
	''' it is flagged as changed.
	''' </summary>
	Public Sub Salvar(ByRef CupomFiscalBO As CupomFiscalBO)
		Try
			' As in the list overload, this opening exists only for the permission lookup and is
			' closed again before the scope starts.
			BDados.AbrirConexao()
			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If

			' Same close-and-reopen pattern as the list overload, so the connection opened below
			' belongs to the new scope.
			BDados.FecharConexao()

			' RequiresNew, as in the list overload. Once Complete has run and the scope is
			' disposed, rolling back an outer transaction does not undo this save.
			Using Scope As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				' Rebinds the receipt so that its save uses the connection opened inside the
				' scope.
				CupomFiscalBO.DefinirBDados(BDados)
				CupomFiscalBO._salvar(False)
				' Skipped when _salvar throws, and disposing the scope then rolls the save back.
				Scope.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			' Closes the connection opened inside the scope. On failure, the scope has already
			' been disposed and rolled back by the time this runs.
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Checks the Incluir permission and returns an empty receipt bound to BDados. Finally closes
	''' the connection before the caller receives the object, so nothing should rely on it being
	''' open. Incluir rebinds the receipt and reopens the connection when it is saved.
	''' </summary>
	Public Function Novo() As CupomFiscalBO
		Try
			' The connection is needed here only so _acessoPermitido can load the user.
			BDados.AbrirConexao()
			If Not _acessoPermitido("Incluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If

			Return New CupomFiscalBO(BDados)

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' Inserts one receipt and returns the Integer produced by _incluir. Unlike Salvar and Excluir,
	''' no TransactionScope is opened, so the insert runs directly on the connection.
	''' </summary>
	Public Function Incluir(ByRef CupomFiscal As CupomFiscalBO) As Integer
		Try
			' Opened before the permission lookup and kept open through the insert that follows.
			BDados.AbrirConexao()
			If Not _acessoPermitido("Incluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
			End If

			' Rebinding makes _incluir use this object's wrapper, including for a receipt created
			' by another CupomFiscalBP or returned by Novo with its connection already closed.
			CupomFiscal.DefinirBDados(BDados)
			' The return value is computed before Finally runs, so the connection closes only
			' after the insert has finished.
			Return CupomFiscal._incluir()

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' Updates one receipt directly on the connection, without a TransactionScope, and requires the
	''' Alterar permission.
	''' </summary>
	Public Sub Alterar(ByRef CupomFiscal As CupomFiscalBO)
		Try
			' Kept open from the permission lookup through the update.
			BDados.AbrirConexao()
			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If

			' Rebound before the update, as in Incluir, so _alterar goes through the connection
			' opened above.
			CupomFiscal.DefinirBDados(BDados)
			' This method makes no FoiAtualizado test of its own, unlike the list Salvar, so the
			' call is made whatever the receipt's flag says.
			CupomFiscal._alterar()

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Deletes every receipt of a list in one transaction of its own after checking the Excluir
	''' permission. The list is passed ByRef but never reassigned.
	''' </summary>
	Public Sub Excluir(ByRef CupomFiscalBO As List(Of CupomFiscalBO), Optional ByVal IcSincronizando As Boolean = False)
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Excluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If
			' Closed here and opened again inside the scope, for the same enlistment reason as in
			' Salvar.
			BDados.FecharConexao()

			Using Scope As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)

				' Opened inside the scope so that each delete in the loop enlists in its
				' transaction.
				BDados.AbrirConexao()
                ' Unlike Salvar, every receipt in the list is deleted, with no FoiAtualizado
                ' filter. An empty list completes the scope with no deletes.
                For Each CupomFiscal As CupomFiscalBO In CupomFiscalBO
                    ' Rebinding before each delete means that receipts loaded through another
                    ' BancoDeDados still delete on this scope's connection.
                    CupomFiscal.DefinirBDados(BDados)
                    CupomFiscal._excluir()
                Next

				' If one _excluir fails, Complete is never called. Deletes already made for
				' earlier items in the list are then rolled back too, so the list is deleted all
				' or nothing.
				Scope.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			' Closes the connection opened inside the scope, after the scope has been disposed, on
			' both success and failure.
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Deletes one receipt in a transaction of its own after checking the Excluir permission. If
	''' _excluir throws, Complete is skipped and disposing the scope rolls the delete back.
	''' </summary>
	Public Sub Excluir(ByRef CupomFiscalBO As CupomFiscalBO, Optional ByVal IcSincronizando As Boolean = False)
			Try
				' This opening serves only the permission lookup. It is closed a few lines later
				' and opened again inside the scope.
				BDados.AbrirConexao()
				If Not _acessoPermitido("Excluir") Then
					Throw New ErroGenericoException("Usuário não tem permissão para excluir")
				End If
				BDados.FecharConexao()

				' RequiresNew keeps this delete out of any transaction the caller has open, so it
				' commits on its own.
				Using Scope As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)

					BDados.AbrirConexao()
					CupomFiscalBO.DefinirBDados(BDados)
					' Rebinds the receipt so that the delete runs on the connection opened inside
					' the scope.
					CupomFiscalBO._excluir()

				Scope.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			 ' Runs after the Using block has disposed the scope, releasing the connection opened
			 ' inside it.
			 BDados.FecharConexao()
		End Try
	End Sub

#Region "Metodos de Negocio"

#End Region

#Region "Transferencia de dados com Sistemas Totvs/Rizz"

	''' <summary>
	''' Builds a new ParametroIntegracaoBP on every call, sharing this object's BDados and user. It
	''' sees the connection in whatever state BDados is in at that moment.
	''' </summary>
	Private Function _ParametroIntegracaoBP() As ParametroIntegracaoBP
		' Built from this object's BDados and user.
		Return New ParametroIntegracaoBP(BDados, usuarioVO)
	End Function

    ''' <summary>
    ''' Raised by the cooperative export once per summary row, with the row total and the 1-based
    ''' position of the row just handled.
    ''' </summary>
    Public Event DsAndamentoExportacao(QtRegistroTotal As Integer, QtRegistroFeito As Integer)
    ''' <summary>
    ''' Writes the cooperative sales summary for a movement period to a text file under DsCaminho.
    ''' The function is declared without As, so its return type is Object and the caller receives a
    ''' boxed Boolean. Because the Catch rethrows, the result is True or an exception, never False.
    ''' </summary>
    Public Function ExportacaoTipoVendaCooperadoEmensalidade(ByVal CdPessoaUsuaria As Integer, ByVal DtMovimentoInicial As Date, ByVal DtMovimentoFinal As Date, ByVal NoTipoCooperado As Integer, ByVal DsCaminho As String)
        ' All summary lines are collected in memory and written once after the loop. A failure
        ' during the query or the loop therefore leaves no file behind.
        Dim StbResumoDeVendas As New StringBuilder
        Dim DsNomeArquivo As String
		Dim IcGravou As Boolean = False
		Try
			' The connection stays open for the whole export, including the event handlers and the
			' file write, and is closed only in Finally.
			BDados.AbrirConexao()
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			' Runs before the file name is chosen. An unsupported NoTipoCooperado still executes
			' the whole query and raises every progress event before it throws.
			Dim liDsResumoVendas As List(Of RelacaoVO) = _consultarResumoDeVendasCooperadosEMensalista(CdPessoaUsuaria, DtMovimentoInicial, DtMovimentoFinal, NoTipoCooperado)
            ' Taken once before the loop, so every event reports the same total.
            Dim QtRegistroTotal As Integer = liDsResumoVendas.Count
            ' Starts at 0 and is increased before each event. Example: with three rows the events
            ' report (3, 1), (3, 2) and (3, 3). With no rows, no event is raised.
            Dim NoRegistroAtual As Integer
            For Each Dr As RelacaoVO In liDsResumoVendas
                NoRegistroAtual += 1
                ' Empty summaries are skipped but still counted. For example, 10 rows with 3 empty
                ' give 7 lines in the file, while the events report 1 to 10 of 10.
                If Dr.DsResumoVendas <> String.Empty Then
                    ' AppendLine ends every summary, the last one included, with
                    ' Environment.NewLine.
                    StbResumoDeVendas.AppendLine(Dr.DsResumoVendas)
                End If
                ' Handlers run synchronously on this thread, inside the loop and with the
                ' connection open. A slow handler slows the export, and one that throws aborts it
                ' before the file is written.
                RaiseEvent DsAndamentoExportacao(QtRegistroTotal, NoRegistroAtual)
            Next
			' Only 1 and 2 are accepted. Any other value throws, with the value in the message.
			If NoTipoCooperado = 1 Then
				DsNomeArquivo = "NOTA COOPERADO"
			ElseIf NoTipoCooperado = 2 Then
				DsNomeArquivo = "MENSALIDADE"
			Else
				Throw New Exception("Tipo coopera não aceito NoTipoCooperado: " & NoTipoCooperado.ToString)
			End If
            ' Example: DsCaminho "D:\Export" with NoTipoCooperado 1 gives "D:\Export\NOTA
            ' COOPERADO.txt". A DsCaminho that already ends in a backslash produces two
            ' separators. With no rows the call still runs, with an empty string.
            Texto.GravaLinhaArquivoTexto(DsCaminho + "\" + DsNomeArquivo + ".txt", StbResumoDeVendas.ToString)
            ' Set only after the write call returns, so reaching the Return means the text was
            ' handed to GravaLinhaArquivoTexto without an exception.
            IcGravou = True
		Catch ex As Exception
			Throw ex
		Finally
			' Closes the connection on every path, including a failure while writing the file.
			BDados.FecharConexao()
            End Try
		' Reached only on success. Every failure leaves through the rethrow in Catch instead.
		Return IcGravou
	End Function

#Region "Métodos Internos"

	''' <summary>
	''' Reader used by the export. It runs on the connection the caller opened and closes only the
	''' reader. A NULL summary becomes String.Empty, which the export then skips.
	''' </summary>
	Friend Function _consultarResumoDeVendasCooperadosEMensalista(ByVal CdPessoaUsuaria As Integer, ByVal DtMovimentoInicial As Date, ByVal DtMovimentoFinal As Date, ByVal NoTipoCooperado As Integer) As List(Of RelacaoVO)
		' Called without parentheses, which VB treats as the same parameterless call used
		' elsewhere in this file.
		Dim dal As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL
		Dim dr As Common.DbDataReader = Nothing
		' An empty result gives an empty list, which the export then writes as an empty file.
		Dim li As New List(Of RelacaoVO)
		Try
            dr = dal._consultarResumoDeVendasCooperadosEMensalista(BDados, CdPessoaUsuaria, DtMovimentoInicial, DtMovimentoFinal, NoTipoCooperado)

            While dr.Read()

                Dim Dado As New RelacaoVO
                With Dado
                    ' Reads a single column, DsResumoVendas. Any other column the query returns is
                    ' ignored.
                    If (dr("DsResumoVendas") IsNot DBNull.Value) Then .DsResumoVendas = dr("DsResumoVendas") Else .DsResumoVendas = String.Empty
                End With
                li.Add(Dado)
            End While

        Catch ex As Exception
			Throw ex
		Finally
			If dr IsNot Nothing Then
				dr.Close()
			End If
		End Try
		' The caller's connection is still open at this point. The export closes it.
		Return li
	End Function

	''' <summary>
	''' Reads sale item rows for a receipt into VendaIntegracaoVO objects. Like the other
	''' integration readers below, it expects BDados to be open already and closes only the reader.
	''' </summary>
	Friend Function _consultarVenda(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte, ByRef CdTipoKardex As Integer) As List(Of VendaIntegracaoVO)
		Dim dal As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL()
		Dim dr As Common.DbDataReader = Nothing
		Dim li As New List(Of VendaIntegracaoVO)
		Try
			' CdTipoKardex goes to the data layer together with the four receipt values and has no
			' other use in this method.
			dr = dal._consultarVenda(BDados, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora, CdTipoKardex)

            While dr.Read()

                Dim VendaIntegracaoVO As New VendaIntegracaoVO
                With VendaIntegracaoVO
                    ' NROPEDIDO falls back to the literal 0 and NROSERIE to String.Empty. The
                    ' other columns follow the Nothing or String.Empty pattern used across this
                    ' file.
                    If (dr("NROPEDIDO") IsNot DBNull.Value) Then .NroPedido = dr("NROPEDIDO") Else .NroPedido = 0
                    If (dr("NROSERIE") IsNot DBNull.Value) Then .NroSerie = dr("NROSERIE") Else .NroSerie = String.Empty
                    If (dr("NROCUPOM") IsNot DBNull.Value) Then .NroCupom = dr("NROCUPOM") Else .NroCupom = Nothing
                    If (dr("CODPRODUTO") IsNot DBNull.Value) Then .CodProduto = dr("CODPRODUTO") Else .CodProduto = Nothing
                    If (dr("Id_Empresa") IsNot DBNull.Value) Then .IdEmpresa = dr("Id_Empresa") Else .IdEmpresa = Nothing
                    If (dr("VRVENDA") IsNot DBNull.Value) Then .VrVenda = dr("VRVENDA") Else .VrVenda = Nothing
                    If (dr("QTDE") IsNot DBNull.Value) Then .QtDe = dr("QTDE") Else .QtDe = Nothing
                    If (dr("PROMOCAO") IsNot DBNull.Value) Then .Promocao = dr("PROMOCAO") Else .Promocao = String.Empty
                    If (dr("DESCRICAO") IsNot DBNull.Value) Then .Descricao = dr("DESCRICAO") Else .Descricao = String.Empty
                    If (dr("UNIDADE") IsNot DBNull.Value) Then .Unidade = dr("UNIDADE") Else .Unidade = String.Empty
                    If (dr("ALIQUOTA") IsNot DBNull.Value) Then .Aliquota = dr("ALIQUOTA") Else .Aliquota = String.Empty
                    If (dr("DTVENDA") IsNot DBNull.Value) Then .DtVenda = dr("DTVENDA") Else .DtVenda = Nothing
                    If (dr("OPERADOR") IsNot DBNull.Value) Then .Operador = dr("OPERADOR") Else .Operador = Nothing
                    If (dr("NROITEM") IsNot DBNull.Value) Then .NroItem = dr("NROITEM") Else .NroItem = Nothing
                    If (dr("CODDPTO") IsNot DBNull.Value) Then .CodDpto = dr("CODDPTO") Else .CodDpto = Nothing
                    If (dr("CODGRUPO") IsNot DBNull.Value) Then .CodGrupo = dr("CODGRUPO") Else .CodGrupo = Nothing
                    If (dr("CODSUBGRUPO") IsNot DBNull.Value) Then .CodSubGrupo = dr("CODSUBGRUPO") Else .CodSubGrupo = Nothing
                    If (dr("COMISSAO") IsNot DBNull.Value) Then .Comissao = dr("COMISSAO") Else .Comissao = Nothing
                    If (dr("CODVENDEDOR") IsNot DBNull.Value) Then .CodVendedor = dr("CODVENDEDOR") Else .CodVendedor = Nothing
                    If (dr("DESC_ACRE") IsNot DBNull.Value) Then .DescAcre = dr("DESC_ACRE") Else .DescAcre = Nothing
                    If (dr("PIS") IsNot DBNull.Value) Then .Pis = dr("PIS") Else .Pis = String.Empty
                    If (dr("CODPARCEIRO") IsNot DBNull.Value) Then .CodParceiro = dr("CODPARCEIRO") Else .CodParceiro = Nothing
                    If (dr("STATE") IsNot DBNull.Value) Then .State = dr("STATE") Else .State = String.Empty
                    If (dr("CCF") IsNot DBNull.Value) Then .Ccf = dr("CCF") Else .Ccf = Nothing
                    If (dr("CANCELADO") IsNot DBNull.Value) Then .Cancelado = dr("CANCELADO") Else .Cancelado = String.Empty
                    If (dr("TIPOCANC") IsNot DBNull.Value) Then .TipoCanc = dr("TIPOCANC") Else .TipoCanc = String.Empty
                    If (dr("RAZAO") IsNot DBNull.Value) Then .Razao = dr("RAZAO") Else .Razao = String.Empty
                    If (dr("IDPISCOFINS") IsNot DBNull.Value) Then .IdPisCofins = dr("IDPISCOFINS") Else .IdPisCofins = Nothing
                    If (dr("MARGEM_COMISSAO") IsNot DBNull.Value) Then .MargemComissao = dr("MARGEM_COMISSAO") Else .MargemComissao = Nothing
                    If (dr("QTDELIBAMBEV") IsNot DBNull.Value) Then .QtDelibAmbev = dr("QTDELIBAMBEV") Else .QtDelibAmbev = Nothing
                    If (dr("DESCLIBAMBEV") IsNot DBNull.Value) Then .DesclibAmbev = dr("DESCLIBAMBEV") Else .DesclibAmbev = Nothing
                    If (dr("CNPJ_CPF") IsNot DBNull.Value) Then .CnpjCpf = dr("CNPJ_CPF") Else .CnpjCpf = String.Empty
                    If (dr("NROCOMANDA") IsNot DBNull.Value) Then .NroComanda = dr("NROCOMANDA") Else .NroComanda = String.Empty
                    If (dr("ID_CUPOM") IsNot DBNull.Value) Then .IdCupom = dr("ID_CUPOM") Else .IdCupom = Nothing
                    If (dr("ID_CUPOM_PROD") IsNot DBNull.Value) Then .IdCupomProd = dr("ID_CUPOM_PROD") Else .IdCupomProd = Nothing
                    If (dr("VRCUSTOREP") IsNot DBNull.Value) Then .VrCustoRep = dr("VRCUSTOREP") Else .VrCustoRep = Nothing
                    If (dr("IAT") IsNot DBNull.Value) Then .IAT = dr("IAT") Else .IAT = String.Empty
                    If (dr("VRCUSTO") IsNot DBNull.Value) Then .VrCusto = dr("VRCUSTO") Else .VrCusto = Nothing
                    If (dr("DESC_ACRE_MEDIO") IsNot DBNull.Value) Then .DescAcreMedio = dr("DESC_ACRE_MEDIO") Else .DescAcreMedio = Nothing
                    If (dr("DESC_ACRE_ITEM") IsNot DBNull.Value) Then .DescAcreItem = dr("DESC_ACRE_ITEM") Else .DescAcreItem = Nothing
                    If (dr("CHAVE") IsNot DBNull.Value) Then .Chave = dr("CHAVE") Else .Chave = String.Empty
                End With
				' One VO per row, in reader order. A conversion error on any column throws
				' InvalidCastException and discards the whole list.
				li.Add(VendaIntegracaoVO)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			If dr IsNot Nothing Then
				dr.Close()
			End If
		End Try
		Return li
	End Function

	''' <summary>
	''' Only NROPEDIDO and CHAVE are read. The query needs to return just those two columns, and
	''' every other field of each VO keeps its default.
	''' </summary>
	Friend Function _consultarVendaCancelada(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte, ByRef CdTipoKardex As Integer) As List(Of VendaIntegracaoVO)
		Dim dal As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL()
		Dim dr As Common.DbDataReader = Nothing
		Dim li As New List(Of VendaIntegracaoVO)
		Try
			' The same five arguments as _consultarVenda go to a different data layer query, whose
			' rows need only NROPEDIDO and CHAVE.
			dr = dal._consultarVendaCancelada(BDados, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora, CdTipoKardex)

			While dr.Read()

				Dim VendaIntegracaoVO As New VendaIntegracaoVO
				With VendaIntegracaoVO
					If (dr("NROPEDIDO") IsNot DBNull.Value) Then .NroPedido = dr("NROPEDIDO") Else .NroPedido = 0
					If (dr("CHAVE") IsNot DBNull.Value) Then .Chave = dr("CHAVE") Else .Chave = String.Empty
				End With
				' Each VO keeps its defaults in every field except the two mapped above.
				li.Add(VendaIntegracaoVO)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			If dr IsNot Nothing Then
				dr.Close()
			End If
		End Try
		Return li
	End Function

	''' <summary>
	''' Cash movements tied to a receipt. The same thirteen-column mapping is repeated in the
	''' sangria, supply and credit-sale readers, so a change to the columns belongs in all four.
	''' </summary>
	Friend Function _consultarCaixaVenda(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte, ByRef CdTipoKardex As Integer) As List(Of CaixaVendaIntegracaoVO)
		Dim dal As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL()
		Dim dr As Common.DbDataReader = Nothing
		Dim li As New List(Of CaixaVendaIntegracaoVO)
		Try
			' The five receipt arguments reach the data layer unchanged. An empty result gives an
			' empty list.
			dr = dal._consultarCaixaVenda(BDados, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora, CdTipoKardex)

			While dr.Read()

				Dim CaixaVendaIntegracaoVO As New CaixaVendaIntegracaoVO
				With CaixaVendaIntegracaoVO
					If (dr("NROPDV") IsNot DBNull.Value) Then .NroPDV = dr("NROPDV") Else .NroPDV = Nothing
					If (dr("DATA") IsNot DBNull.Value) Then .Data = dr("DATA") Else .Data = Nothing
					' CODOPERADORA and NROPEDIDO fall back to the literal 0 in all four cash
					' readers, while the other numeric columns fall back to Nothing.
					If (dr("CODOPERADORA") IsNot DBNull.Value) Then .CodOperadora = dr("CODOPERADORA") Else .CodOperadora = 0
					If (dr("NROPEDIDO") IsNot DBNull.Value) Then .NroPedido = dr("NROPEDIDO") Else .NroPedido = 0
					If (dr("OPERACAO") IsNot DBNull.Value) Then .Operacao = dr("OPERACAO") Else .Operacao = String.Empty
					If (dr("DEBITO_CREDITO") IsNot DBNull.Value) Then .DebitoCredito = dr("DEBITO_CREDITO") Else .DebitoCredito = String.Empty
					If (dr("VALOR") IsNot DBNull.Value) Then .Valor = dr("VALOR") Else .Valor = Nothing
					If (dr("TROCO") IsNot DBNull.Value) Then .Troco = dr("TROCO") Else .Troco = Nothing
					If (dr("COO") IsNot DBNull.Value) Then .Coo = dr("COO") Else .Coo = Nothing
					If (dr("GNF") IsNot DBNull.Value) Then .Gnf = dr("GNF") Else .Gnf = Nothing
					If (dr("IDEMPRESA") IsNot DBNull.Value) Then .IdEmpresa = dr("IDEMPRESA") Else .IdEmpresa = Nothing
					If (dr("GT") IsNot DBNull.Value) Then .GT = dr("GT") Else .GT = Nothing
					If (dr("CHAVE") IsNot DBNull.Value) Then .Chave = dr("CHAVE") Else .Chave = String.Empty
				End With
				li.Add(CaixaVendaIntegracaoVO)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			If dr IsNot Nothing Then
				dr.Close()
			End If
		End Try
		Return li
	End Function

	''' <summary>
	''' Selected by CdSangria rather than by receipt date, number and printer.
	''' </summary>
	Friend Function _consultarCaixaSangria(ByRef CdPessoaUsuaria As Integer, ByRef CdSangria As Integer) As List(Of CaixaVendaIntegracaoVO)
		Dim dal As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL()
		Dim dr As Common.DbDataReader = Nothing
		Dim li As New List(Of CaixaVendaIntegracaoVO)
		Try
			' Only the user code and CdSangria reach the data layer. No date, receipt number or
			' printer is involved.
			dr = dal._consultarCaixaSangria(BDados, CdPessoaUsuaria, CdSangria)

			While dr.Read()

				Dim CaixaVendaIntegracaoVO As New CaixaVendaIntegracaoVO
				With CaixaVendaIntegracaoVO
					If (dr("NROPDV") IsNot DBNull.Value) Then .NroPDV = dr("NROPDV") Else .NroPDV = Nothing
					If (dr("DATA") IsNot DBNull.Value) Then .Data = dr("DATA") Else .Data = Nothing
					If (dr("CODOPERADORA") IsNot DBNull.Value) Then .CodOperadora = dr("CODOPERADORA") Else .CodOperadora = 0
					If (dr("NROPEDIDO") IsNot DBNull.Value) Then .NroPedido = dr("NROPEDIDO") Else .NroPedido = 0
					If (dr("OPERACAO") IsNot DBNull.Value) Then .Operacao = dr("OPERACAO") Else .Operacao = String.Empty
					If (dr("DEBITO_CREDITO") IsNot DBNull.Value) Then .DebitoCredito = dr("DEBITO_CREDITO") Else .DebitoCredito = String.Empty
					If (dr("VALOR") IsNot DBNull.Value) Then .Valor = dr("VALOR") Else .Valor = Nothing
					If (dr("TROCO") IsNot DBNull.Value) Then .Troco = dr("TROCO") Else .Troco = Nothing
					If (dr("COO") IsNot DBNull.Value) Then .Coo = dr("COO") Else .Coo = Nothing
					If (dr("GNF") IsNot DBNull.Value) Then .Gnf = dr("GNF") Else .Gnf = Nothing
					If (dr("IDEMPRESA") IsNot DBNull.Value) Then .IdEmpresa = dr("IDEMPRESA") Else .IdEmpresa = Nothing
					If (dr("GT") IsNot DBNull.Value) Then .GT = dr("GT") Else .GT = Nothing
					If (dr("CHAVE") IsNot DBNull.Value) Then .Chave = dr("CHAVE") Else .Chave = String.Empty
				End With
				li.Add(CaixaVendaIntegracaoVO)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			If dr IsNot Nothing Then
				dr.Close()
			End If
		End Try
		Return li
	End Function

	''' <summary>
	''' CHAVE is not read here, unlike in the other cash readers. The supply query therefore does
	''' not need to return it, and Chave keeps the VO's default.
	''' </summary>
	Friend Function _consultarCaixaSuprimento(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As List(Of CaixaVendaIntegracaoVO)
		Dim dal As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL()
		Dim dr As Common.DbDataReader = Nothing
		Dim li As New List(Of CaixaVendaIntegracaoVO)
		Try
			' Takes no CdTipoKardex, unlike _consultarCaixaVenda, and passes only the four receipt
			' values.
			dr = dal._consultarCaixaSuprimento(BDados, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora)

			While dr.Read()

                Dim CaixaVendaIntegracaoVO As New CaixaVendaIntegracaoVO
                With CaixaVendaIntegracaoVO
                    If (dr("NROPDV") IsNot DBNull.Value) Then .NroPDV = dr("NROPDV") Else .NroPDV = Nothing
                    If (dr("DATA") IsNot DBNull.Value) Then .Data = dr("DATA") Else .Data = Nothing
                    If (dr("CODOPERADORA") IsNot DBNull.Value) Then .CodOperadora = dr("CODOPERADORA") Else .CodOperadora = 0
                    If (dr("NROPEDIDO") IsNot DBNull.Value) Then .NroPedido = dr("NROPEDIDO") Else .NroPedido = 0
                    If (dr("OPERACAO") IsNot DBNull.Value) Then .Operacao = dr("OPERACAO") Else .Operacao = String.Empty
                    If (dr("DEBITO_CREDITO") IsNot DBNull.Value) Then .DebitoCredito = dr("DEBITO_CREDITO") Else .DebitoCredito = String.Empty
                    If (dr("VALOR") IsNot DBNull.Value) Then .Valor = dr("VALOR") Else .Valor = Nothing
                    If (dr("TROCO") IsNot DBNull.Value) Then .Troco = dr("TROCO") Else .Troco = Nothing
                    If (dr("COO") IsNot DBNull.Value) Then .Coo = dr("COO") Else .Coo = Nothing
                    If (dr("GNF") IsNot DBNull.Value) Then .Gnf = dr("GNF") Else .Gnf = Nothing
                    If (dr("IDEMPRESA") IsNot DBNull.Value) Then .IdEmpresa = dr("IDEMPRESA") Else .IdEmpresa = Nothing
                    ' The mapping stops at GT here, while the other cash readers go on to CHAVE.
                    If (dr("GT") IsNot DBNull.Value) Then .GT = dr("GT") Else .GT = Nothing
                End With
                li.Add(CaixaVendaIntegracaoVO)
            End While
		Catch ex As Exception
			Throw ex
		Finally
			If dr IsNot Nothing Then
				dr.Close()
			End If
		End Try
		Return li
	End Function

	''' <summary>
	''' Credit-sale cash movements for a receipt, mapped with the same thirteen columns as
	''' _consultarCaixaVenda, CHAVE included. Like the supply reader it takes no CdTipoKardex, and
	''' it expects BDados to be open already.
	''' </summary>
	Friend Function _consultarCaixaVendaACredito(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As List(Of CaixaVendaIntegracaoVO)
		Dim dal As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL()
		Dim dr As Common.DbDataReader = Nothing
		Dim li As New List(Of CaixaVendaIntegracaoVO)
		Try
			dr = dal._consultarCaixaVendaACredito(BDados, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora)

			While dr.Read()

				Dim CaixaVendaIntegracaoVO As New CaixaVendaIntegracaoVO
				With CaixaVendaIntegracaoVO
					If (dr("NROPDV") IsNot DBNull.Value) Then .NroPDV = dr("NROPDV") Else .NroPDV = Nothing
					If (dr("DATA") IsNot DBNull.Value) Then .Data = dr("DATA") Else .Data = Nothing
					If (dr("CODOPERADORA") IsNot DBNull.Value) Then .CodOperadora = dr("CODOPERADORA") Else .CodOperadora = 0
					If (dr("NROPEDIDO") IsNot DBNull.Value) Then .NroPedido = dr("NROPEDIDO") Else .NroPedido = 0
					If (dr("OPERACAO") IsNot DBNull.Value) Then .Operacao = dr("OPERACAO") Else .Operacao = String.Empty
					If (dr("DEBITO_CREDITO") IsNot DBNull.Value) Then .DebitoCredito = dr("DEBITO_CREDITO") Else .DebitoCredito = String.Empty
					If (dr("VALOR") IsNot DBNull.Value) Then .Valor = dr("VALOR") Else .Valor = Nothing
					If (dr("TROCO") IsNot DBNull.Value) Then .Troco = dr("TROCO") Else .Troco = Nothing
					If (dr("COO") IsNot DBNull.Value) Then .Coo = dr("COO") Else .Coo = Nothing
					If (dr("GNF") IsNot DBNull.Value) Then .Gnf = dr("GNF") Else .Gnf = Nothing
					If (dr("IDEMPRESA") IsNot DBNull.Value) Then .IdEmpresa = dr("IDEMPRESA") Else .IdEmpresa = Nothing
					If (dr("GT") IsNot DBNull.Value) Then .GT = dr("GT") Else .GT = Nothing
					If (dr("CHAVE") IsNot DBNull.Value) Then .Chave = dr("CHAVE") Else .Chave = String.Empty
				End With
				li.Add(CaixaVendaIntegracaoVO)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			If dr IsNot Nothing Then
				dr.Close()
			End If
		End Try
		Return li
	End Function

	''' <summary>
	''' Card payment rows for a receipt, one CartaoIntegracaoVO per row. The data layer is queried
	''' with the user code, emission date, receipt number and printer, and BDados has to be open
	''' already.
	''' </summary>
	Friend Function _consultarCartao(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte, ByRef CdTipoKardex As Integer) As List(Of CartaoIntegracaoVO)
		Dim dal As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL()
		Dim dr As Common.DbDataReader = Nothing
		Dim li As New List(Of CartaoIntegracaoVO)
		Try
			dr = dal._consultarCartao(BDados, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora)

			While dr.Read()

				Dim CartaoIntegracaoVO As New CartaoIntegracaoVO
				With CartaoIntegracaoVO
					' NROCUPOM and NROPEDIDO fall back to String.Empty here, while the sale and
					' cash readers give NROPEDIDO the literal 0.
					If (dr("NROCUPOM") IsNot DBNull.Value) Then .NroCupom = dr("NROCUPOM") Else .NroCupom = String.Empty
					If (dr("VALOR") IsNot DBNull.Value) Then .Valor = dr("VALOR") Else .Valor = Nothing
					If (dr("NROPARCELA") IsNot DBNull.Value) Then .NroParcela = dr("NROPARCELA") Else .NroParcela = Nothing
					' IDEMPRESA falls back to the literal 0 here, whereas the cash readers use
					' Nothing for it.
					If (dr("IDEMPRESA") IsNot DBNull.Value) Then .IdEmpresa = dr("IDEMPRESA") Else .IdEmpresa = 0
					If (dr("DTVENDA") IsNot DBNull.Value) Then .DtVenda = dr("DTVENDA") Else .DtVenda = Nothing
					If (dr("NROPEDIDO") IsNot DBNull.Value) Then .NroPedido = dr("NROPEDIDO") Else .NroPedido = String.Empty
					If (dr("CODOPERADORA") IsNot DBNull.Value) Then .CodOperadora = dr("CODOPERADORA") Else .CodOperadora = Nothing
					If (dr("CODCX") IsNot DBNull.Value) Then .CodCx = dr("CODCX") Else .CodCx = Nothing
					If (dr("OBS") IsNot DBNull.Value) Then .OBS = dr("OBS") Else .OBS = String.Empty
					If (dr("IDLOTE") IsNot DBNull.Value) Then .IdLote = dr("IDLOTE") Else .IdLote = Nothing
					If (dr("DTBAIXA") IsNot DBNull.Value) Then .DtBaixa = dr("DTBAIXA") Else .DtBaixa = Nothing
					If (dr("LIBERADO") IsNot DBNull.Value) Then .Liberado = dr("LIBERADO") Else .Liberado = String.Empty
					If (dr("CODOPBX") IsNot DBNull.Value) Then .CodOPBX = dr("CODOPBX") Else .CodOPBX = Nothing
					If (dr("CODOPERADOR") IsNot DBNull.Value) Then .CodOperador = dr("CODOPERADOR") Else .CodOperador = Nothing
					If (dr("CODPDV") IsNot DBNull.Value) Then .CodPDV = dr("CODPDV") Else .CodPDV = Nothing
					If (dr("IDPGTO") IsNot DBNull.Value) Then .IdPGTO = dr("IDPGTO") Else .IdPGTO = Nothing
					If (dr("OPERADORA") IsNot DBNull.Value) Then .Operadora = dr("OPERADORA") Else .Operadora = String.Empty
					If (dr("OPERADORA") IsNot DBNull.Value) Then .Operadora = dr("OPERADORA") Else .Operadora = String.Empty
					' NSU, NSUHOST and AUTORIZACAO are read as text, and a NULL gives
					' String.Empty.
					If (dr("NSU") IsNot DBNull.Value) Then .NSU = dr("NSU") Else .NSU = String.Empty
					If (dr("NSUHOST") IsNot DBNull.Value) Then .NSUHOST = dr("NSUHOST") Else .NSUHOST = String.Empty
					If (dr("AUTORIZACAO") IsNot DBNull.Value) Then .Autorizacao = dr("AUTORIZACAO") Else .Autorizacao = String.Empty
                    If (dr("CHAVE") IsNot DBNull.Value) Then .Chave = dr("CHAVE") Else .Chave = String.Empty
                End With
				li.Add(CartaoIntegracaoVO)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			If dr IsNot Nothing Then
				dr.Close()
			End If
		End Try
		Return li
	End Function

	''' <summary>
	''' Receivables to send for a receipt, one AReceberEnviaIntegracaoVO per row.
	''' </summary>
	Friend Function _consultarAReceberEnvia(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As List(Of AReceberEnviaIntegracaoVO)
		Dim dal As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL()
		Dim dr As Common.DbDataReader = Nothing
		Dim li As New List(Of AReceberEnviaIntegracaoVO)
		Try
			' The four receipt values reach the data layer unchanged, and BDados has to be open.
			dr = dal._consultarAReceberEnvia(BDados, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora)

			While dr.Read()

				Dim AReceberEnviaIntegracaoVO As New AReceberEnviaIntegracaoVO
				With AReceberEnviaIntegracaoVO
					' DUPLICATA falls back to the literal 0, while most other numeric columns here
					' fall back to Nothing.
					If (dr("DUPLICATA") IsNot DBNull.Value) Then .Duplicata = dr("DUPLICATA") Else .Duplicata = 0
					If (dr("NROCUPOM") IsNot DBNull.Value) Then .NroCupom = dr("NROCUPOM") Else .NroCupom = String.Empty
					If (dr("DOCNF") IsNot DBNull.Value) Then .DoCNF = dr("DOCNF") Else .DoCNF = String.Empty
					If (dr("OBS") IsNot DBNull.Value) Then .Obs = dr("OBS") Else .Obs = String.Empty
					If (dr("DTVENDA") IsNot DBNull.Value) Then .DtVenda = dr("DTVENDA") Else .DtVenda = Nothing
					If (dr("CODVENDEDOR") IsNot DBNull.Value) Then .CodVendedor = dr("CODVENDEDOR") Else .CodVendedor = Nothing
					If (dr("CODCOBRADOR") IsNot DBNull.Value) Then .CodCobrador = dr("CODCOBRADOR") Else .CodCobrador = Nothing
					If (dr("CODOPERADOR") IsNot DBNull.Value) Then .CodOperador = dr("CODOPERADOR") Else .CodOperador = Nothing
					If (dr("CODPARCEIRO") IsNot DBNull.Value) Then .CodParceiro = dr("CODPARCEIRO") Else .CodParceiro = Nothing
					If (dr("QUITADA") IsNot DBNull.Value) Then .Quitada = dr("QUITADA") Else .Quitada = String.Empty
					If (dr("LOGADO") IsNot DBNull.Value) Then .Logado = dr("LOGADO") Else .Logado = String.Empty
					If (dr("NROPEDIDO") IsNot DBNull.Value) Then .NroPedido = dr("NROPEDIDO") Else .NroPedido = String.Empty
					If (dr("NROPEDIDO") IsNot DBNull.Value) Then .NroPedido = dr("NROPEDIDO") Else .NroPedido = 0
					If (dr("CODEMPRESA") IsNot DBNull.Value) Then .CodEmpresa = dr("CODEMPRESA") Else .CodEmpresa = Nothing
					If (dr("GERADO") IsNot DBNull.Value) Then .Gerado = dr("GERADO") Else .Gerado = String.Empty
					If (dr("VALOR") IsNot DBNull.Value) Then .Valor = dr("VALOR") Else .Valor = Nothing
					If (dr("TXJUROS") IsNot DBNull.Value) Then .TxJuros = dr("TXJUROS") Else .TxJuros = Nothing
					If (dr("DTVENC") IsNot DBNull.Value) Then .DtVenc = dr("DTVENC") Else .DtVenc = Nothing
					If (dr("TIPODOC") IsNot DBNull.Value) Then .TipoDoc = dr("TIPODOC") Else .TipoDoc = String.Empty
					If (dr("NRODUP") IsNot DBNull.Value) Then .NroDup = dr("NRODUP") Else .NroDup = Nothing
					If (dr("CODPDV") IsNot DBNull.Value) Then .CodPDV = dr("CODPDV") Else .CodPDV = Nothing
					If (dr("IDPGTO") IsNot DBNull.Value) Then .IdPGTO = dr("IDPGTO") Else .IdPGTO = Nothing
					' CHAVE is mapped as in the sale, cash and card readers, with String.Empty on
					' NULL.
					If (dr("CHAVE") IsNot DBNull.Value) Then .Chave = dr("CHAVE") Else .Chave = String.Empty
				End With
				li.Add(AReceberEnviaIntegracaoVO)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			If dr IsNot Nothing Then
				dr.Close()
			End If
		End Try
		Return li
	End Function

#Region "REDUCAO Z"

	''' <summary>
	''' Daily closing totals for one printer and movement date. The selection does not involve a
	''' receipt number.
	''' </summary>
	Friend Function _consultarReducaoZ(ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As Date, ByRef NoImpressora As Byte) As List(Of ReducaoZIntegracaoVO)
		Dim dal As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL()
		Dim dr As Common.DbDataReader = Nothing
		Dim li As New List(Of ReducaoZIntegracaoVO)
		Try
			' No receipt number reaches the data layer here. The selection uses only the user
			' code, movement date and printer.
			dr = dal._consultarReducaoZ(BDados, CdPessoaUsuaria, DtMovimento, NoImpressora)

			While dr.Read()

				Dim ReducaoZIntegracaoVO As New ReducaoZIntegracaoVO
				With ReducaoZIntegracaoVO
					If (dr("DATA") IsNot DBNull.Value) Then .Data = dr("DATA") Else .Data = Nothing
					If (dr("NROTERMINAL") IsNot DBNull.Value) Then .NroTerminal = dr("NROTERMINAL") Else .NroTerminal = Nothing
					If (dr("NROSERIE") IsNot DBNull.Value) Then .NroSerie = dr("NROSERIE") Else .NroSerie = String.Empty
					If (dr("MODELO") IsNot DBNull.Value) Then .Modelo = dr("MODELO") Else .Modelo = String.Empty
					If (dr("COOI") IsNot DBNull.Value) Then .Cooi = dr("COOI") Else .Cooi = Nothing
					If (dr("COOF") IsNot DBNull.Value) Then .Coof = dr("COOF") Else .Coof = Nothing
					If (dr("COOZ") IsNot DBNull.Value) Then .Cooz = dr("COOZ") Else .Cooz = Nothing
					If (dr("GTINICIAL") IsNot DBNull.Value) Then .GtInicial = dr("GTINICIAL") Else .GtInicial = Nothing
					If (dr("GTFINAL") IsNot DBNull.Value) Then .GtFinal = dr("GTFINAL") Else .GtFinal = Nothing
					If (dr("VENDALIQ") IsNot DBNull.Value) Then .VendaLIQ = dr("VENDALIQ") Else .VendaLIQ = Nothing
					If (dr("VENDABRUTA") IsNot DBNull.Value) Then .VendaBruta = dr("VENDABRUTA") Else .VendaBruta = Nothing
					If (dr("ISENTOS") IsNot DBNull.Value) Then .Isentos = dr("ISENTOS") Else .Isentos = Nothing
					If (dr("NTB") IsNot DBNull.Value) Then .Ntb = dr("NTB") Else .Ntb = Nothing
					If (dr("STB") IsNot DBNull.Value) Then .Stb = dr("STB") Else .Stb = Nothing
					If (dr("CANC") IsNot DBNull.Value) Then .Canc = dr("CANC") Else .Canc = Nothing
					If (dr("DESCONTOS") IsNot DBNull.Value) Then .Descontos = dr("DESCONTOS") Else .Descontos = Nothing
					If (dr("CRO") IsNot DBNull.Value) Then .CRO = dr("CRO") Else .CRO = Nothing
					If (dr("IDEMPRESA") IsNot DBNull.Value) Then .IdEmpresa = dr("IDEMPRESA") Else .IdEmpresa = Nothing
					If (dr("CRZ") IsNot DBNull.Value) Then .Crz = dr("CRZ") Else .Crz = Nothing
					If (dr("ACRES") IsNot DBNull.Value) Then .Acres = dr("ACRES") Else .Acres = Nothing
					If (dr("OPNF") IsNot DBNull.Value) Then .OpNf = dr("OPNF") Else .OpNf = Nothing
					If (dr("VERIFICADO") IsNot DBNull.Value) Then .Verificado = dr("VERIFICADO") Else .Verificado = String.Empty
					' DATAREDUCAO feeds DtDataReducao, the one property in this block whose name
					' differs from its column by more than letter case.
					If (dr("DATAREDUCAO") IsNot DBNull.Value) Then .DtDataReducao = dr("DATAREDUCAO") Else .DtDataReducao = Nothing
				End With
				li.Add(ReducaoZIntegracaoVO)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			If dr IsNot Nothing Then
				dr.Close()
			End If
		End Try
		Return li
	End Function
	''' <summary>
	''' Tax-rate totals of the same closing, one ReducaoZAliqIntegracaoVO per row, selected by the
	''' same three values as _consultarReducaoZ. ALIQUOTA is the only text column, and the other
	''' four fall back to Nothing.
	''' </summary>
	Friend Function _consultarReducaoZAliq(ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As Date, ByRef NoImpressora As Byte) As List(Of ReducaoZAliqIntegracaoVO)
		Dim dal As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL()
		Dim dr As Common.DbDataReader = Nothing
		Dim li As New List(Of ReducaoZAliqIntegracaoVO)
		Try
			' The data layer member is spelled _consultarReducaozAliq. VB matches member names
			' without regard to case, so this call binds to it.
			dr = dal._consultarReducaozAliq(BDados, CdPessoaUsuaria, DtMovimento, NoImpressora)

			While dr.Read()

				Dim ReducaoZAliqIntegracaoVO As New ReducaoZAliqIntegracaoVO
				With ReducaoZAliqIntegracaoVO
					If (dr("ICMS") IsNot DBNull.Value) Then .Icms = dr("ICMS") Else .Icms = Nothing
					If (dr("VALOR") IsNot DBNull.Value) Then .Valor = dr("VALOR") Else .Valor = Nothing
					If (dr("IMPOSTO") IsNot DBNull.Value) Then .Imposto = dr("IMPOSTO") Else .Imposto = Nothing
					If (dr("ISS") IsNot DBNull.Value) Then .Iss = dr("ISS") Else .Iss = Nothing
					If (dr("ALIQUOTA") IsNot DBNull.Value) Then .Aliquota = dr("ALIQUOTA") Else .Aliquota = String.Empty
				End With
				li.Add(ReducaoZAliqIntegracaoVO)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			If dr IsNot Nothing Then
				dr.Close()
			End If
		End Try
		Return li
	End Function
	''' <summary>
	''' Payment totals of the same closing, one row per description.
	''' </summary>
	Friend Function _consultarReducaoZPgtos(ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As Date, ByRef NoImpressora As Byte) As List(Of ReducaoZPgtosIntegracaoVO)
		Dim dal As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL()
		Dim dr As Common.DbDataReader = Nothing
		Dim li As New List(Of ReducaoZPgtosIntegracaoVO)
		Try
			' Uses the same three selection values as the other closing readers.
			dr = dal._consultarReducaoZPgtos(BDados, CdPessoaUsuaria, DtMovimento, NoImpressora)

			While dr.Read()

				Dim ReducaoZPgtosIntegracaoVO As New ReducaoZPgtosIntegracaoVO
				With ReducaoZPgtosIntegracaoVO
					If (dr("DESCRICAO") IsNot DBNull.Value) Then .Descricao = dr("DESCRICAO") Else .Descricao = String.Empty
					If (dr("VALOR") IsNot DBNull.Value) Then .Valor = dr("VALOR") Else .Valor = Nothing
				End With
				li.Add(ReducaoZPgtosIntegracaoVO)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			If dr IsNot Nothing Then
				dr.Close()
			End If
		End Try
		Return li
	End Function
#End Region


#Region "REMESSA"
	''' <summary>
	''' Remittance rows for a receipt. Nmtabela and NmCampoChave are passed to the data layer
	''' unchanged.
	''' </summary>
	Friend Function _consultarRemesa(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte, ByRef CdTipoKardex As Integer, ByVal Nmtabela As String, ByVal NmCampoChave As String) As List(Of RemessaIntegracaoVO)
		Dim dal As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL()
		Dim dr As Common.DbDataReader = Nothing
		Dim li As New List(Of RemessaIntegracaoVO)
		Try
			' Nmtabela and NmCampoChave are passed ByVal, unlike the ByRef receipt values, so the
			' data layer cannot reassign the caller's variables for them.
			dr = dal._consultarRemesa(BDados, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora, CdTipoKardex, Nmtabela, NmCampoChave)

			While dr.Read()

				Dim RemessaIntegracaoVO As New RemessaIntegracaoVO
				With RemessaIntegracaoVO
					If (dr("ID") IsNot DBNull.Value) Then .ID = dr("ID") Else .ID = Nothing
					' TABELA falls back to the literal 0, while CAMPOCHAVE and CHAVE fall back to
					' String.Empty.
					If (dr("TABELA") IsNot DBNull.Value) Then .Tabela = dr("TABELA") Else .Tabela = 0
					If (dr("CAMPOCHAVE") IsNot DBNull.Value) Then .CampoChave = dr("CAMPOCHAVE") Else .CampoChave = String.Empty
					If (dr("CHAVE") IsNot DBNull.Value) Then .Chave = dr("CHAVE") Else .Chave = String.Empty
					If (dr("DATA") IsNot DBNull.Value) Then .Data = dr("DATA") Else .Data = Nothing
					If (dr("CODLOTE") IsNot DBNull.Value) Then .CodLote = dr("CODLOTE") Else .CodLote = Nothing
				End With
				li.Add(RemessaIntegracaoVO)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			If dr IsNot Nothing Then
				dr.Close()
			End If
		End Try
		Return li
	End Function

#End Region

	''' <summary>
	''' This insert and the ones below write through the connection and transaction the caller
	''' supplies, not through BDados. Committing or rolling back FbTransacao is up to the caller,
	''' and this class never opens or closes FbConexao.
	''' </summary>
	Friend Sub _incluirVendaIntegracao(ByRef FbConexao As FbConnection, ByRef FbTransacao As FbTransaction, ByVal dal As IVenda, ByVal VendaIntegracaoVO As VendaIntegracaoVO)
		' The data layer object comes from the caller rather than from FabricaDeDados, so the
		' caller decides which IVenda implementation writes the row and on which connection.
		dal._incluir(FbConexao, FbTransacao, VendaIntegracaoVO)
	End Sub

	''' <summary>
	''' Builds the remittance record from the given values, with CodLote always 0.
	''' </summary>
	Friend Sub _incluirRemessaIntegracao(ByRef FbConexao As FbConnection, ByRef FbTransacao As FbTransaction, ByVal dal As IRemessa, ByVal ID As Integer, ByVal Tabela As String, ByVal CampoChave As String, ByVal Chave As String, ByVal Data As Date)
		' A new VO for each call. Only the six fields set below are filled before the insert.
		Dim RemessaIntegracaoVO As New RemessaIntegracaoVO
		With RemessaIntegracaoVO
			.ID = ID
			.Tabela = Tabela
			.CampoChave = CampoChave
			.Chave = Chave
			.Data = Data
			.CodLote = 0
		End With
		dal._incluir(FbConexao, FbTransacao, RemessaIntegracaoVO)
	End Sub

	''' <summary>
	''' Same pass-through as _incluirVendaIntegracao, for a cash movement row. The VO is inserted as
	''' given, with nothing added or checked here.
	''' </summary>
	Friend Sub _incluirCaixaVendaIntegracao(ByRef FbConexao As FbConnection, ByRef FbTransacao As FbTransaction, ByVal dal As ICaixaVenda, ByVal CaixaVendaIntegracaoVO As CaixaVendaIntegracaoVO)
		dal._incluir(FbConexao, FbTransacao, CaixaVendaIntegracaoVO)
	End Sub

	''' <summary>
	''' Inserts a card row through the caller's ICartao, connection and transaction, without
	''' touching BDados.
	''' </summary>
	Friend Sub _incluirCartaoIntegracao(ByRef FbConexao As FbConnection, ByRef FbTransacao As FbTransaction, ByVal dal As ICartao, ByVal CartaoIntegracaoVO As CartaoIntegracaoVO)
		dal._incluir(FbConexao, FbTransacao, CartaoIntegracaoVO)
	End Sub

	''' <summary>
	''' Inserts a receivable row the same way, and the VO reaches the data layer unchanged.
	''' </summary>
	Friend Sub _incluirAReceberEnviaIntegracao(ByRef FbConexao As FbConnection, ByRef FbTransacao As FbTransaction, ByVal dal As IAReceberEnvia, ByVal AReceberEnviaIntegracaoVO As AReceberEnviaIntegracaoVO)
		dal._incluir(FbConexao, FbTransacao, AReceberEnviaIntegracaoVO)
	End Sub

	''' <summary>
	''' Inserts a daily closing row through the caller's IReducaoZ, inside the caller's transaction.
	''' </summary>
	Friend Sub _incluirReducaoZIntegracao(ByRef FbConexao As FbConnection, ByRef FbTransacao As FbTransaction, ByVal dal As IReducaoZ, ByVal ReducaoZIntegracaoVO As ReducaoZIntegracaoVO)
		dal._incluir(FbConexao, FbTransacao, ReducaoZIntegracaoVO)
	End Sub

	''' <summary>
	''' Inserts a tax-rate row of the closing. The caller's transaction decides whether it is kept.
	''' </summary>
	Friend Sub _incluirReducaoZAliqIntegracao(ByRef FbConexao As FbConnection, ByRef FbTransacao As FbTransaction, ByVal dal As IReducaoZAliq, ByVal ReducaoZAliqIntegracaoVO As ReducaoZAliqIntegracaoVO)
		dal._incluir(FbConexao, FbTransacao, ReducaoZAliqIntegracaoVO)
	End Sub

	''' <summary>
	''' Inserts a payment row of the closing. A failure propagates to the caller, who owns the
	''' transaction.
	''' </summary>
	Friend Sub _incluirReducaoZPgtosIntegracao(ByRef FbConexao As FbConnection, ByRef FbTransacao As FbTransaction, ByVal dal As IReducaoZPgtos, ByVal ReducaoZPgtosIntegracaoVO As ReducaoZPgtosIntegracaoVO)
		dal._incluir(FbConexao, FbTransacao, ReducaoZPgtosIntegracaoVO)
	End Sub

	''' <summary>
	''' This reader and the identifier readers below make a single data layer call on BDados and
	''' expect the connection to be open. ConsultarIdentificadorDaRemessa is the public wrapper that
	''' opens and closes it.
	''' </summary>
	Friend Function _consultarIdentificadorDaVenda() As Integer
		Dim dal As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL()

		Return dal._consultarIdentificadorDaVenda(BDados)
	End Function

	''' <summary>
	''' Same single call, for the cash movement identifier. Like _consultarIdentificadorDaVenda, it
	''' needs the connection to be open.
	''' </summary>
	Friend Function _consultarIdentificadorDaCaixaVenda() As Integer
		Dim dal As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL()

		Return dal._consultarIdentificadorDaCaixaVenda(BDados)
	End Function

	''' <summary>
	''' Same pattern, for the card identifier, on the caller's open BDados.
	''' </summary>
	Friend Function _consultarIdentificadorDaCartao() As Integer
		Dim dal As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL()

		Return dal._consultarIdentificadorDaCartao(BDados)
	End Function

	''' <summary>
	''' The data layer member called here is spelled _consultarIdentificadorDaReceverAEnviar, so
	''' renaming either side has to keep this call in step.
	''' </summary>
	Friend Function _consultarIdentificadorDaReceberAEnviar() As Integer
		Dim dal As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL()

		Return dal._consultarIdentificadorDaReceverAEnviar(BDados)
	End Function

	''' <summary>
	''' Same pattern, for the tax-rate rows of the closing.
	''' </summary>
	Friend Function _consultarIdentificadorDaReducaoZAliq() As Integer
		Dim dal As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL()

		Return dal._consultarIdentificadorDaReducaoZAliq(BDados)
	End Function

	''' <summary>
	''' Same pattern, for the payment rows of the closing.
	''' </summary>
	Friend Function _consultarIdentificadorDaReducaoZPgto() As Integer
		Dim dal As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL()

		Return dal._consultarIdentificadorDaReducaoZPgto(BDados)
	End Function

	''' <summary>
	''' Same pattern, for the daily closing itself.
	''' </summary>
	Friend Function _consultarIdentificadorDaReducaoZ() As Integer
		Dim dal As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL()

		Return dal._consultarIdentificadorDaReducaoZ(BDados)
	End Function

	''' <summary>
	''' Called by the public ConsultarIdentificadorDaRemessa, which opens BDados around it. Other
	''' callers must open the connection themselves.
	''' </summary>
	Friend Function _consultarIdentificadorDaRemessa() As Integer
		Dim dal As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL()

		Return dal._consultarIdentificadorDaRemessa(BDados)
	End Function
#End Region
#End Region
#End Region

	''' <summary>
	''' Maps an operation name to one of the user's receipt permission flags. The name must match
	''' one of the cases, including the spelling "Impremir". Any other string throws instead of
	''' returning False, so a misspelled name shows up as an exception rather than a silent denial.
	''' </summary>
	Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
		' Starts False, but every accepted name overwrites it and every other name throws, so this
		' initial value is never returned. Example: "Alterar" returns whatever FlMCupomFiscalA
		' converts to, while "Salvar" throws.
		Dim IcPermitido As Boolean = False
		' The user is loaded through BDados on every check. This is why every public caller opens
		' the connection before checking.
		Dim Usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
		Select Case dsMetodo
			Case "Consultar"
				' CBool follows VB conversion rules: a numeric flag is True when nonzero, and a
				' value it cannot convert throws InvalidCastException.
				IcPermitido = CBool(Usuario.FlMCupomFiscalC)
			Case "Incluir"
				' The Incluir, Alterar and Excluir flags go through the same CBool conversion as
				' the Consultar flag above.
				IcPermitido = CBool(Usuario.FlMCupomFiscalI)
			Case "Alterar"
				IcPermitido = CBool(Usuario.FlMCupomFiscalA)
			Case "Excluir"
				IcPermitido = CBool(Usuario.FlMCupomFiscalE)
			Case "Impremir"
				' Always allowed, without looking at any flag.
				IcPermitido = True
			Case Else
				' The rejected name is placed in the message through String.Format, so the
				' exception shows which operation name did not match.
				Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
		End Select
		Return IcPermitido
	End Function

#Region "Metodo criado para zerar a cooperativa 2019"
    ''' <summary>
    ''' Opens BDados, passes NoNota to _desvincularCupomFiscal and closes the connection again. No
    ''' TransactionScope is involved, so the call runs directly on the connection.
    ''' </summary>
    Public Sub AlterarStatusParaDenegadaDaNfeNoBanco(ByVal NoNota As Integer)
        ' Made before the Try, so a failure in FabricarCupomFiscalDAL skips Finally and leaves
        ' BDados untouched.
        Dim dal As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL()
        Try
            ' Opened first so the permission lookup can load the user. The same opening then
            ' carries the data layer call.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' No check is made on NoNota here, so zero or a negative number is passed on as it is.
            dal._desvincularCupomFiscal(BDados, NoNota)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Opens BDados for the call. The return value is computed before Finally closes the
    ''' connection.
    ''' </summary>
    Public Function ConsultarIdentificadorDaRemessa() As Integer
        Try
            BDados.AbrirConexao()
            ' The value comes from _consultarIdentificadorDaRemessa on the connection opened just
            ' above.
            Return _consultarIdentificadorDaRemessa()
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection on both success and failure.
            BDados.FecharConexao()
        End Try
    End Function
#End Region

End Class
