' Business layer for warehouse records that turns rows from the data access layer into
' AlmoxarifadoBO objects and hands inserts, updates, saves and deletes to those objects. Every
' public operation opens the shared BancoDeDados, runs a permission check through
' _acessoPermitido, does its work and closes the connection in a Finally block. Save and delete
' close the connection after the check and reopen it inside a new TransactionScope, so the whole
' batch either completes or is discarded together. The Friend _consultar and _obter do the same
' reads but never open or close the connection, so the caller must already have it open. The
' database handle and the user are set once by a constructor and shared by every call.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Controlador
Imports System.Transactions
Imports BriviLio.Valor.OFX


Public Class AlmoxarifadoBP

#Region " Declarações Internas "
    ''' <summary>
    ''' Database handle used by every method and given to each AlmoxarifadoBO through its
    ''' constructor or DefinirBDados. It stays Nothing if the module constructor receives a module
    ''' that is not in its Select.
    ''' </summary>
    Dim _BDados As BancoDeDados
    ''' <summary>
    ''' User identity passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Dim _usuarioVO As UsuarioVO
#End Region

#Region " Declarações Publicas "
    ''' <summary>
    ''' Always throws, so an instance can only come from a constructor that supplies a module or an
    ''' existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe AlmoxarifadoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the chosen module with an empty second argument. The nine listed
    ''' modules map one to one, and any other value leaves _BDados as Nothing. The ByRef arguments
    ''' are read and never reassigned.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)

        Select Case NoModuloSistema
            Case ModuloSistema.ValorEstoque : Me._BDados = New BancoDeDados(ModuloSistema.ValorEstoque, "")
            Case ModuloSistema.ValorGinfes : Me._BDados = New BancoDeDados(ModuloSistema.ValorGinfes, "")
            Case ModuloSistema.ValorMatricial : Me._BDados = New BancoDeDados(ModuloSistema.ValorMatricial, "")
            Case ModuloSistema.ValorPadrao : Me._BDados = New BancoDeDados(ModuloSistema.ValorPadrao, "")
            Case ModuloSistema.ValorPizzaria : Me._BDados = New BancoDeDados(ModuloSistema.ValorPizzaria, "")
            Case ModuloSistema.ValorMobileVendedor : Me._BDados = New BancoDeDados(ModuloSistema.ValorMobileVendedor, "")
            Case ModuloSistema.ValorMobileServidor : Me._BDados = New BancoDeDados(ModuloSistema.ValorMobileServidor, "")
            Case ModuloSistema.ValorMobileEntregador : Me._BDados = New BancoDeDados(ModuloSistema.ValorMobileEntregador, "")
            Case ModuloSistema.ValorMobileMotorista : Me._BDados = New BancoDeDados(ModuloSistema.ValorMobileMotorista, "")
        End Select

        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already holds instead of creating one, which suits callers
    ''' of _consultar and _obter that manage the connection themselves.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    Public Event AndamentoAlmoxarifado(ByVal DsAndamento As String)

    ''' <summary>
    ''' Passes all three filters unchanged to the DAL query, whose treatment of 0 and "" is decided
    ''' there. Each row becomes an AlmoxarifadoBO bound to BDados, and NULL columns become 0, False
    ''' or String.Empty. For example, a row with Nm_Almoxarifado NULL and No_CheckSum 17 yields
    ''' NmAlmoxarifado "" and NoCheckSum 17. No rows gives an empty list, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdAlmoxarifado As Integer = 0,
                              Optional ByVal CdPessoaUsuaria As Integer = 0,
                              Optional ByVal NmAlmoxarifado As String = "") As List(Of AlmoxarifadoBO)

        Dim iAlmoxarifado As IAlmoxarifadoDAL = FabricaDeDados.FabricarAlmoxarifadoDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim listaAlmoxarifadoBO As New List(Of AlmoxarifadoBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through the same BDados.
            BDados.AbrirConexao()

            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = iAlmoxarifado._consultar(BDados, CdAlmoxarifado, CdPessoaUsuaria, NmAlmoxarifado)

            Do While dr.Read()
                Dim AlmoxarifadoBO As New AlmoxarifadoBO(BDados)

                With AlmoxarifadoBO
                    ' DBNull is tested before each CType, because converting DBNull.Value to
                    ' Integer, Boolean or String would throw.
                    If dr("Cd_Almoxarifado") Is DBNull.Value Then
                        .CdAlmoxarifado = 0
                    Else
                        .CdAlmoxarifado = CType(dr("Cd_Almoxarifado"), Integer)
                    End If

                    If dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = 0
                    Else
                        .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                    End If

                    If dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = False
                    Else
                        .IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                    End If

                    If dr("Nm_Almoxarifado") Is DBNull.Value Then
                        .NmAlmoxarifado = String.Empty
                    Else
                        .NmAlmoxarifado = CType(dr("Nm_Almoxarifado"), String)
                    End If

                    If dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = 0
                    Else
                        .NoCheckSum = CType(dr("No_CheckSum"), Integer)
                    End If

                End With

                ' Every returned object holds a reference to this class's BDados, so later calls
                ' on it use the same database.
                listaAlmoxarifadoBO.Add(AlmoxarifadoBO)

            Loop

        Catch exErrGen As Exception
            Throw exErrGen
        Finally
            ' Runs on success and on failure, releasing the connection and the reader even when
            ' the permission check or a conversion throws.
            BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return listaAlmoxarifadoBO

    End Function

    ''' <summary>
    ''' Needs at least one non-zero code. For example, (0, 0) throws before any database work, while
    ''' (0, 5) or (3, 0) goes on to the query. Only the first row is mapped, and Nothing is returned
    ''' when no row matches. The ByRef parameters are not modified.
    ''' </summary>
    Public Function Obter(ByRef CdAlmoxarifado As Integer,
                          ByRef CdPessoaUsuaria As Integer) As AlmoxarifadoBO

        If CdAlmoxarifado = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da Almoxarifado, não foi informado o código para pesquisa")
        End If

        Dim iAlmoxarifado As IAlmoxarifadoDAL = FabricaDeDados.FabricarAlmoxarifadoDAL()
        Dim dr As Common.DbDataReader

        Dim AlmoxarifadoBO As AlmoxarifadoBO = Nothing

        Try
            BDados.AbrirConexao()

            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = iAlmoxarifado._obter(BDados, CdAlmoxarifado, CdPessoaUsuaria)

            ' A single Read means any further rows from the query are ignored.
            If dr.Read() Then

                AlmoxarifadoBO = New AlmoxarifadoBO(BDados)

                With AlmoxarifadoBO
                    If dr("Cd_Almoxarifado") Is DBNull.Value Then
                        .CdAlmoxarifado = 0
                    Else
                        .CdAlmoxarifado = CType(dr("Cd_Almoxarifado"), Integer)
                    End If

                    If dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = 0
                    Else
                        .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                    End If

                    If dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = False
                    Else
                        .IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                    End If

                    If dr("Nm_Almoxarifado") Is DBNull.Value Then
                        .NmAlmoxarifado = String.Empty
                    Else
                        .NmAlmoxarifado = CType(dr("Nm_Almoxarifado"), String)
                    End If

                    If dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = 0
                    Else
                        .NoCheckSum = CType(dr("No_CheckSum"), Integer)
                    End If

                End With

            End If

        Catch exErrGen As Exception
            Throw exErrGen
        Finally
            BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return AlmoxarifadoBO

    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it does no connection handling. The caller must have BDados
    ''' open, for example inside its own transaction, and only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdAlmoxarifado As Integer = 0,
                               Optional ByVal CdPessoaUsuaria As Integer = 0,
                               Optional ByVal NmAlmoxarifado As String = "") As List(Of AlmoxarifadoBO)

        Dim iAlmoxarifado As IAlmoxarifadoDAL = FabricaDeDados.FabricarAlmoxarifadoDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim listaAlmoxarifadoBO As New List(Of AlmoxarifadoBO)

        Try

            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = iAlmoxarifado._consultar(BDados, CdAlmoxarifado, CdPessoaUsuaria, NmAlmoxarifado)

            Do While dr.Read()
                Dim AlmoxarifadoBO As New AlmoxarifadoBO(BDados)

                With AlmoxarifadoBO
                    If dr("Cd_Almoxarifado") Is DBNull.Value Then
                        .CdAlmoxarifado = 0
                    Else
                        .CdAlmoxarifado = CType(dr("Cd_Almoxarifado"), Integer)
                    End If

                    If dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = 0
                    Else
                        .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                    End If

                    If dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = False
                    Else
                        .IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                    End If

                    If dr("Nm_Almoxarifado") Is DBNull.Value Then
                        .NmAlmoxarifado = String.Empty
                    Else
                        .NmAlmoxarifado = CType(dr("Nm_Almoxarifado"), String)
                    End If

                    If dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = 0
                    Else
                        .NoCheckSum = CType(dr("No_CheckSum"), Integer)
                    End If

                End With

                listaAlmoxarifadoBO.Add(AlmoxarifadoBO)

            Loop

        Catch exErrGen As Exception
            Throw exErrGen
        Finally
            ' Only the reader is closed, so the connection is left in the state the caller gave
            ' it.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return listaAlmoxarifadoBO

    End Function

    ''' <summary>
    ''' Same lookup as Obter, including the rule that rejects two zero codes, but it expects BDados
    ''' to be open already and leaves it open.
    ''' </summary>
    Friend Function _obter(ByRef CdAlmoxarifado As Integer,
                           ByRef CdPessoaUsuaria As Integer) As AlmoxarifadoBO

        If CdAlmoxarifado = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da Almoxarifado, não foi informado o código para pesquisa")
        End If

        Dim iAlmoxarifado As IAlmoxarifadoDAL = FabricaDeDados.FabricarAlmoxarifadoDAL()
        Dim dr As Common.DbDataReader

        Dim AlmoxarifadoBO As AlmoxarifadoBO = Nothing

        Try

            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = iAlmoxarifado._obter(BDados, CdAlmoxarifado, CdPessoaUsuaria)

            If dr.Read() Then

                AlmoxarifadoBO = New AlmoxarifadoBO(BDados)

                With AlmoxarifadoBO
                    If dr("Cd_Almoxarifado") Is DBNull.Value Then
                        .CdAlmoxarifado = 0
                    Else
                        .CdAlmoxarifado = CType(dr("Cd_Almoxarifado"), Integer)
                    End If

                    If dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = 0
                    Else
                        .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                    End If

                    If dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = False
                    Else
                        .IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                    End If

                    If dr("Nm_Almoxarifado") Is DBNull.Value Then
                        .NmAlmoxarifado = String.Empty
                    Else
                        .NmAlmoxarifado = CType(dr("Nm_Almoxarifado"), String)
                    End If

                    If dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = 0
                    Else
                        .NoCheckSum = CType(dr("No_CheckSum"), Integer)
                    End If

                End With

            End If

        Catch exErrGen As Exception
            Throw exErrGen
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return AlmoxarifadoBO

    End Function

    ''' <summary>
    ''' The permission check runs on a short-lived connection that is closed before the transaction
    ''' starts, so that the connection reopened inside the scope belongs to the new transaction. If
    ''' any _salvar throws, Complete is never reached and disposing the scope rolls back the whole
    ''' batch. For example, with three updated items where the second fails, none of them is
    ''' committed.
    ''' </summary>
    Public Sub Salvar(ByRef AlmoxarifadoBO As List(Of AlmoxarifadoBO))

        Try
            BDados.AbrirConexao()

            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            ' RequiresNew starts an independent transaction even when the caller already has an
            ' ambient one, so this batch commits or rolls back on its own.
            Using t As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each oAlmoxarifado As AlmoxarifadoBO In AlmoxarifadoBO
                    ' Items whose FoiAtualizado is False are skipped, so unchanged records cost no
                    ' database work.
                    If oAlmoxarifado.FoiAtualizado Then
                        ' Rebinds each item to this class's connection, because the item may have
                        ' been built with another BancoDeDados, such as one from an earlier
                        ' Consultar.
                        oAlmoxarifado.DefinirBDados(BDados)
                        oAlmoxarifado._salvar()
                    End If
                Next

                ' Marks the transaction for commit only after every item has saved. The Finally
                ' block then closes the connection after the scope has been disposed.
                t.Complete()
            End Using

        Catch exErrGen As Exception
            Throw exErrGen
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the list overload, this one saves the item without checking FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef AlmoxarifadoBO As AlmoxarifadoBO)

        Try

            BDados.AbrirConexao()

            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using t As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                AlmoxarifadoBO.DefinirBDados(BDados)
                AlmoxarifadoBO._salvar()
                t.Complete()
            End Using

        Catch exErrGen As Exception
            Throw exErrGen
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Creates an unsaved AlmoxarifadoBO bound to BDados after the Incluir check, and writes
    ''' nothing to the database. The Finally block still closes the connection after the Return.
    ''' </summary>
    Public Function Novo() As AlmoxarifadoBO
        Try
            BDados.AbrirConexao()

            If Me._acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Dim oAlmoxarifado As New AlmoxarifadoBO(BDados)
            Return oAlmoxarifado

        Catch exErrGen As Exception
            Throw exErrGen
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever integer the object's _incluir produces. There is no TransactionScope here,
    ''' so the insert runs directly on the open connection.
    ''' </summary>
    Public Function Incluir(ByRef Almoxarifado As AlmoxarifadoBO) As Integer

        Try
            BDados.AbrirConexao()

            If Me._acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            Almoxarifado.DefinirBDados(BDados)
            Return Almoxarifado._incluir()


        Catch exErrGen As Exception
            Throw exErrGen
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Updates through the object's _alterar on the open connection, outside any TransactionScope
    ''' created by this class.
    ''' </summary>
    Public Sub Alterar(ByRef Almoxarifado As AlmoxarifadoBO)

        Try
            BDados.AbrirConexao()

            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Almoxarifado.DefinirBDados(BDados)
            Almoxarifado._alterar()

        Catch exErrGen As Exception
            Throw exErrGen
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, inside one new transaction. A
    ''' failure on any item leaves the scope uncompleted, so no deletion from the batch is
    ''' committed.
    ''' </summary>
    Public Sub Excluir(ByRef AlmoxarifadoBO As List(Of AlmoxarifadoBO),
                       Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()

            If Me._acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using t As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' The items are deleted in list order on the same reopened connection.
                For Each oAlmoxarifado As AlmoxarifadoBO In AlmoxarifadoBO
                    oAlmoxarifado.DefinirBDados(BDados)
                    oAlmoxarifado._excluir()
                Next

                t.Complete()
            End Using

        Catch exErrGen As Exception
            Throw exErrGen
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-item delete with the same pattern: check, close, then reopen inside a new scope so
    ''' the delete commits only when Complete is reached.
    ''' </summary>
    Public Sub Excluir(ByRef AlmoxarifadoBO As AlmoxarifadoBO,
                       Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()

            If Me._acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using t As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                AlmoxarifadoBO.DefinirBDados(BDados)

                AlmoxarifadoBO._excluir()

                t.Complete()

            End Using

        Catch exErrGen As Exception
            Throw exErrGen
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
#End Region

#Region " Declarações Privadas - Métodos Vitais "
    ''' <summary>
    ''' Loads the user with BDados, which every caller opens beforehand, or in the Friend methods
    ''' expects to be open. It returns True for the five names listed. Any other name throws instead
    ''' of returning False, so a caller passing "Salvar" gets an exception rather than a denial.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim lgRetorno As Boolean = False
        Dim oUsuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar" : lgRetorno = True
            Case "Incluir" : lgRetorno = True
            Case "Alterar" : lgRetorno = True
            Case "Excluir" : lgRetorno = True
            Case "Imprimir" : lgRetorno = True
            Case Else
                ' The method name is embedded in the message. For example, "Salvar" produces "O
                ' usuário não tem permissão para modulo  : Salvar procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        'Retorno
        Return lgRetorno


    End Function
#End Region

#Region " Declarações Privadas "

#End Region

End Class
