' Builds SQL Server command texts for ParametroTEF, whose update and delete texts identify rows by
' the pair IdCliente and IdTefHouse. The selects share one pattern: a fixed column list plus
' equality filters added only for non-zero arguments. A boWhere flag joins those filters as WHERE
' for the first and And for the rest. Only _consultarSQLSelect takes optional arguments and can
' also filter DsLoja with Like. Every returned text expects a parameter for each placeholder it
' contains.
Imports System.Text

Friend Class ParametroTEFDALSQL

#Region " Instrução SQL SELECT "

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim SQL As New StringBuilder

        Return SQL.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal IdCliente As Int32 = 0,
                                               Optional ByVal IdTefHouse As Int32 = 0,
                                               Optional ByVal DsLoja As String = ""
                                               ) As String
        Dim SQL As New StringBuilder
        Dim boWhere As Boolean

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ParametroTEF.IdCliente,")
        SQL.AppendLine("       ParametroTEF.IdTefHouse,")
        SQL.AppendLine("       ParametroTEF.DsLoja,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ParametroTEF With (NoLock)")
        If IdCliente <> 0 Then
            If Not boWhere Then
                SQL.AppendLine("WHERE    ")
                boWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ParametroTEF.IdCliente=@IdCliente")
        End If
        If IdTefHouse <> 0 Then
            If Not boWhere Then
                SQL.AppendLine("WHERE    ")
                boWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ParametroTEF.IdTefHouse=@IdTefHouse")
        End If
        ' The VB string <> operator treats Nothing as equal to String.Empty, so a Nothing store
        ' skips the filter rather than failing. No wildcard is added here, so the bound @DsLoja
        ' value must supply any % itself.
        If DsLoja <> String.Empty Then
            If Not boWhere Then
                SQL.AppendLine("WHERE    ")
                boWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ParametroTEF.DsLoja Like @DsLoja")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' The ByRef arguments are only read. Setting both key columns targets a single pair, while
    ''' leaving one at zero widens the match to every row with the other value.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef IdCliente As Int32,
                                           ByRef IdTefHouse As Int32
                                           ) As String
        Dim SQL As New StringBuilder
        Dim boWhere As Boolean

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ParametroTEF.IdCliente,")
        SQL.AppendLine("       ParametroTEF.IdTefHouse,")
        SQL.AppendLine("       ParametroTEF.DsLoja,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ParametroTEF With (NoLock)")
        If IdCliente <> 0 Then
            If Not boWhere Then
                SQL.AppendLine("WHERE    ")
                boWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ParametroTEF.IdCliente=@IdCliente")
        End If
        If IdTefHouse <> 0 Then
            If Not boWhere Then
                SQL.AppendLine("WHERE    ")
                boWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ParametroTEF.IdTefHouse=@IdTefHouse")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' It uses the same filters as _obterSQLSelect but leaves out the checksum column.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef IdCliente As Int32,
                                            ByRef IdTefHouse As Int32
                                            ) As String
        Dim SQL As New StringBuilder
        Dim boWhere As Boolean

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ParametroTEF.IdCliente,")
        SQL.AppendLine("       ParametroTEF.IdTefHouse,")
        SQL.AppendLine("       ParametroTEF.DsLoja")
        SQL.AppendLine("FROM   ParametroTEF With (NoLock)")
        If IdCliente <> 0 Then
            If Not boWhere Then
                SQL.AppendLine("WHERE    ")
                boWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ParametroTEF.IdCliente=@IdCliente")
        End If
        If IdTefHouse <> 0 Then
            If Not boWhere Then
                SQL.AppendLine("WHERE    ")
                boWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ParametroTEF.IdTefHouse=@IdTefHouse")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' It uses the same table and filters as _obterSQLSelect, so for the same arguments it returns
    ''' that select's No_CheckSum values alone.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef IdCliente As Int32,
                                                     ByRef IdTefHouse As Int32
                                                     ) As String
        Dim SQL As New StringBuilder
        Dim boWhere As Boolean

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ParametroTEF With (NoLock)")
        If IdCliente <> 0 Then
            If Not boWhere Then
                SQL.AppendLine("WHERE    ")
                boWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ParametroTEF.IdCliente=@IdCliente")
        End If
        If IdTefHouse <> 0 Then
            If Not boWhere Then
                SQL.AppendLine("WHERE    ")
                boWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ParametroTEF.IdTefHouse=@IdTefHouse")
        End If

        Return SQL.ToString

    End Function

#End Region

#Region " Instrução SQL INSERT "

    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("INSERT INTO ParametroTEF")
        SQL.AppendLine("           (IdCliente")
        SQL.AppendLine("           ,IdTefHouse")
        SQL.AppendLine("           ,DsLoja)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@IdCliente")
        SQL.AppendLine("           ,@IdTefHouse")
        SQL.AppendLine("           ,@DsLoja)")

        Return SQL.ToString
    End Function

#End Region

#Region " Instrução SQL UPDATE "

    ''' <summary>
    ''' Only DsLoja is changed. Both key columns sit in the WHERE clause, so a row cannot be given a
    ''' new IdCliente or IdTefHouse through this text.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("Update ParametroTEF")
        SQL.AppendLine("SET    DsLoja = @DsLoja")
        SQL.AppendLine("WHERE  IdCliente = @IdCliente")
        SQL.AppendLine("       And IdTefHouse = @IdTefHouse")

        Return SQL.ToString

    End Function

#End Region

#Region " Instrução SQL DELETE "

    ''' <summary>
    ''' Both key parameters are required, as in the update, so one call removes only rows carrying
    ''' that exact pair.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   ParametroTEF")
        SQL.AppendLine("WHERE  IdCliente = @IdCliente")
        SQL.AppendLine("       And IdTefHouse = @IdTefHouse")

        Return SQL.ToString

    End Function

#End Region

End Class
