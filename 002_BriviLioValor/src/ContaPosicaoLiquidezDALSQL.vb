''' <summary>
''' Builds SQL Server command text for the ContaPosicaoLiquidez table and returns it as strings,
''' with placeholders for the caller to bind and run. The SELECT builders share one filtering
''' pattern: each nonzero key argument adds one equality condition, so zero means "no filter".
''' INSERT, UPDATE and DELETE take no arguments and always expect every placeholder to be bound. The
''' PAF builders work in pairs. One stores a per-row checksum or the table's row count, and its
''' partner recomputes that value and subtracts it, so a result of 0 means no change since the last
''' stamp.
''' </summary>
Friend Class ContaPosicaoLiquidezDALSQL

  Friend Shared Function _consultarSQLSelectIdentificador() As String
    Dim instrucaoSQL As New System.Text.StringBuilder
    Return instrucaoSQL.ToString
  End Function

  ''' <summary>
  ''' Returns every column plus a whole-row checksum, filtered by whichever keys are nonzero. Both
  ''' arguments are optional, so calling it with none yields an unfiltered query over the entire
  ''' table.
  ''' </summary>
  Friend Shared Function _consultarSQLSelect(Optional ByVal CdContaPosicaoLiquidez As Int32 = 0,
                                             Optional ByVal CdPessoaUsuaria As Int32 = 0) As String
    Dim instrucaoSQL As New System.Text.StringBuilder
    instrucaoSQL.AppendLine("SELECT ")
    instrucaoSQL.AppendLine("       ContaPosicaoLiquidez.Cd_ContaPosicaoLiquidez,")
    instrucaoSQL.AppendLine("       ContaPosicaoLiquidez.Cd_Nivel1,")
    instrucaoSQL.AppendLine("       ContaPosicaoLiquidez.Cd_Nivel2,")
    instrucaoSQL.AppendLine("       ContaPosicaoLiquidez.Cd_Nivel3,")
    instrucaoSQL.AppendLine("       ContaPosicaoLiquidez.Cd_PessoaUsuaria,")
    instrucaoSQL.AppendLine("       ContaPosicaoLiquidez.Ic_Sincronizado,")
    instrucaoSQL.AppendLine("       ContaPosicaoLiquidez.Nm_ContaPosicaoLiquidez,")
    ' BINARY_CHECKSUM(*) covers every column of the row, including No_CheckSumPAF. Re-stamping a
    ' row through the PAF update therefore also changes this value.
    instrucaoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    instrucaoSQL.AppendLine("FROM   ContaPosicaoLiquidez")

    ' Starts False, so the first nonzero filter emits WHERE and any later one emits And. With both
    ' arguments nonzero, the text ends "WHERE ... Cd_ContaPosicaoLiquidez=@CdContaPosicaoLiquidez
    ' And ... Cd_PessoaUsuaria=@CdPessoaUsuaria".
    Dim WherePodeAtivado As Boolean
    ' A key equal to 0 is treated as absent, so a stored code of 0 can never be selected by
    ' itself. The placeholder here has no underscore, unlike the INSERT/UPDATE/DELETE text, so the
    ' caller must bind this exact name.
    If CdContaPosicaoLiquidez <> 0 Then
      If Not WherePodeAtivado Then
        instrucaoSQL.AppendLine("WHERE    ")
        WherePodeAtivado = True
      Else
        instrucaoSQL.AppendLine("         And ")
      End If
      instrucaoSQL.AppendLine("ContaPosicaoLiquidez.Cd_ContaPosicaoLiquidez=@CdContaPosicaoLiquidez")
    End If

    If CdPessoaUsuaria <> 0 Then
      If Not WherePodeAtivado Then
        instrucaoSQL.AppendLine("WHERE    ")
        WherePodeAtivado = True
      Else
        instrucaoSQL.AppendLine("         And ")
      End If
      instrucaoSQL.AppendLine("ContaPosicaoLiquidez.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    Return instrucaoSQL.ToString

  End Function

  ''' <summary>
  ''' Builds the same text as _consultarSQLSelect but requires both keys. The ByRef arguments are
  ''' only read, never assigned.
  ''' </summary>
  Friend Shared Function _obterSQLSelect(ByRef CdContaPosicaoLiquidez As Int32,
                                         ByRef CdPessoaUsuaria As Int32) As String
    Dim instrucaoSQL As New System.Text.StringBuilder
    instrucaoSQL.AppendLine("SELECT ")
    instrucaoSQL.AppendLine("       ContaPosicaoLiquidez.Cd_ContaPosicaoLiquidez,")
    instrucaoSQL.AppendLine("       ContaPosicaoLiquidez.Cd_Nivel1,")
    instrucaoSQL.AppendLine("       ContaPosicaoLiquidez.Cd_Nivel2,")
    instrucaoSQL.AppendLine("       ContaPosicaoLiquidez.Cd_Nivel3,")
    instrucaoSQL.AppendLine("       ContaPosicaoLiquidez.Cd_PessoaUsuaria,")
    instrucaoSQL.AppendLine("       ContaPosicaoLiquidez.Ic_Sincronizado,")
    instrucaoSQL.AppendLine("       ContaPosicaoLiquidez.Nm_ContaPosicaoLiquidez,")
    instrucaoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    instrucaoSQL.AppendLine("FROM   ContaPosicaoLiquidez")

    Dim WherePodeAtivado As Boolean
    If CdContaPosicaoLiquidez <> 0 Then
      If Not WherePodeAtivado Then
        instrucaoSQL.AppendLine("WHERE    ")
        WherePodeAtivado = True
      Else
        instrucaoSQL.AppendLine("         And ")
      End If
      instrucaoSQL.AppendLine("ContaPosicaoLiquidez.Cd_ContaPosicaoLiquidez=@CdContaPosicaoLiquidez")
    End If

    If CdPessoaUsuaria <> 0 Then
      If Not WherePodeAtivado Then
        instrucaoSQL.AppendLine("WHERE    ")
        WherePodeAtivado = True
      Else
        instrucaoSQL.AppendLine("         And ")
      End If
      instrucaoSQL.AppendLine("ContaPosicaoLiquidez.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    Return instrucaoSQL.ToString

  End Function

  ''' <summary>
  ''' Uses the same key filtering but omits the checksum. Cd_PessoaUsuaria comes first in the column
  ''' list here, so any reader that accesses columns by position must use this order rather than the
  ''' other SELECTs' order.
  ''' </summary>
  Friend Shared Function _existeSQLSelect(ByRef CdContaPosicaoLiquidez As Int32,
                                           ByRef CdPessoaUsuaria As Int32) As String
    Dim instrucaoSQL As New System.Text.StringBuilder
    instrucaoSQL.AppendLine("SELECT ")
    instrucaoSQL.AppendLine("       ContaPosicaoLiquidez.Cd_PessoaUsuaria,")
    instrucaoSQL.AppendLine("       ContaPosicaoLiquidez.Cd_ContaPosicaoLiquidez,")
    instrucaoSQL.AppendLine("       ContaPosicaoLiquidez.Cd_Nivel1,")
    instrucaoSQL.AppendLine("       ContaPosicaoLiquidez.Cd_Nivel2,")
    instrucaoSQL.AppendLine("       ContaPosicaoLiquidez.Cd_Nivel3,")
    instrucaoSQL.AppendLine("       ContaPosicaoLiquidez.Ic_Sincronizado,")
    instrucaoSQL.AppendLine("       ContaPosicaoLiquidez.Nm_ContaPosicaoLiquidez")
    instrucaoSQL.AppendLine("FROM   ContaPosicaoLiquidez")

    Dim WherePodeAtivado As Boolean
    If CdContaPosicaoLiquidez <> 0 Then
      If Not WherePodeAtivado Then
        instrucaoSQL.AppendLine("WHERE    ")
        WherePodeAtivado = True
      Else
        instrucaoSQL.AppendLine("         And ")
      End If
      instrucaoSQL.AppendLine("ContaPosicaoLiquidez.Cd_ContaPosicaoLiquidez=@CdContaPosicaoLiquidez")
    End If

    If CdPessoaUsuaria <> 0 Then
      If Not WherePodeAtivado Then
        instrucaoSQL.AppendLine("WHERE    ")
        WherePodeAtivado = True
      Else
        instrucaoSQL.AppendLine("         And ")
      End If
      instrucaoSQL.AppendLine("ContaPosicaoLiquidez.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    Return instrucaoSQL.ToString

  End Function

  ''' <summary>
  ''' Returns only the whole-row checksum, with the same optional key filters. Comparing this single
  ''' value to an earlier No_CheckSum shows whether any column in the row has changed.
  ''' </summary>
  Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdContaPosicaoLiquidez As Int32,
                                                   ByRef CdPessoaUsuaria As Int32) As String
    Dim instrucaoSQL As New System.Text.StringBuilder
    instrucaoSQL.AppendLine("SELECT ")
    instrucaoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    instrucaoSQL.AppendLine("FROM   ContaPosicaoLiquidez")

    Dim WherePodeAtivado As Boolean
    If CdContaPosicaoLiquidez <> 0 Then
      If Not WherePodeAtivado Then
        instrucaoSQL.AppendLine("WHERE    ")
        WherePodeAtivado = True
      Else
        instrucaoSQL.AppendLine("         And ")
      End If
      instrucaoSQL.AppendLine("ContaPosicaoLiquidez.Cd_ContaPosicaoLiquidez=@CdContaPosicaoLiquidez")
    End If

    If CdPessoaUsuaria <> 0 Then
      If Not WherePodeAtivado Then
        instrucaoSQL.AppendLine("WHERE    ")
        WherePodeAtivado = True
      Else
        instrucaoSQL.AppendLine("         And ")
      End If
      instrucaoSQL.AppendLine("ContaPosicaoLiquidez.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    Return instrucaoSQL.ToString

  End Function

  ''' <summary>
  ''' Writes all seven business columns, including the key Cd_ContaPosicaoLiquidez, so the caller
  ''' supplies the key rather than the database generating it. No_CheckSumPAF is not written, so the
  ''' row has no stamp until the PAF record update runs.
  ''' </summary>
  Friend Shared Function _consultarSQLInsert() As String
    Dim instrucaoSQL As New System.Text.StringBuilder
    instrucaoSQL.AppendLine("INSERT INTO ContaPosicaoLiquidez")
    instrucaoSQL.AppendLine("           (Cd_ContaPosicaoLiquidez")
    instrucaoSQL.AppendLine("           ,Cd_Nivel1")
    instrucaoSQL.AppendLine("           ,Cd_Nivel2")
    instrucaoSQL.AppendLine("           ,Cd_Nivel3")
    instrucaoSQL.AppendLine("           ,Cd_PessoaUsuaria")
    instrucaoSQL.AppendLine("           ,Ic_Sincronizado")
    instrucaoSQL.AppendLine("           ,Nm_ContaPosicaoLiquidez)")
    instrucaoSQL.AppendLine("VALUES")
    instrucaoSQL.AppendLine("           (@Cd_ContaPosicaoLiquidez")
    instrucaoSQL.AppendLine("           ,@Cd_Nivel1")
    instrucaoSQL.AppendLine("           ,@Cd_Nivel2")
    instrucaoSQL.AppendLine("           ,@Cd_Nivel3")
    instrucaoSQL.AppendLine("           ,@Cd_PessoaUsuaria")
    instrucaoSQL.AppendLine("           ,@Ic_Sincronizado")
    instrucaoSQL.AppendLine("           ,@Nm_ContaPosicaoLiquidez)")
    Return instrucaoSQL.ToString

  End Function

  ''' <summary>
  ''' Both key columns appear only in the WHERE clause, so this statement can change the descriptive
  ''' columns but never a row's keys.
  ''' </summary>
  Friend Shared Function _consultarSQLUpdate() As String
    Dim instrucaoSQL As New System.Text.StringBuilder
    instrucaoSQL.AppendLine("Update ContaPosicaoLiquidez")
    instrucaoSQL.AppendLine("SET    Cd_Nivel1 = @Cd_Nivel1")
    instrucaoSQL.AppendLine("      ,Cd_Nivel2 = @Cd_Nivel2")
    instrucaoSQL.AppendLine("      ,Cd_Nivel3 = @Cd_Nivel3")
    instrucaoSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
    instrucaoSQL.AppendLine("      ,Nm_ContaPosicaoLiquidez = @Nm_ContaPosicaoLiquidez")
    instrucaoSQL.AppendLine("WHERE  Cd_ContaPosicaoLiquidez = @Cd_ContaPosicaoLiquidez")
    instrucaoSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    Return instrucaoSQL.ToString

  End Function

  ''' <summary>
  ''' Both key placeholders are required, so at most the single row matching that pair is removed.
  ''' Unlike the SELECT builders, this has no way to delete by one key alone.
  ''' </summary>
  Friend Shared Function _consultarSQLDelete() As String

    Dim instrucaoSQL As New System.Text.StringBuilder
    instrucaoSQL.AppendLine("DELETE ")
    instrucaoSQL.AppendLine("FROM   ContaPosicaoLiquidez")
    instrucaoSQL.AppendLine("WHERE  Cd_ContaPosicaoLiquidez = @Cd_ContaPosicaoLiquidez")
    instrucaoSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    Return instrucaoSQL.ToString

  End Function

  ''' <summary>
  ''' Stores a checksum of the row's non-key columns in No_CheckSumPAF. It must run after every
  ''' insert or update of the row; otherwise the record validation query returns a nonzero
  ''' difference.
  ''' </summary>
  Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
    Dim instrucaoSQL As New System.Text.StringBuilder
    instrucaoSQL.AppendLine("Update ContaPosicaoLiquidez")
    ' The leading literal and the column list must match those in
    ' _selectValidarCheckSumDeRegistroPAFSQL exactly, in the same order. If they differ, the two
    ' checksums never agree.
    instrucaoSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_Nivel1")
    instrucaoSQL.AppendLine("      ,Cd_Nivel2")
    instrucaoSQL.AppendLine("      ,Cd_Nivel3")
    instrucaoSQL.AppendLine("      ,Ic_Sincronizado")
    instrucaoSQL.AppendLine("      ,Nm_ContaPosicaoLiquidez)")
    instrucaoSQL.AppendLine("WHERE  Cd_ContaPosicaoLiquidez = @Cd_ContaPosicaoLiquidez")
    instrucaoSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    Return instrucaoSQL.ToString

  End Function

  ''' <summary>
  ''' Records the current row count of ContaPosicaoLiquidez in CheckSumTabela. It updates only an
  ''' existing row, so if no row has Nm_Tabela = 'ContaPosicaoLiquidez', nothing is stored.
  ''' </summary>
  Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
    Dim instrucaoSQL As New System.Text.StringBuilder
    instrucaoSQL.AppendLine("UPDATE CheckSumTabela")
    ' The stored "checksum" is simply Count(*). It detects added or removed rows, but not edits
    ' that leave the count unchanged.
    instrucaoSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ContaPosicaoLiquidez)")
    instrucaoSQL.AppendLine("WHERE  Nm_Tabela = 'ContaPosicaoLiquidez'")
    Return instrucaoSQL.ToString

  End Function

  ''' <summary>
  ''' Returns the live row count minus the stored count. For example, 13 rows against a stored 12
  ''' gives 1, and 0 means the table matches its last stamp.
  ''' </summary>
  Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
    Dim instrucaoSQL As New System.Text.StringBuilder
    instrucaoSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
    instrucaoSQL.AppendLine("                             FROM   CheckSumTabela")
    ' If CheckSumTabela has no row for this table, the subquery yields NULL and the difference
    ' becomes NULL rather than a number.
    instrucaoSQL.AppendLine("                            WHERE  Nm_Tabela = 'ContaPosicaoLiquidez') As Qt_DiferencaCheckSum")
    instrucaoSQL.AppendLine("FROM   ContaPosicaoLiquidez")
    Return instrucaoSQL.ToString

  End Function

  ''' <summary>
  ''' Recomputes the per-row checksum and subtracts it from the stored No_ChecksumPAF, so 0 means
  ''' the row is unchanged since it was last stamped. If no row matches the key pair, the result set
  ''' is empty. If the row was never stamped, the NULL stored value makes the result NULL.
  ''' </summary>
  Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
    Dim instrucaoSQL As New System.Text.StringBuilder
    instrucaoSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_Nivel1")
    instrucaoSQL.AppendLine("      ,Cd_Nivel2")
    instrucaoSQL.AppendLine("      ,Cd_Nivel3")
    instrucaoSQL.AppendLine("      ,Ic_Sincronizado")
    instrucaoSQL.AppendLine("      ,Nm_ContaPosicaoLiquidez)")
    instrucaoSQL.AppendLine("FROM   ContaPosicaoLiquidez")
    instrucaoSQL.AppendLine("WHERE  Cd_ContaPosicaoLiquidez = @Cd_ContaPosicaoLiquidez")
    instrucaoSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    Return instrucaoSQL.ToString

  End Function

End Class
