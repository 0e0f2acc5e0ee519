' Reads, saves and deletes consolidated managerial-account records, each keyed by result center,
' account, user, year and month and holding a total plus twelve numbered result values. Each
' public method opens the shared BancoDeDados connection and runs _acessoPermitido. It then hands
' the work to a DAL from FabricaDeDados or to the record's own _salvar, _incluir, _alterar or
' _excluir, and closes the connection in Finally. The Friend variants _consultar and _obter
' neither open nor close the connection, so they run on whatever connection state the caller has
' set up. Save and delete close the connection used for the permission check and reopen it inside
' a new TransactionScope, so every write in the call is made while that scope is active.
Imports System.Transactions
Public Class LanContaGerencialConsolidadoBP
    ''' <summary>
    ''' Database handle shared by every DAL call and by every record this class builds or saves,
    ''' through DefinirBDados or the record constructor.
    ''' </summary>
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Caller identity, read only by _acessoPermitido when it resolves the user through
    ''' Contexto._obterUsuario.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    Public Sub New()
        ' The parameterless constructor always throws, so an instance can only be built with a
        ' module (public constructor) or an existing BancoDeDados (Friend constructor).
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe LanContaGerencialConsolidadoBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Builds a fresh BancoDeDados for the given module, passing an empty string as the second
    ''' argument in every branch.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Each listed module maps to a BancoDeDados for that same module. A module value not
        ' listed here leaves _BDados as Nothing while still storing the user.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Administrativo
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Administrativo, "")
            Case Comum.Enumerador.ModuloSistema.DocumentoFiscal
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DocumentoFiscal, "")
            Case Comum.Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case Comum.Enumerador.ModuloSistema.Faturamento
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Faturamento, "")
            Case Comum.Enumerador.ModuloSistema.Estoque
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Estoque, "")
            Case Comum.Enumerador.ModuloSistema.InformeDeRendimento
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.InformeDeRendimento, "")
            Case Comum.Enumerador.ModuloSistema.Seguro
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Seguro, "")
            Case Comum.Enumerador.ModuloSistema.ChaveCTe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ChaveCTe, "")
            Case Comum.Enumerador.ModuloSistema.ChaveNFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ChaveNFe, "")
            Case Comum.Enumerador.ModuloSistema.CIAP
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CIAP, "")
            Case Comum.Enumerador.ModuloSistema.EFD
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.EFD, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already owns instead of creating one. This lets the Friend
    ''' query methods run on the caller's connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#Region "Delegates"
    Public Delegate Sub AndamentoLanContaGerencialConsolidadoEventHandler(DsAndamento As String)
#End Region

#Region "Eventos"
    Public Event AndamentoLanContaGerencialConsolidado As AndamentoLanContaGerencialConsolidadoEventHandler
#End Region

#Region "Consultas"
    ''' <summary>
    ''' Returns every row the DAL yields for the five filters, as a list of records bound to this
    ''' BDados. The zero defaults are passed to the data layer unchanged, and an empty result gives
    ''' an empty list rather than Nothing.
    ''' </summary>
    Public Function Consultar(Optional CdCentroDeResultado As Integer = 0,
                              Optional CdContaGerencial As Integer = 0,
                              Optional CdPessoaUsuaria As Integer = 0,
                              Optional NoAno As Integer = 0,
                              Optional NoMes As Integer = 0) As List(Of LanContaGerencialConsolidadoBO)
        Dim DAL = FabricaDeDados.FabricarLanContaGerencialConsolidadoDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim objs As New List(Of LanContaGerencialConsolidadoBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido passes
            ' BDados to Contexto._obterUsuario.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Each row is mapped in the same column order as in Obter, _consultar and _obter. A
            ' column added to the record must be mapped in all four methods.
            dr = DAL._consultar(Me.BDados, CdCentroDeResultado, CdContaGerencial, CdPessoaUsuaria, NoAno, NoMes)
            While dr.Read()
                Dim LanContaGerencialConsolidadoBO As New LanContaGerencialConsolidadoBO(Me.BDados)
                With LanContaGerencialConsolidadoBO
                    ' A database null becomes 0, False or Decimal.Zero, so a null column cannot be
                    ' told apart from a stored zero afterwards. For example, a row with
                    ' Vl_Resultado05 null yields VlResultado05 = 0.
                    .CdCentroDeResultado = If(dr("Cd_CentroDeResultado") IsNot DBNull.Value, dr("Cd_CentroDeResultado"), 0)
                    .CdContaGerencial = If(dr("Cd_ContaGerencial") IsNot DBNull.Value, dr("Cd_ContaGerencial"), 0)
                    .CdPessoaUsuaria = If(dr("Cd_PessoaUsuaria") IsNot DBNull.Value, dr("Cd_PessoaUsuaria"), 0)
                    .IcSincronizado = If(dr("Ic_Sincronizado") IsNot DBNull.Value, dr("Ic_Sincronizado"), False)
                    .NoAno = If(dr("No_Ano") IsNot DBNull.Value, dr("No_Ano"), 0)
                    .NoMes = If(dr("No_Mes") IsNot DBNull.Value, dr("No_Mes"), 0)
                    .VlResultado = If(dr("Vl_Resultado") IsNot DBNull.Value, dr("Vl_Resultado"), Decimal.Zero)
                    .VlResultado01 = If(dr("Vl_Resultado01") IsNot DBNull.Value, dr("Vl_Resultado01"), Decimal.Zero)
                    .VlResultado02 = If(dr("Vl_Resultado02") IsNot DBNull.Value, dr("Vl_Resultado02"), Decimal.Zero)
                    .VlResultado03 = If(dr("Vl_Resultado03") IsNot DBNull.Value, dr("Vl_Resultado03"), Decimal.Zero)
                    .VlResultado04 = If(dr("Vl_Resultado04") IsNot DBNull.Value, dr("Vl_Resultado04"), Decimal.Zero)
                    .VlResultado05 = If(dr("Vl_Resultado05") IsNot DBNull.Value, dr("Vl_Resultado05"), Decimal.Zero)
                    .VlResultado06 = If(dr("Vl_Resultado06") IsNot DBNull.Value, dr("Vl_Resultado06"), Decimal.Zero)
                    .VlResultado07 = If(dr("Vl_Resultado07") IsNot DBNull.Value, dr("Vl_Resultado07"), Decimal.Zero)
                    .VlResultado08 = If(dr("Vl_Resultado08") IsNot DBNull.Value, dr("Vl_Resultado08"), Decimal.Zero)
                    .VlResultado09 = If(dr("Vl_Resultado09") IsNot DBNull.Value, dr("Vl_Resultado09"), Decimal.Zero)
                    .VlResultado10 = If(dr("Vl_Resultado10") IsNot DBNull.Value, dr("Vl_Resultado10"), Decimal.Zero)
                    .VlResultado11 = If(dr("Vl_Resultado11") IsNot DBNull.Value, dr("Vl_Resultado11"), Decimal.Zero)
                    .VlResultado12 = If(dr("Vl_Resultado12") IsNot DBNull.Value, dr("Vl_Resultado12"), Decimal.Zero)
                    .NoCheckSum = If(dr("No_CheckSum") IsNot DBNull.Value, dr("No_CheckSum"), 0)
                End With
                objs.Add(LanContaGerencialConsolidadoBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Finally runs on success and on error, so the connection is closed and the reader
            ' released even when the permission check or mapping throws.
            Me.BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return objs
    End Function
    ''' <summary>
    ''' Looks up a single record by its five key parts and returns Nothing when the DAL reader has
    ''' no row. Only the first row is read if more come back.
    ''' </summary>
    Public Function Obter(ByRef CdCentroDeResultado As Integer,
                          ByRef CdContaGerencial As Integer,
                          ByRef CdPessoaUsuaria As Integer,
                          ByRef NoAno As Integer,
                          ByRef NoMes As Integer) As LanContaGerencialConsolidadoBO

        ' This rejects only the case where all five parts are zero. For example (0, 0, 0, 0, 3)
        ' passes with just NoMes set and reaches the DAL. The parameters are ByRef but are only
        ' read here.
        If CdCentroDeResultado = 0 And _
           CdContaGerencial = 0 And _
           CdPessoaUsuaria = 0 And _
           NoAno = 0 And _
           NoMes = 0 Then
                   Throw New Exception("Erro na consulta da LanContaGerencialConsolidado, não foi informado o código para pesquisa")
        End If
        Dim DAL = FabricaDeDados.FabricarLanContaGerencialConsolidadoDAL()
        Dim dr As System.Data.Common.DbDataReader
        Dim LanContaGerencialConsolidadoBO As LanContaGerencialConsolidadoBO = Nothing
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = DAL._obter(Me.BDados, CdCentroDeResultado, CdContaGerencial, CdPessoaUsuaria, NoAno, NoMes)
            ' A record object is created only when a row exists, which is why the result starts as
            ' Nothing.
            If dr.Read() Then
                LanContaGerencialConsolidadoBO = New LanContaGerencialConsolidadoBO(Me.BDados)
                With LanContaGerencialConsolidadoBO
                    .CdCentroDeResultado = If(dr("Cd_CentroDeResultado") IsNot DBNull.Value, dr("Cd_CentroDeResultado"), 0)
                    .CdContaGerencial = If(dr("Cd_ContaGerencial") IsNot DBNull.Value, dr("Cd_ContaGerencial"), 0)
                    .CdPessoaUsuaria = If(dr("Cd_PessoaUsuaria") IsNot DBNull.Value, dr("Cd_PessoaUsuaria"), 0)
                    .IcSincronizado = If(dr("Ic_Sincronizado") IsNot DBNull.Value, dr("Ic_Sincronizado"), False)
                    .NoAno = If(dr("No_Ano") IsNot DBNull.Value, dr("No_Ano"), 0)
                    .NoMes = If(dr("No_Mes") IsNot DBNull.Value, dr("No_Mes"), 0)
                    .VlResultado = If(dr("Vl_Resultado") IsNot DBNull.Value, dr("Vl_Resultado"), Decimal.Zero)
                    .VlResultado01 = If(dr("Vl_Resultado01") IsNot DBNull.Value, dr("Vl_Resultado01"), Decimal.Zero)
                    .VlResultado02 = If(dr("Vl_Resultado02") IsNot DBNull.Value, dr("Vl_Resultado02"), Decimal.Zero)
                    .VlResultado03 = If(dr("Vl_Resultado03") IsNot DBNull.Value, dr("Vl_Resultado03"), Decimal.Zero)
                    .VlResultado04 = If(dr("Vl_Resultado04") IsNot DBNull.Value, dr("Vl_Resultado04"), Decimal.Zero)
                    .VlResultado05 = If(dr("Vl_Resultado05") IsNot DBNull.Value, dr("Vl_Resultado05"), Decimal.Zero)
                    .VlResultado06 = If(dr("Vl_Resultado06") IsNot DBNull.Value, dr("Vl_Resultado06"), Decimal.Zero)
                    .VlResultado07 = If(dr("Vl_Resultado07") IsNot DBNull.Value, dr("Vl_Resultado07"), Decimal.Zero)
                    .VlResultado08 = If(dr("Vl_Resultado08") IsNot DBNull.Value, dr("Vl_Resultado08"), Decimal.Zero)
                    .VlResultado09 = If(dr("Vl_Resultado09") IsNot DBNull.Value, dr("Vl_Resultado09"), Decimal.Zero)
                    .VlResultado10 = If(dr("Vl_Resultado10") IsNot DBNull.Value, dr("Vl_Resultado10"), Decimal.Zero)
                    .VlResultado11 = If(dr("Vl_Resultado11") IsNot DBNull.Value, dr("Vl_Resultado11"), Decimal.Zero)
                    .VlResultado12 = If(dr("Vl_Resultado12") IsNot DBNull.Value, dr("Vl_Resultado12"), Decimal.Zero)
                    .NoCheckSum = If(dr("No_CheckSum") IsNot DBNull.Value, dr("No_CheckSum"), 0)
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return LanContaGerencialConsolidadoBO
    End Function


    ''' <summary>
    ''' Same mapping as Consultar, but it never opens or closes BDados. The caller must have the
    ''' connection in the state the DAL needs before calling, and keeps it afterwards.
    ''' </summary>
    Friend Function _consultar(Optional CdCentroDeResultado As Integer = 0,
                               Optional CdContaGerencial As Integer = 0,
                               Optional CdPessoaUsuaria As Integer = 0,
                               Optional NoAno As Integer = 0,
                               Optional NoMes As Integer = 0) As List(Of LanContaGerencialConsolidadoBO)
        Dim DAL = FabricaDeDados.FabricarLanContaGerencialConsolidadoDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim objs As New List(Of LanContaGerencialConsolidadoBO)
        Try
            ' The permission check still runs here and calls Contexto._obterUsuario on the
            ' caller's connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = DAL._consultar(Me.BDados, CdCentroDeResultado, CdContaGerencial, CdPessoaUsuaria, NoAno, NoMes)
            While dr.Read()
                Dim LanContaGerencialConsolidadoBO As New LanContaGerencialConsolidadoBO(Me.BDados)
                With LanContaGerencialConsolidadoBO
                    .CdCentroDeResultado = If(dr("Cd_CentroDeResultado") IsNot DBNull.Value, dr("Cd_CentroDeResultado"), 0)
                    .CdContaGerencial = If(dr("Cd_ContaGerencial") IsNot DBNull.Value, dr("Cd_ContaGerencial"), 0)
                    .CdPessoaUsuaria = If(dr("Cd_PessoaUsuaria") IsNot DBNull.Value, dr("Cd_PessoaUsuaria"), 0)
                    .IcSincronizado = If(dr("Ic_Sincronizado") IsNot DBNull.Value, dr("Ic_Sincronizado"), False)
                    .NoAno = If(dr("No_Ano") IsNot DBNull.Value, dr("No_Ano"), 0)
                    .NoMes = If(dr("No_Mes") IsNot DBNull.Value, dr("No_Mes"), 0)
                    .VlResultado = If(dr("Vl_Resultado") IsNot DBNull.Value, dr("Vl_Resultado"), Decimal.Zero)
                    .VlResultado01 = If(dr("Vl_Resultado01") IsNot DBNull.Value, dr("Vl_Resultado01"), Decimal.Zero)
                    .VlResultado02 = If(dr("Vl_Resultado02") IsNot DBNull.Value, dr("Vl_Resultado02"), Decimal.Zero)
                    .VlResultado03 = If(dr("Vl_Resultado03") IsNot DBNull.Value, dr("Vl_Resultado03"), Decimal.Zero)
                    .VlResultado04 = If(dr("Vl_Resultado04") IsNot DBNull.Value, dr("Vl_Resultado04"), Decimal.Zero)
                    .VlResultado05 = If(dr("Vl_Resultado05") IsNot DBNull.Value, dr("Vl_Resultado05"), Decimal.Zero)
                    .VlResultado06 = If(dr("Vl_Resultado06") IsNot DBNull.Value, dr("Vl_Resultado06"), Decimal.Zero)
                    .VlResultado07 = If(dr("Vl_Resultado07") IsNot DBNull.Value, dr("Vl_Resultado07"), Decimal.Zero)
                    .VlResultado08 = If(dr("Vl_Resultado08") IsNot DBNull.Value, dr("Vl_Resultado08"), Decimal.Zero)
                    .VlResultado09 = If(dr("Vl_Resultado09") IsNot DBNull.Value, dr("Vl_Resultado09"), Decimal.Zero)
                    .VlResultado10 = If(dr("Vl_Resultado10") IsNot DBNull.Value, dr("Vl_Resultado10"), Decimal.Zero)
                    .VlResultado11 = If(dr("Vl_Resultado11") IsNot DBNull.Value, dr("Vl_Resultado11"), Decimal.Zero)
                    .VlResultado12 = If(dr("Vl_Resultado12") IsNot DBNull.Value, dr("Vl_Resultado12"), Decimal.Zero)
                    .NoCheckSum = If(dr("No_CheckSum") IsNot DBNull.Value, dr("No_CheckSum"), 0)
                End With
                objs.Add(LanContaGerencialConsolidadoBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection is left as the caller had it.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return objs
    End Function

    ''' <summary>
    ''' Single-record lookup with the same all-zero guard and mapping as Obter, but it leaves the
    ''' connection open or closed as the caller had it, like _consultar.
    ''' </summary>
    Friend Function _obter(ByRef CdCentroDeResultado As Integer,
                           ByRef CdContaGerencial As Integer,
                           ByRef CdPessoaUsuaria As Integer,
                           ByRef NoAno As Integer,
                           ByRef NoMes As Integer) As LanContaGerencialConsolidadoBO

        If CdCentroDeResultado = 0 And _
           CdContaGerencial = 0 And _
           CdPessoaUsuaria = 0 And _
           NoAno = 0 And _
           NoMes = 0 Then
                   Throw New Exception("Erro na consulta da LanContaGerencialConsolidado, não foi informado o código para pesquisa")
        End If
        Dim DAL = FabricaDeDados.FabricarLanContaGerencialConsolidadoDAL()
        Dim dr As System.Data.Common.DbDataReader
        Dim LanContaGerencialConsolidadoBO As LanContaGerencialConsolidadoBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = DAL._obter(Me.BDados, CdCentroDeResultado, CdContaGerencial, CdPessoaUsuaria, NoAno, NoMes)
            If dr.Read() Then
                LanContaGerencialConsolidadoBO = New LanContaGerencialConsolidadoBO(Me.BDados)
                With LanContaGerencialConsolidadoBO
                    .CdCentroDeResultado = If(dr("Cd_CentroDeResultado") IsNot DBNull.Value, dr("Cd_CentroDeResultado"), 0)
                    .CdContaGerencial = If(dr("Cd_ContaGerencial") IsNot DBNull.Value, dr("Cd_ContaGerencial"), 0)
                    .CdPessoaUsuaria = If(dr("Cd_PessoaUsuaria") IsNot DBNull.Value, dr("Cd_PessoaUsuaria"), 0)
                    .IcSincronizado = If(dr("Ic_Sincronizado") IsNot DBNull.Value, dr("Ic_Sincronizado"), False)
                    .NoAno = If(dr("No_Ano") IsNot DBNull.Value, dr("No_Ano"), 0)
                    .NoMes = If(dr("No_Mes") IsNot DBNull.Value, dr("No_Mes"), 0)
                    .VlResultado = If(dr("Vl_Resultado") IsNot DBNull.Value, dr("Vl_Resultado"), Decimal.Zero)
                    .VlResultado01 = If(dr("Vl_Resultado01") IsNot DBNull.Value, dr("Vl_Resultado01"), Decimal.Zero)
                    .VlResultado02 = If(dr("Vl_Resultado02") IsNot DBNull.Value, dr("Vl_Resultado02"), Decimal.Zero)
                    .VlResultado03 = If(dr("Vl_Resultado03") IsNot DBNull.Value, dr("Vl_Resultado03"), Decimal.Zero)
                    .VlResultado04 = If(dr("Vl_Resultado04") IsNot DBNull.Value, dr("Vl_Resultado04"), Decimal.Zero)
                    .VlResultado05 = If(dr("Vl_Resultado05") IsNot DBNull.Value, dr("Vl_Resultado05"), Decimal.Zero)
                    .VlResultado06 = If(dr("Vl_Resultado06") IsNot DBNull.Value, dr("Vl_Resultado06"), Decimal.Zero)
                    .VlResultado07 = If(dr("Vl_Resultado07") IsNot DBNull.Value, dr("Vl_Resultado07"), Decimal.Zero)
                    .VlResultado08 = If(dr("Vl_Resultado08") IsNot DBNull.Value, dr("Vl_Resultado08"), Decimal.Zero)
                    .VlResultado09 = If(dr("Vl_Resultado09") IsNot DBNull.Value, dr("Vl_Resultado09"), Decimal.Zero)
                    .VlResultado10 = If(dr("Vl_Resultado10") IsNot DBNull.Value, dr("Vl_Resultado10"), Decimal.Zero)
                    .VlResultado11 = If(dr("Vl_Resultado11") IsNot DBNull.Value, dr("Vl_Resultado11"), Decimal.Zero)
                    .VlResultado12 = If(dr("Vl_Resultado12") IsNot DBNull.Value, dr("Vl_Resultado12"), Decimal.Zero)
                    .NoCheckSum = If(dr("No_CheckSum") IsNot DBNull.Value, dr("No_CheckSum"), 0)
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return LanContaGerencialConsolidadoBO
    End Function
#End Region

#Region "Transações"

    ''' <summary>
    ''' Saves a batch in one new transaction, with the "Alterar" permission checked before the scope
    ''' begins.
    ''' </summary>
    Public Sub Salvar(ByRef LanContaGerencialConsolidadoBO As List(Of LanContaGerencialConsolidadoBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection opened for the permission check is closed before the scope is created
            ' and reopened inside it. This way every _salvar call in the loop uses a connection
            ' opened while the transaction is active.
            BDados.FecharConexao()
            ' RequiresNew starts a separate transaction even if the caller already has an ambient
            ' one, so this batch commits or rolls back on its own.
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each item As LanContaGerencialConsolidadoBO In LanContaGerencialConsolidadoBO
                    ' Only items flagged FoiAtualizado are saved; the rest are skipped untouched.
                    ' An empty list, or one with no updated items, completes an empty transaction.
                    If item.FoiAtualizado Then
                        item.DefinirBDados(Me.BDados)
                        item._salvar()
                    End If
                Next

                ' Complete is reached only if every _salvar returned. An exception inside the loop
                ' skips it, and disposing the scope then ends the transaction without committing
                ' any item of the batch.
                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-record save with the same check, close, reopen-in-scope order as the list overload.
    ''' Unlike the list overload, it saves regardless of FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef LanContaGerencialConsolidadoBO As LanContaGerencialConsolidadoBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' DefinirBDados binds the record to this BP's database handle before _salvar, so
                ' the save runs on the connection opened inside the scope.
                LanContaGerencialConsolidadoBO.DefinirBDados(Me.BDados)
                LanContaGerencialConsolidadoBO._salvar()
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Creates an empty record bound to BDados after checking the "Alterar" permission. The
    ''' connection is opened only for the check and closed in Finally after the return value is
    ''' built.
    ''' </summary>
    Public Function Novo() As LanContaGerencialConsolidadoBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New LanContaGerencialConsolidadoBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one record without a TransactionScope and returns the Integer produced by the
    ''' record's own _incluir.
    ''' </summary>
    Public Function Incluir(ByRef LanContaGerencialConsolidado As LanContaGerencialConsolidadoBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            LanContaGerencialConsolidado.DefinirBDados(Me.BDados)
            ' Return inside Try still runs Finally, so the connection is closed after _incluir
            ' finishes or throws.
            Return LanContaGerencialConsolidado._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one record through its _alterar on this BP's connection, with no TransactionScope,
    ''' after checking the "Alterar" permission.
    ''' </summary>
    Public Sub Alterar(ByRef LanContaGerencialConsolidado As LanContaGerencialConsolidadoBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            LanContaGerencialConsolidado.DefinirBDados(Me.BDados)
            LanContaGerencialConsolidado._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list in one new transaction. No FoiAtualizado filter is applied,
    ''' and the IcSincronizando argument is not read by this code.
    ''' </summary>
    Public Sub Excluir(ByRef LanContaGerencialConsolidadoBO As List(Of LanContaGerencialConsolidadoBO), Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            ' Definindo a Role da Transação
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' The connection is reopened inside the scope for the same reason as in Salvar: so
                ' all _excluir calls use a connection opened while the scope is active.
                BDados.AbrirConexao()
                For Each item In LanContaGerencialConsolidadoBO
                    item.DefinirBDados(Me.BDados)
                    item._excluir()
                Next
                ' If any _excluir throws, Complete is skipped and none of the deletions in this
                ' call are committed.
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-record delete with the same check, close, reopen-in-scope order as the list overload.
    ''' IcSincronizando is again not read.
    ''' </summary>
    Public Sub Excluir(ByRef LanContaGerencialConsolidadoBO As LanContaGerencialConsolidadoBO, Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            ' Definindo a Role da Transação
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                LanContaGerencialConsolidadoBO.DefinirBDados(Me.BDados)
                LanContaGerencialConsolidadoBO._excluir()
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Métodos"

    ''' <summary>
    ''' Maps an operation name to a permission result. Each of the five names listed ("Consultar",
    ''' "Incluir", "Alterar", "Excluir", "Impremir") returns True. Any other name throws instead of
    ''' returning False, so the "não tem permissão" throws in the callers are reached only if a case
    ''' is changed to yield False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim ehPermitido As Boolean = False
        ' The user lookup runs on every check, before the operation name is examined, and needs
        ' BDados to be usable at that moment. This is why the public methods open the connection
        ' first. The resulting usuarioBO is not consulted by the Select below.
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, Me.BDados)
        Select Case dsMetodo
            Case "Consultar"
                ehPermitido = True

            Case "Incluir"
                ehPermitido = True

            Case "Alterar"
                ehPermitido = True

            Case "Excluir"
                ehPermitido = True
            Case "Impremir"
                ehPermitido = True

            ' The message puts the operation name after the colon. For example "Imprimir" does not
            ' match the "Impremir" case and would throw here.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))

        End Select

        Return ehPermitido
    End Function
#End Region

End Class
