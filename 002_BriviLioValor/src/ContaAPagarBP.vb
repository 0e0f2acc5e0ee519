' Business layer for contas a pagar. It reads rows through DAL objects from FabricaDeDados and
' turns them into ContaAPagarBO, LanCcBancariaBO, LanCaixaGeralBO and PagamentoDeContaBO lists. It
' writes by handing BOs its own BancoDeDados so that they persist themselves. Most public methods
' open the shared connection, call _acessoPermitido where they do, do their work and close the
' connection in Finally; the helpers whose names start with an underscore mostly skip the open and
' close and rely on a caller that already opened it. The payment, save and delete flows run inside
' a TransactionScope with RequiresNew, so an exception before Complete leaves the scope
' uncompleted and its transaction is rolled back on dispose. A payment is a PagamentoBO tied to
' the conta by a PagamentoDeContaBO and to a cash, bank or person-account entry by a matching
' PagamentoPor link row, and the delete flows remove those rows link-first.
Imports BriviLio.Valor.Comum
Imports System.Transactions
Imports System.Data.Common
Imports BriviLio.Valor.OFX

''' <summary>
''' Each instance holds one BancoDeDados, and every BO it creates or receives is bound to that same
''' object, either through the BO constructor or through DefinirBDados, so all of them share its
''' connection state.
''' </summary>
Public Class ContaAPagarBP

    ''' <summary>
    ''' Set once by a constructor and never replaced afterwards; public methods call AbrirConexao
    ''' and FecharConexao on it around each operation, and every BO built here receives this same
    ''' object.
    ''' </summary>
    Private _BDados As BriviLio.Valor.Comum.BancoDeDados
    ''' <summary>
    ''' Passed to Contexto._obterUsuario inside _acessoPermitido and forwarded to
    ''' ContaAPagarDeDespesaBP; its CdFuncionario is written on payments created from an OFX
    ''' extrato.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    Public Delegate Sub AndamentoContaAPagarEventHandler(ByVal DsAndamento As String)
    Public Event AndamentoContaAPagar As AndamentoContaAPagarEventHandler

    ''' <summary>
    ''' Always throws, so every instance has to be built either with a module or with an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ContaAPagarBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module value creates a BancoDeDados for that same module. A value not listed in
    ''' the Select Case leaves _BDados as Nothing, and the first BDados.AbrirConexao call then fails
    ''' with a NullReferenceException. Both parameters are ByRef but are only read here.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro)
            Case Enumerador.ModuloSistema.Faturamento
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Faturamento)
            Case Enumerador.ModuloSistema.Estoque
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Estoque)
            Case Enumerador.ModuloSistema.Fiscal
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Fiscal)
            Case Enumerador.ModuloSistema.Comum
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Comum)
            Case Enumerador.ModuloSistema.Contabil
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Contabil)
            Case Enumerador.ModuloSistema.Compra
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Compra)
            Case Enumerador.ModuloSistema.VendaDelivery
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.VendaDelivery)
            Case Enumerador.ModuloSistema.TabelaFixa
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.TabelaFixa)
            Case Enumerador.ModuloSistema.Ativo
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Ativo)
            Case Enumerador.ModuloSistema.DFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.DFe)
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already holds, so this BP reads and writes through the same
    ''' object, and through whatever connection that object has open, instead of creating a new one
    ''' for a module.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Filters default to 0, empty strings and Nothing, which for the DateTime parameters is
    ''' DateTime.MinValue. They are handed unchanged to the DAL's _consultar, which decides which of
    ''' them restrict the query. When nothing matches, the result is an empty list, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional CdFornecedor As Integer = 0, _
                                Optional CdFPag As Byte = 0, _
                                Optional CdPessoaUsuaria As Integer = 0, _
                                Optional DtLancamentoInicial As DateTime = Nothing, _
                                Optional DtLancamentoFinal As DateTime = Nothing, _
                                Optional DtVencimentoInicial As DateTime = Nothing, _
                                Optional DtVencimentoFinal As DateTime = Nothing, _
                                Optional IdDocumentoFornecedor As String = "", _
                                Optional NoContasAPagar As Integer = 0, _
                                Optional NoSeqDespesa As Integer = 0, _
                                Optional NoSituacao As Byte = 0, _
                                Optional NmFornecedor As String = "" _
                                ) As List(Of ContaAPagarBO)

        Dim oDAL As IContaAPagarDAL = FabricaDeDados.FabricarContaAPagarDAL()
        Dim oDr As DbDataReader = Nothing
        Dim ContaAPagarBO As ContaAPagarBO
        Dim LstContaAPagar As New List(Of BriviLio.Valor.ContaAPagarBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through Contexto._obterUsuario with BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader stays open while the loop consumes it; the Finally closes both the reader
            ' and the connection even when a row conversion throws halfway through.
            oDr = oDAL._consultar(BDados _
                                , CdFornecedor _
                                , CdFPag _
                                , CdPessoaUsuaria _
                                , DtLancamentoInicial _
                                , DtLancamentoFinal _
                                , DtVencimentoInicial _
                                , DtVencimentoFinal _
                                , IdDocumentoFornecedor _
                                , NoContasAPagar _
                                , NoSeqDespesa _
                                , NoSituacao _
                                , NmFornecedor _
                                )

            Do While oDr.Read()
                ' Each BO receives BDados so that it can later load or save itself through the
                ' same object. A null column falls back to 0, False, String.Empty or Nothing. A
                ' non-null value is assigned through VB's implicit conversion from Object, so a
                ' column that cannot convert to the property type throws and aborts the whole
                ' query.
                ContaAPagarBO = New ContaAPagarBO(BDados)
                With ContaAPagarBO
                    If oDr("Cd_BancoContaAPagar") IsNot DBNull.Value Then .CdBancoContaAPagar = oDr("Cd_BancoContaAPagar") Else .CdBancoContaAPagar = 0
                    If oDr("Cd_FPag") IsNot DBNull.Value Then .CdFPag = oDr("Cd_FPag") Else .CdFPag = 0
                    If oDr("Cd_Pessoa") IsNot DBNull.Value Then .CdPessoa = oDr("Cd_Pessoa") Else .CdPessoa = 0
                    If oDr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = oDr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If oDr("Cd_TipoContaAPagar") IsNot DBNull.Value Then .CdTipoContaAPagar = oDr("Cd_TipoContaAPagar") Else .CdTipoContaAPagar = 0
                    If oDr("Dt_Lancamento") IsNot DBNull.Value Then .DtLancamento = oDr("Dt_Lancamento") Else .DtLancamento = Nothing
                    If oDr("Dt_Vencimento") IsNot DBNull.Value Then .DtVencimento = oDr("Dt_Vencimento") Else .DtVencimento = Nothing
                    If oDr("Ic_LancamentoFeitoPeloSistema") IsNot DBNull.Value Then .IcLancamentoFeitoPeloSistema = oDr("Ic_LancamentoFeitoPeloSistema") Else .IcLancamentoFeitoPeloSistema = False
                    If oDr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = oDr("Ic_Sincronizado") Else .IcSincronizado = False
                    If oDr("Id_DocumentoFornecedor") IsNot DBNull.Value Then .IdDocumentoFornecedor = oDr("Id_DocumentoFornecedor") Else .IdDocumentoFornecedor = String.Empty
                    If oDr("No_CodigoBarras") IsNot DBNull.Value Then .NoCodigoBarras = oDr("No_CodigoBarras") Else .NoCodigoBarras = String.Empty
                    If oDr("No_ContasAPagar") IsNot DBNull.Value Then .NoContasAPagar = oDr("No_ContasAPagar") Else .NoContasAPagar = 0
                    If oDr("No_SeqDespesa") IsNot DBNull.Value Then .NoSeqDespesa = oDr("No_SeqDespesa") Else .NoSeqDespesa = 0
                    If oDr("No_Situacao") IsNot DBNull.Value Then .NoSituacao = oDr("No_Situacao") Else .NoSituacao = 0
                    If oDr("Qt_DiasProtesto") IsNot DBNull.Value Then .QtDiasProtesto = oDr("Qt_DiasProtesto") Else .QtDiasProtesto = 0
                    If oDr("Vl_Acrescimo") IsNot DBNull.Value Then .VlAcrescimo = oDr("Vl_Acrescimo") Else .VlAcrescimo = 0
                    If oDr("Vl_Debito") IsNot DBNull.Value Then .VlDebito = oDr("Vl_Debito") Else .VlDebito = 0
                    If oDr("Vl_Descontos") IsNot DBNull.Value Then .VlDescontos = oDr("Vl_Descontos") Else .VlDescontos = 0
                    If oDr("Vl_MoraDiaria") IsNot DBNull.Value Then .VlMoraDiaria = oDr("Vl_MoraDiaria") Else .VlMoraDiaria = 0
                    If oDr("Vl_MoraMulta") IsNot DBNull.Value Then .VlMoraMulta = oDr("Vl_MoraMulta") Else .VlMoraMulta = 0
                    If oDr("Vl_Pagamentos") IsNot DBNull.Value Then .VlPagamentos = oDr("Vl_Pagamentos") Else .VlPagamentos = 0
                    If oDr("Vl_SaldoDebito") IsNot DBNull.Value Then .VlSaldoDebito = oDr("Vl_SaldoDebito") Else .VlSaldoDebito = 0
                    If oDr("Nm_Fornecedor") IsNot DBNull.Value Then .NmFornecedor = oDr("Nm_Fornecedor") Else .NmFornecedor = String.Empty
                    If oDr("Ds_ContaAPagar") IsNot DBNull.Value Then .DsContaAPagar = oDr("Ds_ContaAPagar") Else .DsContaAPagar = String.Empty
                    If oDr("Ds_Situacao") IsNot DBNull.Value Then .DsSituacao = oDr("Ds_Situacao") Else .DsSituacao = String.Empty
                    If oDr("Ds_FPag") IsNot DBNull.Value Then .DsFPag = oDr("Ds_FPag") Else .DsFPag = String.Empty
                    If oDr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = oDr("No_CheckSum") Else .NoCheckSum = 0
                End With
                LstContaAPagar.Add(ContaAPagarBO)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not oDr Is Nothing Then oDr.Close()
        End Try

        Return LstContaAPagar

    End Function

    ''' <summary>
    ''' Only the case where both keys are 0 is rejected; a call with just one of them at 0 reaches
    ''' the DAL as it is. Returns Nothing when the reader has no row, and reads only the first row
    ''' if the DAL returns more than one.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef NoContasAPagar As Integer) As ContaAPagarBO

        If CdPessoaUsuaria = 0 And NoContasAPagar = 0 Then
            Throw New Exception("Erro na consulta da ContaAPagar, não foi informado o código para pesquisa")
        End If

        Dim oDAL As IContaAPagarDAL = FabricaDeDados.FabricarContaAPagarDAL()
        Dim oDr As DbDataReader = Nothing
        Dim ContaAPagarBO As ContaAPagarBO = Nothing

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            oDr = oDAL._obter(BDados, CdPessoaUsuaria, NoContasAPagar)
            If oDr.Read() Then
                ContaAPagarBO = New ContaAPagarBO(BDados)
                With ContaAPagarBO
                    If oDr("Cd_BancoContaAPagar") IsNot DBNull.Value Then .CdBancoContaAPagar = oDr("Cd_BancoContaAPagar") Else .CdBancoContaAPagar = 0
                    If oDr("Cd_FPag") IsNot DBNull.Value Then .CdFPag = oDr("Cd_FPag") Else .CdFPag = 0
                    If oDr("Cd_Pessoa") IsNot DBNull.Value Then .CdPessoa = oDr("Cd_Pessoa") Else .CdPessoa = 0
                    If oDr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = oDr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If oDr("Cd_TipoContaAPagar") IsNot DBNull.Value Then .CdTipoContaAPagar = oDr("Cd_TipoContaAPagar") Else .CdTipoContaAPagar = 0
                    If oDr("Dt_Lancamento") IsNot DBNull.Value Then .DtLancamento = oDr("Dt_Lancamento") Else .DtLancamento = Nothing
                    If oDr("Dt_Vencimento") IsNot DBNull.Value Then .DtVencimento = oDr("Dt_Vencimento") Else .DtVencimento = Nothing
                    If oDr("Ic_LancamentoFeitoPeloSistema") IsNot DBNull.Value Then .IcLancamentoFeitoPeloSistema = oDr("Ic_LancamentoFeitoPeloSistema") Else .IcLancamentoFeitoPeloSistema = False
                    If oDr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = oDr("Ic_Sincronizado") Else .IcSincronizado = False
                    If oDr("Id_DocumentoFornecedor") IsNot DBNull.Value Then .IdDocumentoFornecedor = oDr("Id_DocumentoFornecedor") Else .IdDocumentoFornecedor = String.Empty
                    If oDr("No_CodigoBarras") IsNot DBNull.Value Then .NoCodigoBarras = oDr("No_CodigoBarras") Else .NoCodigoBarras = String.Empty
                    If oDr("No_ContasAPagar") IsNot DBNull.Value Then .NoContasAPagar = oDr("No_ContasAPagar") Else .NoContasAPagar = 0
                    If oDr("No_SeqDespesa") IsNot DBNull.Value Then .NoSeqDespesa = oDr("No_SeqDespesa") Else .NoSeqDespesa = 0
                    If oDr("No_Situacao") IsNot DBNull.Value Then .NoSituacao = oDr("No_Situacao") Else .NoSituacao = 0
                    If oDr("Qt_DiasProtesto") IsNot DBNull.Value Then .QtDiasProtesto = oDr("Qt_DiasProtesto") Else .QtDiasProtesto = 0
                    If oDr("Vl_Acrescimo") IsNot DBNull.Value Then .VlAcrescimo = oDr("Vl_Acrescimo") Else .VlAcrescimo = 0
                    If oDr("Vl_Debito") IsNot DBNull.Value Then .VlDebito = oDr("Vl_Debito") Else .VlDebito = 0
                    If oDr("Vl_Descontos") IsNot DBNull.Value Then .VlDescontos = oDr("Vl_Descontos") Else .VlDescontos = 0
                    If oDr("Vl_MoraDiaria") IsNot DBNull.Value Then .VlMoraDiaria = oDr("Vl_MoraDiaria") Else .VlMoraDiaria = 0
                    If oDr("Vl_MoraMulta") IsNot DBNull.Value Then .VlMoraMulta = oDr("Vl_MoraMulta") Else .VlMoraMulta = 0
                    If oDr("Vl_Pagamentos") IsNot DBNull.Value Then .VlPagamentos = oDr("Vl_Pagamentos") Else .VlPagamentos = 0
                    If oDr("Vl_SaldoDebito") IsNot DBNull.Value Then .VlSaldoDebito = oDr("Vl_SaldoDebito") Else .VlSaldoDebito = 0
                    If oDr("Nm_Fornecedor") IsNot DBNull.Value Then .NmFornecedor = oDr("Nm_Fornecedor") Else .NmFornecedor = String.Empty
                    If oDr("Ds_ContaAPagar") IsNot DBNull.Value Then .DsContaAPagar = oDr("Ds_ContaAPagar") Else .DsContaAPagar = String.Empty
                    If oDr("Ds_Situacao") IsNot DBNull.Value Then .DsSituacao = oDr("Ds_Situacao") Else .DsSituacao = String.Empty
                    If oDr("Ds_FPag") IsNot DBNull.Value Then .DsFPag = oDr("Ds_FPag") Else .DsFPag = String.Empty
                    If oDr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = oDr("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not oDr Is Nothing Then oDr.Close()
        End Try

        Return ContaAPagarBO

    End Function

    ''' <summary>
    ''' Same query and mapping as Consultar, but BDados is neither opened nor closed here, so the
    ''' method can run inside a caller's open connection and transaction. The caller must open the
    ''' connection first, because _acessoPermitido and the DAL both use it; the Finally closes only
    ''' the reader.
    ''' </summary>
    Friend Function _consultar(Optional CdFornecedor As Integer = 0, _
                                Optional CdFPag As Byte = 0, _
                                Optional CdPessoaUsuaria As Integer = 0, _
                                Optional DtLancamentoInicial As DateTime = Nothing, _
                                Optional DtLancamentoFinal As DateTime = Nothing, _
                                Optional DtVencimentoInicial As DateTime = Nothing, _
                                Optional DtVencimentoFinal As DateTime = Nothing, _
                                Optional IdDocumentoFornecedor As String = "", _
                                Optional NoContasAPagar As Integer = 0, _
                                Optional NoSeqDespesa As Integer = 0, _
                                Optional NoSituacao As Byte = 0, _
                                Optional NmFornecedor As String = "" _
                                ) As List(Of ContaAPagarBO)

        Dim oDAL As IContaAPagarDAL = FabricaDeDados.FabricarContaAPagarDAL()
        Dim oDr As DbDataReader = Nothing
        Dim ContaAPagarBO As ContaAPagarBO
        Dim LstContaAPagar As New List(Of BriviLio.Valor.ContaAPagarBO)
        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            oDr = oDAL._consultar(BDados _
                                , CdFornecedor _
                                , CdFPag _
                                , CdPessoaUsuaria _
                                , DtLancamentoInicial _
                                , DtLancamentoFinal _
                                , DtVencimentoInicial _
                                , DtVencimentoFinal _
                                , IdDocumentoFornecedor _
                                , NoContasAPagar _
                                , NoSeqDespesa _
                                , NoSituacao _
                                , NmFornecedor _
                                )

            Do While oDr.Read()
                ContaAPagarBO = New ContaAPagarBO(BDados)
                With ContaAPagarBO
                    If oDr("Cd_BancoContaAPagar") IsNot DBNull.Value Then .CdBancoContaAPagar = oDr("Cd_BancoContaAPagar") Else .CdBancoContaAPagar = 0
                    If oDr("Cd_FPag") IsNot DBNull.Value Then .CdFPag = oDr("Cd_FPag") Else .CdFPag = 0
                    If oDr("Cd_Pessoa") IsNot DBNull.Value Then .CdPessoa = oDr("Cd_Pessoa") Else .CdPessoa = 0
                    If oDr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = oDr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If oDr("Cd_TipoContaAPagar") IsNot DBNull.Value Then .CdTipoContaAPagar = oDr("Cd_TipoContaAPagar") Else .CdTipoContaAPagar = 0
                    If oDr("Dt_Lancamento") IsNot DBNull.Value Then .DtLancamento = oDr("Dt_Lancamento") Else .DtLancamento = Nothing
                    If oDr("Dt_Vencimento") IsNot DBNull.Value Then .DtVencimento = oDr("Dt_Vencimento") Else .DtVencimento = Nothing
                    If oDr("Ic_LancamentoFeitoPeloSistema") IsNot DBNull.Value Then .IcLancamentoFeitoPeloSistema = oDr("Ic_LancamentoFeitoPeloSistema") Else .IcLancamentoFeitoPeloSistema = False
                    If oDr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = oDr("Ic_Sincronizado") Else .IcSincronizado = False
                    If oDr("Id_DocumentoFornecedor") IsNot DBNull.Value Then .IdDocumentoFornecedor = oDr("Id_DocumentoFornecedor") Else .IdDocumentoFornecedor = String.Empty
                    If oDr("No_CodigoBarras") IsNot DBNull.Value Then .NoCodigoBarras = oDr("No_CodigoBarras") Else .NoCodigoBarras = String.Empty
                    If oDr("No_ContasAPagar") IsNot DBNull.Value Then .NoContasAPagar = oDr("No_ContasAPagar") Else .NoContasAPagar = 0
                    If oDr("No_SeqDespesa") IsNot DBNull.Value Then .NoSeqDespesa = oDr("No_SeqDespesa") Else .NoSeqDespesa = 0
                    If oDr("No_Situacao") IsNot DBNull.Value Then .NoSituacao = oDr("No_Situacao") Else .NoSituacao = 0
                    If oDr("Qt_DiasProtesto") IsNot DBNull.Value Then .QtDiasProtesto = oDr("Qt_DiasProtesto") Else .QtDiasProtesto = 0
                    If oDr("Vl_Acrescimo") IsNot DBNull.Value Then .VlAcrescimo = oDr("Vl_Acrescimo") Else .VlAcrescimo = 0
                    If oDr("Vl_Debito") IsNot DBNull.Value Then .VlDebito = oDr("Vl_Debito") Else .VlDebito = 0
                    If oDr("Vl_Descontos") IsNot DBNull.Value Then .VlDescontos = oDr("Vl_Descontos") Else .VlDescontos = 0
                    If oDr("Vl_MoraDiaria") IsNot DBNull.Value Then .VlMoraDiaria = oDr("Vl_MoraDiaria") Else .VlMoraDiaria = 0
                    If oDr("Vl_MoraMulta") IsNot DBNull.Value Then .VlMoraMulta = oDr("Vl_MoraMulta") Else .VlMoraMulta = 0
                    If oDr("Vl_Pagamentos") IsNot DBNull.Value Then .VlPagamentos = oDr("Vl_Pagamentos") Else .VlPagamentos = 0
                    If oDr("Vl_SaldoDebito") IsNot DBNull.Value Then .VlSaldoDebito = oDr("Vl_SaldoDebito") Else .VlSaldoDebito = 0
                    If oDr("Nm_Fornecedor") IsNot DBNull.Value Then .NmFornecedor = oDr("Nm_Fornecedor") Else .NmFornecedor = String.Empty
                    If oDr("Ds_ContaAPagar") IsNot DBNull.Value Then .DsContaAPagar = oDr("Ds_ContaAPagar") Else .DsContaAPagar = String.Empty
                    If oDr("Ds_Situacao") IsNot DBNull.Value Then .DsSituacao = oDr("Ds_Situacao") Else .DsSituacao = String.Empty
                    If oDr("Ds_FPag") IsNot DBNull.Value Then .DsFPag = oDr("Ds_FPag") Else .DsFPag = String.Empty
                    If oDr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = oDr("No_CheckSum") Else .NoCheckSum = 0
                End With
                LstContaAPagar.Add(ContaAPagarBO)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            If Not oDr Is Nothing Then oDr.Close()
        End Try

        Return LstContaAPagar

    End Function

    ''' <summary>
    ''' Same as Obter, with the connection left to the caller. The check for both keys being 0 still
    ''' runs before any DAL call.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef NoContasAPagar As Integer) As ContaAPagarBO

        If CdPessoaUsuaria = 0 And NoContasAPagar = 0 Then
            Throw New Exception("Erro na consulta da ContaAPagar, não foi informado o código para pesquisa")
        End If

        Dim oDAL As IContaAPagarDAL = FabricaDeDados.FabricarContaAPagarDAL()
        Dim oDr As DbDataReader = Nothing
        Dim ContaAPagarBO As ContaAPagarBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            oDr = oDAL._obter(BDados, CdPessoaUsuaria, NoContasAPagar)
            If oDr.Read() Then
                ContaAPagarBO = New ContaAPagarBO(BDados)
                With ContaAPagarBO
                    If oDr("Cd_BancoContaAPagar") IsNot DBNull.Value Then .CdBancoContaAPagar = oDr("Cd_BancoContaAPagar") Else .CdBancoContaAPagar = 0
                    If oDr("Cd_FPag") IsNot DBNull.Value Then .CdFPag = oDr("Cd_FPag") Else .CdFPag = 0
                    If oDr("Cd_Pessoa") IsNot DBNull.Value Then .CdPessoa = oDr("Cd_Pessoa") Else .CdPessoa = 0
                    If oDr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = oDr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If oDr("Cd_TipoContaAPagar") IsNot DBNull.Value Then .CdTipoContaAPagar = oDr("Cd_TipoContaAPagar") Else .CdTipoContaAPagar = 0
                    If oDr("Dt_Lancamento") IsNot DBNull.Value Then .DtLancamento = oDr("Dt_Lancamento") Else .DtLancamento = Nothing
                    If oDr("Dt_Vencimento") IsNot DBNull.Value Then .DtVencimento = oDr("Dt_Vencimento") Else .DtVencimento = Nothing
                    If oDr("Ic_LancamentoFeitoPeloSistema") IsNot DBNull.Value Then .IcLancamentoFeitoPeloSistema = oDr("Ic_LancamentoFeitoPeloSistema") Else .IcLancamentoFeitoPeloSistema = False
                    If oDr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = oDr("Ic_Sincronizado") Else .IcSincronizado = False
                    If oDr("Id_DocumentoFornecedor") IsNot DBNull.Value Then .IdDocumentoFornecedor = oDr("Id_DocumentoFornecedor") Else .IdDocumentoFornecedor = String.Empty
                    If oDr("No_CodigoBarras") IsNot DBNull.Value Then .NoCodigoBarras = oDr("No_CodigoBarras") Else .NoCodigoBarras = String.Empty
                    If oDr("No_ContasAPagar") IsNot DBNull.Value Then .NoContasAPagar = oDr("No_ContasAPagar") Else .NoContasAPagar = 0
                    If oDr("No_SeqDespesa") IsNot DBNull.Value Then .NoSeqDespesa = oDr("No_SeqDespesa") Else .NoSeqDespesa = 0
                    If oDr("No_Situacao") IsNot DBNull.Value Then .NoSituacao = oDr("No_Situacao") Else .NoSituacao = 0
                    If oDr("Qt_DiasProtesto") IsNot DBNull.Value Then .QtDiasProtesto = oDr("Qt_DiasProtesto") Else .QtDiasProtesto = 0
                    If oDr("Vl_Acrescimo") IsNot DBNull.Value Then .VlAcrescimo = oDr("Vl_Acrescimo") Else .VlAcrescimo = 0
                    If oDr("Vl_Debito") IsNot DBNull.Value Then .VlDebito = oDr("Vl_Debito") Else .VlDebito = 0
                    If oDr("Vl_Descontos") IsNot DBNull.Value Then .VlDescontos = oDr("Vl_Descontos") Else .VlDescontos = 0
                    If oDr("Vl_MoraDiaria") IsNot DBNull.Value Then .VlMoraDiaria = oDr("Vl_MoraDiaria") Else .VlMoraDiaria = 0
                    If oDr("Vl_MoraMulta") IsNot DBNull.Value Then .VlMoraMulta = oDr("Vl_MoraMulta") Else .VlMoraMulta = 0
                    If oDr("Vl_Pagamentos") IsNot DBNull.Value Then .VlPagamentos = oDr("Vl_Pagamentos") Else .VlPagamentos = 0
                    If oDr("Vl_SaldoDebito") IsNot DBNull.Value Then .VlSaldoDebito = oDr("Vl_SaldoDebito") Else .VlSaldoDebito = 0
                    If oDr("Nm_Fornecedor") IsNot DBNull.Value Then .NmFornecedor = oDr("Nm_Fornecedor") Else .NmFornecedor = String.Empty
                    If oDr("Ds_ContaAPagar") IsNot DBNull.Value Then .DsContaAPagar = oDr("Ds_ContaAPagar") Else .DsContaAPagar = String.Empty
                    If oDr("Ds_Situacao") IsNot DBNull.Value Then .DsSituacao = oDr("Ds_Situacao") Else .DsSituacao = String.Empty
                    If oDr("Ds_FPag") IsNot DBNull.Value Then .DsFPag = oDr("Ds_FPag") Else .DsFPag = String.Empty
                    If oDr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = oDr("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If Not oDr Is Nothing Then oDr.Close()
        End Try

        Return ContaAPagarBO

    End Function

    ''' <summary>
    ''' The permission check runs on a short-lived connection that is closed before the
    ''' TransactionScope is created. The connection used for the saves is therefore opened while the
    ''' new transaction is already ambient.
    ''' </summary>
    Public Sub Salvar(ByRef ContaAPagarBO As List(Of ContaAPagarBO))

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ' Only BOs whose FoiAtualizado is True are saved. An empty list, or one with no
                ' updated items, completes the transaction with nothing written. Each BO is
                ' pointed at this BP's BancoDeDados before _salvar, so all of them write through
                ' one object.
                For Each oContaAPagarBO As ContaAPagarBO In ContaAPagarBO
                    If oContaAPagarBO.FoiAtualizado Then
                        oContaAPagarBO.DefinirBDados(BDados)
                        oContaAPagarBO._salvar()
                    End If
                Next

                ' Complete is reached only if every _salvar returned normally. If, say, the third
                ' of five updated items throws, Complete is skipped, and disposing the scope rolls
                ' back the first two saves as well.
                Transacao.Complete()
            End Using

        Catch ex As Exception

            Throw ex

        Finally

            ' Runs after the Using has disposed the scope, whether or not the scope was completed.
            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Same two-phase open as the list overload, but for a single BO and without the FoiAtualizado
    ''' filter: _salvar is always called.
    ''' </summary>
    Public Sub Salvar(ByRef ContaAPagarBO As ContaAPagarBO)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ContaAPagarBO.DefinirBDados(BDados)
                ContaAPagarBO._salvar()
                Transacao.Complete()
            End Using

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Checks the "Incluir" permission and returns an empty BO bound to BDados. The Finally closes
    ''' the connection as the method returns, so the BO holds the BancoDeDados object but not an
    ''' open connection.
    ''' </summary>
    Public Function Novo() As ContaAPagarBO

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New ContaAPagarBO(BDados)

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Function

    ''' <summary>
    ''' Returns the value of ContaAPagar._incluir unchanged; IncluirPagamentoDespesa uses that value
    ''' as the new NoContasAPagar and treats any value above 0 as success. Unlike Salvar, this
    ''' method creates no TransactionScope.
    ''' </summary>
    Public Function Incluir(ByRef ContaAPagar As ContaAPagarBO) As Integer

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ContaAPagar.DefinirBDados(BDados)
            Return ContaAPagar._incluir()

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Function

    ''' <summary>
    ''' Checks "Alterar" and calls _alterar on the given BO through this BP's BancoDeDados, without
    ''' a TransactionScope of its own.
    ''' </summary>
    Public Sub Alterar(ByRef ContaAPagar As ContaAPagarBO)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ContaAPagar.DefinirBDados(BDados)
            ContaAPagar._alterar()

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Every BO in the list is deleted, with no FoiAtualizado filter, inside one RequiresNew
    ''' transaction. Either all of the deletions commit or none of them do.
    ''' </summary>
    Public Sub Excluir(ByRef ContaAPagarBO As List(Of ContaAPagarBO), Optional IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each oContaAPagarBO As ContaAPagarBO In ContaAPagarBO
                    oContaAPagarBO.DefinirBDados(BDados)
                    oContaAPagarBO._excluir()
                Next
                Transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-BO form of the list overload: same permission check, same close and reopen around a
    ''' RequiresNew scope.
    ''' </summary>
    Public Sub Excluir(ByRef ContaAPagarBO As ContaAPagarBO, Optional IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                ContaAPagarBO.DefinirBDados(BDados)
                ContaAPagarBO._excluir()

                Transacao.Complete()
            End Using

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Always builds the despesa BP for the Financeiro module, whatever module this instance was
    ''' created with, and passes it the same user. The new BP gets its own BancoDeDados rather than
    ''' sharing _BDados.
    ''' </summary>
    Public Function _ContaAPagarDeDespesaBP() As ContaAPagarDeDespesaBP
        Dim oBP As New ContaAPagarDeDespesaBP(Enumerador.ModuloSistema.Financeiro, usuarioVO)
        Return oBP
    End Function


    ''' <summary>
    ''' Loads the user through Contexto._obterUsuario first, so BDados must already be open, and a
    ''' failing load throws before the method name is examined. "Consultar", "Incluir", "Alterar",
    ''' "Excluir" and "Impremir" each return True. Any other string, including a differently spelled
    ''' one, throws ErroGenericoException with the name in its message. Callers throw their own
    ''' message when the result is False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

#Region "Definição inicial da variáveis"
        Dim blnRetorno As Boolean = False
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

#End Region

        Select Case dsMetodo

            Case "Consultar"
                blnRetorno = True

            Case "Incluir"
                blnRetorno = True

            Case "Alterar"
                blnRetorno = True

            Case "Excluir"
                blnRetorno = True

            Case "Impremir"
                blnRetorno = True

            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

        Return blnRetorno

    End Function

#Region " Métodos de Negócio"

    ''' <summary>
    ''' Hands the user code and the date to the DAL's _contaAPagarEmAbertoVencimentoMenorIgualA and
    ''' maps only the columns listed below. Every other property of each BO keeps whatever the
    ''' ContaAPagarBO constructor gave it.
    ''' </summary>
    Public Function ContaAPagarEmAbertoVencimentoMenorIgualA(CdPessoaUsuaria As Integer, DtVencimento As DateTime) As List(Of ContaAPagarBO)

        Dim oDAL As IContaAPagarDAL = FabricaDeDados.FabricarContaAPagarDAL()
        Dim oDr As DbDataReader = Nothing
        Dim ContaAPagarBO As ContaAPagarBO
        Dim LstContaAPagar As New List(Of BriviLio.Valor.ContaAPagarBO)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            oDr = oDAL._contaAPagarEmAbertoVencimentoMenorIgualA(BDados, CdPessoaUsuaria, DtVencimento)

            Do While oDr.Read()

                ContaAPagarBO = New ContaAPagarBO(BDados)
                With ContaAPagarBO
                    If oDr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = oDr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If oDr("No_ContasAPagar") IsNot DBNull.Value Then .NoContasAPagar = oDr("No_ContasAPagar") Else .NoContasAPagar = 0
                    If oDr("Nm_Pessoa") IsNot DBNull.Value Then .NmPessoa = oDr("Nm_Pessoa") Else .NmPessoa = String.Empty
                    ' Nm_Pessoa is copied into NmFornecedor as well, so code that reads
                    ' NmFornecedor, as the payment historico strings do, finds the name on these
                    ' rows too.
                    .NmFornecedor = .NmPessoa
                    If oDr("Id_DocumentoFornecedor") IsNot DBNull.Value Then .IdDocumentoFornecedor = oDr("Id_DocumentoFornecedor") Else .IdDocumentoFornecedor = String.Empty
                    If oDr("Cd_Banco") IsNot DBNull.Value Then .CdBanco = oDr("Cd_Banco") Else .CdBanco = 0
                    If oDr("Nm_Banco") IsNot DBNull.Value Then .NmBanco = oDr("Nm_Banco") Else .NmBanco = String.Empty
                    If oDr("No_Situacao") IsNot DBNull.Value Then .NoSituacao = oDr("No_Situacao") Else .NoSituacao = 0
                    If oDr("Dt_Vencimento") IsNot DBNull.Value Then .DtVencimento = oDr("Dt_Vencimento") Else .DtVencimento = Nothing
                    If oDr("Vl_Debito") IsNot DBNull.Value Then .VlDebito = oDr("Vl_Debito") Else .VlDebito = 0
                    If oDr("Vl_Pagamentos") IsNot DBNull.Value Then .VlPagamentos = oDr("Vl_Pagamentos") Else .VlPagamentos = 0
                    If oDr("Vl_SaldoDebito") IsNot DBNull.Value Then .VlSaldoDebito = oDr("Vl_SaldoDebito") Else .VlSaldoDebito = 0
                    If oDr("Ds_Situacao") IsNot DBNull.Value Then .DsSituacao = oDr("Ds_Situacao") Else .DsSituacao = String.Empty
                End With

                LstContaAPagar.Add(ContaAPagarBO)

            Loop

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not oDr Is Nothing Then oDr.Close()
        End Try

        Return LstContaAPagar

    End Function


    ''' <summary>
    ''' Writes, in order, a PagamentoBO, the PagamentoDeContaBO that ties it to the conta, a
    ''' LanCaixaGeralBO and the PagamentoPorCaixaBO that ties pagamento and lançamento, and then
    ''' updates the conta. Each _incluir returns a key that the next step needs, so the order is
    ''' fixed. Everything runs in one RequiresNew transaction, so a failure at any step undoes the
    ''' earlier inserts.
    ''' </summary>
    Public Sub LancarPagamentoPorCaixa(CdPessoaUsuaria As Integer, CdFuncionario As Integer, DtPagamento As DateTime, ContaAPagarBO As ContaAPagarBO)

        Try

            Using TransacaoGeral As New TransactionScope(TransactionScopeOption.RequiresNew)

                Dim NoPagamento As Integer
                Dim NoLancamento As Integer

                BDados.AbrirConexao()

                Dim PagamentoBO As New PagamentoBO(BDados)
                With PagamentoBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    ' This path uses NoPagamentoDe 2 with NoPagamentoPor 3. The bank paths use 1
                    ' and 1, and the conta corrente path uses 2 and 2.
                    .NoPagamentoDe = 2
                    .NoPagamentoPor = 3
                    .DtPagamento = DtPagamento
                    ' Amounts are the negated VlSaldoDebito of the object passed in, read before
                    ' the conta is touched below. A saldo of -150 gives VlPagamento and
                    ' VlPrincipal of 150, while a positive saldo would give a negative amount.
                    .VlPagamento = ContaAPagarBO.VlSaldoDebito * -1
                    .VlMoraOuMulta = 0
                    .VlPrincipal = ContaAPagarBO.VlSaldoDebito * -1
                    NoPagamento = ._incluir()
                End With

                Dim PagamentoDeContaBO As New PagamentoDeContaBO(BDados)

                With PagamentoDeContaBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .NoContasAPagar = ContaAPagarBO.NoContasAPagar
                    .CdPagamento = NoPagamento
                    .CdFuncionario = CdFuncionario
                    ._incluir()
                End With

                Dim LanCaixaGeralBO As New LanCaixaGeralBO(BDados)
                With LanCaixaGeralBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .DtLancamento = DtPagamento
                    ' The historico is "PGTO CONTA:", the conta number, "-" and the trimmed
                    ' supplier name. Conta 42 with name "FORNECEDOR X  " gives "PGTO
                    ' CONTA:42-FORNECEDOR X".
                    .DsHistorico = "PGTO CONTA:" & ContaAPagarBO.NoContasAPagar & "-" & Trim(ContaAPagarBO.NmFornecedor)
                    .VlLancamento = ContaAPagarBO.VlSaldoDebito * -1
                    .IcLancamentoFeitoPeloSistema = True
                    NoLancamento = ._incluir()
                End With

                Dim PagamentoPorCaixaBO As New PagamentoPorCaixaBO(BDados)
                With PagamentoPorCaixaBO
                    ' The link row needs both keys returned above, plus the same DtPagamento that
                    ' was written on the cash lançamento.
                    .CdPagamento = NoPagamento
                    .NoLancamentoCaixaGeral = NoLancamento
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .DtLancamento = DtPagamento
                    ._incluir()
                End With

                ' The keys are set before _consultar, and only the three fields below are changed
                ' before _alterar. VlPagamentos is set equal to VlDebito rather than increased by
                ' this payment: with VlDebito 200, the conta ends with VlPagamentos 200 and
                ' VlSaldoDebito 0 whatever it held before. NoSituacao 3 is the value every payment
                ' path in this class writes.
                With ContaAPagarBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .NoContasAPagar = ContaAPagarBO.NoContasAPagar
                    ._consultar()
                    .NoSituacao = 3
                    .VlPagamentos = .VlDebito
                    .VlSaldoDebito = 0
                    ._alterar()
                End With

                TransacaoGeral.Complete()

            End Using

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Inserts the conta and, when _incluir returns a number above 0, a ContaAPagarDeDespesaBO that
    ''' links that number to NoSeqDespesa, both in one RequiresNew transaction. Any exception is
    ''' caught and turned into False; because Complete was not reached, both inserts are rolled
    ''' back. A return of 0 or less still completes the scope, but the method returns False.
    ''' </summary>
    Public Function IncluirPagamentoDespesa(ContaPagarBO As ContaAPagarBO) As Boolean

        Dim IcIncluido As Boolean

        Try

            Using TransacaoGeral As New TransactionScope(TransactionScopeOption.RequiresNew)

                Dim NoGeracao As Integer

                BDados.AbrirConexao()

                With ContaPagarBO
                    NoGeracao = ._incluir()
                End With

                If NoGeracao > 0 Then

                    Dim PagamentoDeDespesaBO As New ContaAPagarDeDespesaBO(BDados)
                    With PagamentoDeDespesaBO
                        .CdPessoaUsuaria = ContaPagarBO.CdPessoaUsuaria
                        ' The number returned by _incluir is used as the link's NoContasAPagar, so
                        ' the link points at the row just inserted.
                        .NoContasAPagar = NoGeracao
                        .NoDespesa = ContaPagarBO.NoSeqDespesa
                        .NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir
                        ._incluir()
                    End With

                    IcIncluido = True
                End If

                TransacaoGeral.Complete()

            End Using

        Catch

            Return False

        Finally

            BDados.FecharConexao()

        End Try

        Return IcIncluido

    End Function

    ''' <summary>
    ''' Deletes a conta together with every bank and cash payment recorded for it, bank payments
    ''' first, then cash payments, and the conta itself last, all in one RequiresNew transaction.
    ''' The lookup lists use the conta's own CdPessoaUsuaria, while the rows located inside the
    ''' loops are keyed with Contexto.CdPessoaUsuaria.
    ''' </summary>
    Public Sub ExcluirContaAPagar(ContaPagarBO As ContaAPagarBO)

        Try

            Using TransacaoGeral As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                Dim LstLanCcBancariaBO As New List(Of LanCcBancariaBO)

                ' _consultarContaBanco relies on the connection opened just above. It throws if
                ' either key of the conta is 0, which aborts the whole deletion before anything is
                ' removed.
                LstLanCcBancariaBO = _consultarContaBanco(ContaPagarBO.CdPessoaUsuaria, ContaPagarBO.NoContasAPagar)

                For Each LanCcBancariaBO As LanCcBancariaBO In LstLanCcBancariaBO

                    Dim PagamentoPorLanCcBancariaBO As New PagamentoPorLanCcBancariaBO(BDados)
                    With PagamentoPorLanCcBancariaBO
                        .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                        .NoLanCcBancaria = LanCcBancariaBO.NoLanCcBancaria
                        ' The link row is loaded before it is deleted so that its CdPagamento is
                        ' available for finding the PagamentoBO and the PagamentoDeContaBO below.
                        ._consultarPagamentoPorLanCcBancaria()
                        ._excluir()
                    End With

                    Dim PagamentoBO As New PagamentoBO(BDados)
                    With PagamentoBO
                        .CdPessoaUsuaria = PagamentoPorLanCcBancariaBO.CdPessoaUsuaria
                        .CdPagamento = PagamentoPorLanCcBancariaBO.CdPagamento
                        ._consultar()
                    End With

                    Dim PagamentoDeContaBO As New PagamentoDeContaBO(BDados)
                    With PagamentoDeContaBO
                        .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                        .NoContasAPagar = ContaPagarBO.NoContasAPagar
                        .CdPagamento = PagamentoBO.CdPagamento
                        ._consultar()
                        ._excluir()
                    End With

                    ' The pagamento and the bank lançamento are deleted only after both link rows
                    ' that name them, PagamentoPorLanCcBancaria and PagamentoDeConta, are gone.
                    PagamentoBO._excluir()
                    LanCcBancariaBO._excluir()

                Next

                Dim LstLanCaixaGeralBO As New List(Of LanCaixaGeralBO)
                LstLanCaixaGeralBO = _cosultarLancamentoCaixaGeralPorContaAPagar(ContaPagarBO.CdPessoaUsuaria, ContaPagarBO.NoContasAPagar)

                ' Each cash lançamento carries the CdPagamento that joins it to its
                ' PagamentoDeConta, PagamentoPorCaixa and PagamentoBO rows. PagamentoDeConta is
                ' loaded first but deleted only after the cash lançamento.
                For Each LanCaixaGeralBO As LanCaixaGeralBO In LstLanCaixaGeralBO

                    Dim PagamentoDeContaBO As New PagamentoDeContaBO(BDados)
                    With PagamentoDeContaBO
                        .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                        .NoContasAPagar = ContaPagarBO.NoContasAPagar
                        .CdPagamento = LanCaixaGeralBO.CdPagamento
                        ._consultar()
                    End With

                    Dim PagamentoPorCaixaBO As New PagamentoPorCaixaBO(BDados)
                    With PagamentoPorCaixaBO
                        .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                        .CdPagamento = LanCaixaGeralBO.CdPagamento
                        .DtLancamento = LanCaixaGeralBO.DtLancamento
                        ' The link is located by the pagamento code together with the lançamento's
                        ' date and number, all taken from the row that
                        ' _cosultarLancamentoCaixaGeralPorContaAPagar mapped.
                        .NoLancamentoCaixaGeral = LanCaixaGeralBO.NoLancamentoCaixaGeral
                        ._consultar()
                        ._excluir()
                    End With

                    With LanCaixaGeralBO
                        ._excluir()
                    End With

                    With PagamentoDeContaBO
                        ._excluir()
                    End With

                    Dim PagamentoBO As New PagamentoBO(BDados)
                    With PagamentoBO
                        .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                        .CdPagamento = LanCaixaGeralBO.CdPagamento
                        ._consultar()
                        ._excluir()
                    End With

                Next

                ' Reached only after every payment row was removed; an empty list of either kind
                ' simply skips that loop.
                With ContaPagarBO
                    ._excluir()
                End With

                TransacaoGeral.Complete()

            End Using

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Opens the connection and returns the DAL's message for the pair exactly as the DAL produced
    ''' it. No permission check runs here, and this method does not interpret the text.
    ''' </summary>
    Public Function ValidarExclusaoOuAlteracaoDaContaAPagarDeDespesa(CdPessoaUsuaria As Integer, NoContasAPagar As Integer) As String

        Dim oDAL As IContaAPagarDAL = FabricaDeDados.FabricarContaAPagarDAL()
        Dim Mensagem As String

        Try

            BDados.AbrirConexao()

            Mensagem = oDAL._validarExclusaoOuAlteracaoDaContaAPagarDeDespesa(BDados, CdPessoaUsuaria, NoContasAPagar)

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

        Return Mensagem

    End Function

    ''' <summary>
    ''' Same shape as the despesa check, delegating to the DAL's
    ''' _validarExclusaoOuAlteracaoContaAPagarDeNotaEntrada.
    ''' </summary>
    Public Function ValidarExclusaoOuAlteracaoContaAPagarDeNotaEntrada(CdPessoaUsuaria As Integer, NoContasAPagar As Integer) As String

        Dim oDAL As IContaAPagarDAL = FabricaDeDados.FabricarContaAPagarDAL()
        Dim Mensagem As String

        Try

            BDados.AbrirConexao()

            Mensagem = oDAL._validarExclusaoOuAlteracaoContaAPagarDeNotaEntrada(BDados, CdPessoaUsuaria, NoContasAPagar)

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

        Return Mensagem

    End Function

#Region "Lançar Pagamento por conta Bancária"

    ''' <summary>
    ''' Opens BDados around _consultarContaBanco. Return evaluates the call before the Finally
    ''' closes the connection, so the list is complete by the time the connection closes.
    ''' </summary>
    Public Function CosultarContaBanco(CdPessoaUsuaria As Integer, NoContasAPagar As Integer) As List(Of LanCcBancariaBO)

        Try

            BDados.AbrirConexao()

            Return _consultarContaBanco(CdPessoaUsuaria, NoContasAPagar)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Opens BDados around _obterLancamentoBancario, which checks the "Consultar" permission and
    ''' returns Nothing when no row exists.
    ''' </summary>
    Public Function ObterLancamentoBancario(CdPessoaUsuaria As Integer, NoLanCcBancaria As Integer) As LanCcBancariaBO

        Try

            BDados.AbrirConexao()

            Return _obterLancamentoBancario(CdPessoaUsuaria, NoLanCcBancaria)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Inserts or updates one bank payment from a LanCcBancariaBO. An existing lançamento
    ''' (NoLanCcBancaria above 0) finds its pagamento through the PagamentoPorLanCcBancaria link and
    ''' updates it; a new one gets a new pagamento and a new lançamento. For example,
    ''' NoLanCcBancaria 0 leaves NoPagamento at 0, so both PagamentoBO._incluir and
    ''' LanCcBancariaBO._incluir run, and the link is saved with their new numbers.
    ''' </summary>
    Public Sub SalvarContaBanco(LanCcBancariaBO As LanCcBancariaBO)

        Try

            Using TransacaoGeral As New TransactionScope(TransactionScopeOption.RequiresNew)

                Dim NoPagamento As Integer
                Dim NoLancamentoBancario As Integer

                BDados.AbrirConexao()

                Dim PagamentoPorLanCcBancariaBO As New PagamentoPorLanCcBancariaBO(BDados)
                With PagamentoPorLanCcBancariaBO
                    .CdPessoaUsuaria = LanCcBancariaBO.CdPessoaUsuaria
                    .NoLanCcBancaria = LanCcBancariaBO.NoLanCcBancaria
                    ' Only an existing lançamento can already have a pagamento; for 0 the lookup
                    ' is skipped and NoPagamento keeps its default of 0.
                    If .NoLanCcBancaria > 0 Then
                        ._consultarPagamentoPorLanCcBancaria()
                        NoPagamento = PagamentoPorLanCcBancariaBO.CdPagamento
                    End If
                End With

                Dim PagamentoBO As New PagamentoBO(BDados)
                With PagamentoBO
                    .CdPessoaUsuaria = LanCcBancariaBO.CdPessoaUsuaria
                    .NoPagamentoDe = 1
                    .NoPagamentoPor = 1
                    .DtPagamento = LanCcBancariaBO.DtLanPrevisto
                    ' Unlike LancarPagamentoPorBanco, the amount is VlLancamento taken as it is,
                    ' with no sign change, and DtLanPrevisto becomes the payment date.
                    .VlPagamento = LanCcBancariaBO.VlLancamento
                    .VlMoraOuMulta = 0
                    .VlPrincipal = .VlPagamento
                    .CdPagamento = NoPagamento
                    If .CdPagamento > 0 Then
                        ._alterar()
                        NoPagamento = .CdPagamento
                    Else
                        NoPagamento = ._incluir()
                    End If
                End With

                Dim PagamentoDeContaBO As New PagamentoDeContaBO(BDados)

                ' _salvar is called whether the pagamento was just inserted or updated, with the
                ' funcionário taken from Contexto.
                With PagamentoDeContaBO
                    .CdPessoaUsuaria = LanCcBancariaBO.CdPessoaUsuaria
                    .NoContasAPagar = LanCcBancariaBO.NoContasAPagar
                    .CdPagamento = NoPagamento
                    .CdFuncionario = Contexto.CdFuncionario
                    ._salvar()
                End With

                With LanCcBancariaBO
                    ' Update or insert is chosen on the lançamento's own key; NoLancamentoBancario
                    ' then holds the key the link row is saved with.
                    If .NoLanCcBancaria > 0 Then
                        ._alterar()
                        NoLancamentoBancario = .NoLanCcBancaria
                    Else
                        NoLancamentoBancario = ._incluir()
                    End If
                End With

                With PagamentoPorLanCcBancariaBO
                    .CdPessoaUsuaria = LanCcBancariaBO.CdPessoaUsuaria
                    .CdPagamento = NoPagamento
                    .NoLanCcBancaria = NoLancamentoBancario
                    ._salvar()
                End With

                TransacaoGeral.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' _regraQueImpedemExclusao returns a message, and a non-empty message is thrown as an
    ''' exception before _excluirLanCcBancaria runs, so the scope is disposed without Complete. What
    ''' else _excluirLanCcBancaria removes is decided inside LanCcBancariaBO.
    ''' </summary>
    Public Sub ExcluirContaBanco(LanCcBancariaBO As LanCcBancariaBO)

        Try

            Using TransacaoGeral As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                Dim Msg As String = String.Empty

                With LanCcBancariaBO
                    Msg = ._regraQueImpedemExclusao()
                    If Msg <> String.Empty Then Throw New Exception(Msg)
                    ._excluirLanCcBancaria()
                End With

                TransacaoGeral.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Same sequence as LancarPagamentoPorCaixa, with a LanCcBancariaBO and a
    ''' PagamentoPorLanCcBancariaBO in place of the cash rows, NoPagamentoDe and NoPagamentoPor both
    ''' 1, and the same negated saldo as the amount, all in one RequiresNew transaction.
    ''' </summary>
    Public Sub LancarPagamentoPorBanco(CdPessoaUsuaria As Integer, CdFuncionario As Integer, DtPagamento As DateTime, IdLancamento As String, CdTipoLanCCBancaria As Integer, DsConta As String, ContaAPagarBO As ContaAPagarBO)

        Try

            Using TransacaoGeral As New TransactionScope(TransactionScopeOption.RequiresNew)

                Dim NoPagamento As Integer
                Dim NoLancamento As Integer

                BDados.AbrirConexao()

                Dim PagamentoBO As New PagamentoBO(BDados)
                With PagamentoBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .NoPagamentoDe = 1
                    .NoPagamentoPor = 1
                    .DtPagamento = DtPagamento
                    .VlPagamento = ContaAPagarBO.VlSaldoDebito * -1
                    .VlMoraOuMulta = 0
                    .VlPrincipal = ContaAPagarBO.VlSaldoDebito * -1
                    NoPagamento = ._incluir()
                End With

                Dim PagamentoDeContaBO As New PagamentoDeContaBO(BDados)

                With PagamentoDeContaBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .NoContasAPagar = ContaAPagarBO.NoContasAPagar
                    .CdPagamento = NoPagamento
                    .CdFuncionario = CdFuncionario
                    ._incluir()
                End With

                Dim banco As Long
                Dim agencia As Long
                Dim conta As Long

                ' DsConta is split on "-", and each of the first three parts keeps the text after
                ' its first ":". When a part has no ":", IndexOf returns -1 and the whole part is
                ' kept. The text is trimmed and converted with CLng, so "Banco: 1 - Ag: 1234 - CC:
                ' 56789" gives 1, 1234 and 56789. With fewer than three parts all three values
                ' stay 0, and a non-numeric part throws, rolling back the pagamento already
                ' inserted.
                Dim aConta() As String = DsConta.Split("-")

                If aConta.Count >= 3 Then

                    banco = CLng(aConta(0).Substring(aConta(0).IndexOf(":") + 1).Trim)
                    agencia = CLng(aConta(1).Substring(aConta(1).IndexOf(":") + 1).Trim)
                    conta = CLng(aConta(2).Substring(aConta(2).IndexOf(":") + 1).Trim)

                End If

                Dim DsContaBanco As String
                DsContaBanco = DsConta

                Dim LanCcBancariaBO As New LanCcBancariaBO(BDados)
                With LanCcBancariaBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdBanco = banco
                    .CdAgencia = agencia
                    .CdConta = conta
                    .CdTipoLanCCBancaria = CdTipoLanCCBancaria
                    .IdLancamento = IdLancamento
                    .IcConciliado = False
                    ' Only the planned date is set and IcConciliado is False; the OFX path below
                    ' sets both dates and marks the entry conciliated.
                    .DtLanPrevisto = DtPagamento
                    .VlLancamento = ContaAPagarBO.VlSaldoDebito * -1
                    ' Same historico layout as the cash path, except that the supplier name is not
                    ' trimmed here.
                    .DsHistorico = "PGTO CONTA:" & ContaAPagarBO.NoContasAPagar.ToString & "-" & ContaAPagarBO.NmFornecedor
                    .IcLancamentoFeitoPeloSistema = True
                    NoLancamento = ._incluir()
                End With

                Dim PagamentoPorLanCcBancariaBO As New PagamentoPorLanCcBancariaBO(BDados)
                With PagamentoPorLanCcBancariaBO
                    .CdPagamento = NoPagamento
                    .NoLanCcBancaria = NoLancamento
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    ._incluir()
                End With

                ' Same closing update as the cash path: NoSituacao 3, VlPagamentos equal to
                ' VlDebito and VlSaldoDebito 0.
                With ContaAPagarBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .NoContasAPagar = ContaAPagarBO.NoContasAPagar
                    ._consultar()
                    .NoSituacao = 3
                    .VlPagamentos = .VlDebito
                    .VlSaldoDebito = 0
                    ._alterar()
                End With

                TransacaoGeral.Complete()

            End Using

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Pays every conta in the list against one OFX extrato line in a single RequiresNew
    ''' transaction. It creates one ConciliacaoOFXBO, then writes, for each conta, a pagamento, its
    ''' PagamentoDeConta, a conciliated bank lançamento tagged with that conciliation and the link
    ''' row. Finally it stamps the extrato with the conciliation code. It returns True or throws; it
    ''' never returns False. An empty list still creates the conciliation and stamps the extrato.
    ''' </summary>
    Public Function PagarContaAPartirDoExtratoOFX(ListContaPagarBO As List(Of ContaAPagarBO), ExtratoBO As ExtratoOFXBO) As Boolean

        Try

            Using TransacaoGeral As New TransactionScope(TransactionScopeOption.RequiresNew)

                Dim NoPagamento As Integer
                Dim NoLancamento As Integer
                Dim CdConciliacao As Integer

                BDados.AbrirConexao()

                Dim ConciliacaoOFXBO As New ConciliacaoOFXBO(BDados)
                With ConciliacaoOFXBO
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .CdUsuario = Contexto.CdUsuario
                    ' DtAtualizacao is today's local date with the time part removed.
                    .DtAtualizacao = Now.Date
                    .NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir
                    CdConciliacao = ._incluir()
                End With

                ' A code of 0 or less aborts before any payment is written; the exception leaves
                ' the scope uncompleted, so the conciliation row is rolled back too.
                If CdConciliacao <= 0 Then
                    Throw New Exception("Falha ao incluir a Conciliação. ")
                End If

                For Each ContaPagarBO As ContaAPagarBO In ListContaPagarBO

                    NoPagamento = 0
                    NoLancamento = 0

                    Dim PagamentoBO As New PagamentoBO(BDados)
                    With PagamentoBO
                        .CdPessoaUsuaria = ContaPagarBO.CdPessoaUsuaria
                        ' Each conta is paid with its own VlSaldoDebito as passed in, negated as
                        ' in the cash path, so a saldo of -80 becomes a pagamento of 80.
                        .VlPrincipal = ContaPagarBO.VlSaldoDebito * -1
                        .VlMoraOuMulta = 0
                        .VlPagamento = ContaPagarBO.VlSaldoDebito * -1
                        .DtPagamento = ExtratoBO.DtTransacao
                        .NoPagamentoPor = 1
                        .NoPagamentoDe = 1
                        .IcSincronizado = False
                        NoPagamento = ._incluir()
                    End With

                    Dim PagamentoDeContaBO As New PagamentoDeContaBO(BDados)
                    With PagamentoDeContaBO
                        .CdPagamento = NoPagamento
                        .CdPessoaUsuaria = ContaPagarBO.CdPessoaUsuaria
                        .NoContasAPagar = ContaPagarBO.NoContasAPagar
                        .IcSincronizado = False
                        ' The funcionário comes from the user given to the constructor, whereas
                        ' SalvarContaBanco and SalvarCaixaGeral take Contexto.CdFuncionario.
                        .CdFuncionario = usuarioVO.CdFuncionario
                        ._incluir()
                    End With

                    Dim LanCcBancariaBO As New LanCcBancariaBO(BDados)
                    With LanCcBancariaBO
                        .CdPessoaUsuaria = ContaPagarBO.CdPessoaUsuaria
                        .CdBanco = ExtratoBO.CdBanco
                        .CdAgencia = ExtratoBO.CdAgencia
                        .CdConta = ExtratoBO.CdConta
                        ' Lançamentos made from an extrato use CdTipoLanCCBancaria 8 and take the
                        ' extrato's transaction date for both the planned and the realized date.
                        ' They use the extrato's NoDocumento as IdLancamento and carry
                        ' CdConciliacaoOFX, tying them to the conciliation created above.
                        .CdTipoLanCCBancaria = 8
                        .IcConciliado = True
                        .DtLanRealizado = ExtratoBO.DtTransacao
                        .DtLanPrevisto = ExtratoBO.DtTransacao
                        .VlLancamento = ContaPagarBO.VlSaldoDebito * -1
                        .IdLancamento = ExtratoBO.NoDocumento
                        ' The historico has spaces around the separators: conta 42 with name
                        ' "FORNECEDOR X" gives "PGTO CONTA: 42 - FORNECEDOR X".
                        .DsHistorico = "PGTO CONTA: " & ContaPagarBO.NoContasAPagar.ToString & " - " & ContaPagarBO.NmFornecedor
                        .IcLancamentoFeitoPeloSistema = False
                        .IcSincronizado = False
                        .CdConciliacaoOFX = CdConciliacao
                        NoLancamento = ._incluir()
                    End With

                    Dim PagamentoPorLanCcBancariaBO As New PagamentoPorLanCcBancariaBO(BDados)
                    With PagamentoPorLanCcBancariaBO
                        .CdPessoaUsuaria = ContaPagarBO.CdPessoaUsuaria
                        .CdPagamento = NoPagamento
                        .NoLanCcBancaria = NoLancamento
                        .IcSincronizado = False
                        ._incluir()
                    End With

                    ' The conta arrives already keyed, so only _consultar and the same three-field
                    ' update run here.
                    With ContaPagarBO
                        ._consultar()
                        .NoSituacao = 3
                        .VlPagamentos = .VlDebito
                        .VlSaldoDebito = 0
                        ._alterar()
                    End With

                Next

                ' The extrato is reloaded and checked last. If it already has a CdConciliacaoOFX
                ' above 0, the exception means Complete is never reached, so the new conciliation
                ' and every payment written in the loop are rolled back together.
                With ExtratoBO
                    ._consultar()
                    If .CdConciliacaoOFX > 0 Then
                        Throw New Exception("Falha ao alterar extratoOFX já conciliado. ")
                    End If
                    .CdConciliacaoOFX = CdConciliacao
                    ._alterar()
                End With

                TransacaoGeral.Complete()

                ' Returning inside the Using disposes the completed scope on the way out, and the
                ' Finally then closes the connection.
                Return True

            End Using

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Function

    ''' <summary>
    ''' Both keys must be nonzero, which is stricter than the _obter helpers; those reject only the
    ''' case where both are 0. There is no permission check and no connection handling, so the
    ''' caller opens BDados. Rows come from the LanCcBancaria DAL's
    ''' _cosultarLancamentoCaixaGeralPorContaAPagar and fill only the columns listed.
    ''' ExcluirContaAPagar uses NoLanCcBancaria from these rows.
    ''' </summary>
    Friend Function _consultarContaBanco(CdPessoaUsuaria As Integer, NoContasAPagar As Integer) As List(Of LanCcBancariaBO)
        If CdPessoaUsuaria = 0 Then
            Throw New Exception("Obrigatorio informar o CdPessoaUsuaria para pesquisa")
        End If

        If NoContasAPagar = 0 Then
            Throw New Exception("Obrigatorio informar o NoContasAPagar para pesquisa")
        End If

        Dim oDAL As ILanCcBancariaDAL = FabricaDeDados.FabricarLanCcBancariaDAL()
        Dim oDr As DbDataReader = Nothing
        Dim LanCcBancariaBO As LanCcBancariaBO
        Dim LstLanCcBancaria As New List(Of BriviLio.Valor.LanCcBancariaBO)

        Try

            oDr = oDAL._cosultarLancamentoCaixaGeralPorContaAPagar(BDados, CdPessoaUsuaria, NoContasAPagar)

            Do While oDr.Read()

                LanCcBancariaBO = New LanCcBancariaBO(BDados)
                With LanCcBancariaBO
                    If oDr("No_LanCcBancaria") IsNot DBNull.Value Then .NoLanCcBancaria = oDr("No_LanCcBancaria") Else .NoLanCcBancaria = 0
                    If oDr("Nm_TipoLanCcBancaria") IsNot DBNull.Value Then .NmTipoLanCcBancaria = oDr("Nm_TipoLanCcBancaria") Else .NmTipoLanCcBancaria = String.Empty
                    If oDr("Id_Lancamento") IsNot DBNull.Value Then .IdLancamento = oDr("Id_Lancamento") Else .IdLancamento = String.Empty
                    If oDr("Dt_LanPrevisto") IsNot DBNull.Value Then .DtLanPrevisto = oDr("Dt_LanPrevisto") Else .DtLanPrevisto = Nothing
                    If oDr("Dt_LanRealizado") IsNot DBNull.Value Then .DtLanRealizado = oDr("Dt_LanRealizado") Else .DtLanRealizado = Nothing
                    If oDr("Vl_Lancamento") IsNot DBNull.Value Then .VlLancamento = oDr("Vl_Lancamento") Else .VlLancamento = 0
                    If oDr("Nm_Pessoa") IsNot DBNull.Value Then .NmPessoa = oDr("Nm_Pessoa") Else .NmPessoa = String.Empty
                End With

                LstLanCcBancaria.Add(LanCcBancariaBO)

            Loop

        Catch ex As Exception
            Throw ex
        Finally
            If Not oDr Is Nothing Then oDr.Close()
        End Try

        Return LstLanCcBancaria

    End Function

    ''' <summary>
    ''' Rejects only the case where both keys are 0, checks "Consultar", and returns Nothing when no
    ''' row is found. The caller must have opened BDados, as ObterLancamentoBancario does.
    ''' </summary>
    Friend Function _obterLancamentoBancario(ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer) As LanCcBancariaBO

        If CdPessoaUsuaria = 0 And NoLanCcBancaria = 0 Then
            Throw New Exception("Erro na consulta da LanCcBancaria, não foi informado o código para pesquisa")
        End If

        Dim oDAL As ILanCcBancariaDAL = FabricaDeDados.FabricarLanCcBancariaDAL()
        Dim oDr As DbDataReader
        Dim LanCcBancariaBO As LanCcBancariaBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            oDr = oDAL._obter(BDados, CdPessoaUsuaria, NoLanCcBancaria)
            If oDr.Read() Then
                LanCcBancariaBO = New LanCcBancariaBO(BDados)
                With LanCcBancariaBO
                    If oDr("Cd_Agencia") IsNot DBNull.Value Then .CdAgencia = oDr("Cd_Agencia") Else .CdAgencia = 0
                    If oDr("Cd_Banco") IsNot DBNull.Value Then .CdBanco = oDr("Cd_Banco") Else .CdBanco = 0
                    If oDr("Cd_Conta") IsNot DBNull.Value Then .CdConta = oDr("Cd_Conta") Else .CdConta = 0
                    If oDr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = oDr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If oDr("Cd_TipoLanCCBancaria") IsNot DBNull.Value Then .CdTipoLanCCBancaria = oDr("Cd_TipoLanCCBancaria") Else .CdTipoLanCCBancaria = 0
                    If oDr("Ds_Historico") IsNot DBNull.Value Then .DsHistorico = oDr("Ds_Historico") Else .DsHistorico = String.Empty
                    If oDr("Dt_LanPrevisto") IsNot DBNull.Value Then .DtLanPrevisto = oDr("Dt_LanPrevisto") Else .DtLanPrevisto = Nothing
                    If oDr("Dt_LanRealizado") IsNot DBNull.Value Then .DtLanRealizado = oDr("Dt_LanRealizado") Else .DtLanRealizado = Nothing
                    If oDr("Ic_Conciliado") IsNot DBNull.Value Then .IcConciliado = oDr("Ic_Conciliado") Else .IcConciliado = False
                    If oDr("Ic_LancamentoFeitoPeloSistema") IsNot DBNull.Value Then .IcLancamentoFeitoPeloSistema = oDr("Ic_LancamentoFeitoPeloSistema") Else .IcLancamentoFeitoPeloSistema = False
                    If oDr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = oDr("Ic_Sincronizado") Else .IcSincronizado = False
                    If oDr("Id_Lancamento") IsNot DBNull.Value Then .IdLancamento = oDr("Id_Lancamento") Else .IdLancamento = String.Empty
                    If oDr("Nm_Favorecido") IsNot DBNull.Value Then .NmFavorecido = oDr("Nm_Favorecido") Else .NmFavorecido = String.Empty
                    If oDr("No_LanCcBancaria") IsNot DBNull.Value Then .NoLanCcBancaria = oDr("No_LanCcBancaria") Else .NoLanCcBancaria = 0
                    If oDr("Vl_Lancamento") IsNot DBNull.Value Then .VlLancamento = oDr("Vl_Lancamento") Else .VlLancamento = 0
                    If oDr("Vl_Saldo") IsNot DBNull.Value Then .VlSaldo = oDr("Vl_Saldo") Else .VlSaldo = 0
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If Not oDr Is Nothing Then oDr.Close()
        End Try

        Return LanCcBancariaBO

    End Function

#End Region

#Region "Lançar Pagamento por conta Corrente"

    ''' <summary>
    ''' Opens BDados around _consultarContaCorrente and closes it in the Finally.
    ''' </summary>
    Public Function CosultarContaCorrente(CdPessoaUsuaria As Integer, NoContasAPagar As Integer) As List(Of PagamentoDeContaBO)

        Try

            BDados.AbrirConexao()

            Return _consultarContaCorrente(CdPessoaUsuaria, NoContasAPagar)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Records a payment against a person's conta corrente. The input LanCcBancariaBO carries
    ''' CdPagamento, NoLancamentoCcPessoa and CdPessoa. The pagamento and the LanCCPessoa entry are
    ''' each updated when their key is above 0 and inserted otherwise. PagamentoDeConta and
    ''' PagamentoPorLanCcPessoa are then saved with the resulting keys, all in one RequiresNew
    ''' transaction.
    ''' </summary>
    Public Sub SalvarContaCorrente(LanCcBancariaBO As LanCcBancariaBO)

        Try

            Using TransacaoGeral As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                Dim PagamentoBO As New PagamentoBO(BDados)
                Dim NoPagamento As Integer = 0
                With PagamentoBO
                    .CdPessoaUsuaria = LanCcBancariaBO.CdPessoaUsuaria
                    ' NoPagamentoDe 2 with NoPagamentoPor 2 marks pagamentos made by this path;
                    ' the amount and the date come from VlLancamento and DtLanPrevisto unchanged.
                    .NoPagamentoDe = 2
                    .NoPagamentoPor = 2
                    .DtPagamento = LanCcBancariaBO.DtLanPrevisto
                    .VlPagamento = LanCcBancariaBO.VlLancamento
                    .VlMoraOuMulta = 0
                    .VlPrincipal = .VlPagamento
                    ' Unlike SalvarContaBanco, the existing pagamento is identified directly by
                    ' the CdPagamento carried on the input object, with no link lookup.
                    If LanCcBancariaBO.CdPagamento > 0 Then
                        .CdPagamento = LanCcBancariaBO.CdPagamento
                        ._alterar()
                        NoPagamento = .CdPagamento
                    Else
                        NoPagamento = ._incluir()
                    End If
                End With

                Dim PagamentoDeContaBO As New PagamentoDeContaBO(BDados)
                With PagamentoDeContaBO
                    .CdPessoaUsuaria = LanCcBancariaBO.CdPessoaUsuaria
                    .NoContasAPagar = LanCcBancariaBO.NoContasAPagar
                    .CdPagamento = NoPagamento
                    ._salvar()
                End With

                Dim LanCCPessoaBO As New LanCCPessoaBO(BDados)
                Dim NoLancamentoCcpessoa As Integer = 0
                With LanCCPessoaBO
                    .CdPessoaUsuaria = LanCcBancariaBO.CdPessoaUsuaria
                    .CdPessoa = LanCcBancariaBO.CdPessoa
                    .DtLancamento = LanCcBancariaBO.DtLanPrevisto
                    ' The historico is "PAGAMENTO CONTA:" plus the conta number, so conta 42 gives
                    ' "PAGAMENTO CONTA:42". TpLancamento 9 and FlDigitado False are fixed for
                    ' every entry made here.
                    .DsHistorico = "PAGAMENTO CONTA:" & LanCcBancariaBO.NoContasAPagar
                    .VlLancamento = LanCcBancariaBO.VlLancamento
                    .TpLancamento = 9
                    .FlDigitado = False
                    ' Same rule for the person-account entry: a key above 0 updates that entry;
                    ' otherwise _incluir returns the new number that the link row below uses.
                    If LanCcBancariaBO.NoLancamentoCcPessoa > 0 Then
                        .NoLancamentoCcPessoa = LanCcBancariaBO.NoLancamentoCcPessoa
                        ._alterar()
                        NoLancamentoCcpessoa = .NoLancamentoCcPessoa
                    Else
                        NoLancamentoCcpessoa = ._incluir()
                    End If
                End With

                Dim PagamentoPorLanCcPessoaBO As New PagamentoPorLanCcPessoaBO(BDados)
                With PagamentoPorLanCcPessoaBO
                    .CdPagamento = NoPagamento
                    .NoLancamentoCcPessoa = NoLancamentoCcpessoa
                    .CdPessoaUsuaria = LanCcBancariaBO.CdPessoaUsuaria
                    .CdPessoa = LanCcBancariaBO.CdPessoa
                    .DtLancamento = LanCcBancariaBO.DtLanPrevisto
                    ._salvar()
                End With

                TransacaoGeral.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Removes a conta corrente payment. Each row is loaded with _consultar before _excluir, and
    ''' the deletes run in this order: link PagamentoPorLanCcPessoa, the LanCCPessoa entry,
    ''' PagamentoDeConta, then the pagamento, all in one RequiresNew transaction.
    ''' </summary>
    Public Sub ExcluirContaCorrente(LanCcBancariaBO As LanCcBancariaBO)

        Try

            Using TransacaoGeral As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                Dim PagamentoDeContaBO As New PagamentoDeContaBO(BDados)
                With PagamentoDeContaBO
                    .CdPessoaUsuaria = LanCcBancariaBO.CdPessoaUsuaria
                    .NoContasAPagar = LanCcBancariaBO.NoContasAPagar
                    .CdPagamento = LanCcBancariaBO.CdPagamento
                    ' Loaded first but deleted only after the person-account rows.
                    ._consultar()
                End With

                Dim PagamentoPorLanCcPessoaBO As New PagamentoPorLanCcPessoaBO(BDados)
                With PagamentoPorLanCcPessoaBO
                    .CdPessoaUsuaria = LanCcBancariaBO.CdPessoaUsuaria
                    .CdPessoa = LanCcBancariaBO.CdPessoa
                    .CdPagamento = LanCcBancariaBO.CdPagamento
                    .DtLancamento = LanCcBancariaBO.DtLanPrevisto
                    .NoLancamentoCcPessoa = LanCcBancariaBO.NoLancamentoCcPessoa
                    ._consultar()
                    ._excluir()
                End With

                Dim LancCCPessoa As New LanCCPessoaBO(BDados)
                ' The LanCCPessoa entry is located by CdPessoa and NoLancamentoCcPessoa from the
                ' input object.
                With LancCCPessoa
                    .CdPessoa = LanCcBancariaBO.CdPessoa
                    .NoLancamentoCcPessoa = LanCcBancariaBO.NoLancamentoCcPessoa
                    ._consultar()
                    ._excluir()
                End With

                With PagamentoDeContaBO
                    ._excluir()
                End With

                Dim PagamentoBO As New PagamentoBO(BDados)
                With PagamentoBO
                    .CdPessoaUsuaria = LanCcBancariaBO.CdPessoaUsuaria
                    .CdPagamento = LanCcBancariaBO.CdPagamento
                    ._consultar()
                    ._excluir()
                End With

                TransacaoGeral.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Public despite the underscore, and unlike the Friend helpers it opens BDados itself and
    ''' calls FecharConexao on return, even when a caller had already opened it. It checks
    ''' "Consultar" and maps the person-account columns into PagamentoDeContaBO objects.
    ''' </summary>
    Public Function _consultarContaCorrente(CdPessoaUsuaria As Integer, NoContasAPagar As Integer) As List(Of PagamentoDeContaBO)

        Dim oDAL As IPagamentoDeContaDAL = FabricaDeDados.FabricarPagamentoDeContaDAL()
        Dim oDr As DbDataReader = Nothing
        Dim PagamentoDeContaBO As PagamentoDeContaBO
        Dim LstPagamentoDeContaBO As New List(Of BriviLio.Valor.PagamentoDeContaBO)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' 0 and 0 are passed for the DAL's two leading parameters, followed by the user code
            ' and the conta number.
            oDr = oDAL._consultar(BDados, 0, 0, CdPessoaUsuaria, NoContasAPagar)

            Do While oDr.Read()
                PagamentoDeContaBO = New PagamentoDeContaBO(BDados)
                With PagamentoDeContaBO
                    If oDr("No_LancamentoCcPessoa") IsNot DBNull.Value Then .NoLancamentoCcPessoa = oDr("No_LancamentoCcPessoa") Else .NoLancamentoCcPessoa = 0
                    If oDr("Cd_Pagamento") IsNot DBNull.Value Then .CdPagamento = oDr("Cd_Pagamento") Else .CdPagamento = 0
                    If oDr("Dt_Lancamento") IsNot DBNull.Value Then .DtLancamento = oDr("Dt_Lancamento") Else .DtLancamento = Nothing
                    If oDr("Ds_Historico") IsNot DBNull.Value Then .DsHistorico = oDr("Ds_Historico") Else .DsHistorico = 0
                    If oDr("Vl_Lancamento") IsNot DBNull.Value Then .VlLancamento = oDr("Vl_Lancamento") Else .VlLancamento = 0
                End With
                LstPagamentoDeContaBO.Add(PagamentoDeContaBO)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not oDr Is Nothing Then oDr.Close()
        End Try

        Return LstPagamentoDeContaBO

    End Function

#End Region

#Region "Lançar Pagamento por Caixa Geral"

    ''' <summary>
    ''' Opens BDados around _cosultarLancamentoCaixaGeralPorContaAPagar, which itself neither opens
    ''' nor closes it.
    ''' </summary>
    Public Function CosultarLancamentoCaixaGeralPorContaAPagar(CdPessoaUsuaria As Integer, NoContasAPagar As Integer) As List(Of LanCaixaGeralBO)

        Try

            BDados.AbrirConexao()

            Return _cosultarLancamentoCaixaGeralPorContaAPagar(CdPessoaUsuaria, NoContasAPagar)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Opens BDados around _obterLancamentoCaixaGeral, which checks the "Consultar" permission and
    ''' returns Nothing when no row exists.
    ''' </summary>
    Public Function ObterLancamentoCaixaGeral(CdPessoaUsuaria As Integer, NoLancamentoCaixaGeral As Integer) As LanCaixaGeralBO

        Try

            BDados.AbrirConexao()

            Return _obterLancamentoCaixaGeral(CdPessoaUsuaria, NoLancamentoCaixaGeral)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Inserts or updates a cash payment. An existing lançamento (NoLancamentoCaixaGeral above 0)
    ''' finds its pagamento through the PagamentoPorCaixa link, and that code decides whether the
    ''' pagamento is updated or inserted. For example, lançamento 7 linked to pagamento 15 updates
    ''' pagamento 15, while a new lançamento leaves NoPagamento at 0, so a new pagamento and a new
    ''' lançamento are inserted and linked. Everything runs in one RequiresNew transaction.
    ''' </summary>
    Public Sub SalvarCaixaGeral(LanCaixaGeralBO As LanCaixaGeralBO)

        Try

            Using TransacaoGeral As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                Dim NoPagamento As Integer
                Dim NoLancamento As Integer

                Dim PagamentoPorCaixaBO As New PagamentoPorCaixaBO(BDados)
                With PagamentoPorCaixaBO
                    .CdPessoaUsuaria = LanCaixaGeralBO.CdPessoaUsuaria
                    .NoLancamentoCaixaGeral = LanCaixaGeralBO.NoLancamentoCaixaGeral
                    .DtLancamento = LanCaixaGeralBO.DtLancamento
                    ' The lookup is keyed with the user code, the lançamento number and its date,
                    ' all set just above.
                    If .NoLancamentoCaixaGeral > 0 Then
                        ._consultarPagamentoPorLanCaixaGeral()
                        NoPagamento = .CdPagamento
                    End If
                End With

                Dim PagamentoBO As New PagamentoBO(BDados)
                With PagamentoBO
                    .CdPessoaUsuaria = LanCaixaGeralBO.CdPessoaUsuaria
                    .CdPagamento = LanCaixaGeralBO.CdPagamento
                    .NoPagamentoDe = 2
                    .DtPagamento = Date.Parse(LanCaixaGeralBO.DtLancamento)
                    .VlPagamento = LanCaixaGeralBO.VlLancamento
                    .VlMoraOuMulta = 0
                    .VlPrincipal = .VlPagamento
                    ' This assignment replaces the CdPagamento set a few lines earlier, so the key
                    ' actually used is the one found through the link, or 0 for a new lançamento.
                    .CdPagamento = NoPagamento
                    If .CdPagamento > 0 Then
                        NoPagamento = LanCaixaGeralBO.CdPagamento
                        ' NoPagamentoPor is 3 in both branches, matching LancarPagamentoPorCaixa,
                        ' with NoPagamentoDe 2.
                        .NoPagamentoPor = 3
                        ._alterar()
                        NoPagamento = .CdPagamento
                    Else
                        .NoPagamentoPor = 3
                        NoPagamento = ._incluir()
                    End If
                End With


                Dim PagamentoDeContaBO As New PagamentoDeContaBO(BDados)
                With PagamentoDeContaBO
                    .CdPessoaUsuaria = LanCaixaGeralBO.CdPessoaUsuaria
                    .NoContasAPagar = LanCaixaGeralBO.NoContasAPagar
                    .CdPagamento = NoPagamento
                    ' The funcionário comes from Contexto, as in SalvarContaBanco.
                    .CdFuncionario = Contexto.CdFuncionario
                    ._salvar()
                End With

                With LanCaixaGeralBO
                    ' Update or insert is chosen on the lançamento's own number; NoLancamento then
                    ' holds the key the link row is saved with.
                    If .NoLancamentoCaixaGeral > 0 Then
                        ._alterar()
                        NoLancamento = .NoLancamentoCaixaGeral
                    Else
                        NoLancamento = ._incluir()
                    End If
                End With

                ' The link is saved with the same DtLancamento it was looked up by.
                With PagamentoPorCaixaBO
                    .CdPagamento = NoPagamento
                    .NoLancamentoCaixaGeral = NoLancamento
                    .CdPessoaUsuaria = LanCaixaGeralBO.CdPessoaUsuaria
                    .DtLancamento = LanCaixaGeralBO.DtLancamento
                    ._salvar()
                End With

                TransacaoGeral.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same order as the cash loop in ExcluirContaAPagar. PagamentoDeConta is loaded
    ''' first; then the PagamentoPorCaixa link, the cash lançamento, PagamentoDeConta and the
    ''' pagamento are deleted, in one RequiresNew transaction. All keys come from the
    ''' CdPessoaUsuaria, CdPagamento, date and number on the given LanCaixaGeralBO.
    ''' </summary>
    Public Sub ExcluirLancamentoCaixaGeral(LanCaixaGeralBO As LanCaixaGeralBO)

        Try

            Using TransacaoGeral As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                Dim PagamentoDeContaBO As New PagamentoDeContaBO(BDados)
                With PagamentoDeContaBO
                    .CdPessoaUsuaria = LanCaixaGeralBO.CdPessoaUsuaria
                    .NoContasAPagar = LanCaixaGeralBO.NoContasAPagar
                    .CdPagamento = LanCaixaGeralBO.CdPagamento
                    ._consultar()
                End With

                Dim PagamentoPorCaixaBO As New PagamentoPorCaixaBO(BDados)
                With PagamentoPorCaixaBO
                    .CdPessoaUsuaria = LanCaixaGeralBO.CdPessoaUsuaria
                    .CdPagamento = LanCaixaGeralBO.CdPagamento
                    .DtLancamento = LanCaixaGeralBO.DtLancamento
                    .NoLancamentoCaixaGeral = LanCaixaGeralBO.NoLancamentoCaixaGeral
                    ._consultar()
                    ._excluir()
                End With

                With LanCaixaGeralBO
                    ._excluir()
                End With

                With PagamentoDeContaBO
                    ._excluir()
                End With

                Dim PagamentoBO As New PagamentoBO(BDados)
                With PagamentoBO
                    .CdPessoaUsuaria = LanCaixaGeralBO.CdPessoaUsuaria
                    .CdPagamento = LanCaixaGeralBO.CdPagamento
                    ._consultar()
                    ._excluir()
                End With

                TransacaoGeral.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Both keys must be nonzero; there is no permission check and no connection handling. The
    ''' mapped NoLancamentoCaixaGeral, CdPagamento and DtLancamento are the values
    ''' ExcluirContaAPagar uses to find the link and pagamento rows it deletes.
    ''' </summary>
    Friend Function _cosultarLancamentoCaixaGeralPorContaAPagar(CdPessoaUsuaria As Integer, NoContasAPagar As Integer) As List(Of LanCaixaGeralBO)
        If CdPessoaUsuaria = 0 Then
            Throw New Exception("Obrigatorio informar o CdPessoaUsuaria para pesquisa")
        End If

        If NoContasAPagar = 0 Then
            Throw New Exception("Obrigatorio informar o NoContasAPagar para pesquisa")
        End If

        Dim oDAL As ILanCaixaGeralDAL = FabricaDeDados.FabricarLanCaixaGeralDAL()
        Dim oDr As DbDataReader = Nothing
        Dim LanCaixaGeralBO As LanCaixaGeralBO
        Dim LstLanCaixaGeralBO As New List(Of BriviLio.Valor.LanCaixaGeralBO)

        Try

            oDr = oDAL._cosultarLancamentoCaixaGeralPorContaAPagar(BDados, CdPessoaUsuaria, NoContasAPagar)

            Do While oDr.Read()

                LanCaixaGeralBO = New LanCaixaGeralBO(BDados)
                With LanCaixaGeralBO
                    If oDr("No_LancamentoCaixaGeral") IsNot DBNull.Value Then .NoLancamentoCaixaGeral = oDr("No_LancamentoCaixaGeral") Else .NoLancamentoCaixaGeral = 0
                    If oDr("Cd_Pagamento") IsNot DBNull.Value Then .CdPagamento = oDr("Cd_Pagamento") Else .CdPagamento = 0
                    If oDr("Dt_Lancamento") IsNot DBNull.Value Then .DtLancamento = oDr("Dt_Lancamento") Else .DtLancamento = Nothing
                    If oDr("Ds_Historico") IsNot DBNull.Value Then .DsHistorico = oDr("Ds_Historico") Else .DsHistorico = String.Empty
                    If oDr("Vl_Lancamento") IsNot DBNull.Value Then .VlLancamento = oDr("Vl_Lancamento") Else .VlLancamento = 0
                    If oDr("Nm_Pessoa") IsNot DBNull.Value Then .NmPessoa = oDr("Nm_Pessoa") Else .NmPessoa = String.Empty
                End With

                LstLanCaixaGeralBO.Add(LanCaixaGeralBO)

            Loop

        Catch ex As Exception
            Throw ex
        Finally
            If Not oDr Is Nothing Then oDr.Close()
        End Try

        Return LstLanCaixaGeralBO

    End Function

    ''' <summary>
    ''' Rejects only the case where both keys are 0, checks "Consultar", returns Nothing when no row
    ''' is found, and leaves the connection to the caller.
    ''' </summary>
    Friend Function _obterLancamentoCaixaGeral(ByRef CdPessoaUsuaria As Integer, ByRef NoLancamentoCaixaGeral As Integer) As LanCaixaGeralBO

        If CdPessoaUsuaria = 0 And NoLancamentoCaixaGeral = 0 Then
            Throw New Exception("Erro na consulta da LanCaixaGeral, não foi informado o código para pesquisa")
        End If

        Dim oDAL As ILanCaixaGeralDAL = FabricaDeDados.FabricarLanCaixaGeralDAL()
        Dim oDr As DbDataReader
        Dim LanCaixaGeralBO As LanCaixaGeralBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            oDr = oDAL._obter(BDados, CdPessoaUsuaria, NoLancamentoCaixaGeral)
            If oDr.Read() Then
                LanCaixaGeralBO = New LanCaixaGeralBO(BDados)
                With LanCaixaGeralBO
                    If oDr("Cd_Caixa") IsNot DBNull.Value Then .CdCaixa = oDr("Cd_Caixa") Else .CdCaixa = 0
                    If oDr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = oDr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If oDr("Ds_Historico") IsNot DBNull.Value Then .DsHistorico = oDr("Ds_Historico") Else .DsHistorico = String.Empty
                    If oDr("Dt_Conciliacao") IsNot DBNull.Value Then .DtConciliacao = oDr("Dt_Conciliacao") Else .DtConciliacao = Nothing
                    If oDr("Dt_Lancamento") IsNot DBNull.Value Then .DtLancamento = oDr("Dt_Lancamento") Else .DtLancamento = Nothing
                    If oDr("Ic_Conciliado") IsNot DBNull.Value Then .IcConciliado = oDr("Ic_Conciliado") Else .IcConciliado = False
                    If oDr("Ic_LancamentoFeitoPeloSistema") IsNot DBNull.Value Then .IcLancamentoFeitoPeloSistema = oDr("Ic_LancamentoFeitoPeloSistema") Else .IcLancamentoFeitoPeloSistema = False
                    If oDr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = oDr("Ic_Sincronizado") Else .IcSincronizado = False
                    If oDr("No_LancamentoCaixaGeral") IsNot DBNull.Value Then .NoLancamentoCaixaGeral = oDr("No_LancamentoCaixaGeral") Else .NoLancamentoCaixaGeral = 0
                    If oDr("No_SequenciaLancamentoCaixa") IsNot DBNull.Value Then .NoSequenciaLancamentoCaixa = oDr("No_SequenciaLancamentoCaixa") Else .NoSequenciaLancamentoCaixa = 0
                    If oDr("Vl_Lancamento") IsNot DBNull.Value Then .VlLancamento = oDr("Vl_Lancamento") Else .VlLancamento = 0
                    If oDr("Vl_Saldo") IsNot DBNull.Value Then .VlSaldo = oDr("Vl_Saldo") Else .VlSaldo = 0
                    If oDr("Ds_Abertura") IsNot DBNull.Value Then .DsAbertura = oDr("Ds_Abertura") Else .DsAbertura = String.Empty
                    If oDr("No_Sequencial") IsNot DBNull.Value Then .NoSequencial = oDr("No_Sequencial") Else .NoSequencial = String.Empty
                    ' Cd_Pagamento comes with the row, so a BO obtained here already carries the
                    ' key that SalvarCaixaGeral and ExcluirLancamentoCaixaGeral read from
                    ' LanCaixaGeralBO.CdPagamento.
                    If oDr("Cd_Pagamento") IsNot DBNull.Value Then .CdPagamento = oDr("Cd_Pagamento") Else .CdPagamento = 0
                    If oDr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = oDr("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If Not oDr Is Nothing Then oDr.Close()
        End Try

        Return LanCaixaGeralBO

    End Function

#End Region

#End Region

End Class
