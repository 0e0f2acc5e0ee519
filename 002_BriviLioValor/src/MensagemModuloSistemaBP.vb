' Business layer for module-system message records: it checks the current user's permission, hands
' reads and writes to an IMensagemModuloSistemaDAL obtained from FabricaDeDados, and maps reader
' rows into MensagemModuloSistemaBO objects. Each instance holds one BancoDeDados and one
' UsuarioVO, fixed in the constructor, and every BO it reads, creates, saves or deletes is bound
' to that same BancoDeDados. Public methods open the connection, run the permission check, do the
' work and close the connection in Finally. Batch saves and deletes reopen the connection inside a
' new TransactionScope so the whole batch commits or rolls back together. Friend methods never
' open or close the connection, so they run on whatever connection state the caller has already
' set up.
Imports System.Transactions

Public Class MensagemModuloSistemaBP
    ''' <summary>
    ''' Shared by every operation of this instance and passed to each BO through its constructor or
    ''' DefinirBDados, so all of them work on one database object.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Always throws, so an instance can only be built with a module or an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe MensagemModuloSistemaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a new BancoDeDados for the given module. For any value outside the eleven listed
    ''' cases _BDados stays Nothing, while the user is still stored.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        MyBase.New()
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Desktop
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Desktop)
            Case Comum.Enumerador.ModuloSistema.Portal
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Portal)
            Case Comum.Enumerador.ModuloSistema.App
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.App)
            Case Comum.Enumerador.ModuloSistema.Server
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Server)
            Case Comum.Enumerador.ModuloSistema.CargaStringConexao
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CargaStringConexao)
            Case Comum.Enumerador.ModuloSistema.Comm
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Comm)
            Case Comum.Enumerador.ModuloSistema.CTe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTe)
            Case Comum.Enumerador.ModuloSistema.BackupAuto
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BackupAuto)
            Case Comum.Enumerador.ModuloSistema.ImportacaoDFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ImportacaoDFe)
            Case Comum.Enumerador.ModuloSistema.ImportadorXML
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ImportadorXML)
            Case Comum.Enumerador.ModuloSistema.DFeSVC
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DFeSVC)
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already owns instead of creating one. The Friend methods
    ''' below then work on that caller's connection and any transaction it has open.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        MyBase.New()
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

    Public Event AndamentoMensagemModuloSistema(ByVal DsAndamento As String)

#Region " métodos públicos "

    ''' <summary>
    ''' Opens the connection first because the permission check and the DAL query both use it. The
    ''' three filters go unchanged to the DAL query. The result is an empty list, not Nothing, when
    ''' no row matches.
    ''' </summary>
    Public Function Consultar(Optional ByVal NmComputador As String = "", Optional ByVal NmModuloSistema As String = "", Optional ByVal IcConcluido As Integer = -1) As List(Of MensagemModuloSistemaBO)
        Dim oMensagemModuloSistemaDAL As IMensagemModuloSistemaDAL = FabricaDeDados.FabricarMensagemModuloSistemaDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim oListaMensagemModuloSistemaBO As New List(Of MensagemModuloSistemaBO)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader is read to the end before Finally closes the connection.
            dr = oMensagemModuloSistemaDAL._consultar(BDados, NmComputador, NmModuloSistema, IcConcluido)

            ' Builds one BO per row, bound to the same BancoDeDados. A NULL column becomes a
            ' neutral value: String.Empty for text, False for Ic_Concluido and 0 for No_CheckSum.
            ' For example, a row with Ic_Concluido NULL and No_CheckSum 57 yields IcConcluido
            ' False and NoCheckSum 57.
            Do While dr.Read()
                Dim MensagemModuloSistemaBO As New MensagemModuloSistemaBO(BDados)

                With MensagemModuloSistemaBO
                    'Ds_Mensagem
                    If Not dr("Ds_Mensagem") Is DBNull.Value Then
                        .DsMensagem = dr("Ds_Mensagem")
                    Else
                        .DsMensagem = String.Empty
                    End If
                    'Ds_RespostaMensagem
                    If Not dr("Ds_RespostaMensagem") Is DBNull.Value Then
                        .DsRespostaMensagem = dr("Ds_RespostaMensagem")
                    Else
                        .DsRespostaMensagem = String.Empty
                    End If
                    'Ic_Concluido
                    If Not dr("Ic_Concluido") Is DBNull.Value Then
                        .IcConcluido = dr("Ic_Concluido")
                    Else
                        .IcConcluido = False
                    End If
                    'Nm_Computador
                    If Not dr("Nm_Computador") Is DBNull.Value Then
                        .NmComputador = dr("Nm_Computador")
                    Else
                        .NmComputador = String.Empty
                    End If
                    'Nm_ModuloSistema
                    If Not dr("Nm_ModuloSistema") Is DBNull.Value Then
                        .NmModuloSistema = dr("Nm_ModuloSistema")
                    Else
                        .NmModuloSistema = String.Empty
                    End If
                    'No_CheckSum
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                oListaMensagemModuloSistemaBO.Add(MensagemModuloSistemaBO)
            Loop
        Catch ex As Exception
            ' Any error from the check, the query or the mapping reaches the caller, and the
            ' connection is still closed in Finally.
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not dr Is Nothing Then dr.Close()
        End Try
        Return oListaMensagemModuloSistemaBO
    End Function

    ''' <summary>
    ''' Uses the DAL's single-row query and maps only the first row the reader returns. It returns
    ''' Nothing when there is no row, so callers must check for Nothing before use.
    ''' </summary>
    Public Function Obter() As MensagemModuloSistemaBO
        Dim oMensagemModuloSistemaDAL As IMensagemModuloSistemaDAL = FabricaDeDados.FabricarMensagemModuloSistemaDAL
        Dim dr As Common.DbDataReader
        Dim oMensagemModuloSistemaBO As MensagemModuloSistemaBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = oMensagemModuloSistemaDAL._obter(BDados)

            ' Read is called once, so any further rows the query returns are ignored.
            If dr.Read Then
                Dim MensagemModuloSistemaBO As New MensagemModuloSistemaBO(BDados)

                With MensagemModuloSistemaBO
                    'Ds_Mensagem
                    If Not dr("Ds_Mensagem") Is DBNull.Value Then
                        .DsMensagem = dr("Ds_Mensagem")
                    Else
                        .DsMensagem = String.Empty
                    End If
                    'Ds_RespostaMensagem
                    If Not dr("Ds_RespostaMensagem") Is DBNull.Value Then
                        .DsRespostaMensagem = dr("Ds_RespostaMensagem")
                    Else
                        .DsRespostaMensagem = String.Empty
                    End If
                    'Ic_Concluido
                    If Not dr("Ic_Concluido") Is DBNull.Value Then
                        .IcConcluido = dr("Ic_Concluido")
                    Else
                        .IcConcluido = False
                    End If
                    'Nm_Computador
                    If Not dr("Nm_Computador") Is DBNull.Value Then
                        .NmComputador = dr("Nm_Computador")
                    Else
                        .NmComputador = String.Empty
                    End If
                    'Nm_ModuloSistema
                    If Not dr("Nm_ModuloSistema") Is DBNull.Value Then
                        .NmModuloSistema = dr("Nm_ModuloSistema")
                    Else
                        .NmModuloSistema = String.Empty
                    End If
                    'No_CheckSum
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                oMensagemModuloSistemaBO = MensagemModuloSistemaBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not dr Is Nothing Then dr.Close()
        End Try
        Return oMensagemModuloSistemaBO
    End Function

