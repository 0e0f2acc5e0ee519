Friend Class LanCCPessoaDALSQL

   Friend Shared Function _consultarSQLSelectIdentificador() As String
      Dim strBld As New Text.StringBuilder
      strBld.AppendLine("BEGIN TRAN")
      ' The value returned is built by joining two numbers as text and converting the result back
      ' to an integer. For example, No_Sequencial 15 and No_BD 3 give 153. It is read before the
      ' UPDATE below, so it is the counter's value before the increment.
      strBld.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) +  Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
      ' UPDLOCK with HOLDLOCK keeps the counter row locked until COMMIT TRAN. A second caller
      ' therefore cannot read the same No_Sequencial before this transaction has incremented it.
      strBld.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro  ")
      strBld.AppendLine("WHERE  Nm_Atributo = 'No_LancamentoCcPessoa'")
      strBld.AppendLine("UPDATE SequenciadorGeral ")
      strBld.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
      strBld.AppendLine("WHERE  Nm_Atributo = 'No_LancamentoCcPessoa'")
      strBld.AppendLine("COMMIT TRAN")
      Return strBld.ToString()
   End Function

   ''' <summary>
   ''' Each optional argument left at its default (0, or midnight on the zero date) adds no filter.
   ''' With every argument at its default, the query returns the whole table.
   ''' </summary>
   Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoa As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtLancamentoInicial As Date = #12:00:00 AM#, Optional ByVal DtLancamentoFinal As Date = #12:00:00 AM#, Optional ByVal NoLancamentoCcPessoa As Integer = 0) As String
      Dim strBld As New Text.StringBuilder
      ' Existe starts False. It records whether WHERE has already been written, so the first
      ' active filter opens the clause and each later one is joined with And.
      Dim Existe As Boolean

      strBld.AppendLine("SELECT ")
      strBld.AppendLine("       LanCCPessoa.Cd_Pessoa,")
      strBld.AppendLine("       LanCCPessoa.Cd_PessoaUsuaria,")
      strBld.AppendLine("       LanCCPessoa.Ds_Historico,")
      strBld.AppendLine("       LanCCPessoa.Dt_Lancamento,")
      strBld.AppendLine("       LanCCPessoa.Fl_Digitado,")
      strBld.AppendLine("       LanCCPessoa.Ic_Sincronizado,")
      strBld.AppendLine("       LanCCPessoa.No_LancamentoCcPessoa,")
      strBld.AppendLine("       LanCCPessoa.Tp_Lancamento,")
      strBld.AppendLine("       LanCCPessoa.Vl_Lancamento,")
      strBld.AppendLine("       LanCCPessoa.Vl_Saldo,")
      ' BINARY_CHECKSUM(*) returns one value computed over the row's columns.
      ' _obterNoCheckSumSQLSelect produces the same expression, so a caller can compare the two
      ' values for the same row.
      strBld.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      strBld.AppendLine("FROM   LanCCPessoa")

      If CdPessoa <> 0 Then
         If Existe = False Then
            strBld.AppendLine("WHERE    ")
            Existe = True
         Else
            strBld.AppendLine("         And ")
         End If
         strBld.AppendLine("LanCCPessoa.Cd_Pessoa=@CdPessoa")
      End If
      If CdPessoaUsuaria <> 0 Then
         If Existe = False Then
            strBld.AppendLine("WHERE    ")
            Existe = True
         Else
            strBld.AppendLine("         And ")
         End If
         strBld.AppendLine("LanCCPessoa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
      End If
      ' The date range is applied only when both bounds are set. Passing only DtLancamentoInicial
      ' adds no date filter at all, not an open-ended one.
      If DtLancamentoInicial <> #12:00:00 AM# And DtLancamentoFinal <> #12:00:00 AM# Then
         If Existe = False Then
            strBld.AppendLine("WHERE    ")
            Existe = True
         Else
            strBld.AppendLine("         And ")
         End If
         strBld.AppendLine("LanCCPessoa.Dt_Lancamento Between @DtLancamentoInicial AND @DtLancamentoFinal")
      End If
      If NoLancamentoCcPessoa <> 0 Then
         If Existe = False Then
            strBld.AppendLine("WHERE    ")
            Existe = True
         Else
            strBld.AppendLine("         And ")
         End If
         strBld.AppendLine("LanCCPessoa.No_LancamentoCcPessoa=@NoLancamentoCcPessoa")
      End If

      Return strBld.ToString()
   End Function

   ''' <summary>
   ''' Both arguments are ByRef but only read, never assigned. Passing 0 for either drops that
   ''' filter, so 0 and 0 yields an unfiltered SELECT over every row.
   ''' </summary>
   Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoLancamentoCcPessoa As Integer) As String
      Dim strBld As New Text.StringBuilder
      Dim Existe As Boolean

      strBld.AppendLine("SELECT ")
      strBld.AppendLine("       LanCCPessoa.Cd_Pessoa,")
      strBld.AppendLine("       LanCCPessoa.Cd_PessoaUsuaria,")
      strBld.AppendLine("       LanCCPessoa.Ds_Historico,")
      strBld.AppendLine("       LanCCPessoa.Dt_Lancamento,")
      strBld.AppendLine("       LanCCPessoa.Fl_Digitado,")
      strBld.AppendLine("       LanCCPessoa.Ic_Sincronizado,")
      strBld.AppendLine("       LanCCPessoa.No_LancamentoCcPessoa,")
      strBld.AppendLine("       LanCCPessoa.Tp_Lancamento,")
      strBld.AppendLine("       LanCCPessoa.Vl_Lancamento,")
      strBld.AppendLine("       LanCCPessoa.Vl_Saldo,")
      strBld.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      strBld.AppendLine("FROM   LanCCPessoa")

      If CdPessoaUsuaria <> 0 Then
         If Existe = False Then
            strBld.AppendLine("WHERE    ")
            Existe = True
         Else
            strBld.AppendLine("         And ")
         End If
         strBld.AppendLine("LanCCPessoa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
      End If
      If NoLancamentoCcPessoa <> 0 Then
         If Existe = False Then
            strBld.AppendLine("WHERE    ")
            Existe = True
         Else
            strBld.AppendLine("         And ")
         End If
         strBld.AppendLine("LanCCPessoa.No_LancamentoCcPessoa=@NoLancamentoCcPessoa")
      End If

      Return strBld.ToString()
   End Function

   ''' <summary>
   ''' Uses the same filters as _obterSQLSelect but returns no checksum column. Cd_PessoaUsuaria is
   ''' the first column here, so any reader that goes by column position sees a different order than
   ''' in the other SELECTs.
   ''' </summary>
   Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoLancamentoCcPessoa As Integer) As String
      Dim strBld As New Text.StringBuilder
      Dim Existe As Boolean

      strBld.AppendLine("SELECT ")
      strBld.AppendLine("       LanCCPessoa.Cd_PessoaUsuaria,")
      strBld.AppendLine("       LanCCPessoa.Cd_Pessoa,")
      strBld.AppendLine("       LanCCPessoa.Ds_Historico,")
      strBld.AppendLine("       LanCCPessoa.Dt_Lancamento,")
      strBld.AppendLine("       LanCCPessoa.Fl_Digitado,")
      strBld.AppendLine("       LanCCPessoa.Ic_Sincronizado,")
      strBld.AppendLine("       LanCCPessoa.No_LancamentoCcPessoa,")
      strBld.AppendLine("       LanCCPessoa.Tp_Lancamento,")
      strBld.AppendLine("       LanCCPessoa.Vl_Lancamento,")
      strBld.AppendLine("       LanCCPessoa.Vl_Saldo")
      strBld.AppendLine("FROM   LanCCPessoa")

      If CdPessoaUsuaria <> 0 Then
         If Existe = False Then
            strBld.AppendLine("WHERE    ")
            Existe = True
         Else
            strBld.AppendLine("         And ")
         End If
         strBld.AppendLine("LanCCPessoa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
      End If
      If NoLancamentoCcPessoa <> 0 Then
         If Existe = False Then
            strBld.AppendLine("WHERE    ")
            Existe = True
         Else
            strBld.AppendLine("         And ")
         End If
         strBld.AppendLine("LanCCPessoa.No_LancamentoCcPessoa=@NoLancamentoCcPessoa")
      End If

      Return strBld.ToString()
   End Function

   ''' <summary>
   ''' Returns only the checksum column, under the same filter rules as _obterSQLSelect. A row's
   ''' current value can then be fetched without reading its data.
   ''' </summary>
   Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoLancamentoCcPessoa As Integer) As String
      Dim strBld As New Text.StringBuilder
      Dim Existe As Boolean

      strBld.AppendLine("SELECT ")
      strBld.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      strBld.AppendLine("FROM   LanCCPessoa")

      If CdPessoaUsuaria <> 0 Then
         If Existe = False Then
            strBld.AppendLine("WHERE    ")
            Existe = True
         Else
            strBld.AppendLine("         And ")
         End If
         strBld.AppendLine("LanCCPessoa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
      End If
      If NoLancamentoCcPessoa <> 0 Then
         If Existe = False Then
            strBld.AppendLine("WHERE    ")
            Existe = True
         Else
            strBld.AppendLine("         And ")
         End If
         strBld.AppendLine("LanCCPessoa.No_LancamentoCcPessoa=@NoLancamentoCcPessoa")
      End If

      Return strBld.ToString()
   End Function

   Friend Shared Function _consultarSQLInsert() As String
      Dim strBld As New Text.StringBuilder

      strBld.AppendLine("INSERT INTO LanCCPessoa")
      strBld.AppendLine("           (Cd_Pessoa")
      strBld.AppendLine("           ,Cd_PessoaUsuaria")
      strBld.AppendLine("           ,Ds_Historico")
      strBld.AppendLine("           ,Dt_Lancamento")
      strBld.AppendLine("           ,Fl_Digitado")
      strBld.AppendLine("           ,Ic_Sincronizado")
      strBld.AppendLine("           ,No_LancamentoCcPessoa")
      strBld.AppendLine("           ,Tp_Lancamento")
      strBld.AppendLine("           ,Vl_Lancamento")
      strBld.AppendLine("           ,Vl_Saldo)")
      strBld.AppendLine("VALUES")
      strBld.AppendLine("           (@Cd_Pessoa")
      strBld.AppendLine("           ,@Cd_PessoaUsuaria")
      strBld.AppendLine("           ,@Ds_Historico")
      strBld.AppendLine("           ,@Dt_Lancamento")
      strBld.AppendLine("           ,@Fl_Digitado")
      strBld.AppendLine("           ,@Ic_Sincronizado")
      strBld.AppendLine("           ,@No_LancamentoCcPessoa")
      strBld.AppendLine("           ,@Tp_Lancamento")
      strBld.AppendLine("           ,@Vl_Lancamento")
      strBld.AppendLine("           ,@Vl_Saldo)")

      Return strBld.ToString()
   End Function

   ''' <summary>
   ''' Cd_PessoaUsuaria and No_LancamentoCcPessoa appear only in the WHERE clause. An update
   ''' therefore never changes a row's key pair, and a pair that matches no row updates nothing
   ''' without raising an error.
   ''' </summary>
   Friend Shared Function _consultarSQLUpdate() As String
      Dim strBld As New Text.StringBuilder

      strBld.AppendLine("Update LanCCPessoa")
      strBld.AppendLine("SET    Cd_Pessoa = @Cd_Pessoa")
      strBld.AppendLine("      ,Ds_Historico = @Ds_Historico")
      strBld.AppendLine("      ,Dt_Lancamento = @Dt_Lancamento")
      strBld.AppendLine("      ,Fl_Digitado = @Fl_Digitado")
      strBld.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
      strBld.AppendLine("      ,Tp_Lancamento = @Tp_Lancamento")
      strBld.AppendLine("      ,Vl_Lancamento = @Vl_Lancamento")
      strBld.AppendLine("      ,Vl_Saldo = @Vl_Saldo")
      strBld.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
      strBld.AppendLine("       And No_LancamentoCcPessoa = @No_LancamentoCcPessoa")

      Return strBld.ToString()
   End Function

   ''' <summary>
   ''' Deletes by the same key pair as the update. If both parameters match no row, nothing is
   ''' removed.
   ''' </summary>
   Friend Shared Function _consultarSQLDelete() As String
      Dim strBld As New Text.StringBuilder

      strBld.AppendLine("DELETE ")
      strBld.AppendLine("FROM   LanCCPessoa")
      strBld.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
      strBld.AppendLine("       And No_LancamentoCcPessoa = @No_LancamentoCcPessoa")

      Return strBld.ToString()
   End Function

   ''' <summary>
   ''' Writes a binary checksum of the listed columns into No_CheckSumPAF. The target row is located
   ''' by Cd_Pessoa, Dt_Lancamento and No_LancamentoCcPessoa, a different key set from the update
   ''' and delete above.
   ''' </summary>
   Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
      Dim strBld As New Text.StringBuilder

      strBld.AppendLine("Update LanCCPessoa")
      strBld.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Cd_SeqDespesa")
      strBld.AppendLine("      ,Ds_Historico")
      strBld.AppendLine("      ,Fl_Digitado")
      strBld.AppendLine("      ,Ic_Sincronizado")
      strBld.AppendLine("      ,Tp_Lancamento")
      strBld.AppendLine("      ,Vl_Lancamento")
      strBld.AppendLine("      ,Vl_Saldo")
      strBld.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")
      strBld.AppendLine("       And Dt_Lancamento = @Dt_Lancamento")
      strBld.AppendLine("       And No_LancamentoCcPessoa = @No_LancamentoCcPessoa")

      Return strBld.ToString()
   End Function

   ''' <summary>
   ''' Stores the table's current row count as the table-level check value in CheckSumTabela. This
   ''' makes it the baseline that _selectValidarCheckSumDeTabelaPAFSQL later compares against.
   ''' </summary>
   Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
      Dim strBld As New Text.StringBuilder

      strBld.AppendLine("UPDATE CheckSumTabela")
      ' Count(*) counts rows only, so edits that leave the number of rows unchanged do not alter
      ' this value.
      strBld.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM LanCCPessoa)")
      strBld.AppendLine("WHERE  Nm_Tabela = 'LanCCPessoa'")

      Return strBld.ToString()
   End Function

   ''' <summary>
   ''' Subtracts the stored count from the live row count. For example, a stored count of 10 with 12
   ''' rows now gives Qt_DiferencaCheckSum 2, and 0 means the counts agree. If no CheckSumTabela row
   ''' exists for 'LanCCPessoa', the subquery yields NULL and so does the result.
   ''' </summary>
   Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
      Dim strBld As New Text.StringBuilder

      strBld.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
      strBld.AppendLine("                             FROM   CheckSumTabela")
      strBld.AppendLine("                            WHERE  Nm_Tabela = 'LanCCPessoa') As Qt_DiferencaCheckSum")
      strBld.AppendLine("FROM   LanCCPessoa")

      Return strBld.ToString()
   End Function

   ''' <summary>
   ''' Subtracts a freshly computed checksum from the stored No_ChecksumPAF for one row, identified
   ''' by the same three keys the store step uses. A result of 0 means the stored and current values
   ''' match.
   ''' </summary>
   Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
      Dim strBld As New Text.StringBuilder

      strBld.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Cd_SeqDespesa")
      strBld.AppendLine("      ,Ds_Historico")
      strBld.AppendLine("      ,Fl_Digitado")
      strBld.AppendLine("      ,Ic_Sincronizado")
      strBld.AppendLine("      ,Tp_Lancamento")
      strBld.AppendLine("      ,Vl_Lancamento")
      strBld.AppendLine("      ,Vl_Saldo")
      strBld.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")
      strBld.AppendLine("       And Dt_Lancamento = @Dt_Lancamento")
      strBld.AppendLine("       And No_LancamentoCcPessoa = @No_LancamentoCcPessoa")

      Return strBld.ToString()
   End Function

   ''' <summary>
   ''' Lists the ledger entries linked to one revenue item through its receipts. It goes from
   ''' RecebimentoDeReceita to Recebimento, then through RecebimentoPorLanCcPessoa to LanCcPessoa,
   ''' returning one row per linked entry together with its receipt number.
   ''' </summary>
   Friend Shared Function _consultarLancamentoContaCorreteReceitaSQL() As String
      Dim strBld As New Text.StringBuilder

      strBld.AppendLine("SELECT LanCcPessoa.No_LancamentoCcPessoa,")
      strBld.AppendLine("       Recebimento.No_Recebimento,")
      strBld.AppendLine("       LanCcPessoa.Dt_Lancamento,")
      strBld.AppendLine("       LanCcPessoa.Ds_Historico,")
      strBld.AppendLine("       LanCcPessoa.Vl_Lancamento")
      strBld.AppendLine("FROM   RecebimentoDeReceita")
      strBld.AppendLine("       INNER JOIN Recebimento Recebimento On Recebimento.Cd_PessoaUsuaria = RecebimentoDeReceita.Cd_PessoaUsuaria")
      strBld.AppendLine("                                         And Recebimento.No_Recebimento = RecebimentoDeReceita.No_Recebimento")
      strBld.AppendLine("       INNER JOIN RecebimentoPorLanCcPessoa On RecebimentoPorLanCcPessoa.Cd_PessoaUsuaria = RecebimentoDeReceita.Cd_PessoaUsuaria")
      strBld.AppendLine("                                           And RecebimentoPorLanCcPessoa.No_Recebimento = RecebimentoDeReceita.No_Recebimento")
      ' Ledger rows are matched on Cd_Pessoa, Dt_Lancamento and No_LancamentoCcPessoa, the same
      ' three keys the PAF checksum statements use, not on Cd_PessoaUsuaria.
      strBld.AppendLine("       INNER JOIN LanCcPessoa On LanCcPessoa.Cd_Pessoa = RecebimentoPorLanCcPessoa.Cd_Pessoa")
      strBld.AppendLine("                             And LanCcPessoa.Dt_Lancamento = RecebimentoPorLanCcPessoa.Dt_Lancamento")
      strBld.AppendLine("                             And LanCcPessoa.No_LancamentoCcPessoa = RecebimentoPorLanCcPessoa.No_LancamentoCcPessoa")
      ' Both filters are required. @CdPessoaUsuaria and @NoReceita must be bound, since this
      ' statement has no optional-filter logic.
      strBld.AppendLine("WHERE RecebimentoDeReceita.Cd_PessoaUsuaria = @CdPessoaUsuaria")
      strBld.AppendLine("      And RecebimentoDeReceita.No_Receita = @NoReceita")
      strBld.AppendLine("")

      Return strBld.ToString()
   End Function

End Class
