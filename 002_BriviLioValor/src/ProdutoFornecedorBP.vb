' Business-layer entry point for product/supplier records. It checks permission through
' _acessoPermitido, then reads through an IProdutoFornecedorDAL or writes through the
' ProdutoFornecedorBO objects themselves, always on the BancoDeDados held by this instance. Public
' methods open the connection and close it in Finally. The Friend _consultar and _obter do
' neither, so they rely on a caller that has already opened the shared connection. Batch saves and
' deletes reopen the connection inside a new TransactionScope, so that all rows commit together or
' none do.
Imports BriviLio.Valor.Comum
Imports System
Imports System.Transactions

''' <summary>
''' Each instance is bound to one module database and one user for its whole life, and every
''' operation reuses them.
''' </summary>
Public Class ProdutoFornecedorBP
    ''' <summary>
    ''' Chosen once by a constructor and shared with every ProdutoFornecedorBO this class creates or
    ''' saves.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Identifies the user whose UsuarioBO is loaded on each permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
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
    ''' Always throws, so no instance can exist without a module and a user.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ProdutoFornecedorBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the given module with an empty second argument. Each listed module
    ''' maps to its own value, so ValorFrota yields BancoDeDados(ValorFrota, "").
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' A module value not listed below leaves _BDados as Nothing, and later calls through
        ' BDados would then fail.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.ValorAuto
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorAuto, "")
            Case Enumerador.ModuloSistema.ValorFinancas
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorFinancas, "")
            Case Enumerador.ModuloSistema.ValorFrota
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorFrota, "")
            Case Enumerador.ModuloSistema.ValorPrime
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorPrime, "")
            Case Enumerador.ModuloSistema.ValorWeb
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorWeb, "")
            Case Enumerador.ModuloSistema.ValorRestaurante
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorRestaurante, "")
            Case Enumerador.ModuloSistema.ValorUnificado
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorUnificado, "")
            Case Enumerador.ModuloSistema.ValorCorporativo
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorCorporativo, "")
            Case Enumerador.ModuloSistema.ValorCtrc
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorCtrc, "")
            Case Enumerador.ModuloSistema.ValorNFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorNFe, "")
            Case Enumerador.ModuloSistema.NfseNFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NfseNFe, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a caller's existing BancoDeDados instead of creating one, so code in the same
    ''' assembly can run this class on a connection (and transaction) it already holds.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    Public Event AndamentoProdutoFornecedor(ByVal DsAndamento As String)

    ''' <summary>
    ''' Every filter is passed to the DAL unchanged. The method returns one ProdutoFornecedorBO per
    ''' row read, or an empty list when no row comes back.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdFornecedor As Integer = 0, Optional ByVal CdOperacao As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal CdProdutoFornecedor As String = "") As List(Of ProdutoFornecedorBO)
        Dim iProdutoFornecedorDAL As IProdutoFornecedorDAL = FabricaDeDados.FabricarProdutoFornecedorDAL()
        Dim _dr As Common.DbDataReader = Nothing
        Dim _ListaProdutoFornecedor As New List(Of ProdutoFornecedorBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through BDados.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The reader comes from the connection opened above, so all rows must be read before
            ' Finally closes it.
            _dr = iProdutoFornecedorDAL._consultar(Me.BDados, CdFornecedor, CdOperacao, CdPessoaUsuaria, CdProduto, CdProdutoFornecedor)
            ' Each row becomes a new BO bound to the same BDados, so it can later be saved through
            ' this database.
            While _dr.Read
                Dim _oProdutoFornecedor As New ProdutoFornecedorBO(Me.BDados)
                With _oProdutoFornecedor
                    ' Every column is tested for DBNull before assignment. A NULL integer code
                    ' becomes Nothing (the property type's default), and a NULL text becomes
                    ' String.Empty.
                    If Not _dr.Item("Cd_Fornecedor") Is DBNull.Value Then
                        .CdFornecedor = _dr.Item("Cd_Fornecedor")
                    Else
                        .CdFornecedor = Nothing
                    End If
                    If Not _dr.Item("Cd_Operacao") Is DBNull.Value Then
                        .CdOperacao = _dr.Item("Cd_Operacao")
                    Else
                        .CdOperacao = Nothing
                    End If
                    If Not _dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = _dr.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not _dr.Item("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = _dr.Item("Cd_Produto")
                    Else
                        .CdProduto = Nothing
                    End If
                    If Not _dr.Item("Cd_ProdutoFornecedor") Is DBNull.Value Then
                        .CdProdutoFornecedor = _dr.Item("Cd_ProdutoFornecedor")
                    Else
                        .CdProdutoFornecedor = String.Empty
                    End If
                    ' A NULL sync flag reads as False, and a NULL conversion rate or checksum
                    ' reads as zero. A row with Tx_Conversao NULL therefore gives TxConversao =
                    ' 0D.
                    If Not _dr.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = _dr.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not _dr.Item("Tx_Conversao") Is DBNull.Value Then
                        .TxConversao = _dr.Item("Tx_Conversao")
                    Else
                        .TxConversao = 0D
                    End If
                    If Not _dr.Item("Nm_Produto") Is DBNull.Value Then
                        .NmProduto = _dr.Item("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If
                    If Not _dr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = _dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                _ListaProdutoFornecedor.Add(_oProdutoFornecedor)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on error, so the connection never stays open after this call.
            ' The reader is also closed when it was obtained.
            Me.BDados.FecharConexao()
            If _dr IsNot Nothing Then
                _dr.Close()
            End If
        End Try
        ' Built only from rows already copied into BOs, so the list stays usable after the reader
        ' and connection are closed.
        Return _ListaProdutoFornecedor
    End Function

    ''' <summary>
    ''' Looks up a single record by supplier, user and supplier product code. It returns Nothing
    ''' when the DAL yields no row.
    ''' </summary>
    Public Function Obter(ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoFornecedor As String) As ProdutoFornecedorBO
        ' Rejects the call only when all three keys are empty: CdFornecedor = 0, CdPessoaUsuaria =
        ' 0 and CdProdutoFornecedor = "". A call with CdFornecedor = 5 and the others empty still
        ' proceeds.
        If Not (CdFornecedor = 0 And CdPessoaUsuaria = 0 And CdProdutoFornecedor = String.Empty) Then
            Dim iProdutoFornecedorDAL As IProdutoFornecedorDAL = FabricaDeDados.FabricarProdutoFornecedorDAL()
            Dim _dr As Common.DbDataReader = Nothing
            Dim _oProdutoFornecedor As ProdutoFornecedorBO = Nothing
            Try
                Me.BDados.AbrirConexao()
                If Not _acessoPermitido("Consultar") Then
                    Throw New ErroGenericoException("Usuário não tem permissão para consultar")
                End If
                _dr = iProdutoFornecedorDAL._obter(Me.BDados, CdFornecedor, CdPessoaUsuaria, CdProdutoFornecedor)
                ' Only the first row is read; any further rows from the DAL are ignored.
                If _dr.Read Then
                    Dim _oNovoProdutoFornecedor As New ProdutoFornecedorBO(Me.BDados)
                    With _oNovoProdutoFornecedor
                        If Not _dr.Item("Cd_Fornecedor") Is DBNull.Value Then
                            .CdFornecedor = _dr.Item("Cd_Fornecedor")
                        Else
                            .CdFornecedor = Nothing
                        End If
                        If Not _dr.Item("Cd_Operacao") Is DBNull.Value Then
                            .CdOperacao = _dr.Item("Cd_Operacao")
                        Else
                            .CdOperacao = Nothing
                        End If
                        If Not _dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                            .CdPessoaUsuaria = _dr.Item("Cd_PessoaUsuaria")
                        Else
                            .CdPessoaUsuaria = Nothing
                        End If
                        If Not _dr.Item("Cd_Produto") Is DBNull.Value Then
                            .CdProduto = _dr.Item("Cd_Produto")
                        Else
                            .CdProduto = Nothing
                        End If
                        If Not _dr.Item("Cd_ProdutoFornecedor") Is DBNull.Value Then
                            .CdProdutoFornecedor = _dr.Item("Cd_ProdutoFornecedor")
                        Else
                            .CdProdutoFornecedor = String.Empty
                        End If
                        If Not _dr.Item("Ic_Sincronizado") Is DBNull.Value Then
                            .IcSincronizado = _dr.Item("Ic_Sincronizado")
                        Else
                            .IcSincronizado = False
                        End If
                        If Not _dr.Item("Tx_Conversao") Is DBNull.Value Then
                            .TxConversao = _dr.Item("Tx_Conversao")
                        Else
                            .TxConversao = 0D
                        End If
                        If Not _dr.Item("Nm_Produto") Is DBNull.Value Then
                            .NmProduto = _dr.Item("Nm_Produto")
                        Else
                            .NmProduto = String.Empty
                        End If
                        If Not _dr.Item("No_CheckSum") Is DBNull.Value Then
                            .NoCheckSum = _dr.Item("No_CheckSum")
                        Else
                            .NoCheckSum = 0
                        End If
                    End With
                    _oProdutoFornecedor = _oNovoProdutoFornecedor
                End If
            Catch ex As Exception
                Throw ex
            Finally
                Me.BDados.FecharConexao()
                If _dr IsNot Nothing Then
                    _dr.Close()
                End If
            End Try
            ' Stays Nothing unless a row was read, so callers must test for Nothing.
            Return _oProdutoFornecedor
        Else
            ' Raised before any connection is opened when no key was supplied.
            Throw New Exception("Erro na consulta da ProdutoFornecedor, não foi informado o código para pesquisa")
        End If
    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes BDados. Callers must open the
    ''' connection first, for example inside their own transaction, and keep it open afterwards.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdFornecedor As Integer = 0, Optional ByVal CdOperacao As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal CdProdutoFornecedor As String = "") As List(Of ProdutoFornecedorBO)
        Dim iProdutoFornecedorDAL As IProdutoFornecedorDAL = FabricaDeDados.FabricarProdutoFornecedorDAL
        Dim _dr As Common.DbDataReader = Nothing
        Dim _ListaProdutoFornecedor As New List(Of ProdutoFornecedorBO)
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _dr = iProdutoFornecedorDAL._consultar(Me.BDados, CdFornecedor, CdOperacao, CdPessoaUsuaria, CdProduto, CdProdutoFornecedor)
            While _dr.Read
                Dim _oProdutoFornecedor As New ProdutoFornecedorBO(Me.BDados)
                With _oProdutoFornecedor
                    If Not _dr.Item("Cd_Fornecedor") Is DBNull.Value Then
                        .CdFornecedor = _dr.Item("Cd_Fornecedor")
                    Else
                        .CdFornecedor = Nothing
                    End If
                    If Not _dr.Item("Cd_Operacao") Is DBNull.Value Then
                        .CdOperacao = _dr.Item("Cd_Operacao")
                    Else
                        .CdOperacao = Nothing
                    End If
                    If Not _dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = _dr.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not _dr.Item("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = _dr.Item("Cd_Produto")
                    Else
                        .CdProduto = Nothing
                    End If
                    If Not _dr.Item("Cd_ProdutoFornecedor") Is DBNull.Value Then
                        .CdProdutoFornecedor = _dr.Item("Cd_ProdutoFornecedor")
                    Else
                        .CdProdutoFornecedor = String.Empty
                    End If
                    If Not _dr.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = _dr.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not _dr.Item("Tx_Conversao") Is DBNull.Value Then
                        .TxConversao = _dr.Item("Tx_Conversao")
                    Else
                        .TxConversao = 0D
                    End If
                    If Not _dr.Item("Nm_Produto") Is DBNull.Value Then
                        .NmProduto = _dr.Item("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If
                    If Not _dr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = _dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                _ListaProdutoFornecedor.Add(_oProdutoFornecedor)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection stays as the caller left it.
            If _dr IsNot Nothing Then
                _dr.Close()
            End If
        End Try
        Return _ListaProdutoFornecedor
    End Function

    ''' <summary>
    ''' Same checks and mapping as Obter, but on a connection the caller has already opened and will
    ''' close.
    ''' </summary>
    Friend Function _obter(ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoFornecedor As String) As ProdutoFornecedorBO
        If Not (CdFornecedor = 0 And CdPessoaUsuaria = 0 And CdProdutoFornecedor = String.Empty) Then
            Dim iProdutoFornecedorDAL As IProdutoFornecedorDAL = FabricaDeDados.FabricarProdutoFornecedorDAL()
            Dim _dr As Common.DbDataReader = Nothing
            Dim _oProdutoFornecedor As ProdutoFornecedorBO = Nothing
            Try
                If Not _acessoPermitido("Consultar") Then
                    Throw New ErroGenericoException("Usuário não tem permissão para consultar")
                End If
                _dr = iProdutoFornecedorDAL._obter(Me.BDados, CdFornecedor, CdPessoaUsuaria, CdProdutoFornecedor)
                If _dr.Read Then
                    Dim _oNovoProdutoFornecedor As New ProdutoFornecedorBO(Me.BDados)
                    With _oNovoProdutoFornecedor
                        If Not _dr.Item("Cd_Fornecedor") Is DBNull.Value Then
                            .CdFornecedor = _dr.Item("Cd_Fornecedor")
                        Else
                            .CdFornecedor = Nothing
                        End If
                        If Not _dr.Item("Cd_Operacao") Is DBNull.Value Then
                            .CdOperacao = _dr.Item("Cd_Operacao")
                        Else
                            .CdOperacao = Nothing
                        End If
                        If Not _dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                            .CdPessoaUsuaria = _dr.Item("Cd_PessoaUsuaria")
                        Else
                            .CdPessoaUsuaria = Nothing
                        End If
                        If Not _dr.Item("Cd_Produto") Is DBNull.Value Then
                            .CdProduto = _dr.Item("Cd_Produto")
                        Else
                            .CdProduto = Nothing
                        End If
                        If Not _dr.Item("Cd_ProdutoFornecedor") Is DBNull.Value Then
                            .CdProdutoFornecedor = _dr.Item("Cd_ProdutoFornecedor")
                        Else
                            .CdProdutoFornecedor = String.Empty
                        End If
                        If Not _dr.Item("Ic_Sincronizado") Is DBNull.Value Then
                            .IcSincronizado = _dr.Item("Ic_Sincronizado")
                        Else
                            .IcSincronizado = False
                        End If
                        If Not _dr.Item("Tx_Conversao") Is DBNull.Value Then
                            .TxConversao = _dr.Item("Tx_Conversao")
                        Else
                            .TxConversao = 0D
                        End If
                        If Not _dr.Item("Nm_Produto") Is DBNull.Value Then
                            .NmProduto = _dr.Item("Nm_Produto")
                        Else
                            .NmProduto = String.Empty
                        End If
                        If Not _dr.Item("No_CheckSum") Is DBNull.Value Then
                            .NoCheckSum = _dr.Item("No_CheckSum")
                        Else
                            .NoCheckSum = 0
                        End If
                    End With
                    _oProdutoFornecedor = _oNovoProdutoFornecedor
                End If
            Catch ex As Exception
                Throw ex
            Finally
                If _dr IsNot Nothing Then
                    _dr.Close()
                End If
            End Try
            Return _oProdutoFornecedor
        Else
            Throw New Exception("Erro na consulta da ProdutoFornecedor, não foi informado o código para pesquisa")
        End If
    End Function

    ''' <summary>
    ''' Saves every BO in the list that reports FoiAtualizado inside one new transaction. An
    ''' exception from any item skips Complete, so the scope rolls back every row of the batch.
    ''' </summary>
    Public Sub Salvar(ByRef ProdutoFornecedorBO As List(Of ProdutoFornecedorBO))
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection is closed after the permission check so that it can be reopened
            ' inside the TransactionScope. A connection opened within the scope enlists in its
            ' ambient transaction.
            Me.BDados.FecharConexao()
            ' RequiresNew starts an independent transaction even if the caller is already inside
            ' one, so this batch commits or rolls back on its own.
            Using scope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each oProdutoFornecedor As ProdutoFornecedorBO In ProdutoFornecedorBO
                    ' Unchanged BOs are skipped, so an empty list or a list with no updated item
                    ' commits without writing anything.
                    If oProdutoFornecedor.FoiAtualizado Then
                        ' Rebinds each BO to this instance's database before saving, whatever
                        ' BancoDeDados it was created with.
                        oProdutoFornecedor.DefinirBDados(Me.BDados)
                        oProdutoFornecedor._salvar()
                    End If
                Next
                ' Without this call, disposing the scope at End Using rolls the transaction back.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-record save in its own new transaction. Unlike the list overload, it calls _salvar
    ''' without checking FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef ProdutoFornecedorBO As ProdutoFornecedorBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            Using scope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ProdutoFornecedorBO.DefinirBDados(Me.BDados)
                ProdutoFornecedorBO._salvar()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Requires "Alterar" permission and returns an empty BO bound to this database, ready for
    ''' Incluir or Salvar.
    ''' </summary>
    Public Function Novo() As ProdutoFornecedorBO
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New ProdutoFornecedorBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            ' Finally still runs after the Return above, so the connection is closed before the
            ' caller receives the BO.
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one record on the plain connection, without a TransactionScope, and returns the
    ''' Integer that the BO's _incluir yields.
    ''' </summary>
    Public Function Incluir(ByRef ProdutoFornecedor As ProdutoFornecedorBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ProdutoFornecedor.DefinirBDados(Me.BDados)
            Return ProdutoFornecedor._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one record on the plain connection, without a TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef ProdutoFornecedor As ProdutoFornecedorBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ProdutoFornecedor.DefinirBDados(Me.BDados)
            ProdutoFornecedor._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every BO in the list inside one new transaction, whether or not it was updated. An
    ''' exception on any item leaves Complete uncalled, so none of the deletions commit.
    ''' </summary>
    Public Sub Excluir(ByRef ProdutoFornecedorBO As List(Of ProdutoFornecedorBO), Optional IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()
            ' Same close-then-reopen order as Salvar, so the deletions run on a connection
            ' enlisted in the new transaction.
            Using scope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each oProdutoFornecedor As ProdutoFornecedorBO In ProdutoFornecedorBO
                    oProdutoFornecedor.DefinirBDados(Me.BDados)
                    oProdutoFornecedor._excluir()
                Next
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a single BO in its own new transaction, using the same permission check and
    ''' connection order as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef ProdutoFornecedorBO As ProdutoFornecedorBO, Optional IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()
            Using scope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ProdutoFornecedorBO.DefinirBDados(Me.BDados)
                ProdutoFornecedorBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns True for "Consultar", "Incluir", "Alterar", "Excluir" and "Imprimir", and throws
    ''' ErroGenericoException for any other name. Callers' "no permission" branches are therefore
    ''' taken only if this returns False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim _permitido As Boolean = False
        ' Loads the user through BDados on every check, which is why public callers open the
        ' connection before calling here. Any exception from this lookup reaches the caller before
        ' the method name is examined.
        Dim _UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                _permitido = True
            Case "Incluir"
                _permitido = True
            Case "Alterar"
                _permitido = True
            Case "Excluir"
                _permitido = True
            Case "Imprimir"
                _permitido = True
            ' An unknown method name, including a misspelled one such as "consultar" in lower
            ' case, is reported as a missing permission rather than returning False.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select

        Return _permitido
    End Function

End Class
