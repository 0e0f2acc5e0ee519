Friend Class CartaoRfIdDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New System.Text.StringBuilder


        Return sql.ToString

    End Function

    ''' <summary>
    ''' Every argument defaults to 0 or "", and a default leaves its condition out entirely, so a
    ''' call with no arguments returns every card row. Each Like filter upper-cases only the column,
    ''' so the caller must pass an upper-case pattern, including any % wildcards, for the match to
    ''' ignore stored case. DsEtiqueta and DsIdentificadorCartao are trimmed before the blank test,
    ''' so Nothing there raises a NullReferenceException. NmPessoa and NmFuncionario are not
    ''' trimmed, so a value of only spaces still adds its Like condition.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdFuncionario As Integer = 0,
                                               Optional ByVal CdPessoaUsuaria As Integer = 0,
                                               Optional ByVal CdPessoa As Integer = 0,
                                               Optional ByVal DsEtiqueta As String = "",
                                               Optional ByVal DsIdentificadorCartao As String = "",
                                               Optional ByVal NmPessoa As String = "",
                                               Optional ByVal NmFuncionario As String = "",
                                               Optional ByVal NoTipoIdentificacao As Integer = 0) As String
        Dim sql As New System.Text.StringBuilder
        ' Starts False, and becomes True when the first condition writes WHERE, so each later
        ' condition is joined with And. Example: CdFuncionario=5 and NoTipoIdentificacao=1 produce
        ' "WHERE CartaoRfId.Cd_Funcionario=@CdFuncionario And
        ' CartaoRfId.No_TipoIdentificacao=@NoTipoIdentificacao", each piece on its own line.
        Dim where As Boolean
        sql.AppendLine("SELECT ")
        sql.AppendLine("       CartaoRfId.Cd_Pessoa,")
        sql.AppendLine("       CartaoRfId.Cd_Veiculo,")
        sql.AppendLine("       CartaoRfId.Cd_Funcionario,")
        sql.AppendLine("       CartaoRfId.Cd_PessoaUsuaria,")
        sql.AppendLine("       CartaoRfId.Ds_Etiqueta,")
        sql.AppendLine("       CartaoRfId.Ds_IdentificadorCartao,")
        sql.AppendLine("       CartaoRfId.Ds_TipoAtualizacaoAutomacao,")
        sql.AppendLine("       CartaoRfId.Ic_Sincronizado,")
        sql.AppendLine("       CartaoRfId.No_PosicaoRegistro,")
        sql.AppendLine("       CartaoRfId.Im_Etiqueta,")
        sql.AppendLine("       CartaoRfId.Im_Veiculo,")
        sql.AppendLine("       CartaoRfId.No_TipoIdentificacao,")
        ' Turns the numeric type code into a readable label; any code other than 1, 2, 98 or 99
        ' yields NULL in Ds_TipoIdentificacao.
        sql.AppendLine("       Case CartaoRfId.No_TipoIdentificacao When 1 then 'FRENTISTA'")
        sql.AppendLine("                                            When 2 then 'CLIENTE FIDELIDADE'")
        sql.AppendLine("                                            When 98 then 'A DEFINIR'")
        sql.AppendLine("                                            When 99 then 'EXCLUIDO'")
        sql.AppendLine("       End As Ds_TipoIdentificacao,")
        sql.AppendLine("       PessoaFuncionario.Nm_Pessoa As Nm_Funcionario,")
        sql.AppendLine("       Pessoa.Nm_Pessoa As Nm_Pessoa,")
        ' BINARY_CHECKSUM(*) is taken over every column in the FROM clause, including both joined
        ' Pessoa rows, so renaming the linked person or employee also changes No_CheckSum.
        ' _obterNoCheckSumSQLSelect uses the same FROM clause so its value can be compared with
        ' this one.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   CartaoRfId")
        ' LEFT JOINs keep cards with no employee or no person; their name columns then come back
        ' NULL. Pessoa is joined twice, under an alias, to fetch the employee's name and the
        ' owner's name separately.
        sql.AppendLine("       LEFT JOIN Pessoa As PessoaFuncionario On PessoaFuncionario.Cd_Pessoa = CartaoRfId.Cd_Funcionario")
        sql.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = CartaoRfId.Cd_Pessoa")

        If CdFuncionario <> 0 Then
            ' In this single-line If, both statements before Else belong to the Then branch, so
            ' the flag is set only when WHERE is written. Splitting the line without keeping that
            ' grouping would produce two WHERE keywords.
            If Not where Then sql.AppendLine("WHERE    ") : where = True Else sql.AppendLine("         And ")
            sql.AppendLine("CartaoRfId.Cd_Funcionario=@CdFuncionario")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not where Then sql.AppendLine("WHERE    ") : where = True Else sql.AppendLine("         And ")
            sql.AppendLine("CartaoRfId.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdPessoa <> 0 Then
            If Not where Then sql.AppendLine("WHERE    ") : where = True Else sql.AppendLine("         And ")
            sql.AppendLine("CartaoRfId.Cd_Pessoa =@CdPessoa")
        End If

        If DsEtiqueta.Trim <> "" Then
            If Not where Then sql.AppendLine("WHERE    ") : where = True Else sql.AppendLine("         And ")
            sql.AppendLine("Upper(CartaoRfId.Ds_Etiqueta) Like @DsEtiqueta")
        End If

        If DsIdentificadorCartao.Trim <> "" Then
            If Not where Then sql.AppendLine("WHERE    ") : where = True Else sql.AppendLine("         And ")
            sql.AppendLine("Upper(CartaoRfId.Ds_IdentificadorCartao) Like @DsIdentificadorCartao")
        End If

        If NmPessoa <> "" Then
            If Not where Then sql.AppendLine("WHERE    ") : where = True Else sql.AppendLine("         And ")
            sql.AppendLine("Upper(Pessoa.Nm_Pessoa) Like @NmPessoa")
        End If

        If NmFuncionario <> "" Then
            If Not where Then sql.AppendLine("WHERE    ") : where = True Else sql.AppendLine("         And ")
            sql.AppendLine("Upper(PessoaFuncionario.Nm_Pessoa) Like @NmFuncionario")
        End If

        If NoTipoIdentificacao <> 0 Then
            If Not where Then sql.AppendLine("WHERE    ") : where = True Else sql.AppendLine("         And ")
            sql.AppendLine("CartaoRfId.No_TipoIdentificacao=@NoTipoIdentificacao")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Uses the same column list, joins and checksum as _consultarSQLSelect, but can filter only by
    ''' user-person code and identifier. The ByRef arguments are only read here. A zero code and a
    ''' blank identifier leave the query unfiltered.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                           ByRef DsIdentificadorCartao As String) As String
        Dim sql As New System.Text.StringBuilder, [where] As Boolean

        sql.AppendLine("SELECT ")
        sql.AppendLine("       CartaoRfId.Cd_Pessoa,")
        sql.AppendLine("       CartaoRfId.Cd_Veiculo,")
        sql.AppendLine("       CartaoRfId.Cd_Funcionario,")
        sql.AppendLine("       CartaoRfId.Cd_PessoaUsuaria,")
        sql.AppendLine("       CartaoRfId.Ds_Etiqueta,")
        sql.AppendLine("       CartaoRfId.Ds_IdentificadorCartao,")
        sql.AppendLine("       CartaoRfId.Ds_TipoAtualizacaoAutomacao,")
        sql.AppendLine("       CartaoRfId.Ic_Sincronizado,")
        sql.AppendLine("       CartaoRfId.No_PosicaoRegistro,")
        sql.AppendLine("       CartaoRfId.Im_Etiqueta,")
        sql.AppendLine("       CartaoRfId.Im_Veiculo,")
        sql.AppendLine("       CartaoRfId.No_TipoIdentificacao,")
        sql.AppendLine("       Case CartaoRfId.No_TipoIdentificacao When 1 then 'FRENTISTA'")
        sql.AppendLine("                                            When 2 then 'CLIENTE FIDELIDADE'")
        sql.AppendLine("                                            When 98 then 'A DEFINIR'")
        sql.AppendLine("                                            When 99 then 'EXCLUIDO'")
        sql.AppendLine("       End As Ds_TipoIdentificacao,")
        sql.AppendLine("       PessoaFuncionario.Nm_Pessoa As Nm_Funcionario,")
        sql.AppendLine("       Pessoa.Nm_Pessoa As Nm_Pessoa,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   CartaoRfId")
        sql.AppendLine("       LEFT JOIN Pessoa As PessoaFuncionario On PessoaFuncionario.Cd_Pessoa = CartaoRfId.Cd_Funcionario")
        sql.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = CartaoRfId.Cd_Pessoa")

        If CdPessoaUsuaria <> 0 Then
            If Not where Then sql.AppendLine("WHERE    ") : where = True Else sql.AppendLine("         And ")
            sql.AppendLine("CartaoRfId.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' Matches with Like against the upper-cased column, so the caller's value must be upper
        ' case, and it matches a prefix only if the caller appends %.
        If DsIdentificadorCartao.Trim <> "" Then
            If Not where Then sql.AppendLine("WHERE    ") : where = True Else sql.AppendLine("         And ")
            sql.AppendLine("Upper(CartaoRfId.Ds_IdentificadorCartao) Like @DsIdentificadorCartao")
        End If

        Return sql.ToString
    End Function

    Friend Shared Function _obterClienteFidelidadeSQL() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       CartaoRfId.Cd_Pessoa,")
        sql.AppendLine("       CartaoRfId.Cd_Veiculo,")
        sql.AppendLine("       CartaoRfId.Cd_PessoaUsuaria,")
        sql.AppendLine("       CartaoRfId.Ds_Etiqueta,")
        sql.AppendLine("       CartaoRfId.Ds_IdentificadorCartao,")
        sql.AppendLine("       CartaoRfId.Ds_TipoAtualizacaoAutomacao,")
        sql.AppendLine("       CartaoRfId.No_PosicaoRegistro,")
        sql.AppendLine("       CartaoRfId.Im_Etiqueta,")
        sql.AppendLine("       CartaoRfId.Im_Veiculo,")
        sql.AppendLine("       CartaoRfId.No_TipoIdentificacao,")
        sql.AppendLine("       Case CartaoRfId.No_TipoIdentificacao When 1 then 'FRENTISTA'")
        sql.AppendLine("                                            When 2 then 'CLIENTE FIDELIDADE'")
        sql.AppendLine("                                            When 99 then 'EXCLUIDO'")
        sql.AppendLine("       End As Ds_TipoIdentificacao,")
        sql.AppendLine("       Pessoa.Nm_Pessoa,")
        sql.AppendLine("       ClienteFidelidade.Cd_GrupoCliente")
        sql.AppendLine("FROM   CartaoRfId")
        sql.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = CartaoRfId.Cd_Pessoa")
        sql.AppendLine("       INNER Join ClienteFidelidade ON ClienteFidelidade.Cd_ClienteFidelidade = Pessoa.Cd_Pessoa")
        sql.AppendLine("WHERE  CartaoRfId.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Upper(CartaoRfId.Ds_IdentificadorCartao) Like @DsIdentificadorCartao")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns only the card table's own columns, with no joins, label or checksum. It uses the
    ''' same optional two-condition filter as _obterSQLSelect.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                        ByRef DsIdentificadorCartao As String) As String
        Dim sql As New System.Text.StringBuilder
        Dim where As Boolean

        sql.AppendLine("SELECT ")
        sql.AppendLine("       CartaoRfId.Cd_PessoaUsuaria,")
        sql.AppendLine("       CartaoRfId.Cd_Pessoa,")
        sql.AppendLine("       CartaoRfId.Cd_Veiculo,")
        sql.AppendLine("       CartaoRfId.Cd_Funcionario,")
        sql.AppendLine("       CartaoRfId.Ds_Etiqueta,")
        sql.AppendLine("       CartaoRfId.Ds_IdentificadorCartao,")
        sql.AppendLine("       CartaoRfId.Ds_TipoAtualizacaoAutomacao,")
        sql.AppendLine("       CartaoRfId.Ic_Sincronizado,")
        sql.AppendLine("       CartaoRfId.No_PosicaoRegistro,")
        sql.AppendLine("       CartaoRfId.Im_Etiqueta,")
        sql.AppendLine("       CartaoRfId.Im_Veiculo,")
        sql.AppendLine("       CartaoRfId.No_TipoIdentificacao")
        sql.AppendLine("FROM   CartaoRfId")

        If CdPessoaUsuaria <> 0 Then
            If Not where Then sql.AppendLine("WHERE    ") : where = True Else sql.AppendLine("         And ")
            sql.AppendLine("CartaoRfId.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If


        If DsIdentificadorCartao.Trim <> "" Then
            If Not where Then sql.AppendLine("WHERE    ") : where = True Else sql.AppendLine("         And ")
            sql.AppendLine("Upper(CartaoRfId.Ds_IdentificadorCartao) Like @DsIdentificadorCartao")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns only the checksum. The FROM clause must stay identical to the one in the main
    ''' selects, because BINARY_CHECKSUM(*) over a different join would give values that no longer
    ''' compare with the No_CheckSum read earlier.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                                    ByRef DsIdentificadorCartao As String) As String
        Dim sql As New System.Text.StringBuilder
        Dim where As Boolean

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   CartaoRfId")
        sql.AppendLine("       LEFT JOIN Pessoa As PessoaFuncionario On PessoaFuncionario.Cd_Pessoa = CartaoRfId.Cd_Funcionario")
        sql.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = CartaoRfId.Cd_Pessoa")

        If CdPessoaUsuaria <> 0 Then
            If Not where Then sql.AppendLine("WHERE    ") : where = True Else sql.AppendLine("         And ")
            sql.AppendLine("CartaoRfId.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If


        If DsIdentificadorCartao.Trim <> "" Then
            If Not where Then sql.AppendLine("WHERE    ") : where = True Else sql.AppendLine("         And ")
            sql.AppendLine("Upper(CartaoRfId.Ds_IdentificadorCartao) Like @DsIdentificadorCartao")
        End If

        Return sql.ToString
    End Function

    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("INSERT INTO CartaoRfId")
        sql.AppendLine("           (Cd_Pessoa")
        sql.AppendLine("           ,Cd_Veiculo")
        sql.AppendLine("           ,Cd_Funcionario")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Ds_Etiqueta")
        sql.AppendLine("           ,Ds_IdentificadorCartao")
        sql.AppendLine("           ,Ds_TipoAtualizacaoAutomacao")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,No_PosicaoRegistro")
        sql.AppendLine("           ,Im_Etiqueta")
        sql.AppendLine("           ,Im_Veiculo")
        sql.AppendLine("           ,No_TipoIdentificacao)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_Pessoa")
        sql.AppendLine("           ,@Cd_Veiculo")
        sql.AppendLine("           ,@Cd_Funcionario")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Ds_Etiqueta")
        sql.AppendLine("           ,@Ds_IdentificadorCartao")
        sql.AppendLine("           ,@Ds_TipoAtualizacaoAutomacao")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@No_PosicaoRegistro")
        sql.AppendLine("           ,@Im_Etiqueta")
        sql.AppendLine("           ,@Im_Veiculo")
        sql.AppendLine("           ,@No_TipoIdentificacao)")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' The card is located by exact equality on Cd_PessoaUsuaria and Ds_IdentificadorCartao, with
    ''' no Upper or Like. Those two columns are absent from SET, so this statement can never change
    ''' a card's key.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("Update CartaoRfId")
        sql.AppendLine("Set    Cd_Pessoa = @Cd_Pessoa")
        sql.AppendLine("      ,Cd_Veiculo = @Cd_Veiculo")
        sql.AppendLine("      ,Cd_Funcionario = @Cd_Funcionario")
        sql.AppendLine("      ,Ds_Etiqueta = @Ds_Etiqueta")
        sql.AppendLine("      ,Ds_TipoAtualizacaoAutomacao = @Ds_TipoAtualizacaoAutomacao")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,No_PosicaoRegistro = @No_PosicaoRegistro")
        sql.AppendLine("      ,Im_Etiqueta =@Im_Etiqueta")
        sql.AppendLine("      ,Im_Veiculo =@Im_Veiculo")
        sql.AppendLine("      ,No_TipoIdentificacao =@No_TipoIdentificacao")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Ds_IdentificadorCartao = @Ds_IdentificadorCartao")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Deletes by the same exact two-column key as the update, so the identifier must match the
    ''' stored text exactly.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   CartaoRfId")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Ds_IdentificadorCartao = @Ds_IdentificadorCartao")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Counts the employee's registers in status 1 for the given user person. AppendLine followed
    ''' by Append(1) places the 1 at the start of the next line, giving "Cd_Situacao = " newline "1
    ''' And ...". This stays valid because SQL treats the line break as whitespace.
    ''' </summary>
    Friend Shared Function _consultarQtCaixaAbertoSQL(ByRef CdPessoaUsuaria As Integer,
                                                 ByRef CdFuncionario As Integer) As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("Select Count(Caixa.Cd_Caixa) As QtCaixaAberto")
        sql.AppendLine("FROM Caixa")
        sql.AppendLine("WHERE  Caixa.Cd_PessoaUsuaria = @Cd_PessoaUsuaria ")
        sql.AppendLine("       And Caixa.Cd_Situacao = ").Append(1)
        sql.AppendLine("       And Caixa.Cd_Funcionario = @Cd_Funcionario")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' The INNER JOIN to Caixa on user person and employee returns one row per matching register. A
    ''' card whose employee has two status-1 registers therefore appears twice.
    ''' </summary>
    Friend Shared Function _obterSelectObterCartoesComCaixaAbertoSQL() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("Select ")
        sql.AppendLine("       CartaoRfId.Cd_PessoaUsuaria,")
        sql.AppendLine("       CartaoRfId.Ds_IdentificadorCartao,")
        sql.AppendLine("       CartaoRfId.Cd_Pessoa,")
        sql.AppendLine("       CartaoRfId.Cd_Veiculo,")
        sql.AppendLine("       CartaoRfId.Cd_Funcionario,")
        sql.AppendLine("       CartaoRfId.Ds_Etiqueta,")
        sql.AppendLine("       CartaoRfId.Ds_TipoAtualizacaoAutomacao,")
        sql.AppendLine("       CartaoRfId.Ic_Sincronizado,")
        sql.AppendLine("       CartaoRfId.No_PosicaoRegistro,")
        sql.AppendLine("       CartaoRfId.Im_Etiqueta,")
        sql.AppendLine("       CartaoRfId.Im_Veiculo,")
        sql.AppendLine("       CartaoRfId.No_TipoIdentificacao")
        sql.AppendLine("From   CartaoRfId")
        sql.AppendLine("       INNER JOIN Caixa On Caixa.Cd_PessoaUsuaria = CartaoRfId.Cd_PessoaUsuaria")
        sql.AppendLine("                          And Caixa.Cd_Funcionario = CartaoRfId.Cd_Funcionario")
        ' Same line-break pattern as the register count: the literal 1 begins the following line,
        ' ahead of "And Caixa.Cd_PessoaUsuaria".
        sql.AppendLine("WHERE  Caixa.Cd_Situacao =").Append(1)
        sql.AppendLine("       And Caixa.Cd_PessoaUsuaria =@Cd_PessoaUsuaria")

        Return sql.ToString
    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim sql As New Text.StringBuilder

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Stores the current row count of AdministradoraCartao as its No_CheckSum in CheckSumTabela.
    ''' The value is a row count, not a hash, and only the row whose Nm_Tabela is
    ''' 'AdministradoraCartao' is touched.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim sql As New Text.StringBuilder
        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("Set    No_CheckSum = (Select IsNull(Count(*),0) FROM AdministradoraCartao)")
        sql.AppendLine("WHERE  Nm_Tabela = 'AdministradoraCartao'")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns the current AdministradoraCartao row count minus the stored figure, so 0 means the
    ''' count is unchanged since the last update. Example: 12 rows now and 10 stored give
    ''' Qt_DiferencaCheckSum = 2. With no CheckSumTabela row, the subquery is NULL and so is the
    ''' result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'AdministradoraCartao') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   AdministradoraCartao")

        Return sql.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim sql As New Text.StringBuilder

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns the identifier of each card linked to the employee for that user person, with NULL
    ''' turned into ''. An empty result set means the employee has no card.
    ''' </summary>
    Friend Shared Function _existeCartaoRfIdParaOFuncionarioSQL(ByRef CdPessoaUsuaria As Integer,
                                                                ByRef CdFuncionario As Integer) As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("Select IsNull(Ds_IdentificadorCartao,'') As Ds_IdentificadorCartao")
        sql.AppendLine("From   CartaoRfId")
        sql.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Cd_Funcionario = @CdFuncionario")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Counts cards that are linked to an employee or a person, are not of type ADefinir or
    ''' Excluido, do not start with '000', and are exactly 16 characters long. These conditions
    ''' repeat the WHERE of the insert in
    ''' _AtualizarTodosIdentificacaoRFIDParaSerCadastradoNaAutomacaoSQL. Neither one filters
    ''' CartaoRfId by user person, so this count equals the number of task rows that insert creates,
    ''' and both must be changed together.
    ''' </summary>
    Friend Shared Function _ObterQuantidadeIdtenficacaoRFIDQueEstaoVinculadasSQL() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("Select Count(*) As QtIdentificacao")
        sql.AppendLine("FROM   CartaoRfId")
        sql.AppendLine("WHERE  (Not Cd_Funcionario Is NULL")
        sql.AppendLine("        OR Not Cd_Pessoa Is NULL)")
        ' The two enum members are converted to integers and concatenated into the text when the
        ' string is built, giving a literal list such as "Not In (98,99)" if the enum matches the
        ' CASE labels above.
        sql.AppendLine("		AND CartaoRfId.No_TipoIdentificacao Not In (" & CType(Enumerador.NoTipoIdentificacaoRfid.ADefinir, Integer) & "," & CType(Enumerador.NoTipoIdentificacaoRfid.Excluido, Integer) & ")")
        sql.AppendLine("		AND SUBSTRING(CartaoRfId.Ds_IdentificadorCartao,1,3) <> '000'")
        ' LEN ignores trailing spaces, so a 15-character identifier padded with one space is still
        ' rejected.
        sql.AppendLine("	    AND LEN(CartaoRfId.Ds_IdentificadorCartao) = 16")
        sql.AppendLine("")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Selects employee cards (type Frentista) that have a tag and a well-formed 16-character
    ''' identifier, whose employee opened a register within the last 30 days, and who has no
    ''' status-1 register opened since midnight yesterday. The line starting with -- is an SQL
    ''' comment sent to the server as part of the text.
    ''' </summary>
    Friend Shared Function _consultarCartoesQueSeraoIncluidosNaListaNegraSQL() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("--Cartão que serão incluídos na lista negra")
        sql.AppendLine("SELECT CartaoRfId.Cd_PessoaUsuaria,")
        sql.AppendLine("       CartaoRfId.Ds_IdentificadorCartao")
        sql.AppendLine("FROM   CartaoRfId")
        ' The INNER JOIN to Pessoa on Cd_Funcionario removes cards whose employee code has no
        ' Pessoa row, on top of the explicit Not NULL test below.
        sql.AppendLine("       INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = CartaoRfId.Cd_Funcionario")
        sql.AppendLine("WHERE  CartaoRfId.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Append writes the enum value on the same line, and AppendLine("") then ends that line so
        ' the next condition starts fresh.
        sql.Append("         AND No_TipoIdentificacao =").Append(CType(Enumerador.NoTipoIdentificacaoRfid.Frentista, Integer)).AppendLine("")
        sql.AppendLine("         AND Not Cd_Funcionario Is NULL")
        sql.AppendLine("	     AND Ds_Etiqueta Is Not NULL")
        sql.AppendLine("		 AND SUBSTRING(CartaoRfId.Ds_IdentificadorCartao,1,3) <> '000'")
        sql.AppendLine("		 AND LEN(CartaoRfId.Ds_IdentificadorCartao) = 16")
        sql.AppendLine("		 AND Exists(SELECT *")
        sql.AppendLine("		            FROM Caixa")
        sql.AppendLine("                    WHERE Caixa.Cd_PessoaUsuaria = CartaoRfId.Cd_PessoaUsuaria")
        sql.AppendLine("					       AND Caixa.Cd_Funcionario = CartaoRfId.Cd_Funcionario")
        ' DATEDIFF(day, ...) counts midnight crossings, not 24-hour spans. A register opened 30
        ' calendar days ago at any hour passes, and a future Dt_Abertura gives a negative
        ' difference that also passes.
        sql.AppendLine("					       AND DATEDIFF(day,Caixa.Dt_Abertura,Getdate()) <= 30)")
        sql.AppendLine("		 AND Not Exists(SELECT *")
        sql.AppendLine("                        FROM Caixa")
        sql.AppendLine("                        WHERE Caixa.Cd_PessoaUsuaria = CartaoRfId.Cd_PessoaUsuaria")
        sql.AppendLine("			                   AND Caixa.Cd_Funcionario = CartaoRfId.Cd_Funcionario")
        sql.Append("				          	   AND Caixa.Cd_Situacao =").Append(1).AppendLine("")
        ' Convert(Date,Getdate()) is today at midnight, and DateAdd moves it back one day.
        ' Example: at 15:00 on the 10th the cutoff is 00:00 on the 9th, so a status-1 register
        ' opened on the 9th or 10th excludes the card.
        sql.AppendLine("							   And Caixa.Dt_Abertura >= DateAdd(day,-1,Convert(Date,Getdate())))")
        sql.AppendLine("ORDER BY CartaoRfId.Ds_IdentificadorCartao")
        sql.AppendLine("")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Same card filter as the list above, except that it requires a status-1 register opened
    ''' within 2 calendar days either side of today. The windows differ, so one card can appear in
    ''' both results. Example: today is the 10th and the only open register was opened on the 8th.
    ''' DATEDIFF gives 2, which qualifies it here, and the 8th is before the 9th cutoff, which also
    ''' qualifies it above.
    ''' </summary>
    Friend Shared Function _consultarCartoesQueEstaoComCaixaAbertoSQL() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("--Cartão que serão incluídos no cadastro de identifid")
        sql.AppendLine("SELECT   CartaoRfId.Cd_PessoaUsuaria,")
        sql.AppendLine("         CartaoRfId.Ds_IdentificadorCartao")
        sql.AppendLine("FROM     CartaoRfId")
        sql.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = CartaoRfId.Cd_Funcionario")
        sql.AppendLine("WHERE    CartaoRfId.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.Append("         And No_TipoIdentificacao =").Append(CType(Enumerador.NoTipoIdentificacaoRfid.Frentista, Integer)).AppendLine("")
        sql.AppendLine("         And Not Cd_Funcionario Is NULL")
        sql.AppendLine("	     And Ds_Etiqueta Is Not NULL")
        sql.AppendLine("		 And SUBSTRING(CartaoRfId.Ds_IdentificadorCartao,1,3) <> '000'")
        sql.AppendLine("		 AND LEN(CartaoRfId.Ds_IdentificadorCartao) = 16")
        sql.AppendLine("		 And Exists(SELECT *")
        sql.AppendLine("		            From Caixa")
        sql.AppendLine("                    Where Caixa.Cd_PessoaUsuaria = CartaoRfId.Cd_PessoaUsuaria")
        sql.AppendLine("					       And Caixa.Cd_Funcionario = CartaoRfId.Cd_Funcionario")
        sql.AppendLine("					       And DATEDIFF(day,Caixa.Dt_Abertura,Getdate()) <= 30)")
        sql.AppendLine("		 And Exists(SELECT *")
        sql.AppendLine("                    From Caixa")
        sql.AppendLine("                    Where Caixa.Cd_PessoaUsuaria = CartaoRfId.Cd_PessoaUsuaria")
        sql.AppendLine("			               And Caixa.Cd_Funcionario = CartaoRfId.Cd_Funcionario")
        sql.Append("				           And Caixa.Cd_Situacao =").Append(1).AppendLine("")
        ' ABS makes the 2-day window symmetric, so a register dated up to 2 days in the future
        ' also counts.
        sql.AppendLine("						   And ABS(DATEDIFF(day,Caixa.Dt_Abertura,Getdate())) <= 2)")
        sql.AppendLine("ORDER BY CartaoRfId.Ds_IdentificadorCartao")
        sql.AppendLine("")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns one batch of four statements that must run in order. It deletes the tasks for the
    ''' user person and pump automation, resets the task sequencer to 1, inserts one task per
    ''' eligible card, then stores the next sequence number derived from the highest task number.
    ''' </summary>
    Friend Shared Function _AtualizarTodosIdentificacaoRFIDParaSerCadastradoNaAutomacaoSQL() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("DELETE")
        sql.AppendLine("FROM   TarefaIdentificacaoRFIDAutomacao")
        sql.AppendLine("WHERE  TarefaIdentificacaoRFIDAutomacao.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And TarefaIdentificacaoRFIDAutomacao.Cd_AutomacaoBomba =@CdAutomacaoBomba")
        sql.AppendLine("")
        ' The reset must come before the insert, because the insert reads this sequencer value as
        ' the base of every new task number.
        sql.AppendLine("UPDATE SequenciadorGeral")
        sql.AppendLine("SET    No_Sequencial = 1")
        sql.AppendLine("WHERE  Nm_Atributo   = 'No_TarefaIdentificacaoRFIDAutomacao'")
        sql.AppendLine("")
        sql.AppendLine("INSERT INTO TarefaIdentificacaoRFIDAutomacao (")
        sql.AppendLine("         Cd_PessoaUsuaria")
        sql.AppendLine("        ,Cd_AutomacaoBomba")
        sql.AppendLine("        ,No_TarefaIdentificacaoRFIDAutomacao")
        sql.AppendLine("        ,Ds_IdentificadorCartao")
        sql.AppendLine("        ,No_Tarefa")
        sql.AppendLine("        ,Ic_Concluido)")
        sql.AppendLine("SELECT  @CdPessoaUsuaria")
        sql.AppendLine("       ,@CdAutomacaoBomba")
        ' ROW_NUMBER, in identifier order, is added to the sequencer value, and the sum is turned
        ' into text with No_BD appended as text. Example: sequencer 1 and No_BD 7 give "27", "37",
        ' ..., and the tenth card gets "117". If the sequencer row is missing, the subquery is
        ' NULL and so is every task number.
        sql.AppendLine("       ,Convert(Varchar,(ROW_NUMBER() Over(Order By CartaoRfId.Ds_IdentificadorCartao)) + ")
        sql.AppendLine("       (SELECT IsNull(No_Sequencial,1) FROM SequenciadorGeral WHERE Nm_Atributo = 'No_TarefaIdentificacaoRFIDAutomacao')) +")
        sql.AppendLine("        Convert(Varchar,(SELECT TOP 1 No_BD FROM Parametro)) As No_TarefaIdentificacaoRFIDAutomacao")
        sql.AppendLine("       ,CartaoRfId.Ds_IdentificadorCartao")
        ' Each inserted task gets task kind 1 and starts not concluded.
        sql.AppendLine("       ,1 As No_Tarefa")
        sql.AppendLine("       ,0 As Ic_Concluido")
        sql.AppendLine("FROM   CartaoRfId")
        sql.AppendLine("WHERE  (Not Cd_Funcionario Is NULL")
        sql.AppendLine("        OR Not Cd_Pessoa Is NULL)")
        ' Same eligibility test as _ObterQuantidadeIdtenficacaoRFIDQueEstaoVinculadasSQL; this
        ' SELECT does not restrict CartaoRfId to @CdPessoaUsuaria.
        sql.AppendLine("		AND CartaoRfId.No_TipoIdentificacao Not In (" & CType(Enumerador.NoTipoIdentificacaoRfid.ADefinir, Integer) & "," & CType(Enumerador.NoTipoIdentificacaoRfid.Excluido, Integer) & ")")
        sql.AppendLine("		AND SUBSTRING(CartaoRfId.Ds_IdentificadorCartao,1,3) <> '000'")
        sql.AppendLine("	    AND LEN(CartaoRfId.Ds_IdentificadorCartao) = 16")
        sql.AppendLine("")
        sql.AppendLine("UPDATE SequenciadorGeral")
        ' SUBSTRING starting at position 0 with length DATALENGTH returns all but the last
        ' character of the highest task number as text. Adding 1 then converts the result to a
        ' number. Example: a maximum of 117 gives '11', then 12.
        sql.AppendLine("SET    No_Sequencial = (Select SUBSTRING(Convert(Varchar,Max(No_TarefaIdentificacaoRFIDAutomacao)),0,DATALENGTH(Convert(Varchar,Max(No_TarefaIdentificacaoRFIDAutomacao))))")
        sql.AppendLine("                        From   TarefaIdentificacaoRFIDAutomacao) + 1")
        sql.AppendLine("WHERE  Nm_Atributo = 'No_TarefaIdentificacaoRFIDAutomacao'")

        Return sql.ToString
    End Function

End Class
