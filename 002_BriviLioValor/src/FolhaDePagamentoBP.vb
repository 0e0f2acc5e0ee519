' Coordinates the FolhaDePagamento records: it checks access, opens and closes one shared
' BancoDeDados connection, and hands row reads and writes to an IFolhaDePagamentoDAL built by
' FabricaDeDados and to FolhaDePagamentoBO objects bound to that same connection. Public methods
' own the connection. They open it, run _acessoPermitido or the validation helpers, and close it
' in Finally. The Friend _consultar and _obter variants leave opening and closing to their caller.
' Multi-step writes close the connection after their checks, start a RequiresNew TransactionScope,
' reopen the connection inside it, and call Complete only after every step has run. Removals
' delete dependent rows through the DAL before the parent row, and related BPs receive this
' instance's BancoDeDados and UsuarioVO so their work runs on the same connection.
Option Explicit On
Option Strict On
Public Class FolhaDePagamentoBP
    ''' <summary>
    ''' The one BancoDeDados used by every method here. It is passed to each DAL call, to every
    ''' FolhaDePagamentoBO (through its constructor or DefinirBDados) and to the related BPs, so
    ''' opening or closing it affects all of them at once.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' The user given at construction. It is read by _acessoPermitido through
    ''' Contexto._obterUsuario and passed on to every related BP built by this instance.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO
    ''' <summary>
    ''' Throws unconditionally, so an instance can only be obtained with a module and user or
    ''' through the Friend constructor that reuses an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe FolhaDePagamentoBP sem informar o módulo do Sistema")
    End Sub
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema,
                   ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        ' Each listed ModuloSistema value builds a BancoDeDados for that same module with the same
        ' second argument. The branches differ only in the module passed through.
        Select Case NoModuloSistema
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Desenv
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Desenv, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Homologacao
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Homologacao, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.SPCIntegrado
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.SPCIntegrado, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.SPCDriveway
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.SPCDriveway, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.SPCCallCenter
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.SPCCallCenter, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorDrive
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorDrive, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorFinanceiro
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorFinanceiro, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorGestao
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorGestao, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorNotaFiscalEletronica
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorNotaFiscalEletronica, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorSecretaria
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorSecretaria, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorAuto
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorAuto, "")
        End Select
        ' The user is stored after the Select, whichever module branch ran.
        Me._usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados that already exists instead of creating one. Work done through this
    ''' instance then shares the caller's connection and, when opened inside a TransactionScope, the
    ''' caller's transaction.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Exposes the shared connection object. Methods here read it through this property, and the
    ''' related BP factories pass it on.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property
#Region "   Propriedades"
#End Region
#Region "   Delegates"
#End Region
    Public Event AndamentoFolhaDePagamento(ByVal DsAndamento As String)

    ''' <summary>
    ''' Returns every row the DAL yields for the given filters, each mapped to a FolhaDePagamentoBO.
    ''' All filters default to zero and are forwarded unchanged, so what a zero means is decided
    ''' inside the DAL's _consultar. When no row matches, the result is an empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdFolhaDePagamento As Int32 = 0,
                                    Optional ByVal CdPessoaUsuaria As Int32 = 0,
                                    Optional ByVal NoAnoReferenciaInicial As Int32 = 0,
                                    Optional ByVal NoAnoReferenciaFinal As Int32 = 0,
                                    Optional ByVal NoDespesa As Integer = 0,
                                    Optional ByVal NoMesReferenciaInicial As Int32 = 0,
                                    Optional ByVal NoMesReferenciaFinal As Int32 = 0) As List(Of FolhaDePagamentoBO)
        Dim FolhaDePagamentoDAO As IFolhaDePagamentoDAL = FabricaDeDados.FabricarFolhaDePagamentoDAL
        Dim drResultado As Data.Common.DbDataReader = Nothing
        Dim FolhaDePagamentoCOLL As New List(Of FolhaDePagamentoBO)
        Try

            ' The connection is opened before the permission check because _acessoPermitido passes
            ' this BDados to Contexto._obterUsuario.
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The reader comes from the DAL on the open connection. It is consumed fully in the
            ' loop below before the Finally closes anything.
            drResultado = FolhaDePagamentoDAO._consultar(Me.BDados, CdFolhaDePagamento, CdPessoaUsuaria, NoAnoReferenciaInicial, NoAnoReferenciaFinal, NoDespesa, NoMesReferenciaInicial, NoMesReferenciaFinal)
            Do While drResultado.Read()
                ' Each BO is created with the shared BDados, so a later _salvar or _excluir on it
                ' can run on this BP's connection.
                Dim FolhaDePagamento As New FolhaDePagamentoBO(Me.BDados)
                With FolhaDePagamento
                    ' Every column follows the same rule: a DBNull becomes 0, String.Empty or
                    ' False. For example, a row whose Ds_FolhaDePagamento is NULL yields
                    ' DsFolhaDePagamento = String.Empty instead of Nothing, and a NULL
                    ' Ic_Concluido yields IcConcluido = False.
                    If Not drResultado.Item("Cd_FolhaDePagamento") Is System.DBNull.Value Then .CdFolhaDePagamento = CType(drResultado.Item("Cd_FolhaDePagamento"), System.Int32) Else .CdFolhaDePagamento = 0
                    If Not drResultado.Item("Cd_PessoaUsuaria") Is System.DBNull.Value Then .CdPessoaUsuaria = CType(drResultado.Item("Cd_PessoaUsuaria"), System.Int32) Else .CdPessoaUsuaria = 0
                    If Not drResultado.Item("Ds_FolhaDePagamento") Is System.DBNull.Value Then .DsFolhaDePagamento = CType(drResultado.Item("Ds_FolhaDePagamento"), System.String) Else .DsFolhaDePagamento = String.Empty
                    If Not drResultado.Item("Ic_Concluido") Is System.DBNull.Value Then .IcConcluido = CType(drResultado.Item("Ic_Concluido"), System.Boolean) Else .IcConcluido = False
                    If Not drResultado.Item("Ic_Sincronizado") Is System.DBNull.Value Then .IcSincronizado = CType(drResultado.Item("Ic_Sincronizado"), System.Boolean) Else .IcSincronizado = False
                    If Not drResultado.Item("No_AnoReferencia") Is System.DBNull.Value Then .NoAnoReferencia = CType(drResultado.Item("No_AnoReferencia"), System.Int32) Else .NoAnoReferencia = 0
                    If Not drResultado.Item("No_Despesa") Is System.DBNull.Value Then .NoDespesa = CType(drResultado.Item("No_Despesa"), System.Int32) Else .NoDespesa = 0
                    If Not drResultado.Item("No_MesReferencia") Is System.DBNull.Value Then .NoMesReferencia = CType(drResultado.Item("No_MesReferencia"), System.Int32) Else .NoMesReferencia = 0
                    ' No_CheckSum is copied as stored. Nothing in this class computes or compares
                    ' it.
                    If Not drResultado.Item("No_CheckSum") Is System.DBNull.Value Then .NoCheckSum = CType(drResultado.Item("No_CheckSum"), System.Int32) Else .NoCheckSum = 0
                End With
                FolhaDePagamentoCOLL.Add(FolhaDePagamento)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' The Finally runs on success, on a permission failure and on a DAL error, so the
            ' connection opened above is closed on every path.
            Me.BDados.FecharConexao()
            If Not drResultado Is Nothing Then drResultado.Close()
        End Try
        ' The return value is assigned after the Try block, so it is reached only when no
        ' exception escaped.
        Consultar = FolhaDePagamentoCOLL
    End Function

    ''' <summary>
    ''' Loads a single FolhaDePagamento by its code and user code, or returns Nothing when the DAL
    ''' yields no row.
    ''' </summary>
    Public Function Obter(ByRef CdFolhaDePagamento As Int32, ByRef CdPessoaUsuaria As Int32) As FolhaDePagamentoBO
        ' The check runs before the connection is opened. Obter(0, 0) throws a System.Exception,
        ' while Obter(0, 7) or Obter(3, 0) goes on to the DAL, which decides how a single non-zero
        ' code is matched.
        If CdFolhaDePagamento = 0 And CdPessoaUsuaria = 0 Then
            Throw New System.Exception("Erro na consulta da FolhaDePagamento, não foi informado o código para pesquisa")
        End If

        Dim FolhaDePagamentoDAO As IFolhaDePagamentoDAL = FabricaDeDados.FabricarFolhaDePagamentoDAL
        Dim drResultado As Data.Common.DbDataReader = Nothing
        Dim FolhaDePagamento As FolhaDePagamentoBO = Nothing

        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            drResultado = FolhaDePagamentoDAO._obter(Me.BDados, CdFolhaDePagamento, CdPessoaUsuaria)
            ' Only the first row is read. Any further rows are ignored, and with no row
            ' FolhaDePagamento stays Nothing, so callers must test the result before using it.
            If drResultado.Read() Then
                Dim FolhaDePagamentoTMP As New FolhaDePagamentoBO(Me.BDados)
                With FolhaDePagamentoTMP
                    If Not drResultado.Item("Cd_FolhaDePagamento") Is System.DBNull.Value Then .CdFolhaDePagamento = CType(drResultado.Item("Cd_FolhaDePagamento"), System.Int32) Else .CdFolhaDePagamento = 0
                    If Not drResultado.Item("Cd_PessoaUsuaria") Is System.DBNull.Value Then .CdPessoaUsuaria = CType(drResultado.Item("Cd_PessoaUsuaria"), System.Int32) Else .CdPessoaUsuaria = 0
                    If Not drResultado.Item("Ds_FolhaDePagamento") Is System.DBNull.Value Then .DsFolhaDePagamento = CType(drResultado.Item("Ds_FolhaDePagamento"), System.String) Else .DsFolhaDePagamento = String.Empty
                    If Not drResultado.Item("Ic_Concluido") Is System.DBNull.Value Then .IcConcluido = CType(drResultado.Item("Ic_Concluido"), System.Boolean) Else .IcConcluido = False
                    If Not drResultado.Item("Ic_Sincronizado") Is System.DBNull.Value Then .IcSincronizado = CType(drResultado.Item("Ic_Sincronizado"), System.Boolean) Else .IcSincronizado = False
                    If Not drResultado.Item("No_AnoReferencia") Is System.DBNull.Value Then .NoAnoReferencia = CType(drResultado.Item("No_AnoReferencia"), System.Int32) Else .NoAnoReferencia = 0
                    If Not drResultado.Item("No_Despesa") Is System.DBNull.Value Then .NoDespesa = CType(drResultado.Item("No_Despesa"), System.Int32) Else .NoDespesa = 0
                    If Not drResultado.Item("No_MesReferencia") Is System.DBNull.Value Then .NoMesReferencia = CType(drResultado.Item("No_MesReferencia"), System.Int32) Else .NoMesReferencia = 0
                    If Not drResultado.Item("No_CheckSum") Is System.DBNull.Value Then .NoCheckSum = CType(drResultado.Item("No_CheckSum"), System.Int32) Else .NoCheckSum = 0
                End With
                ' The temporary object is assigned only after all columns are mapped, so a
                ' conversion error mid-row leaves the result Nothing and the exception propagates.
                FolhaDePagamento = FolhaDePagamentoTMP
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not drResultado Is Nothing Then drResultado.Close()
        End Try
        Obter = FolhaDePagamento
    End Function

    ''' <summary>
    ''' Does the same work and mapping as Consultar, but does not open or close BDados. The caller
    ''' must already hold an open connection, as when another method of this program needs the query
    ''' to run inside its own transaction scope.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdFolhaDePagamento As Int32 = 0,
                                    Optional ByVal CdPessoaUsuaria As Int32 = 0,
                                    Optional ByVal NoAnoReferenciaInicial As Int32 = 0,
                                    Optional ByVal NoAnoReferenciaFinal As Int32 = 0,
                                    Optional ByVal NoDespesa As Integer = 0,
                                    Optional ByVal NoMesReferenciaInicial As Int32 = 0,
                                    Optional ByVal NoMesReferenciaFinal As Int32 = 0) As List(Of FolhaDePagamentoBO)
        Dim FolhaDePagamentoDAO As IFolhaDePagamentoDAL = FabricaDeDados.FabricarFolhaDePagamentoDAL
        Dim drResultado As Data.Common.DbDataReader = Nothing
        Dim FolhaDePagamentoCOLL As New List(Of FolhaDePagamentoBO)
        Try

            ' The permission check still runs here, so the caller's open connection is also what
            ' Contexto._obterUsuario receives.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            drResultado = FolhaDePagamentoDAO._consultar(Me.BDados, CdFolhaDePagamento, CdPessoaUsuaria, NoAnoReferenciaInicial, NoAnoReferenciaFinal, NoDespesa, NoMesReferenciaInicial, NoMesReferenciaFinal)
            Do While drResultado.Read()
                Dim FolhaDePagamento As New FolhaDePagamentoBO(Me.BDados)
                With FolhaDePagamento
                    If Not drResultado.Item("Cd_FolhaDePagamento") Is System.DBNull.Value Then .CdFolhaDePagamento = CType(drResultado.Item("Cd_FolhaDePagamento"), System.Int32) Else .CdFolhaDePagamento = 0
                    If Not drResultado.Item("Cd_PessoaUsuaria") Is System.DBNull.Value Then .CdPessoaUsuaria = CType(drResultado.Item("Cd_PessoaUsuaria"), System.Int32) Else .CdPessoaUsuaria = 0
                    If Not drResultado.Item("Ds_FolhaDePagamento") Is System.DBNull.Value Then .DsFolhaDePagamento = CType(drResultado.Item("Ds_FolhaDePagamento"), System.String) Else .DsFolhaDePagamento = String.Empty
                    If Not drResultado.Item("Ic_Concluido") Is System.DBNull.Value Then .IcConcluido = CType(drResultado.Item("Ic_Concluido"), System.Boolean) Else .IcConcluido = False
                    If Not drResultado.Item("Ic_Sincronizado") Is System.DBNull.Value Then .IcSincronizado = CType(drResultado.Item("Ic_Sincronizado"), System.Boolean) Else .IcSincronizado = False
                    If Not drResultado.Item("No_AnoReferencia") Is System.DBNull.Value Then .NoAnoReferencia = CType(drResultado.Item("No_AnoReferencia"), System.Int32) Else .NoAnoReferencia = 0
                    If Not drResultado.Item("No_Despesa") Is System.DBNull.Value Then .NoDespesa = CType(drResultado.Item("No_Despesa"), System.Int32) Else .NoDespesa = 0
                    If Not drResultado.Item("No_MesReferencia") Is System.DBNull.Value Then .NoMesReferencia = CType(drResultado.Item("No_MesReferencia"), System.Int32) Else .NoMesReferencia = 0
                    If Not drResultado.Item("No_CheckSum") Is System.DBNull.Value Then .NoCheckSum = CType(drResultado.Item("No_CheckSum"), System.Int32) Else .NoCheckSum = 0
                End With
                FolhaDePagamentoCOLL.Add(FolhaDePagamento)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed. The connection stays open for the caller that opened it.
            If Not drResultado Is Nothing Then drResultado.Close()
        End Try
        _consultar = FolhaDePagamentoCOLL
    End Function

    ''' <summary>
    ''' The Friend counterpart of Obter, with the same zero-code rule. It relies on an already open
    ''' BDados and returns Nothing when no row is found.
    ''' </summary>
    Friend Function _obter(ByRef CdFolhaDePagamento As Int32, ByRef CdPessoaUsuaria As Int32) As FolhaDePagamentoBO
        If CdFolhaDePagamento = 0 And CdPessoaUsuaria = 0 Then
            Throw New System.Exception("Erro na consulta da FolhaDePagamento, não foi informado o código para pesquisa")
        End If

        Dim FolhaDePagamentoDAO As IFolhaDePagamentoDAL = FabricaDeDados.FabricarFolhaDePagamentoDAL
        Dim drResultado As Data.Common.DbDataReader = Nothing
        Dim FolhaDePagamento As FolhaDePagamentoBO = Nothing

        Try
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            drResultado = FolhaDePagamentoDAO._obter(Me.BDados, CdFolhaDePagamento, CdPessoaUsuaria)
            If drResultado.Read() Then
                Dim FolhaDePagamentoTMP As New FolhaDePagamentoBO(Me.BDados)
                With FolhaDePagamentoTMP
                    If Not drResultado.Item("Cd_FolhaDePagamento") Is System.DBNull.Value Then .CdFolhaDePagamento = CType(drResultado.Item("Cd_FolhaDePagamento"), System.Int32) Else .CdFolhaDePagamento = 0
                    If Not drResultado.Item("Cd_PessoaUsuaria") Is System.DBNull.Value Then .CdPessoaUsuaria = CType(drResultado.Item("Cd_PessoaUsuaria"), System.Int32) Else .CdPessoaUsuaria = 0
                    If Not drResultado.Item("Ds_FolhaDePagamento") Is System.DBNull.Value Then .DsFolhaDePagamento = CType(drResultado.Item("Ds_FolhaDePagamento"), System.String) Else .DsFolhaDePagamento = String.Empty
                    If Not drResultado.Item("Ic_Concluido") Is System.DBNull.Value Then .IcConcluido = CType(drResultado.Item("Ic_Concluido"), System.Boolean) Else .IcConcluido = False
                    If Not drResultado.Item("Ic_Sincronizado") Is System.DBNull.Value Then .IcSincronizado = CType(drResultado.Item("Ic_Sincronizado"), System.Boolean) Else .IcSincronizado = False
                    If Not drResultado.Item("No_AnoReferencia") Is System.DBNull.Value Then .NoAnoReferencia = CType(drResultado.Item("No_AnoReferencia"), System.Int32) Else .NoAnoReferencia = 0
                    If Not drResultado.Item("No_Despesa") Is System.DBNull.Value Then .NoDespesa = CType(drResultado.Item("No_Despesa"), System.Int32) Else .NoDespesa = 0
                    If Not drResultado.Item("No_MesReferencia") Is System.DBNull.Value Then .NoMesReferencia = CType(drResultado.Item("No_MesReferencia"), System.Int32) Else .NoMesReferencia = 0
                    If Not drResultado.Item("No_CheckSum") Is System.DBNull.Value Then .NoCheckSum = CType(drResultado.Item("No_CheckSum"), System.Int32) Else .NoCheckSum = 0
                End With
                FolhaDePagamento = FolhaDePagamentoTMP
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' As in _consultar, the connection is left to the caller; only the reader is released.
            If Not drResultado Is Nothing Then drResultado.Close()
        End Try
        _obter = FolhaDePagamento
    End Function

    ''' <summary>
    ''' Saves a batch of FolhaDePagamentoBO objects in one new transaction. A failure on any item
    ''' leaves none of the batch committed by this scope.
    ''' </summary>
    Public Sub Salvar(ByRef FolhaDePagamentoBO As List(Of FolhaDePagamentoBO))
        Try
            ' The connection is opened only for the permission check and then closed, so the next
            ' open happens inside the TransactionScope, where the connection can take part in the
            ' new transaction.
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            ' RequiresNew starts a transaction of its own even when the caller already has an
            ' ambient one. The batch therefore commits or rolls back independently of the caller.
            Using escopoTransacao As Transactions.TransactionScope = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each FolhaDePagamento In FolhaDePagamentoBO
                    ' Only objects flagged FoiAtualizado are written. In a list of three where
                    ' just one was changed, _salvar runs once and the other two are skipped.
                    If FolhaDePagamento.FoiAtualizado Then
                        ' DefinirBDados rebinds each object to this BP's connection, since the
                        ' objects may have been created with another BancoDeDados, before _salvar
                        ' runs.
                        FolhaDePagamento.DefinirBDados(Me.BDados)
                        FolhaDePagamento._salvar()
                    End If
                Next
                ' Complete is reached only if every _salvar returned. An exception skips it, and
                ' disposing the scope without Complete rolls the transaction back.
                escopoTransacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' This closes the connection opened inside the scope, including when the scope was
            ' abandoned by an exception.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Saves one object in its own RequiresNew transaction. Unlike the list overload, it does not
    ''' test FoiAtualizado before calling _salvar.
    ''' </summary>
    Public Sub Salvar(ByRef FolhaDePagamentoBO As FolhaDePagamentoBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            Using escopoTransacao As Transactions.TransactionScope = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                FolhaDePagamentoBO.DefinirBDados(Me.BDados)
                FolhaDePagamentoBO._salvar()
                escopoTransacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Creates an empty FolhaDePagamentoBO bound to BDados after an "Alterar" permission check. The
    ''' Finally closes the connection after the return value is built, so the object comes back with
    ''' a closed connection. Salvar, Incluir and Alterar rebind it through DefinirBDados before
    ''' writing.
    ''' </summary>
    Public Function Novo() As FolhaDePagamentoBO
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New FolhaDePagamentoBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one object and returns the integer produced by its _incluir. No TransactionScope is
    ''' created here, so the insert runs on the plain connection.
    ''' </summary>
    Public Function Incluir(ByRef FolhaDePagamento As FolhaDePagamentoBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            FolhaDePagamento.DefinirBDados(Me.BDados)
            Return FolhaDePagamento._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' Updates one object through its _alterar on the shared connection, without a
    ''' TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef FolhaDePagamento As FolhaDePagamentoBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            FolhaDePagamento.DefinirBDados(Me.BDados)
            FolhaDePagamento._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every object in the list inside one RequiresNew transaction. Unlike the list Salvar,
    ''' there is no FoiAtualizado filter, so each element's _excluir is called.
    ''' </summary>
    Public Sub Excluir(ByRef FolhaDePagamentoBO As List(Of FolhaDePagamentoBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            ' The same close-then-reopen sequence as in Salvar: the check runs outside the scope
            ' and the deletes run on a connection opened inside it.
            Me.BDados.FecharConexao()
            Using escopoTransacao As Transactions.TransactionScope = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each FolhaDePagamento In FolhaDePagamentoBO
                    FolhaDePagamento.DefinirBDados(Me.BDados)
                    FolhaDePagamento._excluir()
                Next
                ' If any _excluir throws, Complete is skipped and none of the deletions in this
                ' scope are committed.
                escopoTransacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a single object in its own RequiresNew transaction, after the "Excluir" permission
    ''' check.
    ''' </summary>
    Public Sub Excluir(ByRef FolhaDePagamentoBO As FolhaDePagamentoBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using escopoTransacao As Transactions.TransactionScope = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                FolhaDePagamentoBO.DefinirBDados(Me.BDados)
                FolhaDePagamentoBO._excluir()
                escopoTransacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub


#Region "    BP relacionados"
    ''' <summary>
    ''' Each call builds a new FolhaDePagamentoFuncionarioBP through its shared-connection
    ''' constructor. Its Friend queries then run on whatever connection this BP currently has open.
    ''' </summary>
    Public Function _FolhaDePagamentoFuncionarioBP() As FolhaDePagamentoFuncionarioBP
        Return New FolhaDePagamentoFuncionarioBP(Me.BDados, Me.usuarioVO)
    End Function
    ''' <summary>
    ''' Used by the deletion routines to list event rows while this BP's connection is open inside
    ''' their transaction scope.
    ''' </summary>
    Public Function _EventoFolhaDePagamentoFuncionarioBP() As EventoFolhaDePagamentoFuncionarioBP
        Return New EventoFolhaDePagamentoFuncionarioBP(Me.BDados, Me.usuarioVO)
    End Function
    ''' <summary>
    ''' Builds a DespesaBP bound to the same connection and user.
    ''' </summary>
    Public Function _DespesaBP() As DespesaBP
        Return New DespesaBP(Me.BDados, Me.usuarioVO)
    End Function
    ''' <summary>
    ''' Used only by _validarFechamentoDiario to read the date of the last daily closing.
    ''' </summary>
    Private Function _fechamentoDiarioBP() As FechamentoDiarioBP
        Return New FechamentoDiarioBP(Me.BDados, Me.usuarioVO)
    End Function
    ''' <summary>
    ''' Used only by SalvarEventoFolhaDePagamentoFuncionario for the cash update on DiferencaDeCaixa
    ''' events.
    ''' </summary>
    Private Function _caixaBP() As CaixaBP
        Return New CaixaBP(Me.BDados, Me.usuarioVO)
    End Function
#End Region
    ''' <summary>
    ''' Maps an operation name to a permission result. For the five recognised names ("Consultar",
    ''' "Incluir", "Alterar", "Excluir", "Imprimir") the result is True; any other name throws
    ''' ErroGenericoException with the name in the message instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        _acessoPermitido = False
        ' Reads the user through Contexto with the current BDados, which is why every public
        ' caller opens the connection before calling this method.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        Select Case dsMetodo
            Case "Consultar"
                _acessoPermitido = True
            Case "Incluir"
                _acessoPermitido = True
            Case "Alterar"
                _acessoPermitido = True
            Case "Excluir"
                _acessoPermitido = True
            Case "Imprimir"
                _acessoPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
    End Function

    ''' <summary>
    ''' Marks a sheet as concluded only when its expense items and event values match. The value
    ''' check and the status update run on one connection without a TransactionScope.
    ''' </summary>
    Public Sub SalvarEConcluir(ByVal CdPessoaUsuaria As Integer,
                ByVal CdFolhaDePagamento As Integer,
                ByVal NoDespesa As Integer)
        Dim DsValidarItemDespesaFolhaDePagamento As String
        Try
            Me.BDados.AbrirConexao()

            ' A non-empty string means the two totals differ. The detailed text is not reused, and
            ' the exception below carries a fixed message.
            DsValidarItemDespesaFolhaDePagamento = _verificarDiferencaDeValorEntreVlItemDespesaEVlEvento(Me.BDados, CdPessoaUsuaria, CdFolhaDePagamento)
            If DsValidarItemDespesaFolhaDePagamento <> String.Empty Then
                Throw New System.Exception("O valor total dos eventos da folha de Pagamento esta diferente do valor total dos ItemDespesas ")
            End If

            ' Calls the DAL status update with True. The edit routines below pass False to the
            ' same call.
            _atualizarStatusFolhaDePagamentoSql(Me.BDados, CdPessoaUsuaria, CdFolhaDePagamento, True)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a whole sheet together with the records hanging off its events and employees. Both
    ''' validations run before any transaction starts, and the deletions run in one RequiresNew
    ''' scope.
    ''' </summary>
    Public Sub ExcluirFolhaDePagamento(ByVal CdPessoaUsuaria As Integer, ByVal CdFolhaDePagamento As Integer)
        Dim DsWhere As String
        Dim COLLEventoFolhaDePagamentoFuncionarioBO As List(Of EventoFolhaDePagamentoFuncionarioBO)
        Dim COLLFolhaDePagamentoFuncionarioBO As List(Of FolhaDePagamentoFuncionarioBO)

        Try
            Me.BDados.AbrirConexao()

            ' Called without CdFuncionario, so the optional argument is 0 and the DAL applies its
            ' check to the whole sheet. Any non-empty text it returns aborts the deletion with
            ' that text as the message.
            DsWhere = _validarAlteracaoExclusaoDaContaAPagar(Me.BDados, CdPessoaUsuaria, CdFolhaDePagamento)
            If DsWhere <> String.Empty Then
                Throw New Exception(DsWhere)
            End If
            ' Uses today's date, so the deletion is blocked once the last daily closing has
            ' reached the month-end date derived from today.
            DsWhere = _validarFechamentoDiario(Me.BDados, CdPessoaUsuaria, Now.Date)
            If DsWhere <> String.Empty Then
                Throw New Exception(DsWhere)
            End If
            ' The connection is closed after the checks so that it is reopened inside the
            ' TransactionScope below.
            Me.BDados.FecharConexao()

            Using EscopeTranssacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                ' Lists all event rows for this sheet and user, with every other filter left at 0.
                ' The query runs through the Friend _consultar on the connection just opened in
                ' the scope.
                COLLEventoFolhaDePagamentoFuncionarioBO = _EventoFolhaDePagamentoFuncionarioBP()._consultar(0, 0, 0, CdFolhaDePagamento, 0, CdPessoaUsuaria, 0, 0, 0)
                ' For each event, three DAL deletions run in this order: expense and counterpart,
                ' then receipt and receivable, then cash difference. Every record tied to the
                ' event is removed before the parent rows.
                For Each EventoFolhaDePagamentoFuncionarioBO In COLLEventoFolhaDePagamentoFuncionarioBO
                    '---------------------------Excluindo os dados de despesa do sql 

                    _excluirEventoFolhaDePagamentoFuncionarioDespesaEContraPartida(Me.BDados, EventoFolhaDePagamentoFuncionarioBO.CdPessoaUsuaria, EventoFolhaDePagamentoFuncionarioBO.CdFolhaDePagamento, EventoFolhaDePagamentoFuncionarioBO.CdFuncionario, EventoFolhaDePagamentoFuncionarioBO.CdEventoFolhaDePagamento)

                    '---------------------------Excluindo os dados de recebimento e da conta a rerceber
                    _excluirEventoFolhaDePagamentoFuncionarioRecebimentoEContaAReceber(Me.BDados, EventoFolhaDePagamentoFuncionarioBO.CdPessoaUsuaria, EventoFolhaDePagamentoFuncionarioBO.CdFolhaDePagamento, EventoFolhaDePagamentoFuncionarioBO.CdFuncionario, EventoFolhaDePagamentoFuncionarioBO.CdEventoFolhaDePagamento)

                    '----------------------------Excluindo a diferença caixa
                    _excluirEventoFolhaDePagamentoFuncionarioDiferencaCaixa(Me.BDados, EventoFolhaDePagamentoFuncionarioBO.CdPessoaUsuaria, EventoFolhaDePagamentoFuncionarioBO.CdFolhaDePagamento, EventoFolhaDePagamentoFuncionarioBO.CdFuncionario, EventoFolhaDePagamentoFuncionarioBO.CdEventoFolhaDePagamento)


                Next
                ' Lists the employees attached to the sheet, passing the sheet and user codes with
                ' zeros and an empty string for the remaining filters.
                COLLFolhaDePagamentoFuncionarioBO = _FolhaDePagamentoFuncionarioBP()._consultar(CdFolhaDePagamento, 0,
                                                            CdPessoaUsuaria, 0, 0, "")



                For Each FolhaDePagamentoFuncionarioBO In COLLFolhaDePagamentoFuncionarioBO
                    ' Removes each employee's voucher and payable records through the DAL before
                    ' the sheet itself is deleted.
                    _excluriFolhaDePagamentoFuncionarioValeEContaAPagar(Me.BDados, FolhaDePagamentoFuncionarioBO.CdPessoaUsuaria, FolhaDePagamentoFuncionarioBO.CdFolhaDePagamento, FolhaDePagamentoFuncionarioBO.CdFuncionario)
                Next

                ' The sheet row is deleted last, after all dependents, and the scope is completed
                ' only if every step above returned.
                _ExcluirFolhaDePagamento(Me.BDados, CdPessoaUsuaria, CdFolhaDePagamento)
                EscopeTranssacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Removes one employee from a sheet: first the employee's event records, then the employee
    ''' row, then the sheet's synchronized status is reset. All of this runs in one RequiresNew
    ''' transaction.
    ''' </summary>
    Public Sub ExcluirFolhaDePagamentoFuncionario(ByVal CdPessoaUsuaria As Integer, ByVal CdFolhaDePagamento As Integer,
                    ByVal CdFuncionario As Integer)
        Dim DsValidarExclusaoFolhaDePagamentoFuncionario As String = String.Empty
        Dim COLLEventoFolhaDePagamentoFuncionarioBO As List(Of EventoFolhaDePagamentoFuncionarioBO)
        Dim EventoFolhaDePagamentoFuncionarioBO As EventoFolhaDePagamentoFuncionarioBO
        Dim FolhaDePagamentoFuncionarioBO As FolhaDePagamentoFuncionarioBO
        Try
            Me.BDados.AbrirConexao()
            ' This check is called without CdFuncionario, so it applies to the whole sheet exactly
            ' as in ExcluirFolhaDePagamento, not just to this employee.
            DsValidarExclusaoFolhaDePagamentoFuncionario = _validarAlteracaoExclusaoDaContaAPagar(Me.BDados, CdPessoaUsuaria, CdFolhaDePagamento)
            If DsValidarExclusaoFolhaDePagamentoFuncionario <> String.Empty Then
                Throw New Exception(DsValidarExclusaoFolhaDePagamentoFuncionario)
            End If
            ' As for a whole sheet, the daily-closing check uses today's date.
            DsValidarExclusaoFolhaDePagamentoFuncionario = _validarFechamentoDiario(Me.BDados, CdPessoaUsuaria, Now.Date)
            If DsValidarExclusaoFolhaDePagamentoFuncionario <> String.Empty Then
                Throw New Exception(DsValidarExclusaoFolhaDePagamentoFuncionario)
            End If
            Me.BDados.FecharConexao()

            Using EscopeTranssacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' The same event query as the sheet deletion, but with CdFuncionario also set, so
                ' only this employee's events are cleared.
                COLLEventoFolhaDePagamentoFuncionarioBO = _EventoFolhaDePagamentoFuncionarioBP()._consultar(0, 0, 0, CdFolhaDePagamento, CdFuncionario, CdPessoaUsuaria, 0, 0, 0)

                For Each EventoFolhaDePagamentoFuncionarioBO In COLLEventoFolhaDePagamentoFuncionarioBO
                    '---------------------------Excluindo os dados de despesa do sql 

                    _excluirEventoFolhaDePagamentoFuncionarioDespesaEContraPartida(Me.BDados, EventoFolhaDePagamentoFuncionarioBO.CdPessoaUsuaria,
                    EventoFolhaDePagamentoFuncionarioBO.CdFolhaDePagamento, EventoFolhaDePagamentoFuncionarioBO.CdFuncionario, EventoFolhaDePagamentoFuncionarioBO.CdEventoFolhaDePagamento)

                    '---------------------------Excluindo os dados de recebimento e da conta a rerceber
                    _excluirEventoFolhaDePagamentoFuncionarioRecebimentoEContaAReceber(Me.BDados, EventoFolhaDePagamentoFuncionarioBO.CdPessoaUsuaria, EventoFolhaDePagamentoFuncionarioBO.CdFolhaDePagamento,
                          EventoFolhaDePagamentoFuncionarioBO.CdFuncionario, EventoFolhaDePagamentoFuncionarioBO.CdEventoFolhaDePagamento)

                    '----------------------------Excluindo a diferença caixa
                    _excluirEventoFolhaDePagamentoFuncionarioDiferencaCaixa(Me.BDados, EventoFolhaDePagamentoFuncionarioBO.CdPessoaUsuaria, EventoFolhaDePagamentoFuncionarioBO.CdFolhaDePagamento, EventoFolhaDePagamentoFuncionarioBO.CdFuncionario, EventoFolhaDePagamentoFuncionarioBO.CdEventoFolhaDePagamento)

                Next

                '-------------------------------------------------------------------------------------
                '---------------------------Excluindo o funcionario da folha de pagamento
                FolhaDePagamentoFuncionarioBO = New FolhaDePagamentoFuncionarioBO(Me.BDados)
                ' The key fields are set before _consultar so the object can load the stored row.
                ' _excluir then removes it on the connection opened in the scope.
                With FolhaDePagamentoFuncionarioBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdFolhaDePagamento = CdFolhaDePagamento
                    .CdFuncionario = CdFuncionario

                    ._consultar()
                    ._excluir()
                End With


                '---------------------------Atualizando o status sincronizar para 0
                _atualizarStatusFolhaDePagamentoSql(Me.BDados, CdPessoaUsuaria, CdFolhaDePagamento, False)

                ' Completion follows the status reset to False, so the removal and the status
                ' change are committed together or not at all.
                EscopeTranssacao.Complete()
            End Using


        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Creates or updates one employee event and refreshes everything derived from it: related
    ''' expense and receipt rows, the sheet totals, the sheet status and, for cash-difference
    ''' events, the cash record. The validations run outside the transaction; every write runs
    ''' inside one RequiresNew scope.
    ''' </summary>
    Public Sub SalvarEventoFolhaDePagamentoFuncionario(ByVal CdPessoaUsuaria As Integer,
                ByVal CdFolhaDePagamento As Integer,
                ByVal CdFuncionario As Integer,
                ByVal CdEventoFolhaDePagamento As Integer,
                ByVal VlEvento As Decimal,
                ByVal CdContaAReceber As Integer,
                ByVal CdContaGerencial As Integer,
                ByVal VlSistema As Decimal,
                ByVal NoAnoReferencia As Integer,
                ByVal NoMesReferencia As Integer,
                ByVal NoTipoEventoFolhaDePagamento As Integer)
        ' The object is created before the connection is opened and bound to BDados. It is only
        ' used after the connection is reopened inside the scope.
        Dim EventoFolhaDePagamentoFuncionarioBO As New EventoFolhaDePagamentoFuncionarioBO(Me.BDados)
        Dim DsValidadalterarEModificarEventoFolhaDePagamentoFuncionario As String = String.Empty


        Try
            Me.BDados.AbrirConexao()
            ' Unlike the employee deletion, this check passes CdFuncionario, so the DAL can
            ' restrict it to this employee's payable.
            DsValidadalterarEModificarEventoFolhaDePagamentoFuncionario = _validarAlteracaoExclusaoDaContaAPagar(Me.BDados, CdPessoaUsuaria, CdFolhaDePagamento, CdFuncionario)
            If DsValidadalterarEModificarEventoFolhaDePagamentoFuncionario <> String.Empty Then
                Throw New Exception(DsValidadalterarEModificarEventoFolhaDePagamentoFuncionario)
            End If

            ' The closing check uses the date UltimoDataDoMes derives from the reference year and
            ' month rather than today. An event can be edited only while the last daily closing is
            ' earlier than that date.
            DsValidadalterarEModificarEventoFolhaDePagamentoFuncionario = _validarFechamentoDiario(Me.BDados, CdPessoaUsuaria, BriviLio.Valor.Comum.PrimeiroUltimoDiaDoMes.ObterPrimeiroDiaDoMes.UltimoDataDoMes(NoAnoReferencia, NoMesReferencia))
            If DsValidadalterarEModificarEventoFolhaDePagamentoFuncionario <> String.Empty Then
                Throw New Exception(DsValidadalterarEModificarEventoFolhaDePagamentoFuncionario)
            End If
            Me.BDados.FecharConexao()
            Using EscopeTranssacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                With EventoFolhaDePagamentoFuncionarioBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdFolhaDePagamento = CdFolhaDePagamento
                    .CdFuncionario = CdFuncionario
                    .CdEventoFolhaDePagamento = CdEventoFolhaDePagamento
                    ' _consultar runs after the key fields are set and before the values are
                    ' assigned, so the four values below are what _salvar writes, whatever was
                    ' loaded.
                    ._consultar()
                    .VlEvento = VlEvento
                    .VlSistema = VlSistema
                    .CdContaAReceber = CdContaAReceber
                    .CdContaGerencial = CdContaGerencial
                    ._salvar()
                End With

                ' The expense and receipt refreshes run after _salvar so the DAL sees the saved
                ' event value.
                _atualizarRelacionadosAInclusaoOuAlteracaoDeEventoFolhaDePagamentoFuncionarioDespesa(Me.BDados, CdPessoaUsuaria,
                    CdFolhaDePagamento, CdFuncionario, CdEventoFolhaDePagamento)
                _atualizarRelacionadosAInclusaoOuAlteracaoDeEventoFolhaDePagamentoFuncionarioRecebimento(Me.BDados, CdPessoaUsuaria,
                    CdFolhaDePagamento, CdFuncionario, CdEventoFolhaDePagamento)

                ' Recalculates the sheet for this employee, using as DtLancamento the same
                ' reference-month date the closing check used.
                _atualizarFolhaDePagamento(Me.BDados, CdPessoaUsuaria, CdFolhaDePagamento, CdFuncionario, BriviLio.Valor.Comum.PrimeiroUltimoDiaDoMes.ObterPrimeiroDiaDoMes.UltimoDataDoMes(NoAnoReferencia, NoMesReferencia))
                ' Any edit resets the sheet's status to False, which SalvarEConcluir sets back to
                ' True only when the totals match.
                _atualizarStatusFolhaDePagamentoSql(Me.BDados, CdPessoaUsuaria, CdFolhaDePagamento, False)

                ' The cash update runs only for events of type DiferencaDeCaixa, and inside the
                ' same scope, so it rolls back with the rest if it fails.
                If NoTipoEventoFolhaDePagamento = Enumerador.TipoEventoFolhaDePagamento.DiferencaDeCaixa Then
                    _caixaBP._atualizaCaixaComFolhaDePagamento(CdPessoaUsuaria, CdFuncionario, CdFolhaDePagamento, NoAnoReferencia, NoMesReferencia)
                End If

                EscopeTranssacao.Complete()
            End Using


        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Deletes one employee event and its dependents, then recalculates the sheet and resets its
    ''' status. The validation rules are the same as in SalvarEventoFolhaDePagamentoFuncionario.
    ''' </summary>
    Public Sub ExcluirEventoFolhaDePagamentoFuncionario(ByVal CdPessoaUsuaria As Integer,
                ByVal CdFolhaDePagamento As Integer,
                ByVal CdFuncionario As Integer, ByVal CdEventoFolhaDePagamento As Integer, ByVal NoAnoReferencia As Integer, ByVal NoMesReferencia As Integer)
        Dim DsValidarExclusaoEventoFolhaDePagamentoFuncionario As String = String.Empty

        Try
            Me.BDados.AbrirConexao()
            ' This check is scoped to the employee, as in the save path.
            DsValidarExclusaoEventoFolhaDePagamentoFuncionario = _validarAlteracaoExclusaoDaContaAPagar(Me.BDados, CdPessoaUsuaria, CdFolhaDePagamento, CdFuncionario)
            If DsValidarExclusaoEventoFolhaDePagamentoFuncionario <> String.Empty Then
                Throw New Exception(DsValidarExclusaoEventoFolhaDePagamentoFuncionario)
            End If
            DsValidarExclusaoEventoFolhaDePagamentoFuncionario = _validarFechamentoDiario(Me.BDados, CdPessoaUsuaria, BriviLio.Valor.Comum.PrimeiroUltimoDiaDoMes.ObterPrimeiroDiaDoMes.UltimoDataDoMes(NoAnoReferencia, NoMesReferencia))
            If DsValidarExclusaoEventoFolhaDePagamentoFuncionario <> String.Empty Then
                Throw New Exception(DsValidarExclusaoEventoFolhaDePagamentoFuncionario)
            End If
            Me.BDados.FecharConexao()
            Using EscopeTranssacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' The three dependent deletions run in the same order as in the sheet and employee
                ' removals.
                _excluirEventoFolhaDePagamentoFuncionarioDespesaEContraPartida(Me.BDados, CdPessoaUsuaria, CdFolhaDePagamento, CdFuncionario, CdEventoFolhaDePagamento)

                '---------------------------Excluindo os dados de recebimento e da conta a rerceber
                _excluirEventoFolhaDePagamentoFuncionarioRecebimentoEContaAReceber(Me.BDados, CdPessoaUsuaria, CdFolhaDePagamento, CdFuncionario, CdEventoFolhaDePagamento)

                '----------------------------Excluindo a diferença caixa
                _excluirEventoFolhaDePagamentoFuncionarioDiferencaCaixa(Me.BDados, CdPessoaUsuaria, CdFolhaDePagamento, CdFuncionario, CdEventoFolhaDePagamento)

                ' The sheet is recalculated after the deletions so the totals no longer include
                ' this event. The reference-month date is passed as DtLancamento.
                _atualizarFolhaDePagamento(Me.BDados, CdPessoaUsuaria, CdFolhaDePagamento, CdFuncionario, BriviLio.Valor.Comum.PrimeiroUltimoDiaDoMes.ObterPrimeiroDiaDoMes.UltimoDataDoMes(NoAnoReferencia, NoMesReferencia))
                _atualizarStatusFolhaDePagamentoSql(Me.BDados, CdPessoaUsuaria, CdFolhaDePagamento, False)
                EscopeTranssacao.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Compares the expense-item total with the event total that the DAL returns for the sheet. It
    ''' returns a descriptive message when they differ and String.Empty when they match.
    ''' </summary>
    Private Function _verificarDiferencaDeValorEntreVlItemDespesaEVlEvento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFolhaDePagamento As Integer) As String
        Dim FolhaDePagamentoDAO As IFolhaDePagamentoDAL = FabricaDeDados.FabricarFolhaDePagamentoDAL()
        Dim drResultado As Data.Common.DbDataReader = Nothing
        Dim VlItemDespesa As Decimal
        Dim VlEvento As Decimal
        Try
            drResultado = FolhaDePagamentoDAO._verificarDiferencaDeValorEntreVlItemDespesaEVlEvento(BDados, CdPessoaUsuaria, CdFolhaDePagamento)
            ' Only the first row is read. With no row, or with NULL columns, both totals stay 0
            ' and the result is String.Empty.
            If drResultado.Read Then
                If Not drResultado.Item("Vl_ItemDespesa") Is System.DBNull.Value Then VlItemDespesa = CType(drResultado.Item("Vl_ItemDespesa"), Decimal) Else VlItemDespesa = CType(0, System.Decimal)
                If Not drResultado.Item("Vl_Evento") Is System.DBNull.Value Then VlEvento = CType(drResultado.Item("Vl_Evento"), Decimal) Else VlEvento = CType(0, System.Decimal)
            End If
            ' The comparison is exact. Totals of 1500.00 and 1499.99 differ by 0.01, which is
            ' greater than 0, so the message is returned; only identical totals pass.
            If Math.Abs(VlItemDespesa - VlEvento) > 0 Then
                Return "O Valor total dos ItemDespesa é " & VlItemDespesa.ToString & "  e o valor da folha pagamento é " & VlEvento.ToString & " ou seja os valores estão 'Diferentes'"
            Else
                Return String.Empty
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not drResultado Is Nothing Then drResultado.Close()
        End Try
    End Function

    ''' <summary>
    ''' Loads the sheet by user and sheet code, then deletes it on the connection it was given.
    ''' ExcluirFolhaDePagamento calls it only after all dependents are gone.
    ''' </summary>
    Private Sub _ExcluirFolhaDePagamento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFolhaDePagamento As Integer)
        Dim FolhaDePagamento As FolhaDePagamentoBO = New FolhaDePagamentoBO(BDados)
        With FolhaDePagamento
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdFolhaDePagamento = CdFolhaDePagamento
            ._consultar()
            ._excluir()
        End With
    End Sub

    ''' <summary>
    ''' Forwards the status flag to the DAL. SalvarEConcluir passes True, and every edit or removal
    ''' routine passes False.
    ''' </summary>
    Private Sub _atualizarStatusFolhaDePagamentoSql(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer,
               ByVal CdFolhaDePagamento As Integer, ByVal IcStatus As Boolean)
        Dim FolhaDePagamentoDAO As IFolhaDePagamentoDAL = FabricaDeDados.FabricarFolhaDePagamentoDAL()
        FolhaDePagamentoDAO._atualizarStatusFolhaDePagamentoSql(BDados, CdPessoaUsuaria, CdFolhaDePagamento, IcStatus)
    End Sub

    ''' <summary>
    ''' Forwards to the DAL. Callers pass the date UltimoDataDoMes returns for the reference month
    ''' as DtLancamento.
    ''' </summary>
    Private Sub _atualizarFolhaDePagamento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer,
                ByVal CdFolhaDePagamento As Integer, ByVal CdFuncionario As Integer, ByVal DtLancamento As Date)
        Dim FolhaDePagamentoDAO As IFolhaDePagamentoDAL = FabricaDeDados.FabricarFolhaDePagamentoDAL()
        FolhaDePagamentoDAO._atualizarFolhaDePagamento(BDados, CdPessoaUsuaria, CdFolhaDePagamento, CdFuncionario, DtLancamento)
    End Sub

    ''' <summary>
    ''' Forwards to the DAL after an event is saved, so the expense rows tied to the event follow
    ''' its new values.
    ''' </summary>
    Private Sub _atualizarRelacionadosAInclusaoOuAlteracaoDeEventoFolhaDePagamentoFuncionarioDespesa(ByRef BDados As BancoDeDados,
                ByVal CdPessoaUsuaria As Integer,
                ByVal CdFolhaDePagamento As Integer, ByVal CdFuncionario As Integer, ByVal CdEventoFolhaDePagamento As Integer)
        Dim FolhaDePagamentoDAO As IFolhaDePagamentoDAL = FabricaDeDados.FabricarFolhaDePagamentoDAL()
        FolhaDePagamentoDAO._atualizarRelacionadosAInclusaoOuAlteracaoDeEventoFolhaDePagamentoFuncionarioDespesa(BDados, CdPessoaUsuaria,
        CdFolhaDePagamento, CdFuncionario, CdEventoFolhaDePagamento)
    End Sub

    ''' <summary>
    ''' Forwards to the DAL after an event is saved, so the receipt rows tied to the event follow
    ''' its new values.
    ''' </summary>
    Private Sub _atualizarRelacionadosAInclusaoOuAlteracaoDeEventoFolhaDePagamentoFuncionarioRecebimento(ByRef BDados As BancoDeDados,
                ByVal CdPessoaUsuaria As Integer,
                ByVal CdFolhaDePagamento As Integer, ByVal CdFuncionario As Integer, ByVal CdEventoFolhaDePagamento As Integer)
        Dim FolhaDePagamenotDAO As IFolhaDePagamentoDAL = FabricaDeDados.FabricarFolhaDePagamentoDAL
        FolhaDePagamenotDAO._atualizarRelacionadosAInclusaoOuAlteracaoDeEventoFolhaDePagamentoFuncionarioRecebimento(BDados, CdPessoaUsuaria, CdFolhaDePagamento, CdFuncionario, CdEventoFolhaDePagamento)
    End Sub

#Region " Exclusão FolhaDePagamentoFuncionario"
    ''' <summary>
    ''' The first of the three per-event deletions; it forwards the full event key to the DAL.
    ''' </summary>
    Private Sub _excluirEventoFolhaDePagamentoFuncionarioDespesaEContraPartida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer,
                ByVal CdFolhaDePagamento As Integer, ByVal CdFuncionario As Integer, ByVal CdEventoFolhaDePagamento As Integer)
        Dim FolhaDePagamentoDAO As IFolhaDePagamentoDAL = FabricaDeDados.FabricarFolhaDePagamentoDAL
        FolhaDePagamentoDAO._excluirEventoFolhaDePagamentoFuncionarioDespesaEContraPartida(BDados, CdPessoaUsuaria, CdFolhaDePagamento, CdFuncionario, CdEventoFolhaDePagamento)
    End Sub

    ''' <summary>
    ''' The second per-event deletion, removing receipt and receivable records for the same event
    ''' key.
    ''' </summary>
    Private Sub _excluirEventoFolhaDePagamentoFuncionarioRecebimentoEContaAReceber(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer,
                ByVal CdFolhaDePagamento As Integer, ByVal CdFuncionario As Integer, ByVal CdEventoFolhaDePagamento As Integer)
        Dim FolhaDePagamentoDAO As IFolhaDePagamentoDAL = FabricaDeDados.FabricarFolhaDePagamentoDAL
        FolhaDePagamentoDAO._excluirEventoFolhaDePagamentoFuncionarioRecebimentoEContaAReceber(BDados, CdPessoaUsuaria, CdFolhaDePagamento, CdFuncionario, CdEventoFolhaDePagamento)
    End Sub

    ''' <summary>
    ''' The third per-event deletion, removing the cash-difference record for the same event key.
    ''' </summary>
    Private Sub _excluirEventoFolhaDePagamentoFuncionarioDiferencaCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer,
                ByVal CdFolhaDePagamento As Integer, ByVal CdFuncionario As Integer, ByVal CdEventoFolhaDePagamento As Integer)
        Dim FolhaDePagamentoDAO As IFolhaDePagamentoDAL = FabricaDeDados.FabricarFolhaDePagamentoDAL
        FolhaDePagamentoDAO._excluirEventoFolhaDePagamentoFuncionarioDiferencaCaixa(BDados, CdPessoaUsuaria, CdFolhaDePagamento, CdFuncionario, CdEventoFolhaDePagamento)
    End Sub

