' Handles RegistroDeEntradaICMS records at the business layer. Each public call opens the
' BancoDeDados connection, checks the operation through _acessoPermitido, and hands the database
' work to an IRegistroDeEntradaICMSDAL taken from FabricaDeDados. Reads turn each data-reader row
' into a RegistroDeEntradaICMSBO, replacing DBNull with a type default. Writes bind this class's
' BancoDeDados onto each BO and call the BO's own _salvar, _incluir, _alterar or _excluir; batch
' and single saves and deletes do this inside a new TransactionScope that is completed only after
' every item succeeds. The Friend underscore methods repeat the same work without opening or
' closing the connection, so their caller must already hold BDados open.
Imports System.Transactions
Public Class RegistroDeEntradaICMSBP
    ''' <summary>
    ''' Database object used by every method here and handed to each BO this class creates or saves;
    ''' it is set once by a constructor and never replaced.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User given at construction; _acessoPermitido passes it with BDados to Contexto._obterUsuario
    ''' before each permission decision.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
    Public Delegate Sub AndamentoRegistroDeEntradaICMSEventHandler(ByVal DsAndamento As String)
    Public Event AndamentoRegistroDeEntradaICMS As AndamentoRegistroDeEntradaICMSEventHandler
#Region "Propriedades"
    ''' <summary>
    ''' Always throws, so every usable instance comes from one of the two constructors that supply a
    ''' module or a database object together with a user.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe RegistroDeEntradaICMSBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Builds a new BancoDeDados for the given module and keeps the user for later permission
    ''' lookups; both parameters are ByRef but are only read here.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        With Me
            ' Each Case passes the module value it matched to BancoDeDados; there is no Case Else,
            ' so for a module outside this list _BDados keeps its default Nothing.
            Select Case NoModuloSistema
                Case Comum.Enumerador.ModuloSistema.ValorMercurio
                    ._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorMercurio, "")
                Case Comum.Enumerador.ModuloSistema.ValorCoral
                    ._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorCoral, "")
                Case Comum.Enumerador.ModuloSistema.ValorOpala
                    ._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorOpala, "")
                Case Comum.Enumerador.ModuloSistema.ValorRubi
                    ._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorRubi, "")
                Case Comum.Enumerador.ModuloSistema.ValorMilano
                    ._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorMilano, "")
                Case Comum.Enumerador.ModuloSistema.ValorTopazio
                    ._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorTopazio, "")
                Case Comum.Enumerador.ModuloSistema.ValorEsmeralda
                    ._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorEsmeralda, "")
                Case Comum.Enumerador.ModuloSistema.ValorDiamante
                    ._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorDiamante, "")
                Case Comum.Enumerador.ModuloSistema.ValorGrafeno
                    ._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorGrafeno, "")
                Case Comum.Enumerador.ModuloSistema.ValorHoupal
                    ._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorHoupal, "")
                Case Comum.Enumerador.ModuloSistema.ValorJade
                    ._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorJade, "")
            End Select
            ' Assigned after the Select for every module, including a module that matched no Case.
            ._usuarioVO = UsuarioVO
        End With
    End Sub
    ''' <summary>
    ''' Friend overload for code in the same assembly that already has a BancoDeDados; it stores the
    ''' object it is given instead of building one, so this class works through the caller's
    ''' database object.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        With Me
            ._BDados = BDados
            ._usuarioVO = UsuarioVO
        End With
    End Sub

    ''' <summary>
    ''' Read-only; every method below reaches the database through this property, and the same
    ''' object is passed to each BO through its constructor or DefinirBDados.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    ''' <summary>
    ''' Read by _acessoPermitido to load the UsuarioBO for the permission check.
    ''' </summary>
    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region
