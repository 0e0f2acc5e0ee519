' Loads cash-register records (CaixaBO) for the module and user given at construction, each
' populated from a data reader. A constructor picks or receives the BancoDeDados that every later
' call uses, and the parameterless constructor always throws, so every usable instance carries a
' module-specific or caller-supplied connection. Consultar gets an ICaixaDAL from FabricaDeDados
' and opens the connection. It then checks _acessoPermitido("Consultar") and passes its filters to
' the DAL. Each row becomes a CaixaBO with neutral defaults for null columns, and the connection
' and reader are closed in Finally whether the call succeeds or throws.
Partial Public Class CaixaBP


#Region "Atributos"
    ''' <summary>
    ''' Holds the connection wrapper every method uses; set only by the two parameterised
    ''' constructors and exposed read-only through BDados.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' The user passed in at construction; it is stored as given and exposed read-only through
    ''' usuarioVO.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

    ''' <summary>
    ''' Declared with the AndamentoCaixaEventHandler delegate type; subscribers attach through the
    ''' usual AddHandler/WithEvents mechanism.
    ''' </summary>
    Public Event AndamentoCaixa As AndamentoCaixaEventHandler

#End Region

#Region "Construtores"
    ''' <summary>
    ''' Always throws ContrutorBPSemModuloException, so an instance can never exist without a module
    ''' or an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe CaixaBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Each listed module value gets a new BancoDeDados built for that same module. A value
    ''' matching none of the cases leaves _BDados as Nothing, while the user is still stored. The
    ''' parameters are ByRef but are only read here.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorPosSitef
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorPosSitef)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Administrativo
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Administrativo)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Frente_de_Caixa
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Frente_de_Caixa)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Faturamento
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Faturamento)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Financeiro
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Financeiro)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Gerencial
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Gerencial)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Lava_a_Jato
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Lava_a_Jato)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Restaurante
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Restaurante)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Oficina_Veicular
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Oficina_Veicular)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Suporte
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Suporte)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Portaria
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Portaria)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Faturamento_NFSe
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Faturamento_NFSe)
        End Select
        ' Runs after the Select for every module value, so the user is set even when no connection
        ' was created.
        Me._usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Both fields end up referring to the caller's objects, so this instance shares the caller's
    ''' BancoDeDados. Opening or closing it here affects the caller's connection too.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Propriedades"
    ''' <summary>
    ''' Conexão de Banco de Dados da Classe Caixa
    ''' </summary>
    ''' <value>Model.BancoDeDados</value>
    ''' <returns>Model.BancoDeDados</returns>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            ' Consultar reads the connection through this property rather than the field, so both
            ' always yield the same object.
            Return Me._BDados
        End Get
    End Property
    ''' <summary>
    ''' Usuário que está logado no Sistema
    ''' </summary>
    ''' <value>Comum.UsuarioVO</value>
    ''' <returns>Comum.UsuarioVO</returns>
    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property
    Private _idConexaoCarregada As Integer
#End Region

