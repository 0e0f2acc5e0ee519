' Gives the business layer access to general cash ledger entries (LanCaixaGeralBO): queries,
' single lookups, saves, inclusions, deletions, batch reconciliation and balance refreshes. Every
' database call goes through an ILanCaixaGeralDAL fabricated by FabricaDeDados. The DAL always
' receives the one BancoDeDados held in _BDados, which is also handed to every LanCaixaGeralBO
' built here. Public methods open that connection, often run _acessoPermitido, do their work and
' close it in Finally. The underscore-prefixed Friend methods skip opening and closing, so their
' caller must already hold BDados open. Batch saves and deletions run inside a new
' TransactionScope, and reader rows are copied column by column, with DBNull becoming Nothing or
' String.Empty.
Imports BriviLio.Valor.Comum
Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum.Enumerador

''' <summary>
''' Parameterless construction is refused at runtime. Create instances with a module and a user, or
''' from inside the assembly with an existing BancoDeDados.
''' </summary>
Public Class LanCaixaGeralBP

#Region "Atributos"
''' <summary>
''' Objeto para acesso a dados
''' </summary>
''' <remarks></remarks>
Private _BDados As BancoDeDados
''' <summary>
''' Objeto do usuario logado
''' </summary>
''' <remarks></remarks>
Private _usuarioVO As UsuarioVO

#End Region

#Region "Contrutores"
''' <summary>
''' Metodo Construtor
''' </summary>
''' <remarks></remarks>
Public Sub New()
' Throws on every call, so any usable instance comes from one of the two parameterised
' constructors below.
Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe LanCaixaGeralBP sem informar o módulo do Sistema")
End Sub

''' <summary>
''' Metodo Construtor
''' </summary>
''' <remarks></remarks>
Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
' Each listed module builds its own BancoDeDados from that same module value and an empty second
' argument. A module value not named in any Case leaves _BDados as Nothing, because there is no
' Case Else.
Select Case NoModuloSistema
Case Enumerador.ModuloSistema.Agenda
_BDados = New BancoDeDados(Enumerador.ModuloSistema.Agenda, "")
Case Enumerador.ModuloSistema.GestaoFinanceira
_BDados = New BancoDeDados(Enumerador.ModuloSistema.GestaoFinanceira, "")
Case Enumerador.ModuloSistema.Faturamento
_BDados = New BancoDeDados(Enumerador.ModuloSistema.Faturamento, "")
Case Enumerador.ModuloSistema.Compras
_BDados = New BancoDeDados(Enumerador.ModuloSistema.Compras, "")
Case Enumerador.ModuloSistema.Inadimplencia
_BDados = New BancoDeDados(Enumerador.ModuloSistema.Inadimplencia, "")
Case Enumerador.ModuloSistema.GestaoNeg
_BDados = New BancoDeDados(Enumerador.ModuloSistema.GestaoNeg, "")
        Case Enumerador.ModuloSistema.FiscalCTeOS
            _BDados = New BancoDeDados(Enumerador.ModuloSistema.FiscalCTeOS, "")
Case Enumerador.ModuloSistema.QTGestao
_BDados = New BancoDeDados(Enumerador.ModuloSistema.QTGestao, "")
Case Enumerador.ModuloSistema.Financiamento
_BDados = New BancoDeDados(Enumerador.ModuloSistema.Financiamento, "")
        Case Enumerador.ModuloSistema.NFCe
            _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFCe, "")
        Case Enumerador.ModuloSistema.FiscalMDFe
            _BDados = New BancoDeDados(Enumerador.ModuloSistema.FiscalMDFe, "")
        Case Enumerador.ModuloSistema.VALOR_SISTEMAS_APP
            _BDados = New BancoDeDados(Enumerador.ModuloSistema.VALOR_SISTEMAS_APP, "")
        Case Enumerador.ModuloSistema.ADM
            _BDados = New BancoDeDados(Enumerador.ModuloSistema.ADM, "")
    End Select
    ' The user object is stored as given. _acessoPermitido later passes it, together with BDados,
    ' to Contexto._obterUsuario on every permission check.
    _usuarioVO = UsuarioVO
End Sub


