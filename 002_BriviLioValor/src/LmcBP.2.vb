' Builds a list of LmcBO objects from the rows the data layer returns for the given filters.
' Consultar opens the connection held in BDados and checks _acessoPermitido for the "Consultar"
' action. It then asks the ILmcDAL built by FabricaDeDados for a DbDataReader and copies each
' named column of each row into a new LmcBO, replacing database nulls with 0, String.Empty or
' Nothing depending on the field. BDados is shared state: this method opens it, hands it to every
' LmcBO it creates, and closes it in the Finally block. The steps must run in that order (open,
' permission check, query, read) because the reader is only used while the connection is open, and
' both are released in Finally once the loop ends or fails.
Imports System.Data.Common
Imports BriviLio.Valor.Controlador

Partial Public Class LmcBP

#Region "Métodos"


    ''' <summary>
    ''' Returns one LmcBO per row that the data layer yields for these filters. Every argument goes
    ''' to _consultar unchanged. What a default of 0, Nothing or an empty string means as a filter
    ''' is decided there, not here.
    ''' </summary>
    Public Function Consultar(Optional CdPessoaUsuaria As Integer = 0, Optional CdProduto As Integer = 0, Optional DtLmc As DateTime = Nothing, Optional DtLmcInicial As DateTime = Nothing, Optional DtLmcFinal As DateTime = Nothing, Optional NmProduto As String = "") As List(Of LmcBO)
        ' The data object comes from the factory, so this method depends only on ILmcDAL and not
        ' on the class that implements it.
        Dim oLmcDAL As ILmcDAL = FabricaDeDados.FabricarLmcDAL
        ' Starts as Nothing so the Finally block can tell whether a reader was ever obtained. It
        ' stays Nothing when the permission check fails or when _consultar throws.
        Dim objRetorno As DbDataReader = Nothing
        ' Created before the Try so that a query with no matching rows gives the caller an empty
        ' list rather than Nothing.
        Dim objListaLmcBO As New List(Of LmcBO)

        ' Everything from opening the connection to the last row sits inside this Try. The Finally
        ' block below therefore runs whether AbrirConexao, the permission check, _consultar or a
        ' single field conversion fails. The Catch rethrows the same exception object, so the
        ' caller sees the original exception type rather than a wrapped one.
        Try
            ' The connection is opened before the permission check. Every exit path, including a
            ' refused permission, therefore relies on the Finally block to close it.
            BDados.AbrirConexao()

            ' A refusal throws instead of returning an empty list, so a caller can tell "not
            ' allowed" apart from "no pages found". No query runs in that case.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' Every column name read below must be present in the result set this call returns.
            ' The DbDataReader indexer throws IndexOutOfRangeException for an unknown name, which
            ' aborts the whole read, not just the one field.
            objRetorno = oLmcDAL._consultar(BDados, CdPessoaUsuaria, CdProduto, DtLmc, DtLmcInicial, DtLmcFinal, NmProduto)

            ' One row per pass. With zero rows the loop body never runs and the list stays empty.
            While objRetorno.Read
                ' Each page object is given the same BDados instance that this method opens and
                ' later closes.
                Dim vLmcBO As New LmcBO(BDados)

                ' Inside this block each leading dot refers to vLmcBO, while objRetorno is named
                ' in full, so every assignment reads from the reader's current row. The block
                ' keeps no state between rows, because each pass of the loop starts with the fresh
                ' object created just above.
                With vLmcBO

                    ' Each field is tested against DBNull first because assigning DBNull.Value to
                    ' a typed property throws InvalidCastException. A null column gets a fixed
                    ' default instead.
                    If objRetorno("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        ' Unless CdPessoaUsuaria is typed Object, assigning the indexer's Object
                        ' result to it relies on implicit conversion, which Visual Basic allows
                        ' only with Option Strict Off. The conversion happens at run time. A
                        ' stored 42 arrives as 42, but a value that cannot convert to the
                        ' property's type throws InvalidCastException here and, through the Catch,
                        ' aborts the whole call.
                        .CdPessoaUsuaria = objRetorno("Cd_PessoaUsuaria")
                    Else
                        ' A null code becomes 0, so an object with CdPessoaUsuaria 0 may come from
                        ' a row where the column was empty.
                        .CdPessoaUsuaria = 0
                    End If


                    ' IsNot compares references. That works because DBNull.Value is the single
                    ' shared DBNull instance, and a column the reader reports as null returns
                    ' exactly that object. The indexer is called twice for every non-null column:
                    ' once for this test and once for the copy.
                    If objRetorno("Cd_Produto") IsNot DBNull.Value Then
                        ' The same run-time conversion applies as for CdPessoaUsuaria. A product
                        ' code stored in a type that cannot convert to the property's type fails
                        ' at this line, not later.
                        .CdProduto = objRetorno("Cd_Produto")
                    Else
                        ' For a numeric property, the literal 0 here and the Nothing used by most
                        ' other numeric fields give the same value. Only CdPessoaUsuaria,
                        ' CdProduto and NoCheckSum spell the fallback as 0.
                        .CdProduto = 0
                    End If


                    ' Text fields default to String.Empty rather than Nothing, so callers can
                    ' compare or concatenate them without a null check.
                    If objRetorno("Ds_Observacao1") IsNot DBNull.Value Then
                        ' If DsObservacao1 is a String, a non-text column still converts under
                        ' Visual Basic's rules, so a stored number 12 would arrive as the text
                        ' "12". The five observation columns are copied as they are, with no
                        ' trimming or length check here.
                        .DsObservacao1 = objRetorno("Ds_Observacao1")
                    Else
                        ' A stored empty string also ends up as String.Empty. Once it reaches the
                        ' object, an empty observation cannot show whether the column was null or
                        ' blank.
                        .DsObservacao1 = String.Empty
                    End If


                    ' The observation slots are independent. A null Ds_Observacao2 next to a
                    ' filled Ds_Observacao3 leaves slot 2 as String.Empty and slot 3 filled, and
                    ' later slots are not shifted into the gap.
                    If objRetorno("Ds_Observacao2") IsNot DBNull.Value Then
                        .DsObservacao2 = objRetorno("Ds_Observacao2")
                    Else
                        .DsObservacao2 = String.Empty
                    End If


                    If objRetorno("Ds_Observacao3") IsNot DBNull.Value Then
                        .DsObservacao3 = objRetorno("Ds_Observacao3")
                    Else
                        .DsObservacao3 = String.Empty
                    End If


                    If objRetorno("Ds_Observacao4") IsNot DBNull.Value Then
                        .DsObservacao4 = objRetorno("Ds_Observacao4")
                    Else
                        .DsObservacao4 = String.Empty
                    End If


                    If objRetorno("Ds_Observacao5") IsNot DBNull.Value Then
                        .DsObservacao5 = objRetorno("Ds_Observacao5")
                    Else
                        .DsObservacao5 = String.Empty
                    End If


                    ' Ds_Precos is copied as one text value. Any structure it may hold is neither
                    ' parsed nor validated in this method.
                    If objRetorno("Ds_Precos") IsNot DBNull.Value Then
                        .DsPrecos = objRetorno("Ds_Precos")
                    Else
                        ' A null price text falls back to String.Empty, the same fallback the
                        ' observation fields use.
                        .DsPrecos = String.Empty
                    End If


                    ' The date filters passed to Consultar are not applied again to Dt_Lmc here.
                    ' Every row the reader returns becomes an object, whatever its date.
                    If objRetorno("Dt_Lmc") IsNot DBNull.Value Then
                        ' If both the column and DtLmc are DateTime, the value is copied with its
                        ' time part intact. Nothing here truncates it to a bare date.
                        .DtLmc = objRetorno("Dt_Lmc")
                    Else
                        ' Assigning Nothing gives the property type's default value:
                        ' DateTime.MinValue for a plain DateTime, zero for a numeric type, and no
                        ' value for a Nullable type. A null date can therefore arrive as
                        ' DateTime.MinValue rather than as a missing value.
                        .DtLmc = Nothing
                    End If


                    ' Invoices are held in six fixed slots. The date, number, volume and tank of a
                    ' slot are each tested on their own, so a slot can come back partly filled.
                    If objRetorno("Dt_NF1") IsNot DBNull.Value Then
                        ' The six invoice dates are read from slot 1 to slot 6 in numeric order.
                        ' With single-digit suffixes, text order and numeric order are the same,
                        ' unlike the twenty-slot groups further down.
                        .DtNF1 = objRetorno("Dt_NF1")
                    Else
                        ' If DtNF1 is a plain DateTime, an empty invoice slot reads as
                        ' DateTime.MinValue. Code that lists invoices then has to test for that
                        ' value rather than for Nothing.
                        .DtNF1 = Nothing
                    End If


                    If objRetorno("Dt_NF2") IsNot DBNull.Value Then
                        .DtNF2 = objRetorno("Dt_NF2")
                    Else
                        .DtNF2 = Nothing
                    End If


                    If objRetorno("Dt_NF3") IsNot DBNull.Value Then
                        .DtNF3 = objRetorno("Dt_NF3")
                    Else
                        .DtNF3 = Nothing
                    End If


                    If objRetorno("Dt_NF4") IsNot DBNull.Value Then
                        .DtNF4 = objRetorno("Dt_NF4")
                    Else
                        .DtNF4 = Nothing
                    End If


                    If objRetorno("Dt_NF5") IsNot DBNull.Value Then
                        .DtNF5 = objRetorno("Dt_NF5")
                    Else
                        .DtNF5 = Nothing
                    End If


                    If objRetorno("Dt_NF6") IsNot DBNull.Value Then
                        ' DtNF6 is the last invoice date read. An LmcBO filled here carries no
                        ' more than six invoice slots.
                        .DtNF6 = objRetorno("Dt_NF6")
                    Else
                        .DtNF6 = Nothing
                    End If


                    ' Like the other Nothing defaults, this yields the default of the property's
                    ' type, which is False for a Boolean.
                    If objRetorno("Ic_Sincronizado") IsNot DBNull.Value Then
                        ' If IcSincronizado is a Boolean and the column holds a number, Visual
                        ' Basic's conversion maps 0 to False and any other number to True.
                        .IcSincronizado = objRetorno("Ic_Sincronizado")
                    Else
                        ' Once it reaches the object, a null flag cannot be told apart from a
                        ' stored False.
                        .IcSincronizado = Nothing
                    End If


                    ' Nm_EstAbeTanq and Nm_EstFecTanq cover six tanks each and fall back to
                    ' String.Empty, while their Qt_ counterparts fall back to Nothing. The two
                    ' sets are read separately and are not checked against each other.
                    If objRetorno("Nm_EstAbeTanq1") IsNot DBNull.Value Then
                        ' The opening name for tank 1 is set here, and its matching quantity
                        ' QtEstAbeTanq1 is set much further down. Both are read from the current
                        ' row in the same pass of the loop, so they describe the same record.
                        .NmEstAbeTanq1 = objRetorno("Nm_EstAbeTanq1")
                    Else
                        ' An empty tank name is String.Empty. In Visual Basic a test such as
                        ' NmEstAbeTanq1 = "" is therefore true both for a null column and for a
                        ' stored empty string.
                        .NmEstAbeTanq1 = String.Empty
                    End If


                    If objRetorno("Nm_EstAbeTanq2") IsNot DBNull.Value Then
                        .NmEstAbeTanq2 = objRetorno("Nm_EstAbeTanq2")
                    Else
                        .NmEstAbeTanq2 = String.Empty
                    End If


                    If objRetorno("Nm_EstAbeTanq3") IsNot DBNull.Value Then
                        .NmEstAbeTanq3 = objRetorno("Nm_EstAbeTanq3")
                    Else
                        .NmEstAbeTanq3 = String.Empty
                    End If


                    If objRetorno("Nm_EstAbeTanq4") IsNot DBNull.Value Then
                        .NmEstAbeTanq4 = objRetorno("Nm_EstAbeTanq4")
                    Else
                        .NmEstAbeTanq4 = String.Empty
                    End If


                    If objRetorno("Nm_EstAbeTanq5") IsNot DBNull.Value Then
                        .NmEstAbeTanq5 = objRetorno("Nm_EstAbeTanq5")
                    Else
                        .NmEstAbeTanq5 = String.Empty
                    End If


                    If objRetorno("Nm_EstAbeTanq6") IsNot DBNull.Value Then
                        .NmEstAbeTanq6 = objRetorno("Nm_EstAbeTanq6")
                    Else
                        .NmEstAbeTanq6 = String.Empty
                    End If


                    ' The closing names follow the opening ones slot by slot, six each. No code
                    ' here requires a tank's closing name to match its opening name.
                    If objRetorno("Nm_EstFecTanq1") IsNot DBNull.Value Then
                        .NmEstFecTanq1 = objRetorno("Nm_EstFecTanq1")
                    Else
                        .NmEstFecTanq1 = String.Empty
                    End If


                    If objRetorno("Nm_EstFecTanq2") IsNot DBNull.Value Then
                        .NmEstFecTanq2 = objRetorno("Nm_EstFecTanq2")
                    Else
                        .NmEstFecTanq2 = String.Empty
                    End If


                    If objRetorno("Nm_EstFecTanq3") IsNot DBNull.Value Then
                        .NmEstFecTanq3 = objRetorno("Nm_EstFecTanq3")
                    Else
                        .NmEstFecTanq3 = String.Empty
                    End If


                    If objRetorno("Nm_EstFecTanq4") IsNot DBNull.Value Then
                        .NmEstFecTanq4 = objRetorno("Nm_EstFecTanq4")
                    Else
                        .NmEstFecTanq4 = String.Empty
                    End If


                    If objRetorno("Nm_EstFecTanq5") IsNot DBNull.Value Then
                        .NmEstFecTanq5 = objRetorno("Nm_EstFecTanq5")
                    Else
                        .NmEstFecTanq5 = String.Empty
                    End If


                    If objRetorno("Nm_EstFecTanq6") IsNot DBNull.Value Then
                        .NmEstFecTanq6 = objRetorno("Nm_EstFecTanq6")
                    Else
                        .NmEstFecTanq6 = String.Empty
                    End If


                    ' The nozzle columns are read in the text order of their names (1, 10, 11 …
                    ' 19, 2, 20, 3 …). Order has no effect here because each column is looked up
                    ' by name. Keep the names, not the positions, in step with the query.
                    If objRetorno("No_Bico1") IsNot DBNull.Value Then
                        ' If NoBico1 is a String, Nothing leaves it Nothing rather than
                        ' String.Empty, unlike the tank numbers. If NoBico1 is numeric, it becomes
                        ' 0. Which case applies depends on the property's declared type in LmcBO.
                        .NoBico1 = objRetorno("No_Bico1")
                    Else
                        .NoBico1 = Nothing
                    End If


                    ' A row does not need to fill every nozzle slot. Each of the twenty is
                    ' optional, and a null slot simply takes the fallback.
                    If objRetorno("No_Bico10") IsNot DBNull.Value Then
                        .NoBico10 = objRetorno("No_Bico10")
                    Else
                        .NoBico10 = Nothing
                    End If


                    If objRetorno("No_Bico11") IsNot DBNull.Value Then
                        .NoBico11 = objRetorno("No_Bico11")
                    Else
                        .NoBico11 = Nothing
                    End If


                    If objRetorno("No_Bico12") IsNot DBNull.Value Then
                        .NoBico12 = objRetorno("No_Bico12")
                    Else
                        .NoBico12 = Nothing
                    End If


                    If objRetorno("No_Bico13") IsNot DBNull.Value Then
                        .NoBico13 = objRetorno("No_Bico13")
                    Else
                        .NoBico13 = Nothing
                    End If


                    If objRetorno("No_Bico14") IsNot DBNull.Value Then
                        .NoBico14 = objRetorno("No_Bico14")
                    Else
                        .NoBico14 = Nothing
                    End If


                    If objRetorno("No_Bico15") IsNot DBNull.Value Then
                        .NoBico15 = objRetorno("No_Bico15")
                    Else
                        .NoBico15 = Nothing
                    End If


                    If objRetorno("No_Bico16") IsNot DBNull.Value Then
                        .NoBico16 = objRetorno("No_Bico16")
                    Else
                        .NoBico16 = Nothing
                    End If


                    If objRetorno("No_Bico17") IsNot DBNull.Value Then
                        .NoBico17 = objRetorno("No_Bico17")
                    Else
                        .NoBico17 = Nothing
                    End If


                    If objRetorno("No_Bico18") IsNot DBNull.Value Then
                        .NoBico18 = objRetorno("No_Bico18")
                    Else
                        .NoBico18 = Nothing
                    End If


                    If objRetorno("No_Bico19") IsNot DBNull.Value Then
                        .NoBico19 = objRetorno("No_Bico19")
                    Else
                        .NoBico19 = Nothing
                    End If


                    ' Adding a nozzle slot means adding a property to LmcBO and a column with the
                    ' matching name to the result set of _consultar. A missing property stops the
                    ' build at this With block, because vLmcBO is typed and its members are bound
                    ' early. A missing column fails only at run time, on the first row read.
                    If objRetorno("No_Bico2") IsNot DBNull.Value Then
                        .NoBico2 = objRetorno("No_Bico2")
                    Else
                        .NoBico2 = Nothing
                    End If


                    ' NoBico20 is the highest nozzle slot. The nozzle, meter-reading, calibration
                    ' and sales groups in this method all stop at slot 20.
                    If objRetorno("No_Bico20") IsNot DBNull.Value Then
                        .NoBico20 = objRetorno("No_Bico20")
                    Else
                        .NoBico20 = Nothing
                    End If


                    If objRetorno("No_Bico3") IsNot DBNull.Value Then
                        .NoBico3 = objRetorno("No_Bico3")
                    Else
                        .NoBico3 = Nothing
                    End If


                    If objRetorno("No_Bico4") IsNot DBNull.Value Then
                        .NoBico4 = objRetorno("No_Bico4")
                    Else
                        .NoBico4 = Nothing
                    End If


                    If objRetorno("No_Bico5") IsNot DBNull.Value Then
                        .NoBico5 = objRetorno("No_Bico5")
                    Else
                        .NoBico5 = Nothing
                    End If


                    If objRetorno("No_Bico6") IsNot DBNull.Value Then
                        .NoBico6 = objRetorno("No_Bico6")
                    Else
                        .NoBico6 = Nothing
                    End If


                    If objRetorno("No_Bico7") IsNot DBNull.Value Then
                        .NoBico7 = objRetorno("No_Bico7")
                    Else
                        .NoBico7 = Nothing
                    End If


                    If objRetorno("No_Bico8") IsNot DBNull.Value Then
                        .NoBico8 = objRetorno("No_Bico8")
                    Else
                        .NoBico8 = Nothing
                    End If


                    If objRetorno("No_Bico9") IsNot DBNull.Value Then
                        .NoBico9 = objRetorno("No_Bico9")
                    Else
                        .NoBico9 = Nothing
                    End If


                    ' Opening and closing meter readings come in twenty slots, numbered like the
                    ' nozzle slots. Nothing here relates slot n of one group to slot n of another.
                    If objRetorno("No_EncAbe1") IsNot DBNull.Value Then
                        ' Opening readings are copied as stored. Nothing here checks that a
                        ' closing reading is at least its opening one, and nothing computes the
                        ' difference between them.
                        .NoEncAbe1 = objRetorno("No_EncAbe1")
                    Else
                        .NoEncAbe1 = Nothing
                    End If


                    If objRetorno("No_EncAbe10") IsNot DBNull.Value Then
                        .NoEncAbe10 = objRetorno("No_EncAbe10")
                    Else
                        .NoEncAbe10 = Nothing
                    End If


                    If objRetorno("No_EncAbe11") IsNot DBNull.Value Then
                        .NoEncAbe11 = objRetorno("No_EncAbe11")
                    Else
                        .NoEncAbe11 = Nothing
                    End If


                    If objRetorno("No_EncAbe12") IsNot DBNull.Value Then
                        .NoEncAbe12 = objRetorno("No_EncAbe12")
                    Else
                        .NoEncAbe12 = Nothing
                    End If


                    If objRetorno("No_EncAbe13") IsNot DBNull.Value Then
                        .NoEncAbe13 = objRetorno("No_EncAbe13")
                    Else
                        .NoEncAbe13 = Nothing
                    End If


                    If objRetorno("No_EncAbe14") IsNot DBNull.Value Then
                        .NoEncAbe14 = objRetorno("No_EncAbe14")
                    Else
                        .NoEncAbe14 = Nothing
                    End If


                    If objRetorno("No_EncAbe15") IsNot DBNull.Value Then
                        .NoEncAbe15 = objRetorno("No_EncAbe15")
                    Else
                        .NoEncAbe15 = Nothing
                    End If


                    If objRetorno("No_EncAbe16") IsNot DBNull.Value Then
                        .NoEncAbe16 = objRetorno("No_EncAbe16")
                    Else
                        .NoEncAbe16 = Nothing
                    End If


                    If objRetorno("No_EncAbe17") IsNot DBNull.Value Then
                        .NoEncAbe17 = objRetorno("No_EncAbe17")
                    Else
                        .NoEncAbe17 = Nothing
                    End If


                    If objRetorno("No_EncAbe18") IsNot DBNull.Value Then
                        .NoEncAbe18 = objRetorno("No_EncAbe18")
                    Else
                        .NoEncAbe18 = Nothing
                    End If


                    If objRetorno("No_EncAbe19") IsNot DBNull.Value Then
                        .NoEncAbe19 = objRetorno("No_EncAbe19")
                    Else
                        .NoEncAbe19 = Nothing
                    End If


                    If objRetorno("No_EncAbe2") IsNot DBNull.Value Then
                        .NoEncAbe2 = objRetorno("No_EncAbe2")
                    Else
                        .NoEncAbe2 = Nothing
                    End If


                    If objRetorno("No_EncAbe20") IsNot DBNull.Value Then
                        .NoEncAbe20 = objRetorno("No_EncAbe20")
                    Else
                        .NoEncAbe20 = Nothing
                    End If


                    If objRetorno("No_EncAbe3") IsNot DBNull.Value Then
                        .NoEncAbe3 = objRetorno("No_EncAbe3")
                    Else
                        .NoEncAbe3 = Nothing
                    End If


                    If objRetorno("No_EncAbe4") IsNot DBNull.Value Then
                        .NoEncAbe4 = objRetorno("No_EncAbe4")
                    Else
                        .NoEncAbe4 = Nothing
                    End If


                    If objRetorno("No_EncAbe5") IsNot DBNull.Value Then
                        .NoEncAbe5 = objRetorno("No_EncAbe5")
                    Else
                        .NoEncAbe5 = Nothing
                    End If


                    If objRetorno("No_EncAbe6") IsNot DBNull.Value Then
                        .NoEncAbe6 = objRetorno("No_EncAbe6")
                    Else
                        .NoEncAbe6 = Nothing
                    End If


                    If objRetorno("No_EncAbe7") IsNot DBNull.Value Then
                        .NoEncAbe7 = objRetorno("No_EncAbe7")
                    Else
                        .NoEncAbe7 = Nothing
                    End If


                    If objRetorno("No_EncAbe8") IsNot DBNull.Value Then
                        .NoEncAbe8 = objRetorno("No_EncAbe8")
                    Else
                        .NoEncAbe8 = Nothing
                    End If


                    If objRetorno("No_EncAbe9") IsNot DBNull.Value Then
                        .NoEncAbe9 = objRetorno("No_EncAbe9")
                    Else
                        .NoEncAbe9 = Nothing
                    End If


                    ' For example, with NoEncAbe1 = 1000 and NoEncFec1 = 1250, the difference of
                    ' 250 is not calculated here. QtVenda1 is read from its own column and is not
                    ' compared with it.
                    If objRetorno("No_EncFec1") IsNot DBNull.Value Then
                        .NoEncFec1 = objRetorno("No_EncFec1")
                    Else
                        .NoEncFec1 = Nothing
                    End If


                    If objRetorno("No_EncFec10") IsNot DBNull.Value Then
                        .NoEncFec10 = objRetorno("No_EncFec10")
                    Else
                        .NoEncFec10 = Nothing
                    End If


                    If objRetorno("No_EncFec11") IsNot DBNull.Value Then
                        .NoEncFec11 = objRetorno("No_EncFec11")
                    Else
                        .NoEncFec11 = Nothing
                    End If


                    If objRetorno("No_EncFec12") IsNot DBNull.Value Then
                        .NoEncFec12 = objRetorno("No_EncFec12")
                    Else
                        .NoEncFec12 = Nothing
                    End If


                    If objRetorno("No_EncFec13") IsNot DBNull.Value Then
                        .NoEncFec13 = objRetorno("No_EncFec13")
                    Else
                        .NoEncFec13 = Nothing
                    End If


                    If objRetorno("No_EncFec14") IsNot DBNull.Value Then
                        .NoEncFec14 = objRetorno("No_EncFec14")
                    Else
                        .NoEncFec14 = Nothing
                    End If


                    If objRetorno("No_EncFec15") IsNot DBNull.Value Then
                        .NoEncFec15 = objRetorno("No_EncFec15")
                    Else
                        .NoEncFec15 = Nothing
                    End If


                    If objRetorno("No_EncFec16") IsNot DBNull.Value Then
                        .NoEncFec16 = objRetorno("No_EncFec16")
                    Else
                        .NoEncFec16 = Nothing
                    End If


                    If objRetorno("No_EncFec17") IsNot DBNull.Value Then
                        .NoEncFec17 = objRetorno("No_EncFec17")
                    Else
                        .NoEncFec17 = Nothing
                    End If


                    If objRetorno("No_EncFec18") IsNot DBNull.Value Then
                        .NoEncFec18 = objRetorno("No_EncFec18")
                    Else
                        .NoEncFec18 = Nothing
                    End If


                    If objRetorno("No_EncFec19") IsNot DBNull.Value Then
                        .NoEncFec19 = objRetorno("No_EncFec19")
                    Else
                        .NoEncFec19 = Nothing
                    End If


                    If objRetorno("No_EncFec2") IsNot DBNull.Value Then
                        .NoEncFec2 = objRetorno("No_EncFec2")
                    Else
                        .NoEncFec2 = Nothing
                    End If


                    If objRetorno("No_EncFec20") IsNot DBNull.Value Then
                        .NoEncFec20 = objRetorno("No_EncFec20")
                    Else
                        .NoEncFec20 = Nothing
                    End If


                    If objRetorno("No_EncFec3") IsNot DBNull.Value Then
                        .NoEncFec3 = objRetorno("No_EncFec3")
                    Else
                        .NoEncFec3 = Nothing
                    End If


                    If objRetorno("No_EncFec4") IsNot DBNull.Value Then
                        .NoEncFec4 = objRetorno("No_EncFec4")
                    Else
                        .NoEncFec4 = Nothing
                    End If


                    If objRetorno("No_EncFec5") IsNot DBNull.Value Then
                        .NoEncFec5 = objRetorno("No_EncFec5")
                    Else
                        .NoEncFec5 = Nothing
                    End If


                    If objRetorno("No_EncFec6") IsNot DBNull.Value Then
                        .NoEncFec6 = objRetorno("No_EncFec6")
                    Else
                        .NoEncFec6 = Nothing
                    End If


                    If objRetorno("No_EncFec7") IsNot DBNull.Value Then
                        .NoEncFec7 = objRetorno("No_EncFec7")
                    Else
                        .NoEncFec7 = Nothing
                    End If


                    If objRetorno("No_EncFec8") IsNot DBNull.Value Then
                        .NoEncFec8 = objRetorno("No_EncFec8")
                    Else
                        .NoEncFec8 = Nothing
                    End If


                    If objRetorno("No_EncFec9") IsNot DBNull.Value Then
                        .NoEncFec9 = objRetorno("No_EncFec9")
                    Else
                        .NoEncFec9 = Nothing
                    End If


                    ' The invoice number for slot 1 is set here, apart from its date above and
                    ' from its tank and received volume further down. Slot n of all four invoice
                    ' groups is still read from the same row in the same pass.
                    If objRetorno("No_NF1") IsNot DBNull.Value Then
                        .NoNF1 = objRetorno("No_NF1")
                    Else
                        ' A null invoice number falls back to Nothing, which is 0 if the property
                        ' is numeric. A number of 0 can therefore stand for an unused slot.
                        .NoNF1 = Nothing
                    End If


                    If objRetorno("No_NF2") IsNot DBNull.Value Then
                        .NoNF2 = objRetorno("No_NF2")
                    Else
                        .NoNF2 = Nothing
                    End If


                    If objRetorno("No_NF3") IsNot DBNull.Value Then
                        .NoNF3 = objRetorno("No_NF3")
                    Else
                        .NoNF3 = Nothing
                    End If


                    If objRetorno("No_NF4") IsNot DBNull.Value Then
                        .NoNF4 = objRetorno("No_NF4")
                    Else
                        .NoNF4 = Nothing
                    End If


                    If objRetorno("No_NF5") IsNot DBNull.Value Then
                        .NoNF5 = objRetorno("No_NF5")
                    Else
                        .NoNF5 = Nothing
                    End If


                    If objRetorno("No_NF6") IsNot DBNull.Value Then
                        .NoNF6 = objRetorno("No_NF6")
                    Else
                        .NoNF6 = Nothing
                    End If


                    ' NoPagina is copied as stored. This method neither numbers pages nor checks
                    ' for gaps or duplicates.
                    If objRetorno("No_Pagina") IsNot DBNull.Value Then
                        .NoPagina = objRetorno("No_Pagina")
                    Else
                        .NoPagina = Nothing
                    End If


                    ' NoTanqDes falls back to Nothing, whereas NoTanque below falls back to
                    ' String.Empty. Code that moves values between the two groups must allow for
                    ' the different defaults.
                    If objRetorno("No_TanqDes1") IsNot DBNull.Value Then
                        ' Each receiving slot names a tank in No_TanqDes. The value is not checked
                        ' against the NoTanque1 to NoTanque20 values read below.
                        .NoTanqDes1 = objRetorno("No_TanqDes1")
                    Else
                        ' If both NoTanqDes1 and the NoTanque slots are Strings, Visual Basic's =
                        ' operator treats Nothing and "" as equal. A blank NoTanqDes1 therefore
                        ' still compares equal to a blank NoTanque slot, whereas String.Equals
                        ' would not.
                        .NoTanqDes1 = Nothing
                    End If


                    If objRetorno("No_TanqDes2") IsNot DBNull.Value Then
                        .NoTanqDes2 = objRetorno("No_TanqDes2")
                    Else
                        .NoTanqDes2 = Nothing
                    End If


                    If objRetorno("No_TanqDes3") IsNot DBNull.Value Then
                        .NoTanqDes3 = objRetorno("No_TanqDes3")
                    Else
                        .NoTanqDes3 = Nothing
                    End If


                    If objRetorno("No_TanqDes4") IsNot DBNull.Value Then
                        .NoTanqDes4 = objRetorno("No_TanqDes4")
                    Else
                        .NoTanqDes4 = Nothing
                    End If


                    If objRetorno("No_TanqDes5") IsNot DBNull.Value Then
                        .NoTanqDes5 = objRetorno("No_TanqDes5")
                    Else
                        .NoTanqDes5 = Nothing
                    End If


                    If objRetorno("No_TanqDes6") IsNot DBNull.Value Then
                        .NoTanqDes6 = objRetorno("No_TanqDes6")
                    Else
                        .NoTanqDes6 = Nothing
                    End If


                    ' NoTanque1 to NoTanque20 fall back to String.Empty, unlike the nozzle, meter
                    ' and sales groups around them, which fall back to Nothing.
                    If objRetorno("No_Tanque1") IsNot DBNull.Value Then
                        ' Each of the twenty tank slots is independent. Blanks between filled
                        ' slots stay in place as String.Empty and are not compacted.
                        .NoTanque1 = objRetorno("No_Tanque1")
                    Else
                        ' If NoTanque1 is a String, this fallback means the twenty NoTanque values
                        ' are never Nothing after this method, whatever the row holds.
                        .NoTanque1 = String.Empty
                    End If


                    If objRetorno("No_Tanque10") IsNot DBNull.Value Then
                        .NoTanque10 = objRetorno("No_Tanque10")
                    Else
                        .NoTanque10 = String.Empty
                    End If


                    If objRetorno("No_Tanque11") IsNot DBNull.Value Then
                        .NoTanque11 = objRetorno("No_Tanque11")
                    Else
                        .NoTanque11 = String.Empty
                    End If


                    If objRetorno("No_Tanque12") IsNot DBNull.Value Then
                        .NoTanque12 = objRetorno("No_Tanque12")
                    Else
                        .NoTanque12 = String.Empty
                    End If


                    If objRetorno("No_Tanque13") IsNot DBNull.Value Then
                        .NoTanque13 = objRetorno("No_Tanque13")
                    Else
                        .NoTanque13 = String.Empty
                    End If


                    If objRetorno("No_Tanque14") IsNot DBNull.Value Then
                        .NoTanque14 = objRetorno("No_Tanque14")
                    Else
                        .NoTanque14 = String.Empty
                    End If


                    If objRetorno("No_Tanque15") IsNot DBNull.Value Then
                        .NoTanque15 = objRetorno("No_Tanque15")
                    Else
                        .NoTanque15 = String.Empty
                    End If


                    If objRetorno("No_Tanque16") IsNot DBNull.Value Then
                        .NoTanque16 = objRetorno("No_Tanque16")
                    Else
                        .NoTanque16 = String.Empty
                    End If


                    If objRetorno("No_Tanque17") IsNot DBNull.Value Then
                        .NoTanque17 = objRetorno("No_Tanque17")
                    Else
                        .NoTanque17 = String.Empty
                    End If


                    If objRetorno("No_Tanque18") IsNot DBNull.Value Then
                        .NoTanque18 = objRetorno("No_Tanque18")
                    Else
                        .NoTanque18 = String.Empty
                    End If


                    If objRetorno("No_Tanque19") IsNot DBNull.Value Then
                        .NoTanque19 = objRetorno("No_Tanque19")
                    Else
                        .NoTanque19 = String.Empty
                    End If


                    If objRetorno("No_Tanque2") IsNot DBNull.Value Then
                        .NoTanque2 = objRetorno("No_Tanque2")
                    Else
                        .NoTanque2 = String.Empty
                    End If


                    If objRetorno("No_Tanque20") IsNot DBNull.Value Then
                        .NoTanque20 = objRetorno("No_Tanque20")
                    Else
                        .NoTanque20 = String.Empty
                    End If


                    If objRetorno("No_Tanque3") IsNot DBNull.Value Then
                        .NoTanque3 = objRetorno("No_Tanque3")
                    Else
                        .NoTanque3 = String.Empty
                    End If


                    If objRetorno("No_Tanque4") IsNot DBNull.Value Then
                        .NoTanque4 = objRetorno("No_Tanque4")
                    Else
                        .NoTanque4 = String.Empty
                    End If


                    If objRetorno("No_Tanque5") IsNot DBNull.Value Then
                        .NoTanque5 = objRetorno("No_Tanque5")
                    Else
                        .NoTanque5 = String.Empty
                    End If


                    If objRetorno("No_Tanque6") IsNot DBNull.Value Then
                        .NoTanque6 = objRetorno("No_Tanque6")
                    Else
                        .NoTanque6 = String.Empty
                    End If


                    If objRetorno("No_Tanque7") IsNot DBNull.Value Then
                        .NoTanque7 = objRetorno("No_Tanque7")
                    Else
                        .NoTanque7 = String.Empty
                    End If


                    If objRetorno("No_Tanque8") IsNot DBNull.Value Then
                        .NoTanque8 = objRetorno("No_Tanque8")
                    Else
                        .NoTanque8 = String.Empty
                    End If


                    If objRetorno("No_Tanque9") IsNot DBNull.Value Then
                        .NoTanque9 = objRetorno("No_Tanque9")
                    Else
                        .NoTanque9 = String.Empty
                    End If


                    ' Qt_Afericoes1 to Qt_Afericoes20 follow the same twenty-slot, text-ordered
                    ' pattern as the nozzles. If the properties are numeric, a null reads as 0,
                    ' the same value as a recorded zero.
                    If objRetorno("Qt_Afericoes1") IsNot DBNull.Value Then
                        .QtAfericoes1 = objRetorno("Qt_Afericoes1")
                    Else
                        .QtAfericoes1 = Nothing
                    End If


                    If objRetorno("Qt_Afericoes10") IsNot DBNull.Value Then
                        .QtAfericoes10 = objRetorno("Qt_Afericoes10")
                    Else
                        .QtAfericoes10 = Nothing
                    End If


                    If objRetorno("Qt_Afericoes11") IsNot DBNull.Value Then
                        .QtAfericoes11 = objRetorno("Qt_Afericoes11")
                    Else
                        .QtAfericoes11 = Nothing
                    End If


                    If objRetorno("Qt_Afericoes12") IsNot DBNull.Value Then
                        .QtAfericoes12 = objRetorno("Qt_Afericoes12")
                    Else
                        .QtAfericoes12 = Nothing
                    End If


                    If objRetorno("Qt_Afericoes13") IsNot DBNull.Value Then
                        .QtAfericoes13 = objRetorno("Qt_Afericoes13")
                    Else
                        .QtAfericoes13 = Nothing
                    End If


                    If objRetorno("Qt_Afericoes14") IsNot DBNull.Value Then
                        .QtAfericoes14 = objRetorno("Qt_Afericoes14")
                    Else
                        .QtAfericoes14 = Nothing
                    End If


                    If objRetorno("Qt_Afericoes15") IsNot DBNull.Value Then
                        .QtAfericoes15 = objRetorno("Qt_Afericoes15")
                    Else
                        .QtAfericoes15 = Nothing
                    End If


                    If objRetorno("Qt_Afericoes16") IsNot DBNull.Value Then
                        .QtAfericoes16 = objRetorno("Qt_Afericoes16")
                    Else
                        .QtAfericoes16 = Nothing
                    End If


                    If objRetorno("Qt_Afericoes17") IsNot DBNull.Value Then
                        .QtAfericoes17 = objRetorno("Qt_Afericoes17")
                    Else
                        .QtAfericoes17 = Nothing
                    End If


                    If objRetorno("Qt_Afericoes18") IsNot DBNull.Value Then
                        .QtAfericoes18 = objRetorno("Qt_Afericoes18")
                    Else
                        .QtAfericoes18 = Nothing
                    End If


                    If objRetorno("Qt_Afericoes19") IsNot DBNull.Value Then
                        .QtAfericoes19 = objRetorno("Qt_Afericoes19")
                    Else
                        .QtAfericoes19 = Nothing
                    End If


                    If objRetorno("Qt_Afericoes2") IsNot DBNull.Value Then
                        .QtAfericoes2 = objRetorno("Qt_Afericoes2")
                    Else
                        .QtAfericoes2 = Nothing
                    End If


                    If objRetorno("Qt_Afericoes20") IsNot DBNull.Value Then
                        .QtAfericoes20 = objRetorno("Qt_Afericoes20")
                    Else
                        .QtAfericoes20 = Nothing
                    End If


                    If objRetorno("Qt_Afericoes3") IsNot DBNull.Value Then
                        .QtAfericoes3 = objRetorno("Qt_Afericoes3")
                    Else
                        .QtAfericoes3 = Nothing
                    End If


                    If objRetorno("Qt_Afericoes4") IsNot DBNull.Value Then
                        .QtAfericoes4 = objRetorno("Qt_Afericoes4")
                    Else
                        .QtAfericoes4 = Nothing
                    End If


                    If objRetorno("Qt_Afericoes5") IsNot DBNull.Value Then
                        .QtAfericoes5 = objRetorno("Qt_Afericoes5")
                    Else
                        .QtAfericoes5 = Nothing
                    End If


                    If objRetorno("Qt_Afericoes6") IsNot DBNull.Value Then
                        .QtAfericoes6 = objRetorno("Qt_Afericoes6")
                    Else
                        .QtAfericoes6 = Nothing
                    End If


                    If objRetorno("Qt_Afericoes7") IsNot DBNull.Value Then
                        .QtAfericoes7 = objRetorno("Qt_Afericoes7")
                    Else
                        .QtAfericoes7 = Nothing
                    End If


                    If objRetorno("Qt_Afericoes8") IsNot DBNull.Value Then
                        .QtAfericoes8 = objRetorno("Qt_Afericoes8")
                    Else
                        .QtAfericoes8 = Nothing
                    End If


                    If objRetorno("Qt_Afericoes9") IsNot DBNull.Value Then
                        .QtAfericoes9 = objRetorno("Qt_Afericoes9")
                    Else
                        .QtAfericoes9 = Nothing
                    End If


                    ' There are six opening tank quantities, one for each of the six opening
                    ' names. If the quantity is numeric, a null falls back to 0 while the matching
                    ' name falls back to String.Empty.
                    If objRetorno("Qt_EstAbeTanq1") IsNot DBNull.Value Then
                        .QtEstAbeTanq1 = objRetorno("Qt_EstAbeTanq1")
                    Else
                        .QtEstAbeTanq1 = Nothing
                    End If


                    If objRetorno("Qt_EstAbeTanq2") IsNot DBNull.Value Then
                        .QtEstAbeTanq2 = objRetorno("Qt_EstAbeTanq2")
                    Else
                        .QtEstAbeTanq2 = Nothing
                    End If


                    If objRetorno("Qt_EstAbeTanq3") IsNot DBNull.Value Then
                        .QtEstAbeTanq3 = objRetorno("Qt_EstAbeTanq3")
                    Else
                        .QtEstAbeTanq3 = Nothing
                    End If


                    If objRetorno("Qt_EstAbeTanq4") IsNot DBNull.Value Then
                        .QtEstAbeTanq4 = objRetorno("Qt_EstAbeTanq4")
                    Else
                        .QtEstAbeTanq4 = Nothing
                    End If


                    If objRetorno("Qt_EstAbeTanq5") IsNot DBNull.Value Then
                        .QtEstAbeTanq5 = objRetorno("Qt_EstAbeTanq5")
                    Else
                        .QtEstAbeTanq5 = Nothing
                    End If


                    If objRetorno("Qt_EstAbeTanq6") IsNot DBNull.Value Then
                        .QtEstAbeTanq6 = objRetorno("Qt_EstAbeTanq6")
                    Else
                        .QtEstAbeTanq6 = Nothing
                    End If


                    ' The closing quantities are six slots read independently of the closing names
                    ' and of the opening quantities. No slot is compared with another here.
                    If objRetorno("Qt_EstFecTanq1") IsNot DBNull.Value Then
                        .QtEstFecTanq1 = objRetorno("Qt_EstFecTanq1")
                    Else
                        .QtEstFecTanq1 = Nothing
                    End If


                    If objRetorno("Qt_EstFecTanq2") IsNot DBNull.Value Then
                        .QtEstFecTanq2 = objRetorno("Qt_EstFecTanq2")
                    Else
                        .QtEstFecTanq2 = Nothing
                    End If


                    If objRetorno("Qt_EstFecTanq3") IsNot DBNull.Value Then
                        .QtEstFecTanq3 = objRetorno("Qt_EstFecTanq3")
                    Else
                        .QtEstFecTanq3 = Nothing
                    End If


                    If objRetorno("Qt_EstFecTanq4") IsNot DBNull.Value Then
                        .QtEstFecTanq4 = objRetorno("Qt_EstFecTanq4")
                    Else
                        .QtEstFecTanq4 = Nothing
                    End If


                    If objRetorno("Qt_EstFecTanq5") IsNot DBNull.Value Then
                        .QtEstFecTanq5 = objRetorno("Qt_EstFecTanq5")
                    Else
                        .QtEstFecTanq5 = Nothing
                    End If


                    If objRetorno("Qt_EstFecTanq6") IsNot DBNull.Value Then
                        .QtEstFecTanq6 = objRetorno("Qt_EstFecTanq6")
                    Else
                        .QtEstFecTanq6 = Nothing
                    End If


                    ' Book stock, closing stock and the totals are copied as stored in the row.
                    ' Nothing here recomputes them from the per-tank or per-slot values, so a
                    ' stored total can differ from the sum of its parts.
                    If objRetorno("Qt_EstoqueEscritural") IsNot DBNull.Value Then
                        .QtEstoqueEscritural = objRetorno("Qt_EstoqueEscritural")
                    Else
                        .QtEstoqueEscritural = Nothing
                    End If


                    If objRetorno("Qt_EstoqueFechamento") IsNot DBNull.Value Then
                        .QtEstoqueFechamento = objRetorno("Qt_EstoqueFechamento")
                    Else
                        .QtEstoqueFechamento = Nothing
                    End If


                    ' Losses and gains are read as stored. They are not derived here from
                    ' Qt_EstoqueEscritural and Qt_EstoqueFechamento.
                    If objRetorno("Qt_PerdasSobras") IsNot DBNull.Value Then
                        .QtPerdasSobras = objRetorno("Qt_PerdasSobras")
                    Else
                        ' With a numeric property, a null here reads as 0, so "no loss or gain"
                        ' and "not recorded" cannot be told apart.
                        .QtPerdasSobras = Nothing
                    End If


                    ' QtTotEstAbertura is not checked against QtEstAbeTanq1 to QtEstAbeTanq6. For
                    ' example, tanks holding 2000 and 1500 with a stored total of 3600 leave the
                    ' object carrying 3600.
                    If objRetorno("Qt_TotEstAbertura") IsNot DBNull.Value Then
                        .QtTotEstAbertura = objRetorno("Qt_TotEstAbertura")
                    Else
                        .QtTotEstAbertura = Nothing
                    End If


                    ' Likewise, QtTotEstFechamento is taken as stored and is independent of
                    ' QtEstFecTanq1 to QtEstFecTanq6 here.
                    If objRetorno("Qt_TotEstFechamento") IsNot DBNull.Value Then
                        .QtTotEstFechamento = objRetorno("Qt_TotEstFechamento")
                    Else
                        .QtTotEstFechamento = Nothing
                    End If


                    ' For example, with Qt_VolumeRec1 = 5000 and Qt_VolumeRec2 = 3000 but
                    ' Qt_TotVolumeRec stored as 7000, the object carries 7000 as the total.
                    If objRetorno("Qt_TotVolumeRec") IsNot DBNull.Value Then
                        .QtTotVolumeRec = objRetorno("Qt_TotVolumeRec")
                    Else
                        .QtTotVolumeRec = Nothing
                    End If


                    ' Sales per slot come in twenty columns, numbered like the nozzles and read in
                    ' the same text order.
                    If objRetorno("Qt_Venda1") IsNot DBNull.Value Then
                        .QtVenda1 = objRetorno("Qt_Venda1")
                    Else
                        .QtVenda1 = Nothing
                    End If


                    If objRetorno("Qt_Venda10") IsNot DBNull.Value Then
                        .QtVenda10 = objRetorno("Qt_Venda10")
                    Else
                        .QtVenda10 = Nothing
                    End If


                    If objRetorno("Qt_Venda11") IsNot DBNull.Value Then
                        .QtVenda11 = objRetorno("Qt_Venda11")
                    Else
                        .QtVenda11 = Nothing
                    End If


                    If objRetorno("Qt_Venda12") IsNot DBNull.Value Then
                        .QtVenda12 = objRetorno("Qt_Venda12")
                    Else
                        .QtVenda12 = Nothing
                    End If


                    If objRetorno("Qt_Venda13") IsNot DBNull.Value Then
                        .QtVenda13 = objRetorno("Qt_Venda13")
                    Else
                        .QtVenda13 = Nothing
                    End If


                    If objRetorno("Qt_Venda14") IsNot DBNull.Value Then
                        .QtVenda14 = objRetorno("Qt_Venda14")
                    Else
                        .QtVenda14 = Nothing
                    End If


                    If objRetorno("Qt_Venda15") IsNot DBNull.Value Then
                        .QtVenda15 = objRetorno("Qt_Venda15")
                    Else
                        .QtVenda15 = Nothing
                    End If


                    If objRetorno("Qt_Venda16") IsNot DBNull.Value Then
                        .QtVenda16 = objRetorno("Qt_Venda16")
                    Else
                        .QtVenda16 = Nothing
                    End If


                    If objRetorno("Qt_Venda17") IsNot DBNull.Value Then
                        .QtVenda17 = objRetorno("Qt_Venda17")
                    Else
                        .QtVenda17 = Nothing
                    End If


                    If objRetorno("Qt_Venda18") IsNot DBNull.Value Then
                        .QtVenda18 = objRetorno("Qt_Venda18")
                    Else
                        .QtVenda18 = Nothing
                    End If


                    If objRetorno("Qt_Venda19") IsNot DBNull.Value Then
                        .QtVenda19 = objRetorno("Qt_Venda19")
                    Else
                        .QtVenda19 = Nothing
                    End If


                    If objRetorno("Qt_Venda2") IsNot DBNull.Value Then
                        .QtVenda2 = objRetorno("Qt_Venda2")
                    Else
                        .QtVenda2 = Nothing
                    End If


                    If objRetorno("Qt_Venda20") IsNot DBNull.Value Then
                        .QtVenda20 = objRetorno("Qt_Venda20")
                    Else
                        .QtVenda20 = Nothing
                    End If


                    If objRetorno("Qt_Venda3") IsNot DBNull.Value Then
                        .QtVenda3 = objRetorno("Qt_Venda3")
                    Else
                        .QtVenda3 = Nothing
                    End If


                    If objRetorno("Qt_Venda4") IsNot DBNull.Value Then
                        .QtVenda4 = objRetorno("Qt_Venda4")
                    Else
                        .QtVenda4 = Nothing
                    End If


                    If objRetorno("Qt_Venda5") IsNot DBNull.Value Then
                        .QtVenda5 = objRetorno("Qt_Venda5")
                    Else
                        .QtVenda5 = Nothing
                    End If


                    If objRetorno("Qt_Venda6") IsNot DBNull.Value Then
                        .QtVenda6 = objRetorno("Qt_Venda6")
                    Else
                        .QtVenda6 = Nothing
                    End If


                    If objRetorno("Qt_Venda7") IsNot DBNull.Value Then
                        .QtVenda7 = objRetorno("Qt_Venda7")
                    Else
                        .QtVenda7 = Nothing
                    End If


                    If objRetorno("Qt_Venda8") IsNot DBNull.Value Then
                        .QtVenda8 = objRetorno("Qt_Venda8")
                    Else
                        .QtVenda8 = Nothing
                    End If


                    If objRetorno("Qt_Venda9") IsNot DBNull.Value Then
                        .QtVenda9 = objRetorno("Qt_Venda9")
                    Else
                        .QtVenda9 = Nothing
                    End If


                    ' Qt_VendaDia is likewise taken as stored and not summed from Qt_Venda1 to
                    ' Qt_Venda20.
                    If objRetorno("Qt_VendaDia") IsNot DBNull.Value Then
                        .QtVendaDia = objRetorno("Qt_VendaDia")
                    Else
                        .QtVendaDia = Nothing
                    End If


                    ' QtVolumeDisp is read as stored. It is not formed here from opening stock
                    ' plus the received volumes.
                    If objRetorno("Qt_VolumeDisp") IsNot DBNull.Value Then
                        .QtVolumeDisp = objRetorno("Qt_VolumeDisp")
                    Else
                        .QtVolumeDisp = Nothing
                    End If


                    ' This is the received volume for invoice slot 1. The six volume slots line up
                    ' with the six invoice dates and numbers.
                    If objRetorno("Qt_VolumeRec1") IsNot DBNull.Value Then
                        .QtVolumeRec1 = objRetorno("Qt_VolumeRec1")
                    Else
                        .QtVolumeRec1 = Nothing
                    End If


                    If objRetorno("Qt_VolumeRec2") IsNot DBNull.Value Then
                        .QtVolumeRec2 = objRetorno("Qt_VolumeRec2")
                    Else
                        .QtVolumeRec2 = Nothing
                    End If


                    If objRetorno("Qt_VolumeRec3") IsNot DBNull.Value Then
                        .QtVolumeRec3 = objRetorno("Qt_VolumeRec3")
                    Else
                        .QtVolumeRec3 = Nothing
                    End If


                    If objRetorno("Qt_VolumeRec4") IsNot DBNull.Value Then
                        .QtVolumeRec4 = objRetorno("Qt_VolumeRec4")
                    Else
                        .QtVolumeRec4 = Nothing
                    End If


                    If objRetorno("Qt_VolumeRec5") IsNot DBNull.Value Then
                        .QtVolumeRec5 = objRetorno("Qt_VolumeRec5")
                    Else
                        .QtVolumeRec5 = Nothing
                    End If


                    If objRetorno("Qt_VolumeRec6") IsNot DBNull.Value Then
                        .QtVolumeRec6 = objRetorno("Qt_VolumeRec6")
                    Else
                        .QtVolumeRec6 = Nothing
                    End If

                    ' The month-to-date value is read from this row. It is not accumulated over
                    ' earlier dates here, so each page carries whatever was stored for it.
                    If objRetorno("Vl_VendasAcuMes") IsNot DBNull.Value Then
                        .VlVendasAcuMes = objRetorno("Vl_VendasAcuMes")
                    Else
                        .VlVendasAcuMes = Nothing
                    End If


                    ' Vl_VendasDia is the day's value as stored. With a numeric property, a null
                    ' becomes 0.
                    If objRetorno("Vl_VendasDia") IsNot DBNull.Value Then
                        .VlVendasDia = objRetorno("Vl_VendasDia")
                    Else
                        .VlVendasDia = Nothing
                    End If


                    ' The object's NmProduto is the product name stored in the row, not the
                    ' NmProduto argument passed to Consultar.
                    If objRetorno("Nm_Produto") IsNot DBNull.Value Then
                        .NmProduto = objRetorno("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If

                    ' The checksum is only copied, not compared with the other fields. A null
                    ' becomes 0.
                    If objRetorno("No_CheckSum") IsNot DBNull.Value Then
                        ' If NoCheckSum is numeric, the 0 fallback is the value Nothing would also
                        ' give. A stored checksum of 0 and a null one therefore look the same on
                        ' the object.
                        .NoCheckSum = objRetorno("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ' The object is added only after every field is set. If reading a row fails, the
                ' exception propagates and no list is returned at all.
                objListaLmcBO.Add(vLmcBO)

            End While

        Catch ex As Exception
            ' Every failure, including a refused permission, reaches the caller. The partly built
            ' list is discarded.
            Throw ex

        Finally
            ' Runs on every exit path, so the connection opened above is closed even after a
            ' refusal or a failed read.
            BDados.FecharConexao()
            ' The reader is closed only if _consultar returned one. It is still Nothing when the
            ' permission check failed.
            If objRetorno IsNot Nothing Then objRetorno.Close()

        End Try

        ' Reached only when no exception occurred. The list holds one object per row, in the order
        ' the reader returned them.
        Return objListaLmcBO

    End Function

#End Region

End Class
