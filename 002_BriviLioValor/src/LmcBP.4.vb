' Loads register entries for a product through the data layer and turns each returned row into an
' LmcBO. _consultar first checks the "Consultar" permission. It then gets a data-access object
' from FabricaDeDados, asks it for a reader over the matching rows, and copies each row into a new
' object. The instance's BDados is shared by both ends: it goes to the data layer for the query
' and to each new LmcBO when that object is created. The steps run in a fixed order: permission,
' query, one forward pass over the reader, then closing it. Each column is tested for DBNull and
' replaced by a typed fallback, so callers see 0, empty text, the zero Date or False instead of
' null.
Imports BriviLio.ValorNFe.Comum

Partial Public Class LmcBP
    Inherits ValidacaoBP

#Region "MÉTODOS DE INSTANCIA"

#Region "CONSULTAR"

    ''' <summary>
    ''' Loads register entries as LmcBO objects, one per row returned by the data layer. Every
    ''' parameter is handed to the data layer unchanged. The defaults are 0, midnight of 01/01/0001
    ''' (the value of an unset Date) and an empty string. The permission check runs before any
    ''' query, and the reader is closed on exit whenever it was opened. The result is never Nothing:
    ''' with no matching rows it is an empty list.
    ''' </summary>
    Friend Function _consultar( _
        Optional CdPessoaUsuaria As Integer = 0, _
        Optional CdProduto As Integer = 0, _
        Optional DtLmc As Date = #12:00:00 AM#, _
        Optional DtLmcInicial As Date = #12:00:00 AM#, _
        Optional DtLmcFinal As Date = #12:00:00 AM#, _
        Optional NmProduto As String = "") As List(Of LmcBO)

        ' Created outside the Try: nothing is open yet, so an error here needs no cleanup.
        Dim oDAL As ILmcDAL = FabricaDeDados.FabricarLmcDAL
        ' Starts as Nothing so the Finally block can tell whether the reader was ever opened. It
        ' stays Nothing when permission is refused or when the query call itself fails.
        Dim oResultados As Common.DbDataReader = Nothing
        ' Created before the Try so that it is still in scope for the Return after End Try. Each
        ' call builds its own list, so two callers never receive the same list instance.
        Dim oRetorno As New List(Of LmcBO)

        ' The Try covers the permission check, the query and the reading loop. The Finally block
        ' below therefore runs whether the method ends by returning, by the permission refusal, or
        ' by an error on any row.
        Try
            ' The check comes before the query, so a user without the "Consultar" permission
            ' causes no database access. oResultados is still Nothing and the Finally block has
            ' nothing to close.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' The reader stays open for the whole loop and is released only in the Finally block
            ' below.
            oResultados = oDAL._consultar(BDados, CdPessoaUsuaria, CdProduto, DtLmc, DtLmcInicial, DtLmcFinal, NmProduto)

            ' Read returns False at once when no row matches, leaving oRetorno empty.
            While oResultados.Read
                ' Every object is built on the same BDados as this instance.
                Dim NovoObjeto As New LmcBO(BDados)

                ' The With block writes each property it touches once per row, either from its own
                ' column or from a fallback. Because every object is new, no value from one row
                ' can carry over into the next. Every column named in this block must be in the
                ' result set. A missing name makes the indexer throw before the object is added to
                ' the list.
                With NovoObjeto
                    'Campos
                    If Not oResultados("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = oResultados("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    ' A null product code loads as 0. After loading, a row with no product code
                    ' cannot be told apart from a row whose stored code is 0.
                    If Not oResultados("Cd_Produto") Is DBNull.Value Then .CdProduto = oResultados("Cd_Produto") Else .CdProduto = 0
                    ' The five observation slots take String.Empty on null, so a stored empty text
                    ' and a null look the same once loaded. Each slot is checked on its own: slot
                    ' 3 can be empty while slots 4 and 5 hold text.
                    If Not oResultados("Ds_Observacao1") Is DBNull.Value Then .DsObservacao1 = oResultados("Ds_Observacao1") Else .DsObservacao1 = String.Empty
                    If Not oResultados("Ds_Observacao2") Is DBNull.Value Then .DsObservacao2 = oResultados("Ds_Observacao2") Else .DsObservacao2 = String.Empty
                    If Not oResultados("Ds_Observacao3") Is DBNull.Value Then .DsObservacao3 = oResultados("Ds_Observacao3") Else .DsObservacao3 = String.Empty
                    If Not oResultados("Ds_Observacao4") Is DBNull.Value Then .DsObservacao4 = oResultados("Ds_Observacao4") Else .DsObservacao4 = String.Empty
                    If Not oResultados("Ds_Observacao5") Is DBNull.Value Then .DsObservacao5 = oResultados("Ds_Observacao5") Else .DsObservacao5 = String.Empty
                    ' DsPrecos is kept as text. Nothing here parses it into numbers, and a null
                    ' gives String.Empty.
                    If Not oResultados("Ds_Precos") Is DBNull.Value Then .DsPrecos = oResultados("Ds_Precos") Else .DsPrecos = String.Empty
                    ' Nothing for a Date is 01/01/0001 00:00, the same value this method uses as
                    ' the default for its date parameters.
                    If Not oResultados("Dt_Lmc") Is DBNull.Value Then .DtLmc = oResultados("Dt_Lmc") Else .DtLmc = Nothing
                    ' Six invoice date slots, Dt_NF1 to Dt_NF6, each falling back to the zero
                    ' Date. They are read separately from the No_NF columns further down. A row
                    ' may therefore load a real date with invoice number 0, or a number with the
                    ' zero Date.
                    If Not oResultados("Dt_NF1") Is DBNull.Value Then .DtNF1 = oResultados("Dt_NF1") Else .DtNF1 = Nothing
                    If Not oResultados("Dt_NF2") Is DBNull.Value Then .DtNF2 = oResultados("Dt_NF2") Else .DtNF2 = Nothing
                    If Not oResultados("Dt_NF3") Is DBNull.Value Then .DtNF3 = oResultados("Dt_NF3") Else .DtNF3 = Nothing
                    If Not oResultados("Dt_NF4") Is DBNull.Value Then .DtNF4 = oResultados("Dt_NF4") Else .DtNF4 = Nothing
                    If Not oResultados("Dt_NF5") Is DBNull.Value Then .DtNF5 = oResultados("Dt_NF5") Else .DtNF5 = Nothing
                    If Not oResultados("Dt_NF6") Is DBNull.Value Then .DtNF6 = oResultados("Dt_NF6") Else .DtNF6 = Nothing
                    ' A null Ic_Sincronizado is loaded as False, the same as a stored False.
                    If Not oResultados("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = oResultados("Ic_Sincronizado") Else .IcSincronizado = False
                    ' Six Nm_EstAbeTanq slots with String.Empty on null. Slot n shares its index
                    ' with Qt_EstAbeTanq n, which is read further down. The two are checked
                    ' separately, so a name can load beside a quantity of 0, and the reverse.
                    If Not oResultados("Nm_EstAbeTanq1") Is DBNull.Value Then .NmEstAbeTanq1 = oResultados("Nm_EstAbeTanq1") Else .NmEstAbeTanq1 = String.Empty
                    If Not oResultados("Nm_EstAbeTanq2") Is DBNull.Value Then .NmEstAbeTanq2 = oResultados("Nm_EstAbeTanq2") Else .NmEstAbeTanq2 = String.Empty
                    If Not oResultados("Nm_EstAbeTanq3") Is DBNull.Value Then .NmEstAbeTanq3 = oResultados("Nm_EstAbeTanq3") Else .NmEstAbeTanq3 = String.Empty
                    If Not oResultados("Nm_EstAbeTanq4") Is DBNull.Value Then .NmEstAbeTanq4 = oResultados("Nm_EstAbeTanq4") Else .NmEstAbeTanq4 = String.Empty
                    If Not oResultados("Nm_EstAbeTanq5") Is DBNull.Value Then .NmEstAbeTanq5 = oResultados("Nm_EstAbeTanq5") Else .NmEstAbeTanq5 = String.Empty
                    If Not oResultados("Nm_EstAbeTanq6") Is DBNull.Value Then .NmEstAbeTanq6 = oResultados("Nm_EstAbeTanq6") Else .NmEstAbeTanq6 = String.Empty
                    ' The Nm_EstFecTanq slots mirror the six above. They use the same String.Empty
                    ' fallback and share their index with the Qt_EstFecTanq columns.
                    If Not oResultados("Nm_EstFecTanq1") Is DBNull.Value Then .NmEstFecTanq1 = oResultados("Nm_EstFecTanq1") Else .NmEstFecTanq1 = String.Empty
                    If Not oResultados("Nm_EstFecTanq2") Is DBNull.Value Then .NmEstFecTanq2 = oResultados("Nm_EstFecTanq2") Else .NmEstFecTanq2 = String.Empty
                    If Not oResultados("Nm_EstFecTanq3") Is DBNull.Value Then .NmEstFecTanq3 = oResultados("Nm_EstFecTanq3") Else .NmEstFecTanq3 = String.Empty
                    If Not oResultados("Nm_EstFecTanq4") Is DBNull.Value Then .NmEstFecTanq4 = oResultados("Nm_EstFecTanq4") Else .NmEstFecTanq4 = String.Empty
                    If Not oResultados("Nm_EstFecTanq5") Is DBNull.Value Then .NmEstFecTanq5 = oResultados("Nm_EstFecTanq5") Else .NmEstFecTanq5 = String.Empty
                    If Not oResultados("Nm_EstFecTanq6") Is DBNull.Value Then .NmEstFecTanq6 = oResultados("Nm_EstFecTanq6") Else .NmEstFecTanq6 = String.Empty
                    ' The order 1, 10, 11 … 19, 2, 20, 3 … 9 is the text order of the column
                    ' names. Each value is fetched by name, so the order of these lines does not
                    ' change which value reaches which property. All 20 slots are read for every
                    ' row, used or not. The EncAbe, EncFec, Tanque, Afericoes and Venda blocks
                    ' follow the same pattern.
                    If Not oResultados("No_Bico1") Is DBNull.Value Then .NoBico1 = oResultados("No_Bico1") Else .NoBico1 = 0
                    ' Only the columns named in this block are read. Any extra column the data
                    ' layer returns is ignored, and the properties for it stay as the constructor
                    ' left them.
                    If Not oResultados("No_Bico10") Is DBNull.Value Then .NoBico10 = oResultados("No_Bico10") Else .NoBico10 = 0
                    If Not oResultados("No_Bico11") Is DBNull.Value Then .NoBico11 = oResultados("No_Bico11") Else .NoBico11 = 0
                    If Not oResultados("No_Bico12") Is DBNull.Value Then .NoBico12 = oResultados("No_Bico12") Else .NoBico12 = 0
                    If Not oResultados("No_Bico13") Is DBNull.Value Then .NoBico13 = oResultados("No_Bico13") Else .NoBico13 = 0
                    If Not oResultados("No_Bico14") Is DBNull.Value Then .NoBico14 = oResultados("No_Bico14") Else .NoBico14 = 0
                    If Not oResultados("No_Bico15") Is DBNull.Value Then .NoBico15 = oResultados("No_Bico15") Else .NoBico15 = 0
                    If Not oResultados("No_Bico16") Is DBNull.Value Then .NoBico16 = oResultados("No_Bico16") Else .NoBico16 = 0
                    If Not oResultados("No_Bico17") Is DBNull.Value Then .NoBico17 = oResultados("No_Bico17") Else .NoBico17 = 0
                    If Not oResultados("No_Bico18") Is DBNull.Value Then .NoBico18 = oResultados("No_Bico18") Else .NoBico18 = 0
                    If Not oResultados("No_Bico19") Is DBNull.Value Then .NoBico19 = oResultados("No_Bico19") Else .NoBico19 = 0
                    If Not oResultados("No_Bico2") Is DBNull.Value Then .NoBico2 = oResultados("No_Bico2") Else .NoBico2 = 0
                    If Not oResultados("No_Bico20") Is DBNull.Value Then .NoBico20 = oResultados("No_Bico20") Else .NoBico20 = 0
                    If Not oResultados("No_Bico3") Is DBNull.Value Then .NoBico3 = oResultados("No_Bico3") Else .NoBico3 = 0
                    If Not oResultados("No_Bico4") Is DBNull.Value Then .NoBico4 = oResultados("No_Bico4") Else .NoBico4 = 0
                    If Not oResultados("No_Bico5") Is DBNull.Value Then .NoBico5 = oResultados("No_Bico5") Else .NoBico5 = 0
                    If Not oResultados("No_Bico6") Is DBNull.Value Then .NoBico6 = oResultados("No_Bico6") Else .NoBico6 = 0
                    If Not oResultados("No_Bico7") Is DBNull.Value Then .NoBico7 = oResultados("No_Bico7") Else .NoBico7 = 0
                    If Not oResultados("No_Bico8") Is DBNull.Value Then .NoBico8 = oResultados("No_Bico8") Else .NoBico8 = 0
                    If Not oResultados("No_Bico9") Is DBNull.Value Then .NoBico9 = oResultados("No_Bico9") Else .NoBico9 = 0
                    ' The No_EncAbe block has 20 slots. Their indexes match those of the No_Bico,
                    ' No_EncFec, No_Tanque, Qt_Afericoes and Qt_Venda series. A null reads as 0,
                    ' so a missing value and a stored 0 load the same.
                    If Not oResultados("No_EncAbe1") Is DBNull.Value Then .NoEncAbe1 = oResultados("No_EncAbe1") Else .NoEncAbe1 = 0
                    If Not oResultados("No_EncAbe10") Is DBNull.Value Then .NoEncAbe10 = oResultados("No_EncAbe10") Else .NoEncAbe10 = 0
                    If Not oResultados("No_EncAbe11") Is DBNull.Value Then .NoEncAbe11 = oResultados("No_EncAbe11") Else .NoEncAbe11 = 0
                    If Not oResultados("No_EncAbe12") Is DBNull.Value Then .NoEncAbe12 = oResultados("No_EncAbe12") Else .NoEncAbe12 = 0
                    If Not oResultados("No_EncAbe13") Is DBNull.Value Then .NoEncAbe13 = oResultados("No_EncAbe13") Else .NoEncAbe13 = 0
                    If Not oResultados("No_EncAbe14") Is DBNull.Value Then .NoEncAbe14 = oResultados("No_EncAbe14") Else .NoEncAbe14 = 0
                    If Not oResultados("No_EncAbe15") Is DBNull.Value Then .NoEncAbe15 = oResultados("No_EncAbe15") Else .NoEncAbe15 = 0
                    If Not oResultados("No_EncAbe16") Is DBNull.Value Then .NoEncAbe16 = oResultados("No_EncAbe16") Else .NoEncAbe16 = 0
                    If Not oResultados("No_EncAbe17") Is DBNull.Value Then .NoEncAbe17 = oResultados("No_EncAbe17") Else .NoEncAbe17 = 0
                    If Not oResultados("No_EncAbe18") Is DBNull.Value Then .NoEncAbe18 = oResultados("No_EncAbe18") Else .NoEncAbe18 = 0
                    If Not oResultados("No_EncAbe19") Is DBNull.Value Then .NoEncAbe19 = oResultados("No_EncAbe19") Else .NoEncAbe19 = 0
                    If Not oResultados("No_EncAbe2") Is DBNull.Value Then .NoEncAbe2 = oResultados("No_EncAbe2") Else .NoEncAbe2 = 0
                    If Not oResultados("No_EncAbe20") Is DBNull.Value Then .NoEncAbe20 = oResultados("No_EncAbe20") Else .NoEncAbe20 = 0
                    If Not oResultados("No_EncAbe3") Is DBNull.Value Then .NoEncAbe3 = oResultados("No_EncAbe3") Else .NoEncAbe3 = 0
                    If Not oResultados("No_EncAbe4") Is DBNull.Value Then .NoEncAbe4 = oResultados("No_EncAbe4") Else .NoEncAbe4 = 0
                    If Not oResultados("No_EncAbe5") Is DBNull.Value Then .NoEncAbe5 = oResultados("No_EncAbe5") Else .NoEncAbe5 = 0
                    If Not oResultados("No_EncAbe6") Is DBNull.Value Then .NoEncAbe6 = oResultados("No_EncAbe6") Else .NoEncAbe6 = 0
                    If Not oResultados("No_EncAbe7") Is DBNull.Value Then .NoEncAbe7 = oResultados("No_EncAbe7") Else .NoEncAbe7 = 0
                    If Not oResultados("No_EncAbe8") Is DBNull.Value Then .NoEncAbe8 = oResultados("No_EncAbe8") Else .NoEncAbe8 = 0
                    If Not oResultados("No_EncAbe9") Is DBNull.Value Then .NoEncAbe9 = oResultados("No_EncAbe9") Else .NoEncAbe9 = 0
                    ' No_EncFec uses the same 20 indexes. For example, slot 7 loads No_EncAbe7
                    ' into NoEncAbe7 and No_EncFec7 into NoEncFec7, each under its own null check.
                    ' No difference between the two is computed here.
                    If Not oResultados("No_EncFec1") Is DBNull.Value Then .NoEncFec1 = oResultados("No_EncFec1") Else .NoEncFec1 = 0
                    If Not oResultados("No_EncFec10") Is DBNull.Value Then .NoEncFec10 = oResultados("No_EncFec10") Else .NoEncFec10 = 0
                    If Not oResultados("No_EncFec11") Is DBNull.Value Then .NoEncFec11 = oResultados("No_EncFec11") Else .NoEncFec11 = 0
                    If Not oResultados("No_EncFec12") Is DBNull.Value Then .NoEncFec12 = oResultados("No_EncFec12") Else .NoEncFec12 = 0
                    If Not oResultados("No_EncFec13") Is DBNull.Value Then .NoEncFec13 = oResultados("No_EncFec13") Else .NoEncFec13 = 0
                    If Not oResultados("No_EncFec14") Is DBNull.Value Then .NoEncFec14 = oResultados("No_EncFec14") Else .NoEncFec14 = 0
                    If Not oResultados("No_EncFec15") Is DBNull.Value Then .NoEncFec15 = oResultados("No_EncFec15") Else .NoEncFec15 = 0
                    If Not oResultados("No_EncFec16") Is DBNull.Value Then .NoEncFec16 = oResultados("No_EncFec16") Else .NoEncFec16 = 0
                    If Not oResultados("No_EncFec17") Is DBNull.Value Then .NoEncFec17 = oResultados("No_EncFec17") Else .NoEncFec17 = 0
                    If Not oResultados("No_EncFec18") Is DBNull.Value Then .NoEncFec18 = oResultados("No_EncFec18") Else .NoEncFec18 = 0
                    If Not oResultados("No_EncFec19") Is DBNull.Value Then .NoEncFec19 = oResultados("No_EncFec19") Else .NoEncFec19 = 0
                    If Not oResultados("No_EncFec2") Is DBNull.Value Then .NoEncFec2 = oResultados("No_EncFec2") Else .NoEncFec2 = 0
                    If Not oResultados("No_EncFec20") Is DBNull.Value Then .NoEncFec20 = oResultados("No_EncFec20") Else .NoEncFec20 = 0
                    If Not oResultados("No_EncFec3") Is DBNull.Value Then .NoEncFec3 = oResultados("No_EncFec3") Else .NoEncFec3 = 0
                    If Not oResultados("No_EncFec4") Is DBNull.Value Then .NoEncFec4 = oResultados("No_EncFec4") Else .NoEncFec4 = 0
                    If Not oResultados("No_EncFec5") Is DBNull.Value Then .NoEncFec5 = oResultados("No_EncFec5") Else .NoEncFec5 = 0
                    If Not oResultados("No_EncFec6") Is DBNull.Value Then .NoEncFec6 = oResultados("No_EncFec6") Else .NoEncFec6 = 0
                    If Not oResultados("No_EncFec7") Is DBNull.Value Then .NoEncFec7 = oResultados("No_EncFec7") Else .NoEncFec7 = 0
                    If Not oResultados("No_EncFec8") Is DBNull.Value Then .NoEncFec8 = oResultados("No_EncFec8") Else .NoEncFec8 = 0
                    If Not oResultados("No_EncFec9") Is DBNull.Value Then .NoEncFec9 = oResultados("No_EncFec9") Else .NoEncFec9 = 0
                    ' A null invoice number becomes 0. Together with the Date default above, an
                    ' empty invoice slot reads as number 0 dated 01/01/0001.
                    If Not oResultados("No_NF1") Is DBNull.Value Then .NoNF1 = oResultados("No_NF1") Else .NoNF1 = 0
                    If Not oResultados("No_NF2") Is DBNull.Value Then .NoNF2 = oResultados("No_NF2") Else .NoNF2 = 0
                    If Not oResultados("No_NF3") Is DBNull.Value Then .NoNF3 = oResultados("No_NF3") Else .NoNF3 = 0
                    If Not oResultados("No_NF4") Is DBNull.Value Then .NoNF4 = oResultados("No_NF4") Else .NoNF4 = 0
                    If Not oResultados("No_NF5") Is DBNull.Value Then .NoNF5 = oResultados("No_NF5") Else .NoNF5 = 0
                    If Not oResultados("No_NF6") Is DBNull.Value Then .NoNF6 = oResultados("No_NF6") Else .NoNF6 = 0
                    ' No_Pagina is a single value per row, not part of a slot series. A null gives
                    ' 0.
                    If Not oResultados("No_Pagina") Is DBNull.Value Then .NoPagina = oResultados("No_Pagina") Else .NoPagina = 0
                    ' No_TanqDes1 to No_TanqDes6 form a six-slot series, the same count as the
                    ' Dt_NF, No_NF and Qt_VolumeRec series. Each null becomes 0 on its own.
                    If Not oResultados("No_TanqDes1") Is DBNull.Value Then .NoTanqDes1 = oResultados("No_TanqDes1") Else .NoTanqDes1 = 0
                    If Not oResultados("No_TanqDes2") Is DBNull.Value Then .NoTanqDes2 = oResultados("No_TanqDes2") Else .NoTanqDes2 = 0
                    If Not oResultados("No_TanqDes3") Is DBNull.Value Then .NoTanqDes3 = oResultados("No_TanqDes3") Else .NoTanqDes3 = 0
                    If Not oResultados("No_TanqDes4") Is DBNull.Value Then .NoTanqDes4 = oResultados("No_TanqDes4") Else .NoTanqDes4 = 0
                    If Not oResultados("No_TanqDes5") Is DBNull.Value Then .NoTanqDes5 = oResultados("No_TanqDes5") Else .NoTanqDes5 = 0
                    If Not oResultados("No_TanqDes6") Is DBNull.Value Then .NoTanqDes6 = oResultados("No_TanqDes6") Else .NoTanqDes6 = 0
                    ' Unlike the other No_ columns, the No_Tanque columns are filled with
                    ' String.Empty, not 0, when null.
                    If Not oResultados("No_Tanque1") Is DBNull.Value Then .NoTanque1 = oResultados("No_Tanque1") Else .NoTanque1 = String.Empty
                    ' The fallback here is text, as for No_Tanque1. If NoTanque properties were
                    ' given a numeric type, these String.Empty fallbacks would no longer fit
                    ' whenever a column is null.
                    If Not oResultados("No_Tanque10") Is DBNull.Value Then .NoTanque10 = oResultados("No_Tanque10") Else .NoTanque10 = String.Empty
                    If Not oResultados("No_Tanque11") Is DBNull.Value Then .NoTanque11 = oResultados("No_Tanque11") Else .NoTanque11 = String.Empty
                    If Not oResultados("No_Tanque12") Is DBNull.Value Then .NoTanque12 = oResultados("No_Tanque12") Else .NoTanque12 = String.Empty
                    If Not oResultados("No_Tanque13") Is DBNull.Value Then .NoTanque13 = oResultados("No_Tanque13") Else .NoTanque13 = String.Empty
                    If Not oResultados("No_Tanque14") Is DBNull.Value Then .NoTanque14 = oResultados("No_Tanque14") Else .NoTanque14 = String.Empty
                    If Not oResultados("No_Tanque15") Is DBNull.Value Then .NoTanque15 = oResultados("No_Tanque15") Else .NoTanque15 = String.Empty
                    If Not oResultados("No_Tanque16") Is DBNull.Value Then .NoTanque16 = oResultados("No_Tanque16") Else .NoTanque16 = String.Empty
                    If Not oResultados("No_Tanque17") Is DBNull.Value Then .NoTanque17 = oResultados("No_Tanque17") Else .NoTanque17 = String.Empty
                    If Not oResultados("No_Tanque18") Is DBNull.Value Then .NoTanque18 = oResultados("No_Tanque18") Else .NoTanque18 = String.Empty
                    If Not oResultados("No_Tanque19") Is DBNull.Value Then .NoTanque19 = oResultados("No_Tanque19") Else .NoTanque19 = String.Empty
                    If Not oResultados("No_Tanque2") Is DBNull.Value Then .NoTanque2 = oResultados("No_Tanque2") Else .NoTanque2 = String.Empty
                    If Not oResultados("No_Tanque20") Is DBNull.Value Then .NoTanque20 = oResultados("No_Tanque20") Else .NoTanque20 = String.Empty
                    If Not oResultados("No_Tanque3") Is DBNull.Value Then .NoTanque3 = oResultados("No_Tanque3") Else .NoTanque3 = String.Empty
                    If Not oResultados("No_Tanque4") Is DBNull.Value Then .NoTanque4 = oResultados("No_Tanque4") Else .NoTanque4 = String.Empty
                    If Not oResultados("No_Tanque5") Is DBNull.Value Then .NoTanque5 = oResultados("No_Tanque5") Else .NoTanque5 = String.Empty
                    If Not oResultados("No_Tanque6") Is DBNull.Value Then .NoTanque6 = oResultados("No_Tanque6") Else .NoTanque6 = String.Empty
                    If Not oResultados("No_Tanque7") Is DBNull.Value Then .NoTanque7 = oResultados("No_Tanque7") Else .NoTanque7 = String.Empty
                    If Not oResultados("No_Tanque8") Is DBNull.Value Then .NoTanque8 = oResultados("No_Tanque8") Else .NoTanque8 = String.Empty
                    If Not oResultados("No_Tanque9") Is DBNull.Value Then .NoTanque9 = oResultados("No_Tanque9") Else .NoTanque9 = String.Empty
                    ' Qt_Afericoes uses the same 20 indexes as the nozzle columns, with 0 on null.
                    ' Each slot is taken as stored; nothing here adds it to or takes it from the
                    ' matching Qt_Venda slot.
                    If Not oResultados("Qt_Afericoes1") Is DBNull.Value Then .QtAfericoes1 = oResultados("Qt_Afericoes1") Else .QtAfericoes1 = 0
                    If Not oResultados("Qt_Afericoes10") Is DBNull.Value Then .QtAfericoes10 = oResultados("Qt_Afericoes10") Else .QtAfericoes10 = 0
                    If Not oResultados("Qt_Afericoes11") Is DBNull.Value Then .QtAfericoes11 = oResultados("Qt_Afericoes11") Else .QtAfericoes11 = 0
                    If Not oResultados("Qt_Afericoes12") Is DBNull.Value Then .QtAfericoes12 = oResultados("Qt_Afericoes12") Else .QtAfericoes12 = 0
                    If Not oResultados("Qt_Afericoes13") Is DBNull.Value Then .QtAfericoes13 = oResultados("Qt_Afericoes13") Else .QtAfericoes13 = 0
                    If Not oResultados("Qt_Afericoes14") Is DBNull.Value Then .QtAfericoes14 = oResultados("Qt_Afericoes14") Else .QtAfericoes14 = 0
                    If Not oResultados("Qt_Afericoes15") Is DBNull.Value Then .QtAfericoes15 = oResultados("Qt_Afericoes15") Else .QtAfericoes15 = 0
                    If Not oResultados("Qt_Afericoes16") Is DBNull.Value Then .QtAfericoes16 = oResultados("Qt_Afericoes16") Else .QtAfericoes16 = 0
                    If Not oResultados("Qt_Afericoes17") Is DBNull.Value Then .QtAfericoes17 = oResultados("Qt_Afericoes17") Else .QtAfericoes17 = 0
                    If Not oResultados("Qt_Afericoes18") Is DBNull.Value Then .QtAfericoes18 = oResultados("Qt_Afericoes18") Else .QtAfericoes18 = 0
                    If Not oResultados("Qt_Afericoes19") Is DBNull.Value Then .QtAfericoes19 = oResultados("Qt_Afericoes19") Else .QtAfericoes19 = 0
                    If Not oResultados("Qt_Afericoes2") Is DBNull.Value Then .QtAfericoes2 = oResultados("Qt_Afericoes2") Else .QtAfericoes2 = 0
                    If Not oResultados("Qt_Afericoes20") Is DBNull.Value Then .QtAfericoes20 = oResultados("Qt_Afericoes20") Else .QtAfericoes20 = 0
                    If Not oResultados("Qt_Afericoes3") Is DBNull.Value Then .QtAfericoes3 = oResultados("Qt_Afericoes3") Else .QtAfericoes3 = 0
                    If Not oResultados("Qt_Afericoes4") Is DBNull.Value Then .QtAfericoes4 = oResultados("Qt_Afericoes4") Else .QtAfericoes4 = 0
                    If Not oResultados("Qt_Afericoes5") Is DBNull.Value Then .QtAfericoes5 = oResultados("Qt_Afericoes5") Else .QtAfericoes5 = 0
                    If Not oResultados("Qt_Afericoes6") Is DBNull.Value Then .QtAfericoes6 = oResultados("Qt_Afericoes6") Else .QtAfericoes6 = 0
                    If Not oResultados("Qt_Afericoes7") Is DBNull.Value Then .QtAfericoes7 = oResultados("Qt_Afericoes7") Else .QtAfericoes7 = 0
                    If Not oResultados("Qt_Afericoes8") Is DBNull.Value Then .QtAfericoes8 = oResultados("Qt_Afericoes8") Else .QtAfericoes8 = 0
                    If Not oResultados("Qt_Afericoes9") Is DBNull.Value Then .QtAfericoes9 = oResultados("Qt_Afericoes9") Else .QtAfericoes9 = 0
                    ' Per-tank quantities that share their indexes with the Nm_EstAbeTanq names
                    ' above. A null quantity becomes 0 even when the name at the same index is
                    ' filled.
                    If Not oResultados("Qt_EstAbeTanq1") Is DBNull.Value Then .QtEstAbeTanq1 = oResultados("Qt_EstAbeTanq1") Else .QtEstAbeTanq1 = 0
                    If Not oResultados("Qt_EstAbeTanq2") Is DBNull.Value Then .QtEstAbeTanq2 = oResultados("Qt_EstAbeTanq2") Else .QtEstAbeTanq2 = 0
                    If Not oResultados("Qt_EstAbeTanq3") Is DBNull.Value Then .QtEstAbeTanq3 = oResultados("Qt_EstAbeTanq3") Else .QtEstAbeTanq3 = 0
                    If Not oResultados("Qt_EstAbeTanq4") Is DBNull.Value Then .QtEstAbeTanq4 = oResultados("Qt_EstAbeTanq4") Else .QtEstAbeTanq4 = 0
                    If Not oResultados("Qt_EstAbeTanq5") Is DBNull.Value Then .QtEstAbeTanq5 = oResultados("Qt_EstAbeTanq5") Else .QtEstAbeTanq5 = 0
                    If Not oResultados("Qt_EstAbeTanq6") Is DBNull.Value Then .QtEstAbeTanq6 = oResultados("Qt_EstAbeTanq6") Else .QtEstAbeTanq6 = 0
                    ' The Qt_EstFecTanq series mirrors the Qt_EstAbeTanq one: six slots, 0 on
                    ' null. A null quantity beside a filled Nm_EstFecTanq name still loads as 0.
                    If Not oResultados("Qt_EstFecTanq1") Is DBNull.Value Then .QtEstFecTanq1 = oResultados("Qt_EstFecTanq1") Else .QtEstFecTanq1 = 0
                    If Not oResultados("Qt_EstFecTanq2") Is DBNull.Value Then .QtEstFecTanq2 = oResultados("Qt_EstFecTanq2") Else .QtEstFecTanq2 = 0
                    If Not oResultados("Qt_EstFecTanq3") Is DBNull.Value Then .QtEstFecTanq3 = oResultados("Qt_EstFecTanq3") Else .QtEstFecTanq3 = 0
                    If Not oResultados("Qt_EstFecTanq4") Is DBNull.Value Then .QtEstFecTanq4 = oResultados("Qt_EstFecTanq4") Else .QtEstFecTanq4 = 0
                    If Not oResultados("Qt_EstFecTanq5") Is DBNull.Value Then .QtEstFecTanq5 = oResultados("Qt_EstFecTanq5") Else .QtEstFecTanq5 = 0
                    If Not oResultados("Qt_EstFecTanq6") Is DBNull.Value Then .QtEstFecTanq6 = oResultados("Qt_EstFecTanq6") Else .QtEstFecTanq6 = 0
                    ' These totals are read as stored. None is recomputed here from the per-tank
                    ' or per-nozzle values, and a null total becomes 0 even when its parts hold
                    ' values.
                    If Not oResultados("Qt_EstoqueEscritural") Is DBNull.Value Then .QtEstoqueEscritural = oResultados("Qt_EstoqueEscritural") Else .QtEstoqueEscritural = 0
                    ' Qt_EstoqueFechamento and Qt_TotEstFechamento are separate columns, each read
                    ' on its own. Loading does not check that the two agree.
                    If Not oResultados("Qt_EstoqueFechamento") Is DBNull.Value Then .QtEstoqueFechamento = oResultados("Qt_EstoqueFechamento") Else .QtEstoqueFechamento = 0
                    ' Qt_PerdasSobras is copied with whatever sign it was stored with. Only a null
                    ' is replaced, by 0.
                    If Not oResultados("Qt_PerdasSobras") Is DBNull.Value Then .QtPerdasSobras = oResultados("Qt_PerdasSobras") Else .QtPerdasSobras = 0
                    If Not oResultados("Qt_TotEstAbertura") Is DBNull.Value Then .QtTotEstAbertura = oResultados("Qt_TotEstAbertura") Else .QtTotEstAbertura = 0
                    If Not oResultados("Qt_TotEstFechamento") Is DBNull.Value Then .QtTotEstFechamento = oResultados("Qt_TotEstFechamento") Else .QtTotEstFechamento = 0
                    ' Qt_TotVolumeRec is read apart from the six Qt_VolumeRec slots below. Loading
                    ' does not compare it with them.
                    If Not oResultados("Qt_TotVolumeRec") Is DBNull.Value Then .QtTotVolumeRec = oResultados("Qt_TotVolumeRec") Else .QtTotVolumeRec = 0
                    ' Qt_Venda uses the same 20 indexes. Slot 12, for instance, comes from
                    ' Qt_Venda12 and lands in QtVenda12, wherever the line sits in this list.
                    If Not oResultados("Qt_Venda1") Is DBNull.Value Then .QtVenda1 = oResultados("Qt_Venda1") Else .QtVenda1 = 0
                    If Not oResultados("Qt_Venda10") Is DBNull.Value Then .QtVenda10 = oResultados("Qt_Venda10") Else .QtVenda10 = 0
                    If Not oResultados("Qt_Venda11") Is DBNull.Value Then .QtVenda11 = oResultados("Qt_Venda11") Else .QtVenda11 = 0
                    If Not oResultados("Qt_Venda12") Is DBNull.Value Then .QtVenda12 = oResultados("Qt_Venda12") Else .QtVenda12 = 0
                    If Not oResultados("Qt_Venda13") Is DBNull.Value Then .QtVenda13 = oResultados("Qt_Venda13") Else .QtVenda13 = 0
                    If Not oResultados("Qt_Venda14") Is DBNull.Value Then .QtVenda14 = oResultados("Qt_Venda14") Else .QtVenda14 = 0
                    If Not oResultados("Qt_Venda15") Is DBNull.Value Then .QtVenda15 = oResultados("Qt_Venda15") Else .QtVenda15 = 0
                    If Not oResultados("Qt_Venda16") Is DBNull.Value Then .QtVenda16 = oResultados("Qt_Venda16") Else .QtVenda16 = 0
                    If Not oResultados("Qt_Venda17") Is DBNull.Value Then .QtVenda17 = oResultados("Qt_Venda17") Else .QtVenda17 = 0
                    If Not oResultados("Qt_Venda18") Is DBNull.Value Then .QtVenda18 = oResultados("Qt_Venda18") Else .QtVenda18 = 0
                    If Not oResultados("Qt_Venda19") Is DBNull.Value Then .QtVenda19 = oResultados("Qt_Venda19") Else .QtVenda19 = 0
                    If Not oResultados("Qt_Venda2") Is DBNull.Value Then .QtVenda2 = oResultados("Qt_Venda2") Else .QtVenda2 = 0
                    If Not oResultados("Qt_Venda20") Is DBNull.Value Then .QtVenda20 = oResultados("Qt_Venda20") Else .QtVenda20 = 0
                    If Not oResultados("Qt_Venda3") Is DBNull.Value Then .QtVenda3 = oResultados("Qt_Venda3") Else .QtVenda3 = 0
                    If Not oResultados("Qt_Venda4") Is DBNull.Value Then .QtVenda4 = oResultados("Qt_Venda4") Else .QtVenda4 = 0
                    If Not oResultados("Qt_Venda5") Is DBNull.Value Then .QtVenda5 = oResultados("Qt_Venda5") Else .QtVenda5 = 0
                    If Not oResultados("Qt_Venda6") Is DBNull.Value Then .QtVenda6 = oResultados("Qt_Venda6") Else .QtVenda6 = 0
                    If Not oResultados("Qt_Venda7") Is DBNull.Value Then .QtVenda7 = oResultados("Qt_Venda7") Else .QtVenda7 = 0
                    If Not oResultados("Qt_Venda8") Is DBNull.Value Then .QtVenda8 = oResultados("Qt_Venda8") Else .QtVenda8 = 0
                    If Not oResultados("Qt_Venda9") Is DBNull.Value Then .QtVenda9 = oResultados("Qt_Venda9") Else .QtVenda9 = 0
                    ' Qt_VendaDia is one value per row with 0 on null. It sits here only because
                    ' of the text order of the column names.
                    If Not oResultados("Qt_VendaDia") Is DBNull.Value Then .QtVendaDia = oResultados("Qt_VendaDia") Else .QtVendaDia = 0
                    If Not oResultados("Qt_VolumeDisp") Is DBNull.Value Then .QtVolumeDisp = oResultados("Qt_VolumeDisp") Else .QtVolumeDisp = 0
                    ' Qt_VolumeRec1 to Qt_VolumeRec6 are six slots, the same count as the invoice
                    ' series. Each null becomes 0 on its own, so slot 2 can hold a volume while
                    ' slot 1 loads as 0.
                    If Not oResultados("Qt_VolumeRec1") Is DBNull.Value Then .QtVolumeRec1 = oResultados("Qt_VolumeRec1") Else .QtVolumeRec1 = 0
                    If Not oResultados("Qt_VolumeRec2") Is DBNull.Value Then .QtVolumeRec2 = oResultados("Qt_VolumeRec2") Else .QtVolumeRec2 = 0
                    If Not oResultados("Qt_VolumeRec3") Is DBNull.Value Then .QtVolumeRec3 = oResultados("Qt_VolumeRec3") Else .QtVolumeRec3 = 0
                    If Not oResultados("Qt_VolumeRec4") Is DBNull.Value Then .QtVolumeRec4 = oResultados("Qt_VolumeRec4") Else .QtVolumeRec4 = 0
                    If Not oResultados("Qt_VolumeRec5") Is DBNull.Value Then .QtVolumeRec5 = oResultados("Qt_VolumeRec5") Else .QtVolumeRec5 = 0
                    If Not oResultados("Qt_VolumeRec6") Is DBNull.Value Then .QtVolumeRec6 = oResultados("Qt_VolumeRec6") Else .QtVolumeRec6 = 0
                    ' Monetary totals follow the same rule: a null becomes 0 and nothing is
                    ' derived from the quantities above.
                    If Not oResultados("Vl_VendasAcuMes") Is DBNull.Value Then .VlVendasAcuMes = oResultados("Vl_VendasAcuMes") Else .VlVendasAcuMes = 0
                    ' Vl_VendasDia and Vl_VendasAcuMes come from two separate columns. The
                    ' accumulated value is not built here by adding daily values.
                    If Not oResultados("Vl_VendasDia") Is DBNull.Value Then .VlVendasDia = oResultados("Vl_VendasDia") Else .VlVendasDia = 0

                    'Campos não persistidos
                    If Not oResultados("Nm_Produto") Is DBNull.Value Then .NmProduto = oResultados("Nm_Produto") Else .NmProduto = String.Empty
                    ' Listed among fields that are not persisted, yet the same guard applies. The
                    ' column must still be present in the result set or the name lookup throws. A
                    ' null gives 0.
                    If Not oResultados("No_CheckSum") Is DBNull.Value Then .NoCheckSum = oResultados("No_CheckSum") Else .NoCheckSum = 0
                End With

                ' The object joins the list only after all its columns are read. An error in the
                ' middle of a row ends the whole call, and rows already loaded are not returned.
                oRetorno.Add(NovoObjeto)
            End While
        Catch ex As Exception
            ' Any failure, including the permission refusal, reaches the caller as an exception. A
            ' partial list is never returned.
            Throw ex
        Finally
            ' Runs on success and on failure. An open reader holds its connection, so it must be
            ' closed even while an exception is propagating.
            If Not oResultados Is Nothing Then oResultados.Close()
        End Try

        ' An empty list, not Nothing, when no rows matched.
        Return oRetorno
    End Function
#End Region

#End Region
End Class
