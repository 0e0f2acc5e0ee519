' Stores a UsuarioBO's many string flags, each in its own private backing field, and tracks
' whether any of them changed through the single shared field _icFoiAtualizado. Reading a flag
' returns its field directly. Writing one compares the new value with the stored one, and only on
' a difference stores it and sets _icFoiAtualizado to True. No property reads or writes another
' property's field, so the 94 properties here can be set in any order with the same end state.
' Each field holds its last stored value, and the flag ends True if at least one assignment
' differed. Nothing in these setters clears the flag.
Partial Public Class UsuarioBO

    ''' <summary>
    ''' Every property in this class follows one pattern: the getter returns the backing field as
    ''' stored, and the setter writes the field and raises _icFoiAtualizado only when the new value
    ''' differs from the current one. A new property added here should keep that shape, or a change
    ''' to it will not mark the record as modified for saving.
    ''' </summary>
    Public Property FlEFaturamentoU As String
        Get
            ' The getter has no side effect. It neither compares nor touches _icFoiAtualizado, so
            ' reading any flag, however often, never makes the record look modified. It hands back
            ' whatever the field holds, Nothing included, without putting a default in its place.
            Return _flEFaturamentoU
        End Get
        Set(ByVal value As String)
            ' VB's = operator on strings treats Nothing and "" as equal. If the field is Nothing
            ' and "" is assigned, the setter exits before the assignment, so the field stays
            ' Nothing and the getter still returns Nothing. The record is not marked as modified
            ' either.
            If _flEFaturamentoU = value Then Exit Property
            ' The value is kept exactly as passed, with no trimming, no case change and no check
            ' against a set of allowed values. So "S", "s" and "S " would be stored as three
            ' different strings.
            _flEFaturamentoU = value
            ' These setters only ever set _icFoiAtualizado to True and never lower it. Setting a
            ' flag from "X" to "Y" and back to "X" still leaves the record marked as modified,
            ' even though the final value matches the original.
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' This property begins a group of four that share a stem and end in A, C, E and I. The other
    ''' grouped properties below use the same four endings. Each one is stored, compared and marked
    ''' as modified on its own.
    ''' </summary>
    Public Property FlEFecDiarioA As String
        Get
            Return _flEFecDiarioA
        End Get
        Set(ByVal value As String)
            ' String = in VB follows the file's Option Compare setting. Under the default, Binary,
            ' the check is case-sensitive: with the field holding "s", assigning "S" passes the
            ' check, stores "S" and sets the flag. Under Option Compare Text the two compare equal
            ' and the setter exits, leaving "s" in place.
            If _flEFecDiarioA = value Then Exit Property
            ' The Nothing-and-empty rule also works the other way. With the field holding "" and
            ' Nothing assigned, the check finds them equal and exits, so the field keeps "" and
            ' the getter still returns "" rather than Nothing.
            _flEFecDiarioA = value
            ' _icFoiAtualizado is one flag for the whole record, not one per property. Once it is
            ' True it cannot tell which flag changed: a change to FlEFecDiarioA and a change to
            ' FlEFecDiarioI leave exactly the same trace in it.
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlEFecDiarioC As String
        Get
            Return _flEFecDiarioC
        End Get
        Set(ByVal value As String)
            ' Writing back the value a property already holds, as in FlEFecDiarioC =
            ' FlEFecDiarioC, exits at this check. Copying a whole set of flags onto a record that
            ' already holds those same values therefore leaves _icFoiAtualizado as it was.
            If _flEFecDiarioC = value Then Exit Property
            _flEFecDiarioC = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlEFecDiarioE As String
        Get
            Return _flEFecDiarioE
        End Get
        Set(ByVal value As String)
            ' Each setter touches only its own field and the shared flag, so the order of
            ' assignments across properties does not matter. Setting FlEFecDiarioE before
            ' FlEFecDiarioA, or the reverse, gives the same fields and the same flag.
            If _flEFecDiarioE = value Then Exit Property
            _flEFecDiarioE = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlEFecDiarioI As String
        Get
            Return _flEFecDiarioI
        End Get
        Set(ByVal value As String)
            If _flEFecDiarioI = value Then Exit Property
            _flEFecDiarioI = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' The lowercase m sets this name apart from the FlM properties around it. VB resolves
    ''' identifiers without regard to case, so writing FlMCaixaConferenciaU in VB code reaches this
    ''' property. Lookups by name that are case-sensitive must still match the declared spelling.
    ''' </summary>
    Public Property FlmCaixaConferenciaU As String
        Get
            Return _flmCaixaConferenciaU
        End Get
        Set(ByVal value As String)
            ' The exit happens before the assignment, so a skipped write leaves both the field and
            ' _icFoiAtualizado exactly as they were. The caller gets no return value or other sign
            ' that its value was ignored.
            If _flmCaixaConferenciaU = value Then Exit Property
            _flmCaixaConferenciaU = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMCobrancasA As String
        Get
            Return _flMCobrancasA
        End Get
        Set(ByVal value As String)
            ' No statement in this setter fails on a string argument. Comparing and assigning
            ' handle Nothing and "" like any other value, so every input is either stored or
            ' skipped, never rejected with an exception.
            If _flMCobrancasA = value Then Exit Property
            _flMCobrancasA = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMCobrancasC As String
        Get
            Return _flMCobrancasC
        End Get
        Set(ByVal value As String)
            If _flMCobrancasC = value Then Exit Property
            ' The new string replaces the old one outright. The setter keeps no copy of the
            ' previous FlMCobrancasC value, so once this line runs the earlier value cannot be
            ' recovered from the object.
            _flMCobrancasC = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMCobrancasE As String
        Get
            Return _flMCobrancasE
        End Get
        Set(ByVal value As String)
            If _flMCobrancasE = value Then Exit Property
            ' The flag is raised on the first real change and stays True afterwards. With
            ' FlMCobrancasA and FlMCobrancasE both "N", setting A to "S" raises it. Setting E to
            ' "S" then writes E's field, and the flag, already True, is simply set to True again.
            _flMCobrancasE = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMCobrancasI As String
        Get
            Return _flMCobrancasI
        End Get
        Set(ByVal value As String)
            If _flMCobrancasI = value Then Exit Property
            ' The setters do not relate the members of a group to one another. FlMCobrancasI can
            ' hold "N" while FlMCobrancasA holds "S", and nothing here stops or corrects that
            ' combination.
            _flMCobrancasI = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMColetaDeSangriaA As String
        Get
            Return _flMColetaDeSangriaA
        End Get
        Set(ByVal value As String)
            If _flMColetaDeSangriaA = value Then Exit Property
            _flMColetaDeSangriaA = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMColetaDeSangriaC As String
        Get
            Return _flMColetaDeSangriaC
        End Get
        Set(ByVal value As String)
            If _flMColetaDeSangriaC = value Then Exit Property
            _flMColetaDeSangriaC = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMColetaDeSangriaE As String
        Get
            Return _flMColetaDeSangriaE
        End Get
        Set(ByVal value As String)
            If _flMColetaDeSangriaE = value Then Exit Property
            ' Assigning the value of one property to another copies only the string at that
            ' moment. After FlMColetaDeSangriaE = FlMColetaDeSangriaA, a later change to A does
            ' not reach E, and E's setter does not run again.
            _flMColetaDeSangriaE = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMColetaDeSangriaI As String
        Get
            Return _flMColetaDeSangriaI
        End Get
        Set(ByVal value As String)
            If _flMColetaDeSangriaI = value Then Exit Property
            _flMColetaDeSangriaI = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMConCorA As String
        Get
            Return _flMConCorA
        End Get
        Set(ByVal value As String)
            If _flMConCorA = value Then Exit Property
            _flMConCorA = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMConCorC As String
        Get
            Return _flMConCorC
        End Get
        Set(ByVal value As String)
            If _flMConCorC = value Then Exit Property
            _flMConCorC = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMConCorE As String
        Get
            Return _flMConCorE
        End Get
        Set(ByVal value As String)
            ' Since the flag only records that something changed, the previous value of FlMConCorE
            ' is gone once this line runs. The setter keeps nothing that could be compared against
            ' later or used to restore the field.
            If _flMConCorE = value Then Exit Property
            _flMConCorE = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMConCorI As String
        Get
            Return _flMConCorI
        End Get
        Set(ByVal value As String)
            If _flMConCorI = value Then Exit Property
            _flMConCorI = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMConferenciaDeColetaDeSangriaA As String
        Get
            Return _flMConferenciaDeColetaDeSangriaA
        End Get
        Set(ByVal value As String)
            If _flMConferenciaDeColetaDeSangriaA = value Then Exit Property
            ' FlMConferenciaDeColetaDeSangriaA and FlMColetaDeSangriaA share part of their names
            ' but have separate fields. Assigning one leaves the other's stored value unchanged.
            _flMConferenciaDeColetaDeSangriaA = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMConferenciaDeColetaDeSangriaC As String
        Get
            Return _flMConferenciaDeColetaDeSangriaC
        End Get
        Set(ByVal value As String)
            If _flMConferenciaDeColetaDeSangriaC = value Then Exit Property
            _flMConferenciaDeColetaDeSangriaC = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMConferenciaDeColetaDeSangriaE As String
        Get
            Return _flMConferenciaDeColetaDeSangriaE
        End Get
        Set(ByVal value As String)
            If _flMConferenciaDeColetaDeSangriaE = value Then Exit Property
            _flMConferenciaDeColetaDeSangriaE = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMConferenciaDeColetaDeSangriaI As String
        Get
            Return _flMConferenciaDeColetaDeSangriaI
        End Get
        Set(ByVal value As String)
            If _flMConferenciaDeColetaDeSangriaI = value Then Exit Property
            _flMConferenciaDeColetaDeSangriaI = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMConPagA As String
        Get
            Return _flMConPagA
        End Get
        Set(ByVal value As String)
            If _flMConPagA = value Then Exit Property
            _flMConPagA = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMConPagC As String
        Get
            Return _flMConPagC
        End Get
        Set(ByVal value As String)
            If _flMConPagC = value Then Exit Property
            _flMConPagC = value
            ' The FlMConPag and FlMContasAPagar groups sit next to each other with similar names.
            ' Each of their eight properties has its own field, and the setter of one never reads
            ' another's.
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMConPagE As String
        Get
            Return _flMConPagE
        End Get
        Set(ByVal value As String)
            If _flMConPagE = value Then Exit Property
            _flMConPagE = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMConPagI As String
        Get
            Return _flMConPagI
        End Get
        Set(ByVal value As String)
            If _flMConPagI = value Then Exit Property
            _flMConPagI = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMContasAPagarA As String
        Get
            Return _flMContasAPagarA
        End Get
        Set(ByVal value As String)
            If _flMContasAPagarA = value Then Exit Property
            ' FlMContasAPagarA and FlPermitidoRelContasAPagar keep separate fields. Assigning "S"
            ' to this one leaves the report flag holding whatever it held before.
            _flMContasAPagarA = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMContasAPagarC As String
        Get
            Return _flMContasAPagarC
        End Get
        Set(ByVal value As String)
            If _flMContasAPagarC = value Then Exit Property
            _flMContasAPagarC = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMContasAPagarE As String
        Get
            Return _flMContasAPagarE
        End Get
        Set(ByVal value As String)
            If _flMContasAPagarE = value Then Exit Property
            _flMContasAPagarE = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMContasAPagarI As String
        Get
            Return _flMContasAPagarI
        End Get
        Set(ByVal value As String)
            If _flMContasAPagarI = value Then Exit Property
            _flMContasAPagarI = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMContasReceberLibJurosI As String
        Get
            Return _flMContasReceberLibJurosI
        End Get
        Set(ByVal value As String)
            If _flMContasReceberLibJurosI = value Then Exit Property
            _flMContasReceberLibJurosI = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMCupomFiscalA As String
        Get
            Return _flMCupomFiscalA
        End Get
        Set(ByVal value As String)
            If _flMCupomFiscalA = value Then Exit Property
            ' FlMCupomFiscalA and FlPermitidoRelCuponsFiscais are separate flags with separate
            ' fields. Changing one neither reads nor alters the other.
            _flMCupomFiscalA = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMCupomFiscalC As String
        Get
            Return _flMCupomFiscalC
        End Get
        Set(ByVal value As String)
            If _flMCupomFiscalC = value Then Exit Property
            _flMCupomFiscalC = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMCupomFiscalE As String
        Get
            Return _flMCupomFiscalE
        End Get
        Set(ByVal value As String)
            If _flMCupomFiscalE = value Then Exit Property
            _flMCupomFiscalE = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMCupomFiscalI As String
        Get
            Return _flMCupomFiscalI
        End Get
        Set(ByVal value As String)
            If _flMCupomFiscalI = value Then Exit Property
            _flMCupomFiscalI = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMDespesasA As String
        Get
            Return _flMDespesasA
        End Get
        Set(ByVal value As String)
            If _flMDespesasA = value Then Exit Property
            ' FlMDespesasA and FlPermitidoRelDespesas also keep separate fields. The setter of
            ' either writes only its own field, plus the shared _icFoiAtualizado.
            _flMDespesasA = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMDespesasC As String
        Get
            Return _flMDespesasC
        End Get
        Set(ByVal value As String)
            If _flMDespesasC = value Then Exit Property
            _flMDespesasC = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMDespesasE As String
        Get
            Return _flMDespesasE
        End Get
        Set(ByVal value As String)
            If _flMDespesasE = value Then Exit Property
            _flMDespesasE = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMDespesasI As String
        Get
            Return _flMDespesasI
        End Get
        Set(ByVal value As String)
            If _flMDespesasI = value Then Exit Property
            _flMDespesasI = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMEmprestimoA As String
        Get
            Return _flMEmprestimoA
        End Get
        Set(ByVal value As String)
            If _flMEmprestimoA = value Then Exit Property
            ' The value arrives ByVal, and .NET strings are immutable. So the field keeps exactly
            ' what was passed, even if the caller later assigns a different string to its own
            ' variable.
            _flMEmprestimoA = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMEmprestimoC As String
        Get
            Return _flMEmprestimoC
        End Get
        Set(ByVal value As String)
            If _flMEmprestimoC = value Then Exit Property
            _flMEmprestimoC = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMEmprestimoE As String
        Get
            Return _flMEmprestimoE
        End Get
        Set(ByVal value As String)
            If _flMEmprestimoE = value Then Exit Property
            _flMEmprestimoE = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMEmprestimoI As String
        Get
            Return _flMEmprestimoI
        End Get
        Set(ByVal value As String)
            If _flMEmprestimoI = value Then Exit Property
            _flMEmprestimoI = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMFecCaiA As String
        Get
            Return _flMFecCaiA
        End Get
        Set(ByVal value As String)
            ' The comparison must come before the assignment. With the two lines swapped, the
            ' field would already equal value at the check, the setter would exit every time, and
            ' this property would never raise _icFoiAtualizado.
            If _flMFecCaiA = value Then Exit Property
            _flMFecCaiA = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMFecCaiC As String
        Get
            Return _flMFecCaiC
        End Get
        Set(ByVal value As String)
            If _flMFecCaiC = value Then Exit Property
            _flMFecCaiC = value
            ' Raising the flag after the store rather than before it makes no difference inside
            ' this setter, since nothing runs between the two lines. What matters is that both run
            ' only once the check has passed.
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMFecCaiE As String
        Get
            Return _flMFecCaiE
        End Get
        Set(ByVal value As String)
            If _flMFecCaiE = value Then Exit Property
            _flMFecCaiE = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMFecCaiI As String
        Get
            Return _flMFecCaiI
        End Get
        Set(ByVal value As String)
            If _flMFecCaiI = value Then Exit Property
            _flMFecCaiI = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMInventarioDeEstoqueA As String
        Get
            Return _flMInventarioDeEstoqueA
        End Get
        Set(ByVal value As String)
            If _flMInventarioDeEstoqueA = value Then Exit Property
            ' FlMInventarioDeEstoqueA is independent of FlPermitidoRelEstoque and
            ' FlPermitidoRelEstoqueDeCombustiveis. Each of the three writes only its own field.
            _flMInventarioDeEstoqueA = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMInventarioDeEstoqueC As String
        Get
            Return _flMInventarioDeEstoqueC
        End Get
        Set(ByVal value As String)
            If _flMInventarioDeEstoqueC = value Then Exit Property
            _flMInventarioDeEstoqueC = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMInventarioDeEstoqueE As String
        Get
            Return _flMInventarioDeEstoqueE
        End Get
        Set(ByVal value As String)
            If _flMInventarioDeEstoqueE = value Then Exit Property
            _flMInventarioDeEstoqueE = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMInventarioDeEstoqueI As String
        Get
            Return _flMInventarioDeEstoqueI
        End Get
        Set(ByVal value As String)
            If _flMInventarioDeEstoqueI = value Then Exit Property
            _flMInventarioDeEstoqueI = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMLanBanA As String
        Get
            Return _flMLanBanA
        End Get
        Set(ByVal value As String)
            If _flMLanBanA = value Then Exit Property
            ' A blank assignment to a field holding "N" counts as a change. "" differs from "N",
            ' so the field becomes "" and the flag is raised. Only a field holding Nothing or ""
            ' treats "" as no change.
            _flMLanBanA = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMLanBanC As String
        Get
            Return _flMLanBanC
        End Get
        Set(ByVal value As String)
            If _flMLanBanC = value Then Exit Property
            _flMLanBanC = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMLanBanE As String
        Get
            Return _flMLanBanE
        End Get
        Set(ByVal value As String)
            If _flMLanBanE = value Then Exit Property
            _flMLanBanE = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMLanBanI As String
        Get
            Return _flMLanBanI
        End Get
        Set(ByVal value As String)
            If _flMLanBanI = value Then Exit Property
            _flMLanBanI = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' This flag has no letter ending. It follows the same rule: it is only stored and marked as
    ''' modified when the value actually changes.
    ''' </summary>
    Public Property FlMLiberarChequeRestricao As String
        Get
            Return _flMLiberarChequeRestricao
        End Get
        Set(ByVal value As String)
            If _flMLiberarChequeRestricao = value Then Exit Property
            _flMLiberarChequeRestricao = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMNotaEntradaA As String
        Get
            Return _flMNotaEntradaA
        End Get
        Set(ByVal value As String)
            If _flMNotaEntradaA = value Then Exit Property
            _flMNotaEntradaA = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMNotaEntradaC As String
        Get
            Return _flMNotaEntradaC
        End Get
        Set(ByVal value As String)
            If _flMNotaEntradaC = value Then Exit Property
            _flMNotaEntradaC = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMNotaEntradaE As String
        Get
            Return _flMNotaEntradaE
        End Get
        Set(ByVal value As String)
            If _flMNotaEntradaE = value Then Exit Property
            _flMNotaEntradaE = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMNotaEntradaI As String
        Get
            Return _flMNotaEntradaI
        End Get
        Set(ByVal value As String)
            If _flMNotaEntradaI = value Then Exit Property
            _flMNotaEntradaI = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMNotaSaidaA As String
        Get
            Return _flMNotaSaidaA
        End Get
        Set(ByVal value As String)
            ' FlMNotaSaidaA and FlMNotaEntradaA are distinct fields. Setting one to "S" leaves the
            ' other at its previous value and only raises the shared flag.
            If _flMNotaSaidaA = value Then Exit Property
            _flMNotaSaidaA = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMNotaSaidaC As String
        Get
            Return _flMNotaSaidaC
        End Get
        Set(ByVal value As String)
            If _flMNotaSaidaC = value Then Exit Property
            _flMNotaSaidaC = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMNotaSaidaE As String
        Get
            Return _flMNotaSaidaE
        End Get
        Set(ByVal value As String)
            If _flMNotaSaidaE = value Then Exit Property
            _flMNotaSaidaE = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMNotaSaidaI As String
        Get
            Return _flMNotaSaidaI
        End Get
        Set(ByVal value As String)
            If _flMNotaSaidaI = value Then Exit Property
            _flMNotaSaidaI = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMOSA As String
        Get
            Return _flMOSA
        End Get
        Set(ByVal value As String)
            If _flMOSA = value Then Exit Property
            ' FlMOSA is used exactly as declared. VB code may also write it in other casing and
            ' reach the same property, but a case-sensitive lookup by name needs this form.
            _flMOSA = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMOSC As String
        Get
            Return _flMOSC
        End Get
        Set(ByVal value As String)
            If _flMOSC = value Then Exit Property
            _flMOSC = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMOSE As String
        Get
            Return _flMOSE
        End Get
        Set(ByVal value As String)
            ' Setting FlMOSE from FlMOSA, as in FlMOSE = FlMOSA, goes through this same check. If
            ' both already hold the same string, nothing is written and the flag stays as it was.
            If _flMOSE = value Then Exit Property
            _flMOSE = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMOSI As String
        Get
            Return _flMOSI
        End Get
        Set(ByVal value As String)
            If _flMOSI = value Then Exit Property
            _flMOSI = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMPagamentosI As String
        Get
            Return _flMPagamentosI
        End Get
        Set(ByVal value As String)
            If _flMPagamentosI = value Then Exit Property
            _flMPagamentosI = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' This property keeps its own backing field, separate from FlPermitidoRelAfericoes. Setting
    ''' one never changes the other.
    ''' </summary>
    Public Property FlMPermitidoAfericoes As String
        Get
            Return _flMPermitidoAfericoes
        End Get
        Set(ByVal value As String)
            If _flMPermitidoAfericoes = value Then Exit Property
            _flMPermitidoAfericoes = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMPosFinI As String
        Get
            Return _flMPosFinI
        End Get
        Set(ByVal value As String)
            If _flMPosFinI = value Then Exit Property
            _flMPosFinI = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMTraEstA As String
        Get
            Return _flMTraEstA
        End Get
        Set(ByVal value As String)
            If _flMTraEstA = value Then Exit Property
            _flMTraEstA = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMTraEstC As String
        Get
            Return _flMTraEstC
        End Get
        Set(ByVal value As String)
            If _flMTraEstC = value Then Exit Property
            _flMTraEstC = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMTraEstE As String
        Get
            Return _flMTraEstE
        End Get
        Set(ByVal value As String)
            If _flMTraEstE = value Then Exit Property
            _flMTraEstE = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlMTraEstI As String
        Get
            Return _flMTraEstI
        End Get
        Set(ByVal value As String)
            If _flMTraEstI = value Then Exit Property
            _flMTraEstI = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' From here to the end of the class, each FlPermitidoRel property is one standalone flag per
    ''' report. A change to any of them raises the same _icFoiAtualizado flag as the other
    ''' properties, so the whole record is treated as modified.
    ''' </summary>
    Public Property FlPermitidoRelAbastecimentos As String
        Get
            Return _flPermitidoRelAbastecimentos
        End Get
        Set(ByVal value As String)
            If _flPermitidoRelAbastecimentos = value Then Exit Property
            ' Report flags follow the same check as the flags above. Assigning the same string
            ' twice in a row raises _icFoiAtualizado at most once, on the first assignment, and
            ' the second exits here.
            _flPermitidoRelAbastecimentos = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlPermitidoRelAfericoes As String
        Get
            Return _flPermitidoRelAfericoes
        End Get
        Set(ByVal value As String)
            If _flPermitidoRelAfericoes = value Then Exit Property
            _flPermitidoRelAfericoes = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlPermitidoRelCaixaGeral As String
        Get
            Return _flPermitidoRelCaixaGeral
        End Get
        Set(ByVal value As String)
            If _flPermitidoRelCaixaGeral = value Then Exit Property
            ' FlPermitidoRelCaixaGeral and FlPermitidoRelCaixasVendasRecebimentos are separate
            ' flags. Allowing one does not allow the other, and each must be set on its own.
            _flPermitidoRelCaixaGeral = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlPermitidoRelCaixasVendasRecebimentos As String
        Get
            Return _flPermitidoRelCaixasVendasRecebimentos
        End Get
        Set(ByVal value As String)
            If _flPermitidoRelCaixasVendasRecebimentos = value Then Exit Property
            _flPermitidoRelCaixasVendasRecebimentos = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlPermitidoRelCapitalDeGiro As String
        Get
            Return _flPermitidoRelCapitalDeGiro
        End Get
        Set(ByVal value As String)
            If _flPermitidoRelCapitalDeGiro = value Then Exit Property
            _flPermitidoRelCapitalDeGiro = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlPermitidoRelCheques As String
        Get
            Return _flPermitidoRelCheques
        End Get
        Set(ByVal value As String)
            If _flPermitidoRelCheques = value Then Exit Property
            ' FlPermitidoRelCheques has no link to FlMLiberarChequeRestricao. The two are stored
            ' in different fields, and neither setter reads the other.
            _flPermitidoRelCheques = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlPermitidoRelClientes As String
        Get
            Return _flPermitidoRelClientes
        End Get
        Set(ByVal value As String)
            If _flPermitidoRelClientes = value Then Exit Property
            _flPermitidoRelClientes = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlPermitidoRelCompras As String
        Get
            Return _flPermitidoRelCompras
        End Get
        Set(ByVal value As String)
            If _flPermitidoRelCompras = value Then Exit Property
            _flPermitidoRelCompras = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlPermitidoRelConciliacaoDosTanques As String
        Get
            Return _flPermitidoRelConciliacaoDosTanques
        End Get
        Set(ByVal value As String)
            If _flPermitidoRelConciliacaoDosTanques = value Then Exit Property
            _flPermitidoRelConciliacaoDosTanques = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlPermitidoRelContasAPagar As String
        Get
            Return _flPermitidoRelContasAPagar
        End Get
        Set(ByVal value As String)
            If _flPermitidoRelContasAPagar = value Then Exit Property
            _flPermitidoRelContasAPagar = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlPermitidoRelContasAReceber As String
        Get
            Return _flPermitidoRelContasAReceber
        End Get
        Set(ByVal value As String)
            If _flPermitidoRelContasAReceber = value Then Exit Property
            ' FlPermitidoRelContasAReceber is independent of FlMContasReceberLibJurosI. Setting
            ' one leaves the other's field untouched.
            _flPermitidoRelContasAReceber = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' The lowercase "e" in "Deentradas" is part of the property name as declared. Code that
    ''' reaches this property by name, such as data binding or reflection, must use the same
    ''' spelling.
    ''' </summary>
    Public Property FlPermitidoRelControleDeentradas As String
        Get
            Return _flPermitidoRelControleDeentradas
        End Get
        Set(ByVal value As String)
            If _flPermitidoRelControleDeentradas = value Then Exit Property
            _flPermitidoRelControleDeentradas = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlPermitidoRelCuponsFiscais As String
        Get
            Return _flPermitidoRelCuponsFiscais
        End Get
        Set(ByVal value As String)
            If _flPermitidoRelCuponsFiscais = value Then Exit Property
            _flPermitidoRelCuponsFiscais = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlPermitidoRelDespesas As String
        Get
            Return _flPermitidoRelDespesas
        End Get
        Set(ByVal value As String)
            If _flPermitidoRelDespesas = value Then Exit Property
            _flPermitidoRelDespesas = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlPermitidoRelEstoque As String
        Get
            Return _flPermitidoRelEstoque
        End Get
        Set(ByVal value As String)
            If _flPermitidoRelEstoque = value Then Exit Property
            ' Clearing this flag by assigning "" when it holds "S" is a real change, so the field
            ' becomes "" and the flag is raised. Assigning "" again afterwards then exits at the
            ' check.
            _flPermitidoRelEstoque = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' This property is separate from FlPermitidoRelEstoque. Each keeps its own backing field, and
    ''' changing one leaves the other as it was.
    ''' </summary>
    Public Property FlPermitidoRelEstoqueDeCombustiveis As String
        Get
            Return _flPermitidoRelEstoqueDeCombustiveis
        End Get
        Set(ByVal value As String)
            If _flPermitidoRelEstoqueDeCombustiveis = value Then Exit Property
            _flPermitidoRelEstoqueDeCombustiveis = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlPermitidoRelFaturamento As String
        Get
            Return _flPermitidoRelFaturamento
        End Get
        Set(ByVal value As String)
            If _flPermitidoRelFaturamento = value Then Exit Property
            ' FlPermitidoRelFaturamento and FlEFaturamentoU keep separate fields. Changing one
            ' leaves the other as it was.
            _flPermitidoRelFaturamento = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlPermitidoRelHistoricoPrecosCombustiveis As String
        Get
            Return _flPermitidoRelHistoricoPrecosCombustiveis
        End Get
        Set(ByVal value As String)
            If _flPermitidoRelHistoricoPrecosCombustiveis = value Then Exit Property
            ' FlPermitidoRelHistoricoPrecosCombustiveis is separate from
            ' FlPermitidoRelEstoqueDeCombustiveis, even though their names share a word. Each is
            ' checked and stored on its own.
            _flPermitidoRelHistoricoPrecosCombustiveis = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlPermitidoRelInadimplencia As String
        Get
            Return _flPermitidoRelInadimplencia
        End Get
        Set(ByVal value As String)
            If _flPermitidoRelInadimplencia = value Then Exit Property
            ' Nothing is treated as different from any non-empty string. With the field holding
            ' "N", assigning Nothing passes this check, stores Nothing and raises the flag, so the
            ' getter then returns Nothing.
            _flPermitidoRelInadimplencia = value
            _icFoiAtualizado = True
        End Set
    End Property

End Class