#Region "Métodos"

    ''' <summary>
    ''' Procedimento responsável por Consultar (Select) da base de dados
    ''' </summary>
    ''' <param name="CdCaixa">Integer - Campo ChavePrimaria</param>
    ''' <param name="CdFuncionario">Integer</param>
    ''' <param name="CdPessoaUsuaria">Integer</param>
    ''' <param name="CdSituacao">Byte</param>
    ''' <param name="DtAbertura">Date</param>
    ''' <param name="DtAberturaInicial">Date</param>
    ''' <param name="DtAberturaFinal">Date</param>
    ''' <param name="DtFechamentoInicial">Date</param>
    ''' <param name="DtFechamentoFinal">Date</param>
    ''' <param name="NmFuncionario">String</param>
    ''' <param name="NoSequencial">Byte</param>
    ''' <param name="DsSituacao">String</param>
    ''' <param name="IcUniaoDeCaixa">Integer</param>
    ''' <returns>
    ''' List(Of Model.CaixaBO)
    ''' </returns>
    Public Function Consultar(Optional ByVal CdCaixa As Integer = 0, _
                        Optional ByVal CdFuncionario As Integer = 0, _
                        Optional ByVal CdPessoaUsuaria As Integer = 0, _
                        Optional ByVal CdSituacao As Byte = 0, _
                        Optional ByVal DtAbertura As Date = Nothing, _
                        Optional ByVal DtAberturaInicial As Date = Nothing, _
                        Optional ByVal DtAberturaFinal As Date = Nothing, _
                        Optional ByVal DtFechamentoInicial As Date = Nothing, _
                        Optional ByVal DtFechamentoFinal As Date = Nothing, _
                        Optional ByVal NmFuncionario As String = "", _
                        Optional ByVal NoSequencial As Byte = 0, _
                        Optional ByVal DsSituacao As String = "", _
                        Optional ByVal IcUniaoDeCaixa As Integer = -1 _
                        ) As List(Of CaixaBO)

        ' A fresh DAL is obtained from the factory on every call; no DAL is kept between calls.
        Dim dal As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()

        ' Starts as Nothing so the Finally block can tell whether _consultar ever returned a
        ' reader before it tries to close one.
        Dim drdReader As Common.DbDataReader = Nothing
        Dim retorno As List(Of CaixaBO) = New List(Of CaixaBO)

        Try

            ' The connection is opened before the permission check. A permission failure therefore
            ' still passes through Finally, which closes it.
            Me.BDados.AbrirConexao()

            ' When _acessoPermitido("Consultar") returns False, ErroGenericoException is thrown
            ' and no query is sent to the DAL.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Filters are forwarded unchanged and in declaration order. The DAL decides how the
            ' defaults are treated: 0 for codes, Nothing for dates, empty string for text, and -1
            ' (not 0) for IcUniaoDeCaixa.
            drdReader = dal._consultar(Me.BDados, CdCaixa, CdFuncionario, CdPessoaUsuaria, CdSituacao, DtAbertura, DtAberturaInicial, DtAberturaFinal, DtFechamentoInicial, DtFechamentoFinal, NmFuncionario, NoSequencial, DsSituacao, IcUniaoDeCaixa)

            ' Each row read yields exactly one CaixaBO. A query with no rows leaves retorno as an
            ' empty list rather than Nothing.
            Do While drdReader.Read()

                ' Every record is built on the same BDados as this object, so records created here
                ' share its connection wrapper.
                Dim cx As CaixaBO = New CaixaBO(Me.BDados)

                With cx
                    ' Every column follows the same rule: copy the value when it is not DBNull,
                    ' otherwise use a neutral default. Codes and amounts become 0, dates become
                    ' Nothing, text becomes String.Empty and Ic flags become False. Reading a
                    ' column name the result set lacks makes the indexer throw, which aborts the
                    ' whole load.
                    If drdReader("Cd_Caixa") IsNot DBNull.Value Then
                        ' The reader returns Object, so the assignment depends on VB's implicit
                        ' conversion. A column whose type cannot convert to the property's type
                        ' throws InvalidCastException.
                        .CdCaixa = drdReader("Cd_Caixa")
                    Else
                        .CdCaixa = 0
                    End If
                    If drdReader("Cd_Funcionario") IsNot DBNull.Value Then
                        .CdFuncionario = drdReader("Cd_Funcionario")
                    Else
                        .CdFuncionario = 0
                    End If
                    ' The ControladorEstoquePv and EstoquePvAnterior columns each come as a code,
                    ' an opening date and a sequence number. Each of those columns is defaulted
                    ' independently, so one can be null while the others are not.
                    If drdReader("Cd_FuncionarioControladorEstoquePv") IsNot DBNull.Value Then
                        .CdFuncionarioControladorEstoquePv = drdReader("Cd_FuncionarioControladorEstoquePv")
                    Else
                        .CdFuncionarioControladorEstoquePv = 0
                    End If
                    If drdReader("Cd_FuncionarioEstoquePvAnterior") IsNot DBNull.Value Then
                        .CdFuncionarioEstoquePvAnterior = drdReader("Cd_FuncionarioEstoquePvAnterior")
                    Else
                        .CdFuncionarioEstoquePvAnterior = 0
                    End If
                    If drdReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = drdReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If drdReader("Cd_Situacao") IsNot DBNull.Value Then
                        .CdSituacao = drdReader("Cd_Situacao")
                    Else
                        .CdSituacao = 0
                    End If
                    If drdReader("Cd_TipoCaixa") IsNot DBNull.Value Then
                        .CdTipoCaixa = drdReader("Cd_TipoCaixa")
                    Else
                        .CdTipoCaixa = 0
                    End If
                    ' For a null Dt_Abertura the property gets Nothing, which for a VB Date is its
                    ' default value of 01/01/0001 00:00:00, not a null reference.
                    If drdReader("Dt_Abertura") IsNot DBNull.Value Then
                        .DtAbertura = drdReader("Dt_Abertura")
                    Else
                        .DtAbertura = Nothing
                    End If
                    If drdReader("Dt_AberturaControladorEstoquePv") IsNot DBNull.Value Then
                        .DtAberturaControladorEstoquePv = drdReader("Dt_AberturaControladorEstoquePv")
                    Else
                        .DtAberturaControladorEstoquePv = Nothing
                    End If
                    If drdReader("Dt_AberturaEstoquePvAnterior") IsNot DBNull.Value Then
                        .DtAberturaEstoquePvAnterior = drdReader("Dt_AberturaEstoquePvAnterior")
                    Else
                        .DtAberturaEstoquePvAnterior = Nothing
                    End If
                    If drdReader("Dt_Fechamento") IsNot DBNull.Value Then
                        .DtFechamento = drdReader("Dt_Fechamento")
                    Else
                        .DtFechamento = Nothing
                    End If
                    If drdReader("Dt_LancamentoCaixaGeral") IsNot DBNull.Value Then
                        .DtLancamentoCaixaGeral = drdReader("Dt_LancamentoCaixaGeral")
                    Else
                        .DtLancamentoCaixaGeral = Nothing
                    End If
                    ' The Fl_ columns are defaulted to the number 0, not False, so the properties
                    ' receive a numeric zero when the column is null.
                    If drdReader("Fl_Conferido") IsNot DBNull.Value Then
                        .FlConferido = drdReader("Fl_Conferido")
                    Else
                        .FlConferido = 0
                    End If
                    If drdReader("Fl_Recebimentos") IsNot DBNull.Value Then
                        .FlRecebimentos = drdReader("Fl_Recebimentos")
                    Else
                        .FlRecebimentos = 0
                    End If
                    If drdReader("Fl_TotCombustiveisVendidos") IsNot DBNull.Value Then
                        .FlTotCombustiveisVendidos = drdReader("Fl_TotCombustiveisVendidos")
                    Else
                        .FlTotCombustiveisVendidos = 0
                    End If
                    If drdReader("Fl_TotContasRec") IsNot DBNull.Value Then
                        .FlTotContasRec = drdReader("Fl_TotContasRec")
                    Else
                        .FlTotContasRec = 0
                    End If
                    If drdReader("Fl_TotProdutosVend") IsNot DBNull.Value Then
                        .FlTotProdutosVend = drdReader("Fl_TotProdutosVend")
                    Else
                        .FlTotProdutosVend = 0
                    End If
                    If drdReader("Fl_TotServicos") IsNot DBNull.Value Then
                        .FlTotServicos = drdReader("Fl_TotServicos")
                    Else
                        .FlTotServicos = 0
                    End If
                    If drdReader("Fl_VendaCredito") IsNot DBNull.Value Then
                        .FlVendaCredito = drdReader("Fl_VendaCredito")
                    Else
                        .FlVendaCredito = 0
                    End If
                    ' Opening and closing times are read as separate Hr_ columns and default to an
                    ' empty string, independently of the Dt_ date columns.
                    If drdReader("Hr_Abertura") IsNot DBNull.Value Then
                        .HrAbertura = drdReader("Hr_Abertura")
                    Else
                        .HrAbertura = String.Empty
                    End If
                    If drdReader("Hr_Fechamento") IsNot DBNull.Value Then
                        .HrFechamento = drdReader("Hr_Fechamento")
                    Else
                        .HrFechamento = String.Empty
                    End If
                    ' Ic_Sincronizado defaults to False when null, matching the boolean default
                    ' used later for Ic_UniaoDeCaixa.
                    If drdReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = drdReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    ' The No_Modo columns default to 0 when null, so a record with no stored
                    ' calculation or stock-control mode carries mode 0.
                    If drdReader("No_ModoCalculoDinheiroNoCaixaVendasRecebimentos") IsNot DBNull.Value Then
                        .NoModoCalculoDinheiroNoCaixaVendasRecebimentos = drdReader("No_ModoCalculoDinheiroNoCaixaVendasRecebimentos")
                    Else
                        .NoModoCalculoDinheiroNoCaixaVendasRecebimentos = 0
                    End If
                    If drdReader("No_ModoControleEstoqueProdutos") IsNot DBNull.Value Then
                        .NoModoControleEstoqueProdutos = drdReader("No_ModoControleEstoqueProdutos")
                    Else
                        .NoModoControleEstoqueProdutos = 0
                    End If
                    ' No_Sequencial defaults to 0. Since the Consultar filter for it also defaults
                    ' to 0, a loaded 0 can mean either a null column or a stored zero.
                    If drdReader("No_Sequencial") IsNot DBNull.Value Then
                        .NoSequencial = drdReader("No_Sequencial")
                    Else
                        .NoSequencial = 0
                    End If
                    If drdReader("No_SequencialControladorEstoquePv") IsNot DBNull.Value Then
                        .NoSequencialControladorEstoquePv = drdReader("No_SequencialControladorEstoquePv")
                    Else
                        .NoSequencialControladorEstoquePv = 0
                    End If
                    If drdReader("No_SequencialEstoquePvAnterior") IsNot DBNull.Value Then
                        .NoSequencialEstoquePvAnterior = drdReader("No_SequencialEstoquePvAnterior")
                    Else
                        .NoSequencialEstoquePvAnterior = 0
                    End If
                    ' Every Vl_ amount defaults to 0, so totals computed over the returned list
                    ' count null amounts as zero. For example, rows with Vl_Resultado of 150, null
                    ' and 50 sum to 200.
                    If drdReader("Vl_AbastecimentosPendentes") IsNot DBNull.Value Then
                        .VlAbastecimentosPendentes = drdReader("Vl_AbastecimentosPendentes")
                    Else
                        .VlAbastecimentosPendentes = 0
                    End If
                    If drdReader("Vl_Comissao") IsNot DBNull.Value Then
                        .VlComissao = drdReader("Vl_Comissao")
                    Else
                        .VlComissao = 0
                    End If
                    If drdReader("Vl_CredOutroCaixa") IsNot DBNull.Value Then
                        .VlCredOutroCaixa = drdReader("Vl_CredOutroCaixa")
                    Else
                        .VlCredOutroCaixa = 0
                    End If
                    If drdReader("Vl_DebOutroCaixa") IsNot DBNull.Value Then
                        .VlDebOutroCaixa = drdReader("Vl_DebOutroCaixa")
                    Else
                        .VlDebOutroCaixa = 0
                    End If
                    If drdReader("Vl_DescontoCF") IsNot DBNull.Value Then
                        .VlDescontoCF = drdReader("Vl_DescontoCF")
                    Else
                        .VlDescontoCF = 0
                    End If
                    ' Vl_Diferenca is copied as stored. Nothing here recomputes it from the
                    ' credit, debit or other totals read in the same row.
                    If drdReader("Vl_Diferenca") IsNot DBNull.Value Then
                        .VlDiferenca = drdReader("Vl_Diferenca")
                    Else
                        .VlDiferenca = 0
                    End If
                    If drdReader("Vl_FaltaSangria") IsNot DBNull.Value Then
                        .VlFaltaSangria = drdReader("Vl_FaltaSangria")
                    Else
                        .VlFaltaSangria = 0
                    End If
                    If drdReader("Vl_OutrosCreditos") IsNot DBNull.Value Then
                        .VlOutrosCreditos = drdReader("Vl_OutrosCreditos")
                    Else
                        .VlOutrosCreditos = 0
                    End If
                    If drdReader("Vl_OutrosDebitos") IsNot DBNull.Value Then
                        .VlOutrosDebitos = drdReader("Vl_OutrosDebitos")
                    Else
                        .VlOutrosDebitos = 0
                    End If
                    If drdReader("Vl_Recebimentos") IsNot DBNull.Value Then
                        .VlRecebimentos = drdReader("Vl_Recebimentos")
                    Else
                        .VlRecebimentos = 0
                    End If
                    If drdReader("Vl_Resultado") IsNot DBNull.Value Then
                        .VlResultado = drdReader("Vl_Resultado")
                    Else
                        .VlResultado = 0
                    End If
                    If drdReader("Vl_SobraSangria") IsNot DBNull.Value Then
                        .VlSobraSangria = drdReader("Vl_SobraSangria")
                    Else
                        .VlSobraSangria = 0
                    End If
                    If drdReader("Vl_Suprimento") IsNot DBNull.Value Then
                        .VlSuprimento = drdReader("Vl_Suprimento")
                    Else
                        .VlSuprimento = 0
                    End If
                    If drdReader("Vl_TotCombustiveisVend") IsNot DBNull.Value Then
                        .VlTotCombustiveisVend = drdReader("Vl_TotCombustiveisVend")
                    Else
                        .VlTotCombustiveisVend = 0
                    End If
                    If drdReader("Vl_TotContasRec") IsNot DBNull.Value Then
                        .VlTotContasRec = drdReader("Vl_TotContasRec")
                    Else
                        .VlTotContasRec = 0
                    End If
                    If drdReader("Vl_TotCreditos") IsNot DBNull.Value Then
                        .VlTotCreditos = drdReader("Vl_TotCreditos")
                    Else
                        .VlTotCreditos = 0
                    End If
                    If drdReader("Vl_TotDebitos") IsNot DBNull.Value Then
                        .VlTotDebitos = drdReader("Vl_TotDebitos")
                    Else
                        .VlTotDebitos = 0
                    End If
                    If drdReader("Vl_TotProdutosVend") IsNot DBNull.Value Then
                        .VlTotProdutosVend = drdReader("Vl_TotProdutosVend")
                    Else
                        .VlTotProdutosVend = 0
                    End If
                    If drdReader("Vl_TotServicos") IsNot DBNull.Value Then
                        .VlTotServicos = drdReader("Vl_TotServicos")
                    Else
                        .VlTotServicos = 0
                    End If
                    If drdReader("Vl_Vales") IsNot DBNull.Value Then
                        .VlVales = drdReader("Vl_Vales")
                    Else
                        .VlVales = 0
                    End If
                    If drdReader("Vl_VendaCredito") IsNot DBNull.Value Then
                        .VlVendaCredito = drdReader("Vl_VendaCredito")
                    Else
                        .VlVendaCredito = 0
                    End If
                    ' Vl_AjusteSangria is read after the other amounts, but the order of these
                    ' blocks only affects when each property is set, not the result.
                    If drdReader("Vl_AjusteSangria") IsNot DBNull.Value Then
                        .VlAjusteSangria = drdReader("Vl_AjusteSangria")
                    Else
                        .VlAjusteSangria = 0
                    End If
                    ' The descriptive text columns default to String.Empty, so callers can use the
                    ' name and description without checking for Nothing.
                    If drdReader("Nm_Funcionario") IsNot DBNull.Value Then
                        .NmFuncionario = drdReader("Nm_Funcionario")
                    Else
                        .NmFuncionario = String.Empty
                    End If
                    If drdReader("Ds_Situacao") IsNot DBNull.Value Then
                        .DsSituacao = drdReader("Ds_Situacao")
                    Else
                        .DsSituacao = String.Empty
                    End If


                    If drdReader("Nm_TipoCaixa") IsNot DBNull.Value Then
                        .NmTipoCaixa = drdReader("Nm_TipoCaixa")
                    Else
                        .NmTipoCaixa = String.Empty
                    End If
                    ' Loaded as a boolean with False for null. The matching Consultar filter is an
                    ' Integer whose default is -1, so filter values and loaded values use
                    ' different types.
                    If drdReader("Ic_UniaoDeCaixa") IsNot DBNull.Value Then
                        .IcUniaoDeCaixa = drdReader("Ic_UniaoDeCaixa")
                    Else
                        .IcUniaoDeCaixa = False
                    End If
                    If drdReader("Ds_Caixa") IsNot DBNull.Value Then
                        .DsCaixa = drdReader("Ds_Caixa")
                    Else
                        .DsCaixa = String.Empty
                    End If
                    ' Cd_FolhaDePagamento defaults to 0 when null, the same as the other code
                    ' columns.
                    If drdReader("Cd_FolhaDePagamento") IsNot DBNull.Value Then
                        .CdFolhaDePagamento = drdReader("Cd_FolhaDePagamento")
                    Else
                        .CdFolhaDePagamento = 0
                    End If
                    ' No_CheckSum is copied as stored with 0 for null. Nothing in this method
                    ' validates it against the other fields.
                    If drdReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = drdReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' The record is added only after every column has been assigned, so a failure
                ' partway through a row discards that row and ends the load.
                retorno.Add(cx)
            Loop

        Catch Ex As Exception
            ' Every exception reaches the caller with its original type and message, and the
            ' Finally block still runs before it propagates.
            Throw Ex
        Finally
            ' Runs on success and on every failure, including a failed permission check or a
            ' failing AbrirConexao. The connection is closed before the reader.
            Me.BDados.FecharConexao()
            ' The Nothing check covers failures that occur before _consultar returns, such as the
            ' permission exception.
            If drdReader IsNot Nothing Then drdReader.Close()
        End Try

        ' Reached only when no exception escaped; the list holds one CaixaBO per row, in the order
        ' the reader returned them.
        Return retorno

    End Function

#End Region

End Class
