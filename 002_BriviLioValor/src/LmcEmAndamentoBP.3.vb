' Loads one in-progress LMC record, chosen by user code, product code and date, from the database
' into a LmcEmAndamentoBO. Obter first rejects a call where all three keys are empty, then gets a
' data-access object from FabricaDeDados and opens the connection held in BDados. It checks the
' "Consultar" permission through _acessoPermitido, and only after that asks the DAL's _obter for a
' reader. The first row, if there is one, is copied column by column into a new business object
' that shares the same BDados, and each NULL is replaced by a fixed default for its group of
' columns. The connection is opened before the permission check and the query, and the Finally
' block calls FecharConexao on every path out of the Try block, whether the method returns an
' object, returns Nothing or throws.
Partial Public Class LmcEmAndamentoBP

#Region " Métodos "


    ''' <summary>
    ''' Método: Obter 
    ''' Trabalho: Carrega os dados com base nos parametros passados para as mesmas
    ''' 
    ''' </summary>
    ''' <returns>LmcEmAndamento Business Object BO</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtLmc As Date) As LmcEmAndamentoBO

        ' Obter returns the single in-progress LMC row for the user, product and date, or Nothing
        ' when the query finds no row. This guard throws only when all three arguments are empty
        ' at once (user 0, product 0 and DtLmc equal to Date.MinValue, which is what Nothing means
        ' for a Date). If any one of them is set, the query runs, so callers cannot count on this
        ' check to reject a partly filled key.
        If CdPessoaUsuaria = 0 And CdProduto = 0 And DtLmc = Nothing Then
            ' This is thrown before the Try block, so the connection is never opened on this path
            ' and the Finally block does not run.
            Throw New Exception("Erro na consulta da LmcEmAndamento, não foi informado o código para pesquisa")
        End If

        ' The DAL is built outside the Try block. A failure here reaches the caller without
        ' opening or closing the connection.
        Dim dao As ILmcEmAndamentoDAL = FabricaDeDados.FabricarLmcEmAndamentoDAL()
        ' VB starts this variable as Nothing. The Finally block depends on that when the query is
        ' never reached, for example when permission is denied or _obter throws.
        Dim dr As Common.DbDataReader

        ' Declared before the Try block so that the Return after End Try can still see it. Moving
        ' the declaration inside the Try block would take it out of scope at that Return.
        Dim bo As LmcEmAndamentoBO = Nothing

        ' Every step that touches the database sits inside this Try block, which is what lets the
        ' Finally below pair each AbrirConexao with a FecharConexao. Code placed between the DAL
        ' creation and this line gets no such pairing.
        Try

            ' The connection is opened before the permission check, so every exit from this point
            ' on, including the permission failure, goes through the Finally block that closes it.
            BDados.AbrirConexao()

            ' The check runs after the connection opens and before any data is read. A user
            ' without "Consultar" gets ErroGenericoException and no row is fetched.
            If _acessoPermitido("Consultar") = False Then
                ' This is a different exception type from the plain Exception thrown by the
                ' argument guard, so a caller can tell a permission refusal apart from a missing
                ' key. It is raised while dr is still Nothing, so the Finally block closes only
                ' the connection. Example: a user without "Consultar" calling Obter(7, 3, some
                ' date) gets this exception, and _obter is never called.
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' All three parameters are passed through as received, including an empty date or a
            ' zero code that the guard above let through.
            dr = dao._obter(BDados, CdPessoaUsuaria, CdProduto, DtLmc)

            ' Only the first row is read. If the query returns several rows, the rest are ignored.
            ' If it returns none, bo stays Nothing and is returned as is.
            If dr.Read() Then

                ' The new object is given the same BDados instance this method opens and closes.
                Dim _bo = New LmcEmAndamentoBO(BDados)

                ' This block is a flat run of column-to-property copies with no logic linking one
                ' field to another, so each pair can be edited on its own. A NULL maps to one of
                ' four defaults: 0 for codes, quantities and values; String.Empty for text, names
                ' and the NoTanque slots; Nothing for dates and Ic_ flags; and -1 for
                ' NoBDFezAtualizacao alone.
                With _bo
                    'aqui popo objeto com valores do banco

                    If Not dr("Cd_Kardex") Is DBNull.Value Then
                        ' Each column is read by name, so the order of the columns in the query
                        ' does not matter. A name missing from the result throws
                        ' IndexOutOfRangeException, and a value that will not convert to the
                        ' property's type throws InvalidCastException. Both abort the whole load.
                        .CdKardex = dr("Cd_Kardex")
                    Else
                        ' CdKardex is not one of the lookup arguments and comes only from the row.
                        ' A NULL there loads as 0, the same rule used for the other Cd_ columns
                        ' that follow.
                        .CdKardex = 0
                    End If

                    ' The user, product and date on the returned object are copied from the row
                    ' rather than from the arguments. They therefore show the stored values, not
                    ' an echo of what the caller passed in.
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        ' A NULL user code loads as 0, the same value the argument guard at the
                        ' top treats as "not informed".
                        .CdPessoaUsuaria = 0
                    End If

                    If Not dr("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = dr("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If

                    ' CdSisTubulacao has no matching argument. A NULL loads as 0, so a row with no
                    ' pipe-system code and a row that stores code 0 load the same way.
                    If Not dr("Cd_SisTubulacao") Is DBNull.Value Then
                        .CdSisTubulacao = dr("Cd_SisTubulacao")
                    Else
                        .CdSisTubulacao = 0
                    End If

                    If Not dr("Ds_Justificativa") Is DBNull.Value Then
                        ' The Ds_ text columns fall back to String.Empty, not Nothing. A stored
                        ' empty string and a NULL therefore load the same way, and a later check
                        ' for "no justification" has to test for the empty string.
                        .DsJustificativa = dr("Ds_Justificativa")
                    Else
                        ' The empty string is assigned here rather than leaving the property
                        ' untouched, so the value never depends on what the constructor set.
                        .DsJustificativa = String.Empty
                    End If

                    ' The name Ds_JustifivativaQueJaExistia is used as spelled, in both the column
                    ' and the property.
                    If Not dr("Ds_JustifivativaQueJaExistia") Is DBNull.Value Then
                        .DsJustifivativaQueJaExistia = dr("Ds_JustifivativaQueJaExistia")
                    Else
                        .DsJustifivativaQueJaExistia = String.Empty
                    End If

                    If Not dr("Ds_Observacao1") Is DBNull.Value Then
                        ' The observation columns Ds_Observacao1 to Ds_Observacao5 each have their
                        ' own NULL test. A NULL in slot 2 becomes String.Empty while slots 1 and 3
                        ' keep their stored text, and nothing is shifted to close the gap.
                        .DsObservacao1 = dr("Ds_Observacao1")
                    Else
                        .DsObservacao1 = String.Empty
                    End If

                    If Not dr("Ds_Observacao2") Is DBNull.Value Then
                        .DsObservacao2 = dr("Ds_Observacao2")
                    Else
                        .DsObservacao2 = String.Empty
                    End If

                    If Not dr("Ds_Observacao3") Is DBNull.Value Then
                        .DsObservacao3 = dr("Ds_Observacao3")
                    Else
                        .DsObservacao3 = String.Empty
                    End If

                    If Not dr("Ds_Observacao4") Is DBNull.Value Then
                        .DsObservacao4 = dr("Ds_Observacao4")
                    Else
                        .DsObservacao4 = String.Empty
                    End If

                    If Not dr("Ds_Observacao5") Is DBNull.Value Then
                        .DsObservacao5 = dr("Ds_Observacao5")
                    Else
                        .DsObservacao5 = String.Empty
                    End If

                    If Not dr("Ds_Precos") Is DBNull.Value Then
                        ' Ds_Precos and Ds_Tanques are copied as whole strings. This method does
                        ' not parse them or check them against the numeric tank and price fields
                        ' loaded further down.
                        .DsPrecos = dr("Ds_Precos")
                    Else
                        .DsPrecos = String.Empty
                    End If

                    If Not dr("Ds_Tanques") Is DBNull.Value Then
                        .DsTanques = dr("Ds_Tanques")
                    Else
                        .DsTanques = String.Empty
                    End If

                    ' Dt_Lmc is read back from the row even though a date was also passed in. The
                    ' object carries the stored DateTime as the reader returns it, time part
                    ' included.
                    If Not dr("Dt_Lmc") Is DBNull.Value Then
                        .DtLmc = dr("Dt_Lmc")
                    Else
                        ' For a Date property, Nothing stores Date.MinValue. A missing date
                        ' therefore has to be tested against that value, not against null.
                        .DtLmc = Nothing
                    End If

                    ' The receipt dates DtNF1 to DtNF6 line up with NoNF1 to NoNF6 and
                    ' QtVolumeRec1 to QtVolumeRec6 further down, six slots each. An empty slot
                    ' holds Date.MinValue here and 0 in the number and volume fields.
                    If Not dr("Dt_NF1") Is DBNull.Value Then
                        ' This is slot 1 of the six receipt-date slots. Because each slot is
                        ' tested on its own, a row with receipts in slots 1 and 3 and a NULL in
                        ' slot 2 leaves DtNF2 at Date.MinValue between two real dates. Nothing is
                        ' compacted.
                        .DtNF1 = dr("Dt_NF1")
                    Else
                        .DtNF1 = Nothing
                    End If

                    ' Slot 2 follows slot 1 directly. The six date slots are the only group read
                    ' in plain numeric order that also uses Nothing as the NULL value.
                    If Not dr("Dt_NF2") Is DBNull.Value Then
                        .DtNF2 = dr("Dt_NF2")
                    Else
                        .DtNF2 = Nothing
                    End If

                    If Not dr("Dt_NF3") Is DBNull.Value Then
                        .DtNF3 = dr("Dt_NF3")
                    Else
                        .DtNF3 = Nothing
                    End If

                    If Not dr("Dt_NF4") Is DBNull.Value Then
                        .DtNF4 = dr("Dt_NF4")
                    Else
                        .DtNF4 = Nothing
                    End If

                    If Not dr("Dt_NF5") Is DBNull.Value Then
                        .DtNF5 = dr("Dt_NF5")
                    Else
                        .DtNF5 = Nothing
                    End If

                    ' DtNF6 is the last receipt-date slot. A seventh receipt has no column in this
                    ' mapping and would need a new block here plus a matching property.
                    If Not dr("Dt_NF6") Is DBNull.Value Then
                        .DtNF6 = dr("Dt_NF6")
                    Else
                        .DtNF6 = Nothing
                    End If

                    ' The flag value is assigned directly from the column, so whatever the reader
                    ' returns has to convert to the property's type. No conversion of this
                    ' method's own is applied, and a value that cannot convert stops the load.
                    If Not dr("Ic_AjustarDiferencaLMC") Is DBNull.Value Then
                        .IcAjustarDiferencaLMC = dr("Ic_AjustarDiferencaLMC")
                    Else
                        ' Nothing gives the property type's default value, so a NULL flag reads
                        ' the same as a stored default and the two cannot be told apart after
                        ' loading.
                        .IcAjustarDiferencaLMC = Nothing
                    End If

                    ' Loaded with the same NULL rule as the other Ic_ columns. This method only
                    ' carries the flag to the object and does not compare it with the difference
                    ' quantities loaded later.
                    If Not dr("Ic_DiferencaMenorQuePermitido") Is DBNull.Value Then
                        .IcDiferencaMenorQuePermitido = dr("Ic_DiferencaMenorQuePermitido")
                    Else
                        .IcDiferencaMenorQuePermitido = Nothing
                    End If

                    ' This flag is copied as stored. Whether stock may exceed tank capacity is not
                    ' evaluated here; the method checks no stock value against any capacity.
                    If Not dr("Ic_IgnorarEstoqueAcimaCapacidadeTanque") Is DBNull.Value Then
                        .IcIgnorarEstoqueAcimaCapacidadeTanque = dr("Ic_IgnorarEstoqueAcimaCapacidadeTanque")
                    Else
                        .IcIgnorarEstoqueAcimaCapacidadeTanque = Nothing
                    End If

                    ' IcNaoConcluir is read like the other flags. Nothing in Obter branches on it,
                    ' so a record flagged this way loads the same as any other.
                    If Not dr("Ic_NaoConcluir") Is DBNull.Value Then
                        .IcNaoConcluir = dr("Ic_NaoConcluir")
                    Else
                        .IcNaoConcluir = Nothing
                    End If

                    ' This flag is copied with the same NULL rule. The method asks the user
                    ' nothing and checks no difference against a limit; it only stores the value.
                    If Not dr("Ic_PerguntarDiferencaAcimaPermitido") Is DBNull.Value Then
                        .IcPerguntarDiferencaAcimaPermitido = dr("Ic_PerguntarDiferencaAcimaPermitido")
                    Else
                        .IcPerguntarDiferencaAcimaPermitido = Nothing
                    End If

                    ' IcSincronizado is the last flag read. A NULL here and a stored default value
                    ' look the same on the returned object, as with the other flags.
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    ' The opening and closing tank groups (EstAbe and EstFec, as Nm_ and Qt_) and
                    ' NoTanqDes each have six slots, while nozzles, meters, tank numbers,
                    ' calibrations and sales have twenty.
                    If Not dr("Nm_EstAbeTanq1") Is DBNull.Value Then
                        .NmEstAbeTanq1 = dr("Nm_EstAbeTanq1")
                    Else
                        .NmEstAbeTanq1 = String.Empty
                    End If

                    ' The opening tank names Nm_EstAbeTanq1 to 6 are read in plain numeric order,
                    ' unlike the twenty-slot groups. A NULL name becomes String.Empty, while the
                    ' matching Qt_EstAbeTanq slot further down becomes 0.
                    If Not dr("Nm_EstAbeTanq2") Is DBNull.Value Then
                        .NmEstAbeTanq2 = dr("Nm_EstAbeTanq2")
                    Else
                        .NmEstAbeTanq2 = String.Empty
                    End If

                    If Not dr("Nm_EstAbeTanq3") Is DBNull.Value Then
                        .NmEstAbeTanq3 = dr("Nm_EstAbeTanq3")
                    Else
                        .NmEstAbeTanq3 = String.Empty
                    End If

                    If Not dr("Nm_EstAbeTanq4") Is DBNull.Value Then
                        .NmEstAbeTanq4 = dr("Nm_EstAbeTanq4")
                    Else
                        .NmEstAbeTanq4 = String.Empty
                    End If

                    If Not dr("Nm_EstAbeTanq5") Is DBNull.Value Then
                        .NmEstAbeTanq5 = dr("Nm_EstAbeTanq5")
                    Else
                        .NmEstAbeTanq5 = String.Empty
                    End If

                    If Not dr("Nm_EstAbeTanq6") Is DBNull.Value Then
                        .NmEstAbeTanq6 = dr("Nm_EstAbeTanq6")
                    Else
                        .NmEstAbeTanq6 = String.Empty
                    End If

                    ' The closing tank names mirror the opening ones slot for slot. Nm_EstFecTanqn
                    ' pairs with Qt_EstFecTanqn later in the block, with the same String.Empty and
                    ' 0 defaults.
                    If Not dr("Nm_EstFecTanq1") Is DBNull.Value Then
                        .NmEstFecTanq1 = dr("Nm_EstFecTanq1")
                    Else
                        .NmEstFecTanq1 = String.Empty
                    End If

                    If Not dr("Nm_EstFecTanq2") Is DBNull.Value Then
                        .NmEstFecTanq2 = dr("Nm_EstFecTanq2")
                    Else
                        .NmEstFecTanq2 = String.Empty
                    End If

                    If Not dr("Nm_EstFecTanq3") Is DBNull.Value Then
                        .NmEstFecTanq3 = dr("Nm_EstFecTanq3")
                    Else
                        .NmEstFecTanq3 = String.Empty
                    End If

                    If Not dr("Nm_EstFecTanq4") Is DBNull.Value Then
                        .NmEstFecTanq4 = dr("Nm_EstFecTanq4")
                    Else
                        .NmEstFecTanq4 = String.Empty
                    End If

                    If Not dr("Nm_EstFecTanq5") Is DBNull.Value Then
                        .NmEstFecTanq5 = dr("Nm_EstFecTanq5")
                    Else
                        .NmEstFecTanq5 = String.Empty
                    End If

                    ' Slot 6 ends both tank-name groups. Because the opening and closing groups
                    ' are separate sets of columns, the same tank may carry a different name in
                    ' each if the row stores it that way.
                    If Not dr("Nm_EstFecTanq6") Is DBNull.Value Then
                        .NmEstFecTanq6 = dr("Nm_EstFecTanq6")
                    Else
                        .NmEstFecTanq6 = String.Empty
                    End If

                    ' Nm_Produto is loaded independently of CdProduto. A NULL name becomes
                    ' String.Empty even when the product code is set, and the two are never
                    ' cross-checked here.
                    If Not dr("Nm_Produto") Is DBNull.Value Then
                        .NmProduto = dr("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If

                    ' No_Atualizacao is copied as stored. This method never increments it or
                    ' compares it with anything.
                    If Not dr("No_Atualizacao") Is DBNull.Value Then
                        .NoAtualizacao = dr("No_Atualizacao")
                    Else
                        ' A NULL update counter loads as 0.
                        .NoAtualizacao = 0
                    End If

                    ' This column is read right after No_Atualizacao. The two are independent
                    ' reads with different NULL defaults, 0 for the first and -1 for this one.
                    If Not dr("No_BDFezAtualizacao") Is DBNull.Value Then
                        .NoBDFezAtualizacao = dr("No_BDFezAtualizacao")
                    Else
                        ' This is the only field whose NULL default is -1 instead of 0. That keeps
                        ' a missing value distinct from a stored 0, and code that checks for -1
                        ' relies on this default.
                        .NoBDFezAtualizacao = -1
                    End If

                    ' The nozzle columns are read in text order (1, 10 to 19, 2, 20, 3 to 9). All
                    ' twenty indexes from 1 to 20 are still covered. The same order is used for
                    ' the EncAbe, EncFec, Tanque, Afericoes and Venda groups.
                    If Not dr("No_Bico1") Is DBNull.Value Then
                        .NoBico1 = dr("No_Bico1")
                    Else
                        .NoBico1 = 0
                    End If

                    If Not dr("No_Bico10") Is DBNull.Value Then
                        .NoBico10 = dr("No_Bico10")
                    Else
                        .NoBico10 = 0
                    End If

                    If Not dr("No_Bico11") Is DBNull.Value Then
                        .NoBico11 = dr("No_Bico11")
                    Else
                        .NoBico11 = 0
                    End If

                    If Not dr("No_Bico12") Is DBNull.Value Then
                        .NoBico12 = dr("No_Bico12")
                    Else
                        .NoBico12 = 0
                    End If

                    If Not dr("No_Bico13") Is DBNull.Value Then
                        .NoBico13 = dr("No_Bico13")
                    Else
                        .NoBico13 = 0
                    End If

                    If Not dr("No_Bico14") Is DBNull.Value Then
                        .NoBico14 = dr("No_Bico14")
                    Else
                        .NoBico14 = 0
                    End If

                    If Not dr("No_Bico15") Is DBNull.Value Then
                        .NoBico15 = dr("No_Bico15")
                    Else
                        .NoBico15 = 0
                    End If

                    If Not dr("No_Bico16") Is DBNull.Value Then
                        .NoBico16 = dr("No_Bico16")
                    Else
                        .NoBico16 = 0
                    End If

                    If Not dr("No_Bico17") Is DBNull.Value Then
                        .NoBico17 = dr("No_Bico17")
                    Else
                        .NoBico17 = 0
                    End If

                    If Not dr("No_Bico18") Is DBNull.Value Then
                        .NoBico18 = dr("No_Bico18")
                    Else
                        .NoBico18 = 0
                    End If

                    If Not dr("No_Bico19") Is DBNull.Value Then
                        .NoBico19 = dr("No_Bico19")
                    Else
                        .NoBico19 = 0
                    End If

                    If Not dr("No_Bico2") Is DBNull.Value Then
                        .NoBico2 = dr("No_Bico2")
                    Else
                        .NoBico2 = 0
                    End If

                    ' No_Bico20 is the highest nozzle index. In this listing it sits between
                    ' No_Bico2 and No_Bico3, so a search for slot 20 should use the exact column
                    ' name.
                    If Not dr("No_Bico20") Is DBNull.Value Then
                        .NoBico20 = dr("No_Bico20")
                    Else
                        .NoBico20 = 0
                    End If

                    If Not dr("No_Bico3") Is DBNull.Value Then
                        .NoBico3 = dr("No_Bico3")
                    Else
                        .NoBico3 = 0
                    End If

                    If Not dr("No_Bico4") Is DBNull.Value Then
                        .NoBico4 = dr("No_Bico4")
                    Else
                        .NoBico4 = 0
                    End If

                    If Not dr("No_Bico5") Is DBNull.Value Then
                        .NoBico5 = dr("No_Bico5")
                    Else
                        .NoBico5 = 0
                    End If

                    If Not dr("No_Bico6") Is DBNull.Value Then
                        .NoBico6 = dr("No_Bico6")
                    Else
                        .NoBico6 = 0
                    End If

                    If Not dr("No_Bico7") Is DBNull.Value Then
                        .NoBico7 = dr("No_Bico7")
                    Else
                        .NoBico7 = 0
                    End If

                    If Not dr("No_Bico8") Is DBNull.Value Then
                        .NoBico8 = dr("No_Bico8")
                    Else
                        .NoBico8 = 0
                    End If

                    If Not dr("No_Bico9") Is DBNull.Value Then
                        .NoBico9 = dr("No_Bico9")
                    Else
                        .NoBico9 = 0
                    End If

                    ' Opening and closing meter readings (EncAbe and EncFec) share index n with
                    ' NoBicon, QtAfericoesn and QtVendan. A NULL in any of them loads as 0, so an
                    ' unused slot has zeros in all five.
                    If Not dr("No_EncAbe1") Is DBNull.Value Then
                        ' A 0 opening reading can mean either a NULL column or a stored zero. The
                        ' method keeps no separate marker, so the two cannot be told apart after
                        ' loading.
                        .NoEncAbe1 = dr("No_EncAbe1")
                    Else
                        .NoEncAbe1 = 0
                    End If

                    ' Slot 10 comes right after slot 1, following the same text order as the
                    ' nozzles. Each assignment is by name, so moving blocks around does not change
                    ' which property receives which column.
                    If Not dr("No_EncAbe10") Is DBNull.Value Then
                        .NoEncAbe10 = dr("No_EncAbe10")
                    Else
                        .NoEncAbe10 = 0
                    End If

                    If Not dr("No_EncAbe11") Is DBNull.Value Then
                        .NoEncAbe11 = dr("No_EncAbe11")
                    Else
                        .NoEncAbe11 = 0
                    End If

                    If Not dr("No_EncAbe12") Is DBNull.Value Then
                        .NoEncAbe12 = dr("No_EncAbe12")
                    Else
                        .NoEncAbe12 = 0
                    End If

                    If Not dr("No_EncAbe13") Is DBNull.Value Then
                        .NoEncAbe13 = dr("No_EncAbe13")
                    Else
                        .NoEncAbe13 = 0
                    End If

                    If Not dr("No_EncAbe14") Is DBNull.Value Then
                        .NoEncAbe14 = dr("No_EncAbe14")
                    Else
                        .NoEncAbe14 = 0
                    End If

                    If Not dr("No_EncAbe15") Is DBNull.Value Then
                        .NoEncAbe15 = dr("No_EncAbe15")
                    Else
                        .NoEncAbe15 = 0
                    End If

                    If Not dr("No_EncAbe16") Is DBNull.Value Then
                        .NoEncAbe16 = dr("No_EncAbe16")
                    Else
                        .NoEncAbe16 = 0
                    End If

                    If Not dr("No_EncAbe17") Is DBNull.Value Then
                        .NoEncAbe17 = dr("No_EncAbe17")
                    Else
                        .NoEncAbe17 = 0
                    End If

                    If Not dr("No_EncAbe18") Is DBNull.Value Then
                        .NoEncAbe18 = dr("No_EncAbe18")
                    Else
                        .NoEncAbe18 = 0
                    End If

                    If Not dr("No_EncAbe19") Is DBNull.Value Then
                        .NoEncAbe19 = dr("No_EncAbe19")
                    Else
                        .NoEncAbe19 = 0
                    End If

                    If Not dr("No_EncAbe2") Is DBNull.Value Then
                        .NoEncAbe2 = dr("No_EncAbe2")
                    Else
                        .NoEncAbe2 = 0
                    End If

                    If Not dr("No_EncAbe20") Is DBNull.Value Then
                        .NoEncAbe20 = dr("No_EncAbe20")
                    Else
                        .NoEncAbe20 = 0
                    End If

                    If Not dr("No_EncAbe3") Is DBNull.Value Then
                        .NoEncAbe3 = dr("No_EncAbe3")
                    Else
                        .NoEncAbe3 = 0
                    End If

                    If Not dr("No_EncAbe4") Is DBNull.Value Then
                        .NoEncAbe4 = dr("No_EncAbe4")
                    Else
                        .NoEncAbe4 = 0
                    End If

                    If Not dr("No_EncAbe5") Is DBNull.Value Then
                        .NoEncAbe5 = dr("No_EncAbe5")
                    Else
                        .NoEncAbe5 = 0
                    End If

                    If Not dr("No_EncAbe6") Is DBNull.Value Then
                        .NoEncAbe6 = dr("No_EncAbe6")
                    Else
                        .NoEncAbe6 = 0
                    End If

                    If Not dr("No_EncAbe7") Is DBNull.Value Then
                        .NoEncAbe7 = dr("No_EncAbe7")
                    Else
                        .NoEncAbe7 = 0
                    End If

                    If Not dr("No_EncAbe8") Is DBNull.Value Then
                        .NoEncAbe8 = dr("No_EncAbe8")
                    Else
                        .NoEncAbe8 = 0
                    End If

                    If Not dr("No_EncAbe9") Is DBNull.Value Then
                        .NoEncAbe9 = dr("No_EncAbe9")
                    Else
                        .NoEncAbe9 = 0
                    End If

                    ' The closing readings EncFec follow the same layout as EncAbe. Both are only
                    ' copied. A per-nozzle difference such as 1250 minus 1000 giving 250 is not
                    ' computed here and is not checked against the matching QtVenda slot.
                    If Not dr("No_EncFec1") Is DBNull.Value Then
                        .NoEncFec1 = dr("No_EncFec1")
                    Else
                        .NoEncFec1 = 0
                    End If

                    If Not dr("No_EncFec10") Is DBNull.Value Then
                        .NoEncFec10 = dr("No_EncFec10")
                    Else
                        .NoEncFec10 = 0
                    End If

                    If Not dr("No_EncFec11") Is DBNull.Value Then
                        .NoEncFec11 = dr("No_EncFec11")
                    Else
                        .NoEncFec11 = 0
                    End If

                    If Not dr("No_EncFec12") Is DBNull.Value Then
                        .NoEncFec12 = dr("No_EncFec12")
                    Else
                        .NoEncFec12 = 0
                    End If

                    If Not dr("No_EncFec13") Is DBNull.Value Then
                        .NoEncFec13 = dr("No_EncFec13")
                    Else
                        .NoEncFec13 = 0
                    End If

                    If Not dr("No_EncFec14") Is DBNull.Value Then
                        .NoEncFec14 = dr("No_EncFec14")
                    Else
                        .NoEncFec14 = 0
                    End If

                    If Not dr("No_EncFec15") Is DBNull.Value Then
                        .NoEncFec15 = dr("No_EncFec15")
                    Else
                        .NoEncFec15 = 0
                    End If

                    If Not dr("No_EncFec16") Is DBNull.Value Then
                        .NoEncFec16 = dr("No_EncFec16")
                    Else
                        .NoEncFec16 = 0
                    End If

                    If Not dr("No_EncFec17") Is DBNull.Value Then
                        .NoEncFec17 = dr("No_EncFec17")
                    Else
                        .NoEncFec17 = 0
                    End If

                    If Not dr("No_EncFec18") Is DBNull.Value Then
                        .NoEncFec18 = dr("No_EncFec18")
                    Else
                        .NoEncFec18 = 0
                    End If

                    If Not dr("No_EncFec19") Is DBNull.Value Then
                        .NoEncFec19 = dr("No_EncFec19")
                    Else
                        .NoEncFec19 = 0
                    End If

                    If Not dr("No_EncFec2") Is DBNull.Value Then
                        .NoEncFec2 = dr("No_EncFec2")
                    Else
                        .NoEncFec2 = 0
                    End If

                    ' NoEncFec20 completes the closing readings for the highest nozzle index. Its
                    ' opening counterpart is NoEncAbe20, read earlier.
                    If Not dr("No_EncFec20") Is DBNull.Value Then
                        .NoEncFec20 = dr("No_EncFec20")
                    Else
                        .NoEncFec20 = 0
                    End If

                    If Not dr("No_EncFec3") Is DBNull.Value Then
                        .NoEncFec3 = dr("No_EncFec3")
                    Else
                        .NoEncFec3 = 0
                    End If

                    If Not dr("No_EncFec4") Is DBNull.Value Then
                        .NoEncFec4 = dr("No_EncFec4")
                    Else
                        .NoEncFec4 = 0
                    End If

                    If Not dr("No_EncFec5") Is DBNull.Value Then
                        .NoEncFec5 = dr("No_EncFec5")
                    Else
                        .NoEncFec5 = 0
                    End If

                    If Not dr("No_EncFec6") Is DBNull.Value Then
                        .NoEncFec6 = dr("No_EncFec6")
                    Else
                        .NoEncFec6 = 0
                    End If

                    If Not dr("No_EncFec7") Is DBNull.Value Then
                        .NoEncFec7 = dr("No_EncFec7")
                    Else
                        .NoEncFec7 = 0
                    End If

                    If Not dr("No_EncFec8") Is DBNull.Value Then
                        .NoEncFec8 = dr("No_EncFec8")
                    Else
                        .NoEncFec8 = 0
                    End If

                    If Not dr("No_EncFec9") Is DBNull.Value Then
                        .NoEncFec9 = dr("No_EncFec9")
                    Else
                        .NoEncFec9 = 0
                    End If

                    ' The invoice numbers NoNF1 to 6 are read in their own group, apart from DtNFn
                    ' and QtVolumeRecn. A NULL number next to a set date therefore loads as 0
                    ' beside a real date, and nothing rejects that mix.
                    If Not dr("No_NF1") Is DBNull.Value Then
                        .NoNF1 = dr("No_NF1")
                    Else
                        .NoNF1 = 0
                    End If

                    If Not dr("No_NF2") Is DBNull.Value Then
                        .NoNF2 = dr("No_NF2")
                    Else
                        .NoNF2 = 0
                    End If

                    If Not dr("No_NF3") Is DBNull.Value Then
                        .NoNF3 = dr("No_NF3")
                    Else
                        .NoNF3 = 0
                    End If

                    If Not dr("No_NF4") Is DBNull.Value Then
                        .NoNF4 = dr("No_NF4")
                    Else
                        .NoNF4 = 0
                    End If

                    If Not dr("No_NF5") Is DBNull.Value Then
                        .NoNF5 = dr("No_NF5")
                    Else
                        .NoNF5 = 0
                    End If

                    If Not dr("No_NF6") Is DBNull.Value Then
                        .NoNF6 = dr("No_NF6")
                    Else
                        .NoNF6 = 0
                    End If

                    ' NoPagina is a single value, not a slotted group. A NULL page number becomes
                    ' 0.
                    If Not dr("No_Pagina") Is DBNull.Value Then
                        .NoPagina = dr("No_Pagina")
                    Else
                        .NoPagina = 0
                    End If

                    ' NoTanqDes1 to 6 are numbers that default to 0. The twenty NoTanque slots
                    ' below default to String.Empty, so the two groups need different checks for
                    ' "empty".
                    If Not dr("No_TanqDes1") Is DBNull.Value Then
                        .NoTanqDes1 = dr("No_TanqDes1")
                    Else
                        .NoTanqDes1 = 0
                    End If

                    If Not dr("No_TanqDes2") Is DBNull.Value Then
                        .NoTanqDes2 = dr("No_TanqDes2")
                    Else
                        .NoTanqDes2 = 0
                    End If

                    If Not dr("No_TanqDes3") Is DBNull.Value Then
                        .NoTanqDes3 = dr("No_TanqDes3")
                    Else
                        .NoTanqDes3 = 0
                    End If

                    If Not dr("No_TanqDes4") Is DBNull.Value Then
                        .NoTanqDes4 = dr("No_TanqDes4")
                    Else
                        .NoTanqDes4 = 0
                    End If

                    If Not dr("No_TanqDes5") Is DBNull.Value Then
                        .NoTanqDes5 = dr("No_TanqDes5")
                    Else
                        .NoTanqDes5 = 0
                    End If

                    If Not dr("No_TanqDes6") Is DBNull.Value Then
                        .NoTanqDes6 = dr("No_TanqDes6")
                    Else
                        .NoTanqDes6 = 0
                    End If

                    ' Tank numbers default to String.Empty, not 0, unlike the other No_ columns in
                    ' this method.
                    If Not dr("No_Tanque1") Is DBNull.Value Then
                        .NoTanque1 = dr("No_Tanque1")
                    Else
                        .NoTanque1 = String.Empty
                    End If

                    ' Slot 10 of the tank numbers. As in every String.Empty group, a NULL and a
                    ' stored empty string give the same result.
                    If Not dr("No_Tanque10") Is DBNull.Value Then
                        .NoTanque10 = dr("No_Tanque10")
                    Else
                        .NoTanque10 = String.Empty
                    End If

                    If Not dr("No_Tanque11") Is DBNull.Value Then
                        .NoTanque11 = dr("No_Tanque11")
                    Else
                        .NoTanque11 = String.Empty
                    End If

                    If Not dr("No_Tanque12") Is DBNull.Value Then
                        .NoTanque12 = dr("No_Tanque12")
                    Else
                        .NoTanque12 = String.Empty
                    End If

                    If Not dr("No_Tanque13") Is DBNull.Value Then
                        .NoTanque13 = dr("No_Tanque13")
                    Else
                        .NoTanque13 = String.Empty
                    End If

                    If Not dr("No_Tanque14") Is DBNull.Value Then
                        .NoTanque14 = dr("No_Tanque14")
                    Else
                        .NoTanque14 = String.Empty
                    End If

                    If Not dr("No_Tanque15") Is DBNull.Value Then
                        .NoTanque15 = dr("No_Tanque15")
                    Else
                        .NoTanque15 = String.Empty
                    End If

                    If Not dr("No_Tanque16") Is DBNull.Value Then
                        .NoTanque16 = dr("No_Tanque16")
                    Else
                        .NoTanque16 = String.Empty
                    End If

                    If Not dr("No_Tanque17") Is DBNull.Value Then
                        .NoTanque17 = dr("No_Tanque17")
                    Else
                        .NoTanque17 = String.Empty
                    End If

                    If Not dr("No_Tanque18") Is DBNull.Value Then
                        .NoTanque18 = dr("No_Tanque18")
                    Else
                        .NoTanque18 = String.Empty
                    End If

                    If Not dr("No_Tanque19") Is DBNull.Value Then
                        .NoTanque19 = dr("No_Tanque19")
                    Else
                        .NoTanque19 = String.Empty
                    End If

                    If Not dr("No_Tanque2") Is DBNull.Value Then
                        .NoTanque2 = dr("No_Tanque2")
                    Else
                        .NoTanque2 = String.Empty
                    End If

                    If Not dr("No_Tanque20") Is DBNull.Value Then
                        .NoTanque20 = dr("No_Tanque20")
                    Else
                        .NoTanque20 = String.Empty
                    End If

                    If Not dr("No_Tanque3") Is DBNull.Value Then
                        .NoTanque3 = dr("No_Tanque3")
                    Else
                        .NoTanque3 = String.Empty
                    End If

                    If Not dr("No_Tanque4") Is DBNull.Value Then
                        .NoTanque4 = dr("No_Tanque4")
                    Else
                        .NoTanque4 = String.Empty
                    End If

                    If Not dr("No_Tanque5") Is DBNull.Value Then
                        .NoTanque5 = dr("No_Tanque5")
                    Else
                        .NoTanque5 = String.Empty
                    End If

                    If Not dr("No_Tanque6") Is DBNull.Value Then
                        .NoTanque6 = dr("No_Tanque6")
                    Else
                        .NoTanque6 = String.Empty
                    End If

                    If Not dr("No_Tanque7") Is DBNull.Value Then
                        .NoTanque7 = dr("No_Tanque7")
                    Else
                        .NoTanque7 = String.Empty
                    End If

                    If Not dr("No_Tanque8") Is DBNull.Value Then
                        .NoTanque8 = dr("No_Tanque8")
                    Else
                        .NoTanque8 = String.Empty
                    End If

                    If Not dr("No_Tanque9") Is DBNull.Value Then
                        .NoTanque9 = dr("No_Tanque9")
                    Else
                        .NoTanque9 = String.Empty
                    End If

                    ' QtAfericoesn is the value stored for slot n. This method does not subtract
                    ' it from QtVendan or from the meter difference, and every value is loaded
                    ' untouched.
                    If Not dr("Qt_Afericoes1") Is DBNull.Value Then
                        .QtAfericoes1 = dr("Qt_Afericoes1")
                    Else
                        .QtAfericoes1 = 0
                    End If

                    If Not dr("Qt_Afericoes10") Is DBNull.Value Then
                        .QtAfericoes10 = dr("Qt_Afericoes10")
                    Else
                        .QtAfericoes10 = 0
                    End If

                    If Not dr("Qt_Afericoes11") Is DBNull.Value Then
                        .QtAfericoes11 = dr("Qt_Afericoes11")
                    Else
                        .QtAfericoes11 = 0
                    End If

                    If Not dr("Qt_Afericoes12") Is DBNull.Value Then
                        .QtAfericoes12 = dr("Qt_Afericoes12")
                    Else
                        .QtAfericoes12 = 0
                    End If

                    If Not dr("Qt_Afericoes13") Is DBNull.Value Then
                        .QtAfericoes13 = dr("Qt_Afericoes13")
                    Else
                        .QtAfericoes13 = 0
                    End If

                    If Not dr("Qt_Afericoes14") Is DBNull.Value Then
                        .QtAfericoes14 = dr("Qt_Afericoes14")
                    Else
                        .QtAfericoes14 = 0
                    End If

                    If Not dr("Qt_Afericoes15") Is DBNull.Value Then
                        .QtAfericoes15 = dr("Qt_Afericoes15")
                    Else
                        .QtAfericoes15 = 0
                    End If

                    If Not dr("Qt_Afericoes16") Is DBNull.Value Then
                        .QtAfericoes16 = dr("Qt_Afericoes16")
                    Else
                        .QtAfericoes16 = 0
                    End If

                    If Not dr("Qt_Afericoes17") Is DBNull.Value Then
                        .QtAfericoes17 = dr("Qt_Afericoes17")
                    Else
                        .QtAfericoes17 = 0
                    End If

                    If Not dr("Qt_Afericoes18") Is DBNull.Value Then
                        .QtAfericoes18 = dr("Qt_Afericoes18")
                    Else
                        .QtAfericoes18 = 0
                    End If

                    If Not dr("Qt_Afericoes19") Is DBNull.Value Then
                        .QtAfericoes19 = dr("Qt_Afericoes19")
                    Else
                        .QtAfericoes19 = 0
                    End If

                    If Not dr("Qt_Afericoes2") Is DBNull.Value Then
                        .QtAfericoes2 = dr("Qt_Afericoes2")
                    Else
                        .QtAfericoes2 = 0
                    End If

                    ' Slot 20 of the Afericoes group. With this slot, all twenty indexes of this
                    ' group are covered, matching the nozzle, meter and tank groups.
                    If Not dr("Qt_Afericoes20") Is DBNull.Value Then
                        .QtAfericoes20 = dr("Qt_Afericoes20")
                    Else
                        .QtAfericoes20 = 0
                    End If

                    If Not dr("Qt_Afericoes3") Is DBNull.Value Then
                        .QtAfericoes3 = dr("Qt_Afericoes3")
                    Else
                        .QtAfericoes3 = 0
                    End If

                    If Not dr("Qt_Afericoes4") Is DBNull.Value Then
                        .QtAfericoes4 = dr("Qt_Afericoes4")
                    Else
                        .QtAfericoes4 = 0
                    End If

                    If Not dr("Qt_Afericoes5") Is DBNull.Value Then
                        .QtAfericoes5 = dr("Qt_Afericoes5")
                    Else
                        .QtAfericoes5 = 0
                    End If

                    If Not dr("Qt_Afericoes6") Is DBNull.Value Then
                        .QtAfericoes6 = dr("Qt_Afericoes6")
                    Else
                        .QtAfericoes6 = 0
                    End If

                    If Not dr("Qt_Afericoes7") Is DBNull.Value Then
                        .QtAfericoes7 = dr("Qt_Afericoes7")
                    Else
                        .QtAfericoes7 = 0
                    End If

                    If Not dr("Qt_Afericoes8") Is DBNull.Value Then
                        .QtAfericoes8 = dr("Qt_Afericoes8")
                    Else
                        .QtAfericoes8 = 0
                    End If

                    If Not dr("Qt_Afericoes9") Is DBNull.Value Then
                        .QtAfericoes9 = dr("Qt_Afericoes9")
                    Else
                        .QtAfericoes9 = 0
                    End If

                    ' The difference quantities default to 0 when NULL. A stored 0 and a missing
                    ' value look the same to the checks that use IcDiferencaMenorQuePermitido and
                    ' IcPerguntarDiferencaAcimaPermitido.
                    If Not dr("Qt_Diferenca") Is DBNull.Value Then
                        ' QtDiferenca, QtDiferencaAConsiderar and QtDiferencaConstatada are three
                        ' separate columns. None is derived from another here, so the object shows
                        ' exactly what was stored, even if the values disagree.
                        .QtDiferenca = dr("Qt_Diferenca")
                    Else
                        .QtDiferenca = 0
                    End If

                    ' Copied as stored with 0 on NULL. The method does not compare it with
                    ' QtDifrencaPermitida or set any flag from it.
                    If Not dr("Qt_DiferencaAConsiderar") Is DBNull.Value Then
                        .QtDiferencaAConsiderar = dr("Qt_DiferencaAConsiderar")
                    Else
                        .QtDiferencaAConsiderar = 0
                    End If

                    ' The observed difference is loaded without being recomputed from the stock
                    ' fields, so a stale stored value is passed on as is.
                    If Not dr("Qt_DiferencaConstatada") Is DBNull.Value Then
                        .QtDiferencaConstatada = dr("Qt_DiferencaConstatada")
                    Else
                        .QtDiferencaConstatada = 0
                    End If

                    ' The column name Qt_DifrencaPermitida and the property name are spelled
                    ' exactly as stored. Correcting the spelling on only one side breaks the
                    ' lookup.
                    If Not dr("Qt_DifrencaPermitida") Is DBNull.Value Then
                        .QtDifrencaPermitida = dr("Qt_DifrencaPermitida")
                    Else
                        .QtDifrencaPermitida = 0
                    End If

                    ' Opening stock per tank. Qt_EstAbeTanqn pairs with Nm_EstAbeTanqn read
                    ' earlier, so a tank with a name but a NULL quantity loads with its name and
                    ' 0.
                    If Not dr("Qt_EstAbeTanq1") Is DBNull.Value Then
                        .QtEstAbeTanq1 = dr("Qt_EstAbeTanq1")
                    Else
                        .QtEstAbeTanq1 = 0
                    End If

                    If Not dr("Qt_EstAbeTanq2") Is DBNull.Value Then
                        .QtEstAbeTanq2 = dr("Qt_EstAbeTanq2")
                    Else
                        .QtEstAbeTanq2 = 0
                    End If

                    If Not dr("Qt_EstAbeTanq3") Is DBNull.Value Then
                        .QtEstAbeTanq3 = dr("Qt_EstAbeTanq3")
                    Else
                        .QtEstAbeTanq3 = 0
                    End If

                    If Not dr("Qt_EstAbeTanq4") Is DBNull.Value Then
                        .QtEstAbeTanq4 = dr("Qt_EstAbeTanq4")
                    Else
                        .QtEstAbeTanq4 = 0
                    End If

                    If Not dr("Qt_EstAbeTanq5") Is DBNull.Value Then
                        .QtEstAbeTanq5 = dr("Qt_EstAbeTanq5")
                    Else
                        .QtEstAbeTanq5 = 0
                    End If

                    If Not dr("Qt_EstAbeTanq6") Is DBNull.Value Then
                        .QtEstAbeTanq6 = dr("Qt_EstAbeTanq6")
                    Else
                        .QtEstAbeTanq6 = 0
                    End If

                    ' Closing stock per tank pairs with Nm_EstFecTanqn in the same way. No check
                    ' ties a closing quantity to its opening one.
                    If Not dr("Qt_EstFecTanq1") Is DBNull.Value Then
                        .QtEstFecTanq1 = dr("Qt_EstFecTanq1")
                    Else
                        .QtEstFecTanq1 = 0
                    End If

                    If Not dr("Qt_EstFecTanq2") Is DBNull.Value Then
                        .QtEstFecTanq2 = dr("Qt_EstFecTanq2")
                    Else
                        .QtEstFecTanq2 = 0
                    End If

                    If Not dr("Qt_EstFecTanq3") Is DBNull.Value Then
                        .QtEstFecTanq3 = dr("Qt_EstFecTanq3")
                    Else
                        .QtEstFecTanq3 = 0
                    End If

                    If Not dr("Qt_EstFecTanq4") Is DBNull.Value Then
                        .QtEstFecTanq4 = dr("Qt_EstFecTanq4")
                    Else
                        .QtEstFecTanq4 = 0
                    End If

                    If Not dr("Qt_EstFecTanq5") Is DBNull.Value Then
                        .QtEstFecTanq5 = dr("Qt_EstFecTanq5")
                    Else
                        .QtEstFecTanq5 = 0
                    End If

                    If Not dr("Qt_EstFecTanq6") Is DBNull.Value Then
                        .QtEstFecTanq6 = dr("Qt_EstFecTanq6")
                    Else
                        .QtEstFecTanq6 = 0
                    End If

                    ' QtEstoque, QtEstoqueEscritural and QtEstoqueFechamento are loaded as stored.
                    ' This method neither compares book stock with closing stock nor fills one
                    ' from another.
                    If Not dr("Qt_Estoque") Is DBNull.Value Then
                        .QtEstoque = dr("Qt_Estoque")
                    Else
                        .QtEstoque = 0
                    End If

                    ' A NULL book stock becomes 0, which looks the same as an empty tank on the
                    ' returned object.
                    If Not dr("Qt_EstoqueEscritural") Is DBNull.Value Then
                        .QtEstoqueEscritural = dr("Qt_EstoqueEscritural")
                    Else
                        .QtEstoqueEscritural = 0
                    End If

                    ' The closing stock is read on its own and is not taken from
                    ' QtTotEstFechamento, even though both describe the close.
                    If Not dr("Qt_EstoqueFechamento") Is DBNull.Value Then
                        .QtEstoqueFechamento = dr("Qt_EstoqueFechamento")
                    Else
                        .QtEstoqueFechamento = 0
                    End If

                    ' The pipe-system stock before the change defaults to 0, the same as
                    ' CdSisTubulacao when NULL.
                    If Not dr("Qt_EstoqueSisTubulacaoAntesAlteracao") Is DBNull.Value Then
                        .QtEstoqueSisTubulacaoAntesAlteracao = dr("Qt_EstoqueSisTubulacaoAntesAlteracao")
                    Else
                        .QtEstoqueSisTubulacaoAntesAlteracao = 0
                    End If

                    ' QtPerdasSobras is copied as stored and is not recomputed from the stock
                    ' quantities around it. A NULL becomes 0.
                    If Not dr("Qt_PerdasSobras") Is DBNull.Value Then
                        .QtPerdasSobras = dr("Qt_PerdasSobras")
                    Else
                        .QtPerdasSobras = 0
                    End If

                    ' QtTotEstAbertura is loaded as stored, not summed from QtEstAbeTanq1 to 6.
                    ' Example: tank quantities of 5000 and 3000 with four zeros would suggest
                    ' 8000, but the object gets whatever the column holds, even if it disagrees.
                    If Not dr("Qt_TotEstAbertura") Is DBNull.Value Then
                        .QtTotEstAbertura = dr("Qt_TotEstAbertura")
                    Else
                        .QtTotEstAbertura = 0
                    End If

                    ' The closing total follows the same rule. It is loaded directly and is not
                    ' rebuilt from QtEstFecTanq1 to 6.
                    If Not dr("Qt_TotEstFechamento") Is DBNull.Value Then
                        .QtTotEstFechamento = dr("Qt_TotEstFechamento")
                    Else
                        .QtTotEstFechamento = 0
                    End If

                    ' QtTotVolumeRec is read as stored and is independent of the six QtVolumeRec
                    ' slots read near the end of this block.
                    If Not dr("Qt_TotVolumeRec") Is DBNull.Value Then
                        .QtTotVolumeRec = dr("Qt_TotVolumeRec")
                    Else
                        .QtTotVolumeRec = 0
                    End If

                    ' The sales per slot, QtVendan, share index n with NoBicon. The day total
                    ' QtVendaDia further down is loaded on its own and is not rebuilt from these
                    ' twenty values.
                    If Not dr("Qt_Venda1") Is DBNull.Value Then
                        .QtVenda1 = dr("Qt_Venda1")
                    Else
                        .QtVenda1 = 0
                    End If

                    ' Slot 10 of the sales group, in the same text order as the other twenty-slot
                    ' groups.
                    If Not dr("Qt_Venda10") Is DBNull.Value Then
                        .QtVenda10 = dr("Qt_Venda10")
                    Else
                        .QtVenda10 = 0
                    End If

                    If Not dr("Qt_Venda11") Is DBNull.Value Then
                        .QtVenda11 = dr("Qt_Venda11")
                    Else
                        .QtVenda11 = 0
                    End If

                    If Not dr("Qt_Venda12") Is DBNull.Value Then
                        .QtVenda12 = dr("Qt_Venda12")
                    Else
                        .QtVenda12 = 0
                    End If

                    If Not dr("Qt_Venda13") Is DBNull.Value Then
                        .QtVenda13 = dr("Qt_Venda13")
                    Else
                        .QtVenda13 = 0
                    End If

                    If Not dr("Qt_Venda14") Is DBNull.Value Then
                        .QtVenda14 = dr("Qt_Venda14")
                    Else
                        .QtVenda14 = 0
                    End If

                    If Not dr("Qt_Venda15") Is DBNull.Value Then
                        .QtVenda15 = dr("Qt_Venda15")
                    Else
                        .QtVenda15 = 0
                    End If

                    If Not dr("Qt_Venda16") Is DBNull.Value Then
                        .QtVenda16 = dr("Qt_Venda16")
                    Else
                        .QtVenda16 = 0
                    End If

                    If Not dr("Qt_Venda17") Is DBNull.Value Then
                        .QtVenda17 = dr("Qt_Venda17")
                    Else
                        .QtVenda17 = 0
                    End If

                    If Not dr("Qt_Venda18") Is DBNull.Value Then
                        .QtVenda18 = dr("Qt_Venda18")
                    Else
                        .QtVenda18 = 0
                    End If

                    If Not dr("Qt_Venda19") Is DBNull.Value Then
                        .QtVenda19 = dr("Qt_Venda19")
                    Else
                        .QtVenda19 = 0
                    End If

                    If Not dr("Qt_Venda2") Is DBNull.Value Then
                        .QtVenda2 = dr("Qt_Venda2")
                    Else
                        .QtVenda2 = 0
                    End If

                    ' QtVenda20 completes the twenty sales slots. Any slot with a NULL sale
                    ' contributes 0 to the object, and no total is recomputed from them.
                    If Not dr("Qt_Venda20") Is DBNull.Value Then
                        .QtVenda20 = dr("Qt_Venda20")
                    Else
                        .QtVenda20 = 0
                    End If

                    If Not dr("Qt_Venda3") Is DBNull.Value Then
                        .QtVenda3 = dr("Qt_Venda3")
                    Else
                        .QtVenda3 = 0
                    End If

                    If Not dr("Qt_Venda4") Is DBNull.Value Then
                        .QtVenda4 = dr("Qt_Venda4")
                    Else
                        .QtVenda4 = 0
                    End If

                    If Not dr("Qt_Venda5") Is DBNull.Value Then
                        .QtVenda5 = dr("Qt_Venda5")
                    Else
                        .QtVenda5 = 0
                    End If

                    If Not dr("Qt_Venda6") Is DBNull.Value Then
                        .QtVenda6 = dr("Qt_Venda6")
                    Else
                        .QtVenda6 = 0
                    End If

                    If Not dr("Qt_Venda7") Is DBNull.Value Then
                        .QtVenda7 = dr("Qt_Venda7")
                    Else
                        .QtVenda7 = 0
                    End If

                    If Not dr("Qt_Venda8") Is DBNull.Value Then
                        .QtVenda8 = dr("Qt_Venda8")
                    Else
                        .QtVenda8 = 0
                    End If

                    If Not dr("Qt_Venda9") Is DBNull.Value Then
                        .QtVenda9 = dr("Qt_Venda9")
                    Else
                        .QtVenda9 = 0
                    End If

                    ' QtVendaDia is copied as stored. Within this method it is not checked against
                    ' QtVenda1 to QtVenda20.
                    If Not dr("Qt_VendaDia") Is DBNull.Value Then
                        .QtVendaDia = dr("Qt_VendaDia")
                    Else
                        .QtVendaDia = 0
                    End If

                    ' QtVolumeDisp is copied and not computed from opening stock plus received
                    ' volume.
                    If Not dr("Qt_VolumeDisp") Is DBNull.Value Then
                        .QtVolumeDisp = dr("Qt_VolumeDisp")
                    Else
                        .QtVolumeDisp = 0
                    End If

                    ' QtVolumeRecn pairs with DtNFn and NoNFn. Example: a row with Dt_NF1 set,
                    ' No_NF1 equal to 123 and Qt_VolumeRec1 NULL loads as that date, 123 and 0.
                    If Not dr("Qt_VolumeRec1") Is DBNull.Value Then
                        .QtVolumeRec1 = dr("Qt_VolumeRec1")
                    Else
                        .QtVolumeRec1 = 0
                    End If

                    If Not dr("Qt_VolumeRec2") Is DBNull.Value Then
                        .QtVolumeRec2 = dr("Qt_VolumeRec2")
                    Else
                        .QtVolumeRec2 = 0
                    End If

                    If Not dr("Qt_VolumeRec3") Is DBNull.Value Then
                        .QtVolumeRec3 = dr("Qt_VolumeRec3")
                    Else
                        .QtVolumeRec3 = 0
                    End If

                    If Not dr("Qt_VolumeRec4") Is DBNull.Value Then
                        .QtVolumeRec4 = dr("Qt_VolumeRec4")
                    Else
                        .QtVolumeRec4 = 0
                    End If

                    If Not dr("Qt_VolumeRec5") Is DBNull.Value Then
                        .QtVolumeRec5 = dr("Qt_VolumeRec5")
                    Else
                        .QtVolumeRec5 = 0
                    End If

                    ' Slot 6 is the last received-volume slot and matches DtNF6 and NoNF6, the
                    ' last slots of those groups.
                    If Not dr("Qt_VolumeRec6") Is DBNull.Value Then
                        .QtVolumeRec6 = dr("Qt_VolumeRec6")
                    Else
                        .QtVolumeRec6 = 0
                    End If

                    ' VlVendasAcuMes and VlVendasDia are separate columns. Neither is built from
                    ' the other here, and both default to 0 on NULL.
                    If Not dr("Vl_VendasAcuMes") Is DBNull.Value Then
                        .VlVendasAcuMes = dr("Vl_VendasAcuMes")
                    Else
                        .VlVendasAcuMes = 0
                    End If

                    ' The day's sales value is not checked against QtVendaDia; each is copied from
                    ' its own column.
                    If Not dr("Vl_VendasDia") Is DBNull.Value Then
                        .VlVendasDia = dr("Vl_VendasDia")
                    Else
                        .VlVendasDia = 0
                    End If

                    ' The checksum loads like the other numbers, so a NULL checksum becomes 0.
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        ' NoCheckSum is read last and only stored on the object. This method does
                        ' not recompute or compare it, so a row whose checksum disagrees with its
                        ' data still loads without error.
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ' The object is published only after every field is set. A failure partway through
                ' population leaves bo as Nothing, and the exception propagates.
                bo = _bo
            End If

        Catch ex As Exception
            ' Every exception goes back to the caller, and none is swallowed here. The Finally
            ' block still runs first.
            Throw ex
        Finally
            ' This runs on success, when no row is found, and on any exception after the Try block
            ' begins. The connection is closed first, then the reader if one was obtained.
            BDados.FecharConexao()
            ' dr is Nothing when the failure came before or inside _obter, so this check prevents
            ' a NullReferenceException inside Finally that would hide the original error.
            If dr IsNot Nothing Then
                ' Close runs whenever a reader was obtained, including when Read returned False
                ' and no object was built, so an empty result still closes the reader.
                dr.Close()
            End If
        End Try

        ' The method returns Nothing when no row matched, so callers must test for it before using
        ' the result.
        Return bo

    End Function

#End Region


End Class
