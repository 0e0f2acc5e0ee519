' Business-layer class that reads, creates, changes and deletes NegociacaoDePrecoProduto records
' on behalf of one user, through a data-access object built by FabricaDeDados and the BancoDeDados
' connection held in _BDados. Public methods open that connection, pass _acessoPermitido, do their
' work and close the connection in Finally. The Friend _consultar and _obter read on a connection
' the caller already holds open, and never open or close it. Reads turn each DbDataReader row into
' a NegociacaoDePrecoProdutoBO, replacing DBNull with 0, False or an empty string. Writes bind
' each BO to BDados with DefinirBDados and call its own _salvar, _incluir, _alterar or _excluir.
' Salvar and Excluir wrap those calls in a new TransactionScope and reopen the connection inside
' it.
Imports BriviLio.Valor.Comum
Imports System.Data.Common
Imports System.Transactions

Public Class NegociacaoDePrecoProdutoBP
    ''' <summary>
    ''' Shared by every method of the instance and handed to each BO, through the BO constructor or
    ''' DefinirBDados, so the BOs run their commands on this same connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User context passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

#Region "Construtores"
    ''' <summary>
    ''' Parameterless construction always throws, so every instance must receive a module and a user
    ''' through one of the other constructors.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe NegociacaoDePrecoProdutoBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Builds a fresh BancoDeDados for the given module, with an empty string as the second
    ''' argument. A module value that no Case matches leaves _BDados as Nothing, and the first
    ''' BDados.AbrirConexao call then raises a NullReferenceException.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Valor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Valor, "")
            Case Comum.Enumerador.ModuloSistema.Repor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Repor, "")
            Case Comum.Enumerador.ModuloSistema.Projetar
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Projetar, "")
            Case Comum.Enumerador.ModuloSistema.Religar
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Religar, "")
            Case Comum.Enumerador.ModuloSistema.Acessar
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Acessar, "")
            Case Comum.Enumerador.ModuloSistema.Pessoas
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Pessoas, "")
            Case Comum.Enumerador.ModuloSistema.Reter
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Reter, "")
            Case Comum.Enumerador.ModuloSistema.Integrar
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Integrar, "")
            Case Comum.Enumerador.ModuloSistema.Outro
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Outro, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Friend constructor that reuses an existing BancoDeDados instead of creating one, so code in
    ''' the same assembly can run this class on a connection it already manages, for example
    ''' together with _consultar or _obter.
    ''' </summary>
    Friend Sub New (ByRef BDados As BancoDeDados , ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Propriedades"
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region

#Region "Eventos"
    Public Event AndamentoNegociacaoDePrecoProduto(ByVal DsAndamento As String)
#End Region

    ''' <summary>
    ''' Each filter defaults to 0, and all four values reach the DAL exactly as given, so how a 0
    ''' filter is treated depends on its query. Returns an empty list, never Nothing, when no row
    ''' matches.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdNegociacaoDePreco As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal NoTipoNegociacao As Integer = 0) As List(Of NegociacaoDePrecoProdutoBO)
        Dim DAO As INegociacaoDePrecoProdutoDAL
        DAO = FabricaDeDados.FabricarNegociacaoDePrecoProdutoDAL
        Dim DataReader As DbDataReader = Nothing
        Dim NegociacaoDePrecoProdutoList As New List(Of NegociacaoDePrecoProdutoBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through Contexto using BDados.
            BDados.AbrirConexao()
            ' The comparison with False only matters if _acessoPermitido returns a value; for an
            ' unknown action name it throws by itself.
            If _acessoPermitido("Consultar") = false Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            DataReader = DAO._consultar(BDados, CdNegociacaoDePreco, CdPessoaUsuaria, CdProduto, NoTipoNegociacao)
            While DataReader.Read
                ' Each row gets its own BO bound to BDados. Every column read as DBNull becomes 0,
                ' False or String.Empty, so a NULL Vl_Preco and a stored 0 look identical to
                ' callers. For example, a row with Vl_Preco NULL and Vl_PrecoVenda 12.5 yields
                ' VlPreco 0 and VlPrecoVenda 12.5.
                Dim NegociacaoDePrecoProdutoBO As New NegociacaoDePrecoProdutoBO(BDados)
                With NegociacaoDePrecoProdutoBO
                    If DataReader("Cd_NegociacaoDePreco") IsNot DBNull.Value Then
                        .CdNegociacaoDePreco = DataReader("Cd_NegociacaoDePreco")
                    Else
                        .CdNegociacaoDePreco = 0
                    End If
                    If DataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = DataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If DataReader("Cd_Produto") IsNot DBNull.Value Then
                        .CdProduto = DataReader("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If
                    If DataReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If DataReader("No_TipoNegociacao") IsNot DBNull.Value Then
                        .NoTipoNegociacao = DataReader("No_TipoNegociacao")
                    Else
                        .NoTipoNegociacao = 0
                    End If
                    If DataReader("Vl_Negociacao") IsNot DBNull.Value Then
                        .VlNegociacao = DataReader("Vl_Negociacao")
                    Else
                        .VlNegociacao = 0
                    End If
                    If DataReader("Vl_Preco") IsNot DBNull.Value Then
                        .VlPreco = DataReader("Vl_Preco")
                    Else
                        .VlPreco = 0
                    End If
                    If DataReader("Nm_Produto") IsNot DBNull.Value Then
                        .NmProduto = DataReader("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If
                    If DataReader("Ds_TipoNegociacao") IsNot DBNull.Value Then
                        .DsTipoNegociacao = DataReader("Ds_TipoNegociacao")
                    Else
                        .DsTipoNegociacao = String.Empty
                    End If
                    If DataReader("Vl_PrecoVenda") IsNot DBNull.Value Then
                        .VlPrecoVenda = DataReader("Vl_PrecoVenda")
                    Else
                        .VlPrecoVenda = 0
                    End If
                    If DataReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                NegociacaoDePrecoProdutoList.Add(NegociacaoDePrecoProdutoBO)
            End While
        Catch ex As Exception
            ' Rethrows whatever occurred, including the permission exception; the Finally block
            ' still runs first.
            Throw ex
        Finally
            ' Runs on success and on every exception path, so the connection never stays open
            ' after Consultar returns or throws. The connection is closed before the reader.
            BDados.FecharConexao()
            If DataReader IsNot Nothing Then
                DataReader.Close()
            End If
        End Try
        ' Reached only when the loop finished; the list holds the rows in the order the reader
        ' returned them.
        Return NegociacaoDePrecoProdutoList
    End Function

    ''' <summary>
    ''' Loads at most one record by its three keys. It throws only when all three are 0, so a single
    ''' nonzero key, such as CdProduto = 7 with the other two at 0, is passed on to the DAL. Only
    ''' the first row is read, and any further rows are ignored.
    ''' </summary>
    Public Function Obter(ByRef CdNegociacaoDePreco as Integer,  ByRef CdPessoaUsuaria as Integer,  ByRef CdProduto as Integer) As NegociacaoDePrecoProdutoBO
        ' VB's And evaluates all three comparisons, but they have no side effects, so the result
        ' matches AndAlso.
        If CdNegociacaoDePreco = 0 And CdPessoaUsuaria = 0 And CdProduto = 0 Then
            Throw New Exception("Erro na consulta da NegociacaoDePrecoProduto, não foi informado o código para pesquisa")
        End If
        Dim DAO As INegociacaoDePrecoProdutoDAL
        DAO = FabricaDeDados.FabricarNegociacaoDePrecoProdutoDAL
        Dim DataReader As DbDataReader
        Dim NegociacaoDePrecoProdutoBO As NegociacaoDePrecoProdutoBO = Nothing
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = false Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The ByRef keys are forwarded unchanged, and this method never writes to them.
            DataReader = DAO._obter(BDados, CdNegociacaoDePreco, CdPessoaUsuaria, CdProduto)
            ' With no row, the BO variable keeps its initial Nothing, and that is what Obter
            ' returns.
            If DataReader.Read Then
                NegociacaoDePrecoProdutoBO = New NegociacaoDePrecoProdutoBO(BDados)
                With NegociacaoDePrecoProdutoBO
                    If DataReader("Cd_NegociacaoDePreco") IsNot DBNull.Value Then
                        .CdNegociacaoDePreco = DataReader("Cd_NegociacaoDePreco")
                    Else
                        .CdNegociacaoDePreco = 0
                    End If
                    If DataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = DataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If DataReader("Cd_Produto") IsNot DBNull.Value Then
                        .CdProduto = DataReader("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If
                    If DataReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If DataReader("No_TipoNegociacao") IsNot DBNull.Value Then
                        .NoTipoNegociacao = DataReader("No_TipoNegociacao")
                    Else
                        .NoTipoNegociacao = 0
                    End If
                    If DataReader("Vl_Negociacao") IsNot DBNull.Value Then
                        .VlNegociacao = DataReader("Vl_Negociacao")
                    Else
                        .VlNegociacao = 0
                    End If
                    If DataReader("Vl_Preco") IsNot DBNull.Value Then
                        .VlPreco = DataReader("Vl_Preco")
                    Else
                        .VlPreco = 0
                    End If
                    If DataReader("Nm_Produto") IsNot DBNull.Value Then
                        .NmProduto = DataReader("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If
                    If DataReader("Ds_TipoNegociacao") IsNot DBNull.Value Then
                        .DsTipoNegociacao = DataReader("Ds_TipoNegociacao")
                    Else
                        .DsTipoNegociacao = String.Empty
                    End If
                    If DataReader("Vl_PrecoVenda") IsNot DBNull.Value Then
                        .VlPrecoVenda = DataReader("Vl_PrecoVenda")
                    Else
                        .VlPrecoVenda = 0
                    End If
                    If DataReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed here whether the lookup found a row, found none or failed.
            BDados.FecharConexao()
            If DataReader IsNot Nothing Then
                DataReader.Close()
            End If
        End Try
        Return NegociacaoDePrecoProdutoBO
    End Function
    ''' <summary>
    ''' Same filters and row mapping as Consultar, but it neither opens nor closes BDados. The
    ''' caller must already hold it open, because both the permission check and the DAL call use it.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdNegociacaoDePreco As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal NoTipoNegociacao As Integer = 0) As List(Of NegociacaoDePrecoProdutoBO)
        Dim DAO As INegociacaoDePrecoProdutoDAL
        DAO = FabricaDeDados.FabricarNegociacaoDePrecoProdutoDAL
        Dim DataReader As DbDataReader = Nothing
        Dim NegociacaoDePrecoProdutoList As New List(Of NegociacaoDePrecoProdutoBO)
        Try
            If _acessoPermitido("Consultar") = false Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Runs on the caller's connection, so any transaction the caller opened that
            ' connection under also covers this read.
            DataReader = DAO._consultar(BDados, CdNegociacaoDePreco, CdPessoaUsuaria, CdProduto, NoTipoNegociacao)
            While DataReader.Read
                Dim NegociacaoDePrecoProdutoBO As New NegociacaoDePrecoProdutoBO(BDados)
                With NegociacaoDePrecoProdutoBO
                    If DataReader("Cd_NegociacaoDePreco") IsNot DBNull.Value Then
                        .CdNegociacaoDePreco = DataReader("Cd_NegociacaoDePreco")
                    Else
                        .CdNegociacaoDePreco = 0
                    End If
                    If DataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = DataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If DataReader("Cd_Produto") IsNot DBNull.Value Then
                        .CdProduto = DataReader("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If
                    If DataReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If DataReader("No_TipoNegociacao") IsNot DBNull.Value Then
                        .NoTipoNegociacao = DataReader("No_TipoNegociacao")
                    Else
                        .NoTipoNegociacao = 0
                    End If
                    If DataReader("Vl_Negociacao") IsNot DBNull.Value Then
                        .VlNegociacao = DataReader("Vl_Negociacao")
                    Else
                        .VlNegociacao = 0
                    End If
                    If DataReader("Vl_Preco") IsNot DBNull.Value Then
                        .VlPreco = DataReader("Vl_Preco")
                    Else
                        .VlPreco = 0
                    End If
                    If DataReader("Nm_Produto") IsNot DBNull.Value Then
                        .NmProduto = DataReader("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If
                    If DataReader("Ds_TipoNegociacao") IsNot DBNull.Value Then
                        .DsTipoNegociacao = DataReader("Ds_TipoNegociacao")
                    Else
                        .DsTipoNegociacao = String.Empty
                    End If
                    If DataReader("Vl_PrecoVenda") IsNot DBNull.Value Then
                        .VlPrecoVenda = DataReader("Vl_PrecoVenda")
                    Else
                        .VlPrecoVenda = 0
                    End If
                    If DataReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                NegociacaoDePrecoProdutoList.Add(NegociacaoDePrecoProdutoBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection stays open for the caller that owns it.
            If DataReader IsNot Nothing Then
                DataReader.Close()
            End If
        End Try
        Return NegociacaoDePrecoProdutoList
    End Function

    ''' <summary>
    ''' Same single-row lookup and all-zero-key rule as Obter, but on a connection the caller has
    ''' already opened and will close itself.
    ''' </summary>
    Friend Function _obter(ByRef CdNegociacaoDePreco as Integer,  ByRef CdPessoaUsuaria as Integer,  ByRef CdProduto as Integer) As NegociacaoDePrecoProdutoBO
        If CdNegociacaoDePreco = 0 And CdPessoaUsuaria = 0 And CdProduto = 0 Then
            Throw New Exception("Erro na consulta da NegociacaoDePrecoProduto, não foi informado o código para pesquisa")
        End If
        Dim DAO As INegociacaoDePrecoProdutoDAL
        DAO = FabricaDeDados.FabricarNegociacaoDePrecoProdutoDAL
        Dim DataReader As DbDataReader
        Dim NegociacaoDePrecoProdutoBO As NegociacaoDePrecoProdutoBO = Nothing
        Try
            If _acessoPermitido("Consultar") = false Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            DataReader = DAO._obter(BDados, CdNegociacaoDePreco, CdPessoaUsuaria, CdProduto)
            ' Only the first row is mapped; if there is none, Nothing is returned.
            If DataReader.Read Then
                NegociacaoDePrecoProdutoBO = New NegociacaoDePrecoProdutoBO(BDados)
                With NegociacaoDePrecoProdutoBO
                    If DataReader("Cd_NegociacaoDePreco") IsNot DBNull.Value Then
                        .CdNegociacaoDePreco = DataReader("Cd_NegociacaoDePreco")
                    Else
                        .CdNegociacaoDePreco = 0
                    End If
                    If DataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = DataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If DataReader("Cd_Produto") IsNot DBNull.Value Then
                        .CdProduto = DataReader("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If
                    If DataReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If DataReader("No_TipoNegociacao") IsNot DBNull.Value Then
                        .NoTipoNegociacao = DataReader("No_TipoNegociacao")
                    Else
                        .NoTipoNegociacao = 0
                    End If
                    If DataReader("Vl_Negociacao") IsNot DBNull.Value Then
                        .VlNegociacao = DataReader("Vl_Negociacao")
                    Else
                        .VlNegociacao = 0
                    End If
                    If DataReader("Vl_Preco") IsNot DBNull.Value Then
                        .VlPreco = DataReader("Vl_Preco")
                    Else
                        .VlPreco = 0
                    End If
                    If DataReader("Nm_Produto") IsNot DBNull.Value Then
                        .NmProduto = DataReader("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If
                    If DataReader("Ds_TipoNegociacao") IsNot DBNull.Value Then
                        .DsTipoNegociacao = DataReader("Ds_TipoNegociacao")
                    Else
                        .DsTipoNegociacao = String.Empty
                    End If
                    If DataReader("Vl_PrecoVenda") IsNot DBNull.Value Then
                        .VlPrecoVenda = DataReader("Vl_PrecoVenda")
                    Else
                        .VlPrecoVenda = 0
                    End If
                    If DataReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If DataReader IsNot Nothing Then
                DataReader.Close()
            End If
        End Try
        Return NegociacaoDePrecoProdutoBO
    End Function

    ''' <summary>
    ''' Saves, in one new transaction, only the items whose FoiAtualizado is True. If any _salvar
    ''' throws, Complete is never reached, and disposing the scope rolls back the items already
    ''' saved in it.
    ''' </summary>
    Public Sub Salvar(Byref NegociacaoDePrecoProdutoBO As List(Of NegociacaoDePrecoProdutoBO))
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = false Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closed after the permission check so that the connection is reopened inside the
            ' TransactionScope below, while its ambient transaction is active.
            BDados.FecharConexao()
            ' RequiresNew starts an independent transaction even when the caller is already inside
            ' one, so these writes commit or roll back on their own.
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' An empty list, or one with no updated items, still opens the connection and
                ' completes an empty transaction.
                For Each NegociacaoDePrecoProdutoBO_VarEstático As NegociacaoDePrecoProdutoBO In NegociacaoDePrecoProdutoBO
                    If NegociacaoDePrecoProdutoBO_VarEstático.FoiAtualizado then
                        ' Rebinds the item to this class's connection, since a BO obtained
                        ' elsewhere may hold a different BancoDeDados.
                        NegociacaoDePrecoProdutoBO_VarEstático.DefinirBDados(BDados)
                        NegociacaoDePrecoProdutoBO_VarEstático._salvar()
                    End If
                Next
                ' Reached only if every _salvar returned normally. It marks the scope to commit
                ' when the Using block disposes it.
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using block has disposed the scope, whether the transaction committed
            ' or not.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Always calls _salvar, unlike the list overload, which skips items whose FoiAtualizado is
    ''' False. It uses the same close-then-reopen pattern so the write runs inside the new
    ''' transaction.
    ''' </summary>
    Public Sub Salvar(Byref NegociacaoDePrecoProdutoBO As NegociacaoDePrecoProdutoBO)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = false Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                NegociacaoDePrecoProdutoBO.DefinirBDados(BDados)
                NegociacaoDePrecoProdutoBO._salvar()
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Requires the Alterar right rather than Incluir. It hands back an empty BO bound to BDados,
    ''' and that connection is already closed again by the time the caller receives it.
    ''' </summary>
    Public Function Novo() As NegociacaoDePrecoProdutoBO
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' Returning from inside Try still runs Finally, so FecharConexao happens before the
            ' caller gets the BO.
            Return New NegociacaoDePrecoProdutoBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Checks the Incluir right and returns whatever _incluir returns. No TransactionScope is
    ''' opened here, unlike Salvar and Excluir, so the insert runs only on the open connection.
    ''' </summary>
    Public Function Incluir (Byref NegociacaoDePrecoProduto As NegociacaoDePrecoProdutoBO) As Integer
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Incluir") = false Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            NegociacaoDePrecoProduto.DefinirBDados(BDados)
            ' The connection stays open while _incluir runs and is closed by Finally after it
            ' returns.
            Return NegociacaoDePrecoProduto._incluir
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Same shape as Incluir, but it checks the Alterar right and calls _alterar, again outside any
    ''' TransactionScope.
    ''' </summary>
    Public Sub Alterar (Byref NegociacaoDePrecoProduto As NegociacaoDePrecoProdutoBO)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = false Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            NegociacaoDePrecoProduto.DefinirBDados(BDados)
            NegociacaoDePrecoProduto._alterar
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, inside one new transaction. A
    ''' failure on the third of five items leaves Complete uncalled, so the deletes of the first two
    ''' roll back with it.
    ''' </summary>
    Public Sub Excluir(Byref NegociacaoDePrecoProdutoBO As List(Of NegociacaoDePrecoProdutoBO) , Optional IcSincronizando as boolean = false)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = false Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Each item is rebound to this connection before its own _excluir, so deletes run
                ' in list order on the enlisted connection.
                For Each NegociacaoDePrecoProdutoBO_VarEstático As NegociacaoDePrecoProdutoBO in NegociacaoDePrecoProdutoBO
                    NegociacaoDePrecoProdutoBO_VarEstático.DefinirBDados(BDados)
                    NegociacaoDePrecoProdutoBO_VarEstático._excluir()
                Next
                ' Marks the scope to commit only after the last item was deleted without an
                ' exception.
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item form of the list overload: the same permission check, the close-and-reopen step
    ''' and one RequiresNew transaction around one _excluir call.
    ''' </summary>
    Public Sub Excluir(Byref NegociacaoDePrecoProdutoBO As NegociacaoDePrecoProdutoBO , Optional IcSincronizando as boolean = false)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = false Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                NegociacaoDePrecoProdutoBO.DefinirBDados(BDados)
                NegociacaoDePrecoProdutoBO._excluir()
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the user through Contexto._obterUsuario before looking at the action name, so BDados
    ''' must be open and any failure in that lookup propagates to the caller. It returns True for
    ''' Consultar, Incluir, Alterar, Excluir and Imprimir, whatever user was loaded, and throws for
    ''' any other name instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim liberarAcesso = False
        ' The returned UsuarioBO is not consulted by the Select below.
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                liberarAcesso = True
            Case "Incluir"
                liberarAcesso = True
            Case "Alterar"
                liberarAcesso = True
            Case "Excluir"
                liberarAcesso = True
            Case "Imprimir"
                liberarAcesso = True
            Case Else
                ' The message appends the support text to the action name; for dsMetodo "Salvar",
                ' it ends with "Salvar procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return liberarAcesso
    End Function

End Class
