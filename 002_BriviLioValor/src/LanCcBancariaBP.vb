' Business logic for bank-account entries: it checks access, opens and closes the shared
' BancoDeDados connection, calls the ILanCcBancariaDAL data layer and maps each DbDataReader row
' into a LanCcBancariaBO, turning DBNull into 0, String.Empty, False or Nothing. The public query
' and edit methods open BDados, do their work and close it in Finally. The Friend _consultar and
' _obter leave the connection alone, so they run on one the caller has already opened. Writes are
' done by the entity's own _salvar, _incluir, _alterar or _excluir once DefinirBDados has handed
' it this connection, and list saves, deletes and conciliation run inside a new TransactionScope
' so a batch commits together or not at all. Conciliation inserts a ConciliacaoOFXBO record, marks
' entries through the data layer and generates cash-flow entries; unconciliation releases the
' entries and deletes that record.
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Transactions

''' <summary>
''' Holds one connection object and one user for its whole life, and the methods below work through
''' these two fields.
''' </summary>
Public Class LanCcBancariaBP
    ''' <summary>
    ''' Set once by a constructor. Methods open and close it around each call, and entities reach
    ''' the same object through DefinirBDados or their constructor, so all of them share this
    ''' connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Passed to Contexto._obterUsuario in _acessoPermitido and to the related business objects
    ''' built by the factory functions near the end.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
    Public Event AndamentoLanCcBancaria(ByVal DsAndamento As String)

    ''' <summary>
    ''' Always throws, so a caller must use an overload that supplies either a module or an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe LanCcBancariaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module builds a BancoDeDados for that same module, with an empty string as the
    ''' second argument. A module value not in the list leaves _BDados as Nothing. The ByRef
    ''' parameters are only read here, so the caller's variables keep their values.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.VALOR_SISTEMAS_APP
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_SISTEMAS_APP, "")
            Case Comum.Enumerador.ModuloSistema.VALOR_SISTEMAS_GESTAO_CONTABIL
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_SISTEMAS_GESTAO_CONTABIL, "")
            Case Comum.Enumerador.ModuloSistema.VALOR_SISTEMAS_WEB
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_SISTEMAS_WEB, "")
            Case Comum.Enumerador.ModuloSistema.VALOR_SISTEMAS_WEB_SERVICE
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_SISTEMAS_WEB_SERVICE, "")
            Case Comum.Enumerador.ModuloSistema.VALOR_SISTEMAS_CLICK
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_SISTEMAS_CLICK, "")
            Case Comum.Enumerador.ModuloSistema.VALOR_SISTEMAS_APP_CTe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_SISTEMAS_APP_CTe, "")
            Case Comum.Enumerador.ModuloSistema.VALOR_SISTEMAS_APP_NFe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_SISTEMAS_APP_NFe, "")
            Case Comum.Enumerador.ModuloSistema.MDFE
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MDFE, "")
            Case Comum.Enumerador.ModuloSistema.VALOR_SISTEMAS_WEB_CTe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_SISTEMAS_WEB_CTe, "")
            Case Comum.Enumerador.ModuloSistema.VALOR_SISTEMAS_WEB_MDFe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_SISTEMAS_WEB_MDFe, "")
            Case Comum.Enumerador.ModuloSistema.VALOR_SISTEMAS_WEB_NFe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_SISTEMAS_WEB_NFe, "")
            Case Comum.Enumerador.ModuloSistema.ADM
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ADM, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Friend overload that reuses a BancoDeDados already created elsewhere, so work done through
    ''' this instance shares that connection instead of building a new one from a module.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Read-only access to the same connection object the methods open and close, so other code can
    ''' hand it to a class that accepts an existing BancoDeDados.
    ''' </summary>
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

    ''' <summary>
    ''' Lists entries matching the filters passed to the data layer. Omitted arguments arrive as 0
    ''' and as #12:00:00 AM#, which in Visual Basic is DateTime.MinValue, and the data layer decides
    ''' whether those values mean no filter. Returns an empty list when nothing matches.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,
                              Optional ByVal NoLanCcBancaria As Integer = 0,
                              Optional ByVal DtInicial As DateTime = #12:00:00 AM#,
                              Optional ByVal DtFinal As DateTime = #12:00:00 AM#) As List(Of LanCcBancariaBO)
        Dim LanCcBancariaDAL As ILanCcBancariaDAL = FabricaDeDados.FabricarLanCcBancariaDAL()
        Dim DR As Common.DbDataReader = Nothing
        Dim LanCcBancariaBOList As New List(Of LanCcBancariaBO)
        Try

            ' Opened before the access check because _acessoPermitido passes BDados to
            ' Contexto._obterUsuario.
            BDados.AbrirConexao()

            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader comes from the data layer on the open connection and is consumed row by
            ' row below, so the connection has to stay open until the loop ends.
            DR = LanCcBancariaDAL._consultar(BDados, CdPessoaUsuaria, NoLanCcBancaria, DtInicial, DtFinal)

            ' Each row becomes a new LanCcBancariaBO bound to this connection. For every column
            ' read, a DBNull becomes 0, String.Empty, False or Nothing, so no DBNull reaches the
            ' BO's properties. The Object from DR.Item is converted implicitly to the property's
            ' type.
            Do While DR.Read
                Dim LanCcBancariaBO As LanCcBancariaBO
                LanCcBancariaBO = New LanCcBancariaBO(BDados)
                With LanCcBancariaBO
                    If DR.Item("Cd_Agencia") IsNot DBNull.Value Then
                        .CdAgencia = DR.Item("Cd_Agencia")
                    Else
                        .CdAgencia = 0
                    End If
                    If DR.Item("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = DR.Item("Cd_Banco")
                    Else
                        .CdBanco = 0
                    End If
                    If DR.Item("Cd_Conta") IsNot DBNull.Value Then
                        .CdConta = DR.Item("Cd_Conta")
                    Else
                        .CdConta = 0
                    End If
                    If DR.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = DR.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If DR.Item("Cd_TipoLanCCBancaria") IsNot DBNull.Value Then
                        .CdTipoLanCCBancaria = DR.Item("Cd_TipoLanCCBancaria")
                    Else
                        .CdTipoLanCCBancaria = 0
                    End If
                    If DR.Item("Ds_Historico") IsNot DBNull.Value Then
                        .DsHistorico = DR.Item("Ds_Historico")
                    Else
                        .DsHistorico = String.Empty
                    End If
                    If DR.Item("Dt_LanPrevisto") IsNot DBNull.Value Then
                        .DtLanPrevisto = DR.Item("Dt_LanPrevisto")
                    Else
                        ' Assigning Nothing gives the property its type's default value rather
                        ' than a database null.
                        .DtLanPrevisto = Nothing
                    End If
                    If DR.Item("Dt_LanRealizado") IsNot DBNull.Value Then
                        .DtLanRealizado = DR.Item("Dt_LanRealizado")
                    Else
                        .DtLanRealizado = Nothing
                    End If
                    If DR.Item("Ic_Conciliado") IsNot DBNull.Value Then
                        .IcConciliado = DR.Item("Ic_Conciliado")
                    Else
                        .IcConciliado = False
                    End If
                    If DR.Item("Ic_LancamentoFeitoPeloSistema") IsNot DBNull.Value Then
                        .IcLancamentoFeitoPeloSistema = DR.Item("Ic_LancamentoFeitoPeloSistema")
                    Else
                        .IcLancamentoFeitoPeloSistema = False
                    End If
                    If DR.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DR.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If DR.Item("Id_Lancamento") IsNot DBNull.Value Then
                        .IdLancamento = DR.Item("Id_Lancamento")
                    Else
                        .IdLancamento = String.Empty
                    End If
                    If DR.Item("Nm_Favorecido") IsNot DBNull.Value Then
                        .NmFavorecido = DR.Item("Nm_Favorecido")
                    Else
                        .NmFavorecido = String.Empty
                    End If
                    If DR.Item("No_LanCcBancaria") IsNot DBNull.Value Then
                        .NoLanCcBancaria = DR.Item("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = 0
                    End If
                    If DR.Item("Vl_Lancamento") IsNot DBNull.Value Then
                        .VlLancamento = DR.Item("Vl_Lancamento")
                    Else
                        .VlLancamento = 0
                    End If
                    If DR.Item("Vl_Saldo") IsNot DBNull.Value Then
                        .VlSaldo = DR.Item("Vl_Saldo")
                    Else
                        .VlSaldo = 0
                    End If
                    If DR.Item("Nm_TipoLanCCBancaria") IsNot DBNull.Value Then
                        .NmTipoLanCcBancaria = DR.Item("Nm_TipoLanCCBancaria")
                    Else
                        .NmTipoLanCcBancaria = String.Empty
                    End If
                    If DR.Item("Cd_ConciliacaoOFX") IsNot DBNull.Value Then
                        .CdConciliacaoOFX = DR.Item("Cd_ConciliacaoOFX")
                    Else
                        .CdConciliacaoOFX = 0
                    End If
                    If DR.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DR.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' Rows are appended in the order the reader returns them; no sorting happens here.
                LanCcBancariaBOList.Add(LanCcBancariaBO)
            Loop
        Catch ex As Exception
            ' Rethrows what was caught, and the Finally below still runs before the exception
            ' leaves the method.
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection is closed even if the mapping loop
            ' throws partway through.
            BDados.FecharConexao()
            If DR IsNot Nothing Then
                DR.Close()
            End If
        End Try
        ' The list is created before Try, so a query with no rows returns an empty list, not
        ' Nothing.
        Return LanCcBancariaBOList
    End Function

    ''' <summary>
    ''' Reads one entry by user code and entry number. Only the pair (0, 0) is rejected up front:
    ''' (5, 0) and (0, 12) both pass this guard and go to the data layer, which decides what a zero
    ''' means.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer,
                          ByRef NoLanCcBancaria As Integer) As LanCcBancariaBO
        ' And evaluates both sides. The result is True only when both codes are zero.
        If (CdPessoaUsuaria = 0 And NoLanCcBancaria = 0) Then
            Throw New Exception("Erro na consulta da LanCcBancaria, não foi informado o código para pesquisa")
        End If
        Dim LanCcBancariaDAL As ILanCcBancariaDAL = FabricaDeDados.FabricarLanCcBancariaDAL()
        Dim DR As Common.DbDataReader
        Dim LanCcBancariaBO As LanCcBancariaBO = Nothing
        Try

            ' Same order as Consultar: open, check access, then query, so _acessoPermitido sees an
            ' open connection.
            BDados.AbrirConexao()

            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DR = LanCcBancariaDAL._obter(BDados, CdPessoaUsuaria, NoLanCcBancaria)

            ' Only the first row is mapped. Any further rows from the reader are left unread.
            If DR.Read Then
                LanCcBancariaBO = New LanCcBancariaBO(BDados)
                With LanCcBancariaBO
                    If DR.Item("Cd_Agencia") IsNot DBNull.Value Then
                        .CdAgencia = DR.Item("Cd_Agencia")
                    Else
                        .CdAgencia = 0
                    End If
                    If DR.Item("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = DR.Item("Cd_Banco")
                    Else
                        .CdBanco = 0
                    End If
                    If DR.Item("Cd_Conta") IsNot DBNull.Value Then
                        .CdConta = DR.Item("Cd_Conta")
                    Else
                        .CdConta = 0
                    End If
                    If DR.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = DR.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If DR.Item("Cd_TipoLanCCBancaria") IsNot DBNull.Value Then
                        .CdTipoLanCCBancaria = DR.Item("Cd_TipoLanCCBancaria")
                    Else
                        .CdTipoLanCCBancaria = 0
                    End If
                    If DR.Item("Ds_Historico") IsNot DBNull.Value Then
                        .DsHistorico = DR.Item("Ds_Historico")
                    Else
                        .DsHistorico = String.Empty
                    End If
                    If DR.Item("Dt_LanPrevisto") IsNot DBNull.Value Then
                        .DtLanPrevisto = DR.Item("Dt_LanPrevisto")
                    Else
                        .DtLanPrevisto = Nothing
                    End If
                    If DR.Item("Dt_LanRealizado") IsNot DBNull.Value Then
                        .DtLanRealizado = DR.Item("Dt_LanRealizado")
                    Else
                        .DtLanRealizado = Nothing
                    End If
                    If DR.Item("Ic_Conciliado") IsNot DBNull.Value Then
                        .IcConciliado = DR.Item("Ic_Conciliado")
                    Else
                        .IcConciliado = False
                    End If
                    If DR.Item("Ic_LancamentoFeitoPeloSistema") IsNot DBNull.Value Then
                        .IcLancamentoFeitoPeloSistema = DR.Item("Ic_LancamentoFeitoPeloSistema")
                    Else
                        .IcLancamentoFeitoPeloSistema = False
                    End If
                    If DR.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DR.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If DR.Item("Id_Lancamento") IsNot DBNull.Value Then
                        .IdLancamento = DR.Item("Id_Lancamento")
                    Else
                        .IdLancamento = String.Empty
                    End If
                    If DR.Item("Nm_Favorecido") IsNot DBNull.Value Then
                        .NmFavorecido = DR.Item("Nm_Favorecido")
                    Else
                        .NmFavorecido = String.Empty
                    End If
                    If DR.Item("No_LanCcBancaria") IsNot DBNull.Value Then
                        .NoLanCcBancaria = DR.Item("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = 0
                    End If
                    If DR.Item("Vl_Lancamento") IsNot DBNull.Value Then
                        .VlLancamento = DR.Item("Vl_Lancamento")
                    Else
                        .VlLancamento = 0
                    End If
                    If DR.Item("Vl_Saldo") IsNot DBNull.Value Then
                        .VlSaldo = DR.Item("Vl_Saldo")
                    Else
                        .VlSaldo = 0
                    End If
                    If DR.Item("Nm_TipoLanCCBancaria") IsNot DBNull.Value Then
                        .NmTipoLanCcBancaria = DR.Item("Nm_TipoLanCCBancaria")
                    Else
                        .NmTipoLanCcBancaria = String.Empty
                    End If
                    If DR.Item("Cd_ConciliacaoOFX") IsNot DBNull.Value Then
                        .CdConciliacaoOFX = DR.Item("Cd_ConciliacaoOFX")
                    Else
                        .CdConciliacaoOFX = 0
                    End If
                    If DR.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DR.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If DR IsNot Nothing Then
                DR.Close()
            End If
        End Try
        ' Nothing when DR.Read found no row, so a caller must test the result before using it.
        Return LanCcBancariaBO
    End Function

    ''' <summary>
    ''' Same filters and mapping as Consultar, but BDados is never opened or closed here, so the
    ''' caller must already hold it open and keeps control of when it closes. Unlike Consultar, it
    ''' does not fill NmTipoLanCcBancaria, which keeps whatever value the new BO gives it.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,
                              Optional ByVal NoLanCcBancaria As Integer = 0,
                              Optional ByVal DtInicial As DateTime = #12:00:00 AM#,
                              Optional ByVal DtFinal As DateTime = #12:00:00 AM#) As List(Of LanCcBancariaBO)
        Dim LanCcBancariaDAL As ILanCcBancariaDAL = FabricaDeDados.FabricarLanCcBancariaDAL()
        Dim DR As Common.DbDataReader = Nothing
        Dim LanCcBancariaBOList As New List(Of LanCcBancariaBO)
        Try


            ' The access check still runs, and it still passes BDados to Contexto._obterUsuario on
            ' the caller's open connection.
            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DR = LanCcBancariaDAL._consultar(BDados, CdPessoaUsuaria, NoLanCcBancaria, DtInicial, DtFinal)

            Do While DR.Read
                Dim LanCcBancariaBO As LanCcBancariaBO
                LanCcBancariaBO = New LanCcBancariaBO(BDados)
                With LanCcBancariaBO
                    If DR.Item("Cd_Agencia") IsNot DBNull.Value Then
                        .CdAgencia = DR.Item("Cd_Agencia")
                    Else
                        .CdAgencia = 0
                    End If
                    If DR.Item("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = DR.Item("Cd_Banco")
                    Else
                        .CdBanco = 0
                    End If
                    If DR.Item("Cd_Conta") IsNot DBNull.Value Then
                        .CdConta = DR.Item("Cd_Conta")
                    Else
                        .CdConta = 0
                    End If
                    If DR.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = DR.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If DR.Item("Cd_TipoLanCCBancaria") IsNot DBNull.Value Then
                        .CdTipoLanCCBancaria = DR.Item("Cd_TipoLanCCBancaria")
                    Else
                        .CdTipoLanCCBancaria = 0
                    End If
                    If DR.Item("Ds_Historico") IsNot DBNull.Value Then
                        .DsHistorico = DR.Item("Ds_Historico")
                    Else
                        .DsHistorico = String.Empty
                    End If
                    If DR.Item("Dt_LanPrevisto") IsNot DBNull.Value Then
                        .DtLanPrevisto = DR.Item("Dt_LanPrevisto")
                    Else
                        .DtLanPrevisto = Nothing
                    End If
                    If DR.Item("Dt_LanRealizado") IsNot DBNull.Value Then
                        .DtLanRealizado = DR.Item("Dt_LanRealizado")
                    Else
                        .DtLanRealizado = Nothing
                    End If
                    If DR.Item("Ic_Conciliado") IsNot DBNull.Value Then
                        .IcConciliado = DR.Item("Ic_Conciliado")
                    Else
                        .IcConciliado = False
                    End If
                    If DR.Item("Ic_LancamentoFeitoPeloSistema") IsNot DBNull.Value Then
                        .IcLancamentoFeitoPeloSistema = DR.Item("Ic_LancamentoFeitoPeloSistema")
                    Else
                        .IcLancamentoFeitoPeloSistema = False
                    End If
                    If DR.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DR.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If DR.Item("Id_Lancamento") IsNot DBNull.Value Then
                        .IdLancamento = DR.Item("Id_Lancamento")
                    Else
                        .IdLancamento = String.Empty
                    End If
                    If DR.Item("Nm_Favorecido") IsNot DBNull.Value Then
                        .NmFavorecido = DR.Item("Nm_Favorecido")
                    Else
                        .NmFavorecido = String.Empty
                    End If
                    If DR.Item("No_LanCcBancaria") IsNot DBNull.Value Then
                        .NoLanCcBancaria = DR.Item("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = 0
                    End If
                    If DR.Item("Vl_Lancamento") IsNot DBNull.Value Then
                        .VlLancamento = DR.Item("Vl_Lancamento")
                    Else
                        .VlLancamento = 0
                    End If
                    If DR.Item("Vl_Saldo") IsNot DBNull.Value Then
                        .VlSaldo = DR.Item("Vl_Saldo")
                    Else
                        .VlSaldo = 0
                    End If
                    If DR.Item("Cd_ConciliacaoOFX") IsNot DBNull.Value Then
                        .CdConciliacaoOFX = DR.Item("Cd_ConciliacaoOFX")
                    Else
                        .CdConciliacaoOFX = 0
                    End If
                    If DR.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DR.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                LanCcBancariaBOList.Add(LanCcBancariaBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed. The connection stays in whatever state the caller left
            ' it.
            If DR IsNot Nothing Then
                DR.Close()
            End If
        End Try
        Return LanCcBancariaBOList
    End Function
    ''' <summary>
    ''' Connection-free counterpart of Obter. It has the same (0, 0) guard and the same single-row
    ''' read, and it also leaves NmTipoLanCcBancaria unmapped. The caller must have opened BDados
    ''' beforehand.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer,
                           ByRef NoLanCcBancaria As Integer) As LanCcBancariaBO
        If (CdPessoaUsuaria = 0 And NoLanCcBancaria = 0) Then
            Throw New Exception("Erro na consulta da LanCcBancaria, não foi informado o código para pesquisa")
        End If
        Dim LanCcBancariaDAL As ILanCcBancariaDAL = FabricaDeDados.FabricarLanCcBancariaDAL()
        Dim DR As Common.DbDataReader
        Dim LanCcBancariaBO As LanCcBancariaBO = Nothing
        Try


            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Runs on the caller's connection; nothing here opens it.
            DR = LanCcBancariaDAL._obter(BDados, CdPessoaUsuaria, NoLanCcBancaria)

            If DR.Read Then
                LanCcBancariaBO = New LanCcBancariaBO(BDados)
                With LanCcBancariaBO
                    If DR.Item("Cd_Agencia") IsNot DBNull.Value Then
                        .CdAgencia = DR.Item("Cd_Agencia")
                    Else
                        .CdAgencia = 0
                    End If
                    If DR.Item("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = DR.Item("Cd_Banco")
                    Else
                        .CdBanco = 0
                    End If
                    If DR.Item("Cd_Conta") IsNot DBNull.Value Then
                        .CdConta = DR.Item("Cd_Conta")
                    Else
                        .CdConta = 0
                    End If
                    If DR.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = DR.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If DR.Item("Cd_TipoLanCCBancaria") IsNot DBNull.Value Then
                        .CdTipoLanCCBancaria = DR.Item("Cd_TipoLanCCBancaria")
                    Else
                        .CdTipoLanCCBancaria = 0
                    End If
                    If DR.Item("Ds_Historico") IsNot DBNull.Value Then
                        .DsHistorico = DR.Item("Ds_Historico")
                    Else
                        .DsHistorico = String.Empty
                    End If
                    If DR.Item("Dt_LanPrevisto") IsNot DBNull.Value Then
                        .DtLanPrevisto = DR.Item("Dt_LanPrevisto")
                    Else
                        .DtLanPrevisto = Nothing
                    End If
                    If DR.Item("Dt_LanRealizado") IsNot DBNull.Value Then
                        .DtLanRealizado = DR.Item("Dt_LanRealizado")
                    Else
                        .DtLanRealizado = Nothing
                    End If
                    If DR.Item("Ic_Conciliado") IsNot DBNull.Value Then
                        .IcConciliado = DR.Item("Ic_Conciliado")
                    Else
                        .IcConciliado = False
                    End If
                    If DR.Item("Ic_LancamentoFeitoPeloSistema") IsNot DBNull.Value Then
                        .IcLancamentoFeitoPeloSistema = DR.Item("Ic_LancamentoFeitoPeloSistema")
                    Else
                        .IcLancamentoFeitoPeloSistema = False
                    End If
                    If DR.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DR.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If DR.Item("Id_Lancamento") IsNot DBNull.Value Then
                        .IdLancamento = DR.Item("Id_Lancamento")
                    Else
                        .IdLancamento = String.Empty
                    End If
                    If DR.Item("Nm_Favorecido") IsNot DBNull.Value Then
                        .NmFavorecido = DR.Item("Nm_Favorecido")
                    Else
                        .NmFavorecido = String.Empty
                    End If
                    If DR.Item("No_LanCcBancaria") IsNot DBNull.Value Then
                        .NoLanCcBancaria = DR.Item("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = 0
                    End If
                    If DR.Item("Vl_Lancamento") IsNot DBNull.Value Then
                        .VlLancamento = DR.Item("Vl_Lancamento")
                    Else
                        .VlLancamento = 0
                    End If
                    If DR.Item("Vl_Saldo") IsNot DBNull.Value Then
                        .VlSaldo = DR.Item("Vl_Saldo")
                    Else
                        .VlSaldo = 0
                    End If
                    If DR.Item("Cd_ConciliacaoOFX") IsNot DBNull.Value Then
                        .CdConciliacaoOFX = DR.Item("Cd_ConciliacaoOFX")
                    Else
                        .CdConciliacaoOFX = 0
                    End If
                    If DR.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DR.Item("No_CheckSum")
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
        ' Nothing when the data layer returned no row.
        Return LanCcBancariaBO
    End Function

    ''' <summary>
    ''' Saves a list in one new transaction. Only entities whose FoiAtualizado is True are written;
    ''' the others are skipped without a database call.
    ''' </summary>
    Public Sub Salvar(ByRef LanCcBancariaBO As List(Of LanCcBancariaBO))
        Try
            ' The access check uses a short-lived connection that is closed again before the
            ' TransactionScope starts, so the later open happens while the new scope is the
            ' ambient transaction.
            BDados.AbrirConexao()
            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            ' RequiresNew starts a transaction independent of any surrounding one. If any _salvar
            ' throws, Complete is skipped and disposing the scope rolls back every save already
            ' done in the loop.
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each Entidade In LanCcBancariaBO
                    If (Entidade.FoiAtualizado) Then
                        ' DefinirBDados points the entity at this connection right before _salvar,
                        ' so each save uses the connection opened inside the scope.
                        Entidade.DefinirBDados(BDados)
                        Entidade._salvar()
                    End If
                Next
                ' Complete marks the work for commit; the commit itself happens when the Using
                ' block disposes the scope.
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes whichever connection is open: the one from inside the scope, or the first one
            ' if the access check threw.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-entity save. Unlike the list overload it does not test FoiAtualizado, so _salvar is
    ''' always called once access is granted.
    ''' </summary>
    Public Sub Salvar(ByRef LanCcBancariaBO As LanCcBancariaBO)
        Try
            BDados.AbrirConexao()
            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            ' Same close-then-reopen pattern as the list overload, so the save runs in its own new
            ' transaction and is rolled back if _salvar throws.
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                LanCcBancariaBO.DefinirBDados(Me.BDados)
                LanCcBancariaBO._salvar()
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns a new LanCcBancariaBO bound to this connection after the Alterar access check. The
    ''' Return inside Try still runs Finally, so the connection is closed before the caller receives
    ''' the object.
    ''' </summary>
    Public Function Novo() As LanCcBancariaBO
        Try
            BDados.AbrirConexao()
            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New LanCcBancariaBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Inserts one entry with no TransactionScope and passes back the Integer that the entity's
    ''' _incluir returns. Access is checked under the name Incluir, not Alterar.
    ''' </summary>
    Public Function Incluir(ByRef LanCcBancaria As LanCcBancariaBO) As Integer
        Try
            BDados.AbrirConexao()
            If Me._acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' The entity must be given this connection before _incluir, because it may have been
            ' created by Novo with the same object, which is closed by now, or built elsewhere.
            LanCcBancaria.DefinirBDados(BDados)
            Return LanCcBancaria._incluir
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Updates one entry through the entity's _alterar on this connection. The Alterar access check
    ''' applies and no transaction scope is used.
    ''' </summary>
    Public Sub Alterar(ByRef LanCcBancaria As LanCcBancariaBO)
        Try
            BDados.AbrirConexao()
            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            LanCcBancaria.DefinirBDados(BDados)
            LanCcBancaria._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every entity in the list in one new transaction. Unlike the list Salvar there is no
    ''' FoiAtualizado filter. If any _excluir throws, Complete is skipped and the deletions already
    ''' made roll back.
    ''' </summary>
    Public Sub Excluir(ByRef LanCcBancariaBO As List(Of LanCcBancariaBO), _
                       Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Me._acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            ' Closed before the scope so that the reopen at the start of the Using block happens
            ' inside the new transaction.
            BDados.FecharConexao()
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each Entidade In LanCcBancariaBO
                    Entidade.DefinirBDados(BDados)
                    Entidade._excluir()
                Next
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-entity delete in its own new transaction, with the same access check and
    ''' close-then-reopen order as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef LanCcBancariaBO As LanCcBancariaBO, _
                       Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Me._acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                LanCcBancariaBO.DefinirBDados(BDados)
                LanCcBancariaBO._excluir()
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Builds a new LancamentoFluxoCaixaBP for the VALOR_SISTEMAS_APP module with the same user,
    ''' whichever module this instance was created for. ConciliarLancamentoBancario uses it to
    ''' generate cash-flow entries.
    ''' </summary>
    Public Function _LancamentoFluxoCaixaBP() As LancamentoFluxoCaixaBP
        Return New LancamentoFluxoCaixaBP(Comum.Enumerador.ModuloSistema.VALOR_SISTEMAS_APP, Me.usuarioVO)
    End Function
    ''' <summary>
    ''' Like the function above, this returns a fresh DepositoCCBancariaBP for VALOR_SISTEMAS_APP
    ''' with this instance's user. Each call creates a new object.
    ''' </summary>
    Public Function _DepositoCCBancariaBP() As DepositoCCBancariaBP
        Return New DepositoCCBancariaBP(Comum.Enumerador.ModuloSistema.VALOR_SISTEMAS_APP, Me.usuarioVO)
    End Function
    ''' <summary>
    ''' Returns a fresh LanCaixaGeralBP for VALOR_SISTEMAS_APP with this instance's user. Nothing is
    ''' cached between calls.
    ''' </summary>
    Public Function _LanCaixaGeralBP() As LanCaixaGeralBP
        Return New LanCaixaGeralBP(Comum.Enumerador.ModuloSistema.VALOR_SISTEMAS_APP, Me.usuarioVO)
    End Function

    ''' <summary>
    ''' Contexto._obterUsuario is called first with this user and connection, whatever name is
    ''' passed. Each of the names Consultar, Incluir, Alterar, Excluir and Impremir then yields
    ''' True, and any other name throws instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim acessoPermitido As Boolean = False
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        Select Case dsMetodo
            Case "Consultar"
                acessoPermitido = True
            Case "Incluir"
                acessoPermitido = True
            Case "Alterar"
                acessoPermitido = True
            Case "Excluir"
                acessoPermitido = True
            Case "Impremir"
                acessoPermitido = True
            Case Else
                ' The message carries the name that was passed. For example, a call with "Listar"
                ' reaches this branch and throws with that text.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return acessoPermitido
    End Function
    ''' <summary>
    ''' Lists the entries that the data layer associates with NoReceita and fills only four fields:
    ''' entry number, type name, Id_Lancamento and value. The other properties keep whatever values
    ''' the new BO gives them. This method does not call _acessoPermitido.
    ''' </summary>
    Public Function ConsultarLancamentoBancario(ByVal CdPessoaUsuaria As Integer, NoReceita As Integer) As List(Of LanCcBancariaBO)
        Dim LanCcBancariaDAL As ILanCcBancariaDAL = FabricaDeDados.FabricarLanCcBancariaDAL()
        Dim DR As Common.DbDataReader = Nothing
        Dim LanCcBancariaBOList As New List(Of LanCcBancariaBO)
        Try

            BDados.AbrirConexao()

            ' The connection is opened just above and closed in Finally, so this method must not
            ' be called from inside a caller that expects its connection to remain open.
            DR = LanCcBancariaDAL._consultarLancamentoBancarioReceita(BDados, CdPessoaUsuaria, NoReceita)

            Do While DR.Read
                Dim LanCcBancariaBO As LanCcBancariaBO
                LanCcBancariaBO = New LanCcBancariaBO(BDados)
                With LanCcBancariaBO

                    If DR.Item("No_LanCcBancaria") IsNot DBNull.Value Then
                        .NoLanCcBancaria = DR.Item("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = 0
                    End If
                    If DR.Item("Nm_TipoLanCcBancaria") IsNot DBNull.Value Then
                        .NmTipoLanCcBancaria = DR.Item("Nm_TipoLanCcBancaria")
                    Else
                        .NmTipoLanCcBancaria = String.Empty
                    End If
                    If DR.Item("Id_Lancamento") IsNot DBNull.Value Then
                        .IdLancamento = DR.Item("Id_Lancamento")
                    Else
                        .IdLancamento = String.Empty
                    End If
                    If DR.Item("Vl_Lancamento") IsNot DBNull.Value Then
                        .VlLancamento = DR.Item("Vl_Lancamento")
                    Else
                        .VlLancamento = 0
                    End If


                End With
                LanCcBancariaBOList.Add(LanCcBancariaBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If DR IsNot Nothing Then
                DR.Close()
            End If
        End Try
        Return LanCcBancariaBOList
    End Function
    ''' <summary>
    ''' Lists entries through the data layer's _cosultarLancamentoCaixaGeralPorContaAPagar for one
    ''' NoContasAPagar. It maps the account, flag, date and value columns plus Nm_Pessoa into
    ''' NmPessoa, but not Nm_TipoLanCCBancaria, Cd_ConciliacaoOFX or No_CheckSum. There is no access
    ''' check.
    ''' </summary>
    Public Function ConsultarLancamentoBancarioPorContaAPagar(ByVal CdPessoaUsuaria As Integer, NoContasAPagar As Integer) As List(Of LanCcBancariaBO)
        Dim LanCcBancariaDAL As ILanCcBancariaDAL = FabricaDeDados.FabricarLanCcBancariaDAL()
        Dim DR As Common.DbDataReader = Nothing
        Dim LanCcBancariaBOList As New List(Of LanCcBancariaBO)
        Try

            BDados.AbrirConexao()

            DR = LanCcBancariaDAL._cosultarLancamentoCaixaGeralPorContaAPagar(BDados, CdPessoaUsuaria, NoContasAPagar)

            Do While DR.Read
                Dim LanCcBancariaBO As LanCcBancariaBO
                LanCcBancariaBO = New LanCcBancariaBO(BDados)
                With LanCcBancariaBO
                    If DR.Item("Cd_Agencia") IsNot DBNull.Value Then
                        .CdAgencia = DR.Item("Cd_Agencia")
                    Else
                        .CdAgencia = 0
                    End If
                    If DR.Item("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = DR.Item("Cd_Banco")
                    Else
                        .CdBanco = 0
                    End If
                    If DR.Item("Cd_Conta") IsNot DBNull.Value Then
                        .CdConta = DR.Item("Cd_Conta")
                    Else
                        .CdConta = 0
                    End If
                    If DR.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = DR.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If DR.Item("Cd_TipoLanCCBancaria") IsNot DBNull.Value Then
                        .CdTipoLanCCBancaria = DR.Item("Cd_TipoLanCCBancaria")
                    Else
                        .CdTipoLanCCBancaria = 0
                    End If
                    If DR.Item("Ds_Historico") IsNot DBNull.Value Then
                        .DsHistorico = DR.Item("Ds_Historico")
                    Else
                        .DsHistorico = String.Empty
                    End If
                    If DR.Item("Dt_LanPrevisto") IsNot DBNull.Value Then
                        .DtLanPrevisto = DR.Item("Dt_LanPrevisto")
                    Else
                        .DtLanPrevisto = Nothing
                    End If
                    If DR.Item("Dt_LanRealizado") IsNot DBNull.Value Then
                        .DtLanRealizado = DR.Item("Dt_LanRealizado")
                    Else
                        .DtLanRealizado = Nothing
                    End If
                    If DR.Item("Ic_Conciliado") IsNot DBNull.Value Then
                        .IcConciliado = DR.Item("Ic_Conciliado")
                    Else
                        .IcConciliado = False
                    End If
                    If DR.Item("Ic_LancamentoFeitoPeloSistema") IsNot DBNull.Value Then
                        .IcLancamentoFeitoPeloSistema = DR.Item("Ic_LancamentoFeitoPeloSistema")
                    Else
                        .IcLancamentoFeitoPeloSistema = False
                    End If
                    If DR.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DR.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If DR.Item("Id_Lancamento") IsNot DBNull.Value Then
                        .IdLancamento = DR.Item("Id_Lancamento")
                    Else
                        .IdLancamento = String.Empty
                    End If
                    If DR.Item("Nm_Favorecido") IsNot DBNull.Value Then
                        .NmFavorecido = DR.Item("Nm_Favorecido")
                    Else
                        .NmFavorecido = String.Empty
                    End If
                    If DR.Item("No_LanCcBancaria") IsNot DBNull.Value Then
                        .NoLanCcBancaria = DR.Item("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = 0
                    End If
                    If DR.Item("Vl_Lancamento") IsNot DBNull.Value Then
                        .VlLancamento = DR.Item("Vl_Lancamento")
                    Else
                        .VlLancamento = 0
                    End If
                    If DR.Item("Vl_Saldo") IsNot DBNull.Value Then
                        .VlSaldo = DR.Item("Vl_Saldo")
                    Else
                        .VlSaldo = 0
                    End If
                    If DR.Item("Nm_Pessoa") IsNot DBNull.Value Then
                        .NmPessoa = DR.Item("Nm_Pessoa")
                    Else
                        .NmPessoa = String.Empty
                    End If

                End With
                LanCcBancariaBOList.Add(LanCcBancariaBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If DR IsNot Nothing Then
                DR.Close()
            End If
        End Try
        Return LanCcBancariaBOList
    End Function

    ''' <summary>
    ''' Passes all seven filters to the data layer unchanged and maps a different column set from
    ''' Consultar: it adds DsObservacao and Cd_Usuario and leaves out the Ic_ flags and No_CheckSum.
    ''' DesconciliarLancamentoBancario calls it with only the user, CdConciliacaoOFX and
    ''' IcConciliado True set, to collect every entry of one conciliation.
    ''' </summary>
    Public Function ConsultarLancamentoBancarioConciliacao(ByVal CdPessoaUsuaria As Integer, CdConBan As Integer,
                                                          DtInicio As Date, DtFinal As Date,
                                                          DsHistorico As String, CdConciliacaoOFX As Integer, IcConciliado As Boolean) As List(Of LanCcBancariaBO)
        Dim LanCcBancariaDAL As ILanCcBancariaDAL = FabricaDeDados.FabricarLanCcBancariaDAL()
        Dim DR As Common.DbDataReader = Nothing
        Dim LanCcBancariaBOList As New List(Of LanCcBancariaBO)
        Try

            BDados.AbrirConexao()

            DR = LanCcBancariaDAL._consultarLancamentoBancarioConciliacao(BDados, CdPessoaUsuaria, CdConBan, DtInicio, DtFinal, DsHistorico, CdConciliacaoOFX, IcConciliado)

            Do While DR.Read
                Dim LanCcBancariaBO As LanCcBancariaBO
                LanCcBancariaBO = New LanCcBancariaBO(BDados)
                With LanCcBancariaBO

                    If DR.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = DR.Item("Cd_PessoaUsuaria")
                    Else
                        ' A null Cd_PessoaUsuaria becomes 1 here, while the other readers in this
                        ' class use 0 for the same column.
                        .CdPessoaUsuaria = 1
                    End If
                    If DR.Item("No_LanCcBancaria") IsNot DBNull.Value Then
                        .NoLanCcBancaria = DR.Item("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = 0
                    End If
                    If DR.Item("Nm_TipoLanCcBancaria") IsNot DBNull.Value Then
                        .NmTipoLanCcBancaria = DR.Item("Nm_TipoLanCcBancaria")
                    Else
                        .NmTipoLanCcBancaria = String.Empty
                    End If
                    If DR.Item("Id_Lancamento") IsNot DBNull.Value Then
                        .IdLancamento = DR.Item("Id_Lancamento")
                    Else
                        .IdLancamento = String.Empty
                    End If
                    If DR.Item("Vl_Lancamento") IsNot DBNull.Value Then
                        .VlLancamento = DR.Item("Vl_Lancamento")
                    Else
                        .VlLancamento = 0
                    End If

                    If DR.Item("Dt_LanPrevisto") IsNot DBNull.Value Then
                        .DtLanPrevisto = DR.Item("Dt_LanPrevisto")
                    Else
                        .DtLanPrevisto = Nothing
                    End If
                    If DR.Item("Dt_LanRealizado") IsNot DBNull.Value Then
                        .DtLanRealizado = DR.Item("Dt_LanRealizado")
                    Else
                        .DtLanRealizado = Nothing
                    End If
                    If DR.Item("Ds_Historico") IsNot DBNull.Value Then
                        .DsHistorico = DR.Item("Ds_Historico")
                    Else
                        .DsHistorico = String.Empty
                    End If
                    If DR.Item("Vl_Saldo") IsNot DBNull.Value Then
                        .VlSaldo = DR.Item("Vl_Saldo")
                    Else
                        .VlSaldo = 0
                    End If

                    If DR.Item("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = DR.Item("Cd_Banco")
                    Else
                        .CdBanco = 0
                    End If

                    If DR.Item("Cd_Agencia") IsNot DBNull.Value Then
                        .CdAgencia = DR.Item("Cd_Agencia")
                    Else
                        .CdAgencia = 0
                    End If

                    If DR.Item("Cd_Conta") IsNot DBNull.Value Then
                        .CdConta = DR.Item("Cd_Conta")
                    Else
                        .CdConta = 0
                    End If

                    ' Read under the column name DsObservacao, without the underscore used by the
                    ' other columns, so the query must return a column with that name.
                    If DR.Item("DsObservacao") IsNot DBNull.Value Then
                        .DsObservacao = DR.Item("DsObservacao")
                    Else
                        .DsObservacao = String.Empty
                    End If

                    If DR.Item("Cd_ConciliacaoOFX") IsNot DBNull.Value Then
                        .CdConciliacaoOFX = DR.Item("Cd_ConciliacaoOFX")
                    Else
                        .CdConciliacaoOFX = 0
                    End If
                    ' Cd_Usuario goes into CdUsuarioConciliacao, not into a field describing the
                    ' entry's own author.
                    If DR.Item("Cd_Usuario") IsNot DBNull.Value Then
                        .CdUsuarioConciliacao = DR.Item("Cd_Usuario")
                    Else
                        .CdUsuarioConciliacao = 0
                    End If

                End With
                LanCcBancariaBOList.Add(LanCcBancariaBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If DR IsNot Nothing Then
                DR.Close()
            End If
        End Try
        ' Empty when no entry matches. DesconciliarLancamentoBancario then builds "()" from this
        ' result.
        Return LanCcBancariaBOList
    End Function

    ''' <summary>
    ''' Conciliates entries in one new transaction. When DsListExtratos is not empty it first
    ''' inserts a ConciliacaoOFXBO record. The data layer then marks the entries in
    ''' DsListNoLancamentos with that code and DtConciliacao, and cash-flow entries are generated
    ''' for the same list. Returns False without committing if the data layer reports failure, and
    ''' rethrows any exception after the rollback.
    ''' </summary>
    Public Function ConciliarLancamentoBancario(ByVal CdPessoaUsuaria As Integer,
                                                ByVal DtConciliacao As Date,
                                                ByVal DsListExtratos As String,
                                                ByVal DsListNoLancamentos As String) As Boolean
        Dim LanCcBancariaDAL As ILanCcBancariaDAL = FabricaDeDados.FabricarLanCcBancariaDAL()
        Try

            ' Stays 0 when DsListExtratos is empty, so the data layer then receives 0 as the
            ' conciliation code.
            Dim CdConciliacaoOFX As Integer
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                ' Opened inside the scope, so the record insert, the marking and the cash-flow
                ' generation all run under the new transaction.
                BDados.AbrirConexao()
                If DsListExtratos <> String.Empty Then

                    Dim ConciliacaoOFXBO As New ConciliacaoOFXBO(BDados)
                    With ConciliacaoOFXBO
                        ' The record's owner and user come from Contexto rather than from the
                        ' CdPessoaUsuaria argument.
                        .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                        .CdUsuario = Contexto.CdUsuario
                        ' Now.Date keeps only the day, so the record's update date has no time
                        ' part.
                        .DtAtualizacao = Now.Date
                        .NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.INCLUSAO
                        CdConciliacaoOFX = ._incluir()
                    End With

                    ' A non-positive code from _incluir aborts the run. The throw skips Complete,
                    ' so nothing done in this scope is committed.
                    If CdConciliacaoOFX <= 0 Then Throw New Exception("Falha ao incluir a Conciliação. ")

                End If

                ' The same DsListNoLancamentos string is passed here and then to
                ' _gerarLancamentoFluxoCaixa, so both steps act on the same entries.
                If LanCcBancariaDAL._conciliarLancamentoBancario(BDados, CdPessoaUsuaria, CdConciliacaoOFX, DtConciliacao, DsListExtratos, DsListNoLancamentos) = False Then
                    ' Returning inside the Using block disposes the scope without Complete, which
                    ' rolls back the conciliation record inserted above.
                    Return False
                End If

                ' gerar lancamentos no Fluxo de Caixa.
                _LancamentoFluxoCaixaBP._gerarLancamentoFluxoCaixa(CdPessoaUsuaria, DsListNoLancamentos)

                ' Reached only after the insert, the marking and the cash-flow step have all
                ' succeeded. The commit happens as the Using block disposes the scope.
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        ' True only when the scope was completed.
        Return True
    End Function

    ''' <summary>
    ''' Undoes a conciliation. If the entry belongs to a conciliation record (CdConciliacaoOFX &gt;
    ''' 0), every entry of that record is released together and the record is then deleted.
    ''' Otherwise only this entry's number is sent. The release and the record deletion are not
    ''' wrapped in a TransactionScope.
    ''' </summary>
    Public Function DesconciliarLancamentoBancario(ByVal LanCcBancarioBO As LanCcBancariaBO) As Boolean

        Dim LanCcBancariaDAL As ILanCcBancariaDAL = FabricaDeDados.FabricarLanCcBancariaDAL()
        Try

            Dim NoLanCcBancaria As String

            If LanCcBancarioBO.CdConciliacaoOFX > 0 Then
                ' Nothing as an Integer or Date argument means 0 or the Date default, so only the
                ' user, the conciliation code and IcConciliado True narrow this query. The call
                ' opens and closes the connection itself before the open further down.
                Dim ListLancCcBancarioBO As List(Of LanCcBancariaBO) = Me.ConsultarLancamentoBancarioConciliacao(LanCcBancarioBO.CdPessoaUsuaria,
                                                                                                              Nothing, Nothing, Nothing,
                                                                                                              String.Empty,
                                                                                                              LanCcBancarioBO.CdConciliacaoOFX, True)
                ' Example: entries 12, 15 and 20 give "12,15,20", which is sent below as
                ' "(12,15,20)". An empty result gives "()".
                Dim ListNoLanc As IEnumerable(Of Integer) = From lanc In ListLancCcBancarioBO Select NoLanc = lanc.NoLanCcBancaria
                NoLanCcBancaria = String.Join(",", ListNoLanc)
            Else
                ' Integer-to-String conversion: entry 7 becomes "7" and is sent as "(7)".
                NoLanCcBancaria = LanCcBancarioBO.NoLanCcBancaria
            End If


            BDados.AbrirConexao()


            ' The number list is wrapped in parentheses here before it reaches the data layer. A
            ' False result returns False and leaves the conciliation record in place.
            If LanCcBancariaDAL._desconciliarLancamentoBancario(BDados,
                                                                LanCcBancarioBO.CdPessoaUsuaria,
                                                                LanCcBancarioBO.CdConciliacaoOFX,
                                                                "(" & NoLanCcBancaria & ")") Then

                ' The record is deleted only after its entries have been released, and only for
                ' entries that were linked to a record.
                If LanCcBancarioBO.CdConciliacaoOFX > 0 Then

                    'excluir a concilicao 
                    Dim ConciliacaoOFXBO As New ConciliacaoOFXBO(BDados)

                    With ConciliacaoOFXBO
                        .CdPessoaUsuaria = LanCcBancarioBO.CdPessoaUsuaria
                        .CdConciliacaoOFX = LanCcBancarioBO.CdConciliacaoOFX

                        ' _consultar loads the record by owner and code before _excluir removes
                        ' it, using the connection opened above.
                        ._consultar()
                        ._excluir()
                    End With

                End If

            Else
                Return False
            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

        ' True when the data layer released the entries and, for a linked entry, the record was
        ' deleted without an exception.
        Return True
    End Function
End Class
