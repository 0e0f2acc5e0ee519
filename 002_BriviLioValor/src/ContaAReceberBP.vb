''' <summary>
''' Business-layer gateway for receivable accounts: it opens and closes the shared BancoDeDados
''' connection around each public call, asks _acessoPermitido before work, and hands queries and
''' writes to an IContaAReceberDAL from FabricaDeDados or to each ContaAReceberBO's own _salvar,
''' _incluir, _alterar and _excluir. Reader rows become ContaAReceberBO objects through a
''' null-to-default mapping repeated in Consultar, Obter and their Friend twins. The Friend twins
''' skip connection handling, so a caller that already holds an open connection can reuse it.
''' Multi-record writes and the three invoicing methods close the connection after the permission
''' check and reopen it inside a TransactionScope, so their writes commit only when scope.Complete
''' is reached. Invoicing links a new receivable to NFC-e notes, ValeBO or CartaFreteBO records
''' through sibling BP objects, each created fresh in the CONTAS module with the same user.
''' </summary>
Public Class ContaAReceberBP
    ''' <summary>
    ''' The single BancoDeDados that every method opens, closes and passes to the DAL and to each
    ''' ContaAReceberBO, so all work done through one instance shares its connection state.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' The user handed to every sibling BP built by the factory methods below and to
    ''' Contexto._obterUsuario in the permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Always throws, so an instance can only exist with a module and a user (the Public
    ''' constructor) or with a ready BancoDeDados (the Friend constructor).
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ContaAReceberBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the given module. Only the eleven listed modules get one; any
    ''' other value leaves _BDados as Nothing, and the first AbrirConexao call on BDados then fails
    ''' with a null reference. Both parameters are ByRef, but neither is reassigned here.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.CONTAS
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CONTAS, "")
            Case Comum.Enumerador.ModuloSistema.CAIXA
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CAIXA, "")
            Case Comum.Enumerador.ModuloSistema.ESTOQUE
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ESTOQUE, "")
            Case Comum.Enumerador.ModuloSistema.ADM
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ADM, "")
            Case Comum.Enumerador.ModuloSistema.PDV
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PDV, "")
            Case Comum.Enumerador.ModuloSistema.NFE
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFE, "")
            Case Comum.Enumerador.ModuloSistema.NFCe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFCe, "")
            Case Comum.Enumerador.ModuloSistema.CTe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTe, "")
            Case Comum.Enumerador.ModuloSistema.MDFe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MDFe, "")
            Case Comum.Enumerador.ModuloSistema.CALC_FRETE
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CALC_FRETE, "")
            Case Comum.Enumerador.ModuloSistema.BOLETO
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BOLETO, "")
        End Select
        ' The user is stored even when no Case matched, and it is the same object the caller
        ' passed in.
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Adopts an existing BancoDeDados instead of creating one. This instance and the code that
    ''' built it then share one connection object, along with whatever transaction that connection
    ''' is enlisted in.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Read-only access to the connection holder. Methods use it for AbrirConexao/FecharConexao and
    ''' also pass it to the DAL and to each BO, so all of them act on one instance.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Read-only access to the user. The sibling BP factories pass it on, so every BP created here
    ''' acts for the same user.
    ''' </summary>
    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#Region "Eventos de retorno de Andamento"
    Public Event AndamentoContaAReceber(ByVal DsAndamento As String)
#End Region

#Region "Métodos"
    ''' <summary>
    ''' Returns every row the DAL's _consultar yields for these filters as a new list, which is
    ''' empty when nothing matches. Zero numbers, empty names and the #12:00:00 AM# date literal are
    ''' the values a caller leaves when not filtering. They are passed to the DAL unchanged, and the
    ''' DAL decides how each is applied. The connection is opened first because both the permission
    ''' check and the reader need it, and Finally closes it on every path.
    ''' </summary>
    Public Function Consultar(Optional CdContaAReceber As Integer = 0,
                              Optional CdOrigem As Byte = 0,
                              Optional CdPessoaUsuaria As Integer = 0,
                              Optional DtEmissaoInicial As Date = #12:00:00 AM#,
                              Optional DtEmissaoFinal As Date = #12:00:00 AM#,
                              Optional DtVencimentoInicial As Date = #12:00:00 AM#,
                              Optional DtVencimentoFinal As Date = #12:00:00 AM#,
                              Optional NoSituacaoPagamento As Byte = 0,
                              Optional NmPessoaSacado As String = "",
                              Optional NmFuncionario As String = "") As List(Of ContaAReceberBO)
        ' A new DAL object is created for each call; the factory decides the concrete
        ' implementation.
        Dim FabricaDAL As IContaAReceberDAL = FabricaDeDados.FabricarContaAReceberDAL()
        ' Initialised to Nothing so the Finally block can tell whether a reader was ever obtained,
        ' for example when the permission check throws first.
        Dim DataReaderResult As Common.DbDataReader = Nothing
        ' Despite its singular name this is the result list, and it is returned even when the
        ' reader yields no rows.
        Dim ContaAReceberBO = New List(Of ContaAReceberBO)

        Try
            ' Must come before _acessoPermitido, which loads the user from the database through
            ' Contexto._obterUsuario using this same BancoDeDados.
            Me.BDados.AbrirConexao()

            ' _acessoPermitido returns True for "Consultar", so this branch is not taken as the
            ' code stands. An unknown method name makes that function throw rather than return
            ' False.
            If (Me._acessoPermitido("Consultar") = False) Then
                Throw New ErroGenericoException(String.Format("Usuário não tem permissão para consultar"))
            End If

            ' The reader stays bound to the open connection, so all rows are consumed in the loop
            ' below before Finally closes the connection.
            DataReaderResult = FabricaDAL._consultar(BDados, CdContaAReceber, CdOrigem, CdPessoaUsuaria, DtEmissaoInicial, DtEmissaoFinal, DtVencimentoInicial, DtVencimentoFinal, NoSituacaoPagamento, NmPessoaSacado, NmFuncionario)

            ' Builds one ContaAReceberBO per row. Read returns False at the end, so zero rows
            ' leave the list empty without error.
            While DataReaderResult.Read
                ' Each object receives this instance's BancoDeDados, so later _salvar or _excluir
                ' calls on it go through the same connection holder.
                Dim pContaAReceberBO As New ContaAReceberBO(BDados)

                With pContaAReceberBO
                    ' Every column below follows one rule: a DBNull becomes a neutral default (0
                    ' for numeric codes and amounts, String.Empty for text, #12:00:00 AM# for
                    ' dates, False for flags); otherwise the raw value is assigned and converted
                    ' at run time to the property type. A missing column name makes the reader
                    ' indexer throw IndexOutOfRangeException, and an incompatible value throws
                    ' InvalidCastException. The names here must therefore match the columns of the
                    ' DAL query.
                    If Not IsDBNull(DataReaderResult("Cd_Agencia")) Then
                        .CdAgencia = DataReaderResult("Cd_Agencia")
                    Else
                        .CdAgencia = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_AgenciaContrapartida")) Then
                        .CdAgenciaContrapartida = DataReaderResult("Cd_AgenciaContrapartida")
                    Else
                        .CdAgenciaContrapartida = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_Banco")) Then
                        .CdBanco = DataReaderResult("Cd_Banco")
                    Else
                        .CdBanco = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_BancoContrapartida")) Then
                        .CdBancoContrapartida = DataReaderResult("Cd_BancoContrapartida")
                    Else
                        .CdBancoContrapartida = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_CarCob")) Then
                        .CdCarCob = DataReaderResult("Cd_CarCob")
                    Else
                        .CdCarCob = 0
                    End If

                    ' Cd_Cmc7 is read as text and defaults to String.Empty, unlike the numeric
                    ' codes around it.
                    If Not IsDBNull(DataReaderResult("Cd_Cmc7")) Then
                        .CdCmc7 = DataReaderResult("Cd_Cmc7")
                    Else
                        .CdCmc7 = String.Empty
                    End If

                    ' Cd_Conta defaults to String.Empty, while Cd_ContaContrapartida below
                    ' defaults to 0, so the two account columns are held as different types.
                    If Not IsDBNull(DataReaderResult("Cd_Conta")) Then
                        .CdConta = DataReaderResult("Cd_Conta")
                    Else
                        .CdConta = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_ContaAReceber")) Then
                        .CdContaAReceber = DataReaderResult("Cd_ContaAReceber")
                    Else
                        .CdContaAReceber = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_ContaContrapartida")) Then
                        .CdContaContrapartida = DataReaderResult("Cd_ContaContrapartida")
                    Else
                        .CdContaContrapartida = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_Funcionario")) Then
                        .CdFuncionario = DataReaderResult("Cd_Funcionario")
                    Else
                        .CdFuncionario = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_Origem")) Then
                        .CdOrigem = DataReaderResult("Cd_Origem")
                    Else
                        .CdOrigem = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_Pessoa")) Then
                        .CdPessoa = DataReaderResult("Cd_Pessoa")
                    Else
                        .CdPessoa = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_PessoaAvalista")) Then
                        .CdPessoaAvalista = DataReaderResult("Cd_PessoaAvalista")
                    Else
                        .CdPessoaAvalista = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_PessoaUsuaria")) Then
                        .CdPessoaUsuaria = DataReaderResult("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_RecebimentoOrigem")) Then
                        .CdRecebimentoOrigem = DataReaderResult("Cd_RecebimentoOrigem")
                    Else
                        .CdRecebimentoOrigem = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_TipoContaAReceber")) Then
                        .CdTipoContaAReceber = DataReaderResult("Cd_TipoContaAReceber")
                    Else
                        .CdTipoContaAReceber = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Ds_Observacao")) Then
                        .DsObservacao = DataReaderResult("Ds_Observacao")
                    Else
                        .DsObservacao = String.Empty
                    End If

                    ' The date columns start here. A NULL date becomes #12:00:00 AM#, the same
                    ' literal Consultar uses as its filter default, so callers cannot tell a NULL
                    ' date from that value.
                    If Not IsDBNull(DataReaderResult("Dt_BloqueioCredito")) Then
                        .DtBloqueioCredito = DataReaderResult("Dt_BloqueioCredito")
                    Else
                        .DtBloqueioCredito = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_Emissao")) Then
                        .DtEmissao = DataReaderResult("Dt_Emissao")
                    Else
                        .DtEmissao = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_ExcNegativo")) Then
                        .DtExcNegativo = DataReaderResult("Dt_ExcNegativo")
                    Else
                        .DtExcNegativo = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_IncInsoluvel")) Then
                        .DtIncInsoluvel = DataReaderResult("Dt_IncInsoluvel")
                    Else
                        .DtIncInsoluvel = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_IncNegativo")) Then
                        .DtIncNegativo = DataReaderResult("Dt_IncNegativo")
                    Else
                        .DtIncNegativo = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_Lanc")) Then
                        .DtLanc = DataReaderResult("Dt_Lanc")
                    Else
                        .DtLanc = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_ProCarCob")) Then
                        .DtProCarCob = DataReaderResult("Dt_ProCarCob")
                    Else
                        .DtProCarCob = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_Vencimento")) Then
                        .DtVencimento = DataReaderResult("Dt_Vencimento")
                    Else
                        .DtVencimento = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_VencPro")) Then
                        .DtVencPro = DataReaderResult("Dt_VencPro")
                    Else
                        .DtVencPro = #12:00:00 AM#
                    End If

                    ' Fl_LiberarXdiasJuros defaults to the number 0, while the Ic_ columns that
                    ' follow default to False.
                    If Not IsDBNull(DataReaderResult("Fl_LiberarXdiasJuros")) Then
                        .FlLiberarXdiasJuros = DataReaderResult("Fl_LiberarXdiasJuros")
                    Else
                        .FlLiberarXdiasJuros = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Ic_Avalista")) Then
                        .IcAvalista = DataReaderResult("Ic_Avalista")
                    Else
                        .IcAvalista = False
                    End If

                    If Not IsDBNull(DataReaderResult("Ic_EFechamento")) Then
                        .IcEFechamento = DataReaderResult("Ic_EFechamento")
                    Else
                        .IcEFechamento = False
                    End If

                    If Not IsDBNull(DataReaderResult("Ic_LancamentoFeitoPeloSistema")) Then
                        .IcLancamentoFeitoPeloSistema = DataReaderResult("Ic_LancamentoFeitoPeloSistema")
                    Else
                        .IcLancamentoFeitoPeloSistema = False
                    End If

                    If Not IsDBNull(DataReaderResult("Ic_Sincronizado")) Then
                        .IcSincronizado = DataReaderResult("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    ' Nm_IdDocumento is text and defaults to String.Empty.
                    If Not IsDBNull(DataReaderResult("Nm_IdDocumento")) Then
                        .NmIdDocumento = DataReaderResult("Nm_IdDocumento")
                    Else
                        .NmIdDocumento = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("No_LanCcBancaria")) Then
                        .NoLanCcBancaria = DataReaderResult("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = 0
                    End If

                    If Not IsDBNull(DataReaderResult("No_SituacaoPagamento")) Then
                        .NoSituacaoPagamento = DataReaderResult("No_SituacaoPagamento")
                    Else
                        .NoSituacaoPagamento = 0
                    End If

                    If Not IsDBNull(DataReaderResult("No_TipoFaturamento")) Then
                        .NoTipoFaturamento = DataReaderResult("No_TipoFaturamento")
                    Else
                        .NoTipoFaturamento = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Qt_DiasAtraso")) Then
                        .QtDiasAtraso = DataReaderResult("Qt_DiasAtraso")
                    Else
                        .QtDiasAtraso = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Qt_DiasPro")) Then
                        .QtDiasPro = DataReaderResult("Qt_DiasPro")
                    Else
                        .QtDiasPro = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Tp_ProCarCob")) Then
                        .TpProCarCob = DataReaderResult("Tp_ProCarCob")
                    Else
                        .TpProCarCob = String.Empty
                    End If

                    ' The rate and monetary columns default to the numeric literal 0, which is
                    ' converted to the property's numeric type on assignment.
                    If Not IsDBNull(DataReaderResult("Tx_Mora")) Then
                        .TxMora = DataReaderResult("Tx_Mora")
                    Else
                        .TxMora = (0)
                    End If

                    If Not IsDBNull(DataReaderResult("Vl_AcrPag")) Then
                        .VlAcrPag = DataReaderResult("Vl_AcrPag")
                    Else
                        .VlAcrPag = (0)
                    End If

                    If Not IsDBNull(DataReaderResult("Vl_ComJuros")) Then
                        .VlComJuros = DataReaderResult("Vl_ComJuros")
                    Else
                        .VlComJuros = (0)
                    End If

                    If Not IsDBNull(DataReaderResult("Vl_Debito")) Then
                        .VlDebito = DataReaderResult("Vl_Debito")
                    Else
                        .VlDebito = (0)
                    End If

                    If Not IsDBNull(DataReaderResult("Vl_DesPag")) Then
                        .VlDesPag = DataReaderResult("Vl_DesPag")
                    Else
                        .VlDesPag = (0)
                    End If

                    If Not IsDBNull(DataReaderResult("Vl_Pagamentos")) Then
                        .VlPagamentos = DataReaderResult("Vl_Pagamentos")
                    Else
                        .VlPagamentos = (0)
                    End If

                    If Not IsDBNull(DataReaderResult("Vl_Saldo")) Then
                        .VlSaldo = DataReaderResult("Vl_Saldo")
                    Else
                        .VlSaldo = (0)
                    End If

                    ' From here the columns are names and descriptions that the DAL query supplies
                    ' alongside the account columns. Each NULL becomes String.Empty.
                    If Not IsDBNull(DataReaderResult("Ds_TipoFaturamento")) Then
                        .DsTipoFaturamento = DataReaderResult("Ds_TipoFaturamento")
                    Else
                        .DsTipoFaturamento = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Nm_Pessoa")) Then
                        .NmPessoa = DataReaderResult("Nm_Pessoa")
                    Else
                        .NmPessoa = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Nm_Funcionario")) Then
                        .NmFuncionario = DataReaderResult("Nm_Funcionario")
                    Else
                        .NmFuncionario = String.Empty
                    End If
                    If Not IsDBNull(DataReaderResult("Nm_PessoaAvalista")) Then
                        .NmPessoaAvalista = DataReaderResult("Nm_PessoaAvalista")
                    Else
                        .NmPessoaAvalista = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Nm_Descricao")) Then
                        .NmDescricao = DataReaderResult("Nm_Descricao")
                    Else
                        .NmDescricao = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Nm_ContaReceber")) Then
                        .NmContaReceber = DataReaderResult("Nm_ContaReceber")
                    Else
                        .NmContaReceber = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Ds_Origem")) Then
                        .DsOrigem = DataReaderResult("Ds_Origem")
                    Else
                        .DsOrigem = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Nm_CarCob")) Then
                        .NmCarCob = DataReaderResult("Nm_CarCob")
                    Else
                        .NmCarCob = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Ds_SituacaoPagamento")) Then
                        .DsSituacaoPagamento = DataReaderResult("Ds_SituacaoPagamento")
                    Else
                        .DsSituacaoPagamento = String.Empty
                    End If

                    ' Cd_TipoPessoa0/1 and Cd_CgcCpf0/1 come as numbered pairs. The numeric pair
                    ' defaults to 0 and the text pair to String.Empty.
                    If Not IsDBNull(DataReaderResult("Cd_TipoPessoa0")) Then
                        .CdTipoPessoa0 = DataReaderResult("Cd_TipoPessoa0")
                    Else
                        .CdTipoPessoa0 = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_TipoPessoa1")) Then
                        .CdTipoPessoa1 = DataReaderResult("Cd_TipoPessoa1")
                    Else
                        .CdTipoPessoa1 = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_CgcCpf0")) Then
                        .CdCgcCpf0 = DataReaderResult("Cd_CgcCpf0")
                    Else
                        .CdCgcCpf0 = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_CgcCpf1")) Then
                        .CdCgcCpf1 = DataReaderResult("Cd_CgcCpf1")
                    Else
                        .CdCgcCpf1 = String.Empty
                    End If

                    ' No_CheckSum defaults to 0 when NULL.
                    If Not IsDBNull(DataReaderResult("No_CheckSum")) Then
                        .NoCheckSum = DataReaderResult("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ' The object is added only after all its columns are mapped, so an exception
                ' mid-row leaves that row out and aborts the whole call.
                ContaAReceberBO.Add(pContaAReceberBO)
            End While

        Catch ex As Exception
            ' Rethrows whatever failed; the Finally block still runs before the exception leaves
            ' the method.
            Throw ex
        Finally
            ' Runs on every path, including a permission failure. It closes the connection, then
            ' the reader if one was obtained.
            Me.BDados.FecharConexao()
            If DataReaderResult IsNot Nothing Then DataReaderResult.Close()
        End Try

        ' Reached only when no exception escaped, so callers get a list and never Nothing.
        Return ContaAReceberBO
    End Function

    ''' <summary>
    ''' Returns the one receivable matched by the two codes, or Nothing when the reader yields no
    ''' row. Only the first row is read; any further rows are ignored.
    ''' </summary>
    Public Function Obter(ByRef CdContaAReceber As Integer, ByRef CdPessoaUsuaria As Integer) As ContaAReceberBO
        ' And evaluates both sides here, and the test is true only when both codes are exactly
        ' zero. So (0, 0) throws before any connection is opened, while (0, 7) or (15, 0) go on to
        ' the DAL, which decides how a zero is treated.
        If CdContaAReceber = 0 And CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da ContaAReceber, não foi informado o código para pesquisa")
        Dim FabricaDAL As IContaAReceberDAL = FabricaDeDados.FabricarContaAReceberDAL()
        ' No explicit initial value is given, but an object local starts as Nothing in VB, which
        ' the check in Finally relies on.
        Dim DataReaderResult As Common.DbDataReader
        Dim ContaAReceberBO As ContaAReceberBO = Nothing

        Try
            ' Opened before the permission check for the same reason as in Consultar.
            Me.BDados.AbrirConexao()

            If (Me._acessoPermitido("Consultar") = False) Then
                Throw New ErroGenericoException(String.Format("Usuário não tem permissão para consultar"))
            End If

            DataReaderResult = FabricaDAL._obter(BDados, CdContaAReceber, CdPessoaUsuaria)

            ' If rather than While, so a second matching row is never read.
            If DataReaderResult.Read Then
                ' Built with this instance's BancoDeDados, like the objects from Consultar.
                Dim pContaAReceberBO As New ContaAReceberBO(BDados)

                With pContaAReceberBO
                    ' Same null-to-default mapping as Consultar, column by column. A change to one
                    ' mapping block has to be repeated in the other three to keep the results
                    ' identical.
                    If Not IsDBNull(DataReaderResult("Cd_Agencia")) Then
                        .CdAgencia = DataReaderResult("Cd_Agencia")
                    Else
                        .CdAgencia = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_AgenciaContrapartida")) Then
                        .CdAgenciaContrapartida = DataReaderResult("Cd_AgenciaContrapartida")
                    Else
                        .CdAgenciaContrapartida = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_Banco")) Then
                        .CdBanco = DataReaderResult("Cd_Banco")
                    Else
                        .CdBanco = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_BancoContrapartida")) Then
                        .CdBancoContrapartida = DataReaderResult("Cd_BancoContrapartida")
                    Else
                        .CdBancoContrapartida = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_CarCob")) Then
                        .CdCarCob = DataReaderResult("Cd_CarCob")
                    Else
                        .CdCarCob = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_Cmc7")) Then
                        .CdCmc7 = DataReaderResult("Cd_Cmc7")
                    Else
                        .CdCmc7 = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_Conta")) Then
                        .CdConta = DataReaderResult("Cd_Conta")
                    Else
                        .CdConta = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_ContaAReceber")) Then
                        .CdContaAReceber = DataReaderResult("Cd_ContaAReceber")
                    Else
                        .CdContaAReceber = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_ContaContrapartida")) Then
                        .CdContaContrapartida = DataReaderResult("Cd_ContaContrapartida")
                    Else
                        .CdContaContrapartida = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_Funcionario")) Then
                        .CdFuncionario = DataReaderResult("Cd_Funcionario")
                    Else
                        .CdFuncionario = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_Origem")) Then
                        .CdOrigem = DataReaderResult("Cd_Origem")
                    Else
                        .CdOrigem = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_Pessoa")) Then
                        .CdPessoa = DataReaderResult("Cd_Pessoa")
                    Else
                        .CdPessoa = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_PessoaAvalista")) Then
                        .CdPessoaAvalista = DataReaderResult("Cd_PessoaAvalista")
                    Else
                        .CdPessoaAvalista = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_PessoaUsuaria")) Then
                        .CdPessoaUsuaria = DataReaderResult("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_RecebimentoOrigem")) Then
                        .CdRecebimentoOrigem = DataReaderResult("Cd_RecebimentoOrigem")
                    Else
                        .CdRecebimentoOrigem = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_TipoContaAReceber")) Then
                        .CdTipoContaAReceber = DataReaderResult("Cd_TipoContaAReceber")
                    Else
                        .CdTipoContaAReceber = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Ds_Observacao")) Then
                        .DsObservacao = DataReaderResult("Ds_Observacao")
                    Else
                        .DsObservacao = String.Empty
                    End If

                    ' NULL dates fall back to #12:00:00 AM# here as well.
                    If Not IsDBNull(DataReaderResult("Dt_BloqueioCredito")) Then
                        .DtBloqueioCredito = DataReaderResult("Dt_BloqueioCredito")
                    Else
                        .DtBloqueioCredito = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_Emissao")) Then
                        .DtEmissao = DataReaderResult("Dt_Emissao")
                    Else
                        .DtEmissao = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_ExcNegativo")) Then
                        .DtExcNegativo = DataReaderResult("Dt_ExcNegativo")
                    Else
                        .DtExcNegativo = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_IncInsoluvel")) Then
                        .DtIncInsoluvel = DataReaderResult("Dt_IncInsoluvel")
                    Else
                        .DtIncInsoluvel = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_IncNegativo")) Then
                        .DtIncNegativo = DataReaderResult("Dt_IncNegativo")
                    Else
                        .DtIncNegativo = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_Lanc")) Then
                        .DtLanc = DataReaderResult("Dt_Lanc")
                    Else
                        .DtLanc = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_ProCarCob")) Then
                        .DtProCarCob = DataReaderResult("Dt_ProCarCob")
                    Else
                        .DtProCarCob = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_Vencimento")) Then
                        .DtVencimento = DataReaderResult("Dt_Vencimento")
                    Else
                        .DtVencimento = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_VencPro")) Then
                        .DtVencPro = DataReaderResult("Dt_VencPro")
                    Else
                        .DtVencPro = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Fl_LiberarXdiasJuros")) Then
                        .FlLiberarXdiasJuros = DataReaderResult("Fl_LiberarXdiasJuros")
                    Else
                        .FlLiberarXdiasJuros = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Ic_Avalista")) Then
                        .IcAvalista = DataReaderResult("Ic_Avalista")
                    Else
                        .IcAvalista = False
                    End If

                    If Not IsDBNull(DataReaderResult("Ic_EFechamento")) Then
                        .IcEFechamento = DataReaderResult("Ic_EFechamento")
                    Else
                        .IcEFechamento = False
                    End If

                    If Not IsDBNull(DataReaderResult("Ic_LancamentoFeitoPeloSistema")) Then
                        .IcLancamentoFeitoPeloSistema = DataReaderResult("Ic_LancamentoFeitoPeloSistema")
                    Else
                        .IcLancamentoFeitoPeloSistema = False
                    End If

                    If Not IsDBNull(DataReaderResult("Ic_Sincronizado")) Then
                        .IcSincronizado = DataReaderResult("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not IsDBNull(DataReaderResult("Nm_IdDocumento")) Then
                        .NmIdDocumento = DataReaderResult("Nm_IdDocumento")
                    Else
                        .NmIdDocumento = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("No_LanCcBancaria")) Then
                        .NoLanCcBancaria = DataReaderResult("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = 0
                    End If

                    If Not IsDBNull(DataReaderResult("No_SituacaoPagamento")) Then
                        .NoSituacaoPagamento = DataReaderResult("No_SituacaoPagamento")
                    Else
                        .NoSituacaoPagamento = 0
                    End If

                    If Not IsDBNull(DataReaderResult("No_TipoFaturamento")) Then
                        .NoTipoFaturamento = DataReaderResult("No_TipoFaturamento")
                    Else
                        .NoTipoFaturamento = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Qt_DiasAtraso")) Then
                        .QtDiasAtraso = DataReaderResult("Qt_DiasAtraso")
                    Else
                        .QtDiasAtraso = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Qt_DiasPro")) Then
                        .QtDiasPro = DataReaderResult("Qt_DiasPro")
                    Else
                        .QtDiasPro = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Tp_ProCarCob")) Then
                        .TpProCarCob = DataReaderResult("Tp_ProCarCob")
                    Else
                        .TpProCarCob = String.Empty
                    End If

                    ' The rate and amounts default to 0 when NULL.
                    If Not IsDBNull(DataReaderResult("Tx_Mora")) Then
                        .TxMora = DataReaderResult("Tx_Mora")
                    Else
                        .TxMora = (0)
                    End If

                    If Not IsDBNull(DataReaderResult("Vl_AcrPag")) Then
                        .VlAcrPag = DataReaderResult("Vl_AcrPag")
                    Else
                        .VlAcrPag = (0)
                    End If

                    If Not IsDBNull(DataReaderResult("Vl_ComJuros")) Then
                        .VlComJuros = DataReaderResult("Vl_ComJuros")
                    Else
                        .VlComJuros = (0)
                    End If

                    If Not IsDBNull(DataReaderResult("Vl_Debito")) Then
                        .VlDebito = DataReaderResult("Vl_Debito")
                    Else
                        .VlDebito = (0)
                    End If

                    If Not IsDBNull(DataReaderResult("Vl_DesPag")) Then
                        .VlDesPag = DataReaderResult("Vl_DesPag")
                    Else
                        .VlDesPag = (0)
                    End If

                    If Not IsDBNull(DataReaderResult("Vl_Pagamentos")) Then
                        .VlPagamentos = DataReaderResult("Vl_Pagamentos")
                    Else
                        .VlPagamentos = (0)
                    End If

                    If Not IsDBNull(DataReaderResult("Vl_Saldo")) Then
                        .VlSaldo = DataReaderResult("Vl_Saldo")
                    Else
                        .VlSaldo = (0)
                    End If

                    If Not IsDBNull(DataReaderResult("Ds_TipoFaturamento")) Then
                        .DsTipoFaturamento = DataReaderResult("Ds_TipoFaturamento")
                    Else
                        .DsTipoFaturamento = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Nm_Pessoa")) Then
                        .NmPessoa = DataReaderResult("Nm_Pessoa")
                    Else
                        .NmPessoa = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Nm_Funcionario")) Then
                        .NmFuncionario = DataReaderResult("Nm_Funcionario")
                    Else
                        .NmFuncionario = String.Empty
                    End If
                    If Not IsDBNull(DataReaderResult("Nm_PessoaAvalista")) Then
                        .NmPessoaAvalista = DataReaderResult("Nm_PessoaAvalista")
                    Else
                        .NmPessoaAvalista = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Nm_Descricao")) Then
                        .NmDescricao = DataReaderResult("Nm_Descricao")
                    Else
                        .NmDescricao = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Nm_ContaReceber")) Then
                        .NmContaReceber = DataReaderResult("Nm_ContaReceber")
                    Else
                        .NmContaReceber = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Ds_Origem")) Then
                        .DsOrigem = DataReaderResult("Ds_Origem")
                    Else
                        .DsOrigem = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Nm_CarCob")) Then
                        .NmCarCob = DataReaderResult("Nm_CarCob")
                    Else
                        .NmCarCob = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Ds_SituacaoPagamento")) Then
                        .DsSituacaoPagamento = DataReaderResult("Ds_SituacaoPagamento")
                    Else
                        .DsSituacaoPagamento = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_TipoPessoa0")) Then
                        .CdTipoPessoa0 = DataReaderResult("Cd_TipoPessoa0")
                    Else
                        .CdTipoPessoa0 = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_TipoPessoa1")) Then
                        .CdTipoPessoa1 = DataReaderResult("Cd_TipoPessoa1")
                    Else
                        .CdTipoPessoa1 = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_CgcCpf0")) Then
                        .CdCgcCpf0 = DataReaderResult("Cd_CgcCpf0")
                    Else
                        .CdCgcCpf0 = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_CgcCpf1")) Then
                        .CdCgcCpf1 = DataReaderResult("Cd_CgcCpf1")
                    Else
                        .CdCgcCpf1 = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("No_CheckSum")) Then
                        .NoCheckSum = DataReaderResult("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' Assigned only after every column mapped successfully, so a failure never returns
                ' a half-filled object.
                ContaAReceberBO = pContaAReceberBO
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection whether or not a row was found.
            Me.BDados.FecharConexao()
            If DataReaderResult IsNot Nothing Then DataReaderResult.Close()
        End Try

        ' Nothing when no row matched, so callers must check the result before using it.
        Return ContaAReceberBO
    End Function

    ''' <summary>
    ''' Same query and mapping as Consultar, but it never opens or closes the connection. The caller
    ''' must already have BDados open, and the connection stays open afterwards. This lets code that
    ''' already holds a connection, possibly inside a TransactionScope, read receivables without
    ''' closing it.
    ''' </summary>
    Friend Function _consultar(Optional CdContaAReceber As Integer = 0,
                              Optional CdOrigem As Byte = 0,
                              Optional CdPessoaUsuaria As Integer = 0,
                              Optional DtEmissaoInicial As Date = #12:00:00 AM#,
                              Optional DtEmissaoFinal As Date = #12:00:00 AM#,
                              Optional DtVencimentoInicial As Date = #12:00:00 AM#,
                              Optional DtVencimentoFinal As Date = #12:00:00 AM#,
                              Optional NoSituacaoPagamento As Byte = 0,
                              Optional NmPessoaSacado As String = "",
                              Optional NmFuncionario As String = "") As List(Of ContaAReceberBO)
        Dim FabricaDAL As IContaAReceberDAL = FabricaDeDados.FabricarContaAReceberDAL()
        Dim DataReaderResult As Common.DbDataReader = Nothing
        Dim ContaAReceberBO = New List(Of ContaAReceberBO)

        Try
            ' The permission check still needs the open connection the caller supplied.
            If (Me._acessoPermitido("Consultar") = False) Then
                Throw New ErroGenericoException(String.Format("Usuário não tem permissão para consultar"))
            End If

            ' Same DAL call and argument order as the public Consultar.
            DataReaderResult = FabricaDAL._consultar(BDados, CdContaAReceber, CdOrigem, CdPessoaUsuaria, DtEmissaoInicial, DtEmissaoFinal, DtVencimentoInicial, DtVencimentoFinal, NoSituacaoPagamento, NmPessoaSacado, NmFuncionario)

            ' One ContaAReceberBO per row, as in Consultar.
            While DataReaderResult.Read
                Dim pContaAReceberBO As New ContaAReceberBO(BDados)

                With pContaAReceberBO
                    ' This mapping block is identical to Consultar's: NULLs become 0,
                    ' String.Empty, #12:00:00 AM# or False according to the column type.
                    If Not IsDBNull(DataReaderResult("Cd_Agencia")) Then
                        .CdAgencia = DataReaderResult("Cd_Agencia")
                    Else
                        .CdAgencia = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_AgenciaContrapartida")) Then
                        .CdAgenciaContrapartida = DataReaderResult("Cd_AgenciaContrapartida")
                    Else
                        .CdAgenciaContrapartida = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_Banco")) Then
                        .CdBanco = DataReaderResult("Cd_Banco")
                    Else
                        .CdBanco = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_BancoContrapartida")) Then
                        .CdBancoContrapartida = DataReaderResult("Cd_BancoContrapartida")
                    Else
                        .CdBancoContrapartida = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_CarCob")) Then
                        .CdCarCob = DataReaderResult("Cd_CarCob")
                    Else
                        .CdCarCob = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_Cmc7")) Then
                        .CdCmc7 = DataReaderResult("Cd_Cmc7")
                    Else
                        .CdCmc7 = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_Conta")) Then
                        .CdConta = DataReaderResult("Cd_Conta")
                    Else
                        .CdConta = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_ContaAReceber")) Then
                        .CdContaAReceber = DataReaderResult("Cd_ContaAReceber")
                    Else
                        .CdContaAReceber = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_ContaContrapartida")) Then
                        .CdContaContrapartida = DataReaderResult("Cd_ContaContrapartida")
                    Else
                        .CdContaContrapartida = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_Funcionario")) Then
                        .CdFuncionario = DataReaderResult("Cd_Funcionario")
                    Else
                        .CdFuncionario = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_Origem")) Then
                        .CdOrigem = DataReaderResult("Cd_Origem")
                    Else
                        .CdOrigem = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_Pessoa")) Then
                        .CdPessoa = DataReaderResult("Cd_Pessoa")
                    Else
                        .CdPessoa = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_PessoaAvalista")) Then
                        .CdPessoaAvalista = DataReaderResult("Cd_PessoaAvalista")
                    Else
                        .CdPessoaAvalista = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_PessoaUsuaria")) Then
                        .CdPessoaUsuaria = DataReaderResult("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_RecebimentoOrigem")) Then
                        .CdRecebimentoOrigem = DataReaderResult("Cd_RecebimentoOrigem")
                    Else
                        .CdRecebimentoOrigem = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_TipoContaAReceber")) Then
                        .CdTipoContaAReceber = DataReaderResult("Cd_TipoContaAReceber")
                    Else
                        .CdTipoContaAReceber = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Ds_Observacao")) Then
                        .DsObservacao = DataReaderResult("Ds_Observacao")
                    Else
                        .DsObservacao = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_BloqueioCredito")) Then
                        .DtBloqueioCredito = DataReaderResult("Dt_BloqueioCredito")
                    Else
                        .DtBloqueioCredito = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_Emissao")) Then
                        .DtEmissao = DataReaderResult("Dt_Emissao")
                    Else
                        .DtEmissao = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_ExcNegativo")) Then
                        .DtExcNegativo = DataReaderResult("Dt_ExcNegativo")
                    Else
                        .DtExcNegativo = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_IncInsoluvel")) Then
                        .DtIncInsoluvel = DataReaderResult("Dt_IncInsoluvel")
                    Else
                        .DtIncInsoluvel = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_IncNegativo")) Then
                        .DtIncNegativo = DataReaderResult("Dt_IncNegativo")
                    Else
                        .DtIncNegativo = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_Lanc")) Then
                        .DtLanc = DataReaderResult("Dt_Lanc")
                    Else
                        .DtLanc = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_ProCarCob")) Then
                        .DtProCarCob = DataReaderResult("Dt_ProCarCob")
                    Else
                        .DtProCarCob = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_Vencimento")) Then
                        .DtVencimento = DataReaderResult("Dt_Vencimento")
                    Else
                        .DtVencimento = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_VencPro")) Then
                        .DtVencPro = DataReaderResult("Dt_VencPro")
                    Else
                        .DtVencPro = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Fl_LiberarXdiasJuros")) Then
                        .FlLiberarXdiasJuros = DataReaderResult("Fl_LiberarXdiasJuros")
                    Else
                        .FlLiberarXdiasJuros = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Ic_Avalista")) Then
                        .IcAvalista = DataReaderResult("Ic_Avalista")
                    Else
                        .IcAvalista = False
                    End If

                    If Not IsDBNull(DataReaderResult("Ic_EFechamento")) Then
                        .IcEFechamento = DataReaderResult("Ic_EFechamento")
                    Else
                        .IcEFechamento = False
                    End If

                    If Not IsDBNull(DataReaderResult("Ic_LancamentoFeitoPeloSistema")) Then
                        .IcLancamentoFeitoPeloSistema = DataReaderResult("Ic_LancamentoFeitoPeloSistema")
                    Else
                        .IcLancamentoFeitoPeloSistema = False
                    End If

                    If Not IsDBNull(DataReaderResult("Ic_Sincronizado")) Then
                        .IcSincronizado = DataReaderResult("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not IsDBNull(DataReaderResult("Nm_IdDocumento")) Then
                        .NmIdDocumento = DataReaderResult("Nm_IdDocumento")
                    Else
                        .NmIdDocumento = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("No_LanCcBancaria")) Then
                        .NoLanCcBancaria = DataReaderResult("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = 0
                    End If

                    If Not IsDBNull(DataReaderResult("No_SituacaoPagamento")) Then
                        .NoSituacaoPagamento = DataReaderResult("No_SituacaoPagamento")
                    Else
                        .NoSituacaoPagamento = 0
                    End If

                    If Not IsDBNull(DataReaderResult("No_TipoFaturamento")) Then
                        .NoTipoFaturamento = DataReaderResult("No_TipoFaturamento")
                    Else
                        .NoTipoFaturamento = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Qt_DiasAtraso")) Then
                        .QtDiasAtraso = DataReaderResult("Qt_DiasAtraso")
                    Else
                        .QtDiasAtraso = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Qt_DiasPro")) Then
                        .QtDiasPro = DataReaderResult("Qt_DiasPro")
                    Else
                        .QtDiasPro = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Tp_ProCarCob")) Then
                        .TpProCarCob = DataReaderResult("Tp_ProCarCob")
                    Else
                        .TpProCarCob = String.Empty
                    End If

                    ' Tx_Mora and the Vl_ amounts fall back to 0.
                    If Not IsDBNull(DataReaderResult("Tx_Mora")) Then
                        .TxMora = DataReaderResult("Tx_Mora")
                    Else
                        .TxMora = (0)
                    End If

                    If Not IsDBNull(DataReaderResult("Vl_AcrPag")) Then
                        .VlAcrPag = DataReaderResult("Vl_AcrPag")
                    Else
                        .VlAcrPag = (0)
                    End If

                    If Not IsDBNull(DataReaderResult("Vl_ComJuros")) Then
                        .VlComJuros = DataReaderResult("Vl_ComJuros")
                    Else
                        .VlComJuros = (0)
                    End If

                    If Not IsDBNull(DataReaderResult("Vl_Debito")) Then
                        .VlDebito = DataReaderResult("Vl_Debito")
                    Else
                        .VlDebito = (0)
                    End If

                    If Not IsDBNull(DataReaderResult("Vl_DesPag")) Then
                        .VlDesPag = DataReaderResult("Vl_DesPag")
                    Else
                        .VlDesPag = (0)
                    End If

                    If Not IsDBNull(DataReaderResult("Vl_Pagamentos")) Then
                        .VlPagamentos = DataReaderResult("Vl_Pagamentos")
                    Else
                        .VlPagamentos = (0)
                    End If

                    If Not IsDBNull(DataReaderResult("Vl_Saldo")) Then
                        .VlSaldo = DataReaderResult("Vl_Saldo")
                    Else
                        .VlSaldo = (0)
                    End If

                    If Not IsDBNull(DataReaderResult("Ds_TipoFaturamento")) Then
                        .DsTipoFaturamento = DataReaderResult("Ds_TipoFaturamento")
                    Else
                        .DsTipoFaturamento = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Nm_Pessoa")) Then
                        .NmPessoa = DataReaderResult("Nm_Pessoa")
                    Else
                        .NmPessoa = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Nm_Funcionario")) Then
                        .NmFuncionario = DataReaderResult("Nm_Funcionario")
                    Else
                        .NmFuncionario = String.Empty
                    End If
                    If Not IsDBNull(DataReaderResult("Nm_PessoaAvalista")) Then
                        .NmPessoaAvalista = DataReaderResult("Nm_PessoaAvalista")
                    Else
                        .NmPessoaAvalista = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Nm_Descricao")) Then
                        .NmDescricao = DataReaderResult("Nm_Descricao")
                    Else
                        .NmDescricao = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Nm_ContaReceber")) Then
                        .NmContaReceber = DataReaderResult("Nm_ContaReceber")
                    Else
                        .NmContaReceber = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Ds_Origem")) Then
                        .DsOrigem = DataReaderResult("Ds_Origem")
                    Else
                        .DsOrigem = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Nm_CarCob")) Then
                        .NmCarCob = DataReaderResult("Nm_CarCob")
                    Else
                        .NmCarCob = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Ds_SituacaoPagamento")) Then
                        .DsSituacaoPagamento = DataReaderResult("Ds_SituacaoPagamento")
                    Else
                        .DsSituacaoPagamento = String.Empty
                    End If

                    ' The numbered pairs are mapped as in Consultar.
                    If Not IsDBNull(DataReaderResult("Cd_TipoPessoa0")) Then
                        .CdTipoPessoa0 = DataReaderResult("Cd_TipoPessoa0")
                    Else
                        .CdTipoPessoa0 = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_TipoPessoa1")) Then
                        .CdTipoPessoa1 = DataReaderResult("Cd_TipoPessoa1")
                    Else
                        .CdTipoPessoa1 = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_CgcCpf0")) Then
                        .CdCgcCpf0 = DataReaderResult("Cd_CgcCpf0")
                    Else
                        .CdCgcCpf0 = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_CgcCpf1")) Then
                        .CdCgcCpf1 = DataReaderResult("Cd_CgcCpf1")
                    Else
                        .CdCgcCpf1 = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("No_CheckSum")) Then
                        .NoCheckSum = DataReaderResult("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ' Appended only after the whole row is mapped.
                ContaAReceberBO.Add(pContaAReceberBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here. The connection belongs to the caller and remains
            ' open.
            If DataReaderResult IsNot Nothing Then DataReaderResult.Close()
        End Try

        ' An empty list when no rows matched.
        Return ContaAReceberBO
    End Function

    ''' <summary>
    ''' Single-row lookup like Obter, but it relies on a connection the caller has already opened
    ''' and leaves that connection open.
    ''' </summary>
    Friend Function _obter(ByRef CdContaAReceber As Integer, ByRef CdPessoaUsuaria As Integer) As ContaAReceberBO
        ' Same both-zero guard as Obter. It throws a plain Exception rather than
        ' ErroGenericoException, so a handler catching only ErroGenericoException will not see it.
        If CdContaAReceber = 0 And CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da ContaAReceber, não foi informado o código para pesquisa")
        Dim FabricaDAL As IContaAReceberDAL = FabricaDeDados.FabricarContaAReceberDAL()
        Dim DataReaderResult As Common.DbDataReader
        Dim ContaAReceberBO As ContaAReceberBO = Nothing

        Try
            ' The user lookup inside this check needs the caller's open connection.
            If (Me._acessoPermitido("Consultar") = False) Then
                Throw New ErroGenericoException(String.Format("Usuário não tem permissão para consultar"))
            End If
            ' Gets a reader from the DAL's _obter; only its first row is used.
            DataReaderResult = FabricaDAL._obter(BDados, CdContaAReceber, CdPessoaUsuaria)

            ' Reads the first row only.
            If DataReaderResult.Read Then
                Dim pContaAReceberBO As New ContaAReceberBO(BDados)

                With pContaAReceberBO
                    ' Same mapping as Obter.
                    If Not IsDBNull(DataReaderResult("Cd_Agencia")) Then
                        .CdAgencia = DataReaderResult("Cd_Agencia")
                    Else
                        .CdAgencia = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_AgenciaContrapartida")) Then
                        .CdAgenciaContrapartida = DataReaderResult("Cd_AgenciaContrapartida")
                    Else
                        .CdAgenciaContrapartida = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_Banco")) Then
                        .CdBanco = DataReaderResult("Cd_Banco")
                    Else
                        .CdBanco = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_BancoContrapartida")) Then
                        .CdBancoContrapartida = DataReaderResult("Cd_BancoContrapartida")
                    Else
                        .CdBancoContrapartida = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_CarCob")) Then
                        .CdCarCob = DataReaderResult("Cd_CarCob")
                    Else
                        .CdCarCob = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_Cmc7")) Then
                        .CdCmc7 = DataReaderResult("Cd_Cmc7")
                    Else
                        .CdCmc7 = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_Conta")) Then
                        .CdConta = DataReaderResult("Cd_Conta")
                    Else
                        .CdConta = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_ContaAReceber")) Then
                        .CdContaAReceber = DataReaderResult("Cd_ContaAReceber")
                    Else
                        .CdContaAReceber = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_ContaContrapartida")) Then
                        .CdContaContrapartida = DataReaderResult("Cd_ContaContrapartida")
                    Else
                        .CdContaContrapartida = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_Funcionario")) Then
                        .CdFuncionario = DataReaderResult("Cd_Funcionario")
                    Else
                        .CdFuncionario = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_Origem")) Then
                        .CdOrigem = DataReaderResult("Cd_Origem")
                    Else
                        .CdOrigem = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_Pessoa")) Then
                        .CdPessoa = DataReaderResult("Cd_Pessoa")
                    Else
                        .CdPessoa = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_PessoaAvalista")) Then
                        .CdPessoaAvalista = DataReaderResult("Cd_PessoaAvalista")
                    Else
                        .CdPessoaAvalista = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_PessoaUsuaria")) Then
                        .CdPessoaUsuaria = DataReaderResult("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_RecebimentoOrigem")) Then
                        .CdRecebimentoOrigem = DataReaderResult("Cd_RecebimentoOrigem")
                    Else
                        .CdRecebimentoOrigem = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_TipoContaAReceber")) Then
                        .CdTipoContaAReceber = DataReaderResult("Cd_TipoContaAReceber")
                    Else
                        .CdTipoContaAReceber = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Ds_Observacao")) Then
                        .DsObservacao = DataReaderResult("Ds_Observacao")
                    Else
                        .DsObservacao = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_BloqueioCredito")) Then
                        .DtBloqueioCredito = DataReaderResult("Dt_BloqueioCredito")
                    Else
                        .DtBloqueioCredito = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_Emissao")) Then
                        .DtEmissao = DataReaderResult("Dt_Emissao")
                    Else
                        .DtEmissao = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_ExcNegativo")) Then
                        .DtExcNegativo = DataReaderResult("Dt_ExcNegativo")
                    Else
                        .DtExcNegativo = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_IncInsoluvel")) Then
                        .DtIncInsoluvel = DataReaderResult("Dt_IncInsoluvel")
                    Else
                        .DtIncInsoluvel = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_IncNegativo")) Then
                        .DtIncNegativo = DataReaderResult("Dt_IncNegativo")
                    Else
                        .DtIncNegativo = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_Lanc")) Then
                        .DtLanc = DataReaderResult("Dt_Lanc")
                    Else
                        .DtLanc = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_ProCarCob")) Then
                        .DtProCarCob = DataReaderResult("Dt_ProCarCob")
                    Else
                        .DtProCarCob = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_Vencimento")) Then
                        .DtVencimento = DataReaderResult("Dt_Vencimento")
                    Else
                        .DtVencimento = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Dt_VencPro")) Then
                        .DtVencPro = DataReaderResult("Dt_VencPro")
                    Else
                        .DtVencPro = #12:00:00 AM#
                    End If

                    If Not IsDBNull(DataReaderResult("Fl_LiberarXdiasJuros")) Then
                        .FlLiberarXdiasJuros = DataReaderResult("Fl_LiberarXdiasJuros")
                    Else
                        .FlLiberarXdiasJuros = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Ic_Avalista")) Then
                        .IcAvalista = DataReaderResult("Ic_Avalista")
                    Else
                        .IcAvalista = False
                    End If

                    If Not IsDBNull(DataReaderResult("Ic_EFechamento")) Then
                        .IcEFechamento = DataReaderResult("Ic_EFechamento")
                    Else
                        .IcEFechamento = False
                    End If

                    If Not IsDBNull(DataReaderResult("Ic_LancamentoFeitoPeloSistema")) Then
                        .IcLancamentoFeitoPeloSistema = DataReaderResult("Ic_LancamentoFeitoPeloSistema")
                    Else
                        .IcLancamentoFeitoPeloSistema = False
                    End If

                    If Not IsDBNull(DataReaderResult("Ic_Sincronizado")) Then
                        .IcSincronizado = DataReaderResult("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not IsDBNull(DataReaderResult("Nm_IdDocumento")) Then
                        .NmIdDocumento = DataReaderResult("Nm_IdDocumento")
                    Else
                        .NmIdDocumento = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("No_LanCcBancaria")) Then
                        .NoLanCcBancaria = DataReaderResult("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = 0
                    End If

                    If Not IsDBNull(DataReaderResult("No_SituacaoPagamento")) Then
                        .NoSituacaoPagamento = DataReaderResult("No_SituacaoPagamento")
                    Else
                        .NoSituacaoPagamento = 0
                    End If

                    If Not IsDBNull(DataReaderResult("No_TipoFaturamento")) Then
                        .NoTipoFaturamento = DataReaderResult("No_TipoFaturamento")
                    Else
                        .NoTipoFaturamento = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Qt_DiasAtraso")) Then
                        .QtDiasAtraso = DataReaderResult("Qt_DiasAtraso")
                    Else
                        .QtDiasAtraso = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Qt_DiasPro")) Then
                        .QtDiasPro = DataReaderResult("Qt_DiasPro")
                    Else
                        .QtDiasPro = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Tp_ProCarCob")) Then
                        .TpProCarCob = DataReaderResult("Tp_ProCarCob")
                    Else
                        .TpProCarCob = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Tx_Mora")) Then
                        .TxMora = DataReaderResult("Tx_Mora")
                    Else
                        .TxMora = (0)
                    End If

                    If Not IsDBNull(DataReaderResult("Vl_AcrPag")) Then
                        .VlAcrPag = DataReaderResult("Vl_AcrPag")
                    Else
                        .VlAcrPag = (0)
                    End If

                    If Not IsDBNull(DataReaderResult("Vl_ComJuros")) Then
                        .VlComJuros = DataReaderResult("Vl_ComJuros")
                    Else
                        .VlComJuros = (0)
                    End If

                    If Not IsDBNull(DataReaderResult("Vl_Debito")) Then
                        .VlDebito = DataReaderResult("Vl_Debito")
                    Else
                        .VlDebito = (0)
                    End If

                    If Not IsDBNull(DataReaderResult("Vl_DesPag")) Then
                        .VlDesPag = DataReaderResult("Vl_DesPag")
                    Else
                        .VlDesPag = (0)
                    End If

                    If Not IsDBNull(DataReaderResult("Vl_Pagamentos")) Then
                        .VlPagamentos = DataReaderResult("Vl_Pagamentos")
                    Else
                        .VlPagamentos = (0)
                    End If

                    If Not IsDBNull(DataReaderResult("Vl_Saldo")) Then
                        .VlSaldo = DataReaderResult("Vl_Saldo")
                    Else
                        .VlSaldo = (0)
                    End If

                    If Not IsDBNull(DataReaderResult("Ds_TipoFaturamento")) Then
                        .DsTipoFaturamento = DataReaderResult("Ds_TipoFaturamento")
                    Else
                        .DsTipoFaturamento = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Nm_Pessoa")) Then
                        .NmPessoa = DataReaderResult("Nm_Pessoa")
                    Else
                        .NmPessoa = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Nm_Funcionario")) Then
                        .NmFuncionario = DataReaderResult("Nm_Funcionario")
                    Else
                        .NmFuncionario = String.Empty
                    End If
                    If Not IsDBNull(DataReaderResult("Nm_PessoaAvalista")) Then
                        .NmPessoaAvalista = DataReaderResult("Nm_PessoaAvalista")
                    Else
                        .NmPessoaAvalista = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Nm_Descricao")) Then
                        .NmDescricao = DataReaderResult("Nm_Descricao")
                    Else
                        .NmDescricao = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Nm_ContaReceber")) Then
                        .NmContaReceber = DataReaderResult("Nm_ContaReceber")
                    Else
                        .NmContaReceber = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Ds_Origem")) Then
                        .DsOrigem = DataReaderResult("Ds_Origem")
                    Else
                        .DsOrigem = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Nm_CarCob")) Then
                        .NmCarCob = DataReaderResult("Nm_CarCob")
                    Else
                        .NmCarCob = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Ds_SituacaoPagamento")) Then
                        .DsSituacaoPagamento = DataReaderResult("Ds_SituacaoPagamento")
                    Else
                        .DsSituacaoPagamento = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_TipoPessoa0")) Then
                        .CdTipoPessoa0 = DataReaderResult("Cd_TipoPessoa0")
                    Else
                        .CdTipoPessoa0 = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_TipoPessoa1")) Then
                        .CdTipoPessoa1 = DataReaderResult("Cd_TipoPessoa1")
                    Else
                        .CdTipoPessoa1 = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_CgcCpf0")) Then
                        .CdCgcCpf0 = DataReaderResult("Cd_CgcCpf0")
                    Else
                        .CdCgcCpf0 = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("Cd_CgcCpf1")) Then
                        .CdCgcCpf1 = DataReaderResult("Cd_CgcCpf1")
                    Else
                        .CdCgcCpf1 = String.Empty
                    End If

                    If Not IsDBNull(DataReaderResult("No_CheckSum")) Then
                        .NoCheckSum = DataReaderResult("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' Set only when a row was read; otherwise Nothing is returned.
                ContaAReceberBO = pContaAReceberBO
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader but not the connection.
            If DataReaderResult IsNot Nothing Then DataReaderResult.Close()
        End Try

        Return ContaAReceberBO
    End Function

    ''' <summary>
    ''' Saves, inside one new transaction, every item whose FoiAtualizado flag is set; unchanged
    ''' items are skipped. If any _salvar throws, scope.Complete is never reached, and disposing the
    ''' scope rolls back the items already saved in this call.
    ''' </summary>
    Public Sub Salvar(ByRef ContaAReceberBO As List(Of ContaAReceberBO))
        Try
            ' Opened only for the permission check, then closed again before the scope is created.
            Me.BDados.AbrirConexao()

            If (Me._acessoPermitido("Alterar") = False) Then
                Throw New ErroGenericoException(String.Format("Usuário não tem permissão para salvar"))
            End If

            ' Closing here and reopening inside the TransactionScope means the connection is
            ' opened after the ambient transaction exists, so the saves run under it.
            BDados.FecharConexao()

            ' RequiresNew starts a fresh transaction even if the caller already has one. This save
            ' therefore commits or rolls back independently of any outer scope.
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each Item In ContaAReceberBO
                    ' FoiAtualizado gates each save. An empty list, or one with no changed items,
                    ' completes the scope without any writes.
                    If Item.FoiAtualizado Then
                        ' Hands this instance's BancoDeDados to the item before _salvar, so the
                        ' item writes through the connection opened inside the scope.
                        Item.DefinirBDados(BDados)
                        Item._salvar()
                    End If
                Next

                ' Must stay the last statement inside the Using block; anything thrown before it
                ' leaves the transaction uncommitted.
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection after the scope is disposed, on success and failure alike.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object form of Salvar. It always saves the object, with no FoiAtualizado check,
    ''' inside its own RequiresNew transaction.
    ''' </summary>
    Public Sub Salvar(ByRef ContaAReceberBO As ContaAReceberBO)
        Try
            Me.BDados.AbrirConexao()

            If (Me._acessoPermitido("Alterar") = False) Then
                Throw New ErroGenericoException(String.Format("Usuário não tem permissão para salvar"))
            End If

            ' Same close-and-reopen around the scope as the list overload.
            Me.BDados.FecharConexao()

            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' The object is rebound to this BancoDeDados even if it came from another BP.
                ContaAReceberBO.DefinirBDados(BDados)
                ContaAReceberBO._salvar()
                ' Commit point. A failure in _salvar skips it, and the scope rolls back.
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Checks the "Incluir" permission and returns an empty ContaAReceberBO; nothing is written to
    ''' the database.
    ''' </summary>
    Public Function Novo() As ContaAReceberBO
        Try
            Me.BDados.AbrirConexao()

            If (Me._acessoPermitido("Incluir") = False) Then
                Throw New ErroGenericoException(String.Format("Usuário não tem permissão para Alterar"))
            End If

            ' The returned object keeps the BancoDeDados reference. The Finally below still closes
            ' the connection after this Return expression is evaluated, so the object holds the
            ' BancoDeDados but not an open connection.
            Return New ContaAReceberBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()

        End Try
    End Function


    ''' <summary>
    ''' Inserts one receivable through its own _incluir and returns that method's integer. The
    ''' invoicing methods in this class treat a returned 0 as failure. No TransactionScope is
    ''' created here, so the insert runs under whatever scope the caller has active.
    ''' </summary>
    Public Function Incluir(ByRef ContaAReceber As ContaAReceberBO) As Integer

        Try
            ' Opened for the permission check and kept open for the insert.
            Me.BDados.AbrirConexao()

            If (Me._acessoPermitido("Incluir") = False) Then
                Throw New ErroGenericoException(String.Format("Usuário não tem permissão para Incluir"))
            End If

            ' Binds the object to this BancoDeDados before inserting.
            ContaAReceber.DefinirBDados(BDados)
            Return ContaAReceber._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection even when _incluir throws.
            Me.BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' Updates one receivable through its own _alterar after the "Alterar" check. Unlike Salvar it
    ''' opens no transaction of its own.
    ''' </summary>
    Public Sub Alterar(ByRef ContaAReceber As ContaAReceberBO)

        Try
            ' Opened for the check and kept open for the update.
            Me.BDados.AbrirConexao()

            If (Me._acessoPermitido("Alterar") = False) Then
                Throw New ErroGenericoException(String.Format("Usuário não tem permissão para Alterar"))
            End If
            ContaAReceber.DefinirBDados(BDados)
            ContaAReceber._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every item in the list, with no change-flag filter, inside one RequiresNew
    ''' transaction. If one _excluir fails, the deletions already made in this call roll back.
    ''' </summary>
    Public Sub Excluir(ByRef ContaAReceberBO As List(Of ContaAReceberBO), Optional IcSincronizando As Boolean = False)
        Try
            ' Opened only for the permission check, then closed before the scope.
            Me.BDados.AbrirConexao()

            If (Me._acessoPermitido("Excluir") = False) Then
                Throw New ErroGenericoException(String.Format("Usuário não tem permissão para excluir"))
            End If

            Me.BDados.FecharConexao()

            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' Each item is rebound to this BancoDeDados, so every deletion uses the connection
                ' opened inside the scope.
                For Each Item In ContaAReceberBO
                    Item.DefinirBDados(BDados)
                    Item._excluir()
                Next
                ' Reached only after every item has been deleted.
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object delete inside its own RequiresNew transaction, after the "Excluir" check.
    ''' </summary>
    Public Sub Excluir(ByRef ContaAReceberBO As ContaAReceberBO, Optional IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If (Me._acessoPermitido("Excluir") = False) Then
                Throw New ErroGenericoException(String.Format("Usuário não tem permissão para excluir"))
            End If

            Me.BDados.FecharConexao()

            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ContaAReceberBO.DefinirBDados(BDados)
                ' A failure here skips Complete, and the scope rolls back.
                ContaAReceberBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Each call builds a new NotaSaidaBP for the CONTAS module with this user. That BP gets its
    ''' own BancoDeDados from the module constructor instead of sharing this one.
    ''' </summary>
    Public Function _NotaSaidaBP() As NotaSaidaBP
        Return New NotaSaidaBP(Comum.Enumerador.ModuloSistema.CONTAS, Me.usuarioVO)
    End Function

    ''' <summary>
    ''' Same pattern as _NotaSaidaBP: a fresh ItemNotaSaidaBP with its own BancoDeDados on every
    ''' call.
    ''' </summary>
    Public Function _ItemNotaSaidaBP() As ItemNotaSaidaBP
        Return New ItemNotaSaidaBP(Comum.Enumerador.ModuloSistema.CONTAS, Me.usuarioVO)
    End Function

    ''' <summary>
    ''' Loads the current user through Contexto._obterUsuario with this BancoDeDados, which is why
    ''' callers open the connection first, and then decides by method name. The five listed names
    ''' return True, and any other name throws ErroGenericoException instead of returning False. For
    ''' example, "Impremir" passes while "Imprimir" throws, so callers must pass these exact
    ''' literals.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim pbResultado As Boolean = False
        ' The user is loaded again on every check, through the already open BancoDeDados.
        Dim pUsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                pbResultado = True
            Case "Incluir"
                pbResultado = True
            Case "Alterar"
                pbResultado = True
            Case "Excluir"
                pbResultado = True
            Case "Impremir"
                pbResultado = True
            Case Else
                ' The message joins the name with the support text; for example, "Salvar" yields
                ' "... modulo  : Salvar procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return pbResultado
    End Function

#Region "CLIENTE"
    ''' <summary>
    ''' A fresh ClienteBP on every call, in the CONTAS module with the same user.
    ''' IncluirFaturamentoAutomatico uses it to read the client's invoicing settings.
    ''' </summary>
    Public Function _ClienteBP() As ClienteBP
        Return New ClienteBP(Comum.Enumerador.ModuloSistema.CONTAS, Me.usuarioVO)
    End Function

#End Region

#Region "BOLETO"
    ''' <summary>
    ''' A fresh BoletoBP on every call. In IncluirFaturamentoAutomatico, Novo and Incluir are
    ''' therefore called on two different instances.
    ''' </summary>
    Public Function _BoletoBP() As BoletoBP
        Return New BoletoBP(Comum.Enumerador.ModuloSistema.CONTAS, Me.usuarioVO)
    End Function
    ''' <summary>
    ''' A fresh CarteiraBoletoBP on every call, used to fetch the next sequence number for a boleto
    ''' portfolio.
    ''' </summary>
    Public Function _CarteiraBoletoBP() As CarteiraBoletoBP
        Return New CarteiraBoletoBP(Comum.Enumerador.ModuloSistema.CONTAS, Me.usuarioVO)
    End Function
#End Region

#Region "Vale"
    ''' <summary>
    ''' A fresh ValeBP on every call, used to mark ValeBO records as invoiced.
    ''' </summary>
    Public Function _ValeBP() As ValeBP
        Return New ValeBP(Comum.Enumerador.ModuloSistema.CONTAS, Me.usuarioVO)
    End Function
#End Region

#Region "Carta Frete"
    ''' <summary>
    ''' A fresh CartaFreteBP on every call, used to mark CartaFreteBO records as invoiced.
    ''' </summary>
    Public Function _CartaFreteBP() As CartaFreteBP
        Return New CartaFreteBP(Comum.Enumerador.ModuloSistema.CONTAS, Me.usuarioVO)
    End Function
#End Region

#End Region

    ''' <summary>
    ''' Este procedimento é reponsável para renegociar a data de prazo de uma conta a receber vencida
    ''' </summary>
    ''' <param name="CdCliente">Este parametro define a pessoa que vai ter o prazo negociado</param>
    ''' <param name="DtPrazo">Nova data de prazo do cliente</param>
    Public Sub ConcederPrazo(ByVal CdCliente As Integer, ByVal DtPrazo As Date)
        ' Unlike most public methods here, no permission check is made. The connection is opened
        ' only for the DAL call and closed in Finally, even when _concederPrazo throws.
        Dim FabricaDAL As IContaAReceberDAL = FabricaDeDados.FabricarContaAReceberDAL()

        Try
            Me.BDados.AbrirConexao()
            FabricaDAL._concederPrazo(Me.BDados, CdCliente, DtPrazo)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Reads one row of counts from the DAL, for an owner code and a receivable code, into a
    ''' QuantidadeFaturamentoVO. If the reader yields no row, the VO is returned as constructed, so
    ''' callers always receive an object and never Nothing.
    ''' </summary>
    Public Function QuantidadeFaturamento(CdPessoaUsuaria As Integer, CdContaAReceber As Integer) As Comum.QuantidadeFaturamentoVO
        Dim FabricaDAL As IContaAReceberDAL = FabricaDeDados.FabricarContaAReceberDAL()
        Dim DataReaderResult As Common.DbDataReader = Nothing
        Dim QuantidadeFaturamentoVO As New Comum.QuantidadeFaturamentoVO

        Try
            ' Opened before the check, since _acessoPermitido reads the user from the database.
            Me.BDados.AbrirConexao()

            If (Me._acessoPermitido("Consultar") = False) Then
                Throw New ErroGenericoException(String.Format("Usuário não tem permissão para consultar"))
            End If

            DataReaderResult = FabricaDAL._quantidadeFaturamento(Me.BDados, CdPessoaUsuaria, CdContaAReceber)

            ' Only the first row is used.
            If DataReaderResult.Read Then
                With QuantidadeFaturamentoVO
                    ' Each Qt_ column maps to the matching VO property, with 0 for NULL. For
                    ' example, a row with Qt_FaturamentoVale NULL and Qt_FaturamentoNfce 3 gives
                    ' QtFaturamentoVale 0 and QtFaturamentoNfce 3.
                    If Not IsDBNull(DataReaderResult("Qt_FaturamentoCupom")) Then
                        .QtFaturamentoCupom = DataReaderResult("Qt_FaturamentoCupom")
                    Else
                        .QtFaturamentoCupom = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Qt_FaturamentoNfce")) Then
                        .QtFaturamentoNfce = DataReaderResult("Qt_FaturamentoNfce")
                    Else
                        .QtFaturamentoNfce = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Qt_FaturamentoCartaFrete")) Then
                        .QtFaturamentoCartaFrete = DataReaderResult("Qt_FaturamentoCartaFrete")
                    Else
                        .QtFaturamentoCartaFrete = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Qt_FaturamentoCartaoCredito")) Then
                        .QtFaturamentoCartaoCredito = DataReaderResult("Qt_FaturamentoCartaoCredito")
                    Else
                        .QtFaturamentoCartaoCredito = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Qt_FaturamentoVale")) Then
                        .QtFaturamentoVale = DataReaderResult("Qt_FaturamentoVale")
                    Else
                        .QtFaturamentoVale = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Qt_FaturamentoFidelidade")) Then
                        .QtFaturamentoFidelidade = DataReaderResult("Qt_FaturamentoFidelidade")
                    Else
                        .QtFaturamentoFidelidade = 0
                    End If

                    If Not IsDBNull(DataReaderResult("Qt_OutrasReceitas")) Then
                        .QtOutrasReceitas = DataReaderResult("Qt_OutrasReceitas")
                    Else
                        .QtOutrasReceitas = 0
                    End If
                End With

            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection, then the reader, on every path.
            Me.BDados.FecharConexao()
            If DataReaderResult IsNot Nothing Then DataReaderResult.Close()
        End Try

        Return QuantidadeFaturamentoVO
    End Function

#Region "Incluir Faturamento"

    ''' <summary>
    ''' Creates one receivable that invoices the client's pending NFC-e notes and marks those notes
    ''' as invoiced. Afterwards, outside the transaction, it may issue an NF-e and a boleto for the
    ''' receivable. The insert and the note updates share one RequiresNew transaction: an empty note
    ''' list, a failed insert or a failed note update leaves the scope uncompleted and rolls both
    ''' back. Returns the new receivable code, or 0 when an early exit returns False, since False
    ''' converts to 0 in this Integer function.
    ''' </summary>
    Public Function IncluirFaturamentoAutomatico(ContaBO As ContaAReceberBO, CarteiraBoletoBO As CarteiraBoletoBO) As Integer

        ' Novo runs before the Try block. It checks "Incluir" and opens and closes the connection
        ' on its own, so a permission failure here escapes before this method's Finally is in
        ' force.
        Dim ContaAReceberNovoBO As ContaAReceberBO = Novo()
        Dim cdContaAReceber As Integer

        ' Replaced by the query result inside the scope. It is declared out here because the NF-e
        ' step after the scope reuses the same note list.
        Dim ListNFCeFaturarBO As New List(Of NotaSaidaBO)

        Try
            ' Second permission check, following the pattern of the other write methods: open,
            ' check, close, then reopen inside the scope.
            Me.BDados.AbrirConexao()
            If (Me._acessoPermitido("Incluir") = False) Then
                Throw New ErroGenericoException(String.Format("Usuário não tem permissão para incluir"))
            End If

            Me.BDados.FecharConexao()

            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                ' Reopened inside the scope, so the note query, the insert and the note updates
                ' all run while the new transaction is active.
                Me.BDados.AbrirConexao()

                ' Only ContaBO.CdPessoaUsuaria, DtEmissao and CdPessoa come from the caller's
                ' object; the other arguments are fixed literals.
                ListNFCeFaturarBO = _NotaSaidaBP().ConsultarNFCeAFaturar(ContaBO.CdPessoaUsuaria, #12:00:00 AM#, #12:00:00 AM#, ContaBO.DtEmissao, ContaBO.CdPessoa, 0)

                ' An empty result aborts before any insert. The exception leaves the Using block
                ' without Complete and reaches the outer generic Catch, which rethrows it.
                If ListNFCeFaturarBO.Count <= 0 Then
                    Throw New ErroGenericoException("Não encontrado NFCe para faturar para o cliente " & CStr(ContaBO.CdPessoa) & " - " & ContaBO.NmPessoa)
                End If

                Try
                    With ContaAReceberNovoBO
                        ' The owner code comes from Contexto, not from ContaBO, even though the
                        ' note query above used ContaBO.CdPessoaUsuaria.
                        .CdPessoaUsuaria = Contexto.CdPessoaUsuaria ' int
                        .CdContaAReceber = 0
                        .CdTipoContaAReceber = 1 ' tinyint nao nulo
                        .CdBanco = 0 ' int
                        .CdAgencia = 0 ' int
                        .CdConta = String.Empty
                        .NmIdDocumento = String.Empty ' varchar
                        ' Emission and launch dates are today's date, while the due dates and the
                        ' debit are copied from ContaBO.
                        .DtEmissao = Now.Date ' smalldatetime nao nulo
                        ' Integer.Parse(1) converts the number to text and back, giving 1. The
                        ' same holds for the 10 and the 2 assigned to CdOrigem and
                        ' NoTipoFaturamento below.
                        .NoSituacaoPagamento = Integer.Parse(1) ' tinyint nao nulo
                        ' Due dates are taken unchanged from ContaBO.
                        .DtVencimento = ContaBO.DtVencimento ' smalldatetime
                        .QtDiasPro = 0 ' int
                        .DtVencPro = ContaBO.DtVencPro ' smalldatetime
                        .TxMora = 0 ' numeric
                        .VlDebito = ContaBO.VlDebito ' numeric
                        .VlDesPag = 0 ' numeric
                        .VlAcrPag = 0 ' numeric
                        .VlPagamentos = 0 ' numeric
                        ' The balance starts equal to the debit, because no payment, discount or
                        ' addition exists yet. With VlDebito 250.00, VlSaldo is 250.00 and
                        ' VlPagamentos is 0.
                        .VlSaldo = ContaBO.VlDebito ' numeric
                        .DtLanc = Now.Date ' smalldatetime
                        .IcEFechamento = True ' bit
                        .DtProCarCob = #12:00:00 AM# ' smalldatetime
                        ' TpProCarCob receives the text "1" rather than a number.
                        .TpProCarCob = "1" ' char
                        .DtBloqueioCredito = #12:00:00 AM# ' smalldatetime
                        .DtIncNegativo = #12:00:00 AM# ' smalldatetime
                        .DtExcNegativo = #12:00:00 AM# ' smalldatetime
                        ' The due date plus the company's QtDiasConCobIns from Contexto; with a
                        ' setting of 30, the date lands 30 days after DtVencimento.
                        .DtIncInsoluvel = ContaBO.DtVencimento.AddDays(Contexto.EmpresaUsuariaBO.QtDiasConCobIns) ' smalldatetime
                        .FlLiberarXdiasJuros = 0 ' tinyint
                        .CdOrigem = Integer.Parse(10)
                        .CdRecebimentoOrigem = 0 ' tinyint
                        .CdPessoa = ContaBO.CdPessoa ' int
                        .CdCarCob = ContaBO.CdCarCob ' int
                        ' The employee code and name come from the logged-in user held by
                        ' Contexto.
                        .CdFuncionario = Integer.Parse(Contexto.UsuarioBO.CdFuncionario) ' int
                        .NmFuncionario = Contexto.UsuarioBO.NmFuncionario ' varchar
                        .VlComJuros = 0 ' numeric
                        .QtDiasAtraso = 0 ' int
                        .CdCmc7 = String.Empty ' varchar
                        ' A fixed observation text marks receivables created by this method.
                        .DsObservacao = "FATURA NFCe" ' text
                        .CdPessoaAvalista = 0 ' int
                        ' Assigning 0 to this flag converts it to False.
                        .IcAvalista = 0 ' bit
                        .CdBancoContrapartida = 0 ' int
                        .CdAgenciaContrapartida = 0 ' int
                        .CdContaContrapartida = 0 ' int
                        .NoLanCcBancaria = 0 ' int
                        .NoTipoFaturamento = Integer.Parse(2)
                        .IcLancamentoFeitoPeloSistema = True
                        ' Marks the object as a new record for the BO layer.
                        .NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.INCLUSAO
                    End With
                    ' Incluir opens and closes the connection itself; called here, it runs while
                    ' the scope is active.
                    cdContaAReceber = Incluir(ContaAReceberNovoBO)
                    ' Returning inside the Using block skips scope.Complete, so nothing from this
                    ' transaction is committed, and the caller receives 0.
                    If cdContaAReceber = 0 Then Return False
                Catch ex As Exception
                    ' Any insert failure, including a validation error, is replaced by this
                    ' generic message. The outer ErroValidacaoException handler therefore never
                    ' sees an error raised by Incluir.
                    Throw New ErroGenericoException("Erro ao incluir conta a receber para o cliente " & CStr(ContaBO.CdPessoa) & " - " & ContaBO.NmPessoa)
                End Try

                Try
                    ' The loop runs over a list already known to be non-empty.
                    For Each NotaFiscal As NotaSaidaBO In ListNFCeFaturarBO
                        ' Each note is updated through a new NotaSaidaBP instance, passing the
                        ' fixed value 104, the note number and the new receivable code.
                        _NotaSaidaBP().AlterarNotaParaFaturada(Contexto.CdPessoaUsuaria, 104, NotaFiscal.NoNota, cdContaAReceber)
                    Next
                Catch ex As ErroValidacaoException
                    ' A validation error on any note returns 0 without Complete, which rolls back
                    ' the receivable and the notes already updated.
                    Return False
                Catch ex As Exception
                    Throw New ErroGenericoException("Erro ao alterar NFCe para faturada. Cliente " & CStr(ContaBO.CdPessoa) & " - " & ContaBO.NmPessoa)
                End Try

                ' Commit point for the receivable and all the note updates. Everything after this
                ' Using block runs outside the transaction.
                scope.Complete()
            End Using

            ' The client is read after the commit, so a failure from here on leaves the receivable
            ' and the invoiced notes in place.
            Dim ClienteBO As ClienteBO = _ClienteBP().Obter(ContaBO.CdPessoa, Contexto.CdPessoaUsuaria)

            ' Only clients whose NoTipoEnvioNF equals 12 get an NF-e generated from the invoiced
            ' notes.
            If ClienteBO.NoTipoEnvioNF = 12 Then
                Try
                    ' Distinct note numbers joined with commas: notes 10, 11 and 10 give "10,11".
                    Dim nfceIds = (From NFCe In ListNFCeFaturarBO Select NFCe.NoNota).Distinct()
                    ' Fetches the items of all the notes in one call, using the comma-joined list.
                    Dim itensNfce As List(Of ItemNotaSaidaBO) = _ItemNotaSaidaBP().ObterItensDeNfce(Contexto.CdPessoaUsuaria, String.Join(",", nfceIds))

                    Dim itensNfceFatura As New List(Of ItemNotaSaidaBO)

                    For Each Item In ListNFCeFaturarBO
                        ' Items are also fetched note by note with the fixed value 104. Both item
                        ' lists then go to IncluirNfeDeContaAReceber, together with the new
                        ' receivable and a text such as "FATURA: 1234".
                        Dim ItensNovo As List(Of ItemNotaSaidaBO) = _NotaSaidaBP().ConsultarItemNotaSaida(Contexto.CdPessoaUsuaria, 104, Item.NoNota)
                        itensNfceFatura.AddRange(ItensNovo)
                    Next
                    _NotaSaidaBP().IncluirNfeDeContaAReceber(Contexto.CdPessoaUsuaria, ContaAReceberNovoBO, itensNfce, "FATURA: " & cdContaAReceber.ToString, itensNfceFatura)
                Catch ex As ErroValidacaoException
                    ' A validation error skips the NF-e but still returns the committed receivable
                    ' code.
                    Return cdContaAReceber
                Catch ex As Exception
                    Throw New ErroGenericoException("Erro ao incluir a Nota fiscal do conta a receber. Cliente " & CStr(ContaBO.CdPessoa) & " - " & ContaBO.NmPessoa)
                End Try
            End If

            ' A boleto is created only when a portfolio was supplied and the client's
            ' IcGerarBoletoNoFaturamento flag is set.
            If CarteiraBoletoBO IsNot Nothing AndAlso ClienteBO.IcGerarBoletoNoFaturamento Then
                Try
                    ' Novo on a fresh BoletoBP supplies the empty boleto object to fill.
                    Dim BoletoBO As BoletoBO = Me._BoletoBP().Novo

                    With BoletoBO
                        .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                        .NmCarteiraBoleto = CarteiraBoletoBO.NmCarteiraBoleto
                        .CdContaAReceber = cdContaAReceber
                        .CdBanco = CarteiraBoletoBO.CdBanco
                        .CdAgencia = CarteiraBoletoBO.CdAgencia
                        .CdConta = CarteiraBoletoBO.CdConta
                        .CdCarteiraBoleto = CarteiraBoletoBO.CdCarteiraBoleto
                        ' The generation date is today, and the due date is copied from
                        ' ContaBO.DtVencimento.
                        .DtGeracaoBoleto = Now.Date ' smalldatetime
                        .DtVencimento = ContaBO.DtVencimento ' smalldatetime
                        If CarteiraBoletoBO.CdCarteiraBoleto = 1 Then
                            ' Portfolio 1 pads the next number to 7 digits, and any other
                            ' portfolio pads it to 8. A next number of 42 becomes "0000042" or
                            ' "00000042".
                            .DsNossoNumero = Me._CarteiraBoletoBP.ObterNoProximoNossoNumero(CarteiraBoletoBO.CdCarteiraBoleto).ToString.PadLeft(7, "0")
                        Else
                            .DsNossoNumero = Me._CarteiraBoletoBP.ObterNoProximoNossoNumero(CarteiraBoletoBO.CdCarteiraBoleto).ToString.PadLeft(8, "0")
                        End If
                        ' The document text is the receivable code padded to 10 digits, so 1234
                        ' gives "0000001234". PadLeft never truncates, so a longer code stays as
                        ' it is.
                        .DsDocumento = cdContaAReceber.ToString.PadLeft(10, "0")
                        .NoSituacao = 1 ' smallint
                        .NoAndamentoBoleto = 1 ' int
                        ' The debit times the rate percentage, divided by 30 and rounded to 3
                        ' decimals. A debit of 1000 at rate 2 gives 1000*2/100/30 = 0.6666...,
                        ' stored as 0.667.
                        .VlMoraDia = Math.Round(ContaBO.VlDebito * CarteiraBoletoBO.TxDeJurosAposVencimento / 100 / 30, 3) ' numeric
                        ' A flat percentage of the debit, rounded to 3 decimals: 1000 at rate 2
                        ' gives 20.000.
                        .VlMulta = Math.Round(ContaBO.VlDebito * CarteiraBoletoBO.TxDeMultaAposVencimento / 100, 3) ' numeric
                        .NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.INCLUSAO
                    End With

                    ' Inserted through a new BoletoBP instance, separate from the one that created
                    ' BoletoBO.
                    Me._BoletoBP().Incluir(BoletoBO)

                Catch ex As ErroValidacaoException
                    ' A validation error skips the boleto but still returns the receivable code.
                    Return cdContaAReceber
                Catch ex As Exception
                    Throw New ErroGenericoException("Erro ao incluir o boleto de conta a receber. Cliente " & CStr(ContaBO.CdPessoa) & " - " & ContaBO.NmPessoa)
                End Try
            End If

        Catch ex As ErroValidacaoException
            ' A validation error that reaches this level returns 0; all other exceptions are
            ' rethrown.
            Return False
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection on every path, including the early returns inside the scope.
            Me.BDados.FecharConexao()
        End Try

        ' The normal result: the code of the receivable created and committed above.
        Return cdContaAReceber
    End Function

#Region "Faturamento Tipo VALE"
    ''' <summary>
    ''' Inserts the caller-built ContaBO as a receivable and marks the given ValeBO records as
    ''' invoiced against it, both inside one RequiresNew transaction. A zero insert result returns 0
    ''' without committing. Any other failure in either step becomes an ErroGenericoException, and
    ''' the transaction rolls back.
    ''' </summary>
    Public Function IncluirContaReceberFaturamentoVale(ContaBO As ContaAReceberBO, ListValeBO As List(Of ValeBO)) As Integer
        Dim ContaAReceber As Integer
        Try
            Me.BDados.AbrirConexao()

            If (Me._acessoPermitido("Incluir") = False) Then
                Throw New ErroGenericoException(String.Format("Usuário não tem permissão para incluir"))
            End If

            Me.BDados.FecharConexao()
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                ' Reopened inside the scope, so the insert and the ValeBO update run under the new
                ' transaction.
                Me.BDados.AbrirConexao()

                Try
                    ' Incluir checks "Incluir" again and binds ContaBO to this BancoDeDados before
                    ' inserting.
                    ContaAReceber = Incluir(ContaBO)
                    If ContaAReceber = 0 Then Return False
                Catch ex As Exception
                    Throw New ErroGenericoException("Erro ao incluir conta a receber para o cliente " & CStr(ContaBO.CdPessoa) & " - " & ContaBO.NmPessoa)
                End Try

                Try
                    ' Vale codes are joined with commas; codes 5, 8 and 13 give "5,8,13".
                    Dim ValesId = (From Vale In ListValeBO Select Vale.CdVale)
                    ' A False result is turned into an exception, so scope.Complete is skipped and
                    ' the insert above rolls back.
                    If Not _ValeBP().AlterarValeParaFaturado(ContaBO.CdPessoaUsuaria, ContaAReceber, String.Join(",", ValesId)) Then
                        Throw New ErroGenericoException("Erro ao alterar vale para faturado. Cliente " & CStr(ContaBO.CdPessoa) & " - " & ContaBO.NmPessoa)
                    End If

                Catch ex As Exception
                    ' This handler also catches the exception thrown just above and rethrows one
                    ' with the same message.
                    Throw New ErroGenericoException("Erro ao alterar vale para faturado. Cliente " & CStr(ContaBO.CdPessoa) & " - " & ContaBO.NmPessoa)
                End Try

                ' Commits the receivable and the ValeBO updates together.
                scope.Complete()
            End Using


        Catch ex As ErroValidacaoException
            ' Returns 0 for a validation error that escaped to this level.
            Return False
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
        ' The code returned by Incluir for the committed receivable.
        Return ContaAReceber
    End Function
#End Region

#Region "Faturamento Tipo CTE"
    ''' <summary>
    ''' Same flow as IncluirContaReceberFaturamentoVale, but the records marked as invoiced are
    ''' CartaFreteBO entries identified by CdSequencialCartaFrete.
    ''' </summary>
    Public Function IncluirContaReceberFaturamentoCartaFrete(ContaBO As ContaAReceberBO, ListCartaFreteBO As List(Of CartaFreteBO)) As Integer
        Dim ContaAReceber As Integer
        Try
            Me.BDados.AbrirConexao()

            If (Me._acessoPermitido("Incluir") = False) Then
                Throw New ErroGenericoException(String.Format("Usuário não tem permissão para incluir"))
            End If

            Me.BDados.FecharConexao()
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                ' Reopened inside the scope, so the insert and the CartaFreteBO update share the
                ' new transaction.
                Me.BDados.AbrirConexao()

                Try
                    ' A 0 from Incluir returns 0 without a commit.
                    ContaAReceber = Incluir(ContaBO)
                    If ContaAReceber = 0 Then Return False
                Catch ex As Exception
                    Throw New ErroGenericoException("Erro ao incluir conta a receber para o cliente " & CStr(ContaBO.CdPessoa) & " - " & ContaBO.NmPessoa)
                End Try

                Try
                    ' Sequential codes joined with commas; codes 3 and 4 give "3,4".
                    Dim CartaFreteId = (From CartaFrete In ListCartaFreteBO Select CartaFrete.CdSequencialCartaFrete)
                    ' A False result from the update throws, so the whole transaction rolls back.
                    If Not _CartaFreteBP().AlterarCartaFreteParaFaturado(ContaBO.CdPessoaUsuaria, ContaAReceber, String.Join(",", CartaFreteId)) Then
                        Throw New ErroGenericoException("Erro ao alterar Carta Frete para faturado. Cliente " & CStr(ContaBO.CdPessoa) & " - " & ContaBO.NmPessoa)
                    End If

                Catch ex As Exception
                    Throw New ErroGenericoException("Erro ao alterar Carta Frete para faturado. Cliente " & CStr(ContaBO.CdPessoa) & " - " & ContaBO.NmPessoa)
                End Try

                ' Commit point for the receivable and the CartaFreteBO updates.
                scope.Complete()
            End Using


        Catch ex As ErroValidacaoException
            Return False
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection on every path.
            Me.BDados.FecharConexao()
        End Try
        Return ContaAReceber
    End Function
#End Region

#End Region

    ''' <summary>
    ''' Returns the decimal total the DAL computes for a client's overdue receivables, with the
    ''' connection handling wrapped around _consultarValorDasContasVencida. No permission check is
    ''' made.
    ''' </summary>
    Public Function ConsultarValorDasContasVencida(CdPessoaUsuaria As Integer, CdPessoa As Integer) As Decimal
        'Garantindo que não vai ficar mais de uma conexão aberta na hora de validar.
        Try
            Me.BDados.AbrirConexao()
            ' The return value is computed before Finally closes the connection.
            Return _consultarValorDasContasVencida(CdPessoaUsuaria, CdPessoa)
        Catch ex As ErroValidacaoException
            ' Only ErroValidacaoException is caught and rethrown. Other exceptions propagate
            ' unchanged, and Finally runs either way.
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Public variant with no connection handling. The caller must already have BDados open, as
    ''' ConsultarValorDasContasVencida ensures, or reuse a connection it already holds.
    ''' </summary>
    Public Function _consultarValorDasContasVencida(CdPessoaUsuaria As Integer, CdPessoa As Integer) As Decimal
        Dim FabricaDAL As IContaAReceberDAL = FabricaDeDados.FabricarContaAReceberDAL()

        ' The DAL receives this instance's BancoDeDados directly.
        Return FabricaDAL._consultarValorDasContasVencida(Me.BDados, CdPessoaUsuaria, CdPessoa)
    End Function

End Class
