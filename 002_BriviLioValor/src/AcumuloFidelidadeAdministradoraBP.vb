' Reads and writes loyalty accumulation records through a data-access object from FabricaDeDados,
' and maps each result row into an AcumuloFidelidadeAdministradoraBO. Public methods open the
' shared BancoDeDados, check the operation name in _acessoPermitido, then either read through the
' DAL or hand the work to the BO's own _salvar, _incluir, _alterar or _excluir after binding it
' with DefinirBDados. The Friend _consultar and _obter variants skip opening and closing, so a
' caller that already holds the connection open can use them. Multi-record writes run inside a new
' TransactionScope. The fuel-supply and outgoing-note flows look up an existing link record,
' create or update the accumulation, and then save the link, all in one scope.
Imports BriviLio.Valor.Comum
Imports Newtonsoft.Json
Imports System.Transactions
Imports System.Data.Common

''' <summary>
''' An instance is bound to one BancoDeDados for its whole life, and each public method calls
''' FecharConexao on it in a Finally block, so the connection is closed again when any of them
''' returns or throws.
''' </summary>
Public Class AcumuloFidelidadeAdministradoraBP
    ''' <summary>
    ''' Set only in the constructors and never reassigned afterwards. Every DAL call, every BO
    ''' created here and every DefinirBDados call receives this same instance.
    ''' </summary>
    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Read only by _acessoPermitido, which passes it to Contexto._obterUsuario together with
    ''' BDados.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Throws on purpose, so the class cannot be created without a system module. Callers must use
    ''' the module constructor or the Friend constructor that takes a BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe AcumuloFidelidadeAdministradoraBP sem informar o módulo do Sistema")
    End Sub


    ''' <summary>
    ''' Each listed module builds its own BancoDeDados for that module, with an empty second
    ''' argument. A ModuloSistema value not covered by the Select Case leaves _BDados as Nothing,
    ''' and the first AbrirConexao on it then fails with a null reference.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.ValorPosSitef
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorPosSitef, "")
            Case Comum.Enumerador.ModuloSistema.POSTO
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.POSTO, "")
            Case Comum.Enumerador.ModuloSistema.LOJA
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.LOJA, "")
            Case Comum.Enumerador.ModuloSistema.RESTAURANTE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.RESTAURANTE, "")
            Case Comum.Enumerador.ModuloSistema.FROTA
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FROTA, "")
            Case Comum.Enumerador.ModuloSistema.BEAUTY
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BEAUTY, "")
            Case Comum.Enumerador.ModuloSistema.AUTO_ATENDIMENTO
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.AUTO_ATENDIMENTO, "")
            Case Comum.Enumerador.ModuloSistema.REVENDA
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.REVENDA, "")
            Case Comum.Enumerador.ModuloSistema.LOCACAO
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.LOCACAO, "")
            Case Comum.Enumerador.ModuloSistema.LAVA_RAPIDO
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.LAVA_RAPIDO, "")
            Case Comum.Enumerador.ModuloSistema.FILIAL
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FILIAL, "")
        End Select
        ' Only the reference is stored. The ByRef modifier on the parameter is never used to write
        ' back to the caller.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Lets other code in the same assembly build this object around a BancoDeDados it already
    ''' owns, so both objects work through the same instance instead of a new one per module.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#Region "Eventos"
    Public Event AndamentoAcumuloFidelidadeAdministradora(ByVal DsAndamento As String)
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Every filter defaults to 0, an empty string or midnight of the default date, and these
    ''' values go to the DAL unchanged. The DAL decides which of them count as "no filter". The
    ''' result is an empty list when no row matches, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, _
                              Optional ByVal CdProgramaFidelidadeAdministradora As Integer = 0, _
                              Optional ByVal CdAcumuloFidelidadeAdministradora As Integer = 0, _
                              Optional ByVal DsCPFCliente As String = "", _
                              Optional ByVal CdTipoNF As Integer = 0, _
                              Optional ByVal NoNota As Integer = 0, _
                              Optional ByVal NoAndamento As Integer = 0, _
                              Optional ByVal DsIdentificacaoVenda As String = "", _
                              Optional ByVal DtInicial As Date = #12:00:00 AM#, _
                              Optional ByVal DtFinal As Date = #12:00:00 AM#) As List(Of AcumuloFidelidadeAdministradoraBO)
        ' A new DAL object is taken from the factory on each call, so no reader or DAL state is
        ' carried between calls.
        Dim _dalAcumuloFidelidadeAdministradora As IAcumuloFidelidadeAdministradoraDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraDAL()
        Dim dtrAcumuloFidelidadeAdministradora As DbDataReader = Nothing
        Dim lstAcumuloFidelidadeAdministradoraBO As New List(Of AcumuloFidelidadeAdministradoraBO)()

        Try

            ' The connection is opened before the access check because _acessoPermitido loads the
            ' user through BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            ' All ten filters are passed in the same positional order as the DAL's _consultar
            ' signature. Reordering the parameters here would silently swap filters of the same
            ' type.
            dtrAcumuloFidelidadeAdministradora = _dalAcumuloFidelidadeAdministradora._consultar(BDados, CdPessoaUsuaria, CdProgramaFidelidadeAdministradora, CdAcumuloFidelidadeAdministradora, DsCPFCliente, CdTipoNF, NoNota, NoAndamento, DsIdentificacaoVenda, DtInicial, DtFinal)

            ' Each row becomes a new BO bound to this BDados, so the returned objects can later be
            ' saved through the same instance.
            While dtrAcumuloFidelidadeAdministradora.Read()
                Dim AcumuloFidelidadeAdministradoraBO As New AcumuloFidelidadeAdministradoraBO(BDados)
                With AcumuloFidelidadeAdministradoraBO
                    ' DBNull handling for every column follows one rule: numeric codes and values
                    ' become 0, text becomes String.Empty, dates become Date.MinValue and flags
                    ' become False. The non-null branch returns an Object, which is converted to
                    ' the property's type when it is assigned.
                    .CdAcumuloFidelidadeAdministradora = If(dtrAcumuloFidelidadeAdministradora("Cd_AcumuloFidelidadeAdministradora") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("Cd_AcumuloFidelidadeAdministradora"))
                    .CdPessoaUsuaria = If(dtrAcumuloFidelidadeAdministradora("Cd_PessoaUsuaria") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("Cd_PessoaUsuaria"))
                    .CdProgramaFidelidadeAdministradora = If(dtrAcumuloFidelidadeAdministradora("Cd_ProgramaFidelidadeAdministradora") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("Cd_ProgramaFidelidadeAdministradora"))
                    .DsCPFCliente = If(dtrAcumuloFidelidadeAdministradora("Ds_CPFCliente") Is DBNull.Value, String.Empty, dtrAcumuloFidelidadeAdministradora("Ds_CPFCliente"))
                    .DsIdentificacaoVenda = If(dtrAcumuloFidelidadeAdministradora("Ds_IdentificacaoVenda") Is DBNull.Value, String.Empty, dtrAcumuloFidelidadeAdministradora("Ds_IdentificacaoVenda"))
                    .DtAcumuloFidelidadeAdministradora = If(dtrAcumuloFidelidadeAdministradora("Dt_AcumuloFidelidadeAdministradora") Is DBNull.Value, Date.MinValue, dtrAcumuloFidelidadeAdministradora("Dt_AcumuloFidelidadeAdministradora"))
                    .DtFechamento = If(dtrAcumuloFidelidadeAdministradora("Dt_Fechamento") Is DBNull.Value, Date.MinValue, dtrAcumuloFidelidadeAdministradora("Dt_Fechamento"))
                    .DtVencimento = If(dtrAcumuloFidelidadeAdministradora("Dt_Vencimento") Is DBNull.Value, Date.MinValue, dtrAcumuloFidelidadeAdministradora("Dt_Vencimento"))
                    .IcFechada = If(dtrAcumuloFidelidadeAdministradora("Ic_Fechada") Is DBNull.Value, False, dtrAcumuloFidelidadeAdministradora("Ic_Fechada"))
                    .IcSincronizado = If(dtrAcumuloFidelidadeAdministradora("Ic_Sincronizado") Is DBNull.Value, False, dtrAcumuloFidelidadeAdministradora("Ic_Sincronizado"))
                    .NoAndamento = If(dtrAcumuloFidelidadeAdministradora("No_Andamento") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("No_Andamento"))
                    ' This is the only column whose null maps to -1 rather than 0, so a missing
                    ' value stays distinct from a stored 0.
                    .NoBDFezAtualizacao = If(dtrAcumuloFidelidadeAdministradora("No_BDFezAtualizacao") Is DBNull.Value, -1, dtrAcumuloFidelidadeAdministradora("No_BDFezAtualizacao"))
                    .NoContasAPagar = If(dtrAcumuloFidelidadeAdministradora("No_ContasAPagar") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("No_ContasAPagar"))
                    .VlCompra = If(dtrAcumuloFidelidadeAdministradora("Vl_Compra") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("Vl_Compra"))
                    .VlCustoAcumuloFidelidadeAdministradora = If(dtrAcumuloFidelidadeAdministradora("Vl_CustoAcumuloFidelidadeAdministradora") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("Vl_CustoAcumuloFidelidadeAdministradora"))
                    .NmUsuario = If(dtrAcumuloFidelidadeAdministradora("Nm_Usuario") Is DBNull.Value, String.Empty, dtrAcumuloFidelidadeAdministradora("Nm_Usuario"))
                    .DsAndamento = If(dtrAcumuloFidelidadeAdministradora("Ds_Andamento") Is DBNull.Value, String.Empty, dtrAcumuloFidelidadeAdministradora("Ds_Andamento"))
                    .CdTipoNF = If(dtrAcumuloFidelidadeAdministradora("Cd_TipoNF") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("Cd_TipoNF"))
                    .NoNota = If(dtrAcumuloFidelidadeAdministradora("No_Nota") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("No_Nota"))
                    .DsJson = If(dtrAcumuloFidelidadeAdministradora("Ds_Json") Is DBNull.Value, String.Empty, dtrAcumuloFidelidadeAdministradora("Ds_Json"))
                    .NoCheckSum = If(dtrAcumuloFidelidadeAdministradora("No_CheckSum") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("No_CheckSum"))
                End With

                lstAcumuloFidelidadeAdministradoraBO.Add(AcumuloFidelidadeAdministradoraBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure. The Nothing check covers a failure, such as the
            ' access check throwing, that happens before the DAL returned a reader.
            BDados.FecharConexao()
            If Not dtrAcumuloFidelidadeAdministradora Is Nothing Then dtrAcumuloFidelidadeAdministradora.Close()
        End Try

        ' Returned outside the Try, so a caller only sees the list when no exception was raised.
        Return lstAcumuloFidelidadeAdministradoraBO
    End Function

    ''' <summary>
    ''' At least one of the two codes must be non-zero. For example, (0, 5) passes and searches by
    ''' person only, while (0, 0) throws before any connection is opened.
    ''' </summary>
    Public Function Obter(ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer) As AcumuloFidelidadeAdministradoraBO
        If CdAcumuloFidelidadeAdministradora = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da AcumuloFidelidadeAdministradora, não foi informado o código para pesquisa")
        End If

        Dim _dalAcumuloFidelidadeAdministradora As IAcumuloFidelidadeAdministradoraDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraDAL()
        Dim dtrAcumuloFidelidadeAdministradora As DbDataReader = Nothing
        Dim AcumuloFidelidadeAdministradoraBO As AcumuloFidelidadeAdministradoraBO = Nothing

        Try


            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dtrAcumuloFidelidadeAdministradora = _dalAcumuloFidelidadeAdministradora._obter(BDados, CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria)

            ' Only the first row is read. Any further rows from the DAL are ignored, and with no
            ' rows the method returns Nothing instead of an empty object.
            If dtrAcumuloFidelidadeAdministradora.Read() Then
                AcumuloFidelidadeAdministradoraBO = New AcumuloFidelidadeAdministradoraBO(BDados)

                With AcumuloFidelidadeAdministradoraBO
                    .CdAcumuloFidelidadeAdministradora = If(dtrAcumuloFidelidadeAdministradora("Cd_AcumuloFidelidadeAdministradora") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("Cd_AcumuloFidelidadeAdministradora"))
                    .CdPessoaUsuaria = If(dtrAcumuloFidelidadeAdministradora("Cd_PessoaUsuaria") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("Cd_PessoaUsuaria"))
                    .CdProgramaFidelidadeAdministradora = If(dtrAcumuloFidelidadeAdministradora("Cd_ProgramaFidelidadeAdministradora") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("Cd_ProgramaFidelidadeAdministradora"))
                    .DsCPFCliente = If(dtrAcumuloFidelidadeAdministradora("Ds_CPFCliente") Is DBNull.Value, String.Empty, dtrAcumuloFidelidadeAdministradora("Ds_CPFCliente"))
                    .DsIdentificacaoVenda = If(dtrAcumuloFidelidadeAdministradora("Ds_IdentificacaoVenda") Is DBNull.Value, String.Empty, dtrAcumuloFidelidadeAdministradora("Ds_IdentificacaoVenda"))
                    .DtAcumuloFidelidadeAdministradora = If(dtrAcumuloFidelidadeAdministradora("Dt_AcumuloFidelidadeAdministradora") Is DBNull.Value, Date.MinValue, dtrAcumuloFidelidadeAdministradora("Dt_AcumuloFidelidadeAdministradora"))
                    .DtFechamento = If(dtrAcumuloFidelidadeAdministradora("Dt_Fechamento") Is DBNull.Value, Date.MinValue, dtrAcumuloFidelidadeAdministradora("Dt_Fechamento"))
                    .DtVencimento = If(dtrAcumuloFidelidadeAdministradora("Dt_Vencimento") Is DBNull.Value, Date.MinValue, dtrAcumuloFidelidadeAdministradora("Dt_Vencimento"))
                    .IcFechada = If(dtrAcumuloFidelidadeAdministradora("Ic_Fechada") Is DBNull.Value, False, dtrAcumuloFidelidadeAdministradora("Ic_Fechada"))
                    .IcSincronizado = If(dtrAcumuloFidelidadeAdministradora("Ic_Sincronizado") Is DBNull.Value, False, dtrAcumuloFidelidadeAdministradora("Ic_Sincronizado"))
                    .NoAndamento = If(dtrAcumuloFidelidadeAdministradora("No_Andamento") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("No_Andamento"))
                    .NoBDFezAtualizacao = If(dtrAcumuloFidelidadeAdministradora("No_BDFezAtualizacao") Is DBNull.Value, -1, dtrAcumuloFidelidadeAdministradora("No_BDFezAtualizacao"))
                    .NoContasAPagar = If(dtrAcumuloFidelidadeAdministradora("No_ContasAPagar") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("No_ContasAPagar"))
                    .VlCompra = If(dtrAcumuloFidelidadeAdministradora("Vl_Compra") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("Vl_Compra"))
                    .VlCustoAcumuloFidelidadeAdministradora = If(dtrAcumuloFidelidadeAdministradora("Vl_CustoAcumuloFidelidadeAdministradora") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("Vl_CustoAcumuloFidelidadeAdministradora"))
                    .NmUsuario = If(dtrAcumuloFidelidadeAdministradora("Nm_Usuario") Is DBNull.Value, String.Empty, dtrAcumuloFidelidadeAdministradora("Nm_Usuario"))
                    .DsAndamento = If(dtrAcumuloFidelidadeAdministradora("Ds_Andamento") Is DBNull.Value, String.Empty, dtrAcumuloFidelidadeAdministradora("Ds_Andamento"))
                    .CdTipoNF = If(dtrAcumuloFidelidadeAdministradora("Cd_TipoNF") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("Cd_TipoNF"))
                    .NoNota = If(dtrAcumuloFidelidadeAdministradora("No_Nota") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("No_Nota"))
                    .DsJson = If(dtrAcumuloFidelidadeAdministradora("Ds_Json") Is DBNull.Value, String.Empty, dtrAcumuloFidelidadeAdministradora("Ds_Json"))
                    .NoCheckSum = If(dtrAcumuloFidelidadeAdministradora("No_CheckSum") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("No_CheckSum"))
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not dtrAcumuloFidelidadeAdministradora Is Nothing Then dtrAcumuloFidelidadeAdministradora.Close()
        End Try

        ' Nothing signals "not found". Callers have to test for it before reading properties.
        Return AcumuloFidelidadeAdministradoraBO
    End Function

    ''' <summary>
    ''' Same query and mapping as Consultar, but it neither opens nor closes BDados. The caller must
    ''' already have the connection open, and it stays open afterwards. Only the reader is closed
    ''' here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, _
                               Optional ByVal CdProgramaFidelidadeAdministradora As Integer = 0, _
                               Optional ByVal CdAcumuloFidelidadeAdministradora As Integer = 0,
                               Optional ByVal DsCPFCliente As String = "", _
                               Optional ByVal CdTipoNF As Integer = 0, _
                               Optional ByVal NoNota As Integer = 0, _
                               Optional ByVal NoAndamento As Integer = 0, _
                               Optional ByVal DsIdentificacaoVenda As String = "", _
                               Optional ByVal DtInicial As Date = #12:00:00 AM#, _
                               Optional ByVal DtFinal As Date = #12:00:00 AM#) As List(Of AcumuloFidelidadeAdministradoraBO)
        Dim _dalAcumuloFidelidadeAdministradora As IAcumuloFidelidadeAdministradoraDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraDAL()
        Dim dtrAcumuloFidelidadeAdministradora As DbDataReader = Nothing
        Dim lstAcumuloFidelidadeAdministradoraBO As New List(Of AcumuloFidelidadeAdministradoraBO)()

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Uses the same BDados the caller opened, so within a caller's TransactionScope the
            ' read runs on that caller's connection.
            dtrAcumuloFidelidadeAdministradora = _dalAcumuloFidelidadeAdministradora._consultar(BDados, CdPessoaUsuaria, CdProgramaFidelidadeAdministradora, CdAcumuloFidelidadeAdministradora, DsCPFCliente, CdTipoNF, NoNota, NoAndamento, DsIdentificacaoVenda, DtInicial, DtFinal)

            While dtrAcumuloFidelidadeAdministradora.Read()
                Dim AcumuloFidelidadeAdministradoraBO As New AcumuloFidelidadeAdministradoraBO(BDados)
                With AcumuloFidelidadeAdministradoraBO
                    .CdAcumuloFidelidadeAdministradora = If(dtrAcumuloFidelidadeAdministradora("Cd_AcumuloFidelidadeAdministradora") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("Cd_AcumuloFidelidadeAdministradora"))
                    .CdPessoaUsuaria = If(dtrAcumuloFidelidadeAdministradora("Cd_PessoaUsuaria") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("Cd_PessoaUsuaria"))
                    .CdProgramaFidelidadeAdministradora = If(dtrAcumuloFidelidadeAdministradora("Cd_ProgramaFidelidadeAdministradora") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("Cd_ProgramaFidelidadeAdministradora"))
                    .DsCPFCliente = If(dtrAcumuloFidelidadeAdministradora("Ds_CPFCliente") Is DBNull.Value, String.Empty, dtrAcumuloFidelidadeAdministradora("Ds_CPFCliente"))
                    .DsIdentificacaoVenda = If(dtrAcumuloFidelidadeAdministradora("Ds_IdentificacaoVenda") Is DBNull.Value, String.Empty, dtrAcumuloFidelidadeAdministradora("Ds_IdentificacaoVenda"))
                    .DtAcumuloFidelidadeAdministradora = If(dtrAcumuloFidelidadeAdministradora("Dt_AcumuloFidelidadeAdministradora") Is DBNull.Value, Date.MinValue, dtrAcumuloFidelidadeAdministradora("Dt_AcumuloFidelidadeAdministradora"))
                    .DtFechamento = If(dtrAcumuloFidelidadeAdministradora("Dt_Fechamento") Is DBNull.Value, Date.MinValue, dtrAcumuloFidelidadeAdministradora("Dt_Fechamento"))
                    .DtVencimento = If(dtrAcumuloFidelidadeAdministradora("Dt_Vencimento") Is DBNull.Value, Date.MinValue, dtrAcumuloFidelidadeAdministradora("Dt_Vencimento"))
                    .IcFechada = If(dtrAcumuloFidelidadeAdministradora("Ic_Fechada") Is DBNull.Value, False, dtrAcumuloFidelidadeAdministradora("Ic_Fechada"))
                    .IcSincronizado = If(dtrAcumuloFidelidadeAdministradora("Ic_Sincronizado") Is DBNull.Value, False, dtrAcumuloFidelidadeAdministradora("Ic_Sincronizado"))
                    .NoAndamento = If(dtrAcumuloFidelidadeAdministradora("No_Andamento") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("No_Andamento"))
                    .NoBDFezAtualizacao = If(dtrAcumuloFidelidadeAdministradora("No_BDFezAtualizacao") Is DBNull.Value, -1, dtrAcumuloFidelidadeAdministradora("No_BDFezAtualizacao"))
                    .NoContasAPagar = If(dtrAcumuloFidelidadeAdministradora("No_ContasAPagar") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("No_ContasAPagar"))
                    .VlCompra = If(dtrAcumuloFidelidadeAdministradora("Vl_Compra") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("Vl_Compra"))
                    .VlCustoAcumuloFidelidadeAdministradora = If(dtrAcumuloFidelidadeAdministradora("Vl_CustoAcumuloFidelidadeAdministradora") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("Vl_CustoAcumuloFidelidadeAdministradora"))
                    .NmUsuario = If(dtrAcumuloFidelidadeAdministradora("Nm_Usuario") Is DBNull.Value, String.Empty, dtrAcumuloFidelidadeAdministradora("Nm_Usuario"))
                    .DsAndamento = If(dtrAcumuloFidelidadeAdministradora("Ds_Andamento") Is DBNull.Value, String.Empty, dtrAcumuloFidelidadeAdministradora("Ds_Andamento"))
                    .CdTipoNF = If(dtrAcumuloFidelidadeAdministradora("Cd_TipoNF") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("Cd_TipoNF"))
                    .NoNota = If(dtrAcumuloFidelidadeAdministradora("No_Nota") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("No_Nota"))
                    .DsJson = If(dtrAcumuloFidelidadeAdministradora("Ds_Json") Is DBNull.Value, String.Empty, dtrAcumuloFidelidadeAdministradora("Ds_Json"))
                    .NoCheckSum = If(dtrAcumuloFidelidadeAdministradora("No_CheckSum") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("No_CheckSum"))

                End With

                lstAcumuloFidelidadeAdministradoraBO.Add(AcumuloFidelidadeAdministradoraBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes just the reader. Closing BDados here would break a caller that keeps using
            ' the connection after this returns.
            If Not dtrAcumuloFidelidadeAdministradora Is Nothing Then dtrAcumuloFidelidadeAdministradora.Close()
        End Try

        Return lstAcumuloFidelidadeAdministradoraBO
    End Function

    ''' <summary>
    ''' Friend counterpart of Obter for callers that already hold the connection. It has the same
    ''' both-zero guard and the same Nothing result when no row is found.
    ''' </summary>
    Friend Function _obter(ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer) As AcumuloFidelidadeAdministradoraBO
        If CdAcumuloFidelidadeAdministradora = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da AcumuloFidelidadeAdministradora, não foi informado o código para pesquisa")
        End If

        Dim _dalAcumuloFidelidadeAdministradora As IAcumuloFidelidadeAdministradoraDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraDAL()
        Dim dtrAcumuloFidelidadeAdministradora As DbDataReader = Nothing
        Dim AcumuloFidelidadeAdministradoraBO As AcumuloFidelidadeAdministradoraBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The DAL receives the two codes in the order (accumulation, person), the reverse of
            ' neither; this matches the public Obter call.
            dtrAcumuloFidelidadeAdministradora = _dalAcumuloFidelidadeAdministradora._obter(BDados, CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria)

            If dtrAcumuloFidelidadeAdministradora.Read() Then
                AcumuloFidelidadeAdministradoraBO = New AcumuloFidelidadeAdministradoraBO(BDados)

                With AcumuloFidelidadeAdministradoraBO
                    .CdAcumuloFidelidadeAdministradora = If(dtrAcumuloFidelidadeAdministradora("Cd_AcumuloFidelidadeAdministradora") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("Cd_AcumuloFidelidadeAdministradora"))
                    .CdPessoaUsuaria = If(dtrAcumuloFidelidadeAdministradora("Cd_PessoaUsuaria") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("Cd_PessoaUsuaria"))
                    .CdProgramaFidelidadeAdministradora = If(dtrAcumuloFidelidadeAdministradora("Cd_ProgramaFidelidadeAdministradora") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("Cd_ProgramaFidelidadeAdministradora"))
                    .DsCPFCliente = If(dtrAcumuloFidelidadeAdministradora("Ds_CPFCliente") Is DBNull.Value, String.Empty, dtrAcumuloFidelidadeAdministradora("Ds_CPFCliente"))
                    .DsIdentificacaoVenda = If(dtrAcumuloFidelidadeAdministradora("Ds_IdentificacaoVenda") Is DBNull.Value, String.Empty, dtrAcumuloFidelidadeAdministradora("Ds_IdentificacaoVenda"))
                    .DtAcumuloFidelidadeAdministradora = If(dtrAcumuloFidelidadeAdministradora("Dt_AcumuloFidelidadeAdministradora") Is DBNull.Value, Date.MinValue, dtrAcumuloFidelidadeAdministradora("Dt_AcumuloFidelidadeAdministradora"))
                    .DtFechamento = If(dtrAcumuloFidelidadeAdministradora("Dt_Fechamento") Is DBNull.Value, Date.MinValue, dtrAcumuloFidelidadeAdministradora("Dt_Fechamento"))
                    .DtVencimento = If(dtrAcumuloFidelidadeAdministradora("Dt_Vencimento") Is DBNull.Value, Date.MinValue, dtrAcumuloFidelidadeAdministradora("Dt_Vencimento"))
                    .IcFechada = If(dtrAcumuloFidelidadeAdministradora("Ic_Fechada") Is DBNull.Value, False, dtrAcumuloFidelidadeAdministradora("Ic_Fechada"))
                    .IcSincronizado = If(dtrAcumuloFidelidadeAdministradora("Ic_Sincronizado") Is DBNull.Value, False, dtrAcumuloFidelidadeAdministradora("Ic_Sincronizado"))
                    .NoAndamento = If(dtrAcumuloFidelidadeAdministradora("No_Andamento") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("No_Andamento"))
                    .NoBDFezAtualizacao = If(dtrAcumuloFidelidadeAdministradora("No_BDFezAtualizacao") Is DBNull.Value, -1, dtrAcumuloFidelidadeAdministradora("No_BDFezAtualizacao"))
                    .NoContasAPagar = If(dtrAcumuloFidelidadeAdministradora("No_ContasAPagar") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("No_ContasAPagar"))
                    .VlCompra = If(dtrAcumuloFidelidadeAdministradora("Vl_Compra") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("Vl_Compra"))
                    .VlCustoAcumuloFidelidadeAdministradora = If(dtrAcumuloFidelidadeAdministradora("Vl_CustoAcumuloFidelidadeAdministradora") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("Vl_CustoAcumuloFidelidadeAdministradora"))
                    .NmUsuario = If(dtrAcumuloFidelidadeAdministradora("Nm_Usuario") Is DBNull.Value, String.Empty, dtrAcumuloFidelidadeAdministradora("Nm_Usuario"))
                    .DsAndamento = If(dtrAcumuloFidelidadeAdministradora("Ds_Andamento") Is DBNull.Value, String.Empty, dtrAcumuloFidelidadeAdministradora("Ds_Andamento"))
                    .CdTipoNF = If(dtrAcumuloFidelidadeAdministradora("Cd_TipoNF") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("Cd_TipoNF"))
                    .NoNota = If(dtrAcumuloFidelidadeAdministradora("No_Nota") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("No_Nota"))
                    .DsJson = If(dtrAcumuloFidelidadeAdministradora("Ds_Json") Is DBNull.Value, String.Empty, dtrAcumuloFidelidadeAdministradora("Ds_Json"))
                    .NoCheckSum = If(dtrAcumuloFidelidadeAdministradora("No_CheckSum") Is DBNull.Value, 0, dtrAcumuloFidelidadeAdministradora("No_CheckSum"))
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If Not dtrAcumuloFidelidadeAdministradora Is Nothing Then dtrAcumuloFidelidadeAdministradora.Close()
        End Try

        ' Nothing when the reader had no row, exactly as in Obter.
        Return AcumuloFidelidadeAdministradoraBO
    End Function

    ''' <summary>
    ''' Saves a batch as one unit. The permission check runs on a connection that is closed again
    ''' before the scope starts, so the work inside the scope uses a connection opened while the new
    ''' transaction is ambient.
    ''' </summary>
    Public Sub Salvar(ByRef AcumuloFidelidadeAdministradoraBO As List(Of AcumuloFidelidadeAdministradoraBO))
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            ' RequiresNew makes this scope independent of any transaction the caller has. If any
            ' item throws before Complete, disposing the scope discards the whole batch, not only
            ' the failing item.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each objAcumuloFidelidadeAdministradoraBO In AcumuloFidelidadeAdministradoraBO
                    ' Items whose FoiAtualizado returns False are skipped. For example, in a list
                    ' of three where only one was modified, _salvar runs once.
                    If objAcumuloFidelidadeAdministradoraBO.FoiAtualizado() Then
                        ' Rebinds each item to this object's BDados, so items created by another
                        ' business object still write through the connection opened inside this
                        ' scope.
                        objAcumuloFidelidadeAdministradoraBO.DefinirBDados(BDados)
                        objAcumuloFidelidadeAdministradoraBO._salvar()
                    End If
                Next

                ' Marks the transaction to commit. It is reached only when every item saved
                ' without an exception.
                scope.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' The Using block has already disposed the scope by the time this Finally runs, so the
            ' connection is closed after the commit or rollback is settled.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item form of the batch save. It does not check FoiAtualizado, so the object is saved
    ''' even if unchanged.
    ''' </summary>
    Public Sub Salvar(ByRef AcumuloFidelidadeAdministradoraBO As AcumuloFidelidadeAdministradoraBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            ' A single save still gets its own new scope, so the BO's _salvar, which may issue
            ' more than one statement, commits or fails as a whole.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                AcumuloFidelidadeAdministradoraBO.DefinirBDados(BDados)
                AcumuloFidelidadeAdministradoraBO._salvar()

                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Checks the "Alterar" permission, not "Incluir". The new BO is bound to this BDados, but the
    ''' connection is closed by the Finally, so the caller must go through Incluir or Salvar to
    ''' persist it.
    ''' </summary>
    Public Function Novo() As AcumuloFidelidadeAdministradoraBO
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New AcumuloFidelidadeAdministradoraBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Runs _incluir without a TransactionScope and returns whatever integer it produces. The other
    ''' write flows here use that value as the new accumulation code.
    ''' </summary>
    Public Function Incluir(ByRef AcumuloFidelidadeAdministradora As AcumuloFidelidadeAdministradoraBO) As Integer
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            AcumuloFidelidadeAdministradora.DefinirBDados(BDados)
            Return AcumuloFidelidadeAdministradora._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Like Incluir, it runs outside any TransactionScope that this class creates.
    ''' </summary>
    Public Sub Alterar(ByRef AcumuloFidelidadeAdministradora As AcumuloFidelidadeAdministradoraBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            AcumuloFidelidadeAdministradora.DefinirBDados(BDados)
            AcumuloFidelidadeAdministradora._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list inside one new transaction, with no FoiAtualizado filter. One
    ''' failing delete leaves all of them in place because Complete is never reached.
    ''' </summary>
    Public Sub Excluir(ByRef AcumuloFidelidadeAdministradoraBO As List(Of AcumuloFidelidadeAdministradoraBO), Optional IcSincronizando As Boolean = False)
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each objAcumuloFidelidadeAdministradoraBO In AcumuloFidelidadeAdministradoraBO
                    objAcumuloFidelidadeAdministradoraBO.DefinirBDados(BDados)
                    ' Each item is rebound first, so deletes go through the connection opened
                    ' inside the scope.
                    objAcumuloFidelidadeAdministradoraBO._excluir()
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
    ''' Single-item delete using the same check-close-then-scope sequence as the list form.
    ''' </summary>
    Public Sub Excluir(ByRef AcumuloFidelidadeAdministradoraBO As AcumuloFidelidadeAdministradoraBO, Optional IcSincronizando As Boolean = False)
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                AcumuloFidelidadeAdministradoraBO.DefinirBDados(BDados)
                AcumuloFidelidadeAdministradoraBO._excluir()

                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Private Functions"
    ''' <summary>
    ''' The outcome depends only on the operation name. "Consultar", "Incluir", "Alterar", "Excluir"
    ''' and "Imprimir" each return True, and any other name throws, so a misspelled name in a caller
    ''' fails at run time rather than returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim acessoPermitido As Boolean = False
        ' Loads the user through BDados, which is why every public caller opens the connection
        ' before calling this method.
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                acessoPermitido = True
            Case "Incluir"
                acessoPermitido = True
            Case "Alterar"
                acessoPermitido = True
            Case "Excluir"
                acessoPermitido = True
            Case "Imprimir"
                acessoPermitido = True
            Case Else
                ' The message joins the unknown name with a support note. For example, "Apagar"
                ' produces a message ending in "Apagar procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return acessoPermitido
    End Function

#End Region

#Region "Métodos implementados para retaguarda Beblue"

    ''' <param name="CdPessoaUsuaria">Clientica do Posto</param>
    ''' <param name="CPFCliente">CPF Cliente no Beblue</param>
    ''' <param name="CdAbastecimento">Tabela de Abastecimento</param>
    ''' <param name="VlTotal">Valor Total do Abastecimento</param>
    ''' <param name="DsIdentificacaoVenda">Valor identificador do acumulo no WS</param>
    ''' <param name="NoAndamentoAcumuloFidelidadeAdministadora">
    '''     1 - Iniciando
    '''     2 - Finalizado
    '''     3 - Aguadando Posto
    ''' </param>
    ''' <returns>Retorna identificador Acumulo Fidelidade Administadora</returns>
    Public Function SalvarAcumoloBeBlue(ByVal CdPessoaUsuaria As Integer, _
                                     ByVal CPFCliente As String, _
                                     ByVal CdAbastecimento As Integer, _
                                     ByVal VlTotal As Decimal, _
                                     ByVal DsIdentificacaoVenda As String, _
                                     ByVal NoAndamentoAcumuloFidelidadeAdministadora As Integer, _
                                     ByVal CdAcumuloFidelidadeAdministradora As Integer) As Integer

        ' Creates or updates the accumulation for one fuel supply and links the two records. The
        ' CdAcumuloFidelidadeAdministradora argument is replaced by the result of the link lookup,
        ' so the value the caller passes has no effect. Unlike the public CRUD methods, this flow
        ' runs no _acessoPermitido check.
        Try

            ' One new scope covers the link lookup, the accumulation insert or update, and the
            ' link save, so a failure in any step commits none of them.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                'Consulto se ja existe para o abastecimento
                Dim AcumuloFidelidadeAdministradoraAbastecimentoBO As AcumuloFidelidadeAdministradoraAbastecimentoBO
                ' Looks up an existing link by person and fuel-supply code. Whatever code the
                ' lookup leaves in the link object decides below between reloading and creating.
                AcumuloFidelidadeAdministradoraAbastecimentoBO = New AcumuloFidelidadeAdministradoraAbastecimentoBO(BDados)
                With AcumuloFidelidadeAdministradoraAbastecimentoBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdAbastecimento = CdAbastecimento
                    'Consulta para saver se ja existe
                    ._consultarAcumuloFidelidadeAdministradoraAbastecimento()
                    ' Overwrites the parameter. If the lookup found nothing, the value left here
                    ' leads to the insert branch.
                    CdAcumuloFidelidadeAdministradora = .CdAcumuloFidelidadeAdministradora

                End With

                Dim AcumuloFidelidadeAdministradoraBO As AcumuloFidelidadeAdministradoraBO = New AcumuloFidelidadeAdministradoraBO(BDados)

                With AcumuloFidelidadeAdministradoraBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdAcumuloFidelidadeAdministradora = CdAcumuloFidelidadeAdministradora

                    ' A positive code reloads the stored record, so the conditional assignments
                    ' below only touch the fields they replace. Otherwise the record starts with
                    ' program 2, no payable, today's date for due and closing dates, and open
                    ' status.
                    If .CdAcumuloFidelidadeAdministradora > 0 Then
                        ._consultar()
                    Else
                        .CdProgramaFidelidadeAdministradora = 2 'BeBlue
                        .NoContasAPagar = 0
                        .DtVencimento = Now.Date
                        .DtFechamento = Now.Date
                        .IcFechada = False
                    End If

                    ' The sale identifier and its timestamp change together, and only when an
                    ' identifier is supplied. An empty argument keeps the stored identifier and
                    ' date.
                    If DsIdentificacaoVenda <> String.Empty Then
                        .DsIdentificacaoVenda = DsIdentificacaoVenda
                        .DtAcumuloFidelidadeAdministradora = Now
                    End If

                    ' These fields are overwritten only by non-empty text and a positive amount.
                    ' For example, a record with VlCompra 50 called with VlTotal 0 keeps 50.
                    If CPFCliente <> String.Empty Then .DsCPFCliente = CPFCliente
                    If VlTotal > 0 Then .VlCompra = VlTotal

                    ' NoAndamento is assigned on both branches, even when it equals the stored
                    ' value.
                    .NoAndamento = NoAndamentoAcumuloFidelidadeAdministadora

                    ' The code returned by _incluir becomes the method's result and the code
                    ' written into the link below, so the link always points to the record just
                    ' saved.
                    If .CdAcumuloFidelidadeAdministradora = 0 Then
                        CdAcumuloFidelidadeAdministradora = ._incluir()
                    Else
                        ._alterar()
                    End If

                End With

                'Inclui Amarração Abastecimento Acumulo Fidelidade
                With AcumuloFidelidadeAdministradoraAbastecimentoBO
                    ' The link is saved last, after the accumulation code is known, whether it was
                    ' new or reused.
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdAcumuloFidelidadeAdministradora = CdAcumuloFidelidadeAdministradora
                    .CdAbastecimento = CdAbastecimento
                    ._salvar()
                End With

                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

        ' Returns the reused code or the freshly inserted one. For example, with no existing link
        ' and _incluir returning 41, the method returns 41.
        Return CdAcumuloFidelidadeAdministradora

    End Function

    Public Function ReprocessarAcumoloBeBlueAbastecimento(ByVal CdPessoaUsuaria As Integer, _
                                             ByVal DsIdentificacaoVenda As String, _
                                             ByVal NoAndamentoAcumuloFidelidadeAdministadora As Integer, _
                                             ByVal CdAcumuloFidelidadeAdministradora As Integer) As Integer

        ' Reloads a known accumulation by code and overwrites its sale identifier and progress
        ' with the given values, even when the identifier is empty. It then requires a fuel-supply
        ' link for that code.
        Try

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)


                BDados.AbrirConexao()

                Dim AcumuloFidelidadeAdministradoraBO As AcumuloFidelidadeAdministradoraBO = New AcumuloFidelidadeAdministradoraBO(BDados)

                With AcumuloFidelidadeAdministradoraBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdAcumuloFidelidadeAdministradora = CdAcumuloFidelidadeAdministradora
                    ' _consultar needs both CdPessoaUsuaria and CdAcumuloFidelidadeAdministradora
                    ' set first, so the two assignments must stay above it.
                    ._consultar()
                    .DsIdentificacaoVenda = DsIdentificacaoVenda
                    .NoAndamento = NoAndamentoAcumuloFidelidadeAdministadora
                    ._alterar()
                End With

                Dim AcumuloFidelidadeAdministradoraAbastecimentoBO As AcumuloFidelidadeAdministradoraAbastecimentoBO
                AcumuloFidelidadeAdministradoraAbastecimentoBO = New AcumuloFidelidadeAdministradoraAbastecimentoBO(BDados)
                With AcumuloFidelidadeAdministradoraAbastecimentoBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdAcumuloFidelidadeAdministradora = CdAcumuloFidelidadeAdministradora
                    ._consultarAcumuloFidelidadeAdministradoraAbastecimentoPeloCodigo()
                    ' A missing link shows up as CdAbastecimento 0. The throw comes before
                    ' scope.Complete, so the update made just above is not committed by this
                    ' scope.
                    If .CdAbastecimento = 0 Then
                        Throw New Exception("Não foi possivel encontrar lançamento para AcumuloFidelidadeAdministradoraAbastecimento para o Código : " + CdAcumuloFidelidadeAdministradora.ToString())
                    End If
                End With

                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

        Return CdAcumuloFidelidadeAdministradora

    End Function
    ''' <param name="CdPessoaUsuaria">Clientica do Posto</param>
    ''' <param name="CPFCliente">CPF Cliente no Beblue</param>
    ''' <param name="VlTotal">Valor Total da Nota</param>
    ''' <param name="DsIdentificacaoVenda">Valor identificador do acumulo no WS</param>
    ''' <returns>Retorna identificador Acumulo Fidelidade Administadora</returns>
    Public Function SalvarAcumoloBeBlueNotaSaida(ByVal CdPessoaUsuaria As Integer, _
                                                 ByVal CPFCliente As String, _
                                                 ByVal CdTipoNF As Integer, _
                                                 ByVal NoNota As Integer, _
                                                 ByVal VlTotal As Decimal, _
                                                 ByVal DsIdentificacaoVenda As String, _
                                                 ByVal NoAndamentoAcumuloFidelidadeAdministadora As Integer) As Integer
        ' Starts at 0 and changes only when the note lookup finds a positive code, so a note with
        ' no link takes the insert path.
        Dim CdAcumuloFidelidadeAdministradora As Integer = 0

        Try

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                'Consulto se ja existe para nota
                Dim AcumuloFidelidadeAdministradoraNotaSaidaBO As AcumuloFidelidadeAdministradoraNotaSaidaBO
                AcumuloFidelidadeAdministradoraNotaSaidaBO = New AcumuloFidelidadeAdministradoraNotaSaidaBO(BDados)
                ' The note link is looked up by person, note type and note number together, so the
                ' same number under a different type counts as a different note.
                With AcumuloFidelidadeAdministradoraNotaSaidaBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdTipoNF = CdTipoNF
                    .NoNota = NoNota
                    'Consulta para saver se ja existe
                    ._consultarAcumuloFidelidadeAdministradoraNotaSaida()
                    If .CdAcumuloFidelidadeAdministradora > 0 Then
                        CdAcumuloFidelidadeAdministradora = .CdAcumuloFidelidadeAdministradora
                    End If

                End With

                Dim AcumuloFidelidadeAdministradoraBO As AcumuloFidelidadeAdministradoraBO = New AcumuloFidelidadeAdministradoraBO(BDados)

                With AcumuloFidelidadeAdministradoraBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdAcumuloFidelidadeAdministradora = CdAcumuloFidelidadeAdministradora

                    If .CdAcumuloFidelidadeAdministradora > 0 Then
                        ._consultar()


                        ' An existing record that already carries a sale identifier is set to
                        ' progress 2 and written, and then the method throws. Since Complete is
                        ' never reached, that write is not committed by this scope, and the caller
                        ' only receives the exception.
                        If .DsIdentificacaoVenda <> String.Empty Then
                            .NoAndamento = 2
                            ._alterar()
                            Throw New Exception("Já existe um acumulo para nota")
                        End If

                    Else
                        ' New records get program 2 with the same defaults as the fuel-supply
                        ' flow. The note number is stored on the accumulation only when the record
                        ' is created.
                        .CdProgramaFidelidadeAdministradora = 2
                        .NoContasAPagar = 0
                        .DtVencimento = Now.Date
                        .DtFechamento = Now.Date
                        .IcFechada = False
                        .NoNota = NoNota
                    End If

                    ' The same conditional overwrite rules apply as in the fuel-supply flow: the
                    ' identifier and timestamp change together, and CPF and amount change only
                    ' when non-empty or positive.
                    If DsIdentificacaoVenda <> String.Empty Then
                        .DsIdentificacaoVenda = DsIdentificacaoVenda
                        .DtAcumuloFidelidadeAdministradora = Now
                    End If

                    If CPFCliente <> String.Empty Then .DsCPFCliente = CPFCliente
                    If VlTotal > 0 Then .VlCompra = VlTotal

                    .NoAndamento = NoAndamentoAcumuloFidelidadeAdministadora

                    If .CdAcumuloFidelidadeAdministradora = 0 Then
                        ' The inserted code is carried into the note link saved below.
                        CdAcumuloFidelidadeAdministradora = ._incluir()
                    Else
                        ._alterar()
                    End If

                End With

                'Inclui Amarração NotaSaida Acumulo Fidelidade
                With AcumuloFidelidadeAdministradoraNotaSaidaBO
                    ' The link is written with all four key values again, so it matches the
                    ' accumulation that was just saved even when it was newly created.
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdAcumuloFidelidadeAdministradora = CdAcumuloFidelidadeAdministradora
                    .CdTipoNF = CdTipoNF
                    .NoNota = NoNota
                    ._salvar()
                End With

                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

        ' Returns 0 only if _incluir itself returned 0. Otherwise it returns the reused or new
        ' code.
        Return CdAcumuloFidelidadeAdministradora

    End Function
#End Region

#Region "Métodos implementados para retaguarda PostoAki"


    ''' <summary>
    ''' Same note flow as the previous method, but with program code 3, an extra DsJson field, and
    ''' no exception when a sale identifier already exists.
    ''' </summary>
    Public Function SalvarAcumoloPostoAkiNotaSaida(ByVal CdPessoaUsuaria As Integer, _
                                                    ByVal CPFCliente As String, _
                                                    ByVal CdTipoNF As Integer, _
                                                    ByVal NoNota As Integer, _
                                                    ByVal VlTotal As Decimal, _
                                                    ByVal DsIdentificacaoVenda As String, _
                                                    ByVal DsJson As String, _
                                                    ByVal NoAndamentoAcumuloFidelidadeAdministadora As Integer) As Integer

        Dim CdAcumuloFidelidadeAdministradora As Integer = 0

        Try

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                'Consulto se ja existe para nota
                Dim AcumuloFidelidadeAdministradoraNotaSaidaBO As AcumuloFidelidadeAdministradoraNotaSaidaBO
                AcumuloFidelidadeAdministradoraNotaSaidaBO = New AcumuloFidelidadeAdministradoraNotaSaidaBO(BDados)
                With AcumuloFidelidadeAdministradoraNotaSaidaBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdTipoNF = CdTipoNF
                    .NoNota = NoNota
                    'Consulta para saver se ja existe
                    ._consultarAcumuloFidelidadeAdministradoraNotaSaida()
                    If .CdAcumuloFidelidadeAdministradora > 0 Then
                        CdAcumuloFidelidadeAdministradora = .CdAcumuloFidelidadeAdministradora
                    End If

                End With

                Dim AcumuloFidelidadeAdministradoraBO As AcumuloFidelidadeAdministradoraBO = New AcumuloFidelidadeAdministradoraBO(BDados)

                With AcumuloFidelidadeAdministradoraBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdAcumuloFidelidadeAdministradora = CdAcumuloFidelidadeAdministradora

                    If .CdAcumuloFidelidadeAdministradora > 0 Then
                        ' Reloads the stored record, so fields that are not overwritten below keep
                        ' their saved values.
                        ._consultar()
                        'Conforme nova regra do PostoAki, deixar salvar mesmo que já exista uma identificação de venda

                        If .DsIdentificacaoVenda <> String.Empty Then
                            ' An existing identifier causes an immediate write with progress 2.
                            ' Execution then continues, and the second _alterar below replaces
                            ' progress with the caller's value within the same transaction.
                            .NoAndamento = 2
                            ._alterar()
                        End If

                    Else
                        ' New records here use program code 3. Every other default matches the
                        ' other note flow.
                        .CdProgramaFidelidadeAdministradora = 3
                        .NoContasAPagar = 0
                        .DtVencimento = Now.Date
                        .DtFechamento = Now.Date
                        .IcFechada = False
                        .NoNota = NoNota
                    End If

                    If DsIdentificacaoVenda <> String.Empty Then
                        .DsIdentificacaoVenda = DsIdentificacaoVenda
                        .DtAcumuloFidelidadeAdministradora = Now
                    End If


                    If CPFCliente <> String.Empty Then .DsCPFCliente = CPFCliente
                    ' DsJson follows the same rule as the CPF: an empty argument keeps the stored
                    ' text.
                    If DsJson <> String.Empty Then .DsJson = DsJson
                    If VlTotal > 0 Then .VlCompra = VlTotal

                    .NoAndamento = NoAndamentoAcumuloFidelidadeAdministadora

                    If .CdAcumuloFidelidadeAdministradora = 0 Then
                        ' The inserted code is reused for the link row saved afterwards in the
                        ' same scope.
                        CdAcumuloFidelidadeAdministradora = ._incluir()
                    Else
                        ._alterar()
                    End If

                End With

                'Inclui Amarração NotaSaida Acumulo Fidelidade
                With AcumuloFidelidadeAdministradoraNotaSaidaBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdAcumuloFidelidadeAdministradora = CdAcumuloFidelidadeAdministradora
                    .CdTipoNF = CdTipoNF
                    .NoNota = NoNota
                    ' Saving the link inside the scope ties it to the accumulation write: both are
                    ' committed or neither is.
                    ._salvar()
                End With

                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

        ' The caller receives the code that the note link now points to.
        Return CdAcumuloFidelidadeAdministradora

    End Function

    Public Sub ReprocessarAcumoloBeBlueNotaSaida(ByVal CdPessoaUsuaria As Integer, _
                                                 ByVal DsIdentificacaoVenda As String, _
                                                 ByVal NoAndamentoAcumuloFidelidadeAdministadora As Integer, _
                                                 ByVal CdAcumuloFidelidadeAdministradora As Integer)

        ' Note-link counterpart of the fuel-supply reprocess. It overwrites the identifier and
        ' progress unconditionally, then requires a note link for the code.
        Try

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)


                BDados.AbrirConexao()

                Dim AcumuloFidelidadeAdministradoraBO As AcumuloFidelidadeAdministradoraBO = New AcumuloFidelidadeAdministradoraBO(BDados)

                With AcumuloFidelidadeAdministradoraBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdAcumuloFidelidadeAdministradora = CdAcumuloFidelidadeAdministradora
                    ' Both key properties are set before the reload, which it needs to find the
                    ' record.
                    ._consultar()
                    .DsIdentificacaoVenda = DsIdentificacaoVenda
                    .NoAndamento = NoAndamentoAcumuloFidelidadeAdministadora
                    ._alterar()
                End With

                Dim AcumuloFidelidadeAdministradoraNotaSaidaBO As AcumuloFidelidadeAdministradoraNotaSaidaBO
                AcumuloFidelidadeAdministradoraNotaSaidaBO = New AcumuloFidelidadeAdministradoraNotaSaidaBO(BDados)
                With AcumuloFidelidadeAdministradoraNotaSaidaBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdAcumuloFidelidadeAdministradora = CdAcumuloFidelidadeAdministradora
                    ._consultarAcumuloFidelidadeAdministradoraNotaSaidaPeloCodigo()
                    ' A missing note link is detected as NoNota 0. The throw prevents Complete, so
                    ' the identifier and progress update above is not committed.
                    If .NoNota = 0 Then
                        Throw New Exception("Não foi encontrado lançamento para AcumuloFidelidadeAdministradoraNotaSaida para o Código : " + CdAcumuloFidelidadeAdministradora.ToString())
                    End If

                End With

                ' Reached only when the reload, the update and the link check all succeeded.
                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
#End Region


#Region "Métodos para consulta de AcumuloFidelidadeAdministradora por CPF"

    ''' <param name="DsCPFCliente">CPF Cliente no Beblue</param>
    ''' <param name="DtConsulta">Dia para consulta</param>
    ''' <returns>Retorna identificador Acumulo Fidelidade Administadora</returns>
    Public Function ObterAcumuloPorMesOuDiaPorCPF(ByVal DsCPFCliente As String, _
                                                  ByVal DtConsulta As Date, _
                                                  ByVal IcIncluirDia As Boolean) As Integer

        ' Passes the CPF, date and day flag straight to the DAL and returns its integer unchanged.
        ' How IcIncluirDia narrows the period from month to day is decided there. No
        ' _acessoPermitido check runs on this path.
        Dim dalAcumuloFidelidadeAdministradora As IAcumuloFidelidadeAdministradoraDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraDAL()

        Try

            BDados.AbrirConexao()

            ' The Return value is computed before the Finally closes the connection, so the DAL
            ' must not hand back anything that needs the connection to stay open.
            Return dalAcumuloFidelidadeAdministradora._obterAcumuloPorMesOuDiaPorCPF(BDados, DsCPFCliente, DtConsulta, IcIncluirDia)

        Catch ex As Exception
            Throw ex
        Finally

            BDados.FecharConexao()

        End Try


    End Function
    ''' <param name="DsCPFCliente">CPF Cliente no Beblue</param>
    ''' <param name="DtConsulta">Dia para consulta</param>
    ''' <returns>Retorna identificador Acumulo Fidelidade Administadora</returns>
    Public Function ObterRecebimentoBeBluePorMesOuDiaPorCPF(ByVal DsCPFCliente As String, _
                                                  ByVal DtConsulta As Date, _
                                                  ByVal IcIncluirDia As Boolean) As Integer

        ' Same pattern as the accumulation query, but it calls the DAL's receipt query. The
        ' meaning of the returned integer comes from that query.
        Dim dalAcumuloFidelidadeAdministradora As IAcumuloFidelidadeAdministradoraDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraDAL()

        Try

            BDados.AbrirConexao()

            Return dalAcumuloFidelidadeAdministradora._obterRecebimentoBeBluePorMesOuDiaPorCPF(BDados, DsCPFCliente, DtConsulta, IcIncluirDia)

        Catch ex As Exception
            Throw ex
        Finally

            ' Runs whether the DAL call succeeds or throws, so the connection opened just above is
            ' closed on both paths.
            BDados.FecharConexao()

        End Try


    End Function
#End Region

End Class
