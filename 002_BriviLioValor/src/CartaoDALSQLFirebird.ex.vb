''' <summary>
''' Produces the SQL text for reading and writing rows of the CARTAO table, whose key is
''' CODVENDCARTAO. The select returns all twenty-eight columns and narrows to one key only when a
''' nonzero key is given. Insert, update and delete rely on named parameters that the caller binds
''' before running the command. The four functions share no state, and each call builds its text
''' from scratch with a StringBuilder, so the order of calls does not matter.
''' </summary>
Friend Class CartaoDALSQLFirebird
    ''' <summary>
    ''' A key of 0 means no filter and returns every CARTAO row. The ByRef argument is read but
    ''' never changed.
    ''' </summary>
    Friend Shared Function _consultarSQL(ByRef CodVendCartao As Integer) As String
        Dim minhaStringSQL As New System.Text.StringBuilder
        ' AppendLine ends each fragment with a line break, which also serves as the whitespace
        ' between SQL tokens, so fragments need no trailing spaces.
        minhaStringSQL.AppendLine("SELECT ")
        minhaStringSQL.AppendLine("        CODVENDCARTAO,")
        minhaStringSQL.AppendLine("        NROCUPOM,")
        minhaStringSQL.AppendLine("        Valor,")
        minhaStringSQL.AppendLine("        NROPARCELA,")
        minhaStringSQL.AppendLine("        IDEMPRESA,")
        minhaStringSQL.AppendLine("        DTVENDA,")
        minhaStringSQL.AppendLine("        NROPEDIDO,")
        minhaStringSQL.AppendLine("        CODOPERADORA,")
        minhaStringSQL.AppendLine("        CODCX,")
        minhaStringSQL.AppendLine("        OBS,")
        minhaStringSQL.AppendLine("        IDLOTE,")
        minhaStringSQL.AppendLine("        DTBAIXA,")
        minhaStringSQL.AppendLine("        LIBERADO,")
        minhaStringSQL.AppendLine("        CODOPBX,")
        minhaStringSQL.AppendLine("        CODOPERADOR,")
        minhaStringSQL.AppendLine("        CODPDV,")
        minhaStringSQL.AppendLine("        IDPGTO,")
        minhaStringSQL.AppendLine("        OPERADORA,")
        minhaStringSQL.AppendLine("        NROCARTAO,")
        minhaStringSQL.AppendLine("        NSU,")
        minhaStringSQL.AppendLine("        NSUHOST,")
        minhaStringSQL.AppendLine("        AUTORIZACAO,")
        minhaStringSQL.AppendLine("        TIPOCARTAO,")
        minhaStringSQL.AppendLine("        TIPOMODALIDADE,")
        minhaStringSQL.AppendLine("        CODREDE,")
        minhaStringSQL.AppendLine("        CODBANDEIRA,")
        minhaStringSQL.AppendLine("        MODALIDADEOPERADORA,")
        minhaStringSQL.AppendLine("        CHAVE")
        minhaStringSQL.AppendLine("FROM    CARTAO")

        Dim where As Boolean
        ' Example: CodVendCartao = 42 yields the column list, FROM CARTAO, WHERE and the condition
        ' line. The number 42 itself is passed as the @CodVendCartao parameter and is not written
        ' into the text.
        If CodVendCartao <> 0 Then
            If Not where Then
                minhaStringSQL.AppendLine("WHERE    ")
                where = True
            Else
                minhaStringSQL.AppendLine("         And ")
            End If
            ' The condition is qualified with the table name. Firebird folds unquoted identifiers
            ' to upper case, so Cartao.CodVendCartao refers to CARTAO.CODVENDCARTAO.
            minhaStringSQL.AppendLine("Cartao.CodVendCartao=@CodVendCartao")
        End If
        Return minhaStringSQL.ToString()
    End Function

    ''' <summary>
    ''' The column list and the parameter list both run from CODVENDCARTAO to CHAVE in the same
    ''' order, with twenty-eight entries each. The VALUES list must stay aligned with the column
    ''' list, or values land in the wrong columns.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim minhaStringSQL As New System.Text.StringBuilder
        minhaStringSQL.AppendLine("INSERT INTO CARTAO")

        ' CODVENDCARTAO is inserted from a parameter, so the caller is responsible for choosing
        ' the key value.
        minhaStringSQL.AppendLine("       (CODVENDCARTAO,")
        minhaStringSQL.AppendLine("        NROCUPOM,")
        minhaStringSQL.AppendLine("        Valor,")
        minhaStringSQL.AppendLine("        NROPARCELA,")
        minhaStringSQL.AppendLine("        IDEMPRESA,")
        minhaStringSQL.AppendLine("        DTVENDA,")
        minhaStringSQL.AppendLine("        NROPEDIDO,")
        minhaStringSQL.AppendLine("        CODOPERADORA,")
        minhaStringSQL.AppendLine("        CODCX,")
        minhaStringSQL.AppendLine("        OBS,")
        minhaStringSQL.AppendLine("        IDLOTE,")
        minhaStringSQL.AppendLine("        DTBAIXA,")
        minhaStringSQL.AppendLine("        LIBERADO,")
        minhaStringSQL.AppendLine("        CODOPBX,")
        minhaStringSQL.AppendLine("        CODOPERADOR,")
        minhaStringSQL.AppendLine("        CODPDV,")
        minhaStringSQL.AppendLine("        IDPGTO,")
        minhaStringSQL.AppendLine("        OPERADORA,")
        minhaStringSQL.AppendLine("        NROCARTAO,")
        minhaStringSQL.AppendLine("        NSU,")
        minhaStringSQL.AppendLine("        NSUHOST,")
        minhaStringSQL.AppendLine("        AUTORIZACAO,")
        minhaStringSQL.AppendLine("        TIPOCARTAO,")
        minhaStringSQL.AppendLine("        TIPOMODALIDADE,")
        minhaStringSQL.AppendLine("        CODREDE,")
        minhaStringSQL.AppendLine("        CODBANDEIRA,")
        minhaStringSQL.AppendLine("        MODALIDADEOPERADORA,")
        minhaStringSQL.AppendLine("        CHAVE)")


        ' Parameter names repeat the column names with an @ prefix, so a caller can derive each
        ' parameter name directly from its column.
        minhaStringSQL.AppendLine("VALUES")
        minhaStringSQL.AppendLine("       (@CODVENDCARTAO,")
        minhaStringSQL.AppendLine("        @NROCUPOM,")
        minhaStringSQL.AppendLine("        @Valor,")
        minhaStringSQL.AppendLine("        @NROPARCELA,")
        minhaStringSQL.AppendLine("        @IDEMPRESA,")
        minhaStringSQL.AppendLine("        @DTVENDA,")
        minhaStringSQL.AppendLine("        @NROPEDIDO,")
        minhaStringSQL.AppendLine("        @CODOPERADORA,")
        minhaStringSQL.AppendLine("        @CODCX,")
        minhaStringSQL.AppendLine("        @OBS,")
        minhaStringSQL.AppendLine("        @IDLOTE,")
        minhaStringSQL.AppendLine("        @DTBAIXA,")
        minhaStringSQL.AppendLine("        @LIBERADO,")
        minhaStringSQL.AppendLine("        @CODOPBX,")
        minhaStringSQL.AppendLine("        @CODOPERADOR,")
        minhaStringSQL.AppendLine("        @CODPDV,")
        minhaStringSQL.AppendLine("        @IDPGTO,")
        minhaStringSQL.AppendLine("        @OPERADORA,")
        minhaStringSQL.AppendLine("        @NROCARTAO,")
        minhaStringSQL.AppendLine("        @NSU,")
        minhaStringSQL.AppendLine("        @NSUHOST,")
        minhaStringSQL.AppendLine("        @AUTORIZACAO,")
        minhaStringSQL.AppendLine("        @TIPOCARTAO,")
        minhaStringSQL.AppendLine("        @TIPOMODALIDADE,")
        minhaStringSQL.AppendLine("        @CODREDE,")
        minhaStringSQL.AppendLine("        @CODBANDEIRA,")
        minhaStringSQL.AppendLine("        @MODALIDADEOPERADORA,")
        minhaStringSQL.AppendLine("        @CHAVE)")
        Return minhaStringSQL.ToString()
    End Function

    ''' <summary>
    ''' Every non-key column is overwritten, from NROCUPOM through CHAVE. A caller changing one
    ''' field must therefore bind the current values of the other twenty-six.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim minhaStringSQL As New System.Text.StringBuilder
        minhaStringSQL.AppendLine("UPDATE CARTAO")
        minhaStringSQL.AppendLine("Set    NROCUPOM =@NROCUPOM,")
        minhaStringSQL.AppendLine("       Valor =@Valor,")
        minhaStringSQL.AppendLine("       NROPARCELA =@NROPARCELA,")
        minhaStringSQL.AppendLine("       IDEMPRESA =@IDEMPRESA,")
        minhaStringSQL.AppendLine("       DTVENDA =@DTVENDA,")
        minhaStringSQL.AppendLine("       NROPEDIDO =@NROPEDIDO,")
        minhaStringSQL.AppendLine("       CODOPERADORA =@CODOPERADORA,")
        minhaStringSQL.AppendLine("       CODCX =@CODCX,")
        minhaStringSQL.AppendLine("       OBS =@OBS,")
        minhaStringSQL.AppendLine("       IDLOTE =@IDLOTE,")
        minhaStringSQL.AppendLine("       DTBAIXA =@DTBAIXA,")
        minhaStringSQL.AppendLine("       LIBERADO =@LIBERADO,")
        minhaStringSQL.AppendLine("       CODOPBX =@CODOPBX,")
        minhaStringSQL.AppendLine("       CODOPERADOR =@CODOPERADOR,")
        minhaStringSQL.AppendLine("       CODPDV =@CODPDV,")
        minhaStringSQL.AppendLine("       IDPGTO =@IDPGTO,")
        minhaStringSQL.AppendLine("       OPERADORA  =@OPERADORA,")
        minhaStringSQL.AppendLine("       NROCARTAO =@NROCARTAO,")
        minhaStringSQL.AppendLine("       NSU =@NSU,")
        minhaStringSQL.AppendLine("       NSUHOST =@NSUHOST,")
        minhaStringSQL.AppendLine("       AUTORIZACAO =@AUTORIZACAO,")
        minhaStringSQL.AppendLine("       TIPOCARTAO =@TIPOCARTAO,")
        minhaStringSQL.AppendLine("       TIPOMODALIDADE =@TIPOMODALIDADE,")
        minhaStringSQL.AppendLine("       CODREDE =@CODREDE,")
        minhaStringSQL.AppendLine("       CODBANDEIRA =@CODBANDEIRA,")
        minhaStringSQL.AppendLine("       MODALIDADEOPERADORA =@MODALIDADEOPERADORA,")
        minhaStringSQL.AppendLine("       CHAVE =@CHAVE")
        ' Only rows matching @CODVENDCARTAO change. The key itself is not in the SET list, so this
        ' text cannot renumber a row.
        minhaStringSQL.AppendLine("WHERE  CODVENDCARTAO = @CODVENDCARTAO")
        Return minhaStringSQL.ToString()
    End Function

    ''' <summary>
    ''' Deletes by key alone. A key that matches no row leaves the table unchanged, and the
    ''' statement reports no error for it.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim minhaStringSQL As New System.Text.StringBuilder
        minhaStringSQL.AppendLine("DELETE FROM  CARTAO")
        minhaStringSQL.AppendLine("WHERE  CODVENDCARTAO = @CODVENDCARTAO")
        Return minhaStringSQL.ToString()
    End Function

End Class