#Region "Métodos Biblioteca"
    ''' <summary>
    ''' Returns every row that the DAL's _consultar yields for these filters, as a list of BOs.
    ''' Every filter defaults to zero and is forwarded unchanged, so the DAL decides what a zero
    ''' filter matches. With no matching rows the result is an empty list, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdCfop As Integer = 0, _
    Optional ByVal CdPessoa As Integer = 0, _
    Optional ByVal CdPessoaUsuaria As Integer = 0, _
    Optional ByVal CdTipoNF As Byte = 0, _
    Optional ByVal NoAno As Integer = 0, _
    Optional ByVal NoDocumentoFiscal As Integer = 0, _
    Optional ByVal NoMes As Integer = 0, _
    Optional ByVal TxIcms As Decimal = 0, _
    Optional ByVal NoEntrada As Integer = 0 _
    ) As List(Of RegistroDeEntradaICMSBO)
        ' A new DAL object is taken from the factory on each call, and nothing about it is kept on
        ' this class between calls.
        Dim objDAL As IRegistroDeEntradaICMSDAL = FabricaDeDados.FabricarRegistroDeEntradaICMSDAL
        Dim objReader As Common.DbDataReader = Nothing
        Dim objLista As New List(Of RegistroDeEntradaICMSBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through BDados.
            BDados.AbrirConexao()
            ' _acessoPermitido returns True for "Consultar", so in practice this branch is not
            ' taken; a failure while loading the user throws from inside the call instead.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The reader stays tied to the open connection, so it has to be read to the end here,
            ' before the Finally closes the connection.
            objReader = objDAL._consultar(Me.BDados, CdCfop, CdPessoa, CdPessoaUsuaria, CdTipoNF, NoAno, NoDocumentoFiscal, NoMes, TxIcms, NoEntrada)
            ' One BO per row, added in the order the DAL returns the rows.
            Do While objReader.Read
                ' Each BO receives this class's database object, so a later Salvar or Excluir on
                ' it uses the same BancoDeDados.
                Dim objRegistroDeEntradaICMSBO As New RegistroDeEntradaICMSBO(Me.BDados)
                With objRegistroDeEntradaICMSBO
                    ' Every column follows the same pattern: a DBNull value becomes the type's
                    ' default (0 for numbers, String.Empty for text, False for the flag, Nothing
                    ' for dates) instead of failing the CType cast. For example, a row whose
                    ' Cd_Cfop is NULL yields CdCfop = 0, which cannot be told apart from a stored
                    ' zero.
                    If objReader("Cd_Cfop") IsNot DBNull.Value Then
                        .CdCfop = CType(objReader("Cd_Cfop"), Integer)
                    Else
                        .CdCfop = 0
                    End If
                    If objReader("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = CType(objReader("Cd_Pessoa"), Integer)
                    Else
                        .CdPessoa = 0
                    End If
                    If objReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(objReader("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If objReader("Cd_TipoNF") IsNot DBNull.Value Then
                        .CdTipoNF = CType(objReader("Cd_TipoNF"), Byte)
                    Else
                        .CdTipoNF = 0
                    End If
                    If objReader("Ds_ObservacaoUsuario") IsNot DBNull.Value Then
                        .DsObservacaoUsuario = CType(objReader("Ds_ObservacaoUsuario"), String)
                    Else
                        .DsObservacaoUsuario = String.Empty
                    End If
                    If objReader("Dt_Escrituracao") IsNot DBNull.Value Then
                        .DtEscrituracao = CType(objReader("Dt_Escrituracao"), Date)
                    Else
                        .DtEscrituracao = Nothing
                    End If
                    ' A NULL Ic_Sincronizado is read as False, the same as a stored false.
                    If objReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(objReader("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If objReader("No_Ano") IsNot DBNull.Value Then
                        .NoAno = CType(objReader("No_Ano"), Integer)
                    Else
                        .NoAno = 0
                    End If
                    If objReader("No_DocumentoFiscal") IsNot DBNull.Value Then
                        .NoDocumentoFiscal = CType(objReader("No_DocumentoFiscal"), Integer)
                    Else
                        .NoDocumentoFiscal = 0
                    End If
                    If objReader("No_Entrada") IsNot DBNull.Value Then
                        .NoEntrada = CType(objReader("No_Entrada"), Integer)
                    Else
                        .NoEntrada = 0
                    End If
                    If objReader("No_Mes") IsNot DBNull.Value Then
                        .NoMes = CType(objReader("No_Mes"), Integer)
                    Else
                        .NoMes = 0
                    End If
                    If objReader("Tx_Icms") IsNot DBNull.Value Then
                        .TxIcms = CType(objReader("Tx_Icms"), Decimal)
                    Else
                        .TxIcms = 0
                    End If
                    If objReader("Vl_BasCalIcmsNF") IsNot DBNull.Value Then
                        .VlBasCalIcmsNF = CType(objReader("Vl_BasCalIcmsNF"), Decimal)
                    Else
                        .VlBasCalIcmsNF = 0
                    End If
                    If objReader("Vl_BasCalIcmsSTNF") IsNot DBNull.Value Then
                        .VlBasCalIcmsSTNF = CType(objReader("Vl_BasCalIcmsSTNF"), Decimal)
                    Else
                        .VlBasCalIcmsSTNF = 0
                    End If
                    If objReader("Vl_BaseCalculoICMS") IsNot DBNull.Value Then
                        .VlBaseCalculoICMS = CType(objReader("Vl_BaseCalculoICMS"), Decimal)
                    Else
                        .VlBaseCalculoICMS = 0
                    End If
                    If objReader("Vl_Contabil") IsNot DBNull.Value Then
                        .VlContabil = CType(objReader("Vl_Contabil"), Decimal)
                    Else
                        .VlContabil = 0
                    End If
                    If objReader("Vl_Icms") IsNot DBNull.Value Then
                        .VlIcms = CType(objReader("Vl_Icms"), Decimal)
                    Else
                        .VlIcms = 0
                    End If
                    If objReader("Vl_IcmsNF") IsNot DBNull.Value Then
                        .VlIcmsNF = CType(objReader("Vl_IcmsNF"), Decimal)
                    Else
                        .VlIcmsNF = 0
                    End If
                    If objReader("Vl_IcmsSTNF") IsNot DBNull.Value Then
                        .VlIcmsSTNF = CType(objReader("Vl_IcmsSTNF"), Decimal)
                    Else
                        .VlIcmsSTNF = 0
                    End If
                    If objReader("Vl_IsentasOuNaoTributada") IsNot DBNull.Value Then
                        .VlIsentasOuNaoTributada = CType(objReader("Vl_IsentasOuNaoTributada"), Decimal)
                    Else
                        .VlIsentasOuNaoTributada = 0
                    End If
                    If objReader("Vl_Outras") IsNot DBNull.Value Then
                        .VlOutras = CType(objReader("Vl_Outras"), Decimal)
                    Else
                        .VlOutras = 0
                    End If
                    ' Text columns map NULL to String.Empty, so this mapping never puts Nothing
                    ' into CdCgcCpf, DsSiglaUF, DsEspecie, DsSerieSubSerie or DsObservacaoUsuario.
                    If objReader("Cd_CgcCpf") IsNot DBNull.Value Then
                        .CdCgcCpf = CType(objReader("Cd_CgcCpf"), String)
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If objReader("Ds_SiglaUF") IsNot DBNull.Value Then
                        .DsSiglaUF = CType(objReader("Ds_SiglaUF"), String)
                    Else
                        .DsSiglaUF = String.Empty
                    End If
                    If objReader("Ds_Especie") IsNot DBNull.Value Then
                        .DsEspecie = CType(objReader("Ds_Especie"), String)
                    Else
                        .DsEspecie = String.Empty
                    End If
                    If objReader("Dt_Emissao") IsNot DBNull.Value Then
                        .DtEmissao = CType(objReader("Dt_Emissao"), Date)
                    Else
                        .DtEmissao = Nothing
                    End If
                    If objReader("Ds_SerieSubSerie") IsNot DBNull.Value Then
                        .DsSerieSubSerie = CType(objReader("Ds_SerieSubSerie"), String)
                    Else
                        .DsSerieSubSerie = String.Empty
                    End If
                    ' Last mapped column. The reader's indexer throws when a named column is
                    ' missing from the result, which aborts the whole query; extra columns are
                    ' ignored.
                    If objReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(objReader("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' A failed cast on any column propagates out of the loop, so the caller gets an
                ' exception rather than a partial list.
                objLista.Add(objRegistroDeEntradaICMSBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure alike, closing the connection opened at the start of
            ' the Try.
            Me.BDados.FecharConexao()
            If objReader IsNot Nothing Then objReader.Close()
        End Try
        ' Holds every mapped row, or none when the reader returned no rows.
        Return objLista
    End Function
    ''' <summary>
    ''' Looks up a single record by eight key values and returns it, or Nothing when the DAL's
    ''' _obter yields no row. The keys are ByRef but only read. NoEntrada is not among the keys,
    ''' though it is read back from the row.
    ''' </summary>
    Public Function Obter(ByRef CdCfop As Integer, _
    ByRef CdPessoa As Integer, _
    ByRef CdPessoaUsuaria As Integer, _
    ByRef CdTipoNF As Byte, _
    ByRef NoAno As Integer, _
    ByRef NoDocumentoFiscal As Integer, _
    ByRef NoMes As Integer, _
    ByRef TxIcms As Decimal _
    ) As RegistroDeEntradaICMSBO
        ' Rejects only the case where all eight keys are zero; the tests are joined with And, so
        ' one nonzero key is enough to proceed. For example, CdCfop = 1 with the other seven at 0
        ' passes, while eight zeros throw before any connection is opened.
        If CdCfop = 0 And CdPessoa = 0 And CdPessoaUsuaria = 0 And CdTipoNF = 0 And NoAno = 0 And NoDocumentoFiscal = 0 And NoMes = 0 And TxIcms = 0 Then
            Throw New Exception("Erro na consulta da RegistroDeEntradaICMS, não foi informado o código para pesquisa")
        End If
        Dim objDAL As IRegistroDeEntradaICMSDAL = FabricaDeDados.FabricarRegistroDeEntradaICMSDAL
        Dim objReader As Common.DbDataReader
        Dim objRegistroDeEntradaICMSBO As RegistroDeEntradaICMSBO = Nothing
        Try
            ' Opened after the key check, so a rejected call never touches the database.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The DAL receives the same eight keys in the same order as this method's parameters.
            objReader = objDAL._obter(Me.BDados, CdCfop, CdPessoa, CdPessoaUsuaria, CdTipoNF, NoAno, NoDocumentoFiscal, NoMes, TxIcms)
            ' Only the first row is read; any further rows the DAL returns are ignored.
            If objReader.Read Then
                ' The BO is created only when a row exists, so with no match the caller receives
                ' the Nothing assigned at its declaration.
                objRegistroDeEntradaICMSBO = New RegistroDeEntradaICMSBO(Me.BDados)
                With objRegistroDeEntradaICMSBO
                    If objReader("Cd_Cfop") IsNot DBNull.Value Then
                        .CdCfop = CType(objReader("Cd_Cfop"), Integer)
                    Else
                        .CdCfop = 0
                    End If
                    If objReader("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = CType(objReader("Cd_Pessoa"), Integer)
                    Else
                        .CdPessoa = 0
                    End If
                    If objReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(objReader("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If objReader("Cd_TipoNF") IsNot DBNull.Value Then
                        .CdTipoNF = CType(objReader("Cd_TipoNF"), Byte)
                    Else
                        .CdTipoNF = 0
                    End If
                    If objReader("Ds_ObservacaoUsuario") IsNot DBNull.Value Then
                        .DsObservacaoUsuario = CType(objReader("Ds_ObservacaoUsuario"), String)
                    Else
                        .DsObservacaoUsuario = String.Empty
                    End If
                    If objReader("Dt_Escrituracao") IsNot DBNull.Value Then
                        .DtEscrituracao = CType(objReader("Dt_Escrituracao"), Date)
                    Else
                        .DtEscrituracao = Nothing
                    End If
                    If objReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(objReader("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If objReader("No_Ano") IsNot DBNull.Value Then
                        .NoAno = CType(objReader("No_Ano"), Integer)
                    Else
                        .NoAno = 0
                    End If
                    If objReader("No_DocumentoFiscal") IsNot DBNull.Value Then
                        .NoDocumentoFiscal = CType(objReader("No_DocumentoFiscal"), Integer)
                    Else
                        .NoDocumentoFiscal = 0
                    End If
                    If objReader("No_Entrada") IsNot DBNull.Value Then
                        .NoEntrada = CType(objReader("No_Entrada"), Integer)
                    Else
                        .NoEntrada = 0
                    End If
                    If objReader("No_Mes") IsNot DBNull.Value Then
                        .NoMes = CType(objReader("No_Mes"), Integer)
                    Else
                        .NoMes = 0
                    End If
                    If objReader("Tx_Icms") IsNot DBNull.Value Then
                        .TxIcms = CType(objReader("Tx_Icms"), Decimal)
                    Else
                        .TxIcms = 0
                    End If
                    If objReader("Vl_BasCalIcmsNF") IsNot DBNull.Value Then
                        .VlBasCalIcmsNF = CType(objReader("Vl_BasCalIcmsNF"), Decimal)
                    Else
                        .VlBasCalIcmsNF = 0
                    End If
                    If objReader("Vl_BasCalIcmsSTNF") IsNot DBNull.Value Then
                        .VlBasCalIcmsSTNF = CType(objReader("Vl_BasCalIcmsSTNF"), Decimal)
                    Else
                        .VlBasCalIcmsSTNF = 0
                    End If
                    If objReader("Vl_BaseCalculoICMS") IsNot DBNull.Value Then
                        .VlBaseCalculoICMS = CType(objReader("Vl_BaseCalculoICMS"), Decimal)
                    Else
                        .VlBaseCalculoICMS = 0
                    End If
                    If objReader("Vl_Contabil") IsNot DBNull.Value Then
                        .VlContabil = CType(objReader("Vl_Contabil"), Decimal)
                    Else
                        .VlContabil = 0
                    End If
                    If objReader("Vl_Icms") IsNot DBNull.Value Then
                        .VlIcms = CType(objReader("Vl_Icms"), Decimal)
                    Else
                        .VlIcms = 0
                    End If
                    If objReader("Vl_IcmsNF") IsNot DBNull.Value Then
                        .VlIcmsNF = CType(objReader("Vl_IcmsNF"), Decimal)
                    Else
                        .VlIcmsNF = 0
                    End If
                    If objReader("Vl_IcmsSTNF") IsNot DBNull.Value Then
                        .VlIcmsSTNF = CType(objReader("Vl_IcmsSTNF"), Decimal)
                    Else
                        .VlIcmsSTNF = 0
                    End If
                    If objReader("Vl_IsentasOuNaoTributada") IsNot DBNull.Value Then
                        .VlIsentasOuNaoTributada = CType(objReader("Vl_IsentasOuNaoTributada"), Decimal)
                    Else
                        .VlIsentasOuNaoTributada = 0
                    End If
                    If objReader("Vl_Outras") IsNot DBNull.Value Then
                        .VlOutras = CType(objReader("Vl_Outras"), Decimal)
                    Else
                        .VlOutras = 0
                    End If
                    If objReader("Cd_CgcCpf") IsNot DBNull.Value Then
                        .CdCgcCpf = CType(objReader("Cd_CgcCpf"), String)
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If objReader("Ds_SiglaUF") IsNot DBNull.Value Then
                        .DsSiglaUF = CType(objReader("Ds_SiglaUF"), String)
                    Else
                        .DsSiglaUF = String.Empty
                    End If
                    If objReader("Ds_Especie") IsNot DBNull.Value Then
                        .DsEspecie = CType(objReader("Ds_Especie"), String)
                    Else
                        .DsEspecie = String.Empty
                    End If
                    If objReader("Dt_Emissao") IsNot DBNull.Value Then
                        .DtEmissao = CType(objReader("Dt_Emissao"), Date)
                    Else
                        .DtEmissao = Nothing
                    End If
                    If objReader("Ds_SerieSubSerie") IsNot DBNull.Value Then
                        .DsSerieSubSerie = CType(objReader("Ds_SerieSubSerie"), String)
                    Else
                        .DsSerieSubSerie = String.Empty
                    End If
                    If objReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(objReader("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection whether the lookup matched, missed or failed.
            Me.BDados.FecharConexao()
            If objReader IsNot Nothing Then objReader.Close()
        End Try
        ' Either a fully mapped BO or Nothing; a failure throws instead of returning.
        Return objRegistroDeEntradaICMSBO
    End Function
    ''' <summary>
    ''' Same query and row mapping as Consultar, but it neither opens nor closes the connection, so
    ''' the caller must have BDados open already and it stays open afterwards.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdCfop As Integer = 0, _
    Optional ByVal CdPessoa As Integer = 0, _
    Optional ByVal CdPessoaUsuaria As Integer = 0, _
    Optional ByVal CdTipoNF As Byte = 0, _
    Optional ByVal NoAno As Integer = 0, _
    Optional ByVal NoDocumentoFiscal As Integer = 0, _
    Optional ByVal NoMes As Integer = 0, _
    Optional ByVal TxIcms As Decimal = 0, _
    Optional ByVal NoEntrada As Integer = 0 _
    ) As List(Of RegistroDeEntradaICMSBO)
        Dim objDAL As IRegistroDeEntradaICMSDAL = FabricaDeDados.FabricarRegistroDeEntradaICMSDAL
        Dim objReader As Common.DbDataReader = Nothing
        Dim objLista As New List(Of RegistroDeEntradaICMSBO)
        ' No AbrirConexao here: the connection state is owned by whoever called this method.
        Try
            ' Still runs the permission check, which loads the user through the caller's open
            ' connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Filters go to the DAL exactly as in Consultar, in the same order.
            objReader = objDAL._consultar(Me.BDados, CdCfop, CdPessoa, CdPessoaUsuaria, CdTipoNF, NoAno, NoDocumentoFiscal, NoMes, TxIcms, NoEntrada)
            Do While objReader.Read
                Dim objRegistroDeEntradaICMSBO As New RegistroDeEntradaICMSBO(Me.BDados)
                With objRegistroDeEntradaICMSBO
                    If objReader("Cd_Cfop") IsNot DBNull.Value Then
                        .CdCfop = CType(objReader("Cd_Cfop"), Integer)
                    Else
                        .CdCfop = 0
                    End If
                    If objReader("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = CType(objReader("Cd_Pessoa"), Integer)
                    Else
                        .CdPessoa = 0
                    End If
                    If objReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(objReader("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If objReader("Cd_TipoNF") IsNot DBNull.Value Then
                        .CdTipoNF = CType(objReader("Cd_TipoNF"), Byte)
                    Else
                        .CdTipoNF = 0
                    End If
                    If objReader("Ds_ObservacaoUsuario") IsNot DBNull.Value Then
                        .DsObservacaoUsuario = CType(objReader("Ds_ObservacaoUsuario"), String)
                    Else
                        .DsObservacaoUsuario = String.Empty
                    End If
                    If objReader("Dt_Escrituracao") IsNot DBNull.Value Then
                        .DtEscrituracao = CType(objReader("Dt_Escrituracao"), Date)
                    Else
                        .DtEscrituracao = Nothing
                    End If
                    If objReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(objReader("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If objReader("No_Ano") IsNot DBNull.Value Then
                        .NoAno = CType(objReader("No_Ano"), Integer)
                    Else
                        .NoAno = 0
                    End If
                    If objReader("No_DocumentoFiscal") IsNot DBNull.Value Then
                        .NoDocumentoFiscal = CType(objReader("No_DocumentoFiscal"), Integer)
                    Else
                        .NoDocumentoFiscal = 0
                    End If
                    If objReader("No_Entrada") IsNot DBNull.Value Then
                        .NoEntrada = CType(objReader("No_Entrada"), Integer)
                    Else
                        .NoEntrada = 0
                    End If
                    If objReader("No_Mes") IsNot DBNull.Value Then
                        .NoMes = CType(objReader("No_Mes"), Integer)
                    Else
                        .NoMes = 0
                    End If
                    If objReader("Tx_Icms") IsNot DBNull.Value Then
                        .TxIcms = CType(objReader("Tx_Icms"), Decimal)
                    Else
                        .TxIcms = 0
                    End If
                    If objReader("Vl_BasCalIcmsNF") IsNot DBNull.Value Then
                        .VlBasCalIcmsNF = CType(objReader("Vl_BasCalIcmsNF"), Decimal)
                    Else
                        .VlBasCalIcmsNF = 0
                    End If
                    If objReader("Vl_BasCalIcmsSTNF") IsNot DBNull.Value Then
                        .VlBasCalIcmsSTNF = CType(objReader("Vl_BasCalIcmsSTNF"), Decimal)
                    Else
                        .VlBasCalIcmsSTNF = 0
                    End If
                    If objReader("Vl_BaseCalculoICMS") IsNot DBNull.Value Then
                        .VlBaseCalculoICMS = CType(objReader("Vl_BaseCalculoICMS"), Decimal)
                    Else
                        .VlBaseCalculoICMS = 0
                    End If
                    If objReader("Vl_Contabil") IsNot DBNull.Value Then
                        .VlContabil = CType(objReader("Vl_Contabil"), Decimal)
                    Else
                        .VlContabil = 0
                    End If
                    If objReader("Vl_Icms") IsNot DBNull.Value Then
                        .VlIcms = CType(objReader("Vl_Icms"), Decimal)
                    Else
                        .VlIcms = 0
                    End If
                    If objReader("Vl_IcmsNF") IsNot DBNull.Value Then
                        .VlIcmsNF = CType(objReader("Vl_IcmsNF"), Decimal)
                    Else
                        .VlIcmsNF = 0
                    End If
                    If objReader("Vl_IcmsSTNF") IsNot DBNull.Value Then
                        .VlIcmsSTNF = CType(objReader("Vl_IcmsSTNF"), Decimal)
                    Else
                        .VlIcmsSTNF = 0
                    End If
                    If objReader("Vl_IsentasOuNaoTributada") IsNot DBNull.Value Then
                        .VlIsentasOuNaoTributada = CType(objReader("Vl_IsentasOuNaoTributada"), Decimal)
                    Else
                        .VlIsentasOuNaoTributada = 0
                    End If
                    If objReader("Vl_Outras") IsNot DBNull.Value Then
                        .VlOutras = CType(objReader("Vl_Outras"), Decimal)
                    Else
                        .VlOutras = 0
                    End If
                    If objReader("Cd_CgcCpf") IsNot DBNull.Value Then
                        .CdCgcCpf = CType(objReader("Cd_CgcCpf"), String)
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If objReader("Ds_SiglaUF") IsNot DBNull.Value Then
                        .DsSiglaUF = CType(objReader("Ds_SiglaUF"), String)
                    Else
                        .DsSiglaUF = String.Empty
                    End If
                    If objReader("Ds_Especie") IsNot DBNull.Value Then
                        .DsEspecie = CType(objReader("Ds_Especie"), String)
                    Else
                        .DsEspecie = String.Empty
                    End If
                    If objReader("Dt_Emissao") IsNot DBNull.Value Then
                        .DtEmissao = CType(objReader("Dt_Emissao"), Date)
                    Else
                        .DtEmissao = Nothing
                    End If
                    If objReader("Ds_SerieSubSerie") IsNot DBNull.Value Then
                        .DsSerieSubSerie = CType(objReader("Ds_SerieSubSerie"), String)
                    Else
                        .DsSerieSubSerie = String.Empty
                    End If
                    If objReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(objReader("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                objLista.Add(objRegistroDeEntradaICMSBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection stays with the caller.
            If objReader IsNot Nothing Then objReader.Close()
        End Try
        ' Empty when no rows matched, never Nothing.
        Return objLista
    End Function
    ''' <summary>
    ''' Works like Obter, with the same all-zero key rule and the same mapping, for callers that
    ''' have already opened BDados; it leaves the connection as it found it.
    ''' </summary>
    Friend Function _obter(ByRef CdCfop As Integer, _
    ByRef CdPessoa As Integer, _
    ByRef CdPessoaUsuaria As Integer, _
    ByRef CdTipoNF As Byte, _
    ByRef NoAno As Integer, _
    ByRef NoDocumentoFiscal As Integer, _
    ByRef NoMes As Integer, _
    ByRef TxIcms As Decimal _
        ) As RegistroDeEntradaICMSBO
        ' Same rejection as Obter: it throws only when all eight keys are zero.
        If CdCfop = 0 And CdPessoa = 0 And CdPessoaUsuaria = 0 And CdTipoNF = 0 And NoAno = 0 And NoDocumentoFiscal = 0 And NoMes = 0 And TxIcms = 0 Then
            Throw New Exception("Erro na consulta da RegistroDeEntradaICMS, não foi informado o código para pesquisa")
        End If
        Dim objDAL As IRegistroDeEntradaICMSDAL = FabricaDeDados.FabricarRegistroDeEntradaICMSDAL
        Dim objReader As Common.DbDataReader
        Dim objRegistroDeEntradaICMSBO As RegistroDeEntradaICMSBO = Nothing
        Try
            ' The permission check uses the caller's connection, since this method opens none.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            objReader = objDAL._obter(Me.BDados, CdCfop, CdPessoa, CdPessoaUsuaria, CdTipoNF, NoAno, NoDocumentoFiscal, NoMes, TxIcms)
            ' First row only; with no row the result stays Nothing.
            If objReader.Read Then
                objRegistroDeEntradaICMSBO = New RegistroDeEntradaICMSBO(Me.BDados)
                With objRegistroDeEntradaICMSBO
                    If objReader("Cd_Cfop") IsNot DBNull.Value Then
                        .CdCfop = CType(objReader("Cd_Cfop"), Integer)
                    Else
                        .CdCfop = 0
                    End If
                    If objReader("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = CType(objReader("Cd_Pessoa"), Integer)
                    Else
                        .CdPessoa = 0
                    End If
                    If objReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(objReader("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If objReader("Cd_TipoNF") IsNot DBNull.Value Then
                        .CdTipoNF = CType(objReader("Cd_TipoNF"), Byte)
                    Else
                        .CdTipoNF = 0
                    End If
                    If objReader("Ds_ObservacaoUsuario") IsNot DBNull.Value Then
                        .DsObservacaoUsuario = CType(objReader("Ds_ObservacaoUsuario"), String)
                    Else
                        .DsObservacaoUsuario = String.Empty
                    End If
                    If objReader("Dt_Escrituracao") IsNot DBNull.Value Then
                        .DtEscrituracao = CType(objReader("Dt_Escrituracao"), Date)
                    Else
                        .DtEscrituracao = Nothing
                    End If
                    If objReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(objReader("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If objReader("No_Ano") IsNot DBNull.Value Then
                        .NoAno = CType(objReader("No_Ano"), Integer)
                    Else
                        .NoAno = 0
                    End If
                    If objReader("No_DocumentoFiscal") IsNot DBNull.Value Then
                        .NoDocumentoFiscal = CType(objReader("No_DocumentoFiscal"), Integer)
                    Else
                        .NoDocumentoFiscal = 0
                    End If
                    If objReader("No_Entrada") IsNot DBNull.Value Then
                        .NoEntrada = CType(objReader("No_Entrada"), Integer)
                    Else
                        .NoEntrada = 0
                    End If
                    If objReader("No_Mes") IsNot DBNull.Value Then
                        .NoMes = CType(objReader("No_Mes"), Integer)
                    Else
                        .NoMes = 0
                    End If
                    If objReader("Tx_Icms") IsNot DBNull.Value Then
                        .TxIcms = CType(objReader("Tx_Icms"), Decimal)
                    Else
                        .TxIcms = 0
                    End If
                    If objReader("Vl_BasCalIcmsNF") IsNot DBNull.Value Then
                        .VlBasCalIcmsNF = CType(objReader("Vl_BasCalIcmsNF"), Decimal)
                    Else
                        .VlBasCalIcmsNF = 0
                    End If
                    If objReader("Vl_BasCalIcmsSTNF") IsNot DBNull.Value Then
                        .VlBasCalIcmsSTNF = CType(objReader("Vl_BasCalIcmsSTNF"), Decimal)
                    Else
                        .VlBasCalIcmsSTNF = 0
                    End If
                    If objReader("Vl_BaseCalculoICMS") IsNot DBNull.Value Then
                        .VlBaseCalculoICMS = CType(objReader("Vl_BaseCalculoICMS"), Decimal)
                    Else
                        .VlBaseCalculoICMS = 0
                    End If
                    If objReader("Vl_Contabil") IsNot DBNull.Value Then
                        .VlContabil = CType(objReader("Vl_Contabil"), Decimal)
                    Else
                        .VlContabil = 0
                    End If
                    If objReader("Vl_Icms") IsNot DBNull.Value Then
                        .VlIcms = CType(objReader("Vl_Icms"), Decimal)
                    Else
                        .VlIcms = 0
                    End If
                    If objReader("Vl_IcmsNF") IsNot DBNull.Value Then
                        .VlIcmsNF = CType(objReader("Vl_IcmsNF"), Decimal)
                    Else
                        .VlIcmsNF = 0
                    End If
                    If objReader("Vl_IcmsSTNF") IsNot DBNull.Value Then
                        .VlIcmsSTNF = CType(objReader("Vl_IcmsSTNF"), Decimal)
                    Else
                        .VlIcmsSTNF = 0
                    End If
                    If objReader("Vl_IsentasOuNaoTributada") IsNot DBNull.Value Then
                        .VlIsentasOuNaoTributada = CType(objReader("Vl_IsentasOuNaoTributada"), Decimal)
                    Else
                        .VlIsentasOuNaoTributada = 0
                    End If
                    If objReader("Vl_Outras") IsNot DBNull.Value Then
                        .VlOutras = CType(objReader("Vl_Outras"), Decimal)
                    Else
                        .VlOutras = 0
                    End If
                    If objReader("Cd_CgcCpf") IsNot DBNull.Value Then
                        .CdCgcCpf = CType(objReader("Cd_CgcCpf"), String)
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If objReader("Ds_SiglaUF") IsNot DBNull.Value Then
                        .DsSiglaUF = CType(objReader("Ds_SiglaUF"), String)
                    Else
                        .DsSiglaUF = String.Empty
                    End If
                    If objReader("Ds_Especie") IsNot DBNull.Value Then
                        .DsEspecie = CType(objReader("Ds_Especie"), String)
                    Else
                        .DsEspecie = String.Empty
                    End If
                    If objReader("Dt_Emissao") IsNot DBNull.Value Then
                        .DtEmissao = CType(objReader("Dt_Emissao"), Date)
                    Else
                        .DtEmissao = Nothing
                    End If
                    If objReader("Ds_SerieSubSerie") IsNot DBNull.Value Then
                        .DsSerieSubSerie = CType(objReader("Ds_SerieSubSerie"), String)
                    Else
                        .DsSerieSubSerie = String.Empty
                    End If
                    If objReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(objReader("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader but not the connection, which the caller manages.
            If objReader IsNot Nothing Then objReader.Close()
        End Try
        Return objRegistroDeEntradaICMSBO
    End Function
    ''' <summary>
    ''' Saves a list of BOs in one new transaction and skips items whose FoiAtualizado is False. An
    ''' empty list, or one with no updated item, completes the scope without writing anything.
    ''' </summary>
    Public Sub Salvar(ByRef RegistroDeEntradaICMSBO As List(Of RegistroDeEntradaICMSBO))
        Try
            ' Opened only for the permission check, which reads the user through BDados.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closed before the TransactionScope starts so that the connection is opened again
            ' inside the new ambient transaction rather than outside it.
            BDados.FecharConexao()
            ' RequiresNew starts a separate transaction even when the caller is already inside
            ' one, so this batch commits or rolls back independently of the caller's transaction.
            Using t As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Reopened inside the scope; every _salvar below runs on this same open
                ' connection.
                Me.BDados.AbrirConexao()
                For Each objRegistroDeEntradaICMSBO As RegistroDeEntradaICMSBO In RegistroDeEntradaICMSBO
                    ' Items not flagged as updated are passed over, so BOs returned by Consultar
                    ' and left untouched cause no database work.
                    If objRegistroDeEntradaICMSBO.FoiAtualizado Then
                        ' Each BO is rebound to this class's database object before saving, so a
                        ' BO created by another instance writes through the connection opened in
                        ' this scope.
                        objRegistroDeEntradaICMSBO.DefinirBDados(Me.BDados)
                        objRegistroDeEntradaICMSBO._salvar()
                    End If
                Next
                ' Reached only if every _salvar returned normally; an exception skips it, and
                ' disposing the scope without Complete rolls the transaction back, undoing items
                ' saved earlier in the loop.
                t.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using block has disposed the scope, closing the connection that was
            ' reopened inside it.
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item form of Salvar: it saves the BO without checking FoiAtualizado, in its own new
    ''' transaction.
    ''' </summary>
    Public Sub Salvar(ByRef RegistroDeEntradaICMSBO As RegistroDeEntradaICMSBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Same close-then-reopen order as the list overload, so the save runs inside the new
            ' scope.
            Me.BDados.FecharConexao()
            ' RequiresNew again, so this save is not joined to any transaction the caller has
            ' open.
            Using t As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                RegistroDeEntradaICMSBO.DefinirBDados(Me.BDados)
                RegistroDeEntradaICMSBO._salvar()
                ' Skipped when _salvar throws, and the scope's disposal then rolls back.
                t.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Returns an empty BO bound to BDados, gated by the "Alterar" permission name rather than
    ''' "Incluir".
    ''' </summary>
    Public Function Novo() As RegistroDeEntradaICMSBO
        Try
            Me.BDados.AbrirConexao()
            ' The connection is opened only so that the permission check can load the user.
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' A Return inside Try still runs Finally, so the connection is already closed when the
            ' caller receives the new BO; the BO is rebound to an open connection when it is
            ' passed to Incluir or Salvar.
            Return New RegistroDeEntradaICMSBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Inserts one BO and returns the Integer produced by its _incluir. Unlike Salvar and Excluir
    ''' it creates no TransactionScope, so the insert runs under whatever ambient transaction the
    ''' caller has, if any.
    ''' </summary>
    Public Function Incluir(ByRef RegistroDeEntradaICMS As RegistroDeEntradaICMSBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' Rebinds the BO to this class's database object before inserting, so a BO from
            ' another instance inserts through this connection.
            RegistroDeEntradaICMS.DefinirBDados(Me.BDados)
            ' Assigning to the function name sets the return value; Finally still closes the
            ' connection before the value reaches the caller.
            Incluir = RegistroDeEntradaICMS._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function
    ''' <summary>
    ''' Updates one BO through its _alterar on the connection opened here, with no TransactionScope
    ''' of its own.
    ''' </summary>
    Public Sub Alterar(ByRef RegistroDeEntradaICMS As RegistroDeEntradaICMSBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The BO is rebound first so that _alterar runs on the connection opened just above.
            RegistroDeEntradaICMS.DefinirBDados(Me.BDados)
            RegistroDeEntradaICMS._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every BO in the list inside one new transaction. Unlike the list Salvar there is no
    ''' FoiAtualizado filter, so _excluir runs for each item; an empty list completes the scope with
    ''' no deletes.
    ''' </summary>
    Public Sub Excluir(ByRef RegistroDeEntradaICMSBO As List(Of RegistroDeEntradaICMSBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            ' Same close-then-reopen pattern as Salvar, so the deletes run inside the new scope.
            Using t As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' Each item is rebound to BDados before _excluir, so all deletes share the one
                ' open connection.
                For Each objRegistroDeEntradaICMSBO As RegistroDeEntradaICMSBO In RegistroDeEntradaICMSBO
                    objRegistroDeEntradaICMSBO.DefinirBDados(Me.BDados)
                    objRegistroDeEntradaICMSBO._excluir()
                Next
                ' Completed only after every _excluir succeeded; one failure rolls back all
                ' deletes in the batch.
                t.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item delete in its own new RequiresNew transaction, with the same permission check
    ''' and connection order as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef RegistroDeEntradaICMSBO As RegistroDeEntradaICMSBO, Optional ByVal IcSincronizando As Boolean = False)
        Try

            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            ' The connection is reopened inside the scope, as in the other transactional methods.
            Using t As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                RegistroDeEntradaICMSBO.DefinirBDados(Me.BDados)
                RegistroDeEntradaICMSBO._excluir()
                t.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
#End Region
#Region "cadastro Permissao"
    ''' <summary>
    ''' Decides whether the current user may run the named operation. It loads the UsuarioBO first,
    ''' so BDados must already be open, and each of the five recognised names yields True.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim flPermitido As Boolean = False
        ' Runs before the Select for every name, so a failure to load the user raises an exception
        ' even for a recognised operation.
        Dim objUsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        ' Only these five exact strings are accepted; callers here pass "Consultar", "Incluir",
        ' "Alterar" or "Excluir".
        Select Case dsMetodo
            Case "Consultar"
                flPermitido = True
            Case "Incluir"
                flPermitido = True
            Case "Alterar"
                flPermitido = True
            Case "Excluir"
                flPermitido = True
            Case "Impremir"
                flPermitido = True
            ' Any other name lands here and throws with that name in the message, so a name that
            ' matches no Case fails instead of returning False.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select
        ' Reached only through one of the five Cases, so the value returned here is always True.
        Return flPermitido
    End Function
#End Region

    ''' <summary>
    ''' Opens the connection and delegates to _gerarRegistroDeEntrada; unlike the other public
    ''' methods it makes no _acessoPermitido call.
    ''' </summary>
    Public Sub GerarRegistroDeEntrada(ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer)
        Try
            ' Opened here because the Friend method below does no connection handling of its own.
            Me.BDados.AbrirConexao()
            _gerarRegistroDeEntrada(CdPessoaUsuaria, NoEntrada)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Passes CdPessoaUsuaria and NoEntrada straight to the DAL's _gerarRegistroDeEntrada on the
    ''' current BDados, without opening or closing anything, so the caller must have the connection
    ''' open.
    ''' </summary>
    Friend Sub _gerarRegistroDeEntrada(ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer)
        Dim objDAL As IRegistroDeEntradaICMSDAL = FabricaDeDados.FabricarRegistroDeEntradaICMSDAL
        ' Returns nothing to the caller; any result exists only in the database, and a DAL failure
        ' propagates out unchanged.
        objDAL._gerarRegistroDeEntrada(Me.BDados, CdPessoaUsuaria, NoEntrada)
    End Sub
End Class