''' <summary>
''' Metodo Construtor
''' </summary>
Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
' Reuses the caller's BancoDeDados instead of building one per module. This instance then opens,
' closes and reads through the same object as the code that created it.
_BDados = BDados
_usuarioVO = UsuarioVO

End Sub
#End Region '/Contrutores

#Region "Propriedades"


''' <summary>
''' Objeto para acesso a dados
''' </summary>
''' <remarks></remarks>
Public ReadOnly Property BDados() As BancoDeDados
Get
Return _BDados
End Get
End Property


''' <summary>
''' Objeto do usuario logado
''' </summary>
''' <remarks></remarks>
Public ReadOnly Property usuarioVO() As UsuarioVO
Get
Return _usuarioVO
End Get
End Property

#End Region '/Propriedades

#Region "Eventos"


Public Event AndamentoLanCaixaGeral(ByVal DsAndamento As String)

#End Region '/Eventos

#Region "Metodos"
''' <summary>
''' Obtem uma lista de LanCaixaGeralBO conforme parametros passados.
''' </summary>
''' <remarks></remarks>
Public Function Consultar(Optional ByVal CdCaixa As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtConciliacaoInicial As Date = Nothing, Optional ByVal DtConciliacaoFinal As Date = Nothing, Optional ByVal DtLancamentoInicial As Date = Nothing, Optional ByVal DtLancamentoFinal As Date = Nothing, Optional ByVal IcConciliado As Integer = -1, Optional ByVal NoLancamentoCaixaGeral As Integer = 0) As List(Of LanCaixaGeralBO)
' A new DAL is fabricated on each call. The reader it returns depends on BDados, so the connection
' is opened first and stays open until the loop below has consumed every row.
Dim _LanCaixaGeralDAL As ILanCaixaGeralDAL = FabricaDeDados.FabricarLanCaixaGeralDAL()
' Starts as Nothing so the Finally block can tell whether the DAL ever returned a reader before
' trying to close it.
Dim _drLanCaixaGeral As DbDataReader = Nothing
Dim _pLanCaixaGeral As New List(Of LanCaixaGeralBO)
Try
BDados.AbrirConexao()

' _acessoPermitido returns True for "Consultar", so this line only stops the call when the user
' lookup inside that check throws.
If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

_drLanCaixaGeral = _LanCaixaGeralDAL._consultar(BDados, CdCaixa,CdPessoaUsuaria,DtConciliacaoInicial,DtConciliacaoFinal,DtLancamentoInicial,DtLancamentoFinal,IcConciliado,NoLancamentoCaixaGeral)

While (_drLanCaixaGeral.Read())

' Each row gets its own LanCaixaGeralBO bound to the same BDados. Objects returned from this query
' can therefore be saved or changed through this class's data access object.
Dim _LanCaixaGeralBO As New LanCaixaGeralBO(BDados)
With _LanCaixaGeralBO

	' Null handling for every column below: a DBNull gets Nothing, or String.Empty for text. If a
	' property is a plain Integer, Date, Boolean or Decimal, Nothing stores 0, Date.MinValue,
	' False or 0, so a null cannot then be told apart from a stored zero or False.
	If Not _drLanCaixaGeral.Item("Cd_Caixa") Is DBNull.Value Then
		.CdCaixa = CType(_drLanCaixaGeral.Item("Cd_Caixa"),Integer)
	Else
		.CdCaixa = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
		.CdPessoaUsuaria = CType(_drLanCaixaGeral.Item("Cd_PessoaUsuaria"),Integer)
	Else
		.CdPessoaUsuaria = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Ds_Historico") Is DBNull.Value Then
		.DsHistorico = CType(_drLanCaixaGeral.Item("Ds_Historico"),String)
	Else
		.DsHistorico = String.Empty
	End If
	If Not _drLanCaixaGeral.Item("Dt_Conciliacao") Is DBNull.Value Then
		.DtConciliacao = CType(_drLanCaixaGeral.Item("Dt_Conciliacao"),Date)
	Else
		.DtConciliacao = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Dt_Lancamento") Is DBNull.Value Then
		.DtLancamento = CType(_drLanCaixaGeral.Item("Dt_Lancamento"),Date)
	Else
		.DtLancamento = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Ic_Conciliado") Is DBNull.Value Then
		' CType on the boxed value to Boolean accepts either a bit or a numeric column; any
		' non-zero number becomes True and 0 becomes False.
		.IcConciliado = CType(_drLanCaixaGeral.Item("Ic_Conciliado"),Boolean)
	Else
		.IcConciliado = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Ic_LancamentoFeitoPeloSistema") Is DBNull.Value Then
		.IcLancamentoFeitoPeloSistema = CType(_drLanCaixaGeral.Item("Ic_LancamentoFeitoPeloSistema"),Boolean)
	Else
		.IcLancamentoFeitoPeloSistema = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Ic_Sincronizado") Is DBNull.Value Then
		.IcSincronizado = CType(_drLanCaixaGeral.Item("Ic_Sincronizado"),Boolean)
	Else
		.IcSincronizado = Nothing
	End If
	If Not _drLanCaixaGeral.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
		.NoLancamentoCaixaGeral = CType(_drLanCaixaGeral.Item("No_LancamentoCaixaGeral"),Integer)
	Else
		.NoLancamentoCaixaGeral = Nothing
	End If
	If Not _drLanCaixaGeral.Item("No_SequenciaLancamentoCaixa") Is DBNull.Value Then
		.NoSequenciaLancamentoCaixa = CType(_drLanCaixaGeral.Item("No_SequenciaLancamentoCaixa"),Integer)
	Else
		.NoSequenciaLancamentoCaixa = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Vl_Lancamento") Is DBNull.Value Then
		.VlLancamento = CType(_drLanCaixaGeral.Item("Vl_Lancamento"),Decimal)
	Else
		.VlLancamento = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Vl_Saldo") Is DBNull.Value Then
		.VlSaldo = CType(_drLanCaixaGeral.Item("Vl_Saldo"),Decimal)
	Else
		.VlSaldo = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Ds_Abertura") Is DBNull.Value Then
		.DsAbertura = CType(_drLanCaixaGeral.Item("Ds_Abertura"),String)
	Else
		.DsAbertura = String.Empty
	End If
	If Not _drLanCaixaGeral.Item("No_Sequencial") Is DBNull.Value Then
		' No_Sequencial is read as text, while the other No_ columns are read as Integer.
		.NoSequencial = CType(_drLanCaixaGeral.Item("No_Sequencial"),String)
	Else
		.NoSequencial = String.Empty
	End If
	If Not _drLanCaixaGeral.Item("Cd_Pagamento") Is DBNull.Value Then
		.CdPagamento = CType(_drLanCaixaGeral.Item("Cd_Pagamento"),Integer)
	Else
		.CdPagamento = Nothing
	End If
	If Not _drLanCaixaGeral.Item("No_CheckSum") Is DBNull.Value Then
		.NoCheckSum = CType(_drLanCaixaGeral.Item("No_CheckSum"),Integer)
	Else
		.NoCheckSum = Nothing
	End If
End With
' The object joins the result list only after all fifteen columns are mapped. An exception from a
' missing column or a failed cast stops the loop and propagates.
_pLanCaixaGeral.Add(_LanCaixaGeralBO)
	
End While

Catch ex As Exception
' Finally still closes the connection and the reader before the exception leaves the method.
Throw ex
Finally
' Matches the AbrirConexao at the top of the Try. The reader is then closed only if the DAL
' actually returned one.
BDados.FecharConexao()
If _drLanCaixaGeral IsNot Nothing Then
_drLanCaixaGeral.Close()
End If
End Try
' An empty list, never Nothing, comes back when no row matches.
Return _pLanCaixaGeral
End Function


''' <summary>
''' Obtem um objeto LanCaixaGeralBO de acordo com o parametro passado.
''' </summary>
''' <remarks></remarks>
Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef NoLancamentoCaixaGeral As Integer) As LanCaixaGeralBO
' The guard joins its tests with And, so it throws only when both keys are 0. Example: Obter(5, 0)
' reaches the DAL, while Obter(0, 0) throws before any connection is opened.
If CdPessoaUsuaria = Nothing And NoLancamentoCaixaGeral = Nothing Then
Throw New Exception("Erro na consulta da LanCaixaGeral, não foi informado o código para pesquisa")
End If

Dim _LanCaixaGeralDAL As ILanCaixaGeralDAL = FabricaDeDados.FabricarLanCaixaGeralDAL()
' Not given an initial value. VB locals start as Nothing, so the IsNot Nothing test in Finally
' still works if _obter throws before assigning it.
Dim _drLanCaixaGeral As DbDataReader
Dim _LanCaixaGeralBO As LanCaixaGeralBO = Nothing
Try
BDados.AbrirConexao()
If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
_drLanCaixaGeral = _LanCaixaGeralDAL._obter(BDados,CdPessoaUsuaria,NoLancamentoCaixaGeral)

' Only the first row is used. Extra rows from the DAL are ignored, and Nothing is returned when
' there are none.
If _drLanCaixaGeral.Read() Then

_LanCaixaGeralBO = New LanCaixaGeralBO(BDados)
With _LanCaixaGeralBO

	If Not _drLanCaixaGeral.Item("Cd_Caixa") Is DBNull.Value Then
		.CdCaixa = CType(_drLanCaixaGeral.Item("Cd_Caixa"),Integer)
	Else
		.CdCaixa = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
		.CdPessoaUsuaria = CType(_drLanCaixaGeral.Item("Cd_PessoaUsuaria"),Integer)
	Else
		.CdPessoaUsuaria = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Ds_Historico") Is DBNull.Value Then
		.DsHistorico = CType(_drLanCaixaGeral.Item("Ds_Historico"),String)
	Else
		.DsHistorico = String.Empty
	End If
	If Not _drLanCaixaGeral.Item("Dt_Conciliacao") Is DBNull.Value Then
		.DtConciliacao = CType(_drLanCaixaGeral.Item("Dt_Conciliacao"),Date)
	Else
		.DtConciliacao = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Dt_Lancamento") Is DBNull.Value Then
		.DtLancamento = CType(_drLanCaixaGeral.Item("Dt_Lancamento"),Date)
	Else
		.DtLancamento = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Ic_Conciliado") Is DBNull.Value Then
		.IcConciliado = CType(_drLanCaixaGeral.Item("Ic_Conciliado"),Boolean)
	Else
		.IcConciliado = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Ic_LancamentoFeitoPeloSistema") Is DBNull.Value Then
		.IcLancamentoFeitoPeloSistema = CType(_drLanCaixaGeral.Item("Ic_LancamentoFeitoPeloSistema"),Boolean)
	Else
		.IcLancamentoFeitoPeloSistema = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Ic_Sincronizado") Is DBNull.Value Then
		.IcSincronizado = CType(_drLanCaixaGeral.Item("Ic_Sincronizado"),Boolean)
	Else
		.IcSincronizado = Nothing
	End If
	If Not _drLanCaixaGeral.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
		.NoLancamentoCaixaGeral = CType(_drLanCaixaGeral.Item("No_LancamentoCaixaGeral"),Integer)
	Else
		.NoLancamentoCaixaGeral = Nothing
	End If
	If Not _drLanCaixaGeral.Item("No_SequenciaLancamentoCaixa") Is DBNull.Value Then
		.NoSequenciaLancamentoCaixa = CType(_drLanCaixaGeral.Item("No_SequenciaLancamentoCaixa"),Integer)
	Else
		.NoSequenciaLancamentoCaixa = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Vl_Lancamento") Is DBNull.Value Then
		.VlLancamento = CType(_drLanCaixaGeral.Item("Vl_Lancamento"),Decimal)
	Else
		.VlLancamento = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Vl_Saldo") Is DBNull.Value Then
		.VlSaldo = CType(_drLanCaixaGeral.Item("Vl_Saldo"),Decimal)
	Else
		.VlSaldo = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Ds_Abertura") Is DBNull.Value Then
		.DsAbertura = CType(_drLanCaixaGeral.Item("Ds_Abertura"),String)
	Else
		.DsAbertura = String.Empty
	End If
	If Not _drLanCaixaGeral.Item("No_Sequencial") Is DBNull.Value Then
		.NoSequencial = CType(_drLanCaixaGeral.Item("No_Sequencial"),String)
	Else
		.NoSequencial = String.Empty
	End If
	If Not _drLanCaixaGeral.Item("Cd_Pagamento") Is DBNull.Value Then
		.CdPagamento = CType(_drLanCaixaGeral.Item("Cd_Pagamento"),Integer)
	Else
		.CdPagamento = Nothing
	End If
	If Not _drLanCaixaGeral.Item("No_CheckSum") Is DBNull.Value Then
		.NoCheckSum = CType(_drLanCaixaGeral.Item("No_CheckSum"),Integer)
	Else
		.NoCheckSum = Nothing
	End If
End With

End If
Catch ex As Exception
Throw ex
Finally
BDados.FecharConexao()
If _drLanCaixaGeral IsNot Nothing Then
_drLanCaixaGeral.Close()
End If
End Try
' Callers must test for Nothing, which means no matching entry.
Return _LanCaixaGeralBO
End Function
''' <summary>
''' Obtem uma lista de LanCaixaGeralBO conforme parametros passados.
''' </summary>
''' <remarks></remarks>
Friend Function _consultar(Optional ByVal CdCaixa As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtConciliacaoInicial As Date = Nothing, Optional ByVal DtConciliacaoFinal As Date = Nothing, Optional ByVal DtLancamentoInicial As Date = Nothing, Optional ByVal DtLancamentoFinal As Date = Nothing, Optional ByVal IcConciliado As Integer = -1, Optional ByVal NoLancamentoCaixaGeral As Integer = 0) As List(Of LanCaixaGeralBO)
' Same mapping as Consultar but without opening or closing BDados. The caller must already hold
' the connection open, for example inside its own transaction, and only the reader is closed here.
Dim _LanCaixaGeralDAL As ILanCaixaGeralDAL = FabricaDeDados.FabricarLanCaixaGeralDAL()
Dim _drLanCaixaGeral As DbDataReader = Nothing
Dim _pLanCaixaGeral As New List(Of LanCaixaGeralBO)
Try

' The permission check runs on the caller's open connection, since this method never opens one.
If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

_drLanCaixaGeral = _LanCaixaGeralDAL._consultar(BDados, CdCaixa,CdPessoaUsuaria,DtConciliacaoInicial,DtConciliacaoFinal,DtLancamentoInicial,DtLancamentoFinal,IcConciliado,NoLancamentoCaixaGeral)

While (_drLanCaixaGeral.Read())

Dim _LanCaixaGeralBO As New LanCaixaGeralBO(BDados)
With _LanCaixaGeralBO

	If Not _drLanCaixaGeral.Item("Cd_Caixa") Is DBNull.Value Then
		.CdCaixa = CType(_drLanCaixaGeral.Item("Cd_Caixa"),Integer)
	Else
		.CdCaixa = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
		.CdPessoaUsuaria = CType(_drLanCaixaGeral.Item("Cd_PessoaUsuaria"),Integer)
	Else
		.CdPessoaUsuaria = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Ds_Historico") Is DBNull.Value Then
		.DsHistorico = CType(_drLanCaixaGeral.Item("Ds_Historico"),String)
	Else
		.DsHistorico = String.Empty
	End If
	If Not _drLanCaixaGeral.Item("Dt_Conciliacao") Is DBNull.Value Then
		.DtConciliacao = CType(_drLanCaixaGeral.Item("Dt_Conciliacao"),Date)
	Else
		.DtConciliacao = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Dt_Lancamento") Is DBNull.Value Then
		.DtLancamento = CType(_drLanCaixaGeral.Item("Dt_Lancamento"),Date)
	Else
		.DtLancamento = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Ic_Conciliado") Is DBNull.Value Then
		.IcConciliado = CType(_drLanCaixaGeral.Item("Ic_Conciliado"),Boolean)
	Else
		.IcConciliado = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Ic_LancamentoFeitoPeloSistema") Is DBNull.Value Then
		.IcLancamentoFeitoPeloSistema = CType(_drLanCaixaGeral.Item("Ic_LancamentoFeitoPeloSistema"),Boolean)
	Else
		.IcLancamentoFeitoPeloSistema = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Ic_Sincronizado") Is DBNull.Value Then
		.IcSincronizado = CType(_drLanCaixaGeral.Item("Ic_Sincronizado"),Boolean)
	Else
		.IcSincronizado = Nothing
	End If
	If Not _drLanCaixaGeral.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
		.NoLancamentoCaixaGeral = CType(_drLanCaixaGeral.Item("No_LancamentoCaixaGeral"),Integer)
	Else
		.NoLancamentoCaixaGeral = Nothing
	End If
	If Not _drLanCaixaGeral.Item("No_SequenciaLancamentoCaixa") Is DBNull.Value Then
		.NoSequenciaLancamentoCaixa = CType(_drLanCaixaGeral.Item("No_SequenciaLancamentoCaixa"),Integer)
	Else
		.NoSequenciaLancamentoCaixa = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Vl_Lancamento") Is DBNull.Value Then
		.VlLancamento = CType(_drLanCaixaGeral.Item("Vl_Lancamento"),Decimal)
	Else
		.VlLancamento = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Vl_Saldo") Is DBNull.Value Then
		.VlSaldo = CType(_drLanCaixaGeral.Item("Vl_Saldo"),Decimal)
	Else
		.VlSaldo = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Ds_Abertura") Is DBNull.Value Then
		.DsAbertura = CType(_drLanCaixaGeral.Item("Ds_Abertura"),String)
	Else
		.DsAbertura = String.Empty
	End If
	If Not _drLanCaixaGeral.Item("No_Sequencial") Is DBNull.Value Then
		.NoSequencial = CType(_drLanCaixaGeral.Item("No_Sequencial"),String)
	Else
		.NoSequencial = String.Empty
	End If
	If Not _drLanCaixaGeral.Item("Cd_Pagamento") Is DBNull.Value Then
		.CdPagamento = CType(_drLanCaixaGeral.Item("Cd_Pagamento"),Integer)
	Else
		.CdPagamento = Nothing
	End If
	If Not _drLanCaixaGeral.Item("No_CheckSum") Is DBNull.Value Then
		.NoCheckSum = CType(_drLanCaixaGeral.Item("No_CheckSum"),Integer)
	Else
		.NoCheckSum = Nothing
	End If
End With
_pLanCaixaGeral.Add(_LanCaixaGeralBO)
	
End While

Catch ex As Exception
Throw ex
Finally
' Only the reader is closed. BDados stays open, so the caller's later work on the same connection
' can continue.
If _drLanCaixaGeral IsNot Nothing Then
_drLanCaixaGeral.Close()
End If
End Try
Return _pLanCaixaGeral
End Function


''' <summary>
''' Obtem um objeto LanCaixaGeralBO de acordo com o parametro passado.
''' </summary>
''' <remarks></remarks>
Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef NoLancamentoCaixaGeral As Integer) As LanCaixaGeralBO
' Same rule as Obter: the call is rejected only when both keys are 0.
If CdPessoaUsuaria = Nothing And NoLancamentoCaixaGeral = Nothing Then
Throw New Exception("Erro na consulta da LanCaixaGeral, não foi informado o código para pesquisa")
End If

Dim _LanCaixaGeralDAL As ILanCaixaGeralDAL = FabricaDeDados.FabricarLanCaixaGeralDAL()
Dim _drLanCaixaGeral As DbDataReader
Dim _LanCaixaGeralBO As LanCaixaGeralBO = Nothing
Try
' No AbrirConexao before this check or the DAL call. The method relies on the caller having opened
' BDados.
If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
_drLanCaixaGeral = _LanCaixaGeralDAL._obter(BDados,CdPessoaUsuaria,NoLancamentoCaixaGeral)

If _drLanCaixaGeral.Read() Then

_LanCaixaGeralBO = New LanCaixaGeralBO(BDados)
With _LanCaixaGeralBO

	If Not _drLanCaixaGeral.Item("Cd_Caixa") Is DBNull.Value Then
		.CdCaixa = CType(_drLanCaixaGeral.Item("Cd_Caixa"),Integer)
	Else
		.CdCaixa = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
		.CdPessoaUsuaria = CType(_drLanCaixaGeral.Item("Cd_PessoaUsuaria"),Integer)
	Else
		.CdPessoaUsuaria = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Ds_Historico") Is DBNull.Value Then
		.DsHistorico = CType(_drLanCaixaGeral.Item("Ds_Historico"),String)
	Else
		.DsHistorico = String.Empty
	End If
	If Not _drLanCaixaGeral.Item("Dt_Conciliacao") Is DBNull.Value Then
		.DtConciliacao = CType(_drLanCaixaGeral.Item("Dt_Conciliacao"),Date)
	Else
		.DtConciliacao = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Dt_Lancamento") Is DBNull.Value Then
		.DtLancamento = CType(_drLanCaixaGeral.Item("Dt_Lancamento"),Date)
	Else
		.DtLancamento = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Ic_Conciliado") Is DBNull.Value Then
		.IcConciliado = CType(_drLanCaixaGeral.Item("Ic_Conciliado"),Boolean)
	Else
		.IcConciliado = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Ic_LancamentoFeitoPeloSistema") Is DBNull.Value Then
		.IcLancamentoFeitoPeloSistema = CType(_drLanCaixaGeral.Item("Ic_LancamentoFeitoPeloSistema"),Boolean)
	Else
		.IcLancamentoFeitoPeloSistema = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Ic_Sincronizado") Is DBNull.Value Then
		.IcSincronizado = CType(_drLanCaixaGeral.Item("Ic_Sincronizado"),Boolean)
	Else
		.IcSincronizado = Nothing
	End If
	If Not _drLanCaixaGeral.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
		.NoLancamentoCaixaGeral = CType(_drLanCaixaGeral.Item("No_LancamentoCaixaGeral"),Integer)
	Else
		.NoLancamentoCaixaGeral = Nothing
	End If
	If Not _drLanCaixaGeral.Item("No_SequenciaLancamentoCaixa") Is DBNull.Value Then
		.NoSequenciaLancamentoCaixa = CType(_drLanCaixaGeral.Item("No_SequenciaLancamentoCaixa"),Integer)
	Else
		.NoSequenciaLancamentoCaixa = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Vl_Lancamento") Is DBNull.Value Then
		.VlLancamento = CType(_drLanCaixaGeral.Item("Vl_Lancamento"),Decimal)
	Else
		.VlLancamento = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Vl_Saldo") Is DBNull.Value Then
		.VlSaldo = CType(_drLanCaixaGeral.Item("Vl_Saldo"),Decimal)
	Else
		.VlSaldo = Nothing
	End If
	If Not _drLanCaixaGeral.Item("Ds_Abertura") Is DBNull.Value Then
		.DsAbertura = CType(_drLanCaixaGeral.Item("Ds_Abertura"),String)
	Else
		.DsAbertura = String.Empty
	End If
	If Not _drLanCaixaGeral.Item("No_Sequencial") Is DBNull.Value Then
		.NoSequencial = CType(_drLanCaixaGeral.Item("No_Sequencial"),String)
	Else
		.NoSequencial = String.Empty
	End If
	If Not _drLanCaixaGeral.Item("Cd_Pagamento") Is DBNull.Value Then
		.CdPagamento = CType(_drLanCaixaGeral.Item("Cd_Pagamento"),Integer)
	Else
		.CdPagamento = Nothing
	End If
	If Not _drLanCaixaGeral.Item("No_CheckSum") Is DBNull.Value Then
		.NoCheckSum = CType(_drLanCaixaGeral.Item("No_CheckSum"),Integer)
	Else
		.NoCheckSum = Nothing
	End If
End With

End If
Catch ex As Exception
Throw ex
Finally
' BDados is left open for the caller, unlike Obter, which closes it.
If _drLanCaixaGeral IsNot Nothing Then
_drLanCaixaGeral.Close()
End If
End Try
Return _LanCaixaGeralBO
End Function

''' <summary>
''' Grava uma conjunto de LanCaixaGeralBO na base de dados em uma unica transação.
''' </summary>
''' <remarks></remarks>
Public Sub Salvar(ByRef LanCaixaGeralBO As List(Of LanCaixaGeralBO))
' The connection is opened only for the permission check and closed again before the transaction
' starts. The actual writes then use a connection opened inside the TransactionScope.
Try
BDados.AbrirConexao()
If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

BDados.FecharConexao()
' RequiresNew starts a separate transaction even if the caller already has one. If any _salvar
' throws, Complete is never reached, and disposing the scope rolls back every item already written
' from this list.
Using TrxScope As New TransactionScope(TransactionScopeOption.RequiresNew)
' Opened inside the scope so the writes below run under the new transaction.
BDados.AbrirConexao()
For Each _LanCaixaGeralBO As LanCaixaGeralBO In LanCaixaGeralBO
	' Only objects whose FoiAtualizado returns True are written. Unchanged items are skipped and
	' keep whatever BDados they were bound to before.
	If _LanCaixaGeralBO.FoiAtualizado() Then
		' Rebinds the object to this class's BDados so that its _salvar uses the connection opened
		' inside the scope.
		_LanCaixaGeralBO.DefinirBDados(BDados)
		_LanCaixaGeralBO._salvar()
	End If
Next
' Marks the transaction for commit when the Using block disposes it. Reaching this line means
' every changed item was saved without an exception.
TrxScope.Complete()
End Using
Catch ex As Exception
Throw ex
Finally
' Runs on success and failure alike, closing the connection that was opened inside the scope.
BDados.FecharConexao()
End Try
End Sub

''' <summary>
''' Grava um objeto LanCaixaGeralBO na base de dados.
''' </summary>
''' <remarks></remarks>
Public Sub Salvar(ByRef LanCaixaGeralBO As LanCaixaGeralBO)
' Unlike the list overload, the object is saved without checking FoiAtualizado. It still runs
' under its own RequiresNew transaction.
Try
BDados.AbrirConexao()
If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

BDados.FecharConexao()
Using TrxScope As New TransactionScope(TransactionScopeOption.RequiresNew)
BDados.AbrirConexao()
' Rebinds the object to this connection before _salvar, so the write happens inside the scope.
LanCaixaGeralBO.DefinirBDados(BDados)
LanCaixaGeralBO._salvar()
TrxScope.Complete()
End Using
Catch ex As Exception
Throw ex
Finally
BDados.FecharConexao()
End Try
End Sub
''' <summary>
''' Retorna Um Novo LanCaixaGeralBO
''' </summary>
''' <remarks></remarks>
Public Function Novo() As LanCaixaGeralBO
' Checks the "Alterar" permission rather than "Incluir". The connection is opened only for that
' check, and the new object is bound to BDados without anything being written.
Try
BDados.AbrirConexao()
If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")


Dim _LanCaixaGeralBO As New LanCaixaGeralBO(BDados)
' Returning from inside the Try still runs Finally, so the connection is closed before the caller
' receives the object.
Return _LanCaixaGeralBO
Catch ex As Exception
Throw ex
Finally
BDados.FecharConexao()
End Try
End Function

''' <summary>
''' Inclui um objeto LanCaixaGeralBO na base de dados.
''' </summary>
''' <remarks></remarks>
Public Function Incluir(ByRef LanCaixaGeral As LanCaixaGeralBO) As Integer
' Runs without a TransactionScope, unlike Salvar and Excluir. The Integer returned is whatever
' _incluir yields on the connection opened here.
Try
BDados.AbrirConexao()
If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

' DefinirBDados binds the object to this class's data access object before _incluir, so the insert
' uses the connection opened above.
LanCaixaGeral.DefinirBDados(BDados)
Return LanCaixaGeral._incluir()
Catch ex As Exception
Throw ex
Finally
BDados.FecharConexao()
End Try
End Function

''' <summary>
''' Altera um objeto LanCaixaGeralBO na base de dados.
''' </summary>
''' <remarks></remarks>
Public Sub Alterar(ByRef LanCaixaGeral As LanCaixaGeralBO)
' A single change with no TransactionScope. It runs on the connection opened here and closed in
' Finally.
Try
BDados.AbrirConexao()
If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

LanCaixaGeral.DefinirBDados(BDados)
LanCaixaGeral._alterar()
Catch ex As Exception
Throw ex
Finally
BDados.FecharConexao()
End Try
End Sub

''' <summary>
''' Exclui um conjunto de LanCaixaGeralBO da base de dados em uma unica transação.
''' </summary>
''' <remarks></remarks>
Public Sub Excluir(ByRef LanCaixaGeralBO As List(Of LanCaixaGeralBO), Optional ByVal IcSincronizando As Boolean = False)
' The connection is opened for the permission check, closed, then reopened inside the transaction,
' following the same order as Salvar.
Try
BDados.AbrirConexao()
If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

BDados.FecharConexao()
Using TrxScope As New TransactionScope(TransactionScopeOption.RequiresNew)
BDados.AbrirConexao()
' Every object in the list is deleted; there is no FoiAtualizado filter. An exception on any item
' leaves the scope uncompleted, and the whole batch is rolled back.
For Each _LanCaixaGeralBO As LanCaixaGeralBO In LanCaixaGeralBO
	_LanCaixaGeralBO.DefinirBDados(BDados)
	_LanCaixaGeralBO._excluir()
Next
TrxScope.Complete()
End Using
Catch ex As Exception
Throw ex
Finally
BDados.FecharConexao()
End Try
End Sub

''' <summary>
''' Exclui um objeto LanCaixaGeralBO da base de dados.
''' </summary>
''' <remarks></remarks>
Public Sub Excluir(ByRef LanCaixaGeralBO As LanCaixaGeralBO, Optional ByVal IcSincronizando As Boolean = False)
' Deletes a single object inside its own RequiresNew transaction, using the same open, check,
' close, reopen order as the list overload.
Try
BDados.AbrirConexao()
If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

BDados.FecharConexao()
Using TrxScope As New TransactionScope(TransactionScopeOption.RequiresNew)
BDados.AbrirConexao()

LanCaixaGeralBO.DefinirBDados(BDados)
LanCaixaGeralBO._excluir()

TrxScope.Complete()
End Using
Catch ex As Exception
Throw ex
Finally
BDados.FecharConexao()
End Try
End Sub

''' <summary>
''' Obtem um boleano que define se o usuário do sistema tem acesso ao metodo
''' </summary>
''' <remarks></remarks>
Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
' Starts as False, but every recognised name sets it to True. The result is True for "Consultar",
' "Incluir", "Alterar", "Excluir" and "Impremir", and any other name throws instead of returning
' False.
Dim _permitido As Boolean = False
' The user is resolved before the name is inspected. An exception from Contexto._obterUsuario
' therefore surfaces through whichever public method asked for the check.
Dim _UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

' Names must match exactly, since Select Case compares strings. A differently spelled or
' differently cased name falls into Case Else.
Select Case dsMetodo
Case "Consultar"
_permitido = True
Case "Incluir"
_permitido = True
Case "Alterar"
_permitido = True
Case "Excluir"
_permitido = True
Case "Impremir"
_permitido = True
Case Else
' Example: dsMetodo "Listar" yields "O usuário não tem permissão para modulo  : Listar procure o
' suporte técnico".
Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
End Select

Return _permitido
End Function

#End Region '/Metodos

''' <summary>
''' Opens BDados but does not call _acessoPermitido. Only five columns are mapped (Dt_Lancamento,
''' No_LancamentoCaixaGeral, Ds_Historico, Vl_Lancamento, Vl_Saldo); every other property keeps the
''' value a new LanCaixaGeralBO starts with.
''' </summary>
Public Function LancamentosNaoConciliado(ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date, ByVal DtFinal As Date) As List(Of LanCaixaGeralBO)
    Dim _LanCaixaGeralDAL As ILanCaixaGeralDAL = FabricaDeDados.FabricarLanCaixaGeralDAL()
    Dim _drLanCaixaGeral As DbDataReader = Nothing
    Dim _pLanCaixaGeral As New List(Of LanCaixaGeralBO)
    Try
        BDados.AbrirConexao()

        ' The user code and both dates go to the DAL unchanged. How the range bounds are applied
        ' is decided there.
        _drLanCaixaGeral = _LanCaixaGeralDAL._lancamentosNaoConciliado(BDados, CdPessoaUsuaria, DtInicial, DtFinal)

        While (_drLanCaixaGeral.Read())
            Dim _LanCaixaGeralBO As New LanCaixaGeralBO(BDados)

            With _LanCaixaGeralBO
                If Not _drLanCaixaGeral.Item("Dt_Lancamento") Is DBNull.Value Then
                    .DtLancamento = CType(_drLanCaixaGeral.Item("Dt_Lancamento"), Date)
                Else
                    .DtLancamento = Nothing
                End If

                If Not _drLanCaixaGeral.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
                    .NoLancamentoCaixaGeral = CType(_drLanCaixaGeral.Item("No_LancamentoCaixaGeral"), Integer)
                Else
                    .NoLancamentoCaixaGeral = Nothing
                End If

                If Not _drLanCaixaGeral.Item("Ds_Historico") Is DBNull.Value Then
                    .DsHistorico = CType(_drLanCaixaGeral.Item("Ds_Historico"), String)
                Else
                    .DsHistorico = String.Empty
                End If

                If Not _drLanCaixaGeral.Item("Vl_Lancamento") Is DBNull.Value Then
                    .VlLancamento = CType(_drLanCaixaGeral.Item("Vl_Lancamento"), Decimal)
                Else
                    .VlLancamento = Nothing
                End If

                If Not _drLanCaixaGeral.Item("Vl_Saldo") Is DBNull.Value Then
                    .VlSaldo = CType(_drLanCaixaGeral.Item("Vl_Saldo"), Decimal)
                Else
                    .VlSaldo = Nothing
                End If

            End With
            ' One object per row. The list stays empty when the DAL returns nothing.
            _pLanCaixaGeral.Add(_LanCaixaGeralBO)

        End While

    Catch ex As Exception
        Throw ex
    Finally
        BDados.FecharConexao()
        If _drLanCaixaGeral IsNot Nothing Then
            _drLanCaixaGeral.Close()
        End If
    End Try

    Return _pLanCaixaGeral
