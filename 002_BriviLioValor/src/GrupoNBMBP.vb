''' <summary>
''' Reads, saves, creates and deletes GrupoNBM records. Each operation first checks access through
''' _acessoPermitido, then works through a BancoDeDados picked by system module. Reads get a
''' DbDataReader from the DAL that FabricaDeDados builds and copy each row into a GrupoNBMBO,
''' turning DBNull into 0, False or an empty string. The public methods open and close the
''' connection themselves, while the Friend _consultar and _obter neither open nor close it, so the
''' caller must manage it. The batch and single Salvar and Excluir check permission on one
''' connection, close it, then reopen it inside a new TransactionScope, so all their writes commit
''' together or not at all.
''' </summary>
Public Class GrupoNBMBP
#Region "Construtor"
    ''' <summary>
    ''' Shared by every method and handed to each GrupoNBMBO this class creates or writes, so the
    ''' business objects run on the same connection this class opened.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As Valor.Comum.UsuarioVO
    Public Sub New()
        ' Always throws, so no instance can exist without a module; callers must use an overload
        ' that supplies one.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe GrupoNBMBP sem informar o módulo do Sistema")
    End Sub

    Public Sub New(ByRef NoModuloSistema As Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Each listed module builds a BancoDeDados for that same module. A module value not listed
        ' here leaves _BDados as Nothing, and the first AbrirConexao call in any later method then
        ' raises a NullReferenceException.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Administrativo
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Administrativo)
            Case Comum.Enumerador.ModuloSistema.Fiscal
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fiscal)
            Case Comum.Enumerador.ModuloSistema.ContasaPagar
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ContasaPagar)
            Case Comum.Enumerador.ModuloSistema.ContasaReceber
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ContasaReceber)
            Case Comum.Enumerador.ModuloSistema.Tesouraria
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Tesouraria)
            Case Comum.Enumerador.ModuloSistema.Cargas
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Cargas)
            Case Comum.Enumerador.ModuloSistema.CTe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTe)
            Case Comum.Enumerador.ModuloSistema.BaixaWebService
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BaixaWebService)
            Case Comum.Enumerador.ModuloSistema.Patrimonio
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Patrimonio)
            Case Comum.Enumerador.ModuloSistema.Embranco
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Embranco)
            Case Valor.Comum.Enumerador.ModuloSistema.OutrasDespesas
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.OutrasDespesas)
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Lets code in the same assembly reuse a BancoDeDados it already holds instead of building a
    ''' new one from a module.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Propriedades Públicas"
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO() As Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

