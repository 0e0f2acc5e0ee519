''' <summary>
''' Builds the Firebird SQL text for the CX_VENDAS table: a select of all fourteen columns with an
''' optional key filter, and insert, update and delete statements that use named @ parameters. Each
''' function is Shared, keeps no state and returns a fresh string. The caller creates the command
''' and must bind a value for every parameter name the text contains. Insert and update list the
''' same columns, and rows are picked by CODCXVENDAS.
''' </summary>
Friend Class CaixaVendaDALSQLFirebird
    ''' <summary>
    ''' Returns every CX_VENDAS row when CodCxVendas is 0, and any other value adds a filter on that
    ''' key. The argument is only read and never written back.
    ''' </summary>
    Friend Shared Function _consultarSQL(ByRef CodCxVendas As Integer) As String
        Dim minhaStringSQL As New System.Text.StringBuilder
        minhaStringSQL.AppendLine("SELECT CODCXVENDAS,")
        minhaStringSQL.AppendLine("       NROPDV,")
        minhaStringSQL.AppendLine("       DATA,")
        minhaStringSQL.AppendLine("       CODOPERADORA,")
        minhaStringSQL.AppendLine("       NROPEDIDO,")
        minhaStringSQL.AppendLine("       OPERACAO,")
        minhaStringSQL.AppendLine("       DEBITO_CREDITO,")
        minhaStringSQL.AppendLine("       VALOR,")
        minhaStringSQL.AppendLine("       TROCO,")
        minhaStringSQL.AppendLine("       COO,")
        minhaStringSQL.AppendLine("       GNF,")
        minhaStringSQL.AppendLine("       IDEMPRESA,")
        minhaStringSQL.AppendLine("       GT,")
        minhaStringSQL.AppendLine("       CHAVE")
        minhaStringSQL.AppendLine("FROM   CX_VENDAS")

        Dim where As Boolean
        ' Example: CodCxVendas = 15 appends WHERE and then CODCXVENDAS=@CodCxVendas. The caller
        ' must still bind @CodCxVendas to 15, because the literal value never enters the text.
        If CodCxVendas <> 0 Then
            If Not where Then
                minhaStringSQL.AppendLine("WHERE    ")
                where = True
            Else
                minhaStringSQL.AppendLine("         And ")
            End If
            minhaStringSQL.AppendLine("CODCXVENDAS=@CodCxVendas")
        End If
        Return minhaStringSQL.ToString()
    End Function

    ''' <summary>
    ''' Fourteen columns are paired by position with fourteen parameters, so adding a column means
    ''' adding it to both lists at the same place. CODCXVENDAS is among them, so the caller supplies
    ''' the key rather than the statement generating it.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim minhaStringSQL As New System.Text.StringBuilder
        minhaStringSQL.AppendLine("INSERT INTO CX_VENDAS")

        minhaStringSQL.AppendLine("        (CODCXVENDAS,")
        minhaStringSQL.AppendLine("         NROPDV,")
        minhaStringSQL.AppendLine("         DATA,")
        minhaStringSQL.AppendLine("         CODOPERADORA,")
        minhaStringSQL.AppendLine("         NROPEDIDO,")
        minhaStringSQL.AppendLine("         OPERACAO,")
        minhaStringSQL.AppendLine("         DEBITO_CREDITO,")
        minhaStringSQL.AppendLine("         VALOR,")
        minhaStringSQL.AppendLine("         TROCO,")
        minhaStringSQL.AppendLine("         COO,")
        minhaStringSQL.AppendLine("         GNF,")
        minhaStringSQL.AppendLine("         IDEMPRESA,")
        minhaStringSQL.AppendLine("         GT,")
        minhaStringSQL.AppendLine("         CHAVE)")
        minhaStringSQL.AppendLine("VALUES")
        minhaStringSQL.AppendLine("        (@CODCXVENDAS,")
        minhaStringSQL.AppendLine("         @NROPDV,")
        minhaStringSQL.AppendLine("         @DATA,")
        minhaStringSQL.AppendLine("         @CODOPERADORA,")
        minhaStringSQL.AppendLine("         @NROPEDIDO,")
        minhaStringSQL.AppendLine("         @OPERACAO,")
        minhaStringSQL.AppendLine("         @DEBITO_CREDITO,")
        minhaStringSQL.AppendLine("         @VALOR,")
        minhaStringSQL.AppendLine("         @TROCO,")
        minhaStringSQL.AppendLine("         @COO,")
        minhaStringSQL.AppendLine("         @GNF,")
        minhaStringSQL.AppendLine("         @IDEMPRESA,")
        minhaStringSQL.AppendLine("         @GT,")
        minhaStringSQL.AppendLine("         @CHAVE)")

        Return minhaStringSQL.ToString()
    End Function

    ''' <summary>
    ''' Sets every column except CODCXVENDAS from its parameter, CHAVE included, so the caller must
    ''' bind all fourteen values even to change one field.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim minhaStringSQL As New System.Text.StringBuilder
        minhaStringSQL.AppendLine("UPDATE CX_VENDAS")
        minhaStringSQL.AppendLine("SET    NROPDV = @NROPDV,")
        minhaStringSQL.AppendLine("       DATA = @DATA,")
        minhaStringSQL.AppendLine("       CODOPERADORA = @CODOPERADORA,")
        minhaStringSQL.AppendLine("       NROPEDIDO = @NROPEDIDO,")
        minhaStringSQL.AppendLine("       OPERACAO = @OPERACAO,")
        minhaStringSQL.AppendLine("       DEBITO_CREDITO = @DEBITO_CREDITO,")
        minhaStringSQL.AppendLine("       VALOR = @VALOR,")
        minhaStringSQL.AppendLine("       TROCO = @TROCO,")
        minhaStringSQL.AppendLine("       COO = @COO,")
        minhaStringSQL.AppendLine("       GNF = @GNF,")
        minhaStringSQL.AppendLine("       IDEMPRESA = @IDEMPRESA,")
        minhaStringSQL.AppendLine("       GT = @GT,")
        minhaStringSQL.AppendLine("       CHAVE = @CHAVE")
        minhaStringSQL.AppendLine("WHERE  CODCXVENDAS = @CODCXVENDAS")

        Return minhaStringSQL.ToString()
    End Function

    Friend Shared Function _consultarSQLDelete() As String
        Dim minhaStringSQL As New System.Text.StringBuilder
        minhaStringSQL.AppendLine("DELETE FROM  CX_VENDAS")
        minhaStringSQL.AppendLine("WHERE  CODCXVENDAS = @CODCXVENDAS")
        Return minhaStringSQL.ToString()
    End Function

End Class
