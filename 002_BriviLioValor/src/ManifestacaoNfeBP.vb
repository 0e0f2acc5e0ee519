' Business-process layer for NF-e manifestation records. It sits between callers and the BO/DAL
' classes. Public methods open the shared BancoDeDados connection, check access through
' _acessoPermitido, delegate the work and close the connection in Finally. The Friend underscore
' variants skip that open/close step so they can run on a connection the caller already opened.
' Reads turn DAL data readers into ManifestacaoNFeBO objects, and saves and deletes run inside a
' new TransactionScope. The SEFAZ operations (manifest events, XML download, DANFE view and print)
' loop over NSUs with one reused BO, pause a second per item and report progress through
' ProcessandoManifestacaoNfe.
Imports System.Drawing.Printing
Imports System.IO
Imports BriviLio.Valor.Comum
Imports BriviLio.ValorNFe
Imports BriviLio.ValorNFe.XML
Imports PdfiumViewer

''' <summary>
''' Each instance is tied for its whole life to one BancoDeDados context and one user. Neither can
''' be swapped after construction, because the properties below are read-only.
''' </summary>
Public Class ManifestacaoNFeBP
    Private _BDados As BancoDeDados    'Propriedade com o Contexto de Banco de Dados.
    ''' <summary>
    ''' User handed to Contexto._obterUsuario whenever _acessoPermitido runs. It is set only by the
    ''' two usable constructors.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
    Private oSHL As Object
    ''' <summary>
    ''' Long-lived BO used by _baixarNfeDoSefaz. Because it is declared WithEvents, its
    ''' AndamentoDoDownload event reaches the handler at the end of the class. BOs created as locals
    ''' in other methods are not wired this way, so their events are not forwarded.
    ''' </summary>
    Public WithEvents ManifestacaoNfeBO As ManifestacaoNFeBO
    ''' <summary>
    ''' This constructor always ends by throwing, so no usable instance can come from it. Callers
    ''' must use the module/user constructor or the Friend constructor that takes an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ManifestacaoNfeBO = New ManifestacaoNfeBO(BDados)
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ManifestacaoNFeBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Picks the database context from the system module. Each listed module produces New
    ''' BancoDeDados(sameModule, ""), so PCPGER gives BancoDeDados(PCPGER, ""). A module not listed
    ''' in the Select leaves _BDados as Nothing, and the first later BDados.AbrirConexao call would
    ''' then fail.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        MyBase.New()
        ManifestacaoNfeBO = New ManifestacaoNfeBO(BDados)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.PCPPRO
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PCPPRO, "")
            Case Enumerador.ModuloSistema.PCPGER
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PCPGER, "")
            Case Enumerador.ModuloSistema.FATGER
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FATGER, "")
            Case Enumerador.ModuloSistema.FATCOR
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FATCOR, "")
            Case Enumerador.ModuloSistema.ECFGER
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ECFGER, "")
            Case Enumerador.ModuloSistema.CTBHON
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTBHON, "")
            Case Enumerador.ModuloSistema.CTBHON2
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTBHON2, "")
            Case Enumerador.ModuloSistema.FATHON
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FATHON, "")
            Case Enumerador.ModuloSistema.FATHON1
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FATHON1, "")
            Case Enumerador.ModuloSistema.FATHON2
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FATHON2, "")
            Case Enumerador.ModuloSistema.FATHON3
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FATHON3, "")
        End Select

        ' The user is stored whatever the module was, so permission checks always have a user to
        ' look up.
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Friend constructor for other business classes that already hold a BancoDeDados. It reuses
    ''' the caller's context instead of building one from a module, so both objects share the same
    ''' connection state.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        MyBase.New()
        ManifestacaoNfeBO = New ManifestacaoNfeBO(Me.BDados)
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

    Public Event AndamentoManifestacaoNFe(ByVal DsAndamento As String)

    ''' <summary>
    ''' Returns every record matching the filters as a list of BOs. The optional defaults (0 for
    ''' Nothing integers, Date.MinValue for Nothing dates, -1 for IcFoiBaixadoXml and NoTipoEvento,
    ''' empty strings) go unchanged to the DAL, which decides what each default means as a filter.
    ''' An empty list, not Nothing, is returned when nothing matches.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal NoNsu As Integer = Nothing, Optional ByVal DsChaveNfe As String = "", Optional ByVal DsCnpjOuCpf As String = "", Optional ByVal HrEmissaoInicial As Date = Nothing, Optional ByVal HrEmissaoFinal As Date = Nothing, Optional ByVal IcFoiBaixadoXml As Integer = -1, Optional ByVal NmPessoaEmitente As String = "", Optional ByVal NoNota As Integer = Nothing, Optional ByVal NoSituacaoNfe As Integer = Nothing, Optional ByVal NoTipoEvento As Integer = -1, Optional ByVal NoTipoOperacao As Integer = Nothing) As List(Of ManifestacaoNFeBO)
        Dim ManifestacaoNfeDAL As IManifestacaoNFeDAL = FabricaDeDados.FabricarManifestacaoNfeDAL
        Dim drManifestacaoNfeDAL As Common.DbDataReader = Nothing
        Dim ManifestacaoNfeBOList As New List(Of ManifestacaoNfeBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido looks
            ' the user up through BDados.
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")


            ' The DAL returns an open reader on the shared connection. Each row read below becomes
            ' one new BO bound to the same BDados, so the returned objects can later save or
            ' delete through this context.
            drManifestacaoNfeDAL = ManifestacaoNfeDAL._consultar(BDados, CdPessoaUsuaria, NoNsu, DsChaveNfe, DsCnpjOuCpf, HrEmissaoInicial, HrEmissaoFinal, IcFoiBaixadoXml, NmPessoaEmitente, NoNota, NoSituacaoNfe, NoTipoEvento, NoTipoOperacao)
            Do While drManifestacaoNfeDAL.Read()
                Dim cManifestacaoNfeBO = New ManifestacaoNfeBO(BDados)
                With cManifestacaoNfeBO
                    ' Every column is checked for DBNull before assignment. A null text column
                    ' becomes String.Empty, and a null numeric or date column becomes Nothing,
                    ' which is the default value of the property's type. Without these checks,
                    ' assigning DBNull.Value to a typed property would throw an invalid cast.
                    If drManifestacaoNfeDAL("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = drManifestacaoNfeDAL("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If drManifestacaoNfeDAL("Ds_ChaveNfe") IsNot DBNull.Value Then
                        .DsChaveNfe = drManifestacaoNfeDAL("Ds_ChaveNfe")
                    Else
                        .DsChaveNfe = String.Empty
                    End If
                    If drManifestacaoNfeDAL("Ds_CnpjOuCpf") IsNot DBNull.Value Then
                        .DsCnpjOuCpf = drManifestacaoNfeDAL("Ds_CnpjOuCpf")
                    Else
                        .DsCnpjOuCpf = String.Empty
                    End If
                    If drManifestacaoNfeDAL("Ds_DigestValue") IsNot DBNull.Value Then
                        .DsDigestValue = drManifestacaoNfeDAL("Ds_DigestValue")
                    Else
                        .DsDigestValue = String.Empty
                    End If
                    If drManifestacaoNfeDAL("Ds_InscricaoEstadual") IsNot DBNull.Value Then
                        .DsInscricaoEstadual = drManifestacaoNfeDAL("Ds_InscricaoEstadual")
                    Else
                        .DsInscricaoEstadual = String.Empty
                    End If
                    If drManifestacaoNfeDAL("Ds_Justificativa") IsNot DBNull.Value Then
                        .DsJustificativa = drManifestacaoNfeDAL("Ds_Justificativa")
                    Else
                        .DsJustificativa = String.Empty
                    End If
                    If drManifestacaoNfeDAL("Ds_MotivoRejeicao") IsNot DBNull.Value Then
                        .DsMotivoRejeicao = drManifestacaoNfeDAL("Ds_MotivoRejeicao")
                    Else
                        .DsMotivoRejeicao = String.Empty
                    End If
                    If drManifestacaoNfeDAL("Ds_Protocolo") IsNot DBNull.Value Then
                        .DsProtocolo = drManifestacaoNfeDAL("Ds_Protocolo")
                    Else
                        .DsProtocolo = String.Empty
                    End If
                    ' For a Date property, Nothing means Date.MinValue, so a null authorization
                    ' time cannot be told apart from that date afterwards.
                    If drManifestacaoNfeDAL("Hr_Autorizacao") IsNot DBNull.Value Then
                        .HrAutorizacao = drManifestacaoNfeDAL("Hr_Autorizacao")
                    Else
                        .HrAutorizacao = Nothing
                    End If
                    If drManifestacaoNfeDAL("Hr_Emissao") IsNot DBNull.Value Then
                        .HrEmissao = drManifestacaoNfeDAL("Hr_Emissao")
                    Else
                        .HrEmissao = Nothing
                    End If
                    If drManifestacaoNfeDAL("Ic_FoiBaixadoXml") IsNot DBNull.Value Then
                        .IcFoiBaixadoXml = drManifestacaoNfeDAL("Ic_FoiBaixadoXml")
                    Else
                        .IcFoiBaixadoXml = Nothing
                    End If
                    If drManifestacaoNfeDAL("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = drManifestacaoNfeDAL("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If drManifestacaoNfeDAL("Nm_PessoaEmitente") IsNot DBNull.Value Then
                        .NmPessoaEmitente = drManifestacaoNfeDAL("Nm_PessoaEmitente")
                    Else
                        .NmPessoaEmitente = String.Empty
                    End If
                    If drManifestacaoNfeDAL("No_Nota") IsNot DBNull.Value Then
                        .NoNota = drManifestacaoNfeDAL("No_Nota")
                    Else
                        .NoNota = Nothing
                    End If
                    If drManifestacaoNfeDAL("No_Nsu") IsNot DBNull.Value Then
                        .NoNsu = drManifestacaoNfeDAL("No_Nsu")
                    Else
                        .NoNsu = Nothing
                    End If
                    If drManifestacaoNfeDAL("No_SituacaoNfe") IsNot DBNull.Value Then
                        .NoSituacaoNfe = drManifestacaoNfeDAL("No_SituacaoNfe")
                    Else
                        .NoSituacaoNfe = Nothing
                    End If
                    If drManifestacaoNfeDAL("No_TipoEvento") IsNot DBNull.Value Then
                        .NoTipoEvento = drManifestacaoNfeDAL("No_TipoEvento")
                    Else
                        .NoTipoEvento = Nothing
                    End If
                    If drManifestacaoNfeDAL("No_TipoOperacao") IsNot DBNull.Value Then
                        .NoTipoOperacao = drManifestacaoNfeDAL("No_TipoOperacao")
                    Else
                        .NoTipoOperacao = Nothing
                    End If
                    If drManifestacaoNfeDAL("No_VersaoLeiaute") IsNot DBNull.Value Then
                        .NoVersaoLeiaute = drManifestacaoNfeDAL("No_VersaoLeiaute")
                    Else
                        .NoVersaoLeiaute = Nothing
                    End If
                    If drManifestacaoNfeDAL("Vl_Total") IsNot DBNull.Value Then
                        .VlTotal = drManifestacaoNfeDAL("Vl_Total")
                    Else
                        .VlTotal = Nothing
                    End If
                    ' The checksum is the one column given an explicit 0 when null instead of
                    ' Nothing.
                    If drManifestacaoNfeDAL("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = drManifestacaoNfeDAL("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ManifestacaoNfeBOList.Add(cManifestacaoNfeBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure alike, so the connection and the reader are released
            ' even when a permission error or a mapping error is thrown.
            BDados.FecharConexao()
            If drManifestacaoNfeDAL IsNot Nothing Then drManifestacaoNfeDAL.Close()
        End Try
        Return ManifestacaoNfeBOList
    End Function
    ''' <summary>
    ''' Loads at most one record by user code and NSU, opening and closing the connection itself.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef NoNsu As Integer) As ManifestacaoNfeBO
        ' Nothing is 0 for Integer, so this throws only when both keys are 0. Obter(0, 0) throws,
        ' while Obter(5, 0) or Obter(0, 42) goes on to the DAL.
        If CdPessoaUsuaria = Nothing And NoNsu = Nothing Then
            Throw New Exception("Erro na consulta da ManifestacaoNFe, não foi informado o código para pesquisa")
        End If
        Dim ManifestacaoNfeDAL As IManifestacaoNFeDAL = FabricaDeDados.FabricarManifestacaoNfeDAL
        Dim drManifestacaoNfeDAL As Common.DbDataReader
        Dim oManifestacaoNfeBO As ManifestacaoNfeBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' Only the first row is read. If the DAL returns no rows, oManifestacaoNfeBO stays
            ' Nothing, and that is what callers get back.
            drManifestacaoNfeDAL = ManifestacaoNfeDAL._obter(BDados, CdPessoaUsuaria, NoNsu)
            If drManifestacaoNfeDAL.Read() Then
                Dim cManifestacaoNfeBO = New ManifestacaoNfeBO(BDados)
                With cManifestacaoNfeBO
                    ' Uses the same DBNull-to-default mapping as Consultar, so records from either
                    ' method carry identical defaults.
                    If drManifestacaoNfeDAL("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = drManifestacaoNfeDAL("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If drManifestacaoNfeDAL("Ds_ChaveNfe") IsNot DBNull.Value Then
                        .DsChaveNfe = drManifestacaoNfeDAL("Ds_ChaveNfe")
                    Else
                        .DsChaveNfe = String.Empty
                    End If
                    If drManifestacaoNfeDAL("Ds_CnpjOuCpf") IsNot DBNull.Value Then
                        .DsCnpjOuCpf = drManifestacaoNfeDAL("Ds_CnpjOuCpf")
                    Else
                        .DsCnpjOuCpf = String.Empty
                    End If
                    If drManifestacaoNfeDAL("Ds_DigestValue") IsNot DBNull.Value Then
                        .DsDigestValue = drManifestacaoNfeDAL("Ds_DigestValue")
                    Else
                        .DsDigestValue = String.Empty
                    End If
                    If drManifestacaoNfeDAL("Ds_InscricaoEstadual") IsNot DBNull.Value Then
                        .DsInscricaoEstadual = drManifestacaoNfeDAL("Ds_InscricaoEstadual")
                    Else
                        .DsInscricaoEstadual = String.Empty
                    End If
                    If drManifestacaoNfeDAL("Ds_Justificativa") IsNot DBNull.Value Then
                        .DsJustificativa = drManifestacaoNfeDAL("Ds_Justificativa")
                    Else
                        .DsJustificativa = String.Empty
                    End If
                    If drManifestacaoNfeDAL("Ds_MotivoRejeicao") IsNot DBNull.Value Then
                        .DsMotivoRejeicao = drManifestacaoNfeDAL("Ds_MotivoRejeicao")
                    Else
                        .DsMotivoRejeicao = String.Empty
                    End If
                    If drManifestacaoNfeDAL("Ds_Protocolo") IsNot DBNull.Value Then
                        .DsProtocolo = drManifestacaoNfeDAL("Ds_Protocolo")
                    Else
                        .DsProtocolo = String.Empty
                    End If
                    If drManifestacaoNfeDAL("Hr_Autorizacao") IsNot DBNull.Value Then
                        .HrAutorizacao = drManifestacaoNfeDAL("Hr_Autorizacao")
                    Else
                        .HrAutorizacao = Nothing
                    End If
                    If drManifestacaoNfeDAL("Hr_Emissao") IsNot DBNull.Value Then
                        .HrEmissao = drManifestacaoNfeDAL("Hr_Emissao")
                    Else
                        .HrEmissao = Nothing
                    End If
                    If drManifestacaoNfeDAL("Ic_FoiBaixadoXml") IsNot DBNull.Value Then
                        .IcFoiBaixadoXml = drManifestacaoNfeDAL("Ic_FoiBaixadoXml")
                    Else
                        .IcFoiBaixadoXml = Nothing
                    End If
                    If drManifestacaoNfeDAL("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = drManifestacaoNfeDAL("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If drManifestacaoNfeDAL("Nm_PessoaEmitente") IsNot DBNull.Value Then
                        .NmPessoaEmitente = drManifestacaoNfeDAL("Nm_PessoaEmitente")
                    Else
                        .NmPessoaEmitente = String.Empty
                    End If
                    If drManifestacaoNfeDAL("No_Nota") IsNot DBNull.Value Then
                        .NoNota = drManifestacaoNfeDAL("No_Nota")
                    Else
                        .NoNota = Nothing
                    End If
                    If drManifestacaoNfeDAL("No_Nsu") IsNot DBNull.Value Then
                        .NoNsu = drManifestacaoNfeDAL("No_Nsu")
                    Else
                        .NoNsu = Nothing
                    End If
                    If drManifestacaoNfeDAL("No_SituacaoNfe") IsNot DBNull.Value Then
                        .NoSituacaoNfe = drManifestacaoNfeDAL("No_SituacaoNfe")
                    Else
                        .NoSituacaoNfe = Nothing
                    End If
                    If drManifestacaoNfeDAL("No_TipoEvento") IsNot DBNull.Value Then
                        .NoTipoEvento = drManifestacaoNfeDAL("No_TipoEvento")
                    Else
                        .NoTipoEvento = Nothing
                    End If
                    If drManifestacaoNfeDAL("No_TipoOperacao") IsNot DBNull.Value Then
                        .NoTipoOperacao = drManifestacaoNfeDAL("No_TipoOperacao")
                    Else
                        .NoTipoOperacao = Nothing
                    End If
                    If drManifestacaoNfeDAL("No_VersaoLeiaute") IsNot DBNull.Value Then
                        .NoVersaoLeiaute = drManifestacaoNfeDAL("No_VersaoLeiaute")
                    Else
                        .NoVersaoLeiaute = Nothing
                    End If
                    If drManifestacaoNfeDAL("Vl_Total") IsNot DBNull.Value Then
                        .VlTotal = drManifestacaoNfeDAL("Vl_Total")
                    Else
                        .VlTotal = Nothing
                    End If
                    If drManifestacaoNfeDAL("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = drManifestacaoNfeDAL("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                oManifestacaoNfeBO = cManifestacaoNfeBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection closes before the function returns, but the returned BO keeps its
            ' reference to BDados for later operations.
            BDados.FecharConexao()
            If drManifestacaoNfeDAL IsNot Nothing Then drManifestacaoNfeDAL.Close()
        End Try
        Return oManifestacaoNfeBO
    End Function
    ''' <summary>
    ''' Same query and mapping as Consultar, but it neither opens nor closes the connection. The
    ''' caller must already hold an open BDados connection, as BaixarXml does. Only the reader is
    ''' closed here, so the connection is left as it was found.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal NoNsu As Integer = Nothing, Optional ByVal DsChaveNfe As String = "", Optional ByVal DsCnpjOuCpf As String = "", Optional ByVal HrEmissaoInicial As Date = Nothing, Optional ByVal HrEmissaoFinal As Date = Nothing, Optional ByVal IcFoiBaixadoXml As Integer = -1, Optional ByVal NmPessoaEmitente As String = "", Optional ByVal NoNota As Integer = Nothing, Optional ByVal NoSituacaoNfe As Integer = Nothing, Optional ByVal NoTipoEvento As Integer = -1, Optional ByVal NoTipoOperacao As Integer = Nothing) As List(Of ManifestacaoNfeBO)
        Dim ManifestacaoNfeDAL As IManifestacaoNFeDAL = FabricaDeDados.FabricarManifestacaoNfeDAL
        Dim drManifestacaoNfeDAL As Common.DbDataReader = Nothing
        Dim ManifestacaoNfeBOList As New List(Of ManifestacaoNfeBO)
        Try
            ' The permission check still runs, and it relies on the caller's open connection for
            ' the user lookup.
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")


            drManifestacaoNfeDAL = ManifestacaoNfeDAL._consultar(BDados, CdPessoaUsuaria, NoNsu, DsChaveNfe, DsCnpjOuCpf, HrEmissaoInicial, HrEmissaoFinal, IcFoiBaixadoXml, NmPessoaEmitente, NoNota, NoSituacaoNfe, NoTipoEvento, NoTipoOperacao)
            Do While drManifestacaoNfeDAL.Read()
                Dim cManifestacaoNfeBO = New ManifestacaoNfeBO(BDados)
                With cManifestacaoNfeBO
                    ' Same column mapping as Consultar.
                    If drManifestacaoNfeDAL("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = drManifestacaoNfeDAL("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If drManifestacaoNfeDAL("Ds_ChaveNfe") IsNot DBNull.Value Then
                        .DsChaveNfe = drManifestacaoNfeDAL("Ds_ChaveNfe")
                    Else
                        .DsChaveNfe = String.Empty
                    End If
                    If drManifestacaoNfeDAL("Ds_CnpjOuCpf") IsNot DBNull.Value Then
                        .DsCnpjOuCpf = drManifestacaoNfeDAL("Ds_CnpjOuCpf")
                    Else
                        .DsCnpjOuCpf = String.Empty
                    End If
                    If drManifestacaoNfeDAL("Ds_DigestValue") IsNot DBNull.Value Then
                        .DsDigestValue = drManifestacaoNfeDAL("Ds_DigestValue")
                    Else
                        .DsDigestValue = String.Empty
                    End If
                    If drManifestacaoNfeDAL("Ds_InscricaoEstadual") IsNot DBNull.Value Then
                        .DsInscricaoEstadual = drManifestacaoNfeDAL("Ds_InscricaoEstadual")
                    Else
                        .DsInscricaoEstadual = String.Empty
                    End If
                    If drManifestacaoNfeDAL("Ds_Justificativa") IsNot DBNull.Value Then
                        .DsJustificativa = drManifestacaoNfeDAL("Ds_Justificativa")
                    Else
                        .DsJustificativa = String.Empty
                    End If
                    If drManifestacaoNfeDAL("Ds_MotivoRejeicao") IsNot DBNull.Value Then
                        .DsMotivoRejeicao = drManifestacaoNfeDAL("Ds_MotivoRejeicao")
                    Else
                        .DsMotivoRejeicao = String.Empty
                    End If
                    If drManifestacaoNfeDAL("Ds_Protocolo") IsNot DBNull.Value Then
                        .DsProtocolo = drManifestacaoNfeDAL("Ds_Protocolo")
                    Else
                        .DsProtocolo = String.Empty
                    End If
                    If drManifestacaoNfeDAL("Hr_Autorizacao") IsNot DBNull.Value Then
                        .HrAutorizacao = drManifestacaoNfeDAL("Hr_Autorizacao")
                    Else
                        .HrAutorizacao = Nothing
                    End If
                    If drManifestacaoNfeDAL("Hr_Emissao") IsNot DBNull.Value Then
                        .HrEmissao = drManifestacaoNfeDAL("Hr_Emissao")
                    Else
                        .HrEmissao = Nothing
                    End If
                    If drManifestacaoNfeDAL("Ic_FoiBaixadoXml") IsNot DBNull.Value Then
                        .IcFoiBaixadoXml = drManifestacaoNfeDAL("Ic_FoiBaixadoXml")
                    Else
                        .IcFoiBaixadoXml = Nothing
                    End If
                    If drManifestacaoNfeDAL("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = drManifestacaoNfeDAL("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If drManifestacaoNfeDAL("Nm_PessoaEmitente") IsNot DBNull.Value Then
                        .NmPessoaEmitente = drManifestacaoNfeDAL("Nm_PessoaEmitente")
                    Else
                        .NmPessoaEmitente = String.Empty
                    End If
                    If drManifestacaoNfeDAL("No_Nota") IsNot DBNull.Value Then
                        .NoNota = drManifestacaoNfeDAL("No_Nota")
                    Else
                        .NoNota = Nothing
                    End If
                    If drManifestacaoNfeDAL("No_Nsu") IsNot DBNull.Value Then
                        .NoNsu = drManifestacaoNfeDAL("No_Nsu")
                    Else
                        .NoNsu = Nothing
                    End If
                    If drManifestacaoNfeDAL("No_SituacaoNfe") IsNot DBNull.Value Then
                        .NoSituacaoNfe = drManifestacaoNfeDAL("No_SituacaoNfe")
                    Else
                        .NoSituacaoNfe = Nothing
                    End If
                    If drManifestacaoNfeDAL("No_TipoEvento") IsNot DBNull.Value Then
                        .NoTipoEvento = drManifestacaoNfeDAL("No_TipoEvento")
                    Else
                        .NoTipoEvento = Nothing
                    End If
                    If drManifestacaoNfeDAL("No_TipoOperacao") IsNot DBNull.Value Then
                        .NoTipoOperacao = drManifestacaoNfeDAL("No_TipoOperacao")
                    Else
                        .NoTipoOperacao = Nothing
                    End If
                    If drManifestacaoNfeDAL("No_VersaoLeiaute") IsNot DBNull.Value Then
                        .NoVersaoLeiaute = drManifestacaoNfeDAL("No_VersaoLeiaute")
                    Else
                        .NoVersaoLeiaute = Nothing
                    End If
                    If drManifestacaoNfeDAL("Vl_Total") IsNot DBNull.Value Then
                        .VlTotal = drManifestacaoNfeDAL("Vl_Total")
                    Else
                        .VlTotal = Nothing
                    End If
                    If drManifestacaoNfeDAL("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = drManifestacaoNfeDAL("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ManifestacaoNfeBOList.Add(cManifestacaoNfeBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection belongs to the caller.
            If drManifestacaoNfeDAL IsNot Nothing Then drManifestacaoNfeDAL.Close()
        End Try
        Return ManifestacaoNfeBOList
    End Function
    ''' <summary>
    ''' Friend single-record lookup with the same 0/0 guard as Obter. It leaves connection handling
    ''' to the caller.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef NoNsu As Integer) As ManifestacaoNfeBO
        If CdPessoaUsuaria = Nothing And NoNsu = Nothing Then
            Throw New Exception("Erro na consulta da ManifestacaoNFe, não foi informado o código para pesquisa")
        End If
        Dim ManifestacaoNfeDAL As IManifestacaoNFeDAL = FabricaDeDados.FabricarManifestacaoNfeDAL
        Dim drManifestacaoNfeDAL As Common.DbDataReader
        Dim oManifestacaoNfeBO As ManifestacaoNfeBO = Nothing
        Try
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' Returns Nothing when the reader has no row.
            drManifestacaoNfeDAL = ManifestacaoNfeDAL._obter(BDados, CdPessoaUsuaria, NoNsu)
            If drManifestacaoNfeDAL.Read() Then
                Dim cManifestacaoNfeBO = New ManifestacaoNfeBO(BDados)
                With cManifestacaoNfeBO
                    ' Same column mapping as Obter.
                    If drManifestacaoNfeDAL("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = drManifestacaoNfeDAL("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If drManifestacaoNfeDAL("Ds_ChaveNfe") IsNot DBNull.Value Then
                        .DsChaveNfe = drManifestacaoNfeDAL("Ds_ChaveNfe")
                    Else
                        .DsChaveNfe = String.Empty
                    End If
                    If drManifestacaoNfeDAL("Ds_CnpjOuCpf") IsNot DBNull.Value Then
                        .DsCnpjOuCpf = drManifestacaoNfeDAL("Ds_CnpjOuCpf")
                    Else
                        .DsCnpjOuCpf = String.Empty
                    End If
                    If drManifestacaoNfeDAL("Ds_DigestValue") IsNot DBNull.Value Then
                        .DsDigestValue = drManifestacaoNfeDAL("Ds_DigestValue")
                    Else
                        .DsDigestValue = String.Empty
                    End If
                    If drManifestacaoNfeDAL("Ds_InscricaoEstadual") IsNot DBNull.Value Then
                        .DsInscricaoEstadual = drManifestacaoNfeDAL("Ds_InscricaoEstadual")
                    Else
                        .DsInscricaoEstadual = String.Empty
                    End If
                    If drManifestacaoNfeDAL("Ds_Justificativa") IsNot DBNull.Value Then
                        .DsJustificativa = drManifestacaoNfeDAL("Ds_Justificativa")
                    Else
                        .DsJustificativa = String.Empty
                    End If
                    If drManifestacaoNfeDAL("Ds_MotivoRejeicao") IsNot DBNull.Value Then
                        .DsMotivoRejeicao = drManifestacaoNfeDAL("Ds_MotivoRejeicao")
                    Else
                        .DsMotivoRejeicao = String.Empty
                    End If
                    If drManifestacaoNfeDAL("Ds_Protocolo") IsNot DBNull.Value Then
                        .DsProtocolo = drManifestacaoNfeDAL("Ds_Protocolo")
                    Else
                        .DsProtocolo = String.Empty
                    End If
                    If drManifestacaoNfeDAL("Hr_Autorizacao") IsNot DBNull.Value Then
                        .HrAutorizacao = drManifestacaoNfeDAL("Hr_Autorizacao")
                    Else
                        .HrAutorizacao = Nothing
                    End If
                    If drManifestacaoNfeDAL("Hr_Emissao") IsNot DBNull.Value Then
                        .HrEmissao = drManifestacaoNfeDAL("Hr_Emissao")
                    Else
                        .HrEmissao = Nothing
                    End If
                    If drManifestacaoNfeDAL("Ic_FoiBaixadoXml") IsNot DBNull.Value Then
                        .IcFoiBaixadoXml = drManifestacaoNfeDAL("Ic_FoiBaixadoXml")
                    Else
                        .IcFoiBaixadoXml = Nothing
                    End If
                    If drManifestacaoNfeDAL("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = drManifestacaoNfeDAL("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If drManifestacaoNfeDAL("Nm_PessoaEmitente") IsNot DBNull.Value Then
                        .NmPessoaEmitente = drManifestacaoNfeDAL("Nm_PessoaEmitente")
                    Else
                        .NmPessoaEmitente = String.Empty
                    End If
                    If drManifestacaoNfeDAL("No_Nota") IsNot DBNull.Value Then
                        .NoNota = drManifestacaoNfeDAL("No_Nota")
                    Else
                        .NoNota = Nothing
                    End If
                    If drManifestacaoNfeDAL("No_Nsu") IsNot DBNull.Value Then
                        .NoNsu = drManifestacaoNfeDAL("No_Nsu")
                    Else
                        .NoNsu = Nothing
                    End If
                    If drManifestacaoNfeDAL("No_SituacaoNfe") IsNot DBNull.Value Then
                        .NoSituacaoNfe = drManifestacaoNfeDAL("No_SituacaoNfe")
                    Else
                        .NoSituacaoNfe = Nothing
                    End If
                    If drManifestacaoNfeDAL("No_TipoEvento") IsNot DBNull.Value Then
                        .NoTipoEvento = drManifestacaoNfeDAL("No_TipoEvento")
                    Else
                        .NoTipoEvento = Nothing
                    End If
                    If drManifestacaoNfeDAL("No_TipoOperacao") IsNot DBNull.Value Then
                        .NoTipoOperacao = drManifestacaoNfeDAL("No_TipoOperacao")
                    Else
                        .NoTipoOperacao = Nothing
                    End If
                    If drManifestacaoNfeDAL("No_VersaoLeiaute") IsNot DBNull.Value Then
                        .NoVersaoLeiaute = drManifestacaoNfeDAL("No_VersaoLeiaute")
                    Else
                        .NoVersaoLeiaute = Nothing
                    End If
                    If drManifestacaoNfeDAL("Vl_Total") IsNot DBNull.Value Then
                        .VlTotal = drManifestacaoNfeDAL("Vl_Total")
                    Else
                        .VlTotal = Nothing
                    End If
                    If drManifestacaoNfeDAL("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = drManifestacaoNfeDAL("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                oManifestacaoNfeBO = cManifestacaoNfeBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If drManifestacaoNfeDAL IsNot Nothing Then drManifestacaoNfeDAL.Close()
        End Try
        Return oManifestacaoNfeBO
    End Function

    ''' <summary>
    ''' Saves a batch as one unit of work. Only records whose FoiAtualizado() is true are written.
    ''' </summary>
    Public Sub Salvar(ByRef ManifestacaoNFeBO As List(Of ManifestacaoNFeBO))
        Try
            BDados.AbrirConexao()
            ' The permission check runs on a short-lived connection that is closed again before
            ' the transaction starts.
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()
            ' RequiresNew starts a transaction independent of any ambient one the caller may have.
            ' Reopening the connection inside the scope is what lets the saves run under it.
            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each cManifestacaoNFeBO In ManifestacaoNFeBO
                    ' Unchanged records are skipped, so an untouched list leads to no database
                    ' writes but still completes the transaction.
                    If cManifestacaoNFeBO.FoiAtualizado() Then
                        ' Each BO is rebound to this BP's context before saving, because it may
                        ' have been created against another BancoDeDados.
                        cManifestacaoNFeBO.DefinirBDados(BDados)

                        cManifestacaoNFeBO._salvar()
                    End If
                Next
                ' Complete is reached only if every _salvar succeeded. An exception skips it, and
                ' disposing the scope then rolls back the whole batch, including records already
                ' saved in this loop.
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection whether the scope completed or rolled back.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-record save. Unlike the list version, it does not check FoiAtualizado and always
    ''' calls _salvar, inside its own RequiresNew transaction.
    ''' </summary>
    Public Sub Salvar(ByRef ManifestacaoNFeBO As ManifestacaoNFeBO)
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()
            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ManifestacaoNFeBO.DefinirBDados(BDados)
                ManifestacaoNFeBO._salvar()
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Creates an empty BO bound to this context after checking "Alterar" access. The connection is
    ''' opened only for the permission lookup.
    ''' </summary>
    Public Function Novo() As ManifestacaoNfeBO
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            ' The Return value is built before Finally runs, so the caller gets the new BO and the
            ' connection is still closed afterwards.
            Return New ManifestacaoNfeBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Inserts one record without a TransactionScope and returns whatever integer _incluir
    ''' produces. The BO is rebound to this context first.
    ''' </summary>
    Public Function Incluir(ByRef ManifestacaoNFe As ManifestacaoNfeBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            ManifestacaoNFe.DefinirBDados(BDados)
            Return ManifestacaoNFe._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Updates one record without a TransactionScope after checking "Alterar" access. The BO is
    ''' rebound to this context first.
    ''' </summary>
    Public Sub Alterar(ByRef ManifestacaoNFe As ManifestacaoNfeBO)
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            ManifestacaoNFe.DefinirBDados(BDados)
            ManifestacaoNFe._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every BO in the list inside one RequiresNew transaction. If any _excluir throws,
    ''' Complete is skipped and none of the deletions in this call are kept.
    ''' </summary>
    Public Sub Excluir(ByRef ManifestacaoNFeBO As List(Of ManifestacaoNFeBO), Optional ByVal IcSincronizando As Boolean = Nothing)
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each cManifestacaoNFeBO In ManifestacaoNFeBO
                    cManifestacaoNFeBO.DefinirBDados(BDados)
                    cManifestacaoNFeBO._excluir()
                Next
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes a single BO inside its own RequiresNew transaction. It uses the same
    ''' close-then-reopen order as the list version.
    ''' </summary>
    Public Sub Excluir(ByRef ManifestacaoNFeBO As ManifestacaoNFeBO, Optional ByVal IcSincronizando As Boolean = Nothing)
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ManifestacaoNFeBO.DefinirBDados(BDados)
                ManifestacaoNFeBO._excluir()
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Progress channel for the long-running SEFAZ, XML and DANFE operations. It is raised with a
    ''' text message per step or item, sometimes an empty string, and also carries progress
    ''' forwarded from the WithEvents BO.
    ''' </summary>
    Public Event ProcessandoManifestacaoNfe(ByVal DsAndamento As String)

    ''' <summary>
    ''' Grants or refuses an operation by name. The five recognized names ("Consultar", "Incluir",
    ''' "Alterar", "Excluir", "Imprimir") all return True. Any other name throws
    ''' ErroGenericoException instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        _acessoPermitido = False
        ' The user lookup goes through BDados, which is why every public caller opens the
        ' connection before calling this function.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, BDados)

        ' Names are compared as exact strings, so _acessoPermitido("consultar") in lower case
        ' falls to Case Else and throws.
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
        Return _acessoPermitido
    End Function

    ''' <summary>
    ''' Sends one manifestation event to SEFAZ for each NSU in the list, and returns the result of
    ''' the last event sent. Returning False for a "not performed" event means the user cancelled or
    ''' left the justification empty, and the remaining NSUs are not processed.
    ''' </summary>
    Public Function ManifestarSefaz(ByVal ManifestacaoNsuList As List(Of Integer), ByRef NoTipoEvento As Comum.Enumerador.EventoDeManifestacao) As Boolean
        ' One BO is reused for every NSU. Limpar resets it before each iteration so values from
        ' the previous note do not leak into the next request.
        Dim manifestacaoNfeBO1 As New ManifestacaoNFeBO(BDados)
        Dim bSucesso As Boolean = True
        Dim dsJustificativa As String
        Try
            Me.BDados.AbrirConexao()
            For Each nsu In ManifestacaoNsuList
                RaiseEvent ProcessandoManifestacaoNfe("Iniciando o Download da Nota Fiscal com o Nsu :" & nsu.ToString())
                With manifestacaoNfeBO1 : .Limpar()
                    ' The user code comes from Contexto rather than from this BP, and _consultar
                    ' then loads the record for that user and NSU into the reused BO.
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .NoNsu = nsu
                    ._consultar()
                    ' Maps the application's event enum to the XML schema's event description, so
                    ' Ciencia becomes TEventoInfEventoDetEventoDescEvento.Ciência. An event value
                    ' outside the four cases sends nothing and leaves bSucesso unchanged.
                    Select Case NoTipoEvento
                        Case Enumerador.EventoDeManifestacao.Ciencia
                            ' Each assignment overwrites bSucesso, so a failure on an early NSU
                            ' followed by a success on the last one makes the function return
                            ' True.
                            bSucesso = ._manifestarSefaz(TEventoInfEventoDetEventoDescEvento.Ciência)
                        Case Enumerador.EventoDeManifestacao.Confirmada
                            bSucesso = ._manifestarSefaz(TEventoInfEventoDetEventoDescEvento.Confirmação)
                        Case Enumerador.EventoDeManifestacao.Desconhecida
                            bSucesso = ._manifestarSefaz(TEventoInfEventoDetEventoDescEvento.Desconhecimento)
                        Case Enumerador.EventoDeManifestacao.NaoRealizada
                            ' Only the "not performed" event needs a justification. The first
                            ' prompt starts empty because dsJustificativa has not been assigned
                            ' yet.
                            .DsJustificativa = InputBox("Digite a justificativa com no minimo de 15 caracteres para Nsu : " & .NoNsu, "Digite a Justificativa", dsJustificativa)
                            dsJustificativa = .DsJustificativa
                            ' InputBox returns an empty string when the user cancels. Returning
                            ' here stops the whole batch, and Finally still closes the connection.
                            If .DsJustificativa.Length = 0 Then
                                Return False
                            End If
                            ' Keeps asking until the text has at least 15 characters, prefilling
                            ' each prompt with the last text typed. Typing "curto" (5 characters)
                            ' shows the warning and reopens the prompt with "curto" already filled
                            ' in, while clearing the box exits with False.
                            Do While .DsJustificativa.Length < 15
                                MsgBox("A justificativa tem que ter no minimo 15 caracteres", vbInformation, "Aviso")
                                .DsJustificativa = InputBox("Digite a justificativa com no minimo de 15 caracteres para Nsu : " & .NoNsu, "Digite a Justificativa", dsJustificativa)
                                dsJustificativa = .DsJustificativa
                                If .DsJustificativa.Length = 0 Then Return False
                            Loop
                            bSucesso = ._manifestarSefaz(TEventoInfEventoDetEventoDescEvento.Operação_Não_Realizada)
                    End Select
                End With
                ' Spaces successive SEFAZ requests one second apart, so a list of 10 NSUs takes at
                ' least 10 seconds.
                Threading.Thread.Sleep(1000)
                RaiseEvent ProcessandoManifestacaoNfe("Concluido o Download da Nota Fiscal com o Nsu :" & nsu.ToString())
            Next
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return bSucesso
    End Function
    ''' <summary>
    ''' Sends one manifestation event for a single note found by its access key instead of by NSU.
    ''' It uses the same event mapping and the same justification rules as the list overload.
    ''' </summary>
    Public Function ManifestarSefaz(ByVal DsChave As String, ByRef NoTipoEvento As Comum.Enumerador.EventoDeManifestacao) As Boolean
        Dim manifestacaoNfeBO1 As New ManifestacaoNFeBO(BDados)
        Dim bSucesso As Boolean = True
        Dim dsJustificativa As String
        Try
            Me.BDados.AbrirConexao()
            RaiseEvent ProcessandoManifestacaoNfe("Iniciando o Download da Nota Fiscal com o Nsu :" & DsChave.ToString())
            With manifestacaoNfeBO1 : .Limpar()
                .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                .DsChaveNfe = DsChave
                ' _consultar loads the record by user and key, which also fills .NoNsu for the
                ' justification prompt below.
                ._consultar()
                Select Case NoTipoEvento
                    Case Enumerador.EventoDeManifestacao.Ciencia
                        bSucesso = ._manifestarSefaz(TEventoInfEventoDetEventoDescEvento.Ciência, DsChave)
                    Case Enumerador.EventoDeManifestacao.Confirmada
                        bSucesso = ._manifestarSefaz(TEventoInfEventoDetEventoDescEvento.Confirmação, DsChave)
                    Case Enumerador.EventoDeManifestacao.Desconhecida
                        bSucesso = ._manifestarSefaz(TEventoInfEventoDetEventoDescEvento.Desconhecimento, DsChave)
                    Case Enumerador.EventoDeManifestacao.NaoRealizada
                        ' The same 15-character justification loop as the NSU overload. Cancelling
                        ' returns False before any event is sent.
                        .DsJustificativa = InputBox("Digite a justificativa com no minimo de 15 caracteres para Nsu : " & .NoNsu, "Digite a Justificativa", dsJustificativa)
                        dsJustificativa = .DsJustificativa
                        If .DsJustificativa.Length = 0 Then
                            Return False
                        End If
                        Do While .DsJustificativa.Length < 15
                            MsgBox("A justificativa tem que ter no minimo 15 caracteres", vbInformation, "Aviso")
                            .DsJustificativa = InputBox("Digite a justificativa com no minimo de 15 caracteres para Nsu : " & .NoNsu, "Digite a Justificativa", dsJustificativa)
                            dsJustificativa = .DsJustificativa
                            If .DsJustificativa.Length = 0 Then Return False
                        Loop
                        bSucesso = ._manifestarSefaz(TEventoInfEventoDetEventoDescEvento.Operação_Não_Realizada)
                End Select
            End With
            Threading.Thread.Sleep(1000)
            RaiseEvent ProcessandoManifestacaoNfe("Concluido o Download da Nota Fiscal com o Nsu :" & DsChave.ToString())
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return bSucesso
    End Function
    ''' <summary>
    ''' Opens the connection and runs the SEFAZ download routine, which chooses its own starting
    ''' NSU.
    ''' </summary>
    Public Function DFeSefaz(ByVal NoNsu As Integer) As Boolean
        Try
            Me.BDados.AbrirConexao()
            Return Me._baixarNfeDoSefaz()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Opens the connection and runs the same SEFAZ download as DFeSefaz, returning its success
    ''' flag.
    ''' </summary>
    Public Function BaixarNfeDoSefaz(Optional ByVal DsChaveNfe As String = "") As Boolean
        Try
            Me.BDados.AbrirConexao()
            Return _baixarNfeDoSefaz()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Exports the XML of every record matching the filters to files named &lt;key&gt;.xml inside
    ''' DsCaminho. It returns False if any single export failed, but keeps going through the rest of
    ''' the records.
    ''' </summary>
    Public Function BaixarXml(ByVal CdPessoaUsuaria As Integer, ByVal DsCaminho As String, ByVal NoNsu As Integer, ByVal DsChaveNfe As String, ByVal NmPessoa As String, ByVal DtEmissaoInicial As DateTime, ByVal DtEmissaoFinal As DateTime) As Boolean
        Dim manifestacaoBOList As New List(Of ManifestacaoNFeBO)
        Dim bSucesso As Boolean = True
        Dim bSucessoTmp As Boolean = True
        Try
            BDados.AbrirConexao()
            ' The Friend _consultar is used because the connection was just opened here. The
            ' public Consultar would close it in its Finally before the export loop. The fixed
            ' arguments ("" for the CNPJ/CPF, -1, Nothing) leave those filters at their query
            ' defaults.
            manifestacaoBOList = _consultar(CdPessoaUsuaria, NoNsu, DsChaveNfe, "", DtEmissaoInicial, DtEmissaoFinal, -1, NmPessoa, Nothing, Nothing, -1, Nothing)
            For Each manifestacaoBO In manifestacaoBOList
                With manifestacaoBO
                    ' Records without an access key are skipped, since no file name can be built
                    ' for them. bSucessoTmp then keeps its value from the previous record.
                    If .DsChaveNfe <> String.Empty Then
                        bSucessoTmp = ._baixarXml(BDados.Conexao, DsCaminho & "\" & .DsChaveNfe & ".xml", 3)
                    End If
                    ' Failure is sticky: results True, False, True end with bSucesso False.
                    If Not bSucessoTmp Then
                        bSucesso = bSucessoTmp
                    End If
                End With
                ' One-second pause per record, followed by an empty progress message so listeners
                ' can advance a counter.
                Threading.Thread.Sleep(1000)
                RaiseEvent ProcessandoManifestacaoNfe("")
            Next
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return bSucesso
    End Function
    ''' <summary>
    ''' Exports XML for a list of NSUs (the list is named NoNotaList, but its values are assigned to
    ''' .NoNsu). A note with no stored XML is logged to a text file instead of aborting the batch.
    ''' </summary>
    Public Function BaixarXml(ByVal NoNotaList As List(Of Integer), ByRef DsCaminho As String) As Boolean
        Dim manifestacaoBo1 As New ManifestacaoNFeBO(BDados)
        Dim bSucesso As Boolean = True
        Dim bSucessoTmp As Boolean = True
        Try
            Me.BDados.AbrirConexao()
            For Each NoNota In NoNotaList
                ' The inner Try isolates each NSU, so a missing XML for one note does not stop the
                ' others.
                Try
                    With manifestacaoBo1 : .Limpar()
                        .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                        .NoNsu = NoNota
                        ._consultar()
                        If .DsChaveNfe <> String.Empty Then
                            bSucessoTmp = ._baixarXml(BDados.Conexao, DsCaminho & "\" & .DsChaveNfe & ".xml", 3)
                        End If
                        If Not bSucessoTmp Then
                            bSucesso = bSucessoTmp
                        End If
                    End With
                    Threading.Thread.Sleep(1000)
                    RaiseEvent ProcessandoManifestacaoNfe("")
                Catch ex As Exception
                    ' Only this exact message text is treated as "no XML". Any other error is
                    ' rethrown and ends the whole batch. If that message is reworded in the BO,
                    ' every missing XML becomes a fatal error here.
                    If ex.Message.IndexOf("Não foi encontrado Xml para nota de chave :") <> -1 Then
                        bSucesso = False
                        ' Writes a fixed-width line to "Notas Sem XML" under DsCaminho, with the
                        ' emission date padded to 19 characters and the note number to 15. The
                        ' pause and the progress event are skipped for that NSU because they come
                        ' after the failing call.
                        Texto.Escrever(DsCaminho, "Notas Sem XML", "Data : " & manifestacaoBo1.HrEmissao.ToString.PadRight(19, " ") & " ,Nota : " & manifestacaoBo1.NoNota.ToString.PadRight(15, " ") & " ,Chave : " & manifestacaoBo1.DsChaveNfe)
                    Else
                        Throw ex
                    End If
                End Try
            Next
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return bSucesso
    End Function
    ''' <summary>
    ''' Imports every .xml file in the folder through _salvarXmlNfe and returns False if any file
    ''' failed. The remaining files are still processed.
    ''' </summary>
    Public Function SalvarXmlNfe(ByVal DsCaminhoXml As String) As Boolean
        Dim manifestacaoBO As New ManifestacaoNFeBO(BDados)
        Dim bSucesso As Boolean = True
        Dim bSucessoTmp As Boolean = True
        'varrendo a pasta
        Dim dirInfo As New DirectoryInfo(DsCaminhoXml)
        Dim arquivosXml As IO.FileInfo()
        ' The folder is listed before the Try, so a missing directory throws before any connection
        ' is opened. File name matching is case-insensitive on Windows, so ".xml" files are found
        ' as well.
        arquivosXml = dirInfo.GetFiles("*.Xml")
        Try
            Me.BDados.AbrirConexao()
            For Each xmlArquivo As FileInfo In arquivosXml
                With manifestacaoBO
                    ' One BO is reused for every file without being cleared, so _salvarXmlNfe must
                    ' fill it from the file each time. The full path is rebuilt from the folder
                    ' and the file name.
                    bSucessoTmp = ._salvarXmlNfe(DsCaminhoXml & "\" & xmlArquivo.Name)
                    If Not bSucessoTmp Then
                        bSucesso = bSucessoTmp
                    End If
                End With
                RaiseEvent ProcessandoManifestacaoNfe("")
            Next
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return bSucesso
    End Function
    ''' <summary>
    ''' For each NSU, loads the record, produces its DANFE and opens the PDF with the shell's
    ''' default viewer. It always returns True; failures surface only as exceptions.
    ''' </summary>
    Public Function VisualizarDanfe(ByVal NoNsu As List(Of Integer)) As Boolean
        Dim manifestacaoBo1 As New ManifestacaoNFeBO(BDados)
        Try
            Me.BDados.AbrirConexao()
            For Each nsu In NoNsu
                With manifestacaoBo1 : .Limpar()
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .NoNsu = nsu
                    ._consultar()
                    ' The PDF is expected at CAMIMHO_ARQUIVOS_COMUNS\Danfe\<key>-Nfe.pdf, which is
                    ' the path Process.Start opens next.
                    ._visualizarDanfe(True)
                    Process.Start(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Danfe\" & .DsChaveNfe & "-Nfe.pdf")
                End With
                Threading.Thread.Sleep(1000)
                RaiseEvent ProcessandoManifestacaoNfe("")
            Next
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Prints the DANFE of each NSU on the machine's default printer, on A4 paper, one copy each.
    ''' It always returns True.
    ''' </summary>
    Public Function ImprimirDanfe(ByVal NoNsu As List(Of Integer)) As Boolean
        Dim manifestacaoBo1 As New ManifestacaoNFeBO(BDados)
        Dim PrinterSetting As New PrinterSettings
        ' A fresh PrinterSettings reports the default printer name. It is read once, before the
        ' loop.
        Dim sImpressora As String = PrinterSetting.PrinterName
        Try
            Me.BDados.AbrirConexao()
            For Each nsu In NoNsu
                With manifestacaoBo1 : .Limpar()
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .NoNsu = nsu
                    ._consultar()
                    ._visualizarDanfe(True)
                    ' PrintPDF reports problems by returning False rather than throwing, and its
                    ' result is not read here. The loop therefore moves on to the next NSU either
                    ' way.
                    PrintPDF(sImpressora, "A4", Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Danfe\" & .DsChaveNfe & "-Nfe.pdf", 1)
                End With
                Threading.Thread.Sleep(1000)
                RaiseEvent ProcessandoManifestacaoNfe("")
            Next
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Prints a PDF file through PdfiumViewer with the given printer, paper and number of copies,
    ''' with zero margins. Any exception, such as a missing file or an unknown printer, is caught
    ''' and returned as False.
    ''' </summary>
    Public Function PrintPDF(ByVal printer As String, ByVal paperName As String, ByVal filename As String, ByVal copies As Integer) As Boolean
        Try
            Dim configuracaoImpressora As New PrinterSettings() With {.PrinterName = printer, .Copies = copies}
            Dim configuracaoPagina As New PageSettings(configuracaoImpressora) With {.Margins = New Margins(0, 0, 0, 0)}
            ' The first paper size whose name contains paperName wins, in the order the driver
            ' lists them. "A4" would also match a name like "A4 Extra" if it came first. If
            ' nothing matches, the page keeps the printer's default paper.
            For Each tamanhoPapel As PaperSize In configuracaoImpressora.PaperSizes
                If (tamanhoPapel.PaperName.Contains(paperName)) Then
                    configuracaoPagina.PaperSize = tamanhoPapel
                    Exit For
                End If
            Next

            ' Both the PDF document and the print document are disposed by Using blocks, even when
            ' Print throws.
            Using document As PdfDocument = PdfDocument.Load(filename)
                Using documentoImpressao As PrintDocument = document.CreatePrintDocument()
                    documentoImpressao.PrinterSettings = configuracaoImpressora
                    documentoImpressao.DefaultPageSettings = configuracaoPagina
                    ' StandardPrintController prints without showing the "printing page" status
                    ' dialog.
                    documentoImpressao.PrintController = New StandardPrintController()
                    documentoImpressao.Print()
                End Using
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Downloads new documents from SEFAZ, starting from the larger of two NSUs: the lowest NSU
    ''' whose XML is not yet downloaded, and the company's last stored NSU. It does not open or
    ''' close the connection, so the public wrappers must have it open.
    ''' </summary>
    Friend Function _baixarNfeDoSefaz() As Boolean
        Dim bSucesso As Boolean = True
        Try
            Dim manifestacaoDAL As IManifestacaoNFeDAL = FabricaDeDados.FabricarManifestacaoNfeDAL()
            ' Lowest NSU for this user that still has no downloaded XML, as reported by the DAL.
            Dim nsuMenor = manifestacaoDAL._obterMenorNsuSemBaixarXml(BDados, Contexto.CdPessoaUsuaria)
            ' The last NSU recorded on the user's company, read through Contexto.
            Dim ultimoNsu = Contexto.EmpresaUsuariaBO._obterUltimoNSUNfe(False)

            RaiseEvent ProcessandoManifestacaoNfe("Iniciando o Download da Nota Fiscal com o NSU inicial :" & ultimoNsu.ToString())
            ' Example: nsuMenor 120 and ultimoNsu 150 start at 150, while nsuMenor 200 and
            ' ultimoNsu 150 start at 200. When the two are equal, the Else branch uses nsuMenor,
            ' which is the same value.
            If (ultimoNsu > nsuMenor) Then
                ' The WithEvents BO is rebound to this context before downloading, so its work
                ' runs on the connection opened by the caller. Its progress events are relayed
                ' through the handler below.
                ManifestacaoNfeBO.DefinirBDados(BDados)
                bSucesso = ManifestacaoNfeBO._baixarXmlDoSefaz(Contexto.CdPessoaUsuaria, ultimoNsu)
            Else
                ManifestacaoNfeBO.DefinirBDados(BDados)
                bSucesso = ManifestacaoNfeBO._baixarXmlDoSefaz(Contexto.CdPessoaUsuaria, nsuMenor)
            End If
            ' Sent only after a completed download. An exception skips this message and goes
            ' straight to the rethrow.
            RaiseEvent ProcessandoManifestacaoNfe("Concluido o Download")
        Catch ex As Exception
            Throw ex
        End Try
        Return bSucesso
    End Function
    ''' <summary>
    ''' Relays each progress message from the WithEvents BO as ProcessandoManifestacaoNfe. Code that
    ''' listens only to this BP therefore also sees the download steps reported inside the BO.
    ''' </summary>
    Private Sub ManifestacaoNfeBO_AndamentoDoDownload(ByVal DsAndamento As String) Handles ManifestacaoNfeBO.AndamentoDoDownload
        RaiseEvent ProcessandoManifestacaoNfe(DsAndamento)
    End Sub
End Class
