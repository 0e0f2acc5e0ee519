''' <summary>
''' Builds the SQL Server command texts for the InventarioDeEstoque table, whose rows are identified
''' by Cd_InventarioDeEstoque together with Cd_PessoaUsuaria, and returns them for the caller to run
''' with matching parameters. A caller can take a new code from the shared SequenciadorGeral
''' counter, then insert, read, update or delete rows by that key pair. The read queries add WHERE
''' or And for each filter whose argument differs from its type's default, and turn No_Andamento
''' into a readable stage label. A last group keeps and checks integrity values: a row count stored
''' in CheckSumTabela and a per-row checksum in No_CheckSumPAF.
''' </summary>
Friend Class InventarioDeEstoqueDALSQL

#Region "Consultar"

    ''' <summary>
    ''' Returns a batch of two statements in which the SELECT reads the counter before the UPDATE
    ''' advances it, so each run hands out the present value and leaves the next one ready.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New Text.StringBuilder()

        ' The code is the counter's text followed by the text of Parametro.No_BD, read back as an
        ' integer: counter 12 and No_BD 3 give '12' + '3' = '123', so 123. A concatenation beyond
        ' the Integer range makes the conversion fail. Parametro is listed without a join
        ' condition, so each of its rows yields one result row.
        SQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        SQL.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_InventarioDeEstoque'")
        ' Increments after the read, so in the example above the next call sees counter 13 and
        ' returns 133.
        SQL.AppendLine("UPDATE SequenciadorGeral ")
        SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_InventarioDeEstoque'")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Every filter is optional and is left out when its argument equals its type's default: 0 for
    ''' the codes and the zero Date for the times. A code of 0 therefore cannot be searched for.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdInventarioDeEstoque As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal HrGeracaoInicial As Date = Nothing, Optional ByVal HrGeracaoFinal As Date = Nothing) As String
        Dim SQL As New Text.StringBuilder()

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       InventarioDeEstoque.Cd_InventarioDeEstoque,")
        SQL.AppendLine("       InventarioDeEstoque.Cd_PessoaUsuaria,")
        SQL.AppendLine("       InventarioDeEstoque.Hr_Geracao,")
        SQL.AppendLine("       InventarioDeEstoque.Ic_Sincronizado,")
        SQL.AppendLine("       InventarioDeEstoque.No_Andamento,")
        SQL.AppendLine("       InventarioDeEstoque.Ds_InventarioDeEstoque,")
        ' Turns the stage number into a label; stages 1 to 5 and 9 have text, and anything else,
        ' including a null stage, gives an empty string. The label takes the same name as the
        ' stored Ds_InventarioDeEstoque column listed just above, so the row holds two columns
        ' with that name.
        SQL.AppendLine("       CASE InventarioDeEstoque.No_Andamento")
        SQL.AppendLine("       WHEN 1 THEN 'INICIADO'")
        SQL.AppendLine("	   WHEN 2 THEN 'SELECIONADO PRODUTOS'")
        SQL.AppendLine("	   WHEN 3 THEN 'OBTIDO ESTOQUE DO SISTEMA'")
        SQL.AppendLine("	   WHEN 4 THEN 'IMPRESSO RELATÓRIO PARA CONTAGEM'")
        SQL.AppendLine("	   WHEN 5 THEN 'INFORMADO ESTOQUE FÍSICO'")
        SQL.AppendLine("	   WHEN 9 THEN 'CONCLUÍDO'")
        SQL.AppendLine("       Else ''")
        SQL.AppendLine("       End As Ds_InventarioDeEstoque,")
        SQL.AppendLine("       InventarioDeEstoque.Cd_FuncionarioContagem,")
        SQL.AppendLine("       InventarioDeEstoque.Cd_FuncionarioAjuste,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   InventarioDeEstoque")

        ' Where starts False, so whichever filter comes first writes WHERE and each one after it
        ' writes And. With both codes given, the text reads WHERE ...=@CdInventarioDeEstoque And
        ' ...=@CdPessoaUsuaria.
        Dim Where As Boolean
        If CdInventarioDeEstoque <> Nothing Then
            If Where = False Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("InventarioDeEstoque.Cd_InventarioDeEstoque=@CdInventarioDeEstoque")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If Where = False Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("InventarioDeEstoque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' The date range applies only when both ends are set; if either end is missing, no date
        ' filter is added. Hr_Geracao is cut to its date and BETWEEN includes both ends, so a
        ' range whose start and end are the same day keeps rows generated at any time on that day.
        If HrGeracaoInicial <> Nothing And HrGeracaoFinal <> Nothing Then
            If Where = False Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("CONVERT(date, InventarioDeEstoque.Hr_Geracao) Between @HrGeracaoInicial AND @HrGeracaoFinal")
        End If

        Return SQL.ToString
    End Function

#End Region

#Region "Obter"

    ''' <summary>
    ''' Same columns and stage label as _consultarSQLSelect, but filtered only by the key pair. The
    ''' ByRef codes are only read, and a code of 0 drops its condition, so 0 and 0 return the whole
    ''' table.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdInventarioDeEstoque As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim SQL As New Text.StringBuilder()

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       InventarioDeEstoque.Cd_InventarioDeEstoque,")
        SQL.AppendLine("       InventarioDeEstoque.Cd_PessoaUsuaria,")
        SQL.AppendLine("       InventarioDeEstoque.Hr_Geracao,")
        SQL.AppendLine("       InventarioDeEstoque.Ic_Sincronizado,")
        SQL.AppendLine("       InventarioDeEstoque.No_Andamento,")
        SQL.AppendLine("       InventarioDeEstoque.Ds_InventarioDeEstoque,")
        SQL.AppendLine("       CASE InventarioDeEstoque.No_Andamento")
        SQL.AppendLine("       WHEN 1 THEN 'INICIADO'")
        SQL.AppendLine("	   WHEN 2 THEN 'SELECIONADO PRODUTOS'")
        SQL.AppendLine("	   WHEN 3 THEN 'OBTIDO ESTOQUE DO SISTEMA'")
        SQL.AppendLine("	   WHEN 4 THEN 'IMPRESSO RELATÓRIO PARA CONTAGEM'")
        SQL.AppendLine("	   WHEN 5 THEN 'INFORMADO ESTOQUE FÍSICO'")
        SQL.AppendLine("	   WHEN 9 THEN 'CONCLUÍDO'")
        SQL.AppendLine("       Else ''")
        SQL.AppendLine("       End As Ds_InventarioDeEstoque,")
        SQL.AppendLine("       InventarioDeEstoque.Cd_FuncionarioContagem,")
        SQL.AppendLine("       InventarioDeEstoque.Cd_FuncionarioAjuste,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   InventarioDeEstoque")

        Dim Where As Boolean
        If CdInventarioDeEstoque <> Nothing Then
            If Where = False Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("InventarioDeEstoque.Cd_InventarioDeEstoque=@CdInventarioDeEstoque")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If Where = False Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("InventarioDeEstoque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQL.ToString
    End Function

#End Region

#Region "Existe"

    ''' <summary>
    ''' Returns the stored fields and stage label for the key pair without the checksum column; the
    ''' filter rules match those of _obterSQLSelect.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdInventarioDeEstoque As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim SQL As New Text.StringBuilder()

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       InventarioDeEstoque.Cd_PessoaUsuaria,")
        SQL.AppendLine("       InventarioDeEstoque.Cd_InventarioDeEstoque,")
        SQL.AppendLine("       InventarioDeEstoque.Hr_Geracao,")
        SQL.AppendLine("       InventarioDeEstoque.Ic_Sincronizado,")
        SQL.AppendLine("       InventarioDeEstoque.No_Andamento,")
        SQL.AppendLine("       InventarioDeEstoque.Ds_InventarioDeEstoque,")
        SQL.AppendLine("       CASE InventarioDeEstoque.No_Andamento")
        SQL.AppendLine("       WHEN 1 THEN 'INICIADO'")
        SQL.AppendLine("	   WHEN 2 THEN 'SELECIONADO PRODUTOS'")
        SQL.AppendLine("	   WHEN 3 THEN 'OBTIDO ESTOQUE DO SISTEMA'")
        SQL.AppendLine("	   WHEN 4 THEN 'IMPRESSO RELATÓRIO PARA CONTAGEM'")
        SQL.AppendLine("	   WHEN 5 THEN 'INFORMADO ESTOQUE FÍSICO'")
        SQL.AppendLine("	   WHEN 9 THEN 'CONCLUÍDO'")
        SQL.AppendLine("       Else ''")
        SQL.AppendLine("       End As Ds_InventarioDeEstoque,")
        SQL.AppendLine("       InventarioDeEstoque.Cd_FuncionarioContagem,")
        SQL.AppendLine("       InventarioDeEstoque.Cd_FuncionarioAjuste")
        SQL.AppendLine("FROM   InventarioDeEstoque")

        Dim Where As Boolean
        If CdInventarioDeEstoque <> Nothing Then
            If Where = False Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("InventarioDeEstoque.Cd_InventarioDeEstoque=@CdInventarioDeEstoque")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If Where = False Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("InventarioDeEstoque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Returns only BINARY_CHECKSUM(*) for the key pair, so a caller can compare it with a
    ''' No_CheckSum read earlier to learn whether the row changed in between.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdInventarioDeEstoque As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim SQL As New Text.StringBuilder()

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   InventarioDeEstoque")

        Dim Where As Boolean
        If CdInventarioDeEstoque <> Nothing Then
            If Where = False Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("InventarioDeEstoque.Cd_InventarioDeEstoque=@CdInventarioDeEstoque")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If Where = False Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("InventarioDeEstoque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQL.ToString
    End Function

#End Region

#Region "Inserir"

    ''' <summary>
    ''' Both key columns are supplied as parameters rather than generated here, and all eight
    ''' parameters must be bound.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As New Text.StringBuilder

        SQL.AppendLine("INSERT INTO InventarioDeEstoque")
        SQL.AppendLine("           (Cd_InventarioDeEstoque")
        SQL.AppendLine("           ,Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Hr_Geracao")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,No_Andamento")
        SQL.AppendLine("           ,Ds_InventarioDeEstoque")
        SQL.AppendLine("           ,Cd_FuncionarioContagem")
        SQL.AppendLine("           ,Cd_FuncionarioAjuste)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_InventarioDeEstoque")
        SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Hr_Geracao")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@No_Andamento")
        SQL.AppendLine("           ,@Ds_InventarioDeEstoque")
        SQL.AppendLine("           ,@Cd_FuncionarioContagem")
        SQL.AppendLine("           ,@Cd_FuncionarioAjuste)")

        Return SQL.ToString

    End Function

