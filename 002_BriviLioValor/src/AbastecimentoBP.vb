' Business layer for abastecimento records, sitting between callers and the IAbastecimentoDAL
' produced by FabricaDeDados. Every public method whose name has no leading underscore opens the
' BancoDeDados held in BDados, calls an underscore-prefixed helper or the DAL directly, and closes
' the connection in Finally. The underscore helpers skip that open and close, so they only work
' while some caller already holds BDados open. Reads turn each DbDataReader row into an
' AbastecimentoBO or a VO, replacing DBNull with 0, String.Empty, False or Nothing, and give every
' created BO the same BDados. The CRUD and main query entry points call _acessoPermitido after
' opening the connection. The multi-record writes run inside a TransactionScope with RequiresNew,
' so they commit only when scope.Complete is reached.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Transactions

''' <summary>
''' Each instance is bound to one BancoDeDados and one UsuarioVO for its whole life. Apart from
''' event subscribers, nothing else is kept between calls. An instance built through the Friend
''' constructor with another object's BancoDeDados therefore shares that object's connection state,
''' including whether the connection is currently open.
''' </summary>
Public Class AbastecimentoBP


    ''' <summary>
    ''' Set only by the constructors and never replaced afterwards. Every DAL call, every permission
    ''' check and every AbastecimentoBO built here receives this same object, so opening or closing
    ''' it affects all of them at once.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Read-only access to the connection holder. The methods below go through this property, so a
    ''' Nothing left behind by the module constructor first surfaces at the next BDados.AbrirConexao
    ''' call.
    ''' </summary>
    Overloads ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property


    ''' <summary>
    ''' The user supplied at construction. It is handed to Contexto._obterUsuario on every
    ''' permission check and to each BicoBP created by _bicoBP.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
    Overloads ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Constructing without a module always throws, so every usable instance comes from one of the
    ''' two parameterised constructors below.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe AbastecimentoBP sem informar o módulo do Sistema")
    End Sub

    'Método construtor com Modulo do Sistema, por esse método será possível acessar o banco de dados relativo ao produto: SV, Loja I-ON
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Each of the twelve listed ModuloSistema values is forwarded unchanged to a new
        ' BancoDeDados, together with the same second argument. A value outside these cases
        ' matches no branch and leaves _BDados as Nothing, so the first later BDados.AbrirConexao
        ' call raises a NullReferenceException.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.ValorPosSitef
                Me._BDados = New BriviLio.Valor.Comum.BancoDeDados(Enumerador.ModuloSistema.ValorPosSitef, "")
            Case Enumerador.ModuloSistema.ControleVeicular
                Me._BDados = New BriviLio.Valor.Comum.BancoDeDados(Enumerador.ModuloSistema.ControleVeicular, "")
            Case Enumerador.ModuloSistema.WebService
                Me._BDados = New BriviLio.Valor.Comum.BancoDeDados(Enumerador.ModuloSistema.WebService, "")
            Case Enumerador.ModuloSistema.SistemaVirtual
                Me._BDados = New BriviLio.Valor.Comum.BancoDeDados(Enumerador.ModuloSistema.SistemaVirtual, "")
            Case Enumerador.ModuloSistema.DeP
                Me._BDados = New BriviLio.Valor.Comum.BancoDeDados(Enumerador.ModuloSistema.DeP, "")
            Case Enumerador.ModuloSistema.ConferenciaAutomatica
                Me._BDados = New BriviLio.Valor.Comum.BancoDeDados(Enumerador.ModuloSistema.ConferenciaAutomatica, "")
            Case Enumerador.ModuloSistema.Loja
                Me._BDados = New BriviLio.Valor.Comum.BancoDeDados(Enumerador.ModuloSistema.Loja, "")
            Case Enumerador.ModuloSistema.SistemaVirtualWeb
                Me._BDados = New BriviLio.Valor.Comum.BancoDeDados(Enumerador.ModuloSistema.SistemaVirtualWeb, "")
            Case Enumerador.ModuloSistema.SistemaGti
                Me._BDados = New BriviLio.Valor.Comum.BancoDeDados(Enumerador.ModuloSistema.SistemaGti, "")
            Case Enumerador.ModuloSistema.GerenciamentoWeb
                Me._BDados = New BriviLio.Valor.Comum.BancoDeDados(Enumerador.ModuloSistema.GerenciamentoWeb, "")
            Case Enumerador.ModuloSistema.VendaDeCombustivelPDV
                Me._BDados = New BriviLio.Valor.Comum.BancoDeDados(Enumerador.ModuloSistema.VendaDeCombustivelPDV, "")
            Case Enumerador.ModuloSistema.VendaDeCombustivelWEB
                Me._BDados = New BriviLio.Valor.Comum.BancoDeDados(Enumerador.ModuloSistema.VendaDeCombustivelWEB, "")
        End Select

        ' The user is stored after the connection holder has been chosen, and it is stored even
        ' when no Case matched.
        _usuarioVO = UsuarioVO
    End Sub


    ''' <summary>
    ''' Friend overload that reuses an existing BancoDeDados instead of creating one, and does no
    ''' module lookup. This instance then opens, closes and transacts on the very same object as the
    ''' code that created it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        Me._BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub


    ''' <summary>
    ''' Public filtered search. It opens the connection, checks the Consultar permission, passes
    ''' every filter positionally to IAbastecimentoDAL._consultar and materialises all returned
    ''' rows. Omitted filters reach the DAL with their default values. IcBaixado and IcAcertado
    ''' default to -1 rather than 0, so passing 0 differs from omitting them. Date filters default
    ''' to Nothing, which is the Date minimum value.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdAbastecimento As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0,
                              Optional ByVal DtTerminoInicial As Date = Nothing, Optional ByVal DtTerminoFinal As Date = Nothing,
                                Optional ByVal NmFuncionarioAbasteceu As String = "",
                              Optional ByVal NmFuncionarioFezAfericao As String = "",
                              Optional ByVal NmProduto As String = "",
                              Optional ByVal NoContador As Integer = 0,
                              Optional ByVal IcBaixado As Integer = -1,
                              Optional ByVal IcAcertado As Integer = -1,
                              Optional ByVal CdBico As Integer = 0,
                              Optional ByVal CdFuncionarioAbasteceu As Integer = 0,
                              Optional ByVal CdFuncionarioCaixa As Integer = 0,
                              Optional ByVal CdCaixa As Integer = 0,
                              Optional ByVal VlAbastecimento As Decimal = 0,
                              Optional ByVal IcAbastecimentoParaVendaPOS As Boolean = False,
                               Optional ByVal DsIdentificadorTerminalTEF As String = "",
                              Optional ByVal NmComputadorMarcou As String = "",
                              Optional ByVal IcAbastecimentoQuePodemSerBaixadoComoAfericao As Boolean = False,
                              Optional ByVal IcOrdenarDescrescente As Boolean = False) As List(Of AbastecimentoBO)

        ' A new DAL object is obtained from the factory on each call, and nothing on the DAL side
        ' is cached in this class.
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Dim drTemp As Common.DbDataReader = Nothing

        Dim ListAbastecimentoBO As New List(Of AbastecimentoBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido passes
            ' BDados to Contexto._obterUsuario.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The filters are passed by position, so adding or reordering one needs the same
            ' change here, in _consultar and in the DAL signature. Otherwise values whose types
            ' happen to match land in the wrong parameter without any compile error.
            drTemp = oDAL._consultar(BDados, CdAbastecimento, CdPessoaUsuaria, DtTerminoInicial, DtTerminoFinal,
                                     NmFuncionarioAbasteceu, NmFuncionarioFezAfericao, NmProduto, NoContador, IcBaixado,
                                     IcAcertado, CdBico, CdFuncionarioAbasteceu, CdFuncionarioCaixa, CdCaixa, VlAbastecimento,
                                     IcAbastecimentoParaVendaPOS, DsIdentificadorTerminalTEF, NmComputadorMarcou,
                                     IcAbastecimentoQuePodemSerBaixadoComoAfericao, IcOrdenarDescrescente)

            ' Each Read advances one row, and the loop stops when the reader is exhausted. A
            ' result with no rows yields an empty list, never Nothing.
            While drTemp.Read
                ' Every BO is built with this class's BDados, so its own later _salvar, _alterar
                ' or _excluir calls reach the same connection holder. Salvar, Incluir, Alterar and
                ' Excluir rebind it through DefinirBDados in any case.
                Dim oAbastecimentoBO As New AbastecimentoBO(BDados)
                With oAbastecimentoBO
                    ' Every column below follows the same rule: a DBNull becomes the type's empty
                    ' value. That is 0 for codes and amounts, String.Empty for text, False for Ic
                    ' flags and Nothing for dates. A stored NULL and a stored 0 or empty string
                    ' therefore look identical on the BO. Columns are looked up by name, so a
                    ' column missing from the DAL result makes the reader's indexer throw on the
                    ' first row.
                    If Not drTemp("Cd_Abastecimento") Is DBNull.Value Then .CdAbastecimento = drTemp("Cd_Abastecimento") Else .CdAbastecimento = 0

                    If Not drTemp("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = drTemp("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not drTemp("Cd_Agencia") Is DBNull.Value Then .CdAgencia = drTemp("Cd_Agencia") Else .CdAgencia = 0
                    If Not drTemp("Cd_Banco") Is DBNull.Value Then .CdBanco = drTemp("Cd_Banco") Else .CdBanco = 0
                    If Not drTemp("Cd_Bico") Is DBNull.Value Then .CdBico = drTemp("Cd_Bico") Else .CdBico = 0
                    If Not drTemp("Cd_Caixa") Is DBNull.Value Then .CdCaixa = drTemp("Cd_Caixa") Else .CdCaixa = 0
                    If Not drTemp("Cd_Cmc7") Is DBNull.Value Then .CdCmc7 = drTemp("Cd_Cmc7") Else .CdCmc7 = String.Empty
                    If Not drTemp("Cd_Conta") Is DBNull.Value Then .CdConta = drTemp("Cd_Conta") Else .CdConta = String.Empty
                    If Not drTemp("Cd_FuncionarioAbasteceu") Is DBNull.Value Then .CdFuncionarioAbasteceu = drTemp("Cd_FuncionarioAbasteceu") Else .CdFuncionarioAbasteceu = 0
                    If Not drTemp("Cd_FuncionarioFezAfericao") Is DBNull.Value Then .CdFuncionarioFezAfericao = drTemp("Cd_FuncionarioFezAfericao") Else .CdFuncionarioFezAfericao = 0
                    If Not drTemp("Cd_Kardex") Is DBNull.Value Then .CdKardex = drTemp("Cd_Kardex") Else .CdKardex = 0
                    If Not drTemp("Cd_Produto") Is DBNull.Value Then .CdProduto = drTemp("Cd_Produto") Else .CdProduto = 0
                    If Not drTemp("Cd_Unidade") Is DBNull.Value Then .CdUnidade = drTemp("Cd_Unidade") Else .CdUnidade = String.Empty
                    If Not drTemp("Cd_SisTubulacao") Is DBNull.Value Then .CdSisTubulacao = drTemp("Cd_SisTubulacao") Else .CdSisTubulacao = 0
                    If Not drTemp("Cd_Veiculo") Is DBNull.Value Then .CdVeiculo = drTemp("Cd_Veiculo") Else .CdVeiculo = String.Empty
                    If Not drTemp("De_EnderecoLogicoBico") Is DBNull.Value Then .DeEnderecoLogicoBico = drTemp("De_EnderecoLogicoBico") Else .DeEnderecoLogicoBico = String.Empty
                    If Not drTemp("Ds_IdentificadorCartao") Is DBNull.Value Then .DsIdentificadorCartao = drTemp("Ds_IdentificadorCartao") Else .DsIdentificadorCartao = String.Empty
                    If Not drTemp("Ds_PosicaoDosDadosDeIdentificacao") Is DBNull.Value Then .DsPosicaoDosDadosDeIdentificacao = drTemp("Ds_PosicaoDosDadosDeIdentificacao") Else .DsPosicaoDosDadosDeIdentificacao = String.Empty
                    ' A NULL Dt_Termino becomes Nothing. On a Date-typed property that is 1
                    ' January 0001, which cannot be told apart from a real value of that date.
                    If Not drTemp("Dt_Termino") Is DBNull.Value Then .DtTermino = drTemp("Dt_Termino") Else .DtTermino = Nothing
                    If Not drTemp("Fl_TipoPedidoFeitoAutomacao") Is DBNull.Value Then .FlTipoPedidoFeitoAutomacao = drTemp("Fl_TipoPedidoFeitoAutomacao") Else .FlTipoPedidoFeitoAutomacao = 0
                    ' The Ic columns are copied into Boolean flags, and a NULL flag reads as
                    ' False, the same as a stored false.
                    If Not drTemp("Ic_Afericao") Is DBNull.Value Then .IcAfericao = drTemp("Ic_Afericao") Else .IcAfericao = False
                    If Not drTemp("Ic_BaixaAutomatica") Is DBNull.Value Then .IcBaixaAutomatica = drTemp("Ic_BaixaAutomatica") Else .IcBaixaAutomatica = False
                    If Not drTemp("Ic_Baixado") Is DBNull.Value Then .IcBaixado = drTemp("Ic_Baixado") Else .IcBaixado = False
                    If Not drTemp("Ic_Marcado") Is DBNull.Value Then .IcMarcado = drTemp("Ic_Marcado") Else .IcMarcado = False
                    If Not drTemp("Ic_Acertado") Is DBNull.Value Then .IcAcertado = drTemp("Ic_Acertado") Else .IcAcertado = False
                    If Not drTemp("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = drTemp("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not drTemp("Nm_IdDocumento") Is DBNull.Value Then .NmIdDocumento = drTemp("Nm_IdDocumento") Else .NmIdDocumento = String.Empty
                    If Not drTemp("No_Bomba") Is DBNull.Value Then .NoBomba = drTemp("No_Bomba") Else .NoBomba = 0
                    If Not drTemp("No_AcertoAbastecimento") Is DBNull.Value Then .NoAcertoAbastecimento = drTemp("No_AcertoAbastecimento") Else .NoAcertoAbastecimento = 0
                    If Not drTemp("No_ChecksumPAF") Is DBNull.Value Then .NoChecksumPAF = drTemp("No_ChecksumPAF") Else .NoChecksumPAF = 0
                    If Not drTemp("No_Contador") Is DBNull.Value Then .NoContador = drTemp("No_Contador") Else .NoContador = 0
                    If Not drTemp("No_EncerranteFechamento") Is DBNull.Value Then .NoEncerranteFechamento = drTemp("No_EncerranteFechamento") Else .NoEncerranteFechamento = 0
                    If Not drTemp("No_EncerranteInicial") Is DBNull.Value Then .NoEncerranteInicial = drTemp("No_EncerranteInicial") Else .NoEncerranteInicial = 0
                    If Not drTemp("No_Hodometro") Is DBNull.Value Then .NoHodometro = drTemp("No_Hodometro") Else .NoHodometro = 0
                    If Not drTemp("No_Mangueira") Is DBNull.Value Then .NoMangueira = drTemp("No_Mangueira") Else .NoMangueira = 0
                    If Not drTemp("No_SequenciaDeEncerrante") Is DBNull.Value Then .NoSequenciaDeEncerrante = drTemp("No_SequenciaDeEncerrante") Else .NoSequenciaDeEncerrante = 0
                    If Not drTemp("No_Tanque") Is DBNull.Value Then .NoTanque = drTemp("No_Tanque") Else .NoTanque = 0
                    If Not drTemp("No_TipoPagamento") Is DBNull.Value Then .NoTipoPagamento = drTemp("No_TipoPagamento") Else .NoTipoPagamento = 0
                    If Not drTemp("No_TipoVencimento") Is DBNull.Value Then .NoTipoVencimento = drTemp("No_TipoVencimento") Else .NoTipoVencimento = 0
                    ' Quantities, prices and totals are copied as delivered by the reader, with no
                    ' rounding. A NULL in any of them becomes 0.
                    If Not drTemp("Qt_Litros") Is DBNull.Value Then .QtLitros = drTemp("Qt_Litros") Else .QtLitros = 0
                    If Not drTemp("Qt_LitrosAutomacao") Is DBNull.Value Then .QtLitrosAutomacao = drTemp("Qt_LitrosAutomacao") Else .QtLitrosAutomacao = 0
                    If Not drTemp("Qt_TempoSegundos") Is DBNull.Value Then .QtTempoSegundos = drTemp("Qt_TempoSegundos") Else .QtTempoSegundos = 0
                    If Not drTemp("Tp_OrigemRegistro") Is DBNull.Value Then .TpOrigemRegistro = drTemp("Tp_OrigemRegistro") Else .TpOrigemRegistro = 0
                    If Not drTemp("Tx_DescontoAbastecimento") Is DBNull.Value Then .TxDescontoAbastecimento = drTemp("Tx_DescontoAbastecimento") Else .TxDescontoAbastecimento = 0
                    If Not drTemp("Vl_Preco") Is DBNull.Value Then .VlPreco = drTemp("Vl_Preco") Else .VlPreco = 0
                    If Not drTemp("Vl_Total") Is DBNull.Value Then .VlTotal = drTemp("Vl_Total") Else .VlTotal = 0

                    ' From here some column names drop the Xx_ underscore pattern, such as
                    ' DsOrigemRegistro and NmFuncionarioAbasteceu. They must match the aliases
                    ' produced by the DAL query exactly. FuncionarioCaixaComAbastecimentoPendente
                    ' reads the same name with an underscore from its own query.
                    If Not drTemp("DsOrigemRegistro") Is DBNull.Value Then .DsOrigemRegistro = drTemp("DsOrigemRegistro") Else .DsOrigemRegistro = String.Empty
                    If Not drTemp("NmFuncionarioAbasteceu") Is DBNull.Value Then .NmFuncionarioAbasteceu = drTemp("NmFuncionarioAbasteceu") Else .NmFuncionarioAbasteceu = String.Empty
                    If Not drTemp("NmFuncionarioFezAfericao") Is DBNull.Value Then .NmFuncionarioFezAfericao = drTemp("NmFuncionarioFezAfericao") Else .NmFuncionarioFezAfericao = String.Empty
                    If Not drTemp("Nm_FuncionarioCaixa") Is DBNull.Value Then .NmFuncionarioCaixa = drTemp("Nm_FuncionarioCaixa") Else .NmFuncionarioCaixa = String.Empty
                    ' Dt_Abertura falls back to String.Empty rather than Nothing, unlike the other
                    ' date columns, so on NULL the DtAbertura property receives a string.
                    If Not drTemp("Dt_Abertura") Is DBNull.Value Then .DtAbertura = drTemp("Dt_Abertura") Else .DtAbertura = String.Empty
                    If Not drTemp("No_Sequencial") Is DBNull.Value Then .NoSequencial = drTemp("No_Sequencial") Else .NoSequencial = String.Empty

                    If Not drTemp("Nm_Produto") Is DBNull.Value Then .NmProduto = drTemp("Nm_Produto") Else .NmProduto = String.Empty
                    If Not drTemp("Ds_SiglaProduto") Is DBNull.Value Then .DsSiglaProduto = drTemp("Ds_SiglaProduto") Else .DsSiglaProduto = String.Empty

                    If Not drTemp("Cd_CaixaOrigem") Is DBNull.Value Then .CdCaixaOrigem = drTemp("Cd_CaixaOrigem") Else .CdCaixaOrigem = 0

                    ' The POS marking flag and its timeout are read as a pair. A NULL timeout
                    ' becomes Nothing, independently of whether the flag is set.
                    If Not drTemp("Ic_MarcadoPOS") Is DBNull.Value Then .IcMarcadoPOS = drTemp("Ic_MarcadoPOS") Else .IcMarcadoPOS = False
                    If Not drTemp("Dt_TimeOutMarcadoPOS") Is DBNull.Value Then .DtTimeOutMarcadoPOS = drTemp("Dt_TimeOutMarcadoPOS") Else .DtTimeOutMarcadoPOS = Nothing
                    If Not drTemp("Cd_FuncionarioRecebeu") Is DBNull.Value Then .CdFuncionarioRecebeu = drTemp("Cd_FuncionarioRecebeu") Else .CdFuncionarioRecebeu = 0
                    If Not drTemp("Ds_IdentificadorTerminalTEF") Is DBNull.Value Then .DsIdentificadorTerminalTEF = drTemp("Ds_IdentificadorTerminalTEF") Else .DsIdentificadorTerminalTEF = String.Empty
                    If Not drTemp("No_Recebimento") Is DBNull.Value Then .NoRecebimento = drTemp("No_Recebimento") Else .NoRecebimento = 0

                    If Not drTemp("Nm_ComputadorMarcou") Is DBNull.Value Then .NmComputadorMarcou = drTemp("Nm_ComputadorMarcou") Else .NmComputadorMarcou = String.Empty

                    If Not drTemp("Cd_GrupoProdutoTef") Is DBNull.Value Then .CdGrupoProdutoTef = drTemp("Cd_GrupoProdutoTef") Else .CdGrupoProdutoTef = 0

                    If Not drTemp("Dt_Afericao") Is DBNull.Value Then .DtAfericao = drTemp("Dt_Afericao") Else .DtAfericao = Nothing

                    If Not drTemp("Cd_DesbloqueioBico") Is DBNull.Value Then .CdDesbloqueioBico = drTemp("Cd_DesbloqueioBico") Else .CdDesbloqueioBico = 0

                    If Not drTemp("Ds_IdentificadorRfidCliente") Is DBNull.Value Then .DsIdentificadorRfidCliente = drTemp("Ds_IdentificadorRfidCliente") Else .DsIdentificadorRfidCliente = String.Empty
                    If Not drTemp("Cd_ClienteFidelidade") Is DBNull.Value Then .CdClienteFidelidade = drTemp("Cd_ClienteFidelidade") Else .CdClienteFidelidade = 0

                    If Not drTemp("Vl_UnitTabela") Is DBNull.Value Then .VlUnitTabela = drTemp("Vl_UnitTabela") Else .VlUnitTabela = 0

                    ' No_ChecksumPAF, read earlier, and No_CheckSum are distinct columns of the
                    ' result and fill separate properties.
                    If Not drTemp("No_CheckSum") Is DBNull.Value Then .NoCheckSum = drTemp("No_CheckSum") Else .NoCheckSum = 0

                End With

                ' The BO is added only after all its columns have been copied. A conversion error
                ' on any column propagates before the add, and the partially built list is never
                ' returned.
                ListAbastecimentoBO.Add(oAbastecimentoBO)

            End While
        Catch Ex As Exception
            ' Exceptions from the DAL, the permission check or a column conversion reach the
            ' caller after the Finally block has run.
            Throw Ex
        Finally
            ' Finally closes the connection and then the reader, whether the loop ended normally
            ' or through an exception. drTemp is still Nothing when the permission check or the
            ' DAL call failed, which is why the reader close is guarded.
            BDados.FecharConexao()
            If Not drTemp Is Nothing Then drTemp.Close()
        End Try

        Return ListAbastecimentoBO

    End Function

    ''' <summary>
    ''' Loads one record by key. The ByRef parameters are only read, never assigned. Only the first
    ''' row of the DAL result is mapped, and Nothing is returned when the result is empty.
    ''' </summary>
    Public Function Obter(ByRef CdAbastecimento As Integer, ByRef CdPessoaUsuaria As Integer) As AbastecimentoBO

        ' Nothing compared with an Integer means 0, so this throws only when both codes are 0. For
        ' example, CdAbastecimento = 15 with CdPessoaUsuaria = 0 passes the guard and reaches the
        ' DAL.
        If CdAbastecimento = Nothing And CdPessoaUsuaria = Nothing Then Throw New Exception("Erro na consulta da Abastecimento, não foi informado o código para pesquisa")

        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Dim drTemp As Common.DbDataReader = Nothing
        Dim oAbastecimentoBO As AbastecimentoBO = Nothing


        Try
            BDados.AbrirConexao()
            ' Same order as Consultar: first the connection, then the Consultar permission, which
            ' either returns True or throws.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The argument order here is CdAbastecimento, then CdPessoaUsuaria, which is the
            ' reverse of most helpers further down.
            drTemp = oDAL._obter(BDados, CdAbastecimento, CdPessoaUsuaria)

            ' A single Read rather than a loop. A key that matched several rows still yields only
            ' the first one, in the order the DAL returned them.
            If drTemp.Read() Then
                oAbastecimentoBO = New AbastecimentoBO(BDados)
                With oAbastecimentoBO
                    ' This mapping repeats Consultar's column list column for column. Consultar,
                    ' Obter, _consultar and _obter share no helper, so a column added to one must
                    ' be added to each of the others separately.
                    If Not drTemp("Cd_Abastecimento") Is DBNull.Value Then .CdAbastecimento = drTemp("Cd_Abastecimento") Else .CdAbastecimento = 0

                    If Not drTemp("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = drTemp("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not drTemp("Cd_Agencia") Is DBNull.Value Then .CdAgencia = drTemp("Cd_Agencia") Else .CdAgencia = 0
                    If Not drTemp("Cd_Banco") Is DBNull.Value Then .CdBanco = drTemp("Cd_Banco") Else .CdBanco = 0
                    If Not drTemp("Cd_Bico") Is DBNull.Value Then .CdBico = drTemp("Cd_Bico") Else .CdBico = 0
                    If Not drTemp("Cd_Caixa") Is DBNull.Value Then .CdCaixa = drTemp("Cd_Caixa") Else .CdCaixa = 0
                    If Not drTemp("Cd_Cmc7") Is DBNull.Value Then .CdCmc7 = drTemp("Cd_Cmc7") Else .CdCmc7 = String.Empty
                    If Not drTemp("Cd_Conta") Is DBNull.Value Then .CdConta = drTemp("Cd_Conta") Else .CdConta = String.Empty
                    If Not drTemp("Cd_FuncionarioAbasteceu") Is DBNull.Value Then .CdFuncionarioAbasteceu = drTemp("Cd_FuncionarioAbasteceu") Else .CdFuncionarioAbasteceu = 0
                    If Not drTemp("Cd_FuncionarioFezAfericao") Is DBNull.Value Then .CdFuncionarioFezAfericao = drTemp("Cd_FuncionarioFezAfericao") Else .CdFuncionarioFezAfericao = 0
                    If Not drTemp("Cd_Kardex") Is DBNull.Value Then .CdKardex = drTemp("Cd_Kardex") Else .CdKardex = 0
                    If Not drTemp("Cd_Produto") Is DBNull.Value Then .CdProduto = drTemp("Cd_Produto") Else .CdProduto = 0
                    If Not drTemp("Cd_Unidade") Is DBNull.Value Then .CdUnidade = drTemp("Cd_Unidade") Else .CdUnidade = String.Empty
                    If Not drTemp("Cd_SisTubulacao") Is DBNull.Value Then .CdSisTubulacao = drTemp("Cd_SisTubulacao") Else .CdSisTubulacao = 0
                    If Not drTemp("Cd_Veiculo") Is DBNull.Value Then .CdVeiculo = drTemp("Cd_Veiculo") Else .CdVeiculo = String.Empty
                    If Not drTemp("De_EnderecoLogicoBico") Is DBNull.Value Then .DeEnderecoLogicoBico = drTemp("De_EnderecoLogicoBico") Else .DeEnderecoLogicoBico = String.Empty
                    If Not drTemp("Ds_IdentificadorCartao") Is DBNull.Value Then .DsIdentificadorCartao = drTemp("Ds_IdentificadorCartao") Else .DsIdentificadorCartao = String.Empty
                    If Not drTemp("Ds_PosicaoDosDadosDeIdentificacao") Is DBNull.Value Then .DsPosicaoDosDadosDeIdentificacao = drTemp("Ds_PosicaoDosDadosDeIdentificacao") Else .DsPosicaoDosDadosDeIdentificacao = String.Empty
                    If Not drTemp("Dt_Termino") Is DBNull.Value Then .DtTermino = drTemp("Dt_Termino") Else .DtTermino = Nothing
                    If Not drTemp("Fl_TipoPedidoFeitoAutomacao") Is DBNull.Value Then .FlTipoPedidoFeitoAutomacao = drTemp("Fl_TipoPedidoFeitoAutomacao") Else .FlTipoPedidoFeitoAutomacao = 0
                    If Not drTemp("Ic_Afericao") Is DBNull.Value Then .IcAfericao = drTemp("Ic_Afericao") Else .IcAfericao = False
                    If Not drTemp("Ic_BaixaAutomatica") Is DBNull.Value Then .IcBaixaAutomatica = drTemp("Ic_BaixaAutomatica") Else .IcBaixaAutomatica = False
                    If Not drTemp("Ic_Baixado") Is DBNull.Value Then .IcBaixado = drTemp("Ic_Baixado") Else .IcBaixado = False
                    If Not drTemp("Ic_Marcado") Is DBNull.Value Then .IcMarcado = drTemp("Ic_Marcado") Else .IcMarcado = False
                    If Not drTemp("Ic_Acertado") Is DBNull.Value Then .IcAcertado = drTemp("Ic_Acertado") Else .IcAcertado = False
                    If Not drTemp("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = drTemp("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not drTemp("Nm_IdDocumento") Is DBNull.Value Then .NmIdDocumento = drTemp("Nm_IdDocumento") Else .NmIdDocumento = String.Empty
                    If Not drTemp("No_Bomba") Is DBNull.Value Then .NoBomba = drTemp("No_Bomba") Else .NoBomba = 0
                    If Not drTemp("No_AcertoAbastecimento") Is DBNull.Value Then .NoAcertoAbastecimento = drTemp("No_AcertoAbastecimento") Else .NoAcertoAbastecimento = 0
                    If Not drTemp("No_ChecksumPAF") Is DBNull.Value Then .NoChecksumPAF = drTemp("No_ChecksumPAF") Else .NoChecksumPAF = 0
                    If Not drTemp("No_Contador") Is DBNull.Value Then .NoContador = drTemp("No_Contador") Else .NoContador = 0
                    If Not drTemp("No_EncerranteFechamento") Is DBNull.Value Then .NoEncerranteFechamento = drTemp("No_EncerranteFechamento") Else .NoEncerranteFechamento = 0
                    If Not drTemp("No_EncerranteInicial") Is DBNull.Value Then .NoEncerranteInicial = drTemp("No_EncerranteInicial") Else .NoEncerranteInicial = 0
                    If Not drTemp("No_Hodometro") Is DBNull.Value Then .NoHodometro = drTemp("No_Hodometro") Else .NoHodometro = 0
                    If Not drTemp("No_Mangueira") Is DBNull.Value Then .NoMangueira = drTemp("No_Mangueira") Else .NoMangueira = 0
                    If Not drTemp("No_SequenciaDeEncerrante") Is DBNull.Value Then .NoSequenciaDeEncerrante = drTemp("No_SequenciaDeEncerrante") Else .NoSequenciaDeEncerrante = 0
                    If Not drTemp("No_Tanque") Is DBNull.Value Then .NoTanque = drTemp("No_Tanque") Else .NoTanque = 0
                    If Not drTemp("No_TipoPagamento") Is DBNull.Value Then .NoTipoPagamento = drTemp("No_TipoPagamento") Else .NoTipoPagamento = 0
                    If Not drTemp("No_TipoVencimento") Is DBNull.Value Then .NoTipoVencimento = drTemp("No_TipoVencimento") Else .NoTipoVencimento = 0
                    If Not drTemp("Qt_Litros") Is DBNull.Value Then .QtLitros = drTemp("Qt_Litros") Else .QtLitros = 0
                    If Not drTemp("Qt_LitrosAutomacao") Is DBNull.Value Then .QtLitrosAutomacao = drTemp("Qt_LitrosAutomacao") Else .QtLitrosAutomacao = 0
                    If Not drTemp("Qt_TempoSegundos") Is DBNull.Value Then .QtTempoSegundos = drTemp("Qt_TempoSegundos") Else .QtTempoSegundos = 0
                    If Not drTemp("Tp_OrigemRegistro") Is DBNull.Value Then .TpOrigemRegistro = drTemp("Tp_OrigemRegistro") Else .TpOrigemRegistro = 0
                    If Not drTemp("Tx_DescontoAbastecimento") Is DBNull.Value Then .TxDescontoAbastecimento = drTemp("Tx_DescontoAbastecimento") Else .TxDescontoAbastecimento = 0
                    If Not drTemp("Vl_Preco") Is DBNull.Value Then .VlPreco = drTemp("Vl_Preco") Else .VlPreco = 0
                    If Not drTemp("Vl_Total") Is DBNull.Value Then .VlTotal = drTemp("Vl_Total") Else .VlTotal = 0

                    If Not drTemp("DsOrigemRegistro") Is DBNull.Value Then .DsOrigemRegistro = drTemp("DsOrigemRegistro") Else .DsOrigemRegistro = String.Empty
                    If Not drTemp("NmFuncionarioAbasteceu") Is DBNull.Value Then .NmFuncionarioAbasteceu = drTemp("NmFuncionarioAbasteceu") Else .NmFuncionarioAbasteceu = String.Empty
                    If Not drTemp("NmFuncionarioFezAfericao") Is DBNull.Value Then .NmFuncionarioFezAfericao = drTemp("NmFuncionarioFezAfericao") Else .NmFuncionarioFezAfericao = String.Empty
                    If Not drTemp("Nm_FuncionarioCaixa") Is DBNull.Value Then .NmFuncionarioCaixa = drTemp("Nm_FuncionarioCaixa") Else .NmFuncionarioCaixa = String.Empty
                    If Not drTemp("Dt_Abertura") Is DBNull.Value Then .DtAbertura = drTemp("Dt_Abertura") Else .DtAbertura = String.Empty
                    If Not drTemp("No_Sequencial") Is DBNull.Value Then .NoSequencial = drTemp("No_Sequencial") Else .NoSequencial = String.Empty

                    If Not drTemp("Nm_Produto") Is DBNull.Value Then .NmProduto = drTemp("Nm_Produto") Else .NmProduto = String.Empty
                    If Not drTemp("Ds_SiglaProduto") Is DBNull.Value Then .DsSiglaProduto = drTemp("Ds_SiglaProduto") Else .DsSiglaProduto = String.Empty


                    ' Cd_CaixaOrigem is read independently of Cd_Caixa, and a NULL value becomes
                    ' 0.
                    If Not drTemp("Cd_CaixaOrigem") Is DBNull.Value Then .CdCaixaOrigem = drTemp("Cd_CaixaOrigem") Else .CdCaixaOrigem = 0

                    If Not drTemp("Ic_MarcadoPOS") Is DBNull.Value Then .IcMarcadoPOS = drTemp("Ic_MarcadoPOS") Else .IcMarcadoPOS = False
                    If Not drTemp("Dt_TimeOutMarcadoPOS") Is DBNull.Value Then .DtTimeOutMarcadoPOS = drTemp("Dt_TimeOutMarcadoPOS") Else .DtTimeOutMarcadoPOS = Nothing
                    If Not drTemp("Cd_FuncionarioRecebeu") Is DBNull.Value Then .CdFuncionarioRecebeu = drTemp("Cd_FuncionarioRecebeu") Else .CdFuncionarioRecebeu = 0
                    If Not drTemp("Ds_IdentificadorTerminalTEF") Is DBNull.Value Then .DsIdentificadorTerminalTEF = drTemp("Ds_IdentificadorTerminalTEF") Else .DsIdentificadorTerminalTEF = String.Empty
                    If Not drTemp("No_Recebimento") Is DBNull.Value Then .NoRecebimento = drTemp("No_Recebimento") Else .NoRecebimento = 0
                    If Not drTemp("Nm_ComputadorMarcou") Is DBNull.Value Then .NmComputadorMarcou = drTemp("Nm_ComputadorMarcou") Else .NmComputadorMarcou = String.Empty
                    If Not drTemp("Cd_GrupoProdutoTef") Is DBNull.Value Then .CdGrupoProdutoTef = drTemp("Cd_GrupoProdutoTef") Else .CdGrupoProdutoTef = 0
                    If Not drTemp("Dt_Afericao") Is DBNull.Value Then .DtAfericao = drTemp("Dt_Afericao") Else .DtAfericao = Nothing

                    If Not drTemp("Cd_DesbloqueioBico") Is DBNull.Value Then .CdDesbloqueioBico = drTemp("Cd_DesbloqueioBico") Else .CdDesbloqueioBico = 0

                    If Not drTemp("Ds_IdentificadorRfidCliente") Is DBNull.Value Then .DsIdentificadorRfidCliente = drTemp("Ds_IdentificadorRfidCliente") Else .DsIdentificadorRfidCliente = String.Empty

                    If Not drTemp("Cd_ClienteFidelidade") Is DBNull.Value Then .CdClienteFidelidade = drTemp("Cd_ClienteFidelidade") Else .CdClienteFidelidade = 0
                    If Not drTemp("Vl_UnitTabela") Is DBNull.Value Then .VlUnitTabela = drTemp("Vl_UnitTabela") Else .VlUnitTabela = 0

                    If Not drTemp("No_CheckSum") Is DBNull.Value Then .NoCheckSum = drTemp("No_CheckSum") Else .NoCheckSum = 0

                End With

            End If
        Catch ex As Exception
            ' The exception is rethrown after Finally has closed the connection and the reader, so
            ' nothing stays open on failure.
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not drTemp Is Nothing Then drTemp.Close()
        End Try

        ' Returns Nothing when no row matched, and callers need to check for that before using the
        ' result. A returned BO still refers to BDados, whose connection has already been closed
        ' here.
        Return oAbastecimentoBO
    End Function

    ''' <summary>
    ''' Friend twin of Consultar, with the same filters and the same mapping, but it neither opens
    ''' nor closes BDados. It only works when the caller has already opened the connection, for
    ''' example a method running inside a TransactionScope. Closing the connection remains the
    ''' caller's job.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdAbastecimento As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0,
                              Optional ByVal DtTerminoInicial As Date = Nothing, Optional ByVal DtTerminoFinal As Date = Nothing,
                                Optional ByVal NmFuncionarioAbasteceu As String = "",
                              Optional ByVal NmFuncionarioFezAfericao As String = "",
                              Optional ByVal NmProduto As String = "",
                              Optional ByVal NoContador As Integer = 0,
                              Optional ByVal IcBaixado As Integer = -1,
                              Optional ByVal IcAcertado As Integer = -1,
                              Optional ByVal CdBico As Integer = 0,
                              Optional ByVal CdFuncionarioAbasteceu As Integer = 0,
                              Optional ByVal CdFuncionarioCaixa As Integer = 0,
                              Optional ByVal CdCaixa As Integer = 0,
                              Optional ByVal VlAbastecimento As Decimal = 0,
                              Optional ByVal IcAbastecimentoParaVendaPOS As Boolean = False,
                              Optional ByVal DsIdentificadorTerminalTEF As String = "",
                              Optional ByVal NmComputadorMarcou As String = "",
                              Optional ByVal IcAbastecimentoQuePodemSerBaixadoComoAfericao As Boolean = False,
                              Optional ByVal IcOrdenarDescrescente As Boolean = False) As List(Of AbastecimentoBO)

        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Dim drTemp As Common.DbDataReader = Nothing

        Dim ListAbastecimentoBO As New List(Of AbastecimentoBO)

        Try
            ' The permission check still runs here. Through Contexto._obterUsuario it uses the
            ' caller's already-open BDados.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The positional argument list must stay identical to the one in Consultar, since both
            ' feed the same DAL method.
            drTemp = oDAL._consultar(BDados, CdAbastecimento, CdPessoaUsuaria, DtTerminoInicial, DtTerminoFinal,
                                     NmFuncionarioAbasteceu, NmFuncionarioFezAfericao, NmProduto, NoContador, IcBaixado,
                                     IcAcertado, CdBico, CdFuncionarioAbasteceu, CdFuncionarioCaixa, CdCaixa, VlAbastecimento,
                                     IcAbastecimentoParaVendaPOS, DsIdentificadorTerminalTEF, NmComputadorMarcou,
                                     IcAbastecimentoQuePodemSerBaixadoComoAfericao, IcOrdenarDescrescente)

            While drTemp.Read
                Dim oAbastecimentoBO As New AbastecimentoBO(BDados)
                With oAbastecimentoBO
                    If Not drTemp("Cd_Abastecimento") Is DBNull.Value Then .CdAbastecimento = drTemp("Cd_Abastecimento") Else .CdAbastecimento = 0

                    If Not drTemp("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = drTemp("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not drTemp("Cd_Agencia") Is DBNull.Value Then .CdAgencia = drTemp("Cd_Agencia") Else .CdAgencia = 0
                    If Not drTemp("Cd_Banco") Is DBNull.Value Then .CdBanco = drTemp("Cd_Banco") Else .CdBanco = 0
                    If Not drTemp("Cd_Bico") Is DBNull.Value Then .CdBico = drTemp("Cd_Bico") Else .CdBico = 0
                    If Not drTemp("Cd_Caixa") Is DBNull.Value Then .CdCaixa = drTemp("Cd_Caixa") Else .CdCaixa = 0
                    If Not drTemp("Cd_Cmc7") Is DBNull.Value Then .CdCmc7 = drTemp("Cd_Cmc7") Else .CdCmc7 = String.Empty
                    If Not drTemp("Cd_Conta") Is DBNull.Value Then .CdConta = drTemp("Cd_Conta") Else .CdConta = String.Empty
                    If Not drTemp("Cd_FuncionarioAbasteceu") Is DBNull.Value Then .CdFuncionarioAbasteceu = drTemp("Cd_FuncionarioAbasteceu") Else .CdFuncionarioAbasteceu = 0
                    If Not drTemp("Cd_FuncionarioFezAfericao") Is DBNull.Value Then .CdFuncionarioFezAfericao = drTemp("Cd_FuncionarioFezAfericao") Else .CdFuncionarioFezAfericao = 0
                    If Not drTemp("Cd_Kardex") Is DBNull.Value Then .CdKardex = drTemp("Cd_Kardex") Else .CdKardex = 0
                    If Not drTemp("Cd_Produto") Is DBNull.Value Then .CdProduto = drTemp("Cd_Produto") Else .CdProduto = 0
                    If Not drTemp("Cd_Unidade") Is DBNull.Value Then .CdUnidade = drTemp("Cd_Unidade") Else .CdUnidade = String.Empty
                    If Not drTemp("Cd_SisTubulacao") Is DBNull.Value Then .CdSisTubulacao = drTemp("Cd_SisTubulacao") Else .CdSisTubulacao = 0
                    If Not drTemp("Cd_Veiculo") Is DBNull.Value Then .CdVeiculo = drTemp("Cd_Veiculo") Else .CdVeiculo = String.Empty
                    If Not drTemp("De_EnderecoLogicoBico") Is DBNull.Value Then .DeEnderecoLogicoBico = drTemp("De_EnderecoLogicoBico") Else .DeEnderecoLogicoBico = String.Empty
                    If Not drTemp("Ds_IdentificadorCartao") Is DBNull.Value Then .DsIdentificadorCartao = drTemp("Ds_IdentificadorCartao") Else .DsIdentificadorCartao = String.Empty
                    If Not drTemp("Ds_PosicaoDosDadosDeIdentificacao") Is DBNull.Value Then .DsPosicaoDosDadosDeIdentificacao = drTemp("Ds_PosicaoDosDadosDeIdentificacao") Else .DsPosicaoDosDadosDeIdentificacao = String.Empty
                    If Not drTemp("Dt_Termino") Is DBNull.Value Then .DtTermino = drTemp("Dt_Termino") Else .DtTermino = Nothing
                    If Not drTemp("Fl_TipoPedidoFeitoAutomacao") Is DBNull.Value Then .FlTipoPedidoFeitoAutomacao = drTemp("Fl_TipoPedidoFeitoAutomacao") Else .FlTipoPedidoFeitoAutomacao = 0
                    If Not drTemp("Ic_Afericao") Is DBNull.Value Then .IcAfericao = drTemp("Ic_Afericao") Else .IcAfericao = False
                    If Not drTemp("Ic_BaixaAutomatica") Is DBNull.Value Then .IcBaixaAutomatica = drTemp("Ic_BaixaAutomatica") Else .IcBaixaAutomatica = False
                    If Not drTemp("Ic_Baixado") Is DBNull.Value Then .IcBaixado = drTemp("Ic_Baixado") Else .IcBaixado = False
                    If Not drTemp("Ic_Marcado") Is DBNull.Value Then .IcMarcado = drTemp("Ic_Marcado") Else .IcMarcado = False
                    If Not drTemp("Ic_Acertado") Is DBNull.Value Then .IcAcertado = drTemp("Ic_Acertado") Else .IcAcertado = False
                    If Not drTemp("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = drTemp("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not drTemp("Nm_IdDocumento") Is DBNull.Value Then .NmIdDocumento = drTemp("Nm_IdDocumento") Else .NmIdDocumento = String.Empty
                    If Not drTemp("No_Bomba") Is DBNull.Value Then .NoBomba = drTemp("No_Bomba") Else .NoBomba = 0
                    If Not drTemp("No_AcertoAbastecimento") Is DBNull.Value Then .NoAcertoAbastecimento = drTemp("No_AcertoAbastecimento") Else .NoAcertoAbastecimento = 0
                    If Not drTemp("No_ChecksumPAF") Is DBNull.Value Then .NoChecksumPAF = drTemp("No_ChecksumPAF") Else .NoChecksumPAF = 0
                    If Not drTemp("No_Contador") Is DBNull.Value Then .NoContador = drTemp("No_Contador") Else .NoContador = 0
                    If Not drTemp("No_EncerranteFechamento") Is DBNull.Value Then .NoEncerranteFechamento = drTemp("No_EncerranteFechamento") Else .NoEncerranteFechamento = 0
                    If Not drTemp("No_EncerranteInicial") Is DBNull.Value Then .NoEncerranteInicial = drTemp("No_EncerranteInicial") Else .NoEncerranteInicial = 0
                    If Not drTemp("No_Hodometro") Is DBNull.Value Then .NoHodometro = drTemp("No_Hodometro") Else .NoHodometro = 0
                    If Not drTemp("No_Mangueira") Is DBNull.Value Then .NoMangueira = drTemp("No_Mangueira") Else .NoMangueira = 0
                    If Not drTemp("No_SequenciaDeEncerrante") Is DBNull.Value Then .NoSequenciaDeEncerrante = drTemp("No_SequenciaDeEncerrante") Else .NoSequenciaDeEncerrante = 0
                    If Not drTemp("No_Tanque") Is DBNull.Value Then .NoTanque = drTemp("No_Tanque") Else .NoTanque = 0
                    If Not drTemp("No_TipoPagamento") Is DBNull.Value Then .NoTipoPagamento = drTemp("No_TipoPagamento") Else .NoTipoPagamento = 0
                    If Not drTemp("No_TipoVencimento") Is DBNull.Value Then .NoTipoVencimento = drTemp("No_TipoVencimento") Else .NoTipoVencimento = 0
                    If Not drTemp("Qt_Litros") Is DBNull.Value Then .QtLitros = drTemp("Qt_Litros") Else .QtLitros = 0
                    If Not drTemp("Qt_LitrosAutomacao") Is DBNull.Value Then .QtLitrosAutomacao = drTemp("Qt_LitrosAutomacao") Else .QtLitrosAutomacao = 0
                    If Not drTemp("Qt_TempoSegundos") Is DBNull.Value Then .QtTempoSegundos = drTemp("Qt_TempoSegundos") Else .QtTempoSegundos = 0
                    If Not drTemp("Tp_OrigemRegistro") Is DBNull.Value Then .TpOrigemRegistro = drTemp("Tp_OrigemRegistro") Else .TpOrigemRegistro = 0
                    If Not drTemp("Tx_DescontoAbastecimento") Is DBNull.Value Then .TxDescontoAbastecimento = drTemp("Tx_DescontoAbastecimento") Else .TxDescontoAbastecimento = 0
                    If Not drTemp("Vl_Preco") Is DBNull.Value Then .VlPreco = drTemp("Vl_Preco") Else .VlPreco = 0
                    If Not drTemp("Vl_Total") Is DBNull.Value Then .VlTotal = drTemp("Vl_Total") Else .VlTotal = 0

                    If Not drTemp("DsOrigemRegistro") Is DBNull.Value Then .DsOrigemRegistro = drTemp("DsOrigemRegistro") Else .DsOrigemRegistro = String.Empty
                    If Not drTemp("NmFuncionarioAbasteceu") Is DBNull.Value Then .NmFuncionarioAbasteceu = drTemp("NmFuncionarioAbasteceu") Else .NmFuncionarioAbasteceu = String.Empty
                    If Not drTemp("NmFuncionarioFezAfericao") Is DBNull.Value Then .NmFuncionarioFezAfericao = drTemp("NmFuncionarioFezAfericao") Else .NmFuncionarioFezAfericao = String.Empty
                    If Not drTemp("Nm_FuncionarioCaixa") Is DBNull.Value Then .NmFuncionarioCaixa = drTemp("Nm_FuncionarioCaixa") Else .NmFuncionarioCaixa = String.Empty
                    If Not drTemp("Dt_Abertura") Is DBNull.Value Then .DtAbertura = drTemp("Dt_Abertura") Else .DtAbertura = String.Empty
                    If Not drTemp("No_Sequencial") Is DBNull.Value Then .NoSequencial = drTemp("No_Sequencial") Else .NoSequencial = String.Empty

                    If Not drTemp("Nm_Produto") Is DBNull.Value Then .NmProduto = drTemp("Nm_Produto") Else .NmProduto = String.Empty
                    If Not drTemp("Ds_SiglaProduto") Is DBNull.Value Then .DsSiglaProduto = drTemp("Ds_SiglaProduto") Else .DsSiglaProduto = String.Empty

                    If Not drTemp("Cd_CaixaOrigem") Is DBNull.Value Then .CdCaixaOrigem = drTemp("Cd_CaixaOrigem") Else .CdCaixaOrigem = 0

                    If Not drTemp("Ic_MarcadoPOS") Is DBNull.Value Then .IcMarcadoPOS = drTemp("Ic_MarcadoPOS") Else .IcMarcadoPOS = False
                    If Not drTemp("Dt_TimeOutMarcadoPOS") Is DBNull.Value Then .DtTimeOutMarcadoPOS = drTemp("Dt_TimeOutMarcadoPOS") Else .DtTimeOutMarcadoPOS = Nothing
                    If Not drTemp("Cd_FuncionarioRecebeu") Is DBNull.Value Then .CdFuncionarioRecebeu = drTemp("Cd_FuncionarioRecebeu") Else .CdFuncionarioRecebeu = 0
                    If Not drTemp("Ds_IdentificadorTerminalTEF") Is DBNull.Value Then .DsIdentificadorTerminalTEF = drTemp("Ds_IdentificadorTerminalTEF") Else .DsIdentificadorTerminalTEF = String.Empty
                    If Not drTemp("No_Recebimento") Is DBNull.Value Then .NoRecebimento = drTemp("No_Recebimento") Else .NoRecebimento = 0

                    If Not drTemp("Nm_ComputadorMarcou") Is DBNull.Value Then .NmComputadorMarcou = drTemp("Nm_ComputadorMarcou") Else .NmComputadorMarcou = String.Empty

                    If Not drTemp("Cd_GrupoProdutoTef") Is DBNull.Value Then .CdGrupoProdutoTef = drTemp("Cd_GrupoProdutoTef") Else .CdGrupoProdutoTef = 0

                    If Not drTemp("Dt_Afericao") Is DBNull.Value Then .DtAfericao = drTemp("Dt_Afericao") Else .DtAfericao = Nothing


                    If Not drTemp("Cd_DesbloqueioBico") Is DBNull.Value Then .CdDesbloqueioBico = drTemp("Cd_DesbloqueioBico") Else .CdDesbloqueioBico = 0

                    If Not drTemp("Ds_IdentificadorRfidCliente") Is DBNull.Value Then .DsIdentificadorRfidCliente = drTemp("Ds_IdentificadorRfidCliente") Else .DsIdentificadorRfidCliente = String.Empty
                    If Not drTemp("Cd_ClienteFidelidade") Is DBNull.Value Then .CdClienteFidelidade = drTemp("Cd_ClienteFidelidade") Else .CdClienteFidelidade = 0

                    If Not drTemp("Vl_UnitTabela") Is DBNull.Value Then .VlUnitTabela = drTemp("Vl_UnitTabela") Else .VlUnitTabela = 0

                    If Not drTemp("No_CheckSum") Is DBNull.Value Then .NoCheckSum = drTemp("No_CheckSum") Else .NoCheckSum = 0

                End With

                ListAbastecimentoBO.Add(oAbastecimentoBO)

            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed. The connection stays in whatever state the caller left
            ' it, which lets several Friend calls share one open connection.
            If Not drTemp Is Nothing Then drTemp.Close()
        End Try

        ' An empty list is returned when nothing matched, so callers can iterate the result
        ' without a Nothing check.
        Return ListAbastecimentoBO

    End Function


    ''' <summary>
    ''' Friend twin of Obter. It has the same zero-key guard and the same single-row mapping, but no
    ''' connection handling. It returns Nothing when no row is found.
    ''' </summary>
    Friend Function _obter(ByRef CdAbastecimento As Integer, ByRef CdPessoaUsuaria As Integer) As AbastecimentoBO

        If CdAbastecimento = Nothing And CdPessoaUsuaria = Nothing Then Throw New Exception("Erro na consulta da Abastecimento, não foi informado o código para pesquisa")

        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        ' Declared without an initialiser, but as a reference variable it starts as Nothing. The
        ' Finally guard relies on this when the DAL call throws before assigning it.
        Dim drTemp As Common.DbDataReader
        Dim oAbastecimentoBO As AbastecimentoBO = Nothing


        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drTemp = oDAL._obter(BDados, CdAbastecimento, CdPessoaUsuaria)

            ' The same columns as Obter are mapped, including Vl_UnitTabela and No_CheckSum.
            ' Qt_VariacaoEncerrante is not mapped here; only _abastecimentosDoBicoNoDia reads it.
            If drTemp.Read() Then
                oAbastecimentoBO = New AbastecimentoBO(BDados)
                With oAbastecimentoBO
                    If Not drTemp("Cd_Abastecimento") Is DBNull.Value Then .CdAbastecimento = drTemp("Cd_Abastecimento") Else .CdAbastecimento = 0

                    If Not drTemp("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = drTemp("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not drTemp("Cd_Agencia") Is DBNull.Value Then .CdAgencia = drTemp("Cd_Agencia") Else .CdAgencia = 0
                    If Not drTemp("Cd_Banco") Is DBNull.Value Then .CdBanco = drTemp("Cd_Banco") Else .CdBanco = 0
                    If Not drTemp("Cd_Bico") Is DBNull.Value Then .CdBico = drTemp("Cd_Bico") Else .CdBico = 0
                    If Not drTemp("Cd_Caixa") Is DBNull.Value Then .CdCaixa = drTemp("Cd_Caixa") Else .CdCaixa = 0
                    If Not drTemp("Cd_Cmc7") Is DBNull.Value Then .CdCmc7 = drTemp("Cd_Cmc7") Else .CdCmc7 = String.Empty
                    If Not drTemp("Cd_Conta") Is DBNull.Value Then .CdConta = drTemp("Cd_Conta") Else .CdConta = String.Empty
                    If Not drTemp("Cd_FuncionarioAbasteceu") Is DBNull.Value Then .CdFuncionarioAbasteceu = drTemp("Cd_FuncionarioAbasteceu") Else .CdFuncionarioAbasteceu = 0
                    If Not drTemp("Cd_FuncionarioFezAfericao") Is DBNull.Value Then .CdFuncionarioFezAfericao = drTemp("Cd_FuncionarioFezAfericao") Else .CdFuncionarioFezAfericao = 0
                    If Not drTemp("Cd_Kardex") Is DBNull.Value Then .CdKardex = drTemp("Cd_Kardex") Else .CdKardex = 0
                    If Not drTemp("Cd_Produto") Is DBNull.Value Then .CdProduto = drTemp("Cd_Produto") Else .CdProduto = 0
                    If Not drTemp("Cd_Unidade") Is DBNull.Value Then .CdUnidade = drTemp("Cd_Unidade") Else .CdUnidade = String.Empty
                    If Not drTemp("Cd_SisTubulacao") Is DBNull.Value Then .CdSisTubulacao = drTemp("Cd_SisTubulacao") Else .CdSisTubulacao = 0
                    If Not drTemp("Cd_Veiculo") Is DBNull.Value Then .CdVeiculo = drTemp("Cd_Veiculo") Else .CdVeiculo = String.Empty
                    If Not drTemp("De_EnderecoLogicoBico") Is DBNull.Value Then .DeEnderecoLogicoBico = drTemp("De_EnderecoLogicoBico") Else .DeEnderecoLogicoBico = String.Empty
                    If Not drTemp("Ds_IdentificadorCartao") Is DBNull.Value Then .DsIdentificadorCartao = drTemp("Ds_IdentificadorCartao") Else .DsIdentificadorCartao = String.Empty
                    If Not drTemp("Ds_PosicaoDosDadosDeIdentificacao") Is DBNull.Value Then .DsPosicaoDosDadosDeIdentificacao = drTemp("Ds_PosicaoDosDadosDeIdentificacao") Else .DsPosicaoDosDadosDeIdentificacao = String.Empty
                    If Not drTemp("Dt_Termino") Is DBNull.Value Then .DtTermino = drTemp("Dt_Termino") Else .DtTermino = Nothing
                    If Not drTemp("Fl_TipoPedidoFeitoAutomacao") Is DBNull.Value Then .FlTipoPedidoFeitoAutomacao = drTemp("Fl_TipoPedidoFeitoAutomacao") Else .FlTipoPedidoFeitoAutomacao = 0
                    If Not drTemp("Ic_Afericao") Is DBNull.Value Then .IcAfericao = drTemp("Ic_Afericao") Else .IcAfericao = False
                    If Not drTemp("Ic_BaixaAutomatica") Is DBNull.Value Then .IcBaixaAutomatica = drTemp("Ic_BaixaAutomatica") Else .IcBaixaAutomatica = False
                    If Not drTemp("Ic_Baixado") Is DBNull.Value Then .IcBaixado = drTemp("Ic_Baixado") Else .IcBaixado = False
                    If Not drTemp("Ic_Marcado") Is DBNull.Value Then .IcMarcado = drTemp("Ic_Marcado") Else .IcMarcado = False
                    If Not drTemp("Ic_Acertado") Is DBNull.Value Then .IcAcertado = drTemp("Ic_Acertado") Else .IcAcertado = False
                    If Not drTemp("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = drTemp("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not drTemp("Nm_IdDocumento") Is DBNull.Value Then .NmIdDocumento = drTemp("Nm_IdDocumento") Else .NmIdDocumento = String.Empty
                    If Not drTemp("No_Bomba") Is DBNull.Value Then .NoBomba = drTemp("No_Bomba") Else .NoBomba = 0
                    If Not drTemp("No_AcertoAbastecimento") Is DBNull.Value Then .NoAcertoAbastecimento = drTemp("No_AcertoAbastecimento") Else .NoAcertoAbastecimento = 0
                    If Not drTemp("No_ChecksumPAF") Is DBNull.Value Then .NoChecksumPAF = drTemp("No_ChecksumPAF") Else .NoChecksumPAF = 0
                    If Not drTemp("No_Contador") Is DBNull.Value Then .NoContador = drTemp("No_Contador") Else .NoContador = 0
                    If Not drTemp("No_EncerranteFechamento") Is DBNull.Value Then .NoEncerranteFechamento = drTemp("No_EncerranteFechamento") Else .NoEncerranteFechamento = 0
                    If Not drTemp("No_EncerranteInicial") Is DBNull.Value Then .NoEncerranteInicial = drTemp("No_EncerranteInicial") Else .NoEncerranteInicial = 0
                    If Not drTemp("No_Hodometro") Is DBNull.Value Then .NoHodometro = drTemp("No_Hodometro") Else .NoHodometro = 0
                    If Not drTemp("No_Mangueira") Is DBNull.Value Then .NoMangueira = drTemp("No_Mangueira") Else .NoMangueira = 0
                    If Not drTemp("No_SequenciaDeEncerrante") Is DBNull.Value Then .NoSequenciaDeEncerrante = drTemp("No_SequenciaDeEncerrante") Else .NoSequenciaDeEncerrante = 0
                    If Not drTemp("No_Tanque") Is DBNull.Value Then .NoTanque = drTemp("No_Tanque") Else .NoTanque = 0
                    If Not drTemp("No_TipoPagamento") Is DBNull.Value Then .NoTipoPagamento = drTemp("No_TipoPagamento") Else .NoTipoPagamento = 0
                    If Not drTemp("No_TipoVencimento") Is DBNull.Value Then .NoTipoVencimento = drTemp("No_TipoVencimento") Else .NoTipoVencimento = 0
                    If Not drTemp("Qt_Litros") Is DBNull.Value Then .QtLitros = drTemp("Qt_Litros") Else .QtLitros = 0
                    If Not drTemp("Qt_LitrosAutomacao") Is DBNull.Value Then .QtLitrosAutomacao = drTemp("Qt_LitrosAutomacao") Else .QtLitrosAutomacao = 0
                    If Not drTemp("Qt_TempoSegundos") Is DBNull.Value Then .QtTempoSegundos = drTemp("Qt_TempoSegundos") Else .QtTempoSegundos = 0
                    If Not drTemp("Tp_OrigemRegistro") Is DBNull.Value Then .TpOrigemRegistro = drTemp("Tp_OrigemRegistro") Else .TpOrigemRegistro = 0
                    If Not drTemp("Tx_DescontoAbastecimento") Is DBNull.Value Then .TxDescontoAbastecimento = drTemp("Tx_DescontoAbastecimento") Else .TxDescontoAbastecimento = 0
                    If Not drTemp("Vl_Preco") Is DBNull.Value Then .VlPreco = drTemp("Vl_Preco") Else .VlPreco = 0
                    If Not drTemp("Vl_Total") Is DBNull.Value Then .VlTotal = drTemp("Vl_Total") Else .VlTotal = 0

                    If Not drTemp("DsOrigemRegistro") Is DBNull.Value Then .DsOrigemRegistro = drTemp("DsOrigemRegistro") Else .DsOrigemRegistro = String.Empty
                    If Not drTemp("NmFuncionarioAbasteceu") Is DBNull.Value Then .NmFuncionarioAbasteceu = drTemp("NmFuncionarioAbasteceu") Else .NmFuncionarioAbasteceu = String.Empty
                    If Not drTemp("NmFuncionarioFezAfericao") Is DBNull.Value Then .NmFuncionarioFezAfericao = drTemp("NmFuncionarioFezAfericao") Else .NmFuncionarioFezAfericao = String.Empty
                    If Not drTemp("Nm_FuncionarioCaixa") Is DBNull.Value Then .NmFuncionarioCaixa = drTemp("Nm_FuncionarioCaixa") Else .NmFuncionarioCaixa = String.Empty
                    If Not drTemp("Dt_Abertura") Is DBNull.Value Then .DtAbertura = drTemp("Dt_Abertura") Else .DtAbertura = String.Empty
                    If Not drTemp("No_Sequencial") Is DBNull.Value Then .NoSequencial = drTemp("No_Sequencial") Else .NoSequencial = String.Empty

                    If Not drTemp("Nm_Produto") Is DBNull.Value Then .NmProduto = drTemp("Nm_Produto") Else .NmProduto = String.Empty
                    If Not drTemp("Ds_SiglaProduto") Is DBNull.Value Then .DsSiglaProduto = drTemp("Ds_SiglaProduto") Else .DsSiglaProduto = String.Empty

                    If Not drTemp("Cd_CaixaOrigem") Is DBNull.Value Then .CdCaixaOrigem = drTemp("Cd_CaixaOrigem") Else .CdCaixaOrigem = 0

                    If Not drTemp("Ic_MarcadoPOS") Is DBNull.Value Then .IcMarcadoPOS = drTemp("Ic_MarcadoPOS") Else .IcMarcadoPOS = False
                    If Not drTemp("Dt_TimeOutMarcadoPOS") Is DBNull.Value Then .DtTimeOutMarcadoPOS = drTemp("Dt_TimeOutMarcadoPOS") Else .DtTimeOutMarcadoPOS = Nothing
                    If Not drTemp("Cd_FuncionarioRecebeu") Is DBNull.Value Then .CdFuncionarioRecebeu = drTemp("Cd_FuncionarioRecebeu") Else .CdFuncionarioRecebeu = 0
                    If Not drTemp("Ds_IdentificadorTerminalTEF") Is DBNull.Value Then .DsIdentificadorTerminalTEF = drTemp("Ds_IdentificadorTerminalTEF") Else .DsIdentificadorTerminalTEF = String.Empty
                    If Not drTemp("No_Recebimento") Is DBNull.Value Then .NoRecebimento = drTemp("No_Recebimento") Else .NoRecebimento = 0
                    If Not drTemp("Nm_ComputadorMarcou") Is DBNull.Value Then .NmComputadorMarcou = drTemp("Nm_ComputadorMarcou") Else .NmComputadorMarcou = String.Empty

                    If Not drTemp("Cd_GrupoProdutoTef") Is DBNull.Value Then .CdGrupoProdutoTef = drTemp("Cd_GrupoProdutoTef") Else .CdGrupoProdutoTef = 0

                    If Not drTemp("Dt_Afericao") Is DBNull.Value Then .DtAfericao = drTemp("Dt_Afericao") Else .DtAfericao = Nothing

                    If Not drTemp("Cd_DesbloqueioBico") Is DBNull.Value Then .CdDesbloqueioBico = drTemp("Cd_DesbloqueioBico") Else .CdDesbloqueioBico = 0

                    If Not drTemp("Ds_IdentificadorRfidCliente") Is DBNull.Value Then .DsIdentificadorRfidCliente = drTemp("Ds_IdentificadorRfidCliente") Else .DsIdentificadorRfidCliente = String.Empty

                    If Not drTemp("Cd_ClienteFidelidade") Is DBNull.Value Then .CdClienteFidelidade = drTemp("Cd_ClienteFidelidade") Else .CdClienteFidelidade = 0
                    If Not drTemp("Vl_UnitTabela") Is DBNull.Value Then .VlUnitTabela = drTemp("Vl_UnitTabela") Else .VlUnitTabela = 0

                    If Not drTemp("No_CheckSum") Is DBNull.Value Then .NoCheckSum = drTemp("No_CheckSum") Else .NoCheckSum = 0

                End With

            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes only the reader, leaving the caller's open connection usable for the next
            ' Friend call.
            If Not drTemp Is Nothing Then drTemp.Close()
        End Try

        Return oAbastecimentoBO
    End Function

    ''' <summary>
    ''' Pass-through to the DAL with no connection handling and no permission check. Its parameter
    ''' order puts CdPessoaUsuaria first, the opposite of _obter. Both parameters are Integer, so
    ''' swapping them compiles silently.
    ''' </summary>
    Friend Function _obterVlUnitTabelaNoAbastecimento(ByRef CdPessoaUsuaria As Integer, ByRef CdAbastecimento As Integer) As Decimal

        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Return oDAL._obterVlUnitTabelaNoAbastecimento(BDados, CdPessoaUsuaria, CdAbastecimento)
    End Function

    ''' <summary>
    ''' Saves a batch. Only BOs whose FoiAtualizado is True are written, all inside one new
    ''' transaction, so either every changed record is stored or, if any _salvar throws, none is. A
    ''' list with no changed items still opens and completes an empty transaction.
    ''' </summary>
    Public Sub Salvar(ByRef AbastecimentoBO As List(Of AbastecimentoBO))

        Try

            ' The permission check uses its own short-lived connection, which is opened and closed
            ' outside the transaction.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closed before the scope begins, so that the reopen below happens while the new
            ' transaction is ambient.
            BDados.FecharConexao()

            ' RequiresNew always starts a fresh transaction, even when the caller is already
            ' inside one. This batch therefore commits or rolls back independently of any outer
            ' scope.
            Using scope As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each oAbastecimentoBO As AbastecimentoBO In AbastecimentoBO
                    ' Unchanged BOs are skipped entirely and are not even rebound to BDados.
                    If oAbastecimentoBO.FoiAtualizado Then
                        ' Rebinding makes the BO write through the connection opened inside the
                        ' scope, whatever BancoDeDados it was created with.
                        oAbastecimentoBO.DefinirBDados(BDados)
                        oAbastecimentoBO._salvar()
                    End If
                Next

                ' Complete is reached only after every save succeeded. Leaving the Using block
                ' without it, through an exception, disposes the scope and rolls the whole batch
                ' back.
                scope.Complete()
            End Using


        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using block has already committed or rolled back, and closes the
            ' connection in both cases.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-record form of Salvar. It uses the same permission and the same RequiresNew scope,
    ''' but it saves unconditionally, without looking at FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef AbastecimentoBO As AbastecimentoBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using scope As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)

                ' Opened inside the scope for the same reason as in the list overload, followed by
                ' the rebind so that _salvar uses this connection.
                BDados.AbrirConexao()
                AbastecimentoBO.DefinirBDados(BDados)
                AbastecimentoBO._salvar()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns a blank BO bound to BDados after checking the Incluir permission. Finally runs after
    ''' the return value has been built, so the caller receives a BO whose connection holder is
    ''' already closed. Incluir and Salvar reopen the connection and rebind the BO before writing.
    ''' </summary>
    Public Function Novo() As AbastecimentoBO

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New AbastecimentoBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one record under the Incluir permission and returns whatever Integer _incluir
    ''' produces. The insert is not wrapped in a transaction of its own.
    ''' </summary>
    Public Function Incluir(ByRef Abastecimento As AbastecimentoBO) As Integer

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            Abastecimento.DefinirBDados(BDados)

            ' The value of _incluir is returned from inside Try, and Finally still closes the
            ' connection after it has been computed.
            Return Abastecimento._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one record under the Alterar permission, binding the BO to this BDados first. Like
    ''' Incluir, it opens no transaction of its own.
    ''' </summary>
    Public Sub Alterar(ByRef Abastecimento As AbastecimentoBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Abastecimento.DefinirBDados(BDados)
            Abastecimento._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every BO in the list inside one RequiresNew transaction, without checking any change
    ''' flag. A failure on any item rolls back all the deletions made earlier in the same call.
    ''' </summary>
    Public Sub Excluir(ByRef AbastecimentoBO As List(Of AbastecimentoBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Deletion follows the list order. Each BO is rebound to the transaction's
                ' connection before its own _excluir runs.
                For Each oAbastecimentoBO As AbastecimentoBO In AbastecimentoBO
                    oAbastecimentoBO.DefinirBDados(BDados)
                    oAbastecimentoBO._excluir()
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
    ''' Single-record delete, with the same permission check and its own RequiresNew transaction.
    ''' </summary>
    Public Sub Excluir(ByRef AbastecimentoBO As AbastecimentoBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                AbastecimentoBO.DefinirBDados(BDados)
                AbastecimentoBO._excluir()
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection whether the scope completed or rolled back.
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Builds a BicoBP on the same BancoDeDados and user, so work done through it shares this
    ''' instance's connection state.
    ''' </summary>
    Private Function _bicoBP() As BicoBP
        Dim oBicoBP As New BicoBP(Me.BDados, Me.usuarioVO)
        Return oBicoBP
    End Function

    'Método privado que verifica se o usuário possui permissão para executar a respectiva funcionalidade
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        ' Starts as False, but each recognised name below sets it to True, so the function never
        ' returns False. The five accepted names return True and any other name throws. The user
        ' lookup through Contexto._obterUsuario runs first on every call, before the name is
        ' examined.
        Dim IcPermitido As Boolean = False

        ' Instancia BP de Usuario para obter informações so usuário
        Dim oUsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, Me.BDados)

        ' The accepted strings are the literal names callers pass: Consultar, Incluir, Alterar,
        ' Excluir and the spelling Impremir. A caller must use exactly these strings.
        Select Case dsMetodo
            Case "Consultar"
                'Esta com autorização para consultar os registro de Um Abastecimento
                IcPermitido = True

            Case "Incluir"
                IcPermitido = True

            Case "Alterar"
                IcPermitido = True

            Case "Excluir"
                IcPermitido = True

            Case "Impremir"
                IcPermitido = True


            ' Any other name throws an ErroGenericoException whose text embeds dsMetodo. For
            ' example, passing Imprimir produces a message naming Imprimir and telling the user to
            ' contact technical support.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select

        Return IcPermitido
    End Function


    ''' <summary>
    ''' Handler shape for progress notifications on this class's AndamentoAbastecimento event, which
    ''' carry a single text argument.
    ''' </summary>
    Public Delegate Sub AndamentoAbastecimentoEventHandler(ByVal DsAndamento As String)
    Public Event AndamentoAbastecimento As AndamentoAbastecimentoEventHandler


    ''' <summary>
    ''' Opens the connection and delegates to _baixarAbastecimento. There is no permission check and
    ''' no transaction scope, so the single DAL call runs directly on the opened connection.
    ''' </summary>
    Public Sub BaixarAbastecimento(ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer)

        Try
            BDados.AbrirConexao()

            _baixarAbastecimento(CdPessoaUsuaria, CdAbastecimento)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Same wrapper pattern around _baixarAbastecimentoComoAfericao, passing CdFuncionario through
    ''' unchanged.
    ''' </summary>
    Public Sub BaixarAbastecimentoComoAfericao(ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer, ByVal CdFuncionario As Integer)

        Try
            BDados.AbrirConexao()

            _baixarAbastecimentoComoAfericao(CdPessoaUsuaria, CdAbastecimento, CdFuncionario)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Wrapper around _voltarAbastecimentoParaPendente. The state change itself is done entirely by
    ''' the DAL.
    ''' </summary>
    Public Sub VoltarAbastecimentoParaPendente(ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer)

        Try
            BDados.AbrirConexao()

            _voltarAbastecimentoParaPendente(CdPessoaUsuaria, CdAbastecimento)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Returns the DAL's Boolean directly. The Return inside Try still lets Finally close the
    ''' connection afterwards.
    ''' </summary>
    Public Function VerificarSeAbastecimentoFoiBaixado(ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer) As Boolean

        Try
            BDados.AbrirConexao()

            Return _verificarSeAbastecimentoFoiBaixado(CdPessoaUsuaria, CdAbastecimento)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' Delegates to the DAL's _calcularConsumo for one CdCliente under one CdPessoaUsuaria. No
    ''' value comes back to the caller, and there is no permission check.
    ''' </summary>
    Public Sub CalcularConsumo(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer)
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Dim drTemp As Common.DbDataReader = Nothing
        Dim oRetorno As New RetornoSPVO
        Try
            BDados.AbrirConexao()

            oDAL._calcularConsumo(BDados, CdPessoaUsuaria, CdCliente)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns one partially filled BO per row of the DAL result, after the Consultar permission
    ''' check. Only CdFuncionarioAbasteceu and NmFuncionarioAbasteceu are set. Every other property
    ''' keeps the BO's initial value and carries no data from this query.
    ''' </summary>
    Public Function FuncionarioCaixaComAbastecimentoPendente(ByVal CdPessoaUsuaria As Integer, ByVal CdFuncionario As Integer) As List(Of AbastecimentoBO)
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Dim drTemp As Common.DbDataReader = Nothing
        Dim ListAbastecimentoBO As New List(Of AbastecimentoBO)

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drTemp = oDAL._funcionarioCaixaComAbastecimentoPendente(BDados, CdPessoaUsuaria, CdFuncionario)

            While drTemp.Read
                Dim oAbastecimentoBO As New AbastecimentoBO(BDados)
                With oAbastecimentoBO
                    ' Here the name column is Nm_FuncionarioAbasteceu, with an underscore. The
                    ' full loaders instead read the NmFuncionarioAbasteceu alias.
                    If Not drTemp("Cd_FuncionarioAbasteceu") Is DBNull.Value Then .CdFuncionarioAbasteceu = drTemp("Cd_FuncionarioAbasteceu") Else .CdFuncionarioAbasteceu = 0
                    If Not drTemp("Nm_FuncionarioAbasteceu") Is DBNull.Value Then .NmFuncionarioAbasteceu = drTemp("Nm_FuncionarioAbasteceu") Else .NmFuncionarioAbasteceu = String.Empty
                End With

                ListAbastecimentoBO.Add(oAbastecimentoBO)

            End While
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not drTemp Is Nothing Then drTemp.Close()
        End Try

        Return ListAbastecimentoBO

    End Function

    ''' <summary>
    ''' Moves each abastecimento in ListAbastecimento to CdCaixa inside one RequiresNew transaction,
    ''' so a failure on any element rolls back the transfers already made. No permission check is
    ''' made.
    ''' </summary>
    Public Sub TransfererirAbasteimentoParaEsseCaixa(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal ListAbastecimento As ArrayList)

        Try
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                ' Unlike Salvar, the connection is opened for the first time inside the scope,
                ' with no earlier open outside it.
                BDados.AbrirConexao()

                _transfererirAbasteimentoParaEsseCaixa(CdPessoaUsuaria, CdCaixa, ListAbastecimento)

                ' Complete is reached only after every element has been transferred. An exception
                ' skips it, and disposing the scope undoes the partial transfer.
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Boolean answer straight from the DAL, wrapped in the usual open and close of the connection.
    ''' </summary>
    Public Function VerificaSeAbastecimentoEstaPendente(ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer) As Boolean
        Try
            BDados.AbrirConexao()

            Return _verificaSeAbastecimentoEstaPendente(CdPessoaUsuaria, CdAbastecimento)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Forwards the terminal identifier, the record code and DtVendaPOS unchanged. The date comes
    ''' from the caller, so this class never reads the system clock for it.
    ''' </summary>
    Public Sub AtualizarAndamentoAbastecimentoParaVendaPOSAtual(ByVal CdPessoaUsuaria As Integer, ByVal DsIdentificadorTerminalTEF As String, ByVal CdAbastecimento As Integer, ByVal DtVendaPOS As Date)

        Try
            BDados.AbrirConexao()

            _atualizarAndamentoAbastecimentoParaVendaPOSAtual(CdPessoaUsuaria, DsIdentificadorTerminalTEF, CdAbastecimento, DtVendaPOS)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the DAL's Decimal total for one record, with no permission check.
    ''' </summary>
    Public Function ObterValorTotalDoAbastecimento(ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer) As Decimal
        Try
            BDados.AbrirConexao()

            Return _obterValorTotalDoAbastecimento(CdPessoaUsuaria, CdAbastecimento)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' DtAtual is supplied by the caller and passed through unchanged. Which records the update
    ''' touches is decided entirely by the DAL.
    ''' </summary>
    Public Sub AtualizarAndamentoAbastecimentoQueNaoForamCocluidoPOS(ByVal CdPessoaUsuaria As Integer, ByVal DtAtual As Date)

        Try
            BDados.AbrirConexao()

            _atualizarAndamentoAbastecimentoQueNaoForamCocluidoPOS(CdPessoaUsuaria, DtAtual)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' The helper returns Decimal, and this Function's Integer return type makes VB convert the
    ''' value on return. Any fractional part is rounded to the nearest integer, with halves going to
    ''' the even value.
    ''' </summary>
    Public Function ObterCdFuncionarioDoAbastecimento(ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer) As Integer
        Try
            BDados.AbrirConexao()

            Return _obterCdFuncionarioDoAbastecimento(CdPessoaUsuaria, CdAbastecimento)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' Passes NoRecebimento and CdFuncionarioRecebeu to the DAL in a single call. This is the write
    ''' counterpart of the No_Recebimento and Cd_FuncionarioRecebeu columns that the loaders read.
    ''' </summary>
    Public Sub AtualizarAbastecimentoComRecebimentoEFuncionarioRecebeu(ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer, ByVal NoRecebimento As Integer, ByVal CdFuncionarioRecebeu As Integer)

        Try
            BDados.AbrirConexao()

            _atualizarAbastecimentoComRecebimentoEFuncionarioRecebeu(CdPessoaUsuaria, CdAbastecimento, NoRecebimento, CdFuncionarioRecebeu)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' The encerrante readings travel as String, not numbers, so their formatting is whatever the
    ''' caller supplies. The Integer returned by the DAL goes back unchanged.
    ''' </summary>
    Public Function ObterCodigoAbastecimentoPeloEncerrante(ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer, ByVal NoEncerranteInicial As String, ByVal NoEncerranteFinal As String) As Integer
        Try
            BDados.AbrirConexao()

            Return _obterCodigoAbastecimentoPeloEncerrante(CdPessoaUsuaria, CdBico, NoEncerranteInicial, NoEncerranteFinal)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' IcMarcar selects the direction: the same call marks when it is True and unmarks when it is
    ''' False.
    ''' </summary>
    Public Sub MarcarOuDesmarcarAbastecimento(ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer, ByVal IcMarcar As Boolean)

        Try
            BDados.AbrirConexao()

            _marcarOuDesmarcarAbastecimento(CdPessoaUsuaria, CdAbastecimento, IcMarcar)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Clears marks for one computer name in a single DAL call, rather than looping over records
    ''' here.
    ''' </summary>
    Public Sub DesmarcarTodosAbastecimentoDoNmComputador(ByVal CdPessoaUsuaria As Integer, ByVal NmComputadorMarcou As String)

        Try
            BDados.AbrirConexao()

            _desmarcarTodosAbastecimentoDoNmComputador(CdPessoaUsuaria, NmComputadorMarcou)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Unlike MarcarOuDesmarcarAbastecimento there is no direction flag; the DAL receives only the
    ''' record code and the computer name.
    ''' </summary>
    Public Sub MarcarOuDesmarcarAbastecimentoComNmComputador(ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer, ByVal NmComputadorMarcou As String)

        Try
            BDados.AbrirConexao()

            _marcarOuDesmarcarAbastecimentoComNmComputador(CdPessoaUsuaria, CdAbastecimento, NmComputadorMarcou)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the DAL's Long for the given filter combination unchanged. The NmComputadorMarcou,
    ''' cashier, attendant and nozzle filters go to the DAL in this order.
    ''' </summary>
    Public Function ConsultarChecksumDaTabelaDeAbastecimento(ByVal CdPessoaUsuaria As Integer, ByVal NmComputadorMarcou As String, ByVal CdFuncionarioCaixa As Integer,
                                                  ByVal CdFuncionarioAbasteceu As Integer, ByVal CdBico As Integer) As Long

        Try
            BDados.AbrirConexao()

            Return _consultarChecksumDaTabelaDeAbastecimento(CdPessoaUsuaria, NmComputadorMarcou, CdFuncionarioCaixa, CdFuncionarioAbasteceu, CdBico)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' DsListAbastecimento is passed as one string, and its format is defined by the DAL. No
    ''' permission check is made. Each row becomes an AbastecimentoAfericaoVO, with DBNull mapped to
    ''' 0, String.Empty or Nothing.
    ''' </summary>
    Public Function ObterAbatecimentoQueForamBaixadoComoAfericao(ByVal CdPessoaUsuaria As Integer, ByVal DsListAbastecimento As String) As List(Of AbastecimentoAfericaoVO)

        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Dim drTemp As Common.DbDataReader = Nothing

        Dim ListAbastecimento As New List(Of AbastecimentoAfericaoVO)

        Try
            BDados.AbrirConexao()

            drTemp = oDAL._obterAbatecimentoQueForamBaixadoComoAfericao(BDados, CdPessoaUsuaria, DsListAbastecimento)

            While drTemp.Read
                Dim oAbastecimentoAfericaoVO As New AbastecimentoAfericaoVO
                With oAbastecimentoAfericaoVO
                    ' The VO holds a smaller, nozzle-oriented column set than AbastecimentoBO, so
                    ' this mapping is maintained separately from the BO loaders.
                    If Not drTemp("Cd_Bico") Is DBNull.Value Then .CdBico = drTemp("Cd_Bico") Else .CdBico = 0
                    If Not drTemp("Cd_SisTubulacao") Is DBNull.Value Then .CdSisTubulacao = drTemp("Cd_SisTubulacao") Else .CdSisTubulacao = 0
                    If Not drTemp("Ds_Bico") Is DBNull.Value Then .DsBico = drTemp("Ds_Bico") Else .DsBico = String.Empty
                    If Not drTemp("Ds_Bico") Is DBNull.Value Then .DsBico = drTemp("Ds_Bico") Else .DsBico = String.Empty
                    If Not drTemp("No_EncerranteFechamento") Is DBNull.Value Then .NoEncerranteFechamento = drTemp("No_EncerranteFechamento") Else .NoEncerranteFechamento = 0
                    ' No_EncerranteAnterior is a column of this query only. None of the
                    ' AbastecimentoBO loaders in this class read it.
                    If Not drTemp("No_EncerranteAnterior") Is DBNull.Value Then .NoEncerranteAnterior = drTemp("No_EncerranteAnterior") Else .NoEncerranteAnterior = 0
                    If Not drTemp("Qt_Litros") Is DBNull.Value Then .QtLitros = drTemp("Qt_Litros") Else .QtLitros = 0
                    If Not drTemp("Vl_Preco") Is DBNull.Value Then .VlPreco = drTemp("Vl_Preco") Else .VlPreco = 0
                    If Not drTemp("Vl_Total") Is DBNull.Value Then .VlTotal = drTemp("Vl_Total") Else .VlTotal = 0
                    If Not drTemp("Cd_Produto") Is DBNull.Value Then .CdProduto = drTemp("Cd_Produto") Else .CdProduto = 0
                    If Not drTemp("Nm_Produto") Is DBNull.Value Then .NmProduto = drTemp("Nm_Produto") Else .NmProduto = String.Empty
                    If Not drTemp("Cd_Unidade") Is DBNull.Value Then .CdUnidade = drTemp("Cd_Unidade") Else .CdUnidade = String.Empty
                    If Not drTemp("Dt_Termino") Is DBNull.Value Then .DtTermino = drTemp("Dt_Termino") Else .DtTermino = Nothing

                End With

                ListAbastecimento.Add(oAbastecimentoAfericaoVO)

            End While
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            ' The connection is closed before the reader, on both the normal and the exception
            ' path.
            If Not drTemp Is Nothing Then drTemp.Close()
        End Try

        Return ListAbastecimento

    End Function

    ''' <summary>
    ''' Returns per-funcionario totals as AbastecimentoAgrupadoPorFuncionarioVO rows, after the
    ''' Consultar permission check. CdFuncionarioCaixa defaults to 0 and is passed through as it is.
    ''' </summary>
    Public Function ConsultarAbastecimentoAgrupadoPorFuncionario(ByVal CdPessoaUsuaria As Integer, Optional ByVal CdFuncionarioCaixa As Integer = 0) As List(Of AbastecimentoAgrupadoPorFuncionarioVO)

        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Dim drTemp As Common.DbDataReader = Nothing

        Dim ListAbastecimentoVO As New List(Of AbastecimentoAgrupadoPorFuncionarioVO)

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drTemp = oDAL._consultarAbastecimentoAgrupadoPorFuncionario(BDados, CdPessoaUsuaria, CdFuncionarioCaixa)

            While drTemp.Read
                Dim oAbastecimentoAgrupadoPorFuncionarioVO As New AbastecimentoAgrupadoPorFuncionarioVO
                With oAbastecimentoAgrupadoPorFuncionarioVO
                    If Not drTemp("Cd_FuncionarioAbasteceu") Is DBNull.Value Then .CdFuncionarioAbasteceu = drTemp("Cd_FuncionarioAbasteceu") Else .CdFuncionarioAbasteceu = 0
                    If Not drTemp("Nm_FuncionarioAbasteceu") Is DBNull.Value Then .NmFuncionarioAbasteceu = drTemp("Nm_FuncionarioAbasteceu") Else .NmFuncionarioAbasteceu = String.Empty
                    ' The counts and values come in marked and not-marked pairs. Each is read
                    ' independently, so a NULL in one leaves the others intact as 0 or their real
                    ' value.
                    If Not drTemp("Qt_NaoMarcado") Is DBNull.Value Then .QtNaoMarcado = drTemp("Qt_NaoMarcado") Else .QtNaoMarcado = 0
                    If Not drTemp("Vl_NaoMarcado") Is DBNull.Value Then .VlNaoMarcado = drTemp("Vl_NaoMarcado") Else .VlNaoMarcado = 0
                    If Not drTemp("Qt_Marcado") Is DBNull.Value Then .QtMarcado = drTemp("Qt_Marcado") Else .QtMarcado = 0
                    If Not drTemp("Vl_Marcado") Is DBNull.Value Then .VlMarcado = drTemp("Vl_Marcado") Else .VlMarcado = 0
                End With

                ListAbastecimentoVO.Add(oAbastecimentoAgrupadoPorFuncionarioVO)

            End While
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not drTemp Is Nothing Then drTemp.Close()
        End Try
        Return ListAbastecimentoVO
    End Function

    ''' <summary>
    ''' Single DAL call with connection handling only. The whole correction is performed by the DAL,
    ''' with no permission check.
    ''' </summary>
    Public Sub CorrigirAbastecimentoBaixadoQueContinuarPendente(ByVal CdPessoaUsuaria As Integer)
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Try
            BDados.AbrirConexao()
            oDAL._corrigirAbastecimentoBaixadoQueContinuarPendente(BDados, CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the previous method, but narrowed to one CdCaixa.
    ''' </summary>
    Public Sub CorrigeAbastecimentoBaixadoQueNaoEstaNemEmNotaENemEmCupom(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Try
            BDados.AbrirConexao()
            oDAL._corrigeAbastecimentoBaixadoQueNaoEstaNemEmNotaENemEmCupom(BDados, CdPessoaUsuaria, CdCaixa)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Routes through the Public _corrigeAbastecimentoBaixadoComoPendente, which uses this same
    ''' open BDados.
    ''' </summary>
    Public Sub CorrigeAbastecimentoBaixadoComoPendente(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Try
            BDados.AbrirConexao()
            _corrigeAbastecimentoBaixadoComoPendente(CdPessoaUsuaria, CdCaixa)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the Decimal from _valorAbastecimentoPendente for one CdCaixa, with the connection
    ''' closed afterwards by Finally.
    ''' </summary>
    Public Function ValorAbastecimentoPendente(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Decimal
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Try
            BDados.AbrirConexao()
            Return _valorAbastecimentoPendente(CdPessoaUsuaria, CdCaixa)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Wraps _seExistirAbastecimentoPendenteQueFoiEmitidoCupomMudaParaBaixado in the usual open and
    ''' close. The conditional update is decided by the DAL.
    ''' </summary>
    Public Sub SeExistirAbastecimentoPendenteQueFoiEmitidoCupomMudaParaBaixado(ByVal CdPessoaUsuaria As Integer)
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Try
            BDados.AbrirConexao()
            _seExistirAbastecimentoPendenteQueFoiEmitidoCupomMudaParaBaixado(CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' The lookup takes only the RFID identifier, with no CdPessoaUsuaria, and returns the DAL's
    ''' Integer.
    ''' </summary>
    Public Function ObterClienteFidelidadeNoAbastecimento(ByVal DsIdentificadorRfidCliente As String) As Integer
        Try
            BDados.AbrirConexao()

            Return _obterClienteFidelidadeNoAbastecimento(DsIdentificadorRfidCliente)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' Public wrapper that opens the connection around _abastecimentosDoBicoNoDia, so the reduced
    ''' column set described there applies to its result.
    ''' </summary>
    Public Function AbastecimentosDoBicoNoDia(ByVal CdPessoaUsuaria As Integer, ByVal DeEnderecoLogicoBico As String, ByVal DtVerificacao As Date) As List(Of AbastecimentoBO)
        Try
            BDados.AbrirConexao()

            Return _abastecimentosDoBicoNoDia(CdPessoaUsuaria, DeEnderecoLogicoBico, DtVerificacao)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Checks that one nozzle's abastecimentos on DtVerificacao form a continuous chain of closing
    ''' encerrante readings. It appends a message to DsResultado for each gap over 1 unit and
    ''' returns False if any was found. DsResultado is ByRef and only appended to, so text from the
    ''' caller is kept. A day with no records returns True.
    ''' </summary>
    Public Function VerificarSequenciaDeAbastecimentos(ByVal CdPessoaUsuria As Integer, ByVal CdBico As Integer, ByVal DeEnderecoLogicoBico As String, ByVal DtVerificacao As DateTime, ByRef DsResultado As String) As Boolean
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Dim NoEncerranteAnterior As Double
        Dim ListAbastecimento As List(Of AbastecimentoBO)
        Dim TemErro As Boolean
        Try
            BDados.AbrirConexao()
            ' The baseline reading before the day is looked up by CdBico. The day's list below is
            ' looked up by DeEnderecoLogicoBico, so both arguments must identify the same nozzle
            ' for the chain to line up.
            NoEncerranteAnterior = oDAL._encerranteAnteriorAoDia(BDados, CdPessoaUsuria, CdBico, DtVerificacao)
            ' Uses the Friend loader because the connection is already open. It is the only loader
            ' here that fills QtVariacaoEncerrante, which the check subtracts.
            ListAbastecimento = _abastecimentosDoBicoNoDia(CdPessoaUsuria, DeEnderecoLogicoBico, DtVerificacao)

            ' -1 marks that no record has been seen yet. The first record always replaces it, so
            ' that record is compared within its own sequence.
            Dim NoSequenciaDeAbastecimento As Long = -1

            For Each oAbastecimentoBO As AbastecimentoBO In ListAbastecimento
                If NoSequenciaDeAbastecimento = -1 Then
                    NoSequenciaDeAbastecimento = oAbastecimentoBO.NoSequenciaDeEncerrante
                End If
                ' When the DAL gave no baseline (0), the first record supplies one: its closing
                ' reading minus its litres. For example, fechamento 5020.0 with QtLitros 20.0
                ' gives a baseline of 5000.0, so that record's difference reduces to minus its
                ' QtVariacaoEncerrante. Later records re-enter this branch only if a previous
                ' closing reading was 0.
                If NoEncerranteAnterior = 0 Then
                    NoEncerranteAnterior = oAbastecimentoBO.NoEncerranteFechamento - oAbastecimentoBO.QtLitros
                End If
                ' se é igual então vamos verificar se não houve quebra de sequência, se a um diferença entre o encerrante final do abastecimento anterior e o encerrante inicial do abastecimento com o maior NoSeqencia
                If NoSequenciaDeAbastecimento = oAbastecimentoBO.NoSequenciaDeEncerrante Then
                    ' The expected closing reading is the previous closing plus litres, corrected
                    ' by QtVariacaoEncerrante, and a mismatch over 1 in either direction is
                    ' reported. Example: previous 1020.5, QtLitros 30, fechamento 1055 and
                    ' variation 0 give 1050.5 - 1055 = -4.5, whose absolute value exceeds 1, so an
                    ' error is recorded. A fechamento of 1051 would give -0.5 and pass.
                    If Math.Abs((NoEncerranteAnterior + oAbastecimentoBO.QtLitros) - oAbastecimentoBO.NoEncerranteFechamento - oAbastecimentoBO.QtVariacaoEncerrante) > 1 Then
                        ' Messages are joined by ", " and a carriage return. The very first
                        ' message gets no leading separator unless the caller passed text in.
                        If DsResultado <> "" Then
                            DsResultado = DsResultado & ", " & vbCr
                        End If
                        TemErro = True
                        ' The reported figure is rounded to two decimals and does not include
                        ' QtVariacaoEncerrante. For a record with variation 2 and a raw gap of
                        ' 3.4, the check sees 1.4 and flags it, yet the message says 3.4.
                        DsResultado = DsResultado & "Diferença de " & Math.Round((NoEncerranteAnterior + oAbastecimentoBO.QtLitros) - oAbastecimentoBO.NoEncerranteFechamento, 2).ToString & " antes do abastecimento " & oAbastecimentoBO.CdAbastecimento.ToString & " bico:" & CdBico.ToString
                    End If
                Else
                    ' A change of NoSequenciaDeEncerrante starts a new chain. The record that
                    ' starts it is not compared; it only becomes the new sequence and the new
                    ' reference.
                    NoSequenciaDeAbastecimento = oAbastecimentoBO.NoSequenciaDeEncerrante
                    NoEncerranteAnterior = oAbastecimentoBO.NoEncerranteFechamento
                End If
                ' Whichever branch ran, this record's closing reading becomes the reference for
                ' the next one, so records are checked in the order the DAL returned them.
                NoEncerranteAnterior = oAbastecimentoBO.NoEncerranteFechamento
            Next
            ' True when no gap exceeded the tolerance; DsResultado then holds only what the caller
            ' passed in.
            Return Not TemErro
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Reports abastecimentos that the DAL lists as baixado more than once for DtFechamento. It
    ''' returns True when that list is empty. Otherwise each code is appended to DsResultado and the
    ''' function returns False.
    ''' </summary>
    Public Function VerificarBaixaAbastecimentoDuplicidade(ByVal CdPessoaUsuaria As Integer, ByVal DtFechamento As Date, ByRef DsResultado As String) As Boolean
        Dim ListAbastecimento As New List(Of AbastecimentoBO)
        Dim Resultado As Boolean
        Try
            BDados.AbrirConexao()
            ' Runs on the connection opened just above, through the Friend loader that fills only
            ' CdAbastecimento and QtBaixasDoAbastecimento.
            ListAbastecimento = _baixaAbastecimentoDuplicidade(CdPessoaUsuaria, DtFechamento)
            If ListAbastecimento.Count = 0 Then
                ' The early Return still runs Finally, so the connection is closed on this path
                ' too.
                Return True
            End If
            For Each Abastecimento As AbastecimentoBO In ListAbastecimento
                ' Messages are separated by vbCr alone. With codes 10 and 12 and an empty
                ' DsResultado on entry, the result is the message for 10, a carriage return, then
                ' the message for 12.
                If DsResultado <> "" Then
                    DsResultado = DsResultado & vbCr
                End If
                DsResultado = DsResultado & "O abastecimento :" & Abastecimento.CdAbastecimento.ToString & " foi baixado em duplicidade, solicite orientação ao suporte técnico."
                Resultado = False
            Next
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        ' Resultado is never set to True anywhere, so reaching this line always returns False.
        Return Resultado
    End Function

    ''' <summary>
    ''' Returns the Decimal from _quantidadeAbastecimentoPendente for DtLmc, wrapped in the usual
    ''' open and close.
    ''' </summary>
    Public Function QuantidadeAbastecimentoPendente(ByVal CdPessoaUsuaria As Integer, ByVal DtLmc As Date) As Decimal
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Try
            BDados.AbrirConexao()
            Return _quantidadeAbastecimentoPendente(CdPessoaUsuaria, DtLmc)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns the BO built by _VendaDoBicoNoDia, which is Nothing when the DAL finds no row.
    ''' </summary>
    Public Function VendaDoBicoNoDia(ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer, ByVal CdProduto As Integer, ByVal DtLmc As Date) As AbastecimentoBO
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Try
            BDados.AbrirConexao()
            Return _VendaDoBicoNoDia(CdPessoaUsuaria, CdBico, CdProduto, DtLmc)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Friend pass-through that needs BDados already open. It does no permission check and leaves
    ''' the connection open; BaixarAbastecimento is the wrapper that opens and closes around it.
    ''' </summary>
    Friend Sub _baixarAbastecimento(ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer)
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        oDAL._baixarAbastecimento(BDados, CdPessoaUsuaria, CdAbastecimento)
    End Sub

    ''' <summary>
    ''' Friend counterpart of BaixarAbastecimentoComoAfericao, forwarding the three codes to the DAL
    ''' on the caller's open connection.
    ''' </summary>
    Friend Sub _baixarAbastecimentoComoAfericao(ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer, ByVal CdFuncionario As Integer)
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        oDAL._baixarAbastecimentoComoAfericao(BDados, CdPessoaUsuaria, CdAbastecimento, CdFuncionario)
    End Sub


    ''' <summary>
    ''' Friend counterpart of VoltarAbastecimentoParaPendente. Several of these calls can be chained
    ''' inside one caller-held connection or scope.
    ''' </summary>
    Friend Sub _voltarAbastecimentoParaPendente(ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer)
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        oDAL._voltarAbastecimentoParaPendente(BDados, CdPessoaUsuaria, CdAbastecimento)
    End Sub


    ''' <summary>
    ''' Returns the DAL's Boolean as it is. The caller must have opened BDados first.
    ''' </summary>
    Friend Function _verificarSeAbastecimentoFoiBaixado(ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer) As Boolean
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Return oDAL._verificarSeAbastecimentoFoiBaixado(BDados, CdPessoaUsuaria, CdAbastecimento)
    End Function


    ''' <summary>
    ''' Calls the DAL once per element, in index order, passing each element of the untyped
    ''' ArrayList as it is. Each element must therefore be something the DAL's abastecimento
    ''' parameter accepts. With an empty list, no DAL call is made.
    ''' </summary>
    Friend Sub _transfererirAbasteimentoParaEsseCaixa(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal ListAbastecimento As ArrayList)
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Dim i As Integer = Nothing

        For i = 0 To ListAbastecimento.Count - 1
            oDAL._transfererirAbasteimentoParaEsseCaixa(BDados, CdPessoaUsuaria, CdCaixa, ListAbastecimento(i))

        Next
    End Sub


    ''' <summary>
    ''' Friend form of VerificaSeAbastecimentoEstaPendente, returning the DAL's Boolean on an
    ''' already-open connection.
    ''' </summary>
    Friend Function _verificaSeAbastecimentoEstaPendente(ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer) As Boolean
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Return oDAL._verificaSeAbastecimentoEstaPendente(BDados, CdPessoaUsuaria, CdAbastecimento)
    End Function

    ''' <summary>
    ''' Friend form of the POS progress update. All four arguments reach the DAL unchanged.
    ''' </summary>
    Friend Sub _atualizarAndamentoAbastecimentoParaVendaPOSAtual(ByVal CdPessoaUsuaria As Integer, ByVal DsIdentificadorTerminalTEF As String, ByVal CdAbastecimento As Integer, ByVal DtVendaPOS As Date)
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        oDAL._atualizarAndamentoAbastecimentoParaVendaPOSAtual(BDados, CdPessoaUsuaria, DsIdentificadorTerminalTEF, CdAbastecimento, DtVendaPOS)
    End Sub

    ''' <summary>
    ''' Decimal total straight from the DAL; ObterValorTotalDoAbastecimento adds the connection
    ''' handling.
    ''' </summary>
    Friend Function _obterValorTotalDoAbastecimento(ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer) As Decimal
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Return oDAL._obterValorTotalDoAbastecimento(BDados, CdPessoaUsuaria, CdAbastecimento)
    End Function


    ''' <summary>
    ''' Friend form of the update for POS sales that were not concluded, driven by the caller's
    ''' DtAtual.
    ''' </summary>
    Friend Sub _atualizarAndamentoAbastecimentoQueNaoForamCocluidoPOS(ByVal CdPessoaUsuaria As Integer, ByVal DtAtual As Date)
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        oDAL._atualizarAndamentoAbastecimentoQueNaoForamCocluidoPOS(BDados, CdPessoaUsuaria, DtAtual)
    End Sub

    ''' <summary>
    ''' Declared As Decimal, although the public ObterCdFuncionarioDoAbastecimento returns Integer.
    ''' The DAL value passes through this Decimal before that conversion happens.
    ''' </summary>
    Friend Function _obterCdFuncionarioDoAbastecimento(ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer) As Decimal
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Return oDAL._obterCdFuncionarioDoAbastecimento(BDados, CdPessoaUsuaria, CdAbastecimento)
    End Function

    ''' <summary>
    ''' The Friend name is spelled _obterKadexDoAbastecimento, while the DAL method it calls is
    ''' _obterKardexDoAbastecimento. Search for both spellings when tracing callers.
    ''' </summary>
    Friend Function _obterKadexDoAbastecimento(ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer) As Decimal
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Return oDAL._obterKardexDoAbastecimento(BDados, CdPessoaUsuaria, CdAbastecimento)
    End Function


    ''' <summary>
    ''' Friend form of the update that records the receipt number and the receiving funcionario.
    ''' </summary>
    Friend Sub _atualizarAbastecimentoComRecebimentoEFuncionarioRecebeu(ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer, ByVal NoRecebimento As Integer, ByVal CdFuncionarioRecebeu As Integer)
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        oDAL._atualizarAbastecimentoComRecebimentoEFuncionarioRecebeu(BDados, CdPessoaUsuaria, CdAbastecimento, NoRecebimento, CdFuncionarioRecebeu)
    End Sub

    ''' <summary>
    ''' Friend form of the encerrante lookup. Both readings stay strings all the way to the DAL.
    ''' </summary>
    Friend Function _obterCodigoAbastecimentoPeloEncerrante(ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer, ByVal NoEncerranteInicial As String, ByVal NoEncerranteFinal As String) As Integer
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Return oDAL._obterCodigoAbastecimentoPeloEncerrante(BDados, CdPessoaUsuaria, CdBico, NoEncerranteInicial, NoEncerranteFinal)
    End Function


    ''' <summary>
    ''' Friend form of the mark/unmark toggle, driven by IcMarcar.
    ''' </summary>
    Friend Sub _marcarOuDesmarcarAbastecimento(ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer, ByVal IcMarcar As Boolean)
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        oDAL._marcarOuDesmarcarAbastecimento(BDados, CdPessoaUsuaria, CdAbastecimento, IcMarcar)
    End Sub


    ''' <summary>
    ''' Friend form of the bulk unmark by computer name.
    ''' </summary>
    Friend Sub _desmarcarTodosAbastecimentoDoNmComputador(ByVal CdPessoaUsuaria As Integer, ByVal NmComputadorMarcou As String)
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        oDAL._desmarcarTodosAbastecimentoDoNmComputador(BDados, CdPessoaUsuaria, NmComputadorMarcou)
    End Sub

    ''' <summary>
    ''' Friend form of the per-record mark that carries the computer name.
    ''' </summary>
    Friend Sub _marcarOuDesmarcarAbastecimentoComNmComputador(ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer, ByVal NmComputadorMarcou As String)
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        oDAL._marcarOuDesmarcarAbastecimentoComNmComputador(BDados, CdPessoaUsuaria, CdAbastecimento, NmComputadorMarcou)
    End Sub


    ''' <summary>
    ''' Friend form of the checksum query, returning the DAL's Long unchanged.
    ''' </summary>
    Friend Function _consultarChecksumDaTabelaDeAbastecimento(ByVal CdPessoaUsuaria As Integer, ByVal NmComputadorMarcou As String, ByVal CdFuncionarioCaixa As Integer,
                                                  ByVal CdFuncionarioAbasteceu As Integer, ByVal CdBico As Integer) As Long
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Return oDAL._consultarChecksumDaTabelaDeAbastecimento(BDados, CdPessoaUsuaria, NmComputadorMarcou, CdFuncionarioCaixa, CdFuncionarioAbasteceu, CdBico)
    End Function


    ''' <summary>
    ''' Declared Public despite the underscore, so code outside the assembly can call it. It still
    ''' does no connection handling, so such a caller must open BDados first.
    ''' </summary>
    Public Sub _corrigeAbastecimentoBaixadoComoPendente(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        oDAL._corrigeAbastecimentoBaixadoComoPendente(BDados, CdPessoaUsuaria, CdCaixa)
    End Sub

    ''' <summary>
    ''' Decimal from the DAL for one CdCaixa. ValorAbastecimentoPendente is its connection-handling
    ''' wrapper.
    ''' </summary>
    Friend Function _valorAbastecimentoPendente(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Decimal
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Return oDAL._valorAbastecimentoPendente(BDados, CdPessoaUsuaria, CdCaixa)
    End Function

    ''' <summary>
    ''' Looks up by the RFID identifier only; unlike the other helpers, it takes no CdPessoaUsuaria.
    ''' </summary>
    Friend Function _obterClienteFidelidadeNoAbastecimento(ByVal DsIdentificadorRfidCliente As String) As Integer
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Return oDAL._obterClienteFidelidadeNoAbastecimento(BDados, DsIdentificadorRfidCliente)
    End Function


    ''' <summary>
    ''' Loads one nozzle's abastecimentos for DtVerificacao without touching the connection. It
    ''' reads a reduced column set: Cd_Unidade, the name and product-text columns, Dt_Abertura,
    ''' No_Sequencial, Cd_GrupoProdutoTef and No_CheckSum are not read, so those properties keep the
    ''' BO's initial values. Qt_VariacaoEncerrante, on the other hand, is read only here.
    ''' </summary>
    Friend Function _abastecimentosDoBicoNoDia(ByVal CdPessoaUsuaria As Integer, ByVal DeEnderecoLogicoBico As String, ByVal DtVerificacao As Date) As List(Of AbastecimentoBO)


        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Dim drTemp As Common.DbDataReader = Nothing
        Dim ListAbastecimentoBO As New List(Of AbastecimentoBO)
        Try
            ' No permission check is made in this loader, unlike _consultar and _obter.
            drTemp = oDAL._abastecimentosDoBicoNoDia(BDados, CdPessoaUsuaria, DeEnderecoLogicoBico, DtVerificacao)

            While drTemp.Read
                Dim oAbastecimentoBO As New AbastecimentoBO(BDados)
                With oAbastecimentoBO
                    If Not drTemp("Cd_Abastecimento") Is DBNull.Value Then .CdAbastecimento = drTemp("Cd_Abastecimento") Else .CdAbastecimento = 0

                    If Not drTemp("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = drTemp("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not drTemp("Cd_Agencia") Is DBNull.Value Then .CdAgencia = drTemp("Cd_Agencia") Else .CdAgencia = 0
                    If Not drTemp("Cd_Banco") Is DBNull.Value Then .CdBanco = drTemp("Cd_Banco") Else .CdBanco = 0
                    If Not drTemp("Cd_Bico") Is DBNull.Value Then .CdBico = drTemp("Cd_Bico") Else .CdBico = 0
                    If Not drTemp("Cd_Caixa") Is DBNull.Value Then .CdCaixa = drTemp("Cd_Caixa") Else .CdCaixa = 0
                    If Not drTemp("Cd_Cmc7") Is DBNull.Value Then .CdCmc7 = drTemp("Cd_Cmc7") Else .CdCmc7 = String.Empty
                    If Not drTemp("Cd_Conta") Is DBNull.Value Then .CdConta = drTemp("Cd_Conta") Else .CdConta = String.Empty
                    If Not drTemp("Cd_FuncionarioAbasteceu") Is DBNull.Value Then .CdFuncionarioAbasteceu = drTemp("Cd_FuncionarioAbasteceu") Else .CdFuncionarioAbasteceu = 0
                    If Not drTemp("Cd_FuncionarioFezAfericao") Is DBNull.Value Then .CdFuncionarioFezAfericao = drTemp("Cd_FuncionarioFezAfericao") Else .CdFuncionarioFezAfericao = 0
                    If Not drTemp("Cd_Kardex") Is DBNull.Value Then .CdKardex = drTemp("Cd_Kardex") Else .CdKardex = 0
                    If Not drTemp("Cd_Produto") Is DBNull.Value Then .CdProduto = drTemp("Cd_Produto") Else .CdProduto = 0
                    If Not drTemp("Cd_SisTubulacao") Is DBNull.Value Then .CdSisTubulacao = drTemp("Cd_SisTubulacao") Else .CdSisTubulacao = 0
                    If Not drTemp("Cd_Veiculo") Is DBNull.Value Then .CdVeiculo = drTemp("Cd_Veiculo") Else .CdVeiculo = String.Empty
                    If Not drTemp("De_EnderecoLogicoBico") Is DBNull.Value Then .DeEnderecoLogicoBico = drTemp("De_EnderecoLogicoBico") Else .DeEnderecoLogicoBico = String.Empty
                    If Not drTemp("Ds_IdentificadorCartao") Is DBNull.Value Then .DsIdentificadorCartao = drTemp("Ds_IdentificadorCartao") Else .DsIdentificadorCartao = String.Empty
                    If Not drTemp("Ds_PosicaoDosDadosDeIdentificacao") Is DBNull.Value Then .DsPosicaoDosDadosDeIdentificacao = drTemp("Ds_PosicaoDosDadosDeIdentificacao") Else .DsPosicaoDosDadosDeIdentificacao = String.Empty
                    If Not drTemp("Dt_Termino") Is DBNull.Value Then .DtTermino = drTemp("Dt_Termino") Else .DtTermino = Nothing
                    If Not drTemp("Fl_TipoPedidoFeitoAutomacao") Is DBNull.Value Then .FlTipoPedidoFeitoAutomacao = drTemp("Fl_TipoPedidoFeitoAutomacao") Else .FlTipoPedidoFeitoAutomacao = 0
                    If Not drTemp("Ic_Afericao") Is DBNull.Value Then .IcAfericao = drTemp("Ic_Afericao") Else .IcAfericao = False
                    If Not drTemp("Ic_BaixaAutomatica") Is DBNull.Value Then .IcBaixaAutomatica = drTemp("Ic_BaixaAutomatica") Else .IcBaixaAutomatica = False
                    If Not drTemp("Ic_Baixado") Is DBNull.Value Then .IcBaixado = drTemp("Ic_Baixado") Else .IcBaixado = False
                    If Not drTemp("Ic_Marcado") Is DBNull.Value Then .IcMarcado = drTemp("Ic_Marcado") Else .IcMarcado = False
                    If Not drTemp("Ic_Acertado") Is DBNull.Value Then .IcAcertado = drTemp("Ic_Acertado") Else .IcAcertado = False
                    If Not drTemp("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = drTemp("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not drTemp("Nm_IdDocumento") Is DBNull.Value Then .NmIdDocumento = drTemp("Nm_IdDocumento") Else .NmIdDocumento = String.Empty
                    If Not drTemp("No_Bomba") Is DBNull.Value Then .NoBomba = drTemp("No_Bomba") Else .NoBomba = 0
                    If Not drTemp("No_AcertoAbastecimento") Is DBNull.Value Then .NoAcertoAbastecimento = drTemp("No_AcertoAbastecimento") Else .NoAcertoAbastecimento = 0
                    If Not drTemp("No_ChecksumPAF") Is DBNull.Value Then .NoChecksumPAF = drTemp("No_ChecksumPAF") Else .NoChecksumPAF = 0
                    If Not drTemp("No_Contador") Is DBNull.Value Then .NoContador = drTemp("No_Contador") Else .NoContador = 0
                    ' The closing and initial encerrante readings, the litres and the sequence
                    ' below are the values VerificarSequenciaDeAbastecimentos chains together. A
                    ' NULL in any of them becomes 0 and would show up there as a gap.
                    If Not drTemp("No_EncerranteFechamento") Is DBNull.Value Then .NoEncerranteFechamento = drTemp("No_EncerranteFechamento") Else .NoEncerranteFechamento = 0
                    If Not drTemp("No_EncerranteInicial") Is DBNull.Value Then .NoEncerranteInicial = drTemp("No_EncerranteInicial") Else .NoEncerranteInicial = 0
                    If Not drTemp("No_Hodometro") Is DBNull.Value Then .NoHodometro = drTemp("No_Hodometro") Else .NoHodometro = 0
                    If Not drTemp("No_Mangueira") Is DBNull.Value Then .NoMangueira = drTemp("No_Mangueira") Else .NoMangueira = 0
                    If Not drTemp("No_SequenciaDeEncerrante") Is DBNull.Value Then .NoSequenciaDeEncerrante = drTemp("No_SequenciaDeEncerrante") Else .NoSequenciaDeEncerrante = 0
                    If Not drTemp("No_Tanque") Is DBNull.Value Then .NoTanque = drTemp("No_Tanque") Else .NoTanque = 0
                    If Not drTemp("No_TipoPagamento") Is DBNull.Value Then .NoTipoPagamento = drTemp("No_TipoPagamento") Else .NoTipoPagamento = 0
                    If Not drTemp("No_TipoVencimento") Is DBNull.Value Then .NoTipoVencimento = drTemp("No_TipoVencimento") Else .NoTipoVencimento = 0
                    If Not drTemp("Qt_Litros") Is DBNull.Value Then .QtLitros = drTemp("Qt_Litros") Else .QtLitros = 0
                    If Not drTemp("Qt_LitrosAutomacao") Is DBNull.Value Then .QtLitrosAutomacao = drTemp("Qt_LitrosAutomacao") Else .QtLitrosAutomacao = 0
                    If Not drTemp("Qt_TempoSegundos") Is DBNull.Value Then .QtTempoSegundos = drTemp("Qt_TempoSegundos") Else .QtTempoSegundos = 0
                    If Not drTemp("Tp_OrigemRegistro") Is DBNull.Value Then .TpOrigemRegistro = drTemp("Tp_OrigemRegistro") Else .TpOrigemRegistro = 0
                    If Not drTemp("Tx_DescontoAbastecimento") Is DBNull.Value Then .TxDescontoAbastecimento = drTemp("Tx_DescontoAbastecimento") Else .TxDescontoAbastecimento = 0
                    If Not drTemp("Vl_Preco") Is DBNull.Value Then .VlPreco = drTemp("Vl_Preco") Else .VlPreco = 0
                    If Not drTemp("Vl_Total") Is DBNull.Value Then .VlTotal = drTemp("Vl_Total") Else .VlTotal = 0

                    If Not drTemp("Cd_CaixaOrigem") Is DBNull.Value Then .CdCaixaOrigem = drTemp("Cd_CaixaOrigem") Else .CdCaixaOrigem = 0

                    If Not drTemp("Ic_MarcadoPOS") Is DBNull.Value Then .IcMarcadoPOS = drTemp("Ic_MarcadoPOS") Else .IcMarcadoPOS = False
                    If Not drTemp("Dt_TimeOutMarcadoPOS") Is DBNull.Value Then .DtTimeOutMarcadoPOS = drTemp("Dt_TimeOutMarcadoPOS") Else .DtTimeOutMarcadoPOS = Nothing
                    If Not drTemp("Cd_FuncionarioRecebeu") Is DBNull.Value Then .CdFuncionarioRecebeu = drTemp("Cd_FuncionarioRecebeu") Else .CdFuncionarioRecebeu = 0
                    If Not drTemp("Ds_IdentificadorTerminalTEF") Is DBNull.Value Then .DsIdentificadorTerminalTEF = drTemp("Ds_IdentificadorTerminalTEF") Else .DsIdentificadorTerminalTEF = String.Empty
                    If Not drTemp("No_Recebimento") Is DBNull.Value Then .NoRecebimento = drTemp("No_Recebimento") Else .NoRecebimento = 0

                    If Not drTemp("Nm_ComputadorMarcou") Is DBNull.Value Then .NmComputadorMarcou = drTemp("Nm_ComputadorMarcou") Else .NmComputadorMarcou = String.Empty

                    If Not drTemp("Dt_Afericao") Is DBNull.Value Then .DtAfericao = drTemp("Dt_Afericao") Else .DtAfericao = Nothing


                    If Not drTemp("Cd_DesbloqueioBico") Is DBNull.Value Then .CdDesbloqueioBico = drTemp("Cd_DesbloqueioBico") Else .CdDesbloqueioBico = 0

                    If Not drTemp("Ds_IdentificadorRfidCliente") Is DBNull.Value Then .DsIdentificadorRfidCliente = drTemp("Ds_IdentificadorRfidCliente") Else .DsIdentificadorRfidCliente = String.Empty
                    If Not drTemp("Cd_ClienteFidelidade") Is DBNull.Value Then .CdClienteFidelidade = drTemp("Cd_ClienteFidelidade") Else .CdClienteFidelidade = 0

                    If Not drTemp("Vl_UnitTabela") Is DBNull.Value Then .VlUnitTabela = drTemp("Vl_UnitTabela") Else .VlUnitTabela = 0

                    ' QtVariacaoEncerrante is subtracted by VerificarSequenciaDeAbastecimentos,
                    ' and a NULL counts as no variation.
                    If Not drTemp("Qt_VariacaoEncerrante") Is DBNull.Value Then .QtVariacaoEncerrante = drTemp("Qt_VariacaoEncerrante") Else .QtVariacaoEncerrante = 0

                End With

                ListAbastecimentoBO.Add(oAbastecimentoBO)

            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the caller's connection stays open for its next step.
            If Not drTemp Is Nothing Then drTemp.Close()
        End Try

        Return ListAbastecimentoBO
    End Function

    ''' <summary>
    ''' Loads the codes the DAL reports as baixado in duplicate for DtFechamento. Each BO holds only
    ''' CdAbastecimento and QtBaixasDoAbastecimento.
    ''' </summary>
    Friend Function _baixaAbastecimentoDuplicidade(ByVal CdPessoaUsuaria As Integer, ByVal DtFechamento As Date) As List(Of AbastecimentoBO)
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Dim drTemp As Common.DbDataReader = Nothing
        Dim ListAbastecimentoBO As New List(Of AbastecimentoBO)
        Try
            drTemp = oDAL._baixaAbastecimentoDuplicidade(BDados, CdPessoaUsuaria, DtFechamento)

            While drTemp.Read
                Dim oAbastecimentoBO As New AbastecimentoBO(BDados)
                With oAbastecimentoBO
                    If Not drTemp("Cd_Abastecimento") Is DBNull.Value Then .CdAbastecimento = drTemp("Cd_Abastecimento") Else .CdAbastecimento = 0
                    If Not drTemp("Qt_BaixasDoAbastecimento") Is DBNull.Value Then .QtBaixasDoAbastecimento = drTemp("Qt_BaixasDoAbastecimento") Else .QtBaixasDoAbastecimento = 0
                End With

                ListAbastecimentoBO.Add(oAbastecimentoBO)

            End While
        Catch ex As Exception
            Throw ex
        Finally
            If Not drTemp Is Nothing Then drTemp.Close()
        End Try

        Return ListAbastecimentoBO
    End Function

    ''' <summary>
    ''' Friend form of the update from pending to baixado, run on the caller's open connection.
    ''' </summary>
    Friend Sub _seExistirAbastecimentoPendenteQueFoiEmitidoCupomMudaParaBaixado(ByVal CdPessoaUsuaria As Integer)
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        oDAL._seExistirAbastecimentoPendenteQueFoiEmitidoCupomMudaParaBaixado(BDados, CdPessoaUsuaria)
    End Sub


    ''' <summary>
    ''' Decimal result passed straight through from the DAL. QuantidadeAbastecimentoPendente wraps
    ''' it with connection handling.
    ''' </summary>
    Friend Function _quantidadeAbastecimentoPendente(ByVal CdPessoaUsuaria As Integer, ByVal DtLmc As Date) As Decimal
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Return oDAL._quantidadeAbastecimentoPendente(BDados, CdPessoaUsuaria, DtLmc)
    End Function


    ''' <summary>
    ''' The loop reads every row, but each pass replaces oAbastecimentoBO with a fresh object. The
    ''' result therefore holds only the last row's NoEncerranteFechamento and QtLitros, or Nothing
    ''' when there are no rows. For example, rows (1000, 10) then (1050, 50) return a BO with 1050
    ''' and 50.
    ''' </summary>
    Friend Function _VendaDoBicoNoDia(ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer, ByVal CdProduto As Integer, ByVal DtLmc As Date) As AbastecimentoBO
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Dim drTemp As Common.DbDataReader = Nothing
        Dim oAbastecimentoBO As AbastecimentoBO = Nothing
        Try
            drTemp = oDAL._vendaDoBicoNoDia(BDados, CdPessoaUsuaria, CdBico, CdProduto, DtLmc)

            While drTemp.Read
                oAbastecimentoBO = New AbastecimentoBO(BDados)
                With oAbastecimentoBO
                    If Not drTemp("No_EncerranteFechamento") Is DBNull.Value Then .NoEncerranteFechamento = drTemp("No_EncerranteFechamento") Else .NoEncerranteFechamento = 0
                    If Not drTemp("Qt_Litros") Is DBNull.Value Then .QtLitros = drTemp("Qt_Litros") Else .QtLitros = 0

                End With

            End While
        Catch ex As Exception
            Throw ex
        Finally
            If Not drTemp Is Nothing Then drTemp.Close()
        End Try

        Return oAbastecimentoBO
    End Function

    ''' <summary>
    ''' Decimal sum from the DAL for one nozzle and day, with no connection handling.
    ''' </summary>
    Friend Function _somaDasAfericoesDoBicoNoDia(ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer, ByVal DtLmc As Date) As Decimal
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Return oDAL._somaDasAfericoesDoBicoNoDia(BDados, CdPessoaUsuaria, CdBico, DtLmc)
    End Function
    ''' <summary>
    ''' Same shape as _somaDasAfericoesDoBicoNoDia, but also filtered by CdProduto.
    ''' </summary>
    Friend Function _somaDasVendasDoBicoNoDia(ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer, ByVal CdProduto As Integer, ByVal DtLmc As Date) As Decimal
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Return oDAL._somaDasVendasDoBicoNoDia(BDados, CdPessoaUsuaria, CdBico, CdProduto, DtLmc)
    End Function

    ''' <summary>
    ''' One BO per row, carrying only VlPreco. Every row is kept, so repeated prices appear as
    ''' separate entries in the order the DAL returned them.
    ''' </summary>
    Friend Function _precosCombustivel(ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal DtLmc As Date) As List(Of AbastecimentoBO)
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Dim drTemp As Common.DbDataReader = Nothing
        Dim oAbastecimentoBO As AbastecimentoBO = Nothing
        Dim oListAbastecimentoBO As New List(Of AbastecimentoBO)
        Try
            drTemp = oDAL._precosCombustivel(BDados, CdPessoaUsuaria, CdProduto, DtLmc)

            While drTemp.Read
                oAbastecimentoBO = New AbastecimentoBO(BDados)
                With oAbastecimentoBO
                    If Not drTemp("Vl_Preco") Is DBNull.Value Then .VlPreco = drTemp("Vl_Preco") Else .VlPreco = 0
                End With
                oListAbastecimentoBO.Add(oAbastecimentoBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If Not drTemp Is Nothing Then drTemp.Close()
        End Try

        Return oListAbastecimentoBO
    End Function

    ''' <summary>
    ''' Returns the day's SomaDeVl_Venda values wrapped in BOs, one per row. A NULL sum becomes 0,
    ''' so no sales and sales totalling 0 look the same.
    ''' </summary>
    Friend Function _somaDosValoresVendidosDoProdutoNoDiaEmMoeda(ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal DtLmc As Date) As List(Of AbastecimentoBO)
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Dim drTemp As Common.DbDataReader = Nothing
        Dim oAbastecimentoBO As AbastecimentoBO = Nothing
        Dim oListAbastecimentoBO As New List(Of AbastecimentoBO)
        Try
            drTemp = oDAL._somaDosValoresVendidosDoProdutoNoDiaEmMoeda(BDados, CdPessoaUsuaria, CdProduto, DtLmc)

            While drTemp.Read
                oAbastecimentoBO = New AbastecimentoBO(BDados)
                With oAbastecimentoBO
                    If Not drTemp("SomaDeVl_Venda") Is DBNull.Value Then .SomaDeVlVenda = drTemp("SomaDeVl_Venda") Else .SomaDeVlVenda = 0
                End With
                oListAbastecimentoBO.Add(oAbastecimentoBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If Not drTemp Is Nothing Then drTemp.Close()
        End Try

        Return oListAbastecimentoBO
    End Function

    ''' <summary>
    ''' Same mapping and the same NULL-to-0 rule as _somaDosValoresVendidosDoProdutoNoDiaEmMoeda,
    ''' but calling the DAL's _somaDosValoresVendidosDoProdutoNoMesEmMoeda instead.
    ''' </summary>
    Friend Function _somaDosValoresVendidosDoProdutoNoMesEmMoeda(ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal DtLmc As Date) As List(Of AbastecimentoBO)
        Dim oDAL As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL
        Dim drTemp As Common.DbDataReader = Nothing
        Dim oAbastecimentoBO As AbastecimentoBO = Nothing
        Dim oListAbastecimentoBO As New List(Of AbastecimentoBO)
        Try
            drTemp = oDAL._somaDosValoresVendidosDoProdutoNoMesEmMoeda(BDados, CdPessoaUsuaria, CdProduto, DtLmc)

            While drTemp.Read
                oAbastecimentoBO = New AbastecimentoBO(BDados)
                With oAbastecimentoBO
                    If Not drTemp("SomaDeVl_Venda") Is DBNull.Value Then .SomaDeVlVenda = drTemp("SomaDeVl_Venda") Else .SomaDeVlVenda = 0
                End With
                oListAbastecimentoBO.Add(oAbastecimentoBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If Not drTemp Is Nothing Then drTemp.Close()
        End Try

        ' An empty list, never Nothing, comes back when the DAL returns no rows.
        Return oListAbastecimentoBO
    End Function

End Class
