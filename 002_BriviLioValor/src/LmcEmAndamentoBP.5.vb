' Loads one record through the data layer into a LmcEmAndamentoBO and returns it, or returns
' Nothing when the query yields no row. _obter first rejects a call whose three keys are all
' empty, then checks the "Consultar" permission. It then gets a reader from the object that
' FabricaDeDados.FabricarLmcEmAndamentoDAL builds and copies the first row, column by column, into
' a new object. The class's BDados is used both for the query and for the new object, and
' _acessoPermitido must allow access before any data is read. The reader is closed before control
' leaves, and any exception goes back to the caller.
Imports BriviLio.Valor.Comum
Partial Public Class LmcEmAndamentoBP

#Region "Métodos privados"

    ''' <summary>
    ''' Obtem LmcEmAndamento de acordo com os critérios informados no parâmetro
    ''' </summary>
    ''' <returns>Lmc em andamento localizada</returns>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtLmc As DateTime) As LmcEmAndamentoBO

        'Valida os dados
        If CdPessoaUsuaria = 0 And CdProduto = 0 And DtLmc = Nothing Then
            ' This only throws when all three keys are empty together: user 0, product 0 and a
            ' date equal to Nothing (DateTime.MinValue). A call with just one key set passes this
            ' check and goes on to the query.
            Throw New Exception("Erro na consulta da LmcEmAndamento, não foi informado o código para pesquisa")
        End If

        'Inicializa os componentes
        Dim oLmcEmAndamentoDAL As ILmcEmAndamentoDAL = FabricaDeDados.FabricarLmcEmAndamentoDAL()
        ' Declared before the Try so Finally can see it. It stays Nothing until the data layer
        ' returns a reader.
        Dim reader As Common.DbDataReader = Nothing
        ' This stays Nothing unless a row is found, and that Nothing is the value returned for "no
        ' match".
        Dim lmcEmAndamento As LmcEmAndamentoBO = Nothing

        ' Everything that touches the database sits in this Try: the permission check, the query
        ' and the column copy. Any exception from these steps passes through the Catch, which
        ' throws it again, and then through the Finally, which closes the reader if one was
        ' opened. A caller therefore gets a filled object, Nothing or an exception, and the
        ' Finally runs before control leaves in each case.
        Try

            'Verifica permissão de acesso
            If Not _acessoPermitido("Consultar") Then
                ' The permission check sits inside the Try, so a refusal still goes through
                ' Finally. When it fails, the query is never issued and no data is read.
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'Executa operação de consulta
            reader = oLmcEmAndamentoDAL._obter(BDados, CdPessoaUsuaria, CdProduto, DtLmc)

            ' Only the first row is read, and any further rows the query returns are ignored. When
            ' no row exists the method returns Nothing rather than an empty object, so callers
            ' must test for Nothing.
            If reader.Read() Then

                ' The new object is built with the same BDados used for the query.
                lmcEmAndamento = New LmcEmAndamentoBO(BDados)
                ' The With block writes only to the new object. The reader stays on the same row
                ' throughout, so each column is looked up twice by name, once for the DBNull test
                ' and once for the value, and both lookups see the same value. Adding a column
                ' means adding a matching If/Else pair here and making sure the query returns that
                ' column.
                With lmcEmAndamento
                    ' Every column follows the same rule: DBNull becomes a fixed default (0,
                    ' String.Empty, False or Nothing), so the object never holds DBNull.
                    ' No_BDFezAtualizacao is the one column whose default differs.
                    If reader("Cd_Kardex") IsNot DBNull.Value Then
                        ' Each assignment from reader(...) converts at run time to the property's
                        ' type. A column whose value cannot convert raises an exception, which
                        ' reaches the caller after the reader is closed. Looking up a column name
                        ' the result set does not contain also throws, so every name below must be
                        ' returned by the query exactly as spelled here.
                        .CdKardex = reader("Cd_Kardex")
                    Else
                        ' A null Cd_Kardex leaves CdKardex at 0. A returned object with CdKardex =
                        ' 0 still means a row was found. Only a Nothing result means there was no
                        ' row.
                        .CdKardex = 0
                    End If
                    If reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        ' The user code on the returned object is the value from the row, not the
                        ' CdPessoaUsuaria argument. This method never assigns any of its ByRef
                        ' parameters, so the caller's variables keep the values they passed in.
                        .CdPessoaUsuaria = reader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If reader("Cd_Produto") IsNot DBNull.Value Then
                        ' CdProduto likewise comes from the row. For example, a call with
                        ' CdPessoaUsuaria = 0, CdProduto = 7 and an empty date passes validation.
                        ' The object's CdPessoaUsuaria then holds whatever the row stores, or 0 if
                        ' that column is null.
                        .CdProduto = reader("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If
                    If reader("Cd_SisTubulacao") IsNot DBNull.Value Then
                        ' Cd_SisTubulacao is a plain numeric copy, with 0 for null. It is loaded
                        ' independently of QtEstoqueSisTubulacaoAntesAlteracao further down, and
                        ' nothing here checks that the two agree.
                        .CdSisTubulacao = reader("Cd_SisTubulacao")
                    Else
                        .CdSisTubulacao = 0
                    End If
                    If reader("Ds_Justificativa") IsNot DBNull.Value Then
                        ' Text columns default to String.Empty rather than Nothing, so a caller
                        ' can use string members such as Length on DsJustificativa without a null
                        ' check. A stored empty string and a null column both end up as
                        ' String.Empty.
                        .DsJustificativa = reader("Ds_Justificativa")
                    Else
                        .DsJustificativa = String.Empty
                    End If
                    If reader("Ds_JustifivativaQueJaExistia") IsNot DBNull.Value Then
                        ' DsJustifivativaQueJaExistia is read from its own column, with its
                        ' spelling as it stands. The column returned by the query must match this
                        ' name letter for letter, or the lookup throws. The value is not copied
                        ' from or compared with DsJustificativa.
                        .DsJustifivativaQueJaExistia = reader("Ds_JustifivativaQueJaExistia")
                    Else
                        .DsJustifivativaQueJaExistia = String.Empty
                    End If
                    If reader("Ds_Observacao1") IsNot DBNull.Value Then
                        ' There are five observation slots, DsObservacao1 to DsObservacao5, unlike
                        ' the six-slot groups below. Each slot is handled on its own, so a null in
                        ' slot 2 does not affect slots 3 to 5.
                        .DsObservacao1 = reader("Ds_Observacao1")
                    Else
                        .DsObservacao1 = String.Empty
                    End If
                    If reader("Ds_Observacao2") IsNot DBNull.Value Then
                        .DsObservacao2 = reader("Ds_Observacao2")
                    Else
                        .DsObservacao2 = String.Empty
                    End If
                    If reader("Ds_Observacao3") IsNot DBNull.Value Then
                        .DsObservacao3 = reader("Ds_Observacao3")
                    Else
                        .DsObservacao3 = String.Empty
                    End If
                    If reader("Ds_Observacao4") IsNot DBNull.Value Then
                        .DsObservacao4 = reader("Ds_Observacao4")
                    Else
                        .DsObservacao4 = String.Empty
                    End If
                    If reader("Ds_Observacao5") IsNot DBNull.Value Then
                        .DsObservacao5 = reader("Ds_Observacao5")
                    Else
                        .DsObservacao5 = String.Empty
                    End If
                    If reader("Ds_Precos") IsNot DBNull.Value Then
                        ' DsPrecos and DsTanques are loaded as whole text values. This method does
                        ' not parse them or relate them to any other field.
                        .DsPrecos = reader("Ds_Precos")
                    Else
                        .DsPrecos = String.Empty
                    End If
                    If reader("Ds_Tanques") IsNot DBNull.Value Then
                        .DsTanques = reader("Ds_Tanques")
                    Else
                        .DsTanques = String.Empty
                    End If
                    If reader("Dt_Lmc") IsNot DBNull.Value Then
                        ' A null date becomes Nothing, which for a DateTime property is
                        ' DateTime.MinValue. That is the same value the validation above treats as
                        ' "no date given".
                        .DtLmc = reader("Dt_Lmc")
                    Else
                        ' A null Dt_Lmc gives DateTime.MinValue. Passing that object's DtLmc back
                        ' into _obter with CdPessoaUsuaria = 0 and CdProduto = 0 would therefore
                        ' hit the validation at the top and throw.
                        .DtLmc = Nothing
                    End If
                    If reader("Dt_NF1") IsNot DBNull.Value Then
                        ' There are six invoice slots here, matching the six invoice number and
                        ' six received volume slots further down. A null invoice date becomes
                        ' Nothing, like Dt_Lmc.
                        .DtNF1 = reader("Dt_NF1")
                    Else
                        .DtNF1 = Nothing
                    End If
                    If reader("Dt_NF2") IsNot DBNull.Value Then
                        ' Each invoice date slot is checked on its own, so a null Dt_NF2 leaves
                        ' DtNF2 at DateTime.MinValue even when Dt_NF1 holds a real date. This
                        ' method does not require slots to be filled in order, so code that counts
                        ' used slots must test each one rather than stop at the first empty one.
                        .DtNF2 = reader("Dt_NF2")
                    Else
                        .DtNF2 = Nothing
                    End If
                    If reader("Dt_NF3") IsNot DBNull.Value Then
                        .DtNF3 = reader("Dt_NF3")
                    Else
                        .DtNF3 = Nothing
                    End If
                    If reader("Dt_NF4") IsNot DBNull.Value Then
                        .DtNF4 = reader("Dt_NF4")
                    Else
                        .DtNF4 = Nothing
                    End If
                    If reader("Dt_NF5") IsNot DBNull.Value Then
                        .DtNF5 = reader("Dt_NF5")
                    Else
                        .DtNF5 = Nothing
                    End If
                    If reader("Dt_NF6") IsNot DBNull.Value Then
                        .DtNF6 = reader("Dt_NF6")
                    Else
                        .DtNF6 = Nothing
                    End If
                    If reader("Ic_AjustarDiferencaLMC") IsNot DBNull.Value Then
                        ' Flags default to False, so once loaded, a null flag cannot be told apart
                        ' from one stored as false.
                        .IcAjustarDiferencaLMC = reader("Ic_AjustarDiferencaLMC")
                    Else
                        .IcAjustarDiferencaLMC = False
                    End If
                    If reader("Ic_DiferencaMenorQuePermitido") IsNot DBNull.Value Then
                        ' Each flag is loaded independently. IcDiferencaMenorQuePermitido and
                        ' IcPerguntarDiferencaAcimaPermitido can therefore both be True, or both
                        ' False, after loading. This method enforces no relation between them, or
                        ' between either of them and QtDifrencaPermitida.
                        .IcDiferencaMenorQuePermitido = reader("Ic_DiferencaMenorQuePermitido")
                    Else
                        .IcDiferencaMenorQuePermitido = False
                    End If
                    If reader("Ic_IgnorarEstoqueAcimaCapacidadeTanque") IsNot DBNull.Value Then
                        .IcIgnorarEstoqueAcimaCapacidadeTanque = reader("Ic_IgnorarEstoqueAcimaCapacidadeTanque")
                    Else
                        .IcIgnorarEstoqueAcimaCapacidadeTanque = False
                    End If
                    If reader("Ic_NaoConcluir") IsNot DBNull.Value Then
                        ' IcNaoConcluir is copied as stored. If the column holds a number and the
                        ' property is Boolean, VB's conversion turns 0 into False and any other
                        ' number into True.
                        .IcNaoConcluir = reader("Ic_NaoConcluir")
                    Else
                        .IcNaoConcluir = False
                    End If
                    If reader("Ic_PerguntarDiferencaAcimaPermitido") IsNot DBNull.Value Then
                        .IcPerguntarDiferencaAcimaPermitido = reader("Ic_PerguntarDiferencaAcimaPermitido")
                    Else
                        .IcPerguntarDiferencaAcimaPermitido = False
                    End If
                    If reader("Ic_Sincronizado") IsNot DBNull.Value Then
                        ' IcSincronizado is read like the other flags. Nothing in this method sets
                        ' or clears it, and loading a record writes nothing back to the database.
                        .IcSincronizado = reader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    ' There are six opening and six closing stock slots, each with a name field
                    ' defaulting to String.Empty and a quantity field further down defaulting to
                    ' 0. The nozzle, meter, calibration and sales groups have twenty slots each.
                    If reader("Nm_EstAbeTanq1") IsNot DBNull.Value Then
                        ' NmEstAbeTanq1 pairs by slot number with QtEstAbeTanq1 further down, but
                        ' the two are read from separate columns. A slot can therefore have a name
                        ' with a quantity of 0, or a quantity with an empty name.
                        .NmEstAbeTanq1 = reader("Nm_EstAbeTanq1")
                    Else
                        .NmEstAbeTanq1 = String.Empty
                    End If
                    If reader("Nm_EstAbeTanq2") IsNot DBNull.Value Then
                        .NmEstAbeTanq2 = reader("Nm_EstAbeTanq2")
                    Else
                        .NmEstAbeTanq2 = String.Empty
                    End If
                    If reader("Nm_EstAbeTanq3") IsNot DBNull.Value Then
                        .NmEstAbeTanq3 = reader("Nm_EstAbeTanq3")
                    Else
                        .NmEstAbeTanq3 = String.Empty
                    End If
                    If reader("Nm_EstAbeTanq4") IsNot DBNull.Value Then
                        .NmEstAbeTanq4 = reader("Nm_EstAbeTanq4")
                    Else
                        .NmEstAbeTanq4 = String.Empty
                    End If
                    If reader("Nm_EstAbeTanq5") IsNot DBNull.Value Then
                        .NmEstAbeTanq5 = reader("Nm_EstAbeTanq5")
                    Else
                        .NmEstAbeTanq5 = String.Empty
                    End If
                    If reader("Nm_EstAbeTanq6") IsNot DBNull.Value Then
                        .NmEstAbeTanq6 = reader("Nm_EstAbeTanq6")
                    Else
                        .NmEstAbeTanq6 = String.Empty
                    End If
                    If reader("Nm_EstFecTanq1") IsNot DBNull.Value Then
                        ' The closing slots NmEstFecTanq1 to NmEstFecTanq6 are read separately
                        ' from the opening ones. Nothing here checks that the same slot number
                        ' holds the same name on both sides.
                        .NmEstFecTanq1 = reader("Nm_EstFecTanq1")
                    Else
                        .NmEstFecTanq1 = String.Empty
                    End If
                    If reader("Nm_EstFecTanq2") IsNot DBNull.Value Then
                        .NmEstFecTanq2 = reader("Nm_EstFecTanq2")
                    Else
                        .NmEstFecTanq2 = String.Empty
                    End If
                    If reader("Nm_EstFecTanq3") IsNot DBNull.Value Then
                        .NmEstFecTanq3 = reader("Nm_EstFecTanq3")
                    Else
                        .NmEstFecTanq3 = String.Empty
                    End If
                    If reader("Nm_EstFecTanq4") IsNot DBNull.Value Then
                        .NmEstFecTanq4 = reader("Nm_EstFecTanq4")
                    Else
                        .NmEstFecTanq4 = String.Empty
                    End If
                    If reader("Nm_EstFecTanq5") IsNot DBNull.Value Then
                        .NmEstFecTanq5 = reader("Nm_EstFecTanq5")
                    Else
                        .NmEstFecTanq5 = String.Empty
                    End If
                    If reader("Nm_EstFecTanq6") IsNot DBNull.Value Then
                        .NmEstFecTanq6 = reader("Nm_EstFecTanq6")
                    Else
                        .NmEstFecTanq6 = String.Empty
                    End If
                    If reader("Nm_Produto") IsNot DBNull.Value Then
                        ' NmProduto is taken from the row as stored. It is not looked up from
                        ' CdProduto here, so if the two disagree in the database they also
                        ' disagree on the object.
                        .NmProduto = reader("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If
                    ' A null No_Atualizacao reads as 0, the same as a stored 0.
                    If reader("No_Atualizacao") IsNot DBNull.Value Then
                        .NoAtualizacao = reader("No_Atualizacao")
                    Else
                        .NoAtualizacao = 0
                    End If
                    If reader("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        .NoBDFezAtualizacao = reader("No_BDFezAtualizacao")
                    Else
                        ' A null No_BDFezAtualizacao becomes -1, not 0 like the other numeric
                        ' columns. That keeps a stored 0 distinguishable from a missing value
                        ' after loading.
                        .NoBDFezAtualizacao = -1
                    End If
                    If reader("No_Bico1") IsNot DBNull.Value Then
                        .NoBico1 = reader("No_Bico1")
                    Else
                        ' A null nozzle slot becomes 0, the same as a stored 0, so an unused slot
                        ' and a slot numbered 0 look alike. The No_EncAbe, No_EncFec, No_Tanque,
                        ' Qt_Afericoes and Qt_Venda groups also run from 1 to 20.
                        .NoBico1 = 0
                    End If
                    ' Nozzle slots appear in text order (1, 10 to 19, 2, 20, 3 to 9). All twenty
                    ' are covered, and since each column is fetched by name the order has no
                    ' effect. The opening and closing meter, tank number, calibration and sales
                    ' groups below use the same ordering.
                    If reader("No_Bico10") IsNot DBNull.Value Then
                        .NoBico10 = reader("No_Bico10")
                    Else
                        .NoBico10 = 0
                    End If
                    If reader("No_Bico11") IsNot DBNull.Value Then
                        .NoBico11 = reader("No_Bico11")
                    Else
                        .NoBico11 = 0
                    End If
                    If reader("No_Bico12") IsNot DBNull.Value Then
                        .NoBico12 = reader("No_Bico12")
                    Else
                        .NoBico12 = 0
                    End If
                    If reader("No_Bico13") IsNot DBNull.Value Then
                        .NoBico13 = reader("No_Bico13")
                    Else
                        .NoBico13 = 0
                    End If
                    If reader("No_Bico14") IsNot DBNull.Value Then
                        .NoBico14 = reader("No_Bico14")
                    Else
                        .NoBico14 = 0
                    End If
                    If reader("No_Bico15") IsNot DBNull.Value Then
                        .NoBico15 = reader("No_Bico15")
                    Else
                        .NoBico15 = 0
                    End If
                    If reader("No_Bico16") IsNot DBNull.Value Then
                        .NoBico16 = reader("No_Bico16")
                    Else
                        .NoBico16 = 0
                    End If
                    If reader("No_Bico17") IsNot DBNull.Value Then
                        .NoBico17 = reader("No_Bico17")
                    Else
                        .NoBico17 = 0
                    End If
                    If reader("No_Bico18") IsNot DBNull.Value Then
                        .NoBico18 = reader("No_Bico18")
                    Else
                        .NoBico18 = 0
                    End If
                    If reader("No_Bico19") IsNot DBNull.Value Then
                        .NoBico19 = reader("No_Bico19")
                    Else
                        .NoBico19 = 0
                    End If
                    If reader("No_Bico2") IsNot DBNull.Value Then
                        .NoBico2 = reader("No_Bico2")
                    Else
                        .NoBico2 = 0
                    End If
                    If reader("No_Bico20") IsNot DBNull.Value Then
                        .NoBico20 = reader("No_Bico20")
                    Else
                        .NoBico20 = 0
                    End If
                    If reader("No_Bico3") IsNot DBNull.Value Then
                        .NoBico3 = reader("No_Bico3")
                    Else
                        .NoBico3 = 0
                    End If
                    If reader("No_Bico4") IsNot DBNull.Value Then
                        .NoBico4 = reader("No_Bico4")
                    Else
                        .NoBico4 = 0
                    End If
                    If reader("No_Bico5") IsNot DBNull.Value Then
                        .NoBico5 = reader("No_Bico5")
                    Else
                        .NoBico5 = 0
                    End If
                    If reader("No_Bico6") IsNot DBNull.Value Then
                        .NoBico6 = reader("No_Bico6")
                    Else
                        .NoBico6 = 0
                    End If
                    If reader("No_Bico7") IsNot DBNull.Value Then
                        .NoBico7 = reader("No_Bico7")
                    Else
                        .NoBico7 = 0
                    End If
                    If reader("No_Bico8") IsNot DBNull.Value Then
                        .NoBico8 = reader("No_Bico8")
                    Else
                        .NoBico8 = 0
                    End If
                    If reader("No_Bico9") IsNot DBNull.Value Then
                        .NoBico9 = reader("No_Bico9")
                    Else
                        .NoBico9 = 0
                    End If
                    If reader("No_EncAbe1") IsNot DBNull.Value Then
                        ' The No_EncAbe slots are numeric and default to 0 for null, like the
                        ' nozzle slots. Each value is copied as stored. This method does not
                        ' compare one slot with another or with any closing value.
                        .NoEncAbe1 = reader("No_EncAbe1")
                    Else
                        .NoEncAbe1 = 0
                    End If
                    If reader("No_EncAbe10") IsNot DBNull.Value Then
                        .NoEncAbe10 = reader("No_EncAbe10")
                    Else
                        .NoEncAbe10 = 0
                    End If
                    If reader("No_EncAbe11") IsNot DBNull.Value Then
                        .NoEncAbe11 = reader("No_EncAbe11")
                    Else
                        .NoEncAbe11 = 0
                    End If
                    If reader("No_EncAbe12") IsNot DBNull.Value Then
                        .NoEncAbe12 = reader("No_EncAbe12")
                    Else
                        .NoEncAbe12 = 0
                    End If
                    If reader("No_EncAbe13") IsNot DBNull.Value Then
                        .NoEncAbe13 = reader("No_EncAbe13")
                    Else
                        .NoEncAbe13 = 0
                    End If
                    If reader("No_EncAbe14") IsNot DBNull.Value Then
                        .NoEncAbe14 = reader("No_EncAbe14")
                    Else
                        .NoEncAbe14 = 0
                    End If
                    If reader("No_EncAbe15") IsNot DBNull.Value Then
                        .NoEncAbe15 = reader("No_EncAbe15")
                    Else
                        .NoEncAbe15 = 0
                    End If
                    If reader("No_EncAbe16") IsNot DBNull.Value Then
                        .NoEncAbe16 = reader("No_EncAbe16")
                    Else
                        .NoEncAbe16 = 0
                    End If
                    If reader("No_EncAbe17") IsNot DBNull.Value Then
                        .NoEncAbe17 = reader("No_EncAbe17")
                    Else
                        .NoEncAbe17 = 0
                    End If
                    If reader("No_EncAbe18") IsNot DBNull.Value Then
                        .NoEncAbe18 = reader("No_EncAbe18")
                    Else
                        .NoEncAbe18 = 0
                    End If
                    If reader("No_EncAbe19") IsNot DBNull.Value Then
                        .NoEncAbe19 = reader("No_EncAbe19")
                    Else
                        .NoEncAbe19 = 0
                    End If
                    If reader("No_EncAbe2") IsNot DBNull.Value Then
                        .NoEncAbe2 = reader("No_EncAbe2")
                    Else
                        .NoEncAbe2 = 0
                    End If
                    If reader("No_EncAbe20") IsNot DBNull.Value Then
                        .NoEncAbe20 = reader("No_EncAbe20")
                    Else
                        .NoEncAbe20 = 0
                    End If
                    If reader("No_EncAbe3") IsNot DBNull.Value Then
                        .NoEncAbe3 = reader("No_EncAbe3")
                    Else
                        .NoEncAbe3 = 0
                    End If
                    If reader("No_EncAbe4") IsNot DBNull.Value Then
                        .NoEncAbe4 = reader("No_EncAbe4")
                    Else
                        .NoEncAbe4 = 0
                    End If
                    If reader("No_EncAbe5") IsNot DBNull.Value Then
                        .NoEncAbe5 = reader("No_EncAbe5")
                    Else
                        .NoEncAbe5 = 0
                    End If
                    If reader("No_EncAbe6") IsNot DBNull.Value Then
                        .NoEncAbe6 = reader("No_EncAbe6")
                    Else
                        .NoEncAbe6 = 0
                    End If
                    If reader("No_EncAbe7") IsNot DBNull.Value Then
                        .NoEncAbe7 = reader("No_EncAbe7")
                    Else
                        .NoEncAbe7 = 0
                    End If
                    If reader("No_EncAbe8") IsNot DBNull.Value Then
                        .NoEncAbe8 = reader("No_EncAbe8")
                    Else
                        .NoEncAbe8 = 0
                    End If
                    If reader("No_EncAbe9") IsNot DBNull.Value Then
                        .NoEncAbe9 = reader("No_EncAbe9")
                    Else
                        .NoEncAbe9 = 0
                    End If
                    If reader("No_EncFec1") IsNot DBNull.Value Then
                        ' No_EncFec values are copied, not derived. For example, with No_EncAbe1 =
                        ' 1000 and No_EncFec1 = 1250 in the row, the object holds both numbers.
                        ' QtVenda1 holds whatever the Qt_Venda1 column stores, and the difference
                        ' of 250 is not computed here.
                        .NoEncFec1 = reader("No_EncFec1")
                    Else
                        .NoEncFec1 = 0
                    End If
                    If reader("No_EncFec10") IsNot DBNull.Value Then
                        .NoEncFec10 = reader("No_EncFec10")
                    Else
                        .NoEncFec10 = 0
                    End If
                    If reader("No_EncFec11") IsNot DBNull.Value Then
                        .NoEncFec11 = reader("No_EncFec11")
                    Else
                        .NoEncFec11 = 0
                    End If
                    If reader("No_EncFec12") IsNot DBNull.Value Then
                        .NoEncFec12 = reader("No_EncFec12")
                    Else
                        .NoEncFec12 = 0
                    End If
                    If reader("No_EncFec13") IsNot DBNull.Value Then
                        .NoEncFec13 = reader("No_EncFec13")
                    Else
                        .NoEncFec13 = 0
                    End If
                    If reader("No_EncFec14") IsNot DBNull.Value Then
                        .NoEncFec14 = reader("No_EncFec14")
                    Else
                        .NoEncFec14 = 0
                    End If
                    If reader("No_EncFec15") IsNot DBNull.Value Then
                        .NoEncFec15 = reader("No_EncFec15")
                    Else
                        .NoEncFec15 = 0
                    End If
                    If reader("No_EncFec16") IsNot DBNull.Value Then
                        .NoEncFec16 = reader("No_EncFec16")
                    Else
                        .NoEncFec16 = 0
                    End If
                    If reader("No_EncFec17") IsNot DBNull.Value Then
                        .NoEncFec17 = reader("No_EncFec17")
                    Else
                        .NoEncFec17 = 0
                    End If
                    If reader("No_EncFec18") IsNot DBNull.Value Then
                        .NoEncFec18 = reader("No_EncFec18")
                    Else
                        .NoEncFec18 = 0
                    End If
                    If reader("No_EncFec19") IsNot DBNull.Value Then
                        .NoEncFec19 = reader("No_EncFec19")
                    Else
                        .NoEncFec19 = 0
                    End If
                    If reader("No_EncFec2") IsNot DBNull.Value Then
                        .NoEncFec2 = reader("No_EncFec2")
                    Else
                        .NoEncFec2 = 0
                    End If
                    If reader("No_EncFec20") IsNot DBNull.Value Then
                        .NoEncFec20 = reader("No_EncFec20")
                    Else
                        .NoEncFec20 = 0
                    End If
                    If reader("No_EncFec3") IsNot DBNull.Value Then
                        .NoEncFec3 = reader("No_EncFec3")
                    Else
                        .NoEncFec3 = 0
                    End If
                    If reader("No_EncFec4") IsNot DBNull.Value Then
                        .NoEncFec4 = reader("No_EncFec4")
                    Else
                        .NoEncFec4 = 0
                    End If
                    If reader("No_EncFec5") IsNot DBNull.Value Then
                        .NoEncFec5 = reader("No_EncFec5")
                    Else
                        .NoEncFec5 = 0
                    End If
                    If reader("No_EncFec6") IsNot DBNull.Value Then
                        .NoEncFec6 = reader("No_EncFec6")
                    Else
                        .NoEncFec6 = 0
                    End If
                    If reader("No_EncFec7") IsNot DBNull.Value Then
                        .NoEncFec7 = reader("No_EncFec7")
                    Else
                        .NoEncFec7 = 0
                    End If
                    If reader("No_EncFec8") IsNot DBNull.Value Then
                        .NoEncFec8 = reader("No_EncFec8")
                    Else
                        .NoEncFec8 = 0
                    End If
                    If reader("No_EncFec9") IsNot DBNull.Value Then
                        .NoEncFec9 = reader("No_EncFec9")
                    Else
                        .NoEncFec9 = 0
                    End If
                    If reader("No_NF1") IsNot DBNull.Value Then
                        ' Invoice numbers default to 0, while invoice dates default to
                        ' DateTime.MinValue. An unused invoice slot therefore reads as NoNF1 = 0,
                        ' DtNF1 at DateTime.MinValue and, further down, QtVolumeRec1 = 0.
                        .NoNF1 = reader("No_NF1")
                    Else
                        .NoNF1 = 0
                    End If
                    If reader("No_NF2") IsNot DBNull.Value Then
                        .NoNF2 = reader("No_NF2")
                    Else
                        .NoNF2 = 0
                    End If
                    If reader("No_NF3") IsNot DBNull.Value Then
                        .NoNF3 = reader("No_NF3")
                    Else
                        .NoNF3 = 0
                    End If
                    If reader("No_NF4") IsNot DBNull.Value Then
                        .NoNF4 = reader("No_NF4")
                    Else
                        .NoNF4 = 0
                    End If
                    If reader("No_NF5") IsNot DBNull.Value Then
                        .NoNF5 = reader("No_NF5")
                    Else
                        .NoNF5 = 0
                    End If
                    If reader("No_NF6") IsNot DBNull.Value Then
                        .NoNF6 = reader("No_NF6")
                    Else
                        .NoNF6 = 0
                    End If
                    If reader("No_Pagina") IsNot DBNull.Value Then
                        ' NoPagina is a single value for the whole record and defaults to 0 when
                        ' null, like the other plain numbers.
                        .NoPagina = reader("No_Pagina")
                    Else
                        .NoPagina = 0
                    End If
                    If reader("No_TanqDes1") IsNot DBNull.Value Then
                        ' The six No_TanqDes slots are numeric, with 0 for null. The twenty
                        ' No_Tanque slots below are text, with String.Empty for null. The two
                        ' groups cannot be compared directly without converting one side.
                        .NoTanqDes1 = reader("No_TanqDes1")
                    Else
                        .NoTanqDes1 = 0
                    End If
                    If reader("No_TanqDes2") IsNot DBNull.Value Then
                        .NoTanqDes2 = reader("No_TanqDes2")
                    Else
                        .NoTanqDes2 = 0
                    End If
                    If reader("No_TanqDes3") IsNot DBNull.Value Then
                        .NoTanqDes3 = reader("No_TanqDes3")
                    Else
                        .NoTanqDes3 = 0
                    End If
                    If reader("No_TanqDes4") IsNot DBNull.Value Then
                        .NoTanqDes4 = reader("No_TanqDes4")
                    Else
                        .NoTanqDes4 = 0
                    End If
                    If reader("No_TanqDes5") IsNot DBNull.Value Then
                        .NoTanqDes5 = reader("No_TanqDes5")
                    Else
                        .NoTanqDes5 = 0
                    End If
                    If reader("No_TanqDes6") IsNot DBNull.Value Then
                        .NoTanqDes6 = reader("No_TanqDes6")
                    Else
                        .NoTanqDes6 = 0
                    End If
                    ' An unset tank number slot reads as String.Empty, while an unset nozzle slot
                    ' above reads as 0. Code checking for an empty slot has to use the matching
                    ' default for each group.
                    If reader("No_Tanque1") IsNot DBNull.Value Then
                        .NoTanque1 = reader("No_Tanque1")
                    Else
                        .NoTanque1 = String.Empty
                    End If
                    If reader("No_Tanque10") IsNot DBNull.Value Then
                        .NoTanque10 = reader("No_Tanque10")
                    Else
                        .NoTanque10 = String.Empty
                    End If
                    If reader("No_Tanque11") IsNot DBNull.Value Then
                        .NoTanque11 = reader("No_Tanque11")
                    Else
                        .NoTanque11 = String.Empty
                    End If
                    If reader("No_Tanque12") IsNot DBNull.Value Then
                        .NoTanque12 = reader("No_Tanque12")
                    Else
                        .NoTanque12 = String.Empty
                    End If
                    If reader("No_Tanque13") IsNot DBNull.Value Then
                        .NoTanque13 = reader("No_Tanque13")
                    Else
                        .NoTanque13 = String.Empty
                    End If
                    If reader("No_Tanque14") IsNot DBNull.Value Then
                        .NoTanque14 = reader("No_Tanque14")
                    Else
                        .NoTanque14 = String.Empty
                    End If
                    If reader("No_Tanque15") IsNot DBNull.Value Then
                        .NoTanque15 = reader("No_Tanque15")
                    Else
                        .NoTanque15 = String.Empty
                    End If
                    If reader("No_Tanque16") IsNot DBNull.Value Then
                        .NoTanque16 = reader("No_Tanque16")
                    Else
                        .NoTanque16 = String.Empty
                    End If
                    If reader("No_Tanque17") IsNot DBNull.Value Then
                        .NoTanque17 = reader("No_Tanque17")
                    Else
                        .NoTanque17 = String.Empty
                    End If
                    If reader("No_Tanque18") IsNot DBNull.Value Then
                        .NoTanque18 = reader("No_Tanque18")
                    Else
                        .NoTanque18 = String.Empty
                    End If
                    If reader("No_Tanque19") IsNot DBNull.Value Then
                        .NoTanque19 = reader("No_Tanque19")
                    Else
                        .NoTanque19 = String.Empty
                    End If
                    If reader("No_Tanque2") IsNot DBNull.Value Then
                        .NoTanque2 = reader("No_Tanque2")
                    Else
                        .NoTanque2 = String.Empty
                    End If
                    If reader("No_Tanque20") IsNot DBNull.Value Then
                        .NoTanque20 = reader("No_Tanque20")
                    Else
                        .NoTanque20 = String.Empty
                    End If
                    If reader("No_Tanque3") IsNot DBNull.Value Then
                        .NoTanque3 = reader("No_Tanque3")
                    Else
                        .NoTanque3 = String.Empty
                    End If
                    If reader("No_Tanque4") IsNot DBNull.Value Then
                        .NoTanque4 = reader("No_Tanque4")
                    Else
                        .NoTanque4 = String.Empty
                    End If
                    If reader("No_Tanque5") IsNot DBNull.Value Then
                        .NoTanque5 = reader("No_Tanque5")
                    Else
                        .NoTanque5 = String.Empty
                    End If
                    If reader("No_Tanque6") IsNot DBNull.Value Then
                        .NoTanque6 = reader("No_Tanque6")
                    Else
                        .NoTanque6 = String.Empty
                    End If
                    If reader("No_Tanque7") IsNot DBNull.Value Then
                        .NoTanque7 = reader("No_Tanque7")
                    Else
                        .NoTanque7 = String.Empty
                    End If
                    If reader("No_Tanque8") IsNot DBNull.Value Then
                        .NoTanque8 = reader("No_Tanque8")
                    Else
                        .NoTanque8 = String.Empty
                    End If
                    If reader("No_Tanque9") IsNot DBNull.Value Then
                        .NoTanque9 = reader("No_Tanque9")
                    Else
                        .NoTanque9 = String.Empty
                    End If
                    If reader("Qt_Afericoes1") IsNot DBNull.Value Then
                        ' Qt_Afericoes slots default to 0 when null. This method does no
                        ' arithmetic with them, so QtVenda and the stock fields are not adjusted
                        ' by these counts when the record is loaded.
                        .QtAfericoes1 = reader("Qt_Afericoes1")
                    Else
                        .QtAfericoes1 = 0
                    End If
                    If reader("Qt_Afericoes10") IsNot DBNull.Value Then
                        .QtAfericoes10 = reader("Qt_Afericoes10")
                    Else
                        .QtAfericoes10 = 0
                    End If
                    If reader("Qt_Afericoes11") IsNot DBNull.Value Then
                        .QtAfericoes11 = reader("Qt_Afericoes11")
                    Else
                        .QtAfericoes11 = 0
                    End If
                    If reader("Qt_Afericoes12") IsNot DBNull.Value Then
                        .QtAfericoes12 = reader("Qt_Afericoes12")
                    Else
                        .QtAfericoes12 = 0
                    End If
                    If reader("Qt_Afericoes13") IsNot DBNull.Value Then
                        .QtAfericoes13 = reader("Qt_Afericoes13")
                    Else
                        .QtAfericoes13 = 0
                    End If
                    If reader("Qt_Afericoes14") IsNot DBNull.Value Then
                        .QtAfericoes14 = reader("Qt_Afericoes14")
                    Else
                        .QtAfericoes14 = 0
                    End If
                    If reader("Qt_Afericoes15") IsNot DBNull.Value Then
                        .QtAfericoes15 = reader("Qt_Afericoes15")
                    Else
                        .QtAfericoes15 = 0
                    End If
                    If reader("Qt_Afericoes16") IsNot DBNull.Value Then
                        .QtAfericoes16 = reader("Qt_Afericoes16")
                    Else
                        .QtAfericoes16 = 0
                    End If
                    If reader("Qt_Afericoes17") IsNot DBNull.Value Then
                        .QtAfericoes17 = reader("Qt_Afericoes17")
                    Else
                        .QtAfericoes17 = 0
                    End If
                    If reader("Qt_Afericoes18") IsNot DBNull.Value Then
                        .QtAfericoes18 = reader("Qt_Afericoes18")
                    Else
                        .QtAfericoes18 = 0
                    End If
                    If reader("Qt_Afericoes19") IsNot DBNull.Value Then
                        .QtAfericoes19 = reader("Qt_Afericoes19")
                    Else
                        .QtAfericoes19 = 0
                    End If
                    If reader("Qt_Afericoes2") IsNot DBNull.Value Then
                        .QtAfericoes2 = reader("Qt_Afericoes2")
                    Else
                        .QtAfericoes2 = 0
                    End If
                    If reader("Qt_Afericoes20") IsNot DBNull.Value Then
                        .QtAfericoes20 = reader("Qt_Afericoes20")
                    Else
                        .QtAfericoes20 = 0
                    End If
                    If reader("Qt_Afericoes3") IsNot DBNull.Value Then
                        .QtAfericoes3 = reader("Qt_Afericoes3")
                    Else
                        .QtAfericoes3 = 0
                    End If
                    If reader("Qt_Afericoes4") IsNot DBNull.Value Then
                        .QtAfericoes4 = reader("Qt_Afericoes4")
                    Else
                        .QtAfericoes4 = 0
                    End If
                    If reader("Qt_Afericoes5") IsNot DBNull.Value Then
                        .QtAfericoes5 = reader("Qt_Afericoes5")
                    Else
                        .QtAfericoes5 = 0
                    End If
                    If reader("Qt_Afericoes6") IsNot DBNull.Value Then
                        .QtAfericoes6 = reader("Qt_Afericoes6")
                    Else
                        .QtAfericoes6 = 0
                    End If
                    If reader("Qt_Afericoes7") IsNot DBNull.Value Then
                        .QtAfericoes7 = reader("Qt_Afericoes7")
                    Else
                        .QtAfericoes7 = 0
                    End If
                    If reader("Qt_Afericoes8") IsNot DBNull.Value Then
                        .QtAfericoes8 = reader("Qt_Afericoes8")
                    Else
                        .QtAfericoes8 = 0
                    End If
                    If reader("Qt_Afericoes9") IsNot DBNull.Value Then
                        .QtAfericoes9 = reader("Qt_Afericoes9")
                    Else
                        .QtAfericoes9 = 0
                    End If
                    If reader("Qt_Diferenca") IsNot DBNull.Value Then
                        ' The four difference columns, Qt_Diferenca, Qt_DiferencaAConsiderar,
                        ' Qt_DiferencaConstatada and Qt_DifrencaPermitida, are loaded
                        ' independently. For example, a row with Qt_Diferenca = -12 and a null
                        ' Qt_DiferencaConstatada gives QtDiferenca = -12 and QtDiferencaConstatada
                        ' = 0. Neither value is filled from the other.
                        .QtDiferenca = reader("Qt_Diferenca")
                    Else
                        .QtDiferenca = 0
                    End If
                    If reader("Qt_DiferencaAConsiderar") IsNot DBNull.Value Then
                        .QtDiferencaAConsiderar = reader("Qt_DiferencaAConsiderar")
                    Else
                        .QtDiferencaAConsiderar = 0
                    End If
                    If reader("Qt_DiferencaConstatada") IsNot DBNull.Value Then
                        .QtDiferencaConstatada = reader("Qt_DiferencaConstatada")
                    Else
                        .QtDiferencaConstatada = 0
                    End If
                    If reader("Qt_DifrencaPermitida") IsNot DBNull.Value Then
                        ' QtDifrencaPermitida keeps the spelling of its column name. Renaming the
                        ' property without the column breaks this line at compile time. Renaming
                        ' the column without the code breaks the reader lookup at run time.
                        .QtDifrencaPermitida = reader("Qt_DifrencaPermitida")
                    Else
                        .QtDifrencaPermitida = 0
                    End If
                    If reader("Qt_EstAbeTanq1") IsNot DBNull.Value Then
                        ' Opening tank quantities default to 0. A stored value keeps its sign, and
                        ' a negative quantity is neither clipped nor rejected here.
                        .QtEstAbeTanq1 = reader("Qt_EstAbeTanq1")
                    Else
                        .QtEstAbeTanq1 = 0
                    End If
                    If reader("Qt_EstAbeTanq2") IsNot DBNull.Value Then
                        .QtEstAbeTanq2 = reader("Qt_EstAbeTanq2")
                    Else
                        .QtEstAbeTanq2 = 0
                    End If
                    If reader("Qt_EstAbeTanq3") IsNot DBNull.Value Then
                        .QtEstAbeTanq3 = reader("Qt_EstAbeTanq3")
                    Else
                        .QtEstAbeTanq3 = 0
                    End If
                    If reader("Qt_EstAbeTanq4") IsNot DBNull.Value Then
                        .QtEstAbeTanq4 = reader("Qt_EstAbeTanq4")
                    Else
                        .QtEstAbeTanq4 = 0
                    End If
                    If reader("Qt_EstAbeTanq5") IsNot DBNull.Value Then
                        .QtEstAbeTanq5 = reader("Qt_EstAbeTanq5")
                    Else
                        .QtEstAbeTanq5 = 0
                    End If
                    If reader("Qt_EstAbeTanq6") IsNot DBNull.Value Then
                        .QtEstAbeTanq6 = reader("Qt_EstAbeTanq6")
                    Else
                        .QtEstAbeTanq6 = 0
                    End If
                    If reader("Qt_EstFecTanq1") IsNot DBNull.Value Then
                        ' Closing tank quantities mirror the opening ones slot for slot. Each is
                        ' read from its own column, with 0 for null.
                        .QtEstFecTanq1 = reader("Qt_EstFecTanq1")
                    Else
                        .QtEstFecTanq1 = 0
                    End If
                    If reader("Qt_EstFecTanq2") IsNot DBNull.Value Then
                        .QtEstFecTanq2 = reader("Qt_EstFecTanq2")
                    Else
                        .QtEstFecTanq2 = 0
                    End If
                    If reader("Qt_EstFecTanq3") IsNot DBNull.Value Then
                        .QtEstFecTanq3 = reader("Qt_EstFecTanq3")
                    Else
                        .QtEstFecTanq3 = 0
                    End If
                    If reader("Qt_EstFecTanq4") IsNot DBNull.Value Then
                        .QtEstFecTanq4 = reader("Qt_EstFecTanq4")
                    Else
                        .QtEstFecTanq4 = 0
                    End If
                    If reader("Qt_EstFecTanq5") IsNot DBNull.Value Then
                        .QtEstFecTanq5 = reader("Qt_EstFecTanq5")
                    Else
                        .QtEstFecTanq5 = 0
                    End If
                    If reader("Qt_EstFecTanq6") IsNot DBNull.Value Then
                        .QtEstFecTanq6 = reader("Qt_EstFecTanq6")
                    Else
                        .QtEstFecTanq6 = 0
                    End If
                    If reader("Qt_Estoque") IsNot DBNull.Value Then
                        ' QtEstoque, QtEstoqueEscritural and QtEstoqueFechamento come from three
                        ' separate columns. For example, a row with Qt_Estoque = 5000 and a null
                        ' Qt_EstoqueEscritural yields 5000 and 0 on the object. Neither value is
                        ' copied from the other.
                        .QtEstoque = reader("Qt_Estoque")
                    Else
                        .QtEstoque = 0
                    End If
                    If reader("Qt_EstoqueEscritural") IsNot DBNull.Value Then
                        .QtEstoqueEscritural = reader("Qt_EstoqueEscritural")
                    Else
                        .QtEstoqueEscritural = 0
                    End If
                    If reader("Qt_EstoqueFechamento") IsNot DBNull.Value Then
                        .QtEstoqueFechamento = reader("Qt_EstoqueFechamento")
                    Else
                        .QtEstoqueFechamento = 0
                    End If
                    If reader("Qt_EstoqueSisTubulacaoAntesAlteracao") IsNot DBNull.Value Then
                        ' This single value is loaded with the same 0-for-null rule as
                        ' CdSisTubulacao. No other earlier value is kept by this method.
                        .QtEstoqueSisTubulacaoAntesAlteracao = reader("Qt_EstoqueSisTubulacaoAntesAlteracao")
                    Else
                        .QtEstoqueSisTubulacaoAntesAlteracao = 0
                    End If
                    If reader("Qt_PerdasSobras") IsNot DBNull.Value Then
                        ' QtPerdasSobras can be any stored number, negative included. It becomes 0
                        ' when null, which reads the same as a stored 0.
                        .QtPerdasSobras = reader("Qt_PerdasSobras")
                    Else
                        .QtPerdasSobras = 0
                    End If
                    If reader("Qt_TotEstAbertura") IsNot DBNull.Value Then
                        ' The total is read from its own column, not summed from the slots. With
                        ' Qt_EstAbeTanq1 = 1000, Qt_EstAbeTanq2 = 500 and a null
                        ' Qt_TotEstAbertura, the object holds QtEstAbeTanq1 = 1000, QtEstAbeTanq2
                        ' = 500 and QtTotEstAbertura = 0, not 1500.
                        .QtTotEstAbertura = reader("Qt_TotEstAbertura")
                    Else
                        .QtTotEstAbertura = 0
                    End If
                    If reader("Qt_TotEstFechamento") IsNot DBNull.Value Then
                        ' QtTotEstFechamento follows the same rule for the closing slots. It holds
                        ' whatever the column stores, or 0 for null, regardless of what the six
                        ' QtEstFecTanq values add up to.
                        .QtTotEstFechamento = reader("Qt_TotEstFechamento")
                    Else
                        .QtTotEstFechamento = 0
                    End If
                    If reader("Qt_TotVolumeRec") IsNot DBNull.Value Then
                        ' QtTotVolumeRec is likewise not the sum of QtVolumeRec1 to QtVolumeRec6.
                        ' A caller that needs the sum must add the slots itself.
                        .QtTotVolumeRec = reader("Qt_TotVolumeRec")
                    Else
                        .QtTotVolumeRec = 0
                    End If
                    If reader("Qt_Venda1") IsNot DBNull.Value Then
                        ' Sales quantities per slot default to 0. A null slot and a stored zero
                        ' sale read the same, so counting active slots by a nonzero QtVenda value
                        ' treats both as unused.
                        .QtVenda1 = reader("Qt_Venda1")
                    Else
                        .QtVenda1 = 0
                    End If
                    If reader("Qt_Venda10") IsNot DBNull.Value Then
                        .QtVenda10 = reader("Qt_Venda10")
                    Else
                        .QtVenda10 = 0
                    End If
                    If reader("Qt_Venda11") IsNot DBNull.Value Then
                        .QtVenda11 = reader("Qt_Venda11")
                    Else
                        .QtVenda11 = 0
                    End If
                    If reader("Qt_Venda12") IsNot DBNull.Value Then
                        .QtVenda12 = reader("Qt_Venda12")
                    Else
                        .QtVenda12 = 0
                    End If
                    If reader("Qt_Venda13") IsNot DBNull.Value Then
                        .QtVenda13 = reader("Qt_Venda13")
                    Else
                        .QtVenda13 = 0
                    End If
                    If reader("Qt_Venda14") IsNot DBNull.Value Then
                        .QtVenda14 = reader("Qt_Venda14")
                    Else
                        .QtVenda14 = 0
                    End If
                    If reader("Qt_Venda15") IsNot DBNull.Value Then
                        .QtVenda15 = reader("Qt_Venda15")
                    Else
                        .QtVenda15 = 0
                    End If
                    If reader("Qt_Venda16") IsNot DBNull.Value Then
                        .QtVenda16 = reader("Qt_Venda16")
                    Else
                        .QtVenda16 = 0
                    End If
                    If reader("Qt_Venda17") IsNot DBNull.Value Then
                        .QtVenda17 = reader("Qt_Venda17")
                    Else
                        .QtVenda17 = 0
                    End If
                    If reader("Qt_Venda18") IsNot DBNull.Value Then
                        .QtVenda18 = reader("Qt_Venda18")
                    Else
                        .QtVenda18 = 0
                    End If
                    If reader("Qt_Venda19") IsNot DBNull.Value Then
                        .QtVenda19 = reader("Qt_Venda19")
                    Else
                        .QtVenda19 = 0
                    End If
                    If reader("Qt_Venda2") IsNot DBNull.Value Then
                        .QtVenda2 = reader("Qt_Venda2")
                    Else
                        .QtVenda2 = 0
                    End If
                    If reader("Qt_Venda20") IsNot DBNull.Value Then
                        .QtVenda20 = reader("Qt_Venda20")
                    Else
                        .QtVenda20 = 0
                    End If
                    If reader("Qt_Venda3") IsNot DBNull.Value Then
                        .QtVenda3 = reader("Qt_Venda3")
                    Else
                        .QtVenda3 = 0
                    End If
                    If reader("Qt_Venda4") IsNot DBNull.Value Then
                        .QtVenda4 = reader("Qt_Venda4")
                    Else
                        .QtVenda4 = 0
                    End If
                    If reader("Qt_Venda5") IsNot DBNull.Value Then
                        .QtVenda5 = reader("Qt_Venda5")
                    Else
                        .QtVenda5 = 0
                    End If
                    If reader("Qt_Venda6") IsNot DBNull.Value Then
                        .QtVenda6 = reader("Qt_Venda6")
                    Else
                        .QtVenda6 = 0
                    End If
                    If reader("Qt_Venda7") IsNot DBNull.Value Then
                        .QtVenda7 = reader("Qt_Venda7")
                    Else
                        .QtVenda7 = 0
                    End If
                    If reader("Qt_Venda8") IsNot DBNull.Value Then
                        .QtVenda8 = reader("Qt_Venda8")
                    Else
                        .QtVenda8 = 0
                    End If
                    If reader("Qt_Venda9") IsNot DBNull.Value Then
                        .QtVenda9 = reader("Qt_Venda9")
                    Else
                        .QtVenda9 = 0
                    End If
                    If reader("Qt_VendaDia") IsNot DBNull.Value Then
                        ' QtVendaDia comes from its own column. If the row has Qt_Venda1 = 300,
                        ' Qt_Venda2 = 200 and a null Qt_VendaDia, the object holds QtVendaDia = 0
                        ' rather than 500.
                        .QtVendaDia = reader("Qt_VendaDia")
                    Else
                        .QtVendaDia = 0
                    End If
                    If reader("Qt_VolumeDisp") IsNot DBNull.Value Then
                        ' QtVolumeDisp is copied as stored, with 0 for null. It is not derived
                        ' here from the stock, received or sales values.
                        .QtVolumeDisp = reader("Qt_VolumeDisp")
                    Else
                        .QtVolumeDisp = 0
                    End If
                    If reader("Qt_VolumeRec1") IsNot DBNull.Value Then
                        ' The six received volume slots pair by number with the six invoice slots
                        ' above. An invoice slot with a date and number but a null Qt_VolumeRec
                        ' gets QtVolumeRec = 0.
                        .QtVolumeRec1 = reader("Qt_VolumeRec1")
                    Else
                        .QtVolumeRec1 = 0
                    End If
                    If reader("Qt_VolumeRec2") IsNot DBNull.Value Then
                        .QtVolumeRec2 = reader("Qt_VolumeRec2")
                    Else
                        .QtVolumeRec2 = 0
                    End If
                    If reader("Qt_VolumeRec3") IsNot DBNull.Value Then
                        .QtVolumeRec3 = reader("Qt_VolumeRec3")
                    Else
                        .QtVolumeRec3 = 0
                    End If
                    If reader("Qt_VolumeRec4") IsNot DBNull.Value Then
                        .QtVolumeRec4 = reader("Qt_VolumeRec4")
                    Else
                        .QtVolumeRec4 = 0
                    End If
                    If reader("Qt_VolumeRec5") IsNot DBNull.Value Then
                        .QtVolumeRec5 = reader("Qt_VolumeRec5")
                    Else
                        .QtVolumeRec5 = 0
                    End If
                    If reader("Qt_VolumeRec6") IsNot DBNull.Value Then
                        .QtVolumeRec6 = reader("Qt_VolumeRec6")
                    Else
                        .QtVolumeRec6 = 0
                    End If
                    If reader("Vl_VendasAcuMes") IsNot DBNull.Value Then
                        ' Sales amounts default to 0 when null, so a missing value and a real zero
                        ' look the same once loaded.
                        .VlVendasAcuMes = reader("Vl_VendasAcuMes")
                    Else
                        .VlVendasAcuMes = 0
                    End If
                    If reader("Vl_VendasDia") IsNot DBNull.Value Then
                        ' VlVendasDia and VlVendasAcuMes come from separate columns. The daily
                        ' value is not added to or checked against the monthly one here.
                        .VlVendasDia = reader("Vl_VendasDia")
                    Else
                        .VlVendasDia = 0
                    End If
                    If reader("No_CheckSum") IsNot DBNull.Value Then
                        ' No_CheckSum is loaded like any other number, with null giving 0. Nothing
                        ' in this method compares it with the other fields.
                        .NoCheckSum = reader("No_CheckSum")
                    Else
                        ' This is the last column read. After it, each property assigned in this
                        ' block holds either the row's value or its fixed default, and the object
                        ' is complete before the reader is closed.
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception

            ' The caught exception is thrown again as is, so the caller receives the same
            ' exception object and type. Examples are the ErroGenericoException from a refused
            ' permission or a conversion error raised by a column. The Finally block still runs
            ' after this throw, so the reader is closed before the exception leaves the method.
            Throw ex

        Finally

            'Finaliza os componentes
            If reader IsNot Nothing Then
                ' Finally runs on every path, including a refused permission and a failed
                ' conversion. If the throw came before the query, reader is still Nothing, which
                ' is why it is tested first. By the time this runs, all values have already been
                ' copied into the object.
                reader.Close()
            End If

        End Try

        ' This returns Nothing when no row matched. If any step above fails, the exception reaches
        ' the caller instead of a partly filled object.
        Return lmcEmAndamento

    End Function

#End Region

End Class
