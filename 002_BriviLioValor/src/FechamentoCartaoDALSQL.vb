Friend Class FechamentoCartaoDALSQL

    ''' <summary>
    ''' SQL para consultar o Identificador do FechamentoCartao.
    ''' </summary>
    ''' <returns>String do SQL.</returns>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        ' The batch holds two statements, a SELECT that reads the current counter and an UPDATE
        ' that raises it by one, so both must go in the same command for the value read to be
        ' consumed; because the read comes first, the caller gets the value from before the
        ' increment.
        Dim instSQL As New Text.StringBuilder
        ' The identifier is built as text and not by arithmetic: the counter's digits are followed
        ' by Parametro.No_BD's digits, then the result is converted to integer, so counter 125
        ' with No_BD 3 gives '1253' and then 1253; if the joined digits exceed the integer range,
        ' SQL Server raises a conversion error.
        instSQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        ' Listing both tables with no join condition is a cross join, so the SELECT returns one
        ' row for each Parametro row that pairs with the counter row.
        instSQL.AppendLine("FROM    SequenciadorGeral, Parametro")
        instSQL.AppendLine("WHERE   Nm_Atributo = 'Cd_FechamentoCartao'")
        instSQL.AppendLine("UPDATE SequenciadorGeral ")
        instSQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        instSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_FechamentoCartao'")

        Return instSQL.ToString()

    End Function

    ''' <summary>
    ''' Obtém o SQL select, dependendo da CdFechamentoCartao.
    ''' </summary>
    ''' <param name="CdFechamentoCartao">Código do FechamentoCartao.</param>
    ''' <param name="CdPessoaUsuaria">Código da Pessoa Usuária.</param>
    ''' <param name="NmAdministradoraCartao">Nome da Administradora de Cartão.</param>
    ''' <param name="DtInicial">Data Inicial de Fechamento do Cartão.</param>
    ''' <param name="DtFinal">Data Final de Fechamento do Cartão.</param>
    ''' <returns>String do SQL.</returns>
    Friend Shared Function _consultarSQLSelect(Optional CdFechamentoCartao As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional NmAdministradoraCartao As String = "", Optional DtInicial As Date = Nothing, Optional DtFinal As Date = Nothing) As String

        ' Each optional argument left at its default (0, empty string, Nothing) adds no condition,
        ' and the local flag Where decides whether a condition opens the WHERE clause or is joined
        ' with And.
        Dim instSQL As New Text.StringBuilder
        instSQL.AppendLine("SELECT ")
        instSQL.AppendLine("       FechamentoCartao.Cd_AdministradoraCartao,")
        instSQL.AppendLine("       FechamentoCartao.Cd_FechamentoCartao,")
        instSQL.AppendLine("       FechamentoCartao.Cd_PessoaUsuaria,")
        instSQL.AppendLine("       FechamentoCartao.Dt_FechamentoCartao,")
        instSQL.AppendLine("       Pessoa.Nm_Pessoa As Nm_AdministradoraCartao,")
        instSQL.AppendLine("       FechamentoCartao.Ic_Sincronizado,")
        ' BINARY_CHECKSUM(*) here covers every column of the three joined tables;
        ' _obterNoCheckSumSQLSelect uses the same expression over the same joins, so an unchanged
        ' row gives the same value in both queries.
        instSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        instSQL.AppendLine("FROM   FechamentoCartao")
        instSQL.AppendLine("       INNER JOIN AdministradoraCartao ON AdministradoraCartao.Cd_AdministradoraCartao = FechamentoCartao.Cd_AdministradoraCartao")
        ' Pessoa is joined on the administrator code, so Nm_AdministradoraCartao is that person's
        ' name; because the joins are inner, a closing whose administrator has no
        ' AdministradoraCartao or Pessoa row is not returned.
        instSQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = AdministradoraCartao.Cd_AdministradoraCartao")

        ' A VB Boolean starts as False, so the first condition added writes WHERE and every later
        ' one writes And; with CdPessoaUsuaria = 5 and a name pattern, the text becomes WHERE
        ' ...Cd_PessoaUsuaria=@CdPessoaUsuaria And Pessoa.Nm_Pessoa Like @NmAdministradoraCartao.
        Dim Where As Boolean

        ' A code of 0 means no filter, so a real code of 0 cannot be searched for through this
        ' method.
        If CdFechamentoCartao <> 0 Then
            If Not Where Then
                instSQL.AppendLine("WHERE    ")
                Where = True
            Else
                instSQL.AppendLine("         And ")
            End If
            instSQL.AppendLine("FechamentoCartao.Cd_FechamentoCartao=@CdFechamentoCartao")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not Where Then
                instSQL.AppendLine("WHERE    ")
                Where = True
            Else
                instSQL.AppendLine("         And ")
            End If
            instSQL.AppendLine("FechamentoCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' In VB, comparing a string with <> treats Nothing as equal to String.Empty, so both
        ' Nothing and "" skip the name filter.
        If NmAdministradoraCartao <> String.Empty Then
            If Not Where Then
                instSQL.AppendLine("WHERE    ")
                Where = True
            Else
                instSQL.AppendLine("         And ")
            End If
            ' No wildcards are added here; a partial match only works if the caller includes % in
            ' the bound value.
            instSQL.AppendLine("Pessoa.Nm_Pessoa Like @NmAdministradoraCartao")
        End If

        ' A Date left as Nothing is Date.MinValue; the range is applied only when both ends are
        ' set, so supplying just one of them leaves dates unfiltered.
        If DtInicial <> Nothing AndAlso DtFinal <> Nothing Then
            If Not Where Then
                instSQL.AppendLine("WHERE    ")
                Where = True
            Else
                instSQL.AppendLine("         And ")
            End If
            ' Converting to Date drops the time of day, and BETWEEN includes both ends, so a
            ' closing at 14:30 on DtFinal is still returned.
            instSQL.AppendLine("CONVERT(Date, FechamentoCartao.Dt_FechamentoCartao) Between @DtInicial And @DtFinal")
        End If

        Return instSQL.ToString()

    End Function

    ''' <summary>
    ''' SQL para consultar o FechamentoCartao.
    ''' </summary>
    ''' <param name="CdFechamentoCartao">Código do FechamentoCartao.</param>
    ''' <param name="CdPessoaUsuaria">Código da Pessoa Usuária.</param>
    ''' <returns>String do SQL.</returns>
    Friend Shared Function _obterSQLSelect(ByRef CdFechamentoCartao As Integer,
                                           ByRef CdPessoaUsuaria As Integer) As String

        ' Returns the same columns and joins as _consultarSQLSelect, filtered only by closing and
        ' user; the ByRef arguments are only read here, and Ic_Sincronizado comes before
        ' Nm_AdministradoraCartao, which matters only to readers that use column positions.
        Dim instSQL As New Text.StringBuilder
        instSQL.AppendLine("Select ")
        instSQL.AppendLine("       FechamentoCartao.Cd_AdministradoraCartao,")
        instSQL.AppendLine("       FechamentoCartao.Cd_FechamentoCartao,")
        instSQL.AppendLine("       FechamentoCartao.Cd_PessoaUsuaria,")
        instSQL.AppendLine("       FechamentoCartao.Dt_FechamentoCartao,")
        instSQL.AppendLine("       FechamentoCartao.Ic_Sincronizado,")
        instSQL.AppendLine("       Pessoa.Nm_Pessoa As Nm_AdministradoraCartao,")
        instSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        instSQL.AppendLine("FROM   FechamentoCartao")
        instSQL.AppendLine("       INNER JOIN AdministradoraCartao On AdministradoraCartao.Cd_AdministradoraCartao = FechamentoCartao.Cd_AdministradoraCartao")
        instSQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = AdministradoraCartao.Cd_AdministradoraCartao")

        Dim Where As Boolean

        ' With both arguments 0 no WHERE is written, and the query returns all closings of all
        ' users.
        If CdFechamentoCartao <> 0 Then
            If Not Where Then
                instSQL.AppendLine("WHERE    ")
                Where = True
            Else
                instSQL.AppendLine("         And ")
            End If
            instSQL.AppendLine("FechamentoCartao.Cd_FechamentoCartao=@CdFechamentoCartao")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not Where Then
                instSQL.AppendLine("WHERE    ")
                Where = True
            Else
                instSQL.AppendLine("         And ")
            End If
            instSQL.AppendLine("FechamentoCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return instSQL.ToString()

    End Function

    ''' <summary>
    ''' SQL para verificar se existe um FechamentoCartao.
    ''' </summary>
    ''' <param name="CdFechamentoCartao">Código do FechamentoCartao.</param>
    ''' <param name="CdPessoaUsuaria">Código da Pessoa Usuária.</param>
    ''' <returns>String do SQL.</returns>
    Friend Shared Function _existeSQLSelect(ByRef CdFechamentoCartao As Integer,
                                            ByRef CdPessoaUsuaria As Integer) As String

        ' No joins are used, so a closing whose administrator has no AdministradoraCartao or
        ' Pessoa row is still found here, even though the joined selects leave it out.
        Dim instSQL As New Text.StringBuilder
        instSQL.AppendLine("Select ")
        instSQL.AppendLine("       FechamentoCartao.Cd_PessoaUsuaria,")
        instSQL.AppendLine("       FechamentoCartao.Cd_AdministradoraCartao,")
        instSQL.AppendLine("       FechamentoCartao.Cd_FechamentoCartao,")
        instSQL.AppendLine("       FechamentoCartao.Dt_FechamentoCartao,")
        instSQL.AppendLine("       FechamentoCartao.Ic_Sincronizado")
        ' No checksum column is selected, so the result of this query can only confirm whether a
        ' row exists and read its base columns.
        instSQL.AppendLine("FROM   FechamentoCartao")

        Dim Where As Boolean

        If CdFechamentoCartao <> 0 Then
            If Not Where Then
                instSQL.AppendLine("WHERE    ")
                Where = True
            Else
                instSQL.AppendLine("         And ")
            End If
            instSQL.AppendLine("FechamentoCartao.Cd_FechamentoCartao=@CdFechamentoCartao")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not Where Then
                instSQL.AppendLine("WHERE    ")
                Where = True
            Else
                instSQL.AppendLine("         And ")
            End If
            instSQL.AppendLine("FechamentoCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return instSQL.ToString()

    End Function

    ''' <summary>
    ''' SQL para consultar o No_CheckSum da Tabela FechamentoCartao.
    ''' </summary>
    ''' <param name="CdFechamentoCartao">Código do FechamentoCartao.</param>
    ''' <param name="CdPessoaUsuaria">Código da Pessoa Usuária.</param>
    ''' <returns>String do SQL.</returns>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdFechamentoCartao As Integer,
                                                     ByRef CdPessoaUsuaria As Integer) As String

        ' Selects only the checksum, with joins and filters that mirror _obterSQLSelect, so a new
        ' value can be compared with the No_CheckSum read earlier to see whether any joined column
        ' has changed.
        Dim instSQL As New Text.StringBuilder
        instSQL.AppendLine("Select ")
        instSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        instSQL.AppendLine("FROM   FechamentoCartao")
        instSQL.AppendLine("       INNER JOIN AdministradoraCartao On AdministradoraCartao.Cd_AdministradoraCartao = FechamentoCartao.Cd_AdministradoraCartao")
        instSQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = AdministradoraCartao.Cd_AdministradoraCartao")

        Dim Where As Boolean

        If CdFechamentoCartao <> 0 Then
            If Not Where Then
                instSQL.AppendLine("WHERE    ")
                Where = True
            Else
                instSQL.AppendLine("         And ")
            End If
            instSQL.AppendLine("FechamentoCartao.Cd_FechamentoCartao=@CdFechamentoCartao")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not Where Then
                instSQL.AppendLine("WHERE    ")
                Where = True
            Else
                instSQL.AppendLine("         And ")
            End If
            instSQL.AppendLine("FechamentoCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return instSQL.ToString()

    End Function

    ''' <summary>
    ''' SQL para adicionar um Item em FechamentoCartao.
    ''' </summary>
    ''' <returns>String do SQL.</returns>
    Friend Shared Function _consultarSQLInsert() As String

        ' Cd_FechamentoCartao is not generated by the insert; the caller supplies it, for example
        ' a value obtained through _consultarSQLSelectIdentificador.
        Dim instSQL As New Text.StringBuilder
        instSQL.AppendLine("INSERT INTO FechamentoCartao")
        instSQL.AppendLine("           (Cd_AdministradoraCartao")
        instSQL.AppendLine("           ,Cd_FechamentoCartao")
        instSQL.AppendLine("           ,Cd_PessoaUsuaria")
        instSQL.AppendLine("           ,Dt_FechamentoCartao")
        instSQL.AppendLine("           ,Ic_Sincronizado)")
        instSQL.AppendLine("VALUES")
        ' Parameter names follow the column names with underscores, unlike the @CdFechamentoCartao
        ' style used by the select filters.
        instSQL.AppendLine("           (@Cd_AdministradoraCartao")
        instSQL.AppendLine("           ,@Cd_FechamentoCartao")
        instSQL.AppendLine("           ,@Cd_PessoaUsuaria")
        instSQL.AppendLine("           ,@Dt_FechamentoCartao")
        instSQL.AppendLine("           ,@Ic_Sincronizado)")

        Return instSQL.ToString()

    End Function

    ''' <summary>
    ''' SQL para alterar um FechamentoCartao.
    ''' </summary>
    ''' <returns>String do SQL.</returns>
    Friend Shared Function _consultarSQLUpdate() As String

        ' The key pair Cd_FechamentoCartao and Cd_PessoaUsuaria appears only in WHERE, so this
        ' statement cannot change a key; a key that matches no row updates zero rows without an
        ' error.
        Dim instSQL As New Text.StringBuilder
        instSQL.AppendLine("Update FechamentoCartao")
        instSQL.AppendLine("Set    Cd_AdministradoraCartao = @Cd_AdministradoraCartao")
        instSQL.AppendLine("      ,Dt_FechamentoCartao = @Dt_FechamentoCartao")
        instSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        instSQL.AppendLine("WHERE  Cd_FechamentoCartao = @Cd_FechamentoCartao")
        instSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return instSQL.ToString()

    End Function

    ''' <summary>
    ''' SQL para remover um Item de FechamentoCartao.
    ''' </summary>
    ''' <returns>String do SQL.</returns>
    Friend Shared Function _consultarSQLDelete() As String

        ' Removes only the header row; installments, linked expense items and bank entries are not
        ' touched, while _excluirFechamentoCartaoSQL removes those as well.
        Dim instSQL As New Text.StringBuilder
        instSQL.AppendLine("DELETE ")
        instSQL.AppendLine("FROM   FechamentoCartao")
        instSQL.AppendLine("WHERE  Cd_FechamentoCartao = @Cd_FechamentoCartao")
        instSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return instSQL.ToString()

    End Function

#Region "Sincronização PAF-ECF"

    ''' <summary>
    ''' SQL para atualizar o CheckSum do Registro FechamentoCartao.
    ''' </summary>
    ''' <returns>String do SQL.</returns>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        ' The columns passed to BINARY_CHECKSUM are the administrator, closing and user codes and
        ' the closing date; Ic_Sincronizado is not among them.
        Dim instSQL As New Text.StringBuilder
        instSQL.AppendLine("Update FechamentoCartao")
        instSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Cd_AdministradoraCartao")
        instSQL.AppendLine("      ,Cd_FechamentoCartao")
        instSQL.AppendLine("      ,Cd_PessoaUsuaria")
        instSQL.AppendLine("      ,Dt_FechamentoCartao")

        Return instSQL.ToString()

    End Function

    ''' <summary>
    ''' SQL para Atualizar o CheckSum da Tabela.
    ''' </summary>
    ''' <returns>String do SQL.</returns>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        ' The value stored in CheckSumTabela for 'FechamentoCartao' is a row count of the table,
        ' not a hash of its contents.
        Dim instSQL As New Text.StringBuilder
        instSQL.AppendLine("UPDATE CheckSumTabela")
        instSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM FechamentoCartao")
        instSQL.AppendLine("WHERE  Nm_Tabela = 'FechamentoCartao'")

        Return instSQL.ToString()

    End Function

    ''' <summary>
    ''' SQL para validar o CheckSum da Tabela.
    ''' </summary>
    ''' <returns>String do SQL.</returns>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim instSQL As New Text.StringBuilder
        ' Qt_DiferencaCheckSum is the current row count minus the stored one, so 120 rows now
        ' against 118 stored gives 2, and 0 means the count has not changed; if no CheckSumTabela
        ' row exists, the subquery yields NULL and so does the difference.
        instSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        instSQL.AppendLine("                             FROM   CheckSumTabela")
        instSQL.AppendLine("                            WHERE  Nm_Tabela = 'FechamentoCartao') As Qt_DiferencaCheckSum")
        instSQL.AppendLine("FROMFechamentoCartao")

        Return instSQL.ToString()

    End Function

    ''' <summary>
    ''' SQL para validar o CheckSum do Registro FechamentoCartao.
    ''' </summary>
    ''' <returns>String do SQL.</returns>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        ' Uses the same checksum column list as _selectUpDateCheckSumDeRegistroPAFSQL, so the
        ' subtraction is zero when the stored No_ChecksumPAF equals the recomputed value.
        Dim instSQL As New Text.StringBuilder
        instSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Cd_AdministradoraCartao")
        instSQL.AppendLine("      ,Cd_FechamentoCartao")
        instSQL.AppendLine("      ,Cd_PessoaUsuaria")
        instSQL.AppendLine("      ,Dt_FechamentoCartao")

        Return instSQL.ToString()

    End Function

#End Region

#Region "Cartao de Credito"

    ''' <summary>
    ''' SQL para Excluir LanCCBancaria de Cartão de Crédito sem lançamento no banco.
    ''' </summary>
    ''' <returns>String do SQL.</returns>
    Friend Shared Function _consultarDataCreditoBancoSemLancamentoNoBancoSQL() As String

        ' The batch first deletes stale bank entries and then selects the credit dates still
        ' waiting for one, so a caller gets a date list only after the cleanup has run; both
        ' statements use @CdPessoaUsuaria.
        Dim instSQL As New Text.StringBuilder
        instSQL.AppendLine("DELETE   LanCCBancaria")
        instSQL.AppendLine("FROM     LanCCBancaria")
        instSQL.AppendLine("         INNER JOIN TipoLanCCBancaria On LanCCBancaria.Cd_TipoLanCCBancaria = TipoLanCCBancaria.Cd_TipoLanCCBancaria")
        ' The chain of LEFT JOINs together with the IS NULL test below acts as an anti-join: an
        ' entry survives the DELETE only if an installment references it and that installment's
        ' FechamentoCartaoBandeira and FechamentoCartao rows still exist.
        instSQL.AppendLine("         LEFT  JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        instSQL.AppendLine("                    And ParcelaFechamentoCartaoBandeira.No_LanCcBancaria = LanCcBancaria.No_LanCcBancaria")
        instSQL.AppendLine("         LEFT  JOIN FechamentoCartaoBandeira ON FechamentoCartaoBandeira.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
        instSQL.AppendLine("                    And FechamentoCartaoBandeira.Cd_FechamentoCartao = ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao")
        instSQL.AppendLine("                    And FechamentoCartaoBandeira.Cd_BandeiraCartao = ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao")
        instSQL.AppendLine("         LEFT  JOIN FechamentoCartao ON FechamentoCartao.Cd_PessoaUsuaria = FechamentoCartaoBandeira.Cd_PessoaUsuaria")
        instSQL.AppendLine("                    And FechamentoCartao.Cd_FechamentoCartao = FechamentoCartaoBandeira.Cd_FechamentoCartao")
        instSQL.AppendLine("WHERE    LanCCBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Reconciled entries are never deleted, and a NULL Ic_LancamentoFeitoPeloSistema counts as
        ' 0, so entries not marked as created by the system are kept as well.
        instSQL.AppendLine("         And LanCCBancaria.Ic_Conciliado = 0")
        instSQL.AppendLine("         And IsNull(LanCcBancaria.Ic_LancamentoFeitoPeloSistema,0) <> 0")
        instSQL.AppendLine("         And LanCcBancaria.Cd_TipoLanCCBancaria = 97") '---> Depósitos em ContaCorrente de Administradora de Cartao de Crédito
        ' This is true both when no installment references the entry and when the installment's
        ' brand or closing row is missing, because any failed LEFT JOIN leaves the closing columns
        ' NULL.
        instSQL.AppendLine("         And FechamentoCartao.Cd_FechamentoCartao IS NULL")
        ' The pattern matches the ' (ADM:' text that the detail queries below build into
        ' Ds_Historico, which narrows the DELETE to entries whose history carries that marker.
        instSQL.AppendLine("         And LanCCBancaria.Ds_Historico Like '%(ADM:%'")
        instSQL.AppendLine("")
        ' The second statement lists credit dates of installments that are not yet linked to a
        ' bank entry; each date fits the @DtCreditoBanco filter of
        ' _fechamentoCartaoSemLancamentoNoBancoSQL.
        instSQL.AppendLine("SELECT   ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco")
        instSQL.AppendLine("FROM     FechamentoCartao")
        instSQL.AppendLine("         INNER JOIN FechamentoCartaoBandeira ON FechamentoCartaoBandeira.Cd_PessoaUsuaria = FechamentoCartao.Cd_PessoaUsuaria")
        instSQL.AppendLine("                    And FechamentoCartaoBandeira.Cd_FechamentoCartao = FechamentoCartao.Cd_FechamentoCartao")
        instSQL.AppendLine("         INNER JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = FechamentoCartao.Cd_PessoaUsuaria")
        instSQL.AppendLine("                    And ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao = FechamentoCartao.Cd_FechamentoCartao")
        instSQL.AppendLine("                    And ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao = FechamentoCartaoBandeira.Cd_BandeiraCartao")
        instSQL.AppendLine("         INNER JOIN BandeiraCartao ON BandeiraCartao.Cd_PessoaUsuaria = FechamentoCartao.Cd_PessoaUsuaria")
        instSQL.AppendLine("                    And BandeiraCartao.Cd_AdministradoraCartao = FechamentoCartao.Cd_AdministradoraCartao")
        instSQL.AppendLine("                    And BandeiraCartao.Cd_BandeiraCartao = ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao")
        ' An inner join on Pessoa drops closings whose administrator has no Pessoa row, the same
        ' rule the detail queries apply.
        instSQL.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = FechamentoCartao.Cd_AdministradoraCartao")
        instSQL.AppendLine("         LEFT JOIN  ContratoAdministradoraCartao ON ContratoAdministradoraCartao.Cd_PessoaUsuaria = FechamentoCartao.Cd_PessoaUsuaria")
        instSQL.AppendLine("                    And ContratoAdministradoraCartao.Cd_AdministradoraCartao = FechamentoCartao.Cd_AdministradoraCartao")
        instSQL.AppendLine("         LEFT JOIN  BandeiraCartaoContratoEDI ON BandeiraCartaoContratoEDI.Cd_PessoaUsuaria = BandeiraCartao.Cd_PessoaUsuaria")
        instSQL.AppendLine("                    And BandeiraCartaoContratoEDI.Cd_BandeiraCartao = BandeiraCartao.Cd_BandeiraCartao")
        instSQL.AppendLine("         LEFT JOIN  ContratoEDI ON ContratoEDI.Cd_PessoaUsuaria = BandeiraCartaoContratoEDI.Cd_PessoaUsuaria")
        instSQL.AppendLine("                    And ContratoEDI.Cd_AdministradoraCartaoEDI = BandeiraCartaoContratoEDI.Cd_AdministradoraCartaoEDI")
        instSQL.AppendLine("                    And ContratoEDI.Cd_BandeiraCartaoEDI = BandeiraCartaoContratoEDI.Cd_BandeiraCartaoEDI")
        instSQL.AppendLine("WHERE    FechamentoCartao.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        instSQL.AppendLine("         And ParcelaFechamentoCartaoBandeira.No_LanCcBancaria IS NULL")
        ' An installment qualifies when its brand has no EDI contract link, or when the EDI
        ' contract started on or after the closing date; this mirrors the reconciliation query,
        ' which counts EDI summaries only from the contract start onward.
        instSQL.AppendLine("         And (BandeiraCartaoContratoEDI.Cd_AdministradoraCartaoEDI IS NULL")
        instSQL.AppendLine("              Or ContratoEDI.Dt_InicioUtilizacaoEDI >= FechamentoCartao.Dt_FechamentoCartao)")
        ' Style 103 reads the literal as day/month/year whatever the server's language setting, so
        ' installments credited before that fixed date are never listed.
        instSQL.AppendLine("         And ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco >= Convert(Date,'01/06/2017',103)")
        ' GROUP BY collapses installments that share the same credit date value into one row, and
        ' ORDER BY 1 sorts by the first selected column, ascending.
        instSQL.AppendLine("GROUP BY Dt_CreditoBanco")
        instSQL.AppendLine("ORDER BY 1")

        Return instSQL.ToString()

    End Function

    ''' <summary>
    ''' SQL para Consultar o Fechamento Cartão Sem Lançamento No Banco.
    ''' </summary>
    ''' <returns>String do SQL.</returns>
    Friend Shared Function _fechamentoCartaoSemLancamentoNoBancoSQL() As String

        ' Returns one row per unlinked installment whose credit falls on @DtCreditoBanco, shaped
        ' as the fields of a bank entry; the bank, agency and account come from a LEFT JOIN, so
        ' they are NULL when the administrator has no contract for the user.
        Dim instSQL As New Text.StringBuilder
        instSQL.AppendLine("SELECT FechamentoCartao.Cd_PessoaUsuaria,")
        instSQL.AppendLine("       ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao,")
        instSQL.AppendLine("       ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao,")
        instSQL.AppendLine("       ParcelaFechamentoCartaoBandeira.No_Parcela,")
        instSQL.AppendLine("       ContratoAdministradoraCartao.Cd_Banco,")
        instSQL.AppendLine("       ContratoAdministradoraCartao.Cd_Agencia,")
        instSQL.AppendLine("       ContratoAdministradoraCartao.Cd_Conta,")
        ' The type is returned as the string '97', the same type the cleanup DELETE in
        ' _consultarDataCreditoBancoSemLancamentoNoBancoSQL filters on.
        instSQL.AppendLine("       '97' As Cd_TipoLanCCBancaria,")
        instSQL.AppendLine("       Dt_CreditoBanco As Dt_LanPrevisto,")
        instSQL.AppendLine("       ParcelaFechamentoCartaoBandeira.Vl_Venda As Vl_Lancamento,")
        ' The fee is the sale value times the percentage, rounded to cents: Vl_Venda 123.45 at
        ' Tx_Administracao 2.5 gives 3.08625, which rounds to 3.09.
        instSQL.AppendLine("       Round(ParcelaFechamentoCartaoBandeira.Vl_Venda * BandeiraCartao.Tx_Administracao / 100,2) As Vl_Administracao,")
        instSQL.AppendLine("       BandeiraCartao.Tx_Administracao,")
        instSQL.AppendLine("       RTrim(BandeiraCartao.Nm_BandeiraCartao) As Nm_BandeiraCartao,")
        ' RTrim removes the padding before the texts are joined, so a brand 'X   ' and
        ' administrator 'Y  ' give 'X (ADM:Y)'; Substring keeps at most 200 characters.
        instSQL.AppendLine("       Substring(RTrim(BandeiraCartao.Nm_BandeiraCartao) + ' (ADM:' + RTrim(Pessoa.Nm_Pessoa) + ')',1,200) As Ds_Historico")
        instSQL.AppendLine("FROM   FechamentoCartao")
        instSQL.AppendLine("       INNER JOIN FechamentoCartaoBandeira ON FechamentoCartaoBandeira.Cd_PessoaUsuaria = FechamentoCartao.Cd_PessoaUsuaria")
        instSQL.AppendLine("                  And FechamentoCartaoBandeira.Cd_FechamentoCartao = FechamentoCartao.Cd_FechamentoCartao")
        instSQL.AppendLine("       INNER JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = FechamentoCartaoBandeira.Cd_PessoaUsuaria")
        instSQL.AppendLine("                  And ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao = FechamentoCartaoBandeira.Cd_FechamentoCartao")
        instSQL.AppendLine("                  And ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao = FechamentoCartaoBandeira.Cd_BandeiraCartao")
        instSQL.AppendLine("       INNER JOIN BandeiraCartao ON BandeiraCartao.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
        instSQL.AppendLine("                  And BandeiraCartao.Cd_AdministradoraCartao = FechamentoCartao.Cd_AdministradoraCartao")
        instSQL.AppendLine("                  And BandeiraCartao.Cd_BandeiraCartao = ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao")
        instSQL.AppendLine("       INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = FechamentoCartao.Cd_AdministradoraCartao")
        instSQL.AppendLine("       LEFT JOIN  ContratoAdministradoraCartao ON ContratoAdministradoraCartao.Cd_PessoaUsuaria = FechamentoCartao.Cd_PessoaUsuaria")
        instSQL.AppendLine("                  And ContratoAdministradoraCartao.Cd_AdministradoraCartao = FechamentoCartao.Cd_AdministradoraCartao")
        instSQL.AppendLine("       LEFT JOIN  BandeiraCartaoContratoEDI ON BandeiraCartaoContratoEDI.Cd_PessoaUsuaria = BandeiraCartao.Cd_PessoaUsuaria")
        instSQL.AppendLine("                  And BandeiraCartaoContratoEDI.Cd_BandeiraCartao = BandeiraCartao.Cd_BandeiraCartao")
        instSQL.AppendLine("       LEFT JOIN  ContratoEDI ON ContratoEDI.Cd_PessoaUsuaria = BandeiraCartaoContratoEDI.Cd_PessoaUsuaria")
        instSQL.AppendLine("                  And ContratoEDI.Cd_AdministradoraCartaoEDI = BandeiraCartaoContratoEDI.Cd_AdministradoraCartaoEDI")
        instSQL.AppendLine("                  And ContratoEDI.Cd_BandeiraCartaoEDI = BandeiraCartaoContratoEDI.Cd_BandeiraCartaoEDI")
        instSQL.AppendLine("WHERE  FechamentoCartao.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Only the stored value is reduced to a date, so if the parameter is bound as a date-time
        ' with a time other than midnight, no row matches.
        instSQL.AppendLine("       And Convert(Date,ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco) = @DtCreditoBanco")
        ' Installments already linked to a bank entry are left out, which keeps a rerun for the
        ' same date from returning rows that were already posted.
        instSQL.AppendLine("       And ParcelaFechamentoCartaoBandeira.No_LanCcBancaria IS NULL")
        instSQL.AppendLine("       And (BandeiraCartaoContratoEDI.Cd_AdministradoraCartaoEDI IS NULL")
        instSQL.AppendLine("            Or ContratoEDI.Dt_InicioUtilizacaoEDI >= FechamentoCartao.Dt_FechamentoCartao)")

        Return instSQL.ToString()

    End Function

    ''' <summary>
    ''' SQL para Consultar o Fechamento Cartão Com Lançamento No Banco.
    ''' </summary>
    ''' <returns>String do SQL.</returns>
    Friend Shared Function _fechamentoCartaoComLancamentoNoBancoSQL() As String

        ' Returns the same columns as _fechamentoCartaoSemLancamentoNoBancoSQL plus the linked
        ' entry number, for one closing and no credit-date filter, and covers only installments
        ' that are already linked.
        Dim instSQL As New Text.StringBuilder
        instSQL.AppendLine("SELECT FechamentoCartao.Cd_PessoaUsuaria,")
        instSQL.AppendLine("       ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao,")
        instSQL.AppendLine("       ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao,")
        instSQL.AppendLine("       ParcelaFechamentoCartaoBandeira.No_Parcela,")
        instSQL.AppendLine("       ContratoAdministradoraCartao.Cd_Banco,")
        instSQL.AppendLine("       ContratoAdministradoraCartao.Cd_Agencia,")
        instSQL.AppendLine("       ContratoAdministradoraCartao.Cd_Conta,")
        instSQL.AppendLine("       '97' As Cd_TipoLanCCBancaria,")
        instSQL.AppendLine("       Dt_CreditoBanco As Dt_LanPrevisto,")
        instSQL.AppendLine("       ParcelaFechamentoCartaoBandeira.Vl_Venda As Vl_Lancamento,")
        instSQL.AppendLine("       Round(ParcelaFechamentoCartaoBandeira.Vl_Venda * BandeiraCartao.Tx_Administracao / 100,2) As Vl_Administracao,")
        instSQL.AppendLine("       BandeiraCartao.Tx_Administracao,")
        instSQL.AppendLine("       RTrim(BandeiraCartao.Nm_BandeiraCartao) As Nm_BandeiraCartao,")
        instSQL.AppendLine("       Substring(RTrim(BandeiraCartao.Nm_BandeiraCartao) + ' (ADM:' + RTrim(Pessoa.Nm_Pessoa) + ')',1,200) As Ds_Historico,")
        instSQL.AppendLine("       ParcelaFechamentoCartaoBandeira.No_LanCcBancaria")
        instSQL.AppendLine("FROM   FechamentoCartao")
        instSQL.AppendLine("       INNER JOIN FechamentoCartaoBandeira ON FechamentoCartaoBandeira.Cd_PessoaUsuaria = FechamentoCartao.Cd_PessoaUsuaria")
        instSQL.AppendLine("                  And FechamentoCartaoBandeira.Cd_FechamentoCartao = FechamentoCartao.Cd_FechamentoCartao")
        instSQL.AppendLine("       INNER JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = FechamentoCartaoBandeira.Cd_PessoaUsuaria")
        instSQL.AppendLine("                  And ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao = FechamentoCartaoBandeira.Cd_FechamentoCartao")
        instSQL.AppendLine("                  And ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao = FechamentoCartaoBandeira.Cd_BandeiraCartao")
        instSQL.AppendLine("       INNER JOIN BandeiraCartao ON BandeiraCartao.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
        instSQL.AppendLine("                  And BandeiraCartao.Cd_AdministradoraCartao = FechamentoCartao.Cd_AdministradoraCartao")
        instSQL.AppendLine("                  And BandeiraCartao.Cd_BandeiraCartao = ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao")
        instSQL.AppendLine("       INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = FechamentoCartao.Cd_AdministradoraCartao")
        instSQL.AppendLine("       LEFT JOIN  ContratoAdministradoraCartao ON ContratoAdministradoraCartao.Cd_PessoaUsuaria = FechamentoCartao.Cd_PessoaUsuaria")
        instSQL.AppendLine("                  And ContratoAdministradoraCartao.Cd_AdministradoraCartao = FechamentoCartao.Cd_AdministradoraCartao")
        instSQL.AppendLine("       LEFT JOIN  BandeiraCartaoContratoEDI ON BandeiraCartaoContratoEDI.Cd_PessoaUsuaria = BandeiraCartao.Cd_PessoaUsuaria")
        instSQL.AppendLine("                  And BandeiraCartaoContratoEDI.Cd_BandeiraCartao = BandeiraCartao.Cd_BandeiraCartao")
        instSQL.AppendLine("       LEFT JOIN  ContratoEDI ON ContratoEDI.Cd_PessoaUsuaria = BandeiraCartaoContratoEDI.Cd_PessoaUsuaria")
        instSQL.AppendLine("                  And ContratoEDI.Cd_AdministradoraCartaoEDI = BandeiraCartaoContratoEDI.Cd_AdministradoraCartaoEDI")
        instSQL.AppendLine("                  And ContratoEDI.Cd_BandeiraCartaoEDI = BandeiraCartaoContratoEDI.Cd_BandeiraCartaoEDI")
        instSQL.AppendLine("WHERE  FechamentoCartao.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        instSQL.AppendLine("       And FechamentoCartao.Cd_FechamentoCartao = @CdFechamentoCartao")
        ' This is the exact opposite of the IS NULL test in the unlinked query, so for one closing
        ' each installment that passes the other conditions shows up in exactly one of the two.
        instSQL.AppendLine("       And ParcelaFechamentoCartaoBandeira.No_LanCcBancaria IS NOT NULL")
        instSQL.AppendLine("       And (BandeiraCartaoContratoEDI.Cd_AdministradoraCartaoEDI IS NULL")
        instSQL.AppendLine("            Or ContratoEDI.Dt_InicioUtilizacaoEDI >= FechamentoCartao.Dt_FechamentoCartao)")

        Return instSQL.ToString()

    End Function

    ''' <summary>
    ''' SQL para Consultar o FechamentoCartao Sem Lancamento Despesa.
    ''' </summary>
    ''' <returns>String do SQL.</returns>
    Friend Shared Function _dataFechamentoCartaoSemLancamentoDespesaSQL() As String

        ' Lists the closing dates that still have installments with no linked expense item, a
        ' rounded fee above one cent, and a credit date on or after the fixed cutoff; each date
        ' fits the @DtFechamentoCartao filter of _fechamentoCartaoSemLancamentoDespesaSQL.
        Dim instSQL As New Text.StringBuilder
        instSQL.AppendLine("SELECT   FechamentoCartao.Dt_FechamentoCartao")
        instSQL.AppendLine("FROM     FechamentoCartao")
        instSQL.AppendLine("         INNER JOIN FechamentoCartaoBandeira ON FechamentoCartaoBandeira.Cd_PessoaUsuaria = FechamentoCartao.Cd_PessoaUsuaria")
        instSQL.AppendLine("                    And FechamentoCartaoBandeira.Cd_FechamentoCartao = FechamentoCartao.Cd_FechamentoCartao")
        instSQL.AppendLine("         INNER JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = FechamentoCartao.Cd_PessoaUsuaria")
        instSQL.AppendLine("                    And ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao = FechamentoCartao.Cd_FechamentoCartao")
        instSQL.AppendLine("                    And ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao = FechamentoCartaoBandeira.Cd_BandeiraCartao")
        instSQL.AppendLine("         INNER JOIN BandeiraCartao ON BandeiraCartao.Cd_PessoaUsuaria = FechamentoCartao.Cd_PessoaUsuaria")
        instSQL.AppendLine("                    And BandeiraCartao.Cd_AdministradoraCartao = FechamentoCartao.Cd_AdministradoraCartao")
        instSQL.AppendLine("                    And BandeiraCartao.Cd_BandeiraCartao = ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao")
        instSQL.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = FechamentoCartao.Cd_AdministradoraCartao")
        instSQL.AppendLine("         LEFT JOIN  ContratoAdministradoraCartao ON ContratoAdministradoraCartao.Cd_PessoaUsuaria = FechamentoCartao.Cd_PessoaUsuaria")
        instSQL.AppendLine("                    And ContratoAdministradoraCartao.Cd_AdministradoraCartao = FechamentoCartao.Cd_AdministradoraCartao")
        instSQL.AppendLine("         LEFT JOIN  BandeiraCartaoContratoEDI ON BandeiraCartaoContratoEDI.Cd_BandeiraCartao = BandeiraCartao.Cd_BandeiraCartao")
        instSQL.AppendLine("         LEFT JOIN  ContratoEDI ON ContratoEDI.Cd_PessoaUsuaria = BandeiraCartaoContratoEDI.Cd_PessoaUsuaria")
        instSQL.AppendLine("                    And ContratoEDI.Cd_AdministradoraCartaoEDI = BandeiraCartaoContratoEDI.Cd_AdministradoraCartaoEDI")
        instSQL.AppendLine("                    And ContratoEDI.Cd_BandeiraCartaoEDI = BandeiraCartaoContratoEDI.Cd_BandeiraCartaoEDI")
        instSQL.AppendLine("WHERE    FechamentoCartao.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        instSQL.AppendLine("         And ParcelaFechamentoCartaoBandeira.Cd_SeqDespesa IS NULL")
        instSQL.AppendLine("         And (BandeiraCartaoContratoEDI.Cd_AdministradoraCartaoEDI IS NULL")
        instSQL.AppendLine("              Or ContratoEDI.Dt_InicioUtilizacaoEDI >= FechamentoCartao.Dt_FechamentoCartao)")
        instSQL.AppendLine("         And ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco >= Convert(Date,'01/06/2017',103)")
        ' The fee threshold applies after rounding: Vl_Venda 0.50 at 2% gives 0.01, which is not
        ' greater than 0.01 and is excluded, while 1.00 at 2% gives 0.02 and is included.
        instSQL.AppendLine("         And Round(ParcelaFechamentoCartaoBandeira.Vl_Venda * BandeiraCartao.Tx_Administracao / 100,2) > 0.01")
        ' Grouping is on the full Dt_FechamentoCartao value, while the detail query compares only
        ' its date part.
        instSQL.AppendLine("GROUP BY FechamentoCartao.Dt_FechamentoCartao")
        instSQL.AppendLine("ORDER BY 1")

        Return instSQL.ToString()

    End Function

    ''' <summary>
    ''' SQL para Consultar o Fechamento Cartão Sem Lancamento.
    ''' </summary>
    ''' <returns>String do SQL.</returns>
    Friend Shared Function _fechamentoCartaoSemLancamentoDespesaSQL() As String

        ' Returns the installments of the closings on @DtFechamentoCartao that still lack an
        ' expense item, with the rounded fee as Vl_Administracao; it uses the same fee threshold,
        ' null-expense and EDI conditions as the date query, but not its credit-date cutoff.
        Dim instSQL As New Text.StringBuilder
        instSQL.AppendLine("SELECT FechamentoCartao.Cd_PessoaUsuaria,")
        instSQL.AppendLine("       ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao,")
        instSQL.AppendLine("       ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao,")
        instSQL.AppendLine("       ParcelaFechamentoCartaoBandeira.No_Parcela,")
        instSQL.AppendLine("       '97' As Cd_TipoLanCCBancaria,")
        instSQL.AppendLine("       Dt_FechamentoCartao,")
        instSQL.AppendLine("       Round(ParcelaFechamentoCartaoBandeira.Vl_Venda * BandeiraCartao.Tx_Administracao / 100,2) As Vl_Administracao,")
        instSQL.AppendLine("       BandeiraCartao.Tx_Administracao,")
        instSQL.AppendLine("       RTrim(BandeiraCartao.Nm_BandeiraCartao) As Nm_BandeiraCartao,")
        instSQL.AppendLine("       Substring(RTrim(BandeiraCartao.Nm_BandeiraCartao) + ' (ADM:' + RTrim(Pessoa.Nm_Pessoa) + ')',1,200) As Ds_Historico,")
        instSQL.AppendLine("       ParcelaFechamentoCartaoBandeira.Cd_SeqDespesa,")
        instSQL.AppendLine("       ParcelaFechamentoCartaoBandeira.No_ItemDespesa")
        instSQL.AppendLine("FROM   FechamentoCartao")
        instSQL.AppendLine("       INNER JOIN FechamentoCartaoBandeira ON FechamentoCartaoBandeira.Cd_PessoaUsuaria = FechamentoCartao.Cd_PessoaUsuaria")
        instSQL.AppendLine("                  And FechamentoCartaoBandeira.Cd_FechamentoCartao = FechamentoCartao.Cd_FechamentoCartao")
        instSQL.AppendLine("       INNER JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = FechamentoCartaoBandeira.Cd_PessoaUsuaria")
        instSQL.AppendLine("                  And ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao = FechamentoCartaoBandeira.Cd_FechamentoCartao")
        instSQL.AppendLine("                  And ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao = FechamentoCartaoBandeira.Cd_BandeiraCartao")
        instSQL.AppendLine("       INNER JOIN BandeiraCartao ON BandeiraCartao.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
        instSQL.AppendLine("                  And BandeiraCartao.Cd_AdministradoraCartao = FechamentoCartao.Cd_AdministradoraCartao")
        instSQL.AppendLine("                  And BandeiraCartao.Cd_BandeiraCartao = ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao")
        instSQL.AppendLine("       INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = FechamentoCartao.Cd_AdministradoraCartao")
        instSQL.AppendLine("       LEFT JOIN  ContratoAdministradoraCartao ON ContratoAdministradoraCartao.Cd_PessoaUsuaria = FechamentoCartao.Cd_PessoaUsuaria")
        instSQL.AppendLine("                  And ContratoAdministradoraCartao.Cd_AdministradoraCartao = FechamentoCartao.Cd_AdministradoraCartao")
        instSQL.AppendLine("       LEFT JOIN  BandeiraCartaoContratoEDI ON BandeiraCartaoContratoEDI.Cd_BandeiraCartao = BandeiraCartao.Cd_BandeiraCartao")
        instSQL.AppendLine("       LEFT JOIN  ContratoEDI ON ContratoEDI.Cd_PessoaUsuaria = BandeiraCartaoContratoEDI.Cd_PessoaUsuaria")
        instSQL.AppendLine("                  And ContratoEDI.Cd_AdministradoraCartaoEDI = BandeiraCartaoContratoEDI.Cd_AdministradoraCartaoEDI")
        instSQL.AppendLine("                  And ContratoEDI.Cd_BandeiraCartaoEDI = BandeiraCartaoContratoEDI.Cd_BandeiraCartaoEDI")
        instSQL.AppendLine("WHERE  FechamentoCartao.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' The stored closing time is dropped before the comparison, so every closing on that
        ' calendar day is included.
        instSQL.AppendLine("       And Convert(Date,FechamentoCartao.Dt_FechamentoCartao) = @DtFechamentoCartao")
        instSQL.AppendLine("       And Round(ParcelaFechamentoCartaoBandeira.Vl_Venda * BandeiraCartao.Tx_Administracao / 100,2) > 0.01")
        instSQL.AppendLine("       And ParcelaFechamentoCartaoBandeira.Cd_SeqDespesa IS NULL")
        instSQL.AppendLine("       And (BandeiraCartaoContratoEDI.Cd_AdministradoraCartaoEDI IS NULL")
        instSQL.AppendLine("            Or ContratoEDI.Dt_InicioUtilizacaoEDI >= FechamentoCartao.Dt_FechamentoCartao)")

        Return instSQL.ToString()

    End Function

    ''' <summary>
    ''' SQL para Consultar o Fechamento Cartão Com Lançamento Despesa.
    ''' </summary>
    ''' <returns>String do SQL.</returns>
    Friend Shared Function _fechamentoCartaoComLancamentoDespesaSQL() As String

        ' Returns the installments of one closing that are already linked to an expense item;
        ' there is no fee threshold here, so linked rows are listed whatever their fee.
        Dim instSQL As New Text.StringBuilder
        instSQL.AppendLine("SELECT FechamentoCartao.Cd_PessoaUsuaria,")
        instSQL.AppendLine("       ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao,")
        instSQL.AppendLine("       ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao,")
        instSQL.AppendLine("       ParcelaFechamentoCartaoBandeira.No_Parcela,")
        instSQL.AppendLine("       '97' As Cd_TipoLanCCBancaria,")
        instSQL.AppendLine("       Dt_FechamentoCartao,")
        instSQL.AppendLine("       Round(ParcelaFechamentoCartaoBandeira.Vl_Venda * BandeiraCartao.Tx_Administracao / 100,2) As Vl_Administracao,")
        instSQL.AppendLine("       BandeiraCartao.Tx_Administracao,")
        instSQL.AppendLine("       RTrim(BandeiraCartao.Nm_BandeiraCartao) As Nm_BandeiraCartao,")
        instSQL.AppendLine("       Substring(RTrim(BandeiraCartao.Nm_BandeiraCartao) + ' (ADM:' + RTrim(Pessoa.Nm_Pessoa) + ')',1,200) As Ds_Historico,")
        instSQL.AppendLine("       ParcelaFechamentoCartaoBandeira.Cd_SeqDespesa,")
        instSQL.AppendLine("       ParcelaFechamentoCartaoBandeira.No_ItemDespesa")
        instSQL.AppendLine("FROM   FechamentoCartao")
        instSQL.AppendLine("       INNER JOIN FechamentoCartaoBandeira ON FechamentoCartaoBandeira.Cd_PessoaUsuaria = FechamentoCartao.Cd_PessoaUsuaria")
        instSQL.AppendLine("                  And FechamentoCartaoBandeira.Cd_FechamentoCartao = FechamentoCartao.Cd_FechamentoCartao")
        instSQL.AppendLine("       INNER JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = FechamentoCartaoBandeira.Cd_PessoaUsuaria")
        instSQL.AppendLine("                  And ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao = FechamentoCartaoBandeira.Cd_FechamentoCartao")
        instSQL.AppendLine("                  And ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao = FechamentoCartaoBandeira.Cd_BandeiraCartao")
        instSQL.AppendLine("       INNER JOIN BandeiraCartao ON BandeiraCartao.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
        instSQL.AppendLine("                  And BandeiraCartao.Cd_AdministradoraCartao = FechamentoCartao.Cd_AdministradoraCartao")
        instSQL.AppendLine("                  And BandeiraCartao.Cd_BandeiraCartao = ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao")
        instSQL.AppendLine("       INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = FechamentoCartao.Cd_AdministradoraCartao")
        instSQL.AppendLine("       LEFT JOIN  ContratoAdministradoraCartao ON ContratoAdministradoraCartao.Cd_PessoaUsuaria = FechamentoCartao.Cd_PessoaUsuaria")
        instSQL.AppendLine("                  And ContratoAdministradoraCartao.Cd_AdministradoraCartao = FechamentoCartao.Cd_AdministradoraCartao")
        instSQL.AppendLine("       LEFT JOIN  BandeiraCartaoContratoEDI ON BandeiraCartaoContratoEDI.Cd_BandeiraCartao = BandeiraCartao.Cd_BandeiraCartao")
        instSQL.AppendLine("       LEFT JOIN  ContratoEDI ON ContratoEDI.Cd_PessoaUsuaria = BandeiraCartaoContratoEDI.Cd_PessoaUsuaria")
        instSQL.AppendLine("                  And ContratoEDI.Cd_AdministradoraCartaoEDI = BandeiraCartaoContratoEDI.Cd_AdministradoraCartaoEDI")
        instSQL.AppendLine("                  And ContratoEDI.Cd_BandeiraCartaoEDI = BandeiraCartaoContratoEDI.Cd_BandeiraCartaoEDI")
        instSQL.AppendLine("WHERE  FechamentoCartao.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        instSQL.AppendLine("       And FechamentoCartao.Cd_FechamentoCartao = @CdFechamentoCartao")
        ' This is the opposite of the IS NULL test in _fechamentoCartaoSemLancamentoDespesaSQL.
        instSQL.AppendLine("       And ParcelaFechamentoCartaoBandeira.Cd_SeqDespesa IS NOT NULL")
        instSQL.AppendLine("       And (BandeiraCartaoContratoEDI.Cd_AdministradoraCartaoEDI IS NULL")
        instSQL.AppendLine("            Or ContratoEDI.Dt_InicioUtilizacaoEDI >= FechamentoCartao.Dt_FechamentoCartao)")

        Return instSQL.ToString()

    End Function

    ''' <summary>
    ''' SQL para consultar Associações de ParcelaFechamentoCartaoBandeira.
    ''' </summary>
    ''' <returns>String do SQL.</returns>
    Friend Shared Function _consultarParcelaFechamentoCartaoBandeiraAoLancamentoBancoSQL() As String

        ' Reads the link of one installment, identified by user, closing, brand and installment
        ' number.
        Dim instSQL As New Text.StringBuilder
        ' A NULL link comes back as 0, so 0 means not linked, while an empty result means the
        ' installment itself was not found.
        instSQL.AppendLine("SELECT   IsNull(No_LanCcBancaria,0) As No_LanCcBancaria")
        instSQL.AppendLine("FROM     ParcelaFechamentoCartaoBandeira")
        instSQL.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
        instSQL.AppendLine("         And Cd_FechamentoCartao = @CdFechamentoCartao")
        instSQL.AppendLine("         And Cd_BandeiraCartao = @CdBandeiraCartao")
        instSQL.AppendLine("         And No_Parcela = @NoParcela")

        Return instSQL.ToString()

    End Function

    ''' <summary>
    ''' SQL para Associar ParcelaFechamentoCartaoBandeira de FechamentoCartao ao LanCcBancaria.
    ''' </summary>
    ''' <returns>String do SQL.</returns>
    Friend Shared Function _associarParcelaFechamentoCartaoBandeiraAoLancamentoBancoSQL() As String

        ' Writes the bank entry number into one installment and replaces any value already there;
        ' _consultarParcelaFechamentoCartaoBandeiraAoLancamentoBancoSQL reads the current value.
        Dim instSQL As New Text.StringBuilder
        instSQL.AppendLine("Update ParcelaFechamentoCartaoBandeira")
        instSQL.AppendLine("Set    No_LanCcBancaria = @NoLanCcBancaria")
        instSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        instSQL.AppendLine("       And Cd_FechamentoCartao = @CdFechamentoCartao")
        instSQL.AppendLine("       And Cd_BandeiraCartao = @CdBandeiraCartao")
        instSQL.AppendLine("       And No_Parcela = @NoParcela")

        Return instSQL.ToString()

    End Function

    ''' <summary>
    ''' SQL para Consultar ParcelaFechamentoCartaoBandeira de FechamentoCartao do ItemDespesa.
    ''' </summary>
    ''' <returns>String do SQL.</returns>
    Friend Shared Function _consultarParcelaFechamentoCartaoBandeiraAoItemDespesaSQL() As String

        ' Only Cd_SeqDespesa is read, and a NULL becomes 0; No_ItemDespesa is not returned.
        Dim instSQL As New Text.StringBuilder
        instSQL.AppendLine("SELECT   IsNull(Cd_SeqDespesa,0) As Cd_SeqDespesa")
        instSQL.AppendLine("FROM     ParcelaFechamentoCartaoBandeira")
        instSQL.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
        instSQL.AppendLine("         And Cd_FechamentoCartao = @CdFechamentoCartao")
        instSQL.AppendLine("         And Cd_BandeiraCartao = @CdBandeiraCartao")
        instSQL.AppendLine("         And No_Parcela = @NoParcela")

        Return instSQL.ToString()

    End Function

    ''' <summary>
    ''' SQL para Associar ParcelaFechamentoCartaoBandeira de FechamentoCartao ao ItemDespesa.
    ''' </summary>
    ''' <returns>String do SQL.</returns>
    Friend Shared Function _associarParcelaFechamentoCartaoBandeiraAoItemDespesaSQL() As String

        ' Both columns are set together because _excluirFechamentoCartaoSQL finds the ItemDespesa
        ' to delete by matching user, Cd_SeqDespesa and No_ItemDespesa.
        Dim instSQL As New Text.StringBuilder
        instSQL.AppendLine("Update ParcelaFechamentoCartaoBandeira")
        instSQL.AppendLine("Set    Cd_SeqDespesa = @CdSeqDespesa")
        instSQL.AppendLine("      ,No_ItemDespesa = @NoItemDespesa")
        instSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        instSQL.AppendLine("       And Cd_FechamentoCartao = @CdFechamentoCartao")
        instSQL.AppendLine("       And Cd_BandeiraCartao = @CdBandeiraCartao")
        instSQL.AppendLine("       And No_Parcela = @NoParcela")

        Return instSQL.ToString()

    End Function

    ''' <summary>
    ''' SQL para Consultar se existem LancamentoBancario sobre ParcelaFechamentoCartaoBandeira que foi Conciliado.
    ''' </summary>
    ''' <returns>String do SQL.</returns>
    Friend Shared Function _existeLancamentoBancarioQueFoiConciliadoSQL() As String

        ' Returns one row for each bank entry linked to the closing's installments that has been
        ' reconciled; an empty result means none is reconciled.
        Dim instSQL As New Text.StringBuilder
        instSQL.AppendLine("SELECT LanCcBancaria.Cd_PessoaUsuaria")
        instSQL.AppendLine("FROM   FechamentoCartao")
        instSQL.AppendLine("       INNER JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = FechamentoCartao.Cd_PessoaUsuaria")
        instSQL.AppendLine("                  And ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao = FechamentoCartao.Cd_FechamentoCartao")
        instSQL.AppendLine("       INNER JOIN LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
        instSQL.AppendLine("                  And LanCcBancaria.No_LanCcBancaria = ParcelaFechamentoCartaoBandeira.No_LanCcBancaria")
        instSQL.AppendLine("WHERE  FechamentoCartao.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        instSQL.AppendLine("       And FechamentoCartao.Cd_FechamentoCartao = @CdFechamentoCartao")
        ' The deletion script removes linked bank entries with no check on Ic_Conciliado, so this
        ' query is the only place in this class that tests that flag before a closing is removed.
        instSQL.AppendLine("       And LanCcBancaria.Ic_Conciliado <> 0")

        Return instSQL.ToString()

    End Function

    ''' <summary>
    ''' SQL para Excluir FechamentoCartao do Banco.
    ''' </summary>
    ''' <returns>String do SQL.</returns>
    Friend Shared Function _excluirFechamentoCartaoSQL() As String

        ' The text opens no transaction, so if a later statement fails, earlier deletions stay
        ' unless the caller wraps the batch in one; the # table is scoped to the session and is
        ' dropped at the end.
        Dim instSQL As New Text.StringBuilder
        instSQL.AppendLine("--Guarda ParcelaFechamentoCartaoBandeira na tabela temporária, eles serão excluídos primeiro, depois serão necessários para localizar")
        instSQL.AppendLine("--Os ItemDespesa e LanCcBancaria Associado. Pelo fator de terem sido excluidos primeiro foi necessário guardar em tabela temporária")
        ' SELECT INTO creates the temporary table, so it fails if a table with that name is
        ' already present on the same connection, for example after an earlier run stopped before
        ' its DROP.
        instSQL.AppendLine("SELECT *")
        instSQL.AppendLine("INTO   #tempParcelaFechamentoCartaoBandeira")
        instSQL.AppendLine("FROM   ParcelaFechamentoCartaoBandeira")
        instSQL.AppendLine("WHERE  ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        instSQL.AppendLine("       And ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao = @CdFechamentoCartao")
        instSQL.AppendLine("")
        instSQL.AppendLine("--Excluir ParcelaFechamentoCartaoBandeira")
        instSQL.AppendLine("Delete")
        instSQL.AppendLine("FROM   ParcelaFechamentoCartaoBandeira")
        instSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        instSQL.AppendLine("       And Cd_FechamentoCartao = @CdFechamentoCartao")
        instSQL.AppendLine("")
        instSQL.AppendLine("--Excluir o FechamentoCartao")
        instSQL.AppendLine("Delete")
        instSQL.AppendLine("FROM   FechamentoCartao")
        instSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        instSQL.AppendLine("       And Cd_FechamentoCartao = @CdFechamentoCartao")
        instSQL.AppendLine("")
        instSQL.AppendLine("--Excluir o ItemDespesa")
        instSQL.AppendLine("Delete ItemDespesa")
        instSQL.AppendLine("FROM   #tempParcelaFechamentoCartaoBandeira")
        ' Installments with a NULL Cd_SeqDespesa or No_ItemDespesa match nothing in this inner
        ' join, so only linked expense items are deleted.
        instSQL.AppendLine("       INNER JOIN ItemDespesa ON ItemDespesa.Cd_PessoaUsuaria = #tempParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
        instSQL.AppendLine("                  And ItemDespesa.Cd_SeqDespesa = #tempParcelaFechamentoCartaoBandeira.Cd_SeqDespesa")
        instSQL.AppendLine("                  And ItemDespesa.No_ItemDespesa = #tempParcelaFechamentoCartaoBandeira.No_ItemDespesa")
        instSQL.AppendLine("")
        instSQL.AppendLine("-- Excluir o LanCcBancaria")
        instSQL.AppendLine("Delete LanCcBancaria")
        instSQL.AppendLine("FROM   #tempParcelaFechamentoCartaoBandeira")
        ' In the same way, only installments with a non-NULL No_LanCcBancaria remove a bank entry.
        instSQL.AppendLine("       INNER JOIN LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = #tempParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
        instSQL.AppendLine("                  And LanCcBancaria.No_LanCcBancaria = #tempParcelaFechamentoCartaoBandeira.No_LanCcBancaria")
        instSQL.AppendLine("")
        instSQL.AppendLine("--Excluir a tabela temporária")
        instSQL.AppendLine("DROP TABLE #tempParcelaFechamentoCartaoBandeira")
        instSQL.AppendLine("")

        Return instSQL.ToString()

    End Function

    ''' <summary>
    ''' SQL para consultar se a somatória das anotações das vendas com cartão pelos caixas é igual ao fechamento dos cartões
    ''' mais os lançamentos de recebimento do extrato eletrônico.
    ''' </summary>
    ''' <returns>String do SQL.</returns>
    Friend Shared Function _consultarSomaVendaCartaoNoCaixaXFechamentoMaisExtratoEletronicoSQL() As String

        ' Returns two columns for one user and day so the caller can compare them: card receipts
        ' taken at the cash registers, and closings plus electronic statement totals; for example,
        ' registers 1000.00 against closings 600.00 plus EDI 400.00 gives 1000.00 in both.
        Dim instSQL As New Text.StringBuilder
        instSQL.AppendLine("SELECT -- Recebimento cartões pelos caixas")
        instSQL.AppendLine("       IsNull((SELECT   SUM(Recebimento.Vl_Recebimento) As Vl_Recebimento")
        instSQL.AppendLine("               FROM     Recebimento")
        instSQL.AppendLine("                        LEFT JOIN  TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        instSQL.AppendLine("                                   And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")
        instSQL.AppendLine("                        INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        instSQL.AppendLine("                                   And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        instSQL.AppendLine("                        INNER JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        instSQL.AppendLine("                                   And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
        instSQL.AppendLine("                        INNER JOIN Caixa ON Caixa.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        instSQL.AppendLine("                                   And Caixa.Cd_Caixa = Recebimento.Cd_Caixa")
        instSQL.AppendLine("                        INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")
        instSQL.AppendLine("                        INNER JOIN Pessoa As PessoaAdministradora ON PessoaAdministradora.Cd_Pessoa = BandeiraCartao.Cd_AdministradoraCartao ")
        instSQL.AppendLine("               WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' A receipt counts toward a day by the date its register was opened, not by the time of
        ' the receipt itself.
        instSQL.AppendLine("                        And Convert(Date,Caixa.Dt_Abertura) = @DtFecDiario")
        ' The LEFT JOIN keeps receipts with no TEF transaction, and IsNull turns their missing
        ' network into '', so only receipts whose network equals that fixed name are excluded; the
        ' outer IsNull makes a day with no receipts 0 instead of NULL.
        instSQL.AppendLine("                        And IsNull(TransacaoTEF.Nm_Rede,'') <> 'CALU'),0) As Vl_SomaRecebimentoCartaoNosCaixa,")
        instSQL.AppendLine("       -- Fechamento cartão")
        ' Only installments of closings on that day are summed, and only those whose closing is
        ' not later than the EDI contract start, or whose brand has no EDI contract.
        instSQL.AppendLine("       IsNull((SELECT   Sum(ParcelaFechamentoCartaoBandeira.Vl_Venda)")
        instSQL.AppendLine("               FROM     FechamentoCartao")
        instSQL.AppendLine("                        INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = FechamentoCartao.Cd_AdministradoraCartao")
        instSQL.AppendLine("                        INNER JOIN FechamentoCartaoBandeira ON FechamentoCartaoBandeira.Cd_PessoaUsuaria = FechamentoCartao.Cd_PessoaUsuaria")
        instSQL.AppendLine("                                   And FechamentoCartaoBandeira.Cd_FechamentoCartao = FechamentoCartao.Cd_FechamentoCartao")
        instSQL.AppendLine("                        INNER JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = FechamentoCartaoBandeira.Cd_PessoaUsuaria")
        instSQL.AppendLine("                                   And ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao = FechamentoCartaoBandeira.Cd_FechamentoCartao")
        instSQL.AppendLine("                                   And ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao = FechamentoCartaoBandeira.Cd_BandeiraCartao")
        instSQL.AppendLine("                        INNER JOIN BandeiraCartao ON BandeiraCartao.Cd_PessoaUsuaria = FechamentoCartaoBandeira.Cd_PessoaUsuaria")
        instSQL.AppendLine("                                   And BandeiraCartao.Cd_BandeiraCartao = FechamentoCartaoBandeira.Cd_BandeiraCartao")
        instSQL.AppendLine("                        LEFT  JOIN BandeiraCartaoContratoEDI ON BandeiraCartaoContratoEDI.Cd_PessoaUsuaria = BandeiraCartao.Cd_PessoaUsuaria")
        instSQL.AppendLine("                                   And BandeiraCartaoContratoEDI.Cd_BandeiraCartao = BandeiraCartao.Cd_BandeiraCartao")
        instSQL.AppendLine("                        LEFT  JOIN ContratoEDI ON ContratoEDI.Cd_PessoaUsuaria = BandeiraCartaoContratoEDI.Cd_PessoaUsuaria")
        instSQL.AppendLine("                                   And ContratoEDI.Cd_AdministradoraCartaoEDI = BandeiraCartaoContratoEDI.Cd_AdministradoraCartaoEDI")
        instSQL.AppendLine("                                   And ContratoEDI.Cd_BandeiraCartaoEDI = BandeiraCartaoContratoEDI.Cd_BandeiraCartaoEDI")
        instSQL.AppendLine("               WHERE    FechamentoCartao.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        instSQL.AppendLine("                        And Convert(Date,FechamentoCartao.Dt_FechamentoCartao) = @DtFecDiario")
        ' Each part is wrapped in IsNull before the addition because NULL plus a number is NULL; a
        ' day with closings but no EDI summaries would otherwise lose the whole total.
        instSQL.AppendLine("                        And FechamentoCartao.Dt_FechamentoCartao <= IsNull(ContratoEDI.Dt_InicioUtilizacaoEDI,FechamentoCartao.Dt_FechamentoCartao)),0) + ")
        instSQL.AppendLine("       -- Extrato Eletrônico")
        ' EDI summaries are counted from the contract start onward, which mirrors the closing
        ' condition above; at the exact start moment both conditions hold.
        instSQL.AppendLine("       IsNull((SELECT   Sum(ResumoEletronicoCartaoEDI.Vl_Bruto) As Vl_Bruto")
        instSQL.AppendLine("               FROM     ResumoEletronicoCartaoEDI")
        instSQL.AppendLine("                        INNER JOIN ContratoEDI ON ContratoEDI.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria")
        instSQL.AppendLine("                                   And ContratoEDI.Cd_AdministradoraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI")
        instSQL.AppendLine("                                   And ContratoEDI.Cd_BandeiraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI")
        instSQL.AppendLine("                        LEFT  JOIN AdministradoraCartaoEDI ON AdministradoraCartaoEDI.Cd_AdministradoraCartaoEDI = ContratoEDI.Cd_AdministradoraCartaoEDI")
        instSQL.AppendLine("                        LEFT  JOIN BandeiraCartaoEDI ON BandeiraCartaoEDI.Cd_BandeiraCartaoEDI = ContratoEDI.Cd_BandeiraCartaoEDI")
        instSQL.AppendLine("               WHERE    ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        instSQL.AppendLine("                        And Convert(Date,ResumoEletronicoCartaoEDI.Dt_ResumoVenda) = @DtFecDiario")
        ' Only summaries with No_TipoResumoVenda = 1 are counted, and rows flagged Ic_Duplicado
        ' are skipped; a NULL flag counts as not duplicated.
        instSQL.AppendLine("                        And ResumoEletronicoCartaoEDI.No_TipoResumoVenda = 1")
        instSQL.AppendLine("                        And ResumoEletronicoCartaoEDI.Dt_ResumoVenda >= IsNull(ContratoEDI.Dt_InicioUtilizacaoEDI,ResumoEletronicoCartaoEDI.Dt_ResumoVenda)")
        instSQL.AppendLine("                        And IsNull(ResumoEletronicoCartaoEDI.Ic_Duplicado,0) = 0),0) As Vl_SomaFechamentoCartao")

        Return instSQL.ToString()

    End Function

#End Region

End Class
