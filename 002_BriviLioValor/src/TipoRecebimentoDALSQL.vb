''' <summary>
''' Builds, as plain text, the SQL Server statements that read, write and check rows of the
''' TipoRecebimento table of payment methods, along with its card brand, group, sale type link,
''' counter and receipt tables. Every shared function creates a StringBuilder, appends fixed SQL
''' lines and returns the string; nothing here opens a connection or runs a command. Arguments only
''' choose which fixed pieces are appended, so no argument value ever appears in the text, and the
''' caller must bind each @ name that the chosen pieces contain. Several functions work in pairs
''' that must stay in step: the checksum writers and their validators, the count columns and the
''' category lists, and the select lists and the insert and update column lists.
''' </summary>
Friend Class TipoRecebimentoDALSQL

    ''' <summary>
    ''' Returns a two-statement batch. It reads the next payment method identifier and then advances
    ''' the counter kept under 'Cd_TipoRecebimento'.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        ' The text holds two statements with no semicolon between them. T-SQL accepts that, and
        ' the line breaks from AppendLine are the only separators. Sent as one command, the batch
        ' returns the SELECT's result set first and then the UPDATE's row count. ExecuteScalar on
        ' this text would therefore return the identifier, because it reads the first column of
        ' the first row of the first result set.
        Dim bld As New System.Text.StringBuilder

        ' The identifier is the current sequence value followed by No_BD padded to two digits, so
        ' rows with different No_BD values never get the same identifier. Example: No_Sequencial
        ' 123 with No_BD 7 gives '123' + '0' + '7', which is 12307; with No_BD 42 it gives 12342.
        ' Replicate with a negative count returns NULL in SQL Server, so a No_BD of 100 or more
        ' turns the whole identifier into NULL. No_BD must therefore stay within 0 to 99. Convert
        ' to integer fails once the joined digits pass 2147483647, which caps No_Sequencial at
        ' 21474836.
        bld.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) +  Replicate('0',2 - Len(Convert(Varchar,Parametro.No_BD))) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        ' The comma join pairs every matching SequenciadorGeral row with every Parametro row. With
        ' more than one Parametro row, the batch returns one identifier per Parametro row.
        ' Nm_Atributo is unqualified, so it must exist in only one of the two tables, or the
        ' statement fails as ambiguous.
        bld.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        ' The select and the update must name the same Nm_Atributo text. Otherwise one counter is
        ' read and a different one is advanced.
        bld.AppendLine("WHERE  Nm_Atributo = 'Cd_TipoRecebimento'")

        ' The increment runs after the select in the same batch. The identifier returned is built
        ' from the value read before the increment, and the next call gets the following number.
        ' The caller must read the first result set; the UPDATE returns only a row count.
        bld.AppendLine("UPDATE SequenciadorGeral ")
        ' Only SequenciadorGeral changes. Parametro is read but never written, so No_BD stays
        ' fixed across calls and only the leading digits grow. Example: a call that reads 123 with
        ' No_BD 7 returns 12307 and leaves the counter at 124, so the next call returns 12407.
        bld.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        ' The UPDATE has no Parametro join, so only the counter rows named 'Cd_TipoRecebimento'
        ' advance, each by one per call. When no such row exists, the select returns nothing and
        ' the update changes nothing; no error is raised in either case.
        bld.AppendLine("WHERE  Nm_Atributo = 'Cd_TipoRecebimento'")

        ' Each call builds a fresh string. The text never depends on arguments or state, so
        ' repeated calls return equal strings.
        Return bld.ToString

    End Function

    ''' <summary>
    ''' Each optional argument is a filter, and its default means "no filter". The defaults are 0
    ''' for codes and numbers, a blank string for text, and -1 for the flag arguments, so that 0 can
    ''' still be filtered for. With every argument at its default, the query returns the payment
    ''' methods of every PessoaUsuaria. Argument values never enter the SQL; they only decide which
    ''' conditions are written. The caller must bind a parameter for each condition emitted.
    ''' CdTipoRecebimento is a Byte, so only codes 1 to 255 can be selected.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Integer = 0, _
                                               Optional CdAdministradoraFidelidade As Integer = 0, _
                                               Optional CdBandeiraCartao As Integer = 0, _
                                               Optional CdGrupoTipoRecebimento As Integer = 0, _
                                               Optional CdTipoRecebimento As Byte = 0, _
                                               Optional DsCadastroECF As String = "", _
                                               Optional NmTipoRecebimento As String = "", _
                                               Optional NoTipoPagamento As Byte = 0, _
                                               Optional NoTipoVencimento As Byte = 0, _
                                               Optional FlPermitidoTroco As Integer = -1, _
                                               Optional FlDisParaSuprimento As Integer = -1, _
                                               Optional IcAceitoPOS As Integer = -1, _
                                               Optional IcDisponivelNaCobranca As Integer = -1) As String

        ' The statement is built in three parts in this order: the column list, then FROM with its
        ' joins, then the optional WHERE conditions. The conditions must stay last, because each
        ' one is simply appended after whatever text comes before it.
        Dim bld As New System.Text.StringBuilder
        bld.AppendLine("SELECT ")
        ' Each row carries the key pair Cd_PessoaUsuaria and Cd_TipoRecebimento.
        ' _consultarSQLUpdate, _consultarSQLDelete and the PAF register statements need that pair
        ' bound to act on the same row.
        bld.AppendLine("       TipoRecebimento.Cd_PessoaUsuaria,")
        bld.AppendLine("       TipoRecebimento.Cd_AdministradoraFidelidade,")
        bld.AppendLine("       TipoRecebimento.Cd_BandeiraCartao,")
        bld.AppendLine("       TipoRecebimento.Cd_GrupoTipoRecebimento,")
        bld.AppendLine("       TipoRecebimento.Cd_TipoRecebimento,")
        bld.AppendLine("       TipoRecebimento.Ds_CadastroECF,")
        bld.AppendLine("       TipoRecebimento.Fl_AceitarDataAtual,")
        bld.AppendLine("       TipoRecebimento.Fl_AceitarDataFutura,")
        bld.AppendLine("       TipoRecebimento.Fl_AceitarDataPassada,")
        bld.AppendLine("       TipoRecebimento.Fl_AceitarDuplicidade,")
        bld.AppendLine("       TipoRecebimento.Fl_AceitarValorNegativo,")
        bld.AppendLine("       TipoRecebimento.Fl_AceitarValorPositivo,")
        bld.AppendLine("       TipoRecebimento.Fl_AvisarParaAnotaNumero,")
        bld.AppendLine("       TipoRecebimento.Fl_DigAgencia,")
        bld.AppendLine("       TipoRecebimento.Fl_DigBanco,")
        bld.AppendLine("       TipoRecebimento.Fl_DigCmc7,")
        bld.AppendLine("       TipoRecebimento.Fl_DigConta,")
        bld.AppendLine("       TipoRecebimento.Fl_DigNumero,")
        bld.AppendLine("       TipoRecebimento.Fl_DigOperacao,")
        ' Fl_DisCobranca is the column that the IcDisponivelNaCobranca argument filters on. The
        ' Ecf branches of _verificarQtTipoDeRecebimentoSQL and _obterTipoRecebimentoSQL require it
        ' to be exactly 1.
        bld.AppendLine("       TipoRecebimento.Fl_DisCobranca,")
        bld.AppendLine("       TipoRecebimento.Fl_DisParaSuprimento,")
        ' Fl_eCartaFrete, the cheque flags and the haver flags listed here decide which count
        ' column of _verificarQtTipoDeRecebimentoSQL, and which category list of
        ' _obterTipoRecebimentoSQL, a method falls into.
        bld.AppendLine("       TipoRecebimento.Fl_eCartaFrete,")
        bld.AppendLine("       TipoRecebimento.Fl_eCheque,")
        bld.AppendLine("       TipoRecebimento.Fl_eChequeTroco,")
        bld.AppendLine("       TipoRecebimento.Fl_eChequeTrocoRetornado,")
        ' The count builder compares Cd_ModoAutorizacaoRecebimento with 5, 6, 8, 9, 10 and 11, and
        ' _obterTipoRecebimentoGenericoTEFSQL compares it with @NoModoAutorizacaoRecebimento. Here
        ' it is returned raw, so a NULL mode stays NULL rather than becoming 0.
        bld.AppendLine("       TipoRecebimento.Cd_ModoAutorizacaoRecebimento,")
        bld.AppendLine("       TipoRecebimento.Fl_eTransferenciaBanco,")
        bld.AppendLine("       TipoRecebimento.Fl_eValeTrocoCartaFrete,")
        bld.AppendLine("       TipoRecebimento.Fl_PermitidoTroco,")
        bld.AppendLine("       TipoRecebimento.Fl_PermitirTrocoNaVenda,")
        bld.AppendLine("       TipoRecebimento.Fl_SomarNoFaturamento,")
        bld.AppendLine("       TipoRecebimento.Ic_eGeradoDeTefOuTecban,")
        bld.AppendLine("       TipoRecebimento.Ic_EHaverEmitido,")
        bld.AppendLine("       TipoRecebimento.Ic_EHaverRecebido,")
        bld.AppendLine("       TipoRecebimento.Ic_EResgateFidelidade,")
        bld.AppendLine("       TipoRecebimento.Ic_ExigirRecebimentoMesmoValorCompra,")
        bld.AppendLine("       TipoRecebimento.Ic_PermitirSomenteUmCombustivelPorCupom,")
        bld.AppendLine("       TipoRecebimento.Ic_Sincronizado,")
        bld.AppendLine("       TipoRecebimento.Nm_Mensagem,")
        bld.AppendLine("       TipoRecebimento.Ic_AceitoPOS,")
        ' Names are upper-cased in every select except _existeSQLSelect, so comparisons against
        ' the returned name must use upper case.
        bld.AppendLine("       UPPER(TipoRecebimento.Nm_TipoRecebimento) As Nm_TipoRecebimento,")
        ' No_ChecksumPAF is the stored register checksum, returned as stored. It differs from
        ' No_CheckSum at the end of this list: the first covers only the literal,
        ' Cd_TipoRecebimento and Ds_CadastroECF, while the second covers every joined column.
        bld.AppendLine("       TipoRecebimento.No_ChecksumPAF,")
        bld.AppendLine("       TipoRecebimento.No_SequenciaColunaRelatorioRecebimentos,")
        bld.AppendLine("       TipoRecebimento.No_TipoPagamento,")
        bld.AppendLine("       TipoRecebimento.No_TipoVencimento,")
        bld.AppendLine("       TipoRecebimento.Vl_AdmitidoDiferencaValorCompraERecebimento,")
        bld.AppendLine("       TipoRecebimento.No_FormaPagamentoNfe,")
        bld.AppendLine("       TipoRecebimento.No_TipoIntegracaoRecebimento,")
        ' Values outside 0 to 4 give an empty Ds_TipoPagamento rather than NULL. The same Case is
        ' repeated in _obterSQLSelect, so a new value needs a When branch in both.
        bld.AppendLine("       Case No_TipoPagamento When 0 Then 'PAGAMENTO INDEFINIDO' When 1 Then 'PAGAMENTO CREDITO' When 2 Then 'PAGAMENTO CHEQUE' When 3 Then 'PAGAMENTO DINHEIRO' When 4 Then 'PAGAMENTO CARTÃO' Else '' End As Ds_TipoPagamento,")
        ' Only 0, 1 and 2 get a label; any other No_TipoVencimento yields an empty string.
        bld.AppendLine("       Case No_TipoVencimento When 0 Then 'VENCIMENTO INDEFINIDO' When 1 Then 'VENCIMENTO A VISTA' When 2 Then 'VENCIMENTO A PRAZO' Else '' End As Ds_TipoVencimento,")
        ' Nm_BandeiraCartao and Ds_GrupoTipoRecebimento come from the joined tables and have no
        ' place in the insert or update, so writing a row back never changes them.
        bld.AppendLine("       BandeiraCartao.Nm_BandeiraCartao,")
        bld.AppendLine("       GrupoTipoRecebimento.Ds_GrupoTipoRecebimento,")
        ' BINARY_CHECKSUM(*) covers every column of all three joined tables, not only the listed
        ' ones. A change to the card brand row or the group row therefore also changes
        ' No_CheckSum, and so does adding a column to any of those tables. The value only equals
        ' the one from _obterNoCheckSumSQLSelect because that query uses the same FROM and the
        ' same joins.
        bld.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ' TipoRecebimento drives the query, so the LEFT JOIN below never removes a method; only
        ' the INNER JOIN to the group can.
        bld.AppendLine("FROM   TipoRecebimento")
        ' The brand is matched on PessoaUsuaria as well as on code, so a brand code belonging to
        ' another PessoaUsuaria never joins. The LEFT JOIN keeps methods with no brand, leaving
        ' Nm_BandeiraCartao NULL.
        bld.AppendLine("       LEFT JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        bld.AppendLine("                               And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
        ' The INNER JOIN drops any method whose Cd_GrupoTipoRecebimento has no
        ' GrupoTipoRecebimento row. This listing can therefore be shorter than _obterSQLSelect,
        ' which LEFT-joins the group.
        bld.AppendLine("       INNER JOIN GrupoTipoRecebimento On GrupoTipoRecebimento.Cd_GrupoTipoRecebimento = TipoRecebimento.Cd_GrupoTipoRecebimento")


        ' PossuiWhere starts False. The first condition emitted writes WHERE, and each later one
        ' writes And, so filters can be reordered or removed without breaking the syntax. Each
        ' piece goes on its own line, which SQL treats as whitespace.
        Dim PossuiWhere As Boolean
        '----------------------------------------------------------------------------------------------
        If CdPessoaUsuaria <> 0 Then
            ' Every filter below repeats this six-line pattern around its own condition. A new
            ' filter copied from it keeps the WHERE and And handling right, as long as it tests
            ' and sets PossuiWhere the same way.
            If PossuiWhere = False Then
                bld.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                bld.AppendLine("         And ")
            End If
            ' This name has no underscore, unlike @Cd_PessoaUsuaria in the insert and update
            ' texts. Binding the other spelling leaves @CdPessoaUsuaria undeclared, and the query
            ' fails.
            bld.AppendLine("TipoRecebimento.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        '----------------------------------------------------------------------------------------------
        If CdAdministradoraFidelidade <> 0 Then
            If PossuiWhere = False Then
                bld.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                bld.AppendLine("         And ")
            End If
            ' The comparison is a plain =, so a method whose Cd_AdministradoraFidelidade is NULL
            ' never matches, whatever nonzero code is passed.
            bld.AppendLine("TipoRecebimento.Cd_AdministradoraFidelidade=@CdAdministradoraFidelidade")
        End If
        '----------------------------------------------------------------------------------------------
        If CdBandeiraCartao <> 0 Then
            If PossuiWhere = False Then
                bld.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                bld.AppendLine("         And ")
            End If
            ' The filter tests the method's own Cd_BandeiraCartao, not the joined brand row. A
            ' method whose brand code has no BandeiraCartao row is still found by its code.
            bld.AppendLine("TipoRecebimento.Cd_BandeiraCartao=@CdBandeiraCartao")
        End If
        '----------------------------------------------------------------------------------------------
        If CdGrupoTipoRecebimento <> 0 Then
            If PossuiWhere = False Then
                bld.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                bld.AppendLine("         And ")
            End If
            ' Because the group is INNER-joined above, a group code with no GrupoTipoRecebimento
            ' row returns no rows here, even when methods carry that code.
            bld.AppendLine("TipoRecebimento.Cd_GrupoTipoRecebimento=@CdGrupoTipoRecebimento")
        End If
        '-------------------------------------------------------------------------------------------
        If CdTipoRecebimento <> 0 Then
            If PossuiWhere = False Then
                bld.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                bld.AppendLine("         And ")
            End If
            ' Without CdPessoaUsuaria, this condition matches the code under every PessoaUsuaria,
            ' so several rows can come back for one code. Example: CdTipoRecebimento 5 alone
            ' returns the code-5 method of each PessoaUsuaria that has one.
            bld.AppendLine("TipoRecebimento.Cd_TipoRecebimento=@CdTipoRecebimento")
        End If
        '-------------------------------------------------------------------------------------------
        If DsCadastroECF.Trim <> "" Then
            If PossuiWhere = False Then
                bld.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                bld.AppendLine("         And ")
            End If
            ' The argument is trimmed only for the blank test; its value never reaches the text,
            ' so the bound @DsCadastroECF is the whole Like pattern. 'ABC%' matches values that
            ' start with ABC, while a value with no % or _ needs an equal string. The column is
            ' upper-cased, so a lower-case parameter can miss rows under a case-sensitive
            ' collation. A Nothing argument throws at Trim before anything is appended; the
            ' default blank string is the way to skip this filter.
            bld.AppendLine("Upper(TipoRecebimento.Ds_CadastroECF) Like @DsCadastroECF")
        End If
        '---------------------------------------------------------------------------------------------
        If NmTipoRecebimento.Trim <> "" Then
            If PossuiWhere = False Then
                bld.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                bld.AppendLine("         And ")
            End If
            ' This works like the Ds_CadastroECF filter. A name argument made only of spaces adds
            ' no condition, and the bound @NmTipoRecebimento, with any % wildcards the caller
            ' adds, is compared against the upper-cased stored name. Example: 'CART%' finds a
            ' method stored as 'Cartão débito'.
            bld.AppendLine("Upper(TipoRecebimento.Nm_TipoRecebimento) Like @NmTipoRecebimento")
        End If

        ' NoTipoPagamento 0, labelled 'PAGAMENTO INDEFINIDO', cannot be filtered for, because 0
        ' means no filter. The same holds for NoTipoVencimento 0.
        If NoTipoPagamento <> 0 Then
            If PossuiWhere = False Then
                bld.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                bld.AppendLine("         And ")
            End If
            ' NoTipoPagamento is a Byte, so filter values run from 1 to 255, although only 1 to 4
            ' carry a label in Ds_TipoPagamento. A value such as 9 still filters, and any matching
            ' rows come back with an empty label.
            bld.AppendLine("TipoRecebimento.No_TipoPagamento=@NoTipoPagamento")
        End If

        If NoTipoVencimento <> 0 Then
            If PossuiWhere = False Then
                bld.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                bld.AppendLine("         And ")
            End If
            ' As with the payment filter, any Byte from 1 to 255 is accepted. Among nonzero
            ' values, only 1 and 2 have a label in Ds_TipoVencimento.
            bld.AppendLine("TipoRecebimento.No_TipoVencimento=@NoTipoVencimento")
        End If

        ' -1 is the "no filter" value, so both 0 and 1 filter; the integer is compared directly
        ' with the flag column.
        If FlPermitidoTroco <> -1 Then
            If PossuiWhere = False Then
                bld.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                bld.AppendLine("         And ")
            End If
            ' The comparison is a plain =, so a method whose Fl_PermitidoTroco is NULL matches
            ' neither 0 nor 1. Any value other than -1 filters, so passing 2 looks for the stored
            ' value 2.
            bld.AppendLine("TipoRecebimento.Fl_PermitidoTroco =@FlPermitidoTroco")
        End If

        If FlDisParaSuprimento <> -1 Then
            If PossuiWhere = False Then
                bld.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                bld.AppendLine("         And ")
            End If
            ' The same -1 convention applies. 0 finds methods stored with Fl_DisParaSuprimento 0,
            ' 1 finds those stored with 1, and NULL rows match neither.
            bld.AppendLine("TipoRecebimento.Fl_DisParaSuprimento =@FlDisParaSuprimento")
        End If

        If IcAceitoPOS <> -1 Then
            If PossuiWhere = False Then
                bld.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                bld.AppendLine("         And ")
            End If

            ' Ic_AceitoPOS follows the same rule: passing 1 returns only methods stored with
            ' Ic_AceitoPOS = 1.
            bld.AppendLine("TipoRecebimento.Ic_AceitoPOS =@IcAceitoPOS")
        End If

        ' The argument name differs from the column. IcDisponivelNaCobranca filters
        ' Fl_DisCobranca, and the bound parameter must be named @IcDisponivelNaCobranca.
        If IcDisponivelNaCobranca <> -1 Then
            If PossuiWhere = False Then
                bld.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                bld.AppendLine("         And ")
            End If

            ' Example: IcDisponivelNaCobranca = 1 with every other argument at its default gives
            ' the single condition WHERE TipoRecebimento.Fl_DisCobranca =@IcDisponivelNaCobranca.
            ' Only @IcDisponivelNaCobranca then needs binding.
            bld.AppendLine("TipoRecebimento.Fl_DisCobranca =@IcDisponivelNaCobranca")
        End If

        ' With every argument at its default, no condition is written and the text ends right
        ' after the joins, with no WHERE at all.
        Return bld.ToString

    End Function

    ''' <summary>
    ''' Loads payment methods by key; both ByRef arguments are only read. A zero argument drops its
    ''' condition. Zero for both returns every row of the table; only CdPessoaUsuaria returns all
    ''' methods of that PessoaUsuaria. The column order differs slightly from _consultarSQLSelect,
    ''' so readers must fetch columns by name.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, _
                                           ByRef CdTipoRecebimento As Integer) As String
        ' The column list repeats the one in _consultarSQLSelect, labels and joined columns
        ' included, but the WHERE offers only the two key filters.
        Dim bld As New System.Text.StringBuilder
        bld.AppendLine("SELECT ")
        bld.AppendLine("       TipoRecebimento.Cd_PessoaUsuaria,")
        bld.AppendLine("       TipoRecebimento.Cd_AdministradoraFidelidade,")
        bld.AppendLine("       TipoRecebimento.Cd_BandeiraCartao,")
        bld.AppendLine("       TipoRecebimento.Cd_GrupoTipoRecebimento,")
        bld.AppendLine("       TipoRecebimento.Cd_TipoRecebimento,")
        bld.AppendLine("       TipoRecebimento.Ds_CadastroECF,")
        bld.AppendLine("       TipoRecebimento.Fl_AceitarDataAtual,")
        bld.AppendLine("       TipoRecebimento.Fl_AceitarDataFutura,")
        bld.AppendLine("       TipoRecebimento.Fl_AceitarDataPassada,")
        bld.AppendLine("       TipoRecebimento.Fl_AceitarDuplicidade,")
        bld.AppendLine("       TipoRecebimento.Fl_AceitarValorNegativo,")
        bld.AppendLine("       TipoRecebimento.Fl_AceitarValorPositivo,")
        bld.AppendLine("       TipoRecebimento.Fl_AvisarParaAnotaNumero,")
        bld.AppendLine("       TipoRecebimento.Fl_DigAgencia,")
        bld.AppendLine("       TipoRecebimento.Fl_DigBanco,")
        bld.AppendLine("       TipoRecebimento.Fl_DigCmc7,")
        bld.AppendLine("       TipoRecebimento.Fl_DigConta,")
        bld.AppendLine("       TipoRecebimento.Fl_DigNumero,")
        bld.AppendLine("       TipoRecebimento.Fl_DigOperacao,")
        bld.AppendLine("       TipoRecebimento.Fl_DisCobranca,")
        bld.AppendLine("       TipoRecebimento.Fl_DisParaSuprimento,")
        bld.AppendLine("       TipoRecebimento.Fl_eCartaFrete,")
        bld.AppendLine("       TipoRecebimento.Fl_eCheque,")
        bld.AppendLine("       TipoRecebimento.Fl_eChequeTroco,")
        bld.AppendLine("       TipoRecebimento.Fl_eChequeTrocoRetornado,")
        bld.AppendLine("       TipoRecebimento.Cd_ModoAutorizacaoRecebimento,")
        bld.AppendLine("       TipoRecebimento.Fl_eTransferenciaBanco,")
        bld.AppendLine("       TipoRecebimento.Fl_eValeTrocoCartaFrete,")
        bld.AppendLine("       TipoRecebimento.Fl_PermitidoTroco,")
        bld.AppendLine("       TipoRecebimento.Fl_PermitirTrocoNaVenda,")
        bld.AppendLine("       TipoRecebimento.Fl_SomarNoFaturamento,")
        bld.AppendLine("       TipoRecebimento.Ic_eGeradoDeTefOuTecban,")
        bld.AppendLine("       TipoRecebimento.Ic_EHaverEmitido,")
        bld.AppendLine("       TipoRecebimento.Ic_EHaverRecebido,")
        bld.AppendLine("       TipoRecebimento.Ic_EResgateFidelidade,")
        bld.AppendLine("       TipoRecebimento.Ic_ExigirRecebimentoMesmoValorCompra,")
        bld.AppendLine("       TipoRecebimento.Ic_PermitirSomenteUmCombustivelPorCupom,")
        bld.AppendLine("       TipoRecebimento.Ic_Sincronizado,")
        bld.AppendLine("       TipoRecebimento.Nm_Mensagem,")
        bld.AppendLine("       TipoRecebimento.Ic_AceitoPOS,")
        ' UPPER changes only the returned text. The stored name keeps its case, which
        ' _existeSQLSelect returns unchanged.
        bld.AppendLine("       UPPER(TipoRecebimento.Nm_TipoRecebimento) As Nm_TipoRecebimento,")
        bld.AppendLine("       TipoRecebimento.No_ChecksumPAF,")
        bld.AppendLine("       TipoRecebimento.No_SequenciaColunaRelatorioRecebimentos,")
        bld.AppendLine("       TipoRecebimento.No_TipoPagamento,")
        bld.AppendLine("       TipoRecebimento.No_TipoVencimento,")
        bld.AppendLine("       TipoRecebimento.No_FormaPagamentoNfe,")
        bld.AppendLine("       TipoRecebimento.No_TipoIntegracaoRecebimento,")
        bld.AppendLine("       TipoRecebimento.Vl_AdmitidoDiferencaValorCompraERecebimento,")
        bld.AppendLine("       Case No_TipoPagamento When 0 Then 'PAGAMENTO INDEFINIDO' When 1 Then 'PAGAMENTO CREDITO' When 2 Then 'PAGAMENTO CHEQUE' When 3 Then 'PAGAMENTO DINHEIRO' When 4 Then 'PAGAMENTO CARTÃO' Else '' End As Ds_TipoPagamento,")
        bld.AppendLine("       Case No_TipoVencimento When 0 Then 'VENCIMENTO INDEFINIDO' When 1 Then 'VENCIMENTO A VISTA' When 2 Then 'VENCIMENTO A PRAZO' Else '' End As Ds_TipoVencimento,")
        bld.AppendLine("       BandeiraCartao.Nm_BandeiraCartao,")
        ' Ds_GrupoTipoRecebimento is NULL here for a method whose group row is missing, which the
        ' LEFT JOIN below allows.
        bld.AppendLine("       GrupoTipoRecebimento.Ds_GrupoTipoRecebimento,")
        ' For a row whose group exists, this value equals the one from _obterNoCheckSumSQLSelect.
        ' A row without a group gets a checksum here, but that query returns no row for it.
        bld.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        bld.AppendLine("FROM   TipoRecebimento")
        bld.AppendLine("       LEFT JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        bld.AppendLine("                               And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
        ' Unlike _consultarSQLSelect, the group is LEFT-joined. A method with no matching group is
        ' still returned, with Ds_GrupoTipoRecebimento NULL.
        bld.AppendLine("       LEFT JOIN GrupoTipoRecebimento On GrupoTipoRecebimento.Cd_GrupoTipoRecebimento = TipoRecebimento.Cd_GrupoTipoRecebimento")


        ' PossuiWhere works as in _consultarSQLSelect: the first condition written opens WHERE and
        ' the second joins with And. With both arguments nonzero, the text ends by restricting the
        ' rows to that key pair.
        Dim PossuiWhere As Boolean
        '----------------------------------------------------------------------------------------------
        If CdPessoaUsuaria <> 0 Then
            If PossuiWhere = False Then
                bld.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                bld.AppendLine("         And ")
            End If
            ' The filter parameters have the same names as in _consultarSQLSelect,
            ' @CdPessoaUsuaria and @CdTipoRecebimento, so one set of bindings serves both selects.
            bld.AppendLine("TipoRecebimento.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        '----------------------------------------------------------------------------------------------
        If CdTipoRecebimento <> 0 Then
            If PossuiWhere = False Then
                bld.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                bld.AppendLine("         And ")
            End If
            ' CdTipoRecebimento is an Integer here, unlike the Byte argument of
            ' _consultarSQLSelect, so codes above 255 can be requested.
            bld.AppendLine("TipoRecebimento.Cd_TipoRecebimento=@CdTipoRecebimento")
        End If
        '----------------------------------------------------------------------------------------------
        Return bld.ToString
    End Function
    ''' <summary>
    ''' Selects the bare table row with no joins, no labels and no No_CheckSum. It finds a method
    ''' even when its group or brand row is missing. Nm_TipoRecebimento comes back as stored, not
    ''' upper-cased. Zero arguments drop their conditions, as in _obterSQLSelect.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, _
                                           ByRef CdTipoRecebimento As Integer) As String
        ' This select joins nothing, so it can confirm that a key pair exists even when the
        ' method's group or brand row is missing. In that case _consultarSQLSelect and
        ' _obterNoCheckSumSQLSelect return nothing for the method.
        Dim bld As New System.Text.StringBuilder
        bld.AppendLine("SELECT ")
        bld.AppendLine("       TipoRecebimento.Cd_PessoaUsuaria,")
        bld.AppendLine("       TipoRecebimento.Cd_TipoRecebimento,")
        bld.AppendLine("       TipoRecebimento.Cd_AdministradoraFidelidade,")
        bld.AppendLine("       TipoRecebimento.Cd_BandeiraCartao,")
        bld.AppendLine("       TipoRecebimento.Cd_GrupoTipoRecebimento,")
        bld.AppendLine("       TipoRecebimento.Ds_CadastroECF,")
        bld.AppendLine("       TipoRecebimento.Fl_AceitarDataAtual,")
        bld.AppendLine("       TipoRecebimento.Fl_AceitarDataFutura,")
        bld.AppendLine("       TipoRecebimento.Fl_AceitarDataPassada,")
        bld.AppendLine("       TipoRecebimento.Fl_AceitarDuplicidade,")
        bld.AppendLine("       TipoRecebimento.Fl_AceitarValorNegativo,")
        bld.AppendLine("       TipoRecebimento.Fl_AceitarValorPositivo,")
        bld.AppendLine("       TipoRecebimento.Fl_AvisarParaAnotaNumero,")
        bld.AppendLine("       TipoRecebimento.Fl_DigAgencia,")
        bld.AppendLine("       TipoRecebimento.Fl_DigBanco,")
        bld.AppendLine("       TipoRecebimento.Fl_DigCmc7,")
        bld.AppendLine("       TipoRecebimento.Fl_DigConta,")
        bld.AppendLine("       TipoRecebimento.Fl_DigNumero,")
        bld.AppendLine("       TipoRecebimento.Fl_DigOperacao,")
        bld.AppendLine("       TipoRecebimento.Fl_DisCobranca,")
        bld.AppendLine("       TipoRecebimento.Fl_DisParaSuprimento,")
        bld.AppendLine("       TipoRecebimento.Fl_eCartaFrete,")
        bld.AppendLine("       TipoRecebimento.Fl_eCheque,")
        bld.AppendLine("       TipoRecebimento.Fl_eChequeTroco,")
        bld.AppendLine("       TipoRecebimento.Fl_eChequeTrocoRetornado,")
        bld.AppendLine("       TipoRecebimento.Cd_ModoAutorizacaoRecebimento,")
        bld.AppendLine("       TipoRecebimento.Fl_eTransferenciaBanco,")
        bld.AppendLine("       TipoRecebimento.Fl_eValeTrocoCartaFrete,")
        bld.AppendLine("       TipoRecebimento.Fl_PermitidoTroco,")
        bld.AppendLine("       TipoRecebimento.Fl_PermitirTrocoNaVenda,")
        bld.AppendLine("       TipoRecebimento.Fl_SomarNoFaturamento,")
        bld.AppendLine("       TipoRecebimento.Ic_eGeradoDeTefOuTecban,")
        bld.AppendLine("       TipoRecebimento.Ic_EHaverEmitido,")
        bld.AppendLine("       TipoRecebimento.Ic_EHaverRecebido,")
        bld.AppendLine("       TipoRecebimento.Ic_EResgateFidelidade,")
        bld.AppendLine("       TipoRecebimento.Ic_ExigirRecebimentoMesmoValorCompra,")
        bld.AppendLine("       TipoRecebimento.Ic_PermitirSomenteUmCombustivelPorCupom,")
        bld.AppendLine("       TipoRecebimento.Ic_Sincronizado,")
        bld.AppendLine("       TipoRecebimento.Nm_Mensagem,")
        ' Nm_TipoRecebimento is returned with its stored case. Every other full-row select in this
        ' class upper-cases it.
        bld.AppendLine("       TipoRecebimento.Nm_TipoRecebimento,")
        bld.AppendLine("       TipoRecebimento.No_ChecksumPAF,")
        bld.AppendLine("       TipoRecebimento.No_SequenciaColunaRelatorioRecebimentos,")
        bld.AppendLine("       TipoRecebimento.No_TipoPagamento,")
        bld.AppendLine("       TipoRecebimento.No_TipoVencimento,")
        bld.AppendLine("       TipoRecebimento.Vl_AdmitidoDiferencaValorCompraERecebimento,")
        bld.AppendLine("       TipoRecebimento.No_FormaPagamentoNfe,")
        bld.AppendLine("       TipoRecebimento.No_TipoIntegracaoRecebimento,")
        ' The column set is exactly the one _consultarSQLInsert writes, with Cd_TipoRecebimento
        ' moved to second place. A row read here therefore holds every stored value the insert or
        ' update needs. Ic_AceitoPOS is last and has no trailing comma, so a column added after it
        ' needs the comma here.
        bld.AppendLine("       TipoRecebimento.Ic_AceitoPOS")
        bld.AppendLine("FROM   TipoRecebimento")
        ' The key filters follow directly after FROM, in the same WHERE and And pattern as
        ' _obterSQLSelect.
        Dim PossuiWhere As Boolean
        '----------------------------------------------------------------------------------------------
        If CdPessoaUsuaria <> 0 Then
            If PossuiWhere = False Then
                bld.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                bld.AppendLine("         And ")
            End If
            bld.AppendLine("TipoRecebimento.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        '----------------------------------------------------------------------------------------------
        If CdTipoRecebimento <> 0 Then
            If PossuiWhere = False Then
                bld.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                bld.AppendLine("         And ")
            End If
            bld.AppendLine("TipoRecebimento.Cd_TipoRecebimento=@CdTipoRecebimento")
        End If
        '----------------------------------------------------------------------------------------------
        Return bld.ToString
    End Function
    ''' <summary>
    ''' Returns only the row checksum. It uses the same FROM and joins as _consultarSQLSelect, so an
    ''' unchanged row gives the same No_CheckSum in both. Because of the INNER JOIN, a method whose
    ''' group row is missing yields no row. With both arguments zero, one checksum per joined row of
    ''' the whole table comes back.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, _
                                         ByRef CdTipoRecebimento As Integer) As String

        ' Only No_CheckSum is selected, which keeps the read small when a caller needs only to
        ' know whether a row or its joined rows have changed.
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        ' The * expands over every column in the FROM clause, so the value depends on the
        ' TipoRecebimento, BandeiraCartao and GrupoTipoRecebimento rows together, not on any
        ' select list. BINARY_CHECKSUM skips columns of noncomparable types such as text, ntext,
        ' image and xml, so a change confined to such a column leaves the value unchanged. Equal
        ' checksums do not prove equal rows, because different content can give the same number.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   TipoRecebimento")
        sql.AppendLine("       LEFT JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                               And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
        sql.AppendLine("       INNER JOIN GrupoTipoRecebimento On GrupoTipoRecebimento.Cd_GrupoTipoRecebimento = TipoRecebimento.Cd_GrupoTipoRecebimento")

        ' These are the same key filters as _obterSQLSelect. With both set, the result is the
        ' checksum for that key pair only.
        Dim PossuiWhere As Boolean
        '----------------------------------------------------------------------------------------------
        If CdPessoaUsuaria <> 0 Then
            If PossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("TipoRecebimento.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        '----------------------------------------------------------------------------------------------
        If CdTipoRecebimento <> 0 Then
            If PossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                PossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("TipoRecebimento.Cd_TipoRecebimento=@CdTipoRecebimento")
        End If

        Return sql.ToString

    End Function
    ''' <summary>
    ''' The column list and the VALUES list are positional and must stay in the same order with the
    ''' same count. Adding a column means adding it to both lists and binding the matching @
    ''' parameter. Cd_TipoRecebimento comes from the caller; nothing in this statement generates it.
    ''' No_CheckSum is not a stored column; it is computed in the selects.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        ' Every @ name in the VALUES list must be bound, even when its value is DBNull. An unbound
        ' name makes SQL Server reject the statement before any row is written.
        Dim bld As New System.Text.StringBuilder
        bld.AppendLine("INSERT INTO TipoRecebimento")
        bld.AppendLine("           (Cd_PessoaUsuaria")
        bld.AppendLine("           ,Cd_AdministradoraFidelidade")
        bld.AppendLine("           ,Cd_BandeiraCartao")
        bld.AppendLine("           ,Cd_GrupoTipoRecebimento")
        bld.AppendLine("           ,Cd_TipoRecebimento")
        bld.AppendLine("           ,Ds_CadastroECF")
        bld.AppendLine("           ,Fl_AceitarDataAtual")
        bld.AppendLine("           ,Fl_AceitarDataFutura")
        bld.AppendLine("           ,Fl_AceitarDataPassada")
        bld.AppendLine("           ,Fl_AceitarDuplicidade")
        bld.AppendLine("           ,Fl_AceitarValorNegativo")
        bld.AppendLine("           ,Fl_AceitarValorPositivo")
        bld.AppendLine("           ,Fl_AvisarParaAnotaNumero")
        bld.AppendLine("           ,Fl_DigAgencia")
        bld.AppendLine("           ,Fl_DigBanco")
        bld.AppendLine("           ,Fl_DigCmc7")
        bld.AppendLine("           ,Fl_DigConta")
        bld.AppendLine("           ,Fl_DigNumero")
        bld.AppendLine("           ,Fl_DigOperacao")
        bld.AppendLine("           ,Fl_DisCobranca")
        bld.AppendLine("           ,Fl_DisParaSuprimento")
        bld.AppendLine("           ,Fl_eCartaFrete")
        bld.AppendLine("           ,Fl_eCheque")
        bld.AppendLine("           ,Fl_eChequeTroco")
        bld.AppendLine("           ,Fl_eChequeTrocoRetornado")
        bld.AppendLine("           ,Cd_ModoAutorizacaoRecebimento")
        bld.AppendLine("           ,Fl_eTransferenciaBanco")
        bld.AppendLine("           ,Fl_eValeTrocoCartaFrete")
        bld.AppendLine("           ,Fl_PermitidoTroco")
        bld.AppendLine("           ,Fl_PermitirTrocoNaVenda")
        bld.AppendLine("           ,Fl_SomarNoFaturamento")
        bld.AppendLine("           ,Ic_eGeradoDeTefOuTecban")
        bld.AppendLine("           ,Ic_EHaverEmitido")
        bld.AppendLine("           ,Ic_EHaverRecebido")
        bld.AppendLine("           ,Ic_EResgateFidelidade")
        bld.AppendLine("           ,Ic_ExigirRecebimentoMesmoValorCompra")
        bld.AppendLine("           ,Ic_PermitirSomenteUmCombustivelPorCupom")
        bld.AppendLine("           ,Ic_Sincronizado")
        bld.AppendLine("           ,Nm_Mensagem")
        ' Nm_TipoRecebimento is written exactly as bound, with no upper-casing; the selects apply
        ' UPPER only when reading.
        bld.AppendLine("           ,Nm_TipoRecebimento")
        ' No_ChecksumPAF is stored from the bound parameter. It validates only if it equals the
        ' checksum _selectUpDateCheckSumDeRegistroPAFSQL computes from Cd_TipoRecebimento and
        ' Ds_CadastroECF.
        bld.AppendLine("           ,No_ChecksumPAF")
        bld.AppendLine("           ,No_SequenciaColunaRelatorioRecebimentos")
        bld.AppendLine("           ,No_TipoPagamento")
        bld.AppendLine("           ,No_TipoVencimento")
        bld.AppendLine("           ,Vl_AdmitidoDiferencaValorCompraERecebimento")
        bld.AppendLine("           ,No_FormaPagamentoNfe")
        bld.AppendLine("           ,No_TipoIntegracaoRecebimento")
        ' The closing parenthesis of the column list sits on this last column, and the VALUES list
        ' closes on @Ic_AceitoPOS in the same way. A new last column must take over both
        ' parentheses.
        bld.AppendLine("           ,Ic_AceitoPOS)")


        bld.AppendLine("VALUES")
        ' Parameter names here keep the column's underscore, and the update uses the same names.
        ' One set of bindings can therefore serve both the insert and the update of a method.
        bld.AppendLine("           (@Cd_PessoaUsuaria")
        bld.AppendLine("           ,@Cd_AdministradoraFidelidade")
        bld.AppendLine("           ,@Cd_BandeiraCartao")
        bld.AppendLine("           ,@Cd_GrupoTipoRecebimento")
        bld.AppendLine("           ,@Cd_TipoRecebimento")
        bld.AppendLine("           ,@Ds_CadastroECF")
        bld.AppendLine("           ,@Fl_AceitarDataAtual")
        bld.AppendLine("           ,@Fl_AceitarDataFutura")
        bld.AppendLine("           ,@Fl_AceitarDataPassada")
        bld.AppendLine("           ,@Fl_AceitarDuplicidade")
        bld.AppendLine("           ,@Fl_AceitarValorNegativo")
        bld.AppendLine("           ,@Fl_AceitarValorPositivo")
        bld.AppendLine("           ,@Fl_AvisarParaAnotaNumero")
        bld.AppendLine("           ,@Fl_DigAgencia")
        bld.AppendLine("           ,@Fl_DigBanco")
        bld.AppendLine("           ,@Fl_DigCmc7")
        bld.AppendLine("           ,@Fl_DigConta")
        bld.AppendLine("           ,@Fl_DigNumero")
        bld.AppendLine("           ,@Fl_DigOperacao")
        bld.AppendLine("           ,@Fl_DisCobranca")
        bld.AppendLine("           ,@Fl_DisParaSuprimento")
        bld.AppendLine("           ,@Fl_eCartaFrete")
        bld.AppendLine("           ,@Fl_eCheque")
        bld.AppendLine("           ,@Fl_eChequeTroco")
        bld.AppendLine("           ,@Fl_eChequeTrocoRetornado")
        bld.AppendLine("           ,@Cd_ModoAutorizacaoRecebimento")
        bld.AppendLine("           ,@Fl_eTransferenciaBanco")
        bld.AppendLine("           ,@Fl_eValeTrocoCartaFrete")
        bld.AppendLine("           ,@Fl_PermitidoTroco")
        bld.AppendLine("           ,@Fl_PermitirTrocoNaVenda")
        bld.AppendLine("           ,@Fl_SomarNoFaturamento")
        bld.AppendLine("           ,@Ic_eGeradoDeTefOuTecban")
        bld.AppendLine("           ,@Ic_EHaverEmitido")
        bld.AppendLine("           ,@Ic_EHaverRecebido")
        bld.AppendLine("           ,@Ic_EResgateFidelidade")
        bld.AppendLine("           ,@Ic_ExigirRecebimentoMesmoValorCompra")
        bld.AppendLine("           ,@Ic_PermitirSomenteUmCombustivelPorCupom")
        bld.AppendLine("           ,@Ic_Sincronizado")
        bld.AppendLine("           ,@Nm_Mensagem")
        bld.AppendLine("           ,@Nm_TipoRecebimento")
        ' A row inserted with any No_ChecksumPAF other than the computed one stays invalid for
        ' _selectValidarCheckSumDeRegistroPAFSQL until _selectUpDateCheckSumDeRegistroPAFSQL runs
        ' for its key pair. That update reads the stored row, so it can only run after this
        ' insert.
        bld.AppendLine("           ,@No_ChecksumPAF")
        bld.AppendLine("           ,@No_SequenciaColunaRelatorioRecebimentos")
        bld.AppendLine("           ,@No_TipoPagamento")
        bld.AppendLine("           ,@No_TipoVencimento")
        bld.AppendLine("           ,@Vl_AdmitidoDiferencaValorCompraERecebimento")
        bld.AppendLine("           ,@No_FormaPagamentoNfe")
        bld.AppendLine("           ,@No_TipoIntegracaoRecebimento")
        bld.AppendLine("           ,@Ic_AceitoPOS)")

        Return bld.ToString

    End Function

    ''' <summary>
    ''' Overwrites every column except the key pair Cd_PessoaUsuaria and Cd_TipoRecebimento, which
    ''' only locate the row. The key cannot be changed through this statement. Every parameter must
    ''' be bound, since each listed column is set even when its value is DBNull.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        ' The SET list covers the same columns as the insert, in the same order, minus the two key
        ' columns. Unlike the insert, the order here is not positional, because each column names
        ' its own parameter.
        Dim bld As New System.Text.StringBuilder

        bld.AppendLine("Update TipoRecebimento")
        bld.AppendLine("SET    Cd_AdministradoraFidelidade = @Cd_AdministradoraFidelidade")
        bld.AppendLine("      ,Cd_BandeiraCartao = @Cd_BandeiraCartao")
        bld.AppendLine("      ,Cd_GrupoTipoRecebimento = @Cd_GrupoTipoRecebimento")
        ' Ds_CadastroECF feeds the PAF register checksum. After changing it, the stored
        ' No_ChecksumPAF must be recomputed, or _selectValidarCheckSumDeRegistroPAFSQL stops
        ' returning 0 for this row.
        bld.AppendLine("      ,Ds_CadastroECF = @Ds_CadastroECF")
        bld.AppendLine("      ,Fl_AceitarDataAtual = @Fl_AceitarDataAtual")
        bld.AppendLine("      ,Fl_AceitarDataFutura = @Fl_AceitarDataFutura")
        bld.AppendLine("      ,Fl_AceitarDataPassada = @Fl_AceitarDataPassada")
        bld.AppendLine("      ,Fl_AceitarDuplicidade = @Fl_AceitarDuplicidade")
        bld.AppendLine("      ,Fl_AceitarValorNegativo = @Fl_AceitarValorNegativo")
        bld.AppendLine("      ,Fl_AceitarValorPositivo = @Fl_AceitarValorPositivo")
        bld.AppendLine("      ,Fl_AvisarParaAnotaNumero = @Fl_AvisarParaAnotaNumero")
        bld.AppendLine("      ,Fl_DigAgencia = @Fl_DigAgencia")
        bld.AppendLine("      ,Fl_DigBanco = @Fl_DigBanco")
        bld.AppendLine("      ,Fl_DigCmc7 = @Fl_DigCmc7")
        bld.AppendLine("      ,Fl_DigConta = @Fl_DigConta")
        bld.AppendLine("      ,Fl_DigNumero = @Fl_DigNumero")
        bld.AppendLine("      ,Fl_DigOperacao = @Fl_DigOperacao")
        bld.AppendLine("      ,Fl_DisCobranca = @Fl_DisCobranca")
        bld.AppendLine("      ,Fl_DisParaSuprimento = @Fl_DisParaSuprimento")
        bld.AppendLine("      ,Fl_eCartaFrete = @Fl_eCartaFrete")
        bld.AppendLine("      ,Fl_eCheque = @Fl_eCheque")
        bld.AppendLine("      ,Fl_eChequeTroco = @Fl_eChequeTroco")
        bld.AppendLine("      ,Fl_eChequeTrocoRetornado = @Fl_eChequeTrocoRetornado")
        bld.AppendLine("      ,Cd_ModoAutorizacaoRecebimento = @Cd_ModoAutorizacaoRecebimento")
        bld.AppendLine("      ,Fl_eTransferenciaBanco = @Fl_eTransferenciaBanco")
        bld.AppendLine("      ,Fl_eValeTrocoCartaFrete = @Fl_eValeTrocoCartaFrete")
        bld.AppendLine("      ,Fl_PermitidoTroco = @Fl_PermitidoTroco")
        bld.AppendLine("      ,Fl_PermitirTrocoNaVenda = @Fl_PermitirTrocoNaVenda")
        bld.AppendLine("      ,Fl_SomarNoFaturamento = @Fl_SomarNoFaturamento")
        bld.AppendLine("      ,Ic_eGeradoDeTefOuTecban = @Ic_eGeradoDeTefOuTecban")
        bld.AppendLine("      ,Ic_EHaverEmitido = @Ic_EHaverEmitido")
        bld.AppendLine("      ,Ic_EHaverRecebido = @Ic_EHaverRecebido")
        bld.AppendLine("      ,Ic_EResgateFidelidade = @Ic_EResgateFidelidade")
        bld.AppendLine("      ,Ic_ExigirRecebimentoMesmoValorCompra = @Ic_ExigirRecebimentoMesmoValorCompra")
        bld.AppendLine("      ,Ic_PermitirSomenteUmCombustivelPorCupom = @Ic_PermitirSomenteUmCombustivelPorCupom")
        bld.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        bld.AppendLine("      ,Nm_Mensagem = @Nm_Mensagem")
        bld.AppendLine("      ,Nm_TipoRecebimento = @Nm_TipoRecebimento")
        bld.AppendLine("      ,No_ChecksumPAF = @No_ChecksumPAF")
        bld.AppendLine("      ,No_SequenciaColunaRelatorioRecebimentos = @No_SequenciaColunaRelatorioRecebimentos")
        bld.AppendLine("      ,No_TipoPagamento = @No_TipoPagamento")
        bld.AppendLine("      ,No_TipoVencimento = @No_TipoVencimento")
        bld.AppendLine("      ,Vl_AdmitidoDiferencaValorCompraERecebimento = @Vl_AdmitidoDiferencaValorCompraERecebimento")
        bld.AppendLine("      ,No_FormaPagamentoNfe =@No_FormaPagamentoNfe")
        bld.AppendLine("      ,No_TipoIntegracaoRecebimento =@No_TipoIntegracaoRecebimento")
        ' Ic_AceitoPOS is the last SET item, so it has no trailing comma; a column added after it
        ' needs one here.
        bld.AppendLine("      ,Ic_AceitoPOS =@Ic_AceitoPOS")
        ' When no row has this key pair, zero rows are affected and no error is raised; only the
        ' affected-row count shows it.
        bld.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        ' Cd_PessoaUsuaria and Cd_TipoRecebimento are bound under the same names as in the insert.
        ' Here they must hold the row's current key, since they only locate the row.
        bld.AppendLine("       And Cd_TipoRecebimento = @Cd_TipoRecebimento")

        Return bld.ToString

    End Function

    ''' <summary>
    ''' Removes one method by its key pair. The count stored in CheckSumTabela no longer matches the
    ''' table until _selectUpDateCheckSumDeTabelaPAFSQL runs again.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim bld As New System.Text.StringBuilder

        bld.AppendLine("DELETE ")
        bld.AppendLine("FROM   TipoRecebimento")
        bld.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        ' Only the row with this key pair is removed. Rows in TipoRecebimentoAceitoEmTipoVenda or
        ' Recebimento that point at the same pair are not touched by this text, and whether the
        ' delete succeeds while they exist depends on the database's constraints.
        bld.AppendLine("       And Cd_TipoRecebimento = @Cd_TipoRecebimento")

        Return bld.ToString

    End Function

    ''' <summary>
    ''' Stores the PAF register checksum of one row from a fixed literal, Cd_TipoRecebimento and
    ''' Ds_CadastroECF only. Edits to other columns leave the stored value valid. An edit to
    ''' Ds_CadastroECF without running this statement makes validation fail.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        ' The server computes the checksum from the stored row, so only @Cd_PessoaUsuaria and
        ' @Cd_TipoRecebimento need binding. The statement must run after the insert or update that
        ' stores Ds_CadastroECF, because it reads the value already in the row.
        Dim bld As New System.Text.StringBuilder

        bld.AppendLine("Update TipoRecebimento")
        ' The literal, the two columns and their order must match
        ' _selectValidarCheckSumDeRegistroPAFSQL exactly. BINARY_CHECKSUM depends on both the
        ' order and the values of its arguments, so changing any of them here alone makes every
        ' stored row fail validation.
        bld.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_TipoRecebimento,Ds_CadastroECF)")
        ' When the key pair matches no row, nothing is updated and no error is raised.
        bld.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        bld.AppendLine("       And Cd_TipoRecebimento = @Cd_TipoRecebimento")

        Return bld.ToString
    End Function
    ''' <summary>
    ''' The table check value is the row count over every PessoaUsuaria, not a hash of the content.
    ''' It changes when rows are added or removed, but not when a row is edited in place. If
    ''' CheckSumTabela has no 'TipoRecebimento' row, this update changes nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        ' No parameters are used. The statement updates every CheckSumTabela row whose Nm_Tabela
        ' is 'TipoRecebimento'.
        Dim bld As New System.Text.StringBuilder

        ' An insert changes the count just as a delete does, so both need this statement
        ' afterwards for the table validation to return 0.
        bld.AppendLine("UPDATE CheckSumTabela")
        ' Count returns 0 for an empty table, so the stored value is the plain row count, for
        ' example 12 for twelve rows.
        bld.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM TipoRecebimento)")
        ' Nm_Tabela must match the text _selectValidarCheckSumDeTabelaPAFSQL reads, or the two
        ' work on different rows.
        bld.AppendLine("WHERE  Nm_Tabela = 'TipoRecebimento'")

        Return bld.ToString

    End Function
    ''' <summary>
    ''' Returns the live row count minus the stored one, so 0 means consistent. Example: 12 rows
    ''' with 10 stored gives 2, two rows more than recorded; 9 rows with 10 stored gives -1. A
    ''' missing CheckSumTabela row counts as 0 stored, so the result then equals the row count.
    ''' Count without GROUP BY always produces exactly one row, even on an empty table.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        ' No parameter is used, and the result is always one row with one column,
        ' Qt_DiferencaCheckSum.
        Dim bld As New System.Text.StringBuilder

        ' Count(*) is never negative, so ABS on it changes nothing. ABS on the stored value makes
        ' a stored negative count compare as positive: 12 rows with -12 stored gives 12 - 12 = 0,
        ' which reads as consistent. The scalar subquery expects at most one CheckSumTabela row
        ' named 'TipoRecebimento'; two such rows make SQL Server raise an error.
        bld.AppendLine("SELECT ABS(IsNull(Count(*),0)) - ABS(IsNull((SELECT CheckSumTabela.No_CheckSum")
        bld.AppendLine("                                             FROM CheckSumTabela")
        bld.AppendLine("                                             WHERE  Nm_Tabela = 'TipoRecebimento'),0)) As Qt_DiferencaCheckSum")
        ' FROM TipoRecebimento with no WHERE counts the rows of every PessoaUsuaria. That matches
        ' how the stored count is produced.
        bld.AppendLine("FROM TipoRecebimento")

        Return bld.ToString
    End Function
    ''' <summary>
    ''' Returns 0 when the stored No_ChecksumPAF agrees with a fresh checksum of the row, and any
    ''' other number when it does not. Both sides pass through ABS, so a stored value with the
    ''' opposite sign also yields 0. A NULL stored value counts as 0 and fails unless the fresh
    ''' checksum is itself 0. When the key matches no row, the result set is empty rather than a
    ''' number.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        ' Only the key pair needs binding, using the underscore names @Cd_PessoaUsuaria and
        ' @Cd_TipoRecebimento shared with the insert, the update and the checksum update.
        Dim bld As New System.Text.StringBuilder

        ' Must use the same literal and argument order as _selectUpDateCheckSumDeRegistroPAFSQL,
        ' or no row will ever validate.
        bld.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - ABS(BINARY_CHECKSUM('na67ca',Cd_TipoRecebimento,Ds_CadastroECF))")
        ' The computed column has no alias, so it must be read by position rather than by name. A
        ' scalar read gets it directly.
        bld.AppendLine("FROM  TipoRecebimento")
        ' Example: stored 1000 with a fresh -1000 gives 1000 - 1000 = 0, a pass. Stored NULL with
        ' a fresh 250 gives 0 - 250 = -250, a failure.
        bld.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        bld.AppendLine("       And Cd_TipoRecebimento = @Cd_TipoRecebimento")

        Return bld.ToString
    End Function

    ''' <summary>
    ''' Returns one count per payment category, with the same column names and order in both
    ''' branches. With EmissaoDFe and a positive CdTipoVenda, the counts cover only methods linked
    ''' to that sale type through TipoRecebimentoAceitoEmTipoVenda. With Ecf, the counts come from
    ''' the PessoaUsuaria's methods with Fl_DisCobranca = 1, and CdTipoVenda is ignored. Any other
    ''' combination throws.
    ''' </summary>
    Friend Shared Function _verificarQtTipoDeRecebimentoSQL(ByRef CdPessoaUsuaria As Integer, _
                                                            ByVal CdTipoVenda As Integer, _
                                                            ByVal NoOrigemRecebimento As Comum.Enumerador.OrigemRecebimento) As String
        ' The text depends on the origin and on whether CdTipoVenda is positive. CdTipoVenda's
        ' value never enters the SQL; it is bound as @CdTipoVenda.
        Dim bld As New System.Text.StringBuilder

        ' EmissaoDFe with a CdTipoVenda of 0 or less does not fall through to the Ecf branch; it
        ' reaches the Throw.
        If CdTipoVenda > 0 AndAlso NoOrigemRecebimento = Comum.Enumerador.OrigemRecebimento.EmissaoDFe Then

            ' Every subquery is correlated to the outer TipoVenda row. The result is one row when
            ' the sale type exists for the PessoaUsuaria, and no row at all when it does not. An
            ' empty result therefore means the sale type was not found, not that every count is
            ' zero.
            bld.AppendLine("SELECT (SELECT Count(TipoRecebimento.Cd_TipoRecebimento)")
            ' Each subquery starts from the link table. The INNER JOIN drops any link whose method
            ' row is missing, so a dangling link is never counted.
            bld.AppendLine("        FROM   TipoRecebimentoAceitoEmTipoVenda")
            bld.AppendLine("	           INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria")
            bld.AppendLine("	                                     AND TipoRecebimento.Cd_TipoRecebimento = TipoRecebimentoAceitoEmTipoVenda.Cd_TipoRecebimento")
            ' These two conditions tie the subquery to the outer TipoVenda row. Without them, each
            ' subquery would count the links of every sale type of every PessoaUsuaria.
            bld.AppendLine("        WHERE  TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria = TipoVenda.Cd_PessoaUsuaria")
            bld.AppendLine("	           And TipoRecebimentoAceitoEmTipoVenda.Cd_TipoVenda = TipoVenda.Cd_TipoVenda")
            ' The method with code 5 is counted as QtRecebimentoDinheiro, and every other column
            ' excludes it. The number is appended after AppendLine's line break, so it starts the
            ' next line of the text. SQL reads the break as whitespace, and whatever follows the
            ' number must begin with a space or a separator.
            bld.AppendLine("			   And TipoRecebimento.Cd_TipoRecebimento = ").Append(5).Append(") As QtRecebimentoDinheiro,")

            ' Example of how one method moves between columns: code 7 with every flag 0 or NULL
            ' and mode NULL counts here. Giving it mode 5 moves it to QtRecebimentoSITEF; setting
            ' Fl_eCheque instead moves it to QtRecebimentoCheque.
            bld.AppendLine("       (SELECT Count(TipoRecebimento.Cd_TipoRecebimento)")
            bld.AppendLine("        FROM   TipoRecebimentoAceitoEmTipoVenda")
            bld.AppendLine("	           INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria")
            bld.AppendLine("	                                     AND TipoRecebimento.Cd_TipoRecebimento = TipoRecebimentoAceitoEmTipoVenda.Cd_TipoRecebimento")
            bld.AppendLine("        WHERE  TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria = TipoVenda.Cd_PessoaUsuaria")
            bld.AppendLine("	           And TipoRecebimentoAceitoEmTipoVenda.Cd_TipoVenda = TipoVenda.Cd_TipoVenda")
            ' Outros means not code 5, none of the listed flags set, and no authorization mode.
            ' IsNull treats NULL flags as 0, so a method whose flags were never filled in is
            ' counted here.
            bld.AppendLine("			   And TipoRecebimento.Cd_TipoRecebimento <> ").Append(5)
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eCartaFrete,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eCheque,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eChequeTroco,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eChequeTrocoRetornado,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Cd_ModoAutorizacaoRecebimento,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eValeTrocoCartaFrete,0) = 0")
            ' Ic_EHaverEmitido and Ic_EHaverRecebido are not qualified with a table name. They
            ' resolve to TipoRecebimento only while TipoRecebimentoAceitoEmTipoVenda has no column
            ' of either name, and the same holds in every subquery and list below that uses them.
            bld.AppendLine("	           And IsNull(Ic_EHaverEmitido,0) = 0")
            bld.AppendLine("	           And IsNull(Ic_EHaverRecebido,0) = 0) As QtRecebimentoOutros,")

            ' The SITEF subquery keeps every exclusion of QtRecebimentoOutros and replaces the
            ' mode test with mode 5. Fl_eTransferenciaBanco and the other unlisted flags are not
            ' tested, so they never move a method out of this column.
            bld.AppendLine("       (SELECT Count(TipoRecebimento.Cd_TipoRecebimento)")
            bld.AppendLine("        FROM   TipoRecebimentoAceitoEmTipoVenda")
            bld.AppendLine("	           INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria")
            bld.AppendLine("	                                     AND TipoRecebimento.Cd_TipoRecebimento = TipoRecebimentoAceitoEmTipoVenda.Cd_TipoRecebimento")
            bld.AppendLine("        WHERE  TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria = TipoVenda.Cd_PessoaUsuaria")
            bld.AppendLine("	           And TipoRecebimentoAceitoEmTipoVenda.Cd_TipoVenda = TipoVenda.Cd_TipoVenda")
            bld.AppendLine("			   And TipoRecebimento.Cd_TipoRecebimento <> ").Append(5)
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eCartaFrete,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eCheque,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eChequeTroco,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eChequeTrocoRetornado,0) = 0")
            ' The mode-based columns differ from QtRecebimentoOutros only in the required
            ' Cd_ModoAutorizacaoRecebimento. The values are 5 for QtRecebimentoSITEF, 6 for
            ' SitefCombustivel, 8 for Cashbackbeblue, 9 for SAGE, 10 for SitefCarteiraDigital and
            ' 11 for PostoAki. A method with any other nonzero mode appears in none of the
            ' mode-based columns. IsNull makes a NULL mode count as 0, which places such a method
            ' in QtRecebimentoOutros instead.
            bld.AppendLine("	           And IsNull(TipoRecebimento.Cd_ModoAutorizacaoRecebimento,0) =").Append(5)
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eValeTrocoCartaFrete,0) = 0")
            bld.AppendLine("	           And IsNull(Ic_EHaverEmitido,0) = 0")
            bld.AppendLine("	           And IsNull(Ic_EHaverRecebido,0) = 0) As QtRecebimentoSITEF,")


            ' This is identical to the SITEF subquery except for mode 6. A mode-6 method with
            ' Fl_eCheque set is counted in QtRecebimentoCheque and not here, because this column
            ' requires every cheque flag to be 0.
            bld.AppendLine("       (SELECT Count(TipoRecebimento.Cd_TipoRecebimento)")
            bld.AppendLine("        FROM   TipoRecebimentoAceitoEmTipoVenda")
            bld.AppendLine("	           INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria")
            bld.AppendLine("	                                     AND TipoRecebimento.Cd_TipoRecebimento = TipoRecebimentoAceitoEmTipoVenda.Cd_TipoRecebimento")
            bld.AppendLine("        WHERE  TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria = TipoVenda.Cd_PessoaUsuaria")
            bld.AppendLine("	           And TipoRecebimentoAceitoEmTipoVenda.Cd_TipoVenda = TipoVenda.Cd_TipoVenda")
            bld.AppendLine("			   And TipoRecebimento.Cd_TipoRecebimento <> ").Append(5)
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eCartaFrete,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eCheque,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eChequeTroco,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eChequeTrocoRetornado,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Cd_ModoAutorizacaoRecebimento,0) =").Append(6)
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eValeTrocoCartaFrete,0) = 0")
            bld.AppendLine("	           And IsNull(Ic_EHaverEmitido,0) = 0")
            bld.AppendLine("	           And IsNull(Ic_EHaverRecebido,0) = 0) As QtRecebimentoSitefCombustivel,")

            ' Mode 8, with the same exclusions. A mode-8 method whose code is not 5 and which has
            ' Fl_eValeTrocoCartaFrete set appears in no column of this row, since the carta frete
            ' count tests only Fl_eCartaFrete.
            bld.AppendLine("       (SELECT Count(TipoRecebimento.Cd_TipoRecebimento)")
            bld.AppendLine("        FROM   TipoRecebimentoAceitoEmTipoVenda")
            bld.AppendLine("	           INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria")
            bld.AppendLine("	                                     AND TipoRecebimento.Cd_TipoRecebimento = TipoRecebimentoAceitoEmTipoVenda.Cd_TipoRecebimento")
            bld.AppendLine("        WHERE  TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria = TipoVenda.Cd_PessoaUsuaria")
            bld.AppendLine("	           And TipoRecebimentoAceitoEmTipoVenda.Cd_TipoVenda = TipoVenda.Cd_TipoVenda")
            bld.AppendLine("			   And TipoRecebimento.Cd_TipoRecebimento <> ").Append(5)
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eCartaFrete,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eCheque,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eChequeTroco,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eChequeTrocoRetornado,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Cd_ModoAutorizacaoRecebimento,0) =").Append(8)
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eValeTrocoCartaFrete,0) = 0")
            bld.AppendLine("	           And IsNull(Ic_EHaverEmitido,0) = 0")
            bld.AppendLine("	           And IsNull(Ic_EHaverRecebido,0) = 0) As QtRecebimentoCashbackbeblue,")

            ' The cheque count ignores the mode, so a cheque method with mode 5 is counted here
            ' rather than in QtRecebimentoSITEF.
            bld.AppendLine("       (SELECT Count(TipoRecebimento.Cd_TipoRecebimento)")
            bld.AppendLine("        FROM   TipoRecebimentoAceitoEmTipoVenda")
            bld.AppendLine("	           INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria")
            bld.AppendLine("	                                     AND TipoRecebimento.Cd_TipoRecebimento = TipoRecebimentoAceitoEmTipoVenda.Cd_TipoRecebimento")
            bld.AppendLine("        WHERE  TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria = TipoVenda.Cd_PessoaUsuaria")
            ' The tab and spaces at the end of this string are whitespace only and do not affect
            ' the query.
            bld.AppendLine("	           And TipoRecebimentoAceitoEmTipoVenda.Cd_TipoVenda = TipoVenda.Cd_TipoVenda	   ")
            bld.AppendLine("			   And TipoRecebimento.Cd_TipoRecebimento <> ").Append(5)
            ' Cheque counts a method flagged Fl_eCheque or Fl_eChequeTrocoRetornado, whatever its
            ' mode; Fl_eChequeTroco alone does not count. The other flags are not tested, so one
            ' method can be counted here and also in QtRecebimentoCartaFrete or
            ' QtRecebimentoHaver. The parentheses keep the Or from escaping the earlier
            ' conditions.
            bld.AppendLine("	           And (IsNull(TipoRecebimento.Fl_eCheque,0) <> 0")
            bld.AppendLine("	               Or IsNull(TipoRecebimento.Fl_eChequeTrocoRetornado,0) <> 0)) As QtRecebimentoCheque,")

            ' The carta frete count ignores the mode and the cheque flags. A method with
            ' Fl_eCartaFrete and mode 5 adds one here and nothing to QtRecebimentoSITEF.
            bld.AppendLine("       (SELECT Count(TipoRecebimento.Cd_TipoRecebimento)")
            bld.AppendLine("        FROM   TipoRecebimentoAceitoEmTipoVenda")
            bld.AppendLine("	           INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria")
            bld.AppendLine("	                                     AND TipoRecebimento.Cd_TipoRecebimento = TipoRecebimentoAceitoEmTipoVenda.Cd_TipoRecebimento")
            bld.AppendLine("        WHERE  TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria = TipoVenda.Cd_PessoaUsuaria")
            bld.AppendLine("	           And TipoRecebimentoAceitoEmTipoVenda.Cd_TipoVenda = TipoVenda.Cd_TipoVenda	   ")
            bld.AppendLine("			   And TipoRecebimento.Cd_TipoRecebimento <> ").Append(5)
            ' Only Fl_eCartaFrete counts here; a method flagged only Fl_eValeTrocoCartaFrete
            ' appears in no column of this row.
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eCartaFrete,0) <> 0) As QtRecebimentoCartaFrete,")

            ' The haver count ignores the mode and every other flag. Example: a method with code
            ' 9, Ic_EHaverRecebido 1 and Fl_eCartaFrete 1 adds one to QtRecebimentoHaver and one
            ' to QtRecebimentoCartaFrete. The columns of a row therefore need not add up to the
            ' number of linked methods.
            bld.AppendLine("       (SELECT Count(TipoRecebimento.Cd_TipoRecebimento)")
            bld.AppendLine("        FROM   TipoRecebimentoAceitoEmTipoVenda")
            bld.AppendLine("	           INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria")
            bld.AppendLine("	                                     AND TipoRecebimento.Cd_TipoRecebimento = TipoRecebimentoAceitoEmTipoVenda.Cd_TipoRecebimento")
            bld.AppendLine("        WHERE  TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria = TipoVenda.Cd_PessoaUsuaria")
            bld.AppendLine("	           And TipoRecebimentoAceitoEmTipoVenda.Cd_TipoVenda = TipoVenda.Cd_TipoVenda	   ")
            ' Unlike the lines around it, this condition has no leading tabs; the indentation is
            ' whitespace only.
            bld.AppendLine("	           And TipoRecebimento.Cd_TipoRecebimento <> ").Append(5)
            ' Only Ic_EHaverRecebido counts here. A method flagged Ic_EHaverEmitido without any
            ' cheque or carta frete flag appears in no column.
            bld.AppendLine("	           And IsNull(Ic_EHaverRecebido,0) <> 0) As QtRecebimentoHaver,")

            ' Mode 9, with the same exclusions as the other mode-based columns.
            bld.AppendLine("       (SELECT Count(TipoRecebimento.Cd_TipoRecebimento)")
            bld.AppendLine("        FROM   TipoRecebimentoAceitoEmTipoVenda")
            bld.AppendLine("	           INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria")
            bld.AppendLine("	                                     AND TipoRecebimento.Cd_TipoRecebimento = TipoRecebimentoAceitoEmTipoVenda.Cd_TipoRecebimento")
            bld.AppendLine("        WHERE  TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria = TipoVenda.Cd_PessoaUsuaria")
            bld.AppendLine("	           And TipoRecebimentoAceitoEmTipoVenda.Cd_TipoVenda = TipoVenda.Cd_TipoVenda")
            bld.AppendLine("			   And TipoRecebimento.Cd_TipoRecebimento <> ").Append(5)
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eCartaFrete,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eCheque,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eChequeTroco,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eChequeTrocoRetornado,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Cd_ModoAutorizacaoRecebimento,0) =").Append(9)
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eValeTrocoCartaFrete,0) = 0")
            bld.AppendLine("	           And IsNull(Ic_EHaverEmitido,0) = 0")
            bld.AppendLine("	           And IsNull(Ic_EHaverRecebido,0) = 0) As QtRecebimentoSAGE,")

            ' Mode 10, with the same exclusions as the other mode-based columns.
            bld.AppendLine("       (SELECT Count(TipoRecebimento.Cd_TipoRecebimento)")
            bld.AppendLine("        FROM   TipoRecebimentoAceitoEmTipoVenda")
            bld.AppendLine("	           INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria")
            bld.AppendLine("	                                     AND TipoRecebimento.Cd_TipoRecebimento = TipoRecebimentoAceitoEmTipoVenda.Cd_TipoRecebimento")
            bld.AppendLine("        WHERE  TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria = TipoVenda.Cd_PessoaUsuaria")
            bld.AppendLine("	           And TipoRecebimentoAceitoEmTipoVenda.Cd_TipoVenda = TipoVenda.Cd_TipoVenda")
            bld.AppendLine("			   And TipoRecebimento.Cd_TipoRecebimento <> ").Append(5)
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eCartaFrete,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eCheque,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eChequeTroco,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eChequeTrocoRetornado,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Cd_ModoAutorizacaoRecebimento,0) =").Append(10)
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eValeTrocoCartaFrete,0) = 0")
            bld.AppendLine("	           And IsNull(Ic_EHaverEmitido,0) = 0")
            bld.AppendLine("	           And IsNull(Ic_EHaverRecebido,0) = 0) As QtRecebimentoSitefCarteiraDigital,")

            ' Mode 11 is the last column, so its alias line ends without a comma and FROM follows
            ' directly.
            bld.AppendLine("       (SELECT Count(TipoRecebimento.Cd_TipoRecebimento)")
            bld.AppendLine("        FROM   TipoRecebimentoAceitoEmTipoVenda")
            bld.AppendLine("	           INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria")
            bld.AppendLine("	                                     AND TipoRecebimento.Cd_TipoRecebimento = TipoRecebimentoAceitoEmTipoVenda.Cd_TipoRecebimento")
            bld.AppendLine("        WHERE  TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria = TipoVenda.Cd_PessoaUsuaria")
            bld.AppendLine("	           And TipoRecebimentoAceitoEmTipoVenda.Cd_TipoVenda = TipoVenda.Cd_TipoVenda")
            bld.AppendLine("			   And TipoRecebimento.Cd_TipoRecebimento <> ").Append(5)
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eCartaFrete,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eCheque,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eChequeTroco,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eChequeTrocoRetornado,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Cd_ModoAutorizacaoRecebimento,0) =").Append(11)
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eValeTrocoCartaFrete,0) = 0")
            bld.AppendLine("	           And IsNull(Ic_EHaverEmitido,0) = 0")
            bld.AppendLine("	           And IsNull(Ic_EHaverRecebido,0) = 0) As QtRecebimentoPostoAki")


            ' The outer query supplies the TipoVenda row that every subquery correlates with. Both
            ' @CdPessoaUsuaria and @CdTipoVenda must be bound.
            bld.AppendLine("FROM   TipoVenda")
            ' In this branch @CdPessoaUsuaria appears only here. The subqueries reach the
            ' PessoaUsuaria through TipoVenda.Cd_PessoaUsuaria in their correlation.
            bld.AppendLine("WHERE  TipoVenda.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            ' If the bound CdTipoVenda does not exist for the PessoaUsuaria, the outer query finds
            ' no TipoVenda row and no subquery is evaluated.
            bld.AppendLine("       And TipoVenda.Cd_TipoVenda = @CdTipoVenda")
        ElseIf NoOrigemRecebimento = Comum.Enumerador.OrigemRecebimento.Ecf Then


            ' In this branch, counts come from TipoRecebimento itself and require Fl_DisCobranca
            ' to be exactly 1. A NULL or any other value leaves a method out of every column.
            bld.AppendLine("SELECT (SELECT Count(TipoRecebimento.Cd_TipoRecebimento)")
            ' There is no link table here. The counts come straight from TipoRecebimento, so a
            ' method counts whether or not it is linked to any sale type.
            bld.AppendLine("        FROM   TipoRecebimento")
            ' Each subquery names @CdPessoaUsuaria again, and so does the outer WHERE. With
            ' SqlClient, one bound parameter serves every reference to the same name.
            bld.AppendLine("        WHERE  TipoRecebimento.Cd_PessoaUsuaria= @CdPessoaUsuaria")
            bld.AppendLine("               And TipoRecebimento.Fl_DisCobranca = 1")
            ' Append rather than AppendLine keeps the alias on the same line as the number. The
            ' AppendLine("") that follows supplies the line break before the next subquery.
            bld.Append("			   And TipoRecebimento.Cd_TipoRecebimento = ").Append(5).Append(") As QtRecebimentoDinheiro,")
            bld.AppendLine("")
            bld.AppendLine("       (SELECT Count(TipoRecebimento.Cd_TipoRecebimento)")
            bld.AppendLine("        FROM   TipoRecebimento")
            bld.AppendLine("        WHERE  TipoRecebimento.Cd_PessoaUsuaria= @CdPessoaUsuaria")
            bld.AppendLine("               And TipoRecebimento.Fl_DisCobranca = 1")
            ' Outros uses the same exclusions as in the DFe branch, narrowed to methods with
            ' Fl_DisCobranca = 1.
            bld.Append("			   And TipoRecebimento.Cd_TipoRecebimento <> ").Append(5)
            bld.AppendLine("")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eCartaFrete,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eCheque,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eChequeTroco,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eChequeTrocoRetornado,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Cd_ModoAutorizacaoRecebimento,0) = 0")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eValeTrocoCartaFrete,0) = 0")
            bld.AppendLine("	           And IsNull(Ic_EHaverEmitido,0) = 0")
            bld.AppendLine("	           And IsNull(Ic_EHaverRecebido,0) = 0) As QtRecebimentoOutros,")
            bld.AppendLine("       (SELECT Count(TipoRecebimento.Cd_TipoRecebimento)")
            bld.AppendLine("        FROM   TipoRecebimento")
            bld.AppendLine("        WHERE  TipoRecebimento.Cd_PessoaUsuaria= @CdPessoaUsuaria")
            bld.AppendLine("               And TipoRecebimento.Fl_DisCobranca = 1")
            ' In this branch, the mode-based columns test only the mode and Fl_DisCobranca, not
            ' the code or the other flags. A method with mode 5 is counted under
            ' QtRecebimentoSITEF even if it also carries a cheque flag or has code 5.
            bld.Append("	           And IsNull(TipoRecebimento.Cd_ModoAutorizacaoRecebimento,0) = ").Append(5).Append(") As QtRecebimentoSITEF,")

            bld.AppendLine("")
            ' Example: two methods with mode 6, one with Fl_DisCobranca 1 and one with NULL, give
            ' QtRecebimentoSitefCombustivel 1.
            bld.AppendLine("       (SELECT Count(TipoRecebimento.Cd_TipoRecebimento)")
            bld.AppendLine("        FROM   TipoRecebimento")
            bld.AppendLine("        WHERE  TipoRecebimento.Cd_PessoaUsuaria= @CdPessoaUsuaria")
            bld.AppendLine("               And TipoRecebimento.Fl_DisCobranca = 1")
            bld.Append("	           And IsNull(TipoRecebimento.Cd_ModoAutorizacaoRecebimento,0) = ").Append(6).Append(") As QtRecebimentoSitefCombustivel,")


            bld.AppendLine("")
            ' Mode 8 is tested the same way as mode 6 above, checking only the mode and
            ' Fl_DisCobranca.
            bld.AppendLine("       (SELECT Count(TipoRecebimento.Cd_TipoRecebimento)")
            bld.AppendLine("        FROM   TipoRecebimento")
            bld.AppendLine("        WHERE  TipoRecebimento.Cd_PessoaUsuaria= @CdPessoaUsuaria")
            bld.AppendLine("               And TipoRecebimento.Fl_DisCobranca = 1")
            bld.Append("	           And IsNull(TipoRecebimento.Cd_ModoAutorizacaoRecebimento,0) = ").Append(8).Append(") As QtRecebimentoCashbackbeblue,")


            bld.AppendLine("")
            ' Unlike the DFe cheque count, code 5 is not excluded here. A method with code 5 and
            ' Fl_eCheque set adds one both to this column and to QtRecebimentoDinheiro.
            bld.AppendLine("       (SELECT Count(TipoRecebimento.Cd_TipoRecebimento)")
            bld.AppendLine("        FROM   TipoRecebimento")
            bld.AppendLine("        WHERE  TipoRecebimento.Cd_PessoaUsuaria= @CdPessoaUsuaria")
            bld.AppendLine("               And TipoRecebimento.Fl_DisCobranca = 1")
            bld.AppendLine("	           And (IsNull(TipoRecebimento.Fl_eCheque,0) <> 0")
            bld.AppendLine("	               Or IsNull(TipoRecebimento.Fl_eChequeTrocoRetornado,0) <> 0)) As QtRecebimentoCheque,")
            ' Carta frete here also drops the code-5 exclusion used in the DFe branch. Only the
            ' PessoaUsuaria, Fl_DisCobranca = 1 and Fl_eCartaFrete are tested.
            bld.AppendLine("       (SELECT Count(TipoRecebimento.Cd_TipoRecebimento)")
            bld.AppendLine("        FROM   TipoRecebimento")
            bld.AppendLine("        WHERE  TipoRecebimento.Cd_PessoaUsuaria= @CdPessoaUsuaria")
            bld.AppendLine("               And TipoRecebimento.Fl_DisCobranca = 1")
            bld.AppendLine("	           And IsNull(TipoRecebimento.Fl_eCartaFrete,0) <> 0) As QtRecebimentoCartaFrete,")
            ' Haver likewise tests only the PessoaUsuaria, Fl_DisCobranca = 1 and
            ' Ic_EHaverRecebido, with no code or mode exclusion.
            bld.AppendLine("       (SELECT Count(TipoRecebimento.Cd_TipoRecebimento)")
            bld.AppendLine("        FROM   TipoRecebimento")
            bld.AppendLine("        WHERE  TipoRecebimento.Cd_PessoaUsuaria= @CdPessoaUsuaria")
            bld.AppendLine("               And TipoRecebimento.Fl_DisCobranca = 1")
            bld.AppendLine("	           And IsNull(Ic_EHaverRecebido,0) <> 0) As QtRecebimentoHaver,")
            ' SAGE is a constant 0 in this branch, so mode 9 is never counted for Ecf.
            bld.AppendLine("       0 As QtRecebimentoSAGE,")
            ' This is the mode 10 column. The = meets the number with no space, giving "=10",
            ' which SQL reads the same way.
            bld.AppendLine("       (SELECT Count(TipoRecebimento.Cd_TipoRecebimento)")
            bld.AppendLine("        FROM   TipoRecebimento")
            bld.AppendLine("        WHERE  TipoRecebimento.Cd_PessoaUsuaria= @CdPessoaUsuaria")
            bld.AppendLine("               And TipoRecebimento.Fl_DisCobranca = 1")
            bld.Append("	           And IsNull(TipoRecebimento.Cd_ModoAutorizacaoRecebimento,0) =").Append(10).Append(") As QtRecebimentoSitefCarteiraDigital,")

            bld.AppendLine("")
            ' Mode 11 is the last column. The AppendLine("") after it ends the line, so FROM
            ' starts on its own line.
            bld.AppendLine("       (SELECT Count(TipoRecebimento.Cd_TipoRecebimento)")
            bld.AppendLine("        FROM   TipoRecebimento")
            bld.AppendLine("        WHERE  TipoRecebimento.Cd_PessoaUsuaria= @CdPessoaUsuaria")
            bld.AppendLine("               And TipoRecebimento.Fl_DisCobranca = 1")
            bld.Append("	           And IsNull(TipoRecebimento.Cd_ModoAutorizacaoRecebimento,0) = ").Append(11).Append(") As QtRecebimentoPostoAki")
            bld.AppendLine("")
            ' The outer FROM yields one row per payment method of the PessoaUsuaria, and each row
            ' repeats the same counts, so reading the first row is enough. A PessoaUsuaria with no
            ' payment methods gets no row at all rather than a row of zeros.
            bld.AppendLine("FROM   TipoRecebimento")
            ' The outer rows are not limited to Fl_DisCobranca = 1. A PessoaUsuaria whose methods
            ' all have Fl_DisCobranca 0 still gets rows, each holding zeros.
            bld.AppendLine("        WHERE  TipoRecebimento.Cd_PessoaUsuaria= @CdPessoaUsuaria")

        Else
            ' Reached for any origin other than Ecf, and for EmissaoDFe without a positive
            ' CdTipoVenda.
            Throw New Exception("Não foi informado CdTipoVenda e nem o OrigemRecebimento")
        End If

        ' Reached only from one of the two branches, since every other case has already thrown.
        Return bld.ToString

    End Function

    ''' <summary>
    ''' Returns full method rows for the category named by DsTipoRecebimento: "DINHEIRO", "OUTROS",
    ''' "CHEQUE", "CARTA FRETE" or "HAVER". The origin and CdTipoVenda pick the source as in
    ''' _verificarQtTipoDeRecebimentoSQL: sale type links for EmissaoDFe, and the Fl_DisCobranca = 1
    ''' methods for Ecf. Any other category text, including Nothing, matches no branch, and the
    ''' function returns an empty string rather than throwing. No list exists for the mode-based
    ''' categories such as SITEF or PostoAki, and all category lists return the same columns.
    ''' </summary>
    Friend Shared Function _obterTipoRecebimentoSQL(ByVal DsTipoRecebimento As String, _
                                                    ByVal CdPessoaUsuaria As Integer, _
                                                    ByVal CdTipoVenda As Integer, _
                                                    ByVal NoOrigemRecebimento As Comum.Enumerador.OrigemRecebimento) As String
        Dim bld As New System.Text.StringBuilder


        ' Same origin rule as _verificarQtTipoDeRecebimentoSQL: a non-positive CdTipoVenda with
        ' EmissaoDFe ends in the Throw below.
        If CdTipoVenda > 0 AndAlso NoOrigemRecebimento = Comum.Enumerador.OrigemRecebimento.EmissaoDFe Then

            ' The category words are compared with the = operator. DsTipoRecebimento only chooses
            ' a branch and never reaches the SQL.
            If DsTipoRecebimento = "DINHEIRO" Then
                bld.AppendLine("SELECT ")
                bld.AppendLine("       TipoRecebimento.Cd_AdministradoraFidelidade,")
                bld.AppendLine("       TipoRecebimento.Cd_BandeiraCartao,")
                bld.AppendLine("       TipoRecebimento.Cd_GrupoTipoRecebimento,")
                bld.AppendLine("       TipoRecebimento.Cd_TipoRecebimento,")
                bld.AppendLine("       TipoRecebimento.Ds_CadastroECF,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDataAtual,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDataFutura,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDataPassada,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDuplicidade,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarValorNegativo,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarValorPositivo,")
                bld.AppendLine("       TipoRecebimento.Fl_AvisarParaAnotaNumero,")
                bld.AppendLine("       TipoRecebimento.Fl_DigAgencia,")
                bld.AppendLine("       TipoRecebimento.Fl_DigBanco,")
                bld.AppendLine("       TipoRecebimento.Fl_DigCmc7,")
                bld.AppendLine("       TipoRecebimento.Fl_DigConta,")
                bld.AppendLine("       TipoRecebimento.Fl_DigNumero,")
                bld.AppendLine("       TipoRecebimento.Fl_DigOperacao,")
                bld.AppendLine("       TipoRecebimento.Fl_DisCobranca,")
                bld.AppendLine("       TipoRecebimento.Fl_DisParaSuprimento,")
                bld.AppendLine("       TipoRecebimento.Fl_eCartaFrete,")
                bld.AppendLine("       TipoRecebimento.Fl_eCheque,")
                bld.AppendLine("       TipoRecebimento.Fl_eChequeTroco,")
                bld.AppendLine("       TipoRecebimento.Fl_eChequeTrocoRetornado,")
                bld.AppendLine("       TipoRecebimento.Cd_ModoAutorizacaoRecebimento,")
                bld.AppendLine("       TipoRecebimento.Fl_eTransferenciaBanco,")
                bld.AppendLine("       TipoRecebimento.Fl_eValeTrocoCartaFrete,")
                bld.AppendLine("       TipoRecebimento.Fl_PermitidoTroco,")
                bld.AppendLine("       TipoRecebimento.Fl_PermitirTrocoNaVenda,")
                bld.AppendLine("       TipoRecebimento.Fl_SomarNoFaturamento,")
                bld.AppendLine("       TipoRecebimento.Ic_eGeradoDeTefOuTecban,")
                bld.AppendLine("       TipoRecebimento.Ic_EHaverEmitido,")
                bld.AppendLine("       TipoRecebimento.Ic_EHaverRecebido,")
                bld.AppendLine("       TipoRecebimento.Ic_EResgateFidelidade,")
                bld.AppendLine("       TipoRecebimento.Ic_ExigirRecebimentoMesmoValorCompra,")
                bld.AppendLine("       TipoRecebimento.Ic_PermitirSomenteUmCombustivelPorCupom,")
                bld.AppendLine("       TipoRecebimento.Ic_Sincronizado,")
                bld.AppendLine("       TipoRecebimento.Nm_Mensagem,")
                bld.AppendLine("       TipoRecebimento.Ic_AceitoPOS,")
                ' UPPER gives the same name form as _consultarSQLSelect and _obterSQLSelect, so
                ' names from either source compare directly.
                bld.AppendLine("       UPPER(TipoRecebimento.Nm_TipoRecebimento) As Nm_TipoRecebimento,")
                bld.AppendLine("       TipoRecebimento.No_ChecksumPAF,")
                bld.AppendLine("       TipoRecebimento.No_SequenciaColunaRelatorioRecebimentos,")
                bld.AppendLine("       TipoRecebimento.No_TipoPagamento,")
                bld.AppendLine("       TipoRecebimento.No_TipoVencimento,")
                bld.AppendLine("       TipoRecebimento.Vl_AdmitidoDiferencaValorCompraERecebimento,")
                bld.AppendLine("       TipoRecebimento.No_FormaPagamentoNfe,")
                ' Unlike _obterSQLSelect, these selects omit Cd_PessoaUsuaria, the payment and
                ' due-date labels and No_CheckSum.
                bld.AppendLine("       TipoRecebimento.No_TipoIntegracaoRecebimento")
                ' Starting from TipoVenda and joining through TipoRecebimentoAceitoEmTipoVenda
                ' limits the list to methods linked to the sale type. A method with no link row is
                ' left out even when its flags match.
                bld.AppendLine("FROM   TipoVenda")
                bld.AppendLine("       INNER JOIN TipoRecebimentoAceitoEmTipoVenda ON TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria = TipoVenda.Cd_PessoaUsuaria")
                bld.AppendLine("	              And TipoRecebimentoAceitoEmTipoVenda.Cd_TipoVenda = TipoVenda.Cd_TipoVenda")
                bld.AppendLine("	   INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria")
                bld.AppendLine("	                             AND TipoRecebimento.Cd_TipoRecebimento = TipoRecebimentoAceitoEmTipoVenda.Cd_TipoRecebimento")
                ' Both @CdPessoaUsuaria and @CdTipoVenda must be bound. An unknown sale type
                ' yields an empty list rather than an error.
                bld.AppendLine("WHERE  TipoVenda.Cd_PessoaUsuaria = @CdPessoaUsuaria")
                bld.AppendLine("       And TipoVenda.Cd_TipoVenda = @CdTipoVenda")
                ' Code 5 here must stay the code that the counts report as QtRecebimentoDinheiro
                ' and that every other branch excludes.
                bld.AppendLine("	   And TipoRecebimento.Cd_TipoRecebimento =").Append(5)
                ' The empty AppendLine ends the line holding the 5, so the text finishes with a
                ' line break like the other branches.
                bld.AppendLine("")
            ElseIf DsTipoRecebimento = "OUTROS" Then
                bld.AppendLine("SELECT ")
                bld.AppendLine("       TipoRecebimento.Cd_AdministradoraFidelidade,")
                bld.AppendLine("       TipoRecebimento.Cd_BandeiraCartao,")
                bld.AppendLine("       TipoRecebimento.Cd_GrupoTipoRecebimento,")
                bld.AppendLine("       TipoRecebimento.Cd_TipoRecebimento,")
                bld.AppendLine("       TipoRecebimento.Ds_CadastroECF,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDataAtual,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDataFutura,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDataPassada,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDuplicidade,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarValorNegativo,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarValorPositivo,")
                bld.AppendLine("       TipoRecebimento.Fl_AvisarParaAnotaNumero,")
                bld.AppendLine("       TipoRecebimento.Fl_DigAgencia,")
                bld.AppendLine("       TipoRecebimento.Fl_DigBanco,")
                bld.AppendLine("       TipoRecebimento.Fl_DigCmc7,")
                bld.AppendLine("       TipoRecebimento.Fl_DigConta,")
                bld.AppendLine("       TipoRecebimento.Fl_DigNumero,")
                bld.AppendLine("       TipoRecebimento.Fl_DigOperacao,")
                bld.AppendLine("       TipoRecebimento.Fl_DisCobranca,")
                bld.AppendLine("       TipoRecebimento.Fl_DisParaSuprimento,")
                bld.AppendLine("       TipoRecebimento.Fl_eCartaFrete,")
                bld.AppendLine("       TipoRecebimento.Fl_eCheque,")
                bld.AppendLine("       TipoRecebimento.Fl_eChequeTroco,")
                bld.AppendLine("       TipoRecebimento.Fl_eChequeTrocoRetornado,")
                bld.AppendLine("       TipoRecebimento.Cd_ModoAutorizacaoRecebimento,")
                bld.AppendLine("       TipoRecebimento.Fl_eTransferenciaBanco,")
                bld.AppendLine("       TipoRecebimento.Fl_eValeTrocoCartaFrete,")
                bld.AppendLine("       TipoRecebimento.Fl_PermitidoTroco,")
                bld.AppendLine("       TipoRecebimento.Fl_PermitirTrocoNaVenda,")
                bld.AppendLine("       TipoRecebimento.Fl_SomarNoFaturamento,")
                bld.AppendLine("       TipoRecebimento.Ic_eGeradoDeTefOuTecban,")
                bld.AppendLine("       TipoRecebimento.Ic_EHaverEmitido,")
                bld.AppendLine("       TipoRecebimento.Ic_EHaverRecebido,")
                bld.AppendLine("       TipoRecebimento.Ic_EResgateFidelidade,")
                bld.AppendLine("       TipoRecebimento.Ic_ExigirRecebimentoMesmoValorCompra,")
                bld.AppendLine("       TipoRecebimento.Ic_PermitirSomenteUmCombustivelPorCupom,")
                bld.AppendLine("       TipoRecebimento.Ic_Sincronizado,")
                bld.AppendLine("       TipoRecebimento.Nm_Mensagem,")
                bld.AppendLine("       TipoRecebimento.Ic_AceitoPOS,")
                bld.AppendLine("       UPPER(TipoRecebimento.Nm_TipoRecebimento) As Nm_TipoRecebimento,")
                bld.AppendLine("       TipoRecebimento.No_ChecksumPAF,")
                bld.AppendLine("       TipoRecebimento.No_SequenciaColunaRelatorioRecebimentos,")
                bld.AppendLine("       TipoRecebimento.No_TipoPagamento,")
                bld.AppendLine("       TipoRecebimento.No_TipoVencimento,")
                bld.AppendLine("       TipoRecebimento.Vl_AdmitidoDiferencaValorCompraERecebimento,")
                bld.AppendLine("       TipoRecebimento.No_FormaPagamentoNfe,")
                bld.AppendLine("       TipoRecebimento.No_TipoIntegracaoRecebimento")
                ' The FROM and joins are the same as in the DINHEIRO branch; only the final
                ' conditions differ between the DFe lists.
                bld.AppendLine("FROM   TipoVenda")
                bld.AppendLine("       INNER JOIN TipoRecebimentoAceitoEmTipoVenda ON TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria = TipoVenda.Cd_PessoaUsuaria")
                bld.AppendLine("	              And TipoRecebimentoAceitoEmTipoVenda.Cd_TipoVenda = TipoVenda.Cd_TipoVenda")
                bld.AppendLine("	   INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria")
                bld.AppendLine("	                             AND TipoRecebimento.Cd_TipoRecebimento = TipoRecebimentoAceitoEmTipoVenda.Cd_TipoRecebimento")
                bld.AppendLine("WHERE  TipoVenda.Cd_PessoaUsuaria = @CdPessoaUsuaria")
                bld.AppendLine("       And TipoVenda.Cd_TipoVenda = @CdTipoVenda")
                ' These exclusions must stay identical to the QtRecebimentoOutros subquery, or the
                ' "OUTROS" list and its count will disagree.
                bld.AppendLine("	   And TipoRecebimento.Cd_TipoRecebimento <> ").Append(5)
                bld.AppendLine("	   And IsNull(TipoRecebimento.Fl_eCartaFrete,0) = 0")
                bld.AppendLine("	   And IsNull(TipoRecebimento.Fl_eCheque,0) = 0")
                bld.AppendLine("	   And IsNull(TipoRecebimento.Fl_eChequeTroco,0) = 0")
                bld.AppendLine("	   And IsNull(TipoRecebimento.Fl_eChequeTrocoRetornado,0) = 0")
                bld.AppendLine("	   And IsNull(TipoRecebimento.Cd_ModoAutorizacaoRecebimento,0) = 0")
                bld.AppendLine("	   And IsNull(TipoRecebimento.Fl_eValeTrocoCartaFrete,0) = 0")
                bld.AppendLine("	   And IsNull(Ic_EHaverEmitido,0) = 0")
                ' A method with a nonzero mode is left out of this list, matching its absence from
                ' QtRecebimentoOutros.
                bld.AppendLine("	   And IsNull(Ic_EHaverRecebido,0) = 0")

            ElseIf DsTipoRecebimento = "CHEQUE" Then
                bld.AppendLine("SELECT ")
                bld.AppendLine("       TipoRecebimento.Cd_AdministradoraFidelidade,")
                bld.AppendLine("       TipoRecebimento.Cd_BandeiraCartao,")
                bld.AppendLine("       TipoRecebimento.Cd_GrupoTipoRecebimento,")
                bld.AppendLine("       TipoRecebimento.Cd_TipoRecebimento,")
                bld.AppendLine("       TipoRecebimento.Ds_CadastroECF,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDataAtual,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDataFutura,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDataPassada,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDuplicidade,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarValorNegativo,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarValorPositivo,")
                bld.AppendLine("       TipoRecebimento.Fl_AvisarParaAnotaNumero,")
                bld.AppendLine("       TipoRecebimento.Fl_DigAgencia,")
                bld.AppendLine("       TipoRecebimento.Fl_DigBanco,")
                bld.AppendLine("       TipoRecebimento.Fl_DigCmc7,")
                bld.AppendLine("       TipoRecebimento.Fl_DigConta,")
                bld.AppendLine("       TipoRecebimento.Fl_DigNumero,")
                bld.AppendLine("       TipoRecebimento.Fl_DigOperacao,")
                bld.AppendLine("       TipoRecebimento.Fl_DisCobranca,")
                bld.AppendLine("       TipoRecebimento.Fl_DisParaSuprimento,")
                bld.AppendLine("       TipoRecebimento.Fl_eCartaFrete,")
                bld.AppendLine("       TipoRecebimento.Fl_eCheque,")
                bld.AppendLine("       TipoRecebimento.Fl_eChequeTroco,")
                bld.AppendLine("       TipoRecebimento.Fl_eChequeTrocoRetornado,")
                bld.AppendLine("       TipoRecebimento.Cd_ModoAutorizacaoRecebimento,")
                bld.AppendLine("       TipoRecebimento.Fl_eTransferenciaBanco,")
                bld.AppendLine("       TipoRecebimento.Fl_eValeTrocoCartaFrete,")
                bld.AppendLine("       TipoRecebimento.Fl_PermitidoTroco,")
                bld.AppendLine("       TipoRecebimento.Fl_PermitirTrocoNaVenda,")
                bld.AppendLine("       TipoRecebimento.Fl_SomarNoFaturamento,")
                bld.AppendLine("       TipoRecebimento.Ic_eGeradoDeTefOuTecban,")
                bld.AppendLine("       TipoRecebimento.Ic_EHaverEmitido,")
                bld.AppendLine("       TipoRecebimento.Ic_EHaverRecebido,")
                bld.AppendLine("       TipoRecebimento.Ic_EResgateFidelidade,")
                bld.AppendLine("       TipoRecebimento.Ic_ExigirRecebimentoMesmoValorCompra,")
                bld.AppendLine("       TipoRecebimento.Ic_PermitirSomenteUmCombustivelPorCupom,")
                bld.AppendLine("       TipoRecebimento.Ic_Sincronizado,")
                bld.AppendLine("       TipoRecebimento.Nm_Mensagem,")
                bld.AppendLine("       TipoRecebimento.Ic_AceitoPOS,")
                bld.AppendLine("       UPPER(TipoRecebimento.Nm_TipoRecebimento) As Nm_TipoRecebimento,")
                bld.AppendLine("       TipoRecebimento.No_ChecksumPAF,")
                bld.AppendLine("       TipoRecebimento.No_SequenciaColunaRelatorioRecebimentos,")
                bld.AppendLine("       TipoRecebimento.No_TipoPagamento,")
                bld.AppendLine("       TipoRecebimento.No_TipoVencimento,")
                bld.AppendLine("       TipoRecebimento.Vl_AdmitidoDiferencaValorCompraERecebimento,")
                bld.AppendLine("       TipoRecebimento.No_FormaPagamentoNfe,")
                bld.AppendLine("       TipoRecebimento.No_TipoIntegracaoRecebimento")
                bld.AppendLine("FROM   TipoVenda")
                bld.AppendLine("       INNER JOIN TipoRecebimentoAceitoEmTipoVenda ON TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria = TipoVenda.Cd_PessoaUsuaria")
                bld.AppendLine("	              And TipoRecebimentoAceitoEmTipoVenda.Cd_TipoVenda = TipoVenda.Cd_TipoVenda")
                bld.AppendLine("	   INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria")
                bld.AppendLine("	                             AND TipoRecebimento.Cd_TipoRecebimento = TipoRecebimentoAceitoEmTipoVenda.Cd_TipoRecebimento")
                bld.AppendLine("WHERE  TipoVenda.Cd_PessoaUsuaria = @CdPessoaUsuaria")
                bld.AppendLine("       And TipoVenda.Cd_TipoVenda = @CdTipoVenda")
                ' Code 5 is excluded, as in the DFe cheque count, so this list and
                ' QtRecebimentoCheque consider the same methods.
                bld.AppendLine("	   And TipoRecebimento.Cd_TipoRecebimento <> ").Append(5)
                ' The parentheses keep the Or inside the cheque test. Without them, any method
                ' with Fl_eChequeTrocoRetornado set would match regardless of PessoaUsuaria, sale
                ' type or code.
                bld.AppendLine("	   And (IsNull(TipoRecebimento.Fl_eCheque,0) <> 0")
                bld.AppendLine("	        Or IsNull(TipoRecebimento.Fl_eChequeTrocoRetornado,0) <> 0)")

            ElseIf DsTipoRecebimento = "CARTA FRETE" Then
                bld.AppendLine("SELECT ")
                bld.AppendLine("       TipoRecebimento.Cd_AdministradoraFidelidade,")
                bld.AppendLine("       TipoRecebimento.Cd_BandeiraCartao,")
                bld.AppendLine("       TipoRecebimento.Cd_GrupoTipoRecebimento,")
                bld.AppendLine("       TipoRecebimento.Cd_TipoRecebimento,")
                bld.AppendLine("       TipoRecebimento.Ds_CadastroECF,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDataAtual,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDataFutura,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDataPassada,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDuplicidade,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarValorNegativo,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarValorPositivo,")
                bld.AppendLine("       TipoRecebimento.Fl_AvisarParaAnotaNumero,")
                bld.AppendLine("       TipoRecebimento.Fl_DigAgencia,")
                bld.AppendLine("       TipoRecebimento.Fl_DigBanco,")
                bld.AppendLine("       TipoRecebimento.Fl_DigCmc7,")
                bld.AppendLine("       TipoRecebimento.Fl_DigConta,")
                bld.AppendLine("       TipoRecebimento.Fl_DigNumero,")
                bld.AppendLine("       TipoRecebimento.Fl_DigOperacao,")
                bld.AppendLine("       TipoRecebimento.Fl_DisCobranca,")
                bld.AppendLine("       TipoRecebimento.Fl_DisParaSuprimento,")
                bld.AppendLine("       TipoRecebimento.Fl_eCartaFrete,")
                bld.AppendLine("       TipoRecebimento.Fl_eCheque,")
                bld.AppendLine("       TipoRecebimento.Fl_eChequeTroco,")
                bld.AppendLine("       TipoRecebimento.Fl_eChequeTrocoRetornado,")
                bld.AppendLine("       TipoRecebimento.Cd_ModoAutorizacaoRecebimento,")
                bld.AppendLine("       TipoRecebimento.Fl_eTransferenciaBanco,")
                bld.AppendLine("       TipoRecebimento.Fl_eValeTrocoCartaFrete,")
                bld.AppendLine("       TipoRecebimento.Fl_PermitidoTroco,")
                bld.AppendLine("       TipoRecebimento.Fl_PermitirTrocoNaVenda,")
                bld.AppendLine("       TipoRecebimento.Fl_SomarNoFaturamento,")
                bld.AppendLine("       TipoRecebimento.Ic_eGeradoDeTefOuTecban,")
                bld.AppendLine("       TipoRecebimento.Ic_EHaverEmitido,")
                bld.AppendLine("       TipoRecebimento.Ic_EHaverRecebido,")
                bld.AppendLine("       TipoRecebimento.Ic_EResgateFidelidade,")
                bld.AppendLine("       TipoRecebimento.Ic_ExigirRecebimentoMesmoValorCompra,")
                bld.AppendLine("       TipoRecebimento.Ic_PermitirSomenteUmCombustivelPorCupom,")
                bld.AppendLine("       TipoRecebimento.Ic_Sincronizado,")
                bld.AppendLine("       TipoRecebimento.Nm_Mensagem,")
                bld.AppendLine("       TipoRecebimento.Ic_AceitoPOS,")
                bld.AppendLine("       UPPER(TipoRecebimento.Nm_TipoRecebimento) As Nm_TipoRecebimento,")
                bld.AppendLine("       TipoRecebimento.No_ChecksumPAF,")
                bld.AppendLine("       TipoRecebimento.No_SequenciaColunaRelatorioRecebimentos,")
                bld.AppendLine("       TipoRecebimento.No_TipoPagamento,")
                bld.AppendLine("       TipoRecebimento.No_TipoVencimento,")
                bld.AppendLine("       TipoRecebimento.Vl_AdmitidoDiferencaValorCompraERecebimento,")
                bld.AppendLine("       TipoRecebimento.No_FormaPagamentoNfe,")
                bld.AppendLine("       TipoRecebimento.No_TipoIntegracaoRecebimento")
                bld.AppendLine("FROM   TipoVenda")
                bld.AppendLine("       INNER JOIN TipoRecebimentoAceitoEmTipoVenda ON TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria = TipoVenda.Cd_PessoaUsuaria")
                bld.AppendLine("	              And TipoRecebimentoAceitoEmTipoVenda.Cd_TipoVenda = TipoVenda.Cd_TipoVenda")
                bld.AppendLine("	   INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria")
                bld.AppendLine("	                             AND TipoRecebimento.Cd_TipoRecebimento = TipoRecebimentoAceitoEmTipoVenda.Cd_TipoRecebimento")
                bld.AppendLine("WHERE  TipoVenda.Cd_PessoaUsuaria = @CdPessoaUsuaria")
                bld.AppendLine("       And TipoVenda.Cd_TipoVenda = @CdTipoVenda")
                ' Code 5 is excluded and only Fl_eCartaFrete is tested, as in the DFe
                ' QtRecebimentoCartaFrete count. The mode and the cheque flags do not matter.
                bld.AppendLine("	   And TipoRecebimento.Cd_TipoRecebimento <> ").Append(5)
                bld.AppendLine("	   And IsNull(TipoRecebimento.Fl_eCartaFrete,0) <> 0")

            ElseIf DsTipoRecebimento = "HAVER" Then
                bld.AppendLine("SELECT ")
                bld.AppendLine("       TipoRecebimento.Cd_AdministradoraFidelidade,")
                bld.AppendLine("       TipoRecebimento.Cd_BandeiraCartao,")
                bld.AppendLine("       TipoRecebimento.Cd_GrupoTipoRecebimento,")
                bld.AppendLine("       TipoRecebimento.Cd_TipoRecebimento,")
                bld.AppendLine("       TipoRecebimento.Ds_CadastroECF,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDataAtual,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDataFutura,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDataPassada,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDuplicidade,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarValorNegativo,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarValorPositivo,")
                bld.AppendLine("       TipoRecebimento.Fl_AvisarParaAnotaNumero,")
                bld.AppendLine("       TipoRecebimento.Fl_DigAgencia,")
                bld.AppendLine("       TipoRecebimento.Fl_DigBanco,")
                bld.AppendLine("       TipoRecebimento.Fl_DigCmc7,")
                bld.AppendLine("       TipoRecebimento.Fl_DigConta,")
                bld.AppendLine("       TipoRecebimento.Fl_DigNumero,")
                bld.AppendLine("       TipoRecebimento.Fl_DigOperacao,")
                bld.AppendLine("       TipoRecebimento.Fl_DisCobranca,")
                bld.AppendLine("       TipoRecebimento.Fl_DisParaSuprimento,")
                bld.AppendLine("       TipoRecebimento.Fl_eCartaFrete,")
                bld.AppendLine("       TipoRecebimento.Fl_eCheque,")
                bld.AppendLine("       TipoRecebimento.Fl_eChequeTroco,")
                bld.AppendLine("       TipoRecebimento.Fl_eChequeTrocoRetornado,")
                bld.AppendLine("       TipoRecebimento.Cd_ModoAutorizacaoRecebimento,")
                bld.AppendLine("       TipoRecebimento.Fl_eTransferenciaBanco,")
                bld.AppendLine("       TipoRecebimento.Fl_eValeTrocoCartaFrete,")
                bld.AppendLine("       TipoRecebimento.Fl_PermitidoTroco,")
                bld.AppendLine("       TipoRecebimento.Fl_PermitirTrocoNaVenda,")
                bld.AppendLine("       TipoRecebimento.Fl_SomarNoFaturamento,")
                bld.AppendLine("       TipoRecebimento.Ic_eGeradoDeTefOuTecban,")
                bld.AppendLine("       TipoRecebimento.Ic_EHaverEmitido,")
                bld.AppendLine("       TipoRecebimento.Ic_EHaverRecebido,")
                bld.AppendLine("       TipoRecebimento.Ic_EResgateFidelidade,")
                bld.AppendLine("       TipoRecebimento.Ic_ExigirRecebimentoMesmoValorCompra,")
                bld.AppendLine("       TipoRecebimento.Ic_PermitirSomenteUmCombustivelPorCupom,")
                bld.AppendLine("       TipoRecebimento.Ic_Sincronizado,")
                bld.AppendLine("       TipoRecebimento.Nm_Mensagem,")
                bld.AppendLine("       TipoRecebimento.Ic_AceitoPOS,")
                bld.AppendLine("       UPPER(TipoRecebimento.Nm_TipoRecebimento) As Nm_TipoRecebimento,")
                bld.AppendLine("       TipoRecebimento.No_ChecksumPAF,")
                bld.AppendLine("       TipoRecebimento.No_SequenciaColunaRelatorioRecebimentos,")
                bld.AppendLine("       TipoRecebimento.No_TipoPagamento,")
                bld.AppendLine("       TipoRecebimento.No_TipoVencimento,")
                bld.AppendLine("       TipoRecebimento.Vl_AdmitidoDiferencaValorCompraERecebimento,")
                bld.AppendLine("       TipoRecebimento.No_FormaPagamentoNfe,")
                bld.AppendLine("       TipoRecebimento.No_TipoIntegracaoRecebimento")
                bld.AppendLine("FROM   TipoVenda")
                bld.AppendLine("       INNER JOIN TipoRecebimentoAceitoEmTipoVenda ON TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria = TipoVenda.Cd_PessoaUsuaria")
                bld.AppendLine("	              And TipoRecebimentoAceitoEmTipoVenda.Cd_TipoVenda = TipoVenda.Cd_TipoVenda")
                bld.AppendLine("	   INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria")
                bld.AppendLine("	                             AND TipoRecebimento.Cd_TipoRecebimento = TipoRecebimentoAceitoEmTipoVenda.Cd_TipoRecebimento")
                bld.AppendLine("WHERE  TipoVenda.Cd_PessoaUsuaria = @CdPessoaUsuaria")
                bld.AppendLine("       And TipoVenda.Cd_TipoVenda = @CdTipoVenda")
                ' Code 5 is excluded, as in the DFe haver count. The mode and the other flags are
                ' not tested, so a method can appear in this list and in the cheque or carta frete
                ' list at the same time.
                bld.AppendLine("	   And TipoRecebimento.Cd_TipoRecebimento <> ").Append(5)
                ' Only Ic_EHaverRecebido selects here; no branch lists the Ic_EHaverEmitido
                ' methods.
                bld.AppendLine("	   And IsNull(Ic_EHaverRecebido,0) <> 0")

            End If

        ElseIf NoOrigemRecebimento = Comum.Enumerador.OrigemRecebimento.Ecf Then

            ' For Ecf, the list comes straight from TipoRecebimento, limited to the PessoaUsuaria
            ' and Fl_DisCobranca = 1, with no sale type involved.
            If DsTipoRecebimento = "DINHEIRO" Then
                bld.AppendLine("SELECT ")
                bld.AppendLine("       TipoRecebimento.Cd_AdministradoraFidelidade,")
                bld.AppendLine("       TipoRecebimento.Cd_BandeiraCartao,")
                bld.AppendLine("       TipoRecebimento.Cd_GrupoTipoRecebimento,")
                bld.AppendLine("       TipoRecebimento.Cd_TipoRecebimento,")
                bld.AppendLine("       TipoRecebimento.Ds_CadastroECF,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDataAtual,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDataFutura,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDataPassada,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDuplicidade,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarValorNegativo,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarValorPositivo,")
                bld.AppendLine("       TipoRecebimento.Fl_AvisarParaAnotaNumero,")
                bld.AppendLine("       TipoRecebimento.Fl_DigAgencia,")
                bld.AppendLine("       TipoRecebimento.Fl_DigBanco,")
                bld.AppendLine("       TipoRecebimento.Fl_DigCmc7,")
                bld.AppendLine("       TipoRecebimento.Fl_DigConta,")
                bld.AppendLine("       TipoRecebimento.Fl_DigNumero,")
                bld.AppendLine("       TipoRecebimento.Fl_DigOperacao,")
                bld.AppendLine("       TipoRecebimento.Fl_DisCobranca,")
                bld.AppendLine("       TipoRecebimento.Fl_DisParaSuprimento,")
                bld.AppendLine("       TipoRecebimento.Fl_eCartaFrete,")
                bld.AppendLine("       TipoRecebimento.Fl_eCheque,")
                bld.AppendLine("       TipoRecebimento.Fl_eChequeTroco,")
                bld.AppendLine("       TipoRecebimento.Fl_eChequeTrocoRetornado,")
                bld.AppendLine("       TipoRecebimento.Cd_ModoAutorizacaoRecebimento,")
                bld.AppendLine("       TipoRecebimento.Fl_eTransferenciaBanco,")
                bld.AppendLine("       TipoRecebimento.Fl_eValeTrocoCartaFrete,")
                bld.AppendLine("       TipoRecebimento.Fl_PermitidoTroco,")
                bld.AppendLine("       TipoRecebimento.Fl_PermitirTrocoNaVenda,")
                bld.AppendLine("       TipoRecebimento.Fl_SomarNoFaturamento,")
                bld.AppendLine("       TipoRecebimento.Ic_eGeradoDeTefOuTecban,")
                bld.AppendLine("       TipoRecebimento.Ic_EHaverEmitido,")
                bld.AppendLine("       TipoRecebimento.Ic_EHaverRecebido,")
                bld.AppendLine("       TipoRecebimento.Ic_EResgateFidelidade,")
                bld.AppendLine("       TipoRecebimento.Ic_ExigirRecebimentoMesmoValorCompra,")
                bld.AppendLine("       TipoRecebimento.Ic_PermitirSomenteUmCombustivelPorCupom,")
                bld.AppendLine("       TipoRecebimento.Ic_Sincronizado,")
                bld.AppendLine("       TipoRecebimento.Nm_Mensagem,")
                bld.AppendLine("       TipoRecebimento.Ic_AceitoPOS,")
                bld.AppendLine("       UPPER(TipoRecebimento.Nm_TipoRecebimento) As Nm_TipoRecebimento,")
                bld.AppendLine("       TipoRecebimento.No_ChecksumPAF,")
                bld.AppendLine("       TipoRecebimento.No_SequenciaColunaRelatorioRecebimentos,")
                bld.AppendLine("       TipoRecebimento.No_TipoPagamento,")
                bld.AppendLine("       TipoRecebimento.No_TipoVencimento,")
                bld.AppendLine("       TipoRecebimento.Vl_AdmitidoDiferencaValorCompraERecebimento,")
                bld.AppendLine("       TipoRecebimento.No_FormaPagamentoNfe,")
                bld.AppendLine("       TipoRecebimento.No_TipoIntegracaoRecebimento")
                ' FROM TipoRecebimento alone needs no TipoVenda or link row, and @CdTipoVenda is
                ' not used in this branch, so only @CdPessoaUsuaria has to be bound.
                bld.AppendLine("FROM   TipoRecebimento")
                bld.AppendLine("WHERE  TipoRecebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
                ' Fl_DisCobranca must be exactly 1. NULL or any other nonzero value excludes the
                ' method, unlike the IsNull(...,0) tests on the other flags.
                bld.AppendLine("       And TipoRecebimento.Fl_DisCobranca = 1")
                ' As in the DFe branch, code 5 is the only method this list can return.
                bld.AppendLine("	   And TipoRecebimento.Cd_TipoRecebimento =").Append(5)
                bld.AppendLine("")
            ElseIf DsTipoRecebimento = "OUTROS" Then
                bld.AppendLine("SELECT ")
                bld.AppendLine("       TipoRecebimento.Cd_AdministradoraFidelidade,")
                bld.AppendLine("       TipoRecebimento.Cd_BandeiraCartao,")
                bld.AppendLine("       TipoRecebimento.Cd_GrupoTipoRecebimento,")
                bld.AppendLine("       TipoRecebimento.Cd_TipoRecebimento,")
                bld.AppendLine("       TipoRecebimento.Ds_CadastroECF,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDataAtual,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDataFutura,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDataPassada,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDuplicidade,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarValorNegativo,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarValorPositivo,")
                bld.AppendLine("       TipoRecebimento.Fl_AvisarParaAnotaNumero,")
                bld.AppendLine("       TipoRecebimento.Fl_DigAgencia,")
                bld.AppendLine("       TipoRecebimento.Fl_DigBanco,")
                bld.AppendLine("       TipoRecebimento.Fl_DigCmc7,")
                bld.AppendLine("       TipoRecebimento.Fl_DigConta,")
                bld.AppendLine("       TipoRecebimento.Fl_DigNumero,")
                bld.AppendLine("       TipoRecebimento.Fl_DigOperacao,")
                bld.AppendLine("       TipoRecebimento.Fl_DisCobranca,")
                bld.AppendLine("       TipoRecebimento.Fl_DisParaSuprimento,")
                bld.AppendLine("       TipoRecebimento.Fl_eCartaFrete,")
                bld.AppendLine("       TipoRecebimento.Fl_eCheque,")
                bld.AppendLine("       TipoRecebimento.Fl_eChequeTroco,")
                bld.AppendLine("       TipoRecebimento.Fl_eChequeTrocoRetornado,")
                bld.AppendLine("       TipoRecebimento.Cd_ModoAutorizacaoRecebimento,")
                bld.AppendLine("       TipoRecebimento.Fl_eTransferenciaBanco,")
                bld.AppendLine("       TipoRecebimento.Fl_eValeTrocoCartaFrete,")
                bld.AppendLine("       TipoRecebimento.Fl_PermitidoTroco,")
                bld.AppendLine("       TipoRecebimento.Fl_PermitirTrocoNaVenda,")
                bld.AppendLine("       TipoRecebimento.Fl_SomarNoFaturamento,")
                bld.AppendLine("       TipoRecebimento.Ic_eGeradoDeTefOuTecban,")
                bld.AppendLine("       TipoRecebimento.Ic_EHaverEmitido,")
                bld.AppendLine("       TipoRecebimento.Ic_EHaverRecebido,")
                bld.AppendLine("       TipoRecebimento.Ic_EResgateFidelidade,")
                bld.AppendLine("       TipoRecebimento.Ic_ExigirRecebimentoMesmoValorCompra,")
                bld.AppendLine("       TipoRecebimento.Ic_PermitirSomenteUmCombustivelPorCupom,")
                bld.AppendLine("       TipoRecebimento.Ic_Sincronizado,")
                bld.AppendLine("       TipoRecebimento.Nm_Mensagem,")
                bld.AppendLine("       TipoRecebimento.Ic_AceitoPOS,")
                bld.AppendLine("       UPPER(TipoRecebimento.Nm_TipoRecebimento) As Nm_TipoRecebimento,")
                bld.AppendLine("       TipoRecebimento.No_ChecksumPAF,")
                bld.AppendLine("       TipoRecebimento.No_SequenciaColunaRelatorioRecebimentos,")
                bld.AppendLine("       TipoRecebimento.No_TipoPagamento,")
                bld.AppendLine("       TipoRecebimento.No_TipoVencimento,")
                bld.AppendLine("       TipoRecebimento.Vl_AdmitidoDiferencaValorCompraERecebimento,")
                bld.AppendLine("       TipoRecebimento.No_FormaPagamentoNfe,")
                bld.AppendLine("       TipoRecebimento.No_TipoIntegracaoRecebimento")
                bld.AppendLine("FROM   TipoRecebimento")
                bld.AppendLine("WHERE  TipoRecebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
                ' The exact = 1 test is in every Ecf list and every Ecf count, so both start from
                ' the same candidate methods before their category conditions.
                bld.AppendLine("       And TipoRecebimento.Fl_DisCobranca = 1")
                bld.AppendLine("	   And TipoRecebimento.Cd_TipoRecebimento <> ").Append(5)
                bld.AppendLine("	   And IsNull(TipoRecebimento.Fl_eCartaFrete,0) = 0")
                bld.AppendLine("	   And IsNull(TipoRecebimento.Fl_eCheque,0) = 0")
                bld.AppendLine("	   And IsNull(TipoRecebimento.Fl_eChequeTroco,0) = 0")
                bld.AppendLine("	   And IsNull(TipoRecebimento.Fl_eChequeTrocoRetornado,0) = 0")
                bld.AppendLine("	   And IsNull(TipoRecebimento.Cd_ModoAutorizacaoRecebimento,0) = 0")
                bld.AppendLine("	   And IsNull(TipoRecebimento.Fl_eValeTrocoCartaFrete,0) = 0")
                bld.AppendLine("	   And IsNull(Ic_EHaverEmitido,0) = 0")
                ' Same exclusions as the Ecf QtRecebimentoOutros subquery; keep the two in step.
                bld.AppendLine("	   And IsNull(Ic_EHaverRecebido,0) = 0")

            ElseIf DsTipoRecebimento = "CHEQUE" Then
                ' The CHEQUE list has the same columns as every other list, so a reader needs no
                ' change when switching categories.
                bld.AppendLine("SELECT ")
                bld.AppendLine("       TipoRecebimento.Cd_AdministradoraFidelidade,")
                bld.AppendLine("       TipoRecebimento.Cd_BandeiraCartao,")
                bld.AppendLine("       TipoRecebimento.Cd_GrupoTipoRecebimento,")
                bld.AppendLine("       TipoRecebimento.Cd_TipoRecebimento,")
                bld.AppendLine("       TipoRecebimento.Ds_CadastroECF,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDataAtual,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDataFutura,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDataPassada,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDuplicidade,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarValorNegativo,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarValorPositivo,")
                bld.AppendLine("       TipoRecebimento.Fl_AvisarParaAnotaNumero,")
                bld.AppendLine("       TipoRecebimento.Fl_DigAgencia,")
                bld.AppendLine("       TipoRecebimento.Fl_DigBanco,")
                bld.AppendLine("       TipoRecebimento.Fl_DigCmc7,")
                bld.AppendLine("       TipoRecebimento.Fl_DigConta,")
                bld.AppendLine("       TipoRecebimento.Fl_DigNumero,")
                bld.AppendLine("       TipoRecebimento.Fl_DigOperacao,")
                bld.AppendLine("       TipoRecebimento.Fl_DisCobranca,")
                bld.AppendLine("       TipoRecebimento.Fl_DisParaSuprimento,")
                bld.AppendLine("       TipoRecebimento.Fl_eCartaFrete,")
                bld.AppendLine("       TipoRecebimento.Fl_eCheque,")
                bld.AppendLine("       TipoRecebimento.Fl_eChequeTroco,")
                bld.AppendLine("       TipoRecebimento.Fl_eChequeTrocoRetornado,")
                bld.AppendLine("       TipoRecebimento.Cd_ModoAutorizacaoRecebimento,")
                bld.AppendLine("       TipoRecebimento.Fl_eTransferenciaBanco,")
                bld.AppendLine("       TipoRecebimento.Fl_eValeTrocoCartaFrete,")
                bld.AppendLine("       TipoRecebimento.Fl_PermitidoTroco,")
                bld.AppendLine("       TipoRecebimento.Fl_PermitirTrocoNaVenda,")
                bld.AppendLine("       TipoRecebimento.Fl_SomarNoFaturamento,")
                bld.AppendLine("       TipoRecebimento.Ic_eGeradoDeTefOuTecban,")
                bld.AppendLine("       TipoRecebimento.Ic_EHaverEmitido,")
                bld.AppendLine("       TipoRecebimento.Ic_EHaverRecebido,")
                bld.AppendLine("       TipoRecebimento.Ic_EResgateFidelidade,")
                bld.AppendLine("       TipoRecebimento.Ic_ExigirRecebimentoMesmoValorCompra,")
                bld.AppendLine("       TipoRecebimento.Ic_PermitirSomenteUmCombustivelPorCupom,")
                bld.AppendLine("       TipoRecebimento.Ic_Sincronizado,")
                bld.AppendLine("       TipoRecebimento.Nm_Mensagem,")
                bld.AppendLine("       TipoRecebimento.Ic_AceitoPOS,")
                bld.AppendLine("       UPPER(TipoRecebimento.Nm_TipoRecebimento) As Nm_TipoRecebimento,")
                bld.AppendLine("       TipoRecebimento.No_ChecksumPAF,")
                bld.AppendLine("       TipoRecebimento.No_SequenciaColunaRelatorioRecebimentos,")
                bld.AppendLine("       TipoRecebimento.No_TipoPagamento,")
                bld.AppendLine("       TipoRecebimento.No_TipoVencimento,")
                bld.AppendLine("       TipoRecebimento.Vl_AdmitidoDiferencaValorCompraERecebimento,")
                bld.AppendLine("       TipoRecebimento.No_FormaPagamentoNfe,")
                bld.AppendLine("       TipoRecebimento.No_TipoIntegracaoRecebimento")
                bld.AppendLine("FROM   TipoRecebimento")
                bld.AppendLine("WHERE  TipoRecebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
                bld.AppendLine("       And TipoRecebimento.Fl_DisCobranca = 1")
                bld.AppendLine("	   And TipoRecebimento.Cd_TipoRecebimento <> ").Append(5)
                ' Same parenthesised Or as in the DFe branch. Without the parentheses,
                ' Fl_eChequeTrocoRetornado alone would bypass the PessoaUsuaria and Fl_DisCobranca
                ' conditions.
                bld.AppendLine("	   And (IsNull(TipoRecebimento.Fl_eCheque,0) <> 0")
                bld.AppendLine("	        Or IsNull(TipoRecebimento.Fl_eChequeTrocoRetornado,0) <> 0)")

            ElseIf DsTipoRecebimento = "CARTA FRETE" Then
                bld.AppendLine("SELECT ")
                bld.AppendLine("       TipoRecebimento.Cd_AdministradoraFidelidade,")
                bld.AppendLine("       TipoRecebimento.Cd_BandeiraCartao,")
                bld.AppendLine("       TipoRecebimento.Cd_GrupoTipoRecebimento,")
                bld.AppendLine("       TipoRecebimento.Cd_TipoRecebimento,")
                bld.AppendLine("       TipoRecebimento.Ds_CadastroECF,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDataAtual,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDataFutura,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDataPassada,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDuplicidade,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarValorNegativo,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarValorPositivo,")
                bld.AppendLine("       TipoRecebimento.Fl_AvisarParaAnotaNumero,")
                bld.AppendLine("       TipoRecebimento.Fl_DigAgencia,")
                bld.AppendLine("       TipoRecebimento.Fl_DigBanco,")
                bld.AppendLine("       TipoRecebimento.Fl_DigCmc7,")
                bld.AppendLine("       TipoRecebimento.Fl_DigConta,")
                bld.AppendLine("       TipoRecebimento.Fl_DigNumero,")
                bld.AppendLine("       TipoRecebimento.Fl_DigOperacao,")
                bld.AppendLine("       TipoRecebimento.Fl_DisCobranca,")
                bld.AppendLine("       TipoRecebimento.Fl_DisParaSuprimento,")
                bld.AppendLine("       TipoRecebimento.Fl_eCartaFrete,")
                bld.AppendLine("       TipoRecebimento.Fl_eCheque,")
                bld.AppendLine("       TipoRecebimento.Fl_eChequeTroco,")
                bld.AppendLine("       TipoRecebimento.Fl_eChequeTrocoRetornado,")
                bld.AppendLine("       TipoRecebimento.Cd_ModoAutorizacaoRecebimento,")
                bld.AppendLine("       TipoRecebimento.Fl_eTransferenciaBanco,")
                bld.AppendLine("       TipoRecebimento.Fl_eValeTrocoCartaFrete,")
                bld.AppendLine("       TipoRecebimento.Fl_PermitidoTroco,")
                bld.AppendLine("       TipoRecebimento.Fl_PermitirTrocoNaVenda,")
                bld.AppendLine("       TipoRecebimento.Fl_SomarNoFaturamento,")
                bld.AppendLine("       TipoRecebimento.Ic_eGeradoDeTefOuTecban,")
                bld.AppendLine("       TipoRecebimento.Ic_EHaverEmitido,")
                bld.AppendLine("       TipoRecebimento.Ic_EHaverRecebido,")
                bld.AppendLine("       TipoRecebimento.Ic_EResgateFidelidade,")
                bld.AppendLine("       TipoRecebimento.Ic_ExigirRecebimentoMesmoValorCompra,")
                bld.AppendLine("       TipoRecebimento.Ic_PermitirSomenteUmCombustivelPorCupom,")
                bld.AppendLine("       TipoRecebimento.Ic_Sincronizado,")
                bld.AppendLine("       TipoRecebimento.Nm_Mensagem,")
                bld.AppendLine("       TipoRecebimento.Ic_AceitoPOS,")
                bld.AppendLine("       UPPER(TipoRecebimento.Nm_TipoRecebimento) As Nm_TipoRecebimento,")
                bld.AppendLine("       TipoRecebimento.No_ChecksumPAF,")
                bld.AppendLine("       TipoRecebimento.No_SequenciaColunaRelatorioRecebimentos,")
                bld.AppendLine("       TipoRecebimento.No_TipoPagamento,")
                bld.AppendLine("       TipoRecebimento.No_TipoVencimento,")
                bld.AppendLine("       TipoRecebimento.Vl_AdmitidoDiferencaValorCompraERecebimento,")
                bld.AppendLine("       TipoRecebimento.No_FormaPagamentoNfe,")
                bld.AppendLine("       TipoRecebimento.No_TipoIntegracaoRecebimento")
                ' Fl_DisCobranca still has to be 1, so a carta frete method with Fl_DisCobranca 0
                ' is not listed for Ecf.
                bld.AppendLine("FROM   TipoRecebimento")
                bld.AppendLine("WHERE  TipoRecebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
                bld.AppendLine("       And TipoRecebimento.Fl_DisCobranca = 1")
                bld.AppendLine("	   And TipoRecebimento.Cd_TipoRecebimento <> ").Append(5)
                ' The mode and cheque flags are ignored here, as in the DFe carta frete list.
                bld.AppendLine("	   And IsNull(TipoRecebimento.Fl_eCartaFrete,0) <> 0")

            ElseIf DsTipoRecebimento = "HAVER" Then
                bld.AppendLine("SELECT ")
                bld.AppendLine("       TipoRecebimento.Cd_AdministradoraFidelidade,")
                bld.AppendLine("       TipoRecebimento.Cd_BandeiraCartao,")
                bld.AppendLine("       TipoRecebimento.Cd_GrupoTipoRecebimento,")
                bld.AppendLine("       TipoRecebimento.Cd_TipoRecebimento,")
                bld.AppendLine("       TipoRecebimento.Ds_CadastroECF,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDataAtual,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDataFutura,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDataPassada,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarDuplicidade,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarValorNegativo,")
                bld.AppendLine("       TipoRecebimento.Fl_AceitarValorPositivo,")
                bld.AppendLine("       TipoRecebimento.Fl_AvisarParaAnotaNumero,")
                bld.AppendLine("       TipoRecebimento.Fl_DigAgencia,")
                bld.AppendLine("       TipoRecebimento.Fl_DigBanco,")
                bld.AppendLine("       TipoRecebimento.Fl_DigCmc7,")
                bld.AppendLine("       TipoRecebimento.Fl_DigConta,")
                bld.AppendLine("       TipoRecebimento.Fl_DigNumero,")
                bld.AppendLine("       TipoRecebimento.Fl_DigOperacao,")
                bld.AppendLine("       TipoRecebimento.Fl_DisCobranca,")
                bld.AppendLine("       TipoRecebimento.Fl_DisParaSuprimento,")
                bld.AppendLine("       TipoRecebimento.Fl_eCartaFrete,")
                bld.AppendLine("       TipoRecebimento.Fl_eCheque,")
                bld.AppendLine("       TipoRecebimento.Fl_eChequeTroco,")
                bld.AppendLine("       TipoRecebimento.Fl_eChequeTrocoRetornado,")
                bld.AppendLine("       TipoRecebimento.Cd_ModoAutorizacaoRecebimento,")
                bld.AppendLine("       TipoRecebimento.Fl_eTransferenciaBanco,")
                bld.AppendLine("       TipoRecebimento.Fl_eValeTrocoCartaFrete,")
                bld.AppendLine("       TipoRecebimento.Fl_PermitidoTroco,")
                bld.AppendLine("       TipoRecebimento.Fl_PermitirTrocoNaVenda,")
                bld.AppendLine("       TipoRecebimento.Fl_SomarNoFaturamento,")
                bld.AppendLine("       TipoRecebimento.Ic_eGeradoDeTefOuTecban,")
                bld.AppendLine("       TipoRecebimento.Ic_EHaverEmitido,")
                bld.AppendLine("       TipoRecebimento.Ic_EHaverRecebido,")
                bld.AppendLine("       TipoRecebimento.Ic_EResgateFidelidade,")
                bld.AppendLine("       TipoRecebimento.Ic_ExigirRecebimentoMesmoValorCompra,")
                bld.AppendLine("       TipoRecebimento.Ic_PermitirSomenteUmCombustivelPorCupom,")
                bld.AppendLine("       TipoRecebimento.Ic_Sincronizado,")
                bld.AppendLine("       TipoRecebimento.Nm_Mensagem,")
                bld.AppendLine("       TipoRecebimento.Ic_AceitoPOS,")
                bld.AppendLine("       UPPER(TipoRecebimento.Nm_TipoRecebimento) As Nm_TipoRecebimento,")
                bld.AppendLine("       TipoRecebimento.No_ChecksumPAF,")
                bld.AppendLine("       TipoRecebimento.No_SequenciaColunaRelatorioRecebimentos,")
                bld.AppendLine("       TipoRecebimento.No_TipoPagamento,")
                bld.AppendLine("       TipoRecebimento.No_TipoVencimento,")
                bld.AppendLine("       TipoRecebimento.Vl_AdmitidoDiferencaValorCompraERecebimento,")
                bld.AppendLine("       TipoRecebimento.No_FormaPagamentoNfe,")
                bld.AppendLine("       TipoRecebimento.No_TipoIntegracaoRecebimento")
                bld.AppendLine("FROM   TipoRecebimento")
                bld.AppendLine("WHERE  TipoRecebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
                bld.AppendLine("       And TipoRecebimento.Fl_DisCobranca = 1")
                bld.AppendLine("	   And TipoRecebimento.Cd_TipoRecebimento <> ").Append(5)
                ' As in the DFe haver list, only Ic_EHaverRecebido decides; the mode and the other
                ' flags are not tested.
                bld.AppendLine("	   And IsNull(Ic_EHaverRecebido,0) <> 0")

            End If
        Else
            ' Covers the same cases as the Throw in _verificarQtTipoDeRecebimentoSQL.
            Throw New Exception("Não foi informado CdTipoVenda e nem o OrigemRecebimento")
        End If


        ' When DsTipoRecebimento matched no branch, nothing was appended and this returns an empty
        ' string.
        Return bld.ToString


    End Function
    ''' <summary>
    ''' Returns each method code and name once, sorted by name. Distinct collapses the duplicates
    ''' that occur when a method matches several TipoVenda rows. The name comes back as stored, not
    ''' upper-cased.
    ''' </summary>
    Friend Shared Function _obterTipoRecebimentoSQL(ByVal CdPessoaUsuaria As Integer) As String
        ' Only @CdPessoaUsuaria needs binding.
        Dim bld As New System.Text.StringBuilder

        bld.AppendLine("SELECT   Distinct")
        bld.AppendLine("         TipoRecebimento.Cd_TipoRecebimento")
        bld.AppendLine("        ,TipoRecebimento.Nm_TipoRecebimento")
        bld.AppendLine("FROM     TipoVenda")
        bld.AppendLine("         INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = TipoVenda.Cd_PessoaUsuaria")
        ' The join keeps only methods whose own Cd_TipoVenda matches a TipoVenda row of the same
        ' PessoaUsuaria; a method with no such sale type is left out.
        bld.AppendLine("                                                      And TipoRecebimento.Cd_TipoVenda = TipoVenda.Cd_TipoVenda")
        bld.AppendLine("WHERE    TipoRecebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' The order follows the stored name under the column's collation. Distinct applies to the
        ' code and name pair, so two methods that share a name both appear.
        bld.AppendLine("ORDER BY TipoRecebimento.Nm_TipoRecebimento")

        Return bld.ToString

    End Function
    Friend Shared Function _verificarSeTipoRecebimentoEChequeTrocoSQL(ByVal CdTipoRecebimento As Integer) As String

        Dim bld As New System.Text.StringBuilder

        bld.AppendLine("Select Cd_TipoRecebimento")
        bld.AppendLine("From   TipoRecebimento")
        bld.AppendLine("Where  Fl_eChequeTroco = 1")
        ' An empty result means either that no method has this key pair or that its flag is not 1.
        ' The text cannot tell the two cases apart.
        bld.AppendLine("       And TipoRecebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        bld.AppendLine("       And Cd_TipoRecebimento = @CdTipoRecebimento")

        Return bld.ToString

    End Function
    ''' <summary>
    ''' Returns a row only when Fl_eCartaFrete is exactly 1 for the bound key pair; NULL or 0 gives
    ''' no row.
    ''' </summary>
    Friend Shared Function _verificarSeTipoRecebimentoECartaFreteSQL() As String

        Dim bld As New System.Text.StringBuilder

        bld.AppendLine("Select Cd_TipoRecebimento")
        bld.AppendLine("From   TipoRecebimento")
        ' As with the cheque check, an empty result cannot tell a missing method from one whose
        ' flag is 0; _existeSQLSelect tells them apart.
        bld.AppendLine("Where  Fl_eCartaFrete = 1")
        bld.AppendLine("       And TipoRecebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        bld.AppendLine("        And Cd_TipoRecebimento = @CdTipoRecebimento")

        Return bld.ToString

    End Function
    ''' <summary>
    ''' Returns a row only when Ic_EHaverRecebido is exactly 1. Both overloads of this name return
    ''' identical text.
    ''' </summary>
    Friend Shared Function _verificarSeTipoRecebimentoEHaverRecebidoSQL(ByVal CdTipoRecebimento As Integer) As String

        Dim bld As New System.Text.StringBuilder

        bld.AppendLine("Select Cd_TipoRecebimento")
        bld.AppendLine("From   TipoRecebimento")
        ' Ic_EHaverRecebido = 1 is stricter than the IsNull(...,0) <> 0 test of the HAVER list and
        ' count. A method stored with 2 is listed as haver but gives no row here.
        bld.AppendLine("Where  Ic_EHaverRecebido = 1")
        bld.AppendLine("        And TipoRecebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        bld.AppendLine("        And Cd_TipoRecebimento = @CdTipoRecebimento")

        Return bld.ToString

    End Function

    Friend Shared Function _verificarSeTipoRecebimentoEHaverRecebidoSQL() As String

        Dim bld As New System.Text.StringBuilder

        bld.AppendLine("Select Cd_TipoRecebimento")
        bld.AppendLine("From   TipoRecebimento")
        bld.AppendLine("Where  Ic_EHaverRecebido = 1")
        bld.AppendLine("        And TipoRecebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        bld.AppendLine("        And Cd_TipoRecebimento = @CdTipoRecebimento")

        Return bld.ToString

    End Function
    ''' <summary>
    ''' Returns a row only when Ic_EHaverEmitido is exactly 1 for the bound key pair.
    ''' </summary>
    Friend Shared Function _verificarSeTipoRecebimentoEHaverEmitidoSQL() As String

        Dim bld As New System.Text.StringBuilder

        bld.AppendLine("Select Cd_TipoRecebimento")
        bld.AppendLine("From   TipoRecebimento")
        ' A method with both Ic_EHaverEmitido and Ic_EHaverRecebido at 1 returns a row both here
        ' and from _verificarSeTipoRecebimentoEHaverRecebidoSQL.
        bld.AppendLine("Where  Ic_EHaverEmitido = 1")
        bld.AppendLine("        And TipoRecebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        bld.AppendLine("        And Cd_TipoRecebimento = @CdTipoRecebimento")

        Return bld.ToString

    End Function

    ''' <summary>
    ''' Finds methods by authorization mode; mode 5, for example, is the one counted under
    ''' QtRecebimentoSITEF. Several methods may share a mode. There is no ORDER BY, so which row
    ''' comes first is not fixed. No row means the PessoaUsuaria has no method with that mode.
    ''' </summary>
    Friend Shared Function _obterTipoRecebimentoGenericoTEFSQL() As String

        Dim bld As New System.Text.StringBuilder

        ' Only Cd_TipoRecebimento is returned, so a caller that needs more of the method loads it
        ' through _obterSQLSelect or _existeSQLSelect.
        bld.AppendLine("Select Cd_TipoRecebimento")
        bld.AppendLine("From   TipoRecebimento")
        ' The mode is compared without IsNull, so methods whose mode is NULL are never found, even
        ' when 0 is passed.
        bld.AppendLine("Where  Cd_ModoAutorizacaoRecebimento = @NoModoAutorizacaoRecebimento")
        ' Both @NoModoAutorizacaoRecebimento and @CdPessoaUsuaria need binding; the mode
        ' parameter's name does not follow the column's Cd_ prefix.
        bld.AppendLine("        And TipoRecebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")

        Return bld.ToString

    End Function

    ''' <summary>
    ''' Lists each method with at least one receipt in the given cash register whose No_Sangria is
    ''' NULL or 0. Distinct returns each method once, however many receipts it has.
    ''' </summary>
    Friend Shared Function _consultarTipoRecebimentoComSangriaPendenteSQL() As String

        Dim bld As New System.Text.StringBuilder

        ' Distinct applies to the code and name pair, so each method appears once even when it has
        ' many pending receipts.
        bld.AppendLine("Select Distinct")
        bld.AppendLine("       TipoRecebimento.Cd_TipoRecebimento,")
        bld.AppendLine("       TipoRecebimento.Nm_TipoRecebimento")
        ' Starting from Recebimento means a method with no receipt in this cash register never
        ' appears, whatever its flags.
        bld.AppendLine("From   Recebimento")
        bld.AppendLine("       INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        bld.AppendLine("                                  And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        bld.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' @CdCaixa must be bound in addition to @CdPessoaUsuaria.
        bld.AppendLine("       And Recebimento.Cd_Caixa = @CdCaixa")
        ' IsNull turns a NULL No_Sangria into 0, so NULL and 0 both count as pending; any other
        ' value excludes the receipt.
        bld.AppendLine("       And IsNull(Recebimento.No_Sangria,0) = 0")
        ' Zero and negative receipts never make a method appear, even when their No_Sangria is
        ' empty.
        bld.AppendLine("       And Recebimento.Vl_Recebimento > 0")
        ' The rows are ordered by the stored name, not upper-cased, so the order follows the
        ' column's collation.
        bld.AppendLine("ORDER BY TipoRecebimento.Nm_TipoRecebimento")

        Return bld.ToString

    End Function


End Class