#End Region

#Region " métodos friend "

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes BDados. The caller must already
    ''' hold an open connection, for example when the instance was built with a shared BancoDeDados
    ''' inside a larger operation. Only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal NmComputador As String = "", Optional ByVal NmModuloSistema As String = "", Optional ByVal IcConcluido As Integer = -1) As List(Of MensagemModuloSistemaBO)
        Dim oMensagemModuloSistemaDAL As IMensagemModuloSistemaDAL = FabricaDeDados.FabricarMensagemModuloSistemaDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim oListaMensagemModuloSistemaBO As New List(Of MensagemModuloSistemaBO)

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = oMensagemModuloSistemaDAL._consultar(BDados, NmComputador, NmModuloSistema, IcConcluido)

            Do While dr.Read()
                Dim MensagemModuloSistemaBO As New MensagemModuloSistemaBO(BDados)

                With MensagemModuloSistemaBO
                    'Ds_Mensagem
                    If Not dr("Ds_Mensagem") Is DBNull.Value Then
                        .DsMensagem = dr("Ds_Mensagem")
                    Else
                        .DsMensagem = String.Empty
                    End If
                    'Ds_RespostaMensagem
                    If Not dr("Ds_RespostaMensagem") Is DBNull.Value Then
                        .DsRespostaMensagem = dr("Ds_RespostaMensagem")
                    Else
                        .DsRespostaMensagem = String.Empty
                    End If
                    'Ic_Concluido
                    If Not dr("Ic_Concluido") Is DBNull.Value Then
                        .IcConcluido = dr("Ic_Concluido")
                    Else
                        .IcConcluido = False
                    End If
                    'Nm_Computador
                    If Not dr("Nm_Computador") Is DBNull.Value Then
                        .NmComputador = dr("Nm_Computador")
                    Else
                        .NmComputador = String.Empty
                    End If
                    'Nm_ModuloSistema
                    If Not dr("Nm_ModuloSistema") Is DBNull.Value Then
                        .NmModuloSistema = dr("Nm_ModuloSistema")
                    Else
                        .NmModuloSistema = String.Empty
                    End If
                    'No_CheckSum
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                oListaMensagemModuloSistemaBO.Add(MensagemModuloSistemaBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then dr.Close()
        End Try
        Return oListaMensagemModuloSistemaBO
    End Function

    ''' <summary>
    ''' Single-row counterpart of _consultar with the same rule: it does not touch the connection
    ''' and returns Nothing when the reader has no row.
    ''' </summary>
    Friend Function _obter() As MensagemModuloSistemaBO
        Dim oMensagemModuloSistemaDAL As IMensagemModuloSistemaDAL = FabricaDeDados.FabricarMensagemModuloSistemaDAL
        Dim dr As Common.DbDataReader
        Dim oMensagemModuloSistemaBO As MensagemModuloSistemaBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = oMensagemModuloSistemaDAL._obter(BDados)

            If dr.Read Then
                Dim MensagemModuloSistemaBO As New MensagemModuloSistemaBO(BDados)

                With MensagemModuloSistemaBO
                    'Ds_Mensagem
                    If Not dr("Ds_Mensagem") Is DBNull.Value Then
                        .DsMensagem = dr("Ds_Mensagem")
                    Else
                        .DsMensagem = String.Empty
                    End If
                    'Ds_RespostaMensagem
                    If Not dr("Ds_RespostaMensagem") Is DBNull.Value Then
                        .DsRespostaMensagem = dr("Ds_RespostaMensagem")
                    Else
                        .DsRespostaMensagem = String.Empty
                    End If
                    'Ic_Concluido
                    If Not dr("Ic_Concluido") Is DBNull.Value Then
                        .IcConcluido = dr("Ic_Concluido")
                    Else
                        .IcConcluido = False
                    End If
                    'Nm_Computador
                    If Not dr("Nm_Computador") Is DBNull.Value Then
                        .NmComputador = dr("Nm_Computador")
                    Else
                        .NmComputador = String.Empty
                    End If
                    'Nm_ModuloSistema
                    If Not dr("Nm_ModuloSistema") Is DBNull.Value Then
                        .NmModuloSistema = dr("Nm_ModuloSistema")
                    Else
                        .NmModuloSistema = String.Empty
                    End If
                    'No_CheckSum
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                oMensagemModuloSistemaBO = MensagemModuloSistemaBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then dr.Close()
        End Try
        Return oMensagemModuloSistemaBO
    End Function

#End Region

#Region " métodos públicos "

    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is True, all in one new transaction. For a list of
    ''' three items where only the second was changed, _salvar runs once. If that call throws,
    ''' Complete is never reached and disposing the scope rolls the work back.
    ''' </summary>
    Public Sub Salvar(ByRef MensagemModuloSistemaBO As List(Of MensagemModuloSistemaBO))
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection used for the permission check is closed so the next open happens
            ' inside the TransactionScope, where the connection can join the new transaction.
            BDados.FecharConexao()
            ' RequiresNew starts an independent transaction even if the caller is already inside
            ' one, so this batch commits or rolls back on its own.
            Using oTS As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each oMensagemModuloSistemaBO In MensagemModuloSistemaBO
                    If oMensagemModuloSistemaBO.FoiAtualizado Then
                        ' Binds each BO to this instance's BancoDeDados so that _salvar runs on
                        ' the connection opened inside the scope.
                        oMensagemModuloSistemaBO.DefinirBDados(BDados)
                        oMensagemModuloSistemaBO._salvar()
                    End If
                Next

                ' Marks the scope for commit. Without this call the Using block's disposal rolls
                ' back every save in the loop.
                oTS.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item form of Salvar. It saves the BO whether or not FoiAtualizado is set, still
    ''' inside its own new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef MensagemModuloSistemaBO As MensagemModuloSistemaBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()
            Using oTS As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                MensagemModuloSistemaBO.DefinirBDados(BDados)
                MensagemModuloSistemaBO._salvar()

                oTS.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Needs the Alterar permission, not Incluir. It only returns a fresh unsaved BO bound to
    ''' BDados. The Finally block closes the connection after the return value is built.
    ''' </summary>
    Public Function Novo() As MensagemModuloSistemaBO
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New MensagemModuloSistemaBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Not wrapped in a TransactionScope; it runs on the plain open connection. The integer comes
    ''' straight from the BO's _incluir.
    ''' </summary>
    Public Function Incluir(ByRef MensagemModuloSistema As MensagemModuloSistemaBO) As Integer
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            MensagemModuloSistema.DefinirBDados(BDados)
            Return MensagemModuloSistema._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Like Incluir, this runs without a TransactionScope, so the update happens on the plain
    ''' connection.
    ''' </summary>
    Public Sub Alterar(ByRef MensagemModuloSistema As MensagemModuloSistemaBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            MensagemModuloSistema.DefinirBDados(BDados)
            MensagemModuloSistema._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, in one new transaction. If one
    ''' _excluir throws, the deletions already made in the loop are rolled back with the scope.
    ''' IcSincronizando is accepted but not read here.
    ''' </summary>
    Public Sub Excluir(ByRef MensagemModuloSistemaBO As List(Of MensagemModuloSistemaBO), Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Closes the connection before the scope, as in Salvar, so the reopened connection
            ' belongs to the new transaction.
            BDados.FecharConexao()
            Using oTS As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each oMensagemModuloSistemaBO In MensagemModuloSistemaBO
                    oMensagemModuloSistemaBO.DefinirBDados(BDados)
                    oMensagemModuloSistemaBO._excluir()
                Next

                oTS.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item delete in its own new transaction, with the same close-then-reopen order as the
    ''' list form.
    ''' </summary>
    Public Sub Excluir(ByRef MensagemModuloSistemaBO As MensagemModuloSistemaBO, Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()
            Using oTS As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                MensagemModuloSistemaBO.DefinirBDados(BDados)
                MensagemModuloSistemaBO._excluir()

                oTS.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region " métodos privados "

    ''' <summary>
    ''' Resolves the user through Contexto on the shared BancoDeDados, then maps the operation name
    ''' to a result. Each of the five listed names returns True. Any other name throws, so a
    ''' misspelled operation string fails loudly rather than being silently denied.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim ret As Boolean = False
        Dim oUsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                ret = True
            Case "Incluir"
                ret = True
            Case "Alterar"
                ret = True
            Case "Excluir"
                ret = True
            Case "Impremir"
                ret = True
            Case Else
                ' The message joins the operation name and the support hint into a single format
                ' argument.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return ret
    End Function


    ''' <summary>
    ''' Both names are required: if either is empty it throws before touching the DAL. There is no
    ''' permission check, and the connection is not opened here. Only Ds_Mensagem and Ic_Concluido
    ''' are mapped; every other property keeps whatever the new BO starts with.
    ''' </summary>
    Friend Function _obterFilaDeMensagem(ByRef NmComputador As String, ByRef NmModuloSistema As String) As List(Of MensagemModuloSistemaBO)
        ' Or evaluates both comparisons, and either empty string is enough to reject the call.
        If (NmComputador = String.Empty Or NmModuloSistema = String.Empty) Then Throw New Exception("Erro na consulta da Obter fila de mensagem, não foi informado o NmComputador Or NmModuloSistema para pesquisa")
        Dim oMensagemModuloSistemaDAL As IMensagemModuloSistemaDAL = FabricaDeDados.FabricarMensagemModuloSistemaDAL
        Dim dr As Common.DbDataReader
        Dim oListaMensagemModuloSistemaBO As New List(Of MensagemModuloSistemaBO)

        Try
            dr = oMensagemModuloSistemaDAL._obterFilaDeMensagem(BDados, NmComputador, NmModuloSistema)

            Do While dr.Read()
                Dim MensagemModuloSistemaBO As New MensagemModuloSistemaBO(BDados)

                With MensagemModuloSistemaBO
                    If Not dr("Ds_Mensagem") Is DBNull.Value Then
                        .DsMensagem = dr("Ds_Mensagem")
                    Else
                        .DsMensagem = String.Empty
                    End If
                    ' A NULL Ic_Concluido is read as False, as in the other mappings.
                    If Not dr("Ic_Concluido") Is DBNull.Value Then
                        .IcConcluido = dr("Ic_Concluido")
                    Else
                        .IcConcluido = False
                    End If
                End With

                oListaMensagemModuloSistemaBO.Add(MensagemModuloSistemaBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes only the reader; the connection is left as the caller had it.
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return oListaMensagemModuloSistemaBO
    End Function

    ''' <summary>
    ''' Hands the four values straight to the DAL, with no permission check and no connection
    ''' handling. The caller must have BDados ready.
    ''' </summary>
    Friend Sub _responderMensagem(ByRef NmComputador As String, ByRef NmModuloSistema As String, ByRef DsMensagem As String, ByRef DsRespostaMensagem As String)
        Dim oMensagemModuloSistemaDAL As IMensagemModuloSistemaDAL = FabricaDeDados.FabricarMensagemModuloSistemaDAL
        oMensagemModuloSistemaDAL._responderMensagem(BDados, NmComputador, NmModuloSistema, DsMensagem, DsRespostaMensagem)
    End Sub

    ''' <summary>
    ''' Like _responderMensagem, this is a direct DAL call with no checks of its own.
    ''' </summary>
    Friend Sub _excluirMensagem(ByRef NmComputador As String, ByRef NmModuloSistema As String, ByRef DsMensagem As String)
        Dim oMensagemModuloSistemaDAL As IMensagemModuloSistemaDAL = FabricaDeDados.FabricarMensagemModuloSistemaDAL
        oMensagemModuloSistemaDAL._excluirMensagem(BDados, NmComputador, NmModuloSistema, DsMensagem)
    End Sub

    ''' <summary>
    ''' Checks the Consultar permission even though it inserts, then passes the user code and tank
    ''' number to the DAL on the caller's connection.
    ''' </summary>
    Friend Sub _incluirMensagemModuloSistema(ByVal CdPessoaUsuaria As Integer, ByVal NoTanque As Integer)
        Dim oMensagemModuloSistemaDAL As IMensagemModuloSistemaDAL = FabricaDeDados.FabricarMensagemModuloSistemaDAL
        If Not _acessoPermitido("Consultar") Then
            Throw New ErroGenericoException("Usuário não tem permissão para consultar")
        End If

        oMensagemModuloSistemaDAL._incluirMensagemModuloSistema(BDados, CdPessoaUsuaria, NoTanque)
    End Sub

    ''' <summary>
    ''' Removes messages for one module name through the DAL. It has no permission check and does
    ''' not manage the connection.
    ''' </summary>
    Friend Sub _excluirMensagemModuloSistema(ByVal NmModuloSistema As String)
        Dim oMensagemModuloSistemaDAL As IMensagemModuloSistemaDAL = FabricaDeDados.FabricarMensagemModuloSistemaDAL
        oMensagemModuloSistemaDAL._ExcluirMensagemModuloSistema(BDados, NmModuloSistema)
    End Sub

#End Region

End Class