#End Region

    ''' <summary>
    ''' Returns the DAL's validation text, where an empty string means the change may proceed.
    ''' CdFuncionario defaults to Nothing, which for an Integer is 0, so sheet-wide callers send 0.
    ''' </summary>
    Private Function _validarAlteracaoExclusaoDaContaAPagar(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer,
           ByVal CdFolhaDePagamento As Integer, Optional CdFuncionario As Integer = Nothing) As String
        Dim FolhaDePagamento As IFolhaDePagamentoDAL = FabricaDeDados.FabricarFolhaDePagamentoDAL()
        Return FolhaDePagamento._validarAlteracaoExclusaoDaContaAPagar(BDados, CdPessoaUsuaria, CdFolhaDePagamento, CdFuncionario)
    End Function

    ''' <summary>
    ''' Blocks changes once daily closing has covered a given month. It returns String.Empty when
    ''' allowed and a fixed message otherwise.
    ''' </summary>
    Private Function _validarFechamentoDiario(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtAtual As Date) As String
        Dim FolhaDePagamentoDAO As IFolhaDePagamentoDAL = FabricaDeDados.FabricarFolhaDePagamentoDAL()
        Dim FDUltimaVarredura As Date
        Dim DiaAtual As Date
        _validarFechamentoDiario = String.Empty
        ' The last closing date comes from FechamentoDiarioBP, built on this BP's connection and
        ' user.
        FDUltimaVarredura = _fechamentoDiarioBP._obterDataDoUltimoFechamentoGerencial(CdPessoaUsuaria)
        ' The limit is the date UltimoDataDoMes derives from DtAtual, not DtAtual itself, so any
        ' date within a month is tested against the same limit.
        DiaAtual = BriviLio.Valor.Comum.PrimeiroUltimoDiaDoMes.ObterPrimeiroDiaDoMes.UltimoDataDoMes(DtAtual)
        ' The test is inclusive. If the last closing equals the limit the result is the message,
        ' and if it is one day earlier the result stays String.Empty.
        If FDUltimaVarredura >= DiaAtual Then _validarFechamentoDiario = "Não e permitido alterar o registro 'Já foi feito o fechamento diario do ultimo dia do mês'"
    End Function

    ''' <summary>
    ''' Forwards to the DAL the removal of an employee's voucher and payable records for this sheet.
    ''' ExcluirFolhaDePagamento calls it once per employee before deleting the sheet.
    ''' </summary>
    Private Sub _excluriFolhaDePagamentoFuncionarioValeEContaAPagar(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer,
                ByVal CdFolhaDePagamento As Integer, ByVal CdFuncionario As Integer)
        Dim FolhaDePagamentoDAO As IFolhaDePagamentoDAL = FabricaDeDados.FabricarFolhaDePagamentoDAL()
        FolhaDePagamentoDAO._excluriFolhaDePagamentoFuncionarioValeEContaAPagar(BDados, CdPessoaUsuaria, CdFolhaDePagamento, CdFuncionario)
    End Sub

End Class