End Function

''' <summary>
''' Mirrors LancamentosNaoConciliado and also skips the permission check. The difference is that it
''' maps Dt_Conciliacao where that method maps Dt_Lancamento.
''' </summary>
Public Function LancamentosConciliado(ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date, ByVal DtFinal As Date) As List(Of LanCaixaGeralBO)
    Dim _LanCaixaGeralDAL As ILanCaixaGeralDAL = FabricaDeDados.FabricarLanCaixaGeralDAL()
    Dim _drLanCaixaGeral As DbDataReader = Nothing
    Dim _pLanCaixaGeral As New List(Of LanCaixaGeralBO)
    Try
        BDados.AbrirConexao()

        ' Uses the DAL's reconciled-entries query with the same three arguments as the
        ' unreconciled one.
        _drLanCaixaGeral = _LanCaixaGeralDAL._lancamentosConciliado(BDados, CdPessoaUsuaria, DtInicial, DtFinal)

        While (_drLanCaixaGeral.Read())
            Dim _LanCaixaGeralBO As New LanCaixaGeralBO(BDados)

            With _LanCaixaGeralBO
                If Not _drLanCaixaGeral.Item("Dt_Conciliacao") Is DBNull.Value Then
                    .DtConciliacao = CType(_drLanCaixaGeral.Item("Dt_Conciliacao"), Date)
                Else
                    .DtConciliacao = Nothing
                End If

                If Not _drLanCaixaGeral.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
                    .NoLancamentoCaixaGeral = CType(_drLanCaixaGeral.Item("No_LancamentoCaixaGeral"), Integer)
                Else
                    .NoLancamentoCaixaGeral = Nothing
                End If

                If Not _drLanCaixaGeral.Item("Ds_Historico") Is DBNull.Value Then
                    .DsHistorico = CType(_drLanCaixaGeral.Item("Ds_Historico"), String)
                Else
                    .DsHistorico = String.Empty
                End If

                If Not _drLanCaixaGeral.Item("Vl_Lancamento") Is DBNull.Value Then
                    .VlLancamento = CType(_drLanCaixaGeral.Item("Vl_Lancamento"), Decimal)
                Else
                    .VlLancamento = Nothing
                End If

                If Not _drLanCaixaGeral.Item("Vl_Saldo") Is DBNull.Value Then
                    .VlSaldo = CType(_drLanCaixaGeral.Item("Vl_Saldo"), Decimal)
                Else
                    .VlSaldo = Nothing
                End If

            End With
            _pLanCaixaGeral.Add(_LanCaixaGeralBO)

        End While

    Catch ex As Exception
        Throw ex
    Finally
        BDados.FecharConexao()
        If _drLanCaixaGeral IsNot Nothing Then
            _drLanCaixaGeral.Close()
        End If
    End Try

    Return _pLanCaixaGeral
