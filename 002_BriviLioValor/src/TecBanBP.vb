' Business layer for TecBan records. Each public method first checks the user's permission, then
' either asks the TecBan data-access object from FabricaDeDados for a data reader or hands the
' write to each TecBanBO, and it maps reader rows into TecBanBO objects. Every instance holds one
' BancoDeDados, either built for a module or passed in, and that object is given to every TecBanBO
' it creates or writes. Public methods open the connection, run _acessoPermitido, do their work
' and close the connection in Finally; the Friend _consultar and _obter skip the open and close.
' Salvar and Excluir reopen the connection inside a new TransactionScope, so a batch is committed
' only as a whole.
Option Explicit On
Option Strict On

Imports System
Imports System.Collections.Generic
Imports System.Transactions

Imports BriviLio.Valor.Comum


Public Class TecBanBP

    ''' <summary>
    ''' Database handle used for the permission lookup and the DAL queries, and passed to each
    ''' TecBanBO through its constructor or DefinirBDados; only the constructors set it.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User identity given to Contexto._obterUsuario on every permission check; it is kept as
    ''' received and only the constructors set it.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    Public Sub New()

        ' Always throws, so an instance can only be built with a module and a user.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TecBanBP sem informar o módulo do Sistema")

    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the chosen module, always with an empty second argument; the
    ''' eleven listed cases differ only in the module they pass on.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)

        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.CMC7
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CMC7, String.Empty)
            Case Enumerador.ModuloSistema.CTe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CTe, String.Empty)
            Case Enumerador.ModuloSistema.GestaoChamados
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.GestaoChamados, String.Empty)
            Case Enumerador.ModuloSistema.NFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFe, String.Empty)
            Case Enumerador.ModuloSistema.OFx
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.OFx, String.Empty)
            Case Enumerador.ModuloSistema.MDFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.MDFe, String.Empty)
            Case Enumerador.ModuloSistema.ValorClienteAPI
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorClienteAPI, String.Empty)
            Case Enumerador.ModuloSistema.APIBriviLio
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.APIBriviLio, String.Empty)
            Case Enumerador.ModuloSistema.ValorConsultaApi
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorConsultaApi, String.Empty)
            Case Enumerador.ModuloSistema.ValorCobote
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorCobote, String.Empty)
            Case Enumerador.ModuloSistema.ParmRio
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ParmRio, String.Empty)
        End Select

        _usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Friend constructor that takes a BancoDeDados the caller already holds instead of building
    ''' one from a module.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Exposes the same BancoDeDados the methods of this class open, close and pass on to each
    ''' TecBanBO.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoTecBan(ByVal DsAndamento As String)

    ''' <summary>
    ''' Returns every row the DAL's _consultar yields as a TecBanBO. The optional filters default to
    ''' 0 and an empty string and reach the DAL unchanged, so the DAL decides what those defaults
    ''' match. A query with no rows gives an empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional CdPessoaUsuaria As Integer = 0,
                                Optional DsTipoOperacao As String = "",
                                Optional NoIdentificacao As Integer = 0) As List(Of TecBanBO)

        Dim TecBanDAL As ITecBanDAL
        TecBanDAL = FabricaDeDados.FabricarTecBanDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim TecBanBOColecao As New List(Of TecBanBO)

        Try

            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader is read to the end inside the Try, so every row is mapped before the
            ' Finally closes anything.
            dr = TecBanDAL._consultar(BDados, CdPessoaUsuaria, DsTipoOperacao, NoIdentificacao)

            While dr.Read()
                ' Each row gets its own TecBanBO bound to the same BDados, so later saves from the
                ' returned objects go through this instance's database.
                Dim TecBanBO As New TecBanBO(BDados)
                With TecBanBO
                    ' NULL columns map to a default instead of Nothing: 0 for numbers,
                    ' String.Empty for text, Date.MinValue for dates and times, and False for the
                    ' flag. A row with Dt_PreDatado NULL and Qt_Parcelas 3 yields DtPreDatado =
                    ' Date.MinValue and QtParcelas = 3, so callers test dates against
                    ' Date.MinValue.
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0
                    If dr("Ds_Status") IsNot DBNull.Value Then .DsStatus = CType(dr("Ds_Status"), String) Else .DsStatus = String.Empty
                    If dr("Ds_TipoOperacao") IsNot DBNull.Value Then .DsTipoOperacao = CType(dr("Ds_TipoOperacao"), String) Else .DsTipoOperacao = String.Empty
                    If dr("Dt_PreDatado") IsNot DBNull.Value Then .DtPreDatado = CType(dr("Dt_PreDatado"), DateTime) Else .DtPreDatado = Date.MinValue
                    If dr("Dt_Transacao") IsNot DBNull.Value Then .DtTransacao = CType(dr("Dt_Transacao"), DateTime) Else .DtTransacao = Date.MinValue
                    If dr("Hr_TransacaoHost") IsNot DBNull.Value Then .HrTransacaoHost = CType(dr("Hr_TransacaoHost"), DateTime) Else .HrTransacaoHost = Date.MinValue
                    If dr("Hr_TransacaoLocal") IsNot DBNull.Value Then .HrTransacaoLocal = CType(dr("Hr_TransacaoLocal"), DateTime) Else .HrTransacaoLocal = Date.MinValue
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
                    If dr("Nm_Rede") IsNot DBNull.Value Then .NmRede = CType(dr("Nm_Rede"), String) Else .NmRede = String.Empty
                    If dr("No_Autorizacao") IsNot DBNull.Value Then .NoAutorizacao = CType(dr("No_Autorizacao"), Integer) Else .NoAutorizacao = 0
                    If dr("No_Identificacao") IsNot DBNull.Value Then .NoIdentificacao = CType(dr("No_Identificacao"), Integer) Else .NoIdentificacao = 0
                    If dr("No_Lote") IsNot DBNull.Value Then .NoLote = CType(dr("No_Lote"), Integer) Else .NoLote = 0
                    If dr("No_Recebimento") IsNot DBNull.Value Then .NoRecebimento = CType(dr("No_Recebimento"), Integer) Else .NoRecebimento = 0
                    ' No_TipoParcelamento, No_TipoTransacao and Qt_Parcelas are converted to Byte,
                    ' so a stored value outside 0 to 255 makes CType throw an OverflowException
                    ' and ends the whole query.
                    If dr("No_TipoParcelamento") IsNot DBNull.Value Then .NoTipoParcelamento = CType(dr("No_TipoParcelamento"), Byte) Else .NoTipoParcelamento = 0
                    If dr("No_TipoTransacao") IsNot DBNull.Value Then .NoTipoTransacao = CType(dr("No_TipoTransacao"), Byte) Else .NoTipoTransacao = 0
                    If dr("No_Transacao") IsNot DBNull.Value Then .NoTransacao = CType(dr("No_Transacao"), String) Else .NoTransacao = String.Empty
                    If dr("Qt_Parcelas") IsNot DBNull.Value Then .QtParcelas = CType(dr("Qt_Parcelas"), Byte) Else .QtParcelas = 0
                    If dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(dr("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With

                TecBanBOColecao.Add(TecBanBO)

            End While

        Catch ex As Exception

            ' Rethrows the failure to the caller after the Finally runs; no partial list is
            ' returned.
            Throw ex

        Finally

            ' Runs on success and failure alike: it closes the connection and then the reader, if
            ' the DAL returned one.
            BDados.FecharConexao()

            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try

        ' Reached only when reading finished without an exception.
        Return TecBanBOColecao

    End Function

    ''' <summary>
    ''' Looks up one TecBan record by the three key values and returns Nothing when the reader has
    ''' no row; if the reader has several rows, only the first is mapped.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Integer) As TecBanBO

        ' Refuses the call only when all three keys are empty: (0, "", 0) throws, while (0, "", 5)
        ' goes on to the DAL with just NoIdentificacao set. And evaluates all three comparisons,
        ' which has no side effect here.
        If CdPessoaUsuaria = 0 And DsTipoOperacao = String.Empty And NoIdentificacao = 0 Then
            Throw New Exception("Erro na consulta da TecBan, não foi informado o código para pesquisa")
        End If

        Dim TecBanDAL As ITecBanDAL
        TecBanDAL = FabricaDeDados.FabricarTecBanDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim TecBanBO As TecBanBO = Nothing

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = TecBanDAL._obter(BDados, CdPessoaUsuaria, DsTipoOperacao, NoIdentificacao)

            ' A single Read means at most one row becomes a TecBanBO; any further rows are left
            ' unread when the reader is closed.
            If dr.Read() Then
                TecBanBO = New TecBanBO(BDados)
                With TecBanBO
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0
                    If dr("Ds_Status") IsNot DBNull.Value Then .DsStatus = CType(dr("Ds_Status"), String) Else .DsStatus = String.Empty
                    If dr("Ds_TipoOperacao") IsNot DBNull.Value Then .DsTipoOperacao = CType(dr("Ds_TipoOperacao"), String) Else .DsTipoOperacao = String.Empty
                    If dr("Dt_PreDatado") IsNot DBNull.Value Then .DtPreDatado = CType(dr("Dt_PreDatado"), DateTime) Else .DtPreDatado = Date.MinValue
                    If dr("Dt_Transacao") IsNot DBNull.Value Then .DtTransacao = CType(dr("Dt_Transacao"), DateTime) Else .DtTransacao = Date.MinValue
                    If dr("Hr_TransacaoHost") IsNot DBNull.Value Then .HrTransacaoHost = CType(dr("Hr_TransacaoHost"), DateTime) Else .HrTransacaoHost = Date.MinValue
                    If dr("Hr_TransacaoLocal") IsNot DBNull.Value Then .HrTransacaoLocal = CType(dr("Hr_TransacaoLocal"), DateTime) Else .HrTransacaoLocal = Date.MinValue
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
                    If dr("Nm_Rede") IsNot DBNull.Value Then .NmRede = CType(dr("Nm_Rede"), String) Else .NmRede = String.Empty
                    If dr("No_Autorizacao") IsNot DBNull.Value Then .NoAutorizacao = CType(dr("No_Autorizacao"), Integer) Else .NoAutorizacao = 0
                    If dr("No_Identificacao") IsNot DBNull.Value Then .NoIdentificacao = CType(dr("No_Identificacao"), Integer) Else .NoIdentificacao = 0
                    If dr("No_Lote") IsNot DBNull.Value Then .NoLote = CType(dr("No_Lote"), Integer) Else .NoLote = 0
                    If dr("No_Recebimento") IsNot DBNull.Value Then .NoRecebimento = CType(dr("No_Recebimento"), Integer) Else .NoRecebimento = 0
                    If dr("No_TipoParcelamento") IsNot DBNull.Value Then .NoTipoParcelamento = CType(dr("No_TipoParcelamento"), Byte) Else .NoTipoParcelamento = 0
                    If dr("No_TipoTransacao") IsNot DBNull.Value Then .NoTipoTransacao = CType(dr("No_TipoTransacao"), Byte) Else .NoTipoTransacao = 0
                    If dr("No_Transacao") IsNot DBNull.Value Then .NoTransacao = CType(dr("No_Transacao"), String) Else .NoTransacao = String.Empty
                    If dr("Qt_Parcelas") IsNot DBNull.Value Then .QtParcelas = CType(dr("Qt_Parcelas"), Byte) Else .QtParcelas = 0
                    If dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(dr("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
            End If

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try

        ' Nothing when no row matched, otherwise the object mapped from the first row.
        Return TecBanBO

    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes BDados and leaves the connection
    ''' state to the caller; only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional CdPessoaUsuaria As Integer = 0, Optional DsTipoOperacao As String = "", Optional NoIdentificacao As Integer = 0) As List(Of TecBanBO)

        Dim TecBanDAL As ITecBanDAL
        TecBanDAL = FabricaDeDados.FabricarTecBanDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim TecBanBOColecao As New List(Of TecBanBO)

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = TecBanDAL._consultar(BDados, CdPessoaUsuaria, DsTipoOperacao, NoIdentificacao)

            While dr.Read()
                Dim TecBanBO As New TecBanBO(BDados)
                With TecBanBO
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0
                    If dr("Ds_Status") IsNot DBNull.Value Then .DsStatus = CType(dr("Ds_Status"), String) Else .DsStatus = String.Empty
                    If dr("Ds_TipoOperacao") IsNot DBNull.Value Then .DsTipoOperacao = CType(dr("Ds_TipoOperacao"), String) Else .DsTipoOperacao = String.Empty
                    If dr("Dt_PreDatado") IsNot DBNull.Value Then .DtPreDatado = CType(dr("Dt_PreDatado"), DateTime) Else .DtPreDatado = Date.MinValue
                    If dr("Dt_Transacao") IsNot DBNull.Value Then .DtTransacao = CType(dr("Dt_Transacao"), DateTime) Else .DtTransacao = Date.MinValue
                    If dr("Hr_TransacaoHost") IsNot DBNull.Value Then .HrTransacaoHost = CType(dr("Hr_TransacaoHost"), DateTime) Else .HrTransacaoHost = Date.MinValue
                    If dr("Hr_TransacaoLocal") IsNot DBNull.Value Then .HrTransacaoLocal = CType(dr("Hr_TransacaoLocal"), DateTime) Else .HrTransacaoLocal = Date.MinValue
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
                    If dr("Nm_Rede") IsNot DBNull.Value Then .NmRede = CType(dr("Nm_Rede"), String) Else .NmRede = String.Empty
                    If dr("No_Autorizacao") IsNot DBNull.Value Then .NoAutorizacao = CType(dr("No_Autorizacao"), Integer) Else .NoAutorizacao = 0
                    If dr("No_Identificacao") IsNot DBNull.Value Then .NoIdentificacao = CType(dr("No_Identificacao"), Integer) Else .NoIdentificacao = 0
                    If dr("No_Lote") IsNot DBNull.Value Then .NoLote = CType(dr("No_Lote"), Integer) Else .NoLote = 0
                    If dr("No_Recebimento") IsNot DBNull.Value Then .NoRecebimento = CType(dr("No_Recebimento"), Integer) Else .NoRecebimento = 0
                    If dr("No_TipoParcelamento") IsNot DBNull.Value Then .NoTipoParcelamento = CType(dr("No_TipoParcelamento"), Byte) Else .NoTipoParcelamento = 0
                    If dr("No_TipoTransacao") IsNot DBNull.Value Then .NoTipoTransacao = CType(dr("No_TipoTransacao"), Byte) Else .NoTipoTransacao = 0
                    If dr("No_Transacao") IsNot DBNull.Value Then .NoTransacao = CType(dr("No_Transacao"), String) Else .NoTransacao = String.Empty
                    If dr("Qt_Parcelas") IsNot DBNull.Value Then .QtParcelas = CType(dr("Qt_Parcelas"), Byte) Else .QtParcelas = 0
                    If dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(dr("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With

                TecBanBOColecao.Add(TecBanBO)

            End While

        Catch ex As Exception

            Throw ex

        Finally

            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try

        Return TecBanBOColecao

    End Function

    ''' <summary>
    ''' Mirrors Obter, including the all-empty key check and Nothing when there is no row, without
    ''' opening or closing BDados.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Integer) As TecBanBO

        If CdPessoaUsuaria = 0 And DsTipoOperacao = String.Empty And NoIdentificacao = 0 Then
            Throw New Exception("Erro na consulta da TecBan, não foi informado o código para pesquisa")
        End If

        Dim TecBanDAL As ITecBanDAL
        TecBanDAL = FabricaDeDados.FabricarTecBanDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim TecBanBO As TecBanBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = TecBanDAL._obter(BDados, CdPessoaUsuaria, DsTipoOperacao, NoIdentificacao)

            If dr.Read() Then
                TecBanBO = New TecBanBO(BDados)
                With TecBanBO
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0
                    If dr("Ds_Status") IsNot DBNull.Value Then .DsStatus = CType(dr("Ds_Status"), String) Else .DsStatus = String.Empty
                    If dr("Ds_TipoOperacao") IsNot DBNull.Value Then .DsTipoOperacao = CType(dr("Ds_TipoOperacao"), String) Else .DsTipoOperacao = String.Empty
                    If dr("Dt_PreDatado") IsNot DBNull.Value Then .DtPreDatado = CType(dr("Dt_PreDatado"), DateTime) Else .DtPreDatado = Date.MinValue
                    If dr("Dt_Transacao") IsNot DBNull.Value Then .DtTransacao = CType(dr("Dt_Transacao"), DateTime) Else .DtTransacao = Date.MinValue
                    If dr("Hr_TransacaoHost") IsNot DBNull.Value Then .HrTransacaoHost = CType(dr("Hr_TransacaoHost"), DateTime) Else .HrTransacaoHost = Date.MinValue
                    If dr("Hr_TransacaoLocal") IsNot DBNull.Value Then .HrTransacaoLocal = CType(dr("Hr_TransacaoLocal"), DateTime) Else .HrTransacaoLocal = Date.MinValue
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
                    If dr("Nm_Rede") IsNot DBNull.Value Then .NmRede = CType(dr("Nm_Rede"), String) Else .NmRede = String.Empty
                    If dr("No_Autorizacao") IsNot DBNull.Value Then .NoAutorizacao = CType(dr("No_Autorizacao"), Integer) Else .NoAutorizacao = 0
                    If dr("No_Identificacao") IsNot DBNull.Value Then .NoIdentificacao = CType(dr("No_Identificacao"), Integer) Else .NoIdentificacao = 0
                    If dr("No_Lote") IsNot DBNull.Value Then .NoLote = CType(dr("No_Lote"), Integer) Else .NoLote = 0
                    If dr("No_Recebimento") IsNot DBNull.Value Then .NoRecebimento = CType(dr("No_Recebimento"), Integer) Else .NoRecebimento = 0
                    If dr("No_TipoParcelamento") IsNot DBNull.Value Then .NoTipoParcelamento = CType(dr("No_TipoParcelamento"), Byte) Else .NoTipoParcelamento = 0
                    If dr("No_TipoTransacao") IsNot DBNull.Value Then .NoTipoTransacao = CType(dr("No_TipoTransacao"), Byte) Else .NoTipoTransacao = 0
                    If dr("No_Transacao") IsNot DBNull.Value Then .NoTransacao = CType(dr("No_Transacao"), String) Else .NoTransacao = String.Empty
                    If dr("Qt_Parcelas") IsNot DBNull.Value Then .QtParcelas = CType(dr("Qt_Parcelas"), Byte) Else .QtParcelas = 0
                    If dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(dr("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
            End If

        Catch ex As Exception

            Throw ex

        Finally

            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try

        Return TecBanBO

    End Function

    ''' <summary>
    ''' Saves, in one new transaction, each object in the list whose FoiAtualizado returns True;
    ''' unchanged objects are skipped and are not rebound to this BDados. An empty list opens and
    ''' completes a scope that writes nothing.
    ''' </summary>
    Public Sub Salvar(ByRef TecBanBO As List(Of TecBanBO))

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection used for the permission check is closed before the TransactionScope
            ' starts and reopened inside it, so the writes run on a connection opened under the
            ' new ambient transaction.
            BDados.FecharConexao()

            ' RequiresNew starts a transaction of its own even when the caller already has one, so
            ' this batch commits or rolls back independently of the caller's transaction.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each obj As TecBanBO In TecBanBO
                    If obj.FoiAtualizado() Then
                        ' The object is rebound to this BDados before _salvar, so it writes
                        ' through the connection opened inside the scope.
                        obj.DefinirBDados(BDados)
                        obj._salvar()
                    End If
                Next

                ' Reached only if every _salvar succeeded; an exception skips it, and disposing
                ' the scope then rolls back all saves made in the loop.
                scope.Complete() 'commit transaction

            End Using

        Catch ex As Exception

            Throw ex

        Finally

            ' Closes the connection after the scope has been disposed, also when the permission
            ' check or a save threw.
            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Single-object Salvar always calls _salvar, without the FoiAtualizado test of the list
    ''' overload, inside its own new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef TecBanBO As TecBanBO)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                TecBanBO.DefinirBDados(BDados)
                TecBanBO._salvar()

                scope.Complete() 'commit transaction

            End Using

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Returns a new TecBanBO bound to BDados after an Alterar permission check. The connection is
    ''' opened just for that check, and the Finally closes it after the return value is built.
    ''' </summary>
    Public Function Novo() As TecBanBO

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New TecBanBO(BDados)

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Function

    ''' <summary>
    ''' Inserts one record and returns whatever _incluir returns. Unlike Salvar and Excluir, no
    ''' TransactionScope is opened here, so the insert runs on the plain connection.
    ''' </summary>
    Public Function Incluir(ByRef TecBan As TecBanBO) As Integer

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            TecBan.DefinirBDados(BDados)

            ' The return value is evaluated before the Finally runs, so the connection is still
            ' open during _incluir and is closed right after.
            Return TecBan._incluir()

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Function

    ''' <summary>
    ''' Updates one record through _alterar after an Alterar check, also without a TransactionScope;
    ''' the object is first rebound to this BDados.
    ''' </summary>
    Public Sub Alterar(ByRef TecBan As TecBanBO)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            TecBan.DefinirBDados(BDados)

            TecBan._alterar()

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Deletes every object in the list, with no FoiAtualizado filter, in one new transaction:
    ''' either all deletions are committed or, if any _excluir throws, none are.
    ''' </summary>
    Public Sub Excluir(ByRef TecBanBO As List(Of TecBanBO), Optional IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            ' Same close, new scope and reopen sequence as Salvar, so the deletions run on a
            ' connection opened under the new transaction.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each obj As TecBanBO In TecBanBO
                    obj.DefinirBDados(BDados)
                    obj._excluir()
                Next

                ' Commit point for the batch; a failure earlier leaves it unreached, and the scope
                ' rolls back.
                scope.Complete() 'commit transaction

            End Using

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Single-object delete with the same close, new scope, reopen and commit sequence as the list
    ''' overload.
    ''' </summary>
    Public Sub Excluir(ByRef TecBanBO As TecBanBO, Optional IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                TecBanBO.DefinirBDados(BDados)

                TecBanBO._excluir()

                scope.Complete() 'commit transaction

            End Using

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Maps an action name to a permission: each of the five names handled below gives True, and
    ''' any other name throws ErroGenericoException with that name in the message rather than
    ''' returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim Permitido As Boolean = False

        ' The user is loaded through Contexto with the stored usuarioVO and BDados before the name
        ' is examined; in the public methods this runs on the connection opened just before the
        ' call.
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo

            Case "Consultar"
                Permitido = True

            Case "Incluir"
                Permitido = True

            Case "Alterar"
                Permitido = True

            Case "Excluir"
                Permitido = True

            ' Names are matched exactly as spelled here, so a caller passing any other spelling
            ' falls to Case Else and gets an exception.
            Case "Impremir"
                Permitido = True

            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return Permitido

    End Function

End Class
