' Holds the stored values of a UsuarioBO: text flags, Booleans, an Integer, two Decimals, an
' enumeration and a checksum, each kept in a private backing field. Nearly every setter compares
' the incoming value with the stored one, and only when they differ does it store the value and
' set _icFoiAtualizado to True. Assigning an equal value leaves both the field and the flag
' untouched. NoCheckSum, NoEdicaoObjeto and IcSincronizando are the exceptions: they store
' unconditionally and never touch the flag. Nothing in these accessors sets _icFoiAtualizado back
' to False, so after any tracked change the object stays marked as updated.
Imports BriviLio.Valor.Comum
Imports System.Data.Common
Imports Newtonsoft.Json
Imports FirebirdSql.Data.FirebirdClient
Imports BriviLio.Valor.Patch

Partial Public Class UsuarioBO

#Region "PROPRIEDADES"

    ''' <summary>
    ''' For String properties, Visual Basic's &lt;&gt; treats Nothing and the empty string as equal.
    ''' If the field is Nothing and "" is assigned, the setter skips the store and the field stays
    ''' Nothing. The same applies in reverse. Whether case differences count depends on the Option
    ''' Compare setting in effect. This holds for every String property below.
    ''' </summary>
    Public Property FlPermitidoRelLMC As String
        Get
            Return _flPermitidoRelLMC
        End Get
        Set(value As String)
            ' The guard keeps the change flag meaningful. Without it, writing back an unchanged
            ' value would mark the object as updated even though nothing differs.
            If _flPermitidoRelLMC <> value Then
                _flPermitidoRelLMC = value
                ' This is the only assignment to the flag in these accessors, and it is always
                ' True. A change and then a change back ("A" to "B", then "B" to "A") still leaves
                ' the flag True, because each setter compares only against the current value, not
                ' an original one.
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same compare-then-store shape as above. A new property that assigned its field directly
    ''' would leave _icFoiAtualizado False after a real change, so added properties need to copy
    ''' this pattern to take part in change tracking.
    ''' </summary>
    Public Property FlPermitidoRelMovimentoDeCombustiveis As String
        Get
            Return _flPermitidoRelMovimentoDeCombustiveis
        End Get
        Set(value As String)
            If _flPermitidoRelMovimentoDeCombustiveis <> value Then
                _flPermitidoRelMovimentoDeCombustiveis = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Worked case: the field holds "X" and "X" arrives, so &lt;&gt; is False and nothing happens.
    ''' Then "Y" arrives, so the field becomes "Y" and the flag turns True.
    ''' </summary>
    Public Property FlPermitidoRelNotasDeEntrada As String
        Get
            Return _flPermitidoRelNotasDeEntrada
        End Get
        Set(value As String)
            If _flPermitidoRelNotasDeEntrada <> value Then
                _flPermitidoRelNotasDeEntrada = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Assigning Nothing over a non-empty value does count as a change. Nothing compares like "",
    ''' so "X" &lt;&gt; Nothing is True, the field becomes Nothing, and the flag is raised.
    ''' </summary>
    Public Property FlPermitidoRelNotasDeSaida As String
        Get
            Return _flPermitidoRelNotasDeSaida
        End Get
        Set(value As String)
            If _flPermitidoRelNotasDeSaida <> value Then
                _flPermitidoRelNotasDeSaida = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter does no conversion or defaulting. Callers see exactly what the last effective set
    ''' stored, including Nothing.
    ''' </summary>
    Public Property FlPermitidoRelPagamentos As String
        Get
            Return _flPermitidoRelPagamentos
        End Get
        Set(value As String)
            If _flPermitidoRelPagamentos <> value Then
                _flPermitidoRelPagamentos = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Because the setter returns silently on equal values, it cannot be used to force the flag on.
    ''' Re-assigning the current value marks nothing; only a differing value does.
    ''' </summary>
    Public Property FlPermitidoRelPrecoNegociado As String
        Get
            Return _flPermitidoRelPrecoNegociado
        End Get
        Set(value As String)
            If _flPermitidoRelPrecoNegociado <> value Then
                _flPermitidoRelPrecoNegociado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The comparison, store and flag raise run as one unlocked sequence on the instance's own
    ''' fields. No other property is read or changed here.
    ''' </summary>
    Public Property FlPermitidoRelPrecos As String
        Get
            Return _flPermitidoRelPrecos
        End Get
        Set(value As String)
            If _flPermitidoRelPrecos <> value Then
                _flPermitidoRelPrecos = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property FlPermitidoRelPrecoVendaMargem As String
        Get
            Return _flPermitidoRelPrecoVendaMargem
        End Get
        Set(value As String)
            If _flPermitidoRelPrecoVendaMargem <> value Then
                _flPermitidoRelPrecoVendaMargem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Each of these report flags is an independent field with its own guard. Setting one never
    ''' changes another, so combinations of values are not validated here.
    ''' </summary>
    Public Property FlPermitidoRelRecebimentoVendas As String
        Get
            Return _flPermitidoRelRecebimentoVendas
        End Get
        Set(value As String)
            If _flPermitidoRelRecebimentoVendas <> value Then
                _flPermitidoRelRecebimentoVendas = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property FlPermitidoRelSugestaoDeCompra As String
        Get
            Return _flPermitidoRelSugestaoDeCompra
        End Get
        Set(value As String)
            If _flPermitidoRelSugestaoDeCompra <> value Then
                _flPermitidoRelSugestaoDeCompra = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property FlPermitidoRelVeiculos As String
        Get
            Return _flPermitidoRelVeiculos
        End Get
        Set(value As String)
            If _flPermitidoRelVeiculos <> value Then
                _flPermitidoRelVeiculos = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property FlPermitidoRelVendas As String
        Get
            Return _flPermitidoRelVendas
        End Get
        Set(value As String)
            If _flPermitidoRelVendas <> value Then
                _flPermitidoRelVendas = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Follows the same guarded pattern as the properties above. Nothing in the accessor treats
    ''' this name differently from its neighbours.
    ''' </summary>
    Public Property FlRBalanceteI As String
        Get
            Return _flRBalanceteI
        End Get
        Set(value As String)
            If _flRBalanceteI <> value Then
                _flRBalanceteI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The Ic- prefixed String properties behave exactly like the Fl- ones. The prefix has no
    ''' effect on how values are compared or stored.
    ''' </summary>
    Public Property IcAlterarCaixaGeral As String
        Get
            Return _icAlterarCaixaGeral
        End Get
        Set(value As String)
            If _icAlterarCaixaGeral <> value Then
                _icAlterarCaixaGeral = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcAlterarCartaFrete As String
        Get
            Return _icAlterarCartaFrete
        End Get
        Set(value As String)
            If _icAlterarCartaFrete <> value Then
                _icAlterarCartaFrete = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' No cross-property rule is applied. For example, this value can differ from
    ''' IcAlterarCaixaGeral in any way without either setter objecting.
    ''' </summary>
    Public Property IcConsultarCaixaGeral As String
        Get
            Return _icConsultarCaixaGeral
        End Get
        Set(value As String)
            If _icConsultarCaixaGeral <> value Then
                _icConsultarCaixaGeral = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcConsultarCartaFrete As String
        Get
            Return _icConsultarCartaFrete
        End Get
        Set(value As String)
            If _icConsultarCartaFrete <> value Then
                _icConsultarCartaFrete = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcDefinirLimiteCredito As String
        Get
            Return _icDefinirLimiteCredito
        End Get
        Set(value As String)
            If _icDefinirLimiteCredito <> value Then
                _icDefinirLimiteCredito = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Any string is accepted, including text outside whatever values callers expect. There is no
    ''' validation, only the equality guard.
    ''' </summary>
    Public Property IcExcluirCaixaGeral As String
        Get
            Return _icExcluirCaixaGeral
        End Get
        Set(value As String)
            If _icExcluirCaixaGeral <> value Then
                _icExcluirCaixaGeral = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcExcluirCartaFrete As String
        Get
            Return _icExcluirCartaFrete
        End Get
        Set(value As String)
            If _icExcluirCartaFrete <> value Then
                _icExcluirCartaFrete = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcIncluirCaixaGeral As String
        Get
            Return _icIncluirCaixaGeral
        End Get
        Set(value As String)
            If _icIncluirCaixaGeral <> value Then
                _icIncluirCaixaGeral = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcIncluirCartaFrete As String
        Get
            Return _icIncluirCartaFrete
        End Get
        Set(value As String)
            If _icIncluirCartaFrete <> value Then
                _icIncluirCartaFrete = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This property is a Boolean, so the check is a plain value comparison with no
    ''' Nothing-versus-empty ambiguity. False to True sets the flag; True to True does nothing.
    ''' </summary>
    Public Property IcPermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom As Boolean
        Get
            Return _icPermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom
        End Get
        Set(value As Boolean)
            If _icPermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom <> value Then
                _icPermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Back to String storage. The Nothing-equals-"" rule of the earlier String properties applies
    ''' again here.
    ''' </summary>
    Public Property IcPermitidoConciliarBanco As String
        Get
            Return _icPermitidoConciliarBanco
        End Get
        Set(value As String)
            If _icPermitidoConciliarBanco <> value Then
                _icPermitidoConciliarBanco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcPermitidoConciliarCaixaGeral As String
        Get
            Return _icPermitidoConciliarCaixaGeral
        End Get
        Set(value As String)
            If _icPermitidoConciliarCaixaGeral <> value Then
                _icPermitidoConciliarCaixaGeral = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcPermitidoCorrigirValorDasSangrias As String
        Get
            Return _icPermitidoCorrigirValorDasSangrias
        End Get
        Set(value As String)
            If _icPermitidoCorrigirValorDasSangrias <> value Then
                _icPermitidoCorrigirValorDasSangrias = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcPermitidoDesconciliarBanco As String
        Get
            Return _icPermitidoDesconciliarBanco
        End Get
        Set(value As String)
            If _icPermitidoDesconciliarBanco <> value Then
                _icPermitidoDesconciliarBanco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcPermitidoDesconciliarCaixaGeral As String
        Get
            Return _icPermitidoDesconciliarCaixaGeral
        End Get
        Set(value As String)
            If _icPermitidoDesconciliarCaixaGeral <> value Then
                _icPermitidoDesconciliarCaixaGeral = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Identical mechanics. Assigning a different string marks the object as updated even if the
    ''' new text differs from the old only in spacing, unless the comparison setting ignores it.
    ''' </summary>
    Public Property IcPermitidoVisualizarEstoqueNoInventario As String
        Get
            Return _icPermitidoVisualizarEstoqueNoInventario
        End Get
        Set(value As String)
            If _icPermitidoVisualizarEstoqueNoInventario <> value Then
                _icPermitidoVisualizarEstoqueNoInventario = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcPermitirConciliarTanques As String
        Get
            Return _icPermitirConciliarTanques
        End Get
        Set(value As String)
            If _icPermitirConciliarTanques <> value Then
                _icPermitirConciliarTanques = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcPermitirLancarOutrosDebitosEOutrosCreditos As String
        Get
            Return _icPermitirLancarOutrosDebitosEOutrosCreditos
        End Get
        Set(value As String)
            If _icPermitirLancarOutrosDebitosEOutrosCreditos <> value Then
                _icPermitirLancarOutrosDebitosEOutrosCreditos = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Each set is independent of the order in which properties are assigned. The flag ends up True
    ''' if any one of them changed, regardless of sequence.
    ''' </summary>
    Public Property IcPermitirTransferirEmbalagem As String
        Get
            Return _icPermitirTransferirEmbalagem
        End Get
        Set(value As String)
            If _icPermitirTransferirEmbalagem <> value Then
                _icPermitirTransferirEmbalagem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcPermitirVerAbastecimentoOutrosNoPDV As String
        Get
            Return _icPermitirVerAbastecimentoOutrosNoPDV
        End Get
        Set(value As String)
            If _icPermitirVerAbastecimentoOutrosNoPDV <> value Then
                _icPermitirVerAbastecimentoOutrosNoPDV = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This Boolean takes part in change tracking like any data field. IcSincronizando, further
    ''' down, does not. Setting either one leaves the other's value unchanged.
    ''' </summary>
    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            ' Example: with False stored, assigning True stores it and raises _icFoiAtualizado, so
            ' changing this value itself marks the object as updated.
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmUsuario As String
        Get
            Return _nmUsuario
        End Get
        Set(value As String)
            If _nmUsuario <> value Then
                _nmUsuario = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer comparison: 0 to 0 is ignored, while 0 to 3 stores 3 and raises the flag. There is
    ''' no range check, so negative values or any other Integer are stored as given.
    ''' </summary>
    Public Property NoNivelAcessoUsuario As Integer
        Get
            Return _noNivelAcessoUsuario
        End Get
        Set(value As Integer)
            If _noNivelAcessoUsuario <> value Then
                _noNivelAcessoUsuario = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Decimal equality ignores trailing zeros. With 5.0 stored, assigning 5.00 compares equal, so
    ''' the field keeps 5.0 with its original scale and the flag is unchanged. No range check is
    ''' made.
    ''' </summary>
    Public Property TxMaximoDescontoCF As Decimal
        Get
            Return _txMaximoDescontoCF
        End Get
        Set(value As Decimal)
            If _txMaximoDescontoCF <> value Then
                _txMaximoDescontoCF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Kept separately from TxMaximoDescontoCF. Neither setter reads the other, so nothing here
    ''' enforces any relation between the two values.
    ''' </summary>
    Public Property TxMaximoDescontoItemCF As Decimal
        Get
            Return _txMaximoDescontoItemCF
        End Get
        Set(value As Decimal)
            If _txMaximoDescontoItemCF <> value Then
                _txMaximoDescontoItemCF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' NmFuncionario and NmUsuario are separate fields. Assigning one never changes the other, even
    ''' when both hold the same text.
    ''' </summary>
    Public Property NmFuncionario As String
        Get
            Return _nmFuncionario
        End Get
        Set(value As String)
            If _nmFuncionario <> value Then
                _nmFuncionario = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Same guarded String pattern. The getter returns the stored value directly, with no
    ''' defaulting.
    ''' </summary>
    Public Property IcPermitidoConsultaPrecoPorCodigoBarrasNoPdv As String
        Get
            Return _icPermitidoConsultaPrecoPorCodigoBarrasNoPdv
        End Get
        Set(value As String)
            If _icPermitidoConsultaPrecoPorCodigoBarrasNoPdv <> value Then
                _icPermitidoConsultaPrecoPorCodigoBarrasNoPdv = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' FlMEntregadorC, FlMEntregadorE, FlMEntregadorI and FlMEntregadorA are four independent
    ''' fields, each with its own guard. Changing one never changes the others.
    ''' </summary>
    Public Property FlMEntregadorC As String
        Get
            Return _flMEntregadorC
        End Get
        Set(value As String)
            If _flMEntregadorC <> value Then
                _flMEntregadorC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property FlMEntregadorE As String
        Get
            Return _flMEntregadorE
        End Get
        Set(value As String)
            If _flMEntregadorE <> value Then
                _flMEntregadorE = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property FlMEntregadorI As String
        Get
            Return _flMEntregadorI
        End Get
        Set(value As String)
            If _flMEntregadorI <> value Then
                _flMEntregadorI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Standard guarded setter. An equal value, including "" when Nothing is stored, is ignored.
    ''' </summary>
    Public Property IcAndamentoPedido As String
        Get
            Return _icAndamentoPedido
        End Get
        Set(value As String)
            If _icAndamentoPedido <> value Then
                _icAndamentoPedido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property FlMEntregadorA As String
        Get
            Return _flMEntregadorA
        End Get
        Set(value As String)
            If _flMEntregadorA <> value Then
                _flMEntregadorA = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Ordinary tracked String. The flag rises only when the stored text actually changes.
    ''' </summary>
    Public Property IcParametroFidelidade As String
        Get
            Return _icParametroFidelidade
        End Get
        Set(value As String)
            If _icParametroFidelidade <> value Then
                _icParametroFidelidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The IcRegraPontuacao properties (I, A, C, E) are separate fields. Setting all four to the
    ''' values they already hold leaves _icFoiAtualizado untouched.
    ''' </summary>
    Public Property IcRegraPontuacaoI As String
        Get
            Return _icRegraPontuacaoI
        End Get
        Set(value As String)
            If _icRegraPontuacaoI <> value Then
                _icRegraPontuacaoI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcRegraPontuacaoA As String
        Get
            Return _icRegraPontuacaoA
        End Get
        Set(value As String)
            If _icRegraPontuacaoA <> value Then
                _icRegraPontuacaoA = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcRegraPontuacaoC As String
        Get
            Return _icRegraPontuacaoC
        End Get
        Set(value As String)
            If _icRegraPontuacaoC <> value Then
                _icRegraPontuacaoC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored without any comparison and without raising _icFoiAtualizado. Assigning a new checksum
    ''' does not by itself mark the object as updated, and assigning the same number twice is
    ''' harmless.
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            ' The unconditional write means equal and differing values are handled the same way:
            ' the field is simply overwritten.
            _noCheckSum = value
        End Set
    End Property

    Public Property IcRegraPontuacaoE As String
        Get
            Return _icRegraPontuacaoE
        End Get
        Set(value As String)
            If _icRegraPontuacaoE <> value Then
                _icRegraPontuacaoE = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Also unguarded and outside change tracking. Switching between Enumerador.TipoEdicao values
    ''' never sets _icFoiAtualizado, so this value and the flag vary independently.
    ''' </summary>
    Public Property NoEdicaoObjeto As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' The IcClienteFidelidade properties (I, A, C, E) each follow the guarded pattern, so only
    ''' real changes raise the flag.
    ''' </summary>
    Public Property IcClienteFidelidadeI As String
        Get
            Return _icClienteFidelidadeI
        End Get
        Set(value As String)
            If _icClienteFidelidadeI <> value Then
                _icClienteFidelidadeI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcClienteFidelidadeA As String
        Get
            Return _icClienteFidelidadeA
        End Get
        Set(value As String)
            If _icClienteFidelidadeA <> value Then
                _icClienteFidelidadeA = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcClienteFidelidadeC As String
        Get
            Return _icClienteFidelidadeC
        End Get
        Set(value As String)
            If _icClienteFidelidadeC <> value Then
                _icClienteFidelidadeC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcClienteFidelidadeE As String
        Get
            Return _icClienteFidelidadeE
        End Get
        Set(value As String)
            If _icClienteFidelidadeE <> value Then
                _icClienteFidelidadeE = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same guarded String pattern. The Nothing-versus-"" equality still applies, so clearing an
    ''' empty value is not recorded as a change.
    ''' </summary>
    Public Property IcEtiquetaRFIDI As String
        Get
            Return _icEtiquetaRFIDI
        End Get
        Set(value As String)
            If _icEtiquetaRFIDI <> value Then
                _icEtiquetaRFIDI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcEtiquetaRFIDA As String
        Get
            Return _icEtiquetaRFIDA
        End Get
        Set(value As String)
            If _icEtiquetaRFIDA <> value Then
                _icEtiquetaRFIDA = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcEtiquetaRFIDC As String
        Get
            Return _icEtiquetaRFIDC
        End Get
        Set(value As String)
            If _icEtiquetaRFIDC <> value Then
                _icEtiquetaRFIDC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' An unguarded setter: writes go straight to _icSincronizando and leave _icFoiAtualizado
    ''' alone. Toggling it True and back to False leaves the object's change state exactly as it
    ''' was.
    ''' </summary>
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Public Property IcEtiquetaRFIDE As String
        Get
            Return _icEtiquetaRFIDE
        End Get
        Set(value As String)
            If _icEtiquetaRFIDE <> value Then
                _icEtiquetaRFIDE = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The IcPontosFidelidade properties (I, A, C, E) are tracked individually, and the flag
    ''' records only that at least one changed, not which one.
    ''' </summary>
    Public Property IcPontosFidelidadeI As String
        Get
            Return _icPontosFidelidadeI
        End Get
        Set(value As String)
            If _icPontosFidelidadeI <> value Then
                _icPontosFidelidadeI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcPontosFidelidadeA As String
        Get
            Return _icPontosFidelidadeA
        End Get
        Set(value As String)
            If _icPontosFidelidadeA <> value Then
                _icPontosFidelidadeA = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcPontosFidelidadeC As String
        Get
            Return _icPontosFidelidadeC
        End Get
        Set(value As String)
            If _icPontosFidelidadeC <> value Then
                _icPontosFidelidadeC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcPontosFidelidadeE As String
        Get
            Return _icPontosFidelidadeE
        End Get
        Set(value As String)
            If _icPontosFidelidadeE <> value Then
                _icPontosFidelidadeE = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same guarded pattern for the IcResgateFidelidade properties. Re-assigning unchanged values
    ''' is a no-op.
    ''' </summary>
    Public Property IcResgateFidelidadeI As String
        Get
            Return _icResgateFidelidadeI
        End Get
        Set(value As String)
            If _icResgateFidelidadeI <> value Then
                _icResgateFidelidadeI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcResgateFidelidadeA As String
        Get
            Return _icResgateFidelidadeA
        End Get
        Set(value As String)
            If _icResgateFidelidadeA <> value Then
                _icResgateFidelidadeA = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcResgateFidelidadeC As String
        Get
            Return _icResgateFidelidadeC
        End Get
        Set(value As String)
            If _icResgateFidelidadeC <> value Then
                _icResgateFidelidadeC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcResgateFidelidadeE As String
        Get
            Return _icResgateFidelidadeE
        End Get
        Set(value As String)
            If _icResgateFidelidadeE <> value Then
                _icResgateFidelidadeE = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The IcBrinde properties (I, A, C, E) are independent tracked Strings with no validation of
    ''' content.
    ''' </summary>
    Public Property IcBrindeI As String
        Get
            Return _icBrindeI
        End Get
        Set(value As String)
            If _icBrindeI <> value Then
                _icBrindeI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcBrindeA As String
        Get
            Return _icBrindeA
        End Get
        Set(value As String)
            If _icBrindeA <> value Then
                _icBrindeA = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcBrindeC As String
        Get
            Return _icBrindeC
        End Get
        Set(value As String)
            If _icBrindeC <> value Then
                _icBrindeC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcBrindeE As String
        Get
            Return _icBrindeE
        End Get
        Set(value As String)
            If _icBrindeE <> value Then
                _icBrindeE = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Free text handled like the short flags, with no trimming or length check. With "abc" stored,
    ''' assigning "abc " differs, so it is stored and raises the flag.
    ''' </summary>
    Public Property DsVariavelDeAmbiente As String
        Get
            Return _dsVariavelDeAmbiente
        End Get
        Set(value As String)
            If _dsVariavelDeAmbiente <> value Then
                _dsVariavelDeAmbiente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Standard guarded String. Equal input is skipped entirely.
    ''' </summary>
    Public Property IcAbastecimentoC As String
        Get
            Return _icAbastecimentoC
        End Get
        Set(value As String)
            If _icAbastecimentoC <> value Then
                _icAbastecimentoC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The IcAdquirente properties (A, C, E, I) each compare only against their own field before
    ''' storing.
    ''' </summary>
    Public Property IcAdquirenteA As String
        Get
            Return _icAdquirenteA
        End Get
        Set(value As String)
            If _icAdquirenteA <> value Then
                _icAdquirenteA = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcAdquirenteC As String
        Get
            Return _icAdquirenteC
        End Get
        Set(value As String)
            If _icAdquirenteC <> value Then
                _icAdquirenteC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcAdquirenteE As String
        Get
            Return _icAdquirenteE
        End Get
        Set(value As String)
            If _icAdquirenteE <> value Then
                _icAdquirenteE = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcAdquirenteI As String
        Get
            Return _icAdquirenteI
        End Get
        Set(value As String)
            If _icAdquirenteI <> value Then
                _icAdquirenteI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The IcChequeTroco properties (A, C, E, I) follow the same rules. A Nothing stored value and
    ''' "" input are treated as equal.
    ''' </summary>
    Public Property IcChequeTrocoA As String
        Get
            Return _icChequeTrocoA
        End Get
        Set(value As String)
            If _icChequeTrocoA <> value Then
                _icChequeTrocoA = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcChequeTrocoC As String
        Get
            Return _icChequeTrocoC
        End Get
        Set(value As String)
            If _icChequeTrocoC <> value Then
                _icChequeTrocoC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcChequeTrocoE As String
        Get
            Return _icChequeTrocoE
        End Get
        Set(value As String)
            If _icChequeTrocoE <> value Then
                _icChequeTrocoE = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcChequeTrocoI As String
        Get
            Return _icChequeTrocoI
        End Get
        Set(value As String)
            If _icChequeTrocoI <> value Then
                _icChequeTrocoI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Guarded the same way. Storing a differing value raises the flag even if another property has
    ''' already raised it.
    ''' </summary>
    Public Property IcConciliacaoCartaoA As String
        Get
            Return _icConciliacaoCartaoA
        End Get
        Set(value As String)
            If _icConciliacaoCartaoA <> value Then
                _icConciliacaoCartaoA = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcConciliacaoCartaoC As String
        Get
            Return _icConciliacaoCartaoC
        End Get
        Set(value As String)
            If _icConciliacaoCartaoC <> value Then
                _icConciliacaoCartaoC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The IcCtrc properties (A, C, E, I) are independent tracked Strings. The order in which they
    ''' are set does not affect the result.
    ''' </summary>
    Public Property IcCtrcA As String
        Get
            Return _icCtrcA
        End Get
        Set(value As String)
            If _icCtrcA <> value Then
                _icCtrcA = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcCtrcC As String
        Get
            Return _icCtrcC
        End Get
        Set(value As String)
            If _icCtrcC <> value Then
                _icCtrcC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcCtrcE As String
        Get
            Return _icCtrcE
        End Get
        Set(value As String)
            If _icCtrcE <> value Then
                _icCtrcE = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcCtrcI As String
        Get
            Return _icCtrcI
        End Get
        Set(value As String)
            If _icCtrcI <> value Then
                _icCtrcI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The IcDeposito properties (A, C, E, I) use the same compare-then-store logic with no content
    ''' checks.
    ''' </summary>
    Public Property IcDepositoA As String
        Get
            Return _icDepositoA
        End Get
        Set(value As String)
            If _icDepositoA <> value Then
                _icDepositoA = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcDepositoC As String
        Get
            Return _icDepositoC
        End Get
        Set(value As String)
            If _icDepositoC <> value Then
                _icDepositoC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcDepositoE As String
        Get
            Return _icDepositoE
        End Get
        Set(value As String)
            If _icDepositoE <> value Then
                _icDepositoE = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcDepositoI As String
        Get
            Return _icDepositoI
        End Get
        Set(value As String)
            If _icDepositoI <> value Then
                _icDepositoI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Like the others, assigning a differing value to an object whose flag is already True changes
    ''' only the field, because no path in these accessors sets the flag back to False.
    ''' </summary>
    Public Property IcEstoqueC As String
        Get
            Return _icEstoqueC
        End Get
        Set(value As String)
            If _icEstoqueC <> value Then
                _icEstoqueC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

#End Region

End Class
