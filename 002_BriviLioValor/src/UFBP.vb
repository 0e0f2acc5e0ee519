' Reads and writes UF records through a data-access object from FabricaDeDados, turning each
' reader row into a UFBO and handing UFBO objects back to their own _salvar, _incluir, _alterar
' and _excluir methods. All methods share one BancoDeDados held in _BDados. It is either built
' from the module given to the constructor or passed in by the Friend constructor, and every UFBO
' created or saved here is bound to that same instance. Public methods open the connection, run
' _acessoPermitido and close the connection in Finally. The Friend _consultar and _obter skip
' opening and closing, so the caller must already have the connection open. Salvar and Excluir
' wrap their writes in a new TransactionScope and call Complete only after every item is
' processed.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.SerializeController
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum.Classes
Imports BriviLio.Valor.Controlador
Imports BriviLio.Valor.Controlador.VersaoEstruturaController


Public Class UFBP
#Region "Atributos"
    ''' <summary>
    ''' Connection wrapper used by every method and passed to each UFBO this class creates or saves.
    ''' It stays Nothing if the constructor receives a module that is not listed in its Select Case.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User handed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
#End Region
#Region "Construtores"

    ''' <summary>
    ''' Always throws, so an instance can only be made with a module and a user, or with an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw (New ContrutorBPSemModuloException("Chamada ao Construtor da Classe UFBP sem informar o módulo do Sistema"))
    End Sub

    ''' <summary>
    ''' Builds a new BancoDeDados for the given module, with an empty string as the second argument.
    ''' Each listed module maps to itself, so ModuloSistema.Farmacia produces a BancoDeDados for
    ''' ModuloSistema.Farmacia. A module missing from the list leaves _BDados as Nothing.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case ModuloSistema.Recepcao : _BDados = New BancoDeDados(ModuloSistema.Recepcao, "")
            Case ModuloSistema.Laboratorio : _BDados = New BancoDeDados(ModuloSistema.Laboratorio, "")
            Case ModuloSistema.Farmacia : _BDados = New BancoDeDados(ModuloSistema.Farmacia, "")
            Case ModuloSistema.Consultorio : _BDados = New BancoDeDados(ModuloSistema.Consultorio, "")
            Case ModuloSistema.Laudos : _BDados = New BancoDeDados(ModuloSistema.Laudos, "")
            Case ModuloSistema.IRPF : _BDados = New BancoDeDados(ModuloSistema.IRPF, "")
            Case ModuloSistema.RecepcaoContabil : _BDados = New BancoDeDados(ModuloSistema.RecepcaoContabil, "")
            Case ModuloSistema.GerenciaVeiculo : _BDados = New BancoDeDados(ModuloSistema.GerenciaVeiculo, "")
            Case ModuloSistema.RecepcaoPessoal : _BDados = New BancoDeDados(ModuloSistema.RecepcaoPessoal, "")
            Case ModuloSistema.ERP_Financeiro : _BDados = New BancoDeDados(ModuloSistema.ERP_Financeiro, "")
            Case ModuloSistema.ERP_FilaDeTrabalho : _BDados = New BancoDeDados(ModuloSistema.ERP_FilaDeTrabalho, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses the caller's BancoDeDados instead of creating one, so this object opens and closes
    ''' the same connection object the caller holds.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
#End Region
#Region "Propriedades"
    ''' <summary>
    ''' Every UFBO created here receives this value, and all AbrirConexao and FecharConexao calls in
    ''' the class go through it.
    ''' </summary>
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
#End Region
#Region "Métodos Compartilhados"

#End Region
#Region "Eventos"
    Public Event AndamentoUF(ByVal DsAndamento As String)

