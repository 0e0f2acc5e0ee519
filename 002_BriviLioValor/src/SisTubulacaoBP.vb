' Holds the business rules for SisTubulacao records. It reads rows through an ISisTubulacaoDAL
' obtained from FabricaDeDados and maps each column into a SisTubulacaoBO. Saves, inserts, updates
' and deletes are passed back to the BO's own methods. Every operation runs on the one
' BancoDeDados held in _BDados, which is either built from a module enum value or handed in by
' another class. Most public methods open the connection, call _acessoPermitido, do their work and
' close the connection in Finally. The Friend methods with a leading underscore never open or
' close it, so the caller must already hold it open, and Salvar and Excluir wrap their writes in a
' TransactionScope that commits only when every item succeeds.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Transactions

Public Class SisTubulacaoBP

    ''' <summary>
    ''' Shared data handle passed to the DAL and to every SisTubulacaoBO this class creates, saves
    ''' or deletes. It stays Nothing if the module constructor receives a value that matches none of
    ''' its cases.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User given at construction. _acessoPermitido reads it through the usuarioVO property on
    ''' every permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    Public Event AndamentoSisTubulacao(ByVal DsAndamento As String)

    Public Sub New()
        ' The parameterless constructor exists only to fail. An instance must be built with either
        ' a module or an existing BancoDeDados, so that _BDados is set before any method runs.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe SisTubulacaoBP sem informar o módulo do Sistema")
    End Sub

    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)

        ' Each listed module gets its own BancoDeDados, built with that same module and an empty
        ' second argument. An enum value with no Case here leaves _BDados as Nothing, and the
        ' first AbrirConexao call then fails.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Financeiro : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case Comum.Enumerador.ModuloSistema.frente : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.frente, "")
            Case Comum.Enumerador.ModuloSistema.Ponto : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Ponto, "")
            Case Comum.Enumerador.ModuloSistema.Administrador : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Administrador, "")
            Case Comum.Enumerador.ModuloSistema.AdministradorWeb : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.AdministradorWeb, "")
            Case Comum.Enumerador.ModuloSistema.View : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.View, "")
            Case Comum.Enumerador.ModuloSistema.Servico : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Servico, "")
            Case Comum.Enumerador.ModuloSistema.Controlador : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Controlador, "")
            Case Comum.Enumerador.ModuloSistema.ControladorWeb : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ControladorWeb, "")
            Case Comum.Enumerador.ModuloSistema.mdfe : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.mdfe, "")
            Case Comum.Enumerador.ModuloSistema.Importacao : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Importacao, "")

        End Select

        _usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Lets code in the same assembly share a BancoDeDados it already holds. The Friend methods
    ''' below can then run on a connection that the caller opened and will close.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary> Persistencia de dados </summary>
    ''' <remarks> recurso usado pela camada de servico</remarks>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            ' Methods pass this property, not the field, to the DAL and to new BOs. Both refer to
            ' the same object.
            BDados = _BDados
        End Get
    End Property

    ''' <summary>Usuário que está utilizando o sistema</summary>
    ''' <remarks> recurso usado pela camada de servico</remarks>
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            usuarioVO = _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Lists the records matching the two codes. Each code defaults to 0 and is passed unchanged to
    ''' the DAL, which decides how a zero filter is applied. Rows are added to a list created up
    ''' front, so a query with no rows returns an empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdSisTubulacao As Byte = 0) As List(Of SisTubulacaoBO)
        Dim SisTubulacaoDAL As ISisTubulacaoDAL = FabricaDeDados.FabricarSisTubulacaoDAL
        Dim drSisTubulacao As System.Data.Common.DbDataReader = Nothing
        Dim SisTubulacaoBO As SisTubulacaoBO
        Dim lSisTubulacaoBO As New List(Of SisTubulacaoBO)

        Try
            ' Opened before the permission check, because _acessoPermitido hands _BDados to the
            ' user lookup.
            _BDados.AbrirConexao()

            'verifica se usuário tem permissao para executar o comando
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader comes from the DAL's _consultar on the shared BDados and stays open while
            ' the loop below drains it.
            drSisTubulacao = SisTubulacaoDAL._consultar(BDados, CdPessoaUsuaria, CdSisTubulacao)

            While drSisTubulacao.Read
                ' Each row gets a fresh BO built on the same BDados, so a later save or delete can
                ' use the same data handle.
                SisTubulacaoBO = New SisTubulacaoBO(BDados)
                With SisTubulacaoBO

                    ' Every column follows one pattern: DBNull becomes 0, False or String.Empty,
                    ' and any other value is converted with CType. A conversion failure propagates
                    ' out of the method, and the connection is still closed in Finally.
                    If drSisTubulacao("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CType(drSisTubulacao("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0
                    If drSisTubulacao("Cd_Produto") IsNot DBNull.Value Then .CdProduto = CType(drSisTubulacao("Cd_Produto"), Integer) Else .CdProduto = 0
                    ' The code is read as Byte, so a stored value above 255 (say 300) makes CType
                    ' throw an OverflowException and abort the whole list.
                    If drSisTubulacao("Cd_SisTubulacao") IsNot DBNull.Value Then .CdSisTubulacao = CType(drSisTubulacao("Cd_SisTubulacao"), Byte) Else .CdSisTubulacao = 0
                    If drSisTubulacao("Ic_Ativo") IsNot DBNull.Value Then .IcAtivo = CType(drSisTubulacao("Ic_Ativo"), Boolean) Else .IcAtivo = False
                    If drSisTubulacao("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(drSisTubulacao("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
                    If drSisTubulacao("Nm_SisTubulacao") IsNot DBNull.Value Then .NmSisTubulacao = CType(drSisTubulacao("Nm_SisTubulacao"), String) Else .NmSisTubulacao = String.Empty
                    If drSisTubulacao("Qt_Diferenca") IsNot DBNull.Value Then .QtDiferenca = CType(drSisTubulacao("Qt_Diferenca"), Double) Else .QtDiferenca = 0
                    ' Qt_Estoque is read as Decimal, while Qt_Diferenca and Qt_EstoqueInicial are
                    ' read as Double, so each column must hold a value that converts to its own
                    ' target type.
                    If drSisTubulacao("Qt_Estoque") IsNot DBNull.Value Then .QtEstoque = CType(drSisTubulacao("Qt_Estoque"), Decimal) Else .QtEstoque = 0
                    If drSisTubulacao("Qt_EstoqueInicial") IsNot DBNull.Value Then .QtEstoqueInicial = CType(drSisTubulacao("Qt_EstoqueInicial"), Double) Else .QtEstoqueInicial = 0
                    If drSisTubulacao("Nm_Produto") IsNot DBNull.Value Then .NmProduto = CType(drSisTubulacao("Nm_Produto"), String) Else .NmProduto = String.Empty
                    If drSisTubulacao("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(drSisTubulacao("No_CheckSum"), Integer) Else .NoCheckSum = 0


                End With

                lSisTubulacaoBO.Add(SisTubulacaoBO)
            End While


        Catch ex As System.Exception
            Throw (ex)
        Finally


            ' Finally closes the connection first and the reader after it. Both steps run whether
            ' the loop finished or threw, and the Nothing test covers a failure that happened
            ' before the DAL returned a reader.
            _BDados.FecharConexao()

            If drSisTubulacao IsNot Nothing Then drSisTubulacao.Close()

        End Try

        Return lSisTubulacaoBO

    End Function

    ''' <summary>
    ''' Fetches a single record by code. Only the first row the reader returns is mapped, and
    ''' Nothing is returned when the query yields no row.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdSisTubulacao As Byte) As SisTubulacaoBO
        'verifica se foi passado algum filtro
        If CdPessoaUsuaria = 0 And CdSisTubulacao = 0 Then
            ' Thrown only when both codes are 0. For example, CdPessoaUsuaria 7 with
            ' CdSisTubulacao 0 passes the guard and reaches the DAL.
            Throw New System.Exception("Erro na consulta da SisTubulacao, não foi informado o código para pesquisa")
        End If
        Dim SisTubulacaoDAL As ISisTubulacaoDAL = FabricaDeDados.FabricarSisTubulacaoDAL
        Dim drSisTubulacao As System.Data.Common.DbDataReader
        Dim SisTubulacaoBO As SisTubulacaoBO = Nothing


        Try
            'Abrir conexão com o banco
            _BDados.AbrirConexao()

            'verifica se usuário tem permissao para executar o comando
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drSisTubulacao = SisTubulacaoDAL._obter(BDados, CdPessoaUsuaria, CdSisTubulacao)

            ' If, not While: any rows after the first are ignored, so the DAL query is what must
            ' narrow the result to one record.
            If drSisTubulacao.Read Then
                SisTubulacaoBO = New SisTubulacaoBO(BDados)
                With SisTubulacaoBO

                    If drSisTubulacao("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CType(drSisTubulacao("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0
                    If drSisTubulacao("Cd_Produto") IsNot DBNull.Value Then .CdProduto = CType(drSisTubulacao("Cd_Produto"), Integer) Else .CdProduto = 0
                    If drSisTubulacao("Cd_SisTubulacao") IsNot DBNull.Value Then .CdSisTubulacao = CType(drSisTubulacao("Cd_SisTubulacao"), Byte) Else .CdSisTubulacao = 0
                    If drSisTubulacao("Ic_Ativo") IsNot DBNull.Value Then .IcAtivo = CType(drSisTubulacao("Ic_Ativo"), Boolean) Else .IcAtivo = False
                    If drSisTubulacao("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(drSisTubulacao("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
                    If drSisTubulacao("Nm_SisTubulacao") IsNot DBNull.Value Then .NmSisTubulacao = CType(drSisTubulacao("Nm_SisTubulacao"), String) Else .NmSisTubulacao = String.Empty
                    If drSisTubulacao("Qt_Diferenca") IsNot DBNull.Value Then .QtDiferenca = CType(drSisTubulacao("Qt_Diferenca"), Double) Else .QtDiferenca = 0
                    If drSisTubulacao("Qt_Estoque") IsNot DBNull.Value Then .QtEstoque = CType(drSisTubulacao("Qt_Estoque"), Decimal) Else .QtEstoque = 0
                    If drSisTubulacao("Qt_EstoqueInicial") IsNot DBNull.Value Then .QtEstoqueInicial = CType(drSisTubulacao("Qt_EstoqueInicial"), Double) Else .QtEstoqueInicial = 0
                    If drSisTubulacao("Nm_Produto") IsNot DBNull.Value Then .NmProduto = CType(drSisTubulacao("Nm_Produto"), String) Else .NmProduto = String.Empty
                    If drSisTubulacao("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(drSisTubulacao("No_CheckSum"), Integer) Else .NoCheckSum = 0


                End With

            End If

        Catch ex As System.Exception
            Throw (ex)
        Finally


            ' Runs after a failed permission check or a failed mapping as well, so the connection
            ' opened above never stays open.
            _BDados.FecharConexao()

            If drSisTubulacao IsNot Nothing Then drSisTubulacao.Close()

        End Try

        Return SisTubulacaoBO

    End Function

    ''' <summary>
    ''' Same query and mapping as Consultar, including the permission check, but it neither opens
    ''' nor closes the connection. _BDados must already be open when this is called, as it is for a
    ''' caller that built this class with the Friend constructor.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdSisTubulacao As Byte = 0) As List(Of SisTubulacaoBO)
        Dim SisTubulacaoDAL As ISisTubulacaoDAL = FabricaDeDados.FabricarSisTubulacaoDAL
        Dim drSisTubulacao As System.Data.Common.DbDataReader = Nothing
        Dim SisTubulacaoBO As SisTubulacaoBO
        Dim lSisTubulacaoBO As New List(Of SisTubulacaoBO)

        Try
            'verifica se usuário tem permissao para executar o comando
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drSisTubulacao = SisTubulacaoDAL._consultar(BDados, CdPessoaUsuaria, CdSisTubulacao)

            While drSisTubulacao.Read
                SisTubulacaoBO = New SisTubulacaoBO(BDados)
                With SisTubulacaoBO

                    If drSisTubulacao("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CType(drSisTubulacao("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0
                    If drSisTubulacao("Cd_Produto") IsNot DBNull.Value Then .CdProduto = CType(drSisTubulacao("Cd_Produto"), Integer) Else .CdProduto = 0
                    If drSisTubulacao("Cd_SisTubulacao") IsNot DBNull.Value Then .CdSisTubulacao = CType(drSisTubulacao("Cd_SisTubulacao"), Byte) Else .CdSisTubulacao = 0
                    If drSisTubulacao("Ic_Ativo") IsNot DBNull.Value Then .IcAtivo = CType(drSisTubulacao("Ic_Ativo"), Boolean) Else .IcAtivo = False
                    If drSisTubulacao("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(drSisTubulacao("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
                    If drSisTubulacao("Nm_SisTubulacao") IsNot DBNull.Value Then .NmSisTubulacao = CType(drSisTubulacao("Nm_SisTubulacao"), String) Else .NmSisTubulacao = String.Empty
                    If drSisTubulacao("Qt_Diferenca") IsNot DBNull.Value Then .QtDiferenca = CType(drSisTubulacao("Qt_Diferenca"), Double) Else .QtDiferenca = 0
                    If drSisTubulacao("Qt_Estoque") IsNot DBNull.Value Then .QtEstoque = CType(drSisTubulacao("Qt_Estoque"), Decimal) Else .QtEstoque = 0
                    If drSisTubulacao("Qt_EstoqueInicial") IsNot DBNull.Value Then .QtEstoqueInicial = CType(drSisTubulacao("Qt_EstoqueInicial"), Double) Else .QtEstoqueInicial = 0
                    If drSisTubulacao("Nm_Produto") IsNot DBNull.Value Then .NmProduto = CType(drSisTubulacao("Nm_Produto"), String) Else .NmProduto = String.Empty
                    If drSisTubulacao("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(drSisTubulacao("No_CheckSum"), Integer) Else .NoCheckSum = 0


                End With

                lSisTubulacaoBO.Add(SisTubulacaoBO)
            End While


        Catch ex As System.Exception
            Throw (ex)
        Finally



            ' Only the reader is closed here. The connection belongs to the caller and stays open
            ' for its next step.
            If drSisTubulacao IsNot Nothing Then drSisTubulacao.Close()

        End Try

        Return lSisTubulacaoBO

    End Function

    ''' <summary>
    ''' Same single-record lookup and zero-code guard as Obter, but it relies on a connection the
    ''' caller already opened and leaves that connection open afterwards.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdSisTubulacao As Byte) As SisTubulacaoBO
        'verifica se foi passado algum filtro
        If CdPessoaUsuaria = 0 And CdSisTubulacao = 0 Then
            Throw New System.Exception("Erro na consulta da SisTubulacao, não foi informado o código para pesquisa")
        End If
        Dim SisTubulacaoDAL As ISisTubulacaoDAL = FabricaDeDados.FabricarSisTubulacaoDAL
        Dim drSisTubulacao As System.Data.Common.DbDataReader
        Dim SisTubulacaoBO As SisTubulacaoBO = Nothing


        Try

            'verifica se usuário tem permissao para executar o comando
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drSisTubulacao = SisTubulacaoDAL._obter(BDados, CdPessoaUsuaria, CdSisTubulacao)

            ' Returns Nothing when no row matches, exactly as Obter does.
            If drSisTubulacao.Read Then
                SisTubulacaoBO = New SisTubulacaoBO(BDados)
                With SisTubulacaoBO

                    If drSisTubulacao("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CType(drSisTubulacao("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0
                    If drSisTubulacao("Cd_Produto") IsNot DBNull.Value Then .CdProduto = CType(drSisTubulacao("Cd_Produto"), Integer) Else .CdProduto = 0
                    If drSisTubulacao("Cd_SisTubulacao") IsNot DBNull.Value Then .CdSisTubulacao = CType(drSisTubulacao("Cd_SisTubulacao"), Byte) Else .CdSisTubulacao = 0
                    If drSisTubulacao("Ic_Ativo") IsNot DBNull.Value Then .IcAtivo = CType(drSisTubulacao("Ic_Ativo"), Boolean) Else .IcAtivo = False
                    If drSisTubulacao("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(drSisTubulacao("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
                    If drSisTubulacao("Nm_SisTubulacao") IsNot DBNull.Value Then .NmSisTubulacao = CType(drSisTubulacao("Nm_SisTubulacao"), String) Else .NmSisTubulacao = String.Empty
                    If drSisTubulacao("Qt_Diferenca") IsNot DBNull.Value Then .QtDiferenca = CType(drSisTubulacao("Qt_Diferenca"), Double) Else .QtDiferenca = 0
                    If drSisTubulacao("Qt_Estoque") IsNot DBNull.Value Then .QtEstoque = CType(drSisTubulacao("Qt_Estoque"), Decimal) Else .QtEstoque = 0
                    If drSisTubulacao("Qt_EstoqueInicial") IsNot DBNull.Value Then .QtEstoqueInicial = CType(drSisTubulacao("Qt_EstoqueInicial"), Double) Else .QtEstoqueInicial = 0
                    If drSisTubulacao("Nm_Produto") IsNot DBNull.Value Then .NmProduto = CType(drSisTubulacao("Nm_Produto"), String) Else .NmProduto = String.Empty
                    If drSisTubulacao("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(drSisTubulacao("No_CheckSum"), Integer) Else .NoCheckSum = 0


                End With

            End If

        Catch ex As System.Exception
            Throw (ex)
        Finally

            ' Closes the reader only. The caller's connection stays open.
            If drSisTubulacao IsNot Nothing Then drSisTubulacao.Close()

        End Try

        Return SisTubulacaoBO

    End Function

    ''' <summary>
    ''' Saves a batch inside one transaction. The connection is opened just for the permission
    ''' check, closed, and then reopened inside the new TransactionScope.
    ''' </summary>
    Public Sub Salvar(ByRef SisTubulacaoBO As List(Of SisTubulacaoBO))

        Try

            'Abrir conexão com o banco
            _BDados.AbrirConexao()

            'verifica se usuário tem permissao para executar o comando
            If Not _acessoPermitido("Alterar") Then
                ' Raised before any scope is created, so a refused call writes nothing.
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            'finaliza a conexão com o banco
            _BDados.FecharConexao()

            'inicia bloco transacional
            Using Contexto As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Reopened inside the scope, so the opening happens while the RequiresNew
                ' transaction is the ambient one. RequiresNew starts a fresh transaction even when
                ' the caller is already inside another scope.
                _BDados.AbrirConexao()

                Try
                    ' Only items whose FoiAtualizado is True are written. Each gets the shared
                    ' BDados through DefinirBDados before _salvar, so all writes use the
                    ' connection opened inside the scope. An empty list, or one with no changed
                    ' items, still completes the scope with nothing written.
                    For Each lSisTubulacaoBO As SisTubulacaoBO In SisTubulacaoBO
                        'verifica se algum objeto foi atualizado
                        If lSisTubulacaoBO.FoiAtualizado Then
                            lSisTubulacaoBO.DefinirBDados(BDados)
                            lSisTubulacaoBO._salvar()
                        End If
                    Next
                Finally

                End Try

                ' Reached only when no item threw. An exception skips Complete, and disposing the
                ' scope at End Using then rolls the transaction back, so a failure on the third
                ' item also undoes the first two.
                Contexto.Complete()
            End Using

        Catch ex As System.Exception
            Throw (ex)
        Finally

            ' Closes whichever connection is open at this point. On the success path that is the
            ' one reopened inside the scope, and it is closed after the scope has already been
            ' disposed.
            _BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' Saves one BO through the same open, check, close and reopen-in-scope sequence as the list
    ''' overload. Unlike that overload, it does not test FoiAtualizado, so _salvar always runs.
    ''' </summary>
    Public Sub Salvar(ByRef SisTubulacaoBO As SisTubulacaoBO)

        Try

            'Abrir conexão com o banco
            _BDados.AbrirConexao()

            'verifica se usuário tem permissao para executar o comando
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            'finaliza a conexão com o banco
            _BDados.FecharConexao()

            'inicia bloco transacional
            Using Contexto As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                _BDados.AbrirConexao()

                Try
                    SisTubulacaoBO.DefinirBDados(BDados)
                    SisTubulacaoBO._salvar()

                Finally

                End Try

                ' Skipped if DefinirBDados or _salvar throws, which leaves the transaction
                ' uncommitted when the scope is disposed.
                Contexto.Complete()
            End Using

        Catch ex As System.Exception
            Throw (ex)
        Finally

            _BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Returns an empty BO bound to BDados after checking the "Alterar" permission. The connection
    ''' is opened only for that check, and Finally closes it even though the Return sits inside Try.
    ''' </summary>
    Public Function Novo() As SisTubulacaoBO

        Try
            'Abrir conexão com o banco
            _BDados.AbrirConexao()

            'verifica se usuário tem permissao para executar o comando
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New SisTubulacaoBO(BDados)

        Catch ex As System.Exception
            Throw (ex)
        Finally

            _BDados.FecharConexao()
        End Try


    End Function

    ''' <summary>
    ''' Inserts one record on the connection opened here, with no TransactionScope, and returns
    ''' whatever integer _incluir produces. The check uses "Incluir", whereas Novo uses "Alterar".
    ''' </summary>
    Public Function Incluir(ByRef SisTubulacao As SisTubulacaoBO) As Integer

        Try
            'Abrir conexão com o banco
            _BDados.AbrirConexao()

            'verifica se usuário tem permissao para executar o comando
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' Binds the caller's BO to this class's BDados, so the insert runs on the connection
            ' just opened rather than on whatever handle the BO held before.
            SisTubulacao.DefinirBDados(BDados)

            Return SisTubulacao._incluir()

        Catch ex As System.Exception
            Throw (ex)
        Finally

            _BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Updates one record on the connection opened here, with no TransactionScope. A failure inside
    ''' _alterar is not rolled back by this method.
    ''' </summary>
    Public Sub Alterar(ByRef SisTubulacao As SisTubulacaoBO)

        Try

            'Abrir conexão com o banco
            _BDados.AbrirConexao()

            'verifica se usuário tem permissao para executar o comando
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            SisTubulacao.DefinirBDados(BDados)

            SisTubulacao._alterar()

        Catch ex As System.Exception
            Throw (ex)
        Finally

            _BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every item in the list inside one RequiresNew scope. Unlike Salvar, there is no
    ''' FoiAtualizado filter. If any delete throws, Complete is skipped and none of the deletions
    ''' are committed.
    ''' </summary>
    Public Sub Excluir(ByRef SisTubulacaoBO As List(Of SisTubulacaoBO), Optional ByVal IcSincronizando As Boolean = False)

        Try

            'Abrir conexão com o banco
            _BDados.AbrirConexao()

            'Verifica se o usuário possuí permissão de acesso
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            'finaliza a conexão com o banco
            _BDados.FecharConexao()

            'inicia Bloco transacional
            Using Contexto As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                ' As in Salvar, the connection closed after the permission check is reopened here,
                ' so it opens while the new transaction is ambient.
                _BDados.AbrirConexao()

                Try

                    For Each lSisTubulacaoBO As SisTubulacaoBO In SisTubulacaoBO

                        lSisTubulacaoBO.DefinirBDados(BDados)
                        lSisTubulacaoBO._excluir()

                    Next

                Finally
                End Try

                Contexto.Complete()
            End Using
        Catch ex As System.Exception
            Throw (ex)
        Finally

            _BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' Deletes a single BO through the same sequence: permission check on a first connection, then
    ''' a reopened connection inside its own RequiresNew scope.
    ''' </summary>
    Public Sub Excluir(ByRef SisTubulacaoBO As SisTubulacaoBO, Optional ByVal IcSincronizando As Boolean = False)

        Try

            'Abrir conexão com o banco
            _BDados.AbrirConexao()

            'Verifica se o usuário possuí permissão de acesso
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            'finaliza a conexão com o banco
            _BDados.FecharConexao()

            'inicia Bloco transacional
            Using Contexto As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                _BDados.AbrirConexao()

                Try

                    SisTubulacaoBO.DefinirBDados(BDados)

                    SisTubulacaoBO._excluir()


                Finally


                End Try

                ' Only reached when _excluir returned normally, so a failed delete leaves nothing
                ' committed.
                Contexto.Complete()
            End Using
        Catch ex As System.Exception
            Throw (ex)
        Finally

            _BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' Takes the operation name that callers pass as a literal string and returns True for each
    ''' name this method knows.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim acesso As Boolean = False

        ' Contexto here is not a local variable, unlike the TransactionScope variables of that
        ' name in Salvar and Excluir. The lookup receives _BDados, so callers open the connection
        ' before checking.
        Dim usuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, _BDados)

        ' Each of the five listed names yields True. Any other string throws
        ' ErroGenericoException, with the name in the message, rather than returning False. A call
        ' such as _acessoPermitido("Listar") therefore raises an exception instead of taking the
        ' caller's refusal branch.
        Select Case dsMetodo
            Case "Consultar" : acesso = True
            Case "Incluir" : acesso = True
            Case "Alterar" : acesso = True
            Case "Excluir" : acesso = True
            Case "Impremir" : acesso = True
            Case Else : Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select


        Return acesso

    End Function

    ''' <summary>
    ''' Runs the stock reconciliation query for one CdPessoaUsuaria and date, with no permission
    ''' check. Each row fills only CdSisTubulacao, NmProduto and QtConciliacao, so the other
    ''' properties of the returned BOs are not set by this method.
    ''' </summary>
    Public Function ConciliacaoEstoqueSisTubulacao(ByVal CdPessoaUsuaria As Integer, ByVal DtConciliacao As Date) As List(Of SisTubulacaoBO)
        Dim SisTubulacaoDAL As ISisTubulacaoDAL = FabricaDeDados.FabricarSisTubulacaoDAL
        Dim drSisTubulacao As System.Data.Common.DbDataReader = Nothing
        Dim SisTubulacaoBO As SisTubulacaoBO
        Dim lSisTubulacaoBO As New List(Of SisTubulacaoBO)
        Try
            'Abrir conexão com o banco
            _BDados.AbrirConexao()

            '-------------------------------------------------------

            drSisTubulacao = SisTubulacaoDAL._conciliacaoEstoqueSisTubulacao(BDados, CdPessoaUsuaria, DtConciliacao)

            While drSisTubulacao.Read
                SisTubulacaoBO = New SisTubulacaoBO(Me.BDados)
                With SisTubulacaoBO


                    If drSisTubulacao("Cd_SisTubulacao") IsNot DBNull.Value Then .CdSisTubulacao = CType(drSisTubulacao("Cd_SisTubulacao"), Byte) Else .CdSisTubulacao = 0
                    If drSisTubulacao("Nm_Produto") IsNot DBNull.Value Then .NmProduto = CType(drSisTubulacao("Nm_Produto"), String) Else .NmProduto = String.Empty
                    ' QtConciliacao is read as Integer. A fractional value is rounded by CType to
                    ' the nearest whole number, with halves going to the even neighbour, so 2.5
                    ' gives 2 and 3.5 gives 4.
                    If drSisTubulacao("Qt_Conciliacao") IsNot DBNull.Value Then .QtConciliacao = CType(drSisTubulacao("Qt_Conciliacao"), Integer) Else .QtConciliacao = 0
                End With


                lSisTubulacaoBO.Add(SisTubulacaoBO)
            End While
            '------------------------------------------------------------


        Catch ex As System.Exception
            Throw (ex)
        Finally


            ' Closes the connection and then the reader, in the same order as Consultar. An empty
            ' result still returns the empty list created above.
            _BDados.FecharConexao()

            If drSisTubulacao IsNot Nothing Then drSisTubulacao.Close()

        End Try

        Return lSisTubulacaoBO
    End Function

    ''' <summary>
    ''' Wraps the Friend query below with opening and closing of the connection. No permission check
    ''' is made. Finally runs after the Return inside Try, so the list is fully built before the
    ''' connection closes.
    ''' </summary>
    Public Function SistemasDeTubulacaoDoProduto(ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal DtLmc As Date, Optional ByVal CdSisTubulacao As Integer = 0) As List(Of SisTubulacaoBO)
        Try
            'Abrir conexão com o banco
            _BDados.AbrirConexao()
            '-------------------------------------------------------
            Return Me._sistemasDeTubulacaoDoProduto(CdPessoaUsuaria, CdProduto, DtLmc, CdSisTubulacao)
            '------------------------------------------------------------
        Catch ex As System.Exception
            Throw (ex)
        Finally
            _BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Lists the SisTubulacao entries for one product and date, optionally narrowed to one
    ''' CdSisTubulacao (0 by default). It needs _BDados already open and closes only its reader.
    ''' </summary>
    Friend Function _sistemasDeTubulacaoDoProduto(ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal DtLmc As Date, Optional ByVal CdSisTubulacao As Integer = 0) As List(Of SisTubulacaoBO)
        Dim SisTubulacaoDAL As ISisTubulacaoDAL = FabricaDeDados.FabricarSisTubulacaoDAL
        Dim drSisTubulacao As System.Data.Common.DbDataReader = Nothing
        Dim SisTubulacaoBO As SisTubulacaoBO
        Dim lSisTubulacaoBO As New List(Of SisTubulacaoBO)
        Try
            '-------------------------------------------------------

            drSisTubulacao = SisTubulacaoDAL._sistemasDeTubulacaoDoProduto(BDados, CdPessoaUsuaria, CdProduto, DtLmc, CdSisTubulacao)

            ' Each row maps the usual identity and quantity columns plus SomaDeQt_Capacidade.
            ' Ic_Sincronizado and No_CheckSum are not read by this query's mapping.
            While drSisTubulacao.Read
                SisTubulacaoBO = New SisTubulacaoBO(Me.BDados)
                With SisTubulacaoBO


                    If drSisTubulacao("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CType(drSisTubulacao("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0
                    If drSisTubulacao("Cd_Produto") IsNot DBNull.Value Then .CdProduto = CType(drSisTubulacao("Cd_Produto"), Integer) Else .CdProduto = 0
                    If drSisTubulacao("Nm_Produto") IsNot DBNull.Value Then .NmProduto = CType(drSisTubulacao("Nm_Produto"), String) Else .NmProduto = String.Empty
                    ' The filter parameter is Integer, but the column is still read as Byte, so a
                    ' stored code above 255 throws an OverflowException here.
                    If drSisTubulacao("Cd_SisTubulacao") IsNot DBNull.Value Then .CdSisTubulacao = CType(drSisTubulacao("Cd_SisTubulacao"), Byte) Else .CdSisTubulacao = 0
                    If drSisTubulacao("Ic_Ativo") IsNot DBNull.Value Then .IcAtivo = CType(drSisTubulacao("Ic_Ativo"), Boolean) Else .IcAtivo = False
                    If drSisTubulacao("Nm_SisTubulacao") IsNot DBNull.Value Then .NmSisTubulacao = CType(drSisTubulacao("Nm_SisTubulacao"), String) Else .NmSisTubulacao = String.Empty
                    If drSisTubulacao("Qt_Diferenca") IsNot DBNull.Value Then .QtDiferenca = CType(drSisTubulacao("Qt_Diferenca"), Double) Else .QtDiferenca = 0
                    If drSisTubulacao("Qt_Estoque") IsNot DBNull.Value Then .QtEstoque = CType(drSisTubulacao("Qt_Estoque"), Decimal) Else .QtEstoque = 0
                    If drSisTubulacao("Qt_EstoqueInicial") IsNot DBNull.Value Then .QtEstoqueInicial = CType(drSisTubulacao("Qt_EstoqueInicial"), Double) Else .QtEstoqueInicial = 0
                    ' Stored as Decimal. A DBNull sum, as returned for a product with no matching
                    ' capacity rows, becomes 0.
                    If drSisTubulacao("SomaDeQt_Capacidade") IsNot DBNull.Value Then .SomaDeQtCapacidade = CType(drSisTubulacao("SomaDeQt_Capacidade"), Decimal) Else .SomaDeQtCapacidade = 0
                End With


                lSisTubulacaoBO.Add(SisTubulacaoBO)
            End While
            '------------------------------------------------------------
        Catch ex As System.Exception
            Throw (ex)
        Finally
            ' Only the reader is closed here. Closing the connection is left to
            ' SistemasDeTubulacaoDoProduto or to another caller.
            If drSisTubulacao IsNot Nothing Then drSisTubulacao.Close()
        End Try

        Return lSisTubulacaoBO
    End Function

End Class
