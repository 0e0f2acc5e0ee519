''' <summary>
''' Business layer for cash-register receipt records: it checks the logged-in user's permission,
''' then reads rows through the data-access object supplied by FabricaDeDados and maps them into
''' RecebimentoPorCaixaBO objects, or passes objects to their own save, insert, update and delete
''' methods. Every object it creates or passes on is bound to this class's single BancoDeDados.
''' Public methods open and close that connection around each call. The Friend methods _consultar
''' and _obter instead use whatever connection the caller has already opened. Batch Salvar and
''' Excluir check permission first, then reopen the connection inside a new TransactionScope so the
''' batch commits or rolls back as one.
''' </summary>
Public Class RecebimentoPorCaixaBP


#Region "Propriedades"

    '---------------------------------------------------------------------------------------
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Conexao com o banco de dados
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            ' Shared by every business object this class creates or rebinds, so they all work on
            ' the connection that the public methods open and close.
            Return _BDados
        End Get
    End Property

    ' Usuario logado ao sistema
    '---------------------------------------------------------------------------------------
    Private _usuarioVO As Comum.UsuarioVO
    ''' <summary>
    ''' usuario logado do sistema necessário para validar as permissões
    ''' </summary>
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            ' Passed with BDados to Contexto._obterUsuario on each permission check.
            Return _usuarioVO
        End Get
    End Property

#End Region

#Region "Eventos"

    Public Event AndamentoRecebimentoPorCaixa(ByVal DsAndamento As String)

#End Region

#Region "Construtor"

    '---------------------------------------------------------------------------------------
    Public Sub New()
        ' Callers must either name the module or pass a BancoDeDados; constructing with neither
        ' always fails with this exception.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe RecebimentoPorCaixaBP sem informar o módulo do Sistema")
    End Sub

    ' Construtor com parâmetro
    '---------------------------------------------------------------------------------------
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, _
                    ByRef UsuarioVO As Comum.UsuarioVO)
        ' Each listed module gets a BancoDeDados built for that same module, so the Select only
        ' forwards the value; a module value not listed here leaves BDados as Nothing.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Aplicacao
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Aplicacao)
            Case Comum.Enumerador.ModuloSistema.Bancario
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Bancario)
            Case Comum.Enumerador.ModuloSistema.Orcamento
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Orcamento)
            Case Comum.Enumerador.ModuloSistema.CaixaDiario
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CaixaDiario)
            Case Comum.Enumerador.ModuloSistema.CadastroCompleto
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CadastroCompleto)
            Case Comum.Enumerador.ModuloSistema.ValorWeb
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorWeb)
            Case Comum.Enumerador.ModuloSistema.ValorWebCaixaDiario
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorWebCaixaDiario)
            Case Comum.Enumerador.ModuloSistema.QuiosqueExpress
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.QuiosqueExpress)
            Case Comum.Enumerador.ModuloSistema.ValorWebFilho
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorWebFilho)
            Case Comum.Enumerador.ModuloSistema.Simanut
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Simanut)
            Case Comum.Enumerador.ModuloSistema.Grafica
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Grafica)
        End Select

        Me._usuarioVO = UsuarioVO
    End Sub

    ' Construtor --> Recebe BDados
    '---------------------------------------------------------------------------------------

    ''' <summary>
    ''' Construtor com parâmetro - Não abre conexão com o banco de dados
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, _
                    ByRef UsuarioVO As Comum.UsuarioVO)
        ' No new BancoDeDados is built here: the instance works on the caller's connection, which
        ' lets _consultar and _obter run inside an operation the caller has already opened.
        Me._BDados = BDados

        Me._usuarioVO = UsuarioVO
    End Sub

#End Region

#Region " Consultar "

    ''' <summary>
    ''' Zero filters are passed through unchanged; the data-access _consultar decides which rows
    ''' they select. Returns an empty list, not Nothing, when no row comes back.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoLancamentoCaixaGeral As Integer = 0, Optional ByVal NoRecebimento As Integer = 0) As List(Of RecebimentoPorCaixaBO)
        ' A new data-access object is requested from FabricaDeDados on every call; none is kept in
        ' a field.
        Dim RecebimentoPorCaixaDAL As IRecebimentoPorCaixaDAL = FabricaDeDados.FabricarRecebimentoPorCaixaDAL
        Dim Cursor As System.Data.Common.DbDataReader = Nothing
        Dim ListaRecebimentoPorCaixa As New List(Of RecebimentoPorCaixaBO)

        Try
            ' Opened before the permission check, whose user lookup receives this same BDados.
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader stays open while rows are mapped and is closed in Finally, on success or
            ' failure.
            Cursor = RecebimentoPorCaixaDAL._consultar(Me.BDados, CdPessoaUsuaria, NoLancamentoCaixaGeral, NoRecebimento)

            While Cursor.Read
                ' Each row gets its own business object, bound to this class's BDados.
                Dim RecebimentoPorCaixaBO As New RecebimentoPorCaixaBO(Me.BDados)

                With RecebimentoPorCaixaBO
                ' Every column is tested for DBNull before assignment, so a null never reaches a
                ' typed property; nulls become 0, False or Nothing. For example, a row with a null
                ' No_Recebimento yields NoRecebimento = 0 instead of an invalid cast.
                If Cursor.Item("Cd_PessoaUsuaria") IsNot System.DBNull.Value Then
                    .CdPessoaUsuaria = Cursor.Item("Cd_PessoaUsuaria")
                Else
                    .CdPessoaUsuaria = 0
                End If
                If Cursor.Item("Ic_Sincronizado") IsNot System.DBNull.Value Then
                    .IcSincronizado = Cursor.Item("Ic_Sincronizado")
                Else
                    .IcSincronizado = False
                End If
                If Cursor.Item("No_LancamentoCaixaGeral") IsNot System.DBNull.Value Then
                    .NoLancamentoCaixaGeral = Cursor.Item("No_LancamentoCaixaGeral")
                Else
                    .NoLancamentoCaixaGeral = 0
                End If
                If Cursor.Item("No_Recebimento") IsNot System.DBNull.Value Then
                    .NoRecebimento = Cursor.Item("No_Recebimento")
                Else
                    .NoRecebimento = 0
                End If
                ' NoCheckSum is the only one of the five columns whose null maps to Nothing rather
                ' than 0 or False.
                If Cursor.Item("No_CheckSum") IsNot System.DBNull.Value Then
                    .NoCheckSum = Cursor.Item("No_CheckSum")
                Else
                    .NoCheckSum = Nothing
                End If
            End With


                ListaRecebimentoPorCaixa.Add(RecebimentoPorCaixaBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs whether mapping finished or threw, including when the permission check threw,
            ' so this method does not leave its connection open.
            Me.BDados.FecharConexao()
            If Cursor IsNot Nothing Then Cursor.Close()
        End Try

        Return ListaRecebimentoPorCaixa
    End Function

#End Region

#Region " Obter "

    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef NoLancamentoCaixaGeral As Integer, ByRef NoRecebimento As Integer) As RecebimentoPorCaixaBO
        ' An Integer compared with Nothing is compared with 0, so only a call with all three keys
        ' at 0 is rejected. For example, (0, 12, 0) passes on to the data-access _obter. The check
        ' runs before the connection is opened, so a rejected call never touches the database.
        If CdPessoaUsuaria = Nothing And NoLancamentoCaixaGeral = Nothing And NoRecebimento = Nothing Then
            Throw New Exception("Erro na consulta da RecebimentoPorCaixa, não foi informado o código para pesquisa")
        End If

        Dim RecebimentoPorCaixaDAL As IRecebimentoPorCaixaDAL = FabricaDeDados.FabricarRecebimentoPorCaixaDAL
        Dim Cursor As System.Data.Common.DbDataReader = Nothing
        Dim RecebimentoPorCaixaBO As RecebimentoPorCaixaBO = Nothing

        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Cursor = RecebimentoPorCaixaDAL._obter(Me.BDados, CdPessoaUsuaria, NoLancamentoCaixaGeral, NoRecebimento)

            ' Only the first row is read and any further rows are ignored. With no row, the method
            ' returns Nothing rather than throwing.
            If Cursor.Read Then
                RecebimentoPorCaixaBO = New RecebimentoPorCaixaBO(Me.BDados)
            
            With RecebimentoPorCaixaBO
                ' Same DBNull mapping as Consultar: 0, False or Nothing for null columns.
                If Cursor.Item("Cd_PessoaUsuaria") IsNot System.DBNull.Value Then
                    .CdPessoaUsuaria = Cursor.Item("Cd_PessoaUsuaria")
                Else
                    .CdPessoaUsuaria = 0
                End If
                If Cursor.Item("Ic_Sincronizado") IsNot System.DBNull.Value Then
                    .IcSincronizado = Cursor.Item("Ic_Sincronizado")
                Else
                    .IcSincronizado = False
                End If
                If Cursor.Item("No_LancamentoCaixaGeral") IsNot System.DBNull.Value Then
                    .NoLancamentoCaixaGeral = Cursor.Item("No_LancamentoCaixaGeral")
                Else
                    .NoLancamentoCaixaGeral = 0
                End If
                If Cursor.Item("No_Recebimento") IsNot System.DBNull.Value Then
                    .NoRecebimento = Cursor.Item("No_Recebimento")
                Else
                    .NoRecebimento = 0
                End If
                If Cursor.Item("No_CheckSum") IsNot System.DBNull.Value Then
                    .NoCheckSum = Cursor.Item("No_CheckSum")
                Else
                    .NoCheckSum = Nothing
                End If
            End With

            
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Cursor IsNot Nothing Then Cursor.Close()
        End Try

        Return RecebimentoPorCaixaBO
    End Function

