''' <summary>
''' Builds SQL text for card provider contracts only. Values travel as named parameters, and these
''' names must match what the caller binds.
''' </summary>
Friend Class ContratoAdministradoraCartaoDALSQL

  Friend Shared Function _consultarSQLSelectIdentificador() As String
    Dim instrucaoSQL As New System.Text.StringBuilder
    Return instrucaoSQL.ToString
  End Function

  Friend Shared Function _consultarSQLSelect(Optional ByVal CdAdministradoraCartao As Int32 = 0,
                                             Optional ByVal CdPessoaUsuaria As Int32 = 0) As String
    Dim instrucaoSQL As New System.Text.StringBuilder
    instrucaoSQL.AppendLine("SELECT ")
    instrucaoSQL.AppendLine("       ContratoAdministradoraCartao.Cd_AdministradoraCartao,")
    instrucaoSQL.AppendLine("       ContratoAdministradoraCartao.Cd_Agencia,")
    instrucaoSQL.AppendLine("       ContratoAdministradoraCartao.Cd_Banco,")
    instrucaoSQL.AppendLine("       ContratoAdministradoraCartao.Cd_Conta,")
    instrucaoSQL.AppendLine("       ContratoAdministradoraCartao.Cd_PessoaUsuaria,")
    instrucaoSQL.AppendLine("       ContratoAdministradoraCartao.Ic_Sincronizado,")
    ' BINARY_CHECKSUM(*) covers every column of the table row, including any not listed above.
    ' Equal checksums do not prove equal rows.
    instrucaoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    instrucaoSQL.AppendLine("FROM   ContratoAdministradoraCartao")

    ' The first active filter writes WHERE and each later one writes And. With only
    ' CdPessoaUsuaria set the text is "WHERE
    ' ContratoAdministradoraCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria".
    Dim WherePodeAtivado As Boolean
    If CdAdministradoraCartao <> 0 Then
      If Not WherePodeAtivado Then
        instrucaoSQL.AppendLine("WHERE    ")
        WherePodeAtivado = True
      Else
        instrucaoSQL.AppendLine("         And ")
      End If
      instrucaoSQL.AppendLine("ContratoAdministradoraCartao.Cd_AdministradoraCartao=@CdAdministradoraCartao")
    End If

    ' With both keys non-zero the first block has already written WHERE, so this one adds "And"
    ' and the text ends "WHERE
    ' ContratoAdministradoraCartao.Cd_AdministradoraCartao=@CdAdministradoraCartao And
    ' ContratoAdministradoraCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria".
    If CdPessoaUsuaria <> 0 Then
      If Not WherePodeAtivado Then
        instrucaoSQL.AppendLine("WHERE    ")
        WherePodeAtivado = True
      Else
        instrucaoSQL.AppendLine("         And ")
      End If
      instrucaoSQL.AppendLine("ContratoAdministradoraCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    ' Only placeholders for the non-zero keys appear in the text, so the caller should bind
    ' exactly those. With both keys at 0 there is no placeholder at all.
    Return instrucaoSQL.ToString

  End Function

  ''' <summary>
  ''' The parameters are ByRef but never assigned here. A zero key is treated as no filter, so it
  ''' can return many rows.
  ''' </summary>
  Friend Shared Function _obterSQLSelect(ByRef CdAdministradoraCartao As Int32,
                                         ByRef CdPessoaUsuaria As Int32) As String
    ' Apart from the parameters being required, it produces the same column list, checksum and
    ' filter text as _consultarSQLSelect, so the two stay interchangeable only while both are
    ' edited together.
    Dim instrucaoSQL As New System.Text.StringBuilder
    instrucaoSQL.AppendLine("SELECT ")
    instrucaoSQL.AppendLine("       ContratoAdministradoraCartao.Cd_AdministradoraCartao,")
    instrucaoSQL.AppendLine("       ContratoAdministradoraCartao.Cd_Agencia,")
    instrucaoSQL.AppendLine("       ContratoAdministradoraCartao.Cd_Banco,")
    instrucaoSQL.AppendLine("       ContratoAdministradoraCartao.Cd_Conta,")
    instrucaoSQL.AppendLine("       ContratoAdministradoraCartao.Cd_PessoaUsuaria,")
    instrucaoSQL.AppendLine("       ContratoAdministradoraCartao.Ic_Sincronizado,")
    instrucaoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    instrucaoSQL.AppendLine("FROM   ContratoAdministradoraCartao")

    Dim WherePodeAtivado As Boolean
    ' Key 7 with owner 0 yields only the provider filter, matching that provider's contract for
    ' every owner.
    If CdAdministradoraCartao <> 0 Then
      If Not WherePodeAtivado Then
        instrucaoSQL.AppendLine("WHERE    ")
        WherePodeAtivado = True
      Else
        instrucaoSQL.AppendLine("         And ")
      End If
      instrucaoSQL.AppendLine("ContratoAdministradoraCartao.Cd_AdministradoraCartao=@CdAdministradoraCartao")
    End If

    If CdPessoaUsuaria <> 0 Then
      If Not WherePodeAtivado Then
        instrucaoSQL.AppendLine("WHERE    ")
        WherePodeAtivado = True
      Else
        instrucaoSQL.AppendLine("         And ")
      End If
      instrucaoSQL.AppendLine("ContratoAdministradoraCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    Return instrucaoSQL.ToString

  End Function

  ''' <summary>
  ''' Cd_PessoaUsuaria comes first and there is no checksum column, so readers that go by position
  ''' need this order.
  ''' </summary>
  Friend Shared Function _existeSQLSelect(ByRef CdAdministradoraCartao As Int32,
                                           ByRef CdPessoaUsuaria As Int32) As String
    Dim instrucaoSQL As New System.Text.StringBuilder
    instrucaoSQL.AppendLine("SELECT ")
    instrucaoSQL.AppendLine("       ContratoAdministradoraCartao.Cd_PessoaUsuaria,")
    instrucaoSQL.AppendLine("       ContratoAdministradoraCartao.Cd_AdministradoraCartao,")
    instrucaoSQL.AppendLine("       ContratoAdministradoraCartao.Cd_Agencia,")
    instrucaoSQL.AppendLine("       ContratoAdministradoraCartao.Cd_Banco,")
    instrucaoSQL.AppendLine("       ContratoAdministradoraCartao.Cd_Conta,")
    instrucaoSQL.AppendLine("       ContratoAdministradoraCartao.Ic_Sincronizado")
    instrucaoSQL.AppendLine("FROM   ContratoAdministradoraCartao")

    Dim WherePodeAtivado As Boolean
    ' The filter rules are the same as in the other select builders. With both keys at 0 any row
    ' in the table is returned, so a caller that treats "a row came back" as a match gets true for
    ' any non-empty table.
    If CdAdministradoraCartao <> 0 Then
      If Not WherePodeAtivado Then
        instrucaoSQL.AppendLine("WHERE    ")
        WherePodeAtivado = True
      Else
        instrucaoSQL.AppendLine("         And ")
      End If
      instrucaoSQL.AppendLine("ContratoAdministradoraCartao.Cd_AdministradoraCartao=@CdAdministradoraCartao")
    End If

    If CdPessoaUsuaria <> 0 Then
      If Not WherePodeAtivado Then
        instrucaoSQL.AppendLine("WHERE    ")
        WherePodeAtivado = True
      Else
        instrucaoSQL.AppendLine("         And ")
      End If
      instrucaoSQL.AppendLine("ContratoAdministradoraCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    Return instrucaoSQL.ToString

  End Function

  ''' <summary>
  ''' Returns only the checksum, one row for each matching contract.
  ''' </summary>
  Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdAdministradoraCartao As Int32,
                                                   ByRef CdPessoaUsuaria As Int32) As String
    Dim instrucaoSQL As New System.Text.StringBuilder
    instrucaoSQL.AppendLine("SELECT ")
    ' The checksum is computed over every column of the matching row, so it can be compared with
    ' the No_CheckSum column read earlier through _consultarSQLSelect or _obterSQLSelect for the
    ' same keys.
    instrucaoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    instrucaoSQL.AppendLine("FROM   ContratoAdministradoraCartao")

    Dim WherePodeAtivado As Boolean
    ' The zero-means-no-filter rule applies here too, so both keys at 0 return one checksum for
    ' each row of the table.
    If CdAdministradoraCartao <> 0 Then
      If Not WherePodeAtivado Then
        instrucaoSQL.AppendLine("WHERE    ")
        WherePodeAtivado = True
      Else
        instrucaoSQL.AppendLine("         And ")
      End If
      instrucaoSQL.AppendLine("ContratoAdministradoraCartao.Cd_AdministradoraCartao=@CdAdministradoraCartao")
    End If

    If CdPessoaUsuaria <> 0 Then
      If Not WherePodeAtivado Then
        instrucaoSQL.AppendLine("WHERE    ")
        WherePodeAtivado = True
      Else
        instrucaoSQL.AppendLine("         And ")
      End If
      instrucaoSQL.AppendLine("ContratoAdministradoraCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    Return instrucaoSQL.ToString

  End Function

  ''' <summary>
  ''' The caller supplies Cd_AdministradoraCartao, and the pair (Cd_AdministradoraCartao,
  ''' Cd_PessoaUsuaria) is what update and delete match on. This table has no name column.
  ''' </summary>
  Friend Shared Function _consultarSQLInsert() As String
    Dim instrucaoSQL As New System.Text.StringBuilder
    ' The column list and the VALUES list are in the same order, one for one. Adding a column
    ' means adding it to both lists and binding a matching @ parameter.
    instrucaoSQL.AppendLine("INSERT INTO ContratoAdministradoraCartao")
    instrucaoSQL.AppendLine("           (Cd_AdministradoraCartao")
    instrucaoSQL.AppendLine("           ,Cd_Agencia")
    instrucaoSQL.AppendLine("           ,Cd_Banco")
    instrucaoSQL.AppendLine("           ,Cd_Conta")
    instrucaoSQL.AppendLine("           ,Cd_PessoaUsuaria")
    instrucaoSQL.AppendLine("           ,Ic_Sincronizado)")
    instrucaoSQL.AppendLine("VALUES")
    instrucaoSQL.AppendLine("           (@Cd_AdministradoraCartao")
    instrucaoSQL.AppendLine("           ,@Cd_Agencia")
    instrucaoSQL.AppendLine("           ,@Cd_Banco")
    instrucaoSQL.AppendLine("           ,@Cd_Conta")
    instrucaoSQL.AppendLine("           ,@Cd_PessoaUsuaria")
    instrucaoSQL.AppendLine("           ,@Ic_Sincronizado)")
    Return instrucaoSQL.ToString

  End Function

  ''' <summary>
  ''' The owner code is only matched, never changed. If no row has this key pair, nothing is updated
  ''' and no error is raised.
  ''' </summary>
  Friend Shared Function _consultarSQLUpdate() As String
    Dim instrucaoSQL As New System.Text.StringBuilder
    ' Only Cd_Agencia, Cd_Banco, Cd_Conta and Ic_Sincronizado are written. Moving a contract to
    ' another provider or owner takes a delete and then an insert.
    instrucaoSQL.AppendLine("Update ContratoAdministradoraCartao")
    instrucaoSQL.AppendLine("SET    Cd_Agencia = @Cd_Agencia")
    instrucaoSQL.AppendLine("      ,Cd_Banco = @Cd_Banco")
    instrucaoSQL.AppendLine("      ,Cd_Conta = @Cd_Conta")
    instrucaoSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
    instrucaoSQL.AppendLine("WHERE  Cd_AdministradoraCartao = @Cd_AdministradoraCartao")
    instrucaoSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    Return instrucaoSQL.ToString

  End Function

  ''' <summary>
  ''' Matches on both keys so that one owner's contract with a provider is removed without touching
  ''' other owners' contracts with the same provider.
  ''' </summary>
  Friend Shared Function _consultarSQLDelete() As String

    Dim instrucaoSQL As New System.Text.StringBuilder
    ' A missing key pair deletes nothing and raises no error. Since both keys must match, at most
    ' the rows of that one provider–owner pair are removed.
    instrucaoSQL.AppendLine("DELETE ")
    instrucaoSQL.AppendLine("FROM   ContratoAdministradoraCartao")
    instrucaoSQL.AppendLine("WHERE  Cd_AdministradoraCartao = @Cd_AdministradoraCartao")
    instrucaoSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    Return instrucaoSQL.ToString

  End Function

  Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
    Dim instrucaoSQL As New System.Text.StringBuilder
    instrucaoSQL.AppendLine("Update ContratoAdministradoraCartao")
    Return instrucaoSQL.ToString

  End Function

  Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
    Dim instrucaoSQL As New System.Text.StringBuilder
    ' The stored table value is just the row count of ContratoAdministradoraCartao, for example 12
    ' for twelve contracts. An insert or delete changes the count, so this statement must run
    ' afterwards or the validation below stops returning 0; updates leave the count unchanged. If
    ' CheckSumTabela has no row named 'ContratoAdministradoraCartao', nothing is written.
    instrucaoSQL.AppendLine("UPDATE CheckSumTabela")
    instrucaoSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ContratoAdministradoraCartao)")
    instrucaoSQL.AppendLine("WHERE  Nm_Tabela = 'ContratoAdministradoraCartao'")
    Return instrucaoSQL.ToString

  End Function

  Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
    Dim instrucaoSQL As New System.Text.StringBuilder
    ' The result is the current row count minus the stored value. With 12 rows and 12 stored it is
    ' 0; after one unrecorded insert it is 13 - 12 = 1, and after one unrecorded delete it is -1.
    ' If CheckSumTabela has no matching row, the subquery yields NULL and so does
    ' Qt_DiferencaCheckSum.
    instrucaoSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
    instrucaoSQL.AppendLine("                             FROM   CheckSumTabela")
    instrucaoSQL.AppendLine("                            WHERE  Nm_Tabela = 'ContratoAdministradoraCartao') As Qt_DiferencaCheckSum")
    instrucaoSQL.AppendLine("FROM   ContratoAdministradoraCartao")
    Return instrucaoSQL.ToString

  End Function

  Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
    Dim instrucaoSQL As New System.Text.StringBuilder
    Return instrucaoSQL.ToString

  End Function

End Class
