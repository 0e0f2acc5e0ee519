' Builds the SQL text for the GrupoTributacaoPIS table: selects, insert, update, delete, and two
' pairs of integrity queries. Each pair stores a value and later compares the live data with it.
' At table level the stored value is the row count. At record level it is a BINARY_CHECKSUM over a
' literal plus the non-key columns, kept in No_CheckSumPAF. All values are passed as @-parameters
' the caller binds, and the queries are only returned as text.
Imports System.Text
Friend Class GrupoTributacaoPISDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim sSQL As New StringBuilder()

        Return sSQL.ToString()

    End Function

    ''' <summary>
    ''' Zero means no filter, so every row is returned. The result is always ordered by name.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdGrupoTributacaoPIS As Int32 = 0) As String

        Dim sSQL As New StringBuilder()

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       GrupoTributacaoPIS.Cd_GrupoTributacaoPIS,")
        sSQL.AppendLine("       GrupoTributacaoPIS.Ic_Sincronizado,")
        sSQL.AppendLine("       GrupoTributacaoPIS.Nm_GrupoTributacaoPIS,")
        sSQL.AppendLine("       GrupoTributacaoPIS.No_CstEntrada,")
        sSQL.AppendLine("       GrupoTributacaoPIS.No_CstSaida,")
        sSQL.AppendLine("       GrupoTributacaoPIS.No_NaturezaReceita,")
        sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sSQL.AppendLine("FROM   GrupoTributacaoPIS")

        Dim FoiAplicadowhere As Boolean
        If CdGrupoTributacaoPIS <> 0 Then
            If Not FoiAplicadowhere Then
                sSQL.AppendLine("WHERE    ")
                FoiAplicadowhere = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("GrupoTributacaoPIS.Cd_GrupoTributacaoPIS=@CdGrupoTributacaoPIS")
        End If

        ' Appended after the optional WHERE. Any new filter has to be added above this line, or
        ' the SQL becomes invalid.
        sSQL.AppendLine("ORDER BY Nm_GrupoTributacaoPIS")

        Return sSQL.ToString()

    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, including the name ordering, but takes the
    ''' code ByRef with no default. The argument is never assigned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdGrupoTributacaoPIS As Int32) As String

        Dim sSQL As New StringBuilder()

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       GrupoTributacaoPIS.Cd_GrupoTributacaoPIS,")
        sSQL.AppendLine("       GrupoTributacaoPIS.Ic_Sincronizado,")
        sSQL.AppendLine("       GrupoTributacaoPIS.Nm_GrupoTributacaoPIS,")
        sSQL.AppendLine("       GrupoTributacaoPIS.No_CstEntrada,")
        sSQL.AppendLine("       GrupoTributacaoPIS.No_CstSaida,")
        sSQL.AppendLine("       GrupoTributacaoPIS.No_NaturezaReceita,")
        sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sSQL.AppendLine("FROM   GrupoTributacaoPIS")

        Dim FoiAplicadowhere As Boolean
        If CdGrupoTributacaoPIS <> 0 Then
            If Not FoiAplicadowhere Then
                sSQL.AppendLine("WHERE    ")
                FoiAplicadowhere = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("GrupoTributacaoPIS.Cd_GrupoTributacaoPIS=@CdGrupoTributacaoPIS")
        End If

        sSQL.AppendLine("ORDER BY Nm_GrupoTributacaoPIS")

        Return sSQL.ToString()

    End Function

    ''' <summary>
    ''' The same columns without the checksum. The caller checks whether any row comes back for the
    ''' bound code.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdGrupoTributacaoPIS As Int32) As String

        Dim sSQL As New StringBuilder()

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       GrupoTributacaoPIS.Cd_GrupoTributacaoPIS,")
        sSQL.AppendLine("       GrupoTributacaoPIS.Ic_Sincronizado,")
        sSQL.AppendLine("       GrupoTributacaoPIS.Nm_GrupoTributacaoPIS,")
        sSQL.AppendLine("       GrupoTributacaoPIS.No_CstEntrada,")
        sSQL.AppendLine("       GrupoTributacaoPIS.No_CstSaida,")
        sSQL.AppendLine("       GrupoTributacaoPIS.No_NaturezaReceita")
        sSQL.AppendLine("FROM   GrupoTributacaoPIS")

        Dim FoiAplicadowhere As Boolean
        If CdGrupoTributacaoPIS <> 0 Then
            If Not FoiAplicadowhere Then
                sSQL.AppendLine("WHERE    ")
                FoiAplicadowhere = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("GrupoTributacaoPIS.Cd_GrupoTributacaoPIS=@CdGrupoTributacaoPIS")
        End If

        Return sSQL.ToString()

    End Function

    ''' <summary>
    ''' The whole-row checksum alone, using the same BINARY_CHECKSUM(*) expression as the selects,
    ''' so the two values are comparable.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdGrupoTributacaoPIS As Int32) As String

        Dim sSQL As New StringBuilder()

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sSQL.AppendLine("FROM   GrupoTributacaoPIS")

        Dim FoiAplicadowhere As Boolean
        If CdGrupoTributacaoPIS <> 0 Then
            If Not FoiAplicadowhere Then
                sSQL.AppendLine("WHERE    ")
                FoiAplicadowhere = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("GrupoTributacaoPIS.Cd_GrupoTributacaoPIS=@CdGrupoTributacaoPIS")
        End If

        Return sSQL.ToString()

    End Function

    Friend Shared Function _consultarSQLInsert() As String

        Dim sSQL As New StringBuilder()

        sSQL.AppendLine("INSERT INTO GrupoTributacaoPIS")
        sSQL.AppendLine("           (Cd_GrupoTributacaoPIS")
        sSQL.AppendLine("           ,Ic_Sincronizado")
        sSQL.AppendLine("           ,Nm_GrupoTributacaoPIS")
        sSQL.AppendLine("           ,No_CstEntrada")
        sSQL.AppendLine("           ,No_CstSaida")
        sSQL.AppendLine("           ,No_NaturezaReceita)")
        sSQL.AppendLine("VALUES")
        sSQL.AppendLine("           (@Cd_GrupoTributacaoPIS")
        sSQL.AppendLine("           ,@Ic_Sincronizado")
        sSQL.AppendLine("           ,@Nm_GrupoTributacaoPIS")
        sSQL.AppendLine("           ,@No_CstEntrada")
        sSQL.AppendLine("           ,@No_CstSaida")
        sSQL.AppendLine("           ,@No_NaturezaReceita)")

        Return sSQL.ToString()

    End Function

    ''' <summary>
    ''' Every non-key column is overwritten. The row is matched by code, and a missing code affects
    ''' zero rows.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sSQL As New StringBuilder()

        sSQL.AppendLine("Update GrupoTributacaoPIS")
        sSQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        sSQL.AppendLine("      ,Nm_GrupoTributacaoPIS = @Nm_GrupoTributacaoPIS")
        sSQL.AppendLine("      ,No_CstEntrada = @No_CstEntrada")
        sSQL.AppendLine("      ,No_CstSaida = @No_CstSaida")
        sSQL.AppendLine("      ,No_NaturezaReceita = @No_NaturezaReceita")
        sSQL.AppendLine("WHERE  Cd_GrupoTributacaoPIS = @Cd_GrupoTributacaoPIS")

        Return sSQL.ToString()

    End Function

    Friend Shared Function _consultarSQLDelete() As String

        Dim sSQL As New StringBuilder()

        sSQL.AppendLine("DELETE ")
        sSQL.AppendLine("FROM   GrupoTributacaoPIS")
        sSQL.AppendLine("WHERE  Cd_GrupoTributacaoPIS = @Cd_GrupoTributacaoPIS")

        Return sSQL.ToString()

    End Function

    ''' <summary>
    ''' Stores a checksum of a fixed literal plus five non-key columns. Cd_GrupoTributacaoPIS is not
    ''' part of it.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim sSQL As New StringBuilder()

        sSQL.AppendLine("Update GrupoTributacaoPIS")
        ' This argument list must stay identical to the one in
        ' _selectValidarCheckSumDeRegistroPAFSQL, literal included. Otherwise the stored and
        ' recomputed values differ even for an unchanged row.
        sSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        sSQL.AppendLine("      ,Nm_GrupoTributacaoPIS")
        sSQL.AppendLine("      ,No_CstEntrada")
        sSQL.AppendLine("      ,No_CstSaida")
        sSQL.AppendLine("      ,No_NaturezaReceita)")
        sSQL.AppendLine("WHERE  Cd_GrupoTributacaoPIS = @Cd_GrupoTributacaoPIS")

        Return sSQL.ToString()

    End Function

    ''' <summary>
    ''' Saves the current row count under the name 'GrupoTributacaoPIS'. It needs an existing
    ''' CheckSumTabela row with that name to have any effect.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim sSQL As New StringBuilder()

        sSQL.AppendLine("UPDATE CheckSumTabela")
        sSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM GrupoTributacaoPIS)")
        sSQL.AppendLine("WHERE  Nm_Tabela = 'GrupoTributacaoPIS'")

        Return sSQL.ToString()

    End Function

    ''' <summary>
    ''' Live count minus saved count. Example: 5 rows against a stored 7 gives -2, and only 0 means
    ''' the counts agree.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim sSQL As New StringBuilder()

        sSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sSQL.AppendLine("                             FROM   CheckSumTabela")
        sSQL.AppendLine("                            WHERE  Nm_Tabela = 'GrupoTributacaoPIS') As Qt_DiferencaCheckSum")
        sSQL.AppendLine("FROM   GrupoTributacaoPIS")

        Return sSQL.ToString()

    End Function

    ''' <summary>
    ''' Returns stored minus recomputed checksum for one row. The result is 0 when the five listed
    ''' columns are as they were at the last PAF update, and non-zero when any of them changed
    ''' without that update.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim sSQL As New StringBuilder()

        sSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        sSQL.AppendLine("      ,Nm_GrupoTributacaoPIS")
        sSQL.AppendLine("      ,No_CstEntrada")
        sSQL.AppendLine("      ,No_CstSaida")
        sSQL.AppendLine("      ,No_NaturezaReceita)")
        sSQL.AppendLine("FROM   GrupoTributacaoPIS")
        sSQL.AppendLine("WHERE  Cd_GrupoTributacaoPIS = @Cd_GrupoTributacaoPIS")

        Return sSQL.ToString()

    End Function

End Class
