' Builds the SQL text for reading, inserting, updating and deleting rows of the NFC table, one
' shared function per statement. Each function assembles its statement line by line in a
' StringBuilder and returns it with named @ parameters instead of values, so the caller must bind
' a value to every parameter name before running the command. All four statements revolve around
' the CODNFC column: the select filters on it only when a nonzero code is given, while update and
' delete always use it as their key. No state is kept between calls, so the functions can be
' called in any order.
Imports System.Text
Friend Class NFCDALSQLFirebird

    '''<sumary>
    '''   Sql Consultar
    '''</sumary>
    '''<remarks>
    Friend Shared Function _consultarSQL(ByRef CODNFC As Integer) As String

        '---------------------------------
        '   Adiciona as colunas
        '---------------------------------
        Dim _Sql As New StringBuilder
        ' Each AppendLine ends its fragment with a line break, so the leading commas on the
        ' following lines still form one valid column list of 25 columns.
        _Sql.AppendLine("SELECT  CODNFC")
        _Sql.AppendLine("       ,TIPO")
        _Sql.AppendLine("       ,NRONF")
        _Sql.AppendLine("       ,NROPEDIDO")
        _Sql.AppendLine("       ,DTEMISSAO")
        _Sql.AppendLine("       ,TOTALNF  ")
        _Sql.AppendLine("       ,TOTALPROD")
        _Sql.AppendLine("       ,TOTALICM ")
        _Sql.AppendLine("       ,TOTALDESC")
        _Sql.AppendLine("       ,PROC")
        _Sql.AppendLine("       ,CANCELADA")
        _Sql.AppendLine("       ,MODELO")
        _Sql.AppendLine("       ,SERIE")
        _Sql.AppendLine("       ,IDEMPRESA")
        _Sql.AppendLine("       ,CHAVENFE ")
        _Sql.AppendLine("       ,STATUSNFE")
        _Sql.AppendLine("       ,PROTOCOLO_NFE")
        _Sql.AppendLine("       ,CODVENDEDOR")
        _Sql.AppendLine("       ,DTCADASTRO")
        _Sql.AppendLine("       ,PROTOCOLO_CANCELAMENTO")
        _Sql.AppendLine("       ,ARQUIVO_XML")
        _Sql.AppendLine("       ,DTHORASAIDA")
        _Sql.AppendLine("       ,CHAVE")
        _Sql.AppendLine("       ,DTPROCESSAMENTO")
        _Sql.AppendLine("       ,IND_PGTO")
        _Sql.AppendLine("From    NFC")


        '---------------------------------
        '   Adiciona os filtros
        '---------------------------------
        Dim _bJaFiltrado As Boolean

        '   CODNFC
        If CODNFC <> 0 Then
            ' _bJaFiltrado starts as False because a Boolean local defaults to False, so this
            ' first filter always opens the WHERE clause; the And branch exists to join a later
            ' filter to one already written.
            If Not _bJaFiltrado Then
                _Sql.AppendLine("WHERE    ")
                _bJaFiltrado = True
            Else
                _Sql.AppendLine("         And ")
            End If

            ' The code value is never written into the text. For CODNFC = 5 the statement ends
            ' with the lines "WHERE" and "NFC.CODNFC=@CODNFC", and the caller binds 5 to @CODNFC.
            ' For CODNFC = 0 no WHERE is added, so every NFC row is returned.
            _Sql.AppendLine("NFC.CODNFC=@CODNFC")
        End If

        '---------------------------------
        '   Retorna o SQL
        '---------------------------------
        Return _Sql.ToString

    End Function


    ''' <summary>
    ''' Returns an INSERT that writes every column of the NFC row, including the key CODNFC, so the
    ''' caller supplies the key value itself.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        '---------------------------------
        '   Adiciona as colunas
        '---------------------------------
        Dim _Sql As New StringBuilder
        _Sql.AppendLine("INSERT INTO NFC")
        _Sql.AppendLine("     (CODNFC,")
        _Sql.AppendLine("      TIPO, ")
        _Sql.AppendLine("      NRONF,")
        _Sql.AppendLine("      NROPEDIDO,")
        _Sql.AppendLine("      DTEMISSAO,")
        _Sql.AppendLine("      TOTALNF,  ")
        _Sql.AppendLine("      TOTALPROD,")
        _Sql.AppendLine("      TOTALICM, ")
        _Sql.AppendLine("      TOTALDESC,")
        _Sql.AppendLine("      PROC, ")
        _Sql.AppendLine("      CANCELADA,")
        _Sql.AppendLine("      MODELO,   ")
        _Sql.AppendLine("      SERIE,")
        _Sql.AppendLine("      IDEMPRESA,")
        _Sql.AppendLine("      CHAVENFE, ")
        _Sql.AppendLine("      STATUSNFE,")
        _Sql.AppendLine("      PROTOCOLO_NFE,")
        _Sql.AppendLine("      CODVENDEDOR,  ")
        _Sql.AppendLine("      DTCADASTRO,")
        _Sql.AppendLine("      PROTOCOLO_CANCELAMENTO,")
        _Sql.AppendLine("      ARQUIVO_XML,")
        _Sql.AppendLine("      DTHORASAIDA,")
        _Sql.AppendLine("      CHAVE,")
        _Sql.AppendLine("      DTPROCESSAMENTO,")
        _Sql.AppendLine("      IND_PGTO) ")


        ' The 25 parameters follow the same order as the 25 columns above. A column added to one
        ' list must be added at the same position in the other, or values land in the wrong
        ' columns.
        _Sql.AppendLine("Values")
        _Sql.AppendLine("     (@CODNFC,")
        _Sql.AppendLine("      @TIPO,")
        _Sql.AppendLine("      @NRONF,")
        _Sql.AppendLine("      @NROPEDIDO,")
        _Sql.AppendLine("      @DTEMISSAO,")
        _Sql.AppendLine("      @TOTALNF,")
        _Sql.AppendLine("      @TOTALPROD,")
        _Sql.AppendLine("      @TOTALICM,")
        _Sql.AppendLine("      @TOTALDESC,")
        _Sql.AppendLine("      @PROC,")
        _Sql.AppendLine("      @CANCELADA,")
        _Sql.AppendLine("      @MODELO,")
        _Sql.AppendLine("      @SERIE,")
        _Sql.AppendLine("      @IDEMPRESA,")
        _Sql.AppendLine("      @CHAVENFE,")
        _Sql.AppendLine("      @STATUSNFE,")
        _Sql.AppendLine("      @PROTOCOLO_NFE,")
        _Sql.AppendLine("      @CODVENDEDOR,")
        _Sql.AppendLine("      @DTCADASTRO,")
        _Sql.AppendLine("      @PROTOCOLO_CANCELAMENTO,")
        _Sql.AppendLine("      @ARQUIVO_XML,  ")
        _Sql.AppendLine("      @DTHORASAIDA,  ")
        _Sql.AppendLine("      @CHAVE,")
        _Sql.AppendLine("      @DTPROCESSAMENTO,")
        _Sql.AppendLine("      @IND_PGTO)")


        '---------------------------------
        '   Retorna o SQL
        '---------------------------------
        Return _Sql.ToString

    End Function

    ''' <summary>
    ''' Returns an UPDATE that overwrites all 24 columns other than CODNFC. Any column the caller
    ''' does not mean to change must still be bound with its current value.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        '---------------------------------
        '   Adiciona as colunas
        '---------------------------------
        Dim _Sql As New StringBuilder
        _Sql.AppendLine("UPDATE NFC")
        _Sql.AppendLine("SET   TIPO =@TIPO, ")
        _Sql.AppendLine("      NRONF =@NRONF,")
        _Sql.AppendLine("      NROPEDIDO =@NROPEDIDO,")
        _Sql.AppendLine("      DTEMISSAO =@DTEMISSAO,")
        _Sql.AppendLine("      TOTALNF =@TOTALNF,")
        _Sql.AppendLine("      TOTALPROD =@TOTALPROD,")
        _Sql.AppendLine("      TOTALICM =@TOTALICM,")
        _Sql.AppendLine("      TOTALDESC =@TOTALDESC,")
        _Sql.AppendLine("      PROC =@PROC,")
        _Sql.AppendLine("      CANCELADA =@CANCELADA,")
        _Sql.AppendLine("      MODELO =@MODELO,")
        _Sql.AppendLine("      SERIE =@SERIE,")
        _Sql.AppendLine("      IDEMPRESA =@IDEMPRESA,")
        _Sql.AppendLine("      CHAVENFE =@CHAVENFE,")
        _Sql.AppendLine("      STATUSNFE =@STATUSNFE,")
        _Sql.AppendLine("      PROTOCOLO_NFE =@PROTOCOLO_NFE,")
        _Sql.AppendLine("      CODVENDEDOR =@CODVENDEDOR,")
        _Sql.AppendLine("      DTCADASTRO =@DTCADASTRO,")
        _Sql.AppendLine("      PROTOCOLO_CANCELAMENTO =@PROTOCOLO_CANCELAMENTO,")
        _Sql.AppendLine("      ARQUIVO_XML =@ARQUIVO_XML,")
        _Sql.AppendLine("      DTHORASAIDA =@DTHORASAIDA,")
        _Sql.AppendLine("      CHAVE =@CHAVE,")
        _Sql.AppendLine("      DTPROCESSAMENTO =@DTPROCESSAMENTO,")
        _Sql.AppendLine("      IND_PGTO =@IND_PGTO")
        ' The key only selects the row and is never assigned, so a row's CODNFC cannot be changed
        ' through this statement.
        _Sql.AppendLine("WHERE CODNFC = @CODNFC")

        '---------------------------------
        '   Retorna o SQL
        '---------------------------------
        Return _Sql.ToString

    End Function

    Friend Shared Function _consultarSQLDelete() As String

        '---------------------------------
        '   Adiciona as colunas
        '---------------------------------
        Dim _Sql As New StringBuilder
        _Sql.AppendLine("DELETE FROM  NFC")
        _Sql.AppendLine("WHERE  CODNFC = @CODNFC")

        '---------------------------------
        '   Retorna o SQL
        '---------------------------------
        Return _Sql.ToString

    End Function

End Class
