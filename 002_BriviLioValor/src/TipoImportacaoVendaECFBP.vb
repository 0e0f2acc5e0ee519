' Business layer for the import-type records of ECF sales. It checks the caller's permission,
' fetches rows through a data-access object made by FabricaDeDados, maps each row into a
' TipoImportacaoVendaECFBO, and hands those objects back their save, insert, update and delete
' work. One BancoDeDados is shared by this class and every object it creates; it is chosen in the
' constructor from the system module or passed in by the Friend constructor. Public methods open
' that connection, run _acessoPermitido while it is open, and close it in Finally, while the
' Friend _consultar and _obter skip both steps. Batch and single saves and deletes close the
' connection after the permission check and reopen it inside a new TransactionScope, so the work
' completes only when every item succeeds.
Option Explicit On
Option Strict On

Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Transactions

Public Class TipoImportacaoVendaECFBP
#Region "Atributo"
    ''' <summary>
    ''' Connection shared with every TipoImportacaoVendaECFBO built here; each object receives it
    ''' through its constructor or through DefinirBDados before writing.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User handed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
#End Region

#Region "Construtores"

    ''' <summary>
    ''' Construtor que não aceita criação de objeto sem definição do módulo do sistema
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Always throws, so an instance can only be made with a module and a user, or through the
        ' Friend constructor.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TipoImportacaoVendaECFBP sem informar o módulo do Sistema")

    End Sub

    Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As UsuarioVO)

        ' Each listed module gets its own BancoDeDados with an empty second argument; a module
        ' value outside these ten cases matches no branch, so _BDados stays Nothing.
        Select Case NoModuloSistema

            Case ModuloSistema.Administrativo
                _BDados = New BancoDeDados(ModuloSistema.Administrativo, "")

            Case ModuloSistema.Financeiro
                _BDados = New BancoDeDados(ModuloSistema.Financeiro, "")

            Case ModuloSistema.CheckOut

                _BDados = New BancoDeDados(ModuloSistema.CheckOut, "")

            Case ModuloSistema.Integracao
                _BDados = New BancoDeDados(ModuloSistema.Integracao, "")

            Case ModuloSistema.Suporte
                _BDados = New BancoDeDados(ModuloSistema.Suporte, "")

            Case ModuloSistema.ValorServicos
                _BDados = New BancoDeDados(ModuloSistema.ValorServicos, "")

            Case ModuloSistema.GestorPedidos
                _BDados = New BancoDeDados(ModuloSistema.GestorPedidos, "")

            Case ModuloSistema.Fiscal
                _BDados = New BancoDeDados(ModuloSistema.Fiscal, "")

            Case ModuloSistema.PDV
                _BDados = New BancoDeDados(ModuloSistema.PDV, "")

            Case ModuloSistema.Estoque
                _BDados = New BancoDeDados(ModuloSistema.Estoque, "")

        End Select

        _usuarioVO = UsuarioVO

    End Sub

    'Construtor usado internamente
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        ' Reuses the caller's BancoDeDados instead of creating one, so its connection state is
        ' shared; this pairs with _consultar and _obter, which neither open nor close the
        ' connection themselves.
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Exposes the shared instance; every read and write below goes through this property rather
    ''' than the field.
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

#Region "Eventos"
    Public Event AndamentoTipoImportacaoVendaECF(ByVal DsAndamento As String)
#End Region

