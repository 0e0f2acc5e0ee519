' Produces SQL Server statements as strings for the ModeloMedidorDeTanque table, which callers run
' with their own parameters. The read filter appears only for a nonzero model code. Reads bind
' @CdModeloMedidorDeTanque while the other commands bind @Cd_ModeloMedidorDeTanque. The PAF
' validations return differences that are 0 only when the stored row checksum and row count were
' refreshed after the last change.
Imports BriviLio.Valor.Comum

Friend Class ModeloMedidorDeTanqueDALSQL


#Region "Estrutura SQL"

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim sql As New Text.StringBuilder

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Code 0, the default, leaves out the WHERE and returns the whole table. Any other value,
    ''' negative ones included, restricts the result to that key.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect( _
                Optional ByVal CdModeloMedidorDeTanque As Integer = 0) As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ModeloMedidorDeTanque.Cd_ModeloMedidorDeTanque,")
        sql.AppendLine("       ModeloMedidorDeTanque.Ds_ModeloMedidorDeTanque,")
        sql.AppendLine("       ModeloMedidorDeTanque.Ic_Sincronizado,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ModeloMedidorDeTanque")

        Dim _cdModeloMedidorDeTanque As Boolean
        If CdModeloMedidorDeTanque <> 0 Then
            If Not _cdModeloMedidorDeTanque Then
                sql.AppendLine("WHERE    ")
                _cdModeloMedidorDeTanque = True
            Else
                sql.AppendLine("         And ")
            End If
            ' The read parameter is @CdModeloMedidorDeTanque, with no underscore after Cd, unlike
            ' the parameter in the write commands.
            sql.AppendLine("ModeloMedidorDeTanque.Cd_ModeloMedidorDeTanque=@CdModeloMedidorDeTanque")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Gives the same string as _consultarSQLSelect, so both return the same columns for a given
    ''' code.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdModeloMedidorDeTanque As Integer) As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ModeloMedidorDeTanque.Cd_ModeloMedidorDeTanque,")
        sql.AppendLine("       ModeloMedidorDeTanque.Ds_ModeloMedidorDeTanque,")
        sql.AppendLine("       ModeloMedidorDeTanque.Ic_Sincronizado,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ModeloMedidorDeTanque")

        Dim _cdModeloMedidorDeTanque As Boolean
        If CdModeloMedidorDeTanque <> 0 Then
            If Not _cdModeloMedidorDeTanque Then
                sql.AppendLine("WHERE    ")
                _cdModeloMedidorDeTanque = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ModeloMedidorDeTanque.Cd_ModeloMedidorDeTanque=@CdModeloMedidorDeTanque")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Works like the other reads but without No_CheckSum. An unknown nonzero code yields an empty
    ''' result set.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdModeloMedidorDeTanque As Integer) As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ModeloMedidorDeTanque.Cd_ModeloMedidorDeTanque,")
        sql.AppendLine("       ModeloMedidorDeTanque.Ds_ModeloMedidorDeTanque,")
        sql.AppendLine("       ModeloMedidorDeTanque.Ic_Sincronizado")
        sql.AppendLine("FROM   ModeloMedidorDeTanque")

        Dim _cdModeloMedidorDeTanque As Boolean
        If CdModeloMedidorDeTanque <> 0 Then
            If Not _cdModeloMedidorDeTanque Then
                sql.AppendLine("WHERE    ")
                _cdModeloMedidorDeTanque = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ModeloMedidorDeTanque.Cd_ModeloMedidorDeTanque=@CdModeloMedidorDeTanque")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Reads from the same single table as the selects above, so the value matches the No_CheckSum
    ''' they returned while the row is unchanged. Restamping No_CheckSumPAF also alters it, since *
    ''' takes in every column.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdModeloMedidorDeTanque As Integer) As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ModeloMedidorDeTanque")

        Dim _cdModeloMedidorDeTanque As Boolean
        If CdModeloMedidorDeTanque <> 0 Then
            If Not _cdModeloMedidorDeTanque Then
                sql.AppendLine("WHERE    ")
                _cdModeloMedidorDeTanque = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ModeloMedidorDeTanque.Cd_ModeloMedidorDeTanque=@CdModeloMedidorDeTanque")
        End If

        Return sql.ToString

    End Function

#End Region

#Region "Insert - MSSQL"

    ''' <summary>
    ''' Inserts with a key chosen by the caller. A matching PAF stamp and table count exist only
    ''' after the two PAF updates are run for the new row.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim sql As New Text.StringBuilder


        sql.AppendLine("INSERT INTO ModeloMedidorDeTanque")
        sql.AppendLine("           (Cd_ModeloMedidorDeTanque")
        sql.AppendLine("           ,Ds_ModeloMedidorDeTanque")
        sql.AppendLine("           ,Ic_Sincronizado)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_ModeloMedidorDeTanque")
        sql.AppendLine("           ,@Ds_ModeloMedidorDeTanque")
        sql.AppendLine("           ,@Ic_Sincronizado)")

        Return sql.ToString

    End Function

