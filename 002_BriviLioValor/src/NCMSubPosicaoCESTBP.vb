' Provides the business layer for NCM subposition/CEST records: each public operation checks the
' caller's permission, works through one shared BancoDeDados, and either reads rows through the
' DAL from FabricaDeDados or hands the work to the NCMSubPosicaoCESTBO itself. Reads map each
' reader row into a new BO bound to the same BancoDeDados, turning DBNull columns into empty or
' zero defaults. Writes first rebind the BO with DefinirBDados and then call its _salvar,
' _incluir, _alterar or _excluir. Public methods open and close the connection themselves. The
' Friend _consultar and _obter variants do neither, so the caller must already hold an open
' connection. Save and delete open the connection again inside a new TransactionScope after the
' permission check has closed it.
Imports Microsoft.VisualBasic.CompilerServices
Imports BriviLio.Valor.Comum
Imports System.Transactions
Imports BriviLio.Valor.Comum.Contexto
Imports BriviLio.Valor.Comum.BancoDeDados

''' <summary>
''' Holds the database wrapper and the user for the instance's lifetime; every operation reads both
''' through the properties below rather than taking them as arguments.
''' </summary>
Public Class NCMSubPosicaoCESTBP
    ''' <summary>
    ''' Set once by a constructor and never replaced; BOs produced or saved here are given this same
    ''' instance.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' Always throws, so every instance must be built with a module or an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe NCMSubPosicaoCESTBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module gets its own BancoDeDados built with that module and an empty second
    ''' argument. A module value missing from the Select leaves _BDados as Nothing, and the first
    ''' AbrirConexao call would then fail.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Balanca
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Balanca, "")
            Case Enumerador.ModuloSistema.Controlador
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Controlador, "")
            Case Enumerador.ModuloSistema.GestaoCheffe
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.GestaoCheffe, "")
            Case Enumerador.ModuloSistema.Laboratorio
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Laboratorio, "")
            Case Enumerador.ModuloSistema.PDV
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.PDV, "")
            Case Enumerador.ModuloSistema.Suprimentos
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Suprimentos, "")
            Case Enumerador.ModuloSistema.IntegracaoFiscal
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.IntegracaoFiscal, "")
            Case Enumerador.ModuloSistema.DCL
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.DCL, "")
            Case Enumerador.ModuloSistema.Anvisa
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Anvisa, "")
            Case Enumerador.ModuloSistema.Interface
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Interface, "")
            Case Enumerador.ModuloSistema.GestaoHibrida
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.GestaoHibrida, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Takes an existing BancoDeDados instead of creating one, so code in the same assembly can run
    ''' this class on a connection it already manages, as _consultar and _obter expect.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub


    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    Public Event AndamentoNCMSubPosicaoCEST(ByVal DsAndamento As String)


    ''' <summary>
    ''' Returns an empty list, not Nothing, when no row matches. The defaults "" and -1 go to the
    ''' DAL unchanged and are the same "not given" values that Obter checks.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdCEST As String = "", Optional ByVal CdNCMCapitulo As Integer = -1, Optional ByVal CdNCMPosicao As Integer = -1, Optional ByVal CdNCMSubPosicao As Integer = -1) As List(Of NCMSubPosicaoCESTBO)
        Dim NCMSubPosicaoCESTDAL As INCMSubPosicaoCESTDAL = FabricaDeDados.FabricarNCMSubPosicaoCESTDAL
        Dim Dr As Data.Common.DbDataReader = Nothing
        Dim Retorno As New List(Of NCMSubPosicaoCESTBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido looks
            ' up the user through BDados.
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The reader comes from the DAL and is closed in Finally even when mapping throws
            ' partway through the loop.
            Dr = NCMSubPosicaoCESTDAL._consultar(Me.BDados, CdCEST, CdNCMCapitulo, CdNCMPosicao, CdNCMSubPosicao)
            Do While Dr.Read
                Dim oNcmsubposicaocest As New NCMSubPosicaoCESTBO(Me.BDados)
                With oNcmsubposicaocest
                    ' A DBNull column becomes String.Empty, 0 or False. After mapping, a stored 0
                    ' cannot be told apart from a NULL in the row.
                    If Not Dr("Cd_CEST") Is DBNull.Value Then
                        .CdCEST = CType(Dr("Cd_CEST"), String)
                    Else
                        .CdCEST = String.Empty
                    End If
                    If Not Dr("Cd_NCMCapitulo") Is DBNull.Value Then
                        .CdNCMCapitulo = CType(Dr("Cd_NCMCapitulo"), Integer)
                    Else
                        .CdNCMCapitulo = 0
                    End If
                    If Not Dr("Cd_NCMPosicao") Is DBNull.Value Then
                        .CdNCMPosicao = CType(Dr("Cd_NCMPosicao"), Integer)
                    Else
                        .CdNCMPosicao = 0
                    End If
                    If Not Dr("Cd_NCMSubPosicao") Is DBNull.Value Then
                        .CdNCMSubPosicao = CType(Dr("Cd_NCMSubPosicao"), Integer)
                    Else
                        .CdNCMSubPosicao = 0
                    End If
                    If Not Dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(Dr("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not Dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(Dr("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' Each row gets its own BO bound to BDados, so the list can be passed back to
                ' Salvar or Excluir without first calling Novo.
                Retorno.Add(oNcmsubposicaocest)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection never stays open after the call.
            ' The Dr Is Nothing test covers a failure that happens before the DAL returns a
            ' reader.
            Me.BDados.FecharConexao()
            If Not Dr Is Nothing Then
                Dr.Close()
            End If
        End Try
        Return Retorno
    End Function

    ''' <summary>
    ''' Reads at most one record: only the first row of the reader is mapped, and Nothing is
    ''' returned when there is no row.
    ''' </summary>
    Public Function Obter(ByRef CdCEST As String, ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubPosicao As Integer) As NCMSubPosicaoCESTBO
        ' Throws only when all four keys hold their "not given" values. For example, ("", 84, -1,
        ' -1) passes because the chapter is given. In VB a Nothing string compares equal to
        ' String.Empty, so Nothing counts as not given as well.
        If CdCEST = String.Empty And CdNCMCapitulo = -1 And CdNCMPosicao = -1 And CdNCMSubPosicao = -1 Then
            Throw New Exception("Erro na consulta da NCMSubPosicaoCEST, não foi informado o código para pesquisa")
        End If
        Dim NCMSubPosicaoCESTDAL As INCMSubPosicaoCESTDAL = FabricaDeDados.FabricarNCMSubPosicaoCESTDAL
        Dim Dr As Data.Common.DbDataReader
        Dim Retorno As NCMSubPosicaoCESTBO = Nothing
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The keys go to the DAL ByRef, just as they arrived here.
            Dr = NCMSubPosicaoCESTDAL._obter(Me.BDados, CdCEST, CdNCMCapitulo, CdNCMPosicao, CdNCMSubPosicao)

            ' A single Read: extra rows returned by the DAL are ignored.
            If Dr.Read Then
                Dim oNcmsubposicaocest = New NCMSubPosicaoCESTBO(Me.BDados)

                With oNcmsubposicaocest
                    If Not Dr("Cd_CEST") Is DBNull.Value Then
                        .CdCEST = CType(Dr("Cd_CEST"), String)
                    Else
                        .CdCEST = String.Empty
                    End If
                    If Not Dr("Cd_NCMCapitulo") Is DBNull.Value Then
                        .CdNCMCapitulo = CType(Dr("Cd_NCMCapitulo"), Integer)
                    Else
                        .CdNCMCapitulo = 0
                    End If
                    If Not Dr("Cd_NCMPosicao") Is DBNull.Value Then
                        .CdNCMPosicao = CType(Dr("Cd_NCMPosicao"), Integer)
                    Else
                        .CdNCMPosicao = 0
                    End If
                    If Not Dr("Cd_NCMSubPosicao") Is DBNull.Value Then
                        .CdNCMSubPosicao = CType(Dr("Cd_NCMSubPosicao"), Integer)
                    Else
                        .CdNCMSubPosicao = 0
                    End If
                    If Not Dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(Dr("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not Dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(Dr("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                Retorno = oNcmsubposicaocest

            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not Dr Is Nothing Then
                Dr.Close()
            End If
        End Try
        Return Retorno
    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes the connection. Use it only while
    ''' BDados is already open, for example through the Friend constructor.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdCEST As String = "", Optional ByVal CdNCMCapitulo As Integer = -1, Optional ByVal CdNCMPosicao As Integer = -1, Optional ByVal CdNCMSubPosicao As Integer = -1) As List(Of NCMSubPosicaoCESTBO)
        Dim NCMSubPosicaoCESTDAL As INCMSubPosicaoCESTDAL = FabricaDeDados.FabricarNCMSubPosicaoCESTDAL
        Dim Dr As Data.Common.DbDataReader = Nothing
        Dim Retorno As New List(Of NCMSubPosicaoCESTBO)
        Try
            ' The permission check still queries the user through BDados, which is why the
            ' connection must already be open.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Dr = NCMSubPosicaoCESTDAL._consultar(Me.BDados, CdCEST, CdNCMCapitulo, CdNCMPosicao, CdNCMSubPosicao)
            Do While Dr.Read
                Dim oNcmsubposicaocest = New NCMSubPosicaoCESTBO(Me.BDados)

                With oNcmsubposicaocest
                    If Not Dr("Cd_CEST") Is DBNull.Value Then
                        .CdCEST = CType(Dr("Cd_CEST"), String)
                    Else
                        .CdCEST = String.Empty
                    End If
                    If Not Dr("Cd_NCMCapitulo") Is DBNull.Value Then
                        .CdNCMCapitulo = CType(Dr("Cd_NCMCapitulo"), Integer)
                    Else
                        .CdNCMCapitulo = 0
                    End If
                    If Not Dr("Cd_NCMPosicao") Is DBNull.Value Then
                        .CdNCMPosicao = CType(Dr("Cd_NCMPosicao"), Integer)
                    Else
                        .CdNCMPosicao = 0
                    End If
                    If Not Dr("Cd_NCMSubPosicao") Is DBNull.Value Then
                        .CdNCMSubPosicao = CType(Dr("Cd_NCMSubPosicao"), Integer)
                    Else
                        .CdNCMSubPosicao = 0
                    End If
                    If Not Dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(Dr("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not Dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(Dr("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                Retorno.Add(oNcmsubposicaocest)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here. The connection is left as the caller had it.
            If Not Dr Is Nothing Then
                Dr.Close()
            End If
        End Try
        Return Retorno
    End Function

    ''' <summary>
    ''' Same key rule and single-row mapping as Obter, with the connection state left to the caller.
    ''' </summary>
    Friend Function _obter(ByRef CdCEST As String, ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubPosicao As Integer) As NCMSubPosicaoCESTBO
        If CdCEST = String.Empty And CdNCMCapitulo = -1 And CdNCMPosicao = -1 And CdNCMSubPosicao = -1 Then
            Throw New Exception("Erro na consulta da NCMSubPosicaoCEST, não foi informado o código para pesquisa")
        End If
        Dim NCMSubPosicaoCESTDAL As INCMSubPosicaoCESTDAL = FabricaDeDados.FabricarNCMSubPosicaoCESTDAL
        Dim Dr As Data.Common.DbDataReader
        Dim Retorno As NCMSubPosicaoCESTBO = Nothing
        Try

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Dr = NCMSubPosicaoCESTDAL._obter(Me.BDados, CdCEST, CdNCMCapitulo, CdNCMPosicao, CdNCMSubPosicao)

            ' If nothing matches, the method returns Nothing rather than throwing.
            If Dr.Read Then
                Dim oNcmsubposicaocest = New NCMSubPosicaoCESTBO(Me.BDados)

                With oNcmsubposicaocest
                    If Not Dr("Cd_CEST") Is DBNull.Value Then
                        .CdCEST = CType(Dr("Cd_CEST"), String)
                    Else
                        .CdCEST = String.Empty
                    End If
                    If Not Dr("Cd_NCMCapitulo") Is DBNull.Value Then
                        .CdNCMCapitulo = CType(Dr("Cd_NCMCapitulo"), Integer)
                    Else
                        .CdNCMCapitulo = 0
                    End If
                    If Not Dr("Cd_NCMPosicao") Is DBNull.Value Then
                        .CdNCMPosicao = CType(Dr("Cd_NCMPosicao"), Integer)
                    Else
                        .CdNCMPosicao = 0
                    End If
                    If Not Dr("Cd_NCMSubPosicao") Is DBNull.Value Then
                        .CdNCMSubPosicao = CType(Dr("Cd_NCMSubPosicao"), Integer)
                    Else
                        .CdNCMSubPosicao = 0
                    End If
                    If Not Dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(Dr("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not Dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(Dr("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                Retorno = oNcmsubposicaocest

            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not Dr Is Nothing Then
                Dr.Close()
            End If
        End Try
        Return Retorno
    End Function


    ''' <summary>
    ''' Saves only the items flagged by FoiAtualizado, all inside one new transaction. If any item
    ''' throws, scope.Complete is never reached and the transaction is not committed.
    ''' </summary>
    Public Sub Salvar(ByRef NCMSubPosicaoCESTBO As List(Of NCMSubPosicaoCESTBO))
        Try
            ' The connection is opened only for the permission check and closed again before the
            ' scope starts, so the work below runs on a connection opened inside the transaction.
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()

            ' RequiresNew starts its own transaction even if the caller already has one, so this
            ' save commits or fails independently of any outer scope.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                For Each oNcmsubposicaocest As NCMSubPosicaoCESTBO In NCMSubPosicaoCESTBO
                    ' Items whose FoiAtualizado is False are skipped and never rebound. An empty
                    ' list commits an empty transaction.
                    If oNcmsubposicaocest.FoiAtualizado Then
                        ' Rebinding each item is needed because items may carry another
                        ' BancoDeDados, or one whose connection is closed, for example from Novo.
                        oNcmsubposicaocest.DefinirBDados(Me.BDados)
                        oNcmsubposicaocest._salvar()
                    End If
                Next

                ' Must be the last step in the Using block. Disposing the scope without Complete
                ' aborts the transaction.
                scope.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' The single-item form always calls _salvar, with no FoiAtualizado check, inside its own new
    ''' transaction.
    ''' </summary>
    Public Sub Salvar(ByRef NCMSubPosicaoCESTBO As NCMSubPosicaoCESTBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                NCMSubPosicaoCESTBO.DefinirBDados(Me.BDados)
                NCMSubPosicaoCESTBO._salvar()

                scope.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Requires the "Alterar" permission, not "Incluir". The returned BO is bound to BDados, but
    ''' Finally closes the connection before the caller receives it.
    ''' </summary>
    Public Function Novo() As NCMSubPosicaoCESTBO
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Dim oNcmsubposicaocest As New NCMSubPosicaoCESTBO(Me.BDados)
            ' Finally runs after this value is taken, so the connection is already closed when the
            ' caller uses the BO.
            Return oNcmsubposicaocest

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever Integer _incluir produces. The insert runs on the open connection without a
    ''' TransactionScope.
    ''' </summary>
    Public Function Incluir(ByRef NCMSubPosicaoCEST As NCMSubPosicaoCESTBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            NCMSubPosicaoCEST.DefinirBDados(Me.BDados)
            ' DefinirBDados must come before _incluir so the BO writes through this instance's
            ' open connection.
            Return NCMSubPosicaoCEST._incluir

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates through the BO's _alterar on the open connection, with no TransactionScope of its
    ''' own, so it joins any ambient transaction the caller has.
    ''' </summary>
    Public Sub Alterar(ByRef NCMSubPosicaoCEST As NCMSubPosicaoCESTBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            NCMSubPosicaoCEST.DefinirBDados(Me.BDados)
            NCMSubPosicaoCEST._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Deletes every item in the list, without looking at FoiAtualizado, inside one new
    ''' transaction. A failure on any item leaves scope.Complete unreached, so none of the deletes
    ''' commit. IcSincronizando is not read here.
    ''' </summary>
    Public Sub Excluir(ByRef NCMSubPosicaoCESTBO As List(Of NCMSubPosicaoCESTBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                ' Each item is rebound before _excluir so all deletes use the connection opened
                ' inside the scope.
                For Each oNcmsubposicaocest As NCMSubPosicaoCESTBO In NCMSubPosicaoCESTBO
                    oNcmsubposicaocest.DefinirBDados(Me.BDados)
                    oNcmsubposicaocest._excluir()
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
    ''' Single-item delete with the same pattern: check the permission, close, open a new
    ''' transaction, reopen, rebind, then _excluir.
    ''' </summary>
    Public Sub Excluir(ByRef NCMSubPosicaoCESTBO As NCMSubPosicaoCESTBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                NCMSubPosicaoCESTBO.DefinirBDados(Me.BDados)
                NCMSubPosicaoCESTBO._excluir()

                scope.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Each of the five recognized operation names returns True, so this method never returns
    ''' False. Any other name throws, which makes a misspelled name at a call site fail at run time.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim acessoPermitido As Boolean = False
        ' The user lookup runs before the name is tested, so it needs an open BDados even for a
        ' name that is then rejected. Any error from the lookup surfaces first.
        Dim oUsuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                acessoPermitido = True
            Case "Incluir"
                acessoPermitido = True
            Case "Alterar"
                acessoPermitido = True
            Case "Excluir"
                acessoPermitido = True
            Case "Imprimir"
                acessoPermitido = True
            ' The message names the requested operation. For example, "Imprimi" would give
            ' "...modulo  : Imprimi procure o suporte técnico".
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return acessoPermitido
    End Function


End Class
