' Supplies the create, read, update and delete operations for FechamentoCartaoBandeiraBO, together
' with the constructors and the BDados and usuarioVO state they share. Public methods open the
' BDados connection and run _acessoPermitido for the matching action name. They then either read
' DbDataReader rows into BOs, or bind a BO to BDados with DefinirBDados before calling its
' _salvar, _incluir, _alterar or _excluir. Batch saves and deletes reopen the connection inside a
' new TransactionScope so that all rows commit or roll back together. The Friend methods
' _consultar and _obter do the same reads without opening or closing the connection.
Imports BriviLio.Valor.Comum.Enumerador

Partial Public Class FechamentoCartaoBandeiraBP


#Region "Variáveis da Classe"
    ''' <summary>
    ''' Connection wrapper shared by every method here and handed to each BO that is built or saved,
    ''' so the BOs work on this instance's connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Caller identity that _acessoPermitido passes to Contexto to load the user.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

#End Region

#Region "Construtores"

    ''' <summary>
    ''' Always throws, so an instance can only be built from a module value or from an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()

        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe FechamentoCartaoBandeiraBP sem informar o módulo do Sistema")

    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the chosen module with an empty second argument. A module value
    ''' not listed in the Select leaves _BDados as Nothing, while the user is still stored below.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)

        Select Case NoModuloSistema


            Case Comum.Enumerador.ModuloSistema.Controlador
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Controlador, "")

            Case Comum.Enumerador.ModuloSistema.CTe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTe, "")

            Case Comum.Enumerador.ModuloSistema.Desktop
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Desktop, "")

            Case Comum.Enumerador.ModuloSistema.NFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFe, "")

            Case Comum.Enumerador.ModuloSistema.NFCe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFCe, "")

            Case Comum.Enumerador.ModuloSistema.MDFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MDFe, "")

            Case Comum.Enumerador.ModuloSistema.DFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DFe, "")

            Case Comum.Enumerador.ModuloSistema.CRM
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CRM, "")

            Case Comum.Enumerador.ModuloSistema.Servicos
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Servicos, "")

            Case Comum.Enumerador.ModuloSistema.Web
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Web, "")

            Case Comum.Enumerador.ModuloSistema.Tablet
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Tablet, "")

        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses the caller's BancoDeDados instead of creating one, so both objects work on the same
    ''' connection; Friend limits this constructor to the same assembly.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)

        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Propriedades públicas"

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

#Region "Métodos públicos"
    ''' <summary>
    ''' The filter codes go straight to the DAL, including the default 0 for any code left out; what
    ''' 0 selects is decided by the DAL query. The connection is opened here and closed in Finally,
    ''' unlike in _consultar.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdBandeiraCartao As Int32 = 0, Optional ByVal CdFechamentoCartao As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0) As List(Of FechamentoCartaoBandeiraBO)
        Dim DAO As IFechamentoCartaoBandeiraDAL = FabricaDeDados.FabricarFechamentoCartaoBandeiraDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim Lista As New List(Of FechamentoCartaoBandeiraBO)
        Try
            ' Opened before the permission check because _acessoPermitido loads the user through
            ' BDados.
            Me.BDados.AbrirConexao()

            'verifica se o usuario tem permissao para consultar
            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = DAO._consultar(Me.BDados, CdBandeiraCartao, CdFechamentoCartao, CdPessoaUsuaria)

            ' Each row maps to a new BO bound to BDados, with null columns turned into 0 or False.
            ' This public read does not fill NmBandeiraCartao, while _consultar and _obter do.
            Do While dr.Read
                Dim _FechamentoCartaoBandeiraBO As New FechamentoCartaoBandeiraBO(Me.BDados)
                With _FechamentoCartaoBandeiraBO
                    If dr.Item("Cd_BandeiraCartao") IsNot DBNull.Value Then
                        .CdBandeiraCartao = CInt(dr.Item("Cd_BandeiraCartao"))
                    Else
                        .CdBandeiraCartao = 0
                    End If
                    If dr.Item("Cd_FechamentoCartao") IsNot DBNull.Value Then
                        .CdFechamentoCartao = CInt(dr.Item("Cd_FechamentoCartao"))
                    Else
                        .CdFechamentoCartao = 0
                    End If
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    ' A null sync flag reads as False, the same as a stored False.
                    If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(dr.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If dr.Item("Vl_Venda") IsNot DBNull.Value Then
                        .VlVenda = CDec(dr.Item("Vl_Venda"))
                    Else
                        .VlVenda = 0
                    End If
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                Lista.Add(_FechamentoCartaoBandeiraBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return Lista
    End Function

    ''' <summary>
    ''' Returns a single BO built from the first row the DAL yields, or Nothing when there is no
    ''' row; any further rows are ignored.
    ''' </summary>
    Public Function Obter(ByRef CdBandeiraCartao As Int32, ByRef CdFechamentoCartao As Int32, ByRef CdPessoaUsuaria As Int32) As FechamentoCartaoBandeiraBO

        ' At least one code must be non-zero. For example (0, 5, 0) passes, while (0, 0, 0) throws
        ' before any connection is opened.
        If (CdBandeiraCartao = 0 And CdFechamentoCartao = 0 And CdPessoaUsuaria = 0) Then

            Throw New Exception("Erro na consulta da FechamentoCartaoBandeira, não foi informado o código para pesquisa")

        End If

        Dim DAO As IFechamentoCartaoBandeiraDAL = FabricaDeDados.FabricarFechamentoCartaoBandeiraDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim _FechamentoCartaoBandeiraBO As FechamentoCartaoBandeiraBO = Nothing
        Try
            Me.BDados.AbrirConexao()

            'verifica se o usuario tem permissao para consultar
            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = DAO._obter(Me.BDados, CdBandeiraCartao, CdFechamentoCartao, CdPessoaUsuaria)
            If dr.Read Then
                ' The BO is created only when a row exists, which is how a Nothing result signals
                ' that nothing was found.
                _FechamentoCartaoBandeiraBO = New FechamentoCartaoBandeiraBO(Me.BDados)
                With _FechamentoCartaoBandeiraBO
                    If dr.Item("Cd_BandeiraCartao") IsNot DBNull.Value Then
                        .CdBandeiraCartao = CInt(dr.Item("Cd_BandeiraCartao"))
                    Else
                        .CdBandeiraCartao = 0
                    End If
                    If dr.Item("Cd_FechamentoCartao") IsNot DBNull.Value Then
                        .CdFechamentoCartao = CInt(dr.Item("Cd_FechamentoCartao"))
                    Else
                        .CdFechamentoCartao = 0
                    End If
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(dr.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If dr.Item("Vl_Venda") IsNot DBNull.Value Then
                        .VlVenda = CDec(dr.Item("Vl_Venda"))
                    Else
                        .VlVenda = 0
                    End If
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If


        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return _FechamentoCartaoBandeiraBO
    End Function

    ''' <summary>
    ''' Saves only the BOs whose FoiAtualizado is set and skips unchanged ones; an empty list
    ''' completes a transaction with no writes.
    ''' </summary>
    Public Sub Salvar(ByRef FechamentoCartaoBandeiraBO As List(Of FechamentoCartaoBandeiraBO))
        Try
            Me.BDados.AbrirConexao()

            'verifica se o usuario tem permissao para alterar ou inserir 
            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection used for the check is closed before the scope starts. It is then
            ' reopened while the new ambient transaction is active, which is when ADO.NET
            ' connections enlist in it.
            Me.BDados.FecharConexao()

            ' RequiresNew starts a transaction separate from any ambient one the caller has, so
            ' these writes commit or roll back on their own.
            Using t As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each oFechamentoCartaoBandeiraBO As FechamentoCartaoBandeiraBO In FechamentoCartaoBandeiraBO
                    If oFechamentoCartaoBandeiraBO.FoiAtualizado Then
                        ' Each BO is bound to this connection before _salvar so that its write
                        ' runs inside the scope's transaction.
                        oFechamentoCartaoBandeiraBO.DefinirBDados(Me.BDados)
                        oFechamentoCartaoBandeiraBO._salvar()
                    End If

                Next

                ' Complete is reached only when every save succeeded. An exception skips it, and
                ' disposing the scope at End Using then rolls all the writes back.
                t.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope has been disposed, and also closes the connection left open
            ' when the permission check throws.
            Me.BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Same flow as the list overload, for one BO, but it saves whether or not FoiAtualizado is
    ''' set.
    ''' </summary>
    Public Sub Salvar(ByRef FechamentoCartaoBandeiraBO As FechamentoCartaoBandeiraBO)
        Try
            Me.BDados.AbrirConexao()

            'verifica se o usuario tem permissao para alterar ou inserir 
            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()

            Using t As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                FechamentoCartaoBandeiraBO.DefinirBDados(Me.BDados)
                FechamentoCartaoBandeiraBO._salvar()

                t.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Requires the Alterar permission, not Incluir, and returns an empty BO bound to BDados. The
    ''' connection is closed by Finally before the caller receives the BO.
    ''' </summary>
    Public Function Novo() As FechamentoCartaoBandeiraBO
        Try
            Me.BDados.AbrirConexao()

            'verifica se o usuario tem permissao para alterar ou inserir 
            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New FechamentoCartaoBandeiraBO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Runs without a TransactionScope, on the connection opened here, and returns whatever Int32
    ''' _incluir returns.
    ''' </summary>
    Public Function Incluir(ByRef FechamentoCartaoBandeira As FechamentoCartaoBandeiraBO) As Int32
        Try
            Me.BDados.AbrirConexao()

            'verifica se o usuario tem permissao para incluir 
            If Me._acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            FechamentoCartaoBandeira.DefinirBDados(Me.BDados)

            Return FechamentoCartaoBandeira._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Like Incluir, uses no TransactionScope: _alterar runs directly on the connection opened
    ''' here.
    ''' </summary>
    Public Sub Alterar(ByRef FechamentoCartaoBandeira As FechamentoCartaoBandeiraBO)
        Try
            Me.BDados.AbrirConexao()

            'verifica se o usuario tem permissao para alterar
            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            FechamentoCartaoBandeira.DefinirBDados(Me.BDados)

            FechamentoCartaoBandeira._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every BO in the list, with no FoiAtualizado filter, inside one new transaction, so a
    ''' failure on any item rolls back the deletes made before it.
    ''' </summary>
    Public Sub Excluir(ByRef FechamentoCartaoBandeiraBO As List(Of FechamentoCartaoBandeiraBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            'verifica se o usuario tem permissao para excluir
            If Me._acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using t As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each _FechamentoCartaoBandeiraBO As FechamentoCartaoBandeiraBO In FechamentoCartaoBandeiraBO
                    _FechamentoCartaoBandeiraBO.DefinirBDados(Me.BDados)
                    _FechamentoCartaoBandeiraBO._excluir()
                Next

                t.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item delete, still inside its own RequiresNew scope, with the connection reopened
    ''' inside it as in the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef FechamentoCartaoBandeiraBO As FechamentoCartaoBandeiraBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            'verifica se o usuario tem permissao para excluir
            If Me._acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using t As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                FechamentoCartaoBandeiraBO.DefinirBDados(Me.BDados)
                FechamentoCartaoBandeiraBO._excluir()

                t.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Métodos internos"

    ''' <summary>
    ''' For callers that have already opened BDados: it checks permission and reads, but neither
    ''' opens nor closes the connection and only closes its own reader. Unlike public Consultar, it
    ''' also maps the brand name.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdBandeiraCartao As Int32 = 0, Optional ByVal CdFechamentoCartao As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0) As List(Of FechamentoCartaoBandeiraBO)
        Dim DAO As IFechamentoCartaoBandeiraDAL = FabricaDeDados.FabricarFechamentoCartaoBandeiraDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim Lista As New List(Of FechamentoCartaoBandeiraBO)
        Try
            'verifica se o usuario tem permissao para consultar
            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Because the connection is not opened here, BDados must already be open when this
            ' runs, both for this read and for the user lookup in the permission check.
            dr = DAO._consultar(Me.BDados, CdBandeiraCartao, CdFechamentoCartao, CdPessoaUsuaria)

            Do While dr.Read
                Dim _FechamentoCartaoBandeiraBO As New FechamentoCartaoBandeiraBO(Me.BDados)
                With _FechamentoCartaoBandeiraBO
                    If dr.Item("Cd_BandeiraCartao") IsNot DBNull.Value Then
                        .CdBandeiraCartao = CInt(dr.Item("Cd_BandeiraCartao"))
                    Else
                        .CdBandeiraCartao = 0
                    End If
                    If dr.Item("Cd_FechamentoCartao") IsNot DBNull.Value Then
                        .CdFechamentoCartao = CInt(dr.Item("Cd_FechamentoCartao"))
                    Else
                        .CdFechamentoCartao = 0
                    End If
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(dr.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If dr.Item("Vl_Venda") IsNot DBNull.Value Then
                        .VlVenda = CDec(dr.Item("Vl_Venda"))
                    Else
                        .VlVenda = 0
                    End If
                    If dr.Item("Nm_BandeiraCartao") IsNot DBNull.Value Then
                        .NmBandeiraCartao = CStr(dr.Item("Nm_BandeiraCartao"))
                    Else
                        .NmBandeiraCartao = String.Empty
                    End If
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                Lista.Add(_FechamentoCartaoBandeiraBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return Lista
    End Function

    ''' <summary>
    ''' Version of Obter that leaves the connection alone, with the same all-zero guard and
    ''' single-row result, and it also fills the brand name.
    ''' </summary>
    Friend Function _obter(ByRef CdBandeiraCartao As Int32, ByRef CdFechamentoCartao As Int32, ByRef CdPessoaUsuaria As Int32) As FechamentoCartaoBandeiraBO

        ' The guard runs before the permission check, so an all-zero call fails without touching
        ' the database.
        If (CdBandeiraCartao = 0 And CdFechamentoCartao = 0 And CdPessoaUsuaria = 0) Then

            Throw New Exception("Erro na consulta da FechamentoCartaoBandeira, não foi informado o código para pesquisa")

        End If

        Dim DAO As IFechamentoCartaoBandeiraDAL = FabricaDeDados.FabricarFechamentoCartaoBandeiraDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim _FechamentoCartaoBandeiraBO As FechamentoCartaoBandeiraBO = Nothing
        Try
            'verifica se o usuario tem permissao para consultar
            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = DAO._obter(Me.BDados, CdBandeiraCartao, CdFechamentoCartao, CdPessoaUsuaria)
            If dr.Read Then
                _FechamentoCartaoBandeiraBO = New FechamentoCartaoBandeiraBO(Me.BDados)
                With _FechamentoCartaoBandeiraBO
                    If dr.Item("Cd_BandeiraCartao") IsNot DBNull.Value Then
                        .CdBandeiraCartao = CInt(dr.Item("Cd_BandeiraCartao"))
                    Else
                        .CdBandeiraCartao = 0
                    End If
                    If dr.Item("Cd_FechamentoCartao") IsNot DBNull.Value Then
                        .CdFechamentoCartao = CInt(dr.Item("Cd_FechamentoCartao"))
                    Else
                        .CdFechamentoCartao = 0
                    End If
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(dr.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If dr.Item("Vl_Venda") IsNot DBNull.Value Then
                        .VlVenda = CDec(dr.Item("Vl_Venda"))
                    Else
                        .VlVenda = 0
                    End If
                    If dr.Item("Nm_BandeiraCartao") IsNot DBNull.Value Then
                        .NmBandeiraCartao = CStr(dr.Item("Nm_BandeiraCartao"))
                    Else
                        .NmBandeiraCartao = String.Empty
                    End If
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return _FechamentoCartaoBandeiraBO
    End Function

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Loads the user from Contexto through BDados, so the connection must already be open. Each of
    ''' the five action names Consultar, Incluir, Alterar, Excluir and Imprimir returns True, and
    ''' any other name throws instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim acesso As Boolean = False
        Dim oUsuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        Select Case dsMetodo
            Case "Consultar"
                acesso = True
            Case "Incluir"
                acesso = True
            Case "Alterar"
                acesso = True
            Case "Excluir"
                acesso = True
            Case "Imprimir"
                acesso = True
            Case Else
                ' Reached by any action name outside the five cases, including a name that differs
                ' only in letter case under the default binary string comparison, such as
                ' "consultar".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", (dsMetodo & " procure o suporte técnico")))
        End Select

        Return acesso
    End Function

#End Region

End Class
