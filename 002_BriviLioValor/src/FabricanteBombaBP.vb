' Business layer for pump manufacturer (FabricanteBomba) records. Reads go through the DAL from
' FabricaDeDados, and each row becomes a FabricanteBombaBO bound to this instance's BancoDeDados.
' Writes hand that same BancoDeDados to the BO and call its own _salvar, _incluir, _alterar or
' _excluir. Public methods open and close the connection themselves, while the Friend _consultar
' and _obter expect the caller to hold an open connection. Every operation first passes
' _acessoPermitido, which loads the user through Contexto and so needs the connection open. Batch
' saves and deletes run inside a new TransactionScope.
Imports System.Transactions
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

Public Class FabricanteBombaBP

#Region "Atributos"

    ''' <summary>
    ''' The one database handle for this instance, shared by every method and handed to every BO
    ''' this class reads or writes; each public call opens it and closes it again.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User identity given to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
    Public Event AndamentoFabricanteBomba(ByVal DsAndamento As String)

#End Region

#Region "Construtor"

    ''' <summary>
    ''' Always throws, so an instance can only be built with a system module or with an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe FabricanteBombaBP sem informar o módulo do Sistema")
    End Sub
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Each listed module gets a BancoDeDados for that same module with an empty second
        ' argument; a value not listed leaves _BDados as Nothing, and the first AbrirConexao call
        ' on it would then fail.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.ValorDesktop
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorDesktop, "")
            Case Enumerador.ModuloSistema.ValorCliente
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorCliente, "")
            Case Enumerador.ModuloSistema.ValorLoja
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorLoja, "")
            Case Enumerador.ModuloSistema.ValorAdmin
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorAdmin, "")
            Case Enumerador.ModuloSistema.ValorDaemon
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorDaemon, "")
            Case Enumerador.ModuloSistema.ValorDesenvolvimento
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorDesenvolvimento, "")
            Case Enumerador.ModuloSistema.ValorVenda
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorVenda, "")
            Case Enumerador.ModuloSistema.ValorEstoque
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorEstoque, "")
            Case Enumerador.ModuloSistema.ValorCaixa
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorCaixa, "")
            Case Enumerador.ModuloSistema.ValorFinanceiro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorFinanceiro, "")
            Case Enumerador.ModuloSistema.ValorDepositoBancario
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorDepositoBancario, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already owns, so this object works on that caller's
    ''' connection; this is the setup the Friend _consultar and _obter variants rely on.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Propriedades"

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

