''' <summary>
''' Supplies SQL strings for the NFE_INUTILIZADA table, keyed by CODINUTILIZACAO, whose rows carry
''' NUMERACAO_INI and NUMERACAO_FIM alongside protocol, series and company columns. The select reads
''' all nine columns and filters by key only for a nonzero key. The insert, update and delete texts
''' expect the caller to bind named parameters. Nothing is cached, so each call returns a newly
''' built string.
''' </summary>
Friend Class NFCEInutilizadaDALSQLFirebird
    Friend Shared Function _consultarSQL(ByRef CODInutilizacao As Integer) As String
        Dim minhaStringSQL As New System.Text.StringBuilder
        ' Keywords are written in mixed case, such as Select and From. SQL keywords are
        ' case-insensitive, so this has no effect on the query.
        minhaStringSQL.AppendLine("Select  ")
        minhaStringSQL.AppendLine("        CODINUTILIZACAO,")
        minhaStringSQL.AppendLine("        Data,")
        minhaStringSQL.AppendLine("        NUMERACAO_INI,")
        minhaStringSQL.AppendLine("        NUMERACAO_FIM,")
        minhaStringSQL.AppendLine("        PROTOCOLO,")
        minhaStringSQL.AppendLine("        SERIE,")
        minhaStringSQL.AppendLine("        CODEMPRESA,")
        minhaStringSQL.AppendLine("        DTCADASTRO,")
        minhaStringSQL.AppendLine("        TIPONF")
        minhaStringSQL.AppendLine("From    NFE_INUTILIZADA")

        Dim where As Boolean
        If CODInutilizacao <> 0 Then
            If Not where Then
                minhaStringSQL.AppendLine("WHERE    ")
                where = True
            Else
                minhaStringSQL.AppendLine("         And ")
            End If
            minhaStringSQL.AppendLine("NFE_INUTILIZADA.CODINUTILIZACAO=@CODInutilizacao")
        End If
        Return minhaStringSQL.ToString()
    End Function

    ''' <summary>
    ''' Nine columns map one-to-one to nine parameters in the same order, including the key, which
    ''' the caller provides.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim minhaStringSQL As New System.Text.StringBuilder
        minhaStringSQL.AppendLine("Insert Into NFE_INUTILIZADA")
        minhaStringSQL.AppendLine("       (CODINUTILIZACAO,")
        minhaStringSQL.AppendLine("        Data,")
        minhaStringSQL.AppendLine("        NUMERACAO_INI,")
        minhaStringSQL.AppendLine("        NUMERACAO_FIM,")
        minhaStringSQL.AppendLine("        PROTOCOLO,")
        minhaStringSQL.AppendLine("        SERIE,")
        minhaStringSQL.AppendLine("        CODEMPRESA,")
        minhaStringSQL.AppendLine("        DTCADASTRO,")
        minhaStringSQL.AppendLine("        TIPONF)")
        minhaStringSQL.AppendLine("Values")
        minhaStringSQL.AppendLine("       (@CODINUTILIZACAO,")
        minhaStringSQL.AppendLine("        @Data,")
        minhaStringSQL.AppendLine("        @NUMERACAO_INI,")
        minhaStringSQL.AppendLine("        @NUMERACAO_FIM,")
        minhaStringSQL.AppendLine("        @PROTOCOLO,")
        minhaStringSQL.AppendLine("        @SERIE,")
        minhaStringSQL.AppendLine("        @CODEMPRESA,")
        minhaStringSQL.AppendLine("        @DTCADASTRO,")
        minhaStringSQL.AppendLine("        @TIPONF)")
        Return minhaStringSQL.ToString()
    End Function

    ''' <summary>
    ''' Overwrites all eight non-key columns from parameters, DTCADASTRO included. The key appears
    ''' only in the WHERE clause.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim minhaStringSQL As New System.Text.StringBuilder
        minhaStringSQL.AppendLine("UPDATE NFE_INUTILIZADA")
        minhaStringSQL.AppendLine("Set     Data =@Data,")
        minhaStringSQL.AppendLine("        NUMERACAO_INI =@NUMERACAO_INI,")
        minhaStringSQL.AppendLine("        NUMERACAO_FIM =@NUMERACAO_FIM,")
        minhaStringSQL.AppendLine("        PROTOCOLO =@PROTOCOLO,")
        minhaStringSQL.AppendLine("        SERIE =@SERIE,")
        minhaStringSQL.AppendLine("        CODEMPRESA =@CODEMPRESA,")
        minhaStringSQL.AppendLine("        DTCADASTRO =@DTCADASTRO,")
        minhaStringSQL.AppendLine("        TIPONF =@TIPONF")
        minhaStringSQL.AppendLine("WHERE   CODINUTILIZACAO = @CODInutilizacao")
        Return minhaStringSQL.ToString()
    End Function

    ''' <summary>
    ''' Removes the rows whose CODINUTILIZACAO equals the bound parameter.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim minhaStringSQL As New System.Text.StringBuilder
        minhaStringSQL.AppendLine("DELETE FROM  NFE_INUTILIZADA")
        minhaStringSQL.AppendLine("WHERE  CODINUTILIZACAO = @CODInutilizacao")
        Return minhaStringSQL.ToString()
    End Function

End Class
