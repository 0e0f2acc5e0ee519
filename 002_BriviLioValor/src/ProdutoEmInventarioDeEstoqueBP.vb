' Business-layer service for the products counted in a stock inventory. It checks the caller's
' permission, reads rows through a DAL made by FabricaDeDados, and maps each row into a
' ProdutoEmInventarioDeEstoqueBO. For writing, it hands those objects back to their own _salvar,
' _incluir, _alterar and _excluir methods. Every public method opens the BancoDeDados held in
' _BDados and closes it in a Finally block, while the Friend _consultar and _obter expect the
' caller to have it open already. Batch saves and deletes run inside a new TransactionScope, and
' AlterarProdutoInventarioComKardex keeps a Kardex movement in step with the counted difference of
' an item.
Imports System.Data.Common
Imports System.Transactions

Public Class ProdutoEmInventarioDeEstoqueBP

    ''' <summary>
    ''' Connection wrapper used by every call on this instance and passed to each BO it creates or
    ''' saves, so they all work through the same BancoDeDados object.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User context passed to the permission lookup and to the ProdutoBP and KardexBP instances
    ''' this class builds.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    Public Sub New()

        ' Always throws: instances must be built with a module and a user through one of the other
        ' constructors.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ProdutoEmInventarioDeEstoqueBP sem informar o módulo do Sistema")

    End Sub

    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)

        ' Each listed module gets its own BancoDeDados with an empty second argument; a module
        ' value that matches no Case leaves _BDados as Nothing.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Comercio
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Comercio, "")
            Case Comum.Enumerador.ModuloSistema.Servico
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Servico, "")
            Case Comum.Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case Comum.Enumerador.ModuloSistema.Bancos
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Bancos, "")
            Case Comum.Enumerador.ModuloSistema.Empresa
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Empresa, "")
            Case Comum.Enumerador.ModuloSistema.DocumentacaoFiscal
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DocumentacaoFiscal, "")
            Case Comum.Enumerador.ModuloSistema.Importacao
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Importacao, "")
            Case Comum.Enumerador.ModuloSistema.PontoVenda
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PontoVenda, "")
            Case Comum.Enumerador.ModuloSistema.Manufatura
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Manufatura, "")
            Case Comum.Enumerador.ModuloSistema.PDV
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PDV, "")
            Case Comum.Enumerador.ModuloSistema.Financiamento
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financiamento, "")
            Case Comum.Enumerador.ModuloSistema.PontoDeVenda
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PontoDeVenda, "")
        End Select

        _usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already holds instead of creating one, so opening and
    ''' closing here act on that same object; Friend limits this constructor to the same assembly.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)

        MyBase.New()

        _BDados = BDados
        _usuarioVO = UsuarioVO

    End Sub

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            BDados = _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            usuarioVO = _usuarioVO
        End Get
    End Property

    Public Event AndamentoProdutoEmInventarioDeEstoque(ByVal DsAndamento As String)

#Region "Métodos de acesso a Lista de Objetos"

    ''' <summary>
    ''' Lists inventory product rows filtered by the three codes, each defaulting to 0; how a 0
    ''' filter is treated is decided by the DAL's _consultar. Opens the connection itself and closes
    ''' it in Finally.
    ''' </summary>
    Public Function Consultar(Optional CdInventarioDeEstoque As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional CdProduto As Integer = 0) As List(Of ProdutoEmInventarioDeEstoqueBO)
        Dim ProdutoEmInventarioDeEstoqueDAL = FabricaDeDados.FabricarProdutoEmInventarioDeEstoqueDAL()
        ' Starts as Nothing so the Finally block can tell whether the DAL call got far enough to
        ' return a reader.
        Dim SQLDataReader As DbDataReader = Nothing
        Dim _ProdutoEmInventarioDeEstoqueBO As New List(Of ProdutoEmInventarioDeEstoqueBO)

        Try

            BDados.AbrirConexao()

            ' Runs after AbrirConexao because _acessoPermitido looks the user up through BDados;
            ' that function either returns True or throws.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            SQLDataReader = ProdutoEmInventarioDeEstoqueDAL._consultar(BDados, CdInventarioDeEstoque, CdPessoaUsuaria, CdProduto)

            ' Each row becomes one BO bound to the same BDados; an empty result gives an empty
            ' list, not Nothing.
            While SQLDataReader.Read()

                Dim ProdutoEmInventarioDeEstoque As New ProdutoEmInventarioDeEstoqueBO(BDados)

                With ProdutoEmInventarioDeEstoque

                    ' Every column is tested for DBNull before assignment: code and checksum
                    ' columns fall back to 0, names to String.Empty, IcSincronizado to False and
                    ' quantities to Nothing. The DAL query must return every column named here,
                    ' since reading a name the result lacks makes the reader throw.
                    If Not SQLDataReader("Cd_InventarioDeEstoque") Is DBNull.Value Then
                        .CdInventarioDeEstoque = SQLDataReader("Cd_InventarioDeEstoque")
                    Else
                        .CdInventarioDeEstoque = 0
                    End If

                    If Not SQLDataReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = SQLDataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not SQLDataReader("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = SQLDataReader("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If

                    If Not SQLDataReader("Nm_Produto") Is DBNull.Value Then
                        .NmProduto = SQLDataReader("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If

                    ' Nm_GrupoProduto is read only by this method; Obter reads Nm_Produto but not
                    ' this one, and the Friend _consultar and _obter read neither, so BOs from
                    ' those paths keep whatever defaults the BO gives these names.
                    If Not SQLDataReader("Nm_GrupoProduto") Is DBNull.Value Then
                        .NmGrupoProduto = SQLDataReader("Nm_GrupoProduto")
                    Else
                        .NmGrupoProduto = String.Empty
                    End If

                    If Not SQLDataReader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = SQLDataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not SQLDataReader("Qt_Diferenca") Is DBNull.Value Then
                        .QtDiferenca = SQLDataReader("Qt_Diferenca")
                    Else
                        .QtDiferenca = Nothing
                    End If

                    If Not SQLDataReader("Qt_EstoqueFisico") Is DBNull.Value Then
                        .QtEstoqueFisico = SQLDataReader("Qt_EstoqueFisico")
                    Else
                        .QtEstoqueFisico = Nothing
                    End If

                    If Not SQLDataReader("Qt_EstoqueSistema") Is DBNull.Value Then
                        .QtEstoqueSistema = SQLDataReader("Qt_EstoqueSistema")
                    Else
                        .QtEstoqueSistema = Nothing
                    End If

                    If Not SQLDataReader("Cd_Kardex") Is DBNull.Value Then
                        .CdKardex = SQLDataReader("Cd_Kardex")
                    Else
                        .CdKardex = 0
                    End If

                    If Not SQLDataReader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = SQLDataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                _ProdutoEmInventarioDeEstoqueBO.Add(ProdutoEmInventarioDeEstoque)

            End While

        Catch ex As Exception

            Throw ex

        Finally

            ' Runs on success and on error, so the connection is released even when the permission
            ' check or a column read throws.
            BDados.FecharConexao()

            If Not SQLDataReader Is Nothing Then
                SQLDataReader.Close()
            End If

        End Try

        Return _ProdutoEmInventarioDeEstoqueBO

    End Function

#End Region

#Region "Método para Consultar Registro Único"

    ''' <summary>
    ''' Fetches one row by the three key codes and returns Nothing when the DAL yields no row; if
    ''' several rows come back only the first is mapped.
    ''' </summary>
    Public Function Obter(ByRef CdInventarioDeEstoque As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As ProdutoEmInventarioDeEstoqueBO

        ' Rejects the call only when all three codes are 0, so for example (5, 0, 0) passes
        ' through to the DAL; And evaluates all three comparisons.
        If CdInventarioDeEstoque = 0 And CdPessoaUsuaria = 0 And CdProduto = 0 Then Throw New System.Exception("Erro na consulta da ProdutoEmInventarioDeEstoque, não foi informado o código para pesquisa")

        Dim ProdutoEmInventarioDeEstoqueDAL = FabricaDeDados.FabricarProdutoEmInventarioDeEstoqueDAL()
        Dim SQLDataReader As DbDataReader
        Dim ProdutoEmInventarioDeEstoque As ProdutoEmInventarioDeEstoqueBO = Nothing

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            SQLDataReader = ProdutoEmInventarioDeEstoqueDAL._obter(BDados, CdInventarioDeEstoque, CdPessoaUsuaria, CdProduto)
            If SQLDataReader.Read Then

                ProdutoEmInventarioDeEstoque = New ProdutoEmInventarioDeEstoqueBO(BDados)

                With ProdutoEmInventarioDeEstoque

                    If Not SQLDataReader("Cd_InventarioDeEstoque") Is DBNull.Value Then
                        .CdInventarioDeEstoque = SQLDataReader("Cd_InventarioDeEstoque")
                    Else
                        .CdInventarioDeEstoque = 0
                    End If

                    If Not SQLDataReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = SQLDataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not SQLDataReader("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = SQLDataReader("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If

                    If Not SQLDataReader("Nm_Produto") Is DBNull.Value Then
                        .NmProduto = SQLDataReader("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If

                    If Not SQLDataReader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = SQLDataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not SQLDataReader("Qt_Diferenca") Is DBNull.Value Then
                        .QtDiferenca = SQLDataReader("Qt_Diferenca")
                    Else
                        .QtDiferenca = Nothing
                    End If

                    If Not SQLDataReader("Qt_EstoqueFisico") Is DBNull.Value Then
                        .QtEstoqueFisico = SQLDataReader("Qt_EstoqueFisico")
                    Else
                        .QtEstoqueFisico = Nothing
                    End If

                    If Not SQLDataReader("Qt_EstoqueSistema") Is DBNull.Value Then
                        .QtEstoqueSistema = SQLDataReader("Qt_EstoqueSistema")
                    Else
                        .QtEstoqueSistema = Nothing
                    End If

                    If Not SQLDataReader("Cd_Kardex") Is DBNull.Value Then
                        .CdKardex = SQLDataReader("Cd_Kardex")
                    Else
                        .CdKardex = 0
                    End If

                    If Not SQLDataReader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = SQLDataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

            If Not SQLDataReader Is Nothing Then
                SQLDataReader.Close()
            End If

        End Try

        ' Still Nothing here when Read returned False.
        Return ProdutoEmInventarioDeEstoque

    End Function

#End Region

    ''' <summary>
    ''' Same mapping as Consultar without the name columns, but it neither opens nor closes the
    ''' connection: the caller must have BDados open, which lets it run on a connection or
    ''' transaction the caller already holds. Only the reader is closed in Finally.
    ''' </summary>
    Friend Function _consultar(Optional CdInventarioDeEstoque As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional CdProduto As Integer = 0) As List(Of ProdutoEmInventarioDeEstoqueBO)
        Dim ProdutoEmInventarioDeEstoqueDAL = FabricaDeDados.FabricarProdutoEmInventarioDeEstoqueDAL()
        Dim SQLDataReader As DbDataReader = Nothing
        Dim _ProdutoEmInventarioDeEstoqueBO As New List(Of ProdutoEmInventarioDeEstoqueBO)

        Try

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            SQLDataReader = ProdutoEmInventarioDeEstoqueDAL._consultar(BDados, CdInventarioDeEstoque, CdPessoaUsuaria, CdProduto)

            While SQLDataReader.Read()

                Dim ProdutoEmInventarioDeEstoque As New ProdutoEmInventarioDeEstoqueBO(BDados)

                With ProdutoEmInventarioDeEstoque

                    If Not SQLDataReader("Cd_InventarioDeEstoque") Is DBNull.Value Then
                        .CdInventarioDeEstoque = SQLDataReader("Cd_InventarioDeEstoque")
                    Else
                        .CdInventarioDeEstoque = 0
                    End If

                    If Not SQLDataReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = SQLDataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not SQLDataReader("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = SQLDataReader("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If

                    If Not SQLDataReader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = SQLDataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not SQLDataReader("Qt_Diferenca") Is DBNull.Value Then
                        .QtDiferenca = SQLDataReader("Qt_Diferenca")
                    Else
                        .QtDiferenca = Nothing
                    End If

                    If Not SQLDataReader("Qt_EstoqueFisico") Is DBNull.Value Then
                        .QtEstoqueFisico = SQLDataReader("Qt_EstoqueFisico")
                    Else
                        .QtEstoqueFisico = Nothing
                    End If

                    If Not SQLDataReader("Qt_EstoqueSistema") Is DBNull.Value Then
                        .QtEstoqueSistema = SQLDataReader("Qt_EstoqueSistema")
                    Else
                        .QtEstoqueSistema = Nothing
                    End If

                    If Not SQLDataReader("Cd_Kardex") Is DBNull.Value Then
                        .CdKardex = SQLDataReader("Cd_Kardex")
                    Else
                        .CdKardex = 0
                    End If

                    If Not SQLDataReader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = SQLDataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                _ProdutoEmInventarioDeEstoqueBO.Add(ProdutoEmInventarioDeEstoque)

            End While

        Catch ex As Exception

            Throw ex

        Finally

            If Not SQLDataReader Is Nothing Then
                SQLDataReader.Close()
            End If

        End Try

        Return _ProdutoEmInventarioDeEstoqueBO

    End Function

    ''' <summary>
    ''' Connection-free counterpart of Obter for callers that already hold BDados open, with the
    ''' same all-zero guard and the same Nothing result when no row is found.
    ''' </summary>
    Friend Function _obter(ByRef CdInventarioDeEstoque As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As ProdutoEmInventarioDeEstoqueBO

        If CdInventarioDeEstoque = 0 And CdPessoaUsuaria = 0 And CdProduto = 0 Then Throw New System.Exception("Erro na consulta da ProdutoEmInventarioDeEstoque, não foi informado o código para pesquisa")

        Dim ProdutoEmInventarioDeEstoqueDAL = FabricaDeDados.FabricarProdutoEmInventarioDeEstoqueDAL()
        Dim SQLDataReader As DbDataReader
        Dim ProdutoEmInventarioDeEstoque As ProdutoEmInventarioDeEstoqueBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            SQLDataReader = ProdutoEmInventarioDeEstoqueDAL._obter(BDados, CdInventarioDeEstoque, CdPessoaUsuaria, CdProduto)
            If SQLDataReader.Read Then

                ProdutoEmInventarioDeEstoque = New ProdutoEmInventarioDeEstoqueBO(BDados)

                With ProdutoEmInventarioDeEstoque

                    If Not SQLDataReader("Cd_InventarioDeEstoque") Is DBNull.Value Then
                        .CdInventarioDeEstoque = SQLDataReader("Cd_InventarioDeEstoque")
                    Else
                        .CdInventarioDeEstoque = 0
                    End If

                    If Not SQLDataReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = SQLDataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not SQLDataReader("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = SQLDataReader("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If

                    If Not SQLDataReader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = SQLDataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not SQLDataReader("Qt_Diferenca") Is DBNull.Value Then
                        .QtDiferenca = SQLDataReader("Qt_Diferenca")
                    Else
                        .QtDiferenca = Nothing
                    End If

                    If Not SQLDataReader("Qt_EstoqueFisico") Is DBNull.Value Then
                        .QtEstoqueFisico = SQLDataReader("Qt_EstoqueFisico")
                    Else
                        .QtEstoqueFisico = Nothing
                    End If

                    If Not SQLDataReader("Qt_EstoqueSistema") Is DBNull.Value Then
                        .QtEstoqueSistema = SQLDataReader("Qt_EstoqueSistema")
                    Else
                        .QtEstoqueSistema = Nothing
                    End If

                    If Not SQLDataReader("Cd_Kardex") Is DBNull.Value Then
                        .CdKardex = SQLDataReader("Cd_Kardex")
                    Else
                        .CdKardex = 0
                    End If

                    If Not SQLDataReader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = SQLDataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception

            Throw ex

        Finally

            If Not SQLDataReader Is Nothing Then
                SQLDataReader.Close()
            End If

        End Try

        Return ProdutoEmInventarioDeEstoque

    End Function

#Region "Métodos de acesso ao Banco de Dados para Objetos em Listas"

    ''' <summary>
    ''' Saves a batch: only items whose FoiAtualizado is True are written, each through its own
    ''' _salvar after being pointed at this class's BDados.
    ''' </summary>
    Public Sub Salvar(ByRef ProdutoEmInventarioDeEstoqueBO As List(Of ProdutoEmInventarioDeEstoqueBO))

        Try

            BDados.AbrirConexao()

            ' The permission check uses its own short-lived connection, which is closed before the
            ' transaction starts.
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            BDados.FecharConexao()

            ' RequiresNew starts a transaction independent of any ambient one, and the connection
            ' is reopened inside the scope so the writes happen under it.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each ProdutoEmInventarioDeEstoque As ProdutoEmInventarioDeEstoqueBO In ProdutoEmInventarioDeEstoqueBO

                    If ProdutoEmInventarioDeEstoque.FoiAtualizado Then

                        ProdutoEmInventarioDeEstoque.DefinirBDados(BDados)

                        With ProdutoEmInventarioDeEstoque

                            ._salvar()

                        End With

                    End If

                Next

                ' Reached only if every _salvar returned; if one throws, the scope is disposed
                ' without Complete and the whole batch is rolled back.
                ts.Complete()

            End Using

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Sub

#End Region

#Region "Métodos de acesso ao Banco de Dados para Objetos não estão em Lista"

    ''' <summary>
    ''' Single-object form of the batch Salvar: same permission check and new transaction, but the
    ''' object is saved without looking at FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef ProdutoEmInventarioDeEstoqueBO As ProdutoEmInventarioDeEstoqueBO)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                With ProdutoEmInventarioDeEstoqueBO

                    .DefinirBDados(BDados)

                    ._salvar()

                End With

                ts.Complete()

            End Using

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Sub

#End Region

#Region "Método para retornar uma nova instância da Classe ProdutoEmInventarioDeEstoqueBO"

    ''' <summary>
    ''' Returns a blank BO bound to BDados after the Alterar permission check; the connection opened
    ''' for the check is closed by Finally after the return value is built.
    ''' </summary>
    Public Function Novo() As ProdutoEmInventarioDeEstoqueBO

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            Return New ProdutoEmInventarioDeEstoqueBO(BDados)

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Function

#End Region

#Region "Métodos de persistência no Banco de Dados"

    ''' <summary>
    ''' Inserts one object and returns whatever its _incluir returns; unlike Salvar and Excluir this
    ''' runs on the plain open connection, without a TransactionScope.
    ''' </summary>
    Public Function Incluir(ByRef ProdutoEmInventarioDeEstoque As ProdutoEmInventarioDeEstoqueBO) As Integer

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

            With ProdutoEmInventarioDeEstoque

                .DefinirBDados(BDados)

                Return ProdutoEmInventarioDeEstoque._incluir()

            End With

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Function

    ''' <summary>
    ''' Updates one object through its _alterar on the open connection, with no TransactionScope of
    ''' its own.
    ''' </summary>
    Public Sub Alterar(ByRef ProdutoEmInventarioDeEstoque As ProdutoEmInventarioDeEstoqueBO)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            With ProdutoEmInventarioDeEstoque

                .DefinirBDados(BDados)

                ._alterar()

            End With

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Deletes every item in the list inside one new transaction; an exception from any _excluir
    ''' leaves the scope uncompleted, so none of the deletions is kept.
    ''' </summary>
    Public Sub Excluir(ByRef ProdutoEmInventarioDeEstoqueBO As List(Of ProdutoEmInventarioDeEstoqueBO), Optional ByVal IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each ProdutoEmInventarioDeEstoque As ProdutoEmInventarioDeEstoqueBO In ProdutoEmInventarioDeEstoqueBO

                    With ProdutoEmInventarioDeEstoque

                        .DefinirBDados(BDados)

                        ._excluir()

                    End With

                Next

                ts.Complete()

            End Using

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Single-object delete with the same check, close, reopen-in-transaction sequence as the list
    ''' version.
    ''' </summary>
    Public Sub Excluir(ByRef ProdutoEmInventarioDeEstoqueBO As ProdutoEmInventarioDeEstoqueBO, Optional ByVal IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                With ProdutoEmInventarioDeEstoqueBO

                    .DefinirBDados(BDados)

                    ._excluir()

                End With

                ts.Complete()

            End Using

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Sub

#End Region

#Region "Propriedades de Acesso as Classes de Negócios Internas"

    ''' <summary>
    ''' Each call builds a new KardexBP for the Comercio module with this instance's user, whatever
    ''' module this instance was built with; nothing is cached between calls.
    ''' </summary>
    Public Function _KardexBP() As KardexBP

        _KardexBP = New KardexBP(Comum.Enumerador.ModuloSistema.Comercio, usuarioVO)

        Return _KardexBP

    End Function

    ''' <summary>
    ''' Same pattern as _KardexBP: a fresh ProdutoBP for Comercio on every call, used below to read
    ''' a product's VlUltimoCusto.
    ''' </summary>
    Public Function _ProdutoBP() As ProdutoBP

        _ProdutoBP = New ProdutoBP(Comum.Enumerador.ModuloSistema.Comercio, usuarioVO)

        Return _ProdutoBP

    End Function

#End Region

#Region "Métodos Focal"

    ''' <summary>
    ''' Maps a method name to a permission: each of the five listed names yields True and any other
    ''' name throws, so the callers' Throw on a False result never runs and a refusal can only
    ''' surface as an exception from here.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim bAcessoPermitido As Boolean = False
        ' Loads the user through Contexto with BDados, which is why each public caller opens the
        ' connection before checking; an exception from this lookup stops the caller's operation.
        Dim Usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                bAcessoPermitido = True
            Case "Incluir"
                bAcessoPermitido = True
            Case "Alterar"
                bAcessoPermitido = True
            Case "Excluir"
                bAcessoPermitido = True
            Case "Imprimir"
                bAcessoPermitido = True
            Case Else
                ' A method name outside the five listed ones is rejected with an error rather than
                ' with a False result.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        _acessoPermitido = bAcessoPermitido

    End Function

#End Region

    ''' <summary>
    ''' Keeps the Kardex stock movement in line with the item's QtDiferenca and saves the item, all
    ''' in one new transaction. With an existing link a zero difference removes the movement and any
    ''' other difference rewrites it; without a link a nonzero difference creates one, and a zero
    ''' difference touches only the item. It calls no _acessoPermitido check of its own.
    ''' </summary>
    Public Function AlterarProdutoInventarioComKardex(ByRef ProdutoInventarioDeEstoqueBO As ProdutoEmInventarioDeEstoqueBO) As Boolean

        Dim fetch As Boolean
        ' Created before the connection is opened; it only receives BDados here and is filled by
        ' the branches below.
        Dim KardexBO As New KardexBO(BDados)

        Try

            ' Opening the connection inside the scope places the Kardex and inventory writes in
            ' the same new transaction.
            Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ' A CdKardex of 0 or less counts as no linked movement and takes the Else branch.
                If ProdutoInventarioDeEstoqueBO.CdKardex > 0 Then

                    With KardexBO

                        .Limpar()
                        .CdPessoaUsuaria = ProdutoInventarioDeEstoqueBO.CdPessoaUsuaria
                        .CdKardex = ProdutoInventarioDeEstoqueBO.CdKardex
                        ' Loads the linked movement by user and Kardex code so the update or
                        ' delete below acts on the stored record.
                        ._consultar()

                        If ProdutoInventarioDeEstoqueBO.QtDiferenca = 0 Then

                            ' The item's link is cleared and saved before the movement is deleted,
                            ' so the item no longer points at it when it is removed.
                            ProdutoInventarioDeEstoqueBO.CdKardex = 0
                            ProdutoInventarioDeEstoqueBO._alterar()

                            ._excluir()

                        Else
                            ' The sign of QtDiferenca picks the movement type: -3 gives Perda and
                            ' +2 gives Sobra; a zero difference never reaches this branch.
                            .CdTipoMovimentoKardex = If(ProdutoInventarioDeEstoqueBO.QtDiferenca < 0, Comum.Enumerador.TipoMovimentoKardex.Perda, Comum.Enumerador.TipoMovimentoKardex.Sobra)
                            .DtMovimento = Now.Date
                            .IcSincronizado = False
                            ' Quantity is stored as the absolute difference, e.g. -3 becomes 3 and
                            ' 2 stays 2, with the direction carried by the movement type.
                            .QtUnidade = If(ProdutoInventarioDeEstoqueBO.QtDiferenca < 0, ProdutoInventarioDeEstoqueBO.QtDiferenca * -1, ProdutoInventarioDeEstoqueBO.QtDiferenca)
                            ' Unit value is the product's last cost, read through a new ProdutoBP
                            ' on the Comercio module.
                            .VlUnitario = _ProdutoBP._obter(ProdutoInventarioDeEstoqueBO.CdPessoaUsuaria, ProdutoInventarioDeEstoqueBO.CdProduto).VlUltimoCusto
                            .NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.ModoAlteracao
                            ._alterar()

                        End If

                    End With

                Else

                    ' With no linked movement and a zero difference nothing is written to Kardex;
                    ' only the item save below runs.
                    If ProdutoInventarioDeEstoqueBO.QtDiferenca <> 0 Then

                        With KardexBO

                            .Limpar()
                            .CdPessoaUsuaria = ProdutoInventarioDeEstoqueBO.CdPessoaUsuaria
                            .CdProduto = ProdutoInventarioDeEstoqueBO.CdProduto
                            ' Movements created here are placed in the stock warehouse with the
                            ' ProdutoPVenda Kardex type.
                            .CdAlmoxarifado = Comum.Enumerador.SisAlmoxarifado.Estoque
                            .CdTipoKardex = Comum.Enumerador.TipoKardex.ProdutoPVenda
                            .CdTipoMovimentoKardex = If(ProdutoInventarioDeEstoqueBO.QtDiferenca < 0, Comum.Enumerador.TipoMovimentoKardex.Perda, Comum.Enumerador.TipoMovimentoKardex.Sobra)
                            .DtMovimento = Now.Date
                            .IcSincronizado = False
                            .QtUnidade = If(ProdutoInventarioDeEstoqueBO.QtDiferenca < 0, ProdutoInventarioDeEstoqueBO.QtDiferenca * -1, ProdutoInventarioDeEstoqueBO.QtDiferenca)
                            .VlUnitario = _ProdutoBP._obter(ProdutoInventarioDeEstoqueBO.CdPessoaUsuaria, ProdutoInventarioDeEstoqueBO.CdProduto).VlUltimoCusto
                            .NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.ModoInclusao

                            ' The value _incluir returns becomes the item's CdKardex, linking the
                            ' item to the new movement before it is saved below.
                            ProdutoInventarioDeEstoqueBO.CdKardex = ._incluir()

                        End With

                    End If

                End If

                ' Runs on every path, so in the zero-difference deletion case the item is saved a
                ' second time, after its CdKardex was already cleared.
                ProdutoInventarioDeEstoqueBO._alterar()

                ' Set only after all writes succeed; any exception propagates instead, so the
                ' function either returns True or throws.
                fetch = True

                ' Without this call, disposing the scope rolls back the Kardex change and the item
                ' save together.
                TS.Complete()

            End Using

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

        Return fetch

    End Function

End Class
