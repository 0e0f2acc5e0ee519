''' <summary>
''' Produces the SQL text for reading, adding, changing and removing rows of NF_CANCELAMENTO, one
''' shared function per statement. Each call builds a new StringBuilder and returns plain text with
''' named @ parameters. No values are ever placed in the text, so the caller must create the
''' command, bind every parameter the chosen statement names, and execute it. The functions keep no
''' state, so they can be called in any order.
''' </summary>
Friend Class NFCCancelamentoDALSQLFirebird
    ''' <summary>
    ''' Builds a SELECT over NF_CANCELAMENTO. When CODNFCancelamento is 0, no WHERE is added and
    ''' every cancellation comes back. The ByRef argument is only read.
    ''' </summary>
    Friend Shared Function _consultarSQL(ByRef CODNFCancelamento As Integer) As String
        ' AppendLine ends each fragment with a line break, and that break is what separates
        ' keywords from names, for example between the last column and From. Switching to Append
        ' would run tokens together.
        Dim minhaStringSQL As New System.Text.StringBuilder
        minhaStringSQL.AppendLine("Select ")
        minhaStringSQL.AppendLine("        CODNF_CANCELAMENTO,")
        minhaStringSQL.AppendLine("        IDEMPRESA,")
        minhaStringSQL.AppendLine("        CODOPERADOR,")
        minhaStringSQL.AppendLine("        NRONF,")
        minhaStringSQL.AppendLine("        NROPEDIDO,")
        minhaStringSQL.AppendLine("        DTCANCELAMENTO,")
        minhaStringSQL.AppendLine("        MODELO,")
        minhaStringSQL.AppendLine("        MODELO,")
        minhaStringSQL.AppendLine("        SERIE,")
        minhaStringSQL.AppendLine("        CHAVENFE,")
        minhaStringSQL.AppendLine("        PROTOCOLO_CANCELAMENTO,")
        minhaStringSQL.AppendLine("        STATUSCANCELAMENTO,")
        minhaStringSQL.AppendLine("        MOTIVO,")
        minhaStringSQL.AppendLine("        CHAVE,")
        minhaStringSQL.AppendLine("        ARQUIVO_XML_CANCELAMENTO")
        minhaStringSQL.AppendLine("From    NF_CANCELAMENTO")

        ' The where flag chooses between WHERE and And. With one filter the And branch is never
        ' reached.
        Dim where As Boolean
        ' Only exactly zero skips the filter. A negative key still adds the WHERE clause.
        If CODNFCancelamento <> 0 Then
            If Not where Then
                minhaStringSQL.AppendLine("WHERE    ")
                where = True
            Else
                minhaStringSQL.AppendLine("         And ")
            End If
            ' The filter binds @CODNFCancelamento, while the update and delete bind
            ' @CODNF_CANCELAMENTO. The caller must supply the name this query uses.
            minhaStringSQL.AppendLine("NF_CANCELAMENTO.CODNF_CANCELAMENTO =@CODNFCancelamento")
        End If
        ' For CODNFCancelamento = 5 the text ends with the From line, a WHERE line and the
        ' comparison against @CODNFCancelamento. The 5 itself never appears in the text and must
        ' be bound by the caller.
        Return minhaStringSQL.ToString()
    End Function

    ''' <summary>
    ''' Lists 14 columns and 14 parameters that pair up by position, so a column added or moved must
    ''' change both lists together. The key CODNF_CANCELAMENTO is bound like any other value, so the
    ''' caller supplies it rather than the statement generating it.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim minhaStringSQL As New System.Text.StringBuilder
        minhaStringSQL.AppendLine("Insert Into NF_CANCELAMENTO")
        minhaStringSQL.AppendLine("       (CODNF_CANCELAMENTO,")
        minhaStringSQL.AppendLine("        IDEMPRESA,")
        minhaStringSQL.AppendLine("        CODOPERADOR,")
        minhaStringSQL.AppendLine("        NRONF,")
        minhaStringSQL.AppendLine("        NROPEDIDO,")
        minhaStringSQL.AppendLine("        DTCANCELAMENTO,")
        minhaStringSQL.AppendLine("        MODELO,")
        minhaStringSQL.AppendLine("        SERIE,")
        minhaStringSQL.AppendLine("        CHAVENFE,")
        minhaStringSQL.AppendLine("        PROTOCOLO_CANCELAMENTO,")
        minhaStringSQL.AppendLine("        STATUSCANCELAMENTO,")
        minhaStringSQL.AppendLine("        MOTIVO,")
        minhaStringSQL.AppendLine("        CHAVE,")
        minhaStringSQL.AppendLine("        ARQUIVO_XML_CANCELAMENTO)")
        minhaStringSQL.AppendLine("Values")
        minhaStringSQL.AppendLine("       (@CODNF_CANCELAMENTO,")
        minhaStringSQL.AppendLine("        @IDEMPRESA,")
        minhaStringSQL.AppendLine("        @CODOPERADOR,")
        minhaStringSQL.AppendLine("        @NRONF,")
        minhaStringSQL.AppendLine("        @NROPEDIDO,")
        minhaStringSQL.AppendLine("        @DTCANCELAMENTO,")
        minhaStringSQL.AppendLine("        @MODELO,")
        minhaStringSQL.AppendLine("        @SERIE,")
        minhaStringSQL.AppendLine("        @CHAVENFE,")
        minhaStringSQL.AppendLine("        @PROTOCOLO_CANCELAMENTO,")
        minhaStringSQL.AppendLine("        @STATUSCANCELAMENTO,")
        minhaStringSQL.AppendLine("        @MOTIVO,")
        minhaStringSQL.AppendLine("        @CHAVE,")
        minhaStringSQL.AppendLine("        @ARQUIVO_XML_CANCELAMENTO)")
        Return minhaStringSQL.ToString()
    End Function

    ''' <summary>
    ''' Sets every column except CODNF_CANCELAMENTO, which picks the row. ARQUIVO_XML_CANCELAMENTO
    ''' is overwritten with whatever is bound, so leaving it unset replaces the stored file.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        ' Uses the same 14 parameter names as the insert, with the key in the WHERE, so one set of
        ' bindings fits both statements.
        Dim minhaStringSQL As New System.Text.StringBuilder
        minhaStringSQL.AppendLine("UPDATE  NF_CANCELAMENTO")
        minhaStringSQL.AppendLine("Set     IDEMPRESA =@IDEMPRESA,")
        minhaStringSQL.AppendLine("        CODOPERADOR =@CODOPERADOR,")
        minhaStringSQL.AppendLine("        NRONF =@NRONF,")
        minhaStringSQL.AppendLine("        NROPEDIDO =@NROPEDIDO,")
        minhaStringSQL.AppendLine("        DTCANCELAMENTO =@DTCANCELAMENTO,")
        minhaStringSQL.AppendLine("        MODELO =@MODELO,")
        minhaStringSQL.AppendLine("        SERIE =@SERIE,")
        minhaStringSQL.AppendLine("        CHAVENFE =@CHAVENFE,")
        minhaStringSQL.AppendLine("        PROTOCOLO_CANCELAMENTO =@PROTOCOLO_CANCELAMENTO,")
        minhaStringSQL.AppendLine("        STATUSCANCELAMENTO =@STATUSCANCELAMENTO,")
        minhaStringSQL.AppendLine("        MOTIVO =@MOTIVO,")
        minhaStringSQL.AppendLine("        CHAVE =@CHAVE,")
        minhaStringSQL.AppendLine("        ARQUIVO_XML_CANCELAMENTO =@ARQUIVO_XML_CANCELAMENTO")
        ' If the bound key matches no row, the statement changes nothing and does not fail.
        minhaStringSQL.AppendLine("WHERE   CODNF_CANCELAMENTO = @CODNF_CANCELAMENTO")
        Return minhaStringSQL.ToString()
    End Function

    ''' <summary>
    ''' Deletes only the rows whose CODNF_CANCELAMENTO equals the bound key. An unmatched key
    ''' deletes nothing.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        ' Needs only @CODNF_CANCELAMENTO bound. It shares that name with the update and insert but
        ' not with the select filter.
        Dim minhaStringSQL As New System.Text.StringBuilder
        minhaStringSQL.AppendLine("DELETE FROM  NF_CANCELAMENTO")
        minhaStringSQL.AppendLine("WHERE  CODNF_CANCELAMENTO = @CODNF_CANCELAMENTO")
        Return minhaStringSQL.ToString()
    End Function

End Class
