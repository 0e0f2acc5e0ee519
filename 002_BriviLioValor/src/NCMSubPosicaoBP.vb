''' <summary>
''' Business layer for NCM sub-position records. Each public method checks a permission, opens the
''' shared database handle and closes it in a Finally block. Reads ask a DAL from FabricaDeDados for
''' a data reader and map each row into an NCMSubPosicaoBO, turning DBNull into 0 or False. The
''' Friend _consultar and _obter do the same mapping but never open or close the connection, so the
''' caller decides its state. Salvar and Excluir check permission on one connection, close it, then
''' reopen it inside a RequiresNew TransactionScope so that all item writes commit or roll back
''' together. Incluir and Alterar write without a scope.
''' </summary>
Public Class NCMSubPosicaoBP

    ''' <summary>
    ''' Database handle used by every method and handed to each BO this class creates or writes, so
    ''' all of them share one connection state.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As Comum.UsuarioVO


    ''' <summary>
    ''' Always throws, so no instance can exist without a module and a user; callers must use one of
    ''' the other constructors.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe NCMSubPosicaoBP sem informar o módulo do Sistema")
    End Sub


    ''' <summary>
    ''' Each listed module builds a BancoDeDados for that same module with an empty second argument.
    ''' If NoModuloSistema matches none of the cases, _BDados stays Nothing and the first
    ''' AbrirConexao call fails.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Valor.Comum.Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case Valor.Comum.Enumerador.ModuloSistema.PDV
                _BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.PDV, "")
            Case Valor.Comum.Enumerador.ModuloSistema.Transportador
                _BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.Transportador, "")
            Case Valor.Comum.Enumerador.ModuloSistema.Contábil
                _BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.Contábil, "")
            Case Valor.Comum.Enumerador.ModuloSistema.Fiscal
                _BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.Fiscal, "")
            Case Valor.Comum.Enumerador.ModuloSistema.Chat
                _BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.Chat, "")
            Case Valor.Comum.Enumerador.ModuloSistema.Sincronização
                _BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.Sincronização, "")
            Case Valor.Comum.Enumerador.ModuloSistema.ControladorDeProcessos
                _BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.ControladorDeProcessos, "")
            Case Valor.Comum.Enumerador.ModuloSistema.APF
                _BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.APF, "")
            Case Valor.Comum.Enumerador.ModuloSistema.Monitor
                _BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.Monitor, "")
            Case Valor.Comum.Enumerador.ModuloSistema.ERP
                _BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.ERP, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a handle the caller already owns instead of building a new one, so the Friend query
    ''' methods run on the caller's open connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub


    ''' <summary>
    ''' Every method reads the handle through this property rather than the field; both return the
    ''' same object.
    ''' </summary>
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


    Public Event AndamentoNCMSubPosicao(DsAndamento As String)

    ''' <summary>
    ''' The three filters default to -1 and go unchanged to the DAL's _consultar, which decides how
    ''' -1 is treated. The result is a new list on each call, and it is empty when the reader
    ''' returns no rows.
    ''' </summary>
    Public Function Consultar(Optional CdNCMCapitulo As Integer = -1, Optional CdNCMPosicao As Integer = -1, Optional CdNCMSubPosicao As Integer = -1) As List(Of NCMSubPosicaoBO)

        Dim NCMSubPosicaoDAL As INCMSubPosicaoDAL = FabricaDeDados.FabricarNCMSubPosicaoDAL
        Dim NCMSubPosicaoDR As System.Data.Common.DbDataReader = Nothing
        Dim ListaBP As New List(Of NCMSubPosicaoBO)

        Try

            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through Contexto with this same handle.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            NCMSubPosicaoDR = NCMSubPosicaoDAL._consultar(BDados, CdNCMCapitulo, CdNCMPosicao, CdNCMSubPosicao)

            ' Each row becomes a new BO bound to the same BDados. A NULL column becomes a default,
            ' so a row with Cd_NCMPosicao NULL gives CdNCMPosicao = 0 and a NULL Ic_Sincronizado
            ' gives False.
            While NCMSubPosicaoDR.Read()
                Dim NCMSubPosicaoBP As New NCMSubPosicaoBO(
                    BDados)
                With NCMSubPosicaoBP
                    If Not NCMSubPosicaoDR("Cd_NCMCapitulo") Is DBNull.Value Then
                        ' The reader returns Object, and VB's implicit conversion turns it into
                        ' the property's type; a value that cannot be converted throws here and
                        ' goes to the Catch.
                        .CdNCMCapitulo = NCMSubPosicaoDR("Cd_NCMCapitulo")
                    Else
                        .CdNCMCapitulo = 0
                    End If
                    If Not NCMSubPosicaoDR("Cd_NCMPosicao") Is DBNull.Value Then
                        .CdNCMPosicao = NCMSubPosicaoDR("Cd_NCMPosicao")
                    Else
                        .CdNCMPosicao = 0
                    End If
                    If Not NCMSubPosicaoDR("Cd_NCMSubPosicao") Is DBNull.Value Then
                        .CdNCMSubPosicao = NCMSubPosicaoDR("Cd_NCMSubPosicao")
                    Else
                        .CdNCMSubPosicao = 0
                    End If
                    If Not NCMSubPosicaoDR("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = NCMSubPosicaoDR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not NCMSubPosicaoDR("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = NCMSubPosicaoDR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ListaBP.Add(NCMSubPosicaoBP)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' This runs on success and on failure. The reader is Nothing when the failure happened
            ' before the DAL call, such as a denied permission, and that is why it is checked
            ' before Close.
            BDados.FecharConexao()
            If (Not (NCMSubPosicaoDR Is Nothing)) Then
                NCMSubPosicaoDR.Close()
            End If
        End Try

        ' Returned only after Finally has closed both connection and reader, so the BOs in the
        ' list hold a closed handle.
        Return ListaBP

    End Function

    ''' <summary>
    ''' Looks up one sub-position by its three codes. It returns Nothing when no row matches, and
    ''' maps only the first row when several come back.
    ''' </summary>
    Public Function Obter(ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubPosicao As Integer) As NCMSubPosicaoBO

        ' Rejected only when all three codes are -1. For example, (85, -1, -1) passes this check
        ' and is sent to the DAL as is.
        If CdNCMCapitulo = -1 And CdNCMPosicao = -1 And CdNCMSubPosicao = -1 Then
            Throw New Exception("Erro na consulta da NCMSubPosicao, não foi informado o código para pesquisa")
        End If

        Dim NCMSubPosicaoDAL As INCMSubPosicaoDAL = FabricaDeDados.FabricarNCMSubPosicaoDAL
        Dim NCMSubPosicaoDR As System.Data.Common.DbDataReader = Nothing
        Dim NCMSubPosicaoBP As NCMSubPosicaoBO = Nothing

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            NCMSubPosicaoDR = NCMSubPosicaoDAL._obter(BDados, CdNCMCapitulo, CdNCMPosicao, CdNCMSubPosicao)

            ' Read is called once, so any further rows in the reader are ignored.
            If NCMSubPosicaoDR.Read() Then
                NCMSubPosicaoBP = New NCMSubPosicaoBO(
                    BDados)
                With NCMSubPosicaoBP
                    If Not NCMSubPosicaoDR("Cd_NCMCapitulo") Is DBNull.Value Then
                        .CdNCMCapitulo = NCMSubPosicaoDR("Cd_NCMCapitulo")
                    Else
                        .CdNCMCapitulo = 0
                    End If
                    If Not NCMSubPosicaoDR("Cd_NCMPosicao") Is DBNull.Value Then
                        .CdNCMPosicao = NCMSubPosicaoDR("Cd_NCMPosicao")
                    Else
                        .CdNCMPosicao = 0
                    End If
                    If Not NCMSubPosicaoDR("Cd_NCMSubPosicao") Is DBNull.Value Then
                        .CdNCMSubPosicao = NCMSubPosicaoDR("Cd_NCMSubPosicao")
                    Else
                        .CdNCMSubPosicao = 0
                    End If
                    If Not NCMSubPosicaoDR("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = NCMSubPosicaoDR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not NCMSubPosicaoDR("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = NCMSubPosicaoDR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If (Not (NCMSubPosicaoDR Is Nothing)) Then
                NCMSubPosicaoDR.Close()
            End If
        End Try

        ' Nothing means the DAL returned no row for these codes; callers must check for it before
        ' use.
        Return NCMSubPosicaoBP

    End Function

    ''' <summary>
    ''' Same filtering and row mapping as Consultar, but the connection is neither opened nor closed
    ''' here. BDados must already be open for both the permission check and the DAL call, and the
    ''' caller keeps ownership of it.
    ''' </summary>
    Friend Function _consultar(Optional CdNCMCapitulo As Integer = -1, Optional CdNCMPosicao As Integer = -1, Optional CdNCMSubPosicao As Integer = -1) As List(Of NCMSubPosicaoBO)

        Dim NCMSubPosicaoDAL As INCMSubPosicaoDAL = FabricaDeDados.FabricarNCMSubPosicaoDAL
        Dim NCMSubPosicaoDR As System.Data.Common.DbDataReader = Nothing
        Dim ListaBP As New List(Of NCMSubPosicaoBO)

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            NCMSubPosicaoDR = NCMSubPosicaoDAL._consultar(BDados, CdNCMCapitulo, CdNCMPosicao, CdNCMSubPosicao)

            While NCMSubPosicaoDR.Read()
                Dim NCMSubPosicaoBP As New NCMSubPosicaoBO(
                    BDados)
                With NCMSubPosicaoBP
                    If Not NCMSubPosicaoDR("Cd_NCMCapitulo") Is DBNull.Value Then
                        .CdNCMCapitulo = NCMSubPosicaoDR("Cd_NCMCapitulo")
                    Else
                        .CdNCMCapitulo = 0
                    End If
                    If Not NCMSubPosicaoDR("Cd_NCMPosicao") Is DBNull.Value Then
                        .CdNCMPosicao = NCMSubPosicaoDR("Cd_NCMPosicao")
                    Else
                        .CdNCMPosicao = 0
                    End If
                    If Not NCMSubPosicaoDR("Cd_NCMSubPosicao") Is DBNull.Value Then
                        .CdNCMSubPosicao = NCMSubPosicaoDR("Cd_NCMSubPosicao")
                    Else
                        .CdNCMSubPosicao = 0
                    End If
                    If Not NCMSubPosicaoDR("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = NCMSubPosicaoDR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not NCMSubPosicaoDR("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = NCMSubPosicaoDR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ListaBP.Add(NCMSubPosicaoBP)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection is left as the caller had it.
            If (Not (NCMSubPosicaoDR Is Nothing)) Then
                NCMSubPosicaoDR.Close()
            End If
        End Try

        Return ListaBP

    End Function

    ''' <summary>
    ''' Same rules as Obter: throws when all three codes are -1 and returns Nothing on no row. It
    ''' relies on the caller's open connection.
    ''' </summary>
    Friend Function _obter(ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubPosicao As Integer) As NCMSubPosicaoBO

        If CdNCMCapitulo = -1 And CdNCMPosicao = -1 And CdNCMSubPosicao = -1 Then
            Throw New Exception("Erro na consulta da NCMSubPosicao, não foi informado o código para pesquisa")
        End If

        Dim NCMSubPosicaoDAL As INCMSubPosicaoDAL = FabricaDeDados.FabricarNCMSubPosicaoDAL
        Dim NCMSubPosicaoDR As System.Data.Common.DbDataReader = Nothing
        Dim NCMSubPosicaoBP As NCMSubPosicaoBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            NCMSubPosicaoDR = NCMSubPosicaoDAL._obter(BDados, CdNCMCapitulo, CdNCMPosicao, CdNCMSubPosicao)

            If NCMSubPosicaoDR.Read() Then
                NCMSubPosicaoBP = New NCMSubPosicaoBO(
                    BDados)
                With NCMSubPosicaoBP
                    If Not NCMSubPosicaoDR("Cd_NCMCapitulo") Is DBNull.Value Then
                        .CdNCMCapitulo = NCMSubPosicaoDR("Cd_NCMCapitulo")
                    Else
                        .CdNCMCapitulo = 0
                    End If
                    If Not NCMSubPosicaoDR("Cd_NCMPosicao") Is DBNull.Value Then
                        .CdNCMPosicao = NCMSubPosicaoDR("Cd_NCMPosicao")
                    Else
                        .CdNCMPosicao = 0
                    End If
                    If Not NCMSubPosicaoDR("Cd_NCMSubPosicao") Is DBNull.Value Then
                        .CdNCMSubPosicao = NCMSubPosicaoDR("Cd_NCMSubPosicao")
                    Else
                        .CdNCMSubPosicao = 0
                    End If
                    If Not NCMSubPosicaoDR("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = NCMSubPosicaoDR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not NCMSubPosicaoDR("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = NCMSubPosicaoDR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If (Not (NCMSubPosicaoDR Is Nothing)) Then
                NCMSubPosicaoDR.Close()
            End If
        End Try

        Return NCMSubPosicaoBP

    End Function

    ''' <summary>
    ''' Writes only the items whose FoiAtualizado is True; the others are skipped. All writes run in
    ''' one new transaction, so if any item's _salvar throws, Complete is never reached and every
    ''' earlier item's write in this call is rolled back.
    ''' </summary>
    Public Sub Salvar(ByRef NCMSubPosicaoBO As List(Of NCMSubPosicaoBO))


        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closed after the check so that it is reopened inside the scope, where the connection
            ' can take part in the scope's transaction.
            BDados.FecharConexao()

            Using scope As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each Item In NCMSubPosicaoBO
                    If Item.FoiAtualizado Then
                        ' Gives the item this class's handle, now open inside the transaction,
                        ' before it writes itself.
                        Item.DefinirBDados(BDados)
                        Item._salvar()
                    End If
                Next
                ' Marks the scope to commit; if it is skipped, disposing the scope at End Using
                ' rolls the work back.
                scope.Complete()
            End Using


        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the list overload, this one writes the object without looking at FoiAtualizado,
    ''' inside its own RequiresNew transaction.
    ''' </summary>
    Public Sub Salvar(ByRef NCMSubPosicaoBO As NCMSubPosicaoBO)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using scope As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                NCMSubPosicaoBO.DefinirBDados(BDados)
                NCMSubPosicaoBO._salvar()
                scope.Complete()
            End Using


        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Requires the "Alterar" permission, not "Incluir". The returned BO is bound to BDados, but
    ''' the Finally block closes the connection after the Return value is built, so the new object
    ''' starts with a closed handle.
    ''' </summary>
    Public Function Novo() As NCMSubPosicaoBO

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New NCMSubPosicaoBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Returns the Integer produced by the BO's _incluir. There is no TransactionScope, so the
    ''' insert runs on the plain connection opened here and closed in Finally.
    ''' </summary>
    Public Function Incluir(ByRef NCMSubPosicao As NCMSubPosicaoBO) As Integer

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If


            NCMSubPosicao.DefinirBDados(BDados)
            Return NCMSubPosicao._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Updates one object on the plain connection without a TransactionScope; the permission check
    ''' uses "Alterar".
    ''' </summary>
    Public Sub Alterar(ByRef NCMSubPosicao As NCMSubPosicaoBO)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If


            NCMSubPosicao.DefinirBDados(BDados)
            NCMSubPosicao._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, inside one RequiresNew
    ''' transaction; one failure rolls back all deletes made in this call.
    ''' </summary>
    Public Sub Excluir(ByRef NCMSubPosicaoBO As List(Of NCMSubPosicaoBO), Optional ByVal IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            'armazena a transação
            Using scope As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)

                ' Reopened inside the scope so the deletes run under its transaction, after the
                ' check was done on a separate open and close.
                BDados.AbrirConexao()

                For Each Item In NCMSubPosicaoBO
                    Item.DefinirBDados(BDados)
                    Item._excluir()
                Next
                'efetiva a transação
                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-object form of the list Excluir: same permission check, same close-and-reopen, and
    ''' its own RequiresNew transaction around one _excluir.
    ''' </summary>
    Public Sub Excluir(ByRef NCMSubPosicaoBO As NCMSubPosicaoBO, Optional ByVal IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            'armazena a transação
            Using scope As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                NCMSubPosicaoBO.DefinirBDados(BDados)
                NCMSubPosicaoBO._excluir()

                'efetiva a transação
                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Loads the current user through Contexto with this class's handle on every check. The public
    ''' methods open BDados before calling it, and the Friend ones rely on the caller's connection.
    ''' Each of the five known method names sets True, so this returns True or throws and never
    ''' returns False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim permitido As Boolean = False

        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                permitido = True
            Case "Incluir"
                permitido = True
            Case "Alterar"
                permitido = True
            Case "Excluir"
                permitido = True
            Case "Imprimir"
                permitido = True
            Case Else
                ' Any name outside the five listed, including different casing such as
                ' "consultar", ends up here. The method name and a support hint are appended into
                ' the message.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return permitido
    End Function

End Class
