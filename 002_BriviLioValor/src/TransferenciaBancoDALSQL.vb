''' <summary>
''' Builds the SQL text for transfers between two LanCcBancaria entries, an origin and a
''' destination, each stored by its No_LanCcBancaria number. A transfer's key comes from
''' _consultarSQLSelectIdentificador, and the selects add a condition only for arguments that differ
''' from their type default. The *PAF* methods form two check pairs. The first stores a checksum
''' over chosen columns of one row in No_CheckSumPAF and later subtracts a freshly computed one. The
''' second stores the table's row count in CheckSumTabela and later subtracts the current count. A
''' result of 0 in either check means nothing the check covers has changed.
''' </summary>
Class TransferenciaBancoDALSQL

#Region " _consultarSQLSelectIdentificador"

  ''' <summary>
  ''' Reads the current counter, appends Parametro.No_BD without padding, and then advances the
  ''' counter inside one transaction. For example, 57 and 3 give 573, while 57 and 12 give 5712. The
  ''' suffix width follows the number of digits in No_BD.
  ''' </summary>
  Friend Shared Function _consultarSQLSelectIdentificador() As String

    Dim SQL As New System.Text.StringBuilder

    SQL.AppendLine("BEGIN TRANSACTION")
    SQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
    ' UPDLOCK with HOLDLOCK holds the counter row until COMMIT, so concurrent callers wait rather
    ' than read the same number.
    SQL.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro  ")
    SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_TransferenciaBanco'")

    SQL.AppendLine("UPDATE SequenciadorGeral ")
    SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
    SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_TransferenciaBanco'")
    SQL.AppendLine("COMMIT TRANSACTION")

    Return SQL.ToString

  End Function

#End Region

