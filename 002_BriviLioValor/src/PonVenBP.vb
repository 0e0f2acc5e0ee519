' Business layer for PonVen records: it checks the caller's permission, then either reads rows
' through a DAL from FabricaDeDados into PonVenBO objects, or gives PonVenBO objects its
' BancoDeDados and asks them to save, insert, alter or delete themselves. Each public method opens
' the BancoDeDados connection itself and closes it in a Finally block. The Friend _consultar and
' _obter never open or close it, so they run on whatever connection state the caller set up, which
' suits the Friend constructor that receives an existing BancoDeDados. Batch saves and deletes
' close the connection after the permission check and reopen it inside a new TransactionScope, so
' the writes run under one fresh transaction. One BancoDeDados instance is shared by this object
' and every PonVenBO it builds or is handed.
Imports System.Transactions
Public Class PonVenBP
#Region "Atributos"
    ''' <summary>
    ''' Database access object used by every method here and passed to each PonVenBO through its
    ''' constructor or DefinirBDados, so all of them work on the same connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User identity handed to Contexto._obterUsuario during each permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
#End Region
#Region "Construtor"

    ''' <summary>
    ''' Always throws, so an instance can only be built through a constructor that supplies a module
    ''' or an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe PonVenBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a new BancoDeDados for the given module; for example TaxiDesktop leads to New
    ''' BancoDeDados(TaxiDesktop, ""). A module value not listed in the Select Case leaves _BDados
    ''' as Nothing.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.RestauranteDesktop
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.RestauranteDesktop, "")
            Case Comum.Enumerador.ModuloSistema.CRMDesktop
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CRMDesktop, "")
            Case Comum.Enumerador.ModuloSistema.AutoatendimentoDesktop
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.AutoatendimentoDesktop, "")
            Case Comum.Enumerador.ModuloSistema.ProprietarioDesktop
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ProprietarioDesktop, "")
            Case Comum.Enumerador.ModuloSistema.FinanceiroDesktop
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FinanceiroDesktop, "")
            Case Comum.Enumerador.ModuloSistema.GestaoCooperativaDesktop
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.GestaoCooperativaDesktop, "")
            Case Comum.Enumerador.ModuloSistema.TaxiDesktop
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.TaxiDesktop, "")
            Case Comum.Enumerador.ModuloSistema.FarmaciaDesktop
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FarmaciaDesktop, "")
            Case Comum.Enumerador.ModuloSistema.MaquinaDeVendaDesktop
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MaquinaDeVendaDesktop, "")
            Case Comum.Enumerador.ModuloSistema.DeliveryDesktop
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DeliveryDesktop, "")
            Case Comum.Enumerador.ModuloSistema.DataCenter
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DataCenter, "")
        End Select
        ' Stored as given; it is read only by _acessoPermitido.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses the caller's BancoDeDados instead of creating one, so this object shares that
    ''' connection and transaction context; the Friend _consultar and _obter are meant to run in
    ''' that setting.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
