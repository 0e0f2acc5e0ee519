' Looks up one Lmc record by user code, product code and date, and copies its columns into a new
' LmcBO. Obter first rejects a call in which all three keys are empty. It then gets an ILmcDAL
' from FabricaDeDados, opens the BDados connection, checks the "Consultar" permission and asks the
' DAL for a DbDataReader. Only the first row is mapped: a DBNull column becomes String.Empty for
' text properties and Nothing for every other type. Once the Try block is entered, the connection
' and reader are closed on every exit path, and Nothing is returned when the reader yields no row.
Imports System.Data.Common

Partial Public Class LmcBP

#Region " Métodos "

    ''' <summary>
    ''' Returns a populated LmcBO for the first matching row, or Nothing when the query returns no
    ''' row. The three keys are declared ByRef but this method never assigns them; it only tests
    ''' them and forwards them to the DAL. Exceptions from validation, the permission check, the
    ''' query or any column conversion reach the caller; none is swallowed.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtLmc As DateTime) As LmcBO

        ' The call is refused only when all three keys are empty together. For a DateTime,
        ' comparing with Nothing means comparing with DateTime.MinValue. Example: (0, 0, MinValue)
        ' throws here, while (0, 7, MinValue) passes and the zero and MinValue are still handed to
        ' the DAL. The non-short-circuit And evaluates all three comparisons, which is harmless
        ' because none has side effects.
        If CdPessoaUsuaria = 0 And CdProduto = 0 And DtLmc = Nothing Then
            ' This check runs before the Try block, so a rejected call never opens the connection
            ' and never reaches the Finally that closes it.
            Throw New Exception("Erro na consulta da Lmc, não foi informado o código para pesquisa")
        End If

        ' The data-access object comes from the factory rather than being created here, so this
        ' method depends only on the ILmcDAL contract. If the factory call throws, it does so
        ' before the Try, so no connection has been opened yet.
        Dim objLmcDataAccess As ILmcDAL = FabricaDeDados.FabricarLmcDAL
        ' The reader starts as Nothing so the Finally block can tell whether _obter ever returned
        ' one. If the permission check or the query throws first, only the connection is closed.
        Dim dr As DbDataReader = Nothing
        Dim objLmcBO As LmcBO = Nothing

        Try

            ' The connection is opened inside the Try so that the Finally block closes it even
            ' when the permission check or the query fails right after it is opened.
            BDados.AbrirConexao()

            ' The permission check runs after the connection is open and before any data is read.
            ' A denial throws ErroGenericoException, which passes through the Catch unchanged in
            ' type, and the caller sees no partial result.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The DAL runs the query on the shared BDados instance with the three keys as given.
            ' The reader it returns is used only in this method and is closed in the Finally
            ' block.
            dr = objLmcDataAccess._obter(BDados, CdPessoaUsuaria, CdProduto, DtLmc)

            ' A single Read means only the first row is mapped; any further rows the query returns
            ' are ignored. When Read is False, control skips to the final Return Nothing.
            If dr.Read Then

                ' The new business object receives the same BDados instance that was used for the
                ' query.
                objLmcBO = New LmcBO(BDados)

                With objLmcBO
                    ' The keys are taken from the row, not from the arguments, so a caller that
                    ' passed 0 for one key gets back the stored value. Every line in this block
                    ' follows the same rule: a DBNull column leaves the property as Nothing,
                    ' otherwise CType converts the boxed value at run time, and a value that does
                    ' not fit the target type raises an exception that aborts the whole mapping.
                    If dr("Cd_PessoaUsuaria") IsNot System.DBNull.Value Then .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = Nothing
                    If dr("Cd_Produto") IsNot System.DBNull.Value Then .CdProduto = CType(dr("Cd_Produto"), Integer) Else .CdProduto = Nothing
                    ' Text columns map DBNull to String.Empty, never to Nothing. Code reading
                    ' these properties can therefore call string members without a null check, but
                    ' it cannot tell an empty stored value from a missing one.
                    If dr("Ds_Observacao1") IsNot System.DBNull.Value Then .DsObservacao1 = CType(dr("Ds_Observacao1"), String) Else .DsObservacao1 = String.Empty
                    If dr("Ds_Observacao2") IsNot System.DBNull.Value Then .DsObservacao2 = CType(dr("Ds_Observacao2"), String) Else .DsObservacao2 = String.Empty
                    If dr("Ds_Observacao3") IsNot System.DBNull.Value Then .DsObservacao3 = CType(dr("Ds_Observacao3"), String) Else .DsObservacao3 = String.Empty
                    If dr("Ds_Observacao4") IsNot System.DBNull.Value Then .DsObservacao4 = CType(dr("Ds_Observacao4"), String) Else .DsObservacao4 = String.Empty
                    If dr("Ds_Observacao5") IsNot System.DBNull.Value Then .DsObservacao5 = CType(dr("Ds_Observacao5"), String) Else .DsObservacao5 = String.Empty
                    If dr("Ds_Precos") IsNot System.DBNull.Value Then .DsPrecos = CType(dr("Ds_Precos"), String) Else .DsPrecos = String.Empty
                    ' For a DateTime property, assigning Nothing yields DateTime.MinValue. A null
                    ' Dt_Lmc therefore reads back the same as the empty date that the validation
                    ' above treats as absent.
                    If dr("Dt_Lmc") IsNot System.DBNull.Value Then .DtLmc = CType(dr("Dt_Lmc"), DateTime) Else .DtLmc = Nothing
                    ' The six invoice dates Dt_NF1 to Dt_NF6 are independent columns. Any of them
                    ' can be null without affecting the others, and a null one ends up as Nothing.
                    If dr("Dt_NF1") IsNot System.DBNull.Value Then .DtNF1 = CType(dr("Dt_NF1"), DateTime) Else .DtNF1 = Nothing
                    If dr("Dt_NF2") IsNot System.DBNull.Value Then .DtNF2 = CType(dr("Dt_NF2"), DateTime) Else .DtNF2 = Nothing
                    If dr("Dt_NF3") IsNot System.DBNull.Value Then .DtNF3 = CType(dr("Dt_NF3"), DateTime) Else .DtNF3 = Nothing
                    If dr("Dt_NF4") IsNot System.DBNull.Value Then .DtNF4 = CType(dr("Dt_NF4"), DateTime) Else .DtNF4 = Nothing
                    If dr("Dt_NF5") IsNot System.DBNull.Value Then .DtNF5 = CType(dr("Dt_NF5"), DateTime) Else .DtNF5 = Nothing
                    If dr("Dt_NF6") IsNot System.DBNull.Value Then .DtNF6 = CType(dr("Dt_NF6"), DateTime) Else .DtNF6 = Nothing
                    ' CType to Boolean accepts a boxed bit or Boolean value. If the property is a
                    ' plain Boolean, assigning Nothing stores False, so a null flag cannot be
                    ' distinguished from an explicit False there.
                    If dr("Ic_Sincronizado") IsNot System.DBNull.Value Then .IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean) Else .IcSincronizado = Nothing
                    ' Opening tank labels 1 to 6 are text, so nulls become String.Empty. The
                    ' closing labels further down follow the same rule.
                    If dr("Nm_EstAbeTanq1") IsNot System.DBNull.Value Then .NmEstAbeTanq1 = CType(dr("Nm_EstAbeTanq1"), String) Else .NmEstAbeTanq1 = String.Empty
                    If dr("Nm_EstAbeTanq2") IsNot System.DBNull.Value Then .NmEstAbeTanq2 = CType(dr("Nm_EstAbeTanq2"), String) Else .NmEstAbeTanq2 = String.Empty
                    If dr("Nm_EstAbeTanq3") IsNot System.DBNull.Value Then .NmEstAbeTanq3 = CType(dr("Nm_EstAbeTanq3"), String) Else .NmEstAbeTanq3 = String.Empty
                    If dr("Nm_EstAbeTanq4") IsNot System.DBNull.Value Then .NmEstAbeTanq4 = CType(dr("Nm_EstAbeTanq4"), String) Else .NmEstAbeTanq4 = String.Empty
                    If dr("Nm_EstAbeTanq5") IsNot System.DBNull.Value Then .NmEstAbeTanq5 = CType(dr("Nm_EstAbeTanq5"), String) Else .NmEstAbeTanq5 = String.Empty
                    If dr("Nm_EstAbeTanq6") IsNot System.DBNull.Value Then .NmEstAbeTanq6 = CType(dr("Nm_EstAbeTanq6"), String) Else .NmEstAbeTanq6 = String.Empty
                    If dr("Nm_EstFecTanq1") IsNot System.DBNull.Value Then .NmEstFecTanq1 = CType(dr("Nm_EstFecTanq1"), String) Else .NmEstFecTanq1 = String.Empty
                    If dr("Nm_EstFecTanq2") IsNot System.DBNull.Value Then .NmEstFecTanq2 = CType(dr("Nm_EstFecTanq2"), String) Else .NmEstFecTanq2 = String.Empty
                    If dr("Nm_EstFecTanq3") IsNot System.DBNull.Value Then .NmEstFecTanq3 = CType(dr("Nm_EstFecTanq3"), String) Else .NmEstFecTanq3 = String.Empty
                    If dr("Nm_EstFecTanq4") IsNot System.DBNull.Value Then .NmEstFecTanq4 = CType(dr("Nm_EstFecTanq4"), String) Else .NmEstFecTanq4 = String.Empty
                    If dr("Nm_EstFecTanq5") IsNot System.DBNull.Value Then .NmEstFecTanq5 = CType(dr("Nm_EstFecTanq5"), String) Else .NmEstFecTanq5 = String.Empty
                    If dr("Nm_EstFecTanq6") IsNot System.DBNull.Value Then .NmEstFecTanq6 = CType(dr("Nm_EstFecTanq6"), String) Else .NmEstFecTanq6 = String.Empty
                    ' The twenty nozzle numbers are read into Byte properties. CType on the boxed
                    ' value converts any numeric column type, but a stored value outside 0 to 255
                    ' (for example 300) throws OverflowException, and the record is not returned.
                    ' The columns are listed in text order (1, 10, 11, …, 19, 2, 20, 3, …). This
                    ' is harmless because each value is fetched by column name, not by position.
                    If dr("No_Bico1") IsNot System.DBNull.Value Then .NoBico1 = CType(dr("No_Bico1"), Byte) Else .NoBico1 = Nothing
                    If dr("No_Bico10") IsNot System.DBNull.Value Then .NoBico10 = CType(dr("No_Bico10"), Byte) Else .NoBico10 = Nothing
                    If dr("No_Bico11") IsNot System.DBNull.Value Then .NoBico11 = CType(dr("No_Bico11"), Byte) Else .NoBico11 = Nothing
                    If dr("No_Bico12") IsNot System.DBNull.Value Then .NoBico12 = CType(dr("No_Bico12"), Byte) Else .NoBico12 = Nothing
                    If dr("No_Bico13") IsNot System.DBNull.Value Then .NoBico13 = CType(dr("No_Bico13"), Byte) Else .NoBico13 = Nothing
                    If dr("No_Bico14") IsNot System.DBNull.Value Then .NoBico14 = CType(dr("No_Bico14"), Byte) Else .NoBico14 = Nothing
                    If dr("No_Bico15") IsNot System.DBNull.Value Then .NoBico15 = CType(dr("No_Bico15"), Byte) Else .NoBico15 = Nothing
                    If dr("No_Bico16") IsNot System.DBNull.Value Then .NoBico16 = CType(dr("No_Bico16"), Byte) Else .NoBico16 = Nothing
                    If dr("No_Bico17") IsNot System.DBNull.Value Then .NoBico17 = CType(dr("No_Bico17"), Byte) Else .NoBico17 = Nothing
                    If dr("No_Bico18") IsNot System.DBNull.Value Then .NoBico18 = CType(dr("No_Bico18"), Byte) Else .NoBico18 = Nothing
                    If dr("No_Bico19") IsNot System.DBNull.Value Then .NoBico19 = CType(dr("No_Bico19"), Byte) Else .NoBico19 = Nothing
                    If dr("No_Bico2") IsNot System.DBNull.Value Then .NoBico2 = CType(dr("No_Bico2"), Byte) Else .NoBico2 = Nothing
                    If dr("No_Bico20") IsNot System.DBNull.Value Then .NoBico20 = CType(dr("No_Bico20"), Byte) Else .NoBico20 = Nothing
                    If dr("No_Bico3") IsNot System.DBNull.Value Then .NoBico3 = CType(dr("No_Bico3"), Byte) Else .NoBico3 = Nothing
                    If dr("No_Bico4") IsNot System.DBNull.Value Then .NoBico4 = CType(dr("No_Bico4"), Byte) Else .NoBico4 = Nothing
                    If dr("No_Bico5") IsNot System.DBNull.Value Then .NoBico5 = CType(dr("No_Bico5"), Byte) Else .NoBico5 = Nothing
                    If dr("No_Bico6") IsNot System.DBNull.Value Then .NoBico6 = CType(dr("No_Bico6"), Byte) Else .NoBico6 = Nothing
                    If dr("No_Bico7") IsNot System.DBNull.Value Then .NoBico7 = CType(dr("No_Bico7"), Byte) Else .NoBico7 = Nothing
                    If dr("No_Bico8") IsNot System.DBNull.Value Then .NoBico8 = CType(dr("No_Bico8"), Byte) Else .NoBico8 = Nothing
                    If dr("No_Bico9") IsNot System.DBNull.Value Then .NoBico9 = CType(dr("No_Bico9"), Byte) Else .NoBico9 = Nothing
                    ' The twenty opening readings are converted to Double whatever numeric type
                    ' the column holds. A stored 1234.5 arrives as 1234.5, and a null leaves the
                    ' property as Nothing, which is 0 for a plain Double.
                    If dr("No_EncAbe1") IsNot System.DBNull.Value Then .NoEncAbe1 = CType(dr("No_EncAbe1"), Double) Else .NoEncAbe1 = Nothing
                    If dr("No_EncAbe10") IsNot System.DBNull.Value Then .NoEncAbe10 = CType(dr("No_EncAbe10"), Double) Else .NoEncAbe10 = Nothing
                    If dr("No_EncAbe11") IsNot System.DBNull.Value Then .NoEncAbe11 = CType(dr("No_EncAbe11"), Double) Else .NoEncAbe11 = Nothing
                    If dr("No_EncAbe12") IsNot System.DBNull.Value Then .NoEncAbe12 = CType(dr("No_EncAbe12"), Double) Else .NoEncAbe12 = Nothing
                    If dr("No_EncAbe13") IsNot System.DBNull.Value Then .NoEncAbe13 = CType(dr("No_EncAbe13"), Double) Else .NoEncAbe13 = Nothing
                    If dr("No_EncAbe14") IsNot System.DBNull.Value Then .NoEncAbe14 = CType(dr("No_EncAbe14"), Double) Else .NoEncAbe14 = Nothing
                    If dr("No_EncAbe15") IsNot System.DBNull.Value Then .NoEncAbe15 = CType(dr("No_EncAbe15"), Double) Else .NoEncAbe15 = Nothing
                    If dr("No_EncAbe16") IsNot System.DBNull.Value Then .NoEncAbe16 = CType(dr("No_EncAbe16"), Double) Else .NoEncAbe16 = Nothing
                    If dr("No_EncAbe17") IsNot System.DBNull.Value Then .NoEncAbe17 = CType(dr("No_EncAbe17"), Double) Else .NoEncAbe17 = Nothing
                    If dr("No_EncAbe18") IsNot System.DBNull.Value Then .NoEncAbe18 = CType(dr("No_EncAbe18"), Double) Else .NoEncAbe18 = Nothing
                    If dr("No_EncAbe19") IsNot System.DBNull.Value Then .NoEncAbe19 = CType(dr("No_EncAbe19"), Double) Else .NoEncAbe19 = Nothing
                    If dr("No_EncAbe2") IsNot System.DBNull.Value Then .NoEncAbe2 = CType(dr("No_EncAbe2"), Double) Else .NoEncAbe2 = Nothing
                    If dr("No_EncAbe20") IsNot System.DBNull.Value Then .NoEncAbe20 = CType(dr("No_EncAbe20"), Double) Else .NoEncAbe20 = Nothing
                    If dr("No_EncAbe3") IsNot System.DBNull.Value Then .NoEncAbe3 = CType(dr("No_EncAbe3"), Double) Else .NoEncAbe3 = Nothing
                    If dr("No_EncAbe4") IsNot System.DBNull.Value Then .NoEncAbe4 = CType(dr("No_EncAbe4"), Double) Else .NoEncAbe4 = Nothing
                    If dr("No_EncAbe5") IsNot System.DBNull.Value Then .NoEncAbe5 = CType(dr("No_EncAbe5"), Double) Else .NoEncAbe5 = Nothing
                    If dr("No_EncAbe6") IsNot System.DBNull.Value Then .NoEncAbe6 = CType(dr("No_EncAbe6"), Double) Else .NoEncAbe6 = Nothing
                    If dr("No_EncAbe7") IsNot System.DBNull.Value Then .NoEncAbe7 = CType(dr("No_EncAbe7"), Double) Else .NoEncAbe7 = Nothing
                    If dr("No_EncAbe8") IsNot System.DBNull.Value Then .NoEncAbe8 = CType(dr("No_EncAbe8"), Double) Else .NoEncAbe8 = Nothing
                    If dr("No_EncAbe9") IsNot System.DBNull.Value Then .NoEncAbe9 = CType(dr("No_EncAbe9"), Double) Else .NoEncAbe9 = Nothing
                    ' The closing readings 1 to 20 follow the same Double conversion and null rule
                    ' as the opening readings. This block only copies values; it computes no
                    ' difference between opening and closing readings.
                    If dr("No_EncFec1") IsNot System.DBNull.Value Then .NoEncFec1 = CType(dr("No_EncFec1"), Double) Else .NoEncFec1 = Nothing
                    If dr("No_EncFec10") IsNot System.DBNull.Value Then .NoEncFec10 = CType(dr("No_EncFec10"), Double) Else .NoEncFec10 = Nothing
                    If dr("No_EncFec11") IsNot System.DBNull.Value Then .NoEncFec11 = CType(dr("No_EncFec11"), Double) Else .NoEncFec11 = Nothing
                    If dr("No_EncFec12") IsNot System.DBNull.Value Then .NoEncFec12 = CType(dr("No_EncFec12"), Double) Else .NoEncFec12 = Nothing
                    If dr("No_EncFec13") IsNot System.DBNull.Value Then .NoEncFec13 = CType(dr("No_EncFec13"), Double) Else .NoEncFec13 = Nothing
                    If dr("No_EncFec14") IsNot System.DBNull.Value Then .NoEncFec14 = CType(dr("No_EncFec14"), Double) Else .NoEncFec14 = Nothing
                    If dr("No_EncFec15") IsNot System.DBNull.Value Then .NoEncFec15 = CType(dr("No_EncFec15"), Double) Else .NoEncFec15 = Nothing
                    If dr("No_EncFec16") IsNot System.DBNull.Value Then .NoEncFec16 = CType(dr("No_EncFec16"), Double) Else .NoEncFec16 = Nothing
                    If dr("No_EncFec17") IsNot System.DBNull.Value Then .NoEncFec17 = CType(dr("No_EncFec17"), Double) Else .NoEncFec17 = Nothing
                    If dr("No_EncFec18") IsNot System.DBNull.Value Then .NoEncFec18 = CType(dr("No_EncFec18"), Double) Else .NoEncFec18 = Nothing
                    If dr("No_EncFec19") IsNot System.DBNull.Value Then .NoEncFec19 = CType(dr("No_EncFec19"), Double) Else .NoEncFec19 = Nothing
                    If dr("No_EncFec2") IsNot System.DBNull.Value Then .NoEncFec2 = CType(dr("No_EncFec2"), Double) Else .NoEncFec2 = Nothing
                    If dr("No_EncFec20") IsNot System.DBNull.Value Then .NoEncFec20 = CType(dr("No_EncFec20"), Double) Else .NoEncFec20 = Nothing
                    If dr("No_EncFec3") IsNot System.DBNull.Value Then .NoEncFec3 = CType(dr("No_EncFec3"), Double) Else .NoEncFec3 = Nothing
                    If dr("No_EncFec4") IsNot System.DBNull.Value Then .NoEncFec4 = CType(dr("No_EncFec4"), Double) Else .NoEncFec4 = Nothing
                    If dr("No_EncFec5") IsNot System.DBNull.Value Then .NoEncFec5 = CType(dr("No_EncFec5"), Double) Else .NoEncFec5 = Nothing
                    If dr("No_EncFec6") IsNot System.DBNull.Value Then .NoEncFec6 = CType(dr("No_EncFec6"), Double) Else .NoEncFec6 = Nothing
                    If dr("No_EncFec7") IsNot System.DBNull.Value Then .NoEncFec7 = CType(dr("No_EncFec7"), Double) Else .NoEncFec7 = Nothing
                    If dr("No_EncFec8") IsNot System.DBNull.Value Then .NoEncFec8 = CType(dr("No_EncFec8"), Double) Else .NoEncFec8 = Nothing
                    If dr("No_EncFec9") IsNot System.DBNull.Value Then .NoEncFec9 = CType(dr("No_EncFec9"), Double) Else .NoEncFec9 = Nothing
                    ' The six invoice numbers go into Integer properties. If the column holds a
                    ' fractional type, CType rounds half to even, so 2.5 becomes 2 and 3.5 becomes
                    ' 4. A value beyond the Integer range throws OverflowException.
                    If dr("No_NF1") IsNot System.DBNull.Value Then .NoNF1 = CType(dr("No_NF1"), Integer) Else .NoNF1 = Nothing
                    If dr("No_NF2") IsNot System.DBNull.Value Then .NoNF2 = CType(dr("No_NF2"), Integer) Else .NoNF2 = Nothing
                    If dr("No_NF3") IsNot System.DBNull.Value Then .NoNF3 = CType(dr("No_NF3"), Integer) Else .NoNF3 = Nothing
                    If dr("No_NF4") IsNot System.DBNull.Value Then .NoNF4 = CType(dr("No_NF4"), Integer) Else .NoNF4 = Nothing
                    If dr("No_NF5") IsNot System.DBNull.Value Then .NoNF5 = CType(dr("No_NF5"), Integer) Else .NoNF5 = Nothing
                    If dr("No_NF6") IsNot System.DBNull.Value Then .NoNF6 = CType(dr("No_NF6"), Integer) Else .NoNF6 = Nothing
                    ' The page number is read like the other Integer fields. A null leaves it as
                    ' Nothing, which is 0 for a plain Integer.
                    If dr("No_Pagina") IsNot System.DBNull.Value Then .NoPagina = CType(dr("No_Pagina"), Integer) Else .NoPagina = Nothing
                    ' The six unloading-tank numbers use Byte like the nozzle numbers, so the same
                    ' 0 to 255 range limit applies.
                    If dr("No_TanqDes1") IsNot System.DBNull.Value Then .NoTanqDes1 = CType(dr("No_TanqDes1"), Byte) Else .NoTanqDes1 = Nothing
                    If dr("No_TanqDes2") IsNot System.DBNull.Value Then .NoTanqDes2 = CType(dr("No_TanqDes2"), Byte) Else .NoTanqDes2 = Nothing
                    If dr("No_TanqDes3") IsNot System.DBNull.Value Then .NoTanqDes3 = CType(dr("No_TanqDes3"), Byte) Else .NoTanqDes3 = Nothing
                    If dr("No_TanqDes4") IsNot System.DBNull.Value Then .NoTanqDes4 = CType(dr("No_TanqDes4"), Byte) Else .NoTanqDes4 = Nothing
                    If dr("No_TanqDes5") IsNot System.DBNull.Value Then .NoTanqDes5 = CType(dr("No_TanqDes5"), Byte) Else .NoTanqDes5 = Nothing
                    If dr("No_TanqDes6") IsNot System.DBNull.Value Then .NoTanqDes6 = CType(dr("No_TanqDes6"), Byte) Else .NoTanqDes6 = Nothing
                    ' The twenty tank identifiers are stored as text, not numbers. A null becomes
                    ' String.Empty, and a numeric column value would be converted to its string
                    ' form by CType.
                    If dr("No_Tanque1") IsNot System.DBNull.Value Then .NoTanque1 = CType(dr("No_Tanque1"), String) Else .NoTanque1 = String.Empty
                    If dr("No_Tanque10") IsNot System.DBNull.Value Then .NoTanque10 = CType(dr("No_Tanque10"), String) Else .NoTanque10 = String.Empty
                    If dr("No_Tanque11") IsNot System.DBNull.Value Then .NoTanque11 = CType(dr("No_Tanque11"), String) Else .NoTanque11 = String.Empty
                    If dr("No_Tanque12") IsNot System.DBNull.Value Then .NoTanque12 = CType(dr("No_Tanque12"), String) Else .NoTanque12 = String.Empty
                    If dr("No_Tanque13") IsNot System.DBNull.Value Then .NoTanque13 = CType(dr("No_Tanque13"), String) Else .NoTanque13 = String.Empty
                    If dr("No_Tanque14") IsNot System.DBNull.Value Then .NoTanque14 = CType(dr("No_Tanque14"), String) Else .NoTanque14 = String.Empty
                    If dr("No_Tanque15") IsNot System.DBNull.Value Then .NoTanque15 = CType(dr("No_Tanque15"), String) Else .NoTanque15 = String.Empty
                    If dr("No_Tanque16") IsNot System.DBNull.Value Then .NoTanque16 = CType(dr("No_Tanque16"), String) Else .NoTanque16 = String.Empty
                    If dr("No_Tanque17") IsNot System.DBNull.Value Then .NoTanque17 = CType(dr("No_Tanque17"), String) Else .NoTanque17 = String.Empty
                    If dr("No_Tanque18") IsNot System.DBNull.Value Then .NoTanque18 = CType(dr("No_Tanque18"), String) Else .NoTanque18 = String.Empty
                    If dr("No_Tanque19") IsNot System.DBNull.Value Then .NoTanque19 = CType(dr("No_Tanque19"), String) Else .NoTanque19 = String.Empty
                    If dr("No_Tanque2") IsNot System.DBNull.Value Then .NoTanque2 = CType(dr("No_Tanque2"), String) Else .NoTanque2 = String.Empty
                    If dr("No_Tanque20") IsNot System.DBNull.Value Then .NoTanque20 = CType(dr("No_Tanque20"), String) Else .NoTanque20 = String.Empty
                    If dr("No_Tanque3") IsNot System.DBNull.Value Then .NoTanque3 = CType(dr("No_Tanque3"), String) Else .NoTanque3 = String.Empty
                    If dr("No_Tanque4") IsNot System.DBNull.Value Then .NoTanque4 = CType(dr("No_Tanque4"), String) Else .NoTanque4 = String.Empty
                    If dr("No_Tanque5") IsNot System.DBNull.Value Then .NoTanque5 = CType(dr("No_Tanque5"), String) Else .NoTanque5 = String.Empty
                    If dr("No_Tanque6") IsNot System.DBNull.Value Then .NoTanque6 = CType(dr("No_Tanque6"), String) Else .NoTanque6 = String.Empty
                    If dr("No_Tanque7") IsNot System.DBNull.Value Then .NoTanque7 = CType(dr("No_Tanque7"), String) Else .NoTanque7 = String.Empty
                    If dr("No_Tanque8") IsNot System.DBNull.Value Then .NoTanque8 = CType(dr("No_Tanque8"), String) Else .NoTanque8 = String.Empty
                    If dr("No_Tanque9") IsNot System.DBNull.Value Then .NoTanque9 = CType(dr("No_Tanque9"), String) Else .NoTanque9 = String.Empty
                    ' The twenty quantities 1 to 20 are converted to Double. Their suffixes line
                    ' up with the nozzle, reading and sales columns of the same number, but this
                    ' method does not cross-check them.
                    If dr("Qt_Afericoes1") IsNot System.DBNull.Value Then .QtAfericoes1 = CType(dr("Qt_Afericoes1"), Double) Else .QtAfericoes1 = Nothing
                    If dr("Qt_Afericoes10") IsNot System.DBNull.Value Then .QtAfericoes10 = CType(dr("Qt_Afericoes10"), Double) Else .QtAfericoes10 = Nothing
                    If dr("Qt_Afericoes11") IsNot System.DBNull.Value Then .QtAfericoes11 = CType(dr("Qt_Afericoes11"), Double) Else .QtAfericoes11 = Nothing
                    If dr("Qt_Afericoes12") IsNot System.DBNull.Value Then .QtAfericoes12 = CType(dr("Qt_Afericoes12"), Double) Else .QtAfericoes12 = Nothing
                    If dr("Qt_Afericoes13") IsNot System.DBNull.Value Then .QtAfericoes13 = CType(dr("Qt_Afericoes13"), Double) Else .QtAfericoes13 = Nothing
                    If dr("Qt_Afericoes14") IsNot System.DBNull.Value Then .QtAfericoes14 = CType(dr("Qt_Afericoes14"), Double) Else .QtAfericoes14 = Nothing
                    If dr("Qt_Afericoes15") IsNot System.DBNull.Value Then .QtAfericoes15 = CType(dr("Qt_Afericoes15"), Double) Else .QtAfericoes15 = Nothing
                    If dr("Qt_Afericoes16") IsNot System.DBNull.Value Then .QtAfericoes16 = CType(dr("Qt_Afericoes16"), Double) Else .QtAfericoes16 = Nothing
                    If dr("Qt_Afericoes17") IsNot System.DBNull.Value Then .QtAfericoes17 = CType(dr("Qt_Afericoes17"), Double) Else .QtAfericoes17 = Nothing
                    If dr("Qt_Afericoes18") IsNot System.DBNull.Value Then .QtAfericoes18 = CType(dr("Qt_Afericoes18"), Double) Else .QtAfericoes18 = Nothing
                    If dr("Qt_Afericoes19") IsNot System.DBNull.Value Then .QtAfericoes19 = CType(dr("Qt_Afericoes19"), Double) Else .QtAfericoes19 = Nothing
                    If dr("Qt_Afericoes2") IsNot System.DBNull.Value Then .QtAfericoes2 = CType(dr("Qt_Afericoes2"), Double) Else .QtAfericoes2 = Nothing
                    If dr("Qt_Afericoes20") IsNot System.DBNull.Value Then .QtAfericoes20 = CType(dr("Qt_Afericoes20"), Double) Else .QtAfericoes20 = Nothing
                    If dr("Qt_Afericoes3") IsNot System.DBNull.Value Then .QtAfericoes3 = CType(dr("Qt_Afericoes3"), Double) Else .QtAfericoes3 = Nothing
                    If dr("Qt_Afericoes4") IsNot System.DBNull.Value Then .QtAfericoes4 = CType(dr("Qt_Afericoes4"), Double) Else .QtAfericoes4 = Nothing
                    If dr("Qt_Afericoes5") IsNot System.DBNull.Value Then .QtAfericoes5 = CType(dr("Qt_Afericoes5"), Double) Else .QtAfericoes5 = Nothing
                    If dr("Qt_Afericoes6") IsNot System.DBNull.Value Then .QtAfericoes6 = CType(dr("Qt_Afericoes6"), Double) Else .QtAfericoes6 = Nothing
                    If dr("Qt_Afericoes7") IsNot System.DBNull.Value Then .QtAfericoes7 = CType(dr("Qt_Afericoes7"), Double) Else .QtAfericoes7 = Nothing
                    If dr("Qt_Afericoes8") IsNot System.DBNull.Value Then .QtAfericoes8 = CType(dr("Qt_Afericoes8"), Double) Else .QtAfericoes8 = Nothing
                    If dr("Qt_Afericoes9") IsNot System.DBNull.Value Then .QtAfericoes9 = CType(dr("Qt_Afericoes9"), Double) Else .QtAfericoes9 = Nothing
                    ' The opening stock quantities per tank 1 to 6 pair with the Nm_EstAbeTanq
                    ' labels above by suffix, and both are copied independently.
                    If dr("Qt_EstAbeTanq1") IsNot System.DBNull.Value Then .QtEstAbeTanq1 = CType(dr("Qt_EstAbeTanq1"), Double) Else .QtEstAbeTanq1 = Nothing
                    If dr("Qt_EstAbeTanq2") IsNot System.DBNull.Value Then .QtEstAbeTanq2 = CType(dr("Qt_EstAbeTanq2"), Double) Else .QtEstAbeTanq2 = Nothing
                    If dr("Qt_EstAbeTanq3") IsNot System.DBNull.Value Then .QtEstAbeTanq3 = CType(dr("Qt_EstAbeTanq3"), Double) Else .QtEstAbeTanq3 = Nothing
                    If dr("Qt_EstAbeTanq4") IsNot System.DBNull.Value Then .QtEstAbeTanq4 = CType(dr("Qt_EstAbeTanq4"), Double) Else .QtEstAbeTanq4 = Nothing
                    If dr("Qt_EstAbeTanq5") IsNot System.DBNull.Value Then .QtEstAbeTanq5 = CType(dr("Qt_EstAbeTanq5"), Double) Else .QtEstAbeTanq5 = Nothing
                    If dr("Qt_EstAbeTanq6") IsNot System.DBNull.Value Then .QtEstAbeTanq6 = CType(dr("Qt_EstAbeTanq6"), Double) Else .QtEstAbeTanq6 = Nothing
                    ' The closing stock quantities per tank 1 to 6 pair with the Nm_EstFecTanq
                    ' labels by suffix. They are copied exactly as stored.
                    If dr("Qt_EstFecTanq1") IsNot System.DBNull.Value Then .QtEstFecTanq1 = CType(dr("Qt_EstFecTanq1"), Double) Else .QtEstFecTanq1 = Nothing
                    If dr("Qt_EstFecTanq2") IsNot System.DBNull.Value Then .QtEstFecTanq2 = CType(dr("Qt_EstFecTanq2"), Double) Else .QtEstFecTanq2 = Nothing
                    If dr("Qt_EstFecTanq3") IsNot System.DBNull.Value Then .QtEstFecTanq3 = CType(dr("Qt_EstFecTanq3"), Double) Else .QtEstFecTanq3 = Nothing
                    If dr("Qt_EstFecTanq4") IsNot System.DBNull.Value Then .QtEstFecTanq4 = CType(dr("Qt_EstFecTanq4"), Double) Else .QtEstFecTanq4 = Nothing
                    If dr("Qt_EstFecTanq5") IsNot System.DBNull.Value Then .QtEstFecTanq5 = CType(dr("Qt_EstFecTanq5"), Double) Else .QtEstFecTanq5 = Nothing
                    If dr("Qt_EstFecTanq6") IsNot System.DBNull.Value Then .QtEstFecTanq6 = CType(dr("Qt_EstFecTanq6"), Double) Else .QtEstFecTanq6 = Nothing
                    ' The totals and the loss/surplus figure are read exactly as stored. Nothing
                    ' here recomputes them from the per-tank or per-nozzle values, so any
                    ' inconsistency in the row is carried into the object unchanged.
                    If dr("Qt_EstoqueEscritural") IsNot System.DBNull.Value Then .QtEstoqueEscritural = CType(dr("Qt_EstoqueEscritural"), Double) Else .QtEstoqueEscritural = Nothing
                    If dr("Qt_EstoqueFechamento") IsNot System.DBNull.Value Then .QtEstoqueFechamento = CType(dr("Qt_EstoqueFechamento"), Double) Else .QtEstoqueFechamento = Nothing
                    If dr("Qt_PerdasSobras") IsNot System.DBNull.Value Then .QtPerdasSobras = CType(dr("Qt_PerdasSobras"), Double) Else .QtPerdasSobras = Nothing
                    If dr("Qt_TotEstAbertura") IsNot System.DBNull.Value Then .QtTotEstAbertura = CType(dr("Qt_TotEstAbertura"), Double) Else .QtTotEstAbertura = Nothing
                    If dr("Qt_TotEstFechamento") IsNot System.DBNull.Value Then .QtTotEstFechamento = CType(dr("Qt_TotEstFechamento"), Double) Else .QtTotEstFechamento = Nothing
                    If dr("Qt_TotVolumeRec") IsNot System.DBNull.Value Then .QtTotVolumeRec = CType(dr("Qt_TotVolumeRec"), Double) Else .QtTotVolumeRec = Nothing
                    ' The twenty per-number sales quantities are Double values, copied exactly
                    ' like the readings.
                    If dr("Qt_Venda1") IsNot System.DBNull.Value Then .QtVenda1 = CType(dr("Qt_Venda1"), Double) Else .QtVenda1 = Nothing
                    If dr("Qt_Venda10") IsNot System.DBNull.Value Then .QtVenda10 = CType(dr("Qt_Venda10"), Double) Else .QtVenda10 = Nothing
                    If dr("Qt_Venda11") IsNot System.DBNull.Value Then .QtVenda11 = CType(dr("Qt_Venda11"), Double) Else .QtVenda11 = Nothing
                    If dr("Qt_Venda12") IsNot System.DBNull.Value Then .QtVenda12 = CType(dr("Qt_Venda12"), Double) Else .QtVenda12 = Nothing
                    If dr("Qt_Venda13") IsNot System.DBNull.Value Then .QtVenda13 = CType(dr("Qt_Venda13"), Double) Else .QtVenda13 = Nothing
                    If dr("Qt_Venda14") IsNot System.DBNull.Value Then .QtVenda14 = CType(dr("Qt_Venda14"), Double) Else .QtVenda14 = Nothing
                    If dr("Qt_Venda15") IsNot System.DBNull.Value Then .QtVenda15 = CType(dr("Qt_Venda15"), Double) Else .QtVenda15 = Nothing
                    If dr("Qt_Venda16") IsNot System.DBNull.Value Then .QtVenda16 = CType(dr("Qt_Venda16"), Double) Else .QtVenda16 = Nothing
                    If dr("Qt_Venda17") IsNot System.DBNull.Value Then .QtVenda17 = CType(dr("Qt_Venda17"), Double) Else .QtVenda17 = Nothing
                    If dr("Qt_Venda18") IsNot System.DBNull.Value Then .QtVenda18 = CType(dr("Qt_Venda18"), Double) Else .QtVenda18 = Nothing
                    If dr("Qt_Venda19") IsNot System.DBNull.Value Then .QtVenda19 = CType(dr("Qt_Venda19"), Double) Else .QtVenda19 = Nothing
                    If dr("Qt_Venda2") IsNot System.DBNull.Value Then .QtVenda2 = CType(dr("Qt_Venda2"), Double) Else .QtVenda2 = Nothing
                    If dr("Qt_Venda20") IsNot System.DBNull.Value Then .QtVenda20 = CType(dr("Qt_Venda20"), Double) Else .QtVenda20 = Nothing
                    If dr("Qt_Venda3") IsNot System.DBNull.Value Then .QtVenda3 = CType(dr("Qt_Venda3"), Double) Else .QtVenda3 = Nothing
                    If dr("Qt_Venda4") IsNot System.DBNull.Value Then .QtVenda4 = CType(dr("Qt_Venda4"), Double) Else .QtVenda4 = Nothing
                    If dr("Qt_Venda5") IsNot System.DBNull.Value Then .QtVenda5 = CType(dr("Qt_Venda5"), Double) Else .QtVenda5 = Nothing
                    If dr("Qt_Venda6") IsNot System.DBNull.Value Then .QtVenda6 = CType(dr("Qt_Venda6"), Double) Else .QtVenda6 = Nothing
                    If dr("Qt_Venda7") IsNot System.DBNull.Value Then .QtVenda7 = CType(dr("Qt_Venda7"), Double) Else .QtVenda7 = Nothing
                    If dr("Qt_Venda8") IsNot System.DBNull.Value Then .QtVenda8 = CType(dr("Qt_Venda8"), Double) Else .QtVenda8 = Nothing
                    If dr("Qt_Venda9") IsNot System.DBNull.Value Then .QtVenda9 = CType(dr("Qt_Venda9"), Double) Else .QtVenda9 = Nothing
                    ' The day's sales and available volume are read as single stored totals, not
                    ' summed from the per-nozzle columns above.
                    If dr("Qt_VendaDia") IsNot System.DBNull.Value Then .QtVendaDia = CType(dr("Qt_VendaDia"), Double) Else .QtVendaDia = Nothing
                    If dr("Qt_VolumeDisp") IsNot System.DBNull.Value Then .QtVolumeDisp = CType(dr("Qt_VolumeDisp"), Double) Else .QtVolumeDisp = Nothing
                    ' The six received volumes pair by suffix with the invoice columns and
                    ' unloading-tank numbers 1 to 6.
                    If dr("Qt_VolumeRec1") IsNot System.DBNull.Value Then .QtVolumeRec1 = CType(dr("Qt_VolumeRec1"), Double) Else .QtVolumeRec1 = Nothing
                    If dr("Qt_VolumeRec2") IsNot System.DBNull.Value Then .QtVolumeRec2 = CType(dr("Qt_VolumeRec2"), Double) Else .QtVolumeRec2 = Nothing
                    If dr("Qt_VolumeRec3") IsNot System.DBNull.Value Then .QtVolumeRec3 = CType(dr("Qt_VolumeRec3"), Double) Else .QtVolumeRec3 = Nothing
                    If dr("Qt_VolumeRec4") IsNot System.DBNull.Value Then .QtVolumeRec4 = CType(dr("Qt_VolumeRec4"), Double) Else .QtVolumeRec4 = Nothing
                    If dr("Qt_VolumeRec5") IsNot System.DBNull.Value Then .QtVolumeRec5 = CType(dr("Qt_VolumeRec5"), Double) Else .QtVolumeRec5 = Nothing
                    If dr("Qt_VolumeRec6") IsNot System.DBNull.Value Then .QtVolumeRec6 = CType(dr("Qt_VolumeRec6"), Double) Else .QtVolumeRec6 = Nothing
                    ' The two value columns use Decimal rather than Double, so a stored 1234.56
                    ' keeps its exact base-10 digits. CType still converts a numeric column of
                    ' another type into Decimal.
                    If dr("Vl_VendasAcuMes") IsNot System.DBNull.Value Then .VlVendasAcuMes = CType(dr("Vl_VendasAcuMes"), Decimal) Else .VlVendasAcuMes = Nothing
                    If dr("Vl_VendasDia") IsNot System.DBNull.Value Then .VlVendasDia = CType(dr("Vl_VendasDia"), Decimal) Else .VlVendasDia = Nothing
                    ' Nm_Produto must be present in the reader's result, as must every column
                    ' named in this block. A missing name makes the indexer throw, and the record
                    ' is not returned.
                    If dr("Nm_Produto") IsNot System.DBNull.Value Then .NmProduto = CType(dr("Nm_Produto"), String) Else .NmProduto = String.Empty
                    ' The checksum is copied as an Integer like the other numeric fields. This
                    ' method does not verify it against the row's contents.
                    If dr("No_CheckSum") IsNot System.DBNull.Value Then .NoCheckSum = CType(dr("No_CheckSum"), Integer) Else .NoCheckSum = Nothing
                End With

                ' The return value is fixed before the Finally block runs. By then every column
                ' has already been copied out, so closing the reader and the connection afterwards
                ' cannot affect the returned object.
                Return objLmcBO

            End If

        Catch ex As Exception
            ' The caught exception is rethrown as the same object and type, so callers can still
            ' catch ErroGenericoException or a conversion error specifically. The Finally block
            ' runs before it leaves the method.
            Throw ex
        Finally
            ' This runs on every exit from the Try: the successful Return, the no-row path and any
            ' exception. It applies even when the failure happened before the reader was obtained.
            BDados.FecharConexao()
            ' The reader is closed only if _obter returned one, which is why dr was initialised to
            ' Nothing before the Try.
            If Not dr Is Nothing Then dr.Close()
        End Try

        ' This is reached only when the query produced no row. Callers must treat Nothing as "not
        ' found", as distinct from the exceptions thrown for empty keys or a denied permission.
        Return Nothing

    End Function

#End Region

End Class
