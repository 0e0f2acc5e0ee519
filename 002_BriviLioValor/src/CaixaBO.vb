' Represents one cash-register record: the CAIXA columns plus joined names and totals. It moves
' that record between the database and callers through an ICaixaDAL, which FabricaDeDados builds
' anew on each call. Setters store a value only when it differs and then raise a shared dirty
' flag; the sangria setters also recompute net totals from the global Contexto settings.
' _consultar and _consultarCaixa load a row and clear the flag, and _salvar picks _incluir or
' _alterar, both running _validar first. Key fields, NoEdicaoObjeto and the NoCheckSum read at
' load must be set before saving.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum.Excessao
Imports BriviLio.Valor.Comum.VO
Imports System.Data.Common
Imports BriviLio.Valor.PostoCombustivel

''' <summary>
''' Instances also serve as carriers for fuel-dispensing and fiscal-receipt rows built by the query
''' helpers further down, so not every instance stands for a saved cash-register row. The Friend
''' constructor keeps creation inside the assembly, and every instance keeps the BancoDeDados it was
''' given for all later DAL calls.
''' </summary>
Public Class CaixaBO
    ''' <summary>
    ''' Numeric identifier of the record. _consultarCaixa searches by it, most database checks in
    ''' _validar and the totalization helpers receive it, and _incluir fills it from the DAL
    ''' identifier when it is still 0 at insert time.
    ''' </summary>
    Private _cdCaixa As Integer
    Private _cdFuncionario As Integer
    ''' <summary>
    ''' Current stock controller of the point of sale (code, opening date and sequence in the
    ''' following fields). _validar requires this pair when NoModoControleEstoqueProdutos is 1 and
    ''' zeroes it when the mode is 2.
    ''' </summary>
    Private _cdFuncionarioControladorEstoquePv As Integer
    ''' <summary>
    ''' Previous stock controller of the point of sale, with its opening date and sequence. _validar
    ''' requires this pair when NoModoControleEstoqueProdutos is 2 and zeroes it when the mode is 1,
    ''' so at most one of the two pairs survives validation.
    ''' </summary>
    Private _cdFuncionarioEstoquePvAnterior As Integer
    Private _cdPessoaUsuaria As Integer
    ''' <summary>
    ''' _validar branches on this value: above 2 enables the TEF consistency and pending-fuel
    ''' checks, and exactly 4 adds the unused change-cheque and ledger-sum checks.
    ''' _verificarConsistenciaDeTotalizacaoEAjustaRecebimentoNaoVinculado checks totalization from 3
    ''' upward.
    ''' </summary>
    Private _cdSituacao As Byte
    Private _cdTipoCaixa As Byte
    ''' <summary>
    ''' Part of the composite key with CdPessoaUsuaria, CdFuncionario and NoSequencial.
    ''' DateTime.MinValue, which is what Nothing gives a DateTime, is treated as "not informed" by
    ''' _consultar and _validar.
    ''' </summary>
    Private _dtAbertura As DateTime
    Private _dtAberturaControladorEstoquePv As DateTime
    Private _dtAberturaEstoquePvAnterior As DateTime
    Private _dtFechamento As DateTime
    Private _dtLancamentoCaixaGeral As DateTime
    Private _flConferido As Byte
    Private _flRecebimentos As Byte
    Private _flTotCombustiveisVendidos As Byte
    Private _flTotContasRec As Byte
    Private _flTotProdutosVend As Byte
    Private _flTotServicos As Byte
    Private _flVendaCredito As Byte
    Private _hrAbertura As String
    Private _hrFechamento As String
    Private _icSincronizado As Boolean
    ''' <summary>
    ''' Value 2 makes _calcularDiferenca leave the sangria surplus and shortfall out of the
    ''' difference. The value is also forwarded to the DAL totalization query, and after each insert
    ''' or update the DAL recalculation call receives this record's identifiers.
    ''' </summary>
    Private _noModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer
    ''' <summary>
    ''' Selects which stock-controller pair _validar demands: 2 the previous controller, 1 the
    ''' current controller. Any other value applies neither rule and zeroes neither pair.
    ''' </summary>
    Private _noModoControleEstoqueProdutos As Integer
    ''' <summary>
    ''' Byte, so the sequence stays within 0 to 255. The loaders convert with CByte, which throws
    ''' OverflowException for a stored value above 255, and _validar requires a nonzero value.
    ''' </summary>
    Private _noSequencial As Byte
    Private _noSequencialControladorEstoquePv As Byte
    Private _noSequencialEstoquePvAnterior As Byte
    ''' <summary>
    ''' A stored amount of 0.01 or more blocks validation of a record whose situation is above 2,
    ''' unless IcIgnorarAbastecimentosPendentes is True.
    ''' </summary>
    Private _vlAbastecimentosPendentes As Decimal
    Private _vlComissao As Decimal
    Private _vlCredOutroCaixa As Decimal
    Private _vlDebOutroCaixa As Decimal
    Private _vlDescontoCF As Decimal
    Private _vlDiferenca As Decimal
    ''' <summary>
    ''' Sangria shortfall and surplus (next field). Together with the company setting
    ''' IcUtilizaColetaDeSangria they decide the net values kept in _vlTotCreditosLiquido and
    ''' _vlRecebimentosLiquido.
    ''' </summary>
    Private _vlFaltaSangria As Decimal
    Private _vlOutrosCreditos As Decimal
    Private _vlOutrosDebitos As Decimal
    Private _vlRecebimentos As Decimal
    ''' <summary>
    ''' Net receipts. No loader reads it from a column; it is rebuilt by the VlRecebimentos,
    ''' VlSobraSangria and VlFaltaSangria setters, and it is not cloned or compared.
    ''' </summary>
    Private _vlRecebimentosLiquido As Decimal
    Private _vlResultado As Decimal
    Private _vlSobraSangria As Decimal
    Private _vlSuprimento As Decimal
    Private _vlTotCombustiveisVend As Decimal
    Private _vlTotContasRec As Decimal
    Private _vlTotCreditos As Decimal
    ''' <summary>
    ''' Net credits. Rebuilt by the VlTotCreditos, VlSobraSangria and VlFaltaSangria setters rather
    ''' than read from the database, and left out of _clonarObjeto and _objetoEIgual.
    ''' </summary>
    Private _vlTotCreditosLiquido As Decimal
    Private _vlTotDebitos As Decimal
    Private _vlTotProdutosVend As Decimal
    Private _vlTotServicos As Decimal
    Private _vlVales As Decimal
    Private _vlVendaCredito As Decimal
    ''' <summary>
    ''' Loaded only by _consultar; its setter has no change check and raises no dirty flag.
    ''' </summary>
    Private _vlAjusteSangria As Decimal
    Private _nmFuncionario As String
    Private _dsSituacao As String
    Private _nmTipoCaixa As String
    Private _icUniaoDeCaixa As Boolean
    Private _dsCaixa As String
    Private _vlTotalEntrega As Decimal
    Private _icConciliarCaixaGeral As Boolean
    Private _icfechamentoDeCaixaEmLote As Boolean
    Private _cdFolhaDePagamento As Integer


    ''' <summary>
    ''' Checksum read together with the row. When an Alterando edit is validated, the stored
    ''' checksum is fetched again and must match, so an object whose row was saved since it was
    ''' loaded is rejected until it is reloaded.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Set by callers; the class never assigns it. It tells _salvar whether to insert, update or
    ''' decide by existence, and tells _validar whether to run the insert-only date and sequence
    ''' rules or the update-only checksum and TEF rules.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    ''' <summary>
    ''' Runtime switch only, distinct from the stored IcSincronizado column: while True, _validar
    ''' returns before any rule runs.
    ''' </summary>
    Private _icSincronizando As Boolean

    ''' <summary>
    ''' Connection handed to every DAL call, to the clone built by _clonarObjeto, to the carrier
    ''' objects built while reading fuel rows and to the helper business objects created during
    ''' validation.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag raised by most setters when a value really changes. Only _consultar and
    ''' _consultarCaixa clear it, which is why values assigned while loading do not count as edits.
    ''' _alterar does not read it; it compares against the database instead.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer ' quando o TICK vai enviar as informações, é gerado um id para as tabelas, verificando os ids já lidos não se enviam duplicados

    ''' <summary>
    ''' Only keeps the connection reference; no connection is opened and no field is loaded. A
    ''' caller must set key fields and call _consultar or _consultarCaixa to fill the object.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    'Colunas table CAIXA
    Public Property CdCaixa() As Integer
        Get
            Return _cdCaixa
        End Get
        Set(ByVal value As Integer)
            ' Change check: assigning the value already held leaves the dirty flag alone, so
            ' reloading identical data does not mark the object as edited. The setters that follow
            ' use the same pattern unless a comment says otherwise.
            If _cdCaixa <> value Then
                _cdCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdFuncionario() As Integer
        Get
            Return _cdFuncionario
        End Get
        Set(ByVal value As Integer)
            If _cdFuncionario <> value Then
                _cdFuncionario = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdFuncionarioControladorEstoquePv() As Integer
        Get
            Return _cdFuncionarioControladorEstoquePv
        End Get
        Set(ByVal value As Integer)
            If _cdFuncionarioControladorEstoquePv <> value Then
                _cdFuncionarioControladorEstoquePv = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdFuncionarioEstoquePvAnterior() As Integer
        Get
            Return _cdFuncionarioEstoquePvAnterior
        End Get
        Set(ByVal value As Integer)
            If _cdFuncionarioEstoquePvAnterior <> value Then
                _cdFuncionarioEstoquePvAnterior = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdSituacao() As Byte
        Get
            Return _cdSituacao
        End Get
        Set(ByVal value As Byte)
            If _cdSituacao <> value Then
                _cdSituacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTipoCaixa() As Byte
        Get
            Return _cdTipoCaixa
        End Get
        Set(ByVal value As Byte)
            If _cdTipoCaixa <> value Then
                _cdTipoCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtAbertura() As DateTime
        Get
            Return _dtAbertura
        End Get
        Set(ByVal value As DateTime)
            If _dtAbertura <> value Then
                _dtAbertura = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtAberturaControladorEstoquePv() As DateTime
        Get
            Return _dtAberturaControladorEstoquePv
        End Get
        Set(ByVal value As DateTime)
            If _dtAberturaControladorEstoquePv <> value Then
                _dtAberturaControladorEstoquePv = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtAberturaEstoquePvAnterior() As DateTime
        Get
            Return _dtAberturaEstoquePvAnterior
        End Get
        Set(ByVal value As DateTime)
            If _dtAberturaEstoquePvAnterior <> value Then
                _dtAberturaEstoquePvAnterior = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtFechamento() As DateTime
        Get
            Return _dtFechamento
        End Get
        Set(ByVal value As DateTime)
            If _dtFechamento <> value Then
                _dtFechamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtLancamentoCaixaGeral() As DateTime
        Get
            Return _dtLancamentoCaixaGeral
        End Get
        Set(ByVal value As DateTime)
            If _dtLancamentoCaixaGeral <> value Then
                _dtLancamentoCaixaGeral = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property FlConferido() As Byte
        Get
            Return _flConferido
        End Get
        Set(ByVal value As Byte)
            If _flConferido <> value Then
                _flConferido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property FlRecebimentos() As Byte
        Get
            Return _flRecebimentos
        End Get
        Set(ByVal value As Byte)
            If _flRecebimentos <> value Then
                _flRecebimentos = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property FlTotCombustiveisVendidos() As Byte
        Get
            Return _flTotCombustiveisVendidos
        End Get
        Set(ByVal value As Byte)
            If _flTotCombustiveisVendidos <> value Then
                _flTotCombustiveisVendidos = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property FlTotContasRec() As Byte
        Get
            Return _flTotContasRec
        End Get
        Set(ByVal value As Byte)
            If _flTotContasRec <> value Then
                _flTotContasRec = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property FlTotProdutosVend() As Byte
        Get
            Return _flTotProdutosVend
        End Get
        Set(ByVal value As Byte)
            If _flTotProdutosVend <> value Then
                _flTotProdutosVend = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property FlTotServicos() As Byte
        Get
            Return _flTotServicos
        End Get
        Set(ByVal value As Byte)
            If _flTotServicos <> value Then
                _flTotServicos = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property FlVendaCredito() As Byte
        Get
            Return _flVendaCredito
        End Get
        Set(ByVal value As Byte)
            If _flVendaCredito <> value Then
                _flVendaCredito = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property HrAbertura() As String
        Get
            Return _hrAbertura
        End Get
        Set(ByVal value As String)
            ' Visual Basic string comparison with <> treats Nothing and an empty string as equal,
            ' so switching between them neither stores the new value nor raises the dirty flag.
            If _hrAbertura <> value Then
                _hrAbertura = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property HrFechamento() As String
        Get
            Return _hrFechamento
        End Get
        Set(ByVal value As String)
            If _hrFechamento <> value Then
                _hrFechamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            ' Stored column, copied by _clonarObjeto and compared by _objetoEIgual, unlike
            ' IcSincronizando, which only switches validation off.
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NoModoCalculoDinheiroNoCaixaVendasRecebimentos() As Integer
        Get
            Return _noModoCalculoDinheiroNoCaixaVendasRecebimentos
        End Get
        Set(ByVal value As Integer)
            If _noModoCalculoDinheiroNoCaixaVendasRecebimentos <> value Then
                _noModoCalculoDinheiroNoCaixaVendasRecebimentos = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoModoControleEstoqueProdutos() As Integer
        Get
            Return _noModoControleEstoqueProdutos
        End Get
        Set(ByVal value As Integer)
            If _noModoControleEstoqueProdutos <> value Then
                _noModoControleEstoqueProdutos = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoSequencial() As Byte
        Get
            Return _noSequencial
        End Get
        Set(ByVal value As Byte)
            If _noSequencial <> value Then
                _noSequencial = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoSequencialControladorEstoquePv() As Byte
        Get
            Return _noSequencialControladorEstoquePv
        End Get
        Set(ByVal value As Byte)
            If _noSequencialControladorEstoquePv <> value Then
                _noSequencialControladorEstoquePv = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoSequencialEstoquePvAnterior() As Byte
        Get
            Return _noSequencialEstoquePvAnterior
        End Get
        Set(ByVal value As Byte)
            If _noSequencialEstoquePvAnterior <> value Then
                _noSequencialEstoquePvAnterior = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlAbastecimentosPendentes() As Decimal
        Get
            Return _vlAbastecimentosPendentes
        End Get
        Set(ByVal value As Decimal)
            If _vlAbastecimentosPendentes <> value Then
                _vlAbastecimentosPendentes = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlComissao() As Decimal
        Get
            Return _vlComissao
        End Get
        Set(ByVal value As Decimal)
            If _vlComissao <> value Then
                _vlComissao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlCredOutroCaixa() As Decimal
        Get
            Return _vlCredOutroCaixa
        End Get
        Set(ByVal value As Decimal)
            If _vlCredOutroCaixa <> value Then
                _vlCredOutroCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlDebOutroCaixa() As Decimal
        Get
            Return _vlDebOutroCaixa
        End Get
        Set(ByVal value As Decimal)
            If _vlDebOutroCaixa <> value Then
                _vlDebOutroCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlDescontoCF() As Decimal
        Get
            Return _vlDescontoCF
        End Get
        Set(ByVal value As Decimal)
            If _vlDescontoCF <> value Then
                _vlDescontoCF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlDiferenca() As Decimal
        Get
            Return _vlDiferenca
        End Get
        Set(ByVal value As Decimal)
            If _vlDiferenca <> value Then
                _vlDiferenca = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlFaltaSangria() As Decimal
        Get
            Return _vlFaltaSangria
        End Get
        Set(ByVal value As Decimal)
            If _vlFaltaSangria <> value Then
                _vlFaltaSangria = value
                _icFoiAtualizado = True
                ' Recomputes both net values. With sangria collection enabled in the company
                ' settings, net equals gross; otherwise surplus is added and shortfall subtracted,
                ' rounded to two places. With no company object in Contexto the Else branch runs.
                ' Example: VlTotCreditos 1000.00, VlSobraSangria 5.25 and a new VlFaltaSangria
                ' 2.10 give VlTotCreditosLiquido 1003.15.
                If Contexto.EmpresaUsuariaBO IsNot Nothing AndAlso Contexto.EmpresaUsuariaBO.IcUtilizaColetaDeSangria = True Then
                    VlTotCreditosLiquido = VlTotCreditos
                    VlRecebimentosLiquido = VlRecebimentos
                Else
                    VlTotCreditosLiquido = Math.Round(VlTotCreditos + VlSobraSangria - VlFaltaSangria, 2)
                    VlRecebimentosLiquido = Math.Round(VlRecebimentos + VlSobraSangria - VlFaltaSangria, 2)
                End If
            End If
        End Set
    End Property

    Public Property VlOutrosCreditos() As Decimal
        Get
            Return _vlOutrosCreditos
        End Get
        Set(ByVal value As Decimal)
            If _vlOutrosCreditos <> value Then
                _vlOutrosCreditos = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlOutrosDebitos() As Decimal
        Get
            Return _vlOutrosDebitos
        End Get
        Set(ByVal value As Decimal)
            If _vlOutrosDebitos <> value Then
                _vlOutrosDebitos = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlRecebimentos() As Decimal
        Get
            Return _vlRecebimentos
        End Get
        Set(ByVal value As Decimal)
            If _vlRecebimentos <> value Then
                _vlRecebimentos = value
                _icFoiAtualizado = True
                ' Only the receipt net is refreshed here; VlTotCreditosLiquido keeps its value.
                ' Example with collection off: VlRecebimentos 800.00, surplus 0 and shortfall
                ' 12.40 give VlRecebimentosLiquido 787.60.
                If Contexto.EmpresaUsuariaBO IsNot Nothing AndAlso Contexto.EmpresaUsuariaBO.IcUtilizaColetaDeSangria = True Then
                    VlRecebimentosLiquido = VlRecebimentos
                Else
                    VlRecebimentosLiquido = Math.Round(VlRecebimentos + VlSobraSangria - VlFaltaSangria, 2)
                End If
            End If
        End Set
    End Property

    Public Property VlRecebimentosLiquido() As Decimal
        Get
            Return _vlRecebimentosLiquido
        End Get
        Set(ByVal value As Decimal)
            If _vlRecebimentosLiquido <> value Then
                _vlRecebimentosLiquido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlResultado() As Decimal
        Get
            Return _vlResultado
        End Get
        Set(ByVal value As Decimal)
            If _vlResultado <> value Then
                _vlResultado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlSobraSangria() As Decimal
        Get
            Return _vlSobraSangria
        End Get
        Set(ByVal value As Decimal)
            If _vlSobraSangria <> value Then
                _vlSobraSangria = value
                _icFoiAtualizado = True

                ' Same rule as in VlFaltaSangria, so the nets stay consistent whichever of the
                ' three inputs is assigned last. While _consultar loads columns, VlFaltaSangria
                ' arrives before VlRecebimentos, VlSobraSangria and VlTotCreditos, and each
                ' changing assignment recomputes from the inputs already loaded.
                If Contexto.EmpresaUsuariaBO IsNot Nothing AndAlso Contexto.EmpresaUsuariaBO.IcUtilizaColetaDeSangria = True Then
                    VlTotCreditosLiquido = VlTotCreditos
                    VlRecebimentosLiquido = VlRecebimentos
                Else
                    VlTotCreditosLiquido = Math.Round(VlTotCreditos + VlSobraSangria - VlFaltaSangria, 2)
                    VlRecebimentosLiquido = Math.Round(VlRecebimentos + VlSobraSangria - VlFaltaSangria, 2)
                End If
            End If


        End Set
    End Property

    Public Property VlSuprimento() As Decimal
        Get
            Return _vlSuprimento
        End Get
        Set(ByVal value As Decimal)
            If _vlSuprimento <> value Then
                _vlSuprimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlTotCombustiveisVend() As Decimal
        Get
            Return _vlTotCombustiveisVend
        End Get
        Set(ByVal value As Decimal)
            If _vlTotCombustiveisVend <> value Then
                _vlTotCombustiveisVend = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlTotContasRec() As Decimal
        Get
            Return _vlTotContasRec
        End Get
        Set(ByVal value As Decimal)
            If _vlTotContasRec <> value Then
                _vlTotContasRec = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlTotCreditos() As Decimal
        Get
            Return _vlTotCreditos
        End Get
        Set(ByVal value As Decimal)
            If _vlTotCreditos <> value Then
                _vlTotCreditos = value
                _icFoiAtualizado = True

                ' Only the credit net is refreshed; the receipt net follows VlRecebimentos.
                ' Example with collection on: any new VlTotCreditos is copied unchanged into
                ' VlTotCreditosLiquido, whatever the surplus and shortfall.
                If Contexto.EmpresaUsuariaBO IsNot Nothing AndAlso Contexto.EmpresaUsuariaBO.IcUtilizaColetaDeSangria = True Then
                    VlTotCreditosLiquido = VlTotCreditos
                Else
                    VlTotCreditosLiquido = Math.Round(VlTotCreditos + VlSobraSangria - VlFaltaSangria, 2)
                End If
            End If
        End Set
    End Property

    Public Property VlTotCreditosLiquido() As Decimal
        Get
            Return _vlTotCreditosLiquido
        End Get
        Set(ByVal value As Decimal)
            If _vlTotCreditosLiquido <> value Then
                _vlTotCreditosLiquido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlTotDebitos() As Decimal
        Get
            Return _vlTotDebitos
        End Get
        Set(ByVal value As Decimal)
            If _vlTotDebitos <> value Then
                _vlTotDebitos = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property VlTotProdutosVend() As Decimal
        Get
            Return _vlTotProdutosVend
        End Get
        Set(ByVal value As Decimal)
            If _vlTotProdutosVend <> value Then
                _vlTotProdutosVend = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property VlTotServicos() As Decimal
        Get
            Return _vlTotServicos
        End Get
        Set(ByVal value As Decimal)
            If _vlTotServicos <> value Then
                _vlTotServicos = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlVales() As Decimal
        Get
            Return _vlVales
        End Get
        Set(ByVal value As Decimal)
            If _vlVales <> value Then
                _vlVales = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlVendaCredito() As Decimal
        Get
            Return _vlVendaCredito
        End Get
        Set(ByVal value As Decimal)
            If _vlVendaCredito <> value Then
                _vlVendaCredito = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlAjusteSangria() As Decimal
        Get
            Return _vlAjusteSangria
        End Get
        Set(ByVal value As Decimal)
            ' No change check and no dirty flag. The field is not part of _clonarObjeto or
            ' _objetoEIgual, so a change to it alone is not detected by _registroFoiAlterado.
            _vlAjusteSangria = value
        End Set
    End Property

    Public Property NmFuncionario() As String
        Get
            Return _nmFuncionario
        End Get
        Set(ByVal value As String)
            If _nmFuncionario <> value Then
                _nmFuncionario = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsSituacao() As String
        Get
            Return _dsSituacao
        End Get
        Set(ByVal value As String)
            If _dsSituacao <> value Then
                _dsSituacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmTipoCaixa() As String
        Get
            Return _nmTipoCaixa
        End Get
        Set(ByVal value As String)
            If _nmTipoCaixa <> value Then
                _nmTipoCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    'União de Caixas
    Public Property IcUniaoDeCaixa() As Boolean
        Get
            Return _icUniaoDeCaixa
        End Get
        Set(ByVal value As Boolean)
            If _icUniaoDeCaixa <> value Then
                _icUniaoDeCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsCaixa() As String
        Get
            Return _dsCaixa
        End Get
        Set(ByVal value As String)
            ' Plain setter without dirty flag, also outside the clone and the comparison.
            ' _UnirCaixasAEsseCaixa takes its own DsCaixa argument rather than reading this
            ' property.
            _dsCaixa = value
        End Set
    End Property

    Public Property VlTotalEntrega() As Decimal
        Get
            Return _vlTotalEntrega
        End Get
        Set(ByVal value As Decimal)
            If _vlTotalEntrega <> value Then
                _vlTotalEntrega = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' se esta marcado, ao receber um caixa de uma conta gerencial que deve ser conciliada com o caixa, o sistema faz a conciliacao automatica
    ''' </summary>
    Public Property IcConciliarCaixaGeral() As Boolean
        Get
            Return _icConciliarCaixaGeral
        End Get
        Set(ByVal value As Boolean)
            ' Raises the dirty flag, but the value is neither cloned nor compared, so a change to
            ' it alone does not make _alterar write.
            If _icConciliarCaixaGeral <> value Then
                _icConciliarCaixaGeral = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' fechamento de caixa em lote assume valor de 1 se o caixa está sendo fechado através do assistente de fechamento em lote
    ''' </summary>
    Public Property IcfechamentoDeCaixaEmLote() As Boolean
        Get
            Return _icfechamentoDeCaixaEmLote
        End Get
        Set(ByVal value As Boolean)
            ' Like IcConciliarCaixaGeral, this flag marks the object dirty but is ignored by
            ' _registroFoiAlterado, so it is not written by itself.
            If _icfechamentoDeCaixaEmLote <> value Then
                _icfechamentoDeCaixaEmLote = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdFolhaDePagamento() As Integer
        Get
            Return _cdFolhaDePagamento
        End Get
        Set(ByVal value As Integer)
            If _cdFolhaDePagamento <> value Then
                _cdFolhaDePagamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Plain setter with no dirty flag. The loaders fill it from No_CheckSum and _validar compares
    ''' it with the stored value; Limpar resets it to 0.
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only access to the connection; DefinirBDados is the way to replace it.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Writes the fields directly, bypassing the setters, so no net recomputation runs and the
    ''' dirty flag keeps its current value. It also resets the receipt and dispensing carrier
    ''' fields. CdBico, the NotaSaida and Tipo Venda fields, the stock-controller names,
    ''' IdCampoExtraCF, IcIgnorarAbastecimentosPendentes, NoEdicaoObjeto, IcSincronizando and the
    ''' connection stay as they were.
    ''' </summary>
    Public Sub Limpar()
        _cdCaixa = 0
        _cdFuncionario = 0
        _cdFuncionarioControladorEstoquePv = 0
        _cdFuncionarioEstoquePvAnterior = 0
        _cdPessoaUsuaria = 0
        _cdSituacao = 0
        _cdTipoCaixa = 0
        ' Nothing on a DateTime is DateTime.MinValue, the value that the DtAbertura = Nothing
        ' checks in _consultar and _validar read as "not informed".
        _dtAbertura = Nothing
        _dtAberturaControladorEstoquePv = Nothing
        _dtAberturaEstoquePvAnterior = Nothing
        _dtFechamento = Nothing
        _dtLancamentoCaixaGeral = Nothing
        _flConferido = 0
        _flRecebimentos = 0
        _flTotCombustiveisVendidos = 0
        _flTotContasRec = 0
        _flTotProdutosVend = 0
        _flTotServicos = 0
        _flVendaCredito = 0
        _hrAbertura = String.Empty
        _hrFechamento = String.Empty
        ' Nothing assigned to a Boolean yields False.
        _icSincronizado = Nothing
        _noModoCalculoDinheiroNoCaixaVendasRecebimentos = 0
        _noModoControleEstoqueProdutos = 0
        _noSequencial = 0
        _noSequencialControladorEstoquePv = 0
        _noSequencialEstoquePvAnterior = 0
        _vlAbastecimentosPendentes = 0
        _vlComissao = 0
        _vlCredOutroCaixa = 0
        _vlDebOutroCaixa = 0
        _vlDescontoCF = 0
        _vlDiferenca = 0
        _vlFaltaSangria = 0
        _vlOutrosCreditos = 0
        _vlOutrosDebitos = 0
        _vlRecebimentos = 0
        _vlRecebimentosLiquido = 0
        _vlResultado = 0
        _vlSobraSangria = 0
        _vlSuprimento = 0
        _vlTotCombustiveisVend = 0
        _vlTotContasRec = 0
        _vlTotCreditos = 0
        _vlTotCreditosLiquido = 0
        _vlTotDebitos = 0
        _vlTotProdutosVend = 0
        _vlTotServicos = 0
        _vlVales = 0
        _vlVendaCredito = 0
        _nmFuncionario = String.Empty
        _dsSituacao = String.Empty
        _nmTipoCaixa = String.Empty
        _noImpressora = 0
        _noCupomFiscal = 0
        _dtEmissao = Nothing
        _vlTotalLiquido = 0
        _cdAbastecimento = 0
        _vlTotal = 0
        _somaVlRecebimento = 0
        _icUniaoDeCaixa = False
        _dsCaixa = String.Empty
        _vlTotalEntrega = 0

        _vlAjusteSangria = 0
        _icConciliarCaixaGeral = False
        _icfechamentoDeCaixaEmLote = False
        _cdFolhaDePagamento = 0
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' Reports whether any setter changed a value since the last load. _alterar does not use it; it
    ''' decides by comparing with the stored row.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the connection used by later calls. Objects created earlier by _clonarObjeto or by
    ''' the row readers keep the connection they were given.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <remarks>
    ''' Será consultado um registro e preenchidos os atributos com os valores obtidos
    ''' Os parâmetros necessários para a consulta são CdFuncionario, CdPessoaUsuaria, DtAbertura, NoSequencial. Os parâmetros devem ser preenchidos antes de chamar o método.
    ''' Caso não tenha passado o valor de CdPessoaUsuaria, CdFuncionario, DtAbertura ou NoSequencial será lancada uma exceção
    ''' </remarks>
    Friend Sub _consultar()
        ' Every part of the composite key is required, and each missing part throws a plain
        ' Exception before the database is touched. DtAbertura counts as missing when it equals
        ' DateTime.MinValue.
        If CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da Caixa, não foi informado o código CdPessoaUsuaria para pesquisa")
        End If

        If CdFuncionario = 0 Then
            Throw New Exception("Erro na consulta da Caixa, não foi informado o código CdFuncionario para pesquisa")
        End If

        If DtAbertura = Nothing Then
            Throw New Exception("Erro na consulta da Caixa, não foi informado o código DtAbertura para pesquisa")
        End If

        If NoSequencial = 0 Then
            Throw New Exception("Erro na consulta da Caixa, não foi informado o código para NoSequencial pesquisa")
        End If

        ' The DAL query is positional. Here CdFuncionario, CdPessoaUsuaria, DtAbertura and
        ' NoSequencial are the filters, CdCaixa is passed as 0 and the remaining arguments as 0,
        ' Nothing, empty strings or -1.
        Dim CaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim resultadoLeitura As DbDataReader = Nothing
        Try
            resultadoLeitura = CaixaDAL._consultar(BDados, 0, Me.CdFuncionario, Me.CdPessoaUsuaria, 0, Me.DtAbertura, Nothing, Nothing, Nothing, Nothing, String.Empty, Me.NoSequencial, String.Empty, -1)

            ' Only the first row is read. When nothing matches, every field keeps its previous
            ' value and no error is raised; _existe answers whether the row exists.
            If resultadoLeitura.Read Then
                ' Each column maps NULL to 0, Nothing, False or an empty string. Assignments go
                ' through the setters, so the dirty flag rises and the sangria setters rebuild the
                ' net values as their inputs arrive.
                If Not resultadoLeitura("Cd_Caixa") Is DBNull.Value Then Me.CdCaixa = CInt(resultadoLeitura("Cd_Caixa")) Else Me.CdCaixa = 0
                If Not resultadoLeitura("Cd_Funcionario") Is DBNull.Value Then Me.CdFuncionario = CInt(resultadoLeitura("Cd_Funcionario")) Else Me.CdFuncionario = 0
                If Not resultadoLeitura("Cd_FuncionarioControladorEstoquePv") Is DBNull.Value Then Me.CdFuncionarioControladorEstoquePv = CInt(resultadoLeitura("Cd_FuncionarioControladorEstoquePv")) Else Me.CdFuncionarioControladorEstoquePv = 0
                If Not resultadoLeitura("Cd_FuncionarioEstoquePvAnterior") Is DBNull.Value Then Me.CdFuncionarioEstoquePvAnterior = CInt(resultadoLeitura("Cd_FuncionarioEstoquePvAnterior")) Else Me.CdFuncionarioEstoquePvAnterior = 0
                If Not resultadoLeitura("Cd_PessoaUsuaria") Is DBNull.Value Then Me.CdPessoaUsuaria = CInt(resultadoLeitura("Cd_PessoaUsuaria")) Else Me.CdPessoaUsuaria = 0
                ' CByte throws OverflowException for a stored value outside 0 to 255; CInt and
                ' CDec do the same for values beyond their own ranges.
                If Not resultadoLeitura("Cd_Situacao") Is DBNull.Value Then Me.CdSituacao = CByte(resultadoLeitura("Cd_Situacao")) Else Me.CdSituacao = 0
                If Not resultadoLeitura("Cd_TipoCaixa") Is DBNull.Value Then Me.CdTipoCaixa = CByte(resultadoLeitura("Cd_TipoCaixa")) Else Me.CdTipoCaixa = 0
                If Not resultadoLeitura("Dt_Abertura") Is DBNull.Value Then Me.DtAbertura = CDate(resultadoLeitura("Dt_Abertura")) Else Me.DtAbertura = Nothing
                If Not resultadoLeitura("Dt_AberturaControladorEstoquePv") Is DBNull.Value Then Me.DtAberturaControladorEstoquePv = CDate(resultadoLeitura("Dt_AberturaControladorEstoquePv")) Else Me.DtAberturaControladorEstoquePv = Nothing
                If Not resultadoLeitura("Dt_AberturaEstoquePvAnterior") Is DBNull.Value Then Me.DtAberturaEstoquePvAnterior = CDate(resultadoLeitura("Dt_AberturaEstoquePvAnterior")) Else Me.DtAberturaEstoquePvAnterior = Nothing
                If Not resultadoLeitura("Dt_Fechamento") Is DBNull.Value Then Me.DtFechamento = CDate(resultadoLeitura("Dt_Fechamento")) Else Me.DtFechamento = Nothing
                If Not resultadoLeitura("Dt_LancamentoCaixaGeral") Is DBNull.Value Then Me.DtLancamentoCaixaGeral = CDate(resultadoLeitura("Dt_LancamentoCaixaGeral")) Else Me.DtLancamentoCaixaGeral = Nothing
                If Not resultadoLeitura("Fl_Conferido") Is DBNull.Value Then Me.FlConferido = CByte(resultadoLeitura("Fl_Conferido")) Else Me.FlConferido = 0
                If Not resultadoLeitura("Fl_Recebimentos") Is DBNull.Value Then Me.FlRecebimentos = CByte(resultadoLeitura("Fl_Recebimentos")) Else Me.FlRecebimentos = 0
                If Not resultadoLeitura("Fl_TotCombustiveisVendidos") Is DBNull.Value Then Me.FlTotCombustiveisVendidos = CByte(resultadoLeitura("Fl_TotCombustiveisVendidos")) Else Me.FlTotCombustiveisVendidos = 0
                If Not resultadoLeitura("Fl_TotContasRec") Is DBNull.Value Then Me.FlTotContasRec = CByte(resultadoLeitura("Fl_TotContasRec")) Else Me.FlTotContasRec = 0
                If Not resultadoLeitura("Fl_TotProdutosVend") Is DBNull.Value Then Me.FlTotProdutosVend = CByte(resultadoLeitura("Fl_TotProdutosVend")) Else Me.FlTotProdutosVend = 0
                If Not resultadoLeitura("Fl_TotServicos") Is DBNull.Value Then Me.FlTotServicos = CByte(resultadoLeitura("Fl_TotServicos")) Else Me.FlTotServicos = 0
                If Not resultadoLeitura("Fl_VendaCredito") Is DBNull.Value Then Me.FlVendaCredito = CByte(resultadoLeitura("Fl_VendaCredito")) Else Me.FlVendaCredito = 0
                If Not resultadoLeitura("Hr_Abertura") Is DBNull.Value Then Me.HrAbertura = CStr(resultadoLeitura("Hr_Abertura")) Else Me.HrAbertura = String.Empty
                If Not resultadoLeitura("Hr_Fechamento") Is DBNull.Value Then Me.HrFechamento = CStr(resultadoLeitura("Hr_Fechamento")) Else Me.HrFechamento = String.Empty
                If Not resultadoLeitura("Ic_Sincronizado") Is DBNull.Value Then Me.IcSincronizado = CBool(resultadoLeitura("Ic_Sincronizado")) Else Me.IcSincronizado = False
                If Not resultadoLeitura("No_ModoCalculoDinheiroNoCaixaVendasRecebimentos") Is DBNull.Value Then Me.NoModoCalculoDinheiroNoCaixaVendasRecebimentos = CInt(resultadoLeitura("No_ModoCalculoDinheiroNoCaixaVendasRecebimentos")) Else Me.NoModoCalculoDinheiroNoCaixaVendasRecebimentos = 0
                If Not resultadoLeitura("No_ModoControleEstoqueProdutos") Is DBNull.Value Then Me.NoModoControleEstoqueProdutos = CInt(resultadoLeitura("No_ModoControleEstoqueProdutos")) Else Me.NoModoControleEstoqueProdutos = 0
                If Not resultadoLeitura("No_Sequencial") Is DBNull.Value Then Me.NoSequencial = CByte(resultadoLeitura("No_Sequencial")) Else Me.NoSequencial = 0
                If Not resultadoLeitura("No_SequencialControladorEstoquePv") Is DBNull.Value Then Me.NoSequencialControladorEstoquePv = CByte(resultadoLeitura("No_SequencialControladorEstoquePv")) Else Me.NoSequencialControladorEstoquePv = 0
                If Not resultadoLeitura("No_SequencialEstoquePvAnterior") Is DBNull.Value Then Me.NoSequencialEstoquePvAnterior = CByte(resultadoLeitura("No_SequencialEstoquePvAnterior")) Else Me.NoSequencialEstoquePvAnterior = 0
                If Not resultadoLeitura("Vl_AbastecimentosPendentes") Is DBNull.Value Then Me.VlAbastecimentosPendentes = CDec(resultadoLeitura("Vl_AbastecimentosPendentes")) Else Me.VlAbastecimentosPendentes = 0
                If Not resultadoLeitura("Vl_Comissao") Is DBNull.Value Then Me.VlComissao = CDec(resultadoLeitura("Vl_Comissao")) Else Me.VlComissao = 0
                If Not resultadoLeitura("Vl_CredOutroCaixa") Is DBNull.Value Then Me.VlCredOutroCaixa = CDec(resultadoLeitura("Vl_CredOutroCaixa")) Else Me.VlCredOutroCaixa = 0
                If Not resultadoLeitura("Vl_DebOutroCaixa") Is DBNull.Value Then Me.VlDebOutroCaixa = CDec(resultadoLeitura("Vl_DebOutroCaixa")) Else Me.VlDebOutroCaixa = 0
                If Not resultadoLeitura("Vl_DescontoCF") Is DBNull.Value Then Me.VlDescontoCF = CDec(resultadoLeitura("Vl_DescontoCF")) Else Me.VlDescontoCF = 0
                If Not resultadoLeitura("Vl_Diferenca") Is DBNull.Value Then Me.VlDiferenca = CDec(resultadoLeitura("Vl_Diferenca")) Else Me.VlDiferenca = 0
                ' The net credit and receipt values have no column here. They come from this
                ' setter and from the later VlRecebimentos, VlSobraSangria and VlTotCreditos
                ' assignments.
                If Not resultadoLeitura("Vl_FaltaSangria") Is DBNull.Value Then Me.VlFaltaSangria = CDec(resultadoLeitura("Vl_FaltaSangria")) Else Me.VlFaltaSangria = 0
                If Not resultadoLeitura("Vl_OutrosCreditos") Is DBNull.Value Then Me.VlOutrosCreditos = CDec(resultadoLeitura("Vl_OutrosCreditos")) Else Me.VlOutrosCreditos = 0
                If Not resultadoLeitura("Vl_OutrosDebitos") Is DBNull.Value Then Me.VlOutrosDebitos = CDec(resultadoLeitura("Vl_OutrosDebitos")) Else Me.VlOutrosDebitos = 0
                If Not resultadoLeitura("Vl_Recebimentos") Is DBNull.Value Then Me.VlRecebimentos = CDec(resultadoLeitura("Vl_Recebimentos")) Else Me.VlRecebimentos = 0
                If Not resultadoLeitura("Vl_Resultado") Is DBNull.Value Then Me.VlResultado = CDec(resultadoLeitura("Vl_Resultado")) Else Me.VlResultado = 0
                If Not resultadoLeitura("Vl_SobraSangria") Is DBNull.Value Then Me.VlSobraSangria = CDec(resultadoLeitura("Vl_SobraSangria")) Else Me.VlSobraSangria = 0
                If Not resultadoLeitura("Vl_Suprimento") Is DBNull.Value Then Me.VlSuprimento = CDec(resultadoLeitura("Vl_Suprimento")) Else Me.VlSuprimento = 0
                If Not resultadoLeitura("Vl_TotCombustiveisVend") Is DBNull.Value Then Me.VlTotCombustiveisVend = CDec(resultadoLeitura("Vl_TotCombustiveisVend")) Else Me.VlTotCombustiveisVend = 0
                If Not resultadoLeitura("Vl_TotContasRec") Is DBNull.Value Then Me.VlTotContasRec = CDec(resultadoLeitura("Vl_TotContasRec")) Else Me.VlTotContasRec = 0
                If Not resultadoLeitura("Vl_TotCreditos") Is DBNull.Value Then Me.VlTotCreditos = CDec(resultadoLeitura("Vl_TotCreditos")) Else Me.VlTotCreditos = 0
                If Not resultadoLeitura("Vl_TotDebitos") Is DBNull.Value Then Me.VlTotDebitos = CDec(resultadoLeitura("Vl_TotDebitos")) Else Me.VlTotDebitos = 0
                If Not resultadoLeitura("Vl_TotProdutosVend") Is DBNull.Value Then Me.VlTotProdutosVend = CDec(resultadoLeitura("Vl_TotProdutosVend")) Else Me.VlTotProdutosVend = 0
                If Not resultadoLeitura("Vl_TotServicos") Is DBNull.Value Then Me.VlTotServicos = CDec(resultadoLeitura("Vl_TotServicos")) Else Me.VlTotServicos = 0
                If Not resultadoLeitura("Vl_Vales") Is DBNull.Value Then Me.VlVales = CDec(resultadoLeitura("Vl_Vales")) Else Me.VlVales = 0
                If Not resultadoLeitura("Vl_VendaCredito") Is DBNull.Value Then Me.VlVendaCredito = CDec(resultadoLeitura("Vl_VendaCredito")) Else Me.VlVendaCredito = 0
                If Not resultadoLeitura("Nm_Funcionario") Is DBNull.Value Then Me.NmFuncionario = CStr(resultadoLeitura("Nm_Funcionario")) Else Me.NmFuncionario = String.Empty
                If Not resultadoLeitura("Ds_Situacao") Is DBNull.Value Then Me.DsSituacao = CStr(resultadoLeitura("Ds_Situacao")) Else Me.DsSituacao = String.Empty
                If Not resultadoLeitura("Nm_TipoCaixa") Is DBNull.Value Then Me.NmTipoCaixa = CStr(resultadoLeitura("Nm_TipoCaixa")) Else Me.NmTipoCaixa = String.Empty

                If Not resultadoLeitura("Ic_UniaoDeCaixa") Is DBNull.Value Then Me.IcUniaoDeCaixa = CBool(resultadoLeitura("Ic_UniaoDeCaixa")) Else Me.IcUniaoDeCaixa = False
                If Not resultadoLeitura("Ds_Caixa") Is DBNull.Value Then Me.DsCaixa = CStr(resultadoLeitura("Ds_Caixa")) Else Me.DsCaixa = String.Empty
                If Not resultadoLeitura("Vl_TotalEntrega") Is DBNull.Value Then Me.VlTotalEntrega = CDec(resultadoLeitura("Vl_TotalEntrega")) Else Me.VlTotalEntrega = 0
                If Not resultadoLeitura("Vl_AjusteSangria") Is DBNull.Value Then Me.VlAjusteSangria = CDec(resultadoLeitura("Vl_AjusteSangria")) Else Me.VlAjusteSangria = 0
                ' VlAjusteSangria is loaded here but not by _consultarCaixa, which leaves it
                ' with its previous value.
                If Not resultadoLeitura("Cd_FolhaDePagamento") Is DBNull.Value Then Me.CdFolhaDePagamento = CInt(resultadoLeitura("Cd_FolhaDePagamento")) Else Me.CdFolhaDePagamento = 0

                ' NoCheckSum must come from the same read as the other fields, since _validar
                ' rejects an update whose checksum no longer matches the stored one.
                If Not resultadoLeitura("No_CheckSum") Is DBNull.Value Then NoCheckSum = CInt(resultadoLeitura("No_CheckSum")) Else NoCheckSum = 0
            End If

            ' Clears the flag that the setters above raised, and also when no row was found, so a
            ' freshly loaded object reports no edits.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether reading succeeded or threw, before the exception leaves
            ' the method.
            If resultadoLeitura IsNot Nothing Then
                resultadoLeitura.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Insere ou altera um registro de Caixa
    ''' </summary>
    ''' <remarks>Lança exceção em caso de erro</remarks>
    Friend Sub _salvar()
        Try
            ' Incluindo and Alterando go straight to their routines. For any other edit mode the
            ' DAL is asked whether a row with the composite key exists, and the object is updated
            ' or inserted accordingly.
            If NoEdicaoObjeto = TipoEdicao.Incluindo Then
                _incluir()
            ElseIf NoEdicaoObjeto = TipoEdicao.Alterando Then
                _alterar()
            Else
                ' In this fallback path NoEdicaoObjeto stays as it was, so _validar skips both the
                ' insert-only date and sequence rules and the update-only checksum and TEF rules.
                Dim CaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL

                If CaixaDAL._existe(BDados, CdFuncionario, CdPessoaUsuaria, DtAbertura, NoSequencial) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Inclui um novo registro de Caixa
    ''' </summary>
    ''' <remarks>Lança exceção em caso de erro. </remarks>
    Friend Function _incluir() As Integer
        Try
            Dim CaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL

            ' A zero CdCaixa is replaced by an identifier from the DAL before validation, so the
            ' CdCaixa-based checks in _validar and the inserted row both use the new value. A
            ' nonzero CdCaixa is kept as given.
            If Me.CdCaixa = 0 Then
                CdCaixa = _consultarIdentificadorCaixa(CaixaDAL)
            End If

            ' _validar throws on failure, so no row is inserted when any rule fails. The DAL
            ' recalculation of the money-in-register mode runs only after a successful insert and
            ' uses the same identifiers.
            _validar()
            CaixaDAL._incluir(BDados, Me)
            CaixaDAL._atualizarModoCalculoDinheiroNoCaixa(BDados, CdPessoaUsuaria, CdCaixa)
        Catch ex As Exception
            Throw ex
        End Try

        ' Returns the CdCaixa that was inserted, including one assigned from the DAL identifier
        ' above.
        Return Me.CdCaixa

    End Function

    ''' <summary>
    ''' Altera um registro de Caixa
    ''' </summary> 
    ''' <remarks>Lança exceção em caso de erro.</remarks>
    Friend Function _alterar()
        ' _alterar declares no return type, so it returns Object. When the record is unchanged,
        ' Exit Function returns Nothing rather than CdCaixa.
        Try
            ' Validation runs before the change test, so even an unchanged object goes through
            ' every rule, including the checksum comparison, and can be rejected. _validar may
            ' zero one stock-controller pair, which then counts as a change.
            _validar()

            Dim CaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL

            'Não executa alterações caso o objeto não tenha sido modificado
            If Not _registroFoiAlterado() Then Exit Function

            ' The update and the mode recalculation run only when _registroFoiAlterado finds at
            ' least one compared field different from the stored row.
            CaixaDAL._alterar(BDados, Me)
            CaixaDAL._atualizarModoCalculoDinheiroNoCaixa(BDados, CdPessoaUsuaria, CdCaixa)
        Catch ex As Exception
            Throw ex
        End Try
        Return Me.CdCaixa
    End Function

    ''' <summary>
    ''' Remove um registro de Caixa
    ''' </summary>
    ''' <remarks>Lança exceção em caso de erro.</remarks>
    Friend Sub _excluir()

        Try
            Dim CaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
            ' Deletes by the composite key, not by CdCaixa, and runs no validation, so it depends
            ' on CdFuncionario, CdPessoaUsuaria, DtAbertura and NoSequencial being set.
            CaixaDAL._excluir(BDados, CdFuncionario, CdPessoaUsuaria, DtAbertura, NoSequencial)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Verifica se o registro foi alterado
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        'Obtém os dados do banco de dados, armazenados no objeto novo
        Dim objetoNovo As CaixaBO = _clonarObjeto()
        ' The clone carries the key fields so that _consultar can find the row; loading then
        ' overwrites the clone with stored values, and the comparison tells whether this object
        ' differs. If no row is found, the clone keeps the copied values and the object counts as
        ' unchanged. A zero key part makes _consultar throw.
        objetoNovo._consultar()

        'Verifica se o objeto foi alterado
        Return (Not _objetoEIgual(objetoNovo))
    End Function

    Friend Function _clonarObjeto() As CaixaBO
        ' Copies only the fields that _objetoEIgual compares, through the setters, onto a new
        ' object sharing the same connection. The setters rebuild the net values. VlAjusteSangria,
        ' DsCaixa, the joined names, NoCheckSum and the edit mode are not copied.
        Dim CaixaBO = New CaixaBO(BDados)

        With CaixaBO
            .CdCaixa = Me.CdCaixa
            .CdFuncionario = Me.CdFuncionario
            .CdFuncionarioControladorEstoquePv = Me.CdFuncionarioControladorEstoquePv
            .CdFuncionarioEstoquePvAnterior = Me.CdFuncionarioEstoquePvAnterior
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdSituacao = Me.CdSituacao
            .CdTipoCaixa = Me.CdTipoCaixa
            .DtAbertura = Me.DtAbertura
            .DtAberturaControladorEstoquePv = Me.DtAberturaControladorEstoquePv
            .DtAberturaEstoquePvAnterior = Me.DtAberturaEstoquePvAnterior
            .DtFechamento = Me.DtFechamento
            .DtLancamentoCaixaGeral = Me.DtLancamentoCaixaGeral
            .FlConferido = Me.FlConferido
            .FlRecebimentos = Me.FlRecebimentos
            .FlTotCombustiveisVendidos = Me.FlTotCombustiveisVendidos
            .FlTotContasRec = Me.FlTotContasRec
            .FlTotProdutosVend = Me.FlTotProdutosVend
            .FlTotServicos = Me.FlTotServicos
            .FlVendaCredito = Me.FlVendaCredito
            .HrAbertura = Me.HrAbertura
            .HrFechamento = Me.HrFechamento
            .IcSincronizado = Me.IcSincronizado
            .NoModoCalculoDinheiroNoCaixaVendasRecebimentos = Me.NoModoCalculoDinheiroNoCaixaVendasRecebimentos
            .NoModoControleEstoqueProdutos = Me.NoModoControleEstoqueProdutos
            .NoSequencial = Me.NoSequencial
            .NoSequencialControladorEstoquePv = Me.NoSequencialControladorEstoquePv
            .NoSequencialEstoquePvAnterior = Me.NoSequencialEstoquePvAnterior
            .VlAbastecimentosPendentes = Me.VlAbastecimentosPendentes
            .VlComissao = Me.VlComissao
            .VlCredOutroCaixa = Me.VlCredOutroCaixa
            .VlDebOutroCaixa = Me.VlDebOutroCaixa
            .VlDescontoCF = Me.VlDescontoCF
            .VlDiferenca = Me.VlDiferenca
            .VlFaltaSangria = Me.VlFaltaSangria
            .VlOutrosCreditos = Me.VlOutrosCreditos
            .VlOutrosDebitos = Me.VlOutrosDebitos
            .VlRecebimentos = Me.VlRecebimentos
            .VlResultado = Me.VlResultado
            .VlSobraSangria = Me.VlSobraSangria
            .VlSuprimento = Me.VlSuprimento
            .VlTotCombustiveisVend = Me.VlTotCombustiveisVend
            .VlTotContasRec = Me.VlTotContasRec
            .VlTotCreditos = Me.VlTotCreditos
            .VlTotDebitos = Me.VlTotDebitos
            .VlTotProdutosVend = Me.VlTotProdutosVend
            .VlTotServicos = Me.VlTotServicos
            .VlVales = Me.VlVales
            .VlVendaCredito = Me.VlVendaCredito
            .IcUniaoDeCaixa = Me.IcUniaoDeCaixa
            .VlTotalEntrega = Me.VlTotalEntrega
            .CdFolhaDePagamento = Me.CdFolhaDePagamento
        End With

        Return CaixaBO
    End Function

    ''' <summary>
    ''' Compares field by field and returns False at the first difference. The set covers the stored
    ''' CAIXA columns loaded by _consultar except VlAjusteSangria and DsCaixa. Joined names,
    ''' IcConciliarCaixaGeral, IcfechamentoDeCaixaEmLote, net values and NoCheckSum are ignored, so
    ''' changing only those leaves the object "equal".
    ''' </summary>
    Friend Function _objetoEIgual(CaixaBO As CaixaBO) As Boolean
        With CaixaBO
            If .CdCaixa <> Me.CdCaixa Then Return False
            If .CdFuncionario <> Me.CdFuncionario Then Return False
            If .CdFuncionarioControladorEstoquePv <> Me.CdFuncionarioControladorEstoquePv Then Return False
            If .CdFuncionarioEstoquePvAnterior <> Me.CdFuncionarioEstoquePvAnterior Then Return False
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .CdSituacao <> Me.CdSituacao Then Return False
            If .CdTipoCaixa <> Me.CdTipoCaixa Then Return False
            If .DtAbertura <> Me.DtAbertura Then Return False
            If .DtAberturaControladorEstoquePv <> Me.DtAberturaControladorEstoquePv Then Return False
            If .DtAberturaEstoquePvAnterior <> Me.DtAberturaEstoquePvAnterior Then Return False
            If .DtFechamento <> Me.DtFechamento Then Return False
            If .DtLancamentoCaixaGeral <> Me.DtLancamentoCaixaGeral Then Return False
            If .FlConferido <> Me.FlConferido Then Return False
            If .FlRecebimentos <> Me.FlRecebimentos Then Return False
            If .FlTotCombustiveisVendidos <> Me.FlTotCombustiveisVendidos Then Return False
            If .FlTotContasRec <> Me.FlTotContasRec Then Return False
            If .FlTotProdutosVend <> Me.FlTotProdutosVend Then Return False
            If .FlTotServicos <> Me.FlTotServicos Then Return False
            If .FlVendaCredito <> Me.FlVendaCredito Then Return False
            If .HrAbertura <> Me.HrAbertura Then Return False
            If .HrFechamento <> Me.HrFechamento Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NoModoCalculoDinheiroNoCaixaVendasRecebimentos <> Me.NoModoCalculoDinheiroNoCaixaVendasRecebimentos Then Return False
            If .NoModoControleEstoqueProdutos <> Me.NoModoControleEstoqueProdutos Then Return False
            If .NoSequencial <> Me.NoSequencial Then Return False
            If .NoSequencialControladorEstoquePv <> Me.NoSequencialControladorEstoquePv Then Return False
            If .NoSequencialEstoquePvAnterior <> Me.NoSequencialEstoquePvAnterior Then Return False
            If .VlAbastecimentosPendentes <> Me.VlAbastecimentosPendentes Then Return False
            If .VlComissao <> Me.VlComissao Then Return False
            If .VlCredOutroCaixa <> Me.VlCredOutroCaixa Then Return False
            If .VlDebOutroCaixa <> Me.VlDebOutroCaixa Then Return False
            If .VlDescontoCF <> Me.VlDescontoCF Then Return False
            If .VlDiferenca <> Me.VlDiferenca Then Return False
            If .VlFaltaSangria <> Me.VlFaltaSangria Then Return False
            If .VlOutrosCreditos <> Me.VlOutrosCreditos Then Return False
            If .VlOutrosDebitos <> Me.VlOutrosDebitos Then Return False
            If .VlRecebimentos <> Me.VlRecebimentos Then Return False
            If .VlResultado <> Me.VlResultado Then Return False
            If .VlSobraSangria <> Me.VlSobraSangria Then Return False
            If .VlSuprimento <> Me.VlSuprimento Then Return False
            If .VlTotCombustiveisVend <> Me.VlTotCombustiveisVend Then Return False
            If .VlTotContasRec <> Me.VlTotContasRec Then Return False
            If .VlTotCreditos <> Me.VlTotCreditos Then Return False
            If .VlTotDebitos <> Me.VlTotDebitos Then Return False
            If .VlTotProdutosVend <> Me.VlTotProdutosVend Then Return False
            If .VlTotServicos <> Me.VlTotServicos Then Return False
            If .VlVales <> Me.VlVales Then Return False
            If .VlVendaCredito <> Me.VlVendaCredito Then Return False
            If .IcUniaoDeCaixa <> Me.IcUniaoDeCaixa Then Return False
            If .VlTotalEntrega <> Me.VlTotalEntrega Then Return False
            If .CdFolhaDePagamento <> Me.CdFolhaDePagamento Then Return False

        End With

        Return True
    End Function

    ''' <remarks>
    ''' É chamada uma função na classe DAL que vai consultar o identificador da caixa
    ''' </remarks>
    Private Function _consultarIdentificadorCaixa(ByRef dal As ICaixaDAL) As Integer
        ' The identifier comes from the DAL for the current connection; _incluir calls this only
        ' when CdCaixa is 0.
        Return dal._consultarIdentificador(BDados)
    End Function

#Region "Regras de validação"
    ''' <summary>
    ''' NoImpressora and the properties that follow hold fields of dispensing, receipt, exit-note
    ''' and sale-type rows. The fuel query helpers fill some of them on carrier instances; none is
    ''' loaded by _consultar, cloned or compared. This setter has the change check but never raises
    ''' the dirty flag.
    ''' </summary>
    Public Property NoImpressora() As Integer
        Get
            Return _noImpressora
        End Get
        Set(ByVal value As Integer)
            If _noImpressora <> value Then
                _noImpressora = value
            End If
        End Set
    End Property


    Private _noImpressora As Integer

#Region "Campos da Tabela Cupom Fiscal"
    ''' <summary>
    ''' Receipt number shown in the fuel messages zero-padded to six digits; its setter raises the
    ''' dirty flag even though the value is not persisted by _alterar's comparison.
    ''' </summary>
    Public Property NoCupomFiscal() As Integer
        Get
            Return _noCupomFiscal
        End Get
        Set(ByVal value As Integer)
            If _noCupomFiscal <> value Then
                _noCupomFiscal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _noCupomFiscal As Integer
    Public Property DtEmissao() As DateTime
        Get
            Return _dtEmissao
        End Get
        Set(ByVal value As DateTime)
            If _dtEmissao <> value Then
                _dtEmissao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _dtEmissao As DateTime
    Public Property VlTotalLiquido() As Decimal
        Get
            Return _vlTotalLiquido
        End Get
        Set(ByVal value As Decimal)
            If _vlTotalLiquido <> value Then
                _vlTotalLiquido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _vlTotalLiquido As Decimal
    Private _somaVlRecebimento As Decimal
    Public Property SomaVlRecebimento() As Decimal
        Get
            Return _somaVlRecebimento
        End Get
        Set(ByVal value As Decimal)
            If _somaVlRecebimento <> value Then
                _somaVlRecebimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

#End Region

#Region "Campos da Tabela Abastecimento"
    Public Property CdAbastecimento() As Integer
        Get
            Return _cdAbastecimento
        End Get
        Set(ByVal value As Integer)
            If _cdAbastecimento <> value Then
                _cdAbastecimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _cdAbastecimento As Integer
    ''' <summary>
    ''' Nozzle code, filled only by the query for dispensings billed without a record and not reset
    ''' by Limpar.
    ''' </summary>
    Public Property CdBico() As Integer
        Get
            Return _cdBico
        End Get
        Set(ByVal value As Integer)
            If _cdBico <> value Then
                _cdBico = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _cdBico As Integer

    Public Property VlTotal() As Decimal
        Get
            Return _vlTotal
        End Get
        Set(ByVal value As Decimal)
            If _vlTotal <> value Then
                _vlTotal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _vlTotal As Decimal
    Private _icIgnorarAbastecimentosPendentes As Boolean
    ''' <summary>
    ''' When True, _validar skips both pending-fuel rules for situations above 2: the database list
    ''' of dispensings billed without a record and the VlAbastecimentosPendentes threshold.
    ''' </summary>
    Public Property IcIgnorarAbastecimentosPendentes As Boolean
        Get
            Return _icIgnorarAbastecimentosPendentes
        End Get
        Set(ByVal value As Boolean)
            If _icIgnorarAbastecimentosPendentes <> value Then
                _icIgnorarAbastecimentosPendentes = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


#End Region

#Region "Campos da tabela Funcionario"

    ''' <summary>
    ''' Name of the current controller as filled by the caller. For a new record (CdCaixa 0) in mode
    ''' 1, an empty name with a nonzero code is rejected as an invalid controller.
    ''' </summary>
    Private _NmFuncionarioControladorEstoquePv As String
    Public Property NmFuncionarioControladorEstoquePv() As String
        Get
            Return _NmFuncionarioControladorEstoquePv
        End Get
        Set(ByVal value As String)
            If _NmFuncionarioControladorEstoquePv <> value Then
                _NmFuncionarioControladorEstoquePv = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Name of the previous controller, checked the same way in mode 2 and only while CdCaixa is
    ''' still 0.
    ''' </summary>
    Private _NmFuncionarioEstoquePvAnterior As String
    Public Property NmFuncionarioEstoquePvAnterior() As String
        Get
            Return _NmFuncionarioEstoquePvAnterior
        End Get
        Set(ByVal value As String)
            If _NmFuncionarioEstoquePvAnterior <> value Then
                _NmFuncionarioEstoquePvAnterior = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
#End Region

#Region "Campos da tabela NotaSaida"
    Private _noNota As Integer
    Public Property NoNota As Integer
        Get
            Return _noNota
        End Get
        Set(value As Integer)
            If _noNota <> value Then
                _noNota = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _nmCliente As String
    Public Property NmCliente As String
        Get
            Return _nmCliente
        End Get
        Set(value As String)
            If _nmCliente <> value Then
                _nmCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _cdVeiculo As String
    Public Property CdVeiculo As String
        Get
            Return _cdVeiculo
        End Get
        Set(value As String)
            If _cdVeiculo <> value Then
                _cdVeiculo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
#End Region

#Region "Campos da tabela Tipo Venda"
    Private _dsTipoVenda As String
    Public Property DsTipoVenda As String
        Get
            Return _dsTipoVenda
        End Get
        Set(value As String)
            If _dsTipoVenda <> value Then
                _dsTipoVenda = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
#End Region

    Private _idCampoExtraCF As String


    Public Property IdCampoExtraCF() As String
        Get
            Return _idCampoExtraCF
        End Get
        Set(ByVal value As String)
            If _idCampoExtraCF <> value Then
                _idCampoExtraCF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Collects rule violations into listaErros and raises one ErroValidacaoException at the end. A
    ''' wrong sequence number or an already open record on the date throws a plain Exception at
    ''' once, leaving the collected list unreported. Several rules query the database, and the
    ''' stock-controller rules zero fields through setters as a side effect.
    ''' </summary>
    Private Sub _validar()
        Dim CaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim listaErros As New List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False

        ' While IcSincronizando is True, every rule is skipped, including the checksum, the dates
        ' and the closing checks.
        If IcSincronizando Then Exit Sub

        Dim dsErro As String
        Dim dsValidacao As String
        Dim vlSomaLancamentos As Decimal
        Dim noCheckSumAtual As Integer

        ' Optimistic concurrency: the stored checksum is fetched by composite key and must equal
        ' the value read at load time. An object that was never loaded holds 0 and passes only if
        ' the stored checksum is also 0.
        If NoEdicaoObjeto = TipoEdicao.Alterando Then
            noCheckSumAtual = CaixaDAL._obterNoCheckSum(BDados, CdFuncionario, CdPessoaUsuaria, DtAbertura, NoSequencial)
            If noCheckSumAtual <> NoCheckSum Then
                listaErros.Add(New ExceptionValidacaoVO("CdCaixa", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If
        End If

        If CdPessoaUsuaria = 0 Then
            listaErros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria no caixa"))
            existeErro = True
        End If

        If CdFuncionario = 0 Then
            listaErros.Add(New ExceptionValidacaoVO("CdFuncionario", "Obrigatório CdFuncionario no caixa"))
            existeErro = True
        End If

        If DtAbertura = Nothing Then
            listaErros.Add(New ExceptionValidacaoVO("DtAbertura", "Obrigatório DtAbertura no caixa"))
            existeErro = True
        Else
            ' Opening-date rules for inserts form one chain. A future date fails. A date other
            ' than today needs the user flag equal to 1 and must lie within
            ' QtDiasPermitidoAbrirCaixaAntigo days. Today's date must not precede the last
            ' record's date and must also respect the day limit.
            If NoEdicaoObjeto = TipoEdicao.Incluindo Then
                ' Dates go through text and back with Date.Parse, so the round trip follows the
                ' current culture; only the date part is compared.
                If Date.Parse(CStr(DtAbertura)).Date > Date.Parse(CStr(Now.Date)).Date Then
                    listaErros.Add(New ExceptionValidacaoVO("DtAbertura", "Não é permitido data futura para abrir caixa."))
                    existeErro = True
                ElseIf Date.Parse(CStr(DtAbertura)).ToString("dd/MM/yyyy") <> Date.Parse(CStr(Now)).ToString("dd/MM/yyyy") Then
                    ' CInt of the user permission; only the value 1 allows an opening date other
                    ' than today.
                    If CInt(Contexto.UsuarioBO.IcPermitidoInformarDataAberturaCaixaNoGerencial) = 1 Then
                        ' DateDiff in days counts date boundaries from DtAbertura to now. Example
                        ' with QtDiasPermitidoAbrirCaixaAntigo 3: an opening two days back gives 2
                        ' and passes, four days back gives 4 and fails.
                        If DateDiff(DateInterval.Day, DtAbertura, Now) > Contexto.EmpresaUsuariaBO.QtDiasPermitidoAbrirCaixaAntigo Then
                            listaErros.Add(New ExceptionValidacaoVO("DtAbertura", "Não é permitido abrir caixa com data inferior a " & Contexto.EmpresaUsuariaBO.QtDiasPermitidoAbrirCaixaAntigo.ToString() & " dias"))
                            existeErro = True
                        ElseIf DtAbertura.Date > Now.Date Then
                            listaErros.Add(New ExceptionValidacaoVO("DtAbertura", "Não é permitido abrir caixa com data maior que a data atual"))
                            existeErro = True
                        End If
                    Else
                        listaErros.Add(New ExceptionValidacaoVO("DtAbertura", "Não é permitido incluir um caixa com a data diferente da data atual"))
                        existeErro = True
                    End If
                ElseIf Date.Parse(CStr(_obterDateDoUltimoCaixa(CdPessoaUsuaria))) > Date.Parse(CStr(DtAbertura)) Then
                    listaErros.Add(New ExceptionValidacaoVO("DtAbertura", "A data de abertura do caixa não pode ser menor que a data do ultimo caixa aberto"))
                    existeErro = True
                Else
                    ' Absolute day count between opening and today. Example: both today give 0,
                    ' which passes whenever the limit is 0 or more.
                    Dim qtDiasAbertura As Integer = CInt(Math.Abs(DateDiff(DateInterval.Day, DtAbertura.Date, Now.Date)))
                    If qtDiasAbertura > Contexto.EmpresaUsuariaBO.QtDiasPermitidoAbrirCaixaAntigo Then
                        listaErros.Add(New ExceptionValidacaoVO("DtAbertura", "Não é permitido abrir caixa com data inferior à : " & Contexto.EmpresaUsuariaBO.QtDiasPermitidoAbrirCaixaAntigo.ToString() & " dias"))
                        existeErro = True
                    End If
                End If

                ' Sequence rule. The DAL text is "last" or "last,open"; NoSequencial must be
                ' exactly last plus 1, and an open count above 0 stops the insert. Example: "4,0"
                ' with NoSequencial 5 passes, "4,0" with 6 throws, "4,1" with 5 throws that a
                ' record is already open. An empty result equals Nothing in Visual Basic and skips
                ' the rule.
                Dim resultadoInclusao As String = _validarInclusaoDeCaixa(CdPessoaUsuaria, CdFuncionario, DtAbertura)
                If resultadoInclusao <> Nothing Then
                    Dim sequenciais As String() = resultadoInclusao.Split(","c)
                    ' CDbl throws InvalidCastException when the first part is not numeric.
                    If NoSequencial - CDbl(sequenciais(0)) <> 1 Then
                        Throw New Exception("Erro no sequencial, o sequencial que está tentando abrir não corresponde ao ultimo sequencial + 1")
                    End If
                    If sequenciais.Length > 1 AndAlso CDbl(sequenciais(1)) > 0 Then
                        Throw New Exception("Já existe caixa aberto para a data informada")
                    End If
                End If
            End If
        End If

        ' RFID requirement. It applies only in interface 1 and module 18, with one of the three
        ' listed pump automation models and the company's nozzle-unlock responsibility control
        ' active. The employee must then already hold an RFID card for the same CdPessoaUsuaria.
        If Contexto.NoInterface = 1 AndAlso CDbl(Contexto.NoModuloSistema) = 18 Then
            If (Contexto.AutomacaoBombaBO.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.CBC06Identifid OrElse Contexto.AutomacaoBombaBO.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.HorustechIdentifid) OrElse Contexto.AutomacaoBombaBO.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.CESNA Then
                If Contexto.EmpresaUsuariaBO._existeControleResponsabilidadePorDesbloqueioDeBico() Then
                    Dim cartaoRfId As New CartaoRfIdBO(BDados)
                    If Not cartaoRfId._existeCartaoRfIdParaOFuncionario(CdPessoaUsuaria, CdFuncionario) Then
                        listaErros.Add(New ExceptionValidacaoVO("CdCaixa", "Nao foi atributo cartão RFID ao funcionário : " & CdFuncionario.ToString() & ", não é possível abrir o caixa"))
                        existeErro = True
                    End If
                End If
            End If
        End If

        ' Situation 4 may not keep change cheques that were supplied to the register but not used;
        ' one such cheque blocks the save, and the message shows the count.
        If CdSituacao = 4 Then
            Dim CaixaDALCheque As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
            Dim qtChequeTroco As Integer = CaixaDALCheque._quantidadeChequeTrocoNaoUtilizado(BDados, CdPessoaUsuaria, CdCaixa)
            If qtChequeTroco >= 1 Then
                listaErros.Add(New ExceptionValidacaoVO("CdCaixa", "Existem " & CStr(qtChequeTroco) & " cheque(s) troco que foram supridos no caixa e não foram utilizados para troco, é necessário registrar a devolução dos cheques antes de continuar"))
                existeErro = True
            End If
        End If

        dsErro = String.Empty
        ' _validacaoCaixa returns database divergences joined with leading commas. Any text means
        ' at least one divergence and becomes one validation entry tagged CdCaixa.
        dsValidacao = _validacaoCaixa(CdPessoaUsuaria, CdCaixa)
        If dsValidacao <> String.Empty Then
            listaErros.Add(New ExceptionValidacaoVO("CdCaixa", dsValidacao))
            existeErro = True
        End If

        ' TEF consistency is checked only for updates to a situation of 3 or above. dsErro is
        ' cleared first because the helper appends its text to the variable it receives by
        ' reference.
        If NoEdicaoObjeto = TipoEdicao.Alterando Then
            If CdSituacao > 2 OrElse CdSituacao = 4 Then
                dsErro = String.Empty
                If _verificarInconsistenciaVendaTEFNoFechamentoCaixa(CdPessoaUsuaria, CdCaixa, dsErro) Then
                    listaErros.Add(New ExceptionValidacaoVO("CdCaixa", dsErro))
                    existeErro = True
                End If
            End If
        End If

        ' The cancelled-receipt check needs a nonzero CdCaixa. On insert, _incluir has already
        ' assigned one before calling _validar, so new records are checked too.
        If CdCaixa <> 0 Then
            Dim dsAbastecimentoCancelado As String = _verificarAbastecimentoBaixadoComCupomOuItemCancelado(CdPessoaUsuaria, CdCaixa)
            If dsAbastecimentoCancelado <> String.Empty Then
                listaErros.Add(New ExceptionValidacaoVO("CdCaixa", dsAbastecimentoCancelado))
                existeErro = True
            End If
        End If

        ' Dispensings billed on a receipt without a record block any situation above 2. The
        ' database list is turned into one message per run, with one line per dispensing.
        If Not IcIgnorarAbastecimentosPendentes Then
            If CdSituacao > 2 Then
                Dim dsAbastecimentoSemCaixa As String = _existeAbastecimentoNaoRemascenteBaixadoEmCupomSemCaixa(CdPessoaUsuaria, CdCaixa)
                If dsAbastecimentoSemCaixa <> String.Empty Then
                    listaErros.Add(New ExceptionValidacaoVO("CdCaixa", dsAbastecimentoSemCaixa))
                    existeErro = True
                End If
            End If
        End If

        If Not IcIgnorarAbastecimentosPendentes Then
            If CdSituacao > 2 Then
                ' The threshold is 0.01: 0.004 passes and 0.01 fails. The message shows the amount
                ' with group separators and two decimals.
                If VlAbastecimentosPendentes >= 0.01 Then
                    listaErros.Add(New ExceptionValidacaoVO("CdCaixa", "Não é permitido fechar um caixa que tenha abastecimentos pendentes, valor pendente: " & Format(VlAbastecimentosPendentes, "###,###,##0.00")))
                    existeErro = True
                End If
            End If
        End If

        ' The ledger sum is queried on every validation, but it fails only for situation 4 with a
        ' nonzero sum. Example: entries of 150.00 and -149.50 leave 0.50 and block the save.
        vlSomaLancamentos = CaixaDAL._somarLancamentoContaGerencial(BDados, CdPessoaUsuaria, CdCaixa)
        If vlSomaLancamentos <> 0 And CdSituacao = 4 Then
            listaErros.Add(New ExceptionValidacaoVO("CdCaixa", "Erro na soma dos lançamentos das contas gerenciais, soma dos lançamentos e contrapartida deve ser zero, diferença:" & Format(vlSomaLancamentos, "###,###,##0.00")))
            existeErro = True
        End If

        ' Mode 2 requires the previous controller and its sequence and zeroes the current pair;
        ' mode 1 requires the current controller and zeroes the previous pair. The name check
        ' applies only to new records. The zeroing goes through setters and happens even when
        ' errors were found, so the object changes before the exception.
        If NoModoControleEstoqueProdutos = 2 Then
            If CdFuncionarioEstoquePvAnterior = 0 Then
                listaErros.Add(New ExceptionValidacaoVO("CdCaixa", "É obrigatório informar o código do funcionáriqo que controlava o estoque do Ponto de Venda"))
                existeErro = True
            ElseIf NmFuncionarioEstoquePvAnterior = "" And CdCaixa = 0 Then
                listaErros.Add(New ExceptionValidacaoVO("CdCaixa", "Funcionário que controlava estoque do Ponto de Venda é inválido"))
                existeErro = True
            End If
            If NoSequencialEstoquePvAnterior = 0 Then
                listaErros.Add(New ExceptionValidacaoVO("CdCaixa", "É obrigatório informar o sequêncial do caixa do funcionário que controlava o estoque do Ponto de Venda"))
                existeErro = True
            End If
            CdFuncionarioControladorEstoquePv = 0
            NoSequencialControladorEstoquePv = 0
        ElseIf NoModoControleEstoqueProdutos = 1 Then
            If CdFuncionarioControladorEstoquePv = 0 Then
                listaErros.Add(New ExceptionValidacaoVO("CdCaixa", "É obrigatório informar o código do funcionáriqo que controla o estoque do Ponto de Venda"))
                existeErro = True
            ElseIf NmFuncionarioControladorEstoquePv = "" And CdCaixa = 0 Then
                listaErros.Add(New ExceptionValidacaoVO("CdCaixa", "Funcionário que controla estoque do Ponto de Venda é inválido"))
                existeErro = True
            End If
            If NoSequencialControladorEstoquePv = 0 Then
                listaErros.Add(New ExceptionValidacaoVO("CdCaixa", "É obrigatório informar o sequêncial do caixa do funcionário que controla o estoque do Ponto de Venda"))
                existeErro = True
            End If
            CdFuncionarioEstoquePvAnterior = 0
            NoSequencialEstoquePvAnterior = 0
        End If

        ' Checked again here for every edit mode, so a record with sequence 0 never reaches the
        ' DAL write.
        If NoSequencial = 0 Then
            listaErros.Add(New ExceptionValidacaoVO("NoSequencial", "Obrigatório NoSequencial no caixa"))
            existeErro = True
        End If

        ' The source of the closing date depends on the machine name. On the named computer it is
        ' read through FechamentoDiarioBO for this CdPessoaUsuaria; everywhere else it is
        ' EmpresaUsuariaBO.DtUltimoFechamento. DtAbertura must be strictly later, so opening on
        ' the last closed day itself fails.
        If My.Computer.Name = "ESTACAO-DEV.example" Then
            Dim fechamentoDiario As New FechamentoDiarioBO(BDados)
            With fechamentoDiario
                .CdPessoaUsuaria = CdPessoaUsuaria
                ._consultar()
                If Not DtAbertura > Date.Parse(CStr(fechamentoDiario.DtFechamentoCaixa)) Then
                    listaErros.Add(New ExceptionValidacaoVO("CdCaixa", "O movimento desse dia foi fechado, operação não permitida"))
                    existeErro = True
                End If
            End With
        Else
            If Not DtAbertura > Contexto.EmpresaUsuariaBO.DtUltimoFechamento Then
                listaErros.Add(New ExceptionValidacaoVO("CdCaixa", "O movimento desse dia foi fechado, operação não permitida"))
                existeErro = True
            End If
        End If

        ' All collected entries travel together in the exception, each tagged with the field it
        ' refers to, and the message names the CdCaixa.
        If existeErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Caixa {0}", CdCaixa.ToString()), Nothing, listaErros)
        End If
    End Sub

    ''' <summary>
    ''' Gross credits are receipts plus vouchers plus credit sales plus other credits, e.g. 600 + 50
    ''' + 300 + 20 = 970. Assigning VlTotCreditos also refreshes the net credit value.
    ''' </summary>
    Private Sub _atualizaSomaCreditos(TotalRecebidoPorCaixaVO As TotalRecebidoPorCaixaVO)
        VlTotCreditos = TotalRecebidoPorCaixaVO.VlRecebimentos + TotalRecebidoPorCaixaVO.VlVales + TotalRecebidoPorCaixaVO.VlVendaCredito + TotalRecebidoPorCaixaVO.VlOutrosCreditos
    End Sub

    ''' <summary>
    ''' Works from this object's current totals, not from the VO argument. Mode 2 ignores the
    ''' sangria: credits 1000, debits 950, surplus 5 and shortfall 2 give 50, while any other mode
    ''' gives 53.
    ''' </summary>
    Private Sub _calcularDiferenca(TotalRecebidoPorCaixaVO As TotalRecebidoPorCaixaVO)
        If Me.NoModoCalculoDinheiroNoCaixaVendasRecebimentos = 2 Then
            VlDiferenca = VlTotCreditos - VlTotDebitos
        Else
            VlDiferenca = (VlTotCreditos - VlTotDebitos) + VlSobraSangria - VlFaltaSangria
        End If
    End Sub


    ''' <summary>
    ''' Adds products, services, fuel, accounts received, pending fuel, supply, deliveries and other
    ''' debits, and subtracts the receipt discount. Example: 400 + 100 + 900 + 50 + 0 + 200 + 30 -
    ''' 10 + 5 = 1675.
    ''' </summary>
    Private Sub _atualizaSomaDebitos(TotalRecebidoPorCaixaVO As TotalRecebidoPorCaixaVO)
        VlTotDebitos = TotalRecebidoPorCaixaVO.VlTotProdutosVend + TotalRecebidoPorCaixaVO.VlTotServicos + TotalRecebidoPorCaixaVO.VlTotCombustiveisVend + TotalRecebidoPorCaixaVO.VlTotContasRec + TotalRecebidoPorCaixaVO.VlAbastecimentosPendentes + TotalRecebidoPorCaixaVO.VlSuprimento + TotalRecebidoPorCaixaVO.VlTotalEntrega - TotalRecebidoPorCaixaVO.VlDescontoCF + TotalRecebidoPorCaixaVO.VlOutrosDebitos

    End Sub

    ''' <summary>
    ''' obtem a data do ultimo caixa aberto para cia e pessoa usuaria
    ''' </summary>
    ''' <returns>data do ultimo sequencial aberto</returns>
    Public Function ObterDataDoUltimoCaixa(ByVal CdPessoaUsuaria As Integer) As DateTime

        Dim CaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim resultadoLeitura As DbDataReader = Nothing
        Dim ultimaDtAbertura As String = String.Empty
        Try
            ' Unlike _obterDateDoUltimoCaixa, this public version opens the connection itself and
            ' calls FecharConexao in Finally, whether the query succeeded or threw.
            _BDados.AbrirConexao()
            Return CaixaDAL._obterDataDoUltimoCaixa(BDados, CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
            If resultadoLeitura IsNot Nothing Then
                resultadoLeitura.Close()
            End If
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Any row from the totalization query counts as an error; the values in the rows are not
    ''' inspected here.
    ''' </summary>
    Private Function _existeErroNaTotalizacaoDoCaixa(CdPessoaUsuaria As Integer, CdCaixa As Integer, NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer) As Boolean
        Dim listaErro As New List(Of TotalizacaoCaixaVO)
        listaErro = _erroTotalizacaoDoCaixa(CdPessoaUsuaria, CdCaixa, NoModoCalculoDinheiroNoCaixaVendasRecebimentos)
        Return listaErro.Count > 0
    End Function


    ''' <summary>
    ''' Any row means at least one receipt without a fiscal receipt or exit note; the receipt
    ''' numbers are not used here.
    ''' </summary>
    Private Function _existeRecebimentoSemCupomOuNotaSaida(CdPessoaUsuaria As Integer, CdCaixa As Integer) As Boolean
        Dim listaNoRecebimentoSemVinculoNotaNotaSaida As New List(Of RecebimentoCaixaVO)
        listaNoRecebimentoSemVinculoNotaNotaSaida = _ConsultarRecebimentoSemCupomOuNotaSaida(CdPessoaUsuaria, CdCaixa)
        Return listaNoRecebimentoSemVinculoNotaNotaSaida.Count > 0

    End Function

    ''' <summary>
    ''' consulta uma caixa através da chave primára CdCaixa e CdPessoaUsuaria, 
    ''' se IcValidarSequencial é true, deve ser informado NoSequencial
    ''' </summary>
    Friend Sub _consultarCaixa(Optional IcValidarSequencial As Boolean = True)
        ' Looks the record up by CdCaixa and CdPessoaUsuaria. NoSequencial is always passed to the
        ' DAL but only required when IcValidarSequencial is True.
        If CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da Caixa, não foi informado o código CdPessoaUsuaria para pesquisa")
        End If

        If CdCaixa = 0 Then
            Throw New Exception("Erro na consulta da Caixa, não foi informado o código CdCaixa para pesquisa")
        End If

        If IcValidarSequencial AndAlso NoSequencial = 0 Then
            Throw New Exception("Erro na consulta da Caixa, não foi informado o código NoSequencial para pesquisa")
        End If


        Dim CaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim resultadoLeitura As DbDataReader = Nothing

        Try
            ' Same positional query as _consultar, with CdCaixa filled and CdFuncionario and
            ' DtAbertura passed as 0 and Nothing.
            resultadoLeitura = CaixaDAL._consultar(BDados, Me.CdCaixa, 0, Me.CdPessoaUsuaria, 0, Nothing, Nothing, Nothing, Nothing, Nothing, String.Empty, Me.NoSequencial, String.Empty, -1)

            ' Same column mapping and no-row behaviour as _consultar: with no match the fields
            ' keep their previous values.
            If resultadoLeitura.Read Then
                If Not resultadoLeitura("Cd_Caixa") Is DBNull.Value Then Me.CdCaixa = CInt(resultadoLeitura("Cd_Caixa")) Else Me.CdCaixa = 0
                If Not resultadoLeitura("Cd_Funcionario") Is DBNull.Value Then CdFuncionario = CInt(resultadoLeitura("Cd_Funcionario")) Else CdFuncionario = 0
                If Not resultadoLeitura("Cd_FuncionarioControladorEstoquePv") Is DBNull.Value Then Me.CdFuncionarioControladorEstoquePv = CInt(resultadoLeitura("Cd_FuncionarioControladorEstoquePv")) Else Me.CdFuncionarioControladorEstoquePv = 0
                If Not resultadoLeitura("Cd_FuncionarioEstoquePvAnterior") Is DBNull.Value Then Me.CdFuncionarioEstoquePvAnterior = CInt(resultadoLeitura("Cd_FuncionarioEstoquePvAnterior")) Else Me.CdFuncionarioEstoquePvAnterior = 0
                If Not resultadoLeitura("Cd_PessoaUsuaria") Is DBNull.Value Then Me.CdPessoaUsuaria = CInt(resultadoLeitura("Cd_PessoaUsuaria")) Else Me.CdPessoaUsuaria = 0
                If Not resultadoLeitura("Cd_Situacao") Is DBNull.Value Then Me.CdSituacao = CByte(resultadoLeitura("Cd_Situacao")) Else Me.CdSituacao = 0
                If Not resultadoLeitura("Cd_TipoCaixa") Is DBNull.Value Then Me.CdTipoCaixa = CByte(resultadoLeitura("Cd_TipoCaixa")) Else Me.CdTipoCaixa = 0
                If Not resultadoLeitura("Dt_Abertura") Is DBNull.Value Then Me.DtAbertura = CDate(resultadoLeitura("Dt_Abertura")) Else Me.DtAbertura = Nothing
                If Not resultadoLeitura("Dt_AberturaControladorEstoquePv") Is DBNull.Value Then Me.DtAberturaControladorEstoquePv = CDate(resultadoLeitura("Dt_AberturaControladorEstoquePv")) Else Me.DtAberturaControladorEstoquePv = Nothing
                If Not resultadoLeitura("Dt_AberturaEstoquePvAnterior") Is DBNull.Value Then Me.DtAberturaEstoquePvAnterior = CDate(resultadoLeitura("Dt_AberturaEstoquePvAnterior")) Else Me.DtAberturaEstoquePvAnterior = Nothing
                If Not resultadoLeitura("Dt_Fechamento") Is DBNull.Value Then Me.DtFechamento = CDate(resultadoLeitura("Dt_Fechamento")) Else Me.DtFechamento = Nothing
                If Not resultadoLeitura("Dt_LancamentoCaixaGeral") Is DBNull.Value Then Me.DtLancamentoCaixaGeral = CDate(resultadoLeitura("Dt_LancamentoCaixaGeral")) Else Me.DtLancamentoCaixaGeral = Nothing
                If Not resultadoLeitura("Fl_Conferido") Is DBNull.Value Then Me.FlConferido = CByte(resultadoLeitura("Fl_Conferido")) Else Me.FlConferido = 0
                If Not resultadoLeitura("Fl_Recebimentos") Is DBNull.Value Then Me.FlRecebimentos = CByte(resultadoLeitura("Fl_Recebimentos")) Else Me.FlRecebimentos = 0
                If Not resultadoLeitura("Fl_TotCombustiveisVendidos") Is DBNull.Value Then Me.FlTotCombustiveisVendidos = CByte(resultadoLeitura("Fl_TotCombustiveisVendidos")) Else Me.FlTotCombustiveisVendidos = 0
                If Not resultadoLeitura("Fl_TotContasRec") Is DBNull.Value Then Me.FlTotContasRec = CByte(resultadoLeitura("Fl_TotContasRec")) Else Me.FlTotContasRec = 0
                If Not resultadoLeitura("Fl_TotProdutosVend") Is DBNull.Value Then Me.FlTotProdutosVend = CByte(resultadoLeitura("Fl_TotProdutosVend")) Else Me.FlTotProdutosVend = 0
                If Not resultadoLeitura("Fl_TotServicos") Is DBNull.Value Then Me.FlTotServicos = CByte(resultadoLeitura("Fl_TotServicos")) Else Me.FlTotServicos = 0
                If Not resultadoLeitura("Fl_VendaCredito") Is DBNull.Value Then Me.FlVendaCredito = CByte(resultadoLeitura("Fl_VendaCredito")) Else Me.FlVendaCredito = 0
                If Not resultadoLeitura("Hr_Abertura") Is DBNull.Value Then Me.HrAbertura = CStr(resultadoLeitura("Hr_Abertura")) Else Me.HrAbertura = String.Empty
                If Not resultadoLeitura("Hr_Fechamento") Is DBNull.Value Then Me.HrFechamento = CStr(resultadoLeitura("Hr_Fechamento")) Else Me.HrFechamento = String.Empty
                If Not resultadoLeitura("Ic_Sincronizado") Is DBNull.Value Then Me.IcSincronizado = CBool(resultadoLeitura("Ic_Sincronizado")) Else Me.IcSincronizado = False
                If Not resultadoLeitura("No_ModoCalculoDinheiroNoCaixaVendasRecebimentos") Is DBNull.Value Then Me.NoModoCalculoDinheiroNoCaixaVendasRecebimentos = CInt(resultadoLeitura("No_ModoCalculoDinheiroNoCaixaVendasRecebimentos")) Else Me.NoModoCalculoDinheiroNoCaixaVendasRecebimentos = 0
                If Not resultadoLeitura("No_ModoControleEstoqueProdutos") Is DBNull.Value Then Me.NoModoControleEstoqueProdutos = CInt(resultadoLeitura("No_ModoControleEstoqueProdutos")) Else Me.NoModoControleEstoqueProdutos = 0
                If Not resultadoLeitura("No_Sequencial") Is DBNull.Value Then Me.NoSequencial = CByte(resultadoLeitura("No_Sequencial")) Else Me.NoSequencial = 0
                If Not resultadoLeitura("No_SequencialControladorEstoquePv") Is DBNull.Value Then Me.NoSequencialControladorEstoquePv = CByte(resultadoLeitura("No_SequencialControladorEstoquePv")) Else Me.NoSequencialControladorEstoquePv = 0
                If Not resultadoLeitura("No_SequencialEstoquePvAnterior") Is DBNull.Value Then Me.NoSequencialEstoquePvAnterior = CByte(resultadoLeitura("No_SequencialEstoquePvAnterior")) Else Me.NoSequencialEstoquePvAnterior = 0
                If Not resultadoLeitura("Vl_AbastecimentosPendentes") Is DBNull.Value Then Me.VlAbastecimentosPendentes = CDec(resultadoLeitura("Vl_AbastecimentosPendentes")) Else Me.VlAbastecimentosPendentes = 0
                If Not resultadoLeitura("Vl_Comissao") Is DBNull.Value Then Me.VlComissao = CDec(resultadoLeitura("Vl_Comissao")) Else Me.VlComissao = 0
                If Not resultadoLeitura("Vl_CredOutroCaixa") Is DBNull.Value Then Me.VlCredOutroCaixa = CDec(resultadoLeitura("Vl_CredOutroCaixa")) Else Me.VlCredOutroCaixa = 0
                If Not resultadoLeitura("Vl_DebOutroCaixa") Is DBNull.Value Then Me.VlDebOutroCaixa = CDec(resultadoLeitura("Vl_DebOutroCaixa")) Else Me.VlDebOutroCaixa = 0
                If Not resultadoLeitura("Vl_DescontoCF") Is DBNull.Value Then Me.VlDescontoCF = CDec(resultadoLeitura("Vl_DescontoCF")) Else Me.VlDescontoCF = 0
                If Not resultadoLeitura("Vl_Diferenca") Is DBNull.Value Then Me.VlDiferenca = CDec(resultadoLeitura("Vl_Diferenca")) Else Me.VlDiferenca = 0
                If Not resultadoLeitura("Vl_FaltaSangria") Is DBNull.Value Then Me.VlFaltaSangria = CDec(resultadoLeitura("Vl_FaltaSangria")) Else Me.VlFaltaSangria = 0
                If Not resultadoLeitura("Vl_OutrosCreditos") Is DBNull.Value Then Me.VlOutrosCreditos = CDec(resultadoLeitura("Vl_OutrosCreditos")) Else Me.VlOutrosCreditos = 0
                If Not resultadoLeitura("Vl_OutrosDebitos") Is DBNull.Value Then Me.VlOutrosDebitos = CDec(resultadoLeitura("Vl_OutrosDebitos")) Else Me.VlOutrosDebitos = 0
                If Not resultadoLeitura("Vl_Recebimentos") Is DBNull.Value Then Me.VlRecebimentos = CDec(resultadoLeitura("Vl_Recebimentos")) Else Me.VlRecebimentos = 0
                If Not resultadoLeitura("Vl_Resultado") Is DBNull.Value Then Me.VlResultado = CDec(resultadoLeitura("Vl_Resultado")) Else Me.VlResultado = 0
                If Not resultadoLeitura("Vl_SobraSangria") Is DBNull.Value Then Me.VlSobraSangria = CDec(resultadoLeitura("Vl_SobraSangria")) Else Me.VlSobraSangria = 0
                If Not resultadoLeitura("Vl_Suprimento") Is DBNull.Value Then Me.VlSuprimento = CDec(resultadoLeitura("Vl_Suprimento")) Else Me.VlSuprimento = 0
                If Not resultadoLeitura("Vl_TotCombustiveisVend") Is DBNull.Value Then Me.VlTotCombustiveisVend = CDec(resultadoLeitura("Vl_TotCombustiveisVend")) Else Me.VlTotCombustiveisVend = 0
                If Not resultadoLeitura("Vl_TotContasRec") Is DBNull.Value Then Me.VlTotContasRec = CDec(resultadoLeitura("Vl_TotContasRec")) Else Me.VlTotContasRec = 0
                If Not resultadoLeitura("Vl_TotCreditos") Is DBNull.Value Then Me.VlTotCreditos = CDec(resultadoLeitura("Vl_TotCreditos")) Else Me.VlTotCreditos = 0
                If Not resultadoLeitura("Vl_TotDebitos") Is DBNull.Value Then Me.VlTotDebitos = CDec(resultadoLeitura("Vl_TotDebitos")) Else Me.VlTotDebitos = 0
                If Not resultadoLeitura("Vl_TotProdutosVend") Is DBNull.Value Then Me.VlTotProdutosVend = CDec(resultadoLeitura("Vl_TotProdutosVend")) Else Me.VlTotProdutosVend = 0
                If Not resultadoLeitura("Vl_TotServicos") Is DBNull.Value Then Me.VlTotServicos = CDec(resultadoLeitura("Vl_TotServicos")) Else Me.VlTotServicos = 0
                If Not resultadoLeitura("Vl_Vales") Is DBNull.Value Then Me.VlVales = CDec(resultadoLeitura("Vl_Vales")) Else Me.VlVales = 0
                If Not resultadoLeitura("Vl_VendaCredito") Is DBNull.Value Then Me.VlVendaCredito = CDec(resultadoLeitura("Vl_VendaCredito")) Else Me.VlVendaCredito = 0
                If Not resultadoLeitura("Nm_Funcionario") Is DBNull.Value Then Me.NmFuncionario = CStr(resultadoLeitura("Nm_Funcionario")) Else Me.NmFuncionario = String.Empty
                If Not resultadoLeitura("Ds_Situacao") Is DBNull.Value Then Me.DsSituacao = CStr(resultadoLeitura("Ds_Situacao")) Else Me.DsSituacao = String.Empty
                If Not resultadoLeitura("Nm_TipoCaixa") Is DBNull.Value Then Me.NmTipoCaixa = CStr(resultadoLeitura("Nm_TipoCaixa")) Else Me.NmTipoCaixa = String.Empty
                If Not resultadoLeitura("Ic_UniaoDeCaixa") Is DBNull.Value Then Me.IcUniaoDeCaixa = CBool(resultadoLeitura("Ic_UniaoDeCaixa")) Else Me.IcUniaoDeCaixa = False
                If Not resultadoLeitura("Ds_Caixa") Is DBNull.Value Then Me.DsCaixa = CStr(resultadoLeitura("Ds_Caixa")) Else Me.DsCaixa = String.Empty
                If Not resultadoLeitura("Vl_TotalEntrega") Is DBNull.Value Then Me.VlTotalEntrega = CDec(resultadoLeitura("Vl_TotalEntrega")) Else Me.VlTotalEntrega = 0
                If Not resultadoLeitura("Cd_FolhaDePagamento") Is DBNull.Value Then Me.CdFolhaDePagamento = CInt(resultadoLeitura("Cd_FolhaDePagamento")) Else Me.CdFolhaDePagamento = 0

                If Not resultadoLeitura("No_CheckSum") Is DBNull.Value Then NoCheckSum = CInt(resultadoLeitura("No_CheckSum")) Else NoCheckSum = 0
            End If

            ' Clears the flag raised by the setters while loading, also when no row matched.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            If resultadoLeitura IsNot Nothing Then
                resultadoLeitura.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Obtem o ultimo caixa independentemente se está aberto, foi fechado ou foi conferido
    ''' </summary>
    ''' <param name="BDados">Conexão com o banco de dados</param>
    ''' <remarks>Se CdFuncionario e CdPessoaUsuaria não forem informados lança uma exceção</remarks>
    Friend Function _obterUltimoCaixa(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdFuncionarioAbasteceu As Integer, ByRef DtAbastecimento As DateTime) As Integer

        ' The guard uses this object's CdFuncionario together with the CdPessoaUsuaria argument
        ' and throws only when both are 0. The query itself receives the dispensing employee and
        ' date arguments.
        If CdFuncionario = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta do ultimo Caixa, não foi informado o código para pesquisa")
        End If

        Dim dal As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Return dal._obterUltimoCaixa(BDados, CdPessoaUsuaria, CdFuncionarioAbasteceu, DtAbastecimento)
    End Function

    Friend Function _verificaSeCaixaEstaAberto(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdCaixa As Integer) As Integer

        ' Throws only when both arguments are 0; the integer result is whatever the DAL returns.
        If CdCaixa = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta do ultimo Caixa, não foi informado o código para pesquisa")
        End If

        Dim dal As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Return dal._verificaSeCaixaEstaAberto(BDados, CdPessoaUsuaria, CdCaixa)
    End Function

    Friend Sub _calcularCaixa()

        Dim caixaDal As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL

        Dim TotalRecebidoPorCaixaVO As New TotalRecebidoPorCaixaVO

        ' Totals are computed in the database in three ordered DAL steps: received totals, then
        ' debit and credit sums, then the difference. They are read back only after all three, so
        ' the object reflects every step. The VO created above is replaced by that read.
        caixaDal._atualizarTotalRecebidoPorCaixa(BDados, CdPessoaUsuaria, CdCaixa)

        caixaDal._atualizaSomaDebitosECreditos(BDados, CdPessoaUsuaria, CdCaixa)

        caixaDal._calcularDiferenca(BDados, CdPessoaUsuaria, CdCaixa)

        TotalRecebidoPorCaixaVO = _obterTotalRecebidoPorCaixa(CdPessoaUsuaria, CdCaixa)

        _preencheTotalCaixa(TotalRecebidoPorCaixaVO)

    End Sub

    ''' <summary>
    ''' Each total is formatted with two decimals and group separators and converted back to Decimal
    ''' by implicit conversion under the current culture, which rounds to two places. Assigning
    ''' VlRecebimentos and VlTotCreditos refreshes the net values. VlTotCreditos and VlDiferenca
    ''' come from the database rather than from the local sum helpers.
    ''' </summary>
    Private Sub _preencheTotalCaixa(TotalRecebidoPorCaixaVO As TotalRecebidoPorCaixaVO)
        VlTotProdutosVend = Format(TotalRecebidoPorCaixaVO.VlTotProdutosVend, "###,###,##0.00")
        VlTotServicos = Format(TotalRecebidoPorCaixaVO.VlTotServicos, "###,###,##0.00")
        VlTotCombustiveisVend = Format(TotalRecebidoPorCaixaVO.VlTotCombustiveisVend, "###,###,##0.00")
        VlDescontoCF = Format(TotalRecebidoPorCaixaVO.VlDescontoCF, "###,###,##0.00")
        VlTotContasRec = Format(TotalRecebidoPorCaixaVO.VlTotContasRec, "###,###,##0.00")
        VlAbastecimentosPendentes = Format(TotalRecebidoPorCaixaVO.VlAbastecimentosPendentes, "###,###,##0.00")
        VlSuprimento = Format(TotalRecebidoPorCaixaVO.VlSuprimento, "###,###,##0.00")
        VlOutrosDebitos = Format(TotalRecebidoPorCaixaVO.VlOutrosDebitos, "###,###,##0.00")
        VlTotDebitos = Format(TotalRecebidoPorCaixaVO.VlTotDebitos, "###,###,##0.00")
        VlRecebimentos = Format(TotalRecebidoPorCaixaVO.VlRecebimentos, "###,###,##0.00")
        VlVendaCredito = Format(TotalRecebidoPorCaixaVO.VlVendaCredito, "###,###,##0.00")
        VlVales = Format(TotalRecebidoPorCaixaVO.VlVales, "###,###,##0.00")
        VlOutrosCreditos = Format(TotalRecebidoPorCaixaVO.VlOutrosCreditos, "###,###,##0.00")
        VlTotCreditos = Format(TotalRecebidoPorCaixaVO.VlTotCreditos, "###,###,##0.00")
        VlDiferenca = Format(TotalRecebidoPorCaixaVO.VlDiferenca, "###,###,##0.00")

    End Sub

    Friend Function _obterTotalRecebidoPorCaixa(CdPessoaUsuaria As Integer, CdCaixa As Integer) As TotalRecebidoPorCaixaVO

        Dim caixaDal As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim leitor As DbDataReader = Nothing
        Dim TotalRecebidoPorCaixaVO As New TotalRecebidoPorCaixaVO
        Try
            leitor = caixaDal._obterTotalRecebidoPorCaixa(BDados, CdPessoaUsuaria, CdCaixa)

            ' Reads a single row. With no row, the returned VO keeps its default values and the
            ' caller sees zeros.
            If leitor.Read Then
                With TotalRecebidoPorCaixaVO
                    If Not leitor("Vl_TotServicos") Is DBNull.Value Then .VlTotServicos = CDec(leitor("Vl_TotServicos")) Else .VlTotServicos = 0
                    If Not leitor("Vl_TotCombustiveisVend") Is DBNull.Value Then .VlTotCombustiveisVend = CDec(leitor("Vl_TotCombustiveisVend")) Else .VlTotCombustiveisVend = 0
                    If Not leitor("Vl_TotProdutosVend") Is DBNull.Value Then .VlTotProdutosVend = CDec(leitor("Vl_TotProdutosVend")) Else .VlTotProdutosVend = 0
                    If Not leitor("Vl_Suprimento") Is DBNull.Value Then .VlSuprimento = CDec(leitor("Vl_Suprimento")) Else .VlSuprimento = 0
                    If Not leitor("Vl_DescontoCF") Is DBNull.Value Then .VlDescontoCF = CDec(leitor("Vl_DescontoCF")) Else .VlDescontoCF = 0
                    If Not leitor("Vl_TotContasRec") Is DBNull.Value Then .VlTotContasRec = CDec(leitor("Vl_TotContasRec")) Else .VlTotContasRec = 0
                    If Not leitor("Vl_Recebimentos") Is DBNull.Value Then .VlRecebimentos = CDec(leitor("Vl_Recebimentos")) Else .VlRecebimentos = 0
                    If Not leitor("Vl_Vales") Is DBNull.Value Then .VlVales = CDec(leitor("Vl_Vales")) Else .VlVales = 0
                    If Not leitor("Vl_VendaCredito") Is DBNull.Value Then .VlVendaCredito = CDec(leitor("Vl_VendaCredito")) Else .VlVendaCredito = 0
                    If Not leitor("Vl_AbastecimentosPendentes") Is DBNull.Value Then .VlAbastecimentosPendentes = CDec(leitor("Vl_AbastecimentosPendentes")) Else .VlAbastecimentosPendentes = 0
                    If Not leitor("Vl_OutrosDebitos") Is DBNull.Value Then .VlOutrosDebitos = CDec(leitor("Vl_OutrosDebitos")) Else .VlOutrosDebitos = 0
                    If Not leitor("Vl_OutrosCreditos") Is DBNull.Value Then .VlOutrosCreditos = CDec(leitor("Vl_OutrosCreditos")) Else .VlOutrosCreditos = 0
                    If Not leitor("Vl_TotDebitos") Is DBNull.Value Then .VlTotDebitos = CDec(leitor("Vl_TotDebitos")) Else .VlTotDebitos = 0
                    If Not leitor("Vl_TotCreditos") Is DBNull.Value Then .VlTotCreditos = CDec(leitor("Vl_TotCreditos")) Else .VlTotCreditos = 0
                    If Not leitor("Vl_Diferenca") Is DBNull.Value Then .VlDiferenca = CDec(leitor("Vl_Diferenca")) Else .VlDiferenca = 0
                    If Not leitor("Vl_TotalEntrega") Is DBNull.Value Then .VlTotalEntrega = CDec(leitor("Vl_TotalEntrega")) Else .VlTotalEntrega = 0
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If leitor IsNot Nothing Then
                leitor.Close()
            End If
        End Try
        Return TotalRecebidoPorCaixaVO
    End Function

    Friend Sub _verificarConsistenciaDeTotalizacaoEAjustaRecebimentoNaoVinculado(CdPessoaUsuaria As Integer, CdCaixa As Integer, NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer)
        Dim CaixaDal As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim resultado As String = String.Empty
        Dim i As Integer
        ' The DAL adjustment of receipts not linked to an exit note runs first and is not undone
        ' when a check below throws.
        CaixaDal._ajustarRecebimentoNaoVinculadoNotaSaida(BDados, CdPessoaUsuaria, CdCaixa)

        ' Totalization is checked only from situation 3 upward, using Me.CdSituacao, while the
        ' identifiers come from the arguments. Messages are numbered and joined with commas, e.g.
        ' "01) ...,02) ..." when both checks fail.
        If Me.CdSituacao >= 3 Then

            If _existeErroNaTotalizacaoDoCaixa(CdPessoaUsuaria, CdCaixa, NoModoCalculoDinheiroNoCaixaVendasRecebimentos) Then
                If resultado <> "" Then resultado = resultado & ","
                i = i + 1
                resultado = resultado + Format(i, "00") & ") " & "Existe erro na totalização, e necessário alterar o caixa para corrigir"
            End If

        End If

        If _existeRecebimentoSemCupomOuNotaSaida(CdPessoaUsuaria, CdCaixa) Then
            If resultado <> "" Then resultado = resultado & ","
            i = i + 1
            resultado = resultado + Format(i, "00") & ") " & "Existe recebimento sem cupom fiscal Ou sem Nota de Saida, e necessário alterar a situação para aberto, salvar e na sequencia alterar novamente para fechado ou conferido"
        End If

        If resultado <> String.Empty Then
            ' Both findings travel in one plain Exception whose message is the combined numbered
            ' text.
            Throw New Exception(resultado)
        End If


    End Sub


    ''' <summary>
    ''' Each returned row becomes a new CaixaBO used only as a carrier for dispensing code, value,
    ''' printer, receipt number and issue date. A Nothing reader yields an empty list.
    ''' </summary>
    Friend Function _AbastecimentoBaixadoComCupomOuItemCancelado(ByRef CdPessoaUsuaria As Integer, ByRef CdCaixa As Integer) As List(Of CaixaBO)
        Dim dal As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim leitor As DbDataReader = Nothing
        Dim ListaDeCaixasBO As New List(Of CaixaBO)

        Try
            leitor = dal._abastecimentoBaixadoComCupomOuItemCancelado(BDados, CdPessoaUsuaria, CdCaixa)
            If leitor IsNot Nothing Then
                While leitor.Read
                    Dim caixaBO = New CaixaBO(BDados)
                    With caixaBO
                        If Not leitor("Cd_Abastecimento") Is DBNull.Value Then .CdAbastecimento = CInt(leitor("Cd_Abastecimento")) Else .CdAbastecimento = 0
                        If Not leitor("Vl_Total") Is DBNull.Value Then .VlTotal = CDec(leitor("Vl_Total")) Else .VlTotal = 0
                        If Not leitor("No_Impressora") Is DBNull.Value Then .NoImpressora = CInt(leitor("No_Impressora")) Else .NoImpressora = 0
                        If Not leitor("No_CupomFiscal") Is DBNull.Value Then .NoCupomFiscal = CInt(leitor("No_CupomFiscal")) Else .NoCupomFiscal = 0
                        If Not leitor("Dt_Emissao") Is DBNull.Value Then .DtEmissao = CDate(leitor("Dt_Emissao")) Else .DtEmissao = Nothing
                    End With
                    ListaDeCaixasBO.Add(caixaBO)
                End While
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If leitor IsNot Nothing Then
                leitor.Close()
            End If
        End Try
        Return ListaDeCaixasBO
    End Function

    ''' <summary>
    ''' Same carrier approach, adding the nozzle code. The rows describe dispensings billed on a
    ''' receipt without a record.
    ''' </summary>
    Friend Function _abastecimentoNaoRemascenteBaixadoEmCupomSemCaixa(ByRef CdPessoaUsuaria As Integer, ByRef CdCaixa As Integer) As List(Of CaixaBO)
        Dim dal As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim leitor As DbDataReader = Nothing
        Dim ListaDeCaixasBO As New List(Of CaixaBO)

        Try
            leitor = dal._abastecimentoNaoRemascenteBaixadoEmCupomSemCaixa(BDados, CdPessoaUsuaria, CdCaixa)

            While leitor.Read
                Dim caixaBO = New CaixaBO(BDados)
                With caixaBO
                    If Not leitor("Cd_Abastecimento") Is DBNull.Value Then .CdAbastecimento = CInt(leitor("Cd_Abastecimento")) Else .CdAbastecimento = 0
                    If Not leitor("Cd_Bico") Is DBNull.Value Then .CdBico = CInt(leitor("Cd_Bico")) Else .CdBico = 0
                    If Not leitor("Vl_Total") Is DBNull.Value Then .VlTotal = CDec(leitor("Vl_Total")) Else .VlTotal = 0
                    If Not leitor("No_Impressora") Is DBNull.Value Then .NoImpressora = CInt(leitor("No_Impressora")) Else .NoImpressora = 0
                    If Not leitor("No_CupomFiscal") Is DBNull.Value Then .NoCupomFiscal = CInt(leitor("No_CupomFiscal")) Else .NoCupomFiscal = 0
                    If Not leitor("Dt_Emissao") Is DBNull.Value Then .DtEmissao = CDate(leitor("Dt_Emissao")) Else .DtEmissao = Nothing
                End With
                ListaDeCaixasBO.Add(caixaBO)
            End While


        Catch ex As Exception
            Throw ex
        Finally
            If leitor IsNot Nothing Then
                leitor.Close()
            End If
        End Try
        Return ListaDeCaixasBO
    End Function
    ''' <summary>
    ''' Builds the message: a header when the list has rows, then one line per dispensing separated
    ''' by vbCr. Receipt numbers are padded to six digits with a group separator and dates shown as
    ''' dd/MM/yyyy. An empty list returns an empty string, which _validar reads as no error.
    ''' </summary>
    Friend Function _verificarAbastecimentoBaixadoComCupomOuItemCancelado(CdPessoaUsuaria As Integer, CdCaixa As Integer) As String
        Dim resultado As String = String.Empty
        Dim ListaDeCaixaBO As New List(Of CaixaBO)
        ListaDeCaixaBO = _AbastecimentoBaixadoComCupomOuItemCancelado(CdPessoaUsuaria, CdCaixa)

        If ListaDeCaixaBO.Count > 0 Then
            resultado = "Encontrado abastecimento baixado com cupom fiscal cancelado:"
        End If

        For Each e In ListaDeCaixaBO
            If resultado <> "" Then resultado = resultado & vbCr
            resultado = resultado + "Abast.:" & e.CdAbastecimento & ", cupom:" & Format(e.NoCupomFiscal, "000,000") & ", emitido em:" & Format(e.DtEmissao, "dd/MM/yyyy") & ", ECF:" & Format(e.NoImpressora, "###,###") & ", valor:" & Format(e.VlTotal, "###,###,##0.00")
        Next

        Return resultado
    End Function

    ''' <summary>
    ''' Same line format as the cancelled-receipt message, with its own header; an empty result
    ''' means no such dispensing.
    ''' </summary>
    Friend Function _existeAbastecimentoNaoRemascenteBaixadoEmCupomSemCaixa(CdPessoaUsuaria As Integer, CdCaixa As Integer) As String
        Dim resultado As String = String.Empty
        Dim ListadeCaixaBO As New List(Of CaixaBO)
        ListadeCaixaBO = _abastecimentoNaoRemascenteBaixadoEmCupomSemCaixa(CdPessoaUsuaria, CdCaixa)

        If ListadeCaixaBO.Count > 0 Then
            resultado = "Encontrado abastecimento baixado com cupom fiscal sem caixa:"
        End If

        For Each e In ListadeCaixaBO
            If resultado <> "" Then resultado = resultado & vbCr
            resultado = resultado + "Abast.:" & e.CdAbastecimento & ", cupom:" & Format(e.NoCupomFiscal, "000,000") & ", emitido em:" & Format(e.DtEmissao, "dd/MM/yyyy") & ", ECF:" & Format(e.NoImpressora, "###,###") & ", valor:" & Format(e.VlTotal, "###,###,##0.00")
        Next
        Return resultado
    End Function

    ''' <summary>
    ''' Each row carries a pair of columns, with and without the 2 suffix, for every total.
    ''' _existeErroNaTotalizacaoDoCaixa uses only the number of rows.
    ''' </summary>
    Friend Function _erroTotalizacaoDoCaixa(CdPessoaUsuaria As Integer, CdCaixa As Integer, NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer) As List(Of TotalizacaoCaixaVO)
        Dim dal As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim leitor As DbDataReader = Nothing
        Dim ListadeTotalizacao As New List(Of TotalizacaoCaixaVO)

        Try
            leitor = dal._erroTotalizacaoDoCaixa(BDados, CdPessoaUsuaria, CdCaixa, NoModoCalculoDinheiroNoCaixaVendasRecebimentos)

            While leitor.Read
                Dim TotalizacaoCaixaVO = New TotalizacaoCaixaVO
                With TotalizacaoCaixaVO
                    If Not leitor("Vl_TotServicos") Is DBNull.Value Then .VlTotServicos = CDec(leitor("Vl_TotServicos")) Else .VlTotServicos = 0
                    If Not leitor("Vl_TotServicos2") Is DBNull.Value Then .VlTotServicos2 = CDec(leitor("Vl_TotServicos2")) Else .VlTotServicos2 = 0
                    If Not leitor("Vl_TotCombustiveisVend") Is DBNull.Value Then .VlTotCombustiveisVend = CDec(leitor("Vl_TotCombustiveisVend")) Else .VlTotCombustiveisVend = 0
                    If Not leitor("Vl_TotCombustiveisVend2") Is DBNull.Value Then .VlTotCombustiveisVend2 = CDec(leitor("Vl_TotCombustiveisVend2")) Else .VlTotCombustiveisVend2 = 0
                    If Not leitor("Vl_TotProdutosVend") Is DBNull.Value Then .VlTotProdutosVend = CDec(leitor("Vl_TotProdutosVend")) Else .VlTotProdutosVend = 0
                    If Not leitor("Vl_TotProdutosVend2") Is DBNull.Value Then .VlTotProdutosVend2 = CDec(leitor("Vl_TotProdutosVend2")) Else .VlTotProdutosVend2 = 0
                    If Not leitor("Vl_TotContasRec") Is DBNull.Value Then .VlTotContasRec = CDec(leitor("Vl_TotContasRec")) Else .VlTotContasRec = 0
                    If Not leitor("Vl_TotContasRec2") Is DBNull.Value Then .VlTotContasRec2 = CDec(leitor("Vl_TotContasRec2")) Else .VlTotContasRec2 = 0
                    If Not leitor("Vl_Recebimentos") Is DBNull.Value Then .VlRecebimentos = CDec(leitor("Vl_Recebimentos")) Else .VlRecebimentos = 0
                    If Not leitor("Vl_Recebimentos2") Is DBNull.Value Then .VlRecebimentos2 = CDec(leitor("Vl_Recebimentos2")) Else .VlRecebimentos2 = 0
                    If Not leitor("Vl_Vales") Is DBNull.Value Then .VlVales = CDec(leitor("Vl_Vales")) Else .VlVales = 0
                    If Not leitor("Vl_Vales2") Is DBNull.Value Then .VlVales2 = CDec(leitor("Vl_Vales2")) Else .VlVales2 = 0
                    If Not leitor("Vl_VendaCredito") Is DBNull.Value Then .VlVendaCredito = CDec(leitor("Vl_VendaCredito")) Else .VlVendaCredito = 0
                    If Not leitor("Vl_VendaCredito2") Is DBNull.Value Then .VlVendaCredito2 = CDec(leitor("Vl_VendaCredito2")) Else .VlVendaCredito2 = 0
                    If Not leitor("Vl_AbastecimentosPendentes") Is DBNull.Value Then .VlAbastecimentosPendentes = CDec(leitor("Vl_AbastecimentosPendentes")) Else .VlAbastecimentosPendentes = 0
                    If Not leitor("Vl_AbastecimentosPendentes2") Is DBNull.Value Then .VlAbastecimentosPendentes2 = CDec(leitor("Vl_AbastecimentosPendentes2")) Else .VlAbastecimentosPendentes2 = 0
                    If Not leitor("Vl_OutrosDebitos") Is DBNull.Value Then .VlOutrosDebitos = CDec(leitor("Vl_OutrosDebitos")) Else .VlOutrosDebitos = 0
                    If Not leitor("Vl_OutrosDebitos2") Is DBNull.Value Then .VlOutrosDebitos2 = CDec(leitor("Vl_OutrosDebitos2")) Else .VlOutrosDebitos2 = 0
                    If Not leitor("Vl_OutrosCreditos") Is DBNull.Value Then .VlOutrosCreditos = CDec(leitor("Vl_OutrosCreditos")) Else .VlOutrosCreditos = 0
                    If Not leitor("Vl_OutrosCreditos2") Is DBNull.Value Then .VlOutrosCreditos2 = CDec(leitor("Vl_OutrosCreditos2")) Else .VlOutrosCreditos2 = 0
                    If Not leitor("Vl_Suprimento") Is DBNull.Value Then .VlSuprimento = CDec(leitor("Vl_Suprimento")) Else .VlSuprimento = 0
                    If Not leitor("Vl_Suprimento2") Is DBNull.Value Then .VlSuprimento2 = CDec(leitor("Vl_Suprimento2")) Else .VlSuprimento2 = 0
                End With
                ListadeTotalizacao.Add(TotalizacaoCaixaVO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            If leitor IsNot Nothing Then
                leitor.Close()
            End If
        End Try
        Return ListadeTotalizacao

    End Function

    ''' <summary>
    ''' Appends to the caller's DsResultado one block per inconsistency: the divergence text, then
    ''' the nonzero details separated by commas. Returns True when at least one row exists and False
    ''' for an empty list.
    ''' </summary>
    Friend Function _verificarInconsistenciaVendaTEFNoFechamentoCaixa(CdPessoaUsuaria As Integer, CdCaixa As Integer, ByRef DsResultado As String) As Boolean
        Dim listaInconsistencia As New List(Of InconsistenciaVendaTEFNoFechamentoCaixaVO)
        Dim Resultado As Boolean
        Dim complemento As String = String.Empty

        listaInconsistencia = _inconsistenciaVendaTEFNoFechamentoCaixa(CdPessoaUsuaria, CdCaixa)

        For Each e In listaInconsistencia
            ' At this point complemento still holds the previous row's details. Two blank lines
            ' therefore separate blocks only when the previous block had details, and the first
            ' block never gets them.
            If complemento = String.Empty Then
                DsResultado = DsResultado + e.DsDivergencia + vbNewLine
            Else
                DsResultado = DsResultado + vbNewLine + vbNewLine + e.DsDivergencia + vbNewLine
            End If
            complemento = String.Empty

            ' Zero values count as absent and are left out. Example: dispensing 321 of 50.00 with
            ' transaction 0 appends "abastecimento:321, valor abastecimento:" followed by 50.00 in
            ' the culture's format.
            If e.CdAbastecimento <> 0 Then
                If complemento <> "" Then complemento = complemento & ", "
                complemento = complemento & "abastecimento:" & e.CdAbastecimento
            End If

            If e.VlAbastecimento <> 0 Then
                If complemento <> "" Then complemento = complemento & ", "
                complemento = complemento & "valor abastecimento:" & Format(e.VlAbastecimento, "###,###,##0.00")
            End If

            If e.NoTransacaoTEF <> 0 Then
                If complemento <> "" Then complemento = complemento & ", "
                complemento = complemento + "transação:" & e.NoTransacaoTEF
            End If

            If e.VlTransacao <> 0 Then
                If complemento <> "" Then complemento = complemento & ", "
                complemento = complemento + "valor transacao:" & Format(e.VlTransacao, "###,###,##0.00")
            End If

            If e.NoRecebimento <> 0 Then
                If complemento <> "" Then complemento = complemento & ", "
                complemento = complemento + "recebimento:" & e.NoRecebimento
            End If

            If e.VlRecebimento <> 0 Then
                If complemento <> "" Then complemento = complemento & ", "
                complemento = complemento + "valor recebimento:" & Format(e.VlRecebimento, "###,###,##0.00")
            End If

            DsResultado = DsResultado + complemento
            Resultado = True
        Next
        Return Resultado
    End Function

    ''' <summary>
    ''' Reads every column into a VO, including printer, receipt and person fields that the message
    ''' builder does not use.
    ''' </summary>
    Friend Function _inconsistenciaVendaTEFNoFechamentoCaixa(CdPessoaUsuaria As Integer, CdCaixa As Integer) As List(Of InconsistenciaVendaTEFNoFechamentoCaixaVO)
        Dim dal As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim leitor As DbDataReader = Nothing
        Dim ListaDeInconsistencia As New List(Of InconsistenciaVendaTEFNoFechamentoCaixaVO)

        Try
            leitor = dal._inconsistenciaVendaTEFNoFechamentoCaixa(BDados, CdPessoaUsuaria, CdCaixa)

            While leitor.Read
                Dim InconsistenciaVendaTEFNoFechamentoCaixaVO = New InconsistenciaVendaTEFNoFechamentoCaixaVO
                With InconsistenciaVendaTEFNoFechamentoCaixaVO
                    If Not leitor("Ds_Divergencia") Is DBNull.Value Then .DsDivergencia = CStr(leitor("Ds_Divergencia")) Else .DsDivergencia = String.Empty
                    If Not leitor("Nm_Pessoa") Is DBNull.Value Then .NmPessoa = CStr(leitor("Nm_Pessoa")) Else .NmPessoa = String.Empty
                    If Not leitor("Dt_Abertura") Is DBNull.Value Then .DtAbertura = CDate(leitor("Dt_Abertura")) Else .DtAbertura = Nothing
                    If Not leitor("No_Sequencial") Is DBNull.Value Then .NoSequencial = CInt(leitor("No_Sequencial")) Else .NoSequencial = 0
                    If Not leitor("Cd_Abastecimento") Is DBNull.Value Then .CdAbastecimento = CInt(leitor("Cd_Abastecimento")) Else .CdAbastecimento = 0
                    If Not leitor("Vl_Abastecimento") Is DBNull.Value Then .VlAbastecimento = CDec(leitor("Vl_Abastecimento")) Else .VlAbastecimento = 0
                    If Not leitor("No_TransacaoTEF") Is DBNull.Value Then .NoTransacaoTEF = CInt(leitor("No_TransacaoTEF")) Else .NoTransacaoTEF = 0
                    If Not leitor("Vl_Transacao") Is DBNull.Value Then .VlTransacao = CDec(leitor("Vl_Transacao")) Else .VlTransacao = 0
                    If Not leitor("No_Recebimento") Is DBNull.Value Then .NoRecebimento = CInt(leitor("No_Recebimento")) Else .NoRecebimento = 0
                    If Not leitor("Vl_Recebimento") Is DBNull.Value Then .VlRecebimento = CDec(leitor("Vl_Recebimento")) Else .VlRecebimento = 0
                    If Not leitor("No_Impressora") Is DBNull.Value Then .NoImpressora = CInt(leitor("No_Impressora")) Else .NoImpressora = 0
                    If Not leitor("No_CupomFiscal") Is DBNull.Value Then .NoCupomFiscal = CInt(leitor("No_CupomFiscal")) Else .NoCupomFiscal = 0
                    If Not leitor("Dt_Emissao") Is DBNull.Value Then .DtEmissao = CDate(leitor("Dt_Emissao")) Else .DtEmissao = Nothing
                    If Not leitor("Vl_RecebimentoCupom") Is DBNull.Value Then .VlRecebimentoCupom = CDec(leitor("Vl_RecebimentoCupom")) Else .VlRecebimentoCupom = 0

                End With
                ListaDeInconsistencia.Add(InconsistenciaVendaTEFNoFechamentoCaixaVO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            If leitor IsNot Nothing Then
                leitor.Close()
            End If
        End Try
        Return ListaDeInconsistencia
    End Function

    ''' <summary>
    ''' Only CdPessoaUsuaria and the receipt number are read; the caller counts the rows.
    ''' </summary>
    Friend Function _ConsultarRecebimentoSemCupomOuNotaSaida(CdPessoaUsuaria As Integer, CdCaixa As Integer) As List(Of RecebimentoCaixaVO)
        Dim dal As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim leitor As DbDataReader = Nothing
        Dim ListaDeRecebimento As New List(Of RecebimentoCaixaVO)

        Try
            leitor = dal._existeRecebimentoSemCupomOuNotaSaida(BDados, CdPessoaUsuaria, CdCaixa)

            While leitor.Read
                Dim RecebimentoCaixaVO = New RecebimentoCaixaVO
                With RecebimentoCaixaVO
                    If Not leitor("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(leitor("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    If Not leitor("No_Recebimento") Is DBNull.Value Then .NoRecebimento = CInt(leitor("No_Recebimento")) Else .NoRecebimento = 0
                End With
                ListaDeRecebimento.Add(RecebimentoCaixaVO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            If leitor IsNot Nothing Then
                leitor.Close()
            End If
        End Try
        Return ListaDeRecebimento
    End Function

    ''' <summary>
    ''' Valida se na inclusão existe caixa com a mesma data de abertura ou se ja existe caixa com sequencial superior , retornando o ultimo sequencial, bem como se existe caixa aberto data de abertura
    ''' </summary>
    ''' <returns>retorna uma string , o primeiro valor numero do ultimo sequencial, o segundo numero 0 se não existe caixa aberto com a data informada, maior que 0 se existir caixa aberto com a data informada</returns>
    Friend Function _validarInclusaoDeCaixa(ByRef CdPessoaUsuaria As Integer, ByRef CdFuncionario As Integer, DtAbertura As DateTime) As String
        ' Each row overwrites the first number but appends the open count, so the text reflects
        ' the last row read. Example: a row with 7 and 0 gives "7,0". A NULL open count gives "7"
        ' alone, and _validar then skips the open-record test. No rows give an empty string.
        Dim daoCaixa As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim resultadoLeitura As DbDataReader = Nothing
        Dim resultadoSequencial As String = String.Empty

        Try
            resultadoLeitura = daoCaixa._validarInclusaoDeCaixa(BDados, CdPessoaUsuaria, CdFuncionario, DtAbertura)
            If Not resultadoLeitura Is Nothing Then
                While resultadoLeitura.Read()
                    If Not resultadoLeitura("No_UltimoSequencial") Is DBNull.Value Then
                        resultadoSequencial = resultadoLeitura("No_UltimoSequencial").ToString
                    End If
                    If Not resultadoLeitura("No_UltimoSequencialAberto") Is DBNull.Value Then
                        resultadoSequencial += "," + resultadoLeitura("No_UltimoSequencialAberto").ToString
                    End If
                End While
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If resultadoLeitura IsNot Nothing Then
                resultadoLeitura.Close()
            End If
        End Try
        Return resultadoSequencial
    End Function

    Friend Function _validacaoCaixa(CdPessoaUsuaria As Integer, CdCaixa As Integer) As String
        Dim CaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        Dim resultadoLeitura As DbDataReader = Nothing
        Dim resultado As String = String.Empty

        Try
            resultadoLeitura = CaixaDAL._validacaoCaixa(BDados, CdPessoaUsuaria, CdCaixa)

            If Not resultadoLeitura Is Nothing Then
                While resultadoLeitura.Read

                    ' Each divergence is prefixed with a comma, e.g. ",A,B" for two rows, and the
                    ' leading comma is kept in the validation message.
                    If Not resultadoLeitura("Ds_Divergencia") Is DBNull.Value Then resultado += "," + resultadoLeitura("Ds_Divergencia").ToString
                End While
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If resultadoLeitura IsNot Nothing Then
                resultadoLeitura.Close()
            End If
        End Try
        Return resultado
    End Function


    Friend Function _obterDateDoUltimoCaixa(CdPessoaUsuaria As Integer) As DateTime
        Dim CaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL

        ' Unlike ObterDataDoUltimoCaixa, this uses the connection as it is, without opening or
        ' closing it.
        Return CaixaDAL._obterDataDoUltimoCaixa(BDados, CdPessoaUsuaria)
    End Function

    Friend Function _existe() As Boolean
        Dim CaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL

        ' Checks by the composite key, the same test _salvar uses when the edit mode is neither
        ' Incluindo nor Alterando.
        Return CaixaDAL._existe(BDados, CdFuncionario, CdPessoaUsuaria, DtAbertura, NoSequencial)
    End Function

    Friend Sub _UnirCaixasAEsseCaixa(DsCaixa As String)
        Dim CaixaDal As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        ' Passes the DsCaixa argument, not the property, together with this record's
        ' CdPessoaUsuaria and CdCaixa.
        CaixaDal._UnirCaixasAEsseCaixa(BDados, CdPessoaUsuaria, CdCaixa, DsCaixa)
    End Sub

    Friend Sub _desfazerUniaoDesseCaixa()
        Dim CaixaDal As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL
        ' Uses only CdPessoaUsuaria and CdCaixa, so the object needs those two set and nothing
        ' else loaded.
        CaixaDal._desfazerUniaoDesseCaixa(BDados, CdPessoaUsuaria, CdCaixa)
    End Sub
End Class
