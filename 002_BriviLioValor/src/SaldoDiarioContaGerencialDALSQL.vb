''' <summary>
''' Builds the SQL text used to read, write and verify rows of the SaldoDiarioContaGerencial table,
''' where each row is identified by the three columns Cd_ContaGerencial, Cd_PessoaUsuaria and
''' Dt_Lancamento. Every method is shared and only returns a command string, and values are never
''' placed in the text, so the caller must create the command and bind each @ parameter by the exact
''' name used in that string. The select builders add a WHERE condition only for the filters given,
''' while insert, update and delete always match the full three-column key. A second group keeps two
''' integrity values: a per-row checksum in No_CheckSumPAF and a row count stored in CheckSumTabela.
''' Each of these has a query that reports how far the stored value differs from the current data.
''' </summary>
Friend Class SaldoDiarioContaGerencialDALSQL

  Friend Shared Function _consultarSQLSelectIdentificador() As String

    Dim comandoSQL As New System.Text.StringBuilder()

    Return comandoSQL.ToString()

  End Function

  Friend Shared Function _consultarSQLSelect(Optional ByVal CdContaGerencial As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtLancamento As DateTime = Nothing) As String

    Dim comandoSQL As New System.Text.StringBuilder

    comandoSQL.AppendLine("SELECT ")
    comandoSQL.AppendLine("       SaldoDiarioContaGerencial.Cd_ContaGerencial,")
    comandoSQL.AppendLine("       SaldoDiarioContaGerencial.Cd_PessoaUsuaria,")
    comandoSQL.AppendLine("       SaldoDiarioContaGerencial.Dt_Lancamento,")
    comandoSQL.AppendLine("       SaldoDiarioContaGerencial.Ic_Sincronizado,")
    comandoSQL.AppendLine("       SaldoDiarioContaGerencial.Vl_Credito,")
    comandoSQL.AppendLine("       SaldoDiarioContaGerencial.Vl_Debito,")
    comandoSQL.AppendLine("       SaldoDiarioContaGerencial.Vl_SaldoFinal,")
    comandoSQL.AppendLine("       SaldoDiarioContaGerencial.Vl_SaldoInicial,")
    ' BINARY_CHECKSUM(*) covers every column of the row, including ones not listed above. A caller
    ' can therefore compare No_CheckSum with a later read to notice that the stored row changed.
    comandoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    comandoSQL.AppendLine("FROM   SaldoDiarioContaGerencial")

    ' The filter parameters here are named without the underscore (@CdContaGerencial), unlike the
    ' insert, update and delete commands (@Cd_ContaGerencial). The caller must bind the names of
    ' exactly the filters that were included.
    Dim primeiraCondicao As Boolean

    If (CdContaGerencial <> 0) Then
      If (primeiraCondicao = False) Then
        comandoSQL.AppendLine("WHERE    ")
        primeiraCondicao = True
      Else
        comandoSQL.AppendLine("         And ")
      End If
      comandoSQL.AppendLine("SaldoDiarioContaGerencial.Cd_ContaGerencial=@CdContaGerencial")
    End If

    If (CdPessoaUsuaria <> 0) Then
      If (primeiraCondicao = False) Then
        comandoSQL.AppendLine("WHERE    ")
        primeiraCondicao = True
      Else
        comandoSQL.AppendLine("         And ")
      End If
      comandoSQL.AppendLine("SaldoDiarioContaGerencial.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    If (DtLancamento <> Nothing) Then
      If (primeiraCondicao = False) Then
        comandoSQL.AppendLine("WHERE    ")
        primeiraCondicao = True
      Else
        comandoSQL.AppendLine("         And ")
      End If
      comandoSQL.AppendLine("SaldoDiarioContaGerencial.Dt_Lancamento=@DtLancamento")
    End If

    Return comandoSQL.ToString

  End Function

  ''' <summary>
  ''' Produces the same text as _consultarSQLSelect for the same argument values. The arguments are
  ''' ByRef but only read, so the caller's variables are left unchanged. All three arguments are
  ''' required here, yet a 0 code or a Nothing date still drops that filter rather than matching it.
  ''' </summary>
  Friend Shared Function _obterSQLSelect(ByRef CdContaGerencial As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtLancamento As DateTime) As String

    Dim comandoSQL As New System.Text.StringBuilder

    comandoSQL.AppendLine("SELECT ")
    comandoSQL.AppendLine("       SaldoDiarioContaGerencial.Cd_ContaGerencial,")
    comandoSQL.AppendLine("       SaldoDiarioContaGerencial.Cd_PessoaUsuaria,")
    comandoSQL.AppendLine("       SaldoDiarioContaGerencial.Dt_Lancamento,")
    comandoSQL.AppendLine("       SaldoDiarioContaGerencial.Ic_Sincronizado,")
    comandoSQL.AppendLine("       SaldoDiarioContaGerencial.Vl_Credito,")
    comandoSQL.AppendLine("       SaldoDiarioContaGerencial.Vl_Debito,")
    comandoSQL.AppendLine("       SaldoDiarioContaGerencial.Vl_SaldoFinal,")
    comandoSQL.AppendLine("       SaldoDiarioContaGerencial.Vl_SaldoInicial,")
    comandoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    comandoSQL.AppendLine("FROM   SaldoDiarioContaGerencial")

    Dim primeiraCondicao As Boolean

    If (CdContaGerencial <> 0) Then
      If (primeiraCondicao = False) Then
        comandoSQL.AppendLine("WHERE    ")
        primeiraCondicao = True
      Else
        comandoSQL.AppendLine("         And ")
      End If
      comandoSQL.AppendLine("SaldoDiarioContaGerencial.Cd_ContaGerencial=@CdContaGerencial")
    End If

    If (CdPessoaUsuaria <> 0) Then
      If (primeiraCondicao = False) Then
        comandoSQL.AppendLine("WHERE    ")
        primeiraCondicao = True
      Else
        comandoSQL.AppendLine("         And ")
      End If
      comandoSQL.AppendLine("SaldoDiarioContaGerencial.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    If (DtLancamento <> Nothing) Then
      If (primeiraCondicao = False) Then
        comandoSQL.AppendLine("WHERE    ")
        primeiraCondicao = True
      Else
        comandoSQL.AppendLine("         And ")
      End If
      comandoSQL.AppendLine("SaldoDiarioContaGerencial.Dt_Lancamento=@DtLancamento")
    End If

    Return comandoSQL.ToString

  End Function

  ''' <summary>
  ''' Unlike the other selects, Cd_PessoaUsuaria comes before Cd_ContaGerencial and no checksum
  ''' column is returned. A reader that uses column positions instead of names must follow this
  ''' order. The filters are built the same way as in _consultarSQLSelect.
  ''' </summary>
  Friend Shared Function _existeSQLSelect(ByRef CdContaGerencial As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtLancamento As DateTime) As String

    Dim comandoSQL As New System.Text.StringBuilder

    comandoSQL.AppendLine("SELECT ")
    comandoSQL.AppendLine("       SaldoDiarioContaGerencial.Cd_PessoaUsuaria,")
    comandoSQL.AppendLine("       SaldoDiarioContaGerencial.Cd_ContaGerencial,")
    comandoSQL.AppendLine("       SaldoDiarioContaGerencial.Dt_Lancamento,")
    comandoSQL.AppendLine("       SaldoDiarioContaGerencial.Ic_Sincronizado,")
    comandoSQL.AppendLine("       SaldoDiarioContaGerencial.Vl_Credito,")
    comandoSQL.AppendLine("       SaldoDiarioContaGerencial.Vl_Debito,")
    comandoSQL.AppendLine("       SaldoDiarioContaGerencial.Vl_SaldoFinal,")
    comandoSQL.AppendLine("       SaldoDiarioContaGerencial.Vl_SaldoInicial")
    comandoSQL.AppendLine("FROM   SaldoDiarioContaGerencial")

    Dim primeiraCondicao As Boolean

    If (CdContaGerencial <> 0) Then
      If (primeiraCondicao = False) Then
        comandoSQL.AppendLine("WHERE    ")
        primeiraCondicao = True
      Else
        comandoSQL.AppendLine("         And ")
      End If
      comandoSQL.AppendLine("SaldoDiarioContaGerencial.Cd_ContaGerencial=@CdContaGerencial")
    End If

    If (CdPessoaUsuaria <> 0) Then
      If (primeiraCondicao = False) Then
        comandoSQL.AppendLine("WHERE    ")
        primeiraCondicao = True
      Else
        comandoSQL.AppendLine("         And ")
      End If
      comandoSQL.AppendLine("SaldoDiarioContaGerencial.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    If (DtLancamento <> Nothing) Then
      If (primeiraCondicao = False) Then
        comandoSQL.AppendLine("WHERE    ")
        primeiraCondicao = True
      Else
        comandoSQL.AppendLine("         And ")
      End If
      comandoSQL.AppendLine("SaldoDiarioContaGerencial.Dt_Lancamento=@DtLancamento")
    End If

    Return comandoSQL.ToString

  End Function

  ''' <summary>
  ''' Returns only the BINARY_CHECKSUM of each matching row, the same value as No_CheckSum in the
  ''' full selects. This lets a caller compare checksums without reading the data columns.
  ''' </summary>
  Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdContaGerencial As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtLancamento As DateTime) As String

    Dim comandoSQL As New System.Text.StringBuilder

    comandoSQL.AppendLine("SELECT ")
    comandoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    comandoSQL.AppendLine("FROM   SaldoDiarioContaGerencial")

    Dim primeiraCondicao As Boolean

    If (CdContaGerencial <> 0) Then
      If (primeiraCondicao = False) Then
        comandoSQL.AppendLine("WHERE    ")
        primeiraCondicao = True
      Else
        comandoSQL.AppendLine("         And ")
      End If
      comandoSQL.AppendLine("SaldoDiarioContaGerencial.Cd_ContaGerencial=@CdContaGerencial")
    End If

    If (CdPessoaUsuaria <> 0) Then
      If (primeiraCondicao = False) Then
        comandoSQL.AppendLine("WHERE    ")
        primeiraCondicao = True
      Else
        comandoSQL.AppendLine("         And ")
      End If
      comandoSQL.AppendLine("SaldoDiarioContaGerencial.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    If (DtLancamento <> Nothing) Then
      If (primeiraCondicao = False) Then
        comandoSQL.AppendLine("WHERE    ")
        primeiraCondicao = True
      Else
        comandoSQL.AppendLine("         And ")
      End If
      comandoSQL.AppendLine("SaldoDiarioContaGerencial.Dt_Lancamento=@DtLancamento")
    End If

    Return comandoSQL.ToString

  End Function

  ''' <summary>
  ''' The parameters use the underscored names. No_CheckSumPAF is not in the column list, so a new
  ''' row holds whatever the table supplies for it until the record checksum update runs for its
  ''' key. Until then the record validation cannot be expected to yield 0 for that row.
  ''' </summary>
  Friend Shared Function _consultarSQLInsert() As String

    Dim comandoSQL As New System.Text.StringBuilder

    comandoSQL.AppendLine("INSERT INTO SaldoDiarioContaGerencial")
    comandoSQL.AppendLine("           (Cd_ContaGerencial")
    comandoSQL.AppendLine("           ,Cd_PessoaUsuaria")
    comandoSQL.AppendLine("           ,Dt_Lancamento")
    comandoSQL.AppendLine("           ,Ic_Sincronizado")
    comandoSQL.AppendLine("           ,Vl_Credito")
    comandoSQL.AppendLine("           ,Vl_Debito")
    comandoSQL.AppendLine("           ,Vl_SaldoFinal")
    comandoSQL.AppendLine("           ,Vl_SaldoInicial)")
    comandoSQL.AppendLine("VALUES")
    comandoSQL.AppendLine("           (@Cd_ContaGerencial")
    comandoSQL.AppendLine("           ,@Cd_PessoaUsuaria")
    comandoSQL.AppendLine("           ,@Dt_Lancamento")
    comandoSQL.AppendLine("           ,@Ic_Sincronizado")
    comandoSQL.AppendLine("           ,@Vl_Credito")
    comandoSQL.AppendLine("           ,@Vl_Debito")
    comandoSQL.AppendLine("           ,@Vl_SaldoFinal")
    comandoSQL.AppendLine("           ,@Vl_SaldoInicial)")

    Return comandoSQL.ToString

  End Function

  Friend Shared Function _consultarSQLUpdate() As String

    Dim comandoSQL As New System.Text.StringBuilder

    ' Only the five non-key columns are changed, and the three key columns form the WHERE match. A
    ' key that does not exist therefore updates nothing instead of raising an error, and the keys
    ' themselves cannot be changed with this command.
    comandoSQL.AppendLine("Update SaldoDiarioContaGerencial")
    comandoSQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
    comandoSQL.AppendLine("      ,Vl_Credito = @Vl_Credito")
    comandoSQL.AppendLine("      ,Vl_Debito = @Vl_Debito")
    comandoSQL.AppendLine("      ,Vl_SaldoFinal = @Vl_SaldoFinal")
    comandoSQL.AppendLine("      ,Vl_SaldoInicial = @Vl_SaldoInicial")
    comandoSQL.AppendLine("WHERE  Cd_ContaGerencial = @Cd_ContaGerencial")
    comandoSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    comandoSQL.AppendLine("       And Dt_Lancamento = @Dt_Lancamento")

    Return comandoSQL.ToString

  End Function

  ''' <summary>
  ''' Removes the rows matching all three key columns. The stored count in CheckSumTabela is not
  ''' touched, so the table validation reports a difference until its update command runs again.
  ''' </summary>
  Friend Shared Function _consultarSQLDelete() As String

    Dim comandoSQL As New System.Text.StringBuilder

    comandoSQL.AppendLine("DELETE ")
    comandoSQL.AppendLine("FROM   SaldoDiarioContaGerencial")
    comandoSQL.AppendLine("WHERE  Cd_ContaGerencial = @Cd_ContaGerencial")
    comandoSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    comandoSQL.AppendLine("       And Dt_Lancamento = @Dt_Lancamento")

    Return comandoSQL.ToString

  End Function

  ''' <summary>
  ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM of a fixed string literal followed by the five
  ''' non-key columns of the row with the given key. It needs to run after each insert or update of
  ''' those columns. _selectValidarCheckSumDeRegistroPAFSQL recomputes the same expression, with the
  ''' same literal and column order, and any difference makes its result non-zero.
  ''' </summary>
  Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

    Dim comandoSQL As New System.Text.StringBuilder

    comandoSQL.AppendLine("Update SaldoDiarioContaGerencial")
    comandoSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca', Ic_Sincronizado")
    comandoSQL.AppendLine("      ,Vl_Credito")
    comandoSQL.AppendLine("      ,Vl_Debito")
    comandoSQL.AppendLine("      ,Vl_SaldoFinal")
    comandoSQL.AppendLine("      ,Vl_SaldoInicial)")
    comandoSQL.AppendLine("WHERE  Cd_ContaGerencial = @Cd_ContaGerencial")
    comandoSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    comandoSQL.AppendLine("       And Dt_Lancamento = @Dt_Lancamento")

    Return comandoSQL.ToString

  End Function

  ''' <summary>
  ''' The table checksum is simply the current row count, written into the CheckSumTabela row whose
  ''' Nm_Tabela is the table name. If that row does not exist, nothing is updated. Running this
  ''' after inserts and deletes keeps the stored count in step.
  ''' </summary>
  Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

    Dim comandoSQL As New System.Text.StringBuilder

    comandoSQL.AppendLine("UPDATE CheckSumTabela")
    comandoSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM SaldoDiarioContaGerencial)")
    comandoSQL.AppendLine("WHERE  Nm_Tabela = 'SaldoDiarioContaGerencial'")

    Return comandoSQL.ToString

  End Function

  ''' <summary>
  ''' Returns the current count minus the stored count. With 10 stored and 11 rows present, the
  ''' result is 1, and 0 means they agree. If CheckSumTabela has no row for the table, the subquery
  ''' yields NULL and so does the difference.
  ''' </summary>
  Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

    Dim comandoSQL As New System.Text.StringBuilder

    comandoSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
    comandoSQL.AppendLine("                             FROM   CheckSumTabela")
    comandoSQL.AppendLine("                            WHERE  Nm_Tabela = 'SaldoDiarioContaGerencial') As Qt_DiferencaCheckSum")
    comandoSQL.AppendLine("FROM   SaldoDiarioContaGerencial")

    Return comandoSQL.ToString

  End Function

  ''' <summary>
  ''' Returns the stored No_ChecksumPAF minus the recomputed checksum for the given key. The result
  ''' is 0 when the five columns still match what was stored and non-zero when they differ. It is
  ''' NULL when No_ChecksumPAF is NULL, and no row comes back when the key does not exist. A changed
  ''' value can, rarely, produce the same checksum and go unnoticed.
  ''' </summary>
  Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

    Dim comandoSQL As New System.Text.StringBuilder

    comandoSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca', Ic_Sincronizado")
    comandoSQL.AppendLine("      ,Vl_Credito")
    comandoSQL.AppendLine("      ,Vl_Debito")
    comandoSQL.AppendLine("      ,Vl_SaldoFinal")
    comandoSQL.AppendLine("      ,Vl_SaldoInicial)")
    comandoSQL.AppendLine("FROM   SaldoDiarioContaGerencial")
    comandoSQL.AppendLine("WHERE  Cd_ContaGerencial = @Cd_ContaGerencial")
    comandoSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    comandoSQL.AppendLine("       And Dt_Lancamento = @Dt_Lancamento")

    Return comandoSQL.ToString

  End Function

End Class
