' Business layer for NCM-to-CEST item records. Each call first checks the caller's permission,
' then reads rows through an INCMItemCESTDAL obtained from FabricaDeDados and maps them into
' NCMItemCESTBO objects, or hands BO objects to their own _salvar, _incluir, _alterar and _excluir
' methods for writing. One BancoDeDados instance is held for the object's life and passed to the
' DAL and to every BO; it is chosen by module in the constructor or shared through the Friend
' constructor. Public methods open that connection themselves and close it in Finally, while the
' Friend _consultar and _obter expect the caller to have it open already. Salvar and Excluir run
' their writes inside a new TransactionScope, so nothing is committed until the whole loop
' finishes.
Imports BriviLio.Valor.Comum
Imports System.Transactions

Public Class NCMItemCESTBP

    ''' <summary>
    ''' Connection wrapper used for every call. Only the constructors assign it, so all BOs built or
    ''' rebound here share the same instance.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Caller identity passed to Contexto._obterUsuario on each permission check.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO
    ''' <summary>
    ''' Parameterless construction is rejected outright with ContrutorBPSemModuloException, so every
    ''' instance must be given a system module and a user.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe NCMItemCESTBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Builds a BancoDeDados for the given module, passing the same module value and an empty
    ''' second argument. Each listed module maps to itself. A module value not listed in the Select
    ''' leaves _BDados as Nothing, and the first later call to AbrirConexao would then fail with a
    ''' NullReferenceException.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)

        Select Case NoModuloSistema
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.PAF_ECF
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PAF_ECF, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.NFE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFE, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.NFCE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFCE, "")

            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.MDFE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.MDFE, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.WEB
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.WEB, "")

            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.SPF_NFE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SPF_NFE, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.SPF_NFC
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SPF_NFC, "")

            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.SPF_LF
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SPF_LF, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.SPF_LFNFE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SPF_LFNFE, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.SPF_LFNFC
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SPF_LFNFC, "")

            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.SPF_LFDANFE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SPF_LFDANFE, "")

        End Select
        ' The user is stored no matter which module branch ran.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Lets code in the same assembly share an existing BancoDeDados. With this overload, the
    ''' connection's open and close state belongs to whoever created that instance, which is what
    ''' _consultar and _obter rely on.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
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


    Public Event AndamentoNCMItemCEST(ByVal DsAndamento As String)

    ''' <summary>
    ''' Returns every row the DAL matches, mapped to BOs. The defaults "" and -1 are the same values
    ''' Obter treats as not informed, and they are passed to the DAL unchanged. The list is created
    ''' before the Try, so a query with no rows returns an empty list rather than Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdCEST As String = "",
                              Optional ByVal CdNCMCapitulo As Integer = -1,
                              Optional ByVal CdNCMItem As Integer = -1,
                              Optional ByVal CdNCMPosicao As Integer = -1,
                              Optional ByVal CdNCMSubPosicao As Integer = -1) As List(Of NCMItemCESTBO)
        ' A new DAL instance is obtained from the factory on every call; nothing is cached between
        ' calls.
        Dim NCMItemCESTDAL As INCMItemCESTDAL = FabricaDeDados.FabricarNCMItemCESTDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim NCMItemCESTBOL As New List(Of NCMItemCESTBO)

        Try
            ' The connection must be open before the permission check, because _acessoPermitido
            ' loads the user through BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The five filter values are forwarded exactly as given; how they restrict the rows is
            ' decided by the DAL.
            dr = NCMItemCESTDAL._consultar(BDados, CdCEST, CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubPosicao)


            While dr.Read()

                ' Each BO receives this object's BDados, so later writes through the BO use the
                ' same connection wrapper.
                Dim NCMItemCESTBO As New NCMItemCESTBO(BDados)

                With NCMItemCESTBO
                    ' Null columns get neutral values. Cd_CEST becomes String.Empty, the four NCM
                    ' codes and Ic_Sincronizado become Nothing (the default of whatever type the
                    ' property has), and No_CheckSum becomes 0. Non-null values are assigned
                    ' straight from the column object and converted to the property's type.
                    If (dr.Item("Cd_CEST") Is DBNull.Value) = False Then
                        .CdCEST = dr.Item("Cd_CEST")
                    Else
                        .CdCEST = String.Empty
                    End If
                    If (dr.Item("Cd_NCMCapitulo") Is DBNull.Value) = False Then
                        .CdNCMCapitulo = dr.Item("Cd_NCMCapitulo")
                    Else
                        .CdNCMCapitulo = Nothing
                    End If
                    If (dr.Item("Cd_NCMItem") Is DBNull.Value) = False Then
                        .CdNCMItem = dr.Item("Cd_NCMItem")
                    Else
                        .CdNCMItem = Nothing
                    End If
                    If (dr.Item("Cd_NCMPosicao") Is DBNull.Value) = False Then
                        .CdNCMPosicao = dr.Item("Cd_NCMPosicao")
                    Else
                        .CdNCMPosicao = Nothing
                    End If
                    If (dr.Item("Cd_NCMSubPosicao") Is DBNull.Value) = False Then
                        .CdNCMSubPosicao = dr.Item("Cd_NCMSubPosicao")
                    Else
                        .CdNCMSubPosicao = Nothing
                    End If
                    If (dr.Item("Ic_Sincronizado") Is DBNull.Value) = False Then
                        .IcSincronizado = dr.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If (dr.Item("No_CheckSum") Is DBNull.Value) = False Then
                        .NoCheckSum = dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                NCMItemCESTBOL.Add(NCMItemCESTBO)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed whether the read succeeded or threw. The reader is then
            ' closed only if the DAL actually returned one.
            BDados.FecharConexao()
            If dr Is Nothing = False Then
                dr.Close()
            End If

        End Try
        Return NCMItemCESTBOL
    End Function

    ''' <summary>
    ''' Looks up a single record and returns Nothing when no row matches. If the DAL returns several
    ''' rows, only the first is mapped.
    ''' </summary>
    Public Function Obter(ByRef CdCEST As String,
                          ByRef CdNCMCapitulo As Integer,
                          ByRef CdNCMItem As Integer,
                          ByRef CdNCMPosicao As Integer,
                          ByRef CdNCMSubPosicao As Integer) As NCMItemCESTBO


        ' The guard throws only when all five keys are at their sentinel values. For example,
        ' Obter("", -1, -1, -1, -1) throws before any connection is opened, while Obter("", 85,
        ' -1, -1, -1) goes on to the DAL. And evaluates all five comparisons here, which has no
        ' side effects.
        If CdCEST = String.Empty And CdNCMCapitulo = -1 And
            CdNCMItem = -1 And CdNCMPosicao = -1 And CdNCMSubPosicao = -1 Then
            Throw New System.Exception("Erro na consulta da NCMItemCEST, não foi informado o código para pesquisa")
        End If

        Dim NCMItemCESTDAL As INCMItemCESTDAL = FabricaDeDados.FabricarNCMItemCESTDAL()
        Dim dr As System.Data.Common.DbDataReader
        Dim NCMItemCESTBO As NCMItemCESTBO = Nothing

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = NCMItemCESTDAL._obter(BDados, CdCEST, CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubPosicao)

            ' Read is called once, so any rows after the first are ignored.
            If dr.Read() Then

                NCMItemCESTBO = New NCMItemCESTBO(BDados)

                With NCMItemCESTBO
                    ' Same null-to-default mapping as in Consultar.
                    If (dr.Item("Cd_CEST") Is DBNull.Value) = False Then
                        .CdCEST = dr.Item("Cd_CEST")
                    Else
                        .CdCEST = String.Empty
                    End If
                    If (dr.Item("Cd_NCMCapitulo") Is DBNull.Value) = False Then
                        .CdNCMCapitulo = dr.Item("Cd_NCMCapitulo")
                    Else
                        .CdNCMCapitulo = Nothing
                    End If
                    If (dr.Item("Cd_NCMItem") Is DBNull.Value) = False Then
                        .CdNCMItem = dr.Item("Cd_NCMItem")
                    Else
                        .CdNCMItem = Nothing
                    End If
                    If (dr.Item("Cd_NCMPosicao") Is DBNull.Value) = False Then
                        .CdNCMPosicao = dr.Item("Cd_NCMPosicao")
                    Else
                        .CdNCMPosicao = Nothing
                    End If
                    If (dr.Item("Cd_NCMSubPosicao") Is DBNull.Value) = False Then
                        .CdNCMSubPosicao = dr.Item("Cd_NCMSubPosicao")
                    Else
                        .CdNCMSubPosicao = Nothing
                    End If
                    If (dr.Item("Ic_Sincronizado") Is DBNull.Value) = False Then
                        .IcSincronizado = dr.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If (dr.Item("No_CheckSum") Is DBNull.Value) = False Then
                        .NoCheckSum = dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If dr Is Nothing = False Then
                dr.Close()
            End If
        End Try
        Return NCMItemCESTBO
    End Function

    ''' <summary>
    ''' Same query and mapping as Consultar, but without opening or closing the connection. The
    ''' caller must already have BDados open, since both _acessoPermitido and the DAL use it. Only
    ''' the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdCEST As String = "",
                               Optional ByVal CdNCMCapitulo As Integer = -1,
                               Optional ByVal CdNCMItem As Integer = -1,
                               Optional ByVal CdNCMPosicao As Integer = -1,
                               Optional ByVal CdNCMSubPosicao As Integer = -1) As List(Of NCMItemCESTBO)

        Dim NCMItemCESTDAL As INCMItemCESTDAL = FabricaDeDados.FabricarNCMItemCESTDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim NCMItemCESTBOL As New List(Of NCMItemCESTBO)

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            dr = NCMItemCESTDAL._consultar(BDados, CdCEST, CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubPosicao)


            While dr.Read()

                Dim NCMItemCESTBO As New NCMItemCESTBO(BDados)

                With NCMItemCESTBO
                    ' Same null-to-default mapping as in Consultar.
                    If (dr.Item("Cd_CEST") Is DBNull.Value) = False Then
                        .CdCEST = dr.Item("Cd_CEST")
                    Else
                        .CdCEST = String.Empty
                    End If
                    If (dr.Item("Cd_NCMCapitulo") Is DBNull.Value) = False Then
                        .CdNCMCapitulo = dr.Item("Cd_NCMCapitulo")
                    Else
                        .CdNCMCapitulo = Nothing
                    End If
                    If (dr.Item("Cd_NCMItem") Is DBNull.Value) = False Then
                        .CdNCMItem = dr.Item("Cd_NCMItem")
                    Else
                        .CdNCMItem = Nothing
                    End If
                    If (dr.Item("Cd_NCMPosicao") Is DBNull.Value) = False Then
                        .CdNCMPosicao = dr.Item("Cd_NCMPosicao")
                    Else
                        .CdNCMPosicao = Nothing
                    End If
                    If (dr.Item("Cd_NCMSubPosicao") Is DBNull.Value) = False Then
                        .CdNCMSubPosicao = dr.Item("Cd_NCMSubPosicao")
                    Else
                        .CdNCMSubPosicao = Nothing
                    End If
                    If (dr.Item("Ic_Sincronizado") Is DBNull.Value) = False Then
                        .IcSincronizado = dr.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If (dr.Item("No_CheckSum") Is DBNull.Value) = False Then
                        .NoCheckSum = dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                NCMItemCESTBOL.Add(NCMItemCESTBO)

            End While

        Catch ex As Exception
            Throw ex
        Finally

            If dr Is Nothing = False Then
                dr.Close()
            End If

        End Try
        Return NCMItemCESTBOL
    End Function

    ''' <summary>
    ''' Friend counterpart of Obter, with the same sentinel guard and first-row mapping, leaving the
    ''' connection state to the caller.
    ''' </summary>
    Friend Function _obter(ByRef CdCEST As String,
                           ByRef CdNCMCapitulo As Integer,
                           ByRef CdNCMItem As Integer,
                           ByRef CdNCMPosicao As Integer,
                           ByRef CdNCMSubPosicao As Integer) As NCMItemCESTBO


        If CdCEST = String.Empty And CdNCMCapitulo = -1 And
            CdNCMItem = -1 And CdNCMPosicao = -1 And CdNCMSubPosicao = -1 Then
            Throw New System.Exception("Erro na consulta da NCMItemCEST, não foi informado o código para pesquisa")
        End If

        Dim NCMItemCESTDAL As INCMItemCESTDAL = FabricaDeDados.FabricarNCMItemCESTDAL()
        Dim dr As System.Data.Common.DbDataReader
        Dim NCMItemCESTBO As NCMItemCESTBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = NCMItemCESTDAL._obter(BDados, CdCEST, CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubPosicao)

            If dr.Read() Then

                NCMItemCESTBO = New NCMItemCESTBO(BDados)

                With NCMItemCESTBO
                    ' Same null-to-default mapping as in Consultar.
                    If (dr.Item("Cd_CEST") Is DBNull.Value) = False Then
                        .CdCEST = dr.Item("Cd_CEST")
                    Else
                        .CdCEST = String.Empty
                    End If
                    If (dr.Item("Cd_NCMCapitulo") Is DBNull.Value) = False Then
                        .CdNCMCapitulo = dr.Item("Cd_NCMCapitulo")
                    Else
                        .CdNCMCapitulo = Nothing
                    End If
                    If (dr.Item("Cd_NCMItem") Is DBNull.Value) = False Then
                        .CdNCMItem = dr.Item("Cd_NCMItem")
                    Else
                        .CdNCMItem = Nothing
                    End If
                    If (dr.Item("Cd_NCMPosicao") Is DBNull.Value) = False Then
                        .CdNCMPosicao = dr.Item("Cd_NCMPosicao")
                    Else
                        .CdNCMPosicao = Nothing
                    End If
                    If (dr.Item("Cd_NCMSubPosicao") Is DBNull.Value) = False Then
                        .CdNCMSubPosicao = dr.Item("Cd_NCMSubPosicao")
                    Else
                        .CdNCMSubPosicao = Nothing
                    End If
                    If (dr.Item("Ic_Sincronizado") Is DBNull.Value) = False Then
                        .IcSincronizado = dr.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If (dr.Item("No_CheckSum") Is DBNull.Value) = False Then
                        .NoCheckSum = dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally

            If dr Is Nothing = False Then
                dr.Close()
            End If
        End Try
        Return NCMItemCESTBO
    End Function


    ''' <summary>
    ''' Saves only the BOs in the list whose FoiAtualizado returns True; unchanged items are
    ''' skipped. An empty list opens and completes a transaction scope with no writes.
    ''' </summary>
    Public Sub Salvar(ByRef NCMItemCESTBO As List(Of NCMItemCESTBO))
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection used for the permission check is closed before the scope begins and
            ' reopened inside it, so the writes run while the new transaction is ambient. ADO.NET
            ' connections that support it enlist when they are opened within a TransactionScope.
            BDados.FecharConexao()

            ' RequiresNew starts a transaction independent of any transaction the caller already
            ' has in scope, so an outer rollback does not undo these saves.
            Using Scope As New System.Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each item As NCMItemCESTBO In NCMItemCESTBO
                    If item.FoiAtualizado() Then
                        ' Each item is pointed at this object's BDados before saving, so a BO
                        ' created elsewhere still writes through the connection opened inside the
                        ' scope.
                        item.DefinirBDados(BDados)
                        item._salvar()
                    End If
                Next
                ' Complete is reached only if every _salvar returned normally. An exception leaves
                ' the Using block without it, and disposing an uncompleted scope rolls the
                ' transaction back.
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item form of Salvar. It does not consult FoiAtualizado, so the item is always passed
    ''' to _salvar.
    ''' </summary>
    Public Sub Salvar(ByRef NCMItemCESTBO As NCMItemCESTBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            Using Scope As New System.Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                ' As in the list form, the connection is reopened inside the scope and the BO is
                ' rebound to it before _salvar runs.
                BDados.AbrirConexao()
                NCMItemCESTBO.DefinirBDados(BDados)
                NCMItemCESTBO._salvar()
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns a fresh BO bound to this BDados after an Alterar permission check. The connection is
    ''' opened only for that check, and Finally still closes it after the Return.
    ''' </summary>
    Public Function Novo() As NCMItemCESTBO
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New NCMItemCESTBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Returns the value produced by the BO's _incluir. Unlike Salvar and Excluir, no
    ''' TransactionScope is created, so the insert runs on the plain open connection.
    ''' </summary>
    Public Function Incluir(ByRef NCMItemCEST As NCMItemCESTBO) As Integer
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            NCMItemCEST.DefinirBDados(BDados)
            Return NCMItemCEST._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Runs the BO's _alterar on the open connection, also without a TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef NCMItemCEST As NCMItemCESTBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            NCMItemCEST.DefinirBDados(BDados)
            NCMItemCEST._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every item in the list in one new transaction; unlike the list form of Salvar, there
    ''' is no changed-state filter. A failure on any item leaves the scope uncompleted, so deletions
    ''' made before it are not committed by this scope.
    ''' </summary>
    Public Sub Excluir(ByRef NCMItemCESTBO As List(Of NCMItemCESTBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            ' Same close-then-reopen sequence as in Salvar, so the deletions run inside the new
            ' scope.
            Using Scope As New System.Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each item As NCMItemCESTBO In NCMItemCESTBO
                    item.DefinirBDados(BDados)
                    item._excluir()
                Next
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-item delete, using the same permission check and RequiresNew scope as the list form.
    ''' </summary>
    Public Sub Excluir(ByRef NCMItemCESTBO As NCMItemCESTBO, Optional ByVal IcSincronizando As Boolean = False)
        Try


            BDados.AbrirConexao()


            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using Scope As New System.Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                NCMItemCESTBO.DefinirBDados(BDados)
                NCMItemCESTBO._excluir()
                Scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Loads the UsuarioBO for usuarioVO through Contexto, which needs the connection already open,
    ''' so an error there propagates before the name is examined. It then decides by method name:
    ''' Consultar, Incluir, Alterar, Excluir and Imprimir return True, and any other name throws
    ''' ErroGenericoException. A misspelled name passed by a caller therefore raises an error
    ''' instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim IcAcessoPermitido As Boolean = False

        Dim U As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                Return True
            Case "Incluir"
                Return True
            Case "Alterar"
                Return True
            Case "Excluir"
                Return True
            Case "Imprimir"
                Return True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select
    End Function

End Class
