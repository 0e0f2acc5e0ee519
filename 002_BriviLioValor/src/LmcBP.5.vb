' Looks up a single daily record by user code, product code and date, and turns the first matching
' database row into an LmcBO. Control passes through an argument guard, an ILmcDAL obtained from
' FabricaDeDados, a permission check through _acessoPermitido with the action "Consultar", the
' query on BDados, one Read, and a long column-by-column copy into the new object. Text columns
' map a database null to String.Empty. Numeric, date and flag columns map it to Nothing, which
' becomes the target type's default. The BDados instance is shared between the query and the new
' LmcBO, and the reader is closed in Finally whatever the outcome.
Imports BriviLio.Valor.Comum.Extensoes
Imports System.Xml.XPath

Partial Public Class LmcBP
    ''' <summary>
    ''' Loads one fuel-stock book entry for a user, product and date, or returns Nothing when the
    ''' query yields no row. The ByRef parameters are never reassigned here, so the caller's
    ''' variables come back unchanged. Only the first returned row is read; any further rows are
    ''' ignored.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtLmc As Date) As LmcBO
        ' Throws only when all three keys are empty, because And requires every test to be true.
        ' For example (0, 0, Nothing) throws, but (0, 0, any real date) passes and the query runs
        ' with zero codes. A DtLmc of Nothing is the Date default, the same value a null Dt_Lmc
        ' column yields below.
        If CdPessoaUsuaria = 0 And CdProduto = 0 And DtLmc = Nothing Then
            ' The guard runs before FabricaDeDados is called, so a rejected call creates no
            ' data-access object and opens no reader. It raises a plain Exception, while the
            ' permission failure below raises ErroGenericoException, so a caller that catches only
            ' ErroGenericoException lets this one pass. The message text is fixed and carries none
            ' of the argument values.
            Throw New Exception("Erro na consulta da Lmc, não foi informado o código para pesquisa")
        End If

        ' The data layer is created before the Try, so a failure here reaches the caller directly
        ' and no reader needs closing.
        Dim _lmcDAL As ILmcDAL = FabricaDeDados.FabricarLmcDAL()
        ' Starts as Nothing so the Finally block can tell whether a reader was ever opened.
        Dim _dr As Common.DbDataReader = Nothing
        ' Stays Nothing when no row matches, and that Nothing is what the method returns.
        Dim _lmcBO As LmcBO = Nothing

        ' When anything inside this block throws, the Catch receives it and throws it again, and
        ' the Finally runs before the exception leaves the method. The order is therefore failure,
        ' Catch, Finally, caller. Code after End Try, including the Return, is skipped on that
        ' path.
        Try
            'Está autorizado a consultar?
            If Not Me._acessoPermitido("Consultar") Then
                ' Raised inside the Try, so the Catch passes it on and the Finally still runs,
                ' with _dr still Nothing.
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader returned here belongs to this method, which must close it. The Finally
            ' block does that on every path.
            _dr = _lmcDAL._obter(Me.BDados, CdPessoaUsuaria, CdProduto, DtLmc)

            ' With no matching row, the object is never built and the method returns Nothing
            ' rather than an empty entry.
            If _dr.Read Then

                ' The entry is built on the same BDados instance the query used.
                _lmcBO = New LmcBO(Me.BDados)
                ' The object can only be reached through the local _lmcBO until the Return, so no
                ' other code sees it while the assignments below fill it. If one column assignment
                ' fails, the fields set before it are lost along with the object, and the caller
                ' gets the exception instead of a partly built entry.
                With _lmcBO

                    ' Every column is tested against DBNull before it is assigned, because
                    ' converting DBNull.Value to a typed property raises an InvalidCastException.
                    ' Each column is read twice, once for the test and once for the value. Columns
                    ' are looked up by name, so the order of these blocks does not matter. A name
                    ' the query does not return makes the reader raise an error.
                    If Not _dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        ' Assigning the reader's Object value directly to a typed property needs
                        ' Option Strict Off, and the conversion then happens at run time. If the
                        ' property is Integer, a stored 42 in any numeric column type arrives as
                        ' 42. Text that cannot be read as a number, such as "abc", raises an
                        ' InvalidCastException here, and the whole load fails rather than skipping
                        ' the field.
                        .CdPessoaUsuaria = _dr.Item("Cd_PessoaUsuaria")
                    Else
                        ' Nothing gives the property's type default. For a numeric key that is 0,
                        ' the same value the guard above treats as not given.
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not _dr.Item("Cd_Produto") Is DBNull.Value Then
                        ' The product code is taken from the row, not copied from the CdProduto
                        ' argument, so the returned object carries whatever value the database
                        ' stored under the matched key. The same holds for CdPessoaUsuaria above
                        ' and DtLmc further down.
                        .CdProduto = _dr.Item("Cd_Produto")
                    Else
                        ' If CdProduto is a numeric property, a null column leaves it at 0. A
                        ' caller that passed 0 as the product code and got an entry back cannot
                        ' tell from CdProduto alone whether the stored code was 0 or null.
                        .CdProduto = Nothing
                    End If

                    ' Text columns fall back to String.Empty, not Nothing, so callers can use the
                    ' observation fields without a null check.
                    If Not _dr.Item("Ds_Observacao1") Is DBNull.Value Then
                        ' The text is copied as returned, with no trimming or length check in this
                        ' method, so trailing spaces and line breaks in the stored observation
                        ' reach the property unchanged.
                        .DsObservacao1 = _dr.Item("Ds_Observacao1")
                    Else
                        ' For example, a row whose Ds_Observacao1 is null gives DsObservacao1 = ""
                        ' and DsObservacao1.Length = 0, where a Nothing value would have raised a
                        ' NullReferenceException on .Length.
                        .DsObservacao1 = String.Empty
                    End If

                    If Not _dr.Item("Ds_Observacao2") Is DBNull.Value Then
                        ' The five observation blocks do not depend on each other. A row with only
                        ' Ds_Observacao2 filled gives "" for DsObservacao1, 3, 4 and 5 and the
                        ' stored text for DsObservacao2, and no value moves between slots.
                        .DsObservacao2 = _dr.Item("Ds_Observacao2")
                    Else
                        .DsObservacao2 = String.Empty
                    End If

                    If Not _dr.Item("Ds_Observacao3") Is DBNull.Value Then
                        .DsObservacao3 = _dr.Item("Ds_Observacao3")
                    Else
                        .DsObservacao3 = String.Empty
                    End If

                    If Not _dr.Item("Ds_Observacao4") Is DBNull.Value Then
                        .DsObservacao4 = _dr.Item("Ds_Observacao4")
                    Else
                        .DsObservacao4 = String.Empty
                    End If

                    If Not _dr.Item("Ds_Observacao5") Is DBNull.Value Then
                        .DsObservacao5 = _dr.Item("Ds_Observacao5")
                    Else
                        .DsObservacao5 = String.Empty
                    End If

                    ' Ds_Precos gets the same empty-text default as the observations.
                    If Not _dr.Item("Ds_Precos") Is DBNull.Value Then
                        ' Ds_Precos arrives as one value and is stored whole. This method does not
                        ' split, parse or validate it, so any structure inside the text is left to
                        ' the code that reads DsPrecos.
                        .DsPrecos = _dr.Item("Ds_Precos")
                    Else
                        .DsPrecos = String.Empty
                    End If

                    ' A null date becomes the Date default, so callers cannot tell a missing book
                    ' date from an unset one.
                    If Not _dr.Item("Dt_Lmc") Is DBNull.Value Then
                        ' The stored value is copied with any time part it has, and nothing here
                        ' truncates it to midnight. If the column holds 10:30 on a given day,
                        ' DtLmc keeps 10:30, and an equality test against a date-only value for
                        ' that day would not match.
                        .DtLmc = _dr.Item("Dt_Lmc")
                    Else
                        ' The Date default is 1 January of year 1 at 00:00:00, equal to
                        ' Date.MinValue. Compared with = Nothing in Visual Basic it tests True,
                        ' which is the same comparison the opening guard makes on the DtLmc
                        ' argument.
                        .DtLmc = Nothing
                    End If

                    ' The six invoice dates Dt_NF1 to Dt_NF6 correspond by index to No_NF1 to
                    ' No_NF6 and Qt_VolumeRec1 to Qt_VolumeRec6 below. Each one falls back
                    ' separately to Nothing.
                    If Not _dr.Item("Dt_NF1") Is DBNull.Value Then
                        ' Invoice slot 1 is read here and again in the No_NF1 and Qt_VolumeRec1
                        ' blocks. The three values are assigned separately, so nothing ensures
                        ' that a filled date comes with a filled number or volume.
                        .DtNF1 = _dr.Item("Dt_NF1")
                    Else
                        ' An unused slot reads as Date.MinValue. A caller can detect it with DtNF1
                        ' = Nothing or with DtNF1 = Date.MinValue, and both are True for a null
                        ' column.
                        .DtNF1 = Nothing
                    End If

                    If Not _dr.Item("Dt_NF2") Is DBNull.Value Then
                        ' Invoice slot 2 is read even when slot 1 is null. The slots are not
                        ' packed, so a row with a null Dt_NF1 and a filled Dt_NF2 keeps the gap at
                        ' slot 1 exactly as loaded.
                        .DtNF2 = _dr.Item("Dt_NF2")
                    Else
                        .DtNF2 = Nothing
                    End If

                    If Not _dr.Item("Dt_NF3") Is DBNull.Value Then
                        .DtNF3 = _dr.Item("Dt_NF3")
                    Else
                        .DtNF3 = Nothing
                    End If

                    If Not _dr.Item("Dt_NF4") Is DBNull.Value Then
                        .DtNF4 = _dr.Item("Dt_NF4")
                    Else
                        .DtNF4 = Nothing
                    End If

                    If Not _dr.Item("Dt_NF5") Is DBNull.Value Then
                        .DtNF5 = _dr.Item("Dt_NF5")
                    Else
                        .DtNF5 = Nothing
                    End If

                    If Not _dr.Item("Dt_NF6") Is DBNull.Value Then
                        .DtNF6 = _dr.Item("Dt_NF6")
                    Else
                        .DtNF6 = Nothing
                    End If

                    ' A null flag becomes the type default of IcSincronizado, which is False if
                    ' the property is Boolean.
                    If Not _dr.Item("Ic_Sincronizado") Is DBNull.Value Then
                        ' With a Boolean target, Visual Basic's run-time conversion turns a
                        ' numeric 0 into False and any other number into True, and it also accepts
                        ' the strings "True" and "False". A bit column holding 1 therefore gives
                        ' True.
                        .IcSincronizado = _dr.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    ' The six opening-stock names per tank default to String.Empty, while the
                    ' quantities Qt_EstAbeTanq1 to 6 for the same tanks default to Nothing.
                    If Not _dr.Item("Nm_EstAbeTanq1") Is DBNull.Value Then
                        ' The name for tank 1 is copied as stored. It is linked to Qt_EstAbeTanq1
                        ' only by the shared index, and nothing here checks that a name exists
                        ' when a quantity does.
                        .NmEstAbeTanq1 = _dr.Item("Nm_EstAbeTanq1")
                    Else
                        ' For example, a row with Qt_EstAbeTanq1 = 1500 and a null Nm_EstAbeTanq1
                        ' yields an object whose NmEstAbeTanq1 is "" while QtEstAbeTanq1 still
                        ' holds 1500.
                        .NmEstAbeTanq1 = String.Empty
                    End If

                    If Not _dr.Item("Nm_EstAbeTanq2") Is DBNull.Value Then
                        .NmEstAbeTanq2 = _dr.Item("Nm_EstAbeTanq2")
                    Else
                        .NmEstAbeTanq2 = String.Empty
                    End If

                    If Not _dr.Item("Nm_EstAbeTanq3") Is DBNull.Value Then
                        .NmEstAbeTanq3 = _dr.Item("Nm_EstAbeTanq3")
                    Else
                        .NmEstAbeTanq3 = String.Empty
                    End If

                    If Not _dr.Item("Nm_EstAbeTanq4") Is DBNull.Value Then
                        .NmEstAbeTanq4 = _dr.Item("Nm_EstAbeTanq4")
                    Else
                        .NmEstAbeTanq4 = String.Empty
                    End If

                    If Not _dr.Item("Nm_EstAbeTanq5") Is DBNull.Value Then
                        .NmEstAbeTanq5 = _dr.Item("Nm_EstAbeTanq5")
                    Else
                        .NmEstAbeTanq5 = String.Empty
                    End If

                    If Not _dr.Item("Nm_EstAbeTanq6") Is DBNull.Value Then
                        .NmEstAbeTanq6 = _dr.Item("Nm_EstAbeTanq6")
                    Else
                        .NmEstAbeTanq6 = String.Empty
                    End If

                    ' The closing-stock names follow the same six-tank layout and empty-text
                    ' default as the opening ones.
                    If Not _dr.Item("Nm_EstFecTanq1") Is DBNull.Value Then
                        ' Closing tank 1 is read independently of opening tank 1. An opening name
                        ' can be filled while the closing one comes back as "" in the same entry,
                        ' or the other way round.
                        .NmEstFecTanq1 = _dr.Item("Nm_EstFecTanq1")
                    Else
                        .NmEstFecTanq1 = String.Empty
                    End If

                    If Not _dr.Item("Nm_EstFecTanq2") Is DBNull.Value Then
                        .NmEstFecTanq2 = _dr.Item("Nm_EstFecTanq2")
                    Else
                        .NmEstFecTanq2 = String.Empty
                    End If

                    If Not _dr.Item("Nm_EstFecTanq3") Is DBNull.Value Then
                        .NmEstFecTanq3 = _dr.Item("Nm_EstFecTanq3")
                    Else
                        .NmEstFecTanq3 = String.Empty
                    End If

                    If Not _dr.Item("Nm_EstFecTanq4") Is DBNull.Value Then
                        .NmEstFecTanq4 = _dr.Item("Nm_EstFecTanq4")
                    Else
                        .NmEstFecTanq4 = String.Empty
                    End If

                    If Not _dr.Item("Nm_EstFecTanq5") Is DBNull.Value Then
                        .NmEstFecTanq5 = _dr.Item("Nm_EstFecTanq5")
                    Else
                        .NmEstFecTanq5 = String.Empty
                    End If

                    If Not _dr.Item("Nm_EstFecTanq6") Is DBNull.Value Then
                        .NmEstFecTanq6 = _dr.Item("Nm_EstFecTanq6")
                    Else
                        .NmEstFecTanq6 = String.Empty
                    End If

                    ' The nozzle columns are read in text-sort order (1, 10 to 19, 2, 20, 3 to 9).
                    ' This has no effect because each one is fetched by name. There are twenty
                    ' slots, and No_EncAbe, No_EncFec, No_Tanque, Qt_Afericoes and Qt_Venda use
                    ' the same numbering.
                    If Not _dr.Item("No_Bico1") Is DBNull.Value Then
                        ' If NoBico1 is numeric, a null nozzle number and a stored 0 both give 0.
                        ' Code that decides from NoBico1 alone whether slot 1 is in use sees the
                        ' two cases as one.
                        .NoBico1 = _dr.Item("No_Bico1")
                    Else
                        .NoBico1 = Nothing
                    End If

                    If Not _dr.Item("No_Bico10") Is DBNull.Value Then
                        .NoBico10 = _dr.Item("No_Bico10")
                    Else
                        .NoBico10 = Nothing
                    End If

                    If Not _dr.Item("No_Bico11") Is DBNull.Value Then
                        .NoBico11 = _dr.Item("No_Bico11")
                    Else
                        .NoBico11 = Nothing
                    End If

                    If Not _dr.Item("No_Bico12") Is DBNull.Value Then
                        .NoBico12 = _dr.Item("No_Bico12")
                    Else
                        .NoBico12 = Nothing
                    End If

                    If Not _dr.Item("No_Bico13") Is DBNull.Value Then
                        .NoBico13 = _dr.Item("No_Bico13")
                    Else
                        .NoBico13 = Nothing
                    End If

                    If Not _dr.Item("No_Bico14") Is DBNull.Value Then
                        .NoBico14 = _dr.Item("No_Bico14")
                    Else
                        .NoBico14 = Nothing
                    End If

                    If Not _dr.Item("No_Bico15") Is DBNull.Value Then
                        .NoBico15 = _dr.Item("No_Bico15")
                    Else
                        .NoBico15 = Nothing
                    End If

                    If Not _dr.Item("No_Bico16") Is DBNull.Value Then
                        .NoBico16 = _dr.Item("No_Bico16")
                    Else
                        .NoBico16 = Nothing
                    End If

                    If Not _dr.Item("No_Bico17") Is DBNull.Value Then
                        .NoBico17 = _dr.Item("No_Bico17")
                    Else
                        .NoBico17 = Nothing
                    End If

                    If Not _dr.Item("No_Bico18") Is DBNull.Value Then
                        .NoBico18 = _dr.Item("No_Bico18")
                    Else
                        .NoBico18 = Nothing
                    End If

                    If Not _dr.Item("No_Bico19") Is DBNull.Value Then
                        .NoBico19 = _dr.Item("No_Bico19")
                    Else
                        .NoBico19 = Nothing
                    End If

                    If Not _dr.Item("No_Bico2") Is DBNull.Value Then
                        .NoBico2 = _dr.Item("No_Bico2")
                    Else
                        .NoBico2 = Nothing
                    End If

                    If Not _dr.Item("No_Bico20") Is DBNull.Value Then
                        .NoBico20 = _dr.Item("No_Bico20")
                    Else
                        .NoBico20 = Nothing
                    End If

                    If Not _dr.Item("No_Bico3") Is DBNull.Value Then
                        .NoBico3 = _dr.Item("No_Bico3")
                    Else
                        .NoBico3 = Nothing
                    End If

                    If Not _dr.Item("No_Bico4") Is DBNull.Value Then
                        .NoBico4 = _dr.Item("No_Bico4")
                    Else
                        .NoBico4 = Nothing
                    End If

                    If Not _dr.Item("No_Bico5") Is DBNull.Value Then
                        .NoBico5 = _dr.Item("No_Bico5")
                    Else
                        .NoBico5 = Nothing
                    End If

                    If Not _dr.Item("No_Bico6") Is DBNull.Value Then
                        .NoBico6 = _dr.Item("No_Bico6")
                    Else
                        .NoBico6 = Nothing
                    End If

                    If Not _dr.Item("No_Bico7") Is DBNull.Value Then
                        .NoBico7 = _dr.Item("No_Bico7")
                    Else
                        .NoBico7 = Nothing
                    End If

                    If Not _dr.Item("No_Bico8") Is DBNull.Value Then
                        .NoBico8 = _dr.Item("No_Bico8")
                    Else
                        .NoBico8 = Nothing
                    End If

                    If Not _dr.Item("No_Bico9") Is DBNull.Value Then
                        .NoBico9 = _dr.Item("No_Bico9")
                    Else
                        .NoBico9 = Nothing
                    End If

                    ' The opening meter readings No_EncAbe1 to 20 match the nozzle slots by index.
                    ' A null reading becomes the type default, not an empty marker.
                    If Not _dr.Item("No_EncAbe1") Is DBNull.Value Then
                        ' This method does no rounding of its own, but the run-time conversion
                        ' rounds when the column is fractional and the property is integral. For
                        ' example, 10250.5 becomes 10250 and 10251.5 becomes 10252, because Visual
                        ' Basic rounds half to even.
                        .NoEncAbe1 = _dr.Item("No_EncAbe1")
                    Else
                        .NoEncAbe1 = Nothing
                    End If

                    If Not _dr.Item("No_EncAbe10") Is DBNull.Value Then
                        ' Slot 10 uses the same conversion as slot 1. If the property is integral,
                        ' a column value too large for its type raises an OverflowException here,
                        ' and the load stops with no entry returned.
                        .NoEncAbe10 = _dr.Item("No_EncAbe10")
                    Else
                        .NoEncAbe10 = Nothing
                    End If

                    If Not _dr.Item("No_EncAbe11") Is DBNull.Value Then
                        .NoEncAbe11 = _dr.Item("No_EncAbe11")
                    Else
                        .NoEncAbe11 = Nothing
                    End If

                    If Not _dr.Item("No_EncAbe12") Is DBNull.Value Then
                        .NoEncAbe12 = _dr.Item("No_EncAbe12")
                    Else
                        .NoEncAbe12 = Nothing
                    End If

                    If Not _dr.Item("No_EncAbe13") Is DBNull.Value Then
                        .NoEncAbe13 = _dr.Item("No_EncAbe13")
                    Else
                        .NoEncAbe13 = Nothing
                    End If

                    If Not _dr.Item("No_EncAbe14") Is DBNull.Value Then
                        .NoEncAbe14 = _dr.Item("No_EncAbe14")
                    Else
                        .NoEncAbe14 = Nothing
                    End If

                    If Not _dr.Item("No_EncAbe15") Is DBNull.Value Then
                        .NoEncAbe15 = _dr.Item("No_EncAbe15")
                    Else
                        .NoEncAbe15 = Nothing
                    End If

                    If Not _dr.Item("No_EncAbe16") Is DBNull.Value Then
                        .NoEncAbe16 = _dr.Item("No_EncAbe16")
                    Else
                        .NoEncAbe16 = Nothing
                    End If

                    If Not _dr.Item("No_EncAbe17") Is DBNull.Value Then
                        .NoEncAbe17 = _dr.Item("No_EncAbe17")
                    Else
                        .NoEncAbe17 = Nothing
                    End If

                    If Not _dr.Item("No_EncAbe18") Is DBNull.Value Then
                        .NoEncAbe18 = _dr.Item("No_EncAbe18")
                    Else
                        .NoEncAbe18 = Nothing
                    End If

                    If Not _dr.Item("No_EncAbe19") Is DBNull.Value Then
                        .NoEncAbe19 = _dr.Item("No_EncAbe19")
                    Else
                        .NoEncAbe19 = Nothing
                    End If

                    If Not _dr.Item("No_EncAbe2") Is DBNull.Value Then
                        .NoEncAbe2 = _dr.Item("No_EncAbe2")
                    Else
                        .NoEncAbe2 = Nothing
                    End If

                    If Not _dr.Item("No_EncAbe20") Is DBNull.Value Then
                        .NoEncAbe20 = _dr.Item("No_EncAbe20")
                    Else
                        .NoEncAbe20 = Nothing
                    End If

                    If Not _dr.Item("No_EncAbe3") Is DBNull.Value Then
                        .NoEncAbe3 = _dr.Item("No_EncAbe3")
                    Else
                        .NoEncAbe3 = Nothing
                    End If

                    If Not _dr.Item("No_EncAbe4") Is DBNull.Value Then
                        .NoEncAbe4 = _dr.Item("No_EncAbe4")
                    Else
                        .NoEncAbe4 = Nothing
                    End If

                    If Not _dr.Item("No_EncAbe5") Is DBNull.Value Then
                        .NoEncAbe5 = _dr.Item("No_EncAbe5")
                    Else
                        .NoEncAbe5 = Nothing
                    End If

                    If Not _dr.Item("No_EncAbe6") Is DBNull.Value Then
                        .NoEncAbe6 = _dr.Item("No_EncAbe6")
                    Else
                        .NoEncAbe6 = Nothing
                    End If

                    If Not _dr.Item("No_EncAbe7") Is DBNull.Value Then
                        .NoEncAbe7 = _dr.Item("No_EncAbe7")
                    Else
                        .NoEncAbe7 = Nothing
                    End If

                    If Not _dr.Item("No_EncAbe8") Is DBNull.Value Then
                        .NoEncAbe8 = _dr.Item("No_EncAbe8")
                    Else
                        .NoEncAbe8 = Nothing
                    End If

                    If Not _dr.Item("No_EncAbe9") Is DBNull.Value Then
                        .NoEncAbe9 = _dr.Item("No_EncAbe9")
                    Else
                        .NoEncAbe9 = Nothing
                    End If

                    ' The closing meter readings No_EncFec1 to 20 pair by index with the opening
                    ' ones above.
                    If Not _dr.Item("No_EncFec1") Is DBNull.Value Then
                        ' Opening and closing readings are assigned on their own. A row with
                        ' No_EncAbe1 = 10250 and a null No_EncFec1 gives NoEncAbe1 = 10250 and
                        ' NoEncFec1 at the type default, and the two are not checked against each
                        ' other.
                        .NoEncFec1 = _dr.Item("No_EncFec1")
                    Else
                        .NoEncFec1 = Nothing
                    End If

                    If Not _dr.Item("No_EncFec10") Is DBNull.Value Then
                        ' The closing reading for slot 10 is assigned whether or not No_Bico10 is
                        ' set, so a slot with no nozzle number can still carry readings after the
                        ' load.
                        .NoEncFec10 = _dr.Item("No_EncFec10")
                    Else
                        .NoEncFec10 = Nothing
                    End If

                    If Not _dr.Item("No_EncFec11") Is DBNull.Value Then
                        .NoEncFec11 = _dr.Item("No_EncFec11")
                    Else
                        .NoEncFec11 = Nothing
                    End If

                    If Not _dr.Item("No_EncFec12") Is DBNull.Value Then
                        .NoEncFec12 = _dr.Item("No_EncFec12")
                    Else
                        .NoEncFec12 = Nothing
                    End If

                    If Not _dr.Item("No_EncFec13") Is DBNull.Value Then
                        .NoEncFec13 = _dr.Item("No_EncFec13")
                    Else
                        .NoEncFec13 = Nothing
                    End If

                    If Not _dr.Item("No_EncFec14") Is DBNull.Value Then
                        .NoEncFec14 = _dr.Item("No_EncFec14")
                    Else
                        .NoEncFec14 = Nothing
                    End If

                    If Not _dr.Item("No_EncFec15") Is DBNull.Value Then
                        .NoEncFec15 = _dr.Item("No_EncFec15")
                    Else
                        .NoEncFec15 = Nothing
                    End If

                    If Not _dr.Item("No_EncFec16") Is DBNull.Value Then
                        .NoEncFec16 = _dr.Item("No_EncFec16")
                    Else
                        .NoEncFec16 = Nothing
                    End If

                    If Not _dr.Item("No_EncFec17") Is DBNull.Value Then
                        .NoEncFec17 = _dr.Item("No_EncFec17")
                    Else
                        .NoEncFec17 = Nothing
                    End If

                    If Not _dr.Item("No_EncFec18") Is DBNull.Value Then
                        .NoEncFec18 = _dr.Item("No_EncFec18")
                    Else
                        .NoEncFec18 = Nothing
                    End If

                    If Not _dr.Item("No_EncFec19") Is DBNull.Value Then
                        .NoEncFec19 = _dr.Item("No_EncFec19")
                    Else
                        .NoEncFec19 = Nothing
                    End If

                    If Not _dr.Item("No_EncFec2") Is DBNull.Value Then
                        .NoEncFec2 = _dr.Item("No_EncFec2")
                    Else
                        .NoEncFec2 = Nothing
                    End If

                    If Not _dr.Item("No_EncFec20") Is DBNull.Value Then
                        .NoEncFec20 = _dr.Item("No_EncFec20")
                    Else
                        .NoEncFec20 = Nothing
                    End If

                    If Not _dr.Item("No_EncFec3") Is DBNull.Value Then
                        .NoEncFec3 = _dr.Item("No_EncFec3")
                    Else
                        .NoEncFec3 = Nothing
                    End If

                    If Not _dr.Item("No_EncFec4") Is DBNull.Value Then
                        .NoEncFec4 = _dr.Item("No_EncFec4")
                    Else
                        .NoEncFec4 = Nothing
                    End If

                    If Not _dr.Item("No_EncFec5") Is DBNull.Value Then
                        .NoEncFec5 = _dr.Item("No_EncFec5")
                    Else
                        .NoEncFec5 = Nothing
                    End If

                    If Not _dr.Item("No_EncFec6") Is DBNull.Value Then
                        .NoEncFec6 = _dr.Item("No_EncFec6")
                    Else
                        .NoEncFec6 = Nothing
                    End If

                    If Not _dr.Item("No_EncFec7") Is DBNull.Value Then
                        .NoEncFec7 = _dr.Item("No_EncFec7")
                    Else
                        .NoEncFec7 = Nothing
                    End If

                    If Not _dr.Item("No_EncFec8") Is DBNull.Value Then
                        .NoEncFec8 = _dr.Item("No_EncFec8")
                    Else
                        .NoEncFec8 = Nothing
                    End If

                    If Not _dr.Item("No_EncFec9") Is DBNull.Value Then
                        .NoEncFec9 = _dr.Item("No_EncFec9")
                    Else
                        .NoEncFec9 = Nothing
                    End If

                    ' The invoice numbers default to Nothing, while the invoice dates use the Date
                    ' default. Both give a value-type zero, not a null, if the properties are
                    ' value types.
                    If Not _dr.Item("No_NF1") Is DBNull.Value Then
                        ' The invoice number goes through run-time conversion to the type of
                        ' NoNF1. If that type is numeric and the column holds text with leading
                        ' zeros, such as "000123", the value becomes 123 and the zeros are lost.
                        ' If the type is String, they are kept.
                        .NoNF1 = _dr.Item("No_NF1")
                    Else
                        .NoNF1 = Nothing
                    End If

                    If Not _dr.Item("No_NF2") Is DBNull.Value Then
                        .NoNF2 = _dr.Item("No_NF2")
                    Else
                        .NoNF2 = Nothing
                    End If

                    If Not _dr.Item("No_NF3") Is DBNull.Value Then
                        .NoNF3 = _dr.Item("No_NF3")
                    Else
                        .NoNF3 = Nothing
                    End If

                    If Not _dr.Item("No_NF4") Is DBNull.Value Then
                        .NoNF4 = _dr.Item("No_NF4")
                    Else
                        .NoNF4 = Nothing
                    End If

                    If Not _dr.Item("No_NF5") Is DBNull.Value Then
                        .NoNF5 = _dr.Item("No_NF5")
                    Else
                        .NoNF5 = Nothing
                    End If

                    If Not _dr.Item("No_NF6") Is DBNull.Value Then
                        .NoNF6 = _dr.Item("No_NF6")
                    Else
                        .NoNF6 = Nothing
                    End If

                    ' A null page number becomes the type default, 0 for a numeric property.
                    If Not _dr.Item("No_Pagina") Is DBNull.Value Then
                        ' The page number is copied as stored. Nothing in this method assigns it,
                        ' increments it or checks it against other entries.
                        .NoPagina = _dr.Item("No_Pagina")
                    Else
                        .NoPagina = Nothing
                    End If

                    ' The discharge tanks No_TanqDes1 to 6 default to Nothing, unlike the
                    ' per-nozzle No_Tanque fields below, which default to String.Empty.
                    If Not _dr.Item("No_TanqDes1") Is DBNull.Value Then
                        ' The six discharge-tank slots have the same count as the invoice dates,
                        ' numbers and received volumes. Each slot is read separately, and this
                        ' method does not check that a slot with a received volume also names a
                        ' tank.
                        .NoTanqDes1 = _dr.Item("No_TanqDes1")
                    Else
                        .NoTanqDes1 = Nothing
                    End If

                    If Not _dr.Item("No_TanqDes2") Is DBNull.Value Then
                        .NoTanqDes2 = _dr.Item("No_TanqDes2")
                    Else
                        .NoTanqDes2 = Nothing
                    End If

                    If Not _dr.Item("No_TanqDes3") Is DBNull.Value Then
                        .NoTanqDes3 = _dr.Item("No_TanqDes3")
                    Else
                        .NoTanqDes3 = Nothing
                    End If

                    If Not _dr.Item("No_TanqDes4") Is DBNull.Value Then
                        .NoTanqDes4 = _dr.Item("No_TanqDes4")
                    Else
                        .NoTanqDes4 = Nothing
                    End If

                    If Not _dr.Item("No_TanqDes5") Is DBNull.Value Then
                        .NoTanqDes5 = _dr.Item("No_TanqDes5")
                    Else
                        .NoTanqDes5 = Nothing
                    End If

                    If Not _dr.Item("No_TanqDes6") Is DBNull.Value Then
                        .NoTanqDes6 = _dr.Item("No_TanqDes6")
                    Else
                        .NoTanqDes6 = Nothing
                    End If

                    ' The per-nozzle tank fields default to String.Empty, so the twenty No_Tanque
                    ' slots are never left null after this load.
                    If Not _dr.Item("No_Tanque1") Is DBNull.Value Then
                        ' If NoTanque1 is a String, the run-time conversion turns a numeric column
                        ' value into its text form, so 3 becomes "3". A null gives "", so string
                        ' calls on the slot need no null test.
                        .NoTanque1 = _dr.Item("No_Tanque1")
                    Else
                        .NoTanque1 = String.Empty
                    End If

                    If Not _dr.Item("No_Tanque10") Is DBNull.Value Then
                        .NoTanque10 = _dr.Item("No_Tanque10")
                    Else
                        .NoTanque10 = String.Empty
                    End If

                    If Not _dr.Item("No_Tanque11") Is DBNull.Value Then
                        .NoTanque11 = _dr.Item("No_Tanque11")
                    Else
                        .NoTanque11 = String.Empty
                    End If

                    If Not _dr.Item("No_Tanque12") Is DBNull.Value Then
                        .NoTanque12 = _dr.Item("No_Tanque12")
                    Else
                        .NoTanque12 = String.Empty
                    End If

                    If Not _dr.Item("No_Tanque13") Is DBNull.Value Then
                        .NoTanque13 = _dr.Item("No_Tanque13")
                    Else
                        .NoTanque13 = String.Empty
                    End If

                    If Not _dr.Item("No_Tanque14") Is DBNull.Value Then
                        .NoTanque14 = _dr.Item("No_Tanque14")
                    Else
                        .NoTanque14 = String.Empty
                    End If

                    If Not _dr.Item("No_Tanque15") Is DBNull.Value Then
                        .NoTanque15 = _dr.Item("No_Tanque15")
                    Else
                        .NoTanque15 = String.Empty
                    End If

                    If Not _dr.Item("No_Tanque16") Is DBNull.Value Then
                        .NoTanque16 = _dr.Item("No_Tanque16")
                    Else
                        .NoTanque16 = String.Empty
                    End If

                    If Not _dr.Item("No_Tanque17") Is DBNull.Value Then
                        .NoTanque17 = _dr.Item("No_Tanque17")
                    Else
                        .NoTanque17 = String.Empty
                    End If

                    If Not _dr.Item("No_Tanque18") Is DBNull.Value Then
                        .NoTanque18 = _dr.Item("No_Tanque18")
                    Else
                        .NoTanque18 = String.Empty
                    End If

                    If Not _dr.Item("No_Tanque19") Is DBNull.Value Then
                        .NoTanque19 = _dr.Item("No_Tanque19")
                    Else
                        .NoTanque19 = String.Empty
                    End If

                    If Not _dr.Item("No_Tanque2") Is DBNull.Value Then
                        .NoTanque2 = _dr.Item("No_Tanque2")
                    Else
                        .NoTanque2 = String.Empty
                    End If

                    If Not _dr.Item("No_Tanque20") Is DBNull.Value Then
                        .NoTanque20 = _dr.Item("No_Tanque20")
                    Else
                        .NoTanque20 = String.Empty
                    End If

                    If Not _dr.Item("No_Tanque3") Is DBNull.Value Then
                        .NoTanque3 = _dr.Item("No_Tanque3")
                    Else
                        .NoTanque3 = String.Empty
                    End If

                    If Not _dr.Item("No_Tanque4") Is DBNull.Value Then
                        .NoTanque4 = _dr.Item("No_Tanque4")
                    Else
                        .NoTanque4 = String.Empty
                    End If

                    If Not _dr.Item("No_Tanque5") Is DBNull.Value Then
                        .NoTanque5 = _dr.Item("No_Tanque5")
                    Else
                        .NoTanque5 = String.Empty
                    End If

                    If Not _dr.Item("No_Tanque6") Is DBNull.Value Then
                        .NoTanque6 = _dr.Item("No_Tanque6")
                    Else
                        .NoTanque6 = String.Empty
                    End If

                    If Not _dr.Item("No_Tanque7") Is DBNull.Value Then
                        .NoTanque7 = _dr.Item("No_Tanque7")
                    Else
                        .NoTanque7 = String.Empty
                    End If

                    If Not _dr.Item("No_Tanque8") Is DBNull.Value Then
                        .NoTanque8 = _dr.Item("No_Tanque8")
                    Else
                        .NoTanque8 = String.Empty
                    End If

                    If Not _dr.Item("No_Tanque9") Is DBNull.Value Then
                        .NoTanque9 = _dr.Item("No_Tanque9")
                    Else
                        .NoTanque9 = String.Empty
                    End If

                    ' The calibration quantities for the twenty nozzles fall back to Nothing one
                    ' by one, so a partly filled row keeps its non-null values.
                    If Not _dr.Item("Qt_Afericoes1") Is DBNull.Value Then
                        ' The calibration quantity is stored beside the sale for the same slot,
                        ' Qt_Venda1. It is not subtracted from that sale or added to it here.
                        .QtAfericoes1 = _dr.Item("Qt_Afericoes1")
                    Else
                        .QtAfericoes1 = Nothing
                    End If

                    If Not _dr.Item("Qt_Afericoes10") Is DBNull.Value Then
                        ' Slot 10's calibration value is copied on its own, and a negative stored
                        ' value keeps its sign. Nothing here limits it to zero or above.
                        .QtAfericoes10 = _dr.Item("Qt_Afericoes10")
                    Else
                        .QtAfericoes10 = Nothing
                    End If

                    If Not _dr.Item("Qt_Afericoes11") Is DBNull.Value Then
                        .QtAfericoes11 = _dr.Item("Qt_Afericoes11")
                    Else
                        .QtAfericoes11 = Nothing
                    End If

                    If Not _dr.Item("Qt_Afericoes12") Is DBNull.Value Then
                        .QtAfericoes12 = _dr.Item("Qt_Afericoes12")
                    Else
                        .QtAfericoes12 = Nothing
                    End If

                    If Not _dr.Item("Qt_Afericoes13") Is DBNull.Value Then
                        .QtAfericoes13 = _dr.Item("Qt_Afericoes13")
                    Else
                        .QtAfericoes13 = Nothing
                    End If

                    If Not _dr.Item("Qt_Afericoes14") Is DBNull.Value Then
                        .QtAfericoes14 = _dr.Item("Qt_Afericoes14")
                    Else
                        .QtAfericoes14 = Nothing
                    End If

                    If Not _dr.Item("Qt_Afericoes15") Is DBNull.Value Then
                        .QtAfericoes15 = _dr.Item("Qt_Afericoes15")
                    Else
                        .QtAfericoes15 = Nothing
                    End If

                    If Not _dr.Item("Qt_Afericoes16") Is DBNull.Value Then
                        .QtAfericoes16 = _dr.Item("Qt_Afericoes16")
                    Else
                        .QtAfericoes16 = Nothing
                    End If

                    If Not _dr.Item("Qt_Afericoes17") Is DBNull.Value Then
                        .QtAfericoes17 = _dr.Item("Qt_Afericoes17")
                    Else
                        .QtAfericoes17 = Nothing
                    End If

                    If Not _dr.Item("Qt_Afericoes18") Is DBNull.Value Then
                        .QtAfericoes18 = _dr.Item("Qt_Afericoes18")
                    Else
                        .QtAfericoes18 = Nothing
                    End If

                    If Not _dr.Item("Qt_Afericoes19") Is DBNull.Value Then
                        .QtAfericoes19 = _dr.Item("Qt_Afericoes19")
                    Else
                        .QtAfericoes19 = Nothing
                    End If

                    If Not _dr.Item("Qt_Afericoes2") Is DBNull.Value Then
                        .QtAfericoes2 = _dr.Item("Qt_Afericoes2")
                    Else
                        .QtAfericoes2 = Nothing
                    End If

                    If Not _dr.Item("Qt_Afericoes20") Is DBNull.Value Then
                        .QtAfericoes20 = _dr.Item("Qt_Afericoes20")
                    Else
                        .QtAfericoes20 = Nothing
                    End If

                    If Not _dr.Item("Qt_Afericoes3") Is DBNull.Value Then
                        .QtAfericoes3 = _dr.Item("Qt_Afericoes3")
                    Else
                        .QtAfericoes3 = Nothing
                    End If

                    If Not _dr.Item("Qt_Afericoes4") Is DBNull.Value Then
                        .QtAfericoes4 = _dr.Item("Qt_Afericoes4")
                    Else
                        .QtAfericoes4 = Nothing
                    End If

                    If Not _dr.Item("Qt_Afericoes5") Is DBNull.Value Then
                        .QtAfericoes5 = _dr.Item("Qt_Afericoes5")
                    Else
                        .QtAfericoes5 = Nothing
                    End If

                    If Not _dr.Item("Qt_Afericoes6") Is DBNull.Value Then
                        .QtAfericoes6 = _dr.Item("Qt_Afericoes6")
                    Else
                        .QtAfericoes6 = Nothing
                    End If

                    If Not _dr.Item("Qt_Afericoes7") Is DBNull.Value Then
                        .QtAfericoes7 = _dr.Item("Qt_Afericoes7")
                    Else
                        .QtAfericoes7 = Nothing
                    End If

                    If Not _dr.Item("Qt_Afericoes8") Is DBNull.Value Then
                        .QtAfericoes8 = _dr.Item("Qt_Afericoes8")
                    Else
                        .QtAfericoes8 = Nothing
                    End If

                    If Not _dr.Item("Qt_Afericoes9") Is DBNull.Value Then
                        .QtAfericoes9 = _dr.Item("Qt_Afericoes9")
                    Else
                        .QtAfericoes9 = Nothing
                    End If

                    ' The opening stock per tank pairs by index with Nm_EstAbeTanq1 to 6 above.
                    If Not _dr.Item("Qt_EstAbeTanq1") Is DBNull.Value Then
                        ' Opening stock for tank 1 is not compared with the closing stock
                        ' Qt_EstFecTanq1 read further down, so a row where closing exceeds opening
                        ' loads without complaint.
                        .QtEstAbeTanq1 = _dr.Item("Qt_EstAbeTanq1")
                    Else
                        .QtEstAbeTanq1 = Nothing
                    End If

                    If Not _dr.Item("Qt_EstAbeTanq2") Is DBNull.Value Then
                        .QtEstAbeTanq2 = _dr.Item("Qt_EstAbeTanq2")
                    Else
                        .QtEstAbeTanq2 = Nothing
                    End If

                    If Not _dr.Item("Qt_EstAbeTanq3") Is DBNull.Value Then
                        .QtEstAbeTanq3 = _dr.Item("Qt_EstAbeTanq3")
                    Else
                        .QtEstAbeTanq3 = Nothing
                    End If

                    If Not _dr.Item("Qt_EstAbeTanq4") Is DBNull.Value Then
                        .QtEstAbeTanq4 = _dr.Item("Qt_EstAbeTanq4")
                    Else
                        .QtEstAbeTanq4 = Nothing
                    End If

                    If Not _dr.Item("Qt_EstAbeTanq5") Is DBNull.Value Then
                        .QtEstAbeTanq5 = _dr.Item("Qt_EstAbeTanq5")
                    Else
                        .QtEstAbeTanq5 = Nothing
                    End If

                    If Not _dr.Item("Qt_EstAbeTanq6") Is DBNull.Value Then
                        .QtEstAbeTanq6 = _dr.Item("Qt_EstAbeTanq6")
                    Else
                        .QtEstAbeTanq6 = Nothing
                    End If

                    ' The closing stock per tank pairs by index with Nm_EstFecTanq1 to 6 above.
                    If Not _dr.Item("Qt_EstFecTanq1") Is DBNull.Value Then
                        ' Closing stock per tank is copied as stored. A tank with a closing
                        ' quantity but a null Nm_EstFecTanq1 keeps its quantity, with "" as the
                        ' name.
                        .QtEstFecTanq1 = _dr.Item("Qt_EstFecTanq1")
                    Else
                        .QtEstFecTanq1 = Nothing
                    End If

                    If Not _dr.Item("Qt_EstFecTanq2") Is DBNull.Value Then
                        .QtEstFecTanq2 = _dr.Item("Qt_EstFecTanq2")
                    Else
                        .QtEstFecTanq2 = Nothing
                    End If

                    If Not _dr.Item("Qt_EstFecTanq3") Is DBNull.Value Then
                        .QtEstFecTanq3 = _dr.Item("Qt_EstFecTanq3")
                    Else
                        .QtEstFecTanq3 = Nothing
                    End If

                    If Not _dr.Item("Qt_EstFecTanq4") Is DBNull.Value Then
                        .QtEstFecTanq4 = _dr.Item("Qt_EstFecTanq4")
                    Else
                        .QtEstFecTanq4 = Nothing
                    End If

                    If Not _dr.Item("Qt_EstFecTanq5") Is DBNull.Value Then
                        .QtEstFecTanq5 = _dr.Item("Qt_EstFecTanq5")
                    Else
                        .QtEstFecTanq5 = Nothing
                    End If

                    If Not _dr.Item("Qt_EstFecTanq6") Is DBNull.Value Then
                        .QtEstFecTanq6 = _dr.Item("Qt_EstFecTanq6")
                    Else
                        .QtEstFecTanq6 = Nothing
                    End If

                    ' The book and closing stock totals are loaded as stored. Nothing here
                    ' recomputes them from the per-tank or per-nozzle values.
                    If Not _dr.Item("Qt_EstoqueEscritural") Is DBNull.Value Then
                        ' If QtEstoqueEscritural is numeric, a null book stock and a stored zero
                        ' both read as 0, so the two cannot be told apart once the object is
                        ' built.
                        .QtEstoqueEscritural = _dr.Item("Qt_EstoqueEscritural")
                    Else
                        .QtEstoqueEscritural = Nothing
                    End If

                    If Not _dr.Item("Qt_EstoqueFechamento") Is DBNull.Value Then
                        ' The closing stock total is not compared with the book stock
                        ' QtEstoqueEscritural read just above, so any difference between the two
                        ' stays as stored.
                        .QtEstoqueFechamento = _dr.Item("Qt_EstoqueFechamento")
                    Else
                        .QtEstoqueFechamento = Nothing
                    End If

                    ' Losses and gains are taken from the row as stored, not derived from the
                    ' other quantities in this method.
                    If Not _dr.Item("Qt_PerdasSobras") Is DBNull.Value Then
                        ' The stored value keeps its sign, so -12.5 is copied as -12.5 and 8 as 8,
                        ' provided the property type can hold the value. An integral property
                        ' would round a fractional value half to even, for example -12.5 to -12.
                        .QtPerdasSobras = _dr.Item("Qt_PerdasSobras")
                    Else
                        .QtPerdasSobras = Nothing
                    End If

                    ' The opening and closing totals are read directly from the row. Nothing here
                    ' checks that they match the sum of the six tank columns.
                    If Not _dr.Item("Qt_TotEstAbertura") Is DBNull.Value Then
                        .QtTotEstAbertura = _dr.Item("Qt_TotEstAbertura")
                    Else
                        .QtTotEstAbertura = Nothing
                    End If

                    If Not _dr.Item("Qt_TotEstFechamento") Is DBNull.Value Then
                        ' For example, closing tank values of 900, 1800 and 450 do not force
                        ' QtTotEstFechamento to 3150. The property gets the column's own value, or
                        ' the type default when the column is null.
                        .QtTotEstFechamento = _dr.Item("Qt_TotEstFechamento")
                    Else
                        .QtTotEstFechamento = Nothing
                    End If

                    ' QtTotVolumeRec is not formed from Qt_VolumeRec1 to 6 either. Received
                    ' volumes of 5000 and 3000 in slots 1 and 2 leave it at whatever the column
                    ' stores, even if that is not 8000.
                    If Not _dr.Item("Qt_TotVolumeRec") Is DBNull.Value Then
                        .QtTotVolumeRec = _dr.Item("Qt_TotVolumeRec")
                    Else
                        .QtTotVolumeRec = Nothing
                    End If

                    ' The per-nozzle sales Qt_Venda1 to 20 pair by index with the nozzle and
                    ' meter-reading slots above.
                    If Not _dr.Item("Qt_Venda1") Is DBNull.Value Then
                        ' A null sale for slot 1 gives the type default, so for a numeric property
                        ' a nozzle that sold nothing and a nozzle with no recorded sale both read
                        ' as 0.
                        .QtVenda1 = _dr.Item("Qt_Venda1")
                    Else
                        .QtVenda1 = Nothing
                    End If

                    If Not _dr.Item("Qt_Venda10") Is DBNull.Value Then
                        .QtVenda10 = _dr.Item("Qt_Venda10")
                    Else
                        .QtVenda10 = Nothing
                    End If

                    If Not _dr.Item("Qt_Venda11") Is DBNull.Value Then
                        .QtVenda11 = _dr.Item("Qt_Venda11")
                    Else
                        .QtVenda11 = Nothing
                    End If

                    If Not _dr.Item("Qt_Venda12") Is DBNull.Value Then
                        .QtVenda12 = _dr.Item("Qt_Venda12")
                    Else
                        .QtVenda12 = Nothing
                    End If

                    If Not _dr.Item("Qt_Venda13") Is DBNull.Value Then
                        .QtVenda13 = _dr.Item("Qt_Venda13")
                    Else
                        .QtVenda13 = Nothing
                    End If

                    If Not _dr.Item("Qt_Venda14") Is DBNull.Value Then
                        .QtVenda14 = _dr.Item("Qt_Venda14")
                    Else
                        .QtVenda14 = Nothing
                    End If

                    If Not _dr.Item("Qt_Venda15") Is DBNull.Value Then
                        .QtVenda15 = _dr.Item("Qt_Venda15")
                    Else
                        .QtVenda15 = Nothing
                    End If

                    If Not _dr.Item("Qt_Venda16") Is DBNull.Value Then
                        .QtVenda16 = _dr.Item("Qt_Venda16")
                    Else
                        .QtVenda16 = Nothing
                    End If

                    If Not _dr.Item("Qt_Venda17") Is DBNull.Value Then
                        .QtVenda17 = _dr.Item("Qt_Venda17")
                    Else
                        .QtVenda17 = Nothing
                    End If

                    If Not _dr.Item("Qt_Venda18") Is DBNull.Value Then
                        .QtVenda18 = _dr.Item("Qt_Venda18")
                    Else
                        .QtVenda18 = Nothing
                    End If

                    If Not _dr.Item("Qt_Venda19") Is DBNull.Value Then
                        .QtVenda19 = _dr.Item("Qt_Venda19")
                    Else
                        .QtVenda19 = Nothing
                    End If

                    If Not _dr.Item("Qt_Venda2") Is DBNull.Value Then
                        .QtVenda2 = _dr.Item("Qt_Venda2")
                    Else
                        .QtVenda2 = Nothing
                    End If

                    If Not _dr.Item("Qt_Venda20") Is DBNull.Value Then
                        .QtVenda20 = _dr.Item("Qt_Venda20")
                    Else
                        .QtVenda20 = Nothing
                    End If

                    If Not _dr.Item("Qt_Venda3") Is DBNull.Value Then
                        .QtVenda3 = _dr.Item("Qt_Venda3")
                    Else
                        .QtVenda3 = Nothing
                    End If

                    If Not _dr.Item("Qt_Venda4") Is DBNull.Value Then
                        .QtVenda4 = _dr.Item("Qt_Venda4")
                    Else
                        .QtVenda4 = Nothing
                    End If

                    If Not _dr.Item("Qt_Venda5") Is DBNull.Value Then
                        .QtVenda5 = _dr.Item("Qt_Venda5")
                    Else
                        .QtVenda5 = Nothing
                    End If

                    If Not _dr.Item("Qt_Venda6") Is DBNull.Value Then
                        .QtVenda6 = _dr.Item("Qt_Venda6")
                    Else
                        .QtVenda6 = Nothing
                    End If

                    If Not _dr.Item("Qt_Venda7") Is DBNull.Value Then
                        .QtVenda7 = _dr.Item("Qt_Venda7")
                    Else
                        .QtVenda7 = Nothing
                    End If

                    If Not _dr.Item("Qt_Venda8") Is DBNull.Value Then
                        .QtVenda8 = _dr.Item("Qt_Venda8")
                    Else
                        .QtVenda8 = Nothing
                    End If

                    If Not _dr.Item("Qt_Venda9") Is DBNull.Value Then
                        .QtVenda9 = _dr.Item("Qt_Venda9")
                    Else
                        .QtVenda9 = Nothing
                    End If

                    ' The day's total sales volume is the stored value, not a sum of Qt_Venda1 to
                    ' 20 computed here.
                    If Not _dr.Item("Qt_VendaDia") Is DBNull.Value Then
                        .QtVendaDia = _dr.Item("Qt_VendaDia")
                    Else
                        .QtVendaDia = Nothing
                    End If

                    If Not _dr.Item("Qt_VolumeDisp") Is DBNull.Value Then
                        ' Qt_VolumeDisp is one stored figure. This method does not add opening
                        ' stock and received volume to produce it, and it does not check it
                        ' against them.
                        .QtVolumeDisp = _dr.Item("Qt_VolumeDisp")
                    Else
                        .QtVolumeDisp = Nothing
                    End If

                    ' The received volumes Qt_VolumeRec1 to 6 pair by index with the six invoice
                    ' numbers and dates.
                    If Not _dr.Item("Qt_VolumeRec1") Is DBNull.Value Then
                        ' Received volume 1 is assigned apart from DtNF1 and NoNF1. A row with
                        ' Qt_VolumeRec1 = 5000 and null invoice fields loads 5000 here, with the
                        ' default date and number for the same slot.
                        .QtVolumeRec1 = _dr.Item("Qt_VolumeRec1")
                    Else
                        .QtVolumeRec1 = Nothing
                    End If

                    If Not _dr.Item("Qt_VolumeRec2") Is DBNull.Value Then
                        .QtVolumeRec2 = _dr.Item("Qt_VolumeRec2")
                    Else
                        .QtVolumeRec2 = Nothing
                    End If

                    If Not _dr.Item("Qt_VolumeRec3") Is DBNull.Value Then
                        .QtVolumeRec3 = _dr.Item("Qt_VolumeRec3")
                    Else
                        .QtVolumeRec3 = Nothing
                    End If

                    If Not _dr.Item("Qt_VolumeRec4") Is DBNull.Value Then
                        .QtVolumeRec4 = _dr.Item("Qt_VolumeRec4")
                    Else
                        .QtVolumeRec4 = Nothing
                    End If

                    If Not _dr.Item("Qt_VolumeRec5") Is DBNull.Value Then
                        .QtVolumeRec5 = _dr.Item("Qt_VolumeRec5")
                    Else
                        .QtVolumeRec5 = Nothing
                    End If

                    If Not _dr.Item("Qt_VolumeRec6") Is DBNull.Value Then
                        .QtVolumeRec6 = _dr.Item("Qt_VolumeRec6")
                    Else
                        .QtVolumeRec6 = Nothing
                    End If

                    ' The monetary totals follow the same rule as the quantities: the stored
                    ' value, or the type default when null.
                    If Not _dr.Item("Vl_VendasAcuMes") Is DBNull.Value Then
                        ' The accumulated monthly value comes from this one row. Nothing here adds
                        ' up earlier days, so it reflects whatever was stored when the row was
                        ' written.
                        .VlVendasAcuMes = _dr.Item("Vl_VendasAcuMes")
                    Else
                        .VlVendasAcuMes = Nothing
                    End If

                    If Not _dr.Item("Vl_VendasDia") Is DBNull.Value Then
                        ' VlVendasDia is not compared with QtVendaDia or DsPrecos, so a day's
                        ' value and volume load even when they do not agree.
                        .VlVendasDia = _dr.Item("Vl_VendasDia")
                    Else
                        .VlVendasDia = Nothing
                    End If

                    ' Nm_Produto falls back to String.Empty, so a missing product name leaves the
                    ' field empty.
                    If Not _dr.Item("Nm_Produto") Is DBNull.Value Then
                        ' The product name comes from the same result row as the codes, not from a
                        ' separate lookup in this method. An entry whose row has no name keeps ""
                        ' even when CdProduto is set.
                        .NmProduto = _dr.Item("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If


                    ' This is the only column converted with an explicit CInt. CInt rounds half to
                    ' even, so 2.5 gives 2 and 3.5 gives 4. It raises an OverflowException for
                    ' values outside the Integer range, and it parses numeric text.
                    If Not _dr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(_dr.Item("No_CheckSum"))
                    Else
                        ' If NoCheckSum is numeric, a null gives 0. This method only loads the
                        ' stored number; it does not compute a checksum from the other fields or
                        ' compare the two.
                        .NoCheckSum = Nothing
                    End If


                End With
            End If

        Catch ex As Exception
            'Rethrow

            Throw ex
        Finally
            ' _dr is still Nothing if the permission check or the data-layer call failed, so the
            ' test prevents a null call while the original exception propagates.
            If _dr IsNot Nothing Then
                ' The reader is closed on every path, including after an exception. Many providers
                ' allow only one open reader per connection, so leaving it open would block later
                ' commands on BDados.
                _dr.Close()
            End If
        End Try
        ' This is the filled entry, or Nothing when no row matched the user, product and date.
        Return _lmcBO
    End Function

End Class
