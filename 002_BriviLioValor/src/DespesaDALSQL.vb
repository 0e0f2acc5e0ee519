Friend Class DespesaDALSQL

#Region "Instruções SQL do Sistema"

  Friend Shared Function _consultarSQLSelectIdentificador() As String
    Dim sql As New System.Text.StringBuilder

    ' The current sequence value and Parametro.No_BD are joined as text and then converted back to
    ' an integer. For example, sequence 15 with No_BD 3 gives "153", so the result is 153. The
    ' joined digits must fit in an integer or the conversion fails.
    sql.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
    sql.AppendLine("FROM    SequenciadorGeral, Parametro  ")
    sql.AppendLine("WHERE  Nm_Atributo = 'No_Despesa'")

    ' The UPDATE comes after the SELECT in the same batch, so the value returned is the one read
    ' before the increment and the next call gets the following number.
    sql.AppendLine("UPDATE SequenciadorGeral ")
    sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
    sql.AppendLine("WHERE  Nm_Atributo = 'No_Despesa'")

    Return sql.ToString
  End Function

  Friend Shared Function _consultarSQLSelectIdentificadorSeqDespesa() As String
    Dim sql As New System.Text.StringBuilder

    ' Uses the same scheme as the No_Despesa identifier, but reads and advances the separate
    ' 'Cd_SeqDespesa' counter row.
    sql.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
    sql.AppendLine("FROM   SequenciadorGeral, Parametro  ")
    sql.AppendLine("WHERE  Nm_Atributo = 'Cd_SeqDespesa'")

    sql.AppendLine("UPDATE SequenciadorGeral ")
    sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
    sql.AppendLine("WHERE  Nm_Atributo = 'Cd_SeqDespesa'")

    Return sql.ToString
  End Function

  ''' <summary>
  ''' Each optional argument left at its default (0, empty string or Nothing) drops its filter. When
  ''' every argument is left at its default, the text has no WHERE and lists all expenses. The
  ''' caller must add a parameter only for each filter that was emitted.
  ''' </summary>
  Friend Shared Function _consultarSQLSelect(Optional ByVal CdFornecedor As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0,
                                             Optional ByVal DtInclusaoInicial As Date = Nothing, Optional ByVal DtInclusaoFinal As Date = Nothing,
                                             Optional ByVal DtLancamentoInicial As Date = Nothing, Optional ByVal DtLancamentoFinal As Date = Nothing,
                                             Optional ByVal NmFornecedor As String = "", Optional ByVal NoDespesa As Int32 = 0,
                                             Optional ByVal NoNota As Int32 = 0,
                                             Optional ByVal CdSeqDespesa As Int32 = 0) As String
    Dim sql As New System.Text.StringBuilder

    sql.AppendLine("SELECT ")
    sql.AppendLine("       Despesa.Cd_Despesa,")
    sql.AppendLine("       Despesa.Cd_Fornecedor,")
    sql.AppendLine("       Despesa.Cd_PessoaUsuaria,")
    sql.AppendLine("       Despesa.Cd_SeqDespesa,")
    sql.AppendLine("       Despesa.Ds_Despesa,")
    sql.AppendLine("       Despesa.Dt_Inclusao,")
    sql.AppendLine("       Despesa.Dt_Lancamento,")
    sql.AppendLine("       Despesa.Ic_LancamentoFeitoPeloSistema,")
    sql.AppendLine("       Despesa.Ic_Sincronizado,")
    sql.AppendLine("       Despesa.No_Despesa,")
    sql.AppendLine("       Despesa.No_Nota,")
    sql.AppendLine("       Despesa.No_TipoDespesa,")
    sql.AppendLine("       Despesa.Vl_Total,")
    sql.AppendLine("       Despesa.Cd_TipoDocumentoDespesa,")
    sql.AppendLine("       Despesa.Dt_Pagamento,")
    sql.AppendLine("       TipoDocumentoDespesa.Nm_TipoDocumentoDespesa,")
    sql.AppendLine("       Pessoa.Nm_Pessoa As Nm_Fornecedor,")
    ' BINARY_CHECKSUM(*) covers the columns of the joined row. It uses the same FROM and joins as
    ' _obterNoCheckSumSQLSelect, so the two values can be compared.
    sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    sql.AppendLine("FROM   Despesa")
    sql.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = Despesa.Cd_Fornecedor")
    sql.AppendLine("       LEFT JOIN TipoDocumentoDespesa On TipoDocumentoDespesa.Cd_TipoDocumentoDespesa = Despesa.Cd_TipoDocumentoDespesa")

    ' Starts as False. The first filter appended writes "WHERE" and sets it, and every later
    ' filter writes "And". For example, with CdFornecedor=5 and NoNota=12 the text gives WHERE
    ' Despesa.Cd_Fornecedor=@CdFornecedor followed by And Despesa.No_Nota=@NoNota, always in the
    ' order of these blocks.
    Dim lPrimeiroWhere As Boolean
    If CdFornecedor <> 0 Then
      If Not lPrimeiroWhere Then
        sql.Append("WHERE    ")
        lPrimeiroWhere = True
      Else
        sql.Append("         And ")
      End If
      sql.AppendLine("Despesa.Cd_Fornecedor=@CdFornecedor")
    End If

    If CdPessoaUsuaria <> 0 Then
      If Not lPrimeiroWhere Then
        sql.Append("WHERE    ")
        lPrimeiroWhere = True
      Else
        sql.Append("         And ")
      End If
      sql.AppendLine("Despesa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    ' A Date left as Nothing equals Date.MinValue, so both bounds must be set. If only one is
    ' given, the date filter is skipped entirely. Between includes both ends.
    If DtInclusaoInicial <> Nothing And DtInclusaoFinal <> Nothing Then
      If Not lPrimeiroWhere Then
        sql.Append("WHERE    ")
        lPrimeiroWhere = True
      Else
        sql.Append("         And ")
      End If
      sql.AppendLine("Despesa.Dt_Inclusao Between @DtInclusaoInicial AND @DtInclusaoFinal")
    End If

    If DtLancamentoInicial <> Nothing And DtLancamentoFinal <> Nothing Then
      If Not lPrimeiroWhere Then
        sql.Append("WHERE    ")
        lPrimeiroWhere = True
      Else
        sql.Append("         And ")
      End If
      sql.AppendLine("Despesa.Dt_Lancamento Between @DtLancamentoInicial AND @DtLancamentoFinal")
    End If

    If NoDespesa <> 0 Then
      If Not lPrimeiroWhere Then
        sql.Append("WHERE    ")
        lPrimeiroWhere = True
      Else
        sql.Append("         And ")
      End If
      sql.AppendLine("Despesa.No_Despesa=@NoDespesa")
    End If

    If NoNota <> 0 Then
      If Not lPrimeiroWhere Then
        sql.Append("WHERE    ")
        lPrimeiroWhere = True
      Else
        sql.Append("         And ")
      End If
      sql.AppendLine("Despesa.No_Nota=@NoNota")
    End If

    ' VB string comparison treats Nothing as equal to String.Empty, so a Nothing name also skips
    ' this filter. The text adds no wildcards, so any % must come in the parameter value.
    If NmFornecedor <> String.Empty Then
      If Not lPrimeiroWhere Then
        sql.Append("WHERE    ")
        lPrimeiroWhere = True
      Else
        sql.Append("         And ")
      End If
      sql.AppendLine("Pessoa.Nm_Pessoa Like @NmFornecedor")
    End If

    If CdSeqDespesa <> 0 Then
      If Not lPrimeiroWhere Then
        sql.Append("WHERE    ")
        lPrimeiroWhere = True
      Else
        sql.Append("         And ")
      End If
      sql.AppendLine("Despesa.Cd_SeqDespesa=@CdSeqDespesa")
    End If

    ' The sort is always applied, whichever filters were emitted.
    sql.AppendLine("ORDER BY Despesa.Cd_SeqDespesa")

    Return sql.ToString
  End Function

  ''' <summary>
  ''' The arguments are ByRef but are only read. This method uses the same column list, joins and
  ''' WHERE-building scheme as the listing, but only for the key pair. Here WHERE and And go on
  ''' their own lines, which SQL accepts. If both arguments are 0, no filter is written and every
  ''' row is returned.
  ''' </summary>
  Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef NoDespesa As Integer) As String
    Dim sql As New System.Text.StringBuilder

    sql.AppendLine("SELECT ")
    sql.AppendLine("       Despesa.Cd_Despesa,")
    sql.AppendLine("       Despesa.Cd_Fornecedor,")
    sql.AppendLine("       Despesa.Cd_PessoaUsuaria,")
    sql.AppendLine("       Despesa.Cd_SeqDespesa,")
    sql.AppendLine("       Despesa.Ds_Despesa,")
    sql.AppendLine("       Despesa.Dt_Inclusao,")
    sql.AppendLine("       Despesa.Dt_Lancamento,")
    sql.AppendLine("       Despesa.Ic_LancamentoFeitoPeloSistema,")
    sql.AppendLine("       Despesa.Ic_Sincronizado,")
    sql.AppendLine("       Despesa.No_Despesa,")
    sql.AppendLine("       Despesa.No_Nota,")
    sql.AppendLine("       Despesa.No_TipoDespesa,")
    sql.AppendLine("       Despesa.Vl_Total,")
    sql.AppendLine("       Despesa.Cd_TipoDocumentoDespesa,")
    sql.AppendLine("       Despesa.Dt_Pagamento,")
    sql.AppendLine("       TipoDocumentoDespesa.Nm_TipoDocumentoDespesa,")
    sql.AppendLine("       Pessoa.Nm_Pessoa As Nm_Fornecedor,")
    sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    sql.AppendLine("FROM   Despesa")
    sql.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = Despesa.Cd_Fornecedor")
    sql.AppendLine("       LEFT JOIN TipoDocumentoDespesa On TipoDocumentoDespesa.Cd_TipoDocumentoDespesa = Despesa.Cd_TipoDocumentoDespesa")

    Dim lPrimeiroWhere As Boolean

    If CdPessoaUsuaria <> 0 Then
      If Not lPrimeiroWhere Then
        sql.AppendLine("WHERE    ")
        lPrimeiroWhere = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("Despesa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    If NoDespesa <> 0 Then
      If Not lPrimeiroWhere Then
        sql.AppendLine("WHERE    ")
        lPrimeiroWhere = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("Despesa.No_Despesa=@NoDespesa")
    End If

    Return sql.ToString
  End Function

  ''' <summary>
  ''' Selects the Despesa columns without the supplier and document-type joins or a checksum,
  ''' filtered by the same key pair. A caller can tell whether the record exists from whether a row
  ''' comes back.
  ''' </summary>
  Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef NoDespesa As Integer) As String
    Dim sql As New System.Text.StringBuilder

    sql.AppendLine("Select ")
    sql.AppendLine("       Despesa.Cd_PessoaUsuaria,")
    sql.AppendLine("       Despesa.Cd_Despesa,")
    sql.AppendLine("       Despesa.Cd_Fornecedor,")
    sql.AppendLine("       Despesa.Cd_SeqDespesa,")
    sql.AppendLine("       Despesa.Ds_Despesa,")
    sql.AppendLine("       Despesa.Dt_Inclusao,")
    sql.AppendLine("       Despesa.Dt_Lancamento,")
    sql.AppendLine("       Despesa.Ic_LancamentoFeitoPeloSistema,")
    sql.AppendLine("       Despesa.Ic_Sincronizado,")
    sql.AppendLine("       Despesa.No_Despesa,")
    sql.AppendLine("       Despesa.No_Nota,")
    sql.AppendLine("       Despesa.No_TipoDespesa,")
    sql.AppendLine("       Despesa.Vl_Total,")
    sql.AppendLine("       Despesa.Cd_TipoDocumentoDespesa,")
    sql.AppendLine("       Despesa.Dt_Pagamento")
    sql.AppendLine("FROM   Despesa")

    Dim lPrimeiroWhere As Boolean

    If CdPessoaUsuaria <> 0 Then
      If Not lPrimeiroWhere Then
        sql.AppendLine("WHERE    ")
        lPrimeiroWhere = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("Despesa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    If NoDespesa <> 0 Then
      If Not lPrimeiroWhere Then
        sql.AppendLine("WHERE    ")
        lPrimeiroWhere = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("Despesa.No_Despesa=@NoDespesa")
    End If

    Return sql.ToString
  End Function

  ''' <summary>
  ''' Returns only the checksum, computed over the same FROM and joins as the listing and fetch. A
  ''' caller can compare it against the No_CheckSum read earlier for the same key.
  ''' </summary>
  Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef NoDespesa As Integer) As String
    Dim sql As New System.Text.StringBuilder

    sql.AppendLine("Select ")
    sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    sql.AppendLine("FROM   Despesa")
    sql.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = Despesa.Cd_Fornecedor")
    sql.AppendLine("       LEFT JOIN TipoDocumentoDespesa On TipoDocumentoDespesa.Cd_TipoDocumentoDespesa = Despesa.Cd_TipoDocumentoDespesa")

    Dim lPrimeiroWhere As Boolean

    If CdPessoaUsuaria <> 0 Then
      If Not lPrimeiroWhere Then
        sql.AppendLine("WHERE    ")
        lPrimeiroWhere = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("Despesa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    If NoDespesa <> 0 Then
      If Not lPrimeiroWhere Then
        sql.AppendLine("WHERE    ")
        lPrimeiroWhere = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("Despesa.No_Despesa=@NoDespesa")
    End If

    Return sql.ToString
  End Function

  Friend Shared Function _consultarSQLInsert() As String
    Dim sql As New System.Text.StringBuilder

    sql.AppendLine("INSERT INTO Despesa")
    sql.AppendLine("           (Cd_Despesa")
    sql.AppendLine("           ,Cd_Fornecedor")
    sql.AppendLine("           ,Cd_PessoaUsuaria")
    sql.AppendLine("           ,Cd_SeqDespesa")
    sql.AppendLine("           ,Ds_Despesa")
    sql.AppendLine("           ,Dt_Inclusao")
    sql.AppendLine("           ,Dt_Lancamento")
    sql.AppendLine("           ,Ic_LancamentoFeitoPeloSistema")
    sql.AppendLine("           ,Ic_Sincronizado")
    sql.AppendLine("           ,No_Despesa")
    sql.AppendLine("           ,No_Nota")
    sql.AppendLine("           ,No_TipoDespesa")
    sql.AppendLine("           ,Vl_Total")
    sql.AppendLine("          ,Cd_TipoDocumentoDespesa")
    sql.AppendLine("          ,Dt_Pagamento)")
    sql.AppendLine("VALUES")
    sql.AppendLine("           (@Cd_Despesa")
    sql.AppendLine("           ,@Cd_Fornecedor")
    sql.AppendLine("           ,@Cd_PessoaUsuaria")
    sql.AppendLine("           ,@Cd_SeqDespesa")
    sql.AppendLine("           ,@Ds_Despesa")
    sql.AppendLine("           ,@Dt_Inclusao")
    sql.AppendLine("           ,@Dt_Lancamento")
    sql.AppendLine("           ,@Ic_LancamentoFeitoPeloSistema")
    sql.AppendLine("           ,@Ic_Sincronizado")
    sql.AppendLine("           ,@No_Despesa")
    sql.AppendLine("           ,@No_Nota")
    sql.AppendLine("           ,@No_TipoDespesa")
    sql.AppendLine("           ,@Vl_Total")
    sql.AppendLine("           ,@Cd_TipoDocumentoDespesa")
    sql.AppendLine("           ,@Dt_Pagamento)")

    Return sql.ToString
  End Function

  ''' <summary>
  ''' The key columns Cd_PessoaUsuaria and No_Despesa appear only in the WHERE, so an update can
  ''' never move a record to another key. Cd_Despesa, however, is overwritten.
  ''' </summary>
  Friend Shared Function _consultarSQLUpdate() As String
    Dim sql As New System.Text.StringBuilder

    sql.AppendLine("Update Despesa")
    sql.AppendLine("Set    Cd_Despesa = @Cd_Despesa")
    sql.AppendLine("      ,Cd_Fornecedor = @Cd_Fornecedor")
    sql.AppendLine("      ,Cd_SeqDespesa = @Cd_SeqDespesa")
    sql.AppendLine("      ,Ds_Despesa = @Ds_Despesa")
    sql.AppendLine("      ,Dt_Inclusao = @Dt_Inclusao")
    sql.AppendLine("      ,Dt_Lancamento = @Dt_Lancamento")
    sql.AppendLine("      ,Ic_LancamentoFeitoPeloSistema = @Ic_LancamentoFeitoPeloSistema")
    sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
    sql.AppendLine("      ,No_Nota = @No_Nota")
    sql.AppendLine("      ,No_TipoDespesa =@No_TipoDespesa")
    sql.AppendLine("      ,Vl_Total = @Vl_Total")
    sql.AppendLine("      ,Cd_TipoDocumentoDespesa = @Cd_TipoDocumentoDespesa")
    sql.AppendLine("      ,Dt_Pagamento = @Dt_Pagamento")
    sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    sql.AppendLine("       And No_Despesa = @No_Despesa")

    Return sql.ToString
  End Function

  ''' <summary>
  ''' Removes at most the rows matching the key pair. It runs no checks of its own;
  ''' _validarExclusaoDaDespesa returns the reasons that block a deletion.
  ''' </summary>
  Friend Shared Function _consultarSQLDelete() As String
    Dim sql As New System.Text.StringBuilder

    sql.AppendLine("DELETE ")
    sql.AppendLine("FROM   Despesa")
    sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    sql.AppendLine("       And No_Despesa = @No_Despesa")

    Return sql.ToString
  End Function

  ''' <summary>
  ''' Each UNION branch yields one message per blocking link. The branches cover a linked conta a
  ''' pagar with nonzero Vl_Pagamentos, a payment through a conciliated bank entry, and a payment
  ''' through a conciliated LanCaixaGeral entry. An empty result means none of these conditions was
  ''' found. UNION removes identical messages.
  ''' </summary>
  Friend Shared Function _validarExclusaoDaDespesa() As String
    Dim sql As New System.Text.StringBuilder

    sql.AppendLine("Select 'JÁ HOUVE PAGAMENTO PARA A CONTA DE CÓD: ' + Convert(Varchar,ContaAPagar.No_ContasAPagar) As Ds_ValidacaoExclusao")
    sql.AppendLine("FROM   Despesa")
    sql.AppendLine("       INNER JOIN ContaAPagarDeDespesa ON ContaAPagarDeDespesa.Cd_PessoaUsuaria = Despesa.Cd_PessoaUsuaria")
    sql.AppendLine("                  And ContaAPagarDeDespesa.No_Despesa = Despesa.No_Despesa")
    sql.AppendLine("       INNER JOIN ContaAPagar ON ContaAPagar.Cd_PessoaUsuaria = ContaAPagarDeDespesa.Cd_PessoaUsuaria")
    sql.AppendLine("                  And ContaAPagar.No_ContasAPagar = ContaAPagarDeDespesa.No_ContasAPagar")
    sql.AppendLine("WHERE Despesa.Cd_PessoaUsuaria =@CdPessoaUsuaria")
    sql.AppendLine("      And Despesa.No_Despesa =@NoDespesa")
    sql.AppendLine("      And ContaAPagar.Vl_Pagamentos <> 0")
    sql.AppendLine("UNION")
    ' The message starts with ", " so a caller can append it after earlier messages to form one
    ' sentence.
    sql.AppendLine("SELECT ', A CONTRAPARTIDA, LANÇAMENTO BANCÁRIO DE CÓD: ' + Convert(Varchar,LanCcBancaria.No_LanCcBancaria) + ' JÁ FOI CONCILIADO' As Ds_ValidacaoExclusao")
    sql.AppendLine("FROM   Despesa")
    sql.AppendLine("       INNER JOIN PagamentoDeDespesa ON PagamentoDeDespesa.Cd_PessoaUsuaria = Despesa.Cd_PessoaUsuaria")
    sql.AppendLine("                  And PagamentoDeDespesa.No_Despesa = Despesa.No_Despesa")
    sql.AppendLine("       INNER JOIN Pagamento ON Pagamento.Cd_PessoaUsuaria = PagamentoDeDespesa.Cd_PessoaUsuaria")
    sql.AppendLine("                  And Pagamento.Cd_Pagamento = PagamentoDeDespesa.Cd_Pagamento")
    sql.AppendLine("       INNER JOIN PagamentoPorLanCcBancaria ON PagamentoPorLanCcBancaria.Cd_PessoaUsuaria = Pagamento.Cd_PessoaUsuaria")
    sql.AppendLine("                  And PagamentoPorLanCcBancaria.Cd_Pagamento = Pagamento.Cd_Pagamento")
    sql.AppendLine("       INNER JOIN LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = PagamentoPorLanCcBancaria.Cd_PessoaUsuaria")
    sql.AppendLine("                  And LanCcBancaria.No_LanCcBancaria = PagamentoPorLanCcBancaria.No_LanCcBancaria")
    sql.AppendLine("WHERE Despesa.Cd_PessoaUsuaria =@CdPessoaUsuaria")
    sql.AppendLine("      And Despesa.No_Despesa =@NoDespesa")
    ' IsNull treats a null Ic_Conciliado as 0, so entries with no flag do not block deletion.
    sql.AppendLine("      And IsNull(LanCcBancaria.Ic_Conciliado,0) <> 0")
    sql.AppendLine("UNION")
    sql.AppendLine("SELECT ', A CONTRAPARTIDA, LANÇAMENTO NO CAIXA GERAL DE CÓD: ' + Convert(Varchar,LanCaixaGeral.No_LancamentoCaixaGeral) + ' JÁ FOI CONCILIADO' As Ds_ValidacaoExclusao")
    sql.AppendLine("FROM   Despesa")
    sql.AppendLine("       INNER JOIN PagamentoDeDespesa ON PagamentoDeDespesa.Cd_PessoaUsuaria = Despesa.Cd_PessoaUsuaria")
    sql.AppendLine("                  And PagamentoDeDespesa.No_Despesa = Despesa.No_Despesa")
    sql.AppendLine("       INNER JOIN Pagamento ON Pagamento.Cd_PessoaUsuaria = PagamentoDeDespesa.Cd_PessoaUsuaria")
    sql.AppendLine("                  And Pagamento.Cd_Pagamento = PagamentoDeDespesa.Cd_Pagamento")
    sql.AppendLine("       INNER JOIN PagamentoPorCaixa ON PagamentoPorCaixa.Cd_PessoaUsuaria = Pagamento.Cd_PessoaUsuaria")
    sql.AppendLine("                  And PagamentoPorCaixa.Cd_Pagamento = Pagamento.Cd_Pagamento")
    sql.AppendLine("       INNER JOIN LanCaixaGeral ON LanCaixaGeral.Cd_PessoaUsuaria = PagamentoPorCaixa.Cd_PessoaUsuaria")
    sql.AppendLine("                  And LanCaixaGeral.No_LancamentoCaixaGeral = PagamentoPorCaixa.No_LancamentoCaixaGeral")
    ' The same @CdPessoaUsuaria and @NoDespesa are reused in all three branches, so each is bound
    ' once.
    sql.AppendLine("WHERE Despesa.Cd_PessoaUsuaria =@CdPessoaUsuaria")
    sql.AppendLine("      And Despesa.No_Despesa =@NoDespesa")
    sql.AppendLine("      And IsNull(LanCaixaGeral.Ic_Conciliado,0) <> 0")

    Return sql.ToString
  End Function

#End Region

#Region "Instruções de PAF"

  ''' <summary>
  ''' Stores in No_CheckSumPAF a checksum of a fixed leading literal plus the listed columns.
  ''' No_TipoDespesa, Cd_TipoDocumentoDespesa and Dt_Pagamento are not included, so changes to them
  ''' leave the value unchanged. The literal and the column order must stay identical to
  ''' _selectValidarCheckSumDeRegistroPAFSQL, or the validation will report a difference.
  ''' </summary>
  Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
    Dim sql As New System.Text.StringBuilder

    sql.AppendLine("Update Despesa")
    sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_Despesa")
    sql.AppendLine("      ,Cd_Fornecedor")
    sql.AppendLine("      ,Cd_SeqDespesa")
    sql.AppendLine("      ,Ds_Despesa")
    sql.AppendLine("      ,Dt_Inclusao")
    sql.AppendLine("      ,Dt_Lancamento")
    sql.AppendLine("      ,Ic_LancamentoFeitoPeloSistema")
    sql.AppendLine("      ,Ic_Sincronizado")
    sql.AppendLine("      ,No_Nota")
    sql.AppendLine("      ,Vl_Total)")
    sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    sql.AppendLine("       And No_Despesa = @No_Despesa")

    Return sql.ToString
  End Function

  ''' <summary>
  ''' Records the current row count of Despesa in CheckSumTabela under 'Despesa'. It changes nothing
  ''' if that row does not exist. It is meant to pair with _selectValidarCheckSumDeTabelaPAFSQL.
  ''' </summary>
  Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
    Dim sql As New System.Text.StringBuilder

    sql.AppendLine("UPDATE CheckSumTabela")
    sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM Despesa)")
    sql.AppendLine("WHERE  Nm_Tabela = 'Despesa'")

    Return sql.ToString
  End Function

  ''' <summary>
  ''' Returns the current count minus the stored count. For example, 118 rows against a stored 120
  ''' gives -2, and 0 means the count matches. If CheckSumTabela has no 'Despesa' row, the subquery
  ''' is NULL and so is the result.
  ''' </summary>
  Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
    Dim sql As New System.Text.StringBuilder

    sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
    sql.AppendLine("                             FROM   CheckSumTabela")
    sql.AppendLine("                            WHERE  Nm_Tabela = 'Despesa') As Qt_DiferencaCheckSum")
    sql.AppendLine("FROM   Despesa")

    Return sql.ToString
  End Function

  ''' <summary>
  ''' Recomputes the record checksum with the same literal and columns and subtracts it from the
  ''' stored No_ChecksumPAF. A result of 0 means the checksums match. If the key matches no record,
  ''' no row is returned.
  ''' </summary>
  Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
    Dim sql As New System.Text.StringBuilder

    sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_Despesa")
    sql.AppendLine("      ,Cd_Fornecedor")
    sql.AppendLine("      ,Cd_SeqDespesa")
    sql.AppendLine("      ,Ds_Despesa")
    sql.AppendLine("      ,Dt_Inclusao")
    sql.AppendLine("      ,Dt_Lancamento")
    sql.AppendLine("      ,Ic_LancamentoFeitoPeloSistema")
    sql.AppendLine("      ,Ic_Sincronizado")
    sql.AppendLine("      ,No_Nota")
    sql.AppendLine("      ,Vl_Total)")
    sql.AppendLine("FROM   Despesa")
    sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    sql.AppendLine("       And No_Despesa = @No_Despesa")

    Return sql.ToString
  End Function

#End Region

End Class