End Function

''' <summary>
''' Checks each listed entry for a difference, then records reconciliation for the whole list on the
''' same open connection. The returned text lists the differences found; no permission check or
''' TransactionScope is used.
''' </summary>
Public Function IncluirConciliacaoEmLote(ByVal CdPessoaUsuaria As Integer, ByVal DtConciliacao As Date, ByVal DsLanCaixaGeral As String) As String
    Dim _msg As String = String.Empty
    Try
        BDados.AbrirConexao()

        Dim arrayLanCaixaGeral() As String
        Dim _LanCaixaGeralBO As LanCaixaGeralBO = Nothing

        ' DsLanCaixaGeral is a comma-separated list of entry numbers, optionally wrapped in
        ' parentheses. An empty string yields one empty element, which Integer.Parse then rejects.
        arrayLanCaixaGeral = DsLanCaixaGeral.Split(","c)
        For i As Integer = 0 To arrayLanCaixaGeral.Count - 1
            ' Parentheses are stripped before parsing. Example: "(12),(15)" splits into "(12)" and
            ' "(15)", giving 12 and 15; surrounding spaces are accepted by Integer.Parse, but any
            ' other text throws FormatException before anything is recorded.
            _LanCaixaGeralBO = _verificarSeExisteDiferecaoNaLanCaixaGeral(CdPessoaUsuaria, Integer.Parse(arrayLanCaixaGeral(i).Replace("(", "").Replace(")", "")))
            ' A non-Nothing result means the DAL reported a difference for that entry. Nothing
            ' means no row came back, so nothing is added to the message.
            If (_LanCaixaGeralBO IsNot Nothing) Then
                ' The first difference starts the message, and each later one is appended after "
                ' ; ". Example: differences on entries 12 and 15 give two segments joined by " ;
                ' ".
                If (_msg = String.Empty) Then ' Esta vaziu pode incluir
                    _msg = "Existe uma diferença de lançamento No_LancamentoCaixaGeral : " & _LanCaixaGeralBO.NoLancamentoCaixaGeral & " ; valor lançamento  : " & _LanCaixaGeralBO.VlLancamento.ToString() & "; valor Lancamento Fluxo Caixa : " & _LanCaixaGeralBO.VlLancamentoFluxoCaixa.ToString()
                Else
                    _msg = _msg & " ; Existe uma diferença de lançamento No_LancamentoCaixaGeral : " & _LanCaixaGeralBO.NoLancamentoCaixaGeral & " ; valor lançamento  : " & _LanCaixaGeralBO.VlLancamento.ToString() & "; valor Lancamento Fluxo Caixa : " & _LanCaixaGeralBO.VlLancamentoFluxoCaixa.ToString()
                End If
            End If
        Next
        ' The original string, parentheses included, is passed to the DAL after the loop.
        ' Reconciliation is therefore recorded even when differences were found; those only come
        ' back as text.
        _incluirConciliacaoEmLote(CdPessoaUsuaria, DtConciliacao, DsLanCaixaGeral)

    Catch ex As Exception
        Throw ex
    Finally
        BDados.FecharConexao()
    End Try

    ' An empty string means no listed entry reported a difference.
    Return _msg

End Function



''' <summary>
''' Records reconciliation for a whole cash box on the given date. The returned string is empty on
''' success, and failures surface as exceptions.
''' </summary>
Public Function IncluirConciliacaoDoCaixa(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal DtConciliacao As Date) As String
    Dim _Msg As String = String.Empty
    Try
        BDados.AbrirConexao()

        ' Runs on the connection opened above, with no permission check and no TransactionScope.
        _incluirConciliacaoDoCaixa(CdPessoaUsuaria, CdCaixa, DtConciliacao)

    Catch ex As Exception
        Throw ex
    Finally
        BDados.FecharConexao()
    End Try
    Return _Msg
End Function

''' <summary>
''' The list string is handed to the DAL as received. It is not split, parsed or checked here,
''' unlike in IncluirConciliacaoEmLote.
''' </summary>
Public Sub ExcluirConciliacaoEmLote(ByVal CdPessoaUsuaria As Integer, ByVal DsLanCaixaGeral As String)
    Try
        BDados.AbrirConexao()

        _excluirConciliacaoEmLote(CdPessoaUsuaria, DsLanCaixaGeral)

    Catch ex As Exception
        Throw ex
    Finally
        BDados.FecharConexao()
    End Try
End Sub


''' <summary>
''' Returns the DAL's Boolean unchanged. Because the Return sits inside the Try, Finally closes the
''' connection after the value has been computed.
''' </summary>
Public Function AtualizaSaldo(ByVal CdPessoaUsuaria As Integer) As Boolean
    Try
        BDados.AbrirConexao()

        Return _atualizaSaldo(CdPessoaUsuaria)

    Catch ex As Exception
        Throw ex
    Finally
        BDados.FecharConexao()

    End Try

End Function

''' <summary>
''' Maps only No_LancamentoCaixaGeral, No_Recebimento, Dt_Lancamento, Ds_Historico and Vl_Lancamento
''' for the given receipt, after the usual permission check.
''' </summary>
Public Function ConsultarCaixaGeralPorReceita(ByVal CdPessoaUsuaria As Integer, ByVal NoReceita As Integer) As List(Of LanCaixaGeralBO)
Dim _LanCaixaGeralDAL As ILanCaixaGeralDAL = FabricaDeDados.FabricarLanCaixaGeralDAL()
Dim _drLanCaixaGeral As DbDataReader = Nothing
Dim _pLanCaixaGeral As New List(Of LanCaixaGeralBO)
Try
BDados.AbrirConexao()

If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

_drLanCaixaGeral = _LanCaixaGeralDAL._consultarCaixaGeralPorReceita(BDados, CdPessoaUsuaria, NoReceita)

While (_drLanCaixaGeral.Read())

Dim _LanCaixaGeralBO As New LanCaixaGeralBO(BDados)
With _LanCaixaGeralBO

	If Not _drLanCaixaGeral.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
		.NoLancamentoCaixaGeral = CType(_drLanCaixaGeral.Item("No_LancamentoCaixaGeral"), Integer)
	Else
		.NoLancamentoCaixaGeral = Nothing
	End If

                If Not _drLanCaixaGeral.Item("No_Recebimento") Is DBNull.Value Then
                    .NoRecebimento = CType(_drLanCaixaGeral.Item("No_Recebimento"), Integer)
                Else
                    .NoRecebimento = Nothing
                End If

                If Not _drLanCaixaGeral.Item("Dt_Lancamento") Is DBNull.Value Then
                    .DtLancamento = CType(_drLanCaixaGeral.Item("Dt_Lancamento"), Date)
                Else
                    .DtLancamento = Nothing
                End If

                ' In this method a null Ds_Historico becomes Nothing, not String.Empty as in
                ' Consultar, so callers must handle a Nothing string.
                If Not _drLanCaixaGeral.Item("Ds_Historico") Is DBNull.Value Then
                    .DsHistorico = CType(_drLanCaixaGeral.Item("Ds_Historico"), String)
                Else
                    .DsHistorico = Nothing
                End If

                If Not _drLanCaixaGeral.Item("Vl_Lancamento") Is DBNull.Value Then
                    .VlLancamento = CType(_drLanCaixaGeral.Item("Vl_Lancamento"), Decimal)
                Else
                    .VlLancamento = Nothing
                End If

            End With
            _pLanCaixaGeral.Add(_LanCaixaGeralBO)

        End While

    Catch ex As Exception
        Throw ex
    Finally
        BDados.FecharConexao()
        If _drLanCaixaGeral IsNot Nothing Then
            _drLanCaixaGeral.Close()
        End If
    End Try
    Return _pLanCaixaGeral
End Function

''' <summary>
''' Unlike Obter, each key is checked on its own, so any one of the three being 0 throws. Example:
''' (7, 3, 0) fails on NoRecebimento.
''' </summary>
Public Function ObterLanCaixaGeral(ByVal CdPessoaUsuaria As Integer, ByVal NoReceita As Integer, ByVal NoRecebimento As Integer) As LanCaixaGeralBO
    If CdPessoaUsuaria = Nothing Then
        Throw New Exception("Erro na consulta da LanCaixaGeral, não foi informado o CdPessoaUsuaria para pesquisa")
    End If

    If NoReceita = Nothing Then
        Throw New Exception("Erro na consulta da LanCaixaGeral, não foi informado o NoReceita para pesquisa")
    End If

    If NoRecebimento = Nothing Then
        Throw New Exception("Erro na consulta da LanCaixaGeral, não foi informado o NoRecebimento para pesquisa")
    End If

    Dim _LanCaixaGeralDAL As ILanCaixaGeralDAL = FabricaDeDados.FabricarLanCaixaGeralDAL()
    Dim _drLanCaixaGeral As DbDataReader = Nothing
    Dim _LanCaixaGeralBO As LanCaixaGeralBO = Nothing
    Try
        BDados.AbrirConexao()

        ' No _acessoPermitido call here. The lookup runs as soon as the connection is open.
        _drLanCaixaGeral = _LanCaixaGeralDAL._obterLanCaixaGeral(BDados, CdPessoaUsuaria, NoReceita, NoRecebimento)

        ' Only the first row is mapped. The result is Nothing when nothing matches.
        If _drLanCaixaGeral.Read() Then

            _LanCaixaGeralBO = New LanCaixaGeralBO(BDados)
            With _LanCaixaGeralBO

                If Not _drLanCaixaGeral.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
                    .NoLancamentoCaixaGeral = CType(_drLanCaixaGeral.Item("No_LancamentoCaixaGeral"), Integer)
                Else
                    .NoLancamentoCaixaGeral = Nothing
                End If

                If Not _drLanCaixaGeral.Item("No_Recebimento") Is DBNull.Value Then
                    .NoRecebimento = CType(_drLanCaixaGeral.Item("No_Recebimento"), Integer)
                Else
                    .NoRecebimento = Nothing
                End If

                If Not _drLanCaixaGeral.Item("Dt_Lancamento") Is DBNull.Value Then
                    .DtLancamento = CType(_drLanCaixaGeral.Item("Dt_Lancamento"), Date)
                Else
                    .DtLancamento = Nothing
                End If

                ' A null history becomes Nothing here, matching ConsultarCaixaGeralPorReceita
                ' rather than Consultar.
                If Not _drLanCaixaGeral.Item("Ds_Historico") Is DBNull.Value Then
                    .DsHistorico = CType(_drLanCaixaGeral.Item("Ds_Historico"), String)
                Else
                    .DsHistorico = Nothing
                End If

                If Not _drLanCaixaGeral.Item("Vl_Lancamento") Is DBNull.Value Then
                    .VlLancamento = CType(_drLanCaixaGeral.Item("Vl_Lancamento"), Decimal)
                Else
                    .VlLancamento = Nothing
                End If

            End With

        End If
    Catch ex As Exception
        Throw ex
    Finally
        BDados.FecharConexao()
        If _drLanCaixaGeral IsNot Nothing Then
            _drLanCaixaGeral.Close()
        End If
    End Try
    Return _LanCaixaGeralBO
End Function

''' <summary>
''' Lists the ledger entries tied to a payable for the given user. It maps most of the Consultar
''' columns plus Nm_Pessoa, but not Cd_Pagamento or No_CheckSum.
''' </summary>
Public Function CosultarLancamentoCaixaGeralPorContaAPagar(ByVal CdPessoaUsuaria As Integer, ByVal NoContasAPagar As Integer) As List(Of LanCaixaGeralBO)
    Dim _LanCaixaGeralDAL As ILanCaixaGeralDAL = FabricaDeDados.FabricarLanCaixaGeralDAL()
    Dim _drLanCaixaGeral As DbDataReader = Nothing
    Dim _pLanCaixaGeral As New List(Of LanCaixaGeralBO)
    Try
        BDados.AbrirConexao()

        If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

        ' The DAL method name is spelled "_cosultar…", matching this public method's own name.
        _drLanCaixaGeral = _LanCaixaGeralDAL._cosultarLancamentoCaixaGeralPorContaAPagar(BDados, CdPessoaUsuaria, NoContasAPagar)

        While (_drLanCaixaGeral.Read())

            Dim _LanCaixaGeralBO As New LanCaixaGeralBO(BDados)
            With _LanCaixaGeralBO

                If Not _drLanCaixaGeral.Item("Cd_Caixa") Is DBNull.Value Then
                    .CdCaixa = CType(_drLanCaixaGeral.Item("Cd_Caixa"), Integer)
                Else
                    .CdCaixa = Nothing
                End If

                If Not _drLanCaixaGeral.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                    .CdPessoaUsuaria = CType(_drLanCaixaGeral.Item("Cd_PessoaUsuaria"), Integer)
                Else
                    .CdPessoaUsuaria = Nothing
                End If

                If Not _drLanCaixaGeral.Item("Ds_Historico") Is DBNull.Value Then
                    .DsHistorico = CType(_drLanCaixaGeral.Item("Ds_Historico"), String)
                Else
                    .DsHistorico = String.Empty
                End If

                If Not _drLanCaixaGeral.Item("Dt_Conciliacao") Is DBNull.Value Then
                    .DtConciliacao = CType(_drLanCaixaGeral.Item("Dt_Conciliacao"), Date)
                Else
                    .DtConciliacao = Nothing
                End If

                If Not _drLanCaixaGeral.Item("Dt_Lancamento") Is DBNull.Value Then
                    .DtLancamento = CType(_drLanCaixaGeral.Item("Dt_Lancamento"), Date)
                Else
                    .DtLancamento = Nothing
                End If

                If Not _drLanCaixaGeral.Item("Ic_Conciliado") Is DBNull.Value Then
                    .IcConciliado = CType(_drLanCaixaGeral.Item("Ic_Conciliado"), Boolean)
                Else
                    .IcConciliado = Nothing
                End If

                If Not _drLanCaixaGeral.Item("Ic_LancamentoFeitoPeloSistema") Is DBNull.Value Then
                    .IcLancamentoFeitoPeloSistema = CType(_drLanCaixaGeral.Item("Ic_LancamentoFeitoPeloSistema"), Boolean)
                Else
                    .IcLancamentoFeitoPeloSistema = Nothing
                End If

                If Not _drLanCaixaGeral.Item("Ic_Sincronizado") Is DBNull.Value Then
                    .IcSincronizado = CType(_drLanCaixaGeral.Item("Ic_Sincronizado"), Boolean)
                Else
                    .IcSincronizado = Nothing
                End If

                If Not _drLanCaixaGeral.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
                    .NoLancamentoCaixaGeral = CType(_drLanCaixaGeral.Item("No_LancamentoCaixaGeral"), Integer)
                Else
                    .NoLancamentoCaixaGeral = Nothing
                End If

                If Not _drLanCaixaGeral.Item("No_SequenciaLancamentoCaixa") Is DBNull.Value Then
                    .NoSequenciaLancamentoCaixa = CType(_drLanCaixaGeral.Item("No_SequenciaLancamentoCaixa"), Integer)
                Else
                    .NoSequenciaLancamentoCaixa = Nothing
                End If

                If Not _drLanCaixaGeral.Item("Vl_Lancamento") Is DBNull.Value Then
                    .VlLancamento = CType(_drLanCaixaGeral.Item("Vl_Lancamento"), Decimal)
                Else
                    .VlLancamento = Nothing
                End If

                If Not _drLanCaixaGeral.Item("Vl_Saldo") Is DBNull.Value Then
                    .VlSaldo = CType(_drLanCaixaGeral.Item("Vl_Saldo"), Decimal)
                Else
                    .VlSaldo = Nothing
                End If

                If Not _drLanCaixaGeral.Item("Ds_Abertura") Is DBNull.Value Then
                    .DsAbertura = CType(_drLanCaixaGeral.Item("Ds_Abertura"), String)
                Else
                    .DsAbertura = String.Empty
                End If

                If Not _drLanCaixaGeral.Item("No_Sequencial") Is DBNull.Value Then
                    .NoSequencial = CType(_drLanCaixaGeral.Item("No_Sequencial"), String)
                Else
                    .NoSequencial = String.Empty
                End If

                ' Nm_Pessoa is filled only by this query. Objects from other queries keep the
                ' property's starting value.
                If Not _drLanCaixaGeral.Item("Nm_Pessoa") Is DBNull.Value Then
                    .NmPessoa = CType(_drLanCaixaGeral.Item("Nm_Pessoa"), String)
                Else
                    .NmPessoa = String.Empty
                End If

            End With
            _pLanCaixaGeral.Add(_LanCaixaGeralBO)

        End While

    Catch ex As Exception
        Throw ex
    Finally
        BDados.FecharConexao()
        If _drLanCaixaGeral IsNot Nothing Then
            _drLanCaixaGeral.Close()
        End If
    End Try
    Return _pLanCaixaGeral
End Function


''' <summary>
''' Asks the DAL to refresh the general cash balance for the user, on a connection opened and closed
''' here. Nothing is returned, so failures show only as exceptions.
''' </summary>
Public Sub AtualizaSaldoCaixaGeral(ByVal CdPessoaUsuaria As Integer)
    Try
        BDados.AbrirConexao()

        _atualizaSaldoCaixaGeral(CdPessoaUsuaria)

    Catch ex As Exception
        Throw ex
    Finally
        BDados.FecharConexao()
    End Try

End Sub

''' <summary>
''' Returns 0 both when no row comes back and when Vl_Saldo is DBNull. _VlSaldo is a Decimal that
''' starts at 0, and assigning Nothing also stores 0.
''' </summary>
Public Function ObterSaldoCaixaGeral(ByVal CdPessoaUsuaria As Integer) As Decimal
    ' Validação de Preenchimento da Chave
    If CdPessoaUsuaria = Nothing Then
        Throw New Exception("Erro na consulta do saldo em LanCaixaGeral, não foi informado o CdPessoaUsuaria para pesquisa")
    End If

    Dim _LanCaixaGeralDAL As ILanCaixaGeralDAL = FabricaDeDados.FabricarLanCaixaGeralDAL()
    Dim _drLanCaixaGeral As DbDataReader = Nothing
    Dim _VlSaldo As Decimal
    Try
        BDados.AbrirConexao()

        _drLanCaixaGeral = _LanCaixaGeralDAL._obterSaldoCaixaGeral(BDados, CdPessoaUsuaria)

        ' Only the first row's Vl_Saldo is used.
        If _drLanCaixaGeral.Read() Then


            If Not _drLanCaixaGeral.Item("Vl_Saldo") Is DBNull.Value Then
                _VlSaldo = CType(_drLanCaixaGeral.Item("Vl_Saldo"), Decimal)
            Else
                _VlSaldo = Nothing
            End If

        End If
    Catch ex As Exception
        Throw ex
    Finally
        BDados.FecharConexao()
        If _drLanCaixaGeral IsNot Nothing Then
            _drLanCaixaGeral.Close()
        End If
    End Try
    Return _VlSaldo
End Function

Public Function VerificarSeExisteDiferecaoNaLanCaixaGeral(ByVal CdPessoaUsuaria As Integer, ByVal NoLancamentoCaixaGeral As Integer) As LanCaixaGeralBO
    Dim _LanCaixaGeralDAL As ILanCaixaGeralDAL = FabricaDeDados.FabricarLanCaixaGeralDAL()
    Dim _drLanCaixaGeral As DbDataReader = Nothing
    Dim _LanCaixaGeralBO As LanCaixaGeralBO = Nothing
    Try
        BDados.AbrirConexao()


        _drLanCaixaGeral = _LanCaixaGeralDAL._verificarSeExisteDiferecaoNaLanCaixaGeral(BDados, CdPessoaUsuaria, NoLancamentoCaixaGeral)


    Catch ex As Exception
        Throw ex
    Finally
        BDados.FecharConexao()
    End Try
    Return _LanCaixaGeralBO
End Function

''' <summary>
''' Obtem uma lista de LanCaixaGeralBO que não possui relação com suprimento e sangria presentes em uma unica data informada
''' E somente acima de uma hora e maior a do ultimo lançamento de Suprimento
''' </summary>
Friend Function _lancamentoCaixaGeralSemRelacaoSuprimentoESangrias(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As List(Of LanCaixaGeralBO)
' Friend variant with no permission check and no open or close: the caller must hold BDados open.
' It maps the Consultar columns except Cd_Pagamento.
Dim _LanCaixaGeralDAL As ILanCaixaGeralDAL = FabricaDeDados.FabricarLanCaixaGeralDAL()
Dim _drLanCaixaGeral As DbDataReader = Nothing
Dim _pLanCaixaGeral As New List(Of LanCaixaGeralBO)
Try

' The user code and cash box are passed straight through. Which entries qualify is decided by the
' DAL query.
_drLanCaixaGeral = _LanCaixaGeralDAL._lancamentoCaixaGeralSemRelacaoSuprimentoESangrias(BDados, CdPessoaUsuaria, CdCaixa)

While (_drLanCaixaGeral.Read())

Dim _LanCaixaGeralBO As New LanCaixaGeralBO(BDados)
With _LanCaixaGeralBO

	If Not _drLanCaixaGeral.Item("Cd_Caixa") Is DBNull.Value Then
		.CdCaixa = CType(_drLanCaixaGeral.Item("Cd_Caixa"), Integer)
	Else
		.CdCaixa = Nothing
	End If

	If Not _drLanCaixaGeral.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
		.CdPessoaUsuaria = CType(_drLanCaixaGeral.Item("Cd_PessoaUsuaria"), Integer)
	Else
		.CdPessoaUsuaria = Nothing
	End If

	If Not _drLanCaixaGeral.Item("Ds_Historico") Is DBNull.Value Then
		.DsHistorico = CType(_drLanCaixaGeral.Item("Ds_Historico"), String)
	Else
		.DsHistorico = String.Empty
	End If

	If Not _drLanCaixaGeral.Item("Dt_Conciliacao") Is DBNull.Value Then
		.DtConciliacao = CType(_drLanCaixaGeral.Item("Dt_Conciliacao"), Date)
	Else
		.DtConciliacao = Nothing
	End If

	If Not _drLanCaixaGeral.Item("Dt_Lancamento") Is DBNull.Value Then
		.DtLancamento = CType(_drLanCaixaGeral.Item("Dt_Lancamento"), Date)
	Else
		.DtLancamento = Nothing
	End If

	If Not _drLanCaixaGeral.Item("Ic_Conciliado") Is DBNull.Value Then
		.IcConciliado = CType(_drLanCaixaGeral.Item("Ic_Conciliado"), Boolean)
	Else
		.IcConciliado = Nothing
	End If

	If Not _drLanCaixaGeral.Item("Ic_LancamentoFeitoPeloSistema") Is DBNull.Value Then
		.IcLancamentoFeitoPeloSistema = CType(_drLanCaixaGeral.Item("Ic_LancamentoFeitoPeloSistema"), Boolean)
	Else
		.IcLancamentoFeitoPeloSistema = Nothing
	End If

	If Not _drLanCaixaGeral.Item("Ic_Sincronizado") Is DBNull.Value Then
		.IcSincronizado = CType(_drLanCaixaGeral.Item("Ic_Sincronizado"), Boolean)
	Else
		.IcSincronizado = Nothing
	End If

	If Not _drLanCaixaGeral.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
		.NoLancamentoCaixaGeral = CType(_drLanCaixaGeral.Item("No_LancamentoCaixaGeral"), Integer)
	Else
		.NoLancamentoCaixaGeral = Nothing
	End If

	If Not _drLanCaixaGeral.Item("No_SequenciaLancamentoCaixa") Is DBNull.Value Then
		.NoSequenciaLancamentoCaixa = CType(_drLanCaixaGeral.Item("No_SequenciaLancamentoCaixa"), Integer)
	Else
		.NoSequenciaLancamentoCaixa = Nothing
	End If

	If Not _drLanCaixaGeral.Item("Vl_Lancamento") Is DBNull.Value Then
		.VlLancamento = CType(_drLanCaixaGeral.Item("Vl_Lancamento"), Decimal)
	Else
		.VlLancamento = Nothing
	End If

	If Not _drLanCaixaGeral.Item("Vl_Saldo") Is DBNull.Value Then
		.VlSaldo = CType(_drLanCaixaGeral.Item("Vl_Saldo"), Decimal)
	Else
		.VlSaldo = Nothing
	End If

	If Not _drLanCaixaGeral.Item("Ds_Abertura") Is DBNull.Value Then
		.DsAbertura = CType(_drLanCaixaGeral.Item("Ds_Abertura"), String)
	Else
		.DsAbertura = String.Empty
	End If

	If Not _drLanCaixaGeral.Item("No_Sequencial") Is DBNull.Value Then
		.NoSequencial = CType(_drLanCaixaGeral.Item("No_Sequencial"), String)
	Else
		.NoSequencial = String.Empty
	End If
	If Not _drLanCaixaGeral.Item("No_CheckSum") Is DBNull.Value Then
		.NoCheckSum = CType(_drLanCaixaGeral.Item("No_CheckSum"), Integer)
	Else
		.NoCheckSum = Nothing
	End If

End With
_pLanCaixaGeral.Add(_LanCaixaGeralBO)

End While

Catch ex As Exception
Throw ex
Finally
' Only the reader is closed. The caller keeps ownership of the open connection.
If _drLanCaixaGeral IsNot Nothing Then
_drLanCaixaGeral.Close()
End If
End Try
Return _pLanCaixaGeral
End Function

''' <summary>
''' Thin Friend wrappers follow. Each fabricates a DAL and forwards BDados without opening it, so
''' the public counterpart, or another caller already holding the connection, must open it first.
''' </summary>
Friend Sub _incluirConciliacaoEmLote(ByVal CdPessoaUsuaria As Integer, ByVal DtConciliacao As Date, ByVal DsLanCaixaGeral As String)
    Dim _LanCaixaGeralDAL As ILanCaixaGeralDAL = FabricaDeDados.FabricarLanCaixaGeralDAL()
    _LanCaixaGeralDAL._incluirConciliacaoEmLote(BDados, CdPessoaUsuaria, DtConciliacao, DsLanCaixaGeral)
End Sub

''' <summary>
''' Forwards the cash box reconciliation to the DAL on the caller's open connection.
''' </summary>
Friend Sub _incluirConciliacaoDoCaixa(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal DtConciliacao As Date)
    Dim _LanCaixaGeralDAL As ILanCaixaGeralDAL = FabricaDeDados.FabricarLanCaixaGeralDAL()
    _LanCaixaGeralDAL._incluirConciliacaoDoCaixa(BDados, CdPessoaUsuaria, CdCaixa, DtConciliacao)