#End Region

#Region "Atualizar"

    ''' <summary>
    ''' The two key columns appear only in the WHERE clause, so an update never moves a row to
    ''' another key; a row is changed only when both codes match.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As New Text.StringBuilder()

        SQL.AppendLine("Update InventarioDeEstoque")
        SQL.AppendLine("SET    Hr_Geracao = @Hr_Geracao")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,No_Andamento = @No_Andamento")
        SQL.AppendLine("      ,Ds_InventarioDeEstoque =@Ds_InventarioDeEstoque")
        SQL.AppendLine("      ,Cd_FuncionarioContagem =@Cd_FuncionarioContagem")
        SQL.AppendLine("      ,Cd_FuncionarioAjuste =@Cd_FuncionarioAjuste")
        SQL.AppendLine("WHERE  Cd_InventarioDeEstoque = @Cd_InventarioDeEstoque")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SQL.ToString

    End Function

#End Region

#Region "Excluir"
    ''' <summary>
    ''' Deletes only the row matching both codes; a row with the same Cd_InventarioDeEstoque but
    ''' another Cd_PessoaUsuaria is left untouched.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New Text.StringBuilder()

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   InventarioDeEstoque")
        SQL.AppendLine("WHERE  Cd_InventarioDeEstoque = @Cd_InventarioDeEstoque")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SQL.ToString
    End Function
