Class ExtratoTEFDALSQL
   
#Region "SEQUENCIADOR"

#Region "Consulta"
   ''' <summary>
   ''' Returns a two-statement batch: the SELECT reads the counter before the UPDATE adds one, so
   ''' the result set carries the value held before this call. For example, a counter at 41 returns
   ''' 41 and leaves 42 behind. If no SequenciadorGeral row has this attribute, the SELECT yields no
   ''' rows and the UPDATE changes nothing.
   ''' </summary>
   Friend Shared Function _consultarSQLSelectIdentificador() As String
      Dim SQL As New System.Text.StringBuilder
      SQL.AppendLine("Select  SequenciadorGeral.No_Sequencial")
      SQL.AppendLine("FROM    SequenciadorGeral")
      SQL.AppendLine("WHERE   Nm_Atributo = 'Cd_ExtratoTef'")

      ' The increment runs in the same batch so the value just read is consumed at once. A later
      ' call then reads the next number instead of the same one.
      SQL.AppendLine("UPDATE SequenciadorGeral ")
      SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
      SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_ExtratoTef'")
      Return SQL.ToString
   End Function
   ''' <summary>
   ''' An alternative way to find the highest key, taken from the data itself instead of the counter
   ''' table. IsNull turns the NULL that Max gives on an empty table into 0, so a caller adding one
   ''' gets 1 for the first row.
   ''' </summary>
   Friend Shared Function _obterUltimoCdExtratoTefSQL() As String
      Dim SQL As New System.Text.StringBuilder
      SQL.AppendLine("Select IsNull(Max(Cd_ExtratoTef),0) As Cd_ExtratoTef")
      SQL.AppendLine("From   ExtratoTEF")
      Return SQL.ToString
   End Function
#End Region

#End Region

#Region "SELECT"

#Region "Consulta"
   Friend Shared Function _consultarSQLSelect(Optional ByVal CdExtratoTef As Int32 = 0,
                                              Optional ByVal CdPessoaUsuaria As Int32 = 0) As String
      Dim SQL As New System.Text.StringBuilder
      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       ExtratoTEF.Cd_ExtratoTef,")
      SQL.AppendLine("       ExtratoTEF.Cd_PessoaUsuaria,")
      SQL.AppendLine("       ExtratoTEF.Cd_TefHouse,")
      SQL.AppendLine("       ExtratoTEF.Ds_Autorizacao,")
      SQL.AppendLine("       ExtratoTEF.Ds_EstadoTransacao,")
      SQL.AppendLine("       ExtratoTEF.Ds_Loja,")
      SQL.AppendLine("       ExtratoTEF.Ds_ModoEntrada,")
      SQL.AppendLine("       ExtratoTEF.Ds_NumeroCartao,")
      SQL.AppendLine("       ExtratoTEF.Ds_PDV,")
      SQL.AppendLine("       ExtratoTEF.Ds_TipoCartao,")
      SQL.AppendLine("       ExtratoTEF.Ds_TipoProduto,")
      SQL.AppendLine("       ExtratoTEF.Dt_DocumentoFiscal,")
      SQL.AppendLine("       ExtratoTEF.Dt_Transacao,")
      SQL.AppendLine("       ExtratoTEF.Ic_Duplicado,")
      SQL.AppendLine("       ExtratoTEF.Nm_Bandeira,")
      SQL.AppendLine("       ExtratoTEF.Nm_Rede,")
      SQL.AppendLine("       ExtratoTEF.No_DocumentoFiscal,")
      SQL.AppendLine("       ExtratoTEF.No_Estabelecimento,")
      SQL.AppendLine("       ExtratoTEF.No_Parcela,")
      SQL.AppendLine("       ExtratoTEF.No_TransacaoAdquirente,")
      SQL.AppendLine("       ExtratoTEF.No_TransacaoTefHouse,")
      SQL.AppendLine("       ExtratoTEF.Vl_Saque,")
      SQL.AppendLine("       ExtratoTEF.Vl_Transacao,")
      ' BINARY_CHECKSUM(*) is computed by SQL Server over all columns of the row. It comes back as
      ' an extra column next to the explicit list.
      SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      SQL.AppendLine("FROM   ExtratoTEF")
      ' Criterio starts False and records whether WHERE has been written. The first active filter
      ' therefore emits WHERE and any later one emits And. Because CdExtratoTef is tested first,
      ' its Else branch can never run, while the same pattern keeps adding filters uniform.
      Dim Criterio As Boolean
      If CdExtratoTef <> 0 Then
         If Not Criterio Then
            SQL.AppendLine("WHERE    ")
            Criterio = True
         Else
            SQL.AppendLine("         And ")
         End If
         SQL.AppendLine("ExtratoTEF.Cd_ExtratoTef=@CdExtratoTef")
      End If
      ' Reached whether or not the key filter was added. When it was, Criterio is True and this
      ' condition is joined with And, giving "WHERE Cd_ExtratoTef=@CdExtratoTef And
      ' Cd_PessoaUsuaria=@CdPessoaUsuaria".
      If CdPessoaUsuaria <> 0 Then
         If Not Criterio Then
            SQL.AppendLine("WHERE    ")
            Criterio = True
         Else
            SQL.AppendLine("         And ")
         End If
         SQL.AppendLine("ExtratoTEF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
      End If

      Return SQL.ToString
   End Function
   ''' <summary>
   ''' Produces the same text as _consultarSQLSelect, but both arguments are mandatory and passed
   ''' ByRef. The body only reads them, so the caller's variables come back unchanged. Passing 0
   ''' still drops the matching filter.
   ''' </summary>
   Friend Shared Function _obterSQLSelect(ByRef CdExtratoTef As Int32,
                                           ByRef CdPessoaUsuaria As Int32) As String
      Dim SQL As New System.Text.StringBuilder
      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       ExtratoTEF.Cd_ExtratoTef,")
      SQL.AppendLine("       ExtratoTEF.Cd_PessoaUsuaria,")
      SQL.AppendLine("       ExtratoTEF.Cd_TefHouse,")
      SQL.AppendLine("       ExtratoTEF.Ds_Autorizacao,")
      SQL.AppendLine("       ExtratoTEF.Ds_EstadoTransacao,")
      SQL.AppendLine("       ExtratoTEF.Ds_Loja,")
      SQL.AppendLine("       ExtratoTEF.Ds_ModoEntrada,")
      SQL.AppendLine("       ExtratoTEF.Ds_NumeroCartao,")
      SQL.AppendLine("       ExtratoTEF.Ds_PDV,")
      SQL.AppendLine("       ExtratoTEF.Ds_TipoCartao,")
      SQL.AppendLine("       ExtratoTEF.Ds_TipoProduto,")
      SQL.AppendLine("       ExtratoTEF.Dt_DocumentoFiscal,")
      SQL.AppendLine("       ExtratoTEF.Dt_Transacao,")
      SQL.AppendLine("       ExtratoTEF.Ic_Duplicado,")
      SQL.AppendLine("       ExtratoTEF.Nm_Bandeira,")
      SQL.AppendLine("       ExtratoTEF.Nm_Rede,")
      SQL.AppendLine("       ExtratoTEF.No_DocumentoFiscal,")
      SQL.AppendLine("       ExtratoTEF.No_Estabelecimento,")
      SQL.AppendLine("       ExtratoTEF.No_Parcela,")
      SQL.AppendLine("       ExtratoTEF.No_TransacaoAdquirente,")
      SQL.AppendLine("       ExtratoTEF.No_TransacaoTefHouse,")
      SQL.AppendLine("       ExtratoTEF.Vl_Saque,")
      SQL.AppendLine("       ExtratoTEF.Vl_Transacao,")
      SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      SQL.AppendLine("FROM   ExtratoTEF")
      Dim Criterio As Boolean
      If CdExtratoTef <> 0 Then
         If Not Criterio Then
            SQL.AppendLine("WHERE    ")
            Criterio = True
         Else
            SQL.AppendLine("         And ")
         End If
         SQL.AppendLine("ExtratoTEF.Cd_ExtratoTef=@CdExtratoTef")
      End If
      If CdPessoaUsuaria <> 0 Then
         If Not Criterio Then
            SQL.AppendLine("WHERE    ")
            Criterio = True
         Else
            SQL.AppendLine("         And ")
         End If
         SQL.AppendLine("ExtratoTEF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
      End If
      Return SQL.ToString
   End Function
   ''' <summary>
   ''' Same column list and filter rules as the other reads, but without the checksum column. The
   ''' result holds only table data, so a caller can test for the presence of rows.
   ''' </summary>
   Friend Shared Function _existeSQLSelect(ByRef CdExtratoTef As Int32,
                                           ByRef CdPessoaUsuaria As Int32) As String
      Dim SQL As New System.Text.StringBuilder
      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       ExtratoTEF.Cd_ExtratoTef,")
      SQL.AppendLine("       ExtratoTEF.Cd_PessoaUsuaria,")
      SQL.AppendLine("       ExtratoTEF.Cd_TefHouse,")
      SQL.AppendLine("       ExtratoTEF.Ds_Autorizacao,")
      SQL.AppendLine("       ExtratoTEF.Ds_EstadoTransacao,")
      SQL.AppendLine("       ExtratoTEF.Ds_Loja,")
      SQL.AppendLine("       ExtratoTEF.Ds_ModoEntrada,")
      SQL.AppendLine("       ExtratoTEF.Ds_NumeroCartao,")
      SQL.AppendLine("       ExtratoTEF.Ds_PDV,")
      SQL.AppendLine("       ExtratoTEF.Ds_TipoCartao,")
      SQL.AppendLine("       ExtratoTEF.Ds_TipoProduto,")
      SQL.AppendLine("       ExtratoTEF.Dt_DocumentoFiscal,")
      SQL.AppendLine("       ExtratoTEF.Dt_Transacao,")
      SQL.AppendLine("       ExtratoTEF.Ic_Duplicado,")
      SQL.AppendLine("       ExtratoTEF.Nm_Bandeira,")
      SQL.AppendLine("       ExtratoTEF.Nm_Rede,")
      SQL.AppendLine("       ExtratoTEF.No_DocumentoFiscal,")
      SQL.AppendLine("       ExtratoTEF.No_Estabelecimento,")
      SQL.AppendLine("       ExtratoTEF.No_Parcela,")
      SQL.AppendLine("       ExtratoTEF.No_TransacaoAdquirente,")
      SQL.AppendLine("       ExtratoTEF.No_TransacaoTefHouse,")
      SQL.AppendLine("       ExtratoTEF.Vl_Saque,")
      ' The last listed column has no trailing comma because no checksum column follows it here.
      SQL.AppendLine("       ExtratoTEF.Vl_Transacao")
      SQL.AppendLine("FROM   ExtratoTEF")
      Dim Criterio As Boolean
      If CdExtratoTef <> 0 Then
         If Not Criterio Then
            SQL.AppendLine("WHERE    ")
            Criterio = True
         Else
            SQL.AppendLine("         And ")
         End If
         SQL.AppendLine("ExtratoTEF.Cd_ExtratoTef=@CdExtratoTef")
      End If
      If CdPessoaUsuaria <> 0 Then
         If Not Criterio Then
            SQL.AppendLine("WHERE    ")
            Criterio = True
         Else
            SQL.AppendLine("         And ")
         End If
         SQL.AppendLine("ExtratoTEF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
      End If
      Return SQL.ToString
   End Function
   ''' <summary>
   ''' Returns only the checksum column under the same optional filters. A caller can compare a
   ''' stored No_CheckSum from the full read with the row's current value without fetching every
   ''' column.
   ''' </summary>
   Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdExtratoTef As Int32,
                                                    ByRef CdPessoaUsuaria As Int32) As String
      Dim SQL As New System.Text.StringBuilder
      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      SQL.AppendLine("FROM   ExtratoTEF")
      Dim Criterio As Boolean
      If CdExtratoTef <> 0 Then
         If Not Criterio Then
            SQL.AppendLine("WHERE    ")
            Criterio = True
         Else
            SQL.AppendLine("         And ")
         End If
         SQL.AppendLine("ExtratoTEF.Cd_ExtratoTef=@CdExtratoTef")
      End If
      If CdPessoaUsuaria <> 0 Then
         If Not Criterio Then
            SQL.AppendLine("WHERE    ")
            Criterio = True
         Else
            SQL.AppendLine("         And ")
         End If
         SQL.AppendLine("ExtratoTEF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
      End If
      Return SQL.ToString
   End Function

#End Region

#End Region

#Region "INSERT"

#Region "Consulta"
   ''' <summary>
   ''' The column list and VALUES list must stay in the same order, one entry per column. Adding a
   ''' column means adding it to both lists and binding a new parameter.
   ''' </summary>
   Friend Shared Function _consultarSQLInsert() As String
      Dim SQL As New System.Text.StringBuilder
      SQL.AppendLine("INSERT INTO ExtratoTEF")
      SQL.AppendLine("           (Cd_ExtratoTef")
      SQL.AppendLine("           ,Cd_PessoaUsuaria")
      SQL.AppendLine("           ,Cd_TefHouse")
      SQL.AppendLine("           ,Ds_Autorizacao")
      SQL.AppendLine("           ,Ds_EstadoTransacao")
      SQL.AppendLine("           ,Ds_Loja")
      SQL.AppendLine("           ,Ds_ModoEntrada")
      SQL.AppendLine("           ,Ds_NumeroCartao")
      SQL.AppendLine("           ,Ds_PDV")
      SQL.AppendLine("           ,Ds_TipoCartao")
      SQL.AppendLine("           ,Ds_TipoProduto")
      SQL.AppendLine("           ,Dt_DocumentoFiscal")
      SQL.AppendLine("           ,Dt_Transacao")
      SQL.AppendLine("           ,Ic_Duplicado")
      SQL.AppendLine("           ,Nm_Bandeira")
      SQL.AppendLine("           ,Nm_Rede")
      SQL.AppendLine("           ,No_DocumentoFiscal")
      SQL.AppendLine("           ,No_Estabelecimento")
      SQL.AppendLine("           ,No_Parcela")
      SQL.AppendLine("           ,No_TransacaoAdquirente")
      SQL.AppendLine("           ,No_TransacaoTefHouse")
      SQL.AppendLine("           ,Vl_Saque")
      SQL.AppendLine("           ,Vl_Transacao)")
      SQL.AppendLine("VALUES")
      ' The key is a supplied parameter, so the caller must obtain Cd_ExtratoTef first. Insert
      ' parameters are named with underscores (@Cd_ExtratoTef), unlike the read filters
      ' (@CdExtratoTef).
      SQL.AppendLine("           (@Cd_ExtratoTef")
      SQL.AppendLine("           ,@Cd_PessoaUsuaria")
      SQL.AppendLine("           ,@Cd_TefHouse")
      SQL.AppendLine("           ,@Ds_Autorizacao")
      SQL.AppendLine("           ,@Ds_EstadoTransacao")
      SQL.AppendLine("           ,@Ds_Loja")
      SQL.AppendLine("           ,@Ds_ModoEntrada")
      SQL.AppendLine("           ,@Ds_NumeroCartao")
      SQL.AppendLine("           ,@Ds_PDV")
      SQL.AppendLine("           ,@Ds_TipoCartao")
      SQL.AppendLine("           ,@Ds_TipoProduto")
      SQL.AppendLine("           ,@Dt_DocumentoFiscal")
      SQL.AppendLine("           ,@Dt_Transacao")
      SQL.AppendLine("           ,@Ic_Duplicado")
      SQL.AppendLine("           ,@Nm_Bandeira")
      SQL.AppendLine("           ,@Nm_Rede")
      SQL.AppendLine("           ,@No_DocumentoFiscal")
      SQL.AppendLine("           ,@No_Estabelecimento")
      SQL.AppendLine("           ,@No_Parcela")
      SQL.AppendLine("           ,@No_TransacaoAdquirente")
      SQL.AppendLine("           ,@No_TransacaoTefHouse")
      SQL.AppendLine("           ,@Vl_Saque")
      SQL.AppendLine("           ,@Vl_Transacao)")
      Return SQL.ToString
   End Function
#End Region

#End Region

#Region "UPDATE"

#Region "Consulta"
   Friend Shared Function _consultarSQLUpdate() As String
      Dim SQL As New System.Text.StringBuilder
      SQL.AppendLine("Update ExtratoTEF")
      SQL.AppendLine("SET    Cd_TefHouse = @Cd_TefHouse")
      SQL.AppendLine("      ,Ds_Autorizacao = @Ds_Autorizacao")
      SQL.AppendLine("      ,Ds_EstadoTransacao = @Ds_EstadoTransacao")
      SQL.AppendLine("      ,Ds_Loja = @Ds_Loja")
      SQL.AppendLine("      ,Ds_ModoEntrada = @Ds_ModoEntrada")
      SQL.AppendLine("      ,Ds_NumeroCartao = @Ds_NumeroCartao")
      SQL.AppendLine("      ,Ds_PDV = @Ds_PDV")
      SQL.AppendLine("      ,Ds_TipoCartao = @Ds_TipoCartao")
      SQL.AppendLine("      ,Ds_TipoProduto = @Ds_TipoProduto")
      SQL.AppendLine("      ,Dt_DocumentoFiscal = @Dt_DocumentoFiscal")
      SQL.AppendLine("      ,Dt_Transacao = @Dt_Transacao")
      SQL.AppendLine("      ,Ic_Duplicado = @Ic_Duplicado")
      SQL.AppendLine("      ,Nm_Bandeira = @Nm_Bandeira")
      SQL.AppendLine("      ,Nm_Rede = @Nm_Rede")
      SQL.AppendLine("      ,No_DocumentoFiscal = @No_DocumentoFiscal")
      SQL.AppendLine("      ,No_Estabelecimento = @No_Estabelecimento")
      SQL.AppendLine("      ,No_Parcela = @No_Parcela")
      SQL.AppendLine("      ,No_TransacaoAdquirente = @No_TransacaoAdquirente")
      SQL.AppendLine("      ,No_TransacaoTefHouse = @No_TransacaoTefHouse")
      SQL.AppendLine("      ,Vl_Saque = @Vl_Saque")
      SQL.AppendLine("      ,Vl_Transacao = @Vl_Transacao")
      ' Both key parts are required. A row is touched only when the statement code and the user
      ' code match together, and a mismatch updates zero rows without an error.
      SQL.AppendLine("WHERE  Cd_ExtratoTef = @Cd_ExtratoTef")
      SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
      Return SQL.ToString
   End Function
#End Region

#End Region

#Region "DELETE"

#Region "Consulta"
   ''' <summary>
   ''' Deletes at most the rows matching both key parts, using the same underscore parameter names
   ''' as insert and update.
   ''' </summary>
   Friend Shared Function _consultarSQLDelete() As String
      Dim SQL As New System.Text.StringBuilder
      SQL.AppendLine("DELETE ")
      SQL.AppendLine("FROM   ExtratoTEF")
      SQL.AppendLine("WHERE  Cd_ExtratoTef = @Cd_ExtratoTef")
      SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
      Return SQL.ToString
   End Function
#End Region

#End Region

#Region "POS DML"
   Friend Shared Function _ajustarTransacaoTEFAPartirDoExtratoTEFSQL() As String
      Dim SQL As New System.Text.StringBuilder
      SQL.AppendLine("--1) Cria a tabela temporária")

      ' The drop runs before the CREATE so a table left by an earlier run in the same session does
      ' not make CREATE TABLE fail. The same drops are repeated at the end.
      SQL.AppendLine("--9) Exclui as tabelas temporárias")
      SQL.AppendLine("if object_id('tempdb..#TransacaoComErro') is not null")
      SQL.AppendLine("   drop table #TransacaoComErro")
      SQL.AppendLine("")
      SQL.AppendLine("if object_id('tempdb..#RecebimentoInsert') is not null")
      SQL.AppendLine("   drop table #RecebimentoInsert")
      SQL.AppendLine("")
      ' Each row pairs a TransacaoTEF with the statement row (Cd_ExtratoTef) and the invoice it
      ' was matched to. No_Recebimento holds 0 where the transaction had none, which is how step 3
      ' picks rows that need a new receipt.
      SQL.AppendLine("CREATE TABLE #TransacaoComErro (")
      SQL.AppendLine("    Cd_PessoaUsuaria int NOT NULL,")
      SQL.AppendLine("    No_TransacaoTEF int NOT NULL,")
      SQL.AppendLine("    No_Recebimento int NOT NULL,")
      SQL.AppendLine("    Cd_Caixa int NULL,")
      SQL.AppendLine("    Cd_TipoNF tinyint NOT NULL,")
      SQL.AppendLine("    No_Nota int NOT NULL,")
      SQL.AppendLine("    Dt_Emissao date NULL,")
      SQL.AppendLine("    Cd_ExtratoTef bigint NOT NULL,")
      SQL.AppendLine("    Vl_Transacao money NOT NULL,")
      SQL.AppendLine("    Dt_Transacao datetime NOT NULL)")
      SQL.AppendLine("")
      SQL.AppendLine("--2) Identificar quais transações estão com problema")
      SQL.AppendLine("--2.1) Salva as transações com problema, para casos em que existe o número do recebimento")
      SQL.AppendLine("--     e existe relação com recebimento nota saida")
      ' Sub-steps 2.1 to 2.5 try linking routes in order: receipt-to-invoice, fuelling item,
      ' direct invoice, receipt without invoice, and nothing at all. A transaction already saved
      ' by an earlier sub-step is skipped by the NOT EXISTS test, so the earliest matching route
      ' supplies its invoice data.
      SQL.AppendLine("INSERT INTO #TransacaoComErro")
      SQL.AppendLine("SELECT  TransacaoTEF.Cd_PessoaUsuaria,")
      SQL.AppendLine("        TransacaoTEF.No_TransacaoTEF,")
      SQL.AppendLine("        IsNull(TransacaoTEF.No_Recebimento,0) As No_Recebimento,")
      SQL.AppendLine("        TransacaoTEF.Cd_Caixa,")
      SQL.AppendLine("        NotaSaida.Cd_TipoNF,")
      SQL.AppendLine("        NotaSaida.No_Nota,")
      SQL.AppendLine("        Convert(Date,NotaSaida.Dt_Emissao) As Dt_Emissao,")
      SQL.AppendLine("        ExtratoTEF.Cd_ExtratoTef,")
      SQL.AppendLine("        ExtratoTEF.Vl_Transacao,")
      SQL.AppendLine("        ExtratoTEF.Dt_Transacao")
      SQL.AppendLine("FROM    ExtratoTEF")
      SQL.AppendLine("        INNER JOIN TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = ExtratoTEF.Cd_PessoaUsuaria")
      SQL.AppendLine("                   And TransacaoTEF.No_TransacaoTEF = ExtratoTEF.No_DocumentoFiscal")
      SQL.AppendLine("        INNER JOIN RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
      SQL.AppendLine("                   And RecebimentoNotaSaida.No_Recebimento = TransacaoTEF.No_Recebimento")
      SQL.AppendLine("        INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
      SQL.AppendLine("                   And NotaSaida.Cd_TipoNF = RecebimentoNotaSaida.Cd_TipoNF")
      SQL.AppendLine("                   And NotaSaida.No_Nota = RecebimentoNotaSaida.No_Nota")
      ' Every sub-step shares these filters. They keep the current user, statement dates on or
      ' after @DtInicial, rows not flagged as duplicate, the two listed states, and a non-empty
      ' authorization. IsNull(...,'') <> '' excludes both NULL and empty text.
      SQL.AppendLine("WHERE   ExtratoTEF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
      SQL.AppendLine("        And Convert(Date,ExtratoTEF.Dt_Transacao) >= @DtInicial")
      SQL.AppendLine("        And NOT EXISTS (SELECT * FROM #TransacaoComErro WHERE No_TransacaoTEF = TransacaoTEF.No_TransacaoTEF)")
      SQL.AppendLine("        And ExtratoTEF.Ic_Duplicado = 0")
      SQL.AppendLine("        And ExtratoTEF.Ds_EstadoTransacao IN ('Efetuada Local', 'Efetuada PDV')")
      SQL.AppendLine("		And IsNull(ExtratoTEF.Ds_Autorizacao,'') <> ''")
      ' The invoice must be issued no earlier than the transaction's date. A transaction with no
      ' date is accepted so it can be filled in from the statement.
      SQL.AppendLine("        And (Convert(Date,NotaSaida.Dt_Emissao) >= Convert(Date,TransacaoTEF.Dt_Transacao)")
      SQL.AppendLine("             Or TransacaoTEF.Dt_Transacao IS NULL)")
      ' Only rows that differ from the statement in acquirer number, authorization, date or amount
      ' count as problems. A NULL transaction date is replaced by today, so it usually compares as
      ' different. Note that a NULL on either side of <> makes that single test unknown, not true.
      SQL.AppendLine("        And (TransacaoTEF.No_Transacao <> ExtratoTEF.No_TransacaoAdquirente")
      SQL.AppendLine("             Or TransacaoTEF.Ds_Autorizacao <> ExtratoTEF.Ds_Autorizacao")
      SQL.AppendLine("             Or Convert(Date, IsNull(TransacaoTEF.Dt_Transacao, GetDate())) <> Convert(Date,ExtratoTEF.Dt_Transacao)")
      SQL.AppendLine("             Or TransacaoTEF.Vl_Transacao <> ExtratoTEF.Vl_Transacao)")
      SQL.AppendLine("")
      SQL.AppendLine("--2.2) Salva As transações com problema, para casos em que NÃO existe o número Do recebimento")
      SQL.AppendLine("--     e existe código Do abastecimento")
      SQL.AppendLine("INSERT INTO #TransacaoComErro")
      SQL.AppendLine("Select  TransacaoTEF.Cd_PessoaUsuaria,")
      SQL.AppendLine("        TransacaoTEF.No_TransacaoTEF,")
      SQL.AppendLine("        IsNull(TransacaoTEF.No_Recebimento,0) As No_Recebimento,")
      SQL.AppendLine("        TransacaoTEF.Cd_Caixa,")
      SQL.AppendLine("        NotaSaida.Cd_TipoNF,")
      SQL.AppendLine("        NotaSaida.No_Nota,")
      SQL.AppendLine("        Convert(Date,NotaSaida.Dt_Emissao) As Dt_Emissao,")
      SQL.AppendLine("        ExtratoTEF.Cd_ExtratoTef,")
      SQL.AppendLine("        ExtratoTEF.Vl_Transacao,")
      SQL.AppendLine("        ExtratoTEF.Dt_Transacao")
      SQL.AppendLine("FROM    ExtratoTEF")
      SQL.AppendLine("        INNER JOIN TransacaoTEF On TransacaoTEF.Cd_PessoaUsuaria = ExtratoTEF.Cd_PessoaUsuaria ")
      SQL.AppendLine("                   And TransacaoTEF.No_TransacaoTEF = ExtratoTEF.No_DocumentoFiscal")
      ' The LEFT JOIN together with the "Is NULL" test below keeps only transactions with no
      ' receipt-to-invoice link. The invoice is reached instead through Abastecimento and
      ' ItemNotaSaida.
      SQL.AppendLine("        LEFT JOIN  RecebimentoNotaSaida On RecebimentoNotaSaida.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
      SQL.AppendLine("                   And RecebimentoNotaSaida.No_Recebimento = TransacaoTEF.No_Recebimento")
      SQL.AppendLine("        INNER JOIN Abastecimento On Abastecimento.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
      SQL.AppendLine("                   And Abastecimento.Cd_Abastecimento = TransacaoTEF.Cd_Abastecimento")
      SQL.AppendLine("        INNER JOIN ItemNotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
      SQL.AppendLine("                   And ItemNotaSaida.Cd_Abastecimento = Abastecimento.Cd_Abastecimento")
      SQL.AppendLine("        INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
      SQL.AppendLine("                   And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
      SQL.AppendLine("                   And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
      SQL.AppendLine("WHERE   ExtratoTEF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
      SQL.AppendLine("        And Convert(Date,ExtratoTEF.Dt_Transacao) >= @DtInicial")
      SQL.AppendLine("        And Not EXISTS (Select * FROM #TransacaoComErro WHERE No_TransacaoTEF = TransacaoTEF.No_TransacaoTEF)")
      SQL.AppendLine("        And ExtratoTEF.Ic_Duplicado = 0")
      SQL.AppendLine("        And ExtratoTEF.Ds_EstadoTransacao In ('Efetuada Local', 'Efetuada PDV')")
      SQL.AppendLine("		And IsNull(ExtratoTEF.Ds_Autorizacao,'') <> ''")
      SQL.AppendLine("        And (Convert(Date,NotaSaida.Dt_Emissao) >= Convert(Date,TransacaoTEF.Dt_Transacao)")
      SQL.AppendLine("             Or TransacaoTEF.Dt_Transacao IS NULL)")
      SQL.AppendLine("        And RecebimentoNotaSaida.No_Recebimento Is NULL")
      SQL.AppendLine("        --Acho que não precisava disso, só o fato de não de não existir,")
      SQL.AppendLine("        --linha acima, já define que a trasação está com erro, Fulano 31/12/2020")
      SQL.AppendLine("        And (TransacaoTEF.No_Transacao <> ExtratoTEF.No_TransacaoAdquirente")
      SQL.AppendLine("             Or TransacaoTEF.Ds_Autorizacao <> ExtratoTEF.Ds_Autorizacao")
      SQL.AppendLine("             Or Convert(Date,IsNull(TransacaoTEF.Dt_Transacao,Getdate())) <> Convert(Date,ExtratoTEF.Dt_Transacao)")
      SQL.AppendLine("             Or TransacaoTEF.Vl_Transacao <> ExtratoTEF.Vl_Transacao)")
      SQL.AppendLine("")
      SQL.AppendLine("--2.3) Salva as transações com problema, para casos em que NÃO existe o número do recebimento, não exite o código do abastecimento")
      SQL.AppendLine("--     mas existe o número da nota")
      ' This route reads the invoice keys stored directly on TransacaoTEF and requires both
      ' receipt and fuelling code to be absent. It therefore always stores No_Recebimento as 0,
      ' and step 3 creates a receipt for it.
      SQL.AppendLine("INSERT INTO #TransacaoComErro")
      SQL.AppendLine("SELECT  TransacaoTEF.Cd_PessoaUsuaria,")
      SQL.AppendLine("        TransacaoTEF.No_TransacaoTEF,")
      SQL.AppendLine("        IsNull(TransacaoTEF.No_Recebimento,0) As No_Recebimento,")
      SQL.AppendLine("        TransacaoTEF.Cd_Caixa,")
      SQL.AppendLine("        NotaSaida.Cd_TipoNF,")
      SQL.AppendLine("        NotaSaida.No_Nota,")
      SQL.AppendLine("        Convert(Date,NotaSaida.Dt_Emissao) As Dt_Emissao,")
      SQL.AppendLine("        ExtratoTEF.Cd_ExtratoTef,")
      SQL.AppendLine("        ExtratoTEF.Vl_Transacao,")
      SQL.AppendLine("        ExtratoTEF.Dt_Transacao")
      SQL.AppendLine("FROM    ExtratoTEF")
      SQL.AppendLine("        INNER JOIN TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = ExtratoTEF.Cd_PessoaUsuaria ")
      SQL.AppendLine("                   And TransacaoTEF.No_TransacaoTEF = ExtratoTEF.No_DocumentoFiscal")
      SQL.AppendLine("        INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
      SQL.AppendLine("                   And NotaSaida.Cd_TipoNF = TransacaoTEF.Cd_TipoNF")
      SQL.AppendLine("                   And NotaSaida.No_Nota = TransacaoTEF.No_Nota")
      SQL.AppendLine("WHERE   ExtratoTEF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
      SQL.AppendLine("        And Convert(Date,ExtratoTEF.Dt_Transacao) >= @DtInicial")
      SQL.AppendLine("        And NOT EXISTS (SELECT * FROM #TransacaoComErro WHERE No_TransacaoTEF = TransacaoTEF.No_TransacaoTEF)")
      SQL.AppendLine("        And ExtratoTEF.Ic_Duplicado = 0")
      SQL.AppendLine("        And ExtratoTEF.Ds_EstadoTransacao IN ('Efetuada Local', 'Efetuada PDV')")
      SQL.AppendLine("		And IsNull(ExtratoTEF.Ds_Autorizacao,'') <> ''")
      SQL.AppendLine("        And (Convert(Date,NotaSaida.Dt_Emissao) >= Convert(Date,TransacaoTEF.Dt_Transacao)")
      SQL.AppendLine("             Or TransacaoTEF.Dt_Transacao IS NULL)")
      SQL.AppendLine("        And TransacaoTEF.No_Recebimento IS NULL")
      SQL.AppendLine("        And TransacaoTEF.Cd_Abastecimento IS NULL")
      SQL.AppendLine("        -- Acho que não precisava disso (abaixo), só o fato de não de não existir,")
      SQL.AppendLine("        --linha acima, já define que a trasação está com erro, Fulano 31/12/2020")
      SQL.AppendLine("        And (TransacaoTEF.No_Transacao <> ExtratoTEF.No_TransacaoAdquirente")
      SQL.AppendLine("             Or TransacaoTEF.Ds_Autorizacao <> ExtratoTEF.Ds_Autorizacao")
      SQL.AppendLine("             Or Convert(Date, IsNull(TransacaoTEF.Dt_Transacao, GetDate())) <> Convert(Date,ExtratoTEF.Dt_Transacao)")
      SQL.AppendLine("             Or TransacaoTEF.Vl_Transacao <> ExtratoTEF.Vl_Transacao)")
      SQL.AppendLine("")
      SQL.AppendLine("--2.4) Salva As transações com problema, para casos em que existe o número Do recebimento, ")
      SQL.AppendLine("--     NÃO existe código Do abastecimento e NÃO exite o número da nota")
      ' Here the transaction has a receipt but neither a fuelling code nor an invoice number.
      ' Invoice fields are filled with 0 and the current date, and step 6 then skips any link for
      ' these rows.
      SQL.AppendLine("INSERT INTO #TransacaoComErro")
      SQL.AppendLine("Select  TransacaoTEF.Cd_PessoaUsuaria,")
      SQL.AppendLine("        TransacaoTEF.No_TransacaoTEF,")
      SQL.AppendLine("        IsNull(TransacaoTEF.No_Recebimento,0) As No_Recebimento,")
      SQL.AppendLine("        TransacaoTEF.Cd_Caixa,")
      SQL.AppendLine("        0 As Cd_TipoNF,")
      SQL.AppendLine("        0 As No_Nota,")
      SQL.AppendLine("        GetDate() As Dt_Emissao,")
      SQL.AppendLine("        ExtratoTEF.Cd_ExtratoTef,")
      SQL.AppendLine("        ExtratoTEF.Vl_Transacao,")
      SQL.AppendLine("        ExtratoTEF.Dt_Transacao")
      SQL.AppendLine("FROM    ExtratoTEF")
      SQL.AppendLine("        INNER JOIN TransacaoTEF On TransacaoTEF.Cd_PessoaUsuaria = ExtratoTEF.Cd_PessoaUsuaria ")
      SQL.AppendLine("                   And TransacaoTEF.No_TransacaoTEF = ExtratoTEF.No_DocumentoFiscal")
      SQL.AppendLine("WHERE   ExtratoTEF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
      SQL.AppendLine("        And Convert(Date,ExtratoTEF.Dt_Transacao) >= @DtInicial")
      SQL.AppendLine("        And Not EXISTS (Select * FROM #TransacaoComErro WHERE No_TransacaoTEF = TransacaoTEF.No_TransacaoTEF)")
      SQL.AppendLine("        And ExtratoTEF.Ic_Duplicado = 0")
      SQL.AppendLine("        And ExtratoTEF.Ds_EstadoTransacao In ('Efetuada Local', 'Efetuada PDV')")
      SQL.AppendLine("		And IsNull(ExtratoTEF.Ds_Autorizacao,'') <> ''")
      SQL.AppendLine("        And TransacaoTEF.No_Recebimento Is Not NULL")
      SQL.AppendLine("        And TransacaoTEF.Cd_Abastecimento Is NULL")
      SQL.AppendLine("        And TransacaoTEF.No_Nota Is NULL")
      SQL.AppendLine("		-- Acho que não precisava disso (abaixo), só o fato de não de não existir,")
      SQL.AppendLine("		--linha acima, já define que a trasação está com erro, Fulano 31/12/2020")
      SQL.AppendLine("        And (TransacaoTEF.No_Transacao <> ExtratoTEF.No_TransacaoAdquirente")
      SQL.AppendLine("             Or TransacaoTEF.Ds_Autorizacao <> ExtratoTEF.Ds_Autorizacao")
      SQL.AppendLine("             Or Convert(Date, IsNull(TransacaoTEF.Dt_Transacao, GetDate())) <> Convert(Date,ExtratoTEF.Dt_Transacao)")
      SQL.AppendLine("             Or TransacaoTEF.Vl_Transacao <> ExtratoTEF.Vl_Transacao)")
      SQL.AppendLine("")
      SQL.AppendLine("--2.5) Salva As transações com problema, para casos em que NÃO existe o número Do recebimento, ")
      SQL.AppendLine("--     NÃO existe código Do abastecimento e NÃO exite o número da nota")
      ' The final sweep takes transactions with no receipt and no fuelling code whatever their
      ' values. Unlike the earlier sub-steps, it applies no mismatch test and no invoice-date
      ' test, so each such matching statement row is recorded.
      SQL.AppendLine("INSERT INTO #TransacaoComErro")
      SQL.AppendLine("Select  TransacaoTEF.Cd_PessoaUsuaria,")
      SQL.AppendLine("        TransacaoTEF.No_TransacaoTEF,")
      SQL.AppendLine("        IsNull(TransacaoTEF.No_Recebimento,0) As No_Recebimento,")
      SQL.AppendLine("        TransacaoTEF.Cd_Caixa,")
      SQL.AppendLine("        0 As Cd_TipoNF,")
      SQL.AppendLine("        0 As No_Nota,")
      SQL.AppendLine("        GetDate() As Dt_Emissao,")
      SQL.AppendLine("        ExtratoTEF.Cd_ExtratoTef,")
      SQL.AppendLine("        ExtratoTEF.Vl_Transacao,")
      SQL.AppendLine("        ExtratoTEF.Dt_Transacao")
      SQL.AppendLine("FROM    ExtratoTEF")
      SQL.AppendLine("        INNER JOIN TransacaoTEF On TransacaoTEF.Cd_PessoaUsuaria = ExtratoTEF.Cd_PessoaUsuaria ")
      SQL.AppendLine("                   And TransacaoTEF.No_TransacaoTEF = ExtratoTEF.No_DocumentoFiscal")
      SQL.AppendLine("WHERE   ExtratoTEF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
      SQL.AppendLine("        And Convert(Date,ExtratoTEF.Dt_Transacao) >= @DtInicial")
      SQL.AppendLine("        And Not EXISTS (Select * FROM #TransacaoComErro WHERE No_TransacaoTEF = TransacaoTEF.No_TransacaoTEF)")
      SQL.AppendLine("        And TransacaoTEF.No_Recebimento Is NULL")
      SQL.AppendLine("        And TransacaoTEF.Cd_Abastecimento Is NULL")
      SQL.AppendLine("        And ExtratoTEF.Ic_Duplicado = 0")
      SQL.AppendLine("        And ExtratoTEF.Ds_EstadoTransacao In ('Efetuada Local', 'Efetuada PDV')")
      SQL.AppendLine("		And IsNull(ExtratoTEF.Ds_Autorizacao,'') <> ''")
      SQL.AppendLine("")
      SQL.AppendLine("--3) Para os casos em que não existe código do recebimento, insere os esses abastecimento em tabela temporária")
      ' SELECT ... INTO creates #RecebimentoInsert from the result. Only transactions saved with
      ' No_Recebimento = 0 get a new receipt, and the literal columns are fixed defaults copied
      ' into each new Recebimento row.
      SQL.AppendLine("SELECT Cd_PessoaUsuaria")
      SQL.AppendLine("      ,No_TransacaoTEF")
      ' The new number is text: counter plus row position, followed by the No_BD value from
      ' Parametro. For example, a counter of 100 and a No_BD that converts to '7' give '1017' for
      ' the first row and '1027' for the second. ROW_NUMBER ordered by No_TransacaoTEF keeps the
      ' numbering repeatable.
      SQL.AppendLine("      ,Convert(Varchar,(SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'No_Recebimento') + (ROW_NUMBER() OVER(ORDER BY No_TransacaoTEF ASC))) + (SELECT Convert(Varchar,No_BD) FROM Parametro)  As No_Recebimento")
      SQL.AppendLine("      ,20 As Tp_DocDebito")
      SQL.AppendLine("      ,197 As Cd_TipoRecebimento")
      SQL.AppendLine("      ,0 As Cd_BancoRec")
      SQL.AppendLine("      ,0 As Cd_AgenciaRec")
      SQL.AppendLine("      ,0 As Tp_Operacao")
      SQL.AppendLine("      ,0 As Cd_Tipo0")
      SQL.AppendLine("      ,0 AS Cd_Tipo1")
      SQL.AppendLine("      ,Convert(Date,Dt_Transacao) As Dt_Recebimento")
      SQL.AppendLine("      ,Vl_Transacao As Vl_Recebimento")
      SQL.AppendLine("      ,0 As Qt_DiasAtraso")
      SQL.AppendLine("      ,Vl_Transacao As Vl_Amortizacao")
      SQL.AppendLine("      ,0 As Vl_JurosRec")
      SQL.AppendLine("      ,0 As Tx_MoraRec")
      SQL.AppendLine("      ,GetDate() As Dt_Lancamento")
      SQL.AppendLine("      ,Cd_Caixa")
      SQL.AppendLine("      ,0 As No_Sangria")
      SQL.AppendLine("      ,0 As Ic_Suprimento")
      SQL.AppendLine("      ,0 As Ic_AjusteTipoRecebimento")
      SQL.AppendLine("      ,0 As Ic_Recebido")
      SQL.AppendLine("      ,0 As Ic_Depositado")
      SQL.AppendLine("      ,0 As Ic_Sincronizado")
      SQL.AppendLine("INTO  #RecebimentoInsert")
      SQL.AppendLine("FROM  #TransacaoComErro")
      SQL.AppendLine("WHERE No_Recebimento = 0")
      SQL.AppendLine("")
      SQL.AppendLine("--4) Incrementa o sequenciador geral na quanatidade de recebimentos que serão inseridos")
      SQL.AppendLine("UPDATE SequenciadorGeral")
      ' Advances the counter by the row count plus one. With 3 new receipts and a counter of 100,
      ' it becomes 104, past the 101 to 103 used in step 3. When no receipts are created it still
      ' advances by 1.
      SQL.AppendLine("SET    No_Sequencial = No_Sequencial + (SELECT Count(1) + 1 FROM #RecebimentoInsert)")
      SQL.AppendLine("WHERE  Nm_Atributo = 'No_Recebimento'")
      SQL.AppendLine("")
      SQL.AppendLine("--5) Insere os abastecimentos, lendo a tabela temporária, criada no passo 4")
      ' The insert column list matches the #RecebimentoInsert columns by position. No_TransacaoTEF
      ' is read from the temp table only for the joins in steps 6 and 7 and is not written here.
      SQL.AppendLine("INSERT INTO Recebimento(Cd_PessoaUsuaria,No_Recebimento,Tp_DocDebito,Cd_TipoRecebimento,Cd_BancoRec,Cd_AgenciaRec,Tp_Operacao,")
      SQL.AppendLine("                        Cd_Tipo0,Cd_Tipo1,Dt_Recebimento,Vl_Recebimento,Qt_DiasAtraso,Vl_Amortizacao,Vl_JurosRec,Tx_MoraRec,")
      SQL.AppendLine("                        Dt_Lancamento,Cd_Caixa,No_Sangria,Ic_Suprimento,Ic_AjusteTipoRecebimento,Ic_Recebido,Ic_Depositado,Ic_Sincronizado)")
      SQL.AppendLine("SELECT Cd_PessoaUsuaria,")
      SQL.AppendLine("       No_Recebimento,")
      SQL.AppendLine("       Tp_DocDebito,")
      SQL.AppendLine("       Cd_TipoRecebimento,")
      SQL.AppendLine("       Cd_BancoRec,")
      SQL.AppendLine("       Cd_AgenciaRec,")
      SQL.AppendLine("       Tp_Operacao,")
      SQL.AppendLine("       Cd_Tipo0,")
      SQL.AppendLine("       Cd_Tipo1,")
      SQL.AppendLine("       Dt_Recebimento,")
      SQL.AppendLine("       Vl_Recebimento,")
      SQL.AppendLine("       Qt_DiasAtraso,")
      SQL.AppendLine("       Vl_Amortizacao,")
      SQL.AppendLine("       Vl_JurosRec,")
      SQL.AppendLine("       Tx_MoraRec,")
      SQL.AppendLine("       Dt_Lancamento,")
      SQL.AppendLine("       Cd_Caixa,")
      SQL.AppendLine("       No_Sangria,")
      SQL.AppendLine("       Ic_Suprimento,")
      SQL.AppendLine("       Ic_AjusteTipoRecebimento,")
      SQL.AppendLine("       Ic_Recebido,")
      SQL.AppendLine("       Ic_Depositado,")
      SQL.AppendLine("       Ic_Sincronizado")
      SQL.AppendLine("FROM   #RecebimentoInsert")
      SQL.AppendLine("")
      SQL.AppendLine("--6) Faz o vínculo dos recebimenetos inseridos com a nota correspondente")
      ' Joins the new receipts back to their problem rows on No_TransacaoTEF to fetch the invoice
      ' keys. Rows stored with invoice number 0 (sub-steps 2.4 and 2.5) get no link.
      SQL.AppendLine("INSERT INTO RecebimentoNotaSaida(Cd_PessoaUsuaria,Cd_TipoNF,No_Nota,No_Recebimento)")
      SQL.AppendLine("SELECT #TransacaoComErro.Cd_PessoaUsuaria,")
      SQL.AppendLine("       #TransacaoComErro.Cd_TipoNF,")
      SQL.AppendLine("       #TransacaoComErro.No_Nota,")
      SQL.AppendLine("       #RecebimentoInsert.No_Recebimento")
      SQL.AppendLine("FROM   #RecebimentoInsert")
      SQL.AppendLine("       INNER JOIN #TransacaoComErro ON #TransacaoComErro.No_TransacaoTEF = #RecebimentoInsert.No_TransacaoTEF")
      SQL.AppendLine("WHERE  #TransacaoComErro.No_Nota <> 0")
      SQL.AppendLine("")
      SQL.AppendLine("--7) Com base nas tabelas temporárias, faz update da tabela de transações")
      ' Runs for every problem row, including those that already had a receipt. It overwrites
      ' network, acquirer number, authorization, host and local times, date, amount and brand with
      ' the statement's values. No_TipoParcelamento and No_TipoTransacao are set to fixed values.
      SQL.AppendLine("UPDATE TransacaoTEF")
      ' Two network names from the statement are renamed to the spelling TransacaoTEF uses, and
      ' any other name is copied as it is.
      SQL.AppendLine("SET    Nm_Rede = (Case ExtratoTEF.Nm_Rede")
      SQL.AppendLine("                       When 'Rede' Then 'Redecard'")
      SQL.AppendLine("                       When 'Cielo' Then 'Visanet'")
      SQL.AppendLine("                  Else ExtratoTEF.Nm_Rede")
      SQL.AppendLine("                  End),")
      SQL.AppendLine("       No_Transacao = ExtratoTEF.No_TransacaoAdquirente,")
      SQL.AppendLine("       Ds_Autorizacao = ExtratoTEF.Ds_Autorizacao,")
      SQL.AppendLine("       Hr_TransacaoHost = ExtratoTEF.Dt_Transacao,")
      SQL.AppendLine("       Hr_TransacaoLocal = ExtratoTEF.Dt_Transacao,")
      SQL.AppendLine("       No_TipoParcelamento = 0,")
      SQL.AppendLine("       Dt_Transacao = ExtratoTEF.Dt_Transacao,")
      ' The LEFT JOIN leaves #RecebimentoInsert columns NULL for transactions that got no new
      ' receipt. IsNull(...,0) > 0 then keeps the transaction's existing No_Recebimento, so only
      ' newly numbered rows receive a new receipt number.
      SQL.AppendLine("       No_Recebimento = (Case When IsNull(#RecebimentoInsert.No_Recebimento,0) > 0 Then #RecebimentoInsert.No_Recebimento")
      SQL.AppendLine("                              Else TransacaoTEF.No_Recebimento")
      SQL.AppendLine("                         End),")
      SQL.AppendLine("       Vl_Transacao = ExtratoTEF.Vl_Transacao,")
      SQL.AppendLine("       No_TipoTransacao = 1,")
      SQL.AppendLine("       Nm_Bandeira = ExtratoTEF.Nm_Bandeira,")
      SQL.AppendLine("")
      ' The state text is compared in upper case so letter case does not matter. States other than
      ' the two listed keep their current progress value, though step 2 already limits rows to
      ' those two.
      SQL.AppendLine("       No_AndamentoTransacaoTEF = (Case When Upper(ExtratoTEF.Ds_EstadoTransacao) = Upper('Efetuada PDV') Then 11")
      SQL.AppendLine("                                        When Upper(ExtratoTEF.Ds_EstadoTransacao) = Upper('Efetuada Local') Then 12")
      SQL.AppendLine("                                        Else No_AndamentoTransacaoTEF")
      SQL.AppendLine("                                   End)")
      SQL.AppendLine("FROM   #TransacaoComErro")
      SQL.AppendLine("       INNER JOIN TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = #TransacaoComErro.Cd_PessoaUsuaria")
      SQL.AppendLine("                  And TransacaoTEF.No_TransacaoTEF = #TransacaoComErro.No_TransacaoTEF")
      ' This join takes only the statement row stored in step 2, so the filters applied there
      ' also hold for the values copied here.
      SQL.AppendLine("       INNER JOIN ExtratoTEF ON ExtratoTEF.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
      SQL.AppendLine("                  And ExtratoTEF.No_DocumentoFiscal = TransacaoTEF.No_TransacaoTEF")
      SQL.AppendLine("                  And ExtratoTEF.Cd_ExtratoTef = #TransacaoComErro.Cd_ExtratoTef")
      ' Joined on both user and transaction number, so each transaction picks up at most the
      ' receipt created for it in step 3.
      SQL.AppendLine("       LEFT JOIN  #RecebimentoInsert ON #RecebimentoInsert.Cd_PessoaUsuaria = #TransacaoComErro.Cd_PessoaUsuaria")
      SQL.AppendLine("                  And #RecebimentoInsert.No_TransacaoTEF = #TransacaoComErro.No_TransacaoTEF")
      SQL.AppendLine("")
      SQL.AppendLine("--8) Corrige o valor do recebimento onde o valor for diferente da transação")
      ' Runs over every transaction of the user from @DtInicial on, not only the problem rows. Any
      ' linked receipt whose value differs, including one just created, takes the transaction's
      ' amount.
      SQL.AppendLine("UPDATE Recebimento")
      SQL.AppendLine("SET    Vl_Recebimento = TransacaoTEF.Vl_Transacao")
      SQL.AppendLine("FROM   TransacaoTEF")
      SQL.AppendLine("       INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
      SQL.AppendLine("                  And Recebimento.No_Recebimento = TransacaoTEF.No_Recebimento")
      SQL.AppendLine("WHERE  TransacaoTEF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
      SQL.AppendLine("       And Convert(Date,TransacaoTEF.Dt_Transacao) >= @DtInicial")
      SQL.AppendLine("       And Recebimento.Vl_Recebimento <> TransacaoTEF.Vl_Transacao")
      SQL.AppendLine("")
      SQL.AppendLine("--9) Exclui as tabelas temporárias")
      ' Cleans up at the end so a later run in the same session starts with no leftover temp
      ' tables.
      SQL.AppendLine("if object_id('tempdb..#TransacaoComErro') is not null")
      SQL.AppendLine("   drop table #TransacaoComErro")
      SQL.AppendLine("")
      SQL.AppendLine("if object_id('tempdb..#RecebimentoInsert') is not null")
      SQL.AppendLine("   drop table #RecebimentoInsert")
      Return SQL.ToString
   End Function
#End Region

End Class
