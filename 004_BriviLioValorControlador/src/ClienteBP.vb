' Business-layer controller for client records. Every public method opens the shared BDados
' connection, checks the caller's group permission through _acessoPermitido, delegates to either
' an IClienteDAL reader or a ClienteBO method, and closes the connection in Finally. Reads turn
' each reader row into a ClienteBO, replacing DBNull with String.Empty or 0. The Salvar and
' Excluir writes check permission first, close the connection, and then reopen it inside a new
' TransactionScope, so nothing is kept unless scope.Complete is reached. The Friend _consultar and
' _obter do the same mapping without opening or closing the connection, so their caller must
' already hold it open.
Imports System.Data.Common
Imports System.Transactions

Public Class ClienteBP

    ''' <summary>
    ''' Database object created by FabricaDeDados when the controller is built. Every method opens
    ''' and closes it, and it is handed to each ClienteBO through the constructor or DefinirBDados,
    ''' so the objects and the controller work against the same database object.
    ''' </summary>
    Private _BDados As BancoDeDados = FabricaDeDados.BancoDeDadosBriviLio

    ''' <summary>
    ''' The caller's identity. _acessoPermitido resolves it again into a UsuarioBO and its group on
    ''' every permission check, so a permission change in the database takes effect on the next call
    ''' without rebuilding the controller.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get

    End Property

    Public ReadOnly Property usuarioVO As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#Region "[ Construtor ]"

    ''' <summary>
    ''' The user is stored as given, with no validation. A Nothing user is only noticed when the
    ''' first operation passes it to Contexto._obterUsuario.
    ''' </summary>
    Public Sub New(UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)

        _usuarioVO = UsuarioVO

    End Sub

#End Region

    Public Event AndamentoCliente(DsAndamento As String)

    ''' <summary>
    ''' The optional defaults (0, empty strings, and -1 for NoSituacao) are passed unchanged to the
    ''' DAL's _consultar, which decides how each one filters. When the reader yields no rows, an
    ''' empty list is returned rather than Nothing.
    ''' </summary>
    Public Function Consultar(Optional IdCliente As Int32 = 0, Optional CdCnpjOucCpf As String = "", Optional NmApelido As String = "", Optional NmCliente As String = "", Optional NoSituacao As Int32 = -1) As List(Of ClienteBO)


        Dim daClienteDAL As IClienteDAL = FabricaDeDados.FabricarClienteDAL()
        Dim drClienteDAL As DbDataReader = Nothing

        Dim ClienteBOs As New List(Of ClienteBO)

        Try

            ' The connection must be open before the permission check, because _acessoPermitido
            ' reads the user and the group through BDados.
            Me.BDados.AbrirConexao()


            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            With daClienteDAL
                drClienteDAL = ._consultar(Me.BDados, IdCliente, CdCnpjOucCpf, NmApelido, NmCliente, NoSituacao)
            End With

            ' Each Read advances one row, and each row yields one new ClienteBO, so the list keeps
            ' the order the DAL returned.
            While drClienteDAL.Read()

                ' The BDados passed here lets later Alterar or Excluir calls on this object reach
                ' the same database object.
                Dim ClienteBO As New ClienteBO(Me.BDados)

                With ClienteBO

                    ' Every column follows the same rule: NULL text becomes String.Empty and NULL
                    ' numbers become 0. For example, a row with DsTelefone NULL produces
                    ' DsTelefone = "" rather than Nothing. Non-null values are assigned from the
                    ' reader's Object through VB implicit conversion, so a column whose type
                    ' cannot convert to the property throws here and aborts the whole query.
                    If drClienteDAL("CdCnpjOucCpf") IsNot DBNull.Value Then
                        .CdCnpjOucCpf = drClienteDAL("CdCnpjOucCpf")
                    Else
                        .CdCnpjOucCpf = String.Empty
                    End If

                    If drClienteDAL("DsEmailBackupNuvem") IsNot DBNull.Value Then
                        .DsEmailBackupNuvem = drClienteDAL("DsEmailBackupNuvem")
                    Else
                        .DsEmailBackupNuvem = String.Empty
                    End If

                    If drClienteDAL("DsIPServidorHospedado") IsNot DBNull.Value Then
                        .DsIPServidorHospedado = drClienteDAL("DsIPServidorHospedado")
                    Else
                        .DsIPServidorHospedado = String.Empty
                    End If

                    If drClienteDAL("DsTelefone") IsNot DBNull.Value Then
                        .DsTelefone = drClienteDAL("DsTelefone")
                    Else
                        .DsTelefone = String.Empty
                    End If

                    ' A NULL key maps to 0, the same value Obter rejects as "not informed", so
                    ' such an object cannot be fetched again by its id.
                    If drClienteDAL("IdCliente") IsNot DBNull.Value Then
                        .IdCliente = drClienteDAL("IdCliente")
                    Else
                        .IdCliente = 0
                    End If

                    If drClienteDAL("NmApelido") IsNot DBNull.Value Then
                        .NmApelido = drClienteDAL("NmApelido")
                    Else
                        .NmApelido = String.Empty
                    End If

                    If drClienteDAL("NmCliente") IsNot DBNull.Value Then
                        .NmCliente = drClienteDAL("NmCliente")
                    Else
                        .NmCliente = String.Empty
                    End If

                    If drClienteDAL("NoPortaHospedado") IsNot DBNull.Value Then
                        .NoPortaHospedado = drClienteDAL("NoPortaHospedado")
                    Else
                        .NoPortaHospedado = 0
                    End If

                    If drClienteDAL("NoSituacao") IsNot DBNull.Value Then
                        .NoSituacao = drClienteDAL("NoSituacao")
                    Else
                        .NoSituacao = 0
                    End If

                    If drClienteDAL("NoInterface") IsNot DBNull.Value Then
                        .NoInterface = drClienteDAL("NoInterface")
                    Else
                        .NoInterface = 0
                    End If

                    If drClienteDAL("DsSituacao") IsNot DBNull.Value Then
                        .DsSituacao = drClienteDAL("DsSituacao")
                    Else
                        .DsSituacao = String.Empty
                    End If

                    If drClienteDAL("DsInterface") IsNot DBNull.Value Then
                        .DsInterface = drClienteDAL("DsInterface")
                    Else
                        .DsInterface = String.Empty
                    End If

                    ' The column name carries an underscore while the property does not. This
                    ' pairing must be kept if either side is renamed.
                    If drClienteDAL("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = drClienteDAL("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ClienteBOs.Add(ClienteBO)

            End While

        Catch ex As Exception

            Throw ex

        Finally

            ' Cleanup runs on success and on any failure, including the permission exception. In
            ' that case the DAL was never called, drClienteDAL is still Nothing, and the null
            ' check below skips the Close.
            Me.BDados.FecharConexao()

            If drClienteDAL IsNot Nothing Then
                drClienteDAL.Close()
            End If

        End Try

        Return ClienteBOs

    End Function

    ''' <summary>
    ''' An IdCliente of 0 is rejected before any connection is opened. The parameter is ByRef but is
    ''' never reassigned, so the caller's variable comes back unchanged. The method returns Nothing
    ''' when no row matches.
    ''' </summary>
    Public Function Obter(ByRef IdCliente As Int32) As ClienteBO

        If IdCliente = 0 Then
            Throw New Exception("Erro na consulta da Cliente, não foi informado o código para pesquisa")
        End If

        Dim daClienteDAL As IClienteDAL = FabricaDeDados.FabricarClienteDAL()
        Dim drClienteDAL As DbDataReader = Nothing
        Dim ClienteBO As ClienteBO = Nothing

        Try

            Me.BDados.AbrirConexao()


            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            With daClienteDAL
                drClienteDAL = ._obter(Me.BDados, IdCliente)
            End With

            ' Uses If rather than While, so only the first row is mapped. If the reader is empty,
            ' ClienteBO stays Nothing and that is what is returned.
            If drClienteDAL.Read() Then

                ClienteBO = New ClienteBO(Me.BDados)

                With ClienteBO

                    If drClienteDAL("CdCnpjOucCpf") IsNot DBNull.Value Then
                        .CdCnpjOucCpf = drClienteDAL("CdCnpjOucCpf")
                    Else
                        .CdCnpjOucCpf = String.Empty
                    End If

                    If drClienteDAL("DsEmailBackupNuvem") IsNot DBNull.Value Then
                        .DsEmailBackupNuvem = drClienteDAL("DsEmailBackupNuvem")
                    Else
                        .DsEmailBackupNuvem = String.Empty
                    End If

                    If drClienteDAL("DsIPServidorHospedado") IsNot DBNull.Value Then
                        .DsIPServidorHospedado = drClienteDAL("DsIPServidorHospedado")
                    Else
                        .DsIPServidorHospedado = String.Empty
                    End If

                    If drClienteDAL("DsTelefone") IsNot DBNull.Value Then
                        .DsTelefone = drClienteDAL("DsTelefone")
                    Else
                        .DsTelefone = String.Empty
                    End If

                    If drClienteDAL("IdCliente") IsNot DBNull.Value Then
                        .IdCliente = drClienteDAL("IdCliente")
                    Else
                        .IdCliente = 0
                    End If

                    If drClienteDAL("NmApelido") IsNot DBNull.Value Then
                        .NmApelido = drClienteDAL("NmApelido")
                    Else
                        .NmApelido = String.Empty
                    End If

                    If drClienteDAL("NmCliente") IsNot DBNull.Value Then
                        .NmCliente = drClienteDAL("NmCliente")
                    Else
                        .NmCliente = String.Empty
                    End If

                    If drClienteDAL("NoPortaHospedado") IsNot DBNull.Value Then
                        .NoPortaHospedado = drClienteDAL("NoPortaHospedado")
                    Else
                        .NoPortaHospedado = 0
                    End If

                    If drClienteDAL("NoSituacao") IsNot DBNull.Value Then
                        .NoSituacao = drClienteDAL("NoSituacao")
                    Else
                        .NoSituacao = 0
                    End If

                    If drClienteDAL("NoInterface") IsNot DBNull.Value Then
                        .NoInterface = drClienteDAL("NoInterface")
                    Else
                        .NoInterface = 0
                    End If

                    If drClienteDAL("DsSituacao") IsNot DBNull.Value Then
                        .DsSituacao = drClienteDAL("DsSituacao")
                    Else
                        .DsSituacao = String.Empty
                    End If

                    If drClienteDAL("DsInterface") IsNot DBNull.Value Then
                        .DsInterface = drClienteDAL("DsInterface")
                    Else
                        .DsInterface = String.Empty
                    End If

                    If drClienteDAL("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = drClienteDAL("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception

            Throw ex

        Finally

            Me.BDados.FecharConexao()

            If drClienteDAL IsNot Nothing Then
                drClienteDAL.Close()
            End If

        End Try

        Return ClienteBO

    End Function

    ''' <summary>
    ''' Same query and row mapping as Consultar, but it never opens or closes BDados. The caller
    ''' must already have the connection open, because both the permission check and the DAL call
    ''' use it. The Finally block below closes only the reader, leaving the connection for the
    ''' caller.
    ''' </summary>
    Friend Function _consultar(Optional IdCliente As Int32 = 0, Optional CdCnpjOucCpf As String = "", Optional NmApelido As String = "", Optional NmCliente As String = "", Optional NoSituacao As Int32 = -1) As List(Of ClienteBO)


        Dim daClienteDAL As IClienteDAL = FabricaDeDados.FabricarClienteDAL()
        Dim drClienteDAL As DbDataReader = Nothing

        Dim ClienteBOs As New List(Of ClienteBO)

        Try


            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            With daClienteDAL
                drClienteDAL = ._consultar(Me.BDados, IdCliente, CdCnpjOucCpf, NmApelido, NmCliente, NoSituacao)
            End With

            While drClienteDAL.Read()

                Dim ClienteBO As New ClienteBO(Me.BDados)

                With ClienteBO

                    If drClienteDAL("CdCnpjOucCpf") IsNot DBNull.Value Then
                        .CdCnpjOucCpf = drClienteDAL("CdCnpjOucCpf")
                    Else
                        .CdCnpjOucCpf = String.Empty
                    End If

                    If drClienteDAL("DsEmailBackupNuvem") IsNot DBNull.Value Then
                        .DsEmailBackupNuvem = drClienteDAL("DsEmailBackupNuvem")
                    Else
                        .DsEmailBackupNuvem = String.Empty
                    End If

                    If drClienteDAL("DsIPServidorHospedado") IsNot DBNull.Value Then
                        .DsIPServidorHospedado = drClienteDAL("DsIPServidorHospedado")
                    Else
                        .DsIPServidorHospedado = String.Empty
                    End If

                    If drClienteDAL("DsTelefone") IsNot DBNull.Value Then
                        .DsTelefone = drClienteDAL("DsTelefone")
                    Else
                        .DsTelefone = String.Empty
                    End If

                    If drClienteDAL("IdCliente") IsNot DBNull.Value Then
                        .IdCliente = drClienteDAL("IdCliente")
                    Else
                        .IdCliente = 0
                    End If

                    If drClienteDAL("NmApelido") IsNot DBNull.Value Then
                        .NmApelido = drClienteDAL("NmApelido")
                    Else
                        .NmApelido = String.Empty
                    End If

                    If drClienteDAL("NmCliente") IsNot DBNull.Value Then
                        .NmCliente = drClienteDAL("NmCliente")
                    Else
                        .NmCliente = String.Empty
                    End If

                    If drClienteDAL("NoPortaHospedado") IsNot DBNull.Value Then
                        .NoPortaHospedado = drClienteDAL("NoPortaHospedado")
                    Else
                        .NoPortaHospedado = 0
                    End If

                    If drClienteDAL("NoSituacao") IsNot DBNull.Value Then
                        .NoSituacao = drClienteDAL("NoSituacao")
                    Else
                        .NoSituacao = 0
                    End If

                    If drClienteDAL("NoInterface") IsNot DBNull.Value Then
                        .NoInterface = drClienteDAL("NoInterface")
                    Else
                        .NoInterface = 0
                    End If

                    If drClienteDAL("DsSituacao") IsNot DBNull.Value Then
                        .DsSituacao = drClienteDAL("DsSituacao")
                    Else
                        .DsSituacao = String.Empty
                    End If

                    If drClienteDAL("DsInterface") IsNot DBNull.Value Then
                        .DsInterface = drClienteDAL("DsInterface")
                    Else
                        .DsInterface = String.Empty
                    End If

                    If drClienteDAL("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = drClienteDAL("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ClienteBOs.Add(ClienteBO)

            End While

        Catch ex As Exception

            Throw ex

        Finally

            If drClienteDAL IsNot Nothing Then
                drClienteDAL.Close()
            End If

        End Try

        Return ClienteBOs

    End Function

    ''' <summary>
    ''' Same single-row fetch as Obter, including rejecting 0 and returning Nothing when no row
    ''' exists. It works on a connection the caller has already opened and closes only the reader.
    ''' </summary>
    Friend Function _obter(ByRef IdCliente As Int32) As ClienteBO

        If IdCliente = 0 Then
            Throw New Exception("Erro na consulta da Cliente, não foi informado o código para pesquisa")
        End If

        Dim daClienteDAL As IClienteDAL = FabricaDeDados.FabricarClienteDAL()
        Dim drClienteDAL As DbDataReader = Nothing
        Dim ClienteBO As ClienteBO = Nothing

        Try


            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            With daClienteDAL
                drClienteDAL = ._obter(Me.BDados, IdCliente)
            End With

            If drClienteDAL.Read() Then

                ClienteBO = New ClienteBO(Me.BDados)

                With ClienteBO

                    If drClienteDAL("CdCnpjOucCpf") IsNot DBNull.Value Then
                        .CdCnpjOucCpf = drClienteDAL("CdCnpjOucCpf")
                    Else
                        .CdCnpjOucCpf = String.Empty
                    End If

                    If drClienteDAL("DsEmailBackupNuvem") IsNot DBNull.Value Then
                        .DsEmailBackupNuvem = drClienteDAL("DsEmailBackupNuvem")
                    Else
                        .DsEmailBackupNuvem = String.Empty
                    End If

                    If drClienteDAL("DsIPServidorHospedado") IsNot DBNull.Value Then
                        .DsIPServidorHospedado = drClienteDAL("DsIPServidorHospedado")
                    Else
                        .DsIPServidorHospedado = String.Empty
                    End If

                    If drClienteDAL("DsTelefone") IsNot DBNull.Value Then
                        .DsTelefone = drClienteDAL("DsTelefone")
                    Else
                        .DsTelefone = String.Empty
                    End If

                    If drClienteDAL("IdCliente") IsNot DBNull.Value Then
                        .IdCliente = drClienteDAL("IdCliente")
                    Else
                        .IdCliente = 0
                    End If

                    If drClienteDAL("NmApelido") IsNot DBNull.Value Then
                        .NmApelido = drClienteDAL("NmApelido")
                    Else
                        .NmApelido = String.Empty
                    End If

                    If drClienteDAL("NmCliente") IsNot DBNull.Value Then
                        .NmCliente = drClienteDAL("NmCliente")
                    Else
                        .NmCliente = String.Empty
                    End If

                    If drClienteDAL("NoPortaHospedado") IsNot DBNull.Value Then
                        .NoPortaHospedado = drClienteDAL("NoPortaHospedado")
                    Else
                        .NoPortaHospedado = 0
                    End If

                    If drClienteDAL("NoSituacao") IsNot DBNull.Value Then
                        .NoSituacao = drClienteDAL("NoSituacao")
                    Else
                        .NoSituacao = 0
                    End If

                    If drClienteDAL("NoInterface") IsNot DBNull.Value Then
                        .NoInterface = drClienteDAL("NoInterface")
                    Else
                        .NoInterface = 0
                    End If

                    If drClienteDAL("DsSituacao") IsNot DBNull.Value Then
                        .DsSituacao = drClienteDAL("DsSituacao")
                    Else
                        .DsSituacao = String.Empty
                    End If

                    If drClienteDAL("DsInterface") IsNot DBNull.Value Then
                        .DsInterface = drClienteDAL("DsInterface")
                    Else
                        .DsInterface = String.Empty
                    End If

                    If drClienteDAL("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = drClienteDAL("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception

            Throw ex

        Finally

            If drClienteDAL IsNot Nothing Then
                drClienteDAL.Close()
            End If

        End Try

        Return ClienteBO

    End Function

    ''' <summary>
    ''' Only items whose FoiAtualizado is True are written; the rest are skipped. All writes share
    ''' one transaction, so an exception in any _salvar leaves scope.Complete unreached, and
    ''' disposing the scope rolls back the items already saved. An empty list completes an empty
    ''' scope.
    ''' </summary>
    Public Sub Salvar(ByRef ClienteBO As List(Of ClienteBO))

        Try

            Me.BDados.AbrirConexao()


            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection used for the permission check was opened outside any transaction.
            ' Closing it here and reopening it inside the scope makes the connection that does the
            ' writes open under the ambient transaction.
            Me.BDados.FecharConexao()

            ' RequiresNew starts a transaction of its own even if the caller is already inside
            ' one. These saves therefore commit or roll back independently of any outer
            ' transaction.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each t As ClienteBO In ClienteBO
                    If t.FoiAtualizado Then
                        ' Rebinds each item to this controller's BDados before saving, since the
                        ' item may have been created with a different database object.
                        t.DefinirBDados(Me.BDados)
                        t._salvar()
                    End If
                Next
                scope.Complete()

            End Using


        Catch ex As Exception

            Throw ex

        Finally

            ' On an exception, the Using block disposes the scope (rolling it back) before Catch
            ' and Finally run, so the connection is closed only after the rollback.
            Me.BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Unlike the list overload, this saves the object without checking FoiAtualizado. The save
    ''' runs in its own RequiresNew transaction, which commits only when _salvar returns normally.
    ''' </summary>
    Public Sub Salvar(ByRef ClienteBO As ClienteBO)

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()

            ' As in the list version, the connection is reopened inside the scope so the save runs
            ' under the new transaction.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                ClienteBO.DefinirBDados(Me.BDados)

                ClienteBO._salvar()

                scope.Complete()

            End Using

        Catch ex As Exception

            Throw ex

        Finally

            Me.BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Requires the "Alterar" permission rather than "Incluir"; the "Incluir" check happens later
    ''' when the object is passed to Incluir. The return value is evaluated before Finally closes
    ''' the connection, so the new object holds a BDados that is already closed.
    ''' </summary>
    Public Function Novo() As ClienteBO

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New ClienteBO(Me.BDados)

        Catch ex As Exception

            Throw ex

        Finally

            Me.BDados.FecharConexao()

        End Try

    End Function

    ''' <summary>
    ''' Returns whatever Int32 _incluir produces. No TransactionScope is created, so the insert runs
    ''' directly on the open connection, and its commit depends on ClienteBO and BDados.
    ''' </summary>
    Public Function Incluir(ByRef Cliente As ClienteBO) As Int32

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            Cliente.DefinirBDados(Me.BDados)
            Return Cliente._incluir()

        Catch ex As Exception

            Throw ex

        Finally

            Me.BDados.FecharConexao()

        End Try

    End Function

    ''' <summary>
    ''' Updates the object directly on the open connection, without a TransactionScope. Unlike the
    ''' list Salvar, there is no FoiAtualizado filter, so the update runs every time.
    ''' </summary>
    Public Sub Alterar(ByRef Cliente As ClienteBO)

        Try

            Me.BDados.AbrirConexao()


            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Cliente.DefinirBDados(Me.BDados)
            Cliente._alterar()

        Catch ex As Exception

            Throw ex

        Finally

            Me.BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, inside one RequiresNew
    ''' transaction. A failure on any item rolls back the deletions already made in this call.
    ''' </summary>
    Public Sub Excluir(ByRef ClienteBO As List(Of ClienteBO), Optional IcSincronizando As Boolean = False)

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()


            ' The connection is reopened inside the scope for the same reason as in Salvar: the
            ' deletions must run under this transaction.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each t As ClienteBO In ClienteBO
                    t.DefinirBDados(Me.BDados)
                    t._excluir()
                Next

                scope.Complete()

            End Using

        Catch ex As Exception

            Throw ex

        Finally

            Me.BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Deletes a single object in its own RequiresNew transaction. The permission check runs first
    ''' on a separate open and close of the connection.
    ''' </summary>
    Public Sub Excluir(ByRef ClienteBO As ClienteBO, Optional IcSincronizando As Boolean = False)

        Try

            Me.BDados.AbrirConexao()


            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                ClienteBO.DefinirBDados(Me.BDados)
                ClienteBO._excluir()
                scope.Complete()

            End Using
        Catch ex As Exception

            Throw ex

        Finally

            Me.BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Each call performs two lookups through Contexto: the user from _usuarioVO, then that user's
    ''' group by IdGrupoUsuario. The result is the group's flag for the requested action. "Imprimir"
    ''' is always allowed, and any name not listed throws instead of returning False. This means a
    ''' misspelled action literal in a caller surfaces as an exception, not as a quiet denial.
    ''' </summary>
    Private Function _acessoPermitido(dsMetodo As String) As Boolean

        Dim IcPermitido As Boolean = False

        Dim usuario As UsuarioBO = Contexto._obterUsuario(Me.BDados, _usuarioVO)
        Dim grupoUsuario As GrupoUsuarioBO = Contexto._obterGrupoUsuario(Me.BDados, usuario.IdGrupoUsuario)

        Select Case dsMetodo
            Case "Consultar"
                IcPermitido = grupoUsuario.ClienteConsultar
            Case "Incluir"
                IcPermitido = grupoUsuario.ClienteIncluir
            Case "Alterar"
                IcPermitido = grupoUsuario.ClienteAlterar
            Case "Excluir"
                IcPermitido = grupoUsuario.ClienteExcluir
            Case "Imprimir"
                IcPermitido = True
            Case Else
                ' The action name and the support hint are joined before formatting, so the
                ' message ends with the name followed by " procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return IcPermitido

    End Function

End Class