#End Region
#Region "Consultar"
    ''' <summary>
    ''' Opens the connection, checks the "Consultar" permission, asks the DAL for a reader filtered
    ''' by the four arguments and turns every row into a UFBO. A column that comes back as DBNull
    ''' becomes 0, String.Empty or False, so a row with a null Nm_UF gives NmUF = String.Empty
    ''' instead of a conversion error. When no rows match, the result is an empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdUF As Int32 = 0, _
                              Optional ByVal CdUfIBGE As Int32 = 0, _
                              Optional ByVal DsSiglaUF As String = "", _
                              Optional ByVal NmUF As String = "") As List(Of UFBO)


        Dim DAL As IUFDAL = FabricaDeDados.FabricarUFDAL
        Dim DR As Common.DbDataReader = Nothing
        Dim listaUFBO As New List(Of UFBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            DR = DAL._consultar(Me.BDados, CdUF, CdUfIBGE, DsSiglaUF, NmUF)
            Do While DR.Read
                ' Each UFBO is built with the shared BDados, so later calls on it use the same
                ' connection object as this class.
                Dim UFBO As New UFBO(Me.BDados)
                With UFBO

                    If Not DR.Item("Cd_UF") Is DBNull.Value Then
                        .CdUF = DR.Item("Cd_UF")
                    Else
                        .CdUF = 0
                    End If

                    If Not DR.Item("Cd_UfIBGE") Is DBNull.Value Then
                        .CdUfIBGE = DR.Item("Cd_UfIBGE")
                    Else
                        .CdUfIBGE = 0
                    End If

                    If Not DR.Item("Ds_PerfilPAF") Is DBNull.Value Then
                        .DsPerfilPAF = DR.Item("Ds_PerfilPAF")
                    Else
                        .DsPerfilPAF = String.Empty
                    End If

                    If Not DR.Item("Ds_SiglaUF") Is DBNull.Value Then
                        .DsSiglaUF = DR.Item("Ds_SiglaUF")
                    Else
                        .DsSiglaUF = String.Empty
                    End If

                    If Not DR.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = DR.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not DR.Item("Nm_UF") Is DBNull.Value Then
                        .NmUF = DR.Item("Nm_UF")
                    Else
                        .NmUF = String.Empty
                    End If

                    If Not DR.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = DR.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                listaUFBO.Add(UFBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on both success and failure, so the connection is closed even when the
            ' permission check or a column read throws.
            Me.BDados.FecharConexao()
            If Not DR Is Nothing Then DR.Close()
        End Try
        Return listaUFBO
    End Function

    ''' <summary>
    ''' Loads a single UF by its code. For an Int32, comparing with Nothing means comparing with
    ''' zero, so Obter(0) throws before any connection is opened. Only the first row the DAL returns
    ''' is read, and the method returns Nothing when there is no row. Fields get the same DBNull
    ''' defaults as in Consultar.
    ''' </summary>
    Public Function Obter(ByRef CdUF As Int32) As UFBO
        If CdUF = Nothing Then Throw New Exception("Erro na consulta da UF, não foi informado o código para pesquisa")

        Dim DAL As IUFDAL = FabricaDeDados.FabricarUFDAL
        Dim DR As Common.DbDataReader
        Dim UFBO As UFBO = Nothing
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            DR = DAL._obter(Me.BDados, CdUF)
            If DR.Read Then
                UFBO = New UFBO(Me.BDados)
                With UFBO

                    If Not DR.Item("Cd_UF") Is DBNull.Value Then
                        .CdUF = DR.Item("Cd_UF")
                    Else
                        .CdUF = 0
                    End If

                    If Not DR.Item("Cd_UfIBGE") Is DBNull.Value Then
                        .CdUfIBGE = DR.Item("Cd_UfIBGE")
                    Else
                        .CdUfIBGE = 0
                    End If

                    If Not DR.Item("Ds_PerfilPAF") Is DBNull.Value Then
                        .DsPerfilPAF = DR.Item("Ds_PerfilPAF")
                    Else
                        .DsPerfilPAF = String.Empty
                    End If

                    If Not DR.Item("Ds_SiglaUF") Is DBNull.Value Then
                        .DsSiglaUF = DR.Item("Ds_SiglaUF")
                    Else
                        .DsSiglaUF = String.Empty
                    End If

                    If Not DR.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = DR.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not DR.Item("Nm_UF") Is DBNull.Value Then
                        .NmUF = DR.Item("Nm_UF")
                    Else
                        .NmUF = String.Empty
                    End If
                    If Not DR.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = DR.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not DR Is Nothing Then DR.Close()
        End Try
        Return UFBO
    End Function

    ''' <summary>
    ''' Same mapping as Consultar but without AbrirConexao or FecharConexao. The caller must have
    ''' BDados open and remains responsible for closing it; only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdUF As Int32 = 0, _
                              Optional ByVal CdUfIBGE As Int32 = 0, _
                              Optional ByVal DsSiglaUF As String = "", _
                              Optional ByVal NmUF As String = "") As List(Of UFBO)


        Dim DAL As IUFDAL = FabricaDeDados.FabricarUFDAL
        Dim DR As Common.DbDataReader = Nothing
        Dim listaUFBO As New List(Of UFBO)
        Try
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            DR = DAL._consultar(Me.BDados, CdUF, CdUfIBGE, DsSiglaUF, NmUF)
            Do While DR.Read
                Dim UFBO As New UFBO(Me.BDados)
                With UFBO

                    If Not DR.Item("Cd_UF") Is DBNull.Value Then
                        .CdUF = DR.Item("Cd_UF")
                    Else
                        .CdUF = 0
                    End If

                    If Not DR.Item("Cd_UfIBGE") Is DBNull.Value Then
                        .CdUfIBGE = DR.Item("Cd_UfIBGE")
                    Else
                        .CdUfIBGE = 0
                    End If

                    If Not DR.Item("Ds_PerfilPAF") Is DBNull.Value Then
                        .DsPerfilPAF = DR.Item("Ds_PerfilPAF")
                    Else
                        .DsPerfilPAF = String.Empty
                    End If

                    If Not DR.Item("Ds_SiglaUF") Is DBNull.Value Then
                        .DsSiglaUF = DR.Item("Ds_SiglaUF")
                    Else
                        .DsSiglaUF = String.Empty
                    End If

                    If Not DR.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = DR.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not DR.Item("Nm_UF") Is DBNull.Value Then
                        .NmUF = DR.Item("Nm_UF")
                    Else
                        .NmUF = String.Empty
                    End If

                    If Not DR.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = DR.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                listaUFBO.Add(UFBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection is left in whatever state the caller put
            ' it.
            If Not DR Is Nothing Then DR.Close()
        End Try
        Return listaUFBO
    End Function

    ''' <summary>
    ''' Single-row counterpart of _consultar, with the same zero-code guard as Obter. It neither
    ''' opens nor closes BDados, so it depends on the caller's open connection.
    ''' </summary>
    Friend Function _obter(ByRef CdUF As Int32) As UFBO
        If CdUF = Nothing Then Throw New Exception("Erro na consulta da UF, não foi informado o código para pesquisa")

        Dim DAL As IUFDAL = FabricaDeDados.FabricarUFDAL
        Dim DR As Common.DbDataReader
        Dim UFBO As UFBO = Nothing
        Try
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            DR = DAL._obter(Me.BDados, CdUF)
            If DR.Read Then
                UFBO = New UFBO(Me.BDados)
                With UFBO

                    If Not DR.Item("Cd_UF") Is DBNull.Value Then
                        .CdUF = DR.Item("Cd_UF")
                    Else
                        .CdUF = 0
                    End If

                    If Not DR.Item("Cd_UfIBGE") Is DBNull.Value Then
                        .CdUfIBGE = DR.Item("Cd_UfIBGE")
                    Else
                        .CdUfIBGE = 0
                    End If

                    If Not DR.Item("Ds_PerfilPAF") Is DBNull.Value Then
                        .DsPerfilPAF = DR.Item("Ds_PerfilPAF")
                    Else
                        .DsPerfilPAF = String.Empty
                    End If

                    If Not DR.Item("Ds_SiglaUF") Is DBNull.Value Then
                        .DsSiglaUF = DR.Item("Ds_SiglaUF")
                    Else
                        .DsSiglaUF = String.Empty
                    End If

                    If Not DR.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = DR.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not DR.Item("Nm_UF") Is DBNull.Value Then
                        .NmUF = DR.Item("Nm_UF")
                    Else
                        .NmUF = String.Empty
                    End If
                    If Not DR.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = DR.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not DR Is Nothing Then DR.Close()
        End Try
        Return UFBO
    End Function
#End Region
#Region "Salvar"
    ''' <summary>
    ''' Writes each UFBO in the list whose FoiAtualizado is True and skips the rest. For example, in
    ''' a list of three where only the second changed, only that one reaches _salvar. The permission
    ''' check runs on its own short-lived connection, which is closed before the TransactionScope
    ''' starts. The connection is then reopened inside the scope, so the writes happen while the new
    ''' transaction is ambient.
    ''' </summary>
    Public Sub Salvar(ByRef UFBO As List(Of UFBO))
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            Me.BDados.FecharConexao()

            ' RequiresNew starts a fresh transaction even when the caller is already inside one,
            ' so these writes do not join an outer scope. If any _salvar throws, Complete is never
            ' reached, and disposing the scope rolls the transaction back.
            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                For Each varUFBO As UFBO In UFBO
                    If varUFBO.FoiAtualizado Then
                        ' Rebinds each item to this BDados, because an item may have been created
                        ' with a different instance.
                        varUFBO.DefinirBDados(Me.BDados)
                        varUFBO._salvar()
                    End If
                Next

                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection reopened inside the scope stays open until the scope is disposed, and
            ' is closed here on both success and failure.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object form of Salvar. Unlike the list form it does not test FoiAtualizado, so the
    ''' object always reaches _salvar, using the same close, reopen-in-scope and Complete order.
    ''' </summary>
    Public Sub Salvar(ByRef UFBO As UFBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            Me.BDados.FecharConexao()

            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                UFBO.DefinirBDados(Me.BDados)
                UFBO._salvar()

                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region "Novo"
    ''' <summary>
    ''' Checks the "Alterar" permission and returns an empty UFBO bound to this BDados; nothing is
    ''' written. The Finally block closes the connection after the return value has been built.
    ''' </summary>
    Public Function Novo() As UFBO
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            Return New UFBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
#End Region
#Region "Inserir"
    ''' <summary>
    ''' Checks "Incluir", binds UF to this BDados and returns the Int32 produced by UF._incluir.
    ''' Unlike Salvar and Excluir, no TransactionScope is created here, so the insert runs directly
    ''' on the connection opened by this method.
    ''' </summary>
    Public Function Incluir(ByRef UF As UFBO) As Int32
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            UF.DefinirBDados(Me.BDados)
            Return UF._incluir
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
#End Region
#Region "Alterar"
    ''' <summary>
    ''' Follows the same pattern as Incluir, but with the "Alterar" permission and no return value.
    ''' It also runs outside any TransactionScope created by this class.
    ''' </summary>
    Public Sub Alterar(ByRef UF As UFBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            UF.DefinirBDados(Me.BDados)
            UF._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region
#Region "Excluir"
    ''' <summary>
    ''' Deletes every UFBO in the list, with no FoiAtualizado filter, inside one RequiresNew scope.
    ''' An exception on any item skips Complete, so the scope is disposed without committing. An
    ''' empty list opens and completes the scope without deleting anything.
    ''' </summary>
    Public Sub Excluir(ByRef UFBO As List(Of UFBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            Me.BDados.FecharConexao()

            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each varUFBO As UFBO In UFBO
                    varUFBO.DefinirBDados(Me.BDados)
                    varUFBO._excluir()
                Next
                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object form of Excluir, following the same order as the list form: check permission,
    ''' close, reopen inside the scope, delete, then Complete.
    ''' </summary>
    Public Sub Excluir(ByRef UFBO As UFBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            Me.BDados.FecharConexao()

            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                UFBO.DefinirBDados(Me.BDados)
                UFBO._excluir()
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region
#Region "Métodos Privados"

#Region "AcessoPermitido"
    ''' <summary>
    ''' Fetches the current user through Contexto._obterUsuario before looking at the method name,
    ''' so any exception from that lookup is raised first. It then yields True for "Consultar",
    ''' "Incluir", "Alterar", "Excluir" and "Impremir" and throws ErroGenericoException for any
    ''' other name, so it never returns False. Callers must pass one of those exact strings.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim bAcessoLiberado As Boolean = False

        Dim usuarioAtual As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar", "Incluir", "Alterar", "Excluir", "Impremir"
                bAcessoLiberado = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return bAcessoLiberado
    End Function

#End Region

#End Region

    ''' <summary>
    ''' Looks up a UF by its sigla through the DAL's _consultar, with the code filters at 0 and the
    ''' name filter empty, the same values Consultar uses as defaults. An empty sigla throws before
    ''' any connection is opened. Only the first row read is mapped: if several rows match, the rest
    ''' are ignored, and when no row matches the result is Nothing.
    ''' </summary>
    Public Function ObterUF(ByRef DsSiglaUF As String) As UFBO
        If DsSiglaUF = String.Empty Then Throw New Exception("Erro na consulta da UF, não foi informado o código para pesquisa")

        Dim DAL As IUFDAL = FabricaDeDados.FabricarUFDAL
        Dim DR As Common.DbDataReader
        Dim UFBO As UFBO = Nothing
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            DR = DAL._consultar(Me.BDados, 0, 0, DsSiglaUF, "")
            If DR.Read Then
                UFBO = New UFBO(Me.BDados)
                With UFBO

                    If Not DR.Item("Cd_UF") Is DBNull.Value Then
                        .CdUF = DR.Item("Cd_UF")
                    Else
                        .CdUF = 0
                    End If

                    If Not DR.Item("Cd_UfIBGE") Is DBNull.Value Then
                        .CdUfIBGE = DR.Item("Cd_UfIBGE")
                    Else
                        .CdUfIBGE = 0
                    End If

                    If Not DR.Item("Ds_PerfilPAF") Is DBNull.Value Then
                        .DsPerfilPAF = DR.Item("Ds_PerfilPAF")
                    Else
                        .DsPerfilPAF = String.Empty
                    End If

                    If Not DR.Item("Ds_SiglaUF") Is DBNull.Value Then
                        .DsSiglaUF = DR.Item("Ds_SiglaUF")
                    Else
                        .DsSiglaUF = String.Empty
                    End If

                    If Not DR.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = DR.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not DR.Item("Nm_UF") Is DBNull.Value Then
                        .NmUF = DR.Item("Nm_UF")
                    Else
                        .NmUF = String.Empty
                    End If
                    If Not DR.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = DR.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            ' DR is still Nothing here when the permission check threw before the DAL call, which
            ' is why it is tested before Close.
            If Not DR Is Nothing Then DR.Close()
        End Try
        Return UFBO
    End Function

End Class
