' Builds the SQL text for the Emprestimo table as strings. The caller executes each string and
' binds its named parameters; nothing here opens a connection or runs a command. The filtered
' SELECTs bind names without underscores, such as @CdEmprestimo, while the INSERT, UPDATE, DELETE
' and checksum statements bind underscored names, such as @Cd_Emprestimo, so each caller must
' match the statement it runs. The checksum methods work in pairs. The two update methods store a
' row checksum and a table row count, and the two validate methods recompute them and return the
' difference, which is zero while nothing has changed outside them.
Imports System.Text

''' <summary>
''' Has no fields or instance members, only Shared builders, so calls share no state and can run in
''' any order.
''' </summary>
Class EmprestimoDALSQL
    ''' <summary>
    ''' Returns a two-statement batch. The SELECT reads the counter before the UPDATE increments it,
    ''' so the caller gets the value before the increment. The result joins the digits of
    ''' No_Sequencial and Parametro.No_BD as text, then converts them back to an integer. For
    ''' example, counter 15 and No_BD 3 give '15' + '3' = '153', which is 153. The next call returns
    ''' 163. The comma join pairs the counter row with every Parametro row, so one row comes back
    ''' per Parametro row.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQl As New StringBuilder
        SQl.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        SQl.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        SQl.AppendLine("WHERE  Nm_Atributo = 'Cd_Emprestimo'")
        SQl.AppendLine("UPDATE SequenciadorGeral ")
        SQl.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        SQl.AppendLine("WHERE  Nm_Atributo = 'Cd_Emprestimo'")
        Return SQl.ToString()
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdContaAReceber As Integer = 0,
                           Optional ByVal CdEmprestimo As Integer = 0,
                           Optional ByVal CdPessoaUsuaria As Integer = 0,
                           Optional ByVal DtEmprestimoInicial As Date = #1/1/0001#,
                           Optional ByVal DtEmprestimoFinal As Date = #1/1/0001#,
                           Optional DtVencimentoInicial As Date = #1/1/0001#,
                           Optional DtVencimentoFinal As Date = #1/1/0001#,
                           Optional ByVal NoContasAPagar As Integer = 0,
                           Optional ByVal NoDestinoRecurso As Integer = 0,
                           Optional ByVal NoLancamentoCaixaGeral As Integer = 0,
                           Optional ByVal NoLanCcBancaria As Integer = 0,
                           Optional ByVal NoOperacao As Integer = 0,
                           Optional ByVal NoOrigemRecurso As Integer = 0,
                           Optional ByVal NmPessoa As String = "") As String
        Dim SQl As New StringBuilder
        SQl.AppendLine("SELECT ")
        SQl.AppendLine("       Emprestimo.Cd_Agencia,")
        SQl.AppendLine("       Emprestimo.Cd_Banco,")
        SQl.AppendLine("       Emprestimo.Cd_Conta,")
        SQl.AppendLine("       Emprestimo.Cd_ContaAReceber,")
        SQl.AppendLine("       Emprestimo.Cd_Emprestimo,")
        SQl.AppendLine("       Emprestimo.Cd_Pessoa,")
        SQl.AppendLine("       Emprestimo.Cd_PessoaUsuaria,")
        SQl.AppendLine("       Emprestimo.Dt_Emprestimo,")
        SQl.AppendLine("       Emprestimo.Dt_Vencimento,")
        SQl.AppendLine("       Emprestimo.Ic_Sincronizado,")
        SQl.AppendLine("       Emprestimo.No_ContasAPagar,")
        SQl.AppendLine("       Emprestimo.No_DestinoRecurso,")
        SQl.AppendLine("       Emprestimo.No_LancamentoCaixaGeral,")
        SQl.AppendLine("       Emprestimo.No_LanCcBancaria,")
        SQl.AppendLine("       Emprestimo.No_Operacao,")
        SQl.AppendLine("       Emprestimo.No_OrigemRecurso,")
        SQl.AppendLine("       Emprestimo.Vl_Emprestimo,")
        SQl.AppendLine("       Pessoa.Nm_Pessoa,")
        ' Turns the numeric codes into labels: 1 and 2 get text, and any other value yields NULL
        ' in these columns.
        SQl.AppendLine("       Case No_Operacao When 1 Then 'EMPRESA EMPRESTA' When 2  Then 'EMPRESA TOMA EMPRESTIMO' End As Ds_Operacao,")
        SQl.AppendLine("       Case No_OrigemRecurso When 1 Then 'CAIXA GERAL' When 2 Then 'CONTA BANCO' End As Ds_OrigemRecurso,")
        SQl.AppendLine("       Case No_DestinoRecurso When 1 Then 'CAIXA GERAL' When 2 Then 'CONTA BANCO' End As Ds_DestinoRecurso,")
        ' In a SELECT, the * in BINARY_CHECKSUM(*) covers every column of the FROM tables, both
        ' Emprestimo and the joined Pessoa, not just the select list. This gives the same value
        ' that _obterNoCheckSumSQLSelect computes for the same row.
        SQl.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQl.AppendLine("FROM   Emprestimo")
        SQl.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Emprestimo.Cd_Pessoa")
        ' Starts as False, the Boolean default. It flips on the first predicate, so later
        ' predicates are joined with And instead of a second WHERE.
        Dim ExisteWhere As Boolean
        If CdContaAReceber <> 0 Then
            If ExisteWhere = False Then
                SQl.AppendLine("WHERE    ")
                ExisteWhere = True
            Else
                SQl.AppendLine("         And ")
            End If
            SQl.AppendLine("Emprestimo.Cd_ContaAReceber=@CdContaAReceber")
        End If
        If CdEmprestimo <> 0 Then
            If ExisteWhere = False Then
                SQl.AppendLine("WHERE    ")
                ExisteWhere = True
            Else
                SQl.AppendLine("         And ")
            End If
            SQl.AppendLine("Emprestimo.Cd_Emprestimo=@CdEmprestimo")
        End If
        If CdPessoaUsuaria <> 0 Then
            If ExisteWhere = False Then
                SQl.AppendLine("WHERE    ")
                ExisteWhere = True
            Else
                SQl.AppendLine("         And ")
            End If
            SQl.AppendLine("Emprestimo.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
         ' The date range applies only when both bounds are set; a lone start or end date is
         ' silently ignored. Between includes both ends. For example, bounds 1 March and 31 March
         ' include loans dated exactly on either day.
         If DtEmprestimoInicial <> #1/1/0001# And DtEmprestimoFinal <> #1/1/0001# Then
             If ExisteWhere = False Then
                 SQl.AppendLine("WHERE    ")
                 ExisteWhere = True
             Else
                 SQl.AppendLine("         And ")
             End If
            SQl.AppendLine("Emprestimo.Dt_Emprestimo Between @DtEmprestimoInicial AND @DtEmprestimoFinal")
        End If
         ' Follows the same rule as the loan date range: both due-date bounds must differ from the
         ' zero date, or no due-date filter is added.
         If DtVencimentoInicial <> #1/1/0001# And DtVencimentoFinal <> #1/1/0001# Then
             If ExisteWhere = False Then
                 SQl.AppendLine("WHERE    ")
                 ExisteWhere = True
             Else
                 SQl.AppendLine("         And ")
             End If
            SQl.AppendLine("Emprestimo.Dt_Vencimento Between @DtVencimentoInicial AND @DtVencimentoFinal")
        End If
        If NoContasAPagar <> 0 Then
            If ExisteWhere = False Then
                SQl.AppendLine("WHERE    ")
                ExisteWhere = True
            Else
                SQl.AppendLine("         And ")
            End If
            SQl.AppendLine("Emprestimo.No_ContasAPagar=@NoContasAPagar")
        End If
        If NoDestinoRecurso <> 0 Then
            If ExisteWhere = False Then
                SQl.AppendLine("WHERE    ")
                ExisteWhere = True
            Else
                SQl.AppendLine("         And ")
            End If
            SQl.AppendLine("Emprestimo.No_DestinoRecurso=@NoDestinoRecurso")
        End If
        If NoLancamentoCaixaGeral <> 0 Then
            If ExisteWhere = False Then
                SQl.AppendLine("WHERE    ")
                ExisteWhere = True
            Else
                SQl.AppendLine("         And ")
            End If
            SQl.AppendLine("Emprestimo.No_LancamentoCaixaGeral=@NoLancamentoCaixaGeral")
        End If
        If NoLanCcBancaria <> 0 Then
            If ExisteWhere = False Then
                SQl.AppendLine("WHERE    ")
                ExisteWhere = True
            Else
                SQl.AppendLine("         And ")
            End If
            SQl.AppendLine("Emprestimo.No_LanCcBancaria=@NoLanCcBancaria")
        End If
        If NoOperacao <> 0 Then
            If ExisteWhere = False Then
                SQl.AppendLine("WHERE    ")
                ExisteWhere = True
            Else
                SQl.AppendLine("         And ")
            End If
            SQl.AppendLine("Emprestimo.No_Operacao=@NoOperacao")
        End If
        If NoOrigemRecurso <> 0 Then
            If ExisteWhere = False Then
                SQl.AppendLine("WHERE    ")
                ExisteWhere = True
            Else
                SQl.AppendLine("         And ")
            End If
            SQl.AppendLine("Emprestimo.No_OrigemRecurso=@NoOrigemRecurso")
        End If
        ' The comparison uses Like, but no wildcards are added here. The caller must put any % or
        ' _ into the @NmPessoa value, or the match is exact.
        If NmPessoa <> String.Empty Then
            If ExisteWhere = False Then
                SQl.AppendLine("WHERE    ")
                ExisteWhere = True
            Else
                SQl.AppendLine("         And ")
            End If
            SQl.AppendLine("Pessoa.Nm_Pessoa Like @NmPessoa")
        End If
        Return SQl.ToString()
    End Function

    ''' <summary>
    ''' Builds the same projection as _consultarSQLSelect, filtered only by the two key parts. Both
    ''' arguments are only read, never assigned. A zero key part drops its predicate, so zero for
    ''' both returns every joined row.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdEmprestimo As Integer, _
                           ByRef CdPessoaUsuaria As Integer) As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       Emprestimo.Cd_Agencia,")
        sql.AppendLine("       Emprestimo.Cd_Banco,")
        sql.AppendLine("       Emprestimo.Cd_Conta,")
        sql.AppendLine("       Emprestimo.Cd_ContaAReceber,")
        sql.AppendLine("       Emprestimo.Cd_Emprestimo,")
        sql.AppendLine("       Emprestimo.Cd_Pessoa,")
        sql.AppendLine("       Emprestimo.Cd_PessoaUsuaria,")
        sql.AppendLine("       Emprestimo.Dt_Emprestimo,")
        sql.AppendLine("       Emprestimo.Dt_Vencimento,")
        sql.AppendLine("       Emprestimo.Ic_Sincronizado,")
        sql.AppendLine("       Emprestimo.No_ContasAPagar,")
        sql.AppendLine("       Emprestimo.No_DestinoRecurso,")
        sql.AppendLine("       Emprestimo.No_LancamentoCaixaGeral,")
        sql.AppendLine("       Emprestimo.No_LanCcBancaria,")
        sql.AppendLine("       Emprestimo.No_Operacao,")
        sql.AppendLine("       Emprestimo.No_OrigemRecurso,")
        sql.AppendLine("       Emprestimo.Vl_Emprestimo,")
        sql.AppendLine("       Pessoa.Nm_Pessoa,")
        sql.AppendLine("       Case No_Operacao When 1 Then 'EMPRESA EMPRESTA' When 2  Then 'EMPRESA TOMA EMPRESTIMO' End As Ds_Operacao,")
        sql.AppendLine("       Case No_OrigemRecurso When 1 Then 'CAIXA GERAL' When 2 Then 'CONTA BANCO' End As Ds_OrigemRecurso,")
        sql.AppendLine("       Case No_DestinoRecurso When 1 Then 'CAIXA GERAL' When 2 Then 'CONTA BANCO' End As Ds_DestinoRecurso,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   Emprestimo")
        sql.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Emprestimo.Cd_Pessoa")
        Dim ExisteWhere As Boolean
        If CdEmprestimo <> 0 Then
            If ExisteWhere = False Then
                sql.AppendLine("WHERE    ")
                ExisteWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Emprestimo.Cd_Emprestimo=@CdEmprestimo")
        End If
        If CdPessoaUsuaria <> 0 Then
            If ExisteWhere = False Then
                sql.AppendLine("WHERE    ")
                ExisteWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Emprestimo.Cd_PessoaUsuaria=@CdPessoaUsuaria")
            End If
        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Reads the loan columns without joining Pessoa, so a loan is found even when its Cd_Pessoa
    ''' has no Pessoa row. It also returns no checksum or label columns. As in the other key
    ''' queries, zero for both keys removes the WHERE clause entirely.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdEmprestimo As Integer, _
                           ByRef CdPessoaUsuaria As Integer) As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       Emprestimo.Cd_PessoaUsuaria,")
        sql.AppendLine("       Emprestimo.Cd_Agencia,")
        sql.AppendLine("       Emprestimo.Cd_Banco,")
        sql.AppendLine("       Emprestimo.Cd_Conta,")
        sql.AppendLine("       Emprestimo.Cd_ContaAReceber,")
        sql.AppendLine("       Emprestimo.Cd_Emprestimo,")
        sql.AppendLine("       Emprestimo.Cd_Pessoa,")
        sql.AppendLine("       Emprestimo.Dt_Emprestimo,")
        sql.AppendLine("       Emprestimo.Dt_Vencimento,")
        sql.AppendLine("       Emprestimo.Ic_Sincronizado,")
        sql.AppendLine("       Emprestimo.No_ContasAPagar,")
        sql.AppendLine("       Emprestimo.No_DestinoRecurso,")
        sql.AppendLine("       Emprestimo.No_LancamentoCaixaGeral,")
        sql.AppendLine("       Emprestimo.No_LanCcBancaria,")
        sql.AppendLine("       Emprestimo.No_Operacao,")
        sql.AppendLine("       Emprestimo.No_OrigemRecurso,")
        sql.AppendLine("       Emprestimo.Vl_Emprestimo")
        sql.AppendLine("FROM   Emprestimo")
        Dim ExisteWhere As Boolean
        If CdEmprestimo <> 0 Then
            If ExisteWhere = False Then
                sql.AppendLine("WHERE    ")
                ExisteWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Emprestimo.Cd_Emprestimo=@CdEmprestimo")
        End If
        If CdPessoaUsuaria <> 0 Then
            If ExisteWhere = False Then
                sql.AppendLine("WHERE    ")
                ExisteWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Emprestimo.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Returns only the checksum, using the same join and key filters as _obterSQLSelect. A
    ''' No_CheckSum read earlier with the full row can therefore be compared with a fresh value to
    ''' tell whether the joined row changed since that read.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdEmprestimo As Integer, _
                           ByRef CdPessoaUsuaria As Integer) As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   Emprestimo")
        sql.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Emprestimo.Cd_Pessoa")
        Dim ExisteWhere As Boolean
        If CdEmprestimo <> 0 Then
            If ExisteWhere = False Then
                sql.AppendLine("WHERE    ")
                ExisteWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Emprestimo.Cd_Emprestimo=@CdEmprestimo")
        End If
        If CdPessoaUsuaria <> 0 Then
            If ExisteWhere = False Then
                sql.AppendLine("WHERE    ")
                ExisteWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Emprestimo.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Writes every column, including Cd_Emprestimo, so the caller must supply the new code, for
    ''' example the value returned by _consultarSQLSelectIdentificador. No_CheckSumPAF is not set
    ''' here, so the row has no stored row checksum until _selectUpDateCheckSumDeRegistroPAFSQL runs
    ''' for it.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim SQl As New StringBuilder
        SQl.AppendLine("INSERT INTO Emprestimo")
        SQl.AppendLine("           (Cd_Agencia")
        SQl.AppendLine("           ,Cd_Banco")
        SQl.AppendLine("           ,Cd_Conta")
        SQl.AppendLine("           ,Cd_ContaAReceber")
        SQl.AppendLine("           ,Cd_Emprestimo")
        SQl.AppendLine("           ,Cd_Pessoa")
        SQl.AppendLine("           ,Cd_PessoaUsuaria")
        SQl.AppendLine("           ,Dt_Emprestimo")
        SQl.AppendLine("           ,Dt_Vencimento")
        SQl.AppendLine("           ,Ic_Sincronizado")
        SQl.AppendLine("           ,No_ContasAPagar")
        SQl.AppendLine("           ,No_DestinoRecurso")
        SQl.AppendLine("           ,No_LancamentoCaixaGeral")
        SQl.AppendLine("           ,No_LanCcBancaria")
        SQl.AppendLine("           ,No_Operacao")
        SQl.AppendLine("           ,No_OrigemRecurso")
        SQl.AppendLine("           ,Vl_Emprestimo)")
        SQl.AppendLine("VALUES")
        SQl.AppendLine("           (@Cd_Agencia")
        SQl.AppendLine("           ,@Cd_Banco")
        SQl.AppendLine("           ,@Cd_Conta")
        SQl.AppendLine("           ,@Cd_ContaAReceber")
        SQl.AppendLine("           ,@Cd_Emprestimo")
        SQl.AppendLine("           ,@Cd_Pessoa")
        SQl.AppendLine("           ,@Cd_PessoaUsuaria")
        SQl.AppendLine("           ,@Dt_Emprestimo")
        SQl.AppendLine("           ,@Dt_Vencimento")
        SQl.AppendLine("           ,@Ic_Sincronizado")
        SQl.AppendLine("           ,@No_ContasAPagar")
        SQl.AppendLine("           ,@No_DestinoRecurso")
        SQl.AppendLine("           ,@No_LancamentoCaixaGeral")
        SQl.AppendLine("           ,@No_LanCcBancaria")
        SQl.AppendLine("           ,@No_Operacao")
        SQl.AppendLine("           ,@No_OrigemRecurso")
        SQl.AppendLine("           ,@Vl_Emprestimo)")
        Return SQl.ToString()
    End Function

    ''' <summary>
    ''' Cd_Emprestimo and Cd_PessoaUsuaria appear only in the WHERE clause, never in SET. This makes
    ''' them the composite key: this statement cannot change them, and a key pair with no matching
    ''' row updates nothing.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQl As New StringBuilder
        SQl.AppendLine("Update Emprestimo")
        SQl.AppendLine("SET    Cd_Agencia = @Cd_Agencia")
        SQl.AppendLine("      ,Cd_Banco = @Cd_Banco")
        SQl.AppendLine("      ,Cd_Conta = @Cd_Conta")
        SQl.AppendLine("      ,Cd_ContaAReceber = @Cd_ContaAReceber")
        SQl.AppendLine("      ,Cd_Pessoa = @Cd_Pessoa")
        SQl.AppendLine("      ,Dt_Emprestimo = @Dt_Emprestimo")
        SQl.AppendLine("      ,Dt_Vencimento = @Dt_Vencimento")
        SQl.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQl.AppendLine("      ,No_ContasAPagar = @No_ContasAPagar")
        SQl.AppendLine("      ,No_DestinoRecurso = @No_DestinoRecurso")
        SQl.AppendLine("      ,No_LancamentoCaixaGeral = @No_LancamentoCaixaGeral")
        SQl.AppendLine("      ,No_LanCcBancaria = @No_LanCcBancaria")
        SQl.AppendLine("      ,No_Operacao = @No_Operacao")
        SQl.AppendLine("      ,No_OrigemRecurso = @No_OrigemRecurso")
        SQl.AppendLine("      ,Vl_Emprestimo = @Vl_Emprestimo")
        SQl.AppendLine("WHERE  Cd_Emprestimo = @Cd_Emprestimo")
        SQl.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return SQl.ToString()
    End Function

    Friend Shared Function _consultarSQLDelete() As String
        Dim SQl As New StringBuilder
        SQl.AppendLine("DELETE ")
        SQl.AppendLine("FROM   Emprestimo")
        SQl.AppendLine("WHERE  Cd_Emprestimo = @Cd_Emprestimo")
        SQl.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return SQl.ToString()
    End Function

    ''' <summary>
    ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM over the fixed literal followed by the listed
    ''' columns. This argument list must stay identical in content and order to the one in
    ''' _selectValidarCheckSumDeRegistroPAFSQL, because any difference makes validation non-zero for
    ''' unchanged rows. The key columns are not in the list, and neither is No_CheckSumPAF itself.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim SQl As New StringBuilder

        SQl.AppendLine("Update Emprestimo")
        SQl.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_Agencia")
        SQl.AppendLine("      ,Cd_Banco")
        SQl.AppendLine("      ,Cd_Conta")
        SQl.AppendLine("      ,Cd_ContaAReceber")
        SQl.AppendLine("      ,Cd_Pessoa")
        SQl.AppendLine("      ,Dt_Emprestimo")
        SQl.AppendLine("      ,Dt_Vencimento")
        SQl.AppendLine("      ,Ic_Sincronizado")
        SQl.AppendLine("      ,No_ContasAPagar")
        SQl.AppendLine("      ,No_DestinoRecurso")
        SQl.AppendLine("      ,No_LancamentoCaixaGeral")
        SQl.AppendLine("      ,No_LanCcBancaria")
        SQl.AppendLine("      ,No_Operacao")
        SQl.AppendLine("      ,No_OrigemRecurso")
        SQl.AppendLine("      ,Vl_Emprestimo)")
        SQl.AppendLine("WHERE  Cd_Emprestimo = @Cd_Emprestimo")
        SQl.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SQl.ToString()
    End Function

    ''' <summary>
    ''' Despite the column name, the value stored is the table's current row count, taken inside the
    ''' same UPDATE. For example, with 12 loans it stores 12 in the CheckSumTabela row whose
    ''' Nm_Tabela is 'Emprestimo'. If that row does not exist, nothing is updated.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim SQl As New StringBuilder

        SQl.AppendLine("UPDATE CheckSumTabela")
        SQl.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM Emprestimo)")
        SQl.AppendLine("WHERE  Nm_Tabela = 'Emprestimo'")

        Return SQl.ToString()
    End Function

    ''' <summary>
    ''' Returns the current row count minus the stored one: 0 when they agree, and for example 13 -
    ''' 12 = 1 after an insert that was not followed by _selectUpDateCheckSumDeTabelaPAFSQL. If
    ''' CheckSumTabela has no 'Emprestimo' row, the subquery is NULL and so is the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim SQl As New StringBuilder

        SQl.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQl.AppendLine("                             FROM   CheckSumTabela")
        SQl.AppendLine("                            WHERE  Nm_Tabela = 'Emprestimo') As Qt_DiferencaCheckSum")
        SQl.AppendLine("FROM   Emprestimo")

        Return SQl.ToString()
    End Function

    ''' <summary>
    ''' Returns the stored row checksum minus a fresh one built over the same literal and columns,
    ''' in the same order, as the update method. The result is 0 when the row is unchanged since the
    ''' last stored checksum and non-zero after any edit that changes the checksum. It is NULL while
    ''' No_ChecksumPAF has never been set, as after an insert. No row is returned when the key pair
    ''' matches nothing.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim SQl As New StringBuilder

        SQl.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_Agencia")
        SQl.AppendLine("      ,Cd_Banco")
        SQl.AppendLine("      ,Cd_Conta")
        SQl.AppendLine("      ,Cd_ContaAReceber")
        SQl.AppendLine("      ,Cd_Pessoa")
        SQl.AppendLine("      ,Dt_Emprestimo")
        SQl.AppendLine("      ,Dt_Vencimento")
        SQl.AppendLine("      ,Ic_Sincronizado")
        SQl.AppendLine("      ,No_ContasAPagar")
        SQl.AppendLine("      ,No_DestinoRecurso")
        SQl.AppendLine("      ,No_LancamentoCaixaGeral")
        SQl.AppendLine("      ,No_LanCcBancaria")
        SQl.AppendLine("      ,No_Operacao")
        SQl.AppendLine("      ,No_OrigemRecurso")
        SQl.AppendLine("      ,Vl_Emprestimo)")
        SQl.AppendLine("FROM   Emprestimo")
        SQl.AppendLine("WHERE  Cd_Emprestimo = @Cd_Emprestimo")
        SQl.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SQl.ToString()
    End Function

End Class