End Sub

''' <summary>
''' Forwards the list string unchanged. Parsing or validation, if any, happens in the DAL.
''' </summary>
Friend Sub _excluirConciliacaoEmLote(ByVal CdPessoaUsuaria As Integer, ByVal DsLanCaixaGeral As String)
    Dim _LanCaixaGeralDAL As ILanCaixaGeralDAL = FabricaDeDados.FabricarLanCaixaGeralDAL()
    _LanCaixaGeralDAL._excluirConciliacaoEmLote(BDados, CdPessoaUsuaria, DsLanCaixaGeral)
End Sub


''' <summary>
''' Returns the DAL's Boolean as is. AtualizaSaldo wraps this call with opening and closing the
''' connection.
''' </summary>
Friend Function _atualizaSaldo(ByVal CdPessoaUsuaria As Integer) As Boolean
    Dim _LanCaixaGeralDAL As ILanCaixaGeralDAL = FabricaDeDados.FabricarLanCaixaGeralDAL()
    Return _LanCaixaGeralDAL._atualizaSaldo(BDados, CdPessoaUsuaria)

End Function

''' <summary>
''' Used by AtualizaSaldoCaixaGeral, which opens and closes the connection around it.
''' </summary>
Friend Sub _atualizaSaldoCaixaGeral(ByVal CdPessoaUsuaria As Integer)
    Dim _LanCaixaGeralDAL As ILanCaixaGeralDAL = FabricaDeDados.FabricarLanCaixaGeralDAL()
    _LanCaixaGeralDAL._atualizaSaldoCaixaGeral(BDados, CdPessoaUsuaria)

