Friend Class ParametroContaGerencialDALSQL

  Friend Shared Function _consultarSQLSelectIdentificador() As String
    Dim _SQL As System.Text.StringBuilder = New System.Text.StringBuilder()

    Return _SQL.ToString()
  End Function

  Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0) As String
    Dim _SQL As System.Text.StringBuilder = New System.Text.StringBuilder()

    _SQL.AppendLine("SELECT ")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaAPagar,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaAReceber,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaAReceberAFaturar,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaAtivoImobilizado,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaCaixa,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaCartaFreteAFaturar,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaChequeEmCarteira,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaChequeTrocoEmitido,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaDespesaPerdaEstoque,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaDiferencaCaixa,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaEstoque,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaHaverCliente,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaLucroAcumulado,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaPrejuizoAcumulado,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaReceitaSobraEstoque,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaValeAFaturar,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_PessoaUsuaria,")
    _SQL.AppendLine("       ParametroContaGerencial.Ic_Sincronizado,")
    ' BINARY_CHECKSUM(*) covers every column of the row, including No_CheckSumPAF, so running
    ' _selectUpDateCheckSumDeRegistroPAFSQL after this read can change No_CheckSum even when no
    ' listed column changed.
    _SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    _SQL.AppendLine("FROM   ParametroContaGerencial")

    Dim _Where As Boolean

    If CdPessoaUsuaria <> Nothing Then
      If Not _Where Then
        _SQL.AppendLine("WHERE    ")
        _Where = True
      Else
        _SQL.AppendLine("         And ")
      End If
      _SQL.AppendLine("ParametroContaGerencial.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    Return _SQL.ToString()
  End Function

  ''' <summary>
  ''' Produces the same text as _consultarSQLSelect; the ByRef argument is only read, and 0 still
  ''' removes the filter.
  ''' </summary>
  Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer) As String
    Dim _SQL As System.Text.StringBuilder = New System.Text.StringBuilder()

    _SQL.AppendLine("SELECT ")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaAPagar,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaAReceber,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaAReceberAFaturar,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaAtivoImobilizado,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaCaixa,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaCartaFreteAFaturar,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaChequeEmCarteira,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaChequeTrocoEmitido,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaDespesaPerdaEstoque,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaDiferencaCaixa,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaEstoque,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaHaverCliente,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaLucroAcumulado,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaPrejuizoAcumulado,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaReceitaSobraEstoque,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaValeAFaturar,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_PessoaUsuaria,")
    _SQL.AppendLine("       ParametroContaGerencial.Ic_Sincronizado,")
    _SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    _SQL.AppendLine("FROM   ParametroContaGerencial")

    Dim _Where As Boolean

    If CdPessoaUsuaria <> Nothing Then
      If Not _Where Then
        _SQL.AppendLine("WHERE    ")
        _Where = True
      Else
        _SQL.AppendLine("         And ")
      End If
      _SQL.AppendLine("ParametroContaGerencial.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    Return _SQL.ToString()
  End Function

  Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer) As String
    Dim _SQL As System.Text.StringBuilder = New System.Text.StringBuilder()

    ' The column order differs from the other selects because Cd_PessoaUsuaria comes first, so
    ' code that reads by ordinal position cannot be shared with _consultarSQLSelect; No_CheckSum
    ' is not returned.
    _SQL.AppendLine("SELECT ")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_PessoaUsuaria,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaAPagar,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaAReceber,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaAReceberAFaturar,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaAtivoImobilizado,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaCaixa,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaCartaFreteAFaturar,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaChequeEmCarteira,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaChequeTrocoEmitido,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaDespesaPerdaEstoque,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaDiferencaCaixa,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaEstoque,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaHaverCliente,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaLucroAcumulado,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaPrejuizoAcumulado,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaReceitaSobraEstoque,")
    _SQL.AppendLine("       ParametroContaGerencial.Cd_ContaValeAFaturar,")
    _SQL.AppendLine("       ParametroContaGerencial.Ic_Sincronizado")
    _SQL.AppendLine("FROM   ParametroContaGerencial")

    Dim _Where As Boolean

    If CdPessoaUsuaria <> Nothing Then
      If Not _Where Then
        _SQL.AppendLine("WHERE    ")
        _Where = True
      Else
        _SQL.AppendLine("         And ")
      End If
      _SQL.AppendLine("ParametroContaGerencial.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    Return _SQL.ToString()
  End Function

  ''' <summary>
  ''' Returns one checksum per matching row. With a nonzero code and no matching row the result is
  ''' empty, so callers must handle the case of no rows as well as the case of a changed value.
  ''' </summary>
  Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer) As String
    Dim _SQL As System.Text.StringBuilder = New System.Text.StringBuilder()

    _SQL.AppendLine("SELECT ")
    _SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    _SQL.AppendLine("FROM   ParametroContaGerencial")

    Dim _Where As Boolean

    If CdPessoaUsuaria <> Nothing Then
      If Not _Where Then
        _SQL.AppendLine("WHERE    ")
        _Where = True
      Else
        _SQL.AppendLine("         And ")
      End If
      _SQL.AppendLine("ParametroContaGerencial.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    Return _SQL.ToString()
  End Function

  ''' <summary>
  ''' Eighteen columns, including Cd_PessoaUsuaria. No_CheckSumPAF is not among them, so the new row
  ''' needs _selectUpDateCheckSumDeRegistroPAFSQL before its record check can read zero. The count
  ''' in CheckSumTabela is not touched either, so the table check reports 1 after this insert until
  ''' _selectUpDateCheckSumDeTabelaPAFSQL runs.
  ''' </summary>
  Friend Shared Function _consultarSQLInsert() As String
    Dim _SQL As Text.StringBuilder = New Text.StringBuilder

    _SQL.AppendLine("INSERT INTO ParametroContaGerencial")
    _SQL.AppendLine("           (Cd_ContaAPagar")
    _SQL.AppendLine("           ,Cd_ContaAReceber")
    _SQL.AppendLine("           ,Cd_ContaAReceberAFaturar")
    _SQL.AppendLine("           ,Cd_ContaAtivoImobilizado")
    _SQL.AppendLine("           ,Cd_ContaCaixa")
    _SQL.AppendLine("           ,Cd_ContaCartaFreteAFaturar")
    _SQL.AppendLine("           ,Cd_ContaChequeEmCarteira")
    _SQL.AppendLine("           ,Cd_ContaChequeTrocoEmitido")
    _SQL.AppendLine("           ,Cd_ContaDespesaPerdaEstoque")
    _SQL.AppendLine("           ,Cd_ContaDiferencaCaixa")
    _SQL.AppendLine("           ,Cd_ContaEstoque")
    _SQL.AppendLine("           ,Cd_ContaHaverCliente")
    _SQL.AppendLine("           ,Cd_ContaLucroAcumulado")
    _SQL.AppendLine("           ,Cd_ContaPrejuizoAcumulado")
    _SQL.AppendLine("           ,Cd_ContaReceitaSobraEstoque")
    _SQL.AppendLine("           ,Cd_ContaValeAFaturar")
    _SQL.AppendLine("           ,Cd_PessoaUsuaria")
    _SQL.AppendLine("           ,Ic_Sincronizado)")
    _SQL.AppendLine("VALUES")
    _SQL.AppendLine("           (@Cd_ContaAPagar")
    _SQL.AppendLine("           ,@Cd_ContaAReceber")
    _SQL.AppendLine("           ,@Cd_ContaAReceberAFaturar")
    _SQL.AppendLine("           ,@Cd_ContaAtivoImobilizado")
    _SQL.AppendLine("           ,@Cd_ContaCaixa")
    _SQL.AppendLine("           ,@Cd_ContaCartaFreteAFaturar")
    _SQL.AppendLine("           ,@Cd_ContaChequeEmCarteira")
    _SQL.AppendLine("           ,@Cd_ContaChequeTrocoEmitido")
    _SQL.AppendLine("           ,@Cd_ContaDespesaPerdaEstoque")
    _SQL.AppendLine("           ,@Cd_ContaDiferencaCaixa")
    _SQL.AppendLine("           ,@Cd_ContaEstoque")
    _SQL.AppendLine("           ,@Cd_ContaHaverCliente")
    _SQL.AppendLine("           ,@Cd_ContaLucroAcumulado")
    _SQL.AppendLine("           ,@Cd_ContaPrejuizoAcumulado")
    _SQL.AppendLine("           ,@Cd_ContaReceitaSobraEstoque")
    _SQL.AppendLine("           ,@Cd_ContaValeAFaturar")
    _SQL.AppendLine("           ,@Cd_PessoaUsuaria")
    _SQL.AppendLine("           ,@Ic_Sincronizado)")

    Return _SQL.ToString()
  End Function

  ''' <summary>
  ''' Cd_PessoaUsuaria only selects the row and is never changed. All seventeen checksummed columns
  ''' can change here, so the record stamp must be rerun afterwards, or the record validation
  ''' returns a nonzero difference.
  ''' </summary>
  Friend Shared Function _consultarSQLUpdate() As String
    Dim _SQL As Text.StringBuilder = New Text.StringBuilder

    _SQL.AppendLine("Update ParametroContaGerencial")
    _SQL.AppendLine("SET    Cd_ContaAPagar = @Cd_ContaAPagar")
    _SQL.AppendLine("      ,Cd_ContaAReceber = @Cd_ContaAReceber")
    _SQL.AppendLine("      ,Cd_ContaAReceberAFaturar = @Cd_ContaAReceberAFaturar")
    _SQL.AppendLine("      ,Cd_ContaAtivoImobilizado = @Cd_ContaAtivoImobilizado")
    _SQL.AppendLine("      ,Cd_ContaCaixa = @Cd_ContaCaixa")
    _SQL.AppendLine("      ,Cd_ContaCartaFreteAFaturar = @Cd_ContaCartaFreteAFaturar")
    _SQL.AppendLine("      ,Cd_ContaChequeEmCarteira = @Cd_ContaChequeEmCarteira")
    _SQL.AppendLine("      ,Cd_ContaChequeTrocoEmitido = @Cd_ContaChequeTrocoEmitido")
    _SQL.AppendLine("      ,Cd_ContaDespesaPerdaEstoque = @Cd_ContaDespesaPerdaEstoque")
    _SQL.AppendLine("      ,Cd_ContaDiferencaCaixa = @Cd_ContaDiferencaCaixa")
    _SQL.AppendLine("      ,Cd_ContaEstoque = @Cd_ContaEstoque")
    _SQL.AppendLine("      ,Cd_ContaHaverCliente = @Cd_ContaHaverCliente")
    _SQL.AppendLine("      ,Cd_ContaLucroAcumulado = @Cd_ContaLucroAcumulado")
    _SQL.AppendLine("      ,Cd_ContaPrejuizoAcumulado = @Cd_ContaPrejuizoAcumulado")
    _SQL.AppendLine("      ,Cd_ContaReceitaSobraEstoque = @Cd_ContaReceitaSobraEstoque")
    _SQL.AppendLine("      ,Cd_ContaValeAFaturar = @Cd_ContaValeAFaturar")
    _SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
    _SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

    Return _SQL.ToString()
  End Function

  ''' <summary>
  ''' Deletes all rows for the user, which lowers the row count. The table stamp must be refreshed
  ''' afterwards, or the table validation returns a negative difference, such as -1 for one deleted
  ''' row.
  ''' </summary>
  Friend Shared Function _consultarSQLDelete() As String
    Dim _SQL As Text.StringBuilder = New Text.StringBuilder

    _SQL.AppendLine("DELETE ")
    _SQL.AppendLine("FROM   ParametroContaGerencial")
    _SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

    Return _SQL.ToString()
  End Function

  ''' <summary>
  ''' Stores in No_CheckSumPAF a checksum over a fixed string literal followed by the sixteen
  ''' Cd_Conta columns and Ic_Sincronizado; Cd_PessoaUsuaria is left out and only narrows the
  ''' update. The literal and the column order must stay identical to those in
  ''' _selectValidarCheckSumDeRegistroPAFSQL, because BINARY_CHECKSUM depends on both, and any
  ''' mismatch makes every checked row report a nonzero difference.
  ''' </summary>
  Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
    Dim _SQL As New Text.StringBuilder
    _SQL.AppendLine("Update ParametroContaGerencial")
    _SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_ContaAPagar")
    _SQL.AppendLine("      ,Cd_ContaAReceber")
    _SQL.AppendLine("      ,Cd_ContaAReceberAFaturar")
    _SQL.AppendLine("      ,Cd_ContaAtivoImobilizado")
    _SQL.AppendLine("      ,Cd_ContaCaixa")
    _SQL.AppendLine("      ,Cd_ContaCartaFreteAFaturar")
    _SQL.AppendLine("      ,Cd_ContaChequeEmCarteira")
    _SQL.AppendLine("      ,Cd_ContaChequeTrocoEmitido")
    _SQL.AppendLine("      ,Cd_ContaDespesaPerdaEstoque")
    _SQL.AppendLine("      ,Cd_ContaDiferencaCaixa")
    _SQL.AppendLine("      ,Cd_ContaEstoque")
    _SQL.AppendLine("      ,Cd_ContaHaverCliente")
    _SQL.AppendLine("      ,Cd_ContaLucroAcumulado")
    _SQL.AppendLine("      ,Cd_ContaPrejuizoAcumulado")
    _SQL.AppendLine("      ,Cd_ContaReceitaSobraEstoque")
    _SQL.AppendLine("      ,Cd_ContaValeAFaturar")
    _SQL.AppendLine("      ,Ic_Sincronizado)")
    ' Restamps one user's row only, so it must run after the insert or update of that row has been
    ' executed; before the insert there is no row to update.
    _SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    Return _SQL.ToString()
  End Function

  ''' <summary>
  ''' Stores the current row count, not a hash: with 3 rows, the CheckSumTabela row named
  ''' ParametroContaGerencial gets 3. If no such row exists, the UPDATE affects nothing and nothing
  ''' signals it.
  ''' </summary>
  Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
    Dim _SQL As New Text.StringBuilder
    _SQL.AppendLine("UPDATE CheckSumTabela")
    _SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ParametroContaGerencial)")
    _SQL.AppendLine("WHERE  Nm_Tabela = 'ParametroContaGerencial'")
    Return _SQL.ToString()
  End Function

  ''' <summary>
  ''' Returns a single row holding the count minus the stored value: 4 rows against a stored 3 gives
  ''' 1, 2 rows against 3 gives -1, and 0 means the counts agree. Without a matching CheckSumTabela
  ''' row the subquery is NULL and so is the result; with more than one matching row SQL Server
  ''' raises an error, because the subquery must yield one value.
  ''' </summary>
  Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
    Dim _SQL As New Text.StringBuilder
    _SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
    _SQL.AppendLine("                             FROM   CheckSumTabela")
    _SQL.AppendLine("                            WHERE  Nm_Tabela = 'ParametroContaGerencial') As Qt_DiferencaCheckSum")
    _SQL.AppendLine("FROM   ParametroContaGerencial")
    Return _SQL.ToString()
  End Function

  ''' <summary>
  ''' Recomputes the stamp with the same literal and columns and subtracts it from the stored one,
  ''' so 0 means the two agree. For example, a write that changes Cd_ContaCaixa without restamping
  ''' makes the recomputed value differ, and the result is nonzero. A NULL No_ChecksumPAF, as on a
  ''' row never stamped, yields NULL, and a code with no row yields no result row.
  ''' </summary>
  Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
    Dim _SQL As New Text.StringBuilder
    _SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_ContaAPagar")
    _SQL.AppendLine("      ,Cd_ContaAReceber")
    _SQL.AppendLine("      ,Cd_ContaAReceberAFaturar")
    _SQL.AppendLine("      ,Cd_ContaAtivoImobilizado")
    _SQL.AppendLine("      ,Cd_ContaCaixa")
    _SQL.AppendLine("      ,Cd_ContaCartaFreteAFaturar")
    _SQL.AppendLine("      ,Cd_ContaChequeEmCarteira")
    _SQL.AppendLine("      ,Cd_ContaChequeTrocoEmitido")
    _SQL.AppendLine("      ,Cd_ContaDespesaPerdaEstoque")
    _SQL.AppendLine("      ,Cd_ContaDiferencaCaixa")
    _SQL.AppendLine("      ,Cd_ContaEstoque")
    _SQL.AppendLine("      ,Cd_ContaHaverCliente")
    _SQL.AppendLine("      ,Cd_ContaLucroAcumulado")
    _SQL.AppendLine("      ,Cd_ContaPrejuizoAcumulado")
    _SQL.AppendLine("      ,Cd_ContaReceitaSobraEstoque")
    _SQL.AppendLine("      ,Cd_ContaValeAFaturar")
    _SQL.AppendLine("      ,Ic_Sincronizado)")
    _SQL.AppendLine("FROM   ParametroContaGerencial")
    _SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    Return _SQL.ToString()
  End Function

End Class
