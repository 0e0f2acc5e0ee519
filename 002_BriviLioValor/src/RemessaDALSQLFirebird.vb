' Builds the SQL text to read, insert, update and delete rows of the Remessa table, in the same
' way as the NFC builder, keyed on the ID column. Each function returns parameterised text that
' the caller fills in and runs.
Imports System.Text
Friend Class RemessaDALSQLFirebird

    '''<sumary>
    '''   Sql Consultar
    '''</sumary>
    '''<remarks>
    Friend Shared Function _consultarSQL(ByRef Id As Integer) As String

        '---------------------------------
        '   Adiciona as colunas
        '---------------------------------
        Dim _Sql As New StringBuilder
        ' Unquoted identifiers in Firebird are case-insensitive, so Id and Data here name the same
        ' columns as ID and DATA in the other statements.
        _Sql.AppendLine("SELECT ")
        _Sql.AppendLine("       Id,")
        _Sql.AppendLine("       TABELA,")
        _Sql.AppendLine("       CAMPOCHAVE,")
        _Sql.AppendLine("       CHAVE,")
        _Sql.AppendLine("       Data,")
        _Sql.AppendLine("       CODLOTE")
        _Sql.AppendLine("From   Remessa")


        '---------------------------------
        '   Adiciona os filtros
        '---------------------------------
        Dim _bJaFiltrado As Boolean

        '   Id
        If Id <> 0 Then
            ' The flag is always False at this point, so the Id filter opens the WHERE clause.
            If Not _bJaFiltrado Then
                _Sql.AppendLine("WHERE    ")
                _bJaFiltrado = True
            Else
                _Sql.AppendLine("         And ")
            End If

            ' An Id of 0 adds no filter, so the whole Remessa table is returned. Any other Id
            ' becomes a parameter bound by the caller.
            _Sql.AppendLine("Remessa.Id=@Id")
        End If

        '---------------------------------
        '   Retorna o SQL
        '---------------------------------
        Return _Sql.ToString

    End Function


    ''' <summary>
    ''' Writes all six columns, including ID, which the caller must supply.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        '---------------------------------
        '   Adiciona as colunas
        '---------------------------------
        Dim _Sql As New StringBuilder
        _Sql.AppendLine("INSERT INTO REMESSA")
        _Sql.AppendLine("        (ID,")
        _Sql.AppendLine("         TABELA,")
        _Sql.AppendLine("         CAMPOCHAVE,")
        _Sql.AppendLine("         CHAVE,")
        _Sql.AppendLine("         DATA,")
        _Sql.AppendLine("         CODLOTE)")
        ' The parameter order matches the column order one to one.
        _Sql.AppendLine("VALUES")
        _Sql.AppendLine("        (@ID,")
        _Sql.AppendLine("         @TABELA,")
        _Sql.AppendLine("         @CAMPOCHAVE,")
        _Sql.AppendLine("         @CHAVE,")
        _Sql.AppendLine("         @DATA,")
        _Sql.AppendLine("         @CODLOTE)")

        '---------------------------------
        '   Retorna o SQL
        '---------------------------------
        Return _Sql.ToString

    End Function

    ''' <summary>
    ''' Overwrites the five non-key columns of the row whose ID matches, leaving ID itself
    ''' unchanged.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        '---------------------------------
        '   Adiciona as colunas
        '---------------------------------
        Dim _Sql As New StringBuilder
        _Sql.AppendLine("UPDATE REMESSA")
        _Sql.AppendLine("SET    TABELA = @TABELA,")
        _Sql.AppendLine("       CAMPOCHAVE = @CAMPOCHAVE,")
        _Sql.AppendLine("       CHAVE = @CHAVE,")
        _Sql.AppendLine("       DATA = @DATA,")
        _Sql.AppendLine("       CODLOTE = @CODLOTE")
        _Sql.AppendLine("WHERE  ID = @ID")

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
        _Sql.AppendLine("DELETE FROM  REMESSA")
        _Sql.AppendLine("WHERE  ID = @ID")

        '---------------------------------
        '   Retorna o SQL
        '---------------------------------
        Return _Sql.ToString

    End Function

End Class
