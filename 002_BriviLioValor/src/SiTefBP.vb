' Exposes read and write operations for SiTef records, checking the caller's access before each
' one and converting data-reader rows into SiTefBO objects. Each instance keeps one BancoDeDados
' connection object and one UsuarioVO, and every method runs through them. Public methods open and
' close that connection themselves. The Friend methods _consultar and _obter expect the caller to
' have opened it already. Multi-record saves and all deletes run inside a new TransactionScope, so
' their writes are committed together or not at all.
Option Explicit On
Option Strict On
Imports BriviLio.Valor.Comum
Imports System.Transactions


Public Class SiTefBP
    ''' <summary>
    ''' Connection object shared by every operation and handed to each SiTefBO created or saved
    ''' here. Callers therefore work on the same connection this class opens and closes.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User identity passed to Contexto._obterUsuario whenever _acessoPermitido checks access.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    Public Event AndamentoSiTef(ByVal DsAndamento As String)

    ''' <summary>
    ''' Always throws, so an instance can only be built with a module and user, or with an existing
    ''' BancoDeDados.
    ''' </summary>
    Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe SiTefBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the given module with an empty second argument and stores the
    ''' user. The parameters are ByRef but are only read here.
    ''' </summary>
    Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        MyBase.New()

        ' Each listed module maps to a BancoDeDados for that same module. A value outside these
        ' ten cases creates nothing, so _BDados stays Nothing.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.eFinanceiro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.eFinanceiro, "")
            Case Enumerador.ModuloSistema.ePessoas
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ePessoas, "")
            Case Enumerador.ModuloSistema.eProjetos
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.eProjetos, "")
            Case Enumerador.ModuloSistema.eAmbientacao
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.eAmbientacao, "")
            Case Enumerador.ModuloSistema.ePublicacao
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ePublicacao, "")
            Case Enumerador.ModuloSistema.eContabilidadePublica
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.eContabilidadePublica, "")
            Case Enumerador.ModuloSistema.eBoleto
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.eBoleto, "")
            Case Enumerador.ModuloSistema.eServidor_Arquivos
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.eServidor_Arquivos, "")
            Case Enumerador.ModuloSistema.eLicenciamento
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.eLicenciamento, "")
            Case Enumerador.ModuloSistema.eValor
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.eValor, "")
        End Select

        ' The user is stored whatever the module was, because _acessoPermitido reads it on every
        ' later call.
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Reuses a connection object the caller already owns instead of creating one. The caller can
    ''' then run the Friend methods _consultar and _obter on a connection it has opened, possibly
    ''' inside its own transaction.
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

    ''' <summary>
    ''' Lists matching SiTef records. The three filters default to 0, "" and 0 and go straight to
    ''' the data layer, which decides how the defaults narrow the query. The method opens the
    ''' connection, checks read access, maps every row and closes the connection again.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DsTipoOperacao As String = "", Optional ByVal NoIdentificacao As Integer = 0) As List(Of SiTefBO)
        Dim SiTefDAL As ISiTefDAL = FabricaDeDados.FabricarSiTefDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim lista As New List(Of SiTefBO)

        Try
            ' The connection must be open before the access check, because _acessoPermitido loads
            ' the user through BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader is read to its end below. The connection has to stay open until the loop
            ' finishes.
            dr = SiTefDAL._consultar(BDados, CdPessoaUsuaria, DsTipoOperacao, NoIdentificacao)

            While dr.Read()
                ' Each item gets the same BancoDeDados, so it can later save or delete itself
                ' through this connection.
                Dim SiTefItem As New SiTefBO(BDados)
                With SiTefItem
                    ' A null column is replaced by a neutral default, so no property is ever left
                    ' holding DBNull.
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not dr("Ds_Status") Is DBNull.Value Then
                        .DsStatus = CStr(dr("Ds_Status"))
                    Else
                        .DsStatus = String.Empty
                    End If
                    If Not dr("Ds_TipoOperacao") Is DBNull.Value Then
                        .DsTipoOperacao = CStr(dr("Ds_TipoOperacao"))
                    Else
                        .DsTipoOperacao = String.Empty
                    End If
                    ' DateTime.MinValue marks a missing date. Code reading DtPreDatado should test
                    ' against it rather than against Nothing.
                    If Not dr("Dt_PreDatado") Is DBNull.Value Then
                        .DtPreDatado = CDate(dr("Dt_PreDatado"))
                    Else
                        .DtPreDatado = DateTime.MinValue
                    End If
                    If Not dr("Dt_Transacao") Is DBNull.Value Then
                        .DtTransacao = CDate(dr("Dt_Transacao"))
                    Else
                        .DtTransacao = DateTime.MinValue
                    End If
                    If Not dr("Hr_TransacaoHost") Is DBNull.Value Then
                        .HrTransacaoHost = CDate(dr("Hr_TransacaoHost"))
                    Else
                        .HrTransacaoHost = DateTime.MinValue
                    End If
                    If Not dr("Hr_TransacaoLocal") Is DBNull.Value Then
                        .HrTransacaoLocal = CDate(dr("Hr_TransacaoLocal"))
                    Else
                        .HrTransacaoLocal = DateTime.MinValue
                    End If
                    ' CBool accepts a bit or a numeric column. A stored 1 gives True and 0 gives
                    ' False.
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If Not dr("Nm_Rede") Is DBNull.Value Then
                        .NmRede = CStr(dr("Nm_Rede"))
                    Else
                        .NmRede = String.Empty
                    End If
                    If Not dr("No_Atualizacao") Is DBNull.Value Then
                        .NoAtualizacao = CInt(dr("No_Atualizacao"))
                    Else
                        .NoAtualizacao = 0
                    End If
                    If Not dr("No_Autorizacao") Is DBNull.Value Then
                        .NoAutorizacao = CInt(dr("No_Autorizacao"))
                    Else
                        .NoAutorizacao = 0
                    End If
                    ' The default here is -1 rather than 0. A null No_BDFezAtualizacao can then be
                    ' told apart from a stored 0.
                    If Not dr("No_BDFezAtualizacao") Is DBNull.Value Then
                        .NoBDFezAtualizacao = CInt(dr("No_BDFezAtualizacao"))
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If Not dr("No_Identificacao") Is DBNull.Value Then
                        .NoIdentificacao = CInt(dr("No_Identificacao"))
                    Else
                        .NoIdentificacao = 0
                    End If
                    If Not dr("No_Lote") Is DBNull.Value Then
                        .NoLote = CInt(dr("No_Lote"))
                    Else
                        .NoLote = 0
                    End If
                    If Not dr("No_Recebimento") Is DBNull.Value Then
                        .NoRecebimento = CInt(dr("No_Recebimento"))
                    Else
                        .NoRecebimento = 0
                    End If
                    ' CByte only accepts 0 to 255. A stored value of 300 raises an
                    ' OverflowException, and the whole call fails.
                    If Not dr("No_TipoParcelamento") Is DBNull.Value Then
                        .NoTipoParcelamento = CByte(dr("No_TipoParcelamento"))
                    Else
                        .NoTipoParcelamento = 0
                    End If
                    If Not dr("No_TipoTransacao") Is DBNull.Value Then
                        .NoTipoTransacao = CByte(dr("No_TipoTransacao"))
                    Else
                        .NoTipoTransacao = 0
                    End If
                    If Not dr("No_Transacao") Is DBNull.Value Then
                        .NoTransacao = CStr(dr("No_Transacao"))
                    Else
                        .NoTransacao = String.Empty
                    End If
                    If Not dr("Qt_Parcelas") Is DBNull.Value Then
                        .QtParcelas = CByte(dr("Qt_Parcelas"))
                    Else
                        .QtParcelas = 0
                    End If
                    ' No_CheckSum is copied as stored and is not recomputed or checked here.
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                lista.Add(SiTefItem)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure alike, including when the access check throws, so the
            ' connection is closed on every path.
            BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try

        ' When no rows match, an empty list is returned, never Nothing.
        Return lista
    End Function

    ''' <summary>
    ''' Fetches a single SiTef record by its three key values, opening and closing the connection
    ''' itself. It returns Nothing when the data layer yields no row.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Integer) As SiTefBO
        ' Rejects only the case where all three keys are at their defaults. For example, 0, "" and
        ' 5 passes because NoIdentificacao is set. In VB a Nothing string also equals
        ' String.Empty, so a Nothing DsTipoOperacao counts as not given.
        If CdPessoaUsuaria = 0 And DsTipoOperacao = String.Empty And NoIdentificacao = 0 Then
            Throw New Exception("Erro na consulta da SiTef, não foi informado o código para pesquisa")
        End If

        Dim SiTefDAL As ISiTefDAL = FabricaDeDados.FabricarSiTefDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim _SiTefBO As SiTefBO = Nothing

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The arguments are passed along unchanged. The lookup itself is done by the data
            ' layer.
            dr = SiTefDAL._obter(BDados, CdPessoaUsuaria, DsTipoOperacao, NoIdentificacao)

            ' Only the first row is used. Any further rows returned by the data layer are ignored.
            If dr.Read() Then
                Dim SiTef As New SiTefBO(BDados)
                With SiTef
                    ' Same column mapping and null defaults as Consultar, including -1 for
                    ' No_BDFezAtualizacao.
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not dr("Ds_Status") Is DBNull.Value Then
                        .DsStatus = CStr(dr("Ds_Status"))
                    Else
                        .DsStatus = String.Empty
                    End If
                    If Not dr("Ds_TipoOperacao") Is DBNull.Value Then
                        .DsTipoOperacao = CStr(dr("Ds_TipoOperacao"))
                    Else
                        .DsTipoOperacao = String.Empty
                    End If
                    If Not dr("Dt_PreDatado") Is DBNull.Value Then
                        .DtPreDatado = CDate(dr("Dt_PreDatado"))
                    Else
                        .DtPreDatado = DateTime.MinValue
                    End If
                    If Not dr("Dt_Transacao") Is DBNull.Value Then
                        .DtTransacao = CDate(dr("Dt_Transacao"))
                    Else
                        .DtTransacao = DateTime.MinValue
                    End If
                    If Not dr("Hr_TransacaoHost") Is DBNull.Value Then
                        .HrTransacaoHost = CDate(dr("Hr_TransacaoHost"))
                    Else
                        .HrTransacaoHost = DateTime.MinValue
                    End If
                    If Not dr("Hr_TransacaoLocal") Is DBNull.Value Then
                        .HrTransacaoLocal = CDate(dr("Hr_TransacaoLocal"))
                    Else
                        .HrTransacaoLocal = DateTime.MinValue
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If Not dr("Nm_Rede") Is DBNull.Value Then
                        .NmRede = CStr(dr("Nm_Rede"))
                    Else
                        .NmRede = String.Empty
                    End If
                    If Not dr("No_Atualizacao") Is DBNull.Value Then
                        .NoAtualizacao = CInt(dr("No_Atualizacao"))
                    Else
                        .NoAtualizacao = 0
                    End If
                    If Not dr("No_Autorizacao") Is DBNull.Value Then
                        .NoAutorizacao = CInt(dr("No_Autorizacao"))
                    Else
                        .NoAutorizacao = 0
                    End If
                    If Not dr("No_BDFezAtualizacao") Is DBNull.Value Then
                        .NoBDFezAtualizacao = CInt(dr("No_BDFezAtualizacao"))
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If Not dr("No_Identificacao") Is DBNull.Value Then
                        .NoIdentificacao = CInt(dr("No_Identificacao"))
                    Else
                        .NoIdentificacao = 0
                    End If
                    If Not dr("No_Lote") Is DBNull.Value Then
                        .NoLote = CInt(dr("No_Lote"))
                    Else
                        .NoLote = 0
                    End If
                    If Not dr("No_Recebimento") Is DBNull.Value Then
                        .NoRecebimento = CInt(dr("No_Recebimento"))
                    Else
                        .NoRecebimento = 0
                    End If
                    If Not dr("No_TipoParcelamento") Is DBNull.Value Then
                        .NoTipoParcelamento = CByte(dr("No_TipoParcelamento"))
                    Else
                        .NoTipoParcelamento = 0
                    End If
                    If Not dr("No_TipoTransacao") Is DBNull.Value Then
                        .NoTipoTransacao = CByte(dr("No_TipoTransacao"))
                    Else
                        .NoTipoTransacao = 0
                    End If
                    If Not dr("No_Transacao") Is DBNull.Value Then
                        .NoTransacao = CStr(dr("No_Transacao"))
                    Else
                        .NoTransacao = String.Empty
                    End If
                    If Not dr("Qt_Parcelas") Is DBNull.Value Then
                        .QtParcelas = CByte(dr("Qt_Parcelas"))
                    Else
                        .QtParcelas = 0
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' The local stays Nothing unless a row was read, and that Nothing is what the
                ' caller receives.
                _SiTefBO = SiTef
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed before the reader here, the same order as in Consultar.
            BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try

        Return _SiTefBO
    End Function

    ''' <summary>
    ''' Same query and mapping as Consultar but never opens or closes BDados. The caller must open
    ''' the connection first, so this can run inside the caller's open connection or transaction.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DsTipoOperacao As String = "", Optional ByVal NoIdentificacao As Integer = 0) As List(Of SiTefBO)
        Dim SiTefDAL As ISiTefDAL = FabricaDeDados.FabricarSiTefDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim lista As New List(Of SiTefBO)

        Try
            ' The access check still runs, and it also needs the connection the caller opened.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = SiTefDAL._consultar(BDados, CdPessoaUsuaria, DsTipoOperacao, NoIdentificacao)

            ' Rows get the same defaults as in Consultar. Null No_BDFezAtualizacao becomes -1,
            ' null dates become DateTime.MinValue.
            While dr.Read()
                Dim SiTefItem As New SiTefBO(BDados)
                With SiTefItem
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not dr("Ds_Status") Is DBNull.Value Then
                        .DsStatus = CStr(dr("Ds_Status"))
                    Else
                        .DsStatus = String.Empty
                    End If
                    If Not dr("Ds_TipoOperacao") Is DBNull.Value Then
                        .DsTipoOperacao = CStr(dr("Ds_TipoOperacao"))
                    Else
                        .DsTipoOperacao = String.Empty
                    End If
                    If Not dr("Dt_PreDatado") Is DBNull.Value Then
                        .DtPreDatado = CDate(dr("Dt_PreDatado"))
                    Else
                        .DtPreDatado = DateTime.MinValue
                    End If
                    If Not dr("Dt_Transacao") Is DBNull.Value Then
                        .DtTransacao = CDate(dr("Dt_Transacao"))
                    Else
                        .DtTransacao = DateTime.MinValue
                    End If
                    If Not dr("Hr_TransacaoHost") Is DBNull.Value Then
                        .HrTransacaoHost = CDate(dr("Hr_TransacaoHost"))
                    Else
                        .HrTransacaoHost = DateTime.MinValue
                    End If
                    If Not dr("Hr_TransacaoLocal") Is DBNull.Value Then
                        .HrTransacaoLocal = CDate(dr("Hr_TransacaoLocal"))
                    Else
                        .HrTransacaoLocal = DateTime.MinValue
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If Not dr("Nm_Rede") Is DBNull.Value Then
                        .NmRede = CStr(dr("Nm_Rede"))
                    Else
                        .NmRede = String.Empty
                    End If
                    If Not dr("No_Atualizacao") Is DBNull.Value Then
                        .NoAtualizacao = CInt(dr("No_Atualizacao"))
                    Else
                        .NoAtualizacao = 0
                    End If
                    If Not dr("No_Autorizacao") Is DBNull.Value Then
                        .NoAutorizacao = CInt(dr("No_Autorizacao"))
                    Else
                        .NoAutorizacao = 0
                    End If
                    If Not dr("No_BDFezAtualizacao") Is DBNull.Value Then
                        .NoBDFezAtualizacao = CInt(dr("No_BDFezAtualizacao"))
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If Not dr("No_Identificacao") Is DBNull.Value Then
                        .NoIdentificacao = CInt(dr("No_Identificacao"))
                    Else
                        .NoIdentificacao = 0
                    End If
                    If Not dr("No_Lote") Is DBNull.Value Then
                        .NoLote = CInt(dr("No_Lote"))
                    Else
                        .NoLote = 0
                    End If
                    If Not dr("No_Recebimento") Is DBNull.Value Then
                        .NoRecebimento = CInt(dr("No_Recebimento"))
                    Else
                        .NoRecebimento = 0
                    End If
                    If Not dr("No_TipoParcelamento") Is DBNull.Value Then
                        .NoTipoParcelamento = CByte(dr("No_TipoParcelamento"))
                    Else
                        .NoTipoParcelamento = 0
                    End If
                    If Not dr("No_TipoTransacao") Is DBNull.Value Then
                        .NoTipoTransacao = CByte(dr("No_TipoTransacao"))
                    Else
                        .NoTipoTransacao = 0
                    End If
                    If Not dr("No_Transacao") Is DBNull.Value Then
                        .NoTransacao = CStr(dr("No_Transacao"))
                    Else
                        .NoTransacao = String.Empty
                    End If
                    If Not dr("Qt_Parcelas") Is DBNull.Value Then
                        .QtParcelas = CByte(dr("Qt_Parcelas"))
                    Else
                        .QtParcelas = 0
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                lista.Add(SiTefItem)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed. The connection stays open for the caller.
            If dr IsNot Nothing Then dr.Close()
        End Try

        Return lista
    End Function

    ''' <summary>
    ''' Connection-neutral form of Obter. It applies the same all-defaults key check and returns
    ''' Nothing when no row is found, but leaves BDados as the caller left it.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Integer) As SiTefBO
        ' Checked before the data layer is fetched, so an empty key fails before any database
        ' work.
        If CdPessoaUsuaria = 0 And DsTipoOperacao = String.Empty And NoIdentificacao = 0 Then
            Throw New Exception("Erro na consulta da SiTef, não foi informado o código para pesquisa")
        End If

        Dim SiTefDAL As ISiTefDAL = FabricaDeDados.FabricarSiTefDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim _SiTefBO As SiTefBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = SiTefDAL._obter(BDados, CdPessoaUsuaria, DsTipoOperacao, NoIdentificacao)

            ' As in Obter, at most one row is read and mapped.
            If dr.Read() Then
                Dim SiTef As New SiTefBO(BDados)
                With SiTef
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not dr("Ds_Status") Is DBNull.Value Then
                        .DsStatus = CStr(dr("Ds_Status"))
                    Else
                        .DsStatus = String.Empty
                    End If
                    If Not dr("Ds_TipoOperacao") Is DBNull.Value Then
                        .DsTipoOperacao = CStr(dr("Ds_TipoOperacao"))
                    Else
                        .DsTipoOperacao = String.Empty
                    End If
                    If Not dr("Dt_PreDatado") Is DBNull.Value Then
                        .DtPreDatado = CDate(dr("Dt_PreDatado"))
                    Else
                        .DtPreDatado = DateTime.MinValue
                    End If
                    If Not dr("Dt_Transacao") Is DBNull.Value Then
                        .DtTransacao = CDate(dr("Dt_Transacao"))
                    Else
                        .DtTransacao = DateTime.MinValue
                    End If
                    If Not dr("Hr_TransacaoHost") Is DBNull.Value Then
                        .HrTransacaoHost = CDate(dr("Hr_TransacaoHost"))
                    Else
                        .HrTransacaoHost = DateTime.MinValue
                    End If
                    If Not dr("Hr_TransacaoLocal") Is DBNull.Value Then
                        .HrTransacaoLocal = CDate(dr("Hr_TransacaoLocal"))
                    Else
                        .HrTransacaoLocal = DateTime.MinValue
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If Not dr("Nm_Rede") Is DBNull.Value Then
                        .NmRede = CStr(dr("Nm_Rede"))
                    Else
                        .NmRede = String.Empty
                    End If
                    If Not dr("No_Atualizacao") Is DBNull.Value Then
                        .NoAtualizacao = CInt(dr("No_Atualizacao"))
                    Else
                        .NoAtualizacao = 0
                    End If
                    If Not dr("No_Autorizacao") Is DBNull.Value Then
                        .NoAutorizacao = CInt(dr("No_Autorizacao"))
                    Else
                        .NoAutorizacao = 0
                    End If
                    If Not dr("No_BDFezAtualizacao") Is DBNull.Value Then
                        .NoBDFezAtualizacao = CInt(dr("No_BDFezAtualizacao"))
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If Not dr("No_Identificacao") Is DBNull.Value Then
                        .NoIdentificacao = CInt(dr("No_Identificacao"))
                    Else
                        .NoIdentificacao = 0
                    End If
                    If Not dr("No_Lote") Is DBNull.Value Then
                        .NoLote = CInt(dr("No_Lote"))
                    Else
                        .NoLote = 0
                    End If
                    If Not dr("No_Recebimento") Is DBNull.Value Then
                        .NoRecebimento = CInt(dr("No_Recebimento"))
                    Else
                        .NoRecebimento = 0
                    End If
                    If Not dr("No_TipoParcelamento") Is DBNull.Value Then
                        .NoTipoParcelamento = CByte(dr("No_TipoParcelamento"))
                    Else
                        .NoTipoParcelamento = 0
                    End If
                    If Not dr("No_TipoTransacao") Is DBNull.Value Then
                        .NoTipoTransacao = CByte(dr("No_TipoTransacao"))
                    Else
                        .NoTipoTransacao = 0
                    End If
                    If Not dr("No_Transacao") Is DBNull.Value Then
                        .NoTransacao = CStr(dr("No_Transacao"))
                    Else
                        .NoTransacao = String.Empty
                    End If
                    If Not dr("Qt_Parcelas") Is DBNull.Value Then
                        .QtParcelas = CByte(dr("Qt_Parcelas"))
                    Else
                        .QtParcelas = 0
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                _SiTefBO = SiTef
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here, never the connection.
            If dr IsNot Nothing Then dr.Close()
        End Try

        Return _SiTefBO
    End Function

    ''' <summary>
    ''' Saves every item of the list that reports changes, all in one new transaction. The access
    ''' check runs on its own short-lived connection before the transaction starts.
    ''' </summary>
    Public Sub Salvar(ByRef SiTefBO As List(Of SiTefBO))
        Try
            ' Opened only so that _acessoPermitido can load the user.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closed before the scope is created, so that reopening it below happens while the new
            ' transaction is current.
            BDados.FecharConexao()

            ' RequiresNew starts a separate transaction even if the caller already has one.
            ' Disposing the scope without Complete rolls that transaction back.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Reopened inside the scope so the connection is opened while the scope's
                ' transaction is ambient.
                Me.BDados.AbrirConexao()

                For Each SiTefBOItem As SiTefBO In SiTefBO
                    ' Items whose FoiAtualizado returns False are skipped. A list where nothing
                    ' changed still opens and completes an empty transaction.
                    If SiTefBOItem.FoiAtualizado() Then

                        ' Rebinds the item to this class's connection, which may differ from the
                        ' one it was loaded with.
                        SiTefBOItem.DefinirBDados(BDados)

                        ' If any item throws, the loop stops, Complete is never reached and all
                        ' earlier saves in this call are rolled back.
                        SiTefBOItem._salvar()
                    End If
                Next
                ' Marks the transaction for commit. The commit itself happens when the Using block
                ' disposes the scope.
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection after the scope has been disposed, on both the success and the
            ' failure path.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-record form of Salvar. Unlike the list form it does not test FoiAtualizado, so
    ''' _salvar always runs, inside its own new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef SiTefBO As SiTefBO)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()


                ' The object is bound to this connection before _salvar so the write goes through
                ' the connection opened inside the scope.
                SiTefBO.DefinirBDados(BDados)

                SiTefBO._salvar()

                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Returns an empty SiTefBO bound to this class's BancoDeDados, ready to be filled and then
    ''' passed to Incluir or Salvar. It checks "Alterar" access, not "Incluir".
    ''' </summary>
    Public Function Novo() As SiTefBO
        Dim _SiTefBO As SiTefBO
        Try
            ' The connection is opened only for the access check and is closed again in Finally
            ' before the caller gets the object.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The new object holds the same BancoDeDados, which is closed once this method
            ' returns.
            _SiTefBO = New SiTefBO(BDados)

            Return _SiTefBO
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Inserts one record and returns the Integer produced by _incluir. No TransactionScope is
    ''' used, so the insert runs directly on the connection opened here.
    ''' </summary>
    Public Function Incluir(ByRef SiTef As SiTefBO) As Integer
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            SiTef.DefinirBDados(BDados)

            ' The Finally block still runs after this Return and closes the connection before the
            ' caller gets the value.
            Return SiTef._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function
    ''' <summary>
    ''' Updates one record through _alterar on a connection opened and closed here. As with Incluir,
    ''' no TransactionScope wraps the change.
    ''' </summary>
    Public Sub Alterar(ByRef SiTef As SiTefBO)
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If


            ' Binds the object to this class's connection before it writes.
            SiTef.DefinirBDados(BDados)

            SiTef._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item of the list in one new transaction. If one deletion fails, the deletions
    ''' already made in this call are rolled back.
    ''' </summary>
    Public Sub Excluir(ByRef SiTefBO As List(Of SiTefBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' The permission connection is closed so that it is reopened inside the scope below.
            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                ' Unlike the list form of Salvar, every item is deleted, with no change check. An
                ' empty list just completes an empty transaction.
                For Each SiTefBOItem As SiTefBO In SiTefBO
                    SiTefBOItem.DefinirBDados(BDados)
                    SiTefBOItem._excluir()
                Next
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-record delete, following the same check-close-reopen-in-scope order as the list form.
    ''' </summary>
    Public Sub Excluir(ByRef SiTefBO As SiTefBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                ' Binds the object to the connection opened inside the scope before _excluir runs.
                SiTefBO.DefinirBDados(BDados)
                SiTefBO._excluir()

                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Maps an operation name to an access decision. Each of the five listed names gives True, and
    ''' any other name throws instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim icPermitido As Boolean = False
        ' Loads the user through BDados, which is why every public caller opens the connection
        ' before calling this. The Friend methods rely on the caller having done so.
        Dim usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' The match is on the exact string. A caller passing "consultar" in lower case reaches
        ' Case Else and gets an exception.
        Select Case dsMetodo
            Case "Consultar"
                icPermitido = True
            Case "Incluir"
                icPermitido = True
            Case "Alterar"
                icPermitido = True
            Case "Excluir"
                icPermitido = True
            Case "Imprimir"
                icPermitido = True
            Case Else
                ' The message puts the unknown operation name into the text together with a
                ' pointer to support.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return icPermitido
    End Function
End Class
