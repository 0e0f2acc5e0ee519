' Produces SQL Server command text for the ConciliacaoEstoqueSisTubulacao table as strings.
' Nothing here opens a connection or binds values, so each caller must attach parameters whose
' names match the placeholders in the returned text. The four SELECT builders share one filtering
' scheme: a key argument left at its default adds no condition, the first one supplied opens the
' WHERE clause, and later ones are joined with And. Insert, update and delete take the whole
' three-column key as parameters. The CheckSumTabela queries store a row count for the table and
' compare it with the live count.
Option Strict On

Imports System.Text

''' <summary>
''' Holds only Shared functions and no fields, so the builders can be called in any order without
''' setup.
''' </summary>
Friend Class ConciliacaoEstoqueSisTubulacaoDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim stbSQL As New StringBuilder

        Return stbSQL.ToString

    End Function

    ''' <summary>
    ''' Lists reconciliation rows with the name of the employee in Cd_FuncionarioFez, narrowed by
    ''' any mix of the three key columns. Each optional argument defaults to Nothing and is tested
    ''' with &lt;&gt; Nothing, so a value of 0, or Date.MinValue for the date, counts as absent.
    ''' Calling with CdSisTubulacao = 0 adds no Cd_SisTubulacao filter at all. Calling with no
    ''' arguments returns every row that has a matching Pessoa.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = Nothing,
                                               Optional ByVal CdSisTubulacao As Byte = Nothing,
                                               Optional ByVal DtConciliacao As Date = Nothing) As String
        Dim stbSQL As New StringBuilder

        stbSQL.AppendLine("SELECT ")
        stbSQL.AppendLine("       ConciliacaoEstoqueSisTubulacao.Cd_PessoaUsuaria,")
        stbSQL.AppendLine("       ConciliacaoEstoqueSisTubulacao.Cd_SisTubulacao,")
        stbSQL.AppendLine("       ConciliacaoEstoqueSisTubulacao.Dt_Conciliacao,")
        stbSQL.AppendLine("       ConciliacaoEstoqueSisTubulacao.Cd_FuncionarioFez,")
        stbSQL.AppendLine("       ConciliacaoEstoqueSisTubulacao.Ic_Sincronizado,")
        stbSQL.AppendLine("       ConciliacaoEstoqueSisTubulacao.Qt_Diferenca,")
        stbSQL.AppendLine("       Pessoa.Nm_Pessoa As Nm_FuncionarioFez,")
        ' BINARY_CHECKSUM(*) covers every column of both joined tables, so the value also changes
        ' when the employee's Pessoa row changes, not only when the reconciliation row does.
        stbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        stbSQL.AppendLine("FROM   ConciliacaoEstoqueSisTubulacao")
        ' The inner join drops any reconciliation row whose Cd_FuncionarioFez has no Pessoa row.
        stbSQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = ConciliacaoEstoqueSisTubulacao.Cd_FuncionarioFez")

        ' Starts False. The first condition appended writes WHERE and sets it, so each later
        ' condition is prefixed with And instead. Tracing CdPessoaUsuaria = 7 with DtConciliacao
        ' set yields WHERE, the Cd_PessoaUsuaria test, And, then the Dt_Conciliacao test, with the
        ' Cd_SisTubulacao block skipped.
        Dim IniciouWhere As Boolean

        If (CdPessoaUsuaria <> Nothing) Then

            If (IniciouWhere = False) Then
                stbSQL.AppendLine("WHERE    ")
                IniciouWhere = True
            Else
                stbSQL.AppendLine("         And ")
            End If

            ' Placeholder names in the selects carry no underscore (@CdPessoaUsuaria), unlike the
            ' insert, update and delete texts below, so the caller must bind each name in the form
            ' the chosen text uses.
            stbSQL.AppendLine("ConciliacaoEstoqueSisTubulacao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If (CdSisTubulacao <> Nothing) Then

            If (IniciouWhere = False) Then
                stbSQL.AppendLine("WHERE    ")
                IniciouWhere = True
            Else
                stbSQL.AppendLine("         And ")
            End If

            stbSQL.AppendLine("ConciliacaoEstoqueSisTubulacao.Cd_SisTubulacao=@CdSisTubulacao")
        End If

        If (DtConciliacao <> Nothing) Then

            If (IniciouWhere = False) Then
                stbSQL.AppendLine("WHERE    ")
                IniciouWhere = True
            Else
                stbSQL.AppendLine("         And ")
            End If

            stbSQL.AppendLine("ConciliacaoEstoqueSisTubulacao.Dt_Conciliacao=@DtConciliacao")
        End If

        Return stbSQL.ToString

    End Function

    ''' <summary>
    ''' Builds the same text as _consultarSQLSelect, but the three arguments are required. They are
    ''' only read to decide which conditions appear, and the ByRef values are not assigned here. The
    ''' same zero-means-absent rule applies, so all three must be nonzero for the query to be
    ''' narrowed to a single key.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                           ByRef CdSisTubulacao As Byte,
                                           ByRef DtConciliacao As Date) As String
        Dim stbSQL As New StringBuilder

        stbSQL.AppendLine("SELECT ")
        stbSQL.AppendLine("       ConciliacaoEstoqueSisTubulacao.Cd_PessoaUsuaria,")
        stbSQL.AppendLine("       ConciliacaoEstoqueSisTubulacao.Cd_SisTubulacao,")
        stbSQL.AppendLine("       ConciliacaoEstoqueSisTubulacao.Dt_Conciliacao,")
        stbSQL.AppendLine("       ConciliacaoEstoqueSisTubulacao.Cd_FuncionarioFez,")
        stbSQL.AppendLine("       ConciliacaoEstoqueSisTubulacao.Ic_Sincronizado,")
        stbSQL.AppendLine("       ConciliacaoEstoqueSisTubulacao.Qt_Diferenca,")
        stbSQL.AppendLine("       Pessoa.Nm_Pessoa As Nm_FuncionarioFez,")
        stbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        stbSQL.AppendLine("FROM   ConciliacaoEstoqueSisTubulacao")
        stbSQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = ConciliacaoEstoqueSisTubulacao.Cd_FuncionarioFez")

        Dim IniciouWhere As Boolean

        If (CdPessoaUsuaria <> Nothing) Then

            If (IniciouWhere = False) Then
                stbSQL.AppendLine("WHERE    ")
                IniciouWhere = True
            Else
                stbSQL.AppendLine("         And ")
            End If

            stbSQL.AppendLine("ConciliacaoEstoqueSisTubulacao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If (CdSisTubulacao <> Nothing) Then

            If (IniciouWhere = False) Then
                stbSQL.AppendLine("WHERE    ")
                IniciouWhere = True
            Else
                stbSQL.AppendLine("         And ")
            End If

            stbSQL.AppendLine("ConciliacaoEstoqueSisTubulacao.Cd_SisTubulacao=@CdSisTubulacao")
        End If

        If (DtConciliacao <> Nothing) Then

            If (IniciouWhere = False) Then
                stbSQL.AppendLine("WHERE    ")
                IniciouWhere = True
            Else
                stbSQL.AppendLine("         And ")
            End If

            stbSQL.AppendLine("ConciliacaoEstoqueSisTubulacao.Dt_Conciliacao=@DtConciliacao")

        End If

        Return stbSQL.ToString

    End Function

    ''' <summary>
    ''' Selects the six stored columns straight from the table, without the Pessoa join or a
    ''' checksum. Unlike the other selects, it still finds a row whose Cd_FuncionarioFez has no
    ''' matching Pessoa. Filters follow the same WHERE/And scheme and zero-means-absent rule.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                            ByRef CdSisTubulacao As Byte,
                                            ByRef DtConciliacao As Date) As String
        Dim stbSQL As New StringBuilder

        stbSQL.AppendLine("SELECT ")
        stbSQL.AppendLine("       ConciliacaoEstoqueSisTubulacao.Cd_PessoaUsuaria,")
        stbSQL.AppendLine("       ConciliacaoEstoqueSisTubulacao.Cd_FuncionarioFez,")
        stbSQL.AppendLine("       ConciliacaoEstoqueSisTubulacao.Cd_SisTubulacao,")
        stbSQL.AppendLine("       ConciliacaoEstoqueSisTubulacao.Dt_Conciliacao,")
        stbSQL.AppendLine("       ConciliacaoEstoqueSisTubulacao.Ic_Sincronizado,")
        stbSQL.AppendLine("       ConciliacaoEstoqueSisTubulacao.Qt_Diferenca")
        stbSQL.AppendLine("FROM   ConciliacaoEstoqueSisTubulacao")

        Dim IniciouWhere As Boolean

        If (CdPessoaUsuaria <> Nothing) Then

            If (IniciouWhere = False) Then
                stbSQL.AppendLine("WHERE    ")
                IniciouWhere = True
            Else
                stbSQL.AppendLine("         And ")
            End If

            stbSQL.AppendLine("ConciliacaoEstoqueSisTubulacao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If (CdSisTubulacao <> Nothing) Then

            If (IniciouWhere = False) Then
                stbSQL.AppendLine("WHERE    ")
                IniciouWhere = True
            Else
                stbSQL.AppendLine("         And ")
            End If

            stbSQL.AppendLine("ConciliacaoEstoqueSisTubulacao.Cd_SisTubulacao=@CdSisTubulacao")
        End If

        If (DtConciliacao <> Nothing) Then

            If (IniciouWhere = False) Then
                stbSQL.AppendLine("WHERE    ")
                IniciouWhere = True
            Else
                stbSQL.AppendLine("         And ")
            End If

            stbSQL.AppendLine("ConciliacaoEstoqueSisTubulacao.Dt_Conciliacao=@DtConciliacao")

        End If

        Return stbSQL.ToString

    End Function

    ''' <summary>
    ''' Returns only BINARY_CHECKSUM(*), computed over the same join as the full selects. For the
    ''' same row it yields the same number as their No_CheckSum column, and rows without a matching
    ''' Pessoa give no result.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                                     ByRef CdSisTubulacao As Byte,
                                                     ByRef DtConciliacao As Date) As String
        Dim stbSQL As New StringBuilder

        stbSQL.AppendLine("SELECT ")
        stbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        stbSQL.AppendLine("FROM   ConciliacaoEstoqueSisTubulacao")
        stbSQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = ConciliacaoEstoqueSisTubulacao.Cd_FuncionarioFez")

        Dim IniciouWhere As Boolean

        If (CdPessoaUsuaria <> Nothing) Then

            If (IniciouWhere = False) Then
                stbSQL.AppendLine("WHERE    ")
                IniciouWhere = True
            Else
                stbSQL.AppendLine("         And ")
            End If

            stbSQL.AppendLine("ConciliacaoEstoqueSisTubulacao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If (CdSisTubulacao <> Nothing) Then

            If (IniciouWhere = False) Then
                stbSQL.AppendLine("WHERE    ")
                IniciouWhere = True
            Else
                stbSQL.AppendLine("         And ")
            End If

            stbSQL.AppendLine("ConciliacaoEstoqueSisTubulacao.Cd_SisTubulacao=@CdSisTubulacao")
        End If

        If (DtConciliacao <> Nothing) Then

            If (IniciouWhere = False) Then
                stbSQL.AppendLine("WHERE    ")
                IniciouWhere = True
            Else
                stbSQL.AppendLine("         And ")
            End If

            stbSQL.AppendLine("ConciliacaoEstoqueSisTubulacao.Dt_Conciliacao=@DtConciliacao")
        End If

        Return stbSQL.ToString

    End Function

    ''' <summary>
    ''' Parameter names mirror the column names with underscores. All six must be bound, since every
    ''' column in the list is given a parameter.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim stbSQL As New StringBuilder

        stbSQL.AppendLine("INSERT INTO ConciliacaoEstoqueSisTubulacao")
        stbSQL.AppendLine("           (Cd_FuncionarioFez")
        stbSQL.AppendLine("           ,Cd_PessoaUsuaria")
        stbSQL.AppendLine("           ,Cd_SisTubulacao")
        stbSQL.AppendLine("           ,Dt_Conciliacao")
        stbSQL.AppendLine("           ,Ic_Sincronizado")
        stbSQL.AppendLine("           ,Qt_Diferenca)")
        stbSQL.AppendLine("VALUES")
        stbSQL.AppendLine("           (@Cd_FuncionarioFez")
        stbSQL.AppendLine("           ,@Cd_PessoaUsuaria")
        stbSQL.AppendLine("           ,@Cd_SisTubulacao")
        stbSQL.AppendLine("           ,@Dt_Conciliacao")
        stbSQL.AppendLine("           ,@Ic_Sincronizado")
        stbSQL.AppendLine("           ,@Qt_Diferenca)")

        Return stbSQL.ToString

    End Function

    ''' <summary>
    ''' Locates the row by the full three-column key and rewrites only the three non-key columns.
    ''' The key itself cannot be changed through this text, and a key with no row updates nothing
    ''' without raising an error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim stbSQL As New StringBuilder

        stbSQL.AppendLine("Update ConciliacaoEstoqueSisTubulacao")
        stbSQL.AppendLine("SET    Cd_FuncionarioFez = @Cd_FuncionarioFez")
        stbSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        stbSQL.AppendLine("      ,Qt_Diferenca = @Qt_Diferenca")
        stbSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        stbSQL.AppendLine("       And Cd_SisTubulacao = @Cd_SisTubulacao")
        stbSQL.AppendLine("       And Dt_Conciliacao = @Dt_Conciliacao")

        Return stbSQL.ToString

    End Function

    ''' <summary>
    ''' Removes the row matching all three key parameters. Afterwards the stored count in
    ''' CheckSumTabela no longer matches until _selectUpDateCheckSumDeTabelaPAFSQL runs again.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim stbSQL As New StringBuilder

        stbSQL.AppendLine("DELETE ")
        stbSQL.AppendLine("FROM   ConciliacaoEstoqueSisTubulacao")
        stbSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        stbSQL.AppendLine("       And Cd_SisTubulacao = @Cd_SisTubulacao")
        stbSQL.AppendLine("       And Dt_Conciliacao = @Dt_Conciliacao")

        Return stbSQL.ToString

    End Function

    ''' <summary>
    ''' Writes No_CheckSumPAF for the row picked by the three key parameters, from a BINARY_CHECKSUM
    ''' built on a literal and the three non-key columns. It uses the same underscore parameter
    ''' names as the update and delete texts.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim stbSQL As New StringBuilder

        stbSQL.AppendLine("Update ConciliacaoEstoqueSisTubulacao")
        stbSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Cd_FuncionarioFez")
        stbSQL.AppendLine("      ,Ic_Sincronizado")
        stbSQL.AppendLine("      ,Qt_Diferenca")
        stbSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        stbSQL.AppendLine("       And Cd_SisTubulacao = @Cd_SisTubulacao")
        stbSQL.AppendLine("       And Dt_Conciliacao = @Dt_Conciliacao")

        Return stbSQL.ToString

    End Function

    ''' <summary>
    ''' Stores the table's current row count, not a hash, as No_CheckSum in the CheckSumTabela row
    ''' named for this table. If that row does not exist, nothing is updated. With 12 reconciliation
    ''' rows the stored value becomes 12.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim stbSQL As New StringBuilder

        stbSQL.AppendLine("UPDATE CheckSumTabela")
        stbSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ConciliacaoEstoqueSisTubulacao)")
        stbSQL.AppendLine("WHERE  Nm_Tabela = 'ConciliacaoEstoqueSisTubulacao'")

        Return stbSQL.ToString

    End Function

    ''' <summary>
    ''' Subtracts the stored count from the live count, so 0 means they agree. With 12 rows and a
    ''' stored 12 the result is 0. One insert since the last table update gives 13 - 12 = 1, and one
    ''' delete gives -1. A missing CheckSumTabela row makes the subquery NULL, and so the result is
    ''' NULL.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim stbSQL As New StringBuilder

        stbSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        stbSQL.AppendLine("                             FROM   CheckSumTabela")
        stbSQL.AppendLine("                            WHERE  Nm_Tabela = 'ConciliacaoEstoqueSisTubulacao') As Qt_DiferencaCheckSum")
        stbSQL.AppendLine("FROM   ConciliacaoEstoqueSisTubulacao")

        Return stbSQL.ToString

    End Function

    ''' <summary>
    ''' Subtracts from the stored No_ChecksumPAF a checksum built from the same literal and columns
    ''' as _selectUpDateCheckSumDeRegistroPAFSQL. It is keyed by the same three underscore-named
    ''' parameters, so both texts address the same row.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim stbSQL As New StringBuilder

        stbSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Cd_FuncionarioFez")
        stbSQL.AppendLine("      ,Ic_Sincronizado")
        stbSQL.AppendLine("      ,Qt_Diferenca")
        stbSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        stbSQL.AppendLine("       And Cd_SisTubulacao = @Cd_SisTubulacao")
        stbSQL.AppendLine("       And Dt_Conciliacao = @Dt_Conciliacao")

        Return stbSQL.ToString

    End Function

End Class
