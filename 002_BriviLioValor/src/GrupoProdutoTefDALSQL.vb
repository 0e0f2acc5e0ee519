' Builds the SQL text for the GrupoProdutoTef table: queries that list, load, test for and
' checksum groups by code, plus the insert, update and delete statements. Each function is Shared,
' keeps no state and returns only text, so the caller opens the connection and binds every value.
' The select queries use the parameter name @CdGrupoProdutoTef, while insert, update and delete
' use @Cd_GrupoProdutoTef, so the caller must add the name that matches the statement it runs.
Imports System.Text
Friend Class GrupoProdutoTefDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim sSQL As New StringBuilder()

        Return sSQL.ToString()

    End Function

    ''' <summary>
    ''' A zero code leaves out the WHERE clause and returns every row.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdGrupoProdutoTef As Int32 = 0) As String

        Dim sSQL As New StringBuilder()

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       GrupoProdutoTef.Cd_GrupoProdutoTef,")
        sSQL.AppendLine("       GrupoProdutoTef.Nm_GrupoProdutoTef,")
        ' BINARY_CHECKSUM(*) covers every column of the table, so a change to any column alters
        ' the value. Different rows may still collide.
        sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sSQL.AppendLine("FROM   GrupoProdutoTef")


        ' The flag starts False on each call, so the one filter written here always opens with
        ' WHERE; the And branch would only join a later condition to it.
        Dim FoiAplicadowhere As Boolean
        If CdGrupoProdutoTef <> 0 Then
            If Not FoiAplicadowhere Then
                sSQL.AppendLine("WHERE    ")
                FoiAplicadowhere = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("GrupoProdutoTef.Cd_GrupoProdutoTef=@CdGrupoProdutoTef")
        End If


        Return sSQL.ToString()

    End Function

    Friend Shared Function _obterSQLSelect(ByRef CdGrupoProdutoTef As Int32) As String

        Dim sSQL As New StringBuilder()

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       GrupoProdutoTef.Cd_GrupoProdutoTef,")
        sSQL.AppendLine("       GrupoProdutoTef.Nm_GrupoProdutoTef,")
        sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sSQL.AppendLine("FROM   GrupoProdutoTef")


        Dim FoiAplicadowhere As Boolean
        If CdGrupoProdutoTef <> 0 Then
            If Not FoiAplicadowhere Then
                sSQL.AppendLine("WHERE    ")
                FoiAplicadowhere = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("GrupoProdutoTef.Cd_GrupoProdutoTef=@CdGrupoProdutoTef")
        End If


        Return sSQL.ToString()

    End Function

    ''' <summary>
    ''' Same filter as the load query but without the checksum. With a zero code it returns every
    ''' row.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdGrupoProdutoTef As Int32) As String

        Dim sSQL As New StringBuilder()

        ' A returned row only shows that a group with the code exists. With code 0, any row in the
        ' table makes the result non-empty.
        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       GrupoProdutoTef.Cd_GrupoProdutoTef,")
        sSQL.AppendLine("       GrupoProdutoTef.Nm_GrupoProdutoTef")
        sSQL.AppendLine("FROM   GrupoProdutoTef")


        Dim FoiAplicadowhere As Boolean
        If CdGrupoProdutoTef <> 0 Then
            If Not FoiAplicadowhere Then
                sSQL.AppendLine("WHERE    ")
                FoiAplicadowhere = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("GrupoProdutoTef.Cd_GrupoProdutoTef=@CdGrupoProdutoTef")
        End If

        Return sSQL.ToString()

    End Function

    ''' <summary>
    ''' The single column carries the same alias, No_CheckSum, as in the list and load queries, so
    ''' its value can be compared directly with one read earlier. With a zero code the query returns
    ''' one checksum for each row rather than a single value.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdGrupoProdutoTef As Int32) As String

        Dim sSQL As New StringBuilder()

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sSQL.AppendLine("FROM   GrupoProdutoTef")


        Dim FoiAplicadowhere As Boolean
        If CdGrupoProdutoTef <> 0 Then
            If Not FoiAplicadowhere Then
                sSQL.AppendLine("WHERE    ")
                FoiAplicadowhere = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("GrupoProdutoTef.Cd_GrupoProdutoTef=@CdGrupoProdutoTef")
        End If


        Return sSQL.ToString()

    End Function

    Friend Shared Function _consultarSQLInsert() As String

        Dim sSQL As New StringBuilder()

        ' Both the key and the name come from the caller; the insert does not generate the key.
        sSQL.AppendLine("INSERT INTO GrupoProdutoTef")
        sSQL.AppendLine("           (Cd_GrupoProdutoTef")
        sSQL.AppendLine("           ,Nm_GrupoProdutoTef)")
        sSQL.AppendLine("VALUES")
        sSQL.AppendLine("           (@Cd_GrupoProdutoTef")
        sSQL.AppendLine("           ,@Nm_GrupoProdutoTef)")

        Return sSQL.ToString()

    End Function

    Friend Shared Function _consultarSQLUpdate() As String

        Dim sSQL As New StringBuilder()

        ' Only the name is changed. A key matching no row updates nothing, without error.
        sSQL.AppendLine("Update GrupoProdutoTef")
        sSQL.AppendLine("SET    Nm_GrupoProdutoTef = @Nm_GrupoProdutoTef")
        sSQL.AppendLine("WHERE  Cd_GrupoProdutoTef = @Cd_GrupoProdutoTef")

        Return sSQL.ToString()

    End Function

    Friend Shared Function _consultarSQLDelete() As String

        Dim sSQL As New StringBuilder()

        ' Removes every row whose Cd_GrupoProdutoTef equals the parameter. A code that matches no
        ' row removes nothing and raises no error.
        sSQL.AppendLine("DELETE ")
        sSQL.AppendLine("FROM   GrupoProdutoTef")
        sSQL.AppendLine("WHERE  Cd_GrupoProdutoTef = @Cd_GrupoProdutoTef")

        Return sSQL.ToString()

    End Function

End Class
