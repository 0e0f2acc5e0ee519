' Builds SQL Server statement text for the ParametroTEF table, whose rows are addressed by the
' pair IdCliente and IdTefHouse and carry one more column, DsLoja. The select builders add a key
' filter only for a non-zero key, and _consultarSQLSelect also filters on DsLoja when it is not
' empty; a _WhereOk flag writes WHERE before the first condition and And before the rest. The
' argument values decide only which conditions appear, while the caller binds the values under
' @IdCliente, @IdTefHouse and @DsLoja, the same names the insert, update and delete texts use.
' Each method works on its own StringBuilder, so calls share no state.
Imports System.Text

Friend Class ParametroTEFDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New StringBuilder

        Return sql.ToString
    End Function
    Friend Shared Function _consultarSQLSelect(Optional ByVal IdCliente As Integer = Nothing, Optional ByVal IdTefHouse As Integer = Nothing, Optional DsLoja As String = "") As String
        Dim sql As New StringBuilder
        Dim _WhereOk As Boolean


        sql.AppendLine("SELECT ")
        sql.AppendLine("       ParametroTEF.DsLoja,")
        sql.AppendLine("       ParametroTEF.IdCliente,")
        sql.AppendLine("       ParametroTEF.IdTefHouse,")
        ' BINARY_CHECKSUM(*) covers every column of ParametroTEF, so for the same row this value
        ' matches the No_CheckSum of _obterSQLSelect and _obterNoCheckSumSQLSelect.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ParametroTEF")

        ' Checks run in a fixed order, IdCliente, IdTefHouse, then DsLoja; the first that applies
        ' writes WHERE and sets _WhereOk, and each later one is preceded by And.
        If IdCliente <> Nothing Then
            If Not _WhereOk Then
                sql.AppendLine("WHERE    ")
                _WhereOk = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ParametroTEF.IdCliente=@IdCliente")
        End If

        If IdTefHouse <> Nothing Then
            If Not _WhereOk Then
                sql.AppendLine("WHERE    ")
                _WhereOk = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ParametroTEF.IdTefHouse=@IdTefHouse")
        End If

        ' VB's <> on strings treats Nothing as an empty string, so passing Nothing for DsLoja also
        ' drops this filter, the same as leaving the default.
        If DsLoja <> String.Empty Then
            If Not _WhereOk Then
                sql.AppendLine("WHERE    ")
                _WhereOk = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ParametroTEF.DsLoja=@DsLoja")
        End If

        Return sql.ToString
    End Function
    ''' <summary>
    ''' A key of 0 is left out of the WHERE clause. One key of 0 matches every row having the other
    ''' key, and both keys at 0 match the whole table. The ByRef arguments are only read.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef IdCliente As Integer, ByRef IdTefHouse As Integer) As String
        Dim sql As New StringBuilder
        Dim _WhereOk As Boolean


        sql.AppendLine("SELECT ")
        sql.AppendLine("       ParametroTEF.DsLoja,")
        sql.AppendLine("       ParametroTEF.IdCliente,")
        sql.AppendLine("       ParametroTEF.IdTefHouse,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ParametroTEF")

        ' Example: IdCliente = 3 and IdTefHouse = 9 give WHERE, the IdCliente condition, And, then
        ' the IdTefHouse condition, so only rows holding both values match.
        If IdCliente <> Nothing Then
            If Not _WhereOk Then
                sql.AppendLine("WHERE    ")
                _WhereOk = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ParametroTEF.IdCliente=@IdCliente")
        End If

        If IdTefHouse <> Nothing Then
            If Not _WhereOk Then
                sql.AppendLine("WHERE    ")
                _WhereOk = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ParametroTEF.IdTefHouse=@IdTefHouse")
        End If

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Same filters as _obterSQLSelect, but returns no checksum column.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef IdCliente As Integer, ByRef IdTefHouse As Integer) As String
        Dim sql As New StringBuilder
        Dim _WhereOk As Boolean


        sql.AppendLine("SELECT ")
        sql.AppendLine("       ParametroTEF.DsLoja,")
        sql.AppendLine("       ParametroTEF.IdCliente,")
        ' IdTefHouse is the last select item here, so it has no trailing comma; a column added
        ' after it needs one.
        sql.AppendLine("       ParametroTEF.IdTefHouse")
        sql.AppendLine("FROM   ParametroTEF")

        If IdCliente <> Nothing Then
            If Not _WhereOk Then
                sql.AppendLine("WHERE    ")
                _WhereOk = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ParametroTEF.IdCliente=@IdCliente")
        End If

        If IdTefHouse <> Nothing Then
            If Not _WhereOk Then
                sql.AppendLine("WHERE    ")
                _WhereOk = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ParametroTEF.IdTefHouse=@IdTefHouse")
        End If

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Returns only No_CheckSum, one value per matching row. The same 0-means-no-filter rule
    ''' applies to both keys.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef IdCliente As Integer, ByRef IdTefHouse As Integer) As String
        Dim sql As New StringBuilder
        Dim _WhereOk As Boolean


        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ParametroTEF")

        If IdCliente <> Nothing Then
            If Not _WhereOk Then
                sql.AppendLine("WHERE    ")
                _WhereOk = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ParametroTEF.IdCliente=@IdCliente")
        End If

        If IdTefHouse <> Nothing Then
            If Not _WhereOk Then
                sql.AppendLine("WHERE    ")
                _WhereOk = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ParametroTEF.IdTefHouse=@IdTefHouse")
        End If

        Return sql.ToString
    End Function
    ''' <summary>
    ''' The column list and the VALUES list are matched by position.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New StringBuilder

        sql.AppendLine("INSERT INTO ParametroTEF")
        sql.AppendLine("           (DsLoja")
        sql.AppendLine("           ,IdCliente")
        sql.AppendLine("           ,IdTefHouse)")
        sql.AppendLine("VALUES")
        ' The caller must bind all three parameters, with the keys named as in the select, update
        ' and delete texts.
        sql.AppendLine("           (@DsLoja")
        sql.AppendLine("           ,@IdCliente")
        sql.AppendLine("           ,@IdTefHouse)")

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Both keys are required in WHERE, and neither key column is set, so only DsLoja can change
    ''' here.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New StringBuilder

        sql.AppendLine("Update ParametroTEF")
        ' If no row has both keys, the statement changes nothing and raises no error.
        sql.AppendLine("SET    DsLoja = @DsLoja")
        sql.AppendLine("WHERE  IdCliente = @IdCliente")
        sql.AppendLine("       And IdTefHouse = @IdTefHouse")

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Deletes only by the full pair of keys. There is no form that omits either one.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   ParametroTEF")
        ' Both conditions are fixed text, so this statement matches only rows with that exact pair
        ' and can never widen to the whole table.
        sql.AppendLine("WHERE  IdCliente = @IdCliente")
        sql.AppendLine("       And IdTefHouse = @IdTefHouse")

        Return sql.ToString
    End Function

End Class
