' Reads and writes EstoquePVBO records for the rest of the program. Each public method opens the
' shared BancoDeDados connection, checks the operation name with _acessoPermitido, and then works
' in one of two ways: reads go through the IEstoquePVDAL built by FabricaDeDados, and writes call
' the BO's own _salvar, _incluir, _alterar or _excluir. Reads turn each DbDataReader row into a
' new EstoquePVBO bound to the same BDados, mapping DBNull columns to Nothing, or to 0 for the
' checksum. Both Salvar overloads and both Excluir overloads work inside a new TransactionScope
' and call Complete only after every item has been handled. The Friend _consultar and _obter
' neither open nor close the connection, so their caller must already hold it open.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports System.ServiceModel
Imports System.ComponentModel
Imports System.Data.Common
Imports System.Transactions

''' <summary>
''' Every instance holds one BancoDeDados and one UsuarioVO for its whole life. Each method below
''' reuses them instead of building its own connection, so BOs created or saved here share the same
''' BDados.
''' </summary>
Public Class EstoquePVBP

    ''' <summary>
    ''' Shared data-access handle. Each public method opens it on entry and closes it in Finally,
    ''' and each BO it touches is pointed at it through DefinirBDados or the EstoquePVBO
    ''' constructor.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to Contexto._obterUsuario on every permission check in _acessoPermitido.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    Public Sub New()

        ' The parameterless constructor always throws, so callers must use one of the overloads
        ' that supply a module or an existing BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe EstoquePVBP sem informar o módulo do Sistema")

    End Sub

    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)

        ' Each listed module builds a BancoDeDados for that same module with an empty second
        ' argument. A ModuloSistema value not listed here leaves _BDados as Nothing.
        Select Case NoModuloSistema

            Case Enumerador.ModuloSistema.PontoDeVenda
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PontoDeVenda, "")
            Case Enumerador.ModuloSistema.RetaguardaWeb
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.RetaguardaWeb, "")
            Case Enumerador.ModuloSistema.RetaguardaWin
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.RetaguardaWin, "")
            Case Enumerador.ModuloSistema.PedidoVirtual
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PedidoVirtual, "")
            Case Enumerador.ModuloSistema.app
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.app, "")
            Case Enumerador.ModuloSistema.Boleto
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Boleto, "")
            Case Enumerador.ModuloSistema.NotaFiscal
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NotaFiscal, "")
            Case Enumerador.ModuloSistema.IntegracaoContabil
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.IntegracaoContabil, "")
            Case Enumerador.ModuloSistema.appCliente
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.appCliente, "")
            Case Enumerador.ModuloSistema.Servico
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Servico, "")
            Case Enumerador.ModuloSistema.Ponto
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Ponto, "")
        End Select

        ' The user is stored regardless of which module branch ran.
        _usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Friend overload that shares a BancoDeDados the caller already has instead of creating one,
    ''' so work done here uses that caller's connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)

        _BDados = BDados
        _usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Exposes the shared handle. Every method in this class reads it through this property rather
    ''' than through the field.
    ''' </summary>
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

    Public Event AndamentoEstoquePV(ByVal DsAndamento As String)

    ''' <summary>
    ''' Classe para Consultar Varios EstoquePVBO.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdFuncionario As Integer = 0 _
        , Optional ByVal CdPessoaUsuaria As Integer = 0 _
        , Optional ByVal CdProduto As Integer = 0 _
        , Optional ByVal DtAbertura As Date = Nothing _
        , Optional ByVal NoSequencial As Byte = Nothing _
    ) As List(Of EstoquePVBO)

        ' Public list query. It opens the connection itself, so it must not be called while
        ' relying on the connection being left open afterwards, because Finally closes it. Every
        ' argument left at its default (0 or Nothing) is passed on to the DAL unchanged, and the
        ' DAL decides how defaults filter.
        Dim _EstoquePVDAL As IEstoquePVDAL = FabricaDeDados.FabricarEstoquePVDAL

        Dim _Tabela As DbDataReader = Nothing
        Dim _EstoquePV As EstoquePVBO

        Dim _ListaEstoquePV As New List(Of EstoquePVBO)

        Try

            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through BDados.
            BDados.AbrirConexao()

            ' A permission denial or a user-lookup failure throws here, before any DAL query runs.
            If Not _acessoPermitido("Consultar") Then

                Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            End If

            ' The DAL returns an open reader. Rows are consumed one at a time below, and the
            ' reader is closed only in Finally.
            _Tabela = _EstoquePVDAL._consultar(BDados _
                , CdFuncionario _
                , CdPessoaUsuaria _
                , CdProduto _
                , DtAbertura _
                , NoSequencial _
            )

            ' One new EstoquePVBO is built per row. With no matching rows the loop never runs and
            ' an empty list, not Nothing, is returned.
            While _Tabela.Read()

                _EstoquePV = New EstoquePVBO(BDados)

                With _EstoquePV

                    ' Every column follows the same pattern: a DBNull value becomes Nothing, which
                    ' is the default of the property's type. For example, a NULL Cd_Funcionario
                    ' yields CdFuncionario = Nothing.
                    If Not _Tabela.Item("Cd_Funcionario") Is DBNull.Value Then

                        .CdFuncionario = _Tabela.Item("Cd_Funcionario")

                    Else

                        .CdFuncionario = Nothing

                    End If

                    If Not _Tabela.Item("Cd_PessoaUsuaria") Is DBNull.Value Then

                        .CdPessoaUsuaria = _Tabela.Item("Cd_PessoaUsuaria")

                    Else

                        .CdPessoaUsuaria = Nothing

                    End If

                    If Not _Tabela.Item("Cd_Produto") Is DBNull.Value Then

                        .CdProduto = _Tabela.Item("Cd_Produto")

                    Else

                        .CdProduto = Nothing

                    End If

                    If Not _Tabela.Item("Dt_Abertura") Is DBNull.Value Then

                        .DtAbertura = _Tabela.Item("Dt_Abertura")

                    Else

                        .DtAbertura = Nothing

                    End If

                    If Not _Tabela.Item("Ic_Sincronizado") Is DBNull.Value Then

                        .IcSincronizado = _Tabela.Item("Ic_Sincronizado")

                    Else

                        .IcSincronizado = Nothing

                    End If

                    If Not _Tabela.Item("No_Sequencial") Is DBNull.Value Then

                        .NoSequencial = _Tabela.Item("No_Sequencial")

                    Else

                        .NoSequencial = Nothing

                    End If

                    If Not _Tabela.Item("Qt_Abertura") Is DBNull.Value Then

                        .QtAbertura = _Tabela.Item("Qt_Abertura")

                    Else

                        .QtAbertura = Nothing

                    End If

                    If Not _Tabela.Item("Qt_Devolucao") Is DBNull.Value Then

                        .QtDevolucao = _Tabela.Item("Qt_Devolucao")

                    Else

                        .QtDevolucao = Nothing

                    End If

                    If Not _Tabela.Item("Qt_Entrada") Is DBNull.Value Then

                        .QtEntrada = _Tabela.Item("Qt_Entrada")

                    Else

                        .QtEntrada = Nothing

                    End If

                    If Not _Tabela.Item("Qt_Fechamento") Is DBNull.Value Then

                        .QtFechamento = _Tabela.Item("Qt_Fechamento")

                    Else

                        .QtFechamento = Nothing

                    End If

                    If Not _Tabela.Item("Qt_TotalVenda") Is DBNull.Value Then

                        .QtTotalVenda = _Tabela.Item("Qt_TotalVenda")

                    Else

                        .QtTotalVenda = Nothing

                    End If

                    If Not _Tabela.Item("Qt_VendaCF") Is DBNull.Value Then

                        .QtVendaCF = _Tabela.Item("Qt_VendaCF")

                    Else

                        .QtVendaCF = Nothing

                    End If

                    If Not _Tabela.Item("Qt_VendaCFCaixaControlado") Is DBNull.Value Then

                        .QtVendaCFCaixaControlado = _Tabela.Item("Qt_VendaCFCaixaControlado")

                    Else

                        .QtVendaCFCaixaControlado = Nothing

                    End If

                    If Not _Tabela.Item("Qt_VendaNF") Is DBNull.Value Then

                        .QtVendaNF = _Tabela.Item("Qt_VendaNF")

                    Else

                        .QtVendaNF = Nothing

                    End If

                    If Not _Tabela.Item("Vl_Preco") Is DBNull.Value Then

                        .VlPreco = _Tabela.Item("Vl_Preco")

                    Else

                        .VlPreco = Nothing

                    End If

                    ' Unlike the other columns, a NULL No_CheckSum is set explicitly to 0 rather
                    ' than Nothing.
                    If Not _Tabela.Item("No_CheckSum") Is DBNull.Value Then

                        .NoCheckSum = _Tabela.Item("No_CheckSum")

                    Else

                        .NoCheckSum = 0

                    End If


                End With

                ' The list keeps the reader's row order.
                _ListaEstoquePV.Add(_EstoquePV)

            End While

        Catch excecao As Exception

            Throw excecao

        Finally

            ' Runs on success and on failure, so the connection opened above is always closed. If
            ' the DAL call threw, _Tabela is still Nothing and the reader close is skipped.
            BDados.FecharConexao()

            If _Tabela IsNot Nothing Then

                _Tabela.Close()

            End If

        End Try

        Return _ListaEstoquePV

    End Function
    ''' <summary>
    ''' Classe para Obter somente um objeto da classe EstoquePVBO.
    ''' </summary>
    Public Function Obter(ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtAbertura As Date, ByRef NoSequencial As Byte) As EstoquePVBO

        ' At least one key must differ from its default. Obter(0, 0, 0, Nothing, 0) throws here
        ' without touching the database, while Obter(0, 0, 15, Nothing, 0) passes. The And
        ' operators evaluate all five comparisons before deciding.
        If (CdFuncionario = 0 And CdPessoaUsuaria = 0 And CdProduto = 0 And DtAbertura = Nothing And NoSequencial = 0) Then

            Throw New Exception("Erro na consulta da EstoquePV, não foi informado o código para pesquisa")

        End If

        ' Single-record lookup. It returns Nothing when no row matches, and it opens and closes
        ' the connection itself like Consultar.
        Dim _EstoquePVDAL As IEstoquePVDAL = FabricaDeDados.FabricarEstoquePVDAL

        Dim _Tabela As DbDataReader = Nothing

        Dim _EstoquePV As EstoquePVBO = Nothing



        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then

                Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            End If

            ' The keys are passed on ByRef, exactly as received, to the DAL's single-record query.
            _Tabela = _EstoquePVDAL._obter(BDados, CdFuncionario, CdPessoaUsuaria, CdProduto, DtAbertura, NoSequencial)

            ' Only the first row is read. Any further rows the reader returns are ignored.
            If _Tabela.Read Then

                _EstoquePV = New EstoquePVBO(BDados)

                With _EstoquePV

                    If Not _Tabela.Item("Cd_Funcionario") Is DBNull.Value Then

                        .CdFuncionario = _Tabela.Item("Cd_Funcionario")

                    Else

                        .CdFuncionario = Nothing

                    End If

                    If Not _Tabela.Item("Cd_PessoaUsuaria") Is DBNull.Value Then

                        .CdPessoaUsuaria = _Tabela.Item("Cd_PessoaUsuaria")

                    Else

                        .CdPessoaUsuaria = Nothing

                    End If

                    If Not _Tabela.Item("Cd_Produto") Is DBNull.Value Then

                        .CdProduto = _Tabela.Item("Cd_Produto")

                    Else

                        .CdProduto = Nothing

                    End If

                    If Not _Tabela.Item("Dt_Abertura") Is DBNull.Value Then

                        .DtAbertura = _Tabela.Item("Dt_Abertura")

                    Else

                        .DtAbertura = Nothing

                    End If

                    If Not _Tabela.Item("Ic_Sincronizado") Is DBNull.Value Then

                        .IcSincronizado = _Tabela.Item("Ic_Sincronizado")

                    Else

                        .IcSincronizado = Nothing

                    End If

                    If Not _Tabela.Item("No_Sequencial") Is DBNull.Value Then

                        .NoSequencial = _Tabela.Item("No_Sequencial")

                    Else

                        .NoSequencial = Nothing

                    End If

                    If Not _Tabela.Item("Qt_Abertura") Is DBNull.Value Then

                        .QtAbertura = _Tabela.Item("Qt_Abertura")

                    Else

                        .QtAbertura = Nothing

                    End If

                    If Not _Tabela.Item("Qt_Devolucao") Is DBNull.Value Then

                        .QtDevolucao = _Tabela.Item("Qt_Devolucao")

                    Else

                        .QtDevolucao = Nothing

                    End If

                    If Not _Tabela.Item("Qt_Entrada") Is DBNull.Value Then

                        .QtEntrada = _Tabela.Item("Qt_Entrada")

                    Else

                        .QtEntrada = Nothing

                    End If

                    If Not _Tabela.Item("Qt_Fechamento") Is DBNull.Value Then

                        .QtFechamento = _Tabela.Item("Qt_Fechamento")

                    Else

                        .QtFechamento = Nothing

                    End If

                    If Not _Tabela.Item("Qt_TotalVenda") Is DBNull.Value Then

                        .QtTotalVenda = _Tabela.Item("Qt_TotalVenda")

                    Else

                        .QtTotalVenda = Nothing

                    End If

                    If Not _Tabela.Item("Qt_VendaCF") Is DBNull.Value Then

                        .QtVendaCF = _Tabela.Item("Qt_VendaCF")

                    Else

                        .QtVendaCF = Nothing

                    End If

                    If Not _Tabela.Item("Qt_VendaCFCaixaControlado") Is DBNull.Value Then

                        .QtVendaCFCaixaControlado = _Tabela.Item("Qt_VendaCFCaixaControlado")

                    Else

                        .QtVendaCFCaixaControlado = Nothing

                    End If

                    If Not _Tabela.Item("Qt_VendaNF") Is DBNull.Value Then

                        .QtVendaNF = _Tabela.Item("Qt_VendaNF")

                    Else

                        .QtVendaNF = Nothing

                    End If

                    If Not _Tabela.Item("Vl_Preco") Is DBNull.Value Then

                        .VlPreco = _Tabela.Item("Vl_Preco")

                    Else

                        .VlPreco = Nothing

                    End If

                    ' As in Consultar, a NULL checksum becomes 0.
                    If Not _Tabela.Item("No_CheckSum") Is DBNull.Value Then

                        .NoCheckSum = _Tabela.Item("No_CheckSum")

                    Else

                        .NoCheckSum = 0

                    End If


                End With

            End If

        Catch excecao As Exception

            Throw excecao

        Finally

            BDados.FecharConexao()

            If _Tabela IsNot Nothing Then

                _Tabela.Close()

            End If

        End Try

        ' Nothing when the reader had no row, otherwise the populated BO bound to BDados.
        Return _EstoquePV

    End Function
    ''' <summary>
    ''' Classe para Consultar Varios EstoquePVBO notuso.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdFuncionario As Integer = 0 _
        , Optional ByVal CdPessoaUsuaria As Integer = 0 _
        , Optional ByVal CdProduto As Integer = 0 _
        , Optional ByVal DtAbertura As Date = Nothing _
        , Optional ByVal NoSequencial As Byte = Nothing _
    ) As List(Of EstoquePVBO)

        ' Same mapping as Consultar, but for callers inside the assembly that already have BDados
        ' open. It never opens or closes the connection, so the permission lookup and the DAL
        ' query both depend on the caller's open connection.
        Dim _EstoquePVDAL As IEstoquePVDAL = FabricaDeDados.FabricarEstoquePVDAL

        Dim _Tabela As DbDataReader = Nothing
        Dim _EstoquePV As EstoquePVBO

        Dim _ListaEstoquePV As New List(Of EstoquePVBO)

        Try

            ' The permission check still runs even though this is the Friend path.
            If Not _acessoPermitido("Consultar") Then

                Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            End If

            ' The arguments and defaults are the same as in Consultar, so the two methods return
            ' the same rows for the same input.
            _Tabela = _EstoquePVDAL._consultar(BDados _
                , CdFuncionario _
                , CdPessoaUsuaria _
                , CdProduto _
                , DtAbertura _
                , NoSequencial _
            )

            While _Tabela.Read()

                _EstoquePV = New EstoquePVBO(BDados)

                With _EstoquePV

                    If Not _Tabela.Item("Cd_Funcionario") Is DBNull.Value Then

                        .CdFuncionario = _Tabela.Item("Cd_Funcionario")

                    Else

                        .CdFuncionario = Nothing

                    End If

                    If Not _Tabela.Item("Cd_PessoaUsuaria") Is DBNull.Value Then

                        .CdPessoaUsuaria = _Tabela.Item("Cd_PessoaUsuaria")

                    Else

                        .CdPessoaUsuaria = Nothing

                    End If

                    If Not _Tabela.Item("Cd_Produto") Is DBNull.Value Then

                        .CdProduto = _Tabela.Item("Cd_Produto")

                    Else

                        .CdProduto = Nothing

                    End If

                    If Not _Tabela.Item("Dt_Abertura") Is DBNull.Value Then

                        .DtAbertura = _Tabela.Item("Dt_Abertura")

                    Else

                        .DtAbertura = Nothing

                    End If

                    If Not _Tabela.Item("Ic_Sincronizado") Is DBNull.Value Then

                        .IcSincronizado = _Tabela.Item("Ic_Sincronizado")

                    Else

                        .IcSincronizado = Nothing

                    End If

                    If Not _Tabela.Item("No_Sequencial") Is DBNull.Value Then

                        .NoSequencial = _Tabela.Item("No_Sequencial")

                    Else

                        .NoSequencial = Nothing

                    End If

                    If Not _Tabela.Item("Qt_Abertura") Is DBNull.Value Then

                        .QtAbertura = _Tabela.Item("Qt_Abertura")

                    Else

                        .QtAbertura = Nothing

                    End If

                    If Not _Tabela.Item("Qt_Devolucao") Is DBNull.Value Then

                        .QtDevolucao = _Tabela.Item("Qt_Devolucao")

                    Else

                        .QtDevolucao = Nothing

                    End If

                    If Not _Tabela.Item("Qt_Entrada") Is DBNull.Value Then

                        .QtEntrada = _Tabela.Item("Qt_Entrada")

                    Else

                        .QtEntrada = Nothing

                    End If

                    If Not _Tabela.Item("Qt_Fechamento") Is DBNull.Value Then

                        .QtFechamento = _Tabela.Item("Qt_Fechamento")

                    Else

                        .QtFechamento = Nothing

                    End If

                    If Not _Tabela.Item("Qt_TotalVenda") Is DBNull.Value Then

                        .QtTotalVenda = _Tabela.Item("Qt_TotalVenda")

                    Else

                        .QtTotalVenda = Nothing

                    End If

                    If Not _Tabela.Item("Qt_VendaCF") Is DBNull.Value Then

                        .QtVendaCF = _Tabela.Item("Qt_VendaCF")

                    Else

                        .QtVendaCF = Nothing

                    End If

                    If Not _Tabela.Item("Qt_VendaCFCaixaControlado") Is DBNull.Value Then

                        .QtVendaCFCaixaControlado = _Tabela.Item("Qt_VendaCFCaixaControlado")

                    Else

                        .QtVendaCFCaixaControlado = Nothing

                    End If

                    If Not _Tabela.Item("Qt_VendaNF") Is DBNull.Value Then

                        .QtVendaNF = _Tabela.Item("Qt_VendaNF")

                    Else

                        .QtVendaNF = Nothing

                    End If

                    If Not _Tabela.Item("Vl_Preco") Is DBNull.Value Then

                        .VlPreco = _Tabela.Item("Vl_Preco")

                    Else

                        .VlPreco = Nothing

                    End If

                    ' A NULL checksum again maps to 0.
                    If Not _Tabela.Item("No_CheckSum") Is DBNull.Value Then

                        .NoCheckSum = _Tabela.Item("No_CheckSum")

                    Else

                        .NoCheckSum = 0

                    End If


                End With

                _ListaEstoquePV.Add(_EstoquePV)

            End While

        Catch excecao As Exception

            Throw excecao

        Finally

            ' Only the reader is closed here; the connection stays as the caller left it.
            If _Tabela IsNot Nothing Then

                _Tabela.Close()

            End If

        End Try

        Return _ListaEstoquePV

    End Function
    ''' <summary>
    ''' Classe para Obter somente um objeto da classe EstoquePVBO.
    ''' </summary>
    Friend Function _obter(ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtAbertura As Date, ByRef NoSequencial As Byte) As EstoquePVBO

        ' Same guard as Obter: all five keys at their defaults is rejected before any query.
        If (CdFuncionario = 0 And CdPessoaUsuaria = 0 And CdProduto = 0 And DtAbertura = Nothing And NoSequencial = 0) Then

            Throw New Exception("Erro na consulta da EstoquePV, não foi informado o código para pesquisa")

        End If

        Dim _EstoquePVDAL As IEstoquePVDAL = FabricaDeDados.FabricarEstoquePVDAL

        Dim _Tabela As DbDataReader = Nothing

        Dim _EstoquePV As EstoquePVBO = Nothing



        Try

            If Not _acessoPermitido("Consultar") Then

                Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            End If

            ' Uses the caller's already-open BDados, so the reader is tied to that connection.
            _Tabela = _EstoquePVDAL._obter(BDados, CdFuncionario, CdPessoaUsuaria, CdProduto, DtAbertura, NoSequencial)

            ' Returns Nothing when no row matches. Only the first row is mapped.
            If _Tabela.Read Then

                _EstoquePV = New EstoquePVBO(BDados)

                With _EstoquePV

                    If Not _Tabela.Item("Cd_Funcionario") Is DBNull.Value Then

                        .CdFuncionario = _Tabela.Item("Cd_Funcionario")

                    Else

                        .CdFuncionario = Nothing

                    End If

                    If Not _Tabela.Item("Cd_PessoaUsuaria") Is DBNull.Value Then

                        .CdPessoaUsuaria = _Tabela.Item("Cd_PessoaUsuaria")

                    Else

                        .CdPessoaUsuaria = Nothing

                    End If

                    If Not _Tabela.Item("Cd_Produto") Is DBNull.Value Then

                        .CdProduto = _Tabela.Item("Cd_Produto")

                    Else

                        .CdProduto = Nothing

                    End If

                    If Not _Tabela.Item("Dt_Abertura") Is DBNull.Value Then

                        .DtAbertura = _Tabela.Item("Dt_Abertura")

                    Else

                        .DtAbertura = Nothing

                    End If

                    If Not _Tabela.Item("Ic_Sincronizado") Is DBNull.Value Then

                        .IcSincronizado = _Tabela.Item("Ic_Sincronizado")

                    Else

                        .IcSincronizado = Nothing

                    End If

                    If Not _Tabela.Item("No_Sequencial") Is DBNull.Value Then

                        .NoSequencial = _Tabela.Item("No_Sequencial")

                    Else

                        .NoSequencial = Nothing

                    End If

                    If Not _Tabela.Item("Qt_Abertura") Is DBNull.Value Then

                        .QtAbertura = _Tabela.Item("Qt_Abertura")

                    Else

                        .QtAbertura = Nothing

                    End If

                    If Not _Tabela.Item("Qt_Devolucao") Is DBNull.Value Then

                        .QtDevolucao = _Tabela.Item("Qt_Devolucao")

                    Else

                        .QtDevolucao = Nothing

                    End If

                    If Not _Tabela.Item("Qt_Entrada") Is DBNull.Value Then

                        .QtEntrada = _Tabela.Item("Qt_Entrada")

                    Else

                        .QtEntrada = Nothing

                    End If

                    If Not _Tabela.Item("Qt_Fechamento") Is DBNull.Value Then

                        .QtFechamento = _Tabela.Item("Qt_Fechamento")

                    Else

                        .QtFechamento = Nothing

                    End If

                    If Not _Tabela.Item("Qt_TotalVenda") Is DBNull.Value Then

                        .QtTotalVenda = _Tabela.Item("Qt_TotalVenda")

                    Else

                        .QtTotalVenda = Nothing

                    End If

                    If Not _Tabela.Item("Qt_VendaCF") Is DBNull.Value Then

                        .QtVendaCF = _Tabela.Item("Qt_VendaCF")

                    Else

                        .QtVendaCF = Nothing

                    End If

                    If Not _Tabela.Item("Qt_VendaCFCaixaControlado") Is DBNull.Value Then

                        .QtVendaCFCaixaControlado = _Tabela.Item("Qt_VendaCFCaixaControlado")

                    Else

                        .QtVendaCFCaixaControlado = Nothing

                    End If

                    If Not _Tabela.Item("Qt_VendaNF") Is DBNull.Value Then

                        .QtVendaNF = _Tabela.Item("Qt_VendaNF")

                    Else

                        .QtVendaNF = Nothing

                    End If

                    If Not _Tabela.Item("Vl_Preco") Is DBNull.Value Then

                        .VlPreco = _Tabela.Item("Vl_Preco")

                    Else

                        .VlPreco = Nothing

                    End If

                    If Not _Tabela.Item("No_CheckSum") Is DBNull.Value Then

                        .NoCheckSum = _Tabela.Item("No_CheckSum")

                    Else

                        .NoCheckSum = 0

                    End If


                End With

            End If

        Catch excecao As Exception

            Throw excecao

        Finally

            ' Closes just the reader and leaves the connection open for the caller's further work.
            If _Tabela IsNot Nothing Then

                _Tabela.Close()

            End If

        End Try

        ' A Nothing result means no matching record, not an error.
        Return _EstoquePV

    End Function
    ''' <summary>
    ''' Salva Varios EstoquePVBO.
    ''' </summary>
    Public Sub Salvar(ByRef EstoquePVBO As List(Of EstoquePVBO))

        ' Saves a batch. Only items whose FoiAtualizado is True are written, so unchanged objects
        ' in the list cost no database call.
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then

                Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            End If

            ' The connection used for the permission check is closed before the scope is created,
            ' so that the save reopens it while the new transaction is ambient.
            BDados.FecharConexao()

            ' RequiresNew starts a transaction of its own even if the caller is already inside
            ' one, so this batch commits or rolls back independently of any outer scope.
            Using _scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                ' Reopened inside the scope so the work done by _salvar runs while the transaction
                ' is ambient.
                BDados.AbrirConexao()

                For Each _EstoquePVBO As EstoquePVBO In EstoquePVBO

                    If _EstoquePVBO.FoiAtualizado Then

                        ' Each item is pointed at this instance's BDados before saving, so all
                        ' saves share the one connection opened in the scope.
                        _EstoquePVBO.DefinirBDados(BDados)

                        _EstoquePVBO._salvar()

                    End If

                Next

                ' Reached only if every _salvar returned normally. An exception skips Complete,
                ' and disposing the scope then ends the transaction without committing it.
                _scope.Complete()

            End Using

        Catch excecao As Exception

            Throw excecao

        Finally

            ' Closes the connection whether the scope completed or not. For an empty list this
            ' simply closes the connection opened inside the scope.
            BDados.FecharConexao()

        End Try

    End Sub
    ''' <summary>
    ''' Salva o objeto EstoquePVBO.
    ''' </summary>
    Public Sub Salvar(ByRef EstoquePVBO As EstoquePVBO)

        ' Single-object save, following the same sequence as the batch overload: permission check,
        ' close, new scope, reopen, save, Complete.
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then

                Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            End If

            BDados.FecharConexao()

            ' Same RequiresNew scope as the batch save, so this one save is isolated from any
            ' outer transaction.
            Using _scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                EstoquePVBO.DefinirBDados(BDados)

                EstoquePVBO._salvar()

                ' Skipped if _salvar throws, which leaves the scope uncommitted when it is
                ' disposed.
                _scope.Complete()

            End Using

        Catch excecao As Exception

            Throw excecao

        Finally

            BDados.FecharConexao()

        End Try

    End Sub
    ''' <summary>
    ''' Cria uma instância da classe EstoquePVBO.
    ''' </summary>
    Public Function Novo() As EstoquePVBO

        ' Creating a new object requires the "Alterar" permission, not "Incluir".
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then

                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            End If

            ' The returned BO is bound to BDados. The Finally block still runs after this Return,
            ' so the connection is closed before the caller gets the object.
            Return New EstoquePVBO(BDados)

        Catch excecao As Exception

            Throw excecao

        Finally

            ' Closes the connection even on the successful Return path above.
            BDados.FecharConexao()

        End Try

    End Function
    ''' <summary>
    ''' Inclui o bo EstoquePVBO no banco.
    ''' </summary>
    Public Function Incluir(ByRef EstoquePV As EstoquePVBO) As Integer

        ' Inserts one record. There is no TransactionScope here, so _incluir runs on the plain
        ' open connection.
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then

                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

            End If

            EstoquePV.DefinirBDados(BDados)

            ' The Integer produced by _incluir is returned as is; the connection is closed by
            ' Finally after the value is computed.
            Return EstoquePV._incluir()

        Catch excecao As Exception

            Throw excecao

        Finally

            BDados.FecharConexao()

        End Try

    End Function
    ''' <summary>
    ''' Metodo para alterar o bo EstoquePVBO.
    ''' </summary>
    Public Sub Alterar(ByRef EstoquePV As EstoquePVBO)

        ' Updates one record on the plain open connection, with no TransactionScope, unlike
        ' Salvar.
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then

                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            End If

            EstoquePV.DefinirBDados(BDados)

            ' After _alterar runs, Finally closes the connection.
            EstoquePV._alterar()

        Catch excecao As Exception

            Throw excecao

        Finally

            BDados.FecharConexao()

        End Try

    End Sub
    ''' <summary>
    ''' Excluir Varios EstoquePVBO.
    ''' </summary>
    Public Sub Excluir(ByRef EstoquePVBO As List(Of EstoquePVBO), Optional ByVal IcSincronizando As Boolean = False)

        ' Deletes a batch. Unlike the batch Salvar, every item is deleted whether or not it was
        ' changed. All deletions share one connection and one RequiresNew scope.
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then

                Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            End If

            BDados.FecharConexao()

            Using _scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ' Items are deleted in list order. A failure on any item stops the loop and leaves
                ' the scope uncommitted.
                For Each _EstoquePVBO As EstoquePVBO In EstoquePVBO


                    _EstoquePVBO.DefinirBDados(BDados)

                    _EstoquePVBO._excluir()

                Next

                ' Reached only if every _excluir returned normally; an empty list commits an empty
                ' transaction.
                _scope.Complete()

            End Using

        Catch excecao As Exception

            Throw excecao

        Finally

            BDados.FecharConexao()

        End Try

    End Sub
    ''' <summary>
    ''' Excluir um bo EstoquePVBO.
    ''' </summary>
    Public Sub Excluir(ByRef EstoquePVBO As EstoquePVBO, Optional ByVal IcSincronizando As Boolean = False)

        ' Single delete, using the same permission check, close, scope, reopen and Complete
        ' sequence as the batch overload.
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then

                Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            End If

            BDados.FecharConexao()

            ' The deletion runs in its own new transaction, separate from any scope the caller
            ' holds.
            Using _scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                EstoquePVBO.DefinirBDados(BDados)

                EstoquePVBO._excluir()

                _scope.Complete()

            End Using

        Catch excecao As Exception

            Throw excecao

        Finally

            BDados.FecharConexao()

        End Try

    End Sub
    ''' <summary>
    ''' Validar o acesso do usuário.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        ' Starts at False; the Select below either sets it or throws.
        Dim _acesso As Boolean = False

        ' Loads the user through the shared BDados, so the connection must already be open when
        ' any caller reaches this check.
        Dim _bpUsuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' The name is matched exactly and is case-sensitive as a String comparison. "Consultar",
        ' "Incluir", "Alterar", "Excluir" and "Impremir" each set access to True.
        Select Case dsMetodo

            Case "Consultar"
                _acesso = True
            Case "Incluir"
                _acesso = True
            Case "Alterar"
                _acesso = True
            Case "Excluir"
                _acesso = True
            Case "Impremir"
                _acesso = True

            ' Any other name, including a differently spelled or differently cased one, throws
            ' instead of returning False.
            Case Else

                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo " & _
                            " : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

        ' On every path that gets here the value is True.
        Return _acesso

    End Function

End Class