#Region "Métodos"

    ''' <summary>
    ''' The code is passed unchanged to the DAL's _consultar, and every row read becomes one BO.
    ''' With no rows the result is an empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdFabricanteBomba As Integer = 0) As List(Of FabricanteBombaBO)

        Dim oFabricanteBombaDAL = FabricaDeDados.FabricarFabricanteBombaDAL
        Dim drFabricanteBomba As System.Data.Common.DbDataReader = Nothing
        Dim oListFabricanteBomba As New List(Of FabricanteBombaBO)
        Try
            ' Opened before the permission check because _acessoPermitido loads the user through
            ' the same BDados.
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            With oFabricanteBombaDAL
                drFabricanteBomba = ._consultar(BDados, CdFabricanteBomba)
                Do While drFabricanteBomba.Read
                    Dim oFabricanteBombaBO As New FabricanteBombaBO(BDados)
                    With oFabricanteBombaBO
                        ' DBNull handling per column: code and flag are set to Nothing, the name
                        ' to String.Empty and the checksum to 0, so a BO never carries DBNull.
                        If Not drFabricanteBomba("Cd_FabricanteBomba") Is DBNull.Value Then .CdFabricanteBomba = CInt(drFabricanteBomba("Cd_FabricanteBomba")) Else .CdFabricanteBomba = Nothing
                        If Not drFabricanteBomba("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(drFabricanteBomba("Ic_Sincronizado")) Else .IcSincronizado = Nothing
                        If Not drFabricanteBomba("Nm_FabricanteBomba") Is DBNull.Value Then .NmFabricanteBomba = CStr(drFabricanteBomba("Nm_FabricanteBomba")) Else .NmFabricanteBomba = String.Empty
                        If Not drFabricanteBomba("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(drFabricanteBomba("No_CheckSum")) Else .NoCheckSum = 0
                    End With
                    oListFabricanteBomba.Add(oFabricanteBombaBO)
                Loop
            End With
        Catch oErro As Exception
            Throw oErro
        Finally
            ' Runs on success and on failure, closing the connection and then the reader.
            Me.BDados.FecharConexao()
            If (drFabricanteBomba IsNot Nothing) Then drFabricanteBomba.Close()
        End Try
        Return oListFabricanteBomba
    End Function

    ''' <summary>
    ''' For an Integer, comparing with Nothing means comparing with 0, so code 0 throws before any
    ''' database access. Only the first row is read, and Nothing is returned when the DAL yields no
    ''' row.
    ''' </summary>
    Public Function Obter(ByRef CdFabricanteBomba As Integer) As FabricanteBombaBO

        If CdFabricanteBomba = Nothing Then
            Throw New Exception("Erro na consulta da FabricanteBomba, não foi informado o código para pesquisa")
        End If

        Dim oFabricanteBombaDAL = FabricaDeDados.FabricarFabricanteBombaDAL
        Dim drFabricanteBomba As System.Data.Common.DbDataReader
        Dim oFabricanteBombaBO As FabricanteBombaBO = Nothing
        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            With oFabricanteBombaDAL
                drFabricanteBomba = ._obter(BDados, CdFabricanteBomba)
                If drFabricanteBomba.Read Then
                    oFabricanteBombaBO = New FabricanteBombaBO(BDados)
                    With oFabricanteBombaBO
                        If Not drFabricanteBomba("Cd_FabricanteBomba") Is DBNull.Value Then .CdFabricanteBomba = CInt(drFabricanteBomba("Cd_FabricanteBomba")) Else .CdFabricanteBomba = Nothing
                        If Not drFabricanteBomba("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(drFabricanteBomba("Ic_Sincronizado")) Else .IcSincronizado = Nothing
                        If Not drFabricanteBomba("Nm_FabricanteBomba") Is DBNull.Value Then .NmFabricanteBomba = CStr(drFabricanteBomba("Nm_FabricanteBomba")) Else .NmFabricanteBomba = String.Empty
                        If Not drFabricanteBomba("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(drFabricanteBomba("No_CheckSum")) Else .NoCheckSum = 0
                    End With
                End If
            End With
        Catch oErro As Exception
            Throw oErro
        Finally
            Me.BDados.FecharConexao()
            If (drFabricanteBomba IsNot Nothing) Then drFabricanteBomba.Close()
        End Try
        Return oFabricanteBombaBO
    End Function

    ''' <summary>
    ''' Same row mapping and permission check as Consultar, but the connection is neither opened nor
    ''' closed here. BDados must already be open, typically through the Friend constructor sharing
    ''' another object's connection. Only the reader is closed in Finally.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdFabricanteBomba As Integer = 0) As List(Of FabricanteBombaBO)

        Dim oFabricanteBombaDAL = FabricaDeDados.FabricarFabricanteBombaDAL
        Dim drFabricanteBomba As System.Data.Common.DbDataReader = Nothing
        Dim oListFabricanteBomba As New List(Of FabricanteBombaBO)
        Try
            If (Not _acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            With oFabricanteBombaDAL
                drFabricanteBomba = ._consultar(BDados, CdFabricanteBomba)
                Do While drFabricanteBomba.Read
                    Dim oFabricanteBombaBO As New FabricanteBombaBO(BDados)
                    With oFabricanteBombaBO
                        If Not drFabricanteBomba("Cd_FabricanteBomba") Is DBNull.Value Then .CdFabricanteBomba = CInt(drFabricanteBomba("Cd_FabricanteBomba")) Else .CdFabricanteBomba = Nothing
                        If Not drFabricanteBomba("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(drFabricanteBomba("Ic_Sincronizado")) Else .IcSincronizado = Nothing
                        If Not drFabricanteBomba("Nm_FabricanteBomba") Is DBNull.Value Then .NmFabricanteBomba = CStr(drFabricanteBomba("Nm_FabricanteBomba")) Else .NmFabricanteBomba = String.Empty
                        If Not drFabricanteBomba("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(drFabricanteBomba("No_CheckSum")) Else .NoCheckSum = 0
                    End With
                    oListFabricanteBomba.Add(oFabricanteBombaBO)
                Loop
            End With
        Catch oErro As Exception
            Throw oErro
        Finally
            If (drFabricanteBomba IsNot Nothing) Then drFabricanteBomba.Close()
        End Try
        Return oListFabricanteBomba
    End Function

    ''' <summary>
    ''' Connection-less twin of Obter: code 0 still throws, no row still gives Nothing, and the
    ''' caller keeps ownership of the open connection.
    ''' </summary>
    Friend Function _obter(ByRef CdFabricanteBomba As Integer) As FabricanteBombaBO

        If CdFabricanteBomba = Nothing Then
            Throw New Exception("Erro na consulta da FabricanteBomba, não foi informado o código para pesquisa")
        End If

        Dim oFabricanteBombaDAL = FabricaDeDados.FabricarFabricanteBombaDAL
        Dim drFabricanteBomba As System.Data.Common.DbDataReader
        Dim oFabricanteBombaBO As FabricanteBombaBO = Nothing
        Try

            If (Not _acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            With oFabricanteBombaDAL
                drFabricanteBomba = ._obter(BDados, CdFabricanteBomba)
                If drFabricanteBomba.Read Then
                    oFabricanteBombaBO = New FabricanteBombaBO(BDados)
                    With oFabricanteBombaBO
                        If Not drFabricanteBomba("Cd_FabricanteBomba") Is DBNull.Value Then .CdFabricanteBomba = CInt(drFabricanteBomba("Cd_FabricanteBomba")) Else .CdFabricanteBomba = Nothing
                        If Not drFabricanteBomba("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(drFabricanteBomba("Ic_Sincronizado")) Else .IcSincronizado = Nothing
                        If Not drFabricanteBomba("Nm_FabricanteBomba") Is DBNull.Value Then .NmFabricanteBomba = CStr(drFabricanteBomba("Nm_FabricanteBomba")) Else .NmFabricanteBomba = String.Empty
                        If Not drFabricanteBomba("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(drFabricanteBomba("No_CheckSum")) Else .NoCheckSum = 0
                    End With
                End If
            End With
        Catch oErro As Exception
            Throw oErro
        Finally
            If (drFabricanteBomba IsNot Nothing) Then drFabricanteBomba.Close()
        End Try
        Return oFabricanteBombaBO
    End Function

    ''' <summary>
    ''' The permission check runs on its own connection, which is closed before the scope starts.
    ''' The connection is then reopened inside the scope so the saves take part in the new
    ''' transaction. Only items whose FoiAtualizado is True are saved: a list of three with one
    ''' flagged makes a single _salvar call. An empty list completes the scope with no writes.
    ''' </summary>
    Public Sub Salvar(ByRef FabricanteBombaBO As List(Of FabricanteBombaBO))
        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()

            ' RequiresNew starts a transaction of its own, separate from any ambient transaction
            ' the caller may have open.
            Using Transacao = New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each oFabricanteBombaBO As FabricanteBombaBO In FabricanteBombaBO
                    If oFabricanteBombaBO.FoiAtualizado Then
                        ' Each BO is pointed at this instance's connection before saving, so its
                        ' writes run on the connection opened inside the scope.
                        oFabricanteBombaBO.DefinirBDados(Me.BDados)
                        oFabricanteBombaBO._salvar()
                    End If
                Next
                ' Reached only after every flagged item has saved; an exception skips it, and
                ' disposing the uncompleted scope rolls the whole batch back.
                Call Transacao.Complete()
            End Using
        Catch oErro As Exception
            Throw oErro
        Finally
            ' Closes the connection whether the batch committed, rolled back or failed the
            ' permission check.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item save. Unlike the list overload it does not look at FoiAtualizado, so _salvar is
    ''' always called.
    ''' </summary>
    Public Sub Salvar(ByRef FabricanteBombaBO As FabricanteBombaBO)
        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            Using Transacao = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                FabricanteBombaBO.DefinirBDados(BDados)
                FabricanteBombaBO._salvar()
                Call Transacao.Complete()
            End Using

        Catch oErro As Exception
            Throw oErro
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Checks the Alterar permission, not Incluir. The returned BO is bound to BDados, whose
    ''' connection the Finally block closes before the caller receives it.
    ''' </summary>
    Public Function Novo() As FabricanteBombaBO
        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Dim cFabricanteBomba As New FabricanteBombaBO(BDados)

            Return cFabricanteBomba
        Catch oErro As Exception
            Throw oErro
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever integer _incluir produces. No TransactionScope is created here, so the
    ''' insert runs directly on the open connection.
    ''' </summary>
    Public Function Incluir(ByRef FabricanteBomba As FabricanteBombaBO) As Integer
        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Incluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            FabricanteBomba.DefinirBDados(BDados)
            Return FabricanteBomba._incluir()
        Catch oErro As Exception
            Throw oErro
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Same permission-then-delegate pattern as Incluir, also without a TransactionScope, on the
    ''' single BO passed in.
    ''' </summary>
    Public Sub Alterar(ByRef FabricanteBomba As FabricanteBombaBO)
        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            FabricanteBomba.DefinirBDados(BDados)
            FabricanteBomba._alterar()
        Catch oErro As Exception
            Throw oErro
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Every item in the list is deleted; there is no FoiAtualizado filter here. All deletions
    ''' share one RequiresNew scope, so one failure rolls back those already made. IcSincronizando
    ''' is not read in this body.
    ''' </summary>
    Public Sub Excluir(ByRef FabricanteBombaBO As List(Of FabricanteBombaBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Excluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using Transacao = New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                For Each oFabricanteBombaBO As FabricanteBombaBO In FabricanteBombaBO
                    ' Rebinding each BO to the connection opened inside the scope puts every
                    ' _excluir in the same transaction.
                    oFabricanteBombaBO.DefinirBDados(Me.BDados)
                    oFabricanteBombaBO._excluir()
                Next
                Call Transacao.Complete()
            End Using
        Catch oErro As Exception
            Throw oErro
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item delete inside its own RequiresNew scope: it commits only if _excluir returns
    ''' without throwing.
    ''' </summary>
    Public Sub Excluir(ByRef FabricanteBombaBO As FabricanteBombaBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Excluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            Using Transacao = New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                FabricanteBombaBO.DefinirBDados(BDados)
                FabricanteBombaBO._excluir()
                Call Transacao.Complete()
            End Using
        Catch oErro As Exception
            Throw oErro
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Métodos Privados"
    ''' <summary>
    ''' Loads the user through Contexto first, which requires BDados to be usable; that is why every
    ''' caller opens the connection before calling. The recognised names, including "Impremir", all
    ''' return True, and any other string throws with a message naming it. This function therefore
    ''' only returns True or throws, so the "no permission" branches in the callers are reached only
    ''' through this exception.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim AcessoPermitido As Boolean = False
        Dim oUsuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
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
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return AcessoPermitido
    End Function
#End Region
End Class
