' Reads the Lmc records for the given user, product and date and returns them as a list of
' LmcEmAndamentoBO. First it checks the "Consultar" permission. Then it asks a data-access object
' from FabricaDeDados to run the query, and copies every row of the returned reader into a new
' business object, replacing each database NULL with a default chosen by type. The class's BDados
' value is passed both to the data layer and to every object it creates. The reader is closed in a
' Finally block whether the mapping succeeds or fails, and the caller gets a new list, which is
' empty when the query returns no rows.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador

Partial Public Class LmcEmAndamentoBP
    ''' <summary>
    ''' The three filters go to the data layer unchanged. Their defaults are 0, 0 and Nothing, and
    ''' Nothing for a DateTime parameter is DateTime.MinValue, so a caller that omits DtLmc sends
    ''' that value rather than a null. This method does not decide how the query treats those
    ''' default values.
    ''' </summary>
    Friend Function _consultar(Optional CdPessoaUsuaria As Integer = 0,
                               Optional CdProduto As Integer = 0,
                               Optional DtLmc As DateTime = Nothing) As List(Of LmcEmAndamentoBO)
        ' The data-access object is created before the Try block, so a failure while creating it
        ' reaches the caller directly and skips the Catch and Finally below. No reader exists at
        ' that point, so nothing is left open.
        Dim dal As ILmcEmAndamentoDAL = FabricaDeDados.FabricarLmcEmAndamentoDAL
        ' Starts as Nothing so the Finally block can tell whether a reader was obtained. If the
        ' permission check or the data-layer call throws, drd is still Nothing and Close is
        ' skipped.
        Dim drd As Data.Common.DbDataReader = Nothing
        ' Created up front so the method returns an empty list, not Nothing, when the query yields
        ' no rows, and callers can iterate the result without a null check.
        Dim resultado As New List(Of LmcEmAndamentoBO)

        Try
            ' The permission check runs before any database access. A user without "Consultar"
            ' gets an ErroGenericoException and no query runs; that exception passes through the
            ' Catch below and is rethrown to the caller.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' BDados is handed to the data layer with the three filters, and the same BDados is
            ' later given to every object built from the rows. The returned reader stays open
            ' while the loop consumes it and is closed only in the Finally block.
            drd = dal._consultar(BDados, CdPessoaUsuaria, CdProduto, DtLmc)

            ' Read moves to the next row and returns False once the rows run out. One object is
            ' added per row in the order the reader delivers them, so the list keeps whatever
            ' order the query produced.
            Do While drd.Read
                ' A new object is built for each row. Reusing one instance would make every list
                ' entry the same object, holding the last row's values.
                Dim resultadoBO As New LmcEmAndamentoBO(BDados)

                ' Every assignment below follows one pattern: look up the column by name, compare
                ' it with DBNull.Value, then read it a second time to assign it. Because lookup is
                ' by name, the order of columns in the result set does not matter. A name absent
                ' from the result set makes the reader's indexer throw, which ends the whole call
                ' after the reader is closed.
                With resultadoBO
                    ' Integer codes default to 0 when NULL. The indexer returns Object, so the
                    ' assignment relies on implicit conversion to the property's type, and a value
                    ' that type cannot hold raises a conversion error here instead of being
                    ' defaulted. Example: Cd_Kardex = 42 gives CdKardex 42, while Cd_Kardex NULL
                    ' gives 0.
                    If drd("Cd_Kardex") IsNot DBNull.Value Then .CdKardex = drd("Cd_Kardex") Else .CdKardex = 0
                    If drd("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = drd("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If drd("Cd_Produto") IsNot DBNull.Value Then .CdProduto = drd("Cd_Produto") Else .CdProduto = 0
                    If drd("Cd_SisTubulacao") IsNot DBNull.Value Then .CdSisTubulacao = drd("Cd_SisTubulacao") Else .CdSisTubulacao = 0
                    ' Text columns default to String.Empty instead of Nothing, so these string
                    ' properties never receive a null from this method. A stored empty string and
                    ' a NULL both end up as String.Empty and cannot be told apart afterwards.
                    If drd("Ds_Justificativa") IsNot DBNull.Value Then .DsJustificativa = drd("Ds_Justificativa") Else .DsJustificativa = String.Empty
                    If drd("Ds_JustifivativaQueJaExistia") IsNot DBNull.Value Then .DsJustifivativaQueJaExistia = drd("Ds_JustifivativaQueJaExistia") Else .DsJustifivativaQueJaExistia = String.Empty
                    If drd("Ds_Observacao1") IsNot DBNull.Value Then .DsObservacao1 = drd("Ds_Observacao1") Else .DsObservacao1 = String.Empty
                    If drd("Ds_Observacao2") IsNot DBNull.Value Then .DsObservacao2 = drd("Ds_Observacao2") Else .DsObservacao2 = String.Empty
                    If drd("Ds_Observacao3") IsNot DBNull.Value Then .DsObservacao3 = drd("Ds_Observacao3") Else .DsObservacao3 = String.Empty
                    If drd("Ds_Observacao4") IsNot DBNull.Value Then .DsObservacao4 = drd("Ds_Observacao4") Else .DsObservacao4 = String.Empty
                    If drd("Ds_Observacao5") IsNot DBNull.Value Then .DsObservacao5 = drd("Ds_Observacao5") Else .DsObservacao5 = String.Empty
                    If drd("Ds_Precos") IsNot DBNull.Value Then .DsPrecos = drd("Ds_Precos") Else .DsPrecos = String.Empty
                    If drd("Ds_Tanques") IsNot DBNull.Value Then .DsTanques = drd("Ds_Tanques") Else .DsTanques = String.Empty
                    ' Date columns default to Nothing. If DtLmc and the six DtNF properties are
                    ' plain DateTime, Nothing becomes DateTime.MinValue, and a NULL date looks the
                    ' same as a stored DateTime.MinValue. If they are nullable, the value stays
                    ' null.
                    If drd("Dt_Lmc") IsNot DBNull.Value Then .DtLmc = drd("Dt_Lmc") Else .DtLmc = Nothing
                    If drd("Dt_NF1") IsNot DBNull.Value Then .DtNF1 = drd("Dt_NF1") Else .DtNF1 = Nothing
                    If drd("Dt_NF2") IsNot DBNull.Value Then .DtNF2 = drd("Dt_NF2") Else .DtNF2 = Nothing
                    If drd("Dt_NF3") IsNot DBNull.Value Then .DtNF3 = drd("Dt_NF3") Else .DtNF3 = Nothing
                    If drd("Dt_NF4") IsNot DBNull.Value Then .DtNF4 = drd("Dt_NF4") Else .DtNF4 = Nothing
                    If drd("Dt_NF5") IsNot DBNull.Value Then .DtNF5 = drd("Dt_NF5") Else .DtNF5 = Nothing
                    If drd("Dt_NF6") IsNot DBNull.Value Then .DtNF6 = drd("Dt_NF6") Else .DtNF6 = Nothing
                    ' Flag columns default to False, so a NULL flag behaves exactly like a flag
                    ' stored as false. A non-null value is converted to the property implicitly.
                    If drd("Ic_AjustarDiferencaLMC") IsNot DBNull.Value Then .IcAjustarDiferencaLMC = drd("Ic_AjustarDiferencaLMC") Else .IcAjustarDiferencaLMC = False
                    If drd("Ic_DiferencaMenorQuePermitido") IsNot DBNull.Value Then .IcDiferencaMenorQuePermitido = drd("Ic_DiferencaMenorQuePermitido") Else .IcDiferencaMenorQuePermitido = False
                    If drd("Ic_IgnorarEstoqueAcimaCapacidadeTanque") IsNot DBNull.Value Then .IcIgnorarEstoqueAcimaCapacidadeTanque = drd("Ic_IgnorarEstoqueAcimaCapacidadeTanque") Else .IcIgnorarEstoqueAcimaCapacidadeTanque = False
                    If drd("Ic_NaoConcluir") IsNot DBNull.Value Then .IcNaoConcluir = drd("Ic_NaoConcluir") Else .IcNaoConcluir = False
                    If drd("Ic_PerguntarDiferencaAcimaPermitido") IsNot DBNull.Value Then .IcPerguntarDiferencaAcimaPermitido = drd("Ic_PerguntarDiferencaAcimaPermitido") Else .IcPerguntarDiferencaAcimaPermitido = False
                    If drd("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = drd("Ic_Sincronizado") Else .IcSincronizado = False
                    ' The six Nm_EstAbeTanq and six Nm_EstFecTanq columns default to String.Empty,
                    ' while the Qt_EstAbeTanq and Qt_EstFecTanq columns with the same numbers
                    ' further down default to 0.0. Each number is filled from its own columns, so
                    ' a row can carry a name with a zero quantity, or a quantity with an empty
                    ' name.
                    If drd("Nm_EstAbeTanq1") IsNot DBNull.Value Then .NmEstAbeTanq1 = drd("Nm_EstAbeTanq1") Else .NmEstAbeTanq1 = String.Empty
                    If drd("Nm_EstAbeTanq2") IsNot DBNull.Value Then .NmEstAbeTanq2 = drd("Nm_EstAbeTanq2") Else .NmEstAbeTanq2 = String.Empty
                    If drd("Nm_EstAbeTanq3") IsNot DBNull.Value Then .NmEstAbeTanq3 = drd("Nm_EstAbeTanq3") Else .NmEstAbeTanq3 = String.Empty
                    If drd("Nm_EstAbeTanq4") IsNot DBNull.Value Then .NmEstAbeTanq4 = drd("Nm_EstAbeTanq4") Else .NmEstAbeTanq4 = String.Empty
                    If drd("Nm_EstAbeTanq5") IsNot DBNull.Value Then .NmEstAbeTanq5 = drd("Nm_EstAbeTanq5") Else .NmEstAbeTanq5 = String.Empty
                    If drd("Nm_EstAbeTanq6") IsNot DBNull.Value Then .NmEstAbeTanq6 = drd("Nm_EstAbeTanq6") Else .NmEstAbeTanq6 = String.Empty
                    If drd("Nm_EstFecTanq1") IsNot DBNull.Value Then .NmEstFecTanq1 = drd("Nm_EstFecTanq1") Else .NmEstFecTanq1 = String.Empty
                    If drd("Nm_EstFecTanq2") IsNot DBNull.Value Then .NmEstFecTanq2 = drd("Nm_EstFecTanq2") Else .NmEstFecTanq2 = String.Empty
                    If drd("Nm_EstFecTanq3") IsNot DBNull.Value Then .NmEstFecTanq3 = drd("Nm_EstFecTanq3") Else .NmEstFecTanq3 = String.Empty
                    If drd("Nm_EstFecTanq4") IsNot DBNull.Value Then .NmEstFecTanq4 = drd("Nm_EstFecTanq4") Else .NmEstFecTanq4 = String.Empty
                    If drd("Nm_EstFecTanq5") IsNot DBNull.Value Then .NmEstFecTanq5 = drd("Nm_EstFecTanq5") Else .NmEstFecTanq5 = String.Empty
                    If drd("Nm_EstFecTanq6") IsNot DBNull.Value Then .NmEstFecTanq6 = drd("Nm_EstFecTanq6") Else .NmEstFecTanq6 = String.Empty
                    If drd("Nm_Produto") IsNot DBNull.Value Then .NmProduto = drd("Nm_Produto") Else .NmProduto = String.Empty
                    If drd("No_Atualizacao") IsNot DBNull.Value Then .NoAtualizacao = drd("No_Atualizacao") Else .NoAtualizacao = 0
                    ' This is the only numeric column here that defaults to -1 instead of 0 when
                    ' NULL. As a result, No_BDFezAtualizacao NULL gives -1 while a stored 0 gives
                    ' 0, so a missing value stays distinguishable from a zero. Changing this
                    ' default to 0 would merge the two cases.
                    If drd("No_BDFezAtualizacao") IsNot DBNull.Value Then .NoBDFezAtualizacao = drd("No_BDFezAtualizacao") Else .NoBDFezAtualizacao = -1
                    ' No_Bico, like the No_EncAbe, No_EncFec, No_Tanque, Qt_Afericoes and Qt_Venda
                    ' groups below, has twenty columns numbered 1 to 20, each mapped to the
                    ' property with the same number. They are read in text order (1, 10, 11 … 19,
                    ' 2, 20, 3 …), which has no effect because each column is fetched by name.
                    ' NULL becomes 0.
                    If drd("No_Bico1") IsNot DBNull.Value Then .NoBico1 = drd("No_Bico1") Else .NoBico1 = 0
                    If drd("No_Bico10") IsNot DBNull.Value Then .NoBico10 = drd("No_Bico10") Else .NoBico10 = 0
                    If drd("No_Bico11") IsNot DBNull.Value Then .NoBico11 = drd("No_Bico11") Else .NoBico11 = 0
                    If drd("No_Bico12") IsNot DBNull.Value Then .NoBico12 = drd("No_Bico12") Else .NoBico12 = 0
                    If drd("No_Bico13") IsNot DBNull.Value Then .NoBico13 = drd("No_Bico13") Else .NoBico13 = 0
                    If drd("No_Bico14") IsNot DBNull.Value Then .NoBico14 = drd("No_Bico14") Else .NoBico14 = 0
                    If drd("No_Bico15") IsNot DBNull.Value Then .NoBico15 = drd("No_Bico15") Else .NoBico15 = 0
                    If drd("No_Bico16") IsNot DBNull.Value Then .NoBico16 = drd("No_Bico16") Else .NoBico16 = 0
                    If drd("No_Bico17") IsNot DBNull.Value Then .NoBico17 = drd("No_Bico17") Else .NoBico17 = 0
                    If drd("No_Bico18") IsNot DBNull.Value Then .NoBico18 = drd("No_Bico18") Else .NoBico18 = 0
                    If drd("No_Bico19") IsNot DBNull.Value Then .NoBico19 = drd("No_Bico19") Else .NoBico19 = 0
                    If drd("No_Bico2") IsNot DBNull.Value Then .NoBico2 = drd("No_Bico2") Else .NoBico2 = 0
                    If drd("No_Bico20") IsNot DBNull.Value Then .NoBico20 = drd("No_Bico20") Else .NoBico20 = 0
                    If drd("No_Bico3") IsNot DBNull.Value Then .NoBico3 = drd("No_Bico3") Else .NoBico3 = 0
                    If drd("No_Bico4") IsNot DBNull.Value Then .NoBico4 = drd("No_Bico4") Else .NoBico4 = 0
                    If drd("No_Bico5") IsNot DBNull.Value Then .NoBico5 = drd("No_Bico5") Else .NoBico5 = 0
                    If drd("No_Bico6") IsNot DBNull.Value Then .NoBico6 = drd("No_Bico6") Else .NoBico6 = 0
                    If drd("No_Bico7") IsNot DBNull.Value Then .NoBico7 = drd("No_Bico7") Else .NoBico7 = 0
                    If drd("No_Bico8") IsNot DBNull.Value Then .NoBico8 = drd("No_Bico8") Else .NoBico8 = 0
                    If drd("No_Bico9") IsNot DBNull.Value Then .NoBico9 = drd("No_Bico9") Else .NoBico9 = 0
                    ' Both twenty-column reading groups, No_EncAbe and No_EncFec, default to the
                    ' Double literal 0.0 when NULL. A missing reading therefore carries the same
                    ' value as a stored zero once it is in the object.
                    If drd("No_EncAbe1") IsNot DBNull.Value Then .NoEncAbe1 = drd("No_EncAbe1") Else .NoEncAbe1 = 0.0
                    If drd("No_EncAbe10") IsNot DBNull.Value Then .NoEncAbe10 = drd("No_EncAbe10") Else .NoEncAbe10 = 0.0
                    If drd("No_EncAbe11") IsNot DBNull.Value Then .NoEncAbe11 = drd("No_EncAbe11") Else .NoEncAbe11 = 0.0
                    If drd("No_EncAbe12") IsNot DBNull.Value Then .NoEncAbe12 = drd("No_EncAbe12") Else .NoEncAbe12 = 0.0
                    If drd("No_EncAbe13") IsNot DBNull.Value Then .NoEncAbe13 = drd("No_EncAbe13") Else .NoEncAbe13 = 0.0
                    If drd("No_EncAbe14") IsNot DBNull.Value Then .NoEncAbe14 = drd("No_EncAbe14") Else .NoEncAbe14 = 0.0
                    If drd("No_EncAbe15") IsNot DBNull.Value Then .NoEncAbe15 = drd("No_EncAbe15") Else .NoEncAbe15 = 0.0
                    If drd("No_EncAbe16") IsNot DBNull.Value Then .NoEncAbe16 = drd("No_EncAbe16") Else .NoEncAbe16 = 0.0
                    If drd("No_EncAbe17") IsNot DBNull.Value Then .NoEncAbe17 = drd("No_EncAbe17") Else .NoEncAbe17 = 0.0
                    If drd("No_EncAbe18") IsNot DBNull.Value Then .NoEncAbe18 = drd("No_EncAbe18") Else .NoEncAbe18 = 0.0
                    If drd("No_EncAbe19") IsNot DBNull.Value Then .NoEncAbe19 = drd("No_EncAbe19") Else .NoEncAbe19 = 0.0
                    If drd("No_EncAbe2") IsNot DBNull.Value Then .NoEncAbe2 = drd("No_EncAbe2") Else .NoEncAbe2 = 0.0
                    If drd("No_EncAbe20") IsNot DBNull.Value Then .NoEncAbe20 = drd("No_EncAbe20") Else .NoEncAbe20 = 0.0
                    If drd("No_EncAbe3") IsNot DBNull.Value Then .NoEncAbe3 = drd("No_EncAbe3") Else .NoEncAbe3 = 0.0
                    If drd("No_EncAbe4") IsNot DBNull.Value Then .NoEncAbe4 = drd("No_EncAbe4") Else .NoEncAbe4 = 0.0
                    If drd("No_EncAbe5") IsNot DBNull.Value Then .NoEncAbe5 = drd("No_EncAbe5") Else .NoEncAbe5 = 0.0
                    If drd("No_EncAbe6") IsNot DBNull.Value Then .NoEncAbe6 = drd("No_EncAbe6") Else .NoEncAbe6 = 0.0
                    If drd("No_EncAbe7") IsNot DBNull.Value Then .NoEncAbe7 = drd("No_EncAbe7") Else .NoEncAbe7 = 0.0
                    If drd("No_EncAbe8") IsNot DBNull.Value Then .NoEncAbe8 = drd("No_EncAbe8") Else .NoEncAbe8 = 0.0
                    If drd("No_EncAbe9") IsNot DBNull.Value Then .NoEncAbe9 = drd("No_EncAbe9") Else .NoEncAbe9 = 0.0
                    If drd("No_EncFec1") IsNot DBNull.Value Then .NoEncFec1 = drd("No_EncFec1") Else .NoEncFec1 = 0.0
                    If drd("No_EncFec10") IsNot DBNull.Value Then .NoEncFec10 = drd("No_EncFec10") Else .NoEncFec10 = 0.0
                    If drd("No_EncFec11") IsNot DBNull.Value Then .NoEncFec11 = drd("No_EncFec11") Else .NoEncFec11 = 0.0
                    If drd("No_EncFec12") IsNot DBNull.Value Then .NoEncFec12 = drd("No_EncFec12") Else .NoEncFec12 = 0.0
                    If drd("No_EncFec13") IsNot DBNull.Value Then .NoEncFec13 = drd("No_EncFec13") Else .NoEncFec13 = 0.0
                    If drd("No_EncFec14") IsNot DBNull.Value Then .NoEncFec14 = drd("No_EncFec14") Else .NoEncFec14 = 0.0
                    If drd("No_EncFec15") IsNot DBNull.Value Then .NoEncFec15 = drd("No_EncFec15") Else .NoEncFec15 = 0.0
                    If drd("No_EncFec16") IsNot DBNull.Value Then .NoEncFec16 = drd("No_EncFec16") Else .NoEncFec16 = 0.0
                    If drd("No_EncFec17") IsNot DBNull.Value Then .NoEncFec17 = drd("No_EncFec17") Else .NoEncFec17 = 0.0
                    If drd("No_EncFec18") IsNot DBNull.Value Then .NoEncFec18 = drd("No_EncFec18") Else .NoEncFec18 = 0.0
                    If drd("No_EncFec19") IsNot DBNull.Value Then .NoEncFec19 = drd("No_EncFec19") Else .NoEncFec19 = 0.0
                    If drd("No_EncFec2") IsNot DBNull.Value Then .NoEncFec2 = drd("No_EncFec2") Else .NoEncFec2 = 0.0
                    If drd("No_EncFec20") IsNot DBNull.Value Then .NoEncFec20 = drd("No_EncFec20") Else .NoEncFec20 = 0.0
                    If drd("No_EncFec3") IsNot DBNull.Value Then .NoEncFec3 = drd("No_EncFec3") Else .NoEncFec3 = 0.0
                    If drd("No_EncFec4") IsNot DBNull.Value Then .NoEncFec4 = drd("No_EncFec4") Else .NoEncFec4 = 0.0
                    If drd("No_EncFec5") IsNot DBNull.Value Then .NoEncFec5 = drd("No_EncFec5") Else .NoEncFec5 = 0.0
                    If drd("No_EncFec6") IsNot DBNull.Value Then .NoEncFec6 = drd("No_EncFec6") Else .NoEncFec6 = 0.0
                    If drd("No_EncFec7") IsNot DBNull.Value Then .NoEncFec7 = drd("No_EncFec7") Else .NoEncFec7 = 0.0
                    If drd("No_EncFec8") IsNot DBNull.Value Then .NoEncFec8 = drd("No_EncFec8") Else .NoEncFec8 = 0.0
                    If drd("No_EncFec9") IsNot DBNull.Value Then .NoEncFec9 = drd("No_EncFec9") Else .NoEncFec9 = 0.0
                    ' The six No_NF columns share their numbers with the six Dt_NF columns above,
                    ' but each column is defaulted on its own. A row can therefore end up with
                    ' NoNF3 = 0 and a real DtNF3, or a real NoNF3 with DtNF3 left at Nothing.
                    If drd("No_NF1") IsNot DBNull.Value Then .NoNF1 = drd("No_NF1") Else .NoNF1 = 0
                    If drd("No_NF2") IsNot DBNull.Value Then .NoNF2 = drd("No_NF2") Else .NoNF2 = 0
                    If drd("No_NF3") IsNot DBNull.Value Then .NoNF3 = drd("No_NF3") Else .NoNF3 = 0
                    If drd("No_NF4") IsNot DBNull.Value Then .NoNF4 = drd("No_NF4") Else .NoNF4 = 0
                    If drd("No_NF5") IsNot DBNull.Value Then .NoNF5 = drd("No_NF5") Else .NoNF5 = 0
                    If drd("No_NF6") IsNot DBNull.Value Then .NoNF6 = drd("No_NF6") Else .NoNF6 = 0
                    If drd("No_Pagina") IsNot DBNull.Value Then .NoPagina = drd("No_Pagina") Else .NoPagina = 0
                    ' The six No_TanqDes columns default to the integer 0, while the twenty
                    ' No_Tanque columns below default to String.Empty. Despite the shared No_
                    ' prefix, the No_Tanque values are handled as text and the No_TanqDes values
                    ' as numbers.
                    If drd("No_TanqDes1") IsNot DBNull.Value Then .NoTanqDes1 = drd("No_TanqDes1") Else .NoTanqDes1 = 0
                    If drd("No_TanqDes2") IsNot DBNull.Value Then .NoTanqDes2 = drd("No_TanqDes2") Else .NoTanqDes2 = 0
                    If drd("No_TanqDes3") IsNot DBNull.Value Then .NoTanqDes3 = drd("No_TanqDes3") Else .NoTanqDes3 = 0
                    If drd("No_TanqDes4") IsNot DBNull.Value Then .NoTanqDes4 = drd("No_TanqDes4") Else .NoTanqDes4 = 0
                    If drd("No_TanqDes5") IsNot DBNull.Value Then .NoTanqDes5 = drd("No_TanqDes5") Else .NoTanqDes5 = 0
                    If drd("No_TanqDes6") IsNot DBNull.Value Then .NoTanqDes6 = drd("No_TanqDes6") Else .NoTanqDes6 = 0
                    If drd("No_Tanque1") IsNot DBNull.Value Then .NoTanque1 = drd("No_Tanque1") Else .NoTanque1 = String.Empty
                    If drd("No_Tanque10") IsNot DBNull.Value Then .NoTanque10 = drd("No_Tanque10") Else .NoTanque10 = String.Empty
                    If drd("No_Tanque11") IsNot DBNull.Value Then .NoTanque11 = drd("No_Tanque11") Else .NoTanque11 = String.Empty
                    If drd("No_Tanque12") IsNot DBNull.Value Then .NoTanque12 = drd("No_Tanque12") Else .NoTanque12 = String.Empty
                    If drd("No_Tanque13") IsNot DBNull.Value Then .NoTanque13 = drd("No_Tanque13") Else .NoTanque13 = String.Empty
                    If drd("No_Tanque14") IsNot DBNull.Value Then .NoTanque14 = drd("No_Tanque14") Else .NoTanque14 = String.Empty
                    If drd("No_Tanque15") IsNot DBNull.Value Then .NoTanque15 = drd("No_Tanque15") Else .NoTanque15 = String.Empty
                    If drd("No_Tanque16") IsNot DBNull.Value Then .NoTanque16 = drd("No_Tanque16") Else .NoTanque16 = String.Empty
                    If drd("No_Tanque17") IsNot DBNull.Value Then .NoTanque17 = drd("No_Tanque17") Else .NoTanque17 = String.Empty
                    If drd("No_Tanque18") IsNot DBNull.Value Then .NoTanque18 = drd("No_Tanque18") Else .NoTanque18 = String.Empty
                    If drd("No_Tanque19") IsNot DBNull.Value Then .NoTanque19 = drd("No_Tanque19") Else .NoTanque19 = String.Empty
                    If drd("No_Tanque2") IsNot DBNull.Value Then .NoTanque2 = drd("No_Tanque2") Else .NoTanque2 = String.Empty
                    If drd("No_Tanque20") IsNot DBNull.Value Then .NoTanque20 = drd("No_Tanque20") Else .NoTanque20 = String.Empty
                    If drd("No_Tanque3") IsNot DBNull.Value Then .NoTanque3 = drd("No_Tanque3") Else .NoTanque3 = String.Empty
                    If drd("No_Tanque4") IsNot DBNull.Value Then .NoTanque4 = drd("No_Tanque4") Else .NoTanque4 = String.Empty
                    If drd("No_Tanque5") IsNot DBNull.Value Then .NoTanque5 = drd("No_Tanque5") Else .NoTanque5 = String.Empty
                    If drd("No_Tanque6") IsNot DBNull.Value Then .NoTanque6 = drd("No_Tanque6") Else .NoTanque6 = String.Empty
                    If drd("No_Tanque7") IsNot DBNull.Value Then .NoTanque7 = drd("No_Tanque7") Else .NoTanque7 = String.Empty
                    If drd("No_Tanque8") IsNot DBNull.Value Then .NoTanque8 = drd("No_Tanque8") Else .NoTanque8 = String.Empty
                    If drd("No_Tanque9") IsNot DBNull.Value Then .NoTanque9 = drd("No_Tanque9") Else .NoTanque9 = String.Empty
                    ' From here on, quantity columns default to 0.0 when NULL. The twenty
                    ' Qt_Afericoes values are copied one by one and are not combined with the
                    ' Qt_Venda values of the same number.
                    If drd("Qt_Afericoes1") IsNot DBNull.Value Then .QtAfericoes1 = drd("Qt_Afericoes1") Else .QtAfericoes1 = 0.0
                    If drd("Qt_Afericoes10") IsNot DBNull.Value Then .QtAfericoes10 = drd("Qt_Afericoes10") Else .QtAfericoes10 = 0.0
                    If drd("Qt_Afericoes11") IsNot DBNull.Value Then .QtAfericoes11 = drd("Qt_Afericoes11") Else .QtAfericoes11 = 0.0
                    If drd("Qt_Afericoes12") IsNot DBNull.Value Then .QtAfericoes12 = drd("Qt_Afericoes12") Else .QtAfericoes12 = 0.0
                    If drd("Qt_Afericoes13") IsNot DBNull.Value Then .QtAfericoes13 = drd("Qt_Afericoes13") Else .QtAfericoes13 = 0.0
                    If drd("Qt_Afericoes14") IsNot DBNull.Value Then .QtAfericoes14 = drd("Qt_Afericoes14") Else .QtAfericoes14 = 0.0
                    If drd("Qt_Afericoes15") IsNot DBNull.Value Then .QtAfericoes15 = drd("Qt_Afericoes15") Else .QtAfericoes15 = 0.0
                    If drd("Qt_Afericoes16") IsNot DBNull.Value Then .QtAfericoes16 = drd("Qt_Afericoes16") Else .QtAfericoes16 = 0.0
                    If drd("Qt_Afericoes17") IsNot DBNull.Value Then .QtAfericoes17 = drd("Qt_Afericoes17") Else .QtAfericoes17 = 0.0
                    If drd("Qt_Afericoes18") IsNot DBNull.Value Then .QtAfericoes18 = drd("Qt_Afericoes18") Else .QtAfericoes18 = 0.0
                    If drd("Qt_Afericoes19") IsNot DBNull.Value Then .QtAfericoes19 = drd("Qt_Afericoes19") Else .QtAfericoes19 = 0.0
                    If drd("Qt_Afericoes2") IsNot DBNull.Value Then .QtAfericoes2 = drd("Qt_Afericoes2") Else .QtAfericoes2 = 0.0
                    If drd("Qt_Afericoes20") IsNot DBNull.Value Then .QtAfericoes20 = drd("Qt_Afericoes20") Else .QtAfericoes20 = 0.0
                    If drd("Qt_Afericoes3") IsNot DBNull.Value Then .QtAfericoes3 = drd("Qt_Afericoes3") Else .QtAfericoes3 = 0.0
                    If drd("Qt_Afericoes4") IsNot DBNull.Value Then .QtAfericoes4 = drd("Qt_Afericoes4") Else .QtAfericoes4 = 0.0
                    If drd("Qt_Afericoes5") IsNot DBNull.Value Then .QtAfericoes5 = drd("Qt_Afericoes5") Else .QtAfericoes5 = 0.0
                    If drd("Qt_Afericoes6") IsNot DBNull.Value Then .QtAfericoes6 = drd("Qt_Afericoes6") Else .QtAfericoes6 = 0.0
                    If drd("Qt_Afericoes7") IsNot DBNull.Value Then .QtAfericoes7 = drd("Qt_Afericoes7") Else .QtAfericoes7 = 0.0
                    If drd("Qt_Afericoes8") IsNot DBNull.Value Then .QtAfericoes8 = drd("Qt_Afericoes8") Else .QtAfericoes8 = 0.0
                    If drd("Qt_Afericoes9") IsNot DBNull.Value Then .QtAfericoes9 = drd("Qt_Afericoes9") Else .QtAfericoes9 = 0.0
                    ' The four difference columns are copied as stored, with NULL read as 0.0. No
                    ' difference is recomputed from the stock or sales values here, so these
                    ' properties reflect the database row exactly.
                    If drd("Qt_Diferenca") IsNot DBNull.Value Then .QtDiferenca = drd("Qt_Diferenca") Else .QtDiferenca = 0.0
                    If drd("Qt_DiferencaAConsiderar") IsNot DBNull.Value Then .QtDiferencaAConsiderar = drd("Qt_DiferencaAConsiderar") Else .QtDiferencaAConsiderar = 0.0
                    If drd("Qt_DiferencaConstatada") IsNot DBNull.Value Then .QtDiferencaConstatada = drd("Qt_DiferencaConstatada") Else .QtDiferencaConstatada = 0.0
                    If drd("Qt_DifrencaPermitida") IsNot DBNull.Value Then .QtDifrencaPermitida = drd("Qt_DifrencaPermitida") Else .QtDifrencaPermitida = 0.0
                    ' The Qt_EstAbeTanq and Qt_EstFecTanq values, six each, match by number the
                    ' Nm_ columns read earlier. A NULL quantity becomes 0.0 even when the matching
                    ' name is present.
                    If drd("Qt_EstAbeTanq1") IsNot DBNull.Value Then .QtEstAbeTanq1 = drd("Qt_EstAbeTanq1") Else .QtEstAbeTanq1 = 0.0
                    If drd("Qt_EstAbeTanq2") IsNot DBNull.Value Then .QtEstAbeTanq2 = drd("Qt_EstAbeTanq2") Else .QtEstAbeTanq2 = 0.0
                    If drd("Qt_EstAbeTanq3") IsNot DBNull.Value Then .QtEstAbeTanq3 = drd("Qt_EstAbeTanq3") Else .QtEstAbeTanq3 = 0.0
                    If drd("Qt_EstAbeTanq4") IsNot DBNull.Value Then .QtEstAbeTanq4 = drd("Qt_EstAbeTanq4") Else .QtEstAbeTanq4 = 0.0
                    If drd("Qt_EstAbeTanq5") IsNot DBNull.Value Then .QtEstAbeTanq5 = drd("Qt_EstAbeTanq5") Else .QtEstAbeTanq5 = 0.0
                    If drd("Qt_EstAbeTanq6") IsNot DBNull.Value Then .QtEstAbeTanq6 = drd("Qt_EstAbeTanq6") Else .QtEstAbeTanq6 = 0.0
                    If drd("Qt_EstFecTanq1") IsNot DBNull.Value Then .QtEstFecTanq1 = drd("Qt_EstFecTanq1") Else .QtEstFecTanq1 = 0.0
                    If drd("Qt_EstFecTanq2") IsNot DBNull.Value Then .QtEstFecTanq2 = drd("Qt_EstFecTanq2") Else .QtEstFecTanq2 = 0.0
                    If drd("Qt_EstFecTanq3") IsNot DBNull.Value Then .QtEstFecTanq3 = drd("Qt_EstFecTanq3") Else .QtEstFecTanq3 = 0.0
                    If drd("Qt_EstFecTanq4") IsNot DBNull.Value Then .QtEstFecTanq4 = drd("Qt_EstFecTanq4") Else .QtEstFecTanq4 = 0.0
                    If drd("Qt_EstFecTanq5") IsNot DBNull.Value Then .QtEstFecTanq5 = drd("Qt_EstFecTanq5") Else .QtEstFecTanq5 = 0.0
                    If drd("Qt_EstFecTanq6") IsNot DBNull.Value Then .QtEstFecTanq6 = drd("Qt_EstFecTanq6") Else .QtEstFecTanq6 = 0.0
                    ' Stock totals are copied rather than derived. For example, QtTotEstAbertura
                    ' is not summed from the six QtEstAbeTanq values, so if a stored total
                    ' disagrees with its parts, the object carries both as they are.
                    If drd("Qt_Estoque") IsNot DBNull.Value Then .QtEstoque = drd("Qt_Estoque") Else .QtEstoque = 0.0
                    If drd("Qt_EstoqueEscritural") IsNot DBNull.Value Then .QtEstoqueEscritural = drd("Qt_EstoqueEscritural") Else .QtEstoqueEscritural = 0.0
                    If drd("Qt_EstoqueFechamento") IsNot DBNull.Value Then .QtEstoqueFechamento = drd("Qt_EstoqueFechamento") Else .QtEstoqueFechamento = 0.0
                    If drd("Qt_EstoqueSisTubulacaoAntesAlteracao") IsNot DBNull.Value Then .QtEstoqueSisTubulacaoAntesAlteracao = drd("Qt_EstoqueSisTubulacaoAntesAlteracao") Else .QtEstoqueSisTubulacaoAntesAlteracao = 0.0
                    If drd("Qt_PerdasSobras") IsNot DBNull.Value Then .QtPerdasSobras = drd("Qt_PerdasSobras") Else .QtPerdasSobras = 0.0
                    If drd("Qt_TotEstAbertura") IsNot DBNull.Value Then .QtTotEstAbertura = drd("Qt_TotEstAbertura") Else .QtTotEstAbertura = 0.0
                    If drd("Qt_TotEstFechamento") IsNot DBNull.Value Then .QtTotEstFechamento = drd("Qt_TotEstFechamento") Else .QtTotEstFechamento = 0.0
                    If drd("Qt_TotVolumeRec") IsNot DBNull.Value Then .QtTotVolumeRec = drd("Qt_TotVolumeRec") Else .QtTotVolumeRec = 0.0
                    If drd("Qt_Venda1") IsNot DBNull.Value Then .QtVenda1 = drd("Qt_Venda1") Else .QtVenda1 = 0.0
                    If drd("Qt_Venda10") IsNot DBNull.Value Then .QtVenda10 = drd("Qt_Venda10") Else .QtVenda10 = 0.0
                    If drd("Qt_Venda11") IsNot DBNull.Value Then .QtVenda11 = drd("Qt_Venda11") Else .QtVenda11 = 0.0
                    If drd("Qt_Venda12") IsNot DBNull.Value Then .QtVenda12 = drd("Qt_Venda12") Else .QtVenda12 = 0.0
                    If drd("Qt_Venda13") IsNot DBNull.Value Then .QtVenda13 = drd("Qt_Venda13") Else .QtVenda13 = 0.0
                    If drd("Qt_Venda14") IsNot DBNull.Value Then .QtVenda14 = drd("Qt_Venda14") Else .QtVenda14 = 0.0
                    If drd("Qt_Venda15") IsNot DBNull.Value Then .QtVenda15 = drd("Qt_Venda15") Else .QtVenda15 = 0.0
                    If drd("Qt_Venda16") IsNot DBNull.Value Then .QtVenda16 = drd("Qt_Venda16") Else .QtVenda16 = 0.0
                    If drd("Qt_Venda17") IsNot DBNull.Value Then .QtVenda17 = drd("Qt_Venda17") Else .QtVenda17 = 0.0
                    If drd("Qt_Venda18") IsNot DBNull.Value Then .QtVenda18 = drd("Qt_Venda18") Else .QtVenda18 = 0.0
                    If drd("Qt_Venda19") IsNot DBNull.Value Then .QtVenda19 = drd("Qt_Venda19") Else .QtVenda19 = 0.0
                    If drd("Qt_Venda2") IsNot DBNull.Value Then .QtVenda2 = drd("Qt_Venda2") Else .QtVenda2 = 0.0
                    If drd("Qt_Venda20") IsNot DBNull.Value Then .QtVenda20 = drd("Qt_Venda20") Else .QtVenda20 = 0.0
                    If drd("Qt_Venda3") IsNot DBNull.Value Then .QtVenda3 = drd("Qt_Venda3") Else .QtVenda3 = 0.0
                    If drd("Qt_Venda4") IsNot DBNull.Value Then .QtVenda4 = drd("Qt_Venda4") Else .QtVenda4 = 0.0
                    If drd("Qt_Venda5") IsNot DBNull.Value Then .QtVenda5 = drd("Qt_Venda5") Else .QtVenda5 = 0.0
                    If drd("Qt_Venda6") IsNot DBNull.Value Then .QtVenda6 = drd("Qt_Venda6") Else .QtVenda6 = 0.0
                    If drd("Qt_Venda7") IsNot DBNull.Value Then .QtVenda7 = drd("Qt_Venda7") Else .QtVenda7 = 0.0
                    If drd("Qt_Venda8") IsNot DBNull.Value Then .QtVenda8 = drd("Qt_Venda8") Else .QtVenda8 = 0.0
                    If drd("Qt_Venda9") IsNot DBNull.Value Then .QtVenda9 = drd("Qt_Venda9") Else .QtVenda9 = 0.0
                    ' QtVendaDia is read from its own column and is not the sum of QtVenda1 to
                    ' QtVenda20; both are kept as stored, with NULL read as 0.0.
                    If drd("Qt_VendaDia") IsNot DBNull.Value Then .QtVendaDia = drd("Qt_VendaDia") Else .QtVendaDia = 0.0
                    If drd("Qt_VolumeDisp") IsNot DBNull.Value Then .QtVolumeDisp = drd("Qt_VolumeDisp") Else .QtVolumeDisp = 0.0
                    ' The six Qt_VolumeRec values default to 0.0. QtTotVolumeRec above is read
                    ' from its own column, not added up from these six.
                    If drd("Qt_VolumeRec1") IsNot DBNull.Value Then .QtVolumeRec1 = drd("Qt_VolumeRec1") Else .QtVolumeRec1 = 0.0
                    If drd("Qt_VolumeRec2") IsNot DBNull.Value Then .QtVolumeRec2 = drd("Qt_VolumeRec2") Else .QtVolumeRec2 = 0.0
                    If drd("Qt_VolumeRec3") IsNot DBNull.Value Then .QtVolumeRec3 = drd("Qt_VolumeRec3") Else .QtVolumeRec3 = 0.0
                    If drd("Qt_VolumeRec4") IsNot DBNull.Value Then .QtVolumeRec4 = drd("Qt_VolumeRec4") Else .QtVolumeRec4 = 0.0
                    If drd("Qt_VolumeRec5") IsNot DBNull.Value Then .QtVolumeRec5 = drd("Qt_VolumeRec5") Else .QtVolumeRec5 = 0.0
                    If drd("Qt_VolumeRec6") IsNot DBNull.Value Then .QtVolumeRec6 = drd("Qt_VolumeRec6") Else .QtVolumeRec6 = 0.0
                    ' The two Vl_ amounts default to the Decimal literal 0D, the only Decimal
                    ' defaults in this method, so their NULL path yields a Decimal zero rather
                    ' than a Double.
                    If drd("Vl_VendasAcuMes") IsNot DBNull.Value Then .VlVendasAcuMes = drd("Vl_VendasAcuMes") Else .VlVendasAcuMes = 0D
                    If drd("Vl_VendasDia") IsNot DBNull.Value Then .VlVendasDia = drd("Vl_VendasDia") Else .VlVendasDia = 0D
                    ' No_CheckSum is copied as stored, with 0 for NULL. This method does not
                    ' compare it with the other values, so every row is returned regardless of its
                    ' contents.
                    If drd("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = drd("No_CheckSum") Else .NoCheckSum = 0
                End With
                ' The object is added only after every column has been assigned. If any column
                ' fails, the exception leaves the loop and the rows collected so far are dropped
                ' along with the list.
                resultado.Add(resultadoBO)
            Loop

        Catch ex As Exception
            ' Any exception from the permission check, the query or the mapping is passed on to
            ' the caller. The list is not returned in that case, so a caller never receives a
            ' partly filled result.
            Throw ex

        Finally
            ' Runs on both success and failure and closes the reader returned by the data layer.
            ' The Nothing check covers the paths where the exception happened before a reader was
            ' obtained.
            If drd IsNot Nothing Then drd.Close()

        End Try
        ' Reached only when the loop finishes without error, after Finally has closed the reader.
        ' The list holds one object per row read, or none.
        Return resultado
    End Function
End Class
