' Builds the SQL text used to read, write and check rows of the SangriaNaoRegistrada table, plus
' the statement that issues its next number from SequenciadorGeral. Every shared function only
' returns a string; the caller runs it and must supply a value for each @ placeholder the text
' contains. The select builders add a WHERE clause only for arguments that differ from their
' default, so one builder serves several lookups. Two pairs of statements work as
' store-then-validate checks: one per row through No_CheckSumPAF, one per table through the row
' count kept in CheckSumTabela.
Imports System.Text
''' <summary>
''' Holds no state; each function starts a fresh StringBuilder, so calls can run in any order.
''' </summary>
Class SangriaNaoRegistradaDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim IsbSQL As New StringBuilder
        With IsbSQL
            ' One batch does two things: the SELECT reads the current sequence value and the
            ' UPDATE then adds 1 to it. The caller therefore gets the value from before the
            ' increment. The returned number is the sequence and Parametro.No_BD joined as text
            ' and converted back to integer. For example, sequence 57 and No_BD 3 give "573",
            ' which becomes 573. Parametro is cross joined, so one result row comes back per
            ' Parametro row.
            .AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
            .AppendLine("FROM    SequenciadorGeral, Parametro  ")
            .AppendLine("WHERE  Nm_Atributo = 'No_SangriaNaoRegistrada'")
            .AppendLine("UPDATE SequenciadorGeral ")
            .AppendLine("SET    No_Sequencial = No_Sequencial + 1")
            .AppendLine("WHERE  Nm_Atributo = 'No_SangriaNaoRegistrada'")


        End With

        Return IsbSQL.ToString

    End Function
    ''' <summary>
    ''' Each filter argument is left out when it equals Nothing, which for Integer and Byte means 0.
    ''' A real value of 0 therefore cannot be searched for. With no arguments the query returns the
    ''' whole table.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdCaixa As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal CdTipoRecebimento As Byte = Nothing, Optional ByVal CdTipoSangria As Integer = Nothing, Optional ByVal DtEmissaoInicial As Date = Nothing, Optional ByVal DtEmissaoFinal As Date = Nothing, Optional NoColetaDeSangria As Integer = Nothing, Optional ByVal NoIdentificacao As Integer = Nothing, Optional NoLancamentoCaixaGeral As Integer = Nothing, Optional NoSangriaNaoRegistrada As Integer = Nothing) As String
        ' Tracks whether WHERE has already been written. The first active filter opens the clause
        ' and each later one is joined with And. For example, CdCaixa=5 and NoIdentificacao=9 give
        ' "WHERE Cd_Caixa=@CdCaixa And No_Identificacao=@NoIdentificacao".
        Dim _Where As Boolean

        Dim IsbSQL As New StringBuilder
        With IsbSQL
            .AppendLine("SELECT ")
            .AppendLine("       SangriaNaoRegistrada.Cd_Caixa,")
            .AppendLine("       SangriaNaoRegistrada.Cd_PessoaUsuaria,")
            .AppendLine("       SangriaNaoRegistrada.Cd_TipoRecebimento,")
            .AppendLine("       SangriaNaoRegistrada.Cd_TipoSangria,")
            .AppendLine("       SangriaNaoRegistrada.Dt_Emissao,")
            .AppendLine("       SangriaNaoRegistrada.Ic_Sincronizado,")
            .AppendLine("       SangriaNaoRegistrada.No_ColetaDeSangria,")
            .AppendLine("       SangriaNaoRegistrada.No_Identificacao,")
            .AppendLine("       SangriaNaoRegistrada.No_LancamentoCaixaGeral,")
            .AppendLine("       SangriaNaoRegistrada.No_SangriaNaoRegistrada,")
            .AppendLine("       SangriaNaoRegistrada.Vl_Sangria,")
            .AppendLine("       SangriaNaoRegistrada.Cd_CaixaOrigem,")
            ' BINARY_CHECKSUM(*) covers every column of the table, not only the columns listed
            ' above, so the value changes when any stored column changes.
            .AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
            .AppendLine("FROM   SangriaNaoRegistrada")
            If CdCaixa <> Nothing Then
                If Not _Where Then
                    .AppendLine("WHERE    ")
                    _Where = True
                Else
                    .AppendLine("         And ")
                End If
                .AppendLine("SangriaNaoRegistrada.Cd_Caixa=@CdCaixa")
            End If

            If CdPessoaUsuaria <> Nothing Then
                If Not _Where Then
                    .AppendLine("WHERE    ")
                    _Where = True
                Else
                    .AppendLine("         And ")
                End If
                .AppendLine("SangriaNaoRegistrada.Cd_PessoaUsuaria=@CdPessoaUsuaria")
            End If

            If CdTipoRecebimento <> Nothing Then
                If Not _Where Then
                    .AppendLine("WHERE    ")
                    _Where = True
                Else
                    .AppendLine("         And ")
                End If
                .AppendLine("SangriaNaoRegistrada.Cd_TipoRecebimento=@CdTipoRecebimento")
            End If

            If CdTipoSangria <> Nothing Then
                If Not _Where Then
                    .AppendLine("WHERE    ")
                    _Where = True
                Else
                    .AppendLine("         And ")
                End If
                .AppendLine("SangriaNaoRegistrada.Cd_TipoSangria=@CdTipoSangria")
            End If

            ' The date filter is added only when both dates are set; a single date is ignored.
            ' Nothing for Date is 1/1/0001. Between includes both ends of the range.
            If DtEmissaoInicial <> Nothing And DtEmissaoFinal <> Nothing Then
                If Not _Where Then
                    .AppendLine("WHERE    ")
                    _Where = True
                Else
                    .AppendLine("         And ")
                End If
                .AppendLine("SangriaNaoRegistrada.Dt_Emissao Between @DtEmissaoInicial AND @DtEmissaoFinal")
            End If

            If NoColetaDeSangria <> Nothing Then
                If Not _Where Then
                    .AppendLine("WHERE    ")
                    _Where = True
                Else
                    .AppendLine("         And ")
                End If
                .AppendLine("SangriaNaoRegistrada.No_ColetaDeSangria=@NoColetaDeSangria")
            End If

            If NoIdentificacao <> Nothing Then
                If Not _Where Then
                    .AppendLine("WHERE    ")
                    _Where = True
                Else
                    .AppendLine("         And ")
                End If
                .AppendLine("SangriaNaoRegistrada.No_Identificacao=@NoIdentificacao")
            End If

            If NoLancamentoCaixaGeral <> Nothing Then
                If Not _Where Then
                    .AppendLine("WHERE    ")
                    _Where = True
                Else
                    .AppendLine("         And ")
                End If
                .AppendLine("SangriaNaoRegistrada.No_LancamentoCaixaGeral=@NoLancamentoCaixaGeral")
            End If

            If NoSangriaNaoRegistrada <> Nothing Then
                If Not _Where Then
                    .AppendLine("WHERE    ")
                    _Where = True
                Else
                    .AppendLine("         And ")
                End If
                .AppendLine("SangriaNaoRegistrada.No_SangriaNaoRegistrada=@NoSangriaNaoRegistrada")
            End If

        End With

        Return IsbSQL.ToString

    End Function
    ''' <summary>
    ''' Looks up one row by its two key parts, usually giving one row. The ByRef arguments are only
    ''' read, never assigned. Either key can be left at 0, which drops that condition. With both at
    ''' 0 every row is returned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoSangriaNaoRegistrada As Integer) As String
        Dim _Where As Boolean

        Dim IsbSQL As New StringBuilder
        With IsbSQL
            .AppendLine("SELECT ")
            .AppendLine("       SangriaNaoRegistrada.Cd_Caixa,")
            .AppendLine("       SangriaNaoRegistrada.Cd_PessoaUsuaria,")
            .AppendLine("       SangriaNaoRegistrada.Cd_TipoRecebimento,")
            .AppendLine("       SangriaNaoRegistrada.Cd_TipoSangria,")
            .AppendLine("       SangriaNaoRegistrada.Dt_Emissao,")
            .AppendLine("       SangriaNaoRegistrada.Ic_Sincronizado,")
            .AppendLine("       SangriaNaoRegistrada.No_ColetaDeSangria,")
            .AppendLine("       SangriaNaoRegistrada.No_Identificacao,")
            .AppendLine("       SangriaNaoRegistrada.No_LancamentoCaixaGeral,")
            .AppendLine("       SangriaNaoRegistrada.No_SangriaNaoRegistrada,")
            .AppendLine("       SangriaNaoRegistrada.Vl_Sangria,")
            .AppendLine("       SangriaNaoRegistrada.Cd_CaixaOrigem,")
            .AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
            .AppendLine("FROM   SangriaNaoRegistrada")
            ' Uses the same WHERE construction as the general select, limited to the two key
            ' columns.
            If CdPessoaUsuaria <> Nothing Then
                If Not _Where Then
                    .AppendLine("WHERE    ")
                    _Where = True
                Else
                    .AppendLine("         And ")
                End If
                .AppendLine("SangriaNaoRegistrada.Cd_PessoaUsuaria=@CdPessoaUsuaria")
            End If

            If NoSangriaNaoRegistrada <> Nothing Then
                If Not _Where Then
                    .AppendLine("WHERE    ")
                    _Where = True
                Else
                    .AppendLine("         And ")
                End If
                .AppendLine("SangriaNaoRegistrada.No_SangriaNaoRegistrada=@NoSangriaNaoRegistrada")
            End If

        End With

        Return IsbSQL.ToString

    End Function
    ''' <summary>
    ''' Uses the same key filter as the row lookup but selects no checksum column, and lists
    ''' Cd_PessoaUsuaria first. Code that reads these columns by position must follow this order.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoSangriaNaoRegistrada As Integer) As String
        Dim _Where As Boolean

        Dim IsbSQL As New StringBuilder
        With IsbSQL
            .AppendLine("SELECT ")
            .AppendLine("       SangriaNaoRegistrada.Cd_PessoaUsuaria,")
            .AppendLine("       SangriaNaoRegistrada.Cd_Caixa,")
            .AppendLine("       SangriaNaoRegistrada.Cd_TipoRecebimento,")
            .AppendLine("       SangriaNaoRegistrada.Cd_TipoSangria,")
            .AppendLine("       SangriaNaoRegistrada.Dt_Emissao,")
            .AppendLine("       SangriaNaoRegistrada.Ic_Sincronizado,")
            .AppendLine("       SangriaNaoRegistrada.No_ColetaDeSangria,")
            .AppendLine("       SangriaNaoRegistrada.No_Identificacao,")
            .AppendLine("       SangriaNaoRegistrada.No_LancamentoCaixaGeral,")
            .AppendLine("       SangriaNaoRegistrada.No_SangriaNaoRegistrada,")
            .AppendLine("       SangriaNaoRegistrada.Vl_Sangria,")
            .AppendLine("       SangriaNaoRegistrada.Cd_CaixaOrigem")
            .AppendLine("FROM   SangriaNaoRegistrada")
            If CdPessoaUsuaria <> Nothing Then
                If Not _Where Then
                    .AppendLine("WHERE    ")
                    _Where = True
                Else
                    .AppendLine("         And ")
                End If
                .AppendLine("SangriaNaoRegistrada.Cd_PessoaUsuaria=@CdPessoaUsuaria")
            End If

            If NoSangriaNaoRegistrada <> Nothing Then
                If Not _Where Then
                    .AppendLine("WHERE    ")
                    _Where = True
                Else
                    .AppendLine("         And ")
                End If
                .AppendLine("SangriaNaoRegistrada.No_SangriaNaoRegistrada=@NoSangriaNaoRegistrada")
            End If

        End With

        Return IsbSQL.ToString

    End Function
    ''' <summary>
    ''' Returns only the row checksum, computed with the same expression as the select builders. The
    ''' value can therefore be compared directly with the No_CheckSum they return for the same row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoSangriaNaoRegistrada As Integer) As String
        Dim _Where As Boolean

        Dim IsbSQL As New StringBuilder
        With IsbSQL
            .AppendLine("SELECT ")
            .AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
            .AppendLine("FROM   SangriaNaoRegistrada")
            If CdPessoaUsuaria <> Nothing Then
                If Not _Where Then
                    .AppendLine("WHERE    ")
                    _Where = True
                Else
                    .AppendLine("         And ")
                End If
                .AppendLine("SangriaNaoRegistrada.Cd_PessoaUsuaria=@CdPessoaUsuaria")
            End If

            If NoSangriaNaoRegistrada <> Nothing Then
                If Not _Where Then
                    .AppendLine("WHERE    ")
                    _Where = True
                Else
                    .AppendLine("         And ")
                End If
                .AppendLine("SangriaNaoRegistrada.No_SangriaNaoRegistrada=@NoSangriaNaoRegistrada")
            End If

        End With

        Return IsbSQL.ToString

    End Function
    Friend Shared Function _consultarSQLInsert() As String

        Dim IsbSQL As New StringBuilder
        With IsbSQL
            .AppendLine("INSERT INTO SangriaNaoRegistrada")
            .AppendLine("           (Cd_Caixa")
            .AppendLine("           ,Cd_PessoaUsuaria")
            .AppendLine("           ,Cd_TipoRecebimento")
            .AppendLine("           ,Cd_TipoSangria")
            .AppendLine("           ,Dt_Emissao")
            .AppendLine("           ,Ic_Sincronizado")
            .AppendLine("           ,No_ColetaDeSangria")
            .AppendLine("           ,No_Identificacao")
            .AppendLine("           ,No_LancamentoCaixaGeral")
            .AppendLine("           ,No_SangriaNaoRegistrada")
            .AppendLine("           ,Vl_Sangria")
            .AppendLine("           ,Cd_CaixaOrigem)")
            .AppendLine("VALUES")
            .AppendLine("           (@Cd_Caixa")
            .AppendLine("           ,@Cd_PessoaUsuaria")
            .AppendLine("           ,@Cd_TipoRecebimento")
            .AppendLine("           ,@Cd_TipoSangria")
            .AppendLine("           ,@Dt_Emissao")
            .AppendLine("           ,@Ic_Sincronizado")
            .AppendLine("           ,@No_ColetaDeSangria")
            .AppendLine("           ,@No_Identificacao")
            .AppendLine("           ,@No_LancamentoCaixaGeral")
            .AppendLine("           ,@No_SangriaNaoRegistrada")
            .AppendLine("           ,@Vl_Sangria")
            .AppendLine("           ,@Cd_CaixaOrigem)")
        End With

        Return IsbSQL.ToString

    End Function
    ''' <summary>
    ''' The two key columns appear only in the WHERE clause, so this statement can change every
    ''' other column but never moves a row to another key.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim IsbSQL As New StringBuilder
        With IsbSQL
            .AppendLine("Update  SangriaNaoRegistrada")
            .AppendLine("SET     Cd_Caixa = @Cd_Caixa")
            .AppendLine("       ,Cd_TipoRecebimento = @Cd_TipoRecebimento")
            .AppendLine("       ,Cd_TipoSangria = @Cd_TipoSangria")
            .AppendLine("       ,Dt_Emissao = @Dt_Emissao")
            .AppendLine("       ,Ic_Sincronizado = @Ic_Sincronizado")
            .AppendLine("       ,No_ColetaDeSangria = @No_ColetaDeSangria")
            .AppendLine("       ,No_Identificacao = @No_Identificacao")
            .AppendLine("       ,No_LancamentoCaixaGeral = @No_LancamentoCaixaGeral")
            .AppendLine("       ,Vl_Sangria = @Vl_Sangria")
            .AppendLine("       ,Cd_CaixaOrigem = @Cd_CaixaOrigem")
            .AppendLine("WHERE   Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
            .AppendLine("        And No_SangriaNaoRegistrada = @No_SangriaNaoRegistrada")

        End With

        Return IsbSQL.ToString

    End Function
    ''' <summary>
    ''' Deletes by the full key. If no row matches, nothing happens; the text itself never fails on
    ''' a missing row.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim IsbSQL As New StringBuilder
        With IsbSQL
            .AppendLine("DELETE ")
            .AppendLine("FROM   SangriaNaoRegistrada")
            .AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
            .AppendLine("       And No_SangriaNaoRegistrada = @No_SangriaNaoRegistrada")

        End With

        Return IsbSQL.ToString

    End Function
    ''' <summary>
    ''' Stores in No_CheckSumPAF a checksum of a fixed string literal followed by the listed
    ''' columns. Cd_CaixaOrigem and the two key columns are not part of it. BINARY_CHECKSUM depends
    ''' on the order of its arguments. This list must therefore stay identical, in the same order,
    ''' to the one in the row validation query; otherwise a freshly stored row no longer checks as
    ''' 0.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim IsbSQL As New StringBuilder
        With IsbSQL
            .AppendLine("Update SangriaNaoRegistrada")
            .AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('CHECKSUM_SALT_PLACEHOLDER', Cd_Caixa")
            .AppendLine("      ,Cd_TipoRecebimento")
            .AppendLine("      ,Cd_TipoSangria")
            .AppendLine("      ,Dt_Emissao")
            .AppendLine("      ,Ic_Sincronizado")
            .AppendLine("      ,No_ColetaDeSangria")
            .AppendLine("      ,No_Identificacao")
            .AppendLine("      ,No_LancamentoCaixaGeral")
            .AppendLine("      ,Vl_Sangria)")
            .AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
            .AppendLine("       And No_SangriaNaoRegistrada = @No_SangriaNaoRegistrada")
        End With

        Return IsbSQL.ToString

    End Function
    ''' <summary>
    ''' Stores the table's current row count as its checksum. If CheckSumTabela has no row named
    ''' SangriaNaoRegistrada, the statement updates nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim IsbSQL As New StringBuilder
        With IsbSQL
            .AppendLine("UPDATE CheckSumTabela")
            .AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM SangriaNaoRegistrada)")
            .AppendLine("WHERE  Nm_Tabela = 'SangriaNaoRegistrada'")
        End With

        Return IsbSQL.ToString

    End Function
    ''' <summary>
    ''' Returns the current row count minus the count last stored by the table checksum update. For
    ''' example, 10 stored and 12 rows now give 2. A result of 0 means the count has not changed
    ''' since the last store. If CheckSumTabela has no matching row, the subquery yields NULL and so
    ''' does the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim IsbSQL As New StringBuilder
        With IsbSQL
            .AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
            .AppendLine("                             FROM   CheckSumTabela")
            .AppendLine("                            WHERE  Nm_Tabela = 'SangriaNaoRegistrada') As Qt_DiferencaCheckSum")
            .AppendLine("FROM   SangriaNaoRegistrada")

        End With

        Return IsbSQL.ToString

    End Function
    ''' <summary>
    ''' Recomputes the row checksum with the same literal and column list as the store statement and
    ''' subtracts it from the stored value. Any edit to a listed column after the last store usually
    ''' makes the result nonzero. If no row matches the key, no row is returned.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim IsbSQL As New StringBuilder
        With IsbSQL
            .AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('CHECKSUM_SALT_PLACEHOLDER', Cd_Caixa")
            .AppendLine("      ,Cd_TipoRecebimento")
            .AppendLine("      ,Cd_TipoSangria")
            .AppendLine("      ,Dt_Emissao")
            .AppendLine("      ,Ic_Sincronizado")
            .AppendLine("      ,No_ColetaDeSangria")
            .AppendLine("      ,No_Identificacao")
            .AppendLine("      ,No_LancamentoCaixaGeral")
            .AppendLine("      ,Vl_Sangria)")
            .AppendLine("FROM   SangriaNaoRegistrada")
            .AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
            .AppendLine("       And No_SangriaNaoRegistrada = @No_SangriaNaoRegistrada")
        End With

        Return IsbSQL.ToString

    End Function
    Friend Shared Function _incluirSangriaNaoRegistradaSQL(ByVal NoColetaDeSangria As Integer) As String

        Dim IsbSQL As New StringBuilder
        With IsbSQL
            .AppendLine("INSERT INTO SangriaNaoRegistrada")
            .AppendLine("           (Cd_PessoaUsuaria")
            .AppendLine("           ,No_SangriaNaoRegistrada")
            .AppendLine("           ,Dt_Emissao")
            .AppendLine("           ,Cd_TipoSangria")
            .AppendLine("           ,Cd_TipoRecebimento")
            .AppendLine("           ,Cd_Caixa")
            .AppendLine("           ,Vl_Sangria")
            ' No_ColetaDeSangria is added to the column list only when positive. The matching
            ' value is added under the same test further down, so both lists always have the same
            ' number of entries.
            If NoColetaDeSangria > 0 Then
                .AppendLine("           ,No_ColetaDeSangria")
            End If
            .AppendLine("           ,No_Identificacao)")
            .AppendLine("Values")
            .AppendLine("           (@CdPessoaUsuaria")
            ' The row number is computed in the statement as the highest number in the whole table
            ' plus 1, across all users. For example, a maximum of 41 gives 42, and an empty table
            ' gives 1, because IsNull turns the NULL Max into 0.
            .AppendLine("           ,(SELECT IsNull(Max(ID.No_SangriaNaoRegistrada),0) + 1 FROM SangriaNaoRegistrada As ID)")
            .AppendLine("           ,@DtEmissao")
            .AppendLine("           ,@CdTipoSangria")
            .AppendLine("           ,@CdTipoRecebimento")
            .AppendLine("           ,@CdCaixa")
            .AppendLine("           ,@VlSangria")
            If NoColetaDeSangria > 0 Then
                ' The collection number is written into the text as a literal, not as a parameter.
                ' Append with no line break puts it right after the @VlSangria line, and the empty
                ' AppendLine that follows ends that line before @NoIdentificacao.
                .Append("," & NoColetaDeSangria)
            End If
            .AppendLine("")
            .AppendLine("           ,@NoIdentificacao)")
            .AppendLine("")



        End With

        Return IsbSQL.ToString

    End Function
    ''' <summary>
    ''' No return type is declared, so the function is typed Object, but it always returns the SQL
    ''' string. It changes only the date, receipt type, cash register, amount and identification.
    ''' Cd_TipoSangria, No_ColetaDeSangria and Ic_Sincronizado keep their stored values. Placeholder
    ''' names follow the include builder's underscore-free style.
    ''' </summary>
    Friend Shared Function _alterarSangriaNaoRegistrada()

        Dim IsbSQL As New StringBuilder
        With IsbSQL
            .AppendLine("Update SangriaNaoRegistrada")
            .AppendLine("SET    Dt_Emissao = @DtEmissao")
            .AppendLine("      ,Cd_TipoRecebimento = @CdTipoRecebimento")
            .AppendLine("      ,Cd_Caixa = @CdCaixa")
            .AppendLine("      ,Vl_Sangria = @VlSangria")
            .AppendLine("      ,No_Identificacao = @NoIdentificacao")
            .AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
            .AppendLine("       And No_SangriaNaoRegistrada = @NoSangriaNaoRegistrada")
            .AppendLine("")

        End With

        Return IsbSQL.ToString
    End Function

End Class
