' Gives the business layer for card-administrator EDI records: it checks the user's permission,
' reads rows through the data-access object from FabricaDeDados, and maps each reader row into an
' AdministradoraCartaoEDIBO. Writes go to the business object's own _salvar, _incluir, _alterar
' and _excluir, after DefinirBDados hands it this class's BancoDeDados. Salvar and Excluir wrap
' that work in a new TransactionScope. Public methods open and close the connection around their
' work, while the Friend _consultar and _obter expect the caller to have it open already.
' ObterAdministradoraCartaoEDI pulls the list from a lazily built controller-side counterpart and
' saves each entry locally.
Imports BriviLio.Valor.Comum
Imports System.Data.Common
Imports System.Transactions
Public Class AdministradoraCartaoEDIBP
    ''' <summary>
    ''' Database handle chosen by the constructor. Every method opens and closes the connection
    ''' through it, and every business object built or saved here receives this same instance.
    ''' </summary>
    Dim _BDados As BancoDeDados
    ''' <summary>
    ''' User whose identity _acessoPermitido passes to Contexto._obterUsuario on each permission
    ''' check.
    ''' </summary>
    Dim _usuarioVO As Comum.UsuarioVO
    Public Event AndamentoAdministradoraCartaoEDI(ByVal DsAndamento As String)
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Implementação das camadas apresentação e negocio
    ' devera ser chamada nas classes controller apenas depois de verificar se o usuário tem acesso ao modulo
    Dim _usuarioControladorVO As Comum.UsuarioVO
    ''' <summary>
    ''' Cached controller-side object created on first use by bc() and reused afterwards.
    ''' </summary>
    Dim _AdministradoraCartaoEDIBP As Controlador.AdministradoraCartaoEDIBP

    Sub New()
        ' Always throws, so no instance can exist without a module and therefore a BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe AdministradoraCartaoEDIBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each of the ten listed modules gets a BancoDeDados for that same module. Any other value
    ''' matches no case and leaves _BDados as Nothing. The parameters are ByRef but are only read.
    ''' </summary>
    Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)

        Select Case NoModuloSistema

            Case Enumerador.ModuloSistema.CONTABILIDADE : _BDados = New BancoDeDados(Enumerador.ModuloSistema.CONTABILIDADE)
            Case Enumerador.ModuloSistema.ESTOQUE : _BDados = New BancoDeDados(Enumerador.ModuloSistema.ESTOQUE)
            Case Enumerador.ModuloSistema.FATURAMENTO : _BDados = New BancoDeDados(Enumerador.ModuloSistema.FATURAMENTO)
            Case Enumerador.ModuloSistema.SERVICO : _BDados = New BancoDeDados(Enumerador.ModuloSistema.SERVICO)
            Case Enumerador.ModuloSistema.CONTROLE_INTERNO : _BDados = New BancoDeDados(Enumerador.ModuloSistema.CONTROLE_INTERNO)
            Case Enumerador.ModuloSistema.INTEGRACAO : _BDados = New BancoDeDados(Enumerador.ModuloSistema.INTEGRACAO)
            Case Enumerador.ModuloSistema.FINANCEIRO : _BDados = New BancoDeDados(Enumerador.ModuloSistema.FINANCEIRO)
            Case Enumerador.ModuloSistema.ADMINISTRADOR : _BDados = New BancoDeDados(Enumerador.ModuloSistema.ADMINISTRADOR)
            Case Enumerador.ModuloSistema.PATRIMONIO : _BDados = New BancoDeDados(Enumerador.ModuloSistema.PATRIMONIO)
            Case Enumerador.ModuloSistema.FISCAL : _BDados = New BancoDeDados(Enumerador.ModuloSistema.FISCAL)

        End Select

        ' The user is stored whatever module was given; it is used later only for permission
        ' checks.
        _usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados supplied by another class in the assembly, so this object works on the
    ''' caller's connection object instead of creating its own.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#Region "Commom"

    ''' <summary>
    ''' Returns one business object per reader row, or an empty list when no row matches. The
    ''' defaults 0 and "" are passed unchanged to the data-access layer. Each object is bound to
    ''' BDados, so later saves through it use the same database handle.
    ''' </summary>
    Public Function Consultar(Optional CdAdministradoraCartaoEDI As Int32 = 0, Optional NmAdministradoraCartaoEDI As String = "") As List(Of AdministradoraCartaoEDIBO)

        Dim AdministradoraCartaoEDIDAL As IAdministradoraCartaoEDIDAL = FabricaDeDados.FabricarAdministradoraCartaoEDIDAL
        Dim dtrAdministradoraCartaoEDI As DbDataReader = Nothing
        Dim AdministradoraCartaoEDIBO As New List(Of AdministradoraCartaoEDIBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through Contexto._obterUsuario using BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dtrAdministradoraCartaoEDI = AdministradoraCartaoEDIDAL._consultar(BDados, CdAdministradoraCartaoEDI, NmAdministradoraCartaoEDI)
            While dtrAdministradoraCartaoEDI.Read()
                Dim resultado As New AdministradoraCartaoEDIBO(BDados)
                With resultado
                    ' Each column is tested for DBNull before assignment. Null code and checksum
                    ' become 0, a null flag becomes False, and a null name becomes an empty
                    ' string, so no property is ever left holding DBNull.
                    If dtrAdministradoraCartaoEDI("Cd_AdministradoraCartaoEDI") IsNot DBNull.Value Then
                        .CdAdministradoraCartaoEDI = dtrAdministradoraCartaoEDI("Cd_AdministradoraCartaoEDI")
                    Else
                        .CdAdministradoraCartaoEDI = 0
                    End If
                    If dtrAdministradoraCartaoEDI("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dtrAdministradoraCartaoEDI("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If dtrAdministradoraCartaoEDI("Nm_AdministradoraCartaoEDI") IsNot DBNull.Value Then
                        .NmAdministradoraCartaoEDI = dtrAdministradoraCartaoEDI("Nm_AdministradoraCartaoEDI")
                    Else
                        .NmAdministradoraCartaoEDI = String.Empty
                    End If
                    If dtrAdministradoraCartaoEDI("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dtrAdministradoraCartaoEDI("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                AdministradoraCartaoEDIBO.Add(resultado)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success, on a denied permission and on a data error alike, closing the
            ' connection first and then the reader if one was obtained.
            BDados.FecharConexao()
            If dtrAdministradoraCartaoEDI IsNot Nothing Then dtrAdministradoraCartaoEDI.Close()
        End Try

        Return AdministradoraCartaoEDIBO
    End Function

    ''' <summary>
    ''' A code of 0 is rejected before any connection is opened. With a nonzero code that matches
    ''' nothing, the result is Nothing rather than an exception.
    ''' </summary>
    Public Function Obter(ByRef CdAdministradoraCartaoEDI As Int32) As AdministradoraCartaoEDIBO


        If CdAdministradoraCartaoEDI = 0 Then
            Throw New Exception("Erro na consulta da AdministradoraCartaoEDI, não foi informado o código para pesquisa")
        End If
        Dim AdministradoraCartaoEDIDAL As IAdministradoraCartaoEDIDAL = FabricaDeDados.FabricarAdministradoraCartaoEDIDAL
        Dim dtrAdministradoraCartaoEDI As DbDataReader
        Dim resultado As AdministradoraCartaoEDIBO = Nothing
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dtrAdministradoraCartaoEDI = AdministradoraCartaoEDIDAL._obter(BDados, CdAdministradoraCartaoEDI)
            ' Only the first row is read. Any further rows returned for the code are ignored.
            If (dtrAdministradoraCartaoEDI.Read()) Then
                resultado = New AdministradoraCartaoEDIBO(BDados)
                With resultado
                    If dtrAdministradoraCartaoEDI("Cd_AdministradoraCartaoEDI") IsNot DBNull.Value Then
                        .CdAdministradoraCartaoEDI = dtrAdministradoraCartaoEDI("Cd_AdministradoraCartaoEDI")
                    Else
                        .CdAdministradoraCartaoEDI = 0
                    End If
                    If dtrAdministradoraCartaoEDI("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dtrAdministradoraCartaoEDI("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If dtrAdministradoraCartaoEDI("Nm_AdministradoraCartaoEDI") IsNot DBNull.Value Then
                        .NmAdministradoraCartaoEDI = dtrAdministradoraCartaoEDI("Nm_AdministradoraCartaoEDI")
                    Else
                        .NmAdministradoraCartaoEDI = String.Empty
                    End If
                    If dtrAdministradoraCartaoEDI("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dtrAdministradoraCartaoEDI("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If dtrAdministradoraCartaoEDI IsNot Nothing Then dtrAdministradoraCartaoEDI.Close()
        End Try

        Return resultado
    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes the connection. The caller must
    ''' already have BDados open, both for the permission lookup and for the query, and the
    ''' connection stays open afterwards.
    ''' </summary>
    Friend Function _consultar(Optional CdAdministradoraCartaoEDI As Int32 = 0, Optional NmAdministradoraCartaoEDI As String = "") As List(Of AdministradoraCartaoEDIBO)

        Dim AdministradoraCartaoEDIDAL As IAdministradoraCartaoEDIDAL = FabricaDeDados.FabricarAdministradoraCartaoEDIDAL
        Dim dtrAdministradoraCartaoEDI As DbDataReader = Nothing
        Dim AdministradoraCartaoEDIBO As New List(Of AdministradoraCartaoEDIBO)
        Try


            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dtrAdministradoraCartaoEDI = AdministradoraCartaoEDIDAL._consultar(BDados, CdAdministradoraCartaoEDI, NmAdministradoraCartaoEDI)
            While dtrAdministradoraCartaoEDI.Read()
                Dim resultado As New AdministradoraCartaoEDIBO(BDados)
                With resultado
                    If dtrAdministradoraCartaoEDI("Cd_AdministradoraCartaoEDI") IsNot DBNull.Value Then
                        .CdAdministradoraCartaoEDI = dtrAdministradoraCartaoEDI("Cd_AdministradoraCartaoEDI")
                    Else
                        .CdAdministradoraCartaoEDI = 0
                    End If
                    If dtrAdministradoraCartaoEDI("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dtrAdministradoraCartaoEDI("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If dtrAdministradoraCartaoEDI("Nm_AdministradoraCartaoEDI") IsNot DBNull.Value Then
                        .NmAdministradoraCartaoEDI = dtrAdministradoraCartaoEDI("Nm_AdministradoraCartaoEDI")
                    Else
                        .NmAdministradoraCartaoEDI = String.Empty
                    End If
                    If dtrAdministradoraCartaoEDI("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dtrAdministradoraCartaoEDI("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                AdministradoraCartaoEDIBO.Add(resultado)
            End While

        Catch ex As Exception
            Throw ex
        Finally

            ' Only the reader is closed here; the connection belongs to the caller.
            If dtrAdministradoraCartaoEDI IsNot Nothing Then dtrAdministradoraCartaoEDI.Close()
        End Try

        Return AdministradoraCartaoEDIBO
    End Function

    ''' <summary>
    ''' Connection-free counterpart of Obter. It keeps the same zero-code rejection and
    ''' Nothing-when-missing result, but relies on an already open BDados.
    ''' </summary>
    Friend Function _obter(ByRef CdAdministradoraCartaoEDI As Int32) As AdministradoraCartaoEDIBO


        If CdAdministradoraCartaoEDI = 0 Then
            Throw New Exception("Erro na consulta da AdministradoraCartaoEDI, não foi informado o código para pesquisa")
        End If
        Dim AdministradoraCartaoEDIDAL As IAdministradoraCartaoEDIDAL = FabricaDeDados.FabricarAdministradoraCartaoEDIDAL
        Dim dtrAdministradoraCartaoEDI As DbDataReader
        Dim resultado As AdministradoraCartaoEDIBO = Nothing
        Try


            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dtrAdministradoraCartaoEDI = AdministradoraCartaoEDIDAL._obter(BDados, CdAdministradoraCartaoEDI)
            If (dtrAdministradoraCartaoEDI.Read()) Then
                resultado = New AdministradoraCartaoEDIBO(BDados)
                With resultado
                    If dtrAdministradoraCartaoEDI("Cd_AdministradoraCartaoEDI") IsNot DBNull.Value Then
                        .CdAdministradoraCartaoEDI = dtrAdministradoraCartaoEDI("Cd_AdministradoraCartaoEDI")
                    Else
                        .CdAdministradoraCartaoEDI = 0
                    End If
                    If dtrAdministradoraCartaoEDI("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dtrAdministradoraCartaoEDI("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If dtrAdministradoraCartaoEDI("Nm_AdministradoraCartaoEDI") IsNot DBNull.Value Then
                        .NmAdministradoraCartaoEDI = dtrAdministradoraCartaoEDI("Nm_AdministradoraCartaoEDI")
                    Else
                        .NmAdministradoraCartaoEDI = String.Empty
                    End If
                    If dtrAdministradoraCartaoEDI("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dtrAdministradoraCartaoEDI("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally

            ' Only the reader is closed, so the caller's open connection survives.
            If dtrAdministradoraCartaoEDI IsNot Nothing Then dtrAdministradoraCartaoEDI.Close()
        End Try

        Return resultado
    End Function

    ''' <summary>
    ''' The permission check runs on its own short-lived connection, which is closed again. The
    ''' connection is then reopened inside a RequiresNew scope, so the saves run in a fresh
    ''' transaction independent of any ambient one the caller holds.
    ''' </summary>
    Public Sub Salvar(ByRef AdministradoraCartaoEDIBO As List(Of AdministradoraCartaoEDIBO))
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each AdministradoraCartao In AdministradoraCartaoEDIBO
                    ' Only objects flagged by FoiAtualizado are written. With an empty list or no
                    ' changed items, the scope completes with nothing saved.
                    If AdministradoraCartao.FoiAtualizado Then
                        ' Rebinding each item to this BDados makes every _salvar use the
                        ' connection opened inside the scope.
                        AdministradoraCartao.DefinirBDados(BDados)
                        AdministradoraCartao._salvar()
                    End If
                Next

                ' Complete is reached only after every save succeeds. If any _salvar throws, the
                ' scope is disposed without Complete and all saves from this call roll back
                ' together.
                scope.Complete()
            End Using


        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-object form of Salvar. It uses the same permission check and close-then-reopen inside
    ''' a RequiresNew scope, but saves the object without checking FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef AdministradoraCartaoEDIBO As AdministradoraCartaoEDIBO)
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                AdministradoraCartaoEDIBO.DefinirBDados(BDados)
                AdministradoraCartaoEDIBO._salvar()

                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Requires "Incluir" permission. It returns an unsaved object bound to BDados, and the
    ''' connection is closed before returning, while the object keeps the handle for later calls.
    ''' </summary>
    Public Function Novo() As AdministradoraCartaoEDIBO
        Dim AdministradoraCartaoEDI As AdministradoraCartaoEDIBO
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            AdministradoraCartaoEDI = New AdministradoraCartaoEDIBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return AdministradoraCartaoEDI
    End Function

    ''' <summary>
    ''' Runs _incluir on the open connection without a TransactionScope and returns whatever
    ''' identifier _incluir produces.
    ''' </summary>
    Public Function Incluir(ByRef AdministradoraCartaoEDI As AdministradoraCartaoEDIBO) As Int32
        Dim NewID As Int32
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            AdministradoraCartaoEDI.DefinirBDados(BDados)
            NewID = AdministradoraCartaoEDI._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return NewID
    End Function

    ''' <summary>
    ''' Like Incluir, this runs without a TransactionScope. The object is rebound to BDados so
    ''' _alterar uses the connection opened here.
    ''' </summary>
    Public Sub Alterar(ByRef AdministradoraCartaoEDI As AdministradoraCartaoEDIBO)
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            AdministradoraCartaoEDI.DefinirBDados(BDados)
            AdministradoraCartaoEDI._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Every item in the list is deleted, changed or not, inside one RequiresNew scope. A failure
    ''' on any item rolls back the deletions already made in this call.
    ''' </summary>
    Public Sub Excluir(ByRef AdministradoraCartaoEDIBO As List(Of AdministradoraCartaoEDIBO), Optional IcSincronizando As Boolean = False)
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each AdministradoraCartaoEDI In AdministradoraCartaoEDIBO
                    AdministradoraCartaoEDI.DefinirBDados(BDados)
                    AdministradoraCartaoEDI._excluir()
                Next

                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object delete, using the same permission-then-scope sequence as the list form.
    ''' </summary>
    Public Sub Excluir(ByRef AdministradoraCartaoEDIBO As AdministradoraCartaoEDIBO, Optional IcSincronizando As Boolean = False)
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                AdministradoraCartaoEDIBO.DefinirBDados(BDados)
                AdministradoraCartaoEDIBO._excluir()

                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Retorna o usuário que deve ser usado para abrir conexão com o controlador 
    ''' Esse usuário não possui nome e senha. 
    ''' Ele nao é um usuário. É usado apenas para abrir uma conexão com o controlador(SQL BriviLioController)
    ''' O controlador é quem abre a conexão com o Banco de Dados BriviLioValor39(no SQL) usando o login e senha do usuario que veio das camadas acima
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function UsuarioControladorVO() As Comum.UsuarioVO
        ' Built lazily, so the system credentials are read only once per instance.
        If _usuarioControladorVO Is Nothing Then
            _usuarioControladorVO = New Comum.UsuarioVO
            ' o usuario do sistema é o usuario que tem acesso lógico ao banco de dados para uma conexão não autenticada 
            ' só tem acesso ao controlador brivilioController
            _usuarioControladorVO.NmUsuario = Constante.USUARIOSISTEMA
            _usuarioControladorVO.DsSenha = Constante.SENHAUSUARIOSISTEMA
            ' The controller name is fixed here, not taken from the caller's user.
            _usuarioControladorVO.NmControlador = "ServidorBriviLio38"
        End If

        Return _usuarioControladorVO
    End Function

    ''' <summary>
    ''' The controller-side object is built with the system user from UsuarioControladorVO, not with
    ''' _usuarioVO, and is created at most once per instance.
    ''' </summary>
    Public Function bc() As Controlador.AdministradoraCartaoEDIBP
        If _AdministradoraCartaoEDIBP Is Nothing Then
            _AdministradoraCartaoEDIBP = New Controlador.AdministradoraCartaoEDIBP(UsuarioControladorVO)
        End If
        Return _AdministradoraCartaoEDIBP
    End Function

#Region "Privados"
    ''' <summary>
    ''' Verifica se o usuário tme acesso ao modulo
    ''' Ela deve ser liberada em cada classe BP.
    ''' </summary>
    ''' <param name="dsMetodo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function _acessoPermitido(dsMetodo As String) As Boolean

        ' Contexto._obterUsuario reads through BDados, so every caller must open the connection
        ' before this call. The lookup runs before the method name is examined.
        Dim autorizado As Boolean = False
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo

            ' The five recognised method names all yield True, so the result depends only on
            ' dsMetodo.
            Case "Consultar" : autorizado = True
            Case "Incluir" : autorizado = True
            Case "Alterar" : autorizado = True
            Case "Excluir" : autorizado = True
            Case "Imprimir" : autorizado = True
            ' Any other method name throws instead of returning False. Callers therefore only ever
            ' see True back, or an exception.
            Case Else : Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

        Return autorizado
    End Function
#End Region

    ''' <summary>
    ''' Solicitação de usuário que as AdministradorasCartaoEDI passem a ser dinâmicas e 
    ''' venham do sistema para que o usuário possa manusear localmente no sistema
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ObterAdministradoraCartaoEDI()

        ' The initial empty list is replaced by the controller's result on the next call.
        Dim resultado As New List(Of Controlador.AdministradoraCartaoEDIBO)
        Try

            ' This local connection is the one the _salvar calls below use. The controller query
            ' goes through bc(), which uses its own system user.
            BDados.AbrirConexao()
            ' Requests the full list from the controller with zero and empty filters. How those
            ' values are interpreted is decided by the controller.
            resultado = bc.Consultar(0, "", 0)

            For Each administradora In resultado

                ' Each remote entry becomes a new local object. IdAdministradoraCartao becomes the
                ' local code and NmAdministradoraCartao becomes the local name, while
                ' IcSincronizado and NoCheckSum keep the object's defaults.
                Dim administradoraLocal As New AdministradoraCartaoEDIBO(BDados)
                With administradoraLocal

                    .CdAdministradoraCartaoEDI = administradora.IdAdministradoraCartao
                    .NmAdministradoraCartaoEDI = administradora.NmAdministradoraCartao
                    ' _salvar is called directly, with no permission check and no
                    ' TransactionScope. If one entry fails, the entries saved before it stay
                    ' saved, and the exception goes to the caller after the connection closes.
                    ._salvar()

                End With

            Next

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

End Class
