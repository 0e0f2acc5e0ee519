' Business layer for card brand records: it checks permission, manages the BancoDeDados connection
' and transactions, and hands data access to an IBandeiraCartaoDAL obtained from FabricaDeDados.
' Most public methods follow the same pattern. They open the connection and call _acessoPermitido.
' Then they either map the DAL's reader rows into BandeiraCartaoBO objects, or give each BO the
' shared BDados and call its own _salvar, _incluir, _alterar or _excluir. The Friend methods
' _consultar, _obter and _existeExtratoEletronicoParaBandeira use the same BDados but never open
' or close it, so the caller owns the connection's lifetime. Salvar and Excluir wrap their writes
' in a RequiresNew TransactionScope, so a batch is kept whole or rolled back whole.
Option Explicit On
Option Strict On
Option Infer On
Imports System
Imports System.Transactions

''' <summary>
''' Every instance needs a BancoDeDados and the caller's UsuarioVO. Both are fixed at construction
''' and exposed read-only.
''' </summary>
Public Class BandeiraCartaoBP
	''' <summary>
	''' Connection wrapper used by every method. It is also handed to each BandeiraCartaoBO built or
	''' saved here, so those objects work through this same instance.
	''' </summary>
	Private Shadows _BDados As BancoDeDados
	''' <summary>
	''' Caller identity passed to Contexto._obterUsuario on every permission check.
	''' </summary>
	Private _usuarioVO As Comum.UsuarioVO
#Region "Construtores da Classe de Negocios"
    ''' <summary>
    ''' Always throws ContrutorBPSemModuloException, so callers must use an overload that supplies a
    ''' module or an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe BandeiraCartaoBP sem informar o módulo do Sistema")
	End Sub
	''' <summary>
	''' Builds a BancoDeDados for the given module, and each case passes the same enum value
	''' straight through. A module value outside these cases leaves _BDados as Nothing. The ByRef
	''' parameters are only read here.
	''' </summary>
	Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
		Select Case NoModuloSistema
			Case Comum.Enumerador.ModuloSistema.Bancario
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Bancario)
			Case Comum.Enumerador.ModuloSistema.CTe
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTe)
			Case Comum.Enumerador.ModuloSistema.ContaPagarPagar
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ContaPagarPagar)
			Case Comum.Enumerador.ModuloSistema.Contabil
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Contabil)
			Case Comum.Enumerador.ModuloSistema.ContaReceber
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ContaReceber)
			Case Comum.Enumerador.ModuloSistema.Fiscal
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fiscal)
			Case Comum.Enumerador.ModuloSistema.Cotacao
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Cotacao)
			Case Comum.Enumerador.ModuloSistema.Compra
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Compra)
			Case Comum.Enumerador.ModuloSistema.Estoque
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Estoque)
			Case Comum.Enumerador.ModuloSistema.PDV
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PDV)
			Case Comum.Enumerador.ModuloSistema.OFX
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.OFX)

		End Select
		_usuarioVO = UsuarioVO

	End Sub
	''' <summary>
	''' Lets code in the same assembly build the class on a BancoDeDados it already holds. The
	''' Friend methods below then run on a connection whose opening and closing that code controls.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
		_BDados = BDados
		_usuarioVO = UsuarioVO
	End Sub
#End Region
#Region "Propriedades Modulo"
	''' <summary>
	''' Returns the same BancoDeDados instance the methods use, so anything done to it outside this
	''' class affects their connection state.
	''' </summary>
	Public ReadOnly Property BDados() As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property
    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property
    Public Event AndamentoBandeiraCartao(DsAndamento As String)
