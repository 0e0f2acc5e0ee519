''' <summary>
''' Service layer for carrier product records: it checks a permission name, calls the data-access
''' object from FabricaDeDados, and maps the reader rows it returns into ProdutoTransportadorBO
''' objects. Public methods open and close the shared BancoDeDados connection themselves. The Friend
''' _consultar and _obter rely on connection state the caller already set up, usually through the
''' Friend constructor that takes an existing BancoDeDados. Writes are handed to the business
''' objects after DefinirBDados binds them to this connection. Both Salvar overloads and both
''' Excluir overloads run inside a new TransactionScope, while Incluir and Alterar do not, and every
''' data method calls _acessoPermitido before it reads or writes.
''' </summary>
Public Class ProdutoTransportadorBP
    ''' <summary>
    ''' Connection wrapper shared by every query and write in this class and passed to each business
    ''' object through its constructor or DefinirBDados. It stays Nothing when the public
    ''' constructor receives a module it has no case for.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Identity of the calling user, handed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO


    ''' <summary>
    ''' Always throws, so an instance can only be built by naming a system module or by passing in
    ''' an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ProdutoTransportadorBP sem informar o módulo do Sistema")
    End Sub

    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        ' Each of the ten handled modules gets a BancoDeDados for that same module. There is no
        ' Case Else, so any other value leaves _BDados as Nothing, and the first AbrirConexao call
        ' then fails on a null reference.
        Select Case NoModuloSistema
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Compras
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Compras, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Vendas
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Vendas, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Servicos
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Servicos, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Financeiro
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Producao
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Producao, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.PDV
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.PDV, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.DistribuicaoDFe
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.DistribuicaoDFe, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.SincronizadorDFe
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.SincronizadorDFe, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.PDV_Servidor
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.PDV_Servidor, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.PDV_Terminal
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.PDV_Terminal, "")
        End Select
        ' Set whichever module branch ran, including when no branch matched.
        Me._usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Shares a caller's BancoDeDados instead of creating one, so this service uses the same
    ''' connection and can join a transaction the caller already started. It pairs with _consultar
    ''' and _obter, which never open or close the connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Propriedade que retorna a instacia de conexao com o banco de dados
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    ''' <summary>
    ''' Propriedade que retorna o usuário do serviço
    ''' </summary>
    Public ReadOnly Property usuarioVO As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property


    ''' <summary>
    ''' For Integer, Nothing means 0, so the two integer filters default to 0 and the three strings
    ''' default to empty. All five go to the DAL unchanged, and the DAL decides how they filter.
    ''' Returns an empty list when no row matches.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdProdutoTransportador As Integer = Nothing, Optional ByVal DsEan13 As String = "", Optional ByVal DsNCM As String = "", Optional ByVal NmProdutoTransportador As String = "", Optional ByVal NoTipo As Integer = Nothing) As List(Of ProdutoTransportadorBO)
        Dim dao As IProdutoTransportadorDAL = FabricaDeDados.FabricarProdutoTransportadorDAL()
        Dim reader As Common.DbDataReader = Nothing
        Dim ProdutoTransportadorBO As ProdutoTransportadorBO
        Dim lista As New List(Of ProdutoTransportadorBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through this same BancoDeDados.
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The DAL gets this service's BancoDeDados, so the query runs on the connection just
            ' opened.
            reader = dao._consultar(Me.BDados, CdProdutoTransportador, DsEan13, DsNCM, NmProdutoTransportador, NoTipo)


            ' Each row becomes a new BO bound to this connection. NULL integer columns become 0
            ' and NULL text columns become String.Empty, so a row with No_Tipo and Ds_Tipo both
            ' NULL yields NoTipo = 0 and DsTipo = "", the same as a stored 0 and an empty string.
            While reader.Read()
                ProdutoTransportadorBO = New ProdutoTransportadorBO(Me.BDados)
                With ProdutoTransportadorBO
                    If reader("Cd_ProdutoTransportador") IsNot DBNull.Value Then
                        .CdProdutoTransportador = CInt(reader("Cd_ProdutoTransportador"))
                    Else
                        .CdProdutoTransportador = Nothing
                    End If
                    If reader("Ds_Ean13") IsNot DBNull.Value Then
                        .DsEan13 = CStr(reader("Ds_Ean13"))
                    Else
                        .DsEan13 = String.Empty
                    End If
                    If reader("Ds_NCM") IsNot DBNull.Value Then
                        .DsNCM = CStr(reader("Ds_NCM"))
                    Else
                        .DsNCM = String.Empty
                    End If
                    If reader("Nm_ProdutoTransportador") IsNot DBNull.Value Then
                        .NmProdutoTransportador = CStr(reader("Nm_ProdutoTransportador"))
                    Else
                        .NmProdutoTransportador = String.Empty
                    End If
                    If reader("No_Tipo") IsNot DBNull.Value Then
                        .NoTipo = CInt(reader("No_Tipo"))
                    Else
                        .NoTipo = Nothing
                    End If
                    If reader("Ds_Tipo") IsNot DBNull.Value Then
                        .DsTipo = CStr(reader("Ds_Tipo"))
                    Else
                        .DsTipo = String.Empty
                    End If
                    If reader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(reader("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With

                ' Rows are appended in the order the reader returns them; no sorting happens here.
                lista.Add(ProdutoTransportadorBO)
            End While
        Catch erro As Exception
            Throw erro
        Finally
            ' Runs on success and on failure, so the connection is released even when the
            ' permission check or a CInt/CStr conversion throws.
            Me.BDados.FecharConexao()
            If Not (reader Is Nothing) Then reader.Close()
        End Try
        Return lista
    End Function

    ''' <summary>
    ''' Returns Nothing when the key matches no row.
    ''' </summary>
    Public Function Obter(ByRef CdProdutoTransportador As Integer) As ProdutoTransportadorBO

        ' Comparing an Integer with Nothing tests for 0, so Obter(0) throws before any connection
        ' is opened, while a nonzero key with no match returns Nothing.
        If CdProdutoTransportador = Nothing Then
            Throw New Exception("Erro na consulta da ProdutoTransportador, não foi informado o código para pesquisa")
        End If

        Dim dao As IProdutoTransportadorDAL = FabricaDeDados.FabricarProdutoTransportadorDAL()
        Dim reader As Common.DbDataReader
        Dim ProdutoTransportadorBO As ProdutoTransportadorBO = Nothing

        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The same DAL instance type as Consultar, but keyed only by the code.
            reader = dao._obter(Me.BDados, CdProdutoTransportador)

            ' Read is called once, so any extra rows the DAL returns are ignored. The column
            ' mapping is the same as in Consultar.
            If reader.Read() Then
                ProdutoTransportadorBO = New ProdutoTransportadorBO(Me.BDados)
                With ProdutoTransportadorBO

                    If reader("Cd_ProdutoTransportador") IsNot DBNull.Value Then
                        .CdProdutoTransportador = CInt(reader("Cd_ProdutoTransportador"))
                    Else
                        .CdProdutoTransportador = Nothing
                    End If
                    If reader("Ds_Ean13") IsNot DBNull.Value Then
                        .DsEan13 = CStr(reader("Ds_Ean13"))
                    Else
                        .DsEan13 = String.Empty
                    End If
                    If reader("Ds_NCM") IsNot DBNull.Value Then
                        .DsNCM = CStr(reader("Ds_NCM"))
                    Else
                        .DsNCM = String.Empty
                    End If
                    If reader("Nm_ProdutoTransportador") IsNot DBNull.Value Then
                        .NmProdutoTransportador = CStr(reader("Nm_ProdutoTransportador"))
                    Else
                        .NmProdutoTransportador = String.Empty
                    End If
                    If reader("No_Tipo") IsNot DBNull.Value Then
                        .NoTipo = CInt(reader("No_Tipo"))
                    Else
                        .NoTipo = Nothing
                    End If
                    If reader("Ds_Tipo") IsNot DBNull.Value Then
                        .DsTipo = CStr(reader("Ds_Tipo"))
                    Else
                        .DsTipo = String.Empty
                    End If
                    If reader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(reader("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
            End If
        Catch erro As Exception
            Throw erro
        Finally
            Me.BDados.FecharConexao()
            If Not (reader Is Nothing) Then reader.Close()
        End Try

        Return ProdutoTransportadorBO
    End Function
    '
    ' O Proximo método não abre a conexão com BD e não controla transações ele deve ser chamada por outros serviço para permitir que este serviço se conecte a um BD existente em seu serviço e
    ' participe de uma trasação inicializara em seu serviços
    '
    Friend Function _consultar(Optional ByVal CdProdutoTransportador As Integer = Nothing, Optional ByVal DsEan13 As String = "", Optional ByVal DsNCM As String = "", Optional ByVal NmProdutoTransportador As String = "", Optional ByVal NoTipo As Integer = Nothing) As List(Of ProdutoTransportadorBO)

        ' The permission check still runs here and loads the user through the caller's
        ' BancoDeDados, so that connection must already be usable.
        Dim dao As IProdutoTransportadorDAL = FabricaDeDados.FabricarProdutoTransportadorDAL()
        Dim reader As Common.DbDataReader = Nothing
        Dim ProdutoTransportadorBO As ProdutoTransportadorBO
        Dim lista As New List(Of ProdutoTransportadorBO)

        Try


            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            reader = dao._consultar(Me.BDados, CdProdutoTransportador, DsEan13, DsNCM, NmProdutoTransportador, NoTipo)

            While reader.Read()
                ProdutoTransportadorBO = New ProdutoTransportadorBO(Me.BDados)
                With ProdutoTransportadorBO
                    If reader("Cd_ProdutoTransportador") IsNot DBNull.Value Then
                        .CdProdutoTransportador = CInt(reader("Cd_ProdutoTransportador"))
                    Else
                        .CdProdutoTransportador = Nothing
                    End If
                    If reader("Ds_Ean13") IsNot DBNull.Value Then
                        .DsEan13 = CStr(reader("Ds_Ean13"))
                    Else
                        .DsEan13 = String.Empty
                    End If
                    If reader("Ds_NCM") IsNot DBNull.Value Then
                        .DsNCM = CStr(reader("Ds_NCM"))
                    Else
                        .DsNCM = String.Empty
                    End If
                    If reader("Nm_ProdutoTransportador") IsNot DBNull.Value Then
                        .NmProdutoTransportador = CStr(reader("Nm_ProdutoTransportador"))
                    Else
                        .NmProdutoTransportador = String.Empty
                    End If
                    If reader("No_Tipo") IsNot DBNull.Value Then
                        .NoTipo = CInt(reader("No_Tipo"))
                    Else
                        .NoTipo = Nothing
                    End If
                    If reader("Ds_Tipo") IsNot DBNull.Value Then
                        .DsTipo = CStr(reader("Ds_Tipo"))
                    Else
                        .DsTipo = String.Empty
                    End If
                    If reader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(reader("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With

                lista.Add(ProdutoTransportadorBO)
            End While
        Catch erro As Exception
            Throw erro
        Finally
            ' Only the reader is closed, which leaves the connection as the caller had it.
            If Not (reader Is Nothing) Then reader.Close()
        End Try
        Return lista
    End Function
    '
    ' O Proximo método não abre a conexão com BD e não controla transações ele deve ser chamada por outros serviço para permitir que este serviço se conecte a um BD existente em seu serviço e
    ' participe de uma trasação inicializara em seu serviços
    '
    Friend Function _obter(ByRef CdProdutoTransportador As Integer) As ProdutoTransportadorBO

        ' Same 0 check as Obter: a key of 0 throws before the DAL is reached.
        If CdProdutoTransportador = Nothing Then
            Throw New Exception("Erro na consulta da ProdutoTransportador, não foi informado o código para pesquisa")
        End If

        Dim dao As IProdutoTransportadorDAL = FabricaDeDados.FabricarProdutoTransportadorDAL()
        Dim reader As Common.DbDataReader
        Dim ProdutoTransportadorBO As ProdutoTransportadorBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            reader = dao._obter(Me.BDados, CdProdutoTransportador)


            ' Maps at most one row, as Obter does, and returns Nothing when the reader is empty.
            If reader.Read() Then
                ProdutoTransportadorBO = New ProdutoTransportadorBO(Me.BDados)
                With ProdutoTransportadorBO
                    If reader("Cd_ProdutoTransportador") IsNot DBNull.Value Then
                        .CdProdutoTransportador = CInt(reader("Cd_ProdutoTransportador"))
                    Else
                        .CdProdutoTransportador = Nothing
                    End If
                    If reader("Ds_Ean13") IsNot DBNull.Value Then
                        .DsEan13 = CStr(reader("Ds_Ean13"))
                    Else
                        .DsEan13 = String.Empty
                    End If
                    If reader("Ds_NCM") IsNot DBNull.Value Then
                        .DsNCM = CStr(reader("Ds_NCM"))
                    Else
                        .DsNCM = String.Empty
                    End If
                    If reader("Nm_ProdutoTransportador") IsNot DBNull.Value Then
                        .NmProdutoTransportador = CStr(reader("Nm_ProdutoTransportador"))
                    Else
                        .NmProdutoTransportador = String.Empty
                    End If
                    If reader("No_Tipo") IsNot DBNull.Value Then
                        .NoTipo = CInt(reader("No_Tipo"))
                    Else
                        .NoTipo = Nothing
                    End If
                    If reader("Ds_Tipo") IsNot DBNull.Value Then
                        .DsTipo = CStr(reader("Ds_Tipo"))
                    Else
                        .DsTipo = String.Empty
                    End If
                    If reader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(reader("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
            End If
        Catch erro As Exception
            Throw erro
        Finally
            If Not (reader Is Nothing) Then reader.Close()
        End Try

        Return ProdutoTransportadorBO
    End Function

    ''' <summary>
    ''' Writes only the changed items of the list, all in one new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef ProdutoTransportadorBO As List(Of ProdutoTransportadorBO))
        Try
            ' Opened only for the permission check and then closed, so the connection can be
            ' reopened inside the TransactionScope below and its writes belong to that
            ' transaction.
            Me.BDados.AbrirConexao
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao
            ' RequiresNew starts a transaction independent of any ambient one, so this save
            ' commits or rolls back on its own even when the calling code already has a
            ' transaction.
            Using tx As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                For Each cadaProdutoTransportadorBO As ProdutoTransportadorBO In ProdutoTransportadorBO
                    ' Items whose FoiAtualizado returns False are skipped, so an unchanged list
                    ' makes no writes but still completes an empty transaction.
                    If cadaProdutoTransportadorBO.FoiAtualizado() Then
                        ' Rebinding just before _salvar makes each item write through the
                        ' connection opened inside the scope, not the one it was loaded with.
                        cadaProdutoTransportadorBO.DefinirBDados(Me.BDados)
                        cadaProdutoTransportadorBO._salvar()
                    End If
                Next

                ' Reached only if every _salvar returned. When one throws, Complete is skipped and
                ' disposing the scope rolls back all items already saved in this call.
                tx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection opened inside the scope. If the permission check threw, it
            ' closes the one opened for that check instead.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item version of the list Salvar with the same open, check, close, reopen order. Here
    ''' the item is saved without asking FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef ProdutoTransportadorBO As ProdutoTransportadorBO)
        Try
            Me.BDados.AbrirConexao
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao
            Using tx As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                ProdutoTransportadorBO.DefinirBDados(Me.BDados)
                ProdutoTransportadorBO._salvar()

                tx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Gated by the Alterar permission. The new BO is bound to BDados, and Finally closes the
    ''' connection after the return value is built, so the object comes back attached to a closed
    ''' connection that Incluir or Salvar reopen.
    ''' </summary>
    Public Function Novo() As ProdutoTransportadorBO
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New ProdutoTransportadorBO(Me.BDados)
        Catch erro As Exception
            Throw erro
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' Returns the Integer produced by _incluir. No TransactionScope is created, so the insert runs
    ''' in whatever transaction context, if any, surrounds the call.
    ''' </summary>
    Public Function Incluir(ByRef ProdutoTransportador As ProdutoTransportadorBO) As Integer
        Try

            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' Binds the object to this service's connection even if it was created with another
            ' BancoDeDados.
            ProdutoTransportador.DefinirBDados(Me.BDados)
            Return ProdutoTransportador._incluir()
        Catch erro As Exception
            Throw erro
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Like Incluir, this opens no TransactionScope of its own. An exception from _alterar passes
    ''' to the caller after Finally closes the connection.
    ''' </summary>
    Public Sub Alterar(ByRef ProdutoTransportador As ProdutoTransportadorBO)
        Try

            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ProdutoTransportador.DefinirBDados(Me.BDados)
            ProdutoTransportador._alterar()
        Catch erro As Exception
            Throw erro
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list, changed or not, inside one new transaction. If any _excluir
    ''' throws, Complete is skipped and the deletions already made in this call are rolled back.
    ''' </summary>
    Public Sub Excluir(ByRef ProdutoTransportadorBO As List(Of ProdutoTransportadorBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao
            Using tx As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                For Each cadaProdutoTransportadorBO As ProdutoTransportadorBO In ProdutoTransportadorBO
                    ' Rebinds each item to the connection opened inside the scope before it
                    ' deletes itself.
                    cadaProdutoTransportadorBO.DefinirBDados(Me.BDados)
                    cadaProdutoTransportadorBO._excluir()
                Next

                tx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item delete with the same permission check, close and reopen-inside-scope order as
    ''' the list version.
    ''' </summary>
    Public Sub Excluir(ByRef ProdutoTransportadorBO As ProdutoTransportadorBO, Optional ByVal IcSincronizando As Boolean = False)
        Try

            Me.BDados.AbrirConexao
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao
            Using tx As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                ProdutoTransportadorBO.DefinirBDados(Me.BDados)
                ProdutoTransportadorBO._excluir()

                tx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    Public Event AndamentoProdutoTransportador(ByVal DsAndamento As String)
    ''' <summary>
    ''' Loads the user through Contexto._obterUsuario with the current BDados, so the connection
    ''' must be usable when this runs. Public callers open it first; the Friend methods rely on
    ''' their caller having done so.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim acessoPermitido As Boolean = False
        Dim usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, Me.BDados)

        ' Each of the five known method names returns True, so a caller's own permission error
        ' fires only if this ever returns False. Any other name, such as a misspelt "Consultr",
        ' throws ErroGenericoException here instead.
        Select Case dsMetodo

            Case "Consultar"
                acessoPermitido = True
            Case "Incluir"
                acessoPermitido = True
            Case "Alterar"
                acessoPermitido = True
            Case "Excluir"
                acessoPermitido = True
            Case "Imprimir"
                acessoPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return acessoPermitido

    End Function

End Class
