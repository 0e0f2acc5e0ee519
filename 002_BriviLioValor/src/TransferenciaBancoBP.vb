' Handles bank transfers between two accounts. Each transfer record links an outgoing entry on the
' origin account to an incoming entry on the destination account, and this class reads, saves and
' deletes these records through one shared BancoDeDados. Reads go through a data-access object
' built by FabricaDeDados, and each row is copied column by column into TransferenciaBancoBO
' objects bound to that same BancoDeDados. Public methods open the connection and run
' _acessoPermitido. They then either act directly or reopen the connection inside a new
' TransactionScope, so that multi-step writes commit or roll back together. The Friend _consultar
' and _obter leave the connection to their caller, and statement lines in OFX format can be turned
' into reconciled transfer pairs.
Imports System.Transactions
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

Public Class TransferenciaBancoBP

    ''' <summary>
    ''' Database handle shared with every business object this class creates, saves or deletes. It
    ''' is chosen by module in the public constructor or handed in by the Friend constructor.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to Contexto._obterUsuario on each permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' Always throws, so an instance can only be built with a module, or an existing BancoDeDados,
    ''' and a user.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TransferenciaBancoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the given module with an empty second argument. A module value
    ''' that is not listed in the Select leaves _BDados as Nothing, and every later call that
    ''' touches BDados would then fail.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case ModuloSistema.AgenciaDigital : _BDados = New BancoDeDados(ModuloSistema.AgenciaDigital, "")
            Case ModuloSistema.BackOffice : _BDados = New BancoDeDados(ModuloSistema.BackOffice, "")
            Case ModuloSistema.Criacao : _BDados = New BancoDeDados(ModuloSistema.Criacao, "")
            Case ModuloSistema.DataCenter : _BDados = New BancoDeDados(ModuloSistema.DataCenter, "")
            Case ModuloSistema.Transporte : _BDados = New BancoDeDados(ModuloSistema.Transporte, "")
            Case ModuloSistema.VCB : _BDados = New BancoDeDados(ModuloSistema.VCB, "")
            Case ModuloSistema.CTe : _BDados = New BancoDeDados(ModuloSistema.CTe, "")
            Case ModuloSistema.ECF : _BDados = New BancoDeDados(ModuloSistema.ECF, "")
            Case ModuloSistema.MDFe : _BDados = New BancoDeDados(ModuloSistema.MDFe, "")
            Case ModuloSistema.NFPaulista : _BDados = New BancoDeDados(ModuloSistema.NFPaulista, "")
            Case ModuloSistema.PAF : _BDados = New BancoDeDados(ModuloSistema.PAF, "")
        End Select
        ' The user is stored for every module, including one that left _BDados unset.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados supplied from inside the same assembly, so work done here shares that
    ''' object's connection and any transaction already running on it.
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
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoTransferenciaBanco(ByVal DsAndamento As String)

    ''' <summary>
    '''  Consulta as TransferenciaBanco cadastradas passando os parametros de pesquisa, este retornara um DataReader.
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Parametro de pesquisa</param>
    ''' <param name="CdTransferenciaBanco">Parametro de pesquisa</param>
    ''' <param name="DtTransferenciaBancoInicial">Parametro de pesquisa</param>
    ''' <param name="DtTransferenciaBancoFinal">Parametro de pesquisa</param>
    ''' <param name="NoLanCcBancariaDestino">Parametro de pesquisa</param>
    ''' <param name="NoLanCcBancariaOrigem">Parametro de pesquisa</param>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal CdTransferenciaBanco As Integer = Nothing, Optional ByVal DtTransferenciaBancoInicial As Date = Nothing, Optional ByVal DtTransferenciaBancoFinal As Date = Nothing, Optional ByVal NoLanCcBancariaDestino As Integer = Nothing, Optional ByVal NoLanCcBancariaOrigem As Integer = Nothing) As List(Of TransferenciaBancoBO)

        ' Integer filters that are left out arrive as 0, and dates that are left out arrive as the
        ' default Date value. They are passed through to the DAL exactly as received.
        Dim TransferenciaBancoDAL As ITransferenciaBancoDAL = FabricaDeDados.FabricarTransferenciaBancoDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim lstTransferenciaBanco As New List(Of TransferenciaBancoBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dr = TransferenciaBancoDAL._consultar(BDados, CdPessoaUsuaria, CdTransferenciaBanco, DtTransferenciaBancoInicial, DtTransferenciaBancoFinal, NoLanCcBancariaDestino, NoLanCcBancariaOrigem)
            ' Only the list-level columns are mapped here. Value, history, bank, agency, account
            ' and reconciliation fields stay unset on each item, so Obter is needed for the full
            ' record.
            While dr.Read
                Dim TransferenciaBancoBO As New TransferenciaBancoBO(BDados)
                With TransferenciaBancoBO
                    ' Each null column falls back to Nothing, which for these properties is 0, the
                    ' default date or False. The checksum falls back to 0.
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If dr("Cd_TransferenciaBanco") IsNot DBNull.Value Then
                        .CdTransferenciaBanco = dr.Item("Cd_TransferenciaBanco")
                    Else
                        .CdTransferenciaBanco = Nothing
                    End If
                    If dr("Dt_TransferenciaBanco") IsNot DBNull.Value Then
                        .DtTransferenciaBanco = dr.Item("Dt_TransferenciaBanco")
                    Else
                        .DtTransferenciaBanco = Nothing
                    End If
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dr.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If dr("No_LanCcBancariaDestino") IsNot DBNull.Value Then
                        .NoLanCcBancariaDestino = dr.Item("No_LanCcBancariaDestino")
                    Else
                        .NoLanCcBancariaDestino = Nothing
                    End If
                    If dr("No_LanCcBancariaOrigem") IsNot DBNull.Value Then
                        .NoLanCcBancariaOrigem = dr.Item("No_LanCcBancariaOrigem")
                    Else
                        .NoLanCcBancariaOrigem = Nothing
                    End If
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' Each row produces a new object bound to BDados, ready for later saves through
                ' DefinirBDados.
                lstTransferenciaBanco.Add(TransferenciaBancoBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection is closed even when the permission
            ' check or the read throws. dr is still Nothing if the exception came before the DAL
            ' call, hence the check.
            BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
        ' A query with no matching rows returns an empty list, not Nothing.
        Return lstTransferenciaBanco

    End Function ' ReadAll

    ''' <summary>
    ''' Returns the complete transfer, including value, history and both bank accounts, or Nothing
    ''' when the reader yields no row. Only the first row is read.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaBanco As Integer) As TransferenciaBancoBO

        ' Both codes are Integer, so Nothing compares as 0 and the check throws only when both are
        ' 0. For example, (0, 15) passes and reaches the DAL with a user code of 0.
        If CdPessoaUsuaria = Nothing And CdTransferenciaBanco = Nothing Then
            Throw New Exception("Erro na consulta da TransferenciaBanco, não foi informado o código para pesquisa")
        End If

        Dim TransferenciaBancoDAL As ITransferenciaBancoDAL = FabricaDeDados.FabricarTransferenciaBancoDAL
        Dim dr As Common.DbDataReader
        Dim TransferenciaBancoBO As TransferenciaBancoBO = Nothing

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' The connection opened above is shared by the permission check and this read.
            dr = TransferenciaBancoDAL._obter(BDados, CdPessoaUsuaria, CdTransferenciaBanco)

            If dr.Read Then
                TransferenciaBancoBO = New TransferenciaBancoBO(BDados)
                With TransferenciaBancoBO
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If dr("Cd_TransferenciaBanco") IsNot DBNull.Value Then
                        .CdTransferenciaBanco = dr.Item("Cd_TransferenciaBanco")
                    Else
                        .CdTransferenciaBanco = Nothing
                    End If
                    If dr("Dt_TransferenciaBanco") IsNot DBNull.Value Then
                        .DtTransferenciaBanco = dr.Item("Dt_TransferenciaBanco")
                    Else
                        .DtTransferenciaBanco = Nothing
                    End If
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dr.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If dr("No_LanCcBancariaDestino") IsNot DBNull.Value Then
                        .NoLanCcBancariaDestino = dr.Item("No_LanCcBancariaDestino")
                    Else
                        .NoLanCcBancariaDestino = Nothing
                    End If
                    If dr("No_LanCcBancariaOrigem") IsNot DBNull.Value Then
                        .NoLanCcBancariaOrigem = dr.Item("No_LanCcBancariaOrigem")
                    Else
                        .NoLanCcBancariaOrigem = Nothing
                    End If
                    ' These columns are mapped only by Obter. The string columns history and
                    ' account numbers fall back to String.Empty rather than Nothing.
                    If dr("Vl_Lancamento") IsNot DBNull.Value Then
                        .VlLancamento = dr.Item("Vl_Lancamento")
                    Else
                        .VlLancamento = Nothing
                    End If
                    If dr("Ds_Historico") IsNot DBNull.Value Then
                        .DsHistorico = dr.Item("Ds_Historico")
                    Else
                        .DsHistorico = String.Empty
                    End If
                    If dr("Ic_ConciliadoOrigem") IsNot DBNull.Value Then
                        .IcConciliadoOrigem = dr.Item("Ic_ConciliadoOrigem")
                    Else
                        .IcConciliadoOrigem = Nothing
                    End If
                    If dr("Ic_ConciliadoDestino") IsNot DBNull.Value Then
                        .IcConciliadoDestino = dr.Item("Ic_ConciliadoDestino")
                    Else
                        .IcConciliadoDestino = Nothing
                    End If
                    If dr("Cd_BancoOrigem") IsNot DBNull.Value Then
                        .CdBancoOrigem = dr.Item("Cd_BancoOrigem")
                    Else
                        .CdBancoOrigem = Nothing
                    End If
                    If dr("Cd_AgenciaOrigem") IsNot DBNull.Value Then
                        .CdAgenciaOrigem = dr.Item("Cd_AgenciaOrigem")
                    Else
                        .CdAgenciaOrigem = Nothing
                    End If
                    If dr("Cd_ContaOrigem") IsNot DBNull.Value Then
                        .CdContaOrigem = dr.Item("Cd_ContaOrigem")
                    Else
                        .CdContaOrigem = String.Empty
                    End If
                    If dr("Cd_BancoDestino") IsNot DBNull.Value Then
                        .CdBancoDestino = dr.Item("Cd_BancoDestino")
                    Else
                        .CdBancoDestino = Nothing
                    End If
                    If dr("Cd_AgenciaDestino") IsNot DBNull.Value Then
                        .CdAgenciaDestino = dr.Item("Cd_AgenciaDestino")
                    Else
                        .CdAgenciaDestino = Nothing
                    End If
                    If dr("Cd_ContaDestino") IsNot DBNull.Value Then
                        .CdContaDestino = dr.Item("Cd_ContaDestino")
                    Else
                        .CdContaDestino = String.Empty
                    End If
                    ' The checksum falls back to 0, as it does in every mapping in this class.
                    If dr("No_CheckSum") IsNot DBNull.Value Then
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
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
        ' Stays Nothing when no row matched, so callers must check before use.
        Return TransferenciaBancoBO

    End Function ' Read

#Region " Run on Transaction "

#Region " Metodos para uso interno do objeto, executam sem controle de transacao "

    ''' <summary>
    ''' Same query and mapping as Consultar, but without opening or closing BDados. It can therefore
    ''' run on a connection a caller has already opened inside its own TransactionScope, and that
    ''' caller must open the connection first.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal CdTransferenciaBanco As Integer = Nothing, Optional ByVal DtTransferenciaBancoInicial As Date = Nothing, Optional ByVal DtTransferenciaBancoFinal As Date = Nothing, Optional ByVal NoLanCcBancariaDestino As Integer = Nothing, Optional ByVal NoLanCcBancariaOrigem As Integer = Nothing) As List(Of TransferenciaBancoBO)
        Dim TransferenciaBancoDAL As ITransferenciaBancoDAL = FabricaDeDados.FabricarTransferenciaBancoDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim lstTransferenciaBanco As New List(Of TransferenciaBancoBO)

        Try
            ' The permission check still runs, which needs the caller's connection to be open
            ' already.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dr = TransferenciaBancoDAL._consultar(BDados, CdPessoaUsuaria, CdTransferenciaBanco, DtTransferenciaBancoInicial, DtTransferenciaBancoFinal, NoLanCcBancariaDestino, NoLanCcBancariaOrigem)
            While dr.Read
                Dim TransferenciaBancoBO As New TransferenciaBancoBO(BDados)
                With TransferenciaBancoBO
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If dr("Cd_TransferenciaBanco") IsNot DBNull.Value Then
                        .CdTransferenciaBanco = dr.Item("Cd_TransferenciaBanco")
                    Else
                        .CdTransferenciaBanco = Nothing
                    End If
                    If dr("Dt_TransferenciaBanco") IsNot DBNull.Value Then
                        .DtTransferenciaBanco = dr.Item("Dt_TransferenciaBanco")
                    Else
                        .DtTransferenciaBanco = Nothing
                    End If
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dr.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If dr("No_LanCcBancariaDestino") IsNot DBNull.Value Then
                        .NoLanCcBancariaDestino = dr.Item("No_LanCcBancariaDestino")
                    Else
                        .NoLanCcBancariaDestino = Nothing
                    End If
                    If dr("No_LanCcBancariaOrigem") IsNot DBNull.Value Then
                        .NoLanCcBancariaOrigem = dr.Item("No_LanCcBancariaOrigem")
                    Else
                        .NoLanCcBancariaOrigem = Nothing
                    End If
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                lstTransferenciaBanco.Add(TransferenciaBancoBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed, and the connection stays open for the caller's remaining
            ' work.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
        Return lstTransferenciaBanco

    End Function ' ReadAll

    ''' <summary>
    ''' Variant of Obter for callers that own the connection. It keeps the same zero check and
    ''' permission check, but maps only the columns Consultar maps, so value, history and account
    ''' fields stay unset.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaBanco As Integer) As TransferenciaBancoBO

        If CdPessoaUsuaria = Nothing And CdTransferenciaBanco = Nothing Then
            Throw New Exception("Erro na consulta da TransferenciaBanco, não foi informado o código para pesquisa")
        End If

        Dim TransferenciaBancoDAL As ITransferenciaBancoDAL = FabricaDeDados.FabricarTransferenciaBancoDAL
        Dim dr As Common.DbDataReader
        Dim TransferenciaBancoBO As TransferenciaBancoBO = Nothing

        Try
            ' There is no AbrirConexao here, so the caller's open connection and any transaction
            ' scope it runs in are used.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dr = TransferenciaBancoDAL._obter(BDados, CdPessoaUsuaria, CdTransferenciaBanco)

            If dr.Read Then
                TransferenciaBancoBO = New TransferenciaBancoBO(BDados)
                With TransferenciaBancoBO
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If dr("Cd_TransferenciaBanco") IsNot DBNull.Value Then
                        .CdTransferenciaBanco = dr.Item("Cd_TransferenciaBanco")
                    Else
                        .CdTransferenciaBanco = Nothing
                    End If
                    If dr("Dt_TransferenciaBanco") IsNot DBNull.Value Then
                        .DtTransferenciaBanco = dr.Item("Dt_TransferenciaBanco")
                    Else
                        .DtTransferenciaBanco = Nothing
                    End If
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dr.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If dr("No_LanCcBancariaDestino") IsNot DBNull.Value Then
                        .NoLanCcBancariaDestino = dr.Item("No_LanCcBancariaDestino")
                    Else
                        .NoLanCcBancariaDestino = Nothing
                    End If
                    If dr("No_LanCcBancariaOrigem") IsNot DBNull.Value Then
                        .NoLanCcBancariaOrigem = dr.Item("No_LanCcBancariaOrigem")
                    Else
                        .NoLanCcBancariaOrigem = Nothing
                    End If
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed while the connection is left open for the caller.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
        Return TransferenciaBancoBO

    End Function ' Read

#End Region

#Region " Metodos públicos que são chamados da camada de apresentacao "

    ''' <summary>
    ''' Saves only the objects whose FoiAtualizado is set, all inside one new transaction. If any
    ''' _salvar throws, the scope is disposed without Complete and every save from this call rolls
    ''' back. An empty list, or one with no updated items, still opens and completes an empty scope.
    ''' </summary>
    Public Sub Salvar(ByRef TransferenciaBancoBO As List(Of TransferenciaBancoBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            ' The connection used for the permission check is closed before the scope exists. A
            ' fresh one is then opened inside the scope, so the writes are made on a connection
            ' opened after the new transaction began.
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each obj As TransferenciaBancoBO In TransferenciaBancoBO
                    If obj.FoiAtualizado Then
                        ' Rebinding each object to this BancoDeDados makes its _salvar use the
                        ' connection opened inside the scope.
                        obj.DefinirBDados(BDados)
                        obj._salvar()
                    End If
                Next
                ' Without Complete, disposing the scope at End Using rolls the transaction back.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Also closes the connection opened inside the scope, after End Using has already
            ' ended the transaction.
            BDados.FecharConexao()
        End Try
    End Sub ' Salvar

    ''' <summary>
    ''' Single-object form of the Salvar above. It has no FoiAtualizado filter, so the object is
    ''' always passed to _salvar.
    ''' </summary>
    Public Sub Salvar(ByRef TransferenciaBancoBO As TransferenciaBancoBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                TransferenciaBancoBO.DefinirBDados(BDados)
                TransferenciaBancoBO._salvar()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub ' Salvar

    ''' <summary>
    ''' The connection is opened only for the permission check. The returned object is bound to
    ''' BDados, but that connection is closed again when Finally runs, before the caller gets the
    ''' object.
    ''' </summary>
    Public Function Novo() As TransferenciaBancoBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Return New TransferenciaBancoBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function ' Create

    ''' <summary>
    ''' Inserts without a TransactionScope, so the insert stands or fails on its own unless the
    ''' caller has an ambient transaction. Returns whatever _incluir returns.
    ''' </summary>
    Public Function Incluir(ByRef TransferenciaBanco As TransferenciaBancoBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            TransferenciaBanco.DefinirBDados(BDados)
            Return TransferenciaBanco._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function ' Create

    ''' <summary>
    ''' Updates without a TransactionScope, on the connection opened for the permission check.
    ''' </summary>
    Public Sub Alterar(ByRef TransferenciaBanco As TransferenciaBancoBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            TransferenciaBanco.DefinirBDados(BDados)
            TransferenciaBanco._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub ' Update

    ''' <summary>
    ''' Deletes every object in the list in one new transaction. Unlike Salvar, there is no
    ''' FoiAtualizado filter, and one failing delete rolls back all the others.
    ''' </summary>
    Public Sub Excluir(ByRef TransferenciaBancoBO As List(Of TransferenciaBancoBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each obj As TransferenciaBancoBO In TransferenciaBancoBO
                    obj.DefinirBDados(BDados)
                    obj._excluir()
                Next
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub ' Delete

    ''' <summary>
    ''' Single-object delete, still wrapped in its own new transaction.
    ''' </summary>
    Public Sub Excluir(ByRef TransferenciaBancoBO As TransferenciaBancoBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                TransferenciaBancoBO.DefinirBDados(BDados)
                TransferenciaBancoBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub ' Delete

    ''' <summary>
    ''' Permission gate for the read and write methods above. It loads the user through
    ''' Contexto._obterUsuario with BDados, so the connection must already be open. It returns True
    ''' for the exact names Consultar, Incluir, Alterar, Excluir and Impremir, and throws for any
    ''' other string, including a differently spelled one.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim IcAcessoPermitido As Boolean = False
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                IcAcessoPermitido = True
            Case "Incluir"
                IcAcessoPermitido = True
            Case "Alterar"
                IcAcessoPermitido = True
            Case "Excluir"
                IcAcessoPermitido = True
            Case "Impremir"
                IcAcessoPermitido = True
            Case Else
                ' The method name is embedded in the message, so an unknown name surfaces to the
                ' user as this error rather than as a False result.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return IcAcessoPermitido

    End Function

#End Region

#End Region

#Region "Implementa"

    ''' <summary>
    ''' Saves a transfer as three linked records in one new transaction. They are an origin entry
    ''' with the negated value, a destination entry with the value as given, and the transfer row
    ''' pointing to both. Each record is updated when its number is above 0 and inserted otherwise.
    ''' For example, a VlLancamento of 250 becomes -250 on the origin account and 250 on the
    ''' destination account.
    ''' </summary>
    Public Sub SalvarTransferenciaBanco(ByRef TransferenciaBancoBO As TransferenciaBancoBO)
        Try
            BDados.AbrirConexao()
            ' Checked with Incluir even when an existing transfer is being updated.
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                Dim LanCcBancariaBOOrigem As LanCcBancariaBO
                Dim NoLancOrigem As Integer
                LanCcBancariaBOOrigem = New LanCcBancariaBO(BDados)
                With LanCcBancariaBOOrigem
                    ' The entry owner comes from Contexto, not from the transfer object.
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .NoLanCcBancaria = TransferenciaBancoBO.NoLanCcBancariaOrigem
                    .VlLancamento = TransferenciaBancoBO.VlLancamento * -1
                    .CdBanco = TransferenciaBancoBO.CdBancoOrigem
                    .CdAgencia = TransferenciaBancoBO.CdAgenciaOrigem
                    .CdConta = TransferenciaBancoBO.CdContaOrigem
                    .IcConciliado = TransferenciaBancoBO.IcConciliadoOrigem
                    ' The transfer date is turned into text and parsed back to fill the planned
                    ' entry date, so both conversions use the current culture.
                    .DtLanPrevisto = Date.Parse(CStr(TransferenciaBancoBO.DtTransferenciaBanco))
                    .DsHistorico = TransferenciaBancoBO.DsHistorico
                    .CdTipoLanCCBancaria = 98 'transf banc
                    ' An existing entry number means an edit, so the entry is updated in place.
                    ' The number returned by _alterar or _incluir is kept for the transfer row.
                    If (.NoLanCcBancaria > 0) Then
                        NoLancOrigem = ._alterar
                    Else
                        NoLancOrigem = ._incluir
                    End If
                End With

                Dim LanCcBancariaBODestino As LanCcBancariaBO
                Dim NoLancDestino As Integer
                LanCcBancariaBODestino = New LanCcBancariaBO(BDados)
                With LanCcBancariaBODestino
                    ' Built like the origin entry, but with the positive value and the destination
                    ' bank, agency, account and reconciliation flag.
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .NoLanCcBancaria = TransferenciaBancoBO.NoLanCcBancariaDestino
                    .VlLancamento = TransferenciaBancoBO.VlLancamento
                    .CdBanco = TransferenciaBancoBO.CdBancoDestino
                    .CdAgencia = TransferenciaBancoBO.CdAgenciaDestino
                    .CdConta = TransferenciaBancoBO.CdContaDestino
                    .IcConciliado = TransferenciaBancoBO.IcConciliadoDestino
                    .DtLanPrevisto = Date.Parse(CStr(TransferenciaBancoBO.DtTransferenciaBanco))
                    .DsHistorico = TransferenciaBancoBO.DsHistorico
                    .CdTipoLanCCBancaria = 98 'transf banc
                    If (.NoLanCcBancaria > 0) Then
                        NoLancDestino = ._alterar
                    Else
                        NoLancDestino = ._incluir
                    End If
                End With

                Dim IdTransferenciaBancoBO As Integer
                With TransferenciaBancoBO
                    ' The transfer row needs both entry numbers before it is saved, which is why
                    ' both entries are written first.
                    .NoLanCcBancariaOrigem = NoLancOrigem
                    .NoLanCcBancariaDestino = NoLancDestino
                    ' For an existing transfer the id is its current code. For a new one, the id
                    ' is whatever _incluir returns.
                    If .CdTransferenciaBanco > 0 Then
                        IdTransferenciaBancoBO = .CdTransferenciaBanco
                        ._alterar()
                    Else
                        IdTransferenciaBancoBO = ._incluir()
                    End If
                End With

                ' Second pass over the same entry objects. The transfer id is only known now, so
                ' each entry is updated again with IdLancamento, keeping every field assigned in
                ' the first pass. Without this step, newly inserted entries would carry no link
                ' back to their transfer.
                With LanCcBancariaBOOrigem
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .NoLanCcBancaria = NoLancOrigem
                    .IdLancamento = IdTransferenciaBancoBO
                    ._alterar()
                End With

                With LanCcBancariaBODestino
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .NoLanCcBancaria = NoLancDestino
                    .IdLancamento = IdTransferenciaBancoBO
                    ._alterar()
                End With

                ' Any exception before this point rolls back both entries and the transfer
                ' together.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub ' Update

    ''' <summary>
    ''' Turns each OFX statement line into a reconciled transfer between that line's account and the
    ''' counterpart account in ContaBancoContrapartidaBO. Each line runs in its own new transaction,
    ''' so lines already processed stay committed if a later line throws, and the remaining lines
    ''' are skipped. Returns True once every line is done, and failures surface as exceptions. No
    ''' _acessoPermitido check is made here.
    ''' </summary>
    Public Function IncluirTransferenciaBancoEstratoOFX(ByRef ListExtratoOFX As List(Of ExtratoOFXBO), ByVal ContaBancoContrapartidaBO As ConBanBO, ByVal DsObservacaoLanc As String) As Boolean
        ' A non-empty note is appended to every history text after a separator. For example,
        ' "aluguel" gives "TRANSF. PARA CONTA 123 - aluguel", while an empty note adds nothing.
        If DsObservacaoLanc <> String.Empty Then DsObservacaoLanc = " - " & DsObservacaoLanc

        Try
            For Each ExtratoOFXBO As ExtratoOFXBO In ListExtratoOFX
                Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                    ' Opened inside each line's scope. It is closed only by the Finally that
                    ' follows the loop.
                    BDados.AbrirConexao()

                    'Incluir Lanca Cc Bancarias
                    Dim LanCcBancariaBOOrigem As New LanCcBancariaBO(BDados)
                    Dim LanCcBancariaBODestino As New LanCcBancariaBO(BDados)
                    ' A new conciliation row is created first, because its number is written both
                    ' into the reconciled entry and into the statement line.
                    Dim ConciliacaoOFXBO As New ConciliacaoOFXBO(BDados)
                    Dim NoConciliacao As Integer
                    With ConciliacaoOFXBO
                        .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                        .CdUsuario = Contexto.CdUsuario
                        .DtAtualizacao = Now.Date
                        .NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Insert
                        NoConciliacao = ._incluir
                    End With
                    ' A conciliation number of 0 or less aborts this line before any entry is
                    ' written.
                    If NoConciliacao <= 0 Then
                        Throw New System.Exception("Falha ao incluir a Conciliação. ")
                    End If

                    'LANÇANDO NA CONTA ORIGEM
                    If ExtratoOFXBO.VlTransacao > 0 Then
                        ' A positive amount is money arriving in the statement account. The
                        ' counterpart account becomes the unreconciled origin, with the negated
                        ' amount, no realized date and no conciliation link. The statement account
                        ' becomes the reconciled destination, linked to the new conciliation. For
                        ' an amount of 100, the origin gets -100 and the destination gets 100.
                        With LanCcBancariaBOOrigem
                            .CdAgencia = ContaBancoContrapartidaBO.CdAgencia
                            .CdBanco = ContaBancoContrapartidaBO.CdBanco
                            .CdConta = ContaBancoContrapartidaBO.CdConta
                            .CdConciliacaoOFX = 0
                            .CdPessoaUsuaria = ContaBancoContrapartidaBO.CdPessoaUsuaria
                            .CdTipoLanCCBancaria = 98
                            .DsHistorico = "TRANSF. PARA CONTA " & ExtratoOFXBO.CdConta & DsObservacaoLanc
                            .DtLanPrevisto = ExtratoOFXBO.DtTransacao
                            .DtLanRealizado = Nothing
                            .IcConciliado = False
                            .IcLancamentoFeitoPeloSistema = False
                            .IcSincronizado = False
                            ' Both entries carry the statement document number as their
                            ' IdLancamento, instead of a transfer id.
                            .IdLancamento = ExtratoOFXBO.NoDocumento
                            .NoLanCcBancaria = 0
                            .VlLancamento = ExtratoOFXBO.VlTransacao * -1
                            .VlSaldo = 0.0
                            ._incluir()
                        End With
                        With LanCcBancariaBODestino
                            .CdAgencia = ExtratoOFXBO.CdAgencia
                            .CdBanco = ExtratoOFXBO.CdBanco
                            .CdConta = ExtratoOFXBO.CdConta
                            .CdConciliacaoOFX = NoConciliacao
                            .CdPessoaUsuaria = ExtratoOFXBO.CdPessoaUsuaria
                            .CdTipoLanCCBancaria = 98
                            .DsHistorico = "TRANSF. DA CONTA " & ContaBancoContrapartidaBO.CdConta & DsObservacaoLanc
                            .DtLanPrevisto = ExtratoOFXBO.DtTransacao
                            .DtLanRealizado = ExtratoOFXBO.DtTransacao
                            .IcConciliado = True
                            .IcLancamentoFeitoPeloSistema = False
                            .IcSincronizado = False
                            .IdLancamento = ExtratoOFXBO.NoDocumento
                            .NoLanCcBancaria = 0
                            .VlLancamento = ExtratoOFXBO.VlTransacao
                            .VlSaldo = 0.0
                            ._incluir()
                        End With
                    Else
                        ' Zero and negative amounts take this branch. The statement account
                        ' becomes the reconciled origin and keeps the amount, which is already
                        ' negative. The counterpart becomes the unreconciled destination with the
                        ' sign flipped. For -80, the origin gets -80 and the destination gets 80,
                        ' and for 0 both entries get 0.
                        With LanCcBancariaBOOrigem
                            .CdAgencia = ExtratoOFXBO.CdAgencia
                            .CdBanco = ExtratoOFXBO.CdBanco
                            .CdConta = ExtratoOFXBO.CdConta
                            .CdConciliacaoOFX = NoConciliacao
                            .CdPessoaUsuaria = ExtratoOFXBO.CdPessoaUsuaria
                            .CdTipoLanCCBancaria = 98
                            .DsHistorico = "TRANSF. PARA CONTA " & ContaBancoContrapartidaBO.CdConta & DsObservacaoLanc
                            .DtLanPrevisto = ExtratoOFXBO.DtTransacao
                            .DtLanRealizado = ExtratoOFXBO.DtTransacao
                            .IcConciliado = True
                            .IcLancamentoFeitoPeloSistema = False
                            .IcSincronizado = False
                            .IdLancamento = ExtratoOFXBO.NoDocumento
                            .NoLanCcBancaria = 0
                            .VlLancamento = ExtratoOFXBO.VlTransacao
                            .VlSaldo = 0.0
                            ._incluir()
                        End With
                        With LanCcBancariaBODestino
                            .CdAgencia = ContaBancoContrapartidaBO.CdAgencia
                            .CdBanco = ContaBancoContrapartidaBO.CdBanco
                            .CdConta = ContaBancoContrapartidaBO.CdConta
                            .CdConciliacaoOFX = 0
                            .CdPessoaUsuaria = ExtratoOFXBO.CdPessoaUsuaria
                            .CdTipoLanCCBancaria = 98
                            .DsHistorico = "TRANSF. DA CONTA " & ExtratoOFXBO.CdConta & DsObservacaoLanc
                            .DtLanPrevisto = ExtratoOFXBO.DtTransacao
                            .DtLanRealizado = Nothing
                            .IcConciliado = False
                            .IcLancamentoFeitoPeloSistema = False
                            .IcSincronizado = False
                            .IdLancamento = ExtratoOFXBO.NoDocumento
                            .NoLanCcBancaria = 0
                            .VlLancamento = ExtratoOFXBO.VlTransacao * -1
                            .VlSaldo = 0.0
                            ._incluir()
                        End With
                    End If

                    ' The transfer row links the two entries through the numbers the entry objects
                    ' hold after their inclusion. Value and accounts are not set on it, since they
                    ' live on the entries.
                    Dim TransferenciaBancoBO As New TransferenciaBancoBO(BDados)
                    With TransferenciaBancoBO
                        .CdPessoaUsuaria = ExtratoOFXBO.CdPessoaUsuaria
                        .CdTransferenciaBanco = 0
                        .DtTransferenciaBanco = ExtratoOFXBO.DtTransacao
                        .NoLanCcBancariaOrigem = LanCcBancariaBOOrigem.NoLanCcBancaria
                        .NoLanCcBancariaDestino = LanCcBancariaBODestino.NoLanCcBancaria
                        .IcSincronizado = False
                        ._incluir()
                    End With

                    ' ExtratoOFXBOAux is another variable for the current line. _consultar reloads
                    ' it so the check below sees the stored conciliation state.
                    Dim ExtratoOFXBOAux As ExtratoOFXBO = ExtratoOFXBO
                    ExtratoOFXBOAux._consultar()
                    ' A line that is already reconciled aborts its own transaction, discarding the
                    ' conciliation, both entries and the transfer just created for it. Because the
                    ' exception leaves the loop, later lines are not processed.
                    If ExtratoOFXBOAux.CdConciliacaoOFX > 0 Then
                        Throw New System.Exception("Falha ao alterar extratoOFX já conciliado. ")
                    Else
                        'Update ExtratoOFX
                        ExtratoOFXBOAux.CdConciliacaoOFX = NoConciliacao
                        ' Marks the statement line as reconciled by the conciliation created
                        ' above, within the same transaction.
                        ExtratoOFXBOAux._alterar()
                    End If

                    ' Commits this line only; the next line starts a new transaction.
                    scope.Complete()
                End Using
            Next
            Return True

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection once, whether the loop finished or threw.
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Deletes the transfer and both of its entries in one new transaction, so a failure on any of
    ''' the three deletes restores all of them.
    ''' </summary>
    Public Sub ExcluirTransferenciaBanco(ByRef TransferenciaBancoBO As TransferenciaBancoBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Excluir")
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                Dim LanCcBancariaBO As LanCcBancariaBO
                With TransferenciaBancoBO
                    ' The transfer is reloaded first so that its two entry numbers are filled.
                    ' They are read after the row itself has been deleted.
                    ._consultar()
                    ._excluir()
                End With

                LanCcBancariaBO = New LanCcBancariaBO(BDados)
                ' Each entry is loaded by its number before it is deleted. The origin entry is
                ' looked up with the transfer's own CdPessoaUsuaria.
                With LanCcBancariaBO
                    .CdPessoaUsuaria = TransferenciaBancoBO.CdPessoaUsuaria
                    .NoLanCcBancaria = TransferenciaBancoBO.NoLanCcBancariaOrigem
                    ._consultar()
                    ._excluir()
                End With
                LanCcBancariaBO = New LanCcBancariaBO(BDados)
                With LanCcBancariaBO
                    ' The destination entry is looked up with Contexto.CdPessoaUsuaria rather than
                    ' the transfer's CdPessoaUsuaria.
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .NoLanCcBancaria = TransferenciaBancoBO.NoLanCcBancariaDestino
                    ._consultar()
                    ._excluir()
                End With

                ' Only reached after all three deletes succeed.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub ' Delete
#End Region

End Class