#End Region

#Region "Update - MSSQL"

    ''' <summary>
    ''' Writes the description and sync flag for the given key. Both are hashed into No_CheckSumPAF,
    ''' so the registro validation turns nonzero until that row is restamped.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("Update ModeloMedidorDeTanque")
        sql.AppendLine("SET    Ds_ModeloMedidorDeTanque = @Ds_ModeloMedidorDeTanque")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("WHERE  Cd_ModeloMedidorDeTanque = @Cd_ModeloMedidorDeTanque")

        Return sql.ToString

    End Function

#End Region

#Region "Delete - MSSQL"

    ''' <summary>
    ''' Removes the row for the key. The table validation then reports -1 until the stored count is
    ''' refreshed.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   ModeloMedidorDeTanque")
        sql.AppendLine("WHERE  Cd_ModeloMedidorDeTanque = @Cd_ModeloMedidorDeTanque")

        Return sql.ToString

    End Function

#End Region

#Region "CheckSum PAF"

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim xsql As New Text.StringBuilder

        xsql.AppendLine("Update ModeloMedidorDeTanque")
        ' Hashes a fixed literal with the description and sync flag into No_CheckSumPAF, leaving
        ' the key out. Keep this argument list identical to the one in
        ' _selectValidarCheckSumDeRegistroPAFSQL.
        xsql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ds_ModeloMedidorDeTanque")
        xsql.AppendLine("      ,Ic_Sincronizado)")
        xsql.AppendLine("WHERE  Cd_ModeloMedidorDeTanque = @Cd_ModeloMedidorDeTanque")

        Return xsql.ToString
    End Function

    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim xsql As New Text.StringBuilder

        xsql.AppendLine("UPDATE CheckSumTabela")
        ' Stores the current row count under the 'ModeloMedidorDeTanque' entry, which must already
        ' exist in CheckSumTabela for the update to change anything.
        xsql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ModeloMedidorDeTanque)")
        xsql.AppendLine("WHERE  Nm_Tabela = 'ModeloMedidorDeTanque'")

        Return xsql.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim xsql As New Text.StringBuilder

        ' Example: with 3 stored and 3 rows present the result is 0, and after one unstamped
        ' insert it is 1. A missing CheckSumTabela entry makes the result NULL.
        xsql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        xsql.AppendLine("                             FROM   CheckSumTabela")
        xsql.AppendLine("                            WHERE  Nm_Tabela = 'ModeloMedidorDeTanque') As Qt_DiferencaCheckSum")
        xsql.AppendLine("FROM   ModeloMedidorDeTanque")

        Return xsql.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim xsql As New Text.StringBuilder

        ' The difference is 0 only while both hashed columns still match the stamp. An unknown key
        ' returns no row, and a row never stamped returns NULL.
        xsql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ds_ModeloMedidorDeTanque")
        xsql.AppendLine("      ,Ic_Sincronizado)")
        xsql.AppendLine("FROM   ModeloMedidorDeTanque")
        xsql.AppendLine("WHERE  Cd_ModeloMedidorDeTanque = @Cd_ModeloMedidorDeTanque")

        Return xsql.ToString
    End Function

#End Region

End Class
