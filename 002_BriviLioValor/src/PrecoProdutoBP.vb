' Loads, saves, inserts, updates and deletes product price records (PrecoProdutoBO) for a system
' module, keyed by a person-user code and a product code. Each public method opens the shared
' BancoDeDados connection, checks the operation with _acessoPermitido, and then either reads rows
' through the DAL from FabricaDeDados or hands the connection to each BO so it persists itself;
' the connection is closed in Finally. Batch and single saves and deletes close the connection
' after the permission check and reopen it inside a TransactionScope with RequiresNew, so the
' writes run in the new transaction and commit together only when Complete is reached. The Friend
' _consultar and _obter repeat the read mapping without opening or closing the connection, so
' their callers must already have it open.
Imports System.Data.Common

Public Class PrecoProdutoBP

#Region "BEGIN : - Atributos"
    ''' <summary>
    ''' Single database handle used by every method here; the same instance is also passed to each
    ''' BO it loads or persists, so BOs and this class work on one connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

#End Region ' &&&& : FIM - Atributos " -"


#Region "BEGIN : - Construtores"

    ''' <summary>
    ''' Always throws: an instance cannot be built without a system module.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe PrecoProdutoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the given module, each case passing that same enum value and an
    ''' empty string; a module value not listed leaves _BDados as Nothing, and the first
    ''' BDados.AbrirConexao call then fails. The user is stored regardless of the module.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Sistema_USA
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Sistema_USA, "")
            Case Comum.Enumerador.ModuloSistema.Sistema_Ponto_de_Venda_USA
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Sistema_Ponto_de_Venda_USA, "")
            Case Comum.Enumerador.ModuloSistema.Sistema_de_Estoque_USA
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Sistema_de_Estoque_USA, "")
            Case Comum.Enumerador.ModuloSistema.Sistema_de_Emissão_de_NFCe_USA
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Sistema_de_Emissão_de_NFCe_USA, "")
            Case Comum.Enumerador.ModuloSistema.Financeiro_USA
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro_USA, "")
            Case Comum.Enumerador.ModuloSistema.Ativo_Fixo_USA
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Ativo_Fixo_USA, "")
            Case Comum.Enumerador.ModuloSistema.Isis_Integrator
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Isis_Integrator, "")
            Case Comum.Enumerador.ModuloSistema.Sistema_Administrativo_USA
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Sistema_Administrativo_USA, "")
            Case Comum.Enumerador.ModuloSistema.Sistema_Administrativo_Restrito_USA
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Sistema_Administrativo_Restrito_USA, "")
            Case Comum.Enumerador.ModuloSistema.Ordem_de_Servico
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Ordem_de_Servico, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados supplied by the caller inside the assembly, which lets the Friend
    ''' _consultar and _obter run on a connection that caller has already opened.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Me._BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region ' &&&& : FIM - Construtores "-"

#Region "BEGIN : - Propriedades"

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region ' &&&& : FIM - Propriedades "-"

