' Business-layer entry point for MDFe records and their child records (percursos, CteMDFe links,
' NfeMDFe links and lacres), working through the BancoDeDados held in _BDados and the UsuarioVO
' held in _usuarioVO. Reads follow one path: open BDados, run _acessoPermitido, get a DbDataReader
' from a DAL built by FabricaDeDados, copy each column into a BO bound to the same BDados, then
' close the reader and connection in Finally. Writes hand that BancoDeDados to each BO through
' DefinirBDados and call the BO's own _salvar, _incluir, _alterar or _excluir, with multi-step
' writes wrapped in a TransactionScope created with RequiresNew and the connection reopened inside
' the scope. _consultar and _obter repeat Consultar and Obter without opening or closing the
' connection, so they need a connection the caller has already opened. A separate helper prints a
' PDF file through PdfiumViewer and System.Drawing.Printing.
Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum




''' <summary>
''' Holds one BancoDeDados and one UsuarioVO for its whole lifetime. Every BO this class builds,
''' loads or writes is created on, or rebound to, that same BancoDeDados, so they all share one
''' connection object and one open or closed state.
''' </summary>
Public Class MDFeBP

    ''' <summary>
    ''' Assigned only by the constructors and then read through the ReadOnly BDados property. All
    ''' the open and close calls below act on this one object, including those made by nested helper
    ''' calls.
    ''' </summary>
    Private _BDados As BancoDeDados 'Variavel com o objeto de conexao com o banco de dados

    ''' <summary>
    ''' Passed to Contexto._obterUsuario on every permission check and handed to each ComputadorBP
    ''' built by _ComputadorBP. It is stored as given and never replaced after construction.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

#Region "Construtores de classe"
    ''' <summary>
    ''' Always throws. A MDFeBP can therefore only be built through a constructor that supplies a
    ''' module or an existing BancoDeDados together with a user.
    ''' </summary>
    Public Sub New()
        'Construtor vazio para não invocar o construtor padrao do VB
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe MDFeBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the chosen module, always passing an empty string as the second
    ''' argument. Both parameters are ByRef, but neither is written back to the caller. A module
    ''' value that has no Case below leaves _BDados as Nothing, and the first BDados.AbrirConexao
    ''' call made later would then raise a null reference exception.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Each Case passes on exactly the enum value it matched, one BancoDeDados per module.
        ' Supporting another module means adding a Case, because the Select has no Case Else.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.NFE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFE, "")

            Case Comum.Enumerador.ModuloSistema.OFX
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.OFX, "")

            Case Comum.Enumerador.ModuloSistema.PDV
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PDV, "")

            Case Comum.Enumerador.ModuloSistema.PONTO_VENDA
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PONTO_VENDA, "")

            Case Comum.Enumerador.ModuloSistema.VALOR
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR, "")

            Case Comum.Enumerador.ModuloSistema.VALOR_MOBILE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_MOBILE, "")

            Case Comum.Enumerador.ModuloSistema.WEB
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.WEB, "")

            Case Comum.Enumerador.ModuloSistema.VALOR_CFE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_CFE, "")

            Case Comum.Enumerador.ModuloSistema.VALOR_CTE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_CTE, "")

            Case Comum.Enumerador.ModuloSistema.VALOR_MDFE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_MDFE, "")

        End Select
        ' The user is stored after the Select, whichever Case ran or none.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Used inside the assembly to let a new MDFeBP share a connection that already exists, instead
    ''' of creating one per module. Both references are stored as given, so the open or closed state
    ''' of BDados is shared with whoever passed it in.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Returns the same instance every time. The BOs created below and ComputadorBP receive this
    ''' reference, not a copy of the connection.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property


#End Region

    'abre o evento de andamento
    Public Event AndamentoMDFe(ByVal DsAndamento As String)

#Region "Metodos de Acesso aDados da Classe MDFeVO"



    ''' <summary>
    ''' Returns one MDFeBO for each row that MDFeDAL._consultar yields, in the reader's order. When
    ''' no row matches, the result is an empty list and never Nothing. The filters reach the DAL
    ''' unchanged: omitted dates arrive as DateTime.MinValue, and the status filter defaults to -1
    ''' rather than 0, so a caller passing 0 sends a different value from one that leaves it out.
    ''' This method opens and closes BDados itself, unlike _consultar.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoMDFe As Integer = 0, Optional ByVal DtInicial As DateTime = Nothing, Optional ByVal DtFinal As DateTime = Nothing, Optional ByVal NoStatusMDFe As Integer = -1, Optional ByVal DsChave As String = "") As List(Of MDFeBO)

        ' A fresh DAL object is obtained from the factory on each call, and nothing is cached
        ' between calls.
        Dim MDFeDAL As IMDFeDAL = FabricaDeDados.FabricarMDFeDAL()
        ' Starts as Nothing so the Finally block can tell whether a reader was ever obtained when
        ' the permission check or the DAL call throws.
        Dim dadosMDFe As DbDataReader = Nothing
        Dim listMDFeBO As New List(Of MDFeBO)
        Dim obterBo As MDFeBO
        Try
            ' Opened before the permission check, because _acessoPermitido looks the user up
            ' through this same BDados.
            BDados.AbrirConexao()
            ' Consultar maps to True inside _acessoPermitido. Control therefore reaches the DAL
            ' call unless the user lookup inside that method raises an exception.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' The DAL receives the arguments in the same order as this method's own parameters.
            dadosMDFe = MDFeDAL._consultar(BDados, CdPessoaUsuaria, NoMDFe, DtInicial, DtFinal, NoStatusMDFe, DsChave)
            ' Each row gets its own MDFeBO bound to BDados, so the object can later reload or save
            ' itself on this connection.
            While dadosMDFe.Read
                obterBo = New MDFeBO(BDados)
                With obterBo
                    ' Every column is read by name and tested against DBNull before it is
                    ' assigned. If a column is absent from the DAL's result set, Item throws, and
                    ' the whole call fails rather than skipping that field.
                    If Not dadosMDFe.Item("Cd_CidadeOrigem") Is DBNull.Value Then
                        .CdCidadeOrigem = dadosMDFe.Item("Cd_CidadeOrigem")
                    Else
                        ' Assigning Nothing to a value-typed property gives that type's default,
                        ' for example 0 for an Integer. After loading, a null code and a stored 0
                        ' therefore look the same.
                        .CdCidadeOrigem = Nothing
                    End If

                    If Not dadosMDFe.Item("Cd_Motorista") Is DBNull.Value Then
                        .CdMotorista = dadosMDFe.Item("Cd_Motorista")
                    Else
                        .CdMotorista = Nothing
                    End If

                    If Not dadosMDFe.Item("Cd_Transportador") Is DBNull.Value Then
                        .CdTransportador = dadosMDFe.Item("Cd_Transportador")
                    Else
                        .CdTransportador = Nothing
                    End If

                    If Not dadosMDFe.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dadosMDFe.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not dadosMDFe.Item("Cd_UfFim") Is DBNull.Value Then
                        .CdUfFim = dadosMDFe.Item("Cd_UfFim")
                    Else
                        .CdUfFim = Nothing
                    End If

                    If Not dadosMDFe.Item("Cd_VeiculoReboque1") Is DBNull.Value Then
                        .CdVeiculoReboque1 = dadosMDFe.Item("Cd_VeiculoReboque1")
                    Else
                        .CdVeiculoReboque1 = Nothing
                    End If

                    If Not dadosMDFe.Item("Cd_VeiculoReboque2") Is DBNull.Value Then
                        .CdVeiculoReboque2 = dadosMDFe.Item("Cd_VeiculoReboque2")
                    Else
                        .CdVeiculoReboque2 = Nothing
                    End If

                    If Not dadosMDFe.Item("Cd_VeiculoReboque3") Is DBNull.Value Then
                        .CdVeiculoReboque3 = dadosMDFe.Item("Cd_VeiculoReboque3")
                    Else
                        .CdVeiculoReboque3 = Nothing
                    End If

                    If Not dadosMDFe.Item("Cd_VeiculoTracao") Is DBNull.Value Then
                        .CdVeiculoTracao = dadosMDFe.Item("Cd_VeiculoTracao")
                    Else
                        .CdVeiculoTracao = Nothing
                    End If

                    ' Text columns fall back to String.Empty instead of Nothing, so callers can
                    ' call string methods on them without a null test.
                    If Not dadosMDFe.Item("Ds_Chave") Is DBNull.Value Then
                        .DsChave = dadosMDFe.Item("Ds_Chave")
                    Else
                        .DsChave = String.Empty
                    End If

                    If Not dadosMDFe.Item("Ds_LoteAbertura") Is DBNull.Value Then
                        .DsLoteAbertura = dadosMDFe.Item("Ds_LoteAbertura")
                    Else
                        .DsLoteAbertura = String.Empty
                    End If

                    If Not dadosMDFe.Item("Ds_LoteFechamento") Is DBNull.Value Then
                        .DsLoteFechamento = dadosMDFe.Item("Ds_LoteFechamento")
                    Else
                        .DsLoteFechamento = String.Empty
                    End If

                    If Not dadosMDFe.Item("Ds_Observacao") Is DBNull.Value Then
                        .DsObservacao = dadosMDFe.Item("Ds_Observacao")
                    Else
                        .DsObservacao = String.Empty
                    End If

                    If Not dadosMDFe.Item("Ds_ProtocoloAbertura") Is DBNull.Value Then
                        .DsProtocoloAbertura = dadosMDFe.Item("Ds_ProtocoloAbertura")
                    Else
                        .DsProtocoloAbertura = String.Empty
                    End If

                    If Not dadosMDFe.Item("Ds_ProtocoloCancelamento") Is DBNull.Value Then
                        .DsProtocoloCancelamento = dadosMDFe.Item("Ds_ProtocoloCancelamento")
                    Else
                        .DsProtocoloCancelamento = String.Empty
                    End If

                    If Not dadosMDFe.Item("Ds_ProtocoloFechamento") Is DBNull.Value Then
                        .DsProtocoloFechamento = dadosMDFe.Item("Ds_ProtocoloFechamento")
                    Else
                        .DsProtocoloFechamento = String.Empty
                    End If

                    If Not dadosMDFe.Item("Ds_ProtocoloEncerramento") Is DBNull.Value Then
                        .DsProtocoloEncerramento = dadosMDFe.Item("Ds_ProtocoloEncerramento")
                    Else
                        .DsProtocoloEncerramento = String.Empty
                    End If

                    ' If DtSaida is a DateTime, a null date becomes DateTime.MinValue, the same
                    ' value an omitted DtInicial or DtFinal filter carries.
                    If Not dadosMDFe.Item("Dt_Saida") Is DBNull.Value Then
                        .DtSaida = dadosMDFe.Item("Dt_Saida")
                    Else
                        .DtSaida = Nothing
                    End If

                    ' A null flag becomes the property type's default value, not a separate
                    ' "unknown" state.
                    If Not dadosMDFe.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dadosMDFe.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not dadosMDFe.Item("No_MDFe") Is DBNull.Value Then
                        .NoMDFe = dadosMDFe.Item("No_MDFe")
                    Else
                        .NoMDFe = Nothing
                    End If

                    If Not dadosMDFe.Item("No_Modal") Is DBNull.Value Then
                        .NoModal = dadosMDFe.Item("No_Modal")
                    Else
                        .NoModal = Nothing
                    End If

                    ' The numeric status and its text in Ds_StatusMDFe are read independently, so
                    ' one of them can be null while the other is set.
                    If Not dadosMDFe.Item("No_StatusMDFe") Is DBNull.Value Then
                        .NoStatusMDFe = dadosMDFe.Item("No_StatusMDFe")
                    Else
                        .NoStatusMDFe = Nothing
                    End If

                    If Not dadosMDFe.Item("No_TipoEmissao") Is DBNull.Value Then
                        .NoTipoEmissao = dadosMDFe.Item("No_TipoEmissao")
                    Else
                        .NoTipoEmissao = Nothing
                    End If

                    If Not dadosMDFe.Item("No_TipoEmitente") Is DBNull.Value Then
                        .NoTipoEmitente = dadosMDFe.Item("No_TipoEmitente")
                    Else
                        .NoTipoEmitente = Nothing
                    End If

                    If Not dadosMDFe.Item("No_TipoTransportador") Is DBNull.Value Then
                        .NoTipoTransportador = dadosMDFe.Item("No_TipoTransportador")
                    Else
                        .NoTipoTransportador = Nothing
                    End If

                    If Not dadosMDFe.Item("Qt_Documento") Is DBNull.Value Then
                        .QtDocumento = dadosMDFe.Item("Qt_Documento")
                    Else
                        .QtDocumento = Nothing
                    End If

                    If Not dadosMDFe.Item("Qt_PesoCarga") Is DBNull.Value Then
                        .QtPesoCarga = dadosMDFe.Item("Qt_PesoCarga")
                    Else
                        .QtPesoCarga = Nothing
                    End If

                    If Not dadosMDFe.Item("Vl_TotalCarga") Is DBNull.Value Then
                        .VlTotalCarga = dadosMDFe.Item("Vl_TotalCarga")
                    Else
                        .VlTotalCarga = Nothing
                    End If

                    If Not dadosMDFe.Item("Ds_StatusMDFe") Is DBNull.Value Then
                        .DsStatusMDFe = dadosMDFe.Item("Ds_StatusMDFe")
                    Else
                        .DsStatusMDFe = String.Empty
                    End If

                    If Not dadosMDFe.Item("Ds_TipoEmissao") Is DBNull.Value Then
                        .DsTipoEmissao = dadosMDFe.Item("Ds_TipoEmissao")
                    Else
                        .DsTipoEmissao = String.Empty
                    End If

                    If Not dadosMDFe.Item("Ds_TipoEmitente") Is DBNull.Value Then
                        .DsTipoEmitente = dadosMDFe.Item("Ds_TipoEmitente")
                    Else
                        .DsTipoEmitente = String.Empty
                    End If

                    If Not dadosMDFe.Item("Ds_TipoTransportador") Is DBNull.Value Then
                        .DsTipoTransportador = dadosMDFe.Item("Ds_TipoTransportador")
                    Else
                        .DsTipoTransportador = String.Empty
                    End If

                    If Not dadosMDFe.Item("Nm_Motorista") Is DBNull.Value Then
                        .NmMotorista = dadosMDFe.Item("Nm_Motorista")
                    Else
                        .NmMotorista = String.Empty
                    End If

                    If Not dadosMDFe.Item("Nm_Transportador") Is DBNull.Value Then
                        .NmTransportador = dadosMDFe.Item("Nm_Transportador")
                    Else
                        .NmTransportador = String.Empty
                    End If

                    If Not dadosMDFe.Item("Nm_CidadeOrigem") Is DBNull.Value Then
                        .NmCidadeOrigem = dadosMDFe.Item("Nm_CidadeOrigem")
                    Else
                        .NmCidadeOrigem = String.Empty
                    End If

                    If Not dadosMDFe.Item("Nm_UFFim") Is DBNull.Value Then
                        .NmUFFim = dadosMDFe.Item("Nm_UFFim")
                    Else
                        .NmUFFim = String.Empty
                    End If

                    If Not dadosMDFe.Item("Ds_VeiculoTracao") Is DBNull.Value Then
                        .DsVeiculoTracao = dadosMDFe.Item("Ds_VeiculoTracao")
                    Else
                        .DsVeiculoTracao = String.Empty
                    End If

                    If Not dadosMDFe.Item("Ds_VeiculoReboque1") Is DBNull.Value Then
                        .DsVeiculoReboque1 = dadosMDFe.Item("Ds_VeiculoReboque1")
                    Else
                        .DsVeiculoReboque1 = String.Empty
                    End If

                    If Not dadosMDFe.Item("Ds_VeiculoReboque2") Is DBNull.Value Then
                        .DsVeiculoReboque2 = dadosMDFe.Item("Ds_VeiculoReboque2")
                    Else
                        .DsVeiculoReboque2 = String.Empty
                    End If

                    If Not dadosMDFe.Item("Ds_VeiculoReboque3") Is DBNull.Value Then
                        .DsVeiculoReboque3 = dadosMDFe.Item("Ds_VeiculoReboque3")
                    Else
                        .DsVeiculoReboque3 = String.Empty
                    End If

                    ' Unlike most Ds_ columns, a null rejection reason is left as Nothing. Callers
                    ' must test it for Nothing rather than compare it with an empty string.
                    If Not dadosMDFe.Item("Ds_MotivoRejeicao") Is DBNull.Value Then
                        .DsMotivoRejeicao = dadosMDFe.Item("Ds_MotivoRejeicao")
                    Else
                        .DsMotivoRejeicao = Nothing
                    End If

                    If Not dadosMDFe.Item("Cd_PessoaContratante") Is DBNull.Value Then
                        .CdPessoaContratante = dadosMDFe.Item("Cd_PessoaContratante")
                    Else
                        .CdPessoaContratante = Nothing
                    End If

                    If Not dadosMDFe.Item("Cd_PessoaSeguradora") Is DBNull.Value Then
                        .CdPessoaSeguradora = dadosMDFe.Item("Cd_PessoaSeguradora")
                    Else
                        .CdPessoaSeguradora = Nothing
                    End If

                    If Not dadosMDFe.Item("Cd_ProdutoTransportador") Is DBNull.Value Then
                        .CdProdutoTransportador = dadosMDFe.Item("Cd_ProdutoTransportador")
                    Else
                        .CdProdutoTransportador = Nothing
                    End If

                    If Not dadosMDFe.Item("No_ResponsavelSeguro") Is DBNull.Value Then
                        .NoResponsavelSeguro = dadosMDFe.Item("No_ResponsavelSeguro")
                    Else
                        .NoResponsavelSeguro = Nothing
                    End If

                    If Not dadosMDFe.Item("Ds_Apolice") Is DBNull.Value Then
                        .DsApolice = dadosMDFe.Item("Ds_Apolice")
                    Else
                        .DsApolice = String.Empty
                    End If

                    If Not dadosMDFe.Item("Ds_Averbacao") Is DBNull.Value Then
                        .DsAverbacao = dadosMDFe.Item("Ds_Averbacao")
                    Else
                        .DsAverbacao = String.Empty
                    End If

                    If Not dadosMDFe.Item("No_UnidadeDeMedidaDoPeso") Is DBNull.Value Then
                        .NoUnidadeDeMedidaDoPeso = dadosMDFe.Item("No_UnidadeDeMedidaDoPeso")
                    Else
                        .NoUnidadeDeMedidaDoPeso = Nothing
                    End If

                    ' The XML column follows the same Nothing fallback as Ds_MotivoRejeicao, not
                    ' the String.Empty rule used for the other text columns.
                    If Not dadosMDFe.Item("Ds_XML") Is DBNull.Value Then
                        .DsXML = dadosMDFe.Item("Ds_XML")
                    Else
                        .DsXML = Nothing
                    End If

                    ' The checksum falls back to an explicit 0. For a numeric property this is the
                    ' same value Nothing would give.
                    If Not dadosMDFe.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dadosMDFe.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' The BO is added only after all of its columns have been copied. A conversion
                ' error on any field leaves that row out and ends the method with the exception,
                ' so the caller never receives a partly built list.
                listMDFeBO.Add(obterBo)
            End While
        Catch ex As Exception
            ' Any exception from the check, the DAL or the mapping goes back to the caller, and
            ' the Finally block still runs first.
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection opened at the start of the method
            ' is closed on every path.
            BDados.FecharConexao()
            ' The reader stays Nothing when the permission check or the DAL call threw, and only a
            ' reader that was actually obtained is closed.
            If Not dadosMDFe Is Nothing Then
                dadosMDFe.Close()
            End If
        End Try
        ' Returns the list built above, which is empty when the reader had no rows.
        Return listMDFeBO
    End Function


    ''' <summary>
    ''' Loads at most one MDFe. Only the first row the reader returns is mapped, and Nothing is
    ''' returned when there is no row. Both keys are ByRef but are only read, so the caller's
    ''' variables never change.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef NoMDFe As Integer) As MDFeBO
        ' Nothing for an Integer is 0, so this throws only when both keys are 0. For example, (0,
        ' 0) throws, while (0, 15) or (3, 0) go on to the DAL. And evaluates both comparisons,
        ' which has no side effect here.
        If CdPessoaUsuaria = Nothing And NoMDFe = Nothing Then
            Throw New Exception("Erro na consulta da MDFe, não foi informado o código para pesquisa")
        End If
        Dim MDFeDAL As IMDFeDAL = FabricaDeDados.FabricarMDFeDAL()
        ' Has no initialiser, but a local reference variable starts as Nothing. The Finally
        ' block's test therefore still works when the DAL call is never reached.
        Dim obterMDFe As DbDataReader
        ' Stays Nothing unless a row is read. Returning Nothing is how the caller learns that
        ' nothing matched.
        Dim obterBo As MDFeBO = Nothing
        Dim obterToClass As MDFeBO
        Try
            ' Same open-then-check order as Consultar. The user lookup inside _acessoPermitido
            ' needs the connection to be open already.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' The DAL's _obter takes the connection first and then the two keys in this method's
            ' order.
            obterMDFe = MDFeDAL._obter(BDados, CdPessoaUsuaria, NoMDFe)
            ' Uses If rather than While, so any rows after the first are ignored. When several
            ' rows share the keys, the one returned depends on the order the DAL produces.
            If obterMDFe.Read Then
                ' Built in a separate variable and copied to obterBo only after every column is
                ' set. A mapping error therefore returns no object at all rather than a
                ' half-filled one.
                obterToClass = New MDFeBO(BDados)
                With obterToClass
                    ' Same column list and null rules as Consultar. The DAL's _obter query must
                    ' return every column named here, or Item throws.
                    If Not obterMDFe.Item("Cd_CidadeOrigem") Is DBNull.Value Then
                        .CdCidadeOrigem = obterMDFe.Item("Cd_CidadeOrigem")
                    Else
                        .CdCidadeOrigem = Nothing
                    End If

                    If Not obterMDFe.Item("Cd_Motorista") Is DBNull.Value Then
                        .CdMotorista = obterMDFe.Item("Cd_Motorista")
                    Else
                        .CdMotorista = Nothing
                    End If

                    If Not obterMDFe.Item("Cd_Transportador") Is DBNull.Value Then
                        .CdTransportador = obterMDFe.Item("Cd_Transportador")
                    Else
                        .CdTransportador = Nothing
                    End If

                    If Not obterMDFe.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = obterMDFe.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not obterMDFe.Item("Cd_UfFim") Is DBNull.Value Then
                        .CdUfFim = obterMDFe.Item("Cd_UfFim")
                    Else
                        .CdUfFim = Nothing
                    End If

                    If Not obterMDFe.Item("Cd_VeiculoReboque1") Is DBNull.Value Then
                        .CdVeiculoReboque1 = obterMDFe.Item("Cd_VeiculoReboque1")
                    Else
                        .CdVeiculoReboque1 = Nothing
                    End If

                    If Not obterMDFe.Item("Cd_VeiculoReboque2") Is DBNull.Value Then
                        .CdVeiculoReboque2 = obterMDFe.Item("Cd_VeiculoReboque2")
                    Else
                        .CdVeiculoReboque2 = Nothing
                    End If

                    If Not obterMDFe.Item("Cd_VeiculoReboque3") Is DBNull.Value Then
                        .CdVeiculoReboque3 = obterMDFe.Item("Cd_VeiculoReboque3")
                    Else
                        .CdVeiculoReboque3 = Nothing
                    End If

                    If Not obterMDFe.Item("Cd_VeiculoTracao") Is DBNull.Value Then
                        .CdVeiculoTracao = obterMDFe.Item("Cd_VeiculoTracao")
                    Else
                        .CdVeiculoTracao = Nothing
                    End If

                    ' An empty DsChave after loading means the stored key column was null.
                    If Not obterMDFe.Item("Ds_Chave") Is DBNull.Value Then
                        .DsChave = obterMDFe.Item("Ds_Chave")
                    Else
                        .DsChave = String.Empty
                    End If

                    If Not obterMDFe.Item("Ds_LoteAbertura") Is DBNull.Value Then
                        .DsLoteAbertura = obterMDFe.Item("Ds_LoteAbertura")
                    Else
                        .DsLoteAbertura = String.Empty
                    End If

                    If Not obterMDFe.Item("Ds_LoteFechamento") Is DBNull.Value Then
                        .DsLoteFechamento = obterMDFe.Item("Ds_LoteFechamento")
                    Else
                        .DsLoteFechamento = String.Empty
                    End If

                    If Not obterMDFe.Item("Ds_Observacao") Is DBNull.Value Then
                        .DsObservacao = obterMDFe.Item("Ds_Observacao")
                    Else
                        .DsObservacao = String.Empty
                    End If

                    If Not obterMDFe.Item("Ds_ProtocoloAbertura") Is DBNull.Value Then
                        .DsProtocoloAbertura = obterMDFe.Item("Ds_ProtocoloAbertura")
                    Else
                        .DsProtocoloAbertura = String.Empty
                    End If

                    If Not obterMDFe.Item("Ds_ProtocoloCancelamento") Is DBNull.Value Then
                        .DsProtocoloCancelamento = obterMDFe.Item("Ds_ProtocoloCancelamento")
                    Else
                        .DsProtocoloCancelamento = String.Empty
                    End If

                    If Not obterMDFe.Item("Ds_ProtocoloFechamento") Is DBNull.Value Then
                        .DsProtocoloFechamento = obterMDFe.Item("Ds_ProtocoloFechamento")
                    Else
                        .DsProtocoloFechamento = String.Empty
                    End If

                    If Not obterMDFe.Item("Ds_ProtocoloEncerramento") Is DBNull.Value Then
                        .DsProtocoloEncerramento = obterMDFe.Item("Ds_ProtocoloEncerramento")
                    Else
                        .DsProtocoloEncerramento = String.Empty
                    End If

                    ' A null departure date is replaced with the property type's default, exactly
                    ' as in Consultar.
                    If Not obterMDFe.Item("Dt_Saida") Is DBNull.Value Then
                        .DtSaida = obterMDFe.Item("Dt_Saida")
                    Else
                        .DtSaida = Nothing
                    End If

                    If Not obterMDFe.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = obterMDFe.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not obterMDFe.Item("No_MDFe") Is DBNull.Value Then
                        .NoMDFe = obterMDFe.Item("No_MDFe")
                    Else
                        .NoMDFe = Nothing
                    End If

                    If Not obterMDFe.Item("No_Modal") Is DBNull.Value Then
                        .NoModal = obterMDFe.Item("No_Modal")
                    Else
                        .NoModal = Nothing
                    End If

                    If Not obterMDFe.Item("No_StatusMDFe") Is DBNull.Value Then
                        .NoStatusMDFe = obterMDFe.Item("No_StatusMDFe")
                    Else
                        .NoStatusMDFe = Nothing
                    End If

                    If Not obterMDFe.Item("No_TipoEmissao") Is DBNull.Value Then
                        .NoTipoEmissao = obterMDFe.Item("No_TipoEmissao")
                    Else
                        .NoTipoEmissao = Nothing
                    End If

                    If Not obterMDFe.Item("No_TipoEmitente") Is DBNull.Value Then
                        .NoTipoEmitente = obterMDFe.Item("No_TipoEmitente")
                    Else
                        .NoTipoEmitente = Nothing
                    End If

                    If Not obterMDFe.Item("No_TipoTransportador") Is DBNull.Value Then
                        .NoTipoTransportador = obterMDFe.Item("No_TipoTransportador")
                    Else
                        .NoTipoTransportador = Nothing
                    End If

                    If Not obterMDFe.Item("Qt_Documento") Is DBNull.Value Then
                        .QtDocumento = obterMDFe.Item("Qt_Documento")
                    Else
                        .QtDocumento = Nothing
                    End If

                    If Not obterMDFe.Item("Qt_PesoCarga") Is DBNull.Value Then
                        .QtPesoCarga = obterMDFe.Item("Qt_PesoCarga")
                    Else
                        .QtPesoCarga = Nothing
                    End If

                    If Not obterMDFe.Item("Vl_TotalCarga") Is DBNull.Value Then
                        .VlTotalCarga = obterMDFe.Item("Vl_TotalCarga")
                    Else
                        .VlTotalCarga = Nothing
                    End If

                    If Not obterMDFe.Item("Ds_StatusMDFe") Is DBNull.Value Then
                        .DsStatusMDFe = obterMDFe.Item("Ds_StatusMDFe")
                    Else
                        .DsStatusMDFe = String.Empty
                    End If

                    If Not obterMDFe.Item("Ds_TipoEmissao") Is DBNull.Value Then
                        .DsTipoEmissao = obterMDFe.Item("Ds_TipoEmissao")
                    Else
                        .DsTipoEmissao = String.Empty
                    End If

                    If Not obterMDFe.Item("Ds_TipoEmitente") Is DBNull.Value Then
                        .DsTipoEmitente = obterMDFe.Item("Ds_TipoEmitente")
                    Else
                        .DsTipoEmitente = String.Empty
                    End If

                    If Not obterMDFe.Item("Ds_TipoTransportador") Is DBNull.Value Then
                        .DsTipoTransportador = obterMDFe.Item("Ds_TipoTransportador")
                    Else
                        .DsTipoTransportador = String.Empty
                    End If

                    If Not obterMDFe.Item("Nm_Motorista") Is DBNull.Value Then
                        .NmMotorista = obterMDFe.Item("Nm_Motorista")
                    Else
                        .NmMotorista = String.Empty
                    End If

                    If Not obterMDFe.Item("Nm_Transportador") Is DBNull.Value Then
                        .NmTransportador = obterMDFe.Item("Nm_Transportador")
                    Else
                        .NmTransportador = String.Empty
                    End If

                    If Not obterMDFe.Item("Nm_CidadeOrigem") Is DBNull.Value Then
                        .NmCidadeOrigem = obterMDFe.Item("Nm_CidadeOrigem")
                    Else
                        .NmCidadeOrigem = String.Empty
                    End If

                    If Not obterMDFe.Item("Nm_UFFim") Is DBNull.Value Then
                        .NmUFFim = obterMDFe.Item("Nm_UFFim")
                    Else
                        .NmUFFim = String.Empty
                    End If

                    If Not obterMDFe.Item("Ds_VeiculoTracao") Is DBNull.Value Then
                        .DsVeiculoTracao = obterMDFe.Item("Ds_VeiculoTracao")
                    Else
                        .DsVeiculoTracao = String.Empty
                    End If

                    If Not obterMDFe.Item("Ds_VeiculoReboque1") Is DBNull.Value Then
                        .DsVeiculoReboque1 = obterMDFe.Item("Ds_VeiculoReboque1")
                    Else
                        .DsVeiculoReboque1 = String.Empty
                    End If

                    If Not obterMDFe.Item("Ds_VeiculoReboque2") Is DBNull.Value Then
                        .DsVeiculoReboque2 = obterMDFe.Item("Ds_VeiculoReboque2")
                    Else
                        .DsVeiculoReboque2 = String.Empty
                    End If

                    If Not obterMDFe.Item("Ds_VeiculoReboque3") Is DBNull.Value Then
                        .DsVeiculoReboque3 = obterMDFe.Item("Ds_VeiculoReboque3")
                    Else
                        .DsVeiculoReboque3 = String.Empty
                    End If

                    ' As in Consultar, a null rejection reason stays Nothing instead of becoming
                    ' String.Empty.
                    If Not obterMDFe.Item("Ds_MotivoRejeicao") Is DBNull.Value Then
                        .DsMotivoRejeicao = obterMDFe.Item("Ds_MotivoRejeicao")
                    Else
                        .DsMotivoRejeicao = Nothing
                    End If

                    If Not obterMDFe.Item("Cd_PessoaContratante") Is DBNull.Value Then
                        .CdPessoaContratante = obterMDFe.Item("Cd_PessoaContratante")
                    Else
                        .CdPessoaContratante = Nothing
                    End If

                    If Not obterMDFe.Item("Cd_PessoaSeguradora") Is DBNull.Value Then
                        .CdPessoaSeguradora = obterMDFe.Item("Cd_PessoaSeguradora")
                    Else
                        .CdPessoaSeguradora = Nothing
                    End If

                    If Not obterMDFe.Item("Cd_ProdutoTransportador") Is DBNull.Value Then
                        .CdProdutoTransportador = obterMDFe.Item("Cd_ProdutoTransportador")
                    Else
                        .CdProdutoTransportador = Nothing
                    End If

                    If Not obterMDFe.Item("No_ResponsavelSeguro") Is DBNull.Value Then
                        .NoResponsavelSeguro = obterMDFe.Item("No_ResponsavelSeguro")
                    Else
                        .NoResponsavelSeguro = Nothing
                    End If

                    If Not obterMDFe.Item("Ds_Apolice") Is DBNull.Value Then
                        .DsApolice = obterMDFe.Item("Ds_Apolice")
                    Else
                        .DsApolice = String.Empty
                    End If

                    If Not obterMDFe.Item("Ds_Averbacao") Is DBNull.Value Then
                        .DsAverbacao = obterMDFe.Item("Ds_Averbacao")
                    Else
                        .DsAverbacao = String.Empty
                    End If

                    If Not obterMDFe.Item("No_UnidadeDeMedidaDoPeso") Is DBNull.Value Then
                        .NoUnidadeDeMedidaDoPeso = obterMDFe.Item("No_UnidadeDeMedidaDoPeso")
                    Else
                        .NoUnidadeDeMedidaDoPeso = Nothing
                    End If

                    ' A null XML also stays Nothing, so a caller checking whether XML exists must
                    ' test for Nothing.
                    If Not obterMDFe.Item("Ds_XML") Is DBNull.Value Then
                        .DsXML = obterMDFe.Item("Ds_XML")
                    Else
                        .DsXML = Nothing
                    End If

                    If Not obterMDFe.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = obterMDFe.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' Only here does the result become non-Nothing, after all the copying above has
                ' succeeded.
                obterBo = obterToClass
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection this method opened, whether or not a row was found.
            BDados.FecharConexao()
            If Not obterMDFe Is Nothing Then
                obterMDFe.Close()
            End If
        End Try
        ' Returns Nothing when the reader had no first row.
        Return obterBo
    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it leaves the connection alone. The caller must open BDados
    ''' before calling and must close it afterwards. Because nothing here opens or closes the
    ''' connection, the call can run on a connection a caller has already opened inside its own
    ''' transaction scope.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoMDFe As Integer = 0, Optional ByVal DtInicial As DateTime = Nothing, Optional ByVal DtFinal As DateTime = Nothing, Optional ByVal NoStatusMDFe As Integer = -1, Optional ByVal DsChave As String = "") As List(Of MDFeBO)
        Dim MDFeDAL As IMDFeDAL = FabricaDeDados.FabricarMDFeDAL()
        Dim dadosMDFe As DbDataReader = Nothing
        Dim listMDFeBO As New List(Of MDFeBO)
        Dim obterBo As MDFeBO
        Try
            ' The permission check runs on the caller's connection, which must already be open for
            ' the user lookup.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' Same argument order as Consultar's DAL call, so both public and internal paths query
            ' identically.
            dadosMDFe = MDFeDAL._consultar(BDados, CdPessoaUsuaria, NoMDFe, DtInicial, DtFinal, NoStatusMDFe, DsChave)
            ' One BO per row, bound to the caller's BDados, so later writes through it stay on
            ' that connection.
            While dadosMDFe.Read
                obterBo = New MDFeBO(BDados)
                With obterBo
                    ' Same null-to-default rule for codes as in Consultar. A null code ends up
                    ' equal to the type's default value.
                    If Not dadosMDFe.Item("Cd_CidadeOrigem") Is DBNull.Value Then
                        .CdCidadeOrigem = dadosMDFe.Item("Cd_CidadeOrigem")
                    Else
                        .CdCidadeOrigem = Nothing
                    End If

                    If Not dadosMDFe.Item("Cd_Motorista") Is DBNull.Value Then
                        .CdMotorista = dadosMDFe.Item("Cd_Motorista")
                    Else
                        .CdMotorista = Nothing
                    End If

                    If Not dadosMDFe.Item("Cd_Transportador") Is DBNull.Value Then
                        .CdTransportador = dadosMDFe.Item("Cd_Transportador")
                    Else
                        .CdTransportador = Nothing
                    End If

                    If Not dadosMDFe.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dadosMDFe.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not dadosMDFe.Item("Cd_UfFim") Is DBNull.Value Then
                        .CdUfFim = dadosMDFe.Item("Cd_UfFim")
                    Else
                        .CdUfFim = Nothing
                    End If

                    If Not dadosMDFe.Item("Cd_VeiculoReboque1") Is DBNull.Value Then
                        .CdVeiculoReboque1 = dadosMDFe.Item("Cd_VeiculoReboque1")
                    Else
                        .CdVeiculoReboque1 = Nothing
                    End If

                    If Not dadosMDFe.Item("Cd_VeiculoReboque2") Is DBNull.Value Then
                        .CdVeiculoReboque2 = dadosMDFe.Item("Cd_VeiculoReboque2")
                    Else
                        .CdVeiculoReboque2 = Nothing
                    End If

                    If Not dadosMDFe.Item("Cd_VeiculoReboque3") Is DBNull.Value Then
                        .CdVeiculoReboque3 = dadosMDFe.Item("Cd_VeiculoReboque3")
                    Else
                        .CdVeiculoReboque3 = Nothing
                    End If

                    If Not dadosMDFe.Item("Cd_VeiculoTracao") Is DBNull.Value Then
                        .CdVeiculoTracao = dadosMDFe.Item("Cd_VeiculoTracao")
                    Else
                        .CdVeiculoTracao = Nothing
                    End If

                    ' The string fallback matches Consultar, so both paths yield String.Empty for
                    ' a null key.
                    If Not dadosMDFe.Item("Ds_Chave") Is DBNull.Value Then
                        .DsChave = dadosMDFe.Item("Ds_Chave")
                    Else
                        .DsChave = String.Empty
                    End If

                    If Not dadosMDFe.Item("Ds_LoteAbertura") Is DBNull.Value Then
                        .DsLoteAbertura = dadosMDFe.Item("Ds_LoteAbertura")
                    Else
                        .DsLoteAbertura = String.Empty
                    End If

                    If Not dadosMDFe.Item("Ds_LoteFechamento") Is DBNull.Value Then
                        .DsLoteFechamento = dadosMDFe.Item("Ds_LoteFechamento")
                    Else
                        .DsLoteFechamento = String.Empty
                    End If

                    If Not dadosMDFe.Item("Ds_Observacao") Is DBNull.Value Then
                        .DsObservacao = dadosMDFe.Item("Ds_Observacao")
                    Else
                        .DsObservacao = String.Empty
                    End If

                    If Not dadosMDFe.Item("Ds_ProtocoloAbertura") Is DBNull.Value Then
                        .DsProtocoloAbertura = dadosMDFe.Item("Ds_ProtocoloAbertura")
                    Else
                        .DsProtocoloAbertura = String.Empty
                    End If

                    If Not dadosMDFe.Item("Ds_ProtocoloCancelamento") Is DBNull.Value Then
                        .DsProtocoloCancelamento = dadosMDFe.Item("Ds_ProtocoloCancelamento")
                    Else
                        .DsProtocoloCancelamento = String.Empty
                    End If

                    If Not dadosMDFe.Item("Ds_ProtocoloFechamento") Is DBNull.Value Then
                        .DsProtocoloFechamento = dadosMDFe.Item("Ds_ProtocoloFechamento")
                    Else
                        .DsProtocoloFechamento = String.Empty
                    End If

                    If Not dadosMDFe.Item("Ds_ProtocoloEncerramento") Is DBNull.Value Then
                        .DsProtocoloEncerramento = dadosMDFe.Item("Ds_ProtocoloEncerramento")
                    Else
                        .DsProtocoloEncerramento = String.Empty
                    End If

                    ' A null date becomes the property type's default, the same result Consultar
                    ' gives.
                    If Not dadosMDFe.Item("Dt_Saida") Is DBNull.Value Then
                        .DtSaida = dadosMDFe.Item("Dt_Saida")
                    Else
                        .DtSaida = Nothing
                    End If

                    If Not dadosMDFe.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dadosMDFe.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not dadosMDFe.Item("No_MDFe") Is DBNull.Value Then
                        .NoMDFe = dadosMDFe.Item("No_MDFe")
                    Else
                        .NoMDFe = Nothing
                    End If

                    If Not dadosMDFe.Item("No_Modal") Is DBNull.Value Then
                        .NoModal = dadosMDFe.Item("No_Modal")
                    Else
                        .NoModal = Nothing
                    End If

                    ' The status code is copied as a number, and its description arrives
                    ' separately in Ds_StatusMDFe.
                    If Not dadosMDFe.Item("No_StatusMDFe") Is DBNull.Value Then
                        .NoStatusMDFe = dadosMDFe.Item("No_StatusMDFe")
                    Else
                        .NoStatusMDFe = Nothing
                    End If

                    If Not dadosMDFe.Item("No_TipoEmissao") Is DBNull.Value Then
                        .NoTipoEmissao = dadosMDFe.Item("No_TipoEmissao")
                    Else
                        .NoTipoEmissao = Nothing
                    End If

                    If Not dadosMDFe.Item("No_TipoEmitente") Is DBNull.Value Then
                        .NoTipoEmitente = dadosMDFe.Item("No_TipoEmitente")
                    Else
                        .NoTipoEmitente = Nothing
                    End If

                    If Not dadosMDFe.Item("No_TipoTransportador") Is DBNull.Value Then
                        .NoTipoTransportador = dadosMDFe.Item("No_TipoTransportador")
                    Else
                        .NoTipoTransportador = Nothing
                    End If

                    If Not dadosMDFe.Item("Qt_Documento") Is DBNull.Value Then
                        .QtDocumento = dadosMDFe.Item("Qt_Documento")
                    Else
                        .QtDocumento = Nothing
                    End If

                    If Not dadosMDFe.Item("Qt_PesoCarga") Is DBNull.Value Then
                        .QtPesoCarga = dadosMDFe.Item("Qt_PesoCarga")
                    Else
                        .QtPesoCarga = Nothing
                    End If

                    If Not dadosMDFe.Item("Vl_TotalCarga") Is DBNull.Value Then
                        .VlTotalCarga = dadosMDFe.Item("Vl_TotalCarga")
                    Else
                        .VlTotalCarga = Nothing
                    End If

                    If Not dadosMDFe.Item("Ds_StatusMDFe") Is DBNull.Value Then
                        .DsStatusMDFe = dadosMDFe.Item("Ds_StatusMDFe")
                    Else
                        .DsStatusMDFe = String.Empty
                    End If

                    If Not dadosMDFe.Item("Ds_TipoEmissao") Is DBNull.Value Then
                        .DsTipoEmissao = dadosMDFe.Item("Ds_TipoEmissao")
                    Else
                        .DsTipoEmissao = String.Empty
                    End If

                    If Not dadosMDFe.Item("Ds_TipoEmitente") Is DBNull.Value Then
                        .DsTipoEmitente = dadosMDFe.Item("Ds_TipoEmitente")
                    Else
                        .DsTipoEmitente = String.Empty
                    End If

                    If Not dadosMDFe.Item("Ds_TipoTransportador") Is DBNull.Value Then
                        .DsTipoTransportador = dadosMDFe.Item("Ds_TipoTransportador")
                    Else
                        .DsTipoTransportador = String.Empty
                    End If

                    If Not dadosMDFe.Item("Nm_Motorista") Is DBNull.Value Then
                        .NmMotorista = dadosMDFe.Item("Nm_Motorista")
                    Else
                        .NmMotorista = String.Empty
                    End If

                    If Not dadosMDFe.Item("Nm_Transportador") Is DBNull.Value Then
                        .NmTransportador = dadosMDFe.Item("Nm_Transportador")
                    Else
                        .NmTransportador = String.Empty
                    End If

                    If Not dadosMDFe.Item("Nm_CidadeOrigem") Is DBNull.Value Then
                        .NmCidadeOrigem = dadosMDFe.Item("Nm_CidadeOrigem")
                    Else
                        .NmCidadeOrigem = String.Empty
                    End If

                    If Not dadosMDFe.Item("Nm_UFFim") Is DBNull.Value Then
                        .NmUFFim = dadosMDFe.Item("Nm_UFFim")
                    Else
                        .NmUFFim = String.Empty
                    End If

                    If Not dadosMDFe.Item("Ds_VeiculoTracao") Is DBNull.Value Then
                        .DsVeiculoTracao = dadosMDFe.Item("Ds_VeiculoTracao")
                    Else
                        .DsVeiculoTracao = String.Empty
                    End If

                    If Not dadosMDFe.Item("Ds_VeiculoReboque1") Is DBNull.Value Then
                        .DsVeiculoReboque1 = dadosMDFe.Item("Ds_VeiculoReboque1")
                    Else
                        .DsVeiculoReboque1 = String.Empty
                    End If

                    If Not dadosMDFe.Item("Ds_VeiculoReboque2") Is DBNull.Value Then
                        .DsVeiculoReboque2 = dadosMDFe.Item("Ds_VeiculoReboque2")
                    Else
                        .DsVeiculoReboque2 = String.Empty
                    End If

                    If Not dadosMDFe.Item("Ds_VeiculoReboque3") Is DBNull.Value Then
                        .DsVeiculoReboque3 = dadosMDFe.Item("Ds_VeiculoReboque3")
                    Else
                        .DsVeiculoReboque3 = String.Empty
                    End If

                    ' The rejection reason stays Nothing when null, the same rule as in the public
                    ' methods.
                    If Not dadosMDFe.Item("Ds_MotivoRejeicao") Is DBNull.Value Then
                        .DsMotivoRejeicao = dadosMDFe.Item("Ds_MotivoRejeicao")
                    Else
                        .DsMotivoRejeicao = Nothing
                    End If

                    ' Columns are read by name, so reading Ds_XML earlier in the list than
                    ' Consultar does has no effect on the result.
                    If Not dadosMDFe.Item("Ds_XML") Is DBNull.Value Then
                        .DsXML = dadosMDFe.Item("Ds_XML")
                    Else
                        .DsXML = Nothing
                    End If

                    If Not dadosMDFe.Item("Cd_PessoaContratante") Is DBNull.Value Then
                        .CdPessoaContratante = dadosMDFe.Item("Cd_PessoaContratante")
                    Else
                        .CdPessoaContratante = Nothing
                    End If

                    If Not dadosMDFe.Item("Cd_PessoaSeguradora") Is DBNull.Value Then
                        .CdPessoaSeguradora = dadosMDFe.Item("Cd_PessoaSeguradora")
                    Else
                        .CdPessoaSeguradora = Nothing
                    End If

                    If Not dadosMDFe.Item("Cd_ProdutoTransportador") Is DBNull.Value Then
                        .CdProdutoTransportador = dadosMDFe.Item("Cd_ProdutoTransportador")
                    Else
                        .CdProdutoTransportador = Nothing
                    End If

                    If Not dadosMDFe.Item("No_ResponsavelSeguro") Is DBNull.Value Then
                        .NoResponsavelSeguro = dadosMDFe.Item("No_ResponsavelSeguro")
                    Else
                        .NoResponsavelSeguro = Nothing
                    End If

                    If Not dadosMDFe.Item("Ds_Apolice") Is DBNull.Value Then
                        .DsApolice = dadosMDFe.Item("Ds_Apolice")
                    Else
                        .DsApolice = String.Empty
                    End If

                    If Not dadosMDFe.Item("Ds_Averbacao") Is DBNull.Value Then
                        .DsAverbacao = dadosMDFe.Item("Ds_Averbacao")
                    Else
                        .DsAverbacao = String.Empty
                    End If

                    If Not dadosMDFe.Item("No_UnidadeDeMedidaDoPeso") Is DBNull.Value Then
                        .NoUnidadeDeMedidaDoPeso = dadosMDFe.Item("No_UnidadeDeMedidaDoPeso")
                    Else
                        .NoUnidadeDeMedidaDoPeso = Nothing
                    End If

                    ' The checksum gets an explicit 0 when null, as in the other three MDFe
                    ' mappings.
                    If Not dadosMDFe.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dadosMDFe.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' A row is added only once all of its columns have been copied without error.
                listMDFeBO.Add(obterBo)
            End While
        Catch ex As Exception
            ' Passes any failure back to the caller. The connection stays as the caller left it,
            ' because this method never touches it.
            Throw ex
        Finally
            ' Only the reader is closed here, and the connection remains the caller's to close.
            If Not dadosMDFe Is Nothing Then
                dadosMDFe.Close()
            End If
        End Try
        Return listMDFeBO
    End Function


    ''' <summary>
    ''' Single-row counterpart of _consultar with the same contract: the caller opens and closes
    ''' BDados. It returns the first matching row as an MDFeBO, or Nothing when there is none.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef NoMDFe As Integer) As MDFeBO
        ' Same guard as Obter. When both keys are 0 it throws before the permission check and
        ' before any DAL work.
        If CdPessoaUsuaria = Nothing And NoMDFe = Nothing Then
            Throw New Exception("Erro na consulta da MDFe, não foi informado o código para pesquisa")
        End If
        Dim MDFeDAL As IMDFeDAL = FabricaDeDados.FabricarMDFeDAL()
        Dim obterMDFe As DbDataReader
        Dim obterBo As MDFeBO = Nothing
        Dim obterToClass As MDFeBO
        Try
            ' Runs the user lookup on the caller's already open connection.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' Same DAL call and argument order as Obter.
            obterMDFe = MDFeDAL._obter(BDados, CdPessoaUsuaria, NoMDFe)
            ' Only the first row is mapped, and any further rows are left unread until the reader
            ' is closed.
            If obterMDFe.Read Then
                obterToClass = New MDFeBO(BDados)
                With obterToClass
                    ' Same column list and null rules as Obter, so a BO loaded through either path
                    ' has identical field values.
                    If Not obterMDFe.Item("Cd_CidadeOrigem") Is DBNull.Value Then
                        .CdCidadeOrigem = obterMDFe.Item("Cd_CidadeOrigem")
                    Else
                        .CdCidadeOrigem = Nothing
                    End If

                    If Not obterMDFe.Item("Cd_Motorista") Is DBNull.Value Then
                        .CdMotorista = obterMDFe.Item("Cd_Motorista")
                    Else
                        .CdMotorista = Nothing
                    End If

                    If Not obterMDFe.Item("Cd_Transportador") Is DBNull.Value Then
                        .CdTransportador = obterMDFe.Item("Cd_Transportador")
                    Else
                        .CdTransportador = Nothing
                    End If

                    If Not obterMDFe.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = obterMDFe.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not obterMDFe.Item("Cd_UfFim") Is DBNull.Value Then
                        .CdUfFim = obterMDFe.Item("Cd_UfFim")
                    Else
                        .CdUfFim = Nothing
                    End If

                    If Not obterMDFe.Item("Cd_VeiculoReboque1") Is DBNull.Value Then
                        .CdVeiculoReboque1 = obterMDFe.Item("Cd_VeiculoReboque1")
                    Else
                        .CdVeiculoReboque1 = Nothing
                    End If

                    If Not obterMDFe.Item("Cd_VeiculoReboque2") Is DBNull.Value Then
                        .CdVeiculoReboque2 = obterMDFe.Item("Cd_VeiculoReboque2")
                    Else
                        .CdVeiculoReboque2 = Nothing
                    End If

                    If Not obterMDFe.Item("Cd_VeiculoReboque3") Is DBNull.Value Then
                        .CdVeiculoReboque3 = obterMDFe.Item("Cd_VeiculoReboque3")
                    Else
                        .CdVeiculoReboque3 = Nothing
                    End If

                    If Not obterMDFe.Item("Cd_VeiculoTracao") Is DBNull.Value Then
                        .CdVeiculoTracao = obterMDFe.Item("Cd_VeiculoTracao")
                    Else
                        .CdVeiculoTracao = Nothing
                    End If

                    ' A null key becomes String.Empty, matching the public Obter.
                    If Not obterMDFe.Item("Ds_Chave") Is DBNull.Value Then
                        .DsChave = obterMDFe.Item("Ds_Chave")
                    Else
                        .DsChave = String.Empty
                    End If

                    If Not obterMDFe.Item("Ds_LoteAbertura") Is DBNull.Value Then
                        .DsLoteAbertura = obterMDFe.Item("Ds_LoteAbertura")
                    Else
                        .DsLoteAbertura = String.Empty
                    End If

                    If Not obterMDFe.Item("Ds_LoteFechamento") Is DBNull.Value Then
                        .DsLoteFechamento = obterMDFe.Item("Ds_LoteFechamento")
                    Else
                        .DsLoteFechamento = String.Empty
                    End If

                    If Not obterMDFe.Item("Ds_Observacao") Is DBNull.Value Then
                        .DsObservacao = obterMDFe.Item("Ds_Observacao")
                    Else
                        .DsObservacao = String.Empty
                    End If

                    If Not obterMDFe.Item("Ds_ProtocoloAbertura") Is DBNull.Value Then
                        .DsProtocoloAbertura = obterMDFe.Item("Ds_ProtocoloAbertura")
                    Else
                        .DsProtocoloAbertura = String.Empty
                    End If

                    If Not obterMDFe.Item("Ds_ProtocoloCancelamento") Is DBNull.Value Then
                        .DsProtocoloCancelamento = obterMDFe.Item("Ds_ProtocoloCancelamento")
                    Else
                        .DsProtocoloCancelamento = String.Empty
                    End If

                    If Not obterMDFe.Item("Ds_ProtocoloFechamento") Is DBNull.Value Then
                        .DsProtocoloFechamento = obterMDFe.Item("Ds_ProtocoloFechamento")
                    Else
                        .DsProtocoloFechamento = String.Empty
                    End If

                    If Not obterMDFe.Item("Ds_ProtocoloEncerramento") Is DBNull.Value Then
                        .DsProtocoloEncerramento = obterMDFe.Item("Ds_ProtocoloEncerramento")
                    Else
                        .DsProtocoloEncerramento = String.Empty
                    End If

                    ' A null date becomes the type's default value.
                    If Not obterMDFe.Item("Dt_Saida") Is DBNull.Value Then
                        .DtSaida = obterMDFe.Item("Dt_Saida")
                    Else
                        .DtSaida = Nothing
                    End If

                    If Not obterMDFe.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = obterMDFe.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not obterMDFe.Item("No_MDFe") Is DBNull.Value Then
                        .NoMDFe = obterMDFe.Item("No_MDFe")
                    Else
                        .NoMDFe = Nothing
                    End If

                    If Not obterMDFe.Item("No_Modal") Is DBNull.Value Then
                        .NoModal = obterMDFe.Item("No_Modal")
                    Else
                        .NoModal = Nothing
                    End If

                    If Not obterMDFe.Item("No_StatusMDFe") Is DBNull.Value Then
                        .NoStatusMDFe = obterMDFe.Item("No_StatusMDFe")
                    Else
                        .NoStatusMDFe = Nothing
                    End If

                    If Not obterMDFe.Item("No_TipoEmissao") Is DBNull.Value Then
                        .NoTipoEmissao = obterMDFe.Item("No_TipoEmissao")
                    Else
                        .NoTipoEmissao = Nothing
                    End If

                    If Not obterMDFe.Item("No_TipoEmitente") Is DBNull.Value Then
                        .NoTipoEmitente = obterMDFe.Item("No_TipoEmitente")
                    Else
                        .NoTipoEmitente = Nothing
                    End If

                    If Not obterMDFe.Item("No_TipoTransportador") Is DBNull.Value Then
                        .NoTipoTransportador = obterMDFe.Item("No_TipoTransportador")
                    Else
                        .NoTipoTransportador = Nothing
                    End If

                    If Not obterMDFe.Item("Qt_Documento") Is DBNull.Value Then
                        .QtDocumento = obterMDFe.Item("Qt_Documento")
                    Else
                        .QtDocumento = Nothing
                    End If

                    If Not obterMDFe.Item("Qt_PesoCarga") Is DBNull.Value Then
                        .QtPesoCarga = obterMDFe.Item("Qt_PesoCarga")
                    Else
                        .QtPesoCarga = Nothing
                    End If

                    If Not obterMDFe.Item("Vl_TotalCarga") Is DBNull.Value Then
                        .VlTotalCarga = obterMDFe.Item("Vl_TotalCarga")
                    Else
                        .VlTotalCarga = Nothing
                    End If

                    If Not obterMDFe.Item("Ds_StatusMDFe") Is DBNull.Value Then
                        .DsStatusMDFe = obterMDFe.Item("Ds_StatusMDFe")
                    Else
                        .DsStatusMDFe = String.Empty
                    End If

                    If Not obterMDFe.Item("Ds_TipoEmissao") Is DBNull.Value Then
                        .DsTipoEmissao = obterMDFe.Item("Ds_TipoEmissao")
                    Else
                        .DsTipoEmissao = String.Empty
                    End If

                    If Not obterMDFe.Item("Ds_TipoEmitente") Is DBNull.Value Then
                        .DsTipoEmitente = obterMDFe.Item("Ds_TipoEmitente")
                    Else
                        .DsTipoEmitente = String.Empty
                    End If

                    If Not obterMDFe.Item("Ds_TipoTransportador") Is DBNull.Value Then
                        .DsTipoTransportador = obterMDFe.Item("Ds_TipoTransportador")
                    Else
                        .DsTipoTransportador = String.Empty
                    End If

                    If Not obterMDFe.Item("Nm_Motorista") Is DBNull.Value Then
                        .NmMotorista = obterMDFe.Item("Nm_Motorista")
                    Else
                        .NmMotorista = String.Empty
                    End If

                    If Not obterMDFe.Item("Nm_Transportador") Is DBNull.Value Then
                        .NmTransportador = obterMDFe.Item("Nm_Transportador")
                    Else
                        .NmTransportador = String.Empty
                    End If

                    If Not obterMDFe.Item("Nm_CidadeOrigem") Is DBNull.Value Then
                        .NmCidadeOrigem = obterMDFe.Item("Nm_CidadeOrigem")
                    Else
                        .NmCidadeOrigem = String.Empty
                    End If

                    If Not obterMDFe.Item("Nm_UFFim") Is DBNull.Value Then
                        .NmUFFim = obterMDFe.Item("Nm_UFFim")
                    Else
                        .NmUFFim = String.Empty
                    End If

                    If Not obterMDFe.Item("Ds_VeiculoTracao") Is DBNull.Value Then
                        .DsVeiculoTracao = obterMDFe.Item("Ds_VeiculoTracao")
                    Else
                        .DsVeiculoTracao = String.Empty
                    End If

                    If Not obterMDFe.Item("Ds_VeiculoReboque1") Is DBNull.Value Then
                        .DsVeiculoReboque1 = obterMDFe.Item("Ds_VeiculoReboque1")
                    Else
                        .DsVeiculoReboque1 = String.Empty
                    End If

                    If Not obterMDFe.Item("Ds_VeiculoReboque2") Is DBNull.Value Then
                        .DsVeiculoReboque2 = obterMDFe.Item("Ds_VeiculoReboque2")
                    Else
                        .DsVeiculoReboque2 = String.Empty
                    End If

                    If Not obterMDFe.Item("Ds_VeiculoReboque3") Is DBNull.Value Then
                        .DsVeiculoReboque3 = obterMDFe.Item("Ds_VeiculoReboque3")
                    Else
                        .DsVeiculoReboque3 = String.Empty
                    End If

                    ' The rejection reason stays Nothing when null.
                    If Not obterMDFe.Item("Ds_MotivoRejeicao") Is DBNull.Value Then
                        .DsMotivoRejeicao = obterMDFe.Item("Ds_MotivoRejeicao")
                    Else
                        .DsMotivoRejeicao = Nothing
                    End If

                    If Not obterMDFe.Item("Cd_PessoaContratante") Is DBNull.Value Then
                        .CdPessoaContratante = obterMDFe.Item("Cd_PessoaContratante")
                    Else
                        .CdPessoaContratante = Nothing
                    End If

                    If Not obterMDFe.Item("Cd_PessoaSeguradora") Is DBNull.Value Then
                        .CdPessoaSeguradora = obterMDFe.Item("Cd_PessoaSeguradora")
                    Else
                        .CdPessoaSeguradora = Nothing
                    End If

                    If Not obterMDFe.Item("Cd_ProdutoTransportador") Is DBNull.Value Then
                        .CdProdutoTransportador = obterMDFe.Item("Cd_ProdutoTransportador")
                    Else
                        .CdProdutoTransportador = Nothing
                    End If

                    If Not obterMDFe.Item("No_ResponsavelSeguro") Is DBNull.Value Then
                        .NoResponsavelSeguro = obterMDFe.Item("No_ResponsavelSeguro")
                    Else
                        .NoResponsavelSeguro = Nothing
                    End If

                    If Not obterMDFe.Item("Ds_Apolice") Is DBNull.Value Then
                        .DsApolice = obterMDFe.Item("Ds_Apolice")
                    Else
                        .DsApolice = String.Empty
                    End If

                    If Not obterMDFe.Item("Ds_Averbacao") Is DBNull.Value Then
                        .DsAverbacao = obterMDFe.Item("Ds_Averbacao")
                    Else
                        .DsAverbacao = String.Empty
                    End If

                    If Not obterMDFe.Item("No_UnidadeDeMedidaDoPeso") Is DBNull.Value Then
                        .NoUnidadeDeMedidaDoPeso = obterMDFe.Item("No_UnidadeDeMedidaDoPeso")
                    Else
                        .NoUnidadeDeMedidaDoPeso = Nothing
                    End If

                    ' The XML stays Nothing when null.
                    If Not obterMDFe.Item("Ds_XML") Is DBNull.Value Then
                        .DsXML = obterMDFe.Item("Ds_XML")
                    Else
                        .DsXML = Nothing
                    End If

                    If Not obterMDFe.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = obterMDFe.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' Assigned only after every column has been copied.
                obterBo = obterToClass
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader but not the connection, which remains the caller's to close.
            If Not obterMDFe Is Nothing Then
                obterMDFe.Close()
            End If
        End Try
        ' Nothing when no row matched.
        Return obterBo
    End Function

    ''' <summary>
    ''' Quando o ID for autonumerável no banco então ele deverá ser numérico
    ''' </summary>
    ''' <param name="MDFeBO">  lista de MDFeVO a ser salvo. </param>
    Public Sub Salvar(ByRef MDFeBO As List(Of MDFeBO))
        ' Envia o comando
        Try
            ' Saves, inside one new transaction, every list item whose FoiAtualizado is True.
            ' Either all of the changed items commit, or, if any _salvar throws, none of them do.
            ' The connection is opened here only so that the permission check can look up the
            ' user.
            BDados.AbrirConexao()
            ' The operation name passed is Alterar, which maps to True in _acessoPermitido.
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            ' Closed before the TransactionScope is created, so that the connection is opened
            ' again inside the scope and the writes run within the new ambient transaction.
            BDados.FecharConexao()
            ' Bloco de transação, que é completada
            ' apenas se não for encontrada uma exceção do tipo Exception
            Using scope = New TransactionScope(TransactionScopeOption.RequiresNew)
                'Abre a transação
                BDados.AbrirConexao()
                ' An empty list completes the scope with nothing written.
                For Each item In MDFeBO
                    ' Items that are not flagged are skipped entirely and are not even rebound to
                    ' this BDados.
                    If item.FoiAtualizado Then
                        Dim ob As MDFeBO = item
                        ' Rebinding makes each item write through this object's connection, even
                        ' if the item was loaded by another MDFeBP or built on another
                        ' BancoDeDados.
                        ob.DefinirBDados(BDados)
                        ' Any exception here leaves the Using block before Complete is called.
                        ob._salvar()
                    End If
                Next
                ' Reached only if every _salvar returned normally. Disposing the scope without
                ' Complete rolls the transaction back, so a failure on the third item also undoes
                ' the first two.
                scope.Complete()
            End Using
        Catch ex As Exception
            ' The exception reaches the caller after the scope has been disposed and any work
            ' rolled back.
            Throw ex
        Finally
            ' Closes whichever open is current: the one reopened inside the scope, or the first
            ' open if the permission check threw.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Quando o ID for autonumerável no banco então ele deverá ser numérico
    ''' </summary>
    ''' <param name="MDFeBO"> MDFeVO a ser salvo. </param>
    Public Sub Salvar(ByRef MDFeBO As MDFeBO)
        ' Envia o comando
        Try
            ' Same sequence as the list overload, applied to a single object and without any
            ' FoiAtualizado test, so the object is always saved. RequiresNew starts a separate
            ' transaction even when the caller already has an ambient one.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            ' Closed so the reopen inside the scope happens within the new transaction.
            BDados.FecharConexao()
            ' Bloco de transação, que é completada
            ' apenas se não for encontrada uma exceção do tipo Exception
            Using scope = New TransactionScope(TransactionScopeOption.RequiresNew)
                'Abre a transação
                BDados.AbrirConexao()
                ' Binds the caller's own object to this connection, so after the call the caller's
                ' BO refers to this BDados.
                MDFeBO.DefinirBDados(BDados)
                ' Whatever _salvar does to the object, such as setting generated values, is
                ' visible to the caller, because the same instance is used.
                MDFeBO._salvar()
                ' Commits only when _salvar returned without an exception.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope has been disposed, whether it committed or rolled back.
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Checks the Alterar permission and returns a new, unsaved MDFeBO bound to BDados, without
    ''' writing anything. Finally runs after the return value has been built, so the BO reaches the
    ''' caller with BDados already closed.
    ''' </summary>
    Public Function Novo() As MDFeBO
        'Retorna um novo objeto do tipo MDFe
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            ' The BO is not inserted here. Incluir or Salvar must be called to persist it.
            Return New MDFeBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection that was opened only for the permission check.
            BDados.FecharConexao()
        End Try
    End Function

    ''' <returns> Retorna o ID do objeto inserido.</returns>
    Public Function Incluir(ByRef MDFe As MDFeBO) As Integer
        'Inclusão de um novo registro de MDFe

        Try
            ' Inserts one MDFe on the plain open connection, with no TransactionScope of its own,
            ' and returns the integer produced by _incluir. Any ambient transaction the caller has
            ' is not replaced here, unlike the RequiresNew wrappers.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

            ' Rebinds the caller's object to this connection before the insert.
            MDFe.DefinirBDados(BDados)

            ' The value is computed before Finally closes the connection, so the insert has run by
            ' the time the connection is closed.
            Return MDFe._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <param name="MDFe"> MDFeVO a ser salvo. </param>
    Public Sub Alterar(ByRef MDFe As MDFeBO)
        'Faz a alteração para um registro já existente :
        Try
            ' Updates one existing MDFe directly on the open connection, without a
            ' TransactionScope, unlike Salvar.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            ' The caller's object is rebound to this BDados and keeps that binding after the call.
            MDFe.DefinirBDados(BDados)
            MDFe._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection whether or not _alterar threw.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list inside one new transaction. Unlike the list Salvar, there is
    ''' no FoiAtualizado filter, and if any _excluir throws, none of the deletions commit.
    ''' </summary>
    Public Sub Excluir(ByRef MDFeBO As List(Of MDFeBO), Optional IcSincronizando As Boolean = False)
        'Exclui registros já existentes de MDFe :
        Try
            ' Opened only so that _acessoPermitido can run its user lookup.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            ' Closed before the scope, so the reopen below happens inside the new transaction.
            BDados.FecharConexao()
            ' Bloco de transação, que é completada
            ' apenas se não for encontrada uma exceção do tipo Exception
            Using scope = New TransactionScope(TransactionScopeOption.RequiresNew)
                'Abre a transação
                BDados.AbrirConexao()
                ' An empty list commits an empty transaction.
                For Each item In MDFeBO
                    Dim ob As MDFeBO = item
                    ' Each item writes through this object's connection, whatever BancoDeDados it
                    ' was created with.
                    ob.DefinirBDados(BDados)
                    ob._excluir()
                Next
                ' Reached only after every deletion succeeded. Otherwise disposing the scope rolls
                ' all of them back.
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection on every path, including a failed permission check.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <param name="MDFeBO"> MDFeVO a ser excluido. </param>
    Public Sub Excluir(ByRef MDFeBO As MDFeBO, Optional IcSincronizando As Boolean = False)
        'Exclui um registro já existente de MDFe :
        Try
            ' Single-object version of the list Excluir, with the same open, check, close,
            ' reopen-in-scope sequence.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            ' Bloco de transação, que é completada
            ' apenas se não for encontrada uma exceção do tipo Exception
            Using scope = New TransactionScope(TransactionScopeOption.RequiresNew)
                'Abre a transação
                BDados.AbrirConexao()
                ' The caller's object is rebound to this connection before deletion.
                MDFeBO.DefinirBDados(BDados)
                MDFeBO._excluir()
                ' Commits the single deletion. Without this call, disposing the scope would undo
                ' it.
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


#End Region

#Region "Metodos de Acesso aDados da Classe MDFeVO"


    ''' <summary>
    ''' Abre um evento, do progresso feito pelo Componente para gravação dos dados. </summary>
    ''' <param name="QtRegistroTotal"> Quantidade de registro que devem ser gravados.</param>
    ''' <param name="QtRegistroFeito"> Quantidade de registro que foram gravados com sucesso.</param>
    Public Event Andamento(ByVal QtRegistroFeito As Integer, ByVal QtRegistroTotal As Integer)
    'evento para enviar o andamento do processamento
    ''' <summary>
    ''' Abre um evento, do progresso feito pelo Componente para gravação dos dados. </summary>
    Public Event ProcessandoMDFe()
    'evento para enviar o andamento do processamento
    ''' <summary>
    ''' Abrir um evento para avisar que o sistema está processando algo
    ''' </summary>
    Public Event IcProcessando()

    ''' <summary>
    ''' Creates a ComputadorBP that shares this object's BancoDeDados and user. It uses the same
    ''' connection object rather than creating its own.
    ''' </summary>
    Public Function _ComputadorBP() As ComputadorBP
        Return New ComputadorBP(BDados, usuarioVO)
    End Function

    ''' <summary>
    ''' Looks the user up and then maps the operation name to a permission. Consultar, Incluir,
    ''' Alterar, Excluir and Imprimir each give True, and any other name throws instead of returning
    ''' False. The callers in this class pass only Consultar, Alterar, Incluir or Excluir.
    ''' </summary>
    Private Function _acessoPermitido(dsMetodo As String) As Boolean
        ' Starts as False, but every path that returns normally sets it to True first.
        Dim icPermitido As Boolean = False
        Dim UsuarioBP As UsuarioBO
        ' Runs before the Select, so the lookup happens on every check, and any exception it
        ' raises ends the check before the name is examined. It needs BDados to be open.
        UsuarioBP = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)


        ' VB Case blocks never fall through, so each Exit Select leaves the Select exactly as
        ' reaching the next Case would.
        Select Case dsMetodo
            Case "Consultar"
                icPermitido = True
                Exit Select
            Case "Incluir"
                icPermitido = True
                Exit Select
            Case "Alterar"
                icPermitido = True
                Exit Select
            Case "Excluir"
                icPermitido = True
                Exit Select
            Case "Imprimir"
                icPermitido = True
                Exit Select
            ' For example, passing Listar raises an error whose message contains "Listar", whereas
            ' passing Imprimir returns True.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

        ' Only reached when one of the five names matched.
        Return icPermitido

    End Function

#End Region

#Region "Método de CteMDFe UF que não foram encerrados"

    ''' <summary>
    ''' Consulta os MDFe que não foram encerrados
    ''' </summary>
    ''' <param name="DsRelacaoMDFeNaoEncerradas">String de retorno dos MDFe não encerrados</param>
    Public Function ConsultaNaoEncerrados(ByRef DsRelacaoMDFeNaoEncerradas As String) As Boolean
        ' The list of open MDFe comes back through the ByRef string filled by
        ' MDFeBO._consultaNaoEncerrados. The Boolean result is True whenever no exception escapes,
        ' so it does not say whether any were found.
        Dim mdfeBO As MDFeBO
        Dim insMDFe As BancoDeDados
        ' insMDFe is the same object as BDados, so the BO below shares this connection.
        insMDFe = Me.BDados

        ' The BO is built before the connection is opened. Only _consultaNaoEncerrados needs the
        ' connection open.
        mdfeBO = New MDFeBO(insMDFe)
        Try
            ' Opened before the event is raised, so IcProcessando handlers run while the
            ' connection is open.
            Me.BDados.AbrirConexao()
            With mdfeBO
                ' Handlers run synchronously on the calling thread before the query starts, and an
                ' exception thrown by a handler skips the query.
                RaiseEvent IcProcessando()
                ' DsRelacaoMDFeNaoEncerradas is passed straight through by reference, so whatever
                ' this call writes into it reaches the original caller.
                ._consultaNaoEncerrados(DsRelacaoMDFeNaoEncerradas)
            End With
        Catch erro As Exception
            Throw erro
        Finally
            ' Closes the connection whether the query succeeded or threw.
            Me.BDados.FecharConexao()
        End Try
        Return True
    End Function

#End Region

#Region "Região de Impressão"

    ''' <param name="printer">Impressora</param>
    ''' <param name="paperName">Bandeja</param>
    ''' <param name="filename">Diretório do arquivo PDF</param>
    ''' <param name="copies">Quantidade de cópias</param>
    Public Function PrintPDF(printer As String, paperName As String, filename As String, copies As Integer) As Boolean
        ' Sends a PDF file to the named printer with zero margins and, when one matches, the first
        ' paper size whose name contains paperName. It returns True once Print returns, and False
        ' on any exception, so every failure, from an unreadable file to an unknown printer, shows
        ' up only as False.
        Try

            ' Copies is set on the PrinterSettings that is later assigned to the print document,
            ' so the copy count reaches the print job.
            Dim printerSettings = New System.Drawing.Printing.PrinterSettings() With {
                .PrinterName = printer,
                .Copies = copies
            }

            ' Built from these printer settings, so it starts from the printer's defaults. Only
            ' the margins, and possibly the paper size, are overridden below.
            Dim pageSettings = New System.Drawing.Printing.PageSettings(printerSettings) With {
                .Margins = New System.Drawing.Printing.Margins(0, 0, 0, 0)
            }

            ' Case-sensitive substring match, first hit wins. For example, with paperName "A4" a
            ' size named "A4 210 x 297 mm" is chosen, while "a4" would not match it. If nothing
            ' matches, the page settings keep the printer's default paper.
            For Each paperSize As System.Drawing.Printing.PaperSize In printerSettings.PaperSizes

                If paperSize.PaperName.Contains(paperName) Then
                    pageSettings.PaperSize = paperSize
                    Exit For
                End If

            Next

            ' The Using block disposes the document after printing, releasing the file.
            Using document = PdfiumViewer.PdfDocument.Load(filename)

                ' The print document is created from the loaded PDF and disposed before the
                ' document itself.
                Using printDocument = document.CreatePrintDocument()

                    ' Assigned before DefaultPageSettings so that both settings objects refer to
                    ' the same printer configuration built above.
                    printDocument.PrinterSettings = printerSettings
                    printDocument.DefaultPageSettings = pageSettings
                    ' StandardPrintController prints without the status dialog that the default
                    ' controller shows.
                    printDocument.PrintController = New System.Drawing.Printing.StandardPrintController()
                    ' True is returned only when this call returns without an exception.
                    printDocument.Print()

                End Using

            End Using

            Return True

        Catch
            ' Every exception, including a missing file or printer, is turned into False without
            ' being rethrown.
            Return False
        End Try
    End Function

#End Region

#Region "PercursoMDFe"

    ''' <summary>
    ''' Salva ou Inclui um uma PercursoMDFe 
    ''' </summary>
    ''' <param name="PercursoMDFeBO">  PercursoMDFeBO a ser salva. </param>
    Public Sub SalvarPercursoMDFe(PercursoMDFeBO As PercursoMDFeBO)
        ' Saves one percurso inside its own new transaction. The connection is opened only inside
        ' the scope, so the save runs within that transaction.
        Try

            ' Bloco de transação, que é completada
            ' apenas se não for encontrada uma exceção do tipo Exception
            Using scope = New TransactionScope(TransactionScopeOption.RequiresNew)
                'Abre a transação
                BDados.AbrirConexao()

                ' The fresh BO returned by _salvarPercursoMDFe is discarded. The caller's object
                ' is not updated by the save.
                Me._salvarPercursoMDFe(PercursoMDFeBO)

                ' Commits only if the helper returned. Otherwise disposing the scope rolls the
                ' save back.
                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Also runs after a rollback, when the scope was disposed without Complete.
            BDados.FecharConexao()
        End Try
    End Sub

    Public Sub ExcluirPercursoMDFe(ByVal CdPessoaUsuaria As Integer, ByVal NoMDFe As Integer, ByVal CdCidade As Integer)
        ' Deletes one percurso identified by user, MDFe and city inside a new transaction.
        Try

            ' Bloco de transação, que é completada
            ' apenas se não for encontrada uma exceção do tipo Exception
            Using scope = New TransactionScope(TransactionScopeOption.RequiresNew)
                'Abre a transação
                BDados.AbrirConexao()

                ' The three keys are passed in the helper's own parameter order, which matches
                ' this signature.
                Me._excluirPercursoMDFe(CdPessoaUsuaria, NoMDFe, CdCidade)

                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    Public Sub ExcluirPercursoMDFe(ByVal CdPessoaUsuaria As Integer, ByVal NoMDFe As Integer)
        ' Deletes every percurso of one MDFe inside one transaction. If any single deletion fails,
        ' all of them roll back together.
        Try

            ' Bloco de transação, que é completada
            ' apenas se não for encontrada uma exceção do tipo Exception
            Using scope = New TransactionScope(TransactionScopeOption.RequiresNew)
                'Abre a transação
                BDados.AbrirConexao()

                ' Resolves to the two-key helper, which lists the percursos first and then deletes
                ' each one.
                Me._excluirPercursoMDFe(CdPessoaUsuaria, NoMDFe)

                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    Public Function ObterPercursoMDFe(ByRef CdPessoaUsuaria As Integer, ByRef NoMDFe As Integer, ByRef CdCidade As Integer) As PercursoMDFeBO
        ' Opens the connection around _obterPercursoMDFe, which opens and closes the same BDados
        ' again itself. BancoDeDados therefore receives nested open and close calls.
        Try
            BDados.AbrirConexao()
            ' ByRef keys are passed by value to the helper, so the caller's variables cannot
            ' change.
            Return Me._obterPercursoMDFe(CdPessoaUsuaria, NoMDFe, CdCidade)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Each omitted filter defaults to Nothing, which for an Integer is 0.
    ''' </summary>
    Public Function ConsultarPercursoMDFe(Optional CdPessoaUsuaria As Integer = Nothing, Optional NoMDFe As Integer = Nothing, Optional CdCidade As Integer = Nothing) As List(Of PercursoMDFeBO)
        Try
            BDados.AbrirConexao()

            ' Returns the helper's list as is, which is empty when nothing matched.
            Return Me._consultarPercursoMDFe(CdPessoaUsuaria, NoMDFe, CdCidade)


        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Reloads every percurso of the MDFe and calls _salvar on each one as loaded. Apart from the
    ''' two lookup keys, nothing from the caller is applied to the records.
    ''' </summary>
    Friend Sub _salvarPercursoMDFe(ByVal CdPessoaUsuaria As Integer, ByVal NoMDFe As Integer)
        'Consulta os percursos do MDFe
        Dim PercursoMDFeList As List(Of PercursoMDFeBO)
        ' _consultarPercursoMDFe opens and closes BDados itself. When this runs inside a caller's
        ' scope, the shared connection therefore receives a close call before the saves below.
        PercursoMDFeList = Me._consultarPercursoMDFe(CdPessoaUsuaria, NoMDFe)

        For Each PercursoMDFeBO As PercursoMDFeBO In PercursoMDFeList
            With PercursoMDFeBO
                ' Each BO was already created on BDados, and this binds it again to the same
                ' object before saving.
                .DefinirBDados(BDados)
                ._salvar()
            End With
        Next

    End Sub

    ''' <summary>
    ''' Saves one percurso through a fresh BO rather than the caller's. The three key fields are
    ''' copied, _consultar runs on that key, and the caller's NoSequenciaPercursoEntrega is assigned
    ''' afterwards, so that value is what _salvar sees whatever _consultar set. No other field of
    ''' the argument is copied. The fresh BO is returned.
    ''' </summary>
    Friend Function _salvarPercursoMDFe(ByVal PercursoMDFeBO As PercursoMDFeBO) As PercursoMDFeBO
        'Incluir um percursoMDFE
        Dim obterToClass As New PercursoMDFeBO(BDados)
        With obterToClass
            .CdPessoaUsuaria = PercursoMDFeBO.CdPessoaUsuaria
            .NoMDFe = PercursoMDFeBO.NoMDFe
            .CdCidade = PercursoMDFeBO.CdCidade
            ' Runs after all three keys are set, so the lookup uses the caller's full key.
            ._consultar()
            ' Assigned after _consultar on purpose in the sequence of steps: moving it above the
            ' lookup would let anything _consultar loads replace the caller's value.
            .NoSequenciaPercursoEntrega = PercursoMDFeBO.NoSequenciaPercursoEntrega
            ' Writes through BDados, because the BO was constructed on it.
            ._salvar()
        End With

        Return obterToClass

    End Function

    ''' <summary>
    ''' Builds a BO on the three keys and runs _consultar before _excluir, so the deletion works on
    ''' the object as it stands after that lookup.
    ''' </summary>
    Friend Sub _excluirPercursoMDFe(ByVal CdPessoaUsuaria As Integer, ByVal NoMDFe As Integer, ByVal CdCidade As Integer)
        Dim obterToClass As New PercursoMDFeBO(BDados)
        With obterToClass
            .CdPessoaUsuaria = CdPessoaUsuaria
            .NoMDFe = NoMDFe
            .CdCidade = CdCidade
            ._consultar()
            ._excluir()

        End With

    End Sub

    ''' <summary>
    ''' Deletes each percurso of the MDFe. The list comes from _consultarPercursoMDFe with city and
    ''' sequence left at 0, and each entry is looked up again with _consultar before _excluir.
    ''' </summary>
    Friend Sub _excluirPercursoMDFe(ByVal CdPessoaUsuaria As Integer, ByVal NoMDFe As Integer)
        'Consulta os percursos do MDFe
        Dim PercursoMDFeList As List(Of PercursoMDFeBO)
        ' This query opens and closes BDados itself before the deletions start.
        PercursoMDFeList = Me._consultarPercursoMDFe(CdPessoaUsuaria, NoMDFe)

        For Each PercursoMDFeBO As PercursoMDFeBO In PercursoMDFeList
            With PercursoMDFeBO
                .DefinirBDados(BDados)
                ' Each entry is reloaded on its own keys immediately before being deleted.
                ._consultar()
                ._excluir()
            End With
        Next

    End Sub


    ''' <summary>
    ''' Public despite the underscore. It opens and closes BDados itself and returns the first
    ''' matching percurso, or Nothing when none matches.
    ''' </summary>
    Public Function _obterPercursoMDFe(ByVal CdPessoaUsuaria As Integer, ByVal NoMDFe As Integer, ByVal CdCidade As Integer) As PercursoMDFeBO
        ' Throws only when all three keys are 0. For example, (0, 12, 0) passes through to the
        ' DAL.
        If CdCidade = Nothing And CdPessoaUsuaria = Nothing And NoMDFe = Nothing Then
            Throw New Exception("Erro na consulta da PercursoMDFe, não foi informado o código para pesquisa")
        End If
        Dim PercursoMDFeDAL As IPercursoMDFeDAL = FabricaDeDados.FabricarPercursoMDFeDAL()
        Dim obterPercursoMDFe As DbDataReader
        Dim obterBo As PercursoMDFeBO = Nothing
        Dim obterToClass As PercursoMDFeBO
        Try
            ' Opened here even when the caller already opened it, as ObterPercursoMDFe does.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' The DAL takes CdCidade first, then CdPessoaUsuaria and NoMDFe, which differs from
            ' this method's parameter order. Since all three are Integers, swapping them would
            ' still compile but would query the wrong keys.
            obterPercursoMDFe = PercursoMDFeDAL._obter(BDados, CdCidade, CdPessoaUsuaria, NoMDFe)
            ' Only the first row is mapped into the result.
            If obterPercursoMDFe.Read Then
                obterToClass = New PercursoMDFeBO(BDados)
                With obterToClass

                    ' Same DBNull rule as the MDFe mappings: codes fall back to the type's
                    ' default, and names fall back to String.Empty.
                    If Not obterPercursoMDFe.Item("Cd_Cidade") Is DBNull.Value Then
                        .CdCidade = obterPercursoMDFe.Item("Cd_Cidade")
                    Else
                        .CdCidade = Nothing
                    End If

                    If Not obterPercursoMDFe.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = obterPercursoMDFe.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not obterPercursoMDFe.Item("No_MDFe") Is DBNull.Value Then
                        .NoMDFe = obterPercursoMDFe.Item("No_MDFe")
                    Else
                        .NoMDFe = Nothing
                    End If

                    If Not obterPercursoMDFe.Item("No_SequenciaPercursoEntrega") Is DBNull.Value Then
                        .NoSequenciaPercursoEntrega = obterPercursoMDFe.Item("No_SequenciaPercursoEntrega")
                    Else
                        .NoSequenciaPercursoEntrega = Nothing
                    End If

                    ' The city name is carried alongside the city code, and a null name becomes
                    ' String.Empty.
                    If Not obterPercursoMDFe.Item("Nm_Cidade") Is DBNull.Value Then
                        .NmCidade = obterPercursoMDFe.Item("Nm_Cidade")
                    Else
                        .NmCidade = String.Empty
                    End If

                    ' The IBGE city code is loaded separately from Cd_Cidade, and either one may
                    ' be null on its own.
                    If Not obterPercursoMDFe.Item("Cd_CidadeIBGE") Is DBNull.Value Then
                        .CdCidadeIBGE = obterPercursoMDFe.Item("Cd_CidadeIBGE")
                    Else
                        .CdCidadeIBGE = Nothing
                    End If

                    If Not obterPercursoMDFe.Item("Nm_UF") Is DBNull.Value Then
                        .NmUF = obterPercursoMDFe.Item("Nm_UF")
                    Else
                        .NmUF = String.Empty
                    End If

                    If Not obterPercursoMDFe.Item("Ds_SiglaUF") Is DBNull.Value Then
                        .DsSiglaUF = obterPercursoMDFe.Item("Ds_SiglaUF")
                    Else
                        .DsSiglaUF = String.Empty
                    End If

                    If Not obterPercursoMDFe.Item("Cd_UfIBGE") Is DBNull.Value Then
                        .CdUfIBGE = obterPercursoMDFe.Item("Cd_UfIBGE")
                    Else
                        .CdUfIBGE = Nothing
                    End If

                    ' The checksum falls back to an explicit 0.
                    If Not obterPercursoMDFe.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = obterPercursoMDFe.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' Set only after all columns have been copied.
                obterBo = obterToClass
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection and then the reader, if one was obtained.
            BDados.FecharConexao()
            If Not obterPercursoMDFe Is Nothing Then
                obterPercursoMDFe.Close()
            End If
        End Try
        Return obterBo
    End Function

    ''' <summary>
    ''' Public despite the underscore. It returns every percurso matching the filters, and each
    ''' omitted Integer filter is 0. The method opens and closes BDados itself, which the list-based
    ''' save and delete helpers rely on for their lookups.
    ''' </summary>
    Public Function _consultarPercursoMDFe(Optional CdPessoaUsuaria As Integer = Nothing, Optional NoMDFe As Integer = Nothing, Optional CdCidade As Integer = Nothing, Optional NoSequenciaPercursoEntrega As Integer = Nothing) As List(Of PercursoMDFeBO)
        Dim PercursoMDFeDAL As IPercursoMDFeDAL = FabricaDeDados.FabricarPercursoMDFeDAL()
        Dim dadosPercursoMDFe As DbDataReader = Nothing
        Dim listPercursoMDFeBO As New List(Of PercursoMDFeBO)
        Dim obterBo As PercursoMDFeBO
        Try
            BDados.AbrirConexao()
            ' The DAL takes CdCidade first and the sequence last, which differs from this method's
            ' parameter order.
            dadosPercursoMDFe = PercursoMDFeDAL._consultar(BDados, CdCidade, CdPessoaUsuaria, NoMDFe, NoSequenciaPercursoEntrega)
            While dadosPercursoMDFe.Read
                obterBo = New PercursoMDFeBO(BDados)
                With obterBo


                    ' Each row is mapped with the same null rules as _obterPercursoMDFe.
                    If Not dadosPercursoMDFe.Item("Cd_Cidade") Is DBNull.Value Then
                        .CdCidade = dadosPercursoMDFe.Item("Cd_Cidade")
                    Else
                        .CdCidade = Nothing
                    End If

                    If Not dadosPercursoMDFe.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dadosPercursoMDFe.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not dadosPercursoMDFe.Item("No_MDFe") Is DBNull.Value Then
                        .NoMDFe = dadosPercursoMDFe.Item("No_MDFe")
                    Else
                        .NoMDFe = Nothing
                    End If

                    If Not dadosPercursoMDFe.Item("No_SequenciaPercursoEntrega") Is DBNull.Value Then
                        .NoSequenciaPercursoEntrega = dadosPercursoMDFe.Item("No_SequenciaPercursoEntrega")
                    Else
                        .NoSequenciaPercursoEntrega = Nothing
                    End If

                    If Not dadosPercursoMDFe.Item("Nm_Cidade") Is DBNull.Value Then
                        .NmCidade = dadosPercursoMDFe.Item("Nm_Cidade")
                    Else
                        .NmCidade = String.Empty
                    End If

                    If Not dadosPercursoMDFe.Item("Cd_CidadeIBGE") Is DBNull.Value Then
                        .CdCidadeIBGE = dadosPercursoMDFe.Item("Cd_CidadeIBGE")
                    Else
                        .CdCidadeIBGE = Nothing
                    End If

                    If Not dadosPercursoMDFe.Item("Nm_UF") Is DBNull.Value Then
                        .NmUF = dadosPercursoMDFe.Item("Nm_UF")
                    Else
                        .NmUF = String.Empty
                    End If

                    If Not dadosPercursoMDFe.Item("Ds_SiglaUF") Is DBNull.Value Then
                        .DsSiglaUF = dadosPercursoMDFe.Item("Ds_SiglaUF")
                    Else
                        .DsSiglaUF = String.Empty
                    End If

                    If Not dadosPercursoMDFe.Item("Cd_UfIBGE") Is DBNull.Value Then
                        .CdUfIBGE = dadosPercursoMDFe.Item("Cd_UfIBGE")
                    Else
                        .CdUfIBGE = Nothing
                    End If

                    If Not dadosPercursoMDFe.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dadosPercursoMDFe.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' Added only after every column has been copied.
                listPercursoMDFeBO.Add(obterBo)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection whether or not the read succeeded, ending any open the caller
            ' made on this same object.
            BDados.FecharConexao()
            If Not dadosPercursoMDFe Is Nothing Then
                dadosPercursoMDFe.Close()
            End If
        End Try
        Return listPercursoMDFeBO
    End Function

#End Region

#Region "CteMDFe"

    ''' <summary>
    ''' Salva ou Inclui um CteMDFe
    ''' </summary>
    ''' <param name="CteMDFeBO">CteMDFeVO que será salvo ou incluido</param>
    Public Sub SalvarCteMDFe(CteMDFeBO As CteMDFeBO)
        ' Saves one CteMDFe link inside its own new transaction, opening the connection only
        ' inside the scope.
        Try

            ' Bloco de transação, que é completada
            ' apenas se não for encontrada uma exceção do tipo Exception
            Using scope = New TransactionScope(TransactionScopeOption.RequiresNew)
                'Abre a transação
                BDados.AbrirConexao()

                ' The fresh BO built by the helper is discarded, and the caller's object is left
                ' unchanged.
                Me._salvarCteMDFe(CteMDFeBO)

                ' Commits only if _salvarCteMDFe returned without an exception.
                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclui uma CteMDFe
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Id do Conveniado</param>
    ''' <param name="NoMDFe">Número do MDFe</param>
    ''' <param name="CdTipoCTe">Código identificador do Tipo do MDFe</param>
    ''' <param name="CdPessoaEmitente">Identificador do Emitente do MDFe</param>
    ''' <param name="NoCTe">Identificador do CTe</param>
    Public Sub ExcluirCteMDFe(CdPessoaUsuaria As Integer, NoMDFe As Integer, CdTipoCTe As Integer, CdPessoaEmitente As Integer, NoCTe As Integer)
        ' Deletes one CteMDFe identified by all five keys inside a new transaction.
        Try

            ' Bloco de transação, que é completada
            ' apenas se não for encontrada uma exceção do tipo Exception
            Using scope = New TransactionScope(TransactionScopeOption.RequiresNew)
                'Abre a transação
                BDados.AbrirConexao()

                ' The arguments keep this signature's order, CdTipoCTe before CdPessoaEmitente,
                ' which is also the helper's order.
                Me._excluirCteMDFe(CdPessoaUsuaria, NoMDFe, CdTipoCTe, CdPessoaEmitente, NoCTe)

                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclui uma CteMDFe
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Id do Conveniado</param>
    ''' <param name="NoMDFe">Número do MDFe</param>
    Public Sub ExcluirCteMDFe(CdPessoaUsuaria As Integer, NoMDFe As Integer)
        ' Deletes every CteMDFe of one MDFe in one transaction. Any failure rolls all of the
        ' deletions back.
        Try

            ' Bloco de transação, que é completada
            ' apenas se não for encontrada uma exceção do tipo Exception
            Using scope = New TransactionScope(TransactionScopeOption.RequiresNew)
                'Abre a transação
                BDados.AbrirConexao()

                ' The two-key helper lists the links first and then deletes each one.
                Me._excluirCteMDFe(CdPessoaUsuaria, NoMDFe)

                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Obtem um CteMDFe
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Id do Conveniado</param>
    ''' <param name="NoMDFe">Número do MDFe</param>
    Public Function ObterCteMDFe(CdPessoaUsuaria As Integer, NoMDFe As Integer, CdTipoCTe As Integer, CdPessoaEmitente As Integer, NoCTe As Integer) As CteMDFeBO
        ' Opens the connection around _obterCteMDFe, which opens and closes BDados again itself.
        Try
            BDados.AbrirConexao()
            ' Returns the first matching link, or Nothing when none matches.
            Return Me._obterCteMDFe(CdPessoaUsuaria, NoMDFe, CdTipoCTe, CdPessoaEmitente, NoCTe)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Consulta os CteMDFe
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Id do Conveniado</param>
    ''' <param name="NoMDFe">Número do MDFe</param>
    Public Function ConsultarCteMDFe(CdPessoaUsuaria As Integer, NoMDFe As Integer) As List(Of CteMDFeBO)
        ' Lists only by user and MDFe, so the remaining filters of _consultarCteMDFe stay at 0.
        Try
            BDados.AbrirConexao()
            Return Me._consultarCteMDFe(CdPessoaUsuaria, NoMDFe)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Copies exactly the five key fields into a fresh BO and saves it without calling _consultar
    ''' first. Fields of the argument such as VlFrete or DsChaveCTe are therefore not carried over.
    ''' The fresh BO is returned.
    ''' </summary>
    Friend Function _salvarCteMDFe(CteMDFeBO As CteMDFeBO) As CteMDFeBO
        'Inclui CteMDFe
        Dim obterToClass As New CteMDFeBO(BDados)
        With obterToClass
            .CdPessoaUsuaria = CteMDFeBO.CdPessoaUsuaria
            .NoMDFe = CteMDFeBO.NoMDFe
            .CdPessoaEmitente = CteMDFeBO.CdPessoaEmitente
            .NoCTe = CteMDFeBO.NoCTe
            .CdTipoCTe = CteMDFeBO.CdTipoCTe
            ' Writes through BDados, because the BO was constructed on it.
            ._salvar()

        End With

        Return obterToClass
    End Function

    ''' <summary>
    ''' Loads the link by all five keys and then deletes it, so _excluir works on the object as it
    ''' stands after _consultar.
    ''' </summary>
    Friend Sub _excluirCteMDFe(CdPessoaUsuaria As Integer, NoMDFe As Integer, CdTipoCTe As Integer, CdPessoaEmitente As Integer, NoCTe As Integer)
        'Exclui CteMDFe
        Dim obterToClass As New CteMDFeBO(BDados)
        With obterToClass
            .CdPessoaUsuaria = CdPessoaUsuaria
            .NoMDFe = NoMDFe
            .CdPessoaEmitente = CdPessoaEmitente
            .NoCTe = NoCTe
            .CdTipoCTe = CdTipoCTe
            ._consultar()
            ._excluir()
        End With
    End Sub

    ''' <summary>
    ''' Deletes every CteMDFe of the MDFe. _consultarCteMDFe runs with the other three filters at 0,
    ''' and each loaded item is looked up again and deleted in turn.
    ''' </summary>
    Friend Sub _excluirCteMDFe(CdPessoaUsuaria As Integer, NoMDFe As Integer)
        'Exclui uma lista de cteMDFe
        Dim CteMDFeList As List(Of CteMDFeBO)
        ' This query opens and closes BDados and checks Consultar permission before any deletion
        ' runs.
        CteMDFeList = Me._consultarCteMDFe(CdPessoaUsuaria, NoMDFe)

        For Each CteMDFeBO As CteMDFeBO In CteMDFeList
            With CteMDFeBO
                .DefinirBDados(BDados)
                ._consultar()
                ._excluir()
            End With
        Next
    End Sub

    ''' <summary>
    ''' Private single-row lookup that opens and closes BDados itself and returns the first match or
    ''' Nothing.
    ''' </summary>
    Private Function _obterCteMDFe(CdPessoaUsuaria As Integer, NoMDFe As Integer, CdTipoCTe As Integer, CdPessoaEmitente As Integer, NoCTe As Integer) As CteMDFeBO
        ' Throws only when all five keys are 0. For example, setting only NoCTe is enough to reach
        ' the DAL.
        If CdPessoaEmitente = Nothing And CdPessoaUsuaria = Nothing And CdTipoCTe = Nothing And NoCTe = Nothing And NoMDFe = Nothing Then
            Throw New Exception("Erro na consulta da CteMDFe, não foi informado o código para pesquisa")
        End If
        Dim CteMDFeDAL As ICteMDFeDAL = FabricaDeDados.FabricarCteMDFeDAL()
        Dim obterCteMDFe As DbDataReader
        Dim obterBo As CteMDFeBO = Nothing
        Dim obterToClass As CteMDFeBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' The DAL takes the keys as CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, NoCTe,
            ' NoMDFe, which differs from this method's parameter order. All are Integers, so a
            ' swap would compile silently.
            obterCteMDFe = CteMDFeDAL._obter(BDados, CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, NoCTe, NoMDFe)
            ' Only the first row is mapped into the result.
            If obterCteMDFe.Read Then
                obterToClass = New CteMDFeBO(BDados)
                With obterToClass

                    If Not obterCteMDFe.Item("Cd_PessoaEmitente") Is DBNull.Value Then
                        .CdPessoaEmitente = obterCteMDFe.Item("Cd_PessoaEmitente")
                    Else
                        .CdPessoaEmitente = Nothing
                    End If

                    If Not obterCteMDFe.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = obterCteMDFe.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not obterCteMDFe.Item("Cd_TipoCTe") Is DBNull.Value Then
                        .CdTipoCTe = obterCteMDFe.Item("Cd_TipoCTe")
                    Else
                        .CdTipoCTe = Nothing
                    End If

                    If Not obterCteMDFe.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = obterCteMDFe.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not obterCteMDFe.Item("No_CTe") Is DBNull.Value Then
                        .NoCTe = obterCteMDFe.Item("No_CTe")
                    Else
                        .NoCTe = Nothing
                    End If

                    If Not obterCteMDFe.Item("No_MDFe") Is DBNull.Value Then
                        .NoMDFe = obterCteMDFe.Item("No_MDFe")
                    Else
                        .NoMDFe = Nothing
                    End If

                    ' A null emission time falls back to the property type's default, just as the
                    ' other non-text columns do.
                    If Not obterCteMDFe.Item("Hr_Emissao") Is DBNull.Value Then
                        .HrEmissao = obterCteMDFe.Item("Hr_Emissao")
                    Else
                        .HrEmissao = Nothing
                    End If

                    ' Freight and cargo values fall back to the type's default, which for a
                    ' numeric type is 0.
                    If Not obterCteMDFe.Item("Vl_Frete") Is DBNull.Value Then
                        .VlFrete = obterCteMDFe.Item("Vl_Frete")
                    Else
                        .VlFrete = Nothing
                    End If

                    If Not obterCteMDFe.Item("Vl_TotalCarga") Is DBNull.Value Then
                        .VlTotalCarga = obterCteMDFe.Item("Vl_TotalCarga")
                    Else
                        .VlTotalCarga = Nothing
                    End If

                    ' The access key is text, so a null key becomes String.Empty.
                    If Not obterCteMDFe.Item("Ds_ChaveCTe") Is DBNull.Value Then
                        .DsChaveCTe = obterCteMDFe.Item("Ds_ChaveCTe")
                    Else
                        .DsChaveCTe = String.Empty
                    End If

                    ' The checksum falls back to an explicit 0.
                    If Not obterCteMDFe.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = obterCteMDFe.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' Set only after all columns have been copied.
                obterBo = obterToClass
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection, including any open the caller made on this same BDados.
            BDados.FecharConexao()
            If Not obterCteMDFe Is Nothing Then
                obterCteMDFe.Close()
            End If
        End Try
        Return obterBo
    End Function

    ''' <summary>
    ''' Consulta os CteMDFe
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Id do Conveniado</param>
    ''' <param name="NoMDFe">Número do MDFe</param>
    Friend Function _consultarCteMDFe(Optional CdPessoaUsuaria As Integer = Nothing, Optional NoMDFe As Integer = Nothing, Optional CdTipoCTe As Integer = Nothing, Optional CdPessoaEmitente As Integer = Nothing, Optional NoCTe As Integer = Nothing) As List(Of CteMDFeBO)
        ' Builds the list of links, opening and closing BDados here. Omitted filters are 0 and go
        ' to the DAL in its own key order.
        Dim CteMDFeDAL As ICteMDFeDAL = FabricaDeDados.FabricarCteMDFeDAL()
        Dim dadosCteMDFe As DbDataReader = Nothing
        Dim listCteMDFeBO As New List(Of CteMDFeBO)
        Dim obterBo As CteMDFeBO
        Try
            BDados.AbrirConexao()
            ' The permission check needs the connection opened on the previous line.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' Same DAL key order as _obter: emitter, user, type, CTe number, MDFe number.
            dadosCteMDFe = CteMDFeDAL._consultar(BDados, CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, NoCTe, NoMDFe)
            ' One CteMDFeBO per row, bound to BDados so the delete helpers can reuse the objects
            ' directly.
            While dadosCteMDFe.Read
                obterBo = New CteMDFeBO(BDados)
                With obterBo


                    ' Same column list and null rules as _obterCteMDFe.
                    If Not dadosCteMDFe.Item("Cd_PessoaEmitente") Is DBNull.Value Then
                        .CdPessoaEmitente = dadosCteMDFe.Item("Cd_PessoaEmitente")
                    Else
                        .CdPessoaEmitente = Nothing
                    End If

                    If Not dadosCteMDFe.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dadosCteMDFe.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not dadosCteMDFe.Item("Cd_TipoCTe") Is DBNull.Value Then
                        .CdTipoCTe = dadosCteMDFe.Item("Cd_TipoCTe")
                    Else
                        .CdTipoCTe = Nothing
                    End If

                    If Not dadosCteMDFe.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dadosCteMDFe.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not dadosCteMDFe.Item("No_CTe") Is DBNull.Value Then
                        .NoCTe = dadosCteMDFe.Item("No_CTe")
                    Else
                        .NoCTe = Nothing
                    End If

                    If Not dadosCteMDFe.Item("No_MDFe") Is DBNull.Value Then
                        .NoMDFe = dadosCteMDFe.Item("No_MDFe")
                    Else
                        .NoMDFe = Nothing
                    End If

                    If Not dadosCteMDFe.Item("Hr_Emissao") Is DBNull.Value Then
                        .HrEmissao = dadosCteMDFe.Item("Hr_Emissao")
                    Else
                        .HrEmissao = Nothing
                    End If

                    If Not dadosCteMDFe.Item("Vl_Frete") Is DBNull.Value Then
                        .VlFrete = dadosCteMDFe.Item("Vl_Frete")
                    Else
                        .VlFrete = Nothing
                    End If

                    If Not dadosCteMDFe.Item("Vl_TotalCarga") Is DBNull.Value Then
                        .VlTotalCarga = dadosCteMDFe.Item("Vl_TotalCarga")
                    Else
                        .VlTotalCarga = Nothing
                    End If

                    If Not dadosCteMDFe.Item("Ds_ChaveCTe") Is DBNull.Value Then
                        .DsChaveCTe = dadosCteMDFe.Item("Ds_ChaveCTe")
                    Else
                        .DsChaveCTe = String.Empty
                    End If

                    If Not dadosCteMDFe.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dadosCteMDFe.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' Added only after every column has been copied.
                listCteMDFeBO.Add(obterBo)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection before the reader, on success and on failure.
            BDados.FecharConexao()
            If Not dadosCteMDFe Is Nothing Then
                dadosCteMDFe.Close()
            End If
        End Try
        Return listCteMDFeBO
    End Function