#End Region
#Region "Propriedades"

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region
#Region "Consulta"

    Public Delegate Sub AndamentoPonVenEventHandler(ByVal DsAndamento As String)
    Public Event AndamentoPonVen As AndamentoPonVenEventHandler

    ''' <summary>
    ''' Returns one PonVenBO per row that DAL._consultar yields for the given filters; the 0 and ""
    ''' defaults are passed to the DAL unchanged. When the reader has no rows the result is an empty
    ''' list, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdCaixa As Integer = 0,
                              Optional ByVal CdPessoaUsuaria As Integer = 0,
                              Optional ByVal CdPonVen As Integer = 0,
                              Optional ByVal NmPonVen As String = "") As List(Of PonVenBO)
        Dim DAL = FabricaDeDados.FabricarPonVenDAL()
        Dim DR As Common.DbDataReader = Nothing
        Dim ListaPonVen As New List(Of PonVenBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido looks
            ' the user up through BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' If the permission check throws, DR stays Nothing and the Finally block skips closing
            ' it.
            DR = DAL._consultar(BDados, CdCaixa, CdPessoaUsuaria, CdPonVen, NmPonVen)
            While DR.Read
                ' Each object is built with this BancoDeDados, so later saves or deletes on it use
                ' the same database.
                Dim PonVen As New PonVenBO(BDados)
                With PonVen
                    ' A NULL column becomes 0, False or String.Empty instead of raising a cast
                    ' error; a row with Cd_Caixa NULL and Nm_PonVen "X" yields CdCaixa = 0 and
                    ' NmPonVen = "X".
                    If Not DR.Item("Cd_Caixa") Is DBNull.Value Then
                        .CdCaixa = CInt(DR.Item("Cd_Caixa"))
                    Else
                        .CdCaixa = 0
                    End If
                    If Not DR.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(DR.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not DR.Item("Cd_PonVen") Is DBNull.Value Then
                        .CdPonVen = CInt(DR.Item("Cd_PonVen"))
                    Else
                        .CdPonVen = 0
                    End If
                    If Not DR.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(DR.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If Not DR.Item("Nm_PonVen") Is DBNull.Value Then
                        .NmPonVen = CStr(DR.Item("Nm_PonVen"))
                    Else
                        .NmPonVen = String.Empty
                    End If
                    If Not DR.Item("Ds_Abertura") Is DBNull.Value Then
                        .DsAbertura = CStr(DR.Item("Ds_Abertura"))
                    Else
                        .DsAbertura = String.Empty
                    End If
                    ' No_Sequencial is kept as text, while No_CheckSum just below is converted
                    ' with CInt.
                    If Not DR.Item("No_Sequencial") Is DBNull.Value Then
                        .NoSequencial = CStr(DR.Item("No_Sequencial"))
                    Else
                        .NoSequencial = String.Empty
                    End If
                    If Not DR.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(DR.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ListaPonVen.Add(PonVen)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on error alike, closing the connection first and then the
            ' reader, if one was obtained.
            BDados.FecharConexao()
            If DR IsNot Nothing Then
                DR.Close()
            End If
        End Try
        Return ListaPonVen
    End Function
    ''' <summary>
    ''' Looks up a single PonVen by user code and PonVen code and returns Nothing when no row
    ''' matches.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdPonVen As Integer) As PonVenBO
        ' Only the pair (0, 0) is rejected; for (0, 5) the test is True And False, which is False,
        ' so the lookup goes ahead. And evaluates both sides, which does no harm with these
        ' integer comparisons.
        If CdPessoaUsuaria = 0 And CdPonVen = 0 Then
            Throw New Exception("Erro na consulta da PonVen, não foi informado o código para pesquisa")
        End If
        Dim DAL = FabricaDeDados.FabricarPonVenDAL()
        Dim DR As Common.DbDataReader
        Dim PonVen As PonVenBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            DR = DAL._obter(BDados, CdPessoaUsuaria, CdPonVen)
            ' Only the first row is read; any further rows the DAL returns are ignored.
            If DR.Read Then
                PonVen = New PonVenBO(BDados)
                With PonVen
                    If Not DR.Item("Cd_Caixa") Is DBNull.Value Then
                        .CdCaixa = CInt(DR.Item("Cd_Caixa"))
                    Else
                        .CdCaixa = 0
                    End If
                    If Not DR.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(DR.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not DR.Item("Cd_PonVen") Is DBNull.Value Then
                        .CdPonVen = CInt(DR.Item("Cd_PonVen"))
                    Else
                        .CdPonVen = 0
                    End If
                    If Not DR.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(DR.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If Not DR.Item("Nm_PonVen") Is DBNull.Value Then
                        .NmPonVen = CStr(DR.Item("Nm_PonVen"))
                    Else
                        .NmPonVen = String.Empty
                    End If
                    If Not DR.Item("Ds_Abertura") Is DBNull.Value Then
                        .DsAbertura = CStr(DR.Item("Ds_Abertura"))
                    Else
                        .DsAbertura = String.Empty
                    End If
                    If Not DR.Item("No_Sequencial") Is DBNull.Value Then
                        .NoSequencial = CStr(DR.Item("No_Sequencial"))
                    Else
                        .NoSequencial = String.Empty
                    End If
                    If Not DR.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(DR.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With

            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Same cleanup order as Consultar: close the connection, then the reader.
            BDados.FecharConexao()
            If DR IsNot Nothing Then
                DR.Close()
            End If
        End Try
        Return PonVen
    End Function
    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes the connection. The caller must
    ''' already have BDados open, for example a BP built with the Friend constructor inside another
    ''' BP's transaction.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdCaixa As Integer = 0,
                               Optional ByVal CdPessoaUsuaria As Integer = 0,
                               Optional ByVal CdPonVen As Integer = 0,
                               Optional ByVal NmPonVen As String = "") As List(Of PonVenBO)
        Dim DAL = FabricaDeDados.FabricarPonVenDAL()
        Dim DR As Common.DbDataReader = Nothing
        Dim ListaPonVen As New List(Of PonVenBO)
        Try
            ' The permission check here also goes through BDados, so it depends on the caller's
            ' open connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            DR = DAL._consultar(BDados, CdCaixa, CdPessoaUsuaria, CdPonVen, NmPonVen)
            While DR.Read
                Dim PonVen As New PonVenBO(BDados)
                With PonVen
                    If Not DR.Item("Cd_Caixa") Is DBNull.Value Then
                        .CdCaixa = CInt(DR.Item("Cd_Caixa"))
                    Else
                        .CdCaixa = 0
                    End If
                    If Not DR.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(DR.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not DR.Item("Cd_PonVen") Is DBNull.Value Then
                        .CdPonVen = CInt(DR.Item("Cd_PonVen"))
                    Else
                        .CdPonVen = 0
                    End If
                    If Not DR.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(DR.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If Not DR.Item("Nm_PonVen") Is DBNull.Value Then
                        .NmPonVen = CStr(DR.Item("Nm_PonVen"))
                    Else
                        .NmPonVen = String.Empty
                    End If
                    If Not DR.Item("Ds_Abertura") Is DBNull.Value Then
                        .DsAbertura = CStr(DR.Item("Ds_Abertura"))
                    Else
                        .DsAbertura = String.Empty
                    End If
                    If Not DR.Item("No_Sequencial") Is DBNull.Value Then
                        .NoSequencial = CStr(DR.Item("No_Sequencial"))
                    Else
                        .NoSequencial = String.Empty
                    End If
                    If Not DR.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(DR.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ListaPonVen.Add(PonVen)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection stays as the caller left it.
            If DR IsNot Nothing Then
                DR.Close()
            End If
        End Try
        Return ListaPonVen
    End Function
    ''' <summary>
    ''' Connection-neutral version of Obter: the same (0, 0) rejection and first-row-only mapping,
    ''' with no opening or closing of BDados.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdPonVen As Integer) As PonVenBO
        If CdPessoaUsuaria = 0 And CdPonVen = 0 Then
            Throw New Exception("Erro na consulta da PonVen, não foi informado o código para pesquisa")
        End If
        Dim DAL = FabricaDeDados.FabricarPonVenDAL()
        Dim DR As Common.DbDataReader
        Dim PonVen As PonVenBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            DR = DAL._obter(BDados, CdPessoaUsuaria, CdPonVen)
            If DR.Read Then
                PonVen = New PonVenBO(BDados)
                With PonVen
                    If Not DR.Item("Cd_Caixa") Is DBNull.Value Then
                        .CdCaixa = CInt(DR.Item("Cd_Caixa"))
                    Else
                        .CdCaixa = 0
                    End If
                    If Not DR.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(DR.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not DR.Item("Cd_PonVen") Is DBNull.Value Then
                        .CdPonVen = CInt(DR.Item("Cd_PonVen"))
                    Else
                        .CdPonVen = 0
                    End If
                    If Not DR.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(DR.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If Not DR.Item("Nm_PonVen") Is DBNull.Value Then
                        .NmPonVen = CStr(DR.Item("Nm_PonVen"))
                    Else
                        .NmPonVen = String.Empty
                    End If
                    If Not DR.Item("Ds_Abertura") Is DBNull.Value Then
                        .DsAbertura = CStr(DR.Item("Ds_Abertura"))
                    Else
                        .DsAbertura = String.Empty
                    End If
                    If Not DR.Item("No_Sequencial") Is DBNull.Value Then
                        .NoSequencial = CStr(DR.Item("No_Sequencial"))
                    Else
                        .NoSequencial = String.Empty
                    End If
                    If Not DR.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(DR.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With

            End If
        Catch ex As Exception
            Throw ex
        Finally
            If DR IsNot Nothing Then
                DR.Close()
            End If
        End Try
        ' Nothing when the reader had no row.
        Return PonVen
    End Function
#End Region
#Region "Alterar"

    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is True, all inside one new transaction; items left
    ''' unchanged are skipped without touching the database.
    ''' </summary>
    Public Sub Salvar(ByRef PonVenBO As List(Of PonVenBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closed after the check so that the connection is opened again inside the
            ' TransactionScope below, where a provider that enlists on open joins the new
            ' transaction.
            BDados.FecharConexao()
            ' RequiresNew always starts a separate transaction, even if the caller already has an
            ' ambient one, so this batch commits or rolls back apart from it.
            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each PonVen As PonVenBO In PonVenBO
                    If PonVen.FoiAtualizado Then
                        ' Attaches this BP's BancoDeDados before each save, so an item from
                        ' another source still writes through the connection opened in this scope.
                        PonVen.DefinirBDados(BDados)
                        PonVen._salvar()
                    End If
                Next
                ' Reached only if every _salvar call returned; an exception skips Complete, and
                ' disposing the scope without it rolls the transaction back.
                tx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using block has disposed the scope, so the connection is closed once
            ' the transaction has already been completed or abandoned.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item form of the batch Salvar; FoiAtualizado is not checked here, so _salvar is
    ''' always called.
    ''' </summary>
    Public Sub Salvar(ByRef PonVenBO As PonVenBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                PonVenBO.DefinirBDados(BDados)
                PonVenBO._salvar()
                tx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Returns an empty PonVenBO tied to this BancoDeDados once the user passes the "Alterar"
    ''' check; the connection is opened only for that check.
    ''' </summary>
    Public Function Novo() As PonVenBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New PonVenBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            ' A Finally block runs after the Return value is computed, so the connection is
            ' already closed when the caller gets the new object.
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Inserts one PonVen and returns whatever integer PonVenBO._incluir produces; no
    ''' TransactionScope is created, so the insert runs in whatever transaction the caller has, if
    ''' any.
    ''' </summary>
    Public Function Incluir(ByRef PonVen As PonVenBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            PonVen.DefinirBDados(BDados)
            Return PonVen._incluir
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Applies one change through PonVenBO._alterar under the "Alterar" permission, with no
    ''' TransactionScope of its own, as in Incluir.
    ''' </summary>
    Public Sub Alterar(ByRef PonVen As PonVenBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            PonVen.DefinirBDados(BDados)
            PonVen._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region
#Region "Excluir"

    ''' <summary>
    ''' Deletes every item in the list inside one new transaction; unlike the batch Salvar, there is
    ''' no FoiAtualizado filter.
    ''' </summary>
    Public Sub Excluir(ByRef PonVenBO As List(Of PonVenBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Each item gets this BP's BancoDeDados before _excluir, so every delete uses the
                ' connection opened inside the scope.
                For Each PonVen As PonVenBO In PonVenBO
                    PonVen.DefinirBDados(BDados)
                    PonVen._excluir()
                Next
                ' If any _excluir throws, Complete is skipped and the deletes done so far are
                ' rolled back when the scope is disposed.
                tx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item delete that follows the same close, open-in-scope and Complete sequence as the
    ''' list form.
    ''' </summary>
    Public Sub Excluir(ByRef PonVenBO As PonVenBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                PonVenBO.DefinirBDados(BDados)
                PonVenBO._excluir()
                tx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region
#Region "Métodos Privados"

    ''' <summary>
    ''' Returns True for "Consultar", "Incluir", "Alterar", "Excluir" and "Impremir", and throws for
    ''' any other name, so it never returns False and the callers' If Not branches never run. Names
    ''' are matched exactly, case included.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim BPermitir As Boolean = False
        ' The user lookup goes through BDados, which is why each public method opens the
        ' connection before calling this.
        Dim Usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                BPermitir = True
            Case "Incluir"
                BPermitir = True
            Case "Alterar"
                BPermitir = True
            Case "Excluir"
                BPermitir = True
            Case "Impremir"
                BPermitir = True


            ' An unknown method name, such as one with different casing, raises
            ' ErroGenericoException whose message contains that name.
            Case Else
                Throw New ErroGenericoException($"O usuário não tem permissão para modulo  : {dsMetodo & " procure o suporte técnico"}")
        End Select
        Return BPermitir
    End Function
#End Region
End Class
