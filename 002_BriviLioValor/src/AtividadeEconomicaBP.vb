' Business layer for economic activity records: it checks the caller's permission, asks the DAL
' from FabricaDeDados for a data reader or passes each AtividadeEconomicaBO its own persistence
' call, and maps reader rows into BOs. All methods share one BancoDeDados and the UsuarioVO given
' at construction. The public methods open the connection, run the permission check on it, do
' their work and close it in Finally. The Friend methods _consultar and _obter leave the
' connection to their caller. Multi-step writes (Salvar, Excluir) run inside a new
' TransactionScope so that a failure part way through commits nothing.
Option Explicit On
Option Strict On

Imports BriviLio.Valor.Comum
Imports System.Data.Common
Imports System.Transactions

''' <summary>
''' Every public operation checks permission through _acessoPermitido before it touches data, and
''' that check needs the connection already open, so each method opens BDados first.
''' </summary>
Public Class AtividadeEconomicaBP
    ''' <summary>
    ''' Shared by every method and handed to each BO through DefinirBDados, so reads and writes from
    ''' one instance go through the same BancoDeDados.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' Always throws, so an instance cannot exist without a system module (or, internally, an
    ''' existing BancoDeDados).
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe AtividadeEconomicaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the given module. A module value not listed in the Select leaves
    ''' _BDados as Nothing.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Administrador
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Administrador, "")
            Case Enumerador.ModuloSistema.Principal
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Principal, "")
            Case Enumerador.ModuloSistema.Lancamento
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Lancamento, "")
            Case Enumerador.ModuloSistema.Ponto
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Ponto, "")
            Case Enumerador.ModuloSistema.WebServices
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.WebServices, "")
            Case Enumerador.ModuloSistema.RelatorioConfiguravel
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.RelatorioConfiguravel, "")
            Case Enumerador.ModuloSistema.EmissorNota_Servico
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.EmissorNota_Servico, "")
            Case Enumerador.ModuloSistema.EFD_ICMS_IPI
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.EFD_ICMS_IPI, "")
            Case Enumerador.ModuloSistema.PAF_ECF
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.PAF_ECF, "")
            Case Enumerador.ModuloSistema.ImportacaoXML
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ImportacaoXML, "")
            Case Enumerador.ModuloSistema.EFD_Contribuicoes
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.EFD_Contribuicoes, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Internal callers pass a BancoDeDados they already hold, so this BP shares that connection
    ''' instead of creating its own.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property


    Public Event AndamentoAtividadeEconomica(DsAndamento As String)
    ''' <summary>
    ''' An empty CdAtividadeEconomica is forwarded unchanged to the DAL. The DAL decides how it
    ''' filters, and zero matching rows return an empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional CdAtividadeEconomica As String = "") As List(Of AtividadeEconomicaBO)
        Dim _AtividadeEconomicaDAL As IAtividadeEconomicaDAL
        _AtividadeEconomicaDAL = FabricaDeDados.FabricarAtividadeEconomicaDAL()

        Dim dr As DbDataReader = Nothing
        Dim ListaAtividadeEconomicaBO As New List(Of AtividadeEconomicaBO)
        Try
            ' Opened before the permission check because _acessoPermitido loads the user through
            ' Contexto using this BancoDeDados.
            BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader stays open while rows are mapped. It is closed only in Finally, so every
            ' row must be read inside this Try.
            dr = _AtividadeEconomicaDAL._consultar(BDados, CdAtividadeEconomica)

            Do While dr.Read
                ' Each BO is built with the shared BDados so it can persist itself later without
                ' being rebound.
                Dim AtividadeEconomicaAuxiliarBO As New AtividadeEconomicaBO(BDados)
                With AtividadeEconomicaAuxiliarBO
                    ' NULL columns map to neutral defaults: an empty string for the code and name,
                    ' False for both flags, and 0 for the checksum. For example, a row with
                    ' Ic_VendeCombustiveis NULL yields IcVendeCombustiveis = False.
                    If dr("Cd_AtividadeEconomica") IsNot System.DBNull.Value Then
                        .CdAtividadeEconomica = CType(dr("Cd_AtividadeEconomica"), String)
                    Else
                        .CdAtividadeEconomica = String.Empty
                    End If
                    If Not (dr("Ic_Sincronizado") Is System.DBNull.Value) Then
                        .IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not (dr("Ic_VendeCombustiveis") Is System.DBNull.Value) Then
                        .IcVendeCombustiveis = CType(dr("Ic_VendeCombustiveis"), Boolean)
                    Else
                        .IcVendeCombustiveis = False
                    End If
                    If dr("Nm_AtividadeEconomica") IsNot System.DBNull.Value Then
                        .NmAtividadeEconomica = CType(dr("Nm_AtividadeEconomica"), String)
                    Else
                        .NmAtividadeEconomica = String.Empty
                    End If
                    If Not (dr("No_CheckSum") Is System.DBNull.Value) Then
                        .NoCheckSum = CType(dr("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ListaAtividadeEconomicaBO.Add(AtividadeEconomicaAuxiliarBO)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection opened above is released even when
            ' the permission check or the mapping throws.
            BDados.FecharConexao()

            If dr IsNot Nothing Then dr.Close()
        End Try

        Return ListaAtividadeEconomicaBO
    End Function

    ''' <summary>
    ''' Returns at most one BO: only the first row the DAL returns is read, and Nothing comes back
    ''' when there is no row.
    ''' </summary>
    Public Function Obter(ByRef CdAtividadeEconomica As String) As AtividadeEconomicaBO
        ' VB string equality treats Nothing as equal to String.Empty, so a Nothing code also ends
        ' here, before any database access.
        If CdAtividadeEconomica = String.Empty Then
            Throw New System.Exception("Erro na consulta da AtividadeEconomica, não foi informado o código para pesquisa")
        End If
        Dim _AtividadeEconomicaDAL As IAtividadeEconomicaDAL
        _AtividadeEconomicaDAL = FabricaDeDados.FabricarAtividadeEconomicaDAL()

        Dim dr As DbDataReader = Nothing
        Dim AtividadeEconomicaBO As AtividadeEconomicaBO = Nothing
        Try
            BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = _AtividadeEconomicaDAL._obter(BDados, CdAtividadeEconomica)

            ' If the reader has no row, AtividadeEconomicaBO keeps its initial Nothing and that is
            ' what the caller receives.
            If dr.Read Then
                AtividadeEconomicaBO = New AtividadeEconomicaBO(BDados)
                With AtividadeEconomicaBO
                    If dr("Cd_AtividadeEconomica") IsNot System.DBNull.Value Then
                        .CdAtividadeEconomica = CType(dr("Cd_AtividadeEconomica"), String)
                    Else
                        .CdAtividadeEconomica = String.Empty
                    End If
                    If Not (dr("Ic_Sincronizado") Is System.DBNull.Value) Then
                        .IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not (dr("Ic_VendeCombustiveis") Is System.DBNull.Value) Then
                        .IcVendeCombustiveis = CType(dr("Ic_VendeCombustiveis"), Boolean)
                    Else
                        .IcVendeCombustiveis = False
                    End If
                    If dr("Nm_AtividadeEconomica") IsNot System.DBNull.Value Then
                        .NmAtividadeEconomica = CType(dr("Nm_AtividadeEconomica"), String)
                    Else
                        .NmAtividadeEconomica = String.Empty
                    End If
                    If Not (dr("No_CheckSum") Is System.DBNull.Value) Then
                        .NoCheckSum = CType(dr("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()


            If dr IsNot Nothing Then dr.Close()
        End Try

        Return AtividadeEconomicaBO
    End Function

    ''' <summary>
    ''' Same mapping as Consultar but with no AbrirConexao or FecharConexao. The caller must have
    ''' BDados open, for example inside its own transaction, and closes it afterwards.
    ''' </summary>
    Friend Function _consultar(Optional CdAtividadeEconomica As String = "") As List(Of AtividadeEconomicaBO)
        Dim _AtividadeEconomicaDAL As IAtividadeEconomicaDAL
        _AtividadeEconomicaDAL = FabricaDeDados.FabricarAtividadeEconomicaDAL()

        Dim dr As DbDataReader = Nothing

        Dim ListaAtividadeEconomicaBO As New List(Of AtividadeEconomicaBO)

        ' The permission check still runs, using the caller's open connection to load the user.
        Try
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = _AtividadeEconomicaDAL._consultar(BDados, CdAtividadeEconomica)

            Do While dr.Read
                Dim AtividadeEconomicaAuxiliarBO As New AtividadeEconomicaBO(BDados)
                With AtividadeEconomicaAuxiliarBO
                    If dr("Cd_AtividadeEconomica") IsNot System.DBNull.Value Then
                        .CdAtividadeEconomica = CType(dr("Cd_AtividadeEconomica"), String)
                    Else
                        .CdAtividadeEconomica = String.Empty
                    End If
                    If Not (dr("Ic_Sincronizado") Is System.DBNull.Value) Then
                        .IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not (dr("Ic_VendeCombustiveis") Is System.DBNull.Value) Then
                        .IcVendeCombustiveis = CType(dr("Ic_VendeCombustiveis"), Boolean)
                    Else
                        .IcVendeCombustiveis = False
                    End If
                    If dr("Nm_AtividadeEconomica") IsNot System.DBNull.Value Then
                        .NmAtividadeEconomica = CType(dr("Nm_AtividadeEconomica"), String)
                    Else
                        .NmAtividadeEconomica = String.Empty
                    End If
                    If Not (dr("No_CheckSum") Is System.DBNull.Value) Then
                        .NoCheckSum = CType(dr("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ListaAtividadeEconomicaBO.Add(AtividadeEconomicaAuxiliarBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here. The connection stays open for the caller's next
            ' step.
            If dr IsNot Nothing Then dr.Close()
        End Try

        Return ListaAtividadeEconomicaBO
    End Function

    ''' <summary>
    ''' Connection-free twin of Obter: same empty-code guard, same one-row mapping, and it returns
    ''' Nothing when nothing is found.
    ''' </summary>
    Friend Function _obter(ByRef CdAtividadeEconomica As String) As AtividadeEconomicaBO
        If CdAtividadeEconomica = String.Empty Then
            Throw New System.Exception("Erro na consulta da AtividadeEconomica, não foi informado o código para pesquisa")
        End If

        Dim _AtividadeEconomicaDAL As IAtividadeEconomicaDAL
        _AtividadeEconomicaDAL = FabricaDeDados.FabricarAtividadeEconomicaDAL()

        Dim dr As DbDataReader = Nothing
        Dim AtividadeEconomicaBO As AtividadeEconomicaBO = Nothing
        Try
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = _AtividadeEconomicaDAL._obter(BDados, CdAtividadeEconomica)

            If dr.Read Then
                AtividadeEconomicaBO = New AtividadeEconomicaBO(BDados)
                With AtividadeEconomicaBO
                    If dr("Cd_AtividadeEconomica") IsNot System.DBNull.Value Then
                        .CdAtividadeEconomica = CType(dr("Cd_AtividadeEconomica"), String)
                    Else
                        .CdAtividadeEconomica = String.Empty
                    End If
                    If Not (dr("Ic_Sincronizado") Is System.DBNull.Value) Then
                        .IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not (dr("Ic_VendeCombustiveis") Is System.DBNull.Value) Then
                        .IcVendeCombustiveis = CType(dr("Ic_VendeCombustiveis"), Boolean)
                    Else
                        .IcVendeCombustiveis = False
                    End If
                    If dr("Nm_AtividadeEconomica") IsNot System.DBNull.Value Then
                        .NmAtividadeEconomica = CType(dr("Nm_AtividadeEconomica"), String)
                    Else
                        .NmAtividadeEconomica = String.Empty
                    End If
                    If Not (dr("No_CheckSum") Is System.DBNull.Value) Then
                        .NoCheckSum = CType(dr("No_CheckSum"), Integer)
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

        Return AtividadeEconomicaBO
    End Function

    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is True, all in one transaction. An empty list, or
    ''' one with no changed items, completes the scope without writing anything.
    ''' </summary>
    Public Sub Salvar(ByRef AtividadeEconomicaBO As List(Of AtividadeEconomicaBO))
        Try
            BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closed after the check so that the connection is reopened inside the
            ' TransactionScope below, where it can enlist in the ambient transaction.
            BDados.FecharConexao()

            ' RequiresNew starts its own transaction even if the caller already has one, so these
            ' writes commit or roll back independently of any outer scope.
            Using oTransacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each AtividadeEconomica As AtividadeEconomicaBO In AtividadeEconomicaBO
                    If AtividadeEconomica.FoiAtualizado Then
                        ' Rebinds each BO to this BP's open connection, since a BO may have been
                        ' created with a different BancoDeDados.
                        AtividadeEconomica.DefinirBDados(BDados)
                        AtividadeEconomica._salvar()
                    End If
                Next
                ' Reached only when every _salvar succeeded. If any call throws, Complete is
                ' skipped and disposing the scope rolls back the earlier saves in this batch.
                oTransacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item form. The BO is saved whether or not FoiAtualizado is set, unlike the list
    ''' overload.
    ''' </summary>
    Public Sub Salvar(ByRef AtividadeEconomicaBO As AtividadeEconomicaBO)
        Try
            BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using oTransacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                AtividadeEconomicaBO.DefinirBDados(BDados)
                AtividadeEconomicaBO._salvar()
                oTransacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Requires "Incluir" permission. It returns an unsaved BO already bound to BDados, so Incluir
    ''' or Salvar can persist it later.
    ''' </summary>
    Public Function Novo() As AtividadeEconomicaBO
        Dim AtividadeEconomicaBO As AtividadeEconomicaBO

        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            AtividadeEconomicaBO = New AtividadeEconomicaBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return AtividadeEconomicaBO
    End Function

    ''' <summary>
    ''' Runs _incluir without a TransactionScope, and returns whatever Int32 the BO's _incluir
    ''' produces.
    ''' </summary>
    Public Function Incluir(ByRef AtividadeEconomica As AtividadeEconomicaBO) As Int32
        Try
            BDados.AbrirConexao()

            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            '--Método interno inclui Objeto no banco de dados
            AtividadeEconomica.DefinirBDados(BDados)
            ' Returning from inside Try still runs Finally, so the connection is closed after
            ' _incluir finishes.
            Return AtividadeEconomica._incluir

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Single update with no TransactionScope. Any atomicity comes from what the BO's _alterar does
    ''' on the open connection.
    ''' </summary>
    Public Sub Alterar(ByRef AtividadeEconomica As AtividadeEconomicaBO)
        Try
            BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            AtividadeEconomica.DefinirBDados(BDados)
            AtividadeEconomica._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list inside one new transaction. One failing _excluir rolls back
    ''' all deletions already made in this call.
    ''' </summary>
    Public Sub Excluir(ByRef AtividadeEconomicaBO As List(Of AtividadeEconomicaBO), Optional IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' The same close-then-reopen order as Salvar, so the delete connection is opened
            ' inside the transaction scope.
            BDados.FecharConexao()

            Using oTransacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each AtividadeEconomica As AtividadeEconomicaBO In AtividadeEconomicaBO
                    AtividadeEconomica.DefinirBDados(BDados)
                    AtividadeEconomica._excluir()
                Next

                oTransacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-item delete, run in its own RequiresNew transaction like the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef AtividadeEconomicaBO As AtividadeEconomicaBO, Optional IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using oTransacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                AtividadeEconomicaBO.DefinirBDados(BDados)
                AtividadeEconomicaBO._excluir()
                oTransacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Loads the user through Contexto with the current usuarioVO and BDados, so BDados must
    ''' already be open. It returns True for each of the five operation names listed and throws
    ''' ErroGenericoException for any other name, so callers never receive False from it.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim AcessoPermitido As Boolean = False
        Dim Usuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        ' Callers in this class pass "Consultar", "Incluir", "Alterar" and "Excluir". The name
        ' must match a Case literal exactly, including "Impremir".
        Select Case dsMetodo
            Case "Consultar"
                AcessoPermitido = True
            Case "Incluir"
                AcessoPermitido = True
            Case "Alterar"
                AcessoPermitido = True
            Case "Excluir"
                AcessoPermitido = True
            Case "Impremir"
                AcessoPermitido = True
            ' An unrecognised name is treated as a missing module permission, and the operation
            ' name is included in the message.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return AcessoPermitido
    End Function
End Class