#End Region

#Region "NfeMDFe"

    ''' <summary>
    ''' Salva ou inclui uma NfeMDFe
    ''' </summary>
    ''' <param name="NFeMDFeBO">NFeMDFeVO a ser salvo ou incluido</param>
    Public Sub SalvarNFeMDFe(NFeMDFeBO As NfeMDFeBO)
        ' Saves one NfeMDFe link inside its own new transaction.
        Try

            ' Bloco de transação, que é completada
            ' apenas se não for encontrada uma exceção do tipo Exception
            Using scope = New TransactionScope(TransactionScopeOption.RequiresNew)
                'Abre a transação
                BDados.AbrirConexao()

                ' The fresh BO returned by the helper is discarded.
                Me._salvarNFeMDFe(NFeMDFeBO)

                ' Commits only when _salvarNFeMDFe returned.
                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclui uma NfeMDFe
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Id do Conveniado</param>
    ''' <param name="NoMDFe">Numero do MDFe</param>
    ''' <param name="DsChaveNFe">Identificador da NFe</param>
    Public Sub ExcluirNFeMDFe(CdPessoaUsuaria As Integer, NoMDFe As Integer, DsChaveNFe As String)
        ' Deletes one NfeMDFe identified by user, MDFe and NFe key inside a new transaction.
        Try

            ' Bloco de transação, que é completada
            ' apenas se não for encontrada uma exceção do tipo Exception
            Using scope = New TransactionScope(TransactionScopeOption.RequiresNew)
                'Abre a transação
                BDados.AbrirConexao()

                ' Passes the keys on in this signature's order, which is the helper's order as
                ' well.
                Me._excluirNFeMDFe(CdPessoaUsuaria, NoMDFe, DsChaveNFe)

                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    Public Sub ExcluirNFeMDFe(CdPessoaUsuaria As Integer, NoMDFe As Integer)
        ' Deletes every NfeMDFe of one MDFe in one transaction, so a failure on any link undoes
        ' all of them.
        Try

            ' Bloco de transação, que é completada
            ' apenas se não for encontrada uma exceção do tipo Exception
            Using scope = New TransactionScope(TransactionScopeOption.RequiresNew)
                'Abre a transação
                BDados.AbrirConexao()

                ' The two-key helper lists the links and then deletes each one.
                Me._excluirNFeMDFe(CdPessoaUsuaria, NoMDFe)

                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Obtem uma NfeMDFe
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Id do Conveniado</param>
    ''' <param name="NoMDFe">Numero do MDFe</param>
    ''' <param name="DsChaveNFe">Identificador da NFe</param>
    Public Function ObterNFeMDFe(CdPessoaUsuaria As Integer, NoMDFe As Integer, DsChaveNFe As String) As NfeMDFeBO
        ' Opens the connection around _obterNFeMDFe, which opens and closes the same BDados again
        ' itself.
        Try
            BDados.AbrirConexao()
            ' Returns Nothing when no link matches.
            Return Me._obterNFeMDFe(CdPessoaUsuaria, NoMDFe, DsChaveNFe)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Consulta as NfeMDFe
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Id do Conveniado</param>
    ''' <param name="NoMDFe">Numero do MDFe</param>
    Public Function ConsultarNFeMDFe(CdPessoaUsuaria As Integer, NoMDFe As Integer) As List(Of NfeMDFeBO)
        ' Lists by user and MDFe only, leaving the NFe key filter at its empty default.
        Try
            BDados.AbrirConexao()
            ' The list is returned as built, which is empty when nothing matched.
            Return Me._consultarNFeMDFe(CdPessoaUsuaria, NoMDFe)


        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Copies the user, MDFe, NFe key, unloading city and NFe value into a fresh BO and saves it
    ''' without a prior _consultar. Other fields of the argument, such as Cd_CidadeIBGEDescarga, are
    ''' not copied. The fresh BO is returned.
    ''' </summary>
    Friend Function _salvarNFeMDFe(NFeMDFeBO As NfeMDFeBO) As NfeMDFeBO
        'Inclui NfeMDFe
        Dim obterToClass As New NfeMDFeBO(BDados)
        With obterToClass
            .CdPessoaUsuaria = NFeMDFeBO.CdPessoaUsuaria
            .NoMDFe = NFeMDFeBO.NoMDFe
            .DsChaveNFe = NFeMDFeBO.DsChaveNFe
            .CdCidadeDescarga = NFeMDFeBO.CdCidadeDescarga
            .VlNFe = NFeMDFeBO.VlNFe
            ' Writes through BDados, because the BO was constructed on it.
            ._salvar()

        End With

        Return obterToClass
    End Function

    ''' <summary>
    ''' Loads the link by its three keys and then deletes it.
    ''' </summary>
    Friend Sub _excluirNFeMDFe(CdPessoaUsuaria As Integer, NoMDFe As Integer, DsChaveNFe As String)
        'Exclui NfeMDFe
        Dim obterToClass As New NfeMDFeBO(BDados)
        With obterToClass
            .CdPessoaUsuaria = CdPessoaUsuaria
            .NoMDFe = NoMDFe
            .DsChaveNFe = DsChaveNFe
            ' Runs after all three keys are set, so the lookup targets exactly one link.
            ._consultar()
            ._excluir()
        End With
    End Sub

    ''' <summary>
    ''' Deletes every NFe link of the MDFe, looking up and deleting each listed item in turn.
    ''' </summary>
    Friend Sub _excluirNFeMDFe(CdPessoaUsuaria As Integer, NoMDFe As Integer)
        'Consulta as NFe do MDFe
        Dim NFeMDFeList As List(Of NfeMDFeBO)
        ' The query opens and closes BDados and runs the Consultar check before any deletion.
        NFeMDFeList = Me._consultarNFeMDFe(CdPessoaUsuaria, NoMDFe)

        For Each NFeMDFeBO As NfeMDFeBO In NFeMDFeList
            With NFeMDFeBO
                .DefinirBDados(BDados)
                ._consultar()
                ._excluir()
            End With
        Next
    End Sub

    ''' <summary>
    ''' Private single-row lookup that opens and closes BDados itself.
    ''' </summary>
    Private Function _obterNFeMDFe(CdPessoaUsuaria As Integer, NoMDFe As Integer, DsChaveNFe As String) As NfeMDFeBO
        ' Throws only when both Integer keys are 0 and the key string equals String.Empty. Under
        ' VB string comparison a Nothing key counts as equal too. For example, (0, 0, some key)
        ' reaches the DAL.
        If CdPessoaUsuaria = Nothing And DsChaveNFe = String.Empty And NoMDFe = Nothing Then
            Throw New Exception("Erro na consulta da NfeMDFe, não foi informado o código para pesquisa")
        End If
        Dim NfeMDFeDAL As INfeMDFeDAL = FabricaDeDados.FabricarNfeMDFeDAL()
        Dim obterNfeMDFe As DbDataReader
        Dim obterBo As NfeMDFeBO = Nothing
        Dim obterToClass As NfeMDFeBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' The DAL takes CdPessoaUsuaria, then the NFe key, then NoMDFe. This differs from this
            ' method's order, with the string placed in the middle.
            obterNfeMDFe = NfeMDFeDAL._obter(BDados, CdPessoaUsuaria, DsChaveNFe, NoMDFe)
            ' Only the first row is mapped.
            If obterNfeMDFe.Read Then
                obterToClass = New NfeMDFeBO(BDados)
                With obterToClass

                    If Not obterNfeMDFe.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = obterNfeMDFe.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not obterNfeMDFe.Item("Ds_ChaveNFe") Is DBNull.Value Then
                        .DsChaveNFe = obterNfeMDFe.Item("Ds_ChaveNFe")
                    Else
                        .DsChaveNFe = String.Empty
                    End If

                    If Not obterNfeMDFe.Item("No_MDFe") Is DBNull.Value Then
                        .NoMDFe = obterNfeMDFe.Item("No_MDFe")
                    Else
                        .NoMDFe = Nothing
                    End If

                    ' A null NFe value falls back to the property type's default.
                    If Not obterNfeMDFe.Item("Vl_NFe") Is DBNull.Value Then
                        .VlNFe = obterNfeMDFe.Item("Vl_NFe")
                    Else
                        .VlNFe = Nothing
                    End If

                    ' The unloading city code and its IBGE code are read independently, so either
                    ' can be null while the other is set.
                    If Not obterNfeMDFe.Item("Cd_CidadeDescarga") Is DBNull.Value Then
                        .CdCidadeDescarga = obterNfeMDFe.Item("Cd_CidadeDescarga")
                    Else
                        .CdCidadeDescarga = Nothing
                    End If

                    If Not obterNfeMDFe.Item("Cd_CidadeIBGEDescarga") Is DBNull.Value Then
                        .CdCidadeIBGEDescarga = obterNfeMDFe.Item("Cd_CidadeIBGEDescarga")
                    Else
                        .CdCidadeIBGEDescarga = Nothing
                    End If

                    ' A null city name becomes String.Empty.
                    If Not obterNfeMDFe.Item("Nm_CidadeDescarga") Is DBNull.Value Then
                        .NmCidadeDescarga = obterNfeMDFe.Item("Nm_CidadeDescarga")
                    Else
                        .NmCidadeDescarga = String.Empty
                    End If

                    If Not obterNfeMDFe.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = obterNfeMDFe.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' Set only after every column has been copied.
                obterBo = obterToClass
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection whether or not a row was found.
            BDados.FecharConexao()
            If Not obterNfeMDFe Is Nothing Then
                obterNfeMDFe.Close()
            End If
        End Try
        Return obterBo
    End Function

    ''' <summary>
    ''' Lists NFe links with the given filters, opening and closing BDados here. Omitted integers
    ''' are 0, and the key string defaults to an empty string.
    ''' </summary>
    Friend Function _consultarNFeMDFe(Optional CdPessoaUsuaria As Integer = Nothing, Optional NoMDFe As Integer = Nothing, Optional DsChaveNFe As String = "") As List(Of NfeMDFeBO)
        Dim NfeMDFeDAL As INfeMDFeDAL = FabricaDeDados.FabricarNfeMDFeDAL()
        Dim dadosNfeMDFe As DbDataReader = Nothing
        Dim listNfeMDFeBO As New List(Of NfeMDFeBO)
        Dim obterBo As NfeMDFeBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' Same DAL argument order as _obter: user, NFe key, MDFe number.
            dadosNfeMDFe = NfeMDFeDAL._consultar(BDados, CdPessoaUsuaria, DsChaveNFe, NoMDFe)
            ' Each row becomes an NfeMDFeBO bound to BDados.
            While dadosNfeMDFe.Read
                obterBo = New NfeMDFeBO(BDados)
                With obterBo

                    ' Same column list and null rules as _obterNFeMDFe.
                    If Not dadosNfeMDFe.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dadosNfeMDFe.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not dadosNfeMDFe.Item("Ds_ChaveNFe") Is DBNull.Value Then
                        .DsChaveNFe = dadosNfeMDFe.Item("Ds_ChaveNFe")
                    Else
                        .DsChaveNFe = String.Empty
                    End If

                    If Not dadosNfeMDFe.Item("No_MDFe") Is DBNull.Value Then
                        .NoMDFe = dadosNfeMDFe.Item("No_MDFe")
                    Else
                        .NoMDFe = Nothing
                    End If

                    If Not dadosNfeMDFe.Item("Vl_NFe") Is DBNull.Value Then
                        .VlNFe = dadosNfeMDFe.Item("Vl_NFe")
                    Else
                        .VlNFe = Nothing
                    End If

                    If Not dadosNfeMDFe.Item("Cd_CidadeDescarga") Is DBNull.Value Then
                        .CdCidadeDescarga = dadosNfeMDFe.Item("Cd_CidadeDescarga")
                    Else
                        .CdCidadeDescarga = Nothing
                    End If

                    If Not dadosNfeMDFe.Item("Cd_CidadeIBGEDescarga") Is DBNull.Value Then
                        .CdCidadeIBGEDescarga = dadosNfeMDFe.Item("Cd_CidadeIBGEDescarga")
                    Else
                        .CdCidadeIBGEDescarga = Nothing
                    End If

                    If Not dadosNfeMDFe.Item("Nm_CidadeDescarga") Is DBNull.Value Then
                        .NmCidadeDescarga = dadosNfeMDFe.Item("Nm_CidadeDescarga")
                    Else
                        .NmCidadeDescarga = String.Empty
                    End If

                    If Not dadosNfeMDFe.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dadosNfeMDFe.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' Added only after every column has been copied.
                listNfeMDFeBO.Add(obterBo)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection on every path.
            BDados.FecharConexao()
            If Not dadosNfeMDFe Is Nothing Then
                dadosNfeMDFe.Close()
            End If
        End Try
        Return listNfeMDFeBO
    End Function

#End Region

#Region "LacresMDFe"

    ''' <summary>
    ''' Salva ou Inclui um LacresMDFe
    ''' </summary>
    ''' <param name="LacresMDFeBO">LacresMDFeVO que será salvo ou incluido</param>
    Public Sub SalvarLacresMDFe(LacresMDFeBO As LacresMDFeBO)
        ' Saves one lacre inside its own new transaction.
        Try

            ' Bloco de transação, que é completada
            ' apenas se não for encontrada uma exceção do tipo Exception
            Using scope = New TransactionScope(TransactionScopeOption.RequiresNew)
                'Abre a transação
                BDados.AbrirConexao()

                ' The fresh BO returned by the helper is discarded, and the caller's object is not
                ' updated.
                Me._salvarLacresMDFe(LacresMDFeBO)

                ' Commits only if _salvarLacresMDFe returned.
                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    Public Sub ExcluirLacresMDFe(CdPessoaUsuaria As Integer, NoMDFe As Integer, DsLacreMDFe As String)
        ' Deletes one lacre identified by user, MDFe and lacre text inside a new transaction.
        Try

            ' Bloco de transação, que é completada
            ' apenas se não for encontrada uma exceção do tipo Exception
            Using scope = New TransactionScope(TransactionScopeOption.RequiresNew)
                'Abre a transação
                BDados.AbrirConexao()

                ' Keys are passed on in this signature's order, which is the helper's order.
                Me._excluirLacresMDFe(CdPessoaUsuaria, NoMDFe, DsLacreMDFe)

                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    Public Sub ExcluirLacresMDFe(CdPessoaUsuaria As Integer, NoMDFe As Integer)
        ' Deletes every lacre of one MDFe in one transaction, so all of the deletions commit or
        ' roll back together.
        Try

            ' Bloco de transação, que é completada
            ' apenas se não for encontrada uma exceção do tipo Exception
            Using scope = New TransactionScope(TransactionScopeOption.RequiresNew)
                'Abre a transação
                BDados.AbrirConexao()

                ' The two-key helper lists the lacres and then deletes each one.
                Me._excluirLacresMDFe(CdPessoaUsuaria, NoMDFe)

                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Opens the connection around _obterLacresMDFe, which opens and closes the same BDados itself.
    ''' The ByRef keys are never written.
    ''' </summary>
    Public Function ObterLacresMDFe(ByRef CdPessoaUsuaria As Integer, ByRef NoMDFe As Integer, ByRef DsLacreMDFe As String) As LacresMDFeBO
        Try
            BDados.AbrirConexao()
            ' Returns the first matching lacre, or Nothing.
            Return Me._obterLacresMDFe(CdPessoaUsuaria, NoMDFe, DsLacreMDFe)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Omitted integer filters are 0, and the lacre filter defaults to an empty string.
    ''' </summary>
    Public Function ConsultarLacresMDFe(Optional CdPessoaUsuaria As Integer = Nothing, Optional NoMDFe As Integer = Nothing, Optional DsLacreMDFe As String = "") As List(Of LacresMDFeBO)
        Try
            BDados.AbrirConexao()
            ' Returns the helper's list, which is empty when nothing matched.
            Return Me._consultarLacresMDFe(CdPessoaUsuaria, NoMDFe, DsLacreMDFe)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Reloads every lacre of the MDFe and saves each one back as loaded. Only the two lookup keys
    ''' come from the caller.
    ''' </summary>
    Friend Sub _salvarLacresMDFe(ByVal CdPessoaUsuaria As Integer, ByVal NoMDFe As Integer)
        'Consulta os lacres do MDFe
        Dim LacresMDFeList As List(Of LacresMDFeBO)
        ' This query opens and closes BDados itself before the saves start.
        LacresMDFeList = Me._consultarLacresMDFe(CdPessoaUsuaria, NoMDFe)

        For Each LacresMDFeBO As LacresMDFeBO In LacresMDFeList
            With LacresMDFeBO
                ' Binds each loaded BO again to the same BDados it was built on.
                .DefinirBDados(BDados)
                ._salvar()
            End With
        Next
    End Sub

    ''' <summary>
    ''' Saves one lacre through a fresh BO. The three key fields are copied, _consultar runs on that
    ''' key, and the result is saved. No other field of the argument is copied, and the fresh BO is
    ''' returned.
    ''' </summary>
    Friend Function _salvarLacresMDFe(ByVal LacresMDFeBO As LacresMDFeBO) As LacresMDFeBO
        'Salva um lacre do MDFe
        Dim obterToClass As New LacresMDFeBO(BDados)
        With obterToClass
            .CdPessoaUsuaria = LacresMDFeBO.CdPessoaUsuaria
            .NoMDFe = LacresMDFeBO.NoMDFe
            .DsLacreMDFe = LacresMDFeBO.DsLacreMDFe
            ' Runs after all three keys are set, so the lookup targets exactly this lacre before
            ' _salvar.
            ._consultar()
            ' Writes through BDados, because the BO was constructed on it.
            ._salvar()

        End With

        Return obterToClass

    End Function

    ''' <summary>
    ''' Loads the lacre by its three keys and then deletes it.
    ''' </summary>
    Friend Sub _excluirLacresMDFe(ByVal CdPessoaUsuaria As Integer, ByVal NoMDFe As Integer, ByVal DsLacreMDFe As String)
        Dim obterToClass As New LacresMDFeBO(BDados)
        With obterToClass
            .CdPessoaUsuaria = CdPessoaUsuaria
            .NoMDFe = NoMDFe
            .DsLacreMDFe = DsLacreMDFe
            ._consultar()
            ._excluir()

        End With

    End Sub

    ''' <summary>
    ''' Deletes every lacre of the MDFe. The list comes from _consultarLacresMDFe with the lacre
    ''' filter left empty, and each entry is looked up again before _excluir.
    ''' </summary>
    Friend Sub _excluirLacresMDFe(ByVal CdPessoaUsuaria As Integer, ByVal NoMDFe As Integer)
        'Consulta os lacres do MDFe
        Dim LacresMDFeList As List(Of LacresMDFeBO)
        ' This query runs the Consultar check and opens and closes BDados before any deletion.
        LacresMDFeList = Me._consultarLacresMDFe(CdPessoaUsuaria, NoMDFe)

        For Each LacresMDFeBO As LacresMDFeBO In LacresMDFeList
            With LacresMDFeBO
                .DefinirBDados(BDados)
                ._consultar()
                ._excluir()
            End With
        Next

    End Sub


    ''' <param name="DsLacreMDFe">Número do Lacre</param>
    Public Function _obterLacresMDFe(ByVal CdPessoaUsuaria As Integer, ByVal NoMDFe As Integer, ByVal DsLacreMDFe As String) As LacresMDFeBO
        ' Throws only when both Integer keys are 0 and the lacre text equals String.Empty. For
        ' example, (0, 7, "") still reaches the DAL.
        If CdPessoaUsuaria = Nothing And DsLacreMDFe = String.Empty And NoMDFe = Nothing Then
            Throw New Exception("Erro na consulta da LacresMDFe, não foi informado o código para pesquisa")
        End If
        Dim LacresMDFeDAL As ILacresMDFeDAL = FabricaDeDados.FabricarLacresMDFeDAL()
        Dim obterLacresMDFe As DbDataReader
        Dim obterBo As LacresMDFeBO = Nothing
        Dim obterToClass As LacresMDFeBO
        Try
            ' Opened here even when a public wrapper has already opened the same BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' The DAL takes the user, then the lacre text, then NoMDFe, which differs from this
            ' method's parameter order.
            obterLacresMDFe = LacresMDFeDAL._obter(BDados, CdPessoaUsuaria, DsLacreMDFe, NoMDFe)
            ' Only the first row is mapped.
            If obterLacresMDFe.Read Then
                obterToClass = New LacresMDFeBO(BDados)
                With obterToClass

                    If Not obterLacresMDFe.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = obterLacresMDFe.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    ' A null lacre text becomes String.Empty.
                    If Not obterLacresMDFe.Item("Ds_LacreMDFe") Is DBNull.Value Then
                        .DsLacreMDFe = obterLacresMDFe.Item("Ds_LacreMDFe")
                    Else
                        .DsLacreMDFe = String.Empty
                    End If

                    ' A null sync flag becomes the property type's default.
                    If Not obterLacresMDFe.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = obterLacresMDFe.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not obterLacresMDFe.Item("No_MDFe") Is DBNull.Value Then
                        .NoMDFe = obterLacresMDFe.Item("No_MDFe")
                    Else
                        .NoMDFe = Nothing
                    End If

                    ' The checksum falls back to an explicit 0.
                    If Not obterLacresMDFe.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = obterLacresMDFe.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' Set only after every column has been copied.
                obterBo = obterToClass
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection and then the reader, when one was obtained.
            BDados.FecharConexao()
            If Not obterLacresMDFe Is Nothing Then
                obterLacresMDFe.Close()
            End If
        End Try
        Return obterBo
    End Function

    ''' <summary>
    ''' Public despite the underscore. It lists the lacres matching the filters and opens and closes
    ''' BDados itself, which the list-based save and delete helpers rely on.
    ''' </summary>
    Public Function _consultarLacresMDFe(Optional CdPessoaUsuaria As Integer = Nothing, Optional NoMDFe As Integer = Nothing, Optional DsLacreMDFe As String = "") As List(Of LacresMDFeBO)
        Dim LacresMDFeDAL As ILacresMDFeDAL = FabricaDeDados.FabricarLacresMDFeDAL()
        Dim dadosLacresMDFe As DbDataReader = Nothing
        Dim listLacresMDFeBO As New List(Of LacresMDFeBO)
        Dim obterBo As LacresMDFeBO
        Try
            BDados.AbrirConexao()
            ' The permission check needs the connection opened on the previous line.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' Same DAL argument order as _obter: user, lacre text, MDFe number.
            dadosLacresMDFe = LacresMDFeDAL._consultar(BDados, CdPessoaUsuaria, DsLacreMDFe, NoMDFe)
            ' Each row becomes a LacresMDFeBO bound to BDados, ready for the helpers to save or
            ' delete directly.
            While dadosLacresMDFe.Read
                obterBo = New LacresMDFeBO(BDados)
                With obterBo


                    ' Same column list and null rules as _obterLacresMDFe.
                    If Not dadosLacresMDFe.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dadosLacresMDFe.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not dadosLacresMDFe.Item("Ds_LacreMDFe") Is DBNull.Value Then
                        .DsLacreMDFe = dadosLacresMDFe.Item("Ds_LacreMDFe")
                    Else
                        .DsLacreMDFe = String.Empty
                    End If

                    If Not dadosLacresMDFe.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dadosLacresMDFe.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not dadosLacresMDFe.Item("No_MDFe") Is DBNull.Value Then
                        .NoMDFe = dadosLacresMDFe.Item("No_MDFe")
                    Else
                        .NoMDFe = Nothing
                    End If

                    If Not dadosLacresMDFe.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dadosLacresMDFe.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' Added only after every column has been copied.
                listLacresMDFeBO.Add(obterBo)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection on every path, including any open made by a caller on this
            ' same BDados.
            BDados.FecharConexao()
            If Not dadosLacresMDFe Is Nothing Then
                dadosLacresMDFe.Close()
            End If
        End Try
        ' Returns the list, which is empty when no lacre matched.
        Return listLacresMDFeBO
    End Function

#End Region

End Class
