' Holds one user's permission indicators as String properties, plus one Integer day limit, each
' backed by a private field. Each setter stores a new value only when it differs from the stored
' one, and then raises the shared _icFoiAtualizado flag that FoiAtualizado reports. Limpar clears
' a much wider set of backing fields, including codes, names and the stored password value, by
' writing them directly to empty, zero or False. Because it skips the setters, Limpar leaves both
' the change flag and the database link as they were. DefinirBDados stores a BancoDeDados
' reference, and BDados hands that same reference back unchanged.
Imports BriviLio.Valor.Controlador

Partial Public Class UsuarioBO

    ''' <summary>
    ''' Every property in this part follows one pattern. The setter stores the value and raises
    ''' _icFoiAtualizado only when the new value differs from the stored one. That flag is shared by
    ''' all properties, so it records that something changed, not which one.
    ''' </summary>
    Public Property IcEventoFolhaPagamentoA As String
        Get
            ' After Limpar this returns String.Empty, which is not Nothing. A caller testing the
            ' result with Is Nothing can therefore get a different answer from one testing with =
            ' "", since VB's = treats Nothing and an empty string alike.
            Return _icEventoFolhaPagamentoA
        End Get
        Set(value As String)
            ' VB's <> on String treats Nothing and an empty string as equal, so moving between
            ' those two is not counted as a change and the old value stays in the field. The
            ' comparison also follows the file's Option Compare setting, which decides whether a
            ' change in letter case counts.
            If _icEventoFolhaPagamentoA <> value Then
                ' Strings in .NET are immutable. Once the reference is stored here, nothing the
                ' caller later does to its own variable, including reassigning it, changes this
                ' field.
                _icEventoFolhaPagamentoA = value
                ' The flag is only ever raised here, never lowered. Setting a property back to its
                ' earlier value still leaves FoiAtualizado returning True.
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcEventoFolhaPagamentoC As String
        Get
            ' VB identifiers are case-insensitive, so _IcEventoFolhaPagamentoC is the same field
            ' that Limpar resets as _IcEventoFolhaPagamentoC.
            Return _IcEventoFolhaPagamentoC
        End Get
        Set(value As String)
            ' Worked example under VB's default Option Compare Binary: with "X" stored, assigning
            ' "x" compares unequal, so "x" is stored and the flag goes True. Under Option Compare
            ' Text the same assignment compares equal, and "X" is kept.
            If _IcEventoFolhaPagamentoC <> value Then
                _IcEventoFolhaPagamentoC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcEventoFolhaPagamentoE As String
        Get
            Return _icEventoFolhaPagamentoE
        End Get
        Set(value As String)
            ' Assigning the same new value a second time finds it equal to what was just stored
            ' and does nothing further. A run of repeated assignments therefore changes the field
            ' once at most.
            If _icEventoFolhaPagamentoE <> value Then
                _icEventoFolhaPagamentoE = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcEventoFolhaPagamentoI As String
        Get
            Return _icEventoFolhaPagamentoI
        End Get
        Set(value As String)
            If _icEventoFolhaPagamentoI <> value Then
                _icEventoFolhaPagamentoI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This setting has no letter variants, so one field holds the whole value. The setter accepts
    ''' any string and does not check it against a list of allowed codes.
    ''' </summary>
    Public Property IcExportacaoArquivoFiscal As String
        Get
            Return _icExportacaoArquivoFiscal
        End Get
        Set(value As String)
            If _icExportacaoArquivoFiscal <> value Then
                _icExportacaoArquivoFiscal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcFolhaPagamentoA As String
        Get
            Return _icFolhaPagamentoA
        End Get
        Set(value As String)
            If _icFolhaPagamentoA <> value Then
                _icFolhaPagamentoA = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcFolhaPagamentoC As String
        Get
            Return _icFolhaPagamentoC
        End Get
        Set(value As String)
            If _icFolhaPagamentoC <> value Then
                _icFolhaPagamentoC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcFolhaPagamentoE As String
        Get
            Return _icFolhaPagamentoE
        End Get
        Set(value As String)
            If _icFolhaPagamentoE <> value Then
                _icFolhaPagamentoE = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcFolhaPagamentoI As String
        Get
            Return _icFolhaPagamentoI
        End Get
        Set(value As String)
            If _icFolhaPagamentoI <> value Then
                _icFolhaPagamentoI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcGradeComissaoA As String
        Get
            Return _icGradeComissaoA
        End Get
        Set(value As String)
            If _icGradeComissaoA <> value Then
                _icGradeComissaoA = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcGradeComissaoC As String
        Get
            Return _icGradeComissaoC
        End Get
        Set(value As String)
            If _icGradeComissaoC <> value Then
                _icGradeComissaoC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is a lone C variant, like Inadimplencia, MovimentoCombustivel, Pagamento, Preco,
    ''' Recebimento and Resultado below. Each of these stands alone with no sibling letters.
    ''' </summary>
    Public Property IcHaverC As String
        Get
            Return _icHaverC
        End Get
        Set(value As String)
            If _icHaverC <> value Then
                _icHaverC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcInadimplenciaC As String
        Get
            Return _icInadimplenciaC
        End Get
        Set(value As String)
            If _icInadimplenciaC <> value Then
                _icInadimplenciaC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This property has no letter suffix, but its setter uses the same change test and shared flag
    ''' as the lettered ones.
    ''' </summary>
    Public Property IcInformacoesGerenciaisEResultado As String
        Get
            Return _icInformacoesGerenciaisEResultado
        End Get
        Set(value As String)
            If _icInformacoesGerenciaisEResultado <> value Then
                _icInformacoesGerenciaisEResultado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' These four LancamentoPontoProgramaFidelidade variants each keep their own field. A caller
    ''' that wants all four changed must set each one.
    ''' </summary>
    Public Property IcLancamentoPontoProgramaFidelidadeA As String
        Get
            Return _icLancamentoPontoProgramaFidelidadeA
        End Get
        Set(value As String)
            If _icLancamentoPontoProgramaFidelidadeA <> value Then
                _icLancamentoPontoProgramaFidelidadeA = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcLancamentoPontoProgramaFidelidadeC As String
        Get
            Return _icLancamentoPontoProgramaFidelidadeC
        End Get
        Set(value As String)
            If _icLancamentoPontoProgramaFidelidadeC <> value Then
                _icLancamentoPontoProgramaFidelidadeC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcLancamentoPontoProgramaFidelidadeE As String
        Get
            Return _icLancamentoPontoProgramaFidelidadeE
        End Get
        Set(value As String)
            If _icLancamentoPontoProgramaFidelidadeE <> value Then
                _icLancamentoPontoProgramaFidelidadeE = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcLancamentoPontoProgramaFidelidadeI As String
        Get
            Return _icLancamentoPontoProgramaFidelidadeI
        End Get
        Set(value As String)
            If _icLancamentoPontoProgramaFidelidadeI <> value Then
                _icLancamentoPontoProgramaFidelidadeI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcMovimentoCombustivelC As String
        Get
            Return _icMovimentoCombustivelC
        End Get
        Set(value As String)
            If _icMovimentoCombustivelC <> value Then
                _icMovimentoCombustivelC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The NegociacaoPreco family is independent of IcPrecoC further down. Setting any of these
    ''' four leaves IcPrecoC as it was, and the reverse also holds.
    ''' </summary>
    Public Property IcNegociacaoPrecoA As String
        Get
            Return _icNegociacaoPrecoA
        End Get
        Set(value As String)
            If _icNegociacaoPrecoA <> value Then
                _icNegociacaoPrecoA = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcNegociacaoPrecoC As String
        Get
            Return _icNegociacaoPrecoC
        End Get
        Set(value As String)
            If _icNegociacaoPrecoC <> value Then
                _icNegociacaoPrecoC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcNegociacaoPrecoE As String
        Get
            Return _icNegociacaoPrecoE
        End Get
        Set(value As String)
            If _icNegociacaoPrecoE <> value Then
                _icNegociacaoPrecoE = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcNegociacaoPrecoI As String
        Get
            Return _icNegociacaoPrecoI
        End Get
        Set(value As String)
            If _icNegociacaoPrecoI <> value Then
                _icNegociacaoPrecoI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcPagamentoC As String
        Get
            Return _icPagamentoC
        End Get
        Set(value As String)
            If _icPagamentoC <> value Then
                _icPagamentoC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcPrecoC As String
        Get
            Return _icPrecoC
        End Get
        Set(value As String)
            If _icPrecoC <> value Then
                _icPrecoC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcRecebimentoC As String
        Get
            Return _icRecebimentoC
        End Get
        Set(value As String)
            If _icRecebimentoC <> value Then
                _icRecebimentoC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The Receita family has all four letters. As elsewhere, the flag is raised by whichever
    ''' variant changes first and stays raised for the rest.
    ''' </summary>
    Public Property IcReceitaA As String
        Get
            Return _icReceitaA
        End Get
        Set(value As String)
            If _icReceitaA <> value Then
                _icReceitaA = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcReceitaC As String
        Get
            Return _icReceitaC
        End Get
        Set(value As String)
            If _icReceitaC <> value Then
                _icReceitaC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcReceitaE As String
        Get
            Return _icReceitaE
        End Get
        Set(value As String)
            If _icReceitaE <> value Then
                _icReceitaE = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcReceitaI As String
        Get
            Return _icReceitaI
        End Get
        Set(value As String)
            If _icReceitaI <> value Then
                _icReceitaI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The four ResgateCheque variants follow the same pattern. A value equal to the stored one, or
    ''' moving between Nothing and an empty string, leaves both the field and the flag alone.
    ''' </summary>
    Public Property IcResgateChequeA As String
        Get
            Return _icResgateChequeA
        End Get
        Set(value As String)
            If _icResgateChequeA <> value Then
                _icResgateChequeA = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcResgateChequeC As String
        Get
            Return _icResgateChequeC
        End Get
        Set(value As String)
            If _icResgateChequeC <> value Then
                _icResgateChequeC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcResgateChequeE As String
        Get
            Return _icResgateChequeE
        End Get
        Set(value As String)
            If _icResgateChequeE <> value Then
                _icResgateChequeE = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcResgateChequeI As String
        Get
            Return _icResgateChequeI
        End Get
        Set(value As String)
            If _icResgateChequeI <> value Then
                _icResgateChequeI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcResultadoC As String
        Get
            Return _icResultadoC
        End Get
        Set(value As String)
            If _icResultadoC <> value Then
                _icResultadoC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSaqueA As String
        Get
            Return _icSaqueA
        End Get
        Set(value As String)
            If _icSaqueA <> value Then
                _icSaqueA = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSaqueC As String
        Get
            Return _icSaqueC
        End Get
        Set(value As String)
            If _icSaqueC <> value Then
                _icSaqueC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSaqueE As String
        Get
            Return _icSaqueE
        End Get
        Set(value As String)
            If _icSaqueE <> value Then
                _icSaqueE = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSaqueI As String
        Get
            Return _icSaqueI
        End Get
        Set(value As String)
            If _icSaqueI <> value Then
                _icSaqueI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This group is named by action words (Incluir, Alterar, Consultar, Excluir) rather than
    ''' letter suffixes. Each of the four is still an independent String field with the same change
    ''' test.
    ''' </summary>
    Public Property IcIncluirFechamentoCartao As String
        Get
            Return _icIncluirFechamentoCartao
        End Get
        Set(value As String)
            If _icIncluirFechamentoCartao <> value Then
                _icIncluirFechamentoCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcAlterarFechamentoCartao As String
        Get
            Return _icAlterarFechamentoCartao
        End Get
        Set(value As String)
            If _icAlterarFechamentoCartao <> value Then
                _icAlterarFechamentoCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcConsultarFechamentoCartao As String
        Get
            Return _icConsultarFechamentoCartao
        End Get
        Set(value As String)
            If _icConsultarFechamentoCartao <> value Then
                _icConsultarFechamentoCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcExcluirFechamentoCartao As String
        Get
            Return _icExcluirFechamentoCartao
        End Get
        Set(value As String)
            If _icExcluirFechamentoCartao <> value Then
                _icExcluirFechamentoCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is the only Integer setting among these properties. The same change test applies, so
    ''' re-assigning the current number does not mark the object as changed.
    ''' </summary>
    Public Property QtMaximoDiasPermitidoGerarNfeDeNfce As Integer
        Get
            ' An Integer cannot hold Nothing, so a caller assigning Nothing stores 0. Right after
            ' Limpar that equals the current value, so no flag is raised.
            Return _qtMaximoDiasPermitidoGerarNfeDeNfce
        End Get
        Set(value As Integer)
            ' There is no range check: zero, negative or very large day counts are stored as
            ' given. Limpar sets this back to 0.
            If _qtMaximoDiasPermitidoGerarNfeDeNfce <> value Then
                ' Worked example: with 30 stored, assigning 30 leaves both the field and the flag
                ' alone. Assigning 31 stores 31 and sets the flag to True.
                _qtMaximoDiasPermitidoGerarNfeDeNfce = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The three Nfce settings (ExcluirItemDeNfce, CancelarNfce, InutilizarNfce) are separate
    ''' fields with no shared value. Setting one never implies anything about the others.
    ''' </summary>
    Public Property IcExcluirItemDeNfce As String
        Get
            Return _icExcluirItemDeNfce
        End Get
        Set(value As String)
            If _icExcluirItemDeNfce <> value Then
                _icExcluirItemDeNfce = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcCancelarNfce As String
        Get
            Return _icCancelarNfce
        End Get
        Set(value As String)
            If _icCancelarNfce <> value Then
                _icCancelarNfce = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcInutilizarNfce As String
        Get
            Return _icInutilizarNfce
        End Get
        Set(value As String)
            If _icInutilizarNfce <> value Then
                _icInutilizarNfce = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is the last String property in this part. It has its own field and is reset by Limpar
    ''' like the rest.
    ''' </summary>
    Public Property IcPermitidoInformarDataAberturaCaixaNoGerencial As String
        Get
            Return _icPermitidoInformarDataAberturaCaixaNoGerencial
        End Get
        Set(value As String)
            If _icPermitidoInformarDataAberturaCaixaNoGerencial <> value Then
                _icPermitidoInformarDataAberturaCaixaNoGerencial = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is true once any setter has stored a different value. It is not cleared by Limpar, and
    ''' nothing in this part resets it, so it reports changes since the flag was last cleared
    ''' elsewhere.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        ' Reading the flag has no side effect, so it can be polled any number of times without
        ' changing the answer.
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' The database link is read-only from outside. It changes only through DefinirBDados, and
    ''' Limpar leaves it in place, so a cleared object can still be used with the same connection.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            ' No connection is opened or checked here. Each call returns the reference that
            ' DefinirBDados last stored.
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' This resets every permission and identity field by writing the backing fields directly
    ''' instead of going through the setters. Because of that, the reset does not raise
    ''' _icFoiAtualizado, and FoiAtualizado keeps whatever value it had before. _BDados is not
    ''' touched.
    ''' </summary>
    Public Sub Limpar()
        ' With the codes at zero, the object no longer points at any stored user, employee or
        ' person record until new codes are assigned.
        _cdFuncionario = 0
        ' Each code is zeroed on its own line. A later reload that assigns only one of them leaves
        ' the other two at 0.
        _cdPessoaUsuaria = 0
        _cdUsuario = 0
        ' The stored password value is emptied along with the permissions. After a reset, this
        ' field holds nothing from the previous user's credential.
        _dsCriptoSenha = String.Empty
        _flDescontoAbastecimento = String.Empty
        _flCBancosA = String.Empty
        ' Spelling case varies across these lines, as in _flcBancosC beside _flCBancosA. Because
        ' VB ignores case in identifiers, each line still binds to the field with that name,
        ' however it was declared.
        _flcBancosC = String.Empty
        _flcBancosE = String.Empty
        _flCBancosI = String.Empty
        _flCBicosA = String.Empty
        _flCBicosC = String.Empty
        _flCBicosE = String.Empty
        _flCBicosI = String.Empty
        _flcCarCobA = String.Empty
        _flcCarCobC = String.Empty
        _flcCarCobE = String.Empty
        _flcCarCobI = String.Empty
        _flCCartaoA = String.Empty
        _flCCartaoC = String.Empty
        _flCCartaoE = String.Empty
        _flCCartaoI = String.Empty
        _flCClienteA = String.Empty
        _flCClienteC = String.Empty
        _flCClienteE = String.Empty
        _flCClienteI = String.Empty
        ' These I-only entries (CobBloqI, ComI, CredI, LibCreditoI, LibVendaCupomAssinadoI) have
        ' no A, C or E siblings in this reset. Each one is cleared on its own.
        _flcClienteCobBloqI = String.Empty
        _flcClienteComI = String.Empty
        _flCClienteCredI = String.Empty
        _flCClienteLibCreditoI = String.Empty
        _flCClienteLibVendaCupomAssinadoI = String.Empty
        _flCConBanA = String.Empty
        _flCConBanC = String.Empty
        _flCConBanE = String.Empty
        _flCConBanI = String.Empty
        ' The U suffix appears on only three fields here: _flcCondEspecialPrecoU, _flEFaturamentoU
        ' and _flmCaixaConferenciaU. They are reset to String.Empty just like the lettered fields.
        _flcCondEspecialPrecoU = String.Empty
        _flCFornecedorA = String.Empty
        _flCFornecedorC = String.Empty
        _flCFornecedorE = String.Empty
        _flCFornecedorI = String.Empty
        _flCFuncionarioA = String.Empty
        _flCFuncionarioC = String.Empty
        _flCFuncionarioE = String.Empty
        _flCFuncionarioI = String.Empty
        _flCLiberarLimiteCreditoAcimaValorPadraoI = String.Empty
        _flCPonVenA = String.Empty
        _flCPonVenC = String.Empty
        _flCPonVenE = String.Empty
        _flCPonVenI = String.Empty
        _flCProdutosA = String.Empty
        _flCProdutosC = String.Empty
        _flCProdutosE = String.Empty
        _flCProdutosI = String.Empty
        _flCSecoesA = String.Empty
        _flCSecoesC = String.Empty
        _flCSecoesE = String.Empty
        _flCSecoesI = String.Empty
        _flCUsuariosA = String.Empty
        _flCUsuariosC = String.Empty
        _flCUsuariosE = String.Empty
        _flCUsuariosI = String.Empty
        _flCVeiculosA = String.Empty
        _flCVeiculosC = String.Empty
        _flCVeiculosE = String.Empty
        _flCVeiculosI = String.Empty
        _flEFaturamentoU = String.Empty
        _flEFecDiarioA = String.Empty
        _flEFecDiarioC = String.Empty
        _flEFecDiarioE = String.Empty
        _flEFecDiarioI = String.Empty
        _flmCaixaConferenciaU = String.Empty
        _flMCobrancasA = String.Empty
        _flMCobrancasC = String.Empty
        _flMCobrancasE = String.Empty
        _flMCobrancasI = String.Empty
        _flMColetaDeSangriaA = String.Empty
        _flMColetaDeSangriaC = String.Empty
        _flMColetaDeSangriaE = String.Empty
        _flMColetaDeSangriaI = String.Empty
        _flMConCorA = String.Empty
        _flMConCorC = String.Empty
        _flMConCorE = String.Empty
        _flMConCorI = String.Empty
        _flMConferenciaDeColetaDeSangriaA = String.Empty
        _flMConferenciaDeColetaDeSangriaC = String.Empty
        _flMConferenciaDeColetaDeSangriaE = String.Empty
        _flMConferenciaDeColetaDeSangriaI = String.Empty
        _flMConPagA = String.Empty
        _flMConPagC = String.Empty
        _flMConPagE = String.Empty
        _flMConPagI = String.Empty
        _flMContasAPagarA = String.Empty
        _flMContasAPagarC = String.Empty
        _flMContasAPagarE = String.Empty
        _flMContasAPagarI = String.Empty
        _flMContasReceberLibJurosI = String.Empty
        _flMCupomFiscalA = String.Empty
        _flMCupomFiscalC = String.Empty
        _flMCupomFiscalE = String.Empty
        _flMCupomFiscalI = String.Empty
        _flMDespesasA = String.Empty
        _flMDespesasC = String.Empty
        _flMDespesasE = String.Empty
        _flMDespesasI = String.Empty
        _flMEmprestimoA = String.Empty
        _flMEmprestimoC = String.Empty
        _flMEmprestimoE = String.Empty
        _flMEmprestimoI = String.Empty
        _flMFecCaiA = String.Empty
        _flMFecCaiC = String.Empty
        _flMFecCaiE = String.Empty
        _flMFecCaiI = String.Empty
        _flMInventarioDeEstoqueA = String.Empty
        _flMInventarioDeEstoqueC = String.Empty
        _flMInventarioDeEstoqueE = String.Empty
        _flMInventarioDeEstoqueI = String.Empty
        _flMLanBanA = String.Empty
        _flMLanBanC = String.Empty
        _flMLanBanE = String.Empty
        _flMLanBanI = String.Empty
        ' _flMLiberarChequeRestricao carries no letter suffix and is reset on its own between two
        ' lettered groups.
        _flMLiberarChequeRestricao = String.Empty
        _flMNotaEntradaA = String.Empty
        _flMNotaEntradaC = String.Empty
        _flMNotaEntradaE = String.Empty
        _flMNotaEntradaI = String.Empty
        _flMNotaSaidaA = String.Empty
        _flMNotaSaidaC = String.Empty
        _flMNotaSaidaE = String.Empty
        _flMNotaSaidaI = String.Empty
        _flMOSA = String.Empty
        _flMOSC = String.Empty
        _flMOSE = String.Empty
        _flMOSI = String.Empty
        _flMPagamentosI = String.Empty
        ' Not every field here is a string. Some are reset to 0 or False instead of String.Empty,
        ' so check the field's type before adding a new reset line.
        _flMPermitidoAfericoes = 0
        _flMPosFinI = String.Empty
        _flMTraEstA = String.Empty
        _flMTraEstC = String.Empty
        _flMTraEstE = String.Empty
        _flMTraEstI = String.Empty
        ' Each name in the _flPermitidoRel block that starts here has a single field with no
        ' letter variants. Every one of them goes to String.Empty.
        _flPermitidoRelAbastecimentos = String.Empty
        _flPermitidoRelAfericoes = String.Empty
        _flPermitidoRelCaixaGeral = String.Empty
        _flPermitidoRelCaixasVendasRecebimentos = String.Empty
        _flPermitidoRelCapitalDeGiro = String.Empty
        _flPermitidoRelCheques = String.Empty
        _flPermitidoRelClientes = String.Empty
        _flPermitidoRelCompras = String.Empty
        _flPermitidoRelConciliacaoDosTanques = String.Empty
        _flPermitidoRelContasAPagar = String.Empty
        _flPermitidoRelContasAReceber = String.Empty
        ' _flPermitidoRelControleDeentradas has a lower-case e inside its name. VB's
        ' case-insensitive binding means this still reaches the field, however it is spelled in
        ' the declaration.
        _flPermitidoRelControleDeentradas = String.Empty
        _flPermitidoRelCuponsFiscais = String.Empty
        _flPermitidoRelDespesas = String.Empty
        _flPermitidoRelEstoque = String.Empty
        _flPermitidoRelEstoqueDeCombustiveis = String.Empty
        _flPermitidoRelFaturamento = String.Empty
        _flPermitidoRelHistoricoPrecosCombustiveis = String.Empty
        _flPermitidoRelInadimplencia = String.Empty
        _flPermitidoRelLMC = String.Empty
        _flPermitidoRelMovimentoDeCombustiveis = String.Empty
        _flPermitidoRelNotasDeEntrada = String.Empty
        _flPermitidoRelNotasDeSaida = String.Empty
        _flPermitidoRelPagamentos = String.Empty
        _flPermitidoRelPrecoNegociado = String.Empty
        _flPermitidoRelPrecos = String.Empty
        _flPermitidoRelPrecoVendaMargem = String.Empty
        _flPermitidoRelRecebimentoVendas = String.Empty
        _flPermitidoRelSugestaoDeCompra = String.Empty
        _flPermitidoRelVeiculos = String.Empty
        _flPermitidoRelVendas = String.Empty
        _flRBalanceteI = String.Empty
        ' From here the _ic fields are mostly named by an action (Alterar, Consultar, Excluir,
        ' Incluir) plus a subject, rather than by letter suffix.
        _icAlterarCaixaGeral = String.Empty
        _icAlterarCartaFrete = String.Empty
        _icConsultarCaixaGeral = String.Empty
        _icConsultarCartaFrete = String.Empty
        _icDefinirLimiteCredito = String.Empty
        _icExcluirCaixaGeral = String.Empty
        _icExcluirCartaFrete = String.Empty
        _icIncluirCaixaGeral = String.Empty
        _icIncluirCartaFrete = String.Empty
        _icPermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom = False
        _icPermitidoConciliarBanco = String.Empty
        _icPermitidoConciliarCaixaGeral = String.Empty
        _icPermitidoCorrigirValorDasSangrias = String.Empty
        _icPermitidoDesconciliarBanco = String.Empty
        _icPermitidoDesconciliarCaixaGeral = String.Empty
        _icPermitidoVisualizarEstoqueNoInventario = String.Empty
        ' _icPermitirConciliarTanques uses Permitir where nearby fields use Permitido. The reset
        ' treats both spellings alike, since each is just its own field.
        _icPermitirConciliarTanques = String.Empty
        _icPermitirLancarOutrosDebitosEOutrosCreditos = String.Empty
        _icPermitirTransferirEmbalagem = String.Empty
        ' This is a numeric reset among otherwise string-valued ic fields, so keep 0 here rather
        ' than String.Empty.
        _icPermitirVerAbastecimentoOutrosNoPDV = 0
        ' Resetting this in the same pass as the data fields means a cleared object does not keep
        ' a True value that described data it no longer holds.
        _icSincronizado = False
        ' _nmUsuario is emptied together with _cdUsuario above, so the user's name and code stay
        ' in step after a reset.
        _nmUsuario = String.Empty
        ' _noNivelAcessoUsuario drops to 0 along with the identifying codes, and stays at 0 until
        ' a new value is assigned.
        _noNivelAcessoUsuario = 0
        ' Assigning Nothing gives the field its type's default value. That reads as zero for a
        ' plain numeric field, or as no value if the field is nullable.
        _txMaximoDescontoCF = Nothing
        _txMaximoDescontoItemCF = Nothing
        ' _nmFuncionario is emptied to match _cdFuncionario, which was zeroed at the start of this
        ' method.
        _nmFuncionario = String.Empty
        _icPermitidoConsultaPrecoPorCodigoBarrasNoPdv = String.Empty
        _flMEntregadorC = String.Empty
        _flMEntregadorE = String.Empty
        _flMEntregadorI = String.Empty

        _flMEntregadorA = String.Empty
        _icAndamentoPedido = String.Empty

        ' The groups below are listed in I, A, C, E order, while the properties above list A, C,
        ' E, I. The order of these independent assignments has no effect.
        _icParametroFidelidade = String.Empty
        _icRegraPontuacaoI = String.Empty
        _icRegraPontuacaoA = String.Empty
        _icRegraPontuacaoC = String.Empty
        _icRegraPontuacaoE = String.Empty

        _icClienteFidelidadeI = String.Empty
        _icClienteFidelidadeA = String.Empty
        _icClienteFidelidadeC = String.Empty
        _icClienteFidelidadeE = String.Empty

        _icEtiquetaRFIDI = String.Empty
        _icEtiquetaRFIDA = String.Empty
        _icEtiquetaRFIDC = String.Empty
        _icEtiquetaRFIDE = String.Empty

        _icPontosFidelidadeI = String.Empty
        _icPontosFidelidadeA = String.Empty
        _icPontosFidelidadeC = String.Empty
        _icPontosFidelidadeE = String.Empty

        _icResgateFidelidadeI = String.Empty
        _icResgateFidelidadeA = String.Empty
        _icResgateFidelidadeC = String.Empty
        _icResgateFidelidadeE = String.Empty

        _icBrindeI = String.Empty
        _icBrindeA = String.Empty
        _icBrindeC = String.Empty
        _icBrindeE = String.Empty
        ' _dsVariavelDeAmbiente is emptied with the permission fields, so after Limpar it no
        ' longer holds the previous value.
        _dsVariavelDeAmbiente = String.Empty

        _icAbastecimentoC = String.Empty
        _icAdquirenteA = String.Empty
        _icAdquirenteC = String.Empty
        _icAdquirenteE = String.Empty
        _icAdquirenteI = String.Empty

        _icChequeTrocoA = String.Empty
        _icChequeTrocoC = String.Empty
        _icChequeTrocoE = String.Empty
        _icChequeTrocoI = String.Empty

        _icConciliacaoCartaoA = String.Empty
        _icConciliacaoCartaoC = String.Empty
        _icCtrcA = String.Empty
        _icCtrcC = String.Empty
        _icCtrcE = String.Empty
        _icCtrcI = String.Empty

        _icDepositoA = String.Empty
        _icDepositoC = String.Empty
        _icDepositoE = String.Empty
        _icDepositoI = String.Empty

        _icEstoqueC = String.Empty
        ' From this point the fields reset match the properties declared above. Each property with
        ' a setter should have its backing field cleared here too, or a reset object would keep
        ' the old permission.
        _icEventoFolhaPagamentoA = String.Empty
        ' This is the same field as _icEventoFolhaPagamentoC, because VB ignores case in names.
        _IcEventoFolhaPagamentoC = String.Empty
        _icEventoFolhaPagamentoE = String.Empty
        _icEventoFolhaPagamentoI = String.Empty
        _icExportacaoArquivoFiscal = String.Empty
        _icFolhaPagamentoA = String.Empty
        _icFolhaPagamentoC = String.Empty
        _icFolhaPagamentoE = String.Empty
        _icFolhaPagamentoI = String.Empty
        ' The resets from here follow almost the same order as the property declarations above.
        ' Comparing the two lists side by side makes a missing entry easy to spot.
        _icGradeComissaoA = String.Empty
        _icGradeComissaoC = String.Empty

        _icHaverC = String.Empty
        _icInadimplenciaC = String.Empty
        _icInformacoesGerenciaisEResultado = String.Empty
        _icLancamentoPontoProgramaFidelidadeA = String.Empty
        _icLancamentoPontoProgramaFidelidadeC = String.Empty
        _icLancamentoPontoProgramaFidelidadeE = String.Empty
        _icLancamentoPontoProgramaFidelidadeI = String.Empty

        _icMovimentoCombustivelC = String.Empty
        _icNegociacaoPrecoA = String.Empty
        _icNegociacaoPrecoC = String.Empty
        _icNegociacaoPrecoE = String.Empty
        _icNegociacaoPrecoI = String.Empty

        _icPagamentoC = String.Empty
        _icPrecoC = String.Empty
        _icRecebimentoC = String.Empty

        _icReceitaA = String.Empty
        _icReceitaC = String.Empty
        _icReceitaE = String.Empty
        _icReceitaI = String.Empty

        _icResgateChequeA = String.Empty
        _icResgateChequeC = String.Empty
        _icResgateChequeE = String.Empty
        _icResgateChequeI = String.Empty

        _icResultadoC = String.Empty
        _icSaqueA = String.Empty
        _icSaqueC = String.Empty
        _icSaqueE = String.Empty
        _icSaqueI = String.Empty

        ' This is zero days after a reset. The property setter accepts any Integer, so zero here
        ' is just the starting value, not a minimum.
        _qtMaximoDiasPermitidoGerarNfeDeNfce = 0
        ' The four card-closing action fields are emptied together, matching the four properties
        ' declared for them.
        _icIncluirFechamentoCartao = String.Empty
        _icAlterarFechamentoCartao = String.Empty
        _icConsultarFechamentoCartao = String.Empty
        _icExcluirFechamentoCartao = String.Empty

        ' With these last four resets, every property that has a setter in this part has its
        ' backing field cleared by Limpar.
        _icExcluirItemDeNfce = String.Empty
        _icCancelarNfce = String.Empty
        _icInutilizarNfce = String.Empty
        _icPermitidoInformarDataAberturaCaixaNoGerencial = String.Empty
        ' The checksum is set to zero here and is not recomputed from the emptied fields.
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' The parameter is only read, so declaring it ByRef has no effect on the caller's variable.
    ''' Passing Nothing leaves the object with no database link, and BDados then returns Nothing.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        ' Only the reference is stored. Whatever the caller does to that same BancoDeDados object
        ' afterwards is seen through BDados.
        _BDados = BDados
    End Sub
End Class
