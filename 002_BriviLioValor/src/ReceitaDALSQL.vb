' Builds the SQL Server command text for the Receita table and the rows linked to it, returning
' strings that callers run with named parameters bound by them. Two methods read and advance
' counters in SequenciadorGeral; the select builders append a WHERE clause only for the filters
' given. Insert, update and delete statements and the PAF checksum pairs work on one row, keyed by
' Cd_PessoaUsuaria and No_Receita. Other queries total a receita's receipts, count its items under
' a given account level, or list the keys of linked receipts, postings, receivables and boletos.
Imports System.Text

Friend Class ReceitaDALSQL
    ''' <summary>
    ''' Returns a two-statement batch, so the caller gets the SELECT result set first, read before
    ''' the UPDATE runs. That value is the counter as it was before this call. The counter's digits
    ''' are joined as text with Parametro.No_BD and converted back to an integer: No_Sequencial 15
    ''' and No_BD 3 give '153', that is 153. The join with Parametro has no condition, so one row
    ''' comes back for each Parametro row. The conversion to integer raises an error once the joined
    ''' digits pass the Int32 range.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim lSql As New StringBuilder
        lSql.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        lSql.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        lSql.AppendLine("WHERE  Nm_Atributo = 'No_Receita'")
        lSql.AppendLine("UPDATE SequenciadorGeral ")
        lSql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        lSql.AppendLine("WHERE  Nm_Atributo = 'No_Receita'")

        Return lSql.ToString()

    End Function

    ''' <summary>
    ''' Same read-then-increment batch as _consultarSQLSelectIdentificador, but it advances the
    ''' 'Cd_SeqReceita' counter. The two numbers come from separate rows of SequenciadorGeral and
    ''' advance on their own.
    ''' </summary>
    Friend Shared Function _consultarSeqReceitaSQL() As String
        Dim lSql As New StringBuilder
        lSql.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        lSql.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        lSql.AppendLine("WHERE  Nm_Atributo = 'Cd_SeqReceita'")
        lSql.AppendLine("UPDATE SequenciadorGeral ")
        lSql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        lSql.AppendLine("WHERE  Nm_Atributo = 'Cd_SeqReceita'")

        Return lSql.ToString

    End Function

    ''' <summary>
    ''' Each optional argument left at its default adds no condition, so a call with no arguments
    ''' lists every Receita row. Each argument that is set adds one condition with a named parameter
    ''' the caller must bind. The Pessoa join is a LEFT JOIN, so a receita with no matching client
    ''' still appears, with a null Nm_Cliente.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtLancamentoInicial As Date = Nothing, Optional ByVal DtLancamentoFinal As Date = Nothing, Optional ByVal NoNota As Integer = 0, Optional ByVal NoReceita As Integer = 0, Optional ByVal NmCliente As String = "") As String

        Dim lSql As New StringBuilder
        ' False until the first condition is written. It decides whether the next condition opens
        ' with WHERE or joins with And. The same flag pattern appears in every filtered builder
        ' below.
        Dim lhaWhere As Boolean
        lSql.AppendLine("SELECT ")
        lSql.AppendLine("       Receita.Cd_Cliente,")
        lSql.AppendLine("       Receita.Cd_PessoaUsuaria,")
        lSql.AppendLine("       Receita.Cd_Receita,")
        lSql.AppendLine("       Receita.Cd_SeqReceita,")
        lSql.AppendLine("       Receita.Ds_Receita,")
        lSql.AppendLine("       Receita.Dt_Inclusao,")
        lSql.AppendLine("       Receita.Dt_Lancamento,")
        lSql.AppendLine("       Receita.Ic_LancamentoFeitoPeloSistema,")
        lSql.AppendLine("       Receita.Ic_Sincronizado,")
        lSql.AppendLine("       Receita.No_Nota,")
        lSql.AppendLine("       Receita.No_Receita,")
        lSql.AppendLine("       Receita.No_TipoLiquidacao,")
        lSql.AppendLine("       Receita.Vl_Total,")
        lSql.AppendLine("       Pessoa.Nm_Pessoa As Nm_Cliente,")
        ' BINARY_CHECKSUM(*) is taken over the columns of both joined tables. A caller can compare
        ' it with the value from _obterNoCheckSumSQLSelect, which uses the same FROM and join, to
        ' see whether the row or its client name has changed since it was read.
        lSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        lSql.AppendLine("FROM   Receita")
        lSql.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = Receita.Cd_Cliente")

        If CdPessoaUsuaria <> 0 Then
            If Not lhaWhere Then
                lSql.AppendLine("WHERE    ")
                lhaWhere = True
            Else
                lSql.AppendLine("         And ")
            End If
            lSql.AppendLine("Receita.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' A Date set to Nothing is DateTime.MinValue, so the range filter is added only when both
        ' ends are given; giving just one end adds no date filter. And is not short-circuit here,
        ' but both operands are plain comparisons, so evaluating both does no harm.
        If DtLancamentoInicial <> Nothing And DtLancamentoFinal <> Nothing Then
            If Not lhaWhere Then
                lSql.AppendLine("WHERE    ")
                lhaWhere = True
            Else
                lSql.AppendLine("         And ")
            End If
            ' Dt_Lancamento is cut to a date before the comparison, so the final date takes in
            ' postings made at any time on that day.
            lSql.AppendLine("Convert(Date,Receita.Dt_Lancamento) Between @DtLancamentoInicial AND @DtLancamentoFinal")
        End If

        If NoNota <> 0 Then
            If Not lhaWhere Then
                lSql.AppendLine("WHERE    ")
                lhaWhere = True
            Else
                lSql.AppendLine("         And ")
            End If
            lSql.AppendLine("Receita.No_Nota=@NoNota")
        End If

        If NoReceita <> 0 Then
            If Not lhaWhere Then
                lSql.AppendLine("WHERE    ")
                lhaWhere = True
            Else
                lSql.AppendLine("         And ")
            End If
            lSql.AppendLine("Receita.No_Receita=@NoReceita")
        End If

        ' The name goes through a LIKE parameter, so the caller must put any wildcard characters
        ' into @NmCliente itself; without them only an exact match is found.
        If NmCliente <> String.Empty Then
            If Not lhaWhere Then
                lSql.AppendLine("WHERE    ")
                lhaWhere = True
            Else
                lSql.AppendLine("         And ")
            End If
            lSql.AppendLine("Pessoa.Nm_Pessoa Like @NmCliente")
        End If

        Return lSql.ToString

    End Function

    ''' <summary>
    ''' Column list, join and checksum match _consultarSQLSelect, but only the two key filters are
    ''' offered. Passing both finds one receita; passing zero for either drops that condition and
    ''' can return many rows. The ByRef arguments are only read here.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoReceita As Integer) As String

        Dim lSql As New StringBuilder
        Dim lhaWhere As Boolean
        lSql.AppendLine("SELECT ")
        lSql.AppendLine("       Receita.Cd_Cliente,")
        lSql.AppendLine("       Receita.Cd_PessoaUsuaria,")
        lSql.AppendLine("       Receita.Cd_Receita,")
        lSql.AppendLine("       Receita.Cd_SeqReceita,")
        lSql.AppendLine("       Receita.Ds_Receita,")
        lSql.AppendLine("       Receita.Dt_Inclusao,")
        lSql.AppendLine("       Receita.Dt_Lancamento,")
        lSql.AppendLine("       Receita.Ic_LancamentoFeitoPeloSistema,")
        lSql.AppendLine("       Receita.Ic_Sincronizado,")
        lSql.AppendLine("       Receita.No_Nota,")
        lSql.AppendLine("       Receita.No_Receita,")
        lSql.AppendLine("       Receita.No_TipoLiquidacao,")
        lSql.AppendLine("       Receita.Vl_Total,")
        lSql.AppendLine("       Pessoa.Nm_Pessoa As Nm_Cliente,")
        lSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        lSql.AppendLine("FROM   Receita")
        lSql.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = Receita.Cd_Cliente")

        If CdPessoaUsuaria <> 0 Then
            If Not lhaWhere Then
                lSql.AppendLine("WHERE    ")
                lhaWhere = True
            Else
                lSql.AppendLine("         And ")
            End If
            lSql.AppendLine("Receita.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoReceita <> 0 Then
            If Not lhaWhere Then
                lSql.AppendLine("WHERE    ")
                lhaWhere = True
            Else
                lSql.AppendLine("         And ")
            End If
            lSql.AppendLine("Receita.No_Receita=@NoReceita")
        End If

        Return lSql.ToString

    End Function

    ''' <summary>
    ''' Same key filters as _obterSQLSelect, but with no Pessoa join and no checksum column. The
    ''' caller can check whether a row exists without the client lookup.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoReceita As Integer) As String

        Dim lSql As New StringBuilder
        Dim lhaWhere As Boolean
        lSql.AppendLine("SELECT ")
        lSql.AppendLine("       Receita.Cd_PessoaUsuaria,")
        lSql.AppendLine("       Receita.Cd_Cliente,")
        lSql.AppendLine("       Receita.Cd_Receita,")
        lSql.AppendLine("       Receita.Cd_SeqReceita,")
        lSql.AppendLine("       Receita.Ds_Receita,")
        lSql.AppendLine("       Receita.Dt_Inclusao,")
        lSql.AppendLine("       Receita.Dt_Lancamento,")
        lSql.AppendLine("       Receita.Ic_LancamentoFeitoPeloSistema,")
        lSql.AppendLine("       Receita.Ic_Sincronizado,")
        lSql.AppendLine("       Receita.No_Nota,")
        lSql.AppendLine("       Receita.No_Receita,")
        lSql.AppendLine("       Receita.No_TipoLiquidacao,")
        lSql.AppendLine("       Receita.Vl_Total")
        lSql.AppendLine("FROM   Receita")

        If CdPessoaUsuaria <> 0 Then
            If Not lhaWhere Then
                lSql.AppendLine("WHERE    ")
                lhaWhere = True
            Else
                lSql.AppendLine("         And ")
            End If
            lSql.AppendLine("Receita.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoReceita <> 0 Then
            If Not lhaWhere Then
                lSql.AppendLine("WHERE    ")
                lhaWhere = True
            Else
                lSql.AppendLine("         And ")
            End If
            lSql.AppendLine("Receita.No_Receita=@NoReceita")
        End If

        Return lSql.ToString

    End Function

    ''' <summary>
    ''' Returns only the checksum, computed over the same Receita plus Pessoa join as the full
    ''' selects. The two values compare only while both queries keep the same FROM clause.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoReceita As Integer) As String

        Dim lSql As New StringBuilder
        Dim lhaWhere As Boolean
        lSql.AppendLine("SELECT ")
        lSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        lSql.AppendLine("FROM   Receita")
        lSql.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = Receita.Cd_Cliente")

        If CdPessoaUsuaria <> 0 Then
            If Not lhaWhere Then
                lSql.AppendLine("WHERE    ")
                lhaWhere = True
            Else
                lSql.AppendLine("         And ")
            End If
            lSql.AppendLine("Receita.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoReceita <> 0 Then
            If Not lhaWhere Then
                lSql.AppendLine("WHERE    ")
                lhaWhere = True
            Else
                lSql.AppendLine("         And ")
            End If
            lSql.AppendLine("Receita.No_Receita=@NoReceita")
        End If

        Return lSql.ToString

    End Function

    Friend Shared Function _consultarSQLInsert() As String

        Dim lSql As New StringBuilder
        lSql.AppendLine("INSERT INTO Receita")
        lSql.AppendLine("           (Cd_Cliente")
        lSql.AppendLine("           ,Cd_PessoaUsuaria")
        lSql.AppendLine("           ,Cd_Receita")
        lSql.AppendLine("           ,Cd_SeqReceita")
        lSql.AppendLine("           ,Ds_Receita")
        lSql.AppendLine("           ,Dt_Inclusao")
        lSql.AppendLine("           ,Dt_Lancamento")
        lSql.AppendLine("           ,Ic_LancamentoFeitoPeloSistema")
        lSql.AppendLine("           ,Ic_Sincronizado")
        lSql.AppendLine("           ,No_Nota")
        lSql.AppendLine("           ,No_Receita")
        lSql.AppendLine("           ,No_TipoLiquidacao")
        lSql.AppendLine("           ,Vl_Total)")
        lSql.AppendLine("VALUES")
        lSql.AppendLine("           (@Cd_Cliente")
        lSql.AppendLine("           ,@Cd_PessoaUsuaria")
        lSql.AppendLine("           ,@Cd_Receita")
        lSql.AppendLine("           ,@Cd_SeqReceita")
        lSql.AppendLine("           ,@Ds_Receita")
        lSql.AppendLine("           ,@Dt_Inclusao")
        lSql.AppendLine("           ,@Dt_Lancamento")
        lSql.AppendLine("           ,@Ic_LancamentoFeitoPeloSistema")
        lSql.AppendLine("           ,@Ic_Sincronizado")
        lSql.AppendLine("           ,@No_Nota")
        lSql.AppendLine("           ,@No_Receita")
        lSql.AppendLine("           ,@No_TipoLiquidacao")
        lSql.AppendLine("           ,@Vl_Total)")

        Return lSql.ToString

    End Function

    ''' <summary>
    ''' The key columns Cd_PessoaUsuaria and No_Receita appear only in the WHERE clause, so an
    ''' update never moves a row to another key. Every other column is overwritten, so the caller
    ''' must bind the current values for fields it does not mean to change.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim lSql As New StringBuilder
        lSql.AppendLine("Update Receita")
        lSql.AppendLine("SET    Cd_Cliente = @Cd_Cliente")
        lSql.AppendLine("      ,Cd_Receita = @Cd_Receita")
        lSql.AppendLine("      ,Cd_SeqReceita = @Cd_SeqReceita")
        lSql.AppendLine("      ,Ds_Receita = @Ds_Receita")
        lSql.AppendLine("      ,Dt_Inclusao = @Dt_Inclusao")
        lSql.AppendLine("      ,Dt_Lancamento = @Dt_Lancamento")
        lSql.AppendLine("      ,Ic_LancamentoFeitoPeloSistema = @Ic_LancamentoFeitoPeloSistema")
        lSql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        lSql.AppendLine("      ,No_Nota = @No_Nota")
        lSql.AppendLine("      ,No_TipoLiquidacao = @No_TipoLiquidacao")
        lSql.AppendLine("      ,Vl_Total = @Vl_Total")
        lSql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        lSql.AppendLine("       And No_Receita = @No_Receita")

        Return lSql.ToString

    End Function

    ''' <summary>
    ''' Removes at most the one row matching both key parameters. Rows in the linked tables are not
    ''' touched by this statement; the _obterChavesParaExclusao queries below list their keys.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim lSql As New StringBuilder
        lSql.AppendLine("DELETE ")
        lSql.AppendLine("FROM   Receita")
        lSql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        lSql.AppendLine("       And No_Receita = @No_Receita")

        Return lSql.ToString

    End Function

    ''' <summary>
    ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM of a fixed literal followed by the listed columns
    ''' for one row. _selectValidarCheckSumDeRegistroPAFSQL recomputes the same expression, so the
    ''' literal, column list and order must stay identical in both methods or every row will fail
    ''' validation. The key columns are not part of the checksum.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim lSql As New StringBuilder

        lSql.AppendLine("Update Receita")
        lSql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_Cliente")
        lSql.AppendLine("      ,Cd_Receita")
        lSql.AppendLine("      ,Cd_SeqReceita")
        lSql.AppendLine("      ,Ds_Receita")
        lSql.AppendLine("      ,Dt_Inclusao")
        lSql.AppendLine("      ,Dt_Lancamento")
        lSql.AppendLine("      ,Ic_LancamentoFeitoPeloSistema")
        lSql.AppendLine("      ,Ic_Sincronizado")
        lSql.AppendLine("      ,No_Nota")
        lSql.AppendLine("      ,No_TipoLiquidacao")
        lSql.AppendLine("      ,Vl_Total)")
        lSql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        lSql.AppendLine("       And No_Receita = @No_Receita")

        Return lSql.ToString

    End Function

    ''' <summary>
    ''' Records the current row count of Receita in CheckSumTabela under the name 'Receita'. It must
    ''' run after inserts and deletes so that _selectValidarCheckSumDeTabelaPAFSQL returns zero. If
    ''' the 'Receita' row is absent from CheckSumTabela, nothing is updated.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim lSql As New StringBuilder

        lSql.AppendLine("UPDATE CheckSumTabela")
        lSql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM Receita)")
        lSql.AppendLine("WHERE  Nm_Tabela = 'Receita'")

        Return lSql.ToString

    End Function

    ''' <summary>
    ''' Returns the current row count minus the stored count. With 120 rows stored and 122 present,
    ''' the result is 2. If CheckSumTabela has no 'Receita' row, the subquery yields NULL and so
    ''' does the difference.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim lSql As New StringBuilder

        lSql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        lSql.AppendLine("                             FROM   CheckSumTabela")
        lSql.AppendLine("                            WHERE  Nm_Tabela = 'Receita') As Qt_DiferencaCheckSum")
        lSql.AppendLine("FROM   Receita")

        Return lSql.ToString

    End Function

    ''' <summary>
    ''' Returns the stored checksum minus a fresh one over the same fields, so zero means those
    ''' fields match the last stored value. No row comes back when the key matches nothing. A NULL
    ''' No_ChecksumPAF, for a row never stamped, gives NULL.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim lSql As New StringBuilder

        lSql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_Cliente")
        lSql.AppendLine("      ,Cd_Receita")
        lSql.AppendLine("      ,Cd_SeqReceita")
        lSql.AppendLine("      ,Ds_Receita")
        lSql.AppendLine("      ,Dt_Inclusao")
        lSql.AppendLine("      ,Dt_Lancamento")
        lSql.AppendLine("      ,Ic_LancamentoFeitoPeloSistema")
        lSql.AppendLine("      ,Ic_Sincronizado")
        lSql.AppendLine("      ,No_Nota")
        lSql.AppendLine("      ,No_TipoLiquidacao")
        lSql.AppendLine("      ,Vl_Total)")
        lSql.AppendLine("FROM   Receita")
        lSql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        lSql.AppendLine("       And No_Receita = @No_Receita")


        Return lSql.ToString

    End Function


    ''' <summary>
    ''' Adds the receipts linked through RecebimentoDeReceita to the Vl_Debito of receivables linked
    ''' through ContaAReceberDeReceita. Both are filtered on the same receita key. The outer query
    ''' aggregates without GROUP BY, so it returns one row even when there are no receipts. IsNull
    ''' turns each empty sum into 0. Receipts of 100 and 50 plus a receivable debit of 30 give 180;
    ''' with no links the result is 0.
    ''' </summary>
    Friend Shared Function _obterContrapartidaSQL() As String
        Dim lSql As New StringBuilder()

        lSql.AppendLine("SELECT IsNull(Sum(Recebimento.Vl_Recebimento),0) + ")
        lSql.AppendLine("              (SELECT Isnull(Sum(ContaAReceber.Vl_Debito),0)")
        lSql.AppendLine("               FROM   Receita")
        lSql.AppendLine("                      INNER JOIN ContaAReceberDeReceita On Receita.Cd_PessoaUsuaria = ContaAReceberDeReceita.Cd_PessoaUsuaria")
        lSql.AppendLine("                            And Receita.No_Receita = ContaAReceberDeReceita.No_Receita")
        lSql.AppendLine("                      INNER JOIN ContaAReceber On ContaAReceberDeReceita.Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria")
        lSql.AppendLine("                            And ContaAReceberDeReceita.cd_ContaAReceber = ContaAReceber.cd_ContaAReceber")
        lSql.AppendLine("               WHERE  Receita.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lSql.AppendLine("                      And Receita.No_Receita = @NoReceita) As SomaDeVl_Recebimento")
        lSql.AppendLine("FROM   Receita")
        lSql.AppendLine("       INNER JOIN RecebimentoDeReceita On Receita.Cd_PessoaUsuaria = RecebimentoDeReceita.Cd_PessoaUsuaria")
        lSql.AppendLine("             And Receita.No_Receita = RecebimentoDeReceita.No_Receita")
        lSql.AppendLine("       INNER JOIN Recebimento On RecebimentoDeReceita.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        lSql.AppendLine("             And RecebimentoDeReceita.No_Recebimento = Recebimento.No_Recebimento")
        lSql.AppendLine("WHERE  Receita.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lSql.AppendLine("       And Receita.No_Receita = @NoReceita")

        Return lSql.ToString

    End Function

    ''' <summary>
    ''' Items are tied to the receita through Cd_SeqReceita, not No_Receita, and filtered by the
    ''' management account's Cd_Nivel1 value of 4. COUNT(*) always returns a single row, so a result
    ''' of 0 means no such item exists.
    ''' </summary>
    Friend Shared Function _existeEstornoDeDespesaSQL() As String

        Dim lSql As New StringBuilder

        lSql.AppendLine("SELECT COUNT(*) As QtEstornoDespesa")
        lSql.AppendLine("FROM   ItemReceita")
        lSql.AppendLine("       INNER JOIN Receita ON Receita.Cd_PessoaUsuaria = ItemReceita.Cd_PessoaUsuaria")
        lSql.AppendLine("                  And Receita.Cd_SeqReceita = ItemReceita.Cd_SeqReceita")
        lSql.AppendLine("       INNER JOIN ContaGerencial ON ContaGerencial.Cd_PessoaUsuaria = ItemReceita.Cd_PessoaUsuaria")
        lSql.AppendLine("                  And ContaGerencial.Cd_ContaGerencial = ItemReceita.Cd_ContaGerencial")
        lSql.AppendLine("WHERE  Receita.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lSql.AppendLine("       And Receita.No_Receita = @NoReceita")
        lSql.AppendLine("       And ContaGerencial.Cd_Nivel1 = 4")

        Return lSql.ToString


    End Function

    ''' <summary>
    ''' Every join here is INNER, so only receipts that reach an existing LanCcBancaria row are
    ''' listed. A receita without that full chain returns no rows. Distinct removes duplicates
    ''' produced when several joined rows share the same keys.
    ''' </summary>
    Friend Shared Function _obterChavesParaExclusaoLancamentoContaBancariaSQL() As String

        Dim lSql As New StringBuilder

        lSql.AppendLine("SELECT Distinct")
        lSql.AppendLine("       Receita.Cd_PessoaUsuaria,")
        lSql.AppendLine("       IsNull(Receita.No_Receita,0) As No_Receita,")
        lSql.AppendLine("       IsNull(RecebimentoDeReceita.No_Recebimento,0) As No_Recebimento,")
        lSql.AppendLine("       IsNull(RecebimentoPorLanCcBancaria.No_LanCcBancaria,0) As No_LanCcBancaria")
        lSql.AppendLine("FROM   Receita")
        lSql.AppendLine("       INNER JOIN RecebimentoDeReceita On RecebimentoDeReceita.Cd_PessoaUsuaria = Receita.Cd_PessoaUsuaria")
        lSql.AppendLine("                                       And RecebimentoDeReceita.No_Receita = Receita.No_Receita")
        lSql.AppendLine("       INNER JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = RecebimentoDeReceita.Cd_PessoaUsuaria")
        lSql.AppendLine("                             And Recebimento.No_Recebimento = RecebimentoDeReceita.No_Recebimento")
        lSql.AppendLine("       INNER JOIN RecebimentoPorLanCcBancaria On RecebimentoPorLanCcBancaria.Cd_PessoaUsuaria = RecebimentoDeReceita.Cd_PessoaUsuaria")
        lSql.AppendLine("                                             And RecebimentoPorLanCcBancaria.No_Recebimento = RecebimentoDeReceita.No_Recebimento")
        lSql.AppendLine("       INNER JOIN LanCcBancaria On LanCcBancaria.Cd_PessoaUsuaria = RecebimentoPorLanCcBancaria.Cd_PessoaUsuaria")
        lSql.AppendLine("                               And LanCcBancaria.No_LanCcBancaria = RecebimentoPorLanCcBancaria.No_LanCcBancaria")
        lSql.AppendLine("WHERE  Receita.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lSql.AppendLine("       And Receita.No_Receita = @NoReceita")
        lSql.AppendLine("")

        Return lSql.ToString

    End Function

    ''' <summary>
    ''' Lists the keys of the person-account postings tied to the receita's receipts. LanCcPessoa is
    ''' matched on Cd_Pessoa, Dt_Lancamento and No_LancamentoCcPessoa together; the user code is not
    ''' part of that join. The CASE falls back to RecebimentoPorLanCcPessoa.No_Recebimento only when
    ''' RecebimentoDeReceita.No_Recebimento is NULL.
    ''' </summary>
    Friend Shared Function _obterChavesParaExclusaoLancamentoContaCorrentePessoaSQL() As String

        Dim lSql As New StringBuilder

        lSql.AppendLine("SELECT Distinct")
        lSql.AppendLine("       Receita.No_Receita,")
        lSql.AppendLine("       Case When RecebimentoDeReceita.No_Recebimento Is NULL Then RecebimentoPorLanCcPessoa.No_Recebimento")
        lSql.AppendLine("       Else RecebimentoDeReceita.No_Recebimento End As No_Recebimento,")
        lSql.AppendLine("       RecebimentoPorLanCcPessoa.Cd_PessoaUsuaria,")
        lSql.AppendLine("       RecebimentoPorLanCcPessoa.Cd_Pessoa,")
        lSql.AppendLine("       RecebimentoPorLanCcPessoa.Dt_Lancamento,")
        lSql.AppendLine("       RecebimentoPorLanCcPessoa.No_LancamentoCcPessoa")
        lSql.AppendLine("FROM   Receita")
        lSql.AppendLine("       INNER JOIN RecebimentoDeReceita On RecebimentoDeReceita.Cd_PessoaUsuaria = Receita.Cd_PessoaUsuaria")
        lSql.AppendLine("                             And RecebimentoDeReceita.No_Receita = Receita.No_Receita")
        lSql.AppendLine("       INNER JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = RecebimentoDeReceita.Cd_PessoaUsuaria")
        lSql.AppendLine("                             And Recebimento.No_Recebimento = RecebimentoDeReceita.No_Recebimento")
        lSql.AppendLine("       INNER JOIN RecebimentoPorLanCcPessoa On RecebimentoPorLanCcPessoa.Cd_PessoaUsuaria = RecebimentoDeReceita.Cd_PessoaUsuaria")
        lSql.AppendLine("                             And RecebimentoPorLanCcPessoa.No_Recebimento = RecebimentoDeReceita.No_Recebimento")
        lSql.AppendLine("       INNER JOIN LanCcPessoa On LanCcPessoa.Cd_Pessoa = RecebimentoPorLanCcPessoa.Cd_Pessoa")
        lSql.AppendLine("                             And LanCcPessoa.Dt_Lancamento = RecebimentoPorLanCcPessoa.Dt_Lancamento")
        lSql.AppendLine("                             And LanCcPessoa.No_LancamentoCcPessoa = RecebimentoPorLanCcPessoa.No_LancamentoCcPessoa")
        lSql.AppendLine("WHERE  Receita.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lSql.AppendLine("       And Receita.No_Receita = @NoReceita")

        Return lSql.ToString

    End Function

    ''' <summary>
    ''' Unlike the bank and person-account queries, these joins are LEFT. The receita row is
    ''' returned even with no receipt or cash posting, and No_Recebimento and
    ''' No_LancamentoCaixaGeral are then NULL, so the caller must handle null values in those
    ''' columns.
    ''' </summary>
    Friend Shared Function _obterChavesParaExclusaoLancamentoCaixaSQL() As String

        Dim lSql As New StringBuilder

        lSql.AppendLine("SELECT Distinct")
        lSql.AppendLine("       Receita.Cd_PessoaUsuaria,")
        lSql.AppendLine("       Receita.No_Receita,")
        lSql.AppendLine("       RecebimentoDeReceita.No_Recebimento,")
        lSql.AppendLine("       RecebimentoPorCaixa.No_LancamentoCaixaGeral")
        lSql.AppendLine("FROM   Receita")
        lSql.AppendLine("       LEFT JOIN RecebimentoDeReceita On RecebimentoDeReceita.Cd_PessoaUsuaria = Receita.Cd_PessoaUsuaria")
        lSql.AppendLine("                                      And RecebimentoDeReceita.No_Receita = Receita.No_Receita")
        lSql.AppendLine("       LEFT JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = RecebimentoDeReceita.Cd_PessoaUsuaria")
        lSql.AppendLine("                             And Recebimento.No_Recebimento = RecebimentoDeReceita.No_Recebimento")
        lSql.AppendLine("       LEFT JOIN RecebimentoPorCaixa On RecebimentoPorCaixa.Cd_PessoaUsuaria = RecebimentoDeReceita.Cd_PessoaUsuaria")
        lSql.AppendLine("                                     And RecebimentoPorCaixa.No_Recebimento = RecebimentoDeReceita.No_Recebimento")
        lSql.AppendLine("       LEFT JOIN LanCaixaGeral On LanCaixaGeral.Cd_PessoaUsuaria = RecebimentoPorCaixa.Cd_PessoaUsuaria")
        lSql.AppendLine("                             And LanCaixaGeral.No_LancamentoCaixaGeral = RecebimentoPorCaixa.No_LancamentoCaixaGeral")
        lSql.AppendLine("WHERE  Receita.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lSql.AppendLine("       And Receita.No_Receita = @NoReceita")

        Return lSql.ToString
    End Function

    ''' <summary>
    ''' Lists each receivable linked to the receita, one Distinct row per Cd_ContaAReceber. A
    ''' receita with no link returns no rows, because the join is INNER.
    ''' </summary>
    Friend Shared Function _obterChavesParaExclusaoContaAReceberSQL() As String

        Dim lSql As New StringBuilder

        lSql.AppendLine("SELECT Distinct")
        lSql.AppendLine("       Receita.Cd_PessoaUsuaria,")
        lSql.AppendLine("       Receita.No_Receita,")
        lSql.AppendLine("       ContaAReceberDeReceita.Cd_ContaAReceber")
        lSql.AppendLine("FROM   Receita")
        lSql.AppendLine("       INNER JOIN ContaAReceberDeReceita On ContaAReceberDeReceita.Cd_PessoaUsuaria = Receita.Cd_PessoaUsuaria")
        lSql.AppendLine("                                        And ContaAReceberDeReceita.No_Receita = Receita.No_Receita")
        lSql.AppendLine("WHERE  Receita.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lSql.AppendLine("       And Receita.No_Receita = @NoReceita")

        Return lSql.ToString

    End Function

    Friend Shared Function _excluirBoletoSQL() As String
        Dim lSql As New System.Text.StringBuilder

        lSql.AppendLine("DELETE Boleto")
        lSql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lSql.AppendLine("       And Cd_ContaAReceber = @Cd_ContaAReceber")
        lSql.AppendLine("")

        Return lSql.ToString
    End Function

End Class
