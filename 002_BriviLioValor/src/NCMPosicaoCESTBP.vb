' Reads, creates, saves and deletes NCMPosicaoCESTBO records for a user, passing each request to a
' DAL from FabricaDeDados over the one BancoDeDados the instance holds. Public methods open that
' connection, check the operation name with _acessoPermitido, do the work and close the connection
' in Finally. The list and single saves and deletes reopen the connection inside a new
' TransactionScope, so the items commit together or not at all. Reader rows become BOs through the
' same column mapping in four places, which turns DBNull into an empty string, 0 or False. The
' Friend constructor, _consultar and _obter leave opening and closing the connection to the
' caller.
Imports System.Transactions
Imports System.Data.Common

Public Class NCMPosicaoCESTBP
    ''' <summary>
    ''' Connection wrapper shared by every method here and handed to each BO through its constructor
    ''' or DefinirBDados, so the BOs run their own persistence on this same connection.
    ''' </summary>
    Dim _BDados As BancoDeDados
    ''' <summary>
    ''' User identity passed to Contexto._obterUsuario on each permission check; it is stored as
    ''' given and never changed here.
    ''' </summary>
    Dim _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Always throws, so an instance can only be built with a module, or with an existing
    ''' BancoDeDados through the Friend constructor.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe NCMPosicaoCESTBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module gets its own BancoDeDados created for that same module. For a module
    ''' value not listed, no case matches and _BDados stays Nothing.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.PDV
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PDV, "")
            Case Comum.Enumerador.ModuloSistema.Valor
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Valor, "")
            Case Comum.Enumerador.ModuloSistema.Administrador
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Administrador, "")
            Case Comum.Enumerador.ModuloSistema.ValorVeiculos
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorVeiculos, "")
            Case Comum.Enumerador.ModuloSistema.ValorWebAdm
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorWebAdm, "")
            Case Comum.Enumerador.ModuloSistema.P2K
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.P2K, "")
            Case Comum.Enumerador.ModuloSistema.ValorAssets
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorAssets, "")
            Case Comum.Enumerador.ModuloSistema.ValorMA
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorMA, "")
            Case Comum.Enumerador.ModuloSistema.ValorGestor
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorGestor, "")
            Case Comum.Enumerador.ModuloSistema.ValorMES
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorMES, "")
            Case Comum.Enumerador.ModuloSistema.ValorBPMCloud
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorBPMCloud, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already owns instead of creating one, so this instance
    ''' works on the caller's connection. Pair it with _consultar and _obter, which neither open nor
    ''' close that connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    Public Delegate Sub AndamentoNCMPosicaoCESTEventHandler(ByVal DsAndamento As String)
    Public Event AndamentoNCMPosicaoCEST As AndamentoNCMPosicaoCESTEventHandler

    ''' <summary>
    ''' The defaults "" and -1 are passed to the DAL unchanged along with any given values; the
    ''' result has one BO per row read, and is an empty list when the reader returns no rows.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdCEST As String = "",
                              Optional ByVal CdNCMCapitulo As Integer = -1,
                              Optional ByVal CdNCMPosicao As Integer = -1) As List(Of NCMPosicaoCESTBO)

        Dim NCMPosicaoCESTDAL As INCMPosicaoCESTDAL = FabricaDeDados.FabricarNCMPosicaoCESTDAL()
        ' Starts as Nothing so the Finally block can tell whether the DAL call got far enough to
        ' return a reader before it closes it.
        Dim NCMPosicaoCESTTemporario As DbDataReader = Nothing

        Dim ListaNCMPosicaoCESTBO As New List(Of NCMPosicaoCESTBO)

        Try

            ' The connection is opened before the permission check because _acessoPermitido passes
            ' BDados to the user lookup.
            BDados.AbrirConexao()

            If Me._acessoPermitido("Consultar") = False Then
                Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            NCMPosicaoCESTTemporario = NCMPosicaoCESTDAL._consultar(Me.BDados, CdCEST, CdNCMCapitulo, CdNCMPosicao)

            ' Each row produces a new BO bound to BDados, so BOs returned from here can later be
            ' saved or deleted through the same connection wrapper.
            Do While NCMPosicaoCESTTemporario.Read()

                Dim NCMPosicaoCESTBO As New NCMPosicaoCESTBO(Me.BDados)
                With NCMPosicaoCESTBO
                    ' Every column is tested against DBNull before conversion, because CStr, CInt
                    ' or CBool on DBNull would throw. A row with Cd_NCMCapitulo NULL and
                    ' Ic_Sincronizado NULL yields CdNCMCapitulo 0 and IcSincronizado False.
                    If NCMPosicaoCESTTemporario("Cd_CEST") IsNot DBNull.Value Then
                        .CdCEST = CStr(NCMPosicaoCESTTemporario("Cd_CEST"))
                    Else
                        .CdCEST = String.Empty
                    End If
                    If NCMPosicaoCESTTemporario("Cd_NCMCapitulo") IsNot DBNull.Value Then
                        .CdNCMCapitulo = CInt(NCMPosicaoCESTTemporario("Cd_NCMCapitulo"))
                    Else
                        .CdNCMCapitulo = 0
                    End If
                    If NCMPosicaoCESTTemporario("Cd_NCMPosicao") IsNot DBNull.Value Then
                        .CdNCMPosicao = CInt(NCMPosicaoCESTTemporario("Cd_NCMPosicao"))
                    Else
                        .CdNCMPosicao = 0
                    End If
                    If NCMPosicaoCESTTemporario("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(NCMPosicaoCESTTemporario("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If NCMPosicaoCESTTemporario("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(NCMPosicaoCESTTemporario("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ListaNCMPosicaoCESTBO.Add(NCMPosicaoCESTBO)

            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection opened at the top is closed even
            ' when the permission check, the DAL call or a conversion throws.
            BDados.FecharConexao()
            If NCMPosicaoCESTTemporario IsNot Nothing Then
                NCMPosicaoCESTTemporario.Close()
            End If
        End Try

        Return ListaNCMPosicaoCESTBO
    End Function


    ''' <summary>
    ''' Returns Nothing when the DAL reader has no row. Only the first row is read; any further rows
    ''' are ignored.
    ''' </summary>
    Public Function Obter(ByRef CdCEST As String,
                          ByRef CdNCMCapitulo As Integer,
                          ByRef CdNCMPosicao As Integer) As NCMPosicaoCESTBO

        ' Rejects the call only when all three keys equal the Consultar defaults. For example ("",
        ' -1, 7) passes because CdNCMPosicao is set, while ("", -1, -1) throws before any
        ' connection is opened.
        If CdCEST = String.Empty And CdNCMCapitulo = -1 And CdNCMPosicao = -1 Then
            Throw New Exception("Erro na consulta da NCMPosicaoCEST, não foi informado o código para pesquisa")
        End If


        Dim NCMPosicaoCESTDAL As INCMPosicaoCESTDAL = FabricaDeDados.FabricarNCMPosicaoCESTDAL()
        Dim NCMPosicaoCESTTemporario As DbDataReader

        Dim NCMPosicaoCESTVO As NCMPosicaoCESTBO = Nothing

        Try

            BDados.AbrirConexao()

            If Me._acessoPermitido("Consultar") = False Then
                Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            NCMPosicaoCESTTemporario = NCMPosicaoCESTDAL._obter(Me.BDados, CdCEST, CdNCMCapitulo, CdNCMPosicao)

            ' A single Read maps at most one record, using the same DBNull-to-default rules as
            ' Consultar.
            If NCMPosicaoCESTTemporario.Read() Then

                NCMPosicaoCESTVO = New NCMPosicaoCESTBO(Me.BDados)
                With NCMPosicaoCESTVO
                    If NCMPosicaoCESTTemporario("Cd_CEST") IsNot DBNull.Value Then
                        .CdCEST = CStr(NCMPosicaoCESTTemporario("Cd_CEST"))
                    Else
                        .CdCEST = String.Empty
                    End If
                    If NCMPosicaoCESTTemporario("Cd_NCMCapitulo") IsNot DBNull.Value Then
                        .CdNCMCapitulo = CInt(NCMPosicaoCESTTemporario("Cd_NCMCapitulo"))
                    Else
                        .CdNCMCapitulo = 0
                    End If
                    If NCMPosicaoCESTTemporario("Cd_NCMPosicao") IsNot DBNull.Value Then
                        .CdNCMPosicao = CInt(NCMPosicaoCESTTemporario("Cd_NCMPosicao"))
                    Else
                        .CdNCMPosicao = 0
                    End If
                    If NCMPosicaoCESTTemporario("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(NCMPosicaoCESTTemporario("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If NCMPosicaoCESTTemporario("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(NCMPosicaoCESTTemporario("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If NCMPosicaoCESTTemporario IsNot Nothing Then
                NCMPosicaoCESTTemporario.Close()
            End If
        End Try

        ' Nothing here means no matching row was read; callers must check for it before using the
        ' result.
        Return NCMPosicaoCESTVO
    End Function

    ''' <summary>
    ''' Same query and mapping as Consultar, but the caller must already have BDados open, since
    ''' nothing here opens or closes the connection; only the reader is closed.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdCEST As String = "",
                               Optional ByVal CdNCMCapitulo As Integer = -1,
                               Optional ByVal CdNCMPosicao As Integer = -1) As List(Of NCMPosicaoCESTBO)

        Dim NCMPosicaoCESTDAL As INCMPosicaoCESTDAL = FabricaDeDados.FabricarNCMPosicaoCESTDAL()
        Dim NCMPosicaoCESTTemporario As DbDataReader = Nothing

        Dim ListaNCMPosicaoCESTBO As New List(Of NCMPosicaoCESTBO)

        Try

            If Me._acessoPermitido("Consultar") = False Then
                Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            NCMPosicaoCESTTemporario = NCMPosicaoCESTDAL._consultar(Me.BDados, CdCEST, CdNCMCapitulo, CdNCMPosicao)

            Do While NCMPosicaoCESTTemporario.Read()

                Dim NCMPosicaoCESTBO As New NCMPosicaoCESTBO(Me.BDados)
                With NCMPosicaoCESTBO
                    If NCMPosicaoCESTTemporario("Cd_CEST") IsNot DBNull.Value Then
                        .CdCEST = CStr(NCMPosicaoCESTTemporario("Cd_CEST"))
                    Else
                        .CdCEST = String.Empty
                    End If
                    If NCMPosicaoCESTTemporario("Cd_NCMCapitulo") IsNot DBNull.Value Then
                        .CdNCMCapitulo = CInt(NCMPosicaoCESTTemporario("Cd_NCMCapitulo"))
                    Else
                        .CdNCMCapitulo = 0
                    End If
                    If NCMPosicaoCESTTemporario("Cd_NCMPosicao") IsNot DBNull.Value Then
                        .CdNCMPosicao = CInt(NCMPosicaoCESTTemporario("Cd_NCMPosicao"))
                    Else
                        .CdNCMPosicao = 0
                    End If
                    If NCMPosicaoCESTTemporario("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(NCMPosicaoCESTTemporario("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If NCMPosicaoCESTTemporario("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(NCMPosicaoCESTTemporario("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ListaNCMPosicaoCESTBO.Add(NCMPosicaoCESTBO)

            Loop

        Catch ex As Exception
            Throw ex
        Finally
            If NCMPosicaoCESTTemporario IsNot Nothing Then
                NCMPosicaoCESTTemporario.Close()
            End If
        End Try

        Return ListaNCMPosicaoCESTBO

    End Function

    ''' <summary>
    ''' Same guard, lookup and mapping as Obter, but it relies on the caller having BDados open and
    ''' does not close the connection afterwards.
    ''' </summary>
    Friend Function _obter(ByRef CdCEST As String,
                           ByRef CdNCMCapitulo As Integer,
                           ByRef CdNCMPosicao As Integer) As NCMPosicaoCESTBO

        ' Throws only when every key is still at its default of empty string or -1.
        If CdCEST = String.Empty And CdNCMCapitulo = -1 And CdNCMPosicao = -1 Then
            Throw New Exception("Erro na consulta da NCMPosicaoCEST, não foi informado o código para pesquisa")
        End If

        Dim NCMPosicaoCESTDAL As INCMPosicaoCESTDAL = FabricaDeDados.FabricarNCMPosicaoCESTDAL()
        Dim NCMPosicaoCESTTemporario As DbDataReader

        Dim NCMPosicaoCESTVO As NCMPosicaoCESTBO = Nothing

        Try

            If Me._acessoPermitido("Consultar") = False Then
                Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            NCMPosicaoCESTTemporario = NCMPosicaoCESTDAL._obter(Me.BDados, CdCEST, CdNCMCapitulo, CdNCMPosicao)


            ' When the reader has no row, the method returns Nothing instead of throwing.
            If NCMPosicaoCESTTemporario.Read() Then

                NCMPosicaoCESTVO = New NCMPosicaoCESTBO(Me.BDados)
                With NCMPosicaoCESTVO
                    If NCMPosicaoCESTTemporario("Cd_CEST") IsNot DBNull.Value Then
                        .CdCEST = CStr(NCMPosicaoCESTTemporario("Cd_CEST"))
                    Else
                        .CdCEST = String.Empty
                    End If
                    If NCMPosicaoCESTTemporario("Cd_NCMCapitulo") IsNot DBNull.Value Then
                        .CdNCMCapitulo = CInt(NCMPosicaoCESTTemporario("Cd_NCMCapitulo"))
                    Else
                        .CdNCMCapitulo = 0
                    End If
                    If NCMPosicaoCESTTemporario("Cd_NCMPosicao") IsNot DBNull.Value Then
                        .CdNCMPosicao = CInt(NCMPosicaoCESTTemporario("Cd_NCMPosicao"))
                    Else
                        .CdNCMPosicao = 0
                    End If
                    If NCMPosicaoCESTTemporario("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(NCMPosicaoCESTTemporario("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If NCMPosicaoCESTTemporario("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(NCMPosicaoCESTTemporario("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            If NCMPosicaoCESTTemporario IsNot Nothing Then
                NCMPosicaoCESTTemporario.Close()
            End If
        End Try

        Return NCMPosicaoCESTVO

    End Function

    ''' <summary>
    ''' Saves the changed BOs of the list inside one new transaction; if any _Salvar throws,
    ''' Complete is skipped and disposing the scope rolls back the items already saved.
    ''' </summary>
    Public Sub Salvar(ByRef NCMPosicaoCESTBO As List(Of NCMPosicaoCESTBO))
        Try

            BDados.AbrirConexao()

            If Me._acessoPermitido("Alterar") = False Then
                Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection used for the permission check is closed before the scope is created,
            ' and a fresh open happens inside the scope so the saves run while the new transaction
            ' is ambient.
            BDados.FecharConexao()

            'Salva a lista de objetos em uma única transaçao
            Using Escopo As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each _CBO In NCMPosicaoCESTBO
                    ' Only objects whose FoiAtualizado is True are written; the others are
                    ' skipped, so an unchanged or empty list completes the scope without doing any
                    ' work.
                    If _CBO.FoiAtualizado Then
                        ' Each BO is rebound to this instance's BancoDeDados before saving,
                        ' whichever connection it was loaded with.
                        _CBO.DefinirBDados(Me.BDados)
                        _CBO._Salvar()
                    End If
                Next

                ' Marks the transaction to commit when the Using block ends; an exception before
                ' this line leaves it uncommitted.
                Escopo.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object form of Salvar: the same permission check, then one _Salvar inside its own new
    ''' TransactionScope. Unlike the list form, it saves the object whether or not FoiAtualizado is
    ''' set.
    ''' </summary>
    Public Sub Salvar(ByRef NCMPosicaoCESTBO As NCMPosicaoCESTBO)
        Try

            BDados.AbrirConexao()

            If Me._acessoPermitido("Alterar") = False Then
                Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using Escopo As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Persiste o objeto
                BDados.AbrirConexao()
                ' Binding the BO to BDados after the reopen makes _Salvar run on the connection
                ' opened inside the scope.
                NCMPosicaoCESTBO.DefinirBDados(Me.BDados)
                NCMPosicaoCESTBO._Salvar()
                Escopo.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Requires the Alterar permission rather than Incluir. The new BO keeps a reference to BDados,
    ''' while the connection itself is closed by Finally after the return value is built.
    ''' </summary>
    Public Function Novo() As NCMPosicaoCESTBO
        Try
            BDados.AbrirConexao()

            If Me._acessoPermitido("Alterar") = False Then
                Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New NCMPosicaoCESTBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever Integer _Incluir produces. It runs without a TransactionScope, on the
    ''' connection opened for the permission check.
    ''' </summary>
    Public Function Incluir(ByRef NCMPosicaoCEST As NCMPosicaoCESTBO) As Integer
        Try

            BDados.AbrirConexao()

            If Me._acessoPermitido("Incluir") = False Then
                Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            NCMPosicaoCEST.DefinirBDados(Me.BDados)
            ' Binding the BO to BDados first lets _Incluir use the connection opened above;
            ' Finally closes it once _Incluir returns or throws.
            Return NCMPosicaoCEST._Incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' Updates one BO through its own _Alterar on the connection opened for the permission check,
    ''' without a TransactionScope, unlike Salvar.
    ''' </summary>
    Public Sub Alterar(ByRef NCMPosicaoCEST As NCMPosicaoCESTBO)
        Try

            BDados.AbrirConexao()

            If Me._acessoPermitido("Alterar") = False Then
                Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            NCMPosicaoCEST.DefinirBDados(Me.BDados)
            NCMPosicaoCEST._Alterar()



        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every BO in the list inside one new transaction, whatever its FoiAtualizado state;
    ''' if one _Excluir throws, the deletes already done are rolled back when the scope is disposed.
    ''' </summary>
    Public Sub Excluir(ByRef NCMPosicaoCESTBO As List(Of NCMPosicaoCESTBO), Optional ByVal IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If Me._acessoPermitido("Excluir") = False Then
                Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            'Salva a lista de objetos em uma única transaçao
            Using Escopo As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' Each BO is rebound to this instance's BancoDeDados before _Excluir, so all
                ' deletes run on the connection opened inside the scope.
                For Each _CBO In NCMPosicaoCESTBO
                    _CBO.DefinirBDados(Me.BDados)
                    _CBO._Excluir()
                Next

                Escopo.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-object delete with the same flow as the list form: permission check, close, then
    ''' reopen inside a new TransactionScope, delete, and Complete.
    ''' </summary>
    Public Sub Excluir(ByRef NCMPosicaoCESTBO As NCMPosicaoCESTBO, Optional ByVal IcSincronizando As Boolean = False)
        Try

            BDados.AbrirConexao()

            If Me._acessoPermitido("Excluir") = False Then
                Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using Escopo As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                NCMPosicaoCESTBO.DefinirBDados(Me.BDados)
                NCMPosicaoCESTBO._Excluir()
                Escopo.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Maps an operation name to a permission. "Consultar", "Incluir", "Alterar", "Excluir" and
    ''' "Imprimir" return True; any other name throws instead of returning False. Names are compared
    ''' with exact case.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim _permitido As Boolean = False
        ' The user is loaded through BDados before the name is checked, so the connection must
        ' already be open. Each public caller opens it just before this call.
        Dim _Usuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                _permitido = True
            Case "Incluir"
                _permitido = True
            Case "Alterar"
                _permitido = True
            Case "Excluir"
                _permitido = True
            Case "Imprimir"
                _permitido = True
            ' An unknown name produces an error whose text includes the name passed in, such as
            ' "Remover" for a misspelled call.
            Case Else
                Throw New BriviLio.Valor.ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return _permitido
    End Function


End Class
