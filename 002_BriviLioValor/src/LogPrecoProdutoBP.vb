' Business layer for product price-change log records: it checks permissions, gets a data-access
' object from FabricaDeDados, and either turns reader rows into LogPrecoProdutoBO objects or hands
' writes to each BO's own _salvar, _incluir, _alterar and _excluir. Each public method opens the
' shared BancoDeDados connection, runs _acessoPermitido, and closes the connection in its Finally
' block. The Friend methods _consultar and _obter neither open nor close the connection, so their
' caller must already hold it open. Salvar and Excluir close the connection after the permission
' check and reopen it inside a new TransactionScope, so a batch commits together or not at all.
' Before any write, the BO receives this instance's BancoDeDados through DefinirBDados, so both
' sides use the same connection object.
Imports BriviLio.Valor.Controlador
Imports BriviLio.Valor.Comum
Imports System.Data.Common
Imports System.Transactions

''' <summary>
''' Camada de Negócio responsável pelas regras de negócio relacionadas ao LogPrecoProdutoBO 
''' </summary>
Public Class LogPrecoProdutoBP
    ''' <summary>
    ''' Connection holder shared by every method here and passed to each BO it creates or writes. It
    ''' is set once by a constructor and then only read.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' The user whose context _acessoPermitido resolves through Contexto._obterUsuario before each
    ''' operation.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' Always throws, so an instance cannot be built without choosing a system module and a user.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe LogPrecoProdutoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the chosen module, always with an empty second argument. The ten
    ''' Case branches differ only in the module value they pass on.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)

        ' A module value that matches none of the ten cases leaves _BDados as Nothing, but the
        ' user is still stored below.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.BaixadeTitulo
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.BaixadeTitulo, String.Empty)

            Case Enumerador.ModuloSistema.Contabil
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Contabil, String.Empty)

            Case Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, String.Empty)

            Case Enumerador.ModuloSistema.Fisco
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Fisco, String.Empty)

            Case Enumerador.ModuloSistema.FluxEmp
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.FluxEmp, String.Empty)

            Case Enumerador.ModuloSistema.NotaFiscal
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NotaFiscal, String.Empty)

            Case Enumerador.ModuloSistema.Remoto
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Remoto, String.Empty)

            Case Enumerador.ModuloSistema.ValorED
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorED, String.Empty)

            Case Enumerador.ModuloSistema.ValorFol
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorFol, String.Empty)

            Case Enumerador.ModuloSistema.ValorCorretora
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorCorretora, String.Empty)

        End Select

        ' Stored whatever module was chosen. Every later permission check reads it through the
        ' usuarioVO property.
        _usuarioVO = UsuarioVO

    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados the caller already owns instead of creating one. A caller in the same
    ''' assembly can then share one connection, and any transaction opened on it, with this object.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
    Public Event AndamentoLogPrecoProduto(ByVal DsAndamento As String)

    ''' <summary>
    ''' Retorna uma coleção de objetos LogPrecoProdutoBO 
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">identificador único da Pessoa/usuaria</param>
    ''' <param name="CdProduto">identificador único do Produto</param>
    ''' <param name="CdUsuarioEdicao">identificador único do UsuarioEdicao</param>
    ''' <param name="DtEdicao">identificador único da Edicao</param>
    ''' <returns>Coleção de LogPrecoProdutoBO </returns>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal CdUsuarioEdicao As Integer = 0, Optional ByVal DtEdicao As DateTime = Nothing) As List(Of LogPrecoProdutoBO)
        ' The factory decides which ILogPrecoProdutoDAL implementation runs the query. This method
        ' only reads the columns it expects by name.
        Dim oDAL As ILogPrecoProdutoDAL = FabricaDeDados.FabricarLogPrecoProdutoDAL
        Dim oDR As DbDataReader = Nothing
        Dim loLogPrecoProduto As New List(Of LogPrecoProdutoBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido
            ' queries the user through BDados.
            BDados.AbrirConexao()
            '_acessoPermitido
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            'Carrega Objetos
            oDR = oDAL._consultar(BDados, CdPessoaUsuaria, CdProduto, CdUsuarioEdicao, DtEdicao)
            ' Each row becomes a new BO bound to the same BancoDeDados, so later writes on those
            ' objects reuse this connection holder. No rows gives an empty list, never Nothing.
            While oDR.Read()

                Dim loLogPrecoProdutoBO As New LogPrecoProdutoBO(BDados)
                'Popula as Colunas
                With loLogPrecoProdutoBO
                    ' Every column follows one pattern: DBNull becomes 0, or Nothing for the date.
                    ' A row whose Cd_Produto is NULL therefore looks the same as one stored as 0.
                    If Not oDR("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(oDR("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not oDR("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = CInt(oDR("Cd_Produto"))
                    Else
                        .CdProduto = 0
                    End If
                    If Not oDR("Cd_UsuarioEdicao") Is DBNull.Value Then
                        .CdUsuarioEdicao = CInt(oDR("Cd_UsuarioEdicao"))
                    Else
                        .CdUsuarioEdicao = 0
                    End If
                    ' A NULL Dt_Edicao becomes DateTime's default value, which is the same value
                    ' the query parameters treat as "not informed".
                    If Not oDR("Dt_Edicao") Is DBNull.Value Then
                        .DtEdicao = CDate(oDR("Dt_Edicao"))
                    Else
                        .DtEdicao = Nothing
                    End If
                    ' Vl_Preco is read with CDec, so the price keeps its decimal scale. For
                    ' example, a stored 12.50 stays 12.50 rather than passing through floating
                    ' point.
                    If Not oDR("Vl_Preco") Is DBNull.Value Then
                        .VlPreco = CDec(oDR("Vl_Preco"))
                    Else
                        .VlPreco = 0
                    End If
                    ' No_CheckSum is copied as it is read. No method in this class computes or
                    ' checks it.
                    If Not oDR("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(oDR("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                'Adiciona o Objeto a Coleção
                loLogPrecoProduto.Add(loLogPrecoProdutoBO)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection opened at the start of the method
            ' is closed whichever path is taken.
            Me.BDados.FecharConexao()
            If oDR IsNot Nothing Then
                oDR.Close()
            End If
        End Try
        ' Returned after Finally has run, so the BOs reach the caller with the connection already
        ' closed.
        Return loLogPrecoProduto
    End Function

    ''' <summary>
    ''' Retorna Um objeto LogPrecoProdutoBO
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">identificador único da Pessoa/usuaria</param>
    ''' <param name="CdProduto">identificador único do Produto</param>
    ''' <param name="DtEdicao">identificador único da Edicao</param>
    ''' <returns>LogPrecoProdutoBO</returns>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtEdicao As DateTime) As LogPrecoProdutoBO
        ' And evaluates all three tests, and the exception fires only when every key is empty. For
        ' example, CdProduto = 5 with the other two at 0 and Nothing passes and goes to the DAL.
        ' Here Nothing compared with a DateTime means its default value.
        If CdPessoaUsuaria = 0 And CdProduto = 0 And DtEdicao = Nothing Then
            Throw New Exception("Erro na consulta da LogPrecoProduto, não foi informado o código para pesquisa")
        End If
        Dim oDAL As ILogPrecoProdutoDAL = FabricaDeDados.FabricarLogPrecoProdutoDAL
        ' The local starts as Nothing, so if the permission check or the DAL call throws first,
        ' the Finally block skips Close.
        Dim oDR As DbDataReader
        Dim loLogPrecoProduto As LogPrecoProdutoBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            'Carrega o Objeto
            oDR = oDAL._obter(BDados, CdPessoaUsuaria, CdProduto, DtEdicao)
            ' Only the first row is read. When the query returns nothing, the method returns
            ' Nothing instead of throwing.
            If oDR.Read() Then
                'Instância o Objeto
                Dim loLogPrecoProdutoBO As New LogPrecoProdutoBO(BDados)
                'Popula as Colunas
                With loLogPrecoProdutoBO
                    If Not oDR("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(oDR("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not oDR("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = CInt(oDR("Cd_Produto"))
                    Else
                        .CdProduto = 0
                    End If
                    If Not oDR("Cd_UsuarioEdicao") Is DBNull.Value Then
                        .CdUsuarioEdicao = CInt(oDR("Cd_UsuarioEdicao"))
                    Else
                        .CdUsuarioEdicao = 0
                    End If
                    If Not oDR("Dt_Edicao") Is DBNull.Value Then
                        .DtEdicao = CDate(oDR("Dt_Edicao"))
                    Else
                        .DtEdicao = Nothing
                    End If
                    If Not oDR("Vl_Preco") Is DBNull.Value Then
                        .VlPreco = CDec(oDR("Vl_Preco"))
                    Else
                        .VlPreco = 0
                    End If
                    If Not oDR("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(oDR("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' Assigned only after every column has been copied, so a conversion error on a row
                ' leaves the result as Nothing before the exception propagates.
                loLogPrecoProduto = loLogPrecoProdutoBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If oDR IsNot Nothing Then
                oDR.Close()
            End If
        End Try
        ' Nothing here means no matching record, so callers must test for it before using the
        ' result.
        Return loLogPrecoProduto
    End Function

    'Friend mas sem controle transacional
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal CdUsuarioEdicao As Integer = 0, Optional ByVal DtEdicao As DateTime = Nothing) As List(Of LogPrecoProdutoBO)
        ' Same mapping as Consultar, but it runs on whatever connection state BDados already has.
        ' This lets it run inside a transaction or open connection started by code in the same
        ' assembly.
        Dim oDAL As ILogPrecoProdutoDAL = FabricaDeDados.FabricarLogPrecoProdutoDAL
        Dim oDR As DbDataReader = Nothing
        Dim loLogPrecoProduto As New List(Of LogPrecoProdutoBO)
        Try
            ' The permission check still queries through BDados, so the connection must already be
            ' open when this method is called.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            'Carrega Objetos
            oDR = oDAL._consultar(BDados, CdPessoaUsuaria, CdProduto, CdUsuarioEdicao, DtEdicao)
            ' Same row-to-BO mapping and NULL-to-default rules as Consultar. Any change to one
            ' copy has to be made in the others too.
            While oDR.Read()
                Dim loLogPrecoProdutoBO As New LogPrecoProdutoBO(BDados)
                'Popula as Colunas
                With loLogPrecoProdutoBO
                    If Not oDR("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(oDR("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not oDR("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = CInt(oDR("Cd_Produto"))
                    Else
                        .CdProduto = 0
                    End If
                    If Not oDR("Cd_UsuarioEdicao") Is DBNull.Value Then
                        .CdUsuarioEdicao = CInt(oDR("Cd_UsuarioEdicao"))
                    Else
                        .CdUsuarioEdicao = 0
                    End If
                    If Not oDR("Dt_Edicao") Is DBNull.Value Then
                        .DtEdicao = CDate(oDR("Dt_Edicao"))
                    Else
                        .DtEdicao = Nothing
                    End If
                    If Not oDR("Vl_Preco") Is DBNull.Value Then
                        .VlPreco = CDec(oDR("Vl_Preco"))
                    Else
                        .VlPreco = 0
                    End If
                    If Not oDR("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(oDR("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                'Adiciona o Objeto a Coleção
                loLogPrecoProduto.Add(loLogPrecoProdutoBO)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here. The connection stays open for the caller, which owns
            ' it.
            If oDR IsNot Nothing Then
                oDR.Close()
            End If
        End Try
        Return loLogPrecoProduto
    End Function
    'Friend mas sem controle transacional
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtEdicao As DateTime) As LogPrecoProdutoBO
        ' The same all-empty key guard as Obter, applied before any database access.
        If CdPessoaUsuaria = 0 And CdProduto = 0 And DtEdicao = Nothing Then
            Throw New Exception("Erro na consulta da LogPrecoProduto, não foi informado o código para pesquisa")
        End If
        Dim oDAL As ILogPrecoProdutoDAL = FabricaDeDados.FabricarLogPrecoProdutoDAL
        Dim oDR As DbDataReader
        Dim loLogPrecoProduto As LogPrecoProdutoBO = Nothing
        Try
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            'Carrega o Objeto
            oDR = oDAL._obter(BDados, CdPessoaUsuaria, CdProduto, DtEdicao)
            ' Reads at most one row and leaves the connection open when it returns, unlike Obter.
            If oDR.Read() Then
                'Instância o Objeto
                Dim loLogPrecoProdutoBO As New LogPrecoProdutoBO(BDados)
                'Popula as Colunas
                With loLogPrecoProdutoBO
                    If Not oDR("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(oDR("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not oDR("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = CInt(oDR("Cd_Produto"))
                    Else
                        .CdProduto = 0
                    End If
                    If Not oDR("Cd_UsuarioEdicao") Is DBNull.Value Then
                        .CdUsuarioEdicao = CInt(oDR("Cd_UsuarioEdicao"))
                    Else
                        .CdUsuarioEdicao = 0
                    End If
                    If Not oDR("Dt_Edicao") Is DBNull.Value Then
                        .DtEdicao = CDate(oDR("Dt_Edicao"))
                    Else
                        .DtEdicao = Nothing
                    End If
                    If Not oDR("Vl_Preco") Is DBNull.Value Then
                        .VlPreco = CDec(oDR("Vl_Preco"))
                    Else
                        .VlPreco = 0
                    End If
                    If Not oDR("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(oDR("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                loLogPrecoProduto = loLogPrecoProdutoBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If oDR IsNot Nothing Then
                oDR.Close()
            End If
        End Try
        ' Nothing when no row matched, the same contract as Obter.
        Return loLogPrecoProduto
    End Function


    ''' <summary>
    ''' Salva um Objeto LogPrecoProdutoBO com controle transacional
    ''' </summary>
    ''' <param name="LogPrecoProdutoBO">Objeto LogPrecoProdutoBO</param>
    Public Sub Salvar(ByRef LogPrecoProdutoBO As List(Of LogPrecoProdutoBO))
        ' Only objects whose FoiAtualizado is true are written. The rest of the list is skipped
        ' without error.
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closing before the scope is created means the connection is opened again while the
            ' new transaction is ambient, so the writes below run inside it.
            BDados.FecharConexao()
            ' RequiresNew starts an independent transaction even when the caller already has one,
            ' so this batch commits or rolls back on its own.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Opened inside the scope so the writes below run while the new transaction is
                ' ambient.
                BDados.AbrirConexao()
                For Each loLogPrecoProdutoBO As LogPrecoProdutoBO In LogPrecoProdutoBO
                    ' Each BO is rebound to this BancoDeDados before it saves, so every write in
                    ' the loop uses the single connection opened inside the scope.
                    If loLogPrecoProdutoBO.FoiAtualizado Then
                        loLogPrecoProdutoBO.DefinirBDados(Me.BDados)
                        loLogPrecoProdutoBO._salvar()
                    End If
                Next
                ' Reached only when every _salvar returned normally. If any save throws, Complete
                ' is skipped and disposing the scope rolls back all the saves in the batch.
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Salva Objeto LogPrecoProdutoBO com controle transacional
    ''' </summary>
    ''' <param name="LogPrecoProdutoBO">Objeto LogPrecoProdutoBO</param>
    Public Sub Salvar(ByRef LogPrecoProdutoBO As LogPrecoProdutoBO)
        ' Single-object form of Salvar. It does not check FoiAtualizado, so the object is always
        ' passed to _salvar.
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            ' A new independent transaction around one save, so a failure inside _salvar rolls
            ' back only what that call wrote.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' Binding the BO to this connection holder first makes _salvar run on the
                ' connection opened inside the scope.
                LogPrecoProdutoBO.DefinirBDados(Me.BDados)
                LogPrecoProdutoBO._salvar()
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Cria um novo objeto LogPrecoProdutoBO
    ''' </summary>
    ''' <returns>Objeto LogPrecoProdutoBO</returns>
    Public Function Novo() As LogPrecoProdutoBO
        ' Creating a record is gated by the "Alterar" permission here, not "Incluir".
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The Finally block closes the connection after the BO is built. The returned object
            ' keeps the BancoDeDados reference but gets no open connection with it.
            Return New LogPrecoProdutoBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Inclui um objeto LogPrecoProdutoBO sem controle transacional
    ''' </summary>
    ''' <param name="LogPrecoProduto">Objeto LogPrecoProdutoBO</param>
    ''' <returns>Codigo da LogPrecoProduto</returns>
    Public Function Incluir(ByRef LogPrecoProduto As LogPrecoProdutoBO) As Integer
        ' Runs without a TransactionScope, so the insert commits however the BO and its data layer
        ' handle it.
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            LogPrecoProduto.DefinirBDados(Me.BDados)
            ' Returns whatever integer _incluir produces. This method does not read or change it.
            Return LogPrecoProduto._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Altera um objeto LogPrecoProdutoBO sem controle transacional
    ''' </summary>
    ''' <param name="LogPrecoProduto">Objeto LogPrecoProdutoBO</param>
    Public Sub Alterar(ByRef LogPrecoProduto As LogPrecoProdutoBO)
        ' Like Incluir, the update runs on the plain connection with no TransactionScope.
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            LogPrecoProduto.DefinirBDados(Me.BDados)
            ' The BO carries its own key values, so the record that _alterar updates is chosen by
            ' the object's state, not by this method.
            LogPrecoProduto._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclui uma coleção de objetos LogPrecoProdutoBO com controle transacional
    ''' </summary>
    ''' <param name="LogPrecoProdutoBO">Coleção de LogPrecoProdutoBO </param>
    ''' <param name="IcSincronizando">boolean que define se a exclusão é por sincronização</param>
    Public Sub Excluir(ByRef LogPrecoProdutoBO As List(Of LogPrecoProdutoBO), Optional ByVal IcSincronizando As Boolean = False)
        ' Every item in the list is deleted whether or not it was changed, unlike Salvar. An empty
        ' list commits an empty transaction.
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' Each object is rebound to this BancoDeDados before deletion, so all deletes
                ' share the connection opened inside the scope and roll back together on any
                ' failure.
                For Each loLogPrecoProduto As LogPrecoProdutoBO In LogPrecoProdutoBO
                    loLogPrecoProduto.DefinirBDados(Me.BDados)
                    loLogPrecoProduto._excluir()
                Next
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Exclui um objeto LogPrecoProdutoBO com controle transacional
    ''' </summary>
    ''' <param name="LogPrecoProdutoBO">Objeto LogPrecoProdutoBO</param>
    ''' <param name="IcSincronizando">boolean que define se a exclusão é por sincronização</param>
    Public Sub Excluir(ByRef LogPrecoProdutoBO As LogPrecoProdutoBO, Optional ByVal IcSincronizando As Boolean = False)
        ' Single-object delete in its own RequiresNew transaction. It uses the same
        ' close-then-reopen order as the list version.
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                LogPrecoProdutoBO.DefinirBDados(Me.BDados)
                LogPrecoProdutoBO._excluir()
                ' Skipped when _excluir throws, in which case disposing the scope rolls the delete
                ' back.
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Every operation name is checked by the Select below, and the result is true for the five
    ''' names listed there.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim Result As Boolean = False

        ' Resolved through BDados before the Select runs, which is why each public caller opens
        ' the connection before calling this. An exception raised while fetching the user
        ' propagates to the caller.
        Dim oUsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        ' The names are matched exactly and are case-sensitive under default Option Compare
        ' Binary. For example, "consultar" in lowercase falls to Case Else.
        Select Case dsMetodo
            Case "Consultar"
                Result = True
            Case "Incluir"
                Result = True
            Case "Alterar"
                Result = True
            Case "Excluir"
                Result = True
            Case "Imprimir"
                Result = True
            Case Else
                ' Any name not listed above is rejected with an exception rather than a False
                ' result, so the False branches in the callers are reached only through this
                ' method's return value.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return Result
    End Function

    '' '' '' BP_DISABLE_METHODS_CUSTOM_BEGIN




    '' '' '' BP_DISABLE_METHODS_CUSTOM_END

End Class