#End Region
	''' <summary>
	''' Procedimento responsável por Consultar um ojeto do tipo <see cref="BandeiraCartaoBO">
	''' </see></summary>
	''' <param name="CdBandeiraCartao">
	''' Descrição do parâmetro de BandeiraCartao.CdBandeiraCartao
	''' </param>
	''' <param name="CdPessoaUsuaria">
	''' Descrição do parâmetro de BandeiraCartao.CdPessoaUsuaria
	''' </param>
	''' <param name="NmBandeiraCartao">
	''' Descrição do parâmetro de BandeiraCartao.NmBandeiraCartao
	''' </param>
	''' <param name="NoTipoBandeiraCartao">
	''' Descrição do parâmetro de BandeiraCartao.NoTipoBandeiraCartao
	''' </param><remarks></remarks>
    Public Function Consultar(Optional ByVal CdBandeiraCartao As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NmBandeiraCartao As String = "", Optional ByVal NoTipoBandeiraCartao As Integer = Nothing, Optional ByVal CdAdministradoraCartao As Integer = Nothing) As List(Of BandeiraCartaoBO)
        ' Opens the connection, checks permission, then reads every row the DAL returns and builds
        ' one BandeiraCartaoBO per row, bound to BDados. An omitted Integer filter arrives as 0,
        ' because Nothing for an Integer is 0, and the name filter arrives as an empty string; how
        ' the DAL treats those values is up to it. No rows gives an empty list, never Nothing.
        Dim oBandeiraCartaoDAL As IBandeiraCartaoDAL = FabricaDeDados.FabricarBandeiraCartaoDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim alResultado As New List(Of BandeiraCartaoBO)
        Try
            ' Opened before the permission check because _acessoPermitido loads the user through
            ' BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' The reader stays open while the loop runs and is closed in Finally, including when a
            ' cast inside the loop throws.
            dr = oBandeiraCartaoDAL._consultar(BDados, CdBandeiraCartao, CdPessoaUsuaria, NmBandeiraCartao, NoTipoBandeiraCartao, CdAdministradoraCartao)
            Do While dr.Read

                Dim oBandeiraCartao As BandeiraCartaoBO = New BandeiraCartaoBO(BDados)
                With oBandeiraCartao
                    ' Each column follows one pattern: DBNull becomes 0, False or String.Empty.
                    ' For example, a NULL Qt_Parcelas and a stored 0 both give QtParcelas = 0.
                    ' Every column named here must be present in the DAL result set, or the
                    ' reader's name indexer throws.
                    If Not dr("Cd_AdministradoraCartao") Is DBNull.Value Then
                        .CdAdministradoraCartao = CType(dr("Cd_AdministradoraCartao"), System.Int32)
                    Else
                        .CdAdministradoraCartao = 0
                    End If
                    If Not dr("Cd_BandeiraCartao") Is DBNull.Value Then
                        .CdBandeiraCartao = CType(dr("Cd_BandeiraCartao"), System.Int32)
                    Else
                        .CdBandeiraCartao = 0
                    End If
                    If Not dr("Cd_ConPag") Is DBNull.Value Then
                        .CdConPag = CType(dr("Cd_ConPag"), System.Int32)
                    Else
                        .CdConPag = 0
                    End If
                    If Not dr("Cd_ContaGerencialAFaturar") Is DBNull.Value Then
                        .CdContaGerencialAFaturar = CType(dr("Cd_ContaGerencialAFaturar"), System.Int32)
                    Else
                        .CdContaGerencialAFaturar = 0
                    End If
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), System.Int32)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(dr("Ic_Sincronizado"), System.Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not dr("Nm_BandeiraCartao") Is DBNull.Value Then
                        .NmBandeiraCartao = CType(dr("Nm_BandeiraCartao"), System.String)
                    Else
                        .NmBandeiraCartao = String.Empty
                    End If
                    If Not dr("No_TipoBandeiraCartao") Is DBNull.Value Then
                        .NoTipoBandeiraCartao = CType(dr("No_TipoBandeiraCartao"), System.Int32)
                    Else
                        .NoTipoBandeiraCartao = 0
                    End If
                    If Not dr("Qt_Parcelas") Is DBNull.Value Then
                        .QtParcelas = CType(dr("Qt_Parcelas"), System.Int32)
                    Else
                        .QtParcelas = 0
                    End If
                    If Not dr("Qt_PrazoRecebimento") Is DBNull.Value Then
                        .QtPrazoRecebimento = CType(dr("Qt_PrazoRecebimento"), System.Int32)
                    Else
                        .QtPrazoRecebimento = 0
                    End If
                    If Not dr("Tx_Administracao") Is DBNull.Value Then
                        .TxAdministracao = CType(dr("Tx_Administracao"), System.Decimal)
                    Else
                        ' CType(Nothing, Decimal) is 0D, the same value Obter gets by assigning a
                        ' plain Nothing.
                        .TxAdministracao = CType(Nothing, System.Decimal)
                    End If
                    If Not dr("Ds_TipoBandeiraCartao") Is DBNull.Value Then
                        .DsTipoBandeiraCartao = CType(dr("Ds_TipoBandeiraCartao"), System.String)
                    Else
                        .DsTipoBandeiraCartao = String.Empty
                    End If
                    If Not dr("Nm_Pessoa") Is DBNull.Value Then
                        .NmPessoa = CType(dr("Nm_Pessoa"), System.String)
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If Not dr("Nm_Fantasia") Is DBNull.Value Then
                        .NmFantasia = CType(dr("Nm_Fantasia"), System.String)
                    Else
                        .NmFantasia = String.Empty
                    End If
                    If Not dr("No_TipoBandeiraNfe") Is DBNull.Value Then
                        .NoTipoBandeiraNfe = CType(dr("No_TipoBandeiraNfe"), System.Int32)
                    Else
                        .NoTipoBandeiraNfe = 0
                    End If
                    If Not dr("No_BandeiraNaConciliadoraCartao") Is DBNull.Value Then
                        .NoBandeiraNaConciliadoraCartao = CType(dr("No_BandeiraNaConciliadoraCartao"), System.Int32)
                    Else
                        .NoBandeiraNaConciliadoraCartao = 0
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(dr("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ' Rows are added in the order the reader yields them; no sorting or duplicate
                ' check happens here.
                alResultado.Add(oBandeiraCartao)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on error, so the connection is released even when the permission
            ' check or a conversion throws. The reader is closed only if the DAL returned one.
            BDados.FecharConexao()
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

        Return alResultado

    End Function
	''' <summary>
	''' Returns the BandeiraCartaoBO matching CdBandeiraCartao and CdPessoaUsuaria, or Nothing when
	''' the DAL yields no row. The column mapping is the same as in Consultar.
	''' </summary>
	Public Function Obter(ByRef CdBandeiraCartao As Integer, ByRef CdPessoaUsuaria As Integer) As BandeiraCartaoBO
        ' Comparing an Integer with Nothing tests for 0, so a code of 0 throws a plain Exception
        ' before any connection is opened. CdPessoaUsuaria is not checked.
        If CdBandeiraCartao = Nothing Then
            Throw New Exception("Erro na consulta da BandeiraCartao, não foi informado o código para pesquisa")
        End If
		Dim oBandeiraCartaoDAL As IBandeiraCartaoDAL = FabricaDeDados.FabricarBandeiraCartaoDAL()
		Dim dr As System.Data.Common.DbDataReader = Nothing
		Dim BandeiraCartaoRetorno As BandeiraCartaoBO = Nothing
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            dr = oBandeiraCartaoDAL._obter(BDados, CdBandeiraCartao, CdPessoaUsuaria)
            ' An If rather than a loop, so only the first row is read and any further rows are
            ' ignored.
            If dr.Read Then
                Dim oBandeiraCartao As New BandeiraCartaoBO(BDados)
				With oBandeiraCartao
					If Not dr("Cd_AdministradoraCartao") Is DBNull.Value Then
						.CdAdministradoraCartao = CType(dr("Cd_AdministradoraCartao"), System.Int32)
					Else
						.CdAdministradoraCartao = 0
					End If
					If Not dr("Cd_BandeiraCartao") Is DBNull.Value Then
						.CdBandeiraCartao = CType(dr("Cd_BandeiraCartao"), System.Int32)
					Else
						.CdBandeiraCartao = 0
					End If
					If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
						.CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), System.Int32)
					Else
						.CdPessoaUsuaria = 0
					End If
					If Not dr("Cd_ConPag") Is DBNull.Value Then
						.CdConPag = CType(dr("Cd_ConPag"), System.Int32)
					Else
						.CdConPag = 0
					End If
					If Not dr("Cd_ContaGerencialAFaturar") Is DBNull.Value Then
						.CdContaGerencialAFaturar = CType(dr("Cd_ContaGerencialAFaturar"), System.Int32)
					Else
						.CdContaGerencialAFaturar = 0
					End If
					If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
						.CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), System.Int32)
					Else
						.CdPessoaUsuaria = 0
					End If
					If Not dr("Ic_Sincronizado") Is DBNull.Value Then
						.IcSincronizado = CType(dr("Ic_Sincronizado"), System.Boolean)
					Else
						.IcSincronizado = False
					End If
					If Not dr("Nm_BandeiraCartao") Is DBNull.Value Then
						.NmBandeiraCartao = CType(dr("Nm_BandeiraCartao"), System.String)
					Else
						.NmBandeiraCartao = String.Empty
					End If
					If Not dr("No_TipoBandeiraCartao") Is DBNull.Value Then
						.NoTipoBandeiraCartao = CType(dr("No_TipoBandeiraCartao"), System.Int32)
					Else
						.NoTipoBandeiraCartao = 0
					End If
					If Not dr("Qt_Parcelas") Is DBNull.Value Then
						.QtParcelas = CType(dr("Qt_Parcelas"), System.Int32)
					Else
						.QtParcelas = 0
					End If
					If Not dr("Qt_PrazoRecebimento") Is DBNull.Value Then
						.QtPrazoRecebimento = CType(dr("Qt_PrazoRecebimento"), System.Int32)
					Else
						.QtPrazoRecebimento = 0
					End If
					If Not dr("Tx_Administracao") Is DBNull.Value Then
						.TxAdministracao = CType(dr("Tx_Administracao"), System.Decimal)
					Else
						' Assigning Nothing to a Decimal gives 0D, so a NULL rate and a stored
						' zero rate look the same.
						.TxAdministracao = Nothing
					End If
					If Not dr("Ds_TipoBandeiraCartao") Is DBNull.Value Then
						.DsTipoBandeiraCartao = CType(dr("Ds_TipoBandeiraCartao"), System.String)
					Else
						.DsTipoBandeiraCartao = String.Empty
					End If
					If Not dr("Nm_Pessoa") Is DBNull.Value Then
						.NmPessoa = CType(dr("Nm_Pessoa"), System.String)
					Else
						.NmPessoa = String.Empty
					End If
					If Not dr("Nm_Fantasia") Is DBNull.Value Then
						.NmFantasia = CType(dr("Nm_Fantasia"), System.String)
					Else
						.NmFantasia = String.Empty
					End If
                    If Not dr("No_TipoBandeiraNfe") Is DBNull.Value Then
                        .NoTipoBandeiraNfe = CType(dr("No_TipoBandeiraNfe"), Int32)
                    Else
                        .NoTipoBandeiraNfe = 0
                    End If
                    If Not dr("No_BandeiraNaConciliadoraCartao") Is DBNull.Value Then
                        .NoBandeiraNaConciliadoraCartao = CType(dr("No_BandeiraNaConciliadoraCartao"), Int32)
                    Else
                        .NoBandeiraNaConciliadoraCartao = 0
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(dr("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                BandeiraCartaoRetorno = oBandeiraCartao
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not dr Is Nothing Then
                dr.Close()
            End If

        End Try

        ' Still Nothing when no row matched, so callers must test for Nothing before using the
        ' result.
        Return BandeiraCartaoRetorno

    End Function
    ''' <summary>
    ''' Same row mapping as Consultar, but it neither opens nor closes BDados, so it works on
    ''' whatever connection or transaction the caller has set up. It always passes 0 as the
    ''' CdAdministradoraCartao argument of the DAL call.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdBandeiraCartao As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NmBandeiraCartao As String = "", Optional ByVal NoTipoBandeiraCartao As Integer = Nothing) As List(Of BandeiraCartaoBO)
        Dim oBandeiraCartaoDAL As IBandeiraCartaoDAL = FabricaDeDados.FabricarBandeiraCartaoDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim alResultado As New List(Of BandeiraCartaoBO)
        Try
            ' The permission check still runs and uses BDados in whatever state the caller left
            ' it.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' The reader comes from BDados as the caller left it. If the connection is not usable,
            ' the DAL call is where the error arises.
            dr = oBandeiraCartaoDAL._consultar(BDados, CdBandeiraCartao, CdPessoaUsuaria, NmBandeiraCartao, NoTipoBandeiraCartao, 0)
            Do While dr.Read

                Dim oBandeiraCartao As New BandeiraCartaoBO(BDados)
                With oBandeiraCartao
                    If Not dr("Cd_AdministradoraCartao") Is DBNull.Value Then
                        .CdAdministradoraCartao = CType(dr("Cd_AdministradoraCartao"), System.Int32)
                    Else
                        .CdAdministradoraCartao = 0
                    End If
                    If Not dr("Cd_BandeiraCartao") Is DBNull.Value Then
                        .CdBandeiraCartao = CType(dr("Cd_BandeiraCartao"), System.Int32)
                    Else
                        .CdBandeiraCartao = 0
                    End If
                    If Not dr("Cd_ConPag") Is DBNull.Value Then
                        .CdConPag = CType(dr("Cd_ConPag"), System.Int32)
                    Else
                        .CdConPag = 0
                    End If
                    If Not dr("Cd_ContaGerencialAFaturar") Is DBNull.Value Then
                        .CdContaGerencialAFaturar = CType(dr("Cd_ContaGerencialAFaturar"), System.Int32)
                    Else
                        .CdContaGerencialAFaturar = 0
                    End If
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), System.Int32)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(dr("Ic_Sincronizado"), System.Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not dr("Nm_BandeiraCartao") Is DBNull.Value Then
                        .NmBandeiraCartao = CType(dr("Nm_BandeiraCartao"), System.String)
                    Else
                        .NmBandeiraCartao = String.Empty
                    End If
                    If Not dr("No_TipoBandeiraCartao") Is DBNull.Value Then
                        .NoTipoBandeiraCartao = CType(dr("No_TipoBandeiraCartao"), System.Int32)
                    Else
                        .NoTipoBandeiraCartao = 0
                    End If
                    If Not dr("Qt_Parcelas") Is DBNull.Value Then
                        .QtParcelas = CType(dr("Qt_Parcelas"), System.Int32)
                    Else
                        .QtParcelas = 0
                    End If
                    If Not dr("Qt_PrazoRecebimento") Is DBNull.Value Then
                        .QtPrazoRecebimento = CType(dr("Qt_PrazoRecebimento"), System.Int32)
                    Else
                        .QtPrazoRecebimento = 0
                    End If
                    If Not dr("Tx_Administracao") Is DBNull.Value Then
                        .TxAdministracao = CType(dr("Tx_Administracao"), System.Decimal)
                    Else
                        .TxAdministracao = Nothing
                    End If
                    If Not dr("Ds_TipoBandeiraCartao") Is DBNull.Value Then
                        .DsTipoBandeiraCartao = CType(dr("Ds_TipoBandeiraCartao"), System.String)
                    Else
                        .DsTipoBandeiraCartao = String.Empty
                    End If
                    If Not dr("Nm_Pessoa") Is DBNull.Value Then
                        .NmPessoa = CType(dr("Nm_Pessoa"), System.String)
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If Not dr("Nm_Fantasia") Is DBNull.Value Then
                        .NmFantasia = CType(dr("Nm_Fantasia"), System.String)
                    Else
                        .NmFantasia = String.Empty
                    End If
                    If Not dr("No_TipoBandeiraNfe") Is DBNull.Value Then
                        .NoTipoBandeiraNfe = CType(dr("No_TipoBandeiraNfe"), Int32)
                    Else
                        .NoTipoBandeiraNfe = 0
                    End If
                    If Not dr("No_BandeiraNaConciliadoraCartao") Is DBNull.Value Then
                        .NoBandeiraNaConciliadoraCartao = CType(dr("No_BandeiraNaConciliadoraCartao"), Int32)
                    Else
                        .NoBandeiraNaConciliadoraCartao = 0
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(dr("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = 0
                    End If
                End With


                alResultado.Add(oBandeiraCartao)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed. The connection is left as the caller left it, so several
            ' Friend calls can share one open connection.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

        Return alResultado

    End Function
	''' <summary>
	''' Friend counterpart of Obter. It uses the same 0 check on CdBandeiraCartao and the same
	''' single-row mapping, but does no connection handling.
	''' </summary>
	Friend Function _obter(ByRef CdBandeiraCartao As Integer, ByVal CdPessoaUsuaria As Integer) As BandeiraCartaoBO
        If CdBandeiraCartao = Nothing Then
            Throw New Exception("Erro na consulta da BandeiraCartao, não foi informado o código para pesquisa")
        End If
		Dim oBandeiraCartaoDAL As IBandeiraCartaoDAL = FabricaDeDados.FabricarBandeiraCartaoDAL()
		Dim dr As System.Data.Common.DbDataReader = Nothing
		Dim BandeiraCartaoRetorno As BandeiraCartaoBO = Nothing
		Try
			If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            dr = oBandeiraCartaoDAL._obter(BDados, CdBandeiraCartao, CdPessoaUsuaria)
            ' Reads at most one row. The result stays Nothing when none is found, exactly as in
            ' Obter.
            If dr.Read Then
                Dim oBandeiraCartao As New BandeiraCartaoBO(BDados)
				With oBandeiraCartao
					If Not dr("Cd_AdministradoraCartao") Is DBNull.Value Then
						.CdAdministradoraCartao = CType(dr("Cd_AdministradoraCartao"), System.Int32)
					Else
						.CdAdministradoraCartao = 0
					End If
					If Not dr("Cd_BandeiraCartao") Is DBNull.Value Then
						.CdBandeiraCartao = CType(dr("Cd_BandeiraCartao"), System.Int32)
					Else
						.CdBandeiraCartao = 0
					End If
					If Not dr("Cd_ConPag") Is DBNull.Value Then
						.CdConPag = CType(dr("Cd_ConPag"), System.Int32)
					Else
						.CdConPag = 0
					End If
					If Not dr("Cd_ContaGerencialAFaturar") Is DBNull.Value Then
						.CdContaGerencialAFaturar = CType(dr("Cd_ContaGerencialAFaturar"), System.Int32)
					Else
						.CdContaGerencialAFaturar = 0
					End If
					If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
						.CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), System.Int32)
					Else
						.CdPessoaUsuaria = 0
					End If
					If Not dr("Ic_Sincronizado") Is DBNull.Value Then
						.IcSincronizado = CType(dr("Ic_Sincronizado"), System.Boolean)
					Else
						.IcSincronizado = False
					End If
					If Not dr("Nm_BandeiraCartao") Is DBNull.Value Then
						.NmBandeiraCartao = CType(dr("Nm_BandeiraCartao"), System.String)
					Else
						.NmBandeiraCartao = String.Empty
					End If
					If Not dr("No_TipoBandeiraCartao") Is DBNull.Value Then
						.NoTipoBandeiraCartao = CType(dr("No_TipoBandeiraCartao"), System.Int32)
					Else
						.NoTipoBandeiraCartao = 0
					End If
					If Not dr("Qt_Parcelas") Is DBNull.Value Then
						.QtParcelas = CType(dr("Qt_Parcelas"), System.Int32)
					Else
						.QtParcelas = 0
					End If
					If Not dr("Qt_PrazoRecebimento") Is DBNull.Value Then
						.QtPrazoRecebimento = CType(dr("Qt_PrazoRecebimento"), System.Int32)
					Else
						.QtPrazoRecebimento = 0
					End If
					If Not dr("Tx_Administracao") Is DBNull.Value Then
						.TxAdministracao = CType(dr("Tx_Administracao"), System.Decimal)
					Else
						.TxAdministracao = Nothing
					End If
					If Not dr("Ds_TipoBandeiraCartao") Is DBNull.Value Then
						.DsTipoBandeiraCartao = CType(dr("Ds_TipoBandeiraCartao"), System.String)
					Else
						.DsTipoBandeiraCartao = String.Empty
					End If
					If Not dr("Nm_Pessoa") Is DBNull.Value Then
						.NmPessoa = CType(dr("Nm_Pessoa"), System.String)
					Else
						.NmPessoa = String.Empty
					End If
					If Not dr("Nm_Fantasia") Is DBNull.Value Then
						.NmFantasia = CType(dr("Nm_Fantasia"), System.String)
					Else
						.NmFantasia = String.Empty
					End If
                    If Not dr("No_TipoBandeiraNfe") Is DBNull.Value Then
                        .NoTipoBandeiraNfe = CType(dr("No_TipoBandeiraNfe"), Int32)
                    Else
                        .NoTipoBandeiraNfe = 0
                    End If
                    If Not dr("No_BandeiraNaConciliadoraCartao") Is DBNull.Value Then
                        .NoBandeiraNaConciliadoraCartao = CType(dr("No_BandeiraNaConciliadoraCartao"), Int32)
                    Else
                        .NoBandeiraNaConciliadoraCartao = 0
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(dr("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = 0
                    End If

                End With


                BandeiraCartaoRetorno = oBandeiraCartao
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is released; the caller still owns the open connection.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

        Return BandeiraCartaoRetorno

    End Function
    ''' <summary>
    ''' Procedimento responsável por Salvar um lista de objetos do tipo <see cref="BandeiraCartaoBO">
    ''' </see></summary>
    ''' <param name="BandeiraCartaoBO">
    ''' Objeto de negocios do tipo BandeiraCartaoBO
    ''' </param>
    ''' <remarks></remarks>
	Public Sub Salvar(ByRef BandeiraCartaoBO As List(Of BandeiraCartaoBO))
		' Saves, in one transaction, every item whose FoiAtualizado is True. Items not marked as
		' updated are skipped, and an empty list commits a scope with no writes.
		Try

			' This first open serves only the permission check, which reads the user through
			' BDados.
			BDados.AbrirConexao()
			If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

			' Closed again before the scope begins, so that the open inside the scope happens
			' while the new transaction is ambient. That is when ADO.NET connections enlist.
			Me.BDados.FecharConexao()
			' RequiresNew starts a transaction apart from any ambient one. These saves neither
			' join nor wait on a caller's own scope, and that scope's outcome does not undo them.
			Using Controle As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()

				For Each oBandeiraCartao In BandeiraCartaoBO
					If oBandeiraCartao.FoiAtualizado Then
						' Rebinds each BO to this class's BDados before _salvar, so every write
						' goes through the connection opened inside the scope rather than the one
						' the BO was created with.
						oBandeiraCartao.DefinirBDados(BDados)
						oBandeiraCartao._salvar()
					End If
				Next

				' Reached only if every _salvar succeeded. If any one throws, Complete is skipped
				' and disposing the scope rolls back the items already written.
				Controle.Complete()
			End Using

		Catch ex As Exception
			Throw ex
		Finally
			' Closes the connection on both paths. By this point the Using block has already
			' disposed the scope, committing or rolling back.
			BDados.FecharConexao()
		End Try

	End Sub
    ''' <summary>
    ''' Procedimento responsável por Salvar um objeto do tipo <see cref="BandeiraCartaoBO">
    ''' </see></summary>
    ''' <param name="BandeiraCartaoBO">
    ''' Objeto de negocios do tipo BandeiraCartaoBO
    ''' </param>
    ''' <remarks></remarks>
	Public Sub Salvar(ByRef BandeiraCartaoBO As BandeiraCartaoBO)
		' Same close-then-reopen sequence and RequiresNew scope as the list overload, for a single
		' object. There is no FoiAtualizado test, so the object is always passed to _salvar.
		Try

			BDados.AbrirConexao()
			If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

			Me.BDados.FecharConexao()
			Using Controle As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()

				BandeiraCartaoBO.DefinirBDados(BDados)
				BandeiraCartaoBO._salvar()

				' If _salvar throws, this line is skipped and the scope's disposal discards the
				' write.
				Controle.Complete()
			End Using

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try

	End Sub
    ''' <summary>
    ''' Returns a fresh BandeiraCartaoBO bound to BDados after an "Incluir" permission check. The
    ''' connection is opened only for that check. Finally closes it after the return value is built,
    ''' so the BDados the new object holds is closed again when the call returns.
    ''' </summary>
    Public Function Novo() As BandeiraCartaoBO
        Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

			Return New BandeiraCartaoBO(BDados)
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
    End Function
    ''' <summary>
    ''' Procedimento responsável por Incluir um objeto do tipo <see cref="BandeiraCartaoBO">
    ''' </see></summary>
    ''' <param name="BandeiraCartao">
    ''' Objeto de negocios do tipo BandeiraCartaoBO
    ''' </param>
    ''' <remarks></remarks>
	Public Function Incluir(ByRef BandeiraCartao As BandeiraCartaoBO) As Int32

        ' Binds the object to BDados and returns the Int32 produced by its _incluir. Unlike
        ' Salvar, it creates no TransactionScope of its own, so the insert runs in whatever
        ' ambient transaction the caller has, if any.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

            BandeiraCartao.DefinirBDados(BDados)

            Return BandeiraCartao._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function
    ''' <summary>
    ''' Procedimento responsável por Alterar um objeto do tipo <see cref="BandeiraCartaoBO">
    ''' </see></summary>
    ''' <param name="BandeiraCartao">
    ''' Objeto de negocios do tipo BandeiraCartaoBO
    ''' </param>
    ''' <remarks></remarks>
    Public Sub Alterar(ByRef BandeiraCartao As BandeiraCartaoBO)

        ' Same shape as Incluir, for an update: open the connection, run the "Alterar" check,
        ' rebind, call _alterar, then close. There is no scope of its own.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            BandeiraCartao.DefinirBDados(BDados)
            BandeiraCartao._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' Procedimento responsável por Excluir um lista de objetos do tipo <see cref="BandeiraCartaoBO">
    ''' </see></summary>
    ''' <param name="BandeiraCartaoBO">
    ''' Objeto de negocios do tipo BandeiraCartaoBO
    ''' </param>
    ''' <remarks></remarks>
    Public Sub Excluir(ByRef BandeiraCartaoBO As List(Of BandeiraCartaoBO), Optional ByVal IcSincronizando As Boolean = False)

        ' Deletes every object in the list, with no FoiAtualizado filter, inside one RequiresNew
        ' scope. It uses the same close-then-reopen order as Salvar so that the connection enlists
        ' in that scope.
        Try

            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()
            Using Controle As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each oBandeiraCartao In BandeiraCartaoBO
                    ' Each object is rebound to the enlisted connection before its _excluir runs.
                    oBandeiraCartao.DefinirBDados(BDados)
                    oBandeiraCartao._excluir()
                Next

                ' Reached only if every delete succeeded. A failure on any item skips Complete, so
                ' none of the deletes in the batch are kept.
                Controle.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' Procedimento responsável por Excluir um objeto do tipo <see cref="BandeiraCartaoBO">
    ''' </see></summary>
    ''' <param name="BandeiraCartaoBO">
    ''' Objeto de negocios do tipo BandeiraCartaoBO
    ''' </param>
    ''' <remarks></remarks>
    Public Sub Excluir(ByRef BandeiraCartaoBO As BandeiraCartaoBO, Optional ByVal IcSincronizando As Boolean = False)

        ' Single-object form of the list Excluir, with the same "Excluir" check, close-then-reopen
        ' order and RequiresNew scope. A failure inside _excluir leaves the scope uncompleted, so
        ' the delete is rolled back.
        Try

            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()
            Using Controle As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                BandeiraCartaoBO.DefinirBDados(BDados)
                BandeiraCartaoBO._excluir()

                Controle.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
	''' <summary>
	''' The outcome depends only on dsMetodo. Each of the five names in the Select yields True, and
	''' any other string throws ErroGenericoException. For example, "Listar" throws with a message
	''' ending in "Listar procure o suporte técnico", so the callers' If Not tests only ever see
	''' True.
	''' </summary>
	Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
		Dim Retorno As Boolean = False
		' The user is fetched first through Contexto._obterUsuario with the current BDados.
		' Callers therefore open the connection before calling, and any error raised there
		' surfaces before the name is checked.
		Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
		Select Case dsMetodo
			Case "Consultar"
				Retorno = True
            Case "Incluir"
                Retorno = True
            Case "Alterar"
                Retorno = True
            Case "Excluir"
                Retorno = True
            Case "Impremir"
                Retorno = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
		End Select
		Return Retorno
	End Function

    ''' <summary>
    ''' Passes CdPessoaUsuaria, CdBandeiraCartao and DtCreditoBanco straight to the DAL method of
    ''' the same name on BDados and returns its Boolean. There is no permission check and no opening
    ''' or closing of the connection, so the caller must have BDados ready.
    ''' </summary>
    Friend Function _existeExtratoEletronicoParaBandeira(ByVal CdPessoaUsuaria As Integer, CdBandeiraCartao As Integer, ByVal DtCreditoBanco As Date) As Boolean
		Dim oDAL As IBandeiraCartaoDAL = FabricaDeDados.FabricarBandeiraCartaoDAL
		Return oDAL._existeExtratoEletronicoParaBandeira(BDados, CdPessoaUsuaria, CdBandeiraCartao, DtCreditoBanco)
	End Function

End Class