End Sub

''' <summary>
''' Called from IncluirConciliacaoEmLote once for each parsed entry number, on the connection that
''' method opened.
''' </summary>
Friend Function _verificarSeExisteDiferecaoNaLanCaixaGeral(ByVal CdPessoaUsuaria As Integer, ByVal NoLancamentoCaixaGeral As Integer) As LanCaixaGeralBO
    Dim _LanCaixaGeralDAL As ILanCaixaGeralDAL = FabricaDeDados.FabricarLanCaixaGeralDAL()
    Dim _drLanCaixaGeral As DbDataReader = Nothing
    Dim _LanCaixaGeralBO As LanCaixaGeralBO = Nothing
    Try


        _drLanCaixaGeral = _LanCaixaGeralDAL._verificarSeExisteDiferecaoNaLanCaixaGeral(BDados, CdPessoaUsuaria, NoLancamentoCaixaGeral)

        ' A While loop rather than If. When the DAL returns several rows, each one replaces the
        ' previous object and only the last is returned; with no rows the result stays Nothing.
        While (_drLanCaixaGeral.Read())

            _LanCaixaGeralBO = New LanCaixaGeralBO(BDados)
            
            With _LanCaixaGeralBO

                If Not _drLanCaixaGeral.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
                    .NoLancamentoCaixaGeral = CType(_drLanCaixaGeral.Item("No_LancamentoCaixaGeral"), Integer)
                Else
                    .NoLancamentoCaixaGeral = Nothing
                End If

                If Not _drLanCaixaGeral.Item("Vl_Lancamento") Is DBNull.Value Then
                    .VlLancamento = CType(_drLanCaixaGeral.Item("Vl_Lancamento"), Decimal)
                Else
                    .VlLancamento = Nothing
                End If

                ' Vl_LancamentoFluxoCaixa is the amount IncluirConciliacaoEmLote shows beside
                ' Vl_Lancamento in its difference message.
                If Not _drLanCaixaGeral.Item("Vl_LancamentoFluxoCaixa") Is DBNull.Value Then
                    .VlLancamentoFluxoCaixa = CType(_drLanCaixaGeral.Item("Vl_LancamentoFluxoCaixa"), Decimal)
                Else
                    .VlLancamentoFluxoCaixa = Nothing
                End If

            End With
           
        End While

    Catch ex As Exception
        Throw ex
    Finally
        If _drLanCaixaGeral IsNot Nothing Then
            _drLanCaixaGeral.Close()
        End If
    End Try
    ' Nothing means no difference row. IncluirConciliacaoEmLote then adds nothing to its message
    ' for this entry.
    Return _LanCaixaGeralBO
End Function
End Class
