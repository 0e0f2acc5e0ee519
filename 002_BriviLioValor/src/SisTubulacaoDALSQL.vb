''' <summary>
''' Builds the SQL statements for the SisTubulacao table and for checks and reports built on it,
''' each returned as text to be run with bound parameters. The general SELECTs join Produto on user
''' and product code to bring in Nm_Produto and add a whole-row checksum, with a WHERE built only
''' from non-zero filters. UPDATE, DELETE and the per-row checks key rows by Cd_PessoaUsuaria and
''' Cd_SisTubulacao. Two pairs of statements stamp and later verify integrity values: a per-row
''' checksum kept in No_CheckSumPAF, and a table row count kept in CheckSumTabela.
''' </summary>
Class SisTubulacaoDALSQL
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New Text.StringBuilder()
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' A 0 in either argument drops that condition, and with both at 0 every system that has a
    ''' matching product is listed. Because of the INNER JOIN, a system whose Cd_Produto has no
    ''' Produto row for the same user is never returned.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0,
                                               Optional ByVal CdSisTubulacao As Byte = 0) As String
        Dim SQL As New Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       SisTubulacao.Cd_PessoaUsuaria,")
        SQL.AppendLine("       SisTubulacao.Cd_SisTubulacao,")
        SQL.AppendLine("       SisTubulacao.Nm_SisTubulacao,")
        SQL.AppendLine("       SisTubulacao.Cd_Produto,")
        SQL.AppendLine("       SisTubulacao.Ic_Ativo,")
        SQL.AppendLine("       SisTubulacao.Ic_Sincronizado,")
        SQL.AppendLine("       SisTubulacao.Qt_Diferenca,")
        SQL.AppendLine("       SisTubulacao.Qt_Estoque,")
        SQL.AppendLine("       SisTubulacao.Qt_EstoqueInicial,")
        SQL.AppendLine("       Produto.Nm_Produto,")
        ' BINARY_CHECKSUM(*) here covers every column of both joined tables, so an edit to the
        ' Produto row changes No_CheckSum just as an edit to the system row does.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   SisTubulacao")
        SQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = SisTubulacao.Cd_PessoaUsuaria")
        SQL.AppendLine("       And Produto.Cd_Produto = SisTubulacao.Cd_Produto")
        ' Example: CdPessoaUsuaria 3 with CdSisTubulacao 0 yields only WHERE
        ' SisTubulacao.Cd_PessoaUsuaria=@CdPessoaUsuaria. With CdSisTubulacao 2, the second
        ' condition is added after And.
        Dim adicionouWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not adicionouWhere Then
                SQL.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("SisTubulacao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdSisTubulacao <> 0 Then
            If Not adicionouWhere Then
                SQL.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("SisTubulacao.Cd_SisTubulacao=@CdSisTubulacao")
        End If
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Same statement and filter rules as _consultarSQLSelect, but both arguments are required.
    ''' They are only read, even though they are passed ByRef.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdSisTubulacao As Byte) As String
        Dim SQL As New Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       SisTubulacao.Cd_PessoaUsuaria,")
        SQL.AppendLine("       SisTubulacao.Cd_SisTubulacao,")
        SQL.AppendLine("       SisTubulacao.Nm_SisTubulacao,")
        SQL.AppendLine("       SisTubulacao.Cd_Produto,")
        SQL.AppendLine("       SisTubulacao.Ic_Ativo,")
        SQL.AppendLine("       SisTubulacao.Ic_Sincronizado,")
        SQL.AppendLine("       SisTubulacao.Qt_Diferenca,")
        SQL.AppendLine("       SisTubulacao.Qt_Estoque,")
        SQL.AppendLine("       SisTubulacao.Qt_EstoqueInicial,")
        SQL.AppendLine("       Produto.Nm_Produto,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   SisTubulacao")
        SQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = SisTubulacao.Cd_PessoaUsuaria")
        SQL.AppendLine("       And Produto.Cd_Produto = SisTubulacao.Cd_Produto")
        Dim adicionouWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not adicionouWhere Then
                SQL.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("SisTubulacao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdSisTubulacao <> 0 Then
            If Not adicionouWhere Then
                SQL.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("SisTubulacao.Cd_SisTubulacao=@CdSisTubulacao")
        End If
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Reads SisTubulacao alone, with no Produto join and no checksum. Unlike the other SELECTs, it
    ''' also finds systems whose product row is absent, and it only shows which rows match.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdSisTubulacao As Byte) As String
        Dim SQL As New Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       SisTubulacao.Cd_PessoaUsuaria,")
        SQL.AppendLine("       SisTubulacao.Cd_Produto,")
        SQL.AppendLine("       SisTubulacao.Cd_SisTubulacao,")
        SQL.AppendLine("       SisTubulacao.Ic_Ativo,")
        SQL.AppendLine("       SisTubulacao.Ic_Sincronizado,")
        SQL.AppendLine("       SisTubulacao.Nm_SisTubulacao,")
        SQL.AppendLine("       SisTubulacao.Qt_Diferenca,")
        SQL.AppendLine("       SisTubulacao.Qt_Estoque,")
        SQL.AppendLine("       SisTubulacao.Qt_EstoqueInicial")
        SQL.AppendLine("FROM   SisTubulacao")
        Dim adicionouWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not adicionouWhere Then
                SQL.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("SisTubulacao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdSisTubulacao <> 0 Then
            If Not adicionouWhere Then
                SQL.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("SisTubulacao.Cd_SisTubulacao=@CdSisTubulacao")
        End If
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Uses the same join and whole-row checksum as _consultarSQLSelect, so for the same filters
    ''' its value can be compared with the No_CheckSum read earlier. A difference shows that the
    ''' system row or its joined product row has changed.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdSisTubulacao As Byte) As String
        Dim SQL As New Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   SisTubulacao")
        SQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = SisTubulacao.Cd_PessoaUsuaria")
        SQL.AppendLine("       And Produto.Cd_Produto = SisTubulacao.Cd_Produto")
        Dim adicionouWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not adicionouWhere Then
                SQL.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("SisTubulacao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdSisTubulacao <> 0 Then
            If Not adicionouWhere Then
                SQL.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("SisTubulacao.Cd_SisTubulacao=@CdSisTubulacao")
        End If
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Inserts one row with a Cd_SisTubulacao supplied by the caller, since the statement generates
    ''' no code. No_CheckSumPAF is not set, so the per-row and table checks below will not return
    ''' zero until their stamp statements are run for the new state.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As New Text.StringBuilder
        SQL.AppendLine("INSERT INTO SisTubulacao")
        SQL.AppendLine("           (Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Cd_Produto")
        SQL.AppendLine("           ,Cd_SisTubulacao")
        SQL.AppendLine("           ,Ic_Ativo")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,Nm_SisTubulacao")
        SQL.AppendLine("           ,Qt_Diferenca")
        SQL.AppendLine("           ,Qt_Estoque")
        SQL.AppendLine("           ,Qt_EstoqueInicial)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Cd_Produto")
        SQL.AppendLine("           ,@Cd_SisTubulacao")
        SQL.AppendLine("           ,@Ic_Ativo")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@Nm_SisTubulacao")
        SQL.AppendLine("           ,@Qt_Diferenca")
        SQL.AppendLine("           ,@Qt_Estoque")
        SQL.AppendLine("           ,@Qt_EstoqueInicial)")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Updates the non-key columns of one system, identified by user and system code. Changing the
    ''' product, flags or quantities alters the inputs of the PAF row checksum, so the stored stamp
    ''' no longer matches until it is recomputed.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As New Text.StringBuilder
        SQL.AppendLine("Update SisTubulacao")
        SQL.AppendLine("SET    Cd_Produto = @Cd_Produto")
        SQL.AppendLine("      ,Ic_Ativo = @Ic_Ativo")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_SisTubulacao = @Nm_SisTubulacao")
        SQL.AppendLine("      ,Qt_Diferenca = @Qt_Diferenca")
        SQL.AppendLine("      ,Qt_Estoque = @Qt_Estoque")
        SQL.AppendLine("      ,Qt_EstoqueInicial = @Qt_EstoqueInicial")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_SisTubulacao = @Cd_SisTubulacao")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Deletes one system by its two-part key. The stored table count then exceeds the real row
    ''' count by one until _selectUpDateCheckSumDeTabelaPAFSQL runs again.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New Text.StringBuilder
        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   SisTubulacao")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_SisTubulacao = @Cd_SisTubulacao")
        Return SQL.ToString
    End Function


    ''' <summary>
    ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM of a fixed string literal together with the
    ''' product, flag and quantity columns of one system. Nm_SisTubulacao and the key columns are
    ''' not among the inputs, so renaming a system leaves the stamp valid.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("Update SisTubulacao")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_Produto")
        SQL.AppendLine("      ,Ic_Ativo")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,Qt_Diferenca")
        SQL.AppendLine("      ,Qt_Estoque")
        SQL.AppendLine("      ,Qt_EstoqueInicial)")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_SisTubulacao = @Cd_SisTubulacao")
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Despite the column name, the stored value is the plain row count of the whole SisTubulacao
    ''' table across all users. Every CheckSumTabela row whose Nm_Tabela is SisTubulacao receives
    ''' it.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM SisTubulacao)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'SisTubulacao'")
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Returns the current row count minus the stamped count as Qt_DiferencaCheckSum. With 5 rows
    ''' stamped and one added since, the result is 6 - 5 = 1, and 0 means the counts agree. With no
    ''' CheckSumTabela row for the table the subtraction yields NULL, and with more than one such
    ''' row the scalar subquery raises an error.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'SisTubulacao') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   SisTubulacao")
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Subtracts a freshly computed checksum, built from the same literal and columns in the same
    ''' order as the stamp, from the stored No_ChecksumPAF. A nonzero value shows that those columns
    ''' differ from when the stamp was taken, and a key that matches nothing returns no row. The
    ''' column list must stay identical in both statements.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_Produto")
        SQL.AppendLine("      ,Ic_Ativo")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,Qt_Diferenca")
        SQL.AppendLine("      ,Qt_Estoque")
        SQL.AppendLine("      ,Qt_EstoqueInicial)")
        SQL.AppendLine("FROM   SisTubulacao")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_SisTubulacao = @Cd_SisTubulacao")
        Return SQL.ToString
    End Function

    Friend Shared Function _conciliacaoEstoqueSisTubulacaoSQL() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("SELECT A.Cd_SisTubulacao,")
        SQL.AppendLine("       B.Nm_Produto,")
        SQL.AppendLine("       (SELECT Isnull(COUNT(*),0)")
        SQL.AppendLine("        FROM   ConciliacaoEstoqueSisTubulacao C")
        SQL.AppendLine("        WHERE  C.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
        SQL.AppendLine("               And C.Cd_SisTubulacao = A.Cd_SisTubulacao")
        SQL.AppendLine("               And Convert(Date,C.Dt_Conciliacao) = @DtConciliacao) As Qt_Conciliacao")
        SQL.AppendLine("FROM   SisTubulacao A")
        SQL.AppendLine("       INNER JOIN Produto B On B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And B.Cd_Produto = A.Cd_Produto")
        SQL.AppendLine("WHERE  B.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And A.Ic_Ativo = 1")
        Return SQL.ToString
    End Function

    Friend Shared Function _sistemasDeTubulacaoDoProdutoSQL(Optional CdSisTubulacao As Integer = 0) As String
        Dim SQL As New Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       SisTubulacao.Cd_PessoaUsuaria,")
        SQL.AppendLine("       SisTubulacao.Cd_SisTubulacao,")
        SQL.AppendLine("       SisTubulacao.Nm_SisTubulacao,")
        SQL.AppendLine("       SisTubulacao.Cd_Produto,")
        SQL.AppendLine("       Produto.Nm_Produto,")
        SQL.AppendLine("       SisTubulacao.Ic_Ativo,")
        SQL.AppendLine("       SisTubulacao.Qt_Diferenca,")
        SQL.AppendLine("       SisTubulacao.Qt_Estoque,")
        SQL.AppendLine("       SisTubulacao.Qt_EstoqueInicial,")
        SQL.AppendLine("       IsNull((SELECT SUM(Qt_Capacidade) FROM Tanque WHERE Cd_PessoaUsuaria = SisTubulacao.Cd_PessoaUsuaria And Cd_SisTubulacao = SisTubulacao.Cd_SisTubulacao),0) As SomaDeQt_Capacidade")
        SQL.AppendLine("FROM   SisTubulacao")
        SQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = SisTubulacao.Cd_PessoaUsuaria")
        SQL.AppendLine("                          And Produto.Cd_Produto = SisTubulacao.Cd_Produto")
        SQL.AppendLine("WHERE  SisTubulacao.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And SisTubulacao.Cd_Produto = @CdProduto")
        If CdSisTubulacao <> 0 Then SQL.AppendLine("       And SisTubulacao.Cd_SisTubulacao = @CdSisTubulacao")
        ' A system with Ic_Ativo 0 is still included when it has a Kardex movement on the @DtLmc
        ' date, compared without the time part. An inactive system with no movement that day is
        ' left out.
        SQL.AppendLine("       And (SisTubulacao.Ic_Ativo <> 0 " &
                       " Or Exists(SELECT * FROM Kardex WHERE Kardex.Cd_PessoaUsuaria = SisTubulacao.Cd_PessoaUsuaria And Kardex.Cd_SisTubulacao = SisTubulacao.Cd_SisTubulacao And Convert(Date,Kardex.Dt_Movimento) = @DtLmc))")
        SQL.AppendLine("")
        Return SQL.ToString
    End Function
End Class