#Region "BEGIN : - Metodos Publicos"

    Public Event AndamentoPrecoProduto(ByVal DsAndamento As String)


    ''' <summary>
    ''' Realiza a consulta dos objetos do tipo PrecoProdutoBO
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">(PrimaryKey) </param>
    ''' <param name="CdProduto">(PrimaryKey) </param>
    ''' <returns> List(Of PrecoProdutoBO)</returns>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal CdUsuarioUltimaEdicao As Integer = 0, Optional ByVal DtUltimaEdicao As Date = Nothing) As List(Of PrecoProdutoBO)

        ' A fresh DAL is requested from the factory on each call; it is given BDados, not a
        ' connection of its own.
        Dim dao As IPrecoProdutoDAL = FabricaDeDados.FabricarPrecoProdutoDAL()

        Dim resultados As DbDataReader = Nothing
        Dim retorno As New List(Of PrecoProdutoBO)

        Try

            ' The connection is opened before the permission check because _acessoPermitido looks
            ' the user up through BDados.
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The four filters go to the DAL unchanged; omitted arguments arrive as 0 or Nothing.
            resultados = dao._consultar(BDados, CdPessoaUsuaria, CdProduto, CdUsuarioUltimaEdicao, DtUltimaEdicao)
            Dim PrecoProdutoBO As PrecoProdutoBO
            ' Every row yields a new BO bound to BDados; a query with no rows returns an empty
            ' list, never Nothing.
            While resultados.Read()
                PrecoProdutoBO = New PrecoProdutoBO(BDados)

                With PrecoProdutoBO

                    ' Each column is tested for DBNull and a null becomes 0 (or Nothing for the
                    ' date), so after loading a stored 0 and a database null look the same, e.g. a
                    ' null Vl_Preco and a price of 0 both give VlPreco = 0.
                    If resultados("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = resultados("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If


                    If resultados("Cd_Produto") IsNot DBNull.Value Then
                        .CdProduto = resultados("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If


                    If resultados("Cd_UsuarioUltimaEdicao") IsNot DBNull.Value Then
                        .CdUsuarioUltimaEdicao = resultados("Cd_UsuarioUltimaEdicao")
                    Else
                        .CdUsuarioUltimaEdicao = 0
                    End If


                    ' Nothing assigned to a Date gives Date.MinValue, which is what callers see
                    ' for a null Dt_UltimaEdicao.
                    If resultados("Dt_UltimaEdicao") IsNot DBNull.Value Then
                        .DtUltimaEdicao = resultados("Dt_UltimaEdicao")
                    Else
                        .DtUltimaEdicao = Nothing
                    End If


                    If resultados("Vl_Preco") IsNot DBNull.Value Then
                        .VlPreco = resultados("Vl_Preco")
                    Else
                        .VlPreco = 0
                    End If


                    If resultados("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = resultados("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If


                End With
                retorno.Add(PrecoProdutoBO)

            End While
        Catch ex As Exception
            Throw ex
        Finally

            ' Runs on success, on a denied permission and on any error: the connection is closed
            ' first, then the reader if the DAL returned one.
            BDados.FecharConexao()
            If (resultados IsNot Nothing) Then
                resultados.Close()
            End If

        End Try

        Return retorno

    End Function


    ''' <summary>
    ''' Obtém os atributos de um(a) PrecoProduto
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">(PrimaryKey)</param>
    ''' <param name="CdProduto">(PrimaryKey)</param>
    ''' <returns>PrecoProdutoBO</returns>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As PrecoProdutoBO

        ' Throws only when both keys are 0; a single zero key is accepted, e.g. (5, 0) goes on to
        ' the DAL.
        If (CdPessoaUsuaria = 0 And CdProduto = 0) Then
            Throw New Exception("Erro na consulta da PrecoProduto, não foi informado o código para pesquisa")
        End If

        Dim dao As IPrecoProdutoDAL = FabricaDeDados.FabricarPrecoProdutoDAL()

        ' VB initializes this local to Nothing, so the IsNot Nothing test in Finally holds when
        ' the permission check throws before the DAL call.
        Dim resultados As DbDataReader
        Dim retorno As PrecoProdutoBO = Nothing

        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            resultados = dao._obter(BDados, CdPessoaUsuaria, CdProduto)
            ' Only the first row is read; when there is none, Nothing is returned, so callers must
            ' test the result.
            If resultados.Read Then

                Dim PrecoProdutoBO As New PrecoProdutoBO(BDados)

                With PrecoProdutoBO

                    If resultados("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = resultados("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If


                    If resultados("Cd_Produto") IsNot DBNull.Value Then
                        .CdProduto = resultados("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If


                    If resultados("Cd_UsuarioUltimaEdicao") IsNot DBNull.Value Then
                        .CdUsuarioUltimaEdicao = resultados("Cd_UsuarioUltimaEdicao")
                    Else
                        .CdUsuarioUltimaEdicao = 0
                    End If


                    If resultados("Dt_UltimaEdicao") IsNot DBNull.Value Then
                        .DtUltimaEdicao = resultados("Dt_UltimaEdicao")
                    Else
                        .DtUltimaEdicao = Nothing
                    End If


                    If resultados("Vl_Preco") IsNot DBNull.Value Then
                        .VlPreco = resultados("Vl_Preco")
                    Else
                        .VlPreco = 0
                    End If


                    If resultados("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = resultados("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If


                End With
                retorno = PrecoProdutoBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If (resultados IsNot Nothing) Then
                resultados.Close()
            End If
        End Try

        Return retorno
    End Function


    ''' <summary>
    ''' Salva lista de objetos do tipo PrecoProdutoBO, chamando o método de salvar de cada um.
    ''' </summary>
    ''' <param name="PrecoProdutoBO">List(Of PrecoProdutoBO) a ser salva</param>
    Public Sub Salvar(ByRef PrecoProdutoBO As List(Of PrecoProdutoBO))

        Try
            BDados.AbrirConexao()
            ' Saving is checked as "Alterar"; there is no separate save permission.
            If (Not _acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closed here so it can be reopened inside the transaction scope below.
            BDados.FecharConexao()

            ' RequiresNew starts a new transaction even when the caller already has one; if any
            ' _salvar throws, the scope is disposed without Complete and the batch's writes are
            ' rolled back together.
            Using TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                ' Reopening inside the scope puts the connection in the new ambient transaction.
                BDados.AbrirConexao()

                For Each BO As PrecoProdutoBO In PrecoProdutoBO
                    ' Only BOs flagged as changed are written; an empty or unchanged list still
                    ' opens and closes the connection but writes nothing.
                    If BO.FoiAtualizado Then
                        ' Binds the BO to this class's connection before it saves, since the BO
                        ' may have been created with a different BancoDeDados.
                        BO.DefinirBDados(BDados)
                        BO._salvar()
                    End If
                Next

                TS.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after Using has disposed the scope, so the connection is closed once the
            ' transaction has committed or rolled back.
            BDados.FecharConexao()
        End Try

    End Sub


    ''' <summary>
    ''' Salva um objeto do tipo PrecoProdutoBO.
    ''' </summary>
    ''' <param name="PrecoProdutoBO">PrecoProdutoBO a ser salvo</param>
    Public Sub Salvar(ByRef PrecoProdutoBO As PrecoProdutoBO)


        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            ' Same pattern as the list version, but the object is saved without checking
            ' FoiAtualizado.
            Using TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                PrecoProdutoBO.DefinirBDados(BDados)
                PrecoProdutoBO._salvar()

                TS.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try


    End Sub

    ''' <summary>
    ''' Requires the "Alterar" permission, not "Incluir"; the returned BO is unsaved and bound to
    ''' BDados.
    ''' </summary>
    Public Function Novo() As PrecoProdutoBO

        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New PrecoProdutoBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            ' Finally runs even after the Return in Try, so the connection is already closed when
            ' the caller receives the new BO.
            BDados.FecharConexao()
        End Try


    End Function

    ''' <summary>
    ''' Inclui um objeto do tipo PrecoProdutoBO.
    ''' </summary>
    ''' <param name="PrecoProduto">PrecoProdutoBO a ser incluído</param>
    ''' <returns>Código gerado para o objeto incluído</returns>
    Public Function Incluir(ByRef PrecoProduto As PrecoProdutoBO) As Integer


        ' Unlike Salvar, no transaction scope is opened; the permission check and the insert share
        ' one open connection.
        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Incluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            PrecoProduto.DefinirBDados(BDados)
            ' Returns whatever integer the BO's _incluir produces, which the doc comment calls the
            ' generated code.
            Return PrecoProduto._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try


    End Function

    ''' <summary>
    ''' Altera um objeto do tipo PrecoProdutoBO.
    ''' </summary>
    ''' <param name="PrecoProduto">PrecoProdutoBO a ser alterado</param>
    Public Sub Alterar(ByRef PrecoProduto As PrecoProdutoBO)

        ' No transaction scope and no FoiAtualizado check: the object is updated as given.
        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            PrecoProduto.DefinirBDados(BDados)
            PrecoProduto._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try


    End Sub

    ''' <summary>
    ''' Exclui uma lista de objetos do tipo PrecoProdutoBO.
    ''' </summary>
    ''' <param name="PrecoProdutoBO">Lista com os objetos do tipo PrecoProdutoBO a serem excluídos</param>
    Public Sub Excluir(ByRef PrecoProdutoBO As List(Of PrecoProdutoBO), Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Excluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            ' Every object in the list is deleted, with no change filter; one failure leaves the
            ' scope without Complete, so none of the deletions commit.
            Using TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each objetoBO As PrecoProdutoBO In PrecoProdutoBO
                    objetoBO.DefinirBDados(BDados)
                    objetoBO._excluir()
                Next
                TS.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Exclui um objeto do tipo PrecoProdutoBO.
    ''' </summary>
    ''' <param name="PrecoProdutoBO">Objeto do tipo PrecoProdutoBO a ser excluído</param>
    Public Sub Excluir(ByRef PrecoProdutoBO As PrecoProdutoBO, Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Excluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            ' A single deletion still gets its own RequiresNew transaction, like the list version.
            Using TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                PrecoProdutoBO.DefinirBDados(BDados)
                PrecoProdutoBO._excluir()
                TS.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub


    ''' <summary>
    ''' Verifica se o usuário logado possui acesso para executar a funcionalidade pedida
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        ' Each of the five listed operation names returns True; any other name throws
        ' ErroGenericoException naming the operation instead of returning False.
        Dim retorno As Boolean = False
        ' Uses BDados, so the connection must already be open: public methods open it first, and
        ' the Friend methods rely on their caller.
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                retorno = True
            Case "Incluir"
                retorno = True
            Case "Alterar"
                retorno = True
            Case "Excluir"
                retorno = True
            Case "Imprimir"
                retorno = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

        Return retorno
    End Function

#End Region ' &&&& : FIM - Metodos Publicos"

#Region "BEGIN : - Métodos Diferenciados da tela"


#End Region '&&&&   - FIM - Métodos Diferenciados da tela"

#Region "BEGIN : - Métodos  TX_"

    ''' <summary>
    ''' Realiza a consulta dos objetos do tipo PrecoProdutoBO
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">(PrimaryKey) </param>
    ''' <param name="CdProduto">(PrimaryKey) </param>
    ''' <returns> List(Of PrecoProdutoBO)</returns>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal CdUsuarioUltimaEdicao As Integer = 0, Optional ByVal DtUltimaEdicao As Date = Nothing) As List(Of PrecoProdutoBO)

        ' Same mapping as Consultar, but the connection is neither opened nor closed here; it must
        ' be open on entry and stays open afterwards.
        Dim dao As IPrecoProdutoDAL = FabricaDeDados.FabricarPrecoProdutoDAL()

        Dim resultados As DbDataReader = Nothing
        Dim retorno As New List(Of PrecoProdutoBO)

        Try

            If (Not _acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            resultados = dao._consultar(BDados, CdPessoaUsuaria, CdProduto, CdUsuarioUltimaEdicao, DtUltimaEdicao)
            Dim PrecoProdutoBO As PrecoProdutoBO
            While resultados.Read()
                PrecoProdutoBO = New PrecoProdutoBO(BDados)

                With PrecoProdutoBO

                    If resultados("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = resultados("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If


                    If resultados("Cd_Produto") IsNot DBNull.Value Then
                        .CdProduto = resultados("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If


                    If resultados("Cd_UsuarioUltimaEdicao") IsNot DBNull.Value Then
                        .CdUsuarioUltimaEdicao = resultados("Cd_UsuarioUltimaEdicao")
                    Else
                        .CdUsuarioUltimaEdicao = 0
                    End If


                    If resultados("Dt_UltimaEdicao") IsNot DBNull.Value Then
                        .DtUltimaEdicao = resultados("Dt_UltimaEdicao")
                    Else
                        .DtUltimaEdicao = Nothing
                    End If


                    If resultados("Vl_Preco") IsNot DBNull.Value Then
                        .VlPreco = resultados("Vl_Preco")
                    Else
                        .VlPreco = 0
                    End If


                    If resultados("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = resultados("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If


                End With
                retorno.Add(PrecoProdutoBO)

            End While
        Catch ex As Exception
            Throw ex
        Finally

            ' Only the reader is closed; the connection is left as the caller had it.
            If (resultados IsNot Nothing) Then
                resultados.Close()
            End If

        End Try

        Return retorno

    End Function


    ''' <summary>
    ''' Obtém os atributos de um(a) PrecoProduto
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">(PrimaryKey)</param>
    ''' <param name="CdProduto">(PrimaryKey)</param>
    ''' <returns>PrecoProdutoBO</returns>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As PrecoProdutoBO

        ' Same guard as Obter: rejected only when both keys are 0.
        If (CdPessoaUsuaria = 0 And CdProduto = 0) Then
            Throw New Exception("Erro na consulta da PrecoProduto, não foi informado o código para pesquisa")
        End If

        Dim dao As IPrecoProdutoDAL = FabricaDeDados.FabricarPrecoProdutoDAL()

        Dim resultados As DbDataReader
        Dim retorno As PrecoProdutoBO = Nothing

        Try
            If (Not _acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            resultados = dao._obter(BDados, CdPessoaUsuaria, CdProduto)
            ' Returns Nothing when no row matches, and maps the first row only.
            If resultados.Read Then

                Dim PrecoProdutoBO As New PrecoProdutoBO(BDados)

                With PrecoProdutoBO

                    If resultados("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = resultados("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If


                    If resultados("Cd_Produto") IsNot DBNull.Value Then
                        .CdProduto = resultados("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If


                    If resultados("Cd_UsuarioUltimaEdicao") IsNot DBNull.Value Then
                        .CdUsuarioUltimaEdicao = resultados("Cd_UsuarioUltimaEdicao")
                    Else
                        .CdUsuarioUltimaEdicao = 0
                    End If


                    If resultados("Dt_UltimaEdicao") IsNot DBNull.Value Then
                        .DtUltimaEdicao = resultados("Dt_UltimaEdicao")
                    Else
                        .DtUltimaEdicao = Nothing
                    End If


                    If resultados("Vl_Preco") IsNot DBNull.Value Then
                        .VlPreco = resultados("Vl_Preco")
                    Else
                        .VlPreco = 0
                    End If


                    If resultados("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = resultados("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If


                End With
                retorno = PrecoProdutoBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If (resultados IsNot Nothing) Then
                resultados.Close()
            End If
        End Try

        Return retorno
    End Function


#End Region '&&&&  - FIM - Métodos  TX_"

End Class