#Region "Obter"

    ''' <summary>
    ''' Opens the connection, checks access, then reads every row the DAL returns for CdGrupoNBM
    ''' into a new list. If there are no rows, it returns an empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional CdGrupoNBM As Integer = 0) As List(Of GrupoNBMBO)
        Dim GrupoNBMDAL As IGrupoNBMDAL = FabricaDeDados.FabricarGrupoNBMDAL
        Dim result As System.Data.Common.DbDataReader = Nothing
        Dim retorno As New List(Of GrupoNBMBO)
        Try
            Me.BDados.AbrirConexao()

            ' Runs after AbrirConexao because _acessoPermitido loads the user through Contexto
            ' with this same BDados.
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            result = GrupoNBMDAL._consultar(Me.BDados, CdGrupoNBM)
            Do While result.Read
                ' Each object gets this BDados, so later Salvar or Excluir calls can swap it with
                ' DefinirBDados.
                Dim GrupoNBM As New GrupoNBMBO(Me.BDados)

                With GrupoNBM

                    ' Every column is tested for DBNull before CType, because converting DBNull to
                    ' Integer, Boolean or String would throw. A null Cd_GrupoNBM gives 0, a null
                    ' Ic_Sincronizado gives False, a null Nm_GrupoNBM gives an empty string and a
                    ' null No_CheckSum gives 0.
                    If result("Cd_GrupoNBM") IsNot DBNull.Value Then
                        .CdGrupoNBM = CType(result("Cd_GrupoNBM"), Integer)
                    Else
                        .CdGrupoNBM = 0
                    End If
                    If result("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(result("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If result("Nm_GrupoNBM") IsNot DBNull.Value Then
                        .NmGrupoNBM = CType(result("Nm_GrupoNBM"), String)
                    Else
                        .NmGrupoNBM = String.Empty
                    End If

                    If result("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(result("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                retorno.Add(GrupoNBM)
            Loop


        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure. result is still Nothing if the error happened before
            ' the DAL call, for example on a failed access check, so the reader is closed only
            ' when one was returned.
            Me.BDados.FecharConexao()
            If result IsNot Nothing Then
                result.Close()
            End If
        End Try
        Return retorno
    End Function

    ''' <summary>
    ''' A zero code is rejected before any connection opens. Otherwise only the first row is read,
    ''' so extra rows are ignored, and the method returns Nothing when no row matches.
    ''' </summary>
    Public Function Obter(ByRef CdGrupoNBM As Integer) As GrupoNBMBO
        If CdGrupoNBM = 0 Then
            Throw New Exception("Erro na consulta da GrupoNBM, não foi informado o código para pesquisa")
        End If

        Dim GrupoNBMDAL As IGrupoNBMDAL = FabricaDeDados.FabricarGrupoNBMDAL
        Dim result As System.Data.Common.DbDataReader = Nothing
        Dim retorno As GrupoNBMBO = Nothing
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            result = GrupoNBMDAL._obter(Me.BDados, CdGrupoNBM)
            If result.Read() Then
                Dim GrupoNBM As New GrupoNBMBO(Me.BDados)

                With GrupoNBM

                    If result("Cd_GrupoNBM") IsNot DBNull.Value Then
                        .CdGrupoNBM = CType(result("Cd_GrupoNBM"), Integer)
                    Else
                        .CdGrupoNBM = 0
                    End If
                    If result("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(result("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If result("Nm_GrupoNBM") IsNot DBNull.Value Then
                        .NmGrupoNBM = CType(result("Nm_GrupoNBM"), String)
                    Else
                        .NmGrupoNBM = String.Empty
                    End If

                    If result("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(result("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                retorno = GrupoNBM
            End If


        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If result IsNot Nothing Then
                result.Close()
            End If
        End Try
        Return retorno
    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it never opens or closes the connection. The caller must
    ''' already have BDados open, and it stays open on return, so this can run inside the caller's
    ''' own connection or transaction.
    ''' </summary>
    Friend Function _consultar(Optional CdGrupoNBM As Integer = 0) As List(Of GrupoNBMBO)
        Dim GrupoNBMDAL As IGrupoNBMDAL = FabricaDeDados.FabricarGrupoNBMDAL
        Dim result As System.Data.Common.DbDataReader = Nothing
        Dim retorno As New List(Of GrupoNBMBO)
        Try
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            result = GrupoNBMDAL._consultar(Me.BDados, CdGrupoNBM)
            Do While result.Read
                Dim GrupoNBM As New GrupoNBMBO(Me.BDados)

                With GrupoNBM

                    If result("Cd_GrupoNBM") IsNot DBNull.Value Then
                        .CdGrupoNBM = CType(result("Cd_GrupoNBM"), Integer)
                    Else
                        .CdGrupoNBM = 0
                    End If
                    If result("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(result("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If result("Nm_GrupoNBM") IsNot DBNull.Value Then
                        .NmGrupoNBM = CType(result("Nm_GrupoNBM"), String)
                    Else
                        .NmGrupoNBM = String.Empty
                    End If

                    If result("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(result("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                retorno.Add(GrupoNBM)
            Loop

        Catch ex As Exception
            Throw ex
        Finally

            ' Only the reader is closed here; the connection belongs to the caller.
            If result IsNot Nothing Then
                result.Close()
            End If
        End Try
        Return retorno
    End Function

    ''' <summary>
    ''' Same as Obter, including the zero check and Nothing on no match, but it leaves the
    ''' connection to the caller as _consultar does.
    ''' </summary>
    Friend Function _obter(ByRef CdGrupoNBM As Integer) As GrupoNBMBO
        If CdGrupoNBM = 0 Then
            Throw New Exception("Erro na consulta da GrupoNBM, não foi informado o código para pesquisa")
        End If

        Dim GrupoNBMDAL As IGrupoNBMDAL = FabricaDeDados.FabricarGrupoNBMDAL
        Dim result As System.Data.Common.DbDataReader = Nothing
        Dim retorno As GrupoNBMBO = Nothing
        Try

            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            result = GrupoNBMDAL._obter(Me.BDados, CdGrupoNBM)
            If result.Read() Then
                Dim GrupoNBM As New GrupoNBMBO(Me.BDados)

                With GrupoNBM

                    If result("Cd_GrupoNBM") IsNot DBNull.Value Then
                        .CdGrupoNBM = CType(result("Cd_GrupoNBM"), Integer)
                    Else
                        .CdGrupoNBM = 0
                    End If
                    If result("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(result("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If result("Nm_GrupoNBM") IsNot DBNull.Value Then
                        .NmGrupoNBM = CType(result("Nm_GrupoNBM"), String)
                    Else
                        .NmGrupoNBM = String.Empty
                    End If

                    If result("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(result("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                retorno = GrupoNBM
            End If

        Catch ex As Exception
            Throw ex
        Finally

            If result IsNot Nothing Then
                result.Close()
            End If
        End Try
        Return retorno
    End Function
#End Region

#Region "Salvar"
    '''<summary>
    '''Evento disparado quando de uma modificação durante o processo de coversão
    ''' </summary>
    ''' <param name="DsAndamento">Descrição do status atual do processo de conversão</param>
    Public Event AndamentoGrupoNBM(ByVal DsAndamento As String)

    ''' <summary>
    ''' The permission check runs on its own connection, which is closed before the scope starts so
    ''' that it is reopened inside the TransactionScope. RequiresNew always starts a fresh
    ''' transaction apart from any ambient one. If any _salvar throws, Complete is skipped and
    ''' disposing the scope rolls back every save in the list. For example, with three items of
    ''' which two are updated, a failure on the second updated item also undoes the first.
    ''' </summary>
    Public Sub Salvar(ByRef GrupoNBMBO As List(Of GrupoNBMBO))
        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            Me.BDados.FecharConexao()

            Using dtc As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each l As GrupoNBMBO In GrupoNBMBO
                    ' Items with FoiAtualizado False are skipped and never touch the database.
                    If l.FoiAtualizado Then
                        ' Points the item at this class's connection, the one opened inside the
                        ' scope, before it saves itself.
                        l.DefinirBDados(Me.BDados)
                        l._salvar()
                    End If
                Next
                dtc.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection opened inside the scope. This also runs when the permission
            ' check or a save failed.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Same transaction pattern as the list overload, but there is no FoiAtualizado test here, so
    ''' the object is always saved.
    ''' </summary>
    Public Sub Salvar(ByRef GrupoNBMBO As GrupoNBMBO)
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            Me.BDados.FecharConexao()


            Using dtc As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                GrupoNBMBO.DefinirBDados(Me.BDados)
                GrupoNBMBO._salvar()

                dtc.Complete()
            End Using


        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region "Novo/Incluir/Remover"
    ''' <summary>
    ''' Checks "Alterar" rather than "Incluir" permission. The new object is bound to BDados, and
    ''' the Finally closes the connection before the caller receives it, so later Incluir or Salvar
    ''' calls reopen it.
    ''' </summary>
    Public Function Novo() As GrupoNBMBO
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            Return New GrupoNBMBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever integer _incluir produces. There is no TransactionScope here, so the insert
    ''' runs on the plain connection opened above.
    ''' </summary>
    Public Function Incluir(ByRef GrupoNBM As GrupoNBMBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

            GrupoNBM.DefinirBDados(Me.BDados)
            Return GrupoNBM._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates outside any TransactionScope, on the connection opened for the permission check.
    ''' </summary>
    Public Sub Alterar(ByRef GrupoNBM As GrupoNBMBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            GrupoNBM.DefinirBDados(Me.BDados)
            GrupoNBM._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list with no filter. All the deletes share one new transaction, so
    ''' one failure rolls back the whole batch.
    ''' </summary>
    Public Sub Excluir(ByRef GrupoNBMBO As List(Of GrupoNBMBO), Optional IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            Me.BDados.FecharConexao()

            Using dtc As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each l As GrupoNBMBO In GrupoNBMBO
                    l.DefinirBDados(Me.BDados)
                    l._excluir()
                Next
                dtc.Complete()
            End Using


        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object form of the batch delete, using the same close-then-reopen pattern inside a
    ''' new transaction.
    ''' </summary>
    Public Sub Excluir(ByRef GrupoNBMBO As GrupoNBMBO, Optional IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            Me.BDados.FecharConexao()


            Using dtc As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                GrupoNBMBO.DefinirBDados(Me.BDados)
                GrupoNBMBO._excluir()

                dtc.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Loads the user through Contexto with the current BDados, so the connection must be open and
    ''' any error from that lookup propagates. The result then depends only on dsMetodo: the five
    ''' names below return True and any other name throws. So this never returns False, and callers
    ''' must pass the names exactly as spelled, including "Impremir".
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim Result As Boolean = False

        Dim usuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo

            Case "Consultar" : Result = True
            Case "Incluir" : Result = True
            Case "Alterar" : Result = True
            Case "Excluir" : Result = True
            Case "Impremir" : Result = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return Result
    End Function

End Class