#Region " _consultarSQLSelect "

  ''' <summary>
  ''' Builds a list query over TransferenciaBanco alone, without joins. Integer arguments left at 0
  ''' and dates left at Nothing add no condition.
  ''' </summary>
  Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTransferenciaBanco As Integer = 0, Optional ByVal DtTransferenciaBancoInicial As Date = Nothing, Optional ByVal DtTransferenciaBancoFinal As Date = Nothing, Optional NoLanCcBancariaDestino As Integer = Nothing, Optional NoLanCcBancariaOrigem As Integer = Nothing) As String

    Dim SQL As New System.Text.StringBuilder

    SQL.AppendLine("SELECT ")
    SQL.AppendLine("       TransferenciaBanco.Cd_PessoaUsuaria,")
    SQL.AppendLine("       TransferenciaBanco.Cd_TransferenciaBanco,")
    SQL.AppendLine("       TransferenciaBanco.Dt_TransferenciaBanco,")
    SQL.AppendLine("       TransferenciaBanco.Ic_Sincronizado,")
    SQL.AppendLine("       TransferenciaBanco.No_LanCcBancariaDestino,")
    SQL.AppendLine("       TransferenciaBanco.No_LanCcBancariaOrigem,")
    SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    SQL.AppendLine("FROM   TransferenciaBanco")

    ' The first emitted condition writes WHERE, and each later one is preceded by And.
    Dim Where As Boolean

    If CdPessoaUsuaria <> Nothing Then
      If Not Where Then
        SQL.AppendLine("WHERE    ")
        Where = True
      Else
        SQL.AppendLine("         And ")
      End If
      SQL.AppendLine("TransferenciaBanco.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    If CdTransferenciaBanco <> Nothing Then
      If Not Where Then
        SQL.AppendLine("WHERE    ")
        Where = True
      Else
        SQL.AppendLine("         And ")
      End If
      SQL.AppendLine("TransferenciaBanco.Cd_TransferenciaBanco=@CdTransferenciaBanco")
    End If
    ' The date condition is added only when both bounds are set. With And, both comparisons are
    ' evaluated, and a single bound is ignored.
    If DtTransferenciaBancoInicial <> Nothing And DtTransferenciaBancoFinal <> Nothing Then
      If Not Where Then
        SQL.AppendLine("WHERE    ")
        Where = True
      Else
        SQL.AppendLine("         And ")
      End If
      ' Converting the column to Date drops the time of day. A transfer at any hour of the final
      ' date is included, and Between includes both ends.
      SQL.AppendLine("Convert(Date,TransferenciaBanco.Dt_TransferenciaBanco) Between @DtTransferenciaBancoInicial AND @DtTransferenciaBancoFinal")
    End If
    ' These Integer arguments default to Nothing, which is 0. An entry number of 0 therefore
    ' cannot be used as a filter.
    If NoLanCcBancariaDestino <> Nothing Then
      If Not Where Then
        SQL.AppendLine("WHERE    ")
        Where = True
      Else
        SQL.AppendLine("         And ")
      End If
      SQL.AppendLine("TransferenciaBanco.No_LanCcBancariaDestino=@NoLanCcBancariaDestino")
    End If

    If NoLanCcBancariaOrigem <> Nothing Then
      If Not Where Then
        SQL.AppendLine("WHERE    ")
        Where = True
      Else
        SQL.AppendLine("         And ")
      End If
      SQL.AppendLine("TransferenciaBanco.No_LanCcBancariaOrigem=@NoLanCcBancariaOrigem")
    End If

    Return SQL.ToString

  End Function


#End Region

#Region " _ObterSQLSelect "

  ''' <summary>
  ''' Fetches one transfer together with details of both entries it links. The arguments are only
  ''' read, and zero keys add no condition, so both zero returns every transfer.
  ''' </summary>
  Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaBanco As Integer) As String

    Dim SQL As New System.Text.StringBuilder

    SQL.AppendLine("SELECT ")
    SQL.AppendLine("       TransferenciaBanco.Cd_PessoaUsuaria,")
    SQL.AppendLine("       TransferenciaBanco.Cd_TransferenciaBanco,")
    SQL.AppendLine("       TransferenciaBanco.Dt_TransferenciaBanco,")
    SQL.AppendLine("       TransferenciaBanco.Ic_Sincronizado,")
    SQL.AppendLine("       TransferenciaBanco.No_LanCcBancariaDestino,")
    SQL.AppendLine("       TransferenciaBanco.No_LanCcBancariaOrigem,")
    SQL.AppendLine("       TransferenciaBanco.No_LanCcBancariaDestino,")
    SQL.AppendLine("       TransferenciaBanco.No_LanCcBancariaOrigem,")
    ' Ds_Historico and Vl_Lancamento come from the destination entry only, while the bank, agency,
    ' account and reconciliation columns are read from both sides.
    SQL.AppendLine("       LanCcBancariaDestino.Ds_Historico,")
    SQL.AppendLine("       LanCcBancariaDestino.Vl_Lancamento,")
    SQL.AppendLine("       LanCcBancariaOrigem.Ic_Conciliado As Ic_ConciliadoOrigem, ")
    SQL.AppendLine("       LanCcBancariaDestino.Ic_Conciliado As Ic_ConciliadoDestino, ")
    SQL.AppendLine("       LanCcBancariaOrigem.Cd_Banco As Cd_BancoOrigem,")
    SQL.AppendLine("       LanCcBancariaOrigem.Cd_Agencia As Cd_AgenciaOrigem,")
    SQL.AppendLine("       LanCcBancariaOrigem.Cd_Conta As Cd_ContaOrigem,")
    SQL.AppendLine("       LanCcBancariaDestino.Cd_Banco As Cd_BancoDestino,")
    SQL.AppendLine("       LanCcBancariaDestino.Cd_Agencia As Cd_AgenciaDestino,")
    SQL.AppendLine("       LanCcBancariaDestino.Cd_Conta As Cd_ContaDestino,")
    SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    SQL.AppendLine("FROM   TransferenciaBanco")
    ' Both joins also match Cd_PessoaUsuaria, so an entry belonging to a different user is never
    ' joined. They are inner joins, so a transfer missing either entry returns no row.
    SQL.AppendLine("       INNER Join LanCcBancaria AS LanCcBancariaOrigem on LanCcBancariaOrigem.Cd_PessoaUsuaria = TransferenciaBanco.Cd_PessoaUsuaria")
    SQL.AppendLine("                  And LanCcBancariaOrigem.No_LanCcBancaria = TransferenciaBanco.No_LanCcBancariaOrigem")
    SQL.AppendLine("       INNER Join LanCcBancaria As LanCcBancariaDestino on LanCcBancariaDestino.Cd_PessoaUsuaria = TransferenciaBanco.Cd_PessoaUsuaria ")
    SQL.AppendLine("                  And LanCcBancariaDestino.No_LanCcBancaria = TransferenciaBanco.No_LanCcBancariaDestino")

    Dim Where As Boolean

    If CdPessoaUsuaria <> Nothing Then
      If Not Where Then
        SQL.AppendLine("WHERE    ")
        Where = True
      Else
        SQL.AppendLine("         And ")
      End If
      SQL.AppendLine("TransferenciaBanco.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    If CdTransferenciaBanco <> Nothing Then
      If Not Where Then
        SQL.AppendLine("WHERE    ")
        Where = True
      Else
        SQL.AppendLine("         And ")
      End If
      SQL.AppendLine("TransferenciaBanco.Cd_TransferenciaBanco=@CdTransferenciaBanco")
    End If

    Return SQL.ToString

  End Function

#End Region

#Region " _ExisteSQLSelect "

  ''' <summary>
  ''' Checks for a transfer in TransferenciaBanco alone, so it is found even when a linked
  ''' LanCcBancaria entry is missing.
  ''' </summary>
  Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaBanco As Integer) As String

    Dim SQL As New System.Text.StringBuilder

    SQL.AppendLine("Select ")
    SQL.AppendLine("       TransferenciaBanco.Cd_PessoaUsuaria,")
    SQL.AppendLine("       TransferenciaBanco.Cd_TransferenciaBanco,")
    SQL.AppendLine("       TransferenciaBanco.Dt_TransferenciaBanco,")
    SQL.AppendLine("       TransferenciaBanco.Ic_Sincronizado,")
    SQL.AppendLine("       TransferenciaBanco.No_LanCcBancariaDestino,")
    SQL.AppendLine("       TransferenciaBanco.No_LanCcBancariaOrigem")
    SQL.AppendLine("FROM   TransferenciaBanco")

    Dim Where As Boolean

    If CdPessoaUsuaria <> Nothing Then
      If Not Where Then
        SQL.AppendLine("WHERE    ")
        Where = True
      Else
        SQL.AppendLine("         And ")
      End If
      SQL.AppendLine("TransferenciaBanco.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    If CdTransferenciaBanco <> Nothing Then
      If Not Where Then
        SQL.AppendLine("WHERE    ")
        Where = True
      Else
        SQL.AppendLine("         And ")
      End If
      SQL.AppendLine("TransferenciaBanco.Cd_TransferenciaBanco=@CdTransferenciaBanco")
    End If

    Return SQL.ToString

  End Function

#End Region

#Region " _obterNoCheckSumSQLSelect "

  ''' <summary>
  ''' Uses the same FROM as _consultarSQLSelect, without joins, so its value is comparable with the
  ''' No_CheckSum returned by that list query for the same row.
  ''' </summary>
  Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaBanco As Integer) As String

    Dim SQL As New System.Text.StringBuilder

    SQL.AppendLine("Select ")
    SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    SQL.AppendLine("FROM   TransferenciaBanco")

    Dim Where As Boolean

    If CdPessoaUsuaria <> Nothing Then
      If Not Where Then
        SQL.AppendLine("WHERE    ")
        Where = True
      Else
        SQL.AppendLine("         And ")
      End If
      SQL.AppendLine("TransferenciaBanco.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    If CdTransferenciaBanco <> Nothing Then
      If Not Where Then
        SQL.AppendLine("WHERE    ")
        Where = True
      Else
        SQL.AppendLine("         And ")
      End If
      SQL.AppendLine("TransferenciaBanco.Cd_TransferenciaBanco=@CdTransferenciaBanco")
    End If

    Return SQL.ToString
  End Function

#End Region

#Region " _consultarSQLInsert "

  Friend Shared Function _consultarSQLInsert() As String

    Dim SQL As New System.Text.StringBuilder

    SQL.AppendLine("INSERT INTO TransferenciaBanco")
    SQL.AppendLine("           (Cd_PessoaUsuaria")
    SQL.AppendLine("           ,Cd_TransferenciaBanco")
    SQL.AppendLine("           ,Dt_TransferenciaBanco")
    SQL.AppendLine("           ,Ic_Sincronizado")
    SQL.AppendLine("           ,No_LanCcBancariaDestino")
    SQL.AppendLine("           ,No_LanCcBancariaOrigem)")
    SQL.AppendLine("VALUES")
    SQL.AppendLine("           (@Cd_PessoaUsuaria")
    SQL.AppendLine("           ,@Cd_TransferenciaBanco")
    SQL.AppendLine("           ,@Dt_TransferenciaBanco")
    SQL.AppendLine("           ,@Ic_Sincronizado")
    SQL.AppendLine("           ,@No_LanCcBancariaDestino")
    SQL.AppendLine("           ,@No_LanCcBancariaOrigem)")

    Return SQL.ToString

  End Function

#End Region

#Region " _consultarSQLUpdate "

  ''' <summary>
  ''' The key pair is matched in WHERE and never set. After any change to these columns, the row's
  ''' PAF checksum has to be stored again.
  ''' </summary>
  Friend Shared Function _consultarSQLUpdate() As String

    Dim SQL As New System.Text.StringBuilder

    SQL.AppendLine("Update TransferenciaBanco")
    SQL.AppendLine("Set    Dt_TransferenciaBanco = @Dt_TransferenciaBanco")
    SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
    SQL.AppendLine("      ,No_LanCcBancariaDestino = @No_LanCcBancariaDestino")
    SQL.AppendLine("      ,No_LanCcBancariaOrigem = @No_LanCcBancariaOrigem")
    SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    SQL.AppendLine("       And Cd_TransferenciaBanco = @Cd_TransferenciaBanco")

    Return SQL.ToString

  End Function

#End Region

#Region " _consultarSQLDelete "

  ''' <summary>
  ''' Deletes by the key pair. The stored row count then differs by one until
  ''' _selectUpDateCheckSumDeTabelaPAFSQL is run.
  ''' </summary>
  Friend Shared Function _consultarSQLDelete() As String

    Dim SQL As New System.Text.StringBuilder

    SQL.AppendLine("DELETE ")
    SQL.AppendLine("FROM   TransferenciaBanco")
    SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    SQL.AppendLine("       And Cd_TransferenciaBanco = @Cd_TransferenciaBanco")

    Return SQL.ToString

  End Function

#End Region

#Region " _selectUpDateCheckSumDeRegistroPAFSQL "

  ''' <summary>
  ''' Stores in No_CheckSumPAF a checksum over a constant string literal and the listed columns of
  ''' the rows with the given code.
  ''' </summary>
  Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

    Dim SQL As New System.Text.StringBuilder

    SQL.AppendLine("Update TransferenciaBanco")
    ' The literal and the column list, including their order, must stay identical to those in
    ' _selectValidarCheckSumDeRegistroPAFSQL. Otherwise the validation returns a nonzero value for
    ' every row.
    SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_PessoaUsuariaDestino")
    SQL.AppendLine("      ,Cd_PessoaUsuariaOrigem")
    SQL.AppendLine("      ,Dt_TransferenciaBanco")
    SQL.AppendLine("      ,Ic_Sincronizado")
    SQL.AppendLine("      ,No_LanCcBancariaDestino")
    SQL.AppendLine("      ,No_LanCcBancariaOrigem)")
    ' Matching uses Cd_TransferenciaBanco alone, unlike update and delete, which also match
    ' Cd_PessoaUsuaria. Every row sharing the code is stamped.
    SQL.AppendLine("WHERE  Cd_TransferenciaBanco = @Cd_TransferenciaBanco")

    Return SQL.ToString

  End Function

#End Region

#Region " _selectUpDateCheckSumDeTabelaPAFSQL "

  ''' <summary>
  ''' Records the current number of TransferenciaBanco rows for the table-level check. It must run
  ''' after each insert or delete for the validation to read 0. Nothing is stored if CheckSumTabela
  ''' has no row named 'TransferenciaBanco'.
  ''' </summary>
  Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

    Dim SQL As New System.Text.StringBuilder

    SQL.AppendLine("UPDATE CheckSumTabela")
    SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM TransferenciaBanco)")
    SQL.AppendLine("WHERE  Nm_Tabela = 'TransferenciaBanco'")

    Return SQL.ToString

  End Function

#End Region

#Region " _selectValidarCheckSumDeTabelaPAFSQL "

  ''' <summary>
  ''' Returns the current row count minus the stored count. For example, with 10 stored, one
  ''' unrecorded insert gives 1 and one unrecorded delete gives -1.
  ''' </summary>
  Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

    Dim SQL As New System.Text.StringBuilder

    ' If CheckSumTabela has no 'TransferenciaBanco' row, the subquery yields NULL, and so does
    ' Qt_DiferencaCheckSum.
    SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
    SQL.AppendLine("                             FROM   CheckSumTabela")
    SQL.AppendLine("                            WHERE  Nm_Tabela = 'TransferenciaBanco') As Qt_DiferencaCheckSum")
    SQL.AppendLine("FROM   TransferenciaBanco")

    Return SQL.ToString

  End Function

#End Region

#Region " _selectValidarCheckSumDeRegistroPAFSQL "

  ''' <summary>
  ''' Returns the stored No_ChecksumPAF minus a checksum recomputed the same way for the given code.
  ''' A nonzero value means one of the listed columns changed since it was stamped. A row never
  ''' stamped has NULL stored, and the result is then NULL.
  ''' </summary>
  Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

    Dim SQL As New System.Text.StringBuilder

    SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_PessoaUsuariaDestino")
    SQL.AppendLine("      ,Cd_PessoaUsuariaOrigem")
    SQL.AppendLine("      ,Dt_TransferenciaBanco")
    SQL.AppendLine("      ,Ic_Sincronizado")
    SQL.AppendLine("      ,No_LanCcBancariaDestino")
    SQL.AppendLine("      ,No_LanCcBancariaOrigem)")
    SQL.AppendLine("FROM   TransferenciaBanco")
    SQL.AppendLine("WHERE  Cd_TransferenciaBanco = @Cd_TransferenciaBanco")

    Return SQL.ToString

  End Function

#End Region

End Class
