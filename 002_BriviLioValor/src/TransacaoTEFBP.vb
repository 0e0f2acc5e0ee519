' Reads and writes TransacaoTEF records through one BancoDeDados object, _BDados. Every method,
' every DAL call and every TransacaoTEFBO created here share that object. Public methods open the
' connection, run a permission check through _acessoPermitido where they have one, call a DAL
' object from FabricaDeDados, and close the connection in Finally. The Friend methods with a
' leading underscore do the same work but never open or close the connection, so their caller must
' already hold it open. Read methods turn each DbDataReader row into a TransacaoTEFBO and put
' typed defaults in place of NULL columns. Salvar and Excluir reopen the connection inside a new
' TransactionScope, so all their writes commit or roll back together.
Imports System.Data.Common
Imports System.Transactions
Public Class TransacaoTEFBP


    ''' <summary>
    ''' The single connection object for this instance. It is passed to each DAL call and to each
    ''' TransacaoTEFBO built or saved here, so all of them act on the connection that the public
    ''' methods open and close.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Read only by _acessoPermitido, which looks the user up with it, and returned through the
    ''' usuarioVO property.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Always throws, so an instance can only come from a constructor that either names a module or
    ''' supplies a ready BancoDeDados.
    ''' </summary>
    Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TransacaoTEFBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a new BancoDeDados for the given module and keeps the user for the permission
    ''' lookups.
    ''' </summary>
    Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Each of the eleven Case lines passes the same module value it matched on to
        ' BancoDeDados, so the Select only decides whether a connection object is made at all. For
        ' a module value not listed, _BDados stays Nothing and the first method that touches
        ' BDados fails.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.ValorPosSitef : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorPosSitef, "")
            Case Comum.Enumerador.ModuloSistema.GERENCIAL : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.GERENCIAL, "")
            Case Comum.Enumerador.ModuloSistema.Arrecada : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Arrecada, "")
            Case Comum.Enumerador.ModuloSistema.Cadastro : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Cadastro, "")
            Case Comum.Enumerador.ModuloSistema.Integração : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Integração, "")
            Case Comum.Enumerador.ModuloSistema.sobreras : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.sobreras, "")
            Case Comum.Enumerador.ModuloSistema.BuscarPreco : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BuscarPreco, "")
            Case Comum.Enumerador.ModuloSistema.Atmatrix : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Atmatrix, "")
            Case Comum.Enumerador.ModuloSistema.NFCE : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFCE, "")
            Case Comum.Enumerador.ModuloSistema.NFe : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFe, "")
            Case Comum.Enumerador.ModuloSistema.App : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.App, "")
        End Select
        ' The user is stored whether or not a connection object was created above.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados that another class in the assembly already has, instead of creating
    ''' one. The Friend methods below never open or close the connection, so they expect this shared
    ''' object to be open when they are called.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub


    ''' <summary>
    ''' Returns _BDados itself, the same object the DAL calls and the created business objects
    ''' receive.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property


    Public Event AndamentoTransacaoTEF(ByVal DsAndamento As String)

    ''' <summary>
    ''' Opens the connection, checks the "Consultar" action, and passes every filter value to the
    ''' DAL unchanged. It then builds one TransacaoTEFBO per row, in the order the reader returns
    ''' them. What a 0 or False filter means is decided by the DAL; this method adds no filtering of
    ''' its own. When no rows match, the result is an empty list, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,
                             Optional ByVal NoBinCartao As Integer = 0,
                             Optional ByVal NoTransacaoTEF As Integer = 0,
                             Optional ByVal VlTransacao As Decimal = 0,
                             Optional ByVal NoAndamentoTransacaoTEF As Integer = 0,
                             Optional ByVal IcTransacaoTEFDeCancelamentoIsNULL As Boolean = False,
                             Optional ByVal IcTop5 As Boolean = False) As List(Of TransacaoTEFBO)

        Dim DAO As ITransacaoTEFDAL = FabricaDeDados.FabricarTransacaoTEFDAL()
        ' Starts as Nothing so the Finally block can tell whether a reader was ever obtained, for
        ' example when the permission check or the DAL call throws first.
        Dim dr As DbDataReader = Nothing
        Dim TransacaoTEFBOs As New List(Of TransacaoTEFBO)
        Try
            ' Opened before the permission check because _acessoPermitido passes BDados to the
            ' user lookup.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dr = DAO._consultar(BDados, CdPessoaUsuaria, NoBinCartao, NoTransacaoTEF, VlTransacao, NoAndamentoTransacaoTEF, IcTransacaoTEFDeCancelamentoIsNULL, IcTop5)
            Do While (dr.Read())
                ' Each object gets BDados, so later work through it uses this instance's
                ' connection object.
                Dim TransacaoTEFBO As New TransacaoTEFBO(BDados)
                ' Every column named below must be present in the DAL's result. A NULL column
                ' becomes a typed default: 0 for numbers and codes, String.Empty for text,
                ' DateTime.MinValue for dates and times, and False for Ic_Sincronizado and
                ' Ic_PreRecebimento. Values go from Object to the properties by implicit
                ' conversion, so a column whose type does not fit its property raises
                ' InvalidCastException and ends the whole read.
                With TransacaoTEFBO
                    If (dr("Cd_PessoaUsuaria") IsNot DBNull.Value) Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    ' A NULL date becomes DateTime.MinValue, so MinValue in a returned object
                    ' means the column was empty.
                    If (dr("Dt_Transacao") IsNot DBNull.Value) Then .DtTransacao = dr("Dt_Transacao") Else .DtTransacao = DateTime.MinValue
                    If (dr("Hr_TransacaoHost") IsNot DBNull.Value) Then .HrTransacaoHost = dr("Hr_TransacaoHost") Else .HrTransacaoHost = DateTime.MinValue
                    If (dr("Hr_TransacaoLocal") IsNot DBNull.Value) Then .HrTransacaoLocal = dr("Hr_TransacaoLocal") Else .HrTransacaoLocal = DateTime.MinValue
                    ' The NULL default here is String.Empty, so this flag is carried as text,
                    ' unlike Ic_Sincronizado on the next line, which falls back to False.
                    If (dr("Ic_ConciliadoComExtratoEletronicoCartao") IsNot DBNull.Value) Then .IcConciliadoComExtratoEletronicoCartao = dr("Ic_ConciliadoComExtratoEletronicoCartao") Else .IcConciliadoComExtratoEletronicoCartao = String.Empty
                    If (dr("Ic_Sincronizado") IsNot DBNull.Value) Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If (dr("Nm_Bandeira") IsNot DBNull.Value) Then .NmBandeira = dr("Nm_Bandeira") Else .NmBandeira = String.Empty
                    If (dr("Nm_Rede") IsNot DBNull.Value) Then .NmRede = dr("Nm_Rede") Else .NmRede = String.Empty
                    ' The NULL default is -1 rather than 0, so a stored 0 stays distinguishable
                    ' from a missing value.
                    If (dr("No_BDFezAtualizacao") IsNot DBNull.Value) Then .NoBDFezAtualizacao = dr("No_BDFezAtualizacao") Else .NoBDFezAtualizacao = -1
                    If (dr("No_BinCartao") IsNot DBNull.Value) Then .NoBinCartao = dr("No_BinCartao") Else .NoBinCartao = 0
                    If (dr("No_OrigemTransacao") IsNot DBNull.Value) Then .NoOrigemTransacao = dr("No_OrigemTransacao") Else .NoOrigemTransacao = 0
                    If (dr("No_Recebimento") IsNot DBNull.Value) Then .NoRecebimento = dr("No_Recebimento") Else .NoRecebimento = 0
                    If (dr("No_TipoParcelamento") IsNot DBNull.Value) Then .NoTipoParcelamento = dr("No_TipoParcelamento") Else .NoTipoParcelamento = 0
                    If (dr("No_TipoTransacao") IsNot DBNull.Value) Then .NoTipoTransacao = dr("No_TipoTransacao") Else .NoTipoTransacao = 0
                    ' No_Transacao and No_TransacaoCancelada fall back to String.Empty and are
                    ' handled as text, while No_TransacaoTEF below is numeric.
                    If (dr("No_Transacao") IsNot DBNull.Value) Then .NoTransacao = dr("No_Transacao") Else .NoTransacao = String.Empty
                    If (dr("No_TransacaoCancelada") IsNot DBNull.Value) Then .NoTransacaoCancelada = dr("No_TransacaoCancelada") Else .NoTransacaoCancelada = String.Empty
                    ' This numeric number, together with Cd_PessoaUsuaria, is the pair of keys
                    ' that Obter and IncluirOuAlterarTransacaoTEF look a record up by.
                    If (dr("No_TransacaoTEF") IsNot DBNull.Value) Then .NoTransacaoTEF = dr("No_TransacaoTEF") Else .NoTransacaoTEF = 0
                    If (dr("No_TransacaoTEFDeCancelamento") IsNot DBNull.Value) Then .NoTransacaoTEFDeCancelamento = dr("No_TransacaoTEFDeCancelamento") Else .NoTransacaoTEFDeCancelamento = 0
                    If (dr("Qt_Parcelas") IsNot DBNull.Value) Then .QtParcelas = dr("Qt_Parcelas") Else .QtParcelas = 0
                    If (dr("Vl_Desconto") IsNot DBNull.Value) Then .VlDesconto = dr("Vl_Desconto") Else .VlDesconto = 0
                    ' A NULL amount becomes 0. For example, a row with Vl_Transacao NULL and
                    ' Vl_Desconto 5 yields VlTransacao 0 and VlDesconto 5, so a zero amount may
                    ' mean a stored 0 or a missing one.
                    If (dr("Vl_Transacao") IsNot DBNull.Value) Then .VlTransacao = dr("Vl_Transacao") Else .VlTransacao = 0
                    If (dr("Vl_Troco") IsNot DBNull.Value) Then .VlTroco = dr("Vl_Troco") Else .VlTroco = 0
                    If (dr("No_BinCartao2") IsNot DBNull.Value) Then .NoBinCartao2 = dr("No_BinCartao2") Else .NoBinCartao2 = 0
                    If (dr("No_Identificacao") IsNot DBNull.Value) Then .NoIdentificacao = dr("No_Identificacao") Else .NoIdentificacao = 0
                    If (dr("No_AndamentoTransacaoTEF") IsNot DBNull.Value) Then .NoAndamentoTransacaoTEF = dr("No_AndamentoTransacaoTEF") Else .NoAndamentoTransacaoTEF = 0
                    If (dr("Ds_Autorizacao") IsNot DBNull.Value) Then .DsAutorizacao = dr("Ds_Autorizacao") Else .DsAutorizacao = String.Empty
                    If (dr("Cd_Abastecimento") IsNot DBNull.Value) Then .CdAbastecimento = dr("Cd_Abastecimento") Else .CdAbastecimento = 0
                    If (dr("Ds_MensagemOperador") IsNot DBNull.Value) Then .DsMensagemOperador = dr("Ds_MensagemOperador") Else .DsMensagemOperador = String.Empty
                    If (dr("Ds_ImpressaoVia1") IsNot DBNull.Value) Then .DsImpressaoVia1 = dr("Ds_ImpressaoVia1") Else .DsImpressaoVia1 = String.Empty
                    If (dr("Ds_ImpressaoVia2") IsNot DBNull.Value) Then .DsImpressaoVia2 = dr("Ds_ImpressaoVia2") Else .DsImpressaoVia2 = String.Empty
                    If (dr("Cd_TipoNF") IsNot DBNull.Value) Then .CdTipoNF = dr("Cd_TipoNF") Else .CdTipoNF = 0
                    If (dr("No_Nota") IsNot DBNull.Value) Then .NoNota = dr("No_Nota") Else .NoNota = 0
                    If (dr("Cd_ContaAReceber") IsNot DBNull.Value) Then .CdContaAReceber = dr("Cd_ContaAReceber") Else .CdContaAReceber = 0
                    If (dr("Cd_Caixa") IsNot DBNull.Value) Then .CdCaixa = dr("Cd_Caixa") Else .CdCaixa = 0
                    If (dr("Ic_PreRecebimento") IsNot DBNull.Value) Then .IcPreRecebimento = dr("Ic_PreRecebimento") Else .IcPreRecebimento = False
                    If (dr("Cd_BandeiraSitef") IsNot DBNull.Value) Then .CdBandeiraSitef = dr("Cd_BandeiraSitef") Else .CdBandeiraSitef = 0
                    If (dr("No_CheckSum") IsNot DBNull.Value) Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0

                End With
                ' The object is added only after every field is set. A failed conversion on any
                ' column leaves the loop through the rethrow, and the caller never receives the
                ' partial list.
                TransacaoTEFBOs.Add(TransacaoTEFBO)
            Loop
        Catch ex As Exception
            ' Rethrows to the caller; the Finally block below still runs first.
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection opened at the start of the method
            ' is always released.
            BDados.FecharConexao()
            If Not dr Is Nothing Then dr.Close()
        End Try
        ' Reached only when the read finished without an exception.
        Return TransacaoTEFBOs
    End Function


    ''' <summary>
    ''' Both keys must be non-zero. These checks run before any connection is opened and throw a
    ''' plain Exception, not ErroGenericoException. Only the first row is read: if the DAL returns
    ''' none the result is Nothing, and any further rows are ignored. Both ByRef parameters are only
    ''' read here.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef NoTransacaoTEF As Integer) As TransacaoTEFBO
        If CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da TransacaoTEF, não foi informado o código CdPessoaUsuaria para pesquisa")
        If NoTransacaoTEF = 0 Then Throw New Exception("Erro na consulta da TransacaoTEF, não foi informado o código NoTransacaoTEF para pesquisa")
        Dim DAO As ITransacaoTEFDAL = FabricaDeDados.FabricarTransacaoTEFDAL()
        Dim dr As DbDataReader
        Dim TransacaoTEFBO As TransacaoTEFBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dr = DAO._obter(BDados, CdPessoaUsuaria, NoTransacaoTEF)
            ' If rather than a loop, so at most one object is built.
            If (dr.Read()) Then
                ' The object exists only when a row was found, which is why the return value
                ' starts as Nothing.
                TransacaoTEFBO = New TransacaoTEFBO(BDados)
                With TransacaoTEFBO
                    If (dr("Cd_PessoaUsuaria") IsNot DBNull.Value) Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If (dr("Dt_Transacao") IsNot DBNull.Value) Then .DtTransacao = dr("Dt_Transacao") Else .DtTransacao = DateTime.MinValue
                    If (dr("Hr_TransacaoHost") IsNot DBNull.Value) Then .HrTransacaoHost = dr("Hr_TransacaoHost") Else .HrTransacaoHost = DateTime.MinValue
                    If (dr("Hr_TransacaoLocal") IsNot DBNull.Value) Then .HrTransacaoLocal = dr("Hr_TransacaoLocal") Else .HrTransacaoLocal = DateTime.MinValue
                    If (dr("Ic_ConciliadoComExtratoEletronicoCartao") IsNot DBNull.Value) Then .IcConciliadoComExtratoEletronicoCartao = dr("Ic_ConciliadoComExtratoEletronicoCartao") Else .IcConciliadoComExtratoEletronicoCartao = String.Empty
                    If (dr("Ic_Sincronizado") IsNot DBNull.Value) Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If (dr("Nm_Bandeira") IsNot DBNull.Value) Then .NmBandeira = dr("Nm_Bandeira") Else .NmBandeira = String.Empty
                    If (dr("Nm_Rede") IsNot DBNull.Value) Then .NmRede = dr("Nm_Rede") Else .NmRede = String.Empty
                    If (dr("No_BDFezAtualizacao") IsNot DBNull.Value) Then .NoBDFezAtualizacao = dr("No_BDFezAtualizacao") Else .NoBDFezAtualizacao = -1
                    If (dr("No_BinCartao") IsNot DBNull.Value) Then .NoBinCartao = dr("No_BinCartao") Else .NoBinCartao = 0
                    If (dr("No_OrigemTransacao") IsNot DBNull.Value) Then .NoOrigemTransacao = dr("No_OrigemTransacao") Else .NoOrigemTransacao = 0
                    If (dr("No_Recebimento") IsNot DBNull.Value) Then .NoRecebimento = dr("No_Recebimento") Else .NoRecebimento = 0
                    If (dr("No_TipoParcelamento") IsNot DBNull.Value) Then .NoTipoParcelamento = dr("No_TipoParcelamento") Else .NoTipoParcelamento = 0
                    If (dr("No_TipoTransacao") IsNot DBNull.Value) Then .NoTipoTransacao = dr("No_TipoTransacao") Else .NoTipoTransacao = 0
                    If (dr("No_Transacao") IsNot DBNull.Value) Then .NoTransacao = dr("No_Transacao") Else .NoTransacao = String.Empty
                    If (dr("No_TransacaoCancelada") IsNot DBNull.Value) Then .NoTransacaoCancelada = dr("No_TransacaoCancelada") Else .NoTransacaoCancelada = String.Empty
                    If (dr("No_TransacaoTEF") IsNot DBNull.Value) Then .NoTransacaoTEF = dr("No_TransacaoTEF") Else .NoTransacaoTEF = 0
                    If (dr("No_TransacaoTEFDeCancelamento") IsNot DBNull.Value) Then .NoTransacaoTEFDeCancelamento = dr("No_TransacaoTEFDeCancelamento") Else .NoTransacaoTEFDeCancelamento = 0
                    If (dr("Qt_Parcelas") IsNot DBNull.Value) Then .QtParcelas = dr("Qt_Parcelas") Else .QtParcelas = 0
                    If (dr("Vl_Desconto") IsNot DBNull.Value) Then .VlDesconto = dr("Vl_Desconto") Else .VlDesconto = 0
                    If (dr("Vl_Transacao") IsNot DBNull.Value) Then .VlTransacao = dr("Vl_Transacao") Else .VlTransacao = 0
                    If (dr("Vl_Troco") IsNot DBNull.Value) Then .VlTroco = dr("Vl_Troco") Else .VlTroco = 0
                    If (dr("No_BinCartao2") IsNot DBNull.Value) Then .NoBinCartao2 = dr("No_BinCartao2") Else .NoBinCartao2 = 0
                    If (dr("No_Identificacao") IsNot DBNull.Value) Then .NoIdentificacao = dr("No_Identificacao") Else .NoIdentificacao = 0
                    If (dr("No_AndamentoTransacaoTEF") IsNot DBNull.Value) Then .NoAndamentoTransacaoTEF = dr("No_AndamentoTransacaoTEF") Else .NoAndamentoTransacaoTEF = 0
                    If (dr("Ds_Autorizacao") IsNot DBNull.Value) Then .DsAutorizacao = dr("Ds_Autorizacao") Else .DsAutorizacao = String.Empty
                    If (dr("Cd_Abastecimento") IsNot DBNull.Value) Then .CdAbastecimento = dr("Cd_Abastecimento") Else .CdAbastecimento = 0
                    If (dr("Ds_MensagemOperador") IsNot DBNull.Value) Then .DsMensagemOperador = dr("Ds_MensagemOperador") Else .DsMensagemOperador = String.Empty
                    If (dr("Ds_ImpressaoVia1") IsNot DBNull.Value) Then .DsImpressaoVia1 = dr("Ds_ImpressaoVia1") Else .DsImpressaoVia1 = String.Empty
                    If (dr("Ds_ImpressaoVia2") IsNot DBNull.Value) Then .DsImpressaoVia2 = dr("Ds_ImpressaoVia2") Else .DsImpressaoVia2 = String.Empty
                    If (dr("Cd_TipoNF") IsNot DBNull.Value) Then .CdTipoNF = dr("Cd_TipoNF") Else .CdTipoNF = 0
                    If (dr("No_Nota") IsNot DBNull.Value) Then .NoNota = dr("No_Nota") Else .NoNota = 0
                    If (dr("Cd_ContaAReceber") IsNot DBNull.Value) Then .CdContaAReceber = dr("Cd_ContaAReceber") Else .CdContaAReceber = 0
                    If (dr("Cd_Caixa") IsNot DBNull.Value) Then .CdCaixa = dr("Cd_Caixa") Else .CdCaixa = 0
                    If (dr("Ic_PreRecebimento") IsNot DBNull.Value) Then .IcPreRecebimento = dr("Ic_PreRecebimento") Else .IcPreRecebimento = False
                    If (dr("Cd_BandeiraSitef") IsNot DBNull.Value) Then .CdBandeiraSitef = dr("Cd_BandeiraSitef") Else .CdBandeiraSitef = 0
                    If (dr("No_CheckSum") IsNot DBNull.Value) Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not dr Is Nothing Then dr.Close()
        End Try
        ' Nothing when no row matched the two keys.
        Return TransacaoTEFBO
    End Function

    ''' <summary>
    ''' Friend twin of Consultar with the same filters and column mapping, but without AbrirConexao
    ''' or FecharConexao. The caller must have BDados open and is responsible for closing it. The
    ''' column mapping is repeated in several methods of this class, so a new column has to be added
    ''' to each copy that should read it.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,
                             Optional ByVal NoBinCartao As Integer = 0,
                             Optional ByVal NoTransacaoTEF As Integer = 0,
                             Optional ByVal VlTransacao As Decimal = 0,
                             Optional ByVal NoAndamentoTransacaoTEF As Integer = 0,
                             Optional ByVal IcTransacaoTEFDeCancelamentoIsNULL As Boolean = False,
                             Optional ByVal IcTop5 As Boolean = False) As List(Of TransacaoTEFBO)

        Dim DAO As ITransacaoTEFDAL = FabricaDeDados.FabricarTransacaoTEFDAL()
        Dim dr As DbDataReader = Nothing
        Dim TransacaoTEFBOs As New List(Of TransacaoTEFBO)
        Try
            ' The permission check still runs and uses the connection the caller already opened.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' The reader comes from the caller's open connection and is read to the end before
            ' returning.
            dr = DAO._consultar(BDados, CdPessoaUsuaria, NoBinCartao, NoTransacaoTEF, VlTransacao, NoAndamentoTransacaoTEF, IcTransacaoTEFDeCancelamentoIsNULL, IcTop5)
            Do While (dr.Read())
                Dim TransacaoTEFBO As New TransacaoTEFBO(BDados)
                With TransacaoTEFBO
                    If (dr("Cd_PessoaUsuaria") IsNot DBNull.Value) Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If (dr("Dt_Transacao") IsNot DBNull.Value) Then .DtTransacao = dr("Dt_Transacao") Else .DtTransacao = DateTime.MinValue
                    If (dr("Hr_TransacaoHost") IsNot DBNull.Value) Then .HrTransacaoHost = dr("Hr_TransacaoHost") Else .HrTransacaoHost = DateTime.MinValue
                    If (dr("Hr_TransacaoLocal") IsNot DBNull.Value) Then .HrTransacaoLocal = dr("Hr_TransacaoLocal") Else .HrTransacaoLocal = DateTime.MinValue
                    If (dr("Ic_ConciliadoComExtratoEletronicoCartao") IsNot DBNull.Value) Then .IcConciliadoComExtratoEletronicoCartao = dr("Ic_ConciliadoComExtratoEletronicoCartao") Else .IcConciliadoComExtratoEletronicoCartao = String.Empty
                    If (dr("Ic_Sincronizado") IsNot DBNull.Value) Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If (dr("Nm_Bandeira") IsNot DBNull.Value) Then .NmBandeira = dr("Nm_Bandeira") Else .NmBandeira = String.Empty
                    If (dr("Nm_Rede") IsNot DBNull.Value) Then .NmRede = dr("Nm_Rede") Else .NmRede = String.Empty
                    If (dr("No_BDFezAtualizacao") IsNot DBNull.Value) Then .NoBDFezAtualizacao = dr("No_BDFezAtualizacao") Else .NoBDFezAtualizacao = -1
                    If (dr("No_BinCartao") IsNot DBNull.Value) Then .NoBinCartao = dr("No_BinCartao") Else .NoBinCartao = 0
                    If (dr("No_OrigemTransacao") IsNot DBNull.Value) Then .NoOrigemTransacao = dr("No_OrigemTransacao") Else .NoOrigemTransacao = 0
                    If (dr("No_Recebimento") IsNot DBNull.Value) Then .NoRecebimento = dr("No_Recebimento") Else .NoRecebimento = 0
                    If (dr("No_TipoParcelamento") IsNot DBNull.Value) Then .NoTipoParcelamento = dr("No_TipoParcelamento") Else .NoTipoParcelamento = 0
                    If (dr("No_TipoTransacao") IsNot DBNull.Value) Then .NoTipoTransacao = dr("No_TipoTransacao") Else .NoTipoTransacao = 0
                    If (dr("No_Transacao") IsNot DBNull.Value) Then .NoTransacao = dr("No_Transacao") Else .NoTransacao = String.Empty
                    If (dr("No_TransacaoCancelada") IsNot DBNull.Value) Then .NoTransacaoCancelada = dr("No_TransacaoCancelada") Else .NoTransacaoCancelada = String.Empty
                    If (dr("No_TransacaoTEF") IsNot DBNull.Value) Then .NoTransacaoTEF = dr("No_TransacaoTEF") Else .NoTransacaoTEF = 0
                    If (dr("No_TransacaoTEFDeCancelamento") IsNot DBNull.Value) Then .NoTransacaoTEFDeCancelamento = dr("No_TransacaoTEFDeCancelamento") Else .NoTransacaoTEFDeCancelamento = 0
                    If (dr("Qt_Parcelas") IsNot DBNull.Value) Then .QtParcelas = dr("Qt_Parcelas") Else .QtParcelas = 0
                    If (dr("Vl_Desconto") IsNot DBNull.Value) Then .VlDesconto = dr("Vl_Desconto") Else .VlDesconto = 0
                    If (dr("Vl_Transacao") IsNot DBNull.Value) Then .VlTransacao = dr("Vl_Transacao") Else .VlTransacao = 0
                    If (dr("Vl_Troco") IsNot DBNull.Value) Then .VlTroco = dr("Vl_Troco") Else .VlTroco = 0
                    If (dr("No_BinCartao2") IsNot DBNull.Value) Then .NoBinCartao2 = dr("No_BinCartao2") Else .NoBinCartao2 = 0
                    If (dr("No_Identificacao") IsNot DBNull.Value) Then .NoIdentificacao = dr("No_Identificacao") Else .NoIdentificacao = 0
                    If (dr("No_AndamentoTransacaoTEF") IsNot DBNull.Value) Then .NoAndamentoTransacaoTEF = dr("No_AndamentoTransacaoTEF") Else .NoAndamentoTransacaoTEF = 0
                    If (dr("Ds_Autorizacao") IsNot DBNull.Value) Then .DsAutorizacao = dr("Ds_Autorizacao") Else .DsAutorizacao = String.Empty
                    If (dr("Cd_Abastecimento") IsNot DBNull.Value) Then .CdAbastecimento = dr("Cd_Abastecimento") Else .CdAbastecimento = 0
                    If (dr("Ds_MensagemOperador") IsNot DBNull.Value) Then .DsMensagemOperador = dr("Ds_MensagemOperador") Else .DsMensagemOperador = String.Empty
                    If (dr("Ds_ImpressaoVia1") IsNot DBNull.Value) Then .DsImpressaoVia1 = dr("Ds_ImpressaoVia1") Else .DsImpressaoVia1 = String.Empty
                    If (dr("Ds_ImpressaoVia2") IsNot DBNull.Value) Then .DsImpressaoVia2 = dr("Ds_ImpressaoVia2") Else .DsImpressaoVia2 = String.Empty
                    If (dr("Cd_TipoNF") IsNot DBNull.Value) Then .CdTipoNF = dr("Cd_TipoNF") Else .CdTipoNF = 0
                    If (dr("No_Nota") IsNot DBNull.Value) Then .NoNota = dr("No_Nota") Else .NoNota = 0
                    If (dr("Cd_ContaAReceber") IsNot DBNull.Value) Then .CdContaAReceber = dr("Cd_ContaAReceber") Else .CdContaAReceber = 0
                    If (dr("Cd_Caixa") IsNot DBNull.Value) Then .CdCaixa = dr("Cd_Caixa") Else .CdCaixa = 0
                    If (dr("Ic_PreRecebimento") IsNot DBNull.Value) Then .IcPreRecebimento = dr("Ic_PreRecebimento") Else .IcPreRecebimento = False
                    If (dr("Cd_BandeiraSitef") IsNot DBNull.Value) Then .CdBandeiraSitef = dr("Cd_BandeiraSitef") Else .CdBandeiraSitef = 0
                    If (dr("No_CheckSum") IsNot DBNull.Value) Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0
                End With
                ' Objects are collected in reader order, just as in Consultar.
                TransacaoTEFBOs.Add(TransacaoTEFBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection stays open for the caller that owns
            ' it.
            If Not dr Is Nothing Then dr.Close()
        End Try
        Return TransacaoTEFBOs
    End Function

    ''' <summary>
    ''' Friend twin of Obter, with the same non-zero key checks and first-row rule, and without
    ''' opening or closing the connection.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef NoTransacaoTEF As Integer) As TransacaoTEFBO
        If CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da TransacaoTEF, não foi informado o código CdPessoaUsuaria para pesquisa")
        If NoTransacaoTEF = 0 Then Throw New Exception("Erro na consulta da TransacaoTEF, não foi informado o código NoTransacaoTEF para pesquisa")
        Dim DAO As ITransacaoTEFDAL = FabricaDeDados.FabricarTransacaoTEFDAL()
        Dim dr As DbDataReader
        Dim TransacaoTEFBO As TransacaoTEFBO = Nothing
        Try
            ' Runs on the caller's open connection, after the key checks above have passed.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dr = DAO._obter(BDados, CdPessoaUsuaria, NoTransacaoTEF)
            If (dr.Read()) Then
                TransacaoTEFBO = New TransacaoTEFBO(BDados)
                With TransacaoTEFBO
                    If (dr("Cd_PessoaUsuaria") IsNot DBNull.Value) Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If (dr("Dt_Transacao") IsNot DBNull.Value) Then .DtTransacao = dr("Dt_Transacao") Else .DtTransacao = DateTime.MinValue
                    If (dr("Hr_TransacaoHost") IsNot DBNull.Value) Then .HrTransacaoHost = dr("Hr_TransacaoHost") Else .HrTransacaoHost = DateTime.MinValue
                    If (dr("Hr_TransacaoLocal") IsNot DBNull.Value) Then .HrTransacaoLocal = dr("Hr_TransacaoLocal") Else .HrTransacaoLocal = DateTime.MinValue
                    If (dr("Ic_ConciliadoComExtratoEletronicoCartao") IsNot DBNull.Value) Then .IcConciliadoComExtratoEletronicoCartao = dr("Ic_ConciliadoComExtratoEletronicoCartao") Else .IcConciliadoComExtratoEletronicoCartao = String.Empty
                    If (dr("Ic_Sincronizado") IsNot DBNull.Value) Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If (dr("Nm_Bandeira") IsNot DBNull.Value) Then .NmBandeira = dr("Nm_Bandeira") Else .NmBandeira = String.Empty
                    If (dr("Nm_Rede") IsNot DBNull.Value) Then .NmRede = dr("Nm_Rede") Else .NmRede = String.Empty
                    If (dr("No_BDFezAtualizacao") IsNot DBNull.Value) Then .NoBDFezAtualizacao = dr("No_BDFezAtualizacao") Else .NoBDFezAtualizacao = -1
                    If (dr("No_BinCartao") IsNot DBNull.Value) Then .NoBinCartao = dr("No_BinCartao") Else .NoBinCartao = 0
                    If (dr("No_OrigemTransacao") IsNot DBNull.Value) Then .NoOrigemTransacao = dr("No_OrigemTransacao") Else .NoOrigemTransacao = 0
                    If (dr("No_Recebimento") IsNot DBNull.Value) Then .NoRecebimento = dr("No_Recebimento") Else .NoRecebimento = 0
                    If (dr("No_TipoParcelamento") IsNot DBNull.Value) Then .NoTipoParcelamento = dr("No_TipoParcelamento") Else .NoTipoParcelamento = 0
                    If (dr("No_TipoTransacao") IsNot DBNull.Value) Then .NoTipoTransacao = dr("No_TipoTransacao") Else .NoTipoTransacao = 0
                    If (dr("No_Transacao") IsNot DBNull.Value) Then .NoTransacao = dr("No_Transacao") Else .NoTransacao = String.Empty
                    If (dr("No_TransacaoCancelada") IsNot DBNull.Value) Then .NoTransacaoCancelada = dr("No_TransacaoCancelada") Else .NoTransacaoCancelada = String.Empty
                    If (dr("No_TransacaoTEF") IsNot DBNull.Value) Then .NoTransacaoTEF = dr("No_TransacaoTEF") Else .NoTransacaoTEF = 0
                    If (dr("No_TransacaoTEFDeCancelamento") IsNot DBNull.Value) Then .NoTransacaoTEFDeCancelamento = dr("No_TransacaoTEFDeCancelamento") Else .NoTransacaoTEFDeCancelamento = 0
                    If (dr("Qt_Parcelas") IsNot DBNull.Value) Then .QtParcelas = dr("Qt_Parcelas") Else .QtParcelas = 0
                    If (dr("Vl_Desconto") IsNot DBNull.Value) Then .VlDesconto = dr("Vl_Desconto") Else .VlDesconto = 0
                    If (dr("Vl_Transacao") IsNot DBNull.Value) Then .VlTransacao = dr("Vl_Transacao") Else .VlTransacao = 0
                    If (dr("Vl_Troco") IsNot DBNull.Value) Then .VlTroco = dr("Vl_Troco") Else .VlTroco = 0
                    If (dr("No_BinCartao2") IsNot DBNull.Value) Then .NoBinCartao2 = dr("No_BinCartao2") Else .NoBinCartao2 = 0
                    If (dr("No_Identificacao") IsNot DBNull.Value) Then .NoIdentificacao = dr("No_Identificacao") Else .NoIdentificacao = 0
                    If (dr("No_AndamentoTransacaoTEF") IsNot DBNull.Value) Then .NoAndamentoTransacaoTEF = dr("No_AndamentoTransacaoTEF") Else .NoAndamentoTransacaoTEF = 0
                    If (dr("Ds_Autorizacao") IsNot DBNull.Value) Then .DsAutorizacao = dr("Ds_Autorizacao") Else .DsAutorizacao = String.Empty
                    If (dr("Cd_Abastecimento") IsNot DBNull.Value) Then .CdAbastecimento = dr("Cd_Abastecimento") Else .CdAbastecimento = 0
                    If (dr("Ds_MensagemOperador") IsNot DBNull.Value) Then .DsMensagemOperador = dr("Ds_MensagemOperador") Else .DsMensagemOperador = String.Empty
                    If (dr("Ds_ImpressaoVia1") IsNot DBNull.Value) Then .DsImpressaoVia1 = dr("Ds_ImpressaoVia1") Else .DsImpressaoVia1 = String.Empty
                    If (dr("Ds_ImpressaoVia2") IsNot DBNull.Value) Then .DsImpressaoVia2 = dr("Ds_ImpressaoVia2") Else .DsImpressaoVia2 = String.Empty
                    If (dr("Cd_TipoNF") IsNot DBNull.Value) Then .CdTipoNF = dr("Cd_TipoNF") Else .CdTipoNF = 0
                    If (dr("No_Nota") IsNot DBNull.Value) Then .NoNota = dr("No_Nota") Else .NoNota = 0
                    If (dr("Cd_ContaAReceber") IsNot DBNull.Value) Then .CdContaAReceber = dr("Cd_ContaAReceber") Else .CdContaAReceber = 0
                    If (dr("Cd_Caixa") IsNot DBNull.Value) Then .CdCaixa = dr("Cd_Caixa") Else .CdCaixa = 0
                    If (dr("Ic_PreRecebimento") IsNot DBNull.Value) Then .IcPreRecebimento = dr("Ic_PreRecebimento") Else .IcPreRecebimento = False
                    If (dr("Cd_BandeiraSitef") IsNot DBNull.Value) Then .CdBandeiraSitef = dr("Cd_BandeiraSitef") Else .CdBandeiraSitef = 0
                    If (dr("No_CheckSum") IsNot DBNull.Value) Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Releases only the reader; the caller keeps and later closes the connection.
            If Not dr Is Nothing Then dr.Close()
        End Try
        ' Nothing when the DAL returned no row.
        Return TransacaoTEFBO
    End Function

    ''' <summary>
    ''' Checks the "Alterar" action on a short-lived connection, closes it, and then reopens it
    ''' inside a TransactionScope with RequiresNew. That gives the writes a new transaction,
    ''' separate from any ambient one the caller has. Only objects whose FoiAtualizado is True are
    ''' saved. For example, in a list of three where only the second has FoiAtualizado False,
    ''' _salvar runs twice, and both writes commit or roll back together.
    ''' </summary>
    Public Sub Salvar(ByRef TransacaoTEFBO As List(Of TransacaoTEFBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            ' Closed before the scope starts so the next open happens while the new transaction is
            ' ambient. ADO.NET connections join an ambient transaction when they are opened, so a
            ' connection left open from before would not be part of it.
            BDados.FecharConexao()
            Using scope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each _TransacaoTEFBO As TransacaoTEFBO In TransacaoTEFBO
                    If _TransacaoTEFBO.FoiAtualizado Then
                        ' Binds the object to this instance's connection before it saves, even if
                        ' it was loaded through another one.
                        _TransacaoTEFBO.DefinirBDados(BDados)
                        _TransacaoTEFBO._salvar()
                    End If
                Next
                ' Reached only after every save succeeded. If any _salvar throws, the Using
                ' disposes the scope without Complete and the whole transaction rolls back.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection opened inside the scope, after the Using has already disposed
            ' the scope.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object form of Salvar, with the same check, close and reopen pattern. It saves the
    ''' object without looking at FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef TransacaoTEFBO As TransacaoTEFBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()
            Using scope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                TransacaoTEFBO.DefinirBDados(BDados)
                TransacaoTEFBO._salvar()
                ' The save commits only when this line is reached; an exception from _salvar rolls
                ' it back.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Checks the "Alterar" action, not "Incluir", and returns an empty object bound to BDados. The
    ''' connection is closed in Finally before the caller uses the object. Salvar, Incluir and
    ''' Alterar rebind BDados and open it again when the object is written.
    ''' </summary>
    Public Function Novo() As TransacaoTEFBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            ' Returning from inside Try still runs the Finally block after the object is built.
            Return New TransacaoTEFBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Checks the "Incluir" action and inserts through the object on an open connection, without a
    ''' TransactionScope. The Integer from _incluir reaches the caller after Finally has closed the
    ''' connection.
    ''' </summary>
    Public Function Incluir(ByRef TransacaoTEF As TransacaoTEFBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            ' Binding comes before _incluir so the insert runs on this instance's open connection.
            TransacaoTEF.DefinirBDados(BDados)
            Return TransacaoTEF._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as Incluir for an update under the "Alterar" action, with no return value and
    ''' no TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef TransacaoTEF As TransacaoTEFBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            TransacaoTEF.DefinirBDados(BDados)
            TransacaoTEF._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Same check, close and reopen pattern as the list form of Salvar. Every object in the list is
    ''' deleted, with no FoiAtualizado filter. If one deletion throws, the deletions already done in
    ''' the scope roll back with it.
    ''' </summary>
    Public Sub Excluir(ByRef TransacaoTEFBO As List(Of TransacaoTEFBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using scope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each _TransacaoTEFBO As TransacaoTEFBO In TransacaoTEFBO
                    _TransacaoTEFBO.DefinirBDados(BDados)
                    _TransacaoTEFBO._excluir()
                Next
                ' Completed only after the last object in the list is deleted.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object delete inside its own RequiresNew scope, following the same permission and
    ''' reopen order as the list form.
    ''' </summary>
    Public Sub Excluir(ByRef TransacaoTEFBO As TransacaoTEFBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using scope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                TransacaoTEFBO.DefinirBDados(BDados)
                ' If _excluir throws, Complete below is skipped and the deletion rolls back.
                TransacaoTEFBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' First loads the user through Contexto with usuarioVO and BDados, so a failing lookup throws
    ''' before any decision is made. It returns True for the five action names Consultar, Incluir,
    ''' Alterar, Excluir and Imprimir. Any other name throws ErroGenericoException carrying that
    ''' name instead of returning False, so a misspelled name such as "Consulta" at a call site
    ''' shows up as this exception.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim bResult As Boolean = False

        Dim Usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' The match on the action name is exact and case-sensitive, as Select Case on strings is
        ' under the default Option Compare Binary.
        Select Case dsMetodo
            Case "Consultar"
                bResult = True
            Case "Incluir"
                bResult = True
            Case "Alterar"
                bResult = True
            Case "Excluir"
                bResult = True
            Case "Imprimir"
                bResult = True
            Case Else
                ' The action name is placed in the message so that the failing call can be
                ' identified.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return bResult
    End Function

    ''' <summary>
    ''' All four inputs must be set. IcTransacaoTEFDeCancelamentoIsNULL must be True, so the DAL is
    ''' always queried with True. The first row found is returned, or Nothing if there is none. Only
    ''' part of the columns is copied: Nm_Bandeira, Vl_Desconto, Vl_Troco, the print texts,
    ''' Cd_Caixa, Ic_PreRecebimento and others are not read, so those properties keep the values the
    ''' TransacaoTEFBO constructor gives them. For example, CdPessoaUsuaria 3 with NoBinCartao 0
    ''' throws at the second check.
    ''' </summary>
    Public Function ObterTransacaoTEFParaCancelar(ByVal CdPessoaUsuaria As Integer, ByVal NoBinCartao As Integer, ByVal VlTransacao As Decimal, ByVal IcTransacaoTEFDeCancelamentoIsNULL As Boolean) As TransacaoTEFBO

        If CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta ObterTransacaoTEFParaCancelar da TransacaoTEF, não foi informado o código CdPessoaUsuaria para pesquisa")
        If NoBinCartao = 0 Then Throw New Exception("Erro na consulta ObterTransacaoTEFParaCancelar da TransacaoTEF, não foi informado o código NoBinCartao para pesquisa")
        If VlTransacao = 0 Then Throw New Exception("Erro na consulta ObterTransacaoTEFParaCancelar da TransacaoTEF, não foi informado o código VlTransacao para pesquisa")
        ' Accepts only True; passing False is rejected rather than being used as a filter.
        If IcTransacaoTEFDeCancelamentoIsNULL = False Then Throw New Exception("Erro na consulta ObterTransacaoTEFParaCancelar da TransacaoTEF, não foi informado o código IcTransacaoTEFDeCancelamentoIsNULL para pesquisa")

        Dim DAO As ITransacaoTEFDAL = FabricaDeDados.FabricarTransacaoTEFDAL()
        Dim dr As DbDataReader = Nothing
        Dim TransacaoTEFBO As TransacaoTEFBO = Nothing
        Try
            BDados.AbrirConexao()
            ' Nothing passed to an Integer or Boolean parameter becomes 0 or False in Visual
            ' Basic. The DAL therefore gets NoTransacaoTEF = 0, NoAndamentoTransacaoTEF = 0 and
            ' IcTop5 = False.
            dr = DAO._consultar(BDados, CdPessoaUsuaria, NoBinCartao, Nothing, VlTransacao, Nothing, IcTransacaoTEFDeCancelamentoIsNULL, Nothing)
            ' Only the first candidate is used, so which record is picked when several match
            ' depends on the order the DAL returns them in.
            If (dr.Read()) Then
                TransacaoTEFBO = New TransacaoTEFBO(BDados)
                With TransacaoTEFBO
                    If (dr("Cd_PessoaUsuaria") IsNot DBNull.Value) Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If (dr("Dt_Transacao") IsNot DBNull.Value) Then .DtTransacao = dr("Dt_Transacao") Else .DtTransacao = DateTime.MinValue
                    If (dr("Hr_TransacaoHost") IsNot DBNull.Value) Then .HrTransacaoHost = dr("Hr_TransacaoHost") Else .HrTransacaoHost = DateTime.MinValue
                    If (dr("Hr_TransacaoLocal") IsNot DBNull.Value) Then .HrTransacaoLocal = dr("Hr_TransacaoLocal") Else .HrTransacaoLocal = DateTime.MinValue
                    If (dr("Ic_ConciliadoComExtratoEletronicoCartao") IsNot DBNull.Value) Then .IcConciliadoComExtratoEletronicoCartao = dr("Ic_ConciliadoComExtratoEletronicoCartao") Else .IcConciliadoComExtratoEletronicoCartao = String.Empty
                    If (dr("Ic_Sincronizado") IsNot DBNull.Value) Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If (dr("Nm_Rede") IsNot DBNull.Value) Then .NmRede = dr("Nm_Rede") Else .NmRede = String.Empty
                    If (dr("No_BDFezAtualizacao") IsNot DBNull.Value) Then .NoBDFezAtualizacao = dr("No_BDFezAtualizacao") Else .NoBDFezAtualizacao = -1
                    If (dr("No_BinCartao") IsNot DBNull.Value) Then .NoBinCartao = dr("No_BinCartao") Else .NoBinCartao = 0
                    If (dr("No_OrigemTransacao") IsNot DBNull.Value) Then .NoOrigemTransacao = dr("No_OrigemTransacao") Else .NoOrigemTransacao = 0
                    If (dr("No_Recebimento") IsNot DBNull.Value) Then .NoRecebimento = dr("No_Recebimento") Else .NoRecebimento = 0
                    If (dr("No_TipoParcelamento") IsNot DBNull.Value) Then .NoTipoParcelamento = dr("No_TipoParcelamento") Else .NoTipoParcelamento = 0
                    If (dr("No_TipoTransacao") IsNot DBNull.Value) Then .NoTipoTransacao = dr("No_TipoTransacao") Else .NoTipoTransacao = 0
                    If (dr("No_Transacao") IsNot DBNull.Value) Then .NoTransacao = dr("No_Transacao") Else .NoTransacao = String.Empty
                    If (dr("No_TransacaoCancelada") IsNot DBNull.Value) Then .NoTransacaoCancelada = dr("No_TransacaoCancelada") Else .NoTransacaoCancelada = String.Empty
                    If (dr("No_TransacaoTEF") IsNot DBNull.Value) Then .NoTransacaoTEF = dr("No_TransacaoTEF") Else .NoTransacaoTEF = 0
                    If (dr("No_TransacaoTEFDeCancelamento") IsNot DBNull.Value) Then .NoTransacaoTEFDeCancelamento = dr("No_TransacaoTEFDeCancelamento") Else .NoTransacaoTEFDeCancelamento = 0
                    If (dr("Qt_Parcelas") IsNot DBNull.Value) Then .QtParcelas = dr("Qt_Parcelas") Else .QtParcelas = 0
                    If (dr("Vl_Transacao") IsNot DBNull.Value) Then .VlTransacao = dr("Vl_Transacao") Else .VlTransacao = 0
                    If (dr("No_CheckSum") IsNot DBNull.Value) Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection opened above whether or not a row was found.
            BDados.FecharConexao()
            If Not dr Is Nothing Then dr.Close()
        End Try
        Return TransacaoTEFBO
    End Function

    ''' <summary>
    ''' Updates the record when a positive NoTransacaoTEF already exists for this CdPessoaUsuaria,
    ''' and inserts one otherwise. It returns the record's number. There is no permission check and
    ''' no TransactionScope: the existence check and the write are separate DAL calls on the same
    ''' open connection.
    ''' </summary>
    Public Function IncluirOuAlterarTransacaoTEF(ByVal CdPessoaUsuaria As Integer, _
                                                ByVal NoTransacaoTEF As Integer, _
                                                ByVal NoAndamentoTransacaoTEF As Integer, _
                                                ByVal VlTransacao As Decimal, _
                                                ByVal HrTransacaoLocal As DateTime, _
                                                ByVal CdAbastecimento As Integer, _
                                                ByVal NoRecebimento As Integer, _
                                                ByVal CdCaixa As Integer, _
                                                ByVal IcPreRecebimento As Boolean) As Integer

        Dim DAO As ITransacaoTEFDAL = FabricaDeDados.FabricarTransacaoTEFDAL()
        Try
            BDados.AbrirConexao()
            ' AndAlso short-circuits, so for NoTransacaoTEF 0 or negative _existe is never called
            ' and a new record is inserted. For NoTransacaoTEF 15, the DAL is asked whether
            ' (CdPessoaUsuaria, 15) exists: if it does, the record is updated; if not, a record is
            ' inserted with 15 passed to the DAL.
            If NoTransacaoTEF > 0 AndAlso DAO._existe(BDados, CdPessoaUsuaria, NoTransacaoTEF) Then
                ' The update path passes only the progress value, the amount and the local time,
                ' plus three empty strings. CdAbastecimento, NoRecebimento, CdCaixa and
                ' IcPreRecebimento are not passed on this path.
                DAO._updateTransacaoTEF(BDados, CdPessoaUsuaria, NoTransacaoTEF, NoAndamentoTransacaoTEF, VlTransacao, HrTransacaoLocal, "", "", "")
            Else
                ' The number the DAL returns replaces the input, and that is the value this method
                ' returns.
                NoTransacaoTEF = DAO._incluirTransacaoTEF(BDados, CdPessoaUsuaria, NoTransacaoTEF, NoAndamentoTransacaoTEF, VlTransacao, HrTransacaoLocal, CdAbastecimento, NoRecebimento, CdCaixa, IcPreRecebimento)
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        ' On the update path this is the number the caller passed in, unchanged.
        Return NoTransacaoTEF
    End Function

    ''' <summary>
    ''' Hands the whole bulk update to the DAL on one open connection. No filter values are passed,
    ''' so which rows change is decided entirely by the DAL.
    ''' </summary>
    Public Sub AtualiazarTransacoesPenteParaNegadaComMasDeDoisDias()
        Dim DAO As ITransacaoTEFDAL = FabricaDeDados.FabricarTransacaoTEFDAL()
        Try
            BDados.AbrirConexao()
            DAO._AtualiazarTransacoesPenteParaNegadaComMasDeDoisDias(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Passes all seven values unchanged to the DAL on one open connection. There is no permission
    ''' check and no TransactionScope, so the DAL call is the only unit of work here.
    ''' </summary>
    Public Sub CancelarTransacaoInicialComBaseNaTransacaoDeCancelamento(ByVal CdPessoaUsuaria As Integer,
                                                                        ByVal NoTransacaoTEF As Integer,
                                                                        ByVal NoTransacaoCancelada As Integer,
                                                                        ByVal NmRede As String,
                                                                        ByVal NoBinCartao As Integer,
                                                                        ByVal VlTransacao As Decimal,
                                                                        ByVal DtTransacao As DateTime)
        Dim DAO As ITransacaoTEFDAL = FabricaDeDados.FabricarTransacaoTEFDAL()
        Try
            BDados.AbrirConexao()
            DAO._cancelarTransacaoInicialComBaseNaTransacaoDeCancelamento(BDados, CdPessoaUsuaria, NoTransacaoTEF, NoTransacaoCancelada, NmRede, NoBinCartao, VlTransacao, DtTransacao)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the connection around the Friend version. The list is read in full before Return, so
    ''' closing the connection in Finally afterwards does not cut the read short.
    ''' </summary>
    Public Function OberRecebimentoTEFSeExistir(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As List(Of TransacaoTEFBO)

        Try
            BDados.AbrirConexao()
            Return _oberRecebimentoTEFSeExistir(CdPessoaUsuaria, CdTipoNF, NoNota)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Checks the "Consultar" action and builds one object per row. The mapping below skips
    ''' Cd_Caixa and Ic_PreRecebimento, among others, even though CdCaixa is a filter, so those
    ''' properties keep their constructor values in the returned objects.
    ''' </summary>
    Public Function ConsultarTransacaoTEFDePreAbastecimento(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As List(Of TransacaoTEFBO)
        Dim DAO As ITransacaoTEFDAL = FabricaDeDados.FabricarTransacaoTEFDAL()
        Dim dr As DbDataReader = Nothing
        Dim TransacaoTEFBOs As New List(Of TransacaoTEFBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' The reader is filtered only by the user and cash-register codes passed to the DAL.
            dr = DAO._consultarTransacaoTEFDePreAbastecimento(BDados, CdPessoaUsuaria, CdCaixa)
            Do While (dr.Read())
                Dim TransacaoTEFBO As New TransacaoTEFBO(BDados)
                With TransacaoTEFBO
                    If (dr("Cd_PessoaUsuaria") IsNot DBNull.Value) Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If (dr("Dt_Transacao") IsNot DBNull.Value) Then .DtTransacao = dr("Dt_Transacao") Else .DtTransacao = DateTime.MinValue
                    If (dr("Hr_TransacaoHost") IsNot DBNull.Value) Then .HrTransacaoHost = dr("Hr_TransacaoHost") Else .HrTransacaoHost = DateTime.MinValue
                    If (dr("Hr_TransacaoLocal") IsNot DBNull.Value) Then .HrTransacaoLocal = dr("Hr_TransacaoLocal") Else .HrTransacaoLocal = DateTime.MinValue
                    If (dr("Ic_ConciliadoComExtratoEletronicoCartao") IsNot DBNull.Value) Then .IcConciliadoComExtratoEletronicoCartao = dr("Ic_ConciliadoComExtratoEletronicoCartao") Else .IcConciliadoComExtratoEletronicoCartao = String.Empty
                    If (dr("Ic_Sincronizado") IsNot DBNull.Value) Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If (dr("Nm_Bandeira") IsNot DBNull.Value) Then .NmBandeira = dr("Nm_Bandeira") Else .NmBandeira = String.Empty
                    If (dr("Nm_Rede") IsNot DBNull.Value) Then .NmRede = dr("Nm_Rede") Else .NmRede = String.Empty
                    If (dr("No_BDFezAtualizacao") IsNot DBNull.Value) Then .NoBDFezAtualizacao = dr("No_BDFezAtualizacao") Else .NoBDFezAtualizacao = -1
                    If (dr("No_BinCartao") IsNot DBNull.Value) Then .NoBinCartao = dr("No_BinCartao") Else .NoBinCartao = 0
                    If (dr("No_OrigemTransacao") IsNot DBNull.Value) Then .NoOrigemTransacao = dr("No_OrigemTransacao") Else .NoOrigemTransacao = 0
                    If (dr("No_Recebimento") IsNot DBNull.Value) Then .NoRecebimento = dr("No_Recebimento") Else .NoRecebimento = 0
                    If (dr("No_TipoParcelamento") IsNot DBNull.Value) Then .NoTipoParcelamento = dr("No_TipoParcelamento") Else .NoTipoParcelamento = 0
                    If (dr("No_TipoTransacao") IsNot DBNull.Value) Then .NoTipoTransacao = dr("No_TipoTransacao") Else .NoTipoTransacao = 0
                    If (dr("No_Transacao") IsNot DBNull.Value) Then .NoTransacao = dr("No_Transacao") Else .NoTransacao = String.Empty
                    If (dr("No_TransacaoCancelada") IsNot DBNull.Value) Then .NoTransacaoCancelada = dr("No_TransacaoCancelada") Else .NoTransacaoCancelada = String.Empty
                    If (dr("No_TransacaoTEF") IsNot DBNull.Value) Then .NoTransacaoTEF = dr("No_TransacaoTEF") Else .NoTransacaoTEF = 0
                    If (dr("No_TransacaoTEFDeCancelamento") IsNot DBNull.Value) Then .NoTransacaoTEFDeCancelamento = dr("No_TransacaoTEFDeCancelamento") Else .NoTransacaoTEFDeCancelamento = 0
                    If (dr("Qt_Parcelas") IsNot DBNull.Value) Then .QtParcelas = dr("Qt_Parcelas") Else .QtParcelas = 0
                    If (dr("Vl_Desconto") IsNot DBNull.Value) Then .VlDesconto = dr("Vl_Desconto") Else .VlDesconto = 0
                    If (dr("Vl_Transacao") IsNot DBNull.Value) Then .VlTransacao = dr("Vl_Transacao") Else .VlTransacao = 0
                    If (dr("Vl_Troco") IsNot DBNull.Value) Then .VlTroco = dr("Vl_Troco") Else .VlTroco = 0
                    If (dr("No_BinCartao2") IsNot DBNull.Value) Then .NoBinCartao2 = dr("No_BinCartao2") Else .NoBinCartao2 = 0
                    If (dr("No_Identificacao") IsNot DBNull.Value) Then .NoIdentificacao = dr("No_Identificacao") Else .NoIdentificacao = 0
                    If (dr("No_AndamentoTransacaoTEF") IsNot DBNull.Value) Then .NoAndamentoTransacaoTEF = dr("No_AndamentoTransacaoTEF") Else .NoAndamentoTransacaoTEF = 0
                    If (dr("Ds_Autorizacao") IsNot DBNull.Value) Then .DsAutorizacao = dr("Ds_Autorizacao") Else .DsAutorizacao = String.Empty
                    If (dr("Cd_Abastecimento") IsNot DBNull.Value) Then .CdAbastecimento = dr("Cd_Abastecimento") Else .CdAbastecimento = 0
                    If (dr("Ds_MensagemOperador") IsNot DBNull.Value) Then .DsMensagemOperador = dr("Ds_MensagemOperador") Else .DsMensagemOperador = String.Empty
                    If (dr("Ds_ImpressaoVia1") IsNot DBNull.Value) Then .DsImpressaoVia1 = dr("Ds_ImpressaoVia1") Else .DsImpressaoVia1 = String.Empty
                    If (dr("Ds_ImpressaoVia2") IsNot DBNull.Value) Then .DsImpressaoVia2 = dr("Ds_ImpressaoVia2") Else .DsImpressaoVia2 = String.Empty
                    If (dr("Cd_TipoNF") IsNot DBNull.Value) Then .CdTipoNF = dr("Cd_TipoNF") Else .CdTipoNF = 0
                    If (dr("No_Nota") IsNot DBNull.Value) Then .NoNota = dr("No_Nota") Else .NoNota = 0
                    If (dr("Cd_ContaAReceber") IsNot DBNull.Value) Then .CdContaAReceber = dr("Cd_ContaAReceber") Else .CdContaAReceber = 0
                    If (dr("No_CheckSum") IsNot DBNull.Value) Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0
                End With
                TransacaoTEFBOs.Add(TransacaoTEFBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            ' The reader is closed after the connection, whether the loop finished or threw.
            If Not dr Is Nothing Then dr.Close()
        End Try
        Return TransacaoTEFBOs
    End Function

    ''' <summary>
    ''' Returns the DAL's string exactly as it comes back, while the connection is open.
    ''' </summary>
    Public Function ErrosTransacaoPreRecebimentoTefNaoVinculadoNfce(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As String

        Try
            BDados.AbrirConexao()
            ' The Friend version does not touch the connection, so this wrapper opens it first and
            ' closes it in Finally.
            Return _errosTransacaoPreRecebimentoTefNaoVinculadoNfce(CdPessoaUsuaria, CdCaixa)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns the DAL's Boolean for the pair of codes on one open connection, with no permission
    ''' check.
    ''' </summary>
    Public Function VerificarSeAbastecimentoJaEstaEmUmaTransacao(ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer) As Boolean
        Dim DAO As ITransacaoTEFDAL = FabricaDeDados.FabricarTransacaoTEFDAL()
        Try
            BDados.AbrirConexao()
            Return DAO._verificarSeAbastecimentoJaEstaEmUmaTransacao(BDados, CdPessoaUsuaria, CdAbastecimento)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

#Region "Friend Functions"
    ''' <summary>
    ''' No connection handling and no permission check; the caller must have BDados open, as
    ''' OberRecebimentoTEFSeExistir does. It copies fewer columns than Consultar:
    ''' Ic_ConciliadoComExtratoEletronicoCartao, Ic_Sincronizado, No_BDFezAtualizacao,
    ''' Cd_ContaAReceber, Cd_Caixa and No_CheckSum are not read. Ic_PreRecebimento and No_Nota are
    ''' read. An empty result gives an empty list.
    ''' </summary>
    Friend Function _oberRecebimentoTEFSeExistir(ByVal CdPessoaUsuaria As Integer,
                                       ByVal CdTipoNF As Integer,
                                       ByVal NoNota As Integer) As List(Of TransacaoTEFBO)
        Dim DAO As ITransacaoTEFDAL = FabricaDeDados.FabricarTransacaoTEFDAL()
        Dim dr As DbDataReader = Nothing
        Dim TransacaoTEFBOs As New List(Of TransacaoTEFBO)
        Try
            ' The reader is filtered by user, note type and note number, and all of its rows are
            ' collected.
            dr = DAO._oberRecebimentoTEFSeExistir(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
            Do While (dr.Read())
                Dim TransacaoTEFBO As New TransacaoTEFBO(BDados)
                With TransacaoTEFBO
                    If (dr("Cd_PessoaUsuaria") IsNot DBNull.Value) Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If (dr("Dt_Transacao") IsNot DBNull.Value) Then .DtTransacao = dr("Dt_Transacao") Else .DtTransacao = DateTime.MinValue
                    If (dr("Hr_TransacaoHost") IsNot DBNull.Value) Then .HrTransacaoHost = dr("Hr_TransacaoHost") Else .HrTransacaoHost = DateTime.MinValue
                    If (dr("Hr_TransacaoLocal") IsNot DBNull.Value) Then .HrTransacaoLocal = dr("Hr_TransacaoLocal") Else .HrTransacaoLocal = DateTime.MinValue
                    If (dr("Nm_Bandeira") IsNot DBNull.Value) Then .NmBandeira = dr("Nm_Bandeira") Else .NmBandeira = String.Empty
                    If (dr("Nm_Rede") IsNot DBNull.Value) Then .NmRede = dr("Nm_Rede") Else .NmRede = String.Empty
                    If (dr("No_BinCartao") IsNot DBNull.Value) Then .NoBinCartao = dr("No_BinCartao") Else .NoBinCartao = 0
                    If (dr("No_OrigemTransacao") IsNot DBNull.Value) Then .NoOrigemTransacao = dr("No_OrigemTransacao") Else .NoOrigemTransacao = 0
                    If (dr("No_Recebimento") IsNot DBNull.Value) Then .NoRecebimento = dr("No_Recebimento") Else .NoRecebimento = 0
                    If (dr("No_TipoParcelamento") IsNot DBNull.Value) Then .NoTipoParcelamento = dr("No_TipoParcelamento") Else .NoTipoParcelamento = 0
                    If (dr("No_TipoTransacao") IsNot DBNull.Value) Then .NoTipoTransacao = dr("No_TipoTransacao") Else .NoTipoTransacao = 0
                    If (dr("No_Transacao") IsNot DBNull.Value) Then .NoTransacao = dr("No_Transacao") Else .NoTransacao = String.Empty
                    If (dr("No_TransacaoCancelada") IsNot DBNull.Value) Then .NoTransacaoCancelada = dr("No_TransacaoCancelada") Else .NoTransacaoCancelada = String.Empty
                    If (dr("No_TransacaoTEF") IsNot DBNull.Value) Then .NoTransacaoTEF = dr("No_TransacaoTEF") Else .NoTransacaoTEF = 0
                    If (dr("No_TransacaoTEFDeCancelamento") IsNot DBNull.Value) Then .NoTransacaoTEFDeCancelamento = dr("No_TransacaoTEFDeCancelamento") Else .NoTransacaoTEFDeCancelamento = 0
                    If (dr("Qt_Parcelas") IsNot DBNull.Value) Then .QtParcelas = dr("Qt_Parcelas") Else .QtParcelas = 0
                    If (dr("Vl_Desconto") IsNot DBNull.Value) Then .VlDesconto = dr("Vl_Desconto") Else .VlDesconto = 0
                    If (dr("Vl_Transacao") IsNot DBNull.Value) Then .VlTransacao = dr("Vl_Transacao") Else .VlTransacao = 0
                    If (dr("Vl_Troco") IsNot DBNull.Value) Then .VlTroco = dr("Vl_Troco") Else .VlTroco = 0
                    If (dr("No_BinCartao2") IsNot DBNull.Value) Then .NoBinCartao2 = dr("No_BinCartao2") Else .NoBinCartao2 = 0
                    If (dr("No_Identificacao") IsNot DBNull.Value) Then .NoIdentificacao = dr("No_Identificacao") Else .NoIdentificacao = 0
                    If (dr("No_AndamentoTransacaoTEF") IsNot DBNull.Value) Then .NoAndamentoTransacaoTEF = dr("No_AndamentoTransacaoTEF") Else .NoAndamentoTransacaoTEF = 0
                    If (dr("Ds_Autorizacao") IsNot DBNull.Value) Then .DsAutorizacao = dr("Ds_Autorizacao") Else .DsAutorizacao = String.Empty
                    If (dr("Cd_Abastecimento") IsNot DBNull.Value) Then .CdAbastecimento = dr("Cd_Abastecimento") Else .CdAbastecimento = 0
                    If (dr("Ds_MensagemOperador") IsNot DBNull.Value) Then .DsMensagemOperador = dr("Ds_MensagemOperador") Else .DsMensagemOperador = String.Empty
                    If (dr("Ds_ImpressaoVia1") IsNot DBNull.Value) Then .DsImpressaoVia1 = dr("Ds_ImpressaoVia1") Else .DsImpressaoVia1 = String.Empty
                    If (dr("Ds_ImpressaoVia2") IsNot DBNull.Value) Then .DsImpressaoVia2 = dr("Ds_ImpressaoVia2") Else .DsImpressaoVia2 = String.Empty
                    If (dr("Cd_TipoNF") IsNot DBNull.Value) Then .CdTipoNF = dr("Cd_TipoNF") Else .CdTipoNF = 0
                    If (dr("Ic_PreRecebimento") IsNot DBNull.Value) Then .IcPreRecebimento = dr("Ic_PreRecebimento") Else .IcPreRecebimento = False
                    If (dr("No_Nota") IsNot DBNull.Value) Then .NoNota = dr("No_Nota") Else .NoNota = 0
                End With
                TransacaoTEFBOs.Add(TransacaoTEFBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection belongs to the caller.
            If Not dr Is Nothing Then dr.Close()
        End Try
        Return TransacaoTEFBOs
    End Function

    ''' <summary>
    ''' Friend and stateless: it uses BDados as it is, so the caller must have opened it.
    ''' </summary>
    Friend Function _errosTransacaoPreRecebimentoTefNaoVinculadoNfce(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As String
        Dim DAO As ITransacaoTEFDAL = FabricaDeDados.FabricarTransacaoTEFDAL()
        Return DAO._errosTransacaoPreRecebimentoTefNaoVinculadoNfce(BDados, CdPessoaUsuaria, CdCaixa)
    End Function
#End Region
End Class