#End Region

#Region " _Consultar "

    ''' <summary>
    ''' Friend variant of Consultar for code that already holds an open BDados, for example one
    ''' shared through the Friend constructor. It neither opens nor closes the connection, so the
    ''' caller must have opened it first.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoLancamentoCaixaGeral As Integer = 0, Optional ByVal NoRecebimento As Integer = 0) As List(Of RecebimentoPorCaixaBO)
        Dim RecebimentoPorCaixaDAL As IRecebimentoPorCaixaDAL = FabricaDeDados.FabricarRecebimentoPorCaixaDAL
        Dim Cursor As System.Data.Common.DbDataReader = Nothing
        Dim ListaRecebimentoPorCaixa As New List(Of RecebimentoPorCaixaBO)

        Try
            ' The permission check still runs, and its user lookup uses the caller's connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Cursor = RecebimentoPorCaixaDAL._consultar(Me.BDados, CdPessoaUsuaria, NoLancamentoCaixaGeral, NoRecebimento)

            While Cursor.Read
                Dim RecebimentoPorCaixaBO As New RecebimentoPorCaixaBO(Me.BDados)

                With RecebimentoPorCaixaBO
                ' Same per-column DBNull mapping as Consultar.
                If Cursor.Item("Cd_PessoaUsuaria") IsNot System.DBNull.Value Then
                    .CdPessoaUsuaria = Cursor.Item("Cd_PessoaUsuaria")
                Else
                    .CdPessoaUsuaria = 0
                End If
                If Cursor.Item("Ic_Sincronizado") IsNot System.DBNull.Value Then
                    .IcSincronizado = Cursor.Item("Ic_Sincronizado")
                Else
                    .IcSincronizado = False
                End If
                If Cursor.Item("No_LancamentoCaixaGeral") IsNot System.DBNull.Value Then
                    .NoLancamentoCaixaGeral = Cursor.Item("No_LancamentoCaixaGeral")
                Else
                    .NoLancamentoCaixaGeral = 0
                End If
                If Cursor.Item("No_Recebimento") IsNot System.DBNull.Value Then
                    .NoRecebimento = Cursor.Item("No_Recebimento")
                Else
                    .NoRecebimento = 0
                End If
                If Cursor.Item("No_CheckSum") IsNot System.DBNull.Value Then
                    .NoCheckSum = Cursor.Item("No_CheckSum")
                Else
                    .NoCheckSum = Nothing
                End If
            End With


                ListaRecebimentoPorCaixa.Add(RecebimentoPorCaixaBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is released; the connection stays as the caller left it.
            If Cursor IsNot Nothing Then Cursor.Close()
        End Try

        Return ListaRecebimentoPorCaixa
    End Function

#End Region

#Region " _Obter "

    ''' <summary>
    ''' Same key rule and single-row behaviour as Obter, but on the caller's already open
    ''' connection, which is left open afterwards.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef NoLancamentoCaixaGeral As Integer, ByRef NoRecebimento As Integer) As RecebimentoPorCaixaBO
        If CdPessoaUsuaria = Nothing And NoLancamentoCaixaGeral = Nothing And NoRecebimento = Nothing Then
            Throw New Exception("Erro na consulta da RecebimentoPorCaixa, não foi informado o código para pesquisa")
        End If

        Dim RecebimentoPorCaixaDAL As IRecebimentoPorCaixaDAL = FabricaDeDados.FabricarRecebimentoPorCaixaDAL
        Dim Cursor As System.Data.Common.DbDataReader = Nothing
        Dim RecebimentoPorCaixaBO As RecebimentoPorCaixaBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Cursor = RecebimentoPorCaixaDAL._obter(Me.BDados, CdPessoaUsuaria, NoLancamentoCaixaGeral, NoRecebimento)

            ' With no matching row, Nothing is returned.
            If Cursor.Read Then
                RecebimentoPorCaixaBO = New RecebimentoPorCaixaBO(Me.BDados)
            
            With RecebimentoPorCaixaBO
                If Cursor.Item("Cd_PessoaUsuaria") IsNot System.DBNull.Value Then
                    .CdPessoaUsuaria = Cursor.Item("Cd_PessoaUsuaria")
                Else
                    .CdPessoaUsuaria = 0
                End If
                If Cursor.Item("Ic_Sincronizado") IsNot System.DBNull.Value Then
                    .IcSincronizado = Cursor.Item("Ic_Sincronizado")
                Else
                    .IcSincronizado = False
                End If
                If Cursor.Item("No_LancamentoCaixaGeral") IsNot System.DBNull.Value Then
                    .NoLancamentoCaixaGeral = Cursor.Item("No_LancamentoCaixaGeral")
                Else
                    .NoLancamentoCaixaGeral = 0
                End If
                If Cursor.Item("No_Recebimento") IsNot System.DBNull.Value Then
                    .NoRecebimento = Cursor.Item("No_Recebimento")
                Else
                    .NoRecebimento = 0
                End If
                If Cursor.Item("No_CheckSum") IsNot System.DBNull.Value Then
                    .NoCheckSum = Cursor.Item("No_CheckSum")
                Else
                    .NoCheckSum = Nothing
                End If
            End With

            
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Cursor IsNot Nothing Then Cursor.Close()
        End Try

        Return RecebimentoPorCaixaBO
    End Function

#End Region

#Region " Salvar "

    ''' <summary>
    ''' Saves only the items flagged FoiAtualizado, all inside one new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef RecebimentoPorCaixaBO As List(Of RecebimentoPorCaixaBO))
        Try
            ' This connection serves only the permission check and is closed again before the
            ' transaction scope is created.
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closing here means the connection used for saving is opened below, after the scope
            ' exists.
            Me.BDados.FecharConexao()

            ' RequiresNew starts a fresh transaction even when the caller is already inside one,
            ' so this batch commits or rolls back on its own.
            Using scope As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                For Each item In RecebimentoPorCaixaBO
                    ' Unchanged items are skipped. For example, in a list of three where only the
                    ' second was updated, _salvar is called once. Each saved item is first rebound
                    ' to this BDados.
                    If item.FoiAtualizado Then
                        item.DefinirBDados(Me.BDados)
                        item._salvar()
                    End If
                Next

                ' Reached only if every _salvar returned normally. If any throws, the scope is
                ' disposed without Complete and the transaction rolls back, including items
                ' already saved earlier in the loop.
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection opened inside the scope, or the permission-check connection if
            ' the check threw.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list overload, the item is saved without checking FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef RecebimentoPorCaixaBO As RecebimentoPorCaixaBO)
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()

            ' Even a single save runs in its own RequiresNew transaction, so it is not joined to
            ' any transaction the caller holds.
            Using scope As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                RecebimentoPorCaixaBO.DefinirBDados(Me.BDados)

                RecebimentoPorCaixaBO._salvar()

                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region " Novo "

    Public Function Novo() As RecebimentoPorCaixaBO
        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Finally runs after this Return, so the connection is already closed when the caller
            ' receives the new object bound to BDados.
            Return New RecebimentoPorCaixaBO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

#End Region

#Region " Incluir "

    Public Function Incluir(ByRef RecebimentoPorCaixa As RecebimentoPorCaixaBO) As Integer
        Try
            ' ''''''''''''''''''
            ' Verifica se usuário tem permissão para incluir (Método sendo chamado)
            ' ''''''''''''''''''
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' ''''''''''''''''''
            ' Chamada ao Método da Classe RecebimentoPorCaixaBO
            ' ''''''''''''''''''
            RecebimentoPorCaixa.DefinirBDados(Me.BDados)

            ' Returns the Integer produced by _incluir unchanged. No TransactionScope is created;
            ' the insert runs on the connection opened for the permission check.
            Return RecebimentoPorCaixa._incluir

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

#End Region

#Region " Alterar "

    Public Sub Alterar(ByRef RecebimentoPorCaixa As RecebimentoPorCaixaBO)
        Try
            ' ''''''''''''''''''
            ' Verifica se usuário tem permissão para Alterar (Método sendo chamado)
            ' ''''''''''''''''''
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' ''''''''''''''''''
            ' Chamada ao Método da Classe RecebimentoPorCaixaBO
            ' ''''''''''''''''''
            RecebimentoPorCaixa.DefinirBDados(Me.BDados)
            ' Runs the update directly on the connection opened above, without a TransactionScope.
            RecebimentoPorCaixa._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region " Excluir "

    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, inside one new transaction.
    ''' </summary>
    Public Sub Excluir(ByRef RecebimentoPorCaixaBO As List(Of RecebimentoPorCaixaBO), Optional IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using scope As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                For Each o In RecebimentoPorCaixaBO
                    o.DefinirBDados(Me.BDados)
                    ' If any _excluir throws, Complete is never reached and earlier deletions from
                    ' this loop roll back with the scope.
                    o._excluir()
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
    ''' Single-item delete with the same sequence as the list overload: permission check, close,
    ''' then reopen inside a RequiresNew scope.
    ''' </summary>
    Public Sub Excluir(ByRef RecebimentoPorCaixaBO As RecebimentoPorCaixaBO, Optional IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using scope As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                RecebimentoPorCaixaBO.DefinirBDados(Me.BDados)

                RecebimentoPorCaixaBO._excluir()

                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region " Acesso Permitido "


    ''' <summary>
    ''' O usuário tem permissao para acessar o código nesse módulo
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        ' Starts False, but every listed case sets True, so each of the five listed names yields
        ' True.
        Dim Permitido As Boolean = False
        ' Callers open BDados before calling this method, and the user lookup receives that same
        ' BDados.
        Dim usuarioLogado As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        ' Names are matched as written, including "Impremir"; within this class, callers pass only
        ' Consultar, Incluir, Alterar and Excluir.
        Select Case dsMetodo
            Case "Consultar"
                Permitido = True
            Case "Incluir"
                Permitido = True
            Case "Alterar"
                Permitido = True
            Case "Excluir"
                Permitido = True
            Case "Impremir"
                Permitido = True
            Case Else
                ' An unrecognised name throws instead of returning False, so the caller gets this
                ' message from inside the permission check rather than from its own Not branch.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return Permitido
    End Function


#End Region

End Class