#Region "Consultar"

    ''' <summary>
    ''' Opens the connection, checks the Consultar permission and reads every row that the
    ''' data-access _consultar returns for the given code. The default 0 is passed through
    ''' unchanged, and the data-access side decides what it selects. Returns an empty list when no
    ''' row comes back.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdTipoImportacaoVendaECF As Integer = 0) As List(Of TipoImportacaoVendaECFBO)

        Dim _TipoImportacaoVendaECFDAL As ITipoImportacaoVendaECFDAL = FabricaDeDados.FabricarTipoImportacaoVendaECFDAL
        Dim _result As System.Data.Common.DbDataReader = Nothing
        Dim _TipoImportacaoVendaECFBOCollection As New List(Of TipoImportacaoVendaECFBO)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _result = _TipoImportacaoVendaECFDAL._consultar(BDados, CdTipoImportacaoVendaECF)

            While _result.Read

                Dim _TipoImportacaoVendaECF As New TipoImportacaoVendaECFBO(BDados)

                With _TipoImportacaoVendaECF

                    ' Each column falls back to a default when NULL. For example, a row with
                    ' Nm_ImportacaoVendaECF NULL and No_CheckSum 17 yields NmImportacaoVendaECF =
                    ' String.Empty and NoCheckSum = 17. The CType casts need column values
                    ' convertible to Integer, Boolean and String, or the read throws.
                    If _result("Cd_TipoImportacaoVendaECF") IsNot DBNull.Value Then
                        .CdTipoImportacaoVendaECF = CType(_result("Cd_TipoImportacaoVendaECF"), Integer)
                    Else
                        .CdTipoImportacaoVendaECF = 0
                    End If

                    If _result("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(_result("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If _result("Nm_ImportacaoVendaECF") IsNot DBNull.Value Then
                        .NmImportacaoVendaECF = CType(_result("Nm_ImportacaoVendaECF"), String)
                    Else
                        .NmImportacaoVendaECF = String.Empty
                    End If

                    If _result("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(_result("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                _TipoImportacaoVendaECFBOCollection.Add(_TipoImportacaoVendaECF)

            End While

        Catch ex As Exception
            Throw ex
        Finally

            ' Runs on success and failure alike; the connection is closed before the reader, and
            ' _result is still Nothing when the permission check failed before it was assigned.
            BDados.FecharConexao()

            If _result IsNot Nothing Then
                _result.Close()
            End If

        End Try

        Return _TipoImportacaoVendaECFBOCollection

    End Function

    ''' <summary>
    ''' Returns the record for one code, or Nothing when the data-access _obter yields no row; only
    ''' the first row is read.
    ''' </summary>
    Public Function Obter(ByRef CdTipoImportacaoVendaECF As Integer) As TipoImportacaoVendaECFBO

        ' Nothing for an Integer is 0, so code 0 throws here before any connection is opened.
        If CdTipoImportacaoVendaECF = Nothing Then
            Throw New System.Exception("Erro na consulta da TipoImportacaoVendaECF, não foi informado o código para pesquisa")
        End If

        Dim _TipoImportacaoVendaECFDAL As ITipoImportacaoVendaECFDAL = FabricaDeDados.FabricarTipoImportacaoVendaECFDAL
        ' Declared without a value, so VB starts it as Nothing; the check in Finally relies on
        ' that when an error comes before the assignment.
        Dim _result As System.Data.Common.DbDataReader
        Dim _TipoImportacaoVendaECF As TipoImportacaoVendaECFBO = Nothing

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _result = _TipoImportacaoVendaECFDAL._obter(BDados, CdTipoImportacaoVendaECF)

            If _result.Read Then

                _TipoImportacaoVendaECF = New TipoImportacaoVendaECFBO(BDados)

                With _TipoImportacaoVendaECF

                    If _result("Cd_TipoImportacaoVendaECF") IsNot DBNull.Value Then
                        .CdTipoImportacaoVendaECF = CType(_result("Cd_TipoImportacaoVendaECF"), Integer)
                    Else
                        .CdTipoImportacaoVendaECF = 0
                    End If

                    If _result("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(_result("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If _result("Nm_ImportacaoVendaECF") IsNot DBNull.Value Then
                        .NmImportacaoVendaECF = CType(_result("Nm_ImportacaoVendaECF"), String)
                    Else
                        .NmImportacaoVendaECF = String.Empty
                    End If

                    If _result("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(_result("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally

            BDados.FecharConexao()

            If _result IsNot Nothing Then
                _result.Close()
            End If

        End Try

        Return _TipoImportacaoVendaECF

    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes the connection. The caller must
    ''' already have BDados open and keeps it open afterwards, which lets several reads share one
    ''' connection.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdTipoImportacaoVendaECF As Integer = 0) As List(Of TipoImportacaoVendaECFBO)

        Dim _TipoImportacaoVendaECFDAL As ITipoImportacaoVendaECFDAL = FabricaDeDados.FabricarTipoImportacaoVendaECFDAL
        Dim _result As System.Data.Common.DbDataReader = Nothing
        Dim _TipoImportacaoVendaECFBOCollection As New List(Of TipoImportacaoVendaECFBO)

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _result = _TipoImportacaoVendaECFDAL._consultar(BDados, CdTipoImportacaoVendaECF)

            While _result.Read

                Dim _TipoImportacaoVendaECF As New TipoImportacaoVendaECFBO(BDados)

                With _TipoImportacaoVendaECF

                    If _result("Cd_TipoImportacaoVendaECF") IsNot DBNull.Value Then
                        .CdTipoImportacaoVendaECF = CType(_result("Cd_TipoImportacaoVendaECF"), Integer)
                    Else
                        .CdTipoImportacaoVendaECF = 0
                    End If

                    If _result("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(_result("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If _result("Nm_ImportacaoVendaECF") IsNot DBNull.Value Then
                        .NmImportacaoVendaECF = CType(_result("Nm_ImportacaoVendaECF"), String)
                    Else
                        .NmImportacaoVendaECF = String.Empty
                    End If

                    If _result("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(_result("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                _TipoImportacaoVendaECFBOCollection.Add(_TipoImportacaoVendaECF)

            End While

        Catch ex As Exception
            Throw ex
        Finally

            ' Only the reader is closed here; the connection stays under the caller's control.
            If _result IsNot Nothing Then
                _result.Close()
            End If

        End Try

        Return _TipoImportacaoVendaECFBOCollection

    End Function

    ''' <summary>
    ''' Connection-free counterpart of Obter, with the same rejection of code 0 and the same Nothing
    ''' result when no row is found.
    ''' </summary>
    Friend Function _obter(ByRef CdTipoImportacaoVendaECF As Integer) As TipoImportacaoVendaECFBO

        If CdTipoImportacaoVendaECF = Nothing Then
            Throw New System.Exception("Erro na consulta da TipoImportacaoVendaECF, não foi informado o código para pesquisa")
        End If

        Dim _TipoImportacaoVendaECFDAL As ITipoImportacaoVendaECFDAL = FabricaDeDados.FabricarTipoImportacaoVendaECFDAL
        Dim _result As System.Data.Common.DbDataReader
        Dim _TipoImportacaoVendaECF As TipoImportacaoVendaECFBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _result = _TipoImportacaoVendaECFDAL._obter(BDados, CdTipoImportacaoVendaECF)

            If _result.Read Then

                _TipoImportacaoVendaECF = New TipoImportacaoVendaECFBO(BDados)

                With _TipoImportacaoVendaECF

                    If _result("Cd_TipoImportacaoVendaECF") IsNot DBNull.Value Then
                        .CdTipoImportacaoVendaECF = CType(_result("Cd_TipoImportacaoVendaECF"), Integer)
                    Else
                        .CdTipoImportacaoVendaECF = 0
                    End If

                    If _result("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(_result("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If _result("Nm_ImportacaoVendaECF") IsNot DBNull.Value Then
                        .NmImportacaoVendaECF = CType(_result("Nm_ImportacaoVendaECF"), String)
                    Else
                        .NmImportacaoVendaECF = String.Empty
                    End If

                    If _result("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(_result("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally

            If _result IsNot Nothing Then
                _result.Close()
            End If

        End Try

        Return _TipoImportacaoVendaECF

    End Function
#End Region

#Region "Salvar"
    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is set and skips unchanged ones. For a list of
    ''' three with two changed, _salvar runs twice. If the second call throws, Complete is never
    ''' reached, so disposing the scope ends the transaction without committing the first save.
    ''' </summary>
    Public Sub Salvar(ByRef TipoImportacaoVendaECFBO As List(Of TipoImportacaoVendaECFBO))

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection used for the permission check is closed here so that it is opened
            ' again inside the scope below, where it is opened under the new ambient transaction.
            BDados.FecharConexao()

            ' RequiresNew starts a separate transaction even when the caller already has one, so
            ' this save commits or rolls back on its own.
            Using scope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each _TipoImportacaoVendaECF As TipoImportacaoVendaECFBO In TipoImportacaoVendaECFBO

                    If _TipoImportacaoVendaECF.FoiAtualizado Then
                        ' Rebinds each object to this class's connection before saving, since the
                        ' object may have been built with another BancoDeDados.
                        _TipoImportacaoVendaECF.DefinirBDados(BDados)
                        _TipoImportacaoVendaECF._salvar()
                    End If

                Next

                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Reached after the Using block has disposed the scope, so the connection closes only
            ' once the transaction has been completed or abandoned.
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-object save with the same close and reopen-in-scope sequence; unlike the list
    ''' overload, it calls _salvar without checking FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef TipoImportacaoVendaECFBO As TipoImportacaoVendaECFBO)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using scope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                TipoImportacaoVendaECFBO.DefinirBDados(BDados)
                TipoImportacaoVendaECFBO._salvar()
                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

#Region "Manutenção"

    ''' <summary>
    ''' Requires the Alterar permission and returns an empty object bound to the shared connection.
    ''' Finally runs after the Return value is built, so the object leaves here with BDados closed
    ''' until a later call reopens it.
    ''' </summary>
    Public Function Novo() As TipoImportacaoVendaECFBO

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New TipoImportacaoVendaECFBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Inserts on the open connection with no TransactionScope, and returns whatever the object's
    ''' _incluir returns.
    ''' </summary>
    Public Function Incluir(ByRef TipoImportacaoVendaECF As TipoImportacaoVendaECFBO) As Integer

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' Binding must come before _incluir so that the insert runs on the connection opened
            ' above.
            TipoImportacaoVendaECF.DefinirBDados(BDados)
            Return TipoImportacaoVendaECF._incluir

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Updates through _alterar on the open connection, with no TransactionScope around it, unlike
    ''' Salvar and Excluir.
    ''' </summary>
    Public Sub Alterar(ByRef TipoImportacaoVendaECF As TipoImportacaoVendaECFBO)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            TipoImportacaoVendaECF.DefinirBDados(BDados)
            TipoImportacaoVendaECF._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, inside one new transaction. A
    ''' failure on any item skips Complete, so none of the deletions in this call is committed.
    ''' </summary>
    Public Sub Excluir(ByRef TipoImportacaoVendaECFBO As List(Of TipoImportacaoVendaECFBO),
                       Optional ByVal IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using scope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each _TipoImportacaoVendaECF As TipoImportacaoVendaECFBO In TipoImportacaoVendaECFBO
                    _TipoImportacaoVendaECF.DefinirBDados(BDados)
                    _TipoImportacaoVendaECF._excluir()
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
    ''' Single-item delete with the same close, reopen-in-scope and Complete sequence as the list
    ''' overload.
    ''' </summary>
    Public Sub Excluir(ByRef TipoImportacaoVendaECFBO As TipoImportacaoVendaECFBO,
                       Optional ByVal IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using scope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                TipoImportacaoVendaECFBO.DefinirBDados(BDados)
                TipoImportacaoVendaECFBO._excluir()
                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

#Region "Métodos privados"

    ''' <summary>
    ''' Loads the user through Contexto._obterUsuario on every call, which runs while the caller has
    ''' the connection open. It returns True for the five names Consultar, Incluir, Alterar, Excluir
    ''' and Imprimir, and throws for any other string. With the default binary comparison, a name
    ''' such as "consultar" in lower case raises an error instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim _icPermitido As Boolean = False
        Dim _usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Dim fModulo As String

        Select Case dsMetodo

            Case "Consultar"
                '--- Consultar
                _icPermitido = True

            Case "Incluir"
                '--- Incluir
                _icPermitido = True

            Case "Alterar"
                '--- Alterar
                _icPermitido = True

            Case "Excluir"
                '--- Excluir
                _icPermitido = True

            Case "Imprimir"
                '--- Imprimir
                _icPermitido = True

            Case Else
                ' The requested name goes into the message; for example, "Salvar" produces "O
                ' usuário não tem permissão para modulo  : Salvar procure o suporte técnico".
                fModulo = dsMetodo & " procure o suporte técnico"
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", fModulo))

        End Select

        Return _icPermitido

    End Function

#End Region

End Class
