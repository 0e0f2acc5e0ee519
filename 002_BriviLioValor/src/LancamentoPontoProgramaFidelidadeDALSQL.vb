Class LancamentoPontoProgramaFidelidadeDALSQL

#Region "Constantes"

#End Region '"Constantes"

#Region "Funções"

    ''' <summary>
    ''' Returns a two-statement batch: the SELECT reads the entry number, and the UPDATE then
    ''' advances the counter row for 'No_LancamentoPontoProgramaFidelidade' by one. The caller
    ''' therefore receives the value from before the increment.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim Retornar As New System.Text.StringBuilder

        ' The number is joined as text, not added: with No_Sequencial 15 and No_BD 3 the strings
        ' form '153', which converts to 153. The FROM is a cross join, so one row comes back per
        ' Parametro row. A joined text above the integer range makes the Convert raise an error.
        Retornar.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        Retornar.AppendLine("FROM    SequenciadorGeral, Parametro")
        Retornar.AppendLine("WHERE  Nm_Atributo = 'No_LancamentoPontoProgramaFidelidade'")

        ' The UPDATE must stay after the SELECT. In the other order the batch would hand out the
        ' already-incremented value.
        Retornar.AppendLine("UPDATE SequenciadorGeral ")
        Retornar.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        Retornar.AppendLine("WHERE  Nm_Atributo = 'No_LancamentoPontoProgramaFidelidade'")

        Return Retornar.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdAbastecimento As Integer = 0, Optional ByVal CdFuncionario As Integer = 0, Optional ByVal CdClienteFidelidade As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoNF As Byte = 0, Optional ByVal DsLancamentoPontoProgramaFidelidade As String = "", Optional ByVal CdVeiculo As String = "", Optional ByVal DtEmissaoInicial As Date = Nothing, Optional ByVal DtEmissaoFinal As Date = Nothing, Optional ByVal HrLancamentoInicial As DateTime = Nothing, Optional ByVal HrLancamentoFinal As DateTime = Nothing, Optional NoCupomFiscal As Integer = 0, Optional NoImpressora As Byte = 0, Optional NoLancamentoPontoProgramaFidelidade As Integer = 0, Optional NoModoIdentificacao As Integer = 0, Optional NoNota As Integer = 0, Optional NoOperacao As Integer = 0, Optional NoResgateProgramaFidelidade As Integer = 0) As String
        Dim Retornar As New System.Text.StringBuilder
        ' Stays False until the first condition is written, and decides whether the next condition
        ' opens with WHERE or with And.
        Dim fComplementoWhere As Boolean

        Retornar.AppendLine("SELECT ")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.No_LancamentoPontoProgramaFidelidade,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Cd_Abastecimento,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Cd_Funcionario,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Cd_PessoaUsuaria,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Cd_TipoNF,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Cd_ContaFidelidade,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Ds_LancamentoPontoProgramaFidelidade,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Dt_Emissao,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Hr_Lancamento,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Ic_Sincronizado,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.No_CupomFiscal,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.No_Impressora,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.No_ModoIdentificacao,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.No_Nota,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.No_Operacao,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.No_ResgateProgramaFidelidade,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Qt_Ponto,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Qt_Saldo,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Vl_Compra,")
        ' Translates the identification-mode code to display text. There is no ELSE, so any code
        ' not listed, including 0 or NULL, comes back as NULL.
        Retornar.AppendLine("       Case LancamentoPontoProgramaFidelidade.No_ModoIdentificacao When 1 Then 'CARTÃO PVC'")
        Retornar.AppendLine("                                                                   When 2 Then 'CARTÃO/ETIQUETA RFID'")
        Retornar.AppendLine("                                                                   When 3 Then 'CÓDIGO OU CPF'")
        Retornar.AppendLine("       End As Ds_ModoIdentificacao,")
        ' Codes 1 to 6 get accumulation labels and 97 to 99 get expiry or redemption labels. Any
        ' other code yields NULL in Ds_Operacao, because there is no ELSE.
        Retornar.AppendLine("       Case LancamentoPontoProgramaFidelidade.No_Operacao When 1 Then 'ACUMULO POR COMPRA COM CUPOM FISCAL'")
        Retornar.AppendLine("                                                          When 2 Then 'ACUMULO POR COMPRA COM NOTA FISCAL'")
        Retornar.AppendLine("                                                          When 3 Then 'ACUMULO POR ABASTECIMENTO'")
        Retornar.AppendLine("                                                          When 4 Then 'ACUMULO ANIVERSÁRIO'")
        Retornar.AppendLine("                                                          When 5 Then 'ACUMULO DIA DA PROFISSÃO'")
        Retornar.AppendLine("                                                          When 6 Then 'ACUMULO MANUAL'")
        Retornar.AppendLine("                                                          When 97 Then 'PONTOS EXPIROU'")
        Retornar.AppendLine("                                                          When 98 Then 'RESGATE MANUAL'")
        Retornar.AppendLine("                                                          When 99 Then 'RESGATE VIA SISTEMA'")
        Retornar.AppendLine("       End As Ds_Operacao,")
        ' Vehicle and client codes are read from the linked account, not from the entry row.
        Retornar.AppendLine("       ContaFidelidade.Cd_Veiculo,")
        Retornar.AppendLine("       ContaFidelidade.Cd_ClienteFidelidade,")
        Retornar.AppendLine("       PessoaClienteFidelidade.Nm_Pessoa As Nm_ClienteFidelidade,")
        Retornar.AppendLine("       Pessoa.Nm_Pessoa As Nm_Funcionario,")
        ' BINARY_CHECKSUM(*) covers the columns of every table in the FROM, not only the entry's.
        ' A change to the linked account or to either person row therefore also changes
        ' No_CheckSum.
        Retornar.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Retornar.AppendLine("FROM   LancamentoPontoProgramaFidelidade")
        ' The INNER JOINs drop any entry whose Cd_Funcionario has no Pessoa row or whose
        ' Cd_ContaFidelidade has no account. The LEFT JOIN keeps entries whose account has no
        ' client person, leaving Nm_ClienteFidelidade NULL. Pessoa appears twice, so the second
        ' copy needs its alias.
        Retornar.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = LancamentoPontoProgramaFidelidade.Cd_Funcionario")
        Retornar.AppendLine("       INNER JOIN ContaFidelidade On ContaFidelidade.Cd_ContaFidelidade = LancamentoPontoProgramaFidelidade.Cd_ContaFidelidade")
        Retornar.AppendLine("       LEFT JOIN Pessoa As PessoaClienteFidelidade On PessoaClienteFidelidade.Cd_Pessoa = ContaFidelidade.Cd_ClienteFidelidade")

        ' Every filter below repeats this pattern: write WHERE the first time and And afterwards,
        ' then the condition on its own line. Example: with only CdFuncionario 7 and NoNota 120
        ' set, the text ends with WHERE, the Cd_Funcionario test, And, then the No_Nota test.
        If CdAbastecimento <> 0 Then
            If Not fComplementoWhere Then
                Retornar.AppendLine("WHERE    ")
                fComplementoWhere = True
            Else
                Retornar.AppendLine("         And ")
            End If
            Retornar.AppendLine("LancamentoPontoProgramaFidelidade.Cd_Abastecimento=@CdAbastecimento")
        End If

        If CdFuncionario <> 0 Then
            If Not fComplementoWhere Then
                Retornar.AppendLine("WHERE    ")
                fComplementoWhere = True
            Else
                Retornar.AppendLine("         And ")
            End If
            Retornar.AppendLine("LancamentoPontoProgramaFidelidade.Cd_Funcionario=@CdFuncionario")
        End If

        If CdClienteFidelidade <> 0 Then
            If Not fComplementoWhere Then
                Retornar.AppendLine("WHERE    ")
                fComplementoWhere = True
            Else
                Retornar.AppendLine("         And ")
            End If
            ' Client filtering goes through the account, because the client code is held on
            ' ContaFidelidade rather than on the entry.
            Retornar.AppendLine("ContaFidelidade.Cd_ClienteFidelidade=@CdClienteFidelidade")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not fComplementoWhere Then
                Retornar.AppendLine("WHERE    ")
                fComplementoWhere = True
            Else
                Retornar.AppendLine("         And ")
            End If
            Retornar.AppendLine("LancamentoPontoProgramaFidelidade.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' CdTipoNF is a Byte, so only values 1 to 255 can be filtered on; 0 means no filter.
        If CdTipoNF <> 0 Then
            If Not fComplementoWhere Then
                Retornar.AppendLine("WHERE    ")
                fComplementoWhere = True
            Else
                Retornar.AppendLine("         And ")
            End If
            Retornar.AppendLine("LancamentoPontoProgramaFidelidade.Cd_TipoNF=@CdTipoNF")
        End If

        ' The Trim only decides whether the filter is added. The condition compares the
        ' upper-cased column using LIKE and adds no wildcards or case change to the parameter, so
        ' the bound value decides between an exact and a pattern match. Passing Nothing explicitly
        ' instead of the default fails, since Trim is called on it.
        If DsLancamentoPontoProgramaFidelidade.Trim <> "" Then
            If Not fComplementoWhere Then
                Retornar.AppendLine("WHERE    ")
                fComplementoWhere = True
            Else
                Retornar.AppendLine("         And ")
            End If
            Retornar.AppendLine("Upper(LancamentoPontoProgramaFidelidade.Ds_LancamentoPontoProgramaFidelidade) Like @DsLancamentoPontoProgramaFidelidade")
        End If

        ' The vehicle code on the account gets the same LIKE treatment. It carries the same
        ' requirement that the argument not be Nothing.
        If CdVeiculo.Trim <> "" Then
            If Not fComplementoWhere Then
                Retornar.AppendLine("WHERE    ")
                fComplementoWhere = True
            Else
                Retornar.AppendLine("         And ")
            End If
            Retornar.AppendLine("Upper(ContaFidelidade.Cd_Veiculo) Like @CdVeiculo")
        End If

        ' Both bounds must be set, or the date filter is left out entirely; a single bound is
        ' ignored. BETWEEN includes both ends.
        If DtEmissaoInicial <> Nothing And DtEmissaoFinal <> Nothing Then
            If Not fComplementoWhere Then
                Retornar.AppendLine("WHERE    ")
                fComplementoWhere = True
            Else
                Retornar.AppendLine("         And ")
            End If
            Retornar.AppendLine("LancamentoPontoProgramaFidelidade.Dt_Emissao Between @DtEmissaoInicial AND @DtEmissaoFinal")
        End If

        ' Hr_Lancamento is cut to its date before the test, so when the bounds have no time part
        ' an entry at 23:59 on the final day still matches. A time on the initial bound would
        ' exclude that bound's own day, because the cut date compares as midnight.
        If HrLancamentoInicial <> Nothing And HrLancamentoFinal <> Nothing Then
            If Not fComplementoWhere Then
                Retornar.AppendLine("WHERE    ")
                fComplementoWhere = True
            Else
                Retornar.AppendLine("         And ")
            End If
            Retornar.AppendLine("Convert(Date,LancamentoPontoProgramaFidelidade.Hr_Lancamento) Between @HrLancamentoInicial AND @HrLancamentoFinal")
        End If

        ' The coupon, printer, entry, mode, note, operation and redemption filters below all treat
        ' 0 as "omit". An entry whose stored value is 0 cannot be selected through them.
        If NoCupomFiscal <> 0 Then
            If Not fComplementoWhere Then
                Retornar.AppendLine("WHERE    ")
                fComplementoWhere = True
            Else
                Retornar.AppendLine("         And ")
            End If
            Retornar.AppendLine("LancamentoPontoProgramaFidelidade.No_CupomFiscal=@NoCupomFiscal")
        End If

        If NoImpressora <> 0 Then
            If Not fComplementoWhere Then
                Retornar.AppendLine("WHERE    ")
                fComplementoWhere = True
            Else
                Retornar.AppendLine("         And ")
            End If
            Retornar.AppendLine("LancamentoPontoProgramaFidelidade.No_Impressora=@NoImpressora")
        End If

        If NoLancamentoPontoProgramaFidelidade <> 0 Then
            If Not fComplementoWhere Then
                Retornar.AppendLine("WHERE    ")
                fComplementoWhere = True
            Else
                Retornar.AppendLine("         And ")
            End If
            Retornar.AppendLine("LancamentoPontoProgramaFidelidade.No_LancamentoPontoProgramaFidelidade=@NoLancamentoPontoProgramaFidelidade")
        End If

        If NoModoIdentificacao <> 0 Then
            If Not fComplementoWhere Then
                Retornar.AppendLine("WHERE    ")
                fComplementoWhere = True
            Else
                Retornar.AppendLine("         And ")
            End If
            Retornar.AppendLine("LancamentoPontoProgramaFidelidade.No_ModoIdentificacao=@NoModoIdentificacao")
        End If

        If NoNota <> 0 Then
            If Not fComplementoWhere Then
                Retornar.AppendLine("WHERE    ")
                fComplementoWhere = True
            Else
                Retornar.AppendLine("         And ")
            End If
            Retornar.AppendLine("LancamentoPontoProgramaFidelidade.No_Nota=@NoNota")
        End If

        If NoOperacao <> 0 Then
            If Not fComplementoWhere Then
                Retornar.AppendLine("WHERE    ")
                fComplementoWhere = True
            Else
                Retornar.AppendLine("         And ")
            End If
            Retornar.AppendLine("LancamentoPontoProgramaFidelidade.No_Operacao=@NoOperacao")
        End If

        If NoResgateProgramaFidelidade <> 0 Then
            If Not fComplementoWhere Then
                Retornar.AppendLine("WHERE    ")
                fComplementoWhere = True
            Else
                Retornar.AppendLine("         And ")
            End If
            Retornar.AppendLine("LancamentoPontoProgramaFidelidade.No_ResgateProgramaFidelidade=@NoResgateProgramaFidelidade")
        End If

        ' There is no ORDER BY, so the database chooses the row order.
        Return Retornar.ToString
    End Function

    ''' <summary>
    ''' Uses the same columns, joins and code-to-text translations as the general search, filtered
    ''' only by entry number. The ByRef argument is read, not assigned. When it is 0, no WHERE is
    ''' written and every joined entry is returned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef NoLancamentoPontoProgramaFidelidade As Integer) As String
        Dim Retornar As New System.Text.StringBuilder
        Dim fComplementoWhere As Boolean

        Retornar.AppendLine("SELECT ")
        ' Cd_PessoaUsuaria comes before Cd_Abastecimento here, the reverse of the general search.
        ' The two results share column names but not column positions.
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.No_LancamentoPontoProgramaFidelidade,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Cd_PessoaUsuaria,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Cd_Abastecimento,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Cd_Funcionario,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Cd_TipoNF,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Cd_ContaFidelidade,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Ds_LancamentoPontoProgramaFidelidade,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Dt_Emissao,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Hr_Lancamento,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Ic_Sincronizado,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.No_CupomFiscal,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.No_Impressora,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.No_ModoIdentificacao,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.No_Nota,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.No_Operacao,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.No_ResgateProgramaFidelidade,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Qt_Ponto,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Qt_Saldo,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Vl_Compra,")
        Retornar.AppendLine("       Case LancamentoPontoProgramaFidelidade.No_ModoIdentificacao When 1 Then 'CARTÃO PVC'")
        Retornar.AppendLine("                                                                   When 2 Then 'CARTÃO/ETIQUETA RFID'")
        Retornar.AppendLine("                                                                   When 3 Then 'CÓDIGO OU CPF'")
        Retornar.AppendLine("       End As Ds_ModoIdentificacao,")
        Retornar.AppendLine("       Case LancamentoPontoProgramaFidelidade.No_Operacao When 1 Then 'ACUMULO POR COMPRA COM CUPOM FISCAL'")
        Retornar.AppendLine("                                                          When 2 Then 'ACUMULO POR COMPRA COM NOTA FISCAL'")
        Retornar.AppendLine("                                                          When 3 Then 'ACUMULO POR ABASTECIMENTO'")
        Retornar.AppendLine("                                                          When 4 Then 'ACUMULO ANIVERSÁRIO'")
        Retornar.AppendLine("                                                          When 5 Then 'ACUMULO DIA DA PROFISSÃO'")
        Retornar.AppendLine("                                                          When 6 Then 'ACUMULO MANUAL'")
        Retornar.AppendLine("                                                          When 97 Then 'PONTOS EXPIROU'")
        Retornar.AppendLine("                                                          When 98 Then 'RESGATE MANUAL'")
        Retornar.AppendLine("                                                          When 99 Then 'RESGATE VIA SISTEMA'")
        Retornar.AppendLine("       End As Ds_Operacao,")
        Retornar.AppendLine("       ContaFidelidade.Cd_Veiculo,")
        Retornar.AppendLine("       ContaFidelidade.Cd_ClienteFidelidade,")
        Retornar.AppendLine("       PessoaClienteFidelidade.Nm_Pessoa As Nm_ClienteFidelidade,")
        Retornar.AppendLine("       Pessoa.Nm_Pessoa As Nm_Funcionario,")
        Retornar.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Retornar.AppendLine("FROM   LancamentoPontoProgramaFidelidade")
        Retornar.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = LancamentoPontoProgramaFidelidade.Cd_Funcionario")
        Retornar.AppendLine("       INNER JOIN ContaFidelidade On ContaFidelidade.Cd_ContaFidelidade = LancamentoPontoProgramaFidelidade.Cd_ContaFidelidade")
        Retornar.AppendLine("       LEFT JOIN Pessoa As PessoaClienteFidelidade On PessoaClienteFidelidade.Cd_Pessoa = ContaFidelidade.Cd_ClienteFidelidade")

        If NoLancamentoPontoProgramaFidelidade <> 0 Then
            If Not fComplementoWhere Then
                Retornar.AppendLine("WHERE    ")
                fComplementoWhere = True
            Else
                Retornar.AppendLine("         And ")
            End If
            Retornar.AppendLine("LancamentoPontoProgramaFidelidade.No_LancamentoPontoProgramaFidelidade=@NoLancamentoPontoProgramaFidelidade")
        End If

        Return Retornar.ToString
    End Function

    ''' <summary>
    ''' Reads the entry's own columns with no joins, so it finds an entry even when its employee or
    ''' account row is missing, unlike the joined reads. It has no checksum or label columns. A 0
    ''' argument again drops the WHERE and returns the whole table.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef NoLancamentoPontoProgramaFidelidade As Integer) As String
        Dim Retornar As New System.Text.StringBuilder
        Dim fComplementoWhere As Boolean

        Retornar.AppendLine("SELECT ")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.No_LancamentoPontoProgramaFidelidade,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Cd_PessoaUsuaria,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Cd_Abastecimento,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Cd_Funcionario,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Cd_TipoNF,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Cd_ContaFidelidade,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Ds_LancamentoPontoProgramaFidelidade,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Dt_Emissao,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Hr_Lancamento,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Ic_Sincronizado,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.No_CupomFiscal,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.No_Impressora,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.No_ModoIdentificacao,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.No_Nota,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.No_Operacao,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.No_ResgateProgramaFidelidade,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Qt_Ponto,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Qt_Saldo,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Vl_Compra")
        Retornar.AppendLine("FROM   LancamentoPontoProgramaFidelidade")

        If NoLancamentoPontoProgramaFidelidade <> 0 Then
            If Not fComplementoWhere Then
                Retornar.AppendLine("WHERE    ")
                fComplementoWhere = True
            Else
                Retornar.AppendLine("         And ")
            End If
            Retornar.AppendLine("LancamentoPontoProgramaFidelidade.No_LancamentoPontoProgramaFidelidade=@NoLancamentoPontoProgramaFidelidade")
        End If

        Return Retornar.ToString
    End Function

    ''' <summary>
    ''' Returns only the checksum, over the same FROM and joins as the general search and the
    ''' single-entry read. For an unchanged row it yields the same No_CheckSum those queries
    ''' returned; a different value means some joined column changed in between.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef NoLancamentoPontoProgramaFidelidade As Integer) As String
        Dim Retornar As New System.Text.StringBuilder
        Dim fComplementoWhere As Boolean

        Retornar.AppendLine("SELECT ")
        Retornar.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Retornar.AppendLine("FROM   LancamentoPontoProgramaFidelidade")
        Retornar.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = LancamentoPontoProgramaFidelidade.Cd_Funcionario")
        Retornar.AppendLine("       INNER JOIN ContaFidelidade On ContaFidelidade.Cd_ContaFidelidade = LancamentoPontoProgramaFidelidade.Cd_ContaFidelidade")
        Retornar.AppendLine("       LEFT JOIN Pessoa As PessoaClienteFidelidade On PessoaClienteFidelidade.Cd_Pessoa = ContaFidelidade.Cd_ClienteFidelidade ")

        If NoLancamentoPontoProgramaFidelidade <> 0 Then
            If Not fComplementoWhere Then
                Retornar.AppendLine("WHERE    ")
                fComplementoWhere = True
            Else
                Retornar.AppendLine("         And ")
            End If
            Retornar.AppendLine("LancamentoPontoProgramaFidelidade.No_LancamentoPontoProgramaFidelidade=@NoLancamentoPontoProgramaFidelidade")
        End If

        Return Retornar.ToString
    End Function

    ''' <summary>
    ''' Inserts one entry with every column supplied by the caller, including
    ''' No_LancamentoPontoProgramaFidelidade, so this statement does not generate the key. The
    ''' counter batch at the top of the class yields numbers from the counter row of that name.
    ''' Parameter names here carry underscores, unlike those in the search builder.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim Retornar As New System.Text.StringBuilder

        Retornar.AppendLine("INSERT INTO LancamentoPontoProgramaFidelidade")
        Retornar.AppendLine("           (Cd_Abastecimento")
        Retornar.AppendLine("           ,Cd_Funcionario")
        Retornar.AppendLine("           ,Cd_PessoaUsuaria")
        Retornar.AppendLine("           ,Cd_TipoNF")
        Retornar.AppendLine("           ,Cd_ContaFidelidade")
        Retornar.AppendLine("           ,Ds_LancamentoPontoProgramaFidelidade")
        Retornar.AppendLine("           ,Dt_Emissao")
        Retornar.AppendLine("           ,Hr_Lancamento")
        Retornar.AppendLine("           ,Ic_Sincronizado")
        Retornar.AppendLine("           ,No_CupomFiscal")
        Retornar.AppendLine("           ,No_Impressora")
        Retornar.AppendLine("           ,No_LancamentoPontoProgramaFidelidade")
        Retornar.AppendLine("           ,No_ModoIdentificacao")
        Retornar.AppendLine("           ,No_Nota")
        Retornar.AppendLine("           ,No_Operacao")
        Retornar.AppendLine("           ,No_ResgateProgramaFidelidade")
        Retornar.AppendLine("           ,Qt_Ponto")
        Retornar.AppendLine("           ,Qt_Saldo")
        Retornar.AppendLine("           ,Vl_Compra)")
        Retornar.AppendLine("VALUES")
        Retornar.AppendLine("           (@Cd_Abastecimento")
        Retornar.AppendLine("           ,@Cd_Funcionario")
        Retornar.AppendLine("           ,@Cd_PessoaUsuaria")
        Retornar.AppendLine("           ,@Cd_TipoNF")
        Retornar.AppendLine("           ,@Cd_ContaFidelidade")
        Retornar.AppendLine("           ,@Ds_LancamentoPontoProgramaFidelidade")
        Retornar.AppendLine("           ,@Dt_Emissao")
        Retornar.AppendLine("           ,@Hr_Lancamento")
        Retornar.AppendLine("           ,@Ic_Sincronizado")
        Retornar.AppendLine("           ,@No_CupomFiscal")
        Retornar.AppendLine("           ,@No_Impressora")
        Retornar.AppendLine("           ,@No_LancamentoPontoProgramaFidelidade")
        Retornar.AppendLine("           ,@No_ModoIdentificacao")
        Retornar.AppendLine("           ,@No_Nota")
        Retornar.AppendLine("           ,@No_Operacao")
        Retornar.AppendLine("           ,@No_ResgateProgramaFidelidade")
        Retornar.AppendLine("           ,@Qt_Ponto")
        Retornar.AppendLine("           ,@Qt_Saldo")
        Retornar.AppendLine("           ,@Vl_Compra)")
        Return Retornar.ToString
    End Function

    Friend Shared Function _consultarSQLUpdate() As String
        Dim Retornar As New System.Text.StringBuilder

        Retornar.AppendLine("Update LancamentoPontoProgramaFidelidade")
        Retornar.AppendLine("SET    Cd_Abastecimento = @Cd_Abastecimento")
        Retornar.AppendLine("      ,Cd_Funcionario = @Cd_Funcionario")
        Retornar.AppendLine("      ,Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Retornar.AppendLine("      ,Cd_TipoNF = @Cd_TipoNF")
        Retornar.AppendLine("      ,Cd_ContaFidelidade =@Cd_ContaFidelidade")
        Retornar.AppendLine("      ,Ds_LancamentoPontoProgramaFidelidade = @Ds_LancamentoPontoProgramaFidelidade")
        Retornar.AppendLine("      ,Dt_Emissao = @Dt_Emissao")
        Retornar.AppendLine("      ,Hr_Lancamento = @Hr_Lancamento")
        Retornar.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        Retornar.AppendLine("      ,No_CupomFiscal = @No_CupomFiscal")
        Retornar.AppendLine("      ,No_Impressora = @No_Impressora")
        Retornar.AppendLine("      ,No_ModoIdentificacao = @No_ModoIdentificacao")
        Retornar.AppendLine("      ,No_Nota = @No_Nota")
        Retornar.AppendLine("      ,No_Operacao = @No_Operacao")
        Retornar.AppendLine("      ,No_ResgateProgramaFidelidade = @No_ResgateProgramaFidelidade")
        Retornar.AppendLine("      ,Qt_Ponto = @Qt_Ponto")
        Retornar.AppendLine("      ,Qt_Saldo = @Qt_Saldo")
        Retornar.AppendLine("      ,Vl_Compra = @Vl_Compra")
        Retornar.AppendLine("WHERE  No_LancamentoPontoProgramaFidelidade = @No_LancamentoPontoProgramaFidelidade")
        Return Retornar.ToString
    End Function

    ''' <summary>
    ''' Removes the entry with the given key; if that key does not exist, zero rows are affected.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim Retornar As New System.Text.StringBuilder

        Retornar.AppendLine("DELETE ")
        Retornar.AppendLine("FROM   LancamentoPontoProgramaFidelidade")
        Retornar.AppendLine("WHERE  No_LancamentoPontoProgramaFidelidade = @No_LancamentoPontoProgramaFidelidade")
        Return Retornar.ToString
    End Function

    Friend Shared Function _lancamentoProgramaFidelidadePorVeiculoSQL() As String
        Dim Retornar As New System.Text.StringBuilder

        Retornar.AppendLine("Select ContaFidelidade.Cd_Veiculo,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.No_LancamentoPontoProgramaFidelidade,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Cd_PessoaUsuaria,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Cd_TipoNF,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.No_Nota,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Dt_Emissao,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Qt_Ponto,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Qt_Saldo,")
        Retornar.AppendLine("       LancamentoPontoProgramaFidelidade.Vl_Compra,")
        ' These two columns come from the account's loyalty client, matched through
        ' ContaFidelidade.Cd_ClienteFidelidade.
        Retornar.AppendLine("       ContaFidelidade.Cd_ClienteFidelidade,")
        Retornar.AppendLine("       PessoaClienteFidelidade.Nm_Pessoa As Nm_ClienteFidelidade")
        Retornar.AppendLine("From   LancamentoPontoProgramaFidelidade")
        Retornar.AppendLine("       INNER Join ContaFidelidade ON ContaFidelidade.Cd_ContaFidelidade = LancamentoPontoProgramaFidelidade.Cd_ContaFidelidade")
        ' No column from this Pessoa join is selected, but as an INNER JOIN it still drops entries
        ' whose Cd_Funcionario has no Pessoa row.
        Retornar.AppendLine("       INNER Join Pessoa ON Pessoa.Cd_Pessoa = LancamentoPontoProgramaFidelidade.Cd_Funcionario")
        Retornar.AppendLine("       LEFT JOIN Pessoa As PessoaClienteFidelidade On PessoaClienteFidelidade.Cd_Pessoa = ContaFidelidade.Cd_ClienteFidelidade")
        Retornar.AppendLine("WHERE  LancamentoPontoProgramaFidelidade.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Retornar.AppendLine("       And LancamentoPontoProgramaFidelidade.Cd_TipoNF  =  @CdTipoNF")
        Retornar.AppendLine("       And LancamentoPontoProgramaFidelidade.No_Nota  = @NoNota")
        Retornar.AppendLine("       And Convert(Date,LancamentoPontoProgramaFidelidade.Dt_Emissao) =  Convert(Date,@DtEmissao)")
        ' The ORDER BY names the column unqualified; it refers to the entry number selected above.
        ' Descending order puts the latest entry for the note in the first row.
        Retornar.AppendLine("Order By No_LancamentoPontoProgramaFidelidade desc")

        Return Retornar.ToString
    End Function

    ''' <summary>
    ''' Looks for points already recorded for a note, matched by user, NF type and note number.
    ''' There is no date test, so the same note number on any day matches. An empty result means no
    ''' entry with a valid account was found.
    ''' </summary>
    Friend Shared Function _verificaSeHouveRegistroDePontosParaEssaNotaSQL() As String
        Dim Retornar As New System.Text.StringBuilder

        Retornar.AppendLine("SELECT   LancamentoPontoProgramaFidelidade.No_LancamentoPontoProgramaFidelidade,")
        Retornar.AppendLine("         LancamentoPontoProgramaFidelidade.Qt_Ponto,")
        Retornar.AppendLine("         ContaFidelidade.Cd_Veiculo")
        Retornar.AppendLine("FROM     LancamentoPontoProgramaFidelidade")
        Retornar.AppendLine("         INNER JOIN ContaFidelidade ON ContaFidelidade.Cd_ContaFidelidade = LancamentoPontoProgramaFidelidade.Cd_ContaFidelidade")
        ' These WHERE columns are unqualified. They resolve to the entry table only while
        ' ContaFidelidade has no column with the same name; otherwise the database reports an
        ' ambiguity.
        Retornar.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Retornar.AppendLine("         And Cd_TipoNF = @CdTipoNF")
        Retornar.AppendLine("         And No_Nota = @NoNota")
        Retornar.AppendLine("")

        Return Retornar.ToString
    End Function

    ''' <summary>
    ''' Reads the latest running balance for a vehicle: Qt_Saldo of the entry with the newest
    ''' Hr_Lancamento. If the vehicle has no entries, the result is empty rather than 0. The vehicle
    ''' code must match exactly with hyphens kept, so 'AB-12' and 'AB12' are different vehicles
    ''' here, unlike in the listing below.
    ''' </summary>
    Friend Shared Function _consultarSaldoProgramaFidelidadePorPlacaSQL() As String
        Dim Retornar As New System.Text.StringBuilder

        Retornar.AppendLine("SELECT   TOP 1")
        Retornar.AppendLine("         Qt_Saldo")
        Retornar.AppendLine("FROM     LancamentoPontoProgramaFidelidade")
        Retornar.AppendLine("         INNER JOIN ContaFidelidade On ContaFidelidade.Cd_ContaFidelidade = LancamentoPontoProgramaFidelidade.Cd_ContaFidelidade")
        Retornar.AppendLine("WHERE    ContaFidelidade.Cd_Veiculo = @CdVeiculo")
        ' The second key decides between entries stamped with the same time, so the higher entry
        ' number wins. Without it, either entry's balance could be returned.
        Retornar.AppendLine("ORDER BY LancamentoPontoProgramaFidelidade.Hr_Lancamento Desc,")
        Retornar.AppendLine("         LancamentoPontoProgramaFidelidade.No_LancamentoPontoProgramaFidelidade Desc")

        Return Retornar.ToString
    End Function

    ''' <summary>
    ''' Lists a vehicle's entries between two days in time order, with shorter operation labels than
    ''' the general search. The date test cuts Hr_Lancamento to its day, so entries on the final day
    ''' are included at any hour when the bounds have no time part.
    ''' </summary>
    Friend Shared Function _lancamentoPontoProgramaFidelidadeSQL() As String
        Dim Retornar As New System.Text.StringBuilder

        Retornar.AppendLine("SELECT   LancamentoPontoProgramaFidelidade.Hr_Lancamento,")
        Retornar.AppendLine("         LancamentoPontoProgramaFidelidade.No_LancamentoPontoProgramaFidelidade,")
        ' Unlisted operation codes give NULL, because this CASE has no ELSE either.
        Retornar.AppendLine("         Case LancamentoPontoProgramaFidelidade.No_Operacao")
        Retornar.AppendLine("              When 1 Then  'ACUMULO C/CUPOM'")
        Retornar.AppendLine("              When 2 Then 'ACUMULO C/NF'")
        Retornar.AppendLine("              When 3 Then 'ACUMULO ABASTECIMENTO'")
        Retornar.AppendLine("              When 4 Then 'ACUMULO ANIVERSARIO'")
        Retornar.AppendLine("              When 5 Then 'ACUMULO PROFISSAO'")
        Retornar.AppendLine("              When 6 Then 'ACUMULO MANUAL'")
        Retornar.AppendLine("              When 97 Then 'PONTOS EXPIROU'")
        Retornar.AppendLine("              When 98 Then 'RESGATE MANUAL'")
        Retornar.AppendLine("              When 99 Then 'RESGATE SISTEMA'")
        Retornar.AppendLine("         End As Ds_Operacao,")
        Retornar.AppendLine("         LancamentoPontoProgramaFidelidade.Ds_LancamentoPontoProgramaFidelidade,")
        Retornar.AppendLine("         LancamentoPontoProgramaFidelidade.Vl_Compra,")
        Retornar.AppendLine("         LancamentoPontoProgramaFidelidade.Qt_Ponto,")
        Retornar.AppendLine("         LancamentoPontoProgramaFidelidade.Qt_Saldo")
        Retornar.AppendLine("FROM     LancamentoPontoProgramaFidelidade")
        Retornar.AppendLine("         INNER JOIN ContaFidelidade ON ContaFidelidade.Cd_ContaFidelidade = LancamentoPontoProgramaFidelidade.Cd_ContaFidelidade")
        Retornar.AppendLine("WHERE     Convert(Date,LancamentoPontoProgramaFidelidade.Hr_Lancamento) Between @DtInicial And @DtFinal")
        ' Hyphens are removed from both the stored code and the parameter, so 'AB-12' and 'AB12'
        ' match each other. Spacing and case are still compared as the database collation decides.
        Retornar.AppendLine("          And Replace(ContaFidelidade.Cd_Veiculo,'-','') = Replace(@CdVeiculo,'-','')")
        ' These are the same sort keys as the balance query, but ascending. The last row listed is
        ' therefore the entry that query would pick, when the range covers the vehicle's newest
        ' entry and the codes match exactly.
        Retornar.AppendLine("ORDER BY LancamentoPontoProgramaFidelidade.Hr_Lancamento,")
        Retornar.AppendLine("         LancamentoPontoProgramaFidelidade.No_LancamentoPontoProgramaFidelidade")
        Retornar.AppendLine("")


        Return Retornar.ToString
    End Function

#End Region 'Funções

End Class
