Friend Class ContaAReceberDeReceitaDALSQL

    ''' <summary>
    ''' Nothing is appended to the builder before ToString, so the returned text is empty.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim vSQL As New System.Text.StringBuilder

        Return vSQL.ToString

    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdContaAReceber As Int32 = 0, _
                                               Optional ByVal CdPessoaUsuaria As Int32 = 0, _
                                               Optional ByVal NoReceita As Int32 = 0 _
                                               ) As String

        ' vWhere starts False (the Boolean default) and flips to True at the first predicate, so
        ' every later predicate is joined with And instead of a second WHERE.
        Dim vWhere As Boolean
        Dim vSQL As New System.Text.StringBuilder

        vSQL.AppendLine("SELECT")
        vSQL.AppendLine("        ContaAReceberDeReceita.Cd_ContaAReceber,")
        vSQL.AppendLine("        ContaAReceberDeReceita.Cd_PessoaUsuaria,")
        vSQL.AppendLine("        ContaAReceberDeReceita.Ic_Sincronizado,")
        vSQL.AppendLine("        ContaAReceberDeReceita.No_Receita,")
        vSQL.AppendLine("        ContaAReceber.Vl_Debito,")
        vSQL.AppendLine("        ContaAReceber.Vl_Pagamentos,")
        vSQL.AppendLine("        ContaAReceber.Vl_Saldo,")
        vSQL.AppendLine("        ContaAReceber.Dt_Vencimento,")
        vSQL.AppendLine("        ContaAReceber.Cd_TipoContaAReceber,")
        vSQL.AppendLine("        ContaAReceber.Nm_IdDocumento,")
        ' Codes 0 through 4 of No_TipoFaturamento get a label and any other code gets an empty
        ' string. The Ds_Origem and Ds_SituacaoPagamento cases below have no Else, so an unlisted
        ' code there yields NULL instead.
        vSQL.AppendLine("        Case No_TipoFaturamento When 0 Then 'NÃO É FATURAMENTO' When 1 Then 'FATURAMENTO CUPOM' When 2 Then 'FATURAMENTO CARTA FRETE' When 3 Then 'FATURAMENTO CARTÃO' When 4 Then 'FATURAMENTO VALE' Else '' End As Ds_TipoFaturamento,")
        vSQL.AppendLine("        Pessoa.Nm_Pessoa,")
        vSQL.AppendLine("        PessoaFuncionario.Nm_Pessoa As Nm_Funcionario,")
        vSQL.AppendLine("        TipoContaAReceber.Nm_Descricao,")
        vSQL.AppendLine("        TipoContaAReceber.Nm_ContaReceber,")
        ' For example, Cd_Origem 20 becomes 'VENDA ACERTADA', and any code other than 10 or 20
        ' leaves Ds_Origem NULL.
        vSQL.AppendLine("        Case Cd_Origem When 10 Then 'VENDA A CRÉDITO' When 20 Then 'VENDA ACERTADA' End As Ds_Origem,")
        vSQL.AppendLine("        CarCob.Nm_CarCob,")
        ' No_SituacaoPagamento 3 yields 'LIQUIDADO'. A 0 or any code above 3 gives NULL.
        vSQL.AppendLine("        Case No_SituacaoPagamento When 1 Then 'PENDENTE' When 2 Then 'PAGO PARCIALMENTE' When 3 Then 'LIQUIDADO' End As Ds_SituacaoPagamento,")
        ' BINARY_CHECKSUM(*) spans every column of every table in the FROM clause, including the
        ' joined Pessoa, TipoContaAReceber and CarCob rows. A change to, say, the customer's name
        ' therefore changes this value even when ContaAReceberDeReceita itself is untouched.
        vSQL.AppendLine("        BINARY_CHECKSUM(*) As No_CheckSum")
        vSQL.AppendLine("FROM    ContaAReceberDeReceita")
        ' The INNER JOIN matches on both the user code and the receivable code. A
        ' ContaAReceberDeReceita row with no matching ContaAReceber, or whose ContaAReceber has no
        ' Pessoa, is left out of the result.
        vSQL.AppendLine("        INNER JOIN ContaAReceber ON ContaAReceber.Cd_PessoaUsuaria = ContaAReceberDeReceita.Cd_PessoaUsuaria")
        vSQL.AppendLine("        	                          And ContaAReceber.Cd_ContaAReceber = ContaAReceberDeReceita.Cd_ContaAReceber")
        vSQL.AppendLine("        INNER JOIN Pessoa On Pessoa.Cd_Pessoa = ContaAReceber.Cd_Pessoa")
        ' The LEFT JOINs keep the row when the employee, guarantor, type or CarCob record is
        ' absent, and their columns then come back NULL. No PessoaAvalista column is selected, so
        ' that join only affects the checksum.
        vSQL.AppendLine("        LEFT JOIN Pessoa As PessoaFuncionario On PessoaFuncionario.Cd_Pessoa = ContaAReceber.Cd_Funcionario")
        vSQL.AppendLine("        LEFT JOIN Pessoa As PessoaAvalista On PessoaAvalista.Cd_Pessoa = ContaAReceber.Cd_PessoaAvalista")
        vSQL.AppendLine("        LEFT JOIN TipoContaAReceber On TipoContaAReceber.Cd_TipoContaAReceber = ContaAReceber.Cd_TipoContaAReceber")
        ' CarCob is matched on the owning user as well as its code, so the same Cd_CarCob under a
        ' different Cd_PessoaUsuaria does not match.
        vSQL.AppendLine("        LEFT JOIN CarCob On CarCob.Cd_PessoaUsuaria  = ContaAReceber.Cd_PessoaUsuaria")
        vSQL.AppendLine("                         And CarCob.Cd_CarCob  = ContaAReceber.Cd_CarCob")

        ' This empty line keeps the last join condition and the optional WHERE on separate lines
        ' of text.
        vSQL.AppendLine("")

        If CdContaAReceber <> 0 Then
            If vWhere = False Then
                vSQL.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("ContaAReceberDeReceita.Cd_ContaAReceber=@CdContaAReceber")
        End If

        If CdPessoaUsuaria <> 0 Then
            If vWhere = False Then
                vSQL.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("ContaAReceberDeReceita.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoReceita <> 0 Then
            If vWhere = False Then
                vSQL.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("ContaAReceberDeReceita.No_Receita=@NoReceita")
        End If

        Return vSQL.ToString

    End Function

    ''' <summary>
    ''' The statement text is identical to _consultarSQLSelect, but all three keys are required.
    ''' With all three nonzero, the filter is the same full key that the update and delete
    ''' statements use. The arguments are ByRef but never assigned here, so the caller's variables
    ''' are left unchanged.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdContaAReceber As Int32, ByRef CdPessoaUsuaria As Int32, ByRef NoReceita As Int32) As String

        Dim vWhere As Boolean
        Dim vSQL As New System.Text.StringBuilder

        vSQL.AppendLine("SELECT")
        vSQL.AppendLine("        ContaAReceberDeReceita.Cd_ContaAReceber,")
        vSQL.AppendLine("        ContaAReceberDeReceita.Cd_PessoaUsuaria,")
        vSQL.AppendLine("        ContaAReceberDeReceita.Ic_Sincronizado,")
        vSQL.AppendLine("        ContaAReceberDeReceita.No_Receita,")
        vSQL.AppendLine("        ContaAReceber.Vl_Debito,")
        vSQL.AppendLine("        ContaAReceber.Vl_Pagamentos,")
        vSQL.AppendLine("        ContaAReceber.Vl_Saldo,")
        vSQL.AppendLine("        ContaAReceber.Dt_Vencimento,")
        vSQL.AppendLine("        ContaAReceber.Cd_TipoContaAReceber,")
        vSQL.AppendLine("        ContaAReceber.Nm_IdDocumento,")
        vSQL.AppendLine("        Case No_TipoFaturamento When 0 Then 'NÃO É FATURAMENTO' When 1 Then 'FATURAMENTO CUPOM' When 2 Then 'FATURAMENTO CARTA FRETE' When 3 Then 'FATURAMENTO CARTÃO' When 4 Then 'FATURAMENTO VALE' Else '' End As Ds_TipoFaturamento,")
        vSQL.AppendLine("        Pessoa.Nm_Pessoa,")
        vSQL.AppendLine("        PessoaFuncionario.Nm_Pessoa As Nm_Funcionario,")
        vSQL.AppendLine("        TipoContaAReceber.Nm_Descricao,")
        vSQL.AppendLine("        TipoContaAReceber.Nm_ContaReceber,")
        vSQL.AppendLine("        Case Cd_Origem When 10 Then 'VENDA A CRÉDITO' When 20 Then 'VENDA ACERTADA' End As Ds_Origem,")
        vSQL.AppendLine("        CarCob.Nm_CarCob,")
        vSQL.AppendLine("        Case No_SituacaoPagamento When 1 Then 'PENDENTE' When 2 Then 'PAGO PARCIALMENTE' When 3 Then 'LIQUIDADO' End As Ds_SituacaoPagamento,")
        vSQL.AppendLine("        BINARY_CHECKSUM(*) As No_CheckSum")
        vSQL.AppendLine("FROM    ContaAReceberDeReceita")
        vSQL.AppendLine("        INNER JOIN ContaAReceber ON ContaAReceber.Cd_PessoaUsuaria = ContaAReceberDeReceita.Cd_PessoaUsuaria")
        vSQL.AppendLine("        	                          And ContaAReceber.Cd_ContaAReceber = ContaAReceberDeReceita.Cd_ContaAReceber")
        vSQL.AppendLine("        INNER JOIN Pessoa On Pessoa.Cd_Pessoa = ContaAReceber.Cd_Pessoa")
        vSQL.AppendLine("        LEFT JOIN Pessoa As PessoaFuncionario On PessoaFuncionario.Cd_Pessoa = ContaAReceber.Cd_Funcionario")
        vSQL.AppendLine("        LEFT JOIN Pessoa As PessoaAvalista On PessoaAvalista.Cd_Pessoa = ContaAReceber.Cd_PessoaAvalista")
        vSQL.AppendLine("        LEFT JOIN TipoContaAReceber On TipoContaAReceber.Cd_TipoContaAReceber = ContaAReceber.Cd_TipoContaAReceber")
        vSQL.AppendLine("        LEFT JOIN CarCob On CarCob.Cd_PessoaUsuaria  = ContaAReceber.Cd_PessoaUsuaria")
        vSQL.AppendLine("                         And CarCob.Cd_CarCob  = ContaAReceber.Cd_CarCob")

        vSQL.AppendLine("")

        If CdContaAReceber <> 0 Then
            If vWhere = False Then
                vSQL.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("ContaAReceberDeReceita.Cd_ContaAReceber=@CdContaAReceber")
        End If

        If CdPessoaUsuaria <> 0 Then
            If vWhere = False Then
                vSQL.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("ContaAReceberDeReceita.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoReceita <> 0 Then
            If vWhere = False Then
                vSQL.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("ContaAReceberDeReceita.No_Receita=@NoReceita")
        End If

        Return vSQL.ToString

    End Function

    ''' <summary>
    ''' Only the four columns of ContaAReceberDeReceita are read, with no joins. A row therefore
    ''' counts as existing here even when it has no matching ContaAReceber or Pessoa, unlike in the
    ''' joined reads, and no checksum is returned.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdContaAReceber As Int32, ByRef CdPessoaUsuaria As Int32, ByRef NoReceita As Int32) As String

        Dim vWhere As Boolean
        Dim vSQL As New System.Text.StringBuilder

        vSQL.AppendLine("SELECT ")
        vSQL.AppendLine("       ContaAReceberDeReceita.Cd_PessoaUsuaria,")
        vSQL.AppendLine("       ContaAReceberDeReceita.Cd_ContaAReceber,")
        vSQL.AppendLine("       ContaAReceberDeReceita.Ic_Sincronizado,")
        vSQL.AppendLine("       ContaAReceberDeReceita.No_Receita")
        vSQL.AppendLine("FROM   ContaAReceberDeReceita")

        If CdContaAReceber <> 0 Then
            If vWhere = False Then
                vSQL.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("ContaAReceberDeReceita.Cd_ContaAReceber=@CdContaAReceber")
        End If

        If CdPessoaUsuaria <> 0 Then
            If vWhere = False Then
                vSQL.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("ContaAReceberDeReceita.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoReceita <> 0 Then
            If vWhere = False Then
                vSQL.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("ContaAReceberDeReceita.No_Receita=@NoReceita")
        End If

        Return vSQL.ToString

    End Function

    ''' <summary>
    ''' The FROM and join list is copied exactly from the joined reads, so for an unchanged row this
    ''' returns the same value as their No_CheckSum column. If the joins in either place are edited,
    ''' the other must be edited too, or the two values stop matching.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdContaAReceber As Int32, ByRef CdPessoaUsuaria As Int32, ByRef NoReceita As Int32) As String

        Dim vWhere As Boolean
        Dim vSQL As New System.Text.StringBuilder

        vSQL.AppendLine("SELECT ")
        vSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        vSQL.AppendLine("FROM   ContaAReceberDeReceita")
        vSQL.AppendLine("        INNER JOIN ContaAReceber ON ContaAReceber.Cd_PessoaUsuaria = ContaAReceberDeReceita.Cd_PessoaUsuaria")
        vSQL.AppendLine("        	                          And ContaAReceber.Cd_ContaAReceber = ContaAReceberDeReceita.Cd_ContaAReceber")
        vSQL.AppendLine("        INNER JOIN Pessoa On Pessoa.Cd_Pessoa = ContaAReceber.Cd_Pessoa")
        vSQL.AppendLine("        LEFT JOIN Pessoa As PessoaFuncionario On PessoaFuncionario.Cd_Pessoa = ContaAReceber.Cd_Funcionario")
        vSQL.AppendLine("        LEFT JOIN Pessoa As PessoaAvalista On PessoaAvalista.Cd_Pessoa = ContaAReceber.Cd_PessoaAvalista")
        vSQL.AppendLine("        LEFT JOIN TipoContaAReceber On TipoContaAReceber.Cd_TipoContaAReceber = ContaAReceber.Cd_TipoContaAReceber")
        vSQL.AppendLine("        LEFT JOIN CarCob On CarCob.Cd_PessoaUsuaria  = ContaAReceber.Cd_PessoaUsuaria")
        vSQL.AppendLine("                         And CarCob.Cd_CarCob  = ContaAReceber.Cd_CarCob")

        ' The WHERE clause is built exactly as in the joined reads, so the same argument values
        ' select the same rows.
        vSQL.AppendLine("")

        If CdContaAReceber <> 0 Then
            If vWhere = False Then
                vSQL.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("ContaAReceberDeReceita.Cd_ContaAReceber=@CdContaAReceber")
        End If

        If CdPessoaUsuaria <> 0 Then
            If vWhere = False Then
                vSQL.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("ContaAReceberDeReceita.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoReceita <> 0 Then
            If vWhere = False Then
                vSQL.AppendLine("WHERE    ")
                vWhere = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("ContaAReceberDeReceita.No_Receita=@NoReceita")
        End If

        Return vSQL.ToString

    End Function

    ''' <summary>
    ''' The statement fills all four columns from @-parameters with underscored names.
    ''' No_CheckSumPAF is not set here, so the per-row check statement has to run after the insert
    ''' to give the row a stored value.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim vSQL As New System.Text.StringBuilder

        vSQL.AppendLine("INSERT INTO ContaAReceberDeReceita")
        vSQL.AppendLine("           (Cd_ContaAReceber")
        vSQL.AppendLine("           ,Cd_PessoaUsuaria")
        vSQL.AppendLine("           ,Ic_Sincronizado")
        vSQL.AppendLine("           ,No_Receita)")
        vSQL.AppendLine("VALUES")
        vSQL.AppendLine("           (@Cd_ContaAReceber")
        vSQL.AppendLine("           ,@Cd_PessoaUsuaria")
        vSQL.AppendLine("           ,@Ic_Sincronizado")
        vSQL.AppendLine("           ,@No_Receita)")

        Return vSQL.ToString

    End Function

    ''' <summary>
    ''' Only Ic_Sincronizado is changed, and all three key columns appear only in the WHERE clause.
    ''' To change Cd_ContaAReceber, Cd_PessoaUsuaria or No_Receita, the row must be deleted and
    ''' inserted again.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim vSQL As New System.Text.StringBuilder

        vSQL.AppendLine("Update ContaAReceberDeReceita")
        vSQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        vSQL.AppendLine("WHERE  Cd_ContaAReceber = @Cd_ContaAReceber")
        vSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        vSQL.AppendLine("       And No_Receita = @No_Receita")

        Return vSQL.ToString

    End Function

    ''' <summary>
    ''' The delete removes every row that matches all three key parameters. No key column is
    ''' optional here, unlike in the filter builders.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim vSQL As New System.Text.StringBuilder

        vSQL.AppendLine("DELETE ")
        vSQL.AppendLine("FROM   ContaAReceberDeReceita")
        vSQL.AppendLine("WHERE  Cd_ContaAReceber = @Cd_ContaAReceber")
        vSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        vSQL.AppendLine("       And No_Receita = @No_Receita")

        Return vSQL.ToString

    End Function

    ''' <summary>
    ''' Stores a per-row value in No_CheckSumPAF for the row chosen by the three key parameters.
    ''' _selectValidarCheckSumDeRegistroPAFSQL later subtracts a recomputed value from it, so the
    ''' BINARY_CHECKSUM expression in both methods has to stay identical, character for character.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim vSQL As New System.Text.StringBuilder

        vSQL.AppendLine("Update ContaAReceberDeReceita")
        vSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        vSQL.AppendLine("WHERE  Cd_ContaAReceber = @Cd_ContaAReceber")
        vSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        vSQL.AppendLine("       And No_Receita = @No_Receita")

        Return vSQL.ToString

    End Function

    ''' <summary>
    ''' Writes the current row count of ContaAReceberDeReceita into the CheckSumTabela row named
    ''' 'ContaAReceberDeReceita'. If no such row exists, the UPDATE affects nothing and no count is
    ''' stored.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim vSQL As New System.Text.StringBuilder

        vSQL.AppendLine("UPDATE CheckSumTabela")
        vSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ContaAReceberDeReceita)")
        vSQL.AppendLine("WHERE  Nm_Tabela = 'ContaAReceberDeReceita'")

        Return vSQL.ToString

    End Function

    ''' <summary>
    ''' Returns the current row count minus the stored count, so 0 means the count is unchanged
    ''' since the last store. For example, a stored 10 with 12 rows now gives 2. If CheckSumTabela
    ''' has no row for this table, the subquery is NULL and so is the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim vSQL As New System.Text.StringBuilder

        vSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        vSQL.AppendLine("                             FROM   CheckSumTabela")
        vSQL.AppendLine("                            WHERE  Nm_Tabela = 'ContaAReceberDeReceita') As Qt_DiferencaCheckSum")
        vSQL.AppendLine("FROM   ContaAReceberDeReceita")

        Return vSQL.ToString

    End Function

    ''' <summary>
    ''' Returns the stored No_CheckSumPAF minus a fresh computation for the row chosen by the three
    ''' key parameters. The result is 0 when the value is unchanged since
    ''' _selectUpDateCheckSumDeRegistroPAFSQL last ran for that row.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim vSQL As New System.Text.StringBuilder

        vSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        vSQL.AppendLine("WHERE  Cd_ContaAReceber = @Cd_ContaAReceber")
        vSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        vSQL.AppendLine("       And No_Receita = @No_Receita")

        Return vSQL.ToString

    End Function

End Class