#End Region

#Region "CheckSumPar"

#Region "Update"
    ''' <summary>
    ''' Writes a checksum of the row's fields into No_CheckSumPAF for the row matched by both codes,
    ''' for the registro validation below to recompute and compare.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New Text.StringBuilder()

        SQL.AppendLine("Update InventarioDeEstoque")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Hr_Geracao")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,No_Andamento")
        SQL.AppendLine("WHERE  Cd_InventarioDeEstoque = @Cd_InventarioDeEstoque")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Stores the current row count of InventarioDeEstoque as the table's value in CheckSumTabela.
    ''' It has to be rerun after each insert or delete, or the table validation below reports the
    ''' difference.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New Text.StringBuilder

        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM InventarioDeEstoque)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'InventarioDeEstoque'")

        Return SQL.ToString
    End Function
#End Region

#Region "Validar"
    ''' <summary>
    ''' Returns the current row count minus the stored count: 10 rows against a stored 10 gives 0,
    ''' and 11 rows against 10 gives 1 after an insert that was not recorded. If CheckSumTabela has
    ''' no row for this table, the subquery yields NULL and so does the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New Text.StringBuilder

        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'InventarioDeEstoque') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   InventarioDeEstoque")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Returns the stored No_ChecksumPAF minus a freshly computed checksum of the same fields for
    ''' the key pair, so 0 means the fields still match what the registro update above last
    ''' recorded.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New Text.StringBuilder()

        SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Hr_Geracao")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,No_Andamento")
        SQL.AppendLine("WHERE  Cd_InventarioDeEstoque = @Cd_InventarioDeEstoque")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SQL.ToString
    End Function
#End Region

#End Region

End Class
