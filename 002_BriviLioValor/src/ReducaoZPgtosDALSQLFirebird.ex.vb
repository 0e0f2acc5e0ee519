''' <summary>
''' Builds SQL statements for the REDUCAOZ_PGTOS table, where CODREDUCAO is the only column used to
''' pick rows. The select returns four columns for all rows or, given a nonzero code, for that code
''' alone. Insert, update and delete are fixed texts with named parameters for the caller to bind.
''' </summary>
Friend Class ReducaoZPgtosDALSQLFirebird
    Friend Shared Function _consultarSQL(ByRef CodReducao As Integer) As String
        Dim minhaStringSQL As New System.Text.StringBuilder
        minhaStringSQL.AppendLine("SELECT")
        minhaStringSQL.AppendLine("       CODREDUCAO,")
        minhaStringSQL.AppendLine("       CODPGTOS,")
        minhaStringSQL.AppendLine("       DESCRICAO,")
        minhaStringSQL.AppendLine("       VALOR")
        minhaStringSQL.AppendLine("FROM   REDUCAOZ_PGTOS")

        Dim where As Boolean
        If CodReducao <> 0 Then
            If Not where Then
                minhaStringSQL.AppendLine("WHERE    ")
                where = True
            Else
                minhaStringSQL.AppendLine("         And ")
            End If
            minhaStringSQL.AppendLine("CODREDUCAO=@CodReducao")
        End If
        Return minhaStringSQL.ToString()
    End Function

    ''' <summary>
    ''' Four columns and four parameters appear in matching order, so each @ name lines up with the
    ''' column of the same name.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim minhaStringSQL As New System.Text.StringBuilder
        minhaStringSQL.AppendLine("INSERT INTO  REDUCAOZ_PGTOS")
        minhaStringSQL.AppendLine("      (CODREDUCAO,")
        minhaStringSQL.AppendLine("       CODPGTOS,")
        minhaStringSQL.AppendLine("       DESCRICAO,")
        minhaStringSQL.AppendLine("       VALOR)")
        minhaStringSQL.AppendLine("VALUES")
        minhaStringSQL.AppendLine("      (@CODREDUCAO,")
        minhaStringSQL.AppendLine("       @CODPGTOS,")
        minhaStringSQL.AppendLine("       @DESCRICAO,")
        minhaStringSQL.AppendLine("       @VALOR)")
        Return minhaStringSQL.ToString()
    End Function

    ''' <summary>
    ''' Matches on CODREDUCAO only, so when several rows share that code, all of them get the same
    ''' CODPGTOS, DESCRICAO and VALOR.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim minhaStringSQL As New System.Text.StringBuilder
        minhaStringSQL.AppendLine("UPDATE  REDUCAOZ_PGTOS")
        minhaStringSQL.AppendLine("SET     CODPGTOS = @CODPGTOS,")
        minhaStringSQL.AppendLine("        DESCRICAO = @DESCRICAO,")
        minhaStringSQL.AppendLine("        VALOR = @VALOR")
        minhaStringSQL.AppendLine("WHERE   CODREDUCAO = @CODREDUCAO")
        Return minhaStringSQL.ToString()
    End Function

    ''' <summary>
    ''' Removes every REDUCAOZ_PGTOS row with the bound CODREDUCAO, not a single row chosen by
    ''' CODPGTOS.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim minhaStringSQL As New System.Text.StringBuilder
        minhaStringSQL.AppendLine("DELETE FROM  REDUCAOZ_PGTOS")
        minhaStringSQL.AppendLine("WHERE   CODREDUCAO = @CODREDUCAO")
        Return minhaStringSQL.ToString()
    End Function

End Class
