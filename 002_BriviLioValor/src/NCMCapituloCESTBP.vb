' Business-layer entry point for records that link an NCM chapter code to a CEST code, bound to
' one BancoDeDados connection and one user. Reads get a DAL from FabricaDeDados, run its query on
' this connection and copy each reader row into an NCMCapituloCESTBO. Writes hand the shared
' BancoDeDados to the BO through DefinirBDados and let the BO's own _salvar, _incluir, _alterar or
' _excluir do the work. Every public method first passes _acessoPermitido, then opens and closes
' the connection itself. The Friend variants _consultar and _obter never open or close it, so the
' caller must already have it open.
Imports System.Transactions
Imports System.Data.Common

Public Class NCMCapituloCESTBP
    Private _BDados As BancoDeDados
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Always throws, so an instance can only be built from a module value or from an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe NCMCapituloCESTBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each of the eleven listed modules builds a BancoDeDados for that same module with an empty
    ''' second argument. A module not listed leaves _BDados unset. The user is stored for the
    ''' permission lookup in _acessoPermitido.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Clinica
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Clinica, "")
            Case Comum.Enumerador.ModuloSistema.Faturamento
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Faturamento, "")
            Case Comum.Enumerador.ModuloSistema.Patrimonio
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Patrimonio, "")
            Case Comum.Enumerador.ModuloSistema.Viveiro
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Viveiro, "")
            Case Comum.Enumerador.ModuloSistema.Agricultura
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Agricultura, "")
            Case Comum.Enumerador.ModuloSistema.ContasReceberPagar
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ContasReceberPagar, "")
            Case Comum.Enumerador.ModuloSistema.Inadimplencia
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Inadimplencia, "")
            Case Comum.Enumerador.ModuloSistema.ContaFinanceira
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ContaFinanceira, "")
            Case Comum.Enumerador.ModuloSistema.CTe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTe, "")
            Case Comum.Enumerador.ModuloSistema.NFe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFe, "")
            Case Comum.Enumerador.ModuloSistema.LCDPR
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.LCDPR, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already holds, so this object works on the caller's
    ''' connection. This pairs with _consultar and _obter, which expect that connection to be open
    ''' already.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            BDados = _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            usuarioVO = _usuarioVO
        End Get
    End Property

    Public Event AndamentoNCMCapituloCEST(ByVal DsAndamento As String)

    ''' <summary>
    ''' The defaults "" and -1 go to the DAL unchanged, which decides how they filter. The method
    ''' opens the connection, checks the "Consultar" permission and turns every returned row into a
    ''' BO bound to BDados. An empty result gives an empty list, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdCEST As String = "", Optional ByVal CdNCMCapitulo As Integer = -1) As List(Of NCMCapituloCESTBO)
        Dim iNCMCapituloCESTDAL As INCMCapituloCESTDAL
        Dim iDBDataReader As DbDataReader = Nothing
        Dim iListBONCMCapituloCEST As New List(Of NCMCapituloCESTBO)

        iNCMCapituloCESTDAL = FabricaDeDados.FabricarNCMCapituloCESTDAL()

        Try
            BDados.AbrirConexao()

            If (Not _acessoPermitido("Consultar")) Then _
            Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            iDBDataReader = iNCMCapituloCESTDAL._consultar(Me.BDados, CdCEST, CdNCMCapitulo)

            While iDBDataReader.Read()
                Dim iBONCMCapituloCEST As New NCMCapituloCESTBO(Me.BDados)
                With iBONCMCapituloCEST
                    ' A database NULL becomes a fixed default: Cd_CEST becomes String.Empty,
                    ' Cd_NCMCapitulo and No_CheckSum become 0, and Ic_Sincronizado becomes False.
                    ' A loaded chapter of 0 is therefore not the -1 that callers pass to mean "no
                    ' chapter given".
                    If Not iDBDataReader.Item("Cd_CEST") Is DBNull.Value Then .CdCEST = CType(iDBDataReader.Item("Cd_CEST"), String) Else .CdCEST = String.Empty
                    If Not iDBDataReader.Item("Cd_NCMCapitulo") Is DBNull.Value Then .CdNCMCapitulo = CType(iDBDataReader.Item("Cd_NCMCapitulo"), Integer) Else .CdNCMCapitulo = 0
                    If Not iDBDataReader.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CType(iDBDataReader.Item("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
                    If Not iDBDataReader.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CType(iDBDataReader.Item("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
                iListBONCMCapituloCEST.Add(iBONCMCapituloCEST)
            End While
        Catch erro As Exception
            Throw erro
        Finally
            ' Runs on success and failure alike. The connection is closed before the reader, and
            ' the reader is closed only if the DAL call got far enough to return one.
            Me.BDados.FecharConexao()
            If Not iDBDataReader Is Nothing Then iDBDataReader.Close()
        End Try

        Return iListBONCMCapituloCEST
    End Function

    ''' <summary>
    ''' The guard throws only when both keys are missing. For example, ("", -1) throws, while ("",
    ''' 5) or ("X", -1) goes on to the DAL. Both comparisons are evaluated because the code uses And
    ''' rather than AndAlso.
    ''' </summary>
    Public Function Obter(ByRef CdCEST As String, ByRef CdNCMCapitulo As Integer) As NCMCapituloCESTBO
        If CdCEST = String.Empty And CdNCMCapitulo = -1 Then _
        Throw New Exception("Erro na consulta da NCMCapituloCEST, não foi informado o código para pesquisa")

        Dim iNCMCapituloCESTDAL As INCMCapituloCESTDAL
        Dim iDBDataReader As DbDataReader = Nothing
        Dim iBONCMCapituloCEST As NCMCapituloCESTBO = Nothing

        iNCMCapituloCESTDAL = FabricaDeDados.FabricarNCMCapituloCESTDAL()

        Try
            BDados.AbrirConexao()

            If (Not _acessoPermitido("Consultar")) Then _
            Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            iDBDataReader = iNCMCapituloCESTDAL._obter(Me.BDados, CdCEST, CdNCMCapitulo)

            ' Only the first row is read; any further rows are ignored. If no row comes back, the
            ' method returns Nothing rather than throwing.
            If iDBDataReader.Read() Then
                Dim iNovoNCMCapituloCESTBO As New NCMCapituloCESTBO(Me.BDados)
                With iNovoNCMCapituloCESTBO
                    If Not iDBDataReader.Item("Cd_CEST") Is DBNull.Value Then .CdCEST = CType(iDBDataReader.Item("Cd_CEST"), String) Else .CdCEST = String.Empty
                    If Not iDBDataReader.Item("Cd_NCMCapitulo") Is DBNull.Value Then .CdNCMCapitulo = CType(iDBDataReader.Item("Cd_NCMCapitulo"), Integer) Else .CdNCMCapitulo = 0
                    If Not iDBDataReader.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CType(iDBDataReader.Item("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
                    If Not iDBDataReader.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CType(iDBDataReader.Item("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
                iBONCMCapituloCEST = iNovoNCMCapituloCESTBO
            End If

        Catch erro As Exception
            Throw erro
        Finally
            Me.BDados.FecharConexao()
            If Not iDBDataReader Is Nothing Then iDBDataReader.Close()
        End Try

        Return iBONCMCapituloCEST
    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes BDados. The caller must keep the
    ''' connection open around it, for example code that built this object with the Friend
    ''' constructor. Only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdCEST As String = "", Optional ByVal CdNCMCapitulo As Integer = -1) As List(Of NCMCapituloCESTBO)
        Dim iNCMCapituloCESTDAL As INCMCapituloCESTDAL
        Dim iDBDataReader As DbDataReader = Nothing
        Dim iListBONCMCapituloCEST As New List(Of NCMCapituloCESTBO)

        iNCMCapituloCESTDAL = FabricaDeDados.FabricarNCMCapituloCESTDAL()

        Try

            If (Not _acessoPermitido("Consultar")) Then _
            Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            iDBDataReader = iNCMCapituloCESTDAL._consultar(Me.BDados, CdCEST, CdNCMCapitulo)

            While iDBDataReader.Read()
                Dim iBONCMCapituloCEST As New NCMCapituloCESTBO(Me.BDados)
                With iBONCMCapituloCEST
                    If Not iDBDataReader.Item("Cd_CEST") Is DBNull.Value Then .CdCEST = CType(iDBDataReader.Item("Cd_CEST"), String) Else .CdCEST = String.Empty
                    If Not iDBDataReader.Item("Cd_NCMCapitulo") Is DBNull.Value Then .CdNCMCapitulo = CType(iDBDataReader.Item("Cd_NCMCapitulo"), Integer) Else .CdNCMCapitulo = 0
                    If Not iDBDataReader.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CType(iDBDataReader.Item("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
                    If Not iDBDataReader.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CType(iDBDataReader.Item("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
                iListBONCMCapituloCEST.Add(iBONCMCapituloCEST)
            End While
        Catch erro As Exception
            Throw erro
        Finally
            If Not iDBDataReader Is Nothing Then iDBDataReader.Close()
        End Try

        Return iListBONCMCapituloCEST
    End Function

    ''' <summary>
    ''' Same guard and single-row mapping as Obter, without touching the connection state. This lets
    ''' it run inside a caller's open connection or transaction.
    ''' </summary>
    Friend Function _obter(ByRef CdCEST As String, ByRef CdNCMCapitulo As Integer) As NCMCapituloCESTBO
        If CdCEST = String.Empty And CdNCMCapitulo = -1 Then _
        Throw New Exception("Erro na consulta da NCMCapituloCEST, não foi informado o código para pesquisa")

        Dim iNCMCapituloCESTDAL As INCMCapituloCESTDAL
        Dim iDBDataReader As DbDataReader = Nothing
        Dim iBONCMCapituloCEST As NCMCapituloCESTBO = Nothing

        iNCMCapituloCESTDAL = FabricaDeDados.FabricarNCMCapituloCESTDAL()

        Try

            If (Not _acessoPermitido("Consultar")) Then _
            Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            iDBDataReader = iNCMCapituloCESTDAL._obter(Me.BDados, CdCEST, CdNCMCapitulo)

            If iDBDataReader.Read() Then
                Dim iNovoNCMCapituloCESTBO As New NCMCapituloCESTBO(Me.BDados)
                With iNovoNCMCapituloCESTBO
                    If Not iDBDataReader.Item("Cd_CEST") Is DBNull.Value Then .CdCEST = CType(iDBDataReader.Item("Cd_CEST"), String) Else .CdCEST = String.Empty
                    If Not iDBDataReader.Item("Cd_NCMCapitulo") Is DBNull.Value Then .CdNCMCapitulo = CType(iDBDataReader.Item("Cd_NCMCapitulo"), Integer) Else .CdNCMCapitulo = 0
                    If Not iDBDataReader.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CType(iDBDataReader.Item("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
                    If Not iDBDataReader.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CType(iDBDataReader.Item("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
                iBONCMCapituloCEST = iNovoNCMCapituloCESTBO
            End If

        Catch erro As Exception
            Throw erro
        Finally
            If Not iDBDataReader Is Nothing Then iDBDataReader.Close()
        End Try

        Return iBONCMCapituloCEST
    End Function

    ''' <summary>
    ''' The permission check runs on a connection that is then closed. The connection is reopened
    ''' inside a new TransactionScope, so the saves are issued while that scope is the ambient
    ''' transaction.
    ''' </summary>
    Public Sub Salvar(ByRef NCMCapituloCESTBO As List(Of NCMCapituloCESTBO))
        Try
            BDados.AbrirConexao()

            If (Not _acessoPermitido("Alterar")) Then _
            Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            BDados.FecharConexao()

            Using iTransacao = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each iNCMCapituloCESTBO In NCMCapituloCESTBO
                    ' In a single-line If, both colon-separated statements belong to the Then. A
                    ' BO whose FoiAtualizado is False is neither rebound nor saved.
                    If iNCMCapituloCESTBO.FoiAtualizado Then iNCMCapituloCESTBO.DefinirBDados(Me.BDados) : iNCMCapituloCESTBO._salvar()
                Next
                ' Complete is reached only after every save has returned. An exception inside the
                ' loop leaves the scope uncompleted when Using disposes it, so its transaction is
                ' not committed.
                iTransacao.Complete()
            End Using
        Catch erro As Exception
            Throw erro
        Finally
            ' This closes the connection that was reopened inside the scope, also on the error
            ' path. If the permission check threw, it is the first connection that gets closed
            ' here.
            Me.BDados.FecharConexao()

        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list overload, this saves the BO without looking at FoiAtualizado. The save still
    ''' runs inside its own RequiresNew scope.
    ''' </summary>
    Public Sub Salvar(ByRef NCMCapituloCESTBO As NCMCapituloCESTBO)
        Try
            BDados.AbrirConexao()

            If (Not _acessoPermitido("Alterar")) Then _
            Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()

            Using iTransacao = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                NCMCapituloCESTBO.DefinirBDados(Me.BDados)
                NCMCapituloCESTBO._salvar()
                iTransacao.Complete()
            End Using
        Catch erro As Exception
            Throw erro
        Finally
            Me.BDados.FecharConexao()

        End Try
    End Sub

    ''' <summary>
    ''' Creating a blank BO is gated by the "Alterar" permission, not "Incluir". The Finally closes
    ''' the connection before the caller receives the new BO, which keeps only the BancoDeDados
    ''' reference.
    ''' </summary>
    Public Function Novo() As NCMCapituloCESTBO
        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Alterar")) Then _
            Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            Return New NCMCapituloCESTBO(Me.BDados)
        Catch erro As Exception
            Throw erro
        Finally
            Me.BDados.FecharConexao()

        End Try

    End Function

    ''' <summary>
    ''' No TransactionScope is used here. The insert runs directly on the connection opened above,
    ''' and the BO's _incluir result is returned as is.
    ''' </summary>
    Public Function Incluir(ByRef NCMCapituloCEST As NCMCapituloCESTBO) As Integer
        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Incluir")) Then _
            Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            NCMCapituloCEST.DefinirBDados(Me.BDados)
            Return NCMCapituloCEST._incluir()
        Catch erro As Exception
            Throw erro
        Finally
            Me.BDados.FecharConexao()

        End Try
    End Function

    ''' <summary>
    ''' Same shape as Incluir: the BO is bound to this BDados and _alterar runs on the open
    ''' connection without a TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef NCMCapituloCEST As NCMCapituloCESTBO)
        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Alterar")) Then _
            Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            NCMCapituloCEST.DefinirBDados(Me.BDados)
            NCMCapituloCEST._alterar()
        Catch erro As Exception
            Throw erro
        Finally
            Me.BDados.FecharConexao()

        End Try
    End Sub

    ''' <summary>
    ''' Every BO in the list is deleted, with no FoiAtualizado filter. All deletes share one
    ''' RequiresNew scope, so a failure on any item leaves that scope uncompleted. IcSincronizando
    ''' is accepted but not read in the code shown.
    ''' </summary>
    Public Sub Excluir(ByRef NCMCapituloCESTBO As List(Of NCMCapituloCESTBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If (Not _acessoPermitido("Excluir")) Then _
            Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()

            Using iTransacao = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each iNCMCapituloCESTBO In NCMCapituloCESTBO
                    iNCMCapituloCESTBO.DefinirBDados(Me.BDados)
                    iNCMCapituloCESTBO._excluir()
                Next
                iTransacao.Complete()
            End Using
        Catch erro As Exception
            Throw erro
        Finally
            Me.BDados.FecharConexao()

        End Try
    End Sub

    ''' <summary>
    ''' Single-item form of the delete. It follows the same steps: check, close, reopen inside a new
    ''' scope, bind BDados, _excluir, Complete.
    ''' </summary>
    Public Sub Excluir(ByRef NCMCapituloCESTBO As NCMCapituloCESTBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If (Not _acessoPermitido("Excluir")) Then _
            Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()

            Using iTransacao = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                NCMCapituloCESTBO.DefinirBDados(Me.BDados)
                NCMCapituloCESTBO._excluir()
                iTransacao.Complete()
            End Using
        Catch erro As Exception
            Throw erro
        Finally
            Me.BDados.FecharConexao()

        End Try
    End Sub

    ''' <summary>
    ''' The user is loaded through Contexto._obterUsuario before the method name is looked at. Any
    ''' failure there surfaces even for a known name.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim blAcessoPermitido As Boolean = False
        Dim UsuarioBO As UsuarioBO

        UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' The five names used by this class ("Consultar", "Incluir", "Alterar", "Excluir",
        ' "Imprimir") each return True. Any other string goes to Case Else.
        Select Case dsMetodo
            Case "Consultar"
                blAcessoPermitido = True
            Case "Incluir"
                blAcessoPermitido = True
            Case "Alterar"
                blAcessoPermitido = True
            Case "Excluir"
                blAcessoPermitido = True
            Case "Imprimir"
                blAcessoPermitido = True
            Case Else
                ' For example, dsMetodo "Listar" throws an ErroGenericoException whose message
                ' ends with "Listar procure o suporte técnico". The name must match exactly,
                ' including case, since Select Case compares strings as written.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return blAcessoPermitido
    End Function

End Class
