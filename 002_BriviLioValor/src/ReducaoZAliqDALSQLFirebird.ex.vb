''' <summary>
''' Returns the SQL text for the REDUCAOZ_ALIQ table, whose rows are selected, updated and deleted
''' by CODREDUCAO. The select lists seven columns and adds a WHERE on CODREDUCAO only for a nonzero
''' argument. The other three functions take no argument and depend entirely on parameters bound by
''' the caller.
''' </summary>
Friend Class ReducaoZAliqDALSQLFirebird
    Friend Shared Function _consultarSQL(ByRef CodReducao As Integer) As String
        Dim minhaStringSQL As New System.Text.StringBuilder
        minhaStringSQL.AppendLine("SELECT")
        minhaStringSQL.AppendLine("       CODREDUCAO,")
        minhaStringSQL.AppendLine("       CODALIQUOTA,")
        minhaStringSQL.AppendLine("       ICMS,")
        minhaStringSQL.AppendLine("       VALOR,")
        minhaStringSQL.AppendLine("       IMPOSTO,")
        minhaStringSQL.AppendLine("       ISS,")
        minhaStringSQL.AppendLine("       ALIQUOTA")
        minhaStringSQL.AppendLine("FROM   REDUCAOZ_ALIQ")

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
    ''' CODREDUCAO and CODALIQUOTA are both inserted from parameters, so the caller supplies every
    ''' identifying value.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim minhaStringSQL As New System.Text.StringBuilder
        minhaStringSQL.AppendLine("INSERT INTO REDUCAOZ_ALIQ")
        minhaStringSQL.AppendLine("     (CODREDUCAO,")
        minhaStringSQL.AppendLine("      CODALIQUOTA,")
        minhaStringSQL.AppendLine("      ICMS,")
        minhaStringSQL.AppendLine("      VALOR,")
        minhaStringSQL.AppendLine("      IMPOSTO,")
        minhaStringSQL.AppendLine("      ISS,")
        minhaStringSQL.AppendLine("      ALIQUOTA)")
        minhaStringSQL.AppendLine("VALUES ")
        minhaStringSQL.AppendLine("     (@CODREDUCAO,")
        minhaStringSQL.AppendLine("      @CODALIQUOTA,")
        minhaStringSQL.AppendLine("      @ICMS,")
        minhaStringSQL.AppendLine("      @VALOR,")
        minhaStringSQL.AppendLine("      @IMPOSTO,")
        minhaStringSQL.AppendLine("      @ISS,")
        minhaStringSQL.AppendLine("      @ALIQUOTA)")
        Return minhaStringSQL.ToString()
    End Function

    ''' <summary>
    ''' The WHERE clause tests CODREDUCAO alone, so every row sharing that value receives the same
    ''' CODALIQUOTA, ICMS, VALOR, IMPOSTO, ISS and ALIQUOTA.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim minhaStringSQL As New System.Text.StringBuilder
        minhaStringSQL.AppendLine("UPDATE REDUCAOZ_ALIQ")
        minhaStringSQL.AppendLine("SET    CODALIQUOTA =@CODALIQUOTA,")
        minhaStringSQL.AppendLine("       ICMS = @ICMS,")
        minhaStringSQL.AppendLine("       VALOR = @VALOR,")
        minhaStringSQL.AppendLine("       IMPOSTO = @IMPOSTO,")
        minhaStringSQL.AppendLine("       ISS = @ISS,")
        minhaStringSQL.AppendLine("       ALIQUOTA = @ALIQUOTA")
        minhaStringSQL.AppendLine("WHERE  CODREDUCAO =@CODREDUCAO")
        Return minhaStringSQL.ToString()
    End Function

    ''' <summary>
    ''' Deletes all rows whose CODREDUCAO matches the bound parameter.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim minhaStringSQL As New System.Text.StringBuilder
        minhaStringSQL.AppendLine("DELETE FROM  REDUCAOZ_ALIQ")
        minhaStringSQL.AppendLine("WHERE  CODREDUCAO =@CODREDUCAO")
        Return minhaStringSQL.ToString()
    End Function

End Class
