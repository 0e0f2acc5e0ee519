' Builds parameterized SQL Server command text for the ControleDeSincronizacao table, where each
' row is named by Nm_Tabela and holds the counters No_UltimaAtualizacao,
' No_UltimaAtualizacaoEnviada and No_UltimaAtualizacaoRecebida. The select builders add optional
' conditions through the same flag-driven WHERE/And pattern, and a blank table name or a zero
' counter means no filter. Insert, update and delete address a row by exact Nm_Tabela, while the
' selects match the name with LIKE. Further builders count the rows at a given update number, and
' they store and later compare this table's row count through CheckSumTabela.
Imports System.Text

Friend Class ControleDeSincronizacaoDALSQL
    '
    ' - FUNÇÕES:
    '       consultarSQLSelectIdentificador: Retorna instrução SQL que consulta o IDENTIFICADOR de uma coleção
    '       consultarSQLSelect: Retorna instrução SQL que consulta o Objeto dto
    '       consultarSQLInsert: Retorna instrução SQL que insere o Objeto dto
    '       consultarSQLUpdate: Retorna instrução SQL que faz update do Objeto dto
    '       consultarSQLDelete: Retorna instrução SQL que apaga o Objeto dto
    '

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        '
        ' - DESCRIÇÃO: Retorna Instrução SQL que consulta o Identificador Interno do Objeto Dto 
        '
        ' - RETORNO: A instrução SQL
        '

        Dim sql As New StringBuilder

        Return sql.ToString

    End Function

    ''' <summary>
    ''' A blank NmTabela (after Trim) and zero counters skip their conditions. NmTabela must not be
    ''' Nothing, because Trim is called on it directly. Example: NmTabela 'PROD%', range 3 to 9,
    ''' enviada 0 and recebida 4 give WHERE on the name, And on the range, then And on the recebida
    ''' test.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal NmTabela As String = "", Optional ByVal NoUltimaAtualizacaoInicial As Integer = 0, Optional ByVal NoUltimaAtualizacaoFinal As Integer = 0, Optional ByVal NoUltimaAtualizacaoEnviada As Integer = 0, Optional ByVal NoUltimaAtualizacaoRecebida As Integer = 0) As String
        '
        '- DESCRIÇÃO: Retorna Instrução SQL que Consulta a Coleção de Objsto TDBControleDeSincronizacaoDTO
        '
        '
        Dim sql As New StringBuilder
        Dim clausulaWhere As Boolean

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ControleDeSincronizacao.Nm_Tabela,")
        sql.AppendLine("       ControleDeSincronizacao.No_UltimaAtualizacao,")
        sql.AppendLine("       ControleDeSincronizacao.No_UltimaAtualizacaoEnviada,")
        sql.AppendLine("       ControleDeSincronizacao.No_UltimaAtualizacaoRecebida,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ControleDeSincronizacao")

        If NmTabela.Trim <> "" Then

            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")

                clausulaWhere = True
            Else
                sql.AppendLine("         And ")

            End If
            ' The column is upper-cased before the LIKE comparison, and the caller's @NmTabela
            ' value serves as the pattern, so any % or _ wildcards in that value take effect.
            sql.AppendLine("Upper(ControleDeSincronizacao.Nm_Tabela) Like @NmTabela")

        End If

        ' The range needs both bounds to be non-zero; if only one is set, no condition on
        ' No_UltimaAtualizacao is added. Between includes both ends, so the range 3 to 9 matches 3
        ' and 9.
        If NoUltimaAtualizacaoInicial <> 0 And NoUltimaAtualizacaoFinal <> 0 Then

            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")

                clausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ControleDeSincronizacao.No_UltimaAtualizacao Between @NoUltimaAtualizacaoInicial AND @NoUltimaAtualizacaoFinal")
        End If

        If NoUltimaAtualizacaoEnviada <> 0 Then

            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")

                clausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ControleDeSincronizacao.No_UltimaAtualizacaoEnviada=@NoUltimaAtualizacaoEnviada")

        End If

        If NoUltimaAtualizacaoRecebida <> 0 Then

            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")

                clausulaWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ControleDeSincronizacao.No_UltimaAtualizacaoRecebida=@NoUltimaAtualizacaoRecebida")

        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Filters only by table name, using the same LIKE test as the collection query, so a pattern
    ''' with wildcards can return several rows. The ByRef argument is only read.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef NmTabela As String) As String
        '
        '- DESCRIÇÃO: Retorna Instrução SQL que Consulta o Objeto TDBControleDeSincronizacaoDTO
        '
        '
        Dim sql As New StringBuilder
        Dim clausulaWhere As Boolean

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ControleDeSincronizacao.Nm_Tabela,")
        sql.AppendLine("       ControleDeSincronizacao.No_UltimaAtualizacao,")
        sql.AppendLine("       ControleDeSincronizacao.No_UltimaAtualizacaoEnviada,")
        sql.AppendLine("       ControleDeSincronizacao.No_UltimaAtualizacaoRecebida,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ControleDeSincronizacao")

        If NmTabela.Trim <> "" Then

            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")

                clausulaWhere = True
            Else
                sql.AppendLine("         And ")

            End If
            sql.AppendLine("Upper(ControleDeSincronizacao.Nm_Tabela) Like @NmTabela")

        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Builds the same query as _obterSQLSelect without the checksum column, which leaves only the
    ''' table's four fields.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef NmTabela As String) As String
        '
        '- DESCRIÇÃO: Retorna Instrução SQL que Consulta o Objeto TDBControleDeSincronizacaoDTO
        '
        '
        Dim sql As New StringBuilder
        Dim clausulaWhere As Boolean

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ControleDeSincronizacao.Nm_Tabela,")
        sql.AppendLine("       ControleDeSincronizacao.No_UltimaAtualizacao,")
        sql.AppendLine("       ControleDeSincronizacao.No_UltimaAtualizacaoEnviada,")
        sql.AppendLine("       ControleDeSincronizacao.No_UltimaAtualizacaoRecebida")
        sql.AppendLine("FROM   ControleDeSincronizacao")

        If NmTabela.Trim <> "" Then

            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")

                clausulaWhere = True
            Else
                sql.AppendLine("         And ")

            End If
            sql.AppendLine("Upper(ControleDeSincronizacao.Nm_Tabela) Like @NmTabela")

        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns only BINARY_CHECKSUM(*) for each row that matches the name pattern. A blank name
    ''' returns one checksum for every row in the table.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef NmTabela As String) As String
        '
        ' - DESCRIÇÃO: Retorna Instrução SQL que obtém o No_CheckSum de um banco com o objetivo de comparar tabelas pertencentes a bancos de dados distintos
        '
        '
        Dim sql As New StringBuilder
        Dim clausulaWhere As Boolean

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ControleDeSincronizacao")

        If NmTabela.Trim <> "" Then

            If Not clausulaWhere Then
                sql.AppendLine("WHERE    ")

                clausulaWhere = True
            Else
                sql.AppendLine("         And ")

            End If
            sql.AppendLine("Upper(ControleDeSincronizacao.Nm_Tabela) Like @NmTabela")

        End If

        Return sql.ToString
    End Function

    Friend Shared Function _consultarSQLInsert() As String
        '
        '- DESCRIÇÃO: Retorna instrução SQL que insere o Objeto
        '
        ' - RETORNO: A instrução SQL
        '
        '
        Dim sql As New StringBuilder

        sql.AppendLine("INSERT INTO ControleDeSincronizacao")
        sql.AppendLine("           (Nm_Tabela")
        sql.AppendLine("           ,No_UltimaAtualizacao")
        sql.AppendLine("           ,No_UltimaAtualizacaoEnviada")
        sql.AppendLine("           ,No_UltimaAtualizacaoRecebida)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Nm_Tabela")
        sql.AppendLine("           ,@No_UltimaAtualizacao")
        sql.AppendLine("           ,@No_UltimaAtualizacaoEnviada")
        sql.AppendLine("           ,@No_UltimaAtualizacaoRecebida)")

        Return sql.ToString

    End Function
    Friend Shared Function _consultarSQLUpdate() As String
        '
        '- DESCRIÇÃO: Retorna instrução SQL que faz update do Objeto
        '
        ' - RETORNO: A instrução SQL
        '
        '
        Dim sql As New StringBuilder

        sql.AppendLine("Update ControleDeSincronizacao")
        sql.AppendLine("SET    No_UltimaAtualizacao = @No_UltimaAtualizacao")
        sql.AppendLine("      ,No_UltimaAtualizacaoEnviada = @No_UltimaAtualizacaoEnviada")
        sql.AppendLine("      ,No_UltimaAtualizacaoRecebida = @No_UltimaAtualizacaoRecebida")
        sql.AppendLine("WHERE  Nm_Tabela = @Nm_Tabela")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Deletes by exact Nm_Tabela; a name that matches no row deletes nothing.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        '
        ' - DESCRIÇÃO: Retorna instrução SQL que apaga o Objeto
        '
        ' - RETORNO: A instrução SQL
        '
        '
        Dim sql As New StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   ControleDeSincronizacao")
        sql.AppendLine("WHERE  Nm_Tabela = @Nm_Tabela")

        Return sql.ToString
    End Function

    Friend Shared Function ConsultarSQLQtTabelasAtualizadasNoControleDeSincronizacao() As String
        Dim sql As New StringBuilder
        sql.AppendLine("Select Count(*) As Qt_TabelasAtualizadas")
        sql.AppendLine("From   ControleDeSincronizacao")
        sql.AppendLine("Where  No_UltimaAtualizacao = @NoUltimaAtualizacao")
        Return sql.ToString
    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim _sql As New StringBuilder
        _sql.AppendLine("Update ControleDeSincronizacao")
        _sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Nm_Tabela")
        _sql.AppendLine("      ,No_UltimaAtualizacao")
        _sql.AppendLine("      ,No_UltimaAtualizacaoEnviada")
        _sql.AppendLine("      ,No_UltimaAtualizacaoRecebida")
        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Stores the current number of ControleDeSincronizacao rows as No_CheckSum in the
    ''' CheckSumTabela row named 'ControleDeSincronizacao', and updates nothing if that row is
    ''' missing. _selectValidarCheckSumDeTabelaPAFSQL compares the live count against this stored
    ''' value, so the two agree only if this has run since the last insert or delete.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim _sql As New StringBuilder
        _sql.AppendLine("UPDATE CheckSumTabela")
        _sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ControleDeSincronizacao)")
        _sql.AppendLine("WHERE  Nm_Tabela = 'ControleDeSincronizacao'")
        Return _sql.ToString
    End Function

    ''' <summary>
    ''' Subtracts the stored count from the live row count and returns the result as
    ''' Qt_DiferencaCheckSum, where 0 means the counts match; for example, 12 live rows against a
    ''' stored 10 gives 2. If CheckSumTabela has no row for this table, the subquery yields NULL and
    ''' so does the difference.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim _sql As New StringBuilder
        _sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        _sql.AppendLine("                             FROM   CheckSumTabela")
        _sql.AppendLine("                            WHERE  Nm_Tabela = 'ControleDeSincronizacao') As Qt_DiferencaCheckSum")
        _sql.AppendLine("FROM   ControleDeSincronizacao")
        Return _sql.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim _sql As New StringBuilder
        _sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Nm_Tabela")
        _sql.AppendLine("      ,No_UltimaAtualizacao")
        _sql.AppendLine("      ,No_UltimaAtualizacaoEnviada")
        _sql.AppendLine("      ,No_UltimaAtualizacaoRecebida")
        Return _sql.ToString
    End Function

End Class
